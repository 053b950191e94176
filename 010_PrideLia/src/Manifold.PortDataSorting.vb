' Gathers a cavity's ports into PortData records and splits them between a depth-keyed sorted list
' and an index-keyed side dictionary. SortPortInformationIntoList chooses each port's collection
' and calls CopyPortDatainPortStructure to fill each record from the cavity's getters. The side
' dictionary is passed by reference and replaced on each call, so the caller receives it as a
' second result.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic

Partial Public Class Manifold

    ''' <summary>
    ''' Fills every field of the caller's record from the cavity for one port index. The record is
    ''' passed ByRef so the caller gets the values, and the result is always True.
    ''' </summary>
    Private Function CopyPortDatainPortStructure(ByRef oCavity As Cavity, ByRef oPortStruct As Cavity.PortData, ByVal oPortIndex As Short) As Boolean
        oPortStruct.PortIndex = oPortIndex
        oPortStruct.PortDepth = oCavity.GetPortDepth(oPortIndex)
        oPortStruct.PortDiameter = oCavity.GetPortDia(oPortIndex)
        oPortStruct.PortDisplayName = oCavity.GetPortDisplayName(oPortIndex)
        oPortStruct.PortNetName = oCavity.GetPortNetName(oPortIndex)
        oPortStruct.AngularHoleSize = oCavity.GetPortAngularHoleSize(oPortIndex)
        oPortStruct.ConnectedCavities = oCavity.GetConnectedCavities(oPortIndex)
        oPortStruct.ConnectedCavitiesCount = oCavity.GetConnectedCavityCount(oPortIndex)
        oPortStruct.ConnectingCavity = oCavity.GetConnectingCavity(oPortIndex)
        oPortStruct.ConnectionHoleSize = oCavity.GetPortConnHoleSize(oPortIndex)
        oPortStruct.ConnectionPriority = oCavity.GetPortConnectionPriority(oPortIndex)
        oPortStruct.MinimumConnectionHoleSize = oCavity.GetPortMinConnHoleSize(oPortIndex)
        oPortStruct.IsBlocked = oCavity.GetIsPortBlocked(oPortIndex)
        oPortStruct.IsDrainPort = oCavity.GetIsDrainPort(oPortIndex)
        oPortStruct.IsPilotPort = oCavity.GetIsPilotPort(oPortIndex)
        oPortStruct.IsThreadedPort = oCavity.GetPortIsThreadedPort(oPortIndex)
        Return True
    End Function

    Private Function SortPortInformationIntoList(ByRef oCavity As Cavity, ByRef oDummyPortList As Dictionary(Of Double, Cavity.PortData)) As SortedList(Of Double, Cavity.PortData)
        Dim oSortPortList As New SortedList(Of Double, Cavity.PortData)(New DecendingComparer(Of Double)())
        ' A new dictionary replaces whatever the caller passed in, so entries from earlier calls
        ' never carry over.
        oDummyPortList = New Dictionary(Of Double, Cavity.PortData)

        If oCavity.CavityType.ToUpper() = "CV".ToUpperInvariant() Or oCavity.IsOrifice Then

            Dim oPortDepth As Double
            For MfgPortIndex As Integer = 1 To 6

                Dim oPortStruct As New Cavity.PortData
                ' Orifice ports are kept only when their net name is non-blank after trimming.
                ' They go to the side dictionary keyed by port number rather than by depth.
                If oCavity.IsOrifice And oCavity.GetPortNetName(MfgPortIndex).Trim() <> "" Then
                    CopyPortDatainPortStructure(oCavity, oPortStruct, MfgPortIndex)
                    oDummyPortList.Add(MfgPortIndex, oPortStruct)
                ElseIf (EvaluateToDouble(oCavity.GetPortDepth(MfgPortIndex)) > 0) And Not oCavity.IsOrifice Then
                    oPortDepth = EvaluateToDouble(oCavity.GetPortDepth(MfgPortIndex))
                    CopyPortDatainPortStructure(oCavity, oPortStruct, MfgPortIndex)
                    If oSortPortList.ContainsKey(oPortDepth) = False Then
                        oSortPortList.Add(oPortDepth, oPortStruct)
                    Else
                        ' A repeated depth gets a small index-based offset so Add does not throw.
                        ' For example, ports 2 and 5 both at depth 10 get keys 10 and 10.0005.
                        oSortPortList.Add(oPortDepth + 0.0001 * MfgPortIndex, oPortStruct)
                    End If

                ElseIf (EvaluateToDouble(oCavity.GetPortDepth(MfgPortIndex)) = 0) And (EvaluateToDouble(oCavity.GetPortDia(MfgPortIndex)) = 0) And (oCavity.GetPortNetName(MfgPortIndex) <> "") Then
                    CopyPortDatainPortStructure(oCavity, oPortStruct, MfgPortIndex)
                    oDummyPortList.Add(MfgPortIndex, oPortStruct)
                End If
            Next
        Else
            Dim oPortDepth As Double
            ' Other cavity types give one entry for port 1, keyed by 0 because oPortDepth is never
            ' assigned here.
            Dim oPortStruct As New Cavity.PortData
            CopyPortDatainPortStructure(oCavity, oPortStruct, 1)
            oSortPortList.Add(oPortDepth, oPortStruct)
        End If


        Return oSortPortList

    End Function



End Class

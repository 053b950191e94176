Option Strict Off
Option Explicit On

Imports System
Imports PrideLia.ManifoldObjects


Partial Public Class Manifold
    ''' <summary>
    ''' Remarks:
    ''' Port information then copied in a userdefined structure &amp; is used for port sorting based on depth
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
        ' This always returns True.
        Return True
    End Function
    ''' <summary>
    ''' Ports are sorted by depth; ports with the same depth are kept apart by their index
    ''' </summary>
    Private Function SortPortInformationIntoList(ByRef oCavity As Cavity, ByRef oDummyPortList As Dictionary(Of Double, Cavity.PortData)) As SortedList(Of Double, Cavity.PortData)
        Dim oPortList As New SortedList(Of Double, Cavity.PortData)(New DecendingComparer(Of Double))
        ' The caller's dictionary is replaced on each call, so no entries from an earlier cavity
        ' remain.
        oDummyPortList = New Dictionary(Of Double, Cavity.PortData)
        Dim oPortDepth As Double
        'If 'CV', coontinue with normal port senario
        'For Bodypart and Coreblock Copy the port data of holesize Index 1
        If oCavity.CavityType.ToUpper = "CV".ToUpperInvariant Or oCavity.IsOrifice Then
            For oPortIndex As Integer = 1 To 6
                Dim oPortStruct As New Cavity.PortData
                'If location is orifice, than add those ports in a list in which netname  is assigned and don't put them through sorting
                'As there requirement is to treat them specially and put them at top-left of the port table
                If oCavity.IsOrifice And oCavity.GetPortNetName(CShort(oPortIndex)).Trim <> "" Then
                    CopyPortDatainPortStructure(oCavity, oPortStruct, CShort(oPortIndex))
                    ' Keys are port indexes 1 to 6, which are unique, so Add cannot meet a
                    ' duplicate key here.
                    oDummyPortList.Add(oPortIndex, oPortStruct)
                ElseIf EvaluateToDouble(oCavity.GetPortDepth(CShort(oPortIndex))) > 0 And Not oCavity.IsOrifice Then
                    oPortDepth = EvaluateToDouble(oCavity.GetPortDepth(CShort(oPortIndex)))
                    CopyPortDatainPortStructure(oCavity, oPortStruct, CShort(oPortIndex))
                    If Not oPortList.ContainsKey(oPortDepth) Then
                        'To preserve the original index so as to access port information at correct index before sorting
                        oPortList.Add(oPortDepth, oPortStruct)
                    Else
                        ' A repeated depth gets an offset of 0.0001 times the port index so the
                        ' key stays unique. For example, a second port of depth 10 at index 3 is
                        ' stored under 10.0003.
                        oPortList.Add(oPortDepth + (0.0001) * oPortIndex, oPortStruct)
                    End If
                ElseIf EvaluateToDouble(oCavity.GetPortDepth(CShort(oPortIndex))) = 0 And EvaluateToDouble(oCavity.GetPortDia(CShort(oPortIndex))) = 0 And oCavity.GetPortNetName(CShort(oPortIndex)) <> "" Then
                    CopyPortDatainPortStructure(oCavity, oPortStruct, CShort(oPortIndex))
                    oDummyPortList.Add(oPortIndex, oPortStruct)
                End If
            Next
        Else
            Dim oPortStruct As New Cavity.PortData
            CopyPortDatainPortStructure(oCavity, oPortStruct, 1)
            ' oPortDepth is never set on this path, so the single entry is keyed at 0. Only port 1
            ' is copied.
            oPortList.Add(oPortDepth, oPortStruct)
        End If
        Return oPortList
    End Function
End Class

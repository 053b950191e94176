' These members of Manifold write a tree of nodes and individual cavities into XML, and manage the
' manifold's collections of nets, cavities, undercuts, slots, O-rings, cutouts and emboss texts.
' The collections are 1-based and are read by position or by a name/ID scan. Most add and remove
' methods keep a matching mvarNumberOf... counter in step with the collection they change. Failed
' lookups do not throw: they append a line to StrErrorMessage, separated by vbCrLf, and return the
' type's default (Nothing, 0 or False). InsertCavityNode writes either a reduced or a full cavity
' record, depending on mvarWriteMinInfoInXML.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports VB6 = Microsoft.VisualBasic
Imports System.Runtime.InteropServices
Imports PrideLia

Partial Public Class Manifold
    'manifold

    Private Function AppendChild(ByRef PNode As Xml.XmlElement, ByRef oTreeNodes() As Net.NetTreeNode, ByRef xmlDoc As Xml.XmlDocument, ByRef trIndex As Short)
        ' Rebuilds the tree under PNode from oTreeNodes. The array must hold the nodes in
        ' depth-first order from index 1 (index 0 is never read), and trIndex is a shared cursor
        ' advanced across recursive calls. Example: entries 1=A (parent root), 2=B (parent A), 3=C
        ' (parent root), starting at trIndex 0. Root has 2 children, so A is taken at cursor 1;
        ' the recursion takes B at cursor 2; then C is taken at cursor 3.
        Dim CNode As Xml.XmlElement
        Dim oTrCount As Short
        oTrCount = 0
        Dim i As Short
        ' Counts matches over the whole array, comparing trimmed keys, but only the count is used;
        ' the actual children are taken from the consecutive entries after the cursor.
        For i = 0 To UBound(oTreeNodes) - 1
            If Trim(PNode.Attributes.GetNamedItem("Key").InnerText) = Trim(oTreeNodes(i + 1).ParentKey) Then
                oTrCount = oTrCount + 1
            End If
        Next
        For i = 0 To oTrCount - 1
            trIndex = trIndex + 1
            CNode = xmlDoc.CreateElement("Child_Node")
            PNode.AppendChild(CNode)
            CNode.SetAttribute("Text", oTreeNodes(trIndex).Text)
            CNode.SetAttribute("Key", oTreeNodes(trIndex).KeyValue)
            CNode.SetAttribute("Parent_Key", oTreeNodes(trIndex).ParentKey)
            ' Recursing before the next sibling consumes this child's whole subtree from the
            ' array, so the cursor lands on the next sibling.
            Call AppendChild(CNode, oTreeNodes, xmlDoc, trIndex)
        Next
        CNode = Nothing
    End Function



    ''' <summary>
    ''' Appends a Cavity element to oParentElem in that element's own document. In reduced mode
    ''' (mvarWriteMinInfoInXML True) it writes only the identity attributes and the port net/flow
    ''' data for NumberOfPorts ports. Otherwise it also writes geometry, steps, six ports,
    ''' connections, machining, callouts, free attributes and threads.
    ''' </summary>
    Private Sub InsertCavityNode(ByRef oParentElem As Xml.XmlElement, ByRef oCCavity As Cavity)
        'variables
        Dim sIdx As Short
        Dim xmlDoc As Xml.XmlDocument = oParentElem.OwnerDocument
        Dim Celem As Xml.XmlElement
        Dim Pelem As Xml.XmlElement
        Dim CavityElem As Xml.XmlElement = xmlDoc.CreateElement("Cavity")
        oParentElem.AppendChild(CavityElem)
        CavityElem.SetAttribute("Feature_Name", oCCavity.CavityFeatureName)
        CavityElem.SetAttribute("Cavity_GUID", oCCavity.CavityID)
        CavityElem.SetAttribute("Cavity_Type", oCCavity.CavityType)
        CavityElem.SetAttribute("Group_Type", oCCavity.GroupType)
        CavityElem.SetAttribute("Port_Count", oCCavity.NumberOfPorts)
        CavityElem.SetAttribute("Port_Application_Name", oCCavity.PortApplicationName)
        If Not mvarWriteMinInfoInXML Then
            CavityElem.SetAttribute("Is_SunCavity", oCCavity.IsSunCavity)
            CavityElem.SetAttribute("SUN_Cavity_Offset", oCCavity.OffsetDistance)
            CavityElem.SetAttribute("Is_Construction_Port", oCCavity.IsConstructionPort)
            CavityElem.SetAttribute("Plug_Head_Height", oCCavity.PlugHeadHeight)
            CavityElem.SetAttribute("Plug_Insertion_Depth", oCCavity.InsertionDepth)
            CavityElem.SetAttribute("Step_Count", oCCavity.NumberOfSteps)
            CavityElem.SetAttribute("Comments", oCCavity.Comments)
            CavityElem.SetAttribute("X_Dim", oCCavity.CavityXDim)
            CavityElem.SetAttribute("Y_Dim", oCCavity.CavityYDim)
            CavityElem.SetAttribute("Min_LS_Depth", oCCavity.MinLSDepth)
            CavityElem.SetAttribute("Max_LS_Depth", oCCavity.MaxLSDepth)
            ' An empty LSDepth is replaced by MinLSDepth on the cavity object itself, so the
            ' default persists after this call, not only in the XML.
            If oCCavity.LSDepth = "" Then oCCavity.LSDepth = oCCavity.MinLSDepth
            CavityElem.SetAttribute("LS_Depth", oCCavity.LSDepth)
            CavityElem.SetAttribute("LS_Circle_Number", oCCavity.LSCircleNumber)
            CavityElem.SetAttribute("Is_Active_Cavity", oCCavity.IsActiveCavity)
            CavityElem.SetAttribute("Max_Drill_Dia", oCCavity.MaxCircle12Dia)
            CavityElem.SetAttribute("Cavity_Machining_ID", oCCavity.CavityIDMachining)
            CavityElem.SetAttribute("Is_Dimensioned_From_This_Cavity", oCCavity.IsDimensionedFromThisCav)
            CavityElem.SetAttribute("Hole_ID", oCCavity.HoleID)
            CavityElem.SetAttribute("Maximum_Pressure", oCCavity.MaxPressure)
            CavityElem.SetAttribute("Max_Ellipse_Dia", oCCavity.MaxEllipseDia)
            CavityElem.SetAttribute("Thread_Port_Ratio", oCCavity.ThreadPortRatio)
            'Angle Information
            Celem = xmlDoc.CreateElement("Angle")
            Celem.SetAttribute("Alpha", oCCavity.AngleAlpha)
            Celem.SetAttribute("Beta", oCCavity.AngleBeta)
            CavityElem.AppendChild(Celem)
            'Center Information
            Celem = xmlDoc.CreateElement("Center")
            Celem.SetAttribute("X", oCCavity.CavityCenterModelCord.X)
            Celem.SetAttribute("Y", oCCavity.CavityCenterModelCord.Y)
            Celem.SetAttribute("Z", oCCavity.CavityCenterModelCord.Z)
            CavityElem.AppendChild(Celem)
            'Axis information
            Celem = xmlDoc.CreateElement("Axis")
            Celem.SetAttribute("X", oCCavity.CavityAxis.X)
            Celem.SetAttribute("Y", oCCavity.CavityAxis.Y)
            Celem.SetAttribute("Z", oCCavity.CavityAxis.Z)
            CavityElem.AppendChild(Celem)
            'steps information
            Pelem = xmlDoc.CreateElement("Step_Information")
            CavityElem.AppendChild(Pelem)
            ' With NumberOfSteps 0 the loop does not run and Step_Information stays empty.
            For sIdx = 0 To oCCavity.NumberOfSteps - 1
                Celem = xmlDoc.CreateElement("Step")
                ' The last step is written from circle slot 12 only when there is more than one
                ' step and Circle12Dia is set. Example: 4 steps with Circle12Dia filled write
                ' indices 0, 1, 2, then 12. With Circle12Dia empty they write 0 to 3.
                If (sIdx <> oCCavity.NumberOfSteps - 1) Or (oCCavity.NumberOfSteps = 1) Or (oCCavity.Circle12Dia = String.Empty) Then
                    Celem.SetAttribute("Index", sIdx)
                    Celem.SetAttribute("Diameter", oCCavity.GetCircleDia(sIdx))
                    Celem.SetAttribute("Depth", oCCavity.GetCircleDepth(sIdx))
                    Celem.SetAttribute("Angle", oCCavity.GetCircleAngle(sIdx))
                Else
                    Celem.SetAttribute("Index", 12)
                    Celem.SetAttribute("Diameter", oCCavity.GetCircleDia(12))
                    Celem.SetAttribute("Depth", oCCavity.GetCircleDepth(12))
                    Celem.SetAttribute("Angle", oCCavity.GetCircleAngle(12))
                End If
                Pelem.AppendChild(Celem)
            Next
        End If


        'Port Information
        Pelem = xmlDoc.CreateElement("Port_Information")
        CavityElem.AppendChild(Pelem)
        Dim pIdx As Short

        ' The full record always writes ports 1 to 6 whatever NumberOfPorts is; the reduced record
        ' writes exactly NumberOfPorts ports, none when that count is 0.
        Dim PortCount As Integer = 6
        If mvarWriteMinInfoInXML = True Then PortCount = oCCavity.NumberOfPorts
        For pIdx = 1 To PortCount
            Celem = xmlDoc.CreateElement("Port")
            Celem.SetAttribute("Index", pIdx)
            If Not mvarWriteMinInfoInXML Then
                Celem.SetAttribute("Diameter", oCCavity.GetPortDia(pIdx))
                ' A single-port cavity whose type is "PORT" (case-insensitive) reports its
                ' insertion depth as the port depth instead of the stored port depth.
                If oCCavity.NumberOfPorts = 1 And UCase(oCCavity.CavityType) = "PORT" Then
                    Celem.SetAttribute("Depth", oCCavity.InsertionDepth)
                Else
                    Celem.SetAttribute("Depth", oCCavity.GetPortDepth(pIdx))
                End If
                Celem.SetAttribute("Is_Bottom_Port", oCCavity.GetIsBottomPort(pIdx))
                Celem.SetAttribute("Connecting_Cavity", oCCavity.GetConnectingCavity(pIdx))
                Celem.SetAttribute("Connection_Hole_Size", oCCavity.GetPortConnHoleSize(pIdx))
                Celem.SetAttribute("Minimum_Hole_Size", oCCavity.GetPortMinConnHoleSize(pIdx))
                Celem.SetAttribute("Threaded_Port", oCCavity.GetPortIsThreadedPort(pIdx))
                Celem.SetAttribute("Connectivity", oCCavity.GetConnectedCavities(pIdx))
            End If
            ' These attributes are written in both modes, so consumers of the reduced record can
            ' still read net, flow and port flags.
            Celem.SetAttribute("Net_Name", oCCavity.GetPortNetName(pIdx))
            Celem.SetAttribute("Flow", oCCavity.GetPortFlow(pIdx))
            Celem.SetAttribute("Connection_Type", oCCavity.GetPortConnectionType(pIdx))
            Celem.SetAttribute("Is_Pilot", oCCavity.GetIsPilotPort(pIdx))
            Celem.SetAttribute("Is_Drain", oCCavity.GetIsDrainPort(pIdx))
            Celem.SetAttribute("IsBlocked", oCCavity.GetIsPortBlocked(pIdx))
            Celem.SetAttribute("DisplayName", oCCavity.GetPortDisplayName(pIdx))
            Pelem.AppendChild(Celem)
        Next pIdx


        If Not mvarWriteMinInfoInXML Then
            'connects with
            Pelem = xmlDoc.CreateElement("Connects_With")
            CavityElem.AppendChild(Pelem)
            Dim ConnectedCavitiesCol As Collection
            ConnectedCavitiesCol = oCCavity.GetConnectedCavitiesCol
            Dim oConnectedCavity As Cavity
            ' Index is the zero-based position in the collection, counting blank entries that are
            ' skipped. Items "A", "", "B" therefore give Index 0 and 2, so the written indices can
            ' have gaps.
            If ConnectedCavitiesCol.Count > 0 Then
                Dim IDX As Short
                For IDX = 1 To ConnectedCavitiesCol.Count
                    If ConnectedCavitiesCol.Item(IDX) <> "" Then
                        Celem = xmlDoc.CreateElement("Cavity")
                        Celem.SetAttribute("Index", IDX - 1)
                        Celem.SetAttribute("ComponentID", ConnectedCavitiesCol.Item(IDX))
                        ' The component ID is upper-cased before lookup; MachiningID is written
                        ' only when a matching cavity is found, so the attribute may be absent.
                        oConnectedCavity = GetCavityByComponentID(UCase(ConnectedCavitiesCol.Item(IDX)))
                        If Not oConnectedCavity Is Nothing Then
                            Celem.SetAttribute("MachiningID", oConnectedCavity.CavityIDMachining)
                            oConnectedCavity = Nothing
                        End If
                        Pelem.AppendChild(Celem)
                    End If
                Next IDX
            End If
            'machining operations information
            Pelem = xmlDoc.CreateElement("Machining_Operations")
            CavityElem.AppendChild(Pelem)
            ' The machining table is always seven rows: getter positions 1 to 7, written as Index
            ' 0 to 6, empty or not.
            For sIdx = 1 To 7
                Celem = xmlDoc.CreateElement("Row")
                Celem.SetAttribute("Index", sIdx - 1)
                Celem.SetAttribute("Operation", oCCavity.GetMachineOperation(sIdx))
                Celem.SetAttribute("Tool", oCCavity.GetMachineTool(sIdx))
                Celem.SetAttribute("Diameter", oCCavity.GetMachineDia(sIdx))
                Celem.SetAttribute("Depth", oCCavity.GetMachineDepth(sIdx))

                Pelem.AppendChild(Celem)
            Next sIdx

            'NBOM Callout Information
            Pelem = xmlDoc.CreateElement("NBOM_CallOut")
            CavityElem.AppendChild(Pelem)
            ' The callout table follows the same fixed seven-row, zero-based Index layout as the
            ' machining table.
            For sIdx = 1 To 7
                Celem = xmlDoc.CreateElement("Row")
                Celem.SetAttribute("Index", sIdx - 1)
                Celem.SetAttribute("Feature_Name", oCCavity.GetCallOutName(sIdx))
                Celem.SetAttribute("Code", oCCavity.GetCallOutCode(sIdx))
                Celem.SetAttribute("Diameter", oCCavity.GetCallOutDia(sIdx))
                Celem.SetAttribute("Depth", oCCavity.GetCallOutDepth(sIdx))
                Pelem.AppendChild(Celem)
            Next sIdx

            'Free Attributes Information 
            Pelem = xmlDoc.CreateElement("Free")
            CavityElem.AppendChild(Pelem)
            Pelem.SetAttribute("Free1", oCCavity.Free1)
            Pelem.SetAttribute("Free2", oCCavity.Free2)
            Pelem.SetAttribute("Free3", oCCavity.Free3)
            Pelem.SetAttribute("Free4", oCCavity.Free4)
            Pelem.SetAttribute("Free5", oCCavity.Free5)
            Pelem.SetAttribute("Free6", oCCavity.Free6)
            Pelem.SetAttribute("Free7", oCCavity.Free7)
            Pelem.SetAttribute("Free8", oCCavity.Free8)
            Pelem.SetAttribute("Free9", oCCavity.Free9)
            Pelem.SetAttribute("Free10", oCCavity.Free10)

            'Threads Information
            Pelem = xmlDoc.CreateElement("Thread")
            CavityElem.AppendChild(Pelem)
            Pelem.SetAttribute("Thread_Class_1", oCCavity.ThreadClass1)
            Pelem.SetAttribute("Thread_Pitch_1", oCCavity.ThreadPitch1)
            Pelem.SetAttribute("Thread_Size_1", oCCavity.ThreadSize1)
            Pelem.SetAttribute("Thread_Circle_1", oCCavity.ThreadCircle1)
            Pelem.SetAttribute("Thread_Class_2", oCCavity.ThreadClass2)
            Pelem.SetAttribute("Thread_Pitch_2", oCCavity.ThreadPitch2)
            Pelem.SetAttribute("Thread_Size_2", oCCavity.ThreadSize2)
            Pelem.SetAttribute("Thread_Circle_2", oCCavity.ThreadCircle2)
        End If

        xmlDoc = Nothing
        CavityElem = Nothing
        Pelem = Nothing
        Celem = Nothing
    End Sub
    ''' <summary>
    ''' Rejects a net whose trimmed name equals an existing trimmed name (case-sensitive) and
    ''' returns False without writing StrErrorMessage. Otherwise it appends the net and increments
    ''' mvarNumberOfNets.
    ''' </summary>
    Public Function AddNet(ByRef oNet As Net) As Boolean
        Dim Idx As Short
        Dim oCNet As Net


        For Idx = 1 To NetCollection.Count
            oCNet = NetCollection.Item(Idx)
            If Trim(oNet.NetName) = Trim(oCNet.NetName) Then
                AddNet = False
                Exit Function
            End If
        Next

        NetCollection.Add(oNet)
        mvarNumberOfNets = mvarNumberOfNets + 1


        AddNet = True
    End Function
    Public Function GetNet(ByVal Index As Short) As Net
        ' Only positions 1 to Count are valid; on rejection the error is logged and the function
        ' returns Nothing.
        If Index = 0 Or Index > NetCollection.Count Then
            If StrErrorMessage <> "" Then
                StrErrorMessage = StrErrorMessage & vbCrLf & "Invalid Index :" & Index
            Else
                StrErrorMessage = "Invalid Index :" & Index
            End If
        Else
            GetNet = NetCollection.Item(Index)
        End If
    End Function
    ''' <summary>
    ''' Compares names exactly, without trimming, unlike AddNet and IsNetExist. A name stored with
    ''' padding is therefore not found here.
    ''' </summary>
    Public Function GetNetByName(ByVal NetName As String) As Net
        Dim Idx As Short
        Dim oCNet As Net
        For Idx = 1 To NetCollection.Count
            oCNet = NetCollection.Item(Idx)
            If oCNet.NetName = NetName Then
                GetNetByName = oCNet
                Exit Function
            End If
        Next
        If StrErrorMessage <> "" Then
            StrErrorMessage = StrErrorMessage & vbCrLf & "Net :" & NetName & " does not exist"
        Else
            StrErrorMessage = "Net :" & NetName & " does not exist"
        End If
    End Function

    ''' <summary>
    ''' Removes by position; later nets shift down by one, so positions held by callers become
    ''' stale.
    ''' </summary>
    Public Function RemoveNet(ByVal nIndex As Short) As Boolean
        If nIndex < 1 Or nIndex > NetCollection.Count Then
            If StrErrorMessage <> "" Then
                StrErrorMessage = StrErrorMessage & vbCrLf & "Invalid Index " & nIndex
            Else
                StrErrorMessage = "Invalid Index " & nIndex
            End If
            RemoveNet = False
        Else
            NetCollection.Remove(nIndex)
            mvarNumberOfNets = mvarNumberOfNets - 1
            RemoveNet = True
        End If
    End Function

    Public Function RemoveNetByName(ByVal nName As String) As Boolean
        Dim ncount As Short

        'loops through the member comps
        For ncount = 1 To NetCollection.Count
            ' Only the first net with a matching trimmed name is removed before returning.
            If Trim(CType(NetCollection.Item(ncount), Net).NetName) = Trim(nName) Then
                NetCollection.Remove((ncount))
                mvarNumberOfNets = mvarNumberOfNets - 1
                Return True
            End If
        Next

        'not found
        If StrErrorMessage <> "" Then
            StrErrorMessage = StrErrorMessage & vbCrLf & "Net: " & nName & " does not exist "
        Else
            StrErrorMessage = "Net: " & nName & " does not exist "
        End If
        Return False
    End Function
    ''' <summary>
    ''' Returns 0 when the index is out of range, so callers must check StrErrorMessage to tell a
    ''' failure from a stored colour of 0.
    ''' </summary>
    Public Function GetNetColorByIndex(ByVal nIndex As Short) As Integer
        If nIndex < 1 Or nIndex > NetCollection.Count Then
            If StrErrorMessage <> "" Then
                StrErrorMessage = StrErrorMessage & vbCrLf & "Invalid Index " & nIndex
            Else
                StrErrorMessage = "Invalid Index " & nIndex
            End If
        Else
            GetNetColorByIndex = CType(NetCollection.Item(nIndex), Net).Netcolor

        End If
    End Function
    Public Function GetNetColorByName(ByVal NetName As String) As Integer
        Dim oNet As Net
        Dim nIdx As Short
        For nIdx = 1 To NetCollection.Count
            oNet = NetCollection.Item(nIdx)
            If Trim(NetName) = Trim(oNet.NetName) Then
                ' Trim turns the colour into a string, and the late-bound return converts it back
                ' to Integer.
                GetNetColorByName = Trim(oNet.Netcolor)
                Exit Function
            End If
        Next nIdx
        ' Not found also yields 0, in addition to the logged message.
        If StrErrorMessage <> "" Then
            StrErrorMessage = StrErrorMessage & vbCrLf & "Net: " & NetName & " does not exist "
        Else
            StrErrorMessage = "Net: " & NetName & " does not exist "
        End If
    End Function

    ''' <summary>
    ''' Swaps in a new Collection instead of clearing the old one, so any caller holding the old
    ''' collection still sees the old nets.
    ''' </summary>
    Public Function RemoveAllNets() As Boolean

        On Error GoTo ErrTrap

        NetCollection = Nothing
        NetCollection = New Collection
        mvarNumberOfNets = 0
        Return True
' Reached only on error, because the success path returns before the label.
ErrTrap:
        RemoveAllNets = False
    End Function
    Public Function RemoveAllEmbossTexts() As Boolean
        ' When the collection is Nothing, nothing is cleared and the result is False.
        If mvarembossTextCollection IsNot Nothing Then
            mvarNumberOfEmbossText = 0
            mvarembossTextCollection.Clear()
            RemoveAllEmbossTexts = True
        End If
    End Function

    ''' <summary>
    ''' A trimmed-name check that logs nothing, suitable for testing before AddNet.
    ''' </summary>
    Public Function IsNetExist( _
ByVal NetName As String) As Boolean

        Dim Idx As Short
        Dim oCNet As Net
        For Idx = 1 To NetCollection.Count
            oCNet = NetCollection.Item(Idx)
            If Trim(oCNet.NetName) = Trim(NetName) Then
                IsNetExist = True
                Exit Function
            End If
        Next
        IsNetExist = False
    End Function
    ''' <summary>
    ''' Cavities are appended without any duplicate check and the result is always True; the same
    ''' holds for undercuts, slots and O-rings below.
    ''' </summary>
    Public Function AddCavity(ByRef ooCCavity As Cavity) As Boolean
        CavityCollection.Add(ooCCavity)
        mvarNumberOfCavities = mvarNumberOfCavities + 1
        Return True

    End Function
    Public Function AddUnderCut( _
             ByVal oUnderCut As CUnderCut) As Boolean



        UnderCutCollection.Add(oUnderCut)
        mvarNumberofUnderCut = mvarNumberofUnderCut + 1
        Return True


    End Function

    Public Function AddSlot(ByVal oSlot As CSlot) As Boolean


        SlotCollection.Add(oSlot)
        mvarNumberOfSlot = mvarNumberOfSlot + 1
        Return True


    End Function
    Public Function AddOring(ByVal oORing As CORing) As Boolean


        OringCollection.Add(oORing)
        mvarNumberOfOring = mvarNumberOfOring + 1
        Return True


    End Function
    ''' <summary>
    ''' Cutouts have no counter field; their counts are derived from the collection by type.
    ''' </summary>
    Public Sub AddCutout(ByVal objCutout As MDToolsCutoutFeature)
        CutoutCollection.Add(objCutout)
    End Sub
    'Property: Cutout
    Public Function GetCutout(ByVal index As Short) As MDToolsCutoutFeature
        ' Out-of-range or empty requests return Nothing without logging to StrErrorMessage, unlike
        ' the other getters.
        If CutoutCollection.Count < 1 Then
            GetCutout = Nothing
        ElseIf index > 0 And index <= CutoutCollection.Count Then
            GetCutout = CutoutCollection.Item(index)
        Else
            GetCutout = Nothing
        End If
    End Function
    ''' <summary>
    ''' Counts only Rectangular cutouts, not every entry. Together with GetChamferCount it can be
    ''' less than the collection's Count if other types are stored.
    ''' </summary>
    Public Function GetCutoutCount() As Short
        Dim i As Integer
        If Not CutoutCollection Is Nothing Then
            Dim counter As Integer = 0
            If CutoutCollection.Count > 0 Then
                For i = 1 To CutoutCollection.Count
                    If CutoutCollection.Item(i).FeatureType = vmCutoutType.Rectangular Then
                        counter = counter + 1
                    End If
                Next
            End If
            GetCutoutCount = counter
        Else
            GetCutoutCount = 0
        End If
    End Function
    ''' <summary>
    ''' Counts only Chamfer cutouts; returns 0 when the collection is Nothing or empty.
    ''' </summary>
    Public Function GetChamferCount() As Short
        Dim i As Integer
        If Not CutoutCollection Is Nothing Then
            Dim counter As Integer = 0
            If CutoutCollection.Count > 0 Then
                For i = 1 To CutoutCollection.Count
                    If CutoutCollection.Item(i).FeatureType = vmCutoutType.Chamfer Then
                        counter = counter + 1
                    End If
                Next
            End If
            GetChamferCount = counter
        Else
            GetChamferCount = 0
        End If
    End Function

    Public Function GetUnderCut(ByVal Index As Short) As CUnderCut



        ' Position 0 or beyond Count is logged and the result is Nothing.
        If Index = 0 Or Index > UnderCutCollection.Count Then
            If StrErrorMessage <> "" Then
                StrErrorMessage = StrErrorMessage & vbCrLf & "Invalid Index " & Index
            Else
                StrErrorMessage = "Invalid Index " & Index
            End If
        Else
            GetUnderCut = UnderCutCollection.Item(Index)
        End If


    End Function
    ''' <summary>
    ''' Clears the collection and resets the undercut counter together; any exception returns False.
    ''' </summary>
    Public Function RemoveAllUnderCuts() As Boolean

        Try
            UnderCutCollection.Clear()
            mvarNumberofUnderCut = 0
            RemoveAllUnderCuts = True
        Catch ex As Exception
            RemoveAllUnderCuts = False
        End Try

    End Function
    ''' <summary>
    ''' Clears cutouts; there is no counter to reset because cutout counts are computed on demand.
    ''' </summary>
    Public Function RemoveAllCutouts() As Boolean

        Try
            CutoutCollection.Clear()
            RemoveAllCutouts = True
        Catch ex As Exception
            RemoveAllCutouts = False
        End Try
    End Function

    ''' <summary>
    ''' Logs an invalid position and returns False; on a valid one it removes the undercut and
    ''' decrements mvarNumberofUnderCut. An exception leaves the result False with no message.
    ''' </summary>
    Public Function RemoveUnderCut(ByVal Index As Short) As Boolean

        'removes a member component

        Try

            'ignore invalid index
            If Index = 0 Or Index > UnderCutCollection.Count Then
                'exit
                If StrErrorMessage <> "" Then
                    StrErrorMessage = StrErrorMessage & vbCrLf & "Invalid Index: " & Index
                Else
                    StrErrorMessage = "Invalid Index: " & Index
                End If
                RemoveUnderCut = False
                Exit Function
            End If

            'removes the undercut
            UnderCutCollection.Remove(Index)
            mvarNumberofUnderCut = mvarNumberofUnderCut - 1

            RemoveUnderCut = True
        Catch ex As Exception

        End Try
    End Function
    Public Function GetSlot(ByVal Index As Short) As CSlot



        ' Uses the same range rule and logging as the other positional getters.
        If Index = 0 Or Index > SlotCollection.Count Then
            If StrErrorMessage <> "" Then
                StrErrorMessage = StrErrorMessage & vbCrLf & "Invalid Index " & Index
            Else
                StrErrorMessage = "Invalid Index " & Index
            End If
        Else
            GetSlot = SlotCollection.Item(Index)
        End If

    End Function
    Public Function GetOring(ByVal Index As Short) As CORing
        If Index = 0 Or Index > OringCollection.Count Then
            If StrErrorMessage <> "" Then
                StrErrorMessage = StrErrorMessage & vbCrLf & "Invalid Index " & Index
            Else
                StrErrorMessage = "Invalid Index " & Index
            End If
        Else
            GetOring = OringCollection.Item(Index)
        End If

    End Function
    ''' <summary>
    ''' Positional access matching the order in which AddCavity appended the cavities.
    ''' </summary>
    Public Function GetCavity(ByVal Index As Short) As Cavity
        If Index = 0 Or Index > CavityCollection.Count Then
            If StrErrorMessage <> "" Then
                StrErrorMessage = StrErrorMessage & vbCrLf & "Invalid Index " & Index
            Else
                StrErrorMessage = "Invalid Index " & Index
            End If
        Else
            GetCavity = CavityCollection.Item(Index)
        End If

    End Function
    ''' <summary>
    ''' Matches CavityID exactly (no trim, case-sensitive) and returns the first match; when nothing
    ''' matches it logs a message and returns Nothing.
    ''' </summary>
    Public Function GetCavityByCavityID(ByVal CavityID As String) As Cavity
        Dim oCCavity As Cavity

        Dim IDX As Short
        For IDX = 1 To CavityCollection.Count
            oCCavity = CavityCollection.Item(IDX)
            If oCCavity.CavityID = CavityID Then
                GetCavityByCavityID = oCCavity
                Exit Function
            End If
        Next
        If StrErrorMessage <> "" Then
            StrErrorMessage = StrErrorMessage & vbCrLf & "Cavity ID : " & CavityID & " does not exist"
        Else
            StrErrorMessage = "Cavity ID : " & CavityID & " does not exist"
        End If

        GetCavityByCavityID = Nothing
    End Function

End Class

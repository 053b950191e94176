' Keeps the manifold's feature lists (nets, cavities, undercuts, slots, O-rings, cutouts and
' emboss texts) and writes cavities and a key/parent-key tree into XML. Each list is a 1-based
' collection paired with a counter field that the add and remove methods keep equal to the
' collection's count. Index and name lookups that fail return Nothing, False or 0 and append a
' message to StrErrorMessage, joining messages with vbCrLf so several failures pile up. The XML
' writers build elements through the OwnerDocument of the element passed in. The
' mvarWriteMinInfoInXML flag decides how much of each cavity is written.
Option Strict Off
Option Explicit On


Imports VB = Microsoft.VisualBasic
Imports System.Collections.ObjectModel
Imports Scripting
Imports System.Runtime.InteropServices
Imports PrideLia.Model3DLib
Imports PrideLia.VESTExceptions

Partial Public Class Manifold


#Region " Feature Related "

    ''' <summary>
    ''' Builds the XML subtree under PNode from a flat array of tree nodes, with trIndex as a shared
    ''' cursor that the recursion advances. It first counts how many entries name PNode's Key as
    ''' their ParentKey. It then consumes exactly that many entries that follow the cursor, not the
    ''' matched entries themselves. The array must therefore be in depth-first order, with each
    ''' child's subtree directly after it. Example: root key R, (1)=A parent R, (2)=A1 parent A,
    ''' (3)=B parent R, starting with trIndex=0: R counts 2, takes A, recursion on A takes A1, then
    ''' R takes B.
    ''' </summary>
    Private Function AppendChild(ByRef PNode As Xml.XmlElement, ByRef oTreeNodes() As Net.NetTreeNode, ByRef xmlDoc As Xml.XmlDocument, ByRef trIndex As Short)
        Dim itemp As Short
        Dim PNodelist As Xml.XmlNodeList
        Dim childNode As Xml.XmlNode
        Dim val As Short
        Dim x As Short
        Dim parent As Xml.XmlElement
        x = 0
        ' Entries 1 through UBound are compared, with keys trimmed, so element 0 is never counted
        ' as a child; the caller's cursor starts at the index of PNode's own entry.
        For itemp = 0 To UBound(oTreeNodes) - 1
            If Trim(PNode.Attributes.GetNamedItem("Key").InnerText) = Trim(oTreeNodes(itemp + 1).ParentKey) Then
                x = x + 1
            End If
        Next

        For val = 0 To x - 1
            ' The cursor is incremented before it is read and is passed ByRef, so once the
            ' recursive call returns it points past the whole subtree of the previous child.
            trIndex = trIndex + 1
            parent = xmlDoc.CreateElement("Child_Node")
            PNode.AppendChild(parent)
            parent.SetAttribute("Text", oTreeNodes(trIndex).Text)
            parent.SetAttribute("Key", oTreeNodes(trIndex).KeyValue)
            parent.SetAttribute("Parent_Key", oTreeNodes(trIndex).ParentKey)
            ' With zero matching children the recursive call adds nothing, which ends the descent
            ' at leaf entries.
            AppendChild(parent, oTreeNodes, xmlDoc, trIndex)
        Next
        PNodelist = Nothing
        childNode = Nothing
        parent = Nothing

    End Function

    ''' <summary>
    ''' Appends one Cavity element with identity attributes, then one of two layouts. In minimal
    ''' mode (mvarWriteMinInfoInXML True) only the port net, flow and flag attributes are written,
    ''' for NumberOfPorts ports. In full mode it adds geometry, steps, six port rows with
    ''' dimensions, the connected cavities, machining operations, callouts, free fields and thread
    ''' data.
    ''' </summary>
    Private Sub InsertCavityNode(ByRef oParentElem As Xml.XmlElement, ByRef oCCavity As Cavity)
        ' 
        ' This sub fills the XmlElement passed with the values corresponding to the
        ' properties of the Cavity object.  Every attribute is added as its typed equivalent    
        Dim _xmlElem As Xml.XmlElement
        Dim i As Short
        Dim cavityNode As Xml.XmlElement
        Dim noOfPorts As Integer
        Dim portInfoNode As Xml.XmlElement
        Dim xmlDoc As Xml.XmlDocument
        'initilize the document
        xmlDoc = oParentElem.OwnerDocument
        'add parent node
        cavityNode = xmlDoc.CreateElement("Cavity")
        oParentElem.AppendChild(cavityNode)
        cavityNode.SetAttribute("Feature_Name", oCCavity.CavityFeatureName)
        cavityNode.SetAttribute("Cavity_GUID", oCCavity.CavityID)
        cavityNode.SetAttribute("Cavity_Type", oCCavity.CavityType)
        cavityNode.SetAttribute("Group_Type", CStr(oCCavity.GroupType))
        cavityNode.SetAttribute("Port_Count", oCCavity.NumberOfPorts)
        cavityNode.SetAttribute("Port_Application_Name", oCCavity.PortApplicationName)
        ' Everything from here to the end of this If is written only in full mode.
        If mvarWriteMinInfoInXML = False Then
            cavityNode.SetAttribute("Is_SunCavity", CStr(oCCavity.IsSunCavity))
            cavityNode.SetAttribute("SUN_Cavity_Offset", oCCavity.OffsetDistance)
            cavityNode.SetAttribute("Is_Construction_Port", CStr(oCCavity.IsConstructionPort))
            cavityNode.SetAttribute("Plug_Head_Height", oCCavity.PlugHeadHeight)
            cavityNode.SetAttribute("Plug_Insertion_Depth", oCCavity.InsertionDepth)
            'The step count is written instead of a bore count
            cavityNode.SetAttribute("Step_Count", CStr(oCCavity.NumberOfSteps))
            cavityNode.SetAttribute("Comments", oCCavity.Comments)
            cavityNode.SetAttribute("X_Dim", oCCavity.CavityXDim)
            cavityNode.SetAttribute("Y_Dim", oCCavity.CavityYDim)
            cavityNode.SetAttribute("Min_LS_Depth", oCCavity.MinLSDepth)
            cavityNode.SetAttribute("Max_LS_Depth", oCCavity.MaxLSDepth)
            ' This assignment changes the cavity object as well as the XML: after a full write, an
            ' empty LSDepth holds MinLSDepth.
            If oCCavity.LSDepth = "" Then
                oCCavity.LSDepth = oCCavity.MinLSDepth
            End If
            cavityNode.SetAttribute("LS_Depth", oCCavity.LSDepth)
            cavityNode.SetAttribute("LS_Circle_Number", oCCavity.LSCircleNumber)
            cavityNode.SetAttribute("Is_Active_Cavity", CStr(oCCavity.IsActiveCavity))
            cavityNode.SetAttribute("Max_Drill_Dia", oCCavity.MaxCircle12Dia)
            cavityNode.SetAttribute("Cavity_Machining_ID", oCCavity.CavityIDMachining)
            cavityNode.SetAttribute("Is_Dimensioned_From_This_Cavity", CStr(oCCavity.IsDimensionedFromThisCav)) 'B20
            cavityNode.SetAttribute("Hole_ID", oCCavity.HoleID)
            cavityNode.SetAttribute("Maximum_Pressure", oCCavity.MaxPressure)
            cavityNode.SetAttribute("Max_Ellipse_Dia", oCCavity.MaxEllipseDia)     '398
            cavityNode.SetAttribute("Thread_Port_Ratio", oCCavity.ThreadPortRatio)  ' Product Enhancement

            'Angle Information
            _xmlElem = xmlDoc.CreateElement("Angle")
            _xmlElem.SetAttribute("Alpha", oCCavity.AngleAlpha)
            _xmlElem.SetAttribute("Beta", oCCavity.AngleBeta)
            cavityNode.AppendChild(_xmlElem)


            'Center Information
            _xmlElem = xmlDoc.CreateElement("Center")
            _xmlElem.SetAttribute("X", oCCavity.CavityCenterModelCord.X)
            _xmlElem.SetAttribute("Y", oCCavity.CavityCenterModelCord.Y)
            _xmlElem.SetAttribute("Z", oCCavity.CavityCenterModelCord.Z)
            cavityNode.AppendChild(_xmlElem)

            'Axis Information
            _xmlElem = xmlDoc.CreateElement("Axis")
            _xmlElem.SetAttribute("X", oCCavity.CavityAxis.X)
            _xmlElem.SetAttribute("Y", oCCavity.CavityAxis.Y)
            _xmlElem.SetAttribute("Z", oCCavity.CavityAxis.Z)
            cavityNode.AppendChild(_xmlElem)

            ' The Step_Information container gets one Step child for each step; with NumberOfSteps
            ' at 0 or less it stays empty.
            portInfoNode = xmlDoc.CreateElement("Step_Information")
            cavityNode.AppendChild(portInfoNode)

            'Step Information
            For i = 0 To (oCCavity.NumberOfSteps - 1)
                ' The last step is written from circle 12 with Index 12 when there is more than
                ' one step and Circle12Dia is not empty. Example: NumberOfSteps=3 with Circle12Dia
                ' set gives Index values 0, 1, 12; with Circle12Dia empty they are 0, 1, 2. A
                ' single step is always index 0.
                _xmlElem = xmlDoc.CreateElement("Step")
                'Added as per AutoCAD Bore Problem. Narrow Bore is labelled as 12th Bore.
                If (i <> (oCCavity.NumberOfSteps - 1)) Or oCCavity.NumberOfSteps = 1 Or oCCavity.Circle12Dia = String.Empty Then
                    _xmlElem.SetAttribute("Index", i)
                    _xmlElem.SetAttribute("Diameter", oCCavity.GetCircleDia(i))
                    _xmlElem.SetAttribute("Depth", oCCavity.GetCircleDepth(i))
                    _xmlElem.SetAttribute("Angle", oCCavity.GetCircleAngle(i))
                Else
                    _xmlElem.SetAttribute("Index", 12)
                    _xmlElem.SetAttribute("Diameter", oCCavity.GetCircleDia(12))
                    _xmlElem.SetAttribute("Depth", oCCavity.GetCircleDepth(12))
                    _xmlElem.SetAttribute("Angle", oCCavity.GetCircleAngle(12))
                End If
                portInfoNode.AppendChild(_xmlElem)
            Next
        End If

        'Port Information
        portInfoNode = xmlDoc.CreateElement("Port_Information")
        cavityNode.AppendChild(portInfoNode)
        ' Full mode always writes six port rows whatever NumberOfPorts is. Minimal mode writes
        ' exactly NumberOfPorts rows, so 2 ports gives rows 1 and 2 and 0 ports gives none.
        noOfPorts = 6
        If mvarWriteMinInfoInXML = True Then
            noOfPorts = oCCavity.NumberOfPorts
        End If
        For i = 1 To noOfPorts
            _xmlElem = xmlDoc.CreateElement("Port")
            ' Port rows use the 1-based port number as their Index, unlike Step rows and the rows
            ' that follow, which start at 0.
            _xmlElem.SetAttribute("Index", i)
            If Not mvarWriteMinInfoInXML Then
                ' Diameter, depth, connection-hole and connectivity data appear only in full mode.
                _xmlElem.SetAttribute("Diameter", oCCavity.GetPortDia(i))
                'depth for a single port of type PORT is the insertion depth
                If oCCavity.NumberOfPorts = 1 And UCase(oCCavity.CavityType) = "PORT" Then
                    ' With one port and a cavity type of PORT in any letter case, the insertion
                    ' depth replaces the port depth for that row.
                    _xmlElem.SetAttribute("Depth", oCCavity.InsertionDepth)
                Else
                    _xmlElem.SetAttribute("Depth", oCCavity.GetPortDepth(i))
                End If

                _xmlElem.SetAttribute("Is_Bottom_Port", oCCavity.GetIsBottomPort(i))
                _xmlElem.SetAttribute("Connecting_Cavity", oCCavity.GetConnectingCavity(i))
                _xmlElem.SetAttribute("Connection_Hole_Size", oCCavity.GetPortConnHoleSize(i))
                _xmlElem.SetAttribute("Minimum_Hole_Size", oCCavity.GetPortMinConnHoleSize(i))
                _xmlElem.SetAttribute("Threaded_Port", CStr(oCCavity.GetPortIsThreadedPort(i)))
                _xmlElem.SetAttribute("Connectivity", oCCavity.GetConnectedCavities(i))

            End If
            ' The net, flow, connection-type, pilot, drain, blocked and display-name attributes
            ' are written in both modes.
            _xmlElem.SetAttribute("Net_Name", oCCavity.GetPortNetName(i))
            _xmlElem.SetAttribute("Flow", CStr(oCCavity.GetPortFlow(i)))
            _xmlElem.SetAttribute("Connection_Type", oCCavity.GetPortConnectionType(i))
            _xmlElem.SetAttribute("Is_Pilot", CStr(oCCavity.GetIsPilotPort(i)))
            _xmlElem.SetAttribute("Is_Drain", CStr(oCCavity.GetIsDrainPort(i)))
            _xmlElem.SetAttribute("IsBlocked", CStr(oCCavity.GetIsPortBlocked(i)))
            _xmlElem.SetAttribute("DisplayName", oCCavity.GetPortDisplayName(i))

            portInfoNode.AppendChild(_xmlElem)
        Next

        If mvarWriteMinInfoInXML = False Then
            portInfoNode = xmlDoc.CreateElement("Connects_With")
            cavityNode.AppendChild(portInfoNode)

            'Connects with cavity information
            Dim connecCavCol As Collection
            ' The connected cavities come back as a 1-based Collection of component ID strings.
            connecCavCol = CType(oCCavity.GetConnectedCavitiesCol(), Collection)
            If connecCavCol.Count > 0 Then
                For i = 1 To connecCavCol.Count
                    ' Empty entries are skipped, but Index keeps the position from the collection.
                    ' Example: entries "A", "", "B" produce Cavity rows with Index 0 and 2.
                    If connecCavCol(i) <> "" Then
                        _xmlElem = xmlDoc.CreateElement("Cavity")
                        _xmlElem.SetAttribute("Index", i - 1)
                        _xmlElem.SetAttribute("ComponentID", connecCavCol(i))
                        'below code is used to get correct bore information while writing z.xml. F 616
                        Dim objCavity As Cavity
                        ' The lookup key is upper-cased and GetCavityByComponentID compares it as
                        ' given, so it matches only a cavity whose stored ComponentID or feature
                        ' name equals the upper-cased text. When nothing matches, the MachiningID
                        ' attribute is left off.
                        objCavity = GetCavityByComponentID(UCase(connecCavCol(i)))
                        If Not objCavity Is Nothing Then
                            _xmlElem.SetAttribute("MachiningID", objCavity.CavityIDMachining)
                            objCavity = Nothing
                        End If
                        portInfoNode.AppendChild(_xmlElem)
                    End If
                Next i
            End If
            'Machining Operations Information
            portInfoNode = xmlDoc.CreateElement("Machining_Operations")
            cavityNode.AppendChild(portInfoNode)
            ' The seven machining slots, numbered 1 to 7, are written with Index 0 to 6; the
            ' callout rows below follow the same mapping.
            For i = 1 To 7
                _xmlElem = xmlDoc.CreateElement("Row")
                _xmlElem.SetAttribute("Index", i - 1)
                _xmlElem.SetAttribute("Operation", oCCavity.GetMachineOperation(i))
                _xmlElem.SetAttribute("Tool", oCCavity.GetMachineTool(i))
                _xmlElem.SetAttribute("Diameter", oCCavity.GetMachineDia(i))
                _xmlElem.SetAttribute("Depth", oCCavity.GetMachineDepth(i))
                portInfoNode.AppendChild(_xmlElem)
            Next i
            'NBOM Callout Information
            portInfoNode = xmlDoc.CreateElement("NBOM_CallOut")
            cavityNode.AppendChild(portInfoNode)

            i = 0
            For i = 1 To 7
                _xmlElem = xmlDoc.CreateElement("Row")
                _xmlElem.SetAttribute("Index", i - 1)
                _xmlElem.SetAttribute("Feature_Name", oCCavity.GetCallOutName(i))
                _xmlElem.SetAttribute("Code", oCCavity.GetCallOutCode(i))
                _xmlElem.SetAttribute("Diameter", oCCavity.GetCallOutDia(i))
                _xmlElem.SetAttribute("Depth", oCCavity.GetCallOutDepth(i))
                portInfoNode.AppendChild(_xmlElem)
            Next i

            'Free field Information
            portInfoNode = xmlDoc.CreateElement("Free")
            cavityNode.AppendChild(portInfoNode)
            portInfoNode.SetAttribute("Free1", oCCavity.Free1)
            portInfoNode.SetAttribute("Free2", oCCavity.Free2)
            portInfoNode.SetAttribute("Free3", oCCavity.Free3)
            portInfoNode.SetAttribute("Free4", oCCavity.Free4)
            portInfoNode.SetAttribute("Free5", oCCavity.Free5)
            portInfoNode.SetAttribute("Free6", oCCavity.Free6)
            portInfoNode.SetAttribute("Free7", oCCavity.Free7)
            portInfoNode.SetAttribute("Free8", oCCavity.Free8)
            portInfoNode.SetAttribute("Free9", oCCavity.Free9)
            portInfoNode.SetAttribute("Free10", oCCavity.Free10)

            'Thread Information
            portInfoNode = xmlDoc.CreateElement("Thread")
            cavityNode.AppendChild(portInfoNode)
            portInfoNode.SetAttribute("Thread_Class_1", oCCavity.ThreadClass1)
            portInfoNode.SetAttribute("Thread_Pitch_1", oCCavity.ThreadPitch1)
            portInfoNode.SetAttribute("Thread_Size_1", oCCavity.ThreadSize1)
            portInfoNode.SetAttribute("Thread_Circle_1", oCCavity.ThreadCircle1)
            portInfoNode.SetAttribute("Thread_Class_2", oCCavity.ThreadClass2)
            portInfoNode.SetAttribute("Thread_Pitch_2", oCCavity.ThreadPitch2)
            portInfoNode.SetAttribute("Thread_Size_2", oCCavity.ThreadSize2)
            portInfoNode.SetAttribute("Thread_Circle_2", oCCavity.ThreadCircle2)

        End If
        xmlDoc = Nothing
        cavityNode = Nothing
        portInfoNode = Nothing
        _xmlElem = Nothing
    End Sub

    'Adds a Net to the Collection
    Public Function AddNet(ByRef oNet As Net) As Boolean
        'a Net with the same name is not added again
        Dim oChkNet As Net
        Dim i As Short
        For i = 1 To NetCollection.Count
            oChkNet = NetCollection.Item(i)
            If Trim(oNet.NetName) = Trim(oChkNet.NetName) Then
                Return False
            End If
        Next
        NetCollection.Add(oNet)
        ' mvarNumberOfNets is increased only after a successful Add, so it stays equal to
        ' NetCollection.Count.
        mvarNumberOfNets = mvarNumberOfNets + 1
        Return True

    End Function
    'Retrieves the Net Based on the index
    Public Function GetNet(ByVal Index As Short) As Net
        ' Valid indexes run from 1 to Count. For 0 or for an index above Count the function
        ' returns Nothing and appends "Invalid Index :n" to any earlier message.
        If Index = 0 Or Index > NetCollection.Count Then
            If StrErrorMessage <> "" Then
                StrErrorMessage = StrErrorMessage & vbCrLf & "Invalid Index :" & CStr(Index)
            Else
                StrErrorMessage = "Invalid Index :" & CStr(Index)
            End If
            Exit Function
        End If
        GetNet = NetCollection.Item(Index)
    End Function
    'Retrieves the Net Based on the Netname
    Public Function GetNetByName(ByVal NetName As String) As Net
        Dim i As Short
        Dim _oNet As Net
        For i = 1 To NetCollection.Count
            _oNet = NetCollection.Item(i)
            ' Names are compared untrimmed here, unlike AddNet and IsNetExist, so " N1" is not
            ' found even though AddNet treats it as "N1". The first matching net is returned.
            If _oNet.NetName = NetName Then
                GetNetByName = _oNet
                Exit Function
            End If
        Next
        If StrErrorMessage <> "" Then
            StrErrorMessage = StrErrorMessage & vbCrLf & "Net :" & NetName & " does not exist"
        Else
            StrErrorMessage = "Net :" & NetName & " does not exist"
        End If
    End Function
    'Removes the Net Based on the index
    Public Function RemoveNet(ByVal nIndex As Short) As Boolean
        ' Both bounds are checked here, so negative indexes are also refused with a message and
        ' False.
        If nIndex < 1 Or nIndex > NetCollection.Count Then
            If StrErrorMessage <> "" Then
                StrErrorMessage = StrErrorMessage & vbCrLf & "Invalid Index " & CStr(nIndex)
            Else
                StrErrorMessage = "Invalid Index " & CStr(nIndex)
            End If
            RemoveNet = False
            Exit Function
        End If

        ' The counter is decreased only after the collection removal succeeds, keeping the two
        ' equal.
        NetCollection.Remove(nIndex)
        mvarNumberOfNets = mvarNumberOfNets - 1
        RemoveNet = True
    End Function

    ''' <summary>
    ''' Removes only the first net whose trimmed name matches. Leaving the function right after
    ''' Remove means the loop never reads the shifted indexes.
    ''' </summary>
    Public Function RemoveNetByName(ByVal nName As String) As Boolean
        Dim i As Short
        Dim _oNet As Net
        For i = 1 To NetCollection.Count
            _oNet = NetCollection.Item(i)
            If Trim(_oNet.NetName) = Trim(nName) Then
                NetCollection.Remove(i)
                mvarNumberOfNets = mvarNumberOfNets - 1
                RemoveNetByName = True
                Exit Function
            End If
        Next
        If StrErrorMessage <> "" Then
            StrErrorMessage = StrErrorMessage & vbCrLf & "Net: " & nName & " does not exist "
        Else
            StrErrorMessage = "Net: " & nName & " does not exist "
        End If
        RemoveNetByName = False
    End Function

    ''' <summary>
    ''' Returns the net's colour. When the index is out of range it returns 0, the Integer default,
    ''' which callers cannot tell apart from a colour value of 0 without checking StrErrorMessage.
    ''' </summary>
    Public Function GetNetColorByIndex(ByVal nIndex As Short) As Integer
        Dim _oNet As Net
        If nIndex < 1 Or nIndex > NetCollection.Count Then
            If StrErrorMessage <> "" Then
                StrErrorMessage = StrErrorMessage & vbCrLf & "Invalid Index " & CStr(nIndex)
            Else
                StrErrorMessage = "Invalid Index " & CStr(nIndex)
            End If
            Exit Function
        End If

        _oNet = NetCollection.Item(nIndex)
        GetNetColorByIndex = _oNet.Netcolor

    End Function

    Public Function GetNetColorByName(ByVal NetName As String) As Integer
        Dim i As Short
        Dim _oNet As Net
        For i = 1 To NetCollection.Count
            _oNet = NetCollection.Item(i)
            If Trim(NetName) = Trim(_oNet.NetName) Then
                ' Trim turns the colour into text, and Option Strict Off converts it back to
                ' Integer on assignment. A missing name leaves the result 0.
                GetNetColorByName = Trim(_oNet.Netcolor)
                Exit Function
            End If
        Next
        If StrErrorMessage <> "" Then
            StrErrorMessage = StrErrorMessage & vbCrLf & "Net: " & NetName & " does not exist "
        Else
            StrErrorMessage = "Net: " & NetName & " does not exist "
        End If
    End Function

    'Removes all the nets from the Collection
    Public Function RemoveAllNets() As Boolean
        On Error GoTo ErrorHandler
        ' The field is pointed at a new empty Collection instead of clearing the old one, so any
        ' other variable that holds the old collection still sees the old nets.
        NetCollection = Nothing
        NetCollection = New Collection
        mvarNumberOfNets = 0
        RemoveAllNets = True
        Exit Function
ErrorHandler:
        RemoveAllNets = False
    End Function
    ''' <summary>
    ''' When the emboss text collection is Nothing nothing is changed and the result stays False.
    ''' </summary>
    Public Function RemoveAllEmbossTexts() As Boolean
        If Not mvarembossTextCollection Is Nothing Then
            mvarNumberOfEmbossText = 0
            mvarembossTextCollection.Clear()
            RemoveAllEmbossTexts = True
        End If
    End Function
    'Checks whether the Net Exists in the Collection
    Public Function IsNetExist(ByVal NetName As String) As Boolean
        Dim i As Short
        Dim _oNet As Net
        For i = 1 To NetCollection.Count
            _oNet = NetCollection.Item(i)
            'Below If is added for effective string compare
            If Trim(_oNet.NetName) = Trim(NetName) Then
                IsNetExist = True
                Exit Function
            End If
        Next
        IsNetExist = False
    End Function
    'Adds a Cavity to the collection
    Public Function AddCavity(ByRef ooCCavity As Cavity) As Boolean
        ' Cavities are added without any duplicate check, so the same cavity or ID can appear
        ' twice, and the lookups below return the first one.
        CavityCollection.Add(ooCCavity)
        mvarNumberOfCavities = mvarNumberOfCavities + 1
        AddCavity = True
    End Function


    'Adds a Under Cut Object to the collection
    Public Function AddUnderCut(ByVal oUnderCut As CUnderCut) As Boolean
        ' Each of these add methods keeps its counter in step with its collection. AddCutout keeps
        ' no counter.
        UnderCutCollection.Add(oUnderCut)
        mvarNumberofUnderCut = mvarNumberofUnderCut + 1
    End Function


    'Adds a Slot Object to the collection
    Public Function AddSlot(ByVal oSlot As CSlot) As Boolean
        SlotCollection.Add(oSlot)
        mvarNumberOfSlot = mvarNumberOfSlot + 1
    End Function


    'Adds a Oring object to the collection
    Public Function AddOring(ByVal oORing As CORing) As Boolean
        OringCollection.Add(oORing)
        mvarNumberOfOring = mvarNumberOfOring + 1

    End Function

    'Adds the new cutout object in the cutout collection
    Public Sub AddCutout(ByVal objCutout As MDToolsCutoutFeature)
        CutoutCollection.Add(objCutout)

    End Sub

    'Gets the Cutout Object from collection
    Public Function GetCutout(ByVal index As Short) As MDToolsCutoutFeature
        Dim objCutout As Object

        ' Unlike the other getters, GetCutout returns Nothing for an empty list or a bad index
        ' without writing to StrErrorMessage.
        If CutoutCollection.Count < 1 Then Return Nothing

        If index > 0 And index <= CutoutCollection.Count Then
            objCutout = CutoutCollection.Item(index)
            If objCutout Is Nothing Then Return Nothing
            Return CType(objCutout, MDToolsCutoutFeature)
        End If
        Return Nothing
    End Function

    Public Function GetUnderCut(ByVal Index As Short) As CUnderCut
        If Index = 0 Or Index > UnderCutCollection.Count Then
            If StrErrorMessage <> "" Then
                StrErrorMessage = StrErrorMessage & vbCrLf & "Invalid Index " & CStr(Index)
            Else
                StrErrorMessage = "Invalid Index " & CStr(Index)
            End If
            Exit Function
        End If
        GetUnderCut = UnderCutCollection.Item(Index)
    End Function

    'Removes all the Under Cuts from the Collection
    Public Function RemoveAllUnderCuts() As Boolean
        Try
            ' Clear empties the existing collection in place, so other holders of the same
            ' collection see it empty too.
            UnderCutCollection.Clear()
            mvarNumberofUnderCut = 0
            RemoveAllUnderCuts = True
        Catch eX As Exception
            RemoveAllUnderCuts = False
        End Try
    End Function

    Public Function RemoveUnderCut(ByVal Index As Short) As Boolean
        ' If Remove throws, the exception is caught, the counter is not decreased and the result
        ' stays at its default of False.
        Try

            'Sets the error message if you have invalid index
            If Index = 0 Or Index > UnderCutCollection.Count Then
                If StrErrorMessage <> "" Then
                    StrErrorMessage = StrErrorMessage & vbCrLf & "Invalid Index: " & CStr(Index)
                Else
                    StrErrorMessage = "Invalid Index: " & CStr(Index)
                End If
                RemoveUnderCut = False
                Exit Function
            End If

            UnderCutCollection.Remove(Index)
            mvarNumberofUnderCut = mvarNumberofUnderCut - 1
            RemoveUnderCut = True
        Catch eX As Exception

        End Try

    End Function

    'Gets the Slot Object based on the index
    Public Function GetSlot(ByVal Index As Short) As CSlot
        ' Slots, O-rings and cavities use the same index rule and message format as GetUnderCut: 0
        ' or above Count returns Nothing with "Invalid Index n" appended.
        If Index = 0 Or Index > SlotCollection.Count Then
            If StrErrorMessage <> "" Then
                StrErrorMessage = StrErrorMessage & vbCrLf & "Invalid Index " & CStr(Index)
            Else
                StrErrorMessage = "Invalid Index " & CStr(Index)
            End If
            Exit Function
        End If
        GetSlot = SlotCollection.Item(Index)
    End Function

    'Gets the Oring Object based on the index
    Public Function GetOring(ByVal Index As Short) As CORing
        If Index = 0 Or Index > OringCollection.Count Then
            If StrErrorMessage <> "" Then
                StrErrorMessage = StrErrorMessage & vbCrLf & "Invalid Index " & CStr(Index)
            Else
                StrErrorMessage = "Invalid Index " & CStr(Index)
            End If
            Exit Function
        End If
        GetOring = OringCollection.Item(Index)
    End Function

    'Gets the Cavity object from the collection based on the index
    Public Function GetCavity(ByVal Index As Short) As Cavity
        If Index = 0 Or Index > CavityCollection.Count Then
            If StrErrorMessage <> "" Then
                StrErrorMessage = StrErrorMessage & vbCrLf & "Invalid Index " & CStr(Index)
            Else
                StrErrorMessage = "Invalid Index " & CStr(Index)
            End If
            Exit Function
        End If
        GetCavity = CavityCollection.Item(Index)
    End Function

    'Gets the Cavity object from the collection based on the Cavity ID
    Public Function GetCavityByCavityID(ByVal CavityID As String) As Cavity
        Dim i As Short
        Dim oTempCavity As Cavity
        For i = 1 To CavityCollection.Count
            oTempCavity = CavityCollection.Item(i)
            ' Cavity IDs are compared exactly, without trimming, and the first match is returned.
            ' A miss returns Nothing and appends a message naming the ID.
            If oTempCavity.CavityID = CavityID Then
                Return oTempCavity
            End If
        Next
        If StrErrorMessage <> "" Then
            StrErrorMessage = StrErrorMessage & vbCrLf & "Cavity ID : " & CavityID & " does not exist"
        Else
            StrErrorMessage = "Cavity ID : " & CavityID & " does not exist"
        End If
        Return Nothing
    End Function

    'Gets the Cavity object from the collection based on the Component ID
    Public Function GetCavityByComponentID(ByVal ComponentID As String) As Cavity
        Dim i As Short
        Dim oTempCavity As Cavity
        For i = 1 To CavityCollection.Count

            oTempCavity = CavityCollection.Item(i)

            ' For each cavity in order, ComponentID is tested first and then CavityFeatureName, so
            ' the first cavity that matches either one wins. A miss returns Nothing and, unlike
            ' the other lookups, leaves StrErrorMessage untouched.
            If oTempCavity.ComponentID = ComponentID Then
                GetCavityByComponentID = oTempCavity
                Exit For
            End If

            If oTempCavity.CavityFeatureName = ComponentID Then
                GetCavityByComponentID = oTempCavity
                Exit For
            End If
        Next
    End Function

    'Removes the Cavity object from the collection based on the index
    Public Function RemoveCavity(ByVal Index As Short) As Boolean
        'If Index is "0" or more than count raise an Invalid index error
        If Index = 0 Or Index > CavityCollection.Count Then
            If StrErrorMessage <> "" Then
                StrErrorMessage = StrErrorMessage & vbCrLf & "Invalid Index :" & CStr(Index)
            Else
                StrErrorMessage = "Invalid Index :" & CStr(Index)
            End If
            RemoveCavity = False
            Exit Function
        End If
        ' Later cavities shift down by one after removal, so indexes held from before the call
        ' point at different cavities afterwards.
        CavityCollection.Remove(Index)
        mvarNumberOfCavities = mvarNumberOfCavities - 1
        RemoveCavity = True
    End Function


#End Region

#Region " Manifold Base Related "

#End Region


End Class

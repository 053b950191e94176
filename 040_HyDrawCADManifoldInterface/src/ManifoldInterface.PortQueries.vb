Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry

Imports VelviNex
Imports VestLocalization
Imports ObvaRia
Imports HyDrawSystem
Imports System.Windows.Forms
Imports System.Data
Imports System.Data.OleDb
Imports System.Collections.ObjectModel
Imports System.Xml
Imports System.Text

Imports HyDrawCAD_NetList
Imports HyDrawCAD_NetList.CNetList
Imports HyDrawCAD_Connections


Imports HyDrawCAD2024_Utility.Utility


Partial Public Class ManifoldInterface
    Inherits Object

#Region "Declaration"


#End Region


    ''' <summary>
    ''' Finds the connection line touching the named port of a symbol and maps that line's internal
    ''' name to a connection type through the ConnectionConfig; returns an empty string when no line
    ''' touches the port or any step throws.
    ''' </summary>
    Private Function ConnectionType(ByVal PortName As String, ByVal oEntity As Object, ByVal oConnectionConfig As HyDrawCAD2024_Utility.ConnectionConfig) As String

        Dim Pts As New Point3dCollection
        Dim PolyLine1 As Polyline
        Dim ConType As String
        Dim ptrFromArcIntPts As System.IntPtr
        ' Both markers stay zero so IntersectWith treats each entity as a whole rather than one
        ' graphics subentity.
        ptrFromArcIntPts = IntPtr.Zero
        Dim ptrGDI As System.IntPtr
        ptrGDI = IntPtr.Zero
        ' The transaction only reads objects; it is aborted on an exception and otherwise disposed
        ' without a commit.
        Using trans As Transaction = acDoc.Database.TransactionManager.StartTransaction
            Try
                ' oEntity is late-bound here and must be a BlockReference at run time; if no port
                ' matches, the point is the origin.
                Dim point As Point3d = GetPortPosition(trans, PortName, oEntity)

                Dim ObjID As ObjectId
                Dim allconnectionlines As ObjectIdCollection = _
                 HyDrawCAD_CommonFunction.CCommand.SelectAllHyDrawConnectionLines(acDoc)

                ' The first touching line whose XML carries an InternalName entry decides the
                ' result, so drawing order matters when several lines meet the port.
                Using cire As Circle = New Circle(point, Vector3d.ZAxis, 0.01)
                    For Each ObjID In allconnectionlines
                        Dim item As Entity = DirectCast(trans.GetObject(ObjID, OpenMode.ForRead), Entity)
                        If TypeOf item Is Polyline Then
                            PolyLine1 = DirectCast(item, Polyline)

                            ' A circle of radius 0.01 around the port is used only as test geometry
                            ' and is never added to the database; a polyline ending at (10, 5.005)
                            ' touches a port at (10, 5) because it lies within 0.01.
                            Pts.Clear()
                            cire.IntersectWith(PolyLine1, Intersect.OnBothOperands, Pts, ptrFromArcIntPts, ptrGDI)
                            If Pts.Count > 0 Then
                                ' The line's XML is stored as binary chunks in its "VESTHyDraw"
                                ' Xrecord and is joined back into text before parsing.
                                Dim mResBuffer As ResultBuffer = GetXRecordData(trans, PolyLine1)
                                Dim StrDecode As String = GetStrFromBuffer(mResBuffer)
                                Dim xMldoc As New XmlDocument

                                ' A parse failure is swallowed here; the later access to the root then
                                ' throws, and the outer Catch ends the search with an empty result.
                                Try
                                    xMldoc.LoadXml(StrDecode)
                                Catch ex As Exception

                                End Try

                                'check ChildNodes.Count >0 before using the below loop
                                If xMldoc.ChildNodes.Item(0).ChildNodes.Count > 0 Then
                                    Dim i As Integer
                                    Dim oNode As XmlNode
                                    oNode = Nothing
                                    ' Only the root element's direct children are scanned, looking for
                                    ' the InternalProperties section.
                                    For i = 0 To xMldoc.ChildNodes.Item(0).ChildNodes.Count - 1
                                        If xMldoc.ChildNodes.Item(0).ChildNodes.Item(i).Name = "InternalProperties" Then
                                            For Each oNode In xMldoc.ChildNodes.Item(0).ChildNodes.Item(i).ChildNodes
                                                ' An entry is chosen by its InternalName attribute
                                                ' having the text "InternalName".
                                                If oNode.Attributes.GetNamedItem("InternalName").InnerText = "InternalName" Then
                                                    ' The value is read by position, as the third
                                                    ' attribute of that entry.
                                                    Dim InternalName As String = oNode.Attributes.Item(2).Value
                                                    ConType = GetConnectionType(InternalName, oConnectionConfig)
                                                    Return ConType
                                                End If
                                            Next
                                        End If
                                    Next

                                End If
                            End If

                        End If

                    Next
                End Using
            Catch ex As Exception
                ' The exception is not rethrown, so callers see only the empty return below.
                trans.Abort()
            End Try
        End Using

        Return String.Empty

    End Function

    ''' <summary>
    ''' When no ConnectionConfig is passed, a freshly constructed one is used, and the lookup itself
    ''' is done by its ConnectionLines.
    ''' </summary>
    Private Function GetConnectionType(ByVal oInternalName As String, ByVal oConnectionConfig As HyDrawCAD2024_Utility.ConnectionConfig) As String

        If oConnectionConfig Is Nothing Then

            oConnectionConfig = New HyDrawCAD2024_Utility.ConnectionConfig
        End If
        Dim ConType As String = "Pressure"
        With oConnectionConfig.ConnectionLines
            ConType = .GetConnectionType(oInternalName)
        End With
        Return ConType

    End Function

    ''' <summary>
    ''' Returns the Data ResultBuffer of the Xrecord stored under the "VESTHyDraw" key in the
    ''' entity's extension dictionary, or Nothing when that key cannot be read.
    ''' </summary>
    Private Function GetXRecordData(ByVal Trans As Autodesk.AutoCAD.DatabaseServices.Transaction, ByVal oEntity As Object) _
                                                                                             As Object
        Dim acTrans As Autodesk.AutoCAD.DatabaseServices.Transaction = Trans
        Dim exDictionaryId As ObjectId = oEntity.ExtensionDictionary
        Dim exDictionary As DBDictionary = acTrans.GetObject(exDictionaryId, OpenMode.ForRead)
        Dim ReturnValue As Object
        Dim VESTHyDrawId As ObjectId
        Dim VestHyDrawXrecord As Xrecord
        Try
            VESTHyDrawId = exDictionary.GetAt("VESTHyDraw")
            VestHyDrawXrecord = Trans.GetObject(VESTHyDrawId, OpenMode.ForRead)
            ReturnValue = VestHyDrawXrecord.Data
        Catch ex As Exception
            ReturnValue = Nothing
        End Try
        Return ReturnValue

    End Function

    ''' <summary>
    ''' Joins the binary-chunk values of the buffer in order into one byte array, converts it with
    ''' ByteArrayToStr and returns the text; a Nothing buffer gives an empty string.
    ''' </summary>
    Private Function GetStrFromBuffer(ByVal myResBuffer As ResultBuffer) As String
        If IsNothing(myResBuffer) Then Return String.Empty
        Dim mBuffer() As Byte
        Dim cBuffer() As Byte
        Dim StartReadOffset As Integer
        Dim iCount As Integer = 1
        Dim EndBufferOffset As Integer
        Dim myStr As String = String.Empty
        For Each mValue As TypedValue In myResBuffer
            Try
                ' Type code 1004 is the DXF binary chunk; values with any other code are skipped.
                If mValue.TypeCode = 1004 Then
                    mBuffer = CType(mValue.Value, Byte())
                    If iCount = 1 Then
                        StartReadOffset = 0
                        iCount = 2
                    Else
                        ' Each later chunk is appended at the current end: with a first chunk of
                        ' 127 bytes and a second of 50, the second starts at offset 127,
                        ' EndBufferOffset is 127 + 50 - 1 = 176, and the array grows to 177 bytes.
                        StartReadOffset = cBuffer.Length
                        iCount += 1
                    End If
                    EndBufferOffset = StartReadOffset + mBuffer.Length - 1
                    ReDim Preserve cBuffer(EndBufferOffset)
                    mBuffer.CopyTo(cBuffer, StartReadOffset)
                End If
            Catch ex As Exception
            End Try
        Next
        If Not IsNothing(cBuffer) Then
            myStr = ByteArrayToStr(cBuffer)
        End If
        Try
            ' Three leading question marks are removed from text that does not begin with an XML
            ' declaration, so the result can be passed to LoadXml.
            If Not myStr.StartsWith("<?") Then
                If myStr.StartsWith("???") Then
                    myStr = myStr.Remove(0, 3)
                End If
            End If
        Catch ex As Exception
        End Try
        Return myStr
    End Function

    'GetPortPosition
    Private Function GetPortPosition(ByVal acTrans As Transaction, ByVal PortName As String, ByVal oEntity As BlockReference) As Point3d
        ' Searches the symbol's block definition for nested PORT blocks and returns the world
        ' position of the one whose PORT_NAME attribute resolves to PortName, or the origin when
        ' none does.
        Dim oPoint As Point3d
        Dim acBlockTableRecord As BlockTableRecord = acTrans.GetObject(oEntity.BlockTableRecord, OpenMode.ForRead)
        For Each oEnt As Autodesk.AutoCAD.DatabaseServices.ObjectId In acBlockTableRecord
            Dim acEnt As DBObject = acTrans.GetObject(oEnt, OpenMode.ForRead)
            If TypeOf acEnt Is BlockReference Then
                Dim acBlkRef As Autodesk.AutoCAD.DatabaseServices.BlockReference = DirectCast(acEnt, Autodesk.AutoCAD.DatabaseServices.BlockReference)

                Dim effectiveBlockName As String = ""

                ' For a dynamic block the name of its base definition is compared, because an
                ' anonymous dynamic-block name would never equal PORT.
                If acBlkRef.IsDynamicBlock Then
                    Dim dynamicBTR As BlockTableRecord = CType( _
                      acTrans.GetObject(acBlkRef.DynamicBlockTableRecord, _
                                        OpenMode.ForRead), _
                      BlockTableRecord)
                    effectiveBlockName = dynamicBTR.Name
                Else
                    effectiveBlockName = acBlkRef.Name
                End If

                If effectiveBlockName.ToUpperInvariant = SymbolPortBlockName Then
                    Dim acAtts As AttributeCollection = acBlkRef.AttributeCollection

                    For Each oID As ObjectId In acAtts
                        Dim AttRef As AttributeReference = acTrans.GetObject(oID, OpenMode.ForRead)
                        If AttRef.Tag.ToUpperInvariant = SymbolPortNameTag Then
                            Dim NetNameProfile, PortNameProfile As String
                            NetNameProfile = String.Empty
                            PortNameProfile = String.Empty
                            ' GetPortNameOfShape fills PortNameProfile from the attribute; only
                            ' the port name is compared, and the comparison is case-sensitive.
                            GetPortNameOfShape(acTrans, AttRef, NetNameProfile, PortNameProfile, False)
                            If PortNameProfile = PortName Then

                                ' The nested position is in block-definition coordinates;
                                ' transforming by the outer reference's BlockTransform moves it to
                                ' where the symbol is actually placed.
                                oPoint = acBlkRef.Position.TransformBy(oEntity.BlockTransform)
                                Return oPoint
                            End If
                        End If
                    Next
                End If
            End If
        Next
        Return oPoint
    End Function

    ''' <summary>
    ''' Works like GetPortPosition but compares the raw text of each PORT block's first attribute,
    ''' whatever its tag, and stops at the first match.
    ''' </summary>
    Private Function GetPortPositionOLD(ByVal acTrans As Transaction, ByVal PortName As String, ByVal oEntity As BlockReference) As Point3d
        Dim oPoint As Point3d
        Dim acBlockTableRecord As BlockTableRecord = acTrans.GetObject(oEntity.BlockTableRecord, OpenMode.ForRead)
        For Each oEnt As Autodesk.AutoCAD.DatabaseServices.ObjectId In acBlockTableRecord
            Dim acEnt As DBObject = acTrans.GetObject(oEnt, OpenMode.ForRead)
            If TypeOf acEnt Is BlockReference Then

                Dim acBlkRef As Autodesk.AutoCAD.DatabaseServices.BlockReference = DirectCast(acEnt, Autodesk.AutoCAD.DatabaseServices.BlockReference)

                Dim effectiveBlockName As String = ""

                If acBlkRef.IsDynamicBlock Then
                    Dim dynamicBTR As BlockTableRecord = CType( _
                      acTrans.GetObject(acBlkRef.DynamicBlockTableRecord, _
                                        OpenMode.ForRead), _
                      BlockTableRecord)
                    effectiveBlockName = dynamicBTR.Name
                Else
                    effectiveBlockName = acBlkRef.Name
                End If

                If effectiveBlockName.ToUpperInvariant = SymbolPortBlockName Then
                    Dim acAtts As AttributeCollection = acBlkRef.AttributeCollection

                    Dim AttRef As AttributeReference = acTrans.GetObject(acAtts(0), OpenMode.ForRead)
                    If DirectCast(AttRef, DBText).TextString = PortName Then

                        oPoint = acBlkRef.Position.TransformBy(oEntity.BlockTransform)
                        Exit For
                    End If

                End If
            End If
        Next
        Return oPoint
    End Function

    ''' <summary>
    ''' Gives the parent cavity the alphabetically first port and adds one child cavity per
    ''' remaining port to ObjManifold; returns False, after marking the parent "DH" with an empty
    ''' net, when the symbol has no port names.
    ''' </summary>
    Private Function addChildCavities(ByVal oEntity As Entity, ByVal IntProps As HyDrawSystem.Properties, ByRef ParentCavity As Cavity, ByVal oConnectionConfig As HyDrawCAD2024_Utility.ConnectionConfig) As Boolean


        Dim strPorts As String = IntProps.Item("PortNames").Value
        Dim PortFlows As String = IntProps.Item("PortFlow").Value

        If strPorts = String.Empty Then
            ParentCavity.SetPortNetName(1, String.Empty)
            ParentCavity.PortApplicationName = "DH"
            Return False
        End If
        ' PortNames is pipe-separated; after sorting, "P|A|T" gives A to the parent, while P and T
        ' each become a child cavity.
        Dim PortNames() As String = strPorts.Split("|"c)
        Dim AllPortsMetGetPortInternalNames As String() = IntProps.Item("NetInfo").Value.Split(";"c)

        Array.Sort(PortNames)

        Dim PortInternalName As String
        PortInternalName = GetPortInternalName(IntProps, PortNames(0))
        ParentCavity.SetPortNetName(1, ReadPortNetName(IntProps.Item("NetInfo").Value, PortInternalName))
        ParentCavity.SetPortFlow(1, GetPortFlowFromFlowInfo(PortInternalName, PortFlows))
        ParentCavity.PortApplicationName = PortInternalName
        ParentCavity.Port1DisplayName = PortNames(0)
        ' Pilot or drain status is decided for each port from its internal name and the symbol
        ' entity, using the same ConnectionConfig.
        SetIsPilotOrdrain(PortInternalName, oEntity, ParentCavity, oConnectionConfig)
        Dim ChildCavity As Cavity
        Dim I As Integer
        For I = 1 To PortNames.Length - 1
            Try
                ChildCavity = New Cavity
                PortInternalName = GetPortInternalName(IntProps, PortNames(I))
                ' Children share the parent's component, cavity name and footprint but get a new
                ' GUID, so each port is a separate cavity of one footprint.
                ChildCavity.ComponentID = ParentCavity.ComponentID
                ChildCavity.CavityName = ParentCavity.CavityName
                ChildCavity.CavityID = System.Guid.NewGuid.ToString
                ChildCavity.FootPrintID = ParentCavity.FootPrintID
                ChildCavity.IsFootPrint = True
                ChildCavity.CavityType = "DH"
                ' A port whose internal name cannot be resolved is skipped and no child cavity is
                ' added for it.
                If PortInternalName <> String.Empty Then

                    ChildCavity.SetPortNetName(1, ReadPortNetName(IntProps.Item("NetInfo").Value, PortInternalName))
                    SetIsPilotOrdrain(PortInternalName, oEntity, ChildCavity, oConnectionConfig)
                    ChildCavity.SetPortFlow(1, GetPortFlowFromFlowInfo(PortInternalName, PortFlows))
                    ChildCavity.PortApplicationName = PortInternalName
                    ChildCavity.Port1DisplayName = PortNames(I)
                    ObjManifold.AddCavity(ChildCavity)
                End If

            Catch ex As Exception
            End Try

        Next
        Return True
    End Function

    ''' <summary>
    ''' Reads a "port-net" list separated by semicolons and returns the net of the first entry whose
    ''' port matches case-insensitively; "A-N1;B-N2" with "b" gives "N2", and only the text between
    ''' the first and second dashes is returned.
    ''' </summary>
    Private Function GetPortNetName(ByVal NetInfo As String, ByVal PortName As String) As String
        Dim ASplitValue() As String = NetInfo.Split(";")
        If ASplitValue.Length > 0 Then
            For I As Integer = 0 To ASplitValue.Length - 1
                Dim prtvalue() As String = ASplitValue(I).Split("-")
                If prtvalue.Length > 1 Then
                    If prtvalue(0).ToUpperInvariant = PortName.ToUpperInvariant Then
                        Return prtvalue(1)
                    End If
                End If
            Next
        End If
        Return String.Empty
    End Function
    Private Function GetEntityFromHandle(ByVal EntityHandleValue As String, ByVal acTrans As Transaction) As BlockReference
        Dim acObjId As ObjectId
        Dim Flag As Integer
        Dim acEnt As BlockReference
        ' The ID text is converted with CLng, so it is read as a decimal integer before the Handle
        ' is built.
        acObjId = acDoc.Database.GetObjectId(False, New Handle(CLng(EntityHandleValue)), Flag)
        Try
            ' An object that is not a BlockReference, or cannot be opened, gives Nothing.
            acEnt = DirectCast(acTrans.GetObject(acObjId, OpenMode.ForRead), BlockReference)
            Return acEnt
        Catch ex As Exception
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Resolves a net-info node to a port name: first through the PORT block that the node's ID
    ''' handle points to, then through the node's PortInternalName attribute, then through its
    ''' PortName attribute.
    ''' </summary>
    Private Function GetPortName(ByVal oNode As XmlNode) As String

        Dim value As String = ""
        Using acTrans As Transaction = acDoc.TransactionManager.StartTransaction
            Try
                'Get the Entity Handle from the node
                Dim Handle As String = oNode.Attributes.GetNamedItem("ID").InnerText
                'Get Entity from the handle value
                Dim oEntity As Autodesk.AutoCAD.DatabaseServices.BlockReference = GetEntityFromHandle(Handle, acTrans)
                'Get port Number 
                If oEntity IsNot Nothing Then
                    ' Here the plain block name is compared, not a dynamic block's base name, and
                    ' the tag test below is case-sensitive.
                    If oEntity.Name.ToUpperInvariant = SymbolPortBlockName Then
                        Dim AttCol As Autodesk.AutoCAD.DatabaseServices.AttributeCollection = oEntity.AttributeCollection
                        For Count As Integer = 0 To AttCol.Count - 1
                            Dim AttRef As AttributeReference = acTrans.GetObject(AttCol.Item(Count), OpenMode.ForRead)
                            If (AttRef.Tag = SymbolPortNameTag) Then
                                Dim NetNameProfile As String = ""
                                GetPortNameOfShape(acTrans, AttRef, NetNameProfile, value, False)
                                Exit For
                            End If
                        Next
                    End If
                End If
                ' Only reads were made, so committing just closes the transaction.
                acTrans.Commit()
            Catch ex As Exception
                acTrans.Abort()
            End Try
        End Using
        If value = "" Then
            ' GetNamedItem gives Nothing for a missing attribute, so reading InnerText throws and
            ' the Catch falls back to the PortName attribute.
            Try
                value = oNode.Attributes.GetNamedItem("PortInternalName").InnerText
            Catch
                value = oNode.Attributes.GetNamedItem("PortName").InnerText
            End Try
        End If
        Return value
    End Function
    'ReadPortNetName
    Private Function ReadPortNetName(ByVal xmlNetName As String, ByVal PortName As String) As String
        ' Scans the root element's children of the net-info XML and returns the first net name
        ' whose node matches PortName, treating nodes without a port name as PORT1.
        Dim Indexvalue As Integer
        Dim ReturnValue As String
        Dim objPortValue As String
        Dim objPortNetName As String
        Dim FallbackNetName As String = Nothing


        Dim xmlConNodelist As XmlDocument = New XmlDocument()
        If xmlNetName Is String.Empty Then
            Return String.Empty
        End If
        xmlConNodelist.LoadXml(xmlNetName)
        Dim myiCount As Integer = xmlConNodelist.ChildNodes.Item(0).ChildNodes.Count

        If myiCount > 0 Then
            For Indexvalue = 0 To (myiCount - 1)
                Dim oNode As XmlNode = xmlConNodelist.ChildNodes.Item(0).ChildNodes.Item(Indexvalue)
                If oNode.Attributes.Count > 0 Then
                    objPortValue = GetPortName(oNode)
                    If objPortValue.Trim.Equals("") Then
                        objPortValue = "PORT1"
                    End If
                    objPortNetName = oNode.Attributes.GetNamedItem("NetName").InnerText
                    If PortName = objPortValue Then
                        Return objPortNetName
                    Else
                        ' The first node for PORT1 or PORT2 supplies its net when no node matches
                        ' the requested port, so with nodes [PORT2 to N5, B to N7] a request for
                        ' "A" gives N5.
                        If objPortValue = "PORT1" Or objPortValue = "PORT2" Then
                            If FallbackNetName Is Nothing Then FallbackNetName = objPortNetName
                        End If
                    End If
                End If
            Next
            Return If(FallbackNetName, String.Empty)
        Else
            Return String.Empty
        End If
    End Function

    ''' <summary>
    ''' Collects the item ID of every valid selected symbol and returns False, after showing a
    ''' localized message, when any ID belongs to more than one symbol; symbols without an ID are
    ''' not compared.
    ''' </summary>
    Private Function CheckForItemID() As Boolean
        Dim intCount As Integer = 0
        Dim colItemID As New Collection
        Dim colDuplicateItemIDs As New Collection
        Using WorkTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction
            Try
                Dim oentity As Entity
                For Each ObjID As ObjectId In Me.SelectedsymolId
                    oentity = DirectCast(WorkTrans.GetObject(ObjID, OpenMode.ForRead), Entity)
                    If TypeOf oentity IsNot Line And TypeOf oentity Is BlockReference Then

                        If HyDrawInsertSymb.IsValidSymbol(oentity) Then
                            Dim strItemID As String = HyDrawInsertSymb.GetItemID(oentity.ObjectId)
                            If strItemID = String.Empty Then
                                intCount += 1
                            Else
                                ' The ID is added before counting, so a second use of an ID is
                                ' counted twice and reaches item > 1.
                                colItemID.Add(strItemID)
                                Dim item As Integer = 0
                                Dim iC As Integer
                                For iC = 1 To colItemID.Count
                                    If colItemID(iC) = strItemID Then
                                        Try
                                            item += 1
                                            If item > 1 Then
                                                If colDuplicateItemIDs.Contains(strItemID) = False Then
                                                    ' The key stops one ID from being listed again when
                                                    ' it is used a third time.
                                                    colDuplicateItemIDs.Add(strItemID, strItemID)
                                                End If
                                            End If
                                        Catch ex As Exception
                                        End Try
                                    End If
                                Next iC
                            End If
                        End If
                    End If
                Next
                ' Only reads were made; the commit closes the transaction.
                WorkTrans.Commit()
            Catch ex As Exception
                WorkTrans.Abort()
            End Try
        End Using

        If colDuplicateItemIDs.Count > 0 Then
            Dim i As Integer
            Dim Str As String = String.Empty
            ' Collection indexes start at 1; IDs A, B and C are joined as "A, B and C", two as "A
            ' and B", and one stands alone, using the localized "And" word.
            For i = 1 To colDuplicateItemIDs.Count
                If i = 1 Then
                    Str = colDuplicateItemIDs(i)
                ElseIf i = colDuplicateItemIDs.Count Then
                    Str = Str + " " + Me.oResManager.GetString("And") + " " & colDuplicateItemIDs(i)
                Else
                    Str = Str + ", " & colDuplicateItemIDs(i)
                End If
            Next
            MsgBox(Me.oResManager.GetString("ItemID") + " " + Str + " " + Me.oResManager.GetString("IsUsedForMultipleSymbols"), , Me.oResManager.GetString("NetList"))
            Return False
        Else
            Return True
        End If

    End Function

    ''' <summary>
    ''' Returns the trimmed text of the first attribute tagged exactly PORT_NAME, or an empty string
    ''' when there is none.
    ''' </summary>
    Private Function GetPortName(ByVal oAttCol As AttributeCollection, ByVal acTrans As Transaction) As String

        For Each AttID As ObjectId In oAttCol
            Dim AttRef As AttributeReference = DirectCast(acTrans.GetObject(AttID, OpenMode.ForRead), AttributeReference)
            If AttRef.Tag = SymbolPortNameTag Then
                Return DirectCast(AttRef, DBText).TextString.Trim
            End If
        Next
        Return String.Empty
    End Function

    ''' <summary>
    ''' Returns the nets last read or created by IsCreateNetList, or Nothing before that method has
    ''' set them.
    ''' </summary>
    Public Function GetNetInfo() As NetLists


        If Me.NetLists IsNot Nothing Then
            Return Me.NetLists
        End If

        Return Nothing
    End Function
    ''' <summary>
    ''' Reads the nets of the given objects and returns True when they are usable: an empty drawing
    ''' gets new nets saved into it, and otherwise CreateNetListifNot decides; Msg carries the
    ''' reason for a False result.
    ''' </summary>
    Private Function IsCreateNetList(ByVal objectIdColl As ObjectIdCollection, _
                                     ByRef Msg As String, _
                                     Optional ByVal objSettingsutility As HyDrawCAD2024_Utility.Settings = Nothing, Optional ByVal HyDrawInsertSymb As ObvaRia.SymbolProperty = Nothing) As Boolean

        oNet = New CNetList
        Dim ConnectiontypeBased As Boolean = False
        Dim ConnectionFunction As New HyDrawCAD_Connections.Connections(Me.acDoc)
        Dim ConnectionNewFunction As New HyDrawCAD_Connections.ConnectionProperties(Me.acDoc)

        Try
            NetLists = oNet.ReadNetList(objectIdColl, objSettingsutility, HyDrawInsertSymb, ConnectionFunction)
        Catch ex As HyDrawCAD_NetList.CreateNetException
            Msg = ex.Message
            Return False
        End Try

        'If No Net available in Drawing then Create Net and return True.
        If NetLists.NetCount = 0 Then
            NetLists = oNet.CreateNetList(objectIdColl, HyDrawInsertSymb, objSettingsutility, ConnectionFunction)

            ' The newly created nets are written into the drawing so that later reads find them
            ' instead of creating them again.
            oNet.SaveNetInfoInDrawing(ConnectionNewFunction, HyDrawInsertSymb)

            Return True
        Else
            If Me.CreateNetListifNot(objectIdColl, Msg, ConnectionFunction, ConnectionNewFunction, objSettingsutility, HyDrawInsertSymb) = True Then
                NetCreated = True
                Return True
            ElseIf Msg.Trim <> String.Empty Then
                'CreateNetList failed with exception message

                Return False

            Else
                ' With no message from CreateNetListifNot, the first net flagged with ErrorInNet
                ' supplies the localized error text.
                For Each NetList In Me.NetLists
                    If NetList.ErrorInNet Then
                        Msg = Me.oResManager.GetString("ErrorInNetListOrAllComponentsAndConnectionsInTheNetAreNotSelected")
                        Return False
                    End If
                Next

            End If


        End If

        ' Reached when no net reports an error and CreateNetListifNot did not accept the nets; Msg
        ' may then be left empty.
        Return False
    End Function

End Class

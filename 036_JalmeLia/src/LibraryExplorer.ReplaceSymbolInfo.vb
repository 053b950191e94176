Imports System.Runtime.InteropServices
Imports System.Xml.Serialization
Imports System.Text.Json
Imports System.ComponentModel.Design
Imports System.Data.OleDb

Imports VestDataGridView
Imports Microsoft.VisualBasic.Logging
Imports VestLogService

Imports Autodesk.AutoCAD.Windows
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Interop
Imports Autodesk.AutoCAD.ApplicationServices.Core
Imports Autodesk.AutoCAD.Colors

Imports HyDrawSystem

Imports HyDrawCAD
Imports ObvaRia

Imports VestControls
Imports HyDrawControls

Partial Public Class LibraryExplorer
    Inherits UserControl

#Region "LSviewMenuSymbol Selection"

    ' Converting MVR Code to VB -- : Add event term and type parameter from MVR Code
    Private Sub LSviewMenuSymbol_ControlListViewClick(sender As Object, ByVal SymbolSelected As Boolean, ByVal DWGSymbolExist As Boolean) Handles LSviewMenuSymbol.ControlListViewClick
        ' A child library allows no adding or deleting whatever is selected. Only Edit follows the
        ' selection state.
        If ChildLibrary = True Then
            Btn_AddSymbol.Enabled = False
            Btn_DeleteSymbol_Component.Enabled = False
            If SymbolSelected = True Then
                Btn_EditSymbol_Component.Enabled = True
            Else
                Btn_EditSymbol_Component.Enabled = False
            End If
        Else
            ' In the local database, Build New and Add stay enabled with or without a selection,
            ' while Delete and Edit need a selected symbol. If neither RbtLocalDB nor RbtMC is
            ' checked, all four buttons keep whatever state they already had.
            If RbtLocalDB.Checked = True Then
                If SymbolSelected = True Then
                    Btn_BuildNewSymbol_Component.Enabled = True
                    Btn_AddSymbol.Enabled = True
                    Btn_DeleteSymbol_Component.Enabled = True
                    Btn_EditSymbol_Component.Enabled = True
                Else
                    Btn_BuildNewSymbol_Component.Enabled = True

                    Btn_AddSymbol.Enabled = True
                    Btn_DeleteSymbol_Component.Enabled = False
                    Btn_EditSymbol_Component.Enabled = False
                End If

            ElseIf RbtMC.Checked = True Then        'MC Lib
                ' The MC library is read-only from this panel, so all four maintenance buttons are
                ' disabled regardless of selection.
                Btn_BuildNewSymbol_Component.Enabled = False
                Btn_AddSymbol.Enabled = False
                Btn_DeleteSymbol_Component.Enabled = False
                Btn_EditSymbol_Component.Enabled = False

            End If

        End If
    End Sub

    Private Sub LSviewSearchedSymbol_ControlListViewClick(sender As Object, ByVal SymbolSelected As Boolean, ByVal DWGSymbolExist As Boolean) Handles LsSearchedSymbol.ControlListViewClick
        ' The symbol and subsystem edit/delete buttons for search results always switch together,
        ' so all four are enabled or all four are disabled.
        If SymbolSelected = True Then
            BtnEditSymbolFromSearch.Enabled = True
            BtnDeleteSymbolFromSearch.Enabled = True

            BtnEditSubsysFromSearch.Enabled = True
            BtnDeleteSubsysFromSearch.Enabled = True
        Else

            BtnEditSymbolFromSearch.Enabled = False
            BtnDeleteSymbolFromSearch.Enabled = False
            BtnEditSubsysFromSearch.Enabled = False
            BtnDeleteSubsysFromSearch.Enabled = False

        End If
    End Sub
    ' End of Converted Code

    Private Sub LSviewMenuSymbol_EditCommandEnded(SelectinLV As Boolean, SelectedDrawing As String, LibraryType As String, IsSearchedSymbol As Boolean) Handles LSviewMenuSymbol.EditCommandEnded
        ' When an edit command on a listed symbol ends, the same selection and library context is
        ' passed on so the previews can be rebuilt after the edit.
        PopulateImage(SelectinLV, SelectedDrawing, LibraryType, IsSearchedSymbol)
    End Sub

    Private Sub PopulateImage(SelectinLV As Boolean, SelectedDrawing As String, LibraryType As String, IsSearchedSymbol As Boolean)
        ' Any exception raised while reloading is caught and dropped without a message.
        ' ImagePopulated stays True in that case.
        Try
            ' ImagePopulated is set before any reload starts and is never cleared in this method.
            ' Once it is True, further calls do nothing until other code resets it.
            If ImagePopulated = False Then
                ImagePopulated = True
                ' The library type is upper-cased before comparing, so "Subsystem", "SUBSYSTEM"
                ' and "subsystem" take the same branch. An unknown type changes nothing except the
                ' flag.
                If LibraryType.ToUpper.Equals("SUBSYSTEM") Then
                    ' A searched subsystem symbol gets no refresh here; only the folder view is
                    ' rebuilt.
                    If IsSearchedSymbol = True Then
                    Else
                        ' The cached subsystem menu data is dropped and fetched again, so the page
                        ' data read next reflects the edit rather than the old cache.
                        libSubsystemMenuData = Nothing
                        libSubsystemMenuData = GetSubsystemMenuData()

                        ' Count is not displaying on make config Change
                        Dim oDataTable As DataTable = libSubsystemMenuData.GetPageData(mvrSubsystemFolderID)
                        ' The folder is rebuilt in display order, and the selection flag and
                        ' drawing name are passed on so the edited symbol can be shown as selected
                        ' again.
                        PopulateImagesWithDisplayOrderInSubSys(mvrSubsystemFolderID, oDataTable, SelectinLV, SelectedDrawing)
                    End If

                ElseIf LibraryType.ToUpper.Equals("COMPONENT") Then

                    If IsSearchedSymbol = True Then
                        ' An edited component that came from a search is refreshed by rerunning
                        ' the search grid's click handling rather than reloading a folder.
                        DGVBaseModels_MouseClick1(True)
                    Else

                        ' The component cache is reset and reloaded for the same reason as the
                        ' subsystem branch, then the current component folder's page is redrawn.
                        libMenuData = Nothing
                        libMenuData = GetMenuData()
                        Dim oDataTable As DataTable = libMenuData.GetPageData(mvrComponentFolderID)
                        PopulateImagesWithDisplayOrder(mvrComponentFolderID, oDataTable, SelectinLV, SelectedDrawing)
                    End If
                ElseIf LibraryType.ToUpper.Equals("PORT") Then
                    ' Port previews are rebuilt directly, passing True and the edited drawing's
                    ' name.
                    PopulatePortImages(True, SelectedDrawing)

                End If
            End If

        Catch
        End Try

    End Sub

    Private Sub LSviewMenuSymbol_GotFocus(sender As Object, e As EventArgs) Handles LSviewMenuSymbol.GotFocus
        ' Focusing the symbol list shows the insertion status message in the help label.
        LblHelp.Text = InsertStatusMsg
    End Sub

    'Start dragging the symbol
    Private Sub LSviewMenuSymbol_StartDrag() Handles LSviewMenuSymbol.StartDrag

        ' Replacement data is captured when the drag starts, before the drop sends the insert
        ' command. With Replace unchecked, the text is cleared so no old item number carries into
        ' the drop.
        If ChkReplaceSymbol.Checked = False Then
            TextSymbolReplace = String.Empty
        Else
            TextSymbolReplace = GetReplaceSymbolInfo()
        End If
    End Sub


    ''' <summary>
    ''' Finds the connection polyline attached to one port of a symbol and reports, through
    ''' Alignment, which way the line leaves the port. Only the ByRef Alignment is used by
    ''' GetReplaceSymbolInfo.
    ''' </summary>
    Private Function GetConnectedLine(acTrans As Transaction, aDoc As Document, oConnectedPortObjID As ObjectId, blkRef As BlockReference,
                                      ByRef Alignment As String) As ObjectId

        Dim IDs As New ObjectIdCollection
        Dim IsStart As Boolean = False
        Dim oPolyObjID As ObjectId
        ' All connections in the document are read on every call, so the cost grows with both the
        ' number of ports and the number of connections.
        Dim oConnections As New HyDrawCAD_Connections.Connections(aDoc)
        oConnections.ReadConnections()

        For Each oConn As HyDrawCAD_Connections.Connection In oConnections.Connections.Values
            ' Each connection's start end is tested before its end end. The first connection whose
            ' block and port IDs both match stops the search.
            If oConn.isStartContsToSymbol = True Then
                If blkRef.ObjectId = oConn.StartConnectedToSymbolID Then
                    If oConnectedPortObjID = oConn.StartConnectedToPortID Then
                        oPolyObjID = oConn.ObjectId
                        IsStart = True
                        Exit For
                    End If
                End If
            End If
            If oConn.isEndContsToSymbol = True Then
                If blkRef.ObjectId = oConn.EndConnectedToSymbolID Then
                    If oConnectedPortObjID = oConn.EndConnectedToPortID Then
                        oPolyObjID = oConn.ObjectId
                        IsStart = False
                        Exit For
                    End If
                End If
            End If
        Next

        oConnections = Nothing

        ' When no connection matched, oPolyObjID keeps its default null ID, and Alignment is left
        ' as the caller passed it.
        If oPolyObjID.IsNull = False Then

            Dim pline As Polyline = acTrans.GetObject(oPolyObjID, OpenMode.ForRead)
            Dim startPoint As Point3d
            Dim secondPoint As Point3d

            ' The direction is read from the port end toward vertex 2, or toward NumberOfVertices
            ' - 3 when the end is connected. Either read needs a polyline of at least three
            ' vertices.
            If pline.NumberOfVertices < 3 Then
                Return pline.ObjectId
            End If
            If IsStart Then
                startPoint = pline.StartPoint
                secondPoint = pline.GetPoint3dAt(2)
            Else
                startPoint = pline.EndPoint
                secondPoint = pline.GetPoint3dAt(pline.NumberOfVertices - 3)
            End If


            ' In this method a vertical segment whose second point is above the port end gives
            ' TOP. For example, start (0,0) and second (0,5) give TOP, while second (0,-5) gives
            ' BOTTOM.
            If startPoint.X = secondPoint.X Then
                If startPoint.Y < secondPoint.Y Then
                    Alignment = "TOP"
                Else
                    Alignment = "BOTTOM"
                End If
            End If

            ' A horizontal segment whose second point lies to the right gives RIGHT. Start (0,0)
            ' and second (4,0) give RIGHT. If both points coincide, this test runs last and LEFT
            ' overwrites the vertical result. A diagonal segment sets nothing.
            If startPoint.Y = secondPoint.Y Then
                If startPoint.X < secondPoint.X Then
                    Alignment = "RIGHT"
                Else
                    Alignment = "LEFT"
                End If
            End If
            Return pline.ObjectId
        Else
            ' Nothing for an ObjectId structure yields the default, null ID.
            Return Nothing    ' Polyline does not exist
        End If

    End Function
    ''' <summary>
    ''' Searches the lines saved for the replaced symbol for one whose value names this port. Each
    ''' value is split on '@': the part before it selects the start or end of the line, and the part
    ''' after it is the port name.
    ''' </summary>
    Private Function GetAlignmentFromSavedReplaceLine(acTrans As Transaction, portName As String,
                                                      ByRef alignment As String) As ObjectId
        ' Resolve alignment from the saved replace line connected to this port.
        If polyLineList Is Nothing OrElse polyLineList.Count = 0 OrElse
           String.IsNullOrWhiteSpace(portName) Then
            ' With no saved lines or no port name there is nothing to match, so a null ID is
            ' returned and alignment is untouched.
            Return ObjectId.Null
        End If

        For Each entry As KeyValuePair(Of ObjectId, String) In polyLineList
            Dim parts() As String = entry.Value.Split("@"c)
            If parts.Length < 2 Then
                Continue For
            End If

            ' Port names match after trimming and ignoring case, so " in1 " matches "IN1".
            If Not String.Equals(parts(1).Trim(), portName.Trim(), StringComparison.OrdinalIgnoreCase) Then
                Continue For
            End If

            Dim line As Polyline = TryCast(acTrans.GetObject(entry.Key, OpenMode.ForRead), Polyline)
            ' Entries that are not polylines, or that have fewer than three vertices, are skipped
            ' because vertex 2 or NumberOfVertices - 3 would not exist.
            If line Is Nothing OrElse line.NumberOfVertices < 3 Then
                Continue For
            End If

            ' Any first part other than "StartPoint" (compared ignoring case) is treated as the
            ' line's end point.
            Dim isStartPoint As Boolean = String.Equals(parts(0), "StartPoint", StringComparison.OrdinalIgnoreCase)
            Dim startPoint As Point3d = If(isStartPoint, line.StartPoint, line.EndPoint)
            Dim secondPoint As Point3d = If(isStartPoint, line.GetPoint3dAt(2), line.GetPoint3dAt(line.NumberOfVertices - 3))

            If startPoint.X = secondPoint.X Then
                ' This mapping matches GetConnectedLine's. Start (10,0) with second
                ' (10,-4) gives BOTTOM here, and second (10,4) gives TOP. A second point to the
                ' right gives RIGHT.
                alignment = If(secondPoint.Y > startPoint.Y, "TOP", "BOTTOM")
            ElseIf startPoint.Y = secondPoint.Y Then
                alignment = If(secondPoint.X > startPoint.X, "RIGHT", "LEFT")
            End If

            ' The first matching line is returned even when it is diagonal. In that case alignment
            ' keeps its incoming value.
            Return line.ObjectId
        Next

        Return ObjectId.Null
    End Function

    ''' <summary>
    ''' Falls back to position: accepts the first saved line, in dictionary enumeration order, whose
    ''' port end lies within maxDistance of the port. It uses the same direction mapping as the
    ''' name-based search.
    ''' </summary>
    Private Function GetAlignmentFromNearbyReplaceLine(acTrans As Transaction, portPosition As Point3d,
                                                       maxDistance As Double, ByRef alignment As String) As ObjectId
        If polyLineList Is Nothing OrElse polyLineList.Count = 0 Then
            Return ObjectId.Null
        End If

        ' The radius is floored at 0.01, so a zero or negative width from the caller still accepts
        ' a line ending almost exactly on the port.
        Dim effectiveDistance As Double = Math.Max(maxDistance, 0.01)

        For Each entry As KeyValuePair(Of ObjectId, String) In polyLineList
            Dim parts() As String = entry.Value.Split("@"c)
            If parts.Length = 0 Then
                Continue For
            End If

            Dim line As Polyline = TryCast(acTrans.GetObject(entry.Key, OpenMode.ForRead), Polyline)
            If line Is Nothing OrElse line.NumberOfVertices < 3 Then
                Continue For
            End If

            Dim isStartPoint As Boolean = String.Equals(parts(0), "StartPoint", StringComparison.OrdinalIgnoreCase)
            Dim startPoint As Point3d = If(isStartPoint, line.StartPoint, line.EndPoint)
            ' For example, a port at (5,5), a line end at (5.3,5) and a radius of 0.5 give a
            ' distance of 0.3, so the line is accepted. At (5.6,5) the distance is 0.6 and the
            ' line is skipped.
            If startPoint.DistanceTo(portPosition) > effectiveDistance Then
                Continue For
            End If

            Dim secondPoint As Point3d = If(isStartPoint, line.GetPoint3dAt(2), line.GetPoint3dAt(line.NumberOfVertices - 3))

            If startPoint.X = secondPoint.X Then
                alignment = If(secondPoint.Y > startPoint.Y, "TOP", "BOTTOM")
            ElseIf startPoint.Y = secondPoint.Y Then
                alignment = If(secondPoint.X > startPoint.X, "RIGHT", "LEFT")
            End If

            Return line.ObjectId
        Next

        Return ObjectId.Null
    End Function

    ' Replace Symbol: populate the port alignment from every line connected to a replace port.
    Private Sub PopulatePortAlignmentFromConnections(acTrans As Transaction)

        ' This pass fills in per-port alignments from the saved replace lines after the block's
        ' ports have been scanned. It overwrites entries that the port loop already put in
        ' PortAlignmentDict.
        If polyLineList Is Nothing OrElse polyLineList.Count = 0 Then
            Return
        End If

        ' The loop runs over a list copy of the dictionary's entries rather than the dictionary
        ' itself.
        For Each entry As KeyValuePair(Of ObjectId, String) In polyLineList.ToList()

            Dim parts() As String = entry.Value.Split("@"c)
            If parts.Length < 2 Then
                Continue For
            End If

            ' Use ToUpperInvariant() so that all port dictionaries share the same key.
            Dim portName As String = parts(1).Trim().ToUpperInvariant()

            ' Saved entries that no longer resolve to a polyline in this transaction are ignored.
            Dim l As Polyline = TryCast(acTrans.GetObject(entry.Key, OpenMode.ForRead), Polyline)
            If l Is Nothing Then
                Continue For
            End If

            Dim isStartPoint As Boolean = String.Equals(parts(0), "StartPoint", StringComparison.OrdinalIgnoreCase)
            Dim alignStr As String = String.Empty

            ' Fewer than three vertices leaves no second point to read a direction from.
            If l.NumberOfVertices < 3 Then
                Continue For
            End If

            Dim startPoint As Point3d
            Dim secondPoint As Point3d

            If isStartPoint Then
                startPoint = l.StartPoint
                secondPoint = l.GetPoint3dAt(2)
            Else
                startPoint = l.EndPoint
                secondPoint = l.GetPoint3dAt(l.NumberOfVertices - 3)
            End If

            ' Same mapping as the saved-line searches: a second point above the port end gives
            ' TOP, below gives BOTTOM, to the right gives RIGHT and to the left gives LEFT.
            If startPoint.X = secondPoint.X Then
                alignStr = If(secondPoint.Y > startPoint.Y, "TOP", "BOTTOM")
            ElseIf startPoint.Y = secondPoint.Y Then
                alignStr = If(secondPoint.X > startPoint.X, "RIGHT", "LEFT")
            End If

            ' A diagonal or zero-length segment yields no direction, so that line contributes
            ' nothing.
            If String.IsNullOrEmpty(alignStr) Then
                Continue For
            End If

            ' Keyed by port name; the last line connected to a port wins.
            PortAlignmentDict(portName) = alignStr

            ' Only set PortText / Pos / PosTopBottom when PortText hasn't been set yet.
            If PortText.Trim().Length = 0 Then
                ' The reference port is taken from this pass only if the port loop left PortText
                ' empty. The first usable line in enumeration order then supplies the port name,
                ' alignment and both side values.
                PortText = portName
                PortAlignment = alignStr
                If PortLeftRightDict.ContainsKey(portName) Then
                    Pos = PortLeftRightDict(portName)
                End If
                If PortTopBottomDict.ContainsKey(portName) Then
                    PosTopBottom = PortTopBottomDict(portName)
                End If
            End If
        Next
    End Sub


    Private Function GetReplaceSymbolInfo() As String
        ' sItem stays Nothing unless an ITEM# attribute is found. It is still returned if the
        ' capture later fails inside the transaction.
        Dim sItem As String
        ' With no symbol marked for replacement, an empty string is returned and every piece of
        ' replacement state keeps its earlier values.
        If ReplaceSymbolObjectId.IsNull = False Then
            ' All per-replacement state is rebuilt from scratch, so ports, lines, flips and
            ' rotation from an earlier replacement cannot leak into this one.
            portsPositionDict = New Dictionary(Of Point3d, String)
            polyLineList = New Dictionary(Of ObjectId, String)
            PortPosDict = New Dictionary(Of String, Point3d)
            PortAlignmentDict = New Dictionary(Of String, String)
            PortLeftRightDict = New Dictionary(Of String, String)
            PortTopBottomDict = New Dictionary(Of String, String)
            PortText = String.Empty
            PortAlignment = String.Empty
            Pos = String.Empty
            PosTopBottom = String.Empty
            SymFlipHorz = False
            SymFlipVert = False
            SymRot = False
            SymRotAngle = 0.0
            SymRotationCount = 0
            ReplaceOldItemIdCenter = Point3d.Origin

            ' The previous successful port capture is copied out first, because this call may have
            ' to fall back to it when no alignment can be found now.
            Dim alignmentPrevious As String = PortAlignmentPrevious
            Dim prevPortText As String = PortTextPrevious
            Dim prevPos As String = PosPrevious
            Dim prevPosTopBottom As String = PosTopBottomPrevious

            ' The transaction only reads objects. It is committed on success; any exception aborts
            ' it and leaves the dictionaries partly filled.
            Using acTrans As Transaction = oActiveDocument.Database.TransactionManager.StartTransaction()
                Try
                    Dim OEntity As Entity
                    OEntity = acTrans.GetObject(ReplaceSymbolObjectId, OpenMode.ForRead)

                    ' An entity that is not a block reference captures nothing and makes the
                    ' function return Nothing.
                    If TypeOf (OEntity) Is BlockReference Then

                        Dim blkSymbol As BlockReference = DirectCast(OEntity, BlockReference)
                        If blkSymbol Is Nothing = False Then
                            ' Midpoint is the centre of the block's best-fit extents in drawing
                            ' coordinates, with Z forced to 0. For example, extents (0,0) to
                            ' (10,4) give (5,2). The port side tests compare against this point.
                            Dim OriginalHStWidth As Point3d = blkSymbol.GeometryExtentsBestFit().MaxPoint
                            Dim OriginalHEndWidth As Point3d = blkSymbol.GeometryExtentsBestFit().MinPoint
                            Dim Midpoint As Point3d = New Point3d((OriginalHEndWidth.X + OriginalHStWidth.X) / 2, (OriginalHEndWidth.Y + OriginalHStWidth.Y) / 2, 0)

                            Dim symbolAttCol As AttributeCollection = blkSymbol.AttributeCollection
                            ' The first attribute tagged ITEM#, ignoring case, supplies the old
                            ' item number and the centre point of that attribute, which are kept
                            ' for the replacement.
                            For Each attRefId As ObjectId In CType(symbolAttCol, IEnumerable)
                                Dim attRef As AttributeReference = acTrans.GetObject(attRefId, OpenMode.ForRead)
                                If attRef.Tag.ToUpper() = "ITEM#" Then
                                    sItem = attRef.TextString
                                    ReplaceOldItemIdCenter = GetEntityCenterPoint(attRef)
                                    Exit For
                                End If
                            Next
                            IsReplaceIncludedInPartList = oSymbolProperty.GetPropertyValueFromInternalName(blkSymbol, "IncludedinPartsList", "InternalProperties")
                            AcceIDSymbolReplace = oSymbolProperty.GetPropertyValueFromInternalName(blkSymbol, "AssemblyID", "InternalProperties")

                            ' Adding the symbol line data to dictionary so we can use it during replace symbol
                            polyLineList = HyDrawCAD_CommonFunction.CCommand.GetConnectedLines(oActiveDocument, blkSymbol.ObjectId)

                            Dim OSymbolDefination As BlockTableRecord = acTrans.GetObject(blkSymbol.BlockTableRecord, OpenMode.ForRead)
                            Dim OChildEntity As DBObject = Nothing
                            Dim OPortSymbol As BlockReference = Nothing
                            Dim OBlkExtents As Extents3d
                            Dim OPortMiddelPoint As Point3d

                            ' Every entity in the block definition is visited in definition order,
                            ' and nested block references named PORT are treated as ports.
                            Dim OChildEntityEnum As BlockTableRecordEnumerator = OSymbolDefination.GetEnumerator()
                            Dim firstPort As String = String.Empty

                            While (OChildEntityEnum.MoveNext())

                                OChildEntity = acTrans.GetObject(OChildEntityEnum.Current, OpenMode.ForRead)
                                If TypeOf (OChildEntity) Is BlockReference Then
                                    OPortSymbol = OChildEntity
                                    OBlkExtents = OPortSymbol.GeometryExtentsBestFit()
                                    ' dist is recomputed for every nested block reference before
                                    ' the name test. For a port it becomes that port's own width
                                    ' times the block's X scale, such as 0.2 times 2 giving 0.4.
                                    ' This value is the proximity radius.
                                    dist = (OBlkExtents.MaxPoint.X - OBlkExtents.MinPoint.X) * (blkSymbol.ScaleFactors(0))
                                    If OPortSymbol.Name.ToUpper = "PORT" Then
                                        ' The port's insertion point is transformed by the block
                                        ' transform into drawing coordinates, so it can be
                                        ' compared with Midpoint and with line ends in the
                                        ' drawing.
                                        OPortMiddelPoint = OPortSymbol.Position.TransformBy(blkSymbol.BlockTransform)

                                        Dim oBlockAttCol As AttributeCollection = OPortSymbol.AttributeCollection
                                        For Each BlkAttrefID As ObjectId In oBlockAttCol
                                            Dim acAttRef As AttributeReference = acTrans.GetObject(BlkAttrefID, OpenMode.ForRead)
                                            If acAttRef.Tag.ToUpper() = "PORT_NAME" Then

                                                Dim textTag = acAttRef.TextString.ToUpper()
                                                ' portsPositionDict.Add raises an exception if two
                                                ' ports sit at exactly the same point. That ends the
                                                ' capture through the Catch below.
                                                portsPositionDict.Add(OPortMiddelPoint, textTag)

                                                Dim portAlignmentId = New Point3d(OPortMiddelPoint.X, OPortMiddelPoint.Y, OPortMiddelPoint.Z)

                                                ' When a port name repeats, the first port with that
                                                ' name keeps its position and side values.
                                                If Not PortPosDict.ContainsKey(textTag) Then
                                                    PortPosDict.Add(textTag, portAlignmentId)
                                                End If

                                                If Not PortLeftRightDict.ContainsKey(textTag) Then
                                                    PortLeftRightDict.Add(textTag, IsPortLeftRight(Midpoint, OPortMiddelPoint))
                                                End If

                                                If Not PortTopBottomDict.ContainsKey(textTag) Then
                                                    PortTopBottomDict.Add(textTag, IsPortTopBottom(Midpoint, OPortMiddelPoint))
                                                End If

                                                Dim portAlign As String = String.Empty
                                                ' The alignment is resolved by up to three lookups
                                                ' in order: the live connection to this port, a
                                                ' saved line that names the port, then a saved line
                                                ' ending near the port. Each lookup runs only while
                                                ' portAlign is still empty.
                                                GetConnectedLine(acTrans, oActiveDocument, OPortSymbol.ObjectId, blkSymbol, portAlign)
                                                If portAlign = String.Empty Then
                                                    GetAlignmentFromSavedReplaceLine(acTrans, textTag, portAlign)
                                                End If
                                                If portAlign = String.Empty Then
                                                    ' Fallback: take alignment from the nearest saved replace line to this port.
                                                    GetAlignmentFromNearbyReplaceLine(acTrans, OPortMiddelPoint, dist, portAlign)
                                                End If
                                                If Not PortAlignmentDict.ContainsKey(textTag) Then
                                                    PortAlignmentDict.Add(textTag, portAlign)
                                                End If

                                                ' firstPort records the first named port in
                                                ' definition order, whether or not a direction was
                                                ' found for it.
                                                If firstPort = String.Empty Then
                                                    firstPort = textTag

                                                End If

                                                ' PortText, Pos, PortAlignment and PosTopBottom values are empty if first port of block reference does not have a connected line
                                                If PortText.Trim() = String.Empty AndAlso portAlign <> String.Empty Then
                                                    PortText = textTag
                                                    PortAlignment = portAlign
                                                    Pos = PortLeftRightDict(textTag)
                                                    PosTopBottom = PortTopBottomDict(textTag)
                                                End If
                                            End If
                                        Next
                                    End If
                                End If
                            End While

                            ' This pass runs after the port loop so its "last line wins" values
                            ' replace the loop's per-port alignments. It can set the reference
                            ' port only if none was found.
                            PopulatePortAlignmentFromConnections(acTrans)
                            ' When still no alignment exists, the last successful capture is
                            ' restored as a whole set, so port name, alignment and both side
                            ' values stay consistent with each other.
                            If PortAlignment.Trim() = String.Empty AndAlso alignmentPrevious <> String.Empty Then
                                PortAlignment = alignmentPrevious
                                PortText = prevPortText
                                Pos = prevPos
                                PosTopBottom = prevPosTopBottom
                            End If
                            If PortText.Trim().Equals(String.Empty) AndAlso firstPort <> String.Empty Then
                                PortText = firstPort
                                If PortAlignmentDict.ContainsKey(firstPort) Then
                                    PortAlignment = PortAlignmentDict(firstPort)
                                End If
                                If PortLeftRightDict.ContainsKey(firstPort) Then
                                    Pos = PortLeftRightDict(firstPort)
                                End If
                                If PortTopBottomDict.ContainsKey(firstPort) Then
                                    PosTopBottom = PortTopBottomDict(firstPort)
                                End If
                            End If
                            ' Only a capture that ends with an alignment updates the remembered
                            ' values, so a failed capture never erases a good earlier one.
                            If PortAlignment.Trim() <> String.Empty Then
                                PortAlignmentPrevious = PortAlignment
                                PortTextPrevious = PortText
                                PosPrevious = Pos
                                PosTopBottomPrevious = PosTopBottom
                            End If
                            oldPosition = blkSymbol.Position
                            Dim FlipRotateResultBuffer As New ResultBuffer
                            ' If the block has no FlipAndRotate XData, the buffer is Nothing, and
                            ' the flip and rotation values stay at their defaults of False and 0.
                            FlipRotateResultBuffer = blkSymbol.GetXDataForApplication("FlipAndRotate")
                            Dim count As Integer = 0
                            SymFlipHorz = False
                            SymFlipVert = False
                            SymRot = False
                            SymRotAngle = 0.0
                            SymRotationCount = 0
                            If Not FlipRotateResultBuffer Is Nothing Then
                                Dim itr As ResultBufferEnumerator = FlipRotateResultBuffer.GetEnumerator()
                                While (itr.MoveNext())
                                    Dim xDataType As TypedValue = itr.Current
                                    ' Group code 1040 holds XData reals. The first three reals, in
                                    ' order, set horizontal flip, vertical flip and rotation when
                                    ' they are non-zero. The count advances on every real,
                                    ' including zero ones.
                                    If xDataType.TypeCode = 1040 Then
                                        If xDataType.Value <> 0 Then
                                            If count = 0 Then
                                                SymFlipHorz = True
                                            ElseIf count = 1 Then
                                                SymFlipVert = True
                                            ElseIf count = 2 Then
                                                SymRot = True
                                            End If
                                        End If
                                        count = count + 1
                                    ElseIf xDataType.TypeCode = 1070 Then
                                        ' Group code 1070 holds a 16-bit integer, read as a number
                                        ' of quarter turns. A value of 3 gives a rotation angle of
                                        ' 270.
                                        SymRotationCount = xDataType.Value
                                        SymRotAngle = SymRotationCount * 90
                                    End If
                                End While
                            End If
                        End If
                    End If
                    acTrans.Commit()
                Catch ex As System.Exception
                    ' Any failure while reading abandons the transaction but not the function,
                    ' which still returns whatever item number was read before the failure.
                    acTrans.Abort()
                    Log(ex.Message)
                End Try
            End Using
            Return sItem
        Else
            Return String.Empty
        End If

    End Function
    'Check port position to set top or bottom alignment
    Private Function IsPortTopBottom(ByVal Midpoint As Point3d, ByVal Point As Point3d) As String
        Dim TopBottom As String = String.Empty

        ' Both values are rounded to four decimals before comparing, so tiny drawing noise counts
        ' as level. Y values of 2.00001 and 2.00004 both round to 2.0, which gives TOP, because
        ' ties go to TOP.
        If Math.Round(Point.Y, 4) < Math.Round(Midpoint.Y, 4) Then
            TopBottom = "BOTTOM"
        Else
            TopBottom = "TOP"
        End If

        Return TopBottom
    End Function

    Private Function IsPortLeftRight(ByVal Midpoint As Point3d, ByVal Point As Point3d) As String
        Dim LeftRight As String = String.Empty

        ' Uses the same four-decimal rounding as IsPortTopBottom. A port level with the midpoint,
        ' or to its right, reports RIGHT.
        If Math.Round(Point.X, 4) < Math.Round(Midpoint.X, 4) Then
            LeftRight = "LEFT"
        Else
            LeftRight = "RIGHT"
        End If

        Return LeftRight
    End Function

    Private Sub LSviewMenuSymbol_SymbolDoubleClick(ByVal imgName As String) Handles LSviewMenuSymbol.SymbolDoubleClick

        SelectedLibraryName = ComLibrary.Text
        SelectedSymbolName = imgName
        ' A double-click carries no location, so the insertion point is cleared and the insert
        ' command is told to ask for one.
        AskForSymbolInsertionPoint = True
        SymbolInsertionPoint = Nothing

        'Start dragging the symbol
        If ChkReplaceSymbol.Checked = False Then
            TextSymbolReplace = String.Empty
        Else
            ' The replacement target's data is captured at the moment of the double-click, just as
            ' StartDrag does for a drag.
            TextSymbolReplace = GetReplaceSymbolInfo()
        End If

        isLocalDB = RbtLocalDB.Checked

        ' Focus moves to the AutoCAD main window before the command is sent, so the command goes
        ' to the drawing rather than to this panel.
        SetFocus(Autodesk.AutoCAD.ApplicationServices.Core.Application.MainWindow.Handle)
        SendCommand("InsertSymbol")

    End Sub

    Private Sub LSviewMenuSymbol_SymbolDroped(ByVal SymbolName As String, ByVal Point As Autodesk.AutoCAD.Geometry.Point3d) Handles LSviewMenuSymbol.SymbolDroped

        SelectedLibraryName = ComLibrary.Text
        SelectedSymbolName = SymbolName
        ' A drop already supplies the drawing point, so no prompt is requested. TextSymbolReplace
        ' is not refreshed here; the value captured in StartDrag is used.
        AskForSymbolInsertionPoint = False
        SymbolInsertionPoint = Point
        SetFocus(Autodesk.AutoCAD.ApplicationServices.Core.Application.MainWindow.Handle)

        isLocalDB = RbtLocalDB.Checked

        SendCommand("InsertSymbol")

    End Sub

#End Region


    Public Sub Log(ByVal msg As String)

    End Sub
End Class

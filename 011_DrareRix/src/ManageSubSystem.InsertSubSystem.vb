Imports VestLocalization.ResManager
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.DatabaseServices
Imports System.Runtime.InteropServices
Imports Autodesk.AutoCAD.EditorInput
Imports System.Text
Imports Autodesk.AutoCAD.Runtime
Imports System.Xml
Imports ObvaRia
Imports TalvaBex
Imports HyDrawCAD2024_Utility
Imports HyDrawCAD_PropertyManager
Imports HyDrawLibraryManager_Utility


Partial Public Class ManageSubSystem
    Inherits UserControl

    ''' <summary>
    ''' Fits the viewport record to the model-space extents while keeping its own
    ''' width-to-height ratio. UpdateExt(True) recalculates Extmin and Extmax first, so the fit
    ''' reflects the drawing's current contents.
    ''' </summary>
    Private Shared Sub SetViewportToExtents(db As Database, viewportTableRec As ViewportTableRecord)
        ' Set the width and height to match the overall model space extents
        db.UpdateExt(True)
        Dim width As Double = viewportTableRec.Width
        Dim height As Double = viewportTableRec.Height
        ' The record's aspect ratio, which the result keeps: a record 40 wide and 20 high
        ' gives extRatio 2.
        Dim extRatio As Double = width / height

        ' Point the viewport back down the world Z-axis
        Dim dir As Matrix3d = Matrix3d.PlaneToWorld(
            viewportTableRec.ViewDirection
        )
        ' Builds the view-to-world transform in three steps: the plane of the view direction,
        ' a shift to the view target, then a rotation by the negative view twist. It is
        ' inverted below so that the extents can be measured along the screen's own X and Y
        ' axes.
        dir = Matrix3d.Displacement(
            viewportTableRec.Target - Point3d.Origin
        ) * dir
        dir = Matrix3d.Rotation(
            -viewportTableRec.ViewTwist,
            viewportTableRec.ViewDirection,
            viewportTableRec.Target
        ) * dir

        ' Calculate the ratios for the extents * height and height vs width
        dir = dir.Inverse()
        ' The world extents box is carried into view coordinates, so widthExtents and
        ' heightExtents are screen-aligned sizes even for a twisted or non-plan view.
        Dim ext As New Extents3d(db.Extmin, db.Extmax)
        ext.TransformBy(dir)
        Dim widthExtents As Double = ext.MaxPoint.X - ext.MinPoint.X
        Dim heightExtents As Double = ext.MaxPoint.Y - ext.MinPoint.Y
        Dim cenPt As New Point2d(
            (ext.MaxPoint.X + ext.MinPoint.X) * 0.5,
            (ext.MaxPoint.Y + ext.MinPoint.Y) * 0.5
        )

        ' Calculate the new height
        If widthExtents > heightExtents * extRatio Then
            ' Whichever dimension is tighter decides the height. Extents 100 wide and 30 high
            ' with ratio 2 give 100 > 60, so the height grows to 50 and the width becomes 100.
            ' Extents 50 wide and 30 high keep a height of 30 and get a width of 60, which
            ' still covers them.
            heightExtents = widthExtents / extRatio
        End If

        ' Update the supplied viewportTableRec instance with the new settings
        viewportTableRec.Height = heightExtents
        ' The width is always derived from the new height, so the viewport never changes its
        ' aspect ratio.
        viewportTableRec.Width = heightExtents * extRatio
        ' The centre is in view coordinates because it was taken from the transformed extents.
        viewportTableRec.CenterPoint = cenPt
    End Sub

    ' Points the current active viewport to the extents
    Private Shared Sub ModelZoomExtents(acTempDoc As Document)

        ' Get the current database and start a transaction
        Dim db As Database = acTempDoc.Database
        Dim ed As Editor = acTempDoc.Editor
        ' Writing the viewport table from a modeless panel needs a document lock.
        ' ProtectedAutoWrite is used because the active viewport record is modified.
        Dim docLock As DocumentLock = acTempDoc.LockDocument(
            DocumentLockMode.ProtectedAutoWrite,
            Nothing, Nothing, False
        )

        Dim tr As Transaction = db.TransactionManager.StartTransaction()
        Try
            Try
                ' Get the current viewport table record
                Dim viewportTable As ViewportTable = DirectCast(
                    tr.GetObject(db.ViewportTableId, OpenMode.ForRead),
                    ViewportTable
                )

                ' And update the active viewport on the screen
                For Each vptId As ObjectId In viewportTable
                    Dim vpTblRec As ViewportTableRecord = tr.GetObject(vptId, OpenMode.ForRead)
                    ' The current tiled viewport is the table record named "*Active".
                    If vpTblRec.Name = "*Active" Then
                        ' The on-screen view is copied into the table records before the
                        ' record is read, and the edited record is pushed back to the screen
                        ' afterwards. Without both calls, the fit would start from stale
                        ' values or never appear.
                        ed.UpdateTiledViewportsInDatabase()
                        vpTblRec.UpgradeOpen()
                        SetViewportToExtents(db, vpTblRec)
                        ed.UpdateTiledViewportsFromDatabase()
                    End If
                Next
                tr.Commit()
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                ' Only AutoCAD runtime exceptions are caught and abort the zoom. Any other
                ' exception propagates, but the Finally block still disposes the transaction
                ' and then the lock.
                tr.Abort()
            End Try
        Finally
            tr.Dispose()
            docLock.Dispose()
        End Try

    End Sub
    ''' <summary>
    ''' Returns True when any registered application name in the text's XData (group code 1001)
    ''' contains "ID" or "Function" and the entity returns XData for that application. The
    ''' substring test is case-sensitive.
    ''' </summary>
    Private Function IsSolenoidTextEntity(blkEntity As DBText) As Boolean
        If blkEntity.XData IsNot Nothing Then

            ' Get the XData in which we are interested
            Dim blockData As ResultBuffer = blkEntity.XData

            For Each rb As TypedValue In blockData
                If rb.TypeCode = 1001 Then
                    If rb.Value.ToString.Contains("ID") Then
                        Dim xdataID As ResultBuffer = blkEntity.GetXDataForApplication(rb.Value.ToString)
                        If xdataID IsNot Nothing Then
                            Return True
                        End If
                    End If
                    If rb.Value.ToString.Contains("Function") Then
                        Dim xdataFunction As ResultBuffer = blkEntity.GetXDataForApplication(rb.Value.ToString)
                        If xdataFunction IsNot Nothing Then
                            Return True
                        End If
                    End If
                End If
            Next
        End If
        ' Text with no XData, or with no matching application name, is reported as False.
        Return False
    End Function
    ''' <summary>
    ''' Turns off a description-text layer. Exit For stops at the first layer named
    ''' ISO_TEX_DES_EU or ISO_TEX_DES_US, so when both exist only the one enumerated first is
    ''' turned off. The change is kept only if Commit runs.
    ''' </summary>
    Private Sub ChangeSolinoidLayer(acTempDoc As Document)
        Dim tr As Transaction = acTempDoc.Database.TransactionManager.StartTransaction()
        Dim docLock As DocumentLock = acTempDoc.LockDocument(
            DocumentLockMode.ProtectedAutoWrite,
            Nothing, Nothing, False
        )
        Try
            Try
                Dim bFound As Boolean = False
                Dim acLyrTbl As LayerTable
                acLyrTbl = tr.GetObject(acTempDoc.Database.LayerTableId, OpenMode.ForRead)
                Dim acLyrTblRec As LayerTableRecord
                For Each acObjId As ObjectId In acLyrTbl
                    acLyrTblRec = tr.GetObject(acObjId, OpenMode.ForRead)
                    If acLyrTblRec.Name = "ISO_TEX_DES_EU" Or acLyrTblRec.Name = "ISO_TEX_DES_US" Then
                        bFound = True
                        ' The layer is opened for write just long enough to switch IsOff, then
                        ' returned to read mode.
                        acLyrTblRec.UpgradeOpen()
                        acLyrTblRec.IsOff = True
                        acLyrTblRec.DowngradeOpen()
                        Exit For
                    End If
                Next
                tr.Commit()
            Catch exception As Autodesk.AutoCAD.Runtime.Exception
                tr.Abort()
            End Try
        Finally
            tr.Dispose()
            docLock.Dispose()
        End Try

    End Sub
    ''' <summary>
    ''' Sets the PORT_NAME attribute height to 2 on every block reference named PORT, matched in
    ''' any case, that sits directly in model space. PORT blocks nested inside other block
    ''' definitions are not visited.
    ''' </summary>
    Private Sub ChangePortName(acTemp As Document)
        ' Start a transaction
        Dim acLckDoc As DocumentLock = acTemp.LockDocument(
            DocumentLockMode.ProtectedAutoWrite,
            Nothing, Nothing, False
        )
        Dim acTrans As Transaction = acTemp.Database.TransactionManager.StartTransaction()
        Try
            Try
                ' Open the Block table for read
                Dim acBlkTbl As BlockTable
                acBlkTbl = acTrans.GetObject(acTemp.Database.BlockTableId, OpenMode.ForRead)

                ' Open the Block table record Model space for read
                Dim acBlkTblRec As BlockTableRecord
                acBlkTblRec = acTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace),
                                            OpenMode.ForRead)

                Dim Acblk As BlockReference

                For Each ObjectId As ObjectId In acBlkTblRec
                    ' Open the selected object for read
                    Dim acEnt As DBObject
                    acEnt = acTrans.GetObject(ObjectId, OpenMode.ForRead)
                    If TypeOf acEnt Is BlockReference Then
                        Acblk = acEnt
                        If Acblk.Name.ToUpper = "PORT" Then
                            Dim attrbcollVL As AttributeCollection
                            attrbcollVL = Acblk.AttributeCollection
                            Dim attrrefVL As AttributeReference
                            For i As Integer = 0 To attrbcollVL.Count - 1
                                attrrefVL = acTrans.GetObject(attrbcollVL(i), OpenMode.ForRead)
                                ' The tag comparison is exact and case-sensitive, unlike the
                                ' block-name test above it.
                                If attrrefVL.Tag = "PORT_NAME" Then
                                    attrrefVL.UpgradeOpen()
                                    attrrefVL.Height = 2
                                    attrrefVL.DowngradeOpen()
                                End If
                            Next
                        End If
                    End If
                Next

                acTrans.Commit()
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                acTrans.Abort()
            End Try
        Finally
            acLckDoc.Dispose()
            acTrans.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' Drag-and-drop entry point. The dropped point is stored and prompting is turned off, so
    ''' the insert command places the subsystem at that point without asking for one.
    ''' </summary>
    Private Sub SymbolDroped(ByVal SymbolName As String, ByVal Point As Point3d)
        SelectedLibraryName = "Subsystems"
        SelectedSymbolName = SymbolName
        AskForSymbolInsertionPoint = False
        SymbolInsertionPoint = Point
        SetFocus(Autodesk.AutoCAD.ApplicationServices.Core.Application.MainWindow.Handle)
        ' The insertion itself runs inside the InsertManageSubSystem command. The data travels
        ' only through the shared fields set just above.
        SendCommand("InsertManageSubSystem")
    End Sub
    ''' <summary>
    ''' Appends one line per call. The file is created if it does not exist, and the Using block
    ''' closes it after each write.
    ''' </summary>
    Public Sub Log(msg As String)
        Dim logPath As String = "C:\VEST\LibraryExplorer.txt"
        Using sw As New System.IO.StreamWriter(logPath, True)
            sw.WriteLine(msg)
        End Using
    End Sub
    ''' <summary>
    ''' Command that inserts the selected subsystem drawing. It resolves the subsystem menu
    ''' database, looks up the symbol's drawing, symbol type, component type and description,
    ''' requires a component type, then inserts the drawing exploded at the stored point and
    ''' applies the colour setting.
    ''' </summary>
    <CommandMethod("InsertManageSubSystem")>
    Public Sub InsertSubSys()

        Dim oInsertionpoint As Point3d
        Dim ObjectId As ObjectId
        Dim bAlignment As Boolean = False
        Try
            ' In Visual Basic, Nothing compares equal to String.Empty. A command run before
            ' any drop or double-click therefore exits here.
            If SelectedSymbolName = String.Empty Then Exit Sub
            Dim oInsertSymbolUiltity As New HyDrawCAD2024_Utility.CUtility
            Dim acTrans As Transaction

            Dim Descriptionsymbolname As String
            Dim componentid As String
            ObjectId = New ObjectId
            Descriptionsymbolname = oInsertSymbolUiltity.GetFileName(SelectedSymbolName)
            Dim strErrMsg As String = String.Empty
            Dim strFileName As String
            Dim strModelCode As String
            Dim sDescription As String
            componentid = String.Empty
            Dim drawingConnectionFile As String
            Dim strDrawingName As String
            Dim strSymbolType As String
            Dim strPartNumber As String
            Dim strComponentType As String
            Dim fields As String = String.Empty
            strFileName = String.Empty
            strModelCode = String.Empty
            strComponentType = String.Empty
            drawingConnectionFile = String.Empty
            Dim oCNodeData As CNodeData
            Dim pathofDrawing As String
            Dim s As String
            Dim symbolFolder As String
            Dim path As String
            Dim blkid As ObjectId

            Dim LibraryNameToUse As String = String.Empty
            strFileName = GetDatabaseNamebyLibraryNameSubSystem("Subsystems", strErrMsg, LibraryNameToUse)
            s = oInsertSymbolUiltity.GetFileName(SelectedSymbolName)
            ' Only the text before the first dot is used for the lookup. For example,
            ' "Pump.dwg" is looked up as "Pump".
            Dim splt As String() = s.Split(".")
            drawingConnectionFile = oInsertSymbolUiltity.SubSystemDataPath & "\MenuData\" & strFileName

            oCNodeData = New CNodeData
            ' A failed lookup ends the command without any message. A missing component type,
            ' by contrast, is reported to the user below.
            If oCNodeData.GetSymbolDetailsByDrawingName(drawingConnectionFile, splt(0), strDrawingName, strSymbolType, strComponentType, sDescription) = False Then
                Exit Sub
            End If
            oCNodeData = Nothing
            If strComponentType = "" Then
                MsgBox(resManager.GetString("ComponentTypeIsNotSpecifiedForTheSelectedSymbol"), MsgBoxStyle.Exclamation, MsgCaption)
                Exit Sub
            End If

            Dim oCInsertSymbol As New CInsertSymbol
            ' The insertion and the colour change run inside this transaction on the active
            ' document. The Finally block disposes it, and an uncommitted transaction is
            ' aborted on dispose.
            acTrans = oActiveDocument.Database.TransactionManager.StartTransaction()
            Try
                symbolFolder = oInsertSymbolUiltity.SubSystemDataPath & "\Symbols"
                path = symbolFolder & "\" & strDrawingName & "\" & strDrawingName & "dwg"

                oCInsertSymbol.DrawingFolderPath = path
                oCInsertSymbol.DrawingName = s
                oCInsertSymbol.DataLibrary = strFileName
                oCInsertSymbol.ComponentType = strComponentType
                oCInsertSymbol.SymbolType = strSymbolType
                oCInsertSymbol.IsSubSystem = True
                ' This is False for a drop, which supplies its point, and True for a
                ' double-click, where SymbolInsertionPoint has been reset to the origin.
                oCInsertSymbol.AskInsertionPoint = AskForSymbolInsertionPoint

                ' A model code is passed on only when it is neither Nothing nor blank.
                If SelectedModelCode IsNot Nothing Then
                    If SelectedModelCode.Trim <> "" Then
                        oCInsertSymbol.ModelCode = SelectedModelCode
                    End If

                End If
                oCInsertSymbol.InsertPointX = SymbolInsertionPoint.X
                oCInsertSymbol.InsertPointY = SymbolInsertionPoint.Y
                oCInsertSymbol.InsertPointZ = SymbolInsertionPoint.Z

                If Not oCInsertSymbol.InsertExplodedSymbol(ObjectId, sDescription, True) Then
                    Exit Sub
                End If
                SetSymbolColorPerSetting(ObjectId)
                oCInsertSymbol = Nothing
                acTrans.Commit()
                oActiveDocument.Editor.UpdateScreen()
            Finally
                If acTrans IsNot Nothing Then acTrans.Dispose()
            End Try
        Catch e As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(e.Message, MsgBoxStyle.Exclamation, MsgCaption)
        End Try

    End Sub
    ''' <summary>
    ''' Double-click entry point. It asks for the insertion point at run time, resets the stored
    ''' point, clears TextSymbolReplace, then hands off to the same insert command as a drop.
    ''' </summary>
    Private Sub SymbolDoubleClick(ByVal imgName As String)
        SelectedLibraryName = "Subsystems"
        SelectedSymbolName = imgName
        AskForSymbolInsertionPoint = True
        SymbolInsertionPoint = New Point3d
        TextSymbolReplace = String.Empty
        SetFocus(Autodesk.AutoCAD.ApplicationServices.Core.Application.MainWindow.Handle)
        SendCommand("InsertManageSubSystem")
    End Sub
    ''' <summary>
    ''' Looks inside the block definition for the PORT reference whose PORT_NAME text equals
    ''' PortText. It returns IsPortTopBottom for the block's bounding-box centre and that port's
    ''' world position. Exit While stops at the first match, and the result is an empty string
    ''' when no port matches.
    ''' </summary>
    Private Function CheckPortPositionTopBottom(bref As BlockReference, acTrans As Transaction)
        Dim strPosition As String = String.Empty
        Dim br As BlockTableRecord = acTrans.GetObject(bref.BlockTableRecord, OpenMode.ForRead)
        Dim ent As DBObject = Nothing
        Dim acBlkRref As BlockReference = Nothing

        Dim brecsc As BlockTableRecordEnumerator = br.GetEnumerator
        Dim minpt As Point3d = bref.GeometryExtentsBestFit.MinPoint
        Dim maxpt As Point3d = bref.GeometryExtentsBestFit.MaxPoint
        ' The bounding-box centre has its Z forced to 0. A box from (0,0) to (10,4) gives
        ' (5,2,0).
        Dim midpt As Point3d = New Point3d((minpt.X + maxpt.X) / 2, (minpt.Y + maxpt.Y) / 2, 0)

        While brecsc.MoveNext
            ent = acTrans.GetObject(brecsc.Current, OpenMode.ForRead)
            If TypeOf ent Is BlockReference Then
                acBlkRref = ent
                If acBlkRref.Name.ToUpper = "PORT" Then
                    ' A nested port's Position is in block-definition coordinates.
                    ' BlockTransform moves it into the world coordinates of this insertion.
                    Dim pntIns As Point3d = acBlkRref.Position.TransformBy(bref.BlockTransform)
                    Dim attrColl As AttributeCollection = acBlkRref.AttributeCollection
                    For Each attrId As ObjectId In attrColl
                        Dim attr As AttributeReference = acTrans.GetObject(attrId, OpenMode.ForRead)
                        If attr.Tag.ToUpper = "PORT_NAME" Then
                            If attr.TextString = PortText Then
                                strPosition = IsPortTopBottom(midpt, pntIns)
                                Exit While
                            End If
                        End If
                    Next
                End If
            End If
        End While
        Return strPosition
    End Function
    ''' <summary>
    ''' Same search as CheckPortPositionTopBottom, but it asks IsPortLeftRight. The loop keeps
    ''' going after a match, so the last matching port decides the result.
    ''' </summary>
    Private Function CheckPortPosition(bref As BlockReference, acTrans As Transaction)
        Dim strPosition As String = String.Empty
        Dim br As BlockTableRecord = acTrans.GetObject(bref.BlockTableRecord, OpenMode.ForRead)
        Dim ent As DBObject = Nothing
        Dim acBlkRref As BlockReference = Nothing

        Dim brecsc As BlockTableRecordEnumerator = br.GetEnumerator
        Dim minpt As Point3d = bref.GeometryExtentsBestFit.MinPoint
        Dim maxpt As Point3d = bref.GeometryExtentsBestFit.MaxPoint
        Dim midpt As Point3d = New Point3d((minpt.X + maxpt.X) / 2, (minpt.Y + maxpt.Y) / 2, 0)
        Dim midpt_1 As Point3d = midpt
        Dim pntIns As Point3d
        Dim attrColl As AttributeCollection

        While brecsc.MoveNext
            ent = acTrans.GetObject(brecsc.Current, OpenMode.ForRead)
            If TypeOf ent Is BlockReference Then
                acBlkRref = ent
                If acBlkRref.Name.ToUpper = "PORT" Then
                    pntIns = acBlkRref.Position.TransformBy(bref.BlockTransform)
                    attrColl = acBlkRref.AttributeCollection
                    For Each attrId As ObjectId In attrColl
                        Dim attr As AttributeReference = acTrans.GetObject(attrId, OpenMode.ForRead)
                        If attr.Tag.ToUpper = "PORT_NAME" Then
                            If attr.TextString = PortText Then
                                strPosition = IsPortLeftRight(midpt_1, pntIns)
                            End If
                        End If
                    Next
                End If
            End If
        End While
        Return strPosition
    End Function
    ''' <summary>
    ''' Compares the points after rounding to four decimals. With the same X, a point above the
    ''' centre gives "BOTTOM" and one below gives "TOP". With the same Y, a point to the right
    ''' gives "LEFT" and one to the left gives "RIGHT". For example, centre (5,5) and point
    ''' (5,8) give "BOTTOM". When neither axis matches, the function returns Nothing.
    ''' </summary>
    Private Function GetPortAlignment(IntersectionPoint As Point3d, CenterPoint As Point3d) As String

        If Math.Round(IntersectionPoint.X, 4) = Math.Round(CenterPoint.X, 4) Then
            If IntersectionPoint.Y > CenterPoint.Y Then
                GetPortAlignment = "BOTTOM"
            Else
                GetPortAlignment = "TOP"
            End If
        ElseIf Math.Round(IntersectionPoint.Y, 4) = Math.Round(CenterPoint.Y, 4) Then
            If IntersectionPoint.X > CenterPoint.X Then
                GetPortAlignment = "LEFT"
            Else
                GetPortAlignment = "RIGHT"
            End If
        Else

        End If

    End Function
    ''' <summary>
    ''' Builds a closed rectangle through minpt, (maxX,minY), maxpt and (minX,maxY), dropping Z.
    ''' For example, (0,0) and (10,4) give corners (0,0), (10,0), (10,4) and (0,4). The polyline
    ''' is not added to any database here, so the caller must append or dispose it.
    ''' </summary>
    Private Function CreatePolyline(minpt As Point3d, maxpt As Point3d, midpt As Point3d)
        Dim ptb As New Point3d(maxpt.X, minpt.Y, 0)
        Dim ptd As New Point3d(minpt.X, maxpt.Y, 0)

        Dim Acpoly As New Polyline
        Acpoly.SetDatabaseDefaults()
        Acpoly.AddVertexAt(0, New Point2d(minpt.X, minpt.Y), 0, 0, 0)
        Acpoly.AddVertexAt(1, New Point2d(ptb.X, ptb.Y), 0, 0, 0)
        Acpoly.AddVertexAt(2, New Point2d(maxpt.X, maxpt.Y), 0, 0, 0)
        Acpoly.AddVertexAt(3, New Point2d(ptd.X, ptd.Y), 0, 0, 0)
        Acpoly.Closed = True
        Return Acpoly
    End Function
    ''' <summary>
    ''' Rebuilds both combo boxes in the same order: "All component types" first, then each type
    ''' name, then "None" last. If the component data connection reports an error, the method
    ''' records it and leaves both lists untouched.
    ''' </summary>
    Private Sub PopulateComponentType()
        Dim libraryKey As String = String.Empty
        Dim strDatabaseName As String = String.Empty
        ' The current text is captured before Clear, because clearing the items loses the
        ' selection that is restored below.
        Dim currentComponentType As String = ComboBoxCompType.Text
        Dim componentDLI As ComponentData
        Dim componentTypeTable As DataTable
        Dim drawingConnectionFile As String
        componentDLI = New ComponentData
        If componentDLI.ErrorInConnection() Then
            ErrorinConnection = componentDLI.ErrorInConnection
            componentDLI.Dispose()
            Exit Sub
        End If

        ComboBoxCompType.Items.Clear()
        ComboCompSearch.Items.Clear()
        ComboBoxCompType.Items.Add(resManager.GetString("AllComponentTypes"))
        ComboCompSearch.Items.Add(resManager.GetString("AllComponentTypes"))
        Dim LibraryNameToUse As String = String.Empty
        strDatabaseName = GetDatabaseNamebyLibraryNameSubSystem("SubSystems", libraryKey, LibraryNameToUse)
        strDatabaseName = oUtility.SubSystemDataPath & "\MenuData\" & strDatabaseName

        ' oComponentType is replaced only when a table is returned. If no table comes back,
        ' the lists hold just the "All" and "None" entries.
        componentTypeTable = componentDLI.GetComponentTypes(Applicationid, True)
        If Not componentTypeTable Is Nothing Then

            oComponentType = componentDLI.GetComponentTypeNames(componentTypeTable)

            Dim iCount As Integer
            For iCount = 0 To oComponentType.Rows.Count - 1
                ComboBoxCompType.Items.Add(oComponentType.Rows(iCount).Item(0))
                ComboBoxCompType.SelectedIndex = 0
                ComboCompSearch.Items.Add(oComponentType.Rows(iCount).Item(0))
                ComboCompSearch.SelectedIndex = 0

            Next

        End If

        ComboBoxCompType.Items.Add(resManager.GetString("None"))
        ComboCompSearch.Items.Add(resManager.GetString("None"))

        Try
            ' The previous component type is restored only if it is non-blank and still in the
            ' rebuilt list. Otherwise the first entry, "All", is selected.
            If currentComponentType.Trim <> String.Empty And ComboBoxCompType.Items.Contains(currentComponentType) Then
                ComboBoxCompType.Text = currentComponentType
            Else
                ComboBoxCompType.SelectedIndex = 0
            End If
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            ComboBoxCompType.SelectedIndex = 0
        End Try

        If Not componentDLI Is Nothing Then
            componentDLI.Dispose()
            componentDLI = Nothing
        End If
        Exit Sub
    End Sub
    ''' <summary>
    ''' Rebuilds the subsystem tree from the menu table. Every row is first loaded into
    ''' CNodeData. Then each row whose parent ID is 0 becomes a root node and PopulateChildNode
    ''' fills its children. An empty or blank library name leaves the tree as it was.
    ''' </summary>
    Private Sub PopulateSubSystemTreeView(oLibName As String)
        Dim oMenuData As DataTable
        Dim oNode As TreeNode
        Dim iCount As Integer
        Dim nodeID As String
        Dim parentId As String
        Dim oSymbolLibraryData As SymbolLibraryData

        If oLibName.Trim = String.Empty Then Exit Sub
        libSubsystemMenuData = Nothing
        oSymbolLibraryData = GetSubsystemMenuData()
        oMenuData = oSymbolLibraryData.GetMenuData

        oCNodeData = New CNodeData
        parentId = String.Empty
        If Not oMenuData Is Nothing Then
            For iCount = 0 To oMenuData.Rows.Count - 1
                nodeID = oMenuData.Rows(iCount).Item("NodeID")

                Try
                    ' Reading a ParentID that cannot be converted to a string, such as a
                    ' DBNull, throws. That row is then stored with an empty parent ID.
                    parentId = oMenuData.Rows(iCount).Item("ParentID")
                Catch Ex As System.Exception
                    parentId = String.Empty
                End Try
                oCNodeData.AddNode(nodeID, parentId, oMenuData.Rows(iCount).Item("NodeName"), oMenuData.Rows(iCount).Item("NodeID"))
            Next
        End If

        TreeViewComponent.Nodes.Clear()
        Dim I As Integer
        Try

            ' CNodeData is read with 1-based indexes, from 1 to getCount.
            For I = 1 To oCNodeData.getCount
                If Not oCNodeData.getNodeParentID(I) Is String.Empty Then

                    ' The parent ID string is compared with the number 0, so only rows whose
                    ' parent converts to 0 become root nodes.
                    If oCNodeData.getNodeParentID(I) = 0 Then
                        oNode = New TreeNode(oCNodeData.getNodeName(I))

                        oNode.Tag = oCNodeData.getNodeID(I).ToString
                        ' Children are attached before the root is added to the tree, so each
                        ' branch appears complete.
                        PopulateChildNode(oNode, oCNodeData.getNodeID(I).ToString)
                        TreeViewComponent.Nodes.Add(oNode)
                    End If


                End If

            Next
        Catch Ex As Autodesk.AutoCAD.Runtime.Exception

        Finally
            oNode = Nothing
            oCNodeData = Nothing
        End Try
        oMenuData = Nothing
    End Sub
    ''' <summary>
    ''' Returns True only when the file exists and the text "IsChecked" appears anywhere in the
    ''' root element's inner XML, whether in an element name, an attribute or text. A missing
    ''' file gives False. XML load errors are not AutoCAD exceptions, so they pass through the
    ''' Catch.
    ''' </summary>
    Public Function IsSelectedNodeExists(pathToXMLFile As String) As Boolean
        Try
            Dim doc As New XmlDocument()

            ' Load the XML data from the file
            If My.Computer.FileSystem.FileExists(pathToXMLFile) Then
                doc.Load(pathToXMLFile)
                Dim rootElement As XmlElement = doc.DocumentElement
                If rootElement.InnerXml.Contains("IsChecked") Then
                    Return True
                Else
                    Return False
                End If
            Else
                Return False
            End If
        Catch Ex As Autodesk.AutoCAD.Runtime.Exception
        End Try
    End Function

End Class

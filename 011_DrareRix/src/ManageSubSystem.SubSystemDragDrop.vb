Imports System.IO

Imports VestLocalization

Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry

Partial Public Class ManageSubSystem
    Inherits System.Windows.Forms.UserControl
    ''' <summary>
    ''' Copies the selection into a new drawing, normalises it, adds labels, saves the drawing and
    ''' preview under a fresh GUID, registers it, and refreshes the symbol list.
    ''' </summary>
    Public Sub AddSymbolDragDrop()
        ' The handlers are detached while the temporary document is created, made current and
        ' closed, so those document events do not reach this control's handlers; they are attached
        ' again at the end of the method.
        RemoveHandler oDocsManager.DocumentCreated, AddressOf oDocsManager_DocumentToBeActivated
        RemoveHandler oDocsManager.DocumentToBeActivated, AddressOf oDocsManager_DocumentToBeActivated
        RemoveHandler oDocsManager.DocumentBecameCurrent, AddressOf oDocsManager_BecameCurrent
        oActiveDocument = Core.Application.DocumentManager.MdiActiveDocument
        Dim IDCollection As New ObjectIdCollection

        If SelectedEntities IsNot Nothing Then
            For Each id As ObjectId In SelectedEntities
                IDCollection.Add(id)
            Next
        End If
        Dim SymbolImagePath As String
        Dim SymbolDrawingPath As String
        Dim ValidSymbolCount As Integer = 0
        Dim InsertPoint As Point3d
        Dim blnAlert As Boolean = False
        ' "All component types" is not a real type, so the symbol is only built once a specific
        ' type has been chosen.
        If Not ComponentType.Equals(resManager.GetString("AllComponentTypes")) Then
            Try
                ' ValidSymbolCount is 0 here, so GetInsertionPoint works from the combined extents
                ' of the selected block references. If it throws an AutoCAD exception, the message
                ' is shown and InsertPoint keeps its default value, the origin.
                InsertPoint = GetInsertionPoint(ValidSymbolCount)
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                MsgBox(ex.Message)
            End Try
            ' Two-element arrays holding X in index 0 and Y in index 1 for the combined extents of
            ' the visible copied entities.
            Dim BoundBoxMaxPoint As Double()
            Dim BoundBoxMinPoint As Double()
            BoundBoxMaxPoint = New Double(1) {}
            BoundBoxMinPoint = New Double(1) {}
            Dim LibraryPath As String = oUtility.SubSystemDataPath
            Dim oData As TalvaBex.HyDrawGenData = New TalvaBex.HyDrawGenData
            Dim dt1 As DataTable = oData.GetLibraryDetail(LibraryID)
            oData.Dispose()
            oData = Nothing
            LibraryPath = LibraryPath & "\Symbols"
            ' The library's database file name comes from the first row of its detail table, so
            ' the library must have at least one row.
            Dim DatabasePath As String = oUtility.SubSystemDataPath & "\MenuData\" & dt1.Rows(0)("DataBaseName")
            Dim TargetFolder As String = LibraryPath

            If (Not Directory.Exists(TargetFolder)) Then
                Directory.CreateDirectory(TargetFolder)
            End If

            ' Symbols are always stored in the "001" folder, with drawings and previews in its
            ' 001dwg and 001gif subfolders.
            TargetFolder = TargetFolder & "\" & "001"

            If (Not Directory.Exists(TargetFolder)) Then
                Directory.CreateDirectory(TargetFolder)
            End If

            SymbolImagePath = TargetFolder & "\001gif\"
            SymbolDrawingPath = TargetFolder & "\001dwg\"
            If Not Directory.Exists(SymbolImagePath) Then
                Directory.CreateDirectory(SymbolImagePath)
            End If
            If Not Directory.Exists(SymbolDrawingPath) Then
                Directory.CreateDirectory(SymbolDrawingPath)
            End If

            Dim guidString As String = String.Empty
            ' One upper-case GUID names both the .dwg and the .gif and is also the key passed when
            ' the symbol is registered and ordered. Using the English culture keeps that string
            ' the same whatever the user's locale.
            guidString = System.Guid.NewGuid().ToString().ToUpper(resManager.GetEnCurrentCulture())
            strGifFilename = SymbolImagePath & guidString & ".gif"
            SymbolDrawingPath = SymbolDrawingPath & guidString & ".dwg"
            Dim uGauSettings As HyDrawCAD2024_Utility.Settings = HyDrawCAD2024_Utility.CUtility.ReadData(oActiveDocument)

            ' Starts at 1 and is replaced by the scale of the first PORT reference found in the
            ' copied drawing.
            Dim gauDwgScale As Double = 1
            Try
                Dim acTempDoc As Document
                Try
                    oDocsManager = Core.Application.DocumentManager
                    ' First tries opening the template by name; if AutoCAD throws, it falls back
                    ' to the copy in the local settings folder, used only if that file exists.
                    ' Without that file the first failure goes on to the outer catch, which shows
                    ' it, and the handlers are attached again at the end.
                    acTempDoc = oDocsManager.Add("HyDraw Metric.dwt")
                Catch ex As Autodesk.AutoCAD.Runtime.Exception
                    Dim oUtility As HyDrawCAD2024_Utility.CUtility = New HyDrawCAD2024_Utility.CUtility
                    Dim DWTFileName As String = oUtility.LocalSettingsPath & "\HyDraw Metric.dwt"
                    oUtility = Nothing
                    If (System.IO.File.Exists(DWTFileName)) Then
                        acTempDoc = oDocsManager.Add(DWTFileName)
                    Else
                        Throw
                    End If
                End Try
                Dim uGauSymInsertionObject As ObvaRia.SymbolProperty = New ObvaRia.SymbolProperty(acTempDoc)
                Dim destDB As Database = acTempDoc.Database
                Using acTrans As Transaction = acTempDoc.Database.TransactionManager.StartTransaction()
                    Using DocLock As DocumentLock = acTempDoc.LockDocument()
                        Try
                            ' Copies the selected entities into the new drawing, with InsertPoint
                            ' passed as the base point and clashing named records replaced by the
                            ' incoming ones.
                            oActiveDocument.Database.Wblock(destDB, IDCollection, InsertPoint, DuplicateRecordCloning.Replace)
                            acTempDoc.Editor.Regen()
                            Dim acBlkTbl As BlockTable
                            acBlkTbl = acTrans.GetObject(destDB.BlockTableId, OpenMode.ForRead)
                            Dim acBlkTblRec As BlockTableRecord
                            acBlkTblRec = acTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
                            Dim oEnum As BlockTableRecordEnumerator = acBlkTblRec.GetEnumerator
                            Dim oEnt As Entity
                            ' A single selected entity that is a valid symbol block is unpacked.
                            ' Its solenoid IDs are read first, its display text is removed, and
                            ' its scale is reset to 1. It is then exploded into model space and
                            ' the reference erased, so the saved symbol holds the block's own
                            ' geometry. Only the first model space entity is examined, because of
                            ' the Exit Do. The solenoid entries of an earlier drop are cleared first.
                            SolDictionary.Clear()
                            SolAlignmentDictionary.Clear()
                            SolPositionDictionary.Clear()
                            If IDCollection.Count = 1 Then
                                Do While oEnum.MoveNext
                                    oEnt = acTrans.GetObject(oEnum.Current, OpenMode.ForWrite)
                                    If TypeOf oEnt Is BlockReference Then
                                        Dim AcBlkRef As BlockReference = oEnt
                                        If uGauSymInsertionObject.IsValidSymbol(AcBlkRef) Then
                                            ReadSolenoidIDForComponent(acTrans, AcBlkRef)
                                            DeleteDisplayText(acTrans, AcBlkRef)
                                            AcBlkRef.ScaleFactors = New Scale3d(gauDwgScale)
                                            AcBlkRef.ExplodeToOwnerSpace()
                                            AcBlkRef.Erase()
                                        End If
                                    End If
                                    oEnt.DowngradeOpen()
                                    Exit Do
                                Loop
                            End If
                            oEnum = acBlkTblRec.GetEnumerator
                            ' Takes the drawing scale from the absolute X scale of the first PORT
                            ' block reference. In the single-block case those ports are the
                            ' exploded contents.
                            Do While oEnum.MoveNext
                                oEnt = acTrans.GetObject(oEnum.Current, OpenMode.ForRead)
                                If TypeOf oEnt Is BlockReference Then
                                    Dim BlockRef As BlockReference = oEnt
                                    If BlockRef.Name.ToUpper = "PORT" Then
                                        gauDwgScale = Math.Abs(BlockRef.ScaleFactors.X)
                                        Exit Do
                                    End If
                                End If
                            Loop

                            ' Scales everything about InsertPoint by the inverse of the port
                            ' scale, rounded below unit scale, so that point stays fixed. Example:
                            ' a port scale of 2 gives a factor of 0.5; a scale of 3 gives 1/3.
                            If Not gauDwgScale.Equals(1) Then
                                Dim gauScale As Matrix3d = Matrix3d.Scaling(If(gauDwgScale > 1.0, 1.0 / gauDwgScale, Math.Round(1 / gauDwgScale, 1)), InsertPoint)
                                oEnum = acBlkTblRec.GetEnumerator
                                Do While oEnum.MoveNext
                                    oEnt = acTrans.GetObject(oEnum.Current, OpenMode.ForWrite)
                                    oEnt.TransformBy(gauScale)
                                    oEnt.DowngradeOpen()
                                Loop
                            End If

                            ' Builds the union of the extents of visible entities, skipping
                            ' attribute definitions. The first entity seeds the box and later ones
                            ' only widen it. Example: (0,0)-(10,5) then (-2,1)-(8,9) gives
                            ' (-2,0)-(10,9).
                            Dim blnFirstValidEntity As Boolean = True
                            Dim ItemNoID As ObjectId
                            Try
                                oEnum = acBlkTblRec.GetEnumerator
                                Do While oEnum.MoveNext
                                    oEnt = acTrans.GetObject(oEnum.Current, OpenMode.ForRead)
                                    If TypeOf oEnt Is AttributeDefinition Then
                                        Dim tmpAttDef As AttributeDefinition = oEnt
                                        ' Remembers the ITEM# attribute definition; if several
                                        ' exist, the last one enumerated wins.
                                        If tmpAttDef.Tag = "ITEM#" Then
                                            ItemNoID = tmpAttDef.ObjectId
                                        End If
                                    Else
                                        If oEnt.Visible Then
                                            Dim bb As Extents3d
                                            bb = oEnt.GeometricExtents
                                            If blnFirstValidEntity Then
                                                BoundBoxMinPoint(0) = bb.MinPoint.X
                                                BoundBoxMinPoint(1) = bb.MinPoint.Y
                                                BoundBoxMaxPoint(0) = bb.MaxPoint.X
                                                BoundBoxMaxPoint(1) = bb.MaxPoint.Y
                                                blnFirstValidEntity = False
                                            Else
                                                If bb.MinPoint.X <= BoundBoxMinPoint(0) Then
                                                    BoundBoxMinPoint(0) = bb.MinPoint.X
                                                End If
                                                If bb.MinPoint.Y <= BoundBoxMinPoint(1) Then
                                                    BoundBoxMinPoint(1) = bb.MinPoint.Y
                                                End If
                                                If bb.MaxPoint.X >= BoundBoxMaxPoint(0) Then
                                                    BoundBoxMaxPoint(0) = bb.MaxPoint.X
                                                End If
                                                If bb.MaxPoint.Y >= BoundBoxMaxPoint(1) Then
                                                    BoundBoxMaxPoint(1) = bb.MaxPoint.Y
                                                End If
                                            End If
                                        End If
                                    End If
                                Loop
                            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                            End Try

                            ' When the copy has no ITEM# definition, InsertItemID is given the
                            ' bottom-right corner of the box (max X, min Y) as its reference
                            ' point.
                            If ItemNoID.IsNull Then
                                Dim RefPointMtext As Point3d = New Point3d(BoundBoxMaxPoint(0), BoundBoxMinPoint(1), 0)
                                Dim ShowItemNO As Boolean = InsertItemID(acTrans, acTempDoc, RefPointMtext)
                                If ShowItemNO Then
                                    oEnum = acBlkTblRec.GetEnumerator
                                    Do While oEnum.MoveNext
                                        oEnt = acTrans.GetObject(oEnum.Current, OpenMode.ForRead)
                                        If TypeOf oEnt Is AttributeDefinition Then
                                            Dim tmpAttDef As AttributeDefinition = oEnt
                                            If tmpAttDef.Tag = "ITEM#" Then
                                                ItemNoID = tmpAttDef.ObjectId
                                                tmpAttDef.UpgradeOpen()
                                                ' Moves the new ITEM# definition so its lower-left
                                                ' extent sits one text height right of and above
                                                ' that corner. Example: with max X 100, min Y 0 and
                                                ' height 2.5, it lands at (102.5, 2.5).
                                                tmpAttDef.TransformBy(Matrix3d.Displacement(tmpAttDef.GeometricExtents.MinPoint.GetVectorTo(New Point3d(BoundBoxMaxPoint(0) + tmpAttDef.Height, BoundBoxMinPoint(1) + tmpAttDef.Height, 0))))
                                                tmpAttDef.DowngradeOpen()
                                                Exit Do
                                            End If
                                        End If
                                    Loop
                                End If
                            End If

                            ' Solenoid labels are re-created at their stored positions. Keys,
                            ' values and positions are paired by index, which relies on both
                            ' dictionaries having been filled with the same tags in the same
                            ' order. A tag without an alignment entry throws KeyNotFoundException.
                            If SolDictionary.Count > 0 Then
                                GetBoundingBox(acTempDoc)
                                Dim pntPortkeys As New List(Of String)
                                pntPortkeys.AddRange(SolDictionary.Keys)
                                Dim pntPortValues As New List(Of String)
                                pntPortValues.AddRange(SolDictionary.Values)
                                Dim pntPortPositions As New List(Of Point3d)
                                pntPortPositions.AddRange(SolPositionDictionary.Values)

                                For i As Integer = 0 To SolDictionary.Count - 1
                                    AddOrUpdateSolenoidID(acTempDoc, pntPortkeys(i), pntPortValues(i), True, SolAlignmentDictionary(pntPortkeys(i)), pntPortPositions(i))
                                Next
                            End If
                            ' get all the data of library
                            Dim oSymLibDataObj As TalvaBex.SymbolLibraryData = New TalvaBex.SymbolLibraryData(DatabasePath)

                            ' The drawing is saved and registered only when an ITEM# definition
                            ' exists, either copied or just inserted; without one, nothing is
                            ' written and the temporary drawing is still discarded.
                            If Not ItemNoID.IsNull Then
                                acTempDoc.Editor.Regen()
                                acTempDoc.Database.SaveAs(SymbolDrawingPath, DwgVersion.Current)
                                ' blnAlert stays False in this method, so every save is followed
                                ' by adding the symbol's database row.
                                If Not blnAlert Then
                                    oSymLibDataObj.AddNewSymbolData(guidString, mvrFolderID, "001", ComponentType, SelectedLibraryName, False)
                                End If
                            End If
                            ' Commit runs after SaveAs; any AutoCAD exception in the block aborts
                            ' the transaction, and the method carries on to the preview and
                            ' cleanup steps.
                            acTrans.Commit()
                        Catch ex As Autodesk.AutoCAD.Runtime.Exception
                            acTrans.Abort()
                        End Try
                    End Using
                End Using
                ' The preview is taken from the temporary drawing before it is closed. Closing
                ' discards only the open copy, since any saved file was already written by SaveAs.
                SaveImage(acTempDoc)
                acTempDoc.CloseAndDiscard()
                ' Returns focus to whichever document AutoCAD now reports as active, maximised and
                ' current.
                oActiveDocument = oDocsManager.MdiActiveDocument
                oActiveDocument.Window.WindowState = Autodesk.AutoCAD.Windows.Window.State.Maximized
                oDocsManager.CurrentDocument = oActiveDocument
                Dim oSymbolLibraryDataObj As TalvaBex.SymbolLibraryData = New TalvaBex.SymbolLibraryData(DatabasePath)
                '*****************************************************'
                'To Update the Display Order
                '*****************************************************'
                Dim dtProjectData As DataTable = oSymbolLibraryDataObj.GetPageData(mvrFolderID)
                ' The row count of the folder page is passed with the new GUID as its display
                ' order value. When the symbol was registered above, that count includes its own
                ' row.
                Dim NoOfRows As Integer = dtProjectData.Rows.Count
                oSymbolLibraryDataObj.UpdateDisplayOrder(NoOfRows, guidString)

                '*****************************************************'
                dtProjectData = oSymbolLibraryDataObj.GetPageData(mvrFolderID)
                ' Page data is read again after the order change, so the refreshed image list
                ' reflects the new order.
                PopulateImagesWithDisplayOrderInSubSys(mvrFolderID, dtProjectData, True, "")
                oSymbolLibraryDataObj.Dispose()
                oSymbolLibraryDataObj = Nothing
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                MsgBox(ex.ToString)
            End Try
        Else
            MsgBox("Select a component Type for the symbol and try again!", vbExclamation, "Manage Symbol")
        End If
        AddHandler oDocsManager.DocumentCreated, AddressOf oDocsManager_DocumentToBeActivated
        AddHandler oDocsManager.DocumentToBeActivated, AddressOf oDocsManager_DocumentToBeActivated
        AddHandler oDocsManager.DocumentBecameCurrent, AddressOf oDocsManager_BecameCurrent
        ' Clearing the selection means a later call, such as after a document switch, does not
        ' reuse ids from another drawing.
        SelectedEntities = Nothing 'to fix document switch
    End Sub

    ''' <summary>
    ''' Adds a yellow-index DBText label with the given text at a fixed 2.5 height and the stored
    ''' position, tagged with xdata under oTag. It opens its own lock and transaction. Called inside
    ''' AddSymbolDragDrop's open transaction, this one is nested, and its changes become final only
    ''' when the outer transaction commits. The returned value is always Nothing; the effect is the
    ''' appended text.
    ''' </summary>
    Private Function AddOrUpdateSolenoidID(ByVal acTempDoc As Document, ByVal oTag As String, ByVal Propvalue As String, ByVal show As Boolean, ByVal alignment As String, ByVal oExistingPosition As Point3d)
        Dim DisplayData As Entity = Nothing
        Dim textHeight As Double = 2.5
        Try
            Dim blnExsist As Boolean = False
            Using oDocumentLock As DocumentLock = acTempDoc.LockDocument()
                Dim acTrans As Transaction = acTempDoc.Database.TransactionManager.StartTransaction()
                Try
                    Dim blnFoundTag As Boolean = False
                    Dim acBlkTbl As BlockTable
                    Dim DisplayTextData As DBText = Nothing
                    acBlkTbl = acTrans.GetObject(acTempDoc.Database.BlockTableId, OpenMode.ForRead)
                    Dim acBlkTblRec As BlockTableRecord
                    acBlkTblRec = acTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
                    Dim oEnum As BlockTableRecordEnumerator = acBlkTblRec.GetEnumerator
                    DisplayTextData = New DBText
                    DisplayTextData.SetDatabaseDefaults()
                    DisplayTextData.Height = textHeight
                    DisplayTextData.Rotation = 0
                    DisplayTextData.TextString = Propvalue
                    DisplayTextData.ColorIndex = 2

                    DisplayTextData.Position = oExistingPosition


                    ' The xdata starts with group 1001 naming the registered application, which is
                    ' why oTag must exist in the RegApp table before the buffer is attached. The
                    ' show flag is stored as a 1071 integer.
                    Dim oResBuf As ResultBuffer = New ResultBuffer
                    oResBuf.Add(New TypedValue(1001, oTag))
                    oResBuf.Add(New TypedValue(1000, "a"))
                    oResBuf.Add(New TypedValue(1000, "b"))
                    oResBuf.Add(New TypedValue(1071, show))

                    Dim regAppTable As RegAppTable
                    regAppTable = acTempDoc.Database.RegAppTableId.GetObject(OpenMode.ForWrite)

                    ' The application name is registered only once per drawing, so repeated calls
                    ' with the same tag do not add duplicate records.
                    If Not regAppTable.Has(oTag) Then
                        Dim regAppTableRecord As RegAppTableRecord
                        regAppTableRecord = New RegAppTableRecord
                        regAppTableRecord.Name = oTag
                        regAppTable.Add(regAppTableRecord)
                        acTrans.AddNewlyCreatedDBObject(regAppTableRecord, True)
                    End If

                    DisplayTextData.XData = oResBuf

                    acBlkTblRec.AppendEntity(DisplayTextData)
                    acTrans.AddNewlyCreatedDBObject(DisplayTextData, True)
                    acTrans.Commit()
                Catch ex As Autodesk.AutoCAD.Runtime.Exception
                    acTrans.Abort()
                Finally
                    ' The screen is refreshed whether the label was committed or aborted, and the
                    ' transaction is always disposed.
                    acTempDoc.Editor.UpdateScreen()
                    acTrans.Dispose()
                End Try
            End Using
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
        End Try
        Return DisplayData
    End Function
    ''' <summary>
    ''' Picks the point about which the selection is copied and scaled. It gathers the best-fit
    ''' extents of the selected block references and collects PORT references. With ValidSymbolCount
    ''' 0 it takes the centre of the combined extents and checks the directly selected ports. With 1
    ''' it takes the first non-port block's centre and ports, then stops scanning. A port on the
    ''' bottom side wins over top, then left, then right; with no ports the centre is used.
    ''' </summary>
    Private Function GetInsertionPoint(ByVal ValidSymbolCount As Integer) As Autodesk.AutoCAD.Geometry.Point3d
        Dim PortIDCollection As New ObjectIdCollection
        Dim InsertionPoint As New Point3d
        Dim CenterPoint As New Point3d
        Dim XCoordinateList As New List(Of Double)
        Dim YCoordinateList As New List(Of Double)
        Dim MaxPoint As New Point3d
        Dim MinPoint As New Point3d

        Dim acTrans As Transaction
        acTrans = oActiveDocument.Database.TransactionManager.StartTransaction()
        Try
            For i As Integer = 0 To SelectedEntities.Length - 1
                Dim eEnt As Entity = acTrans.GetObject(SelectedEntities(i), OpenMode.ForRead)
                If TypeOf eEnt Is BlockReference Then
                    Dim acBlkRef As BlockReference
                    acBlkRef = CType(eEnt, BlockReference)
                    MaxPoint = acBlkRef.GeometryExtentsBestFit.MaxPoint
                    MinPoint = acBlkRef.GeometryExtentsBestFit.MinPoint
                    XCoordinateList.Add(MaxPoint.X)
                    XCoordinateList.Add(MinPoint.X)
                    YCoordinateList.Add(MaxPoint.Y)
                    YCoordinateList.Add(MinPoint.Y)
                    ' Ports still add their extents to the coordinate lists, so they widen the box
                    ' used for the centre.
                    If acBlkRef.Name.ToUpper = "PORT" Then
                        PortIDCollection.Add(acBlkRef.ObjectId)
                    Else
                        If ValidSymbolCount = 1 Then
                            MaxPoint = acBlkRef.GeometryExtentsBestFit.MaxPoint
                            MinPoint = acBlkRef.GeometryExtentsBestFit.MinPoint
                            CenterPoint = New Point3d((MaxPoint.X + MinPoint.X) / 2, (MaxPoint.Y + MinPoint.Y) / 2, 0)

                            Dim oBlkRecBlock As BlockTableRecord = acTrans.GetObject(acBlkRef.BlockTableRecord, OpenMode.ForRead)
                            ' Step through each item in the block table record
                            For Each acObjID As ObjectId In oBlkRecBlock
                                Dim acDBObj As DBObject
                                acDBObj = acTrans.GetObject(acObjID, OpenMode.ForRead)
                                If TypeOf acDBObj Is BlockReference Then
                                    Dim oBlkRefn As BlockReference = acDBObj
                                    If oBlkRefn.Name.ToUpper = "PORT" Then
                                        PortIDCollection.Add(oBlkRefn.ObjectId)
                                    End If
                                End If
                            Next
                            CheckPortPositionForBlockReference(acBlkRef, PortIDCollection, acTrans)
                            Exit For
                        End If
                    End If
                End If
            Next
            ' Sorting gives the extremes at each end. Example: X values 10, -4, 30, 2 give MinX -4
            ' and MaxX 30, so the centre X is 13. With no block reference selected the centre stays
            ' at the origin.
            If ValidSymbolCount = 0 AndAlso XCoordinateList.Count > 0 Then
                XCoordinateList.Sort()
                YCoordinateList.Sort()

                Dim MaxX As Double = XCoordinateList(XCoordinateList.Count - 1)
                Dim MaxY As Double = YCoordinateList(YCoordinateList.Count - 1)
                Dim MinX As Double = XCoordinateList(0)
                Dim MinY As Double = YCoordinateList(0)
                MaxPoint = New Point3d(MaxX, MaxY, 0)
                MinPoint = New Point3d(MinX, MinY, 0)
                CenterPoint = New Point3d((MaxPoint.X + MinPoint.X) / 2, (MaxPoint.Y + MinPoint.Y) / 2, 0)

                CheckPortPositionForExplodedBlock(PortIDCollection, acTrans)
            End If
            ' Both side checks and the fallback rely on the port dictionaries as they stand after
            ' the CheckPortPosition call above.
            If BottomPortsDictionary.Count > 0 Then
                InsertionPoint = FindInsertionPointBottomAndTop(BottomPortsDictionary, CenterPoint)
            ElseIf TopPortsDictionary.Count > 0 Then
                InsertionPoint = FindInsertionPointBottomAndTop(TopPortsDictionary, CenterPoint)
            ElseIf LeftPortsDictionary.Count > 0 Then
                InsertionPoint = FindInsertionPointLeftAndRight(LeftPortsDictionary, CenterPoint)
            ElseIf RightPortsDictionary.Count > 0 Then
                InsertionPoint = FindInsertionPointLeftAndRight(RightPortsDictionary, CenterPoint)
            Else
                InsertionPoint = CenterPoint
            End If
            acTrans.Commit()
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            acTrans.Abort()
        Finally
            acTrans.Dispose()
        End Try
        ' The side dictionaries are replaced after every call, even a failed one, so ports from
        ' one selection never affect the next.
        Me.BottomPortsDictionary = New Dictionary(Of String, Point3d)
        Me.TopPortsDictionary = New Dictionary(Of String, Point3d)
        Me.LeftPortsDictionary = New Dictionary(Of String, Point3d)
        Me.RightPortsDictionary = New Dictionary(Of String, Point3d)
        Return InsertionPoint
    End Function
    ''' <summary>
    ''' A port keyed "P" is always chosen when present. Otherwise it picks the port nearest the
    ''' centre in X, preferring ports at or left of the centre. Example: centre X 50 with ports at
    ''' 40 and 70 gives 40; with only 70 it gives 70.
    ''' </summary>
    Private Function FindInsertionPointBottomAndTop(ByVal PortDictionary As Dictionary(Of String, Point3d), ByVal CenterPoint As Point3d) As Autodesk.AutoCAD.Geometry.Point3d
        Dim InsertionPoint As Point3d
        ' 1000 acts as "nothing found" on each side, so a port 1000 or more units from the centre
        ' in X is never chosen. If no port qualifies, the result is the default point, the origin.
        Dim PdeltaX As Double = 1000
        Dim NdeltaX As Double = 1000
        Dim PortPoint As New Point3d
        If PortDictionary.ContainsKey("P") Then
            PortDictionary.TryGetValue("P", PortPoint)
            InsertionPoint = PortPoint
        Else
            Dim PPortPoint As New Point3d
            Dim NPortPoint As New Point3d
            For Each pair As KeyValuePair(Of String, Point3d) In PortDictionary
                ' A port exactly on the centre line counts as the left-hand side, with a distance
                ' of 0, so it beats every other candidate.
                If pair.Value.X <= CenterPoint.X Then
                    If PdeltaX > CenterPoint.X - pair.Value.X Then
                        PdeltaX = CenterPoint.X - pair.Value.X
                        PPortPoint = pair.Value
                    End If
                Else
                    If NdeltaX > pair.Value.X - CenterPoint.X Then
                        NdeltaX = pair.Value.X - CenterPoint.X
                        NPortPoint = pair.Value
                    End If
                End If
            Next
            If Not PdeltaX = 1000 Then
                InsertionPoint = PPortPoint
            ElseIf Not NdeltaX = 1000 Then
                InsertionPoint = NPortPoint
            End If
        End If
        Return InsertionPoint
    End Function

End Class

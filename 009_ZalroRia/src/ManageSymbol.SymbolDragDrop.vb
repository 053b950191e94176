Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.GraphicsInterface
Imports Autodesk.AutoCAD.Internal.PropertyInspector

Imports System.Runtime.InteropServices



Partial Public Class ManageSymbol
    Inherits System.Windows.Forms.UserControl



    ''' <summary>
    ''' Classifies where a text sits relative to its parent block by comparing the centre of the
    ''' text's extents with the centre of the block's extents. For example, block X 0 to 10
    ''' (centre 5) and text centre X 3 give LEFT; block Y 0 to 20 (centre 10) and text centre Y
    ''' 12 give TOP. A tie counts as LEFT or BOTTOM.
    ''' </summary>
    Private Sub GetTextAlignmentPosition(acTrans As Transaction, ParentShape As BlockReference, SolShape As DBText, ByRef Vertical As String, ByRef Horizontal As String, IDText As String)
        Dim Shape_X_Ex_Ctr As Double
        Dim acTX_Ex_Ctr As Double
        Dim Shape_Y_Ex_Ctr As Double
        Dim acTY_Ex_Ctr As Double
        Dim ExText As DBText

        'Get the Entity's center
        Shape_X_Ex_Ctr = (ParentShape.GeometricExtents.MaxPoint.X + ParentShape.GeometricExtents.MinPoint.X) / 2
        Shape_Y_Ex_Ctr = (ParentShape.GeometricExtents.MaxPoint.Y + ParentShape.GeometricExtents.MinPoint.Y) / 2

        ExText = SolShape
        ' Empty text has no useful extents, so IDText is written in for a moment to measure
        ' where it would sit, then cleared again. UpgradeOpen and DowngradeOpen bracket the
        ' write and leave the text open for read afterwards.
        If ExText.TextString Is Nothing Or ExText.TextString = String.Empty Then
            ExText.UpgradeOpen()
            ExText.TextString = IDText
            acTX_Ex_Ctr = (ExText.GeometricExtents.MaxPoint.X + ExText.GeometricExtents.MinPoint.X) / 2
            acTY_Ex_Ctr = (ExText.GeometricExtents.MaxPoint.Y + ExText.GeometricExtents.MinPoint.Y) / 2
            ExText.TextString = String.Empty
            ExText.DowngradeOpen()
        Else
            'Get the Text's center
            acTX_Ex_Ctr = (ExText.GeometricExtents.MaxPoint.X + ExText.GeometricExtents.MinPoint.X) / 2
            acTY_Ex_Ctr = (ExText.GeometricExtents.MaxPoint.Y + ExText.GeometricExtents.MinPoint.Y) / 2
        End If


        If acTX_Ex_Ctr <= Shape_X_Ex_Ctr Then
            Horizontal = "LEFT"
        Else
            Horizontal = "RIGHT"
        End If

        If acTY_Ex_Ctr <= Shape_Y_Ex_Ctr Then
            Vertical = "BOTTOM"
        Else
            Vertical = "TOP"
        End If

    End Sub

    ''' <summary>
    ''' Adds the selected symbol to the library in these steps: check the selection, build the
    ''' target folders and a GUID name, and Wblock the selection into a new template drawing.
    ''' Then explode the symbol, place an ITEM# tag and solenoid labels, save the drawing and
    ''' preview, record it in the menu database, and refresh the image view.
    ''' </summary>
    Public Sub AddSymbolDragDrop()
        ' The panel's document handlers are detached while the temporary drawing is created,
        ' activated and closed, so those events do not reach the panel. The same handlers are
        ' attached again at the end on every path that returns normally.
        RemoveHandler oDocsManager.DocumentCreated, AddressOf oDocsManager_DocumentToBeActivated
        RemoveHandler oDocsManager.DocumentToBeActivated, AddressOf oDocsManager_DocumentToBeActivated
        RemoveHandler oDocsManager.DocumentBecameCurrent, AddressOf oDocsManager_BecameCurrent

        oActiveDocument = Core.Application.DocumentManager.MdiActiveDocument
        Dim acObjIdColl As New ObjectIdCollection
        Dim oPoint As Point3d
        Dim SelShape As Integer
        SelShape = 0
        ' Every selected id is copied, but only valid symbols are counted. The count limits
        ' the operation to at most one real symbol.
        If Not SelectedEntities Is Nothing Then
            Dim mvrSymbolProperty As New ObvaRia.SymbolProperty(oActiveDocument)
            For Each obid As ObjectId In SelectedEntities
                If mvrSymbolProperty.IsValidSymbol(obid) Then SelShape += 1
                acObjIdColl.Add(obid)
            Next
        End If

        'Load these values from database after insert into library
        Dim oFilename As String
        Dim lowerleft(1) As Double
        Dim upperright(1) As Double
        Dim complexItemtype As Boolean = False
        ' Zero valid symbols also passes this check; in that case the plain selected geometry
        ' is copied.
        If SelShape <= 1 Then
            ' The catch-all "AllComponentTypes" entry cannot be stored as a symbol's type, so
            ' a specific type must be chosen first.
            If Not ComponentType.Equals(resManager.GetString("AllComponentTypes")) Then

                Try
                    ' If no insertion point is obtained, the message is shown and oPoint stays
                    ' at its default origin, which then serves as the Wblock base point.
                    oPoint = GetInsertionPoint(SelShape)
                Catch ex As Exception
                    MsgBox(ex.Message)
                End Try

                Dim oSymbolDataset As System.Data.DataTable

                Dim strDestSymbolDirectory As String = oUtility.SymbolLibraryPath

                Dim objDataMan As TalvaBex.HyDrawGenData = New TalvaBex.HyDrawGenData
                ' LibraryID must match a library row, because Rows(0) is read below without a
                ' check.
                oSymbolDataset = objDataMan.GetLibraryDetail(LibraryID)
                objDataMan.Dispose()

                ' Drawings and previews go under the row's SymbolLibraryPath column. The menu
                ' database path below uses the LibraryName column, so the two folders can
                ' differ.
                Dim strDestSymbolDataDirectory As String = strDestSymbolDirectory & "\" & oSymbolDataset.Rows(0)("SymbolLibraryPath") & "\Symbols"

                Dim strDestMenuData As String = oUtility.SymbolLibraryPath & "\" & oSymbolDataset.Rows(0)("LibraryName") & "\MenuData\" & oSymbolDataset.Rows(0)("DataBaseName")

                Dim strCategoryPath As String = strDestSymbolDataDirectory
                If Not System.IO.Directory.Exists(strCategoryPath) Then System.IO.Directory.CreateDirectory(strCategoryPath)

                ' "001" is the category folder. The same code is passed to AddNewSymbolData,
                ' so the record and the file locations agree.
                strCategoryPath = strCategoryPath & "\001"
                If Not System.IO.Directory.Exists(strCategoryPath) Then System.IO.Directory.CreateDirectory(strCategoryPath)

                Dim strDestGIFSymbolDirectory As String = strCategoryPath & "\001gif\"
                Dim strDestDWGSymbolDirectory As String = strCategoryPath & "\001dwg\"
                If Not System.IO.Directory.Exists(strDestGIFSymbolDirectory) Then System.IO.Directory.CreateDirectory(strDestGIFSymbolDirectory)
                If Not System.IO.Directory.Exists(strDestDWGSymbolDirectory) Then System.IO.Directory.CreateDirectory(strDestDWGSymbolDirectory)

                Dim tempID As String
                tempID = String.Empty
                ' A single upper-case GUID names the .dwg, the .gif and the database record,
                ' which ties the three together.
                tempID = System.Guid.NewGuid.ToString.ToUpper(resManager.GetEnCurrentCulture)
                strGifFilename = strDestGIFSymbolDirectory & tempID & ".gif"
                oFilename = strDestDWGSymbolDirectory & tempID & ".dwg"

                HyDrawCAD2024_Utility.CUtility.ReadData(oActiveDocument)

                Dim acTempDb As Database
                Dim acTempDoc As Document
                Dim acTrans As Transaction
                Dim SF As Double
                SF = 1
                Dim acDocLock As DocumentLock
                Dim exSave As Exception = Nothing

                Try
                    'Create new drawing  
                    Try
                        oDocsManager = Core.Application.DocumentManager
                        ' The template is first opened by name through AutoCAD's template
                        ' search. If that throws, the copy in the local settings folder is
                        ' tried. If neither exists, acTempDoc stays Nothing, the Database
                        ' access below throws, and the outer Catch shows the exception text.
                        acTempDoc = oDocsManager.Add("HyDraw Metric.dwt")
                    Catch ex As Exception
                        Dim myDWTFile As String = New HyDrawCAD2024_Utility.CUtility().LocalSettingsPath & "\HyDraw Metric.dwt"
                        If System.IO.File.Exists(myDWTFile) Then
                            acTempDoc = oDocsManager.Add(myDWTFile)
                        End If
                    End Try

                    Dim mvrSymbolProperty As New ObvaRia.SymbolProperty(acTempDoc)

                    acTempDb = acTempDoc.Database

                    ' The transaction is started before the document lock, and the Finally
                    ' below disposes the lock before the transaction.
                    acTrans = acTempDoc.Database.TransactionManager.StartTransaction()

                    ' Locks the current document
                    acDocLock = acTempDoc.LockDocument(Autodesk.AutoCAD.ApplicationServices.DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)

                    Try
                        ' Wblock writes the selected objects into the new database with oPoint
                        ' as the base point, so oPoint becomes the origin of the library
                        ' drawing. Replace lets records from the source overwrite same-named
                        ' records from the template.
                        Try

                            'Copy symbol/block from current drawing to New drawing
                            oActiveDocument.Database.Wblock(acTempDb, acObjIdColl, oPoint, DuplicateRecordCloning.Replace)
                            acTempDoc.Editor.Regen()

                            Dim acBlkTbl As BlockTable
                            Dim acBlkTblRec As BlockTableRecord
                            Dim BlkTblRecEnum As BlockTableRecordEnumerator

                            ' Open the Block table for read
                            acBlkTbl = acTrans.GetObject(acTempDoc.Database.BlockTableId, OpenMode.ForRead)

                            ' Open the Block table record Model space for write
                            acBlkTblRec = acTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite)


                            ' Step through the Block table record

                            BlkTblRecEnum = acBlkTblRec.GetEnumerator()
                            Dim acEnt As Entity
                            ' For a single copied object, only the first model-space entity is
                            ' examined, because of the Exit While. If it is a valid symbol,
                            ' its solenoid data is read and its display text removed before
                            ' exploding, while the block reference still exists.
                            If acObjIdColl.Count = 1 Then
                                While BlkTblRecEnum.MoveNext
                                    acEnt = acTrans.GetObject(BlkTblRecEnum.Current, OpenMode.ForWrite)

                                    ' Step through the Block table record

                                    If TypeOf (acEnt) Is BlockReference Then
                                        Dim acBlkRef As BlockReference = acEnt
                                        If mvrSymbolProperty.IsValidSymbol(acBlkRef) Then

                                            ReadSolenoidIDForComponent(acTrans, acBlkRef)
                                            DeleteDisplayText(acTrans, acBlkRef)

                                            ' Scale is reset to 1 before exploding, so the
                                            ' exploded geometry is stored at unit size whatever
                                            ' scale the symbol had in the source drawing.
                                            acBlkRef.ScaleFactors = New Scale3d(SF)
                                            ' Exploding places the block's contents, including
                                            ' its attribute definitions, directly in model
                                            ' space. The reference is then erased, so only loose
                                            ' entities remain for the later passes.
                                            acBlkRef.ExplodeToOwnerSpace()
                                            acBlkRef.Erase()

                                        End If
                                    End If
                                    acEnt.DowngradeOpen()
                                    acEnt.Dispose()
                                    Exit While

                                End While
                            End If
                            ' Finds the first block reference named PORT, matched
                            ' case-insensitively through ToUpper, and keeps its absolute X
                            ' scale in SF.
                            BlkTblRecEnum = acBlkTblRec.GetEnumerator()
                            While BlkTblRecEnum.MoveNext
                                acEnt = acTrans.GetObject(BlkTblRecEnum.Current, OpenMode.ForRead)

                                ' Step through the Block table record

                                If TypeOf (acEnt) Is BlockReference Then
                                    Dim acBlkRef As BlockReference = acEnt
                                    Select Case acBlkRef.Name.ToUpper
                                        Case "PORT"
                                            SF = Math.Abs(acBlkRef.ScaleFactors.X)
                                            Exit While
                                    End Select

                                End If
                            End While


                            Dim mvrTransMatrix As Matrix3d = Matrix3d.Scaling(1, oPoint)
                            BlkTblRecEnum = acBlkTblRec.GetEnumerator()
                            While BlkTblRecEnum.MoveNext
                                acEnt = acTrans.GetObject(BlkTblRecEnum.Current, OpenMode.ForWrite)

                                acEnt.TransformBy(mvrTransMatrix)

                                acEnt.DowngradeOpen()
                            End While


                            ' Builds one bounding box over all visible entities except
                            ' attribute definitions, and notes the ITEM# definition if one
                            ' exists. Example: extents (0,0)-(10,5) and (-2,1)-(8,7) give
                            ' lowerleft (-2,0) and upperright (10,7). If no visible entity is
                            ' found, both corners stay at (0,0).
                            Dim isLpoint As Boolean = True
                            'Symbol Min/Max points

                            Dim SiteIDtagid As ObjectId
                            SiteIDtagid = Nothing

                            ' An entity that throws, for example one without valid extents, is
                            ' skipped silently and the scan goes on with the next entity.
                            Try

                                BlkTblRecEnum = acBlkTblRec.GetEnumerator()
                                While BlkTblRecEnum.MoveNext
                                  Try

                                    acEnt = acTrans.GetObject(BlkTblRecEnum.Current, OpenMode.ForRead)

                                    If TypeOf (acEnt) Is AttributeDefinition Then
                                        Dim adTest As AttributeDefinition = acEnt
                                        If adTest.Tag = "ITEM#" Then
                                            SiteIDtagid = adTest.ObjectId
                                        End If

                                    Else
                                        If acEnt.Visible Then
                                            Dim mvrExtens As Extents3d = acEnt.GeometricExtents
                                            If isLpoint Then
                                                lowerleft(0) = mvrExtens.MinPoint.X
                                                lowerleft(1) = mvrExtens.MinPoint.Y
                                                upperright(0) = mvrExtens.MaxPoint.X
                                                upperright(1) = mvrExtens.MaxPoint.Y
                                                isLpoint = False
                                            Else
                                                If mvrExtens.MinPoint.X <= lowerleft(0) Then lowerleft(0) = mvrExtens.MinPoint.X
                                                If mvrExtens.MinPoint.Y <= lowerleft(1) Then lowerleft(1) = mvrExtens.MinPoint.Y

                                                If mvrExtens.MaxPoint.X >= upperright(0) Then upperright(0) = mvrExtens.MaxPoint.X
                                                If mvrExtens.MaxPoint.Y >= upperright(1) Then upperright(1) = mvrExtens.MaxPoint.Y
                                            End If
                                        End If


                                    End If
                                  Catch ex As Exception
                                  End Try
                                End While

                            Catch ex As Exception
                            End Try


                            ' When the symbol has no ITEM# attribute, one is inserted at the
                            ' box's lower-right corner. The new definition is then found again
                            ' in model space so it can be positioned.
                            If SiteIDtagid.IsNull Then
                                Dim oItemIdPosition As Point3d
                                oItemIdPosition = New Point3d(upperright(0), lowerleft(1), 0)
                                If InsertItemID(acTrans, acTempDoc, oItemIdPosition) Then
                                    BlkTblRecEnum = acBlkTblRec.GetEnumerator()
                                    While BlkTblRecEnum.MoveNext

                                        acEnt = acTrans.GetObject(BlkTblRecEnum.Current, OpenMode.ForRead)

                                        If TypeOf (acEnt) Is AttributeDefinition Then
                                            Dim adTest As AttributeDefinition = acEnt
                                            If adTest.Tag = "ITEM#" Then
                                                SiteIDtagid = adTest.ObjectId
                                                adTest.UpgradeOpen()
                                                ' Moves the tag so its extents' minimum point sits
                                                ' one text height to the right of and above the
                                                ' lower-right corner. For example, upperright X 10,
                                                ' lowerleft Y 0 and height 2.5 put that point at
                                                ' (12.5, 2.5).
                                                adTest.TransformBy(Matrix3d.Displacement(adTest.GeometricExtents.MinPoint.GetVectorTo(New Point3d(upperright(0) + adTest.Height, lowerleft(1) + adTest.Height, 0))))
                                                adTest.DowngradeOpen()
                                                Exit While
                                            End If
                                        End If

                                    End While

                                End If

                            End If

                            ' Each solenoid label is added by AddOrUpdateSolenoidID in its own
                            ' transaction, which nests inside the still-open acTrans. Its
                            ' changes therefore depend on acTrans being committed at the end
                            ' of this block.
                            If SolDictionary.Count > 0 Then
                                GetBoundingBox(acTempDoc)

                                Dim keyList As List(Of String) = New List(Of String)(SolDictionary.Keys)
                                Dim valueList As List(Of String) = New List(Of String)(SolDictionary.Values)
                                Dim PositionList As List(Of Point3d) = New List(Of Point3d)(SolPositionDictionary.Values)

                                For j As Integer = 0 To SolDictionary.Count - 1
                                    AddOrUpdateSolenoidID(acTempDoc, keyList(j), valueList(j), True, SolAlignmentDictionary(keyList(j)), PositionList(j))
                                Next j

                            End If


                            Dim SymbolDataMgr As TalvaBex.SymbolLibraryData
                            SymbolDataMgr = New TalvaBex.SymbolLibraryData(strDestMenuData)
                            Try

                            ' The drawing file and its library record are written only when an
                            ' ITEM# tag was found or inserted. complexItemtype is False
                            ' throughout this method, so the record is always added in that
                            ' case.
                            If Not SiteIDtagid.IsNull Then
                                'Save the new drawing 
                                acTempDoc.Editor.Regen()
                                acTempDoc.Database.SaveAs(oFilename, DwgVersion.CurrentVersion)
                                If Not complexItemtype Then
                                    SymbolDataMgr.AddNewSymbolData(tempID, mvrFolderID, "001", ComponentType, SelectedLibraryName, False)
                                End If
                            End If
                            Finally
                                SymbolDataMgr.Dispose()
                            End Try



                            acTrans.Commit()

                        Catch ex As Exception
                            acTrans.Abort()
                            exSave = ex
                        End Try

                    Finally

                        acDocLock.Dispose()

                        ' Dispose the transaction object
                        acTrans.Dispose()

                    End Try
                    If exSave IsNot Nothing Then
                        acTempDoc.CloseAndDiscard()
                        Throw exSave
                    End If

                    ' The preview is produced from the temporary drawing while it is still
                    ' open. The drawing is then closed without saving again, because SaveAs
                    ' has already written the file.
                    SaveImage(acTempDoc)

                    acTempDoc.CloseAndDiscard()

                    ' Focus returns to whichever document is now active, and that window is
                    ' maximized so the user is back in their working drawing.
                    oActiveDocument = oDocsManager.MdiActiveDocument
                    oActiveDocument.Window.WindowState = Autodesk.AutoCAD.Windows.Window.State.Maximized
                    oDocsManager.CurrentDocument = oActiveDocument

                    'Update symbol data
                    Dim SymbolTypeList As TalvaBex.SymbolLibraryData
                    SymbolTypeList = New TalvaBex.SymbolLibraryData(strDestMenuData)

                    Dim oDatapage As System.Data.DataTable
                    oDatapage = SymbolTypeList.GetPageData(mvrFolderID)
                    Dim RowCount As Integer
                    RowCount = oDatapage.Rows.Count
                    ' RowCount is read after the new record was inserted, so when a record was
                    ' added the count already includes it. This count is passed together with
                    ' tempID.
                    SymbolTypeList.UpdateDisplayOrder(RowCount, tempID)

                    'Add data into Data manager
                    oDatapage = SymbolTypeList.GetPageData(mvrFolderID)
                    ' The page data is read again after the order update, so the refreshed
                    ' view shows the new order.
                    PopulateImagesWithDisplayOrder(mvrFolderID, oDatapage, SelectedLibraryName, True, "")
                    SymbolTypeList.Dispose()

                Catch ex As Exception
                    MsgBox(ex.ToString())
                End Try

            Else
                MsgBox("Select a component Type for the symbol and try again!", MsgBoxStyle.Exclamation, "Manage Symbol")
            End If

        Else
            MsgBox("Only a single valid symbol can be added to the library at a time!", MsgBoxStyle.Exclamation, "Manage Symbol")
        End If


        ' These lines run after any outcome of the outer Try or the two warning messages, so
        ' the handlers removed at the start are restored.
        AddHandler oDocsManager.DocumentCreated, AddressOf oDocsManager_DocumentToBeActivated
        AddHandler oDocsManager.DocumentToBeActivated, AddressOf oDocsManager_DocumentToBeActivated
        AddHandler oDocsManager.DocumentBecameCurrent, AddressOf oDocsManager_BecameCurrent

        SelectedEntities = Nothing

    End Sub



    ''' <summary>
    ''' Adds one solenoid label as a yellow DBText (colour index 2), 2.5 units high, with
    ''' rotation 0, at the given position. The tag and the show flag are stored in the text's
    ''' XData. A failure aborts only this label's transaction and is swallowed, so the caller's
    ''' loop goes on with the next label.
    ''' </summary>
    Private Function AddOrUpdateSolenoidID(acTempDoc As Document, oTag As String, Propvalue As String, show As Boolean, alignment As String, oExistingPosition As Point3d) As Object

        Dim SiteIDTextentity As Entity = Nothing
        Dim dTextheight As Double = 2.5

        Try

            Using acTempDoc.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)

                Dim acTrans As Transaction = acTempDoc.Database.TransactionManager.StartTransaction()

                Try
                    Dim acBlkTbl As BlockTable
                    ' Open the Block table for read
                    acBlkTbl = acTrans.GetObject(acTempDoc.Database.BlockTableId, OpenMode.ForRead)

                    Dim acBlkTblRec As BlockTableRecord
                    ' Open the Block table record Model space for write
                    acBlkTblRec = acTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite)

                    Dim acText As DBText = Nothing

                    ' Step through the Block table record
                    Dim BlkTblRecEnum As BlockTableRecordEnumerator
                    BlkTblRecEnum = acBlkTblRec.GetEnumerator()

                    acText = New DBText()
                    'Set the default properties for the text object
                    acText.SetDatabaseDefaults()
                    acText.Height = dTextheight
                    acText.Rotation = 0
                    acText.TextString = Propvalue
                    acText.ColorIndex = 2
                    acText.Position = oExistingPosition

                    ' XData layout: group 1001 names the application (the solenoid tag), two
                    ' 1000 strings follow, and group 1071 carries the show flag.
                    Dim xdataText As New ResultBuffer()

                    'Add the Textentity string
                    xdataText.Add(New TypedValue(1001, oTag))

                    xdataText.Add(New TypedValue(1000, "a"))
                    xdataText.Add(New TypedValue(1000, "b"))
                    xdataText.Add(New TypedValue(1071, If(show, 1, 0)))

                    Dim oRegAppTbl As RegAppTable
                    oRegAppTbl = acTempDoc.Database.RegAppTableId.GetObject(OpenMode.ForWrite)
                    ' An XData application name must exist in the RegApp table before XData
                    ' that uses it is assigned to an entity. The name is therefore registered
                    ' here, once per tag, before acText.XData is set below.
                    If Not oRegAppTbl.Has(oTag) Then
                        Dim oRegAppTblRcd As New RegAppTableRecord
                        oRegAppTblRcd.Name = oTag
                        oRegAppTbl.Add(oRegAppTblRcd)
                        acTrans.AddNewlyCreatedDBObject(oRegAppTblRcd, True)
                    End If

                    oRegAppTbl.DowngradeOpen()
                    oRegAppTbl.Dispose()

                    acText.XData = xdataText

                    ' Add the new object to the block table record And the transaction
                    acBlkTblRec.AppendEntity(acText)
                    acTrans.AddNewlyCreatedDBObject(acText, True)


                    acBlkTblRec.DowngradeOpen()
                    acBlkTblRec.Dispose()

                    ' Commit the changes in the transaction
                    acTrans.Commit()

                Catch ex As Exception
                    acTrans.Abort()
                Finally
                    ' The screen is refreshed whether the label was committed or aborted.
                    acTempDoc.Editor.UpdateScreen()
                    acTrans.Dispose()
                End Try


            End Using

        Catch ex As Exception

        End Try
        Return SiteIDTextentity
    End Function


End Class

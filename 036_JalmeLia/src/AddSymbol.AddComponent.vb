Imports Autodesk.AutoCAD
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports TalvaBex
Imports ObvaRia
Imports HyDrawCAD_PropertyManager
Imports HyDrawCAD2024_Utility
Imports HyDrawSystem
Imports VestLocalization
Imports Exception = System.Exception

Partial Public Class AddSymbol
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Copies the selection into a new drawing opened from a template, and moves the chosen
    ''' insertion point to the origin. It then scales metric drawings, explodes a single existing
    ''' symbol, strips solenoid id/function attribute definitions and balloons, and makes sure an
    ''' ITEM# attribute exists. Next it saves and registers the drawing, saves its preview and
    ''' closes the copy. Finally it appends the symbol to the folder's display order and can replace
    ''' the selection with the new symbol.
    ''' </summary>
    Sub AddComponent(ByVal IsBuildMode As Boolean, isvalidSymbol As Boolean, ByVal ApplicationType As String, Optional ByVal ObjID As ObjectId = Nothing)
        LibraryType = "COMPONENT"
        Dim ReplaceSymbol As Boolean = False
        ' Captured before the new document is opened, because opening it changes the active
        ' document. The reference is refreshed after the copy is closed.
        oActiveDocument = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim oDoc As Document = oActiveDocument
        ' This collection is both the Wblock source and, later, the set erased when the selection
        ' is replaced by the symbol.
        Dim idCol As ObjectIdCollection = New ObjectIdCollection()
        For Each selId As ObjectId In SelectedEntities
            idCol.Add(selId)
        Next
        If (isvalidSymbol = False) And (IsBuildMode = False) Then
            ApplicationType = ComboSymbolType.Text.Trim()
            SavePreviousSettings(False)
        End If
        If IsBuildMode Then
            FolderID = CInt(GetUserDataFromDoc(oActiveDocument, "FolderID"))
            LibraryID = CInt(GetUserDataFromDoc(oActiveDocument, "LibraryID"))
            UpdateDBTextXDataForSolenoid(oActiveDocument, False)
        End If
        ' Leaving here skips clearing SelectedEntities and skips raising UpdateImageinLE.
        If CheckOnlyTextEntitesPresent(oActiveDocument, idCol, IsBuildMode) Then
            Exit Sub
        End If
        Dim IsDuplicateID As Boolean = CheckDuplicateSolenoidID(ValidSymbolCount, SelectedEntities)
        If IsDuplicateID = False Then
            ' The "all component types" entry is a filter choice, not a type that can be stored
            ' with a symbol.
            If Not ComponentType.Equals(resManager.GetString("AllComponentTypes")) Then

                Dim oEd As Editor = oActiveDocument.Editor
                Dim insertPt As Geometry.Point3d
                If IsBuildMode = True Then
                    insertPt = GetInsertionPointFromDBPoint(oActiveDocument, ValidSymbolCount, SelectedEntities)
                ElseIf isvalidSymbol = False Then
                    ' A multi-entity selection sets ReplaceSymbol, which is later passed to
                    ' AddSolenoid.
                    If SelectedEntities.Count > 1 Then
                        ReplaceSymbol = True
                    End If
                    If ChkInsertionPoint.CheckState = CheckState.Checked Then
                        insertPt = GetInsertionPointFromUser(oActiveDocument, ValidSymbolCount, SelectedEntities)
                    Else
                        insertPt = GetInsertionPoint(ValidSymbolCount, SelectedEntities)
                    End If
                Else
                    ' When the selection is already a valid symbol, its block reference's base
                    ' point is reused as the insertion point.
                    insertPt = GetBasePointFromBlockRef(ObjID)
                End If
                Dim objInsertionPoint = insertPt
                ' The chosen point is kept in objInsertionPoint, and insertPt becomes the origin.
                ' Wblock then copies with an origin base, and the displacement from
                ' objInsertionPoint to the origin moves the chosen point onto the symbol's origin.
                ' For example, a pick at (120,45,0) gives a move of (-120,-45,0).
                insertPt = New Geometry.Point3d()

                Dim minBoundExt() As Double = New Double(1) {}
                Dim maxBoundExt() As Double = New Double(1) {}
                Dim strSymbolFileName As String = GetSymbolFileName()
                Dim strDwgFileName As String = DwgFilepath & strDwgName & ".dwg"
                Dim bConvert As Boolean = False
                Dim dConversionFactor As Double = 1
                Dim oSettings As Settings = CUtility.ReadData(oActiveDocument)
                ' Inch drawings get a factor of Round(1/25.4, 6) = 0.03937. The scaling matrix
                ' below then uses Round(1/0.03937, 6) = 25.400051, back to the library's millimetre
                ' size. Other units give factor 1 and an identity scale.
                If (oSettings.DrawingUnit = Settings.EnumUnitType.Imperial) Then
                    bConvert = True
                    dConversionFactor = Math.Round(1 / 25.4, 6)
                End If
                ' The matrix is built after insertPt was reset, so every entity is scaled about
                ' the origin in the third pass.
                Dim oScaleM As Matrix3d = Matrix3d.Scaling(Math.Round(1 / dConversionFactor, 6), insertPt)
                Try
                    'INSERT TO BASEPOINT
                    Dim oNewdoc As Document
                    Try
                        oDocsManager = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager
                        ' The template is first opened by bare name. If that throws, it is retried
                        ' from the local settings folder. If that file is also missing, oNewdoc
                        ' stays Nothing; the next step throws and the outer Catch reports the error
                        ' and ends the work without saving.
                        oNewdoc = DocumentCollectionExtension.Add(oDocsManager, "HyDraw Metric.dwt")
                    Catch ex As Exception
                        Dim oUtility As New CUtility()
                        Dim SymbolFilePath As String = oUtility.LocalSettingsPath & "\HyDraw Metric.dwt"
                        oUtility = Nothing
                        If (System.IO.File.Exists(SymbolFilePath)) Then
                            oNewdoc = DocumentCollectionExtension.Add(oDocsManager, SymbolFilePath)
                        End If
                    End Try

                    Dim oSymbolProperty As New SymbolProperty(oNewdoc)
                    'SAVE TO NEW DOCUMENT
                    Dim oFromDB = oNewdoc.Database
                    Dim oTs = oNewdoc.Database.TransactionManager.StartTransaction()
                    ' The new document must be locked before its database is written. The lock and
                    ' the transaction are both released in the Finally below.
                    Dim oNewDocLock As DocumentLock = oNewdoc.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
                    Try
                        ' Copies the selected entities into the new drawing's model space with
                        ' base point origin. Replace lets same-named records from the source
                        ' overwrite those already in the template.
                        oActiveDocument.Database.Wblock(oFromDB, idCol, insertPt, DuplicateRecordCloning.Replace)
                        Dim oBlkT As BlockTable = oTs.GetObject(oFromDB.BlockTableId, OpenMode.ForRead)
                        Dim oBTR As BlockTableRecord = oTs.GetObject(oBlkT(BlockTableRecord.ModelSpace), OpenMode.ForRead)
                        Dim oEnumerator = oBTR.GetEnumerator()
                        Dim transformMatrix As Matrix3d
                        transformMatrix = Matrix3d.Displacement(objInsertionPoint.GetVectorTo(insertPt))
                        Dim rotateAngle As Double = 0
                        Dim obValidSymbol As Entity
                        ' With exactly one valid symbol in the copy, its solenoid ids are read
                        ' with the same displacement and unit flag, and its display text is
                        ' removed. Its rotation and ITEM# centre are recorded, and it is exploded
                        ' in place. Block references that are not valid symbols are only
                        ' downgraded.
                        If ValidSymbolCount = 1 Then
                            While (oEnumerator.MoveNext())
                                obValidSymbol = oTs.GetObject(oEnumerator.Current, OpenMode.ForWrite)
                                If TypeOf obValidSymbol Is BlockReference Then
                                    Dim br As BlockReference = DirectCast(obValidSymbol, BlockReference)
                                    If (oSymbolProperty.IsValidSymbol(br)) Then
                                        ReadSolenoidIDForComponent(oTs, br, False, transformMatrix, bConvert)
                                        DeleteDisplayText(oTs, br)
                                        rotateAngle = br.Rotation
                                        Try
                                            ' A failure while reading attributes is ignored.
                                            ' NewItemIdposition then keeps its earlier value.
                                            For Each attId As ObjectId In br.AttributeCollection
                                                Dim dbObj As AttributeReference = TryCast(oTs.GetObject(attId, OpenMode.ForRead), AttributeReference)
                                                Dim tagName As String = dbObj.Tag
                                                If tagName = "ITEM#" Then
                                                    Dim obj As Entity = dbObj
                                                    Dim boundBox As Extents3d = obj.GeometricExtents
                                                    Dim MinPoint As Point3d = boundBox.MinPoint
                                                    Dim maxPoint As Point3d = boundBox.MaxPoint
                                                    ' This centre is taken before any displacement.
                                                    ' Extents (10,4)-(18,8), for example, give (14,6,0).
                                                    Dim pointx = (MinPoint.X + maxPoint.X) / 2
                                                    Dim pointy = (MinPoint.Y + maxPoint.Y) / 2
                                                    Dim pointZ = (MinPoint.Z + maxPoint.Z) / 2
                                                    Dim newItemIdPosition1 As Point3d = New Point3d(pointx, pointy, pointZ)
                                                    NewItemIdposition = newItemIdPosition1

                                                End If
                                            Next
                                        Catch
                                        End Try
                                        ' The exploded pieces are added to model space. The block
                                        ' is erased, and the loop exits at once rather than
                                        ' continue enumerating a record that just changed.
                                        br.ExplodeToOwnerSpace()
                                        br.Erase()
                                        Exit While
                                    Else
                                        obValidSymbol.DowngradeOpen()
                                    End If
                                End If
                            End While
                        End If
                        ' The rotation of the exploded symbol, or 0 when none was exploded, is
                        ' passed on for text correction.
                        ChangeMirroredText(oBTR, oTs, rotateAngle)
                        Dim Ismin As Boolean = True
                        Dim idSelColl As ObjectIdCollection = New ObjectIdCollection
                        Dim insertItemIDStatus As ObjectId = Nothing
                        Try

                            ' The second pass re-enumerates model space so that the pieces
                            ' produced by the explode are included.
                            oEnumerator = oBTR.GetEnumerator()
                            While (oEnumerator.MoveNext())
                                Dim entElement As Entity = oTs.GetObject(oEnumerator.Current, OpenMode.ForRead)

                                If Not (NewItemIdposition.Equals(Point3d.Origin)) Then
                                    ' With an ITEM# position known, build mode with no valid
                                    ' symbol moves everything. Otherwise every entity except the
                                    ' ITEM# attribute definition is moved, because that definition
                                    ' gets its own placement below. No move happens when the
                                    ' chosen point already is the origin.
                                    If IsBuildMode = True AndAlso ValidSymbolCount = 0 Then
                                        If ((insertPt) <> objInsertionPoint) Then
                                            entElement.UpgradeOpen()
                                            entElement.TransformBy(transformMatrix)
                                            entElement.DowngradeOpen()
                                        End If
                                    Else
                                        If (Not TypeOf entElement Is AttributeDefinition) OrElse CType(entElement, AttributeDefinition).Tag <> "ITEM#" Then
                                            If ((insertPt) <> objInsertionPoint) Then
                                                entElement.UpgradeOpen()
                                                entElement.TransformBy(transformMatrix)
                                                entElement.DowngradeOpen()
                                            End If
                                        End If
                                    End If
                                End If

                                ' Without a recorded ITEM# position, every entity gets the same
                                ' displacement.
                                If (NewItemIdposition.Equals(Point3d.Origin)) Then
                                    If ((insertPt) <> objInsertionPoint) Then
                                        entElement.UpgradeOpen()
                                        entElement.TransformBy(transformMatrix)
                                        entElement.DowngradeOpen()
                                    End If
                                    Dim ent1 As New ObjectId
                                    ent1 = oEnumerator.Current
                                    idSelColl.Add(ent1)
                                End If
                                If TypeOf entElement Is AttributeDefinition Then
                                    Dim dbObj As AttributeDefinition = DirectCast(entElement, AttributeDefinition)
                                    Dim tagName As String = dbObj.Tag
                                    If tagName = "ITEM#" Then
                                        If Not (NewItemIdposition.Equals(Point3d.Origin)) Then
                                            If Not IsBuildMode Then
                                                ' The centre is read before the displacement is
                                                ' applied, and the second move then goes from that
                                                ' old centre to NewItemIdposition. The net result
                                                ' places the definition at NewItemIdposition plus
                                                ' the common displacement. With N=(20,10) and a
                                                ' displacement of (-120,-45), it lands at
                                                ' (-100,-35), keeping its place relative to the
                                                ' geometry.
                                                Dim boundBox As Extents3d = dbObj.GeometricExtents
                                                Dim MinPoint As Point3d = boundBox.MinPoint
                                                Dim maxPoint As Point3d = boundBox.MaxPoint
                                                Dim pointx = (MinPoint.X + maxPoint.X) / 2
                                                Dim pointy = (MinPoint.Y + maxPoint.Y) / 2
                                                Dim pointZ = (MinPoint.Z + maxPoint.Z) / 2
                                                Dim newItemIdPosition1 As Point3d = New Point3d(pointx, pointy, pointZ)
                                                Dim itemIdCenter As Point3d = newItemIdPosition1
                                                entElement.UpgradeOpen()
                                                entElement.TransformBy(transformMatrix)
                                                Dim Mtrx = Matrix3d.Displacement(itemIdCenter.GetVectorTo(NewItemIdposition))
                                                dbObj.TransformBy(Mtrx)
                                                dbObj.DowngradeOpen()
                                            End If
                                        End If
                                        ' Holding any ITEM# id prevents the automatic ITEM#
                                        ' insertion below and allows the drawing to be saved.
                                        insertItemIDStatus = dbObj.ObjectId
                                    End If
                                Else
                                    If entElement.Visible = True Then
                                        Dim boundBox As Extents3d = entElement.GeometricExtents
                                        ' The first visible non-attribute entity seeds the
                                        ' extents, and each later one can only widen them.
                                        If (Ismin) Then
                                            minBoundExt(0) = boundBox.MinPoint.X
                                            minBoundExt(1) = boundBox.MinPoint.Y
                                            maxBoundExt(0) = boundBox.MaxPoint.X
                                            maxBoundExt(1) = boundBox.MaxPoint.Y
                                            Ismin = False
                                        Else
                                            If (boundBox.MinPoint.X <= minBoundExt(0)) Then
                                                minBoundExt(0) = boundBox.MinPoint.X
                                            End If
                                            If (boundBox.MinPoint.Y <= minBoundExt(1)) Then
                                                minBoundExt(1) = boundBox.MinPoint.Y
                                            End If
                                            If (boundBox.MaxPoint.X >= maxBoundExt(0)) Then
                                                maxBoundExt(0) = boundBox.MaxPoint.X
                                            End If
                                            If (boundBox.MaxPoint.Y >= maxBoundExt(1)) Then
                                                maxBoundExt(1) = boundBox.MaxPoint.Y
                                            End If
                                        End If
                                    End If
                                End If
                                If Not (NewItemIdposition.Equals(Point3d.Origin)) Then
                                    idSelColl.Add(oEnumerator.Current)
                                End If
                                entElement.Dispose()
                            End While
                        Catch ex As Exception
                            MsgBox(ex.Message)
                        End Try
                        oEnumerator = oBTR.GetEnumerator()

                        While (oEnumerator.MoveNext())

                            Dim oEnt As Entity = oTs.GetObject(oEnumerator.Current, OpenMode.ForWrite)
                            ' Every entity is scaled before its attributes are read, so the stored
                            ' positions are in the converted units.
                            oEnt.TransformBy(oScaleM)
                            If TypeOf oEnt Is AttributeDefinition Then
                                Dim attDef As AttributeDefinition = DirectCast(oEnt, AttributeDefinition)
                                ' The match is case-insensitive: a tag "SOL_ID" lowers to "sol_id"
                                ' and matches. "ITEM#" never matches either suffix. Matching
                                ' definitions are recorded and then erased, but only outside build
                                ' mode.
                                If (attDef.Tag.ToLowerInvariant.EndsWith("id") And Not IsBuildMode) Then
                                    Try
                                        SolDictionary.Add(attDef.Tag, attDef.TextString)
                                        SolPositionDictionary.Add(attDef.Tag, attDef.Position)
                                    Catch
                                    End Try
                                    attDef.Erase()
                                ElseIf (attDef.Tag.ToLowerInvariant.EndsWith("function") And Not IsBuildMode) Then
                                    Try
                                        SolFuncDictionary.Add(attDef.Tag, attDef.Tag)
                                        SolFuncPositionDictionary.Add(attDef.Tag, attDef.Position)
                                    Catch
                                    End Try
                                    attDef.Erase()
                                End If
                            End If
                            oEnt.DowngradeOpen()
                            ' Circles, ellipses and 2D polylines that carry "HyDrawBalloon" XData
                            ' are erased from the symbol. Late binding through Object is used for
                            ' the XData call and the erase.
                            If TypeOf oEnt Is Polyline2d Or TypeOf oEnt Is Circle Or TypeOf oEnt Is Ellipse Then
                                Dim ent4 As Object
                                ent4 = oEnt
                                Dim resBuffer1 As ResultBuffer = ent4.GetXDataForApplication("HyDrawBalloon")
                                If Not (resBuffer1 Is Nothing) Then
                                    ent4.UpgradeOpen()
                                    ent4.Erase()
                                End If
                            End If
                        End While
                        ' When no ITEM# exists yet, one is inserted from a point built from the
                        ' drawing's maximum X and minimum Y.
                        If (insertItemIDStatus.IsNull) Then
                            GetBoundingBox(oNewdoc, True)
                            Dim bottomMiddlePoint = New Point3d(maxBoundryExt(0), minBoundryExt(1), 0)

                            Dim InsertStatus As Boolean = InsertItemID(oTs, oNewdoc, bottomMiddlePoint, "AddSymbol", False)

                            If InsertStatus = True Then
                                oEnumerator = oBTR.GetEnumerator()
                                While (oEnumerator.MoveNext())
                                    Dim oEnt As Entity = oTs.GetObject(oEnumerator.Current, OpenMode.ForRead)
                                    If TypeOf oEnt Is AttributeDefinition Then
                                        Dim attDef As AttributeDefinition = DirectCast(oEnt, AttributeDefinition)
                                        If (attDef.Tag = "ITEM#") Then
                                            insertItemIDStatus = attDef.ObjectId
                                            attDef.UpgradeOpen()
                                            ' The new ITEM# is then shifted so its lower-left
                                            ' extents corner sits one text height right of and
                                            ' above that corner. With maxX 50, minY 0 and height
                                            ' 2.5, it lands at (52.5, 2.5).
                                            Dim vector = attDef.GeometricExtents.MinPoint.GetVectorTo(New Geometry.Point3d(maxBoundryExt(0) + attDef.Height, minBoundryExt(1) + attDef.Height, 0))
                                            Dim trans2 = Matrix3d.Displacement(vector)
                                            attDef.TransformBy(trans2)
                                            attDef.DowngradeOpen()
                                            attDef.Dispose()


                                            Exit While
                                        End If
                                    End If

                                End While

                            End If
                        End If
                        AddSolenoid(oNewdoc, ReplaceSymbol)

                        Dim oSymbolLibraryData As New SymbolLibraryData(strDataPath)
                        ' The drawing file and its library record are written only when an ITEM#
                        ' attribute exists. The save happens while the transaction is still open,
                        ' before the commit.
                        Try
                            If Not insertItemIDStatus.IsNull Then
                                GetBoundingBox(oNewdoc, True)
                                ZoomToExtents(oNewdoc, minBoundryExt, maxBoundryExt)
                                oNewdoc.Database.SaveAs(strDwgFileName, DwgVersion.AC1032)
                                ' Registers the symbol under FolderID with its preview file name,
                                ' component type and application type.
                                oSymbolLibraryData.AddNewSymbolData(strDwgName, FolderID, strSymbolFileName, ComponentType, ApplicationType, False)
                                oSymbolLibraryData.Dispose()
                                oSymbolLibraryData = Nothing
                            End If
                        Finally
                            If oSymbolLibraryData IsNot Nothing Then
                                oSymbolLibraryData.Dispose()
                            End If
                        End Try
                        oBTR.Dispose()
                        oTs.Commit()
                    Catch ex As System.Exception
                        ' Errors are only logged, and the transaction is rolled back. The closing
                        ' steps after this block still run.
                        WriteLog("HLE copy selected items exception " & ex.Message)
                        oTs.Abort()
                    Finally
                        oNewDocLock.Dispose()
                        oTs.Dispose()
                    End Try
                    ' The preview is saved after the lock is released but before the copy is
                    ' closed.
                    SaveImage(oNewdoc, False)
                    ' The original document is made current before the copy is closed. The copy is
                    ' discarded because its content was already written by SaveAs.
                    MakePreviousDocumentCurrent()
                    DocumentExtension.CloseAndDiscard(oNewdoc)
                    ' In build mode the source drawing is also closed without saving.
                    If IsBuildMode Then
                        DocumentExtension.CloseAndDiscard(oActiveDocument)
                    End If
                    oActiveDocument = oDocsManager.MdiActiveDocument
                    oActiveDocument.Window.WindowState = Autodesk.AutoCAD.Windows.Window.State.Maximized
                    Dim oSymbolLibData = New SymbolLibraryData(strDataPath)
                    Dim oData As DataTable = oSymbolLibData.GetPageData(FolderID)
                    Dim intDisplayOrder As Integer = 0
                    Dim oDv As DataView = oData.DefaultView
                    ' An aggregate row filter keeps only the row(s) with the largest DisplayOrder.
                    ' For a folder whose maximum is 7, the new symbol gets 8; an empty folder
                    ' gives 1.
                    oDv.RowFilter = "DisplayOrder = Max(DisplayOrder)"
                    If Not (oDv Is Nothing) Then
                        If oDv.Count > 0 Then
                            intDisplayOrder = oDv(0)("DisplayOrder")
                        End If
                    End If
                    oSymbolLibData.UpdateDisplayOrder(intDisplayOrder + 1, strDwgName)
                    SelectedDrawing = strDwgName
                    oSymbolLibData.Dispose()
                    oSymbolLibData = Nothing
                    ' Replacement uses the original ids in idCol and must run after the active
                    ' document has been restored.
                    If ChkConvert.Checked Then
                        InsertSymbolInDrawing(idCol, ValidSymbolCount)
                    End If
                Catch ex As System.Exception
                    WriteLog("HLE add symbol exception " & ex.Message)
                    MsgBox(ex.Message, MsgBoxStyle.Exclamation, MsgHeading)
                End Try
            Else
                MsgBox(resManager.GetString("SelectAComponentTypeForTheSymbolAndTryAgain"), MsgBoxStyle.Exclamation, MsgHeading)
            End If
        Else
            MsgBox(resManager.GetString("TwoOrMoreSameSolenoidIdsCannotBeAddedToASingleSymbol"), MsgBoxStyle.Exclamation, MsgHeading)
        End If
        ' Cleared on every path except the text-only exit, so a second call needs a new selection.
        SelectedEntities = Nothing
        RaiseEvent UpdateImageinLE(True, SelectedDrawing, LibraryType, False)
    End Sub

    ''' <summary>
    ''' Inserts the saved symbol drawing into the active drawing at the selection's base point and
    ''' erases the original entities, all in one transaction. It then moves the insert so its
    ''' best-fit lower-left corner meets that point, carries its balloons along and selects it.
    ''' </summary>
    Private Sub InsertSymbolInDrawing(objIdColl As ObjectIdCollection, ValidSymbolCount As Integer, Optional ByRef oHydrwSystem As HyDSystem = Nothing)
        Dim oInsertSymbol As New CInsertSymbol()

        ' Must run before ConvertToSymbolBasePoint is read below.
        GetBasePoint(objIdColl)
        Dim objBlkt As ObjectId
        objBlkt = Nothing
        Dim oGenData As HyDrawGenData = New HyDrawGenData()
        oInsertSymbol.DrawingFolderPath = DwgFilepath
        oInsertSymbol.DrawingName = strDwgName & ".dwg"
        oInsertSymbol.DataLibrary = strDataPath
        Dim MnsPoint = New Geometry.Point3d(ConvertToSymbolBasePoint(0), ConvertToSymbolBasePoint(1), 0)
        ' This overwrites the strDataPath value set just above, so the library name resolved from
        ' LibraryID is what the insert uses.
        oInsertSymbol.DataLibrary = oGenData.GetLibraryName(LibraryID)
        oGenData = Nothing
        oInsertSymbol.SymbolType = ComboSymbolType.Text.Trim()

        oInsertSymbol.ComponentType = ComponentType
        ' With prompting off, the insert goes to the stored base point at Z 0.
        oInsertSymbol.AskInsertionPoint = False
        oInsertSymbol.InsertPointX = ConvertToSymbolBasePoint(0)
        oInsertSymbol.InsertPointY = ConvertToSymbolBasePoint(1)
        oInsertSymbol.InsertPointZ = 0
        oInsertSymbol.IsSubSystem = IsSubsystem
        Dim errMsg As String = String.Empty
        ' A failed insert is not handled here. If no block id comes back, the GetObject below
        ' throws and the Abort also rolls back the erasures.
        If (oInsertSymbol.InsertSymbol(objBlkt, errMsg, False)) = False Then


        End If
        Dim oTs As Transaction = oActiveDocument.Database.TransactionManager.StartTransaction()
        Try
            ' A single valid symbol is erased together with its balloons. Otherwise each id that
            ' is not already erased is removed, and when a HyDSystem is passed it is also dropped
            ' from it by handle.
            If objIdColl.Count = 1 And ValidSymbolCount = 1 Then

                Dim oldBR As BlockReference = oTs.GetObject(objIdColl(0), OpenMode.ForRead)
                oSymbolProperty.DeleteAllBalloons(oTs, oldBR)
                oldBR.UpgradeOpen()
                oldBR.Erase(True)

            Else
                For Each oId As ObjectId In objIdColl
                    If Not oId.IsErased Then
                        Dim objent As Entity = oTs.GetObject(oId, OpenMode.ForWrite)
                        objent.Erase(True)
                        If Not oHydrwSystem Is Nothing Then
                            oHydrwSystem.RemoveItembyID(objent.Handle.Value)
                        End If

                    End If

                Next
            End If

            Dim oBr As BlockReference = DirectCast(oTs.GetObject(objBlkt, OpenMode.ForRead), BlockReference)
            Dim ExtPoint = oBr.GeometryExtentsBestFit().MinPoint
            ' The insert's extents may not start at its insertion point, so it is moved by the
            ' gap. Extents minimum (98,40) and base point (100,40) give a move of (2,0).
            Dim DispMatrix As Matrix3d = Matrix3d.Displacement(ExtPoint.GetVectorTo(MnsPoint))

            oBr.UpgradeOpen()
            oBr.TransformBy(DispMatrix)
            oBr.DowngradeOpen()
            ' Balloons receive the same displacement so they stay with the symbol.
            oSymbolProperty.RelocateBalloons(oBr, DispMatrix, oTs, False)
            SelectSymbol(objBlkt)
            oTs.Commit()

        Catch ex As Exception
            oTs.Abort()
            If Not objBlkt.IsNull AndAlso objBlkt.IsValid AndAlso Not objBlkt.IsErased Then
                Using oUndoTs As Transaction = oActiveDocument.Database.TransactionManager.StartTransaction()
                    oUndoTs.GetObject(objBlkt, OpenMode.ForWrite).Erase()
                    oUndoTs.Commit()
                End Using
            End If
            WriteLog("HLE insert symbol exception " & ex.Message)
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, MsgHeading)
        Finally
            oTs.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' Makes the given symbol the implied selection, refreshes the screen and opens its property
    ''' panel. A null id does nothing.
    ''' </summary>
    Private Sub SelectSymbol(SymbolID As ObjectId)
        If Not SymbolID.IsNull Then
            Dim oArrayId() As ObjectId = {SymbolID}
            oActiveDocument.Editor.SetImpliedSelection(oArrayId)
            oActiveDocument.Editor.UpdateScreen()
            HyDrawPropertyManager.ShowSymbolProperty(SymbolID)
        End If
    End Sub

End Class

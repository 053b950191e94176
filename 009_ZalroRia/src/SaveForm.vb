Imports System.Drawing.Imaging
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports VestLocalization
Imports Acet = Autodesk.AutoCAD.ApplicationServices.Core.Application
Imports TalvaBex
Imports System.Data


''' <summary>
''' Confirmation dialog whose OK button saves or discards the symbol drawing being edited, depending
''' on the mode passed to the constructor. Its Cancel button leaves the drawing open, and whoever
''' opened the dialog is told it closed through EditFormClosed.
''' </summary>
Public Class SaveForm

    ''' <summary>
    ''' Shared flag. SaveChanges raises it just before the edited drawing is closed and saved, and
    ''' only SaveImageAfterEdit lowers it, on its way out, even when that method throws.
    ''' </summary>
    Public Shared CurrentlyProcessing As Boolean = False


    ''' <summary>
    ''' The document that save or discard acts on. It starts as the constructor's document, and
    ''' the DocumentCreated, DocumentToBeActivated and DocumentBecameCurrent handlers overwrite it,
    ''' so it follows whichever drawing last became active; save and discard set it back to the
    ''' constructor's document (BaseDoc) first, and SaveImageAfterEdit and SaveChanges move it on.
    ''' </summary>
    Private oActiveDocument As Document

    Private oDocsManager As DocumentCollection

    ''' <summary>
    ''' Shared, so each new SaveForm replaces the instance that every form uses for string lookups.
    ''' </summary>
    Private Shared resManager As VestLocalization.ResManager

    Private PressedESC As Boolean = False
    Private PressedESCANDCancel As Boolean = False
    ''' <summary>
    ''' Cleared when the form closes.
    ''' </summary>
    Friend Shared myInstance As SaveForm
    Private ClosedFrmGUI As Boolean
    Private BaseDoc As Document
    Public Event EditFormClosed As EditFormClosedEventHandler
    Public Delegate Sub EditFormClosedEventHandler(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs)
    Private isOpenedForSave As Boolean

    ''' <summary>
    ''' OpenedForSave picks the mode. True shows the save texts and makes OK save; False shows the
    ''' discard texts and makes OK discard.
    ''' </summary>
    Public Sub New(ByVal oDoc As Document, ByVal OpenedForSave As Boolean)

        ' This call is required by the designer.
        InitializeComponent()
        resManager = New ResManager
        ' Localizes the designer texts first; the title and label assignments below then override
        ' the ones that depend on the mode.
        resManager.UpdateFromResourceFile(Me.Controls, Me.Text)
        LblClickCancel.Text = "- " & resManager.GetString("ToCancelTheCommandClickCancel")

        isOpenedForSave = OpenedForSave
        If Not OpenedForSave Then
            Me.Text = resManager.GetString("DiscardChanges")
            LblClickOK.Text = "- " & resManager.GetString("ToDiscardChangesClickOK")
            LblSaveChanges.Text = resManager.GetString("AllChangesWillBeDiscarded")
        Else
            Me.Text = resManager.GetString("SaveChanges")
            LblClickOK.Text = "- " & resManager.GetString("ToSaveChangesClickOK")
            LblSaveChanges.Text = resManager.GetString("MasterSymbolWillGetEditedAndTheChangesAreIrreversible")
        End If

        oActiveDocument = oDoc
        BaseDoc = oDoc
        oDocsManager = Acet.DocumentManager
        ' DocumentCreated is routed to the activation handler, so a newly created drawing also
        ' becomes oActiveDocument.
        AddHandler oDocsManager.DocumentCreated, AddressOf oDocsManager_DocumentToBeActivated
        ' Closing any drawing closes this dialog. SaveChanges detaches this handler while it
        ' closes drawings itself.
        AddHandler oDocsManager.DocumentDestroyed, AddressOf oDocsManager_DocumentToBeDestroyed
        AddHandler oDocsManager.DocumentBecameCurrent, AddressOf oDocsManager_BecameCurrent
        AddHandler oDocsManager.DocumentToBeActivated, AddressOf oDocsManager_DocumentToBeActivated

    End Sub

    Private Sub oDocsManager_BecameCurrent(ByVal sender As Object, ByVal e As DocumentCollectionEventArgs)
        Try
            ' A null document is ignored, so the last valid document is kept.
            If Not e.Document Is Nothing Then
                oActiveDocument = e.Document
            End If
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Fires for any destroyed document, not only the one being edited.
    ''' </summary>
    Private Sub oDocsManager_DocumentToBeDestroyed(ByVal sender As Object, ByVal e As DocumentDestroyedEventArgs)
        Me.Close()
    End Sub

    Private Sub oDocsManager_DocumentToBeActivated(ByVal sender As Object, ByVal e As DocumentCollectionEventArgs)
        Try
            If Not e.Document Is Nothing Then
                oActiveDocument = e.Document
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Pos As Point
    ''' <summary>
    ''' Lets the form be dragged with the left button by its own client area. Pos holds the cursor
    ''' position from the previous event, so each move shifts the form by the change since then; for
    ''' example, Pos (100,100) and a cursor at (105,98) move the form 5 right and 2 up. Pos is
    ''' updated on every move, even without the button held, so a drag never jumps.
    ''' </summary>
    Private Sub Panel1_MouseMove(sender As Object, e As MouseEventArgs) Handles Me.MouseMove
        If e.Button = MouseButtons.Left Then
            Me.Location += New Size(MousePosition - Pos)
        End If
        Pos = MousePosition
    End Sub


    Private Sub Btn_SaveChanges_Click(sender As Object, e As EventArgs) Handles Btn_SaveChanges.Click
        ' Hidden first, so the dialog is not visible while drawings close and reopen and the
        ' preview is captured.
        Me.Hide()

        ' The ManageLibrary record is removed from the edited drawing before it is either saved or
        ' discarded.
        DeleteExtensionData()

        If isOpenedForSave Then
            SaveChanges()
        Else
            DiscardChanges()
        End If

        ' Set after the save or discard, so it overrides the True that SaveChanges and
        ' SaveImageAfterEdit assign along the way and marks the edit as finished.
        ManageSymbol.IsOpenForEdit = False

        Me.Close()

    End Sub
    ''' <summary>
    ''' When ManageSymbol.Scalefactor is not 1, scales every entity in the active drawing by 25.4
    ''' about the origin in one transaction, then records inches as the drawing unit. Nothing
    ''' happens if the selection fails or is empty.
    ''' </summary>
    Private Sub ScaleToPreviousSize()
        Dim objPromptSelectSet As PromptSelectionResult = oActiveDocument.Editor.SelectAll()
        If objPromptSelectSet.Status = PromptStatus.OK Then
            Dim objSelectionSet As SelectionSet = objPromptSelectSet.Value
            Dim entIdArray As ObjectId() = objSelectionSet.GetObjectIds()
            If entIdArray.Length > 0 AndAlso ManageSymbol.Scalefactor <> 1 Then
                Dim transaction As Transaction = oActiveDocument.Database.TransactionManager.StartTransaction()
                Dim acDocLock As DocumentLock = oActiveDocument.LockDocument()
                Try
                    ' Math.Round(25.4, 6) leaves 25.4 unchanged, and the factor does not depend on
                    ' the Scalefactor value.
                    Dim matScale As Matrix3d = Matrix3d.Scaling(Math.Round(25.4, 6), New Point3d(0, 0, 0))

                    For Each ID As ObjectId In entIdArray
                        Dim entity As Entity = CType(transaction.GetObject(ID, OpenMode.ForWrite), Entity)
                        entity.TransformBy(matScale)
                        entity.DowngradeOpen()
                        entity.Dispose()

                    Next
                    transaction.Commit()
                Catch ex As Exception
                    ' One failing entity rolls back the transforms of all of them.
                    transaction.Abort()
                Finally
                    transaction.Dispose()
                    acDocLock.Dispose()
                End Try
                ' Runs after the transaction and lock are released, whether or not the commit
                ' succeeded.
                HyDrawCAD2024_Utility.CUtility.ReadData(oActiveDocument).DrawingUnit = HyDrawCAD2024_Utility.Settings.EnumUnitType.Inches
            End If
        End If
    End Sub
    ''' <summary>
    ''' Creates or overwrites an Xrecord under the key ManageLibrary in the extension dictionary of
    ''' the drawing's named objects dictionary; the record holds one control-string value,
    ''' "Components". The parameter shadows the field, so the method writes to the document passed
    ''' in.
    ''' </summary>
    Private Sub AddExtensionData(oActiveDocument As Document)
        Dim sKey As String = "ManageLibrary"
        Dim acDocLock As DocumentLock = oActiveDocument.LockDocument()
        Dim withTransaction As Transaction = oActiveDocument.TransactionManager.StartTransaction
        Try
            Dim oCurrentObject As DBObject = withTransaction.GetObject(oActiveDocument.Database.NamedObjectsDictionaryId, OpenMode.ForRead)
            ' The extension dictionary is created on demand, which needs its owner opened for
            ' write for a moment.
            If oCurrentObject.ExtensionDictionary.IsNull Then
                oCurrentObject.UpgradeOpen()
                oCurrentObject.CreateExtensionDictionary()
                oCurrentObject.DowngradeOpen()
            End If
            Dim oCurrentDictionary As DBDictionary = withTransaction.GetObject(oCurrentObject.ExtensionDictionary, OpenMode.ForRead)
            Dim xResultbuff As Xrecord
            Dim XrecordBuff As New ResultBuffer
            XrecordBuff.Add(New TypedValue(DxfCode.ExtendedDataControlString, "Components"))

            Try
                Dim xObjectid As ObjectId
                ' GetAt throws when the key is absent, and the Catch below treats that as
                ' "create". So an existing record is overwritten and a missing one is added.
                xObjectid = oCurrentDictionary.GetAt(sKey)
                xResultbuff = withTransaction.GetObject(xObjectid, OpenMode.ForRead)
                xResultbuff.UpgradeOpen()
                xResultbuff.Data = XrecordBuff
                xResultbuff.DowngradeOpen()
                xResultbuff.Dispose()

            Catch
                xResultbuff = New Xrecord
                xResultbuff.Data = XrecordBuff

                oCurrentDictionary.UpgradeOpen()
                oCurrentDictionary.SetAt(sKey, xResultbuff)
                oCurrentDictionary.DowngradeOpen()

                ' The new Xrecord is registered with the transaction after SetAt gives it an
                ' owner, so that the commit includes it.
                withTransaction.AddNewlyCreatedDBObject(xResultbuff, True)
                xResultbuff.Dispose()

            End Try
            withTransaction.Commit()

        Catch ex As Exception
            ' Any other failure aborts, leaving the drawing unchanged.
            withTransaction.Abort()
        Finally
            withTransaction.Dispose()
            acDocLock.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Removes the ManageLibrary Xrecord that AddExtensionData writes, working on the current
    ''' oActiveDocument. A missing key is swallowed by the inner Catch and the otherwise empty
    ''' transaction still commits; failures outside it abort.
    ''' </summary>
    Private Sub DeleteExtensionData()
        Dim sKey As String = "ManageLibrary"
        Dim withTransaction As Transaction = oActiveDocument.TransactionManager.StartTransaction
        Dim acDocLock As DocumentLock = oActiveDocument.LockDocument()

        Try
            Dim oCurrentObject As DBObject = withTransaction.GetObject(oActiveDocument.Database.NamedObjectsDictionaryId, OpenMode.ForRead)
            Dim oCurrentDictionary As DBDictionary = withTransaction.GetObject(oCurrentObject.ExtensionDictionary, OpenMode.ForRead)
            Dim textBuff As New ResultBuffer
            Try
                Dim xObjectid As ObjectId
                xObjectid = oCurrentDictionary.GetAt(sKey)
                Dim xResultbuff As Xrecord = withTransaction.GetObject(xObjectid, OpenMode.ForRead)
                xResultbuff.UpgradeOpen()
                ' The record is erased, and its id is also removed from the dictionary.
                xResultbuff.Erase()
                xResultbuff.Dispose()
                oCurrentDictionary.UpgradeOpen()
                oCurrentDictionary.Remove(xObjectid)
                oCurrentDictionary.DowngradeOpen()
            Catch
            End Try
            withTransaction.Commit()
        Catch ex As Exception
            withTransaction.Abort()
        Finally
            withTransaction.Dispose()
            acDocLock.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Detaches the destroy handler, then closes and saves the edited drawing. It then renders a
    ''' new preview from the saved file and stamps the symbol's modified date in the library
    ''' database. Last, it reattaches the handler on whatever drawing is left active.
    ''' </summary>
    Public Sub SaveChanges()

        ' Closing the drawing raises DocumentDestroyed, which would otherwise close this form in
        ' the middle of the save.
        RemoveHandler oDocsManager.DocumentDestroyed, AddressOf oDocsManager_DocumentToBeDestroyed
        oActiveDocument = BaseDoc
        If Not oActiveDocument Is Nothing Then
            ' CloseAndSave runs only when no command is active. Otherwise the drawing is saved to
            ' the symbol path at once, so the preview and date below read the edit, then two Ctrl+C
            ' characters cancel the running command and a CLOSE is queued; queued strings run
            ' later, after this method has moved on.
            If oActiveDocument.CommandInProgress = "" Then
                CurrentlyProcessing = True
                oActiveDocument.CloseAndSave(ManageSymbol.mvrDrawingName)
                ManageSymbol.IsOpenForEdit = True
            Else
                Using oActiveDocument.LockDocument()
                    oActiveDocument.Database.SaveAs(ManageSymbol.mvrDrawingName, DwgVersion.Current)
                End Using
                oActiveDocument.SendStringToExecute(Chr(3) & Chr(3), True, False, False)
                oActiveDocument.SendStringToExecute("_CLOSE ", True, False, False)
            End If

        End If
        ' Preview failures are swallowed, so the modified date is updated even when no image was
        ' produced.
        Try
            SaveImageAfterEdit()
        Catch ex As Exception

        End Try

        Dim dtLibrary As Data.DataTable
        Try
            Dim gData As New HyDrawGenData
            dtLibrary = gData.GetLibraryDetail(ManageSymbol.LibraryID)
            gData.Dispose()
            ' The path comes from the first row of the library record:
            ' SymbolLibraryPath\LibraryName\MenuData\DataBaseName. For example, LibraryName Valves
            ' and DataBaseName Sym.db give SymbolLibraryPath\Valves\MenuData\Sym.db. An empty
            ' result throws at Rows(0) and is swallowed, and the date is not changed.
            Dim strDataBasePath As String = New HyDrawCAD2024_Utility.CUtility().SymbolLibraryPath & "\" & dtLibrary.Rows(0).Item("LibraryName") & "\MenuData\" & dtLibrary.Rows(0).Item("DataBaseName")

            Dim sData As New SymbolLibraryData(strDataBasePath)
            sData.UpdateDateModified(ManageSymbol.StrSymbolName, False)
            sData.Dispose()
        Catch ex As Exception

        End Try

        ' The handler is reattached only when a drawing remains active. With none open, the form
        ' stays detached from DocumentDestroyed.
        If Not oDocsManager.MdiActiveDocument Is Nothing Then
            oActiveDocument = oDocsManager.MdiActiveDocument
            ' The remaining drawing is minimized and made current.
            oActiveDocument.Window.WindowState = Autodesk.AutoCAD.Windows.Window.State.Minimized
            oDocsManager.CurrentDocument = oActiveDocument
            AddHandler oDocsManager.DocumentDestroyed, AddressOf oDocsManager_DocumentToBeDestroyed
        End If

    End Sub

    ''' <summary>
    ''' True when the text carries XData for a registered application whose name contains "ID" or
    ''' "Function"; such texts are erased before the preview is rendered. Each application name in
    ''' the XData is checked in order and the first match returns; text without XData returns False.
    ''' </summary>
    Private Function IsSolenoidTextEntity(blkEntity As Autodesk.AutoCAD.DatabaseServices.DBText) As Boolean
        If Not blkEntity.XData Is Nothing Then
            Dim XDataList As ResultBuffer = blkEntity.XData
            Dim XData As ResultBufferEnumerator = XDataList.GetEnumerator
            Do While XData.MoveNext()
                Dim appXData As TypedValue = XData.Current
                ' look for XData entry with the App's name
                If appXData.TypeCode = 1001 Then
                    If appXData.Value.ToString.Contains("ID") Then
                        If Not blkEntity.GetXDataForApplication(appXData.Value.ToString) Is Nothing Then
                            Return True
                        End If
                    End If
                    If appXData.Value.ToString.Contains("Function") Then
                        If Not blkEntity.GetXDataForApplication(appXData.Value.ToString) Is Nothing Then
                            Return True
                        End If
                    End If
                End If
            Loop
        End If
        Return False
    End Function

    ''' <summary>
    ''' Reopens the symbol drawing and strips and recolors it in memory. It then captures a preview
    ''' image sized from the drawing's extents and closes it without saving, so none of these
    ''' changes reach the file.
    ''' </summary>
    Private Sub SaveImageAfterEdit()

        ' The drawing path is the GIF path with every "gif" replaced by "dwg", so Valve.gif
        ' becomes Valve.dwg. The match is case-sensitive, so ".GIF" is left as it is.
        Dim gifFilename As String = ManageSymbol.strGifFilename.Replace("gif", "dwg")
        Dim slwBGColor As UInteger
        Dim sysvar As Object = Nothing
        Dim bgChanged As Boolean = False
        Dim openedDoc As Document = Nothing
        Try

        ' The opened drawing becomes oActiveDocument for the rest of this method.
        oActiveDocument = oDocsManager.Open(gifFilename)
        openedDoc = oActiveDocument
        ChangePortName(oActiveDocument)
        AddExtensionData(oActiveDocument)
        Dim lmin(1) As Double
        Dim lExt(1) As Double
        Dim intSymHeight As UInteger
        Dim intSymWidth As UInteger
        Dim acDocLock As DocumentLock = oActiveDocument.LockDocument()
        Dim transaction As Transaction = oActiveDocument.Database.TransactionManager.StartTransaction()
        ' delete unnecessary attributes or texts
        Dim blkTbl As BlockTable = transaction.GetObject(oActiveDocument.Database.BlockTableId, OpenMode.ForRead)
        Dim acBlkTblRecEnumerator As BlockTableRecordEnumerator = CType(transaction.GetObject(blkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite), BlockTableRecord).GetEnumerator
        Try
            ' The first visible entity seeds the bounding box, and later ones only widen it.
            ' Attribute definitions and the texts picked out by IsSolenoidTextEntity are erased
            ' and left out of the box, and invisible entities are skipped; with no visible entity,
            ' lmin and lExt stay 0.
            Dim firstTime = True
            Do While acBlkTblRecEnumerator.MoveNext
                Dim acEnt As Entity = transaction.GetObject(acBlkTblRecEnumerator.Current, OpenMode.ForRead)
                If TypeOf acEnt Is AttributeDefinition Then
                    acEnt.UpgradeOpen()
                    acEnt.Erase()
                ElseIf TypeOf acEnt Is DBText Then
                    If IsSolenoidTextEntity(acEnt) Then
                        acEnt.UpgradeOpen()
                        acEnt.Erase()
                    End If
                Else

                    If acEnt.Visible Then
                        Dim entityExtents As Extents3d = acEnt.GeometricExtents
                        If firstTime Then
                            lmin(0) = entityExtents.MinPoint.X
                            lmin(1) = entityExtents.MinPoint.Y
                            lExt(0) = entityExtents.MaxPoint.X
                            lExt(1) = entityExtents.MaxPoint.Y
                            firstTime = False
                        Else
                            If entityExtents.MinPoint.X <= lmin(0) Then
                                lmin(0) = entityExtents.MinPoint.X
                            End If
                            If entityExtents.MinPoint.Y <= lmin(1) Then
                                lmin(1) = entityExtents.MinPoint.Y
                            End If
                            If entityExtents.MaxPoint.X >= lExt(0) Then
                                lExt(0) = entityExtents.MaxPoint.X
                            End If
                            If entityExtents.MaxPoint.Y >= lExt(1) Then
                                lExt(1) = entityExtents.MaxPoint.Y
                            End If
                        End If
                    End If
                End If
            Loop

            ' The erasures are committed only to this open copy, which is discarded at the end.
            transaction.Commit()
        Catch ex As System.Exception
            transaction.Abort()
        Finally
            acDocLock.Dispose()
            transaction.Dispose()
        End Try
        ' Runs after this lock is released and takes a lock of its own.
        ChangeSymbolToNonColor(oActiveDocument)
        oActiveDocument.Editor.Regen()
        PublicModule.RemoveTextINLayerEUAndUS()
        ' The Double extents are rounded to whole numbers when stored in the UInteger sizes.
        intSymWidth = Math.Abs(lExt(0) - lmin(0))
        intSymHeight = Math.Abs(lExt(1) - lmin(1))

        ' Widths up to 20.32 become 36, widths below 45.72 become 46, and wider symbols are fixed
        ' at 54 with the height scaled by 54.356 divided by the width. For example, width 100 and
        ' height 40 give a factor of 0.54356, so the width becomes 54 and the height CUInt(21.74)
        ' = 22.
        If intSymWidth <= 20.32 Then
            intSymWidth = 36
        ElseIf intSymWidth < 45.72 Then
            intSymWidth = 46
        Else
            Dim scaleFact As Double = 54.356 / intSymWidth
            intSymWidth = 54
            ' Only ever shrinks the height: a factor of 1 or more leaves it unchanged.
            If (intSymHeight > intSymHeight * scaleFact) Then
                intSymHeight = CUInt(intSymHeight * scaleFact)
            End If
        End If
        ' Adds 0.508 and multiplies by 4, rounding to pixels. Width 54 gives CUInt(218.032) = 218
        ' and height 22 gives 90, while a drawing with no visible entity gives 146 by 2.
        intSymWidth = CUInt((intSymWidth + 0.508) * 4)
        intSymHeight = CUInt((intSymHeight + 0.508) * 4)
        Try

            ' The model background is switched to white for the capture and restored afterwards.
            ' If reading it fails, slwBGColor stays 0 and 0 is what gets written back.
            slwBGColor = CUInt(Autodesk.AutoCAD.ApplicationServices.Application.Preferences.Display.GraphicsWinModelBackgrndColor)
            Autodesk.AutoCAD.ApplicationServices.Application.Preferences.Display.GraphicsWinModelBackgrndColor = Convert.ToUInt32(ColorTranslator.ToOle(System.Drawing.Color.White))

        Catch ex As Exception
        End Try
        bgChanged = True
        sysvar = Acet.GetSystemVariable("LINESMOOTHING")
        ' Line smoothing is off during the capture, and its previous value is put back right
        ' after.
        Acet.SetSystemVariable("LINESMOOTHING", 0)
        ManageSymbol.CaptureImage(intSymWidth, intSymHeight)
        Finally
        If sysvar IsNot Nothing Then
            Acet.SetSystemVariable("LINESMOOTHING", sysvar)
        End If
        If bgChanged Then
        Try

            Autodesk.AutoCAD.ApplicationServices.Application.Preferences.Display.GraphicsWinModelBackgrndColor = slwBGColor
        Catch ex As Exception
        End Try
        End If
        ' Discarding throws away the erasures, color changes and layer changes made for the
        ' preview.
        If openedDoc IsNot Nothing Then
            openedDoc.CloseAndDiscard()
        End If
        ManageSymbol.IsOpenForEdit = True
        ' Ends the processing state that SaveChanges started.
        CurrentlyProcessing = False
        End Try
        Return
    End Sub
    ''' <summary>
    ''' Sets the text height to 2 on every PORT_NAME attribute of model-space block references named
    ''' PORT. The block name is compared case-insensitively; the tag must match exactly.
    ''' </summary>
    Private Sub ChangePortName(ByVal acTemp As Document)
        Dim acDocLock As DocumentLock = acTemp.LockDocument()
        Dim transaction As Transaction = acTemp.Database.TransactionManager.StartTransaction()
        Try
            Dim blkTbl As BlockTable = transaction.GetObject(acTemp.Database.BlockTableId, OpenMode.ForRead)
            Dim acBlkTblRec As BlockTableRecord = transaction.GetObject(blkTbl(BlockTableRecord.ModelSpace), OpenMode.ForRead)
            Dim acBlkTblRecEnumerator As BlockTableRecordEnumerator = acBlkTblRec.GetEnumerator
            Do While acBlkTblRecEnumerator.MoveNext
                Dim acEnt As DBObject = transaction.GetObject(acBlkTblRecEnumerator.Current, OpenMode.ForRead)
                If TypeOf (acEnt) Is BlockReference Then
                    Dim blkRef As BlockReference = acEnt
                    If blkRef.Name.ToUpper = "PORT" Then
                        Dim attCol As AttributeCollection = blkRef.AttributeCollection
                        For cnt = 0 To attCol.Count - 1
                            Dim attRef As AttributeReference = transaction.GetObject(attCol(cnt), OpenMode.ForRead)
                            If attRef.Tag = "PORT_NAME" Then
                                attRef.UpgradeOpen()
                                attRef.Height = 2
                                attRef.DowngradeOpen()
                            End If
                        Next
                    End If
                End If
            Loop
            transaction.Commit()
        Catch ex As System.Exception
            transaction.Abort()
        Finally
            acDocLock.Dispose()
            transaction.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' Turns off the first layer found named ISO_TEX_DES_EU or ISO_TEX_DES_US and stops there. When
    ''' both exist, only the one enumerated first is switched off.
    ''' </summary>
    Private Sub ChangeSolinoidLayer(ByVal acTempDoc As Document)

        Dim acTrans As Transaction = acTempDoc.Database.TransactionManager.StartTransaction()
        Dim acDocLock As DocumentLock = acTempDoc.LockDocument
        Try

            Dim layerTable As LayerTable = acTrans.GetObject(acTempDoc.Database.LayerTableId, OpenMode.ForRead)
            Using acLyrTbl As SymbolTableEnumerator = layerTable.GetEnumerator
                Dim layerTableRecord As LayerTableRecord
                Do While acLyrTbl.MoveNext
                    Dim layerId As ObjectId = acLyrTbl.Current
                    layerTableRecord = acTrans.GetObject(layerId, OpenMode.ForRead)
                    If layerTableRecord.Name = "ISO_TEX_DES_EU" Or layerTableRecord.Name = "ISO_TEX_DES_US" Then
                        layerTableRecord.UpgradeOpen()
                        layerTableRecord.IsOff = True
                        layerTableRecord.DowngradeOpen()
                        Exit Do
                    End If
                Loop
            End Using
            acTrans.Commit()
        Catch ex As System.Exception
            acTrans.Abort()
        Finally
            acTrans.Dispose()
            acDocLock.Dispose()
        End Try

    End Sub
    ''' <summary>
    ''' In one transaction, sets every model-space entity to color index 7; through
    ''' ChangeBlockEnityColorToMonoChrome the same goes for the attributes and nested entities of
    ''' block references. It then turns off the PORT_SYM layer.
    ''' </summary>
    Private Sub ChangeSymbolToNonColor(ByVal CurrentDocs As Document)
        Dim acDocLock As DocumentLock = CurrentDocs.LockDocument()
        Dim transaction As Transaction = CurrentDocs.Database.TransactionManager.StartTransaction()
        Dim acEnt As Entity
        Try
            Dim blkTbl As BlockTable = transaction.GetObject(CurrentDocs.Database.BlockTableId, OpenMode.ForRead)
            Dim acBlkTblRecEnumerator As BlockTableRecordEnumerator = CType(transaction.GetObject(blkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite), BlockTableRecord).GetEnumerator
            While acBlkTblRecEnumerator.MoveNext
                acEnt = transaction.GetObject(acBlkTblRecEnumerator.Current, OpenMode.ForWrite)
                acEnt.Color = Autodesk.AutoCAD.Colors.Color.FromColorIndex(ColorMethod.None, 7)

                If TypeOf acEnt Is BlockReference Then
                    ChangeBlockEnityColorToMonoChrome(transaction, acEnt)
                End If
            End While
            ' acEnt is the last entity enumerated. On an empty model space it is still Nothing
            ' here, and the resulting exception aborts the whole transaction, the layer change
            ' included.
            acEnt.Dispose()
            Dim layerTable As LayerTable = transaction.GetObject(CurrentDocs.Database.LayerTableId, OpenMode.ForRead)
            Using LayerTableEnumerator = CType(layerTable, LayerTable).GetEnumerator
                Dim LayerTableRecord As LayerTableRecord
                Do While LayerTableEnumerator.MoveNext
                    Dim entLayerId As ObjectId = LayerTableEnumerator.Current
                    LayerTableRecord = transaction.GetObject(entLayerId, OpenMode.ForRead)

                    If LayerTableRecord.Name = "PORT_SYM" Then
                        LayerTableRecord.UpgradeOpen()
                        LayerTableRecord.IsOff = True
                        LayerTableRecord.DowngradeOpen()
                    End If
                    LayerTableRecord.Dispose()
                Loop
            End Using
            transaction.Commit()

        Catch
            ' Any failure rolls back both the color changes and the layer change.
            transaction.Abort()
        Finally
            transaction.Dispose()
            acDocLock.Dispose()
        End Try

    End Sub
    ''' <summary>
    ''' Recolors the reference, its attributes and every entity of its block definition, recursing
    ''' into nested references. Changing the definition affects every reference to it in the
    ''' drawing, and a definition reached twice is simply recolored again.
    ''' </summary>
    Private Sub ChangeBlockEnityColorToMonoChrome(acTrans As Autodesk.AutoCAD.DatabaseServices.Transaction, Blkref As BlockReference)
        Blkref.Color = Autodesk.AutoCAD.Colors.Color.FromColorIndex(ColorMethod.None, 7)
        Dim attCol As AttributeCollection = Blkref.AttributeCollection
        For cnt = 0 To attCol.Count - 1
            Dim attRef As AttributeReference = acTrans.GetObject(attCol(cnt), OpenMode.ForWrite)
            attRef.Color = Autodesk.AutoCAD.Colors.Color.FromColorIndex(ColorMethod.None, 7)
            attRef.DowngradeOpen()
            attRef.Dispose()
        Next
        Dim blkTblRec As BlockTableRecord = acTrans.GetObject(Blkref.BlockTableRecord, OpenMode.ForWrite)
        Dim blkTblRecEnum As BlockTableRecordEnumerator = blkTblRec.GetEnumerator
        Do While blkTblRecEnum.MoveNext
            Dim ent As Entity = acTrans.GetObject(blkTblRecEnum.Current, OpenMode.ForWrite)
            ent.Color = Autodesk.AutoCAD.Colors.Color.FromColorIndex(ColorMethod.None, 7)
            If TypeOf ent Is BlockReference Then
                ChangeBlockEnityColorToMonoChrome(acTrans, ent)
            End If
            ent.DowngradeOpen()
            ent.Dispose()
        Loop

        blkTblRec.DowngradeOpen()
        blkTblRec.Dispose()
    End Sub


    ''' <summary>
    ''' Crops the image to the box that PublicModule.GetNonWhitePixel gives for each side. For
    ''' example, left 10, top 5, right 50 and bottom 30 give a 40 by 25 crop at (10,5). If the
    ''' rectangle is invalid, Clone throws and the uncropped copy is returned.
    ''' </summary>
    Private Function RemoveWhiteSpaceFromImage(myImage As System.Drawing.Image) As System.Drawing.Bitmap
        Dim b As New System.Drawing.Bitmap(myImage)

        Dim bottom As Integer = PublicModule.GetNonWhitePixel(b, 3)
        Dim left As Integer = PublicModule.GetNonWhitePixel(b, 2)
        Dim top As Integer = PublicModule.GetNonWhitePixel(b, 1)
        Dim right As Integer = PublicModule.GetNonWhitePixel(b, 4)

        Try
            Dim cropRect As New Rectangle(left, top, right - left, bottom - top)
            Return b.Clone(cropRect, b.PixelFormat)
        Catch
            Return b
        End Try
    End Function

    ''' <summary>
    ''' Passes the close on to EditFormClosed subscribers and clears the shared instance reference.
    ''' </summary>
    Private Sub FModifyMaster_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        RemoveHandler oDocsManager.DocumentCreated, AddressOf oDocsManager_DocumentToBeActivated
        RemoveHandler oDocsManager.DocumentDestroyed, AddressOf oDocsManager_DocumentToBeDestroyed
        RemoveHandler oDocsManager.DocumentBecameCurrent, AddressOf oDocsManager_BecameCurrent
        RemoveHandler oDocsManager.DocumentToBeActivated, AddressOf oDocsManager_DocumentToBeActivated
        RaiseEvent EditFormClosed(sender, e)
        myInstance = Nothing

    End Sub
    ''' <summary>
    ''' Closes the active drawing without saving. If a command is running, it cancels the command
    ''' and queues CLOSE instead.
    ''' </summary>
    Private Sub DiscardChanges()
        oActiveDocument = BaseDoc
        If Not oActiveDocument Is Nothing Then
            If oActiveDocument.CommandInProgress = "" Then
                oActiveDocument.CloseAndDiscard()
            Else
                oActiveDocument.SendStringToExecute(Chr(3) & Chr(3), True, False, False)
                oActiveDocument.SendStringToExecute("_Close ", True, False, False)
            End If

        End If
    End Sub
    ''' <summary>
    ''' Cancel leaves the drawing open and keeps the edit session marked open, whereas OK ends it.
    ''' </summary>
    Private Sub CmdCancel_Click(sender As Object, e As EventArgs) Handles Btn_DiscardChanges.Click
        ManageSymbol.IsOpenForEdit = True
        ReleasesMemory()
        Me.Close()
    End Sub


    ''' <summary>
    ''' Waits for pending finalizers, then forces a collection; any failure is ignored.
    ''' </summary>
    Private Sub ReleasesMemory()
        Try
            GC.WaitForPendingFinalizers()
            GC.Collect()
        Catch ex As Exception
        End Try
    End Sub

    Private Sub SaveForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
    End Sub

End Class

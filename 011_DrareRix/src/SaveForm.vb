Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports VestLocalization
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Colors
Imports System.Windows.Forms
Imports System.Data
Imports System.IO

''' <summary>
''' Confirms how an edited symbol drawing is left: it either saves it and rebuilds its preview
''' image, or closes it without saving. The form follows AutoCAD's active document through
''' DocumentCollection events, so oActiveDocument always points at the drawing the helpers lock and
''' change. On OK in save mode, the "ManageLibrary" xrecord is removed, solenoid texts are checked
''' or erased, and the drawing is saved and closed. The drawing is then reopened so a monochrome,
''' cropped preview can be captured, and the library's modified date is updated. Each database
''' helper takes its own document lock and transaction, so the helpers can run one after another on
''' the same drawing.
''' </summary>
Public Class SaveForm
    ''' <summary>
    ''' Shared flag set to True just before SaveChanges starts and set back to False only at the end
    ''' of SaveImageAfterEdit.
    ''' </summary>
    Public Shared CurrentlyProcessing As Boolean = False
    ''' <summary>
    ''' Target of every lock and transaction in this class. It starts as the drawing passed in, is
    ''' replaced by the document events, set back to the drawing passed in (BaseDoc) by save and
    ''' discard, and is replaced again by the drawing that SaveImageAfterEdit opens.
    ''' </summary>
    Dim oActiveDocument As Document
    Dim oDocsManager As DocumentCollection
    ''' <summary>
    ''' Screen position from the previous MouseMove, used as the baseline for dragging the form.
    ''' </summary>
    Dim Pos As Point
    Private Shared resManager As ResManager
    Dim PressedESC As Boolean = False
    Dim PressedESCANDCancel As Boolean = False
    ''' <summary>
    ''' Cleared in FormClosed, so it is Nothing once the dialog has closed.
    ''' </summary>
    Friend Shared myInstance As SaveForm
    Private ClosedFrmGUI As Boolean
    Private libMenuData As TalvaBex.SymbolLibraryData
    Dim BaseDoc As Document
    Dim SelectedDrawing As String = ""
    ''' <summary>
    ''' Set from the constructor argument; it decides whether OK follows the save path or the
    ''' discard path.
    ''' </summary>
    Dim isOpenedForSave As Boolean
    ''' <summary>
    ''' Raised from FormClosed with the form's own sender and close arguments.
    ''' </summary>
    Public Event EditFormClose As EditFormCloseEventHandler
    Delegate Sub EditFormCloseEventHandler(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs)

    Public Sub New(ByVal oDoc As Document, ByVal OpenedForSave As Boolean)
        InitializeComponent()
        resManager = New ResManager
        resManager.UpdateFromResourceFile(Me.Controls, Me.Text)
        isOpenedForSave = OpenedForSave
        ' These texts are set after UpdateFromResourceFile, so they take precedence over whatever
        ' that call put on the labels.
        LblClickCancel.Text = "- " & resManager.GetString("ToCancelTheCommandClickCancel")
        If OpenedForSave = False Then
            Me.Text = resManager.GetString("DiscardChanges")
            LblClickOK.Text = "- " & resManager.GetString("ToDiscardChangesClickOK")
            LblSaveChanges.Text = "- " & resManager.GetString("AllChangesWillBeDiscarded")
        Else
            Me.Text = resManager.GetString("SaveChanges")
            LblClickOK.Text = "- " & resManager.GetString("ToSaveChangesClickOK")
            LblSaveChanges.Text = "- " & resManager.GetString("MasterSymbolWillGetEditedAndTheChangesAreIrreversible")
        End If
        oActiveDocument = oDoc
        BaseDoc = oDoc
        oDocsManager = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager
        ' DocumentCreated and DocumentToBeActivated share one handler, so a newly opened drawing,
        ' such as the one SaveImageAfterEdit opens, becomes oActiveDocument at once.
        AddHandler oDocsManager.DocumentCreated, AddressOf oDocsManager_DocumentToBeActivated
        ' Any destroyed document closes this form. SaveChanges detaches this handler while it
        ' closes the edited drawing itself.
        AddHandler oDocsManager.DocumentDestroyed, AddressOf oDocsManager_DocumentToBeDestroyed
        AddHandler oDocsManager.DocumentBecameCurrent, AddressOf oDocsManager_BecameCurrent
        AddHandler oDocsManager.DocumentToBeActivated, AddressOf oDocsManager_DocumentToBeActivated
    End Sub

    ''' <summary>
    ''' Keeps oActiveDocument on whichever document became current. Events with no document are
    ''' ignored and any exception is swallowed.
    ''' </summary>
    Private Sub oDocsManager_BecameCurrent(ByVal sender As Object, ByVal e As Autodesk.AutoCAD.ApplicationServices.DocumentCollectionEventArgs)
        Try
            If Not e.Document Is Nothing Then
                oActiveDocument = e.Document
            End If
        Catch ex As Exception
        End Try
    End Sub


    ''' <summary>
    ''' Fires for every destroyed document, not only the edited one.
    ''' </summary>
    Private Sub oDocsManager_DocumentToBeDestroyed(ByVal sender As Object, ByVal e As Autodesk.AutoCAD.ApplicationServices.DocumentDestroyedEventArgs)
        Me.Close()
    End Sub

    Private Sub oDocsManager_DocumentToBeActivated(ByVal sender As Object, ByVal e As Autodesk.AutoCAD.ApplicationServices.DocumentCollectionEventArgs)
        Try
            If Not e.Document Is Nothing Then
                oActiveDocument = e.Document
            End If
        Catch
        End Try
    End Sub


    ''' <summary>
    ''' Handles the form's own MouseMove. With the left button held, the form moves by the pointer's
    ''' delta: a move from (100,100) to (105,98) shifts the form by (5,-2).
    ''' </summary>
    Private Sub Panel1_MouseMove(sender As Object, e As MouseEventArgs) Handles Me.MouseMove
        If e.Button = MouseButtons.Left Then
            Me.Location += MousePosition - Pos
        End If
        Pos = MousePosition
    End Sub

    ''' <summary>
    ''' Writes an xrecord named "ManageLibrary", holding one "Subsystems" control-string value, into
    ''' the extension dictionary of the drawing's named objects dictionary. The record is
    ''' overwritten if it exists and created otherwise. Any failure aborts the whole transaction.
    ''' </summary>
    Private Sub AddExtensionData(oActiveDocument As Document)
        Dim xRecordText As String = "ManageLibrary"
        Dim rbChain As ResultBuffer = Nothing
        Dim acLckDoc As DocumentLock
        acLckDoc = oActiveDocument.LockDocument
        Dim acTrans As Transaction = oActiveDocument.TransactionManager.StartTransaction()
        Dim acBlkTblRec As BlockTableRecord
        Try
            Dim acDBObj As DBObject = acTrans.GetObject(oActiveDocument.Database.NamedObjectsDictionaryId, OpenMode.ForRead)
            ' The dictionary is opened for read, so it must be upgraded before an extension
            ' dictionary can be created on it.
            If acDBObj.ExtensionDictionary.IsNull Then
                acDBObj.UpgradeOpen()
                acDBObj.CreateExtensionDictionary()
                acDBObj.DowngradeOpen()
            End If
            Dim acDBDict As DBDictionary = acTrans.GetObject(acDBObj.ExtensionDictionary, OpenMode.ForRead)
            Dim acXRec As Xrecord
            Dim acRbk As New ResultBuffer
            acRbk.Add(New TypedValue(DxfCode.ExtendedDataControlString, "Subsystems"))
            Try
                ' GetAt throws when the key is absent, so the Catch block below is the create path
                ' rather than error handling.
                Dim xrecId As ObjectId = acDBDict.GetAt(xRecordText)
                acXRec = acTrans.GetObject(xrecId, OpenMode.ForRead)
                acXRec.UpgradeOpen()
                acXRec.Data = acRbk
                acXRec.DowngradeOpen()
                acXRec.Dispose()
            Catch ex As Exception
                ' The new xrecord is added with SetAt and then registered with the transaction, so
                ' the commit owns and persists it.
                acXRec = New Xrecord
                acXRec.Data = acRbk
                acDBDict.UpgradeOpen()
                acDBDict.SetAt(xRecordText, acXRec)
                acDBDict.DowngradeOpen()
                acTrans.AddNewlyCreatedDBObject(acXRec, True)
                acXRec.Dispose()
            End Try
            acTrans.Commit()
        Catch ex As Exception
            acTrans.Abort()

        Finally
            acTrans.Dispose()
            acLckDoc.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' The form is hidden before the drawing work so it does not sit over the drawing. The
    ''' extension record is removed in both modes. In save mode, a Cancel at the solenoid prompt
    ''' turns the save into a discard. IsOpenForEdit ends False on every path through this handler.
    ''' </summary>
    Private Sub Btn_SaveChanges_Click(sender As Object, e As EventArgs) Handles Btn_SaveChanges.Click
        Me.Hide()
        DeleteExtensionData()
        If isOpenedForSave = True Then

            ' SelectEntities returns Nothing when SelectAll fails, for example on an empty
            ' drawing. The For Each in IsSolenoidDBTextExists then throws inside its Try, the
            ' transaction aborts, and False is returned, so saving goes ahead.
            Dim arrSelectEntites As ObjectId() = SelectEntities()
            Dim IsSolenoidExists As Boolean = IsSolenoidDBTextExists(arrSelectEntites)
            If IsSolenoidExists = False Then
                CurrentlyProcessing = True
                SaveChanges()
            Else
                DiscardChanges()
            End If
        Else
            DiscardChanges()
        End If

        ManageSubSystem.IsOpenForEdit = False
        Me.Close()
    End Sub

    ''' <summary>
    ''' Scans the XData values of every DBText and stops at the first value whose text contains
    ''' SOLENOID or FUNCTION in any letter case. The user is warned once per call. After OK, every
    ''' matching text is erased; after Cancel, nothing is erased and True is returned. With no
    ''' match, the result stays at its default of False.
    ''' </summary>
    Private Function IsSolenoidDBTextExists(ByVal SelectEntites() As ObjectId) As Boolean
        Dim acTrans As Transaction = oActiveDocument.Database.TransactionManager.StartTransaction
        Dim acDocLock As DocumentLock = oActiveDocument.LockDocument
        Dim SoleniodDialogCount As Integer = 0
        Dim UserResponse As Integer
        Dim IsDeleteYes As Boolean = False
        Try
            For Each objId As ObjectId In SelectEntites


                Dim objent As Entity = acTrans.GetObject(objId, OpenMode.ForWrite)

                If TypeOf objent Is DBText Then
                    Dim objtext As DBText = objent
                    Dim resData As ResultBuffer = objtext.XData

                    If Not resData Is Nothing Then
                        Dim resEnumerator As ResultBufferEnumerator = resData.GetEnumerator()

                        While resEnumerator.MoveNext()
                            Dim currenValues As TypedValue = resEnumerator.Current()
                            ' ToUpper makes the match case-insensitive, so "Solenoid_1" and
                            ' "function" both match.
                            If currenValues.Value.ToString.ToUpper.Contains("SOLENOID") Or currenValues.Value.ToString.ToUpper.Contains("FUNCTION") Then
                                If SoleniodDialogCount = 0 Then
                                    UserResponse = MessageBox.Show(resManager.GetString("SolenoidCanOnlyBeAddedToAComponent") & vbCrLf &
                                                                   resManager.GetString("ClickOKToContinueTheCommandSolenoidIDWillNotBeAdded") & vbCrLf & resManager.GetString("ClickCancelToCancelTheCommand"), resManager.GetString("ManageSubsystems"), MessageBoxButtons.OKCancel, MessageBoxIcon.Warning)
                                    SoleniodDialogCount = 1
                                End If

                                ' 1 is DialogResult.OK. IsDeleteYes keeps erasing later matches
                                ' without showing the prompt again.
                                If UserResponse = 1 Or IsDeleteYes = True Then
                                    IsDeleteYes = True
                                    objtext.UpgradeOpen()
                                    objtext.Erase()
                                Else
                                    ' The loop keeps running after a Cancel, so the commit still
                                    ' happens. UserResponse stays Cancel, so no later match is
                                    ' erased either.
                                    IsSolenoidDBTextExists = True
                                End If
                                Exit While
                            End If
                        End While
                    End If
                End If
            Next
            ' Erasures persist only if the whole loop finishes. An exception aborts the
            ' transaction and restores any texts already erased.
            acTrans.Commit()
        Catch ex As Exception
            acTrans.Abort()
        Finally
            acTrans.Dispose()
            acDocLock.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Used to save the Block changes in the dwg file and updating it in Library.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub SaveChanges()
        ' Detached so that closing the edited drawing below does not close this form partway
        ' through. It is attached again at the end only if a document is still active.
        RemoveHandler oDocsManager.DocumentDestroyed, AddressOf oDocsManager_DocumentToBeDestroyed
        oActiveDocument = BaseDoc
        If Not oActiveDocument Is Nothing Then
            ' With no command running, the drawing is saved under ManageSubSystem.mvrDrawingName
            ' and closed directly. Otherwise it is saved there at once, so the preview below reads
            ' the edit, and two Chr(3) characters and _CLOSE are queued through
            ' SendStringToExecute, which AutoCAD runs later rather than inside this call.
            If oActiveDocument.CommandInProgress = "" Then
                DocumentExtension.CloseAndSave(oActiveDocument, ManageSubSystem.mvrDrawingName)
            Else
                Using oActiveDocument.LockDocument()
                    oActiveDocument.Database.SaveAs(ManageSubSystem.mvrDrawingName, DwgVersion.Current)
                End Using
                oActiveDocument.SendStringToExecute(Chr(3) & Chr(3), True, False, False)
                oActiveDocument.SendStringToExecute("_CLOSE ", True, False, False)
            End If
        End If
        ' Preview failures are swallowed so the library date below is still updated.
        Try
            SaveImageAfterEdit()
        Catch ex As Exception

            Exit Try
        End Try
        Try
            Dim hgd As New TalvaBex.HyDrawGenData
            ' Rows(0) needs at least one row for the library. With none, the exception is caught
            ' and the modified date is simply not updated.
            Dim dtLibraryDetail As DataTable = hgd.GetLibraryDetail(ManageSubSystem.LibraryID)
            hgd.Dispose()
            hgd = Nothing
            Dim utility As New HyDrawCAD2024_Utility.CUtility
            ' The library file path is built as SubSystemDataPath & "\MenuData\" & DataBaseName.
            Dim strFullDataBasePath As String = utility.SubSystemDataPath & "\MenuData\" & dtLibraryDetail.Rows(0).Item("DataBaseName")
            utility = Nothing
            Dim libData As New TalvaBex.SymbolLibraryData(strFullDataBasePath)
            libData.UpdateDateModified(ManageSubSystem.StrSymbolName, True)
            libData.Dispose()
            libData = Nothing
        Catch ex As Exception
        End Try
        ClosedFrmGUI = True
        ' Whatever drawing remains active is minimized and made current, and the destroy handler
        ' is attached again.
        If Not oDocsManager.MdiActiveDocument Is Nothing Then
            oActiveDocument = oDocsManager.MdiActiveDocument
            oActiveDocument.Window.WindowState = Autodesk.AutoCAD.Windows.Window.State.Minimized
            oDocsManager.CurrentDocument = oActiveDocument
            AddHandler oDocsManager.DocumentDestroyed, AddressOf oDocsManager_DocumentToBeDestroyed
        End If
    End Sub
    ''' <summary>
    ''' Reverses AddExtensionData by erasing the "ManageLibrary" xrecord and removing its dictionary
    ''' entry. A missing key is ignored by the inner Catch. A missing extension dictionary makes the
    ''' outer GetObject throw, so the transaction aborts and nothing changes.
    ''' </summary>
    Private Sub DeleteExtensionData()
        Dim xRecordText As String = "ManageLibrary"
        Dim rbChain As ResultBuffer = Nothing
        Dim acLckDoc As DocumentLock
        acLckDoc = oActiveDocument.LockDocument
        Dim acTrans As Transaction = oActiveDocument.TransactionManager.StartTransaction
        Dim acBlkTblRec As BlockTableRecord

        Try
            Dim acDBObj As DBObject = acTrans.GetObject(oActiveDocument.Database.NamedObjectsDictionaryId, OpenMode.ForRead)
            Dim acDBDict As DBDictionary = acTrans.GetObject(acDBObj.ExtensionDictionary, OpenMode.ForRead)
            Dim acXRec As Xrecord
            Dim acRbk As New ResultBuffer

            Try
                Dim xrecId As ObjectId = acDBDict.GetAt(xRecordText)
                acXRec = acTrans.GetObject(xrecId, OpenMode.ForRead)
                acXRec.UpgradeOpen()
                acXRec.Erase()
                acXRec.Dispose()

                acDBDict.UpgradeOpen()
                acDBDict.Remove(xrecId)
                acDBDict.DowngradeOpen()
            Catch
            End Try

            acTrans.Commit()
        Catch
            acTrans.Abort()
        Finally
            acTrans.Dispose()
            acLckDoc.Dispose()
        End Try

    End Sub

    Private Sub ScaleToPreviousSize(ByVal selectedIds As ObjectId())
        If selectedIds.Length > 0 Then

            If Not ManageSubSystem.Scalefactor = 1 Then


                Dim acTrans As Transaction
                acTrans = oActiveDocument.Database.TransactionManager.StartTransaction
                Dim acDocLock As DocumentLock = oActiveDocument.LockDocument()
                Dim settings As HyDrawCAD2024_Utility.Settings
                Try


                    Dim ConvFact As Double

                    ConvFact = Math.Round((25.4), 6)

                    Dim Scalefactor As Matrix3d = Matrix3d.Scaling(ConvFact, New Point3d(0, 0, 0))
                    For Each ObjectId As ObjectId In selectedIds

                        Dim BlkEntity As Entity = acTrans.GetObject(ObjectId, OpenMode.ForWrite)
                        BlkEntity.TransformBy(Scalefactor)
                        BlkEntity.DowngradeOpen()
                        BlkEntity.Dispose()
                    Next
                    acTrans.Commit()
                Catch ex As Exception
                    acTrans.Abort()
                Finally
                    acTrans.Dispose()
                    acDocLock.Dispose()
                End Try
                settings = HyDrawCAD2024_Utility.CUtility.ReadData(oActiveDocument)
                settings.DrawingUnit = HyDrawCAD2024_Utility.Settings.EnumUnitType.eMillimeter

            End If
        End If
    End Sub
    ''' <summary>
    ''' Selects every entity in the drawing. It returns Nothing when the status is not OK, for
    ''' example when the drawing has nothing to select.
    ''' </summary>
    Private Function SelectEntities() As ObjectId()
        Dim ed As Editor = oActiveDocument.Editor
        Dim Res As PromptSelectionResult = ed.SelectAll()

        If Res.Status = PromptStatus.OK Then
            Dim SSet As SelectionSet = Res.Value
            Return Res.Value.GetObjectIds()
        End If
    End Function


    ''' <summary>
    ''' Walks the XData of a DBText. Each 1001 group code starts one application's data, so
    ''' application names are the values checked here. A name containing "ID" or "Function"
    ''' (case-sensitive) that also has XData returned by GetXDataForApplication marks the text as a
    ''' solenoid text.
    ''' </summary>
    Private Function IsSolenoidTextEntity(ByVal blkEntity As DBText) As Boolean

        If Not (blkEntity.XData Is Nothing) Then
            Dim resData As ResultBuffer = blkEntity.XData
            Dim resEnumerator As ResultBufferEnumerator = resData.GetEnumerator()

            While resEnumerator.MoveNext()
                Dim currenValues As TypedValue = resEnumerator.Current()

                If currenValues.TypeCode = 1001 Then

                    If currenValues.Value.ToString.Contains("ID") Then
                        Dim rb As ResultBuffer = blkEntity.GetXDataForApplication(currenValues.Value.ToString)

                        If Not (rb Is Nothing) Then

                            Return True
                        End If
                    End If

                    If currenValues.Value.ToString.Contains("Function") Then
                        Dim rb1 As ResultBuffer = blkEntity.GetXDataForApplication(currenValues.Value.ToString)

                        If Not (rb1 Is Nothing) Then

                            Return True
                        End If
                    End If
                End If

            End While
        End If


        Return False
    End Function
    ''' <summary>
    ''' Reopens the saved symbol drawing only to render its preview. Port label heights are set,
    ''' attribute definitions and solenoid texts are erased, and the extents of the remaining
    ''' visible entities are measured. Everything is then recoloured to index 7 and captured on a
    ''' white background with LINESMOOTHING off. The drawing is closed with CloseAndDiscard, so none
    ''' of these changes reach the file.
    ''' </summary>
    Private Sub SaveImageAfterEdit()

        ' Replace changes every "gif" in the path, so a path such as "sym\a.gif" becomes
        ' "sym\a.dwg".
        Dim NewFileName As String = ManageSubSystem.strGifFilename.Replace("gif", "dwg")

        ' Opening the drawing raises DocumentCreated, which also points oActiveDocument at it.
        oActiveDocument = DocumentCollectionExtension.Open(oDocsManager, NewFileName)
        ChangePortName(oActiveDocument)

        AddExtensionData(oActiveDocument)
        ' Index 0 holds X and index 1 holds Y. If no visible entity is found, all four stay 0 and
        ' the image falls back to the minimum size.
        Dim min(1) As Double, max(1) As Double
        Dim acTrans As Transaction = oActiveDocument.Database.TransactionManager.StartTransaction()

        Dim acDocLock As DocumentLock = oActiveDocument.LockDocument()

        Dim acBlkTbl As BlockTable = acTrans.GetObject(oActiveDocument.Database.BlockTableId,
                                                OpenMode.ForRead)
        Dim acBlkTblRec As BlockTableRecord = acTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace),
                                                OpenMode.ForWrite)
        Dim acBlkTblRecEnum As BlockTableRecordEnumerator = acBlkTblRec.GetEnumerator
        Dim newWidth As UInteger, newHeight As UInteger, oldBackground As UInteger
        Try

            Dim First As Boolean = True
            While acBlkTblRecEnum.MoveNext
                Dim acEntity As Entity = acTrans.GetObject(acBlkTblRecEnum.Current, OpenMode.ForRead)
                ' Erased entities are skipped for extents, so they neither appear in the capture
                ' nor widen the crop.
                If TypeOf acEntity Is AttributeDefinition Then
                    acEntity.UpgradeOpen()
                    acEntity.Erase()
                ElseIf TypeOf acEntity Is DBText Then
                    If IsSolenoidTextEntity(acEntity) = True Then
                        acEntity.UpgradeOpen()
                        acEntity.Erase()
                    End If

                Else
                    ' Builds the union of the extents of visible entities. The first entity seeds
                    ' the bounds and later ones only widen them.
                    If acEntity.Visible = True Then
                        Dim tmpExtents As Extents3d

                        tmpExtents = acEntity.GeometricExtents
                        If First = True Then
                            min(0) = tmpExtents.MinPoint.X
                            min(1) = tmpExtents.MinPoint.Y
                            max(0) = tmpExtents.MaxPoint.X
                            max(1) = tmpExtents.MaxPoint.Y
                            First = False
                        Else
                            If tmpExtents.MinPoint.X <= min(0) Then min(0) = tmpExtents.MinPoint.X
                            If tmpExtents.MinPoint.Y <= min(1) Then min(1) = tmpExtents.MinPoint.Y
                            If tmpExtents.MaxPoint.X >= max(0) Then max(0) = tmpExtents.MaxPoint.X
                            If tmpExtents.MaxPoint.Y >= max(1) Then max(1) = tmpExtents.MaxPoint.Y
                        End If

                    End If
                End If
            End While

            acTrans.Commit()
        Catch ex As Exception
            acTrans.Abort()
        Finally
            acDocLock.Dispose()
            acTrans.Dispose()
        End Try
        ' Recolouring runs in its own transaction after the erasures above are committed.
        ChangeSymbolToNonColor(oActiveDocument)
        oActiveDocument.Editor.Regen()

        ' Both sizes are UInteger, so each assignment rounds. For extents of 100 x 30: 390 x 117
        ' after the 3.9 factor, then the width is capped at 256 and the height becomes
        ' 117*256/390, about 77. For 20 x 5: 78 x 20, then clamped to 116 x 40.
        newWidth = Math.Abs(max(0) - min(0))
        newHeight = Math.Abs(max(1) - min(1))
        newWidth = (newWidth * 3.9)
        newHeight = (newHeight * 3.9)
        ' Only the width decides the scaling. Raising a narrow width to 116 leaves the height
        ' unchanged.
        If (newWidth > 256) Then
            newHeight = (newHeight * 256 / newWidth)
            newWidth = 256

        ElseIf (newWidth < 116) Then
            newWidth = 116
        End If

        If newHeight < 40 Then
            newHeight = 40
        End If


        Try


            ' The background colour is saved so it can be restored after the capture. Failures on
            ' either side are ignored.
            oldBackground = Autodesk.AutoCAD.ApplicationServices.Application.Preferences.Display.GraphicsWinModelBackgrndColor
            Autodesk.AutoCAD.ApplicationServices.Application.Preferences.Display.GraphicsWinModelBackgrndColor = Convert.ToUInt32(System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.White))
        Catch
        End Try


        ' LINESMOOTHING is set to 0 only for the capture, then restored to the value read here.
        Dim smoothingsysvar = Autodesk.AutoCAD.ApplicationServices.Core.Application.GetSystemVariable("LINESMOOTHING")
        Autodesk.AutoCAD.ApplicationServices.Core.Application.SetSystemVariable("LINESMOOTHING", 0)

        ManageSubSystem.CaptureImage(CInt(newWidth), CInt(newHeight))
        Autodesk.AutoCAD.ApplicationServices.Core.Application.SetSystemVariable("LINESMOOTHING", smoothingsysvar)
        Try

            Autodesk.AutoCAD.ApplicationServices.Application.Preferences.Display.GraphicsWinModelBackgrndColor = oldBackground
        Catch
        End Try
        ' Discarding the drawing drops the preview-only erasures and colour changes.
        ' CurrentlyProcessing is cleared only when this line is reached.
        DocumentExtension.CloseAndDiscard(oActiveDocument)
        CurrentlyProcessing = False


    End Sub


    ''' <summary>
    ''' In model space, every block reference named PORT (any letter case) has each PORT_NAME
    ''' attribute (exact case) set to height 2.
    ''' </summary>
    Private Sub ChangePortName(acTemp As Document)
        Dim LckDoc As DocumentLock = acTemp.LockDocument
        Dim acTrans As Transaction = acTemp.Database.TransactionManager.StartTransaction
        Try

            Dim acBlkTbl As BlockTable = acTrans.GetObject(acTemp.Database.BlockTableId, OpenMode.ForRead)
            Dim acBlkTblrec As BlockTableRecord = acTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForRead)

            Dim acBlktbRecEnum As BlockTableRecordEnumerator = acBlkTblrec.GetEnumerator
            While acBlktbRecEnum.MoveNext

                Dim acEntity As DBObject = acTrans.GetObject(acBlktbRecEnum.Current, OpenMode.ForRead)
                If TypeOf acEntity Is BlockReference Then

                    Dim blref As BlockReference = acEntity
                    If blref.Name.ToUpper = "PORT" Then
                        Dim attcol As AttributeCollection = blref.AttributeCollection
                        For i As Integer = 0 To attcol.Count - 1

                            Dim attref As AttributeReference = acTrans.GetObject(attcol.Item(i), OpenMode.ForRead)
                            If attref.Tag = "PORT_NAME" Then

                                attref.UpgradeOpen()
                                attref.Height = 2

                            End If
                        Next
                    End If
                End If
            End While
            acTrans.Commit()

        Catch ex As Exception

            acTrans.Abort()

        Finally
            LckDoc.Dispose()
            acTrans.Dispose()

        End Try

    End Sub

    Private Sub ChangeSolinoidLayer(ByVal acTempDoc As Document)
        Dim acTrans As Transaction = acTempDoc.Database.TransactionManager.StartTransaction
        Dim acLckDoc As DocumentLock = acTempDoc.LockDocument
        Try


            Dim LayerName As Boolean = False


            Dim acLyrTbl As LayerTable = acTrans.GetObject(acTempDoc.Database.LayerTableId, OpenMode.ForRead)

            For Each acObjId As ObjectId In acLyrTbl
                Dim acLyrTblRec As LayerTableRecord = acTrans.GetObject(acObjId, OpenMode.ForRead)
                If acLyrTblRec.Name = "ISO_TEX_DES_EU" Or acLyrTblRec.Name = "ISO_TEX_DES_US" Then
                    LayerName = True

                    acLyrTblRec.UpgradeOpen()
                    acLyrTblRec.IsOff = True
                    acLyrTblRec.DowngradeOpen()

                    Exit For
                End If
            Next

            acTrans.Commit()
        Catch ex As Exception
            acTrans.Abort()
        Finally
            acTrans.Dispose()
            acLckDoc.Dispose()

        End Try


    End Sub

    ''' <summary>
    ''' Sets every model space entity to colour index 7 with ColorMethod.None, recursing into block
    ''' definitions, and turns the PORT_SYM layer off. The lock is released inside the Using block,
    ''' before the transaction is disposed.
    ''' </summary>
    Private Sub ChangeSymbolToNonColor(ByVal CurrentDocs As Document)
        Dim ACDoclock As DocumentLock = CurrentDocs.LockDocument
        Using demTrans As Transaction = CurrentDocs.Database.TransactionManager.StartTransaction


            Dim acDBObj As BlockTable = demTrans.GetObject(CurrentDocs.Database.BlockTableId, OpenMode.ForRead)
            Dim acBlkTblRec As BlockTableRecord = demTrans.GetObject(acDBObj(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
            Dim acBlckTblrecEmn As BlockTableRecordEnumerator = acBlkTblRec.GetEnumerator
            Dim accEntity As Entity = Nothing
            While acBlckTblrecEmn.MoveNext
                accEntity = demTrans.GetObject(acBlckTblrecEmn.Current, OpenMode.ForWrite)
                accEntity.Color = Autodesk.AutoCAD.Colors.Color.FromColorIndex(ColorMethod.None, 7)
                ' Block references also need their definitions recoloured, because the nested
                ' entities keep their own colours.
                If TypeOf accEntity Is Autodesk.AutoCAD.DatabaseServices.BlockReference Then
                    ChangeBlockEnityColorToMonoChrome(demTrans, accEntity)

                End If

            End While
            accEntity.Dispose()
            Dim acLyrTbl As LayerTable = demTrans.GetObject(CurrentDocs.Database.LayerTableId, OpenMode.ForRead)
            For Each acObjId As ObjectId In acLyrTbl
                Dim acLyrTblRec As LayerTableRecord = demTrans.GetObject(acObjId, OpenMode.ForRead)
                If acLyrTblRec.Name = "PORT_SYM" Then

                    acLyrTblRec.UpgradeOpen()
                    acLyrTblRec.IsOff = True
                    acLyrTblRec.DowngradeOpen()


                End If
                acLyrTblRec.Dispose()
            Next
            demTrans.Commit()
            ACDoclock.Dispose()
        End Using
    End Sub

    ''' <summary>
    ''' Recolours the reference, its attribute references and every entity in its block definition,
    ''' recursing into nested references. Definitions are shared, so every insert of the same block
    ''' changes too, and a definition used several times is visited once per reference.
    ''' </summary>
    Private Sub ChangeBlockEnityColorToMonoChrome(ByVal acTrans As Transaction, ByVal Blkref As BlockReference)

        Blkref.Color = Autodesk.AutoCAD.Colors.Color.FromColorIndex(ColorMethod.None, 7)
        Dim AttScol As AttributeCollection = Blkref.AttributeCollection
        For i As Integer = 0 To AttScol.Count - 1
            Dim acAttRef As AttributeReference = acTrans.GetObject(AttScol(i), OpenMode.ForWrite)
            acAttRef.Color = Autodesk.AutoCAD.Colors.Color.FromColorIndex(ColorMethod.None, 7)
            acAttRef.DowngradeOpen()
            acAttRef.Dispose()
        Next
        Dim acBlkTblRec As BlockTableRecord = acTrans.GetObject(Blkref.BlockTableRecord, OpenMode.ForWrite)
        Dim acBlkTblRecEnm As BlockTableRecordEnumerator = acBlkTblRec.GetEnumerator

        While acBlkTblRecEnm.MoveNext
            Dim acEntity As Entity = acTrans.GetObject(acBlkTblRecEnm.Current, OpenMode.ForWrite)
            acEntity.Color = Autodesk.AutoCAD.Colors.Color.FromColorIndex(ColorMethod.None, 7)
            If TypeOf acEntity Is Autodesk.AutoCAD.DatabaseServices.BlockReference Then
                ChangeBlockEnityColorToMonoChrome(acTrans, acEntity)

            End If
            acEntity.DowngradeOpen()
            acEntity.Dispose()
        End While
        acBlkTblRec.DowngradeOpen()
        acBlkTblRec.Dispose()
    End Sub
    ''' <summary>
    ''' Runs however the form closes (OK, Cancel or a destroyed document): the event is raised
    ''' first, then the shared instance is cleared.
    ''' </summary>
    Private Sub FModifyMaster_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        RaiseEvent EditFormClose(sender, e)
        myInstance = Nothing
    End Sub


    ''' <summary>
    ''' Same close logic as SaveChanges but without saving. Unlike SaveChanges, it leaves the
    ''' DocumentDestroyed handler attached.
    ''' </summary>
    Private Sub DiscardChanges()
        oActiveDocument = BaseDoc
        If Not oActiveDocument Is Nothing Then
            If oActiveDocument.CommandInProgress = "" Then
                DocumentExtension.CloseAndDiscard(oActiveDocument)
            Else
                oActiveDocument.SendStringToExecute(Chr(3) & Chr(3), True, False, False)
                oActiveDocument.SendStringToExecute("_Close ", True, False, False)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Cancel leaves the drawing open and untouched and sets IsOpenForEdit to True before closing
    ''' the form.
    ''' </summary>
    Private Sub CmdCancel_Click(sender As Object, e As EventArgs) Handles Btn_DiscardChanges.Click
        ManageSubSystem.IsOpenForEdit = True
        ReleasesMemory()
        Me.Close()
    End Sub

    ''' <summary>
    ''' Waits for pending finalizers and then forces a collection. Any exception is swallowed.
    ''' </summary>
    Private Sub ReleasesMemory()
        Try
            GC.WaitForPendingFinalizers()
            GC.Collect()
        Catch ex As Exception
        End Try
    End Sub


End Class

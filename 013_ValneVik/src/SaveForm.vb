Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Windows
Imports System.Runtime.InteropServices
Imports Autodesk.AutoCAD.EditorInput
Imports HyDrawCAD2024_Utility.CUtility
Imports System.Threading
Imports System.Windows.Markup
Imports Autodesk.AutoCAD.Geometry
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports VestLocalization

''' <summary>
''' Confirms whether to keep or drop edits to the symbol drawing open for port editing, with the
''' title and label text chosen by the save/discard flag passed to the constructor. On OK the form
''' hides itself and strips the ManageLibrary Xrecord. In save mode it erases tagged texts the user
''' agrees to drop, closes the drawing with a save, reopens it from ManagePort.mvrDrawingName,
''' writes the Xrecord back, recolours it to colour 7 and captures a preview before closing it
''' unsaved. oActiveDocument is the state all steps share: the constructor sets it, the
''' DocumentManager handlers retarget it whenever a document is created, activated or becomes
''' current, and SaveImage points it at the reopened drawing.
''' </summary>
Public Class SaveForm
    ''' <summary>
    ''' Shared across instances: set True just before SaveChanges runs and set back to False only as
    ''' the last step of SaveImage.
    ''' </summary>
    Public Shared CurrentlyProcessing As Boolean = False
    ''' <summary>
    ''' Starts as the constructor's document, and the event handlers overwrite it whenever a
    ''' document is created, activated or made current; save and discard set it back to the
    ''' constructor's document (BaseDoc) first.
    ''' </summary>
    Dim oActiveDocument As Document
    ''' <summary>
    ''' Decides both the dialog wording and whether OK saves or discards.
    ''' </summary>
    Dim isOpenedForSave As Boolean
    Dim oDocsManager As DocumentCollection
    ''' <summary>
    ''' Shared, yet rebuilt by every constructor, so the most recently constructed form's manager
    ''' serves all instances.
    ''' </summary>
    Shared oResManager As ResManager
    Friend Shared myInstance As SaveForm
    Dim ClosedFrmGUI As Boolean
    Dim BaseDoc As Document
    Dim PreviewDoc As Document
    ''' <summary>
    ''' Raised from the FormClosed handler, so it fires however the form closes: OK, Cancel or a
    ''' destroyed document.
    ''' </summary>
    Public Event EditFormClosed()
    ''' <summary>
    ''' Last screen position of the mouse; the MouseMove handler moves the form by the difference
    ''' from it.
    ''' </summary>
    Dim Pos As Point
    ''' <summary>
    ''' Takes the drawing being edited and the save/discard mode, localises the texts, then
    ''' subscribes to four DocumentManager events that keep oActiveDocument current and close the
    ''' form when a document is destroyed.
    ''' </summary>
    Public Sub New(ByVal oDoc As Document, OpenedForSave As Boolean)
        oResManager = New ResManager
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Runs before the mode-specific texts below, so those assignments override whatever the
        ' resource file put on the labels and title.
        oResManager.UpdateFromResourceFile(Me.Controls, Me.Text)
        isOpenedForSave = OpenedForSave
        ' Every label text gets a "- " prefix in front of the localised string.
        LblClickCancel.Text = "- " + oResManager.GetString("ToCancelTheCommandClickCancel")
        If OpenedForSave = False Then
            Me.Text = oResManager.GetString("DiscardChanges")
            LblClickOK.Text = "- " + oResManager.GetString("ToDiscardChangesClickOK")
            LblSaveChanges.Text = "- " + oResManager.GetString("AllChangesWillBeDiscarded")
        Else
            Me.Text = oResManager.GetString("SaveChanges")
            LblClickOK.Text = "- " + oResManager.GetString("ToSaveChangesClickOK")
            LblSaveChanges.Text = "- " + oResManager.GetString("MasterSymbolWillGetEditedAndTheChangesAreIrreversible")
        End If

        ' Add any initialization after the InitializeComponent() call.
        oActiveDocument = oDoc
        BaseDoc = oDoc
        oDocsManager = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager
        ' DocumentCreated shares the activation handler, so a newly created document also becomes
        ' the target.
        AddHandler oDocsManager.DocumentCreated, AddressOf oDocsManager_DocumentToBeActivated
        ' DiscardChanges leaves this handler attached, so closing the drawing on discard can close
        ' the form from here; SaveChanges removes it first.
        AddHandler oDocsManager.DocumentDestroyed, AddressOf oDocsManager_DocumentToBeDestroyed
        AddHandler oDocsManager.DocumentBecameCurrent, AddressOf oDocsManager_BecameCurrent
        AddHandler oDocsManager.DocumentToBeActivated, AddressOf oDocsManager_DocumentToBeActivated
    End Sub

    ''' <summary>
    ''' Ignores events without a document; any exception is swallowed and the previous target kept.
    ''' </summary>
    Private Sub oDocsManager_BecameCurrent(sender As Object, e As DocumentCollectionEventArgs)
        Try
            If Not (e.Document Is Nothing) Then
                oActiveDocument = e.Document

            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Fires for any destroyed document, not only the one being edited.
    ''' </summary>
    Private Sub oDocsManager_DocumentToBeDestroyed(sender As Object, e As DocumentDestroyedEventArgs)
        Me.Close()
    End Sub
    Private Sub oDocsManager_DocumentToBeActivated(ByVal sender As Object, ByVal e As DocumentCollectionEventArgs)
        Try
            If Not (e.Document Is Nothing) Then
                oActiveDocument = e.Document
            End If
        Catch

        End Try
    End Sub
    ''' <summary>
    ''' Bound to the form's own MouseMove. Example: Pos is (100,100) and the mouse moves to (110,95)
    ''' with the left button down, so the form moves by (10,-5). Pos is refreshed on every move,
    ''' pressed or not, so a drag starts from the last hover point.
    ''' </summary>
    Private Sub Panel1_MouseMove(sender As Object, e As MouseEventArgs) Handles Me.MouseMove
        If e.Button = MouseButtons.Left Then
            Me.Location += Control.MousePosition - Pos
        End If
        Pos = Control.MousePosition
    End Sub
    ''' <summary>
    ''' Hides the dialog, then removes the ManageLibrary Xrecord in both modes before the drawing is
    ''' closed. In save mode a True from the text check (user cancelled) sends the flow to
    ''' DiscardChanges, so nothing is saved. ManagePort.IsOpenForEdit is cleared on every path.
    ''' </summary>
    Private Sub Btn_SaveChanges_Click(sender As Object, e As EventArgs) Handles Btn_SaveChanges.Click
        Me.Hide()
        DeleteExtensionData()

        If isOpenedForSave = True Then
            ' SelectAll fails on an empty drawing, so this is Nothing. The For Each in
            ' IsSolenoidDBTextExists then throws inside its Try, the transaction aborts and False
            ' comes back, which leads to a save.
            Dim SelectEntites() As ObjectId = SelectEntities()
            ' True only when matching texts were found and the user chose Cancel in the prompt.
            Dim SolenoidExists As Boolean = IsSolenoidDBTextExists(SelectEntites)
            If SolenoidExists = False Then
                CurrentlyProcessing = True
                SaveChanges()
            Else
                DiscardChanges()
            End If

        Else
            DiscardChanges()
            ' Only the discard mode asks for a collection after closing.
            ReleasesMemory()
        End If
        ManagePort.IsOpenForEdit = False
        Me.Close()
    End Sub
    ''' <summary>
    ''' Removes the destroyed handler first, so closing the drawing does not close this form while
    ''' SaveImage still has to run.
    ''' </summary>
    Public Sub SaveChanges()
        RemoveHandler oDocsManager.DocumentDestroyed, AddressOf oDocsManager_DocumentToBeDestroyed
        oActiveDocument = BaseDoc
        If Not oActiveDocument Is Nothing Then
            ' With no command running, the drawing is saved to ManagePort.mvrDrawingName and
            ' closed at once. Otherwise it is saved there at once, so the preview below reads the
            ' edit, then two Ctrl+C characters cancel the command and _CLOSE is queued;
            ' SendStringToExecute is asynchronous, so that close has not happened when the next
            ' lines run.
            If oActiveDocument.CommandInProgress = "" Then
                Dim drawingName As String = ManagePort.mvrDrawingName
                Dim gifName As String = ManagePort.strGifFilename
                oActiveDocument.CloseAndSave(ManagePort.mvrDrawingName)
            Else
                Using oActiveDocument.LockDocument()
                    oActiveDocument.Database.SaveAs(ManagePort.mvrDrawingName, DwgVersion.Current)
                End Using
                oActiveDocument.SendStringToExecute(Chr(3) & Chr(3), True, False, False)
                oActiveDocument.SendStringToExecute("_CLOSE ", True, False, False)
            End If
        End If
        ' Preview failures are reported and the preview copy is closed; the drawing has already
        ' been saved at this point.
        Try
            SaveImage()
        Catch ex As Exception
            If Not PreviewDoc Is Nothing Then
                PreviewDoc.CloseAndDiscard()
                PreviewDoc = Nothing
            End If
            CurrentlyProcessing = False
            MessageBox.Show(ex.Message, oResManager.GetString("ManagePorts"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
        ' Hands focus to whatever document is now active in the MDI, minimises its window and
        ' makes it current.
        If Not oDocsManager.MdiActiveDocument Is Nothing Then
            oActiveDocument = oDocsManager.MdiActiveDocument
            oActiveDocument.Window.WindowState = Window.State.Minimized
            oDocsManager.CurrentDocument = oActiveDocument
        End If

    End Sub
    ''' <summary>
    ''' Looks up the ManageLibrary key in the extension dictionary of the named objects dictionary,
    ''' erases that Xrecord and removes the entry. Without an extension dictionary, GetObject on a
    ''' null id throws and the outer catch aborts.
    ''' </summary>
    Private Sub DeleteExtensionData()
        Dim szKey As String = "ManageLibrary"
        Dim oResBuf As ResultBuffer = Nothing
        Dim oTransaction As Transaction = oActiveDocument.TransactionManager.StartTransaction
        ' The drawing is changed from a form event rather than from a command, so it is locked
        ' explicitly for the transaction.
        Dim ol As DocumentLock = oActiveDocument.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
        Try
            Dim oObject As DBObject = oTransaction.GetObject(oActiveDocument.Database.NamedObjectsDictionaryId, OpenMode.ForRead)
            Dim oDict As DBDictionary = oTransaction.GetObject(oObject.ExtensionDictionary, OpenMode.ForRead)
            Dim oXrecord As Xrecord
            Dim oBuf As ResultBuffer = New ResultBuffer
            Try
                ' A missing key makes GetAt throw; the empty catch turns that into a commit with
                ' no change.
                Dim oObjectId As ObjectId = oDict.GetAt(szKey)
                oXrecord = oTransaction.GetObject(oObjectId, OpenMode.ForRead)
                ' Opened for read and upgraded only for the erase, as the dictionary is below.
                oXrecord.UpgradeOpen()
                oXrecord.Erase()
                oXrecord.Dispose()
                oDict.UpgradeOpen()
                oDict.Remove(oObjectId)
                oDict.DowngradeOpen()

            Catch

            End Try
            oTransaction.Commit()
        Catch ex As Exception
            oTransaction.Abort()
        Finally
            oTransaction.Dispose()
            ol.Dispose()
        End Try

    End Sub
    ''' <summary>
    ''' Mirrors DeleteExtensionData on the given document, which shadows the field. It creates the
    ''' extension dictionary when absent, then either overwrites the existing ManageLibrary
    ''' Xrecord's data or creates a new one.
    ''' </summary>
    Private Sub AddExtensionData(ByVal oActiveDocument As Document)
        Dim szKey As String = "ManageLibrary"
        Dim oResBuf As ResultBuffer = Nothing
        Dim oTransaction As Transaction = oActiveDocument.TransactionManager.StartTransaction
        Dim ol As DocumentLock = oActiveDocument.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
        Try
            Dim oObject As DBObject = oTransaction.GetObject(oActiveDocument.Database.NamedObjectsDictionaryId, OpenMode.ForRead)


            ' The upgrade is needed because the object was opened for read; it is downgraded again
            ' straight after creating the dictionary.
            If oObject.ExtensionDictionary.IsNull = True Then
                oObject.UpgradeOpen()
                oObject.CreateExtensionDictionary()
                oObject.DowngradeOpen()
            End If

            Dim oDict As DBDictionary = oTransaction.GetObject(oObject.ExtensionDictionary, OpenMode.ForRead)

            Dim oXrecord As Xrecord
            Dim oBuf As ResultBuffer = New ResultBuffer
            ' A one-item buffer with the string "Ports".
            oBuf.Add(New TypedValue(1002, "Ports"))

            Try
                ' GetAt throws when the key is missing, and the catch below is the create path.
                Dim oObjectId As ObjectId = oDict.GetAt(szKey)
                oXrecord = oTransaction.GetObject(oObjectId, OpenMode.ForRead)
                oXrecord.UpgradeOpen()
                oXrecord.Data = oBuf
                oXrecord.DowngradeOpen()
                oXrecord.Dispose()
            Catch
                oXrecord = New Xrecord
                oXrecord.Data = oBuf
                oDict.UpgradeOpen()
                oDict.SetAt(szKey, oXrecord)
                oDict.DowngradeOpen()
                ' Registers the new Xrecord with the transaction after SetAt, so it is committed
                ' with the dictionary change.
                oTransaction.AddNewlyCreatedDBObject(oXrecord, True)
                oXrecord.Dispose()
            End Try
            oTransaction.Commit()
        Catch ex As Exception
            oTransaction.Abort()
        Finally
            oTransaction.Dispose()
            ol.Dispose()
        End Try

    End Sub
    ''' <summary>
    ''' Scans the given entities for DBText whose XData holds any value whose text, upper-cased,
    ''' contains SOLENOID or FUNCTION. The user is prompted once per call. OK erases every matching
    ''' text and returns False; Cancel erases nothing and returns True.
    ''' </summary>
    Private Function IsSolenoidDBTextExists(SelectEntites() As ObjectId) As Boolean
        Dim ttr As Transaction = oActiveDocument.Database.TransactionManager.StartTransaction()
        Dim lk As DocumentLock = oActiveDocument.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)

        Dim IsExists As Boolean = False
        ' Isasked keeps the prompt to a single showing; Isyes carries an OK answer on to later
        ' matches.
        Dim Isasked As Integer = 0
        Dim Isyes As Boolean = False
        Dim ans As Integer
        Try
            For Each objID As ObjectId In SelectEntites
                Dim ent1 As Entity = ttr.GetObject(objID, OpenMode.ForRead)
                If TypeOf (ent1) Is DBText Then
                    Dim DBTxt As DBText = ent1
                    Dim xDataTypedArray As ResultBuffer = DBTxt.XData
                    If xDataTypedArray IsNot Nothing Then
                        Dim value As TypedValue
                        Dim FirstEnumerator As ResultBufferEnumerator = xDataTypedArray.GetEnumerator()
                        While FirstEnumerator.MoveNext
                            value = FirstEnumerator.Current
                            ' The first matching value ends the scan of that text's XData through
                            ' Exit While, so a text is handled once however many values match.
                            If value.Value.ToString().ToUpper.Contains("SOLENOID") = True Or value.Value.ToString().ToUpper.Contains("FUNCTION") = True Then

                                ' Example: three tagged texts and the user clicks OK. The box
                                ' appears for the first, ans is 1, Isyes becomes True, and the
                                ' other two are erased without asking.
                                If Isasked = 0 Then
                                    ans = MessageBox.Show(oResManager.GetString("SolenoidCanOnlyBeAddedToAComponent") & vbCrLf & oResManager.GetString("ClickOKToContinueTheCommandSolenoidIDWillNotBeAdded") & vbCrLf & oResManager.GetString("ClickCancelToCancelTheCommand"), oResManager.GetString("ManagePorts"), MessageBoxButtons.OKCancel, MessageBoxIcon.Exclamation)
                                    Isasked = 1
                                End If

                                ' 1 is DialogResult.OK; Cancel returns 2, which marks the text as
                                ' kept.
                                If ans = 1 Or Isyes = True Then
                                    Isyes = True
                                    DBTxt.UpgradeOpen()
                                    DBTxt.Erase()
                                Else
                                    IsExists = True
                                End If
                                Exit While
                            End If
                        End While
                    End If
                End If
            Next
            ' Commits in both cases; after a Cancel there is nothing erased to commit.
            ttr.Commit()
        Catch ex As Exception
            ttr.Abort()
        Finally
            ttr.Dispose()
            lk.Dispose()
        End Try
        Return IsExists
    End Function
    ''' <summary>
    ''' When ManagePort.Scalefactor is not 1, scales every given entity by 25.4 about the origin in
    ''' one transaction, then sets DrawingUnit to Millimeter on the settings object ReadData
    ''' returns. An empty array does nothing.
    ''' </summary>
    Private Sub ScaleToPreviousSize(ByVal selectedIds() As ObjectId)

        If selectedIds.Length > 0 Then
            If Not ManagePort.Scalefactor = 1 Then

                Dim trans As Transaction = oActiveDocument.Database.TransactionManager.StartTransaction
                Dim lk As DocumentLock = oActiveDocument.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
                Dim ScaleFactor As Double
                Dim oSetting As HyDrawCAD2024_Utility.Settings
                Try
                    Dim mmPerInch As Double
                    ' Rounding 25.4 to six places leaves it 25.4.
                    mmPerInch = Math.Round(25.4, 6)

                    Dim m3d As Matrix3d = Matrix3d.Scaling(mmPerInch, New Point3d(0, 0, 0))
                    For i As Integer = 0 To selectedIds.Length - 1
                        Dim ent As Entity = DirectCast(trans.GetObject(selectedIds(i), OpenMode.ForWrite), Entity)
                        ent.TransformBy(m3d)
                        ent.DowngradeOpen()
                        ent.Dispose()
                    Next
                    trans.Commit()
                Catch ex As System.Exception
                    trans.Abort()
                Finally
                    trans.Dispose()
                    lk.Dispose()
                End Try
                oSetting = ReadData(oActiveDocument)
                oSetting.DrawingUnit = HyDrawCAD2024_Utility.Settings.EnumUnitType.Millimeter
            End If
        End If
    End Sub
    ''' <summary>
    ''' Selects everything in the drawing through the editor; on any status other than OK the result
    ''' is Nothing.
    ''' </summary>
    Private Function SelectEntities() As ObjectId()
        Dim objComponentEntities() As ObjectId
        Dim oEditor As Editor = oActiveDocument.Editor
        Dim res = oEditor.SelectAll
        If res.Status = PromptStatus.OK Then
            Dim ss = res.Value
            objComponentEntities = res.Value.GetObjectIds
        End If
        Return objComponentEntities
    End Function
    ''' <summary>
    ''' Reopens the saved drawing writable, erases model-space attribute definitions and measures
    ''' the XY bounds of the visible entities. It then recolours the drawing, works out the image
    ''' size and captures it with a white background and line smoothing off. The colour and erase
    ''' changes serve only the capture, since the document ends with CloseAndDiscard.
    ''' </summary>
    Private Sub SaveImage()
        oActiveDocument = oDocsManager.Open(ManagePort.mvrDrawingName, False)
        PreviewDoc = oActiveDocument
        Me.AddExtensionData(oActiveDocument)


        Dim MinExtents(1) As Double
        Dim MaxExtents(1) As Double
        Dim trans As Transaction = oActiveDocument.Database.TransactionManager.StartTransaction
        Dim lk As DocumentLock = oActiveDocument.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
        Try
            Dim bt As BlockTable = trans.GetObject(oActiveDocument.Database.BlockTableId, OpenMode.ForRead)
            Dim btr As BlockTableRecord = trans.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForWrite)

            Dim bte As BlockTableRecordEnumerator = btr.GetEnumerator
            ' Marks the first visible entity, whose extents seed the bounds before any comparison.
            Dim isS As Boolean = True
            While bte.MoveNext
                Dim ent As Entity = trans.GetObject(bte.Current, OpenMode.ForRead)
                ' Attribute definitions are erased rather than measured, so they neither show nor
                ' widen the bounds.
                If TypeOf (ent) Is AttributeDefinition Then
                    ent.UpgradeOpen()
                    ent.Erase()
                Else
                    If ent.Visible = True Then
                        ' Example: extents (0,0)-(10,5) then (-2,1)-(8,12) give Min (-2,0) and Max
                        ' (10,12). With no visible entity both stay (0,0).
                        Dim ExtentValue As Extents3d = ent.GeometricExtents
                        If isS = True Then
                            MinExtents(0) = ExtentValue.MinPoint.X
                            MinExtents(1) = ExtentValue.MinPoint.Y
                            MaxExtents(0) = ExtentValue.MaxPoint.X
                            MaxExtents(1) = ExtentValue.MaxPoint.Y
                            isS = False
                        Else
                            If ExtentValue.MinPoint.X <= MinExtents(0) Then
                                MinExtents(0) = ExtentValue.MinPoint.X
                            End If
                            If ExtentValue.MinPoint.Y <= MinExtents(1) Then
                                MinExtents(1) = ExtentValue.MinPoint.Y
                            End If
                            If ExtentValue.MaxPoint.X >= MaxExtents(0) Then
                                MaxExtents(0) = ExtentValue.MaxPoint.X
                            End If
                            If ExtentValue.MaxPoint.Y >= MaxExtents(1) Then
                                MaxExtents(1) = ExtentValue.MaxPoint.Y
                            End If
                        End If
                    End If
                End If
            End While
            btr.DowngradeOpen()
            btr.Dispose()

            trans.Commit()
        Catch ex As Exception

            trans.Abort()
        Finally
            lk.Dispose()
            trans.Dispose()
        End Try
        ChangeSymbolToNonColor(oActiveDocument)
        oActiveDocument.Editor.Regen()
        ' gifHeight is taken from the X span and gifWidth from the Y span, each then scaled by
        ' 3.9. Example: X span 40, Y span 20 give 156 and 78; both are in range and stay.
        Dim gifHeight As UInteger = CUInt(Math.Abs(MaxExtents(0) - MinExtents(0)))
        Dim gifWidth As UInteger = CUInt(Math.Abs(MaxExtents(1) - MinExtents(1)))
        gifHeight = CUInt(gifHeight * 3.9)
        gifWidth = CUInt(gifWidth * 3.9)
        ' Height is capped at 256 and width multiplied by the same ratio. Example: X span 100 and
        ' Y span 50 give 390 and 195; width becomes 195*256/390, which CUInt rounds to 128, and
        ' height 256. Smaller heights are raised to 116, so an empty drawing yields 116 by 40.
        If gifHeight > 256 Then
            gifWidth = CUInt(gifWidth * 256 / gifHeight)
            gifHeight = 256
        Else
            If gifHeight < 116 Then
                gifHeight = 116
            End If
        End If
        If gifWidth < 40 Then
            gifWidth = 40
        End If
        Dim sInitialValue As UInteger
        Try

            ' Failures reading or setting the model background colour are ignored.
            sInitialValue = Autodesk.AutoCAD.ApplicationServices.Application.Preferences.Display.GraphicsWinModelBackgrndColor
            Autodesk.AutoCAD.ApplicationServices.Application.Preferences.Display.GraphicsWinModelBackgrndColor = Convert.ToUInt32(ColorTranslator.ToOle(Color.White))
        Catch
        End Try
        ' LINESMOOTHING is read first so the original value can be put back after the capture.
        Dim lineSmoothvalue As Object = Autodesk.AutoCAD.ApplicationServices.Core.Application.GetSystemVariable("LINESMOOTHING")
        Try
            Autodesk.AutoCAD.ApplicationServices.Core.Application.SetSystemVariable("LINESMOOTHING", 0) ''Turn off line smoothing
            ' Height is passed first, then width.
            ManagePort.CaptureImage(CInt(gifHeight), CInt(gifWidth))
        Finally
            Autodesk.AutoCAD.ApplicationServices.Core.Application.SetSystemVariable("LINESMOOTHING", lineSmoothvalue) ' turn on line smoothing
            Try
                Autodesk.AutoCAD.ApplicationServices.Application.Preferences.Display.GraphicsWinModelBackgrndColor = sInitialValue
            Catch
            End Try
        End Try

        ' Closes the preview copy without saving and ends the processing flag raised in the click
        ' handler.
        oActiveDocument.CloseAndDiscard()
        PreviewDoc = Nothing
        CurrentlyProcessing = False
    End Sub
    ''' <summary>
    ''' Returns at once for Nothing. The window size is adjusted, for example width 150 becomes 125
    ''' and then 170 because it is below 180, while height gains 40. It sets LTSCALE to 4, zooms to
    ''' extents and saves the captured bitmap as a GIF at ManagePort.strGifFilename.
    ''' </summary>
    Private Sub CreatePreviewImage(ByVal acTempDoc As Document, ByVal owidth As Integer, ByVal oheight As Integer)
        If acTempDoc Is Nothing Then
            Exit Sub
        End If
        oheight = oheight + 40
        owidth = owidth - 25
        If owidth < 180 Then
            owidth = owidth + 45
        End If
        Dim oWinDimension As System.Windows.Size = New System.Windows.Size(owidth, oheight)
        acTempDoc.Window.DeviceIndependentSize = oWinDimension
        acTempDoc.Editor.Regen()

        Autodesk.AutoCAD.ApplicationServices.Core.Application.SetSystemVariable("LTSCALE", 4)

        ModelZoomExtents(acTempDoc)


        Dim bmp As Bitmap = acTempDoc.CapturePreviewImage(Convert.ToUInt32(oWinDimension.Width), System.Convert.ToUInt32(oWinDimension.Height))
        bmp.Save(ManagePort.strGifFilename, ImageFormat.Gif)
        bmp.Dispose()
    End Sub
    ''' <summary>
    ''' UpdateExt(True) refreshes Extmin/Extmax first. The drawing extents are moved into display
    ''' coordinates through the inverse of the view direction, target and twist transform, then
    ''' fitted while keeping the viewport's aspect.
    ''' </summary>
    Private Sub SetViewportToExtents(ByVal db As Database, ByVal viewportTableRec As ViewportTableRecord)
        db.UpdateExt(True)

        Dim vportAspect As Double = viewportTableRec.Width / viewportTableRec.Height

        Dim wcsToDcsMat3d As Matrix3d = Matrix3d.PlaneToWorld(viewportTableRec.ViewDirection)
        wcsToDcsMat3d = Matrix3d.Displacement(viewportTableRec.Target - Point3d.Origin) * wcsToDcsMat3d
        wcsToDcsMat3d = Matrix3d.Rotation((-viewportTableRec.ViewTwist), viewportTableRec.ViewDirection, viewportTableRec.Target) * wcsToDcsMat3d
        wcsToDcsMat3d = wcsToDcsMat3d.Inverse

        Dim extFrustum As New Extents3d(db.Extmin, db.Extmax)
        extFrustum.TransformBy(wcsToDcsMat3d)

        Dim aW As Double = extFrustum.MaxPoint.X - extFrustum.MinPoint.X
        Dim aH As Double = extFrustum.MaxPoint.Y - extFrustum.MinPoint.Y
        Dim aC As New Point2d((extFrustum.MaxPoint.X + extFrustum.MinPoint.X) * 0.5, (extFrustum.MaxPoint.Y + extFrustum.MinPoint.Y) * 0.5)

        ' Example with aspect 2: extents 10 by 3 give aW 10 > 6, so height 5 and width 10. Extents
        ' 4 by 6 keep height 6, so width 12.
        If aW > aH * vportAspect Then
            aH = aW / vportAspect
        End If

        viewportTableRec.Height = aH
        viewportTableRec.Width = aH * vportAspect
        viewportTableRec.CenterPoint = aC
    End Sub

    ''' <summary>
    ''' Only the viewport record named *Active is refitted, between the two tiled-viewport syncs
    ''' with the editor.
    ''' </summary>
    Private Sub ModelZoomExtents(ByVal acTempDoc As Document)
        Dim db As Database = acTempDoc.Database
        Dim ed As Editor = acTempDoc.Editor
        Dim lock As DocumentLock = acTempDoc.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
        Dim tr As Transaction = db.TransactionManager.StartTransaction()
        Try
            ' We want the modelspace extents -- now we assume
            ' that the visible part of modelspace might not be
            ' the entire extents, and therefore we will go ahead
            ' and zoom in to the visible modelspace extents within
            ' the active viewport.

            Dim vportTbl As ViewportTable = CType(tr.GetObject(db.ViewportTableId, OpenMode.ForRead), ViewportTable)
            Using vportTblEnum As SymbolTableEnumerator = vportTbl.GetEnumerator()
                While vportTblEnum.MoveNext()
                    Dim vportId As ObjectId = vportTblEnum.Current
                    Dim vportTblRec As ViewportTableRecord = CType(tr.GetObject(vportId, OpenMode.ForRead), ViewportTableRecord)
                    If vportTblRec.Name = "*Active" Then
                        ' Update the viewport in the database by updating
                        ' the tiled viewports in the database, and we can
                        ' add this within the required upgrade/downgrade
                        ' open pair (although Autodesk suggests that this
                        ' is not strictly necessary).

                        ed.UpdateTiledViewportsInDatabase()

                        ' Now we upgrade our tiled viewport record to be 
                        ' write-enabled, set the new viewport, update the
                        ' tiled viewports and then downgrade to be read
                        ' enabled once again.

                        vportTblRec.UpgradeOpen()
                        SetViewportToExtents(db, vportTblRec)

                        ' We don't strictly need to update the tiled viewports
                        ' again, given that we will shortly be regenerating
                        ' and running ZOOM EXTENTS programmatically, which
                        ' will  result in our changes being correctly updated
                        ' from the database, but we will still include this
                        ' housekeeping step for the sake of completeness.

                        ed.UpdateTiledViewportsFromDatabase()

                        ' Downgrade our viewport entry to be read enabled
                        ' again.

                        vportTblRec.DowngradeOpen()
                    End If
                End While
            End Using

            tr.Commit()
        Catch ex As Exception
            tr.Abort()
        Finally
            tr.Dispose()
            lock.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' Sets the height to 2 on PORT_NAME attributes of model-space block references named PORT. The
    ''' block name is compared upper-cased, the tag exactly.
    ''' </summary>
    Private Sub ChangePortName(ByVal acTemp As Document)
        Dim Ldoc1 As DocumentLock = acTemp.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
        Dim acTrans1 As Transaction = acTemp.Database.TransactionManager.StartTransaction
        Try

            Dim acBlkTbl As BlockTable = acTrans1.GetObject(acTemp.Database.BlockTableId, OpenMode.ForRead)
            Dim acBlkTblRec As BlockTableRecord = acTrans1.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForRead)
            Dim oEnt As BlockTableRecordEnumerator = acBlkTblRec.GetEnumerator
            While oEnt.MoveNext
                Dim pEnty As DBObject = acTrans1.GetObject(oEnt.Current, OpenMode.ForRead)
                If TypeOf (pEnty) Is BlockReference Then
                    Dim acBlkRef As BlockReference = pEnty
                    If acBlkRef.Name.ToUpper = "PORT" Then
                        Dim attColln As AttributeCollection = acBlkRef.AttributeCollection
                        For q As Integer = 0 To attColln.Count - 1
                            Dim attRef As AttributeReference = acTrans1.GetObject(attColln(q), OpenMode.ForRead)
                            If attRef.Tag = "PORT_NAME" Then
                                attRef.UpgradeOpen()
                                attRef.Height = 2
                            End If
                        Next
                    End If
                End If
            End While

            acTrans1.Commit()
        Catch ex As Exception

            acTrans1.Abort()

        Finally
            Ldoc1.Dispose()
            acTrans1.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' Turns off the first layer found with either name and stops there, so only one of the two is
    ''' turned off even when both exist.
    ''' </summary>
    Private Sub ChangeSolinoidLayer(ByVal acTempDoc As Document)
        'Change the Layer for solenoid off
        Dim acTransAction As Transaction = acTempDoc.Database.TransactionManager.StartTransaction
        Dim lock As DocumentLock = acTempDoc.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
        Try

            Dim IsLayerChanged As Boolean = False
            Dim acLayTbl As LayerTable = acTransAction.GetObject(acTempDoc.Database.LayerTableId, OpenMode.ForRead)
            For Each acLayrenty As ObjectId In acLayTbl
                Dim acLayEnt As LayerTableRecord = acTransAction.GetObject(acLayrenty, OpenMode.ForRead)
                If acLayEnt.Name = "ISO_TEX_DES_EU" Or acLayEnt.Name = "ISO_TEX_DES_US" Then
                    IsLayerChanged = True
                    acLayEnt.UpgradeOpen()
                    acLayEnt.IsOff = True
                    Exit For
                End If
            Next acLayrenty
            acTransAction.Commit()
        Catch ex As Exception
            acTransAction.Abort()
        Finally
            acTransAction.Dispose()
            lock.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' Sets every model-space entity to colour index 7, recursing into block references, then turns
    ''' off the PORT_SYM layer, all in one committed transaction.
    ''' </summary>
    Private Sub ChangeSymbolToNonColor(ByVal CurrentDocs As Document)
        'Changing the component symbol color to monochrome
        Using acTransAction As Transaction = CurrentDocs.Database.TransactionManager.StartTransaction()
            Dim acBlkTbl As BlockTable = acTransAction.GetObject(CurrentDocs.Database.BlockTableId, OpenMode.ForRead)
            Dim acBlkTblRec As BlockTableRecord = acTransAction.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
            Dim ent As Entity
            Dim oEnt As BlockTableRecordEnumerator = acBlkTblRec.GetEnumerator
            While oEnt.MoveNext
                ent = acTransAction.GetObject(oEnt.Current, OpenMode.ForWrite)
                ' Colour index 7 with ColorMethod.None is the single colour used by both
                ' recolouring methods.
                ent.Color = Autodesk.AutoCAD.Colors.Color.FromColorIndex(Autodesk.AutoCAD.Colors.ColorMethod.None, 7)
                If TypeOf (ent) Is BlockReference Then
                    ChangeBlockEnityColorToMonoChrome(acTransAction, ent)
                End If
            End While
            acBlkTblRec.DowngradeOpen()
            acBlkTblRec.Dispose()
            If Not ent Is Nothing Then
                ent.DowngradeOpen()
                ent.Dispose()
            End If
            Dim acLayTbl As LayerTable = acTransAction.GetObject(CurrentDocs.Database.LayerTableId, OpenMode.ForRead)
            For Each acLayrenty As ObjectId In acLayTbl
                Dim acLayEnt As LayerTableRecord = acTransAction.GetObject(acLayrenty, OpenMode.ForRead)
                If acLayEnt.Name = "PORT_SYM" Then
                    acLayEnt.UpgradeOpen()
                    acLayEnt.IsOff = True
                    acLayEnt.DowngradeOpen()
                End If
                acLayEnt.Dispose()
            Next acLayrenty
            acTransAction.Commit()
        End Using
    End Sub
    ''' <summary>
    ''' Recolours the reference, its attribute references and every entity in its block definition,
    ''' recursing into nested references. The definition is shared, so every other reference to the
    ''' same block changes too, and a block nested several times is visited each time.
    ''' </summary>
    Private Sub ChangeBlockEnityColorToMonoChrome(ByVal acTrans As Transaction, ByVal Blkref As BlockReference)
        Blkref.Color = Autodesk.AutoCAD.Colors.Color.FromColorIndex(Autodesk.AutoCAD.Colors.ColorMethod.None, 7)
        Dim attColln As AttributeCollection = Blkref.AttributeCollection
        For i As Integer = 0 To attColln.Count - 1
            Dim attRef As AttributeReference = acTrans.GetObject(attColln(i), OpenMode.ForWrite)
            attRef.Color = Autodesk.AutoCAD.Colors.Color.FromColorIndex(Autodesk.AutoCAD.Colors.ColorMethod.None, 7)
            attRef.DowngradeOpen()
            attRef.Dispose()
        Next
        Dim acBlkTblRec As BlockTableRecord = acTrans.GetObject(Blkref.BlockTableRecord, OpenMode.ForWrite)
        Dim oEnt As BlockTableRecordEnumerator = acBlkTblRec.GetEnumerator
        While oEnt.MoveNext
            Dim icEnt As Entity = acTrans.GetObject(oEnt.Current, OpenMode.ForWrite)
            icEnt.Color = Autodesk.AutoCAD.Colors.Color.FromColorIndex(Autodesk.AutoCAD.Colors.ColorMethod.None, 7)
            If TypeOf (icEnt) Is BlockReference Then
                ChangeBlockEnityColorToMonoChrome(acTrans, icEnt)
            End If
            icEnt.DowngradeOpen()
            icEnt.Dispose()
        End While
        acBlkTblRec.DowngradeOpen()
        acBlkTblRec.Dispose()
    End Sub
    ''' <summary>
    ''' Copies the image, gets the bottom, left, top and right edges from GetNonWhitePixel with
    ''' codes 3, 2, 1 and 4, and clones that rectangle. Example: left 10, top 5, right 90, bottom 60
    ''' give (10,5,80,55). If Clone throws, the uncropped copy is returned.
    ''' </summary>
    Private Function RemoveWhiteSpaceFromImage(ByVal myImage As System.Drawing.Image) As Bitmap
        Dim bit As New Bitmap(myImage)
        Dim bottom As Integer = GetNonWhitePixel(bit, 3)
        Dim left As Integer = GetNonWhitePixel(bit, 2)
        Dim top As Integer = GetNonWhitePixel(bit, 1)
        Dim right As Integer = GetNonWhitePixel(bit, 4)
        Try
            Return bit.Clone(New Rectangle(left, top, (right - left), (bottom - top)), bit.PixelFormat)

        Catch ex As Exception
            Return bit

        End Try
    End Function
    ''' <summary>
    ''' Uses the same command check as SaveChanges, but closes without saving. With a command
    ''' running, the close is only queued and happens later.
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
        ManagePort.IsOpenForEdit = False

    End Sub

    ''' <summary>
    ''' Clears the shared instance on every close, whichever button or event triggered it.
    ''' </summary>
    Private Sub FModifyMaster_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles Me.FormClosed
        RemoveHandler oDocsManager.DocumentCreated, AddressOf oDocsManager_DocumentToBeActivated
        RemoveHandler oDocsManager.DocumentDestroyed, AddressOf oDocsManager_DocumentToBeDestroyed
        RemoveHandler oDocsManager.DocumentBecameCurrent, AddressOf oDocsManager_BecameCurrent
        RemoveHandler oDocsManager.DocumentToBeActivated, AddressOf oDocsManager_DocumentToBeActivated
        RaiseEvent EditFormClosed()
        myInstance = Nothing
    End Sub
    ''' <summary>
    ''' Leaves the drawing open and IsOpenForEdit True. Esc also comes here, as this button is the
    ''' form's CancelButton; DialogResult is set after Close.
    ''' </summary>
    Private Sub CmdCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Btn_DiscardChanges.Click
        ManagePort.IsOpenForEdit = True
        Me.Close()
        Me.DialogResult = DialogResult.Cancel
    End Sub
    ''' <summary>
    ''' Waits for pending finalizers before collecting; any exception is ignored.
    ''' </summary>
    Private Sub ReleasesMemory()
        Try
            GC.WaitForPendingFinalizers()
            GC.Collect()
        Catch ex As Exception

        End Try
    End Sub

End Class

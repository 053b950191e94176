Imports System
Imports System.IO
Imports System.Runtime.InteropServices
Imports Autodesk.AutoCAD
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports HyDrawCAD2024_Utility
Imports HyDrawCAD_CommonFunction.PublicModule
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.ApplicationServices
Imports System.Windows

''' <summary>
''' Saving runs as two commands. SaveAfterEdit runs inside the block editor and queues the
''' SaveChangesPart command, which AutoCAD invokes later rather than this code calling it directly.
''' The values both steps need (file path, library type, search flag, linetype scale, editing
''' document) are therefore Shared, and the three-argument constructor must set them before
''' SaveAfterEdit runs.
''' </summary>
Public Class SaveChangesInLibrary
    Private oActiveDocument As Document
    ''' <summary>
    ''' Built from dwgFilePath at the start of SaveChangesPart and read by CaptureImage and
    ''' CreatePreviewImage, so it stays empty until that command has begun.
    ''' </summary>
    Private strGifFilename As String = String.Empty
    Shared dwgFilePath As String
    Shared EditingDocument As Document
    ''' <summary>
    ''' Raised once at the end of SaveChangesPart with True, the drawing's file name without
    ''' extension, the library type and the search flag, whether or not the preview was produced.
    ''' </summary>
    Public Shared Event UpdateImageInLE(ByVal SelectinLV As Boolean, SelectedDrawing As String, LibraryType As String, IsSearched As Boolean)
    ''' <summary>
    ''' Holds 4 until the constructor copies the drawing's LTSCALE. SaveAfterEdit rescales it for
    ''' the unit change, and SaveChangesPart passes it to CaptureImage as the linetype scale for the
    ''' picture.
    ''' </summary>
    Shared Private LTS As Double = 4
    Shared Private LibraryType As String = ""
    Shared Private IsSearchedSymbol As Boolean = False

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Captures the document that is active when the edit starts, which is also the source document
    ''' for CopyAllBEditEntitesToDrawing.
    ''' </summary>
    Public Sub New(filepath As String, oLibType As String, IsSearched As Boolean)
        dwgFilePath = filepath
        LibraryType = oLibType
        IsSearchedSymbol = IsSearched
        EditingDocument = ApplicationServices.Application.DocumentManager.MdiActiveDocument
        LTS = EditingDocument.Database.Ltscale
    End Sub

    ''' <summary>
    ''' Prepares the open block-editor drawing and ends with queued commands, so the saving and
    ''' imaging in SaveChangesPart happen only after this method returns and BSAVE and BCLOSE have
    ''' run.
    ''' </summary>
    Public Function SaveAfterEdit()
        Dim oMetricUnit As Boolean = False
        oActiveDocument = ApplicationServices.Application.DocumentManager.MdiActiveDocument
        Dim oSettingData As Settings
        oSettingData = CUtility.ReadData(oActiveDocument)

        If oSettingData.DrawingUnit = Settings.EnumUnitType.Imperial Then oMetricUnit = True

        ChangeSolenoidLayer(oActiveDocument)
        UpdateDBTextXDataForSolenoid(oActiveDocument, False)
        ' The base point is read before any scaling so that it can be scaled by the same 25.4
        ' factor as the entities below.
        Dim InsertBasePoint As Point3d = GetInsertionPointFromDBPoint(oActiveDocument)
        Dim Entires() As ObjectId = SelectEntities(oActiveDocument)

        If LibraryType.ToUpperInvariant.Equals("SUBSYSTEM") Then Call UpdateHandlesInSelfXdata(oActiveDocument, Entires, Nothing)

        Call CheckAndInsertItemID(oActiveDocument, Entires, oMetricUnit)

        ' A symbol edited in an inch drawing was scaled down by 1/25.4 when it was opened (EditSymbol);
        ' its geometry goes back to the library's millimetre size and the settings are flipped to
        ' Metric, so LTS 4 becomes 101.6. Subsystem imperial drawings keep their geometry, and LTS 4
        ' becomes about 0.157.
        Dim oNeedToScale As Double = 1
        If Not LibraryType.ToUpperInvariant = "SUBSYSTEM" Then
            If oSettingData.DrawingUnit = Settings.EnumUnitType.Imperial Then
                If Not ScaleUpEntites(oActiveDocument) Then Exit Function

                oSettingData.DrawingUnit = Settings.EnumUnitType.Metric
                CUtility.SaveData(oSettingData, oActiveDocument)
                LTS *= 25.4
                InsertBasePoint = InsertBasePoint * 25.4
            End If
        Else
            If oSettingData.DrawingUnit = Settings.EnumUnitType.Imperial Then
                LTS = LTS / 25.4
            End If
        End If

        ' Insbase becomes the base point used when the saved file is later inserted as a block. A
        ' lock is needed because the caller does not hold one.
        Using oActiveDocument.LockDocument
            oActiveDocument.Database.Insbase = InsertBasePoint
        End Using

        ' SendStringToExecute only queues input, and the strings run in order after the current
        ' command ends. The trailing space or carriage return acts as Enter.
        Dim oCommand As String = "BSAVE "
        oActiveDocument.SendStringToExecute(oCommand, True, False, False)
        oCommand = "BCLOSE "
        oActiveDocument.SendStringToExecute(oCommand, True, False, False)
        oCommand = "_ZOOM" & vbCr & "_E" & vbCr
        oActiveDocument.SendStringToExecute(oCommand, True, False, False)
        ' Runs SaveChangesPart last, after the block editor has saved and closed, so it works on
        ' the ordinary model space.
        oCommand = "SaveChangesPart "
        oActiveDocument.SendStringToExecute(oCommand, True, False, False)
    End Function

    Private Function ScaleUpEntites(odoc As Document) As Boolean
        ' Scaling about the origin moves every point's distance from the origin by 25.4, which
        ' keeps geometry consistent with the Insbase scaled in SaveAfterEdit.
        Dim obMatrix As Matrix3d = Matrix3d.Scaling(25.4, New Point3d)
        Dim oTrans As Transaction = odoc.Database.TransactionManager.StartTransaction
        Dim oDocLock As DocumentLock = odoc.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)

        Try
            Dim oBlk As BlockTable = TryCast(oTrans.GetObject(odoc.Database.BlockTableId, OpenMode.ForRead), BlockTable)
            Dim oBtr As BlockTableRecord = TryCast(oTrans.GetObject(oBlk(BlockTableRecord.ModelSpace), OpenMode.ForRead), BlockTableRecord)

            Dim Enu As BlockTableRecordEnumerator = oBtr.GetEnumerator
            Dim ent As Entity
            Do While Enu.MoveNext
                ent = oTrans.GetObject(Enu.Current, OpenMode.ForWrite)
                ent.TransformBy(obMatrix)
                ent.DowngradeOpen()
            Loop
            oTrans.Commit()
            Return True
        Catch ex As Exception
            ' If any entity fails, the whole transaction is rolled back, so the model is never
            ' left partly scaled.
            oTrans.Abort()
            MsgBox(ex.Message, MsgBoxStyle.Critical)
        Finally
            Call oTrans.Dispose()
            oDocLock.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' A Session command runs in application context, which lets it close the document at the end.
    ''' For the same reason it locks the document itself before writing.
    ''' </summary>
    <Autodesk.AutoCAD.Runtime.CommandMethod("SaveChangesPart", Autodesk.AutoCAD.Runtime.CommandFlags.Session)>
    Public Sub SaveChangesPart()
        ' String.Replace is case-sensitive and replaces every occurrence of "dwg" in the path, so
        ' "Valve.dwg" gives "Valve.gif".
        strGifFilename = dwgFilePath.Replace("dwg", "gif")
        ' Despite the names, InsPoint collects the lower-left corner and ImageSize the upper-right
        ' corner of the visible geometry, both in drawing units.
        Dim InsPoint(1) As Double
        Dim ImageSize(1) As Double
        oActiveDocument = ApplicationServices.Application.DocumentManager.MdiActiveDocument
        Dim DocTrans As Transaction = oActiveDocument.Database.TransactionManager.StartTransaction
        Dim oDocLock As DocumentLock = oActiveDocument.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
        Dim oSettingData As Settings
        oSettingData = CUtility.ReadData(oActiveDocument)

        Dim oSuccess As Boolean = True
        Try
            Dim drawBlock As ObjectId
            Dim blkRef As BlockReference
            ' Takes the first id returned by SelectBlock and replaces that block reference with
            ' its exploded parts in model space.
            drawBlock = SelectBlock(oActiveDocument)(0)
            blkRef = DocTrans.GetObject(drawBlock, OpenMode.ForWrite)
            blkRef.ExplodeToOwnerSpace()
            blkRef.Erase()


            ' The drawing is written to the library file here, before the erasures in the loop
            ' below. Those erasures only shape the preview and are discarded when the document is
            ' closed with CloseAndDiscard.
            oActiveDocument.Database.SaveAs(dwgFilePath, True, DwgVersion.Current, oActiveDocument.Database.SecurityParameters)
            Dim acBlkTbl As BlockTable
            acBlkTbl = DocTrans.GetObject(oActiveDocument.Database.BlockTableId, OpenMode.ForRead)

            Dim acBlkTblRec As BlockTableRecord
            acBlkTblRec = DocTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite)

            Dim aclb As BlockTableRecordEnumerator = acBlkTblRec.GetEnumerator
            ' The first measured entity seeds both corners, and later ones can only widen the box.
            Dim First As Boolean = True
            Do While aclb.MoveNext
                Dim acEnt As Entity = DocTrans.GetObject(aclb.Current, OpenMode.ForRead)
                ' Attribute definitions and text with solenoid xdata are erased and never counted
                ' in the bounding box.
                If TypeOf acEnt Is AttributeDefinition Then
                    acEnt.UpgradeOpen()
                    acEnt.Erase()
                ElseIf TypeOf acEnt Is DBText Then
                    If IsSolenoidTextEntity(acEnt) = True Then
                        acEnt.UpgradeOpen()
                        acEnt.Erase()
                    End If
                Else
                    ' Only visible entities size the picture. If none are found, both corners stay
                    ' at 0 and CalculateImageSize receives 0 by 0.
                    If acEnt.Visible = True Then
                        Dim ent As Extents3d = acEnt.GeometricExtents
                        If First Then
                            InsPoint(0) = ent.MinPoint.X
                            InsPoint(1) = ent.MinPoint.Y
                            ImageSize(0) = ent.MaxPoint.X
                            ImageSize(1) = ent.MaxPoint.Y
                            First = False
                        Else
                            If ent.MinPoint.X <= InsPoint(0) Then InsPoint(0) = ent.MinPoint.X
                            If ent.MinPoint.Y <= InsPoint(1) Then InsPoint(1) = ent.MinPoint.Y
                            If ent.MaxPoint.X >= ImageSize(0) Then ImageSize(0) = ent.MaxPoint.X
                            If ent.MaxPoint.Y >= ImageSize(1) Then ImageSize(1) = ent.MaxPoint.Y
                        End If

                        ' The error-dot block is erased only after its extents have already been
                        ' added to the box.
                        If TypeOf (acEnt) Is BlockReference Then
                            Dim oblkname As BlockReference = acEnt
                            If oblkname.Name = "HyDrawNetListErrorDot" Then
                                oblkname.UpgradeOpen()
                                oblkname.Erase()
                            End If
                            End If
                    End If
                End If
            Loop
            Call ChangeSymbolToNonColor(oActiveDocument)
            DocTrans.Commit()
        Catch ex As Exception
            ' On any failure nothing from this transaction is kept and no picture is made, but the
            ' document is still closed and the event is still raised below.
            DocTrans.Abort()
            oSuccess = False
        Finally
            oDocLock.Dispose()
            DocTrans.Dispose()
        End Try

        Dim oTemp As UInteger
        Dim OSmooth
        Dim iHeight As UInteger
        Dim iWidth As UInteger
        If oSuccess = True Then
            Try
                ' The background is forced to white for the capture and restored in Finally, so
                ' even a failed capture leaves the user's colour unchanged.
                oTemp = ApplicationServices.Application.Preferences.Display.GraphicsWinModelBackgrndColor
                ApplicationServices.Application.Preferences.Display.GraphicsWinModelBackgrndColor = Convert.ToUInt32(System.Drawing.ColorTranslator.ToOle(Drawing.Color.White))

                OSmooth = ApplicationServices.Application.GetSystemVariable("LINESMOOTHING")
                ApplicationServices.Application.SetSystemVariable("LINESMOOTHING", 0)

                ' Assigning a Double to UInteger rounds to the nearest whole number, so a width of
                ' 12.6 units becomes 13.
                iWidth = Math.Abs(ImageSize(0) - InsPoint(0))
                iHeight = Math.Abs(ImageSize(1) - InsPoint(1))

                ' Inch drawings are converted to the millimetre sizes that CalculateImageSize
                ' expects, so 2 inches become 50.8.
                If oSettingData.DrawingUnit = Settings.EnumUnitType.Imperial Then
                    iWidth *= 25.4
                    iHeight *= 25.4
                End If
                Call CalculateImageSize(iWidth, iHeight)

                CaptureImage(iWidth, iHeight, LTS, oActiveDocument)
                ApplicationServices.Application.SetSystemVariable("LINESMOOTHING", OSmooth)
            Catch ex As Exception

            Finally
                ApplicationServices.Application.Preferences.Display.GraphicsWinModelBackgrndColor = oTemp
            End Try

        End If
        Try
            ' Closing without saving drops the preview-only edits. The library file was already
            ' written by SaveAs.
            oActiveDocument.CloseAndDiscard()
            MakePreviousDocumentCurrent()
        Catch ex As Exception

        End Try

        ' The file name without folder or extension, such as "Valve", is the key passed to
        ' UpdateComponentTypeAndDateModified and to the event.
        Dim strFProfile As String = Path.GetFileNameWithoutExtension(dwgFilePath)
        Call UpdateComponentTypeAndDateModified(strFProfile, LibraryType)

        RaiseEvent UpdateImageInLE(True, strFProfile, LibraryType, IsSearchedSymbol)
    End Sub

    ''' <summary>
    ''' Maps the drawing width to one of three fixed widths, then converts to pixels at 4 per unit
    ''' after adding 0.508. For example, width 30 gives 46 and then 186. Width 10 gives 36 and then
    ''' 146.
    ''' </summary>
    Private Sub CalculateImageSize(ByRef owidth As UInteger, ByRef oheight As UInteger)
        If owidth <= 20.32 Then
            owidth = 36
        ElseIf owidth < 45.72 Then
            owidth = 46
        Else
            ' For wide symbols the height is scaled by the same ratio used to fit the width. For
            ' example, width 100 and height 50 give a ratio of 0.54356, so the height becomes 27
            ' and the final size is 218 by 110.
            Dim oratio As Double = 54.356 / owidth
            owidth = 54
            If oheight > oheight * oratio Then oheight = oheight * oratio
        End If

        owidth = (owidth + 0.508) * 4
        oheight = (oheight + 0.508) * 4
    End Sub

    ''' <summary>
    ''' Scales by 3.9, then limits the width to 116..256 and the height to at least 40. For example,
    ''' 80 by 30 becomes 312 by 117 and then 256 by 96. 20 by 10 becomes 78 by 39 and then 116 by
    ''' 40.
    ''' </summary>
    Private Sub CalculatePortImageSize(ByRef owidth As UInteger, ByRef oheight As UInteger)
        owidth = owidth * 3.9
        oheight = oheight * 3.9

        If owidth > 256 Then
            ' Height is reduced in proportion only when the width is capped, so the aspect ratio
            ' is kept for oversized ports but not for undersized ones.
            oheight = oheight * 256 / owidth
            owidth = 256
        ElseIf owidth < 116 Then
            owidth = 116
        End If

        If oheight < 40 Then
            oheight = 40
        End If
    End Sub

    ''' <summary>
    ''' Sets the text height of every PORT_NAME attribute on blocks named PORT, ignoring case, in
    ''' model space. The block name match ignores case, but the tag match is exact.
    ''' </summary>
    Private Sub ChangePortName(acTemp As Document, drgSettings As Settings)
        Dim oLock As DocumentLock = acTemp.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
        Dim oTrans As Transaction = acTemp.Database.TransactionManager.StartTransaction
        Try
            ' Height 2 is in inches. Metric drawings get 2/25.4 so that the printed size comes out
            ' the same.
            Dim ossize As Double = 2
            If drgSettings.DrawingUnit = Settings.EnumUnitType.Metric Then
                '' mm
                ossize = 2 / 25.4
            End If

            Dim oBlktbl As BlockTable = TryCast(oTrans.GetObject(acTemp.Database.BlockTableId, OpenMode.ForRead), BlockTable)
            Dim oBtr As BlockTableRecord = TryCast(oTrans.GetObject(oBlktbl(BlockTableRecord.ModelSpace), OpenMode.ForRead), BlockTableRecord)

            Dim Enu As BlockTableRecordEnumerator = oBtr.GetEnumerator
            Do While Enu.MoveNext()
                Dim oEnti As DBObject = oTrans.GetObject(Enu.Current, OpenMode.ForRead)
                If TypeOf (oEnti) Is BlockReference Then
                    Dim oBlkRef As BlockReference = oEnti
                    If oBlkRef.Name.ToUpperInvariant = "PORT" Then
                        Dim oAttColl As AttributeCollection = oBlkRef.AttributeCollection
                        For i As Integer = 0 To oAttColl.Count - 1
                            Dim oAttref As AttributeReference = oTrans.GetObject(oAttColl(i), OpenMode.ForRead)
                            If oAttref.Tag = "PORT_NAME" Then
                                oAttref.UpgradeOpen()
                                oAttref.Height = ossize
                                oAttref.DowngradeOpen()
                            End If
                        Next
                    End If
                End If
            Loop
            oTrans.Commit()
        Catch ex As Exception
            oTrans.Abort()
        Finally
            oLock.Dispose()
            oTrans.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Turns off the two named layers so that their content does not appear in the picture.
    ''' Entities on an off layer keep Visible = True, so they can still count toward the bounding
    ''' box in SaveChangesPart.
    ''' </summary>
    Private Sub ChangeSolenoidLayer(acTempDoc As Document)
        Dim oTrans As Transaction = acTempDoc.Database.TransactionManager.StartTransaction
        Dim oLock As DocumentLock = acTempDoc.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
        Try
            Dim oLayTable As LayerTable = TryCast(oTrans.GetObject(
                                                  acTempDoc.Database.LayerTableId,
                                                  OpenMode.ForRead), LayerTable)
            For Each acObjId As ObjectId In oLayTable
                Dim oLayTblrecord As LayerTableRecord =
           TryCast(oTrans.GetObject(acObjId, OpenMode.ForRead), LayerTableRecord)
                If oLayTblrecord.Name = "ISO_TEX_DES_EU" Or
                    oLayTblrecord.Name = "ISO_TEX_DES_US" Then
                    oLayTblrecord.UpgradeOpen()
                    oLayTblrecord.IsOff = True
                    oLayTblrecord.DowngradeOpen()
                End If
            Next

            oTrans.Commit()
        Catch ex As Exception
            oTrans.Abort()
        Finally
            oTrans.Dispose()
            oLock.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Paints a block reference, its attributes and every entity in its definition with colour
    ''' index 7, recursing into nested references. Because definitions are shared, every other
    ''' reference to the same block is recoloured too.
    ''' </summary>
    Private Sub ChangeBlockEnityColorToMonoChrome(acTrans As Transaction, Blkref As BlockReference)
        Blkref.Color = Autodesk.AutoCAD.Colors.Color.FromColorIndex(Autodesk.AutoCAD.Colors.ColorMethod.None, 7)
        Dim oAttColl As AttributeCollection = Blkref.AttributeCollection

        For i As Integer = 0 To oAttColl.Count - 1
            Dim oAttref As AttributeReference = acTrans.GetObject(oAttColl(i), OpenMode.ForWrite)
            oAttref.Color = Autodesk.AutoCAD.Colors.Color.FromColorIndex(Autodesk.AutoCAD.Colors.ColorMethod.None, 7)
            oAttref.DowngradeOpen()
            oAttref.Dispose()
        Next
        ' The definition is opened for write through the caller's transaction, so nothing here
        ' takes effect until the caller commits.
        Dim oBtr As BlockTableRecord = acTrans.GetObject(Blkref.BlockTableRecord, OpenMode.ForWrite)
        Dim ent2 As BlockTableRecordEnumerator = oBtr.GetEnumerator
        Do While ent2.MoveNext()
            Dim acEnt As Entity = acTrans.GetObject(ent2.Current, OpenMode.ForWrite)
            acEnt.Color = Autodesk.AutoCAD.Colors.Color.FromColorIndex(Autodesk.AutoCAD.Colors.ColorMethod.None, 7)
            If TypeOf acEnt Is BlockReference Then
                ChangeBlockEnityColorToMonoChrome(acTrans, acEnt)
            End If

            acEnt.DowngradeOpen()
            acEnt.Dispose()
        Loop
        oBtr.DowngradeOpen()
        oBtr.Dispose()
    End Sub

    ''' <summary>
    ''' Exports the model space through COM to a BMP, trims it with RemoveWhiteSpaceFromImage and
    ''' writes the result to strGifFilename. Any failure is swallowed, leaving the old picture in
    ''' place.
    ''' </summary>
    Public Sub CaptureImage(owidth As UInteger, oheight As UInteger, LTS As Double, odoc As Document)
        Try
            ' The document window is hidden before it is resized for the export.
            odoc.Window.Visible = False

            Dim oMydoc As Interop.AcadDocument = GetAcadDocument(odoc)
            Try
                ' The window is made 40 by 20 pixels larger than the target, adjusted for screen
                ' DPI. If the DPI helper throws, the unadjusted padding is used instead.
                oMydoc.Height = oheight + CUtility.ChangeDimValueAccordingToDPI(40.0, VESTCommands.mypalete)
                oMydoc.Width = owidth + CUtility.ChangeDimValueAccordingToDPI(20, VESTCommands.mypalete)
            Catch ex As Exception
                oMydoc.Height = oheight + 40
                oMydoc.Width = owidth + 20
            End Try
            ' LTSCALE is changed on the active drawing so that dashed lines are drawn at the scale
            ' prepared in SaveAfterEdit, and the Regen makes the change visible.
            ApplicationServices.Application.SetSystemVariable("LTSCALE", LTS)
            oMydoc.SendCommand("_ZOOM" & vbCr & "_E" & vbCr)
            oMydoc.Regen(Interop.Common.AcRegenType.acAllViewports)

            ' Selection-set names must be unique, so a leftover set with this name from an earlier
            ' run is deleted before Add.
            If Not oMydoc.SelectionSets Is Nothing Then
                For Each Ss As Interop.AcadSelectionSet In oMydoc.SelectionSets
                    If Ss.Name = "EXportImage" Then
                        Ss.delete()
                        Exit For
                    End If
                Next
            End If
            Dim Sset As Interop.AcadSelectionSet = oMydoc.SelectionSets.Add("EXportImage")
            ' Every model-space entity is placed in the set, so the export includes whatever
            ' survived the erasures in SaveChangesPart.
            Dim Ent(oMydoc.ModelSpace.Count - 1) As Interop.Common.AcadEntity

            For i = 0 To oMydoc.ModelSpace.Count - 1
                Ent(i) = oMydoc.ModelSpace.Item(i)
            Next
            Sset.AddItems(Ent)
            ' Export adds the extension itself, so the base name without ".gif" is passed and the
            ' file is read back as ".bmp".
            Dim oImagefileName As String = strGifFilename.Replace(".gif", String.Empty)

            oMydoc.Export(oImagefileName, "BMP", Sset)
            Sset.Delete()
            Sset = Nothing
            oMydoc = Nothing

            Dim oimage As Drawing.Image = Nothing
            Using fs As New FileStream(oImagefileName & ".bmp", FileMode.Open, FileAccess.Read)
                Using oSource As Drawing.Image = Drawing.Image.FromStream(fs)
                    oimage = RemoveWhiteSpaceFromImage(oSource)
                End Using
            End Using
            ' The temporary BMP is deleted after its stream is closed, leaving only the picture at
            ' strGifFilename.
            File.Delete(oImagefileName & ".bmp")
            oimage.Save(strGifFilename, Drawing.Imaging.ImageFormat.Gif)
            oimage.Dispose()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' An alternative preview path that sizes the window, zooms to the extents and grabs the
    ''' screen. The width must be at least 25, or the UInteger subtraction below drops under zero.
    ''' </summary>
    Public Sub CreatePreviewImage(acTempDoc As Document, owidth As UInteger, oheight As UInteger)
        If acTempDoc Is Nothing Then Exit Sub

        ' For example, 150 by 100 becomes 125 by 140, and then, because 125 is under 180, the size
        ' becomes 170 by 140.
        oheight = oheight + 40
        owidth = owidth - 25

        If owidth < 180 Then
            owidth = owidth + 45
        End If
        Dim Sz1 As Size = New Size(owidth, oheight)
        acTempDoc.Window.DeviceIndependentSize = Sz1
        acTempDoc.Editor.Regen()
        ' Unlike CaptureImage, this path always draws with linetype scale 4.
        ApplicationServices.Application.SetSystemVariable("LTSCALE", 4)
        Call ZoomToWindow(acTempDoc)

        Dim oimg As Drawing.Bitmap = acTempDoc.CapturePreviewImage(owidth, oheight)
        oimg.Save(strGifFilename, Drawing.Imaging.ImageFormat.Gif)
        oimg.Dispose()
    End Sub

    ''' <summary>
    ''' Erases every model-space entity inside the caller's transaction, so nothing is removed until
    ''' the caller commits.
    ''' </summary>
    Private Sub DeleteAllEntites(odoc As Document, oTrans As Transaction)
        Dim oBlk As BlockTable = TryCast(oTrans.GetObject(odoc.Database.BlockTableId, OpenMode.ForRead), BlockTable)
        Dim oBtr As BlockTableRecord = TryCast(oTrans.GetObject(oBlk(BlockTableRecord.ModelSpace), OpenMode.ForRead), BlockTableRecord)

        Dim Enu As BlockTableRecordEnumerator = oBtr.GetEnumerator
        Do While Enu.MoveNext
            Dim ent As Entity = oTrans.GetObject(Enu.Current, OpenMode.ForWrite)
            ent.Erase()
        Loop
    End Sub

    ''' <summary>
    ''' Copies the editing document's model space into NewDocument with Wblock. The marker point
    ''' found there supplies the base point and the point display settings instead of being copied.
    ''' </summary>
    Private Sub CopyAllBEditEntitesToDrawing(NewDocument As Document, acTrans As Transaction)
        Dim FrozenLayerList As New ObjectIdCollection
        Dim acBlkTbl As BlockTable = acTrans.GetObject(NewDocument.Database.BlockTableId, OpenMode.ForRead)
        Dim acBlkTblRec As BlockTableRecord = acTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForRead)

        Dim odocLock As DocumentLock = EditingDocument.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
        Dim oTrans As Transaction = EditingDocument.Database.TransactionManager.StartTransaction
        Try
            Dim oDBCllction As New ObjectIdCollection

            Dim oBlk As BlockTable = TryCast(oTrans.GetObject(EditingDocument.Database.BlockTableId, OpenMode.ForRead), BlockTable)
            Dim oBtr As BlockTableRecord = TryCast(oTrans.GetObject(oBlk(BlockTableRecord.ModelSpace), OpenMode.ForRead), BlockTableRecord)
            Dim oPoint As New Point3d(0, 0, 0)

            Dim Enu As BlockTableRecordEnumerator = oBtr.GetEnumerator
            Do While Enu.MoveNext
                Dim acEnt As Entity = oTrans.GetObject(Enu.Current, OpenMode.ForRead)
                ' A DBPoint carrying InsertionPoint xdata is treated as the base marker and left
                ' out of the copy. Points without that xdata are copied like any other entity.
                If TypeOf (acEnt) Is DBPoint Then
                    Dim obpoint As DBPoint = acEnt
                    Dim oResultBuffer As ResultBuffer = acEnt.GetXDataForApplication("InsertionPoint")
                    If Not oResultBuffer Is Nothing Then
                        Dim oArray() As TypedValue = oResultBuffer.AsArray()
                        Try
                            ' Items 1 and 2 of the xdata become PDMODE and PDSIZE. If they are
                            ' missing or not numeric, the settings are simply left as they were.
                            NewDocument.Database.Pdmode = CInt(oArray(1).Value)
                            NewDocument.Database.Pdsize = CDbl(oArray(2).Value)
                        Catch ex As Exception

                        End Try
                        ' If several markers exist, the last one enumerated wins. If there are
                        ' none, the base point stays at the origin.
                        oPoint = obpoint.Position
                    Else
                        oDBCllction.Add(Enu.Current)
                    End If
                Else
                    oDBCllction.Add(Enu.Current)
                End If
            Loop
            ' Replace overwrites same-named symbol records in the target with the source versions.
            EditingDocument.Database.Wblock(NewDocument.Database, oDBCllction, oPoint, DuplicateRecordCloning.Replace)
            oTrans.Commit()
        Catch ex As Exception
            oTrans.Abort()
        Finally
            oTrans.Dispose()
            odocLock.Dispose()
        End Try

        If LibraryType.ToUpperInvariant.Equals("SUBSYSTEM") Then
            Dim Selents() As ObjectId = PublicModule.SelectEntities(oActiveDocument)
            Call UpdateHandlesInSelfXdata(oActiveDocument, Selents, Nothing)
        End If
    End Sub


    ''' <summary>
    ''' Fits the viewport to the drawing extents in view space while keeping the viewport's aspect
    ''' ratio.
    ''' </summary>
    Private Sub SetViewportToExtents(ByVal db As Database,
                                     ByVal viewportTableRec As ViewportTableRecord)
        ' First we need to update the extents in the database
        ' according to the actual entities it contains

        db.UpdateExt(True)

        ' The aspect ratio of the viewport
        Dim adjFactor = viewportTableRec.Width / viewportTableRec.Height

        ' Builds the world-to-view matrix by placing the view plane at the target, applying the
        ' negative twist, and then inverting the result.
        Dim eyeVec = viewportTableRec.ViewDirection
        Dim acMat = Matrix3d.PlaneToWorld(eyeVec)
        acMat = Matrix3d.Displacement(viewportTableRec.Target - Point3d.Origin) * acMat
        acMat = Matrix3d.Rotation(-viewportTableRec.ViewTwist, viewportTableRec.ViewDirection, viewportTableRec.Target) * acMat
        acMat = acMat.Inverse()
        Dim aclimMin As New Point3d(db.Limmin.X, db.Limmin.Y, 0.0)
        Dim aclimMax As New Point3d(db.Limmax.X, db.Limmax.Y, 0.0)

        ' Get the extents of the database in view coordinates
        Dim extExt = New Extents3d(db.Extmin, db.Extmax)
        extExt.TransformBy(acMat)

        Dim extWidth As Double = extExt.MaxPoint.X - extExt.MinPoint.X
        Dim ExtHeight As Double = extExt.MaxPoint.Y - extExt.MinPoint.Y
        Dim centerPt As New Point2d((extExt.MaxPoint.X + extExt.MinPoint.X) * 0.5,
                                    (extExt.MaxPoint.Y + extExt.MinPoint.Y) * 0.5)

        ' For example, with aspect 2 and extents 30 wide by 10 tall, 30 > 20, so the height
        ' becomes 15 and the width becomes 30. When the extents are taller than the aspect allows,
        ' they are used as they are.
        If extWidth > ExtHeight * adjFactor Then
            ' Too wide to fit so the height is enlarged
            ExtHeight = extWidth / adjFactor
        End If

        viewportTableRec.Height = ExtHeight
        viewportTableRec.Width = ExtHeight * adjFactor
        viewportTableRec.CenterPoint = centerPt
    End Sub

    ''' <summary>
    ''' Sets the view to dwgheight on both sides, using a centre computed from the given size.
    ''' </summary>
    Private Sub SetViewportToExtentsTest(ByVal SzDoc As Size,
                                     ByVal viewportTableRec As ViewportTableRecord)
        Dim dwgwidth As Double = SzDoc.Width
        Dim dwgheight As Double = SzDoc.Height
        Dim centerPt As New Point2d(dwgwidth / 2, dwgheight / 2)

        viewportTableRec.Height = dwgheight
        viewportTableRec.Width = dwgheight
        viewportTableRec.CenterPoint = centerPt
    End Sub


    ''' <summary>
    ''' Uses the stored Extmin and Extmax as they are, without refreshing them first. Extents from
    ''' (0,0) to (40,20) give a 40 by 20 view centred at (20,10).
    ''' </summary>
    Public Sub ZoomToWindow(acTemp As Document)
        Dim ed As Editor = acTemp.Editor
        Dim db As Database = acTemp.Database
        Dim ptMin As New Point2d(db.Extmin.X, db.Extmin.Y)
        Dim ptMax As New Point2d(db.Extmax.X, db.Extmax.Y)

        Dim view As ViewTableRecord = ed.GetCurrentView()

        Using tr As Transaction = db.TransactionManager.StartTransaction()
            view.Width = ptMax.X - ptMin.X
            view.Height = ptMax.Y - ptMin.Y
            view.CenterPoint = New Point2d(ptMin.X + (view.Width / 2.0), ptMin.Y + (view.Height / 2.0))

            ed.SetCurrentView(view)
            tr.Commit()
        End Using
    End Sub


    ''' <summary>
    ''' Only the first viewport record named "*Active" is changed, and only after the document has
    ''' been locked for writing.
    ''' </summary>
    Private Sub ModelZoomExtents(acTempDoc As Document, SzDoc As Size)
        Dim acCurDb As Database = acTempDoc.Database
        Dim acDocEd As Editor = acTempDoc.Editor

        Dim doclock As DocumentLock = acTempDoc.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
        Dim Trans As Transaction = acCurDb.TransactionManager.StartTransaction()
        Try
            ' Get the viewport table from the drawing database
            Dim acVportTbl As ViewportTable = Trans.GetObject(acCurDb.ViewportTableId,
                                                              OpenMode.ForRead)

            ' Loop through all the viewports to find the active one
            For Each acObjId As ObjectId In acVportTbl
                Dim acVportTblRec As ViewportTableRecord =
                    Trans.GetObject(acObjId, OpenMode.ForRead)

                If acVportTblRec.Name = "*Active" Then
                    ' The on-screen tiled viewport state is copied into the record before editing
                    ' and copied back afterwards, so the new view is displayed without a
                    ' regeneration.
                    acDocEd.UpdateTiledViewportsInDatabase()
                    acVportTblRec.UpgradeOpen()
                    SetViewportToExtentsTest(SzDoc, acVportTblRec)
                    acDocEd.UpdateTiledViewportsFromDatabase()

                    Exit For
                End If
            Next
            Trans.Commit()

        Catch ex As Exception
            Trans.Abort()
        Finally
            Trans.Dispose()
            doclock.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Returns True when the text carries xdata under a registered application name containing "ID"
    ''' or "Function". Contains is case-sensitive, so a name such as "id" does not match.
    ''' </summary>
    Private Function IsSolenoidTextEntity(blkEntity As DBText) As Boolean
        Dim oActDocument As Document = ApplicationServices.Application.DocumentManager.MdiActiveDocument
        If Not blkEntity.XData Is Nothing Then
            Dim oRbuf As ResultBuffer = blkEntity.XData
            For Each tVal As TypedValue In oRbuf
                ' Group code 1001 entries are the registered application names that start each
                ' application's block within the entity's xdata.
                If tVal.TypeCode = 1001 Then
                    If tVal.Value.ToString.Contains("ID") Then
                        Dim oExbuf As ResultBuffer = blkEntity.GetXDataForApplication(tVal.Value.ToString)
                        If oExbuf IsNot Nothing Then
                            Return True
                        End If
                    End If
                    If tVal.Value.ToString.Contains("Function") Then
                        Dim oExbuf As ResultBuffer = blkEntity.GetXDataForApplication(tVal.Value.ToString)
                        If oExbuf IsNot Nothing Then
                            Return True
                        End If
                    End If
                End If
            Next
        End If
        Return False
    End Function

End Class

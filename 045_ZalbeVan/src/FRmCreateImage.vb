Imports System.Drawing.Drawing2D
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Interop
Imports Autodesk.AutoCAD.Interop.Common
Imports Autodesk.AutoCAD.ApplicationServices
Imports System.IO
Imports System.Math
Imports System.Drawing.Imaging

''' <summary>
''' Turns every drawing in a chosen folder into a cropped single-colour image saved beside it under
''' the same name with a .gif extension. The CreateImage command shows this form modelessly; the
''' form restores and remembers the last folder and shows a recursive count of its .dwg files.
''' OK_Click picks which folders to process and FileInfo opens each drawing, purges it, hides helper
''' layers, erases attribute definitions, hands it to FAddSymbol.SaveImage and discards the changes.
''' CaptureImage and CreatePreviewImage size the drawing window, recolour the symbol, zoom, export a
''' bitmap and crop its white border through RemoveWhiteSpaceFromImage and GetNonWhitePixel. The
''' drawing-level steps share no fields; each one works on the Document it is given.
''' </summary>
Public Class FRmCreateImage


    ''' <summary>
    ''' Registers the CreateImage command. ShowModelessDialog keeps AutoCAD usable while the form is
    ''' open, and clearing oForm only drops the local reference, not the shown form.
    ''' </summary>
    <CommandMethod("CreateImage")>
    Public Shared Sub CreateImage()
        Dim oForm As New FRmCreateImage
        If Not oForm Is Nothing Then
            Autodesk.AutoCAD.ApplicationServices.Application.ShowModelessDialog(oForm)
            oForm = Nothing
        End If

    End Sub

    Private Sub Browse_Click(sender As Object, e As EventArgs) Handles Browse.Click
        ' Starts the dialog in the folder already typed, so browsing continues from the remembered
        ' path.
        FolderBrowserDialog1.SelectedPath = TextBox1.Text

        If Me.FolderBrowserDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
            TextBox1.Text = Me.FolderBrowserDialog1.SelectedPath
            ' The count is refreshed only when a folder is actually chosen; Cancel leaves the text
            ' and label unchanged.
            CheckForFiles()
        End If

    End Sub

    Private Sub CheckForFiles()
        Dim MySubDir As DirectoryInfo = New DirectoryInfo(TextBox1.Text)
        ' Counts .dwg files in all subfolders too, which is wider than what FileInfo processes:
        ' that method only reads the top level of each folder it is given.
        Dim MyFiles() As FileInfo = MySubDir.GetFiles("*.dwg", SearchOption.AllDirectories)
        Label1.Text = "Total No. of Files = " & MyFiles.Length
        Label1.Visible = True
        MyFiles = Nothing
    End Sub

    Private Sub OK_Click(sender As Object, e As EventArgs) Handles OK.Click
        ' The path is saved before any drawing is opened, so it is remembered even if processing
        ' stops early.
        My.Settings.RememberLastPath = TextBox1.Text
        My.Settings.Save()
        Dim SourcePath As String = TextBox1.Text
        Dim mySubDir As System.IO.DirectoryInfo = New System.IO.DirectoryInfo(SourcePath)
        ' With subfolders present, files sitting directly in the chosen folder are not passed to
        ' FileInfo in the leaf branch below; only folders with no subfolders of their own are.
        If mySubDir.GetDirectories.Count > 0 Then
            Dim SubFolderName As String
            Dim fullFolderPath As String
            For Each subdr As System.IO.DirectoryInfo In mySubDir.GetDirectories()
                ' A leaf folder such as Root\Valves with no children is processed as a whole.
                If subdr.GetDirectories.Length = 0 Then
                    fullFolderPath = subdr.FullName
                    SubFolderName = subdr.Name
                    FileInfo(subdr)
                Else
                    For Each subdr2 As System.IO.DirectoryInfo In subdr.GetDirectories()
                        fullFolderPath = subdr2.FullName
                        SubFolderName = subdr2.Name
                        FileInfo(subdr2)
                    Next subdr2
                End If
            Next subdr
        Else
            ' A folder without subfolders is processed directly.
            Dim SubSourcePath As System.IO.DirectoryInfo = New System.IO.DirectoryInfo(SourcePath)
            FileInfo(SubSourcePath)
        End If
        ' Closes only after every drawing has been handled, because FileInfo works synchronously.
        Me.Close()
    End Sub

    Private Sub FileInfo(ByVal SubDir As DirectoryInfo)
        ' One FAddSymbol instance is created per folder and reused for every drawing in it.
        FAddSymbol.SetResourceManager(New VestLocalization.ResManager)
        Dim WorkFrm As New FAddSymbol("test", False)
        Dim dir As DirectoryInfo = SubDir
        Dim filesInDir As FileInfo()
        Dim file As FileInfo
        Dim FileFullName As String
        Dim acTempDoc As Document = Application.DocumentManager.MdiActiveDocument
        Dim docMgr As DocumentCollection = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager
        ' GetFiles without a search option lists only this folder, not its subfolders.
        filesInDir = dir.GetFiles()
        For Each file In filesInDir
            FileFullName = Path.Combine(dir.FullName, file.Name)
            ' The test is case-sensitive and matches anywhere in the path, so "A.DWG" is skipped.
            If FileFullName.Contains(".dwg") Then
                Try
                    ' The second argument False opens the drawing for writing, which the purge,
                    ' layer and erase steps need.
                    acTempDoc = Nothing
                    acTempDoc = docMgr.Open(FileFullName, False)

                    ' Purging runs before attribute definitions are erased, and both run before
                    ' the image is made.
                    ClearUnrefedBlocks(acTempDoc)
                    RemoveAttriDef(acTempDoc)

                    ' Swaps only the last extension, so "Pump.dwg" becomes "Pump.gif" in the same
                    ' folder.
                    FileFullName = Path.ChangeExtension(FileFullName, ".gif")

                    WorkFrm.SaveImage(acTempDoc, FileFullName)


                    ' Discarding means the tidying edits are never written back to the source
                    ' drawing.
                    acTempDoc.CloseAndDiscard()
                Catch Ex As Autodesk.AutoCAD.Runtime.Exception
                    ' Only AutoCAD exceptions are caught; the message is shown and the loop moves
                    ' on to the next file.
                    MsgBox(Ex.Message)
                    If acTempDoc IsNot Nothing Then
                        Try
                            acTempDoc.CloseAndDiscard()
                        Catch
                        End Try
                    End If
                End Try
            End If
        Next
        file = Nothing
        dir = Nothing

    End Sub

    Public Sub ClearUnrefedBlocks(ByVal acdoc As Document)

        ' The Document argument is not used; PurgeAll acts on whatever drawing the ActiveX
        ' application reports as active.
        Dim acadDoc As AcadDocument = Application.AcadApplication.ActiveDocument
        If acadDoc IsNot Nothing Then
            acadDoc.PurgeAll()
        End If
    End Sub


    ''' <summary>
    ''' Makes model space single-colour and turns off the PORT_SYM layer, all in one transaction
    ''' that is committed at the end.
    ''' </summary>
    Friend Sub ChangeSymbolToNonColor(ByVal CurrentDocs As Document)
        Using acTrans As Transaction = CurrentDocs.Database.TransactionManager.StartTransaction
            Dim acBlkTbl As BlockTable = acTrans.GetObject(CurrentDocs.Database.BlockTableId, OpenMode.ForRead)
            Dim acLockDoc0 As DocumentLock = CurrentDocs.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
            Dim acBlkTblRec As BlockTableRecord = acTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
            Dim Blkenum As BlockTableRecordEnumerator = acBlkTblRec.GetEnumerator
            Dim BlkObj As Entity
            While Blkenum.MoveNext
                BlkObj = acTrans.GetObject(Blkenum.Current, OpenMode.ForWrite)
                ' Every top-level entity gets colour index 7, the value used throughout this file
                ' for the single-colour look.
                BlkObj.Color = Autodesk.AutoCAD.Colors.Color.FromColorIndex(Autodesk.AutoCAD.Colors.ColorMethod.None, 7)
                If TypeOf (BlkObj) Is BlockReference Then
                    ' Block references also need their attributes and definition contents
                    ' recoloured, which the colour property of the reference alone does not reach.
                    ChangeBlockEnityColorToMonoChrome(acTrans, BlkObj)
                End If
            End While
            If BlkObj IsNot Nothing Then BlkObj.Dispose()

            Dim acLyrTbl As LayerTable
            acLyrTbl = acTrans.GetObject(CurrentDocs.Database.LayerTableId, OpenMode.ForRead)

            For Each acObjId As ObjectId In acLyrTbl
                Dim acLyrTblRec As LayerTableRecord
                acLyrTblRec = acTrans.GetObject(acObjId, OpenMode.ForRead)
                ' This comparison is case-sensitive, unlike the layer check in RemoveAttriDef.
                If acLyrTblRec.Name = "PORT_SYM" Then
                    ' The layer record was opened for read, so it must be upgraded before IsOff
                    ' can be set.
                    acLyrTblRec.UpgradeOpen()
                    acLyrTblRec.IsOff = True
                    acLyrTblRec.DowngradeOpen()
                End If

                acLyrTblRec.Dispose()
            Next
            acTrans.Commit()
            acLockDoc0.Dispose()
        End Using
    End Sub

    ''' <summary>
    ''' Recolours a block reference, its attribute references and every entity in its block
    ''' definition, recursing into nested references. Because the definition itself is changed,
    ''' every insert of that block in the drawing is affected.
    ''' </summary>
    Private Sub ChangeBlockEnityColorToMonoChrome(ByVal acTrans As Transaction, ByVal Blkref As BlockReference)
        Blkref.Color = Autodesk.AutoCAD.Colors.Color.FromColorIndex(Autodesk.AutoCAD.Colors.ColorMethod.None, 7)

        Dim AttCol As AttributeCollection = Blkref.AttributeCollection
        For i As Integer = 0 To AttCol.Count - 1
            ' Attributes are separate objects, so each one is opened for write through the same
            ' transaction.
            Dim acAttRef As AttributeReference = acTrans.GetObject(AttCol(i), OpenMode.ForWrite)
            acAttRef.Color = Autodesk.AutoCAD.Colors.Color.FromColorIndex(Autodesk.AutoCAD.Colors.ColorMethod.None, 7)
            acAttRef.DowngradeOpen()
            acAttRef.Dispose()
        Next i

        ' Opening the definition for write inside the caller's transaction means the caller's
        ' Commit saves these changes too.
        Dim acBlkTblRec As BlockTableRecord = acTrans.GetObject(Blkref.BlockTableRecord, OpenMode.ForWrite)
        Dim Blkenum As BlockTableRecordEnumerator = acBlkTblRec.GetEnumerator
        While Blkenum.MoveNext
            Dim ent As Entity = acTrans.GetObject(Blkenum.Current, OpenMode.ForWrite)
            ent.Color = Autodesk.AutoCAD.Colors.Color.FromColorIndex(Autodesk.AutoCAD.Colors.ColorMethod.None, 7)
            If TypeOf (ent) Is BlockReference Then
                ' Nested references are handled depth-first before the next entity of this
                ' definition is visited.
                ChangeBlockEnityColorToMonoChrome(acTrans, ent)
            End If

            ent.DowngradeOpen()
            ent.Dispose()
        End While
        acBlkTblRec.DowngradeOpen()
        acBlkTblRec.Dispose()
    End Sub


    ''' <summary>
    ''' Turns off the listed helper layers and erases every attribute definition lying directly in
    ''' model space, so neither shows in the image. On an AutoCAD exception the transaction is
    ''' aborted and nothing is changed.
    ''' </summary>
    Private Sub RemoveAttriDef(ByVal acDoc As Document)
        Dim acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction
        Dim acLockDoc0 As DocumentLock = acDoc.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
        Try
            Dim acBlkTbl As BlockTable = acTrans.GetObject(acDoc.Database.BlockTableId, OpenMode.ForRead)
            Dim acBlkTblRec As BlockTableRecord = acTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
            Dim BlkObjEnum As BlockTableRecordEnumerator = acBlkTblRec.GetEnumerator()
            Dim BlkObj As Entity
            Dim Scanning As Boolean = True
            Dim acLyrTbl As LayerTable
            acLyrTbl = acTrans.GetObject(acDoc.Database.LayerTableId, OpenMode.ForRead)
            Dim LayArray() As String = New String() {"HYD_ADJ_HID", "HYD_ADJ_HID"}
            For Each acObjId As ObjectId In acLyrTbl
                Dim acLyrTblRec As LayerTableRecord
                acLyrTblRec = acTrans.GetObject(acObjId, OpenMode.ForWrite)
                ' Names are compared after upper-casing, so any casing of the layer name matches.
                If acLyrTblRec.Name.ToUpper = LayArray(0).ToUpper Or acLyrTblRec.Name.ToUpper = LayArray(1).ToUpper Then
                    acLyrTblRec.IsOff = True
                End If
            Next

            While BlkObjEnum.MoveNext
                BlkObj = acTrans.GetObject(BlkObjEnum.Current, OpenMode.ForWrite)
                ' Only model-space entities are checked; attribute definitions inside block
                ' definitions are kept.
                If TypeOf (BlkObj) Is AttributeDefinition Then
                    Dim acAttDef As AttributeDefinition = BlkObj
                    acAttDef.Erase()
                End If
            End While
            acTrans.Commit()
        Catch Ex As Autodesk.AutoCAD.Runtime.Exception
            acTrans.Abort()
        Finally
            ' The lock and the transaction are released in Finally, whether the method commits or
            ' aborts.
            acLockDoc0.Dispose()
            acTrans.Dispose()
        End Try


    End Sub


    ''' <summary>
    ''' Returns {width, height} of the merged extents of all visible model-space entities. For
    ''' example, entities spanning X 2 to 10 and Y 1 to 5 give {8, 4}.
    ''' </summary>
    Private Function GetBoundingBoxScale(ByVal acDoc As Document) As List(Of Double)
        Dim acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction
        Dim acLockDoc0 As DocumentLock = acDoc.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
        Try
            Dim acBlkTbl As BlockTable = acTrans.GetObject(acDoc.Database.BlockTableId, OpenMode.ForRead)
            Dim BlkObj As Entity
            Dim acBlkTblRec As BlockTableRecord = acTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
            Dim BlkObjEnum As BlockTableRecordEnumerator = acBlkTblRec.GetEnumerator
            Dim Scanning = True

            Dim maxX As Double
            Dim minX As Double
            Dim maxY As Double
            Dim minY As Double
            Dim count As Integer = 0
            Dim hasBounds As Boolean = False
            While BlkObjEnum.MoveNext
                BlkObj = acTrans.GetObject(BlkObjEnum.Current, OpenMode.ForWrite)
                ' Hidden entities are left out so they do not widen the box.
                If BlkObj.Visible = True Then
                    Dim acExtents As Extents3d = BlkObj.GeometricExtents

                    ' The first visible entity sets the bounds; later ones only widen them.
                    If Not hasBounds Or maxX < acExtents.MaxPoint.X Then maxX = acExtents.MaxPoint.X
                    If Not hasBounds Or minX > acExtents.MinPoint.X Then minX = acExtents.MinPoint.X
                    If Not hasBounds Or maxY < acExtents.MaxPoint.Y Then maxY = acExtents.MaxPoint.Y
                    If Not hasBounds Or minY > acExtents.MinPoint.Y Then minY = acExtents.MinPoint.Y
                    hasBounds = True


                End If
                count += 1
            End While

            ' The transaction is disposed in Finally without Commit; the method only reads values.
            Return (New List(Of Double) From {maxX - minX, maxY - minY})

        Catch Ex As Autodesk.AutoCAD.Runtime.Exception
            ' No Return follows, so after an AutoCAD exception the caller receives Nothing.
            acTrans.Abort()
        Finally
            acLockDoc0.Dispose()
            acTrans.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Linear scan for the smallest value; the array must hold at least one element, since index 0
    ''' is read first and an empty array throws.
    ''' </summary>
    Private Function MinBoundX(ByVal MinXBounds As double()) As Double
        Dim MinBound As Double = MinXBounds(0)
        If MinXBounds.Length > 1 Then
            For i As Integer = 1 To MinXBounds.Length - 1
                If MinBound > MinXBounds(i) Then
                    MinBound = MinXBounds(i)
                End If
            next
        end if
        return MinBound
    End Function

    ''' <summary>
    ''' Same scan as MinBoundX, applied to Y values.
    ''' </summary>
    Private Function MinBoundY(ByVal MinYBounds As double()) As Double
        Dim MinBound As Double = MinYBounds(0)
        If MinYBounds.Length > 1 Then
            For i As Integer = 1 To MinYBounds.Length - 1
                If MinBound > MinYBounds(i) Then
                    MinBound = MinYBounds(i)
                End If
            next

        end if
        return MinBound
    End Function

    ''' <summary>
    ''' Linear scan for the largest value, with the same non-empty requirement.
    ''' </summary>
    Private Function MaxBoundX(ByVal MaxXBounds As double()) As Double
        Dim MaxBound As Double = MaxXBounds(0)
        If MaxXBounds.Length > 1 Then
            For i As Integer = 1 To MaxXBounds.Length - 1
                If MaxBound < MaxXBounds(i) Then
                    MaxBound = MaxXBounds(i)
                End If
            next

        end if
        return MaxBound
    End Function
    ''' <summary>
    ''' Same scan as MaxBoundX, applied to Y values.
    ''' </summary>
    Private Function MaxBoundY(ByVal MaxYBounds As double()) As Double
        Dim MaxBound As Double = MaxYBounds(0)
        If MaxYBounds.Length > 1 Then
            For i As Integer = 1 To MaxYBounds.Length - 1
                If MaxBound < MaxYBounds(i) Then
                    MaxBound = MaxYBounds(i)
                End If
            next

        end if
        return MaxBound
    End Function

    ''' <summary>
    ''' Makes a cropped image of the whole drawing: recolour, white background, size the window from
    ''' the symbol's extents, zoom, export a BMP, crop it, save the image and restore the
    ''' background. Any failure is swallowed by the outer Catch, so no image and no message result.
    ''' The width and height arguments are not read.
    ''' </summary>
    Public Sub CaptureImage(ByVal acTempDoc As Document, ByVal GifFileFullName As String, ByVal width as Integer, ByVal height as Integer)
        Dim a As UInteger
        Try
            ChangeSymbolToNonColor(acTempDoc)
            Try
                ' The current background colour is kept in a so it can be put back after the
                ' export.
                a = Application.Preferences.Display.GraphicsWinModelBackgrndColor
                Application.Preferences.Display.GraphicsWinModelBackgrndColor = Convert.ToUInt32(System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.White))
            Catch Ex As System.Exception
            End Try

            Dim v1 As List(Of Double) = GetBoundingBoxScale(acTempDoc)
            dim sx as double = v1(0)
            dim sy as double = v1(1)
            Dim enlargeFactor As double
            ' Small symbols get more magnification. For example, 1 by 1 gives 12, 20 by 5 gives 3
            ' (because 20 > 16), and 40 by 10 gives 1.3.
            If sx < 1.5 And sy < 1.5 Then
                enlargeFactor = 12
            ElseIf (sy = 2 And sx < 3) Then
                enlargeFactor = 8
            ElseIf sx > 32 or sy > 32 Then
                enlargeFactor = 1.3
            ElseIf sx > 16 or sy > 16 Then
                enlargeFactor = 3
            ElseIf sy > 10 or sx > 10 Then
                enlargeFactor = 5
            Else
                enlargeFactor = 9
            End If
              
            
            Dim AcadApp As AcadApplication = Application.AcadApplication
            Dim acadDoc As AcadDocument = AcadApp.ActiveDocument
            Dim intWidth As Integer
            Dim intHeight As Integer
            ' Window size in pixels: 10 by 20 with factor 3 gives 128 wide and 60 high, while 40
            ' by 10 gives 80 wide (40 times 2) and 64 high. A side of exactly 16 or 32 falls
            ' through to the 128 by 64 default.
            If sy > 16 And sx > 32 Then
                intHeight = CInt(sy * enlargeFactor)
                intWidth = CInt(sx * enlargeFactor)
            ElseIf sy > 16 And sx < 32 Then
                intHeight = CInt(sy * enlargeFactor)
                intWidth = 128
            ElseIf sy < 16 And sx > 32  Then
                intHeight = 64
                intWidth = CInt((sx * 2))
            Else
                intHeight = 64
                intWidth = 128
            End If

            dim zFactor as Double

            ' The zoom factor compares the enlarged size along the limiting axis with the window.
            ' For 40 by 10, 40 is more than 20, so sx becomes 52 and zFactor is 52/80 = 0.65.
            If sx < 2*sy or sx = 2*sy Then
                sy = sy*enlargeFactor
                zFactor = sy/intHeight
            Else
                sx = sx*enlargeFactor
                zFactor = sx/intWidth
            End If
            ' Set the size of the window...
            Dim sz As New System.Windows.Size(intWidth, intHeight)
            acTempDoc.Window.DeviceIndependentSize = sz

            ' Retrieve the size of the Document area back from
            ' the Document to verify it was set
            Dim at As System.Windows.Size = acTempDoc.Window.DeviceIndependentSize

            ' Simply to refresh the Document within the newly
            ' sized window area...
            acTempDoc.Editor.Regen()
            ' A larger linetype scale is set before the zoom so dashed lines still read at preview
            ' size.
            Autodesk.AutoCAD.ApplicationServices.Core.Application.SetSystemVariable("LTSCALE", 4)
            ' Zoom extents first, so the later relative zoom starts from the whole drawing.
            acadDoc.SendCommand("_ZOOM" & vbCr & "_E" & vbCr)

            Dim selectAllResult As PromptSelectionResult = acTempDoc.Editor.SelectAll()

            ' Capped at 1, so the relative zoom "0.65x" only zooms out from extents and never in.
            If zFactor > 1 Then
                zFactor = 1
            End If
            acadDoc.SendCommand("ZOOM" & vbCr & "_Scale" & vbCr & zFactor.ToString(System.Globalization.CultureInfo.InvariantCulture) & "x" & vbCr)
            acTempDoc.Editor.Regen()
            acadDoc.Regen(AcRegenType.acActiveViewport)

            ' Any set left from an earlier run is deleted, because adding a selection set under an
            ' existing name fails.
            If Not acadDoc.SelectionSets() Is Nothing Then
                For Each MySsets As AcadSelectionSet In acadDoc.SelectionSets
                    If MySsets.Name = "EXportImage" Then
                        MySsets.Delete()
                        Exit For
                    End If
                Next
            End If
            Dim exSelSet As AcadSelectionSet = acadDoc.SelectionSets.Add("EXportImage")
            ' Every model-space entity is added, so the export covers the whole drawing.
            Dim selEntArray(acadDoc.ModelSpace.Count - 1) As Autodesk.AutoCAD.Interop.Common.AcadEntity
            Dim i As Integer
            For i = 0 To acadDoc.ModelSpace.Count - 1
                selEntArray.SetValue(acadDoc.ModelSpace.Item(i), i)
            Next
            exSelSet.AddItems(selEntArray)
            ' Derives the image name from the drawing name, then a .bmp name for the temporary
            ' export.
            GifFileFullName = GifFileFullName.Replace(".dwg", ".gif")
            Dim gifNoExtension As String = GifFileFullName.Replace(".gif", ".bmp")
            acadDoc.Export(gifNoExtension, "BMP", exSelSet)
            exSelSet.Delete()
            exSelSet = Nothing
            acadDoc = Nothing
            ' The file read back is the export name with ".bmp" appended.
            Dim fsBitmap As New System.IO.FileStream(gifNoExtension + ".bmp", FileMode.Open, FileAccess.Read)
            ' RemoveWhiteSpaceFromImage copies the pixels into a new Bitmap, so the stream can be
            ' closed and the temporary file deleted afterwards.
            Dim bImage As System.Drawing.Image
            Try
                Using srcImage As System.Drawing.Image = System.Drawing.Image.FromStream(fsBitmap)
                    bImage = RemoveWhiteSpaceFromImage(srcImage)
                End Using
            Finally
                fsBitmap.Close()
                fsBitmap.Dispose()
            End Try
            System.IO.File.Delete(gifNoExtension + ".bmp")
            bImage.Save(GifFileFullName, ImageFormat.Gif)
            bImage.Dispose()

            Try
                ' Puts the saved background colour back, then sets it to black before closing the
                ' drawing.
                Application.Preferences.Display.GraphicsWinModelBackgrndColor = a
            Catch Ex As System.Exception
            End Try

            Try
                Application.Preferences.Display.GraphicsWinModelBackgrndColor = Convert.ToUInt32(System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.Black))
                acTempDoc.CloseAndDiscard()
            Catch Ex As System.Exception

            End Try
        Catch Ex As System.Exception
        End Try
    End Sub


    ''' <summary>
    ''' Captures a preview through CapturePreviewImage instead of exporting. The window is always
    ''' set to 51 by 120 whatever size is passed. The white background set here is not restored
    ''' afterwards.
    ''' </summary>
    Public Sub CreatePreviewImage(ByVal acTempDoc As Document, ByVal GifFullName As String, ByVal owidth As Integer, ByVal oheight As Integer)
        ChangeSymbolToNonColor(acTempDoc)

        Try
            Dim ab As UInteger = Application.Preferences.Display.GraphicsWinModelBackgrndColor
            Application.Preferences.Display.GraphicsWinModelBackgrndColor = Convert.ToUInt32(System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.White))
        Catch Ex As System.Exception
        End Try


        If Not acTempDoc Is Nothing Then
            ' Set the size of the window...
            oheight = 120
            owidth = 51
            Dim sz As New System.Windows.Size(owidth, oheight)
            acTempDoc.Window.DeviceIndependentSize = sz

            ' Retrieve the size of the Document area back from
            ' the Document to verify it was set
            Dim at As System.Windows.Size = acTempDoc.Window.DeviceIndependentSize

            ' Simply to refresh the Document within the newly
            ' sized window area...
            acTempDoc.Editor.Regen()
            Autodesk.AutoCAD.ApplicationServices.Core.Application.SetSystemVariable("LTSCALE", 4)
            Dim acadDoc As AcadDocument = Application.AcadApplication.ActiveDocument
            acadDoc.SendCommand("_ZOOM" & vbCr & "_E" & vbCr)
            acTempDoc.Editor.Regen()
            acadDoc.Regen(AcRegenType.acActiveViewport)


            Dim bmp As Bitmap = acTempDoc.CapturePreviewImage(Convert.ToUInt32(sz.Width), Convert.ToUInt32(sz.Height))
            ' Drops the file's extension, so "Pump.dwg" yields "Pump", to which ".gif" is
            ' added.
            Dim AArray As String() = {Path.ChangeExtension(GifFullName, Nothing)}

            bmp.Save(AArray(0) + ".gif", ImageFormat.Gif)
            bmp.Dispose()
            ' The saved GIF is reopened, cropped and written over itself; the stream is closed
            ' first so the file can be overwritten.
            Dim fsBitmap As New System.IO.FileStream(AArray(0) + ".gif", FileMode.Open, FileAccess.Read)
            Dim bImage As System.Drawing.Image = RemoveWhiteSpaceFromImage(System.Drawing.Image.FromStream(fsBitmap))
            fsBitmap.Close()
            fsBitmap.Dispose()
            bImage.Save(AArray(0) + ".gif")
            bImage.Dispose()


        End If
    End Sub

    ''' <summary>
    ''' Crops to the non-white area using the four edge scans. For a 100 by 50 image with ink in
    ''' columns 20 to 60 and rows 10 to 30, the scans give leftX 19, rightX 61, bottomY 9 and topY
    ''' 31, so the rectangle is (19, 9, 42, 22). That keeps a one-pixel white margin at the left and
    ''' top only.
    ''' </summary>
    Friend Function RemoveWhiteSpaceFromImage(ByVal myImage As System.Drawing.Image) As System.Drawing.Bitmap

        ' Cast the image to a Bitmap object
        Dim myBitmap As System.Drawing.Bitmap = New System.Drawing.Bitmap(myImage)
        Dim topY As Integer = GetNonWhitePixel(myBitmap, 3)
        Dim leftX As Integer = GetNonWhitePixel(myBitmap, 2)
        Dim bottomY As Integer = GetNonWhitePixel(myBitmap, 1)
        Dim rightX As Integer = GetNonWhitePixel(myBitmap, 4)

        Try
            Dim imgRectangle As System.Drawing.Rectangle = _
                New System.Drawing.Rectangle(leftX, bottomY, rightX - leftX, topY - bottomY)

            ' An all-white image makes every scan return 0, so the width is 0 and the uncropped
            ' copy is returned.
            If imgRectangle.Width > 0 And imgRectangle.Height > 0 Then
                Return myBitmap.Clone(imgRectangle, myImage.PixelFormat)
            Else
                Return myBitmap
            End If
        Catch Ex As Autodesk.AutoCAD.Runtime.Exception
            Return myBitmap
        End Try

    End Function

    ''' <summary>
    ''' Finds a crop edge: side 1 scans rows from the top, side 2 columns from the left, side 3 rows
    ''' from the bottom, and side 4 columns from the right. The result steps one pixel outward from
    ''' the first ink found. A pixel counts as white only when R, G and B are all 255, since only
    ''' then do the three Hex strings join into six characters "FFFFFF"; alpha is ignored and
    ''' near-white counts as ink.
    ''' </summary>
    Private Function GetNonWhitePixel(ByVal objBmp As System.Drawing.Bitmap, ByVal SideIndex As Integer) As Integer

        'Declare common variable
        Dim pixelColor As System.Drawing.Color
        Dim x As Integer
        Dim y As Integer

        Select Case SideIndex
            Case 1
                For y = 0 To objBmp.Height - 1
                    For x = 0 To objBmp.Width - 1
                        pixelColor = objBmp.GetPixel(x, y)
                        If Not Hex(pixelColor.R) & Hex(pixelColor.G) & Hex(pixelColor.B) = "FFFFFF" Then

                            If y = 0 Then
                                Return y
                            Else
                                Return y - 1
                            End If
                        End If
                    Next
                Next

            Case 2
                For x = 0 To objBmp.Width - 1
                    For y = 0 To objBmp.Height - 1
                        pixelColor = objBmp.GetPixel(x, y)
                        If Not Hex(pixelColor.R) & Hex(pixelColor.G) & Hex(pixelColor.B) = "FFFFFF" Then

                            If x = 0 Then
                                Return x
                            Else
                                Return x - 1
                            End If
                        End If
                    Next
                Next

            Case 3
                For y = objBmp.Height - 1 To 0 Step -1
                    For x = 0 To objBmp.Width - 1
                        pixelColor = objBmp.GetPixel(x, y)

                        If Not Hex(pixelColor.R) & Hex(pixelColor.G) & Hex(pixelColor.B) = "FFFFFF" Then
                            If y = objBmp.Height - 1 Then
                                ' Ink on the last row returns Height, so the rectangle reaches the
                                ' bottom edge exactly.
                                Return objBmp.Height
                            Else
                                Return y + 1
                            End If
                        End If

                    Next
                Next
                ' No ink at all returns 0; sides 1, 2 and 4 reach the same result through the
                ' final Return.
                Return 0

            Case 4
                For x = objBmp.Width - 1 To 0 Step -1
                    For y = 0 To objBmp.Height - 1
                        pixelColor = objBmp.GetPixel(x, y)
                        If Not Hex(pixelColor.R) & Hex(pixelColor.G) & Hex(pixelColor.B) = "FFFFFF" Then
                            If x = objBmp.Width - 1 Then
                                Return objBmp.Width
                            Else
                                Return x + 1
                            End If
                        End If
                    Next
                Next

        End Select
        Return 0

    End Function

    Private Sub FRmCreateImage_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Restores the remembered folder and shows the count only if that folder still exists,
        ' since counting a missing folder would throw.
        TextBox1.Text = My.Settings.RememberLastPath
        If Directory.Exists(My.Settings.RememberLastPath) Then
            Label1.Visible = True
            CheckForFiles()
        Else
            Label1.Visible = False
        End If
    End Sub

    Private Sub Cancel_Click(sender As Object, e As EventArgs) Handles Cancel.Click
        Me.Close()
    End Sub
End Class

Imports System.IO
Imports System.Security.Cryptography

Imports Microsoft.VisualBasic.ApplicationServices
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.Interop
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.EditorInput 'Editor, commend
Imports Autodesk.AutoCAD.Colors

Imports System.Threading

Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Interop.Common
Imports Autodesk.AutoCAD.Windows
Imports Autodesk.AutoCAD.Interop.Events

Imports HyDrawCAD2024_Utility

Partial Public Class AddSymbol
    Inherits Form

    ''' <summary>
    ''' Always fits with ZoomToWindowForSubSystem, whatever IsSubsystem holds, and captures at the
    ''' size of this form rather than at owidth by oheight; owidth and oheight only size the limits
    ''' and extents.
    ''' </summary>
    Public Sub AddPreviewImageSubsystem(ByVal acTempDoc As Document, ByVal owidth As UInt32, ByVal oheight As UInt32, ByVal IsPort As Boolean)
        If acTempDoc Is Nothing Then
            Exit Sub
        End If

        Dim acTempDb As Database = acTempDoc.Database
        Dim acTempEditor As Editor = acTempDoc.Editor
        Dim scaleFactorH As Single, scaleFactorV As Single
        ' A Graphics for the zero window handle reports the screen DPI, so 144 DPI gives scaleDpi
        ' 1.5 and 96 DPI gives 1.
        Using SzDoc As Graphics = Graphics.FromHwnd(IntPtr.Zero)
            scaleFactorH = SzDoc.DpiX
            scaleFactorV = SzDoc.DpiY
        End Using

        ' Calculate a multiplier factor to adapat all points in real drawing 
        ' to correct point in dialog
        Dim scaleDpi As Double = scaleFactorH / 96

        ' Limits and extents are written and committed before any zoom, because the zoom methods
        ' read Extmin and Extmax back from this database.
        Using acTempTrans As Transaction = acTempDb.TransactionManager.StartTransaction()
            acTempDb.Limmin = New Autodesk.AutoCAD.Geometry.Point2d(0, 0)
            ' Limmax and Extmax get the same corner: the requested size plus the values
            ' CUtility.ChangeDimValueAccordingToDPI returns for 20 and 40 on this form.
            acTempDb.Limmax = New Autodesk.AutoCAD.Geometry.Point2d(owidth + CUtility.ChangeDimValueAccordingToDPI(20, Me), oheight + CUtility.ChangeDimValueAccordingToDPI(40, Me))

            ' minBoundryExt must hold at least two elements here; with (5, 3) the lower extent
            ' corner becomes (-5, 3, 0), pushed 10 units left.
            acTempDb.Extmin = New Autodesk.AutoCAD.Geometry.Point3d(minBoundryExt(0) - 10, minBoundryExt(1), 0)

            acTempDb.Extmax = New Autodesk.AutoCAD.Geometry.Point3d(owidth + CUtility.ChangeDimValueAccordingToDPI(20, Me), oheight + CUtility.ChangeDimValueAccordingToDPI(40, Me), 0)
            acTempTrans.Commit()
        End Using

        ' LTSCALE is fixed at 4 for the capture instead of the value SetLTS would derive.
        Application.SetSystemVariable("LTSCALE", 4)

        ' The zoom and capture below act on acTempDoc's editor and window, so it is made the
        ' active document and shown before they run.
        Application.DocumentManager.MdiActiveDocument = acTempDoc

        If acTempDoc.Window.Visible = False Then
            acTempDoc.Window.Visible = True
        End If

        ' ZoomToWindowForSubSystem recomputes the extents from the drawing's geometry, so the fit
        ' follows the entities rather than the corners written above.
        ZoomToWindowForSubSystem(acTempDoc)

        ' The port zoom-out runs after the fit because it scales the extents-based view that the
        ' fit has just set.
        If IsPort = True Then
            ZoomToWindowZoomOut65(acTempDoc)
        End If

        Dim winSize As System.Windows.Size = acTempDoc.Window.DeviceIndependentSize
        Dim w As Integer = CType(winSize.Width * scaleDpi, Integer)
        Dim h As Integer = CType(winSize.Height * scaleDpi, Integer)
        Dim sBmp = strGifFilename.Replace(".gif", ".bmp")

        ' Captures at the form's pixel size; w and h are not used by this method.
        Dim bmp As Bitmap = acTempDoc.CapturePreviewImage(CType(Me.Width, UInt32),
            CType(Me.Height, UInt32))
        bmp.Save(sBmp)
        bmp.Dispose()

        ' Ensure the BMP file was created before proceeding
        If System.IO.File.Exists(sBmp) Then
            writeLog("BMP file successfully created at: " & sBmp)


            ' Read the BMP file into memory before deleting it
            Dim gifFilePath As String = strGifFilename
            ' The bitmap file is read fully into memory first, so the image decoded from the
            ' stream holds no lock on the file and the delete below can run.
            Using ms As New System.IO.MemoryStream(System.IO.File.ReadAllBytes(sBmp))
                Using srcImage As Image = Image.FromStream(ms)
                    Using resizedImage As Image = RemoveWhiteSpaceFromImage(srcImage)
                        resizedImage.Save(gifFilePath, System.Drawing.Imaging.ImageFormat.Gif)
                    End Using
                End Using
            End Using

            ' Now that the image is saved, delete the BMP file
            Try
                ' A failed delete is only logged; the GIF has already been saved, so a leftover
                ' BMP does not stop the preview.
                System.IO.File.Delete(sBmp)
            Catch ex As System.IO.IOException
                writeLog("Failed to delete BMP file. It might still be in use.")
            End Try
        Else
            ' When no bitmap appears, no GIF is written or replaced and only a log line records
            ' the failure.
            writeLog("CaptureImage error: BMP file was NOT created.")
        End If
    End Sub

    ''' <summary>
    ''' Same flow as AddPreviewImageSubsystem, but the fit depends on IsSubsystem and the capture
    ''' size comes from the document window scaled by screen DPI and divided by three.
    ''' </summary>
    Public Sub AddPreviewImageSymbol(ByVal acTempDoc As Document, ByVal owidth As UInt32, ByVal oheight As UInt32, ByVal IsPort As Boolean)
        If acTempDoc Is Nothing Then
            Exit Sub
        End If

        Dim acTempDb As Database = acTempDoc.Database
        Dim acTempEditor As Editor = acTempDoc.Editor
        Dim scaleFactorH As Single, scaleFactorV As Single
        Using SzDoc As Graphics = Graphics.FromHwnd(IntPtr.Zero)
            scaleFactorH = SzDoc.DpiX
            scaleFactorV = SzDoc.DpiY
        End Using

        ' Calculate a multiplier factor to adapat all points in real drawing 
        ' to correct point in dialog
        Dim scaleDpi As Double = scaleFactorH / 96

        Using acTempTrans As Transaction = acTempDb.TransactionManager.StartTransaction()
            acTempDb.Limmin = New Autodesk.AutoCAD.Geometry.Point2d(0, 0)
            acTempDb.Limmax = New Autodesk.AutoCAD.Geometry.Point2d(owidth + CUtility.ChangeDimValueAccordingToDPI(20, Me), oheight + CUtility.ChangeDimValueAccordingToDPI(40, Me))

            acTempDb.Extmin = New Autodesk.AutoCAD.Geometry.Point3d(minBoundryExt(0) - 10, minBoundryExt(1), 0)

            acTempDb.Extmax = New Autodesk.AutoCAD.Geometry.Point3d(owidth + CUtility.ChangeDimValueAccordingToDPI(20, Me), oheight + CUtility.ChangeDimValueAccordingToDPI(40, Me), 0)
            acTempTrans.Commit()
        End Using

        Application.SetSystemVariable("LTSCALE", 4)

        Application.DocumentManager.MdiActiveDocument = acTempDoc

        If acTempDoc.Window.Visible = False Then
            acTempDoc.Window.Visible = True
        End If

        ' The field, not a parameter, selects the fit, so it must be set for the current item
        ' before this call.
        If IsSubsystem Then
            ZoomToWindowForSubSystem(acTempDoc)
        Else
            ZoomToWindowSymbol(acTempDoc)
        End If

        If IsPort = True Then
            ZoomToWindowZoomOut65(acTempDoc)
        End If

        Dim winSize As System.Windows.Size = acTempDoc.Window.DeviceIndependentSize

        ' The window's device-independent size is turned into pixels: an 800 by 600 window at 144
        ' DPI gives w 1200 and h 900.
        Dim w As Integer = CType(winSize.Width * scaleDpi, Integer)
        Dim h As Integer = CType(winSize.Height * scaleDpi, Integer)

        Dim sBmp = strGifFilename.Replace(".gif", ".bmp")

        ' With w 1200 and h 900 the capture is 400 by 300; the division yields a Double and CType
        ' rounds it to the nearest whole number, so 1201 / 3 becomes 400.
        Dim bmp As Bitmap = acTempDoc.CapturePreviewImage(CType(w / 3, UInt32),
                    CType(h / 3, UInt32))

        bmp.Save(sBmp)
        bmp.Dispose()

        ' Ensure the BMP file was created before proceeding
        If System.IO.File.Exists(sBmp) Then
            writeLog("BMP file successfully created at: " & sBmp)


            ' Read the BMP file into memory before deleting it
            Dim gifFilePath As String = strGifFilename
            ' Same in-memory read as in AddPreviewImageSubsystem, so the BMP can be deleted after
            ' the GIF is written.
            Using ms As New System.IO.MemoryStream(System.IO.File.ReadAllBytes(sBmp))
                Using srcImage As Image = Image.FromStream(ms)
                    Using resizedImage As Image = RemoveWhiteSpaceFromImage(srcImage)
                        resizedImage.Save(gifFilePath, System.Drawing.Imaging.ImageFormat.Gif)
                    End Using
                End Using
            End Using

            ' Now that the image is saved, delete the BMP file
            Try
                System.IO.File.Delete(sBmp)
            Catch ex As System.IO.IOException
                writeLog("Failed to delete BMP file. It might still be in use.")
            End Try
        Else
            writeLog("CaptureImage error: BMP file was NOT created.")
        End If
    End Sub

    ''' <summary>
    ''' Same flow as AddPreviewImageSymbol, but the capture uses the owidth by oheight passed in,
    ''' the same size that set the limits before the DPI margins were added.
    ''' </summary>
    Public Sub AddPreviewImageport(ByVal acTempDoc As Document, ByVal owidth As UInt32, ByVal oheight As UInt32, ByVal IsPort As Boolean)
        If acTempDoc Is Nothing Then
            Exit Sub
        End If

        Dim acTempDb As Database = acTempDoc.Database
        Dim acTempEditor As Editor = acTempDoc.Editor
        Dim scaleFactorH As Single, scaleFactorV As Single
        Using SzDoc As Graphics = Graphics.FromHwnd(IntPtr.Zero)
            scaleFactorH = SzDoc.DpiX
            scaleFactorV = SzDoc.DpiY
        End Using

        ' Calculate a multiplier factor to adapat all points in real drawing 
        ' to correct point in dialog
        Dim scaleDpi As Double = scaleFactorH / 96

        Using acTempTrans As Transaction = acTempDb.TransactionManager.StartTransaction()
            acTempDb.Limmin = New Autodesk.AutoCAD.Geometry.Point2d(0, 0)
            acTempDb.Limmax = New Autodesk.AutoCAD.Geometry.Point2d(owidth + CUtility.ChangeDimValueAccordingToDPI(20, Me), oheight + CUtility.ChangeDimValueAccordingToDPI(40, Me))

            acTempDb.Extmin = New Autodesk.AutoCAD.Geometry.Point3d(minBoundryExt(0) - 10, minBoundryExt(1), 0)

            acTempDb.Extmax = New Autodesk.AutoCAD.Geometry.Point3d(owidth + CUtility.ChangeDimValueAccordingToDPI(20, Me), oheight + CUtility.ChangeDimValueAccordingToDPI(40, Me), 0)
            acTempTrans.Commit()
        End Using

        Application.SetSystemVariable("LTSCALE", 4)

        Application.DocumentManager.MdiActiveDocument = acTempDoc

        If acTempDoc.Window.Visible = False Then
            acTempDoc.Window.Visible = True
        End If

        If IsSubsystem Then
            ZoomToWindowForSubSystem(acTempDoc)
        Else
            ZoomToWindowSymbol(acTempDoc)
        End If

        If IsPort = True Then
            ZoomToWindowZoomOut65(acTempDoc)
        End If

        Dim winSize As System.Windows.Size = acTempDoc.Window.DeviceIndependentSize

        Dim w As Integer = CType(winSize.Width * scaleDpi, Integer)
        Dim h As Integer = CType(winSize.Height * scaleDpi, Integer)

        Dim sBmp = strGifFilename.Replace(".gif", ".bmp")

        ' owidth and oheight are passed through unchanged, so the bitmap size does not depend on
        ' screen DPI or the window size.
        Dim bmp As Bitmap = acTempDoc.CapturePreviewImage(CType(owidth, UInt32),
                    CType(oheight, UInt32))

        bmp.Save(sBmp)
        bmp.Dispose()

        ' Ensure the BMP file was created before proceeding
        If System.IO.File.Exists(sBmp) Then
            writeLog("BMP file successfully created at: " & sBmp)


            ' Read the BMP file into memory before deleting it
            Dim gifFilePath As String = strGifFilename
            Using ms As New System.IO.MemoryStream(System.IO.File.ReadAllBytes(sBmp))
                Using srcImage As Image = Image.FromStream(ms)
                    Using resizedImage As Image = RemoveWhiteSpaceFromImage(srcImage)
                        resizedImage.Save(gifFilePath, System.Drawing.Imaging.ImageFormat.Gif)
                    End Using
                End Using
            End Using

            ' Now that the image is saved, delete the BMP file
            Try
                System.IO.File.Delete(sBmp)
            Catch ex As System.IO.IOException
                writeLog("Failed to delete BMP file. It might still be in use.")
            End Try
        Else
            writeLog("CaptureImage error: BMP file was NOT created.")
        End If
    End Sub

#Region "Preview Source Codes"

    ''' <summary>
    ''' Works through the COM AcadDocument of the active document: it hides and resizes the window,
    ''' zooms to extents with command strings, exports all model space entities as a BMP, then trims
    ''' it into strGifFilename; any exception ends the method with a log entry.
    ''' </summary>
    Public Sub CaptureImage(ByVal width As Integer, ByVal height As Integer, ByVal IsPort As Boolean)
        Try
            Dim acDoc As Autodesk.AutoCAD.ApplicationServices.Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
            If acDoc Is Nothing Then
                Exit Sub
            End If

            ' The window is hidden here, unlike the AddPreviewImage methods, which make their
            ' document visible before capturing.
            acDoc.Window.Visible = False

            Dim acadDocument As Autodesk.AutoCAD.Interop.AcadDocument = acDoc.GetAcadDocument()
            If acadDocument Is Nothing Then
                Exit Sub
            End If

            Try
                ' The COM window gets the requested size plus the same DPI margins that the
                ' AddPreviewImage methods add to the limits.
                acadDocument.Height = height + CUtility.ChangeDimValueAccordingToDPI(40, Me)
                acadDocument.Width = width + CUtility.ChangeDimValueAccordingToDPI(20, Me)
            Catch ex As Exception
                ' If the DPI helper throws, the plain margins of 40 and 20 are used, so the window
                ' is still sized.
                acadDocument.Height = height + 40
                acadDocument.Width = width + 20
            End Try


            ' Sets the linetype scale of the active document before the zoom so that dashed lines
            ' regenerate at the derived scale.
            SetLTS()
            ' Each vbCr ends one prompt, so this runs ZOOM with the Extents option; the next
            ' command zooms the result to 0.65 times for ports.
            acadDocument.SendCommand("_ZOOM" + vbCr + "_E" + vbCr)

            If IsPort = True Then
                acadDocument.SendCommand("_ZOOM" + vbCr + "0.65x" + vbCr)
            End If

            ' Regenerates every viewport so the export sees the zoomed view and the new linetype
            ' scale.
            acadDocument.Regen(AcRegenType.acAllViewports)

            ' An empty model space exits early, leaving no BMP and no GIF.
            If acadDocument.ModelSpace Is Nothing OrElse acadDocument.ModelSpace.Count = 0 Then
                Return
            End If

            Dim acSSet As AcadSelectionSet = Nothing
            If Not (acadDocument.SelectionSets Is Nothing) Then
                ' Any selection set left from an earlier run under the name "EXportImage" is found
                ' and deleted, so the Add call below never meets an existing set with that name.
                For Each item As AcadSelectionSet In acadDocument.SelectionSets
                    If item.Name = "EXportImage" Then
                        acSSet = item
                        Exit For
                    End If
                Next
            End If

            If Not (acSSet Is Nothing) Then
                acSSet.Delete()
            End If

            acSSet = acadDocument.SelectionSets.Add("EXportImage")

            Dim ObjectCount As Integer = acadDocument.ModelSpace.Count
            ' Builds an array sized to the model space count; since the empty case has already
            ' returned, ObjectCount is at least 1 and the bounds are valid.
            Dim myEnts(0 To ObjectCount - 1) As AcadEntity

            For i As Integer = 0 To ObjectCount - 1
                myEnts(i) = acadDocument.ModelSpace.Item(i)
            Next i

            acSSet.AddItems(myEnts)

            ' Every ".gif" is removed because Export is given a path without extension; the file
            ' is then read back as sBmp plus ".bmp".
            Dim sBmp = strGifFilename.Replace(".gif", String.Empty)


            ' Only the entities in the selection set are exported, in BMP format; the set is
            ' deleted straight after, so it never outlives this call.
            acadDocument.Export(sBmp, "BMP", acSSet)
            acSSet.Delete()
            acSSet = Nothing
            acadDocument = Nothing

            ' Give the file system a moment to release the file
            Thread.Sleep(200)

            ' The stream is closed right after decoding, before the delete below, so the file is
            ' no longer held by this stream when it is removed.
            Dim sourceStream As FileStream = New FileStream(sBmp & ".bmp", FileMode.Open, FileAccess.Read)
            Dim resizedImage As Image = RemoveWhiteSpaceFromImage(Image.FromStream(sourceStream))
            sourceStream.Close()
            sourceStream.Dispose()

            File.Delete(sBmp & ".bmp")

            ' The trimmed image is written to the GIF path and then disposed.
            resizedImage.Save(strGifFilename, System.Drawing.Imaging.ImageFormat.Gif)
            resizedImage.Dispose()

        Catch ex As Exception
            writeLog("CaptureImage error: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Derives LTSCALE from the first dash of the "DASHED" linetype, matched without regard to
    ''' case; with no such linetype the drawing's current Ltscale is written back unchanged.
    ''' </summary>
    Private Sub SetLTS()
        Dim doc As Document = Application.DocumentManager.MdiActiveDocument
        Dim ltscale As Double = doc.Database.Ltscale

        Using accloseTransa As Transaction = doc.Database.TransactionManager.StartTransaction()
            Try
                Dim linetypeTable As LinetypeTable = DirectCast(accloseTransa.GetObject(doc.Database.LinetypeTableId, OpenMode.ForRead), LinetypeTable)

                For Each ltrId As ObjectId In linetypeTable
                    Dim ltr As LinetypeTableRecord = DirectCast(accloseTransa.GetObject(ltrId, OpenMode.ForRead), LinetypeTableRecord)

                    ' Only the first record named DASHED is used; the loop stops there.
                    If ltr.Name.ToUpperInvariant() = "DASHED" Then
                        Dim dashLength As Double = ltr.DashLengthAt(0)
                        ' The scale makes the first dash two units long on screen: a dash length
                        ' of 0.5 gives 4 and a dash length of 0.25 gives 8.
                        Dim scale As Double = 2 / dashLength
                        ltscale = scale
                        Exit For
                    End If
                Next

                accloseTransa.Commit()
            Catch ex As Exception
                ' On any error while reading linetypes the transaction is aborted and ltscale
                ' keeps whatever value it had reached.
                accloseTransa.Abort()
            End Try
        End Using

        If ltscale > 4 Then
            ltscale = 4
        End If

        ' The derived ltscale is capped at 4, so with a dash length of 0.25 LTSCALE ends at 4.
        Application.SetSystemVariable("LTSCALE", ltscale)
    End Sub

    ''' <summary>
    ''' Sizes the document window to the adjusted size, fits the view exactly to the stored extents
    ''' and writes the capture straight to strGifFilename as GIF, with no whitespace trimming.
    ''' </summary>
    Public Sub CreatePreviewImage(ByVal acTempDoc As Document, ByVal owidth As UInt32, ByVal oheight As UInt32)
        If acTempDoc Is Nothing Then
            Exit Sub
        End If

        ' Worked example: 150 by 100 becomes 125 by 140 after these two lines, and since 125 is
        ' below 180 the width grows to 170.
        oheight = oheight + 40

        owidth = owidth - 25

        If owidth < 180 Then
            owidth = owidth + 45
        End If

        '----------------------------------------------
        Dim Sz As System.Windows.Size
        Sz = New System.Windows.Size(owidth, oheight)
        ' The window is resized first so that the capture below and the window share the same
        ' proportions.
        acTempDoc.Window.DeviceIndependentSize = Sz ' Set the size of the window.

        acTempDoc.Editor.Regen()

        Application.SetSystemVariable("LTSCALE", 4)

        ' Zoom to a larger view extent and center on the window center.

        ZoomToWindow(acTempDoc)

        ' The capture uses the adjusted owidth and oheight, the same size given to the window.
        Dim bmp As Bitmap = acTempDoc.CapturePreviewImage(owidth, oheight)

        ' If the output file type is 'bmp', you can maniuplate the Bitmap object here.
        bmp.Save(strGifFilename, System.Drawing.Imaging.ImageFormat.Gif)

        ' Now the image is in the output file, you can do any further actions here.
        bmp.Dispose()
    End Sub

    ''' <summary>
    ''' Fits a viewport record to the drawing extents while keeping the viewport's width-to-height
    ''' ratio, by measuring the extents in the viewport's eye coordinates.
    ''' </summary>
    Private Sub SetViewportToExtents(ByVal db As Database, ByVal viewportTableRec As ViewportTableRecord)
        ' Recomputes Extmin and Extmax from the geometry before they are read below.
        db.UpdateExt(True)

        Dim aspectRatio As Double = viewportTableRec.Width / viewportTableRec.Height

        ' The plane-to-world matrix, moved to the target and turned by the negative view twist,
        ' maps eye coordinates to world; the inverse maps world extents into the view plane.
        Dim modelToEye As Matrix3d = Matrix3d.PlaneToWorld(viewportTableRec.ViewDirection)
        modelToEye = Matrix3d.Displacement(viewportTableRec.Target - Point3d.Origin) * modelToEye
        modelToEye = Matrix3d.Rotation(-viewportTableRec.ViewTwist, viewportTableRec.ViewDirection, viewportTableRec.Target) * modelToEye
        modelToEye = modelToEye.Inverse()

        Dim minBoundry As Point3d = New Point3d(db.Limmin.X, db.Limmin.Y, 0)
        Dim maxBoundry As Point3d = New Point3d(db.Limmax.X, db.Limmax.Y, 0)

        Dim bbox As Extents3d = New Extents3d(db.Extmin, db.Extmax)
        ' After the transform, X and Y of the box are widths and heights as seen in the viewport,
        ' so a twisted or tilted view is measured correctly.
        bbox.TransformBy(modelToEye)
        Dim width As Double = bbox.MaxPoint.X - bbox.MinPoint.X
        Dim height As Double = bbox.MaxPoint.Y - bbox.MinPoint.Y
        Dim center As Point2d = New Point2d((bbox.MaxPoint.X + bbox.MinPoint.X) * 0.5, (bbox.MaxPoint.Y + bbox.MinPoint.Y) * 0.5)

        ' If the extents big enough
        ' Make the view height fill the viewport height

        If (width > (height * aspectRatio)) Then
            ' The view height grows only when the extents are wider than the ratio allows: aspect
            ' 2 with extents 300 by 100 gives height 150 and width 300, while 100 by 100 keeps
            ' height 100 and width 200.
            height = (width / aspectRatio)
        End If

        ' Height is set first and width follows from it, so the viewport ratio is always kept.
        viewportTableRec.Height = height
        viewportTableRec.Width = height * aspectRatio
        viewportTableRec.CenterPoint = center
    End Sub
    ''' <summary>
    ''' Sets a square view of side SzDoc.Height centred at (Height / 2, Width / 2); a size of 300 by
    ''' 200 gives a 200 by 200 view centred at (100, 150).
    ''' </summary>
    Private Sub SetViewportToExtentsTest(ByVal SzDoc As System.Windows.Size, ByVal viewportTableRec As ViewportTableRecord)
        Dim width As Double = SzDoc.Width
        Dim height As Double = SzDoc.Height
        Dim centerX As Double = (height / 2)
        Dim centerY As Double = (width / 2)
        Dim center As Point2d = New Point2d(centerX, centerY)
        viewportTableRec.Height = height
        viewportTableRec.Width = height
        viewportTableRec.CenterPoint = center
    End Sub

    ''' <summary>
    ''' Centres the view on the stored extents and makes it five times their size in each direction,
    ''' so the drawing fills a fifth of the width and height.
    ''' </summary>
    Public Sub ZoomToWindowZoomOut20(ByVal acTemp As Document)
        ' Get the current document editor

        Dim acDocEd As Editor = acTemp.Editor
        Dim acCurDb As Database = acTemp.Database

        ' Convert the extents from WCS to DCS
        Dim collectionMin As New Point2d(acCurDb.Extmin.X, acCurDb.Extmin.Y)

        ' Convert the extents from WCS to DCS
        Dim collectionMax As New Point2d(acCurDb.Extmax.X, acCurDb.Extmax.Y)

        '// Get the current view
        Dim newView As ViewTableRecord = acDocEd.GetCurrentView()

        ' Start the transaction
        Using acTrans As Autodesk.AutoCAD.DatabaseServices.Transaction = acCurDb.TransactionManager.
        StartTransaction()

            Dim width As Double = collectionMax.X - collectionMin.X
            Dim height As Double = collectionMax.Y - collectionMin.Y
            ' Extents of 100 by 50 give a 500 by 250 view around the same centre.
            Dim windowExtentFactor As Double = 5
            newView.Width = width * windowExtentFactor
            newView.Height = height * windowExtentFactor
            newView.CenterPoint = New Autodesk.AutoCAD.Geometry.Point2d((collectionMin.X + (width / 2.0)),
                                                 (collectionMin.Y + (height / 2.0)))

            ' QUESTION 3: Reasons for calling SetCurrentView
            ' - Only new vies with specified view name can be added in view table,
            '   so need to call SetCurrentView to active it and add it to view as new view.
            ' - SetCurrentView will update current view;
            ' - SetCurrentView will call EndUpdate to force a redisplay of all viewports.

            acDocEd.SetCurrentView(newView)

            ' Save the new objects to the database
            acTrans.Commit()

        End Using
    End Sub

    ''' <summary>
    ''' Centres the view on the stored extents and enlarges it in both directions by the factor
    ''' below; AddPreviewImage methods call it only for ports, after their fit.
    ''' </summary>
    Public Sub ZoomToWindowZoomOut65(ByVal acTemp As Document)
        ' Get the current document editor

        Dim acDocEd As Editor = acTemp.Editor
        Dim acCurDb As Database = acTemp.Database

        ' Convert the extents from WCS to DCS
        Dim collectionMin As New Point2d(acCurDb.Extmin.X, acCurDb.Extmin.Y)

        ' Convert the extents from WCS to DCS
        Dim collectionMax As New Point2d(acCurDb.Extmax.X, acCurDb.Extmax.Y)

        '// Get the current view
        Dim newView As ViewTableRecord = acDocEd.GetCurrentView()

        ' Start the transaction
        Using acTrans As Autodesk.AutoCAD.DatabaseServices.Transaction = acCurDb.TransactionManager.
        StartTransaction()

            Dim width As Double = collectionMax.X - collectionMin.X
            Dim height As Double = collectionMax.Y - collectionMin.Y
            ' Extents of 100 by 50 give a view of about 153.8 by 76.9, so the drawing covers 65
            ' percent of each side.
            Dim windowExtentFactor As Double = 1.5384615384615383
            newView.Width = width * windowExtentFactor
            newView.Height = height * windowExtentFactor
            newView.CenterPoint = New Autodesk.AutoCAD.Geometry.Point2d((collectionMin.X + (width / 2.0)),
                                                 (collectionMin.Y + (height / 2.0)))

            ' QUESTION 3: Reasons for calling SetCurrentView
            ' - Only new vies with specified view name can be added in view table,
            '   so need to call SetCurrentView to active it and add it to view as new view.
            ' - SetCurrentView will update current view;
            ' - SetCurrentView will call EndUpdate to force a redisplay of all viewports.

            acDocEd.SetCurrentView(newView)

            ' Save the new objects to the database
            acTrans.Commit()

        End Using
    End Sub

    ''' <summary>
    ''' Sets the view to exactly the stored extents with no margin, taking only their X and Y;
    ''' CreatePreviewImage uses it.
    ''' </summary>
    Public Sub ZoomToWindow(ByVal acTemp As Document)
        ' Get the current document editor

        Dim acDocEd As Editor = acTemp.Editor
        Dim acCurDb As Database = acTemp.Database

        ' Convert the extents from WCS to DCS
        Dim collectionMin As New Point2d(acCurDb.Extmin.X, acCurDb.Extmin.Y)

        ' Convert the extents from WCS to DCS
        Dim collectionMax As New Point2d(acCurDb.Extmax.X, acCurDb.Extmax.Y)

        '// Get the current view
        Dim newView As ViewTableRecord = acDocEd.GetCurrentView()

        ' Start the transaction
        Using acTrans As Autodesk.AutoCAD.DatabaseServices.Transaction = acCurDb.TransactionManager.
        StartTransaction()

            ' The centre is computed from the new view size, which equals the extents size, so it
            ' lands in the middle of the extents.
            newView.Width = collectionMax.X - collectionMin.X
            newView.Height = collectionMax.Y - collectionMin.Y
            ' Set the current view
            newView.CenterPoint = New Autodesk.AutoCAD.Geometry.Point2d((collectionMin.X + (newView.Width / 2.0)),
                                                 (collectionMin.Y + (newView.Height / 2.0)))

            ' QUESTION 3: Reasons for calling SetCurrentView
            ' - Only new vies with specified view name can be added in view table,
            '   so need to call SetCurrentView to active it and add it to view as new view.
            ' - SetCurrentView will update current view;
            ' - SetCurrentView will call EndUpdate to force a redisplay of all viewports.

            acDocEd.SetCurrentView(newView)

            ' Save the new objects to the database
            acTrans.Commit()

        End Using
    End Sub

    ''' <summary>
    ''' Recomputes the extents from the geometry, regenerates, and fits the view to them with a 5
    ''' percent margin on every side, keeping the centre on the extents.
    ''' </summary>
    Public Sub ZoomToWindowForSubSystem(ByVal acTemp As Document)
        ' Get the current document editor

        Dim acDocEd As Editor = acTemp.Editor
        Dim acCurDb As Database = acTemp.Database
        ' Because extents are rebuilt here, values written to Extmin and Extmax beforehand have no
        ' effect on this fit.
        acCurDb.UpdateExt(True)

        acDocEd.Regen()

        ' Convert the extents from WCS to DCS
        Dim collectionMin As New Point2d(acCurDb.Extmin.X, acCurDb.Extmin.Y)

        ' Convert the extents from WCS to DCS
        Dim collectionMax As New Point2d(acCurDb.Extmax.X, acCurDb.Extmax.Y)

        '// Get the current view
        Dim newView As ViewTableRecord = acDocEd.GetCurrentView()

        ' Start the transaction
        Using acTrans As Autodesk.AutoCAD.DatabaseServices.Transaction = acCurDb.TransactionManager.
        StartTransaction()

            Dim width As Double = collectionMax.X - collectionMin.X
            Dim height As Double = collectionMax.Y - collectionMin.Y

            ' Add a margin of 5% on each side
            Dim xExtra As Double = width * 0.05
            Dim yExtra As Double = height * 0.05

            ' Extents of 200 by 100 give a 220 by 110 view: 10 extra units on the left and right
            ' and 5 on the top and bottom.
            newView.Width = width + 2 * xExtra
            newView.Height = height + 2 * yExtra

            ' The centre uses the unpadded width and height, so the margin is split evenly around
            ' the middle of the extents.
            newView.CenterPoint = New Autodesk.AutoCAD.Geometry.Point2d((collectionMin.X + (width / 2.0)),
                                                 (collectionMin.Y + (height / 2.0)))

            ' QUESTION 3: Reasons for calling SetCurrentView
            ' - Only new vies with specified view name can be added in view table,
            '   so need to call SetCurrentView to active it and add it to view as new view.
            ' - SetCurrentView will update current view;
            ' - SetCurrentView will call EndUpdate to force a redisplay of all viewports.

            acDocEd.SetCurrentView(newView)

            ' Save the new objects to the database
            acTrans.Commit()

        End Using
    End Sub
#End Region

End Class

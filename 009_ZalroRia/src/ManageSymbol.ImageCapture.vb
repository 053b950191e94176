Imports System.Data
Imports System.Drawing.Imaging
Imports System.IO
Imports System.Text
Imports HyDrawCAD_CommonFunction.CFunction
Imports HyDrawCAD_CommonFunction.XDataAttributeFunction
Imports ObvaRia
Imports CalvaTec
Imports HyDrawCAD2024_LicenseCheck
Imports HyDrawCAD2024_Utility
Imports HyDrawSystem
Imports VestLocalization.ResManager
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Interop
Imports Autodesk.AutoCAD.Interop.Common
Imports Autodesk.AutoCAD.Runtime
Imports TalvaBex.DBInterface

Partial Public Class ManageSymbol
    Inherits System.Windows.Forms.UserControl

#Region "Declare variable"

#End Region

#Region "Message Display"
#End Region

#Region "Export to ACADE"

#End Region

#Region "routines"
    ''' <summary>
    ''' Prepares a symbol drawing for capture and writes its GIF preview. Port labels, layers and
    ''' colours are adjusted first. Attribute definitions and tagged solenoid text are then erased,
    ''' and the combined extents of the remaining visible entities set the image size passed to
    ''' CreatePreviewImage.
    ''' </summary>
    Private Sub SaveImage(acTempDoc As Document)
        Dim MaxHeight As UInteger
        Dim MaxWidth As UInteger
        ChangePortName(acTempDoc)
        ChangeSolinoidLayer(acTempDoc)
        AddSymbol.ChangeSymbolToNonColor(acTempDoc)
        Dim topleft(1) As Double
        Dim bottomRight(1) As Double
        Dim acCurDb As Database
        acCurDb = acTempDoc.Database
        ' The transaction starts before the document lock and spans all erasures. An entity
        ' without extents is skipped; any other exception aborts it, undoing the erasures.
        Dim acTrans As Transaction = acCurDb.TransactionManager.StartTransaction

        Using acTempDoc.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
            Dim Entity As Entity
            Try
                Dim acBlkTbl As BlockTable
                Dim acBlkTblRec As BlockTableRecord
                acBlkTbl = acTrans.GetObject(acTempDoc.Database.BlockTableId, OpenMode.ForRead)
                acBlkTblRec = acTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace),
                                                OpenMode.ForWrite)
                ' Step through the Block table record
                Dim acBlkTblRecEnum As BlockTableRecordEnumerator = acBlkTblRec.GetEnumerator
                ' Stays True until the first visible entity is measured, so that entity's extents
                ' seed the box instead of the zero-initialized arrays.
                Dim flag As Boolean = True
                While acBlkTblRecEnum.MoveNext

                    Entity = acTrans.GetObject(acBlkTblRecEnum.Current, OpenMode.ForRead)

                    ' Attribute definitions are erased rather than measured, so they neither show
                    ' in the capture nor widen the box.
                    If TypeOf (Entity) Is AttributeDefinition Then
                        Entity.UpgradeOpen()
                        Entity.Erase()
                    ElseIf TypeOf (Entity) Is DBText Then
                        Dim blkEntity As DBText = CType(Entity, DBText)
                        If IsSolenoidTextEntity(blkEntity) Then
                            Entity.UpgradeOpen()
                            Entity.Erase()
                        End If
                    Else
                        ' Only visible entities count; hidden ones are neither erased nor
                        ' measured. topleft actually collects the minimum X and Y, and bottomRight
                        ' the maximum.
                        If Entity.Visible Then
                            Dim ext As Extents3d
                            Try
                                ext = Entity.GeometricExtents
                            Catch
                                Continue While
                            End Try
                            If flag Then
                                topleft(0) = ext.MinPoint.X
                                topleft(1) = ext.MinPoint.Y
                                bottomRight(0) = ext.MaxPoint.X
                                bottomRight(1) = ext.MaxPoint.Y
                                flag = False
                            Else
                                If ext.MinPoint.X <= topleft(0) Then topleft(0) = ext.MinPoint.X
                                If ext.MinPoint.Y <= topleft(1) Then topleft(1) = ext.MinPoint.Y

                                If ext.MaxPoint.X >= bottomRight(0) Then bottomRight(0) = ext.MaxPoint.X
                                If ext.MaxPoint.Y >= bottomRight(1) Then bottomRight(1) = ext.MaxPoint.Y
                            End If
                        End If
                    End If

                End While
                acBlkTblRec.DowngradeOpen()
                acBlkTblRec.Dispose()
                acTrans.Commit()

            Catch ex As Exception
                acTrans.Abort()
            Finally
                acTrans.Dispose()
            End Try
        End Using
        ' Regenerates so the erasures show in the graphics before the capture.
        acTempDoc.Editor.Regen()

        ' If nothing visible was measured, both arrays are still zero, so width and height start
        ' at 0 and end at the 116 and 40 minimums.
        MaxWidth = Math.Round(Math.Abs(bottomRight(0) - topleft(0)))
        MaxHeight = Math.Round(Math.Abs(bottomRight(1) - topleft(1)))


        ' Drawing units are scaled by 3.9 to pixels. Example: extents 50 by 20 give 195 by 78,
        ' inside all limits. Extents 100 by 30 give 390 by 117; because the width is over 256, the
        ' height is multiplied by 256/390 to 77 and the width is capped at 256.
        MaxWidth = Math.Round(MaxWidth * 3.9)
        MaxHeight = Math.Round(MaxHeight * 3.9)
        If MaxWidth > 256 Then
            MaxHeight = Math.Round(MaxHeight * 256 / MaxWidth)
            MaxWidth = 256
        ElseIf MaxWidth < 116 Then
            MaxWidth = 116
        End If
        ' The height floor applies after the width rules, so it also covers heights that were
        ' rescaled above.
        If MaxHeight < 40 Then
            MaxHeight = 40
        End If

        'Background rendering color prevents Icon to change into BMP
        Dim render_color As UInteger
        Try
            ' The current model background colour is saved before switching to white and restored
            ' after capture. A failure to read or set the preference is ignored; render_color then
            ' stays 0 for the restore.
            render_color = Application.Preferences.Display.GraphicsWinModelBackgrndColor
            Application.Preferences.Display.GraphicsWinModelBackgrndColor =
                Convert.ToUInt32(System.Drawing.ColorTranslator.ToOle(Color.White))
        Catch
        End Try
        Dim oldLineSmooth As Object
        ' Line smoothing is off only during the capture, and the previous value is written back
        ' once CreatePreviewImage returns.
        oldLineSmooth = Application.GetSystemVariable("LINESMOOTHING")
        Application.SetSystemVariable("LINESMOOTHING", 0)
        CreatePreviewImage(acTempDoc, MaxWidth, MaxHeight)
        Application.SetSystemVariable("LINESMOOTHING", oldLineSmooth)
        Try
            Application.Preferences.Display.GraphicsWinModelBackgrndColor = render_color
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Returns True when the text carries XData whose registered application name contains "ID" or
    ''' "Function" (case-sensitive) and the entity holds data for that application. Anything else,
    ''' including text without XData, returns False.
    ''' </summary>
    Private Function IsSolenoidTextEntity(blkEntity As DBText) As Boolean
        If Not blkEntity.XData Is Nothing Then
            Dim tv As TypedValue
            Dim rb As ResultBuffer = blkEntity.XData
            For Each tv In rb
                ' Group code 1001 marks a registered application name in XData, so only these
                ' entries are tested.
                If tv.TypeCode = 1001 Then
                    If tv.Value.ToString.Contains("ID") Then
                        If Not blkEntity.GetXDataForApplication(tv.Value.ToString) Is Nothing Then Return True
                    End If
                    If tv.Value.ToString.Contains("Function") Then
                        If Not blkEntity.GetXDataForApplication(tv.Value.ToString) Is Nothing Then Return True
                    End If
                End If
            Next
        End If
        Return False
    End Function

    ''' <summary>
    ''' COM-based capture: sizes the document window, zooms to extents, exports all model space
    ''' entities as a BMP, trims white space and saves the result to strGifFilename. Any error is
    ''' swallowed, leaving no image.
    ''' </summary>
    Public Shared Sub CaptureImage(width As Integer, height As Integer)
        Try
            Dim acCurDoc As AcadDocument = CType(Application.AcadApplication.ActiveDocument, AcadDocument)
            ' The window gets 40 extra pixels of height and 20 of width beyond the requested size.
            acCurDoc.Height = height + 40
            acCurDoc.Width = width + 20
            acCurDoc.Regen(AcRegenType.acActiveViewport)
            Application.SetSystemVariable("LTSCALE", 4)
            ' Zoom extents is sent as command text, with a carriage return acting as Enter after
            ' each keyword.
            acCurDoc.SendCommand("_ZOOM" & vbCr & "_E" & vbCr)
            acCurDoc.Regen(AcRegenType.acActiveViewport)
            Dim SelSet As AcadSelectionSet
            ' Any leftover set with the same name is deleted first, so the Add below does not
            ' collide with it.
            If Not (acCurDoc.SelectionSets Is Nothing) Then
                For Each SelSet In acCurDoc.SelectionSets
                    If SelSet.Name = "EXportImage" Then
                        SelSet.Delete()
                        Exit For
                    End If
                Next
            End If
            SelSet = acCurDoc.SelectionSets.Add("EXportImage")
            ' Sized to the model space count; an empty model space gives a zero-length array.
            Dim ObjArray(acCurDoc.ModelSpace.Count - 1) As AcadEntity
            For j As Integer = 0 To acCurDoc.ModelSpace.Count - 1
                ObjArray(j) = acCurDoc.ModelSpace.Item(j)
            Next
            SelSet.AddItems(ObjArray)
            Dim FName As String
            ' Every ".gif" occurrence is removed (case-sensitive) to form the export base name,
            ' and the exported file is then read back as that name plus ".bmp".
            FName = strGifFilename.Replace(".gif", String.Empty)
            acCurDoc.Export(FName, "BMP", SelSet)
            SelSet.Delete()
            SelSet = Nothing
            acCurDoc = Nothing
            Dim fStream As FileStream
            ' The stream is closed before the temporary BMP is deleted, and the trimmed image is
            ' saved under strGifFilename.
            fStream = New FileStream(FName & ".bmp", FileMode.Open, FileAccess.Read)
            Dim Img As System.Drawing.Image
            Img = RemoveWhiteSpaceFromImage(System.Drawing.Image.FromStream(fStream))
            fStream.Close()
            fStream.Dispose()
            File.Delete(FName & ".bmp")
            Img.Save(strGifFilename)
            Img.Dispose()
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Adjusts the requested pixel size, resizes the document window to it, fits the view to the
    ''' drawing extents and captures a GIF to strGifFilename. A null document is ignored.
    ''' </summary>
    Public Shared Sub CreatePreviewImage(acTempDoc As Document, ByVal owidth As UInteger, ByVal oheight As UInteger)

        If Not acTempDoc Is Nothing Then

            ' Example: SaveImage's minimum of 116 by 40 becomes 91, then 136 after the under-180
            ' bump, by 80. SaveImage never passes a width below 116, so the unsigned subtraction
            ' stays non-negative.
            oheight = oheight + 40
            owidth = owidth - 25
            If owidth < 180 Then
                owidth = owidth + 45
            End If

            Dim SzDoc As New Windows.Size(owidth, oheight)
            acTempDoc.Window.DeviceIndependentSize = SzDoc
            acTempDoc.Editor.Regen()

            ' Fixed linetype scale for the capture, the same value CaptureImage uses.
            Application.SetSystemVariable("LTSCALE", 4)

            ' The view is fitted after the window is resized, so the capture frames the stored
            ' drawing extents at the new size.
            ZoomToWindow(acTempDoc)
            Dim bmp As System.Drawing.Bitmap
            bmp = Autodesk.AutoCAD.ApplicationServices.DocumentExtension.CapturePreviewImage(acTempDoc, owidth, oheight)
            bmp.Save(strGifFilename, ImageFormat.Gif)
            bmp.Dispose()
        End If
    End Sub


    ''' <summary>
    ''' Fits a viewport record to the drawing extents while keeping its width-to-height ratio.
    ''' Extents are refreshed and transformed into the view's display coordinates, and whichever
    ''' span needs more room decides the height.
    ''' </summary>
    Private Shared Sub SetViewportToExtents(ByVal db As Database, ByVal viewportTableRec As ViewportTableRecord)
        db.UpdateExt(True)
        Dim dRatio As Double
        Dim xpas As Double
        Dim ypas As Double

        dRatio = viewportTableRec.Width / viewportTableRec.Height
        Dim matUcsToDcs As Matrix3d
        ' PlaneToWorld, a displacement to the target and a rotation by minus the twist build a
        ' display-to-world transform; its inverse maps the world extents into display coordinates.
        matUcsToDcs = Matrix3d.PlaneToWorld(viewportTableRec.ViewDirection)
        matUcsToDcs = Matrix3d.Displacement(viewportTableRec.Target - Point3d.Origin) * matUcsToDcs
        matUcsToDcs = Matrix3d.Rotation(-viewportTableRec.ViewTwist, viewportTableRec.ViewDirection,
                                        viewportTableRec.Target) * matUcsToDcs

        matUcsToDcs = matUcsToDcs.Inverse

        Dim limMin As Point3d = New Point3d(db.Limmin.X, db.Limmin.Y, 0.0)
        Dim limMax As Point3d = New Point3d(db.Limmax.X, db.Limmax.Y, 0.0)

        Dim extents As Extents3d = New Extents3d(db.Extmin, db.Extmax)
        extents.TransformBy(matUcsToDcs)

        xpas = extents.MaxPoint.X - extents.MinPoint.X
        ypas = extents.MaxPoint.Y - extents.MinPoint.Y
        Dim oCenterPt As Point2d
        oCenterPt = New Point2d((extents.MaxPoint.X + extents.MinPoint.X) * 0.5,
                                (extents.MaxPoint.Y + extents.MinPoint.Y) * 0.5)
        ' The height grows when the extents are too wide for the ratio. Example: with ratio 2 and
        ' extents 100 by 20, 100 exceeds 40, so the height becomes 50 and the width 100.
        If xpas > (ypas * dRatio) Then
            ypas = xpas / dRatio
        End If

        viewportTableRec.Height = ypas
        viewportTableRec.Width = ypas * dRatio
        viewportTableRec.CenterPoint = oCenterPt
    End Sub

    ''' <summary>
    ''' Sets the viewport from a window size rather than from the drawing. The centre takes half the
    ''' height as X and half the width as Y, and both Width and Height are set to the height.
    ''' Example: 300 by 200 gives centre (100, 150) and a 200 by 200 view.
    ''' </summary>
    Private Shared Sub SetViewportToExtentsTest(SzDoc As Windows.Size, ByVal viewportTableRec As ViewportTableRecord)
        Dim dWidth As Double
        Dim dHeight As Double
        dWidth = SzDoc.Width
        dHeight = SzDoc.Height

        Dim oCenterPt As Point2d
        oCenterPt = New Point2d(dHeight / 2, dWidth / 2)

        viewportTableRec.Height = dHeight
        viewportTableRec.Width = dHeight
        viewportTableRec.CenterPoint = oCenterPt
    End Sub

    ''' <summary>
    ''' Sets the current view to the database's stored Extmin/Extmax rectangle, centred on its
    ''' midpoint. Extents are not refreshed here, so they reflect the last extents update.
    ''' </summary>
    Public Shared Sub ZoomToWindow(acTemp As Document)
        Dim edx As Editor = acTemp.Editor
        Dim db As Database = acTemp.Database
        Dim pt1 As New Point2d(db.Extmin.X, db.Extmin.Y)
        Dim pt2 As New Point2d(db.Extmax.X, db.Extmax.Y)
        Dim ptCenter As Point2d

        ' Get current view
        Dim view As ViewTableRecord = edx.GetCurrentView()

        Using acTrans As Transaction = db.TransactionManager.StartTransaction()
            view.Width = (pt2.X - pt1.X)
            view.Height = (pt2.Y - pt1.Y)
            ptCenter = New Point2d((pt1.X + view.Width / 2), (pt1.Y +
                                   view.Height / 2))
            view.CenterPoint = ptCenter
            edx.SetCurrentView(view)
            acTrans.Commit()
        End Using
    End Sub
    ''' <summary>
    ''' Locks the document, finds the active tiled viewport record and applies
    ''' SetViewportToExtentsTest to it with the given window size. Only AutoCAD runtime exceptions
    ''' abort the transaction; others propagate.
    ''' </summary>
    Private Shared Sub ModelZoomExtents(ByVal acTempDoc As Autodesk.AutoCAD.ApplicationServices.Document, SzDoc As Windows.Size)
        Dim db As Database = acTempDoc.Database
        Dim ed As Editor = acTempDoc.Editor

        Using ModelDocLock As DocumentLock = acTempDoc.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False),
            Tr As Transaction = db.TransactionManager.StartTransaction

            Dim vpt As ViewportTable

            Try
                vpt = CType(Tr.GetObject(db.ViewportTableId, OpenMode.ForRead), ViewportTable)

                For Each vptId As ObjectId In vpt

                    Dim vptr As ViewportTableRecord = CType(Tr.GetObject(vptId,
                                                                         OpenMode.ForRead), ViewportTableRecord)
                    If vptr.Name = "*Active" Then

                        ' Tiled viewports are written to the database before the record is edited
                        ' and read back afterwards, so the edited record drives what is displayed.
                        ed.UpdateTiledViewportsInDatabase()
                        vptr.UpgradeOpen()
                        SetViewportToExtentsTest(SzDoc, vptr)
                        ed.UpdateTiledViewportsFromDatabase()
                        ' Only the first record named "*Active" is changed.
                        Exit For
                    End If
                Next

                Tr.Commit()
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                Tr.Abort()
            End Try
        End Using
    End Sub
    ''' <summary>
    ''' Turns off the layers with either of the two names, both of them when both exist; failures
    ''' abort the transaction.
    ''' </summary>
    Private Sub ChangeSolinoidLayer(acTempDoc As Document)

        Dim acTrans As Transaction = acTempDoc.Database.TransactionManager.StartTransaction
        Using acTempDoc.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
            Try
                Dim acLyrTbl As LayerTable
                Dim acLyrTblRec As LayerTableRecord
                acLyrTbl = acTrans.GetObject(acTempDoc.Database.LayerTableId,
                                                OpenMode.ForRead)
                For Each acObjId As ObjectId In acLyrTbl

                    acLyrTblRec = acTrans.GetObject(acObjId,
                                                    OpenMode.ForRead)

                    If acLyrTblRec.Name = "ISO_TEX_DES_EU" Or acLyrTblRec.Name = "ISO_TEX_DES_US" Then
                        acLyrTblRec.UpgradeOpen()
                        acLyrTblRec.IsOff = True
                        acLyrTblRec.DowngradeOpen()
                    End If

                Next
                acTrans.Commit()

            Catch ex As Exception
                acTrans.Abort()
            Finally
                acTrans.Dispose()
            End Try
        End Using

    End Sub
    ''' <summary>
    ''' Sets the text height of every PORT_NAME attribute to 2 on block references named PORT,
    ''' before SaveImage measures and captures the drawing. The block name is compared
    ''' case-insensitively and the tag case-sensitively.
    ''' </summary>
    Private Sub ChangePortName(acTemp As Document)
        Using acTemp.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
            Dim acTrans As Transaction = acTemp.Database.TransactionManager.StartTransaction
            Try
                ' Open the Block table record for read
                Dim acBlkTbl As BlockTable
                acBlkTbl = acTrans.GetObject(acTemp.Database.BlockTableId,
                                                OpenMode.ForRead)
                ' Open the Block table record Model space for read
                Dim acBlkTblRec As BlockTableRecord
                ' Model space and each attribute are opened for read; only attributes being
                ' changed are upgraded.
                acBlkTblRec = acTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForRead)
                ' Step through the Block table record
                Dim acBlkTblRecEnum As BlockTableRecordEnumerator = acBlkTblRec.GetEnumerator
                While acBlkTblRecEnum.MoveNext
                    Dim myobject As DBObject
                    Dim objId As ObjectId = acBlkTblRecEnum.Current
                    myobject = acTrans.GetObject(objId, OpenMode.ForRead)
                    If TypeOf myobject Is BlockReference Then
                        Dim br As BlockReference = myobject
                        If br.Name.ToUpper = "PORT" Then
                            Dim attColl As AttributeCollection
                            attColl = br.AttributeCollection
                            For i As Integer = 0 To attColl.Count - 1
                                Dim attRef As AttributeReference
                                attRef = acTrans.GetObject(attColl(i),
                                                            OpenMode.ForRead)
                                If attRef.Tag = "PORT_NAME" Then
                                    attRef.UpgradeOpen()
                                    attRef.Height = 2
                                    attRef.DowngradeOpen()
                                End If
                            Next
                        End If
                    End If
                End While
                acTrans.Commit()

            Catch ex As Exception
                acTrans.Abort()
            Finally
                acTrans.Dispose()
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' Drag-and-drop entry point. It records the current library, the symbol and the drop point
    ''' with no point prompt, then hands focus to the main window and queues InsertManageSymbol,
    ''' which reads these fields.
    ''' </summary>
    Private Sub SymbolDroped(SymbolName As String, Point As Point3d)
        SelectedLibraryName = ComLibrary.Text
        SelectedSymbolName = SymbolName
        AskForSymbolInsertionPoint = False
        SymbolInsertionPoint = Point
        SetFocus(Application.MainWindow.Handle)
        SendCommand("InsertManageSymbol")

    End Sub

    ''' <summary>
    ''' Appends one line to a fixed log file, creating the file if it is absent.
    ''' </summary>
    Public Sub Log(ByVal msg As String)
        Dim sFileName As String = "C:\VEST\LibraryExplorer.txt"
        Using sWritter As New StreamWriter(sFileName, True)
            sWritter.WriteLine(msg)
        End Using
    End Sub

    ''' <summary>
    ''' Inserts the symbol chosen on the panel into the active drawing. It resolves the library's
    ''' database and drawing folder, reads the symbol's drawing name, type, component type and
    ''' settings, inserts it exploded and applies the colour setting. An exception during insertion
    ''' is reported in a message box.
    ''' </summary>
    <CommandMethod("InsertManageSymbol")>
    Sub InsertSymbol()

        Try
            'Set for Invalid Selection
            If SelectedSymbolName = String.Empty Then Exit Sub
            Dim oUtil As CUtility = New CUtility
            Dim oSymbolID As ObjectId = Nothing
            oSymbolID = New ObjectId
            Dim oFilename As String = oUtil.GetFileName(SelectedSymbolName)

            Dim settingData As String = String.Empty

            Dim databaseName As String = String.Empty
            Dim drawingName As String = String.Empty
            Dim drawingPath As String = String.Empty
            Dim symbolType As String = String.Empty

            Dim SrcDBPath As String = String.Empty
            Dim DwgName As String = String.Empty
            Dim symbolComponentType As String = String.Empty

            Dim SrcAdskECLibPath As String = String.Empty

            databaseName = String.Empty
            drawingPath = String.Empty
            ' databaseName and drawingPath are handed over to receive the library's values; the
            ' relative drawing path is then prefixed with the library root.
            GetDatabaseNamebyLibraryName(SelectedLibraryName, databaseName, drawingPath)

            drawingName = oUtil.GetFileName(SelectedSymbolName)
            ''''Get graphic file name

            Dim sData() As String = drawingName.Split(".")
            drawingPath = oUtil.SymbolLibraryPath & drawingPath
            SrcAdskECLibPath = oUtil.SymbolLibraryPath & symbolLibPath

            Dim oNodeData As New CNodeData

            ' The lookup key is the file name up to its first dot, e.g. "Valve.dwg" gives "Valve".
            ' A False result ends insertion without a message.
            If oNodeData.GetSymbolDetailsByDrawingName(drawingPath, sData(0), DwgName, symbolType, symbolComponentType, settingData) = False Then
                Exit Sub
            End If

            ' An empty component type stops insertion with a localized warning.
            If symbolComponentType = "" Then
                MsgBox(resManager.GetString("ComponentTypeIsNotSpecifiedForTheSelectedSymbol"), MsgBoxStyle.Exclamation, MsgCaption)
                Exit Sub
            End If

            Dim oSymbolRef As New CInsertSymbol

            Dim sDwgPath As String = String.Empty

            Using Trans As Transaction = oActiveDocument.Database.TransactionManager.StartTransaction
                Try
                    ' Built as the root plus symbolLibPath, then "\" DwgName "\" DwgName followed
                    ' by "dwg". For DwgName "Pump", the path ends in "\Pump\Pumpdwg".
                    sDwgPath = SrcAdskECLibPath & "\" & DwgName & "\" & DwgName & "dwg"
                    oSymbolRef.DrawingFolderPath = sDwgPath
                    oSymbolRef.DrawingName = drawingName
                    oSymbolRef.DataLibrary = databaseName
                    oSymbolRef.ComponentType = symbolComponentType
                    oSymbolRef.SymbolType = symbolType
                    ' Double-click passes True and a zero point; drop passes False and the dropped
                    ' point.
                    oSymbolRef.AskInsertionPoint = AskForSymbolInsertionPoint
                    oSymbolRef.InsertPointX = SymbolInsertionPoint.X
                    oSymbolRef.InsertPointY = SymbolInsertionPoint.Y
                    oSymbolRef.InsertPointZ = SymbolInsertionPoint.Z
                    oSymbolRef.InsertExplodedSymbol(oSymbolID, settingData, True)
                    ' Colouring and the SymbolProperty rebuild run inside the same transaction,
                    ' and any exception aborts it before the commit.
                    SetSymbolColorPerSetting(oSymbolID)
                    oSymbolProperty = New SymbolProperty(oActiveDocument)
                    oSymbolRef = Nothing
                    oActiveDocument.Editor.UpdateScreen()
                    Trans.Commit()
                Catch ex As Exception
                    Trans.Abort()
                    MsgBox(ex.Message, MsgBoxStyle.Critical, MsgCaption)
                End Try
            End Using

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, MsgCaption)
        End Try

    End Sub

    ''' <summary>
    ''' Double-click entry point, like SymbolDroped except that the user is asked for the insertion
    ''' point. It also zeroes the stored point and clears TextSymbolReplace before queuing
    ''' InsertManageSymbol.
    ''' </summary>
    Private Sub SymbolDoubleClick(ByVal imgName As String)
        SelectedLibraryName = ComLibrary.Text
        SelectedSymbolName = imgName
        AskForSymbolInsertionPoint = True
        SymbolInsertionPoint = New Point3d()
        TextSymbolReplace = String.Empty
        SetFocus(Application.MainWindow.Handle)
        SendCommand("InsertManageSymbol")
    End Sub

#End Region


End Class

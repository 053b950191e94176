Imports System.Drawing
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput

''' <summary>
''' Shared helpers with module-level state. The public fields below can be read and written directly
''' by any code in the add-in, and acDoc also decides which document AddXDataApp works on.
''' </summary>
Module MModifySymbol

    Public mvrrGIFPath As String
    Public mvrDwgPath As String
    Public mvrLibraryID As Integer
    Public mvrFolderID As Integer
    ''' <summary>
    ''' Set once, from whatever document is active when the module is first touched. AddXData resets
    ''' it to the current active document before calling AddXDataApp, which reads it, so any other
    ''' caller of AddXDataApp must first make it point at the intended document.
    ''' </summary>
    Public acDoc As Autodesk.AutoCAD.ApplicationServices.Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
    ''' <summary>
    ''' Read from acDoc only when the module is initialised; later changes to acDoc do not update
    ''' it.
    ''' </summary>
    Public oWindows As Autodesk.AutoCAD.Windows.Window = acDoc.Window
    Public acDocMgr As Autodesk.AutoCAD.ApplicationServices.DocumentCollection = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager
    Public strSymbolName As String


#Region "Variable for Excel Data Type Compare"
    Public Const strItemIDTag As String = "ITEM#"
    Public Const Sol1ID = "Solenoid1ID"
    Public Const Sol2ID = "Solenoid2ID"
    Public Const Sol1Function = "Solenoid1Function"
    Public Const Sol2Function = "Solenoid2Function"
#End Region

#Region "XData"
    ''' <summary>
    ''' Works inside the caller's transaction, and selEnt must already be open for write. The
    ''' application name is registered first because AutoCAD rejects XData whose application name is
    ''' not in the RegApp table; then the buffer replaces the entity's XData. An AutoCAD runtime
    ''' error is caught and the method just returns.
    ''' </summary>
    Public Sub AddXDataToEntity(ByVal acDocument As Document, ByVal oTrans As Transaction, ByVal selEnt As Entity, ByVal BufferIn As ResultBuffer, ByVal AppName As String)
        Try
            'Need to register the application name 
            RegisterXDataApp(acDocument, oTrans, AppName)
            selEnt.XData = BufferIn
        Catch ex As Autodesk.AutoCAD.Runtime.Exception

        End Try
    End Sub
    ''' <summary>
    ''' Keeps only the text between the first "{" and any second one, with closing braces removed.
    ''' For example, "Pressure {bar}" splits into "Pressure " and "bar}", which gives "bar". A name
    ''' without "{" gives an empty string.
    ''' </summary>
    Public Function GetUnitsString(ByVal DisplayName As String) As String
        If DisplayName.Contains("{") Then
            Return DisplayName.Split(CChar("{"))(1).Replace("}", String.Empty)
        Else
            Return String.Empty
        End If
    End Function

#End Region

#Region "Attribute"
    ''' <summary>
    ''' Opens each entity of the block definition for read in acTrans and stops at the first
    ''' attribute definition whose tag matches TagName, ignoring case. On a match atrbDef holds that
    ''' definition and True is returned; otherwise atrbDef is reset to Nothing, so callers can test
    ''' either the flag or the reference.
    ''' </summary>
    Public Function AtrbDefinitionExist(ByRef atrbDef As AttributeDefinition, ByVal TagName As String, ByVal blkDef As BlockTableRecord, ByVal acTrans As Transaction) As Boolean
        'check attribute exist or not
        Dim RecEnum As BlockTableRecordEnumerator = blkDef.GetEnumerator
        Dim dbObj As DBObject
        Do While RecEnum.MoveNext()
            dbObj = acTrans.GetObject(RecEnum.Current, OpenMode.ForRead)
            If TypeOf dbObj Is AttributeDefinition Then
                ' atrbDef is assigned before the tag test, so during the scan it holds the last
                ' definition seen; it is cleared after the loop when nothing matched.
                atrbDef = CType(dbObj, AttributeDefinition)

                If atrbDef.Tag.ToUpper = TagName.ToUpper Then
                    Return True 'attribute with this tag name exist
                End If
            End If
        Loop
        atrbDef = Nothing
        Return False
    End Function

#End Region

#Region " insert image"
    ''' <summary>
    ''' needed to register the application name 
    ''' the XData attached to this object
    ''' </summary>
    ''' <param name="acDocument"></param>
    ''' <param name="oTrans"></param>
    ''' <param name="AppName"></param>
    ''' <remarks></remarks>
    Private Sub RegisterXDataApp(ByVal acDocument As Document, ByVal oTrans As Transaction, ByVal AppName As String)
        ' Open the Registered Applications table for write 
        Dim oRegAppTable As RegAppTable
        ' Runs inside the caller's transaction, so a new record added here is kept only if the
        ' caller commits.
        oRegAppTable = acDocument.Database.RegAppTableId.GetObject(OpenMode.ForWrite)
        ' Has prevents a second registration, so repeated calls with the same name add nothing.
        If oRegAppTable.Has(AppName) = False Then
            Dim oRegAppTableRecord As RegAppTableRecord
            oRegAppTableRecord = New RegAppTableRecord
            oRegAppTableRecord.Name = AppName
            ' Add the new registry to the table and to the transaction
            oRegAppTable.Add(oRegAppTableRecord)
            oTrans.AddNewlyCreatedDBObject(oRegAppTableRecord, True)
        End If

    End Sub

    ''' <summary>
    ''' The first value in BufferIn is taken as the application name, matching the XData layout in
    ''' which the registered name comes first. AddXDataApp registers and commits that name in its
    ''' own transaction before this method opens the entity. Any AutoCAD runtime error aborts this
    ''' transaction and leaves the entity's XData unchanged.
    ''' </summary>
    Public Sub AddXData(ByVal oEntityID As ObjectId, ByVal BufferIn As ResultBuffer)
        ' Must come before the AddXDataApp call, because that method reads this module field to
        ' choose its document.
        acDoc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        ' Add the new application
        AddXDataApp(BufferIn.AsArray(0).Value)
        ' Lock the document
        Dim docLock As Autodesk.AutoCAD.ApplicationServices.DocumentLock
        ' The lock is needed to modify the database from contexts that hold no implicit document
        ' lock, such as modeless dialogs or application-context code.
        docLock = acDoc.LockDocument(Autodesk.AutoCAD.ApplicationServices.DocumentLockMode.ProtectedAutoWrite, vbNullString, vbNullString, False)

        Dim oTrans As Transaction
        oTrans = acDoc.Database.TransactionManager.StartTransaction()
        Try
            Dim oEnt As Entity
            oEnt = oTrans.GetObject(oEntityID, OpenMode.ForWrite)
            oEnt.XData = BufferIn
            oTrans.Commit()
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            oTrans.Abort()
        Finally
            ' The transaction is disposed before the lock, the reverse of the order in which they
            ' were taken.
            oTrans.Dispose()
            docLock.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Registers AppName in the RegApp table of the module's acDoc inside its own locked
    ''' transaction and creates the record only when it is missing. Errors abort the transaction and
    ''' are not passed on.
    ''' </summary>
    Public Sub AddXDataApp(ByVal AppName As String)
        ' Lock the document
        Dim docLock As Autodesk.AutoCAD.ApplicationServices.DocumentLock
        docLock = acDoc.LockDocument(Autodesk.AutoCAD.ApplicationServices.DocumentLockMode.ProtectedAutoWrite, vbNullString, vbNullString, False)

        Dim acTransaction As Transaction
        acTransaction = acDoc.Database.TransactionManager.StartTransaction()
        Try
            Dim oRegAppTable As RegAppTable
            oRegAppTable = CType(acDoc.Database.RegAppTableId.GetObject(OpenMode.ForWrite), RegAppTable)
            ' Create the new registry if not exists
            If oRegAppTable.Has(AppName) = False Then
                Dim oRegAppTableRecord As New RegAppTableRecord

                oRegAppTableRecord.Name = AppName
                ' Add the new registry to the table and to the transaction
                oRegAppTable.Add(oRegAppTableRecord)
                acTransaction.AddNewlyCreatedDBObject(oRegAppTableRecord, True)
            End If

            acTransaction.Commit()
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            acTransaction.Abort()
        Finally
            acTransaction.Dispose()
            docLock.Dispose()
        End Try
    End Sub

#End Region


#Region "Layer"

    ''' <summary>
    ''' The layer table is opened for read and upgraded only when a layer must be created, so a
    ''' plain lookup does not modify it. A new layer exists only in acTrans and is lost if the
    ''' caller aborts. Two layer names get preset colours; any other new layer keeps the default
    ''' colour of a new LayerTableRecord.
    ''' </summary>
    Public Function GetLayer(ByVal acDoc As Document, ByVal acTrans As Transaction, ByVal LayerName As String) As ObjectId
        'Return Layer ObjectID 
        'if the layer is not exist, the function will create the layer and return the ObjectID
        Dim acLyrTbl As LayerTable
        acLyrTbl = acTrans.GetObject(acDoc.Database.LayerTableId, OpenMode.ForRead)
        If acLyrTbl.Has(LayerName) = False Then
            Dim acLyrTblRec As LayerTableRecord = New LayerTableRecord
            ' Assign the layer its name and color
            acLyrTblRec.Name = LayerName
            If LayerName = "ISO_TEX_POS" Then
                acLyrTblRec.Color = Autodesk.AutoCAD.Colors.Color.FromRgb(0, 255, 255)
            ElseIf LayerName = "ISO_TEX_DES" Then
                acLyrTblRec.Color = Autodesk.AutoCAD.Colors.Color.FromColor(System.Drawing.Color.Yellow)
            End If
            ' Add the new layer to the layer table
            acLyrTbl.UpgradeOpen()
            Dim acLyrTblID As ObjectId = acLyrTbl.Add(acLyrTblRec)
            ' The record is added to the table first; AddNewlyCreatedDBObject then hands it to the
            ' transaction so that it is written on commit.
            acTrans.AddNewlyCreatedDBObject(acLyrTblRec, True)
            Return acLyrTblID
        End If

        ' The indexer returns the ID of the existing layer, and no record is created.
        Return acLyrTbl(LayerName)
    End Function
#End Region

#Region "Image"

    ''' <summary>
    ''' Crops the image to the bounding box of its non-white pixels, using four GetNonWhitePixel
    ''' scans for the edges. The result is always a new Bitmap copied from myImage, so it stays
    ''' valid after the source image or its stream is closed. A fully white image, where every scan
    ''' returns 0, and any box with zero width or height both return the uncropped copy.
    ''' </summary>
    Friend Function RemoveWhiteSpaceFromImage(ByVal myImage As System.Drawing.Image) As Bitmap
        Dim objBmp As Bitmap
        objBmp = New Bitmap(myImage)

        Dim BTintTWhitePoint As Integer = GetNonWhitePixel(objBmp, 3)
        Dim BTintTBlackPoint As Integer = GetNonWhitePixel(objBmp, 2)
        Dim BintTSLeftPoint As Integer = GetNonWhitePixel(objBmp, 1)
        Dim BintTSRigthPoint As Integer = GetNonWhitePixel(objBmp, 4)

        'Cropping Image
        Try
            ' Worked example: in a 100×50 image whose drawing covers columns 10–39 and rows 5–19,
            ' the top scan gives 4, left gives 9, bottom gives 20 and right gives 40. The
            ' rectangle is therefore (9, 4, 31, 16), which covers columns 9–39 and rows 4–19.
            Dim myRect As New Rectangle(BTintTBlackPoint, BintTSLeftPoint, BintTSRigthPoint - BTintTBlackPoint, BTintTWhitePoint - BintTSLeftPoint)
            If myRect.Width = 0 OrElse myRect.Height = 0 Then
                Return objBmp
            Else
                Dim tt As Bitmap = objBmp.Clone(myRect, objBmp.PixelFormat)
                objBmp.Dispose()
                Return tt
            End If
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Return objBmp
        End Try

    End Function

    ''' <summary>
    ''' Finds, from the given side, the first row or column that holds a non-white pixel and returns
    ''' its index stepped one pixel outward. When the hit lies on the image edge there is no step:
    ''' top and left then return 0, and bottom and right return Height or Width. If no pixel is
    ''' found, or SideIndex is not 1 to 4, the result is 0.
    ''' </summary>
    Private Function GetNonWhitePixel(ByVal objBmp As Bitmap, ByVal SideIndex As Integer) As Integer
        'Side Index = 1 from Top
        'Side Index = 2 from Left
        'Side Index = 3 from Bottom
        'Side Index = 4 from Right

        Dim objCol As Color
        Dim BtempWidth As Integer
        Dim BTempHeight As Integer

        Select Case SideIndex
            Case 1
                ' Top and bottom scans go row by row and left and right scans go column by column,
                ' so the first hit is the outermost line on that side. Each GetPixel call reads a
                ' single pixel, so a scan's cost grows with the blank area it crosses.
                For BTempHeight = 0 To objBmp.Height - 1
                    For BtempWidth = 0 To objBmp.Width - 1
                        objCol = objBmp.GetPixel(BtempWidth, BTempHeight)
                        ' Hex gives "FF" only for 255 and fewer or different digits for any other
                        ' value, so the joined string equals "FFFFFF" only for pure white. The
                        ' alpha channel is not examined.
                        If Hex(objCol.R) + Hex(objCol.G) + Hex(objCol.B) <> "FFFFFF" Then
                            If BTempHeight = 0 Then
                                Return BTempHeight
                            Else
                                Return BTempHeight - 1
                            End If
                        End If
                    Next
                Next
            Case 2
                For BtempWidth = 0 To objBmp.Width - 1
                    For BTempHeight = 0 To objBmp.Height - 1
                        objCol = objBmp.GetPixel(BtempWidth, BTempHeight)
                        If Hex(objCol.R) + Hex(objCol.G) + Hex(objCol.B) <> "FFFFFF" Then
                            If BtempWidth = 0 Then
                                Return BtempWidth
                            Else
                                Return BtempWidth - 1
                            End If
                        End If
                    Next
                Next
            Case 3
                For BTempHeight = objBmp.Height - 1 To 0 Step -1
                    For BtempWidth = 0 To objBmp.Width - 1
                        objCol = objBmp.GetPixel(BtempWidth, BTempHeight)
                        If Hex(objCol.R) + Hex(objCol.G) + Hex(objCol.B) <> "FFFFFF" Then
                            If BTempHeight = objBmp.Height - 1 Then
                                Return objBmp.Height
                            Else
                                Return BTempHeight + 1
                            End If
                        End If
                    Next
                Next
            Case 4
                For BtempWidth = objBmp.Width - 1 To 0 Step -1
                    For BTempHeight = 0 To objBmp.Height - 1
                        objCol = objBmp.GetPixel(BtempWidth, BTempHeight)
                        If Hex(objCol.R) + Hex(objCol.G) + Hex(objCol.B) <> "FFFFFF" Then
                            If BtempWidth = objBmp.Width - 1 Then
                                Return objBmp.Width
                            Else
                                Return BtempWidth + 1
                            End If
                        End If
                    Next
                Next
        End Select
        Return 0
    End Function

    ''' <summary>
    ''' Draws the whole source into a new bitmap of width × height with bicubic filtering,
    ''' stretching it without keeping the aspect ratio. On success the source bitmap is disposed, so
    ''' the caller must use only the returned one; if an exception is thrown before that, the source
    ''' is returned undisposed.
    ''' </summary>
    Friend Function resizeimage(ByVal ImageToreszie As Bitmap, ByVal width As Integer, ByVal height As Integer) As Bitmap
        Try
            Dim bmp2 As Bitmap = New Bitmap(width, height)
            Dim g As Graphics = Graphics.FromImage(bmp2)
            g.InterpolationMode = System.Drawing.Drawing2D.InterpolationMode.HighQualityBicubic

            g.DrawImage(ImageToreszie, New Rectangle(0, 0, width, height), New Rectangle(0, 0, ImageToreszie.Width, ImageToreszie.Height), GraphicsUnit.Pixel)
            g.Dispose()
            ImageToreszie.Dispose()
            Return bmp2
        Catch
            Return ImageToreszie
        End Try
    End Function
    ''' <summary>
    ''' Fits the viewport to the drawing's extents as seen along its view direction, keeping the
    ''' viewport's width-to-height ratio. The extents are refreshed and moved into view coordinates.
    ''' Then whichever side is larger relative to the ratio sets the viewport size, and the centre
    ''' of the extents becomes the view centre.
    ''' </summary>
    Private Sub SetViewportToExtents(ByVal db As Database, ByVal viewportTableRec As ViewportTableRecord)
        ' Update the database extents
        db.UpdateExt(True)

        ' Get the aspect ratio of the current port
        Dim dViewRatio As Double = viewportTableRec.Width / viewportTableRec.Height

        ' Transform from the database center to view coordinates
        Dim ucs2View As Autodesk.AutoCAD.Geometry.Matrix3d = Autodesk.AutoCAD.Geometry.Matrix3d.PlaneToWorld(viewportTableRec.ViewDirection)
        ucs2View = Autodesk.AutoCAD.Geometry.Matrix3d.Displacement(viewportTableRec.Target - Autodesk.AutoCAD.Geometry.Point3d.Origin) * ucs2View
        ucs2View = Autodesk.AutoCAD.Geometry.Matrix3d.Rotation(-viewportTableRec.ViewTwist, viewportTableRec.ViewDirection, viewportTableRec.Target) * ucs2View
        ' The matrix built above maps view coordinates (view plane, target offset and twist) to
        ' world coordinates. Its inverse maps the world extents into the view plane, so that X and
        ' Y follow the screen axes.
        ucs2View = ucs2View.Inverse()


        ' Transform the database extents to view coordinates
        Dim dbext As New Autodesk.AutoCAD.DatabaseServices.Extents3d(db.Extmin, db.Extmax)
        dbext.TransformBy(ucs2View)

        ' Get the model extent dimensions
        Dim dXdbExtents As Double = dbext.MaxPoint.X - dbext.MinPoint.X
        Dim dYdbExtents As Double = dbext.MaxPoint.Y - dbext.MinPoint.Y


        'Get the "real" (vs. screen percentage) center of view
        Dim curr_pt As New Autodesk.AutoCAD.Geometry.Point2d((dbext.MaxPoint.X + dbext.MinPoint.X) * 0.5,
                                                            (dbext.MaxPoint.Y + dbext.MinPoint.Y) * 0.5)

        ' Check to see which model extent dimension is larger (X or Y)
        ' compared the larger one with the aspect ratio
        ' use the ratio to scale the smaller one, create bounding box.

        If dXdbExtents > (dYdbExtents * dViewRatio) Then
            ' Example with a 2:1 viewport: extents 10 wide and 3 high pass 10 > 6, so the height
            ' becomes 5 and the width 10. Extents 4 wide and 3 high fail the test, so the height
            ' stays 3 and the width becomes 6.
            dYdbExtents = dXdbExtents / dViewRatio
        End If

        ' Set the height, width, and center of the active viewport        
        viewportTableRec.Height = dYdbExtents       'bounding box height
        viewportTableRec.Width = dYdbExtents * dViewRatio   'bounding box width
        viewportTableRec.CenterPoint = curr_pt          'bounding box center point

    End Sub


    ''' <summary>
    ''' Zooms the active tiled viewport of acTempDoc to the drawing's extents without sending a
    ''' command. UpdateTiledViewportsInDatabase first copies the on-screen view into the viewport
    ''' record, so the edit starts from the current view; UpdateTiledViewportsFromDatabase then
    ''' pushes the changed record back to the screen. An AutoCAD runtime error aborts the
    ''' transaction and leaves the view as it was.
    ''' </summary>
    Friend Sub ModelZoomExtents(ByVal acTempDoc As Document)
        Dim db As Database = acTempDoc.Database
        Dim ed As Editor = acTempDoc.Editor

        ' Start a transaction
        Using Trans As Transaction = db.TransactionManager.StartTransaction()
            Try
                ed.UpdateTiledViewportsInDatabase()

                Dim viewportTableRec As ViewportTableRecord = DirectCast(Trans.GetObject(ed.ActiveViewportId, OpenMode.ForWrite), ViewportTableRecord)
                ' Set the Viewportproperties
                SetViewportToExtents(db, viewportTableRec)

                ed.UpdateTiledViewportsFromDatabase()
                Trans.Commit()
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                Trans.Abort()
            End Try
        End Using

    End Sub

    ''' <summary>
    ''' Exports every model-space entity of the active document as a BMP, trims the white border and
    ''' saves the result under GifFileFullName. Before the export, the application window is sized
    ''' from width and height and the view is zoomed to extents, which fixes the size and content of
    ''' the bitmap. Any exception ends the method with nothing saved.
    ''' </summary>
    Friend Sub CaptureImage(ByVal acTempDoc As Document,
                            ByVal GifFileFullName As String,
                            ByVal width As Integer, ByVal height As Integer)
        Dim ImageSize As System.Drawing.Size

        Dim oAcad As Autodesk.AutoCAD.Interop.AcadDocument
        Dim oSelSet As Autodesk.AutoCAD.Interop.AcadSelectionSet
        Dim objAllObjects() As Autodesk.AutoCAD.Interop.Common.AcadEntity
        Dim BMPFileName As String
        Try
            ImageSize = New System.Drawing.Size(width + 20, height + 58)
            'Do ZoomE with LTSCALE = 4 as AutoCAD
            oAcad = DirectCast(Autodesk.AutoCAD.ApplicationServices.Application.AcadApplication.ActiveDocument, Autodesk.AutoCAD.Interop.AcadDocument)
            Call (New HyDrawCAD_Connections.ConnectionsManager).UpdateSetting()


            ' Example: a width of 150 first sets Width to 125 and then, because 150 is under 180,
            ' to 170; a width of 300 keeps 275. Height is always height + 40.
            oAcad.Height = height + 40
            oAcad.Width = width - 25
            If width < 180 Then
                oAcad.Width = width + 20
            End If

            oAcad.Regen(Autodesk.AutoCAD.Interop.Common.AcRegenType.acActiveViewport)
            ' LTSCALE is set before the zoom and stays at 4 after the method returns.
            Autodesk.AutoCAD.ApplicationServices.Core.Application.SetSystemVariable("LTSCALE", 4)
            oAcad.SendCommand("_ZOOM" & vbCr & "_E" & vbCr)
            oAcad.Regen(Autodesk.AutoCAD.Interop.Common.AcRegenType.acActiveViewport)
            If oAcad.SelectionSets IsNot Nothing Then
                For Each [Each] As Autodesk.AutoCAD.Interop.AcadSelectionSet In oAcad.SelectionSets
                    ' A selection set of this name left from an earlier call is removed, so the
                    ' Add below creates a fresh one under the same name.
                    If [Each].Name = "EXportImage" Then
                        [Each].Delete()
                        Exit For
                    End If
                Next
            End If

            oSelSet = oAcad.SelectionSets.Add("EXportImage")
            ' Every model-space entity is copied into the array, so the export covers all of model
            ' space; an empty model space gives an array with no elements.
            ReDim objAllObjects(oAcad.ModelSpace.Count - 1)
            For i As Integer = 0 To oAcad.ModelSpace.Count - 1
                objAllObjects(i) = oAcad.ModelSpace.Item(i)
            Next i
            oSelSet.AddItems(objAllObjects)

            'Export file
            BMPFileName = GifFileFullName.Replace(".gif", String.Empty)
            oAcad.Export(BMPFileName, "BMP", oSelSet)
            oSelSet.Delete()
            oSelSet = Nothing
            oAcad = Nothing


            ' The stream is closed and the BMP deleted before the save. This works because
            ' RemoveWhiteSpaceFromImage returns a new Bitmap copied from the loaded image, and
            ' that copy does not need the stream.
            Dim myStream As New System.IO.FileStream(BMPFileName + ".bmp", IO.FileMode.Open, System.IO.FileAccess.Read)
            Dim myimage As Bitmap = Nothing
            Try
                Using srcImage As System.Drawing.Image = System.Drawing.Image.FromStream(myStream)
                    myimage = RemoveWhiteSpaceFromImage(srcImage)
                End Using
            Finally
                myStream.Close()
                myStream.Dispose()
            End Try
            IO.File.Delete(BMPFileName + ".bmp")

            myimage.Save(GifFileFullName, Drawing.Imaging.ImageFormat.Gif)
            myimage.Dispose()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Builds the preview with CapturePreviewImage instead of an export. The model background is
    ''' switched to white for the capture and set back afterwards, and the view is first zoomed to
    ''' extents with LTSCALE 4. owidth and oheight give the bitmap's pixel size, and the file is
    ''' always written as GIF. Errors while reading or setting the background are ignored, but
    ''' errors from the capture or the save reach the caller.
    ''' </summary>
    Friend Sub CreateImage(ByVal acTempDoc As Document,
                          ByVal GifFilepath As String,
                          ByVal owidth As Double,
                          ByVal oheight As Double)

        Dim color As UInt32
        Try
            'Change background can to white
            'Save background color version

            color = Autodesk.AutoCAD.ApplicationServices.Application.Preferences.Display.GraphicsWinModelBackgrndColor
            ' ToOle returns the colour as an OLE integer, which is converted to UInt32 to match
            ' the type of the preference.
            Autodesk.AutoCAD.ApplicationServices.Application.Preferences.Display.GraphicsWinModelBackgrndColor = Convert.ToUInt32(System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.White))
        Catch ex As Exception
        End Try
        Call (New HyDrawCAD_Connections.ConnectionsManager).UpdateSetting()
        Dim acadApp As Autodesk.AutoCAD.Interop.AcadDocument
        ' The zoom goes to the active document through ActiveX, while the capture below uses
        ' acTempDoc, so both act on the same drawing only when acTempDoc is the active document.
        acadApp = Autodesk.AutoCAD.ApplicationServices.Application.AcadApplication.ActiveDocument
        Autodesk.AutoCAD.ApplicationServices.Core.Application.SetSystemVariable("LTSCALE", 4)
        acadApp.SendCommand("_ZOOM" & vbCr & "_E" & vbCr)
        acadApp.Regen(Autodesk.AutoCAD.Interop.Common.AcRegenType.acActiveViewport)

        'create Image
        Try
            Dim bmp As Bitmap = acTempDoc.CapturePreviewImage(owidth, oheight)
            bmp.Save(GifFilepath, Drawing.Imaging.ImageFormat.Gif)
            bmp.Dispose()
        Finally
            Try
                'Save background color back
                Autodesk.AutoCAD.ApplicationServices.Application.Preferences.Display.GraphicsWinModelBackgrndColor = color
            Catch ex As Exception
            End Try
        End Try

    End Sub
#End Region

#Region "Genus"
    ''' <summary>
    ''' Gives every model-space entity the same fixed colour and descends into block references, so
    ''' their attributes and the entities of their definitions change too. It then turns off the
    ''' layer named "PORT_SYM". Everything runs in one transaction committed at the end, so an
    ''' exception before Commit discards all changes when Using disposes it.
    ''' </summary>
    Friend Sub ChangeSymbolToNonColor(ByVal CurrentDocs As Document)
        Using acTrans As Transaction = CurrentDocs.Database.TransactionManager.StartTransaction
            Dim acBlkTbl As BlockTable
            acBlkTbl = acTrans.GetObject(CurrentDocs.Database.BlockTableId, OpenMode.ForRead)

            Dim acEntity As Entity
            For Each obID As ObjectId In CType(acTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite), Autodesk.AutoCAD.DatabaseServices.BlockTableRecord)
                acEntity = acTrans.GetObject(obID, OpenMode.ForWrite)


                acEntity.Color = Autodesk.AutoCAD.Colors.Color.FromColorIndex(Autodesk.AutoCAD.Colors.ColorMethod.None, 7)


                If TypeOf (acEntity) Is BlockReference Then
                    ' Block definitions are edited in place, so every other insert of the same
                    ' block changes as well. A block inserted several times is processed once for
                    ' each reference.
                    ChangeBlockEnityColorToMonoChrome(acTrans, CType(acEntity, BlockReference))
                End If
            Next
            If acEntity IsNot Nothing Then acEntity.Dispose()

            Dim acLyrTbl As LayerTable
            acLyrTbl = acTrans.GetObject(CurrentDocs.Database.LayerTableId, OpenMode.ForRead)

            Dim acLyrTblRecord As LayerTableRecord
            For Each acObjID As ObjectId In acLyrTbl
                acLyrTblRecord = acTrans.GetObject(acObjID, OpenMode.ForRead)
                ' Only the layer with this name is changed: it is upgraded for the write and
                ' downgraded straight after. Every other layer is only read.
                If acLyrTblRecord.Name = "PORT_SYM" Then
                    acLyrTblRecord.UpgradeOpen()
                    acLyrTblRecord.IsOff = True
                    acLyrTblRecord.DowngradeOpen()
                End If
                acLyrTblRecord.Dispose()
            Next

            acTrans.Commit()
        End Using
    End Sub

    ''' <summary>
    ''' Gives the reference, each of its attribute references and each entity in its block
    ''' definition the fixed colour, recursing into nested block references at any depth. Objects
    ''' are downgraded and disposed after each change, and the caller's transaction commits the
    ''' edits.
    ''' </summary>
    Private Sub ChangeBlockEnityColorToMonoChrome(ByVal acTrans As Transaction, ByVal Blkref As BlockReference)
        Blkref.Color = Autodesk.AutoCAD.Colors.Color.FromColorIndex(Autodesk.AutoCAD.Colors.ColorMethod.None, 7)
        Dim ats As AttributeCollection = Blkref.AttributeCollection
        For I = 0 To ats.Count - 1
            ' Attribute references belong to this reference, not to the block definition, so they
            ' are recoloured here separately from the definition's entities.
            Dim attr As AttributeReference = acTrans.GetObject(ats(I), OpenMode.ForWrite)
            attr.Color = Autodesk.AutoCAD.Colors.Color.FromColorIndex(Autodesk.AutoCAD.Colors.ColorMethod.None, 7)
            attr.DowngradeOpen()
            attr.Dispose()
        Next

        Dim acRecord As BlockTableRecord
        acRecord = acTrans.GetObject(Blkref.BlockTableRecord, OpenMode.ForWrite)
        Dim Ent As Entity
        For Each Id As ObjectId In acRecord

            Ent = acTrans.GetObject(Id, OpenMode.ForWrite)
            Ent.Color = Autodesk.AutoCAD.Colors.Color.FromColorIndex(Autodesk.AutoCAD.Colors.ColorMethod.None, 7)

            If TypeOf (Ent) Is BlockReference Then
                ChangeBlockEnityColorToMonoChrome(acTrans, CType(Ent, BlockReference))
            End If

            Ent.DowngradeOpen()
            Ent.Dispose()
        Next Id
        acRecord.DowngradeOpen()
        acRecord.Dispose()

    End Sub
#End Region
End Module

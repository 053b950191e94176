Imports System.Drawing
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports Autodesk.AutoCAD.Interop
Imports Autodesk.AutoCAD.Interop.Common
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports HyDrawCAD2024_Utility
Imports HyDrawCAD_CommonFunction
Imports VestLocalization
Imports Autodesk.AutoCAD.PlottingServices


Partial Public Class ManageSubSystem
    Inherits UserControl

#Region "Insert Item ID"
    ''' <summary>
    ''' Picks where to attach an item ID on a left or right side: a port keyed P wins outright;
    ''' otherwise the port nearest below CenterPoint, else the nearest one at or above it. Distances
    ''' start at 1000, so ports 1000 or more units away are never chosen, and with no candidate the
    ''' default Point3d (the origin) is returned. Example: CenterPoint.Y 50 with ports at Y 40, 45
    ''' and 60 gives the port at 45.
    ''' </summary>
    Private Function FindInsertionPointLeftAndRight(ByVal PortDictionary As Dictionary(Of String, Point3d), ByVal CenterPoint As Point3d) As Point3d
        Dim NeareastBottomPort, NeareastUpportPort As Double
        NeareastBottomPort = 1000
        NeareastUpportPort = 1000
        Dim InsertionPoint As New Point3d

        If PortDictionary.ContainsKey("P") = True Then
            PortDictionary.TryGetValue("P", InsertionPoint)
            FindInsertionPointLeftAndRight = InsertionPoint
            Exit Function
        End If


        Dim BottomPort As New Point3d
        Dim UpportPort As New Point3d
        For Each key As KeyValuePair(Of String, Point3d) In PortDictionary
            ' A port level with the centre (equal Y) falls into the upper branch; on equal
            ' distances the first port met is kept because the comparisons are strict.
            If key.Value.Y < CenterPoint.Y Then
                If NeareastBottomPort > CenterPoint.Y - key.Value.Y Then
                    NeareastBottomPort = CenterPoint.Y - key.Value.Y
                    BottomPort = key.Value
                End If
            Else
                If NeareastUpportPort > key.Value.Y - CenterPoint.Y Then
                    NeareastUpportPort = key.Value.Y - CenterPoint.Y
                    UpportPort = key.Value
                End If
            End If
        Next

        ' A distance still at 1000 means no port was found on that side of the centre.
        If NeareastBottomPort <> 1000 Then
            FindInsertionPointLeftAndRight = BottomPort
        ElseIf NeareastUpportPort <> 1000 Then
            FindInsertionPointLeftAndRight = UpportPort
        Else
            Exit Function
        End If


    End Function

    ''' <summary>
    ''' Sorts the ports of an inserted symbol by side. The port extents and the symbol's flow lines
    ''' are in block-definition coordinates, so both are mapped through BlkRef.BlockTransform before
    ''' comparison, and the stored point is the port position in world coordinates.
    ''' </summary>
    Private Sub CheckPortPositionForBlockReference(ByVal BlkRef As BlockReference, ByVal PortCollection As ObjectIdCollection, ByVal acTrans As Transaction)

        Dim BlkRecord As BlockTableRecord = acTrans.GetObject(BlkRef.BlockTableRecord, OpenMode.ForRead)

        Dim ModelSpaceExtendY As IntPtr = 0
        Dim ModelSpaceExtendX As IntPtr = 0

        Dim BoundRight As Double = 0
        Dim BoundLeft As Double = 0
        Dim BoundTop As Double = 0
        Dim BoundBottom As Double = 0

        Dim AttDef As AttributeReference
        Dim AttText As String
        Dim PortAttributeID As ObjectId
        Dim BlkPosition As New Point3d

        For Each ID As Object In PortCollection
            Dim PortBlockRef As BlockReference = acTrans.GetObject(CType(ID, ObjectId), OpenMode.ForRead)

            ' All four bounds come from the same best-fit box, which is evaluated once per bound.
            BoundRight = PortBlockRef.GeometryExtentsBestFit.MaxPoint.TransformBy(BlkRef.BlockTransform).X
            BoundLeft = PortBlockRef.GeometryExtentsBestFit.MinPoint.TransformBy(BlkRef.BlockTransform).X
            BoundTop = PortBlockRef.GeometryExtentsBestFit.MaxPoint.TransformBy(BlkRef.BlockTransform).Y
            BoundBottom = PortBlockRef.GeometryExtentsBestFit.MinPoint.TransformBy(BlkRef.BlockTransform).Y

            ' Bounds that the rotation leaves inverted are swapped by arithmetic, per axis: with
            ' top 4 and bottom 10, top becomes 14, bottom 4, then top 10.
            If BoundTop < BoundBottom Then
                BoundTop = BoundBottom + BoundTop
                BoundBottom = BoundTop - BoundBottom
                BoundTop = BoundTop - BoundBottom
            End If
            If BoundRight < BoundLeft Then
                BoundRight = BoundLeft + BoundRight
                BoundLeft = BoundRight - BoundLeft
                BoundRight = BoundRight - BoundLeft
            End If

            ' The port name is the fourth attribute of the port block; a port with fewer than four
            ' attributes makes this indexer throw, and nothing here catches it.
            PortAttributeID = PortBlockRef.AttributeCollection(3)
            AttDef = acTrans.GetObject(PortAttributeID, OpenMode.ForRead)
            AttText = AttDef.TextString.Trim


            ' Only lines on layer ISO_LIN_FLU that touch the port's geometry decide its side. The
            ' first such line that classifies it ends the search, so a port lands in at most one
            ' dictionary, and a port with no qualifying line lands in none.
            For Each ObjID As ObjectId In BlkRecord
                Dim acEnt As DBObject = acTrans.GetObject(ObjID, OpenMode.ForRead)
                If TypeOf (acEnt) Is Line Then
                    Dim PortLine As Line = acEnt
                    If PortLine.Layer.Equals("ISO_LIN_FLU") Then
                        Dim IntersectPortCollection As New Point3dCollection
                        ' The two zero IntPtr arguments fill the API's graphic-system marker
                        ' parameters.
                        PortLine.IntersectWith(PortBlockRef, Intersect.OnBothOperands, IntersectPortCollection, ModelSpaceExtendX, ModelSpaceExtendY)
                        If IntersectPortCollection.Count > 0 Then
                            Dim PortStartPoint As Point3d = PortLine.StartPoint.TransformBy(BlkRef.BlockTransform)
                            Dim PortEndPoint As Point3d = PortLine.EndPoint.TransformBy(BlkRef.BlockTransform)
                            ' A line counts as vertical when its ends differ by at most 0.1 in X.
                            ' It is then top when both ends lie below the port's top bound, and
                            ' bottom when both lie above its bottom bound; top is tested first, so
                            ' a line meeting both tests counts as top. Horizontal lines (Y within
                            ' 0.1) are tested the same way against right, then left. A line that
                            ' fails all of these leaves the search running.
                            If Math.Abs(PortStartPoint.X - PortEndPoint.X) <= 0.1 Then
                                If BoundTop > PortStartPoint.Y And BoundTop > PortEndPoint.Y Then
                                    BlkPosition = PortBlockRef.Position.TransformBy(BlkRef.BlockTransform)
                                    TopPortsDictionary.Add(AttText, BlkPosition)
                                    Exit For
                                ElseIf BoundBottom < PortStartPoint.Y And BoundBottom < PortEndPoint.Y Then
                                    BlkPosition = PortBlockRef.Position.TransformBy(BlkRef.BlockTransform)
                                    BottomPortsDictionary.Add(AttText, BlkPosition)
                                    Exit For
                                End If
                            ElseIf Math.Abs(PortStartPoint.Y - PortEndPoint.Y) <= 0.1 Then
                                If BoundRight > PortStartPoint.X And BoundRight > PortEndPoint.X Then
                                    BlkPosition = PortBlockRef.Position.TransformBy(BlkRef.BlockTransform)
                                    RightPortsDictionary.Add(AttText, BlkPosition)
                                    Exit For
                                ElseIf BoundLeft < PortStartPoint.X And BoundLeft < PortEndPoint.X Then
                                    BlkPosition = PortBlockRef.Position.TransformBy(BlkRef.BlockTransform)
                                    LeftPortsDictionary.Add(AttText, BlkPosition)
                                    Exit For
                                End If
                            End If
                        End If
                    End If
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Same side sorting for a symbol that has been exploded: the ports and the lines in
    ''' SelectedEntities already sit in world coordinates, so no transform and no rotation swap are
    ''' applied, and the stored point is the raw port position.
    ''' </summary>
    Private Sub CheckPortPositionForExplodedBlock(ByVal PortCollection As ObjectIdCollection, ByVal acTrans As Transaction)

        Dim ModelSpaceExtendY As IntPtr = 0
        Dim ModelSpaceExtendX As IntPtr = 0

        Dim BoundRight As Double = 0
        Dim BoundLeft As Double = 0
        Dim BoundTop As Double = 0
        Dim BoundBottom As Double = 0

        Dim AttDef As AttributeReference
        Dim AttText As String
        Dim PortAttributeID As ObjectId
        Dim BlkPosition As New Point3d

        For Each ID As Object In PortCollection
            Dim PortBlockRef As BlockReference = acTrans.GetObject(CType(ID, ObjectId), OpenMode.ForRead)

            BoundRight = PortBlockRef.GeometryExtentsBestFit.MaxPoint.X
            BoundLeft = PortBlockRef.GeometryExtentsBestFit.MinPoint.X
            BoundTop = PortBlockRef.GeometryExtentsBestFit.MaxPoint.Y
            BoundBottom = PortBlockRef.GeometryExtentsBestFit.MinPoint.Y

            ' Same fourth-attribute naming rule as for block references.
            PortAttributeID = PortBlockRef.AttributeCollection(3)
            AttDef = acTrans.GetObject(PortAttributeID, OpenMode.ForRead)
            AttText = AttDef.TextString.Trim


            ' Every selected entity is scanned for each port, so the cost grows with the number of
            ' ports times the selection size.
            For Each ObjID As ObjectId In SelectedEntities
                Dim acEnt As DBObject = acTrans.GetObject(ObjID, OpenMode.ForRead)
                If TypeOf (acEnt) Is Line Then
                    Dim PortLine As Line = acEnt
                    If PortLine.Layer.Equals("ISO_LIN_FLU") Then
                        Dim IntersectPortCollection As New Point3dCollection
                        PortLine.IntersectWith(PortBlockRef, Intersect.OnBothOperands, IntersectPortCollection, ModelSpaceExtendX, ModelSpaceExtendY)
                        If IntersectPortCollection.Count > 0 Then
                            Dim PortStartPoint As Point3d = PortLine.StartPoint
                            Dim PortEndPoint As Point3d = PortLine.EndPoint
                            If Math.Abs(PortStartPoint.X - PortEndPoint.X) <= 0.1 Then
                                If BoundTop > PortStartPoint.Y And BoundTop > PortEndPoint.Y Then
                                    TopPortsDictionary.Add(AttText, PortBlockRef.Position)
                                    Exit For
                                ElseIf BoundBottom < PortStartPoint.Y And BoundBottom < PortEndPoint.Y Then
                                    BottomPortsDictionary.Add(AttText, PortBlockRef.Position)
                                    Exit For
                                End If
                            ElseIf Math.Abs(PortStartPoint.Y - PortEndPoint.Y) <= 0.1 Then
                                If BoundRight > PortStartPoint.X And BoundRight > PortEndPoint.X Then
                                    RightPortsDictionary.Add(AttText, PortBlockRef.Position)
                                    Exit For
                                ElseIf BoundLeft < PortStartPoint.X And BoundLeft < PortEndPoint.X Then
                                    LeftPortsDictionary.Add(AttText, PortBlockRef.Position)
                                    Exit For
                                End If
                            End If
                        End If
                    End If
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Records the union of the geometric extents of all visible model-space entities in
    ''' minBoundryExt and maxBoundryExt. Example: boxes (0,0)-(10,5) and (-2,3)-(4,8) give min
    ''' (-2,0) and max (10,8). With no visible entity the arrays keep their earlier contents.
    ''' </summary>
    Private Sub GetBoundingBox(ByVal acDoc As Document)

        Dim acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction()
        ' The lock lets the transaction work on the document from outside a command; Finally
        ' releases it before the transaction is disposed.
        Dim DocumentLocked As DocumentLock = acDoc.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)

        Try
            Dim acBlkTbl As BlockTable = acTrans.GetObject(acDoc.Database.BlockTableId, OpenMode.ForRead)
            Dim acBlkTblRec As BlockTableRecord = acTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite)

            Dim item As Entity
            Dim bFirstEnt As Boolean = True

            For Each ObjID As ObjectId In acBlkTblRec
                item = acTrans.GetObject(ObjID, OpenMode.ForRead)

                If item.Visible = True AndAlso item.Bounds.HasValue Then
                    ' Entities without extents are skipped. Any other exception in the loop aborts
                    ' the transaction and leaves the arrays with whatever was gathered so far.
                    Dim ent As Extents3d = item.Bounds.Value

                    If bFirstEnt = True Then
                        minBoundryExt(0) = ent.MinPoint.X
                        minBoundryExt(1) = ent.MinPoint.Y
                        maxBoundryExt(0) = ent.MaxPoint.X
                        maxBoundryExt(1) = ent.MaxPoint.Y
                        bFirstEnt = False
                    Else
                        If ent.MinPoint.X <= minBoundryExt(0) Then
                            minBoundryExt(0) = ent.MinPoint.X
                        End If
                        If ent.MinPoint.Y <= minBoundryExt(1) Then
                            minBoundryExt(1) = ent.MinPoint.Y
                        End If
                        If ent.MaxPoint.X >= maxBoundryExt(0) Then
                            maxBoundryExt(0) = ent.MaxPoint.X
                        End If
                        If ent.MaxPoint.Y >= maxBoundryExt(1) Then
                            maxBoundryExt(1) = ent.MaxPoint.Y
                        End If
                    End If
                End If
            Next

            acTrans.Commit()

        Catch ex As Exception
            acTrans.Abort()
        Finally
            acDoc.Editor.UpdateScreen()
            DocumentLocked.Dispose()
            acTrans.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' Brings the ItemID symbol from the symbol library into the drawing at Point as loose
    ''' entities. It runs inside the caller's transaction, so nothing persists unless the caller
    ''' commits. Returns False when the library file is missing (after a message box) or when any
    ''' step throws (with no message).
    ''' </summary>
    Private Function InsertItemID(ByVal acTrans As Transaction, ByVal acDoc As Document, ByVal Point As Point3d) As Boolean

        Dim CUtility As New CUtility

        ' The path is the library root from CUtility plus a fixed subfolder and file name.
        Dim ItemIDPath As String = CUtility.SymbolLibraryPath + "\Miscellaneous Symbols\dwg\ItemID.dwg"

        If Not IO.File.Exists(ItemIDPath) Then
            MsgBox(resManager.GetString("ItemIDNotExistInLibrary"), , Me.Text)
            Return False
        End If

        Try

            Dim acBlkTbl As BlockTable = acTrans.GetObject(acDoc.Database.BlockTableId, OpenMode.ForRead)
            Dim acBlkTblRec As BlockTableRecord = acTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite)

            Dim BlockId As ObjectId = New ObjectId()

            If acBlkTbl.Has("ItemID") Then
                BlockId = acBlkTbl("ItemID")
            Else
            Using sourceDb As Database = New Database(False, True)
                ' The library drawing is read into a separate in-memory database with read
                ' sharing, so other readers of the file are not blocked.
                sourceDb.ReadDwgFile(ItemIDPath, System.IO.FileShare.Read, True, "")

                ' Inserting with an empty name copies the whole source drawing into a new block
                ' table record in this database and returns its id; that record is then renamed
                ' ItemID.
                BlockId = acDoc.Database.Insert(String.Empty, sourceDb, True)

                Dim mBtr As BlockTableRecord = acTrans.GetObject(BlockId, OpenMode.ForWrite)
                mBtr.Name = "ItemID"
                mBtr.Dispose()
            End Using
            End If

            ' A temporary reference to the new block is placed at Point and added to model space
            ' so that it can be exploded.
            Dim acBlkRef As New BlockReference(Point, BlockId)

            acBlkTblRec.AppendEntity(acBlkRef)
            acTrans.AddNewlyCreatedDBObject(acBlkRef, True)

            ' Exploding to owner space copies the block's entities into model space. The reference
            ' is then erased, leaving only those entities, while the ItemID block definition stays
            ' in the block table.
            acBlkRef.ExplodeToOwnerSpace()
            acBlkRef.Erase()

            acBlkTblRec.DowngradeOpen()

            Return True

        Catch
            ' Leaving here returns False, the default value for a Boolean result.
            Exit Function
        End Try


    End Function

#End Region

    ''' <summary>
    ''' Prepares the temporary document and exports a trimmed picture of it. The three property
    ''' helpers run first. Then attribute definitions and texts accepted by IsSolenoidTextEntity are
    ''' erased while the extents of the remaining visible entities are measured, so erased objects
    ''' never widen the picture. The extents set the pixel size, and the background colour and
    ''' LINESMOOTHING are changed only around the capture.
    ''' </summary>
    Private Sub SaveImage(ByVal acTempDoc As Document)

        ''''''''''''''''''changing properties'''''''''''''''''''''''

        ChangePortName(acTempDoc)
        ChangeSolinoidLayer(acTempDoc)
        ChangeSymbolToNonColor(acTempDoc)

        ' Both arrays start at zero, so a scan that aborts early leaves them at zero or only
        ' partly filled, and the size then falls back to the minimums below.
        Dim minExtents(1) As Double
        Dim maxExtents(1) As Double

        Dim acTrans As Transaction = acTempDoc.Database.TransactionManager.StartTransaction()
        Dim DocumentLocked As DocumentLock = acTempDoc.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)

        Dim acBlkTbl As BlockTable = acTrans.GetObject(acTempDoc.Database.BlockTableId, OpenMode.ForRead)
        Dim acBlkTblRec As BlockTableRecord = acTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite)

        Try
            Dim bFirstEnt As Boolean = True
            For Each ObjID As ObjectId In acBlkTblRec
                Dim item As Entity = acTrans.GetObject(ObjID, OpenMode.ForRead)

                ' Objects are opened for read and upgraded only when they are erased, so all other
                ' objects stay read-only.
                If TypeOf (item) Is AttributeDefinition Then
                    item.UpgradeOpen()
                    item.Erase()
                ElseIf TypeOf (item) Is DBText Then
                    If IsSolenoidTextEntity(item) = True Then
                        item.UpgradeOpen()
                        item.Erase()
                    End If
                Else
                    If item.Visible = True AndAlso item.Bounds.HasValue Then
                        Dim ent As Extents3d = item.Bounds.Value

                        If bFirstEnt = True Then
                            minExtents(0) = ent.MinPoint.X
                            minExtents(1) = ent.MinPoint.Y
                            maxExtents(0) = ent.MaxPoint.X
                            maxExtents(1) = ent.MaxPoint.Y
                            bFirstEnt = False
                        Else
                            If ent.MinPoint.X <= minExtents(0) Then
                                minExtents(0) = ent.MinPoint.X
                            End If
                            If ent.MinPoint.Y <= minExtents(1) Then
                                minExtents(1) = ent.MinPoint.Y
                            End If
                            If ent.MaxPoint.X >= maxExtents(0) Then
                                maxExtents(0) = ent.MaxPoint.X
                            End If
                            If ent.MaxPoint.Y >= maxExtents(1) Then
                                maxExtents(1) = ent.MaxPoint.Y
                            End If
                        End If
                    End If
                End If
            Next
            ' Commit keeps the erasures. If anything throws, Abort discards them, and the extents
            ' gathered so far are still used.
            acTrans.Commit()

        Catch ex As Exception
            acTrans.Abort()
        Finally
            DocumentLocked.Dispose()
            acTrans.Dispose()
        End Try

        ' Regen redraws the document after the erasures and before the capture.
        acTempDoc.Editor.Regen()

        Dim width, height As UInteger

        ' Sizes are drawing units scaled by 3.9, and CUInt plus the implicit conversion back to
        ' UInteger round them to whole pixels. Example: a 100 by 30 extent gives 390 by 117;
        ' because 390 exceeds 256, height becomes 117*256/390, about 77, and width becomes 256.
        width = CUInt(Math.Abs(maxExtents(0) - minExtents(0)))
        height = CUInt(Math.Abs(maxExtents(1) - minExtents(1)))

        width = width * 3.9
        height = height * 3.9


        If width > 256 Then  ''''''''''''''create image with bounding box ''''''''''''
            height = CUInt(height * 256 / width)
            width = 256
        ElseIf width < 116 Then
            width = 116
        End If

        If height < 40 Then
            height = 40
        End If

        Dim whitecolor As UInteger

        Try

            ' The current model background colour is kept for restoring later; errors while
            ' reading or setting it are ignored and the capture goes ahead.
            whitecolor = Autodesk.AutoCAD.ApplicationServices.Application.Preferences.Display.GraphicsWinModelBackgrndColor

            ' White is converted to an OLE colour value, the form this preference holds.
            Autodesk.AutoCAD.ApplicationServices.Application.Preferences.Display.GraphicsWinModelBackgrndColor = Convert.ToUInt32(ColorTranslator.ToOle(System.Drawing.Color.White))

        Catch
        End Try

        Dim Linesmoothing_value As Object = Autodesk.AutoCAD.ApplicationServices.Core.Application.GetSystemVariable("LINESMOOTHING")


        ' Line smoothing is off during the capture and restored afterwards; because CaptureImage
        ' swallows its own errors, the restore always runs after it.
        Autodesk.AutoCAD.ApplicationServices.Core.Application.SetSystemVariable("LINESMOOTHING", 0)

        CaptureImage(width, height)

        Autodesk.AutoCAD.ApplicationServices.Core.Application.SetSystemVariable("LINESMOOTHING", Linesmoothing_value)

        Try
            Autodesk.AutoCAD.ApplicationServices.Application.Preferences.Display.GraphicsWinModelBackgrndColor = whitecolor

        Catch
        End Try

    End Sub

    ''' <summary>
    ''' Exports the active document's model space as a BMP through ActiveX, trims it with
    ''' RemoveWhiteSpaceFromImage, and writes the result to strGifFilename. It works on whichever
    ''' document is active, not on one passed in, so the document to capture must be active. Any
    ''' failure ends the routine silently.
    ''' </summary>
    Public Shared Sub CaptureImage(ByVal width As Integer, ByVal height As Integer)

        Try

            Dim newsize As System.Drawing.Size = New System.Drawing.Size(width + 20, height + 58)

            Dim oDoc As AcadDocument = Autodesk.AutoCAD.ApplicationServices.Application.AcadApplication.ActiveDocument

            ' The window is sized from the requested pixels: height plus 40, and width minus 25,
            ' or width plus 20 when the width is below 180. Example: 150 by 100 gives a 170 by 140
            ' window.
            oDoc.Height = height + 40
            oDoc.Width = width - 25

            If width < 180 Then
                oDoc.Width = width + 20
            End If

            oDoc.Regen(AcRegenType.acActiveViewport)

            ' The linetype scale is set to 4 before zooming to extents and regenerating, so the
            ' exported view covers every entity at that scale.
            Autodesk.AutoCAD.ApplicationServices.Core.Application.SetSystemVariable("LTSCALE", 4)

            oDoc.SendCommand("_ZOOM" & vbCr & "_E" & vbCr)

            oDoc.Regen(AcRegenType.acActiveViewport)

            ' Any leftover selection set with this name is removed first, because adding a set
            ' under an existing name fails.
            If oDoc.SelectionSets IsNot Nothing Then
                Dim item As AcadSelectionSet
                For Each item In oDoc.SelectionSets
                    If item.Name = "EXportImage" Then
                        item.Delete()
                        Exit For
                    End If
                Next
            End If

            Dim selset As AcadSelectionSet = oDoc.SelectionSets.Add("EXportImage")
            ' Every model-space entity is gathered by index into the array for the selection set,
            ' so the export covers the whole of model space.
            Dim ent(oDoc.ModelSpace.Count - 1) As AcadEntity

            For i As Integer = 0 To oDoc.ModelSpace.Count - 1
                ent(i) = oDoc.ModelSpace.Item(i)
            Next

            selset.AddItems(ent)

            ' Export receives the base name without extension, and the BMP is read back from that
            ' name plus .bmp.
            Dim strFileName As String = strGifFilename.Replace(".gif", String.Empty)
            oDoc.Export(strFileName, "BMP", selset)
            selset.Delete()
            selset = Nothing
            oDoc = Nothing

            Dim fs As IO.FileStream
            ' The BMP is loaded through a stream and trimmed. The stream is then closed and the
            ' temporary BMP deleted before the trimmed image is saved to the final path.
            fs = New IO.FileStream(strFileName + ".bmp", IO.FileMode.Open, IO.FileAccess.Read)
            Dim ImageBMP As System.Drawing.Image
            ImageBMP = System.Drawing.Image.FromStream(fs)
            Dim SourceBMP As System.Drawing.Image = ImageBMP
            ImageBMP = RemoveWhiteSpaceFromImage(SourceBMP)
            SourceBMP.Dispose()
            fs.Close()
            fs.Dispose()

            IO.File.Delete(strFileName + ".bmp")

            ImageBMP.Save(strGifFilename)
            ImageBMP.Dispose()

        Catch
        End Try

    End Sub

    ''' <summary>
    ''' Alternative capture that calls the API's CapturePreviewImage on the given document instead
    ''' of using the ActiveX export. The window is resized, regenerated and zoomed to extents with
    ''' ModelZoomExtents, and a bitmap of exactly that size is saved as a GIF to strGifFilename. A
    ''' Nothing document returns at once.
    ''' </summary>
    Public Shared Sub CreatePreviewImage(ByVal acTempDoc As Document, ByVal owidth As Integer, ByVal oheight As Integer)
        If acTempDoc Is Nothing Then Exit Sub

        ' Height gains 40 and width loses 25, then gains 45 if it is below 180, so narrow widths
        ' net +20: 150 becomes 170, while 300 becomes 275.
        oheight = oheight + 40

        owidth = owidth - 25

        If owidth < 180 Then

            owidth = owidth + 45

        End If

        Dim size As Windows.Size

        size = New Windows.Size(owidth, oheight)

        acTempDoc.Window.DeviceIndependentSize = size

        acTempDoc.Editor.Regen()

        Autodesk.AutoCAD.ApplicationServices.Core.Application.SetSystemVariable("LTSCALE", 4)

        ModelZoomExtents(acTempDoc)

        ' The captured bitmap has the same width and height as the window size set above.
        Dim bmp As Bitmap = Autodesk.AutoCAD.ApplicationServices.DocumentExtension.CapturePreviewImage(acTempDoc, Convert.ToUInt32(size.Width), Convert.ToUInt32(size.Height))
        ' The format is given explicitly as GIF, and the bitmap is disposed once it is written.
        bmp.Save(strGifFilename, Imaging.ImageFormat.Gif)
        bmp.Dispose()

    End Sub

End Class

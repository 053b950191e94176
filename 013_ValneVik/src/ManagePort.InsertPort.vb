Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.ApplicationServices.Core
Imports Application = Autodesk.AutoCAD.ApplicationServices.Core.Application
Imports System.Windows.Forms
Imports Microsoft.Win32
Imports System.IO
Imports HyDrawLibraryManager_Utility
Imports VestLocalization
Imports HyDrawCAD2024_Utility.Settings
Imports HyDrawCAD_CommonFunction.MiscMethods
Imports ObvaRia

Partial Public Class ManagePort
    Inherits UserControl




#Region " Private Variables "

#End Region


    ''' <summary>
    ''' Returns True as soon as any PORT block reference with a PORT_NAME attribute is found. That
    ''' reference is either one of the given entities or one nested one level inside the definition
    ''' of a given block reference. Returning from inside the Using blocks disposes the transaction
    ''' uncommitted. Because everything is opened for read, that rollback changes nothing.
    ''' </summary>
    Public Function CheckConnectionPoint(ByVal SymbolsObjID As ObjectIdCollection) As Boolean
        ' Start a transaction

        Using acTrans As Transaction = oActiveDocument.Database.TransactionManager.StartTransaction()
            Using docLock As DocumentLock = oActiveDocument.LockDocument()
                Try

                    ' Created lazily here so the IsValidSymbol test below has an instance.
                    ' InsertPort overwrites it with a fresh one each time it inserts.
                    If oSymbolProperty Is Nothing Then
                        oSymbolProperty = New SymbolProperty(oActiveDocument)
                    End If
                    For Each ObjID As ObjectId In SymbolsObjID
                        ' Open the selected object for read
                        Dim acEnt As Entity = acTrans.GetObject(ObjID, OpenMode.ForRead)
                        ' Entities that are not block references are skipped entirely, so plain
                        ' geometry never makes the result True.
                        If TypeOf acEnt Is BlockReference Then
                            Dim acBlkRef As BlockReference = acEnt
                            ' VB's And does not short-circuit, so IsValidSymbol runs for every
                            ' block reference, not only for PORT ones. PORT references that fail
                            ' IsValidSymbol are checked directly. Every other block reference
                            ' falls to the Else branch.
                            If acBlkRef.Name.ToUpper() = "PORT" And oSymbolProperty.IsValidSymbol(acEnt) = False Then


                                Dim attCol As New Collection
                                Dim BlkAttRef As Autodesk.AutoCAD.DatabaseServices.AttributeReference

                                'Loop Attributes and GET matching attribute values
                                Dim attColl As AttributeCollection = acBlkRef.AttributeCollection

                                For Each attObjID As ObjectId In attColl
                                    BlkAttRef = acTrans.GetObject(attObjID, OpenMode.ForRead)
                                    ' The tag is upper-cased first, so "port_name" and "Port_Name"
                                    ' match as well. Only the tag's presence counts; the
                                    ' attribute's text value is never looked at.
                                    If BlkAttRef.Tag.ToUpper() = "PORT_NAME" Then

                                        Return True
                                    End If
                                Next

                            Else
                                ' Scans the block's definition rather than the reference, so only
                                ' PORT references placed directly inside the definition are found.
                                ' Deeper nesting is not searched.
                                Dim blockTableRec As BlockTableRecord = acTrans.GetObject(acBlkRef.BlockTableRecord, OpenMode.ForRead)
                                For Each entObjId As ObjectId In blockTableRec
                                    ' Open the selected object for read
                                    Dim acCurEnt As DBObject = acTrans.GetObject(entObjId, OpenMode.ForRead)
                                    ' Attribute references inside a definition belong to nested
                                    ' references. Only nested PORT blocks are examined.
                                    If TypeOf acCurEnt Is BlockReference Then
                                        Dim acBlkrefrence As BlockReference = acCurEnt
                                        If acBlkrefrence.Name.ToUpper() = "PORT" Then

                                            Dim attCol As New Collection
                                            Dim BlkAttRef As Autodesk.AutoCAD.DatabaseServices.AttributeReference

                                            'Loop Attributes and GET matching attribute values
                                            Dim attColl As AttributeCollection = acBlkrefrence.AttributeCollection

                                            For Each attObjID As ObjectId In attColl
                                                BlkAttRef = acTrans.GetObject(attObjID, OpenMode.ForRead)
                                                If BlkAttRef.Tag.ToUpper() = "PORT_NAME" Then

                                                    Return True
                                                End If
                                            Next
                                        End If
                                    End If
                                Next
                            End If
                        End If
                    Next
                    ' Reached only when no PORT_NAME tag was found, and the function then returns
                    ' False below.
                    acTrans.Commit()
                Catch ex As Autodesk.AutoCAD.Runtime.Exception
                    acTrans.Abort()
                End Try
            End Using
        End Using
        Return False
    End Function


    ''' <summary>
    ''' Returns the centre of the 2D bounding box around the selected entities, with Z fixed at 0.
    ''' PORT block references, attribute references and single-line text are left out of the box.
    ''' With no qualifying entity, the result stays at the origin.
    ''' </summary>
    Private Function GetInsertionPoint() As Point3d

        GetInsertionPoint = New Point3d

        Dim acPtList As New List(Of Double)
        Dim acSList As New List(Of Double)

        Dim PMaxPoint As New Point3d
        Dim PMinPoint As New Point3d
        Dim pModelMaxPoint As New Dictionary(Of String, Point3d)
        Dim pModelMinPoint As New Dictionary(Of String, Point3d)
        ' Start a transaction
        Using acTrans As Transaction = oActiveDocument.Database.TransactionManager.StartTransaction()
            Try

                ' Each entity adds two X values and two Y values, its max and min corners, to
                ' separate lists. The overall min and max are taken after the loop.
                For i As Integer = 0 To SelectedEntities.Length - 1
                    ' Open the selected object for read
                    Dim acEnt As Entity = acTrans.GetObject(SelectedEntities(i), OpenMode.ForRead)
                    If TypeOf acEnt Is BlockReference Then
                        Dim acBlkRef As BlockReference = acEnt
                        If acBlkRef.Name.ToUpper() <> "PORT" Then


                            ' The best-fit extents of a block reference follow its geometry more
                            ' tightly than GeometricExtents.
                            PMaxPoint = acBlkRef.GeometryExtentsBestFit().MaxPoint
                            PMinPoint = acBlkRef.GeometryExtentsBestFit().MinPoint

                            acPtList.Add(PMaxPoint.X)
                            acPtList.Add(PMinPoint.X)
                            acSList.Add(PMaxPoint.Y)
                            acSList.Add(PMinPoint.Y)
                        End If
                    Else
                        ' Text and attributes are excluded, so labels do not pull the centre away
                        ' from the drawn geometry.
                        If Not TypeOf acEnt Is AttributeReference And Not TypeOf acEnt Is DBText Then
                            PMaxPoint = acEnt.GeometricExtents.MaxPoint
                            PMinPoint = acEnt.GeometricExtents.MinPoint

                            acPtList.Add(PMaxPoint.X)
                            acPtList.Add(PMinPoint.X)
                            acSList.Add(PMaxPoint.Y)
                            acSList.Add(PMinPoint.Y)
                        End If
                    End If


                Next
                ' Sorting puts the minimum first and the maximum last. For example, boxes
                ' (0,0)-(10,4) and (20,2)-(30,8) give X values 0..30 and Y values 0..8, so the
                ' centre is (15,4,0).
                If acPtList.Count <> 0 And acSList.Count <> 0 Then
                    acPtList.Sort()
                    acSList.Sort()
                    Dim maxX As Double = acPtList.Item(acPtList.Count - 1)
                    Dim maxY As Double = acSList.Item(acSList.Count - 1)
                    Dim minX As Double = acPtList.Item(0)
                    Dim minY As Double = acSList.Item(0)

                    PMaxPoint = New Point3d(maxX, maxY, 0)
                    PMinPoint = New Point3d(minX, minY, 0)

                    GetInsertionPoint = New Point3d(CDbl((PMaxPoint.X + PMinPoint.X) / 2), CDbl((PMaxPoint.Y + PMinPoint.Y) / 2), 0)
                End If

                acTrans.Commit()
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                acTrans.Abort()
            End Try
        End Using
    End Function

    ''' <summary>
    ''' Runs inside the caller's transaction, which must be committed by the caller. The return is
    ''' False when the symbol file is missing or when any step throws, since the Catch jumps past
    ''' the only True assignment.
    ''' </summary>
    Private Function InsertItemID(ByVal acTrans As Transaction, ByVal acDoc As Document, ByVal Point As Point3d) As Boolean

        Dim cUtility As New HyDrawCAD2024_Utility.CUtility
        Dim sSymbolFile As String = cUtility.SymbolLibraryPath & "\Miscellaneous Symbols\dwg\ItemID.dwg"

        ' Checked before any database work, so a missing file only shows a message and leaves the
        ' drawing untouched.
        If System.IO.File.Exists(sSymbolFile) = False Then
            MsgBox(resManager.GetString("ItemIDNotExistInLibrary"), MsgBoxStyle.OkOnly, MsgCaption)
            InsertItemID = False
            Exit Function
        End If

        Try
            ' Open the Block table for read
            Dim acBlkTbl As BlockTable
            acBlkTbl = acTrans.GetObject(acDoc.Database.BlockTableId, OpenMode.ForRead)

            ' Open the Block table record Model space for write
            Dim acBlkTblRec As BlockTableRecord
            ' Model space is opened for write because the temporary reference is appended to it
            ' below.
            acBlkTblRec = acTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace),
                                            OpenMode.ForWrite)

            ' Load the block into the current database
            Dim acObjId As ObjectId = New ObjectId
            ' When no ItemID definition exists yet, the side database is read from the file and then
            ' imported with an empty block name, which creates a new block definition in the active
            ' drawing. The Using disposes the side database once the import is done.
            If acBlkTbl.Has("ItemID") Then
                acObjId = acBlkTbl.Item("ItemID")
            Else
            Using acSymDB As Database = New Database(False, True)

                acSymDB.ReadDwgFile(sSymbolFile, System.IO.FileShare.Read, True, "")

                ' Add the drawing as a block to the current database
                acObjId = acDoc.Database.Insert(String.Empty, acSymDB, True)

                Dim acSymTblRec As BlockTableRecord

                acSymTblRec = acTrans.GetObject(acObjId, OpenMode.ForWrite)
                ' Renames the imported definition so the reference created below points at a block
                ' called ItemID.
                acSymTblRec.Name = "ItemID"
                acSymTblRec.Dispose()

            End Using
            End If

            ' Create the block reference object
            Dim acBlkRef As New BlockReference(Point, acObjId)

            ' Add the block reference to the current database
            acBlkTblRec.AppendEntity(acBlkRef)
            acTrans.AddNewlyCreatedDBObject(acBlkRef, True)

            ' Exploding into the owner space copies the block's entities into model space. Erasing
            ' the reference afterwards leaves only those loose entities, not a block reference.
            acBlkRef.ExplodeToOwnerSpace()

            acBlkRef.Erase()

            ' Close the block table record
            acBlkTblRec.DowngradeOpen()
            InsertItemID = True
        Catch
            GoTo EndLine
        End Try
EndLine:
    End Function


    ''' <summary>
    ''' Saves a GIF preview of the given document to the shared strGifFilename, which must be set
    ''' first. A null document does nothing. The order matters: resize the window, regenerate, zoom
    ''' to extents, then capture, so that the bitmap shows the whole drawing at the final size.
    ''' </summary>
    Private Sub CreatePreviewImage(ByVal acTempDoc As Document, ByVal owidth As Integer, ByVal oheight As Integer)

        If acTempDoc Is Nothing Then
            Exit Sub
        End If

        ' The requested size is padded before use. For example, 200x100 becomes 175x140, and
        ' because 175 is under 180 the width rises to 220, giving 220x140.
        oheight = oheight + 40
        owidth = owidth - 25
        If owidth < 180 Then
            owidth = owidth + 45
        End If

        Dim IMGSize As System.Windows.Size = New System.Windows.Size(owidth, oheight)

        ' Set the size of the window based ' on the bitmap
        acTempDoc.Window.DeviceIndependentSize = IMGSize

        ' Regenerate the current drawing ' after changing the window
        ' size and do a ZOOM Extent

        acTempDoc.Editor.Regen()

        ' Sets LTSCALE through Application, which acts on the active document rather than
        ' necessarily on acTempDoc.
        Application.SetSystemVariable("LTSCALE", 4)
        ModelZoomExtents(acTempDoc)

        ' Sets the size of the bitmap to
        ' the size of the drawing window

        Dim acBitmap As Bitmap = acTempDoc.CapturePreviewImage(Convert.ToUInt32(IMGSize.Width), Convert.ToUInt32(IMGSize.Height))

        ' Saves the preview image.  The 
        ' options are: BMP, GIF, JPG, PNG, 
        ' or TIFF image formats.
        acBitmap.Save(strGifFilename, Imaging.ImageFormat.Gif)
        ' The bitmap is disposed as soon as it has been written, releasing its GDI resources.
        acBitmap.Dispose()

    End Sub

    ''' <summary>
    ''' Fits the viewport record to the database extents while keeping its width-to-height ratio.
    ''' The record must already be open for write.
    ''' </summary>
    Private Sub SetViewportToExtents(ByVal db As Database,
      ByVal viewportTableRec As ViewportTableRecord)

        ' Ensure the extents are current
        db.UpdateExt(True)

        '-- Compute the viewport's aspect ratio
        Dim aspect As Double = viewportTableRec.Width /
          viewportTableRec.Height

        '-- Now compute the center point of
        '-- the database's extents
        Dim matWcsToDcs As New Matrix3d
        ' Builds the world-to-display transform. It starts from the view plane of the view
        ' direction, moves by the target, applies the negative view twist about the target, and is
        ' finally inverted. This lets the extents be measured in screen axes.
        matWcsToDcs = Matrix3d.PlaneToWorld(viewportTableRec.ViewDirection)
        matWcsToDcs = Matrix3d.Displacement(viewportTableRec.Target - Point3d.Origin) * matWcsToDcs
        matWcsToDcs = Matrix3d.Rotation(-viewportTableRec.ViewTwist, viewportTableRec.ViewDirection, viewportTableRec.Target) * matWcsToDcs
        matWcsToDcs = matWcsToDcs.Inverse()

        '-- Now find the extents
        '-- (This example uses the Extents3d class)
        Dim curExts As Extents3d = New Extents3d(db.Extmin, db.Extmax)
        ' Only the transformed X and Y ranges are used, so depth along the view direction does not
        ' affect the fit.
        curExts.TransformBy(matWcsToDcs)
        Dim width As Double = curExts.MaxPoint.X - curExts.MinPoint.X
        Dim height As Double = curExts.MaxPoint.Y - curExts.MinPoint.Y
        Dim centerPt As New Point2d((curExts.MaxPoint.X + curExts.MinPoint.X) * 0.5,
          (curExts.MaxPoint.Y + curExts.MinPoint.Y) * 0.5)

        '-- Adjust the width and height according
        '-- to the viewport's aspect ratio
        If width > (height * aspect) Then
            ' A wide drawing raises the height so the width still fits. With aspect 2 and extents
            ' 100x20, the height becomes 50 and the width 100. With extents 30x20, the height
            ' stays 20 and the width becomes 40.
            height = width / aspect
        End If

        '-- Set the parameters of the viewport
        viewportTableRec.Height = height
        viewportTableRec.Width = height * aspect
        viewportTableRec.CenterPoint = centerPt

    End Sub

    ''' <summary>
    ''' Zooms only the "*Active" viewport record to the extents. The document is locked for write
    ''' because that record is modified.
    ''' </summary>
    Private Sub ModelZoomExtents(ByVal acTempDoc As Document)

        Dim db As Database = acTempDoc.Database
        Dim ed As Editor = acTempDoc.Editor

        Using docLock As DocumentLock = acTempDoc.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
            Using acTrans As Transaction = db.TransactionManager.StartTransaction
                Try
                    '-- Get the viewports table
                    Dim viewportTable As ViewportTable =
                      (acTrans.GetObject(db.ViewportTableId, OpenMode.ForRead))

                    '-- Loop through the table
                    For Each viewportTableRecId As ObjectId In viewportTable
                        '-- Open the viewport for read
                        Dim viewportTableRec As ViewportTableRecord =
                          (acTrans.GetObject(viewportTableRecId, OpenMode.ForRead))

                        '-- Select only the active viewport
                        If viewportTableRec.Name = "*Active" Then
                            ' Copies the current on-screen view into the table record first, so
                            ' the values read reflect what is displayed.
                            ed.UpdateTiledViewportsInDatabase()
                            '-- Get the viewport for write
                            viewportTableRec.UpgradeOpen()

                            '-- Zoom to extents
                            SetViewportToExtents(db, viewportTableRec)
                            ' Pushes the edited record back to the screen. Without this step the
                            ' new centre and size would stay in the database only.
                            ed.UpdateTiledViewportsFromDatabase()
                        End If
                    Next viewportTableRecId
                    acTrans.Commit()
                Catch ex As Autodesk.AutoCAD.Runtime.Exception

                    acTrans.Abort()
                Finally

                End Try
            End Using

        End Using


    End Sub


    ''' <summary>
    ''' Handles a drop by storing the symbol and the dropped point in shared fields. It then posts
    ''' the command, which runs later from the command line and reads those fields. With
    ''' AskForSymbolInsertionPoint False, no point is picked.
    ''' </summary>
    Private Sub SymbolDroped(ByVal SymbolName As String, ByVal Point As Point3d)
        SelectedLibraryName = "Port"
        SelectedSymbolName = SymbolName
        AskForSymbolInsertionPoint = False
        SymbolInsertionPoint = Point
        ' Focus moves to the main window so the posted command string is executed there and not
        ' swallowed by the palette.
        SetFocus(Application.MainWindow.Handle)
        SendCommand("InsertManagePort")
    End Sub
    ''' <summary>
    ''' Appends each message as a new line. StreamWriter with append set to True creates the file
    ''' when it is absent.
    ''' </summary>
    Sub Log(ByVal msg As String)
        Dim filepath As String = "C:\Northwind\LibraryExplorer.txt"
        Using writer As StreamWriter = New StreamWriter(filepath, True)
            writer.WriteLine(msg)
        End Using
    End Sub

    <Autodesk.AutoCAD.Runtime.CommandMethod("InsertManagePort")>
    Public Sub InsertPortSymbol()

        ' In VB, comparing Nothing with String.Empty gives True, so an unset name also exits here.
        If SelectedSymbolName = String.Empty Then
            Exit Sub
        End If

        ' Start a transaction
        Using acTrans As Transaction = oActiveDocument.Database.TransactionManager.StartTransaction()
            Try
                ' InsertPort starts its own transaction, nested inside this one. Committing here
                ' keeps whatever the inner transaction committed.
                InsertPort()

                ' Save the new object to the database
                acTrans.Commit()
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                acTrans.Abort()
            End Try
        End Using


    End Sub

    ''' <summary>
    ''' Inserts the chosen port symbol in the active document. It disables object snaps for the
    ''' duration and restores them afterwards. The point is either the stored drop point or one
    ''' picked through the symbol preview. It commits only when a point is available and aborts when
    ''' the pick is cancelled.
    ''' </summary>
    Private Sub InsertPort()


        Dim currentOsModeVariableValue As Short
        Dim ItemIdBlockId As New ObjectId

        Try

            ' The previous OSMODE is saved before snaps are switched off, so the restore at the
            ' end can put it back. If reading fails, the saved value stays 0.
            currentOsModeVariableValue = Application.GetSystemVariable("OSMODE")
            Application.SetSystemVariable("OSMODE", 0)
        Catch ex As Autodesk.AutoCAD.Runtime.Exception

        Finally
        End Try

        ' Start a transaction
        Using acTrans As Transaction = oActiveDocument.Database.TransactionManager.StartTransaction()
            ' A protected auto-write lock is taken because the command can run while the palette,
            ' not the editor, holds focus.
            Using docLock As DocumentLock = oActiveDocument.LockDocument(DocumentLockMode.ProtectedAutoWrite, "HyDrawInsertPort", "HyDrawInsertPort", False)

                Try

                    Dim InsertSymbol As Boolean = True
                    Dim UtilityObj As New HyDrawCAD2024_Utility.CUtility
                    If AskForSymbolInsertionPoint = True Then
                        InsertSymbol = False
                        Dim Scale As Double = 1

                        DrawingSettings = HyDrawCAD2024_Utility.CUtility.ReadData(oActiveDocument)


                        ' An imperial drawing scales the millimetre symbol by 1/25.4, rounded to
                        ' six places, which gives 0.03937.
                        If DrawingSettings.DrawingUnit = HyDrawCAD2024_Utility.Settings.EnumUnitType.Imperial Then
                            Dim MM As Double = 25.4
                            Scale = Math.Round((1 / MM), 6)
                        End If

                        Dim sDrawingFileName As String = UtilityObj.GetFileName(SelectedSymbolName)

                        Dim acBlkTbl As BlockTable
                        acBlkTbl = acTrans.GetObject(oActiveDocument.Database.BlockTableId, OpenMode.ForRead)

                        ' Prepare symbol for insertion with a symbol preview
                        Dim IDBlockId As ObjectId
                        Dim frm As SymbolPreview

                        ' The block definition is reused when one named after the file already
                        ' exists. Otherwise the drawing is imported and its definition renamed to
                        ' the file name, so later insertions find it by that name.
                        If Not acBlkTbl.Has(sDrawingFileName) Then
                            Using acSymDB As Database = New Database(False, True)
                                acSymDB.ReadDwgFile(SelectedSymbolName, System.IO.FileShare.Read, True, "")

                                ' Add the drawing as a block to the current database             
                                IDBlockId = oActiveDocument.Database.Insert(String.Empty, acSymDB, True)

                                Dim acSymTblRec As BlockTableRecord
                                acSymTblRec = acTrans.GetObject(IDBlockId, OpenMode.ForWrite)
                                acSymTblRec.Name = sDrawingFileName
                                acSymTblRec.Dispose()

                            End Using
                        Else
                            Dim blkRecord As BlockTableRecord = acTrans.GetObject(acBlkTbl.Item(sDrawingFileName), OpenMode.ForRead)
                            IDBlockId = blkRecord.Id
                            blkRecord.Dispose()
                        End If

                        frm = New SymbolPreview(sDrawingFileName, Scale, False, False)
                        frm.IsPortSymnol = True
                        ' The preview returns False when no point is picked. InsertSymbol then
                        ' stays False and the transaction is aborted below.
                        If frm.DoGetPoint(IDBlockId) Then
                            SymbolInsertionPoint = frm.InSertionPoint
                            InsertSymbol = True
                        End If
                    End If



                    If InsertSymbol = True Then

                        Dim Irad As Double = 0.1
                        ' The metric radius is 2 drawing units and the imperial radius is 0.1.
                        If DrawingSettings.DrawingUnit = HyDrawCAD2024_Utility.Settings.EnumUnitType.Metric Then
                            Irad = 2
                        End If
                        Dim PInsertionPoint As New Point3d(SymbolInsertionPoint.X - Irad, SymbolInsertionPoint.Y - Irad, 0)
                        Dim PInsertionPoint1 As New Point3d(SymbolInsertionPoint.X + Irad, SymbolInsertionPoint.Y + Irad, 0)

                        ' Pick All
                        Dim aType(0) As TypedValue
                        aType.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "VESTHyDrawEnv"), 0)
                        Dim bPickEntityBeforeCommand As Boolean = True
                        Dim bIncludeImportLayers As Boolean = False
                        Dim dMinimumDistance As Double = 0
                        Dim bAddToExistingSelection As Boolean = False

                        Dim objInsertblkFrmLib As New ObvaRia.CInsertSymbol
                        Dim ErrMessage As String = String.Empty


                        ' New symbol insertion engine
                        objInsertblkFrmLib.InsertPointX = SymbolInsertionPoint.X
                        objInsertblkFrmLib.InsertPointY = SymbolInsertionPoint.Y
                        objInsertblkFrmLib.InsertPointZ = SymbolInsertionPoint.Z
                        objInsertblkFrmLib.AskInsertionPoint = False
                        objInsertblkFrmLib.DataLibrary = "Generic"
                        objInsertblkFrmLib.SymbolType = "Hydraulics"
                        objInsertblkFrmLib.ComponentType = "Port"
                        objInsertblkFrmLib.DrawingName = UtilityObj.GetFileName(SelectedSymbolName)
                        objInsertblkFrmLib.DrawingFolderPath = UtilityObj.GetFolderPath(SelectedSymbolName)

                        oSymbolProperty = New SymbolProperty(oActiveDocument)
                        ' A failed insertion only shows the engine's message. The colouring and
                        ' commit below still run.
                        If objInsertblkFrmLib.InsertExplodedSymbol(ItemIdBlockId, ErrMessage, True) = False Then
                            MsgBox(ErrMessage, MsgBoxStyle.OkOnly, MsgCaption)
                        End If
                        objInsertblkFrmLib = Nothing

                        ' Applies the colour settings using the ID the engine was given for this
                        ' insertion.
                        SetSymbolColorPerSetting(ItemIdBlockId)

                        acTrans.Commit()
                    Else
                        acTrans.Abort()
                    End If

                Catch ex As Autodesk.AutoCAD.Runtime.Exception
                    acTrans.Abort()
                Finally

                End Try
            End Using
            ' The screen refresh and the new command prompt happen after the lock is released but
            ' while the transaction is still open.
            oActiveDocument.Editor.UpdateScreen()


            acedPostCommandPrompt()
        End Using

        ' Restore the system variables
        Try

            ' Runs whether the insertion succeeded, failed or was cancelled, because it sits after
            ' both Using blocks.
            Application.SetSystemVariable("OSMODE", currentOsModeVariableValue)
        Catch ex As Autodesk.AutoCAD.Runtime.Exception

            'error occur while restreing the system variables
        Finally
        End Try

    End Sub


    ''' <summary>
    ''' Handles a double-click. It stores the symbol, asks for a pick point instead of using a
    ''' stored one, and clears TextSymbolReplace before posting the command.
    ''' </summary>
    Private Sub SymbolDoubleClick(ByVal imgName As String)
        SelectedLibraryName = "Port"
        SelectedSymbolName = imgName
        AskForSymbolInsertionPoint = True
        SymbolInsertionPoint = New Point3d
        TextSymbolReplace = String.Empty

        SetFocus(Application.MainWindow.Handle)

        SendCommand("InsertManagePort")
    End Sub


    Private Sub SendCommand(ByVal Name As String)
        ' Each Chr(3) cancels a running command, like pressing Escape. Sending two also clears a
        ' nested prompt before the new command starts.
        oActiveDocument.SendStringToExecute(Chr(3) & Chr(3), True, False, False)
        ' The carriage return submits the command name. The last argument echoes it on the command
        ' line.
        oActiveDocument.SendStringToExecute(Name & vbCr, True, False, True)
    End Sub


    Private Sub HyDrawPropManager_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        KeyPressed = e.KeyCode
    End Sub

    Private Sub HyDrawPropManager_KeyPress(sender As Object, e As KeyPressEventArgs) Handles Me.KeyPress

        ' Tab is handled here because the control otherwise keeps it. ProcessTabKey(True) moves
        ' focus to the next control, and Handled stops the character going further.
        If KeyPressed = Keys.Tab Then
            ProcessTabKey(True)
            e.Handled = True
        ElseIf KeyPressed = Keys.Enter Then

        End If

    End Sub


    ''' <summary>
    ''' Looks up a library by name, ignoring case. It returns the database name and passes the
    ''' library name and database path back through the ByRef parameters, and it also sets the
    ''' shared symbolLibPath. With no match, all three results are empty strings.
    ''' </summary>
    Public Shared Function GetDatabaseNamebyLibraryName(ByVal LibraryName As String, ByRef DataLibrary As String, ByRef DatabasePath As String) As String

        Dim Idx As Short
        Dim DataBase As String = String.Empty
        Dim DBLibrary As String = String.Empty
        Dim DBPath As String = String.Empty

        Dim NextIdx As Short = oLibList.getCount()

        ' The list is indexed from 1 up to its count, and the first matching entry wins.
        For Idx = 1 To NextIdx
            If UCase(LibraryName) = UCase(oLibList.GetLibraryName(Idx)) Then
                DataBase = oLibList.GetDataBaseName(Idx)
                DBLibrary = oLibList.GetLibraryName(Idx)
                DBPath = oLibList.GetDataBasePath(Idx)
                symbolLibPath = oLibList.GetSymbolLibraryPath(Idx)
                Exit For
            End If
        Next

        GetDatabaseNamebyLibraryName = DataBase
        DataLibrary = DBLibrary
        DatabasePath = DBPath

        ' Clears any error left in VB's legacy Err object before returning.
        If Err.Number Then Err.Clear()
    End Function

End Class

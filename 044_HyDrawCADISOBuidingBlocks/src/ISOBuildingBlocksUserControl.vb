Imports System.IO
Imports HyDrawCAD2024_Utility
Imports Autodesk.AutoCAD
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.Geometry
Imports HyDrawCAD2024_Utility.Settings


''' <summary>
''' Lists symbol drawing files as tiles whose Tag holds the file path, and turns a drop or a
''' double-click on a tile into a queued InsertISO command. Both handlers store the path and a mode
''' flag in shared fields, then cancel any running command and send InsertISO, which reads those
''' fields later; so the fields must be set before SendCommand is called. A drop supplies a world
''' point at once, while a double-click lets SymbolPreview pick the point, angle and flips. The
''' command copies the drawing's model space into the active drawing, moves its base point onto the
''' target, scales millimetre drawings, and uses CAD900FlipRotate to turn and mirror a single
''' inserted block reference. The header label collapses or expands the list.
''' </summary>
Public Class ISOBuildingBlocksUserControl
    ''' <summary>
    ''' Shared, like symbolpath and Point, so that values set by the drop or double-click handlers
    ''' can still be read when AutoCAD later runs the queued InsertISO command, whichever instance
    ''' runs it. True selects the interactive preview path and False selects the drop point.
    ''' </summary>
    Private Shared AskForInsertionPoint As Boolean = False
    Private Shared symbolpath As String = ""
    ''' <summary>
    ''' The drop location in world coordinates. It is read only when AskForInsertionPoint is False.
    ''' </summary>
    Private Shared Point As Geometry.Point3d = Nothing
    Private WithEvents oDocs As Autodesk.AutoCAD.ApplicationServices.Document

    ''' <summary>
    ''' Raised at the start of every tile drag, before AutoCAD's drag-and-drop loop begins.
    ''' </summary>
    Public Event StartDrag()
    Private mvarLibraryID As Integer
    ''' <summary>
    ''' A new target is built for every drag, so its drop event reaches OnDropSymbol once per drop.
    ''' </summary>
    Private mDroptarget As MyDropTarget
    ''' <summary>
    ''' Supplies the localized texts for the file-not-found message and the drop error; it is
    ''' created in New.
    ''' </summary>
    Private resManager As VestLocalization.ResManager

    ''' <summary>
    ''' Holds a new GUID string for each insertion. It names the preview and, when the drawing holds
    ''' a single block reference, becomes the new name of that reference's definition.
    ''' </summary>
    Private mvarInsertedBlockName As String
    ''' <summary>
    ''' Both dictionaries are keyed by attribute tag and read in CAD900FlipRotate. IsInsideDict
    ''' decides whether an attribute is turned in place or moved back to its AttribOldLocation
    ''' entry.
    ''' </summary>
    Private IsInsideDict As Dictionary(Of String, Boolean)
    Private AttribOldLocation As Dictionary(Of String, Point3d)
    ''' <summary>
    ''' Attribute tag that is never rotated. It is compared with uppercased tags, so any case
    ''' matches there.
    ''' </summary>
    Private Const ItemIDTag As String = "ITEM#"

    Public WriteOnly Property LibraryID() As Integer
        Set(ByVal value As Integer)
            mvarLibraryID = value
        End Set
    End Property

    Private Sub ListViewISOBuildingBlocks_ItemDrag(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemDragEventArgs) Handles ListViewISOBuildingBlocks.ItemDrag
        RaiseEvent StartDrag()
        mDroptarget = New MyDropTarget
        ' A fresh target is made just above, so this handler is attached only once to each target
        ' object.
        AddHandler mDroptarget.SymbolDropedinTheDrawing, New MyDropTarget.SymbolDropedinTheDrawingEventHandler(AddressOf OnDropSymbol)
        ' The first selected tile is the drag payload. OnDropSymbol reads it back as a
        ' ListViewItem and takes the drawing path from its Tag.
        Application.DoDragDrop(Me, ListViewISOBuildingBlocks.SelectedItems(0), DragDropEffects.All, mDroptarget)

    End Sub
    ''' <summary>
    ''' Drop path: it converts the drop position to a world point, stores it with the tile's path in
    ''' the shared fields, and queues InsertISO with AskForInsertionPoint False, so the command
    ''' inserts at that point with no preview, rotation or flip.
    ''' </summary>
    Public Sub OnDropSymbol(ByVal e As DragEventArgs)
        Dim acEditor As Editor = Core.Application.DocumentManager.MdiActiveDocument.Editor
        Try
            AskForInsertionPoint = False
            ' e.X and e.Y are the pixel position of the drop, which PointToWorld maps into the
            ' drawing's world coordinates.
            Point = acEditor.PointToWorld(New System.Windows.Point(e.X, e.Y))
            Dim s_item As ListViewItem = e.Data.GetData(GetType(System.Windows.Forms.ListViewItem))
            symbolpath = s_item.Tag.ToString
            ' A missing file stops the insert and shows a localized message captioned with the
            ' parent's text.
            If IO.File.Exists(symbolpath) Then
                SendCommand("InsertISO")
            Else
                MsgBox(resManager.GetString("DrawingFileNotExistOrUsingEvalVersion"), MsgBoxStyle.OkOnly, Me.Parent.Text)
            End If
        Catch ex As System.Exception
            ' Any failure in this handler is written to the command line instead of propagating
            ' into the drag loop.
            acEditor.WriteMessage(resManager.GetString("ErrorHandlingOnDrop") & ex.Message)
        End Try
    End Sub
    Private Sub ListViewISOBuildingBlocks_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ListViewISOBuildingBlocks.MouseDoubleClick
        ' Nothing happens when no tile is selected. Otherwise the command will ask for a point
        ' through SymbolPreview.
        If ListViewISOBuildingBlocks.SelectedItems.Count > 0 Then
            AskForInsertionPoint = True
            symbolpath = ListViewISOBuildingBlocks.SelectedItems(0).Tag.ToString
            If IO.File.Exists(symbolpath) Then
                SendCommand("InsertISO")
            Else
                MsgBox(resManager.GetString("DrawingFileNotExistOrUsingEvalVersion"), MsgBoxStyle.OkOnly, Me.Parent.Text)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Refreshes oActiveDocument, which InsertExplodedSymbolIntoDrawing then works on, and queues
    ''' two Chr(3) cancels followed by the command name and a carriage return. The strings run when
    ''' AutoCAD is idle, so the command starts only after this handler returns and any active
    ''' command has been cancelled.
    ''' </summary>
    Private Sub SendCommand(ByVal Name As String)
        oActiveDocument = Core.Application.DocumentManager.MdiActiveDocument
        oActiveDocument.SendStringToExecute(Chr(3) & Chr(3), True, False, False)
        oActiveDocument.SendStringToExecute(Name & vbCr, True, False, False)
    End Sub
    Private Sub SendCancelCommand()
        oActiveDocument = Core.Application.DocumentManager.MdiActiveDocument
        ' Cancels only when some command is running, unlike SendCommand, which always sends the
        ' cancels.
        If oActiveDocument.CommandInProgress <> "" Then
            oActiveDocument.SendStringToExecute(Chr(3) & Chr(3), True, False, False)
        End If
    End Sub
    Function IsOpenINBE() As Boolean
        Dim blockeditor As Integer
        ' BLOCKEDITOR is read into an Integer and compared with "1" through VB's implicit
        ' conversion, so the function returns True only when the variable equals 1.
        blockeditor = Core.Application.GetSystemVariable("BLOCKEDITOR")
        If blockeditor = "1" Then
            Return True
        Else : Return False
        End If
    End Function


    ''' <summary>
    ''' Reads the stored drawing into a side database and copies it once into the active database as
    ''' a block definition (entId1), which serves only as the preview and is erased afterwards. The
    ''' source's model-space entities are then cloned straight into model space, moved so the source
    ''' INSBASE lands on the target point, and scaled.
    ''' </summary>
    <CommandMethod("InsertISO")> _
    Public Sub InsertExplodedSymbolIntoDrawing()
        Dim acEditor As Editor = oActiveDocument.Editor
        Dim AttrName As String
        Dim path As String
        path = symbolpath
        Dim sdt As Point3d
        Dim entid As ObjectId
        Dim idCol As ObjectIdCollection
        Dim insertId As ObjectId
        Dim xScale As Double = 1
        Dim oCalvaTec As Settings = HyDrawCAD2024_Utility.CUtility.ReadData(oActiveDocument)
        ' For millimetre drawings, rounding to 6 places gives 0.03937 (the literal equals 1/25.4).
        ' Every other unit keeps a scale of 1.
        If oCalvaTec.DrawingUnit = Settings.EnumUnitType.Millimeter Then
            xScale = Math.Round(0.03937007874015748, 6)
        End If

        Dim blotable As BlockTable
        Dim blorecord As BlockTableRecord
        Dim blreflist As Collection
        Dim idmap As IdMapping
        Dim db As Database = oActiveDocument.Database
        Dim EntObjIDCopy As ObjectId
        Dim obref As BlockReference
        Dim InsbasePt As Point3d
        Dim varPointer As BlockTableRecordEnumerator
        Dim SrcVarPointer As BlockTableRecordEnumerator
        Dim NewSelectedPoint As Point3d
        idmap = New IdMapping
        idCol = New ObjectIdCollection

        ' Writing to the active database needs the document lock, and it is released only after
        ' every transaction below has ended.
        Using lockDoc As DocumentLock = oActiveDocument.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)

            ' The side database is built without default objects and without a document. The file
            ' is opened for reading and other processes may still read it.
            Using blkdb As New Database(False, True)
                Dim entId1 As ObjectId
                blkdb.ReadDwgFile(path, FileShare.Read, True, "")
                mvarInsertedBlockName = System.Guid.NewGuid.ToString()
                ' preserveSourceDatabase True leaves blkdb usable, so its model-space ids can
                ' still be gathered and cloned after the insert.
                entId1 = oActiveDocument.Database.Insert("", blkdb, True)

                Using lTrans As Autodesk.AutoCAD.DatabaseServices.Transaction = _
                            blkdb.TransactionManager.StartTransaction()

                    Dim bt As BlockTable = DirectCast(lTrans.GetObject(blkdb.BlockTableId, OpenMode.ForRead), BlockTable)
                    Dim btr As BlockTableRecord = DirectCast(lTrans.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForRead), BlockTableRecord)
                    SrcVarPointer = btr.GetEnumerator
                    varPointer = btr.GetEnumerator()
                    ' Collects every model-space entity id of the source drawing. These ids, not
                    ' the block definition from Insert, are what gets cloned into the drawing.
                    While SrcVarPointer.MoveNext()
                        idCol.Add(SrcVarPointer.Current)
                    End While
                    lTrans.Commit()
                    ' The source base point. Every clone is moved by the vector from this point to
                    ' the target, so the base point ends up exactly on the picked or dropped
                    ' point.
                    InsbasePt = blkdb.Insbase
                    Dim ModifyPntToInsert As Boolean = False
                    Dim ocaretYPoint As Point3d = Nothing
                    Dim NewSelectedAngle As Double = 0
                    Dim IFFlipVertical As Boolean = False
                    Dim IFFlipHorrizontal As Boolean = False
                    Dim IsRotate As Boolean = False
                    If AskForInsertionPoint = True Then
                        SymbolPreview.countHorz = 0
                        SymbolPreview.countVert = 0
                        Dim mSymbolReview As SymbolPreview
                        mSymbolReview = New SymbolPreview(mvarInsertedBlockName, xScale, False, False)

                        ' When DoGetPoint returns False, ModifyPntToInsert skips the cloning, but
                        ' the temporary block definition is still erased and the transaction still
                        ' commits.
                        If Not mSymbolReview.DoGetPoint(entId1) Then
                            ModifyPntToInsert = True
                        End If
                        ocaretYPoint = mSymbolReview.InSertionPoint
                        NewSelectedAngle = mSymbolReview.GetAngle
                        IFFlipVertical = mSymbolReview.GetFlipVertical
                        ' GetFlipHorrizontal gives a number, and any value other than 0 counts as
                        ' a horizontal flip.
                        IFFlipHorrizontal = Not (mSymbolReview.GetFlipHorrizontal = 0)

                        mSymbolReview = Nothing
                    Else
                        ' The drop path keeps angle 0 and both flip flags False, so
                        ' CAD900FlipRotate changes nothing there.
                        ocaretYPoint = Point
                    End If

                    Using trans As Transaction = oActiveDocument.Database.TransactionManager.StartTransaction

                        blotable = trans.GetObject(oActiveDocument.Database.BlockTableId, OpenMode.ForRead)

                        blorecord = trans.GetObject(blotable(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
                        ' The preview definition is erased on both the success path and the
                        ' skipped path, so no GUID-named definition is left in the block table.
                        If Not entId1.IsErased Then
                            Dim blkRec As BlockTableRecord = trans.GetObject(entId1, OpenMode.ForWrite)
                            blkRec.Erase()
                            blkRec.DowngradeOpen()
                            blkRec = Nothing

                            If ModifyPntToInsert = False Then
                                ' Clones the collected source entities into active model space.
                                ' Ignore keeps any same-named records already in the target, and
                                ' idmap records the clone of each source id.
                                oActiveDocument.Database.WblockCloneObjects(idCol, blorecord.ObjectId, idmap, DuplicateRecordCloning.Ignore, False)

                                Dim IsFlip As Boolean = False
                                ' Example: INSBASE (0,0), target (100,50), entity point (10,0).
                                ' The displacement gives (110,50), and scaling by 0.03937 about
                                ' the target gives (100.3937,50). The target point itself never
                                ' moves under the scaling.
                                Dim displaceMatrix As Matrix3d = Matrix3d.Displacement(InsbasePt.GetVectorTo(ocaretYPoint))
                                Dim ObjScaleMatrix As Matrix3d = Matrix3d.Scaling(xScale, ocaretYPoint)
                                For Each objectid As Autodesk.AutoCAD.DatabaseServices.ObjectId In idCol
                                    Dim EntObj As Entity
                                    Dim EntObjID As ObjectId
                                    EntObjID = objectid
                                    ' idmap is keyed by the source id, and its Value is the
                                    ' clone's id in the active database.
                                    Dim idps As IdPair = idmap(EntObjID)
                                    Dim OjectRefInserted As Entity = trans.GetObject(idps.Value, OpenMode.ForWrite)
                                    'check whether if only one object into drawing and then change this block name to some so that it becomes "insbutton"
                                    'so parent dwg also has "insbutton" then both will be mis-evaluate for same_named_blockref
                                    If idCol.Count = 1 Then
                                        ' Rename, flip or rotate and hidden-layer cleanup happen
                                        ' only when the drawing holds exactly one block reference.
                                        ' Drawings with several entities are only moved and
                                        ' scaled, so the preview's angle and flips do not apply to
                                        ' them.
                                        If TypeOf OjectRefInserted Is Autodesk.AutoCAD.DatabaseServices.BlockReference Then
                                            Dim oInsblkRef As Autodesk.AutoCAD.DatabaseServices.BlockReference = CType(OjectRefInserted, Autodesk.AutoCAD.DatabaseServices.BlockReference)
                                            Dim blockDef As BlockTableRecord = trans.GetObject(oInsblkRef.BlockTableRecord, OpenMode.ForWrite)
                                            blockDef.Name = mvarInsertedBlockName
                                            'Rotate the block while insertion in Flip/Mirror Direction when using Bulk Insert
                                            CAD900FlipRotate(oInsblkRef, trans, NewSelectedAngle, IFFlipHorrizontal, IFFlipVertical, IsRotate, IsFlip, SymbolPreview.countVert, SymbolPreview.countHorz)

                                            Dim definition As Autodesk.AutoCAD.DatabaseServices.BlockTableRecord = CType(trans.GetObject(oInsblkRef.BlockTableRecord, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead), Autodesk.AutoCAD.DatabaseServices.BlockTableRecord)
                                            Dim varptr As Autodesk.AutoCAD.DatabaseServices.BlockTableRecordEnumerator
                                            varptr = definition.GetEnumerator
                                            While varptr.MoveNext
                                                EntObj = trans.GetObject(varptr.Current, OpenMode.ForRead)
                                                ' The layer name is uppercased before comparison, so
                                                ' any spelling case of HYD_ADJ_HID is removed from
                                                ' the definition.
                                                If EntObj.Layer.ToUpperInvariant.Equals("HYD_ADJ_HID") Then
                                                    EntObj.UpgradeOpen()
                                                    EntObj.Erase()
                                                End If
                                            End While
                                        End If
                                    End If
                                    ' The order matters: the move comes first so that the scaling
                                    ' about the target point acts on the placed geometry. Scaling
                                    ' first would shrink distances measured from the target before
                                    ' the move and put the symbol somewhere else.
                                    OjectRefInserted.TransformBy(displaceMatrix)
                                    OjectRefInserted.TransformBy(ObjScaleMatrix)
                                    ' After the transform, each single-line text is set to
                                    ' base-left justification.
                                    If TypeOf OjectRefInserted Is Autodesk.AutoCAD.DatabaseServices.DBText Then
                                        Dim oText As Autodesk.AutoCAD.DatabaseServices.DBText = CType(OjectRefInserted, Autodesk.AutoCAD.DatabaseServices.DBText)
                                        oText.Justify = Autodesk.AutoCAD.DatabaseServices.AttachmentPoint.BaseLeft
                                    End If

                                    ' Each clone is released inside the loop, so only one clone is
                                    ' open at a time.
                                    OjectRefInserted.DowngradeOpen()
                                    OjectRefInserted.Dispose()
                                Next

                            End If
                        End If
                        trans.Commit()
                    End Using
                End Using
            End Using
        End Using
        ' Queues one more cancel, which runs once AutoCAD is idle after this command.
        oActiveDocument.SendStringToExecute(Chr(3), True, False, False)
    End Sub
    ''' <summary>
    ''' Rotation comes first, then the horizontal flip, then the vertical flip, and each step
    ''' measures fresh best-fit extents. Each step works about the extents' centre and then moves
    ''' Position back, so the net effect is a turn or mirror about the insertion point. Rot and
    ''' isFlip report back whether a step ran.
    ''' </summary>
    Public Sub CAD900FlipRotate(ByRef oInsertedBlkRef As BlockReference, ByVal trans As Transaction, ByVal angleR As Double, ByVal flipHorz As Boolean, ByVal flipVert As Boolean, ByRef Rot As Boolean, ByRef isFlip As Boolean, ByVal countvert As Integer, ByVal countHorz As Integer)

        Dim col As New Collection
        Dim oAttrollCollnInserted As AttributeCollection = oInsertedBlkRef.AttributeCollection
        Dim BlkExtents As Extents3d = oInsertedBlkRef.GeometryExtentsBestFit
        If Not angleR = 0 Then
            Rot = True
            Dim StartpntEnt As Geometry.Point3d = oInsertedBlkRef.GeometryExtentsBestFit.MaxPoint
            Dim EndpntEnt As Geometry.Point3d = oInsertedBlkRef.GeometryExtentsBestFit.MinPoint
            Dim centerP As New Geometry.Point3d(EndpntEnt.X + (StartpntEnt.X - EndpntEnt.X) / 2, EndpntEnt.Y + (StartpntEnt.Y - EndpntEnt.Y) / 2, Nothing)
            ' The rotation is about the extents' centre, but the displacement right after it
            ' brings Position back. A rotation followed by that move equals a rotation of angleR
            ' about the insertion point.
            Dim rotationMatrix As Matrix3d = Matrix3d.Rotation(angleR, New Vector3d(0, 0, 1), centerP)
            Dim insertPoint As Geometry.Point3d = oInsertedBlkRef.Position
            oInsertedBlkRef.TransformBy(rotationMatrix)
            Dim displaceMatrix As Matrix3d = Matrix3d.Displacement(oInsertedBlkRef.Position.GetVectorTo(insertPoint))
            oInsertedBlkRef.TransformBy(displaceMatrix)

            For Each id As Autodesk.AutoCAD.DatabaseServices.ObjectId In oAttrollCollnInserted
                Dim oAttRef As Autodesk.AutoCAD.DatabaseServices.AttributeReference = CType(trans.GetObject(id, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForWrite), Autodesk.AutoCAD.DatabaseServices.AttributeReference)
                ' Both dictionaries are read with the attribute's exact tag, so every attribute
                ' tag must be present in both, or the lookup throws.
                Dim oldloc As Point3d = AttribOldLocation.Item(oAttRef.Tag)
                Dim textblock As Boolean = IsInsideDict(oAttRef.Tag)
                ' Attributes not marked in IsInsideDict are put back at their stored location and
                ' then given the same corrective move as the block, with rotation 0, so they stay
                ' level.
                If textblock = False Then
                    If oAttRef.Tag.ToUpperInvariant = ItemIDTag Then
                        oAttRef.Rotation = 0
                        Dim BlkName As String
                        oAttRef.TransformBy(Matrix3d.Displacement(oAttRef.Position.GetVectorTo(oldloc)))
                        oAttRef.TransformBy(displaceMatrix)
                    Else

                        Dim BlkName As String
                        oAttRef.TransformBy(Matrix3d.Displacement(oAttRef.Position.GetVectorTo(oldloc)))
                        oAttRef.TransformBy(displaceMatrix)
                        oAttRef.Rotation = 0


                    End If
                Else
                    'The <ITEM#> attribute is not rotated
                    If oAttRef.Tag.ToUpperInvariant = ItemIDTag Then
                        ' Attributes marked in IsInsideDict stay where the rotation put them.
                        ' ITEM# is kept level and every other attribute takes angleR.
                        oAttRef.Rotation = 0
                    Else
                        oAttRef.Rotation = angleR
                    End If
                End If
            Next

            ' Each non-empty text in the definition is turned by -angleR about its own centre.
            ' Combined with the block's +angleR turn, it keeps its original world orientation and
            ' stays readable.
            Dim blkrec As Autodesk.AutoCAD.DatabaseServices.BlockTableRecord = CType(trans.GetObject(oInsertedBlkRef.BlockTableRecord, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead), Autodesk.AutoCAD.DatabaseServices.BlockTableRecord)
            Dim varptr As Autodesk.AutoCAD.DatabaseServices.BlockTableRecordEnumerator
            varptr = blkrec.GetEnumerator
            While varptr.MoveNext
                Dim EntObj As Entity = trans.GetObject(varptr.Current, OpenMode.ForRead)
                If TypeOf EntObj Is Autodesk.AutoCAD.DatabaseServices.DBText Then
                    Dim oText As Autodesk.AutoCAD.DatabaseServices.DBText = CType(EntObj, Autodesk.AutoCAD.DatabaseServices.DBText)


                    If Not oText.TextString.Trim = String.Empty Then
                        ' A text is skipped only when it starts with "<SOLENOID" and ends with
                        ' "FUNCTION>" or "ID>". For example, "<SOLENOID ID>" is left alone, while
                        ' "<SOLENOID>" is turned because it ends with neither.
                        If Not oText.TextString.ToUpperInvariant.StartsWith("<SOLENOID") Or Not (oText.TextString.ToUpperInvariant.EndsWith("FUNCTION>") Or oText.TextString.ToUpperInvariant.EndsWith("ID>")) Then
                            Try
                                oText.UpgradeOpen()
                                Dim ExtText As Geometry.Extents3d = oText.GeometricExtents
                                Dim textCenter As New Geometry.Point3d((ExtText.MinPoint.X) + ((ExtText.MaxPoint.X) - (ExtText.MinPoint.X)) / 2, (ExtText.MinPoint.Y) + ((ExtText.MaxPoint.Y) - (ExtText.MinPoint.Y)) / 2, Nothing)
                                oText.TransformBy(Matrix3d.Rotation(-angleR, New Vector3d(0, 0, 1), textCenter))
                                oText.DowngradeOpen()
                            Catch e1 As System.Exception

                            End Try
                        End If
                    End If

                End If
            End While

        End If
        ' The flip applies only for an odd count. For example, 3 flips, while 2 does not because
        ' two flips cancel out.
        If Not countHorz Mod 2 = 0 Then
            If flipHorz Then
                isFlip = True
                Dim StartpntTextEnt As Geometry.Point3d = oInsertedBlkRef.GeometryExtentsBestFit.MaxPoint
                Dim EndpntTextEnt As Geometry.Point3d = oInsertedBlkRef.GeometryExtentsBestFit.MinPoint
                Dim insertPoint As Geometry.Point3d = oInsertedBlkRef.Position
                Dim MiddleStartP As New Geometry.Point3d((EndpntTextEnt.X) + ((StartpntTextEnt.X) - (EndpntTextEnt.X)) / 2, (EndpntTextEnt.Y), Nothing)
                Dim MiddleEndP As New Geometry.Point3d((EndpntTextEnt.X) + ((StartpntTextEnt.X) - (EndpntTextEnt.X)) / 2, (StartpntTextEnt.Y), Nothing)
                Dim Linemiddle As New Geometry.Line3d(MiddleStartP, MiddleEndP)
                oInsertedBlkRef.TransformBy(Matrix3d.Mirroring(Linemiddle))
                Dim displaceMatrix As Matrix3d = Matrix3d.Displacement(oInsertedBlkRef.Position.GetVectorTo(insertPoint))
                oInsertedBlkRef.Position = oInsertedBlkRef.Position.TransformBy(displaceMatrix)

                For Each id As Autodesk.AutoCAD.DatabaseServices.ObjectId In oAttrollCollnInserted
                    Dim oAttRef As Autodesk.AutoCAD.DatabaseServices.AttributeReference = CType(trans.GetObject(id, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForWrite), Autodesk.AutoCAD.DatabaseServices.AttributeReference)
                    Dim textblock As Boolean = IsInsideDict(oAttRef.Tag)
                    ' An empty attribute gets placeholder text while its extents are measured and
                    ' mirrored, and it is cleared again afterwards.
                    If oAttRef.TextString.Trim = String.Empty Then
                        oAttRef.TextString = "ATTRIBUTE"
                    End If
                    Dim AttribMax As Point3d = oAttRef.GeometricExtents.MaxPoint
                    Dim AttribMin As Point3d = oAttRef.GeometricExtents.MinPoint
                    ' Each attribute is mirrored across a vertical line through its own Position,
                    ' so it flips in place rather than across the block.
                    Dim AttribMirrorLine As New Line3d(New Point3d(oAttRef.Position.X, oAttRef.Position.Y, 0), New Point3d(oAttRef.Position.X, oAttRef.Position.Y + (AttribMax.Y - AttribMin.Y), 0))
                    oAttRef.TransformBy(Matrix3d.Mirroring(AttribMirrorLine))
                    ' ITEM# is moved with TransformBy, and every other attribute has only its
                    ' Position reassigned by the same displacement.
                    If oAttRef.Tag = ItemIDTag Then
                        oAttRef.TransformBy(displaceMatrix)
                    Else
                        oAttRef.Position = oAttRef.Position.TransformBy(displaceMatrix)
                    End If
                    If oAttRef.TextString = "ATTRIBUTE" Then
                        oAttRef.TextString = String.Empty
                    End If
                Next
            End If
        End If
        ' The same odd-count rule applies to countvert as to countHorz.
        If Not countvert Mod 2 = 0 Then
            If flipVert Then
                isFlip = True
                Dim StartpntEnt As Geometry.Point3d = oInsertedBlkRef.GeometryExtentsBestFit.MaxPoint
                Dim EndpntEnt As Geometry.Point3d = oInsertedBlkRef.GeometryExtentsBestFit.MinPoint
                Dim BlkHeight As Double = GetBlkrefBestHieght(oInsertedBlkRef, trans, StartpntEnt, EndpntEnt)
                Dim centerP As New Geometry.Point3d((EndpntEnt.X) + ((StartpntEnt.X) - (EndpntEnt.X)) / 2, (EndpntEnt.Y) + ((StartpntEnt.Y) - (EndpntEnt.Y)) / 2, Nothing)
                Dim insertPoint As Geometry.Point3d = oInsertedBlkRef.Position
                Dim MiddleStartP As New Geometry.Point3d((EndpntEnt.X), (EndpntEnt.Y) + ((StartpntEnt.Y) - (EndpntEnt.Y)) / 2, Nothing)
                Dim MiddleEndP As New Geometry.Point3d((StartpntEnt.X), (EndpntEnt.Y) + ((StartpntEnt.Y) - (EndpntEnt.Y)) / 2, Nothing)
                Dim Linemiddle As New Geometry.Line3d(MiddleStartP, MiddleEndP)
                ' This mirrors the block across the horizontal line at the extents' mid-height,
                ' and the Position reset below turns it into a mirror about the horizontal line
                ' through the insertion point.
                oInsertedBlkRef.TransformBy(Matrix3d.Mirroring(Linemiddle))
                Dim MirroredPoint As Geometry.Point3d = oInsertedBlkRef.Position
                Dim displaceMatrix As Matrix3d = Matrix3d.Displacement(oInsertedBlkRef.Position.GetVectorTo(insertPoint))
                oInsertedBlkRef.Position = oInsertedBlkRef.Position.TransformBy(displaceMatrix)

                For Each id As Autodesk.AutoCAD.DatabaseServices.ObjectId In oAttrollCollnInserted
                    Dim oAttRef As Autodesk.AutoCAD.DatabaseServices.AttributeReference = CType(trans.GetObject(id, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForWrite), Autodesk.AutoCAD.DatabaseServices.AttributeReference)
                    Dim textblock As Boolean = IsInsideDict(oAttRef.Tag)
                    If oAttRef.TextString.Trim = String.Empty Then
                        oAttRef.TextString = "ATTRIBUTE"
                    End If
                    Dim AttribPosition As Point3d = oAttRef.Position
                    BlkExtents = oAttRef.GeometricExtents
                    Dim AttribMax As Point3d = oAttRef.GeometricExtents.MaxPoint
                    Dim AttribMin As Point3d = oAttRef.GeometricExtents.MinPoint
                    ' Each attribute is mirrored across the bottom edge of its own extents.
                    Dim AttribMirrorLine As New Line3d(New Point3d(AttribMin.X, AttribMin.Y, 0), New Point3d(AttribMax.X, AttribMin.Y, 0))
                    oAttRef.TransformBy(Matrix3d.Mirroring(AttribMirrorLine))
                    ' Attributes marked in IsInsideDict move down by block height minus attribute
                    ' height, with both heights taken before the mirror. For example, block Y
                    ' 0..20 and attribute height 3 give a drop of 17. Both branches compute the
                    ' same Y.
                    If textblock Then
                        If oAttRef.Tag.ToUpperInvariant = ItemIDTag Then
                            oAttRef.TransformBy(Matrix3d.Displacement(oAttRef.Position.GetVectorTo(New Point3d(oAttRef.Position.X, oAttRef.Position.Y - ((StartpntEnt.Y - EndpntEnt.Y) - (AttribMax.Y - AttribMin.Y)), 0))))
                        Else
                            oAttRef.Position = New Point3d(oAttRef.Position.X, oAttRef.Position.Y - (StartpntEnt.Y - EndpntEnt.Y) + (AttribMax.Y - AttribMin.Y), 0)
                        End If
                    Else
                        ' Unmarked attributes go back to their stored location and then take the
                        ' block's corrective move.
                        Dim oldloc As Point3d = AttribOldLocation.Item(oAttRef.Tag)
                        oAttRef.TransformBy(Matrix3d.Displacement(oAttRef.Position.GetVectorTo(oldloc)))
                        oAttRef.TransformBy(displaceMatrix)
                    End If
                    If oAttRef.TextString = "ATTRIBUTE" Then
                        oAttRef.TextString = String.Empty
                    End If
                Next
            End If
        End If


    End Sub
    ''' <summary>
    ''' This is the single-entity form of CAD900FlipRotate. The angle affects only DBText and Line,
    ''' each turned by -angleR about its own centre. Flips mirror across the entity's own extents
    ''' centre lines, and no position is restored.
    ''' </summary>
    Public Sub CAD900FlipRotateForEntity(ByRef oInsertedBlkRef As Entity, ByVal trans As Transaction, ByVal angleR As Double, ByVal flipHorz As Boolean, ByVal flipVert As Boolean, ByRef Rot As Boolean, ByRef isFlip As Boolean, ByVal countvert As Integer, ByVal countHorz As Integer)

        Dim col As New Collection
        Dim EntExtents As Extents3d = oInsertedBlkRef.GeometricExtents
        If Not angleR = 0 Then
            Rot = True
            Dim StartpntEnt As Geometry.Point3d = oInsertedBlkRef.GeometricExtents.MaxPoint
            Dim EndpntEnt As Geometry.Point3d = oInsertedBlkRef.GeometricExtents.MinPoint
            Dim centerP As New Geometry.Point3d(EndpntEnt.X + (StartpntEnt.X - EndpntEnt.X) / 2, EndpntEnt.Y + (StartpntEnt.Y - EndpntEnt.Y) / 2, Nothing)
            Dim SelectedEnt As Entity = oInsertedBlkRef
            If TypeOf SelectedEnt Is Autodesk.AutoCAD.DatabaseServices.DBText Then
                Dim oText As Autodesk.AutoCAD.DatabaseServices.DBText = CType(SelectedEnt, Autodesk.AutoCAD.DatabaseServices.DBText)


                If Not oText.TextString.Trim = String.Empty Then
                    ' This uses the same solenoid exclusion as the block version.
                    If Not oText.TextString.ToUpperInvariant.StartsWith("<SOLENOID") Or Not (oText.TextString.ToUpperInvariant.EndsWith("FUNCTION>") Or oText.TextString.ToUpperInvariant.EndsWith("ID>")) Then
                        Try
                            oText.UpgradeOpen()
                            Dim ExtText As Geometry.Extents3d = oText.GeometricExtents
                            Dim textCenter As New Geometry.Point3d((ExtText.MinPoint.X) + ((ExtText.MaxPoint.X) - (ExtText.MinPoint.X)) / 2, (ExtText.MinPoint.Y) + ((ExtText.MaxPoint.Y) - (ExtText.MinPoint.Y)) / 2, Nothing)
                            oText.TransformBy(Matrix3d.Rotation(-angleR, New Vector3d(0, 0, 1), textCenter))
                            oText.DowngradeOpen()
                        Catch e1 As System.Exception

                        End Try
                    End If
                End If

            ElseIf TypeOf SelectedEnt Is Autodesk.AutoCAD.DatabaseServices.Line Then
                ' A line is turned about the midpoint of its extents, which for a straight line is
                ' its own midpoint.
                Dim LineSelected As Autodesk.AutoCAD.DatabaseServices.Line = CType(SelectedEnt, Autodesk.AutoCAD.DatabaseServices.Line)
                LineSelected.UpgradeOpen()
                Dim Ext As Geometry.Extents3d = LineSelected.GeometricExtents
                Dim centerP1 As New Geometry.Point3d((Ext.MinPoint.X) + ((Ext.MaxPoint.X) - (Ext.MinPoint.X)) / 2, (Ext.MinPoint.Y) + ((Ext.MaxPoint.Y) - (Ext.MinPoint.Y)) / 2, Nothing)
                LineSelected.TransformBy(Matrix3d.Rotation(-angleR, New Vector3d(0, 0, 1), centerP1))
                LineSelected.DowngradeOpen()
            End If
        End If
        ' A horizontal flip mirrors across the vertical line through the extents' centre, but only
        ' for an odd count with flipHorz set.
        If Not countHorz Mod 2 = 0 Then
            If flipHorz Then
                isFlip = True
                Dim StartpntTextEnt As Geometry.Point3d = oInsertedBlkRef.GeometricExtents.MaxPoint
                Dim EndpntTextEnt As Geometry.Point3d = oInsertedBlkRef.GeometricExtents.MinPoint
                Dim MiddleStartP As New Geometry.Point3d((EndpntTextEnt.X) + ((StartpntTextEnt.X) - (EndpntTextEnt.X)) / 2, (EndpntTextEnt.Y), Nothing)
                Dim MiddleEndP As New Geometry.Point3d((EndpntTextEnt.X) + ((StartpntTextEnt.X) - (EndpntTextEnt.X)) / 2, (StartpntTextEnt.Y), Nothing)
                Dim Linemiddle As New Geometry.Line3d(MiddleStartP, MiddleEndP)
                oInsertedBlkRef.TransformBy(Matrix3d.Mirroring(Linemiddle))
            End If
        End If
        ' A vertical flip mirrors across the horizontal mid-line of the extents, under the same
        ' odd-count rule.
        If Not countvert Mod 2 = 0 Then
            If flipVert Then
                isFlip = True

                Dim StartpntEnt As Geometry.Point3d = oInsertedBlkRef.GeometricExtents.MaxPoint
                Dim EndpntEnt As Geometry.Point3d = oInsertedBlkRef.GeometricExtents.MinPoint

                Dim centerP As New Geometry.Point3d((EndpntEnt.X) + ((StartpntEnt.X) - (EndpntEnt.X)) / 2, (EndpntEnt.Y) + ((StartpntEnt.Y) - (EndpntEnt.Y)) / 2, Nothing)

                Dim MiddleStartP As New Geometry.Point3d((EndpntEnt.X), (EndpntEnt.Y) + ((StartpntEnt.Y) - (EndpntEnt.Y)) / 2, Nothing)
                Dim MiddleEndP As New Geometry.Point3d((StartpntEnt.X), (EndpntEnt.Y) + ((StartpntEnt.Y) - (EndpntEnt.Y)) / 2, Nothing)
                Dim Linemiddle As New Geometry.Line3d(MiddleStartP, MiddleEndP)
                oInsertedBlkRef.TransformBy(Matrix3d.Mirroring(Linemiddle))

            End If
        End If


    End Sub
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        resManager = New VestLocalization.ResManager
        ' oActiveDocument starts as the document active at construction, and SendCommand replaces
        ' it before each insert.
        oActiveDocument = Core.Application.DocumentManager.MdiActiveDocument
        ' Add any initialization after the InitializeComponent() call.

    End Sub
    Private Sub LblISOBuildingBlock_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles LblISOBuildingBlock.Click
        ' ImageIndex also stores the state: 1 means expanded, which is the designer's starting
        ' value with the list visible, and 0 means collapsed.
        If LblISOBuildingBlock.ImageIndex = 1 Then
            LblISOBuildingBlock.ImageIndex = 0
            ListViewISOBuildingBlocks.Visible = False
            ' When collapsed, the control shrinks to the header panel's height, so only the label
            ' remains.
            Me.Height = PanelLabelISOUC.Height
        Else
            LblISOBuildingBlock.ImageIndex = 1
            ListViewISOBuildingBlocks.Visible = True
            ' When expanding, the height is not restored here but is left to
            ' ISOBuilingBlocks.ResizeViewWhenPaletteResize.
            ISOBuilingBlocks.ResizeViewWhenPaletteResize()
        End If
    End Sub
    ''' <summary>
    ''' An AutoCAD drop target that refreshes the editor's screen on a drop and then passes the
    ''' WinForms drag arguments, with the dragged item and the pixel position, to OnDropSymbol
    ''' through its event.
    ''' </summary>
    Private Class MyDropTarget
        Inherits Autodesk.AutoCAD.Windows.DropTarget

        Event SymbolDropedinTheDrawing(ByVal e As DragEventArgs)

        Public Overrides Sub OnDrop(ByVal e As System.Windows.Forms.DragEventArgs)
            Core.Application.DocumentManager.MdiActiveDocument.Editor.UpdateScreen()
            RaiseEvent SymbolDropedinTheDrawing(e)
        End Sub

    End Class
End Class

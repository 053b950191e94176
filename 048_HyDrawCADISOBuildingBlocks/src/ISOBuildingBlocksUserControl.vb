Imports System.IO
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports VestLocalization
Imports Autodesk.AutoCAD.ApplicationServices.Core
Imports Autodesk.AutoCAD.ApplicationServices

Public Class ISOBuildingBlocksUserControl

#Region "Module Variables"
    ''' <summary>
    ''' Shared, not per instance, so that the values the palette sets on drop or double-click reach
    ''' InsertISO. AutoCAD runs that command method on an instance it creates itself, not on the
    ''' palette control. True means the preview asks the user for the point; False means the drop
    ''' location stored in Point is used as is.
    ''' </summary>
    Private Shared AskForInsertionPoint As Boolean = False
    ''' <summary>
    ''' Full path of the symbol drawing taken from the chosen list item's Tag. OnDropSymbol and the
    ''' double-click handler set it just before sending InsertISO, which reads it back.
    ''' </summary>
    Private Shared symbolpath As String = ""
    ''' <summary>
    ''' World-coordinate drop point computed in OnDropSymbol. It is used as the insertion point only
    ''' when AskForInsertionPoint is False.
    ''' </summary>
    Private Shared Point As New Autodesk.AutoCAD.Geometry.Point3d
    Private WithEvents oDocs As Document
    ''' <summary>
    ''' Raised at the start of an item drag, before AutoCAD's drag loop takes over.
    ''' </summary>
    Public Event StartDrag()
    Private mvarLibraryID As Integer
    Public WriteOnly Property LibraryID As Integer
        Set(value As Integer)
            mvarLibraryID = value
        End Set
    End Property

    ''' <summary>
    ''' A fresh target is created for every drag, and OnDropSymbol is attached to its drop event.
    ''' </summary>
    Private mDroptarget As MyDropTarget

    Private resourceManager As ResManager

    ''' <summary>
    ''' A new GUID string for each InsertISO run. It is passed to SymbolPreview and becomes the name
    ''' of the cloned nested block definition.
    ''' </summary>
    Private mvarInsertedBlockName As String
    ''' <summary>
    ''' Keyed by attribute tag. CAD900FlipRotate reads it for every attribute it touches, so each
    ''' tag of the inserted reference must be present or the lookup throws.
    ''' </summary>
    Private IsInsideDict As System.Collections.Generic.Dictionary(Of String, Boolean)
    ''' <summary>
    ''' Keyed by attribute tag, it gives the point an attribute outside the symbol is moved back to
    ''' before the block's offset is reapplied. The same rule applies: every tag looked up must
    ''' exist.
    ''' </summary>
    Private AttribOldLocation As System.Collections.Generic.Dictionary(Of String, Point3d)
    ''' <summary>
    ''' The tag that CAD900FlipRotate handles apart from other attributes. That code compares
    ''' against the same literal.
    ''' </summary>
    Private Const ItemIDTag As String = "ITEM#"
#End Region
#Region "PICK AN EXISTING SYMBOL FROM LIST"
    ''' <summary>
    ''' A drag places the selected ListViewItem itself in the drag data. The drop side reads the
    ''' file path back from its Tag.
    ''' </summary>
    Private Sub ListViewISOBuildingBlocks_ItemDrag(sender As Object, e As ItemDragEventArgs) Handles ListViewISOBuildingBlocks.ItemDrag
        RaiseEvent StartDrag()

        mDroptarget = New MyDropTarget()

        ' The drop target has no document context of its own. Its event routes the drop back to
        ' this control, which converts the point and starts the command.
        AddHandler mDroptarget.SymbolDropedinTheDrawing, AddressOf OnDropSymbol

        ' AutoCAD runs the drag and calls mDroptarget.OnDrop when the item is released over the
        ' drawing. SelectedItems(0) assumes a selection exists, which ItemDrag implies.
        Autodesk.AutoCAD.ApplicationServices.Application.DoDragDrop(Me, ListViewISOBuildingBlocks.SelectedItems(0), System.Windows.Forms.DragDropEffects.All, mDroptarget)

    End Sub

    ''' <summary>
    ''' The drop path of insertion. It stores the world point and the file path in the shared
    ''' fields, then queues InsertISO. Any failure is only written to the command line.
    ''' </summary>
    Public Sub OnDropSymbol(ByVal e As System.Windows.Forms.DragEventArgs)
        Dim ed As Editor
        ed = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor
        Try
            ' A drop already carries a location, so the preview step in InsertISO is skipped.
            AskForInsertionPoint = False
            Dim p As New System.Windows.Point(e.X, e.Y)

            ' e.X and e.Y are screen coordinates. PointToWorld converts them through the viewport
            ' under the cursor into a WCS point.
            Point = ed.PointToWorld(p, ed.GetViewportNumber(p))
            Dim droppedItem As ListViewItem = e.Data.GetData(GetType(ListViewItem))

            symbolpath = droppedItem.Tag.ToString()

            ' The command is only sent when the file exists; otherwise a localized message box is
            ' shown with the palette's title.
            If IO.File.Exists(symbolpath) Then
                SendCommand("InsertISO")
            Else
                MsgBox(resourceManager.GetString("DrawingFileNotExistOrUsingEvalVersion"), , Me.Parent.Text)
            End If
        Catch ex As System.Exception
            ed.WriteMessage(resourceManager.GetString("ErrorHandlingOnDrop") & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' The double-click path to insertion. It clears no point, and instead sets
    ''' AskForInsertionPoint so InsertISO runs the interactive preview.
    ''' </summary>
    Private Sub ListViewISOBuildingBlocks_MouseDoubleClick(sender As Object, e As MouseEventArgs) Handles ListViewISOBuildingBlocks.MouseDoubleClick
        If ListViewISOBuildingBlocks.SelectedItems.Count > 0 Then
            AskForInsertionPoint = True
            symbolpath = ListViewISOBuildingBlocks.SelectedItems(0).Tag.ToString()
            If IO.File.Exists(symbolpath) Then
                SendCommand("InsertISO")
            Else
                MsgBox(resourceManager.GetString("DrawingFileNotExistOrUsingEvalVersion"), , Me.Parent.Text)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Two ChrW(3) characters act as two cancels. This ends whatever command is active, so the
    ''' queued name starts at a clean prompt. The vbCr submits the command.
    ''' </summary>
    Private Sub SendCommand(Name As String)
        ' The active document is read again here rather than relying on the one captured in the
        ' constructor, because the user may have switched drawings since.
        oActiveDocument = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        oActiveDocument.SendStringToExecute(ChrW(3) & ChrW(3), True, False, False)
        oActiveDocument.SendStringToExecute(Name & vbCr, True, False, False)
    End Sub

    ''' <summary>
    ''' Sends the double cancel only when CommandInProgress is non-empty, so an idle command line
    ''' gets no stray input.
    ''' </summary>
    Private Sub SendCancelCommand()
        oActiveDocument = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        If oActiveDocument.CommandInProgress <> "" Then
            oActiveDocument.SendStringToExecute(ChrW(3) & ChrW(3), True, False, False)
        End If
    End Sub
    ''' <summary>
    ''' Reads the BLOCKEDITOR system variable and returns True when it reports 1.
    ''' </summary>
    Public Function IsOpenINBE() As Boolean
        Dim BlockEditorNumValue As Integer
        BlockEditorNumValue = Autodesk.AutoCAD.ApplicationServices.Core.Application.GetSystemVariable("BLOCKEDITOR")

        If BlockEditorNumValue = "1" Then
            Return True
        Else
            Return False
        End If
    End Function

#Region "AutoCAD Commands"

#Region "InsertExplodedSymbol Command"
    ''' <summary>
    ''' Builds the chosen symbol's geometry in the active drawing's model space as loose copies of
    ''' the symbol file's model-space entities. It moves them so the file's base point lands on the
    ''' insertion point, then scales them about that point. When the only entity is a block
    ''' reference, the preview's rotation and flips are applied and hidden adjustment-layer geometry
    ''' is removed.
    ''' </summary>
    <CommandMethod("InsertISO")> _
    Public Sub InsertExplodedSymbolIntoDrawing()
        Dim ed As Editor = oActiveDocument.Editor
        ' This local copy shadows the shared field for the rest of the command.
        Dim symbolpath As String = ISOBuildingBlocksUserControl.symbolpath 'full path to symbol file as stored into the library

        Dim scale As Double = 1.0

        ' Scale stays 1 unless the drawing settings say inches. Then it becomes
        ' Math.Round(1/25.4, 6) = 0.03937, so a 25.4-unit symbol ends up about 1 unit across.
        Dim settings As HyDrawCAD2024_Utility.Settings = HyDrawCAD2024_Utility.CUtility.ReadData(oActiveDocument)
        If settings.DrawingUnit = HyDrawCAD2024_Utility.Settings.EnumUnitType.Inch Then
            scale = Math.Round(1 / 25.4, 6)
        End If

        Dim db As Database = oActiveDocument.Database
        Dim blk As ObjectId
        Dim cloningIdMap As New IdMapping
        Dim ids As New ObjectIdCollection

        ' This is the point you click to insert the block
        Dim transformationPoint As Point3d
        ' The command can be started from the palette, so the document is locked explicitly before
        ' any database writes.
        Using docLock As DocumentLock = oActiveDocument.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)

            ' Note that using a temporary database is most likely more 
            ' efficient than inserting and erasing a real block, assuming
            ' that our block refers to a "substantial" number of objects
            ' to keep internally.

            Using tempdb As Database = New Database(False, True)

                ' Opens the symbol file read-only into a side database with no document. Nothing
                ' from the file enters the drawing until WblockCloneObjects below.
                tempdb.ReadDwgFile(symbolpath, IO.FileShare.Read, True, "")

                ' A new name for every insertion, so the definition renamed below never collides
                ' with an earlier insertion's.
                mvarInsertedBlockName = Guid.NewGuid.ToString
                ' Clone the objects into the other database

                blk = oActiveDocument.Database.Insert(String.Empty, tempdb, True)

                ' Only reads the temp database, collecting the ids of every model-space entity in
                ' the order they appear.
                Using tempTr As Autodesk.AutoCAD.DatabaseServices.Transaction = tempdb.TransactionManager.StartTransaction
                    Dim bt As BlockTable = tempTr.GetObject(tempdb.BlockTableId, OpenMode.ForRead)
                    Dim tempBtr As BlockTableRecord = tempTr.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForRead)

                    ' Get an enumerator for the block
                    Dim it As BlockTableRecordEnumerator = tempBtr.GetEnumerator
                    Dim it2 As BlockTableRecordEnumerator = tempBtr.GetEnumerator
                    ' Add the objects to an ID collection
                    Do While (it.MoveNext)
                        ids.Add(it.Current)
                    Loop

                    ' Commit the transaction in the temp DB
                    tempTr.Commit()

                    ' Remember the block's insertion point (point click)
                    transformationPoint = tempdb.Insbase

                    Dim exit_command As Boolean = False
                    Dim insertion_point As New Point3d(0, 0, 0)
                    Dim angleR As Double = 0
                    Dim FlipVertical As Boolean = False
                    Dim FlipHorrizontal As Boolean = False
                    Dim Rot As Boolean = False


                    ' Double-click path: the preview supplies the point, angle and flip flags. A
                    ' False result from DoGetPoint marks the command as cancelled, but the
                    ' transaction below still runs so the temporary definition is erased.
                    If AskForInsertionPoint Then
                        ' The shared flip counters are zeroed before every preview, so counts from
                        ' an earlier insertion cannot carry over into this one.
                        SymbolPreview.countHorz = 0
                        SymbolPreview.countVert = 0
                        Dim preview As SymbolPreview = New SymbolPreview(mvarInsertedBlockName, scale, False, False)
                        If preview.DoGetPoint(blk) = False Then
                            exit_command = True
                        End If
                        insertion_point = preview.InSertionPoint
                        angleR = preview.GetAngle
                        FlipVertical = preview.GetFlipVertical
                        ' The preview reports the horizontal flip as a number; any non-zero value
                        ' counts as flipped.
                        FlipHorrizontal = preview.GetFlipHorrizontal <> 0
                        preview = Nothing
                    Else
                        insertion_point = Point
                    End If

                    Using ntr As Autodesk.AutoCAD.DatabaseServices.Transaction = oActiveDocument.Database.TransactionManager.StartTransaction
                        Dim blkTbl As BlockTable
                        blkTbl = ntr.GetObject(oActiveDocument.Database.BlockTableId, OpenMode.ForRead)

                        Dim destblock As BlockTableRecord
                        destblock = ntr.GetObject(blkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite)

                        ' Everything happens only if the preview left blk un-erased. The temporary
                        ' definition is erased first, and the copy into model space happens only
                        ' when the command was not cancelled.
                        If blk.IsErased = False Then
                            Dim trPropBlock As BlockTableRecord = ntr.GetObject(blk, OpenMode.ForWrite)
                            trPropBlock.Erase()
                            trPropBlock.DowngradeOpen()
                            trPropBlock = Nothing
                            If exit_command = False Then

                                ' Copies the collected entities into model space. cloningIdMap
                                ' pairs each source id with its new id.
                                ' DuplicateRecordCloning.Ignore keeps any same-named symbol-table
                                ' record already in the drawing instead of overwriting it.
                                oActiveDocument.Database.WblockCloneObjects(ids, destblock.ObjectId, cloningIdMap, DuplicateRecordCloning.Ignore, False)

                                Dim first_run As Boolean = False

                                ' Create the transformation matrix
                                Dim moveMatrix As Matrix3d = Matrix3d.Displacement(transformationPoint.GetVectorTo(insertion_point))
                                ' Scaling is about insertion_point and runs after the move, so the
                                ' insertion point stays fixed while the symbol shrinks toward it.
                                Dim scalematrix = Matrix3d.Scaling(scale, insertion_point)

                                Dim entityID As ObjectId

                                ' Get an enumerator for the collection
                                For Each entityID In ids

                                    ' Retrieve the IdPair for the entity
                                    ' from the (now-populated) mapping
                                    Dim idPair As IdPair = cloningIdMap(entityID)

                                    ' From the idPair, open the new database
                                    ' object and apply the transformation
                                    Dim oEnt As Entity = ntr.GetObject(idPair.Value, OpenMode.ForWrite)
                                    ' The flip, rotate and hidden-layer steps run only when the
                                    ' symbol file holds exactly one entity and it is a block
                                    ' reference. Symbols made of loose entities are only moved and
                                    ' scaled.
                                    If ids.Count = 1 Then
                                        If TypeOf oEnt Is BlockReference Then
                                            Dim oBlkRef As BlockReference = CType(oEnt, BlockReference)
                                            Dim oBlkTableRec As BlockTableRecord = ntr.GetObject(oBlkRef.BlockTableRecord, OpenMode.ForWrite)
                                            ' Renames the definition the clone points to. This
                                            ' uses the GUID name the preview was given.
                                            oBlkTableRec.Name = mvarInsertedBlockName

                                            ' Flips apply only when the matching preview counter
                                            ' is odd. For example, three horizontal toggles give
                                            ' one mirror and two give none. Rotation applies
                                            ' whenever angleR is non-zero.
                                            CAD900FlipRotate(oBlkRef, ntr, angleR, FlipHorrizontal, FlipVertical, Rot, first_run, SymbolPreview.countVert, SymbolPreview.countHorz)
                                            Dim newBlockTableRec As BlockTableRecord = ntr.GetObject(oBlkRef.BlockTableRecord, OpenMode.ForRead)

                                            ' get all entities in the symbol block definition
                                            Dim entityIterator As BlockTableRecordEnumerator = newBlockTableRec.GetEnumerator()

                                            ' Entities on layer HYD_ADJ_HID are erased from the
                                            ' definition itself. The comparison is
                                            ' case-insensitive because the layer name is
                                            ' upper-cased first. Every reference to this
                                            ' definition loses them.
                                            While entityIterator.MoveNext()
                                                Dim entity2 As Entity = ntr.GetObject(entityIterator.Current, OpenMode.ForRead)
                                                If entity2.Layer.ToUpperInvariant().Equals("HYD_ADJ_HID") Then
                                                    entity2.UpgradeOpen()
                                                    entity2.Erase()
                                                End If
                                            End While
                                        End If
                                    End If
                                    ' The move comes before the scale; reversing the order would
                                    ' scale about the point before the symbol has been moved
                                    ' there.
                                    oEnt.TransformBy(moveMatrix)
                                    oEnt.TransformBy(scalematrix)

                                    If TypeOf oEnt Is DBText Then
                                        ' Resets justification on copied single-line text after
                                        ' the transforms.
                                        CType(oEnt, DBText).Justify = AttachmentPoint.BaseLeft
                                    End If
                                    ' It's good practice to downgrade the lock
                                    ' on newly-cloned objects... not strictly
                                    ' necessary
                                    oEnt.DowngradeOpen()
                                    oEnt.Dispose()

                                Next
                            End If
                        End If
                        ' Committed even on cancel, so the erase of the temporary definition is
                        ' kept.
                        ntr.Commit()
                    End Using
                End Using
            End Using
        End Using
        ' A single cancel after the command finishes clears any prompt left on the command line.
        oActiveDocument.SendStringToExecute(ChrW(3), True, False, False)
    End Sub
#End Region

    ''' <summary>
    ''' Applies the preview's rotation and flips to an inserted block reference, keeping its
    ''' Position where it was. Attributes are repositioned one by one using IsInsideDict and
    ''' AttribOldLocation. Text in the definition is counter-rotated so it stays readable. Rot and
    ''' isFlip are set True when the rotation or a flip is applied.
    ''' </summary>
    Public Sub CAD900FlipRotate(ByRef oInsertedBlkRef As BlockReference, ByVal trans As Autodesk.AutoCAD.DatabaseServices.Transaction, ByVal angleR As Double, ByVal flipHorz As Boolean, ByVal flipVert As Boolean, ByRef Rot As Boolean, ByRef isFlip As Boolean, ByVal countvert As Integer, ByVal countHorz As Integer)
        Dim col As New Collection

        Dim attCol As AttributeCollection = oInsertedBlkRef.AttributeCollection
        IsInsideDict = New System.Collections.Generic.Dictionary(Of String, Boolean)
        AttribOldLocation = New System.Collections.Generic.Dictionary(Of String, Point3d)
        Dim gMax As Point3d
        Dim gMin As Point3d
        GetBlkrefBestHieght(oInsertedBlkRef, trans, gMax, gMin)
        For Each ObjID As ObjectId In attCol
            Dim oAtt As AttributeReference = trans.GetObject(ObjID, OpenMode.ForRead)
            Dim ap As Point3d = oAtt.Position
            AttribOldLocation(oAtt.Tag) = ap
            IsInsideDict(oAtt.Tag) = ap.X >= Math.Min(gMin.X, gMax.X) AndAlso ap.X <= Math.Max(gMin.X, gMax.X) AndAlso ap.Y >= Math.Min(gMin.Y, gMax.Y) AndAlso ap.Y <= Math.Max(gMin.Y, gMax.Y)
        Next
        Dim oExt As Extents3d = oInsertedBlkRef.GeometryExtentsBestFit
        If angleR <> 0 Then
            Rot = True
            Dim p1 As Point3d = oInsertedBlkRef.GeometryExtentsBestFit.MaxPoint
            Dim p2 As Point3d = oInsertedBlkRef.GeometryExtentsBestFit.MinPoint
            ' p is the centre of the reference's best-fit extents.
            Dim p As Point3d = New Point3d(p2.X + (p1.X - p2.X) / 2, p2.Y + (p1.Y - p2.Y) / 2, 0)

            Dim Matr As Matrix3d = Matrix3d.Rotation(angleR, New Vector3d(0, 0, 1), p)

            Dim pt1 As Point3d = oInsertedBlkRef.Position
            ' Rotating about the centre and then shifting Position back to pt1 nets out to a
            ' rotation about the reference's own insertion point.
            oInsertedBlkRef.TransformBy(Matr)

            Dim pt2 As Point3d = oInsertedBlkRef.Position
            Dim moveMatrix As Matrix3d = Matrix3d.Displacement(pt2.GetVectorTo(pt1))
            oInsertedBlkRef.TransformBy(moveMatrix)

            ' Attributes outside the symbol outline are sent back to their recorded old point plus
            ' the block's shift and kept horizontal. Attributes inside keep the block's angle,
            ' except ITEM#, which always stays at 0.
            For Each ObjID As ObjectId In attCol
                Dim oAttRef As AttributeReference = trans.GetObject(ObjID, OpenMode.ForWrite)
                Dim oldattpoint As Point3d = AttribOldLocation(oAttRef.Tag)
                Dim bInside As Boolean = IsInsideDict(oAttRef.Tag)
                If Not bInside Then
                    If oAttRef.Tag.ToUpperInvariant = "ITEM#" Then
                        oAttRef.Rotation = 0
                        oAttRef.TransformBy(Matrix3d.Displacement(oAttRef.Position.GetVectorTo(oldattpoint)))
                        oAttRef.TransformBy(moveMatrix)
                    Else
                        oAttRef.TransformBy(Matrix3d.Displacement(oAttRef.Position.GetVectorTo(oldattpoint)))
                        oAttRef.TransformBy(moveMatrix)
                        oAttRef.Rotation = 0
                    End If
                Else
                    If oAttRef.Tag.ToUpperInvariant = "ITEM#" Then
                        oAttRef.Rotation = 0
                    Else
                        oAttRef.Rotation = angleR
                    End If
                End If
            Next
            ' Every non-blank DBText in the definition is turned by −angleR about its own centre,
            ' so it reads upright inside the rotated reference. Text is exempt only when it starts
            ' with "<SOLENOID" and ends with "FUNCTION>" or "ID>". Failures on a single text are
            ' ignored.
            Dim btr As BlockTableRecord = trans.GetObject(oInsertedBlkRef.BlockTableRecord, OpenMode.ForRead)
            Dim Ids As BlockTableRecordEnumerator = btr.GetEnumerator
            While Ids.MoveNext()
                Dim oEntity = trans.GetObject(Ids.Current, OpenMode.ForRead)
                If TypeOf oEntity Is DBText Then
                    Dim oText As DBText = oEntity
                    If oText.TextString.Trim <> String.Empty Then
                        If (Not oText.TextString.ToUpperInvariant.StartsWith("<SOLENOID")) Or Not (oText.TextString.ToUpperInvariant.EndsWith("FUNCTION>") Or oText.TextString.ToUpperInvariant.EndsWith("ID>")) Then
                            Try
                                oText.UpgradeOpen()
                                Dim oExtends As Extents3d = oText.GeometricExtents
                                Dim p3 As Point3d = New Point3d(oExtends.MinPoint.X + (oExtends.MaxPoint.X - oExtends.MinPoint.X) / 2, oExtends.MinPoint.Y + (oExtends.MaxPoint.Y - oExtends.MinPoint.Y) / 2, 0)
                                oText.TransformBy(Matrix3d.Rotation(-angleR, New Vector3d(0, 0, 1), p3))
                                oText.DowngradeOpen()
                            Catch ex As System.Exception

                            End Try
                        End If
                    End If
                End If
            End While
        End If

        If countHorz Mod 2 <> 0 Then
            If flipHorz Then
                isFlip = True
                Dim p1 As Point3d = oInsertedBlkRef.GeometryExtentsBestFit.MaxPoint
                Dim p2 As Point3d = oInsertedBlkRef.GeometryExtentsBestFit.MinPoint
                Dim pt1 As Point3d = oInsertedBlkRef.Position
                ' The mirror line is vertical, through the horizontal centre of the best-fit
                ' extents, and spans the block's full height.
                Dim p3 As Point3d = New Point3d(p2.X + (p1.X - p2.X) / 2, p2.Y, 0)

                Dim p4 As Point3d = New Point3d(p2.X + (p1.X - p2.X) / 2, p1.Y, 0)

                Dim objLn As New Line3d(p3, p4)
                Dim Matr As Matrix3d = Matrix3d.Mirroring(objLn)
                oInsertedBlkRef.TransformBy(Matr)
                Dim pt2 As Point3d = oInsertedBlkRef.Position
                Dim moveMatrix As Matrix3d = Matrix3d.Displacement(pt2.GetVectorTo(pt1))
                ' Only the reference's Position is moved back. Each attribute is then given the
                ' same shift separately in the loop below.
                oInsertedBlkRef.Position = oInsertedBlkRef.Position.TransformBy(moveMatrix)

                For Each ObjID As ObjectId In attCol
                    Dim oAttRef As AttributeReference = trans.GetObject(ObjID, OpenMode.ForWrite)
                    Dim bInside As Boolean = IsInsideDict.Item(oAttRef.Tag)
                    ' Blank attributes temporarily get placeholder text so GeometricExtents has a
                    ' height to use. The placeholder is cleared again at the end of the loop.
                    If oAttRef.TextString.Trim = String.Empty Then
                        oAttRef.TextString = "ATTRIBUTE"
                    End If
                    Dim pmax As Point3d = oAttRef.GeometricExtents.MaxPoint
                    Dim pmin As Point3d = oAttRef.GeometricExtents.MinPoint
                    ' Each attribute is mirrored about a vertical line through its own insertion
                    ' point, so it flips in place rather than across the whole block.
                    Dim MirrorLine As Line3d = New Line3d(New Point3d(oAttRef.Position.X, oAttRef.Position.Y, 0), New Point3d(oAttRef.Position.X, oAttRef.Position.Y + (pmax.Y - pmin.Y), 0))
                    oAttRef.TransformBy(Autodesk.AutoCAD.Geometry.Matrix3d.Mirroring(MirrorLine))
                    If oAttRef.Tag = "ITEM#" Then
                        oAttRef.TransformBy(moveMatrix)
                    Else
                        oAttRef.Position = oAttRef.Position.TransformBy(moveMatrix)
                    End If
                    If oAttRef.TextString = "ATTRIBUTE" Then
                        oAttRef.TextString = String.Empty
                    End If
                Next
            End If
        End If
        If countvert Mod 2 <> 0 Then
            If flipVert Then
                isFlip = True
                Dim p1 As Point3d = oInsertedBlkRef.GeometryExtentsBestFit.MaxPoint
                Dim p2 As Point3d = oInsertedBlkRef.GeometryExtentsBestFit.MinPoint
                ' The call overwrites p1 and p2 through its ByRef parameters with extents that
                ' ignore text and attribute definitions. The mirror line below therefore uses only
                ' the symbol's graphic height.
                Dim ppHeight As Double = GetBlkrefBestHieght(oInsertedBlkRef, trans, p1, p2)

                Dim p3 As Point3d = New Point3d(p2.X + (p1.X - p2.X) / 2, p2.Y + (p1.Y - p2.Y) / 2, 0)
                Dim pt1 As Point3d = oInsertedBlkRef.Position
                Dim p4 As Point3d = New Point3d(p2.X, p2.Y + (p1.Y - p2.Y) / 2, 0)
                Dim p5 As Point3d = New Point3d(p1.X, p2.Y + (p1.Y - p2.Y) / 2, 0)

                ' The mirror line is horizontal, through the vertical centre of those graphic
                ' extents.
                Dim objLn As New Line3d(p4, p5)
                Dim Matr As Matrix3d = Matrix3d.Mirroring(objLn)
                oInsertedBlkRef.TransformBy(Matr)
                Dim pt2 As Point3d = oInsertedBlkRef.Position
                Dim moveMatrix As Matrix3d = Matrix3d.Displacement(pt2.GetVectorTo(pt1))
                oInsertedBlkRef.Position = oInsertedBlkRef.Position.TransformBy(moveMatrix)
                For Each ObjID As ObjectId In attCol
                    Dim oAttRef As AttributeReference = trans.GetObject(ObjID, OpenMode.ForWrite)
                    Dim bInside As Boolean = IsInsideDict.Item(oAttRef.Tag)
                    If oAttRef.TextString.Trim = String.Empty Then
                        oAttRef.TextString = "ATTRIBUTE"
                    End If

                    Dim ptt1 As Point3d = oAttRef.Position
                    oExt = oAttRef.GeometricExtents
                    Dim pmax As Point3d = oAttRef.GeometricExtents.MaxPoint
                    Dim pmin As Point3d = oAttRef.GeometricExtents.MinPoint
                    ' Each attribute is mirrored about the line along its own bottom edge.
                    Dim MirrorLine As Line3d = New Line3d(New Point3d(pmin.X, pmin.Y, 0), New Point3d(pmax.X, pmin.Y, 0))
                    oAttRef.TransformBy(Autodesk.AutoCAD.Geometry.Matrix3d.Mirroring(MirrorLine))

                    ' Inside attributes are shifted down by the block height minus their own
                    ' height. For example, a 10-unit block and a 2.5-unit attribute give a
                    ' 7.5-unit drop. Outside attributes go back to their recorded point plus the
                    ' block's shift.
                    If bInside Then
                        If oAttRef.Tag.ToUpperInvariant = "ITEM#" Then
                            oAttRef.TransformBy(Matrix3d.Displacement(oAttRef.Position.GetVectorTo(New Point3d(oAttRef.Position.X, oAttRef.Position.Y - (p1.Y - p2.Y - (pmax.Y - pmin.Y)), 0))))
                        Else
                            oAttRef.Position = New Point3d(oAttRef.Position.X, oAttRef.Position.Y - (p1.Y - p2.Y) + (pmax.Y - pmin.Y), 0)
                        End If
                    Else
                        Dim ppnt As Point3d = AttribOldLocation.Item(oAttRef.Tag)
                        oAttRef.TransformBy(Matrix3d.Displacement(oAttRef.Position.GetVectorTo(ppnt)))
                        oAttRef.TransformBy(moveMatrix)
                    End If
                    If oAttRef.TextString = "ATTRIBUTE" Then
                        oAttRef.TextString = String.Empty
                    End If
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Works like CAD900FlipRotate, but for a single entity with no attributes and no position
    ''' correction. Rotation here only turns DBText (with the same solenoid exemption) and Line
    ''' objects by −angleR about their own extents centre. Flips mirror the entity about the centre
    ''' lines of its own extents.
    ''' </summary>
    Public Sub CAD900FlipRotateForEntity(ByRef oInsertedBlkRef As Entity, ByVal trans As Autodesk.AutoCAD.DatabaseServices.Transaction, ByVal angleR As Double, ByVal flipHorz As Boolean, ByVal flipVert As Boolean, ByRef Rot As Boolean, ByRef isFlip As Boolean, ByVal countvert As Integer, ByVal countHorz As Integer)
        Dim col As New Collection

        Dim oExt As Extents3d = oInsertedBlkRef.GeometricExtents
        If angleR <> 0 Then
            Rot = True
            Dim p1 As Point3d = oInsertedBlkRef.GeometricExtents.MaxPoint
            Dim p2 As Point3d = oInsertedBlkRef.GeometricExtents.MinPoint
            Dim p As Point3d = New Point3d(p2.X + (p1.X - p2.X) / 2, p2.Y + (p1.Y - p2.Y) / 2, 0)
            Dim oEntity As Entity = oInsertedBlkRef

            If TypeOf (oEntity) Is DBText Then
                Dim oText As DBText = oEntity
                If oText.TextString.Trim <> String.Empty Then
                    If Not oText.TextString.ToUpperInvariant.StartsWith("<SOLENOID") Or Not (oText.TextString.ToUpperInvariant.EndsWith("FUNCTION>") Or oText.TextString.ToUpperInvariant.EndsWith("ID>")) Then
                        Try
                            oText.UpgradeOpen()
                            Dim oExtends As Extents3d = oText.GeometricExtents
                            p = New Point3d(oExtends.MinPoint.X + (oExtends.MaxPoint.X - oExtends.MinPoint.X) / 2, oExtends.MinPoint.Y + (oExtends.MaxPoint.Y - oExtends.MinPoint.Y) / 2, 0)
                            oText.TransformBy(Matrix3d.Rotation(-angleR, New Vector3d(0, 0, 1), p))
                            oText.DowngradeOpen()
                        Catch ex As System.Exception

                        End Try
                    End If
                End If
            ElseIf TypeOf (oEntity) Is Autodesk.AutoCAD.DatabaseServices.Line Then
                Dim oText As Autodesk.AutoCAD.DatabaseServices.Line = oEntity
                oText.UpgradeOpen()
                Dim oExtends As Extents3d = oText.GeometricExtents
                p = New Point3d(oExtends.MinPoint.X + (oExtends.MaxPoint.X - oExtends.MinPoint.X) / 2, oExtends.MinPoint.Y + (oExtends.MaxPoint.Y - oExtends.MinPoint.Y) / 2, 0)
                oText.TransformBy(Matrix3d.Rotation(-angleR, New Vector3d(0, 0, 1), p))
                oText.DowngradeOpen()
            End If
        End If

        If countHorz Mod 2 <> 0 Then
            If flipHorz Then
                isFlip = True
                Dim p1 As Point3d = oInsertedBlkRef.GeometricExtents.MaxPoint
                Dim p2 As Point3d = oInsertedBlkRef.GeometricExtents.MinPoint
                Dim p3 As Point3d = New Point3d(p2.X + (p1.X - p2.X) / 2, p2.Y, 0)

                Dim p4 As Point3d = New Point3d(p2.X + (p1.X - p2.X) / 2, p1.Y, 0)

                Dim objLn As New Line3d(p3, p4)
                oInsertedBlkRef.TransformBy(Matrix3d.Mirroring(objLn))
            End If
        End If
        If countvert Mod 2 <> 0 Then
            If flipVert Then
                isFlip = True
                Dim p1 As Point3d = oInsertedBlkRef.GeometricExtents.MaxPoint
                Dim p2 As Point3d = oInsertedBlkRef.GeometricExtents.MinPoint
                Dim p3 As Point3d = New Point3d(p2.X + (p1.X - p2.X) / 2, p2.Y + (p1.Y - p2.Y) / 2, 0)
                Dim p4 As Point3d = New Point3d(p2.X, p2.Y + (p1.Y - p2.Y) / 2, 0)
                Dim p5 As Point3d = New Point3d(p1.X, p2.Y + (p1.Y - p2.Y) / 2, 0)

                Dim objLn As New Line3d(p4, p5)
                oInsertedBlkRef.TransformBy(Matrix3d.Mirroring(objLn))
            End If
        End If
    End Sub
    ''' <summary>
    ''' Finds the bounding box of the definition's graphics, skipping text and attribute
    ''' definitions. The box corners are returned in world space through maxp and minp.
    ''' </summary>
    Private Function GetBlkrefBestHieght(ByVal br As Autodesk.AutoCAD.DatabaseServices.BlockReference, ByVal trans As Autodesk.AutoCAD.DatabaseServices.Transaction, ByRef maxp As Point3d, ByRef minp As Point3d) As Double
        Dim btr As Autodesk.AutoCAD.DatabaseServices.BlockTableRecord = trans.GetObject(br.BlockTableRecord, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead)

        Dim brIds As Autodesk.AutoCAD.DatabaseServices.BlockTableRecordEnumerator = btr.GetEnumerator
        Dim bFirst As Boolean = True

        ' New Double(1) gives two elements, index 0 for X and index 1 for Y.
        Dim minpoint() As Double = New Double(1) {}
        Dim maxpoint() As Double = New Double(1) {}
        Dim textbox As Double
        Do While brIds.MoveNext
            Dim ent As Autodesk.AutoCAD.DatabaseServices.Entity = trans.GetObject(brIds.Current, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead)
            If TypeOf (ent) Is AttributeDefinition Then
                Continue Do
            ElseIf TypeOf (ent) Is DBText Then
                Continue Do
            End If
            Dim bext As Autodesk.AutoCAD.DatabaseServices.Extents3d = ent.GeometricExtents
            ' The first non-text entity seeds the box; each later one only widens it.
            If bFirst Then
                minpoint(0) = bext.MinPoint.X
                minpoint(1) = bext.MinPoint.Y

                maxpoint(0) = bext.MaxPoint.X
                maxpoint(1) = bext.MaxPoint.Y
                bFirst = False
            Else


                If bext.MinPoint.X <= minpoint(0) Then
                    minpoint(0) = bext.MinPoint.X
                End If
                If bext.MinPoint.Y <= minpoint(1) Then
                    minpoint(1) = bext.MinPoint.Y
                End If
                If bext.MaxPoint.X >= maxpoint(0) Then
                    maxpoint(0) = bext.MaxPoint.X
                End If
                If bext.MaxPoint.Y >= maxpoint(1) Then
                    maxpoint(1) = bext.MaxPoint.Y
                End If
            End If
        Loop
        textbox = Math.Abs(maxpoint(1) - minpoint(1))

        maxp = New Point3d(maxpoint(0), maxpoint(1), 0)
        minp = New Point3d(minpoint(0), minpoint(1), 0)

        ' BlockTransform maps definition coordinates to world coordinates, which is what the
        ' mirror line in CAD900FlipRotate needs.
        maxp = maxp.TransformBy(br.BlockTransform)
        minp = minp.TransformBy(br.BlockTransform)
        ' The graphic height converted from millimetres. For example, a 50.8-unit height returns
        ' 2. If the definition holds only text, the result is 0 and both points are the block's
        ' base point.
        Return textbox / 25.4
    End Function
#End Region
#Region "FORM MANAGER Methods"
    ''' <summary>
    ''' Only resources and the active document are set up here. The list items and the shared fields
    ''' are filled later by other code and the user's actions.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        resourceManager = New VestLocalization.ResManager

        'Initialize local variables with Document database settings values
        oActiveDocument = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
    End Sub

    ''' <summary>
    ''' ImageIndex 1 marks the expanded state. Collapsing hides the list and shrinks the control to
    ''' the header's height; expanding shows the list again and asks ISOBuilingBlocks to redo the
    ''' layout.
    ''' </summary>
    Private Sub LblISOBuildingBlock_Click(sender As Object, e As EventArgs) Handles LblISOBuildingBlock.Click
        If LblISOBuildingBlock.ImageIndex = 1 Then
            LblISOBuildingBlock.ImageIndex = 0
            ListViewISOBuildingBlocks.Visible = False
            Me.Height = Me.PanelLabelISOUC.Height
        Else
            LblISOBuildingBlock.ImageIndex = 1
            ListViewISOBuildingBlocks.Visible = True
            ISOBuilingBlocks.ResizeViewWhenPaletteResize()
        End If
    End Sub

#End Region

#Region "DRAG TOOLS"
    ''' <summary>
    ''' Takes AutoCAD's drop callback and passes it on as an event, so the control handles the drop
    ''' with its own fields and resources.
    ''' </summary>
    Private Class MyDropTarget
        Inherits Autodesk.AutoCAD.Windows.DropTarget


        Public Event SymbolDropedinTheDrawing(ByVal e As System.Windows.Forms.DragEventArgs)

        Public Overrides Sub OnDrop(ByVal e As System.Windows.Forms.DragEventArgs)
            ' Repaints the editor before the handler runs, so the drawing is current when the drop
            ' point is converted.
            Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor.UpdateScreen()
            'Raise the SymbolDroped Event
            RaiseEvent SymbolDropedinTheDrawing(e)
        End Sub
    End Class
#End Region

#End Region
End Class

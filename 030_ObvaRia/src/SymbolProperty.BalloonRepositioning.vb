Imports System.Windows.Forms
Imports System.Runtime.InteropServices

Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.GraphicsInterface
Imports Autodesk.AutoCAD.Colors
Imports acApp = Autodesk.AutoCAD.ApplicationServices.Application
Imports Autodesk.AutoCAD.Windows

Partial Public Class SymbolProperty

#Region "Functions related to Reposition - Baloon"

    Private Sub RePositionBalloonToAlign(ByVal acTrans As Transaction, ByVal AttributeObjId As ObjectId, ByVal AccessoryID As String, ByVal AccryBalloonObjID As ObjectId, ByVal Symbol As BlockReference, ByVal IsSubSys As Boolean, Optional ByVal ModelSpaceEntity As BlockReference = Nothing)
        Dim acAttRefItemID As AttributeReference
        Dim acAttRefAccID As AttributeReference
        ' Strips the "AccessoryID" prefix and parses the rest, so "AccessoryID3" gives 3. CInt
        ' throws if anything non-numeric remains, and Replace is case-sensitive, so a prefix in
        ' other casing is not removed.
        Dim intAccryID As Integer = CInt(AccessoryID.Replace(strAccessoryID, String.Empty))
        Dim strTagByAccesryID As String
        Dim acText As AttributeReference
        Dim ObjIdColBaloon As ObjectIdCollection
        ' Picks the label this one is placed against. Accessory 0 is checked against the ITEM#
        ' attribute, and accessory n against accessory n-1; for "AccessoryID3" the tag is
        ' "AccessoryID2". Balloons belonging to that tag on this symbol are fetched under the same
        ' tag.
        If intAccryID = 0 Then
            strTagByAccesryID = strItemIDTag
            ObjIdColBaloon = GetBalloonObjectIDs(Symbol.Handle, strTagByAccesryID, IsSubSys)
        Else
            strTagByAccesryID = strAccessoryID & (intAccryID - 1)
            ObjIdColBaloon = GetBalloonObjectIDs(Symbol.Handle, strTagByAccesryID, IsSubSys)
        End If

        Dim MaxPoint As Point3d
        Dim MinPoint As Point3d
        Dim isWillAttachedToSiblingTextEdge = False
        ' Finds both the preceding label (acAttRefAccID) and ITEM# among the symbol's attributes,
        ' matching tags without regard to case; if two share a tag, the last one wins.
        ' AdjustAlignment runs on each attribute first, which needs write access, so that
        ' AlignmentPoint and GeometricExtents read below are current.
        For Each id As ObjectId In Symbol.AttributeCollection
            acText = acTrans.GetObject(id, OpenMode.ForRead)
            acText.UpgradeOpen()
            acText.AdjustAlignment(acText.Database)
            acText.DowngradeOpen()
            If acText.Tag.ToUpperInvariant = strTagByAccesryID.ToUpperInvariant Then
                acAttRefAccID = acText
            End If
            If acText.Tag.ToUpperInvariant = strItemIDTag Then
                acAttRefItemID = acText
            End If
        Next

        Dim BlkRefModelSpace As BlockReference
        ' In reference-edit mode the parent subsystem reference is kept, so the preceding
        ' attribute's box can be mapped through its BlockTransform below.
        If IsRefEditMode(acDocument) Then
            BlkRefModelSpace = acTrans.GetObject(GetParentSubSystemObjIdWhenInRefEditMode(), OpenMode.ForRead)
        End If

        ' The reference box is the first balloon found for the preceding tag. Without one, it is
        ' the preceding attribute's own text extents.
        If ObjIdColBaloon.Count > 0 Then
            Dim ent As Entity = acTrans.GetObject(ObjIdColBaloon.Item(0), OpenMode.ForRead)
            MaxPoint = ent.GeometricExtents.MaxPoint
            MinPoint = ent.GeometricExtents.MinPoint
        Else
            ' Empty text has no usable extents, so one "W" is put in for the measurement and the
            ' empty string is restored. The box is then the size of a single character, which
            ' gives a blank label a nonzero footprint.
            If acAttRefAccID.TextString <> String.Empty Then
                MaxPoint = acAttRefAccID.GeometricExtents.MaxPoint
                MinPoint = acAttRefAccID.GeometricExtents.MinPoint
            Else
                acAttRefAccID.UpgradeOpen()
                acAttRefAccID.TextString = "W"
                MaxPoint = acAttRefAccID.GeometricExtents.MaxPoint
                MinPoint = acAttRefAccID.GeometricExtents.MinPoint
                acAttRefAccID.TextString = String.Empty
                acAttRefAccID.DowngradeOpen()
            End If
            ' Maps the values just measured through the parent reference's BlockTransform.
            If BlkRefModelSpace IsNot Nothing Then
                MaxPoint = MaxPoint.TransformBy(BlkRefModelSpace.BlockTransform)
                MinPoint = MinPoint.TransformBy(BlkRefModelSpace.BlockTransform)
            End If
        End If

        ' Horizontal side of the preceding label relative to ITEM#: 1 when its alignment point
        ' lies to the right, 2 when to the left, 0 when X is equal. For accessory 0 both
        ' attributes are ITEM#, so this is 0.
        Dim HorzAlignmentAccID As Integer

        If acAttRefAccID.AlignmentPoint.X > acAttRefItemID.AlignmentPoint.X Then
            HorzAlignmentAccID = 1
        ElseIf acAttRefAccID.AlignmentPoint.X < acAttRefItemID.AlignmentPoint.X Then
            HorzAlignmentAccID = 2
        Else
            HorzAlignmentAccID = 0
        End If

        ' Same comparison on Y: 1 when the preceding label is above ITEM#, 2 when below, 0 when
        ' level.
        Dim VerticalAlignment As Integer

        If acAttRefAccID.AlignmentPoint.Y > acAttRefItemID.AlignmentPoint.Y Then
            VerticalAlignment = 1
        ElseIf acAttRefAccID.AlignmentPoint.Y < acAttRefItemID.AlignmentPoint.Y Then
            VerticalAlignment = 2
        Else
            VerticalAlignment = 0
        End If


        ' Opened for write because its AlignmentPoint is changed when a move happens.
        Dim acAttRef_To_Be_Moved As AttributeReference = acTrans.GetObject(AttributeObjId, OpenMode.ForWrite)
        Dim AccryQtyBaloon As Entity
        Dim MaxPoint_Of_Block As Point3d
        Dim MinPoint_Of_Block As Point3d

        If AccryBalloonObjID.Handle.Value = Nothing Then
            AccryQtyBaloon = Nothing

            If acAttRef_To_Be_Moved.TextString <> String.Empty Then
                MaxPoint_Of_Block = acAttRef_To_Be_Moved.GeometricExtents.MaxPoint
                MinPoint_Of_Block = acAttRef_To_Be_Moved.GeometricExtents.MinPoint
            Else
                acAttRef_To_Be_Moved.TextString = "W"
                MaxPoint_Of_Block = acAttRef_To_Be_Moved.GeometricExtents.MaxPoint
                MinPoint_Of_Block = acAttRef_To_Be_Moved.GeometricExtents.MinPoint
                acAttRef_To_Be_Moved.TextString = String.Empty
            End If
        Else
            AccryQtyBaloon = acTrans.GetObject(AccryBalloonObjID, OpenMode.ForWrite)
            MaxPoint_Of_Block = AccryQtyBaloon.GeometricExtents.MaxPoint
            MinPoint_Of_Block = AccryQtyBaloon.GeometricExtents.MinPoint
        End If

        ' For a subsystem the symbol sits inside a block definition. Both boxes are mapped through
        ' the BlockTransform of the first direct reference to that definition, so the comparisons
        ' run in that reference's space; any further references are not considered.
        If IsSubSys Then
            Dim BlkTblRecd As BlockTableRecord = acTrans.GetObject(Symbol.OwnerId, OpenMode.ForRead)
            Dim ObjBlkId As ObjectIdCollection = BlkTblRecd.GetBlockReferenceIds(True, False)
            Dim BlockRef As BlockReference = acTrans.GetObject(ObjBlkId.Item(0), OpenMode.ForRead)
            MaxPoint = MaxPoint.TransformBy(BlockRef.BlockTransform)
            MinPoint = MinPoint.TransformBy(BlockRef.BlockTransform)
            MaxPoint_Of_Block = MaxPoint_Of_Block.TransformBy(BlockRef.BlockTransform)
            MinPoint_Of_Block = MinPoint_Of_Block.TransformBy(BlockRef.BlockTransform)
            BlockRef.Dispose()
        End If


        ' From here on, the "Blk_To_Be_Moved" values describe the reference box (the preceding
        ' label), and the "Blk_Moved" values describe the label being moved. For example, Min
        ' (10,5) and Max (14,7) give width 4, height 2 and midpoint (12,6).
        Dim Blk_To_Be_MovedWidth = MaxPoint.X - MinPoint.X
        Dim Blk_To_Be_MovedHeight = MaxPoint.Y - MinPoint.Y
        Dim Blk_To_Be_MovedMidPoint = New Point3d(MinPoint.X + ((MaxPoint.X - MinPoint.X) / 2), MinPoint.Y + ((MaxPoint.Y - MinPoint.Y) / 2), 0)

        Dim Blk_MovedWidth = MaxPoint_Of_Block.X - MinPoint_Of_Block.X
        Dim Blk_MovedHeight = MaxPoint_Of_Block.Y - MinPoint_Of_Block.Y
        Dim Blk_MovedMidPoint = New Point3d(MinPoint_Of_Block.X + ((MaxPoint_Of_Block.X - MinPoint_Of_Block.X) / 2), MinPoint_Of_Block.Y + ((MaxPoint_Of_Block.Y - MinPoint_Of_Block.Y) / 2), 0)

        ' Settings are read once and cached in the field for later calls.
        If ObjSettingsutility Is Nothing Then
            ObjSettingsutility = HyDrawCAD2024_Utility.CUtility.ReadData(acDocument)
        End If

        ' A bare attribute without a balloon is padded on both axes, by 0.09 when DrawingUnit is 1
        ' and by 2.5 otherwise. The padding becomes the spacing left between stacked labels;
        ' balloons get none.
        If AccryBalloonObjID.Handle.Value = Nothing Then
            If ObjSettingsutility.DrawingUnit = HyDrawCAD2024_Utility.Settings.EnumUnitType.kImperial Then
                Blk_MovedHeight += 0.09
                Blk_MovedWidth += 0.09
            Else
                Blk_MovedHeight += 2.5
                Blk_MovedWidth += 2.5
            End If
        End If
        ' The returned quadrant string is matched below against "TOP|RIGHT", "TOP|LEFT",
        ' "BOTTOM|RIGHT" and "BOTTOM|LEFT". Any other value falls through to the alignment-only
        ' branches.
        Dim AccryPositioning = GetQuadrantForItemID(Symbol, acAttRefAccID.AlignmentPoint)
        Dim AutoStackAccessoryID = False
        ' Stays False for 0 or any value other than 1. True selects side-by-side stacking; False
        ' selects stacking above or below.
        If ObjSettingsutility.AutoStackAccID = 1 Then
            AutoStackAccessoryID = True
        ElseIf ObjSettingsutility.AutoStackAccID = 0 Then
            AutoStackAccessoryID = False
        End If

        If IsOpenINBE() Then
        End If

        ' Side-by-side stacking only acts when the two bottom edges are no farther apart than the
        ' taller box, meaning the labels share a row. Rounding to 4 places keeps floating-point
        ' noise from deciding the test.
        If AutoStackAccessoryID Then

            Dim VerticalGap As Double
            If Blk_To_Be_MovedHeight >= Blk_MovedHeight Then
                VerticalGap = Blk_To_Be_MovedHeight
            Else
                VerticalGap = Blk_MovedHeight
            End If

            If Math.Round(Math.Abs(MinPoint.Y - MinPoint_Of_Block.Y), 4) <= Math.Round(VerticalGap, 4) Then
                ' Right-hand quadrant with the preceding label right of or level with ITEM#. A
                ' move happens only when the left edges are closer than the sum of the widths,
                ' which is treated as an overlap.
                If (AccryPositioning = "TOP|RIGHT" Or AccryPositioning = "BOTTOM|RIGHT") And (HorzAlignmentAccID = 1 Or HorzAlignmentAccID = 0) Then
                    If Math.Round(Math.Abs(MinPoint_Of_Block.X - MinPoint.X), 4) < (Blk_To_Be_MovedWidth + Blk_MovedWidth) Then
                        ' The target midpoint puts the moved box edge to edge on the right, at the
                        ' reference's mid-height. With reference width 4 at mid X 12 and moved
                        ' width 3, the new mid X is 12 + 2 + 1.5 = 15.5.
                        Dim Ptfrom_PoinToMove = New Point3d(Blk_To_Be_MovedMidPoint.X + (Blk_To_Be_MovedWidth / 2) + (Blk_MovedWidth / 2), Blk_To_Be_MovedMidPoint.Y, 0)
                        Dim TravelMatrix = Matrix3d.Displacement(Blk_MovedMidPoint.GetVectorTo(Ptfrom_PoinToMove))

                        ' A balloon is moved by the displacement. Without one, the attribute
                        ' stands in as the entity handed to relocateConnectedIDs. The attribute's
                        ' AlignmentPoint is shifted in both cases.
                        If AccryBalloonObjID.Handle.Value <> Nothing Then
                            AccryQtyBaloon.TransformBy(TravelMatrix)
                        Else
                            AccryQtyBaloon = acAttRef_To_Be_Moved
                        End If
                        acAttRef_To_Be_Moved.AlignmentPoint = acAttRef_To_Be_Moved.AlignmentPoint.TransformBy(TravelMatrix)
                        relocateConnectedIDs(acTrans, AccessoryID, AccryQtyBaloon, Symbol, TravelMatrix, ModelSpaceEntity)
                    End If
                ElseIf (AccryPositioning = "TOP|LEFT" Or AccryPositioning = "BOTTOM|LEFT") And (HorzAlignmentAccID = 2 Or HorzAlignmentAccID = 0) Then
                    ' Left-hand mirror of the case above: the moved box is centred half of both
                    ' widths to the left of the reference midpoint.
                    If Math.Round(Math.Abs(MinPoint.X - MinPoint_Of_Block.X), 4) < (Blk_To_Be_MovedWidth + Blk_MovedWidth) Then
                        Dim Ptfrom_PoinToMove = New Point3d(Blk_To_Be_MovedMidPoint.X - (Blk_To_Be_MovedWidth / 2) - (Blk_MovedWidth / 2), Blk_To_Be_MovedMidPoint.Y, 0)
                        Dim TravelMatrix = Matrix3d.Displacement(Blk_MovedMidPoint.GetVectorTo(Ptfrom_PoinToMove))

                        If AccryBalloonObjID.Handle.Value <> Nothing Then
                            AccryQtyBaloon.TransformBy(TravelMatrix)
                        Else
                            AccryQtyBaloon = acAttRef_To_Be_Moved
                        End If
                        acAttRef_To_Be_Moved.AlignmentPoint = acAttRef_To_Be_Moved.AlignmentPoint.TransformBy(TravelMatrix)
                        relocateConnectedIDs(acTrans, AccessoryID, AccryQtyBaloon, Symbol, TravelMatrix, ModelSpaceEntity)
                    End If
                ElseIf HorzAlignmentAccID = 1 Then
                    ' Fallback when the quadrant did not match: the side is chosen by
                    ' HorzAlignmentAccID alone, with the same overlap test and right-hand
                    ' placement.
                    If Math.Round(Math.Abs(MinPoint_Of_Block.X - MinPoint.X), 4) < (Blk_To_Be_MovedWidth + Blk_MovedWidth) Then
                        Dim Ptfrom_PoinToMove = New Point3d(Blk_To_Be_MovedMidPoint.X + (Blk_To_Be_MovedWidth / 2) + (Blk_MovedWidth / 2), Blk_To_Be_MovedMidPoint.Y, 0)
                        Dim TravelMatrix = Matrix3d.Displacement(Blk_MovedMidPoint.GetVectorTo(Ptfrom_PoinToMove))

                        If AccryBalloonObjID.Handle.Value <> Nothing Then
                            AccryQtyBaloon.TransformBy(TravelMatrix)
                        Else
                            AccryQtyBaloon = acAttRef_To_Be_Moved
                        End If
                        acAttRef_To_Be_Moved.AlignmentPoint = acAttRef_To_Be_Moved.AlignmentPoint.TransformBy(TravelMatrix)
                        relocateConnectedIDs(acTrans, AccessoryID, AccryQtyBaloon, Symbol, TravelMatrix, ModelSpaceEntity)
                    End If
                ElseIf HorzAlignmentAccID = 2 Then
                    ' Fallback for a preceding label left of ITEM#, placing the moved box on the
                    ' left.
                    If Math.Round(Math.Abs(MinPoint.X - MinPoint_Of_Block.X), 4) < (Blk_To_Be_MovedWidth + Blk_MovedWidth) Then
                        Dim Ptfrom_PoinToMove = New Point3d(Blk_To_Be_MovedMidPoint.X - (Blk_To_Be_MovedWidth / 2) - (Blk_MovedWidth / 2), Blk_To_Be_MovedMidPoint.Y, 0)
                        Dim TravelMatrix = Matrix3d.Displacement(Blk_MovedMidPoint.GetVectorTo(Ptfrom_PoinToMove))

                        If AccryBalloonObjID.Handle.Value <> Nothing Then
                            AccryQtyBaloon.TransformBy(TravelMatrix)
                        Else
                            AccryQtyBaloon = acAttRef_To_Be_Moved
                        End If
                        acAttRef_To_Be_Moved.AlignmentPoint = acAttRef_To_Be_Moved.AlignmentPoint.TransformBy(TravelMatrix)
                        relocateConnectedIDs(acTrans, AccessoryID, AccryQtyBaloon, Symbol, TravelMatrix, ModelSpaceEntity)
                    End If
                End If
            End If
        Else
            ' Above/below stacking only acts when the left edges are no farther apart than the
            ' wider box, meaning the labels share a column.
            Dim HorizontalGap As Double
            If Blk_To_Be_MovedWidth >= Blk_MovedWidth Then
                HorizontalGap = Blk_To_Be_MovedWidth
            Else
                HorizontalGap = Blk_MovedWidth
            End If

            If Math.Round(Math.Abs(MinPoint_Of_Block.X - MinPoint.X), 4) <= Math.Round(HorizontalGap, 4) Then
                ' Top quadrant with the preceding label above or level with ITEM# stacks upward. A
                ' move happens when the bottom edges are closer than the sum of the heights.
                If (AccryPositioning = "TOP|RIGHT" Or AccryPositioning = "TOP|LEFT") And (VerticalAlignment = 1 Or VerticalAlignment = 0) Then
                    If Math.Round(Math.Abs(MinPoint.Y - MinPoint_Of_Block.Y), 4) < (Blk_To_Be_MovedHeight + Blk_MovedHeight) Then
                        ' New mid Y is the reference mid Y plus half of each height. A reference
                        ' of height 2 at Y 6 and a moved height of 3 give 6 + 1 + 1.5 = 8.5, with
                        ' X taken from the reference midpoint.
                        Dim Ptfrom_PoinToMove = New Point3d(Blk_To_Be_MovedMidPoint.X, Blk_To_Be_MovedMidPoint.Y + (Blk_To_Be_MovedHeight / 2) + (Blk_MovedHeight / 2), 0)
                        Dim TravelMatrix = Matrix3d.Displacement(Blk_MovedMidPoint.GetVectorTo(Ptfrom_PoinToMove))

                        If AccryBalloonObjID.Handle.Value <> Nothing Then
                            AccryQtyBaloon.TransformBy(TravelMatrix)
                        Else
                            AccryQtyBaloon = acAttRef_To_Be_Moved
                        End If
                        acAttRef_To_Be_Moved.AlignmentPoint = acAttRef_To_Be_Moved.AlignmentPoint.TransformBy(TravelMatrix)
                        relocateConnectedIDs(acTrans, AccessoryID, AccryQtyBaloon, Symbol, TravelMatrix, ModelSpaceEntity)
                    End If
                ElseIf (AccryPositioning = "BOTTOM|RIGHT" Or AccryPositioning = "BOTTOM|LEFT") And (VerticalAlignment = 2 Or VerticalAlignment = 0) Then
                    If Math.Round(Math.Abs(MinPoint.Y - MinPoint_Of_Block.Y), 4) < (Blk_To_Be_MovedHeight + Blk_MovedHeight) Then
                        ' Bottom-quadrant counterpart: the moved box is centred half of both
                        ' heights below the reference midpoint.
                        Dim Ptfrom_PoinToMove = New Point3d(Blk_To_Be_MovedMidPoint.X, Blk_To_Be_MovedMidPoint.Y - (Blk_To_Be_MovedHeight / 2) - (Blk_MovedHeight / 2), 0)
                        Dim TravelMatrix = Matrix3d.Displacement(Blk_MovedMidPoint.GetVectorTo(Ptfrom_PoinToMove))

                        If AccryBalloonObjID.Handle.Value <> Nothing Then
                            AccryQtyBaloon.TransformBy(TravelMatrix)
                        Else
                            AccryQtyBaloon = acAttRef_To_Be_Moved
                        End If
                        acAttRef_To_Be_Moved.AlignmentPoint = acAttRef_To_Be_Moved.AlignmentPoint.TransformBy(TravelMatrix)
                        relocateConnectedIDs(acTrans, AccessoryID, AccryQtyBaloon, Symbol, TravelMatrix, ModelSpaceEntity)
                    End If
                ElseIf VerticalAlignment = 2 Then
                    ' Fallback when the quadrant did not match and the preceding label is below
                    ' ITEM#: stack downward.
                    If Math.Round(Math.Abs(MinPoint.Y - MinPoint_Of_Block.Y), 4) < (Blk_To_Be_MovedHeight + Blk_MovedHeight) Then
                        Dim Ptfrom_PoinToMove = New Point3d(Blk_To_Be_MovedMidPoint.X, Blk_To_Be_MovedMidPoint.Y - (Blk_To_Be_MovedHeight / 2) - (Blk_MovedHeight / 2), 0)
                        Dim TravelMatrix = Matrix3d.Displacement(Blk_MovedMidPoint.GetVectorTo(Ptfrom_PoinToMove))

                        If AccryBalloonObjID.Handle.Value <> Nothing Then
                            AccryQtyBaloon.TransformBy(TravelMatrix)
                        Else
                            AccryQtyBaloon = acAttRef_To_Be_Moved
                        End If
                        acAttRef_To_Be_Moved.AlignmentPoint = acAttRef_To_Be_Moved.AlignmentPoint.TransformBy(TravelMatrix)
                        relocateConnectedIDs(acTrans, AccessoryID, AccryQtyBaloon, Symbol, TravelMatrix, ModelSpaceEntity)
                    End If
                ElseIf VerticalAlignment = 1 Then
                    ' Fallback for a preceding label above ITEM#: stack upward. The operands are
                    ' swapped relative to the other tests, but Abs makes the distance the same.
                    If Math.Round(Math.Abs(MinPoint_Of_Block.Y - MinPoint.Y), 4) < (Blk_To_Be_MovedHeight + Blk_MovedHeight) Then
                        Dim Ptfrom_PoinToMove = New Point3d(Blk_To_Be_MovedMidPoint.X, Blk_To_Be_MovedMidPoint.Y + (Blk_To_Be_MovedHeight / 2) + (Blk_MovedHeight / 2), 0)
                        Dim TravelMatrix = Matrix3d.Displacement(Blk_MovedMidPoint.GetVectorTo(Ptfrom_PoinToMove))

                        If AccryBalloonObjID.Handle.Value <> Nothing Then
                            AccryQtyBaloon.TransformBy(TravelMatrix)
                        Else
                            AccryQtyBaloon = acAttRef_To_Be_Moved
                        End If
                        acAttRef_To_Be_Moved.AlignmentPoint = acAttRef_To_Be_Moved.AlignmentPoint.TransformBy(TravelMatrix)
                        relocateConnectedIDs(acTrans, AccessoryID, AccryQtyBaloon, Symbol, TravelMatrix, ModelSpaceEntity)
                    End If
                End If
            End If
        End If

    End Sub
#End Region

End Class

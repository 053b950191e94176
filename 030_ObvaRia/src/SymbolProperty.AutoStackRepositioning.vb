Imports Autodesk.AutoCAD.ApplicationServices

Imports HyDrawCAD2024_Utility.CUtility
Imports HyDrawCAD2024_Utility.Settings

Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry

Partial Public Class SymbolProperty

    ''' <summary>
    ''' Re-Positions the item ID to aligon based on the item ID position aand balloon position after re-position of accessory balloons
    ''' </summary>
    Private Sub RePositionBalloonToAlign(acTrans As Transaction, AttributeObjId As ObjectId, AccessoryID As String, AccryBalloonObjID As ObjectId, Symbol As BlockReference, IsSubSys As Boolean, SubsystemAccessory As EnumAutoStackAccessoryID, Optional ModelSpaceEntity As BlockReference = Nothing)
        Dim AccessoryAttribute, ItemIDAttribute As AttributeReference
        Dim intAccessoryId As Integer = CInt(AccessoryID.Replace(strAccessoryID, String.Empty))
        Dim CheckTag As String
        Dim AccyBalloonIDs As ObjectIdCollection
        ' Labels stack in index order: accessory 0 aligns against the item number, and accessory N
        ' aligns against accessory N-1, e.g. "AccessoryID3" checks tag "AccessoryID2".
        If intAccessoryId = 0 Then
            CheckTag = strItemIDTag
            AccyBalloonIDs = GetBalloonObjectIDs(Symbol.Handle, CheckTag, IsSubSys)
        Else
            CheckTag = strAccessoryID & intAccessoryId - 1
            AccyBalloonIDs = GetBalloonObjectIDs(Symbol.Handle, CheckTag, IsSubSys)
        End If
        Dim MaxPt, MinPt As Point3d
        ''''Checking if any balloon attached to previous accessory then we have to take the first balloon as previous balloon extent
        Dim FoundBalloon As Boolean = False
        Dim AttributeCollec As AttributeCollection = Symbol.AttributeCollection
        Dim refBlock As BlockReference
        ' Finds the reference attribute and the item-number attribute by case-insensitive tag.
        ' AdjustAlignment recomputes each attribute's position from its alignment point, so the
        ' extents and AlignmentPoint read below match its justification; each attribute is left
        ' open for read.
        For Each AttrObjID As ObjectId In AttributeCollec
            Dim objAttributeref As AttributeReference = acTrans.GetObject(AttrObjID, OpenMode.ForRead)
            objAttributeref.UpgradeOpen()
            objAttributeref.AdjustAlignment(objAttributeref.Database)
            objAttributeref.DowngradeOpen()
            If objAttributeref.Tag.ToUpperInvariant = CheckTag.ToUpperInvariant Then
                AccessoryAttribute = objAttributeref
            End If
            If objAttributeref.Tag.ToUpperInvariant = strItemIDTag Then
                ItemIDAttribute = objAttributeref
            End If
        Next

        ' In reference-edit mode the parent subsystem reference is opened so that the attribute
        ' extents, which are in block coordinates, can be mapped through its transform.
        If IsRefEditMode(acDocument) Then
            refBlock = acTrans.GetObject(GetParentSubSystemObjIdWhenInRefEditMode(), OpenMode.ForRead)
        End If
        ' The reference box comes from the first balloon found for CheckTag; without one, it comes
        ' from the reference attribute's text.
        If AccyBalloonIDs.Count > 0 Then
            Dim ent As Entity = acTrans.GetObject(AccyBalloonIDs(0), OpenMode.ForRead)
            MaxPt = ent.GeometricExtents.MaxPoint
            MinPt = ent.GeometricExtents.MinPoint
        Else
            If Not AccessoryAttribute.TextString = String.Empty Then
                MaxPt = AccessoryAttribute.GeometricExtents.MaxPoint
                MinPt = AccessoryAttribute.GeometricExtents.MinPoint
            Else
                ' Empty text gives no usable extents, so the text is briefly set to one character
                ' to measure a one-character box, then restored to empty; the stored text does not
                ' change.
                AccessoryAttribute.UpgradeOpen()
                AccessoryAttribute.TextString = "W"
                MaxPt = AccessoryAttribute.GeometricExtents.MaxPoint
                MinPt = AccessoryAttribute.GeometricExtents.MinPoint
                AccessoryAttribute.TextString = String.Empty
                AccessoryAttribute.DowngradeOpen()
            End If

            ' Only the attribute-text branch is mapped through the parent reference; balloon
            ' extents are used as returned.
            If Not refBlock Is Nothing Then
                MaxPt = MaxPt.TransformBy(refBlock.BlockTransform)
                MinPt = MinPt.TransformBy(refBlock.BlockTransform)
            End If
        End If

        ' Position of the reference label relative to the item number on each axis: 1 means
        ' greater, 2 means smaller, 0 means equal. E.g. reference X=12 and item number X=10 give
        ' IsHigherX=1. The branches below use these codes to pick a side.
        Dim IsHigherX, IsHigherY As Integer
        If AccessoryAttribute.AlignmentPoint.X > ItemIDAttribute.AlignmentPoint.X Then
            IsHigherX = 1
        ElseIf AccessoryAttribute.AlignmentPoint.X < ItemIDAttribute.AlignmentPoint.X Then
            IsHigherX = 2
        Else
            IsHigherX = 0
        End If
        If AccessoryAttribute.AlignmentPoint.Y > ItemIDAttribute.AlignmentPoint.Y Then
            IsHigherY = 1
        ElseIf AccessoryAttribute.AlignmentPoint.Y < ItemIDAttribute.AlignmentPoint.Y Then
            IsHigherY = 2
        Else
            IsHigherY = 0
        End If

        ' The label to move is opened for write, and its box, from its balloon or from its own
        ' text, becomes MinPt1/MaxPt1.
        Dim ObjAccrbalun As AttributeReference = acTrans.GetObject(AttributeObjId, OpenMode.ForWrite)
        Dim MaxPt1, MinPt1 As Point3d
        Dim balloon As Entity
        ' A null ObjectId has handle value 0, which here means the accessory has no balloon, so
        ' the attribute text itself is measured and moved.
        If AccryBalloonObjID.Handle.Value = 0 Then
            balloon = Nothing
            If Not ObjAccrbalun.TextString = String.Empty Then
                MaxPt1 = ObjAccrbalun.GeometricExtents.MaxPoint
                MinPt1 = ObjAccrbalun.GeometricExtents.MinPoint
            Else
                ObjAccrbalun.TextString = "W"
                MaxPt1 = ObjAccrbalun.GeometricExtents.MaxPoint
                MinPt1 = ObjAccrbalun.GeometricExtents.MinPoint
                ObjAccrbalun.TextString = String.Empty
            End If
        Else
            balloon = acTrans.GetObject(AccryBalloonObjID, OpenMode.ForWrite)
            MaxPt1 = balloon.GeometricExtents.MaxPoint
            MinPt1 = balloon.GeometricExtents.MinPoint
        End If

        ' For subsystem symbols, all four corners are mapped through the first reference of the
        ' owning block definition so that both boxes are compared in model space; IDs(0) requires
        ' at least one such reference.
        If IsSubSys Then
            Dim BlockTableRecord As BlockTableRecord = acTrans.GetObject(Symbol.OwnerId, OpenMode.ForRead)
            Dim IDs As ObjectIdCollection = BlockTableRecord.GetBlockReferenceIds(True, False)
            Dim tmpInsertedBlockRef As BlockReference = acTrans.GetObject(IDs(0), OpenMode.ForRead)
            ''''First obtain the Maximum and Minimum points in the modelspace
            MaxPt = MaxPt.TransformBy(tmpInsertedBlockRef.BlockTransform)
            MinPt = MinPt.TransformBy(tmpInsertedBlockRef.BlockTransform)
            MaxPt1 = MaxPt1.TransformBy(tmpInsertedBlockRef.BlockTransform)
            MinPt1 = MinPt1.TransformBy(tmpInsertedBlockRef.BlockTransform)
            tmpInsertedBlockRef.Dispose()
        End If

        Dim ExpectedRefDistDis, ExpectedRefDistDisY As Double
        ' Center, width and height of the reference box. E.g. corners (10,20) and (14,23) give
        ' center (12,21.5), width 4 and height 3.
        Dim blukref As New Point3d((MinPt.X + (MaxPt.X - MinPt.X) / 2), (MinPt.Y + (MaxPt.Y - MinPt.Y) / 2), 0)
        ExpectedRefDistDis = MaxPt.X - MinPt.X
        ExpectedRefDistDisY = MaxPt.Y - MinPt.Y

        Dim ExpectActualDist, ExpectActualDisY As Double
        ' The same center and sizes for the label being moved.
        Dim blukActual As New Point3d((MinPt1.X + (MaxPt1.X - MinPt1.X) / 2), (MinPt1.Y + (MaxPt1.Y - MinPt1.Y) / 2), 0)
        ExpectActualDist = MaxPt1.X - MinPt1.X
        ExpectActualDisY = MaxPt1.Y - MinPt1.Y

        If ObjSettingsutility Is Nothing Then
            ObjSettingsutility = HyDrawCAD2024_Utility.CUtility.ReadData(acDocument)
        End If
        ' Bare text with no balloon is padded by 0.09 in imperial drawings and 2.5 otherwise, so it
        ' keeps a gap from its neighbour; e.g. an imperial text 3 wide is treated as 3.09.
        If AccryBalloonObjID.Handle.Value = 0 Then
            If ObjSettingsutility.DrawingUnit = EnumUnitType.Imperial Then
                ExpectActualDisY += 0.09
                ExpectActualDist += 0.09
            Else
                ExpectActualDisY += 2.5
                ExpectActualDist += 2.5
            End If
        End If

        ' The quadrant is a "VERTICAL|HORIZONTAL" string, tested below against TOP/BOTTOM and
        ' LEFT/RIGHT.
        Dim strQuadran As String = GetQuadrantForItemID(Symbol, AccessoryAttribute.AlignmentPoint)
        ' SubSystem mode lays labels out in a row, shifting them left or right; Accessory mode
        ' below does the same in a column, shifting them up or down.
        If SubsystemAccessory = EnumAutoStackAccessoryID.SubSystem Then
            '''Then based on the quadran value and Additional Accessory balloons lie on which side we have to move it.
            Dim Maxval As Double
            If ExpectedRefDistDisY >= ExpectActualDisY Then
                Maxval = ExpectedRefDistDisY
            Else
                Maxval = ExpectActualDisY
            End If
            ' The boxes count as one row when their bottoms differ by no more than the taller
            ' height. E.g. heights 3 and 2.5 give Maxval 3, and bottoms at 20 and 21.5 differ by
            ' 1.5, so the pair is checked for overlap.
            If Math.Round(Math.Abs(MinPt.Y - MinPt1.Y), 4) <= Math.Round(Maxval, 4) Then
                ' On the right side of the symbol, with the reference not left of the item number,
                ' the label goes to the right of the reference.
                If ((strQuadran = "TOP|RIGHT") Or (strQuadran = "BOTTOM|RIGHT")) And ((IsHigherX = 0) Or (IsHigherX = 1)) Then
                    ' If the left edges are already at least the sum of the widths apart, the
                    ' boxes cannot overlap and nothing moves.
                    If Math.Round(Math.Abs(MinPt1.X - MinPt.X), 4) >= ExpectedRefDistDis + ExpectActualDist Then
                    Else
                        ' The target center is the reference center plus half of each width, so
                        ' the boxes touch. E.g. center X 12, width 4 and moved width 3.09 give X =
                        ' 12 + 2 + 1.545 = 15.545, at the reference's center Y.
                        Dim NewBAlukRef As New Point3d(blukref.X + ExpectedRefDistDis / 2 + ExpectActualDist / 2, blukref.Y, 0)
                        Dim Dislpacement As Matrix3d = Matrix3d.Displacement(blukActual.GetVectorTo(NewBAlukRef))
                        ' A balloon is moved as an entity, and its attribute follows through the
                        ' AlignmentPoint update. Without a balloon, the attribute itself becomes
                        ' the reference used for chaining.
                        If Not AccryBalloonObjID.Handle.Value = 0 Then
                            balloon.TransformBy(Dislpacement)
                        Else
                            balloon = ObjAccrbalun
                        End If
                        ObjAccrbalun.AlignmentPoint = ObjAccrbalun.AlignmentPoint.TransformBy(Dislpacement)
                        ' Higher-numbered labels that touch the moved one receive the same
                        ' displacement.
                        relocateConnectedIDs(acTrans, AccessoryID, balloon, Symbol, Dislpacement, ModelSpaceEntity)
                    End If
                ElseIf ((strQuadran = "TOP|LEFT") Or (strQuadran = "BOTTOM|LEFT")) And ((IsHigherX = 0) Or (IsHigherX = 2)) Then
                    If Math.Round(Math.Abs(MinPt.X - MinPt1.X), 4) >= ExpectedRefDistDis + ExpectActualDist Then
                    Else
                        Dim NewBAlukRef As New Point3d(blukref.X - ExpectedRefDistDis / 2 - ExpectActualDist / 2, blukref.Y, 0)
                        Dim Dislpacement As Matrix3d = Matrix3d.Displacement(blukActual.GetVectorTo(NewBAlukRef))
                        If Not AccryBalloonObjID.Handle.Value = 0 Then
                            balloon.TransformBy(Dislpacement)
                        Else
                            balloon = ObjAccrbalun
                        End If
                        ObjAccrbalun.AlignmentPoint = ObjAccrbalun.AlignmentPoint.TransformBy(Dislpacement)
                        relocateConnectedIDs(acTrans, AccessoryID, balloon, Symbol, Dislpacement, ModelSpaceEntity)
                    End If
                ElseIf IsHigherX = 1 Then
                    If Math.Round(Math.Abs(MinPt1.X - MinPt.X), 4) >= ExpectedRefDistDis + ExpectActualDist Then
                    Else
                        Dim NewBAlukRef As New Point3d(blukref.X + ExpectedRefDistDis / 2 + ExpectActualDist / 2, blukref.Y, 0)
                        Dim Dislpacement As Matrix3d = Matrix3d.Displacement(blukActual.GetVectorTo(NewBAlukRef))
                        If Not AccryBalloonObjID.Handle.Value = 0 Then
                            balloon.TransformBy(Dislpacement)
                        Else
                            balloon = ObjAccrbalun
                        End If
                        ObjAccrbalun.AlignmentPoint = ObjAccrbalun.AlignmentPoint.TransformBy(Dislpacement)
                        relocateConnectedIDs(acTrans, AccessoryID, balloon, Symbol, Dislpacement, ModelSpaceEntity)
                    End If
                ElseIf IsHigherX = 2 Then
                    If Math.Round(Math.Abs(MinPt.X - MinPt1.X), 4) >= ExpectedRefDistDis + ExpectActualDist Then
                    Else
                        Dim NewBAlukRef As New Point3d(blukref.X - ExpectedRefDistDis / 2 - ExpectActualDist / 2, blukref.Y, 0)
                        Dim Dislpacement As Matrix3d = Matrix3d.Displacement(blukActual.GetVectorTo(NewBAlukRef))
                        If Not AccryBalloonObjID.Handle.Value = 0 Then
                            balloon.TransformBy(Dislpacement)
                        Else
                            balloon = ObjAccrbalun
                        End If
                        ObjAccrbalun.AlignmentPoint = ObjAccrbalun.AlignmentPoint.TransformBy(Dislpacement)
                        relocateConnectedIDs(acTrans, AccessoryID, balloon, Symbol, Dislpacement, ModelSpaceEntity)
                    End If
                End If
            End If
        ElseIf SubsystemAccessory = EnumAutoStackAccessoryID.Accessory Then
            ' Accessory mode treats the boxes as one column when their left edges differ by no
            ' more than the wider width, then separates them vertically by half of each height.
            Dim Maxval As Double
            If ExpectedRefDistDis >= ExpectActualDist Then
                Maxval = ExpectedRefDistDis
            Else
                Maxval = ExpectActualDist
            End If

            If Math.Round(Math.Abs(MinPt.X - MinPt1.X), 4) <= Math.Round(Maxval, 4) Then
                ' In the top quadrants, with the reference at or above the item number, the label
                ' is stacked above the reference.
                If ((strQuadran = "TOP|RIGHT") Or (strQuadran = "TOP|LEFT")) And ((IsHigherY = 0) Or (IsHigherY = 1)) Then
                    If Math.Round(Math.Abs(MinPt1.Y - MinPt.Y), 4) >= ExpectedRefDistDisY + ExpectActualDisY Then
                    Else
                        Dim NewBAlukRef As New Point3d(blukref.X, blukref.Y + ExpectedRefDistDisY / 2 + ExpectActualDisY / 2, 0)
                        Dim Dislpacement As Matrix3d = Matrix3d.Displacement(blukActual.GetVectorTo(NewBAlukRef))
                        If Not AccryBalloonObjID.Handle.Value = 0 Then
                            balloon.TransformBy(Dislpacement)
                        Else
                            balloon = ObjAccrbalun
                        End If
                        ObjAccrbalun.AlignmentPoint = ObjAccrbalun.AlignmentPoint.TransformBy(Dislpacement)
                        relocateConnectedIDs(acTrans, AccessoryID, balloon, Symbol, Dislpacement, ModelSpaceEntity)
                    End If
                ElseIf ((strQuadran = "BOTTOM|RIGHT") Or (strQuadran = "BOTTOM|LEFT")) And ((IsHigherY = 0) Or (IsHigherY = 2)) Then
                    If Math.Round(Math.Abs(MinPt.Y - MinPt1.Y), 4) >= ExpectedRefDistDisY + ExpectActualDisY Then
                    Else
                        Dim NewBAlukRef As New Point3d(blukref.X, blukref.Y - ExpectedRefDistDisY / 2 - ExpectActualDisY / 2, 0)
                        Dim Dislpacement As Matrix3d = Matrix3d.Displacement(blukActual.GetVectorTo(NewBAlukRef))
                        If Not AccryBalloonObjID.Handle.Value = 0 Then
                            balloon.TransformBy(Dislpacement)
                        Else
                            balloon = ObjAccrbalun
                        End If
                        ObjAccrbalun.AlignmentPoint = ObjAccrbalun.AlignmentPoint.TransformBy(Dislpacement)
                        relocateConnectedIDs(acTrans, AccessoryID, balloon, Symbol, Dislpacement, ModelSpaceEntity)
                    End If
                ElseIf IsHigherY = 2 Then
                    If Math.Round(Math.Abs(MinPt.Y - MinPt1.Y), 4) >= ExpectedRefDistDisY + ExpectActualDisY Then
                    Else
                        Dim NewBAlukRef As New Point3d(blukref.X, blukref.Y - ExpectedRefDistDisY / 2 - ExpectActualDisY / 2, 0)
                        Dim Dislpacement As Matrix3d = Matrix3d.Displacement(blukActual.GetVectorTo(NewBAlukRef))
                        If Not AccryBalloonObjID.Handle.Value = 0 Then
                            balloon.TransformBy(Dislpacement)
                        Else
                            balloon = ObjAccrbalun
                        End If
                        ObjAccrbalun.AlignmentPoint = ObjAccrbalun.AlignmentPoint.TransformBy(Dislpacement)
                        relocateConnectedIDs(acTrans, AccessoryID, balloon, Symbol, Dislpacement, ModelSpaceEntity)
                    End If
                ElseIf IsHigherY = 1 Then
                    If Math.Round(Math.Abs(MinPt1.Y - MinPt.Y), 4) >= ExpectedRefDistDisY + ExpectActualDisY Then
                    Else
                        Dim NewBAlukRef As New Point3d(blukref.X, blukref.Y + ExpectedRefDistDisY / 2 + ExpectActualDisY / 2, 0)
                        Dim Dislpacement As Matrix3d = Matrix3d.Displacement(blukActual.GetVectorTo(NewBAlukRef))
                        If Not AccryBalloonObjID.Handle.Value = 0 Then
                            balloon.TransformBy(Dislpacement)
                        Else
                            balloon = ObjAccrbalun
                        End If
                        ObjAccrbalun.AlignmentPoint = ObjAccrbalun.AlignmentPoint.TransformBy(Dislpacement)
                        relocateConnectedIDs(acTrans, AccessoryID, balloon, Symbol, Dislpacement, ModelSpaceEntity)
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Envelope version of the chaining step. Label handles come from the "VESTHyDrawEnv" XData,
    ''' read from OriginalEntity in reference-edit mode, and each accessory text with a higher index
    ''' moves when its first balloon intersects the balloon moved last.
    ''' </summary>
    Private Sub RelocateConnectedIDsForEnvelope(acTrans As Transaction, AccessoryID As String, RefBalloon As Entity, oEnvelope As Polyline, displacement As Matrix3d, Optional OriginalEntity As Polyline = Nothing)
        Try
            Dim intAccessoryId As Integer = CInt(AccessoryID.Replace(strAccessoryID, String.Empty))
            Dim Flag As Boolean = False
            Dim xRecord As ResultBuffer
            If IsRefEditMode(acDocument) And OriginalEntity IsNot Nothing Then
                xRecord = OriginalEntity.GetXDataForApplication("VESTHyDrawEnv")
            Else
                xRecord = oEnvelope.GetXDataForApplication("VESTHyDrawEnv")
            End If

            If Not xRecord Is Nothing Then
                Dim xmlStr As String = MInsertSymbol.GetStrFromBuffer(xRecord)
                Dim doc As XDocument = XDocument.Parse(xmlStr)
                ' Only the first DisplayText element is read.
                Dim xroot As XElement = doc.Descendants(strDisplayText)(0)
                If xroot IsNot Nothing Then
                    For Each attrib As XAttribute In xroot.Attributes
                        Dim strhandle As String = attrib.Value
                        Dim objectId As ObjectId = GetObjectIDFromHandle(strhandle)
                        ' Handles that do not resolve, or that point to erased objects, are
                        ' skipped; the rest are opened as DBText, so each one must name a text
                        ' entity.
                        If Not objectId.IsNull And objectId.IsErased = False Then
                            Dim dbAttributeRef As DBText = acTrans.GetObject(objectId, OpenMode.ForRead)
                            If attrib.Name.LocalName.ToUpperInvariant.StartsWith(strAccessoryID.ToUpperInvariant) Then
                                Dim AccID As Integer = CInt(attrib.Name.LocalName.ToString.Replace(strAccessoryID, String.Empty))
                                ' Attributes are visited in the order they appear in the XML, and
                                ' each one is tested against the balloon moved most recently.
                                If AccID > intAccessoryId Then
                                    Dim AccyBalloonIDs As ObjectIdCollection
                                    If IsRefEditMode(acDocument) And OriginalEntity IsNot Nothing Then
                                        AccyBalloonIDs = GetBalloonObjectIDs(OriginalEntity.Handle, strAccessoryID & AccID, False)
                                    Else
                                        AccyBalloonIDs = GetBalloonObjectIDs(oEnvelope.Handle, strAccessoryID & AccID, False)
                                    End If

                                    If AccyBalloonIDs.Count > 0 Then
                                        Dim objBalloon As Entity = acTrans.GetObject(AccyBalloonIDs(0), OpenMode.ForRead)
                                        Dim Ptcollect1 As New Point3dCollection
                                        Dim p3dPtr1, p3dPtr2 As System.IntPtr
                                        p3dPtr1 = System.IntPtr.Zero
                                        p3dPtr2 = System.IntPtr.Zero
                                        ' OnBothOperands collects only points where both outlines
                                        ' actually meet; the two zero pointers are the
                                        ' graphics-system markers.
                                        RefBalloon.IntersectWith(objBalloon, Intersect.OnBothOperands, Ptcollect1, p3dPtr1, p3dPtr2)
                                        ' The first label whose balloon does not touch, or that
                                        ' has no balloon, ends the whole walk, even if later
                                        ' labels would touch.
                                        If Ptcollect1.Count > 0 Then
                                            objBalloon.UpgradeOpen()
                                            objBalloon.TransformBy(displacement)
                                            objBalloon.DowngradeOpen()
                                            dbAttributeRef.UpgradeOpen()
                                            ' Envelope labels are DBText, so their Position is
                                            ' displaced rather than an alignment point.
                                            dbAttributeRef.Position = dbAttributeRef.Position.TransformBy(displacement)
                                            dbAttributeRef.DowngradeOpen()
                                            ' The balloon just moved becomes the reference, so a
                                            ' run of touching balloons shifts together.
                                            RefBalloon = objBalloon
                                        Else
                                            Exit Sub
                                        End If
                                    Else
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Editor.WriteMessage(vbLf & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Block-symbol version of the chaining step. Attributes come from ModelSpaceEntity in
    ''' reference-edit mode and otherwise from Symbol, while balloons are always looked up by
    ''' Symbol's handle.
    ''' </summary>
    Private Sub relocateConnectedIDs(acTrans As Transaction, AccessoryID As String, RefBalloon As Entity, Symbol As BlockReference, displacement As Matrix3d, ModelSpaceEntity As BlockReference)
        Try
            Dim intAccessoryId As Integer = CInt(AccessoryID.Replace(strAccessoryID, String.Empty))
            Dim Flag As Boolean = False
            Dim AttributeCollec As AttributeCollection
            If IsRefEditMode(acDocument) Then
                AttributeCollec = ModelSpaceEntity.AttributeCollection
            Else
                AttributeCollec = Symbol.AttributeCollection
            End If
            ' A bare attribute is swapped for the entity GetBoundingBox builds from its extents,
            ' so the intersection test runs against a box around the text.
            If TypeOf (RefBalloon) Is AttributeReference Then
                RefBalloon = GetBoundingBox(RefBalloon.GeometricExtents)
            End If

            For Each AttributeObjID As ObjectId In AttributeCollec
                Dim objAttributeref As AttributeReference = acTrans.GetObject(AttributeObjID, OpenMode.ForRead)
                If objAttributeref.Tag.ToUpperInvariant.StartsWith(strAccessoryID.ToUpperInvariant) Then
                    Dim AccID As Integer = CInt(objAttributeref.Tag.Replace(strAccessoryID, String.Empty))
                    ' Only indexes above the moved one are considered; lower labels stay where
                    ' they are.
                    If AccID > intAccessoryId Then
                        Dim AccyBalloonIDs As ObjectIdCollection
                        AccyBalloonIDs = GetBalloonObjectIDs(Symbol.Handle, strAccessoryID & AccID, False)

                        If AccyBalloonIDs.Count > 0 Then
                            Dim objBalloon As Entity = acTrans.GetObject(AccyBalloonIDs(0), OpenMode.ForRead)
                            Dim Ptcollect1 As New Point3dCollection
                            Dim p3dPtr1, p3dPtr2 As System.IntPtr
                            p3dPtr1 = System.IntPtr.Zero
                            p3dPtr2 = System.IntPtr.Zero
                            RefBalloon.IntersectWith(objBalloon, Intersect.OnBothOperands, Ptcollect1, p3dPtr1, p3dPtr2)
                            If Ptcollect1.Count > 0 Then
                                objBalloon.UpgradeOpen()
                                objBalloon.TransformBy(displacement)
                                objBalloon.DowngradeOpen()
                                objAttributeref.UpgradeOpen()
                                ' Symbol attributes are moved through AlignmentPoint, which the
                                ' AdjustAlignment calls above depend on.
                                objAttributeref.AlignmentPoint = objAttributeref.AlignmentPoint.TransformBy(displacement)
                                objAttributeref.DowngradeOpen()
                                RefBalloon = objBalloon
                            Else
                                ' Visiting follows the order of the attribute collection, and the
                                ' first balloon that does not touch stops the chain.
                                Exit For
                            End If
                        Else
                            Exit For
                        End If
                    End If
                End If
            Next
        Catch ex As Exception
            Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Editor.WriteMessage(vbLf & ex.Message)
        End Try
    End Sub

    Private Function isBalloonInside(RefBalloonExtent As Extents3d, BalloonExtent As Extents3d) As Boolean
        Dim RefMinX, RefmaxX, RefMinY, RefmaxY As Double
        RefMinX = RefBalloonExtent.MinPoint.X
        RefmaxX = RefBalloonExtent.MaxPoint.X
        RefMinY = RefBalloonExtent.MinPoint.Y
        RefmaxY = RefBalloonExtent.MaxPoint.Y
        Dim BalloonMinX, BalloonmaxX, BalloonMinY, BalloonmaxY As Double
        BalloonMinX = BalloonExtent.MinPoint.X
        BalloonmaxX = BalloonExtent.MaxPoint.X
        BalloonMinY = BalloonExtent.MinPoint.Y
        BalloonmaxY = BalloonExtent.MaxPoint.Y
    End Function
    ''' <summary>
    ''' Convenience overload that always takes the balloon style from the settings, never from the
    ''' current shape.
    ''' </summary>
    Public Sub DrawAccssryBalloon(SymbolID As ObjectId, AccessryID As String, UpdateChild As Boolean)
        DrawAccssryBalloon(SymbolID, False, AccessryID, UpdateChild)

    End Sub
    Public Sub DrawAccssryBalloon(SymbolId As ObjectId, FromCurrentShape As Boolean, AccessryID As String, Optional UpdateChild As Boolean = False)

        ' The settings are reloaded on every call and replace the cached copy, so style changes
        ' take effect immediately.
        ObjSettingsutility = HyDrawCAD2024_Utility.CUtility.ReadData(acDocument)
        Dim BalloonType As EnumBalloonType = ObjSettingsutility.AccessoryBalloonType


        ' With FromCurrentShape, the configured style is replaced by the value GetBalloonType
        ' returns for this symbol.
        If FromCurrentShape Then BalloonType = GetBalloonType(SymbolId, UpdateChild, True)

        ' Forwards to the overload that takes an explicit EnumBalloonType.
        DrawAccssryBalloon(SymbolId, AccessryID, BalloonType, UpdateChild)

    End Sub


End Class

Imports System.Runtime.CompilerServices


Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.DatabaseServices

Partial Public Class SymbolProperty


    ''' <summary>
    ''' Resolves overlaps for one balloon that has just been moved onto its attribute. It pads the
    ''' moved balloon's extents into a box and collects the other balloons of blkRef whose padded
    ''' boxes cross it, keyed by tag. It then picks the one whose attribute lies nearest the moved
    ''' balloon's center and hands it to StackAccessoryBalloonToNearestBalloon. BalloonObjIds may
    ''' include the moved balloon itself; it is skipped by tag.
    ''' </summary>
    Public Sub RelocateAccessoryBalloons(acTrans As Transaction, _
                                         blkRef As BlockReference, _
                                         BalloonRelocated As Entity,
                                         BalloonRelocatedAttRefObjId As ObjectId,
                                         BalloonObjIds As ObjectIdCollection)


        Dim RelocatedBalloonmaxPt As Autodesk.AutoCAD.Geometry.Point3d = BalloonRelocated.GeometricExtents.MaxPoint  ' old relocatd balloon point
        Dim RelocatedBalloonminPt As Autodesk.AutoCAD.Geometry.Point3d = BalloonRelocated.GeometricExtents.MinPoint  ' old relocatd balloon point
        ' Center is the midpoint of the extents with Z forced to 0; for min (10,20) and max
        ' (14,24) it is (12,22,0).
        Dim RelocatedBalloonCenter As New Autodesk.AutoCAD.Geometry.Point3d(RelocatedBalloonminPt.X + ((RelocatedBalloonmaxPt.X - RelocatedBalloonminPt.X) / 2),
                                                                            RelocatedBalloonminPt.Y + ((RelocatedBalloonmaxPt.Y - RelocatedBalloonminPt.Y) / 2), 0) ' old realocated balloon center point
        Dim RelocatedBalloonRadius As Double = RelocatedBalloonmaxPt.Y - RelocatedBalloonCenter.Y
        If ObjSettingsutility Is Nothing Then
            ObjSettingsutility = HyDrawCAD2024_Utility.CUtility.ReadData(acDocument)
        End If
        Dim intUnitOffset As Double
        ' The pad added on every side depends on the drawing's unit setting: 0.04 for imperial
        ' drawings, 1 otherwise.
        If ObjSettingsutility.DrawingUnit = HyDrawCAD2024_Utility.Settings.EnumUnitType.Imperial Then
            intUnitOffset = 0.04
        Else
            intUnitOffset = 1
        End If
        ' With imperial units, min (10,20) becomes (9.96,19.96) and max (14,24) becomes
        ' (14.04,24.04).
        Dim pt3dRelocatedBalloonMin As New Point3d(RelocatedBalloonminPt.X - intUnitOffset, RelocatedBalloonminPt.Y - intUnitOffset, 0)
        Dim pt3dRelocatedBalloonMax As New Point3d(RelocatedBalloonmaxPt.X + intUnitOffset, RelocatedBalloonmaxPt.Y + intUnitOffset, 0) ' changed on 05/05/2014 to detect balloon crossing
        Dim NewExtents As New Extents3d(pt3dRelocatedBalloonMin, pt3dRelocatedBalloonMax)
        ' Collisions are found by crossing outlines, so the padded extents are turned into a box
        ' polyline that IntersectWith can test.
        Dim objPoly As Polyline = GetBoundingBox(NewExtents) ' closed polyline
        ' The moved balloon's attribute tag identifies it within BalloonObjIds so it is not tested
        ' against itself.
        Dim att As AttributeReference = acTrans.GetObject(BalloonRelocatedAttRefObjId, OpenMode.ForRead)
        Dim attTag As String = att.Tag
        Dim BalloonColl As List(Of Object)

        Dim dicBalloonCollidedForAccessory As New Dictionary(Of String, Entity)
        If BalloonObjIds.Count > 0 Then
            For i As Integer = 0 To BalloonObjIds.Count - 1
                Dim symbolBalloontag As String = String.Empty
                Dim BalloonToDetectCollision As Entity = acTrans.GetObject(BalloonObjIds(i), OpenMode.ForWrite)
                Dim bsymbolBalloonXD As ResultBuffer = BalloonToDetectCollision.GetXDataForApplication(BalloonXdataAppName)
                ' Recovers the candidate's tag from its XData relative to blkRef's handle; the tag
                ' keys both the skip test and the collision dictionary.
                isBalloonBelongsToSymbol(blkRef.Handle, bsymbolBalloonXD, symbolBalloontag)
                ' The comparison ignores case, so "ABC" and "abc" are treated as the same balloon.
                If symbolBalloontag.ToUpperInvariant = attTag.ToUpperInvariant Then Continue For
                ' The candidate gets the same pad as the moved balloon, so two balloons are caught
                ' once the gap between them is under about twice the offset.
                pt3dRelocatedBalloonMin = New Point3d(BalloonToDetectCollision.GeometricExtents.MinPoint.X - intUnitOffset, BalloonToDetectCollision.GeometricExtents.MinPoint.Y - intUnitOffset, 0)
                pt3dRelocatedBalloonMax = New Point3d(BalloonToDetectCollision.GeometricExtents.MaxPoint.X + intUnitOffset, BalloonToDetectCollision.GeometricExtents.MaxPoint.Y + intUnitOffset, 0)
                NewExtents = New Extents3d(pt3dRelocatedBalloonMin, pt3dRelocatedBalloonMax)
                Dim TobjPoly As Polyline = GetBoundingBox(NewExtents) ' closed polyline
                Dim intObjectId As String = String.Empty
                Dim Pt3dCollIntesect As New Point3dCollection

                ' IntersectWith collects points where the two box outlines meet. A box lying
                ' wholly inside the other, with no edges crossing, adds no points and is not
                ' counted.
                TobjPoly.IntersectWith(objPoly, Intersect.OnBothOperands, Pt3dCollIntesect, System.IntPtr.Zero, System.IntPtr.Zero)
                If Pt3dCollIntesect.Count > 0 Then
                    ' Only the first colliding balloon for a given tag is kept; later ones with
                    ' the same tag are ignored.
                    If Not dicBalloonCollidedForAccessory.ContainsKey(symbolBalloontag) Then
                        dicBalloonCollidedForAccessory.Add(symbolBalloontag, BalloonToDetectCollision)
                    End If
                End If

            Next
        End If
        ' Nearness is measured from the moved balloon's center to the attribute position of each
        ' collided balloon's tag, not to that balloon's own center.
        If dicBalloonCollidedForAccessory.Count > 0 Then
            Dim nearestBaloon As System.Collections.Generic.KeyValuePair(Of String, Entity)
            ' A dist of 0 marks that no candidate has been taken yet, so the first entry always
            ' wins its comparison.
            Dim dist As Double = 0

            Dim attTagMinDist As String = String.Empty

            Dim pt3dAttPosToCheckMinDist As Point3d
            For Each nearestBaloon In dicBalloonCollidedForAccessory
                Dim AttPosToCheck As Point3d = GetAttributePosion(blkRef, acTrans, nearestBaloon.Key, Nothing)
                ' Straight-line distance: with the center at (12,22) and an attribute at (15,26),
                ' the distance is 5.
                If dist = 0 Or dist > Math.Sqrt(Math.Pow(Math.Abs(AttPosToCheck.X - RelocatedBalloonCenter.X), 2) + Math.Pow(Math.Abs(AttPosToCheck.Y - RelocatedBalloonCenter.Y), 2)) Then
                    dist = Math.Sqrt(Math.Pow(Math.Abs(AttPosToCheck.X - RelocatedBalloonCenter.X), 2) + Math.Pow(Math.Abs(AttPosToCheck.Y - RelocatedBalloonCenter.Y), 2))
                    attTagMinDist = nearestBaloon.Key
                    pt3dAttPosToCheckMinDist = AttPosToCheck
                End If
            Next


            ' Stacking runs only when a nearest tag was chosen; otherwise the balloon stays where
            ' it was placed.
            If attTagMinDist <> String.Empty Then
                StackAccessoryBalloonToNearestBalloon(RelocatedBalloonCenter, dicBalloonCollidedForAccessory(attTagMinDist), blkRef, acTrans, BalloonRelocated, BalloonRelocatedAttRefObjId, pt3dAttPosToCheckMinDist)
            Else
            End If
        End If

    End Sub

    ''' <summary>
    ''' Moves BalloonRelocated so it sits flush against one side of BalloonToCheck's extents, lined
    ''' up with AttPosToCheck, the collided balloon's attribute position.
    ''' GetAlignmentOfRelocatedBalloon chooses the side. The attribute then gets the same
    ''' displacement, and its alignment point is set to the new center. When no side is found,
    ''' nothing moves.
    ''' </summary>
    Private Sub StackAccessoryBalloonToNearestBalloon(BalloonRelocatedCenter As Point3d, _
                                                    BalloonToCheck As Entity, _
                                                    Symbol As BlockReference, _
                                                    acTrans As Transaction, _
                                                    BalloonRelocated As Entity, _
                                                    BalloonRelocatedAttRefObjId As ObjectId, _
                                                    AttPosToCheck As Point3d)

        Dim pt3dAttPos As New Point3d
        Dim alignType As String = String.Empty
        alignType = GetAlignmentOfRelocatedBalloon(BalloonRelocatedCenter, BalloonToCheck.GeometricExtents)
        If alignType <> String.Empty Then
            ' For TOP with the moved center Y 22 and min Y 20 (half height 2), and collided max Y
            ' 30 with attribute Y 27 (gap 3), the shift is 5. The new center Y is 32, so the moved
            ' balloon's bottom lands at 30 on the collided top.
            If alignType = "TOP" Then
                Dim BalloonCenterToAttDist As Double = BalloonRelocatedCenter.Y - BalloonRelocated.GeometricExtents.MinPoint.Y
                Dim AttPosToBalloonCenterDist As Double = BalloonToCheck.GeometricExtents.MaxPoint.Y - AttPosToCheck.Y
                Dim DistToTranslate As Double = AttPosToBalloonCenterDist + BalloonCenterToAttDist
                pt3dAttPos = New Point3d(AttPosToCheck.X, AttPosToCheck.Y + DistToTranslate, 0)
            ElseIf alignType = "BOTTOM" Then
                Dim BalloonCenterToAttDist As Double = BalloonRelocated.GeometricExtents.MaxPoint.Y - BalloonRelocatedCenter.Y
                Dim AttPosToBalloonCenterDist As Double = AttPosToCheck.Y - BalloonToCheck.GeometricExtents.MinPoint.Y
                Dim DistToTranslate As Double = AttPosToBalloonCenterDist + BalloonCenterToAttDist
                pt3dAttPos = New Point3d(AttPosToCheck.X, AttPosToCheck.Y - DistToTranslate, 0)
            ElseIf alignType = "RIGHT" Then
                Dim BalloonCenterToAttDist As Double = BalloonRelocatedCenter.X - BalloonRelocated.GeometricExtents.MinPoint.X
                Dim AttPosToBalloonCenterDist As Double = BalloonToCheck.GeometricExtents.MaxPoint.X - AttPosToCheck.X
                Dim DistToTranslate As Double = AttPosToBalloonCenterDist + BalloonCenterToAttDist
                pt3dAttPos = New Point3d(AttPosToCheck.X + DistToTranslate, AttPosToCheck.Y, 0)
            ElseIf alignType = "LEFT" Then
                Dim BalloonCenterToAttDist As Double = BalloonRelocated.GeometricExtents.MaxPoint.X - BalloonRelocatedCenter.X
                Dim AttPosToBalloonCenterDist As Double = AttPosToCheck.X - BalloonToCheck.GeometricExtents.MinPoint.X
                Dim DistToTranslate As Double = AttPosToBalloonCenterDist + BalloonCenterToAttDist
                pt3dAttPos = New Point3d(AttPosToCheck.X - DistToTranslate, AttPosToCheck.Y, 0)
            End If

            ' One displacement, from the current center to the target, is applied to both balloon
            ' and attribute so they stay together.
            Dim transMatrixfinal As Matrix3d = Matrix3d.Displacement(BalloonRelocatedCenter.GetVectorTo(pt3dAttPos))
            BalloonRelocated.TransformBy(transMatrixfinal)

            Dim att As AttributeReference = acTrans.GetObject(BalloonRelocatedAttRefObjId, OpenMode.ForWrite)
            ' After the same displacement, the alignment point is set to the new center, so the
            ' attribute ends exactly at the balloon's center.
            att.AdjustAlignment(acDocument.Database)
            att.TransformBy(transMatrixfinal)
            att.AlignmentPoint = pt3dAttPos
        Else

        End If


    End Sub

    ''' <summary>
    ''' Same side choice and flush placement as StackAccessoryBalloonToNearestBalloon, for balloons
    ''' on an outline box. Here the collided attribute position is looked up from oEnvelope by
    ''' TagNameToCheck. The moved text is found from its handle as a DBText and gets the
    ''' displacement without its alignment point being set.
    ''' </summary>
    Private Sub StackEnvelopeAccessoryBalloonToNearestBalloon(BalloonRelocatedCenter As Point3d, _
                                                    BalloonToCheck As Entity, _
                                                            oEnvelope As Polyline, _
                                                    acTrans As Transaction, _
                                                    BalloonRelocated As Entity, _
                                                    BalloonRelocatedAttHandle As String, _
                                                    TagNameToCheck As String)

        Dim pt3dAttPos As New Point3d
        Dim alignType As String = String.Empty
        alignType = GetAlignmentOfRelocatedBalloon(BalloonRelocatedCenter, BalloonToCheck.GeometricExtents)
        If alignType <> String.Empty Then
            Dim AttPosMin As Boolean
            ' Position of the collided balloon's text on the envelope; every side's target below
            ' is measured from it.
            Dim AttPosToCheck As Point3d = GetEnvelopeAttributePosion(oEnvelope, acTrans, TagNameToCheck, "") 'attribute position to check

            If alignType = "TOP" Then
                Dim BalloonCenterToAttDist As Double = BalloonRelocatedCenter.Y - BalloonRelocated.GeometricExtents.MinPoint.Y
                Dim AttPosToBalloonCenterDist As Double = BalloonToCheck.GeometricExtents.MaxPoint.Y - AttPosToCheck.Y
                Dim DistToTranslate As Double = AttPosToBalloonCenterDist + BalloonCenterToAttDist
                pt3dAttPos = New Point3d(AttPosToCheck.X, AttPosToCheck.Y + DistToTranslate, 0)
            ElseIf alignType = "BOTTOM" Then
                Dim BalloonCenterToAttDist As Double = BalloonRelocated.GeometricExtents.MaxPoint.Y - BalloonRelocatedCenter.Y
                Dim AttPosToBalloonCenterDist As Double = AttPosToCheck.Y - BalloonToCheck.GeometricExtents.MinPoint.Y
                Dim DistToTranslate As Double = AttPosToBalloonCenterDist + BalloonCenterToAttDist
                pt3dAttPos = New Point3d(AttPosToCheck.X, AttPosToCheck.Y - DistToTranslate, 0)
            ElseIf alignType = "RIGHT" Then
                Dim BalloonCenterToAttDist As Double = BalloonRelocatedCenter.X - BalloonRelocated.GeometricExtents.MinPoint.X
                Dim AttPosToBalloonCenterDist As Double = BalloonToCheck.GeometricExtents.MaxPoint.X - AttPosToCheck.X
                Dim DistToTranslate As Double = AttPosToBalloonCenterDist + BalloonCenterToAttDist
                pt3dAttPos = New Point3d(AttPosToCheck.X + DistToTranslate, AttPosToCheck.Y, 0)
            ElseIf alignType = "LEFT" Then
                Dim BalloonCenterToAttDist As Double = BalloonRelocated.GeometricExtents.MaxPoint.X - BalloonRelocatedCenter.X
                Dim AttPosToBalloonCenterDist As Double = AttPosToCheck.X - BalloonToCheck.GeometricExtents.MinPoint.X
                Dim DistToTranslate As Double = AttPosToBalloonCenterDist + BalloonCenterToAttDist
                pt3dAttPos = New Point3d(AttPosToCheck.X - DistToTranslate, AttPosToCheck.Y, 0)
            End If

            ' The balloon is moved even when the handle below does not resolve; only the text move
            ' depends on it.
            Dim transMatrixfinal As Matrix3d = Matrix3d.Displacement(BalloonRelocatedCenter.GetVectorTo(pt3dAttPos))
            BalloonRelocated.TransformBy(transMatrixfinal)

            Dim ObjectId As ObjectId = GetObjectIDFromHandle(BalloonRelocatedAttHandle)
            ' A null or erased id is not opened, so a stale handle leaves the text in place.
            If Not ObjectId.IsNull And Not ObjectId.IsErased Then
                Dim att As DBText = acTrans.GetObject(ObjectId, OpenMode.ForWrite)
                att.AdjustAlignment(acDocument.Database)
                att.TransformBy(transMatrixfinal)
            End If

        Else

        End If
    End Sub

    ''' <summary>
    ''' Envelope counterpart of RelocateAccessoryBalloons. The moved balloon's tag comes from the
    ''' internal name of its DBText, found by handle, rather than from an attribute reference.
    ''' Candidates are tested with their unpadded extents, so only the moved balloon's box carries
    ''' the offset. That halves the gap at which a collision is caught.
    ''' </summary>
    Public Sub RelocateEnvelopeAccessoryBalloons(acTrans As Transaction, _
                                       oEnvelope As Polyline, _
                                       BalloonRelocated As Entity, _
                                       BalloonRelocatedAttHandle As String, _
                                       BalloonObjIds As ObjectIdCollection)


        Dim RelocatedBalloonmaxPt As Autodesk.AutoCAD.Geometry.Point3d = BalloonRelocated.GeometricExtents.MaxPoint  ' old relocatd balloon point
        Dim RelocatedBalloonminPt As Autodesk.AutoCAD.Geometry.Point3d = BalloonRelocated.GeometricExtents.MinPoint  ' old relocatd balloon point
        Dim RelocatedBalloonCenter As New Autodesk.AutoCAD.Geometry.Point3d(RelocatedBalloonminPt.X + ((RelocatedBalloonmaxPt.X - RelocatedBalloonminPt.X) / 2),
                                                                            RelocatedBalloonminPt.Y + ((RelocatedBalloonmaxPt.Y - RelocatedBalloonminPt.Y) / 2), 0) ' old realocated balloon center point
        Dim RelocatedBalloonRadius As Double = RelocatedBalloonmaxPt.Y - RelocatedBalloonCenter.Y
        If ObjSettingsutility Is Nothing Then
            ObjSettingsutility = HyDrawCAD2024_Utility.CUtility.ReadData(acDocument)
        End If
        Dim intUnitOffset As Double
        If ObjSettingsutility.DrawingUnit = HyDrawCAD2024_Utility.Settings.EnumUnitType.Imperial Then
            intUnitOffset = 0.04
        Else
            intUnitOffset = 1
        End If
        Dim pt3dRelocatedBalloonMin As New Point3d(RelocatedBalloonminPt.X - intUnitOffset, RelocatedBalloonminPt.Y - intUnitOffset, 0)
        Dim pt3dRelocatedBalloonMax As New Point3d(RelocatedBalloonmaxPt.X + intUnitOffset, RelocatedBalloonmaxPt.Y + intUnitOffset, 0) ' changed on 05/05/2014 to detect balloon crossing
        Dim NewExtents As New Extents3d(pt3dRelocatedBalloonMin, pt3dRelocatedBalloonMax)
        Dim objPoly As Polyline = GetBoundingBox(NewExtents) ' closed polyline
        Dim attTag As String = String.Empty
        ' When the handle does not resolve, attTag stays empty, and only candidates whose
        ' recovered tag is empty are skipped.
        Dim ObjectId As ObjectId = GetObjectIDFromHandle(BalloonRelocatedAttHandle)
        If Not ObjectId.IsNull And Not ObjectId.IsErased Then
            Dim att As DBText = acTrans.GetObject(ObjectId, OpenMode.ForRead)
            attTag = GetInternalNameofDBText(att)
        End If


        Dim BalloonColl As List(Of Object)

        Dim dicBalloonCollided As New Dictionary(Of String, Entity)
        If BalloonObjIds.Count > 0 Then
            For i As Integer = 0 To BalloonObjIds.Count - 1
                Dim symbolBalloontag As String = String.Empty
                Dim BalloonToDetectCollision As Entity = acTrans.GetObject(BalloonObjIds(i), OpenMode.ForWrite)
                Dim bsymbolBalloonXD As ResultBuffer = BalloonToDetectCollision.GetXDataForApplication(BalloonXdataAppName)
                isBalloonBelongsToSymbol(oEnvelope.Handle, bsymbolBalloonXD, symbolBalloontag)
                If symbolBalloontag.ToUpperInvariant = attTag.ToUpperInvariant Then Continue For
                ' Unlike the block version, the candidate box is built from raw extents with no
                ' offset.
                Dim TobjPoly As Polyline = GetBoundingBox(BalloonToDetectCollision.GeometricExtents)
                Dim intObjectId As String = String.Empty
                Dim Pt3dCollIntesect As New Point3dCollection

                TobjPoly.IntersectWith(objPoly, Intersect.OnBothOperands, Pt3dCollIntesect, System.IntPtr.Zero, System.IntPtr.Zero)
                If Pt3dCollIntesect.Count > 0 Then
                    If Not dicBalloonCollided.ContainsKey(symbolBalloontag) Then
                        dicBalloonCollided.Add(symbolBalloontag, BalloonToDetectCollision)
                    End If
                End If

            Next
        End If
        If dicBalloonCollided.Count > 0 Then
            Dim nearestBaloon As System.Collections.Generic.KeyValuePair(Of String, Entity)
            Dim dist As Double = 0

            Dim attTagMinDist As String = String.Empty

            Dim pt3dAttPosToCheckMinDist As Point3d
            For Each nearestBaloon In dicBalloonCollided
                ' Distances use the positions of the envelope's own texts for each collided tag.
                Dim AttPosToCheck As Point3d = GetEnvelopeAttributePosion(oEnvelope, acTrans, nearestBaloon.Key, "") 'attribute position to check
                If dist = 0 Or dist > Math.Sqrt(Math.Pow(Math.Abs(AttPosToCheck.X - RelocatedBalloonCenter.X), 2) + Math.Pow(Math.Abs(AttPosToCheck.Y - RelocatedBalloonCenter.Y), 2)) Then
                    dist = Math.Sqrt(Math.Pow(Math.Abs(AttPosToCheck.X - RelocatedBalloonCenter.X), 2) + Math.Pow(Math.Abs(AttPosToCheck.Y - RelocatedBalloonCenter.Y), 2))
                    attTagMinDist = nearestBaloon.Key
                    pt3dAttPosToCheckMinDist = AttPosToCheck
                End If
            Next


            If attTagMinDist <> String.Empty Then
                ' The tag, not the position, is passed on; the stacking method looks the position
                ' up again from oEnvelope.
                StackEnvelopeAccessoryBalloonToNearestBalloon(RelocatedBalloonCenter, dicBalloonCollided(attTagMinDist), oEnvelope, acTrans, BalloonRelocated, BalloonRelocatedAttHandle, attTagMinDist)
            Else
            End If
        End If

    End Sub

    ''' <summary>
    ''' Classifies where the moved balloon's center lies relative to the collided balloon's extents
    ''' as TOP, BOTTOM, LEFT or RIGHT. Branches are tried in order and the first match wins. Centers
    ''' beyond the box's corners fall to TOP or BOTTOM, depending on which side of the collided
    ''' center they lie. An empty string means no branch matched.
    ''' </summary>
    Private Function GetAlignmentOfRelocatedBalloon(BalloonRelocatedCenter As Point3d, _
                                                    BalloonToCheckExt As Extents3d) As String
        Dim CheckOnPoint As String = String.Empty
        ' Midpoint of the collided extents; each branch compares the moved center against it to
        ' pick a side.
        Dim CollidedBalloonCenter As New Point3d(BalloonToCheckExt.MinPoint.X + ((BalloonToCheckExt.MaxPoint.X - BalloonToCheckExt.MinPoint.X) / 2),
                                                                            BalloonToCheckExt.MinPoint.Y + ((BalloonToCheckExt.MaxPoint.Y - BalloonToCheckExt.MinPoint.Y) / 2), 0)

        ' With a collided box (10,10)-(20,20): a center at (15,12) gives BOTTOM here, and (18,15)
        ' fails this test and gives RIGHT below. (15,18) gives TOP and (12,15) gives LEFT. A
        ' center exactly at (15,15) matches no branch and returns an empty string.
        If BalloonRelocatedCenter.X > BalloonToCheckExt.MinPoint.X And _
           BalloonRelocatedCenter.X < BalloonToCheckExt.MaxPoint.X And _
           BalloonRelocatedCenter.Y < CollidedBalloonCenter.Y And _
           BalloonRelocatedCenter.Y < BalloonToCheckExt.MaxPoint.Y Then
            CheckOnPoint = "BOTTOM"

        ElseIf BalloonRelocatedCenter.X > BalloonToCheckExt.MinPoint.X And _
           BalloonRelocatedCenter.X > CollidedBalloonCenter.X And _
           BalloonRelocatedCenter.Y > BalloonToCheckExt.MinPoint.Y And _
           BalloonRelocatedCenter.Y < BalloonToCheckExt.MaxPoint.Y Then
            CheckOnPoint = "RIGHT"

        ElseIf BalloonRelocatedCenter.X > BalloonToCheckExt.MinPoint.X And _
           BalloonRelocatedCenter.X < BalloonToCheckExt.MaxPoint.X And _
           BalloonRelocatedCenter.Y > BalloonToCheckExt.MinPoint.Y And _
           BalloonRelocatedCenter.Y > CollidedBalloonCenter.Y Then
            CheckOnPoint = "TOP"

        ElseIf BalloonRelocatedCenter.X < CollidedBalloonCenter.X And _
           BalloonRelocatedCenter.X < BalloonToCheckExt.MaxPoint.X And _
           BalloonRelocatedCenter.Y > BalloonToCheckExt.MinPoint.Y And _
           BalloonRelocatedCenter.Y < BalloonToCheckExt.MaxPoint.Y Then
            CheckOnPoint = "LEFT"

        ElseIf BalloonRelocatedCenter.X > BalloonToCheckExt.MinPoint.X And _
           BalloonRelocatedCenter.X > BalloonToCheckExt.MaxPoint.X And _
           BalloonRelocatedCenter.Y < BalloonToCheckExt.MinPoint.Y And _
           BalloonRelocatedCenter.Y < CollidedBalloonCenter.Y Then
            CheckOnPoint = "BOTTOM"

        ElseIf BalloonRelocatedCenter.X > BalloonToCheckExt.MinPoint.X And _
           BalloonRelocatedCenter.X > BalloonToCheckExt.MaxPoint.X And _
           BalloonRelocatedCenter.Y > BalloonToCheckExt.MinPoint.Y And _
           BalloonRelocatedCenter.Y > CollidedBalloonCenter.Y Then
            CheckOnPoint = "TOP"

        ElseIf BalloonRelocatedCenter.X < BalloonToCheckExt.MinPoint.X And _
           BalloonRelocatedCenter.X < BalloonToCheckExt.MaxPoint.X And _
           BalloonRelocatedCenter.Y > BalloonToCheckExt.MinPoint.Y And _
           BalloonRelocatedCenter.Y > CollidedBalloonCenter.Y Then
            CheckOnPoint = "TOP"

        ElseIf BalloonRelocatedCenter.X < BalloonToCheckExt.MinPoint.X And _
           BalloonRelocatedCenter.X < BalloonToCheckExt.MaxPoint.X And _
           BalloonRelocatedCenter.Y < BalloonToCheckExt.MinPoint.Y And _
           BalloonRelocatedCenter.Y < CollidedBalloonCenter.Y Then
            CheckOnPoint = "BOTTOM"
        End If
        Return CheckOnPoint
    End Function


    ''' <summary>
    ''' Puts every balloon of blkRef back on the attribute it labels. Each balloon is moved so the
    ''' center of its extents lands on that attribute's position. Any balloon that actually moved,
    ''' other than the item number balloon, is then passed to RelocateAccessoryBalloons to stack it
    ''' clear of the balloons it now touches. An exception ends the pass and is passed on to the caller,
    ''' and balloons moved before it keep their new positions in acTrans.
    ''' </summary>
    Public Sub ReLocateSymbolsBalloons(acTrans As Transaction, _
                                        blkRef As BlockReference)

        Try

            Dim symbolBalloontag As String = String.Empty
            Dim symbolBalloonobjId As Collection = Nothing
            ' The same id collection serves as the loop source and as the candidate set for
            ' collision checks, so balloons already moved are checked at their new places.
            Dim balloonIds As ObjectIdCollection = GetSymbolBalloonIDs(acTrans, blkRef.Handle, symbolBalloonobjId, False)
            If balloonIds.Count > 0 Then
                For Each balloonId As ObjectId In balloonIds
                    Dim balloonObj As Entity = acTrans.GetObject(balloonId, OpenMode.ForWrite)
                    Dim bsymbolBalloonXD As ResultBuffer = balloonObj.GetXDataForApplication(BalloonXdataAppName)
                    isBalloonBelongsToSymbol(blkRef.Handle, bsymbolBalloonXD, symbolBalloontag)
                    Dim RelocatedBalloonmaxPt As Autodesk.AutoCAD.Geometry.Point3d = balloonObj.GeometricExtents.MaxPoint  ' old relocatd balloon point
                    Dim RelocatedBalloonminPt As Autodesk.AutoCAD.Geometry.Point3d = balloonObj.GeometricExtents.MinPoint  ' old relocatd balloon point
                    Dim RelocatedBalloonwidth As Double = RelocatedBalloonmaxPt.X - RelocatedBalloonminPt.X
                    Dim RelocatedBalloonHeight As Double = RelocatedBalloonmaxPt.Y - RelocatedBalloonminPt.Y

                    Dim CenterPt_direction As New Point3d(RelocatedBalloonminPt.X + ((RelocatedBalloonmaxPt.X - RelocatedBalloonminPt.X) / 2),
                                                           RelocatedBalloonminPt.Y + ((RelocatedBalloonmaxPt.Y - RelocatedBalloonminPt.Y) / 2), 0) ' old realocated balloon center point
                    Dim attPosId As Autodesk.AutoCAD.DatabaseServices.ObjectId
                    ' attPosId receives the id of the matching attribute and is passed on as the
                    ' attribute to move along with the balloon.
                    Dim attPos As Point3d = GetAttributePosion(blkRef, acTrans, symbolBalloontag, attPosId)
                    ' With the old center at (12,22) and the attribute at (30,40), the balloon
                    ' moves by (18,18).
                    Dim displMatrix As Matrix3d = Matrix3d.Displacement(CenterPt_direction.GetVectorTo(attPos))
                    balloonObj.TransformBy(displMatrix)

                    ' CenterPt_direction is the center before the move, so a balloon already
                    ' centered on its attribute skips the collision check.
                    ' RelocateAccessoryBalloons recomputes the center from the moved extents.
                    If CenterPt_direction <> attPos And symbolBalloontag <> strItemIDTag Then
                        RelocateAccessoryBalloons(acTrans, blkRef, balloonObj, attPosId, balloonIds)
                    End If
                    balloonObj.Dispose()
                Next
            End If
        Catch ex As Exception
            Throw

        End Try


    End Sub

    ''' <summary>
    ''' Finds the first balloon of blkRef whose tag is the item number tag and returns the
    ''' displacement that would carry its center onto its attribute, without moving anything. When
    ''' no such balloon exists or an exception occurs, the result is Matrix3d's default value rather
    ''' than a displacement, so callers must tell that case apart.
    ''' </summary>
    Public Function GetItemIDBalloonDisplacement(acTrans As Transaction, _
                                        blkRef As BlockReference) As Matrix3d
        Try

            Dim symbolBalloontag As String = String.Empty
            Dim symbolBalloonobjId As Collection = Nothing
            Dim balloonIds As ObjectIdCollection = GetSymbolBalloonIDs(acTrans, blkRef.Handle, symbolBalloonobjId, False)
            If balloonIds.Count > 0 Then
                For Each balloonId As ObjectId In balloonIds
                    Dim balloonObj As Entity = acTrans.GetObject(balloonId, OpenMode.ForWrite)
                    Dim bsymbolBalloonXD As ResultBuffer = balloonObj.GetXDataForApplication(BalloonXdataAppName)
                    isBalloonBelongsToSymbol(blkRef.Handle, bsymbolBalloonXD, symbolBalloontag)
                    ' Other balloons are only opened, disposed and skipped; the first item number
                    ' balloon found ends the search.
                    If symbolBalloontag = strItemIDTag Then
                        Dim RelocatedBalloonmaxPt As Autodesk.AutoCAD.Geometry.Point3d = balloonObj.GeometricExtents.MaxPoint  ' old relocatd balloon point
                        Dim RelocatedBalloonminPt As Autodesk.AutoCAD.Geometry.Point3d = balloonObj.GeometricExtents.MinPoint  ' old relocatd balloon point
                        Dim RelocatedBalloonwidth As Double = RelocatedBalloonmaxPt.X - RelocatedBalloonminPt.X
                        Dim RelocatedBalloonHeight As Double = RelocatedBalloonmaxPt.Y - RelocatedBalloonminPt.Y

                        Dim CenterPt_direction As New Point3d(RelocatedBalloonminPt.X + ((RelocatedBalloonmaxPt.X - RelocatedBalloonminPt.X) / 2),
                                                               RelocatedBalloonminPt.Y + ((RelocatedBalloonmaxPt.Y - RelocatedBalloonminPt.Y) / 2), 0) ' old realocated balloon center point
                        Dim attPos As Point3d = GetAttributePosion(blkRef, acTrans, symbolBalloontag, Nothing)
                        ' Same center-to-attribute vector as ReLocateSymbolsBalloons uses,
                        ' returned instead of applied.
                        Dim displMatrix As Matrix3d = Matrix3d.Displacement(CenterPt_direction.GetVectorTo(attPos))
                        ' The balloon is disposed before returning, the same as on the paths that
                        ' skip it.
                        balloonObj.Dispose()
                        Return displMatrix
                    End If
                    balloonObj.Dispose()
                Next
            End If
        Catch ex As Exception

        End Try
        Return Nothing

    End Function

End Class

Imports System.Data.OleDb
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Colors
Imports System.Collections.Generic
Imports VestLocalization
Imports VESTDataGridViewAutoFilter
Imports System.ComponentModel

Partial Public Class LibraryExplorer
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Replaces the symbol at ReplaceSymbolObjectId with the already inserted reference
    ''' SymbolObjId, all inside oTrans. Steps: find the port on the new symbol that matches the old
    ''' connection port, measure which side that port faces, then rotate or mirror the symbol and
    ''' shift it back into place. Last, rebuild wires and reset the shared replace state. The caller
    ''' commits or aborts oTrans.
    ''' </summary>
    Private Sub GetDWGOrientationForReplace(oTrans As Transaction, SymbolObjId As ObjectId)

        Dim oMidPoint As Point3d
        Dim sf As New ObvaRia.CInsertSymbol
        Dim oReplaceSymbol As BlockReference = oTrans.GetObject(ReplaceSymbolObjectId, OpenMode.ForRead)
        sf = Nothing
        ' Erase needs write access, so the reference opened for read is upgraded first.
        oReplaceSymbol.UpgradeOpen()
        ' Labels are removed while the old reference still exists, before Erase.
        oSymbolProperty.DeleteAllBalloons(oTrans, oReplaceSymbol)
        Dim pt1 As Point3d = oReplaceSymbol.GeometryExtentsBestFit.MinPoint
        Dim pt2 As Point3d = oReplaceSymbol.GeometryExtentsBestFit.MaxPoint
        ' Centre of the old symbol's extents with Z forced to 0. For example, extents (0,0) to
        ' (10,4) give (5,2,0). Later branches use it as the target position for the new symbol.
        Dim midPoint As Point3d = New Point3d((pt1.X + pt2.X) / 2, (pt1.Y + pt2.Y) / 2, 0)
        oReplaceSymbol.Erase()

        Dim e As New HyDrawCAD_CommonFunction.CCommand
        ' Opened for write because the branches below rotate, mirror and move this reference.
        Dim oBlkRef As BlockReference = oTrans.GetObject(SymbolObjId, OpenMode.ForWrite)
        Dim bltr As BlockTableRecord = oTrans.GetObject(oBlkRef.BlockTableRecord, OpenMode.ForRead)
        Dim oEnt As DBObject = Nothing
        Dim oRef As BlockReference = Nothing
        ' Walks the entities of the new symbol's block definition. The enumerator is created again
        ' before each later pass, because a pass can exhaust or abandon it.
        Dim blbtr As BlockTableRecordEnumerator = bltr.GetEnumerator()
        Dim oNewPolyline As Polyline = Nothing
        Dim sPortAlignment As String = String.Empty
        Dim sNearestPortName As String = String.Empty
        Dim IsPortFound As Boolean = False

        '****** get port alignment based on target port name ******

        Dim pt11 As Point3d = oBlkRef.GeometryExtentsBestFit.MinPoint
        Dim pt21 As Point3d = oBlkRef.GeometryExtentsBestFit.MaxPoint
        ' Centre of the new symbol in drawing coordinates. Each port's position is classified
        ' against it as left/right and top/bottom.
        Dim oMidPt = New Point3d((pt11.X + pt21.X) / 2, (pt11.Y + pt21.Y) / 2, 0)

        While blbtr.MoveNext
            oEnt = oTrans.GetObject(blbtr.Current, OpenMode.ForRead)
            If TypeOf oEnt Is BlockReference Then
                oRef = oEnt
                ' Port sub-blocks are recognised only by the block name PORT, compared
                ' case-insensitively through ToUpper.
                If oRef.Name.ToUpper() = "PORT" Then
                    Dim pt111 As Point3d = oRef.GeometryExtentsBestFit.MinPoint
                    Dim pt211 As Point3d = oRef.GeometryExtentsBestFit.MaxPoint
                    oMidPoint = New Point3d((pt111.X + pt211.X) / 2, (pt111.Y + pt211.Y) / 2, 0)
                    ' The insertion point is taken into drawing coordinates, the same space as
                    ' oMidPt, so the side tests compare like with like.
                    Dim port_pt As Point3d = oRef.Position.TransformBy(oBlkRef.BlockTransform)
                    Dim oAttrCol As Autodesk.AutoCAD.DatabaseServices.AttributeCollection = oRef.AttributeCollection
                    For Each iId As ObjectId In oAttrCol
                        Dim oAttrRef As AttributeReference = oTrans.GetObject(iId, OpenMode.ForRead)
                        If oAttrRef.Tag.ToUpper = "PORT_NAME" Then
                            ' Ports with an empty name are ignored in both passes.
                            If Not oAttrRef.TextString = String.Empty Then
                                Dim sPortName As String = oAttrRef.TextString.ToUpper()
                                If sPortName = PortText Then
                                    ' An exact name match wins at once. The polyline built around
                                    ' the port's extents is later intersected with the symbol
                                    ' geometry to find which side the port faces.
                                    oNewPolyline = CreatePolyline(pt111, pt211, oMidPoint)
                                    IsPortFound = True
                                    ' Exit While leaves both the attribute loop and the entity
                                    ' loop, so oMidPoint keeps this port's centre.
                                    Exit While
                                Else
                                    ' Records the first port that lies on the same left/right and
                                    ' top/bottom side of the symbol centre as the old port (Pos
                                    ' and PosTopBottom).
                                    If sNearestPortName = String.Empty AndAlso String.Equals(IsPortLeftRight(oMidPt, port_pt), Pos, StringComparison.OrdinalIgnoreCase) AndAlso String.Equals(IsPortTopBottom(oMidPt, port_pt), PosTopBottom, StringComparison.OrdinalIgnoreCase) Then
                                        sNearestPortName = sPortName
                                    ElseIf sPortAlignment = String.Empty AndAlso PortPosDict.ContainsKey(sPortName) Then
                                        sPortAlignment = sPortName
                                    End If
                                End If
                            End If
                        End If
                    Next
                End If
            End If
        End While

        ' Priority order: exact name match, then same-side port, then a known name from
        ' PortPosDict. If none was found, sPortAlign stays empty and no rotation happens.
        Dim sPortAlign As String = String.Empty
        If (sNearestPortName <> String.Empty) Then
            sPortAlign = sNearestPortName
        ElseIf (sPortAlignment <> String.Empty) Then
            sPortAlign = sPortAlignment
        End If

        ' Runs only when there was no exact match. PortText is switched to the fallback name so
        ' that the second pass can find that port and build its polyline.
        If oNewPolyline Is Nothing AndAlso Not sPortAlign = String.Empty Then
            PortText = sPortAlign
            IsPortFound = True
            ' An existing PortAlignment is kept; the dictionary value is only used to fill an
            ' empty one.
            If PortAlignment = String.Empty Then
                If PortAlignmentDict.ContainsKey(sPortAlign) Then
                    PortAlignment = PortAlignmentDict.Item(sPortAlign)
                End If
            End If
            ' A same-side match already agrees with Pos, so Pos is overwritten only for the
            ' PortPosDict fallback.
            If sNearestPortName = String.Empty Then
                If PortLeftRightDict.ContainsKey(sPortAlign) Then
                    Pos = PortLeftRightDict.Item(sPortAlign)
                End If
            End If

            If sNearestPortName = String.Empty Then
                If PortTopBottomDict.ContainsKey(sPortAlign) Then
                    PosTopBottom = PortTopBottomDict.Item(sPortAlign)
                End If
            End If

            blbtr = bltr.GetEnumerator()

            While blbtr.MoveNext
                oEnt = oTrans.GetObject(blbtr.Current, OpenMode.ForRead)
                If TypeOf oEnt Is BlockReference Then
                    oRef = oEnt
                    If oRef.Name.ToUpper() = "PORT" Then

                        Dim ptt1 As Point3d = oRef.GeometryExtentsBestFit.MinPoint
                        Dim ptt2 As Point3d = oRef.GeometryExtentsBestFit.MaxPoint
                        oMidPoint = New Point3d((ptt1.X + ptt2.X) / 2, (ptt1.Y + ptt2.Y) / 2, 0)

                        Dim oAttrCol As Autodesk.AutoCAD.DatabaseServices.AttributeCollection = oRef.AttributeCollection
                        For Each iId As ObjectId In oAttrCol
                            Dim oAttrRef As AttributeReference = oTrans.GetObject(iId, OpenMode.ForRead)
                            If oAttrRef.Tag.ToUpper = "PORT_NAME" Then
                                ' sPortAlign came from upper-cased text, so comparing the
                                ' upper-cased tag text with PortText finds the same port again.
                                If oAttrRef.TextString.ToUpper() = PortText Then
                                    oNewPolyline = CreatePolyline(ptt1, ptt2, oMidPoint)
                                    Exit While
                                End If
                            End If
                        Next
                    End If
                End If
            End While
        End If

        ' Third pass: intersect every plain entity of the definition with the port polyline. The
        ' intersection closest to the port centre decides Alignment.
        blbtr = bltr.GetEnumerator()
        If Not oNewPolyline Is Nothing Then
            ' Needs at least two vertices, otherwise the polyline has no segment to intersect.
            If oNewPolyline.NumberOfVertices > 1 Then
                Dim oPortMidPointWCS As Point3d = oMidPoint.TransformBy(oBlkRef.BlockTransform)
                Dim closestDistance As Double = Double.MaxValue
                While blbtr.MoveNext
                    oEnt = oTrans.GetObject(blbtr.Current, OpenMode.ForRead)
                    Dim oEntity As Entity
                    ' Block references, which include the port blocks themselves, are skipped, so
                    ' only the symbol's own drawing geometry is tested.
                    If TypeOf oEnt Is Entity AndAlso Not TypeOf oEnt Is BlockReference Then
                        oEntity = TryCast(oEnt, Entity)
                    Else
                        Continue While
                    End If
                    Dim osinters As New Point3dCollection
                    Dim dummy As IntPtr = IntPtr.Zero
                    Try
                        ' Entity types that throw from IntersectWith are skipped instead of ending
                        ' the replace.
                        oEntity.IntersectWith(oNewPolyline, Intersect.OnBothOperands, osinters, dummy, dummy)
                    Catch
                        Continue While
                    End Try
                    For io As Integer = 0 To osinters.Count - 1
                        Dim oInters = osinters(io)
                        ' Moved into drawing coordinates with the block transform, the same space
                        ' as oPortMidPointWCS, so that GetPortAlignment can compare the two
                        ' points.
                        Dim pointOCS As Point3d = oInters.TransformBy(oBlkRef.BlockTransform)
                        Dim OPortMidAlignment As String = GetPortAlignment(pointOCS, oPortMidPointWCS)

                        If Not OPortMidAlignment = String.Empty Then
                            ' Both points are in block-definition space. For example,
                            ' intersections at 3.0 and 1.5 from the port centre leave Alignment
                            ' from the 1.5 one; an empty alignment never counts.
                            Dim distance As Double = oInters.DistanceTo(oMidPoint)
                            If distance < closestDistance Then
                                closestDistance = distance
                                Alignment = OPortMidAlignment
                            End If
                        End If
                    Next
                End While
            End If
        End If

        ' Orientation changes only when a port was found and both the target and the measured side
        ' are known.
        If IsPortFound AndAlso Not PortAlignment = String.Empty And Not Alignment = String.Empty Then
            ' The port already faces the right way, so only the pending flip requests are applied.
            ' If the port state still differs, the restore step gets the old centre.
            If PortAlignment = Alignment Then
                If SymFlipHorz = True Then
                    MirrorReplaceSymbol(e, oTrans, oBlkRef, SymbolObjId, True)
                    SymFlipHorz = False
                End If
                If SymFlipVert = True Then
                    MirrorReplaceSymbol(e, oTrans, oBlkRef, SymbolObjId, False)
                    SymFlipVert = False
                End If
                If Not ReplacePortStateMatches(oBlkRef, oTrans) Then
                    TryRestoreReplaceOrientation(e, oTrans, oBlkRef, SymbolObjId, midPoint)
                End If
            Else
                ' Measured side is vertical. Turning by -90 brings a BOTTOM port to LEFT and +90
                ' brings it to RIGHT. A TOP target gets only the pending flips.
                If Alignment.Trim() = "BOTTOM" Then
                    If PortAlignment.Trim() = "LEFT" Then

                        Dim OldOriginPos As Point3d = New Point3d
                        Dim OldMidPoint As Point3d = New Point3d

                        ' The insertion point is recorded before rotating, and the displacement
                        ' below moves the reference back to it. For example, a position of
                        ' (100,50) that becomes (98,53) after rotation gives the vector (2,-3).
                        OldMidPoint = oBlkRef.Position
                        HyDrawCAD_CommonFunction.CCommand.RotateSymbol(oTrans, oBlkRef, -90)
                        OldOriginPos = oBlkRef.Position

                        Dim displacementMatrix As [Autodesk].AutoCAD.Geometry.Matrix3d = [Autodesk].AutoCAD.Geometry.Matrix3d.Displacement(OldOriginPos.GetVectorTo(OldMidPoint))
                        oBlkRef.TransformBy(displacementMatrix)

                        DisplaceBalloon(oTrans, oBlkRef, displacementMatrix)

                        ' After the turn the port faces the target side, so the check below holds
                        ' whenever PortAlignment has no surrounding spaces.
                        Alignment = "LEFT"
                        If Alignment = PortAlignment Then
                            Dim ptMin As Point3d = oBlkRef.GeometryExtentsBestFit.MinPoint
                            Dim ptMax As Point3d = oBlkRef.GeometryExtentsBestFit.MaxPoint
                            Dim tempMidPoint As Point3d = New Point3d((ptMin.X + ptMax.X) / 2, (ptMin.Y + ptMax.Y) / 2, 0)
                            ' Moves the symbol so the centre of its extents lands on the centre of
                            ' the old symbol. A pending vertical flip is applied first, because
                            ' mirroring shifts the extents.
                            If Not tempMidPoint = midPoint Then
                                If SymFlipVert = True Then
                                    e.MirrorSymbol(SymbolObjId, False)
                                    SymFlipVert = False
                                    ptMin = oBlkRef.GeometryExtentsBestFit.MinPoint
                                    ptMax = oBlkRef.GeometryExtentsBestFit.MaxPoint
                                    tempMidPoint = New Point3d((ptMin.X + ptMax.X) / 2, (ptMin.Y + ptMax.Y) / 2, 0)
                                End If
                                Dim displacementMatrix1 As [Autodesk].AutoCAD.Geometry.Matrix3d = [Autodesk].AutoCAD.Geometry.Matrix3d.Displacement(tempMidPoint.GetVectorTo(midPoint))
                                oBlkRef.TransformBy(displacementMatrix1)
                                DisplaceBalloon(oTrans, oBlkRef, displacementMatrix1)
                            End If
                        End If
                    ElseIf PortAlignment.Trim() = "RIGHT" Then

                        Dim OldOriginPos As Point3d = New Point3d
                        Dim OldMidPoint As Point3d = New Point3d

                        OldMidPoint = oBlkRef.Position
                        HyDrawCAD_CommonFunction.CCommand.RotateSymbol(oTrans, oBlkRef, 90)
                        OldOriginPos = oBlkRef.Position

                        Dim displacementMatrix As [Autodesk].AutoCAD.Geometry.Matrix3d = [Autodesk].AutoCAD.Geometry.Matrix3d.Displacement(OldOriginPos.GetVectorTo(OldMidPoint))
                        oBlkRef.TransformBy(displacementMatrix)

                        DisplaceBalloon(oTrans, oBlkRef, displacementMatrix)

                        Alignment = "RIGHT"
                        If Alignment = PortAlignment Then
                            Dim ptMin As Point3d = oBlkRef.GeometryExtentsBestFit.MinPoint
                            Dim ptMax As Point3d = oBlkRef.GeometryExtentsBestFit.MaxPoint
                            Dim tempMidPoint As Point3d = New Point3d((ptMin.X + ptMax.X) / 2, (ptMin.Y + ptMax.Y) / 2, 0)
                            If Not tempMidPoint = midPoint Then
                                If SymFlipVert = True Then
                                    e.MirrorSymbol(SymbolObjId, False)
                                    SymFlipVert = False
                                    ptMin = oBlkRef.GeometryExtentsBestFit.MinPoint
                                    ptMax = oBlkRef.GeometryExtentsBestFit.MaxPoint
                                    tempMidPoint = New Point3d((ptMin.X + ptMax.X) / 2, (ptMin.Y + ptMax.Y) / 2, 0)
                                End If
                                Dim displacementMatrix1 As [Autodesk].AutoCAD.Geometry.Matrix3d = [Autodesk].AutoCAD.Geometry.Matrix3d.Displacement(tempMidPoint.GetVectorTo(midPoint))
                                oBlkRef.TransformBy(displacementMatrix1)
                                DisplaceBalloon(oTrans, oBlkRef, displacementMatrix1)
                            End If
                        End If
                    ElseIf PortAlignment.Trim() = "TOP" Then
                        ' Target is the opposite vertical side, so no rotation is made. Each
                        ' pending mirror is followed by a shift back to the insertion point
                        ' recorded before it.
                        If SymFlipVert = True Then


                            Dim OldOriginPos As Point3d = New Point3d
                            Dim OldMidPoint As Point3d = New Point3d

                            OldMidPoint = oBlkRef.Position

                            e.MirrorSymbol(SymbolObjId, False)

                            OldOriginPos = oBlkRef.Position

                            Dim displacementMatrix As [Autodesk].AutoCAD.Geometry.Matrix3d = [Autodesk].AutoCAD.Geometry.Matrix3d.Displacement(OldOriginPos.GetVectorTo(OldMidPoint))
                            oBlkRef.TransformBy(displacementMatrix)
                            DisplaceBalloon(oTrans, oBlkRef, displacementMatrix)
                            SymFlipVert = False
                        End If
                        If SymFlipHorz = True Then


                            Dim OldOriginPos As Point3d = New Point3d
                            Dim OldMidPoint As Point3d = New Point3d

                            OldMidPoint = oBlkRef.Position

                            e.MirrorSymbol(SymbolObjId, True)

                            OldOriginPos = oBlkRef.Position

                            Dim displacementMatrix As [Autodesk].AutoCAD.Geometry.Matrix3d = [Autodesk].AutoCAD.Geometry.Matrix3d.Displacement(OldOriginPos.GetVectorTo(OldMidPoint))
                            oBlkRef.TransformBy(displacementMatrix)
                            DisplaceBalloon(oTrans, oBlkRef, displacementMatrix)
                            SymFlipHorz = False
                        End If
                    End If

                ElseIf Alignment.Trim() = "TOP" Then
                    If PortAlignment.Trim() = "LEFT" Then

                        Dim OldOriginPos As Point3d = New Point3d
                        Dim OldMidPoint As Point3d = New Point3d

                        OldMidPoint = oBlkRef.Position
                        HyDrawCAD_CommonFunction.CCommand.RotateSymbol(oTrans, oBlkRef, 90)
                        OldOriginPos = oBlkRef.Position

                        Dim displacementMatrix As [Autodesk].AutoCAD.Geometry.Matrix3d = [Autodesk].AutoCAD.Geometry.Matrix3d.Displacement(OldOriginPos.GetVectorTo(OldMidPoint))
                        oBlkRef.TransformBy(displacementMatrix)

                        DisplaceBalloon(oTrans, oBlkRef, displacementMatrix)

                        Alignment = "LEFT"
                        If Alignment = PortAlignment Then
                            Dim ptMin As Point3d = oBlkRef.GeometryExtentsBestFit.MinPoint
                            Dim ptMax As Point3d = oBlkRef.GeometryExtentsBestFit.MaxPoint
                            Dim tempMidPoint As Point3d = New Point3d((ptMin.X + ptMax.X) / 2, (ptMin.Y + ptMax.Y) / 2, 0)
                            If Not tempMidPoint = midPoint Then
                                If SymFlipVert = True Then
                                    e.MirrorSymbol(SymbolObjId, False)
                                    SymFlipVert = False
                                    ptMin = oBlkRef.GeometryExtentsBestFit.MinPoint
                                    ptMax = oBlkRef.GeometryExtentsBestFit.MaxPoint
                                    tempMidPoint = New Point3d((ptMin.X + ptMax.X) / 2, (ptMin.Y + ptMax.Y) / 2, 0)
                                End If
                                Dim displacementMatrix1 As [Autodesk].AutoCAD.Geometry.Matrix3d = [Autodesk].AutoCAD.Geometry.Matrix3d.Displacement(tempMidPoint.GetVectorTo(midPoint))
                                oBlkRef.TransformBy(displacementMatrix1)
                                DisplaceBalloon(oTrans, oBlkRef, displacementMatrix1)
                            End If
                        End If
                    ElseIf PortAlignment.Trim() = "RIGHT" Then

                        Dim OldOriginPos As Point3d = New Point3d
                        Dim OldMidPoint As Point3d = New Point3d

                        OldMidPoint = oBlkRef.Position
                        HyDrawCAD_CommonFunction.CCommand.RotateSymbol(oTrans, oBlkRef, -90)
                        OldOriginPos = oBlkRef.Position

                        Dim displacementMatrix As [Autodesk].AutoCAD.Geometry.Matrix3d = [Autodesk].AutoCAD.Geometry.Matrix3d.Displacement(OldOriginPos.GetVectorTo(OldMidPoint))
                        oBlkRef.TransformBy(displacementMatrix)

                        DisplaceBalloon(oTrans, oBlkRef, displacementMatrix)

                        Alignment = "RIGHT"
                        If Alignment = PortAlignment Then
                            Dim ptMin As Point3d = oBlkRef.GeometryExtentsBestFit.MinPoint
                            Dim ptMax As Point3d = oBlkRef.GeometryExtentsBestFit.MaxPoint
                            Dim tempMidPoint As Point3d = New Point3d((ptMin.X + ptMax.X) / 2, (ptMin.Y + ptMax.Y) / 2, 0)
                            If Not tempMidPoint = midPoint Then
                                If SymFlipVert = True Then
                                    e.MirrorSymbol(SymbolObjId, False)
                                    SymFlipVert = False
                                    ptMin = oBlkRef.GeometryExtentsBestFit.MinPoint
                                    ptMax = oBlkRef.GeometryExtentsBestFit.MaxPoint
                                    tempMidPoint = New Point3d((ptMin.X + ptMax.X) / 2, (ptMin.Y + ptMax.Y) / 2, 0)
                                End If
                                Dim displacementMatrix1 As [Autodesk].AutoCAD.Geometry.Matrix3d = [Autodesk].AutoCAD.Geometry.Matrix3d.Displacement(tempMidPoint.GetVectorTo(midPoint))
                                oBlkRef.TransformBy(displacementMatrix1)

                                DisplaceBalloon(oTrans, oBlkRef, displacementMatrix1)
                            End If
                        End If
                    ElseIf PortAlignment.Trim() = "BOTTOM" Then
                        ' Opposite vertical side again: only the pending flips, each followed by a
                        ' shift back to the recorded insertion point.
                        If SymFlipVert = True Then


                            Dim OldOriginPos As Point3d = New Point3d
                            Dim OldMidPoint As Point3d = New Point3d

                            OldMidPoint = oBlkRef.Position

                            e.MirrorSymbol(SymbolObjId, False)

                            OldOriginPos = oBlkRef.Position

                            Dim displacementMatrix As [Autodesk].AutoCAD.Geometry.Matrix3d = [Autodesk].AutoCAD.Geometry.Matrix3d.Displacement(OldOriginPos.GetVectorTo(OldMidPoint))
                            oBlkRef.TransformBy(displacementMatrix)

                            DisplaceBalloon(oTrans, oBlkRef, displacementMatrix)
                            SymFlipVert = False
                        End If
                        If SymFlipHorz = True Then


                            Dim OldOriginPos As Point3d = New Point3d
                            Dim OldMidPoint As Point3d = New Point3d

                            OldMidPoint = oBlkRef.Position

                            e.MirrorSymbol(SymbolObjId, True)

                            OldOriginPos = oBlkRef.Position

                            Dim displacementMatrix As [Autodesk].AutoCAD.Geometry.Matrix3d = [Autodesk].AutoCAD.Geometry.Matrix3d.Displacement(OldOriginPos.GetVectorTo(OldMidPoint))
                            oBlkRef.TransformBy(displacementMatrix)

                            DisplaceBalloon(oTrans, oBlkRef, displacementMatrix)
                            SymFlipHorz = False
                        End If
                    End If
                ElseIf Alignment.Trim() = "LEFT" Then
                    If PortAlignment.Trim() = "RIGHT" Then
                        ' Horizontal flip first, then vertical. Each mirror is followed by a shift
                        ' back to the insertion point recorded just before it.
                        If SymFlipHorz = True Then

                            Dim OldOriginPos As Point3d = New Point3d
                            Dim OldMidPoint As Point3d = New Point3d

                            OldMidPoint = oBlkRef.Position

                            e.MirrorSymbol(SymbolObjId, True)

                            OldOriginPos = oBlkRef.Position

                            Dim displacementMatrix As [Autodesk].AutoCAD.Geometry.Matrix3d = [Autodesk].AutoCAD.Geometry.Matrix3d.Displacement(OldOriginPos.GetVectorTo(OldMidPoint))
                            oBlkRef.TransformBy(displacementMatrix)

                            DisplaceBalloon(oTrans, oBlkRef, displacementMatrix)
                            SymFlipHorz = False
                        End If
                        If SymFlipVert = True Then


                            Dim OldOriginPos As Point3d = New Point3d
                            Dim OldMidPoint As Point3d = New Point3d

                            OldMidPoint = oBlkRef.Position

                            e.MirrorSymbol(SymbolObjId, False)

                            OldOriginPos = oBlkRef.Position

                            Dim displacementMatrix As [Autodesk].AutoCAD.Geometry.Matrix3d = [Autodesk].AutoCAD.Geometry.Matrix3d.Displacement(OldOriginPos.GetVectorTo(OldMidPoint))
                            oBlkRef.TransformBy(displacementMatrix)

                            DisplaceBalloon(oTrans, oBlkRef, displacementMatrix)
                            SymFlipVert = False
                        End If
                        ' Both flags are False at this point on every path, because the blocks
                        ' above clear them, so the restore step with the old centre always runs
                        ' here.
                        If SymFlipHorz = False AndAlso SymFlipVert = False Then
                            TryRestoreReplaceOrientation(e, oTrans, oBlkRef, SymbolObjId, midPoint)
                        End If
                    End If
                ElseIf Alignment.Trim() = "RIGHT" Then
                    If PortAlignment.Trim() = "LEFT" Then
                        If SymFlipHorz = True Then


                            Dim OldOriginPos As Point3d = New Point3d
                            Dim OldMidPoint As Point3d = New Point3d

                            OldMidPoint = oBlkRef.Position

                            e.MirrorSymbol(SymbolObjId, True)

                            OldOriginPos = oBlkRef.Position

                            Dim displacementMatrix As [Autodesk].AutoCAD.Geometry.Matrix3d = [Autodesk].AutoCAD.Geometry.Matrix3d.Displacement(OldOriginPos.GetVectorTo(OldMidPoint))
                            oBlkRef.TransformBy(displacementMatrix)

                            DisplaceBalloon(oTrans, oBlkRef, displacementMatrix)
                            SymFlipHorz = False
                        End If
                        If SymFlipVert = True Then


                            Dim OldOriginPos As Point3d = New Point3d
                            Dim OldMidPoint As Point3d = New Point3d

                            OldMidPoint = oBlkRef.Position

                            e.MirrorSymbol(SymbolObjId, False)

                            OldOriginPos = oBlkRef.Position

                            Dim displacementMatrix As [Autodesk].AutoCAD.Geometry.Matrix3d = [Autodesk].AutoCAD.Geometry.Matrix3d.Displacement(OldOriginPos.GetVectorTo(OldMidPoint))
                            oBlkRef.TransformBy(displacementMatrix)

                            DisplaceBalloon(oTrans, oBlkRef, displacementMatrix)
                            SymFlipVert = False
                        End If
                        If SymFlipHorz = False AndAlso SymFlipVert = False Then
                            TryRestoreReplaceOrientation(e, oTrans, oBlkRef, SymbolObjId, midPoint)
                        End If
                    End If
                End If

            End If
        End If
        ' An identity matrix moves nothing. The call only happens when a centre for the old item
        ' was recorded.
        If Not ReplaceOldItemIdCenter = Point3d.Origin Then
            DisplaceBalloon(oTrans, oBlkRef, Matrix3d.Identity)
        End If
        ' Shared replace state is reset on every path, so a later insert or replace does not
        ' inherit flips, rotation or the port name.
        SymFlipHorz = False
        SymFlipVert = False
        SymRot = False
        SymRotAngle = 0
        SymRotationCount = 0
        ReplaceOldItemIdCenter = Point3d.Origin
        PortText = String.Empty

        ' Wires recorded for the old symbol are rebuilt on the new one inside the same
        ' transaction, after its final position is set.
        If polyLineList.Count > 0 Then
            oReplacedSymbol = True
            ConnectionReCreation(oTrans, SymbolObjId)
        End If
        TextSymbolReplace = String.Empty
        ' Leaves replace mode in the UI. Calling the handler directly makes its logic run even
        ' when the box was already unchecked and no CheckedChanged event is raised.
        ChkReplaceSymbol.Checked = False
        LSviewMenuSymbol.ReplaceSymbol = False
        ChkReplaceSymbol_CheckedChanged(Nothing, Nothing)
    End Sub

End Class

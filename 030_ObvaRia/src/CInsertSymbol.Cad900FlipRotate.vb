Imports System.Math

Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.GraphicsInterface
Imports Autodesk.AutoCAD.GraphicsSystem
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Internal
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.EditorInput.PromptNumericResult


Imports ObvaRia.MInsertSymbol
Imports HyDrawCAD_DesignNote.FCDesignNote
Imports HyDrawCAD_DesignNote.MDesignNote
Imports ACC = HyDrawCAD_Connections.ACCConnect
Imports HyDrawCAD_Connections.ACCConnect.enumDimStyleMigrateOption
Imports VestLocalization.Lang
Imports HyDrawCAD_CommonFunction.HyDrawManagers
Imports CalvaTec.HyDrawSettings




Partial Public Class CInsertSymbol

    '-- Return angle rotation value

    ''' <summary>
    ''' Runs up to three passes in a fixed order: rotate, then mirror left-right, then mirror
    ''' top-bottom. Each pass measures the block's current extents, so a later pass sees the result
    ''' of the earlier one. Each pass returns the insertion point to where it was before the pass.
    ''' Rot and isFlip are only ever set to True here, so the caller must initialise them. angleR is
    ''' in radians, because Matrix3d.Rotation takes radians.
    ''' </summary>
    Public Sub CAD900FlipRotate(ByRef oInsertedBlkRef As BlockReference, trans As Transaction, angleR As Double, flipHorz As Boolean, flipVert As Boolean, ByRef Rot As Boolean, ByRef isFlip As Boolean)

        Dim AttribList As New Collection
        Dim oAttributeCollection As AttributeCollection = oInsertedBlkRef.AttributeCollection
        Dim extInsertedBlkRef As Extents3d = oInsertedBlkRef.GeometryExtentsBestFit()
        If angleR <> 0 Then
            Dim maxpoint As Point3d
            Dim Minpoint As Point3d
            Dim BasePt As Point3d
            Dim CenPt As Point3d
            Dim RotMx As Matrix3d
            Rot = True
            maxpoint = oInsertedBlkRef.GeometryExtentsBestFit().MaxPoint
            Minpoint = oInsertedBlkRef.GeometryExtentsBestFit().MinPoint
            ' Centre of the best-fit extents, with Z forced to 0. For example, extents
            ' (0,0)-(10,4) give a centre of (5,2).
            CenPt = New Point3d(Minpoint.X + ((maxpoint.X - Minpoint.X) / 2), _
                                Minpoint.Y + ((maxpoint.Y - Minpoint.Y) / 2), 0)
            RotMx = Matrix3d.Rotation(angleR, New Vector3d(0, 0, 1), CenPt)

            ' Rotating about the centre moves the insertion point, and the displacement below
            ' cancels that. The net effect is a rotation about the insertion point. For example, a
            ' 90° turn about (5,2) sends position (0,0) to (7,-3), and mx then moves it back by
            ' (-7,3).
            BasePt = oInsertedBlkRef.Position
            oInsertedBlkRef.TransformBy(RotMx)
            'Move back to original location
            Dim mx As Matrix3d
            mx = Matrix3d.Displacement(oInsertedBlkRef.Position.GetVectorTo(BasePt))
            oInsertedBlkRef.TransformBy(mx)
            Dim attributeId As ObjectId
            ' The attributes have already been carried by the block transforms. This loop only
            ' corrects their position and rotation.
            For Each attributeId In oAttributeCollection
                Dim oAttributeReference As AttributeReference
                oAttributeReference = trans.GetObject(attributeId, OpenMode.ForWrite)
                Dim AttrPnt As Point3d
                ' These lookups happen before the branch, so every tag needs an entry in both
                ' dictionaries even if its branch does not use it.
                AttrPnt = AttribOldLocation(oAttributeReference.Tag)
                Dim IsInside As Boolean
                IsInside = IsInsideDict(oAttributeReference.Tag)
                'If attribute out side then restore back to original
                If IsInside = False Then
                    ' An attribute flagged as outside is moved to its stored location and then
                    ' shifted by the same displacement as the block. It does not stay where the
                    ' rotation carried it.
                    If oAttributeReference.Tag.ToUpperInvariant = ItemIDTag Then
                        oAttributeReference.Rotation = 0
                        Dim mx2 As Matrix3d
                        mx2 = Matrix3d.Displacement(oAttributeReference.Position.GetVectorTo(AttrPnt))
                        oAttributeReference.TransformBy(mx2)
                        oAttributeReference.TransformBy(mx)
                    Else
                        Dim mx2 As Matrix3d
                        mx2 = Matrix3d.Displacement(oAttributeReference.Position.GetVectorTo(AttrPnt))
                        oAttributeReference.TransformBy(mx2)
                        oAttributeReference.TransformBy(mx)
                        oAttributeReference.Rotation = 0
                    End If
                Else
                    ' An attribute inside the symbol keeps its rotated position. ITEM# is set
                    ' level, and every other attribute gets angleR as an absolute rotation, not
                    ' one added to its old rotation.
                    If oAttributeReference.Tag.ToUpperInvariant = ItemIDTag Then
                        oAttributeReference.Rotation = 0
                    Else
                        oAttributeReference.Rotation = angleR
                    End If
                End If
            Next
            ' Edits the shared block definition. Every reference to this definition therefore gets
            ' its plain text counter-rotated, not just this one.
            Dim blkRecord As BlockTableRecord = trans.GetObject(oInsertedBlkRef.BlockTableRecord, OpenMode.ForRead)
            Dim benum As BlockTableRecordEnumerator
            benum = blkRecord.GetEnumerator()
            While benum.MoveNext()
                Dim oEntity As Entity
                oEntity = trans.GetObject(benum.Current, OpenMode.ForRead)
                If TypeOf oEntity Is DBText Then
                    Dim e As DBText
                    e = CType(oEntity, DBText)
                    ' Blank text and the solenoid placeholders (starting with <SOLENOID and ending
                    ' in FUNCTION> or ID>) are left as they are.
                    If e.TextString.Trim <> "" Then
                        If e.TextString.ToUpperInvariant.StartsWith("<SOLENOID") And (e.TextString.ToUpperInvariant.EndsWith("FUNCTION>") Or e.TextString.ToUpperInvariant.EndsWith("ID>")) Then
                            '-- Leave This Test
                        Else
                            ' Any failure is swallowed, so that text keeps its current angle and
                            ' the loop goes on with the next entity.
                            Try
                                e.UpgradeOpen()
                                Dim oldExt As Extents3d = e.GeometricExtents
                                Dim textcenter As Point3d = New Point3d((oldExt.MinPoint.X + ((oldExt.MaxPoint.X - oldExt.MinPoint.X) / 2)), (oldExt.MinPoint.Y + ((oldExt.MaxPoint.Y - oldExt.MinPoint.Y) / 2)), 0)
                                ' Turning by -angleR about the text's own centre cancels the
                                ' reference's rotation for that text. It stays readable at its
                                ' previous world angle and does not drift away from its spot.
                                e.TransformBy(Matrix3d.Rotation(-angleR, New Vector3d(0, 0, 1), textcenter))

                                e.DowngradeOpen()
                            Catch
                            End Try
                        End If
                    End If
                End If
            End While
        End If

        If flipHorz Then
            isFlip = True
            Dim maxpoint As Point3d
            Dim minpoint As Point3d
            Dim ReflectPnt As Point3d
            Dim ReflectionMx As Matrix3d
            Dim mx As Matrix3d
            maxpoint = oInsertedBlkRef.GeometryExtentsBestFit().MaxPoint
            minpoint = oInsertedBlkRef.GeometryExtentsBestFit().MinPoint

            ReflectPnt = oInsertedBlkRef.Position
            ' The mirror axis is vertical and runs through the middle of the extents in X. For
            ' example, X from 0 to 10 gives the line x = 5.
            Dim PntStart As New Point3d(minpoint.X + ((maxpoint.X - minpoint.X) / 2), minpoint.Y, 0)
            Dim PntEnd As New Point3d(minpoint.X + ((maxpoint.X - minpoint.X) / 2), maxpoint.Y, 0)
            Dim mirrorLine As New Line3d(PntStart, PntEnd)
            oInsertedBlkRef.TransformBy(Matrix3d.Mirroring(mirrorLine))
            ' mx is the shift that puts the mirrored insertion point back at its old position. The
            ' attribute loop below applies the same shift to each attribute.
            mx = Matrix3d.Displacement(oInsertedBlkRef.Position.GetVectorTo(ReflectPnt))
            oInsertedBlkRef.Position = oInsertedBlkRef.Position.TransformBy(mx)

            Dim attributeId As ObjectId
            For Each attributeId In oAttributeCollection
                Dim oAttributeReference As AttributeReference = trans.GetObject(attributeId, OpenMode.ForWrite)
                Dim IsInside As Boolean = IsInsideDict(oAttributeReference.Tag)
                ' Blank attributes get placeholder text for a while, so that GeometricExtents
                ' gives a real width and height. The placeholder is removed again at the end of
                ' the loop.
                If oAttributeReference.TextString.Trim() = String.Empty Then
                    oAttributeReference.TextString = "ATTRIBUTE"
                End If
                ' The width is measured before mirroring and used later to shift inside attributes
                ' left.
                Dim maxpAttref As Point3d = oAttributeReference.GeometricExtents.MaxPoint
                Dim minpAttref As Point3d = oAttributeReference.GeometricExtents.MinPoint

                ' A vertical line through the attribute's own insertion point, as tall as its
                ' text. Mirroring about it flips the attribute in place rather than across the
                ' whole symbol.
                Dim lineAttref As New Line3d(New Point3d(oAttributeReference.Position.X, oAttributeReference.Position.Y, 0), New Point3d(oAttributeReference.Position.X, oAttributeReference.Position.Y + (maxpAttref.Y - minpAttref.Y), 0))
                oAttributeReference.TransformBy(Matrix3d.Mirroring(lineAttref))
                ' The comparison is exact here, so a lower-case item# tag takes the Position
                ' branch instead.
                If oAttributeReference.Tag = ItemIDTag Then
                    oAttributeReference.TransformBy(mx)
                Else
                    oAttributeReference.Position = oAttributeReference.Position.TransformBy(mx)
                End If

                ' AttrefPosIn uses strict bounds, so an attribute lying exactly on the symbol's
                ' edge counts as outside and is sent back to its stored location plus mx. The
                ' IsInside value read above plays no part in this pass.
                If Not AttrefPosIn(oInsertedBlkRef, oAttributeReference.Position) Then
                    Dim AttrPnt As Point3d
                    AttrPnt = AttribOldLocation(oAttributeReference.Tag)
                    Dim mx2 As Matrix3d
                    mx2 = Matrix3d.Displacement(oAttributeReference.Position.GetVectorTo(AttrPnt))
                    oAttributeReference.TransformBy(mx2)
                    oAttributeReference.TransformBy(mx)
                Else
                    ' Inside attributes are cut to 15 characters. For example, a 17-character
                    ' value ABCDEFGHIJKLMNOPQ becomes ABCDEFGHIJKLMNO.
                    If oAttributeReference.TextString.Length > 15 Then
                        Dim strText As String = oAttributeReference.TextString
                        strText = strText.Remove(15, strText.Length - 15)
                        oAttributeReference.TextString = strText
                    End If
                    ' Shifts the attribute left by its width as measured before the mirror. This
                    ' uses the old width even when the text was just shortened.
                    oAttributeReference.Position = New Point3d(oAttributeReference.Position.X - ((maxpAttref.X - minpAttref.X)), oAttributeReference.Position.Y, 0)

                End If
                ' Removes the placeholder set at the top of the loop.
                If oAttributeReference.TextString = "ATTRIBUTE" Then
                    oAttributeReference.TextString = String.Empty
                End If
            Next
        End If
        If flipVert Then
            isFlip = True
            Dim maxpoint As Point3d = oInsertedBlkRef.GeometryExtentsBestFit().MaxPoint
            Dim minpoint As Point3d = oInsertedBlkRef.GeometryExtentsBestFit().MinPoint
            ' The return value is not kept. The call is made because it overwrites maxpoint and
            ' minpoint ByRef with extents of the definition's graphics only (text and attribute
            ' definitions excluded), in world coordinates. Later lines here therefore use those
            ' extents, not the best-fit ones.
            Dim BestHeight As Double = GetBlkrefBestHieght(oInsertedBlkRef, trans, maxpoint, minpoint)
            Dim cenpoint As Point3d = New Point3d((minpoint.X + ((maxpoint.X - minpoint.X) / 2)), (minpoint.Y + ((maxpoint.Y - minpoint.Y) / 2)), 0)
            Dim reflectpnt As Point3d = oInsertedBlkRef.Position
            ' The mirror axis is horizontal and runs through the middle height of the graphics
            ' extents. For example, Y from 0 to 4 gives the line y = 2.
            Dim vertLine As New Line3d(New Point3d(minpoint.X, minpoint.Y + ((maxpoint.Y - minpoint.Y) / 2), 0), _
                                     New Point3d(maxpoint.X, minpoint.Y + ((maxpoint.Y - minpoint.Y) / 2), 0))
            oInsertedBlkRef.TransformBy(Matrix3d.Mirroring(vertLine))
            Dim maxpointinside As Point3d = oInsertedBlkRef.Position
            Dim oDisplaceMx As Matrix3d = Matrix3d.Displacement(oInsertedBlkRef.Position.GetVectorTo(reflectpnt))
            oInsertedBlkRef.Position = oInsertedBlkRef.Position.TransformBy(oDisplaceMx)
            Dim attributeId As ObjectId
            For Each attributeId In oAttributeCollection
                Dim oAttributeReference As AttributeReference = trans.GetObject(attributeId, OpenMode.ForWrite)
                Dim IsInside As Boolean = IsInsideDict(oAttributeReference.Tag)
                If oAttributeReference.TextString.Trim() = String.Empty Then
                    oAttributeReference.TextString = "ATTRIBUTE"
                End If
                Dim PntPos As Point3d = oAttributeReference.Position
                extInsertedBlkRef = oAttributeReference.GeometricExtents
                Dim maxpAttref As Point3d = oAttributeReference.GeometricExtents.MaxPoint
                Dim minpAttref As Point3d = oAttributeReference.GeometricExtents.MinPoint
                ' Mirroring about the attribute's bottom edge turns its text upside down so that
                ' it hangs below that edge.
                Dim lineAttref As New Line3d(New Point3d(minpAttref.X, minpAttref.Y, 0), New Point3d(maxpAttref.X, minpAttref.Y, 0))
                oAttributeReference.TransformBy(Matrix3d.Mirroring(lineAttref))
                If IsInside = True Then
                    If oAttributeReference.Tag.ToUpperInvariant = ItemIDTag Then
                        ' Moves an inside attribute down by the symbol height minus the attribute
                        ' height. For example, a symbol 4 high with text 0.5 high moves the text
                        ' down 3.5. ITEM# is moved with TransformBy, and the other tags have
                        ' Position set directly.
                        oAttributeReference.TransformBy(Matrix3d.Displacement(oAttributeReference.Position.GetVectorTo(New Point3d(oAttributeReference.Position.X, oAttributeReference.Position.Y - (maxpoint.Y - minpoint.Y - (maxpAttref.Y - minpAttref.Y)), 0))))
                    Else
                        oAttributeReference.Position = New Point3d(oAttributeReference.Position.X, oAttributeReference.Position.Y - (maxpoint.Y - minpoint.Y) + (maxpAttref.Y - minpAttref.Y), 0)
                    End If
                Else
                    ' Outside attributes go back to their stored location plus the block's own
                    ' displacement, as in the other passes.
                    Dim attrefPnt As Point3d = AttribOldLocation(oAttributeReference.Tag)
                    Dim mx2 As Matrix3d
                    mx2 = Matrix3d.Displacement(oAttributeReference.Position.GetVectorTo(attrefPnt))
                    oAttributeReference.TransformBy(mx2)
                    oAttributeReference.TransformBy(oDisplaceMx)
                End If
                ' Removes the placeholder set at the top of this loop.
                If oAttributeReference.TextString = "ATTRIBUTE" Then
                    oAttributeReference.TextString = String.Empty
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Returns the height of the definition's non-text geometry in definition units, divided by
    ''' 25.4; for example, 50.8 gives 2. maxp and minp receive the corners of that box after
    ''' transforming them by BlockTransform into world coordinates. If every entity is text or an
    ''' attribute definition, the result is 0 and both points become the transformed origin. There
    ''' is no Try, so an entity without valid extents throws out of the function.
    ''' </summary>
    Private Function GetBlkrefBestHieght(ByVal br As BlockReference, trans As Transaction, ByRef maxp As Point3d, ByRef minp As Point3d) As Double
        Dim blkrecord As BlockTableRecord = trans.GetObject(br.BlockTableRecord, OpenMode.ForRead)
        Dim benum As BlockTableRecordEnumerator = blkrecord.GetEnumerator()
        Dim first As Boolean = True
        Dim maxPkArray(1) As Double
        Dim minPkArray(1) As Double
        While benum.MoveNext()
            Dim ent As Entity = trans.GetObject(benum.Current, OpenMode.ForRead)
            If TypeOf ent Is AttributeDefinition Then Continue While
            If TypeOf ent Is DBText Then Continue While
            Dim entExt As Extents3d = ent.GeometricExtents
            ' The first measured entity seeds the box, and each later entity can only widen it.
            If first Then
                minPkArray(0) = entExt.MinPoint.X
                minPkArray(1) = entExt.MinPoint.Y
                maxPkArray(0) = entExt.MaxPoint.X
                maxPkArray(1) = entExt.MaxPoint.Y
                first = False
            Else
                If entExt.MinPoint.X <= minPkArray(0) Then
                    minPkArray(0) = entExt.MinPoint.X
                End If
                If entExt.MinPoint.Y <= minPkArray(1) Then
                    minPkArray(1) = entExt.MinPoint.Y
                End If
                If entExt.MaxPoint.X >= maxPkArray(0) Then
                    maxPkArray(0) = entExt.MaxPoint.X
                End If
                If entExt.MaxPoint.Y >= maxPkArray(1) Then
                    maxPkArray(1) = entExt.MaxPoint.Y
                End If
            End If
        End While
        ' The height is taken before the BlockTransform is applied, so it ignores the block's
        ' scale.
        Dim heightv As Double = Math.Abs(maxPkArray(1) - minPkArray(1))
        maxp = New Point3d(maxPkArray(0), maxPkArray(1), 0)
        minp = New Point3d(minPkArray(0), minPkArray(1), 0)
        maxp = maxp.TransformBy(br.BlockTransform)
        minp = minp.TransformBy(br.BlockTransform)
        Return (heightv / 25.4)
    End Function

    '-- Update FlipAndRotate xdata 
    Private Sub UpdateFlipXData(ByRef blkRef As BlockReference _
                                                , ByVal oTrans As Transaction _
                                                , ByVal IsFHorizontal As Boolean _
                                                , ByVal IsFvertical As Boolean _
                                                , ByVal IsRotation As Boolean)

        '-- Get flip&Rotate xdata
        Dim IsRot As Boolean
        ' Counter stored as the 1070 integer. It is kept or incremented only when the block also
        ' has StacKData xdata, and otherwise it is always written as 0.
        Dim typeV As Integer = 0
        Dim IsStack As Boolean = False
        Dim newResBuf As ResultBuffer
        ' A null buffer means the block has no flip or rotation record yet, and a fresh one with
        ' the given flags is written below.
        Dim resBuf As ResultBuffer = blkRef.GetXDataForApplication("FlipAndRotate")
        Dim oResbufStackData As ResultBuffer = blkRef.GetXDataForApplication("StacKData")
        If Not oResbufStackData Is Nothing Then
            IsStack = True
        End If
        If Not resBuf Is Nothing Then
            Dim nn As Integer = 0
            Dim ss As ResultBufferEnumerator = resBuf.GetEnumerator
            Dim PreIsFHorizontal As Boolean
            Dim PreIsFvertical As Boolean
            Dim PreIsRotation As Boolean
            ' The first three 1040 (real) entries are read in order as the previous horizontal,
            ' vertical and rotation flags. Any further 1040 entries are ignored. The last 1070
            ' entry seen wins.
            While ss.MoveNext()
                Dim value As TypedValue = ss.Current()
                If value.TypeCode = 1040 Then
                    If nn = 0 Then
                        PreIsFHorizontal = CType(value.Value, Boolean)
                    ElseIf nn = 1 Then
                        PreIsFvertical = CType(value.Value, Boolean)
                    ElseIf nn = 2 Then
                        PreIsRotation = CType(value.Value, Boolean)
                    End If
                    nn += 1
                End If
                If value.TypeCode = 1070 Then
                    typeV = CInt(value.Value)
                End If
            End While
            If Not IsStack Then
                typeV = 0
            End If
            ' Each True argument appends its own set of three flags plus the counter. Passing none
            ' of them writes only the application name, and passing several writes several sets.
            newResBuf = New ResultBuffer
            newResBuf.Add(New TypedValue(1001, "FlipAndRotate"))
            ' Repeating a flip clears its flag only when no other flag is set. For example,
            ' previous H=True, V=False, R=False and another horizontal flip gives H=False. With
            ' V=True as well, H stays True.
            If IsFHorizontal = True Then
                If PreIsFHorizontal Then
                    If PreIsFvertical Or PreIsRotation Then
                        newResBuf.Add(New TypedValue(1040, True))
                    Else
                        newResBuf.Add(New TypedValue(1040, False))
                    End If
                Else
                    newResBuf.Add(New TypedValue(1040, True))
                End If
                newResBuf.Add(New TypedValue(1040, PreIsFvertical))
                newResBuf.Add(New TypedValue(1040, PreIsRotation))
                newResBuf.Add(New TypedValue(1070, typeV))
            End If

            If IsFvertical = True Then
                newResBuf.Add(New TypedValue(1040, PreIsFHorizontal))
                If PreIsFvertical Then
                    If PreIsFHorizontal Or PreIsRotation Then
                        newResBuf.Add(New TypedValue(1040, True))
                    Else
                        newResBuf.Add(New TypedValue(1040, False))
                    End If
                Else
                    newResBuf.Add(New TypedValue(1040, True))
                End If
                newResBuf.Add(New TypedValue(1040, PreIsRotation))
                newResBuf.Add(New TypedValue(1070, typeV))
            End If

            ' Every rotation increments the counter. For example, a stacked block with a count of
            ' 2 is written with 3, and a block without StacKData goes from 0 to 1.
            If IsRotation = True Then
                newResBuf.Add(New TypedValue(1040, PreIsFHorizontal))
                newResBuf.Add(New TypedValue(1040, PreIsFvertical))
                If PreIsRotation Then
                    If PreIsFHorizontal Or PreIsFvertical Then
                        newResBuf.Add(New TypedValue(1040, True))
                        newResBuf.Add(New TypedValue(1070, typeV + 1))
                    Else
                        newResBuf.Add(New TypedValue(1040, False))
                        newResBuf.Add(New TypedValue(1070, typeV + 1))
                    End If
                Else
                    newResBuf.Add(New TypedValue(1040, True))
                    newResBuf.Add(New TypedValue(1070, typeV + 1))
                End If
            End If
        Else
            ' A first record stores the arguments as they are, with a counter of 1 only for a
            ' rotation on a stacked block.
            newResBuf = New ResultBuffer
            newResBuf.Add(New TypedValue(1001, "FlipAndRotate"))
            newResBuf.Add(New TypedValue(1040, IsFHorizontal))
            newResBuf.Add(New TypedValue(1040, IsFvertical))
            newResBuf.Add(New TypedValue(1040, IsRotation))
            If IsRotation Then
                typeV = 1
            Else
                typeV = 0
            End If
            If Not IsStack Then
                typeV = 0
            End If
            newResBuf.Add(New TypedValue(1070, typeV))
        End If
        '-- Check RegAppTable Record
        Dim regAppTbl As RegAppTable = MInsertSymbol.oDocument.Database.RegAppTableId.GetObject(OpenMode.ForWrite)
        ' AutoCAD rejects xdata whose 1001 application name is not registered, so the name is
        ' added to the RegAppTable first when missing. The table is opened through the document's
        ' database, so MInsertSymbol.oDocument must be set and a transaction must be active.
        ' blkRef must also be open for write before XData is assigned.
        If regAppTbl.Has(newResBuf.AsArray(0).Value) = False Then
            Dim regAppTblRcd As New RegAppTableRecord
            regAppTblRcd.Name = newResBuf.AsArray(0).Value
            regAppTbl.Add(regAppTblRcd)
            oTrans.AddNewlyCreatedDBObject(regAppTblRcd, True)
        End If
        '-- add xdata
        blkRef.XData = newResBuf
    End Sub

    ''' <summary>
    ''' Tests whether a point lies strictly inside the block's best-fit extents, ignoring Z. A point
    ''' on the boundary returns False; for example, (10,2) against extents (0,0)-(10,4). Any failure
    ''' in computing the extents also returns False, so such attributes are treated as outside.
    ''' </summary>
    Private Function AttrefPosIn(blkref As BlockReference, attPos As Point3d) As Boolean
        Dim ext As Extents3d
        Try
            ext = blkref.GeometryExtentsBestFit
            If ext.MinPoint.X < attPos.X And attPos.X < ext.MaxPoint.X And ext.MinPoint.Y < attPos.Y And attPos.Y < ext.MaxPoint.Y Then
                Return True
            End If
            Return False
        Catch
            Return False
        End Try
    End Function

End Class

Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports TalvaBex.HyDrawSymbolInfoMain
Imports HyDrawCAD_Connections.SUCAction
Imports HyDrawCAD_Connections.SUCCommand
Imports ObvaRia
Imports HyDrawCAD_DesignNote
Imports HyDrawCAD_PropertyManager
Imports VestLocalization.StringExtension
Imports HyDrawCAD_CommonFunction.MarshalByte
Imports HyDrawCAD_ObjectsManager
Namespace Global.HyDrawCAD_CommonFunction

Partial Public Class CCommand

#Region "Utility functions "
    ''' <summary>
    ''' Rotates a sub-assembly's contents inside its own definition, then moves it back so its
    ''' bounding-box centre stays where it was. Nested references are handed to RotateSubSystem,
    ''' and attached display texts are relocated afterwards.
    ''' </summary>
    Private Sub MyRotateSubsystem(acTrans As Transaction, Parentblkref As BlockReference, RotationAngle As Double)
        Dim acblkTblRcd As BlockTableRecord
        acblkTblRcd = acTrans.GetObject(Parentblkref.BlockTableRecord, OpenMode.ForWrite)
        Dim Istext As Boolean = False

        Dim MaxPoint As Point3d = Parentblkref.GeometryExtentsBestFit.MaxPoint
        Dim minPoint As Point3d = Parentblkref.GeometryExtentsBestFit.MinPoint
        ' Midpoint of the best-fit extents with Z forced to 0. For example, min (0,0) and max
        ' (10,4) give (5,2,0); the group is moved back to this point at the end.
        Dim CenterPointOfSubSystem = New Point3d(minPoint.X + (MaxPoint.X - minPoint.X) / 2, minPoint.Y + (MaxPoint.Y - minPoint.Y) / 2, 0)

        Dim DicText As New Dictionary(Of ObjectId, Boolean)
        ' Runs before the definition is copied, so the display texts are gathered from the
        ' reference's current state. They are then grouped and relocated after the rotation.
        DisplayTextRotation(Parentblkref, acTrans, DicText, Istext)

        Dim X As New GroupProperties(DicText)
        Dim GroupedTxtDic As Dictionary(Of ObjectId, HashSet(Of ObjectId)) = X.GetGroupedDisplayProperties(acTrans)

        Dim IsHorizontal As Boolean = False
        ' Only an angle of exactly 90 counts as horizontal. For example, 90 gives True, while
        ' -90 or 180 give False.
        If RotationAngle = 90 Then
            IsHorizontal = True
        Else
            IsHorizontal = False
        End If

        ' Copies the definition into a new anonymous block, points the reference at it and
        ' gives it a GUID name. The edits below then change only this reference's geometry,
        ' not other references to the old definition.
        If acblkTblRcd.GetBlockReferenceIds(True, False).Count > 0 Then
            Dim tempDb As Database = acDoc.Database.Wblock(acblkTblRcd.ObjectId)            ' Get a temp copy the contents of the BTR             '  pass true param to add anonymous copy
            Dim br As ObjectId = acDoc.Database.Insert(String.Empty, tempDb, True)            ' Insert the temp copy cotents to the source and                    ' update the BR to point to the new copy
            Parentblkref.BlockTableRecord = br
            acblkTblRcd = acTrans.GetObject(br, OpenMode.ForWrite)
            acblkTblRcd.Name = System.Guid.NewGuid().ToString
            tempDb.Dispose()
        End If
        If acblkTblRcd.IsWriteEnabled = False Then acblkTblRcd.UpgradeOpen()
        ' Opened again through the reference, so the enumeration walks the copy whenever one
        ' was just made.
        Dim btrecord As BlockTableRecord = acTrans.GetObject(Parentblkref.BlockTableRecord, OpenMode.ForRead)
        Dim ete As BlockTableRecordEnumerator = btrecord.GetEnumerator()
        ' Entities of a definition live in block space, so rotating about the origin turns
        ' them about the reference's insertion point.
        Dim NewMatrix = Matrix3d.Rotation(RotationAngle * (Math.PI / 180), New Vector3d(0, 0, 1), New Point3d(0, 0, 0))
        While ete.MoveNext()
            Dim ent As Entity = acTrans.GetObject(ete.Current, OpenMode.ForWrite)
            If TypeOf ent Is BlockReference Then
                Dim br As BlockReference = ent
                ' The target spot is taken before RotateSubSystem runs. RotateSubSystem may
                ' re-centre the nested reference and move it, so the displacement is then
                ' measured from wherever it ends up.
                Dim pt As Point3d = br.Position.TransformBy(NewMatrix)
                RotateSubSystem(acTrans, br, RotationAngle, br.Position)
                Dim mat As Matrix3d = Matrix3d.Displacement(br.Position.GetVectorTo(pt))
                br.TransformBy(mat)
            ElseIf TypeOf ent Is AttributeDefinition Then
                Dim Attdef As AttributeDefinition = ent
                Attdef.TransformBy(NewMatrix)
                ' Attribute definitions are turned with the group, then reset to zero rotation
                ' so their text stays horizontal.
                Attdef.Rotation = 0
            ElseIf TypeOf ent Is DBText Then
                Dim acText As DBText = ent

                ' Blank texts are skipped entirely and are not even rotated with the geometry.
                If acText.TextString.Trim <> String.Empty Then
                    acText.TransformBy(NewMatrix)
                    Try
                        ' Extents are taken after the group rotation but before the text's own
                        ' rotation is changed. GetLocationAfterReset can then compare both
                        ' boxes to put the text back.
                        Dim PosDBText As Extents3d = ent.GeometricExtents
                        ' Item-id texts, identified by the IntName in their XData, are always
                        ' made horizontal.
                        If GetENVtextPropertyName(acText).ToString.ToUpperInvariant = "ITEMID" Then
                            acText.Rotation = 0
                        Else
                            ' Rounding to ten places absorbs the floating error TransformBy
                            ' leaves. Upside-down text (180°) becomes horizontal, and text at
                            ' 270° is turned to 90° so it reads bottom-to-top.
                            If Math.Round(acText.Rotation, 10) = Math.Round(Math.PI, 10) Then
                                acText.Rotation = 0
                            ElseIf (Math.Round(acText.Rotation, 10) = Math.Round(270 * (Math.PI / 180), 10)) Then
                                acText.Rotation = 90 * (Math.PI / 180)
                            End If
                        End If

                        acText.Position = GetLocationAfterReset(acText.Position, PosDBText, ent.GeometricExtents)

                    Catch ex As Exception

                    End Try

                End If
            ElseIf TypeOf ent Is MText Then
                ' Only MText tagged with "HyDrawConText" XData turns with the group; all other
                ' MText keeps its place in block space.
                If isConnectionText(ent) Then
                    ent.TransformBy(NewMatrix)
                End If
            Else
                ent.TransformBy(NewMatrix)
            End If
        End While
        ' Display texts sit outside the definition, so they need a pivot at the reference's
        ' insertion point in drawing space rather than the block-space origin.
        NewMatrix = Matrix3d.Rotation(RotationAngle * (Math.PI / 180), New Vector3d(0, 0, 1), Parentblkref.Position)
        Dim display As New RelocateDisplayPropertiesAfterRotation(IsHorizontal, NewMatrix, CenterPointOfSubSystem)
        display.RelocateDisplayProperties(DicText, acTrans, GroupedTxtDic)

        ' Orifice discs keep their insertion point as the pivot. Everything else is shifted so
        ' the new extents centre lands on the old one: for example, old (5,2) and new (7,1)
        ' give a move of (-2,1).
        If oSymbolProperty.ISOrificeDisc(Parentblkref) = False Then


            MaxPoint = Parentblkref.GeometryExtentsBestFit.MaxPoint
            minPoint = Parentblkref.GeometryExtentsBestFit.MinPoint
            Dim newCenterPointOfSubSystem = New Point3d(minPoint.X + (MaxPoint.X - minPoint.X) / 2, minPoint.Y + (MaxPoint.Y - minPoint.Y) / 2, 0)
            Parentblkref.TransformBy(Matrix3d.Displacement(newCenterPointOfSubSystem.GetVectorTo(CenterPointOfSubSystem)))
        End If
        RotateBalloonsForSubSystem(acDoc, Parentblkref)
    End Sub
    ''' <summary>
    ''' True whenever any XData is registered under "HyDrawConText"; its content is not
    ''' examined.
    ''' </summary>
    Private Function isConnectionText(oText As MText) As Boolean
        Dim rb As ResultBuffer = oText.GetXDataForApplication("HyDrawConText")
        If rb IsNot Nothing Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Scans the XData for binary chunks (type code 1004), converts the bytes to a string,
    ''' parses it as XML and returns the first IntName value. Chunks that fail to convert or
    ''' parse, or that have no IntName, are ignored. String.Empty is returned when no XData or
    ''' no usable chunk exists. Callers call ToString on the result.
    ''' </summary>
    Public Function GetENVtextPropertyName(oEnt As Entity) As Object
        Dim rb As ResultBuffer = oEnt.GetXDataForApplication(DisplayEnvTextAppName)
        If rb IsNot Nothing Then
            Dim rbArray As ResultBufferEnumerator = rb.GetEnumerator
            While rbArray.MoveNext
                Dim item = rbArray.Current
                Try

                    If item.TypeCode = 1004 Then
                        Dim xmlData = ByteArrayToStr(item.Value)
                        Dim str = XDocument.Parse(xmlData)
                        Return str.Descendants("IntName").ElementAtOrDefault(0).Value
                    End If
                Catch ex As Exception

                End Try

            End While

        End If
        Return String.Empty
    End Function
    ''' <summary>
    ''' Rotates a nested reference's definition contents while counter-rotating its port,
    ''' orifice and plain texts so they keep their orientation. Its own attributes are then
    ''' handled and the reference is re-centred on its original bounding-box centre. The
    ''' insertPT argument is not read.
    ''' </summary>
    Private Sub RotateSubSystem(acTrans As Transaction, blkRef As BlockReference, RotationAngle As Double, insertPT As Point3d)
        Dim btRec As BlockTableRecord = acTrans.GetObject(blkRef.BlockTableRecord, OpenMode.ForRead)
        Dim MaxPoint As Point3d = blkRef.GeometryExtentsBestFit.MaxPoint
        Dim minPoint As Point3d = blkRef.GeometryExtentsBestFit.MinPoint
        Dim CenterPointOfSubSystem = New Point3d(minPoint.X + (MaxPoint.X - minPoint.X) / 2, minPoint.Y + (MaxPoint.Y - minPoint.Y) / 2, 0)

        ' Same copy-on-write step as in MyRotateSubsystem: a shared definition is cloned to a
        ' GUID-named anonymous block before any of its entities are edited.
        If btRec.GetBlockReferenceIds(True, False).Count > 0 Then
            Dim tempDb As Database = acDoc.Database.Wblock(btRec.ObjectId)            ' Get a temp copy the contents of the BTR             '  pass true param to add anonymous copy
            Dim br As ObjectId = acDoc.Database.Insert(String.Empty, tempDb, True)            ' Insert the temp copy cotents to the source and                    ' update the BR to point to the new copy
            blkRef.BlockTableRecord = br
            btRec = acTrans.GetObject(br, OpenMode.ForWrite)
            btRec.Name = System.Guid.NewGuid().ToString
            tempDb.Dispose()

        End If
        If btRec.IsWriteEnabled = False Then btRec.UpgradeOpen()
        ' The angle is converted to radians here, so every later subtraction from a Rotation
        ' value is in radians.
        RotationAngle = RotationAngle * (Math.PI / 180)
        Dim RotationMatrix = Matrix3d.Rotation(RotationAngle, New Vector3d(0, 0, 1), New Point3d(0, 0, 0))
        Dim btEntEtor As BlockTableRecordEnumerator = btRec.GetEnumerator()
        While btEntEtor.MoveNext()
            Dim ent As Entity = acTrans.GetObject(btEntEtor.Current, OpenMode.ForWrite)
            ' Every entity is rotated first. The type checks below then undo or normalise the
            ' rotation for texts.
            ent.TransformBy(RotationMatrix)

            If TypeOf ent Is BlockReference Then
                Dim br As BlockReference = ent
                Dim oBtr As BlockTableRecord
                Dim strBtrName As String = ""
                ' A dynamic block reference carries an anonymous definition name, so the name
                ' of the dynamic definition is used for the Port/Orifice test.
                If br.IsDynamicBlock Then
                    'FILTERING OUT THE ATTRIBUTE DISPLAY PROPERTIES FOR TAG NOT AVAILABLE IN SUBSYMBOLS
                    oBtr = acTrans.GetObject(br.DynamicBlockTableRecord, OpenMode.ForRead)
                    strBtrName = oBtr.Name
                Else
                    strBtrName = br.Name
                End If
                ' Compared in lower case, so "Port", "PORT" and "orifice" all match.
                If strBtrName.ToLower.Equals("port") Or strBtrName.ToLower.Equals("orifice") Then
                    Dim attCol As AttributeCollection = br.AttributeCollection
                    For Each ObjId As ObjectId In attCol
                        If Not ObjId.IsErased Then
                            Dim oRef As AttributeReference = acTrans.GetObject(ObjId, OpenMode.ForWrite)
                            If oRef.TextString.Trim <> String.Empty Then
                                Try
                                    Dim PosDBText As Extents3d = oRef.GeometricExtents
                                    ' Rotating the reference also turned its attributes, so
                                    ' subtracting the same angle restores their previous
                                    ' angle. For example, 0 becomes π/2 after the rotation and
                                    ' goes back to 0 here.
                                    oRef.Rotation = oRef.Rotation - RotationAngle
                                    oRef.Position = GetLocationAfterReset(oRef.Position, PosDBText, oRef.GeometricExtents)
                                Catch ex As Exception
                                End Try
                            End If
                        End If
                    Next
                End If


            ElseIf TypeOf ent Is AttributeDefinition Then
                Dim ado As AttributeDefinition = ent
                ' Attribute definitions are set to zero rather than counter-rotated, unlike
                ' the texts below.
                ado.Rotation = 0
            ElseIf TypeOf ent Is DBText Then
                Dim acText As DBText = ent
                If acText.TextString.Trim <> String.Empty Then
                    Try
                        Dim PosDBText As Extents3d = ent.GeometricExtents
                        ' Plain texts get back exactly the rotation they had before this call;
                        ' they are not normalised to 0 or 90° as in MyRotateSubsystem.
                        acText.Rotation = acText.Rotation - RotationAngle
                        acText.Position = GetLocationAfterReset(acText.Position, PosDBText, ent.GeometricExtents)
                    Catch ex As Exception
                    End Try
                End If
            End If
        End While
        ' Attribute references belong to the reference, not the definition, so rotating the
        ' definition left them behind. They are turned separately about the insertion point.
        RotationMatrix = Matrix3d.Rotation(RotationAngle, New Vector3d(0, 0, 1), blkRef.Position)
        RelocateItemIDandAttrbRefSubSys(RotationMatrix, blkRef, acTrans)
        If oSymbolProperty.ISOrificeDisc(blkRef) = False Then


            MaxPoint = blkRef.GeometryExtentsBestFit.MaxPoint
            minPoint = blkRef.GeometryExtentsBestFit.MinPoint
            Dim newCenterPointOfSubSystem = New Point3d(minPoint.X + (MaxPoint.X - minPoint.X) / 2, minPoint.Y + (MaxPoint.Y - minPoint.Y) / 2, 0)
            blkRef.TransformBy(Matrix3d.Displacement(newCenterPointOfSubSystem.GetVectorTo(CenterPointOfSubSystem)))
        End If

    End Sub
    Public Function DoExtentsIntersect(extent1 As Extents3d, extent2 As Extents3d) As Boolean
        ' return true if one extent is to the right of the other extent
        If ((extent1.MinPoint.X > extent2.MaxPoint.X) OrElse (extent1.MaxPoint.X < extent2.MinPoint.X)) Then
            Return True
        End If

        ' return true if one extent is above the other extent
        If ((extent1.MinPoint.Y > extent2.MaxPoint.Y) OrElse (extent1.MaxPoint.Y < extent2.MinPoint.Y)) Then
            Return True
        End If

        Return False
    End Function
    ''' <summary>
    ''' Turns each attribute of the reference about the given pivot, then fixes its reading
    ''' angle and moves it back next to where it sat. Item and accessory tags are only levelled,
    ''' not repositioned. If any step throws, the attribute is left as transformed.
    ''' </summary>
    Public Sub RelocateItemIDandAttrbRefSubSys(RotationMatrix As Matrix3d, blkref As BlockReference, actrans As Transaction)
        Dim AttTextExt As Extents3d
        Dim newAttTextExt As Extents3d
        Dim AttColl As AttributeCollection = blkref.AttributeCollection
        Dim pt As Point3d = New Point3d
        For Each ObjId As ObjectId In AttColl
            If Not ObjId.IsErased Then
                Dim TagRef As AttributeReference = actrans.GetObject(ObjId, OpenMode.ForWrite)
                TagRef.TransformBy(RotationMatrix)
                Try
                    ' Bounds are taken after the turn but before the angle fix. The relocation
                    ' below then compares them with the bounds after the fix.
                    AttTextExt = MiscMethods.AttributeBounds(TagRef)
                    ' "ITEM#" is compared without regard to case, while "AccessoryID" and
                    ' "Solenoid" must appear with exact case anywhere in the tag.
                    If TagRef.Tag.ToUpperInvariant = "ITEM#" Or TagRef.Tag.Contains("AccessoryID") Then
                        TagRef.Rotation = 0
                    Else
                        If TagRef.Tag.Contains("Solenoid") Then
                            If DoExtentsIntersect(blkref.GeometryExtentsBestFit, AttTextExt) = True Then
                                TagRef.Rotation = 0
                            End If
                        End If
                        If Math.Round(TagRef.Rotation, 10) = Math.Round(180 * (Math.PI / 180), 10) Then
                            TagRef.Rotation = 0
                        ElseIf (Math.Round(TagRef.Rotation, 10) = Math.Round(270 * (Math.PI / 180), 10)) Then
                            TagRef.Rotation = 90 * (Math.PI / 180)
                        End If
                        ' MText attributes must be refreshed and realigned before their new
                        ' bounds are measured, or the bounds would still describe the old
                        ' layout.
                        If TagRef.IsMTextAttribute Then
                            TagRef.UpdateMTextAttribute()
                            TagRef.AdjustAlignment(acDoc.Database)
                        End If
                        newAttTextExt = MiscMethods.AttributeBounds(TagRef)
                        CommonFunction.AfterChangingRotationDegreeRelocateAttToOriginalPosition(TagRef.AlignmentPoint, AttTextExt, newAttTextExt, TagRef)
                    End If
                Catch ex As Exception

                End Try
            End If
        Next
    End Sub


    ''' <summary>
    ''' Rotates one symbol of a stack about the stack's centre, so all members turn as a single
    ''' unit. Its contents turn in block space with texts counter-rotated, and display texts are
    ''' relocated. The reference is then moved to where its insertion point lands under the
    ''' stack rotation. ItemIDPresent is filled in by DisplayTextRotation and passed on to the
    ''' relocation.
    ''' </summary>
    Public Sub MyRotateStackedSymbol(acTrans As Transaction, blkref As BlockReference, RotationAngle As Double, ByRef ItemIDPresent As Boolean)
        Dim acDoc As Autodesk.AutoCAD.ApplicationServices.Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim acblkTblRcd As BlockTableRecord
        acblkTblRcd = acTrans.GetObject(blkref.BlockTableRecord, OpenMode.ForWrite)
        Dim centerofSymbol As Point3d = CommonFunction.GetCenterPointOfBoundingBox(blkref.GeometryExtentsBestFit)

        Dim RotationVal = RotationAngle * (Math.PI / 180)

        ' Centre of StackMinPoint and StackMaxPoint. For example, with the stack centre at
        ' (0,0), a symbol at (10,0) rotated by 90 is sent to (0,10).
        Dim Deltapoint As Point3d = New Point3d((StackMinPoint.X + ((StackMaxPoint.X - StackMinPoint.X) / 2)), (StackMinPoint.Y + ((StackMaxPoint.Y - StackMinPoint.Y) / 2)), 0)
        Dim blockRotationMatrix = Matrix3d.Rotation(RotationVal, New Vector3d(0, 0, 1), Deltapoint)
        Dim deltaPointAftrBlkRotaion As Point3d = blkref.Position.TransformBy(blockRotationMatrix)

        Dim dictPrp As New Dictionary(Of ObjectId, Boolean)
        ' Collects the display texts before the definition is copied and may set
        ' ItemIDPresent.
        DisplayTextRotation(blkref, acTrans, dictPrp, ItemIDPresent)
        Dim txtPrp As New GroupProperties(dictPrp)
        Dim GrpDic As Dictionary(Of ObjectId, HashSet(Of ObjectId)) = txtPrp.GetGroupedDisplayProperties(acTrans)

        ' Here a copy is made only when more than one reference shares the definition.
        If acblkTblRcd.GetBlockReferenceIds(True, False).Count > 1 Then
            Dim tempDb As Database = acDoc.Database.Wblock(acblkTblRcd.ObjectId)            ' Get a temp copy the contents of the BTR             '  pass true param to add anonymous copy
            Dim br As ObjectId = acDoc.Database.Insert(String.Empty, tempDb, True)            ' Insert the temp copy cotents to the source and                    ' update the BR to point to the new copy
            blkref.BlockTableRecord = br
            acblkTblRcd = acTrans.GetObject(br, OpenMode.ForWrite)
            acblkTblRcd.Name = System.Guid.NewGuid().ToString
            tempDb.Dispose()

        End If
        Dim IsHorizontal As Boolean = False
        If RotationAngle = 90 Then
            IsHorizontal = True
        Else
            IsHorizontal = False
        End If

        ' Block-space origin as the pivot, so the contents turn about the symbol's own
        ' insertion point.
        Dim iblockrotation As Matrix3d = Matrix3d.Rotation(RotationVal, New Vector3d(0, 0, 1), New Point3d(0, 0, 0))

        Dim ete As BlockTableRecordEnumerator = acblkTblRcd.GetEnumerator()

        While ete.MoveNext()
            Dim ent As Entity = acTrans.GetObject(ete.Current, OpenMode.ForWrite)
            ent.TransformBy(iblockrotation)
            If TypeOf ent Is BlockReference Then
                Dim br As BlockReference = ent
                Dim oBtr As BlockTableRecord
                Dim strBtrName = ""
                If br.IsDynamicBlock Then
                    'FILTERING OUT THE ATTRIBUTE DISPLAY PROPERTIES FOR TAG NOT AVAILABLE IN SUBSYMBOLS
                    oBtr = acTrans.GetObject(br.DynamicBlockTableRecord, OpenMode.ForRead)
                    strBtrName = oBtr.Name
                Else
                    strBtrName = br.Name
                End If
                ' Exact, case-sensitive match: only "Port" has its attributes counter-rotated
                ' here; orifice symbols are not included.
                If strBtrName.Equals("Port") Then
                    Dim attCol As AttributeCollection = br.AttributeCollection
                    For Each ObjId As ObjectId In attCol
                        If Not ObjId.IsErased Then
                            Dim oRef As AttributeReference = acTrans.GetObject(ObjId, OpenMode.ForWrite)
                            If oRef.TextString.Trim <> String.Empty Then
                                Try
                                    Dim PosDBText As Extents3d = oRef.GeometricExtents
                                    oRef.Rotation = oRef.Rotation - RotationVal
                                    oRef.Position = GetLocationAfterReset(oRef.Position, PosDBText, oRef.GeometricExtents)
                                Catch ex As Exception

                                End Try
                            End If
                        End If
                    Next
                End If
            ElseIf TypeOf ent Is AttributeDefinition Then
                Dim atdef As AttributeDefinition = ent
                atdef.Rotation = 0
            ElseIf TypeOf ent Is DBText Then
                Dim acText As DBText = ent
                If acText.TextString.Trim <> String.Empty Then
                    Try
                        Dim PosDBText As Extents3d = ent.GeometricExtents
                        acText.Rotation = acText.Rotation - RotationVal
                        acText.Position = GetLocationAfterReset(acText.Position, PosDBText, ent.GeometricExtents)

                    Catch ex As Exception

                    End Try
                End If
            End If
        End While
        ' The display pivot uses the insertion point before the stack move below changes it.
        Dim Matx As Matrix3d = Matrix3d.Rotation(RotationVal, New Vector3d(0, 0, 1), blkref.Position)

        Dim display As New RelocateDisplayPropertiesAfterRotation(IsHorizontal, Matx, centerofSymbol)
        display.ItemIDPresent = ItemIDPresent

        display.RelocateDisplayProperties(dictPrp, acTrans, GrpDic)
        ' Orifice discs stay where they are. Other symbols are moved to the insertion point
        ' computed from the stack-centre rotation.
        If oSymbolProperty.ISOrificeDisc(blkref) = False Then

            blkref.TransformBy(Matrix3d.Displacement(blkref.Position.GetVectorTo(deltaPointAftrBlkRotaion)))
        End If
        UpdateFlipXData(blkref, acTrans, False, False, True)
    End Sub

#End Region


End Class
End Namespace

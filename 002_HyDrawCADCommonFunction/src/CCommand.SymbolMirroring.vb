Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports ObvaRia
Imports HyDrawCAD2024_Utility
Namespace Global.HyDrawCAD_CommonFunction

Partial Public Class CCommand

    ''' <summary>
    ''' Mirrors ParentBlkRef inside the caller's transaction. IsStack chooses the stacked-symbol
    ''' routine, but only for symbols that are not subsystems. Afterwards it refreshes balloons and
    ''' the terminator, flips any orifice disc, and puts a found design note back above the ITEM#
    ''' geometry.
    ''' </summary>
    Public Sub MirrorPartFunction(ByVal acTrans As Transaction, ByVal ParentBlkRef As BlockReference, ByVal FlipHorizontal As Boolean, ByVal IsStack As Boolean)
        ' Jumping references are left untouched, so none of the later steps run for them.
        If oSymbolProperty.IsHyDrawJumpingReference(ParentBlkRef) Then Exit Sub

        Dim oBlockReference As BlockReference = Nothing

        ' The flag and the ByRef note reference are both checked before the note is moved at the
        ' end.
        Dim isRefExist = GetDesignNote(acTrans, ParentBlkRef, oBlockReference)

        Dim oOrificedisc As BlockReference = GetOrificeDiskBlock(acDoc, acTrans, ParentBlkRef)

        Dim oMirrorMat As Matrix3d

        ' This matrix mirrors about the world-space centre line of the parent's extents, vertical
        ' or horizontal. Outside the subsystem branch it is the matrix later passed to
        ' NewOrificeFlip. Inside that branch it is replaced by the origin-axis mirror.
        If Not oOrificedisc Is Nothing Then

            Dim pt2 As Point3d
            Dim pt1 As Point3d
            pt2 = ParentBlkRef.GeometryExtentsBestFit.MaxPoint
            pt1 = ParentBlkRef.GeometryExtentsBestFit.MinPoint

            If FlipHorizontal = True Then
                Dim orificePt2 As New Point3d(pt1.X + (pt2.X - pt1.X) / 2, pt2.Y, 0)
                Dim orificePt1 As New Point3d(pt1.X + (pt2.X - pt1.X) / 2, pt1.Y, 0)
                Dim Orificeline As New Line3d(orificePt2, orificePt1)
                oMirrorMat = Matrix3d.Mirroring(New Line3d(orificePt2, orificePt1))
            Else
                Dim orificePt2 As New Point3d(pt1.X, pt1.Y + (pt2.Y - pt1.Y) / 2, 0)
                Dim orificePt1 As New Point3d(pt2.X, pt1.Y + (pt2.Y - pt1.Y) / 2, 0)
                oMirrorMat = Matrix3d.Mirroring(New Line3d(orificePt2, orificePt1))
            End If

        End If

        ' Subsystems are mirrored here entity by entity. Any other symbol falls through to
        ' MyMirrorSymbol or MyMirrorstackedSymbol.
        If oSymbolProperty.IsValidSubSystem(ParentBlkRef) = True Then

            Dim MinPt As Point3d
            Dim MaxPt As Point3d
            MinPt = ParentBlkRef.GeometryExtentsBestFit.MinPoint
            MaxPt = ParentBlkRef.GeometryExtentsBestFit.MaxPoint

            ' The centre is taken before any change so the reference can be shifted back onto it
            ' once the contents are mirrored.
            Dim oldCenterPt As Point3d = New Point3d(MinPt.X + (MaxPt.X - MinPt.X) / 2, MinPt.Y + (MaxPt.Y - MinPt.Y) / 2, 0)
            ParentBlkRef.UpgradeOpen()

            Dim acBlkTblRec As BlockTableRecord = acTrans.GetObject(ParentBlkRef.BlockTableRecord, OpenMode.ForWrite)

            ' The count includes this reference itself, so a subsystem's definition is always
            ' copied here. The copy is renamed to a new GUID, and only this reference is pointed
            ' at it, so other insertions keep the original. Compare MyMirrorSymbol, which copies
            ' non-subsystems only when more than one reference exists.
            If acBlkTblRec.GetBlockReferenceIds(True, False).Count > 0 Then
                Dim oBlockDb As Database = acDoc.Database.Wblock(acBlkTblRec.ObjectId)
                Dim newBlockDefRefId As ObjectId = acDoc.Database.Insert(String.Empty, oBlockDb, True)

                ParentBlkRef.BlockTableRecord = newBlockDefRefId
                acBlkTblRec = acTrans.GetObject(newBlockDefRefId, OpenMode.ForWrite)
                acBlkTblRec.Name = System.Guid.NewGuid.ToString
                oBlockDb.Dispose()
            End If

            Dim oBasePt As Point3d

            Dim oSymbolCenterPt As Point3d
            ' oBasePt is the bottom middle (horizontal flip) or left middle (vertical flip) of the
            ' world extents and is later passed to RelocateSolenoidIDS. oSymbolCenterPt lies on
            ' the mirror axis through the definition origin, so TranslateChildEntity reflects
            ' child positions across that axis.
            If FlipHorizontal = True Then

                oBasePt = New Point3d(MinPt.X + (MaxPt.X - MinPt.X) / 2, MinPt.Y, 0)
                oSymbolCenterPt = New Point3d(0, 1, 0)

                oMirrorMat = New Matrix3d
                Dim oBasePoint As New Point3d
                oMirrorMat = Matrix3d.Mirroring(New Line3d(oBasePoint, New Point3d(0, 1, 0)))
            Else

                oBasePt = New Point3d(MinPt.X, MinPt.Y + (MaxPt.Y - MinPt.Y) / 2, 0)
                oSymbolCenterPt = New Point3d(1, 0, 0)

                oMirrorMat = New Matrix3d
                Dim oBasePoint As New Point3d
                oMirrorMat = Matrix3d.Mirroring(New Line3d(oBasePoint, New Point3d(1, 0, 0)))
            End If

            Dim blk As BlockTableRecord = acTrans.GetObject(ParentBlkRef.BlockTableRecord, OpenMode.ForRead)
            Dim ents As BlockTableRecordEnumerator = blk.GetEnumerator

            ' Entities are opened ForWrite one by one while the definition itself stays ForRead.
            ' Nested blocks, attribute definitions and DBText each get their own handling. MText
            ' is skipped, and everything else is mirrored by oMirrorMat.
            While ents.MoveNext
                Dim acEnt As Entity
                acEnt = acTrans.GetObject(ents.Current, OpenMode.ForWrite)
                If TypeOf acEnt Is BlockReference Then

                    Dim acSubBLkREf As BlockReference = DirectCast(acEnt, BlockReference)

                    Dim movePoint As Point3d
                    ' The target position is computed from the child's position before
                    ' MyMirrorSymbol runs; that call may move the child while re-centring it.
                    movePoint = TranslateChildEntity(oSymbolCenterPt, FlipHorizontal, acSubBLkREf.Position)
                    Dim IsPump As Boolean = False
                    ' MyMirrorSymbol opens its own transaction nested in acTrans, mirrors the
                    ' child's definition, and sets IsPump through its ByRef argument.
                    MyMirrorSymbol(acSubBLkREf.ObjectId, FlipHorizontal, IsPump, True)

                    Dim oAttrCollection As AttributeCollection
                    oAttrCollection = acSubBLkREf.AttributeCollection
                    Dim oEntity_TextPosColl As New Dictionary(Of ObjectId, Point3d)
                    ' For pumps, attribute positions are captured after the child's own mirror but
                    ' before the displacement below, and then given to SetTextPosAfterFlip once
                    ' the move is done.
                    If IsPump = True Then oEntity_TextPosColl = GetTextPosBeforeFlip(oAttrCollection, acTrans)


                    Dim DispMat As Matrix3d
                    ' This is a pure translation from the child's current position to movePoint,
                    ' so the child's own orientation from MyMirrorSymbol is kept.
                    DispMat = Matrix3d.Displacement(acSubBLkREf.Position.GetVectorTo(movePoint))
                    acSubBLkREf.TransformBy(DispMat)

                    If IsPump = True Then
                        SetTextPosAfterFlip(oAttrCollection, oEntity_TextPosColl, acTrans)

                    End If

                ElseIf TypeOf acEnt Is AttributeDefinition Then
                    Dim acAttDef As AttributeDefinition
                    acAttDef = acEnt
                    TranslateItemidINBE(acAttDef, FlipHorizontal, oSymbolCenterPt)
                ElseIf TypeOf acEnt Is DBText Then
                    Dim acText As DBText = acEnt
                    ' Only DBText with a non-empty string is moved. After TranslateDBText, the
                    ' parent's block transform is applied to the position, and AdjustAlignment
                    ' recomputes the alignment-dependent placement.
                    If acText.TextString <> "" Then
                        TranslateDBText(acText, FlipHorizontal, oSymbolCenterPt)
                        acText.Position = acText.Position.TransformBy(ParentBlkRef.BlockTransform)
                        acText.AdjustAlignment(acDoc.Database)
                    End If
                ElseIf TypeOf acEnt Is MText Then
                    Continue While
                Else
                    acEnt.TransformBy(oMirrorMat)
                End If

            End While
            ParentBlkRef.DowngradeOpen()
            Dim newMaxPt As Point3d = ParentBlkRef.GeometryExtentsBestFit.MaxPoint
            Dim newMinPt As Point3d = ParentBlkRef.GeometryExtentsBestFit.MinPoint

            ' Example: old centre (10,5) and new centre (12,5) give a displacement of (-2,0), so
            ' mirroring does not visibly move the subsystem.
            Dim newCenterPt As Point3d = New Point3d(newMinPt.X + (newMaxPt.X - newMinPt.X) / 2, newMinPt.Y + (newMaxPt.Y - newMinPt.Y) / 2, 0)

            ParentBlkRef.UpgradeOpen()
            ParentBlkRef.Position = ParentBlkRef.Position.TransformBy(Matrix3d.Displacement(newCenterPt.GetVectorTo(oldCenterPt)))

            ' Regenerates the drawing after the subsystem has been mirrored and re-centred, before
            ' grid snapping.
            acDoc.Editor.Regen()
            Try
                ' Any exception from grid snapping is swallowed, so a failed snap leaves the
                ' re-centred position as it is.
                MoveToGrid(acTrans, ParentBlkRef)
            Catch ex As Exception

            End Try

            Dim oAttrCollection_1 As AttributeCollection
            oAttrCollection_1 = ParentBlkRef.AttributeCollection
            ' Uses the base point from the original extents, not the re-centred ones.
            RelocateSolenoidIDS(acTrans, oBasePt, FlipHorizontal, oAttrCollection_1)

        Else

            If IsStack = True Then
                MyMirrorstackedSymbol(ParentBlkRef.ObjectId, FlipHorizontal)
            Else
                MyMirrorSymbol(ParentBlkRef.ObjectId, FlipHorizontal, False, False)
            End If
        End If

        ' Balloon and terminator updates run for every path, subsystem or not.
        oSymbolProperty.ReLocateSymbolsBalloons(acTrans, ParentBlkRef)
        UpdateSymbolTerminater(acDoc, acTrans, ParentBlkRef)

        If Not oOrificedisc Is Nothing Then
            ' Runs after the parent is mirrored and re-centred.
            NewOrificeFlip(acTrans, oOrificedisc, oMirrorMat, FlipHorizontal)
        End If

        If isRefExist = True Then

            If Not oBlockReference Is Nothing Then
                Dim oParentblockref As BlockReference = ParentBlkRef

                ' Settings are only needed for DrawingUnit, so they are loaded on first use here
                ' and cached in the field.
                If ObjsettingsUtility Is Nothing Then
                    ObjsettingsUtility = CUtility.ReadData(acDoc)
                End If

                With ObjsettingsUtility

                    Dim oNewGeometryID As New ObjectId
                    Dim oTempGeometryPt As New Point3d
                    ' Fills oTempGeometryPt with the position of the ITEM# geometry in the
                    ' mirrored parent; the note is placed relative to it.
                    GetDesignNoteGeometryData(oNewGeometryID, oTempGeometryPt, "ITEM#", ParentBlkRef, acTrans)

                    Dim oNotePos As Point3d

                    ' The upward offset above the item point depends on DrawingUnit: the imperial
                    ' value for Imperial and the other value for any other unit.
                    If .DrawingUnit = Settings.EnumUnitType.Imperial Then
                        oNotePos = New Point3d(oTempGeometryPt.X, oTempGeometryPt.Y + 0.152, oTempGeometryPt.Z)
                    Else
                        oNotePos = New Point3d(oTempGeometryPt.X, oTempGeometryPt.Y + 3.4, oTempGeometryPt.Z)
                    End If

                    ' The note position is converted from world space into the parent's block
                    ' space by the inverse block transform before being assigned. Rotation is then
                    ' reset to 0 so the note stays upright whatever the flip did.
                    oNotePos = oNotePos.TransformBy(oParentblockref.BlockTransform.Inverse)

                    oBlockReference.Position = oNotePos
                    oBlockReference.Rotation = 0
                End With


            End If

        End If

    End Sub

    ''' <summary>
    ''' The block name sits in document UserData under ModifiedBlockName only while Regen runs. The
    ''' Finally block removes the key even when the regen throws, and other exceptions are
    ''' swallowed.
    ''' </summary>
    Private Sub RegenSingleEntity(ByVal blkrefName As String)
        Dim oDocUserData As Hashtable
        Try
            oDocUserData = acDoc.UserData
            ' Any existing key is removed first because Hashtable.Add throws on a duplicate key.
            If oDocUserData.ContainsKey("ModifiedBlockName") = True Then
                oDocUserData.Remove("ModifiedBlockName")
            End If
            'insert block name in the dictionary
            oDocUserData.Add("ModifiedBlockName", blkrefName)

            acDoc.Editor.Regen()

        Catch ex As Exception

        Finally
            acDoc.UserData.Remove("ModifiedBlockName")

        End Try

    End Sub

    ''' <summary>
    ''' Reflects insertpt across the vertical line X = BasePoint.X (horizontal flip) or the
    ''' horizontal line Y = BasePoint.Y (vertical flip); the other coordinate is kept and Z is set
    ''' to 0. With BasePoint (0,1,0), X = -3 gives XDist 3 and new X 3, while X = 2 gives new X -2.
    ''' With BasePoint (1,0,0), Y = 4 gives new Y -4.
    ''' </summary>
    Private Function TranslateChildEntity(ByVal BasePoint As Point3d, ByVal FlipHorizontal As Boolean, ByVal insertpt As Point3d) As Point3d
        If FlipHorizontal = True Then
            If insertpt.X < BasePoint.X Then
                Dim XDist As Double = Math.Abs((Math.Abs(BasePoint.X) - Math.Abs(insertpt.X)))
                Dim newPt As New Point3d(BasePoint.X + XDist, insertpt.Y, 0)
                Return newPt
            Else
                Dim XDist As Double = Math.Abs((Math.Abs(insertpt.X) - Math.Abs(BasePoint.X)))
                Dim newPt As New Point3d(BasePoint.X - XDist, insertpt.Y, 0)
                Return newPt
            End If
        Else
            If insertpt.Y > BasePoint.Y Then
                Dim YDist As Double = Math.Abs(Math.Abs(insertpt.Y) - Math.Abs(BasePoint.Y))
                Dim newPt As New Point3d(insertpt.X, BasePoint.Y - YDist, 0)
                Return newPt
            Else
                Dim YDist As Double = Math.Abs(Math.Abs(BasePoint.Y) - Math.Abs(insertpt.Y))
                Dim newPt As New Point3d(insertpt.X, BasePoint.Y + YDist, 0)
                Return newPt
            End If

        End If
    End Function

    ''' <summary>
    ''' Mirrors one symbol in its own transaction and document lock, committing on success and
    ''' aborting on any exception. Pumpsymbol is set to True for pumps but never reset to False, so
    ''' callers pass it in as False. With isSubsys True the symbol is a subsystem child and is not
    ''' snapped to the grid.
    ''' </summary>
    Public Sub MyMirrorSymbol(ByVal SymbolObjID As ObjectId, ByVal FlipHorizontal As Boolean, ByRef Pumpsymbol As Boolean, Optional ByVal isSubsys As Boolean = False)

        Dim acTrans As Transaction
        acTrans = acDoc.Database.TransactionManager.StartTransaction()
        Dim acDocLock As DocumentLock
        acDocLock = acDoc.LockDocument()
        Dim oEntMirrorMat As Matrix3d
        Try
            Dim acBlkRef As BlockReference = acTrans.GetObject(SymbolObjID, OpenMode.ForWrite)
            Dim acBlkTblRec As BlockTableRecord = acTrans.GetObject(acBlkRef.BlockTableRecord, OpenMode.ForWrite)
            Dim oMirrorMat As Matrix3d


            Dim pt2 As Point3d
            Dim pt1 As Point3d
            pt2 = acBlkRef.GeometryExtentsBestFit.MaxPoint
            pt1 = acBlkRef.GeometryExtentsBestFit.MinPoint

            Dim oldCenterPt As Point3d = New Point3d(pt1.X + (pt2.X - pt1.X) / 2, pt1.Y + (pt2.Y - pt1.Y) / 2, 0)
            Dim oBasePt As Point3d

            Dim oSymbolCenterPt As Point3d
            ' oMirrorMat mirrors about the definition's Y axis (horizontal flip) or X axis
            ' (vertical flip) through its origin. The world-extents centre and base point are kept
            ' for re-centring and solenoid IDs.
            If FlipHorizontal = True Then

                oBasePt = New Point3d(pt1.X + (pt2.X - pt1.X) / 2, pt1.Y, 0)
                oSymbolCenterPt = New Point3d(0, 1, 0)

                oMirrorMat = New Matrix3d
                Dim oBasePoint As New Point3d
                oMirrorMat = Matrix3d.Mirroring(New Line3d(oBasePoint, New Point3d(0, 1, 0)))
            Else

                oBasePt = New Point3d(pt1.X, pt1.Y + (pt2.Y - pt1.Y) / 2, 0)
                oSymbolCenterPt = New Point3d(1, 0, 0)

                oMirrorMat = New Matrix3d

                Dim oBasePoint As New Point3d
                oMirrorMat = Matrix3d.Mirroring(New Line3d(oBasePoint, New Point3d(1, 0, 0)))

            End If


            ' The definition is copied before editing so other references are not mirrored too. A
            ' subsystem is copied whenever any reference exists; other symbols only when more than
            ' one reference shares the definition. The copy gets a GUID name so it stays unique.
            If oSymbolProperty.IsValidSubSystem(acBlkRef) = True Then
                If acBlkTblRec.GetBlockReferenceIds(True, False).Count > 0 Then
                    Dim oBlockDb As Database = acDoc.Database.Wblock(acBlkTblRec.ObjectId)
                    Dim newBlockDefRefId As ObjectId = acDoc.Database.Insert(String.Empty, oBlockDb, True)

                    acBlkRef.BlockTableRecord = newBlockDefRefId
                    acBlkTblRec = acTrans.GetObject(newBlockDefRefId, OpenMode.ForWrite)
                    acBlkTblRec.Name = System.Guid.NewGuid.ToString
                    oBlockDb.Dispose()
                End If
            Else

                If acBlkTblRec.GetBlockReferenceIds(True, False).Count > 1 Then
                    Dim oBlockDb As Database = acDoc.Database.Wblock(acBlkTblRec.ObjectId)

                    Dim newBlockDefRefId As ObjectId = acDoc.Database.Insert(String.Empty, oBlockDb, True)

                    acBlkRef.BlockTableRecord = newBlockDefRefId
                    acBlkTblRec = acTrans.GetObject(newBlockDefRefId, OpenMode.ForWrite)
                    acBlkTblRec.Name = System.Guid.NewGuid.ToString
                    oBlockDb.Dispose()
                End If

            End If

            If oSymbolProperty.ISPump(acBlkRef) = True Then
                Pumpsymbol = True
            End If

            Dim ents As BlockTableRecordEnumerator = acBlkTblRec.GetEnumerator

            While ents.MoveNext
                Dim acEnt As Entity
                acEnt = acTrans.GetObject(ents.Current, OpenMode.ForWrite)

                ' For pumps, nested blocks are mirrored, and a rotation-arrow dynamic block
                ' (anonymous *U or a RotationArrow name) has its Rotation property swapped between
                ' LH (CCW) and RH (CW). The arrow's label then matches the mirrored direction.
                ' Other values are left as they are.
                If Pumpsymbol = True Then
                    If TypeOf acEnt Is BlockReference Then
                        Dim acBlkRefChildNote As BlockReference = acEnt
                        acEnt.TransformBy(oMirrorMat)

                        If acBlkRefChildNote.IsDynamicBlock = True And (acBlkRefChildNote.Name.StartsWith("*U") = True Or acBlkRefChildNote.Name.StartsWith("RotationArrow") = True) Then

                            Dim dBProps As DynamicBlockReferencePropertyCollection
                            ' Get the dynamic block's property
                            ' collection.
                            dBProps = acBlkRefChildNote.DynamicBlockReferencePropertyCollection
                            For Each dBProp As DynamicBlockReferenceProperty In dBProps
                                If dBProp.PropertyName.Equals("Rotation") = True Then
                                    If dBProp.Value = "LH (CCW)" Then
                                        dBProp.Value = "RH (CW)"
                                    ElseIf dBProp.Value = "RH (CW)" Then
                                        dBProp.Value = "LH (CCW)"
                                    End If
                                End If
                            Next
                        End If

                    ElseIf TypeOf acEnt Is AttributeDefinition Then

                    Else
                        acEnt.TransformBy(oMirrorMat)
                    End If
                Else

                    If TypeOf acEnt Is BlockReference Then
                        Dim acBlkRefChildNote As BlockReference = acEnt
                        ' Nested design-note blocks are left unmirrored so the note is not
                        ' reversed.
                        If acBlkRefChildNote.Name.Contains("HyDrawDesignNotes") = False Then
                            acEnt.TransformBy(oMirrorMat)
                        End If
                    ElseIf TypeOf acEnt Is AttributeDefinition Then

                    Else
                        acEnt.TransformBy(oMirrorMat)
                    End If
                End If

                Dim geomExt As Extents3d
                Dim newBasePoint As Point3d
                Dim newpoint2 As Point3d
                ' Builds a second mirror about the entity's own extents centre line. Mirroring a
                ' box about its centre line maps it onto itself, so applying this to already
                ' mirrored text removes the reversal while keeping it in its mirrored place.
                ' Entities without extents throw here, and the exception is swallowed.
                Try

                    geomExt = acEnt.GeometricExtents
                    If FlipHorizontal = True Then
                        newBasePoint = New Point3d(geomExt.MinPoint.X + (geomExt.MaxPoint.X - geomExt.MinPoint.X) / 2, geomExt.MinPoint.Y, 0)
                        newpoint2 = New Point3d(newBasePoint.X, geomExt.MaxPoint.Y, 0)
                    Else
                        newBasePoint = New Point3d(geomExt.MinPoint.X, geomExt.MinPoint.Y + (geomExt.MaxPoint.Y - geomExt.MinPoint.Y) / 2, 0)
                        newpoint2 = New Point3d(geomExt.MaxPoint.X, newBasePoint.Y, 0)
                    End If

                    oEntMirrorMat = Matrix3d.Mirroring(New Line3d(newBasePoint, newpoint2))

                Catch ex As Exception

                End Try


                If TypeOf acEnt Is BlockReference Then
                    Dim oChildBlkRef As BlockReference = acEnt
                    Dim blockname As String = ""
                    ' A dynamic block reference may point at an anonymous definition, so the
                    ' dynamic definition's name is used for the case-insensitive port/orifice
                    ' test.
                    If oChildBlkRef.IsDynamicBlock = True Then
                        Dim acBlkTblrec2 As BlockTableRecord

                        acBlkTblrec2 = acTrans.GetObject(oChildBlkRef.DynamicBlockTableRecord, OpenMode.ForRead)
                        blockname = acBlkTblrec2.Name

                    Else

                        blockname = oChildBlkRef.Name

                    End If

                    If blockname.ToLower.Equals("port") = True Or blockname.ToLower.Equals("orifice") = True Then

                        Dim oAttrCollection As Autodesk.AutoCAD.DatabaseServices.AttributeCollection
                        oAttrCollection = oChildBlkRef.AttributeCollection

                        ' Each non-empty attribute on a port or orifice is mirrored about the
                        ' child block's centre line. GetLocationAfterReset then derives a new
                        ' alignment point from its before and after extents.
                        For Each attRef As Object In oAttrCollection

                            Dim oAttId As ObjectId
                            oAttId = attRef

                            Dim attRefrnc As AttributeReference = acTrans.GetObject(oAttId, OpenMode.ForWrite)

                            If attRefrnc.TextString.Trim <> String.Empty Then

                                Try
                                    Dim geomExt1 As Extents3d

                                    geomExt1 = attRefrnc.GeometricExtents
                                    attRefrnc.TransformBy(oEntMirrorMat)
                                    Dim newAlignPt As Point3d = GetLocationAfterReset(attRefrnc.AlignmentPoint, geomExt1, attRefrnc.GeometricExtents)
                                    attRefrnc.AlignmentPoint = newAlignPt

                                Catch ex As Exception

                                End Try

                            End If
                        Next
                    End If
                ElseIf TypeOf acEnt Is AttributeDefinition Then

                    Dim acAttDef As AttributeDefinition
                    acAttDef = acEnt
                    TranslateItemidINBE(acAttDef, FlipHorizontal, oSymbolCenterPt)

                ElseIf TypeOf acEnt Is DBText Then
                    Dim acText As DBText
                    acText = acEnt

                    Dim newPoint As Point3d
                    If acText.TextString.Trim <> String.Empty Then
                        Try
                            Dim geomExt1 As Extents3d

                            geomExt1 = acText.GeometricExtents
                            acText.TransformBy(oEntMirrorMat)
                            ' DBText and MText follow the same pattern: record the extents, mirror
                            ' the entity about its own centre line, then reset the anchor point
                            ' from the old and new extents.
                            newPoint = GetLocationAfterReset(acText.Position, geomExt1, acText.GeometricExtents)
                            acText.Position = newPoint

                        Catch ex As Exception

                        End Try

                    End If
                ElseIf TypeOf acEnt Is MText Then
                    Dim acText As MText
                    acText = acEnt

                    Dim newPoint As Point3d
                    If acText.Text.Trim <> String.Empty Then
                        Try
                            Dim geomExt1 As Extents3d
                            ' MText extents come from GetMTextExtents both before and after the
                            ' transform rather than from GeometricExtents.
                            geomExt1 = GetMTextExtents(acText)
                            acText.TransformBy(oEntMirrorMat)
                            newPoint = GetLocationAfterReset(acText.Location, geomExt1, GetMTextExtents(acText))
                            acText.Location = newPoint

                        Catch ex As Exception

                        End Try

                    End If

                End If
            End While

            ' Other symbols are shifted so the new extents centre matches the old one. Orifice
            ' discs are not re-centred, and their insertion point becomes the base for solenoid
            ' IDs.
            If oSymbolProperty.ISOrificeDisc(SymbolObjID) = False Then

                pt2 = acBlkRef.GeometryExtentsBestFit.MaxPoint
                pt1 = acBlkRef.GeometryExtentsBestFit.MinPoint

                Dim newCenterPt As Point3d = New Point3d(pt1.X + (pt2.X - pt1.X) / 2, pt1.Y + (pt2.Y - pt1.Y) / 2, 0)
                acBlkRef.Position = acBlkRef.Position.TransformBy(Matrix3d.Displacement(newCenterPt.GetVectorTo(oldCenterPt)))
            Else
                oBasePt = acBlkRef.Position
            End If

            Try
                ' Subsystem children are not snapped here, because MirrorPartFunction snaps the
                ' whole subsystem after moving them. Any snap exception is swallowed.
                If isSubsys = False Then MoveToGrid(acTrans, acBlkRef)
            Catch ex As Exception

            End Try



            Dim oAttrCollection_1 As AttributeCollection
            oAttrCollection_1 = acBlkRef.AttributeCollection
            RelocateSolenoidIDS(acTrans, oBasePt, FlipHorizontal, oAttrCollection_1)

            acTrans.Commit()

        Catch ex As Exception
            ' Any failure rolls back every change this call made, including the definition copy,
            ' and is not passed on to the caller.
            acTrans.Abort()
        Finally
            acTrans.Dispose()
            acDocLock.Dispose()

        End Try

    End Sub

End Class
End Namespace

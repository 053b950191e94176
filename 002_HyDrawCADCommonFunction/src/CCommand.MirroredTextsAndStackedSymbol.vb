Imports System.Collections.Generic
Imports System.Windows.Forms
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime
Imports uStats
Imports Exception = System.Exception
Imports HydrawlicSymbolLib
Imports agn.gGlobal
Imports System.ComponentModel
Imports AttributeCollection = Autodesk.AutoCAD.DatabaseServices.AttributeCollection
Imports System.Linq
Imports CADHelper.CAD_Helper
Imports HydrawCAD_PropertyManager
Imports HyDrawSystem
Namespace Global.HyDrawCAD_CommonFunction


Partial Public Class CCommand

    ''' <summary>
    ''' Reflects an attribute definition's Position across a vertical line through basepoint.X
    ''' (horizontal flip) or a horizontal line through basepoint.Y (vertical flip), moving it
    ''' without mirroring it so the text stays readable; Z is always set to 0. With basepoint
    ''' (0,1,0) and a horizontal flip, a definition at X=3 takes the Else branch, gets a distance of
    ''' 3 and lands at X=-3.
    ''' </summary>
    Public Sub TranslateItemidINBE(ByVal attrdef As Autodesk.AutoCAD.DatabaseServices.AttributeDefinition, ByVal fliphorizontal As Boolean, ByVal basepoint As Point3d)
        Dim oldpos As Point3d = attrdef.Position
        Dim newpos As Point3d
        Dim oldXlen, oldYlen As Double
        Dim moveM As Matrix3d
        If fliphorizontal Then
            ' A point left of the axis moves the same distance to its right; the Else branch does
            ' the opposite, and a point exactly on the axis stays put.
            If oldpos.X < basepoint.X Then
                oldXlen = Math.Abs(Math.Abs(basepoint.X) - Math.Abs(oldpos.X))
                newpos = New Point3d(basepoint.X + oldXlen, oldpos.Y, 0)
                moveM = Matrix3d.Displacement(oldpos.GetVectorTo(newpos))
            Else
                oldXlen = Math.Abs(Math.Abs(oldpos.X) - Math.Abs(basepoint.X))
                newpos = New Point3d(basepoint.X - oldXlen, oldpos.Y, 0)
                moveM = Matrix3d.Displacement(oldpos.GetVectorTo(newpos))
            End If
        Else
            ' Vertical flip: a point above the axis moves the same distance below it. With
            ' basepoint Y=0, Y=2 becomes Y=-2.
            If oldpos.Y > basepoint.Y Then
                oldYlen = Math.Abs(Math.Abs(oldpos.Y) - Math.Abs(basepoint.Y))
                newpos = New Point3d(oldpos.X, basepoint.Y - oldYlen, 0)
                moveM = Matrix3d.Displacement(oldpos.GetVectorTo(newpos))
            Else
                oldYlen = Math.Abs(Math.Abs(basepoint.Y) - Math.Abs(oldpos.Y))
                newpos = New Point3d(oldpos.X, basepoint.Y + oldYlen, 0)
                moveM = Matrix3d.Displacement(oldpos.GetVectorTo(newpos))
            End If
        End If
        ' If setting the position throws, the definition stays where it was and nothing is
        ' reported.
        Try
            attrdef.Position = attrdef.Position.TransformBy(moveM)
        Catch
        End Try
    End Sub
    ''' <summary>
    ''' Applies the same reflection as TranslateItemidINBE to a DBText, but it reads and writes
    ''' AlignmentPoint instead of Position.
    ''' </summary>
    Public Sub TranslateDBText(ByVal attrdef As Autodesk.AutoCAD.DatabaseServices.DBText, ByVal fliphorizontal As Boolean, ByVal basepoint As Point3d)
        Dim oldpos As Point3d = attrdef.AlignmentPoint
        Dim newpos As Point3d
        Dim oldXlen, oldYlen As Double
        Dim moveM As Matrix3d
        If fliphorizontal Then
            If oldpos.X < basepoint.X Then
                oldXlen = Math.Abs(Math.Abs(basepoint.X) - Math.Abs(oldpos.X))
                newpos = New Point3d(basepoint.X + oldXlen, oldpos.Y, 0)
                moveM = Matrix3d.Displacement(oldpos.GetVectorTo(newpos))
            Else
                oldXlen = Math.Abs(Math.Abs(oldpos.X) - Math.Abs(basepoint.X))
                newpos = New Point3d(basepoint.X - oldXlen, oldpos.Y, 0)
                moveM = Matrix3d.Displacement(oldpos.GetVectorTo(newpos))
            End If
        Else
            If oldpos.Y > basepoint.Y Then
                oldYlen = Math.Abs(Math.Abs(oldpos.Y) - Math.Abs(basepoint.Y))
                newpos = New Point3d(oldpos.X, basepoint.Y - oldYlen, 0)
                moveM = Matrix3d.Displacement(oldpos.GetVectorTo(newpos))
            Else
                oldYlen = Math.Abs(Math.Abs(basepoint.Y) - Math.Abs(oldpos.Y))
                newpos = New Point3d(oldpos.X, basepoint.Y + oldYlen, 0)
                moveM = Matrix3d.Displacement(oldpos.GetVectorTo(newpos))
            End If
        End If
        Try
            attrdef.AlignmentPoint = attrdef.AlignmentPoint.TransformBy(moveM)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' For each live attribute reference on the inserted block, this finds the centre of its
    ''' bounds, reflects that centre across BasePoint, and shifts the whole attribute by the
    ''' difference. The attribute is translated, never mirrored, so it keeps its reading direction.
    ''' </summary>
    Private Function RelocateSolenoidIDS(ByVal acTrans As Autodesk.AutoCAD.DatabaseServices.Transaction, ByVal BasePoint As Point3d, ByVal FlipHorizontal As Boolean, ByVal oAttCol As AttributeCollection) As Point3d
        For Each id As ObjectId In oAttCol
            If id.IsErased = False Then
                Dim oAttRef As AttributeReference = acTrans.GetObject(id, OpenMode.ForWrite)
                ' Multiline attributes are refreshed and realigned first, so the bounds measured
                ' below match their current content.
                If oAttRef.IsMTextAttribute Then
                    oAttRef.UpdateMTextAttribute()
                    oAttRef.AdjustAlignment(acDoc.Database)
                End If
                Dim oExt As Extents3d = MiscMethods.AttributeBounds(oAttRef)
                Dim oMax As Point3d = oExt.MaxPoint
                Dim oMin As Point3d = oExt.MinPoint
                ' Bounds from (2,4) to (6,6) give a centre of (4,5). With BasePoint.X=10 and a
                ' horizontal flip, 4 < 10 gives a distance of 6, the new X is 16, and the
                ' attribute moves by (12,0).
                Dim oTextPosition As New Point3d(oMin.X + ((oMax.X - oMin.X) / 2), oMin.Y + (oMax.Y - oMin.Y) / 2, 0)
                Dim newpos As Point3d
                Dim oldXlen, oldYlen As Double
                Dim moveM As Matrix3d
                If FlipHorizontal Then
                    If oTextPosition.X < BasePoint.X Then
                        oldXlen = Math.Abs(BasePoint.X - oTextPosition.X)
                        newpos = New Point3d(BasePoint.X + oldXlen, oTextPosition.Y, 0)
                        moveM = Matrix3d.Displacement(oTextPosition.GetVectorTo(newpos))
                    Else
                        oldXlen = Math.Abs(oTextPosition.X - BasePoint.X)
                        newpos = New Point3d(BasePoint.X - oldXlen, oTextPosition.Y, 0)
                        moveM = Matrix3d.Displacement(oTextPosition.GetVectorTo(newpos))
                    End If
                Else
                    If oTextPosition.Y > BasePoint.Y Then
                        oldYlen = Math.Abs(oTextPosition.Y - BasePoint.Y)
                        newpos = New Point3d(oTextPosition.X, BasePoint.Y - oldYlen, 0)
                        moveM = Matrix3d.Displacement(oTextPosition.GetVectorTo(newpos))
                    Else
                        oldYlen = Math.Abs(BasePoint.Y - oTextPosition.Y)
                        newpos = New Point3d(oTextPosition.X, BasePoint.Y + oldYlen, 0)
                        moveM = Matrix3d.Displacement(oTextPosition.GetVectorTo(newpos))
                    End If
                End If
                ' A pure displacement. AdjustAlignment then recomputes the attribute's alignment
                ' for its new place.
                oAttRef.TransformBy(moveM)
                oAttRef.AdjustAlignment(acDoc.Database)
            End If
        Next
    End Function

    ''' <summary>
    ''' Captures the AlignmentPoint of every live, non-empty attribute, keyed by ObjectId, for
    ''' SetTextPosAfterFlip to restore. Ids already in the dictionary are skipped. If an exception
    ''' occurs, the entries gathered so far are returned.
    ''' </summary>
    Private Function GetTextPosBeforeFlip(ByVal oAttCol As AttributeCollection, ByVal acTrans As Transaction) As Dictionary(Of Autodesk.AutoCAD.DatabaseServices.ObjectId, Point3d)
        Dim oTextPos As New Dictionary(Of Autodesk.AutoCAD.DatabaseServices.ObjectId, Point3d)
        Try
            For Each id As ObjectId In oAttCol
                If id.IsErased = False Then
                    Dim oAttRef As AttributeReference = acTrans.GetObject(id, OpenMode.ForWrite)
                    If Not oAttRef.TextString = "" Then
                        If Not oTextPos.ContainsKey(oAttRef.ObjectId) Then oTextPos.Add(oAttRef.ObjectId, oAttRef.AlignmentPoint)
                    End If
                End If
            Next
        Catch ex As Exception

        End Try
        Return oTextPos
    End Function
    ''' <summary>
    ''' Puts back the alignment points saved by GetTextPosBeforeFlip. Attributes that are now empty
    ''' or were never recorded are left alone, and an exception stops the loop, leaving later
    ''' attributes unchanged.
    ''' </summary>
    Private Sub SetTextPosAfterFlip(ByVal oAttCol As AttributeCollection, ByVal PosDict As Dictionary(Of Autodesk.AutoCAD.DatabaseServices.ObjectId, Point3d), ByVal acTrans As Transaction)
        Try
            For Each id As ObjectId In oAttCol
                If id.IsErased = False Then
                    Dim oAttRef As AttributeReference = acTrans.GetObject(id, OpenMode.ForRead)
                    If Not oAttRef.TextString = "" Then
                        If PosDict.ContainsKey(oAttRef.ObjectId) Then
                            oAttRef.UpgradeOpen()
                            oAttRef.AlignmentPoint = PosDict.Item(oAttRef.ObjectId)
                            oAttRef.DowngradeOpen()
                        End If
                    End If
                End If
            Next
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Runs as one transaction under a document lock: it copies the block definition if it is
    ''' shared, mirrors the definition's contents about the block's local axis, re-flips text so it
    ''' stays readable, and moves the insertion point to its mirror image about the stack midline.
    ''' Any exception aborts every change. The transaction and the lock are always disposed.
    ''' </summary>
    Private Sub MyMirrorstackedSymbol(ByVal SymbolObjID As ObjectId, ByVal FlipHorizontal As Boolean)
        Dim textMirrorMatrix As Matrix3d
        Dim acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction
        Dim oDwgLock As DocumentLock = acDoc.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
        Try
            Dim acBlkRef As BlockReference = acTrans.GetObject(SymbolObjID, OpenMode.ForWrite)

            Dim acBlkTblRec As BlockTableRecord = acTrans.GetObject(acBlkRef.BlockTableRecord, OpenMode.ForWrite)
            Dim oldMatrix As Matrix3d
            Dim MaxPoint, MinPoint As Point3d
            MaxPoint = acBlkRef.GeometryExtentsBestFit.MaxPoint
            MinPoint = acBlkRef.GeometryExtentsBestFit.MinPoint
            Dim oMirrorMa As Matrix3d
            ' With StackMinPoint (10,0) and StackMaxPoint (30,8), the midpoints are X=20 and Y=4.
            ' A horizontal flip then mirrors about the line x=20.
            Dim oSymboleMidY As Double = (StackMaxPoint.Y + StackMinPoint.Y) / 2
            Dim oSymboleMidX As Double = (StackMaxPoint.X + StackMinPoint.X) / 2
            If FlipHorizontal Then
                oMirrorMa = Matrix3d.Mirroring(New Line3d(New Point3d(oSymboleMidX, StackMaxPoint.Y, 0), New Point3d(oSymboleMidX, StackMinPoint.Y, 0)))
            Else
                oMirrorMa = Matrix3d.Mirroring(New Line3d(New Point3d(StackMinPoint.X, oSymboleMidY, 0), New Point3d(StackMaxPoint.X, oSymboleMidY, 0)))
            End If
            Dim UpdatedinsertPt As Point3d

            ' Taken from the position before anything moves. In the example, a reference at (12,3)
            ' maps to (28,3). It is applied near the end, after the definition has been edited.
            UpdatedinsertPt = acBlkRef.Position.TransformBy(oMirrorMa)

            Dim basePoint As Point3d
            Dim mirrorStartPt As Point3d
            Dim newbasePoint As Point3d
            Dim InsPt As Point3d
            If FlipHorizontal Then
                ' Stack point used later by RelocateSolenoidIDS for the world-space attribute
                ' references: bottom centre (20,0) for a horizontal flip in the example, or left
                ' middle for a vertical flip.
                basePoint = New Point3d(StackMinPoint.X + (StackMaxPoint.X - StackMinPoint.X) / 2, StackMinPoint.Y, 0)
                ' In block coordinates the mirror axis passes through the origin, the block's base
                ' point: x→-x here, y→-y below. For an unscaled, unrotated reference, mirroring
                ' the contents this way and then moving the insertion point gives the same result
                ' as reflecting the whole symbol about the stack midline. InsPt puts attribute
                ' definitions on that same local axis.
                InsPt = New Point3d(0, 1, 0)
                oldMatrix = Matrix3d.Mirroring(New Line3d(New Point3d(), New Point3d(0, 1, 0)))
            Else
                basePoint = New Point3d(StackMinPoint.X, StackMinPoint.Y + (StackMaxPoint.Y - StackMinPoint.Y) / 2, 0)
                InsPt = New Point3d(1, 0, 0)
                oldMatrix = Matrix3d.Mirroring(New Line3d(New Point3d(), New Point3d(1, 0, 0)))
            End If


            ' Mirroring edits the definition, which would change every reference that uses it. So
            ' a shared definition is first written out with Wblock, inserted back as a new record,
            ' and renamed with a GUID. For valid subsystems the copy is made whenever any
            ' reference exists; for other symbols, only when more than one does.
            If oSymbolProperty.IsValidSubSystem(acBlkRef) Then
                If acBlkTblRec.GetBlockReferenceIds(True, False).Count > 0 Then 'We need to make the definition unique
                    Dim newBlockDef As Database = acDoc.Database.Wblock(acBlkTblRec.ObjectId)
                    Dim newBlockId As ObjectId = acDoc.Database.Insert(String.Empty, newBlockDef, True)
                    acBlkRef.BlockTableRecord = newBlockId
                    acBlkTblRec = acTrans.GetObject(newBlockId, OpenMode.ForWrite)

                    acBlkTblRec.Name = System.Guid.NewGuid.ToString()
                    ' The temporary database from Wblock is disposed once its contents have been
                    ' inserted.
                    newBlockDef.Dispose()
                End If
            Else
                If acBlkTblRec.GetBlockReferenceIds(True, False).Count > 1 Then 'We need to make the definition unique
                    Dim newBlockDef As Database = acDoc.Database.Wblock(acBlkTblRec.ObjectId)
                    Dim newBlockId As ObjectId = acDoc.Database.Insert(String.Empty, newBlockDef, True)
                    acBlkRef.BlockTableRecord = newBlockId
                    acBlkTblRec = acTrans.GetObject(newBlockId, OpenMode.ForWrite)

                    acBlkTblRec.Name = System.Guid.NewGuid.ToString()
                    newBlockDef.Dispose()
                End If
            End If

            ' For pumps, nested dynamic blocks named *U… or RotationArrow… also have their
            ' Rotation property swapped between the LH (CCW) and RH (CW) values, so the stated
            ' direction matches the mirrored arrow. In both branches attribute definitions are not
            ' mirrored; they are translated further down instead.
            Dim pISPump As Boolean = False
            If oSymbolProperty.ISPump(acBlkRef) Then
                pISPump = True
            End If
            For Each objID As ObjectId In acBlkTblRec
                Dim acEntity As Entity = acTrans.GetObject(objID, OpenMode.ForWrite)
                If pISPump Then
                    If TypeOf acEntity Is BlockReference Then
                        Dim mBlkRef As BlockReference = CType(acEntity, BlockReference)

                        acEntity.TransformBy(oldMatrix)

                        If mBlkRef.IsDynamicBlock And (mBlkRef.Name.StartsWith("*U") Or mBlkRef.Name.StartsWith("RotationArrow")) Then 'Name starts with *U if dynamic
                            Dim dynProps As DynamicBlockReferencePropertyCollection = mBlkRef.DynamicBlockReferencePropertyCollection
                            For Each prop As DynamicBlockReferenceProperty In dynProps
                                If prop.PropertyName.Equals("Rotation") Then
                                    If prop.Value = "LH (CCW)" Then
                                        prop.Value = "RH (CW)"
                                    ElseIf prop.Value = "RH (CW)" Then
                                        prop.Value = "LH (CCW)"
                                    End If
                                End If
                            Next
                        End If
                    ElseIf TypeOf acEntity Is AttributeDefinition Then
                        'Nothing
                    Else
                        acEntity.TransformBy(oldMatrix)
                    End If
                Else
                    If TypeOf acEntity Is BlockReference Then


                        Dim mBlkRef As BlockReference = CType(acEntity, BlockReference)
                        If mBlkRef.Name.Contains("HyDrawDesignNotes") Then 'do not mirror design notes symbols
                        Else
                            acEntity.TransformBy(oldMatrix)
                        End If

                    ElseIf TypeOf acEntity Is AttributeDefinition Then
                        'Nothing
                    Else
                        acEntity.TransformBy(oldMatrix)
                    End If
                End If

                ' Builds a mirror line through the centre of the entity's own extents, so a second
                ' mirroring flips the text back in place. Extents (2,1)-(6,3) with a horizontal
                ' flip give the line x=4. If the extents cannot be read, the matrix from the
                ' previous entity stays in use.
                Try
                    Dim geomext1 As Extents3d = acEntity.GeometricExtents
                    If FlipHorizontal Then
                        mirrorStartPt = New Point3d(geomext1.MinPoint.X + ((geomext1.MaxPoint.X - geomext1.MinPoint.X) / 2), geomext1.MinPoint.Y, 0)
                        newbasePoint = New Point3d(mirrorStartPt.X, geomext1.MaxPoint.Y, 0)
                    Else
                        mirrorStartPt = New Point3d(geomext1.MinPoint.X, geomext1.MinPoint.Y + ((geomext1.MaxPoint.Y - geomext1.MinPoint.Y) / 2), 0)
                        newbasePoint = New Point3d(geomext1.MaxPoint.X, mirrorStartPt.Y, 0)
                    End If

                    textMirrorMatrix = Matrix3d.Mirroring(New Line3d(mirrorStartPt, newbasePoint))
                Catch ex As Exception

                End Try

                If TypeOf acEntity Is BlockReference Then


                    Dim AtrBlk As BlockReference = CType(acEntity, BlockReference)
                    Dim blkRecName As String = ""

                    ' A dynamic reference carries an anonymous name, so its dynamic block record's
                    ' name is used to recognise "Port".
                    If AtrBlk.IsDynamicBlock Then
                        Dim blockTable As BlockTableRecord = acTrans.GetObject(AtrBlk.DynamicBlockTableRecord, OpenMode.ForRead)
                        blkRecName = blockTable.Name
                    Else
                        blkRecName = AtrBlk.Name
                    End If

                    ' Each non-blank port label was carried through the mirror with its block and
                    ' is now mirrored back about the port's centre. GetLocationAfterReset then
                    ' computes the alignment point from the old and new text extents.
                    If blkRecName.Equals("Port") Then
                        Dim AttCol As AttributeCollection = AtrBlk.AttributeCollection
                        For Each AttributeId As ObjectId In AttCol
                            Dim acAttRef As AttributeReference = acTrans.GetObject(AttributeId, OpenMode.ForWrite)
                            If Not acAttRef.TextString.Trim = String.Empty Then
                                Try
                                    Dim textExt As Extents3d = acAttRef.GeometricExtents
                                    acAttRef.TransformBy(textMirrorMatrix)

                                    Dim newPosAfterReset As Point3d = GetLocationAfterReset(acAttRef.AlignmentPoint, textExt, acAttRef.GeometricExtents)
                                    acAttRef.AlignmentPoint = newPosAfterReset
                                Catch ex As Exception

                                End Try
                            End If
                        Next
                    End If


                ElseIf TypeOf acEntity Is AttributeDefinition Then
                    ' Attribute definitions are moved across the local axis through InsPt (x=0 or
                    ' y=0) without being mirrored, so prompts and defaults stay readable.
                    Dim attrdef As AttributeDefinition = acEntity
                    TranslateItemidINBE(attrdef, FlipHorizontal, InsPt)
                ElseIf TypeOf acEntity Is DBText Then
                    ' Single-line text was already mirrored by oldMatrix. It is mirrored back
                    ' about its own extents, and its Position is recomputed from its extents
                    ' before and after that step.
                    Dim acDBText As DBText = acEntity
                    If Not acDBText.TextString.Trim = String.Empty Then
                        Try
                            Dim textExt As Extents3d = acDBText.GeometricExtents
                            acDBText.TransformBy(textMirrorMatrix)
                            acDBText.Position = GetLocationAfterReset(acDBText.Position, textExt, acDBText.GeometricExtents)
                        Catch ex As Exception

                        End Try
                    End If
                End If
            Next

            ' An orifice disc keeps its insertion point, and its attributes are reflected about
            ' that point. Any other symbol moves to its mirrored insertion point: in the example
            ' (12,3) becomes (28,3), a displacement of (16,0).
            If oSymbolProperty.ISOrificeDisc(SymbolObjID) = False Then
                acBlkRef.Position = acBlkRef.Position.TransformBy(Matrix3d.Displacement(acBlkRef.Position.GetVectorTo(UpdatedinsertPt)))
            Else
                basePoint = acBlkRef.Position
            End If
            Try
                ' The grid snap runs before the attributes are relocated. If it fails, the symbol
                ' stays at its unsnapped position.
                MoveToGrid(acTrans, acBlkRef)
            Catch ex As Exception

            End Try

            Dim oAttCol As AttributeCollection = acBlkRef.AttributeCollection

            ' Attribute references on the outer reference sit in world space and are untouched by
            ' the edits to the definition, so they are moved separately about basePoint. The
            ' returned value is not used.
            RelocateSolenoidIDS(acTrans, basePoint, FlipHorizontal, oAttCol)

            ' Records the flip just applied in the symbol's XData: the second argument for
            ' horizontal, the third for vertical.
            If FlipHorizontal Then
                UpdateFlipXData(acBlkRef, acTrans, True, False, False)
            Else
                UpdateFlipXData(acBlkRef, acTrans, False, True, False)
            End If

            ' Commits only after every step above. An exception at any earlier point aborts
            ' everything, including the definition copy.
            acTrans.Commit()

        Catch ex As Exception
            acTrans.Abort()

        Finally
            acTrans.Dispose()
            oDwgLock.Dispose()
        End Try

    End Sub

End Class
End Namespace

Imports System.Collections.Generic
Imports System.Linq
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports System.Math
Imports Autodesk.AutoCAD.ApplicationServices
Namespace Global.HyDrawCAD_CommonFunction

Partial Public Class CCommand

#Region "MirrorSymbol"
    ''' <summary>
    ''' Mirrors one block reference in place in these steps: capture attribute state and the
    ''' original extents, give the reference a private definition when needed, and reflect the
    ''' definition contents about the definition origin. It then re-mirrors text so it stays
    ''' readable, moves the reference back so its extents centre is unchanged, and records the flip
    ''' in XData. Any exception aborts the transaction, so either all of this is committed or none
    ''' of it is.
    ''' </summary>
    Public Sub MirrorSymbol(ByVal SymbolsObjID As ObjectId, ByVal FlipHorizontal As Boolean)

        acDoc = Application.DocumentManager.MdiActiveDocument
        Dim acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction
        ' The lock is held for the whole edit and released in Finally along with the transaction.
        Dim acDocLock As DocumentLock = acDoc.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
        Try
            Dim blkRef As BlockReference = acTrans.GetObject(SymbolsObjID, OpenMode.ForWrite)
            Dim blkBaseTable As BlockTableRecord = acTrans.GetObject(blkRef.BlockTableRecord, OpenMode.ForRead)
            ''Store Attribute Info
            Dim attCol As AttributeCollection = blkRef.AttributeCollection
            ' Keyed by attribute tag. If two attributes share a tag, the later one replaces the
            ' earlier entry.
            Dim AttFlip As New Dictionary(Of String, Boolean)
            Dim AttPosition As New Dictionary(Of String, Point3d)
            Dim idAtt As ObjectId
            Dim ent As Entity
            Dim attRef As AttributeReference
            For Each idAtt In attCol
                ent = CType(acTrans.GetObject(idAtt, OpenMode.ForRead), Entity)
                If TypeOf ent Is AttributeReference Then
                    attRef = ent
                    AttPosition(attRef.Tag) = attRef.Position
                    ' This per-tag flag from AttRefPosIn is taken before any geometry changes, and
                    ' it is what RelocateSolenoidIDS later receives.
                    If AttRefPosIn(blkRef, attRef.Position) Then
                        AttFlip(attRef.Tag) = True
                    Else
                        AttFlip(attRef.Tag) = False
                    End If
                End If
            Next
            '找到原始Block Boundingbox Center
            Dim MaxPoint As Point3d = blkRef.GeometryExtentsBestFit.MaxPoint
            ' Extents are read before the definition is touched, and this centre is the target the
            ' reference is moved back to at the end. Example: Min (2,4) and Max (10,8) give centre
            ' (6,6).
            Dim MinPoint As Point3d = blkRef.GeometryExtentsBestFit.MinPoint
            Dim BlockBoundingBoxCenter As Point3d
            BlockBoundingBoxCenter = New Point3d(MinPoint.X + (MaxPoint.X - MinPoint.X) / 2,
                                                 MinPoint.Y + (MaxPoint.Y - MinPoint.Y) / 2,
                                                 0)
            ' Point handed to RelocateSolenoidIDS. With the extents above, a horizontal flip gives
            ' (6,8), the top middle, and a vertical flip gives (2,6), the left middle.
            Dim pMirror As Point3d
            If FlipHorizontal Then
                '水平
                pMirror = New Point3d(MinPoint.X + (MaxPoint.X - MinPoint.X) / 2, MaxPoint.Y, 0)
            Else
                '垂直
                pMirror = New Point3d(MinPoint.X, MinPoint.Y + (MaxPoint.Y - MinPoint.Y) / 2, 0)
            End If
            ''Handle Xref, only SubSytem can use that
            If oSymbolProperty.IsValidSubSystem(blkRef) Then
                ' For a subsystem a private copy is made whenever the definition has any reference
                ' at all, and the reference being mirrored is one of them.
                If blkBaseTable.GetBlockReferenceIds(True, False).Count > 0 Then
                    ' The definition is written to a temporary database and inserted back as a new
                    ' definition. The reference is repointed to it, and the copy gets a GUID name
                    ' so it cannot clash with an existing block name. The temporary database is
                    ' disposed once inserted.
                    Dim db As Database = acDoc.Database.Wblock(blkBaseTable.ObjectId)
                    Dim NewDefID As ObjectId = acDoc.Database.Insert(String.Empty, db, True)
                    blkRef.BlockTableRecord = NewDefID
                    blkBaseTable = acTrans.GetObject(NewDefID, OpenMode.ForWrite)
                    blkBaseTable.Name = Guid.NewGuid.ToString
                    db.Dispose()
                End If
            Else
                ' Normal symbols are copied only when another reference shares the definition; a
                ' definition used by this reference alone is edited directly.
                If blkBaseTable.GetBlockReferenceIds(True, False).Count > 1 Then
                    ''Normal symbol only be remained in one block
                    Dim db As Database = acDoc.Database.Wblock(blkBaseTable.ObjectId)
                    Dim NewDefID As ObjectId = acDoc.Database.Insert(String.Empty, db, True)
                    blkRef.BlockTableRecord = NewDefID
                    blkBaseTable = acTrans.GetObject(NewDefID, OpenMode.ForWrite)
                    blkBaseTable.Name = Guid.NewGuid.ToString
                    db.Dispose()
                End If
            End If
            ' Both branches leave blkBaseTable open for edit, whether it is the original
            ' definition or the copy.
            If blkBaseTable.IsWriteEnabled = False Then blkBaseTable.UpgradeOpen()
            Dim ObjMatrix3d As Matrix3d
            If FlipHorizontal Then
                ' Reflects across the definition's own Y axis, so a point (x, y) becomes (-x, y);
                ' the vertical case uses the X axis and gives (x, -y). Because the line passes
                ' through the definition origin, the insertion point stays put while the geometry
                ' moves, and the displacement after the loop corrects that.
                ObjMatrix3d = Matrix3d.Mirroring(New Line3d(New Point3d(0, 0, 0), New Point3d(0, 1, 0)))
            Else
                ObjMatrix3d = Matrix3d.Mirroring(New Line3d(New Point3d(0, 0, 0), New Point3d(1, 0, 0)))
            End If
            ''Oops, HyDrawDesignNotes has unusual Previrequisite
            For Each idOBJ In blkBaseTable
                ' Every entity in the definition is edited in place, so every reference to this
                ' definition shows the change. That is why the sharing check above must run first.
                Dim acObj As Entity = acTrans.GetObject(idOBJ, OpenMode.ForWrite)
                If Not TypeOf acObj Is AttributeDefinition Then
                    If TypeOf acObj Is BlockReference Then
                        Dim NewBlkRef = CType(acObj, BlockReference)
                        ''Do Not need to mirror HyDrawDesignNote, cause I have Event handler to update its angle and block orientation
                        If Not NewBlkRef.Name.Contains("HyDrawDesignNotes") Then
                            acObj.TransformBy(ObjMatrix3d)
                        End If
                    Else
                        acObj.TransformBy(ObjMatrix3d)
                    End If
                    '-------------------------
                    Dim LineEndPoint As Point3d
                    ' Extents are taken after the entity was mirrored, so the local mirror line
                    ' built below lies on the mirrored entity. If GeometricExtents throws, the
                    ' entity keeps only the definition mirror and the loop moves on.
                    Dim Extents3d As Extents3d = New Extents3d
                    Try
                        Extents3d = acObj.GeometricExtents
                    Catch ex As Exception
                        Continue For
                    End Try
                    Dim LineBoundingBoxCenter As Point3d
                    ' The local line runs through the middle of the entity's extents: vertical for
                    ' a horizontal flip, horizontal for a vertical one. Example: text spanning X 1
                    ' to 5 and Y 0 to 2 gives the line x = 3, which maps x to 6 - x, so the text
                    ' reads forward again within the same box.
                    If FlipHorizontal Then
                        LineBoundingBoxCenter = New Point3d(Extents3d.MinPoint.X + (Extents3d.MaxPoint.X - Extents3d.MinPoint.X) / 2,
                                                Extents3d.MinPoint.Y, 0)
                        LineEndPoint = New Point3d(LineBoundingBoxCenter.X, Extents3d.MaxPoint.Y, 0)
                    Else
                        LineBoundingBoxCenter = New Point3d(Extents3d.MinPoint.X,
                                                            Extents3d.MinPoint.Y + (Extents3d.MaxPoint.Y - Extents3d.MinPoint.Y) / 2,
                                                            0)
                        LineEndPoint = New Point3d(Extents3d.MaxPoint.X, LineBoundingBoxCenter.Y, 0)
                    End If
                    Dim IsUpsideDown As Boolean = False
                    Dim MirrorMatrix3da As Matrix3d = Matrix3d.Mirroring(New Line3d(LineBoundingBoxCenter, LineEndPoint))
                    ''Relocate attributes in block
                    If TypeOf acObj Is BlockReference Then
                        Dim BlkRef2 As BlockReference = acObj
                        ' Nested references whose block name starts with "*U" take the
                        ' IsUpsideDown path, which also processes blank attributes. For other
                        ' names, blank attributes are left as the definition mirror left them.
                        If BlkRef2.Name.ToUpperInvariant.StartsWith("*U") Then
                            IsUpsideDown = True
                        End If
                        Dim att As Collection = New Collection
                        Dim attCol3 As AttributeCollection = BlkRef2.AttributeCollection
                        Dim idAtt2 As ObjectId
                        ' Each attribute of the nested reference gets a second mirror across the
                        ' nested reference's local line, and then GetLocationAfterReset resets its
                        ' alignment point from the old and new extents.
                        For Each idAtt2 In attCol3
                            Dim attRef2 As AttributeReference = acTrans.GetObject(idAtt2, OpenMode.ForWrite)
                            If IsUpsideDown Then
                                If FlipHorizontal Then
                                    LineBoundingBoxCenter = New Point3d(Extents3d.MinPoint.X + (Extents3d.MaxPoint.X - Extents3d.MinPoint.X) / 2,
                                                Extents3d.MinPoint.Y, 0)
                                    LineEndPoint = New Point3d(LineBoundingBoxCenter.X, Extents3d.MaxPoint.Y, 0)
                                Else
                                    LineBoundingBoxCenter = New Point3d(Extents3d.MinPoint.X,
                                                                        Extents3d.MinPoint.Y + (Extents3d.MaxPoint.Y - Extents3d.MinPoint.Y) / 2,
                                                                        0)
                                    LineEndPoint = New Point3d(Extents3d.MaxPoint.X, LineBoundingBoxCenter.Y, 0)
                                End If
                                MirrorMatrix3da = Matrix3d.Mirroring(New Line3d(LineBoundingBoxCenter, LineEndPoint))
                                If attRef2.TextString.Trim = "" Then
                                    ' A blank attribute is given the placeholder text 1 so it has
                                    ' measurable extents through the transform, and it is blanked
                                    ' again afterwards.
                                    attRef2.TextString = 1
                                    'Relocate TextLocation After Mirror
                                    Dim OldExtendts As Extents3d = attRef2.GeometricExtents
                                    attRef2.TransformBy(MirrorMatrix3da)
                                    attRef2.AlignmentPoint = GetLocationAfterReset(attRef2.AlignmentPoint, OldExtendts, attRef2.GeometricExtents)
                                    attRef2.TextString = "" 'Recover 
                                Else
                                    Dim OldExtendts As Extents3d = attRef2.GeometricExtents
                                    attRef2.TransformBy(MirrorMatrix3da)
                                    attRef2.AlignmentPoint = GetLocationAfterReset(attRef2.AlignmentPoint, OldExtendts, attRef2.GeometricExtents)
                                End If
                            Else
                                If attRef2.TextString.Trim = String.Empty Then
                                    'Do Nothing
                                Else
                                    If FlipHorizontal Then
                                        LineBoundingBoxCenter = New Point3d(Extents3d.MinPoint.X + (Extents3d.MaxPoint.X - Extents3d.MinPoint.X) / 2,
                                                    Extents3d.MinPoint.Y, 0)
                                        LineEndPoint = New Point3d(LineBoundingBoxCenter.X, Extents3d.MaxPoint.Y, 0)
                                    Else
                                        LineBoundingBoxCenter = New Point3d(Extents3d.MinPoint.X,
                                                                            Extents3d.MinPoint.Y + (Extents3d.MaxPoint.Y - Extents3d.MinPoint.Y) / 2,
                                                                            0)
                                        LineEndPoint = New Point3d(Extents3d.MaxPoint.X, LineBoundingBoxCenter.Y, 0)
                                    End If
                                    MirrorMatrix3da = Matrix3d.Mirroring(New Line3d(LineBoundingBoxCenter, LineEndPoint))
                                    ' A failure on one attribute is swallowed, so the remaining
                                    ' attributes and entities are still processed.
                                    Try
                                        Dim OldExtendts As Extents3d = attRef2.GeometricExtents
                                        attRef2.TransformBy(MirrorMatrix3da)
                                        Dim NewLoc = GetLocationAfterReset(attRef2.AlignmentPoint, OldExtendts, attRef2.GeometricExtents)
                                        attRef2.AlignmentPoint = NewLoc
                                    Catch ex As Exception

                                    End Try
                                End If
                            End If
                        Next
                    Else
                        If TypeOf acObj Is MText Then
                            Dim oMtext As MText = CType(acObj, MText)
                            If oMtext.Text.Trim = String.Empty Then
                                'Do Nothing
                            Else
                                Try
                                    ' MText extents are measured with GetMTextExtents both before
                                    ' and after the transform, so the two boxes passed to
                                    ' GetLocationAfterReset are comparable. The result becomes the
                                    ' new Location.
                                    Dim OldExtendts As Extents3d = GetMTextExtents(oMtext)
                                    oMtext.TransformBy(MirrorMatrix3da)
                                    oMtext.Location = GetLocationAfterReset(oMtext.Location, OldExtendts, GetMTextExtents(oMtext))
                                Catch ex As Exception

                                End Try
                            End If
                        ElseIf TypeOf acObj Is DBText Then
                            Dim oMtext As DBText = CType(acObj, DBText)
                            If oMtext.TextString.Trim = String.Empty Then
                                ''Do nothing
                            Else
                                Try
                                    ' Same pattern for single-line text, with Position as the
                                    ' point that is reset.
                                    Dim OldExtendts As Extents3d = oMtext.GeometricExtents
                                    oMtext.TransformBy(MirrorMatrix3da)
                                    oMtext.Position = GetLocationAfterReset(oMtext.Position, OldExtendts, oMtext.GeometricExtents)
                                Catch ex As Exception

                                End Try
                            End If
                        End If
                    End If
                Else
                    Dim attDef As AttributeDefinition = CType(acObj, AttributeDefinition)
                    ' Attributes whose tag is ITEM#, in any letter case, are left completely
                    ' untouched.
                    If attDef.Tag.ToUpperInvariant <> "ITEM#" Then
                        attDef.TransformBy(ObjMatrix3d)
                        ' The mirror flag is toggled so that text already reflected by ObjMatrix3d
                        ' reads correctly again. The position is then reset from the extents taken
                        ' before the toggle. Blank attributes only get the reflection.
                        If attDef.TextString.Trim <> String.Empty Then
                            Dim OldExtendts As Extents3d = attDef.GeometricExtents
                            If FlipHorizontal Then
                                attDef.IsMirroredInX = Not attDef.IsMirroredInX
                            Else
                                attDef.IsMirroredInY = Not attDef.IsMirroredInY
                            End If
                            attDef.Position = GetLocationAfterReset(attDef.Position, OldExtendts, attDef.GeometricExtents)
                        End If
                    End If
                End If
            Next
            ''Handle Solenoid ID
            Dim attCol2 As AttributeCollection = blkRef.AttributeCollection
            ' Extents are read again from the edited definition, and the reference is then
            ' displaced by the vector from the new centre to the original one. Example: an
            ' original centre of (6,6) and a new centre of (4,6) move the reference by (2,0).
            MaxPoint = blkRef.GeometryExtentsBestFit.MaxPoint
            MinPoint = blkRef.GeometryExtentsBestFit.MinPoint
            Dim BoundingBoxCenter As Point3d
            BoundingBoxCenter = New Point3d(MinPoint.X + (MaxPoint.X - MinPoint.X) / 2,
                                            MinPoint.Y + (MaxPoint.Y - MinPoint.Y) / 2,
                                            0)
            ''Flip X Data
            blkRef.Position = blkRef.Position.TransformBy(Matrix3d.Displacement(BoundingBoxCenter.GetVectorTo(BlockBoundingBoxCenter)))
            ' The definition loop never reaches the reference's own attributes. They are handed
            ' over here together with pMirror from the original extents and the per-tag flags
            ' collected before the edit.
            Call RelocateSolenoidIDS(acTrans, pMirror, FlipHorizontal, attCol2, AttFlip)
            ' Exactly one of the horizontal and vertical flags is passed as True, and rotation
            ' never is, so exactly one flag group is written.
            If oSymbolProperty.IsValidSubSystem(blkRef) Then
                If FlipHorizontal Then
                    UpdateFlipXDataForSubSystem(blkRef, acTrans, True, False, False, 0)
                Else
                    UpdateFlipXDataForSubSystem(blkRef, acTrans, False, True, False, 0)
                End If
            Else
                If FlipHorizontal Then
                    UpdateFlipXData(blkRef, acTrans, True, False, False)
                Else
                    UpdateFlipXData(blkRef, acTrans, False, True, False)
                End If
            End If
            ' The commit comes only after XData is written, so the geometry and the flip state are
            ' saved together.
            acTrans.Commit()
        Catch ex As Exception
            ' Silent return: the caller gets no error, and the drawing is left as it was.
            acTrans.Abort()
            Exit Sub
        Finally
            acDocLock.Dispose()
            acTrans.Dispose()
        End Try
    End Sub
    ''Note:IsFHorizontal aka Flip Horizontal, IsRotation aka Rotate
    ''Value of Each Rotation in Flip XData of EventHandler 1 0 0 , 0 1 0, 0 0 1 ,1 1 1 
    ''Value of Each Rotation in Flip XData of EventHandler 0 0 1 0 , 0 1 0 0 , 0 0 0 1 , 0 0 1 0
    ''First Digital 1 Flip Horizontal
    ''Second Digital 1 Flip Vertical
    ''Third Digital 1 Rotate
    ''Forth Digitial Point To which type of symbol aka Lable
    Private Shared Sub UpdateFlipXData(ByRef blkRef As BlockReference, ByVal oTrans As Transaction, ByVal IsFHorizontal As Boolean, ByVal IsFvertical As Boolean, ByVal IsRotation As Boolean)
        ' Used only to reach the RegAppTable, which is read from the active drawing's database.
        Dim acDoc As Document = Core.Application.DocumentManager.MdiActiveDocument
        Dim IsHaveStackData As Boolean = False
        Dim rb As ResultBuffer
        Dim AdditionalNum As Integer = 0
        rb = blkRef.GetXDataForApplication("FlipAndRotate")
        ' Presence of StackData XData decides whether the 1070 counter survives; without it the
        ' counter is always written as 0.
        Dim ExistStackData As ResultBuffer = blkRef.GetXDataForApplication(StackXData)
        If ExistStackData IsNot Nothing Then
            IsHaveStackData = True
        End If
        If rb IsNot Nothing Then
            Dim FHorizontal As Boolean
            Dim FVertical As Boolean
            Dim IsRotate As Boolean
            Dim i As Integer = 0
            ' The 1040 values are read by position: first the horizontal flag, then the vertical
            ' flag, then the rotate flag, and any later ones are ignored. For 1070, the last value
            ' read wins.
            For Each TypedValue As TypedValue In rb
                If TypedValue.TypeCode = 1040 Then
                    If i = 0 Then
                        FHorizontal = TypedValue.Value
                    ElseIf i = 1 Then
                        FVertical = TypedValue.Value
                    ElseIf i = 2 Then
                        IsRotate = TypedValue.Value
                    End If
                    i = i + 1
                End If
                If TypedValue.TypeCode = 1070 Then
                    AdditionalNum = TypedValue.Value
                End If
            Next
            If IsHaveStackData = False Then
                AdditionalNum = 0
            End If
            ' The buffer is rebuilt from scratch, starting with the 1001 application name. One
            ' group of three flags plus the counter is appended for each True argument, so with no
            ' True argument only the name is written.
            rb = New ResultBuffer
            rb.Add(New TypedValue(1001, "FlipAndRotate"))
            ' A horizontal flip clears the horizontal flag only when it was the sole flag set;
            ' otherwise it sets it. Example: stored (True, False, False) becomes (False, False,
            ' False), stored (True, True, False) stays (True, True, False), and stored (False,
            ' True, False) becomes (True, True, False).
            If IsFHorizontal Then
                If FHorizontal Then
                    If FVertical Or IsRotate Then
                        rb.Add(New TypedValue(1040, True))
                    Else
                        rb.Add(New TypedValue(1040, False))
                    End If
                Else
                    rb.Add(New TypedValue(1040, True))
                End If
                rb.Add(New TypedValue(1040, FVertical))
                rb.Add(New TypedValue(1040, IsRotate))
                rb.Add(New TypedValue(1070, AdditionalNum))
            End If
            ' The vertical case applies the same rule to the second flag. For example, stored
            ' (False, True, False) becomes all False.
            If IsFvertical Then
                rb.Add(New TypedValue(1040, FHorizontal))
                If FVertical Then
                    If FHorizontal Or IsRotate Then
                        rb.Add(New TypedValue(1040, True))
                    Else
                        rb.Add(New TypedValue(1040, False))
                    End If
                Else
                    rb.Add(New TypedValue(1040, True))
                End If

                rb.Add(New TypedValue(1040, IsRotate))
                rb.Add(New TypedValue(1070, AdditionalNum))
            End If
            ' Rotation keeps both flip flags and sets the third to True unless rotate was the only
            ' flag set. The counter goes up by one when StackData is present. Example: stored
            ' (False, False, True) with counter 2 and StackData present becomes (False, False,
            ' False, 3).
            If IsRotation Then
                rb.Add(New TypedValue(1040, FHorizontal))
                rb.Add(New TypedValue(1040, FVertical))
                If IsRotate Then
                    If FHorizontal Or FVertical Then
                        rb.Add(New TypedValue(1040, True))
                        If IsHaveStackData Then
                            rb.Add(New TypedValue(1070, AdditionalNum + 1))
                        Else
                            rb.Add(New TypedValue(1070, 0))
                        End If
                    Else
                        rb.Add(New TypedValue(1040, False))
                        If IsHaveStackData Then
                            rb.Add(New TypedValue(1070, AdditionalNum + 1))
                        Else
                            rb.Add(New TypedValue(1070, 0))
                        End If
                    End If
                Else
                    rb.Add(New TypedValue(1040, True))
                    If IsHaveStackData Then
                        rb.Add(New TypedValue(1070, AdditionalNum + 1))
                    Else
                        rb.Add(New TypedValue(1070, 0))
                    End If
                End If
            End If
        Else
            ' First write on this reference: the arguments are stored as given, and the counter is
            ' 1 only for a rotation on a reference that already carries StackData.
            rb = New ResultBuffer
            rb.Add(New TypedValue(1001, "FlipAndRotate"))
            rb.Add(New TypedValue(1040, IsFHorizontal))
            rb.Add(New TypedValue(1040, IsFvertical))
            rb.Add(New TypedValue(1040, IsRotation))
            If IsRotation Then
                AdditionalNum = 1
            Else
                AdditionalNum = 0
            End If
            If IsHaveStackData = False Then
                AdditionalNum = 0
            End If
            rb.Add(New TypedValue(1070, AdditionalNum))
        End If
        Dim regAppTable As RegAppTable
        regAppTable = acDoc.Database.RegAppTableId.GetObject(OpenMode.ForWrite)
        ' AutoCAD accepts XData only under a registered application name, so FlipAndRotate is
        ' added to the RegAppTable within the caller's transaction the first time it is used.
        If regAppTable.Has(rb.AsArray(0).Value) = False Then
            Dim regAppTableRecord As New RegAppTableRecord
            regAppTableRecord.Name = rb.AsArray(0).Value
            regAppTable.Add(regAppTableRecord)
            oTrans.AddNewlyCreatedDBObject(regAppTableRecord, True)
        End If
        blkRef.UpgradeOpen()
        ' Assigning XData replaces the reference's FlipAndRotate entry with the rebuilt buffer.
        blkRef.XData = rb
        blkRef.DowngradeOpen()
    End Sub

#End Region
End Class
End Namespace

Imports System.Data.SqlClient
Imports System.Windows.Forms

Imports VB = Microsoft.VisualBasic

Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.BoundaryRepresentation
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.Geometry
Imports ADB = Autodesk.AutoCAD.DatabaseServices
Imports HyDrawCAD_CommonFunction.CTreeView
Imports HyDrawCAD_CommonFunction.ObjectHandler.ReadEntityProperty
Imports HyDrawCAD_CommonFunction.CommonFunctions
Imports HyDrawCAD_CommonFunction.GetPropertiesValueOfXmlObjects.CConvertDocToSymbolDoc

Imports System.Xml.Serialization

Imports HyDrawCAD_CommonFunction
Imports TalvaBex
Imports HyCad.Enums.enumSystemDirectoryPath
Partial Public Class CInsertSymbol


    ''' <summary>
    ''' Mirrors one symbol in place, inside a single transaction that is committed only if every
    ''' step succeeds. The symbol's definition geometry is mirrored about the definition origin, so
    ''' the reference itself never moves. Texts inside the definition are then flipped back about
    ''' their own extents so they stay readable. Finally, the reference's attribute references are
    ''' moved to their mirrored spots. FlipHorizontal chooses a vertical mirror line (X changes
    ''' sign); otherwise the mirror line is horizontal (Y changes sign).
    ''' </summary>
    Public Sub MyMirrorSymbol(ByVal SymbolObjID As Autodesk.AutoCAD.DatabaseServices.ObjectId, ByVal FlipHorizontal As Boolean)
        Using oTrans As Transaction = MInsertSymbol.oDocument.Database.TransactionManager.StartTransaction(), _
       DocLock As DocumentLock = MInsertSymbol.oDocument.LockDocument
            Try

                Dim oSymbolBlkref As BlockReference = CType(oTrans.GetObject(SymbolObjID, OpenMode.ForWrite), BlockReference)
                Dim oSymbolBlkRecord As BlockTableRecord = CType(oTrans.GetObject(oSymbolBlkref.BlockTableRecord, OpenMode.ForWrite), BlockTableRecord)
                Dim matrix As Matrix3d
                Dim textMatrix As Matrix3d
                Dim sEntPoint1, sEntPoint2 As Point3d
                Dim direction As Vector3d

                ' The best-fit extents are in world coordinates. Only the min and max points are
                ' used below, to build the unused mid-edge points.
                Dim objMaxPoint As Point3d = oSymbolBlkref.GeometryExtentsBestFit.MaxPoint
                Dim objMinPoint As Point3d = oSymbolBlkref.GeometryExtentsBestFit.MinPoint
                Dim oBlkRefCenter As New Point3d(objMinPoint.X + (objMaxPoint.X - objMinPoint.X) / 2, objMinPoint.Y + (objMaxPoint.Y - objMinPoint.Y) / 2, 0)

                If FlipHorizontal Then
                    sEntPoint1 = New Point3d(objMinPoint.X + (objMaxPoint.X - objMinPoint.X) / 2, objMinPoint.Y, 0)
                    ' sEntPoint2 has zero as its X when flipping horizontally and zero as its Y
                    ' otherwise. TranslateItemidINBE uses it as the axis point, so attribute
                    ' definitions are mirrored about the same axis as the geometry.
                    sEntPoint2 = New Point3d(0, 1, 0)
                    ' The mirror line is the definition's Y axis, so a point (3,2) in the
                    ' definition becomes (-3,2). Because the insertion point lies on this axis,
                    ' the symbol flips about its own insertion point.
                    matrix = Autodesk.AutoCAD.Geometry.Matrix3d.Mirroring(New Line3d(New Point3d(0, 0, 0), New Point3d(0, 1, 0)))
                Else
                    sEntPoint1 = New Point3d(objMinPoint.X, objMinPoint.Y + (objMaxPoint.Y - objMinPoint.Y) / 2, 0)
                    sEntPoint2 = New Point3d(1, 0, 0)
                    matrix = Autodesk.AutoCAD.Geometry.Matrix3d.Mirroring(New Line3d(New Point3d(0, 0, 0), New Point3d(1, 0, 0)))
                End If

                ' The SymbolProperty helper is created once and then reused on later calls for
                ' this instance.
                If oSymbolProperty Is Nothing Then
                    oSymbolProperty = New SymbolProperty(MInsertSymbol.oDocument)
                End If

                ' When the definition has direct references, it is written out and inserted back
                ' as a new block record. The reference is pointed at that record, which gets a
                ' GUID name so it cannot collide with an existing block. The edits below then
                ' change only this symbol's own definition.
                If oSymbolBlkRecord.GetBlockReferenceIds(True, False).Count > 0 Then
                    Dim SourceDb As Database = MInsertSymbol.oDocument.Database.Wblock(oSymbolBlkRecord.ObjectId)
                    Dim denBTRId As ObjectId = MInsertSymbol.oDocument.Database.Insert(String.Empty, SourceDb, True)

                    oSymbolBlkref.BlockTableRecord = denBTRId
                    oSymbolBlkRecord = oTrans.GetObject(denBTRId, OpenMode.ForWrite)
                    oSymbolBlkRecord.Name = Guid.NewGuid.ToString
                    ' The temporary database from Wblock is disposed once its content has been
                    ' inserted.
                    SourceDb.Dispose()

                End If

                Dim checkFlipAgain As Boolean = False
                ' For pumps, every nested block reference is mirrored. Otherwise, nested
                ' references whose name contains "HyDrawDesignNotes" keep their orientation.
                If oSymbolProperty.ISPump(oSymbolBlkref) Then checkFlipAgain = True
                For Each objID As ObjectId In oSymbolBlkRecord
                    Dim oEnt As Entity = oTrans.GetObject(objID, OpenMode.ForWrite)
                    If checkFlipAgain Then
                        If TypeOf oEnt Is BlockReference Then
                            oEnt.TransformBy(matrix)
                        ElseIf TypeOf oEnt Is AttributeDefinition Then

                        Else
                            oEnt.TransformBy(matrix)
                        End If
                    Else

                        If TypeOf oEnt Is BlockReference Then
                            Dim oPortBlkRef As BlockReference = oEnt
                            If oPortBlkRef.Name.Contains("HyDrawDesignNotes") = False Then
                                oEnt.TransformBy(matrix)
                            End If
                        ElseIf TypeOf oEnt Is AttributeDefinition Then

                        Else
                            oEnt.TransformBy(matrix)
                        End If
                    End If
                    Dim sEntPosition1, sEntPosition2 As Point3d
                    Dim oEntExt1 As Extents3d
                    Try
                        ' Entities without geometric extents throw here and are skipped by the
                        ' empty Catch. Because of that, textMatrix is only rebuilt for entities
                        ' that have extents.
                        oEntExt1 = oEnt.GeometricExtents
                        If FlipHorizontal Then
                            sEntPosition1 = New Point3d(oEntExt1.MinPoint.X + (oEntExt1.MaxPoint.X - oEntExt1.MinPoint.X) / 2, oEntExt1.MinPoint.Y, 0)
                            sEntPosition2 = New Point3d(sEntPosition1.X, oEntExt1.MaxPoint.Y, 0)
                        Else
                            sEntPosition1 = New Point3d(oEntExt1.MinPoint.X, oEntExt1.MinPoint.Y + (oEntExt1.MaxPoint.Y - oEntExt1.MinPoint.Y) / 2, 0)
                            sEntPosition2 = New Point3d(oEntExt1.MaxPoint.X, sEntPosition1.Y, 0)
                        End If
                        ' textMatrix mirrors about the centre line of the entity's own extents,
                        ' along the same direction as the main mirror. Applying it after the main
                        ' mirror turns the text back to readable while the entity keeps its new
                        ' location.
                        textMatrix = Autodesk.AutoCAD.Geometry.Matrix3d.Mirroring(New Line3d(sEntPosition1, sEntPosition2))

                    Catch ex As Exception

                    End Try
                    'go deep into symbol to flip texts in port
                    If IsSubSystem Then
                        If TypeOf oEnt Is BlockReference Then
                            Dim oBlkRef As BlockReference = oEnt
                            Dim strBlkName As String = ""

                            ' A dynamic block reference may point at an anonymous record, so the
                            ' name is taken from the dynamic block's base record.
                            If oBlkRef.IsDynamicBlock Then
                                Dim oBlkRec As BlockTableRecord = oTrans.GetObject(oBlkRef.DynamicBlockTableRecord, OpenMode.ForRead)
                                strBlkName = oBlkRec.Name
                            Else
                                strBlkName = oBlkRef.Name
                            End If

                            If strBlkName.Equals("Port") Then
                                Dim oAttRefCollection As AttributeCollection = oBlkRef.AttributeCollection

                                For Each objAttref As ObjectId In oAttRefCollection
                                    Dim oAttrefs As AttributeReference = oTrans.GetObject(objAttref, OpenMode.ForWrite)
                                    If Not oAttrefs.TextString.Trim = String.Empty Then
                                        Try
                                            Dim attextent As Extents3d = oAttrefs.GeometricExtents
                                            oAttrefs.TransformBy(textMatrix)
                                            'after flip, relocate text or attributes
                                            Dim psFlipPoint As Point3d = GetLocationAfterReset(oAttrefs.AlignmentPoint, attextent, oAttrefs.GeometricExtents)
                                            oAttrefs.AlignmentPoint = psFlipPoint

                                        Catch ex As Exception

                                        End Try
                                    End If
                                Next
                            End If
                        End If
                    End If
                    If TypeOf oEnt Is ADB.AttributeDefinition Then
                        Dim oTextBase = TryCast(oEnt, AttributeDefinition)
                        ' sEntPoint2 is passed as the axis point, so the attribute definition's
                        ' alignment point is reflected across the definition's axis.
                        TranslateItemidINBE(oTextBase, FlipHorizontal, sEntPoint2)
                    ElseIf TypeOf oEnt Is ADB.DBText Then
                        Dim objDBText = TryCast(oEnt, DBText)
                        ' Blank texts are left untouched.
                        If Not objDBText.TextString.Trim = String.Empty Then
                            Try
                                Dim attextent As Extents3d = objDBText.GeometricExtents
                                objDBText.TransformBy(textMatrix)
                                'set Location of texts to make them fixed
                                objDBText.Position = GetLocationAfterReset(objDBText.Position, attextent, objDBText.GeometricExtents)
                            Catch ex As Exception

                            End Try
                        End If
                    End If

                Next

                'translate symbol(block references) AFTER mirror for attributes
                If FlipHorizontal Then
                    ' The attribute references are in world coordinates, so they need a mirror
                    ' line through the reference's insertion point. Example: with the position at
                    ' (10,5) and a horizontal flip, the line is X=10, and an attribute centred at
                    ' (13,7) moves to (7,7).
                    Dim psTranslation As Point3d = oSymbolBlkref.Position

                    matrix = Autodesk.AutoCAD.Geometry.Matrix3d.Mirroring( _
                       New Line3d(psTranslation, _
                       New Point3d(oSymbolBlkref.Position.X, oSymbolBlkref.Position.Y + 1, 0)))
                Else
                    Dim psTranslation As Point3d = oSymbolBlkref.Position

                    matrix = Autodesk.AutoCAD.Geometry.Matrix3d.Mirroring( _
                       New Line3d(psTranslation, _
                       New Point3d(oSymbolBlkref.Position.X + 1, oSymbolBlkref.Position.Y, 0)))

                End If

                Dim oAttRefCollectionForSym As AttributeCollection = oSymbolBlkref.AttributeCollection
                For Each objAttref As ObjectId In oAttRefCollectionForSym
                    Dim oAttRefs As AttributeReference = oTrans.GetObject(objAttref, OpenMode.ForWrite)
                    If Not oAttRefs.TextString.Trim = String.Empty Then
                        Dim objMaxPoint2 As Point3d = oAttRefs.GeometricExtents.MaxPoint
                        Dim objMinPoint2 As Point3d = oAttRefs.GeometricExtents.MinPoint
                        Dim oBlkRefCenter2 As New Point3d(objMinPoint2.X + (objMaxPoint2.X - objMinPoint2.X) / 2, objMinPoint2.Y + (objMaxPoint2.Y - objMinPoint2.Y) / 2, 0)
                        Dim oBlkRecCenter As Point3d = oBlkRefCenter2.TransformBy(matrix)
                        ' Only a displacement from the old centre to the mirrored centre is
                        ' applied. The attribute keeps its orientation and just changes place.
                        Dim oVectorTranslation1 As Autodesk.AutoCAD.Geometry.Matrix3d = Autodesk.AutoCAD.Geometry.Matrix3d.Displacement(oBlkRefCenter2.GetVectorTo(oBlkRecCenter))
                        oAttRefs.TransformBy(oVectorTranslation1)

                        If IsSubSystem Then
                            ' For subsystems, the extents are read after the move, so the later
                            ' reset works from the moved box.
                            Dim oAttRefExtent As Extents3d = oAttRefs.GeometricExtents
                            If FlipHorizontal Then
                                ' The mirrored flag is cleared on the flip axis so the attribute
                                ' text is not drawn reversed.
                                oAttRefs.IsMirroredInX = False
                            Else
                                oAttRefs.IsMirroredInY = False
                            End If

                            If oAttRefs.IsMTextAttribute Then
                                ' For multiline attributes, the MText content and the alignment
                                ' are refreshed before the new extents are read.
                                oAttRefs.UpdateMTextAttribute()

                                oAttRefs.AdjustAlignment(MInsertSymbol.oDocument.Database)
                            End If

                            GetLocationAfterResetUsedINRotate(oAttRefExtent, oAttRefs.GeometricExtents, oAttRefs)
                        End If
                    End If
                Next
                ' Committing only here makes the whole mirror all-or-nothing. Any exception
                ' reaches the outer Catch, which aborts the transaction and discards every change.
                oTrans.Commit()
            Catch ex As Exception
                oTrans.Abort()
            End Try
        End Using
    End Sub
    'after flip, relocate text or attributes after rotation
    Public Sub TranslateItemidINBE(ByVal attrdef As AttributeDefinition, ByVal fliphorizontal As Boolean, ByVal basepoint As Point3d)
        Dim ipInsert As Point3d = If(attrdef.Justify = AttachmentPoint.BaseLeft, attrdef.Position, attrdef.AlignmentPoint)
        Dim oVectorTranslation1 As Autodesk.AutoCAD.Geometry.Matrix3d
        'after mirror the text set new location as to make text easy to read
        If fliphorizontal Then
            'if text which was point vertically after mirror will point downward
            If ipInsert.X < basepoint.X Then
                'just translate the by changing point coordinate by XDistance during mirror since ipInsert and basepoint symettri line
                Dim XDistance As Double = Math.Abs(Math.Abs(basepoint.X) - Math.Abs(ipInsert.X))
                ' XDistance is built from absolute values. The new X equals the exact mirror only
                ' when basepoint.X is 0, which is what MyMirrorSymbol passes.
                Dim ipNewInsert As New Point3d(basepoint.X + XDistance, ipInsert.Y, 0)

                oVectorTranslation1 = Autodesk.AutoCAD.Geometry.Matrix3d.Displacement(ipInsert.GetVectorTo(ipNewInsert))
            Else
                'if text which was point vertically after mirror  up will point up
                Dim XDistance As Double = Math.Abs(Math.Abs(ipInsert.X) - Math.Abs(basepoint.X))
                Dim ipNewInsert As New Point3d(basepoint.X - XDistance, ipInsert.Y, 0)

                oVectorTranslation1 = Autodesk.AutoCAD.Geometry.Matrix3d.Displacement(ipInsert.GetVectorTo(ipNewInsert))
            End If
        Else
            ' A point above the axis is moved below it by the same distance, and a point at or
            ' below the axis is moved above it. With basepoint.Y of 0, a Y of 4 becomes -4.
            If ipInsert.Y > basepoint.Y Then
                Dim YDistance As Double = Math.Abs(Math.Abs(ipInsert.Y) - Math.Abs(basepoint.Y))
                Dim ipNewInsert As New Point3d(ipInsert.X, basepoint.Y - YDistance, 0)

                oVectorTranslation1 = Autodesk.AutoCAD.Geometry.Matrix3d.Displacement(ipInsert.GetVectorTo(ipNewInsert))
            Else
                Dim YDistance As Double = Math.Abs(Math.Abs(basepoint.Y) - Math.Abs(ipInsert.Y))
                Dim ipNewInsert As New Point3d(ipInsert.X, basepoint.Y + YDistance, 0)

                oVectorTranslation1 = Autodesk.AutoCAD.Geometry.Matrix3d.Displacement(ipInsert.GetVectorTo(ipNewInsert))
            End If

        End If
        Try
            ' The displacement is applied to the current alignment point, or to the position for
            ' base-left text. An assignment the entity rejects is silently ignored.
            If attrdef.Justify = AttachmentPoint.BaseLeft Then
                attrdef.Position = attrdef.Position.TransformBy(oVectorTranslation1)
            Else
                attrdef.AlignmentPoint = attrdef.AlignmentPoint.TransformBy(oVectorTranslation1)
            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Rotates a symbol using the caller's transaction, which the caller must commit or abort. The
    ''' definition geometry is rotated about the definition origin, so the reference itself is never
    ''' rotated. Texts inside the definition are turned back so they stay readable. Finally, the
    ''' attribute references or displayed property texts are moved around the insertion point.
    ''' </summary>
    Public Sub MyRotateSymbol(ByVal acTrans As Transaction, _
                              ByVal blkref As BlockReference, ByVal RotationAngle As Double)

        Dim doc As Document = Core.Application.DocumentManager.MdiActiveDocument

        Dim acBlkTblRec As BlockTableRecord
        acBlkTblRec = acTrans.GetObject(blkref.BlockTableRecord, OpenMode.ForWrite)
        Dim objMaxPoint As Point3d = blkref.GeometryExtentsBestFit.MaxPoint
        Dim objMinPoint As Point3d = blkref.GeometryExtentsBestFit.MinPoint
        Dim blkRefCenter As New Point3d(objMinPoint.X + (objMaxPoint.X - objMinPoint.X) / 2, objMinPoint.Y + (objMaxPoint.Y - objMinPoint.Y) / 2, 0)

        ' Outside subsystems, DisplayTextRotation fills this dictionary. GroupProperties then
        ' groups it before the definition is copied, and RelocateDisplayProperties uses both at
        ' the end.
        Dim AllDisplayProperties As New Dictionary(Of ObjectId, Boolean)

        '******************rotate displayed properties values to corresponding angle******************************
        If Not IsSubSystem Then
            DisplayTextRotation(blkref, acTrans, AllDisplayProperties)
        End If

        '********************get all groups related to display property values******************************
        Dim oGroupProperty As New HyDrawCAD_CommonFunction.GroupProperties(AllDisplayProperties)

        'all displayed properti values, in GroupDictionary as keys, have the same objids of objects as values
        Dim GroupDictionary As Dictionary(Of ObjectId, HashSet(Of ObjectId)) = oGroupProperty.GetGroupedDisplayProperties(acTrans)
        '*************************create symbol if symbol not signed yet to avoid impact to the place that used symbol**************
        If acBlkTblRec.GetBlockReferenceIds(True, False).Count > 0 Then
            Dim SourceDb1 As Database = doc.Database.Wblock(acBlkTblRec.ObjectId)
            Dim denBTRId1 As ObjectId = doc.Database.Insert(String.Empty, SourceDb1, True)

            blkref.BlockTableRecord = denBTRId1
            acBlkTblRec = acTrans.GetObject(denBTRId1, OpenMode.ForWrite)
            acBlkTblRec.Name = Guid.NewGuid.ToString
            SourceDb1.Dispose()

        End If


        '*********************************************************************************

        Dim IsForVerticalSymbol As Boolean = False
        ' An angle within 0.01 of 1.57 is treated as a quarter turn. Math.PI/2 (about 1.5708)
        ' differs by 0.0008, so it counts as vertical.
        If Math.Abs(RotationAngle - 1.57) < 0.01 Then
            IsForVerticalSymbol = True
        Else
            IsForVerticalSymbol = False
        End If
        '*********************************************************************************
        Dim rotationMatrix As Matrix3d = Matrix3d.Rotation(RotationAngle, Vector3d.ZAxis, New Point3d(0, 0, 0))
        Dim objBlkRecEnumerator As BlockTableRecordEnumerator = acBlkTblRec.GetEnumerator
        Dim oEntExt1 As Extents3d

        While objBlkRecEnumerator.MoveNext
            Dim oEnt As Entity = acTrans.GetObject(objBlkRecEnumerator.Current, OpenMode.ForWrite)
            oEnt.TransformBy(rotationMatrix)
            'go deep into symbol to get relocate ports
            If IsSubSystem Then
                If TypeOf oEnt Is BlockReference Then
                    Dim oBlkRef As BlockReference = oEnt
                    Dim strBlkName As String = ""

                    If oBlkRef.IsDynamicBlock Then
                        Dim oBlkRec As BlockTableRecord = acTrans.GetObject(oBlkRef.DynamicBlockTableRecord, OpenMode.ForRead)
                        strBlkName = oBlkRec.Name
                    Else
                        strBlkName = oBlkRef.Name
                    End If

                    If strBlkName.Equals("Port") Then
                        Dim oAttRefCollection As AttributeCollection = oBlkRef.AttributeCollection

                        For Each objAttref As ObjectId In oAttRefCollection
                            Dim oAttrefs As AttributeReference = acTrans.GetObject(objAttref, OpenMode.ForWrite)
                            If Not oAttrefs.TextString.Trim = String.Empty Then
                                Try
                                    oEntExt1 = oAttrefs.GeometricExtents

                                    ' Port label rotation is reduced by the angle just applied to
                                    ' the whole port, so the label keeps its previous screen
                                    ' orientation. GetLocationAfterReset then sets its position
                                    ' from the extents before and after the change.
                                    oAttrefs.Rotation = oAttrefs.Rotation - RotationAngle

                                    oAttrefs.Position = GetLocationAfterReset(oAttrefs.Position, oEntExt1, oAttrefs.GeometricExtents)
                                Catch ex As Exception

                                End Try
                            End If
                        Next
                    End If
                End If
            End If
            If TypeOf oEnt Is ADB.AttributeDefinition Then
                Dim oTextBase = TryCast(oEnt, AttributeDefinition)
                ' Attribute definitions are set to zero rotation, so they always read horizontally
                ' after any turn.
                oTextBase.Rotation = 0

            ElseIf TypeOf oEnt Is ADB.DBText Then
                Dim objDBText = TryCast(oEnt, DBText)
                If Not objDBText.TextString.Trim = String.Empty Then
                    Try
                        'before rotation relocate texts
                        oEntExt1 = oEnt.GeometricExtents

                        ' Subtracting the rotation angle cancels the turn applied by
                        ' rotationMatrix. The extents captured just before let the text be moved
                        ' back to its rotated location.
                        objDBText.Rotation = objDBText.Rotation - RotationAngle
                        objDBText.Position = GetLocationAfterReset(objDBText.Position, oEntExt1, objDBText.GeometricExtents)
                    Catch ex As Exception

                    End Try
                End If
            End If
        End While
        '***********************rotate symbol*************************************
        rotationMatrix = Matrix3d.Rotation(RotationAngle, Vector3d.ZAxis, blkref.Position)

        If IsSubSystem Then
            RelocateItemIDandAttrbRefSubSys(rotationMatrix, blkref, acTrans)
        Else
            Dim moveAfterRotate As New RelocateDisplayPropertiesAfterRotation(IsForVerticalSymbol, rotationMatrix, blkRefCenter)

            'after relocate dic values the elements of objid values can be changed
            moveAfterRotate.RelocateDisplayProperties(AllDisplayProperties, acTrans, GroupDictionary)

        End If


    End Sub

    ''' <summary>
    ''' Rotates each non-empty, non-erased attribute reference of the symbol about the insertion
    ''' point, then sets its text angle so it stays readable. The ITEM# tag (compared
    ''' case-insensitively) and tags containing "AccessoryID" (case-sensitive) always end up
    ''' horizontal.
    ''' </summary>
    Public Sub RelocateItemIDandAttrbRefSubSys(ByVal RotationMatrix As Matrix3d, ByVal blkref As BlockReference, ByVal actrans As Transaction)

        Dim oEntExt1 As Extents3d
        Dim attRefCollection As AttributeCollection = blkref.AttributeCollection
        Dim psEntPoint As New Point3d(0, 0, 0)

        For Each objAttref As ObjectId In attRefCollection
            If Not objAttref.IsErased Then
                Dim oAttrefs As AttributeReference = actrans.GetObject(objAttref, OpenMode.ForWrite)
                If Not oAttrefs.TextString.Trim = String.Empty Then
                    oAttrefs.TransformBy(RotationMatrix)
                    Try
                        ' These extents are taken after the rotation, so the placement reset below
                        ' compares the rotated box with the box after the angle change.
                        oEntExt1 = oAttrefs.GeometricExtents
                        If oAttrefs.Tag.ToUpperInvariant = ItemIDTag Or oAttrefs.Tag.Contains("AccessoryID") Then
                            oAttrefs.Rotation = 0
                        Else
                            ' Angles are compared to ten decimal places: an upside-down 180°
                            ' becomes 0, and 270° becomes 90°, so the text never reads from top
                            ' to bottom. All other angles are kept.
                            If Math.Round(oAttrefs.Rotation, 10) = Math.Round(Math.PI, 10) Then
                                oAttrefs.Rotation = 0
                            ElseIf Math.Round(oAttrefs.Rotation, 10) = Math.Round(Math.PI * 1.5, 10) Then
                                oAttrefs.Rotation = Math.PI / 2
                            End If

                            If oAttrefs.IsMTextAttribute Then
                                'after rotation relocate texts
                                oAttrefs.UpdateMTextAttribute()

                                oAttrefs.AdjustAlignment(MInsertSymbol.oDocument.Database)
                            End If
                            ' The alignment point is recomputed from the box before and after the
                            ' angle change, so the attribute stays at its rotated position. Any
                            ' failure leaves that attribute as rotated and continues with the next
                            ' one.
                            AfterChangingRotationDegreeRelocateAttToOriginalPosition(oAttrefs.AlignmentPoint, oEntExt1, oAttrefs.GeometricExtents, oAttrefs)

                        End If

                    Catch ex As Exception

                    End Try

                End If
            End If
        Next
    End Sub
End Class

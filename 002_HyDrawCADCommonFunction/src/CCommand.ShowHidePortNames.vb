Imports System.Security
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.ApplicationServices.Core
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry

Imports ObvaRia
Imports HyDrawSystem
Imports HyDrawCAD_PropertyManager
Imports TalvaBex.Ufunctions
Namespace Global.HyDrawCAD_CommonFunction

Partial Public Class CCommand
#Region "Set Port Name Visibility"
    ''' <summary>
    ''' Walks a subsystem's definition recursively inside the caller's transaction. Ports placed
    ''' directly in the subsystem are toggled in place, nested subsystems recurse, and other
    ''' components get their own definition searched for ports.
    ''' </summary>
    Private Sub ShowHidePortNameSubSystem(ByVal acTrans As Transaction, ByVal ShowPortName As Boolean, _
         ByVal SubSystemObjID As ObjectId)
        Try

            Dim oSubSystem As BlockReference = acTrans.GetObject(SubSystemObjID, OpenMode.ForRead)
            ' The subsystem's definition is opened for write because entities inside it are
            ' modified during the walk.
            Dim oSubSystemBlockTableRecord As BlockTableRecord = acTrans.GetObject(oSubSystem.BlockTableRecord, OpenMode.ForWrite)
            For Each entID As ObjectId In oSubSystemBlockTableRecord
                Dim ent As DBObject = acTrans.GetObject(entID, OpenMode.ForRead)
                If TypeOf ent Is BlockReference Then
                    Dim oBlockReference As BlockReference = ent
                    ' A port placed directly in the subsystem owns its attribute references, so
                    ' toggling them needs no copy of any definition.
                    If oBlockReference.Name.ToLowerInvariant = SymbolPortBlockName.ToLowerInvariant Then
                        Dim AttRefCol As Collection = New Collection
                        Dim acAttColl As AttributeCollection = oBlockReference.AttributeCollection

                        For Each objID As ObjectId In acAttColl
                            Dim acAttRef As AttributeReference = acTrans.GetObject(objID, OpenMode.ForRead)
                            If acAttRef.Tag.ToLowerInvariant() = SymbolPortNameTag.ToLowerInvariant() Then
                                ' Only the matching attribute is upgraded, so all other attributes
                                ' stay open for read.
                                acAttRef.UpgradeOpen()
                                ' ShowPortName True gives Invisible False, and False hides the
                                ' label.
                                acAttRef.Invisible = Not ShowPortName
                            End If
                        Next
                    Else
                        ' Recursion uses the same transaction, so changes at every nesting depth
                        ' are committed or aborted together by the caller.
                        If oSymbolProperty.IsValidSubSystem(ent.ObjectId) Then
                            ShowHidePortNameSubSystem(acTrans, ShowPortName, ent.ObjectId)
                        ElseIf oSymbolProperty.GetComponentType(oBlockReference).ToLowerInvariant <> "port" Then
                            Dim btr As BlockTableRecord = acTrans.GetObject(oBlockReference.BlockTableRecord, OpenMode.ForWrite)
                            ' Counts the references inserted directly from this definition. A
                            ' count above one means the definition is shared, so editing it would
                            ' change every insertion.
                            Dim blkRefs As ObjectIdCollection = btr.GetBlockReferenceIds(True, False)
                            ' A shared definition is copied before any change. Wblock copies it to
                            ' a temporary database, Insert brings it back as a new definition,
                            ' this reference is repointed to it, and the copy gets a GUID name so
                            ' the name is unique. For example, two valves share one definition;
                            ' afterwards only this valve uses the GUID-named copy.
                            If blkRefs.Count > 1 Then
                                Dim tmpDb As Database = acDoc.Database.Wblock(btr.ObjectId)
                                Dim oid As ObjectId = acDoc.Database.Insert(String.Empty, tmpDb, True)
                                oBlockReference.UpgradeOpen()
                                oBlockReference.BlockTableRecord = oid
                                btr = acTrans.GetObject(oid, OpenMode.ForWrite)
                                btr.Name = Guid.NewGuid.ToString()
                                ' The temporary database is no longer needed once its contents
                                ' have been inserted and the new id obtained.
                                tmpDb.Dispose()
                            End If
                            Dim sBlockName As String = ""
                            ' Searches the component's own, possibly copied, definition for nested
                            ' port references.
                            For Each objID As ObjectId In btr
                                Dim acBlkSubSystem As DBObject = acTrans.GetObject(objID, OpenMode.ForRead)
                                If TypeOf acBlkSubSystem Is BlockReference Then
                                    Dim oBlockSubSystem As BlockReference = acBlkSubSystem
                                    ' For a dynamic block the name is read from its dynamic
                                    ' definition, so a port matches whichever block variant the
                                    ' reference currently uses.
                                    If oBlockSubSystem.IsDynamicBlock Then
                                        Dim oBtr As BlockTableRecord = acTrans.GetObject(oBlockSubSystem.DynamicBlockTableRecord, OpenMode.ForRead)
                                        sBlockName = oBtr.Name
                                    Else
                                        sBlockName = oBlockSubSystem.Name
                                    End If
                                    If sBlockName.ToLowerInvariant = SymbolPortBlockName.ToLowerInvariant Then
                                        Dim AttRefCol As Collection = New Collection
                                        Dim acAttColl As AttributeCollection = oBlockSubSystem.AttributeCollection
                                        For Each AttObjID As ObjectId In acAttColl
                                            Dim AttRefID As ObjectId = AttObjID
                                            Dim AttRef As AttributeReference = acTrans.GetObject(AttRefID, OpenMode.ForRead)
                                            If AttRef.Tag.ToLowerInvariant = SymbolPortNameTag.ToLowerInvariant Then
                                                AttRef.UpgradeOpen()
                                                AttRef.Invisible = Not ShowPortName
                                            End If
                                        Next
                                    End If
                                End If
                            Next
                            ' Marking graphics modified needs write access, so the reference is
                            ' upgraded first and downgraded afterwards. This makes the reference
                            ' redraw after attributes inside its definition changed.
                            If oBlockReference.IsWriteEnabled = False Then oBlockReference.UpgradeOpen()
                            oBlockReference.RecordGraphicsModified(True)
                            oBlockReference.DowngradeOpen()
                        End If
                    End If
                End If
            Next
            ' The outer subsystem is redrawn the same way after everything inside it has been
            ' processed.
            If oSubSystem.IsWriteEnabled = False Then oSubSystem.UpgradeOpen()
            oSubSystem.RecordGraphicsModified(True)
            oSubSystem.DowngradeOpen()
        Catch ex As Exception
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Public entry point. One transaction and one document lock cover every symbol in the
    ''' collection. Subsystems go to the recursive walk, and plain symbols are handled inline with
    ''' the same copy-then-toggle steps.
    ''' </summary>
    Public Sub ShowHidePortName(ByVal SymbolsObjID As ObjectIdCollection, ByVal ShowPortName As Boolean)
        Dim acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction
        ' A ProtectedAutoWrite lock lets the database be changed when this runs outside a command.
        Dim docLock As DocumentLock = acDoc.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
        Try
            For Each SymbolObjID As ObjectId In SymbolsObjID

                If oSymbolProperty.IsValidSubSystem(SymbolObjID) Then
                    ShowHidePortNameSubSystem(acTrans, ShowPortName, SymbolObjID)
                Else
                    Dim oSymbol As BlockReference = acTrans.GetObject(SymbolObjID, OpenMode.ForRead)
                    Dim btr As BlockTableRecord = acTrans.GetObject(oSymbol.BlockTableRecord, OpenMode.ForWrite)
                    Dim blkRefs As ObjectIdCollection = btr.GetBlockReferenceIds(True, False)
                    ' Copies a shared definition so that hiding or showing labels affects only
                    ' this insertion.
                    If blkRefs.Count > 1 Then
                        Dim tmpDb As Database = acDoc.Database.Wblock(btr.ObjectId)
                        Dim oid As ObjectId = acDoc.Database.Insert(String.Empty, tmpDb, True)
                        oSymbol.UpgradeOpen()
                        oSymbol.BlockTableRecord = oid
                        btr = acTrans.GetObject(oid, OpenMode.ForWrite)
                        btr.Name = Guid.NewGuid.ToString()
                        tmpDb.Dispose()
                    End If
                    Dim sBlockName As String = ""
                    For Each objID As ObjectId In btr
                        Dim acBlkObj As DBObject = acTrans.GetObject(objID, OpenMode.ForRead)
                        If TypeOf acBlkObj Is BlockReference Then
                            Dim oBlockReference As BlockReference = acBlkObj
                            If oBlockReference.IsDynamicBlock Then
                                Dim oBtr As BlockTableRecord = acTrans.GetObject(oBlockReference.DynamicBlockTableRecord, OpenMode.ForRead)
                                sBlockName = oBtr.Name
                            Else
                                sBlockName = oBlockReference.Name
                            End If
                            ' The name is upper-cased against the upper-case constant, which makes
                            ' the match case-insensitive.
                            If sBlockName.ToUpperInvariant = SymbolPortBlockName Then
                                Dim AttRefCol As Collection = New Collection
                                Dim acAttColl As AttributeCollection = oBlockReference.AttributeCollection
                                For Each AttObjID As ObjectId In acAttColl
                                    Dim AttRefID As ObjectId = AttObjID
                                    Dim AttRef As AttributeReference = acTrans.GetObject(AttRefID, OpenMode.ForRead)
                                    If AttRef.Tag.ToUpperInvariant() = SymbolPortNameTag Then
                                        AttRef.UpgradeOpen()
                                        AttRef.Invisible = Not ShowPortName
                                    End If
                                Next
                            End If
                        End If
                    Next
                    If oSymbol.IsWriteEnabled = False Then oSymbol.UpgradeOpen()
                    oSymbol.RecordGraphicsModified(True)
                    oSymbol.DowngradeOpen()
                End If
            Next
            ' Changes are committed only after every symbol is done. An exception raised here
            ' aborts all changes made in this call.
            acTrans.Commit()
        Catch ex As Exception
            acTrans.Abort()
        Finally
            docLock.Dispose()
            acTrans.Dispose()
        End Try

    End Sub
#End Region
    ''' <summary>
    ''' Strict XY containment test against the reference's best-fit extents, with Z ignored. With
    ''' extents (0,0)-(10,5), the point (5,2) gives True, while (10,2) lies on the edge and gives
    ''' False.
    ''' </summary>
    Private Function AttRefPosIn(bref As BlockReference, ByVal attpos As Point3d) As Boolean
        Dim bExtents As Extents3d = bref.GeometryExtentsBestFit

        If bExtents.MinPoint.X < attpos.X And attpos.X < bExtents.MaxPoint.X Then
            If bExtents.MinPoint.Y < attpos.Y And attpos.Y < bExtents.MaxPoint.Y Then
                Return True
            End If
        End If

        Return False
    End Function
    ''' <summary>
    ''' Rotates a symbol by RotationAngle degrees. Its definition's entities are turned about the
    ''' block origin, texts are counter-rotated, and the insertion is moved so its extents centre
    ''' stays put. blkRef must already be open for write, because its BlockTableRecord is reassigned
    ''' without upgrading.
    ''' </summary>
    Public Shared Sub RotateSymbol(ByVal acTrans As Transaction, ByVal blkRef As BlockReference, _
        ByVal RotationAngle As Double)
        Dim blkExtents As Extents3d = blkRef.GeometryExtentsBestFit()
        Dim acDoc As Autodesk.AutoCAD.ApplicationServices.Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim btr As BlockTableRecord = acTrans.GetObject(blkRef.BlockTableRecord, OpenMode.ForRead)
        Dim center As Point3d = blkRef.GeometryExtentsBestFit.MaxPoint
        Dim centerMin As Point3d = blkRef.GeometryExtentsBestFit.MinPoint
        ' Centre of the extents before rotation, with Z set to 0. For example, min (2,4) and max
        ' (10,8) give (6,6,0).
        Dim centerPoint As New Point3d(centerMin.X + (center.X - centerMin.X) / 2, centerMin.Y + (center.Y - centerMin.Y) / 2, 0)
        Dim blkRefs As ObjectIdCollection = btr.GetBlockReferenceIds(True, False)

        ' The definition is copied when shared, so rotating it leaves other insertions unchanged.
        If blkRefs.Count > 1 Then
            Dim tmpDb As Database = acDoc.Database.Wblock(btr.ObjectId)
            Dim oid As ObjectId = acDoc.Database.Insert(String.Empty, tmpDb, True)
            blkRef.BlockTableRecord = oid
            btr = acTrans.GetObject(oid, OpenMode.ForWrite)
            btr.Name = Guid.NewGuid.ToString()
            tmpDb.Dispose()
        End If
        If btr.IsWriteEnabled = False Then btr.UpgradeOpen()
        ' Converts degrees to radians, so 90 becomes π/2 ≈ 1.5708.
        RotationAngle = 2 * Math.PI / 360 * RotationAngle
        Dim angleToRotate As Double = RotationAngle
        Dim normal As Vector3d = New Vector3d(0, 0, 1)
        Dim origin As Point3d = New Point3d
        ' Rotation about the Z axis through the definition's origin in block coordinates. Any
        ' drift of the centre is removed at the end.
        Dim oTransform As Matrix3d = Matrix3d.Rotation(angleToRotate, normal, origin)
        Dim it As BlockTableRecordEnumerator = btr.GetEnumerator()
        While it.MoveNext()
            Dim ent As Entity = acTrans.GetObject(it.Current, OpenMode.ForWrite)
            If TypeOf ent Is AttributeReference = False Then
                ent.TransformBy(oTransform)
                ' A nested reference's transform also carries its attributes round, so each
                ' attribute has the angle subtracted from its rotation to keep its net angle. Its
                ' bounds before and after the change go to GetLocationAfterReset to get the new
                ' position.
                If TypeOf ent Is BlockReference Then
                    Dim oBlockReference As BlockReference = ent
                    Dim AttRefCol As Collection = New Collection
                    Dim acAttColl As AttributeCollection = oBlockReference.AttributeCollection
                    For Each objID As ObjectId In acAttColl
                        Dim AttRefID As ObjectId = objID
                        Dim AttRef As AttributeReference = acTrans.GetObject(AttRefID, OpenMode.ForWrite)
                        Dim rotatedAttBound = MiscMethods.AttributeBounds(AttRef)
                        AttRef.Rotation = AttRef.Rotation - RotationAngle
                        Dim attBound = MiscMethods.AttributeBounds(AttRef)
                        AttRef.Position = GetLocationAfterReset(AttRef.Position, rotatedAttBound, attBound)
                    Next

                ElseIf TypeOf ent Is MText Then
                    Dim oMText As MText = ent
                    ' Added condition to check for empty texts 22oct2009  '
                    If oMText.Text.Trim <> String.Empty Then
                        ' Added to correct the position of the MText
                        Try
                            ' The extents are taken before the rotation changes, so
                            ' GetLocationAfterReset gets both the old and the new bounds.
                            Dim textExt As Extents3d = GetMTextExtents(oMText)
                            oMText.Rotation = oMText.Rotation - RotationAngle
                            oMText.Location = GetLocationAfterReset(oMText.Location, textExt, GetMTextExtents(oMText))
                        Catch ex As Exception

                        End Try
                    End If
                ElseIf TypeOf ent Is DBText Then
                    Dim text As DBText = ent
                    ' Adding safeguard for empty attributes
                    If text.TextString.Trim <> String.Empty Then
                        Try
                            ' Bounds of the single-line text before its rotation is reset. A
                            ' failure leaves this text rotated with the symbol.
                            Dim textExt As Extents3d = ent.GeometricExtents
                            text.Rotation = text.Rotation - RotationAngle
                            text.Position = GetLocationAfterReset(text.Position, textExt, ent.GeometricExtents)
                        Catch ex As Exception

                        End Try
                    End If
                End If
            Else
                Dim oAttRef As AttributeReference = ent
                ' Attributes tagged ITEM#, in any case, are neither rotated nor repositioned.
                If oAttRef.Tag.ToUpperInvariant <> "ITEM#" Then
                    oAttRef.TransformBy(oTransform)
                    Dim rotatedAttBound = MiscMethods.AttributeBounds(oAttRef)

                    oAttRef.Rotation = oAttRef.Rotation - RotationAngle
                    Dim attBound = MiscMethods.AttributeBounds(oAttRef)
                    oAttRef.Position = GetLocationAfterReset(oAttRef.Position, rotatedAttBound, attBound)
                End If
            End If
        End While
        ' Re-oriented text of the Solenoid alphanumeric 07Dec2009 '
        Dim UCS As Matrix3d = acDoc.Editor.CurrentUserCoordinateSystem
        ' The UCS Z axis is the axis for turning the solenoid attributes below.
        Dim ocs As CoordinateSystem3d = UCS.CoordinateSystem3d
        ' Attributes on the insertion itself are not touched by the definition loop. Only tags
        ' containing "Solenoid" together with "Function" or "ID" are moved, and the match is
        ' case-sensitive, so "SolenoidA_ID" qualifies while "SOLENOID_ID" does not.
        Dim oBRAattCol As AttributeCollection = blkRef.AttributeCollection
        For Each oBRAattID As ObjectId In oBRAattCol

            If oBRAattID.IsErased = False Then
                Dim AttRef As AttributeReference = acTrans.GetObject(oBRAattID, OpenMode.ForWrite)
                If AttRef.Tag.Trim.Contains("Solenoid") Then
                    If AttRef.Tag.Trim.Contains("Function") Or AttRef.Tag.Trim.Contains("ID") Then
                        Dim rotPrev As Double = AttRef.Rotation
                        ' Swings the attribute about the pre-rotation centre, then restores its
                        ' previous angle, so the label moves with the symbol while its orientation
                        ' is unchanged.
                        AttRef.TransformBy(Matrix3d.Rotation(RotationAngle, ocs.Zaxis, centerPoint))
                        Dim rotatedAttBound = MiscMethods.AttributeBounds(AttRef)
                        AttRef.Rotation = rotPrev
                        Dim attBound = MiscMethods.AttributeBounds(AttRef)
                        AttRef.Position = GetLocationAfterReset(AttRef.Position, rotatedAttBound, attBound)
                    End If
                End If
            End If
        Next
        blkRef.BlockTableRecord = btr.ObjectId
        btr.Dispose()
        center = blkRef.GeometryExtentsBestFit.MaxPoint
        centerMin = blkRef.GeometryExtentsBestFit.MinPoint
        Dim newCenterPoint As New Point3d(centerMin.X + (center.X - centerMin.X) / 2, centerMin.Y + (center.Y - centerMin.Y) / 2, 0)
        ' Moves the insertion by the vector from the new centre to the old one. For example, an
        ' old centre of (6,6) and a new centre of (4,7) shift the position by (2,-1).
        blkRef.Position = blkRef.Position.TransformBy(Matrix3d.Displacement(newCenterPoint.GetVectorTo(centerPoint)))
        UpdateFlipXData(blkRef, acTrans, False, False, True)
    End Sub

    ''' <summary>
    ''' Builds text extents from two of the MText bounding points after converting them to UCS. If
    ''' that throws, for example because fewer points come back, the extents fall back to
    ''' GeometricExtents.
    ''' </summary>
    Private Shared Function GetMTextExtents(ByVal oText As MText) As Extents3d
        Try
            Dim mExtens As Extents3d = New Extents3d
            Dim oPointCol As Point3dCollection = oText.GetBoundingPoints()
            oPointCol = TransformPointWCStoUCS(oPointCol)  ' Transforms the WCS settings to the UCS setting '
            mExtens = New Extents3d(oPointCol.Item(1), oPointCol.Item(2))  ' Extents3d(BottomLeft,  BotomRight) '
            Return mExtens
        Catch ex As Exception
            Return oText.GeometricExtents
        End Try
    End Function
    Private Shared Function TransformPointWCStoUCS(ByVal opointcol As Autodesk.AutoCAD.Geometry.Point3dCollection) As Point3dCollection
        Dim ntPointCol As Point3dCollection = New Point3dCollection
        Dim aed As Editor = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor
        Dim ucsmatrix As Matrix3d
        ' This function transformes the points in WCS settings to UCS settings. USCPoint = WCSPoint * Inverse(USC Matix settings)
        ucsmatrix = aed.CurrentUserCoordinateSystem.Inverse
        ' With an identity UCS the same collection is returned unchanged. Otherwise a new
        ' collection holds each point multiplied by the inverse UCS matrix.
        If aed.CurrentUserCoordinateSystem = Matrix3d.Identity = True Then
            Return opointcol
        Else
            For Each onepoint As Point3d In opointcol
                ntPointCol.Add(onepoint.TransformBy(ucsmatrix))
            Next
        End If
        Return ntPointCol
    End Function

    ''' <summary>
    ''' Same strict XY containment test as AttRefPosIn, but against extents supplied by the caller.
    ''' Because it is Shared, it needs no instance.
    ''' </summary>
    Public Shared Function AttrefPoscheck(ByVal bExtents As Extents3d, _
                                          ByVal attPos As Point3d) As Boolean
        If bExtents.MinPoint.X < attPos.X And attPos.X < bExtents.MaxPoint.X Then
            If bExtents.MinPoint.Y < attPos.Y And attPos.Y < bExtents.MaxPoint.Y Then
                Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' The parameters oSymbolProperty and acDoc hide the class fields of the same names, so the
    ''' passed objects are the ones used. The symbol is opened read-only in a short transaction of
    ''' its own.
    ''' </summary>
    Friend Function ReadSymbolAccessories(ByVal oSymbolProperty As SymbolProperty, ByVal SymbolId As ObjectId,
                                          acDoc As Document) As HyDrawSystem.Accessories
        Dim oAccessories As HyDrawSystem.Accessories = Nothing
        Dim acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction()
        Try

            ' If the id cannot be opened, or ReadAccessory throws, the transaction is aborted and
            ' Nothing is returned.
            Dim oSymbol As Entity = acTrans.GetObject(SymbolId, OpenMode.ForRead)

            oAccessories = oSymbolProperty.ReadAccessory(oSymbol)

            acTrans.Commit()
        Catch ex As Exception
            acTrans.Abort()
        Finally
            acTrans.Dispose()
        End Try
        Return oAccessories
    End Function

End Class
End Namespace

Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.ApplicationServices
Imports HyDrawSystem
Imports ObvaRia
Namespace Global.HyDrawCAD_CommonFunction

Partial Public Class CCommand

    ''' <summary>
    ''' Redraws balloons for a subsystem: first for the subsystem reference itself (IsSubsystem
    ''' False), then for every block reference and polyline inside its block definition (IsSubsystem
    ''' True). All of this runs in one transaction that is committed only if no step throws. On any
    ''' exception the transaction is aborted and the exception is not rethrown.
    ''' </summary>
    Public Sub RotateBalloonsForSubSystem(ByVal acDoc As Document, _
                              ByVal oSubSysBlkRef As BlockReference)
        Dim acCurDB As Database
        acCurDB = acDoc.Database

        Using acTrans As Transaction = acCurDB.TransactionManager.StartTransaction()
            Try
                ' The caller passes the reference open for read. It is upgraded here so the
                ' balloon drawing below can modify it.
                oSubSysBlkRef.UpgradeOpen()
                Call ModifySingleSymbolsBalloons(acDoc, oSubSysBlkRef, oSymbolProperty, False)
                ' Read access is enough, because the loop only visits member entities and hands
                ' their ids to the drawing helpers.
                Dim oSubSystemRecord As BlockTableRecord = acTrans.GetObject(oSubSysBlkRef.BlockTableRecord, OpenMode.ForRead)
                Dim oSubSystemEntity As BlockTableRecordEnumerator = oSubSystemRecord.GetEnumerator()
                While oSubSystemEntity.MoveNext
                    Dim oEntity As Entity = acTrans.GetObject(oSubSystemEntity.Current, OpenMode.ForRead)
                    ' Only block references and polylines are passed on. Every other member type
                    ' is skipped.
                    If TypeOf oEntity Is BlockReference Then
                        Dim oChildBlkRef As BlockReference = oEntity
                        Call ModifySingleSymbolsBalloons(acDoc, oChildBlkRef, oSymbolProperty, True)
                    ElseIf TypeOf oEntity Is Polyline Then
                        Dim oPLine As Polyline = oEntity
                        Call ModifySingleSymbolsBalloons(acDoc, oPLine, oSymbolProperty, True)
                    End If
                End While
                oSubSystemRecord.Dispose()
                ' Regenerates the editor view so the redrawn balloons appear.
                acDoc.Editor.Regen()
                acTrans.Commit()
            Catch ex As Exception
                ' Rolls back every change made in this transaction, including balloons already
                ' drawn for earlier members.
                acTrans.Abort()
            End Try
        End Using
    End Sub
    ''' <summary>
    ''' Draws the item balloon and accessory balloons of one entity. IsSubsystem selects the child
    ''' variants of the drawing calls. Envelope symbols get a balloon only as subsystem children, so
    ''' with IsSubsystem False an envelope's own balloon is left untouched. Any exception is
    ''' swallowed, so one failing entity does not stop the caller's loop.
    ''' </summary>
    Private Sub ModifySingleSymbolsBalloons(ByVal acDoc As Document, _
                       ByVal oEntity As Entity, _
                       ByVal SymbolProperty As SymbolProperty, _
                       ByVal IsSubsystem As Boolean)
        Try
            ' Entities that are not valid symbols skip the item balloon but still go through the
            ' accessory pass below.
            If SymbolProperty.IsValidSymbol(oEntity) Then
                If SymbolProperty.IsEnvelope(oEntity) Then
                    If IsSubsystem Then
                        SymbolProperty.DrawRotatedEnvelopeBalloonForChild(oEntity.ObjectId)
                    End If
                Else
                    If IsSubsystem Then
                        SymbolProperty.DrawRotatedBalloonForSubsystemChild(oEntity.ObjectId)
                    Else
                        ' IsSubsystem is always False in this branch.
                        SymbolProperty.DrawBalloon(oEntity.ObjectId, IsSubsystem)
                    End If
                End If
            End If
            'draws or deletes AccessoryID balloons based on ID visibility.
            Dim oAccessory As New Accessories
            ' The Accessories created above is replaced by this result. A Nothing result means no
            ' accessory balloons are touched.
            oAccessory = ReadSymbolAccessories(SymbolProperty, oEntity.ObjectId, acDoc)

            If Not oAccessory Is Nothing Then
                ' Each accessory is keyed by "AccessoryID" plus its zero-based index; for example,
                ' three accessories give AccessoryID0, AccessoryID1 and AccessoryID2.
                For i As Integer = 0 To oAccessory.Count - 1
                    If TypeOf oEntity Is BlockReference Then
                        'only add balloon if it is visible in the drawing
                        If SymbolProperty.IsAccessoryIDVisible(oEntity.ObjectId) Then
                            If IsSubsystem Then
                                SymbolProperty.DrawAccssryBalloonForSubsystemChild(oEntity.ObjectId, "AccessoryID" + i.ToString)
                            Else
                                SymbolProperty.DrawAccssryBalloon(oEntity.ObjectId, "AccessoryID" + i.ToString, False)
                            End If
                        Else
                            ' When IDs are hidden, the overload with a leading True flag is used,
                            ' and IsSubsystem is passed through instead of choosing a separate
                            ' child method.
                            SymbolProperty.DrawAccssryBalloon(oEntity.ObjectId, True, "AccessoryID" + i.ToString, IsSubsystem)
                        End If
                    ElseIf TypeOf oEntity Is Polyline And SymbolProperty.IsEnvelope(oEntity) Then
                        ' Envelope visibility is tested only on AccessoryID0, so the first
                        ' accessory's state decides for every index.
                        If SymbolProperty.IsEnvelopeAccessoryVisible(oEntity.ObjectId, "AccessoryID0") Then
                            SymbolProperty.DrawAccssryBalloon(oEntity.ObjectId, _
                                                              True, "AccessoryID" + i.ToString, _
                                                              IsSubsystem)
                        End If
                    End If
                Next
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Rotates a subsystem's contents by RotationAngle degrees about the definition's origin while
    ''' keeping texts and attributes at their previous angle. It then moves the reference so the
    ''' centre of its extents stays put, and records the rotation in the FlipAndRotate XData. The
    ''' caller supplies the transaction and a reference that can be written, since its definition id
    ''' and position are reassigned.
    ''' </summary>
    Private Sub RotateSubSystem(ByVal acTrans As Transaction, ByVal blkRef As BlockReference, ByVal RotationAngle As Double)
        Dim btr As BlockTableRecord
        btr = acTrans.GetObject(blkRef.BlockTableRecord, OpenMode.ForRead)
        Dim MaxPnt As Point3d = blkRef.GeometryExtentsBestFit.MaxPoint
        Dim MinPnt As Point3d = blkRef.GeometryExtentsBestFit.MinPoint
        ' Centre of the best-fit extents before rotation, with z forced to 0. For example, extents
        ' (0,0)-(10,4) give (5,2). This point is restored at the end.
        Dim AvgRefPnt As New Point3d(MinPnt.X + (MaxPnt.X - MinPnt.X) / 2, MinPnt.Y + (MaxPnt.Y - MinPnt.Y) / 2, 0)
        'check if the block rederence record and make it is no longer an anonymous block
        If btr.GetBlockReferenceIds(True, False).Count > 0 Then
            ' A new GUID string is used as the name, so the copy does not clash with an existing
            ' block name.
            Dim btrName As String = System.Guid.NewGuid.ToString
            Dim acCurDB As Database
            acCurDB = acDoc.Database
            Dim myBlock As Database = acCurDB.Wblock(btr.ObjectId)
            Dim myId As ObjectId = acCurDB.Insert(String.Empty, myBlock, True)
            blkRef.BlockTableRecord = myId
            btr = acTrans.GetObject(myId, OpenMode.ForWrite)
            btr.Name = btrName
            ' The temporary database is disposed once its contents have been inserted into
            ' acCurDB.
            myBlock.Dispose()
        End If
        'open the block table record for write
        If btr.IsWriteEnabled = False Then btr.UpgradeOpen()
        'create transform matrix
        RotationAngle = (Math.PI / 180) * RotationAngle
        ' RotationAngle is now in radians, so 90 becomes π/2. The matrix turns about the Z axis
        ' through the definition's origin, not the subsystem's centre, which is why the
        ' translation at the end is needed.
        Dim oTfMatrix As Matrix3d = Matrix3d.Rotation(RotationAngle, _
                                                      New Vector3d(0, 0, 1), _
                                                      New Point3d(0, 0, 0))
        Dim btrEnts As BlockTableRecordEnumerator = btr.GetEnumerator()
        While btrEnts.MoveNext
            Dim oEntity As Entity
            oEntity = acTrans.GetObject(btrEnts.Current, OpenMode.ForWrite)
            ' Attribute references found directly among the definition's entities go to the Else
            ' branch. Everything else is first rotated with the matrix.
            If Not TypeOf oEntity Is AttributeReference Then
                Call oEntity.TransformBy(oTfMatrix)
                If TypeOf oEntity Is BlockReference Then
                    Dim oBlkRef As BlockReference = oEntity
                    ' Valid child symbols get their own definition copied and their texts turned
                    ' back by RotateSubSystemChildEntity before their attributes are handled here.
                    If oSymbolProperty.IsValidSymbol(oBlkRef) Then
                        Call RotateSubSystemChildEntity(acTrans, oBlkRef, RotationAngle)
                    End If
                    Dim attCol As AttributeCollection = oBlkRef.AttributeCollection
                    For Each objID As ObjectId In attCol
                        ' TransformBy on the block reference also turned its attributes, so
                        ' subtracting the angle brings, for example, a text at 0 back to 0.
                        ' GetLocationAfterReset then shifts Position using the bounds measured
                        ' before and after.
                        Dim oAttrRef As AttributeReference = acTrans.GetObject(objID, OpenMode.ForWrite)
                        'store original extents for the attribute refrence
                        Dim originalext As Extents3d = MiscMethods.AttributeBounds(oAttrRef)
                        oAttrRef.Rotation = oAttrRef.Rotation - RotationAngle
                        Dim newext As Extents3d = MiscMethods.AttributeBounds(oAttrRef)
                        oAttrRef.Position = GetLocationAfterReset(oAttrRef.Position, originalext, newext)
                    Next
                ElseIf TypeOf oEntity Is MText Then
                    Dim oMText As MText = oEntity
                    ' Blank MText is skipped. A failure measuring or moving one text is swallowed
                    ' so the loop continues.
                    If oMText.Text.Trim <> String.Empty Then
                        Try
                            Dim ext1 As Extents3d = GetMTextExtents(oMText)
                            'rotate the MText
                            oMText.Rotation = oMText.Rotation - RotationAngle
                            'translate the MText to the reference point
                            oMText.Location = GetLocationAfterReset(oMText.Location, ext1, GetMTextExtents(oMText))
                        Catch ex As Exception

                        End Try
                    End If
                ElseIf TypeOf oEntity Is DBText Then
                    Dim oDBtext As DBText = oEntity
                    If oDBtext.TextString.Trim <> String.Empty Then
                        Try
                            'store original extents for the text
                            Dim originalext As Extents3d = oDBtext.GeometricExtents
                            ' Same counter-rotation as for MText, measured with GeometricExtents
                            ' instead of MiscMethods.AttributeBounds.
                            oDBtext.Rotation = oDBtext.Rotation - RotationAngle
                            oDBtext.Position = GetLocationAfterReset(oDBtext.Position, originalext, oDBtext.GeometricExtents)
                        Catch ex As Exception

                        End Try
                    End If
                End If
            Else
                Dim oAttrRef As AttributeReference = oEntity
                ' Attributes tagged ITEM#, in any letter case, are left unchanged.
                If oAttrRef.Tag.ToUpperInvariant = "ITEM#" Then
                    'This has already been rotated and translated
                Else
                    ' Other attributes are rotated with the matrix and then turned back, so their
                    ' position follows the subsystem while their text keeps its angle.
                    Call oAttrRef.TransformBy(oTfMatrix)
                    Dim originalext As Extents3d = MiscMethods.AttributeBounds(oAttrRef)
                    oAttrRef.Rotation = oAttrRef.Rotation - RotationAngle
                    Dim newext As Extents3d = MiscMethods.AttributeBounds(oAttrRef)
                    oAttrRef.Position = GetLocationAfterReset(oAttrRef.Position, originalext, newext)
                End If
            End If
        End While
        Dim SecondExt As Extents3d = blkRef.GeometricExtents
        ' Reassigning the definition id makes the reference show the rotated contents before its
        ' extents are measured again.
        blkRef.BlockTableRecord = btr.ObjectId
        btr.Dispose()
        ' Centre after rotation. The vector from this centre back to AvgRefPnt moves Position; for
        ' example, before (5,2) and after (-2,5) give a displacement of (7,-3).
        MaxPnt = blkRef.GeometryExtentsBestFit.MaxPoint
        MinPnt = blkRef.GeometryExtentsBestFit.MinPoint
        'calculate displacement after rotation
        Dim AvgRefPnt2 As New Point3d(MinPnt.X + (MaxPnt.X - MinPnt.X) / 2, _
                                      MinPnt.Y + (MaxPnt.Y - MinPnt.Y) / 2, _
                                      0)
        'translate using the displacement
        blkRef.Position = blkRef.Position.TransformBy(Matrix3d.Displacement(AvgRefPnt2.GetVectorTo(AvgRefPnt)))
        ' Converted back to degrees, so the stored angle is in degrees.
        RotationAngle = RotationAngle * 180 / Math.PI
        ' Only the rotation flag is set, so this angle is added to any angle already stored.
        UpdateFlipXDataForSubSystem(blkRef, acTrans, False, False, True, RotationAngle)
    End Sub
    ''' <summary>
    ''' Rebuilds the FlipAndRotate XData on blkRef. The first four 1040 values, in stored order, are
    ''' read as horizontal flip, vertical flip, Y-direction flip and accumulated angle. For a
    ''' rotation, the new angle is the stored angle plus RotationAngle, so 90 plus 90 gives 180.
    ''' Without earlier XData, the four arguments are written as given. The application name is
    ''' registered first if it is missing, since XData needs a registered application.
    ''' </summary>
    Private Sub UpdateFlipXDataForSubSystem(ByRef blkRef As BlockReference, ByVal oTrans As Transaction, ByVal IsFHorizontal As Boolean, ByVal IsFvertical As Boolean, ByVal IsRotation As Boolean, ByVal RotationAngle As Double)
        'Add new record to XData
        Dim xDataType As ResultBuffer = blkRef.GetXDataForApplication("FlipAndRotate")
        Dim IsFHorizontalFlipped As Boolean
        Dim IsFVerticalFlipped As Boolean
        Dim IsFlippedYDir As Boolean
        Dim RotAngle As Double
        If Not xDataType Is Nothing Then
            Dim i As Integer
            i = 0
            For Each oTypedValue As TypedValue In xDataType
                ' Only 1040 values are counted. i tracks their order, and values after the fourth
                ' are ignored.
                If oTypedValue.TypeCode = 1040 Then
                    If i = 0 Then
                        IsFHorizontalFlipped = CBool(oTypedValue.Value)
                    ElseIf i = 1 Then
                        IsFVerticalFlipped = CBool(oTypedValue.Value)
                    ElseIf i = 2 Then
                        IsFlippedYDir = CBool(oTypedValue.Value)
                    ElseIf i = 3 Then
                        RotAngle = CDbl(oTypedValue.Value)
                    End If
                    i = i + 1
                End If
            Next
            xDataType = New ResultBuffer
            xDataType.Add(New TypedValue(1001, "FlipAndRotate"))
            ' Horizontal toggle: the flag becomes True, unless it was True with neither other flag
            ' set, in which case it becomes False.
            If IsFHorizontal = True Then
                If IsFHorizontalFlipped = True Then
                    If IsFVerticalFlipped Or IsFlippedYDir Then
                        xDataType.Add(New TypedValue(1040, True))
                    Else
                        xDataType.Add(New TypedValue(1040, False))
                    End If
                Else
                    xDataType.Add(New TypedValue(1040, True))
                End If

                xDataType.Add(New TypedValue(1040, IsFVerticalFlipped))
                xDataType.Add(New TypedValue(1040, IsFlippedYDir))
                xDataType.Add(New TypedValue(1040, RotAngle))
            End If
            ' The same toggle is applied to the vertical flag, checked against the horizontal and
            ' Y-direction flags.
            If IsFvertical = True Then
                xDataType.Add(New TypedValue(1040, IsFHorizontalFlipped))
                If IsFVerticalFlipped Then
                    If IsFHorizontalFlipped Or IsFlippedYDir Then
                        xDataType.Add(New TypedValue(1040, True))
                    Else
                        xDataType.Add(New TypedValue(1040, False))
                    End If
                Else
                    xDataType.Add(New TypedValue(1040, True))
                End If

                xDataType.Add(New TypedValue(1040, IsFlippedYDir))
                xDataType.Add(New TypedValue(1040, RotAngle))
            End If
            If IsRotation = True Then
                xDataType.Add(New TypedValue(1040, IsFHorizontalFlipped))
                xDataType.Add(New TypedValue(1040, IsFVerticalFlipped))
                ' For a rotation, the third flag is toggled by the same rule and the angle
                ' accumulates.
                If IsFlippedYDir Then
                    If IsFHorizontalFlipped Or IsFVerticalFlipped Then
                        xDataType.Add(New TypedValue(1040, True))
                    Else
                        xDataType.Add(New TypedValue(1040, False))
                    End If
                Else
                    xDataType.Add(New TypedValue(1040, True))
                End If

                xDataType.Add(New TypedValue(1040, RotAngle + RotationAngle))
            End If

        Else
            ' With no earlier record, the Boolean arguments are stored directly and RotationAngle
            ' becomes the starting angle.
            xDataType = New ResultBuffer
            xDataType.Add(New TypedValue(1001, "FlipAndRotate"))
            xDataType.Add(New TypedValue(1040, IsFHorizontal))
            xDataType.Add(New TypedValue(1040, IsFvertical))
            xDataType.Add(New TypedValue(1040, IsRotation))
            xDataType.Add(New TypedValue(1040, RotationAngle))
        End If

        'Check for RegAppTable
        Dim regat As RegAppTable
        ' Uses the acDoc field's database. The table is opened for write so a record can be added.
        regat = acDoc.Database.RegAppTableId.GetObject(OpenMode.ForWrite)
        ' AsArray(0) is the 1001 entry holding "FlipAndRotate", which both branches above add
        ' first.
        If regat.Has(xDataType.AsArray(0).Value) = False Then
            Dim regatr As New RegAppTableRecord
            regatr.Name = xDataType.AsArray(0).Value
            regat.Add(regatr)
            ' The new record must be added to the transaction so it is committed along with it.
            oTrans.AddNewlyCreatedDBObject(regatr, True)
        End If

        ' Replaces this application's XData on the reference with the rebuilt buffer.
        blkRef.XData = xDataType
    End Sub
    ''' <summary>
    ''' Turns back the texts of one child symbol inside a rotated subsystem. The child was already
    ''' rotated with the subsystem, so every nonblank MText, DBText and nested block attribute in
    ''' its definition has its rotation reduced by RotationAngle (in radians) and is repositioned by
    ''' GetLocationAfterReset. When the definition has references, it is first copied under a GUID
    ''' name, so other inserts of the symbol stay unchanged.
    ''' </summary>
    Private Sub RotateSubSystemChildEntity(ByVal acTrans As Transaction, ByVal chBlkRef As BlockReference, ByVal RotationAngle As Double)
        Dim btr As BlockTableRecord
        ' Opened for write so its entities can be changed. It is replaced by the copy below when
        ' one is made.
        btr = acTrans.GetObject(chBlkRef.BlockTableRecord, OpenMode.ForWrite)
        Dim MaxPnt As Point3d = chBlkRef.GeometryExtentsBestFit.MaxPoint
        Dim MinPnt As Point3d = chBlkRef.GeometryExtentsBestFit.MinPoint
        Dim AvgRefPnt As New Point3d(MinPnt.X + (MaxPnt.X - MinPnt.X) / 2, MinPnt.Y + (MaxPnt.Y - MinPnt.Y) / 2, 0)

        Dim attCol As AttributeCollection = chBlkRef.AttributeCollection
        Dim dicAttrTagStatus As New Dictionary(Of String, Boolean)
        Dim dicAttrTagLocation As New Dictionary(Of String, Point3d)
        Dim ent As Entity

        ' Records each attribute's tag and position. A duplicate tag keeps the values of its last
        ' attribute.
        For Each objID As ObjectId In attCol
            ent = acTrans.GetObject(objID, OpenMode.ForRead)
            If TypeOf ent Is AttributeReference Then
                Dim oAttrRef As AttributeReference = ent
                dicAttrTagLocation(oAttrRef.Tag) = oAttrRef.Position
                ' AttRefPosIn's result for the attribute position is stored per tag.
                If AttRefPosIn(chBlkRef, oAttrRef.Position) Then
                    dicAttrTagStatus(oAttrRef.Tag) = True
                Else
                    dicAttrTagStatus(oAttrRef.Tag) = False
                End If
            End If
        Next
        'check if the block rederence record and make it is no longer an anonymous block
        If btr.GetBlockReferenceIds(True, False).Count > 0 Then
            Dim btrName As String = System.Guid.NewGuid.ToString
            Dim acCurDB As Database
            acCurDB = acDoc.Database
            Dim myBlock As Database = acCurDB.Wblock(btr.ObjectId)
            Dim myId As ObjectId = acCurDB.Insert(String.Empty, myBlock, True)
            chBlkRef.BlockTableRecord = myId
            btr = acTrans.GetObject(myId, OpenMode.ForWrite)
            btr.Name = btrName
            myBlock.Dispose()
        End If

        Dim btrEnts As BlockTableRecordEnumerator = btr.GetEnumerator()
        While btrEnts.MoveNext
            Dim oEntity As Entity = acTrans.GetObject(btrEnts.Current, OpenMode.ForWrite)
            ' Nested block references only have their nonblank attributes turned back; their
            ' geometry is not rotated.
            If TypeOf oEntity Is BlockReference Then
                Dim oBlkRef As BlockReference = oEntity
                Dim ColMText As New Collection
                Dim attColMText As AttributeCollection = oBlkRef.AttributeCollection
                For Each objID As ObjectId In attColMText
                    Dim oAttrRef As AttributeReference = acTrans.GetObject(objID, OpenMode.ForWrite)
                    If oAttrRef.TextString.Trim <> String.Empty Then
                        Dim ext As Extents3d = oAttrRef.GeometricExtents
                        oAttrRef.Rotation = oAttrRef.Rotation - RotationAngle
                        oAttrRef.Position = GetLocationAfterReset(oAttrRef.Position, ext, oAttrRef.GeometricExtents)
                    End If
                Next
            ElseIf TypeOf oEntity Is MText Then
                Dim oMText As MText = oEntity
                If oMText.Text.Trim <> String.Empty Then
                    Try
                        Dim ext1 As Extents3d = GetMTextExtents(oMText)
                        oMText.Rotation = oMText.Rotation - RotationAngle
                        oMText.Location = GetLocationAfterReset(oMText.Location, ext1, GetMTextExtents(oMText))
                    Catch ex As Exception

                    End Try
                End If
            ElseIf TypeOf oEntity Is DBText Then
                Dim oDBText As DBText = oEntity
                If oDBText.TextString.Trim <> String.Empty Then
                    Try
                        Dim ext As Extents3d = oDBText.GeometricExtents
                        oDBText.Rotation = oDBText.Rotation - RotationAngle
                        oDBText.Position = GetLocationAfterReset(oDBText.Position, ext, oDBText.GeometricExtents)
                    Catch ex As Exception

                    End Try
                End If
            End If


        End While
        Dim oTfMatrix As Matrix3d = Matrix3d.Rotation(RotationAngle, _
                                                      New Vector3d(0, 0, 1), _
                                                      New Point3d(0, 0, 0))
        Dim AttrColl As AttributeCollection = chBlkRef.AttributeCollection

        ' Attributes of the child reference itself, except ITEM# and empty text, are measured and
        ' passed to GetLocationAfterReset without any rotation change. Erased ids are skipped
        ' before opening.
        For Each objID As ObjectId In AttrColl
            If objID.IsErased = False Then
                Dim oAttrRef As AttributeReference = acTrans.GetObject(objID, OpenMode.ForWrite)
                If oAttrRef.Tag.ToUpperInvariant <> "ITEM#" And
                    oAttrRef.TextString <> "" Then
                    Dim originalext As Extents3d = oAttrRef.GeometricExtents
                    oAttrRef.Position = GetLocationAfterReset(oAttrRef.Position, originalext, oAttrRef.GeometricExtents)

                End If
            End If
        Next
    End Sub
End Class
End Namespace

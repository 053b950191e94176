Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.ApplicationServices
Imports System.Math
Imports HyDrawCAD2024_Utility.CUtility
Imports HyDrawCAD2024_Utility
Imports VestLocalization.LocalizationService
Imports HyDrawCAD.Commands.WorkingWithCustomProperties.WorkingWithCustomProperties
Imports ObvaRia.ConduitGeneration
Imports HyDrawCAD.Commands.CADObjects.Polyline
Imports HyDrawCAD.Commands.WorkingWithCustomProperties

Partial Public Class SymbolProperty


    ''' <summary>
    ''' Accessory labels form a chain: index 0 is stacked after ITEM#, and each later index
    ''' after the one below it, so indexes are expected to be added in order.
    ''' </summary>
    Public Sub AddAccessoryItemIDText(ByVal BlockRefObjID As ObjectId, ByVal AccessoryIndex As Integer, ByVal ItemID As String, ByVal TextHeight As Double, ByVal Show As Boolean)
        ' The tag for index 2 is AccessoryID2; the same tag is what the loop below looks for
        ' to update an existing label.
        Dim AttributeTag As String = strAccessoryID & AccessoryIndex 'itemID showing alignment point issue
        Dim PreItemIDTag As String = strItemIDTag
        ' With AccessoryIndex 3 the reference label is AccessoryID2; with 0 it stays ITEM#.
        If AccessoryIndex > 0 Then PreItemIDTag = strAccessoryID & (AccessoryIndex - 1)

        Dim DistancetoBeSpacedX As Double = 0
        Dim DistancetoBeSpacedY As Double = 0
        Dim prvItemIDWidth As Double = 0
        Dim prvItemIDHeight As Double = 0

        ' The lock is held for the whole transaction so the block reference and its definition
        ' can be opened for write.
        Using acDocument.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)

            Dim acTrans As Transaction = acDocument.Database.TransactionManager.StartTransaction()
            Try
                Dim acBlkRef As BlockReference = acTrans.GetObject(BlockRefObjID, OpenMode.ForWrite)
                Dim acBlkTblRec As BlockTableRecord = acTrans.GetObject(acBlkRef.BlockTableRecord, OpenMode.ForWrite)
                Dim itemidpnt As Point3d = New Point3d()
                Dim prvitemidpnt As Point3d = New Point3d()
                Dim AttributeDefObjId As AttributeDefinition = Nothing
                ' The definition is created with the accessory tag and a height divided by the
                ' reference's X scale, because text in the block definition is scaled again by
                ' the reference.
                If Not AtrbDefinitionExist(AttributeDefObjId, strItemIDTag, acBlkTblRec, acTrans) AndAlso Not AtrbDefinitionExist(AttributeDefObjId, AttributeTag, acBlkTblRec, acTrans) Then 'if AccessoryItemId attribute definiton is not exist
                    AttributeDefObjId = New AttributeDefinition
                    AttributeDefObjId.Tag = AttributeTag
                    AttributeDefObjId.Visible = True
                    AttributeDefObjId.TextString = ItemID
                    AttributeDefObjId.Position = New Point3d(1, 1, 0)
                    AttributeDefObjId.Height = TextHeight / acBlkRef.ScaleFactors.X 'UPDATED #396
                    AttributeDefObjId.Preset = True
                    AttributeDefObjId.Justify = AttachmentPoint.MiddleLeft
                    acBlkTblRec.AppendEntity(AttributeDefObjId)
                    acTrans.AddNewlyCreatedDBObject(AttributeDefObjId, True)
                End If
                Dim acAttrRef As AttributeReference = Nothing
                Dim bExistAccessoryItemID As Boolean = False
                ' One pass collects three things: the ITEM# reference to clone, the ITEM# and
                ' previous-label positions and sizes, and whether this accessory's label
                ' already exists.
                Dim oAttributeCollection As AttributeCollection = acBlkRef.AttributeCollection
                For Each acobjId As ObjectId In oAttributeCollection

                    Dim oattbrefNew As AttributeReference = acTrans.GetObject(acobjId, OpenMode.ForRead)
                    If oattbrefNew.Tag.ToUpperInvariant = strItemIDTag.ToUpperInvariant Then
                        acAttrRef = oattbrefNew
                    End If
                    ' The ITEM# alignment point is the fixed origin used below to tell which
                    ' direction earlier accessory labels were stacked.
                    If oattbrefNew.Tag.ToLowerInvariant = "item#" Then
                        prvitemidpnt = oattbrefNew.AlignmentPoint
                        If oattbrefNew.TextString <> String.Empty Then
                            prvItemIDWidth = oattbrefNew.GeometricExtents.MaxPoint.X - oattbrefNew.GeometricExtents.MinPoint.X
                            prvItemIDHeight = oattbrefNew.GeometricExtents.MaxPoint.Y - oattbrefNew.GeometricExtents.MinPoint.Y
                        Else
                            ' An empty label is measured by temporarily setting it to a single
                            ' W, so stacking still leaves one character of room, and the empty
                            ' text is put back afterwards.
                            oattbrefNew.UpgradeOpen()
                            oattbrefNew.TextString = "W"
                            prvItemIDWidth = oattbrefNew.GeometricExtents.MaxPoint.X - oattbrefNew.GeometricExtents.MinPoint.X
                            prvItemIDHeight = oattbrefNew.GeometricExtents.MaxPoint.Y - oattbrefNew.GeometricExtents.MinPoint.Y
                            oattbrefNew.TextString = String.Empty
                            oattbrefNew.DowngradeOpen()

                        End If
                    End If
                    ' An existing label for this index only gets its text, height and
                    ' visibility updated; leaving the loop skips any repositioning, so it
                    ' keeps its current place.
                    If oattbrefNew.Tag.ToUpperInvariant = AttributeTag.ToUpperInvariant Then
                        oattbrefNew.UpgradeOpen()
                        oattbrefNew.TextString = ItemID
                        oattbrefNew.Height = TextHeight
                        oattbrefNew.Invisible = Not Show
                        bExistAccessoryItemID = True
                        oattbrefNew.DowngradeOpen()
                        Exit For

                    End If

                    ' These extents become the step size for the new label; an empty previous
                    ' label is again measured as a single W.
                    If oattbrefNew.Tag.ToUpperInvariant = PreItemIDTag.ToUpperInvariant Then
                        itemidpnt = oattbrefNew.AlignmentPoint
                        If oattbrefNew.TextString <> String.Empty Then
                            DistancetoBeSpacedX = oattbrefNew.GeometricExtents.MaxPoint.X - oattbrefNew.GeometricExtents.MinPoint.X
                            DistancetoBeSpacedY = oattbrefNew.GeometricExtents.MaxPoint.Y - oattbrefNew.GeometricExtents.MinPoint.Y
                        Else
                            oattbrefNew.UpgradeOpen()
                            oattbrefNew.TextString = "W"
                            DistancetoBeSpacedX = oattbrefNew.GeometricExtents.MaxPoint.X - oattbrefNew.GeometricExtents.MinPoint.X
                            DistancetoBeSpacedY = oattbrefNew.GeometricExtents.MaxPoint.Y - oattbrefNew.GeometricExtents.MinPoint.Y
                            oattbrefNew.TextString = String.Empty
                            oattbrefNew.DowngradeOpen()

                        End If
                    End If

                Next
                ' Direction codes: 1 means the previous label lies right of or above ITEM#, 2
                ' means left or below, and 0 means level with it. For index 0 both points are
                ' ITEM#, so both codes are 0. With ITEM# at X=10 and AccessoryID0 at X=14,
                ' positionhor is 1.
                Dim positionhor As Integer
                Dim positionver As Integer
                If itemidpnt.X > prvitemidpnt.X Then
                    positionhor = 1
                ElseIf itemidpnt.X < prvitemidpnt.X Then
                    positionhor = 2
                Else
                    positionhor = 0
                End If
                If itemidpnt.Y > prvitemidpnt.Y Then
                    positionver = 1
                ElseIf itemidpnt.Y < prvitemidpnt.Y Then
                    positionver = 2
                Else
                    positionver = 0
                End If
                If bExistAccessoryItemID = False Then
                    ' The new label is cloned from the ITEM# reference, so the block must
                    ' carry an ITEM# attribute; if not, acAttrRef is Nothing, the clone
                    ' throws, and the outer Catch aborts everything.
                    Dim oAttributedef As AttributeReference = acAttrRef.Clone
                    acBlkRef.AttributeCollection.AppendAttribute(oAttributedef)
                    oAttributedef.TextString = ItemID
                    oAttributedef.Height = TextHeight
                    oAttributedef.Tag = AttributeTag
                    oAttributedef.Invisible = Not Show
                    oAttributedef.Rotation = 0
                    ' Recomputes the text position from the alignment point, so the extents
                    ' read next match the new string and height.
                    oAttributedef.AdjustAlignment(HostApplicationServices.WorkingDatabase)
                    ' If measuring or placing fails, the clone keeps the ITEM# alignment point
                    ' it copied and is still added.
                    Try
                        Dim textHalfwidth As Double = (oAttributedef.GeometricExtents.MaxPoint.X - oAttributedef.GeometricExtents.MinPoint.X) / 2
                        Dim textHalfheight As Double = (oAttributedef.GeometricExtents.MaxPoint.Y - oAttributedef.GeometricExtents.MinPoint.Y) / 2
                        Try
                            oAttributedef.AlignmentPoint = GetAlignmentPointForAccessoryItemID(acBlkRef, itemidpnt, DistancetoBeSpacedX, textHalfwidth, DistancetoBeSpacedY, textHalfheight, positionhor, positionver)
                        Catch ex As System.Exception

                        End Try
                    Catch

                    End Try

                    ' Registered only after it has been appended to the attribute collection
                    ' and positioned.
                    acTrans.AddNewlyCreatedDBObject(oAttributedef, True)
                End If
                acBlkRef.DowngradeOpen()
                acBlkTblRec.DowngradeOpen()
                acTrans.Commit()
            Catch ex As System.Exception
                ' Any failure rolls back the whole call, so the definition, updated labels and
                ' the new label are all or nothing.
                acTrans.Abort()
            Finally
                acTrans.Dispose()

            End Try

        End Using

    End Sub

    ''' <summary>
    ''' Steps from the previous label by its full width or height plus half the new label's.
    ''' Example: previous at (10,5), width 4, new half width 1.5, stacking right, gives
    ''' (15.5,5). If the setting is neither horizontal nor vertical, the default right-hand
    ''' point is returned.
    ''' </summary>
    Private Function GetAlignmentPointForAccessoryItemID(ByVal blkRef As BlockReference, ByVal PrvItemIDPosition As Point3d, ByVal prvItemIDWidth As Double, ByVal textHalfwidth As Double, ByVal prvItemIDHeight As Double, ByVal textHalfheight As Double, ByVal positionhor As Integer, ByVal positionver As Integer) As Point3d

        Dim strQuadrant As String
        Dim AlignmentPoint As Point3d = New Point3d(PrvItemIDPosition.X + prvItemIDWidth + textHalfwidth, PrvItemIDPosition.Y, 0)


        strQuadrant = GetQuadrantForItemID(blkRef, PrvItemIDPosition)

        If ObjSettingsutility Is Nothing Then ObjSettingsutility = CUtility.ReadData(oDocument)
        ' In a right-hand corner the labels step right unless the earlier ones already ran
        ' left; in a left-hand corner they step left unless the earlier ones ran right. An
        ' established direction therefore wins over the corner: TOP|RIGHT with positionhor 2
        ' steps left.
        If ObjSettingsutility.AutoStackAccID = Settings.EnumAutoStackAccessoryID.kHorizontal Then
            If (strQuadrant = "TOP|RIGHT" Or strQuadrant = "BOTTOM|RIGHT") And (positionhor = 0 Or positionhor = 1) Then
                AlignmentPoint = New Point3d(PrvItemIDPosition.X + prvItemIDWidth + textHalfwidth, PrvItemIDPosition.Y, 0)
            ElseIf (strQuadrant = "TOP|LEFT" Or strQuadrant = "BOTTOM|LEFT") And (positionhor = 0 Or positionhor = 2) Then
                AlignmentPoint = New Point3d(PrvItemIDPosition.X - prvItemIDWidth - textHalfwidth, PrvItemIDPosition.Y, 0)
            ElseIf positionhor = 1 Then
                AlignmentPoint = New Point3d(PrvItemIDPosition.X + prvItemIDWidth + textHalfwidth, PrvItemIDPosition.Y, 0)
            ElseIf positionhor = 2 Then
                AlignmentPoint = New Point3d(PrvItemIDPosition.X - prvItemIDWidth - textHalfwidth, PrvItemIDPosition.Y, 0)

            End If
        ElseIf ObjSettingsutility.AutoStackAccID = Settings.EnumAutoStackAccessoryID.kVertical Then
            ' Same rule vertically: top corners step up, bottom corners step down, unless
            ' positionver shows the chain already runs the other way. Example: previous at
            ' Y=5, height 2, half height 0.5, stepping up gives Y=7.5.
            If (strQuadrant = "TOP|RIGHT" Or strQuadrant = "TOP|LEFT") And (positionver = 0 Or positionver = 1) Then
                AlignmentPoint = New Point3d(PrvItemIDPosition.X, PrvItemIDPosition.Y + prvItemIDHeight + textHalfheight, 0)
            ElseIf (strQuadrant = "BOTTOM|RIGHT" Or strQuadrant = "BOTTOM|LEFT") And (positionver = 0 Or positionver = 2) Then
                AlignmentPoint = New Point3d(PrvItemIDPosition.X, PrvItemIDPosition.Y - prvItemIDHeight - textHalfheight, 0)
            ElseIf positionver = 1 Then
                AlignmentPoint = New Point3d(PrvItemIDPosition.X, PrvItemIDPosition.Y + prvItemIDHeight + textHalfheight, 0)
            ElseIf positionver = 2 Then
                AlignmentPoint = New Point3d(PrvItemIDPosition.X, PrvItemIDPosition.Y - prvItemIDHeight - textHalfheight, 0)
            End If
        End If

        Return AlignmentPoint
    End Function

    ''' <summary>
    ''' For envelopes the corner alone picks the direction, with no check of earlier labels.
    ''' Outward means right or left when stacking horizontally, and up or down when stacking
    ''' vertically.
    ''' </summary>
    Private Function GetAlignmentPointForEnvelopeAccessoryItemID(ByVal acTrans As Transaction, ByVal EntObjId As ObjectId, ByVal PrvItemIDPosition As Point3d, ByVal prvItemIDWidth As Double, ByVal textHalfwidth As Double) As Point3d

        Dim oEntiy As Entity = acTrans.GetObject(EntObjId, OpenMode.ForRead)
        Dim strQuadrant As String
        Dim AlignmentPoint As Point3d = New Point3d(PrvItemIDPosition.X + prvItemIDWidth + textHalfwidth, PrvItemIDPosition.Y, 0)

        strQuadrant = GetQuadrantForEnvelopeItemID(acTrans, oEntiy.ObjectId, PrvItemIDPosition)

        If ObjSettingsutility Is Nothing Then ObjSettingsutility = CUtility.ReadData(oDocument)
        If ObjSettingsutility.AutoStackAccID = Settings.EnumAutoStackAccessoryID.kHorizontal Then
            If strQuadrant = "TOP|RIGHT" Then
                AlignmentPoint = New Point3d(PrvItemIDPosition.X + prvItemIDWidth + textHalfwidth, PrvItemIDPosition.Y, 0)
            ElseIf strQuadrant = "TOP|LEFT" Then
                AlignmentPoint = New Point3d(PrvItemIDPosition.X - prvItemIDWidth - textHalfwidth, PrvItemIDPosition.Y, 0)
            ElseIf strQuadrant = "BOTTOM|RIGHT" Then
                AlignmentPoint = New Point3d(PrvItemIDPosition.X + prvItemIDWidth + textHalfwidth, PrvItemIDPosition.Y, 0)
            ElseIf strQuadrant = "BOTTOM|LEFT" Then
                AlignmentPoint = New Point3d(PrvItemIDPosition.X - prvItemIDWidth - textHalfwidth, PrvItemIDPosition.Y, 0)
            End If
        ElseIf ObjSettingsutility.AutoStackAccID = Settings.EnumAutoStackAccessoryID.kVertical Then
            If strQuadrant = "TOP|RIGHT" Then
                AlignmentPoint = New Point3d(PrvItemIDPosition.X, PrvItemIDPosition.Y + prvItemIDWidth + textHalfwidth, 0)
            ElseIf strQuadrant = "TOP|LEFT" Then
                AlignmentPoint = New Point3d(PrvItemIDPosition.X, PrvItemIDPosition.Y + prvItemIDWidth + textHalfwidth, 0)
            ElseIf strQuadrant = "BOTTOM|RIGHT" Then
                AlignmentPoint = New Point3d(PrvItemIDPosition.X, PrvItemIDPosition.Y - prvItemIDWidth - textHalfwidth, 0)
            ElseIf strQuadrant = "BOTTOM|LEFT" Then
                AlignmentPoint = New Point3d(PrvItemIDPosition.X, PrvItemIDPosition.Y - prvItemIDWidth - textHalfwidth, 0)
            End If

        End If

        Return AlignmentPoint
    End Function

    ''' <summary>
    ''' Compares the label position with the centre of the symbol's best-fit extents. Because
    ''' the tests use &gt;= and &lt;=, a point exactly on the centre's X or Y line falls into
    ''' the first matching branch; the exact centre gives TOP|RIGHT.
    ''' </summary>
    Private Function GetQuadrantForItemID(ByVal SymBlkRef As BlockReference, ByVal ItemIDPosition As Point3d) As String

        Dim parentblockref As BlockReference
        'HYDACSUP-409
        If IsRefEditMode(acDocument) Then
            Dim tr As Transaction = acDocument.TransactionManager.StartTransaction
            Try
                ' In reference-edit mode the parent block is read so that both the symbol
                ' extents and the label position can be mapped through its transform.
                parentblockref = tr.GetObject(GetParentSubSystemObjIdWhenInRefEditMode, OpenMode.ForRead)
                tr.Commit()
            Catch ex As System.Exception
                tr.Abort()
            Finally
                tr.Dispose()
            End Try
        End If
        ' Best-fit extents are used, so the centre is taken from the symbol's actual geometry.
        Dim PinNumBorderExtentMinPnt As Point3d = SymBlkRef.GeometryExtentsBestFit.MinPoint
        Dim PinNumBorderExtentMaxPnt As Point3d = SymBlkRef.GeometryExtentsBestFit.MaxPoint
        If parentblockref IsNot Nothing Then
            PinNumBorderExtentMinPnt = PinNumBorderExtentMinPnt.TransformBy(parentblockref.BlockTransform)
            PinNumBorderExtentMaxPnt = PinNumBorderExtentMaxPnt.TransformBy(parentblockref.BlockTransform)
            ' The position is transformed together with the extents, so both are compared in
            ' the same coordinate space.
            ItemIDPosition = ItemIDPosition.TransformBy(parentblockref.BlockTransform)
        End If

        Dim pntSymbolCenter As Point3d = New Point3d((PinNumBorderExtentMinPnt.X + PinNumBorderExtentMaxPnt.X) / 2, (PinNumBorderExtentMinPnt.Y + PinNumBorderExtentMaxPnt.Y) / 2, 0)

        If ItemIDPosition.X >= pntSymbolCenter.X And ItemIDPosition.Y >= pntSymbolCenter.Y Then
            Return "TOP|RIGHT"
        ElseIf ItemIDPosition.X >= pntSymbolCenter.X And ItemIDPosition.Y <= pntSymbolCenter.Y Then
            Return "BOTTOM|RIGHT"
        ElseIf ItemIDPosition.X <= pntSymbolCenter.X And ItemIDPosition.Y <= pntSymbolCenter.Y Then
            Return "BOTTOM|LEFT"
        ElseIf ItemIDPosition.X <= pntSymbolCenter.X And ItemIDPosition.Y >= pntSymbolCenter.Y Then
            Return "TOP|LEFT"
        Else
            Return "BOTTOM|RIGHT"
        End If
    End Function

    ''' <summary>
    ''' The tests are strict, so a label on either centre line keeps the BOTTOM|RIGHT default.
    ''' In reference-edit mode the extents and ItemIDPosition are transformed together.
    ''' </summary>
    Private Function GetQuadrantForEnvelopeItemID(ByVal acTrans As Transaction, ByVal SymObjId As ObjectId, ByVal ItemIDPosition As Point3d) As String

        Dim strQuadrant As String = "BOTTOM|RIGHT" 'By default Xtextposition will final
        Dim oEntiy As Entity = acTrans.GetObject(SymObjId, OpenMode.ForRead)
        Dim PinNumBorderExtentMinPnt As Point3d = oEntiy.GeometricExtents.MinPoint
        Dim PinNumBorderExtentMaxPnt As Point3d = oEntiy.GeometricExtents.MaxPoint
        Dim parentblockref As BlockReference
        'HYDACSUP-409
        If IsRefEditMode(acDocument) Then
            ' Uses the caller's transaction rather than a separate one, unlike the
            ' block-reference version.
            parentblockref = acTrans.GetObject(GetParentSubSystemObjIdWhenInRefEditMode, OpenMode.ForRead)
        End If
        If parentblockref IsNot Nothing Then
            PinNumBorderExtentMinPnt = PinNumBorderExtentMinPnt.TransformBy(parentblockref.BlockTransform)
            PinNumBorderExtentMaxPnt = PinNumBorderExtentMaxPnt.TransformBy(parentblockref.BlockTransform)
            ItemIDPosition = ItemIDPosition.TransformBy(parentblockref.BlockTransform)
        End If

        Dim pntSymbolCenter As Point3d = New Point3d((PinNumBorderExtentMinPnt.X + PinNumBorderExtentMaxPnt.X) / 2, (PinNumBorderExtentMinPnt.Y + PinNumBorderExtentMaxPnt.Y) / 2, 0)

        If ItemIDPosition.X > pntSymbolCenter.X And ItemIDPosition.Y > pntSymbolCenter.Y Then
            strQuadrant = "TOP|RIGHT"
        ElseIf ItemIDPosition.X > pntSymbolCenter.X And ItemIDPosition.Y < pntSymbolCenter.Y Then
            strQuadrant = "BOTTOM|RIGHT"
        ElseIf ItemIDPosition.X < pntSymbolCenter.X And ItemIDPosition.Y < pntSymbolCenter.Y Then
            strQuadrant = "BOTTOM|LEFT"
        ElseIf ItemIDPosition.X < pntSymbolCenter.X And ItemIDPosition.Y > pntSymbolCenter.Y Then
            strQuadrant = "TOP|LEFT"
        End If

        Return strQuadrant
    End Function

    ''' <summary>
    ''' Creates the label through AddEnvelopeAccessoryItemIDText and then stores the string it
    ''' returns against the key AccessoryID plus index, all within one transaction. Any
    ''' exception aborts the transaction.
    ''' </summary>
    Public Sub AddEnvelopeAcessoryItemID(ByVal EntityObjID As ObjectId, ByVal AccessoryIndex As Integer, ByVal ItemID As String, ByVal TextHeight As Double, ByVal Show As Boolean)
        Dim acTrans As Transaction

        acTrans = acDocument.Database.TransactionManager.StartTransaction()
        Try

            Dim oPolyline As Polyline = acTrans.GetObject(EntityObjID, OpenMode.ForWrite)
            Dim sItemIDObjHandler As String
            'insert the ID Text to envelope
            sItemIDObjHandler = AddEnvelopeAccessoryItemIDText(acTrans, oPolyline, AccessoryIndex, ItemID, TextHeight, Show)
            ' The key matches the tag scheme of block accessories, so index 1 is stored under
            ' AccessoryID1.
            AddEnvelopeDisplayTextHandle(oPolyline, strAccessoryID & AccessoryIndex, sItemIDObjHandler)

            acTrans.Commit()
        Catch ex As System.Exception
            acTrans.Abort()
        Finally
            acTrans.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Shared, so it works on the Doc argument instead of acDocument. Only the first attribute
    ''' whose tag matches ITEM# regardless of case is changed; other attributes and accessory
    ''' labels are left as they are.
    ''' </summary>
    Public Shared Sub UpadateItemID(ByVal oEntityId As ObjectId, ByVal ItemID As String, ByVal Doc As Document, Optional ByRef fromReassignItemID As Boolean = False)
        Dim tr As Transaction = Doc.TransactionManager.StartTransaction
        ' The lock is taken after the transaction starts, and the Finally block releases both
        ' with the transaction first.
        Dim oDocLock As DocumentLock = Doc.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
        Dim oAttributeCollection As AttributeCollection
        Dim oAttRef As AttributeReference
        Try
            Dim oSubSysBlockRef As BlockReference = tr.GetObject(oEntityId, OpenMode.ForRead)
            oAttributeCollection = oSubSysBlockRef.AttributeCollection
            For Each obj As ObjectId In oAttributeCollection
                oAttRef = tr.GetObject(obj, OpenMode.ForWrite)
                ' Every attribute is opened for write until the ITEM# match is found; after
                ' the match the loop ends.
                If oAttRef.Tag.ToUpperInvariant = strItemIDTag.ToUpperInvariant Then
                    oAttRef.TextString = ItemID
                    oAttRef.Dispose()
                    Exit For
                End If
            Next
            ' Reached when no ITEM# attribute exists as well, in which case the commit changes
            ' nothing.
            tr.Commit()
        Catch ex As System.Exception
            tr.Abort()
        Finally
            tr.Dispose()
            oDocLock.Dispose()
        End Try
    End Sub
End Class

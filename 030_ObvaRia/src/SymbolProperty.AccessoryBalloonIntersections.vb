Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.ApplicationServices.Application
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.Geometry
Imports HyDrawCAD2024_Utility
Imports HyDrawCAD_CmnFunction
Imports HyDrawCAD_DBInterface
Imports System.Windows.Forms

Partial Public Class SymbolProperty

    ''' <summary>
    ''' Same replace-and-redraw sequence as DrawAccssryBalloon, but for an envelope polyline. It
    ''' uses the envelope geometry routines, passes True where the block version passes IsSubSys,
    ''' and runs entirely inside the caller's transaction without committing. An exception before any
    ''' balloon is erased ends it silently; a later one is passed on to the caller.
    ''' </summary>
    Public Sub DrawEnvelopeAccssryBalloonForChild(acTrans As Transaction, oEnvelope As Polyline, AccessryID As String, BalloonType As Settings.EnumBalloonType)
        Dim blnErased As Boolean = False
        Try
            Dim intCurID As Integer
            ' If AccessryID is not the prefix followed by an integer, CInt throws and the catch
            ' ends the method before anything is erased or drawn.
            intCurID = CInt(AccessryID.Replace(strAccessoryID, String.Empty))
            Dim colReferenceData As Collection = Nothing  'this collection will contain the Dict Handle data, with key Param like: k & ObjectId, Value Param is the reference of the Corresponding ID Balloon
            ' colReferenceData starts as Nothing and is indexed right after, so this call is
            ' relied on to fill it. It maps "k" & ObjectId of each returned balloon to that
            ' balloon's reference value, such as an Item ID or "AccessoryIDn".
            Dim IDBalloonIDs As ObjectIdCollection = GetSymbolBalloonIDs(acTrans, oEnvelope.Handle, colReferenceData, True)
            Dim ReferenceToPreExistingIDBalloons As New ObjectIdCollection   'This collection will store the ObjectsIDs of ID Balloons having ID# >Currently selected Access Id# 
            Dim EleToEraseIds As New ObjectIdCollection  'This collection will store the ObjectsIDs of same ID# 
            Dim xdataASTRLValue As String
            For Each elemID As ObjectId In IDBalloonIDs
                ' The key must be built exactly as GetSymbolBalloonIDs built it, or the lookup
                ' fails and the catch abandons the method.
                xdataASTRLValue = colReferenceData("k" & elemID.ToString)
                Dim strthisAID As Integer = -1  ' for Item ID this value will be -1
                'handle ID# for (exst ID# >selected)
                If xdataASTRLValue.StartsWith(strAccessoryID) Then strthisAID = CInt(xdataASTRLValue.Replace(strAccessoryID, String.Empty))
                ' Worked example: the new ID is AccessoryID2 and the existing references are Item
                ' (-1), AccessoryID1, AccessoryID2 and AccessoryID4. Only AccessoryID4 is
                ' collected here, and the AccessoryID2 balloon is marked for erasing.
                If strthisAID > intCurID Then ReferenceToPreExistingIDBalloons.Add(elemID)
                'handle same ID#
                If xdataASTRLValue.ToUpperInvariant = AccessryID.ToUpperInvariant Then EleToEraseIds.Add(elemID)
            Next
            ' Stays empty unless a balloon with the same ID is replaced, so later checks on Count
            ' > 0 mean "an old balloon existed".
            Dim ColAlignedBalloonsDistFromSymbol As New Dictionary(Of ObjectId, String)   'dbObjId, Distance from Child of baloon of key = Distance from Envelope Symbol of Baloon of Id = key (i.e balonn of Id = ColAlignedBalloonsDistFromSymbol.Keys(0) )
            If EleToEraseIds.Count > 0 Then 'erase existing
                ' Runs before the erase loop because it takes the first duplicate as its
                ' reference. By default GetObject refuses an erased object, so this order is
                ' needed. Only the first duplicate serves as the reference even if several share
                ' the ID.
                ColAlignedBalloonsDistFromSymbol = GetAlignedBalloonIds(acTrans, ReferenceToPreExistingIDBalloons, EleToEraseIds(0))
                blnErased = True
                For Each ObjEraseID As ObjectId In EleToEraseIds
                    ' Opened for write only long enough to erase, then downgraded. The erase lives
                    ' in the caller's transaction and disappears if that transaction is aborted.
                    Dim AcadObj As Entity = CType(acTrans.GetObject(ObjEraseID, OpenMode.ForWrite), Entity)
                    AcadObj.Erase()
                    AcadObj.DowngradeOpen()
                Next
            End If
            'Now draw new 
            Dim IDBalloonSymbolObjId As ObjectId = Nothing, IDBalloonGeoPos As Point3d, IDBalloonTextHeight, IDBalloonTextMargin As Double
            ' The four variables are passed uninitialised and used next, so this call supplies the
            ' attribute id, insertion point, text height and margin for the balloon, taken from
            ' the envelope.
            GetEnvBalloonGeometryData(IDBalloonSymbolObjId, IDBalloonGeoPos, IDBalloonTextHeight, IDBalloonTextMargin, AccessryID, oEnvelope, acTrans)
            ' Returns the ObjectId of the drawn balloon text. Later steps test it for a zero
            ' handle, which means no balloon frame exists.
            Dim IDBalloonMTextObjID As ObjectId = DrawItemIDBalloon(IDBalloonGeoPos, IDBalloonTextHeight, IDBalloonTextMargin, BalloonType, oEnvelope, True)
            'Now handle Xdata. To add Xdata to ID's mtext in Symbol in Modelspace.
            AddXdataToBalloon(IDBalloonMTextObjID, oEnvelope.Handle, BalloonType, AccessryID)

            ' Must follow drawing and xdata so the repositioned balloon is the fully tagged one.
            ' Nothing is passed because no separate model-space entity applies.
            RePositionEnvelopeBalloonToAlign(acTrans, IDBalloonSymbolObjId, AccessryID, IDBalloonMTextObjID, oEnvelope, True, Nothing)

        Catch ex As System.Exception
            If blnErased Then Throw
        End Try
    End Sub

    ''' <summary>
    ''' Block-reference version that works in the caller's transaction. It finds existing balloons,
    ''' erases the one with the same ID, draws and tags the new one, then either repositions it or
    ''' only moves it clear of its neighbour. Finally it realigns the higher-numbered balloons that
    ''' followed the replaced one.
    ''' </summary>
    Public Sub DrawAccssryBalloon(acTrans As Transaction, blkRef As BlockReference, AccessryID As String, BalloonType As Settings.EnumBalloonType)
        Dim blnErased As Boolean = False
        Try
            ' The lock allows writes to the database when this is reached outside a normal command
            ' context. The Using block releases it even when an exception is caught.
            Using acDocument.LockDocument()
                ' Never changed in this method, so every helper here receives False.
                Dim IsSubSys As Boolean = False
                Dim intCurID As Integer = CInt(AccessryID.Replace(strAccessoryID, String.Empty))
                Dim colReferenceData As Collection = Nothing  'this collection will contain the Dict Handle data, with key Param like: k & ObjectId, Value Param is the reference of the Corresponding ID Balloon
                Dim ParentEntity As Entity = Nothing
                Dim IDBalloonIDs As ObjectIdCollection
                ' In reference-edit mode the balloons belong to the parent found from the block's
                ' origin. Without a parent, lookup falls back to the block itself.
                If IsRefEditMode(acDocument) Then
                    ParentEntity = ReadChildDataUsingParentOrigin(blkRef, acDocument)
                    If Not ParentEntity Is Nothing Then
                        IDBalloonIDs = GetSymbolBalloonIDs(acTrans, ParentEntity.Handle, colReferenceData, IsSubSys)
                    Else
                        IDBalloonIDs = GetSymbolBalloonIDs(acTrans, blkRef.Handle, colReferenceData, IsSubSys)
                    End If
                Else
                    IDBalloonIDs = GetSymbolBalloonIDs(acTrans, blkRef.Handle, colReferenceData, IsSubSys)
                End If


                Dim ReferenceToPreExistingIDBalloons As New ObjectIdCollection   'This collection will store the ObjectsIDs of ID Balloons having ID# >Currently selected Access Id# 
                Dim EleToEraseIds As New ObjectIdCollection  'This collection will store the ObjectsIDs of same ID# 
                Dim xdataASTRLValue As String
                For Each elemID As ObjectId In IDBalloonIDs
                    ' Reads the reference value for each balloon, keyed the same way as the
                    ' envelope version.
                    xdataASTRLValue = colReferenceData("k" & elemID.ToString)
                    Dim strthisAID As Integer = -1  ' for Item ID this value will be -1
                    'handle ID# for (exst ID# >selected)
                    If xdataASTRLValue.StartsWith(strAccessoryID) Then strthisAID = CInt(xdataASTRLValue.Replace(strAccessoryID, String.Empty))
                    ' Item ID balloons keep -1, so they are never counted as following the new
                    ' accessory.
                    If strthisAID > intCurID Then ReferenceToPreExistingIDBalloons.Add(elemID)
                    'handle same ID#
                    If xdataASTRLValue.ToUpperInvariant = AccessryID.ToUpperInvariant Then EleToEraseIds.Add(elemID)
                Next
                Dim ColAlignedBalloonsDistFromSymbol As New Dictionary(Of ObjectId, String)   'dbObjId, Distance from Child of baloon of key = Distance from Envelope Symbol of Baloon of Id = key (i.e balonn of Id = ColAlignedBalloonsDistFromSymbol.Keys(0) )
                If EleToEraseIds.Count > 0 Then 'erase existing
                    ' Captured before erasing, while the old balloon can still be opened as the
                    ' reference for the stored distances.
                    ColAlignedBalloonsDistFromSymbol = GetAlignedBalloonIds(acTrans, ReferenceToPreExistingIDBalloons, EleToEraseIds(0))
                    blnErased = True
                    For Each ObjEraseID As ObjectId In EleToEraseIds
                        Dim AcadObj As Entity = CType(acTrans.GetObject(ObjEraseID, OpenMode.ForWrite), Entity)
                        AcadObj.Erase()
                        AcadObj.DowngradeOpen()
                    Next
                End If
                'now draw new Item/Accry balloon
                Dim IDBalloonSymbolObjId As ObjectId = Nothing, IDBalloonGeoPos As Point3d, IDBalloonTextHeight, IDBalloonTextMargin As Double
                ' Fills the attribute id, position, text height and margin from the block
                ' reference instead of an envelope.
                GetBalloonGeometryData(IDBalloonSymbolObjId, IDBalloonGeoPos, IDBalloonTextHeight, IDBalloonTextMargin, AccessryID, blkRef, acTrans)
                Dim IDBalloonMTextObjID As ObjectId = DrawItemIDBalloon(IDBalloonGeoPos, IDBalloonTextHeight, IDBalloonTextMargin, BalloonType, blkRef, IsSubSys)
                'Now handle Xdata. To add Xdata to ID's mtext in Symbol in Modelspace.

                If IsRefEditMode(acDocument) Then
                    If Not ParentEntity Is Nothing Then
                        AddXdataToBalloon(IDBalloonMTextObjID, ParentEntity.Handle, BalloonType, AccessryID)
                        ' With a parent, the balloon is tied to the parent, and blkRef is passed
                        ' as the last argument so repositioning can also refer to the edited
                        ' block.
                        RePositionBalloonToAlign(acTrans, IDBalloonSymbolObjId, AccessryID, IDBalloonMTextObjID, ParentEntity, IsSubSys, blkRef)
                    Else
                        AddXdataToBalloon(IDBalloonMTextObjID, blkRef.Handle, BalloonType, AccessryID)
                        RePositionBalloonToAlign(acTrans, IDBalloonSymbolObjId, AccessryID, IDBalloonMTextObjID, blkRef, IsSubSys, ModelSpaceEntity:=Nothing)
                    End If
                Else
                    AddXdataToBalloon(IDBalloonMTextObjID, blkRef.Handle, BalloonType, AccessryID)
                    ' Or, not OrElse, is used, so every condition is evaluated, including
                    ' IsOpenINBE(). When any one holds, only the overlap check runs; a full
                    ' reposition happens only when none do.
                    If CommandInProgress.ToUpperInvariant.Equals("PASTECLIP") Or CommandInProgress.ToUpperInvariant.Contains("COPY") Or CommandInProgress.ToUpperInvariant.Equals("GRIP_STRETCH") Or IsOpenINBE() Then _
                        CheckForIntersectingBalloons(acTrans, IDBalloonSymbolObjId, AccessryID, IDBalloonMTextObjID, blkRef, IsSubSys) _
                   Else If Not IsOpenINBE() Then RePositionBalloonToAlign(acTrans, IDBalloonSymbolObjId, AccessryID, IDBalloonMTextObjID, blkRef, IsSubSys, ModelSpaceEntity:=Nothing)


                End If
                ' Realigns the higher-numbered balloons only when an old balloon with the same ID
                ' was replaced. It runs for both the reference-edit and normal paths, always with
                ' blkRef.
                If ColAlignedBalloonsDistFromSymbol.Count > 0 Then AlignBalloons(acTrans, ColAlignedBalloonsDistFromSymbol, IDBalloonMTextObjID, colReferenceData, ReferenceToPreExistingIDBalloons, blkRef)

            End Using
        Catch ex As System.Exception
            If blnErased Then Throw
        End Try
    End Sub

    ''' <summary>
    ''' Finds the neighbour balloon, ID n-1 or the Item ID for n = 0, and compares the centres of
    ''' its extents with the new balloon's. If the X centres match it stacks the balloons, otherwise
    ''' if the Y centres match it places them side by side. It moves the new balloon until its edge
    ''' touches the neighbour, then applies the same move to connected IDs.
    ''' </summary>
    Private Sub CheckForIntersectingBalloons(acTrans As Transaction, AttributeObjId As ObjectId, AccessoryID As String, AccryBalloonObjID As ObjectId, ByVal Symbol As BlockReference, IsSubSys As Boolean, Optional ByVal ModelSpaceEntity As BlockReference = Nothing) 'align balloons vertically if overlapping 4/26/2020
        Dim AccryIDAttribTag As String
        Dim intCurID As Integer = CInt(AccessoryID.Replace(strAccessoryID, String.Empty))
        Dim strAccIdAttribId As ObjectIdCollection
        If intCurID = 0 Then
            AccryIDAttribTag = strItemIDTag
            strAccIdAttribId = GetBalloonObjectIDs(Symbol.Handle, AccryIDAttribTag, IsSubSys)
        Else
            ' & binds more loosely than -, so intCurID - 1 is computed first: for intCurID = 3 the
            ' tag is "AccessoryID" & 2, i.e. "AccessoryID2".
            AccryIDAttribTag = strAccessoryID & intCurID - 1  '(AccessoryID0,AccessoryID1,..)
            strAccIdAttribId = GetBalloonObjectIDs(Symbol.Handle, AccryIDAttribTag, IsSubSys)
        End If

        Dim AccryIDAttrib As AttributeReference
        Dim ParentAccBalloonFound As Boolean = False

        Dim acAttColl As AttributeCollection = Symbol.AttributeCollection
        ' Each attribute before and including the match is realigned so its extents reflect the
        ' current alignment point. The loop stops at the first tag match, compared
        ' case-insensitively.
        For Each acObjID As ObjectId In acAttColl
            Dim acAttRef As AttributeReference = acTrans.GetObject(acObjID, OpenMode.ForRead)
            ' AdjustAlignment changes the attribute, so it must be open for write; it is
            ' downgraded right after.
            acAttRef.UpgradeOpen()
            acAttRef.AdjustAlignment(acAttRef.Database)
            acAttRef.DowngradeOpen()
            If acAttRef.Tag.ToUpperInvariant = AccryIDAttribTag.ToUpperInvariant Then
                AccryIDAttrib = acAttRef
                Exit For
            End If
        Next
        Dim ParentSymbol As BlockReference
        ' ParentSymbol is only assigned in reference-edit mode. It is used below to move attribute
        ' extents into the parent's coordinates.
        If IsRefEditMode(acDocument) Then
            ParentSymbol = CType(acTrans.GetObject(GetParentSubSystemObjIdWhenInRefEditMode(), OpenMode.ForRead), BlockReference)
        End If

        Dim OtherBalloonFrameEntityMaxPt, OtherBalloonFrameEntityMinPt, NewBalloonMaxPt, NewBalloonMinPt As Point3d
        ' A drawn balloon frame, the first id found, is preferred for the neighbour's extents. The
        ' attribute's own text extents are the fallback.
        If strAccIdAttribId.Count > 0 Then
            Dim OtherBalloonFrameEntity As Entity = CType(acTrans.GetObject(strAccIdAttribId(0), OpenMode.ForRead), Entity)
            OtherBalloonFrameEntityMaxPt = OtherBalloonFrameEntity.GeometricExtents.MaxPoint
            OtherBalloonFrameEntityMinPt = OtherBalloonFrameEntity.GeometricExtents.MinPoint
        Else
            If AccryIDAttrib.TextString <> String.Empty Then
                OtherBalloonFrameEntityMaxPt = AccryIDAttrib.GeometricExtents.MaxPoint
                OtherBalloonFrameEntityMinPt = AccryIDAttrib.GeometricExtents.MinPoint
            Else
                ' An empty attribute gives no useful extents, so a single "W" is set just long
                ' enough to measure a one-character box, then the empty text is restored.
                AccryIDAttrib.UpgradeOpen()
                AccryIDAttrib.TextString = "W"
                OtherBalloonFrameEntityMaxPt = AccryIDAttrib.GeometricExtents.MaxPoint
                OtherBalloonFrameEntityMinPt = AccryIDAttrib.GeometricExtents.MinPoint
                AccryIDAttrib.TextString = String.Empty
                AccryIDAttrib.DowngradeOpen()
            End If
            If Not ParentSymbol Is Nothing Then
                ' Applied only on the attribute fallback path, since frame entities are already
                ' measured where they stand.
                OtherBalloonFrameEntityMaxPt = OtherBalloonFrameEntityMaxPt.TransformBy(ParentSymbol.BlockTransform)
                OtherBalloonFrameEntityMinPt = OtherBalloonFrameEntityMinPt.TransformBy(ParentSymbol.BlockTransform)
            End If

        End If

        Dim curAccryIDAttrib As AttributeReference = acTrans.GetObject(AttributeObjId, OpenMode.ForRead)
        Dim oEcurBalloonFrameObj As Entity
        ' A zero handle means no balloon frame was drawn, so the new balloon is measured from its
        ' attribute, with the same "W" measurement for empty text.
        If AccryBalloonObjID.Handle.Value = 0 Then
            oEcurBalloonFrameObj = Nothing
            If curAccryIDAttrib.TextString <> String.Empty Then
                NewBalloonMaxPt = curAccryIDAttrib.GeometricExtents.MaxPoint
                NewBalloonMinPt = curAccryIDAttrib.GeometricExtents.MinPoint
            Else
                curAccryIDAttrib.UpgradeOpen()
                curAccryIDAttrib.TextString = "W"
                NewBalloonMaxPt = curAccryIDAttrib.GeometricExtents.MaxPoint
                NewBalloonMinPt = curAccryIDAttrib.GeometricExtents.MinPoint
                curAccryIDAttrib.TextString = String.Empty
                curAccryIDAttrib.DowngradeOpen()
            End If
        Else
            oEcurBalloonFrameObj = CType(acTrans.GetObject(AccryBalloonObjID, OpenMode.ForWrite), Entity)
            NewBalloonMaxPt = oEcurBalloonFrameObj.GeometricExtents.MaxPoint
            NewBalloonMinPt = oEcurBalloonFrameObj.GeometricExtents.MinPoint


        End If
        curAccryIDAttrib.UpgradeOpen()
        ' For subsystems both boxes are moved by the transform of the first block reference to the
        ' symbol's owning definition, so they are compared in that reference's space.
        If IsSubSys Then
            Dim ms As BlockTableRecord = CType(acTrans.GetObject(Symbol.OwnerId, OpenMode.ForRead), BlockTableRecord)
            Dim blkIdc As ObjectIdCollection = ms.GetBlockReferenceIds(True, False)
            Dim oEntity1 As BlockReference = CType(acTrans.GetObject(blkIdc(0), OpenMode.ForRead), BlockReference)
            OtherBalloonFrameEntityMaxPt = OtherBalloonFrameEntityMaxPt.TransformBy(oEntity1.BlockTransform)
            OtherBalloonFrameEntityMinPt = OtherBalloonFrameEntityMinPt.TransformBy(oEntity1.BlockTransform)

            NewBalloonMaxPt = NewBalloonMaxPt.TransformBy(oEntity1.BlockTransform)
            NewBalloonMinPt = NewBalloonMinPt.TransformBy(oEntity1.BlockTransform)
            oEntity1.Dispose()
        End If

        Dim NewItemIDBalloonWidth As Double = (OtherBalloonFrameEntityMaxPt.X - OtherBalloonFrameEntityMinPt.X)
        Dim NewItemIDBalloonHeight As Double = (OtherBalloonFrameEntityMaxPt.Y - OtherBalloonFrameEntityMinPt.Y)
        Dim OtherBalloonMidPtX As Double = (OtherBalloonFrameEntityMaxPt.X + OtherBalloonFrameEntityMinPt.X) / 2.0
        Dim OtherBalloonMidPtY As Double = (OtherBalloonFrameEntityMaxPt.Y + OtherBalloonFrameEntityMinPt.Y) / 2.0
        Dim NewBalloonMidPtX As Double = (NewBalloonMaxPt.X + NewBalloonMinPt.X) / 2.0
        Dim NewBalloonMidPtY As Double = (NewBalloonMaxPt.Y + NewBalloonMinPt.Y) / 2.0
        Dim Overlapping As Boolean = False
        Dim IsVerticalAlignment As Boolean = False
        ' Centres are rounded to two decimals and must be within 0.1. Example: neighbour X centre
        ' 10.004 rounds to 10.00 and new X centre is 10.08, a difference of 0.08, so the balloons
        ' get stacked. X is tested first, so when both axes match the stacking wins.
        If Math.Abs(Math.Round(OtherBalloonMidPtX, 2) - Math.Round(NewBalloonMidPtX, 2)) < 0.1 Then
            IsVerticalAlignment = True
            Overlapping = True
        ElseIf Math.Abs(Math.Round(OtherBalloonMidPtY, 2) - Math.Round(NewBalloonMidPtY, 2)) < 0.1 Then
            IsVerticalAlignment = False
            Overlapping = True
        End If
        ' If neither centre lines up, nothing moves, whatever the actual overlap.
        If Not Overlapping Then Exit Sub
        If IsVerticalAlignment = False Then
            Dim m_mtrxRelocateBalloon As Matrix3d
            ' The neighbour's right edge lies inside the new balloon's X span, so the new
            ' balloon's left-middle point is moved onto the neighbour's right-middle point.
            ' Example: neighbour X 0..2 and new X 1.5..3.5 give a shift of +0.5 in X, plus any
            ' difference between the Y centres.
            If OtherBalloonFrameEntityMaxPt.X > NewBalloonMinPt.X And OtherBalloonFrameEntityMaxPt.X < NewBalloonMaxPt.X Then
                Dim pt1 As New Point3d(OtherBalloonFrameEntityMaxPt.X, OtherBalloonFrameEntityMinPt.Y + ((OtherBalloonFrameEntityMaxPt.Y - OtherBalloonFrameEntityMinPt.Y) / 2), 0)
                Dim pt2 As New Point3d(NewBalloonMinPt.X, (NewBalloonMinPt.Y + (NewBalloonMaxPt.Y - NewBalloonMinPt.Y) / 2), 0)
                m_mtrxRelocateBalloon = Matrix3d.Displacement(pt2.GetVectorTo(pt1))
                If AccryBalloonObjID.Handle.Value <> 0 Then
                    oEcurBalloonFrameObj.TransformBy(m_mtrxRelocateBalloon)
                Else
                    ' With no frame the attribute itself stands in as the moved object, so
                    ' relocateConnectedIDs still receives an entity.
                    oEcurBalloonFrameObj = curAccryIDAttrib
                End If

                ' The attribute's alignment point moves by the same displacement, so the ID text
                ' stays inside its frame.
                curAccryIDAttrib.AlignmentPoint = curAccryIDAttrib.AlignmentPoint.TransformBy(m_mtrxRelocateBalloon)
                ' The identical matrix is passed on, so whatever relocateConnectedIDs moves shifts
                ' by the same offset as the balloon.
                relocateConnectedIDs(acTrans, AccessoryID, oEcurBalloonFrameObj, Symbol, m_mtrxRelocateBalloon, ModelSpaceEntity)
            ElseIf NewBalloonMaxPt.X > OtherBalloonFrameEntityMinPt.X And NewBalloonMinPt.X < OtherBalloonFrameEntityMinPt.X Then
                Dim pt2 As New Point3d(OtherBalloonFrameEntityMinPt.X, OtherBalloonFrameEntityMinPt.Y + ((OtherBalloonFrameEntityMaxPt.Y - OtherBalloonFrameEntityMinPt.Y) / 2), 0)
                Dim pt1 As New Point3d(NewBalloonMaxPt.X, (NewBalloonMinPt.Y + (NewBalloonMaxPt.Y - NewBalloonMinPt.Y) / 2), 0)
                m_mtrxRelocateBalloon = Matrix3d.Displacement(pt1.GetVectorTo(pt2))
                If AccryBalloonObjID.Handle.Value <> 0 Then
                    oEcurBalloonFrameObj.TransformBy(m_mtrxRelocateBalloon)
                Else
                    oEcurBalloonFrameObj = curAccryIDAttrib
                End If


                curAccryIDAttrib.AlignmentPoint = curAccryIDAttrib.AlignmentPoint.TransformBy(m_mtrxRelocateBalloon)
                relocateConnectedIDs(acTrans, AccessoryID, oEcurBalloonFrameObj, Symbol, m_mtrxRelocateBalloon, ModelSpaceEntity)
            End If
        Else
            Dim m_mtrxRelocateBalloon As Matrix3d
            ' The new balloon straddles the neighbour's top edge, so its bottom-centre is moved
            ' onto the neighbour's top-centre. Example: neighbour Y 0..1 and new Y 0.8..1.8 give a
            ' shift of +0.2 in Y.
            If OtherBalloonFrameEntityMaxPt.Y > NewBalloonMinPt.Y And NewBalloonMaxPt.Y > OtherBalloonFrameEntityMaxPt.Y Then
                Dim pt2 As New Point3d(OtherBalloonFrameEntityMinPt.X + ((OtherBalloonFrameEntityMaxPt.X - OtherBalloonFrameEntityMinPt.X) / 2.0), OtherBalloonFrameEntityMaxPt.Y, 0)
                Dim pt1 As New Point3d(NewBalloonMinPt.X + ((NewBalloonMaxPt.X - NewBalloonMinPt.X) / 2.0), NewBalloonMinPt.Y, 0)
                m_mtrxRelocateBalloon = Matrix3d.Displacement(pt1.GetVectorTo(pt2))
                If AccryBalloonObjID.Handle.Value <> 0 Then
                    oEcurBalloonFrameObj.TransformBy(m_mtrxRelocateBalloon)
                Else
                    oEcurBalloonFrameObj = curAccryIDAttrib
                End If


                curAccryIDAttrib.AlignmentPoint = curAccryIDAttrib.AlignmentPoint.TransformBy(m_mtrxRelocateBalloon)
                relocateConnectedIDs(acTrans, AccessoryID, oEcurBalloonFrameObj, Symbol, m_mtrxRelocateBalloon, ModelSpaceEntity)
            ElseIf NewBalloonMaxPt.Y > OtherBalloonFrameEntityMinPt.Y And OtherBalloonFrameEntityMinPt.Y > NewBalloonMinPt.Y Then  'this case might not exist
                Dim pt1 As New Point3d(OtherBalloonFrameEntityMinPt.X + ((OtherBalloonFrameEntityMaxPt.X - OtherBalloonFrameEntityMinPt.X) / 2.0), OtherBalloonFrameEntityMinPt.Y, 0)
                Dim pt2 As New Point3d(NewBalloonMinPt.X + ((NewBalloonMaxPt.X - NewBalloonMinPt.X) / 2.0), NewBalloonMaxPt.Y, 0)
                m_mtrxRelocateBalloon = Matrix3d.Displacement(pt2.GetVectorTo(pt1))
                If AccryBalloonObjID.Handle.Value <> 0 Then
                    oEcurBalloonFrameObj.TransformBy(m_mtrxRelocateBalloon)
                Else
                    oEcurBalloonFrameObj = curAccryIDAttrib
                End If


                curAccryIDAttrib.AlignmentPoint = curAccryIDAttrib.AlignmentPoint.TransformBy(m_mtrxRelocateBalloon)
                relocateConnectedIDs(acTrans, AccessoryID, oEcurBalloonFrameObj, Symbol, m_mtrxRelocateBalloon, ModelSpaceEntity)
            End If
        End If
    End Sub
    'draws accessory balloons to parent
    Public Sub DrawAccssryBalloon(SymbolID As ObjectId, AccessryID As String, Optional BalloonType As Settings.EnumBalloonType = HyDrawCAD2024_Utility.Settings.EnumBalloonType.kNone)

        ' This overload owns its transaction. It starts, commits, aborts and disposes it itself,
        ' takes no document lock and ignores reference-edit mode. IsSubSys stays False throughout.
        Dim IsSubSys As Boolean = False
        ' noBalloon, the default, means "use the configured accessory balloon type". Settings are
        ' read only when not already cached.
        If BalloonType = Settings.EnumBalloonType.kNone Then
            If ObjSettingsutility Is Nothing Then ObjSettingsutility = CUtility.ReadData(acDocument)
            BalloonType = ObjSettingsutility.AccessoryBalloonType
        End If

        Dim acTrans As Transaction = acDocument.Database.TransactionManager.StartTransaction
        Try
            ' Opened as a plain Entity, so any symbol with a handle can own the balloons.
            Dim oSymbol As Entity = CType(acTrans.GetObject(SymbolID, OpenMode.ForRead), Entity)
            Dim intCurID As Integer = CInt(AccessryID.Replace(strAccessoryID, String.Empty))
            Dim colReferenceData As Collection = Nothing  'this collection will contain the Dict Handle data, with key Param like: k & ObjectId, Value Param is the reference of the Corresponding ID Balloon
            Dim IDBalloonIDs As ObjectIdCollection = GetSymbolBalloonIDs(acTrans, oSymbol.Handle, colReferenceData, IsSubSys)
            Dim ReferenceToPreExistingIDBalloons As New ObjectIdCollection   'This collection will store the ObjectsIDs of ID Balloons having ID# >Currently selected Access Id# 
            Dim EleToEraseIds As New ObjectIdCollection  'This collection will store the ObjectsIDs of same ID# 
            Dim xdataASTRLValue As String
            For Each elemID As ObjectId In IDBalloonIDs
                xdataASTRLValue = colReferenceData("k" & elemID.ToString)
                Dim strthisAID As Integer = -1  ' for Item ID this value will be -1
                'handle ID# for (exst ID# >selected)
                If xdataASTRLValue.StartsWith(strAccessoryID) Then strthisAID = CInt(xdataASTRLValue.Replace(strAccessoryID, String.Empty))
                If strthisAID > intCurID Then ReferenceToPreExistingIDBalloons.Add(elemID)
                'handle same ID#
                If xdataASTRLValue.ToUpperInvariant = AccessryID.ToUpperInvariant Then EleToEraseIds.Add(elemID)
            Next
            Dim ColAlignedBalloonsDistFromSymbol As New Dictionary(Of ObjectId, String)   'dbObjId, Distance from Child of baloon of key = Distance from Parent Symbol of Baloon of Id = key (i.e balonn of Id = ColAlignedBalloonsDistFromSymbol.Keys(0) )
            If EleToEraseIds.Count > 0 Then 'erase existing
                ' Taken before erasing so the old balloon can still be opened as the alignment
                ' reference.
                ColAlignedBalloonsDistFromSymbol = GetAlignedBalloonIds(acTrans, ReferenceToPreExistingIDBalloons, EleToEraseIds(0))
                For Each ObjEraseID As ObjectId In EleToEraseIds
                    Dim AcadObj As Entity = CType(acTrans.GetObject(ObjEraseID, OpenMode.ForWrite), Entity)
                    AcadObj.Erase()
                    AcadObj.DowngradeOpen()
                Next
            End If
            'Now draw new 
            Dim IDBalloonSymbolObjId As ObjectId = Nothing, IDBalloonGeoPos As Point3d, IDBalloonTextHeight, IDBalloonTextMargin As Double
            GetBalloonGeometryData(IDBalloonSymbolObjId, IDBalloonGeoPos, IDBalloonTextHeight, IDBalloonTextMargin, AccessryID, oSymbol, acTrans)
            Dim IDBalloonMTextObjID As ObjectId = DrawItemIDBalloon(IDBalloonGeoPos, IDBalloonTextHeight, IDBalloonTextMargin, BalloonType, oSymbol, IsSubSys)
            'Now handle Xdata. To add Xdata to ID's mtext in Symbol in Modelspace.
            AddXdataToBalloon(IDBalloonMTextObjID, oSymbol.Handle, BalloonType, AccessryID)

            ' This overload always does a full reposition and never the overlap-only adjustment
            ' used for copy, paste and stretch.
            RePositionBalloonToAlign(acTrans, IDBalloonSymbolObjId, AccessryID, IDBalloonMTextObjID, oSymbol, IsSubSys, ModelSpaceEntity:=Nothing)

            ' Realignment happens before the commit, so the replacement and the shifted followers
            ' are saved together.
            If ColAlignedBalloonsDistFromSymbol.Count > 0 Then AlignBalloons(acTrans, ColAlignedBalloonsDistFromSymbol, IDBalloonMTextObjID, colReferenceData, ReferenceToPreExistingIDBalloons, oSymbol)

            '--- end commit transaction here.
            acTrans.Commit()  'Commit performs all operation and also turn off all ObjectReference, Alternate to Dispose()

        Catch ex As System.Exception
            ' Aborting undoes the erase and the new balloon together, so a failure never leaves
            ' the old balloon removed without a replacement.
            acTrans.Abort()   'to abort all operation on error

        Finally
            acTrans.Dispose()  'to turn off all object reference of object within transaction
        End Try


    End Sub
End Class

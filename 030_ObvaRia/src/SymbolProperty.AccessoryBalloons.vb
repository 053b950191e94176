Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports HyDrawCAD2024_Utility.Connections
Imports HyDrawCAD2024_Utility.Settings
Imports HyDrawCAD2024_Utility.utility

Partial Public Class SymbolProperty

    ''' <summary>
    ''' Finds the symbol's first item-number balloon and returns the move that brings the centre of
    ''' its extents onto the position GetEnvelopeAttributePosion gives. For extents (0,0)-(4,2) and
    ''' a target of (10,5), the centre is (2,1) and the displacement is (8,4). If no such balloon
    ''' exists or an exception occurs, the function falls through and returns the default Matrix3d
    ''' value.
    ''' </summary>
    Public Function GetItemIDBalloonDisplacement(ByVal acTrans As Transaction, ByVal oLine As Polyline) As Matrix3d
        Try
            Dim strBalloonType As String = String.Empty
            Dim collBallonDict As Collection = Nothing
            Dim oIdCollection As ObjectIdCollection = GetSymbolBalloonIDs(acTrans, oLine.Handle, collBallonDict, False)
            If oIdCollection.Count > 0 Then
                For Each oId As ObjectId In oIdCollection
                    Dim oEntity As Entity = acTrans.GetObject(oId, OpenMode.ForRead)
                    Dim oResultBuffer As ResultBuffer = oEntity.GetXDataForApplication(BalloonXdataAppName)
                    ' strBalloonType starts empty and is only changed by this call, so the type
                    ' test below depends on the value it leaves there.
                    isBalloonBelongsToSymbol(oLine.Handle, oResultBuffer, strBalloonType)
                    If strBalloonType = strItemIDTag Then
                        Dim MAxpoint As Point3d = oEntity.GeometricExtents.MaxPoint
                        Dim minpoint As Point3d = oEntity.GeometricExtents.MinPoint
                        Dim EntWidth As Double = MAxpoint.X - minpoint.X
                        Dim EntHeight As Double = MAxpoint.Y - minpoint.Y
                        ' Midpoint of the bounding box, with Z forced to 0, so the returned
                        ' displacement is planar.
                        Dim MeTextCenterpoint As New Point3d(minpoint.X + ((MAxpoint.X - minpoint.X) / 2), minpoint.Y + ((MAxpoint.Y - minpoint.Y) / 2), 0)
                        Dim strAccType As String = ""

                        Dim insPos As Point3d = GetEnvelopeAttributePosion(oLine, acTrans, strBalloonType, strAccType)
                        Return Matrix3d.Displacement(MeTextCenterpoint.GetVectorTo(insPos))
                    End If
                Next
            End If
        Catch ex As Exception
        End Try
    End Function
    ''' <summary>
    ''' Takes its own document lock and transaction around the transaction-level overload. Any
    ''' exception aborts the transaction, so none of the erasures are kept.
    ''' </summary>
    Public Sub DeleteAllBalloons(SymbolID As ObjectId)
        Using acDocLock As DocumentLock = acDocument.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
            Using actrans As Transaction = acDocument.Database.TransactionManager.StartTransaction
                Try
                    Dim Symbol As Entity = actrans.GetObject(SymbolID, OpenMode.ForRead)
                    DeleteAllBalloons(actrans, Symbol)
                    actrans.Commit()
                Catch ex As Exception
                    actrans.Abort()
                End Try
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Works inside the caller's transaction and erases every balloon found for the entity's
    ''' handle. An exception stops the loop and is passed on to the caller, whose transaction
    ''' decides whether erasures already made are kept.
    ''' </summary>
    Public Sub DeleteAllBalloons(ByVal acTrans As Transaction, ByVal blkRef As Entity)
        Try
            Dim oIdCollection As ObjectIdCollection = GetSymbolBalloonIDs(acTrans, blkRef.Handle)
            If oIdCollection.Count > 0 Then
                For Each oId As ObjectId In oIdCollection
                    Dim objEnt As Entity = acTrans.GetObject(oId, OpenMode.ForWrite)
                    objEnt.Erase()
                Next
            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Dispatches on the symbol kind: an outline shape goes to the envelope drawing path, and
    ''' anything else is treated as a block reference. When UpdateChild is set and the block is a
    ''' valid subsystem, its subsystem accessories are redrawn as well, in the same transaction,
    ''' before commit.
    ''' </summary>
    Public Sub DrawAccssryBalloon(ByVal SymbolID As ObjectId, ByVal AccessryID As String,
                   ByVal BalloonType As EnumBalloonType, ByVal UpdateChild As Boolean)

        Using tr As Transaction = acDocument.Database.TransactionManager.StartTransaction
            Dim blkRef As BlockReference
            Try
                Dim Symbol As Entity = tr.GetObject(SymbolID, OpenMode.ForRead)
                If IsEnvelope(Symbol) Then
                    DrawEnvelopeAccssryBalloon(tr, Symbol, AccessryID, BalloonType)
                Else
                    blkRef = Symbol
                    DrawAccssryBalloon(tr, blkRef, AccessryID, BalloonType)
                End If
                If UpdateChild Then
                    If IsValidSubSystem(blkRef) Then
                        Me.DrawBalloonForSubSystemAccessories(blkRef, BalloonType)
                    End If
                End If
                tr.Commit()
            Catch ex As Exception
                tr.Abort()
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' Derives the balloon type from the symbol itself through GetBalloonType with both flags set,
    ''' then delegates with that type.
    ''' </summary>
    Public Sub DrawAccssryBalloonForSubsystemChild(ByVal SymbolID As ObjectId, ByVal AccessryID As String)

        Dim BalloonType As EnumBalloonType = GetBalloonType(SymbolID, True, True)
        DrawAccssryBalloonForSubsystemChild(SymbolID, AccessryID, BalloonType)

    End Sub
    ''' <summary>
    ''' Replaces the balloon for one accessory on a subsystem child. Existing balloons for the same
    ''' accessory are erased, a new one is drawn and tagged, and balloons with higher accessory
    ''' numbers are realigned against it. Upper-layer lookup is switched on throughout.
    ''' </summary>
    Public Sub DrawAccssryBalloonForSubsystemChild(ByVal acTrans As Transaction, ByVal blkRef As BlockReference, ByVal AccessryID As String, ByVal BalloonType As EnumBalloonType)

        Try
            Dim CheckUpperLayer As Boolean = True
            ' Implicit string-to-Integer conversion: "AccessoryID5" gives 5. A non-numeric
            ' remainder throws, the catch below swallows it, and nothing is drawn.
            Dim intclickedAccID As Integer = AccessryID.Replace(strAccessoryID, String.Empty)
            Dim ballDictCol As Collection = Nothing
            ' ballDictCol is filled with each balloon's ID string, keyed as "k" plus the ObjectId
            ' text, which is the key format read in the loop.
            Dim ParentIDCollection As ObjectIdCollection = GetSymbolBalloonIDs(acTrans, blkRef.Handle, ballDictCol, CheckUpperLayer)
            Dim SameParentUpperLayBalloon As New ObjectIdCollection
            Dim SameParenLowerLayBalloon As New ObjectIdCollection
            For Each parentId As ObjectId In ParentIDCollection
                Dim AccID As String = ballDictCol("k" + parentId.ToString)
                ' Balloons whose ID lacks the accessory prefix keep -1, so they never count as
                ' higher than a clicked accessory number of zero or more.
                Dim IntAccID As Integer = -1
                If AccID.StartsWith(strAccessoryID) Then
                    IntAccID = AccID.Replace(strAccessoryID, String.Empty)
                End If
                ' Balloons numbered above the clicked accessory, for example 6 and 7 when 5 is
                ' clicked, are collected so they can be realigned after the new balloon is placed.
                If IntAccID > intclickedAccID Then
                    SameParentUpperLayBalloon.Add(parentId)
                End If
                ' Case-insensitive match, so balloons already shown for this accessory are
                ' gathered for erasing regardless of case.
                If AccID.ToUpperInvariant = AccessryID.ToUpperInvariant Then
                    SameParenLowerLayBalloon.Add(parentId)
                End If
            Next

            Dim UpperParentBallDic As New Dictionary(Of ObjectId, String)
            If SameParenLowerLayBalloon.Count > 0 Then
                ' The alignment map is built from the first existing balloon of this accessory
                ' before it is erased, because it must be read while that balloon still exists.
                ' With no existing balloon, the map stays empty and no realignment happens.
                UpperParentBallDic = GetAlignedBalloonIds(acTrans, SameParentUpperLayBalloon, SameParenLowerLayBalloon(0))
                For Each id As ObjectId In SameParenLowerLayBalloon
                    Dim bllEnt As Entity = acTrans.GetObject(id, OpenMode.ForWrite)
                    bllEnt.Erase()
                    ' Returns the erased object to read mode while the transaction continues with
                    ' further opens.
                    bllEnt.DowngradeOpen()
                Next
            End If
            Dim oEndPoint As Point3d
            Dim dblAngle As Double
            Dim dblBalloonRadius As Double
            Dim alignedBalloonId As ObjectId
            ' The four locals are passed in their default state and are then used by the drawing
            ' and repositioning calls that follow.
            GetBalloonGeometryData(alignedBalloonId, oEndPoint, dblAngle, dblBalloonRadius, AccessryID, blkRef, acTrans)
            Dim oBalloonId As ObjectId = DrawItemIDBalloon(oEndPoint, dblAngle, dblBalloonRadius, BalloonType, blkRef, CheckUpperLayer)
            ' Attaches the owner handle, type and accessory ID to the new balloon. The balloon
            ' lookups in this class search by the owner's handle.
            AddXdataToBalloon(oBalloonId, blkRef.Handle, BalloonType, AccessryID)
            If UpperParentBallDic.Count > 0 Then
                ' The first aligned balloon's side letter picks the stack: "R" or "L" gives a
                ' vertical stack, and "T" or "B" gives a horizontal stack. Any other letter leaves
                ' the field unchanged.
                If UpperParentBallDic.Values(0) = "R" Or UpperParentBallDic.Values(0) = "L" Then
                    AccessoryAutostack = EnumAutoStackAccessoryID.kVertical
                ElseIf UpperParentBallDic.Values(0) = "T" Or UpperParentBallDic.Values(0) = "B" Then
                    AccessoryAutostack = EnumAutoStackAccessoryID.kHorizontal
                End If
            End If
            RePositionBalloonToAlign(acTrans, alignedBalloonId, AccessryID, oBalloonId, blkRef, CheckUpperLayer, AccessoryAutostack, Nothing)
            If UpperParentBallDic.Count > 0 Then
                ' Realigns the higher-numbered balloons relative to the newly drawn one.
                AlignBalloons(acTrans, UpperParentBallDic, oBalloonId, ballDictCol, SameParentUpperLayBalloon, blkRef)
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Outline-shape counterpart of the subsystem routine. It uses the envelope geometry and
    ''' repositioning helpers with upper-layer lookup switched off. It runs in the caller's
    ''' transaction and commits nothing itself.
    ''' </summary>
    Public Sub DrawEnvelopeAccssryBalloon(ByVal acTrans As Transaction, ByVal oEnvelope As Polyline, ByVal AccessryID As String,
                    ByVal BalloonType As EnumBalloonType)
        Try
            Dim intclickedAccID As Integer = AccessryID.Replace(strAccessoryID, String.Empty)
            Dim ballDictCol As Collection = Nothing
            Dim oEnvelopeRef As Entity = Nothing
            If IsRefEditMode(acDocument) Then oEnvelopeRef = ReadChildDataUsingParentOrigin(oEnvelope, acDocument)
            Dim ParentIDCollection As ObjectIdCollection = GetSymbolBalloonIDs(acTrans, If(oEnvelopeRef IsNot Nothing, oEnvelopeRef.Handle, oEnvelope.Handle), ballDictCol, False)
            Dim SameParentUpperLayBalloon As New ObjectIdCollection
            Dim SameParenLowerLayBalloon As New ObjectIdCollection
            For Each parentId As ObjectId In ParentIDCollection
                Dim AccID As String = ballDictCol("k" + parentId.ToString)
                Dim IntAccID As Integer = -1
                If AccID.StartsWith(strAccessoryID) Then
                    IntAccID = AccID.Replace(strAccessoryID, String.Empty)
                End If
                If IntAccID > intclickedAccID Then
                    SameParentUpperLayBalloon.Add(parentId)
                End If
                If AccID.ToUpperInvariant = AccessryID.ToUpperInvariant Then
                    SameParenLowerLayBalloon.Add(parentId)
                End If
            Next
            Dim UpperParentBallDic As New Dictionary(Of ObjectId, String)
            If SameParenLowerLayBalloon.Count > 0 Then
                UpperParentBallDic = GetAlignedBalloonIds(acTrans, SameParentUpperLayBalloon, SameParenLowerLayBalloon(0))
                For Each id As ObjectId In SameParenLowerLayBalloon
                    Dim BalloonEnt As Entity = acTrans.GetObject(id, OpenMode.ForWrite)
                    BalloonEnt.Erase()
                    BalloonEnt.DowngradeOpen()
                Next
            End If
            Dim oEndPoint As Point3d
            Dim dblAngle As Double
            Dim dblBalloonRadius As Double
            Dim alignedBalloonId As ObjectId
            GetEnvBalloonGeometryData(alignedBalloonId, oEndPoint, dblAngle, dblBalloonRadius, AccessryID, oEnvelope, acTrans)
            Dim oBalloonId As ObjectId = DrawItemIDBalloon(oEndPoint, dblAngle, dblBalloonRadius, BalloonType, oEnvelope, False)
            ' While a reference is being edited in place, the balloon is tied to the matching
            ' referenced entity found by ReadChildDataUsingParentOrigin, so its ownership follows
            ' that entity. When no match is found, it falls back to the polyline's own handle.
            If IsRefEditMode(acDocument) Then
                oEnvelopeRef = ReadChildDataUsingParentOrigin(oEnvelope, acDocument)
                If oEnvelopeRef IsNot Nothing Then
                    AddXdataToBalloon(oBalloonId, oEnvelopeRef.Handle, BalloonType, AccessryID)
                    RePositionEnvelopeBalloonToAlign(acTrans, alignedBalloonId, AccessryID, oBalloonId, oEnvelope, False, oEnvelopeRef)
                Else
                    AddXdataToBalloon(oBalloonId, oEnvelope.Handle, BalloonType, AccessryID)
                    RePositionEnvelopeBalloonToAlign(acTrans, alignedBalloonId, AccessryID, oBalloonId, oEnvelope, False, Nothing)
                End If
            Else
                AddXdataToBalloon(oBalloonId, oEnvelope.Handle, BalloonType, AccessryID)
                RePositionEnvelopeBalloonToAlign(acTrans, alignedBalloonId, AccessryID, oBalloonId, oEnvelope, False, Nothing)
            End If

            If UpperParentBallDic.Count > 0 Then
                ' Higher-numbered balloons are realigned only when an existing balloon for this
                ' accessory supplied an alignment map.
                AlignBalloonsForEnvelope(acTrans, UpperParentBallDic, oBalloonId, ballDictCol, SameParentUpperLayBalloon, oEnvelope)
            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Self-contained variant that locks the document and owns its transaction. In in-place edit
    ''' mode, existing balloons are looked up by the referenced entity's handle, so the ones it
    ''' replaces belong to the same owner the new balloon is tied to. Unlike the transaction-level
    ''' overload, it does not call AlignBalloonsForEnvelope for higher-numbered balloons.
    ''' </summary>
    Public Sub DrawEnvelopeAccssryBalloon(ByVal SymbolID As ObjectId, ByVal AccessryID As String,
                    ByVal BalloonType As EnumBalloonType)
        Using acDocLock As DocumentLock = acDocument.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
            Using acTransaction As Transaction = acDocument.Database.TransactionManager.StartTransaction()
                Try
                    Dim oEnvelope As Polyline = acTransaction.GetObject(SymbolID, OpenMode.ForRead)
                    Dim intclickedAccID As Integer = AccessryID.Replace(strAccessoryID, String.Empty)
                    Dim ballDictCol As Collection = Nothing
                    Dim oIdCollection As ObjectIdCollection
                    Dim oEnvelopeRef As Entity = Nothing
                    If IsRefEditMode(acDocument) Then
                        ' Resolved once here and reused when tagging below, so lookup and tagging
                        ' use the same owner.
                        oEnvelopeRef = ReadChildDataUsingParentOrigin(oEnvelope, acDocument)
                        If oEnvelopeRef IsNot Nothing Then
                            oIdCollection = GetSymbolBalloonIDs(acTransaction, oEnvelopeRef.Handle, ballDictCol, False)
                        Else
                            oIdCollection = GetSymbolBalloonIDs(acTransaction, oEnvelope.Handle, ballDictCol, False)
                        End If
                    Else
                        oIdCollection = GetSymbolBalloonIDs(acTransaction, oEnvelope.Handle, ballDictCol, False)
                    End If
                    Dim SameParentUpperLayBalloon As New ObjectIdCollection
                    Dim SameParenLowerLayBalloon As New ObjectIdCollection
                    For Each parentId As ObjectId In oIdCollection
                        Dim AccID As String = ballDictCol("k" + parentId.ToString)
                        Dim IntAccID As Integer = -1
                        If AccID.StartsWith(strAccessoryID) Then
                            IntAccID = AccID.Replace(strAccessoryID, String.Empty)
                        End If
                        If IntAccID > intclickedAccID Then
                            SameParentUpperLayBalloon.Add(parentId)
                        End If
                        If AccID.ToUpperInvariant = AccessryID.ToUpperInvariant Then
                            SameParenLowerLayBalloon.Add(parentId)
                        End If
                    Next
                    Dim UpperParentBallDic As New Dictionary(Of ObjectId, String)
                    ' Balloons of the clicked accessory are erased before the replacement is
                    ' drawn. Otherwise the lookup by handle would find both the old and the new
                    ' balloon for that accessory.
                    If SameParenLowerLayBalloon.Count > 0 Then
                        UpperParentBallDic = GetAlignedBalloonIds(acTransaction, SameParentUpperLayBalloon, SameParenLowerLayBalloon(0))
                        For Each id As ObjectId In SameParenLowerLayBalloon
                            Dim BalloonEnt As Entity = acTransaction.GetObject(id, OpenMode.ForWrite)
                            BalloonEnt.Erase()
                            BalloonEnt.DowngradeOpen()
                        Next
                    End If
                    Dim oEndPoint As Point3d
                    Dim dblAngle As Double
                    Dim dblBalloonRadius As Double
                    Dim alignedBalloonId As ObjectId
                    GetEnvBalloonGeometryData(alignedBalloonId, oEndPoint, dblAngle, dblBalloonRadius, AccessryID, oEnvelope, acTransaction)
                    Dim oBalloonId As ObjectId = DrawItemIDBalloon(oEndPoint, dblAngle, dblBalloonRadius, BalloonType, oEnvelope, False)
                    If IsRefEditMode(acDocument) Then
                        If oEnvelopeRef IsNot Nothing Then
                            AddXdataToBalloon(oBalloonId, oEnvelopeRef.Handle, BalloonType, AccessryID)
                            RePositionEnvelopeBalloonToAlign(acTransaction, alignedBalloonId, AccessryID, oBalloonId, oEnvelope, False, oEnvelopeRef)
                        Else
                            AddXdataToBalloon(oBalloonId, oEnvelope.Handle, BalloonType, AccessryID)
                            RePositionEnvelopeBalloonToAlign(acTransaction, alignedBalloonId, AccessryID, oBalloonId, oEnvelope, False, Nothing)
                        End If
                    Else
                        AddXdataToBalloon(oBalloonId, oEnvelope.Handle, BalloonType, AccessryID)
                        RePositionEnvelopeBalloonToAlign(acTransaction, alignedBalloonId, AccessryID, oBalloonId, oEnvelope, False, Nothing)
                    End If
                    ' Committing is the only way the erasures and the new balloon persist; any
                    ' exception above aborts all of them together.
                    acTransaction.Commit()
                Catch ex As Exception
                    acTransaction.Abort()
                End Try
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Opens a transaction, reads the outline shape, derives the balloon type from that shape, and
    ''' delegates. Failures abort the whole transaction.
    ''' </summary>
    Public Sub DrawEnvelopeAccssryBalloonForChild(ByVal oEnvelopeID As ObjectId, ByVal AccessryID As String)
        Using acTransaction As Transaction = acDocument.Database.TransactionManager.StartTransaction()
            Try
                Dim oEnvelope As Polyline = acTransaction.GetObject(oEnvelopeID, OpenMode.ForRead)
                Dim BalloonType As EnumBalloonType = GetBalloonType(oEnvelope.ObjectId, True, True)
                DrawEnvelopeAccssryBalloonForChild(acTransaction, oEnvelope, AccessryID, BalloonType)
                acTransaction.Commit()
            Catch ex As Exception
                acTransaction.Abort()
            End Try
        End Using
    End Sub
    ''' <summary>
    ''' Same as the overload above, but the caller supplies the balloon type instead of having it
    ''' derived from the shape.
    ''' </summary>
    Public Sub DrawEnvelopeAccssryBalloonForChild(ByVal oEnvelopeID As ObjectId, ByVal AccessryID As String,
                    ByVal BalloonType As EnumBalloonType)
        Using acTransaction As Transaction = acDocument.Database.TransactionManager.StartTransaction()
            Try
                Dim oEnvelope As Polyline = acTransaction.GetObject(oEnvelopeID, OpenMode.ForRead)
                DrawEnvelopeAccssryBalloonForChild(acTransaction, oEnvelope, AccessryID, BalloonType)
                acTransaction.Commit()
            Catch ex As Exception
                acTransaction.Abort()
            End Try
        End Using
    End Sub

End Class

Imports HyDrawCAD2024_Utility
Imports Acad = Autodesk.AutoCAD.ApplicationServices.Application
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput

Partial Public Class SymbolProperty

    ''' <summary>
    ''' Re-draws the balloon for the given symbol.
    ''' </summary>
    ''' <param name="SymbolID">The Object ID of the symbol.</param>
    ''' <param name="UseCurrentBalloonType">Use the current balloon type.</param>
    ''' <param name="UpdateChild">OPTIONAL Updates the child items also.</param>
    ''' <remarks></remarks>
    Public Sub ReDrawSymbolsBalloons(ByVal SymbolID As ObjectId, ByVal UseCurrentBalloonType As Boolean, Optional ByVal UpdateChild As Boolean = False)
        'Lock the document to work with.
        Using acDocLock As DocumentLock = acDocument.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
            'Create a new transaction.
            Using actrans As Transaction = acDocument.Database.TransactionManager.StartTransaction
                ' Any exception below aborts the transaction, rolling back every balloon change
                ' made in this call. Both the first pass and the child pass commit together or not
                ' at all.
                Try
                    'Get the selected block and do work on it
                    Dim acSelEnt As Entity
                    'Get the selected block.
                    acSelEnt = actrans.GetObject(SymbolID, OpenMode.ForRead)
                    ' Envelopes are handled as Polylines and everything else as block references.
                    ' An entity that is neither fails its cast, ends in the Catch and aborts.
                    If IsEnvelope(acSelEnt) = False Then
                        ' The first pass always runs with UpdateChild False, so only this symbol's
                        ' own balloon and its visible accessory balloons are redrawn.
                        ReDrawSymbolsBalloons(actrans, CType(acSelEnt, BlockReference), UseCurrentBalloonType, False)
                    Else
                        ' Envelopes take the same path with or without UpdateChild, since
                        ' ReDrawEnvelopeBalloons has no child flag.
                        ReDrawEnvelopeBalloons(actrans, CType(acSelEnt, Polyline), UseCurrentBalloonType)
                    End If
                    ' A second pass runs only when children were requested and the entity is a
                    ' valid subsystem. For a block it repeats the redraw with UpdateChild True, so
                    ' DrawBalloon and DrawAccssryBalloon also reach the child items.
                    If UpdateChild = True Then
                        If IsValidSubSystem(acSelEnt) = True Then
                            If IsEnvelope(acSelEnt) = False Then
                                ReDrawSymbolsBalloons(actrans, CType(acSelEnt, BlockReference), UseCurrentBalloonType, True)
                            Else
                                ReDrawEnvelopeBalloons(actrans, CType(acSelEnt, Polyline), UseCurrentBalloonType)
                            End If
                        End If
                    End If

                    ' Commit happens only after both passes finish without throwing.
                    actrans.Commit()
                Catch ex As System.Exception
                    actrans.Abort()
                Finally

                End Try
            End Using
        End Using
    End Sub
    ''' <summary>
    ''' Redraws a block's balloons with an explicitly chosen balloon type instead of the saved or
    ''' current one. UpdateChild is forwarded as the typed overload's IsSubSystemChild argument. An
    ''' ID that is not a block reference fails the assignment and aborts.
    ''' </summary>
    Public Sub ReDrawSymbolsBalloons(ByVal SymbolID As ObjectId, ByVal BalloonType As Settings.EnumBalloonType, UpdateChild As Boolean)
        'DrawBalloon
        'Lock the document to work with.
        Using acDocLock As DocumentLock = acDocument.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
            'Create a new transaction.
            Using actrans As Transaction = acDocument.Database.TransactionManager.StartTransaction
                Try
                    Dim acSelBlkRef As BlockReference
                    'Get the selected block and do work on it
                    'Get the selected block.
                    acSelBlkRef = actrans.GetObject(SymbolID, OpenMode.ForRead)
                    ReDrawSymbolsBalloons(actrans, acSelBlkRef, BalloonType, UpdateChild)
                    acSelBlkRef.Dispose()
                    actrans.Commit()
                Catch ex As System.Exception
                    actrans.Abort()
                Finally

                End Try
            End Using
        End Using
    End Sub
    ''' <summary>
    ''' Moves every balloon linked to the envelope so the centre of its drawn extents sits on the
    ''' position of the attribute it labels. Accessory balloons that actually move also have their
    ''' child balloons moved. Work runs inside the caller's transaction, and an exception stops the
    ''' loop while keeping the balloons already moved.
    ''' </summary>
    Public Sub ReLocateEnvelopeBalloons(ByVal acTrans As Transaction, ByVal Envelope As Polyline)
        'Move the balloons of the envelope to their attribute positions.
        Try
            Dim strAttributeTag As String = String.Empty
            Dim strAttribute As String
            Dim BalloonsOn As Collection = Nothing
            Dim attloc As Point3d

            ' Collects the IDs of all balloons tied to the envelope's handle. The same collection
            ' is later handed to the accessory relocation so it can find related balloons.
            Dim ObjArrevloc As ObjectIdCollection = GetSymbolBalloonIDs(acTrans, Envelope.Handle, BalloonsOn, False)
            If ObjArrevloc.Count > 0 Then
                For Each OBIDs As ObjectId In ObjArrevloc
                    'Get the balloon
                    Dim SymbolBalloon As Entity = CType(acTrans.GetObject(OBIDs, OpenMode.ForWrite), Entity)
                    Dim resbufsymbal As ResultBuffer = SymbolBalloon.GetXDataForApplication(BalloonXdataAppName)
                    ' Resolves which attribute tag of the envelope this balloon labels, using the
                    ' balloon's XData.
                    isBalloonBelongsToSymbol(Envelope.Handle, resbufsymbal, strAttributeTag)


                    ' The balloon's bounding box gives its visual centre. For example, min (10,20)
                    ' and max (14,26) give a centre of (12,23,0).
                    Dim envlhe As Point3d = SymbolBalloon.GeometricExtents.MaxPoint
                    Dim envleB As Point3d = SymbolBalloon.GeometricExtents.MinPoint

                    Dim bLen As Double = envlhe.X - envleB.X
                    Dim bBri As Double = envlhe.Y - envleB.Y

                    ' Z is forced to 0, so the move is measured in the XY plane from a flat centre
                    ' point.
                    Dim acContainerCenter As New Point3d(envleB.X + ((envlhe.X - envleB.X) / 2), envleB.Y + ((envlhe.Y - envleB.Y) / 2), 0)
                    ' Target point for the balloon: where the envelope's attribute with this tag
                    ' sits. The attribute's value comes back in strAttribute for the accessory
                    ' step.
                    attloc = GetEnvelopeAttributePosion(Envelope, acTrans, strAttributeTag, strAttribute)

                    ' A pure displacement from the centre to the target. For a centre of (12,23,0)
                    ' and an attribute at (30,40,0), the vector is (18,17,0), so the balloon's
                    ' size and rotation are unchanged.
                    Dim acVector As Vector3d = acContainerCenter.GetVectorTo(attloc)
                    Dim acMatrix As Matrix3d = Matrix3d.Displacement(acVector)
                    SymbolBalloon.TransformBy(acMatrix)


                    ' Only accessory balloons that really moved trigger the child move. The item
                    ' balloon and balloons already in place skip it.
                    If acContainerCenter <> attloc And strAttributeTag <> strItemIDTag Then
                        'Move the accessory child sustem balloon
                        Call RelocateEnvelopeAccessoryBalloons(acTrans, Envelope, SymbolBalloon, strAttribute, ObjArrevloc)
                    End If

                    SymbolBalloon.Dispose()
                Next


            End If


        Catch ex As System.Exception

        End Try
    End Sub

    ''' <summary>
    ''' Re-draws the Envelope Balloons.
    ''' </summary>
    ''' <param name="acTrans">The AutoCAD transaction.</param>
    ''' <param name="oEnvelope">The Polyline containing the symbol.</param>
    ''' <remarks></remarks>
    Public Sub ReDrawEnvelopeBalloons(ByVal acTrans As Transaction, ByVal oEnvelope As Polyline, ByVal UseCurrentBalloonType As Boolean)
        ' Loads the saved settings once and reuses them on later calls.
        If ObjSettingsutility Is Nothing = True Then
            ObjSettingsutility = CUtility.ReadData(acDocument)
        End If

        ' Starts from the saved default style. When UseCurrentBalloonType is set, the envelope's
        ' own current style is used instead.
        Dim balloontype As Settings.EnumBalloonType
        balloontype = ObjSettingsutility.BalloonType
        If UseCurrentBalloonType = True Then
            balloontype = GetBalloonType(oEnvelope.ObjectId, False, False)
        End If


        Try

            ' Draws the envelope's main balloon before its accessory balloons.
            DrawEnvelopeBalloon(acTrans, oEnvelope, balloontype)

            'Now create Balloons for Attributes(Accessories) in the Envelope.
            'Get the balloon type for item 
            balloontype = GetBalloonType(oEnvelope.ObjectId, False, True)

            ' The accessory count from the envelope decides how many accessory balloons are drawn.
            ' For three accessories the tags are AccessoryID0, AccessoryID1 and AccessoryID2. With
            ' none, the loop body never runs.
            Dim ObjSpares As HyDrawSystem.Accessories = ReadAccessory(oEnvelope)
            For Ports As Integer = 0 To ObjSpares.Count - 1

                ' Each accessory is drawn with the style returned by GetBalloonType with its
                ' accessory flag True, whatever UseCurrentBalloonType says.
                DrawEnvelopeAccssryBalloon(acTrans, oEnvelope, strAccessoryID & Ports, balloontype)

            Next

        Catch ex As System.Exception
            Throw
        End Try

    End Sub
    ''' <summary>
    ''' Re-draws the Envelope Accessory Balloons.
    ''' </summary>
    ''' <param name="acTrans">The AutoCAD transaction.</param>
    ''' <param name="oEnvelope">The Polyline containing the symbol.</param>
    ''' <remarks></remarks>
    Public Sub ReDrawEnvelopeBalloonsForChild(ByVal acTrans As Transaction, ByVal oEnvelope As Polyline, ByVal UseCurrentBalloonType As Boolean)
        ' Counterpart of ReDrawEnvelopeBalloons that leaves the envelope's own balloon alone and
        ' redraws only its accessory balloons.
        If ObjSettingsutility Is Nothing = True Then
            ObjSettingsutility = CUtility.ReadData(acDocument)
        End If

        Dim balloontype As Settings.EnumBalloonType
        balloontype = ObjSettingsutility.BalloonType
        If UseCurrentBalloonType = True Then
            balloontype = GetBalloonType(oEnvelope.ObjectId, False, False)
        End If


        Try

            'Now create Balloons for Attributes(Accessories) in the Envelope.
            'Get the balloon type for item 
            balloontype = GetBalloonType(oEnvelope.ObjectId, False, True)

            ' Accessory tags are built the same way as in ReDrawEnvelopeBalloons, so both methods
            ' address the same balloons.
            Dim ObjSpares As HyDrawSystem.Accessories = ReadAccessory(oEnvelope)
            For Ports As Integer = 0 To ObjSpares.Count - 1
                DrawEnvelopeAccssryBalloon(acTrans, oEnvelope, strAccessoryID & Ports, balloontype)

            Next

        Catch ex As System.Exception
        End Try

    End Sub
    ''' <summary>
    ''' Re-draws the Symbol Balloon.
    ''' </summary>
    ''' <param name="acTrans">The AutoCAD transaction.</param>
    ''' <param name="SymbolID">The Object ID of the symbol.</param>
    ''' <remarks></remarks>
    Public Sub ReDrawSymbolsBalloonsForChild(ByVal acTrans As Transaction, ByVal SymbolID As ObjectId, ByVal UseCurrentBalloonType As Boolean)
        'Lock the document to work with.
        Using acDocLock As DocumentLock = acDocument.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)

            ' Works inside the caller's transaction but still takes its own document lock for the
            ' drawing calls below, which receive only the symbol ID.
            Dim acBlkRef As BlockReference
            Dim acSelEnt As Entity
            Dim balloontype As Settings.EnumBalloonType
            Dim accessoryballoontype As Settings.EnumBalloonType
            Try
                'Get the selected block.
                acSelEnt = acTrans.GetObject(SymbolID, OpenMode.ForRead)
                ' Only a block reference is kept. For any other entity acBlkRef stays Nothing, and
                ' the attribute pass below ends in the Catch.
                If TypeOf acSelEnt Is BlockReference Then
                    acBlkRef = acSelEnt
                End If

                If ObjSettingsutility Is Nothing = True Then
                    ObjSettingsutility = CUtility.ReadData(acDocument)
                End If

                ' Defaults come from the saved settings, with separate styles for the item balloon
                ' and the accessory balloons.
                balloontype = ObjSettingsutility.BalloonType
                accessoryballoontype = ObjSettingsutility.AccessoryBalloonType

                If UseCurrentBalloonType = True Then
                    ' For subsystem children, GetBalloonType is called with its first flag True.
                    ' Top-level symbols use False.
                    balloontype = GetBalloonType(SymbolID, True, False)
                    accessoryballoontype = GetBalloonType(SymbolID, True, True)
                End If


                Dim DrawBalloon1 As Boolean = True

                ' A port symbol gets an item balloon only if it already has an ITEM# balloon or
                ' the Portballoon setting is on. For example, a port with no balloon while
                ' Portballoon is False is skipped.
                If IsPortSymbol(acSelEnt) = True Then
                    Dim ObjectsPort As ObjectIdCollection = GetBalloonObjectIDs(acBlkRef.Handle, strItemIDTag, True)
                    If ObjectsPort.Count = 0 Then
                        If ObjSettingsutility Is Nothing = True Then
                            ObjSettingsutility = CUtility.ReadData(acDocument)
                        End If

                        With ObjSettingsutility
                            If .Portballoon = False Then
                                DrawBalloon1 = False
                            End If
                        End With
                    End If
                End If

                If DrawBalloon1 = True Then
                    ' The item balloon is drawn through the subsystem-child path, which takes only
                    ' the symbol ID and the chosen style.
                    DrawBalloonForSubsystemChild(SymbolID, balloontype)
                End If

                'Now redraw the Accessory symbol balloons if it is visible.
                balloontype = GetBalloonType(SymbolID, True, False)
                Dim IsSubSystemAccessoryVisible As Boolean = False
                ' Accessory balloons are drawn only for visible attributes whose tag starts with
                ' the accessory prefix, and they use the accessory style chosen above.
                Dim acAttCol As AttributeCollection = acBlkRef.AttributeCollection
                For Each objid As ObjectId In acAttCol
                    Dim referance As AttributeReference = CType(acTrans.GetObject(objid, OpenMode.ForRead), AttributeReference)
                    If referance.Tag.ToUpperInvariant.StartsWith(strAccessoryID.ToUpperInvariant) = True Then
                        If referance.Invisible = False Then
                            DrawAccssryBalloonForSubsystemChild(SymbolID, referance.Tag, accessoryballoontype)
                        End If
                    End If
                Next

            Catch ex As System.Exception
            End Try

        End Using

    End Sub
    ''' <summary>
    ''' Re-draws the Symbol Balloon.
    ''' </summary>
    ''' <param name="acTrans">The AutoCAD transaction.</param>
    ''' <param name="SymbolID">The Object ID of the symbol.</param>
    ''' <remarks></remarks>
    Public Sub ReDrawSymbolsBalloonsForChild(ByVal acTrans As Transaction, ByVal SymbolID As ObjectId, ByVal UseCurrentBalloonType As Boolean, ByVal UpdateChildAccessory As Boolean)
        'Lock the document to work with.
        Using acDocLock As DocumentLock = acDocument.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)

            ' Same as the three-argument overload, except the accessory balloon pass runs only
            ' when UpdateChildAccessory is True.
            Dim acBlkRef As BlockReference
            Dim acSelEnt As Entity
            Dim balloontype As Settings.EnumBalloonType
            Dim accessoryballoontype As Settings.EnumBalloonType
            Try
                'Get the selected block.
                acSelEnt = acTrans.GetObject(SymbolID, OpenMode.ForRead)
                If TypeOf acSelEnt Is BlockReference Then
                    acBlkRef = acSelEnt
                End If

                If ObjSettingsutility Is Nothing = True Then
                    ObjSettingsutility = CUtility.ReadData(acDocument)
                End If

                balloontype = ObjSettingsutility.BalloonType
                accessoryballoontype = ObjSettingsutility.AccessoryBalloonType

                If UseCurrentBalloonType = True Then
                    balloontype = GetBalloonType(SymbolID, True, False)
                    accessoryballoontype = GetBalloonType(SymbolID, True, True)
                End If

                Dim DrawBalloon1 As Boolean = True

                ' Applies the same port rule, reading settings that were already loaded a few
                ' steps earlier.
                If IsPortSymbol(acSelEnt) = True Then
                    Dim ObjectsPort As ObjectIdCollection = GetBalloonObjectIDs(acBlkRef.Handle, strItemIDTag, True)
                    If ObjectsPort.Count = 0 Then
                        With ObjSettingsutility
                            If .Portballoon = False Then
                                DrawBalloon1 = False
                            End If
                        End With
                    End If
                End If

                If DrawBalloon1 = True Then
                    DrawBalloonForSubsystemChild(SymbolID, balloontype)
                End If

                'Now redraw the Accessory symbol balloons if it is visible.
                balloontype = GetBalloonType(SymbolID, True, False)
                ' When UpdateChildAccessory is False, only the item balloon is redrawn and the
                ' accessory balloons are left as they are.
                If UpdateChildAccessory = True Then
                    Dim IsSubSystemAccessoryVisible As Boolean = False

                    Dim acAttCol As AttributeCollection = acBlkRef.AttributeCollection
                    For Each objid As ObjectId In acAttCol
                        Dim referance As AttributeReference = (acTrans.GetObject(objid, OpenMode.ForRead))
                        If referance.Tag.ToUpperInvariant.StartsWith(strAccessoryID.ToUpperInvariant) = True Then
                            If referance.Invisible = False Then
                                DrawAccssryBalloonForSubsystemChild(SymbolID, referance.Tag, accessoryballoontype)
                            End If
                        End If
                    Next
                End If
            Catch ex As System.Exception
            End Try

        End Using

    End Sub
    ''' <summary>
    ''' Re-draws the Symbol Balloon.
    ''' </summary>
    ''' <param name="acTrans">The AutoCAD transaction.</param>
    ''' <param name="blkRef">The block to draw.</param>
    ''' <remarks></remarks>
    Public Sub ReDrawSymbolsBalloons(ByVal acTrans As Transaction, ByVal blkRef As BlockReference, ByVal UseCurrentBalloonType As Boolean, ByVal UpdateChild As Boolean)
        ' Always reloads the settings, which also refreshes the cache used by the other methods.
        ObjSettingsutility = CUtility.ReadData(acDocument)
        Dim balloontype As Settings.EnumBalloonType
        ' Precedence of the default style: the hose style wins over the subsystem style, and the
        ' general style applies otherwise.
        balloontype = ObjSettingsutility.BalloonType
        If IsHose(blkRef) = True Then
            balloontype = ObjSettingsutility.HoseBalloonType
        ElseIf IsValidSubSystem(blkRef) = True Then
            balloontype = ObjSettingsutility.SubSystemBalloonType
        End If
        Dim acSelEntCh2 As Entity

        If UseCurrentBalloonType = True Then
            ' In reference-edit mode the current style is read from the child entity found through
            ' the parent's origin, not from the block itself.
            If IsRefEditMode(acDocument) = True Then
                acSelEntCh2 = ReadChildDataUsingParentOrigin(blkRef, acDocument)
                balloontype = GetBalloonType(acSelEntCh2.ObjectId, False, False)
            Else
                balloontype = GetBalloonType(blkRef.ObjectId, False, False)
            End If

        End If

        Try


            Dim DrawBalloon1 As Boolean = True

            ' Port symbols follow the Portballoon rule. Here the existing ITEM# balloons are
            ' looked up with the last flag False.
            If IsPortSymbol(blkRef) = True Then


                Dim ObjectsPort As ObjectIdCollection = GetBalloonObjectIDs(blkRef.Handle, strItemIDTag, False)
                If ObjectsPort.Count = 0 Then
                    With ObjSettingsutility
                        If .Portballoon = False Then
                            DrawBalloon1 = False
                        End If
                    End With
                End If
            End If

            If DrawBalloon1 = True Then
                'Redraw the balloon on telocation.
                DrawBalloon(blkRef.ObjectId, balloontype, UpdateChild)
            End If

            If IsRefEditMode(acDocument) = True Then
                acSelEntCh2 = ReadChildDataUsingParentOrigin(blkRef, acDocument)
                balloontype = GetBalloonType(acSelEntCh2.ObjectId, False, False)
            Else
                balloontype = GetBalloonType(blkRef.ObjectId, False, False)
            End If

            'Now create Balloons for Attributes(Accessories) in a Envelope or a Fitting
            'Get the balloon type for item 
            balloontype = ObjSettingsutility.AccessoryBalloonType

            Dim IsSubSystemAccessoryVisible As Boolean = False

            ' Accessory balloons use the saved AccessoryBalloonType, so the current-style lookup
            ' does not change their look. Only visible accessory attributes are drawn.
            Dim acAttCol As AttributeCollection = blkRef.AttributeCollection
            For Each objid As ObjectId In acAttCol
                Dim referance As AttributeReference = CType(acTrans.GetObject(objid, OpenMode.ForRead), AttributeReference)
                If referance.Tag.ToUpperInvariant.StartsWith(strAccessoryID.ToUpperInvariant) = True Then
                    If referance.Invisible = False Then
                        ' UpdateChild is passed on, so accessory balloons of child items are
                        ' included on a child pass.
                        DrawAccssryBalloon(blkRef.ObjectId, referance.Tag, balloontype, UpdateChild)
                    End If
                End If
            Next

        Catch ex As System.Exception
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Re-draws the Symbol Balloon.
    ''' </summary>
    ''' <param name="acTrans">The AutoCAD transaction.</param>
    ''' <param name="blkRef">The block to draw.</param>
    ''' <remarks></remarks>
    Public Sub ReDrawSymbolsBalloons(ByVal acTrans As Transaction, ByVal blkRef As BlockReference, ByVal BalloonType As Settings.EnumBalloonType, ByVal IsSubSystemChild As Boolean)
        ' Redraws a block's item and accessory balloons with one given style. Everything runs
        ' inside the caller's transaction, and this method takes no document lock of its own.
        Try


            Dim DrawBalloon1 As Boolean = True

            ' Settings are needed here only for the Portballoon check below.
            If ObjSettingsutility Is Nothing = True Then
                ObjSettingsutility = CUtility.ReadData(acDocument)
            End If

            If IsPortSymbol(blkRef) = True Then

                Dim ObjectsPort As ObjectIdCollection = GetBalloonObjectIDs(blkRef.Handle, strItemIDTag, False)
                If ObjectsPort.Count = 0 Then
                    With ObjSettingsutility
                        If .Portballoon = False Then
                            DrawBalloon1 = False
                        End If
                    End With
                End If
            End If

            If DrawBalloon1 = True Then
                'Redraw the balloon on telocation.
                DrawBalloon(acTrans, blkRef, BalloonType)
            End If

            'Now create Balloons for Attributes(Accessories) in a Envelope or a Fitting
            Dim IsSubSystemAccessoryVisible As Boolean = False

            Dim acAttCol As AttributeCollection = blkRef.AttributeCollection
            For Each objid As ObjectId In acAttCol
                Dim referance As AttributeReference = (acTrans.GetObject(objid, OpenMode.ForRead))
                If referance.Tag.ToUpperInvariant.StartsWith(strAccessoryID.ToUpperInvariant) = True Then
                    If referance.Invisible = False Then
                        ' Accessory balloons get the same BalloonType as the item balloon, unlike
                        ' the overload that reads AccessoryBalloonType from settings.
                        DrawAccssryBalloon(acTrans, blkRef, referance.Tag, BalloonType)
                    End If
                End If
            Next

        Catch ex As System.Exception

        End Try

    End Sub
    ''' <summary>
    ''' Block counterpart of ReLocateEnvelopeBalloons: each linked balloon's extents centre is moved
    ''' onto its attribute position. This method has no Try, so any exception reaches the caller's
    ''' transaction handling.
    ''' </summary>
    Public Sub RelocateAccessoryBalloons(ByVal acTrans As Transaction, ByVal blkRef As BlockReference)
        'Move the balloons of the symbol to their attribute positions.
        Dim strAttributeTag As String = String.Empty

        Dim BalloonsOn As Collection = Nothing
        Dim attloc As Point3d

        ' All balloons tied to the block's handle. The indexed loop walks the collection that is
        ' also passed to the accessory relocation.
        Dim ObjArrevloc As ObjectIdCollection = GetSymbolBalloonIDs(acTrans, blkRef.Handle, BalloonsOn, False)
        Dim attributeID As ObjectId
        If ObjArrevloc.Count > 0 Then
            For cnt As Integer = 0 To ObjArrevloc.Count - 1
                Dim OBIDs As ObjectId = ObjArrevloc.Item(cnt)
                'Get the balloon
                Dim SymbolBalloon As Entity = CType(acTrans.GetObject(OBIDs, OpenMode.ForWrite), Entity)
                Dim resbufsymbal As ResultBuffer = SymbolBalloon.GetXDataForApplication(BalloonXdataAppName)
                ' Resolves the balloon's attribute tag from its XData against the block's handle.
                isBalloonBelongsToSymbol(blkRef.Handle, resbufsymbal, strAttributeTag)


                Dim envlhe As Point3d = SymbolBalloon.GeometricExtents.MaxPoint
                Dim envleB As Point3d = SymbolBalloon.GeometricExtents.MinPoint

                Dim bLen As Double = envlhe.X - envleB.X
                Dim bBri As Double = envlhe.Y - envleB.Y

                ' Centre of the balloon's extents with Z set to 0. For example, min (2,2) and max
                ' (6,4) give (4,3,0).
                Dim acContainerCenter As New Point3d(envleB.X + ((envlhe.X - envleB.X) / 2), envleB.Y + ((envlhe.Y - envleB.Y) / 2), 0)
                ' Besides the position, GetAttributePosion returns attributeID, which identifies
                ' the accessory attribute for the child move below.
                attloc = GetAttributePosion(blkRef, acTrans, strAttributeTag, attributeID)

                Dim acVector As Vector3d = acContainerCenter.GetVectorTo(attloc)
                Dim acMatrix As Matrix3d = Matrix3d.Displacement(acVector)
                ' Translates the balloon without scaling or rotating it. A centre of (4,3,0) moved
                ' to an attribute at (10,8,0) gives a vector of (6,5,0).
                SymbolBalloon.TransformBy(acMatrix)


                ' Child balloons are moved only for accessory balloons that changed position,
                ' never for the ITEM# balloon.
                If acContainerCenter <> attloc And strAttributeTag <> strItemIDTag Then
                    'Move the accessory child sustem balloon
                    Call RelocateAccessoryBalloons(acTrans, blkRef, SymbolBalloon, attributeID, ObjArrevloc)
                End If

                SymbolBalloon.Dispose()
            Next

        End If

    End Sub


End Class

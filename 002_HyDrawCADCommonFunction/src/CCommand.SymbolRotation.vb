Option Explicit On
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.EditorInput
Imports System.Windows.Forms
Imports Autodesk.AutoCAD.Geometry
Imports HyDrawCAD2024_Utility
Imports Autodesk.AutoCAD.Colors

Imports System.Diagnostics.SymbolStore
Imports System.Runtime.InteropServices
Namespace Global.HyDrawCAD_CommonFunction

Partial Public Class CCommand


    ''' <summary>
    ''' Computes the union of the best-fit extents of the given block references and stores its
    ''' corners in StackMinPoint and StackMaxPoint. The first symbol seeds both corners and each
    ''' later one only widens them. For example, extents (0,0)-(2,1) and (1,-1)-(3,0.5) give a
    ''' minimum of (0,-1) and a maximum of (3,1). With an empty collection the arrays keep their
    ''' zero values, so both corners become the origin.
    ''' </summary>
    Public Shared Sub GetStackSymbolEXtents(ByVal acTrans As Transaction, ByVal SymbolIDs As ObjectIdCollection)
        'if Minpoint and MaxPoint is undefined then assgined the maxpoint and minpoint from existingsymbol
        Dim FirstSymbol As Boolean = True
        ' Index 0 holds X and index 1 holds Y; MaxPointMinX tracks the lower-left corner and
        ' MaxPointMaxY the upper-right corner.
        Dim MaxPointMinX(1) As Double
        Dim MaxPointMaxY(1) As Double
        For Each symbols As ObjectId In SymbolIDs
            Dim BlkRef As BlockReference = acTrans.GetObject(symbols, OpenMode.ForRead)
            Dim ObjExt As Extents3d = BlkRef.GeometryExtentsBestFit
            If FirstSymbol Then
                MaxPointMinX(0) = ObjExt.MinPoint.X
                MaxPointMinX(1) = ObjExt.MinPoint.Y
                MaxPointMaxY(0) = ObjExt.MaxPoint.X
                MaxPointMaxY(1) = ObjExt.MaxPoint.Y
                FirstSymbol = False
            Else
                If MaxPointMinX(0) > ObjExt.MinPoint.X Then
                    MaxPointMinX(0) = ObjExt.MinPoint.X
                End If
                If MaxPointMinX(1) > ObjExt.MinPoint.Y Then
                    MaxPointMinX(1) = ObjExt.MinPoint.Y
                End If

                If MaxPointMaxY(0) < ObjExt.MaxPoint.X Then
                    MaxPointMaxY(0) = ObjExt.MaxPoint.X
                End If
                If MaxPointMaxY(1) < ObjExt.MaxPoint.Y Then
                    MaxPointMaxY(1) = ObjExt.MaxPoint.Y
                End If

            End If
        Next
        StackMaxPoint = New Point3d(MaxPointMaxY(0), MaxPointMaxY(1), 0)
        StackMinPoint = New Point3d(MaxPointMinX(0), MaxPointMinX(1), 0)
    End Sub

    ''' <summary>
    ''' Rotates the contents of the symbol's block definition about the definition origin and keeps
    ''' texts at their original angle. First it records the old centre and classifies the
    ''' attributes. It clones the definition if it is shared, then rotates each entity and resets
    ''' the text angles. The display properties are then relocated, and finally the symbol is
    ''' shifted back to its old centre. ItemIDPresent is passed on to the relocation step and can be
    ''' set to False along the way.
    ''' </summary>
    Public Sub MyRotateSymbol(ByVal acTrans As Transaction, ByVal blkref As BlockReference, ByVal RotationAngle As Double, ByRef ItemIDPresent As Boolean)

        ' Keeps the angle before any mirroring sign change; it is used later to rotate the display
        ' properties about the insertion point.
        Dim AngleOfBlkReference As Double = RotationAngle
        ' A negative X scale means the reference is mirrored, so the definition contents are
        ' turned the other way to get the same visible rotation.
        If blkref.ScaleFactors.X < 0 Then
            RotationAngle = -RotationAngle
        End If
        Dim acDoc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim blktblrcd As BlockTableRecord
        blktblrcd = acTrans.GetObject(blkref.BlockTableRecord, OpenMode.ForWrite)

        'Rotating symbols
        Dim Rotationincremental As Matrix3d
        ' Captured before anything moves; the last step shifts the symbol so its new bounding-box
        ' centre returns to this point.
        Dim OldBlkCentPoint As Point3d = CommonFunction.GetCenterPointOfBoundingBox(blkref.GeometryExtentsBestFit)

        Dim InsideText As System.Collections.Generic.Dictionary(Of ObjectId, Boolean) = New Dictionary(Of ObjectId, Boolean)
        ' Fills InsideText with each live attribute and whether it counts as inside the symbol. It
        ' can also fill a blank ITEM# with "1" and clear ItemIDPresent.
        DisplayTextRotation(blkref, acTrans, InsideText, ItemIDPresent)
        Dim GProperties As New GroupProperties(InsideText)
        Dim GroupedPRoperties As Dictionary(Of ObjectId, HashSet(Of ObjectId)) = GProperties.GetGroupedDisplayProperties(acTrans)
        Dim RotateYText As Boolean
        Dim AttExtents As Extents3d
        ' Rotating a definition used by other references would rotate them too. So a shared
        ' definition is copied through Wblock and Insert into a new record with a GUID name, and
        ' only this reference is pointed at the copy.
        If blktblrcd.GetBlockReferenceIds(True, False).Count > 1 Then
            Dim ObjectsToClone As Database
            Dim clonedBTRid As ObjectId

            ObjectsToClone = acDoc.Database.Wblock(blktblrcd.ObjectId)
            clonedBTRid = acDoc.Database.Insert(String.Empty, ObjectsToClone, True)
            blkref.BlockTableRecord = clonedBTRid
            blktblrcd = acTrans.GetObject(clonedBTRid, OpenMode.ForWrite)
            blktblrcd.Name = System.Guid.NewGuid.ToString
            ObjectsToClone.Dispose()
        End If
        RotateYText = False
        ' Only an exact 90 sets the flag. For a mirrored symbol asked for 90 the angle is now -90,
        ' so the flag starts False and is flipped at the later check.
        If RotationAngle = 90 Then
            RotateYText = True
        Else
            RotateYText = False
        End If

        RotationAngle = (Math.PI / 180) * RotationAngle
        AngleOfBlkReference = (Math.PI / 180) * AngleOfBlkReference
        ' Rotates about the definition origin around the Z axis; the insertion point stays put
        ' while the contents turn.
        Rotationincremental = Matrix3d.Rotation(RotationAngle, New Vector3d(0, 0, 1), New Point3d(0, 0, 0))
        Dim enumerator As BlockTableRecordEnumerator = blktblrcd.GetEnumerator
        While enumerator.MoveNext
            Dim objectEntity As Entity = acTrans.GetObject(enumerator.Current, OpenMode.ForWrite)
            ' Every entity is rotated first; the branches below then undo the angle change for
            ' text-like entities so they stay readable.
            objectEntity.TransformBy(Rotationincremental)
            If TypeOf objectEntity Is BlockReference Then
                Dim Bref As BlockReference = objectEntity
                Dim BlkName As String
                Dim BlkTbl As BlockTableRecord
                BlkName = ""

                ' For a dynamic block, the name of the dynamic definition is compared instead of
                ' the reference's own name.
                If Bref.IsDynamicBlock Then
                    BlkTbl = acTrans.GetObject(Bref.DynamicBlockTableRecord, OpenMode.ForRead)
                    BlkName = BlkTbl.Name
                Else

                    BlkName = Bref.Name
                End If
                ' Nested port and orifice blocks (matched case-insensitively) have their attribute
                ' references reset upright instead of keeping the rotated angle.
                If BlkName.ToLower.Equals("port") Or BlkName.ToLower.Equals("orifice") Then


                    Dim ATTCOLL As AttributeCollection = Bref.AttributeCollection
                    For Each objectID As ObjectId In ATTCOLL
                        If Not objectID.IsErased Then
                            Dim attref As AttributeReference = acTrans.GetObject(objectID, OpenMode.ForWrite)
                            ' An attribute mirrored in Y is switched to being mirrored in X before
                            ' its angle is reset.
                            If attref.IsMirroredInY Then

                                attref.IsMirroredInY = False
                                attref.IsMirroredInX = True

                            End If
                            Try
                                ' The bounds are measured before and after the angle reset, and
                                ' both are handed to GetLocationAfterReset to pick the new
                                ' position. Any failure is swallowed so one bad attribute does not
                                ' stop the loop.
                                AttExtents = MiscMethods.AttributeBounds(attref)
                                attref.Rotation = 0
                                ' The angle stays 0 unless the outer symbol's rotation is within
                                ' 0.01 of 3.142 radians; in that case the attribute takes the
                                ' negated outer rotation.
                                If System.Math.Abs(blkref.Rotation - 3.142) < 0.01 Then
                                    attref.Rotation = (-blkref.Rotation)
                                End If

                                Dim AttExtents1 As Extents3d = MiscMethods.AttributeBounds(attref)
                                attref.Position = GetLocationAfterReset(attref.Position, AttExtents, AttExtents1)

                            Catch ex As System.Exception

                            End Try



                        End If

                    Next
                End If
            ElseIf TypeOf objectEntity Is AttributeDefinition Then
                Dim attdef As AttributeDefinition = objectEntity
                ' Attribute definitions are always set back to angle 0 after the rotation.
                attdef.Rotation = 0


            ElseIf TypeOf objectEntity Is DBText Then
                Dim txt As DBText = objectEntity
                ' Text that is empty or only whitespace keeps the rotated angle.
                If Not (txt.TextString.Trim = String.Empty) Then
                    Try
                        AttExtents = objectEntity.GeometricExtents
                        ' Subtracting the applied angle cancels the turn from TransformBy. For
                        ' example, text at 0 rotated by 90 degrees becomes π/2, and π/2 - π/2
                        ' brings it back to 0.
                        txt.Rotation = txt.Rotation - RotationAngle
                        txt.Position = GetLocationAfterReset(txt.Position, AttExtents, objectEntity.GeometricExtents)

                    Catch ex As System.Exception

                    End Try
                End If

            End If
        End While
        ' The matrix is rebuilt about the insertion point with the unmirrored angle for the
        ' display-property relocation.
        Rotationincremental = Matrix3d.Rotation(AngleOfBlkReference, New Vector3d(0, 0, 1), blkref.Position)
        'this is rotate the insideText by this value inside setDisplayP
        If Not AngleOfBlkReference = RotationAngle Then
            ' The two angles differ only when the symbol is mirrored and the angle is nonzero, so
            ' the flag is inverted for mirrored symbols. For example, mirrored -90 first gives
            ' True and ends as False.
            RotateYText = Not (RotateYText)
        End If

        Dim RotateGrouppropertyObject As RelocateDisplayPropertiesAfterRotation
        RotateGrouppropertyObject = New RelocateDisplayPropertiesAfterRotation(RotateYText, Rotationincremental, OldBlkCentPoint)
        RotateGrouppropertyObject.ItemIDPresent = ItemIDPresent
        RotateGrouppropertyObject.RelocateDisplayProperties(InsideText, acTrans, GroupedPRoperties)
        ' Orifice discs keep the position the rotation left them in; every other symbol is shifted
        ' by the vector from its new bounding-box centre to the old one.
        If Not oSymbolProperty.ISOrificeDisc(blkref) Then
            Dim objBoX As Extents3d = blkref.GeometryExtentsBestFit
            Dim BlkCenter As Point3d = CommonFunction.GetCenterPointOfBoundingBox(objBoX)
            blkref.TransformBy(Matrix3d.Displacement(BlkCenter.GetVectorTo(OldBlkCentPoint)))
        End If

    End Sub

    ''' <summary>
    ''' Stores a two-item XData group, the application name (code 1001) and the angle in degrees
    ''' (code 1040), on the attribute. The name is registered through RegisterXData first, and
    ''' assigning XData replaces any earlier group under that name.
    ''' </summary>
    Private Sub updatedisplayPropertyXdata(ByVal RotationAngleINDegree As Double, ByVal actrans As Transaction, ByVal Attref As AttributeReference, ByVal PropertyName As String, ByVal IsDPInside As Boolean)
        Dim RBuffer As New ResultBuffer
        RBuffer.Add(New TypedValue(1001, PropertyName))
        RBuffer.Add(New TypedValue(1040, RotationAngleINDegree))
        RegisterXData(actrans, RBuffer)
        Attref.XData = RBuffer
    End Sub


    ''' <summary>
    ''' Returns True only when both corners of the attribute bounds lie strictly inside the symbol's
    ''' best-fit extents, padded by OffSet on every side. OffSet is 0.4, or 0.4/25.4 (about 0.0157)
    ''' for metric drawings. For example, a block (0,0)-(10,5) in imperial pads to
    ''' (-0.4,-0.4)-(10.4,5.4). Bounds (1,1)-(10.2,2) then give True, while (1,1)-(11,2) give False.
    ''' A corner lying exactly on the padded edge counts as outside.
    ''' </summary>
    Private Function AttRefInorOut(ByVal bref As BlockReference, ByVal attextents As Extents3d, ByVal actrans As Transaction) As Boolean
        ' This function will detect whether the attribute extents is inside the block extents
        Dim OffSet As Double = 0.4
        If ObjsettingsUtility Is Nothing Then
            ObjsettingsUtility = CUtility.ReadData(acDoc)
        End If

        If ObjsettingsUtility.DrawingUnit = Settings.EnumUnitType.Imperial Then
            OffSet = OffSet / 25.4
        End If

        Dim BlockExtent_MaxPoint_X As Double
        Dim BlockExtent_MaxPoint_Y As Double
        Dim BlockExtent_MinPoint_X As Double
        Dim BlockExtent_MinPoint_Y As Double
        BlockExtent_MaxPoint_X = bref.GeometryExtentsBestFit.MaxPoint.X + OffSet
        BlockExtent_MaxPoint_Y = bref.GeometryExtentsBestFit.MaxPoint.Y + OffSet
        BlockExtent_MinPoint_X = bref.GeometryExtentsBestFit.MinPoint.X - OffSet
        BlockExtent_MinPoint_Y = bref.GeometryExtentsBestFit.MinPoint.Y - OffSet

        Dim AttRef_MAX_SYMBOLEXT As Point3d
        Dim AttRef_MIN_SYMBOLEXT As Point3d

        AttRef_MAX_SYMBOLEXT = attextents.MaxPoint
        AttRef_MIN_SYMBOLEXT = attextents.MinPoint

        If BlockExtent_MinPoint_X < AttRef_MIN_SYMBOLEXT.X And AttRef_MIN_SYMBOLEXT.X < BlockExtent_MaxPoint_X Then
            If BlockExtent_MinPoint_Y < AttRef_MIN_SYMBOLEXT.Y And AttRef_MIN_SYMBOLEXT.Y < BlockExtent_MaxPoint_Y Then
                If BlockExtent_MinPoint_X < AttRef_MAX_SYMBOLEXT.X And AttRef_MAX_SYMBOLEXT.X < BlockExtent_MaxPoint_X Then
                    If BlockExtent_MinPoint_Y < AttRef_MAX_SYMBOLEXT.Y And AttRef_MAX_SYMBOLEXT.Y < BlockExtent_MaxPoint_Y Then
                        Return True
                    End If
                Else
                    Return False
                End If
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Sorts each live attribute into InsideText as True (inside) or False (outside). Tags
    ''' containing ITEM# or ACCESSORYID are always False. Function and Solenoid tags are False when
    ''' their bounds meet the symbol's extents and True otherwise. All other tags are True when
    ''' inside the padded extents or when a nonzero angle is already stored, and False otherwise.
    ''' The ITEM# and ACCESSORYID checks ignore case; Function and Solenoid are case-sensitive.
    ''' </summary>
    Private Sub DisplayTextRotation(ByVal blkref As BlockReference, ByVal acTrans As Transaction, ByRef InsideText As Dictionary(Of ObjectId, Boolean), ByRef ItemIDPresent As Boolean)
        Dim ATTCOLL As AttributeCollection = blkref.AttributeCollection
        Dim RotateYText As Boolean = False
        For Each objectID As ObjectId In ATTCOLL
            If Not objectID.IsErased Then
                Dim attref As AttributeReference = acTrans.GetObject(objectID, OpenMode.ForWrite)
                Dim AttExtents As Extents3d
                AttExtents = MiscMethods.AttributeBounds(attref)
                ' A blank ITEM# is filled with "1" and ItemIDPresent is cleared; nothing here sets
                ' it back to True.
                If attref.Tag.ToUpperInvariant.Equals("ITEM#") Then
                    If (attref.TextString.Trim = String.Empty) Then
                        ItemIDPresent = False
                        attref.TextString = "1"
                    End If

                End If
                ' The XData application name is the attribute's own handle value, so each
                ' attribute keeps its angle under its own name.
                Dim Rbuf = attref.GetXDataForApplication(attref.Handle.Value)
                If Rbuf Is Nothing Then
                    ' On first sight the current angle is saved in degrees, so an attribute at π/2
                    ' radians stores 90.
                    updatedisplayPropertyXdata((180 / Math.PI) * attref.Rotation, acTrans, attref, attref.Handle.Value, RotateYText)
                    Rbuf = attref.GetXDataForApplication(attref.Handle.Value)
                End If
                Dim s = Rbuf.AsArray
                ' Item 0 is the application name and item 1 the stored angle in degrees; any
                ' nonzero angle makes an ordinary tag count as inside.
                Dim x = s(1).Value
                If (AttRefInorOut(blkref, AttExtents, acTrans) Or x <> 0.0) And ((Not attref.Tag.ToUpperInvariant.Contains("ITEM#")) And (Not attref.Tag.ToUpperInvariant.Contains("ACCESSORYID")) And (Not attref.Tag.Contains("Function")) And (Not attref.Tag.Contains("Solenoid"))) Then
                    InsideText.Add(objectID, True)

                ElseIf (Not attref.Tag.Contains("Function")) And (Not attref.Tag.Contains("Solenoid")) Then

                    InsideText.Add(objectID, False)
                End If

                If attref.Tag.Contains("Function") Or attref.Tag.Contains("Solenoid") Then
                    If DoExtentsIntersect(blkref.GeometryExtentsBestFit, AttExtents) Then
                        InsideText.Add(objectID, False)

                    Else
                        InsideText.Add(objectID, True)
                    End If
                End If

            End If
        Next
    End Sub

    ''' <summary>
    ''' this is a helper function to carry out snapping to grid
    ''' </summary>
    ''' <param name="GridSpace"></param>
    ''' <param name="BlkRef"></param>
    ''' <remarks></remarks>
    Public Sub GetNearestGridPoint(ByVal GridSpace As Point2d, ByVal BlkRef As BlockReference)

        ' Rounds the insertion point to the nearest grid multiple and moves the block by the
        ' difference. For example, (7.3, 2.6) on a 0.5 grid goes to (7.5, 2.5). Math.Round sends
        ' exact halves to the even multiple, and Z becomes 0.
        Dim X_GridLoc As Double
        Dim Y_GridLoc As Double
        Dim SnapPointLocation As Point3d
        Dim DispVector As Vector3d
        X_GridLoc = Math.Round(BlkRef.Position.X / GridSpace.X) * GridSpace.X
        Y_GridLoc = Math.Round(BlkRef.Position.Y / GridSpace.Y) * GridSpace.Y
        SnapPointLocation = New Point3d(X_GridLoc, Y_GridLoc, 0)
        DispVector = SnapPointLocation - BlkRef.Position
        BlkRef.TransformBy(Matrix3d.Displacement(DispVector))

    End Sub

    ''' <summary>
    ''' Snaps the block to the active viewport's grid increments; when either increment is zero the
    ''' block is left where it is.
    ''' </summary>
    Public Function MoveToGrid(ByVal tr As Transaction, ByVal blkRef As BlockReference)


        Dim ed As Editor = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor
        Dim VportTr As ViewportTableRecord = tr.GetObject(ed.ActiveViewportId, OpenMode.ForWrite)
        Dim GridSpace As Point2d = VportTr.GridIncrements
        If GridSpace.X = 0 OrElse GridSpace.Y = 0 Then
            'To avoid divid by 0
        Else
            GetNearestGridPoint(GridSpace, blkRef)
        End If
    End Function

    ''' <summary>
    ''' For each entity inside the symbol's definition that passes IsValidSymbol and carries
    ''' ComponentHandleStr XData, clears that XData and then calls AddXDataToChildComponent. The
    ''' document is locked for each entity, and a failure on one entity is swallowed so the rest are
    ''' still processed.
    ''' </summary>
    Private Sub UpdateChildEntityXData(ByVal acDoc As Document, ByVal acTrans As Transaction, ByVal blkEntity As Entity)

        Dim blkRef As BlockReference = blkEntity
        Dim blkTblRec As BlockTableRecord = acTrans.GetObject(blkRef.BlockTableRecord, OpenMode.ForRead)
        Dim blkEnum As BlockTableRecordEnumerator = blkTblRec.GetEnumerator
        While blkEnum.MoveNext
            Using acDocLock As DocumentLock = acDoc.LockDocument()
                Dim Entity1 As Entity
                Try

                    Entity1 = acTrans.GetObject(blkEnum.Current, OpenMode.ForWrite)
                    If oSymbolProperty.IsValidSymbol(Entity1) = True Then
                        Dim RBuf As ResultBuffer = Entity1.GetXDataForApplication("ComponentHandleStr")
                        Dim CompHandleStr As String = Entity1.Handle.Value
                        If Not RBuf Is Nothing Then
                            ' A buffer holding only the application name clears the values stored
                            ' under that name.
                            Entity1.XData = New ResultBuffer(New TypedValue(1001, "ComponentHandleStr"))
                            RBuf.Dispose()

                            oSymbolProperty.AddXDataToChildComponent(Entity1)
                            Entity1.DowngradeOpen()
                        End If
                    End If
                Catch ex As System.Exception
                End Try
            End Using

        End While
    End Sub

    ''' <summary>
    ''' Rotates all selected block references in one transaction, with the document locked
    ''' throughout. It commits only if every symbol succeeds and aborts otherwise, so no partial
    ''' rotation remains. A stacked symbol rotates its whole stack once; other entity types are
    ''' skipped.
    ''' </summary>
    Public Sub RotateSymbols(ByVal SymbolsObjID As ObjectIdCollection, ByVal RotationAngle As Double)
        Dim Acddb As Database = acDoc.Database
        Dim trans As Transaction = Acddb.TransactionManager.StartTransaction
        Dim DocLock As DocumentLock = acDoc.LockDocument()
        Try
            Try
                Dim symPropRecord As HyDrawCAD2024_Utility.Settings
                If ObjsettingsUtility Is Nothing Then
                    ObjsettingsUtility = CUtility.ReadData(acDoc)
                End If
                symPropRecord = ObjsettingsUtility

                Dim RotatedSymbols As ObjectIdCollection
                RotatedSymbols = New ObjectIdCollection
                For Each objID As ObjectId In SymbolsObjID
                    Dim obj As Entity = trans.GetObject(objID, OpenMode.ForWrite)
                    If TypeOf obj Is BlockReference Then
                        If IsStacked(obj.ObjectId) Then
                            Dim StackedSymbols As ObjectIdCollection
                            Dim CollectionSize As Integer
                            StackedSymbols = New ObjectIdCollection
                            ' Only stack members are recorded in RotatedSymbols, so choosing two
                            ' symbols from one stack rotates that stack only once.
                            If Not RotatedSymbols.Contains(objID) Then

                                ' IsStackedSymbols fills StackedSymbols and sets CollectionSize;
                                ' nothing is rotated when it returns False.
                                If IsStackedSymbols(objID, StackedSymbols, CollectionSize) Then

                                    For Each RotateSymbolObjId As ObjectId In StackedSymbols
                                        obj = trans.GetObject(RotateSymbolObjId, OpenMode.ForWrite)
                                        RotateSingleSymbol(trans, obj, symPropRecord, RotationAngle, True)
                                        RotatedSymbols.Add(RotateSymbolObjId)
                                    Next
                                End If

                            End If
                        Else

                            RotateSingleSymbol(trans, obj, symPropRecord, RotationAngle, False)
                        End If
                    End If
                Next
                trans.Commit()
            Catch ex As System.Exception
                trans.Abort()
                acDoc.Editor.WriteMessage(vbLf & "Rotation failed: " & ex.Message & vbLf)
            End Try
        Finally
            ' The lock is released before the transaction is disposed, on both the commit and the
            ' abort paths.
            DocLock.Dispose()
            trans.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' Rotates an orifice's attributes about the world origin while keeping each text's angle. It
    ''' then moves the balloons by the vector from the ItemIDBefPos result to the new ITEM#
    ''' position. If no attribute has the exact tag ITEM#, DefaultItemIDPos keeps its default of the
    ''' origin.
    ''' </summary>
    Private Sub NewOrificeRotate(ByVal oRfBlk As BlockReference, ByVal otrans As Transaction, ByVal RotationAngle As Double)
        oRfBlk.UpgradeOpen()
        If Not oRfBlk Is Nothing Then
            Dim defaultBlkPos As Point3d = ItemIDBefPos(oRfBlk, otrans)
            Dim Attributes As AttributeCollection = oRfBlk.AttributeCollection
            Dim AttributePropList As New Dictionary(Of String, Point3d)
            Dim Component As Entity
            Dim DefaultItemIDPos As Point3d
            For Each CompobjID As ObjectId In Attributes


                Component = otrans.GetObject(CompobjID, OpenMode.ForRead)
                If TypeOf Component Is AttributeReference Then
                    Dim Attref As AttributeReference = Component
                    Dim AttExtents As New Extents3d
                    ' If the bounds cannot be read, AttExtents keeps its default value and is
                    ' still passed to GetLocationAfterReset.
                    Try
                        AttExtents = Attref.GeometricExtents
                    Catch ex As System.Exception

                    End Try

                    Attref.UpgradeOpen()
                    Dim bl As Point3d = oRfBlk.GeometryExtentsBestFit.MaxPoint
                    Dim Ble As Point3d = oRfBlk.GeometryExtentsBestFit.MinPoint

                    Dim RotationInRadians As Double = (Math.PI / 180) * RotationAngle

                    ' The angle is lowered first and the TransformBy below adds it back, so the
                    ' net text angle is unchanged while the position turns. For example, 0 becomes
                    ' -π/2 and then returns to 0.
                    Attref.Rotation = Attref.Rotation - RotationInRadians

                    Attref.Position = GetLocationAfterReset(Attref.Position, AttExtents, Attref.GeometricExtents)

                    Dim MyRotation1 As Matrix3d = Matrix3d.Rotation(RotationInRadians, New Vector3d(0, 0, 1), New Point3d(0, 0, 0))
                    Attref.TransformBy(MyRotation1)
                    ' The tag comparison here is exact and case-sensitive.
                    If Attref.Tag = "ITEM#" Then
                        DefaultItemIDPos = Attref.Position


                    End If
                    Attref.DowngradeOpen()

                End If

            Next
            ' The orifice is reopened as an Entity only to pass it to RelocateBalloons.
            Dim RotatedBlkRef As Entity = otrans.GetObject(oRfBlk.ObjectId, OpenMode.ForRead)


            Dim RelocateVector As Matrix3d = Matrix3d.Displacement(defaultBlkPos.GetVectorTo(DefaultItemIDPos))
            Dim Rbal As New ObvaRia.SymbolProperty(acDoc)
            Rbal.RelocateBalloons(RotatedBlkRef, RelocateVector, otrans, False)
            Rbal = Nothing
        End If
        oRfBlk.DowngradeOpen()
    End Sub

    ''' <summary>
    ''' Returns the absolute distance along the axis that matches the alignment, ignoring case: Y
    ''' for TOP or BOTTOM, X for LEFT or RIGHT. For example, (2,5) and (2,3.5) with "top" give 1.5.
    ''' Any other alignment falls through, and the result is 0, the default for Double.
    ''' </summary>
    Private Function GetTolerance(ByVal OldPortpositionForOrifice As Point3d, _
                                 ByVal CPoint As Point3d, ByVal PortAlignment As String) As Double
        If PortAlignment.ToUpperInvariant = "TOP" Then
            Return Math.Abs(CPoint.Y - OldPortpositionForOrifice.Y)
        ElseIf PortAlignment.ToUpperInvariant = "BOTTOM" Then
            Return Math.Abs(OldPortpositionForOrifice.Y - CPoint.Y)
        ElseIf PortAlignment.ToUpperInvariant = "LEFT" Then
            Return Math.Abs(OldPortpositionForOrifice.X - CPoint.X)
        ElseIf PortAlignment.ToUpperInvariant = "RIGHT" Then
            Return Math.Abs(CPoint.X - OldPortpositionForOrifice.X)
        End If


    End Function


End Class
End Namespace

Option Strict Off
Option Explicit On

Imports System.Collections.Generic
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports System.Data.OleDb
Imports HyDrawCAD_PropertyManager
Imports HyDrawCAD_CommonFunction
Imports ObvaRia
Partial Public Class LibraryExplorer
    Inherits System.Windows.Forms.UserControl
#Region "Sym Rotation and Flip"
    ''' <summary>
    ''' Walks the symbol's block definition and, for the first nested PORT block whose PORT_NAME
    ''' equals PortText, classifies its world position against the symbol's bounding-box centre. It
    ''' returns an empty string when no such port exists.
    ''' </summary>
    Function CheckPortPositionTopBottom(bref As BlockReference, acTrans As Autodesk.AutoCAD.DatabaseServices.Transaction) 'Rally Item: 2498 set Port TOP and BOTTOM condition
        Dim strpositiontopbottom As String = String.Empty
        Dim acBlkTbleRec As BlockTableRecord = acTrans.GetObject(bref.BlockTableRecord, OpenMode.ForRead)
        Dim acEnt As DBObject = Nothing
        Dim acBlkRef As BlockReference = Nothing
        Dim acBlkRecEnumr As BlockTableRecordEnumerator = acBlkTbleRec.GetEnumerator

        Dim MinPt As Point3d = bref.GeometryExtentsBestFit().MinPoint
        Dim MaxPt As Point3d = bref.GeometryExtentsBestFit().MaxPoint

        ' The centre is the midpoint of the best-fit world extents, with Z forced to 0; as in
        ' CheckPortPosition, this centre is passed on without the block transform.
        Dim SymCenterPt As Point3d = New Point3d((MinPt.X + MaxPt.X) / 2, (MinPt.Y + MaxPt.Y) / 2, 0)

        While acBlkRecEnumr.MoveNext
            acEnt = acTrans.GetObject(acBlkRecEnumr.Current, OpenMode.ForRead)
            If TypeOf acEnt Is BlockReference Then
                acBlkRef = CType(acEnt, BlockReference)

                If Not (acBlkRef.Name.ToUpper = "PORT") Then
                    Continue While
                End If

                ' Nested port positions are in block-definition space, so the reference's
                ' transform is applied to compare them with the world-space centre.
                Dim PortPt As Point3d = acBlkRef.Position.TransformBy(bref.BlockTransform)
                Dim attColl As AttributeCollection = acBlkRef.AttributeCollection

                For Each attId As ObjectId In attColl
                    Dim attRef As AttributeReference = acTrans.GetObject(attId, OpenMode.ForRead)
                    If Not attRef.Tag.ToUpper() = "PORT_NAME" Then Continue For

                    If Not attRef.TextString = PortText Then Continue For

                    strpositiontopbottom = IsPortTopBottom(SymCenterPt, PortPt)

                    ' Exit While stops at the first matching port, so a duplicate PORT_NAME
                    ' further on is ignored.
                    Exit While
                Next
            End If
        End While
        Return strpositiontopbottom
    End Function

    ''' <summary>
    ''' Same scan as CheckPortPosition's top/bottom twin, but it gives the left/right class. It has
    ''' no early exit, so when several ports share PortText, the last one in definition order
    ''' decides the result.
    ''' </summary>
    Function CheckPortPosition(bref As BlockReference, acTrans As Autodesk.AutoCAD.DatabaseServices.Transaction) 'Rally Item: 2498 set Port condition
        Dim strpositionleftright As String = String.Empty
        Dim acBlkTbleRec As BlockTableRecord = acTrans.GetObject(bref.BlockTableRecord, OpenMode.ForRead)
        Dim acEnt As DBObject = Nothing
        Dim acBlkRef As BlockReference = Nothing
        Dim acBlkRecEnumr As BlockTableRecordEnumerator = acBlkTbleRec.GetEnumerator

        Dim MinPt As Point3d = bref.GeometryExtentsBestFit().MinPoint
        Dim MaxPt As Point3d = bref.GeometryExtentsBestFit().MaxPoint

        Dim SymCenterPt As Point3d = New Point3d((MinPt.X + MaxPt.X) / 2, (MinPt.Y + MaxPt.Y) / 2, 0)
        ' Here the extents centre is already in world space and is compared with the port point
        ' as is.
        Dim SymCenterPtNew As Point3d = SymCenterPt

        While acBlkRecEnumr.MoveNext
            acEnt = acTrans.GetObject(acBlkRecEnumr.Current, OpenMode.ForRead)
            If TypeOf acEnt Is BlockReference Then
                acBlkRef = CType(acEnt, BlockReference)

                If Not (acBlkRef.Name.ToUpper = "PORT") Then
                    Continue While
                End If

                Dim PortPt As Point3d = acBlkRef.Position.TransformBy(bref.BlockTransform)
                Dim attColl As AttributeCollection = acBlkRef.AttributeCollection

                For Each attId As ObjectId In attColl
                    Dim attRef As AttributeReference = acTrans.GetObject(attId, OpenMode.ForRead)
                    If Not attRef.Tag.ToUpper() = "PORT_NAME" Then Continue For

                    If Not attRef.TextString = PortText Then Continue For

                    strpositionleftright = IsPortLeftRight(SymCenterPtNew, PortPt)
                Next
            End If
        End While
        Return strpositionleftright
    End Function


    ''' <summary>
    ''' Rotates the symbol by the given angle, then translates it back so its insertion point ends
    ''' where it started. The same translation is applied to the symbol's item-number label and its
    ''' balloons, so they keep their offset from the symbol.
    ''' </summary>
    Private Sub RotateReplaceSymbol(ByVal oCommand As CCommand, ByVal oTrans As Transaction,
                                    ByVal symbol As BlockReference, ByVal rotationAngle As Double)
        Dim oldSymbolCenter As Point3d = symbol.Position
        CCommand.RotateSymbol(oTrans, symbol, rotationAngle)
        Dim newSymbolCenter As Point3d = symbol.Position
        ' The vector runs from the post-rotation insertion point back to the original one, undoing
        ' any drift the rotation helper introduced.
        Dim oDisp As Matrix3d = Matrix3d.Displacement(newSymbolCenter.GetVectorTo(oldSymbolCenter))
        symbol.TransformBy(oDisp)
        DisplaceBalloon(oTrans, symbol, oDisp)
    End Sub

    ''' <summary>
    ''' Mirror counterpart of RotateReplaceSymbol: the symbol is mirrored through its ObjectId, and
    ''' the insertion-point drift is then translated away together with the balloons.
    ''' </summary>
    Private Sub MirrorReplaceSymbol(ByVal oCommand As CCommand, ByVal oTrans As Transaction,
                                    ByVal symbol As BlockReference, ByVal symbolObjId As ObjectId,
                                    ByVal flipHorizontal As Boolean)
        Dim oldSymbolCenter As Point3d = symbol.Position
        oCommand.MirrorSymbol(symbolObjId, flipHorizontal)
        Dim newSymbolCenter As Point3d = symbol.Position
        Dim oDisp As Matrix3d = Matrix3d.Displacement(newSymbolCenter.GetVectorTo(oldSymbolCenter))
        symbol.TransformBy(oDisp)
        DisplaceBalloon(oTrans, symbol, oDisp)
    End Sub

    ''' <summary>
    ''' Moves the symbol so the midpoint of its best-fit extents lands on targetCenter. Rotation and
    ''' mirroring pivot on the insertion point, so without this the bounding box would wander off
    ''' the replaced symbol's spot.
    ''' </summary>
    Private Sub RecenterReplaceSymbol(ByVal oTrans As Transaction, ByVal symbol As BlockReference,
                                      ByVal targetCenter As Point3d)
        Dim currentMinPt As Point3d = symbol.GeometryExtentsBestFit().MinPoint
        Dim currentMaxPt As Point3d = symbol.GeometryExtentsBestFit().MaxPoint
        Dim currentCenter As Point3d = New Point3d(
            (currentMinPt.X + currentMaxPt.X) / 2,
            (currentMinPt.Y + currentMaxPt.Y) / 2,
            0)

        ' The move, and the balloon update with it, is skipped when the box is already on target.
        If currentCenter <> targetCenter Then
            Dim oDisp As Matrix3d = Matrix3d.Displacement(currentCenter.GetVectorTo(targetCenter))
            symbol.TransformBy(oDisp)
            DisplaceBalloon(oTrans, symbol, oDisp)
        End If
    End Sub

    ''' <summary>
    ''' Tests whether the symbol's current orientation reproduces the stored port layout. The
    ''' reference port must match both Pos and PosTopBottom. With exactly two ports, the other port
    ''' must also agree with whatever the dictionaries record for it.
    ''' </summary>
    Private Function ReplacePortStateMatches(ByVal symbol As BlockReference,
                                             ByVal oTrans As Transaction) As Boolean
        ' A missing reference port yields an empty string, which fails here unless Pos is blank
        ' too.
        If Not String.Equals(CheckPortPosition(symbol, oTrans).Trim(), Pos.Trim(), StringComparison.OrdinalIgnoreCase) Then
            Return False
        End If

        If Not String.Equals(CheckPortPositionTopBottom(symbol, oTrans).Trim(), PosTopBottom.Trim(), StringComparison.OrdinalIgnoreCase) Then
            Return False
        End If

        ' Only two-port symbols get the second check; for one or three ports, matching the
        ' reference port alone is enough.
        If PortPosDict.Count = 2 Then
            Dim otherPortText As String = String.Empty
            ' Picks the first dictionary key that differs from PortText (case-insensitive); with
            ' two keys, this is the other port.
            For Each key As String In PortPosDict.Keys
                If Not String.Equals(key, PortText, StringComparison.OrdinalIgnoreCase) Then
                    otherPortText = key
                    Exit For
                End If
            Next

            If Not otherPortText = String.Empty Then
                Dim acBlkTbleRec As BlockTableRecord = oTrans.GetObject(symbol.BlockTableRecord, OpenMode.ForRead)
                Dim acEnt As DBObject = Nothing
                Dim acBlkRef As BlockReference = Nothing
                Dim acBlkRecEnumr As BlockTableRecordEnumerator = acBlkTbleRec.GetEnumerator

                Dim MinPt As Point3d = symbol.GeometryExtentsBestFit().MinPoint
                Dim MaxPt As Point3d = symbol.GeometryExtentsBestFit().MaxPoint
                Dim SymCenterPt As Point3d = New Point3d((MinPt.X + MaxPt.X) / 2, (MinPt.Y + MaxPt.Y) / 2, 0)
                Dim SymCenterPtNew As Point3d = SymCenterPt
                Dim otherPos As String = String.Empty
                Dim otherPosTopBottom As String = String.Empty

                While acBlkRecEnumr.MoveNext
                    acEnt = oTrans.GetObject(acBlkRecEnumr.Current, OpenMode.ForRead)
                    If TypeOf acEnt Is BlockReference Then
                        acBlkRef = CType(acEnt, BlockReference)
                        If Not acBlkRef.Name.ToUpper = "PORT" Then Continue While

                        Dim PortPt As Point3d = acBlkRef.Position.TransformBy(symbol.BlockTransform)
                        Dim attColl As AttributeCollection = acBlkRef.AttributeCollection

                        For Each attId As ObjectId In attColl
                            Dim attRef As AttributeReference = oTrans.GetObject(attId, OpenMode.ForRead)
                            If Not attRef.Tag.ToUpper() = "PORT_NAME" Then Continue For

                            ' The first PORT whose name differs from PortText is taken as the
                            ' other port; for a two-port symbol this is the port named
                            ' otherPortText.
                            If Not String.Equals(attRef.TextString, PortText, StringComparison.OrdinalIgnoreCase) Then
                                otherPos = IsPortLeftRight(SymCenterPtNew, PortPt)
                                otherPosTopBottom = IsPortTopBottom(SymCenterPt, PortPt)
                                Exit While
                            End If
                        Next
                    End If
                End While

                ' The other port can only cause a failure when it was found and the dictionary has
                ' an entry for it. For example, if otherPos is "LEFT" but the stored value is
                ' "RIGHT", False is returned; with no stored entry, the result stays True.
                If Not String.Equals(otherPos, String.Empty) AndAlso PortLeftRightDict.ContainsKey(otherPortText) Then
                    If Not String.Equals(otherPos, PortLeftRightDict(otherPortText), StringComparison.OrdinalIgnoreCase) Then
                        Return False
                    End If
                End If

                If Not String.Equals(otherPosTopBottom, String.Empty) AndAlso PortTopBottomDict.ContainsKey(otherPortText) Then
                    If Not String.Equals(otherPosTopBottom, PortTopBottomDict(otherPortText), StringComparison.OrdinalIgnoreCase) Then
                        Return False
                    End If
                End If
            End If
        End If

        Return True
    End Function

    ''' <summary>
    ''' Searches fixed orientations until ReplacePortStateMatches passes, recentring on targetCenter
    ''' after every step. It tries the current state, then rotations of 90, -90 and 180, each as is,
    ''' mirrored with False and mirrored with True, and finally the two mirrors without rotation:
    ''' twelve states in all. On True, the symbol is left in the matching state.
    ''' </summary>
    Private Function TryRestoreReplaceOrientation(ByVal oCommand As CCommand, ByVal oTrans As Transaction,
                                                  ByVal symbol As BlockReference, ByVal symbolObjId As ObjectId,
                                                  ByVal targetCenter As Point3d) As Boolean
        If ReplacePortStateMatches(symbol, oTrans) Then Return True

        Dim rotations As Double() = {90, -90, 180}
        For Each rotationAngle In rotations
            ' Each branch is reverted before the next is tried: a mirror is followed by the same
            ' mirror again, and the rotation by its negative, so every candidate starts from the
            ' same base orientation.
            RotateReplaceSymbol(oCommand, oTrans, symbol, rotationAngle)
            RecenterReplaceSymbol(oTrans, symbol, targetCenter)

            If ReplacePortStateMatches(symbol, oTrans) Then Return True

            MirrorReplaceSymbol(oCommand, oTrans, symbol, symbolObjId, False)
            RecenterReplaceSymbol(oTrans, symbol, targetCenter)

            If ReplacePortStateMatches(symbol, oTrans) Then Return True

            MirrorReplaceSymbol(oCommand, oTrans, symbol, symbolObjId, False)
            RecenterReplaceSymbol(oTrans, symbol, targetCenter)

            MirrorReplaceSymbol(oCommand, oTrans, symbol, symbolObjId, True)
            RecenterReplaceSymbol(oTrans, symbol, targetCenter)

            If ReplacePortStateMatches(symbol, oTrans) Then Return True

            MirrorReplaceSymbol(oCommand, oTrans, symbol, symbolObjId, True)
            RecenterReplaceSymbol(oTrans, symbol, targetCenter)

            RotateReplaceSymbol(oCommand, oTrans, symbol, -rotationAngle)
            RecenterReplaceSymbol(oTrans, symbol, targetCenter)
        Next

        ' After the rotation loop, the symbol is back at its base rotation; only the two plain
        ' mirrors remain to be tried.
        MirrorReplaceSymbol(oCommand, oTrans, symbol, symbolObjId, False)
        RecenterReplaceSymbol(oTrans, symbol, targetCenter)

        If ReplacePortStateMatches(symbol, oTrans) Then Return True

        MirrorReplaceSymbol(oCommand, oTrans, symbol, symbolObjId, False)
        RecenterReplaceSymbol(oTrans, symbol, targetCenter)

        MirrorReplaceSymbol(oCommand, oTrans, symbol, symbolObjId, True)
        RecenterReplaceSymbol(oTrans, symbol, targetCenter)

        If ReplacePortStateMatches(symbol, oTrans) Then Return True

        MirrorReplaceSymbol(oCommand, oTrans, symbol, symbolObjId, True)
        RecenterReplaceSymbol(oTrans, symbol, targetCenter)

        ' No candidate matched; the symbol has been taken through the same reversing steps and is
        ' left recentred.
        Return False
    End Function

    ''' <summary>
    ''' Classifies a point's offset from a centre by its dominant axis. Offsets within 0.0001 on
    ''' both axes give an empty string, and a tie goes to the X axis. For example, point (5,1)
    ''' against centre (0,0) gives distX 5 and distY 1; |1| is not greater than |5| and distX &gt;
    ''' 0, so the result is "LEFT". Point (0,-3) gives "TOP".
    ''' </summary>
    Private Function GetPortAlignment(ByVal IntersectionPoint As Point3d, ByVal CenterPoint As Point3d) As String
        Dim distX As Double = IntersectionPoint.X - CenterPoint.X
        Dim distY As Double = IntersectionPoint.Y - CenterPoint.Y

        If Math.Abs(distX) <= 0.0001 AndAlso Math.Abs(distY) <= 0.0001 Then
            Return String.Empty
        End If

        If (Math.Abs(distX) <= 0.0001) OrElse (Math.Abs(distY) > Math.Abs(distX)) Then
            If distY > 0 Then
                Return "BOTTOM"
            Else
                Return "TOP"
            End If
        Else
            If distX > 0 Then
                Return "LEFT"
            Else
                Return "RIGHT"
            End If
        End If
    End Function
    ''' <summary>
    ''' Builds an unsaved, closed four-vertex rectangle from the corners of minpt and maxpt, going
    ''' min, (maxX,minY), max, (minX,maxY). It returns Nothing when the width or height rounds to
    ''' zero at six decimals; midpt is not used.
    ''' </summary>
    Private Function CreatePolyline(ByVal minpt As Point3d, ByVal maxpt As Point3d, ByVal midpt As Point3d) As Polyline
        If Math.Round(maxpt.X - minpt.X, 6) = 0 OrElse Math.Round(maxpt.Y - minpt.Y, 6) = 0 Then Return Nothing
        Dim upperCirclePt As Point3d = New Point3d(maxpt.X, minpt.Y, 0)
        Dim lowerCirclePt As Point3d = New Point3d(minpt.X, maxpt.Y, 0)
        Dim oPolyLine1 As Polyline = New Polyline()
        oPolyLine1.SetDatabaseDefaults()
        oPolyLine1.AddVertexAt(0, New Point2d(minpt.X, minpt.Y), 0, 0, 0)
        oPolyLine1.AddVertexAt(1, New Point2d(upperCirclePt.X, upperCirclePt.Y), 0, 0, 0)
        oPolyLine1.AddVertexAt(2, New Point2d(maxpt.X, maxpt.Y), 0, 0, 0)
        oPolyLine1.AddVertexAt(3, New Point2d(lowerCirclePt.X, lowerCirclePt.Y), 0, 0, 0)
        oPolyLine1.Closed = True

        Return oPolyLine1
    End Function

    ''' <summary>
    ''' Applies a displacement the symbol has just undergone to its annotations. First the symbol's
    ''' own ITEM# attribute is placed, then balloons of type ITEM# that belong to the symbol are
    ''' translated by the same matrix and snapped over that attribute. It runs after every rotate,
    ''' mirror and recentre step.
    ''' </summary>
    Private Sub DisplaceBalloon(ByVal trans As Transaction, ByVal Sym As BlockReference, ByVal oDisp As Matrix3d)
        Dim oSymProp As SymbolProperty = New SymbolProperty(oActiveDocument)
        Dim balloonIds As ObjectIdCollection = New ObjectIdCollection()
        Dim balloonTypes As Collection = New Collection()
        Dim appName As String = "HyDrawBalloon"
        Dim itemIdType As String = "ITEM#"
        Dim itemIdCenter As Point3d = Point3d.Origin
        Dim isItemIdCenterFound As Boolean = False
        ' Runs before the balloon scan so that itemIdCenter holds the label's final centre for the
        ' snapping step below.
        UpdateReplaceSymbolItemIdPosition(trans, Sym, oDisp, itemIdCenter, isItemIdCenterFound)

        Try
            ' Every model-space entity is scanned; the property manager decides, from the entity's
            ' balloon XData and the symbol's handle, whether the entity is one of this symbol's
            ' balloons.
            Dim acBlkTbl As BlockTable = trans.GetObject(oActiveDocument.Database.BlockTableId, OpenMode.ForRead)
            Dim acBlkTblRec As BlockTableRecord = trans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForRead)
            Dim acBlkRecEnumr As BlockTableRecordEnumerator = acBlkTblRec.GetEnumerator
            While acBlkRecEnumr.MoveNext
                Dim acEnt As Entity = trans.GetObject(acBlkRecEnumr.Current, OpenMode.ForRead)
                Dim rb As ResultBuffer = acEnt.GetXDataForApplication(appName)
                Dim balloonType As String = String.Empty
                If oSymProp.isBalloonBelongsToSymbolforReplaceSymbol(Sym.Handle, rb, balloonType) Then
                    balloonIds.Add(acEnt.ObjectId)
                    ' The VB Collection needs a string key, so the ObjectId text is prefixed with
                    ' "k"; each ObjectId is distinct, so the keys never collide.
                    balloonTypes.Add(balloonType, "k" & acEnt.ObjectId.ToString())
                End If
            End While
        Catch ex As Exception
        End Try

        For Each balloonId As ObjectId In balloonIds
            Dim balloonType As String = CStr(balloonTypes("k" & balloonId.ToString()))
            ' Only balloons whose type equals ITEM#, ignoring case, are moved; other balloon types
            ' stay where they are.
            If balloonType.ToUpper() = itemIdType.ToUpper() Then
                Dim balloonEnt As Entity = trans.GetObject(balloonId, OpenMode.ForWrite)
                balloonEnt.TransformBy(oDisp)
                ' The balloon's extents centre is then moved onto the label centre, so it ends
                ' over the label whatever oDisp did.
                If isItemIdCenterFound Then AlignBalloonOverItemId(trans, balloonEnt, itemIdCenter)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Moves the first ITEM# attribute of the symbol and reports its final centre through the ByRef
    ''' arguments. If the symbol has no such attribute, isItemIdCenterFound stays False.
    ''' </summary>
    Private Sub UpdateReplaceSymbolItemIdPosition(ByVal trans As Transaction, ByVal sym As BlockReference, ByVal oDisp As Matrix3d,
                                                  ByRef itemIdCenter As Point3d, ByRef isItemIdCenterFound As Boolean)
        For Each attId As ObjectId In sym.AttributeCollection
            Dim attRef As AttributeReference = TryCast(trans.GetObject(attId, OpenMode.ForWrite), AttributeReference)
            If attRef IsNot Nothing AndAlso attRef.Tag.ToUpperInvariant() = "ITEM#" Then
                Dim targetCenter As Point3d = ReplaceOldItemIdCenter
                ' Unset target: the label keeps the place the symbol's own move gave it. When
                ' ReplaceOldItemIdCenter is set, the label goes
                ' straight there, whatever the rotation or mirroring.
                If targetCenter = Point3d.Origin Then targetCenter = GetEntityCenterPoint(attRef)
                Dim currentCenter As Point3d = GetEntityCenterPoint(attRef)
                ' The displacement runs from the label's current extents centre, so the label's
                ' centre lands exactly on the target.
                attRef.TransformBy(Matrix3d.Displacement(currentCenter.GetVectorTo(targetCenter)))
                itemIdCenter = targetCenter
                isItemIdCenterFound = True
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Translates a balloon so its extents centre coincides with itemIdCenter, and moves its
    ''' attributes with it. If the balloon has no computable extents, it stays put.
    ''' </summary>
    Private Sub AlignBalloonOverItemId(ByVal trans As Transaction, ByVal balloonEnt As Entity, ByVal itemIdCenter As Point3d)
        Dim balloonCenter As Point3d
        If Not TryGetEntityCenter(balloonEnt, balloonCenter) Then Return
        Dim oDisp As Matrix3d = Matrix3d.Displacement(balloonCenter.GetVectorTo(itemIdCenter))
        balloonEnt.TransformBy(oDisp)
    End Sub

    ''' <summary>
    ''' Centre of the entity's geometric extents, including Z. Reading the extents can throw for an
    ''' entity that has none; the exception is caught and False is returned.
    ''' </summary>
    Private Function TryGetEntityCenter(ByVal ent As Entity, ByRef center As Point3d) As Boolean
        Try
            Dim ext As Extents3d = ent.GeometricExtents
            center = New Point3d((ext.MinPoint.X + ext.MaxPoint.X) / 2, (ext.MinPoint.Y + ext.MaxPoint.Y) / 2, (ext.MinPoint.Z + ext.MaxPoint.Z) / 2)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' When the extents cannot be read, this returns Point3d.Origin, so callers cannot tell that
    ''' case from a real centre at the origin.
    ''' </summary>
    Private Function GetEntityCenterPoint(ByVal ent As Entity) As Point3d
        Dim center As Point3d
        If TryGetEntityCenter(ent, center) Then Return center
        Return Point3d.Origin
    End Function
#End Region
End Class

Imports System.Linq
Imports System.Math
Imports System.Xml.Linq
Imports Microsoft.VisualBasic
Imports Microsoft.Win32

Imports Autodesk.AutoCAD
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Runtime

Imports HyDrawCAD2024_Utility
Imports VEST.Framework.AutoCAD
Imports CommonFunction.VestAnonymousPipes
Imports OfficeOpenXml
Imports System.Drawing
Imports System.Security.Cryptography
Imports HyDrawCAD_SubD
Imports VEST.Framework.UI.Controls
Imports VEST.Framework.Base
Imports OpenMode = Autodesk.AutoCAD.DatabaseServices.OpenMode
Namespace Global.HyDrawCAD_CommonFunction

Partial Public Class CCommand

#Region "Update Symbol Extent Information"
    ''' <summary>
    ''' Collects the collinear port pairs of a symbol that are not connected to any connection line
    ''' </summary>
    Public Shared Sub IsSymbolPortConnected(ByVal SymbolID As ObjectId, ByRef idArray() As ObjectId, ByRef FreeCollinearPorts As ObjectIdCollection)
        ' All connection polylines are found by a drawing-wide selection, so this method needs
        ' an active document with an editor that can run SelectAll.
        Dim acDoc As Document = Application.DocumentManager.MdiActiveDocument
        Dim resBuf As ResultBuffer
        Dim aTypes(1) As TypedValue
        ' The filter keeps only lightweight polylines that carry extended data registered
        ' under the VESTHyDraw application, which is how connection lines are told apart from
        ' other geometry.
        aTypes.SetValue(New TypedValue(DxfCode.Start, "LWPOLYLINE"), 0)
        aTypes.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "VESTHyDraw"), 1)
        Dim AcSelFilter As SelectionFilter = New SelectionFilter(aTypes)
        Dim acSSPrompt As PromptSelectionResult
        ' If the selection status is not OK, for example when nothing matches, the method
        ' returns without assigning idArray or FreeCollinearPorts, and both keep whatever the
        ' caller passed in.
        acSSPrompt = acDoc.Editor.SelectAll(AcSelFilter)
        Dim acSSet As SelectionSet = acSSPrompt.Value
        Dim ListOfPorts As ObjectIdCollection = New ObjectIdCollection
        Dim PortObjId As ObjectId
        PortObjId = Nothing
        Dim IsConnected As Boolean = False
        ' Check the prompt status
        If acSSPrompt.Status = PromptStatus.OK Then
            acSSet = acSSPrompt.Value
            Dim ConnectionMatchesCriteria As ObjectIdCollection = New ObjectIdCollection
            Dim ConnectedPairIndices As System.Collections.Generic.List(Of Integer) = New System.Collections.Generic.List(Of Integer)
            ' Step through the objects in the selection set
            If Not (acSSet Is Nothing) Then
                ' Check whether the array contains anything
                idArray = acSSet.GetObjectIds
                If idArray.Count > 0 Then
                    ' This transaction only reads objects. On any exception it is aborted and
                    ' the exception is swallowed, so the caller cannot tell a failure from a
                    ' symbol that has no free ports.
                    Using acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction
                        Try
                            Dim ent As Entity = acTrans.GetObject(SymbolID, OpenMode.ForRead)
                            If TypeOf (ent) Is BlockReference Then

                                Dim blkRef As BlockReference = ent
                                ' The returned collection lists ports as consecutive pairs,
                                ' such as [a, b, a, c], and one port may appear in several
                                ' pairs.
                                Dim PtCol As ObjectIdCollection = GetCollinearSymPortObjIdCol(acTrans, blkRef)
                                ' FreeCollinearPorts is set to the same collection object as
                                ' PtCol. That is why removals wait until the pair loop ends,
                                ' so they cannot shift the indices the loop is reading.
                                FreeCollinearPorts = PtCol
                                ' The loop steps two at a time over the consecutive pairs. An
                                ' empty collection gives no passes, and a trailing unpaired
                                ' entry would be skipped because the bound is Count - 2.
                                For i As Integer = 0 To PtCol.Count - 2 Step 2
                                    Dim PortRef As BlockReference = acTrans.GetObject(PtCol.Item(i), OpenMode.ForRead)
                                    ' A port centre is the midpoint of its best-fit extents,
                                    ' moved into drawing coordinates by the symbol's block
                                    ' transform. For example, extents from (1,2) to (1.2,2.2)
                                    ' give (1.1,2.1) before the transform.
                                    Dim UpCorner As Point3d = PortRef.GeometryExtentsBestFit.MaxPoint.TransformBy(blkRef.BlockTransform)
                                    Dim LowCorner As Point3d = PortRef.GeometryExtentsBestFit.MinPoint.TransformBy(blkRef.BlockTransform)
                                    Dim SymPortCenterX As Double = (UpCorner.X + LowCorner.X) / 2
                                    Dim SymPortCenterY As Double = (UpCorner.Y + LowCorner.Y) / 2
                                    Dim PortRef1 As BlockReference = acTrans.GetObject(PtCol.Item(i + 1), OpenMode.ForRead)
                                    Dim UpCorner1 As Point3d = PortRef1.GeometryExtentsBestFit.MaxPoint.TransformBy(blkRef.BlockTransform)
                                    Dim LowCorner1 As Point3d = PortRef1.GeometryExtentsBestFit.MinPoint.TransformBy(blkRef.BlockTransform)
                                    Dim SymPortCenterX1 As Double = (UpCorner1.X + LowCorner1.X) / 2
                                    Dim SymPortCenterY1 As Double = (UpCorner1.Y + LowCorner1.Y) / 2
                                    ' Each polyline is tested against both ports of the pair.
                                    ' The first polyline that marks the pair as connected ends
                                    ' the scan for that pair.
                                    For Each item In idArray
                                        Dim ConnectionRef As Polyline = acTrans.GetObject(item, OpenMode.ForRead)
                                        ' The flag is reset for every polyline, so a pair is
                                        ' only counted as connected by a match against the
                                        ' current polyline or by the xdata check below it.
                                        IsConnected = False
                                        ' A polyline whose start and end X differ by at most
                                        ' 0.1 is treated as vertical. Any other polyline takes
                                        ' the second branch. Both branches use a tighter 0.01
                                        ' tolerance to compare port centres with the
                                        ' polyline's end coordinates.
                                        If Abs(ConnectionRef.StartPoint.X - ConnectionRef.EndPoint.X) <= 0.1 Then
                                            If (Abs(SymPortCenterY - ConnectionRef.StartPoint.Y) <= 0.01 And Abs(SymPortCenterX - ConnectionRef.StartPoint.X) <= 0.01 Or Abs(SymPortCenterY - ConnectionRef.EndPoint.Y) <= 0.01 And Abs(SymPortCenterX - ConnectionRef.StartPoint.X) <= 0.01) Then IsConnected = True
                                            If (Abs(SymPortCenterY1 - ConnectionRef.StartPoint.Y) <= 0.01 And Abs(SymPortCenterX1 - ConnectionRef.StartPoint.X) <= 0.01 Or Abs(SymPortCenterY1 - ConnectionRef.EndPoint.Y) <= 0.01 And Abs(SymPortCenterX1 - ConnectionRef.StartPoint.X) <= 0.01) Then IsConnected = True
                                        Else
                                            If (Abs(SymPortCenterX - ConnectionRef.StartPoint.X) <= 0.01 And Abs(SymPortCenterY - ConnectionRef.StartPoint.Y) <= 0.01 Or Abs(SymPortCenterX - ConnectionRef.EndPoint.X) <= 0.01 And Abs(SymPortCenterY - ConnectionRef.StartPoint.Y) <= 0.01) Then IsConnected = True
                                            If (Abs(SymPortCenterX1 - ConnectionRef.StartPoint.X) <= 0.01 And Abs(SymPortCenterY1 - ConnectionRef.StartPoint.Y) <= 0.01 Or Abs(SymPortCenterX1 - ConnectionRef.EndPoint.X) <= 0.01 And Abs(SymPortCenterY1 - ConnectionRef.StartPoint.Y) <= 0.01) Then IsConnected = True
                                        End If

                                        ' A port that carries TerminatorHandle extended data
                                        ' counts as connected whatever the polyline geometry
                                        ' is. Because this check sits inside the polyline
                                        ' loop, it only takes effect when at least one
                                        ' connection polyline was selected.
                                        Dim resBuf1 As ResultBuffer = PortRef.GetXDataForApplication("TerminatorHandle")
                                        Dim resBuf2 As ResultBuffer = PortRef1.GetXDataForApplication("TerminatorHandle")
                                        If Not resBuf1 Is Nothing Then IsConnected = True
                                        If Not resBuf2 Is Nothing Then IsConnected = True

                                        ' When a pair is connected, both of its ports are
                                        ' recorded. A port that also belongs to another pair
                                        ' is recorded again through that pair.
                                        If IsConnected = True Then
                                            ConnectionMatchesCriteria.Add(PtCol.Item(i))
                                            ConnectionMatchesCriteria.Add(PtCol.Item(i + 1))
                                            ConnectedPairIndices.Add(i)
                                            Exit For
                                        End If
                                    Next
                                Next
                                ' Each connected pair is removed from the shared collection by
                                ' position, last pair first, leaving only the pairs that no
                                ' polyline or terminator matched.
                                For k As Integer = ConnectedPairIndices.Count - 1 To 0 Step -1
                                    FreeCollinearPorts.RemoveAt(ConnectedPairIndices(k) + 1)
                                    FreeCollinearPorts.RemoveAt(ConnectedPairIndices(k))
                                Next
                            End If
                            ' The transaction is committed even though nothing was opened for
                            ' write; committing simply closes the objects that were read.
                            acTrans.Commit()
                        Catch ex As System.Exception
                            acTrans.Abort()
                        End Try

                    End Using
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Scans the symbol's block definition for nested PORT blocks, then pairs up every two
    ''' ports that share an X or a Y within 0.1 in drawing coordinates. The result is a flat
    ''' list of consecutive id pairs.
    ''' </summary>
    Private Shared Function GetCollinearSymPortObjIdCol(ByVal acTrans As Transaction, ByVal blkRef As BlockReference) As ObjectIdCollection
        ' Step throug the block to find any hidden or visible points
        Dim PtCol As ObjectIdCollection = New ObjectIdCollection()
        ' Holds every PORT reference found in the definition, in enumeration order. The
        ' pairing loops below index into this collection.
        Dim AllPortCol As ObjectIdCollection = New ObjectIdCollection()
        ' The definition is read through the symbol's own block table record, so every
        ' insertion of the same symbol yields the same set of ports.
        Dim SymbolTableRec As BlockTableRecord = acTrans.GetObject(blkRef.BlockTableRecord, OpenMode.ForRead)
        Dim btrEnumerator As BlockTableRecordEnumerator = SymbolTableRec.GetEnumerator
        Dim BlkEntName As String = ""   ' Blk Entity Name

        ' Collect Dynamic PORT objects in AllPortCol

        While (btrEnumerator.MoveNext())
            ' Only nested block references are considered. Lines, arcs and other geometry in
            ' the definition are passed over.
            Dim blkObj As DBObject = acTrans.GetObject(btrEnumerator.Current, OpenMode.ForRead)
            If TypeOf (blkObj) Is BlockReference Then
                Dim blkRef1 As BlockReference = blkObj

                ' A dynamic block reference whose properties were changed points at an
                ' anonymous block record. Reading the name of the dynamic definition lets such
                ' a port still match by its base name.
                If blkRef1.IsDynamicBlock Then

                    Dim btrObjDyn As BlockTableRecord = acTrans.GetObject(blkRef1.DynamicBlockTableRecord, OpenMode.ForRead)
                    BlkEntName = btrObjDyn.Name

                Else

                    BlkEntName = blkRef1.Name

                End If

                ' The comparison ignores case because the name is upper-cased before it is
                ' compared with the constant.
                If BlkEntName.ToUpperInvariant = SymbolPortBlockName Then AllPortCol.Add(blkRef1.ObjectId)

            End If

        End While

        ' Find Collinear Port for the given symbol

        For index = 0 To AllPortCol.Count - 2

            ' The outer loop runs to Count - 2 so that every unordered pair of ports is
            ' visited exactly once. With fewer than two ports, neither loop runs and an empty
            ' collection is returned.
            Dim PortRef As BlockReference = acTrans.GetObject(AllPortCol.Item(index), OpenMode.ForRead)
            ' Find centre of first port wrt blockref 

            Dim FirstSymPortCenter As Point3d = PortRef.Position.TransformBy(blkRef.BlockTransform)

            ' Find the index of next port in the array

            For j = index + 1 To AllPortCol.Count - 1

                ' The inner loop starts after index, so a port is never paired with itself and
                ' a reversed duplicate pair is never produced.
                Dim PortRef1 As BlockReference = acTrans.GetObject(AllPortCol.Item(j), OpenMode.ForRead)

                ' Find centre of second port wrt blockref 

                Dim SeconddSymPortCenter As Point3d = PortRef1.Position.TransformBy(blkRef.BlockTransform)

                ' Checks if two ports are collinear

                If Abs(FirstSymPortCenter.X - SeconddSymPortCenter.X) <= 0.1 Then

                    ' Ports with matching X form a vertical pair. For example, ports at (0,0),
                    ' (0,5) and (3,0) give the X pair (0,0)-(0,5) here and the Y pair
                    ' (0,0)-(3,0) below, so PtCol becomes [p0, p1, p0, p2].
                    PtCol.Add(AllPortCol.Item(index))
                    PtCol.Add(AllPortCol.Item(j))

                End If

                ' This test is independent of the X test. Two ports that agree within 0.1 on
                ' both axes are therefore added twice as the same pair.
                If Abs(FirstSymPortCenter.Y - SeconddSymPortCenter.Y) <= 0.1 Then

                    PtCol.Add(AllPortCol.Item(index))
                    PtCol.Add(AllPortCol.Item(j))

                End If

            Next

        Next

        ' The list is returned in discovery order, and IsSymbolPortConnected relies on its
        ' entries forming consecutive pairs.
        Return PtCol

    End Function

    ''' <summary>
    ''' Checks if the symbol in given orientation
    ''' </summary>
    Private Shared Function IsSymbolVertical(ByVal acTrans As Transaction, ByVal blkRef As BlockReference, ByVal PortRef As BlockReference, ByVal Tolerance As Double) As Boolean
        ' Step throug the block to find any hidden or visible points
        Dim IsVert As Boolean
        ' The method decides the direction from the first block-definition Line, Arc or
        ' Polyline that crosses a box drawn around the given port. If no entity crosses the
        ' box exactly once, the default of False is returned.
        Dim PtCol As ObjectIdCollection = New ObjectIdCollection()
        Dim AllPortCol As ObjectIdCollection = New ObjectIdCollection()

        Dim SymbolTableRec As BlockTableRecord = acTrans.GetObject(blkRef.BlockTableRecord, OpenMode.ForRead)
        Dim btrEnumerator As BlockTableRecordEnumerator = SymbolTableRec.GetEnumerator

        ' Find centre of port wrt blockref (max and min corner for this port at 0,0)

        Dim PortCentre As IntPtr
        Dim RefPointer As IntPtr
        Dim OnComp As Boolean = False
        Dim pt As IntPtr
        ' Create a point and a vector

        Dim UpCorner As Point3d = PortRef.GeometryExtentsBestFit.MaxPoint  'Max corner
        ' The box is built from the port's best-fit extents without the symbol transform,
        ' while the endpoint test below uses transformed coordinates.
        Dim LowCorner As Point3d = PortRef.GeometryExtentsBestFit.MinPoint  ' Min Corner

        ' The box is a closed five-vertex outline around the port, padded by a quarter of
        ' Tolerance on each side. A Tolerance of 0.4, for example, pads each side by 0.1.
        Dim boxPoly As Polyline = New Polyline
        boxPoly.AddVertexAt(0, New Point2d(LowCorner.X - Tolerance / 4, LowCorner.Y - Tolerance / 4), 0, 0, 0)
        boxPoly.AddVertexAt(1, New Point2d(UpCorner.X + Tolerance / 4, LowCorner.Y - Tolerance / 4), 0, 0, 0)
        boxPoly.AddVertexAt(2, New Point2d(UpCorner.X + Tolerance / 4, UpCorner.Y + Tolerance / 4), 0, 0, 0)
        boxPoly.AddVertexAt(3, New Point2d(LowCorner.X - Tolerance / 4, UpCorner.Y + Tolerance / 4), 0, 0, 0)
        boxPoly.AddVertexAt(4, New Point2d(LowCorner.X - Tolerance / 4, LowCorner.Y - Tolerance / 4), 0, 0, 0)

        ' Entities are visited in definition order, and the first one that meets the
        ' single-crossing test ends the loop with its result.
        While (btrEnumerator.MoveNext())

            Dim blkObj As DBObject = acTrans.GetObject(btrEnumerator.Current, OpenMode.ForRead)

            If TypeOf (blkObj) Is Line Then

                Dim blkRefLine As Line = blkObj
                Dim intPts As Point3dCollection = New Point3dCollection

                ' With Intersect.ExtendNone only the real segment is tested. A count of
                ' exactly one means the entity enters the box from outside, as a lead into the
                ' port does, rather than crossing it fully or missing it.
                blkRefLine.IntersectWith(boxPoly, Intersect.ExtendNone, intPts, PortCentre, RefPointer)

                If intPts.Count = 1 Then

                    Dim LineFstPt As Point3d = blkRefLine.StartPoint.TransformBy(blkRef.BlockTransform)
                    Dim LineSecPt As Point3d = blkRefLine.EndPoint.TransformBy(blkRef.BlockTransform)
                    ' A line counts as vertical when its transformed endpoints differ in X by
                    ' at most 0.07. Any other crossing line makes the result False.
                    If Abs(LineFstPt.X - LineSecPt.X) <= 0.07 Then

                        IsVert = True
                        Exit While

                    Else
                        IsVert = False
                        Exit While
                    End If

                End If

            ElseIf TypeOf (blkObj) Is Arc Then

                Dim blkRefLine As Arc = blkObj
                Dim intPts As Point3dCollection = New Point3dCollection

                blkRefLine.IntersectWith(boxPoly, Intersect.ExtendNone, intPts, PortCentre, RefPointer)

                If intPts.Count = 1 Then

                    Dim LineFstPt As Point3d = blkRefLine.StartPoint.TransformBy(blkRef.BlockTransform)
                    Dim LineSecPt As Point3d = blkRefLine.EndPoint.TransformBy(blkRef.BlockTransform)
                    ' Arcs use a tighter 0.05 X tolerance between their transformed start and
                    ' end points than lines and polylines do.
                    If Abs(LineFstPt.X - LineSecPt.X) <= 0.05 Then
                        IsVert = True
                        Exit While
                    Else
                        IsVert = False
                        Exit While
                    End If


                End If
            ElseIf TypeOf (blkObj) Is Polyline Then

                Dim blkRefLine As Polyline = blkObj
                Dim intPts As Point3dCollection = New Point3dCollection

                blkRefLine.IntersectWith(boxPoly, Intersect.ExtendNone, intPts, PortCentre, RefPointer)

                If intPts.Count = 1 Then

                    Dim LineFstPt As Point3d = blkRefLine.StartPoint.TransformBy(blkRef.BlockTransform)
                    Dim LineSecPt As Point3d = blkRefLine.EndPoint.TransformBy(blkRef.BlockTransform)
                    ' For polylines only the overall start and end points are compared, so
                    ' intermediate vertices do not affect the direction.
                    If Abs(LineFstPt.X - LineSecPt.X) <= 0.07 Then
                        IsVert = True
                        Exit While
                    Else
                        IsVert = False
                        Exit While
                    End If

                End If

            End If
        End While

        Return IsVert

    End Function


#End Region

#Region "Update Connection Point Information"
    ''' <summary>
    ''' Update Connection Point information used in Update Connection point property tool
    ''' </summary>
    ''' <remarks>This function should be called if new part (Port objects) at specifc location is/are inserted during symbol definition</remarks>
    Public Shared Sub UpdateConnectionNearSymbol(acDoc As Document, SymbolID As ObjectId, Connections() As ObjectId, FreeCollinearPorts As ObjectIdCollection, Optional DrawingSettings As Settings = Nothing)

        ' These are the imperial defaults: 2.54 is used for grouping adjacent connections, and
        ' 2.002 for the range within which a connection counts as near the symbol. Metric
        ' drawings replace them below.
        Dim TolValue As Double = 2.54
        Dim ConnectionID As ObjectId
        Dim ConnectionPoint As Point3d = New Point3d
        Dim SelectedPortCenter As Point3d = New Point3d
        Dim PortCollection As Point3dCollection = New Point3dCollection
        Dim AcceptableRange As Double = 2.002
        Dim TextHeight As Double = 0.0

        ' Read the drawing Settings

        If DrawingSettings Is Nothing Then
            ' Settings are read from the document only when the caller does not pass them in.
            DrawingSettings = CUtility.ReadData(acDoc)
        End If
        If DrawingSettings.DrawingUnit = Settings.EnumUnitType.Metric Then
            ' Metric drawings use the smaller values 0.0788 for the search range and 0.1 for
            ' the join tolerance.
            AcceptableRange = 0.0788
            TolValue = 0.1
        End If
        TextHeight = DrawingSettings.DisplayTextSize
        ' DrawingSettings is passed by value, so clearing it here affects only this method's
        ' local reference, not the caller's object.
        DrawingSettings = Nothing
        ' The connection search also supplies the port points and the selected port centre
        ' that the split and the move below rely on. A null id means no connection is close
        ' enough, and then the drawing is left unchanged.
        ConnectionID = SelectHyDrawConnectionNearSymbol(Connections, acDoc, SymbolID, AcceptableRange, FreeCollinearPorts, PortCollection, SelectedPortCenter)
        If Not ConnectionID.IsNull Then
            Dim connectionObj As Polyline
            Using acTrans As Transaction = acDoc.TransactionManager.StartTransaction()
                Try
                    Dim ConnectionCol As ObjectIdCollection = New ObjectIdCollection
                    ' Gathers every connection polyline whose extents touch the chosen
                    ' connection's extents within TolValue, so that the split can work with
                    ' the whole run of line rather than a single segment.
                    SelectAllConnectionsForALine(acDoc, ConnectionID, Connections, TolValue, ConnectionCol)
                    SplitConnLineOnSymbolInsertion(acDoc, PortCollection, ConnectionID, FreeCollinearPorts, TextHeight, ConnectionCol)
                    ' The symbol is shifted from the selected port centre onto the first
                    ' collected port point. For example, a centre at (10,5) and a first point
                    ' at (10,5.3) give a displacement of (0,0.3).
                    Dim moveMatrix As Matrix3d = Matrix3d.Displacement(SelectedPortCenter.GetVectorTo(PortCollection.Item(0)))
                    MoveSelectedSymbolPart(SymbolID, moveMatrix, acTrans, True)
                    ' The changes are committed only after the split and the move have both
                    ' completed. Any exception aborts this transaction and is swallowed
                    ' without being reported.
                    acTrans.Commit()
                Catch ex As System.Exception
                    acTrans.Abort()
                End Try
            End Using

        End If

    End Sub

    ''' <summary>
    ''' Collect all the connections line to be deleted
    ''' </summary>
    Private Shared Sub SelectAllConnectionsForALine(acDoc As Document, oConnectionobj As ObjectId,
                                            idArray() As ObjectId, JoinTolerance As Double, ByRef ObjIdCollection As ObjectIdCollection)
        ' An open-close transaction is used so that this collection step keeps its own object
        ' access and its own commit or abort, separate from the caller's transaction.
        Using transaction As OpenCloseTransaction = acDoc.Database.TransactionManager.StartOpenCloseTransaction()
            Try
                Dim ConnectionObj As Polyline = transaction.GetObject(oConnectionobj, OpenMode.ForRead)
                ' Only the X of ConnectionHiRightPt and the Y of ConnectionTopLeftPt are read
                ' below. Together with the low-left point, they give the chosen connection's
                ' bounding box.
                Dim ConnectionUpPt As Point3d = ConnectionObj.GeometricExtents.MaxPoint
                Dim ConnectionLowPt As Point3d = ConnectionObj.GeometricExtents.MinPoint
                Dim ConnectionLowLeftPt As Point3d = New Point3d(ConnectionLowPt.X, ConnectionLowPt.Y, 0)
                Dim ConnectionHiRightPt As Point3d = New Point3d(ConnectionUpPt.X, ConnectionLowPt.Y, 0)
                Dim ConnectionTopLeftPt As Point3d = New Point3d(ConnectionLowPt.X, ConnectionUpPt.Y, 0)

                For i As Integer = 0 To idArray.Count - 1
                    ' Erased ids are skipped before they are opened, because opening an erased
                    ' object would fail.
                    If Not idArray(i).IsErased Then
                        'This code checks NULL reference
                        Dim acRBFilter As Polyline = transaction.GetObject(idArray(i), OpenMode.ForRead)
                        ' A polyline whose extents cannot be computed makes this inner handler
                        ' swallow the error, so that one entry is skipped and the scan goes
                        ' on.
                        Try
                            Dim acPoly As Polyline = transaction.GetObject(idArray(i), OpenMode.ForRead)
                            Dim NewUpPt As Point3d = acPoly.GeometricExtents.MaxPoint
                            Dim NewLowPt As Point3d = acPoly.GeometricExtents.MinPoint
                            Dim NewLowLeftPt As Point3d = New Point3d(NewLowPt.X, NewLowPt.Y, 0)
                            Dim NewHiRightPt As Point3d = New Point3d(NewUpPt.X, NewLowPt.Y, 0)
                            Dim NewTopLeftPt As Point3d = New Point3d(NewLowPt.X, NewUpPt.Y, 0)


                            ' The four tests form an axis-aligned box overlap, with each box
                            ' grown by JoinTolerance. For example, with a tolerance of 0.1, a
                            ' connection spanning X 0 to 10 at Y 5 picks up a polyline
                            ' spanning X 10.05 to 20 at Y 5.
                            If ConnectionLowLeftPt.X <= NewHiRightPt.X + JoinTolerance Then
                                If NewLowLeftPt.X <= ConnectionHiRightPt.X + JoinTolerance Then
                                    If ConnectionLowLeftPt.Y <= NewTopLeftPt.Y + JoinTolerance Then
                                        If NewLowLeftPt.Y <= ConnectionTopLeftPt.Y + JoinTolerance Then
                                            ' The chosen connection overlaps its own box, so it
                                            ' is always added too whenever it is present in
                                            ' idArray. Ids are appended without any check for
                                            ' duplicates already in the collection.
                                            ObjIdCollection.Add(idArray(i))
                                        End If
                                    End If
                                End If
                            End If
                            acPoly.Dispose()

                        Catch ex As System.Exception
                        End Try

                    End If
                Next
                ' Nothing is modified here, and the commit only closes the objects that were
                ' opened. Any earlier failure outside the inner handler aborts the transaction
                ' and leaves the collection partly filled.
                transaction.Commit()
            Catch generatedExceptionName As System.Exception
                transaction.Abort()
            End Try
        End Using
    End Sub

#End Region


End Class
End Namespace

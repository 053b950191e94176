Imports System.Xml
Imports HyDrawCAD.Common
Imports HyDrawCAD.Settings
Imports HyDrawCAD.Vessel
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.Geometry
Imports HyDrawCAD2024_Utility
Imports HyDrawCAD2024_Utility.Settings
Imports HyDrawVestDataInterface
Imports HyDrawVestConnections

Imports VestLocalization.VestLocalization

Partial Public Class SymbolProperty


    ''' <summary>
    ''' Moves DispProp so it sits DistFromItemId above or below ItemIdPosition (same X and Z), then
    ''' builds rectangle polylines from the extents of both attributes and reports overlap if their
    ''' edges cross or their boxes overlap within a small tolerance. DispProp stays at its new
    ''' position whatever the result, so a caller trying several spots sees the last one tried.
    ''' </summary>
    Public Function CheckIfDisplayPropertyOverlap(DispProp As AttributeReference, ExistingDispProp As AttributeReference, DistFromItemId As Double,
                                                  ItemIdPosition As Point3d, itemIDOnTopOfSymbol As Boolean) As Boolean
        'Setting Display PRoperty At Proper Location
        If itemIDOnTopOfSymbol Then
            ' Translating by the vector from the current position to the target moves the whole
            ' attribute. Example: ItemIdPosition (10,5,0), DistFromItemId 2.5 gives target
            ' (10,7.5,0); from a current position of (8,4,0) the displacement is (2,3.5,0).
            Dim oTranslateItemIdToText As Matrix3d = Matrix3d.Displacement(DispProp.Position.GetVectorTo(New Point3d(ItemIdPosition.X, ItemIdPosition.Y + DistFromItemId, ItemIdPosition.Z)))
            DispProp.TransformBy(oTranslateItemIdToText)
        Else
            ' Same move, but below the item ID: with the numbers above the target is (10,2.5,0).
            Dim oTranslateItemIdToText As Matrix3d = Matrix3d.Displacement(DispProp.Position.GetVectorTo(New Point3d(ItemIdPosition.X, ItemIdPosition.Y - DistFromItemId, ItemIdPosition.Z)))
            DispProp.TransformBy(oTranslateItemIdToText)
        End If

        'Get BoundigBox of Display Property
        Dim oPoly1 As Polyline
        ' An empty label is given a single wide character for a moment so that it still gets a box
        ' one character in size. The text is set back to empty before the method reads anything
        ' else from it.
        If DispProp.TextString = String.Empty Then
            DispProp.TextString = "W"
            oPoly1 = GetBoundingBox(DispProp.GeometricExtents)
            DispProp.TextString = String.Empty
        Else
            oPoly1 = GetBoundingBox(DispProp.GeometricExtents)
        End If

        'Get BoundigBox of Existing Display Property
        Dim oPoly2 As Polyline
        ' The existing attribute is measured as it stands, with no placeholder for empty text.
        oPoly2 = GetBoundingBox(ExistingDispProp.GeometricExtents)
        Try
            Dim oPointColl As New Point3dCollection
            ' Any point added means some tested edge of one rectangle meets an edge of the other.
            IntersectWith(oPoly1, oPoly2, oPointColl)


            ' Edge crossings cannot detect one box lying wholly inside the other. So when no crossing
            ' is found, the boxes' extents are compared directly.
            If oPointColl.Count > 0 Then
                Return True
            ElseIf oPointColl.Count = 0 Then
                ' Three corners are built per box: lower-left, lower-right and upper-left.
                ' PointsIntersectsWith only reads min X and min Y from the first, max X from the
                ' second and max Y from the third.
                Dim maxPt1 As Point3d = oPoly1.GeometricExtents.MaxPoint
                Dim minPt1 As Point3d = oPoly1.GeometricExtents.MinPoint
                Dim BPPoint11 As Point3d = New Point3d(minPt1.X, minPt1.Y, 0)
                Dim BPPoint12 As Point3d = New Point3d(maxPt1.X, minPt1.Y, 0)
                Dim BPPoint13 As Point3d = New Point3d(minPt1.X, maxPt1.Y, 0)

                Dim maxPt21 As Point3d = oPoly2.GeometricExtents.MaxPoint
                Dim minPt21 As Point3d = oPoly2.GeometricExtents.MinPoint
                Dim BPPoint21 As Point3d = New Point3d(minPt21.X, minPt21.Y, 0)
                Dim BPPoint22 As Point3d = New Point3d(maxPt21.X, minPt21.Y, 0)
                Dim BPPoint23 As Point3d = New Point3d(minPt21.X, maxPt21.Y, 0)
                ' Example: box 1 spans X 0..4 and Y 0..1, box 2 spans X 1..2 and Y 0.2..0.8 (inside
                ' box 1). No edges cross, but 0<2.05, 1<4.05, 0<0.85 and 0.2<1.05 all hold, so the
                ' result is True.
                If PointsIntersectsWith(BPPoint11, BPPoint12, BPPoint13, BPPoint21, BPPoint22, BPPoint23) Then
                    Return True
                End If
            End If

            Return False
        Finally
            oPoly1.Dispose()
            oPoly2.Dispose()
        End Try

    End Function
    ''' <summary>
    ''' Tests two axis-aligned rectangles for overlap. It returns True when their X intervals and
    ''' their Y intervals both overlap, with each comparison padded by 0.05 drawing units, so boxes
    ''' that touch or are less than 0.05 apart also count. Example: box 1 X 0..1 and box 2 X 1.03..2
    ''' give 0&lt;2.05 and 1.03&lt;1.05, so X overlaps despite a 0.03 gap.
    ''' </summary>
    Public Function PointsIntersectsWith(Boundry1Pt As Point3d, Boundry1Pt1 As Point3d, Boundry1Pt2 As Point3d,
                                        Boundry2Pt As Point3d, Boundry2Pt1 As Point3d, Boundry2Pt2 As Point3d) As Boolean
        ' Padding added to each upper bound before comparing.
        Dim value As Double = 0.05
        Return (Boundry1Pt.X < Boundry2Pt1.X + value) AndAlso (Boundry2Pt.X < Boundry1Pt1.X + value) AndAlso (Boundry1Pt.Y < Boundry2Pt2.Y + value) AndAlso (Boundry2Pt.Y < Boundry1Pt2.Y + value)
    End Function
    ''' <summary>
    ''' Turns extents into a closed four-vertex lightweight polyline, counterclockwise from the
    ''' lower-left corner, dropping Z. The polyline is created in memory and not added to any
    ''' database here, so the caller owns it.
    ''' </summary>
    Public Function GetBoundingBox(Extents As Extents3d) As Polyline
        Dim maxPt As Point3d = Extents.MaxPoint
        Dim minPt As Point3d = Extents.MinPoint

        Dim outPoly As New Polyline

        ' Takes layer, color and similar defaults from the working database, so the shape matches
        ' a normally created entity.
        outPoly.SetDatabaseDefaults()

        outPoly.AddVertexAt(0, New Point2d(minPt.X, minPt.Y), 0, 0, 0)
        outPoly.AddVertexAt(1, New Point2d(maxPt.X, minPt.Y), 0, 0, 0)
        outPoly.AddVertexAt(2, New Point2d(maxPt.X, maxPt.Y), 0, 0, 0)
        outPoly.AddVertexAt(3, New Point2d(minPt.X, maxPt.Y), 0, 0, 0)

        ' Closed marks the segment from upper-left back to lower-left as part of the shape.
        ' IntersectWith, however, walks only consecutive vertex pairs.
        outPoly.Closed = True

        Return outPoly
    End Function
    ''' <summary>
    ''' Parses the symbol's XRecord text as XML, finds the first root child named Accessories, and
    ''' returns the text of the fifth attribute (index 4) of its accID-th child, counting from zero.
    ''' Example: accID 2 reads the third accessory element. If accID is out of range, no Accessories
    ''' element exists, or parsing or lookup fails, the result is an empty string.
    ''' </summary>
    Public Function GetAccesoryComponentCode(blkref As Autodesk.AutoCAD.DatabaseServices.Entity, accID As Integer) As String
        Dim resultBuff As ResultBuffer
        resultBuff = GetXRecordData(blkref)
        Dim strBufferMessage As String
        strBufferMessage = MInsertSymbol.GetStrFromBuffer(resultBuff)
        Dim xmlDocument As New XmlDocument
        Try
            xmlDocument.LoadXml(strBufferMessage)
            Dim accessoriesNode As XmlNode

            ' The root is taken as ChildNodes.Item(0), so the stored XML must begin with the root
            ' element. An XML declaration or comment before it would become Item(0) instead.
            For xmlCount As Integer = 0 To xmlDocument.ChildNodes.Item(0).ChildNodes.Count - 1
                If xmlDocument.ChildNodes.Item(0).ChildNodes.Item(xmlCount).Name = strAccessories Then
                    For accCount As Integer = 0 To xmlDocument.ChildNodes.Item(0).ChildNodes(xmlCount).ChildNodes.Count - 1
                        accessoriesNode = xmlDocument.ChildNodes.Item(0).ChildNodes(xmlCount).ChildNodes.Item(accCount)
                        If accID = accCount Then
                            ' The attribute is chosen by position, not by name, so the result
                            ' depends on the attribute order in the stored XML. A missing or
                            ' absent attribute raises an exception, and the Catch turns that into
                            ' an empty string.
                            Return accessoriesNode.Attributes(4).InnerText
                        End If
                    Next
                    ' Only the first Accessories element is searched. If accID lies past its last
                    ' child, the loop ends and an empty string is returned.
                    Exit For
                End If
            Next

        Catch ex As Exception
            Return String.Empty
        End Try

        Return String.Empty
    End Function
    ''' <summary>
    ''' While the document has an active long transaction (an in-place reference edit), finds the
    ''' block being edited and returns the first reference to it listed by GetBlockReferenceIds.
    ''' When there is no long transaction, or any step fails, ParentId keeps its default,
    ''' ObjectId.Null.
    ''' </summary>
    Function GetParentSubSystemObjIdWhenInRefEditMode() As Autodesk.AutoCAD.DatabaseServices.ObjectId
        Dim ParentId As ObjectId
        ' The current long transaction is looked up before the lock; ObjectId.Null means no
        ' reference edit is in progress.
        Dim idLT As ObjectId = Autodesk.AutoCAD.ApplicationServices.Core.Application.LongTransactionManager.CurrentLongTransactionFor(MInsertSymbol.oDocument)

        ' The lock covers opening the long transaction for write. It is released only after the
        ' inner transaction has been disposed.
        Using MInsertSymbol.oDocument.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)

            Dim acTrans As Transaction = MInsertSymbol.oDocument.Database.TransactionManager.StartTransaction()
            Using acTrans
                Try
                    If idLT <> ObjectId.Null Then

                        ' GetObject on the id opens the object through the transaction just
                        ' started, the top transaction.
                        Dim lt As LongTransaction = idLT.GetObject(OpenMode.ForWrite)
                        Dim inRefId As ObjectId = lt.OriginBlock
                        Dim inRefBlkTblrcd As BlockTableRecord = inRefId.GetObject(OpenMode.ForRead)
                        Dim oId As ObjectIdCollection = inRefBlkTblrcd.GetBlockReferenceIds(True, False)

                        ' If the block has no references, indexing the empty collection throws.
                        ' The Catch aborts the transaction and ParentId stays Null.
                        ParentId = oId(0)
                    End If
                    ' Commit is reached even when there is no long transaction, ending the
                    ' transaction normally.
                    acTrans.Commit()
                Catch ex As Exception
                    acTrans.Abort()
                End Try
            End Using
        End Using
        Return ParentId
    End Function


    ''' <summary>
    ''' Pairs every segment of the first polyline with every segment of the second and appends each
    ''' crossing that IntersectWith_seg1 finds to oPointColl. The collection must already exist and
    ''' is not cleared, so points accumulate across calls.
    ''' </summary>
    Public Sub IntersectWith(oPolyLine1 As Polyline, oPolyLine2 As Polyline, ByRef oPointColl As Point3dCollection)
        Dim pt1, pt2, pt3, pt4 As Point3d
        ' Segments run between consecutive vertices i and i+1. For a four-vertex rectangle i runs
        ' 0..2, giving the bottom, right and top edges, so two rectangles make 3×3 = 9 segment
        ' pairs.
        For i As Integer = 0 To oPolyLine1.NumberOfVertices - 2
            pt1 = oPolyLine1.GetPoint3dAt(i)
            pt2 = oPolyLine1.GetPoint3dAt(i + 1)

            For j As Integer = 0 To oPolyLine2.NumberOfVertices - 2
                pt3 = oPolyLine2.GetPoint3dAt(j)
                pt4 = oPolyLine2.GetPoint3dAt(j + 1)
                IntersectWith_seg1(pt1, pt2, pt3, pt4, oPointColl)
            Next
        Next

    End Sub

    ''' <summary>
    ''' Tests segment A1-A2 against B1-B2 in the XY plane. It first checks that their bounding boxes
    ''' overlap, then intersects the two infinite lines. The point is accepted if it lies within
    ''' 0.01 of an endpoint or passes one of eight span checks; it is then added with Z 0 and True
    ''' is returned, otherwise False.
    ''' </summary>
    Public Function IntersectWith_seg1(A1 As Point3d, A2 As Point3d, B1 As Point3d, B2 As Point3d, ByRef oPointColl As Point3dCollection) As Boolean


        ' MinMaxX is the smaller of the two maximum X values and MaxMinX the larger of the two
        ' minimum X values, so the X ranges overlap exactly when MinMaxX >= MaxMinX. The Y values
        ' below follow the same pattern. Example: A (0,0)-(4,4) and B (0,4)-(4,0) give MinMaxX 4
        ' and MaxMinX 0.
        Dim MaxXA As Double
        If A1.X > A2.X Then
            MaxXA = A1.X
        Else
            MaxXA = A2.X
        End If
        Dim MaxXB As Double
        If B1.X > B2.X Then
            MaxXB = B1.X
        Else
            MaxXB = B2.X
        End If
        Dim MinMaxX As Double
        If MaxXA < MaxXB Then
            MinMaxX = MaxXA
        Else
            MinMaxX = MaxXB
        End If

        Dim MinXA, MinXB, MaxMinX As Double
        If A1.X < A2.X Then
            MinXA = A1.X
        Else
            MinXA = A2.X
        End If
        If B1.X < B2.X Then
            MinXB = B1.X
        Else
            MinXB = B2.X
        End If
        If MinXA > MinXB Then
            MaxMinX = MinXA
        Else
            MaxMinX = MinXB
        End If

        Dim MaxYA As Double
        If A1.Y > A2.Y Then
            MaxYA = A1.Y
        Else
            MaxYA = A2.Y
        End If

        Dim MaxYB As Double
        If B1.Y > B2.Y Then
            MaxYB = B1.Y
        Else
            MaxYB = B2.Y
        End If

        Dim MinMaxY As Double
        If MaxYA < MaxYB Then
            MinMaxY = MaxYA
        Else
            MinMaxY = MaxYB
        End If

        Dim MinYA, MinYB, MaxMinY As Double
        If A1.Y < A2.Y Then
            MinYA = A1.Y
        Else
            MinYA = A2.Y
        End If

        If B1.Y < B2.Y Then
            MinYB = B1.Y
        Else
            MinYB = B2.Y
        End If

        If MinYA > MinYB Then
            MaxMinY = MinYA
        Else
            MaxMinY = MinYB
        End If
        ' Rounding both sides to four decimals lets boxes that share an edge pass despite
        ' floating-point noise.
        If Math.Round(MinMaxX, 4) >= Math.Round(MaxMinX, 4) Then
            If Math.Round(MinMaxY, 4) >= Math.Round(MaxMinY, 4) Then
                Dim X, Y, Slope As Double
                ' Determinant form of the line-line intersection: X and Y are numerators, and
                ' Slope is the shared denominator (cross product of the directions). Example: A
                ' (0,0)-(4,4) and B (0,4)-(4,0) give X = -64, Y = -64 and Slope = -32, so the
                ' point is (2,2).
                X = (A1.X * A2.Y - A1.Y * A2.X) * (B1.X - B2.X) - (B1.X * B2.Y - B2.X * B1.Y) * (A1.X - A2.X)
                Y = (A1.X * A2.Y - A1.Y * A2.X) * (B1.Y - B2.Y) - (B1.X * B2.Y - B2.X * B1.Y) * (A1.Y - A2.Y)
                Slope = (A1.X - A2.X) * (B1.Y - B2.Y) - (B1.X - B2.X) * (A1.Y - A2.Y)
                Dim finX As Double
                Dim finY As Double
                ' Parallel or collinear lines make Slope zero. Division then yields Infinity or
                ' NaN rather than an exception, and every check below then fails, so the method
                ' returns False.
                finX = X / Slope
                finY = Y / Slope

                ' Endpoint match, within 0.01 on each axis. Absolute values are compared, so
                ' coordinates that differ only in sign also match, for example (-2,3) against
                ' endpoint (2,3).
                If Math.Abs(Math.Abs(finX) - Math.Abs(A1.X)) <= 0.01 Then
                    If Math.Abs(Math.Abs(finY) - Math.Abs(A1.Y)) <= 0.01 Then
                        oPointColl.Add(New Point3d(finX, finY, 0))
                        Return True
                    End If
                End If
                If Math.Abs(Math.Abs(finX) - Math.Abs(A2.X)) <= 0.01 Then
                    If Math.Abs(Math.Abs(finY) - Math.Abs(A2.Y)) <= 0.01 Then
                        oPointColl.Add(New Point3d(finX, finY, 0))
                        Return True
                    End If
                End If
                If Math.Abs(Math.Abs(finX) - Math.Abs(B1.X)) <= 0.01 Then
                    If Math.Abs(Math.Abs(finY) - Math.Abs(B1.Y)) <= 0.01 Then
                        oPointColl.Add(New Point3d(finX, finY, 0))
                        Return True
                    End If
                End If
                If Math.Abs(Math.Abs(finX) - Math.Abs(B2.X)) <= 0.01 Then
                    If Math.Abs(Math.Abs(finY) - Math.Abs(B2.Y)) <= 0.01 Then
                        oPointColl.Add(New Point3d(finX, finY, 0))
                        Return True
                    End If
                End If
                ' Each of the eight blocks checks that finX lies within A's X span, and that finX
                ' and finY lie within B's X and Y spans, for one ordering of the endpoints,
                ' rounded to two decimals. A's Y span is not checked. This block covers
                ' A1.X<=A2.X, B1.X<=B2.X and B1.Y<=B2.Y.
                If Math.Round(A1.X, 2) <= Math.Round(finX, 2) Then
                    If Math.Round(finX, 2) <= Math.Round(A2.X, 2) Then
                        If Math.Round(B1.X, 2) <= Math.Round(finX, 2) Then
                            If Math.Round(B1.Y, 2) <= Math.Round(finY, 2) Then
                                If Math.Round(finX, 2) <= Math.Round(B2.X, 2) Then
                                    If Math.Round(finY, 2) <= Math.Round(B2.Y, 2) Then
                                        oPointColl.Add(New Point3d(finX, finY, 0))
                                        Return True
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If

                ' A left to right, B with X rising and Y falling. The example crossing (2,2) of
                ' (0,0)-(4,4) with (0,4)-(4,0) is accepted here: 0<=2<=4 on both X spans and
                ' 0<=2<=4 on B's Y span.
                If Math.Round(A1.X, 2) <= Math.Round(finX, 2) Then
                    If Math.Round(finX, 2) <= Math.Round(A2.X, 2) Then
                        If Math.Round(B1.X, 2) <= Math.Round(finX, 2) Then
                            If Math.Round(finX, 2) <= Math.Round(B2.X, 2) Then
                                If Math.Round(B2.Y, 2) <= Math.Round(finY, 2) Then
                                    If Math.Round(finY, 2) <= Math.Round(B1.Y, 2) Then
                                        oPointColl.Add(New Point3d(finX, finY, 0))
                                        Return True
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If

                ' A left to right, B with X falling and Y rising from B1 to B2.
                If Math.Round(A1.X, 2) <= Math.Round(finX, 2) Then
                    If Math.Round(finX, 2) <= Math.Round(A2.X, 2) Then
                        If Math.Round(B2.X, 2) <= Math.Round(finX, 2) Then
                            If Math.Round(finY, 2) <= Math.Round(B2.Y, 2) Then
                                If Math.Round(finX, 2) <= Math.Round(B1.X, 2) Then
                                    If Math.Round(B1.Y, 2) <= Math.Round(finY, 2) Then
                                        oPointColl.Add(New Point3d(finX, finY, 0))
                                        Return True
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If

                ' A left to right, B with both X and Y falling from B1 to B2.
                If Math.Round(A1.X, 2) <= Math.Round(finX, 2) Then
                    If Math.Round(finX, 2) <= Math.Round(A2.X, 2) Then
                        If Math.Round(B2.X, 2) <= Math.Round(finX, 2) Then
                            If Math.Round(B2.Y, 2) <= Math.Round(finY, 2) Then
                                If Math.Round(finX, 2) <= Math.Round(B1.X, 2) Then
                                    If Math.Round(finY, 2) <= Math.Round(B1.Y, 2) Then
                                        oPointColl.Add(New Point3d(finX, finY, 0))
                                        Return True
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If

                ' The remaining four blocks repeat the B orderings for A drawn right to left
                ' (A2.X<=finX<=A1.X). This one covers B with X rising and Y falling.
                If Math.Round(A2.X, 2) <= Math.Round(finX, 2) Then
                    If Math.Round(finX, 2) <= Math.Round(A1.X, 2) Then
                        If Math.Round(B1.X, 2) <= Math.Round(finX, 2) Then
                            If Math.Round(finX, 2) <= Math.Round(B2.X, 2) Then
                                If Math.Round(B2.Y, 2) <= Math.Round(finY, 2) Then
                                    If Math.Round(finY, 2) <= Math.Round(B1.Y, 2) Then
                                        oPointColl.Add(New Point3d(finX, finY, 0))
                                        Return True
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If

                ' A right to left, B with both X and Y rising.
                If Math.Round(A2.X, 2) <= Math.Round(finX, 2) Then
                    If Math.Round(finX, 2) <= Math.Round(A1.X, 2) Then
                        If Math.Round(B1.X, 2) <= Math.Round(finX, 2) Then
                            If Math.Round(finX, 2) <= Math.Round(B2.X, 2) Then
                                If Math.Round(B1.Y, 2) <= Math.Round(finY, 2) Then
                                    If Math.Round(finY, 2) <= Math.Round(B2.Y, 2) Then
                                        oPointColl.Add(New Point3d(finX, finY, 0))
                                        Return True
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If

                ' A right to left, B with both X and Y falling.
                If Math.Round(A2.X, 2) <= Math.Round(finX, 2) Then
                    If Math.Round(finX, 2) <= Math.Round(A1.X, 2) Then
                        If Math.Round(B2.X, 2) <= Math.Round(finX, 2) Then
                            If Math.Round(finX, 2) <= Math.Round(B1.X, 2) Then
                                If Math.Round(B2.Y, 2) <= Math.Round(finY, 2) Then
                                    If Math.Round(finY, 2) <= Math.Round(B1.Y, 2) Then
                                        oPointColl.Add(New Point3d(finX, finY, 0))
                                        Return True
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If

                ' A right to left, B with X falling and Y rising.
                If Math.Round(A2.X, 2) <= Math.Round(finX, 2) Then
                    If Math.Round(finX, 2) <= Math.Round(A1.X, 2) Then
                        If Math.Round(B2.X, 2) <= Math.Round(finX, 2) Then
                            If Math.Round(finX, 2) <= Math.Round(B1.X, 2) Then
                                If Math.Round(B1.Y, 2) <= Math.Round(finY, 2) Then
                                    If Math.Round(finY, 2) <= Math.Round(B2.Y, 2) Then
                                        oPointColl.Add(New Point3d(finX, finY, 0))
                                        Return True
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If

        Return False
    End Function

    ''' <summary>
    ''' For valid symbols and envelopes, returns True only when the stored
    ''' IncludedAccessoriesinPartsList text is "true" in any letter case. Any other value, any other
    ''' kind of entity, or any exception gives False.
    ''' </summary>
    Public Function IsAccessoryIncludedinPartList(oEntity As Entity) As Boolean
        Try
            If IsValidSymbol(oEntity) Then
                Dim strRetValue As String = GetPropertyStoredInXRecord(oEntity, "IncludedAccessoriesinPartsList")
                If strRetValue.ToUpperInvariant = "TRUE" Then
                    Return True
                End If
                Return False
            Else
                If IsEnvelope(oEntity) Then
                    Dim strRetValue As String = GetPropertyStoredInXRecord(oEntity, "IncludedAccessoriesinPartsList")
                    If strRetValue.ToUpperInvariant = "TRUE" Then
                        Return True
                    End If
                    Return False
                End If
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Decides by XData in this order: ComponentGroup; if that is blank or only whitespace,
    ''' ComponentTypeGroup; if that is exactly empty, ComponentType compared with "Orifice Disc";
    ''' otherwise the group name compared with "Orifice". All comparisons ignore case. Example:
    ''' ComponentGroup "" and ComponentTypeGroup "orifice" give True.
    ''' </summary>
    Public Function ISOrificeDisc(oEntity As Entity) As Boolean
        Try
            If IsValidSymbol(oEntity) Then
                Dim strComponentGroupName As String = GetPropertyStoredInXData(oEntity, "ComponentGroup", False)
                If strComponentGroupName.Trim = "" Then
                    strComponentGroupName = GetPropertyStoredInXData(oEntity, "ComponentTypeGroup", False)
                End If
                ' Unlike the Trim test above, this is an exact empty check, so a
                ' ComponentTypeGroup of only whitespace goes to the group comparison and yields
                ' False.
                If strComponentGroupName = String.Empty Then
                    Dim strPropertyValue As String = GetPropertyStoredInXData(oEntity, "ComponentType", False)
                    If strPropertyValue.ToUpperInvariant = "Orifice Disc".ToUpperInvariant Then
                        Return True
                    Else
                        Return False
                    End If
                Else
                    If strComponentGroupName.ToUpperInvariant = "Orifice".ToUpperInvariant Then
                        Return True
                    Else
                        Return False
                    End If
                End If
            Else
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Opens the entity read-only in its own transaction and classifies it. The Using block
    ''' disposes the transaction without Commit, which is enough for a read. On an exception the
    ''' transaction is aborted and the function ends without a Return, which in VB yields False.
    ''' </summary>
    Public Function ISOrificeDisc(oSymbolID As ObjectId) As Boolean
        Dim acTrans As Transaction = acDocument.Database.TransactionManager.StartTransaction

        Using acTrans
            Try
                Dim oEntityProperty As Entity = acTrans.GetObject(oSymbolID, OpenMode.ForRead)
                Return ISOrificeDisc(oEntityProperty)
            Catch ex As Exception
                acTrans.Abort()
            End Try
        End Using
    End Function
    ''' <summary>
    ''' Same lookup order as ISOrificeDisc: ComponentType is compared with "Pump Fixed Single" when
    ''' no group name is stored, otherwise the group is compared with "Pump".
    ''' </summary>
    Public Function ISPump(oEntity As Entity) As Boolean
        Try
            If IsValidSymbol(oEntity) Then
                Dim strComponentGroupName As String = GetPropertyStoredInXData(oEntity, "ComponentGroup", False)
                If strComponentGroupName.Trim = "" Then
                    strComponentGroupName = GetPropertyStoredInXData(oEntity, "ComponentTypeGroup", False)
                End If
                If strComponentGroupName = String.Empty Then
                    Dim strPropertyValue As String = GetPropertyStoredInXData(oEntity, "ComponentType", False)
                    If strPropertyValue.ToUpperInvariant = "Pump Fixed Single".ToUpperInvariant Then
                        Return True
                    Else
                        Return False
                    End If
                Else
                    If strComponentGroupName.ToUpperInvariant = "Pump".ToUpperInvariant Then
                        Return True
                    Else
                        Return False
                    End If
                End If
            Else
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Same transaction handling as the ObjectId overload of ISOrificeDisc: it returns False when
    ''' opening or classifying the entity throws.
    ''' </summary>
    Public Function ISPump(oSymbolID As ObjectId) As Boolean
        Dim acTrans As Transaction = acDocument.Database.TransactionManager.StartTransaction

        Using acTrans
            Try
                Dim oEntityProperty As Entity = acTrans.GetObject(oSymbolID, OpenMode.ForRead)
                Return ISPump(oEntityProperty)
            Catch ex As Exception
                acTrans.Abort()
            End Try
        End Using
    End Function

    ''' <summary>
    ''' Parses the XRecord XML and, inside every InternalProperties element under the root, sets the
    ''' Value attribute of the first element whose InternalName equals InternalName. It then writes
    ''' the whole document back through AddXRecordData in the caller's transaction. Unparseable XML
    ''' leaves the XRecord untouched, and write failures are passed on to the caller.
    ''' </summary>
    Public Sub SetPropertyStoredInXRecordToOEM(selEnt As Entity, InternalName As String, valueToUpdate As String, ByRef actrans As Transaction)
        Dim resultBuff As ResultBuffer
        resultBuff = GetXRecordData(selEnt)

        Dim strMessage As String
        strMessage = MInsertSymbol.GetStrFromBuffer(resultBuff)

        Dim xmldocument As New XmlDocument
        Dim propertyNode As XmlNode

        Try
            xmldocument.LoadXml(strMessage)
        Catch ex As Exception
            Return
        End Try

        Dim xmlCount As Integer
        If xmldocument.ChildNodes.Item(0).ChildNodes.Count > 0 Then
            For xmlCount = 0 To xmldocument.ChildNodes.Item(0).ChildNodes.Count - 1
                If xmldocument.ChildNodes.Item(0).ChildNodes.Item(xmlCount).Name = strInternalProperties Then
                    For Each propertyNode In xmldocument.ChildNodes.Item(0).ChildNodes(xmlCount).ChildNodes
                        ' GetNamedItem returns Nothing for an element lacking that attribute, so
                        ' the lookup throws. That exception is not caught in this method and
                        ' reaches the caller.
                        If propertyNode.Attributes.GetNamedItem(strInternalName).InnerText = InternalName Then
                            propertyNode.Attributes.GetNamedItem(strValue).InnerText = valueToUpdate
                            ' Exit For leaves only the inner loop. The outer loop continues, so a
                            ' second InternalProperties element would also have its first match
                            ' updated.
                            Exit For
                        End If
                    Next
                End If
            Next
        End If

        ' The document is written back even when no element matched, storing the same content
        ' again.
        Dim outResBuff As ResultBuffer = GetBufferFromString(xmldocument.InnerXml.ToString, "VESTHyDraw")
        Try
            AddXRecordData(actrans, selEnt, outResBuff)
        Catch ex As Exception
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Writes the enum name of ESymbolSource.OEM into SymbolSource, which IsOEMSymbol compares
    ''' against. Errors are swallowed so the caller's transaction can carry on.
    ''' </summary>
    Public Sub SetOEMSymbol(oEntity As Entity, ByRef actrans As Transaction)
        Try
            SetPropertyStoredInXRecordToOEM(oEntity, "SymbolSource", ESymbolSource.OEM.ToString, actrans)
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Opens the symbol for write in a new transaction, optionally marks it as OEM first, then
    ''' stores ManufacturerName, and commits both edits together. The ByRef parameters are not
    ''' reassigned here. Most helper failures are swallowed inside the helpers, so Abort is reached
    ''' mainly when GetObject fails or an XML attribute lookup or the XRecord write throws during
    ''' the ManufacturerName update.
    ''' </summary>
    Public Sub SetOEMName(ObjID As ObjectId, ByRef ManufacturerName As String, Optional ByRef alsoUpdateSymbolSourceToOEM As Boolean = False)
        Dim acTrans As Transaction
        Try
            acTrans = acDocument.Database.TransactionManager.StartTransaction()
            Dim oSymbol As Entity = acTrans.GetObject(ObjID, OpenMode.ForWrite)

            If (alsoUpdateSymbolSourceToOEM) Then
                SetOEMSymbol(oSymbol, acTrans)
            End If
            SetPropertyStoredInXRecordToOEM(oSymbol, "ManufacturerName", ManufacturerName, acTrans)

            acTrans.Commit()
        Catch ex As Exception
            acTrans.Abort()
        Finally
            acTrans.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' Returns True only when SymbolSource equals the OEM enum name exactly, with a case-sensitive
    ''' comparison. Unlike the other checks, it does not first test whether the entity is a valid
    ''' symbol. Any exception gives False.
    ''' </summary>
    Public Function IsOEMSymbol(oEntity As Entity) As Boolean
        Try
            Dim symbolSource As String = GetPropertyStoredInXRecord(oEntity, "SymbolSource")
            If ESymbolSource.OEM.ToString.Equals(symbolSource) Then
                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            Return False
        End Try

    End Function

End Class

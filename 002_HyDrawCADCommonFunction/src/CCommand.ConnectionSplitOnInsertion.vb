Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry

Imports Acd = Autodesk.AutoCAD.DatabaseServices
Imports HyDrawSystem
Imports HyDrawCAD_Connections
Imports HyDrawCAD_ObjectsManager
Namespace Global.HyDrawCAD_CommonFunction


Partial Public Class CCommand

    ''' <summary>
    ''' Looks for a straight segment of one of the given polylines that runs through a pair of the
    ''' symbol's free ports, so that the line can be cut there. On a match it adds two split points
    ''' to SplitPoints, sets PortPosPoint to the first port's world position and returns the
    ''' polyline's id. It returns ObjectId.Null when nothing matches, when idArray is empty, or when
    ''' the matched line is already attached to this symbol at either end.
    ''' </summary>
    Private Shared Function SelectHyDrawConnectionNearSymbol(ByVal idArray() As Acd.ObjectId, ByVal acDoc As Document, ByVal SymbolID As Acd.ObjectId,
                                                             ByVal NearerDist As Double, ByVal FreeCollinearPorts As ObjectIdCollection,
                                                             ByRef SplitPoints As Point3dCollection, ByRef PortPosPoint As Point3d) As Acd.ObjectId
        ' A new ObjectId is the null id, and the loops below test it with IsNull to see whether a
        ' match was found.
        Dim ReturnObject As New ObjectId

        ' With an empty candidate array, no transaction is started and the method falls through to
        ' return ObjectId.Null.
        If idArray.Count > 0 Then
            Using tr As Transaction = acDoc.Database.TransactionManager.StartTransaction()
                Try
                    Dim SymbolBlk As BlockReference = tr.GetObject(SymbolID, Acd.OpenMode.ForRead)
                    ' Ports are taken in consecutive pairs, (0,1), (2,3) and so on; with an odd
                    ' count the last port is never tested. Each port position is in the symbol's
                    ' block space, so it is moved into world coordinates by the symbol's
                    ' BlockTransform before it is compared with polyline vertices.
                    For i = 0 To FreeCollinearPorts.Count - 2 Step 2
                        Dim myPort As BlockReference = tr.GetObject(FreeCollinearPorts(i), Acd.OpenMode.ForRead)
                        Dim prevPoint As Point3d = myPort.Position.TransformBy(SymbolBlk.BlockTransform)

                        Dim myPort1 As BlockReference = tr.GetObject(FreeCollinearPorts(i + 1), Acd.OpenMode.ForRead)
                        Dim CurrPoint As Point3d = myPort1.Position.TransformBy(SymbolBlk.BlockTransform)

                        Dim IsVertical As Boolean = False
                        ' The pair counts as vertical when the two port X values differ by at most
                        ' 0.1. For example, ports at (5,10) and (5.05,2) give |dx| = 0.05, so they
                        ' are vertical; otherwise only horizontal segments are searched.
                        If Math.Abs(prevPoint.X - CurrPoint.X) <= 0.1 Then
                            IsVertical = True
                        End If

                        For j = 0 To idArray.Count - 1
                            Dim pline As Polyline = tr.GetObject(idArray(j), Acd.OpenMode.ForRead)
                            ' Every segment k to k+1 of every candidate polyline is tested, so a
                            ' line with n vertices yields n-1 segments.
                            For k = 0 To pline.NumberOfVertices - 2
                                If IsVertical Then

                                    ' A segment is vertical when its end X values are within 0.1
                                    ' of each other, and it is a candidate when its X lies within
                                    ' NearerDist of the ports' X.
                                    If Math.Abs(pline.GetPoint3dAt(k).X - pline.GetPoint3dAt(k + 1).X) <= 0.1 Then
                                        If Math.Abs(pline.GetPoint3dAt(k).X - prevPoint.X) <= NearerDist Then
                                            ' The four branches cover both port orders and both
                                            ' segment directions. In each one the segment must
                                            ' reach at least NearerDist past both ports. Example
                                            ' with NearerDist 1: the segment runs from (5,20) to
                                            ' (5,0), prevPoint.Y is 10 and CurrPoint.Y is 2. Then
                                            ' 20 >= 11 and 2 >= 0 + 1, so the segment matches.
                                            If prevPoint.Y > CurrPoint.Y Then
                                                If pline.GetPoint3dAt(k).Y > pline.GetPoint3dAt(k + 1).Y Then
                                                    If pline.GetPoint3dAt(k).Y >= prevPoint.Y + NearerDist And CurrPoint.Y >= pline.GetPoint3dAt(k + 1).Y + NearerDist Then
                                                        ' A geometric match only counts if IsSymbolVertical
                                                        ' agrees that the symbol is vertical; in the
                                                        ' horizontal branch below it must return False.
                                                        If IsSymbolVertical(tr, SymbolBlk, myPort, NearerDist) = True Then
                                                            ReturnObject = idArray(j)
                                                            ' The split points take the segment's X, not the
                                                            ' ports' X, so they lie exactly on the line even
                                                            ' when the ports are up to NearerDist off it. In the
                                                            ' example they are (5,10) and (5,2), and they are
                                                            ' added in port order, prevPoint first.
                                                            SplitPoints.Add(New Point3d(pline.GetPoint3dAt(k).X, prevPoint.Y, 0))
                                                            SplitPoints.Add(New Point3d(pline.GetPoint3dAt(k).X, CurrPoint.Y, 0))
                                                            PortPosPoint = prevPoint
                                                            ' This leaves only the segment loop. The check after
                                                            ' it leaves the polyline loop, but the outer loop
                                                            ' over port pairs keeps running, so a later pair can
                                                            ' add more points and replace the returned id.
                                                            Exit For
                                                        End If
                                                    End If
                                                Else
                                                    If pline.GetPoint3dAt(k + 1).Y >= prevPoint.Y + NearerDist And CurrPoint.Y >= pline.GetPoint3dAt(k).Y + NearerDist Then
                                                        If IsSymbolVertical(tr, SymbolBlk, myPort, NearerDist) = True Then
                                                            ReturnObject = idArray(j)
                                                            SplitPoints.Add(New Point3d(pline.GetPoint3dAt(k).X, prevPoint.Y, 0))
                                                            SplitPoints.Add(New Point3d(pline.GetPoint3dAt(k).X, CurrPoint.Y, 0))
                                                            PortPosPoint = prevPoint
                                                            Exit For
                                                        End If
                                                    End If
                                                End If
                                            Else
                                                If pline.GetPoint3dAt(k).Y > pline.GetPoint3dAt(k + 1).Y Then
                                                    If pline.GetPoint3dAt(k).Y >= CurrPoint.Y + NearerDist And prevPoint.Y >= pline.GetPoint3dAt(k + 1).Y + NearerDist Then
                                                        If IsSymbolVertical(tr, SymbolBlk, myPort, NearerDist) = True Then
                                                            ReturnObject = idArray(j)
                                                            SplitPoints.Add(New Point3d(pline.GetPoint3dAt(k).X, prevPoint.Y, 0))
                                                            SplitPoints.Add(New Point3d(pline.GetPoint3dAt(k).X, CurrPoint.Y, 0))
                                                            PortPosPoint = prevPoint
                                                            Exit For
                                                        End If
                                                    End If
                                                Else
                                                    If pline.GetPoint3dAt(k + 1).Y >= CurrPoint.Y + NearerDist And prevPoint.Y >= pline.GetPoint3dAt(k).Y + NearerDist Then
                                                        If IsSymbolVertical(tr, SymbolBlk, myPort, NearerDist) = True Then
                                                            ReturnObject = idArray(j)
                                                            SplitPoints.Add(New Point3d(pline.GetPoint3dAt(k).X, prevPoint.Y, 0))
                                                            SplitPoints.Add(New Point3d(pline.GetPoint3dAt(k).X, CurrPoint.Y, 0))
                                                            PortPosPoint = prevPoint
                                                            Exit For
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                Else
                                    ' This is the horizontal mirror of the vertical branch, with X
                                    ' and Y swapped. The segment's Y must lie within NearerDist of
                                    ' the ports' Y, and the segment must extend NearerDist beyond
                                    ' both ports' X.
                                    If IsVertical = False Then
                                        If Math.Abs(pline.GetPoint3dAt(k).Y - pline.GetPoint3dAt(k + 1).Y) <= 0.1 Then
                                            If Math.Abs(pline.GetPoint3dAt(k).Y - prevPoint.Y) <= NearerDist Then
                                                If prevPoint.X > CurrPoint.X Then
                                                    If pline.GetPoint3dAt(k).X > pline.GetPoint3dAt(k + 1).X Then
                                                        If pline.GetPoint3dAt(k).X >= prevPoint.X + NearerDist And CurrPoint.X >= pline.GetPoint3dAt(k + 1).X + NearerDist Then
                                                            If IsSymbolVertical(tr, SymbolBlk, myPort, NearerDist) = False Then
                                                                ReturnObject = idArray(j)
                                                                ' The split points take the segment's Y and the
                                                                ' ports' X, in port order.
                                                                SplitPoints.Add(New Point3d(prevPoint.X, pline.GetPoint3dAt(k).Y, 0))
                                                                SplitPoints.Add(New Point3d(CurrPoint.X, pline.GetPoint3dAt(k).Y, 0))
                                                                PortPosPoint = prevPoint
                                                                Exit For
                                                            End If
                                                        End If
                                                    Else
                                                        If pline.GetPoint3dAt(k + 1).X >= prevPoint.X + NearerDist And CurrPoint.X >= pline.GetPoint3dAt(k).X + NearerDist Then
                                                            If IsSymbolVertical(tr, SymbolBlk, myPort, NearerDist) = False Then
                                                                ReturnObject = idArray(j)
                                                                SplitPoints.Add(New Point3d(prevPoint.X, pline.GetPoint3dAt(k).Y, 0))
                                                                SplitPoints.Add(New Point3d(CurrPoint.X, pline.GetPoint3dAt(k).Y, 0))
                                                                PortPosPoint = prevPoint
                                                                Exit For
                                                            End If
                                                        End If
                                                    End If
                                                Else
                                                    If pline.GetPoint3dAt(k).X > pline.GetPoint3dAt(k + 1).X Then
                                                        If pline.GetPoint3dAt(k).X >= CurrPoint.X + NearerDist And prevPoint.X >= pline.GetPoint3dAt(k + 1).X + NearerDist Then
                                                            If IsSymbolVertical(tr, SymbolBlk, myPort, NearerDist) = False Then
                                                                ReturnObject = idArray(j)
                                                                SplitPoints.Add(New Point3d(prevPoint.X, pline.GetPoint3dAt(k).Y, 0))
                                                                SplitPoints.Add(New Point3d(CurrPoint.X, pline.GetPoint3dAt(k).Y, 0))
                                                                PortPosPoint = prevPoint
                                                                Exit For
                                                            End If
                                                        End If
                                                    Else
                                                        If pline.GetPoint3dAt(k + 1).X >= CurrPoint.X + NearerDist And prevPoint.X >= pline.GetPoint3dAt(k).X + NearerDist Then
                                                            If IsSymbolVertical(tr, SymbolBlk, myPort, NearerDist) = False Then
                                                                ReturnObject = idArray(j)
                                                                SplitPoints.Add(New Point3d(prevPoint.X, pline.GetPoint3dAt(k).Y, 0))
                                                                SplitPoints.Add(New Point3d(CurrPoint.X, pline.GetPoint3dAt(k).Y, 0))
                                                                PortPosPoint = prevPoint
                                                                Exit For
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            Next
                            ' Once a polyline has matched, the remaining candidates are not
                            ' scanned for this port pair.
                            If Not ReturnObject.IsNull Then
                                Exit For
                            End If

                        Next

                    Next
                    ' The transaction only read objects, so committing or aborting changes nothing
                    ' in the drawing.
                    tr.Commit()
                Catch ex As System.Exception
                    ' Any exception during the scan is swallowed, and the method goes on with
                    ' whatever ReturnObject held at that moment.
                    tr.Abort()
                End Try
            End Using
        End If
        If Not ReturnObject.IsNull Then
            Dim ConnectionData As HyDrawCAD_Connections.Connection = ConnectionsManager.GetConnection(acDoc, ReturnObject)
            ' A line already attached to this symbol at its start or its end is not returned, so
            ' it is not split again.
            If ConnectionData.StartConnectedToSymbolID = SymbolID Or ConnectionData.EndConnectedToSymbolID = SymbolID Then
                'item is already connected
            Else
                Return ReturnObject
            End If

        End If
        Return ObjectId.Null
    End Function

    'If a symbol is inserted on a connection line and this connection line is already connected to other sumbols,
    'then split the connection line in multiple parts 
    Private Shared Sub SplitConnLineOnSymbolInsertion(acDoc As Document, oPointColl As Point3dCollection, oConnObj As Acd.ObjectId,
                                                      FreeCollinearPorts As ObjectIdCollection, TextSize As Double,
                                                      AllConnectedConnectionLines As ObjectIdCollection)
        ' These hold the distances from a reference vertex to each split point. They start at 0
        ' and keep their last value when a split point equals the origin.
        Dim MinDistFromPt As Double = 0
        Dim MinDistToPt As Double = 0
        Dim VerTextAtRight As Boolean = True
        Dim acPLineFirst As Polyline = Nothing
        Dim PtSplitEndt1 As Point2d
        Dim PtSplitEndt2 As Point2d


        ' The whole split runs in one transaction: it clones the line, trims both copies,
        ' regenerates them, copies properties and commits. Any exception aborts it, so the drawing
        ' is left unchanged.
        Using tr As Transaction = acDoc.Database.TransactionManager.StartTransaction()
            Dim acPLine As Polyline = tr.GetObject(oConnObj, Acd.OpenMode.ForRead)

            Try
                acPLine.UpgradeOpen()

                Dim acBlkTbl As BlockTable
                acBlkTbl = tr.GetObject(acDoc.Database.BlockTableId, Acd.OpenMode.ForWrite)

                Dim acBlkTblRec As BlockTableRecord
                acBlkTblRec = tr.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), Acd.OpenMode.ForWrite)

                'Create New Pline
                Dim oTempIdCol As New ObjectIdCollection
                oTempIdCol.Add(acPLine.ObjectId)
                Dim IdMap As New IdMapping

                ' The clone is deep-cloned into the current space, and IdMap links the original's
                ' id to the clone's id. Both polylines start with identical vertices; one is then
                ' cut to the part before the symbol and the other to the part after it.
                acDoc.Database.DeepCloneObjects(oTempIdCol, acDoc.Database.CurrentSpaceId, IdMap, False)
                acPLineFirst = tr.GetObject(IdMap(acPLine.ObjectId).Value, Acd.OpenMode.ForWrite)
                PtSplitEndt1 = New Point2d(oPointColl(0).X, oPointColl(0).Y)
                PtSplitEndt2 = New Point2d(oPointColl(1).X, oPointColl(1).Y)

                ' VerTextAtRight stays True unless a visible display text of the line sits closer
                ' to the end point than to the start point. When it is True, the original keeps
                ' the start part and the clone becomes the end part; otherwise the roles swap.
                GetDistanceFromDispProps(acDoc, tr, VerTextAtRight, acPLine)
                ' The returned index is used as the first vertex of the segment that holds the
                ' split points. Vertices up to it stay on one piece, and vertices from index+1 on
                ' stay on the other.
                Dim IntersectedVertex As Integer = GetConnectionVertextoRemove(acPLine, PtSplitEndt1)
                If VerTextAtRight = True Then
                    Dim Pt As Point2d
                    Dim Pt2 As Point2d

                    If acPLineFirst.StartPoint.DistanceTo(oPointColl(0)) < acPLineFirst.EndPoint.DistanceTo(oPointColl(0)) Then
                        ' Vertices are removed from the highest index down so that lower indices
                        ' stay valid, which leaves the clone starting at vertex IntersectedVertex.
                        For i = IntersectedVertex - 1 To 0 Step -1
                            acPLineFirst.RemoveVertexAt(i)
                        Next
                    Else
                        For i = IntersectedVertex - 1 To 0 Step -1
                            acPLineFirst.RemoveVertexAt(i)
                        Next
                    End If


                    ' The original keeps vertices 0 to IntersectedVertex+1. For example, with 5
                    ' vertices and IntersectedVertex 1, indices 4 and 3 are removed and 0 to 2
                    ' remain.
                    For i = acPLine.NumberOfVertices - 1 To IntersectedVertex + 2 Step -1
                        acPLine.RemoveVertexAt(i)
                    Next
                    Pt = acPLine.GetPoint2dAt(IntersectedVertex + 1)

                    ' A split point lying at the origin is skipped here and keeps the previous
                    ' distance. For the first comparison that is the initial 0.
                    If PtSplitEndt1.IsEqualTo(Point2d.Origin) = False Then
                        MinDistFromPt = DistanceFromPoint(acPLineFirst.GetPoint2dAt(0), PtSplitEndt1)
                    End If
                    If PtSplitEndt2.IsEqualTo(Point2d.Origin) = False Then
                        MinDistToPt = DistanceFromPoint(acPLineFirst.GetPoint2dAt(0), PtSplitEndt2)
                    End If
                    ' The clone's first vertex becomes whichever split point is farther from its
                    ' current start, which is the port on the far side of the symbol. Example:
                    ' vertices (0,0),(10,0),(10,20),(30,20) with IntersectedVertex 1 and split
                    ' points (10,12),(10,8). The clone starts at (10,0), the distances are 12 and
                    ' 8, so it starts at (10,12).
                    If MinDistFromPt > MinDistToPt Then
                        Pt2 = New Point2d(oPointColl(0).X, oPointColl(0).Y)
                        acPLineFirst.SetPointAt(0, Pt2)
                        acPLineFirst.AddVertexAt(0, Pt2, 0, 0, 0)
                    Else
                        Pt2 = New Point2d(oPointColl(1).X, oPointColl(1).Y)
                        acPLineFirst.SetPointAt(0, Pt2)
                        acPLineFirst.AddVertexAt(0, Pt2, 0, 0, 0)
                    End If
                    If PtSplitEndt1.IsEqualTo(Point2d.Origin) = False Then
                        MinDistFromPt = DistanceFromPoint(Pt, PtSplitEndt1)
                    End If
                    If PtSplitEndt2.IsEqualTo(Point2d.Origin) = False Then
                        MinDistToPt = DistanceFromPoint(Pt, PtSplitEndt2)
                    End If
                    ' The original's last vertex becomes the split point farther from its old end
                    ' (10,20). That point is (10,8), which lies 12 away against 8 for (10,12). The
                    ' original therefore stops at the near port, and the symbol sits in the gap
                    ' between (10,8) and (10,12).
                    If MinDistFromPt > MinDistToPt Then
                        Pt2 = New Point2d(oPointColl(0).X, oPointColl(0).Y)
                        acPLine.SetPointAt(IntersectedVertex + 1, Pt2)
                        acPLine.AddVertexAt(IntersectedVertex + 1, Pt2, 0, 0, 0)
                    Else
                        Pt2 = New Point2d(oPointColl(1).X, oPointColl(1).Y)
                        acPLine.SetPointAt(IntersectedVertex + 1, Pt2)
                        acPLine.AddVertexAt(IntersectedVertex + 1, Pt2, 0, 0, 0)
                    End If
                Else

                    Dim Pt As Point2d

                    MinDistFromPt = DistanceFromPoint(acPLineFirst.GetPoint2dAt(0), PtSplitEndt1)
                    MinDistToPt = DistanceFromPoint(acPLineFirst.GetPoint2dAt(0), PtSplitEndt2)
                    ' In the mirrored case the original becomes the tail. Its start moves to the
                    ' split point farther from the line's first vertex, which is the far port. The
                    ' clone is still untouched here, so its vertex 0 is the original start.
                    If MinDistFromPt > MinDistToPt Then
                        For i = IntersectedVertex - 1 To 0 Step -1
                            acPLine.RemoveVertexAt(i)
                        Next
                        acPLine.SetPointAt(0, PtSplitEndt1)
                        acPLine.AddVertexAt(0, PtSplitEndt1, 0, 0, 0)
                    Else
                        For i = IntersectedVertex - 1 To 0 Step -1
                            acPLine.RemoveVertexAt(i)
                        Next
                        acPLine.SetPointAt(0, PtSplitEndt2)
                        acPLine.AddVertexAt(0, PtSplitEndt2, 0, 0, 0)
                    End If

                    ' The clone keeps vertices 0 to IntersectedVertex+1. Its end then moves to the
                    ' split point farther from its old end, which is the port nearer the line's
                    ' start.
                    For i = acPLineFirst.NumberOfVertices - 1 To IntersectedVertex + 2 Step -1
                        acPLineFirst.RemoveVertexAt(i)
                    Next
                    Pt = acPLineFirst.GetPoint2dAt(IntersectedVertex + 1)

                    MinDistFromPt = DistanceFromPoint(Pt, PtSplitEndt1)
                    MinDistToPt = DistanceFromPoint(Pt, PtSplitEndt2)
                    If MinDistFromPt > MinDistToPt Then
                        acPLineFirst.SetPointAt(IntersectedVertex + 1, PtSplitEndt1)
                        acPLineFirst.AddVertexAt(IntersectedVertex + 1, PtSplitEndt1, 0, 0, 0)
                    Else
                        acPLineFirst.SetPointAt(IntersectedVertex + 1, PtSplitEndt2)
                        acPLineFirst.AddVertexAt(IntersectedVertex + 1, PtSplitEndt2, 0, 0, 0)
                    End If
                End If
                ''Store both parts
                AllConnectedConnectionLines.Add(acPLineFirst.ObjectId)

                'Regenerate the original and new created lines
                RegenerateConnectionLine(tr, AllConnectedConnectionLines)

                'Copy Display properties from orignal line to the newly created line
                CopyDisplayPropertiesAndLabel(acDoc, tr, acPLine.ObjectId, acPLineFirst)

                ' The clone's id is passed to UpdateActiveHyDrawSystem before the commit.
                Call HyDrawObjectsManager.UpdateActiveHyDrawSystem(acPLineFirst.ObjectId, Nothing, Nothing)

                tr.Commit()
            Catch ex As System.Exception

                tr.Abort()
            End Try
        End Using
    End Sub
    ''' <summary>
    ''' Gives the new line acPLine the original line's ItemID label, display properties and text
    ''' XData, then refreshes both lines' texts. Nothing happens when the original has no display
    ''' text handle.
    ''' </summary>
    Private Shared Sub CopyDisplayPropertiesAndLabel(acDoc As Document, acTrans As Acd.Transaction, TrimmedConID As ObjectId, acPLine As Polyline)
        Dim oCon As New ConnectionProperties(acDoc)
        Dim PropValue As String
        Dim DispTextHandle As String
        Dim trimmedPline As Polyline = acTrans.GetObject(TrimmedConID, Acd.OpenMode.ForRead)

        DispTextHandle = oCon.GetHandleOfDisplayText(trimmedPline)
        If DispTextHandle <> "" Then
            ' The original's ItemID is read from its InternalProperties and written to the new
            ' line as a Label property, which ShowLabelValue then displays. The new line's display
            ' text handle is read only after that, because it is fetched after ShowLabelValue.
            oCon.RemoveAllDisplayTextHandlesFromLine(acPLine)
            PropValue = oCon.GetPropValue(acTrans, trimmedPline, "ItemID", "InternalProperties")
            Dim ItemIDProp As New PropertySpec("ItemID", "Label", PropValue)
            oCon.UpadateInternalPropertyValue(acPLine, ItemIDProp)
            oCon.ShowLabelValue(acPLine.ObjectId, PropValue)
            DispTextHandle = oCon.GetHandleOfDisplayText(acPLine)
            Dim oText As Acd.MText = acTrans.GetObject(oCon.ConvertHandleToObjectID(DispTextHandle), OpenMode.ForWrite)

            'Adjust drawing order for masking
            ChangeDrawOrderForMasking(acTrans, oText, oCon)

            ' Failures while copying display properties are swallowed, so the label copied above
            ' stays in place even if this part fails.
            Try
                Dim oDiplayPropBuffer As ResultBuffer = oCon.ReadDisplayPropertiesAsResultBuffer(trimmedPline)
                oCon.SaveDisplayProperties(acPLine, oDiplayPropBuffer)
                DispTextHandle = oCon.GetHandleOfDisplayText(trimmedPline)
                ' The original line's text is read again here, and its HyDrawConTextVisible XData
                ' replaces the XData on the new line's text.
                Dim oText1 As Acd.MText = acTrans.GetObject(oCon.ConvertHandleToObjectID(DispTextHandle), OpenMode.ForRead)
                'Display properties contains value of HyDrawConTextVisible , to make the disaply location correct,copy it from xrecord
                oText.XData = oText1.GetXDataForApplication("HyDrawConTextVisible")
            Catch
            End Try
            ' The new line's display text is shown with an empty string argument, and then the
            ' original's other display texts are repositioned for its now shorter geometry.
            oCon.ShowHideDisplayText(acPLine, "", True)
            oCon.UpdateLocationOfOtherDisplayTextAfterTrim(trimmedPline, acTrans)

        End If
    End Sub
    ''' <summary>
    ''' Moves the given MText, and the text on the line's other side when its handle resolves to a
    ''' live object, to the top of the draw order of the block that owns the text. Any failure is
    ''' swallowed and the order is left as it was.
    ''' </summary>
    Private Shared Sub ChangeDrawOrderForMasking(tr As Transaction, oText As Acd.MText, oCon As ConnectionProperties)
        Try
            Dim objBT As BlockTableRecord = TryCast(tr.GetObject(oText.BlockId, OpenMode.ForRead), BlockTableRecord)
            Dim oDrawOrder As DrawOrderTable = TryCast(tr.GetObject(objBT.DrawOrderTableId, OpenMode.ForWrite), DrawOrderTable)
            Dim oTextColl As New ObjectIdCollection
            oTextColl.Add(oText.ObjectId)
            Dim otherText As String = oCon.GetOtherSideDisplayTextHandle(oText.ObjectId)
            If otherText <> "" Then
                Dim otherSideText As ObjectId = oCon.ConvertHandleToObjectID(otherText)
                If Not otherSideText.IsNull Then
                    If Not otherSideText.IsErased Then
                        oTextColl.Add(otherSideText)
                    End If
                End If
            End If
            ' Both texts are moved together, so they keep their relative order while rising above
            ' the other entities.
            oDrawOrder.MoveToTop(oTextColl)
            oDrawOrder.DowngradeOpen()
            oDrawOrder.Dispose()
        Catch ex As System.Exception
        End Try
    End Sub
    ''' <summary>
    ''' Forces every non-erased polyline in the collection to be redrawn by marking its graphics as
    ''' modified. Each one is opened for write only briefly and then downgraded again.
    ''' </summary>
    Private Shared Sub RegenerateConnectionLine(acTrans As Acd.Transaction, AllConnectedConnectionLines As ObjectIdCollection)
        For Each Conn As ObjectId In AllConnectedConnectionLines
            If Conn.IsErased = False Then
                Dim Connection As Acd.Polyline = acTrans.GetObject(Conn, OpenMode.ForRead)
                Connection.UpgradeOpen()
                Connection.RecordGraphicsModified(True)
                Connection.DowngradeOpen()
                Connection.Dispose()
            End If
        Next
    End Sub
    ''' <summary>
    ''' Sets NearToStartPt from the first display text that belongs to this line, is visible and is
    ''' not a single space. The flag becomes True when that text is at least as close to the start
    ''' point as to the end point. If no such text is found, or an error occurs, the caller's value
    ''' is left unchanged.
    ''' </summary>
    Private Shared Sub GetDistanceFromDispProps(acDoc As Document, acTrans As Acd.Transaction, ByRef NearToStartPt As Boolean, Conn As Polyline)
        Try
            Dim HandleCol As Collection = GetDisplayTextHandles(Conn)
            Dim ErrCode As Integer
            For Each DispHandle As String In HandleCol
                ' Handles are stored as decimal strings and parsed with CLng. A handle that does
                ' not parse throws, which ends the method through the catch below.
                Dim oTexts As ObjectId = acDoc.Database.GetObjectId(False, New Handle(CLng(DispHandle)), ErrCode)
                If Not oTexts.IsNull And Not oTexts.IsErased Then
                    Dim oText As DBText = acTrans.GetObject(oTexts, OpenMode.ForRead)
                    Dim LineHandle As String = GetLineHandleOfDisplayText(oText)
                    ' The line handle stored in the text's XData must match this polyline's handle
                    ' as a decimal string, so texts that point to another line are skipped.
                    If LineHandle = Conn.Handle.Value.ToString Then
                        If oText.TextString <> " " And oText.Visible Then
                            Dim DistFromStart As Double = DistanceFromPoint(Conn.StartPoint, oText.Position)
                            Dim DistFromEnd As Double = DistanceFromPoint(Conn.EndPoint, oText.Position)
                            ' Example: a text 3 units from the start and 7 from the end gives 3 >
                            ' 7 as false, so NearToStartPt is True.
                            If DistFromStart > DistFromEnd Then
                                NearToStartPt = False
                            Else
                                NearToStartPt = True
                            End If
                            Exit Sub
                        End If
                    End If
                    oText.Dispose()
                End If
            Next

        Catch ex As System.Exception
        End Try

    End Sub
    ''' <summary>
    ''' Returns the LineHandle attribute of the first DisplayText element found in the text's
    ''' HyDrawConText XData, read as XML. It returns an empty string when the XData, the element or
    ''' the attribute is missing, or when parsing throws.
    ''' </summary>
    Private Shared Function GetLineHandleOfDisplayText(acEnt As Acd.DBText) As String
        Try
            Dim rb As ResultBuffer = acEnt.GetXDataForApplication("HyDrawConText")
            If Not rb Is Nothing Then
                Dim strXData As String = GetStrFromBuffer(rb)
                ' Find the Reg node as an XDocument object.
                Dim xdoc As XDocument = XDocument.Parse(strXData)
                ' Find out if the value exists in descendant nodes of the Reg node
                Dim Reg As XElement = xdoc.Descendants(strDisplayText).ElementAtOrDefault(0)

                If (Reg Is Nothing) Then
                    Return String.Empty
                Else
                    Dim Res As XAttribute = Reg.Attributes("LineHandle").ElementAtOrDefault(0)
                    If Not (Res Is Nothing) Then
                        Return Res.Value
                    End If
                End If
            End If
        Catch ex As System.Exception

        End Try
        Return String.Empty
    End Function
    ''' <summary>
    ''' Collects every attribute value of the first DisplayText element in the polyline's VESTHyDraw
    ''' XData, treating each value as a display text handle. The collection comes back empty when
    ''' the XData or the element is missing, or when parsing fails.
    ''' </summary>
    Private Shared Function GetDisplayTextHandles(acEnt As Acd.Polyline) As Collection
        Dim HandleCol As New Collection
        Try
            Dim rb As ResultBuffer = acEnt.GetXDataForApplication("VESTHyDraw")
            If Not rb Is Nothing Then
                Dim strXData As String = GetStrFromBuffer(rb)
                ' Find the Reg node as an XDocument object.
                Dim xdoc As XDocument = XDocument.Parse(strXData)
                ' Find out if the value exists in descendant nodes of the Reg node
                Dim Reg As XElement = xdoc.Descendants(strDisplayText).ElementAtOrDefault(0)

                If (Reg Is Nothing) Then
                    Return HandleCol
                Else
                    ' Every attribute is taken, whatever its name, in the order the document lists
                    ' them. GetDistanceFromDispProps relies on that order to pick the first
                    ' qualifying text.
                    For Each Res As XAttribute In Reg.Attributes
                        If Not (Res Is Nothing) Then
                            HandleCol.Add(Res.Value)
                        End If
                    Next
                End If
            End If
        Catch ex As System.Exception

        End Try
        Return HandleCol
    End Function

End Class
End Namespace

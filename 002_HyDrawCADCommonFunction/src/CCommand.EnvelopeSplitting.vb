Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.EditorInput
Imports HyDrawCAD_Connections
Imports HyDrawCAD_PropertyManager
Imports ObvaRia
Imports VestLocalization
Imports System.Collections.Generic
Imports System.Runtime.InteropServices
Namespace Global.HyDrawCAD_CommonFunction

Partial Public Class CCommand


#Region " Common Veriables "

#End Region ' Common Veriables 

#Region " Private Functions "

    ''' <summary>
    ''' Funciton splits the envelope line 
    ''' </summary>
    ''' <param name="oConnLine"></param>
    ''' <param name="oPoint"></param>
    ''' <param name="IsStartPoint"></param>
    ''' <remarks></remarks>
    Private Sub SpliConnectionEndPoinStartPointInBetween(ByVal oConnLine As Polyline, ByVal Position As String, ByVal oPoint As Point2d, ByVal IsStartPoint As Boolean)

        ' Runs after the caller has moved an end vertex onto the port point. If the neighbouring
        ' vertex lies further in the Position direction, it is pulled onto oPoint; otherwise
        ' oPoint is inserted as an extra vertex at that end. The caller passes the same point it
        ' just set as the end vertex, so both outcomes leave two coincident vertices there, which
        ' the duplicate checks in this class expect. Position is compared case-insensitively, and
        ' any other value always inserts. The polyline needs at least two vertices and must be
        ' open for write.
        Dim Ish_Pt2d As Point2d
        Dim IsMethodExecuted As Boolean = False

        ' Start side, where vertex 1 is the neighbour. Example: start already at the port point
        ' (0,0) and vertex 1 at (0,5) with Position "top": 5 > 0, so vertex 1 moves to (0,0). With
        ' vertex 1 at (0,-5) it stays, and (0,0) is inserted at index 0 instead.
        If IsStartPoint Then

            If Position.ToUpperInvariant().Equals("TOP") Then

                ' AutoCAD Y grows upward, so "above the start" means the next segment runs on
                ' through the top side of the port.
                If oConnLine.GetPoint2dAt(1).Y > oConnLine.StartPoint.Y Then
                    oConnLine.SetPointAt(1, oPoint)
                    IsMethodExecuted = True

                End If

            ElseIf Position.ToUpperInvariant().Equals("BOTTOM") Then

                If oConnLine.GetPoint2dAt(1).Y < oConnLine.StartPoint.Y Then
                    oConnLine.SetPointAt(1, oPoint)
                    IsMethodExecuted = True
                End If

            ElseIf Position.ToUpperInvariant().Equals("LEFT") Then

                If oConnLine.GetPoint2dAt(1).X < oConnLine.StartPoint.X Then
                    oConnLine.SetPointAt(1, oPoint)
                    IsMethodExecuted = True
                End If

            ElseIf Position.ToUpperInvariant().Equals("RIGHT") Then

                If oConnLine.GetPoint2dAt(1).X > oConnLine.StartPoint.X Then
                    oConnLine.SetPointAt(1, oPoint)
                    IsMethodExecuted = True
                End If

            End If

            ' Inserting at index 0 makes oPoint the new start and shifts the former start to index
            ' 1.
            If IsMethodExecuted = False Then
                oConnLine.AddVertexAt(0, oPoint, 0, 0, 0)
            End If
        Else

            ' End side: the neighbour is the second-to-last vertex, compared against EndPoint with
            ' the same four side rules.
            If Position.ToUpperInvariant().Equals("TOP") Then

                If oConnLine.GetPoint2dAt(oConnLine.NumberOfVertices - 2).Y > oConnLine.EndPoint.Y Then
                    oConnLine.SetPointAt(oConnLine.NumberOfVertices - 2, oPoint)
                    IsMethodExecuted = True
                End If

            ElseIf Position.ToUpperInvariant().Equals("BOTTOM") Then

                If oConnLine.GetPoint2dAt(oConnLine.NumberOfVertices - 2).Y < oConnLine.EndPoint.Y Then
                    oConnLine.SetPointAt(oConnLine.NumberOfVertices - 2, oPoint)
                    IsMethodExecuted = True
                End If

            ElseIf Position.ToUpperInvariant().Equals("LEFT") Then

                If oConnLine.GetPoint2dAt(oConnLine.NumberOfVertices - 2).X < oConnLine.EndPoint.X Then
                    oConnLine.SetPointAt(oConnLine.NumberOfVertices - 2, oPoint)
                    IsMethodExecuted = True
                End If

            ElseIf Position.ToUpperInvariant().Equals("RIGHT") Then

                If oConnLine.GetPoint2dAt(oConnLine.NumberOfVertices - 2).X > oConnLine.EndPoint.X Then
                    oConnLine.SetPointAt(oConnLine.NumberOfVertices - 2, oPoint)
                    IsMethodExecuted = True
                End If

            End If

            ' Index NumberOfVertices - 1 is the current last vertex, so inserting there places
            ' oPoint just before it and keeps the existing end vertex last.
            If IsMethodExecuted = False Then
                oConnLine.AddVertexAt(oConnLine.NumberOfVertices - 1, oPoint, 0, 0, 0)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Function splits the connection at port in old version code
    ''' </summary>
    ''' <param name="hyDrawConnection"></param>
    ''' <param name="PortRef"></param>
    ''' <param name="oConnLine"></param>
    ''' <param name="ISCrossingLineVertical"></param>
    ''' <param name="DrawingSettings"></param>
    ''' <param name="ConnDisplayName"></param>
    ''' <param name="InternalName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function SplitEnvelopeAtPort(ByVal hyDrawConnection As HyDrawCAD_Connections.ConnectionProperties, ByVal PortRef As BlockReference, ByVal oConnLine As Polyline, _
                                ByVal ISCrossingLineVertical As Boolean, ByVal DrawingSettings As HyDrawCAD2024_Utility.Settings, _
                                 ByVal ConnDisplayName As String, ByVal InternalName As String, _
                                ByVal CurrentEnvelopeLine As String, ByVal Position As String) As ObjectIdCollection


        ' Trims or splits oConnLine where it meets the port block PortRef, all inside its own
        ' transaction. With one intersection, the nearer end is moved onto the port point and then
        ' adjusted by SpliConnectionEndPoinStartPointInBetween. With two, the line runs through
        ' the port, so it is deep-cloned and the two copies are cut into a piece ending at one
        ' side of the port and a piece starting at the other. Linked jumping references then get
        ' the clone's handle, and hanging pieces go to ErasedConn. Returns Nothing unless there
        ' were exactly two intersections.
        Dim pPort As IntPtr = New IntPtr()
        Dim pCrossingLine As IntPtr = New IntPtr()
        Dim oIntPtrColl As Point3dCollection = New Point3dCollection()
        Dim TempPoint2dTarget As Point2d
        Dim TempPoint2dTarget2 As Point2d
        Dim newLine As Autodesk.AutoCAD.DatabaseServices.Polyline
        Dim IdCollected As ObjectIdCollection = Nothing
        Dim oIntersectionPointArray As Point3d()
        Dim Oconn As HyDrawCAD_Connections.Connection


        Dim IsDistanceFromValid As Boolean = True

        ' Call function to locate the intersection pint between Port and crossing line
        Using trans As Transaction = acDoc.Database.TransactionManager.StartTransaction()
            Try
                Dim Temppt As Point2d
                Dim lineRef1 As Autodesk.AutoCAD.DatabaseServices.Polyline = Nothing

                Dim val1 As Double
                Dim val As Double

                Dim tt_PortPoint2d As Point2d

                ' Refreshes ConnectionsManager's data for the port symbol before its geometry and
                ' port id are used below.
                ConnectionsManager.UpdateSymbolInfo(PortRef, acDoc)

                ' oConnLine arrives opened by the caller's transaction; write access is needed for
                ' every vertex edit that follows.
                oConnLine.UpgradeOpen()

                ' Fills oIntPtrColl with the points where the line meets the port, and the count
                ' decides the case. Any count other than 1 or 2 changes nothing and commits an
                ' empty transaction.
                GetPortConnectionIntersectionPt(oConnLine, oIntPtrColl, PortRef)

                'Get the Intersection Points in 2d    
                If oIntPtrColl.Count = 1 Then

                    ' Z is dropped because polyline vertices are 2D. The vertex placed is the port
                    ' point that GetPortPoint returns for this intersection, not the raw
                    ' intersection.
                    TempPoint2dTarget = New Point2d(oIntPtrColl(0).X, oIntPtrColl(0).Y)
                    tt_PortPoint2d = GetPortPoint(PortRef, TempPoint2dTarget)

                    ' The end nearer the intersection is the one touching the port. Example: start
                    ' (0,0), end (10,0), intersection (8,0): 8 > 2, so the end vertex is moved;
                    ' with the intersection at (3,0), the start would be moved.
                    If oConnLine.StartPoint.DistanceTo(oIntPtrColl(0)) > oConnLine.EndPoint.DistanceTo(oIntPtrColl(0)) Then
                        ' Set the end vertex
                        If oConnLine.GetPoint2dAt(oConnLine.NumberOfVertices - 1) = oConnLine.GetPoint2dAt(oConnLine.NumberOfVertices - 2) Then
                            ' If the last two vertices already coincide, as an earlier pass
                            ' through the helper leaves them, one is dropped first so repeated
                            ' trims do not stack up duplicates. The new last vertex then takes the
                            ' port point.
                            oConnLine.RemoveVertexAt(oConnLine.NumberOfVertices - 1)
                            oConnLine.SetPointAt(oConnLine.NumberOfVertices - 1, tt_PortPoint2d)

                        Else
                            oConnLine.SetPointAt(oConnLine.NumberOfVertices - 1, tt_PortPoint2d)
                        End If

                        ' False makes the helper work on the end side, where it pulls in or adds a
                        ' vertex at tt_PortPoint2d.
                        SpliConnectionEndPoinStartPointInBetween(oConnLine, Position, tt_PortPoint2d, False)

                    Else
                        ' Set the start vertex
                        If oConnLine.GetPoint2dAt(0) = oConnLine.GetPoint2dAt(1) Then
                            ' Same clean-up on the start side: vertices 0 and 1 coinciding means
                            ' an earlier trim already doubled the start.
                            oConnLine.RemoveVertexAt(0)
                            oConnLine.SetPointAt(0, tt_PortPoint2d)
                        Else
                            oConnLine.SetPointAt(0, tt_PortPoint2d)
                        End If

                        SpliConnectionEndPoinStartPointInBetween(oConnLine, Position, tt_PortPoint2d, True)
                    End If

                ElseIf oIntPtrColl.Count = 2 Then

                    Dim oBlockTable As BlockTable
                    Dim oBlockTableRecord As BlockTableRecord

                    oBlockTable = trans.GetObject(acDoc.Database.BlockTableId, OpenMode.ForWrite)

                    oBlockTableRecord = trans.GetObject(oBlockTable(BlockTableRecord.ModelSpace), OpenMode.ForWrite)

                    Dim oIdCOll_newLine As New ObjectIdCollection()
                    oIdCOll_newLine.Add(oConnLine.ObjectId)

                    Dim oIdMap_NewLine As New IdMapping()

                    ' Deep-clones the line into the current space with immediate id translation
                    ' (deferTranslation False), and oIdMap_NewLine maps the original id to the
                    ' clone's id. Both copies start with identical vertices, so each is then
                    ' trimmed to keep a different side of the port.
                    acDoc.Database.DeepCloneObjects(oIdCOll_newLine, acDoc.Database.CurrentSpaceId, oIdMap_NewLine, False)

                    newLine = CType(trans.GetObject(oIdMap_NewLine(oConnLine.ObjectId).Value, OpenMode.ForWrite), Polyline)

                    TempPoint2dTarget = New Point2d(oIntPtrColl(0).X, oIntPtrColl(0).Y)
                    TempPoint2dTarget2 = New Point2d(oIntPtrColl(1).X, oIntPtrColl(1).Y)

                    ' IsDistanceFromValid starts as True and is read from this call on the
                    ' connection's display properties. It picks which of the two trimming schemes
                    ' below runs, and with it which copy keeps the start side of the line.
                    hyDrawConnection.GetDistanceFromDispProp(trans, IsDistanceFromValid, oConnLine)

                    Dim Vtx1 As Integer = 0


                    ' Both schemes treat Vtx1 as the start of the segment that crosses the port.
                    ' One copy keeps vertices 0 to Vtx1 + 1 and the other keeps Vtx1 onward, so
                    ' each holds the crossing segment, whose free end is then moved to the port.
                    Vtx1 = GetConnectionVertextoRemove(oConnLine, TempPoint2dTarget)

                    ' ConnectionPoint1 is closest to closest to the vertex then ConnectionPoint2 then extend line froms
                    If IsDistanceFromValid Then

                        Dim MidPoint As Point2d
                        Dim midPoint2 As Point2d

                        ' both points should removes to draw line 1
                        If newLine.StartPoint.DistanceTo(oIntPtrColl(0)) < newLine.EndPoint.DistanceTo(oIntPtrColl(0)) Then
                            ' Removing from the highest index down keeps the lower indices valid
                            ' during the loop. Afterwards, newLine's vertex 0 is the original
                            ' vertex Vtx1.
                            For i = Vtx1 - 1 To 0 Step -1
                                newLine.RemoveVertexAt(i)
                            Next
                        Else
                            For i = Vtx1 - 1 To 0 Step -1
                                newLine.RemoveVertexAt(i)
                            Next
                        End If

                        ' oConnLine keeps only vertices 0 to Vtx1 + 1, so it now ends with the
                        ' crossing segment.
                        For i = oConnLine.NumberOfVertices - 1 To Vtx1 + 2 Step -1
                            oConnLine.RemoveVertexAt(i)
                        Next

                        ' The far end of the crossing segment, captured before oConnLine is edited
                        ' further.
                        MidPoint = oConnLine.GetPoint2dAt(Vtx1 + 1)

                        ' DistanceFromPoint 
                        If Not TempPoint2dTarget.IsEqualTo(Point2d.Origin) Then
                            ' An intersection exactly at the origin is skipped. That leaves val1
                            ' or val at its previous value (0 on the first pass), so the
                            ' comparison below uses that value for such a point.
                            val1 = DistanceFromPoint(newLine.GetPoint2dAt(0), TempPoint2dTarget)
                        End If

                        If Not TempPoint2dTarget2.IsEqualTo(Point2d.Origin) Then
                            val = DistanceFromPoint(newLine.GetPoint2dAt(0), TempPoint2dTarget2)
                        End If

                        ' newLine starts at the intersection farther from its first vertex, which
                        ' lies on the far side of the port. Example: line (0,0)-(10,0) with Vtx1 =
                        ' 0 and intersections (4,0) and (6,0): val1 = 4 and val = 6, so newLine
                        ' starts at the port point for (6,0).
                        If val1 > val Then
                            Temppt = GetPortPoint(PortRef, TempPoint2dTarget)
                            ' Setting vertex 0 and then inserting the same point at index 0 leaves
                            ' two coincident start vertices, the shape the duplicate checks in
                            ' this class look for.
                            newLine.SetPointAt(0, Temppt)
                            newLine.AddVertexAt(0, Temppt, 0, 0, 0)
                        Else
                            Temppt = GetPortPoint(PortRef, TempPoint2dTarget2)
                            newLine.SetPointAt(0, Temppt)
                            newLine.AddVertexAt(0, Temppt, 0, 0, 0)
                        End If

                        ' DistanceFromPoint
                        If Not TempPoint2dTarget.IsEqualTo(Point2d.Origin) Then
                            val1 = DistanceFromPoint(MidPoint, TempPoint2dTarget)
                        End If
                        If Not TempPoint2dTarget2.IsEqualTo(Point2d.Origin) Then
                            val = DistanceFromPoint(MidPoint, TempPoint2dTarget2)
                        End If

                        ' oConnLine's end goes to the intersection farther from MidPoint, which is
                        ' the one nearer its kept start side. In the example, MidPoint (10,0)
                        ' gives val1 = 6 > val = 4, so oConnLine ends at the port point for (4,0).
                        ' oConnLine then covers (0,0)-(4,0) and newLine covers (6,0)-(10,0).
                        If val1 > val Then
                            ' Set the second point to Line1
                            Temppt = GetPortPoint(PortRef, TempPoint2dTarget)
                            oConnLine.SetPointAt(Vtx1 + 1, Temppt)
                            oConnLine.AddVertexAt(Vtx1 + 1, Temppt, 0, 0, 0)

                        Else
                            ' Set Second point to line2
                            Temppt = GetPortPoint(PortRef, TempPoint2dTarget2)
                            oConnLine.SetPointAt(Vtx1 + 1, Temppt)
                            oConnLine.AddVertexAt(Vtx1 + 1, Temppt, 0, 0, 0)

                        End If
                    Else

                        ' In this scheme the roles swap: oConnLine keeps the part after the port
                        ' and newLine the part before it. Raw intersections are used as vertices,
                        ' not GetPortPoint results. newLine is still untrimmed here, so its vertex
                        ' 0 is the original start.
                        val1 = DistanceFromPoint(newLine.GetPoint2dAt(0), TempPoint2dTarget)
                        val = DistanceFromPoint(newLine.GetPoint2dAt(0), TempPoint2dTarget2)

                        ' oConnLine is cut so it starts at the intersection farther from the
                        ' original start, and that start is then doubled at index 0.
                        If val1 > val Then

                            For i = Vtx1 - 1 To 0 Step -1
                                oConnLine.RemoveVertexAt(i)
                            Next

                            oConnLine.SetPointAt(0, TempPoint2dTarget)
                            oConnLine.AddVertexAt(0, TempPoint2dTarget, 0, 0, 0)
                        Else

                            For i = Vtx1 - 1 To 0 Step -1
                                oConnLine.RemoveVertexAt(i)
                            Next
                            oConnLine.SetPointAt(0, TempPoint2dTarget2)
                            oConnLine.AddVertexAt(0, TempPoint2dTarget2, 0, 0, 0)
                        End If

                        ' newLine keeps vertices 0 to Vtx1 + 1, so it ends with the crossing
                        ' segment.
                        For i = newLine.NumberOfVertices - 1 To Vtx1 + 2 Step -1
                            newLine.RemoveVertexAt(i)
                        Next

                        ' DistanceFromPoint
                        lineRef1 = newLine

                        Dim MidPoint As Point2d

                        ' if its a straight line between the start and end connection
                        MidPoint = lineRef1.GetPoint2dAt(Vtx1 + 1)
                        ' The intersection farther from newLine's last vertex lies on the start
                        ' side of the port, so newLine ends there. With the earlier numbers, last
                        ' vertex (10,0) gives val1 = 6 > val = 4: newLine ends at (4,0) and
                        ' oConnLine starts at (6,0).
                        val1 = DistanceFromPoint(MidPoint, TempPoint2dTarget)
                        val = DistanceFromPoint(MidPoint, TempPoint2dTarget2)
                        ' Extend second line
                        If val1 > val Then
                            ' Set the line vertex to first point
                            newLine.SetPointAt(Vtx1 + 1, TempPoint2dTarget)
                            newLine.AddVertexAt(Vtx1 + 1, TempPoint2dTarget, 0, 0, 0)
                        Else
                            ' Set the line vertex to second point
                            newLine.SetPointAt(Vtx1 + 1, TempPoint2dTarget2)
                            newLine.AddVertexAt(Vtx1 + 1, TempPoint2dTarget2, 0, 0, 0)
                        End If
                    End If


                    ' The clone comes first in the returned collection. Entries are removed below
                    ' for pieces set aside as hanging.
                    IdCollected = New ObjectIdCollection()
                    IdCollected.Add(newLine.ObjectId)
                    IdCollected.Add(oConnLine.ObjectId)

                    ' The clone's handle is fixed once DeepCloneObjects has added it to the
                    ' database, so it can be captured here for the jumping reference update.
                    NewLineHandle = newLine.Handle.Value.ToString()

                    ' Refreshes the clone's connection data after the vertex edits and reads it
                    ' back, so the attachment checks below see the trimmed geometry.
                    ConnectionsManager.UpdateConnectionInfo(newLine, acDoc)
                    Oconn = ConnectionsManager.GetConnection(acDoc, newLine.ObjectId)

                    ' Only one end is handled. The end symbol takes precedence, and the start is
                    ' checked only when the end is not on a symbol. A jumping reference found
                    ' there is rewritten with the GetOldValues fields plus the clone's handle.
                    If Oconn.isEndContsToSymbol Then
                        Dim JumpingRef As Entity = trans.GetObject(Oconn.EndConnectedToSymbolID, OpenMode.ForRead)
                        If oSymbolProperty.IsHyDrawJumpingReference(JumpingRef) Then
                            GetOldValues(JumpingRef)
                            ' If its HyDraw Jumping Ref attach the property
                            AttachXDataToJumpingReference(trans, JumpingRef, ReferenceName, CT, DS, SGP, Alignment, NewLineHandle, btrname)
                        End If
                    ElseIf Oconn.isStartContsToSymbol Then
                        Dim JumpingRef As Entity = trans.GetObject(Oconn.StartConnectedToSymbolID, OpenMode.ForRead)
                        If oSymbolProperty.IsHyDrawJumpingReference(JumpingRef) Then
                            GetOldValues(JumpingRef)
                            ' If its HyDraw Jumping Ref attach the property
                            AttachXDataToJumpingReference(trans, JumpingRef, ReferenceName, CT, DS, SGP, Alignment, NewLineHandle, btrname)
                        End If
                    End If

                    ' The port's id, compared with each piece's start and end port ids to find the
                    ' pieces that touch this port.
                    Dim PortID As ObjectId = GetExtPortID(trans, PortRef)
                    ' Get the Registered Application Table Record  
                    Dim oRegAppTbl As RegAppTable = CType(trans.GetObject(acDoc.Database.RegAppTableId, OpenMode.ForRead), RegAppTable)
                    ' A piece that touches this port and that IsHangingConnection reports as free
                    ' at one end is not returned. It is queued in ErasedConn for the caller.
                    If Oconn.StartConnectedToPortID = PortID Or Oconn.EndConnectedToPortID = PortID Then
                        If IsHangingConnection(Oconn) Then
                            ' If the connection is hanging connection don't draw since it is being split from middle
                            ErasedConn.Add(newLine)
                            If IdCollected.Contains(newLine.ObjectId) Then
                                IdCollected.Remove(newLine.ObjectId)
                            End If
                        End If

                    End If

                    ' Same refresh and hanging check for the original line, after its own edits.
                    ConnectionsManager.UpdateConnectionInfo(oConnLine, acDoc)
                    Oconn = ConnectionsManager.GetConnection(acDoc, oConnLine.ObjectId)

                    If Oconn.StartConnectedToPortID = PortID Or Oconn.EndConnectedToPortID = PortID Then
                        If IsHangingConnection(Oconn) Then
                            ' If the connection is qhanging connection don't draw since it is being split from midle
                            ErasedConn.Add(oConnLine)
                            If IdCollected.Contains(oConnLine.ObjectId) Then
                                IdCollected.Remove(oConnLine.ObjectId)
                            End If
                        End If
                    End If

                End If

                ' The commit covers the vertex edits, the clone and any jumping reference updates
                ' together.
                trans.Commit()

            Catch ex As Exception
                ' Any failure aborts everything done in this transaction and is swallowed;
                ' IdCollected is returned as it stood.
                trans.Abort()
            End Try
        End Using

        ' Nothing when the line met the port at other than two points, including the single-point
        ' trim; otherwise up to two ids.
        Return IdCollected

    End Function

    ''' <summary>
    ''' Function removes the overlapping vertices of the connection
    ''' </summary>
    ''' <param name="Conline"></param>
    ''' <remarks></remarks>
    Public Sub RemoveSelfOverlappingOfConnection(ByVal Conline As Polyline)

        ' Cleans up a line whose ends line up horizontally or vertically but which doubles back
        ' over itself next to an end. At each end it finds the nearest real neighbour, skipping
        ' one coincident duplicate. It swaps the end with that neighbour when the opposite end is
        ' closer to the end itself than to the neighbour. Example: start (0,0), vertex 1 (0,-2),
        ' end (0,5): 5 < 7, so start and vertex 1 swap, giving (0,-2)-(0,0)-(0,5) without the
        ' backtrack. The polyline must be open for write.
        Try
            ' Ends that differ by 0.01 or more in both X and Y leave the line untouched.
            ' Exceptions, such as an out-of-range index on a very short polyline, are swallowed
            ' and keep any swap already made.
            If Math.Abs(Conline.StartPoint.X - Conline.EndPoint.X) < 0.01 Or
                Math.Abs(Conline.StartPoint.Y - Conline.EndPoint.Y) < 0.01 Then
                Dim IntShrtPt As Integer = 1
                Dim IntLngPt As Integer = Conline.NumberOfVertices - 2
                Dim ShortPoint As Point2d
                Dim LongPoint As Point2d

                ' if the secon point is same as start point then short point will be at second position else first position
                If Conline.GetPoint2dAt(0) = Conline.GetPoint2dAt(1) Then
                    ' Vertices 0 and 1 coinciding is the doubled start the split methods leave, so
                    ' the real neighbour is vertex 2.
                    IntShrtPt = 2
                End If

                ' there is vertex addedat the end which is overlapping, check for secnd but last 
                If Conline.GetPoint2dAt(Conline.NumberOfVertices - 1) = Conline.GetPoint2dAt(Conline.NumberOfVertices - 2) Then
                    ' Likewise, a doubled end makes the third-from-last vertex the real neighbour.
                    IntLngPt = Conline.NumberOfVertices - 3
                End If

                ' interchage the point.
                If Math.Abs(Conline.EndPoint.DistanceTo(Conline.StartPoint)) < Math.Abs(Conline.EndPoint.DistanceTo(Conline.GetPoint3dAt(IntShrtPt))) Then

                    ' The start swap happens first, so the end check below measures from the
                    ' possibly moved start.
                    Dim Temp_Pt2d As Point2d = Conline.GetPoint2dAt(0)
                    Dim Temp_Pt3d As Point2d = Conline.GetPoint2dAt(IntShrtPt)
                    Conline.SetPointAt(0, Temp_Pt3d)
                    Conline.SetPointAt(IntShrtPt, Temp_Pt2d)
                End If

                ' Interchange the point
                If Math.Abs(Conline.StartPoint.DistanceTo(Conline.EndPoint)) < Math.Abs(Conline.StartPoint.DistanceTo(Conline.GetPoint3dAt(IntLngPt))) Then
                    ' Example: start (0,0), second-to-last vertex (0,12), end (0,10): 10 < 12, so
                    ' the two swap and the line ends at (0,12) instead of turning back to (0,10).
                    Dim Temp_Pt2d As Point2d = Conline.GetPoint2dAt(Conline.NumberOfVertices - 1)
                    Dim Temp_Pt3d As Point2d = Conline.GetPoint2dAt(IntLngPt)
                    Conline.SetPointAt(Conline.NumberOfVertices - 1, Temp_Pt3d)
                    Conline.SetPointAt(IntLngPt, Temp_Pt2d)
                End If

            End If


        Catch ex As System.Exception

        End Try

    End Sub

    ''' <summary>
    ''' Function checks for which line to be selected among the top, left, ight, bottom envelope line
    ''' </summary>
    ''' <param name="CurrentEnvelopeLine"></param>
    ''' <param name="oPt1"></param>
    ''' <param name="oPt2"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function SelectConnLine(ByVal CurrentEnvelopeLine As String, ByVal oPt1 As Point2d, ByVal oPt2 As Point2d) As Point2d

        ' Returns whichever of the two points lies toward the side opposite CurrentEnvelopeLine:
        ' the lower Y for "TOP", the higher Y for "BOTTOM", the lower X for "RIGHT", the higher X
        ' for "LEFT". Names are matched exactly and case-sensitively. Any other value falls
        ' through and returns the default Point2d, (0,0). Example: "TOP" with (2,5) and (2,3)
        ' returns (2,3).
        If CurrentEnvelopeLine.Equals("TOP") Then
            ' On equal Y, "TOP" returns oPt1 and "BOTTOM" returns oPt2; equal X splits the same
            ' way under "RIGHT" and "LEFT".
            If oPt1.Y > oPt2.Y Then
                Return oPt2
            Else
                Return oPt1
            End If
        ElseIf CurrentEnvelopeLine.Equals("BOTTOM") Then
            If oPt1.Y > oPt2.Y Then
                Return oPt1
            Else
                Return oPt2
            End If

        ElseIf CurrentEnvelopeLine.Equals("RIGHT") Then
            If oPt1.X > oPt2.X Then
                Return oPt2
            Else
                Return oPt1
            End If

        ElseIf CurrentEnvelopeLine.Equals("LEFT") Then
            If oPt1.X > oPt2.X Then
                Return oPt1
            Else
                Return oPt2
            End If

        End If

    End Function

    ''' <summary>
    ''' Funciton splits the envelope at port
    ''' </summary>
    ''' <param name="hyDrawConnection"></param>
    ''' <param name="PortRef"></param>
    ''' <param name="oConnLine"></param>
    ''' <param name="ISCrossingLineVertical"></param>
    ''' <param name="DrawingSettings"></param>
    ''' <param name="ConnDisplayName"></param>
    ''' <param name="InternalName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function SplitEnvelopeAtPort_My(ByVal hyDrawConnection As HyDrawCAD_Connections.ConnectionProperties, ByVal PortRef As BlockReference, ByVal oConnLine As Polyline, _
                                ByVal ISCrossingLineVertical As Boolean, ByVal DrawingSettings As HyDrawCAD2024_Utility.Settings, _
                                ByVal ConnDisplayName As String, ByVal InternalName As String) As ObjectIdCollection

        ' Runs the same two-point geometry as SplitEnvelopeAtPort but keeps its records
        ' differently. It does not refresh the port symbol first, and the one-point case always
        ' doubles the moved end without checking direction or existing duplicates. It reads
        ' attachments through a Connections collection and returns only the clone's id. Hanging
        ' pieces are erased at once instead of being queued in ErasedConn.
        Dim pPort As IntPtr = New IntPtr()
        Dim pCrossingLine As IntPtr = New IntPtr()
        Dim oIntPtrColl As Point3dCollection = New Point3dCollection()
        Dim TempPoint2dTarget As Point2d
        Dim TempPoint2dTarget2 As Point2d
        Dim newLine As Autodesk.AutoCAD.DatabaseServices.Polyline
        Dim IdCollected As ObjectIdCollection = Nothing
        Dim oIntersectionPointArray As Point3d()

        Dim IsDistanceFromValid As Boolean = True

        ' Call function to locate the intersection pint between Port and crossing line
        Using trans As Transaction = acDoc.Database.TransactionManager.StartTransaction()
            Try
                Dim Temppt As Point2d
                Dim lineRef1 As Autodesk.AutoCAD.DatabaseServices.Polyline = Nothing

                Dim val1 As Double
                Dim val As Double

                Dim tt_PortPoint2d As Point2d

                oConnLine.UpgradeOpen()

                ' Intersection counts other than 1 or 2 leave the line unchanged and return
                ' Nothing.
                GetPortConnectionIntersectionPt(oConnLine, oIntPtrColl, PortRef)

                'Get the Intersection Points in 2d    
                If oIntPtrColl.Count = 1 Then

                    TempPoint2dTarget = New Point2d(oIntPtrColl(0).X, oIntPtrColl(0).Y)

                    tt_PortPoint2d = GetPortPoint(PortRef, TempPoint2dTarget)

                    ' Example: start (0,0), end (10,0), intersection (8,0). The end is nearer, so
                    ' the last vertex becomes the port point and the same point is inserted before
                    ' it, leaving two coincident end vertices.
                    If oConnLine.StartPoint.DistanceTo(oIntPtrColl(0)) > oConnLine.EndPoint.DistanceTo(oIntPtrColl(0)) Then

                        oConnLine.SetPointAt(oConnLine.NumberOfVertices - 1, tt_PortPoint2d)
                        oConnLine.AddVertexAt(oConnLine.NumberOfVertices - 1, tt_PortPoint2d, 0, 0, 0)

                    Else
                        ' Set the start vertex
                        oConnLine.SetPointAt(0, tt_PortPoint2d)
                        oConnLine.AddVertexAt(0, tt_PortPoint2d, 0, 0, 0)


                    End If
                ElseIf oIntPtrColl.Count = 2 Then

                    ' create new line 

                    ' get the model space reference
                    Dim oBlockTable As BlockTable
                    Dim oBlockTableRecord As BlockTableRecord

                    oBlockTable = trans.GetObject(acDoc.Database.BlockTableId, OpenMode.ForWrite)

                    oBlockTableRecord = trans.GetObject(oBlockTable(BlockTableRecord.ModelSpace), OpenMode.ForWrite)

                    Dim oIdCOll_newLine As New ObjectIdCollection()
                    oIdCOll_newLine.Add(oConnLine.ObjectId)

                    Dim oIdMap_NewLine As New IdMapping()

                    ' The clone goes into the current space, and its id is looked up through
                    ' oIdMap_NewLine.
                    acDoc.Database.DeepCloneObjects(oIdCOll_newLine, acDoc.Database.CurrentSpaceId, oIdMap_NewLine, False)

                    newLine = CType(trans.GetObject(oIdMap_NewLine(oConnLine.ObjectId).Value, OpenMode.ForWrite), Autodesk.AutoCAD.DatabaseServices.Polyline)

                    ' function to get the first and second line.

                    TempPoint2dTarget = New Point2d(oIntPtrColl(0).X, oIntPtrColl(0).Y)
                    TempPoint2dTarget2 = New Point2d(oIntPtrColl(1).X, oIntPtrColl(1).Y)

                    ' The flag picks between the same two trimming schemes as in
                    ' SplitEnvelopeAtPort, with identical vertex handling.
                    hyDrawConnection.GetDistanceFromDispProp(trans, IsDistanceFromValid, oConnLine)

                    Dim Vtx1 As Integer = 0


                    ' Vtx1 again marks the start of the crossing segment: one copy keeps vertices
                    ' up to Vtx1 + 1 and the other keeps Vtx1 onward.
                    Vtx1 = GetConnectionVertextoRemove(oConnLine, TempPoint2dTarget)


                    ' ConnectionPoint1 is closest to closest to the vertex then ConnectionPoint2 then extend line froms
                    If IsDistanceFromValid Then

                        Dim MidPoint As Point2d
                        Dim midPoint2 As Point2d

                        ' both points should removes to draw line 1
                        If newLine.StartPoint.DistanceTo(oIntPtrColl(0)) < newLine.EndPoint.DistanceTo(oIntPtrColl(0)) Then
                            For i = Vtx1 - 1 To 0 Step -1
                                newLine.RemoveVertexAt(i)
                            Next
                        Else
                            For i = Vtx1 - 1 To 0 Step -1
                                newLine.RemoveVertexAt(i)
                            Next
                        End If

                        ' Removing downward keeps lower indices stable, and oConnLine ends with
                        ' the crossing segment afterwards.
                        For i = oConnLine.NumberOfVertices - 1 To Vtx1 + 2 Step -1
                            oConnLine.RemoveVertexAt(i)
                        Next

                        MidPoint = oConnLine.GetPoint2dAt(Vtx1 + 1)

                        ' DistanceFromPoint 
                        If Not TempPoint2dTarget.IsEqualTo(Point2d.Origin) Then
                            val1 = DistanceFromPoint(newLine.GetPoint2dAt(0), TempPoint2dTarget)
                        End If

                        If Not TempPoint2dTarget2.IsEqualTo(Point2d.Origin) Then
                            val = DistanceFromPoint(newLine.GetPoint2dAt(0), TempPoint2dTarget2)
                        End If

                        ' The intersection farther from newLine's first vertex becomes its start,
                        ' which is then doubled at index 0.
                        If val1 > val Then
                            Temppt = GetPortPoint(PortRef, TempPoint2dTarget)
                            newLine.SetPointAt(0, Temppt)
                            newLine.AddVertexAt(0, Temppt, 0, 0, 0)
                        Else
                            Temppt = GetPortPoint(PortRef, TempPoint2dTarget2)
                            newLine.SetPointAt(0, Temppt)
                            newLine.AddVertexAt(0, Temppt, 0, 0, 0)
                        End If

                        ' DistanceFromPoint
                        If Not TempPoint2dTarget.IsEqualTo(Point2d.Origin) Then
                            val1 = DistanceFromPoint(MidPoint, TempPoint2dTarget)
                        End If
                        If Not TempPoint2dTarget2.IsEqualTo(Point2d.Origin) Then
                            val = DistanceFromPoint(MidPoint, TempPoint2dTarget2)
                        End If

                        ' oConnLine ends at the intersection farther from its last vertex, which
                        ' is the one on its own side of the port.
                        If val1 > val Then
                            ' Set the second point to Line1
                            Temppt = GetPortPoint(PortRef, TempPoint2dTarget)
                            oConnLine.SetPointAt(Vtx1 + 1, Temppt)
                            oConnLine.AddVertexAt(Vtx1 + 1, Temppt, 0, 0, 0)

                        Else
                            ' Set Second point to line2
                            Temppt = GetPortPoint(PortRef, TempPoint2dTarget2)
                            oConnLine.SetPointAt(Vtx1 + 1, Temppt)
                            oConnLine.AddVertexAt(Vtx1 + 1, Temppt, 0, 0, 0)

                        End If
                    Else

                        ' In the swapped scheme, with raw intersection points, oConnLine becomes
                        ' the piece after the port and newLine the piece before it.
                        val1 = DistanceFromPoint(newLine.GetPoint2dAt(0), TempPoint2dTarget)
                        val = DistanceFromPoint(newLine.GetPoint2dAt(0), TempPoint2dTarget2)

                        If val1 > val Then

                            For i = Vtx1 - 1 To 0 Step -1
                                oConnLine.RemoveVertexAt(i)
                            Next

                            oConnLine.SetPointAt(0, TempPoint2dTarget)
                            oConnLine.AddVertexAt(0, TempPoint2dTarget, 0, 0, 0)
                        Else

                            For i = Vtx1 - 1 To 0 Step -1
                                oConnLine.RemoveVertexAt(i)
                            Next
                            oConnLine.SetPointAt(0, TempPoint2dTarget2)
                            oConnLine.AddVertexAt(0, TempPoint2dTarget2, 0, 0, 0)
                        End If

                        For i = newLine.NumberOfVertices - 1 To Vtx1 + 2 Step -1
                            newLine.RemoveVertexAt(i)
                        Next

                        ' DistanceFromPoint
                        Dim MidPoint As Point2d

                        lineRef1 = newLine

                        ' if its a straight line between the start and end connection
                        MidPoint = lineRef1.GetPoint2dAt(Vtx1 + 1)
                        val1 = DistanceFromPoint(MidPoint, TempPoint2dTarget)
                        val = DistanceFromPoint(MidPoint, TempPoint2dTarget2)
                        ' Extend second line
                        If val1 > val Then
                            ' Set the line vertex to first point
                            newLine.SetPointAt(Vtx1 + 1, TempPoint2dTarget)
                            newLine.AddVertexAt(Vtx1 + 1, TempPoint2dTarget, 0, 0, 0)
                        Else
                            ' Set the line vertex to second point
                            newLine.SetPointAt(Vtx1 + 1, TempPoint2dTarget2)
                            newLine.AddVertexAt(Vtx1 + 1, TempPoint2dTarget2, 0, 0, 0)
                        End If
                    End If


                    ' Only the clone's id is returned here; the original line is not included.
                    IdCollected = New ObjectIdCollection()
                    IdCollected.Add(newLine.ObjectId)

                    NewLineHandle = newLine.Handle.Value.ToString()

                    ' Builds a Connections collection and reads it after the edits in this
                    ' transaction. It is then indexed by ObjectId for each piece.
                    Dim AllCons As Connections
                    AllCons = New Connections(acDoc)
                    AllCons.ReadConnections()

                    Dim ConnInfo As Connection = AllCons(newLine.ObjectId)

                    ' As in SplitEnvelopeAtPort, the end symbol takes precedence over the start
                    ' symbol, and a jumping reference there is rewritten with the clone's handle.
                    If ConnInfo.isEndContsToSymbol Then
                        Dim JumpingRef As Entity = trans.GetObject(ConnInfo.EndConnectedToSymbolID, OpenMode.ForRead)
                        If oSymbolProperty.IsHyDrawJumpingReference(JumpingRef) Then
                            GetOldValues(JumpingRef)
                            ' If its HyDraw Jumping Ref attach the property
                            AttachXDataToJumpingReference(trans, JumpingRef, ReferenceName, CT, DS, SGP, Alignment, NewLineHandle, btrname)
                        End If
                    ElseIf ConnInfo.isStartContsToSymbol Then
                        Dim JumpingRef As Entity = trans.GetObject(ConnInfo.StartConnectedToSymbolID, OpenMode.ForRead)
                        If oSymbolProperty.IsHyDrawJumpingReference(JumpingRef) Then
                            GetOldValues(JumpingRef)
                            ' If its HyDraw Jumping Ref attach the property
                            AttachXDataToJumpingReference(trans, JumpingRef, ReferenceName, CT, DS, SGP, Alignment, NewLineHandle, btrname)
                        End If
                    End If

                    Dim PortID As ObjectId = GetExtPortID(trans, PortRef)
                    ' A hanging piece that touches this port is erased within the transaction, so
                    ' the erase is undone if the transaction aborts.
                    If ConnInfo.StartConnectedToPortID = PortID Or ConnInfo.EndConnectedToPortID = PortID Then
                        If IsHangingConnection(ConnInfo) Then
                            ' If the connection is hanging connection don't draw since it is being split from middle
                            newLine.Erase()
                        End If

                    End If

                    ' The original line's entry comes from the same collection read earlier.
                    ConnInfo = AllCons(oConnLine.ObjectId)

                    If ConnInfo.StartConnectedToPortID = PortID Or ConnInfo.EndConnectedToPortID = PortID Then
                        If IsHangingConnection(ConnInfo) Then
                            ' If the connection is hanging connection don't draw since it is being split from middle
                            oConnLine.Erase()
                        End If
                    End If

                End If

                trans.Commit()

            Catch ex As Exception
                ' Any exception aborts the transaction, undoing the edits, clone and erasures, and
                ' is swallowed.
                trans.Abort()
            End Try
        End Using

        Return IdCollected

    End Function

    ''' <summary>
    ''' Funtion to check if the connection is hanging
    ''' </summary>
    ''' <param name="oConn"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function IsHangingConnection(ByVal oConn As Connection) As Boolean

        ' True when at least one end is attached to neither a symbol nor another connection; the
        ' five branches cover exactly those combinations. Example: start on a symbol and end on a
        ' connection returns False, while start on a connection with a free end returns True
        ' through the fourth branch. A piece with both ends free is hanging too.
        If oConn.isStartContsToSymbol And Not oConn.isEndContsToSymbol And Not oConn.isEndContsToConnection Then
            Return True
        ElseIf Not oConn.isStartContsToSymbol And oConn.isEndContsToSymbol And Not oConn.isStartContsToConnection Then
            Return True
        ElseIf Not oConn.isStartContsToSymbol And Not oConn.isEndContsToSymbol And Not oConn.isStartContsToConnection And Not oConn.isEndContsToConnection Then
            Return True
        ElseIf oConn.isStartContsToConnection And Not oConn.isEndContsToConnection And Not oConn.isEndContsToSymbol Then
            Return True
        ElseIf Not oConn.isStartContsToConnection And oConn.isEndContsToConnection And Not oConn.isStartContsToSymbol Then
            Return True
        Else
            ' Reached only when each end is attached to a symbol, a connection or both.
            Return False

        End If

    End Function


#End Region '  " Private Functions "

End Class
End Namespace

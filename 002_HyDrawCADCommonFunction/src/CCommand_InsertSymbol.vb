Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Namespace Global.HyDrawCAD_CommonFunction

Partial Public Class CCommand

#Region "插入符號-設定端子信息屬性位置"

    ''' <summary>
    ''' Moves a terminal label (Attrib) to one of four corners around PortInsPoint, chosen from the
    ''' directions in which the lines of LineObjCol leave the point. Each line is classed as V@U or
    ''' V@D (vertical, running up or down from the point) or as H@R or H@L (running right or left).
    ''' A vertical and a horizontal line together name the corner, and a single line picks a
    ''' default. A lone line with no end on the point hands the choice to the CheckPortPosAtMiddle
    ''' helpers. Passing AllLineCol selects the block-reference helper, which also needs BlkRef.
    ''' </summary>
    Private Sub PortPosExplodedSymbol(LineObjCol As ObjectIdCollection, PortInsPoint As Point3d, Attrib As AttributeReference, acTrans As Transaction, IsOpenInEdit As Boolean, Optional AllLineCol As ObjectIdCollection = Nothing, Optional BlkRef As BlockReference = Nothing)
        ' Maps each examined line to its direction string, which is empty when neither end lies on
        ' the point within 0.01. Adding the same ObjectId twice throws.
        Dim IDLnPos As New Dictionary(Of ObjectId, String)
        ' Direction strings only of lines with an end on the point; the corner choice below reads
        ' this list, not IDLnPos.
        Dim LnPosDirCol As New List(Of String)
        ' At most one of these four flags ends up True. If none does, the label is not moved.
        Dim TopLeft As Boolean = False '左上
        Dim TopRight As Boolean = False '右上
        Dim BtmLeft As Boolean = False '左下        
        Dim BtmRight As Boolean = False '右下   

        For Each ObjIDLn As ObjectId In LineObjCol
            Dim GetLine As Line = acTrans.GetObject(ObjIDLn, OpenMode.ForRead)
            ' Lines whose end X values differ by less than 0.01 count as vertical. A zero-length
            ' line therefore lands here too, and is classed V@D when its start lies on the point.
            If Math.Abs(GetLine.StartPoint.X - GetLine.EndPoint.X) < 0.01 Then '端點x相同 垂直線
                If GetLine.StartPoint.Y - PortInsPoint.Y < 0.01 Or GetLine.EndPoint.Y - PortInsPoint.Y < 0.01 Then
                    Dim LnPosDirStr As String = String.Empty

                    ' Start on the point: the line runs up when its end is higher. For example,
                    ' with the port at Y=5, start (3,5) and end (3,12) give V@U.
                    If Math.Abs(GetLine.StartPoint.Y - PortInsPoint.Y) < 0.01 Then
                        If GetLine.EndPoint.Y > GetLine.StartPoint.Y Then
                            LnPosDirStr = "V@U"
                        Else
                            LnPosDirStr = "V@D"
                        End If
                        LnPosDirCol.Add(LnPosDirStr)
                    ElseIf Math.Abs(GetLine.EndPoint.Y - PortInsPoint.Y) < 0.01 Then
                        If GetLine.EndPoint.Y > GetLine.StartPoint.Y Then
                            LnPosDirStr = "V@D"
                        Else
                            LnPosDirStr = "V@U"
                        End If
                        LnPosDirCol.Add(LnPosDirStr)
                    End If
                    IDLnPos.Add(ObjIDLn, LnPosDirStr)
                End If
            Else
                ' Any line that is not vertical is handled as horizontal and compared on X only,
                ' so a sloping line is classed by whichever end shares the point's X.
                If GetLine.StartPoint.X - PortInsPoint.X < 0.01 Or GetLine.EndPoint.X - PortInsPoint.X < 0.01 Then
                    Dim LnPosDirStr As String = String.Empty

                    ' Start on the point: an end further right gives H@R. For example, port X=0
                    ' with start (0,4) and end (6,4).
                    If Math.Abs(GetLine.StartPoint.X - PortInsPoint.X) < 0.01 Then
                        If GetLine.EndPoint.X > GetLine.StartPoint.X Then
                            LnPosDirStr = "H@R"
                        Else
                            LnPosDirStr = "H@L"
                        End If
                        LnPosDirCol.Add(LnPosDirStr)
                    ElseIf Math.Abs(GetLine.EndPoint.X - PortInsPoint.X) < 0.01 Then
                        If GetLine.EndPoint.X > GetLine.StartPoint.X Then
                            LnPosDirStr = "H@L"
                        Else
                            LnPosDirStr = "H@R"
                        End If
                        LnPosDirCol.Add(LnPosDirStr)
                    End If
                    IDLnPos.Add(ObjIDLn, LnPosDirStr)
                End If
            End If
        Next

        '兩條線 長度都等於0
        '一條線或是兩條線如果都是 V@L, V@R, H@L, H@R 不必處理
        '兩條線如果有 V@L,H@L 則左對齊在下方
        '兩條線如果有 V@L,H@R 則右對齊在下方
        '兩條線如果有 V@R,H@L 則左對齊在上方
        '兩條線如果有 V@R,H@R 則右對齊在上方

        If LineObjCol.Count = 2 And LnPosDirCol.Count = 0 Then
            BtmLeft = True
        ElseIf LineObjCol.Count = 1 And LnPosDirCol.Count = 0 Then '一條線
            Dim ObjIDLn As ObjectId = LineObjCol(0)
            Dim LineToUpward As Boolean = False
            Dim LineToLeft As Boolean = False

            ' With AllLineCol, neighbours are taken from that collection and tested for
            ' intersection after BlkRef.BlockTransform is applied; that helper also removes
            ' ObjIDLn from AllLineCol. Without it, neighbours come from a crossing selection
            ' around the line's ends.
            If AllLineCol IsNot Nothing Then
                If CheckPortPosAtMiddleBlkRef(acTrans, ObjIDLn, AllLineCol, BlkRef, LineToUpward, LineToLeft) Then
                    If LineToUpward = True Then
                        BtmLeft = True
                    Else
                        TopLeft = True
                    End If
                Else
                    If LineToLeft Then
                        BtmLeft = True
                    Else
                        BtmRight = True
                    End If
                End If
            Else
                If CheckPortPosAtMiddleExploded(acTrans, ObjIDLn, LineToUpward, LineToLeft) Then
                    If LineToUpward = True Then
                        BtmLeft = True
                    Else
                        TopLeft = True
                    End If
                Else
                    If LineToLeft Then
                        BtmLeft = True
                    Else
                        BtmRight = True
                    End If
                End If
            End If
        Else
            ' Because of the If order, V@U wins over V@D when both appear with a horizontal line.
            ' Lists with no vertical-and-horizontal pair and more than one entry, such as H@L with
            ' H@R, set no flag.
            If LnPosDirCol.Contains("V@U") And LnPosDirCol.Contains("H@L") Then
                BtmLeft = True
            ElseIf LnPosDirCol.Contains("V@U") And LnPosDirCol.Contains("H@R") Then
                BtmRight = True
            ElseIf LnPosDirCol.Contains("V@D") And LnPosDirCol.Contains("H@L") Then
                TopLeft = True
            ElseIf LnPosDirCol.Contains("V@D") And LnPosDirCol.Contains("H@R") Then
                TopRight = True
            ElseIf LnPosDirCol.Count = 1 And LnPosDirCol.Contains("V@U") Then '一條線
                BtmLeft = True
            ElseIf LnPosDirCol.Count = 1 And LnPosDirCol.Contains("V@D") Then '一條線
                TopLeft = True
            ElseIf LnPosDirCol.Count = 1 And LnPosDirCol.Contains("H@R") Then '一條線
                BtmRight = True
            ElseIf LnPosDirCol.Count = 1 And LnPosDirCol.Contains("H@L") Then '一條線
                BtmLeft = True
            End If
        End If

        If Attrib IsNot Nothing Then
            ' Any exception during placement is swallowed, and the attribute keeps whatever state
            ' it had reached.
            Try
                ' Recomputes the attribute's geometry from its current alignment, so
                ' GeometricExtents below gives the text's present size and place.
                Attrib.AdjustAlignment(acDoc.Database)

                Dim GetExt As Extents3d = Attrib.GeometricExtents
                ' Gap between the point and the label. Inch drawings use 0.0295, which is 0.75
                ' divided by about 25.4.
                Dim PosPortOffset As Double = 0.75
                If ObjsettingsUtility Is Nothing Then ObjsettingsUtility = HyDrawCAD2024_Utility.CUtility.ReadData(acDoc)
                With ObjsettingsUtility
                    If .DrawingUnit = HyDrawCAD2024_Utility.Settings.EnumUnitType.Inch Then
                        PosPortOffset = 0.0295
                    End If
                End With
                ' When BlkRef is given and the symbol is not open for in-place editing, the point
                ' is brought into the block's own coordinates by the inverse BlockTransform. The
                ' gap is then set back to 0.75 whatever the drawing unit.
                If BlkRef IsNot Nothing And IsOpenInEdit = False Then '在塊外編輯元件
                    PortInsPoint = PortInsPoint.TransformBy(BlkRef.BlockTransform.Inverse)
                    PosPortOffset = 0.75
                End If

                ' The text width is divided by CharCount, so w/CharCount is roughly one
                ' character's width in the TopRight and BtmLeft cases.
                Dim ReplaceStr As String = Attrib.TextString
                Dim CharCount As Integer = ReplaceStr.Count

                ' Each branch below replaces this value; with no flag set, NewPos is never
                ' applied.
                Dim NewPos As New Point3d(PortInsPoint.X + PosPortOffset, PortInsPoint.Y + PosPortOffset, 0.0)

                ' Each branch moves the alignment point by the vector that carries one corner of
                ' the text extents onto NewPos, so the whole text box shifts rigidly; w and h are
                ' the extents' width and height. BtmRight example: port (10,20), gap 0.75, w=3 and
                ' h=1.5 give NewPos (13.75,22.25). The max corner lands there, so the text spans X
                ' 10.75–13.75 and Y 20.75–22.25, above and to the right of the point.
                If BtmRight Then
                    NewPos = New Point3d(PortInsPoint.X + PosPortOffset + (GetExt.MaxPoint.X - GetExt.MinPoint.X), PortInsPoint.Y + PosPortOffset + (GetExt.MaxPoint.Y - GetExt.MinPoint.Y), 0.0)
                    Attrib.AlignmentPoint = Attrib.AlignmentPoint.TransformBy(Matrix3d.Displacement(GetExt.MaxPoint.GetVectorTo(NewPos)))
                ElseIf TopRight Then
                    NewPos = New Point3d(PortInsPoint.X - PosPortOffset + (GetExt.MaxPoint.X - GetExt.MinPoint.X) / CharCount, PortInsPoint.Y - PosPortOffset - (GetExt.MaxPoint.Y - GetExt.MinPoint.Y), 0.0)
                    Attrib.AlignmentPoint = Attrib.AlignmentPoint.TransformBy(Matrix3d.Displacement(GetExt.MinPoint.GetVectorTo(NewPos)))
                ElseIf TopLeft Then
                    NewPos = New Point3d(PortInsPoint.X - PosPortOffset - (GetExt.MaxPoint.X - GetExt.MinPoint.X), PortInsPoint.Y - PosPortOffset - (GetExt.MaxPoint.Y - GetExt.MinPoint.Y), 0.0)
                    Attrib.AlignmentPoint = Attrib.AlignmentPoint.TransformBy(Matrix3d.Displacement(GetExt.MinPoint.GetVectorTo(NewPos)))
                ElseIf BtmLeft Then
                    NewPos = New Point3d(PortInsPoint.X + PosPortOffset - (GetExt.MaxPoint.X - GetExt.MinPoint.X) / CharCount, PortInsPoint.Y + PosPortOffset + (GetExt.MaxPoint.Y - GetExt.MinPoint.Y), 0.0)
                    Attrib.AlignmentPoint = Attrib.AlignmentPoint.TransformBy(Matrix3d.Displacement(GetExt.MaxPoint.GetVectorTo(NewPos)))
                End If
            Catch ex As Exception

            End Try
        End If
    End Sub

    ''' <summary>
    ''' Finds lines meeting the given line at one of its ends and reports their direction.
    ''' Neighbours come from a box selection around the start point, or around the end point when
    ''' nothing is found at the start, with the line itself removed. Every neighbouring Line
    ''' overwrites the result and a ByRef flag, so the last one in selection order decides. It
    ''' returns True with LineUpward set when that neighbour is vertical, and False with LineLeft
    ''' set when it is not. With no neighbour it returns False and leaves both flags unchanged.
    ''' </summary>
    Private Function CheckPortPosAtMiddleExploded(acTrans As Transaction, ObjIDLn As ObjectId, ByRef LineUpward As Boolean, ByRef LineLeft As Boolean) As Boolean
        Dim IsEqualZero As Boolean = False
        Dim ObjLn As Line = acTrans.GetObject(ObjIDLn, OpenMode.ForRead)
        Dim SideLnCol As New ObjectIdCollection
        Dim IsLn1 As Boolean = True
        ' The selection holds every entity crossing the box, not only lines; the loop skips
        ' anything that is not a Line.
        SideLnCol = SelectPolygonCrossing(ObjLn.StartPoint)
        If SideLnCol.Count = 0 Then
            SideLnCol = SelectPolygonCrossing(ObjLn.EndPoint)
            IsLn1 = False
        End If
        If SideLnCol.Contains(ObjIDLn) Then SideLnCol.Remove(ObjIDLn)
        If SideLnCol.Count = 0 Then
            Exit Function
        Else
            For Each ObjIDSideLn As ObjectId In SideLnCol
                Dim ObjSideEnt As Entity = acTrans.GetObject(ObjIDSideLn, OpenMode.ForRead)
                If TypeOf ObjSideEnt Is Line Then
                    Dim ObjSideLn As Line = ObjSideEnt
                    If Math.Abs(ObjSideLn.StartPoint.X - ObjSideLn.EndPoint.X) < 0.01 Then '端點x相同 垂直線
                        IsEqualZero = True
                        ' A neighbour starting at ObjLn's start Y runs away from it, so a higher
                        ' end means upward. Otherwise the reading is reversed.
                        If Math.Abs(ObjSideLn.StartPoint.Y - ObjLn.StartPoint.Y) < 0.01 Then
                            If ObjSideLn.EndPoint.Y > ObjSideLn.StartPoint.Y Then
                                LineUpward = True
                            Else
                                LineUpward = False
                            End If
                        Else
                            If ObjSideLn.EndPoint.Y > ObjSideLn.StartPoint.Y Then
                                LineUpward = False
                            Else
                                LineUpward = True
                            End If
                        End If
                    Else
                        IsEqualZero = False
                        ' The same test on X for a non-vertical neighbour: one starting at ObjLn's
                        ' start X and running right sets LineLeft to False.
                        If Math.Abs(ObjSideLn.StartPoint.X - ObjLn.StartPoint.X) < 0.01 Then
                            If ObjSideLn.EndPoint.X > ObjSideLn.StartPoint.X Then
                                LineLeft = False
                            Else
                                LineLeft = True
                            End If
                        Else
                            If ObjSideLn.EndPoint.X > ObjSideLn.StartPoint.X Then
                                LineLeft = True
                            Else
                                LineLeft = False
                            End If
                        End If
                    End If
                End If
            Next
        End If

        Return IsEqualZero
    End Function

    ''' <summary>
    ''' Block-reference variant: scans objidCol for a Line that, after BlockTransform, actually
    ''' touches ObjLn (ExtendNone, so extensions do not count). It reads the Line's direction from
    ''' which of its ends meets ObjLn's start. The first neighbour with a matching end stops the
    ''' loop. A touching neighbour with no matching end still sets the return value until a later
    ''' one replaces it. Returns False when the collection is empty or nothing touches.
    ''' </summary>
    Private Function CheckPortPosAtMiddleBlkRef(acTrans As Transaction, ObjLn As ObjectId, objidCol As ObjectIdCollection, BlkRef As BlockReference, ByRef LineUpward As Boolean, ByRef LineLeft As Boolean) As Boolean
        ' Zero graphics-system markers for IntersectWith, so whole entities are intersected.
        Dim gtp As New IntPtr
        Dim ltp As New IntPtr
        Dim checkIntersectionLn As Boolean = False
        Dim ObjectLn As Line = acTrans.GetObject(ObjLn, OpenMode.ForRead)
        ' Removes ObjLn from the caller's own collection, so AllLineCol no longer holds it after
        ' the call.
        If objidCol.Contains(ObjLn) Then objidCol.Remove(ObjLn)
        If objidCol.Count = 0 Then
            Exit Function
        End If
        For Each ObjIDSideLn As ObjectId In objidCol
            Dim ObjSideEnt As Entity = acTrans.GetObject(ObjIDSideLn, OpenMode.ForWrite)
            If TypeOf ObjSideEnt Is Line Then
                Dim ObjSideLn As Line = ObjSideEnt
                ' The side line is moved by BlockTransform before the test. Exactly one inverse
                ' transform follows on every path, either before Exit For or at the end of the
                ' iteration.
                ObjSideLn.TransformBy(BlkRef.BlockTransform)
                Dim interPts As New Point3dCollection
                ObjSideLn.IntersectWith(ObjectLn, Intersect.ExtendNone, interPts, gtp, ltp)
                If interPts.Count > 0 Then
                    ' Vertical neighbour: the return value becomes True. Whether its start or its
                    ' end sits at ObjectLn's start Y decides whether it runs up or down.
                    If Math.Abs(ObjSideLn.StartPoint.X - ObjSideLn.EndPoint.X) < 0.01 Then '端點x相同 垂直線
                        checkIntersectionLn = True
                        If Math.Abs(ObjSideLn.StartPoint.Y - ObjectLn.StartPoint.Y) < 0.01 Then
                            If ObjSideLn.EndPoint.Y > ObjSideLn.StartPoint.Y Then
                                LineUpward = True
                                ObjSideLn.TransformBy(BlkRef.BlockTransform.Inverse)
                                Exit For
                            Else
                                LineUpward = False
                                ObjSideLn.TransformBy(BlkRef.BlockTransform.Inverse)
                                Exit For
                            End If
                        ElseIf Math.Abs(ObjSideLn.EndPoint.Y - ObjectLn.StartPoint.Y) < 0.01 Then
                            If ObjSideLn.EndPoint.Y > ObjSideLn.StartPoint.Y Then
                                LineUpward = False
                                ObjSideLn.TransformBy(BlkRef.BlockTransform.Inverse)
                                Exit For
                            Else
                                LineUpward = True
                                ObjSideLn.TransformBy(BlkRef.BlockTransform.Inverse)
                                Exit For
                            End If
                        End If
                    Else
                        ' Horizontal neighbour: the return value becomes False, and LineLeft comes
                        ' from which end shares ObjectLn's start X. Starting there and ending
                        ' further right means the line runs right, so LineLeft is False.
                        checkIntersectionLn = False
                        If Math.Abs(ObjSideLn.StartPoint.X - ObjectLn.StartPoint.X) < 0.01 Then
                            If ObjSideLn.EndPoint.X > ObjSideLn.StartPoint.X Then
                                LineLeft = False
                                ObjSideLn.TransformBy(BlkRef.BlockTransform.Inverse)
                                Exit For
                            Else
                                LineLeft = True
                                ObjSideLn.TransformBy(BlkRef.BlockTransform.Inverse)
                                Exit For
                            End If
                        ElseIf Math.Abs(ObjSideLn.EndPoint.X - ObjectLn.StartPoint.X) < 0.01 Then
                            If ObjSideLn.EndPoint.X > ObjSideLn.StartPoint.X Then
                                LineLeft = True
                                ObjSideLn.TransformBy(BlkRef.BlockTransform.Inverse)
                                Exit For
                            Else
                                LineLeft = False
                                ObjSideLn.TransformBy(BlkRef.BlockTransform.Inverse)
                                Exit For
                            End If
                        End If
                    End If
                End If
                ' Reached only when no end matched; this undoes the earlier move before the next
                ' neighbour.
                ObjSideLn.TransformBy(BlkRef.BlockTransform.Inverse)
            End If
        Next

        Return checkIntersectionLn
    End Function

    ''' <summary>
    ''' Returns the IDs of all entities inside or crossing a square of side 2×ExplodedRad centred on
    ''' PortInsPoint. Its corners are traced in the order (x−r,y+r), (x+r,y+r), (x+r,y−r),
    ''' (x−r,y−r).
    ''' </summary>
    Public Function SelectPolygonCrossing(PortInsPoint As Point3d) As ObjectIdCollection
        ' The half-side is 2, or 0.0788 in Inch drawings, which is about 2/25.4.
        Dim ExplodedRad As Double = 2
        If ObjsettingsUtility Is Nothing Then ObjsettingsUtility = HyDrawCAD2024_Utility.CUtility.ReadData(acDoc)
        With ObjsettingsUtility
            If .DrawingUnit = HyDrawCAD2024_Utility.Settings.EnumUnitType.Inch Then
                ExplodedRad = 0.0788
            End If
        End With

        Dim ed As Editor = acDoc.Editor
        Dim objIdCol As New ObjectIdCollection
        ' Corners are built in world coordinates and passed through TransformPointWCStoUCS, since
        ' SelectCrossingPolygon takes its points in the current UCS.
        Dim LeftBtm As Point3d = TransformPointWCStoUCS(New Point3d(PortInsPoint.X - ExplodedRad, PortInsPoint.Y + ExplodedRad, 0.0))
        Dim RightBtm As Point3d = TransformPointWCStoUCS(New Point3d(PortInsPoint.X + ExplodedRad, PortInsPoint.Y + ExplodedRad, 0.0))
        Dim LeftTop As Point3d = TransformPointWCStoUCS(New Point3d(PortInsPoint.X + ExplodedRad, PortInsPoint.Y - ExplodedRad, 0.0))
        Dim RightTop As Point3d = TransformPointWCStoUCS(New Point3d(PortInsPoint.X - ExplodedRad, PortInsPoint.Y - ExplodedRad, 0.0))

        Dim CrossingPts As New Point3dCollection
        CrossingPts.Add(LeftBtm)
        CrossingPts.Add(RightBtm)
        CrossingPts.Add(LeftTop)
        CrossingPts.Add(RightTop)

        Dim cnt As Integer = 0
        Dim psr As PromptSelectionResult = Nothing
        psr = ed.SelectCrossingPolygon(CrossingPts)
        ' Any other status, including finding nothing, returns an empty collection.
        If psr.Status = PromptStatus.OK Then
            Dim idsA = psr.Value.GetObjectIds()
            For Each acObjId As ObjectId In idsA
                objIdCol.Add(acObjId)
            Next
        End If
        Return objIdCol
    End Function

    ''' <summary>
    ''' Overload for a whole symbol: the box is the entity's bounding extents grown by ExplodedRad
    ''' on every side, traced counter-clockwise from the lower left. It runs in its own transaction.
    ''' An entity without bounds, or any other exception, aborts the transaction and returns an
    ''' empty collection. The transaction is only read from, so the commit changes nothing.
    ''' </summary>
    Public Function SelectPolygonCrossing(SymbolObjID As ObjectId) As ObjectIdCollection
        Dim acTrans As Transaction = acDoc.TransactionManager.StartTransaction
        Dim objIdCol As New ObjectIdCollection
        Using acTrans
            Try
                Dim GetEnt As Entity = acTrans.GetObject(SymbolObjID, OpenMode.ForRead)
                Dim GetExt As Extents3d = GetEnt.Bounds.Value
                Dim ExplodedRad As Double = 2
                If ObjsettingsUtility Is Nothing Then ObjsettingsUtility = HyDrawCAD2024_Utility.CUtility.ReadData(acDoc)
                With ObjsettingsUtility
                    If .DrawingUnit = HyDrawCAD2024_Utility.Settings.EnumUnitType.Inch Then
                        ExplodedRad = 0.0788
                    End If
                End With

                Dim ed As Editor = acDoc.Editor
                ' Example: extents (0,0)–(10,4) with r=2 give a selection box from (-2,-2) to
                ' (12,6).
                Dim LeftBtm As Point3d = TransformPointWCStoUCS(New Point3d(GetExt.MinPoint.X - ExplodedRad, GetExt.MinPoint.Y - ExplodedRad, 0.0))
                Dim RightBtm As Point3d = TransformPointWCStoUCS(New Point3d(GetExt.MaxPoint.X + ExplodedRad, GetExt.MinPoint.Y - ExplodedRad, 0.0))
                Dim RightTop As Point3d = TransformPointWCStoUCS(New Point3d(GetExt.MaxPoint.X + ExplodedRad, GetExt.MaxPoint.Y + ExplodedRad, 0.0))
                Dim LeftTop As Point3d = TransformPointWCStoUCS(New Point3d(GetExt.MinPoint.X - ExplodedRad, GetExt.MaxPoint.Y + ExplodedRad, 0.0))

                Dim CrossingPts As New Point3dCollection
                CrossingPts.Add(LeftBtm)
                CrossingPts.Add(RightBtm)
                CrossingPts.Add(RightTop)
                CrossingPts.Add(LeftTop)

                Dim cnt As Integer = 0
                Dim psr As PromptSelectionResult = Nothing
                psr = ed.SelectCrossingPolygon(CrossingPts)
                If psr.Status = PromptStatus.OK Then
                    Dim idsA = psr.Value.GetObjectIds()
                    For Each acObjId As ObjectId In idsA
                        objIdCol.Add(acObjId)
                    Next
                End If
                acTrans.Commit()
            Catch ex As Exception
                acTrans.Abort()
            End Try
        End Using

        Return objIdCol
    End Function

#End Region

End Class
End Namespace

Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Colors
Imports AcadApp = Autodesk.AutoCAD.ApplicationServices.Application
Imports HyDrawCAD_CreateConnections
Imports HyDrawCAD_SysUtilities
Imports HyDrawCAD_DrawingManagement
Namespace Global.HyDrawCAD_CommonFunction

Partial Public Class CCommand

    ''' <summary>
    ''' Returns True only when SymbolID carries StackData XData; SymbolIDs then holds the members
    ''' sorted in stack order, and StackedOption holds the stacking side. It runs its own
    ''' transaction on the active document, so it can be called while a caller's transaction is
    ''' open.
    ''' </summary>
    Public Shared Function IsStackedSymbols(ByVal SymbolID As ObjectId, ByRef SymbolIDs As ObjectIdCollection, ByRef StackedOption As Integer) As Boolean
        Dim blnFlag As Boolean = False
        Dim doc As Document = Application.DocumentManager.MdiActiveDocument
        Using acTrans As Transaction = doc.Database.TransactionManager.StartTransaction()
            Try
                ' The caller's collection is emptied first, so it holds no stale members when the
                ' function returns False.
                SymbolIDs.Clear()
                Dim acEntity As Entity = acTrans.GetObject(SymbolID, OpenMode.ForRead)
                Dim resultBuffer As ResultBuffer = acEntity.GetXDataForApplication(StackXData)
                Dim iUserdefStackRec As Integer = 0
                If resultBuffer IsNot Nothing Then
                    For Each xData As TypedValue In resultBuffer
                        If xData.TypeCode.ToString().Equals("1000") Then
                            ' Each 1000 value is read as a Long handle and resolved to an ObjectId
                            ' in the current database; the symbol's own handle is in the list too,
                            ' so the result includes SymbolID.
                            Dim objectId = doc.Database.GetObjectId(False, New Handle(CType(xData.Value, Long)), 0)
                            SymbolIDs.Add(objectId)
                        End If
                        ' Only the first 1070 value is taken as the stacking side; later 1070
                        ' entries are ignored.
                        If iUserdefStackRec = 0 Then
                            If xData.TypeCode.ToString().Equals("1070") Then
                                StackedOption = CType(xData.Value, Integer)
                                iUserdefStackRec = iUserdefStackRec + 1
                            End If
                        End If
                    Next
                    ' Sorting replaces SymbolIDs through ByRef, and that new collection reaches
                    ' the caller through this function's own ByRef parameter.
                    SortStackedSymAccToPos(acTrans, SymbolIDs, StackedOption)
                    GetStackSymbolEXtents(acTrans, SymbolIDs)
                    blnFlag = True
                End If
                ' Commits even when no StackData was found; nothing here opens an object for
                ' write.
                acTrans.Commit()
            Catch ex As Exception
                acTrans.Abort()
                Return False
            End Try
        End Using
        Return blnFlag
    End Function

    ''' <summary>
    ''' Orders the members along the stack axis by the max point of each symbol's best-fit extents.
    ''' Sides 1 and 2 use Y and sides 3 and 4 use X, and an odd rotation count swaps the axis. Sides
    ''' 1 and 3 come out descending, sides 2 and 4 ascending. Example: side 1, no rotation, max Y
    ''' values 0, 10, 5 give the order 10, 5, 0. Any exception is swallowed and the collection is
    ''' left as it stood.
    ''' </summary>
    Private Shared Sub SortStackedSymAccToPos(ByVal acTrans As Transaction, ByRef SymbolIDs As ObjectIdCollection, ByVal StackSide As Integer)
        Try
            Dim oTempSymbolIDsColl As New ObjectIdCollection
            Dim CountRotation As Integer = 0
            Dim bRotated As Boolean = False
            ' The rotation count is read only from the first member's FlipAndRotate XData (its
            ' first 1070 value), so all members are assumed to share it.
            Dim acBlkRef As BlockReference = CType(acTrans.GetObject(SymbolIDs.Item(0), OpenMode.ForRead), BlockReference)
            Dim resultBuffer As ResultBuffer = acBlkRef.GetXDataForApplication("FlipAndRotate")
            If resultBuffer IsNot Nothing Then
                For Each xData As TypedValue In resultBuffer
                    If xData.TypeCode.ToString().Equals("1070") Then
                        CountRotation = CType(xData.Value, Integer)
                        Exit For
                    End If
                Next
            End If

            ' Each member is paired with its coordinate, so members with the same max coordinate
            ' are all kept.
            Dim SymHandleDict As New List(Of KeyValuePair(Of Double, ObjectId))
            For Each symID As ObjectId In SymbolIDs
                Dim acTempBlkRef As BlockReference = CType(acTrans.GetObject(symID, OpenMode.ForRead), BlockReference)
                Dim GNextMin As Point3d = acTempBlkRef.GeometryExtentsBestFit.MaxPoint
                If CountRotation > 0 Then
                    ' A count of 0 and any even count choose the same axis; the odd/even test is
                    ' what swaps Y and X for a quarter-turned stack.
                    If (StackSide = 1 And CountRotation Mod 2 = 0) Or (StackSide = 2 And CountRotation Mod 2 = 0) Or (StackSide = 3 And CountRotation Mod 2 = 1) Or (StackSide = 4 And CountRotation Mod 2 = 1) Then
                        Dim dPoint As Double = GNextMin.Y
                        SymHandleDict.Add(New KeyValuePair(Of Double, ObjectId)(dPoint, symID))
                    ElseIf (StackSide = 1 And CountRotation Mod 2 = 1) Or (StackSide = 2 And CountRotation Mod 2 = 1) Or (StackSide = 3 And CountRotation Mod 2 = 0) Or (StackSide = 4 And CountRotation Mod 2 = 0) Then
                        Dim dPoint As Double = GNextMin.X
                        SymHandleDict.Add(New KeyValuePair(Of Double, ObjectId)(dPoint, symID))
                    End If
                Else
                    If StackSide = 1 Or StackSide = 2 Then
                        Dim dPoint As Double = GNextMin.Y
                        SymHandleDict.Add(New KeyValuePair(Of Double, ObjectId)(dPoint, symID))
                    ElseIf StackSide = 3 Or StackSide = 4 Then
                        Dim dPoint As Double = GNextMin.X
                        SymHandleDict.Add(New KeyValuePair(Of Double, ObjectId)(dPoint, symID))
                    End If
                End If
            Next
            ' Sorting the keys ascending and then walking them forward or backward gives both
            ' orders from one sorted list.
            Dim lst As List(Of KeyValuePair(Of Double, ObjectId)) = SymHandleDict
            lst.Sort(Function(a, b) a.Key.CompareTo(b.Key))
            If StackSide = 1 Or StackSide = 3 Then 'Sort Desc
                For sortDesc As Integer = lst.Count - 1 To 0 Step -1
                    oTempSymbolIDsColl.Add(lst.Item(sortDesc).Value)
                Next
            ElseIf StackSide = 2 Or StackSide = 4 Then 'Sort Asc
                For Each sortAsc As KeyValuePair(Of Double, ObjectId) In lst
                    oTempSymbolIDsColl.Add(sortAsc.Value)
                Next
            End If
            ' Clear empties the caller's original collection before the new one is assigned. With
            ' a side outside 1 to 4 nothing was added, so the caller ends up with an empty
            ' collection and the Item(0) below throws into the Catch.
            SymbolIDs.Clear()
            SymbolIDs = oTempSymbolIDsColl
            Dim acFirstBlkRef As BlockReference = CType(acTrans.GetObject(SymbolIDs.Item(0), OpenMode.ForRead), BlockReference)
            StackMaxPoint = acFirstBlkRef.GeometryExtentsBestFit.MaxPoint
            acFirstBlkRef.Dispose()
            Dim acLastBlkRef As BlockReference = CType(acTrans.GetObject(SymbolIDs.Item(SymbolIDs.Count - 1), OpenMode.ForRead), BlockReference)
            StackMinPoint = acLastBlkRef.GeometryExtentsBestFit.MinPoint
            acLastBlkRef.Dispose()
        Catch ex As Exception

        End Try
    End Sub
   
    ''' <summary>
    ''' Rebuilds the stack XData without symbolId's handle and writes it to every symbol in
    ''' SymbolIDs. The removed symbol is normally still in that collection, so it also gets the
    ''' shortened list. acTrans must be open by the caller, who commits it.
    ''' </summary>
    Public Sub RemoveSymbolFromStackXData(ByVal symbolId As ObjectId, ByVal acTrans As Transaction, ByVal SymbolIDs As ObjectIdCollection)
        Dim objResBuf = New ResultBuffer()
        Dim acBlkRef As BlockReference = CType(acTrans.GetObject(symbolId, OpenMode.ForRead), BlockReference)
        Dim resultBuffer As ResultBuffer = acBlkRef.GetXDataForApplication(StackXData)
        Dim objectEnumerator As ResultBufferEnumerator = resultBuffer.GetEnumerator()
        While objectEnumerator.MoveNext()
            Dim resbuf = objectEnumerator.Current
            ' Entries are compared as strings, so the 1001 name and the 1070 side pass through
            ' unchanged. Only entries whose text equals the handle value are dropped, which drops
            ' every duplicate of that handle.
            If Not resbuf.Value.ToString().Equals(symbolId.Handle.Value.ToString()) Then
                objResBuf.Add(New TypedValue(resbuf.TypeCode, resbuf.Value))
            End If
        End While
        ' Each entity is opened for read and then upgraded, so it must not already be open for
        ' write in this transaction.
        For Each currSymID As ObjectId In SymbolIDs
            Dim entSelected As Entity = CType(acTrans.GetObject(currSymID, OpenMode.ForRead), Entity)
            entSelected.UpgradeOpen()
            ' The application-name-only buffer is written first, and the full rebuilt buffer
            ' replaces it on the next line.
            entSelected.XData = (New ResultBuffer(New TypedValue(1001, StackXData)))
            entSelected.XData = objResBuf
        Next
    End Sub

    ''' <summary>
    ''' Appends SymbolIdToAdd's handle to the stack list and writes one shared list to every
    ''' existing member and to the new symbol. The buffer read from the first member (with the new
    ''' handle added) is the one written to all of them, so every member ends up with the first
    ''' member's list.
    ''' </summary>
    Public Sub AddSymbolToStackXData(ByVal SymbolIDs As ObjectIdCollection, ByVal SymbolIdToAdd As ObjectId, ByVal acTrans As Transaction)
        Dim resultBuffer As ResultBuffer = Nothing
        For Each iPrevSymbolId As ObjectId In SymbolIDs
            Dim acPrevBlkRef As BlockReference = CType(acTrans.GetObject(iPrevSymbolId, OpenMode.ForRead), BlockReference)
            Dim xData As ResultBuffer = acPrevBlkRef.GetXDataForApplication(StackXData)
            ' Stored under code 1000 as the handle's numeric value; IsStackedSymbols reads these
            ' values back as Long handles.
            xData.Add(New TypedValue(1000, SymbolIdToAdd.Handle.Value))
            If resultBuffer Is Nothing Then resultBuffer = xData
            acPrevBlkRef.UpgradeOpen()
            acPrevBlkRef.XData = (New ResultBuffer(New TypedValue(1001, StackXData)))
            acPrevBlkRef.XData = (resultBuffer)
        Next
        ' The new symbol gets the same buffer. If SymbolIDs is empty, resultBuffer is still
        ' Nothing at this point.
        Dim acCurrBlkRef As BlockReference = CType(acTrans.GetObject(SymbolIdToAdd, OpenMode.ForWrite), BlockReference)
        acCurrBlkRef.XData = (resultBuffer)
    End Sub

    ''' <summary>
    ''' After symbolId leaves its stack, moves every symbol sorted after it back toward it by the
    ''' removed symbol's size minus the gap measured by PortGapFillingInStack, then drops its handle
    ''' from all members' XData. All moves use acTrans, so the caller owns commit or abort. Any
    ''' exception ends the method silently.
    ''' </summary>
    Public Sub GapFillingAfterDeleteFromStack(ByVal symbolId As ObjectId, ByVal acTrans As Transaction)
        Try
            Dim totalDisplacementY As Double = 0
            Dim totalDisplacementX As Double = 0
            Dim iCurrentIndex As Integer = 0
            Dim SymbolIDs As New ObjectIdCollection
            Dim StackedOption As Integer
            Dim blnFlag As Boolean = IsStackedSymbols(symbolId, SymbolIDs, StackedOption)
            If blnFlag = True Then
                If SymbolIDs.Count > 0 Then
                    ' If symbolId is not found in the sorted list, iCurrentIndex stays 0 and the
                    ' first member is treated as the removed one.
                    For iIndex As Integer = 0 To SymbolIDs.Count - 1
                        If SymbolIDs.Item(iIndex).Equals(symbolId) Then
                            iCurrentIndex = iIndex
                            Exit For
                        End If
                    Next
                End If
                Dim iFirstSelectedIndex As Integer = 0
                Dim acBlkRef As BlockReference
                If SymbolIDs.Count > 0 Then
                    acBlkRef = CType(acTrans.GetObject(SymbolIDs.Item(0), OpenMode.ForRead), BlockReference)
                End If
                Dim CountRotation As Integer = 0
                ' The rotation count comes from the first member's FlipAndRotate XData, as in
                ' SortStackedSymAccToPos, so both use the same axis rules.
                Dim resultBuffer As ResultBuffer = acBlkRef.GetXDataForApplication("FlipAndRotate")
                If resultBuffer IsNot Nothing Then
                    For Each xData As TypedValue In resultBuffer
                        If xData.TypeCode.ToString().Equals("1070") Then
                            CountRotation = CType(xData.Value, Integer)
                            Exit For
                        End If
                    Next
                End If
                ' The removed symbol's extents give its height (max Y minus min Y) and width (max
                ' X minus min X), which set the base shift of the followers.
                Dim acCurrentBlkRef As BlockReference = CType(acTrans.GetObject(SymbolIDs.Item(iCurrentIndex), OpenMode.ForRead), BlockReference)
                Dim GNextMaxY As Double = acCurrentBlkRef.GeometryExtentsBestFit.MaxPoint.Y
                Dim GNextMaxX As Double = acCurrentBlkRef.GeometryExtentsBestFit.MaxPoint.X
                Dim GNextMinY As Double = acCurrentBlkRef.GeometryExtentsBestFit.MinPoint.Y
                Dim GNextMinX As Double = acCurrentBlkRef.GeometryExtentsBestFit.MinPoint.X
                Dim StackedMaxPoint As Point3d = acCurrentBlkRef.GeometryExtentsBestFit.MaxPoint
                ' Writes the gap between the removed symbol's max point and its neighbour's min
                ' point into the matching total. The total stays 0 when there is no neighbour on
                ' that side.
                PortGapFillingInStack(StackedOption, CountRotation, SymbolIDs, iCurrentIndex, acTrans, StackedMaxPoint, totalDisplacementY, totalDisplacementX)
                ' Only symbols after the removed one in sorted order move; the ones before it keep
                ' their place.
                For stackIndex As Integer = iCurrentIndex + 1 To SymbolIDs.Count - 1
                    Dim currBlkRefTranslation As New Matrix3d()
                    If CountRotation > 0 Then
                        If (StackedOption = 1 And CountRotation Mod 2 = 0) Or (StackedOption = 3 And CountRotation Mod 2 = 1) Then
                            ' Row-major 4x4 matrix whose element 7 is the Y translation and
                            ' element 3 the X translation. Sides 1 and 3 shift by +(size − gap)
                            ' and sides 2 and 4 by −(size − gap). Example: side 1, no rotation,
                            ' removed symbol from Y 10 to 20, previous member's min Y at 25: gap =
                            ' |20 − 25| = 5, so each follower moves by 10 − 5 = +5 in Y.
                            currBlkRefTranslation = New Matrix3d(New Double() {1.0, 0.0, 0.0, 0.0, 0.0, 1.0, 0.0, GNextMaxY - GNextMinY - totalDisplacementY, 0.0, 0.0, 1.0, 0.0, 0.0, 0.0, 0.0, 1.0})
                        ElseIf (StackedOption = 2 And CountRotation Mod 2 = 0) Or (StackedOption = 4 And CountRotation Mod 2 = 1) Then
                            currBlkRefTranslation = New Matrix3d(New Double() {1.0, 0.0, 0.0, 0.0, 0.0, 1.0, 0.0, GNextMinY - GNextMaxY + totalDisplacementY, 0.0, 0.0, 1.0, 0.0, 0.0, 0.0, 0.0, 1.0})
                        ElseIf (StackedOption = 1 And CountRotation Mod 2 = 1) Or (StackedOption = 3 And CountRotation Mod 2 = 0) Then
                            currBlkRefTranslation = New Matrix3d(New Double() {1.0, 0.0, 0.0, GNextMaxX - GNextMinX - totalDisplacementX, 0.0, 1.0, 0.0, 0.0, 0.0, 0.0, 1.0, 0.0, 0.0, 0.0, 0.0, 1.0})
                        ElseIf (StackedOption = 2 And CountRotation Mod 2 = 1) Or (StackedOption = 4 And CountRotation Mod 2 = 0) Then
                            currBlkRefTranslation = New Matrix3d(New Double() {1.0, 0.0, 0.0, GNextMinX - GNextMaxX + totalDisplacementX, 0.0, 1.0, 0.0, 0.0, 0.0, 0.0, 1.0, 0.0, 0.0, 0.0, 0.0, 1.0})
                        End If
                    Else
                        If StackedOption = 1 Then
                            currBlkRefTranslation = New Matrix3d(New Double() {1.0, 0.0, 0.0, 0.0, 0.0, 1.0, 0.0, GNextMaxY - GNextMinY - totalDisplacementY, 0.0, 0.0, 1.0, 0.0, 0.0, 0.0, 0.0, 1.0})
                        ElseIf StackedOption = 2 Then
                            currBlkRefTranslation = New Matrix3d(New Double() {1.0, 0.0, 0.0, 0.0, 0.0, 1.0, 0.0, GNextMinY - GNextMaxY + totalDisplacementY, 0.0, 0.0, 1.0, 0.0, 0.0, 0.0, 0.0, 1.0})
                        ElseIf StackedOption = 3 Then
                            currBlkRefTranslation = New Matrix3d(New Double() {1.0, 0.0, 0.0, GNextMaxX - GNextMinX - totalDisplacementX, 0.0, 1.0, 0.0, 0.0, 0.0, 0.0, 1.0, 0.0, 0.0, 0.0, 0.0, 1.0})
                        ElseIf StackedOption = 4 Then
                            currBlkRefTranslation = New Matrix3d(New Double() {1.0, 0.0, 0.0, GNextMinX - GNextMaxX + totalDisplacementX, 0.0, 1.0, 0.0, 0.0, 0.0, 0.0, 1.0, 0.0, 0.0, 0.0, 0.0, 1.0})
                        End If
                    End If
                    ' If no branch matched (a side outside 1 to 4), the translation passed is the
                    ' matrix made by the parameterless constructor.
                    MoveSelectedSymbolPart(SymbolIDs.Item(stackIndex), currBlkRefTranslation, acTrans, False)
                Next
                ' Runs after the moves with the full sorted list, so the removed symbol's own
                ' XData is rewritten as well.
                RemoveSymbolFromStackXData(symbolId, acTrans, SymbolIDs)
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Measures the distance along the stack axis between the removed symbol's max point (GNextMax)
    ''' and a neighbour's min point, and returns it through the ByRef totals. Sides 1 and 3 use the
    ''' preceding member and sides 2 and 4 the following one. The axis follows the same side and
    ''' rotation rules as the sort.
    ''' </summary>
    Private Sub PortGapFillingInStack(ByVal oOption As Integer, ByVal CountRotation As Integer, ByVal SymbolIDsColl As ObjectIdCollection, ByVal StartingObjID As Integer, ByVal acTrans As Transaction, ByVal GNextMax As Point3d, ByRef ExtraDisplacementY As Double, ByRef ExtraDisplacementX As Double)
        Dim acCurrentBlkRef As BlockReference
        Dim GMaxPoint As New Point3d
        If CountRotation > 0 Then
            If (oOption = 1 And CountRotation Mod 2 = 0) Or (oOption = 3 And CountRotation Mod 2 = 1) Then
                ' With no preceding member (the removed symbol is first), the total keeps its
                ' incoming value of 0, so followers move by the full height.
                If Not ((StartingObjID - 1) < 0) Then
                    acCurrentBlkRef = CType(acTrans.GetObject(SymbolIDsColl.Item(StartingObjID - 1), OpenMode.ForRead), BlockReference)
                    GMaxPoint = acCurrentBlkRef.GeometryExtentsBestFit.MinPoint
                    If System.Math.Abs(GNextMax.Y - GMaxPoint.Y) > 0 Then
                        ExtraDisplacementY = System.Math.Abs(GNextMax.Y - GMaxPoint.Y)
                    End If
                End If
            ElseIf (oOption = 2 And CountRotation Mod 2 = 0) Or (oOption = 4 And CountRotation Mod 2 = 1) Then
                If Not (StartingObjID + 1 > (SymbolIDsColl.Count - 1)) Then
                    acCurrentBlkRef = CType(acTrans.GetObject(SymbolIDsColl.Item(StartingObjID + 1), OpenMode.ForRead), BlockReference)
                    GMaxPoint = acCurrentBlkRef.GeometryExtentsBestFit.MinPoint
                    ' Example: side 2, removed symbol max Y 20, next member min Y 23: the total
                    ' becomes 3. The caller then shifts followers by 10 − 20 + 3 = −7 for a symbol
                    ' spanning Y 10 to 20.
                    If System.Math.Abs(GNextMax.Y - GMaxPoint.Y) > 0 Then
                        ExtraDisplacementY = System.Math.Abs(GNextMax.Y - GMaxPoint.Y)
                    End If
                End If
            ElseIf (oOption = 1 And CountRotation Mod 2 = 1) Or (oOption = 3 And CountRotation Mod 2 = 0) Then
                If Not ((StartingObjID - 1) < 0) Then
                    acCurrentBlkRef = CType(acTrans.GetObject(SymbolIDsColl.Item(StartingObjID - 1), OpenMode.ForRead), BlockReference)
                    GMaxPoint = acCurrentBlkRef.GeometryExtentsBestFit.MinPoint
                    ' Absolute value, so the total is never negative whichever of the two points
                    ' is larger; the sign of the move comes only from the caller's matrix.
                    If System.Math.Abs(GNextMax.X - GMaxPoint.X) > 0 Then
                        ExtraDisplacementX = System.Math.Abs(GNextMax.X - GMaxPoint.X)
                    End If
                End If
            ElseIf (oOption = 2 And CountRotation Mod 2 = 1) Or (oOption = 4 And CountRotation Mod 2 = 0) Then
                If Not (StartingObjID + 1 > (SymbolIDsColl.Count - 1)) Then
                    acCurrentBlkRef = CType(acTrans.GetObject(SymbolIDsColl.Item(StartingObjID + 1), OpenMode.ForRead), BlockReference)
                    GMaxPoint = acCurrentBlkRef.GeometryExtentsBestFit.MinPoint
                    If System.Math.Abs(GNextMax.X - GMaxPoint.X) > 0 Then
                        ExtraDisplacementX = System.Math.Abs(GNextMax.X - GMaxPoint.X)
                    End If
                End If
            End If
        Else
            If oOption = 1 Then
                If Not ((StartingObjID - 1) < 0) Then
                    acCurrentBlkRef = CType(acTrans.GetObject(SymbolIDsColl.Item(StartingObjID - 1), OpenMode.ForRead), BlockReference)
                    GMaxPoint = acCurrentBlkRef.GeometryExtentsBestFit.MinPoint
                    If System.Math.Abs(GNextMax.Y - GMaxPoint.Y) > 0 Then
                        ExtraDisplacementY = System.Math.Abs(GNextMax.Y - GMaxPoint.Y)
                    End If
                End If
            ElseIf oOption = 2 Then
                If Not (StartingObjID + 1 > (SymbolIDsColl.Count - 1)) Then
                    acCurrentBlkRef = CType(acTrans.GetObject(SymbolIDsColl.Item(StartingObjID + 1), OpenMode.ForRead), BlockReference)
                    GMaxPoint = acCurrentBlkRef.GeometryExtentsBestFit.MinPoint
                    If System.Math.Abs(GNextMax.Y - GMaxPoint.Y) > 0 Then
                        ExtraDisplacementY = System.Math.Abs(GNextMax.Y - GMaxPoint.Y)
                    End If
                End If
            ElseIf oOption = 3 Then
                If Not ((StartingObjID - 1) < 0) Then
                    acCurrentBlkRef = CType(acTrans.GetObject(SymbolIDsColl.Item(StartingObjID - 1), OpenMode.ForRead), BlockReference)
                    GMaxPoint = acCurrentBlkRef.GeometryExtentsBestFit.MinPoint
                    If System.Math.Abs(GNextMax.X - GMaxPoint.X) > 0 Then
                        ExtraDisplacementX = System.Math.Abs(GNextMax.X - GMaxPoint.X)
                    End If
                End If
            ElseIf oOption = 4 Then
                ' With no following member (the removed symbol is last), nothing is measured. The
                ' caller's loop has no followers to move in that case anyway.
                If Not (StartingObjID + 1 > (SymbolIDsColl.Count - 1)) Then
                    acCurrentBlkRef = CType(acTrans.GetObject(SymbolIDsColl.Item(StartingObjID + 1), OpenMode.ForRead), BlockReference)
                    GMaxPoint = acCurrentBlkRef.GeometryExtentsBestFit.MinPoint
                    If System.Math.Abs(GNextMax.X - GMaxPoint.X) > 0 Then
                        ExtraDisplacementX = System.Math.Abs(GNextMax.X - GMaxPoint.X)
                    End If
                End If
            End If
        End If
    End Sub
End Class
End Namespace

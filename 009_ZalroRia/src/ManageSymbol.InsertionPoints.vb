Imports System.IO
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports HyDrawCAD2024_Utility

Partial Public Class ManageSymbol
    Inherits System.Windows.Forms.UserControl


#Region "Variables"

#End Region


    ''' <summary>
    ''' When ValidSymbolCount is 1, the first non-PORT block reference in the selection is the
    ''' symbol, its extents centre is the fallback point, and its ports are classified against its
    ''' own flow lines. When the count is 0, the selection is treated as loose parts: the fallback
    ''' is the centre of all block extents, and top-level PORT blocks are classified against
    ''' selected lines. A port on the bottom side wins over top, then left, then right, and with no
    ''' classified port the fallback centre is returned.
    ''' </summary>
    Private Function GetInsertionPoint(ByVal ValidSymbolCount As Integer) As Point3d

        ' Top-level PORT blocks are added here whatever the count. In the single-symbol case,
        ' PORTs met before the symbol are cleared from this collection before the definition's
        ' ports are added.
        Dim OP As New ObjectIdCollection
        Dim InsertionPoint As New Point3d
        Dim DefaultInsertionPoint As New Point3d
        Dim GeometricExtentX As New List(Of Double)
        Dim GeometricExtentY As New List(Of Double)
        Dim TopPorts As New Dictionary(Of String, Point3d)
        Dim BottomPorts As New Dictionary(Of String, Point3d)
        Dim MaxExtent As New Point3d
        Dim MinExtent As New Point3d

        ' The transaction is started without a document lock, and nothing is opened for write.
        Dim acTrans As Transaction = oActiveDocument.Database.TransactionManager.StartTransaction

        Try

            For j = 0 To SelectedEntities.Length - 1
                Dim acEnt As Entity = acTrans.GetObject(SelectedEntities(j), OpenMode.ForRead)

                If TypeOf (acEnt) Is BlockReference Then

                    Dim blkRef As BlockReference = acEnt

                    ' Extents of every block reference, PORTs included, are gathered, but only the
                    ' ValidSymbolCount = 0 branch uses them.
                    MaxExtent = blkRef.GeometryExtentsBestFit.MaxPoint
                    MinExtent = blkRef.GeometryExtentsBestFit.MinPoint

                    GeometricExtentX.Add(MaxExtent.X)
                    GeometricExtentX.Add(MinExtent.X)
                    GeometricExtentY.Add(MaxExtent.Y)
                    GeometricExtentY.Add(MinExtent.Y)


                    ' ToUpper makes the PORT name test case-insensitive.
                    If blkRef.Name.ToUpper() = "PORT" Then
                        OP.Add(blkRef.ObjectId)
                    ElseIf ValidSymbolCount = 1 Then
                        ' Z is forced to 0. For example, extents from (10,20) to (30,60) give a
                        ' centre of (20,40,0).
                        MaxExtent = blkRef.GeometryExtentsBestFit.MaxPoint
                        MinExtent = blkRef.GeometryExtentsBestFit.MinPoint
                        DefaultInsertionPoint = New Point3d((MaxExtent.X + MinExtent.X) / 2, (MaxExtent.Y + MinExtent.Y) / 2, 0)

                        Dim btr As BlockTableRecord = acTrans.GetObject(blkRef.BlockTableRecord, OpenMode.ForRead)
                        OP.Clear()


                        ' Only direct children of the symbol definition are checked, so PORTs
                        ' nested one level deeper are not found. These ids live in block space,
                        ' which is why CheckPortPositionForBlockReference transforms their
                        ' coordinates by the symbol's BlockTransform.
                        For Each objId As ObjectId In btr
                            Dim acEnt1 As DBObject = acTrans.GetObject(objId, OpenMode.ForRead)

                            If TypeOf (acEnt1) Is BlockReference Then

                                Dim blkRefPort As BlockReference = acEnt1

                                If blkRefPort.Name.ToUpper() = "PORT" Then
                                    OP.Add(blkRefPort.ObjectId)
                                End If

                            End If

                        Next

                        CheckPortPositionForBlockReference(blkRef, OP, acTrans)

                        ' Scanning stops at the first symbol, so PORTs later in the selection are
                        ' never collected.
                        Exit For

                    End If

                End If

            Next

            ' Sorting puts the smallest value first and the largest last. With extents (0,0)-(4,2)
            ' and (3,1)-(8,6), X sorts to [0,3,4,8] and Y to [0,1,2,6], so the centre is (4,3,0).
            ' With no block reference selected, the lists are empty and indexing Count - 1 throws.
            If ValidSymbolCount = 0 Then

                GeometricExtentX.Sort()
                GeometricExtentY.Sort()

                Dim SortedMaxX = GeometricExtentX(GeometricExtentX.Count - 1)
                Dim SortedMaxY = GeometricExtentY(GeometricExtentY.Count - 1)
                Dim SortedMinX = GeometricExtentX(0)
                Dim SortedMinY = GeometricExtentY(0)

                MaxExtent = New Point3d(SortedMaxX, SortedMaxY, 0)
                MinExtent = New Point3d(SortedMinX, SortedMinY, 0)

                DefaultInsertionPoint = New Point3d((MaxExtent.X + MinExtent.X) / 2, (MaxExtent.Y + MinExtent.Y) / 2, 0)

                ' Here lines and ports are compared in world coordinates, with no block transform.
                CheckPortPositionForExplodedBlock(OP, acTrans)

            End If

            ' Only one side is used, chosen in the fixed order bottom, top, left, right, even when
            ' several sides have ports.
            If BottomPortsDictionary.Count > 0 Then
                InsertionPoint = FindInsertionPointBottomAndTop(BottomPortsDictionary, DefaultInsertionPoint)
            ElseIf TopPortsDictionary.Count > 0 Then
                InsertionPoint = FindInsertionPointBottomAndTop(TopPortsDictionary, DefaultInsertionPoint)
            ElseIf LeftPortsDictionary.Count > 0 Then
                InsertionPoint = FindInsertionPointLeftAndRight(LeftPortsDictionary, DefaultInsertionPoint)
            ElseIf RightPortsDictionary.Count > 0 Then
                InsertionPoint = FindInsertionPointLeftAndRight(RightPortsDictionary, DefaultInsertionPoint)
            Else
                InsertionPoint = DefaultInsertionPoint
            End If

            ' The transaction is committed, although the work only reads objects.
            acTrans.Commit()

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            acTrans.Abort()
            Throw
        Finally
            acTrans.Dispose()

            ' These resets are in Finally, so they run whether the method returns or throws.
            ' They keep one call's ports from leaking into the next.
            BottomPortsDictionary = New Dictionary(Of String, Point3d)
            TopPortsDictionary = New Dictionary(Of String, Point3d)
            LeftPortsDictionary = New Dictionary(Of String, Point3d)
            RightPortsDictionary = New Dictionary(Of String, Point3d)
        End Try

        Return InsertionPoint

    End Function

    ''' <summary>
    ''' A port tagged "P" wins outright. Otherwise the nearest port by X on the left of or at the
    ''' centre wins, and only if there is none does the nearest port on the right count. For centre
    ''' X = 50 with ports at X = 40, 45 and 60, the left distances are 10 and 5, so the port at 45
    ''' is returned. A port 1000 units or more from the centre never replaces the 1000.0 starting
    ''' distance. When nothing qualifies, the centre point is returned.
    ''' </summary>
    Private Function FindInsertionPointBottomAndTop(ByVal PortDictionary As Dictionary(Of String, Point3d), CenterPoint As Point3d) As Point3d

        Dim EndPointDown As Double = 1000.0
        Dim EndPointUp As Double = 1000.0
        Dim portLocation As Point3d = New Point3d
        Dim LeftPoint As Point3d = New Point3d
        Dim RightPoint As Point3d = New Point3d

        ' TryGetValue after ContainsKey fills portLocation with the "P" entry.
        If PortDictionary.ContainsKey("P") Then
            PortDictionary.TryGetValue("P", portLocation)
            Return portLocation
        Else
            For Each item In PortDictionary
                ' A port exactly at the centre X counts as left, with distance 0.
                If item.Value.X <= CenterPoint.X Then
                    If EndPointDown > (CenterPoint.X - (item.Value.X)) Then
                        EndPointDown = CenterPoint.X - (item.Value.X)
                        LeftPoint = item.Value
                    End If

                Else
                    If EndPointUp > (item.Value.X - CenterPoint.X) Then
                        EndPointUp = item.Value.X - CenterPoint.X
                        RightPoint = item.Value
                    End If
                End If

            Next

            ' A distance still at 1000.0 means no port was taken on that side.
            If EndPointDown <> 1000.0 Then

                Return LeftPoint

            ElseIf EndPointUp <> 1000.0 Then

                Return RightPoint

            End If

            Return CenterPoint

        End If

    End Function

    ''' <summary>
    ''' This mirrors the top/bottom search on the Y axis, preferring ports below the centre. The
    ''' test is strict, so a port exactly at the centre Y falls into the upper branch. For centre Y
    ''' = 20 with ports at Y = 12 and 30, the bottom distance is 8 and the port at 12 wins.
    ''' </summary>
    Private Function FindInsertionPointLeftAndRight(ByVal PortDictionary As Dictionary(Of String, Point3d), CenterPoint As Point3d) As Point3d

        Dim EndPointDown As Double = 1000.0
        Dim EndPointUp As Double = 1000.0
        Dim portLocation As Point3d = New Point3d
        Dim BottomPoint As Point3d = New Point3d
        Dim TopPoint As Point3d = New Point3d

        If PortDictionary.ContainsKey("P") Then
            PortDictionary.TryGetValue("P", portLocation)
            Return portLocation
        Else

            For Each item In PortDictionary
                If item.Value.Y < CenterPoint.Y Then
                    If EndPointDown > (CenterPoint.Y - (item.Value.Y)) Then
                        EndPointDown = CenterPoint.Y - (item.Value.Y)
                        BottomPoint = item.Value
                    End If

                Else
                    If EndPointUp > (item.Value.Y - CenterPoint.Y) Then
                        EndPointUp = item.Value.Y - CenterPoint.Y
                        TopPoint = item.Value
                    End If

                End If

            Next

            If EndPointDown <> 1000.0 Then

                Return BottomPoint

            ElseIf EndPointUp <> 1000.0 Then

                Return TopPoint
            End If

            Return CenterPoint

        End If

    End Function


    ''' <summary>
    ''' Each port's extents and position are mapped into world space by the symbol's BlockTransform.
    ''' The symbol definition is then searched for a flow line that crosses the port. A
    ''' near-vertical line makes the port top or bottom, a near-horizontal one makes it left or
    ''' right, depending on which end of the line the port's extents stick out past.
    ''' </summary>
    Private Sub CheckPortPositionForBlockReference(ByVal BlkRef As BlockReference, ByVal PortCollection As ObjectIdCollection, acTrans As Transaction)

        Dim acBlkTblRec As BlockTableRecord
        acBlkTblRec = acTrans.GetObject(BlkRef.BlockTableRecord, OpenMode.ForRead)

        ' Zero markers are passed to IntersectWith, so whole entities are intersected rather than
        ' subentities.
        Dim PortTagImageCircleEllipse As IntPtr = New IntPtr(0)
        Dim PortTagImageCircleEllipseStartPoint As IntPtr = New IntPtr(0)
        Dim portMaxX As Double = 0
        Dim portMinX As Double = 0
        Dim portMaxY As Double = 0
        Dim portMinY As Double = 0
        Dim PortTag As String
        Dim TagObjectID As ObjectId
        Dim portLocation As Point3d = New Point3d


        For Each objId As ObjectId In PortCollection

            Dim BlkRefPort As BlockReference = acTrans.GetObject(objId, OpenMode.ForRead)
            ' Each extents corner is transformed on its own, so the results are only approximate
            ' bounds once the block is rotated.
            portMaxX = BlkRefPort.GeometryExtentsBestFit.MaxPoint.TransformBy(BlkRef.BlockTransform).X
            portMinX = BlkRefPort.GeometryExtentsBestFit.MinPoint.TransformBy(BlkRef.BlockTransform).X
            portMaxY = BlkRefPort.GeometryExtentsBestFit.MaxPoint.TransformBy(BlkRef.BlockTransform).Y
            portMinY = BlkRefPort.GeometryExtentsBestFit.MinPoint.TransformBy(BlkRef.BlockTransform).Y

            If portMaxY < portMinY Then
                ' When rotation leaves the transformed values inverted, they are swapped by
                ' arithmetic with no temporary. For example, max 2 and min 5 become max 5 and min 2.
                portMaxY = portMinY + portMaxY
                portMinY = portMaxY - portMinY
                portMaxY = portMaxY - portMinY
            End If
            If portMaxX < portMinX Then
                portMaxX = portMinX + portMaxX
                portMinX = portMaxX - portMinX
                portMaxX = portMaxX - portMinX
            End If

            ' The tag is read by position from the fourth attribute, so a PORT with fewer than
            ' four attributes throws here. The attribute order in the PORT definition matters.
            TagObjectID = BlkRefPort.AttributeCollection(3)
            'fill portTagName in Port Tag Dictionary
            PortTag = (CType(acTrans.GetObject(TagObjectID, OpenMode.ForRead), AttributeReference).TextString).Trim()

            ' The whole definition is rescanned for every port.
            For Each objID1 As ObjectId In acBlkTblRec

                Dim entity As DBObject = acTrans.GetObject(objID1, OpenMode.ForRead)

                If TypeOf entity Is Line Then

                    Dim lineObj As Line = entity

                    ' The layer name must match exactly, including case.
                    If lineObj.Layer.Equals("ISO_LIN_FLU") Then

                        Dim PortInterSectionPoint As New Point3dCollection

                        lineObj.IntersectWith(BlkRefPort, Intersect.OnBothOperands, PortInterSectionPoint,
                                          PortTagImageCircleEllipse, PortTagImageCircleEllipseStartPoint)

                        ' Lines that do not touch the port are skipped.
                        If PortInterSectionPoint.Count > 0 Then

                            Dim line_Start_Point As Point3d = lineObj.StartPoint.TransformBy(BlkRef.BlockTransform)
                            Dim line_End_Point As Point3d = lineObj.EndPoint.TransformBy(BlkRef.BlockTransform)

                            ' A difference of at most 0.1 drawing units counts as vertical. For a
                            ' line from (10,0) to (10.05,10), a port with Y extents 9 to 11 has a
                            ' max of 11, above both ends, so it is top.
                            If Math.Abs(line_Start_Point.X - line_End_Point.X) <= 0.1 Then
                                'Top adn Bottom Ports
                                If portMaxY > line_Start_Point.Y And portMaxY > line_End_Point.Y Then
                                    'fill portTagName in BoundaryBoxPortTopDictionary
                                    portLocation = BlkRefPort.Position.TransformBy(BlkRef.BlockTransform)
                                    ' A tag already present in this dictionary is overwritten.
                                    ' Exit For means each port is classified by the first line
                                    ' that decides its side. A crossing line that satisfies
                                    ' neither test lets the scan go on.
                                    TopPortsDictionary(PortTag) = portLocation
                                    Exit For
                                ElseIf portMinY < line_Start_Point.Y And portMinY < line_End_Point.Y Then
                                    'fill portTagName in BoundaryBoxPortBottomDictionary
                                    portLocation = BlkRefPort.Position.TransformBy(BlkRef.BlockTransform)
                                    BottomPortsDictionary(PortTag) = portLocation
                                    Exit For
                                End If
                            ElseIf Math.Abs(line_Start_Point.Y - line_End_Point.Y) <= 0.1 Then
                                'Left and Right Ports
                                If portMaxX > line_Start_Point.X And portMaxX > line_End_Point.X Then
                                    ' A port whose right edge passes both ends of a horizontal
                                    ' line is on the right; one whose left edge passes both ends
                                    ' is on the left.
                                    portLocation = BlkRefPort.Position.TransformBy(BlkRef.BlockTransform)
                                    RightPortsDictionary(PortTag) = portLocation
                                    Exit For
                                ElseIf portMinX < line_Start_Point.X And portMinX < line_End_Point.X Then
                                    portLocation = BlkRefPort.Position.TransformBy(BlkRef.BlockTransform)
                                    LeftPortsDictionary(PortTag) = portLocation
                                    Exit For
                                End If
                            End If
                        Else
                            Continue For
                        End If
                    End If
                End If

            Next

        Next


    End Sub

    ''' <summary>
    ''' This does the same classification as for a block reference, but everything is already in
    ''' world coordinates. Lines come from SelectedEntities, positions are stored untransformed, and
    ''' no rotation swap is done.
    ''' </summary>
    Private Sub CheckPortPositionForExplodedBlock(ByVal PortCollection As ObjectIdCollection, acTrans As Transaction)

        Dim PortTagImageCircleEllipse As IntPtr = New IntPtr(0)
        Dim PortTagImageCircleEllipseStartPoint As IntPtr = New IntPtr(0)
        Dim portMaxX As Double = 0
        Dim portMinX As Double = 0
        Dim portMaxY As Double = 0
        Dim portMinY As Double = 0
        Dim PortTag As String
        Dim TagObjectID As ObjectId


        For Each objId As ObjectId In PortCollection

            Dim BlkRefPort As BlockReference = acTrans.GetObject(objId, OpenMode.ForRead)
            portMaxX = BlkRefPort.GeometryExtentsBestFit.MaxPoint.X
            portMinX = BlkRefPort.GeometryExtentsBestFit.MinPoint.X
            portMaxY = BlkRefPort.GeometryExtentsBestFit.MaxPoint.Y
            portMinY = BlkRefPort.GeometryExtentsBestFit.MinPoint.Y

            ' The same positional rule applies: the fourth attribute must exist and hold the tag.
            TagObjectID = BlkRefPort.AttributeCollection(3)
            PortTag = (CType(acTrans.GetObject(TagObjectID, OpenMode.ForRead), AttributeReference).TextString).Trim()

            ' Every selected entity is reopened for each port. Non-lines and lines on other layers
            ' are passed over.
            For Each objID1 As ObjectId In SelectedEntities
                Dim entity As DBObject = acTrans.GetObject(objID1, OpenMode.ForRead)

                If TypeOf entity Is Line Then

                    Dim lineObj As Line = entity

                    If lineObj.Layer.Equals("ISO_LIN_FLU") Then

                        Dim PortInterSectionPoint As New Point3dCollection

                        lineObj.IntersectWith(BlkRefPort, Intersect.OnBothOperands, PortInterSectionPoint, PortTagImageCircleEllipse, PortTagImageCircleEllipseStartPoint)

                        If PortInterSectionPoint.Count > 0 Then

                            Dim line_Start_Point As Point3d = lineObj.StartPoint
                            Dim line_End_Point As Point3d = lineObj.EndPoint

                            If Math.Abs(line_Start_Point.X - line_End_Point.X) <= 0.1 Then
                                'Top adn Bottom Ports
                                If portMaxY > line_Start_Point.Y And portMaxY > line_End_Point.Y Then
                                    'fill portTagName in BoundaryBoxPortTopDictionary
                                    TopPortsDictionary(PortTag) = BlkRefPort.Position
                                    ' The first deciding line ends the search for this port, and a
                                    ' repeated tag overwrites the earlier entry.
                                    Exit For
                                ElseIf portMinY < line_Start_Point.Y And portMinY < line_End_Point.Y Then
                                    'fill portTagName in BoundaryBoxPortBottomDictionary
                                    BottomPortsDictionary(PortTag) = BlkRefPort.Position
                                    Exit For
                                End If
                            ElseIf Math.Abs(line_Start_Point.Y - line_End_Point.Y) <= 0.1 Then
                                'Left and Right Ports
                                If portMaxX > line_Start_Point.X And portMaxX > line_End_Point.X Then
                                    RightPortsDictionary(PortTag) = BlkRefPort.Position
                                    Exit For
                                ElseIf portMinX < line_Start_Point.X And portMinX < line_End_Point.X Then
                                    LeftPortsDictionary(PortTag) = BlkRefPort.Position
                                    Exit For
                                End If
                            End If
                        Else
                            Continue For

                        End If

                    End If

                End If

            Next

        Next

    End Sub


    ''' <summary>
    ''' The union of the geometric extents of all visible model-space entities is built into
    ''' minBoundryExt and maxBoundryExt. For A at (0,0)-(10,5) and B at (-2,3)-(8,12), the result is
    ''' min (-2,0) and max (10,12). The document lock is taken before any object is read and is
    ''' released in Finally.
    ''' </summary>
    Private Sub GetBoundingBox(ByVal acDoc As Document)

        Dim acDB As Database = acDoc.Database

        Dim acTrans As Transaction = acDB.TransactionManager.StartTransaction()

        Dim acDocLk As DocumentLock = acDoc.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)

        Try

            Dim acBlkTbl As BlockTable
            acBlkTbl = acTrans.GetObject(acDB.BlockTableId, OpenMode.ForRead)

            Dim acBlkTblRecModelSpace As BlockTableRecord
            acBlkTblRecModelSpace = acTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite)

            Dim acEntBoundries As Entity
            Dim acObjBoundriesIDEnum As BlockTableRecordEnumerator = acBlkTblRecModelSpace.GetEnumerator()

            ' The first visible entity seeds both arrays, so values from an earlier call do not
            ' carry over. With no visible entity, the arrays are left unchanged.
            Dim isFirstTime As Boolean = True

            While acObjBoundriesIDEnum.MoveNext()

                acEntBoundries = acTrans.GetObject(acObjBoundriesIDEnum.Current, OpenMode.ForRead)

                If acEntBoundries.Visible Then

                    ' GeometricExtents can throw an AutoCAD exception. The transaction then aborts
                    ' and the arrays keep whatever was written before that point.
                    Dim symbolExtends As Extents3d = acEntBoundries.GeometricExtents

                    If isFirstTime Then

                        minBoundryExt(0) = symbolExtends.MinPoint.X
                        minBoundryExt(1) = symbolExtends.MinPoint.Y

                        maxBoundryExt(0) = symbolExtends.MaxPoint.X
                        maxBoundryExt(1) = symbolExtends.MaxPoint.Y

                        isFirstTime = False
                    Else

                        If symbolExtends.MinPoint.X <= minBoundryExt(0) Then
                            minBoundryExt(0) = symbolExtends.MinPoint.X
                        End If
                        If symbolExtends.MinPoint.Y <= minBoundryExt(1) Then
                            minBoundryExt(1) = symbolExtends.MinPoint.Y
                        End If
                        If symbolExtends.MaxPoint.X >= maxBoundryExt(0) Then
                            maxBoundryExt(0) = symbolExtends.MaxPoint.X
                        End If

                        If symbolExtends.MaxPoint.Y >= maxBoundryExt(1) Then
                            maxBoundryExt(1) = symbolExtends.MaxPoint.Y
                        End If

                    End If

                End If

            End While

            ' Model space was opened for write but only read, so it is downgraded and disposed
            ' before the commit.
            acBlkTblRecModelSpace.DowngradeOpen()
            acBlkTblRecModelSpace.Dispose()

            acTrans.Commit()
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            acTrans.Abort()
        Finally
            ' The screen is updated whether the transaction committed or aborted, and the lock is
            ' released before the transaction is disposed.
            acDoc.Editor.UpdateScreen()
            acDocLk.Dispose()
            acTrans.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' ItemID.dwg from the symbol library is loaded into a side database, added to this drawing as
    ''' a block definition named ItemID, placed at Point in model space and exploded, so loose
    ''' entities are left. The caller's transaction is used, and this method neither commits nor
    ''' disposes it.
    ''' </summary>
    Private Function InsertItemID(ByVal acTrans As Transaction, ByVal acDoc As Document, ByVal Point As Point3d) As Boolean
        Dim OriginalItemID As String

        Dim cui As New CUtility
        OriginalItemID = cui.SymbolLibraryPath + "\Miscellaneous Symbols\dwg\ItemID.dwg"

        ' When the library file is missing, a localized message box is shown and False is returned
        ' before any database work.
        If Not System.IO.File.Exists(OriginalItemID) Then
            MsgBox(resManager.GetString("ItemIDNotExistInLibrary"), , Me.Text)
            Return False
        End If

        ' Every exception is swallowed by the empty Catch. The result is then the default Boolean,
        ' False, and the caller's transaction may already hold partial changes.
        Try

            Dim acBlkTbl As BlockTable
            acBlkTbl = acTrans.GetObject(acDoc.Database.BlockTableId, OpenMode.ForRead)

            Dim acBlkTblRec As BlockTableRecord
            acBlkTblRec = acTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite)

            Dim ItemIDId As New ObjectId

            'Reading ItemID in the model space from array in ItemID.dwg and add in to the model space

            If acBlkTbl.Has("ItemID") Then
                ItemIDId = acBlkTbl("ItemID")
            Else
            Using localDb As New Database(False, True)
                ' The side database is created without a default drawing, so all of its content
                ' comes from the file. It is opened read-shared with code-page conversion allowed
                ' and an empty password.
                localDb.ReadDwgFile(OriginalItemID, FileShare.Read, True, "")

                ' Insert copies the side database's model space into a new block definition and
                ' returns its id. The empty name is replaced on the next lines.
                ItemIDId = acDoc.Database.Insert(String.Empty, localDb, True)

                Dim btrItemID As BlockTableRecord =
                    acTrans.GetObject(ItemIDId, OpenMode.ForWrite)
                btrItemID.Name = "ItemID"
                btrItemID.DowngradeOpen()
                btrItemID.Dispose()

            End Using
            End If

            ' The reference uses the defaults of unit scale and zero rotation at Point.
            Dim ItemIDbRef As BlockReference = New BlockReference(Point, ItemIDId)

            acBlkTblRec.AppendEntity(ItemIDbRef)

            acTrans.AddNewlyCreatedDBObject(ItemIDbRef, True)


            ' Exploding adds copies of the block's entities to model space, and erasing the
            ' reference leaves only those copies. The ItemID definition stays in the block table.
            ItemIDbRef.ExplodeToOwnerSpace()
            ItemIDbRef.Erase()
            acBlkTblRec.DowngradeOpen()
            ' Assigning to the function name sets the return value to True, and this is only
            ' reached after the explode and erase succeed.
            InsertItemID = True

        Catch

        End Try

    End Function


End Class

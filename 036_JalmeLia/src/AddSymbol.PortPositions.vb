Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry

' The port-side sorting of 009 ZalroRia's AddSymbol (the same class), which 036's copy calls.
Partial Public Class AddSymbol

    ''' <summary>
    ''' Sorts the ports nested in a symbol's definition by side. Port extents and line ends are in
    ''' definition coordinates and are moved to world coordinates with the reference's
    ''' BlockTransform. The intersection test runs in definition coordinates, where both already
    ''' live. A port is classified by the first Line or Polyline it touches that settles a side.
    ''' </summary>
    Private Sub CheckPortPositionForBlockReference(ByVal BlkRef As BlockReference, ByVal PortCollection As ObjectIdCollection, ByVal acTrans As Transaction)
        Dim oBlockDef As BlockTableRecord = acTrans.GetObject(BlkRef.BlockTableRecord, OpenMode.ForRead)
        Dim intersectPoint1 As IntPtr = New IntPtr
        Dim intersectPoint2 As IntPtr = New IntPtr
        Dim insertPointPortMaxX As Double = 0.0
        Dim insertPointPortMinX As Double = 0.0
        Dim insertPointPortMaxY As Double = 0.0
        Dim insertPointPortMinY As Double = 0.0
        Dim portId As String
        Dim objectId2 As ObjectId
        Dim ptDictionaryEntry As Point3d = New Point3d
        For Each poid As ObjectId In PortCollection

            Dim bref1 As BlockReference = acTrans.GetObject(poid, OpenMode.ForRead)


            Dim beEnum As BlockTableRecordEnumerator
            insertPointPortMaxX = bref1.GeometryExtentsBestFit.MaxPoint.TransformBy(BlkRef.BlockTransform).X
            insertPointPortMinX = bref1.GeometryExtentsBestFit.MinPoint.TransformBy(BlkRef.BlockTransform).X
            insertPointPortMaxY = bref1.GeometryExtentsBestFit.MaxPoint.TransformBy(BlkRef.BlockTransform).Y
            insertPointPortMinY = bref1.GeometryExtentsBestFit.MinPoint.TransformBy(BlkRef.BlockTransform).Y
            ' For a rotated reference, the Y bounds are swapped by reflecting them about their
            ' sum: min 2 and max 5 give T = 7, then min 5 and max 2.
            If BlkRef.Rotation > 0 Then
                Dim T As Double = insertPointPortMinY + insertPointPortMaxY
                insertPointPortMinY = T - insertPointPortMinY
                insertPointPortMaxY = T - insertPointPortMaxY
            End If
            ' The port id is read from the fourth attribute of the port block, so every PORT block
            ' must carry at least four attributes.
            objectId2 = bref1.AttributeCollection(3)
            portId = CType(acTrans.GetObject(objectId2, OpenMode.ForRead), DBText).TextString.Trim
            beEnum = oBlockDef.GetEnumerator()
            While beEnum.MoveNext()
                Dim obj As DBObject = acTrans.GetObject(beEnum.Current, OpenMode.ForRead)
                If TypeOf obj Is Line Or TypeOf obj Is Polyline Then
                    ' Declared as Object so Line and Polyline share the late-bound IntersectWith,
                    ' StartPoint and EndPoint calls.
                    Dim ll As Object = obj
                    Dim pts As New Point3dCollection
                    ll.IntersectWith(bref1, Intersect.OnBothOperands, pts, intersectPoint1, intersectPoint2)
                    If pts.Count > 0 Then
                        Dim startPoint As Point3d = ll.StartPoint.TransformBy(BlkRef.BlockTransform)
                        Dim endPoint As Point3d = ll.EndPoint.TransformBy(BlkRef.BlockTransform)

                        'top and Bottom position
                        If Math.Abs((startPoint.X - endPoint.X)) <= 0.1 Then
                            ' A vertical line has X ends within 0.1. The port is top when its
                            ' upper bound lies above both ends and bottom when its lower bound
                            ' lies below both. Example: a line from Y 0 to 10 and a port spanning
                            ' Y 9 to 12 make a top port. Horizontal lines decide right or left the
                            ' same way along X.
                            If insertPointPortMaxY > startPoint.Y And insertPointPortMaxY > endPoint.Y Then
                                ptDictionaryEntry = bref1.Position.TransformBy(BlkRef.BlockTransform)
                                TopPortsDictionary.Add(ptDictionaryEntry, portId)
                                Exit While

                            ElseIf insertPointPortMinY < startPoint.Y And insertPointPortMinY < endPoint.Y Then
                                ptDictionaryEntry = bref1.Position.TransformBy(BlkRef.BlockTransform)
                                BottomPortsDictionary.Add(ptDictionaryEntry, portId)
                                Exit While
                            End If

                        Else
                            'Right and Left Postion
                            If Math.Abs(startPoint.Y - endPoint.Y) <= 0.1 Then
                                If insertPointPortMaxX > startPoint.X And insertPointPortMaxX > endPoint.X Then

                                    ptDictionaryEntry = bref1.Position.TransformBy(BlkRef.BlockTransform)
                                    RightPortsDictionary.Add(ptDictionaryEntry, portId)
                                    Exit While
                                ElseIf insertPointPortMinX < startPoint.X And insertPointPortMinX < endPoint.X Then
                                    ptDictionaryEntry = bref1.Position.TransformBy(BlkRef.BlockTransform)
                                    LeftPortsDictionary.Add(ptDictionaryEntry, portId)
                                    Exit While
                                End If
                            End If

                        End If
                    End If
                End If
            End While

        Next

    End Sub

    ''' <summary>
    ''' Same classification as CheckPortPositionForBlockReference, but for loose geometry. Ports and
    ''' lines are already in world coordinates, the lines come from the selection itself, and the
    ''' first line that settles a side ends the search for that port.
    ''' </summary>
    Private Sub CheckPortPositionForExplodedBlock(ByVal PortCollection As ObjectIdCollection, ByVal acTrans As Transaction, ByVal SelectedEntities As ObjectId())

        Dim intersectPoint1 As IntPtr = New IntPtr
        Dim intersectPoint2 As IntPtr = New IntPtr
        Dim insertPointPortMaxX As Double = 0.0
        Dim insertPointPortMinX As Double = 0.0
        Dim insertPointPortMaxY As Double = 0.0
        Dim insertPointPortMinY As Double = 0.0
        Dim portId As String
        Dim objectId2 As ObjectId

        For Each oPortObject As ObjectId In PortCollection
            Dim bref1 As BlockReference = acTrans.GetObject(oPortObject, OpenMode.ForRead)
            insertPointPortMaxX = bref1.GeometryExtentsBestFit.MaxPoint.X
            insertPointPortMinX = bref1.GeometryExtentsBestFit.MinPoint.X
            insertPointPortMaxY = bref1.GeometryExtentsBestFit.MaxPoint.Y
            insertPointPortMinY = bref1.GeometryExtentsBestFit.MinPoint.Y
            ' As in the block version, the fourth attribute supplies the port id.
            objectId2 = bref1.AttributeCollection(3)
            portId = CType(acTrans.GetObject(objectId2, OpenMode.ForRead), DBText).TextString.Trim

            For Each obj As ObjectId In SelectedEntities
                Dim obj1 As DBObject = acTrans.GetObject(obj, OpenMode.ForRead)

                If TypeOf obj1 Is Line Or TypeOf obj1 Is Polyline Then
                    Dim ll As Object = obj1

                    Dim pts As New Point3dCollection
                    ll.IntersectWith(bref1, Intersect.OnBothOperands, pts, intersectPoint1, intersectPoint2)

                    If pts.Count > 0 Then

                        Dim startPoint As Point3d = ll.StartPoint
                        Dim endPoint As Point3d = ll.EndPoint

                        'top and Bottom position
                        If Math.Abs((startPoint.X - endPoint.X)) <= 0.1 Then
                            If insertPointPortMaxY > startPoint.Y And insertPointPortMaxY > endPoint.Y Then
                                TopPortsDictionary.Add(bref1.Position, portId)
                                Exit For
                            ElseIf insertPointPortMinY < startPoint.Y And insertPointPortMinY < endPoint.Y Then
                                BottomPortsDictionary.Add(bref1.Position, portId)
                                Exit For
                            End If
                        Else
                            'Right and Left Postion
                            If Math.Abs(startPoint.Y - endPoint.Y) <= 0.1 Then
                                If insertPointPortMaxX > startPoint.X And insertPointPortMaxX > endPoint.X Then
                                    RightPortsDictionary.Add(bref1.Position, portId)
                                    Exit For
                                ElseIf insertPointPortMinX < startPoint.X And insertPointPortMinX < endPoint.X Then
                                    LeftPortsDictionary.Add(bref1.Position, portId)
                                    Exit For
                                End If
                            End If

                        End If
                    End If
                End If
            Next

        Next
    End Sub

End Class

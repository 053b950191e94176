' Reshapes connection lines of the current drawing; acDoc is read again on every use.
' JoinConnections merges lines inside one transaction and, after committing, reruns
' UpdateConnectionInfo on every surviving line in its own transaction.
' ChangeToRightAngleConnection only inserts corner vertices and leaves the stored end data as it
' is.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry

Namespace Global.HyDrawCAD_Connections

    ''' <summary>Reshapes connection lines of the active drawing.</summary>
    Public Class ModifyConnection

        Private ReadOnly Property acDoc As Document
            Get
                Return Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
            End Get
        End Property

        ''' <summary>
        ''' Joins the lines of the set that meet end to end into one line, as long as no third line
        ''' of the set meets that point. With bJumper the ends may lie a jumper gap apart.
        ''' </summary>
        Public Sub JoinConnections(ByVal oLineIDs As ObjectIdCollection, ByVal bJumper As Boolean)
            ' With a jumper the tolerance is ten times wider: 0.1 instead of 0.01.
            Dim dTolerance As Double = If(bJumper, 10 * ConnectTolerance, ConnectTolerance)
            Dim oJoined As New List(Of ObjectId)
            Using acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction()
                Dim oLines As List(Of Polyline) = oLineIDs.Cast(Of ObjectId)().Select(Function(i) TryCast(acTrans.GetObject(i, OpenMode.ForWrite), Polyline)).Where(Function(p) p IsNot Nothing AndAlso ConnectionsManager.IsConnectionLine(p)).ToList()
                ' After each merge the search restarts, because the list has changed; it ends when
                ' a full pass finds no pair. For example, with A's end at B's start and B's end at
                ' C's start, A first absorbs B, then on the next pass absorbs C.
                Dim bFound As Boolean = True
                While bFound
                    bFound = False
                    For Each oFirst As Polyline In oLines
                        For Each oSecond As Polyline In oLines
                            If oFirst Is oSecond Then Continue For
                            ' Only an end meeting a start is joined. Two lines meeting end to end,
                            ' or start to start, stay apart.
                            If oFirst.EndPoint.DistanceTo(oSecond.StartPoint) > dTolerance Then Continue For
                            Dim pt As Point3d = oFirst.EndPoint
                            ' The count includes the pair itself, so more than 2 means a third
                            ' line of the set touches that point, and the branch is kept.
                            If oLines.Where(Function(p) p.StartPoint.DistanceTo(pt) <= dTolerance OrElse p.EndPoint.DistanceTo(pt) <= dTolerance).Count() > 2 Then Continue For
                            ' Vertex 0 of the second line is skipped because it lies on the first
                            ' line's end; with a jumper gap, the first line's end runs straight to
                            ' the second's vertex 1. Bulges and widths are added as 0.
                            For i As Integer = 1 To oSecond.NumberOfVertices - 1
                                oFirst.AddVertexAt(oFirst.NumberOfVertices, oSecond.GetPoint2dAt(i), 0, 0, 0)
                            Next
                            oSecond.Erase()
                            ' Removing the erased line keeps it out of later matching and out of
                            ' the refresh list.
                            oLines.Remove(oSecond)
                            bFound = True
                            Exit For
                        Next
                        If bFound Then Exit For
                    Next
                End While
                ' Lines that were never joined are refreshed as well.
                oJoined.AddRange(oLines.Select(Function(p) p.ObjectId))
                acTrans.Commit()
            End Using
            For Each oId As ObjectId In oJoined
                Using acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction()
                    ConnectionsManager.UpdateConnectionInfo(acTrans.GetObject(oId, OpenMode.ForWrite), acDoc)
                    acTrans.Commit()
                End Using
            Next
        End Sub

        ''' <summary>
        ''' Makes every slanted segment of the line two segments at a right angle, going first
        ''' along X and then along Y.
        ''' </summary>
        Public Sub ChangeToRightAngleConnection(ByVal oLineID As ObjectId)
            Using acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction()
                Dim oLine As Polyline = acTrans.GetObject(oLineID, OpenMode.ForWrite)
                ' Going backwards means an insert at i+1 never shifts the segments still to be
                ' visited. For example, (0,0)-(4,3) becomes (0,0)-(4,0)-(4,3). A segment within
                ' ConnectTolerance on either axis counts as straight and is left as it is.
                For i As Integer = oLine.NumberOfVertices - 2 To 0 Step -1
                    Dim p1 As Point2d = oLine.GetPoint2dAt(i)
                    Dim p2 As Point2d = oLine.GetPoint2dAt(i + 1)
                    If Math.Abs(p1.X - p2.X) > ConnectTolerance AndAlso Math.Abs(p1.Y - p2.Y) > ConnectTolerance Then
                        oLine.AddVertexAt(i + 1, New Point2d(p2.X, p1.Y), 0, 0, 0)
                    End If
                Next
                acTrans.Commit()
            End Using
        End Sub

    End Class

End Namespace

Imports System.Windows.Forms
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports System
Imports Autodesk.AutoCAD.EditorInput
Imports System.Windows.Forms.Design
Imports System.Math
Imports System.Linq
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Imports HyDrawCAD_Connections
Imports VestLocalization

Imports HyDrawCAD2024_Utility
Imports System.Security.Cryptography
Imports HyDrawSystem
Partial Public Class SchematicCheck
    Inherits System.Windows.Forms.Form


#Region " Ports"


    ''' <summary>
    ''' Sends each collected symbol to one of the two port checks, skipping envelopes; each check
    ''' opens its own nested transaction inside this outer one.
    ''' </summary>
    Private Sub CheckSymbolsConnection()
        Dim acTrans As Transaction
        acTrans = oDoc.Database.TransactionManager.StartTransaction
        Using acTrans
            Try
                Dim TotalSymbols As Integer = BlkRefCollection.Count

                ' Runs from 1 to Count because the Collection is one-based; an empty collection
                ' runs no passes.
                For j As Integer = 1 To TotalSymbols

                    If oSymbolproperty.IsEnvelope(BlkRefCollection.Item(j)) = False Then

                        ' Ordinary components get a check of every port, while a port symbol gets
                        ' a single check on the one port that GetPositionOfPort picks.
                        If oSymbolproperty.IsPortSymbol(BlkRefCollection.Item(j)) = False Then
                            CheckSymbolPortConnection(BlkRefCollection.Item(j))
                        Else
                            CheckExternalPortConnection(BlkRefCollection.Item(j))
                        End If
                    End If
                Next
                acTrans.Commit()
            Catch
                ' Any failure in any symbol aborts the outer transaction and stops the loop, so
                ' symbols after the failing one are not checked.
                acTrans.Abort()
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' Marks each nested PORT of a component that has no connection line, no linked internal port
    ''' and no terminator at its spot, unless its drawing position lies on the shape's bounding box.
    ''' </summary>
    Private Sub CheckSymbolPortConnection(ByVal blkRef As BlockReference)

        'This function checks the port connection for Symbols

        If ChkComponents.Checked = True Then
            Dim acTrans As Transaction
            acTrans = oDoc.Database.TransactionManager.StartTransaction
            Using acTrans
                Try
                    Dim acBlkTblRec As BlockTableRecord
                    ' The nested ports and terminators are read from the block definition, so
                    ' their positions are in block coordinates until transformed by the
                    ' reference's BlockTransform.
                    acBlkTblRec = acTrans.GetObject(blkRef.BlockTableRecord, OpenMode.ForRead)

                    'Step through the Block table record

                    Dim acBlkTblRecEnum As BlockTableRecordEnumerator = acBlkTblRec.GetEnumerator()

                    'Create an ObjectId Collection
                    Dim SelSetObjId As New ObjectIdCollection

                    'Improved Performance
                    Dim acEnt As DBObject
                    ' Terminator ids are gathered in a first walk over the definition, so each port
                    ' is tested against every terminator whatever the entity order.
                    For Each entId As ObjectId In acBlkTblRec
                        Dim termBlkRef As BlockReference = TryCast(acTrans.GetObject(entId, OpenMode.ForRead), BlockReference)
                        If termBlkRef IsNot Nothing Then
                            Dim termName As String = termBlkRef.Name.ToLowerInvariant
                            If termName = "portterminator" Or termName = "hydrawterminator" Or termName = "isoportterminator" Then
                                SelSetObjId.Add(termBlkRef.ObjectId)
                            End If
                        End If
                    Next
                    While (acBlkTblRecEnum.MoveNext())

                        acEnt = acTrans.GetObject(acBlkTblRecEnum.Current, OpenMode.ForRead)

                        'Get each Entity
                        Dim PortBlkRef As BlockReference

                        If (TypeOf (acEnt) Is BlockReference) Then

                            PortBlkRef = acEnt
                            'For finding the isoport block reference from the symbol

                            If PortBlkRef.Name.ToLowerInvariant = "portterminator" Or PortBlkRef.Name.ToLowerInvariant = "hydrawterminator" Or PortBlkRef.Name.ToLowerInvariant = "isoportterminator" Then
                                ' Matching is case-insensitive; these three terminator names are
                                ' the ones that count as internal terminators.
                                If Not SelSetObjId.Contains(PortBlkRef.ObjectId) Then SelSetObjId.Add(PortBlkRef.ObjectId)
                            End If

                            If PortBlkRef.Name.ToUpper = SymbolPortBlockName Then

                                ' Port position in drawing coordinates; for example, a port at
                                ' (1,0) in a reference inserted at (10,5) with no rotation or
                                ' scale gives (11,5).
                                Dim pt1 As Point3d = PortBlkRef.Position.TransformBy(blkRef.BlockTransform)
                                Dim IsPortConnectedToInternalPort As Boolean = False
                                IsPortConnectedToInternalPort = IsInsideSymbolPortConnected(acTrans, PortBlkRef, SelSetObjId)


                                'Check inside the point if there is terminator
                                Dim IsTermPresent As Boolean = False
                                IsTermPresent = chcekterminatorInsidesymbol(blkRef, PortBlkRef)

                                'To distinguish between component number of Port and Symbol-Start

                                If IsSymbolPortConnected(blkRef, PortBlkRef, oConnections) = False And IsPortConnectedToInternalPort = False And IsTermPresent = False Then

                                    ' A port whose drawing position falls on the symbol's bounding
                                    ' box is not flagged, even when all three connection tests
                                    ' fail.
                                    If IsPointOnShapeBoundingBox(blkRef, pt1.X, pt1.Y) = False Then
                                        InsertErrorDot(blkRef.ObjectId, PortBlkRef.ObjectId)
                                    End If


                                End If

                                'To distinguish between component number of Port and Symbol-End
                            End If
                        End If
                    End While

                    ' The transaction only reads objects; error dots are added by InsertErrorDot
                    ' in their own transactions.
                    acTrans.Commit()
                Catch ex As System.Exception
                    acTrans.Abort()
                End Try
            End Using
        End If
    End Sub

    ''' <summary>
    ''' Handles a symbol that is itself a port: it records all nested PORT positions, picks one as
    ''' the internal port, and flags that port when it has no connection.
    ''' </summary>
    Private Sub CheckExternalPortConnection(ByVal blkRef As BlockReference)

        'External Port connection

        If ChkPorts.Checked = True Then

            Dim acTrans As Transaction
            acTrans = oDoc.Database.TransactionManager.StartTransaction
            Using acTrans
                Try
                    Dim acBlkTblRec As BlockTableRecord
                    acBlkTblRec = acTrans.GetObject(blkRef.BlockTableRecord, OpenMode.ForRead)

                    'Step through the Block table record

                    Dim acBlkTblRecEnum As BlockTableRecordEnumerator = acBlkTblRec.GetEnumerator()

                    'Create an ObjectId Collection
                    Dim SelSetObjId As New ObjectIdCollection

                    'Get each Entity
                    Dim PortBlkRef As BlockReference
                    ' These two flags are overwritten for every PORT found, and are worked out again
                    ' for the chosen port before the final test.
                    Dim IsPortConnectedToInternalPort As Boolean = False
                    Dim IsTerminatorAvilableinsidePort As Boolean = False
                    Dim OPostion As Point3d = Point3d.Origin

                    ' Keyed by port id in insertion order, since GetPositionOfPort pairs the first
                    ' two values with the first two keys by position.
                    Dim oDictionary As New Dictionary(Of ObjectId, Point3d)
                    Dim ObjectIdForInternalPort As ObjectId = Nothing

                    'Improved Performance
                    Dim acEnt As DBObject
                    While (acBlkTblRecEnum.MoveNext())
                        acEnt = acTrans.GetObject(acBlkTblRecEnum.Current, OpenMode.ForRead)

                        If (TypeOf (acEnt) Is BlockReference) Then

                            PortBlkRef = acEnt
                            'For finding the isoport block reference from the symbol

                            If PortBlkRef.Name.ToLowerInvariant = "portterminator" Or PortBlkRef.Name.ToLowerInvariant = "hydrawterminator" Or PortBlkRef.Name.ToLowerInvariant = "isoportterminator" Then
                                SelSetObjId.Add(PortBlkRef.ObjectId)
                            End If

                            If PortBlkRef.Name.ToUpper = SymbolPortBlockName Then
                                Dim pt1 As Point3d = PortBlkRef.Position.TransformBy(blkRef.BlockTransform)

                                oDictionary.Add(PortBlkRef.ObjectId, PortBlkRef.Position.TransformBy(blkRef.BlockTransform))

                                IsPortConnectedToInternalPort = IsInsideSymbolPortConnected(acTrans, PortBlkRef, SelSetObjId)

                                'Check inside the point if there is terminator
                                IsTerminatorAvilableinsidePort = chcekterminatorInsidesymbol(blkRef, PortBlkRef)

                            End If
                        End If
                    End While
                    ' OPostion is passed by value, so only ObjectIdForInternalPort comes back to
                    ' this method.
                    GetPositionOfPort(oDictionary, OPostion, blkRef, ObjectIdForInternalPort)

                    ' The chosen id stays null when no orientation branch assigns it, and then
                    ' nothing is flagged.
                    If ObjectIdForInternalPort.IsNull = False Then
                        PortBlkRef = acTrans.GetObject(ObjectIdForInternalPort, OpenMode.ForRead)
                        IsPortConnectedToInternalPort = IsInsideSymbolPortConnected(acTrans, PortBlkRef, SelSetObjId)
                        IsTerminatorAvilableinsidePort = chcekterminatorInsidesymbol(blkRef, PortBlkRef)
                        If IsSymbolPortConnected(blkRef, PortBlkRef, oConnections) = False And IsPortConnectedToInternalPort = False And IsTerminatorAvilableinsidePort = False Then

                            InsertErrorDot(blkRef.ObjectId, PortBlkRef.ObjectId)
                        End If
                    End If

                    acTrans.Commit()
                Catch ex As System.Exception
                    acTrans.Abort()
                End Try
            End Using

        End If
    End Sub

    ''' <summary>
    ''' Chooses which of the first one or two ports is the internal one, using an orientation from
    ''' the block's "EnvelopeData" xdata or, when there is none, from the ports' relative positions.
    ''' </summary>
    Private Sub GetPositionOfPort(ByVal oPointColl As Dictionary(Of ObjectId, Point3d), ByVal OPostion As Point3d, ByVal blkref As BlockReference, ByRef ObjectIdForInternalPort As ObjectId)
        Dim pt1, pt2 As Point3d
        ' Only the first two ports are used; with one port, pt2 keeps its default value of the
        ' origin.
        If oPointColl.Count = 1 Then
            pt1 = oPointColl.Values.ElementAtOrDefault(0)
        ElseIf oPointColl.Count = 2 Then
            pt1 = oPointColl.Values.ElementAtOrDefault(0)
            pt2 = oPointColl.Values.ElementAtOrDefault(1)
        End If

        Dim orientation As Integer = 0
        Dim edp As ResultBuffer = blkref.GetXDataForApplication("EnvelopeData")
        If Not (edp Is Nothing) Then
            For Each value As TypedValue In edp
                ' Takes the first value with type code 1040 and truncates it to an integer; an
                ' orientation outside 0, 1, 2 and 4 selects no port.
                If (value.TypeCode = 1040) Then
                    orientation = CInt(value.Value)
                    Exit For
                End If
            Next
        Else
            ' Ports whose X values differ by less than 0.1 count as vertical: (5,0) and (5.05,3)
            ' give orientation 0, while (0,0) and (3,0) give 4.
            If Abs(pt1.X - pt2.X) < 0.1 Then
                If pt1.Y < pt2.Y Then
                    orientation = 0
                Else
                    orientation = 1
                End If
            Else
                If pt1.X < pt2.X Then
                    orientation = 4
                Else
                    orientation = 2
                End If
            End If
        End If

        ' Orientation 0 picks the lower port and 1 the upper; 2 picks the one with the larger X
        ' and 4 the one with the smaller.
        Dim secondKeyIndex As Integer = Math.Min(1, oPointColl.Count - 1)
        If orientation = 0 Then
            If pt1.Y > pt2.Y Then
                OPostion = pt2
                ObjectIdForInternalPort = oPointColl.Keys.ElementAtOrDefault(secondKeyIndex)
            Else
                OPostion = pt1
                ObjectIdForInternalPort = oPointColl.Keys.ElementAtOrDefault(0)
            End If
        ElseIf orientation = 1 Then
            If pt1.Y > pt2.Y Then
                OPostion = pt1
                ObjectIdForInternalPort = oPointColl.Keys.ElementAtOrDefault(0)
            Else
                OPostion = pt2
                ObjectIdForInternalPort = oPointColl.Keys.ElementAtOrDefault(secondKeyIndex)
            End If
        ElseIf orientation = 2 Then
            If pt1.X > pt2.X Then
                OPostion = pt1
                ObjectIdForInternalPort = oPointColl.Keys.ElementAtOrDefault(0)
            Else
                OPostion = pt2
                ObjectIdForInternalPort = oPointColl.Keys.ElementAtOrDefault(secondKeyIndex)
            End If
        ElseIf orientation = 4 Then
            If pt1.X > pt2.X Then
                OPostion = pt2
                ObjectIdForInternalPort = oPointColl.Keys.ElementAtOrDefault(secondKeyIndex)
            Else
                OPostion = pt1
                ObjectIdForInternalPort = oPointColl.Keys.ElementAtOrDefault(0)
            End If
        End If
    End Sub

    Private Function CalculateDistance(ByVal point1 As Point3d, ByVal point2 As Point3d) As Double
        Return Sqrt((point2.X - point1.X) ^ 2 + (point2.Y - point1.Y) ^ 2 + (point2.Z - point1.Z) ^ 2)
    End Function

    ''' <summary>
    ''' Returns the plain average of the vertex positions, so the square (0,0), (2,0), (2,2), (0,2)
    ''' gives (1,1); bulges are ignored.
    ''' </summary>
    Private Function GetPolylineCenter(ByVal polyline As Polyline) As Point3d

        Dim sumX As Double = 0.0
        Dim sumY As Double = 0.0
        Dim sumZ As Double = 0.0
        Dim vertexCount As Integer = polyline.NumberOfVertices

        For i As Integer = 0 To vertexCount - 1
            Dim vertex As Point3d = polyline.GetPoint3dAt(i)
            sumX += vertex.X
            sumY += vertex.Y
            sumZ += vertex.Z
        Next

        ' With no vertices the Double divisions are 0/0 and every coordinate is NaN.
        Dim center As New Point3d(sumX / vertexCount, sumY / vertexCount, sumZ / vertexCount)
        Return center
    End Function

    ''' <summary>
    ''' Lists only the nested references named ISOPORTTERMINATOR (any case); a failure during the
    ''' walk returns whatever was gathered up to that point.
    ''' </summary>
    Private Function IsSymbolHasTerminators(ByVal acTrans As Transaction, ByVal blkref As BlockReference) As ObjectIdCollection
        Dim oIsoPortterGuid As New ObjectIdCollection
        Try
            Dim oPoisition As New Point3d
            Dim acBlkTblRec As BlockTableRecord
            acBlkTblRec = acTrans.GetObject(blkref.BlockTableRecord, OpenMode.ForRead)
            Dim acBlkTblRecEnum As BlockTableRecordEnumerator = acBlkTblRec.GetEnumerator()
            Dim acEnt As DBObject
            While (acBlkTblRecEnum.MoveNext())
                acEnt = acTrans.GetObject(acBlkTblRecEnum.Current, OpenMode.ForRead)
                'Get each Entity
                Dim Isoporterm As BlockReference
                If (TypeOf (acEnt) Is BlockReference) Then
                    Isoporterm = acEnt
                    If Isoporterm.Name.ToUpperInvariant = "ISOPORTTERMINATOR" Then
                        oPoisition = Isoporterm.Position.TransformBy(blkref.BlockTransform)
                        oIsoPortterGuid.Add(Isoporterm.ObjectId)
                    End If
                End If
            End While
        Catch

        End Try
        Return oIsoPortterGuid
    End Function
    ''' <summary>
    ''' Returns True when a connection line records this port on this symbol at either end, or when
    ''' any HyDrawTerminator-tagged entity crosses a small circle around the port's drawing
    ''' position.
    ''' </summary>
    Function IsSymbolPortConnected(ByVal SymbolBlk As BlockReference, ByVal PortBlockRef As BlockReference) As Boolean

        Dim IsPortConnected As Boolean = False
        'Code modified because it was freezing
        Dim acTrans As Transaction

        acTrans = oDoc.Database.TransactionManager.StartTransaction
        Dim oColl As New Point3dCollection
        Dim oConn As HyDrawCAD_Connections.Connection

        Using acTrans
            Try
                Dim oNIntptr As New IntPtr

                ' Reloaded on every call, which also refreshes the shared field used by the
                ' loose-end check.
                oConnections = HyDrawCAD_Connections.ConnectionsManager.GetAllConnections(oDoc)
                Dim pt1 As Point3d = PortBlockRef.Position.TransformBy(SymbolBlk.BlockTransform)

                'ErrorDot appeared on Connection line, as connection line
                'is touching symbol's port.
                Using CircleOnTerminator As New Circle(pt1, Vector3d.ZAxis, 0.01) '0.01 was taken as radius

                ' Both the port id and the symbol id must match on the same end; a match on the
                ' port alone is not enough.
                For Each oConn In oConnections.Connections.Values
                    If oConn.EndConnectedToPortID.Equals(PortBlockRef.ObjectId) And oConn.EndConnectedToSymbolID.Equals(SymbolBlk.ObjectId) Then
                        IsPortConnected = True
                        Exit For
                    End If
                    If oConn.StartConnectedToPortID.Equals(PortBlockRef.ObjectId) And oConn.StartConnectedToSymbolID.Equals(SymbolBlk.ObjectId) Then
                        IsPortConnected = True
                        Exit For
                    End If
                Next

                'ErrorDot appeared on Connection line, as connection line
                'is touching symbol's port.
                If IsPortConnected = False Then

                    ' The drawing-wide terminator search runs once; a terminator added after the
                    ' first search is not seen by later calls.
                    If TerminatorsID Is Nothing Then
                        'Select All the isoportterminators in the drawing
                        TerminatorsID = New ObjectIdCollection
                        Dim acSSet As SelectionSet
                        Dim acSSPrompt As PromptSelectionResult

                        Dim acSSCodes(0) As TypedValue
                        ' Selects every entity carrying xdata registered to the application
                        ' "HyDrawTerminator".
                        acSSCodes.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "HyDrawTerminator"), 0)
                        Dim acFilter = New SelectionFilter(acSSCodes)

                        ' When nothing matches, the result value is Nothing, so the collection
                        ' stays empty.
                        acSSPrompt = oDoc.Editor.SelectAll(acFilter)

                        acSSet = acSSPrompt.Value

                        If Not (acSSet Is Nothing) Then
                            Dim acIds() As ObjectId = acSSet.GetObjectIds()
                            For Each acIdtem As ObjectId In acIds
                                TerminatorsID.Add(acIdtem)
                            Next
                        End If
                    End If

                    ' Each tagged entity is tested against the circle of radius 0.01 drawn at the
                    ' port position, and any intersection counts as connected.
                    For Each TermID As ObjectId In TerminatorsID
                        'Get the blockreference of each Terminator
                        Dim OTerminator As BlockReference = TryCast(acTrans.GetObject(TermID, OpenMode.ForRead), BlockReference)
                        If OTerminator Is Nothing Then Continue For

                        'Selection set has many objects including sideboard , Envelope etc
                        'Check only for the Terminator blockreference
                        OTerminator.IntersectWith(CircleOnTerminator, Intersect.OnBothOperands, oColl, oNIntptr, oNIntptr)
                        If oColl.Count > 0 Then
                            IsPortConnected = True
                            Exit For
                        End If
                    Next
                End If
                End Using

                acTrans.Commit()
            Catch
                acTrans.Abort()
            End Try
        End Using
        Return IsPortConnected
    End Function

    ''' <summary>
    ''' Flags each connection end that is attached to neither another connection nor a symbol,
    ''' placing the dot at the matching polyline end point.
    ''' </summary>
    Private Sub CheckForUnconnectedConnectionLines()
        Dim acTrans As Transaction
        acTrans = oDoc.Database.TransactionManager.StartTransaction
        Using acTrans
            Dim oPolyline As Polyline

            Try
                ' Uses the connections last loaded by IsSymbolPortConnected, so at least one port
                ' test must run first.
                For Each oConn As MConnections.Connection In oConnections.Connections.Values

                    ' The start and end are checked separately, so a line that is loose at both
                    ' ends gets two dots.
                    If oConn.isStartContsToConnection = False Then
                        If oConn.isStartContsToSymbol = False Then
                            oPolyline = acTrans.GetObject(oConn.ObjectId, OpenMode.ForRead)
                            InsertErrorDot(oPolyline.StartPoint)
                        End If
                    End If

                    If oConn.isEndContsToConnection = False Then
                        If oConn.isEndContsToSymbol = False Then
                            oPolyline = acTrans.GetObject(oConn.ObjectId, OpenMode.ForRead)
                            InsertErrorDot(oPolyline.EndPoint)
                        End If
                    End If
                Next
                acTrans.Commit()
            Catch ex As System.Exception
                acTrans.Abort()
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' Inserts one error dot at the given point, defining the dot block from ErrorDot.dwg beside
    ''' the add-in on first use and scaling it to the drawing units.
    ''' </summary>
    Public Sub InsertErrorDot(ByVal oPoint As Point3d)
        Dim strBlockname As String = "SchematicCheckErrorDot"
        Dim oUtility As New CUtility
        Dim strCADFilePath As String = My.Application.Info.DirectoryPath + "\ErrorDot.dwg"
        ' Without the source drawing, only a localized message is written and no dot is placed.
        If Not System.IO.File.Exists(strCADFilePath) Then
            oDoc.Editor.WriteMessage(oResManager.GetString("ErrorFlagDrawingNotExist") & vbLf)
            Exit Sub
        End If

        Dim oTrans As Transaction = oDoc.Database.TransactionManager.StartTransaction()
        ' The document is locked for writing while the dot is added, and the lock is released in
        ' Finally whether the insert succeeds or fails.
        Dim oCurrentDocLock As DocumentLock = oDoc.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
        Dim oSettings As HyDrawCAD2024_Utility.Settings = CUtility.ReadData(oDoc)
        Dim dScalingFactor As Double
        ' The dot is drawn in millimetres: inch drawings get a scale of Math.Round(1/25.4, 6), which
        ' is 0.03937; metric ones get 1.
        If (oSettings.DrawingUnit = Settings.EnumUnitType.Imperial) Then
            dScalingFactor = Math.Round((1 / 25.4), 6)

        Else
            dScalingFactor = 1
        End If

        Using oTrans
            Try

                Dim oBlockTable As BlockTable = oTrans.GetObject(oDoc.Database.BlockTableId, OpenMode.ForRead)
                Dim oBlockTableRecord As BlockTableRecord = oTrans.GetObject(oBlockTable(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
                Dim oBlockReference As BlockReference
                Dim oBTID As ObjectId
                ' Reusing the named block means the dot drawing is imported at most once per
                ' drawing.
                If oBlockTable.Has(strBlockname) Then
                    'block with the name exist , then insert a block reference
                    Dim oBTR As BlockTableRecord = oTrans.GetObject(oBlockTable(strBlockname), OpenMode.ForRead)
                    oBTID = oBTR.Id
                Else
                    'block Is Not present In the drawing,
                    'import it From the drawing file.
                    Using oCadDb As New Database(False, True)
                        oCadDb.ReadDwgFile(strCADFilePath, IO.FileShare.Read, True, "")
                        ' Inserting with an empty name brings the whole dot drawing in as a new block
                        ' definition, which is then renamed so later calls find it with Has.
                        oBTID = oDoc.Database.Insert(String.Empty, oCadDb, True)
                    End Using
                    Dim newBTR As BlockTableRecord = oTrans.GetObject(oBTID, OpenMode.ForWrite)
                    newBTR.Name = strBlockname
                    newBTR.Dispose()

                End If
                'Create a Blockreference object
                oBlockReference = New BlockReference(oPoint, oBTID)
                ' A single Scale3d value scales the dot uniformly in X, Y and Z.
                oBlockReference.ScaleFactors = New Scale3d(dScalingFactor)

                oBlockTableRecord.AppendEntity(oBlockReference)
                oTrans.AddNewlyCreatedDBObject(oBlockReference, True)
                ' The xdata is attached inside the same transaction, so an aborted insert leaves
                ' neither the dot nor its xdata.
                AddXdataToErrorDot(oTrans, oBlockReference)
                oTrans.Commit()
            Catch
                oTrans.Abort()
            Finally
                oCurrentDocLock.Dispose()
            End Try
        End Using
    End Sub

#End Region

End Class

' Builds a map of a drawing's connection polylines, each read through ConnectionsManager, and
' links those lines to one another. ReadConnections clears the map and reads either the given ids
' or all of model space in one open-close transaction. A second pass then records, on each target
' line, which lines start or end on it. GetConnectedConnections rereads the whole model space
' before matching line ends to a symbol. GetConnectedConnectionsForPort takes that result and
' appends a port name to each entry, so every call discards what earlier reads stored.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices

Namespace Global.HyDrawCAD_Connections

    ''' <summary>
    ''' The connection lines of a drawing keyed by ObjectId, as their XData joins them, with each
    ''' line's FromConnectsId/ToConnectsId filled from the lines that meet it.
    ''' </summary>
    Public Class Connections
        Inherits Dictionary(Of ObjectId, Connection)

        ''' <summary>
        ''' The document whose database ReadConnections and GetConnectedConnections read from.
        ''' </summary>
        Private ReadOnly acDocument As Document

        Public Sub New(ByVal oDocument As Document)
            acDocument = oDocument
        End Sub

        ''' <summary>
        ''' Returns the instance itself, so callers see the same entries the methods fill.
        ''' </summary>
        Public ReadOnly Property Connections As Dictionary(Of ObjectId, Connection)
            Get
                Return Me
            End Get
        End Property

        ''' <summary>Reads the lines among the given ids, or every line of the drawing.</summary>
        Public Sub ReadConnections(Optional ByVal objectIdColl As ObjectIdCollection = Nothing)
            Clear()
            Dim db As Database = acDocument.Database
            Using acTrans As Transaction = db.TransactionManager.StartOpenCloseTransaction()
                ' Typed as IEnumerable so one loop can walk either an ObjectIdCollection or the
                ' model-space BlockTableRecord, whose enumeration yields its entity ids.
                Dim ids As IEnumerable = objectIdColl
                If ids Is Nothing Then
                    Dim oBlkTbl As BlockTable = acTrans.GetObject(db.BlockTableId, OpenMode.ForRead)
                    ids = CType(acTrans.GetObject(oBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForRead), BlockTableRecord)
                End If
                For Each oId As ObjectId In ids
                    ' ContainsKey drops a repeated id in the given collection, so Add never meets
                    ' a duplicate key.
                    If oId.IsNull OrElse oId.IsErased OrElse ContainsKey(oId) Then Continue For
                    Dim oLine As Polyline = TryCast(acTrans.GetObject(oId, OpenMode.ForRead), Polyline)
                    If oLine IsNot Nothing AndAlso ConnectionsManager.IsConnectionLine(oLine) Then
                        Add(oId, ConnectionsManager.ReadConnection(db, oLine))
                    End If
                Next
                acTrans.Commit()
            End Using
            ' Linking runs only after every line is in the map, so a line that points at one read
            ' later is still found. A target outside the read set is skipped.
            For Each oConn As Connection In Values
                If oConn.isStartContsToConnection AndAlso ContainsKey(oConn.StartConnectedToConnectionID) Then
                    Item(oConn.StartConnectedToConnectionID).FromConnectsId.Add(oConn.ObjectId)
                End If
                If oConn.isEndContsToConnection AndAlso ContainsKey(oConn.EndConnectedToConnectionID) Then
                    Item(oConn.EndConnectedToConnectionID).ToConnectsId.Add(oConn.ObjectId)
                End If
            Next
        End Sub

        ''' <summary>The lines with an end on the symbol, each with the end that meets it ("StartPoint" or "EndPoint").</summary>
        Public Function GetConnectedConnections(ByVal SymbolObjID As ObjectId) As Dictionary(Of ObjectId, String)
            ReadConnections()
            Dim oResult As New Dictionary(Of ObjectId, String)
            For Each oConn As Connection In Values
                ' Through ElseIf, a line with both ends on the same symbol is reported once, as
                ' "StartPoint".
                If oConn.isStartContsToSymbol AndAlso oConn.StartConnectedToSymbolID = SymbolObjID Then
                    oResult(oConn.ObjectId) = "StartPoint"
                ElseIf oConn.isEndContsToSymbol AndAlso oConn.EndConnectedToSymbolID = SymbolObjID Then
                    oResult(oConn.ObjectId) = "EndPoint"
                End If
            Next
            Return oResult
        End Function

        ''' <summary>
        ''' The lines with an end on one of the symbol's ports, each as "StartPoint@PORTNAME" or
        ''' "EndPoint@PORTNAME", the port named by its port block's attribute text.
        ''' </summary>
        Public Function GetConnectedConnectionsForPort(ByVal SymbolObjID As ObjectId, ByVal oDocument As Document) As Dictionary(Of ObjectId, String)
            ' That call has just refilled this map, so Item(oId) below finds each result key.
            Dim oResult As Dictionary(Of ObjectId, String) = GetConnectedConnections(SymbolObjID)
            ' Ports are opened from the database of the document passed in here, not from the one
            ' given to the constructor.
            Using acTrans As Transaction = oDocument.Database.TransactionManager.StartOpenCloseTransaction()
                ' Keys are copied to a list because the loop reassigns values of oResult while
                ' walking it.
                For Each oId As ObjectId In oResult.Keys.ToList()
                    Dim oConn As Connection = Item(oId)
                    Dim oPortID As ObjectId = If(oResult(oId) = "StartPoint", oConn.StartConnectedToPortID, oConn.EndConnectedToPortID)
                    Dim portName As String = String.Empty
                    Dim oPort As BlockReference = If(oPortID.IsNull, Nothing, TryCast(acTrans.GetObject(oPortID, OpenMode.ForRead), BlockReference))
                    If oPort IsNot Nothing Then
                        ' Only the first attribute's text names the port. With no port or no
                        ' attributes the entry ends in an empty name, e.g. "EndPoint@".
                        For Each oAttId As ObjectId In oPort.AttributeCollection
                            portName = CType(acTrans.GetObject(oAttId, OpenMode.ForRead), AttributeReference).TextString
                            Exit For
                        Next
                    End If
                    oResult(oId) = oResult(oId) & "@" & portName
                Next
            End Using
            Return oResult
        End Function

    End Class

End Namespace

' Keeps the link data stored on each connection line in step with the drawing. On the update path,
' UpdateConnectionInfo builds fresh Start and End elements and lets FindWhatPointMeets fill each
' one from the geometry of the line's owner block. It then writes the whole XML back into the
' line's XData. On the read path, ReadConnection turns the stored handle values back into
' ObjectIds on a Connection. UpdateSymbolInfo and UpdateSetting only pick lines and rerun
' UpdateConnectionInfo on each, one write transaction per line.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry

Namespace Global.HyDrawCAD_Connections

    ''' <summary>
    ''' Reads and refreshes what each end of a connection line meets. The Update methods work it
    ''' out from the geometry (a port of a symbol first, else another connection line) and store it
    ''' in the line's XData; the Get methods read the stored data.
    ''' </summary>
    Public Class ConnectionsManager

        ''' <summary>
        ''' A symbol can carry the same XData application, so the Polyline test is what separates
        ''' lines from symbols.
        ''' </summary>
        Friend Shared Function IsConnectionLine(ByVal oEntity As Entity) As Boolean
            Return TypeOf oEntity Is Polyline AndAlso oEntity.GetXDataForApplication(ConXdataAppName) IsNot Nothing
        End Function

        ''' <summary>
        ''' With no XData or unparsable XML, only ObjectId is set and every link stays Null and
        ''' False. A missing Start or End element leaves only that end unset. Each is* flag is true
        ''' exactly when its handle resolves.
        ''' </summary>
        Friend Shared Function ReadConnection(ByVal db As Database, ByVal oLine As Polyline) As Connection
            Dim oConn As New Connection With {.ObjectId = oLine.ObjectId}
            Dim oDoc As XDocument = XmlFromBuffer(oLine.GetXDataForApplication(ConXdataAppName))
            If oDoc Is Nothing Then Return oConn
            ' The same code handles both ends; isStart picks the element name and which set of
            ' properties is written.
            For Each isStart As Boolean In {True, False}
                Dim oEnd As XElement = oDoc.Root.Element(If(isStart, "Start", "End"))
                If oEnd Is Nothing Then Continue For
                ' An empty or non-numeric attribute, or a handle the drawing does not have, yields
                ' ObjectId.Null. For example, Symbol="" gives a Null symbol, so the matching
                ' is*ContsToSymbol flag is False.
                Dim oSymbol As ObjectId = HandleToObjectId(db, CStr(oEnd.Attribute("Symbol")))
                Dim oPort As ObjectId = HandleToObjectId(db, CStr(oEnd.Attribute("Port")))
                Dim oOther As ObjectId = HandleToObjectId(db, CStr(oEnd.Attribute("Connection")))
                If isStart Then
                    oConn.isStartContsToSymbol = Not oSymbol.IsNull
                    oConn.StartConnectedToSymbolID = oSymbol
                    oConn.StartConnectedToPortID = oPort
                    oConn.isStartContsToConnection = Not oOther.IsNull
                    oConn.StartConnectedToConnectionID = oOther
                Else
                    oConn.isEndContsToSymbol = Not oSymbol.IsNull
                    oConn.EndConnectedToSymbolID = oSymbol
                    oConn.EndConnectedToPortID = oPort
                    oConn.isEndContsToConnection = Not oOther.IsNull
                    oConn.EndConnectedToConnectionID = oOther
                End If
            Next
            Return oConn
        End Function

        ''' <summary>
        ''' An id that is not a polyline still gives a Connection carrying that id, with no links.
        ''' </summary>
        Public Shared Function GetConnection(ByVal acDoc As Document, ByVal oLineID As ObjectId) As Connection
            Using acTrans As Transaction = acDoc.Database.TransactionManager.StartOpenCloseTransaction()
                Dim oLine As Polyline = TryCast(acTrans.GetObject(oLineID, OpenMode.ForRead), Polyline)
                If oLine Is Nothing Then Return New Connection With {.ObjectId = oLineID}
                Return ReadConnection(acDoc.Database, oLine)
            End Using
        End Function

        ''' <summary>
        ''' The collection's keys are the ObjectIds of the lines, which UpdateSetting opens
        ''' directly.
        ''' </summary>
        Public Shared Function GetAllConnections(ByVal acDoc As Document) As Connections
            Dim oConnections As New Connections(acDoc)
            oConnections.ReadConnections()
            Return oConnections
        End Function

        ''' <summary>The symbol at either end (end first) that is a jumping reference, or Null.</summary>
        Public Shared Function GetConnectionJumpingReference(ByVal acDoc As Document, ByVal acTrans As Transaction, ByVal oLine As Polyline) As ObjectId
            ' The end symbol is tried before the start symbol, so it wins when both ends carry
            ' JumpingReference XData. Only the presence of that XData is checked, inside the
            ' caller's transaction.
            Dim oConn As Connection = ReadConnection(acDoc.Database, oLine)
            For Each oId As ObjectId In {oConn.EndConnectedToSymbolID, oConn.StartConnectedToSymbolID}
                If oId.IsNull Then Continue For
                Dim oSymbol As Entity = acTrans.GetObject(oId, OpenMode.ForRead)
                If oSymbol.GetXDataForApplication("JumpingReference") IsNot Nothing Then Return oId
            Next
            Return ObjectId.Null
        End Function

        ''' <summary>Works out what each end of the line meets now and stores it in its XData.</summary>
        Public Shared Sub UpdateConnectionInfo(ByVal oLine As Polyline, ByVal acDoc As Document)
            Dim db As Database = acDoc.Database
            Using acTrans As Transaction = db.TransactionManager.StartTransaction()
                ' A polyline without readable connection XData is left untouched, so this never
                ' turns a plain polyline into a connection.
                Dim oDoc As XDocument = XmlFromBuffer(oLine.GetXDataForApplication(ConXdataAppName))
                If oDoc Is Nothing Then Return
                Dim oOwner As BlockTableRecord = acTrans.GetObject(oLine.OwnerId, OpenMode.ForRead)
                For Each isStart As Boolean In {True, False}
                    Dim pt As Point3d = If(isStart, oLine.StartPoint, oLine.EndPoint)
                    ' All three attributes start empty, so an end that meets nothing stores ""
                    ' throughout. ReadConnection reads that back as Null links, which drops a
                    ' stale link once the end has moved away.
                    Dim oEnd As New XElement(If(isStart, "Start", "End"), New XAttribute("Symbol", ""), New XAttribute("Port", ""), New XAttribute("Connection", ""))
                    FindWhatPointMeets(acTrans, oOwner, oLine.ObjectId, pt, oEnd)
                    Dim oOld As XElement = oDoc.Root.Element(oEnd.Name)
                    ' The old element is replaced in place, or added when the XML has none yet.
                    If oOld Is Nothing Then oDoc.Root.Add(oEnd) Else oOld.ReplaceWith(oEnd)
                Next
                ' The whole XML is re-chunked into a new buffer; SetXData upgrades the open mode
                ' when the line is only open for read.
                SetXData(oLine, BufferFromXml(oDoc, ConXdataAppName))
                acTrans.Commit()
            End Using
        End Sub

        ''' <summary>
        ''' Scans every entity in the owner block except the line itself and erased ones. A port
        ''' wins: the first port within ConnectTolerance sets Symbol and Port and returns at once,
        ''' leaving Connection "" even if a line was already seen. Otherwise only the first
        ''' connection line found is kept.
        ''' </summary>
        Private Shared Sub FindWhatPointMeets(ByVal acTrans As Transaction, ByVal oOwner As BlockTableRecord, ByVal oLineID As ObjectId, ByVal pt As Point3d, ByVal oEnd As XElement)
            Dim oOnLine As ObjectId = ObjectId.Null
            For Each oId As ObjectId In oOwner
                If oId = oLineID OrElse oId.IsErased Then Continue For
                Dim oEnt As Entity = acTrans.GetObject(oId, OpenMode.ForRead)
                ' A symbol here is a block reference carrying either the connection XData or
                ' JumpingReference XData.
                If TypeOf oEnt Is BlockReference AndAlso (oEnt.GetXDataForApplication(ConXdataAppName) IsNot Nothing OrElse oEnt.GetXDataForApplication("JumpingReference") IsNot Nothing) Then
                    For Each oPort As KeyValuePair(Of ObjectId, Point3d) In GetPortPositions(acTrans, CType(oEnt, BlockReference))
                        If oPort.Value.DistanceTo(pt) <= ConnectTolerance Then
                            oEnd.SetAttributeValue("Symbol", IdToHandle(oId))
                            oEnd.SetAttributeValue("Port", IdToHandle(oPort.Key))
                            Return
                        End If
                    Next
                ElseIf oOnLine.IsNull AndAlso IsConnectionLine(oEnt) Then
                    ' The closest point is taken on the whole other line, so an end touching its
                    ' middle counts. For example, an end at (10,0) and a line from (0,0.005) to
                    ' (20,0.005) are 0.005 apart, which is within 0.01.
                    If CType(oEnt, Polyline).GetClosestPointTo(pt, False).DistanceTo(pt) <= ConnectTolerance Then oOnLine = oId
                End If
            Next
            If Not oOnLine.IsNull Then oEnd.SetAttributeValue("Connection", IdToHandle(oOnLine))
        End Sub

        ''' <summary>Refreshes the lines that meet the symbol, or end at one of its ports.</summary>
        Public Shared Sub UpdateSymbolInfo(ByVal oSymbol As BlockReference, ByVal acDoc As Document)
            ' Lines are gathered in a read-only pass first and updated afterwards. A line is
            ' picked when its stored data names this symbol, even if it has moved away, or when
            ' either end now lies within tolerance of any of the symbol's ports.
            Dim db As Database = acDoc.Database
            Dim oLines As New List(Of Polyline)
            Using acTrans As Transaction = db.TransactionManager.StartOpenCloseTransaction()
                Dim oPorts As Dictionary(Of ObjectId, Point3d) = GetPortPositions(acTrans, oSymbol)
                Dim oOwner As BlockTableRecord = acTrans.GetObject(oSymbol.OwnerId, OpenMode.ForRead)
                For Each oId As ObjectId In oOwner
                    If oId.IsErased Then Continue For
                    Dim oLine As Polyline = TryCast(acTrans.GetObject(oId, OpenMode.ForRead), Polyline)
                    If oLine Is Nothing OrElse Not IsConnectionLine(oLine) Then Continue For
                    Dim oConn As Connection = ReadConnection(db, oLine)
                    If oConn.StartConnectedToSymbolID = oSymbol.ObjectId OrElse oConn.EndConnectedToSymbolID = oSymbol.ObjectId OrElse
                        oPorts.Values.Any(Function(p) p.DistanceTo(oLine.StartPoint) <= ConnectTolerance OrElse p.DistanceTo(oLine.EndPoint) <= ConnectTolerance) Then
                        oLines.Add(oLine)
                    End If
                Next
                acTrans.Commit()
            End Using
            ' Each picked line is reopened for write in its own transaction before its links are
            ' worked out again.
            For Each oLine As Polyline In oLines
                Using acTrans As Transaction = db.TransactionManager.StartTransaction()
                    UpdateConnectionInfo(acTrans.GetObject(oLine.ObjectId, OpenMode.ForWrite), acDoc)
                    acTrans.Commit()
                End Using
            Next
        End Sub

        ''' <summary>Erases the connection lines that end at any of the given symbols.</summary>
        Public Shared Sub DeleteConnectionsToSymbols(ByVal acDoc As Document, ByVal acTrans As Transaction, ByVal SymbolsObjIDs As ObjectIdCollection)
            ' Matching uses only the stored symbol ids, not the geometry, and erasing happens in
            ' the caller's transaction.
            For Each oConn As Connection In GetAllConnections(acDoc).Values
                If SymbolsObjIDs.Contains(oConn.StartConnectedToSymbolID) OrElse SymbolsObjIDs.Contains(oConn.EndConnectedToSymbolID) Then
                    Dim oLine As Entity = acTrans.GetObject(oConn.ObjectId, OpenMode.ForWrite)
                    oLine.Erase()
                End If
            Next
        End Sub

        ''' <summary>
        ''' For each given connection line: "From" and "To", the item ID of the symbol at its start
        ''' and end ("" where none), and "IsConnectedToHoseAssembly", whether either end meets a hose.
        ''' Ids that are not connection lines get no entry.
        ''' </summary>
        Public Shared Function GetConnectionInfoForList(ByVal acDoc As Document, ByVal oLineIDs As ObjectIdCollection) As Dictionary(Of ObjectId, Collection)
            Dim oInfo As New Dictionary(Of ObjectId, Collection)
            Dim oSymProp As New ObvaRia.SymbolProperty(acDoc)
            Using acTrans As Transaction = acDoc.Database.TransactionManager.StartOpenCloseTransaction()
                For Each oId As ObjectId In oLineIDs
                    Dim oLine As Polyline = TryCast(acTrans.GetObject(oId, OpenMode.ForRead), Polyline)
                    If oLine Is Nothing OrElse Not IsConnectionLine(oLine) Then Continue For
                    Dim oConn As Connection = ReadConnection(acDoc.Database, oLine)
                    Dim oColl As New Collection
                    oColl.Add(SymbolItemID(oConn.StartConnectedToSymbolID), "From")
                    oColl.Add(SymbolItemID(oConn.EndConnectedToSymbolID), "To")
                    ' Null ends are skipped before the hose test, so a line with no symbols gives
                    ' False.
                    oColl.Add({oConn.StartConnectedToSymbolID, oConn.EndConnectedToSymbolID}.Any(Function(s) Not s.IsNull AndAlso oSymProp.IsHose(s)), "IsConnectedToHoseAssembly")
                    oInfo(oId) = oColl
                Next
            End Using
            Return oInfo
        End Function

        ''' <summary>
        ''' Looks up the active system's item by the handle's decimal value. A Null id, an unknown
        ''' item, or an item without an ItemID value all give "".
        ''' </summary>
        Private Shared Function SymbolItemID(ByVal oSymbolID As ObjectId) As String
            If oSymbolID.IsNull Then Return ""
            Dim oItem As HyDrawSystem.ComponentBase = HyDrawCAD_ObjectsManager.HyDrawObjectsManager.ActiveHydrawSystem.GetItembyID(oSymbolID.Handle.Value.ToString)
            If oItem Is Nothing OrElse oItem.Symbol.ItemID.Value Is Nothing Then Return ""
            Return oItem.Symbol.ItemID.Value
        End Function

        ''' <summary>Refreshes every connection line of the active drawing after its settings change.</summary>
        Public Sub UpdateSetting()
            Dim acDoc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
            If acDoc Is Nothing Then Return
            ' The ids are copied to a list first, so the set of lines is fixed before any XData is
            ' rewritten.
            Dim oIds As New List(Of ObjectId)(GetAllConnections(acDoc).Keys)
            For Each oId As ObjectId In oIds
                Using acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction()
                    UpdateConnectionInfo(acTrans.GetObject(oId, OpenMode.ForWrite), acDoc)
                    acTrans.Commit()
                End Using
            Next
        End Sub

    End Class

End Namespace

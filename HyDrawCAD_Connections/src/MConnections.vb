Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry

Namespace Global.HyDrawCAD_Connections

    ''' <summary>
    ''' A connection line is a polyline carrying "VESTHyDraw" XData whose XML, rooted at
    ''' HyDrawConnection, holds its connection type, the handles of its display texts
    ''' (DisplayText element, one attribute per internal name) and, in its Start and End elements,
    ''' the handle values of the symbol and port (or of the other connection line) each end meets.
    ''' Its properties are kept, as for symbols, in the "VESTHyDraw" Xrecord of its extension
    ''' dictionary; "ComponentHandleStr" XData keeps the handle it was first drawn with, which its
    ''' display texts (MText with "HyDrawConText" XData) name as their LineHandle.
    ''' </summary>
    Public Module MConnections

        Public Const ConXdataAppName As String = "VESTHyDraw"
        Public Const DisplayTextAppName As String = "HyDrawConText"
        Public Const ComponentHandleAppName As String = "ComponentHandleStr"
        Public Const strRootElement As String = "HyDrawConnection"
        Public Const strDisplayText As String = "DisplayText"
        Public Const SymbolPortBlockName As String = "PORT"
        ''' <summary>How near a line end must be to a port or another line to meet it.</summary>
        Public Const ConnectTolerance As Double = 0.01

        ''' <summary>How one connection line is joined at its two ends.</summary>
        Public Class Connection
            Public Property ObjectId As ObjectId
            Public Property isStartContsToSymbol As Boolean
            Public Property StartConnectedToSymbolID As ObjectId
            Public Property StartConnectedToPortID As ObjectId
            Public Property isStartContsToConnection As Boolean
            Public Property StartConnectedToConnectionID As ObjectId
            Public Property isEndContsToSymbol As Boolean
            Public Property EndConnectedToSymbolID As ObjectId
            Public Property EndConnectedToPortID As ObjectId
            Public Property isEndContsToConnection As Boolean
            Public Property EndConnectedToConnectionID As ObjectId
            ''' <summary>Lines whose start meets this line.</summary>
            Public Property FromConnectsId As New ObjectIdCollection
            ''' <summary>Lines whose end meets this line.</summary>
            Public Property ToConnectsId As New ObjectIdCollection
        End Class

        ''' <summary>Joins the 1004 chunks of a buffer and decodes them as UTF-8.</summary>
        Friend Function XmlFromBuffer(ByVal oBuffer As ResultBuffer) As XDocument
            If oBuffer Is Nothing Then Return Nothing
            Dim bytes As New List(Of Byte)
            For Each tv As TypedValue In oBuffer
                If tv.TypeCode = 1004 Then bytes.AddRange(CType(tv.Value, Byte()))
            Next
            Try
                Return XDocument.Parse(System.Text.Encoding.UTF8.GetString(bytes.ToArray()))
            Catch ex As System.Exception
                Return Nothing
            End Try
        End Function

        ''' <summary>The application name, then the UTF-8 XML in 1004 chunks of at most 127 bytes.</summary>
        Friend Function BufferFromXml(ByVal oDoc As XDocument, ByVal AppName As String) As ResultBuffer
            Dim oBuffer As New ResultBuffer(New TypedValue(CInt(DxfCode.ExtendedDataRegAppName), AppName))
            Dim bytes() As Byte = System.Text.Encoding.UTF8.GetBytes(oDoc.ToString())
            For i As Integer = 0 To bytes.Length - 1 Step 127
                oBuffer.Add(New TypedValue(1004, bytes.Skip(i).Take(127).ToArray()))
            Next
            Return oBuffer
        End Function

        Friend Sub RegisterApp(ByVal acTrans As Transaction, ByVal db As Database, ByVal AppName As String)
            Dim oRegAppTbl As RegAppTable = acTrans.GetObject(db.RegAppTableId, OpenMode.ForRead)
            If Not oRegAppTbl.Has(AppName) Then
                oRegAppTbl.UpgradeOpen()
                Dim oRec As New RegAppTableRecord
                oRec.Name = AppName
                oRegAppTbl.Add(oRec)
                acTrans.AddNewlyCreatedDBObject(oRec, True)
            End If
        End Sub

        Friend Sub SetXData(ByVal oEntity As DBObject, ByVal oBuffer As ResultBuffer)
            If oEntity.IsWriteEnabled Then
                oEntity.XData = oBuffer
            Else
                oEntity.UpgradeOpen()
                oEntity.XData = oBuffer
                oEntity.DowngradeOpen()
            End If
        End Sub

        Friend Function HandleToObjectId(ByVal db As Database, ByVal strHandle As String) As ObjectId
            Dim value As Long
            If String.IsNullOrEmpty(strHandle) OrElse Not Long.TryParse(strHandle, value) Then Return ObjectId.Null
            Try
                Return db.GetObjectId(False, New Handle(value), 0)
            Catch ex As System.Exception
                Return ObjectId.Null
            End Try
        End Function

        Friend Function IdToHandle(ByVal oId As ObjectId) As String
            If oId.IsNull Then Return String.Empty
            Return oId.Handle.Value.ToString()
        End Function

        ''' <summary>The world positions of the PORT blocks nested in a symbol's definition.</summary>
        Friend Function GetPortPositions(ByVal acTrans As Transaction, ByVal oSymbol As BlockReference) As Dictionary(Of ObjectId, Point3d)
            Dim oPorts As New Dictionary(Of ObjectId, Point3d)
            Dim oDef As BlockTableRecord = acTrans.GetObject(oSymbol.BlockTableRecord, OpenMode.ForRead)
            For Each oId As ObjectId In oDef
                Dim oPort As BlockReference = TryCast(acTrans.GetObject(oId, OpenMode.ForRead), BlockReference)
                If oPort IsNot Nothing AndAlso oPort.Name.ToUpperInvariant() = SymbolPortBlockName Then
                    oPorts(oId) = oPort.Position.TransformBy(oSymbol.BlockTransform)
                End If
            Next
            Return oPorts
        End Function

    End Module

End Namespace

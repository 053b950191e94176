Imports System
Imports System.Collections.Generic
Imports System.Text
Imports System.Windows.Forms
Imports System.Data
Imports System.Drawing

Imports Autodesk
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.DatabaseServices

Imports VestLocalization
Imports HyDrawCAD2024_Utility
Imports ObvaRia

Imports HyDrawCAD_Connections

Partial Public Class SchematicCheck
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Per-drawing-object message tables below are keyed by an entity handle value converted to a
    ''' decimal string; several messages for one object are joined with commas in a single entry.
    ''' </summary>
    Dim IssuesFound As Boolean = False

    Dim Logviewd As Boolean = False
    Dim CompNamesCol As New Collection
    Dim EnvNamesCol As New Collection
    ''' <summary>
    ''' Keys have the form "portHandle&amp;symbolHandle"; CheckForConnectionErrors removes each port
    ''' that a connection end touches, so the entries left afterwards are ports with no connection.
    ''' </summary>
    Dim SymbolPortHandle As New Dictionary(Of String, Autodesk.AutoCAD.DatabaseServices.ObjectId)
    Dim PortsErrorDict As New Dictionary(Of String, String)
    Dim ComponentErrorDict As New Dictionary(Of String, String)
    Dim EnvelopeErrorDict As New Dictionary(Of String, String)
    Dim visitedPortsColl As New Collection

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Creates the form on the first call only; once myInstance is set, every later call returns
    ''' Nothing, so callers must handle a Nothing result.
    ''' </summary>
    Public Shared Function GetInstance() As SchematicCheck
        If myInstance Is Nothing Then
            myInstance = New SchematicCheck
            Return myInstance
        End If

        Return Nothing

    End Function

    ''' <summary>
    ''' Scales a size from 96-DPI design units to the form's actual horizontal DPI; at 144 DPI the
    ''' factor is 1.5, so 10 becomes 15. With no form, the value comes back unchanged.
    ''' </summary>
    Private Function ChangeDimValueAccordingToDPI(ByVal Value As Double, ByVal CurrentForm As Form) As Double

        Try
            If CurrentForm IsNot Nothing Then
                Dim formGraphics As Graphics = CurrentForm.CreateGraphics()
                Dim DpiFactor As Double = formGraphics.DpiX / 96
                ChangeDimValueAccordingToDPI = Value * DpiFactor
                ' The Graphics object is disposed right after reading DpiX because CreateGraphics
                ' allocates a device context for each call.
                formGraphics.Dispose()
            Else
                ChangeDimValueAccordingToDPI = Value
            End If
        Catch ex As Autodesk.AutoCAD.Runtime.Exception

        End Try

    End Function


    ''' <summary>
    ''' Builds the full report in a fixed order: reads drawing settings, resets every message table
    ''' so a rerun starts empty, runs the component/port check before the connection check, then
    ''' writes each report section.
    ''' </summary>
    Private Sub CreateReport()

        Dim drgSettig As Settings = CUtility.ReadData(oDoc)
        ' ErrorDict is the table the connection checks write into; recreating it here keeps
        ' messages from an earlier run out of the new report.
        ErrorDict = New Dictionary(Of String, String)
        PortsErrorDict = New Dictionary(Of String, String)
        ComponentErrorDict = New Dictionary(Of String, String)
        EnvelopeErrorDict = New Dictionary(Of String, String)
        SymbolBoundingBoxColl = New Collection

        CheckForComponentAndPortErrors(drgSettig)

        CheckForConnectionErrors(drgSettig)

        PortsReport(PortsErrorDict)
        ComponentReport(ComponentErrorDict)
        EnvelopeReport(EnvelopeErrorDict)

        ConnectionReport()


    End Sub

    ''' <summary>
    ''' Runs only when the connections box is ticked. Reads all connections, skips zero-length ones
    ''' entirely, records hanging and self-crossing lines, and strikes touched ports from
    ''' SymbolPortHandle before the multiple-connection, type and unconnected-port checks. Overlap
    ''' is checked last, inside one transaction.
    ''' </summary>
    Private Sub CheckForConnectionErrors(ByVal drgSettig As Settings)
        Dim ErrorMessage As String = String.Empty
        If ChkConnections.Checked Then

            ' OrigConnObjColl and ConnECollAll hold the same non-zero-length connection ids; the
            ' set is passed to the overlap check and the array drives its loop.
            Dim OrigConnObjColl As New Autodesk.AutoCAD.DatabaseServices.ObjectIdCollection

            oConnections = New Connections(oDoc)
            oConnections.ReadConnections(objCollection)

            Dim ConnECollAll As Autodesk.AutoCAD.DatabaseServices.ObjectId() = Nothing

            Dim Counter As Integer = 0
            For Each oConn As Connection In oConnections.Connections.Values
                If IsZeroLength(oConn) = False Then
                    OrigConnObjColl.Add(oConn.ObjectId)
                    ' The array grows by one slot per kept connection; with three non-zero lines
                    ' it ends as indices 0 to 2, and it stays Nothing when none are kept.
                    ReDim Preserve ConnECollAll(Counter)
                    ConnECollAll(Counter) = oConn.ObjectId
                    Counter = Counter + 1
                    If IsHangingConnection(oConn) Then
                        ' A first message creates the entry; later ones are appended after a
                        ' comma, so a line that is both hanging and self-crossing gets both
                        ' messages in one entry.
                        If Not ErrorDict.ContainsKey(oConn.ObjectId.Handle.Value) Then
                            ErrorDict.Add(oConn.ObjectId.Handle.Value, oResManager.GetString("HangingConnection"))
                        Else
                            ErrorMessage = ErrorDict(oConn.ObjectId.Handle.Value)
                            ErrorDict(oConn.ObjectId.Handle.Value) = ErrorMessage + "," + oResManager.GetString("HangingConnection")
                        End If
                    End If

                    Dim oPtColl As New Autodesk.AutoCAD.Geometry.Point3dCollection
                    ' oPtColl comes back holding only crossings that are not segment endpoints, so
                    ' any remaining point means the polyline crosses itself.
                    IntersectWith(oConn.ObjectId, oPtColl)
                    If oPtColl.Count > 0 Then
                        If Not ErrorDict.ContainsKey(oConn.ObjectId.Handle.Value) Then
                            ErrorDict.Add(oConn.ObjectId.Handle.Value, oResManager.GetString("SelfCrossingConnection"))
                        Else
                            ErrorMessage = ErrorDict(oConn.ObjectId.Handle.Value)
                            ErrorDict(oConn.ObjectId.Handle.Value) = ErrorMessage + "," + oResManager.GetString("SelfCrossingConnection")
                        End If
                    End If

                    ' The key is built in the same "port&symbol" format as SymbolPortHandle, so a
                    ' match means this connection's start end reaches that port.
                    If SymbolPortHandle.ContainsKey(oConn.StartConnectedToPortID.Handle.Value.ToString + "&" + oConn.StartConnectedToSymbolID.Handle.Value.ToString) Then
                        SymbolPortHandle.Remove(oConn.StartConnectedToPortID.Handle.Value.ToString + "&" + oConn.StartConnectedToSymbolID.Handle.Value.ToString)

                    End If
                    If SymbolPortHandle.ContainsKey(oConn.EndConnectedToPortID.Handle.Value.ToString + "&" + oConn.EndConnectedToSymbolID.Handle.Value.ToString) Then
                        SymbolPortHandle.Remove(oConn.EndConnectedToPortID.Handle.Value.ToString + "&" + oConn.EndConnectedToSymbolID.Handle.Value.ToString)
                    End If

                    oConn = Nothing
                End If
            Next

            ' These run after the loop so that SymbolPortHandle already reflects every port
            ' reached by a kept connection.
            CheckFormultipleConnectioninOnePort(oConnections)
            CheckConnectionTypes(oConnections)
            CheckUnconnectedSymbolPort(oConnections)

            ' A failure inside the overlap loop is shown in a message box and the transaction is
            ' aborted, leaving any overlap messages already added in ErrorDict.
            Dim oTransaction As Autodesk.AutoCAD.DatabaseServices.Transaction = oDoc.Database.TransactionManager.StartTransaction()
            Try
                If ConnECollAll IsNot Nothing Then

                    For i = 0 To ConnECollAll.Length - 1
                        Dim oEnt As Autodesk.AutoCAD.DatabaseServices.Entity = oTransaction.GetObject(ConnECollAll(i), OpenMode.ForRead)
                        If CheckForOverlappingConnections(oEnt, OrigConnObjColl, oTransaction, drgSettig) = True Then
                            If Not ErrorDict.ContainsKey(oEnt.ObjectId.Handle.Value) Then
                                ErrorDict.Add(oEnt.ObjectId.Handle.Value, oResManager.GetString("OverlappingConnection"))
                            Else
                                ErrorMessage = ErrorDict(oEnt.ObjectId.Handle.Value)
                                ErrorDict(oEnt.ObjectId.Handle.Value) = ErrorMessage + "," + oResManager.GetString("OverlappingConnection")
                            End If

                        End If
                    Next
                End If
                oTransaction.Commit()
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                MsgBox(ex.Message)
                oTransaction.Abort()
            Finally
                oTransaction.Dispose()
            End Try

        End If


    End Sub

    ''' <summary>
    ''' Linear scan for an exact key match; the loop exits right after Remove because changing the
    ''' dictionary ends the enumeration it is walking.
    ''' </summary>
    Private Sub RemovetheConnectedPort(ByVal HandleKey As String)
        For Each skey As String In SymbolPortHandle.Keys
            If skey = HandleKey Then
                SymbolPortHandle.Remove(skey)
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' For every connection, reads the "InternalName" value from "InternalProperties", maps it to a
    ''' connection type, and compares it with the type of any connection attached at its start or
    ''' end. Messages go on the current connection's handle.
    ''' </summary>
    Private Sub CheckConnectionTypes(ByVal oConnections As Connections)
        Dim oConnProp As New ConnectionProperties(oDoc)

        Dim oTransaction As Autodesk.AutoCAD.DatabaseServices.Transaction = oDoc.Database.TransactionManager.StartTransaction()
        Try
            Dim oConnConfig As New ConnectionConfig
            Dim oConnDT As ConnectionConfig.Connections = oConnConfig.ConnectionLines
            For Each oConnection As Connection In oConnections.Connections.Values
                Dim oConn1 As Polyline = oTransaction.GetObject(oConnection.ObjectId, OpenMode.ForRead)
                Dim ConnectionType1 As String = oConnProp.GetPropValue(oTransaction, oConn1, "InternalName", "InternalProperties")
                Dim ConnectionInternalName1 As String = oConnDT.GetConnectionType(ConnectionType1)
                If oConnection.isStartContsToConnection = True Then
                    Dim oConn2 As Polyline = oTransaction.GetObject(oConnection.StartConnectedToConnectionID, OpenMode.ForRead)
                    Dim ConnectionType2 As String = oConnProp.GetPropValue(oTransaction, oConn2, "InternalName", "InternalProperties")
                    Dim ConnectionInternalName2 As String = oConnDT.GetConnectionType(ConnectionType2)

                    ValidateConnectionType(ConnectionInternalName1, ConnectionInternalName2, oConnection.ObjectId)
                    oConn2.Dispose()
                End If

                If oConnection.isEndContsToConnection = True Then
                    Dim oConn2 As Polyline = oTransaction.GetObject(oConnection.EndConnectedToConnectionID, OpenMode.ForRead)
                    Dim ConnectionType2 As String = oConnProp.GetPropValue(oTransaction, oConn2, "InternalName", "InternalProperties")
                    Dim ConnectionInternalName2 As String = oConnDT.GetConnectionType(ConnectionType2)
                    ValidateConnectionType(ConnectionInternalName1, ConnectionInternalName2, oConnection.ObjectId)
                    oConn2.Dispose()
                End If
                oConn1.Dispose()
            Next
            oTransaction.Commit()
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            oTransaction.Abort()
        Finally
            oTransaction.Dispose()
        End Try
        oConnProp = Nothing

    End Sub


    ''' <summary>
    ''' Compares two connection type names case-insensitively, and adds "Type1 And Type2
    ''' IsConnected." to the object's entry when the pair is rejected. Names come from resources,
    ''' except the literal "DRAIN" in the third branch.
    ''' </summary>
    Private Sub ValidateConnectionType(ByVal ConnType1 As String, ByVal ConnType2 As String, ByVal ObjId As Autodesk.AutoCAD.DatabaseServices.ObjectId)
        Dim ValidConnectionType As Boolean = True
        Dim ErrorMessage As String = String.Empty

        ' If either side is pilot or control, the pair stays valid unless the drain or reservoir
        ' test below fires. For example, Pilot with Pressure reaches neither assignment and is
        ' accepted.
        If ConnType1.ToUpper = oResManager.GetString("PilotType").ToUpper Or ConnType1.ToUpper = oResManager.GetString("Control").ToUpper Or ConnType2.ToUpper = oResManager.GetString("PilotType").ToUpper Or ConnType2.ToUpper = oResManager.GetString("Control").ToUpper Then
            ' VB evaluates And before Or, so this reads (types differ And ConnType2 is drain) Or
            ' ConnType1 is drain.
            If ConnType2.ToUpper <> ConnType1.ToUpper And ConnType2.ToUpper = oResManager.GetString("Drain").ToUpper Or ConnType1.ToUpper = oResManager.GetString("Drain").ToUpper Then
                ValidConnectionType = False
            ElseIf ConnType2.ToUpper <> ConnType1.ToUpper And ConnType2.ToUpper = oResManager.GetString("Reservoir").ToUpper Or ConnType1.ToUpper = oResManager.GetString("Reservoir").ToUpper Then
                ValidConnectionType = False
            End If

        ElseIf ConnType1.ToUpper = oResManager.GetString("Reservoir").ToUpper Then
            If ConnType2.ToUpper <> ConnType1.ToUpper And ConnType2.ToUpper <> oResManager.GetString("Drain").ToUpper Then
                ValidConnectionType = False
            End If
        ElseIf ConnType1.ToUpper = "DRAIN" Then
            If ConnType2.ToUpper <> ConnType1.ToUpper And ConnType2.ToUpper <> oResManager.GetString("Reservoir").ToUpper Then
                ValidConnectionType = False
            End If
        ElseIf ConnType2.ToUpper <> ConnType1.ToUpper Then
            ValidConnectionType = False
        End If

        If ValidConnectionType = False Then
            ErrorMessage = ConnType1 + " " + oResManager.GetString("And") + " " + ConnType2 + " " + oResManager.GetString("IsConnected") + "."
            If Not ErrorDict.ContainsKey(ObjId.Handle.Value) Then
                ErrorDict.Add(ObjId.Handle.Value, ErrorMessage)
            Else
                Dim Errmsg As String = ErrorDict(ObjId.Handle.Value)
                ErrorDict(ObjId.Handle.Value) = Errmsg + "," + ErrorMessage
            End If
        End If

    End Sub

    ''' <summary>
    ''' Measures only the straight distance from start to end. A line from (0,0) to (0.05,0) gives
    ''' 0.05, which is below 0.1, so it is treated as zero length. A closed polyline whose ends meet
    ''' also counts as zero length whatever its path.
    ''' </summary>
    Private Function IsZeroLength(ByVal oConn As Connection) As Boolean
        Dim StartPt As Autodesk.AutoCAD.Geometry.Point3d = oConn.StartPoint
        Dim EndPt As Autodesk.AutoCAD.Geometry.Point3d = oConn.EndPoint
        Dim Length As Double = StartPt.DistanceTo(EndPt)
        If Length < 0.1 Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' A line is hanging when at least one end reaches neither a symbol nor another connection. A
    ''' symbol-to-connection line is not hanging, while a connection end with a free far end is.
    ''' </summary>
    Private Function IsHangingConnection(ByVal oConn As Connection) As Boolean
        If oConn.isStartContsToSymbol = True And oConn.isEndContsToSymbol = False And oConn.isEndContsToConnection = False Then
            Return True
        ElseIf oConn.isStartContsToSymbol = False And oConn.isEndContsToSymbol = True And oConn.isStartContsToConnection = False Then
            Return True
        ElseIf oConn.isStartContsToSymbol = False And oConn.isEndContsToSymbol = False And oConn.isStartContsToConnection = False And oConn.isEndContsToConnection = False Then
            Return True
        ElseIf oConn.isStartContsToConnection = True And oConn.isEndContsToConnection = False And oConn.isEndContsToSymbol = False Then
            Return True
        ElseIf oConn.isStartContsToConnection = False And oConn.isEndContsToConnection = True And oConn.isStartContsToSymbol = False Then
            Return True
        End If

        Return False
    End Function
    ''' <summary>
    ''' Accepts only these unordered port-type pairs, ignoring case: pressure–pilot, pilot–suction,
    ''' tank–drain and tank–pilot. Everything else is rejected, including same-type pairs such as
    ''' pressure–pressure; ("tank","DRAIN") returns True.
    ''' </summary>
    Private Function IfValidPorts(ByVal StartPortConnectionType As String, ByVal EndPortConnectionType As String) As Boolean
        If StartPortConnectionType.ToUpper = "PRESSURE" And EndPortConnectionType.ToUpper = "PILOT" Then
            Return True
        ElseIf StartPortConnectionType.ToUpper = "PILOT" And EndPortConnectionType.ToUpper = "PRESSURE" Then
            Return True
        ElseIf StartPortConnectionType.ToUpper = "PILOT" And EndPortConnectionType.ToUpper = "SUCTION" Then
            Return True
        ElseIf StartPortConnectionType.ToUpper = "SUCTION" And EndPortConnectionType.ToUpper = "PILOT" Then
            Return True
        ElseIf StartPortConnectionType.ToUpper = "TANK" And EndPortConnectionType.ToUpper = "DRAIN" Then
            Return True
        ElseIf StartPortConnectionType.ToUpper = "DRAIN" And EndPortConnectionType.ToUpper = "TANK" Then
            Return True
        ElseIf StartPortConnectionType.ToUpper = "TANK" And EndPortConnectionType.ToUpper = "PILOT" Then
            Return True
        ElseIf StartPortConnectionType.ToUpper = "PILOT" And EndPortConnectionType.ToUpper = "TANK" Then
            Return True
        Else
            Return False
        End If
    End Function


    ''' <summary>
    ''' Compares every segment of the polyline with every segment of the same polyline, including
    ''' itself. Crossing points that land on either segment's endpoints are dropped, so neighbouring
    ''' segments meeting at a shared vertex do not count as crossings.
    ''' </summary>
    Public Sub IntersectWith(ByVal objid As Autodesk.AutoCAD.DatabaseServices.ObjectId, ByRef oPointColl As Autodesk.AutoCAD.Geometry.Point3dCollection)

        Dim StartPt1 As Autodesk.AutoCAD.Geometry.Point3d
        Dim StartPt2 As Autodesk.AutoCAD.Geometry.Point3d
        Dim EndPt1 As Autodesk.AutoCAD.Geometry.Point3d
        Dim EndPt2 As Autodesk.AutoCAD.Geometry.Point3d

        Dim oTransaction As Autodesk.AutoCAD.DatabaseServices.Transaction = oDoc.Database.TransactionManager.StartTransaction()
        Try
            Dim oPolyLine, oNewPolyLine As Polyline
            oPolyLine = oTransaction.GetObject(objid, OpenMode.ForRead)
            ' The same object is opened twice so the outer and inner loops each have their own
            ' reference to walk.
            oNewPolyLine = oTransaction.GetObject(objid, OpenMode.ForRead)

            For i As Integer = 0 To oPolyLine.NumberOfVertices - 2
                StartPt1 = oPolyLine.GetPoint3dAt(i)
                EndPt1 = oPolyLine.GetPoint3dAt(i + 1)
                Dim oSeg1 As LineSegment3d = New Autodesk.AutoCAD.Geometry.LineSegment3d(StartPt1, EndPt1)
                ' Lengths are rounded to whole units, so a segment of 0.4 rounds to 0 and is left
                ' out of the comparison.
                Dim Length1 As Double = Math.Round(oSeg1.Length)
                If Length1 > 0.0 Then
                    For j As Integer = 0 To oNewPolyLine.NumberOfVertices - 2
                        StartPt2 = oNewPolyLine.GetPoint3dAt(j)
                        EndPt2 = oNewPolyLine.GetPoint3dAt(j + 1)
                        Dim oSeg2 As LineSegment3d = New Autodesk.AutoCAD.Geometry.LineSegment3d(StartPt2, EndPt2)
                        Dim Length2 As Double = Math.Round(oSeg2.Length)
                        If Length2 > 0.0 Then
                            IntersectWith_seg1(StartPt1, EndPt1, StartPt2, EndPt2, oPointColl)
                        End If

                        For k As Integer = oPointColl.Count - 1 To 0 Step -1
                            Dim oPoint As Autodesk.AutoCAD.Geometry.Point3d = oPointColl(k)
                            Dim oRoundPoint As Autodesk.AutoCAD.Geometry.Point3d = ReturnRoundPoint(oPoint)
                            ' Points are compared after rounding X and Y to four decimals, so tiny
                            ' floating differences at a vertex still match.
                            If oRoundPoint = ReturnRoundPoint(StartPt1) Or oRoundPoint = ReturnRoundPoint(EndPt1) Or oRoundPoint = ReturnRoundPoint(StartPt2) Or oRoundPoint = ReturnRoundPoint(EndPt2) Then
                                oPointColl.RemoveAt(k)
                            End If

                        Next
                    Next
                End If
            Next
            For k As Integer = oPointColl.Count - 1 To 0 Step -1
                Dim oRoundPoint As Autodesk.AutoCAD.Geometry.Point3d = ReturnRoundPoint(oPointColl(k))
                ' Removes a point only when it equals both the start and the end, which can happen
                ' only on a polyline whose ends coincide.
                If oRoundPoint = ReturnRoundPoint(oPolyLine.StartPoint) And oRoundPoint = ReturnRoundPoint(oPolyLine.EndPoint) Then
                    oPointColl.RemoveAt(k)
                End If
            Next
            oTransaction.Commit()

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            oTransaction.Abort()
        Finally
            oTransaction.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' Rounds X and Y to four decimals and sets Z to 0, so comparisons ignore elevation; for
    ''' example, (1.23456, 2, 5) becomes (1.2346, 2, 0).
    ''' </summary>
    Private Function ReturnRoundPoint(ByVal oPoint As Autodesk.AutoCAD.Geometry.Point3d) As Autodesk.AutoCAD.Geometry.Point3d
        Dim XCoord As Double = Math.Round(oPoint.X, 4)
        Dim YCoord As Double = Math.Round(oPoint.Y, 4)
        Dim oNewPoint As New Autodesk.AutoCAD.Geometry.Point3d(XCoord, YCoord, 0)
        Return oNewPoint
    End Function

End Class

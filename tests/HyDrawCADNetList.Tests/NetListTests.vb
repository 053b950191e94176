Imports System.IO
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports HyDrawCAD_NetList
Imports Xunit
Imports Application = Autodesk.AutoCAD.ApplicationServices.Core.Application

''' <summary>
''' A drawing of a pump (item 1), a relief valve (2) and a cylinder (3) from the shipped symbol library:
''' a hose from the pump's upper port to the valve, a hose from the valve to the cylinder, and a branch
''' from the first hose to the cylinder's other port, all inside a manifold envelope drawn by the core's
''' Env command. The pump's lower port stays unconnected.
''' </summary>
Public Class NetListTests
    Private Shared ReadOnly PlugIn As String = Path.Combine(Path.GetDirectoryName(GetType(NetListTests).Assembly.Location), "HyDrawCADNetList.dll")
    Private Shared ReadOnly Core As String = Path.Combine(Path.GetDirectoryName(PlugIn), "ObvaRia.dll")
    Private Shared ReadOnly Library As String = Path.Combine(Path.GetDirectoryName(PlugIn), "HyDrawLibrary")
    Private ReadOnly DrawingPath As String = Path.Combine(Path.GetTempPath(), "netlist-" & Guid.NewGuid.ToString("N") & ".dwg")
    Private ReadOnly Envelope As String

    Shared Sub New()
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", Path.Combine(Path.GetTempPath(), "netlist-tests", "config"))
    End Sub

    Public Sub New()
        Dim oUtility As New HyDrawCAD2024_Utility.CUtility
        oUtility.DataPath = Path.Combine(Library, "Data")
        oUtility.SymbolLibraryPath = Path.Combine(Library, "Symbols")
        oUtility.SubSystemDataPath = Path.Combine(Library, "SubSystems")
        Dim oHost As New AcadHost.Host(New StringReader("Env" & vbLf & "-1,-1" & vbLf & "11,5" & vbLf & "SAVE " & DrawingPath & vbLf), New StringWriter())
        oHost.Start({Core, PlugIn}, Nothing)
        InsertLibrarySymbol("PUMP_FIXED", "Pumps", "Pump", 0, 0)
        InsertLibrarySymbol("RELIEF_VALVE", "Valves", "Valve", 5, 0)
        InsertLibrarySymbol("CYLINDER_DA", "Actuators", "Cylinder", 10, 0)
        Dim oDoc As Document = Application.DocumentManager.MdiActiveDocument
        Using tr As Transaction = oDoc.Database.TransactionManager.StartTransaction()
            AddHose(tr, oDoc, 0, 0.3937, 0, 2, 4.6063, 2, 4.6063, 0)
            AddHose(tr, oDoc, 5.3937, 0, 9.6063, 0, 9.6063, -0.3937)
            AddHose(tr, oDoc, 2, 2, 2, 4, 10.3937, 4, 10.3937, -0.3937)
            tr.Commit()
        End Using
        oDoc.Database.SaveAs(DrawingPath, DwgVersion.Current)
        oHost.Stop()
        oHost.Start({Core, PlugIn}, DrawingPath)
        oHost.Run()
        oHost.Stop()
        oDoc = Application.DocumentManager.MdiActiveDocument
        Using tr As Transaction = oDoc.Database.TransactionManager.StartTransaction()
            Envelope = ModelSpace(oDoc).Cast(Of ObjectId)().Select(Function(id) tr.GetObject(id, OpenMode.ForRead)).
                OfType(Of Polyline)().Where(Function(e) New ObvaRia.SymbolProperty(oDoc).IsEnvelope(e)).
                OrderBy(Function(e) e.GeometricExtents.MinPoint.Y).First().Handle.ToString()
        End Using
    End Sub

    Private Shared Sub InsertLibrarySymbol(ByVal Name As String, ByVal Folder As String, ByVal ComponentType As String, ByVal X As Double, ByVal Y As Double)
        Dim oInsert As New ObvaRia.CInsertSymbol With {.AskInsertionPoint = False, .InsertPointX = X, .InsertPointY = Y,
            .DataLibrary = "Generic", .SymbolType = "Hydraulic", .ComponentType = ComponentType, .DrawingName = Name & ".dwg",
            .DrawingFolderPath = Path.Combine(Library, "Symbols", "Hydraulic Symbols", "Symbols", Folder, Folder & "dwg")}
        Dim SymbolId As ObjectId, Message As String = ""
        Assert.True(oInsert.InsertSymbol(SymbolId, Message), Message)
    End Sub

    ''' <summary>A polyline through the points, made a hose as the connection commands do.</summary>
    Private Shared Sub AddHose(ByVal tr As Transaction, ByVal oDoc As Document, ByVal ParamArray XY As Double())
        Dim oLine As New Polyline
        For i As Integer = 0 To XY.Length - 1 Step 2
            oLine.AddVertexAt(i \ 2, New Point2d(XY(i), XY(i + 1)), 0, 0, 0)
        Next
        CType(tr.GetObject(oDoc.Database.CurrentSpaceId, OpenMode.ForWrite), BlockTableRecord).AppendEntity(oLine)
        tr.AddNewlyCreatedDBObject(oLine, True)
        Call New HyDrawCAD_Connections.CreateConnection().ChangePolylineToConnector(oDoc, tr, oLine, "Hose", "Hydraulic")
    End Sub

    Private Shared Function ModelSpace(ByVal oDoc As Document) As ObjectIdCollection
        Using tr As Transaction = oDoc.Database.TransactionManager.StartTransaction()
            Return New ObjectIdCollection(CType(tr.GetObject(oDoc.Database.CurrentSpaceId, OpenMode.ForRead), BlockTableRecord).Cast(Of ObjectId)().ToArray())
        End Using
    End Function

    ''' <summary>The symbols and hoses of the manifold picked at the prompt, as the net-list dialog takes them.</summary>
    Private Shared Function Manifold() As ObjectIdCollection
        Return HyDrawCAD_CommonFunction.CCommand.SelectSymbolsPortConnectionLinesFromEnvelope(Application.DocumentManager.MdiActiveDocument)
    End Function

    Private Shared Function NetStrings(ByVal oNets As NetLists) As String()
        Return oNets.Cast(Of NetList)().Select(Function(n) n.NetName & ": " & n.NetListString).ToArray()
    End Function

    <Fact>
    Public Sub NetListCommand_StopsAtTheLicenceCheck()
        Dim Output As New StringWriter()
        Dim oHost As New AcadHost.Host(New StringReader("NetList" & vbLf), Output)
        oHost.Start({PlugIn}, DrawingPath)
        oHost.Run()
        oHost.Stop()
        Assert.DoesNotContain("Unknown command", Output.ToString())
        Assert.DoesNotContain("Error in command", Output.ToString())
    End Sub

    ''' <summary>Behind the licence check, what the net-list dialog runs on the manifold: the nets are built,
    ''' saved into the drawing (its OK button) and their names read back
    ''' from the saved drawing; the branch joins the cylinder's port B to the pump's net.</summary>
    <Fact>
    Public Sub NetList_BuildsTheBranchedNetsAndReadsThemBackFromTheDrawing()
        Dim Saved As String = DrawingPath & ".saved.dwg"
        Dim oHost As New AcadHost.Host(New StringReader(Envelope & vbLf & vbLf & Envelope & vbLf & vbLf), New StringWriter())
        oHost.Start({Core, PlugIn}, DrawingPath)
        Dim oNets As New CNetList()
        Assert.Equal({"NET-1: 1-P, 2-P, 3-B", "NET-2: 2-T, 3-A"}, NetStrings(oNets.CreateNetList(Manifold())))
        oNets.SaveNetInfoInDrawing()
        oHost.Execute("SAVE " & Saved)
        oHost.Execute("OPEN " & Saved)
        Assert.Equal({"NET-1: 1-P, 2-P, 3-B", "NET-2: 2-T, 3-A"}, NetStrings(New CNetList().ReadNetList(Manifold())))
        oHost.Stop()
    End Sub

    ''' <summary>An envelope drawn by Env across a hose from a valve inside to a cylinder outside: the hose is split at
    ''' the envelope's new port (item "?", unnamed), and the valve's net ends at that port.</summary>
    <Fact>
    Public Sub NetList_OfAnEnvelopeDrawnAcrossAHoseEndsTheNetAtTheEnvelopePort()
        Dim Drawn As String = DrawingPath & ".across.dwg"
        Dim oHost As New AcadHost.Host(New StringReader("Env" & vbLf & "-2,-2" & vbLf & "7,2" & vbLf & "SAVE " & Drawn & vbLf), New StringWriter())
        oHost.Start({Core, PlugIn}, Nothing)
        InsertLibrarySymbol("RELIEF_VALVE", "Valves", "Valve", 5, 0)
        InsertLibrarySymbol("CYLINDER_DA", "Actuators", "Cylinder", 10, 0)
        Dim oDoc As Document = Application.DocumentManager.MdiActiveDocument
        Using tr As Transaction = oDoc.Database.TransactionManager.StartTransaction()
            AddHose(tr, oDoc, 5.3937, 0, 9.6063, 0, 9.6063, -0.3937)
            tr.Commit()
        End Using
        oDoc.Database.SaveAs(Drawn, DwgVersion.Current)
        oHost.Stop()
        oHost.Start({Core, PlugIn}, Drawn)
        oHost.Run()
        oHost.Stop()
        oDoc = Application.DocumentManager.MdiActiveDocument
        Dim EnvelopeHandle As String
        Using tr As Transaction = oDoc.Database.TransactionManager.StartTransaction()
            EnvelopeHandle = ModelSpace(oDoc).Cast(Of ObjectId)().Select(Function(id) tr.GetObject(id, OpenMode.ForRead)).
                OfType(Of Polyline)().Single(Function(e) New ObvaRia.SymbolProperty(oDoc).IsEnvelope(e)).Handle.ToString()
        End Using
        oHost = New AcadHost.Host(New StringReader(EnvelopeHandle & vbLf & vbLf), New StringWriter())
        oHost.Start({Core, PlugIn}, Drawn)
        Assert.Equal({"NET-1: 1-T, ?"}, NetStrings(New CNetList().CreateNetList(Manifold())))
        oHost.Stop()
    End Sub

    ''' <summary>A hose joined to nothing stops the net building with its error, after an error dot is drawn at
    ''' each of its free ends and at the pump's unconnected port (the dot's drawing beside the started program).</summary>
    <Fact>
    Public Sub NetList_RaisesAnErrorForAFreeHoseAndDrawsItsErrorDots()
        Dim ErrorDot As String = Path.Combine(My.Application.Info.DirectoryPath, "ErrorDot.dwg")
        File.Copy(Path.Combine(Path.GetDirectoryName(PlugIn), "ErrorDot.dwg"), ErrorDot, True)
        Dim oHost As New AcadHost.Host(New StringReader(Envelope & vbLf & vbLf), New StringWriter())
        oHost.Start({Core, PlugIn}, DrawingPath)
        Dim oDoc As Document = Application.DocumentManager.MdiActiveDocument
        Using tr As Transaction = oDoc.Database.TransactionManager.StartTransaction()
            AddHose(tr, oDoc, 1, -0.8, 3, -0.8)
            tr.Commit()
        End Using
        Try
            Dim oError As CreateNetException = Assert.Throws(Of CreateNetException)(Sub() Call New CNetList().CreateNetList(Manifold()))
            Assert.Equal(CNetList.NetListErrorID.UnconnectedConnector, oError.ErrorID)
        Finally
            File.Delete(ErrorDot)
        End Try
        Using tr As Transaction = oDoc.Database.TransactionManager.StartTransaction()
            Assert.Equal(3, ModelSpace(oDoc).Cast(Of ObjectId)().Select(Function(id) tr.GetObject(id, OpenMode.ForRead)).
                OfType(Of BlockReference)().Count(Function(b) b.Name = "HyDrawNetListErrorDot"))
        End Using
        oHost.Stop()
    End Sub

    ''' <summary>A net list made again of the drawing with the free hose replaces the earlier run's error dots,
    ''' and a hatch of the user's stays visible.</summary>
    <Fact>
    Public Sub NetList_MadeAgainReplacesTheErrorDotsAndLeavesHatchesVisible()
        Dim ErrorDot As String = Path.Combine(My.Application.Info.DirectoryPath, "ErrorDot.dwg")
        File.Copy(Path.Combine(Path.GetDirectoryName(PlugIn), "ErrorDot.dwg"), ErrorDot, True)
        Dim oHost As New AcadHost.Host(New StringReader(Envelope & vbLf & vbLf & Envelope & vbLf & vbLf), New StringWriter())
        oHost.Start({Core, PlugIn}, DrawingPath)
        Dim oDoc As Document = Application.DocumentManager.MdiActiveDocument
        Dim oHatch As New Hatch()
        Using tr As Transaction = oDoc.Database.TransactionManager.StartTransaction()
            AddHose(tr, oDoc, 1, -0.8, 3, -0.8)
            CType(tr.GetObject(oDoc.Database.CurrentSpaceId, OpenMode.ForWrite), BlockTableRecord).AppendEntity(oHatch)
            tr.AddNewlyCreatedDBObject(oHatch, True)
            tr.Commit()
        End Using
        Try
            Assert.Throws(Of CreateNetException)(Sub() Call New CNetList().CreateNetList(Manifold()))
            Assert.Throws(Of CreateNetException)(Sub() Call New CNetList().CreateNetList(Manifold()))
        Finally
            File.Delete(ErrorDot)
        End Try
        Using tr As Transaction = oDoc.Database.TransactionManager.StartTransaction()
            Assert.Equal(3, ModelSpace(oDoc).Cast(Of ObjectId)().Select(Function(id) tr.GetObject(id, OpenMode.ForRead)).
                OfType(Of BlockReference)().Count(Function(b) b.Name = "HyDrawNetListErrorDot"))
            Assert.True(CType(tr.GetObject(oHatch.ObjectId, OpenMode.ForRead), Hatch).Visible)
        End Using
        oHost.Stop()
    End Sub

    ''' <summary>A net renamed with an ampersand, saved into the drawing, is read back under that name.</summary>
    <Fact>
    Public Sub NetList_NamedWithAnAmpersandIsReadBackFromTheDrawing()
        Dim oHost As New AcadHost.Host(New StringReader(Envelope & vbLf & vbLf & Envelope & vbLf & vbLf), New StringWriter())
        oHost.Start({Core, PlugIn}, DrawingPath)
        Dim oNets As New CNetList()
        oNets.CreateNetList(Manifold())("NET-2").NetName = "T&A"
        oNets.SaveNetInfoInDrawing()
        Assert.Equal({"NET-1: 1-P, 2-P, 3-B", "T&A: 2-T, 3-A"}, NetStrings(New CNetList().ReadNetList(Manifold())))
        oHost.Stop()
    End Sub
End Class

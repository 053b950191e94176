Imports System.IO
Imports System.Xml.Linq
Imports Autodesk.AutoCAD.DatabaseServices
Imports Application = Autodesk.AutoCAD.ApplicationServices.Core.Application
Imports Xunit

''' <summary>EXpManifold typed in the AutoCAD stand-in's host on a ManifoldDrawing, its envelope picked.</summary>
Public Class ExportManifoldTests

    Private Shared Sub Run(ByVal oDrawing As ManifoldDrawing)
        Dim oHost As AcadHost.Host = oDrawing.Start("EXpManifold" & vbLf & oDrawing.Envelope & vbLf & vbLf, New StringWriter(), "HyDrawCADManifoldInterface.dll")
        oDrawing.Answering(AddressOf oHost.Run)
        oHost.Stop()
    End Sub

    <Fact>
    Public Sub EXpManifoldWritesTheValvesInTheEnvelopeAsCavitiesOnOneNet()
        Dim oDrawing As New ManifoldDrawing("CVT-10-2")
        Run(oDrawing)
        ' Each valve keeps one free port: the export names them and goes on.
        Assert.All(oDrawing.Messages, Sub(m) Assert.StartsWith("ExportToMdtools: Following items are not connected", m))
        Dim oXml As XElement = XElement.Load(oDrawing.XmlPath)
        Assert.Equal(Path.GetFileNameWithoutExtension(oDrawing.DrawingPath), oXml.Attribute("Manifold_Name").Value) ' the drawing's name, without its folder
        Dim oFootprints = oXml.Descendants("Footprint").ToList()
        Assert.Equal({"1", "2"}, oFootprints.Select(Function(f) f.Attribute("Component_ID").Value).ToArray())
        Assert.All(oFootprints, Sub(f) Assert.Equal("CVT-10-2", f.Attribute("Footprint_Name").Value))
        Assert.Equal({"NET-1"}, oXml.Descendants("Net").Select(Function(n) n.Attribute("Net_Name").Value).ToArray())
    End Sub

    ''' <summary>In one session on a hose: Env across it (two ports) with the property manager opened before it on the drawing the
    ''' host started with (then on the drawing opened again), PICK of each envelope port, SAE-6 typed as its Cavity Name in the palette and a unique Item ID,
    ''' then EXpManifold: the ports are written with that cavity.</summary>
    <Fact>
    Public Sub EXpManifoldWritesTheCavityTypedForEnvPortsInThePropertyManager()
        Dim oDrawing As New ManifoldDrawing(Nothing, Typed:="")
        Dim oTyped As New TypedLines
        Dim oHost As New AcadHost.Host(oTyped, New StringWriter())
        oHost.Start({"ObvaRia.dll", "HyDrawCADManifoldInterface.dll"}.Select(Function(f) Path.Combine(ManifoldDrawing.Dir, f)), oDrawing.DrawingPath)
        For Each Typed As String() In {New String() {"PropertyManager", "Env", "-2,-2", "4,2"}, New String() {"OPEN " & oDrawing.DrawingPath, "Env", "-2,-2", "4,2"}}
            oTyped.Lines.AddRange(Typed)
            oHost.Run()
            Dim oDoc As Autodesk.AutoCAD.ApplicationServices.Document = Application.DocumentManager.MdiActiveDocument
            Dim Ports As String(), Envelope As String
            Using tr As Transaction = oDoc.Database.TransactionManager.StartTransaction()
                Dim oSpace As DBObject() = CType(tr.GetObject(oDoc.Database.CurrentSpaceId, OpenMode.ForRead), BlockTableRecord).Cast(Of ObjectId)().Select(Function(id) tr.GetObject(id, OpenMode.ForRead)).ToArray()
                Ports = oSpace.OfType(Of BlockReference)().Where(Function(r) r.GetXDataForApplication("EnvelopeData") IsNot Nothing).Select(Function(r) r.Handle.ToString()).ToArray()
                Envelope = oSpace.OfType(Of Polyline)().Single(Function(p) p.GetXDataForApplication("VESTHyDrawEnv") IsNot Nothing).Handle.ToString()
            End Using
            For n As Integer = 1 To Ports.Length
                ' The palette shows what was picked last (first the envelope, which Env leaves picked): PICK alone clears it,
                ' after the half second the palette takes to follow a pick (twice that, for a loaded machine).
                Threading.Thread.Sleep(1200)
                oTyped.Lines.AddRange({"PICK", "PICK " & Ports(n - 1), "choose oGrid ""Cavity Name""", "set oGrid SAE-6", "choose oGrid ""Item ID""", "set oGrid P" & n})
                oHost.Run()
            Next
            oTyped.Lines.AddRange({"EXpManifold", Envelope, ""})
            oDrawing.Answering(AddressOf oHost.Run)
            Assert.Equal({"P1 SAE-6", "P2 SAE-6"}, XElement.Load(oDrawing.XmlPath).Descendants("Footprint").Select(Function(f) f.Attribute("Component_ID").Value & " " & f.Attribute("Footprint_Name").Value).OrderBy(Function(f) f))
            File.Delete(oDrawing.XmlPath)
        Next
        oHost.Stop()
    End Sub

    ''' <summary>Lines typed as the session goes on: each Run of the host reads those added since.</summary>
    Private Class TypedLines
        Inherits TextReader
        Public ReadOnly Lines As New List(Of String)
        Public Overrides Function ReadLine() As String
            If Lines.Count = 0 Then Return Nothing
            ReadLine = Lines(0)
            Lines.RemoveAt(0)
        End Function
    End Class

    <Fact>
    Public Sub EXpManifoldStopsWhenAValveHasNoCavity()
        Dim oDrawing As New ManifoldDrawing("")
        Run(oDrawing)
        Assert.Equal({"ExportToMdtools: Cavity footprint name missing in" & Environment.NewLine & "Components colon 1 and 2."}, oDrawing.Messages)
        Assert.False(File.Exists(oDrawing.XmlPath))
    End Sub
End Class

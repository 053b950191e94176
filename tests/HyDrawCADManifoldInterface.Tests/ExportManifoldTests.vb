Imports System.IO
Imports System.Xml.Linq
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
        Dim oFootprints = oXml.Descendants("Footprint").ToList()
        Assert.Equal({"1", "2"}, oFootprints.Select(Function(f) f.Attribute("Component_ID").Value).ToArray())
        Assert.All(oFootprints, Sub(f) Assert.Equal("CVT-10-2", f.Attribute("Footprint_Name").Value))
        Assert.Equal({"NET-1"}, oXml.Descendants("Net").Select(Function(n) n.Attribute("Net_Name").Value).ToArray())
    End Sub

    ''' <summary>The envelope ports that Env put where the hoses leave the envelope, given a Cavity Name (SAE-6) and an
    ''' item number: each is written with its cavity.</summary>
    <Fact>
    Public Sub EXpManifoldWritesTheEnvelopePortsWithTheirCavity()
        Dim oDrawing As New ManifoldDrawing(Nothing, "SAE-6")
        Run(oDrawing)
        Assert.Equal({"P1 SAE-6", "P2 SAE-6"}, XElement.Load(oDrawing.XmlPath).Descendants("Footprint").Select(Function(f) f.Attribute("Component_ID").Value & " " & f.Attribute("Footprint_Name").Value).OrderBy(Function(f) f))
    End Sub

    <Fact>
    Public Sub EXpManifoldStopsWhenAValveHasNoCavity()
        Dim oDrawing As New ManifoldDrawing("")
        Run(oDrawing)
        Assert.Equal({"ExportToMdtools: Cavity footprint name missing in" & Environment.NewLine & "Components colon 1 and 2."}, oDrawing.Messages)
        Assert.False(File.Exists(oDrawing.XmlPath))
    End Sub
End Class

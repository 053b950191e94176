Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports System.Xml.Linq
Imports Xunit

''' <summary>
''' The cavity browser's export to MDTools on a ManifoldDrawing in the AutoCAD stand-in's host: the envelope picked
''' at the prompt, the drawing read into the browser, then its Export button and the save dialog.
''' </summary>
Public Class ExportToMDToolsTests

    <Fact>
    Public Sub CavityBrowserExportsTheManifoldOfTheEnvelope()
        Dim oDrawing As New ManifoldDrawing("CVT-10-2")
        Dim oHost As AcadHost.Host = oDrawing.Start(oDrawing.Envelope & vbLf & vbLf, New StringWriter())
        DrameTix.CavityBrowser.SetResourceManager(New VestLocalization.ResManager)
        Using oForm As New Form, oBrowser As New DrameTix.CavityBrowser With {.Dock = DockStyle.Fill}
            oForm.Controls.Add(oBrowser)
            oForm.Show()
            oDrawing.Answering(Sub()
                                   Assert.True(oBrowser.ShowExportToMDTools(), String.Join(vbLf, oDrawing.Messages))
                                   CType(GetType(DrameTix.CavityBrowser).GetProperty("Export", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(oBrowser), Button).PerformClick()
                               End Sub)
        End Using
        oHost.Stop()
        ' Each valve keeps one free port: the export names them and goes on.
        Assert.All(oDrawing.Messages, Sub(m) Assert.StartsWith("ExportToMdtools: Following items are not connected", m))
        Dim oXml As XElement = XElement.Load(oDrawing.XmlPath)
        Assert.Equal({"CVT-10-2", "CVT-10-2"}, oXml.Descendants("Footprint").Select(Function(f) f.Attribute("Footprint_Name").Value).ToArray())
        Assert.Equal({"NET-1"}, oXml.Descendants("Net").Select(Function(n) n.Attribute("Net_Name").Value).ToArray())
        Assert.Equal("INCH", oXml.Descendants("Design_Units").Single().Attribute("Length").Value)
    End Sub

    ''' <summary>
    ''' The export to MDTools on the same envelope with the shipped tooling library (005 over the Access engine's
    ''' stand-in): the valves' cavity D03 is found there as a footprint, so both become valve patterns, and the
    ''' library's materials and cross-drill libraries are offered.
    ''' </summary>
    <Fact>
    Public Sub ExportToMDToolsReadsTheEnvelopesCavitiesFromTheLibrary()
        Dim oDrawing As New ManifoldDrawing("D03")
        Dim oUtility As New HyDrawCAD2024_Utility.CUtility With {.MDToolLibraryPath = Path.Combine(ManifoldDrawing.Dir, "MDToolsLibrary")}
        Dim oHost As AcadHost.Host = oDrawing.Start(oDrawing.Envelope & vbLf & vbLf, New StringWriter())
        DrameTix.ExportToMDTools.SetResourceManager(New VestLocalization.ResManager)
        Using oExport As New DrameTix.ExportToMDTools
            oDrawing.Answering(Sub() Assert.True(oExport.ShowExportToMDTools(), String.Join(vbLf, oDrawing.Messages)))
            Dim Items = Function(strCombo As String) CType(oExport.Controls.Find(strCombo, True).Single(), ComboBox).Items.Cast(Of Object)().Select(Function(o) o.ToString())
            Assert.Contains("Aluminium 6061", Items("BlankSizeComb"))
            Assert.Equal({"Standard"}, Items("XDrillComb"))
            Assert.Equal(2, CType(oExport.Controls.Find("DataGridPattern", True).Single(), DataGridView).RowCount)
        End Using
        oHost.Stop()
    End Sub

    ''' <summary>
    ''' The export's MDTools step on the same envelope: the partial XML that ShowExportToMDTools writes from the drawing
    ''' is completed, through the connection string the Export button builds, from the shipped inch library: each D03
    ''' cavity gets the steps of the footprint's cavity of its port. A cavity the library lacks stops it with its name.
    ''' </summary>
    <Fact>
    Public Sub ExportToMDToolsFillsThePartialXmlFromTheLibrary()
        Dim oDrawing As New ManifoldDrawing("D03")
        Dim Library As String = Path.Combine(ManifoldDrawing.Dir, "MDToolsLibrary")
        Dim oUtility As New HyDrawCAD2024_Utility.CUtility With {.MDToolLibraryPath = Library}
        Dim oHost As AcadHost.Host = oDrawing.Start(oDrawing.Envelope & vbLf & vbLf, New StringWriter())
        DrameTix.ExportToMDTools.SetResourceManager(New VestLocalization.ResManager)
        Using oExport As New DrameTix.ExportToMDTools
            oDrawing.Answering(Sub() Assert.True(oExport.ShowExportToMDTools(), String.Join(vbLf, oDrawing.Messages)))
        End Using
        oHost.Stop()
        Dim XmlPath As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "_Rev1.xml")
        Dim Connection As String = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source =  " & Library & "\InchVESTMDToolsLibrary.mdb"
        Dim ErrMsg As String = String.Empty
        Assert.True(New IxmeMex.XmlDataPopulator().AddDataToPartialXml(XmlPath, ErrMsg, Connection), ErrMsg)
        Dim oXml As XElement = XElement.Load(XmlPath)
        Dim oCavities = oXml.Descendants("Footprint").Elements("Cavity")
        Assert.Equal({"P", "T", "P", "T"}, oCavities.Select(Function(c) c.Attribute("Port_Application_Name").Value))
        Assert.All(oCavities, Sub(c) Assert.Equal({"0.295|0", "0.295|0.47"}, c.Descendants("Step").Select(Function(s) s.Attribute("Diameter").Value & "|" & s.Attribute("Depth").Value)))
        Assert.Equal("0.846", oCavities.First().Attribute("X_Dim").Value)
        oXml.Descendants("Footprint").First().SetAttributeValue("Footprint_Name", "D05")
        oXml.Save(XmlPath)
        Assert.False(New IxmeMex.XmlDataPopulator().AddDataToPartialXml(XmlPath, ErrMsg, Connection))
        Assert.Contains("D05", ErrMsg)
    End Sub

    ''' <summary>Each command is registered and, the licence stand-in refusing, ends at its check before any prompt.</summary>
    <Theory>
    <InlineData("HyDrawCavityBrowser")>
    <InlineData("HyDrawExportToMDTools")>
    Public Sub Command_StopsAtTheLicenceCheck(ByVal Command As String)
        Dim Output As New StringWriter()
        Dim oHost As New AcadHost.Host(New StringReader(Command & vbLf), Output)
        oHost.Start({GetType(DrameTix.DrameTixCommands).Assembly.Location}, Nothing)
        oHost.Run()
        oHost.Stop()
        Assert.Equal("Command: " & Command & "|Command:", Output.ToString().Trim().Replace(Environment.NewLine, "|"))
    End Sub
End Class

Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports System.Xml.Linq
Imports Xunit
Imports Acd = Autodesk.AutoCAD.DatabaseServices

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

    ''' <summary>The browser on the same envelope, whose stored manifold properties open with an XML declaration (the
    ''' buffer reader keeps one): the stored pressure is read and the browser filled.</summary>
    <Fact>
    Public Sub CavityBrowserReadsStoredPropertiesThatOpenWithAnXmlDeclaration()
        Dim oDrawing As New ManifoldDrawing("CVT-10-2")
        Dim oHost As AcadHost.Host = oDrawing.Start(oDrawing.Envelope & vbLf & vbLf, New StringWriter())
        Dim Props As Byte() = Text.Encoding.ASCII.GetBytes("<?xml version=""1.0""?><Manifold Manifold_Material=""Aluminum"" Mounting_Face=""4"" ManifoldPressure=""3000"" " &
            "Slenderness_Ratio=""25"" XDrill_Standard_To_Use=""SAE"" Blank_Sizes_To_Use=""Std"" Drill_Sizes_To_Use=""Std""><Mounting_Hole is_Through=""0"" No_Of_Holes=""0""/><Face_Properties/></Manifold>")
        Dim oDb As Acd.Database = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Database
        Using tr As Acd.Transaction = oDb.TransactionManager.StartTransaction()
            Dim oNod As Acd.DBDictionary = tr.GetObject(oDb.NamedObjectsDictionaryId, Acd.OpenMode.ForWrite)
            If oNod.ExtensionDictionary.IsNull Then oNod.CreateExtensionDictionary()
            Dim oRec As New Acd.Xrecord With {.Data = New Acd.ResultBuffer({New Acd.TypedValue(1001, "QuickManifoldsProperties")}.Concat(
                Enumerable.Range(0, (Props.Length + 126) \ 127).Select(Function(i) New Acd.TypedValue(1004, Props.Skip(i * 127).Take(127).ToArray()))).ToArray())}
            CType(tr.GetObject(oNod.ExtensionDictionary, Acd.OpenMode.ForWrite), Acd.DBDictionary).SetAt("QuickManifoldsProperties", oRec)
            tr.AddNewlyCreatedDBObject(oRec, True)
            tr.Commit()
        End Using
        DrameTix.CavityBrowser.SetResourceManager(New VestLocalization.ResManager)
        Using oForm As New Form, oBrowser As New DrameTix.CavityBrowser With {.Dock = DockStyle.Fill}
            oForm.Controls.Add(oBrowser)
            oForm.Show()
            oDrawing.Answering(Sub() Assert.True(oBrowser.ShowExportToMDTools(), String.Join(vbLf, oDrawing.Messages)))
            Assert.Equal("3000", oBrowser.Controls.Find("TxtManifoldPressure", True).Single().Text)
        End Using
        oHost.Stop()
    End Sub

    ''' <summary>
    ''' The export to MDTools on the same envelope with the shipped tooling library (005 over the Access engine's
    ''' stand-in): the valves' cavity D03 is found there as a footprint, so both become valve patterns, and the
    ''' library's materials and cross-drill libraries are offered; a click on the first pattern's face opens its editor.
    ''' </summary>
    <Fact>
    Public Sub ExportToMDToolsReadsTheEnvelopesCavitiesFromTheLibrary()
        Dim oDrawing As New ManifoldDrawing("D03")
        Dim oUtility As New HyDrawCAD2024_Utility.CUtility With {.MDToolLibraryPath = Path.Combine(ManifoldDrawing.Dir, "MDToolsLibrary")}
        Dim oHost As AcadHost.Host = oDrawing.Start(oDrawing.Envelope & vbLf & vbLf, New StringWriter())
        DrameTix.ExportToMDTools.SetResourceManager(New VestLocalization.ResManager)
        Using oExport As New DrameTix.ExportToMDTools, oForm As New Form
            oDrawing.Answering(Sub() Assert.True(oExport.ShowExportToMDTools(), String.Join(vbLf, oDrawing.Messages)))
            Dim Items = Function(strCombo As String) CType(oExport.Controls.Find(strCombo, True).Single(), ComboBox).Items.Cast(Of Object)().Select(Function(o) o.ToString())
            Assert.Contains("Aluminium 6061", Items("BlankSizeComb"))
            Assert.Equal({"Standard"}, Items("XDrillComb"))
            Dim oPattern As DataGridView = CType(oExport.Controls.Find("DataGridPattern", True).Single(), DataGridView)
            Assert.Equal(2, oPattern.RowCount)
            oForm.Controls.Add(oExport)
            oForm.Show()
            oPattern.CurrentCell = oPattern.Rows(0).Cells(1)
            GetType(DataGridView).GetMethod("OnCellMouseClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(oPattern, {New DataGridViewCellMouseEventArgs(1, 0, 0, 0, New MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0))})
            Assert.True(oPattern.IsCurrentCellInEditMode)
        End Using
        oHost.Stop()
    End Sub

    ''' <summary>
    ''' The Export button on an envelope drawn by Env across a hose, its two envelope ports given the cavity SAE-6,
    ''' driven by typed lines as in the host: the design page filled, P1 kept to the left face and P2 to the right, the
    ''' save dialog answered. The chosen file holds each port's cavity completed from the shipped inch library (steps,
    ''' machining, thread) with its face, the net between them, and the library's drills and material sections.
    ''' </summary>
    <Fact>
    Public Sub ExportWritesTheEnvelopesCavitiesCompletedFromTheLibrary()
        Dim oDrawing As New ManifoldDrawing(Nothing, "SAE-6")
        Dim Said As String = ExportTyped(oDrawing)
        Assert.DoesNotContain("message:", Said)
        Assert.DoesNotContain("error:", Said)
        Dim oXml As XElement = XElement.Load(oDrawing.XmlPath)
        Dim oPorts = oXml.Descendants("Footprint").ToArray()
        Assert.Equal({"P1 SAE-6 8", "P2 SAE-6 16"}, oPorts.Select(Function(f) f.Attribute("Component_ID").Value & " " & f.Attribute("Footprint_Name").Value & " " & f.Attribute("Placement_Option").Value))
        Assert.All(oPorts, Sub(f)
                               Assert.Equal({"1|0", "0.563|0.04", "0.438|0.71"}, f.Descendants("Step").Select(Function(t) t.Attribute("Diameter").Value & "|" & t.Attribute("Depth").Value))
                               Assert.Equal("Drill DR-7/16", f.Descendants("Row").Select(Function(r) r.Attribute("Operation")?.Value & " " & r.Attribute("Tool")?.Value).First())
                               Assert.Equal("9/16-18", f.Descendants("Thread").Single().Attribute("Thread_Size_1").Value)
                           End Sub)
        Assert.Equal({"NET-1"}, oXml.Descendants("Net").Select(Function(n) n.Attribute("Net_Name").Value))
        Assert.Equal(3, oXml.Descendants("Drill").Count())
        Assert.Equal(2, oXml.Descendants("XSection").Count())
    End Sub

    ''' <summary>The same Export on ports whose cavity (SAE-8) the MDTools library lacks: the panel marks them unavailable
    ''' and the Export stops at its validation message, writing no file.</summary>
    <Fact>
    Public Sub ExportStopsAtACavityTheLibraryLacks()
        Dim oDrawing As New ManifoldDrawing(Nothing, "SAE-8")
        Assert.Contains("Port cavity name is missing unavailable", ExportTyped(oDrawing))
        Assert.False(File.Exists(oDrawing.XmlPath))
    End Sub

    ''' <summary>The same Export on an envelope holding two cartridge valves of the shipped library (CHECK_VALVE: port names
    ''' 1 and 2; the cavity CVT-10-2, which its model CK-10-2 carries) between the envelope ports: the file holds the valves'
    ''' cavities and the ports'.</summary>
    <Fact>
    Public Sub ExportWritesTheLibraryCartridgeValvesWithTheirCavity()
        Dim oDrawing As New ManifoldDrawing("CVT-10-2", "SAE-6", "CHECK_VALVE")
        Dim Said As String = ExportTyped(oDrawing)
        Assert.True(File.Exists(oDrawing.XmlPath), Said)
        Assert.Equal({"1 CVT-10-2", "2 CVT-10-2", "P1 SAE-6", "P2 SAE-6"}, XElement.Load(oDrawing.XmlPath).Descendants("Footprint").Select(Function(f) f.Attribute("Component_ID").Value & " " & f.Attribute("Footprint_Name").Value).OrderBy(Function(f) f))
    End Sub

    ''' <summary>The cavity dialog for valves outside MDTools mode, its default: it loads with no library to list.</summary>
    <Fact>
    Public Sub AssignCavityNameLoadsOutsideMDToolsMode()
        DrameTix.AssignCavityName.SetResourceManager(New VestLocalization.ResManager)
        Using oDialog As New DrameTix.AssignCavityName("valves", 4, False, "", "", "", False)
            oDialog.Show()
            Assert.Empty(CType(oDialog.Controls.Find("LibNmList", True).Single(), ListBox).Items)
        End Using
    End Sub

    ''' <summary>Behind the licence check, what HyDrawExportToMDTools shows on the drawing's envelope, then the typed lines of
    ''' a user on it up to the Export button and its save dialog; gives what the session printed.</summary>
    Private Shared Function ExportTyped(ByVal oDrawing As ManifoldDrawing) As String
        Dim oUtility As New HyDrawCAD2024_Utility.CUtility With {.MDToolLibraryPath = Path.Combine(ManifoldDrawing.Dir, "MDToolsLibrary")}
        Dim Typed As New StringReader(String.Join(vbLf, {oDrawing.Envelope, "",
            "set WallThickTxtBox 0.2", "set ClearanceTxtBox 0.06", "set SlenderTxtBox 50",
            "set BlankSizeComb ""Aluminium 6061""", "set XDrillComb Standard", "set DrillDiaComb Custom",
            "click TabPageConstraints", "set TopPChk 1", "set FrntPChk 1", "set BtmPChk 1", "set BckPChk 1", "choose LftpChkList P2", "choose RghtPChkList P1",
            "click TabPageSubmit", "click BtnExport", "set fileNameComboBox " & oDrawing.XmlPath, "click openSaveButton"}) & vbLf)
        Dim Said As New StringWriter
        Dim oHost As AcadHost.Host = oDrawing.Start("", New StringWriter())
        Dim oTyped As New AcadHost.Host(Typed, Said)
        HostDialogs.Dialogs.Attach(AddressOf Typed.ReadLine, Said, Sub(Line) Return)
        DrameTix.ExportToMDTools.SetResourceManager(New VestLocalization.ResManager)
        Try
            Using oExport As New DrameTix.ExportToMDTools With {.Dock = DockStyle.Fill}, oForm As New Form
                Assert.True(oExport.ShowExportToMDTools(), Said.ToString())
                oForm.Controls.Add(oExport)
                oForm.Show()
                oTyped.Run()
            End Using
        Finally
            HostDialogs.Dialogs.Detach()
            oHost.Stop()
        End Try
        Return Said.ToString()
    End Function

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

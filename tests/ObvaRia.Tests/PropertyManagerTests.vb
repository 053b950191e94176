Imports System.IO
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Xunit

''' <summary>
''' The property manager's library jobs typed in the host program on a pump of the shipped library
''' inserted through CInsertSymbol (as the library explorer does), the dialogs driven by typed lines.
''' </summary>
Public Class PropertyManagerTests
    Private ReadOnly Drawing As New CommandTests
    Private Shared ReadOnly Dir As String = Path.GetDirectoryName(GetType(PropertyManagerTests).Assembly.Location)

    ''' <summary>Inserts a pump (or another symbol of the library, by default of its Pumps folder) of the library model (none: "") into the drawing and saves it; the model's linked accessories are offered and kept.</summary>
    Private Function InsertPump(ByVal ModelCode As String, Optional ByVal ComponentType As String = "Pump", Optional ByVal Symbol As String = "PUMP_FIXED", Optional ByVal OEM As String = "", Optional ByVal Folder As String = "Hydraulic Symbols/Symbols/Pumps/Pumpsdwg") As String
        Dim oHost As New AcadHost.Host(New StringReader("SAVE " & Drawing.DrawingPath & vbLf), New StringWriter())
        oHost.Start({Path.Combine(Dir, "ObvaRia.dll")}, Drawing.DrawingPath)
        Dim oInsert As New ObvaRia.CInsertSymbol With {.AskInsertionPoint = False, .InsertPointX = 0, .InsertPointY = 4, .ModelCode = ModelCode,
            .DataLibrary = "Generic", .SymbolType = "Hydraulic", .ComponentType = ComponentType, .DrawingName = Symbol & ".dwg",
            .DrawingFolderPath = Path.Combine(Dir, "HyDrawLibrary", "Symbols", Folder)}
        Dim SymbolId As ObjectId, Message As String = ""
        Dim Answerer As EventHandler = Sub(s, e) Windows.Forms.Application.OpenForms.OfType(Of HyDrawSystem.FLinkedAccessories)().ToList().ForEach(Sub(f) f.DialogResult = DialogResult.OK)
        AddHandler Windows.Forms.Application.Idle, Answerer
        Try
            Assert.True(If(OEM = "", oInsert.InsertSymbol(SymbolId, Message), oInsert.InsertSymbol(SymbolId, Message, HyDrawCAD2024_Utility.Settings.ESymbolSource.OEM, OEM)), Message)
        Finally
            RemoveHandler Windows.Forms.Application.Idle, Answerer
        End Try
        oHost.Run()
        oHost.Stop()
        Return SymbolId.Handle.ToString()
    End Function

    ''' <summary>What the host program printed in the last session.</summary>
    Private Output As String

    ''' <summary>Types the lines in the host program on the drawing, as a user does, saves it and opens the saved drawing.</summary>
    Private Function RunSession(ByVal ParamArray Lines As String()) As Document
        Dim Saved As String = Drawing.DrawingPath & ".session.dwg"
        Dim Arguments As String = String.Join(" ", {Path.Combine(Dir, "AcadHost.exe"), "--load", Path.Combine(Dir, "ObvaRia.dll"), Drawing.DrawingPath}.Select(Function(a) """" & a & """"))
        Using oProcess As Diagnostics.Process = Diagnostics.Process.Start(New Diagnostics.ProcessStartInfo("mono", Arguments) With {.RedirectStandardInput = True, .RedirectStandardOutput = True, .UseShellExecute = False})
            oProcess.StandardInput.Write(String.Join(vbLf, Lines) & vbLf & "SAVE " & Saved & vbLf)
            oProcess.StandardInput.Close()
            Output = oProcess.StandardOutput.ReadToEnd()
            oProcess.WaitForExit()
            Assert.DoesNotContain("error:", Output)
        End Using
        Return Application.DocumentManager.Open(Saved, False)
    End Function

    ''' <summary>The pump's model code and its accessories' types and model codes, read back from the saved drawing.</summary>
    Private Shared Function ReadBack(ByVal oDoc As Document, ByVal Pump As String) As String()
        Using tr As Transaction = oDoc.Database.TransactionManager.StartTransaction()
            Dim oSymbols As New ObvaRia.SymbolProperty(oDoc), oPump As Entity = CommandTests.Read(Of Entity)(tr, oDoc, Pump)
            Return {oSymbols.ReadModelProperties(oPump).Item("ModelCode").Value.ToString()}.Concat(oSymbols.ReadAccessory(oPump).Cast(Of HyDrawSystem.Accessory)().Select(Function(a) a.ComponentType & " " & a.ModelData.Item("ModelCode").Value.ToString())).ToArray()
        End Using
    End Function

    ''' <summary>An inserted pump's Max Flow and Max Pressure carry a flow and a pressure unit: the component library's
    ''' unit categories are numbered as the units settings number them; the model's and its linked filter's values come
    ''' in the (inch) drawing's units, named once.</summary>
    <Fact>
    Public Sub InsertedPumpsFlowAndPressureCarryFlowAndPressureUnits()
        Dim Pump As String = InsertPump("P-100-A")
        Dim oDoc As Document = Application.DocumentManager.Open(Drawing.DrawingPath, False)
        Using tr As Transaction = oDoc.Database.TransactionManager.StartTransaction()
            Dim oDictionary As DBDictionary = CType(tr.GetObject(CommandTests.Read(Of Entity)(tr, oDoc, Pump).ExtensionDictionary, OpenMode.ForRead), DBDictionary)
            Dim oData As ResultBuffer = CType(tr.GetObject(oDictionary.GetAt("VESTHyDraw"), OpenMode.ForRead), Xrecord).Data
            Dim oXml As Xml.Linq.XElement = Xml.Linq.XElement.Parse(Text.Encoding.UTF8.GetString(oData.AsArray().Where(Function(v) v.TypeCode = 1004).SelectMany(Function(v) CType(v.Value, Byte())).ToArray()))
            Dim Unit = Function(Name As String) oXml.Element("ModelData").Elements("Property").Single(Function(p) p.Attribute("InternalName").Value = Name).Attribute("PrimaryUnit").Value
            Assert.Contains(Unit("MaxFlow"), {"lpm", "gpm"})
            Assert.Contains(Unit("MaxPressure"), {"bar", "psi"})
            Dim MaxFlows = oXml.Descendants("Property").Where(Function(p) p.Attribute("InternalName").Value = "MaxFlow").Select(Function(p) p.Attribute("DisplayName").Value & " " & p.Attribute("Value").Value)
            Assert.Equal({"Max Flow {gpm} 26.42", "Max Flow {gpm} 31.7"}, MaxFlows.ToArray())
        End Using
    End Sub

    <Fact>
    Public Sub SearchFromLibraryPutsTheChosenModelOnThePump()
        Dim Pump As String = InsertPump("")
        Dim oDoc As Document = RunSession("SearchFromLibrary", Pump, "", "set rbAllModels 1", "click ButtSearch", "choose DGVModelProperties P-200-A", "click ButtOK", "click OK")
        ' The model's linked filter is offered and taken.
        Assert.Equal({"P-200-A", "Filter F-10"}, ReadBack(oDoc, Pump))
        ' The library's 200 lpm and 210 bar, in the units of the (inch) drawing.
        Using tr As Transaction = oDoc.Database.TransactionManager.StartTransaction()
            Dim oModel As HyDrawSystem.Properties = New ObvaRia.SymbolProperty(oDoc).ReadModelProperties(CommandTests.Read(Of Entity)(tr, oDoc, Pump))
            Assert.Equal({"52.8", "3046"}, {oModel.Item("MaxFlow").Value, oModel.Item("MaxPressure").Value})
        End Using
    End Sub

    <Fact>
    Public Sub SearchFromLibraryOnAnOEMSymbolPutsTheOEMsModelWithItsLinkedDocumentsOnIt()
        Dim Pump As String = InsertPump("", OEM:="Valvco")
        ' The OEM service on a free port of 127.0.0.1, where TalvaBex's settings point the host program.
        Dim oPort As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        oPort.Start()
        Dim Address As String = "http://127.0.0.1:" & CType(oPort.LocalEndpoint, Net.IPEndPoint).Port & "/"
        oPort.Stop()
        File.WriteAllText(Path.Combine(Dir, "TalvaBex.dll.config"), Text.RegularExpressions.Regex.Replace(File.ReadAllText(Path.Combine(Dir, "TalvaBex.dll.config")), "http://127\.0\.0\.1:\d+/", Address))
        Dim oService As ServiceModel.ServiceHost = ComponentServices.ComponentServicesHost.Start(Address, Path.Combine(Dir, "HyDrawLibrary", "Data"))
        Dim oDoc As Document
        Try
            oDoc = RunSession("SearchFromLibrary", Pump, "", "click ButtSearch", "choose DGVModelProperties P-100-B", "click ButtOK")
        Finally
            oService.Close()
        End Try
        Assert.Equal({"P-100-B"}, ReadBack(oDoc, Pump))
        Using tr As Transaction = oDoc.Database.TransactionManager.StartTransaction()
            ' The OEM's 100 lpm in the units of the (inch) drawing.
            Assert.Equal("26.42", New ObvaRia.SymbolProperty(oDoc).ReadModelProperties(CommandTests.Read(Of Entity)(tr, oDoc, Pump)).Item("MaxFlow").Value)
            Dim oLinked As HyDrawSystem.LinkedData = New ObvaRia.SymbolProperty(oDoc).ReadLinkedData(CommandTests.Read(Of Entity)(tr, oDoc, Pump))
            Assert.Equal({"P-100.pdf"}, oLinked.LinkedDocuments.Cast(Of HyDrawSystem.LinkedDocument)().Select(Function(d) d.FileName).ToArray())
        End Using
    End Sub

    <Fact>
    Public Sub SearchFromLibraryOnAMotorPumpAdaptorPutsTheChosenAdaptorOnIt()
        Dim Adaptor As String = InsertPump("", "Pump Motor Adaptor", "PUMP_MOTOR_ADAPTOR")
        ' No pump or motor beside it: every adaptor of the library is offered.
        Dim oDoc As Document = RunSession("SearchFromLibrary", Adaptor, "", "choose GridAdaptors BH-132B", "click ButOK")
        Assert.Equal({"BH-132B"}, ReadBack(oDoc, Adaptor))
        Using tr As Transaction = oDoc.Database.TransactionManager.StartTransaction()
            Assert.Equal("600200", New ObvaRia.SymbolProperty(oDoc).ReadModelProperties(CommandTests.Read(Of Entity)(tr, oDoc, Adaptor)).Item("PartNumber").Value)
        End Using
    End Sub

    <Fact>
    Public Sub AccessoryAddInThePaletteAddsAnAccessoryOfAChosenTypeAndOfAllTypes()
        Dim Pump As String = InsertPump("")
        Dim oDoc As Document = RunSession("PropertyManager", "PICK " & Pump, "click Add", "set ChkCompAsAcc 0",
            "set ComboCompType Filter", "click ButtSearch", "choose DGVAll F-10", "click ButAdd",
            "set ComboCompType ""All accessory types""", "click ButtSearch", "choose DGVAll F-10", "click ButAdd", "click ButSave")
        ' The second add raised the quantity of the filter's row to two.
        Assert.Equal({"", "Filter F-10", "Filter F-10"}, ReadBack(oDoc, Pump))
    End Sub

    <Fact>
    Public Sub AccessoryAddInThePaletteListsTheLinkedAccessoriesOfTheModel()
        ' The filter linked to P-100-A came with the pump; unticked in the list, it is taken off.
        Dim Pump As String = InsertPump("P-100-A")
        Dim oDoc As Document = RunSession("PropertyManager", "PICK " & Pump, "click Add", "choose DGVLinked Valvco Included", "set DGVLinked 0", "click ButSave")
        Assert.Equal({"P-100-A"}, ReadBack(oDoc, Pump))
    End Sub

    <Fact>
    Public Sub SaveToLibraryOfAPortWithoutDescriptionAsksForItsEmptyCavityName()
        Dim Port As String = InsertPump("", "Port", "00148Circle", Folder:="Miscellaneous Symbols/dwg")
        Dim oDoc As Document = Application.DocumentManager.Open(Drawing.DrawingPath, False)
        Using tr As Transaction = oDoc.Database.TransactionManager.StartTransaction()
            Dim oSymbols As New ObvaRia.SymbolProperty(oDoc), oPort As Entity = CommandTests.Read(Of Entity)(tr, oDoc, Port)
            Dim oModel As HyDrawSystem.Properties = oSymbols.ReadModelProperties(oPort)
            oModel.RemoveProperty("Description")
            oSymbols.SaveModelProperties(oPort, oModel)
            tr.Commit()
        End Using
        oDoc.Database.SaveAs(Drawing.DrawingPath, DwgVersion.Current)
        Dim oPermission As New HyDrawCAD2024_Utility.CUtility With {.IsLocalDataPermission = True, .IsCorporateDataPermission = True}
        RunSession("PropertyManager", "PICK " & Port, "click btnSave")
        Assert.Contains("And cavity name.", Output)
    End Sub

    <Fact>
    Public Sub PluggedPortTakesTheTextStyleOfTheOpenPort()
        Dim Port As String = InsertPump("", "Port", "00148Circle", Folder:="Miscellaneous Symbols/dwg")
        ' The plugged variant of the library's port, which the library does not ship.
        Dim Symbols As String = Path.Combine(Dir, "HyDrawLibrary", "Symbols", "Miscellaneous Symbols", "dwg")
        File.Copy(Path.Combine(Symbols, "00148Circle.dwg"), Path.Combine(Symbols, "00148CIRCLE1.dwg"), True)
        Dim oDoc As Document = Application.DocumentManager.Open(Drawing.DrawingPath, False)
        Using tr As Transaction = oDoc.Database.TransactionManager.StartTransaction()
            Dim oPort As BlockReference = CommandTests.Read(Of BlockReference)(tr, oDoc, Port)
            CType(tr.GetObject(oPort.AttributeCollection(0), OpenMode.ForWrite), AttributeReference).Height = 0.7
            tr.Commit()
        End Using
        oDoc.Database.SaveAs(Drawing.DrawingPath, DwgVersion.Current)
        Try
            oDoc = RunSession("PropertyManager", "PICK " & Port, "click btnPlugged")
        Finally
            File.Delete(Path.Combine(Symbols, "00148CIRCLE1.dwg"))
        End Try
        ' The plugged port in the open port's place keeps its text's style.
        Using tr As Transaction = oDoc.Database.TransactionManager.StartTransaction()
            Dim ms As BlockTableRecord = CType(tr.GetObject(oDoc.Database.CurrentSpaceId, OpenMode.ForRead), BlockTableRecord)
            Dim oPlugged As BlockReference = ms.Cast(Of ObjectId)().Select(Function(id) tr.GetObject(id, OpenMode.ForRead)).OfType(Of BlockReference)().Single(Function(r) Not {Drawing.Valve1, Drawing.Valve2, Port}.Contains(r.Handle.ToString()))
            Assert.Equal(0.7, CType(tr.GetObject(oPlugged.AttributeCollection(0), OpenMode.ForRead), AttributeReference).Height)
        End Using
    End Sub
End Class

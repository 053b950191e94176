' Runs TalvaBex's library classes against the component library copied beside the test assembly.
' UseLibrary sets CUtility's three library paths and adds a document before each test's calls.
' Jobs that write get a private copy from CopyOfLibrary, so the built library is left as it was.
' Other tests build their own inputs: an Excel workbook written with EPPlus, a modal dialog driven
' by WinForms timers inside its own message loop, and a configuration read in a separate
' AppDomain.
Imports System.IO
Imports HyDrawCAD2024_Utility
Imports HyDrawSystem
Imports TalvaBex
Imports Xunit

''' <summary>
''' The component library jobs through TalvaBex, with CUtility pointed (as a user sets it) at the
''' library built beside the tests, or at a copy of it where a job writes.
''' </summary>
Public Class LibraryTests
    ''' <summary>
    ''' The library folder copied next to the test assembly. Tests that only read use it in place.
    ''' </summary>
    Private Shared ReadOnly Built As String = Path.Combine(Path.GetDirectoryName(GetType(LibraryTests).Assembly.Location), "HyDrawLibrary")

    ''' <summary>Points the library paths at the folder and opens a drawing, as the commands run in one.</summary>
    Private Shared Sub UseLibrary(ByVal Folder As String)
        Dim oUtility As New CUtility
        oUtility.DataPath = Path.Combine(Folder, "Data")
        oUtility.SymbolLibraryPath = Path.Combine(Folder, "Symbols")
        oUtility.SubSystemDataPath = Path.Combine(Folder, "SubSystems")
        Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.Add("")
    End Sub

    Private Shared Function CopyOfLibrary() As String
        ' A fresh, uniquely named folder per call, so a copy never collides with an earlier one.
        Dim Folder As String = Path.Combine(Path.GetTempPath(), "talvabex-" & Guid.NewGuid.ToString("N"))
        For Each sFile As String In Directory.GetFiles(Built, "*", SearchOption.AllDirectories)
            ' Cutting Built.Length + 1 characters drops the root and its separator:
            ' Built\Data\x.mdb becomes Data\x.mdb under the new folder.
            Dim sTarget As String = Path.Combine(Folder, sFile.Substring(Built.Length + 1))
            ' Creates any nested folders first, since File.Copy does not create them.
            Directory.CreateDirectory(Path.GetDirectoryName(sTarget))
            File.Copy(sFile, sTarget)
        Next
        Return Folder
    End Function

    <Fact>
    Public Sub ComponentTypesAreListedFromTheLibrary()
        UseLibrary(Built)
        Using oData As New ComponentData
            ' Only membership is checked, so the order and any extra types returned do not matter.
            Dim Types = oData.GetComponentTypes(1, False).AsEnumerable.Select(Function(r) r("ComponentType").ToString).ToList
            Assert.Contains("Pump", Types)
            Assert.Contains("Valve", Types)
        End Using
    End Sub

    <Fact>
    Public Sub ASearchWithCriteriaFindsTheModelsThatMeetThem()
        UseLibrary(Built)
        Using oData As New ComponentData
            Dim SearchBy As String = "MODELCODE", Multiple As Boolean
            ' Multiple is passed by reference and set by the search. It starts False, so the
            ' assertion below shows the search changed it.
            Dim oFound As DataTable = oData.GetSearchDataBaseModel({1}, New String() {}, "P-", {"MaxPressure", "200", ""}, SearchBy, 1, Utilities.EnumUnitType.Metric, {">="}, Multiple)
            ' The expected pair is "P-" model codes that also meet the ">=" pressure criterion, in
            ' this exact order.
            Assert.Equal({"P-100-A", "P-200-A"}, oFound.AsEnumerable.Select(Function(r) r("ModelCode").ToString).ToArray)
            Assert.True(Multiple)
        End Using
    End Sub

    <Fact>
    Public Sub AValueIsConvertedBetweenTwoUnits()
        UseLibrary(Built)
        Using oGen As New HyDrawGenData
            ' 10 bar is about 145.04 psi, yet the result reads "145", so the returned text is
            ' shortened rather than the full product.
            Assert.Equal("145", oGen.GetConvertedValue("10", oGen.GetUnitID("bar"), oGen.GetUnitID("psi")))
            ' A value that is not a number is returned unchanged instead of failing.
            Assert.Equal("abc", oGen.GetConvertedValue("abc", oGen.GetUnitID("bar"), oGen.GetUnitID("psi")))
        End Using
    End Sub

    <Fact>
    Public Sub TheSymbolLibraryMenuTreeIsRead()
        UseLibrary(Built)
        ' The menu database is opened by its path inside the built library.
        Dim oLibrary As New SymbolLibraryData(Path.Combine(Built, "Symbols", "Hydraulic Symbols", "MenuData", "HydraulicGenericData.mdb"))
        Dim oMenu As DataTable = oLibrary.GetMenuData()
        Assert.Contains("Pumps", oMenu.AsEnumerable.Select(Function(r) r("NodeName").ToString))
        ' The menu tree is stored as rows linked by ParentID. DataTable.Select finds the one node
        ' by name and reads its parent.
        Assert.Equal(2, CInt(oMenu.Select("NodeName='Relief Valves'")(0)("ParentID")))
    End Sub

    <Fact>
    Public Sub AComponentSavedIsReadBack()
        UseLibrary(CopyOfLibrary())
        Using oData As New ComponentData
            Dim oModel As New Properties
            oModel.AddProperty(New PropertySpec("ModelCode", "Model Code", "P-300-T"))
            oModel.AddProperty(New PropertySpec("Description", "Description", "Test pump"))
            ' InsertCompData reports success as True. The saved model is then read back by its
            ' code with the same unit type.
            Assert.True(oData.InsertCompData(oModel, 1, 1, Utilities.EnumUnitType.Metric))
            Dim oRead As DataTable = oData.GetModelData(1, "P-300-T", Utilities.EnumUnitType.Metric)
            Assert.Equal("Test pump", oRead.Rows(0)("Description").ToString)
        End Using
    End Sub

    <Fact>
    Public Sub AMissingLibraryFileIsAFailedConnection()
        ' The folder does not exist. Constructing ComponentData does not throw, and the failure is
        ' reported by ErrorInConnection.
        UseLibrary(Path.Combine(Path.GetTempPath(), "talvabex-none"))
        Using oData As New ComponentData
            Assert.True(oData.ErrorInConnection())
        End Using
    End Sub

    <Fact>
    Public Sub TheERPWorkbookIsQueriedByItsKeyColumn()
        ' A fixed path is reused across runs, so any existing Parts sheet is deleted before a new
        ' one is added.
        Dim sBook As String = Path.Combine(Path.GetTempPath(), "talvabex-erp.xlsx")
        Using oPackage As New OfficeOpenXml.ExcelPackage(New FileInfo(sBook))
            If oPackage.Workbook.Worksheets("Parts") IsNot Nothing Then oPackage.Workbook.Worksheets.Delete("Parts")
            Dim oSheet = oPackage.Workbook.Worksheets.Add("Parts")
            ' Starting at A1, LoadFromArrays writes the header row and then three data rows, all
            ' as strings.
            oSheet.Cells("A1:B1").LoadFromArrays({New Object() {"Model Code", "Max. Pressure"}, New Object() {"P-100-A", "250"}, New Object() {"P-200-A", "210"}, New Object() {"V-10-N", "350"}})
            oPackage.Save()
        End Using
        Dim oERP As New ERPInterfaceData(sBook)
        ' The Excel OLE DB provider turns the "." in the header into "#", hence [Max# Pressure]. A
        ' worksheet is addressed as [Parts$].
        Dim oRows As DataTable = oERP.ReadExcel("Select [Model Code] as ModelCode,[Max# Pressure] as MaxPressure from [Parts$] where [Model Code] IN ('P-200-A','V-10-N')")
        Assert.Equal({"P-200-A", "V-10-N"}, oRows.AsEnumerable.Select(Function(r) r("ModelCode").ToString).ToArray)
        ' The second matching row is V-10-N. Its cell was written as text, so it compares as the
        ' string "350".
        Assert.Equal("350", oRows.Rows(1)("MaxPressure"))
    End Sub
    <Fact>
    Public Sub FComponentSelectFindsAPumpOfTheLibrary()
        UseLibrary(Built)
        Dim oPump As New Component With {.Application = "Hydraulic"}
        oPump.InternalProperties.AddProperty(New PropertySpec("ComponentType", "Component Type", "Pump"))
        oPump.InternalProperties.AddProperty(New PropertySpec("SymbolName", "Symbol Name", "PUMP_FIXED"))
        oPump.InternalProperties.AddProperty(New PropertySpec("LibraryName", "Library Name", "Hydraulic Symbols"))
        Dim Listed As New List(Of String), oFault As Exception = Nothing
        ' The user's part, once the modal dialog is up: type a model code, search, click the second row, OK.
        Dim oTimer As New Timer With {.Interval = 300}
        AddHandler oTimer.Tick, Sub()
                                    Dim oForm = Application.OpenForms.OfType(Of FComponentSelect).FirstOrDefault
                                    If oForm Is Nothing OrElse Not oForm.Visible Then Return
                                    ' Stopped at once so the steps run only once.
                                    oTimer.Stop()
                                    ' A message box on the way (no result, an error) is closed and fails the test.
                                    Dim oWatch As New Timer With {.Interval = 2000}
                                    ' A message box would start its own modal loop and stall the
                                    ' steps. Every 2 s this closes any other open form and records
                                    ' its text as the test's fault.
                                    AddHandler oWatch.Tick, Sub()
                                                                For Each oOther In Application.OpenForms.Cast(Of Form).Where(Function(f) f IsNot oForm).ToArray
                                                                    oFault = New Exception("Message shown: " & String.Join(" ", oOther.Controls.Cast(Of Control).Select(Function(c) c.Text)))
                                                                    oOther.Close()
                                                                Next
                                                            End Sub
                                    oWatch.Start()
                                    Try
                                        CType(oForm.Controls.Find("rbAllModels", True)(0), RadioButton).Checked = True
                                        oForm.Controls.Find("TxtModelCode", True)(0).Text = "P-"
                                        CType(oForm.Controls.Find("ButtSearch", True)(0), Button).PerformClick()
                                        Dim oGrid = CType(oForm.Controls.Find("DGVModelProperties", True)(0), DataGridView)
                                        ' Records every listed model code. IndexOf then finds the
                                        ' row of P-200-A.
                                        Listed.AddRange(oGrid.Rows.Cast(Of DataGridViewRow).Select(Function(r) r.Cells("ModelCode").Value.ToString))
                                        oGrid.CurrentCell = oGrid.Rows(Listed.IndexOf("P-200-A")).Cells("ModelCode")
                                        ' OnCellMouseClick is protected, so it is invoked through
                                        ' reflection to raise CellMouseClick the way a real click
                                        ' would. Setting CurrentCell alone does not raise it.
                                        GetType(DataGridView).GetMethod("OnCellMouseClick", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(oGrid, {New DataGridViewCellMouseEventArgs(oGrid.CurrentCell.ColumnIndex, oGrid.CurrentCell.RowIndex, 1, 1, New MouseEventArgs(MouseButtons.Left, 1, 1, 1, 0))})
                                        CType(oForm.Controls.Find("ButtOK", True)(0), Button).PerformClick()
                                    Catch ex As Exception
                                        oFault = ex
                                    End Try
                                    oWatch.Stop()
                                    ' Closes the dialog if OK did not, so SelectComponent returns
                                    ' and the test cannot hang.
                                    If oForm.Visible Then oForm.Close()
                                End Sub
        ' Started before the blocking call below, since nothing runs after it until the dialog
        ' closes.
        oTimer.Start()
        FComponentSelect.SetResourceManager(New VestLocalization.ResManager)
        Dim oModel As ModelData = New FComponentSelect().SelectComponent(oPump, Utilities.EnumUnitType.Metric, False, False, False, Nothing, "", "", False, False)
        Assert.Null(oFault)
        ' Sorted because the grid's row order is not under test. P-100-B appears here because this
        ' search has no pressure criterion.
        Assert.Equal({"P-100-A", "P-100-B", "P-200-A"}, Listed.OrderBy(Function(s) s).ToArray)
        ' The returned model is the clicked row, not the first one listed.
        Assert.Equal("P-200-A", oModel.GetPropertyByInternalName("ModelCode").Value)
    End Sub

    ''' <summary>TalvaBex.dll.config with the usual chain-trust check of the service certificate and no custom validator
    ''' type (read in a domain of its own, beside a copy of the assembly) still gives the data service client.</summary>
    <Fact>
    Public Sub AChainTrustConfigurationGivesTheDataServiceClient()
        Dim Folder As String = Path.Combine(Path.GetTempPath(), "talvabex-" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(Folder)
        ' Copies only the top-level files of the test output folder. The library subfolder is not
        ' needed here.
        For Each sFile As String In Directory.GetFiles(Path.GetDirectoryName(Built))
            File.Copy(sFile, Path.Combine(Folder, Path.GetFileName(sFile)))
        Next
        Dim sConfig As String = Path.Combine(Folder, "TalvaBex.dll.config")
        ' Swaps the custom validator settings for ChainTrust in the copied config only.
        File.WriteAllText(sConfig, File.ReadAllText(sConfig).Replace("certificateValidationMode=""Custom"" customCertificateValidatorType=""TalvaBex.MyX509Validator, TalvaBex""", "certificateValidationMode=""ChainTrust"""))
        ' ApplicationBase makes the new domain load assemblies from the copy, so TalvaBex sits
        ' beside the rewritten config.
        Dim oDomain As AppDomain = AppDomain.CreateDomain("chaintrust", Nothing, New AppDomainSetup With {.ApplicationBase = Folder})
        ' DoCallBack runs the shared method in the other domain. Only a Boolean comes back,
        ' through domain data, so the client object never crosses domains.
        oDomain.DoCallBack(AddressOf ConfigureClient)
        Assert.True(CBool(oDomain.GetData("client")))
        Directory.Delete(Folder, True)
    End Sub

    Private Shared Sub ConfigureClient()
        ' Stores True when the configurator returned a client, for the calling domain to read with
        ' GetData.
        AppDomain.CurrentDomain.SetData("client", HyDrawDataServiceClientConfigurator.GetConfiguredClient() IsNot Nothing)
    End Sub
End Class

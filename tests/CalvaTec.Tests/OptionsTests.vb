' Drives the options dialogs and pages the way a user would: each test finds controls by name,
' sets their values and raises button clicks, then reads back what was stored in the active
' drawing or in the settings files. The shared constructor runs once before the first test. It
' empties a temp folder, points XDG_CONFIG_HOME into it, stores the build's library folders
' through CUtility and starts one host on the assembly holding CSettings. FormsShownBy closes and
' records any form a call opens, so message boxes and pickers cannot block a test.
' SaveThroughOptions wraps open, change, OK and read-back for the main dialog. Tests share the
' folder and the stored settings, so several work relative to the current value or restore what
' they change.
Imports System.IO
Imports CalvaTec
Imports HyDrawCAD2024_Utility
Imports Xunit

''' <summary>
''' The Options command and dialogs under Xvfb, on a drawing open in the AutoCAD stand-in's host.
''' The licence stand-in refuses, so `op` ends at its check; the tests of the dialog begin behind it.
''' </summary>
Public Class OptionsTests
    ''' <summary>
    ''' One folder for the whole class; the workbook, mapping XML, templates and config all land
    ''' here, so the constructor deletes and recreates it to drop files left by an earlier run.
    ''' </summary>
    Private Shared ReadOnly Dir As String = Path.Combine(Path.GetTempPath(), "calvatec-tests")
    ''' <summary>
    ''' Assigned once in the shared constructor and not read again in this class; the field keeps
    ''' the started host referenced for the class's lifetime.
    ''' </summary>
    Private Shared ReadOnly Host As AcadHost.Host

    ''' <summary>
    ''' The order here matters for what follows: the config location is set first, the library paths
    ''' are stored next, then the host starts, and last the dialogs get their resource managers
    ''' before any test constructs them.
    ''' </summary>
    Shared Sub New()
        ' Recursive delete; Directory.Delete throws IOException if a file inside is still held
        ' open, which fails the class before any test runs.
        If Directory.Exists(Dir) Then Directory.Delete(Dir, True)
        Directory.CreateDirectory(Dir)
        ' Per-user configuration on Linux is looked up under XDG_CONFIG_HOME, so values written by
        ' CUtility in these tests stay inside the temp folder.
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", Path.Combine(Dir, "config"))
        ' The component library that ships with the build.
        Dim library As String = Path.Combine(Path.GetDirectoryName(GetType(OptionsTests).Assembly.Location), "HyDrawLibrary")
        ' The paths outlive this throwaway instance: later tests build new CUtility objects and
        ' read stored values back, as the SetLibrary test does with LocalDataPath.
        With New CUtility()
            .LocalDataPath = Path.Combine(library, "Data")
            .LocalSymbolLibraryPath = Path.Combine(library, "Symbols")
            .LocalSubSystemDataPath = Path.Combine(library, "SubSystems")
            ' Selects the local folders just set; the data-page test restores this flag to True in
            ' its Finally.
            .IsLocalData = True
        End With
        ' An empty reader queues no commands for this host, and its output goes to a writer that
        ' nothing reads.
        Host = New AcadHost.Host(New StringReader(""), New StringWriter())
        Host.Start({GetType(CSettings).Assembly.Location}, Nothing)
        NewfSettings.SetResourceManager(New VestLocalization.ResManager)
        fSetLibrary.SetResourceManager(New VestLocalization.ResManager)
    End Sub

    ''' <summary>
    ''' Searches all descendants. Index 0 throws when no control has the name, and DirectCast throws
    ''' when the type differs, so a renamed or retyped control fails the test right here; if several
    ''' share the name, the first match is used.
    ''' </summary>
    Private Shared Function Find(Of T As Control)(parent As Control, name As String) As T
        Return DirectCast(parent.Controls.Find(name, True)(0), T)
    End Function

    ''' <summary>Runs the call; every form it opens is closed, and the text of each is returned.</summary>
    Private Shared Function FormsShownBy(ByVal show As Action, ByVal ParamArray keep() As Form) As List(Of String)
        Dim shown As New List(Of String)
        ' A WinForms timer only ticks while the UI thread pumps messages, that is, while show runs
        ' a modal loop or calls DoEvents. After a plain non-modal Show returns, the timer is
        ' disposed, so forms opened later are neither closed nor recorded.
        Using timer As New Timer With {.Interval = 300}
            AddHandler timer.Tick, Sub()
                                       ' ToArray takes a snapshot first because Close changes
                                       ' Application.OpenForms during the loop; forms passed in
                                       ' keep are the caller's own and stay open.
                                       For Each dialog As Form In Application.OpenForms.Cast(Of Form)().Where(Function(f) Not keep.Contains(f)).ToArray()
                                           ' The record is every non-public String instance field
                                           ' declared on the form's type, joined by spaces, not
                                           ' its Text; tests look for a message inside it with
                                           ' Contains.
                                           shown.Add(String.Join(" ", dialog.GetType().GetFields(Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Where(Function(f) f.FieldType Is GetType(String)).Select(Function(f) CStr(f.GetValue(dialog)))))
                                           dialog.Close()
                                       Next
                                   End Sub
            timer.Start()
            show()
        End Using
        Return shown
    End Function

    ''' <summary>
    ''' Calls the protected OnClick through reflection so Click is raised directly;
    ''' Button.PerformClick does nothing when the button cannot be selected, for example on a page
    ''' that is not visible.
    ''' </summary>
    Private Shared Sub Click(ByVal button As Button)
        GetType(Button).GetMethod("OnClick", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(button, {EventArgs.Empty})
    End Sub

    <Fact>
    Public Sub OpCommandStopsAtTheLicenceCheck()
        Dim output As New StringWriter()
        Dim opened As List(Of String) = FormsShownBy(Sub()
                                                         ' Two input lines are queued, the command and the
                                                         ' page name that follows it; Run consumes them and
                                                         ' writes its replies to output, which the assertions
                                                         ' below search.
                                                         Dim h As New AcadHost.Host(New StringReader("op" & vbLf & "UpdateFromExcelSetting" & vbLf), output)
                                                         h.Start({GetType(CSettings).Assembly.Location}, Nothing)
                                                         h.Run()
                                                     End Sub)
        ' An empty list means the command opened no form at all, since the timer would have closed
        ' and recorded any dialog.
        Assert.Empty(opened)
        Assert.DoesNotContain("Unknown command", output.ToString())
        Assert.DoesNotContain("Error in command", output.ToString())
        ' Calling showOptions directly also returns Cancel, so the refusal does not depend on
        ' going through the command line.
        Assert.Equal(DialogResult.Cancel, New CSettings().showOptions(0))
    End Sub

    ''' <summary>The page UpdateFromExcelSetting opens ("Update from excel") lists the sheets of the stored workbook and the first one's
    ''' columns, and maps the columns to library properties (the model code among them) into the XML beside the workbook.</summary>
    <Fact>
    Public Sub UpdateFromExcelPageListsTheWorkbooksSheetsAndColumns()
        ' Built with EPPlus: Valves has a header row (ModelCode, MaxPressure) and one data row,
        ' and Notes holds a single cell, so the first sheet's columns are exactly those two
        ' headers.
        Dim book As String = Path.Combine(Dir, "Parts.xlsx")
        Using package As New OfficeOpenXml.ExcelPackage(New FileInfo(book))
            package.Workbook.Worksheets.Add("Valves").Cells("A1").LoadFromArrays({New Object() {"ModelCode", "MaxPressure"}, New Object() {"RV-100", "250"}})
            package.Workbook.Worksheets.Add("Notes").Cells("A1").Value = "Text"
            package.Save()
        End Using
        Dim utility As New CUtility With {.ERPPath = book}
        ' The second argument names the tree node the dialog opens on, which the TreeAppSetting
        ' assertion checks.
        Using dialog As New NewfSettings(1, "UpdateFromExcel")
            Dim shown As List(Of String) = FormsShownBy(Sub() dialog.Show(), dialog)
            Dim columns As CheckedListBox = Find(Of CheckedListBox)(dialog, "ChkListBoxSelectColumn")
            ' The page reads the workbook in the background.
            Dim waited As Stopwatch = Stopwatch.StartNew()
            ' Polls with DoEvents until the column list fills or 20 seconds pass; on timeout the
            ' loop ends and the column assertion fails instead of hanging.
            Do While columns.Items.Count = 0 AndAlso waited.ElapsedMilliseconds < 20000
                Application.DoEvents()
            Loop
            Assert.Empty(shown)
            Assert.Equal("UpdateFromExcel", Find(Of TreeView)(dialog, "TreeAppSetting").SelectedNode.Name)
            ' Sheet names come back in workbook order, and the columns come from the first sheet's
            ' header row.
            Assert.Equal({"Valves", "Notes"}, Find(Of ComboBox)(dialog, "CmbExcelSheet").Items.Cast(Of String))
            Assert.Equal({"ModelCode", "MaxPressure"}, columns.Items.Cast(Of String))
            ' Both columns are mapped (MaxPressure by its name, ModelCode picked in the property list) into the XML beside the workbook.
            Dim page As ERPSettingsCtl = Find(Of ERPSettingsCtl)(dialog, "ErpSettingsCtl1")
            Click(Find(Of Button)(page, "BtnSelection"))
            Click(Find(Of Button)(page, "Button1"))
            ' Row 0, column 1 is made current before the map button is pressed; the property
            ' chosen in the dialog that button opens must end up against ModelCode, as the first
            ' Contains checks.
            Find(Of DataGridView)(page, "DataGridViewMapProp").CurrentCell = Find(Of DataGridView)(page, "DataGridViewMapProp").Rows(0).Cells(1)
            Dim typed As New StringReader("set LstProperties ModelCode" & vbLf & "click OK" & vbLf)
            ' Each ReadLine answers one step of the opened dialog: first set LstProperties to
            ' ModelCode, then click OK. Lines written back are ignored.
            HostDialogs.Dialogs.Attach(AddressOf typed.ReadLine, New StringWriter(), Sub(line) Return)
            Try
                Click(Find(Of Button)(page, "BtnMapProperty"))
            Finally
                ' Detach runs in Finally so a failing click cannot leave the script attached for
                ' the next dialog another test opens.
                HostDialogs.Dialogs.Detach()
            End Try
            Click(Find(Of Button)(page, "BtnOK"))
            ' The mapping file is read from Dir, the workbook's own folder; ReadAllText throws if
            ' OK did not write it.
            Dim mapping As String = File.ReadAllText(Path.Combine(Dir, "UpdateFromExcelConfiguration.xml"))
            Assert.Contains("InternalName=""ModelCode"" ColumnName=""ModelCode""", mapping)
            Assert.Contains("InternalName=""MaxPressure"" ColumnName=""MaxPressure""", mapping)
        End Using
    End Sub

    ''' <summary>Opens the dialog on the active drawing, lets change() set its pages, presses OK and returns the drawing's settings.</summary>
    Private Shared Function SaveThroughOptions(ByVal change As Action(Of NewfSettings)) As Settings
        ' The document is captured before the dialog opens, so the settings are read back from the
        ' same drawing the dialog edited.
        Dim doc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Using dialog As New NewfSettings(0, "")
            ' DoEvents after Show lets the dialog finish loading and gives the timer a chance to
            ' close any form opened while loading.
            Dim shown As List(Of String) = FormsShownBy(Sub()
                                                            dialog.Show()
                                                            Application.DoEvents()
                                                        End Sub, dialog)
            change(dialog)
            ' OK typed as in the host: the dialog's own, not the hidden "Update from excel" page's button of that name.
            shown.AddRange(FormsShownBy(Sub() HostDialogs.Dialogs.Execute("click BtnOK"), dialog))
        End Using
        Return CUtility.ReadData(doc)
    End Function

    <Fact>
    Public Sub OptionsSaveASettingOfEachTabIntoTheDrawing()
        ' The checkbox is flipped relative to the stored value, so the test proves a save
        ' whichever state an earlier test left.
        Dim before As Settings = CUtility.ReadData(Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument)
        Dim saved As Settings = SaveThroughOptions(Sub(dialog)
                                                       ' A digits-only ID is stored unchanged; compare the
                                                       ' mixed "A100" case below.
                                                       Find(Of TextBox)(dialog, "TxtCompItemID").Text = "200"
                                                       Find(Of CheckBox)(dialog, "ChkCommandLine").Checked = Not before.UseCommandLine
                                                   End Sub)
        Assert.Equal("200", saved.CompItemIDStartWith)
        Assert.Equal(Not before.UseCommandLine, saved.UseCommandLine)
    End Sub

    ''' <summary>Browse, with the template folder already chosen picked again, keeps the page's saved file choices.</summary>
    <Fact>
    Public Sub TemplateBrowseKeepsTheSavedFileChoices()
        ' CreateDirectory returns the folder's info; FullName is the absolute path that
        ' TitleBlockPath must equal. The .dwt file only has to exist, so it is left empty.
        Dim templates As String = Directory.CreateDirectory(Path.Combine(Dir, "Templates")).FullName
        File.WriteAllText(Path.Combine(templates, "Sheet.dwt"), "")
        Dim size As String = Nothing
        ' The first save stores the folder and Sheet.dwt for the first size row; size keeps that
        ' row's label from column 0.
        SaveThroughOptions(Sub(dialog)
                               Find(Of TextBox)(dialog, "TxtPath").Text = templates
                               Dim grid As DataGridView = Find(Of DataGridView)(dialog, "DGVTitleSize")
                               size = CStr(grid.Rows(0).Cells(0).Value)
                               grid.Rows(0).Cells(1).Value = "Sheet.dwt"
                           End Sub)
        ' The second pass presses Browse and answers its dialog with OK, so the folder already
        ' chosen is picked again.
        Dim saved As Settings = SaveThroughOptions(Sub(dialog)
                                                       Dim typed As New StringReader("click OK" & vbLf)
                                                       HostDialogs.Dialogs.Attach(AddressOf typed.ReadLine, New StringWriter(), Sub(line) Return)
                                                       Try
                                                           Click(Find(Of Button)(dialog, "TitleBlockBrowse"))
                                                       Finally
                                                           HostDialogs.Dialogs.Detach()
                                                       End Try
                                                   End Sub)
        Assert.Equal(templates, saved.TitleBlockPath)
        Assert.Equal(size & "@Sheet.dwt", If(saved.DrawingUnit = Settings.EnumUnitType.Imperial, saved.TitleInchSize, saved.TitleMMSize))
    End Sub

    <Fact>
    Public Sub SetLibraryTestsTheLocationAndStoresIt()
        Dim library As String = Path.Combine(Path.GetDirectoryName(GetType(OptionsTests).Assembly.Location), "HyDrawLibrary")
        Dim empty As String = Directory.CreateDirectory(Path.Combine(Dir, "Empty")).FullName
        ' Storing the empty folder first means a refused OK can be detected: the stored path must
        ' still be that folder afterwards.
        Dim utility As New CUtility With {.LocalDataPath = empty}
        Using dialog As New fSetLibrary()
            FormsShownBy(Sub() dialog.Show(), dialog)
            Find(Of TextBox)(dialog, "TextCompDataPath").Text = empty
            Find(Of TextBox)(dialog, "TextLibraryDataPath").Text = Path.Combine(library, "Symbols")
            Find(Of TextBox)(dialog, "TextStackDataPath").Text = Path.Combine(library, "SubSystems")
            ' The Data folder is empty, so OK must show a message whose fields contain the
            ' localized InvalidDataLibraryFolderDataFileDoesNotExist text; the timer closes it.
            Dim shown As List(Of String) = FormsShownBy(Sub() Click(Find(Of Button)(dialog, "OK_Button")), dialog)
            Assert.Contains(shown, Function(t) t.Contains(New VestLocalization.ResManager().GetString("InvalidDataLibraryFolderDataFileDoesNotExist")))
            Assert.Equal(empty, utility.LocalDataPath)
            Find(Of TextBox)(dialog, "TextCompDataPath").Text = Path.Combine(library, "Data")
            ' With the real Data folder, OK opens no form, and a fresh CUtility reads the new path
            ' back from storage.
            Assert.Empty(FormsShownBy(Sub() Click(Find(Of Button)(dialog, "OK_Button")), dialog))
        End Using
        Assert.Equal(Path.Combine(library, "Data"), New CUtility().LocalDataPath)
    End Sub

    <Fact>
    Public Sub SetLibrarySavesASQLLoginThatTheDataPathPageReadsBack()
        Dim library As String = Path.Combine(Path.GetDirectoryName(GetType(OptionsTests).Assembly.Location), "HyDrawLibrary")
        Using dialog As New fSetLibrary()
            FormsShownBy(Sub() dialog.Show(), dialog)
            Find(Of RadioButton)(dialog, "rdbbtnMSSQLSetLib").Checked = True
            ' The server name given is the path of an existing, empty file; OK with these values
            ' must open no message.
            File.WriteAllBytes(Path.Combine(Dir, "Server.db"), {})
            Find(Of TextBox)(dialog, "TxtLocalServerNameSQL").Text = Path.Combine(Dir, "Server.db")
            Find(Of TextBox)(dialog, "TxtLocalDatabasenameSQL").Text = "HyDraw"
            Find(Of TextBox)(dialog, "TxtLocalUserNameSQL").Text = "designer"
            Find(Of TextBox)(dialog, "TxtLocalPwdSQL").Text = "secret"
            Find(Of TextBox)(dialog, "TextLibraryDataPathSQL").Text = Path.Combine(library, "Symbols")
            Find(Of TextBox)(dialog, "TextStackDataPathSQL").Text = Path.Combine(library, "SubSystems")
            Assert.Empty(FormsShownBy(Sub() Click(Find(Of Button)(dialog, "OK_Button")), dialog))
        End Using
        ' A fresh page loads the stored login, so the round trip goes through storage rather than
        ' through the dialog's own fields.
        Using page As New DataPathCtl()
            page.LoadDataPath()
            Assert.Equal("designer", Find(Of TextBox)(page, "TxtLocalUserNameSQL").Text)
            Assert.Equal("secret", Find(Of TextBox)(page, "TxtLocalPwdSQL").Text)
        End Using
        ' Switches the library mode back to local so later tests building CUtility do not run in
        ' SQL mode.
        With New CUtility()
            .UseSQLLibrary = False
        End With
    End Sub

    <Fact>
    Public Sub OptionsSaveTheDrawingUnit()
        Dim before As Settings = CUtility.ReadData(Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument)
        ' Picks the unit opposite to the stored one, so the test proves a save either way: Metric
        ' becomes Imperial and Imperial becomes Metric.
        Dim other As Settings.EnumUnitType = If(before.DrawingUnit = Settings.EnumUnitType.Metric, Settings.EnumUnitType.Imperial, Settings.EnumUnitType.Metric)
        Dim saved As Settings = SaveThroughOptions(Sub(dialog) Find(Of RadioButton)(dialog, If(other = Settings.EnumUnitType.Metric, "RadMetric", "RadImperial")).Checked = True)
        Assert.Equal(other, saved.DrawingUnit)
    End Sub

    <Fact>
    Public Sub OptionsRejectAMixedItemIDAndTrimIt()
        Dim shown As New List(Of String)
        ' The text is set inside FormsShownBy because changing it raises the message the assertion
        ' looks for. "A100" mixes letters and digits, and the stored start becomes "A".
        Dim saved As Settings = SaveThroughOptions(Sub(dialog) shown = FormsShownBy(Sub() Find(Of TextBox)(dialog, "TxtCompItemID").Text = "A100", dialog))
        Assert.Contains(shown, Function(t) t.Contains(New VestLocalization.ResManager().GetString("ItemIdShouldBeEitherNumericOrAlphabetic")))
        Assert.Equal("A", saved.CompItemIDStartWith)
    End Sub

    Private Shared Function SavedListSettings() As ListSettings
        ' Reads the list settings file through XmlSerializer; a missing or malformed file throws
        ' here and fails the calling test.
        Using reader As New StreamReader(New CUtility().ListsSettingsFile)
            Return DirectCast(New Xml.Serialization.XmlSerializer(GetType(ListSettings)).Deserialize(reader), ListSettings)
        End Using
    End Function

    <Fact>
    Public Sub SelectPartColumnsAddsThePickedColumnToThePartsList()
        Dim preselected As New List(Of String), listed As New List(Of String)
        Dim picked As String = Nothing
        Dim before As New List(Of String)
        SaveThroughOptions(Sub(dialog)
                               ' Each row is recorded as its internal name (cell 0's Tag) and its
                               ' header (cell 1's Value) joined by "|", the same shape as
                               ' InternalName|Name in the saved columns.
                               before.AddRange(Find(Of DataGridView)(dialog, "PartListDataGridColumnView").Rows.Cast(Of DataGridViewRow).Select(Function(r) CStr(r.Cells(0).Tag & "|" & r.Cells(1).Value)))
                               ' Clicking the add button opens the picker and waits there; the
                               ' timer ticks inside that wait, acts on the picker once, then stops
                               ' itself before pressing the picker's OK.
                               Using timer As New Timer With {.Interval = 300}
                                   AddHandler timer.Tick, Sub()
                                                              Dim picker As DSelectPartColumns = Application.OpenForms.OfType(Of DSelectPartColumns)().FirstOrDefault()
                                                              If picker Is Nothing Then Return
                                                              timer.Stop()
                                                              Dim list As CheckedListBox = Find(Of CheckedListBox)(picker, "CheckedListBox1")
                                                              ' Item index 1 is matched against the rows' internal
                                                              ' names, and index 2 is paired with it as the picked
                                                              ' column's name.
                                                              preselected.AddRange(list.CheckedItems.Cast(Of Object).Select(Function(i) CStr(i.Item(1))))
                                                              listed.AddRange(list.Items.Cast(Of Object).Select(Function(i) CStr(i.Item(1))))
                                                              ' Takes the first unticked property; First throws if
                                                              ' every property is already ticked, which fails the
                                                              ' test.
                                                              Dim index As Integer = Enumerable.Range(0, list.Items.Count).First(Function(i) Not list.GetItemChecked(i))
                                                              picked = CStr(list.Items(index).Item(1) & "|" & list.Items(index).Item(2))
                                                              list.SetItemChecked(index, True)
                                                              Click(Find(Of Button)(picker, "OK_Button"))
                                                          End Sub
                                   timer.Start()
                                   Click(Find(Of Button)(dialog, "PartListAddNewBtn"))
                               End Using
                           End Sub)
        Dim columns As Columns() = SavedListSettings().Lists("PartsList").Format(0).Columns
        ' Item ID and Quantity stay; the other columns stay, in their order, while their property is ticked, and the picked one comes last.
        Dim kept = before.Where(Function(c) {"ItemID", "Quantity"}.Concat(preselected).Contains(c.Split("|"c)(0)))
        ' The picker starts with the list's current columns ticked.
        Assert.Equal(before.Select(Function(c) c.Split("|"c)(0)).Where(Function(c) listed.Contains(c)).OrderBy(Function(c) c), preselected.OrderBy(Function(c) c))
        ' Example: rows ItemID, Quantity and X, with only X still ticked and Y picked, must save
        ' as ItemID, Quantity, X, Y.
        Assert.Equal(kept.Concat({picked}), columns.Select(Function(c) c.InternalName & "|" & c.Name))
    End Sub

    <Fact>
    Public Sub OptionsSaveAListFormatsColumns()
        Dim removed As String = Nothing
        SaveThroughOptions(Sub(dialog)
                               Dim grid As DataGridView = Find(Of DataGridView)(dialog, "PartListDataGridColumnView")
                               ' Makes the last column current and records its internal name from
                               ' the Tag; delete acts on the current column.
                               grid.CurrentCell = grid.Rows(grid.Rows.Count - 1).Cells(0)
                               removed = CStr(grid.CurrentCell.Tag)
                               Click(Find(Of Button)(dialog, "PartListDeleteColumnBtn"))
                           End Sub)
        Assert.DoesNotContain(SavedListSettings().Lists("PartsList").Format(0).Columns, Function(c) c.InternalName = removed)
    End Sub

    ''' <summary>In SQL mode the data page copies SQL settings that differ from the stored local ones into them
    ''' and leaves the Access library's local or corporate choice as it was.</summary>
    <Fact>
    Public Sub DataPageMigratesSQLSettingsAndKeepsTheAccessChoice()
        ' Finally puts back the constructor's state, local Access data with the SQL library off,
        ' whatever the assertions do.
        Dim utility As New CUtility()
        Try
            utility.UseSQLLibrary = True
            utility.IsLocalData = False
            utility.IsSQLLocalData = True
            utility.LocalSQLServerName = "Server2"
            ' Persists the four values so the page reads them when it loads.
            utility.SaveConfigFile("")
            FormsShownBy(Sub() Call New DataPathCtl().LoadDataPath())
            Assert.False(New CUtility().IsLocalData)
            ' "Server2" differs from the SQL server setting, so it is overwritten; the expected
            ' empty string is that setting's value here.
            Assert.Equal("", New CUtility().LocalSQLServerName)
        Finally
            utility.UseSQLLibrary = False
            utility.IsLocalData = True
        End Try
    End Sub

    <Fact>
    Public Sub OptionsSaveTheConnectionPageWithABlankVelocity()
        Dim before As Settings = CUtility.ReadData(Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument)
        Dim saved As Settings = SaveThroughOptions(Sub(dialog)
                                                       ' The velocity is blanked while the grid checkbox
                                                       ' flips, so the save must succeed and still keep the
                                                       ' stored velocity.
                                                       Find(Of TextBox)(dialog, "TxtPressureLineVelocity").Text = ""
                                                       Find(Of CheckBox)(dialog, "chkGridSquare").Checked = Not before.GridSquare
                                                   End Sub)
        Assert.Equal(Not before.GridSquare, saved.GridSquare)
        Assert.Equal(before.PressureLineVelocity, saved.PressureLineVelocity)
    End Sub

    <Fact>
    Public Sub OptionsSaveTheSearchCriteriaBesideAPropertyTheLibraryLacks()
        Dim stored As New SearchCriteria With {.SearchUsing = "MODELCODE"}
        ' The stored criteria carry a property, RetiredProperty, that the library lacks; the file
        ' is written before the dialog loads it.
        stored.AddProperty(New oPropertyy With {.DisplayName = "Retired", .InternalName = "RetiredProperty", .Condition = ">="})
        Dim serializer As New Xml.Serialization.XmlSerializer(GetType(SearchCriteria))
        Using writer As New StreamWriter(New CUtility().SearchCriteriaSettingsFile)
            serializer.Serialize(writer, stored)
        End Using
        SaveThroughOptions(Sub(dialog) Find(Of RadioButton)(dialog, "RadPartNo").Checked = True)
        Using reader As New StreamReader(New CUtility().SearchCriteriaSettingsFile)
            ' Choosing the part-number option must still save PARTNUMBER despite the unknown
            ' property.
            Assert.Equal("PARTNUMBER", DirectCast(serializer.Deserialize(reader), SearchCriteria).SearchUsing)
        End Using
    End Sub

    ''' <summary>Presses the dialog's add-columns button, lets pick() change the picker's property list, and presses OK.</summary>
    Private Shared Sub PickPartColumns(ByVal dialog As NewfSettings, ByVal pick As Action(Of CheckedListBox))
        ' Same timer pattern as in the columns test: the Tick waits for the picker, stops itself,
        ' lets pick change the list and presses OK, all inside the modal wait that the add click
        ' starts.
        Using timer As New Timer With {.Interval = 300}
            AddHandler timer.Tick, Sub()
                                       Dim picker As DSelectPartColumns = Application.OpenForms.OfType(Of DSelectPartColumns)().FirstOrDefault()
                                       If picker Is Nothing Then Return
                                       timer.Stop()
                                       pick(Find(Of CheckedListBox)(picker, "CheckedListBox1"))
                                       Click(Find(Of Button)(picker, "OK_Button"))
                                   End Sub
            timer.Start()
            Click(Find(Of Button)(dialog, "PartListAddNewBtn"))
        End Using
    End Sub

    <Fact>
    Public Sub SelectPartColumnsKeepsTheOrderOfTheColumnsStillPicked()
        Dim moved As New List(Of String)
        SaveThroughOptions(Sub(dialog)
                               ' The property listed after the last one ticked is added, moved above that one, and OK is pressed again with no change.
                               PickPartColumns(dialog, Sub(list) list.SetItemChecked(Enumerable.Range(0, list.Items.Count).Last(Function(i) list.GetItemChecked(i)) + 1, True))
                               Dim grid As DataGridView = Find(Of DataGridView)(dialog, "PartListDataGridColumnView")
                               ' The row above the new last column is moved down, so the new
                               ' column ends up above it.
                               grid.CurrentCell = grid.Rows(grid.Rows.Count - 2).Cells(0)
                               Click(Find(Of Button)(dialog, "PartListMoveDownBtn"))
                               moved.AddRange(grid.Rows.Cast(Of DataGridViewRow).Select(Function(r) CStr(r.Cells(0).Tag)))
                               ' Reopening the picker with no change must keep the moved order,
                               ' which the assertion compares with the saved columns.
                               PickPartColumns(dialog, Sub(list)
                                                       End Sub)
                           End Sub)
        Assert.Equal(moved, SavedListSettings().Lists("PartsList").Format(0).Columns.Select(Function(c) c.InternalName))
    End Sub

    ''' <summary>A port shape toggled on the external port page reloads the gauge port page: its symbol lists keep one entry a shape.</summary>
    <Fact>
    Public Sub GaugePortListsKeepOneEntryAShapeWhenAPortShapeIsToggled()
        ' A 48 by 48 bitmap saved as GIF under Custom gives the custom port shape an image to
        ' list.
        Dim gifs As String = Path.Combine(New CUtility().SymbolLibraryPath, "Miscellaneous Symbols", "Custom", "gif")
        Directory.CreateDirectory(gifs)
        Using gif As New Drawing.Bitmap(48, 48)
            gif.Save(Path.Combine(gifs, "Valve.gif"), Drawing.Imaging.ImageFormat.Gif)
        End Using
        Try
            Using dialog As New NewfSettings(0, "")
                FormsShownBy(Sub() dialog.Show(), dialog)
                Find(Of CheckBox)(dialog, "ChkCustom").Checked = True
                Dim circle As CheckBox = Find(Of CheckBox)(dialog, "chkCircle")
                ' Ticking Custom and flipping the circle shape triggers the gauge page reload; a
                ' count of 1 in each list means the reload did not add the shape twice.
                circle.Checked = Not circle.Checked
                Dim gauge As Control = Find(Of Control)(dialog, "GaugePortCtl1")
                Assert.Equal(1, Find(Of ComboBox)(gauge, "CmbOpenPort").Items.Count)
                Assert.Equal(1, Find(Of ComboBox)(gauge, "CmbClosePort").Items.Count)
            End Using
        Finally
            ' Deletes the Custom folder in Finally so the extra image never reaches later tests.
            Directory.Delete(Path.GetDirectoryName(gifs), True)
        End Try
    End Sub

End Class

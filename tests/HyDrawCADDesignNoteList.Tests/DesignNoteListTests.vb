' Runs the design-note list form inside a hosted AutoCAD session. Start loads the symbol plug-in
' and the design-note plug-in, inserts two relief-valve symbols from the library beside the test
' assembly, saves a note on each and collects their ids in Symbols. Most tests pass Symbols to
' FDesignNoteList.GetInstance, drive the form by finding its controls by name, and then read the
' resulting drawing table, grid rows or workbook. The host answers its prompts from the typed
' lines, and the save dialog of the export is filled in by a timer through reflection.
Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports HyDrawCAD_DesignNoteList
Imports OfficeOpenXml
Imports Xunit
Imports Application = Autodesk.AutoCAD.ApplicationServices.Core.Application

''' <summary>Two relief valves of the shipped symbol library (items 1 and 2), each with a design note; the
''' design-note list of both (upper-cased, as its default format asks) is inserted as a table and exported
''' to a workbook.</summary>
Public Class DesignNoteListTests
    ''' <summary>
    ''' The test assembly's folder, where the library copy and both plug-in assemblies are expected.
    ''' </summary>
    Private Shared ReadOnly Dir As String = Path.GetDirectoryName(GetType(DesignNoteListTests).Assembly.Location)
    ''' <summary>
    ''' Root of the library; Start takes its Data, Symbols and SubSystems folders from here.
    ''' </summary>
    Private Shared ReadOnly Library As String = Path.Combine(Dir, "HyDrawLibrary")
    ''' <summary>
    ''' Instance field: xUnit makes a new class instance for each test, so each test gets its own
    ''' workbook name.
    ''' </summary>
    Private ReadOnly Workbook As String = Path.Combine(Path.GetTempPath(), "designnotes-" & Guid.NewGuid.ToString("N") & ".xlsx")
    ''' <summary>
    ''' Start adds ids in insertion order, so index 0 is the first valve and index 1 the second.
    ''' </summary>
    Private ReadOnly Symbols As New ObjectIdCollection

    ''' <summary>
    ''' The shared constructor runs before any instance exists, so the variable is set before the
    ''' first host or utility object is made.
    ''' </summary>
    Shared Sub New()
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", Path.Combine(Path.GetTempPath(), "designnotelist-tests", "config"))
    End Sub

    ''' <summary>Starts the host with the typed lines and draws the valves with their notes.</summary>
    Private Function Start(ByVal Typed As String) As AcadHost.Host
        ' These paths are set before the host starts and before any symbol is inserted.
        Dim oUtility As New HyDrawCAD2024_Utility.CUtility
        oUtility.DataPath = Path.Combine(Library, "Data")
        oUtility.SymbolLibraryPath = Path.Combine(Library, "Symbols")
        oUtility.SubSystemDataPath = Path.Combine(Library, "SubSystems")
        Dim oHost As New AcadHost.Host(New StringReader(Typed), New StringWriter())
        oHost.Start({Path.Combine(Dir, "ObvaRia.dll"), Path.Combine(Dir, "HyDrawCADDesignNoteList.dll")}, Nothing)
        Dim oProperty As New ObvaRia.SymbolProperty(Application.DocumentManager.MdiActiveDocument)
        For Each Note As String In {"Set relief to 210 bar", "Torque 25 Nm"}
            ' Symbols.Count grows on each pass, so the first valve goes to (0,0) and the second to
            ' (5,0); AskInsertionPoint False keeps the insert from reading a typed line.
            Dim oInsert As New ObvaRia.CInsertSymbol With {.AskInsertionPoint = False, .InsertPointX = 5 * Symbols.Count, .InsertPointY = 0,
                .DataLibrary = "Generic", .SymbolType = "Hydraulic", .ComponentType = "Valve", .DrawingName = "RELIEF_VALVE.dwg",
                .DrawingFolderPath = Path.Combine(Library, "Symbols", "Hydraulic Symbols", "Symbols", "Valves", "Valvesdwg")}
            ' Message takes the insert's failure text, which becomes the assertion message.
            Dim SymbolId As ObjectId, Message As String = ""
            Assert.True(oInsert.InsertSymbol(SymbolId, Message), Message)
            ' The note needs the new symbol's id, so it is saved only after the insert succeeds.
            oProperty.SaveDesignNote(SymbolId, Note)
            Symbols.Add(SymbolId)
        Next
        ' Set after drawing and before any form is created by the tests.
        FDesignNoteList.SetResourceManager(New VestLocalization.ResManager)
        Return oHost
    End Function

    Private Shared Sub Click(ByVal oForm As Form, ByVal Name As String)
        ' Find searches nested controls; indexing (0) throws if no control has the name, and the
        ' cast throws if it is not a Button.
        CType(oForm.Controls.Find(Name, True)(0), Button).PerformClick()
    End Sub

    <Fact>
    Public Sub DesignNoteList_IsInsertedAsATableOfItemsAndNotes()
        ' The two typed points answer the host's prompts while the table is placed; only the
        ' table's contents are checked.
        Dim oHost As AcadHost.Host = Start("0,20" & vbLf & "40,0" & vbLf)
        Dim oForm As FDesignNoteList = FDesignNoteList.GetInstance(Symbols)
        oForm.Show()
        Click(oForm, "ButtInsert")
        ' The host is stopped before the database is read back.
        oHost.Stop()
        Dim oDoc As Document = Application.DocumentManager.MdiActiveDocument
        Using tr As Transaction = oDoc.Database.TransactionManager.StartTransaction()
            Dim ms As BlockTableRecord = CType(tr.GetObject(oDoc.Database.CurrentSpaceId, OpenMode.ForRead), BlockTableRecord)
            ' Single fails if the current space holds no table or more than one.
            Dim oTable As Table = ms.Cast(Of ObjectId)().Select(Function(id) tr.GetObject(id, OpenMode.ForRead)).OfType(Of Table)().Single()
            Dim Texts As String() = Enumerable.Range(0, oTable.Rows.Count).Select(Function(r) oTable.Cells(r, 0).TextString & "|" & oTable.Cells(r, 1).TextString).ToArray()
            ' Only the last two rows are compared, so title or header rows above them do not
            ' matter; the notes come back upper-cased.
            Assert.Equal({"1|SET RELIEF TO 210 BAR", "2|TORQUE 25 NM"}, Texts.Skip(Texts.Length - 2))
        End Using
    End Sub

    ''' <summary>A format whose first column has no internal name (left out of the list): Item ID keeps its own
    ''' alignment (right) in the list and its own width (1 inch, the drawing's unit) in the table.</summary>
    <Fact>
    Public Sub AColumnLeftOutOfTheFormatShiftsNoAlignmentOrWidth()
        Dim oHost As AcadHost.Host = Start("0,20" & vbLf & "40,0" & vbLf)
        Dim SettingsFile As String = New HyDrawCAD2024_Utility.CUtility().ListsSettingsFile
        Dim Given As String = File.ReadAllText(SettingsFile)
        ' The replace adds a nameless column ahead of Item ID and switches Item ID from Left to
        ' Right; if the text is not found, the file stays the same and the Right assertion fails.
        File.WriteAllText(SettingsFile, Given.Replace("Name=""Item ID"" InternalName=""ItemID"" ColAlignment=""Left""", "Name="""" InternalName="""" /><Column Name=""Item ID"" InternalName=""ItemID"" ColAlignment=""Right"""))
        Dim oForm As FDesignNoteList = FDesignNoteList.GetInstance(Symbols), Alignment As DataGridViewContentAlignment
        Try
            oForm.Show()
            ' Read while the form is open, inside the Try, so the settings are restored even if
            ' this throws.
            Alignment = CType(oForm.Controls.Find("DesinNoteDataGridView", True)(0), DataGridView).Columns("ItemID").DefaultCellStyle.Alignment
            Click(oForm, "ButtInsert")
        Finally
            ' Restores the original settings file whatever happened above.
            File.WriteAllText(SettingsFile, Given)
            oHost.Stop()
        End Try
        Assert.Equal(DataGridViewContentAlignment.MiddleRight, Alignment)
        Using tr As Transaction = Application.DocumentManager.MdiActiveDocument.Database.TransactionManager.StartTransaction()
            Dim ms As BlockTableRecord = CType(tr.GetObject(Application.DocumentManager.MdiActiveDocument.Database.CurrentSpaceId, OpenMode.ForRead), BlockTableRecord)
            ' Column 0 of the inserted table must keep Item ID's width of 1.0, not the width of
            ' the nameless column.
            Assert.Equal(1.0, ms.Cast(Of ObjectId)().Select(Function(id) tr.GetObject(id, OpenMode.ForRead)).OfType(Of Table)().Single().Columns(0).Width)
        End Using
    End Sub

    ''' <summary>Item IDs V100 and V20 are listed in their numbers' order, V20 first.</summary>
    <Fact>
    Public Sub ItemIDsAreListedInTheirNumbersOrder()
        ' No typed lines: nothing in this test prompts.
        Dim oHost As AcadHost.Host = Start("")
        Using tr As Transaction = Application.DocumentManager.MdiActiveDocument.Database.TransactionManager.StartTransaction()
            For Index As Integer = 0 To 1
                For Each AttId As ObjectId In CType(tr.GetObject(Symbols(Index), OpenMode.ForRead), BlockReference).AttributeCollection
                    Dim oAtt As AttributeReference = CType(tr.GetObject(AttId, OpenMode.ForWrite), AttributeReference)
                    ' Index 0 gets V100 and index 1 gets V20; text order would put V100 first,
                    ' because '1' sorts before '2', so getting V20 first shows ordering by number.
                    If oAtt.Tag = "ITEM#" Then oAtt.TextString = {"V100", "V20"}(Index)
                Next
            Next
            ' Committed before the form opens, so the form reads the new item numbers.
            tr.Commit()
        End Using
        Dim oForm As FDesignNoteList = FDesignNoteList.GetInstance(Symbols)
        oForm.Show()
        Dim oGrid As DataGridView = CType(oForm.Controls.Find("DesinNoteDataGridView", True)(0), DataGridView)
        ' Read before Close, while the grid still holds the rows.
        Dim Listed As String() = oGrid.Rows.Cast(Of DataGridViewRow)().Select(Function(r) CStr(r.Cells("ItemID").Value)).ToArray()
        oForm.Close()
        oHost.Stop()
        Assert.Equal({"V20", "V100"}, Listed)
    End Sub

    ''' <summary>Up pressed as the list opens, with no row selected: nothing moves and nothing fails.</summary>
    <Fact>
    Public Sub UpWithNoRowSelectedLeavesTheListAsItIs()
        Dim oHost As AcadHost.Host = Start("")
        Dim oForm As FDesignNoteList = FDesignNoteList.GetInstance(Symbols), Listed As String()
        Try
            oForm.Show()
            ' Pressed right after Show, before any row is selected.
            Click(oForm, "ButtUp")
            Listed = CType(oForm.Controls.Find("DesinNoteDataGridView", True)(0), DataGridView).Rows.Cast(Of DataGridViewRow)().Select(Function(r) CStr(r.Cells("ItemID").Value)).ToArray()
        Finally
            oForm.Close()
            oHost.Stop()
        End Try
        ' The default item numbers keep their order.
        Assert.Equal({"1", "2"}, Listed)
    End Sub

    <Fact>
    Public Sub DesignNoteList_IsExportedToAWorkbook()
        Dim oHost As AcadHost.Host = Start("")
        Dim oForm As FDesignNoteList = FDesignNoteList.GetInstance(Symbols)
        oForm.Show()
        ' Ticks arrive while the save dialog's modal loop pumps messages, which lets
        ' AnswerSaveDialog fill in the dialog; Using disposes the timer once the export returns.
        Using oTimer As New Timer With {.Interval = 100}
            AddHandler oTimer.Tick, AddressOf AnswerSaveDialog
            oTimer.Start()
            ' Blocks until the save dialog is closed by the timer handler.
            oForm.ExporttoExcelFile()
        End Using
        oForm.Close()
        oHost.Stop()
        Using oPackage As New ExcelPackage(New FileInfo(Workbook))
            Dim oSheet As ExcelWorksheet = oPackage.Workbook.Worksheets(1)
            ' Collects "item|note" for rows 1 to the last used row; Dimension is Nothing on an
            ' empty sheet, so an empty export fails here.
            Dim Rows As String() = Enumerable.Range(1, oSheet.Dimension.End.Row).Select(Function(r) oSheet.Cells(r, 1).Text & "|" & oSheet.Cells(r, 2).Text).ToArray()
            Assert.Equal({"1|SET RELIEF TO 210 BAR", "2|TORQUE 25 NM"}, Rows.Skip(Rows.Length - 2))
        End Using
    End Sub

    ''' <summary>Types the workbook's path into the save dialog and presses Save, as a user does.</summary>
    Private Sub AnswerSaveDialog(ByVal sender As Object, ByVal e As EventArgs)
        Const Hidden As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Instance
        ' ToList takes a snapshot, because pressing Save changes OpenForms during the loop.
        For Each oForm As Form In Windows.Forms.Application.OpenForms.Cast(Of Form)().ToList()
            ' ?. yields Nothing when a form has no such field, so such forms are skipped.
            Dim oOwner As Object = oForm.GetType().GetField("owner", Hidden)?.GetValue(oForm)
            If TypeOf oOwner Is SaveFileDialog Then
                ' These private FileDialog fields are looked up by name; if one is missing,
                ' GetField returns Nothing and the call fails.
                CType(GetType(FileDialog).GetField("fileNameComboBox", Hidden).GetValue(oOwner), ComboBox).Text = Workbook
                CType(GetType(FileDialog).GetField("openSaveButton", Hidden).GetValue(oOwner), Button).PerformClick()
            End If
        Next
    End Sub

    ''' <summary>HyDrawDesignNoteList is registered and, the licence stand-in refusing, ends at its check before any prompt.</summary>
    <Fact>
    Public Sub HyDrawDesignNoteList_StopsAtTheLicenceCheck()
        Dim Output As New StringWriter()
        ' Only the command name is typed, so any prompt it printed would show in Output.
        Dim oHost As New AcadHost.Host(New StringReader("HyDrawDesignNoteList" & vbLf), Output)
        oHost.Start({Path.Combine(Path.GetDirectoryName(GetType(DesignNoteListTests).Assembly.Location), "HyDrawCADDesignNoteList.dll")}, Nothing)
        oHost.Run()
        oHost.Stop()
        ' Expected output is the echoed command followed by a fresh prompt, with nothing printed
        ' between them.
        Assert.Equal("Command: HyDrawDesignNoteList|Command:", Output.ToString().Trim().Replace(Environment.NewLine, "|"))
    End Sub
End Class

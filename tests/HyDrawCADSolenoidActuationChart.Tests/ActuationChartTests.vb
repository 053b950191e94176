' Exercises the solenoid actuation chart form on a library valve that Start tags with solenoid ID
' and function attributes. Each chart test starts a host, inserts and tags the valve and opens the
' chart for the collected symbol ids. It then presses the form's buttons and reads back the
' drawing's table, the exported workbook or the solenoid grid. Dialogs that block the calling code
' are answered by WinForms timers, whose Tick handlers find the open dialog and press its buttons.
' The last test types the command into a bare host and checks that nothing is printed between the
' command and the next prompt.
Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports HyDrawCAD_SolenoidActuationChart
Imports OfficeOpenXml
Imports Xunit
Imports Application = Autodesk.AutoCAD.ApplicationServices.Core.Application

''' <summary>A directional valve of the shipped symbol library with two solenoids, Y1 (function Extend) and
''' Y2 (Retract), as 038's SolenoidCommand and SI give them; its actuation chart is inserted as a table
''' and exported to a workbook.</summary>
Public Class ActuationChartTests
    Private Shared ReadOnly Dir As String = Path.GetDirectoryName(GetType(ActuationChartTests).Assembly.Location)
    Private Shared ReadOnly Library As String = Path.Combine(Dir, "HyDrawLibrary")
    ''' <summary>
    ''' Each test instance gets its own workbook name from a fresh Guid, so no run overwrites
    ''' another's file. AnswerSaveDialog types this path into the save dialog.
    ''' </summary>
    Private ReadOnly Workbook As String = Path.Combine(Path.GetTempPath(), "actuation-" & Guid.NewGuid.ToString("N") & ".xlsx")
    ''' <summary>
    ''' Start fills this with the inserted valve. xUnit builds a new instance for each test, so each
    ''' chart sees only its own test's symbol.
    ''' </summary>
    Private ReadOnly Symbols As New ObjectIdCollection

    Shared Sub New()
        ' The shared constructor runs before any test. It points the standard XDG config directory
        ' at a temp folder, so any settings read through it stay out of the user's own config.
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", Path.Combine(Path.GetTempPath(), "actuationchart-tests", "config"))
    End Sub

    ''' <summary>Starts the host with the typed lines and draws the valve with its solenoids.</summary>
    Private Function Start(ByVal Typed As String, Optional ByVal Functions As String() = Nothing) As AcadHost.Host
        Dim oUtility As New HyDrawCAD2024_Utility.CUtility
        oUtility.DataPath = Path.Combine(Library, "Data")
        oUtility.SymbolLibraryPath = Path.Combine(Library, "Symbols")
        oUtility.SubSystemDataPath = Path.Combine(Library, "SubSystems")
        ' The typed string becomes the host's command-line input. The output goes to a writer that
        ' no one reads.
        Dim oHost As New AcadHost.Host(New StringReader(Typed), New StringWriter())
        ' Both assemblies are loaded, so the symbol core and the chart command are registered
        ' before the valve is inserted.
        oHost.Start({Path.Combine(Dir, "ObvaRia.dll"), Path.Combine(Dir, "HyDrawCADSolenoidActuationChart.dll")}, Nothing)
        Dim oInsert As New ObvaRia.CInsertSymbol With {.AskInsertionPoint = False, .InsertPointX = 0, .InsertPointY = 0,
            .DataLibrary = "Generic", .SymbolType = "Hydraulic", .ComponentType = "Valve", .DrawingName = "RELIEF_VALVE.dwg",
            .DrawingFolderPath = Path.Combine(Library, "Symbols", "Hydraulic Symbols", "Symbols", "Valves", "Valvesdwg")}
        Dim SymbolId As ObjectId, Message As String = ""
        Assert.True(oInsert.InsertSymbol(SymbolId, Message), Message)
        Dim oDoc As Document = Application.DocumentManager.MdiActiveDocument
        Using tr As Transaction = oDoc.Database.TransactionManager.StartTransaction()
            Dim oRef As BlockReference = CType(tr.GetObject(SymbolId, OpenMode.ForWrite), BlockReference)
            ' Each entry is split at '=' into tag and text. Passing Functions replaces all four
            ' defaults, so a caller must list both IDs and both functions.
            For Each Tag As String() In If(Functions, {"Solenoid1ID=Y1", "Solenoid1Function=Extend", "Solenoid2ID=Y2", "Solenoid2Function=Retract"}).Select(Function(t) t.Split("="c))
                Dim oAtt As New AttributeReference With {.Tag = Tag(0), .TextString = Tag(1)}
                oRef.AttributeCollection.AppendAttribute(oAtt)
                tr.AddNewlyCreatedDBObject(oAtt, True)
            Next
            tr.Commit()
        End Using
        Symbols.Add(SymbolId)
        FActuationChart.SetResourceManager(New VestLocalization.ResManager)
        Return oHost
    End Function

    <Fact>
    Public Sub ActuationChart_IsInsertedAsATableWithTheSolenoidCells()
        ' Two point lines are queued as typed input for the host to read while the chart is
        ' inserted.
        Dim oHost As AcadHost.Host = Start("0,20" & vbLf & "40,0" & vbLf)
        ' The cell blocks are read beside the started program (in AutoCAD, the plug-in's folder).
        For Each Name As String In {"Fill.dwg", "NotFill.dwg"}
            ' The cell blocks are copied in before the click and deleted once the host stops.
            ' Overwrite True lets a rerun replace files left by an earlier run.
            File.Copy(Path.Combine(Dir, Name), Path.Combine(My.Application.Info.DirectoryPath, Name), True)
        Next
        Dim oForm As FActuationChart = FActuationChart.GetInstance(Symbols, False)
        oForm.Show()
        CType(oForm.Controls.Find("ButtInsert", True)(0), Button).PerformClick()
        oHost.Stop()
        For Each Name As String In {"Fill.dwg", "NotFill.dwg"}
            File.Delete(Path.Combine(My.Application.Info.DirectoryPath, Name))
        Next
        Dim oDoc As Document = Application.DocumentManager.MdiActiveDocument
        Using tr As Transaction = oDoc.Database.TransactionManager.StartTransaction()
            Dim ms As BlockTableRecord = CType(tr.GetObject(oDoc.Database.CurrentSpaceId, OpenMode.ForRead), BlockTableRecord)
            ' Single() requires the insert to have added exactly one table to the current space.
            Dim oTable As Table = ms.Cast(Of ObjectId)().Select(Function(id) tr.GetObject(id, OpenMode.ForRead)).OfType(Of Table)().Single()
            ' Each solenoid's cell holds the energized block (Fill.dwg) where its function is checked.
            Dim Cells As String() = Enumerable.Range(0, oTable.Rows.Count).Select(Function(r) String.Join("|", Enumerable.Range(0, oTable.Columns.Count).Select(Function(c)
                Dim BlockId As ObjectId = oTable.Cells(r, c).Contents(0).BlockTableRecordId
                ' A cell holding a block reports the block's name, and any other cell reports its
                ' text. This is how the energized and de-energized marks become comparable
                ' strings.
                Return If(BlockId.IsNull, oTable.Cells(r, c).TextString, CType(tr.GetObject(BlockId, OpenMode.ForRead), BlockTableRecord).Name)
            End Function))).ToArray()
            ' Y1's function is Extend, so in the EXTEND row Y1 is energized and Y2 is not. RETRACT
            ' is the mirror image. Function names come out upper-cased, and the header row lists
            ' the solenoid IDs.
            Assert.Equal({"FUNCTION|Y1|Y2", "EXTEND|SolEnergized|SolDeEnergized", "RETRACT|SolDeEnergized|SolEnergized"}, Cells)
        End Using
    End Sub

    <Fact>
    Public Sub ActuationChart_IsExportedToAWorkbook()
        Dim oHost As AcadHost.Host = Start("")
        Dim oForm As FActuationChart = FActuationChart.GetInstance(Symbols, False)
        oForm.Show()
        ' ExporttoExcelFile does not return while its save dialog is open. The dialog's message
        ' loop still fires this WinForms timer, and the timer's handler fills in and confirms the
        ' dialog.
        Using oTimer As New Timer With {.Interval = 100}
            AddHandler oTimer.Tick, AddressOf AnswerSaveDialog
            oTimer.Start()
            oForm.ExporttoExcelFile()
        End Using
        oForm.Close()
        oHost.Stop()
        ' The workbook is read only after the form is closed and the host stopped, so the file is
        ' complete on disk.
        Using oPackage As New ExcelPackage(New FileInfo(Workbook))
            Dim oSheet As ExcelWorksheet = oPackage.Workbook.Worksheets(1)
            Dim Rows As String() = Enumerable.Range(1, oSheet.Dimension.End.Row).Select(Function(r) String.Join("|", Enumerable.Range(1, oSheet.Dimension.End.Column).Select(Function(c) oSheet.Cells(r, c).Text))).ToArray()
            ' The workbook writes ON and OFF where the drawn table uses the energized and
            ' de-energized blocks, with the same row and column layout.
            Assert.Equal({"FUNCTION|Y1|Y2", "EXTEND|ON|OFF", "RETRACT|OFF|ON"}, Rows)
        End Using
    End Sub

    ''' <summary>Y1 runs Step10 and Y2 Step2, so Load's sort puts Step2 before Step10; renaming Step2 in the function editor
    ''' renames the row that Y2 checks.</summary>
    <Fact>
    Public Sub RenamedFunction_LandsOnItsOwnRowAfterTheSort()
        ' Step10 and Step2 are chosen so a plain text sort puts Step10 first. Load's sort, putting
        ' Step2 first, moves Y2's row to the top.
        Dim oHost As AcadHost.Host = Start("", {"Solenoid1ID=Y1", "Solenoid1Function=Step10", "Solenoid2ID=Y2", "Solenoid2Function=Step2"})
        Dim oForm As FActuationChart = FActuationChart.GetInstance(Symbols, False)
        oForm.Show()
        Using oTimer As New Timer With {.Interval = 100}
            AddHandler oTimer.Tick, AddressOf RenameStep2
            oTimer.Start()
            ' While this click runs, the timer's handler drives the function editor that the
            ' button opens.
            CType(oForm.Controls.Find("BtnUpdateFunction", True)(0), Button).PerformClick()
        End Using
        Dim oGrid As DataGridView = CType(oForm.Controls.Find("DataGridSolenoidList", True)(0), DataGridView)
        ' CStr(Nothing) gives an empty string, so an unticked cell shows as nothing between the
        ' bars.
        Dim Rows As String() = oGrid.Rows.Cast(Of DataGridViewRow)().Select(Function(r) String.Join("|", r.Cells.Cast(Of DataGridViewCell)().Select(Function(c) CStr(c.Value)))).ToArray()
        oForm.Close()
        oHost.Stop()
        ' Step2 is renamed Advance and stays on the row Y2 checks, the third column. STEP10 keeps
        ' Y1's tick in the second column.
        Assert.Equal({"Advance||TRUE", "STEP10|TRUE|"}, Rows)
    End Sub

    ''' <summary>Picks Step2 in the function editor, types Advance, updates it and presses OK, as a user does.</summary>
    Private Sub RenameStep2(ByVal sender As Object, ByVal e As EventArgs)
        ' The timer is stopped first, so the handler runs once even if the editor is still open at
        ' the next tick.
        CType(sender, Timer).Stop()
        Dim oEditor As Form = Windows.Forms.Application.OpenForms.OfType(Of UpdateFunctions)().Single()
        Dim oList As ListBox = CType(oEditor.Controls.Find("LbFunctions", True)(0), ListBox)
        ' The match ignores case because the editor may list names in a different case from the
        ' attributes. An index of -1 would leave nothing selected to rename.
        oList.SelectedIndex = oList.Items.Cast(Of Object)().ToList().FindIndex(Function(f) f.ToString().ToUpperInvariant() = "STEP2")
        oEditor.Controls.Find("TxtfuncName", True)(0).Text = "Advance"
        CType(oEditor.Controls.Find("ButtModifyFunc", True)(0), Button).PerformClick()
        CType(oEditor.Controls.Find("ButtOK", True)(0), Button).PerformClick()
    End Sub

    ''' <summary>Types the workbook's path into the save dialog and presses Save, as a user does.</summary>
    Private Sub AnswerSaveDialog(ByVal sender As Object, ByVal e As EventArgs)
        Const Hidden As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Instance
        ' The open forms are copied to a list first, because pressing Save closes the dialog and
        ' changes Application.OpenForms during the loop.
        For Each oForm As Form In Windows.Forms.Application.OpenForms.Cast(Of Form)().ToList()
            ' The save dialog is recognised by its private owner field. The null-conditional call
            ' gives Nothing for forms without that field, so they are skipped.
            Dim oOwner As Object = oForm.GetType().GetField("owner", Hidden)?.GetValue(oForm)
            If TypeOf oOwner Is SaveFileDialog Then
                ' The file name box and the Save button are private fields of FileDialog, reached
                ' by reflection to act as a user would.
                CType(GetType(FileDialog).GetField("fileNameComboBox", Hidden).GetValue(oOwner), ComboBox).Text = Workbook
                CType(GetType(FileDialog).GetField("openSaveButton", Hidden).GetValue(oOwner), Button).PerformClick()
            End If
        Next
    End Sub

    ''' <summary>HyDrawSolenoidActuationChart is registered and, the licence stand-in refusing, ends at its check before any prompt.</summary>
    <Fact>
    Public Sub HyDrawSolenoidActuationChart_StopsAtTheLicenceCheck()
        Dim Output As New StringWriter()
        ' Only the command name is typed, so if the command asked for anything, the host would
        ' print the prompt before the next Command: line.
        Dim oHost As New AcadHost.Host(New StringReader("HyDrawSolenoidActuationChart" & vbLf), Output)
        ' Only the chart assembly is loaded; the command must reach its licence check without the
        ' symbol core.
        oHost.Start({Path.Combine(Path.GetDirectoryName(GetType(ActuationChartTests).Assembly.Location), "HyDrawCADSolenoidActuationChart.dll")}, Nothing)
        oHost.Run()
        oHost.Stop()
        ' Line breaks become bars, so the whole output reads as the echoed command followed
        ' straight by the next empty prompt.
        Assert.Equal("Command: HyDrawSolenoidActuationChart|Command:", Output.ToString().Trim().Replace(Environment.NewLine, "|"))
    End Sub
End Class

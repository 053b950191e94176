' Checks that the copy-properties, match-connection, rotate-text and insert-from-BOM commands are
' known to the host and open no dialog when typed. It also checks that the copy-properties form
' copies a model property between two inserted relief valves. The assembly attribute turns off
' xUnit's parallel runs for the whole test assembly, as all tests share the active document and
' the WinForms OpenForms list. Symbols come from the library folder beside the test assembly.
Imports System.IO
Imports System.Windows.Forms
Imports Autodesk.AutoCAD.DatabaseServices
Imports Xunit
Imports Application = Autodesk.AutoCAD.ApplicationServices.Core.Application

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>058's copy-properties dialog, opened by HyDrawCopyProperties, on two relief valves of the shipped
''' library; the copied property is read back from the saved drawing. The commands typed stop at the licence check.</summary>
Public Class DialogTests
    ''' <summary>
    ''' The library path is resolved once from the test assembly's location, so it holds wherever
    ''' the tests are run from.
    ''' </summary>
    Private Shared ReadOnly Library As String = Path.Combine(Path.GetDirectoryName(GetType(DialogTests).Assembly.Location), "HyDrawLibrary")
    ''' <summary>
    ''' xUnit makes a new instance for each test, so every test gets its own unique save path.
    ''' </summary>
    Private ReadOnly Saved As String = Path.Combine(Path.GetTempPath(), "dialogs-" & Guid.NewGuid.ToString("N") & ".dwg")

    Private Shared Function InsertValve(ByVal X As Double) As ObjectId
        ' The symbol is placed at (X, 0) without prompting for a point.
        Dim oInsert As New ObvaRia.CInsertSymbol With {.AskInsertionPoint = False, .InsertPointX = X, .InsertPointY = 0,
            .DataLibrary = "Generic", .SymbolType = "Hydraulic", .ComponentType = "Valve", .DrawingName = "RELIEF_VALVE.dwg",
            .DrawingFolderPath = Path.Combine(Library, "Symbols", "Hydraulic Symbols", "Symbols", "Valves", "Valvesdwg")}
        Dim SymbolId As ObjectId, Message As String = ""
        ' InsertSymbol fills SymbolId and Message by reference; on failure the message becomes the
        ' assertion's text.
        Assert.True(oInsert.InsertSymbol(SymbolId, Message), Message)
        Return SymbolId
    End Function

    <Fact>
    Public Sub Commands_TypedStopAtTheLicenceCheck()
        Dim Output As New StringWriter
        Dim oHost As New AcadHost.Host(New StringReader(String.Join(vbLf, {"HyDrawCopyProperties", "HyDrawMatchConnectionProperties", "HyDrawRotateDisplayText", "HyDrawInsertFromBOM"}) & vbLf), Output)
        ' The three types serve only to locate the assemblies the host loads; one of them defines
        ' both copy commands.
        oHost.Start({GetType(HyDrawCAD_CopyProperties.CopyPropertiesCommands), GetType(HyDrawCAD_RotateDisplayText.RotateDisplayTextCommand), GetType(HyDrawCAD_PartsList.InsertFromBOMCommand)}.Select(Function(t) t.Assembly.Location), Nothing)
        oHost.Run()
        ' "Unknown command" would mean a command failed to register, and "Error" would mean a
        ' command failed before reaching its check.
        Assert.DoesNotContain("Unknown command", Output.ToString())
        Assert.DoesNotContain("Error", Output.ToString())
        ' No visible form may be left open once the commands have run.
        Assert.Empty(System.Windows.Forms.Application.OpenForms.Cast(Of Form).Where(Function(f) f.Visible))
    End Sub

    <Fact>
    Public Sub CopyCompProperty_CopiesTheModelDataToTheTarget()
        Dim oUtility As New HyDrawCAD2024_Utility.CUtility
        ' The data and symbol paths are set before any insert, so both valves come from the same
        ' library.
        oUtility.DataPath = Path.Combine(Library, "Data")
        oUtility.SymbolLibraryPath = Path.Combine(Library, "Symbols")
        Dim oHost As New AcadHost.Host(New StringReader(""), New StringWriter())
        oHost.Start(New String() {}, Nothing)
        Dim Source As ObjectId = InsertValve(0), Target As ObjectId = InsertValve(3)
        Dim oProps As New ObvaRia.SymbolProperty(Application.DocumentManager.MdiActiveDocument)
        Using tr As Transaction = Application.DocumentManager.MdiActiveDocument.Database.TransactionManager.StartTransaction()
            Dim oSymbol As Entity = tr.GetObject(Source, OpenMode.ForWrite)
            Dim oModel As HyDrawSystem.Properties = oProps.ReadModelProperties(oSymbol)
            ' Only the source's Description is changed; the target keeps its library value until
            ' the copy.
            oModel.Item("Description").Value = "Relief 210 bar"
            oProps.SaveModelProperties(oSymbol, oModel)
            tr.Commit()
        End Using
        ' HyDrawCopyProperties behind its licence check: the source, then the targets are selected.
        oHost = New AcadHost.Host(New StringReader(Source.Handle.ToString() & vbLf & Target.Handle.ToString() & vbLf & vbLf & "SAVE " & Saved & vbLf), New StringWriter())
        BehindTheCheck(GetType(HyDrawCAD_CopyProperties.CopyPropertiesCommands), "ShowCopyProperties")
        Dim oForm As Form = System.Windows.Forms.Application.OpenForms.OfType(Of HyDrawCAD_CopyProperties.FCopyCompProperty).Single()
        CType(oForm.Controls.Find("CmdOk", True)(0), Button).PerformClick()
        oHost.Run()
        oHost.Stop()
        Application.DocumentManager.Open(Saved, False)
        oProps = New ObvaRia.SymbolProperty(Application.DocumentManager.MdiActiveDocument)
        ' The target is found by its handle in the reopened drawing.
        Assert.Equal("Relief 210 bar", oProps.GetPropertyStoredInXRecord(Application.DocumentManager.MdiActiveDocument.Database.GetObjectId(False, Target.Handle, 0), "Description"))
    End Sub
End Class

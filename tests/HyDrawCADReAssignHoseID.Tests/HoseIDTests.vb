' Two tests run in a headless AutoCAD host that loads the hose-ID plug-in. The first loads the
' core as well, inserts three library symbols as hoses, and opens the hose-ID form directly. It
' types a start number, clicks generate, and reads each symbol's item ID back. The second types
' the command and checks what the host printed.
Imports System.IO
Imports System.Windows.Forms
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports HyDrawCAD_ReAssignHoseID
Imports Xunit
Imports Application = Autodesk.AutoCAD.ApplicationServices.Core.Application

''' <summary>Three hose symbols (the shipped library's valve drawing inserted as hoses, items 1 to 3) get new
''' item IDs from the hose-ID dialog: the default prefix H and the typed start number.</summary>
Public Class HoseIDTests
    Private Shared ReadOnly Dir As String = Path.GetDirectoryName(GetType(HoseIDTests).Assembly.Location)
    Private Shared ReadOnly Library As String = Path.Combine(Dir, "HyDrawLibrary")

    ''' <summary>
    ''' A shared constructor runs before the first test in this class, so the variable is already
    ''' set when either test starts a host.
    ''' </summary>
    Shared Sub New()
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", Path.Combine(Path.GetTempPath(), "hoseid-tests", "config"))
    End Sub

    <Fact>
    Public Sub HoseIDs_AreRenumberedFromTheStartNumber()
        Dim oUtility As New HyDrawCAD2024_Utility.CUtility
        oUtility.DataPath = Path.Combine(Library, "Data")
        oUtility.SymbolLibraryPath = Path.Combine(Library, "Symbols")
        oUtility.SubSystemDataPath = Path.Combine(Library, "SubSystems")
        Dim oHost As New AcadHost.Host(New StringReader(""), New StringWriter())
        oHost.Start({Path.Combine(Dir, "ObvaRia.dll"), Path.Combine(Dir, "HyDrawCADReAssignHoseID.dll")}, Nothing)
        Dim oDoc As Document = Application.DocumentManager.MdiActiveDocument
        Dim Hoses As New ObjectIdCollection
        For i As Integer = 0 To 2
            ' X = 5 * i places the three symbols at 0, 5 and 10.
            Dim oInsert As New ObvaRia.CInsertSymbol With {.AskInsertionPoint = False, .InsertPointX = 5 * i, .InsertPointY = 0,
                .DataLibrary = "Generic", .SymbolType = "Hydraulic", .ComponentType = "Hose", .DrawingName = "RELIEF_VALVE.dwg",
                .DrawingFolderPath = Path.Combine(Library, "Symbols", "Hydraulic Symbols", "Symbols", "Valves", "Valvesdwg")}
            Dim SymbolId As ObjectId, Message As String = ""
            Assert.True(oInsert.InsertSymbol(SymbolId, Message), Message)
            Hoses.Add(SymbolId)
        Next
        FHoseID.SetResourceManager(New VestLocalization.ResManager)
        ' The resource manager is set on FHoseID just above, before the form is created.
        Dim oForm As FHoseID = FHoseID.GetInstance(Hoses, HyDrawCAD2024_Utility.CUtility.ReadData(oDoc))
        oForm.Show()
        ' Find with True also searches nested controls, and (0) takes the first match, so a
        ' renamed control fails here with an index error.
        oForm.Controls.Find("txtStartWith", True)(0).Text = "10"
        CType(oForm.Controls.Find("CommandGenerateItem", True)(0), Button).PerformClick()
        oHost.Stop()
        Dim oProperty As New ObvaRia.SymbolProperty(oDoc)
        ' The expected IDs are the prefix H plus the start number 10, counting up once per hose in
        ' the order they were added: H10, H11, H12.
        Assert.Equal({"H10", "H11", "H12"}, Hoses.Cast(Of ObjectId)().Select(Function(id) oProperty.GetItemID(id)).ToArray())
    End Sub

    ''' <summary>HyDrawReAssignHoseID is registered and, the licence stand-in refusing, ends at its check before any prompt.</summary>
    <Fact>
    Public Sub HyDrawReAssignHoseID_StopsAtTheLicenceCheck()
        Dim Output As New StringWriter()
        Dim oHost As New AcadHost.Host(New StringReader("HyDrawReAssignHoseID" & vbLf), Output)
        oHost.Start({Path.Combine(Path.GetDirectoryName(GetType(HoseIDTests).Assembly.Location), "HyDrawCADReAssignHoseID.dll")}, Nothing)
        oHost.Run()
        oHost.Stop()
        ' Trim drops the trailing newline and Replace joins the lines with "|". The output must
        ' therefore be exactly the echoed command followed by the next prompt, with nothing
        ' printed between them.
        Assert.Equal("Command: HyDrawReAssignHoseID|Command:", Output.ToString().Trim().Replace(Environment.NewLine, "|"))
    End Sub
End Class

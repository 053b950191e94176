Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports JalmeLia
Imports Xunit


''' <summary>
''' The Library Explorer palette over the shipped library, in the AutoCAD stand-in's host. Its command
''' and the palette's own load end at the licence check (the stand-in refuses); the tests begin behind
''' it, on the control the command makes.
''' </summary>
Public Class LibraryExplorerTests
    Private Shared ReadOnly PlugIn As String = GetType(LibraryExplorer).Assembly.Location
    Private Shared ReadOnly Library As String = Path.Combine(Path.GetDirectoryName(PlugIn), "HyDrawLibrary")

    Shared Sub New()
        Dim oUtility As New HyDrawCAD2024_Utility.CUtility
        oUtility.DataPath = Path.Combine(Library, "Data")
        oUtility.SymbolLibraryPath = Path.Combine(Library, "Symbols")
        oUtility.SubSystemDataPath = Path.Combine(Library, "SubSystems")
    End Sub

    ''' <summary>A host with the plug-in loaded, reading the typed lines.</summary>
    Private Shared Function StartHost(ByVal Typed As String, ByVal Output As StringWriter) As AcadHost.Host
        Dim oHost As New AcadHost.Host(New StringReader(Typed), Output)
        oHost.Start({PlugIn}, Nothing)
        Return oHost
    End Function

    ''' <summary>The palette as LoadLibraryExplorer makes it once the licence passes (its constructor fills the tree).</summary>
    Private Shared Function NewPalette() As LibraryExplorer
        LibraryExplorer.SetResourceManager(New VestLocalization.ResManager)
        Dim oPalette As New LibraryExplorer()
        Assert.True(LibraryExplorer.isInitialize)
        Return oPalette
    End Function

    Private Shared Function Find(Of T As Control)(ByVal oPalette As LibraryExplorer, ByVal Name As String) As T
        Return CType(GetType(LibraryExplorer).GetProperty(Name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(oPalette), T)
    End Function

    Private Shared Sub Handle(ByVal Owner As Object, ByVal Name As String, ParamArray Args As Object())
        Owner.GetType().GetMethod(Name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Owner, Args)
    End Sub

    Private Shared Function TreeTexts(ByVal oTree As TreeView) As String()
        Return oTree.Nodes.Cast(Of TreeNode).Select(Function(n) n.Text).ToArray()
    End Function

    <Fact>
    Public Sub LibraryExplorer_RefusedByTheLicence_ThePaletteBehindItShowsTheLibraryTree()
        Dim Output As New StringWriter
        Dim oHost As AcadHost.Host = StartHost("LibraryExplorer" & vbLf, Output)
        oHost.Run()
        Assert.Null(VESTCommands.LibraryExplorerPaletteSet)
        Dim oPalette As LibraryExplorer = NewPalette()
        Dim oTree As TreeView = Find(Of TreeView)(oPalette, "TreeViewComponent")
        Assert.Equal({"Pumps", "Valves", "Actuators"}, TreeTexts(oTree))
        oHost.Stop()
    End Sub

    ''' <summary>Text typed in the component search bar narrows the tree to the matching component
    ''' types; clearing it brings the whole tree back.</summary>
    <Fact>
    Public Sub SearchBarTextFiltersTheComponentTree()
        Dim oHost As AcadHost.Host = StartHost("", New StringWriter)
        Dim oPalette As LibraryExplorer = NewPalette()
        Dim oTree As TreeView = Find(Of TreeView)(oPalette, "TreeViewComponent")
        Dim oBar As Object = GetType(LibraryExplorer).GetField("SearchAndNavigatorCompType", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(oPalette)
        Dim oSearch As System.Windows.Controls.TextBox = CType(oBar.GetType().GetField("txtSearch", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(oBar), System.Windows.Controls.TextBox)
        oSearch.Text = "Valve"
        Assert.Equal({"Valves"}, TreeTexts(oTree))
        oSearch.Text = ""
        Assert.Equal({"Pumps", "Valves", "Actuators"}, TreeTexts(oTree))
        oHost.Stop()
    End Sub

    ''' <summary>With a symbol and a port chosen in the palette, the four insert commands typed in the
    ''' host each stop at their own licence check (refused here): no error, nothing inserted.</summary>
    <Fact>
    Public Sub InsertCommandsStopAtTheirLicenceCheck()
        LibraryExplorer.SetResourceManager(New VestLocalization.ResManager) ' the palette has loaded, as these are sent from it
        For Each Name As String In {"SelectedSymbolName", "ExternalPortSymbolName"}
            GetType(LibraryExplorer).GetField(Name, BindingFlags.NonPublic Or BindingFlags.Static).SetValue(Nothing, "Generic\Hydraulic\Valves\RELIEF_VALVE.dwg\Valve")
        Next
        Dim Output As New StringWriter
        Dim oHost As AcadHost.Host = StartHost("InsertSymbol" & vbLf & "FindNInsertSymbol" & vbLf & "InsertSubSys" & vbLf & "InsertExtPort" & vbLf, Output)
        oHost.Run()
        oHost.Stop()
        Assert.DoesNotContain("Error in command", Output.ToString())
        Assert.Contains("Command: InsertExtPort", Output.ToString())
        Dim db As Database = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Database
        Using tr As Transaction = db.TransactionManager.StartTransaction()
            Assert.Empty(CType(tr.GetObject(CType(tr.GetObject(db.BlockTableId, OpenMode.ForRead), BlockTable)(BlockTableRecord.ModelSpace), OpenMode.ForRead), BlockTableRecord).Cast(Of ObjectId))
        End Using
    End Sub
End Class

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

    ''' <summary>Points the library paths at the library built beside the tests, before each test.</summary>
    Public Sub New()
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
    Friend Shared Function NewPalette() As LibraryExplorer
        LibraryExplorer.SetResourceManager(New VestLocalization.ResManager)
        Dim oPalette As New LibraryExplorer()
        Assert.True(LibraryExplorer.isInitialize)
        Return oPalette
    End Function

    Friend Shared Function Find(Of T As Control)(ByVal oPalette As LibraryExplorer, ByVal Name As String) As T
        Return CType(GetType(LibraryExplorer).GetProperty(Name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(oPalette), T)
    End Function

    Friend Shared Sub Handle(ByVal Owner As Object, ByVal Name As String, ParamArray Args As Object())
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

    ''' <summary>Behind InsertExtPort's licence check: the port chosen in the palette (the library's circle port, item
    ''' P1, design flow and pressure typed in), dropped beside an envelope's top edge, stands on that edge and
    ''' carries the item number and the design values.</summary>
    <Fact>
    Public Sub InsertPortPutsThePortOnTheEnvelopeEdgeWithItsData()
        Dim oHost As AcadHost.Host = StartHost("", New StringWriter)
        Dim oPalette As LibraryExplorer = NewPalette()
        Dim doc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()
            Dim oRegApp As New RegAppTableRecord With {.Name = "VESTHyDrawEnv"}
            CType(tr.GetObject(doc.Database.RegAppTableId, OpenMode.ForWrite), RegAppTable).Add(oRegApp)
            tr.AddNewlyCreatedDBObject(oRegApp, True)
            Dim oEnvelope As New Polyline With {.Closed = True}
            For Each oCorner As Point2d In {New Point2d(0, 0), New Point2d(0, 10), New Point2d(10, 10), New Point2d(10, 0)}
                oEnvelope.AddVertexAt(oEnvelope.NumberOfVertices, oCorner, 0, 0, 0)
            Next
            CType(tr.GetObject(doc.Database.CurrentSpaceId, OpenMode.ForWrite), BlockTableRecord).AppendEntity(oEnvelope)
            tr.AddNewlyCreatedDBObject(oEnvelope, True)
            oEnvelope.XData = New ResultBuffer(New TypedValue(1001, "VESTHyDrawEnv"), New TypedValue(1000, "Envelope"))
            tr.Commit()
        End Using
        Dim Fields As New Dictionary(Of String, Object) From {{"ExternalPortSymbolName", Library.Replace("/", "\") & "\Symbols\Miscellaneous Symbols\dwg\00148Circle.dwg"},
            {"AskForSymbolInsertionPoint", False}, {"SymbolInsertionPoint", New Point3d(5, 10.03, 0)}, {"ExternalPortItemID", "P1"}, {"ExternalPortFlow", "12"}, {"ExternalPortOpPressure", "3000"}}
        For Each Field In Fields
            GetType(LibraryExplorer).GetField(Field.Key, BindingFlags.NonPublic Or BindingFlags.Static).SetValue(Nothing, Field.Value)
        Next
        Dim PortId As ObjectId = CType(GetType(LibraryExplorer).GetMethod("InsertPort", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(oPalette, Nothing), ObjectId)
        Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()
            Dim oPort As BlockReference = CType(tr.GetObject(PortId, OpenMode.ForRead), BlockReference)
            Assert.Equal(New Point3d(5, 10, 0), oPort.Position)
            Assert.Equal("P1", oPort.AttributeCollection.Cast(Of ObjectId).Select(Function(a) CType(tr.GetObject(a, OpenMode.ForRead), AttributeReference)).Single(Function(a) a.Tag = "ITEM#").TextString)
            Dim oDesign As HyDrawSystem.Properties = New ObvaRia.SymbolProperty(doc).ReadSymbolProperties(oPort, "DesignData")
            Assert.Equal({"12", "3000"}, {CStr(oDesign.Item("DesignFlow").Value), CStr(oDesign.Item("DesignPressure").Value)})
        End Using
        oHost.Stop()
    End Sub
End Class

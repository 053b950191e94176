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
        UseTheShippedLibrary()
    End Sub

    ''' <summary>The settings in a folder of these tests (a master symbol's save writes its drawing unit into the
    ''' settings file, which other test assemblies read) and the library paths at the library built beside the tests,
    ''' as a user sets them in Options.</summary>
    Friend Shared Sub UseTheShippedLibrary()
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", Path.Combine(Path.GetTempPath(), "jalmelia-tests", "config"))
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

    ''' <summary>A private shared field of the palette: what its handlers hand on to the insert commands.</summary>
    Friend Shared Function Chosen(ByVal Name As String) As Object
        Return GetType(LibraryExplorer).GetField(Name, BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing)
    End Function

    ''' <summary>Selects the item of the drawing in one of the palette's symbol lists and double-clicks it.</summary>
    Friend Shared Sub DoubleClick(ByVal oPalette As LibraryExplorer, ByVal ListName As String, ByVal Drawing As String)
        Dim oList As Control = Find(Of Control)(oPalette, ListName)
        Dim oItems As ListView = CType(oList.GetType().GetProperty("ListViewExplorer", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(oList), ListView)
        oItems.Items.Cast(Of ListViewItem).First(Function(i) CStr(i.Tag).Contains("@" & Drawing & "@")).Selected = True
        Handle(oList, "ListViewExplorer_MouseDoubleClick", oItems, New MouseEventArgs(MouseButtons.Left, 2, 0, 0, 0))
    End Sub

    ''' <summary>Behind the licence check of InsertSymbol and FindNInsertSymbol, their local-library branch: the chosen
    ''' drawing's row in the library's menu data gives its folder and types, and the core inserts it at the origin.</summary>
    Private Shared Function InsertChosenSymbol() As ObjectId
        Dim Drawing As String = CStr(Chosen("SelectedSymbolName")).Split("\"c).Last()
        Dim oUtility As New HyDrawCAD2024_Utility.CUtility
        Dim Database As String = "", Folder As String = "", SymbolType As String = "", ComponentType As String = "", Message As String = ""
        PublicModule.GetDatabaseNamebyLibraryName("Hydraulic Symbols", "", Database)
        Assert.True(New CNodeData().GetSymbolDetailsByDrawingName(oUtility.SymbolLibraryPath & Database, Path.GetFileNameWithoutExtension(Drawing), Folder, SymbolType, ComponentType, Message))
        Dim oInsert As New ObvaRia.CInsertSymbol With {.AskInsertionPoint = False, .DataLibrary = "Hydraulic Symbols", .SymbolType = SymbolType, .ComponentType = ComponentType,
            .DrawingName = Drawing, .DrawingFolderPath = oUtility.SymbolLibraryPath & LibraryExplorer.symbolLibPath & "\" & Folder & "\" & Folder & "dwg"}
        Dim SymbolId As ObjectId
        Assert.True(oInsert.InsertSymbol(SymbolId, Message, 1, ""), Message)
        Return SymbolId
    End Function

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

    ''' <summary>Double-clicks on a library symbol, a sub-system and an external port in the palette queue InsertSymbol,
    ''' InsertSubSys and InsertExtPort; the host runs them and each stops at its licence check (refused here): no error,
    ''' nothing inserted. Behind the check, the symbol double-clicked is inserted from its library folder.</summary>
    <Fact>
    Public Sub DoubleClicksQueueTheInsertsWhichStopAtTheirLicenceCheck()
        Dim Output As New StringWriter
        Dim oHost As AcadHost.Host = StartHost("", Output)
        Dim oPalette As LibraryExplorer = NewPalette()
        oPalette.PopulateLibraryExplorer()
        Dim oTree As TreeView = Find(Of TreeView)(oPalette, "TreeViewComponent")
        Handle(oPalette, "TreeView1_NodeMouseClick", oTree, New TreeNodeMouseClickEventArgs(oTree.Nodes(1).Nodes(0), MouseButtons.Left, 1, 200, 0))
        DoubleClick(oPalette, "LSviewMenuSymbol", "RELIEF_VALVE")
        Dim Valve As String = CStr(Chosen("SelectedSymbolName"))
        Dim oSubSystems As TreeView = Find(Of TreeView)(oPalette, "TreeViewSubSystem")
        Handle(oPalette, "TreeViewSubSystem_NodeMouseClick", oSubSystems, New TreeNodeMouseClickEventArgs(oSubSystems.Nodes(0), MouseButtons.Left, 1, 10, 0))
        DoubleClick(oPalette, "ListViewSusSystem", "HPU_SMALL")
        Assert.True(File.Exists(CStr(Chosen("SelectedSymbolName")).Replace("\", "/")))
        DoubleClick(oPalette, "ListViewPort", "00148Circle")
        oHost.Run()
        For Each Name As String In {"InsertSymbol", "InsertSubSys", "InsertExtPort"}
            Assert.Contains("Command: " & Name, Output.ToString())
        Next
        Assert.DoesNotContain("Error", Output.ToString())
        Dim db As Database = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Database
        Using tr As Transaction = db.TransactionManager.StartTransaction()
            Assert.Empty(CType(tr.GetObject(db.CurrentSpaceId, OpenMode.ForRead), BlockTableRecord).Cast(Of ObjectId))
        End Using
        GetType(LibraryExplorer).GetField("SelectedSymbolName", BindingFlags.NonPublic Or BindingFlags.Static).SetValue(Nothing, Valve)
        Using tr As Transaction = db.TransactionManager.StartTransaction()
            Dim oValve As BlockReference = CType(tr.GetObject(InsertChosenSymbol(), OpenMode.ForRead), BlockReference)
            Assert.Equal(2, CType(tr.GetObject(oValve.BlockTableRecord, OpenMode.ForRead), BlockTableRecord).Cast(Of ObjectId).Count(Function(id) TypeOf tr.GetObject(id, OpenMode.ForRead) Is BlockReference))
        End Using
        oHost.Stop()
    End Sub

    ''' <summary>The model search over "My local database": the group and type lists offer the library's, a search for V-10
    ''' among the valves finds model V-10-N, a click on its row lists its linked relief valve, and a double-click on that
    ''' queues FindNInsertSymbol (refused here) with the model chosen; behind the check the valve is inserted.</summary>
    <Fact>
    Public Sub LocalModelSearchFindsAModelWhoseLinkedSymbolIsInserted()
        Dim Output As New StringWriter
        Dim oHost As AcadHost.Host = StartHost("", Output)
        Dim oPalette As LibraryExplorer = NewPalette()
        oPalette.PopulateLibraryExplorer()
        Assert.True(Find(Of RadioButton)(oPalette, "rbLocalComponentData").Checked)
        Dim Groups As ComboBox = Find(Of ComboBox)(oPalette, "CombCompGroup"), Types As ComboBox = Find(Of ComboBox)(oPalette, "CombCompType")
        Assert.Contains("Valves", Groups.Items.Cast(Of Object).Select(Function(i) i.ToString()))
        Groups.SelectedItem = "Valves"
        Assert.Equal({"All component types", "Valve"}, Types.Items.Cast(Of Object).Select(Function(i) i.ToString()).ToArray())
        Types.SelectedItem = "Valve"
        Find(Of TextBox)(oPalette, "TextModelCode").Text = "V-10"
        Handle(oPalette, "BtnSearch_Click", Nothing, EventArgs.Empty)
        Dim oModels As DataGridView = Find(Of DataGridView)(oPalette, "DGVBaseModels")
        Assert.Equal("V-10-N", oModels.Rows.Cast(Of DataGridViewRow).Single().Cells("ModelCode").Value)
        Handle(oPalette, "DGVBaseModels_MouseClick1", False)
        DoubleClick(oPalette, "LsSearchedSymbol", "RELIEF_VALVE")
        oHost.Run()
        Assert.Contains("Command: FindNInsertSymbol", Output.ToString())
        Assert.Equal("V-10-N", Chosen("SelectedModelCode"))
        Assert.False(InsertChosenSymbol().IsNull)
        oHost.Stop()
    End Sub

    ''' <summary>Behind InsertExtPort's licence check: the port chosen in the palette (item P1, pressure 300 and flow 12
    ''' typed in, type SAE picked, which offers the SAE sizes rated for 300 and picks the smallest that carries 12; the
    ''' library's circle port double-clicked), dropped beside an envelope's top edge, stands on that edge and carries
    ''' the item number, the design values and the port's type, size and description.</summary>
    <Fact>
    Public Sub InsertPortPutsThePortOnTheEnvelopeEdgeWithItsData()
        Dim oHost As AcadHost.Host = StartHost("", New StringWriter)
        Dim oPalette As LibraryExplorer = NewPalette()
        oPalette.PopulateLibraryExplorer()
        Dim oPortData As DataGridView = Find(Of DataGridView)(oPalette, "DataGridPort")
        oPortData.Rows(0).Cells(1).Value = "300"
        oPortData.Rows(1).Cells(1).Value = "12"
        Find(Of TextBox)(oPalette, "TxtPortName").Text = "P1"
        Find(Of CheckBox)(oPalette, "ChkMiddleAligned").Checked = False ' the port's insertion point, not its middle, on the edge
        Dim oTypes As ComboBox = Find(Of ComboBox)(oPalette, "ComboPortType")
        Assert.Equal({"BSPP", "SAE"}, oTypes.Items.Cast(Of Object).Select(Function(i) i.ToString()).ToArray())
        oTypes.SelectedItem = "SAE"
        Assert.Equal({"SAE 6", "SAE 8"}, Find(Of ComboBox)(oPalette, "ComboPortSize").Items.Cast(Of Object).Select(Function(i) i.ToString()).ToArray())
        Assert.Equal("SAE 6", oPortData.Rows(3).Cells(1).Value)
        DoubleClick(oPalette, "ListViewPort", "00148Circle")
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
        ' The point the user picks beside the edge.
        Dim Fields As New Dictionary(Of String, Object) From {{"AskForSymbolInsertionPoint", False}, {"SymbolInsertionPoint", New Point3d(5, 10.03, 0)}}
        For Each Field In Fields
            GetType(LibraryExplorer).GetField(Field.Key, BindingFlags.NonPublic Or BindingFlags.Static).SetValue(Nothing, Field.Value)
        Next
        Dim PortId As ObjectId = CType(GetType(LibraryExplorer).GetMethod("InsertPort", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(oPalette, Nothing), ObjectId)
        Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()
            Dim oPort As BlockReference = CType(tr.GetObject(PortId, OpenMode.ForRead), BlockReference)
            Assert.Equal(New Point3d(5, 10, 0), oPort.Position)
            Assert.Equal("P1", oPort.AttributeCollection.Cast(Of ObjectId).Select(Function(a) CType(tr.GetObject(a, OpenMode.ForRead), AttributeReference)).Single(Function(a) a.Tag = "ITEM#").TextString)
            Dim oDesign As HyDrawSystem.Properties = New ObvaRia.SymbolProperty(doc).ReadSymbolProperties(oPort, "DesignData")
            Assert.Equal({"12", "300"}, {CStr(oDesign.Item("DesignFlow").Value), CStr(oDesign.Item("DesignPressure").Value)})
            Dim oModel As HyDrawSystem.Properties = New ObvaRia.SymbolProperty(doc).ReadSymbolProperties(oPort, "ModelData")
            Assert.Equal({"SAE", "SAE 6", "SAE 6 straight thread"}, {CStr(oModel.Item("PortType").Value), CStr(oModel.Item("PortSize").Value), CStr(oModel.Item("Description").Value)})
        End Using
        oHost.Stop()
    End Sub
End Class

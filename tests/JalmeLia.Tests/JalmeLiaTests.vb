Imports System.Data
Imports System.IO
Imports System.Windows.Forms
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Xunit
Imports Application = Autodesk.AutoCAD.ApplicationServices.Core.Application
Imports System.Reflection
Imports JalmeLia

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Symbol authoring in the stand-in's block editor: the 036 commands typed in the host, a user's
''' drawing between them done by code, and the result read back from the saved drawing.
''' </summary>
Public Class BlockEditorTests
    Private Shared ReadOnly PlugIn As String = Path.Combine(Path.GetDirectoryName(GetType(BlockEditorTests).Assembly.Location), "JalmeLia.dll")
    Private Shared ReadOnly Library As String = Path.Combine(Path.GetDirectoryName(PlugIn), "HyDrawLibrary")
    Private ValveBlock As String

    ''' <summary>Points the library paths at the library built beside the tests, as a user sets them in Options.</summary>
    Public Sub New()
        LibraryExplorerTests.UseTheShippedLibrary()
    End Sub

    ''' <summary>Typed lines; a Func among them runs when the host reads that far and gives the line typed.</summary>
    Private NotInheritable Class Typed
        Inherits TextReader
        Private ReadOnly Lines As Queue(Of Object)
        Public Sub New(Lines As Object())
            Me.Lines = New Queue(Of Object)(Lines)
        End Sub
        Public Overrides Function ReadLine() As String
            If Lines.Count = 0 Then Return Nothing
            Dim Line As Object = Lines.Dequeue()
            Return If(TypeOf Line Is Func(Of String), CType(Line, Func(Of String))(), CStr(Line))
        End Function
    End Class

    ''' <summary>Runs the host on a new drawing with the typed lines, then saves that drawing and
    ''' returns the saved one, opened again; Output receives what the host printed.</summary>
    Private Shared Function Run(Output As StringWriter, ParamArray Lines As Object()) As Database
        Dim oHost As New AcadHost.Host(New Typed(Lines), Output)
        Using Answer As New Timer With {.Interval = 200}
            ' The user's answer to each dialog: OK in the save form, and closing a message box.
            AddHandler Answer.Tick, Sub()
                                        For Each oForm As Form In System.Windows.Forms.Application.OpenForms.Cast(Of Form)().ToArray()
                                            If TypeOf oForm Is JalmeLia.SaveForm Then CType(oForm.Controls.Find("Btn_SaveChanges", True)(0), Button).PerformClick() Else oForm.Close()
                                        Next
                                    End Sub
            Answer.Start()
            oHost.Start({PlugIn}, Nothing)
            oHost.Run()
            oHost.Stop()
        End Using
        Dim Saved As String = Path.Combine(Path.GetTempPath(), "jalmelia-" & Guid.NewGuid.ToString("N") & ".dwg")
        Application.DocumentManager.MdiActiveDocument.Database.SaveAs(Saved, DwgVersion.Current)
        Return Application.DocumentManager.Open(Saved, False).Database
    End Function

    ''' <summary>A user drawing two lines in model space (in the block editor: in the edited block).</summary>
    Private Shared Function DrawTwoLines() As String
        Dim db As Database = Application.DocumentManager.MdiActiveDocument.Database
        Using tr As Transaction = db.TransactionManager.StartTransaction()
            Dim ms = CType(tr.GetObject(CType(tr.GetObject(db.BlockTableId, OpenMode.ForRead), BlockTable)(BlockTableRecord.ModelSpace), OpenMode.ForWrite), BlockTableRecord)
            ms.AppendEntity(New Line(New Point3d(100, 100, 0), New Point3d(110, 100, 0)))
            ms.AppendEntity(New Line(New Point3d(110, 100, 0), New Point3d(110, 110, 0)))
            tr.Commit()
        End Using
        Return ""
    End Function

    ''' <summary>Inserts the shipped relief valve and picks it, as the Library Explorer's insert does.</summary>
    Private Function InsertValve() As String
        Dim oInsert As New ObvaRia.CInsertSymbol With {.AskInsertionPoint = False, .DataLibrary = "Generic", .SymbolType = "Hydraulic", .ComponentType = "Valve",
            .DrawingName = "RELIEF_VALVE.dwg", .DrawingFolderPath = Path.Combine(Library, "Symbols", "Hydraulic Symbols", "Symbols", "Valves", "Valvesdwg")}
        Dim SymbolId As ObjectId, Message As String = ""
        Assert.True(oInsert.InsertSymbol(SymbolId, Message), Message)
        Using tr As Transaction = SymbolId.Database.TransactionManager.StartTransaction()
            ValveBlock = CType(tr.GetObject(SymbolId, OpenMode.ForRead), BlockReference).Name
        End Using
        Return "PICK " & SymbolId.Handle.ToString()
    End Function

    ''' <summary>The entities of the named block definition.</summary>
    Private Shared Function BlockEntities(db As Database, Name As String) As List(Of Entity)
        Using tr As Transaction = db.TransactionManager.StartTransaction()
            Dim oBlock = CType(tr.GetObject(CType(tr.GetObject(db.BlockTableId, OpenMode.ForRead), BlockTable)(Name), OpenMode.ForRead), BlockTableRecord)
            Return oBlock.Cast(Of ObjectId).Select(Function(id) CType(tr.GetObject(id, OpenMode.ForRead), Entity)).ToList()
        End Using
    End Function

    <Fact>
    Public Sub BuildSymbolSaveChangesInsertsTheDrawnSymbol()
        Dim Output As New StringWriter()
        Dim db As Database = Run(Output, "BuildSymbol", "LINE", "100,100", "110,100", "110,110", "", "SaveChanges", "50,20") ' two lines typed, as a user draws
        Using tr As Transaction = db.TransactionManager.StartTransaction()
            Dim ms = CType(tr.GetObject(CType(tr.GetObject(db.BlockTableId, OpenMode.ForRead), BlockTable)(BlockTableRecord.ModelSpace), OpenMode.ForRead), BlockTableRecord)
            Dim Symbol As BlockReference = ms.Cast(Of ObjectId).Select(Function(id) tr.GetObject(id, OpenMode.ForRead)).OfType(Of BlockReference)().Single(Function(b) b.Position = New Point3d(50, 20, 0))
            Assert.Equal(2, BlockEntities(db, Symbol.Name).OfType(Of Line)().Count())
            ' Tagged with the library's item ID at the lower-right corner of the drawn lines.
            Assert.Equal(New Point3d(110, 100, 0), BlockEntities(db, Symbol.Name).OfType(Of AttributeDefinition)().Single(Function(a) a.Tag = "ITEM#").Position)
        End Using
    End Sub

    <Fact>
    Public Sub EditSymbolSaveChangesChangesTheBlock()
        Dim Output As New StringWriter()
        Dim db As Database = Run(Output, New Func(Of String)(AddressOf InsertValve), "EditSymbol", New Func(Of String)(AddressOf DrawTwoLines), "SaveChanges")
        Assert.Equal(2, BlockEntities(db, ValveBlock).OfType(Of Line)().Count(Function(l) l.StartPoint.Y >= 100))
    End Sub

    <Fact>
    Public Sub EditSymbolDiscardChangesKeepsTheBlock()
        Dim Output As New StringWriter()
        Dim db As Database = Run(Output, New Func(Of String)(AddressOf InsertValve), "EditSymbol", New Func(Of String)(AddressOf DrawTwoLines), "DiscardChanges")
        Assert.Equal(0, BlockEntities(db, ValveBlock).OfType(Of Line)().Count(Function(l) l.StartPoint.Y >= 100))
        Assert.DoesNotContain(System.Windows.Forms.Application.OpenForms.Cast(Of Form)(), Function(f) f.Text = "Symbol Editor" AndAlso f.Visible) ' the editor strip (075)
    End Sub

    <Fact>
    Public Sub SaveAsNewIsRefusedOutsideAMasterEdit()
        Dim Output As New StringWriter()
        Run(Output, "SaveAsNew")
        Assert.Contains("Command only allowed while editing master symbol.", Output.ToString())
    End Sub

    ''' <summary>While a block is open (BLOCKEDITOR 1) BuildSymbol is refused and the drawing's own
    ''' entities are held aside; a typed AutoLISP bclose with discard gives them back and leaves the
    ''' block empty; other AutoLISP is an error.</summary>
    <Fact>
    Public Sub TheBlockEditorHoldsTheDrawingAsideUntilClosed()
        Dim Output As New StringWriter()
        Dim db As Database = Run(Output, New Func(Of String)(AddressOf DrawTwoLines), "BuildSymbol", "BuildSymbol", New Func(Of String)(AddressOf DrawTwoLines),
                                 "(command ""_.bclose"" ""_discard"")(princ)", "(setq a 1)")
        Assert.Contains("Command not allowed in Block Editor", Output.ToString())
        Assert.Contains("; error: unsupported AutoLISP: (setq a 1)", Output.ToString())
        Using tr As Transaction = db.TransactionManager.StartTransaction()
            Dim ms = CType(tr.GetObject(CType(tr.GetObject(db.BlockTableId, OpenMode.ForRead), BlockTable)(BlockTableRecord.ModelSpace), OpenMode.ForRead), BlockTableRecord)
            Dim Entities As List(Of DBObject) = ms.Cast(Of ObjectId).Select(Function(id) tr.GetObject(id, OpenMode.ForRead)).ToList()
            Assert.Equal(2, Entities.OfType(Of Line)().Count())
            Assert.Empty(BlockEntities(db, Entities.OfType(Of BlockReference)().Single().Name))
        End Using
    End Sub

    ''' <summary>The drawing set to inches, as in Options.</summary>
    Friend Shared Function InchDrawing() As String
        Dim oSettings As HyDrawCAD2024_Utility.Settings = HyDrawCAD2024_Utility.CUtility.ReadData(Application.DocumentManager.MdiActiveDocument)
        oSettings.DrawingUnit = HyDrawCAD2024_Utility.Settings.EnumUnitType.kImperial
        HyDrawCAD2024_Utility.CUtility.SaveData(oSettings, Application.DocumentManager.MdiActiveDocument)
        Return ""
    End Function

    ''' <summary>The Library Explorer's Edit on the relief valve in Valves, Relief Valves, as a user clicks them.</summary>
    Private Shared Function EditMasterValve() As String
        Dim oPalette As JalmeLia.LibraryExplorer = LibraryExplorerTests.NewPalette()
        Dim oTree As TreeView = LibraryExplorerTests.Find(Of TreeView)(oPalette, "TreeViewComponent")
        Dim oNode As TreeNode = oTree.Nodes.Cast(Of TreeNode).Single(Function(n) n.Text = "Valves").Nodes(0)
        LibraryExplorerTests.Handle(oPalette, "TreeView1_NodeMouseClick", oTree, New TreeNodeMouseClickEventArgs(oNode, MouseButtons.Left, 1, 200, 0))
        Dim oList As Control = LibraryExplorerTests.Find(Of Control)(oPalette, "LSviewMenuSymbol")
        Const Hidden As Reflection.BindingFlags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance
        CType(oList.GetType().GetProperty("ListViewExplorer", Hidden).GetValue(oList), ListView).Items.Cast(Of ListViewItem).Single(Function(i) CStr(i.Tag).Contains("@RELIEF_VALVE@")).Selected = True
        CType(oList.GetType().GetProperty("EditSymbolToolStripMenuItem", Hidden).GetValue(oList), ToolStripMenuItem).PerformClick()
        Return ""
    End Function

    ''' <summary>A copy of the shipped symbol library in the temp folder, made the symbol library (Options)
    ''' for this test (the next test's constructor points back at the shipped one).</summary>
    Friend Shared Function CopyOfTheLibrary() As String
        Dim Copy As String = Path.Combine(Path.GetTempPath(), "jalmelia-lib-" & Guid.NewGuid.ToString("N"))
        For Each f As String In Directory.GetFiles(Path.Combine(Library, "Symbols"), "*", SearchOption.AllDirectories)
            Directory.CreateDirectory(Path.GetDirectoryName(Path.Combine(Copy, f.Substring(Library.Length + 1))))
            File.Copy(f, Path.Combine(Copy, f.Substring(Library.Length + 1)))
        Next
        Dim oUtility As New HyDrawCAD2024_Utility.CUtility
        oUtility.SymbolLibraryPath = Path.Combine(Copy, "Symbols")
        Return Copy
    End Function

    ''' <summary>A library drawing's model space, one line an entity: its kind, its extents to 0.001 and a block
    ''' reference's attribute texts.</summary>
    Private Shared Function Described(ByVal Drawing As String) As List(Of String)
        Using db As New Database(False, True)
            db.ReadDwgFile(Drawing, FileShare.Read, True, "")
            Using tr As Transaction = db.TransactionManager.StartTransaction()
                Dim ms = CType(tr.GetObject(CType(tr.GetObject(db.BlockTableId, OpenMode.ForRead), BlockTable)(BlockTableRecord.ModelSpace), OpenMode.ForRead), BlockTableRecord)
                Return ms.Cast(Of ObjectId).Select(Function(id) CType(tr.GetObject(id, OpenMode.ForRead), Entity)).Select(Function(e) String.Format("{0} {1:F3},{2:F3} {3:F3},{4:F3} {5}", e.GetType().Name,
                    e.GeometricExtents.MinPoint.X, e.GeometricExtents.MinPoint.Y, e.GeometricExtents.MaxPoint.X, e.GeometricExtents.MaxPoint.Y,
                    If(TypeOf e Is BlockReference, String.Join("|", CType(e, BlockReference).AttributeCollection.Cast(Of ObjectId).Select(Function(a) CType(tr.GetObject(a, OpenMode.ForRead), AttributeReference).TextString)), ""))).ToList()
            End Using
        End Using
    End Function

    ''' <summary>A master symbol edited from the Library Explorer in an inch drawing (scaled down by 1/25.4 for the
    ''' edit) and saved with SaveChanges: the library's drawing (in a copy of the library) is written again at its
    ''' own size, its entities as they were (the ports with their names P and T) and the two lines drawn in the
    ''' block editor; its library row keeps the valve's application and component type.</summary>
    <Fact>
    Public Sub MasterSymbolEditSaveChangesRewritesTheLibraryDrawing()
        Dim Copy As String = CopyOfTheLibrary()
        Dim Valve As String = Path.Combine(Copy, "Symbols", "Hydraulic Symbols", "Symbols", "Valves", "Valvesdwg", "RELIEF_VALVE.dwg")
        Dim Before As List(Of String) = Described(Valve)
        Run(New StringWriter(), New Func(Of String)(AddressOf InchDrawing), New Func(Of String)(AddressOf EditMasterValve), New Func(Of String)(AddressOf DrawTwoLines), "SaveChanges")
        Dim After As List(Of String) = Described(Valve)
        Assert.Equal(Before, After.Take(Before.Count))
        Assert.Equal({"Line 2540.000,2540.000 2794.000,2540.000 ", "Line 2794.000,2540.000 2794.000,2794.000 "}, After.Skip(Before.Count))
        Dim Row As DataRow = New TalvaBex.SymbolLibraryData(Path.Combine(Copy, "Symbols", "Hydraulic Symbols", "MenuData", "HydraulicGenericData.mdb")).GetPageData(4).Rows(0)
        Assert.Equal({"Hydraulic", "Valve", "2"}, {CStr(Row("SymbolType")), CStr(Row("ComponentType")), CStr(Row("ComponentTypeID"))})
    End Sub

    ''' <summary>SaveAsNew in a master symbol edit in an inch drawing (the relief valve, two lines drawn): the library
    ''' gets a new symbol drawing in this year's folder holding the valve, at the library's size, and the lines, and a
    ''' row under the same menu folder; the editor strip is hidden.</summary>
    <Fact>
    Public Sub MasterSymbolEditSaveAsNewAddsALibrarySymbol()
        Dim Copy As String = CopyOfTheLibrary()
        Run(New StringWriter(), New Func(Of String)(AddressOf InchDrawing), New Func(Of String)(AddressOf EditMasterValve), New Func(Of String)(AddressOf DrawTwoLines), "SaveAsNew")
        Dim Year As String = Date.Now.Year.ToString()
        Dim NewSymbol As String = Directory.GetFiles(Path.Combine(Copy, "Symbols", "Hydraulic Symbols", "Symbols", Year, Year & "dwg")).Single()
        Using db As New Database(False, True)
            db.ReadDwgFile(NewSymbol, FileShare.Read, True, "")
            Assert.Equal(4, BlockEntities(db, BlockTableRecord.ModelSpace).OfType(Of Line)().Count())
            Dim Body As Extents3d = BlockEntities(db, BlockTableRecord.ModelSpace).OfType(Of Polyline)().Single().GeometricExtents
            Assert.Equal(10, Body.MaxPoint.X - Body.MinPoint.X, 3) ' the valve's body at the library's size
        End Using
        Dim Rows As DataTable = New TalvaBex.SymbolLibraryData(Path.Combine(Copy, "Symbols", "Hydraulic Symbols", "MenuData", "HydraulicGenericData.mdb")).GetPageData(4)
        Assert.Equal({"RELIEF_VALVE", Path.GetFileNameWithoutExtension(NewSymbol)}, Rows.Rows.Cast(Of DataRow)().Select(Function(r) CStr(r("DrawingName"))).ToArray())
        Assert.Equal(Year, CStr(Rows.Rows(1)("Path")))
        Assert.DoesNotContain(System.Windows.Forms.Application.OpenForms.Cast(Of Form)(), Function(f) f.Text = "Symbol Editor" AndAlso f.Visible) ' the editor strip (075)
    End Sub
End Class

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

    ''' <summary>Behind InsertSubSys's licence check: the chosen drawing's row in the sub-system menu data gives its folder
    ''' and types, and the core inserts it at the origin as a sub-system.</summary>
    Private Shared Function InsertChosenSubSystem() As ObjectId
        Dim Drawing As String = CStr(Chosen("SelectedSymbolName")).Split("\"c).Last()
        Dim oUtility As New HyDrawCAD2024_Utility.CUtility
        Dim Folder As String = "", SymbolType As String = "", ComponentType As String = "", Message As String = ""
        Assert.True(New CNodeData().GetSymbolDetailsByDrawingName(oUtility.SubSystemDataPath & "\MenuData\SubsystemData.mdb", Path.GetFileNameWithoutExtension(Drawing), Folder, SymbolType, ComponentType, Message))
        Dim oInsert As New ObvaRia.CInsertSymbol With {.AskInsertionPoint = False, .DataLibrary = "Subsystems", .SymbolType = SymbolType, .ComponentType = ComponentType,
            .IsSubSystem = True, .DrawingName = Drawing, .DrawingFolderPath = oUtility.SubSystemDataPath & "\Symbols\" & Folder & "\" & Folder & "dwg"}
        Dim SymbolId As ObjectId
        Assert.True(oInsert.InsertSymbol(SymbolId, Message, False), Message)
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
        Assert.Equal({"Pumps", "Valves", "Actuators", "Hoses"}, TreeTexts(oTree))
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
        Assert.Equal({"Pumps", "Valves", "Actuators", "Hoses"}, TreeTexts(oTree))
        oHost.Stop()
    End Sub

    ''' <summary>Double-clicks on a library symbol, a sub-system and an external port in the palette queue InsertSymbol,
    ''' InsertSubSys and InsertExtPort; the host runs them and each stops at its licence check (refused here): no error,
    ''' nothing inserted. Behind the check, the symbol (the check valve, in Valves' group Check Valves) and the sub-system
    ''' double-clicked are inserted from their library folders.</summary>
    <Fact>
    Public Sub DoubleClicksQueueTheInsertsWhichStopAtTheirLicenceCheck()
        Dim Output As New StringWriter
        Dim oHost As AcadHost.Host = StartHost("", Output)
        Dim oPalette As LibraryExplorer = NewPalette()
        oPalette.PopulateLibraryExplorer()
        Dim oTree As TreeView = Find(Of TreeView)(oPalette, "TreeViewComponent")
        Handle(oPalette, "TreeView1_NodeMouseClick", oTree, New TreeNodeMouseClickEventArgs(oTree.Nodes(1).Nodes.Cast(Of TreeNode).Single(Function(n) n.Text = "Check Valves"), MouseButtons.Left, 1, 200, 0))
        DoubleClick(oPalette, "LSviewMenuSymbol", "CHECK_VALVE")
        Dim Valve As String = CStr(Chosen("SelectedSymbolName"))
        Dim oSubSystems As TreeView = Find(Of TreeView)(oPalette, "TreeViewSubSystem")
        Handle(oPalette, "TreeViewSubSystem_NodeMouseClick", oSubSystems, New TreeNodeMouseClickEventArgs(oSubSystems.Nodes(0), MouseButtons.Left, 1, 10, 0))
        DoubleClick(oPalette, "ListViewSusSystem", "HPU_SMALL")
        Dim SubSystem As String = CStr(Chosen("SelectedSymbolName"))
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
        GetType(LibraryExplorer).GetField("SelectedSymbolName", BindingFlags.NonPublic Or BindingFlags.Static).SetValue(Nothing, SubSystem)
        Assert.True(New ObvaRia.SymbolProperty(Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument).IsValidSubSystem(InsertChosenSubSystem()))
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

    ''' <summary>The palette shown as the command shows it behind its licence check, driven by typed lines in the host: a
    ''' search typed into its box filters the tree; the group Pumps chosen and its first symbol double-clicked queue
    ''' InsertSymbol (refused here), behind whose check the pump goes into the drawing with its component data.</summary>
    <Fact>
    Public Sub TypedLinesReachTheShownPalette()
        Dim Output As New StringWriter
        Dim oHost As AcadHost.Host = StartHost("set txtSearch Pump" & vbLf & "choose TreeViewComponent Pumps" & vbLf & "dblclick ListViewExplorer #1" & vbLf, Output)
        HostDialogs.Dialogs.Attach(Function() Nothing, Output, Sub(Line) Return)
        Dim oPalette As LibraryExplorer = NewPalette()
        Dim oSet As New HyDrawPaletteSet("HyDraw Library Explorer", "LibraryExplorer", New Guid("52E011C5-2801-495E-9085-46097F799F33"))
        oSet.Add("HyDraw Library Explorer", oPalette)
        oSet.Visible = True
        oPalette.PopulateLibraryExplorer()
        Try
            oHost.Run()
        Finally
            HostDialogs.Dialogs.Detach()
            oSet.Visible = False
        End Try
        Assert.Equal({"Pumps"}, TreeTexts(Find(Of TreeView)(oPalette, "TreeViewComponent")))
        Assert.DoesNotContain("error:", Output.ToString())
        Assert.Contains("Command: InsertSymbol", Output.ToString())
        Dim doc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()
            Dim oPump As BlockReference = CType(tr.GetObject(InsertChosenSymbol(), OpenMode.ForRead), BlockReference)
            Assert.Equal("Pump", New ObvaRia.SymbolProperty(doc).GetComponentType(oPump))
        End Using
        oHost.Stop()
    End Sub

    ''' <summary>Behind InsertExtPort's licence check: the port chosen in the palette (item P1, pressure 4000 psi and flow 10 gpm
    ''' typed in the inch drawing, type SAE picked, which offers the SAE sizes rated for it (the library's 350 bar, not 250) and picks
    ''' the smallest that carries 10 gpm (the library's 40 lpm); the
    ''' library's circle port double-clicked), dropped beside an envelope's top edge, stands on that edge and carries
    ''' the item number, the design values and the port's type, size, description and cavity.</summary>
    <Fact>
    Public Sub InsertPortPutsThePortOnTheEnvelopeEdgeWithItsData()
        Dim oHost As AcadHost.Host = StartHost("", New StringWriter)
        BlockEditorTests.InchDrawing()
        Dim oPalette As LibraryExplorer = NewPalette()
        oPalette.PopulateLibraryExplorer()
        Dim oPortData As DataGridView = Find(Of DataGridView)(oPalette, "DataGridPort")
        oPortData.Rows(0).Cells(1).Value = "4000"
        oPortData.Rows(1).Cells(1).Value = "10"
        Find(Of TextBox)(oPalette, "TxtPortName").Text = "P1"
        Find(Of CheckBox)(oPalette, "ChkMiddleAligned").Checked = False ' the port's insertion point, not its middle, on the edge
        Dim oTypes As ComboBox = Find(Of ComboBox)(oPalette, "ComboPortType")
        Assert.Equal({"BSPP", "SAE O-ring"}, oTypes.Items.Cast(Of Object).Select(Function(i) i.ToString()).ToArray())
        oTypes.SelectedItem = "SAE O-ring"
        Assert.Equal({"#4 SAE", "#6 SAE", "#8 SAE"}, Find(Of ComboBox)(oPalette, "ComboPortSize").Items.Cast(Of Object).Select(Function(i) i.ToString()).ToArray())
        Assert.Equal("#6 SAE", oPortData.Rows(3).Cells(1).Value)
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
            Assert.Equal({"10", "4000"}, {CStr(oDesign.Item("DesignFlow").Value), CStr(oDesign.Item("DesignPressure").Value)})
            Dim oModel As HyDrawSystem.Properties = New ObvaRia.SymbolProperty(doc).ReadSymbolProperties(oPort, "ModelData")
            Assert.Equal({"SAE O-ring", "#6 SAE", "SAE 6 straight thread", "SAE-6"}, {CStr(oModel.Item("PortType").Value), CStr(oModel.Item("PortSize").Value), CStr(oModel.Item("Description").Value), CStr(oModel.Item("CavityName").Value)})
        End Using
        oHost.Stop()
    End Sub

    ''' <summary>The side a symbol's port faces, read when a replace keeps the symbol's orientation, is read in the drawing:
    ''' the check valve's port 2 is on its right at the origin and still on its right once the valve is moved to (100,50).</summary>
    <Fact>
    Public Sub PortSideOfAMovedSymbolStaysTheSame()
        Dim oHost As AcadHost.Host = StartHost("", New StringWriter)
        Dim oPalette As LibraryExplorer = NewPalette()
        oPalette.PopulateLibraryExplorer()
        GetType(LibraryExplorer).GetField("SelectedSymbolName", BindingFlags.NonPublic Or BindingFlags.Static).SetValue(Nothing, "CHECK_VALVE.dwg")
        GetType(LibraryExplorer).GetField("PortText", BindingFlags.NonPublic Or BindingFlags.Static).SetValue(Nothing, "2")
        Dim db As Database = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Database
        Using tr As Transaction = db.TransactionManager.StartTransaction()
            Dim oValve As BlockReference = CType(tr.GetObject(InsertChosenSymbol(), OpenMode.ForWrite), BlockReference)
            Assert.Equal("RIGHT", CStr(oPalette.CheckPortPosition(oValve, tr)))
            oValve.TransformBy(Matrix3d.Displacement(New Vector3d(100, 50, 0)))
            Assert.Equal("RIGHT", CStr(oPalette.CheckPortPosition(oValve, tr)))
        End Using
        GetType(LibraryExplorer).GetField("PortText", BindingFlags.NonPublic Or BindingFlags.Static).SetValue(Nothing, String.Empty)
        oHost.Stop()
    End Sub

    ''' <summary>The drawing's default port type (SAE O-ring, set in its settings) is the port type the palette's port panel shows.</summary>
    <Fact>
    Public Sub PortPanelShowsTheDrawingsDefaultPortType()
        Dim oHost As AcadHost.Host = StartHost("", New StringWriter)
        Dim doc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim oSettings As HyDrawCAD2024_Utility.Settings = HyDrawCAD2024_Utility.CUtility.ReadData(doc)
        oSettings.DefaultPortType = "SAE O-ring"
        HyDrawCAD2024_Utility.CUtility.SaveData(oSettings, doc)
        Dim oPalette As LibraryExplorer = NewPalette()
        oPalette.PopulateLibraryExplorer()
        Assert.Equal("SAE O-ring", Find(Of DataGridView)(oPalette, "DataGridPort").Rows(2).Cells(1).Value)
        oHost.Stop()
    End Sub

    ''' <summary>A folder dragged onto a folder two levels inside itself (Valves onto a folder in Check Valves, in a copy
    ''' of the library) is refused: it stays in the tree where it was.</summary>
    <Fact>
    Public Sub AFolderDroppedIntoItsOwnSubtreeStaysInTheTree()
        Dim oHost As AcadHost.Host = StartHost("", New StringWriter)
        HostDialogs.Dialogs.Attach(Function() Nothing, New StringWriter, Sub(Line) Return)
        BlockEditorTests.CopyOfTheLibrary()
        Dim oPalette As LibraryExplorer = NewPalette()
        oPalette.PopulateLibraryExplorer()
        Dim oTree As TreeView = Find(Of TreeView)(oPalette, "TreeViewComponent")
        Dim Valves As TreeNode = oTree.Nodes.Cast(Of TreeNode).Single(Function(n) n.Text = "Valves")
        Dim Inner As TreeNode = Valves.Nodes(0).Nodes.Add("Inner")
        Inner.Tag = "999"
        Inner.EnsureVisible()
        Dim At As System.Drawing.Point = oTree.PointToScreen(New System.Drawing.Point(Inner.Bounds.X + 2, Inner.Bounds.Y + 2))
        Try
            Handle(oPalette, "TreeViewComponent_DragDrop", oTree, New DragEventArgs(New DataObject(Valves), 0, At.X, At.Y, DragDropEffects.Move, DragDropEffects.Move))
        Finally
            HostDialogs.Dialogs.Detach()
        End Try
        Assert.Same(oTree, Valves.TreeView)
        oHost.Stop()
    End Sub

    ''' <summary>One click on the delete button (its press, then its click) over a library symbol asks once; No keeps it.</summary>
    <Fact>
    Public Sub DeleteButtonClickAsksOnce()
        Dim oHost As AcadHost.Host = StartHost("", New StringWriter)
        Dim oPalette As LibraryExplorer = NewPalette()
        oPalette.PopulateLibraryExplorer()
        Dim oTree As TreeView = Find(Of TreeView)(oPalette, "TreeViewComponent")
        Handle(oPalette, "TreeView1_NodeMouseClick", oTree, New TreeNodeMouseClickEventArgs(oTree.Nodes(1).Nodes.Cast(Of TreeNode).Single(Function(n) n.Text = "Check Valves"), MouseButtons.Left, 1, 200, 0))
        Dim oList As Control = Find(Of Control)(oPalette, "LSviewMenuSymbol")
        Dim oItems As ListView = CType(oList.GetType().GetProperty("ListViewExplorer", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(oList), ListView)
        Dim Count As Integer = oItems.Items.Count, Asked As Integer
        oItems.Items(0).Selected = True
        Dim oButton As ToolStripButton = CType(GetType(LibraryExplorer).GetProperty("Btn_DeleteSymbol_Component", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(oPalette), ToolStripButton)
        oButton.Enabled = True
        Using Answer As New Timer With {.Interval = 100}
            AddHandler Answer.Tick, Sub()
                                        For Each oBox As Form In System.Windows.Forms.Application.OpenForms.Cast(Of Form)().Where(Function(f) f.GetType().Name.Contains("MessageBox")).ToArray()
                                            Asked += 1
                                            oBox.Controls.OfType(Of Button)().Single(Function(b) b.Text.Replace("&", "") = "No").PerformClick()
                                        Next
                                    End Sub
            Answer.Start()
            Dim Press As New MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0)
            GetType(ToolStripItem).GetMethod("OnMouseDown", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(oButton, {Press})
            GetType(ToolStripItem).GetMethod("OnClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(oButton, {Press})
        End Using
        Assert.Equal({1, Count}, {Asked, oItems.Items.Count})
        oHost.Stop()
    End Sub

    ''' <summary>Ticking "replace symbol" under the library's symbols puts their list in replace mode.</summary>
    <Fact>
    Public Sub ReplaceSymbolTickPutsTheSymbolListInReplaceMode()
        Dim oPalette As LibraryExplorer = NewPalette()
        Find(Of CheckBox)(oPalette, "ChkReplaceSymbol").Checked = True
        Assert.True(CBool(CallByName(Find(Of Control)(oPalette, "LSviewMenuSymbol"), "ReplaceSymbol", CallType.Get)))
    End Sub

    ''' <summary>The replace capture of a valve at (50,20) whose port has a two-point connection line still reads the
    ''' valve: the replacement goes to its position, with its item number.</summary>
    <Fact>
    Public Sub ReplaceCaptureReadsAValveWhosePortHasATwoPointLine()
        Dim oHost As AcadHost.Host = StartHost("", New StringWriter)
        Dim oPalette As LibraryExplorer = NewPalette()
        oPalette.PopulateLibraryExplorer()
        GetType(LibraryExplorer).GetField("SelectedSymbolName", BindingFlags.NonPublic Or BindingFlags.Static).SetValue(Nothing, "RELIEF_VALVE.dwg")
        Dim oDoc As Document = Application.DocumentManager.MdiActiveDocument
        Dim ValveId As ObjectId = InsertChosenSymbol()
        Using tr As Transaction = oDoc.Database.TransactionManager.StartTransaction()
            Dim oValve As BlockReference = CType(tr.GetObject(ValveId, OpenMode.ForWrite), BlockReference)
            oValve.TransformBy(Matrix3d.Displacement(New Vector3d(50, 20, 0)))
            Dim oDef As BlockTableRecord = CType(tr.GetObject(oValve.BlockTableRecord, OpenMode.ForRead), BlockTableRecord)
            Dim oPort As BlockReference = oDef.Cast(Of ObjectId)().Select(Function(id) tr.GetObject(id, OpenMode.ForRead)).OfType(Of BlockReference)().First(Function(b) b.Name.ToUpper() = "PORT")
            Dim At As Point3d = oPort.Position.TransformBy(oValve.BlockTransform)
            Dim oLine As New Polyline
            oLine.AddVertexAt(0, New Point2d(At.X, At.Y), 0, 0, 0)
            oLine.AddVertexAt(1, New Point2d(At.X - 10, At.Y), 0, 0, 0)
            Dim ms As BlockTableRecord = CType(tr.GetObject(oDoc.Database.CurrentSpaceId, OpenMode.ForWrite), BlockTableRecord)
            ms.AppendEntity(oLine)
            tr.AddNewlyCreatedDBObject(oLine, True)
            Call New HyDrawCAD_Connections.CreateConnection().ChangePolylineToConnector(oDoc, tr, oLine, "Hose", "Hydraulic")
            tr.Commit()
        End Using
        GetType(LibraryExplorer).GetField("ReplaceSymbolObjectId", BindingFlags.NonPublic Or BindingFlags.Static).SetValue(Nothing, ValveId)
        Try
            Dim Item As Object = GetType(LibraryExplorer).GetMethod("GetReplaceSymbolInfo", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(oPalette, Nothing)
            Assert.False(String.IsNullOrEmpty(CStr(Item)))
            Assert.Equal(New Point3d(50, 20, 0), CType(Chosen("oldPosition"), Point3d))
        Finally
            GetType(LibraryExplorer).GetField("ReplaceSymbolObjectId", BindingFlags.NonPublic Or BindingFlags.Static).SetValue(Nothing, ObjectId.Null)
            GetType(LibraryExplorer).GetField("PortText", BindingFlags.NonPublic Or BindingFlags.Static).SetValue(Nothing, String.Empty)
            oHost.Stop()
        End Try
    End Sub
End Class

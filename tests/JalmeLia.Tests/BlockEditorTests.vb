Imports System.Data
Imports System.IO
Imports System.Windows.Forms
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Xunit
Imports Application = Autodesk.AutoCAD.ApplicationServices.Core.Application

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
        Dim db As Database = Run(Output, "BuildSymbol", New Func(Of String)(AddressOf DrawTwoLines), "SaveChanges", "50,20")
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
    Private Shared Function InchDrawing() As String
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
    Private Shared Function CopyOfTheLibrary() As String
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
    ''' row under the same menu folder.</summary>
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
    End Sub
End Class

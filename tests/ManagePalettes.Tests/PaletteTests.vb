' Drives the symbol, port and sub-system palettes against a private copy of the shipped library.
' The shared constructor copies that library once and points the settings at it, so every test in
' the class shares and can change the copy. Most tests start an in-process host, open a palette by
' its command and call its private handlers through reflection. The host then consumes the typed
' points and a SAVE, and SavedReferences reads the saved drawing back. Tests that need a fresh
' session, or that change the drawing unit, run a separate mono host process that is fed a typed
' script.
Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Microsoft.Data.Sqlite
Imports Xunit

''' <summary>
''' The manage palettes in the AutoCAD host, over a copy of the shipped library; a palette is driven
''' through its own handlers.
''' </summary>
Public Class PaletteTests
    ''' <summary>
    ''' A new GUID on each class load keeps runs apart, so the file copy below never meets an
    ''' existing file.
    ''' </summary>
    Private Shared ReadOnly Dir As String = Path.Combine(Path.GetTempPath(), "manage-palettes-" & Guid.NewGuid.ToString("N"))
    Private Shared ReadOnly Library As String = Path.Combine(Dir, "HyDrawLibrary")

    ''' <summary>Copies the shipped library and makes it the library (Options).</summary>
    Shared Sub New()
        ' Set first, so the per-user settings written below land under Dir and not in the real
        ' user folder.
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", Path.Combine(Dir, "config"))
        Dim Shipped As String = Path.Combine(Path.GetDirectoryName(GetType(PaletteTests).Assembly.Location), "HyDrawLibrary")
        ' Substring keeps the path below Shipped with its leading separator; for example,
        ' Shipped/Data/HyDrawData.mdb becomes Library & "/Data/HyDrawData.mdb".
        For Each f As String In Directory.GetFiles(Shipped, "*", SearchOption.AllDirectories)
            ' Creating an existing folder does nothing, so each file can create its own folder as
            ' it goes.
            Directory.CreateDirectory(Path.GetDirectoryName(Library & f.Substring(Shipped.Length)))
            File.Copy(f, Library & f.Substring(Shipped.Length))
        Next
        ' The data, symbol and sub-system folders all point into the copy, so menu renames and
        ' dropped sub-systems change only the copy.
        Dim oUtility As New HyDrawCAD2024_Utility.CUtility
        oUtility.DataPath = Path.Combine(Library, "Data")
        oUtility.SymbolLibraryPath = Path.Combine(Library, "Symbols")
        oUtility.SubSystemDataPath = Path.Combine(Library, "SubSystems")
    End Sub

    ''' <summary>A host with the four plug-ins loaded, reading the typed lines.</summary>
    Private Shared Function StartHost(ByVal Typed As String) As AcadHost.Host
        ' The typed text answers the prompts of whatever runs during Run; output is discarded.
        Dim oHost As New AcadHost.Host(New StringReader(Typed), New StringWriter())
        ' Each plug-in assembly is found through a type it defines, so the host loads the same
        ' builds the test code references.
        oHost.Start({GetType(ZalroRia.VESTCommands).Assembly.Location, GetType(DrareRix.VESTCommands).Assembly.Location,
                     GetType(ValneVik.VESTCommands).Assembly.Location, GetType(BrariRa.InsertOrificeDisk).Assembly.Location}, Nothing)
        Return oHost
    End Function

    ''' <summary>A control of a palette, as its designer names it.</summary>
    Private Shared Function Field(Of T)(ByVal Owner As Object, ByVal Name As String) As T
        ' Designer controls are read as non-public instance properties; a name without such a
        ' property makes GetProperty return Nothing, and the call then throws.
        Return CType(Owner.GetType().GetProperty(Name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Owner), T)
    End Function

    ''' <summary>A block reference of a circle in model space, with an attribute of text Y1 for each tag.</summary>
    Private Shared Function SolenoidValve(ByVal tr As Transaction, ByVal oDb As Database, ParamArray Tags As String()) As BlockReference
        ' The block name is fixed, so a drawing can hold only one such definition; each test calls
        ' this once per drawing.
        Dim oBlock As New BlockTableRecord With {.Name = "SOLENOID_VALVE"}
        CType(tr.GetObject(oDb.BlockTableId, OpenMode.ForWrite), BlockTable).Add(oBlock)
        tr.AddNewlyCreatedDBObject(oBlock, True)
        ' The definition holds one circle of radius 3 at the origin.
        oBlock.AppendEntity(New Circle(Point3d.Origin, Vector3d.ZAxis, 3))
        Dim oRef As New BlockReference(Point3d.Origin, oBlock.ObjectId)
        CType(tr.GetObject(oDb.CurrentSpaceId, OpenMode.ForWrite), BlockTableRecord).AppendEntity(oRef)
        tr.AddNewlyCreatedDBObject(oRef, True)
        For Each Tag As String In Tags
            ' Attributes go straight onto the reference, with no attribute definitions in the
            ' block; each one is at (5,0,0) and reads Y1.
            Dim oAttribute As New AttributeReference With {.Tag = Tag, .TextString = "Y1", .Position = New Point3d(5, 0, 0), .Height = 1}
            oRef.AttributeCollection.AppendAttribute(oAttribute)
            tr.AddNewlyCreatedDBObject(oAttribute, True)
        Next
        Return oRef
    End Function

    ''' <summary>Calls one of a palette's own event handlers.</summary>
    Private Shared Sub Handle(ByVal Owner As Object, ByVal Name As String, ParamArray Args As Object())
        ' Args must match the handler's parameters; an exception thrown inside the handler arrives
        ' wrapped by Invoke.
        Owner.GetType().GetMethod(Name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Owner, Args)
    End Sub

    ''' <summary>The saved drawing's model-space entities: type, and a block reference's name and position.</summary>
    Private Shared Function SavedReferences(ByVal Saved As String) As List(Of String)
        Dim Found As New List(Of String)
        ' A document-less database with no default objects, so the file is read without opening it
        ' in the host.
        Using db As New Database(False, True)
            db.ReadDwgFile(Saved, FileShare.Read, True, "")
            Using tr As Transaction = db.TransactionManager.StartTransaction()
                Dim bt As BlockTable = tr.GetObject(db.BlockTableId, OpenMode.ForRead)
                Dim ms As BlockTableRecord = tr.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForRead)
                For Each id As ObjectId In ms
                    Dim e As Entity = tr.GetObject(id, OpenMode.ForRead)
                    ' A circle yields "Circle", and a block reference yields, for example,
                    ' "BlockReference PORT (5,4.6063,0)"; assertions compare against these
                    ' strings.
                    Found.Add(e.GetType().Name & If(TypeOf e Is BlockReference, " " & CType(e, BlockReference).Name & " " & CType(e, BlockReference).Position.ToString(), ""))
                Next
            End Using
        End Using
        Return Found
    End Function

    <Fact>
    Public Sub ManageSymbol_ListsTheLibraryInsertsADoubleClickedSymbolAndRenamesAFolder()
        Dim Saved As String = Path.Combine(Dir, "symbol.dwg")
        ' 5,5 answers the insertion point asked after the double-click, and SAVE then writes the
        ' drawing to Saved.
        Dim oHost As AcadHost.Host = StartHost("5,5" & vbLf & "SAVE " & Saved & vbLf)
        ' Execute runs the command at once, before Run reads the typed lines, so the palette
        ' exists for the steps below.
        oHost.Execute("ManageSymbol")
        Dim oPalette As ZalroRia.ManageSymbol = ZalroRia.VESTCommands.mypalete
        Assert.Equal("Hydraulic Symbols", Field(Of ComboBox)(oPalette, "ComLibrary").Text)
        Assert.Contains("Valve", Field(Of ComboBox)(oPalette, "ComboBoxCompType").Items.Cast(Of Object).Select(Function(i) i.ToString())) ' the type filter lists names
        Dim oTree As TreeView = Field(Of TreeView)(oPalette, "TreeViewComponent")
        Assert.Equal({"Pumps", "Valves", "Actuators", "Hoses"}, oTree.Nodes.Cast(Of TreeNode).Select(Function(n) n.Text).ToArray())
        ' A left click on the first folder, Pumps, fills the list with that folder's symbols.
        Handle(oPalette, "TreeView1_NodeMouseClick", oTree, New TreeNodeMouseClickEventArgs(oTree.Nodes(0), MouseButtons.Left, 1, 200, 5))
        Dim oList As ListView = Field(Of ListView)(oPalette, "ListViewExplorer")
        oList.Items(0).Selected = True
        ' The double-click handler gets Nothing for its event arguments; it acts on the selected
        ' item, and the insertion prompt is answered during Run.
        Handle(oPalette, "ListViewExplorer_MouseDoubleClick", oList, Nothing)
        oHost.Run()
        oHost.Stop()
        Dim Found As List(Of String) = SavedReferences(Saved)
        Assert.Contains("Circle", Found)
        ' The two ports lie 0.3937 either side of the picked point 5,5, which is about 10 divided
        ' by 25.4.
        Assert.Equal({"BlockReference PORT (5,4.6063,0)", "BlockReference PORT (5,5.3937,0)"}, Found.Where(Function(f) f.StartsWith("BlockReference")).ToArray()) ' a new drawing is in inches: 1/25.4 of the library's size

        ' A folder renamed through the palette's edit dialog is saved in the library's menu.
        ZalroRia.FEditUserMenuItem.SetResourceManager(New VestLocalization.ResManager)
        ' The name is typed with surrounding spaces; the query below expects it stored trimmed.
        Dim oEdit As New ZalroRia.FEditUserMenuItem("Relief Valves") With {.NodeID = 4, .ParentNodeID = 2, .LibraryName = "Hydraulic Symbols"}
        oEdit.TextBoxName.Text = " Pressure Valves "
        Handle(oEdit, "ButtonOK_Click", oEdit, EventArgs.Empty)
        Assert.True(oEdit.IsButtonOKClicked)
        ' The menu file is read as an SQLite database despite its .mdb extension, so the check
        ' bypasses the palette.
        Using cn As New SqliteConnection("Data Source=" & Path.Combine(Library, "Symbols", "Hydraulic Symbols", "MenuData", "HydraulicGenericData.mdb"))
            cn.Open()
            Using cmd As New SqliteCommand("SELECT NodeName FROM MenuData WHERE NodeID = @Id", cn)
                cmd.Parameters.AddWithValue("@Id", 4)
                Assert.Equal("Pressure Valves", CStr(cmd.ExecuteScalar()))
            End Using
        End Using
    End Sub

    ''' <summary>The first ManageSymbol of a session checks the library's migration: on a library not brought up to
    ''' date it opens no palette, so the typed double-click inserts nothing.</summary>
    <Fact>
    Public Sub ManageSymbol_OpensNoPaletteOnALibraryThatIsNotMigrated()
        Dim Saved As String = Path.Combine(Dir, "not-migrated.dwg")
        Dim Bin As String = Path.GetDirectoryName(GetType(PaletteTests).Assembly.Location)
        ' Pooling off closes the file when the connection ends, so the separate host process can
        ' read the flag just written.
        Using cn As New SqliteConnection("Data Source=" & Path.Combine(Library, "Data", "HyDrawData.mdb") & ";Pooling=False")
            cn.Open()
            ' The flag is cleared before the separate process starts and restored in Finally, so
            ' other tests keep seeing a migrated library.
            Dim oCommand As New SqliteCommand("UPDATE Settings SET Value = @Value WHERE Name = 'DataMigrated'", cn)
            oCommand.Parameters.AddWithValue("@Value", "0")
            oCommand.ExecuteNonQuery()
            Try
                ' A fresh process is needed because the migration check happens only on a
                ' session's first ManageSymbol, which this process's host may already have run.
                Using oProcess As Diagnostics.Process = Diagnostics.Process.Start(New Diagnostics.ProcessStartInfo("mono", String.Format("""{0}"" --load ""{1}""", Path.Combine(Bin, "AcadHost.exe"), Path.Combine(Bin, "ZalroRia.dll"))) With {.RedirectStandardInput = True, .RedirectStandardOutput = True, .UseShellExecute = False})
                    ' The script opens the palette, picks the Pumps folder, double-clicks the
                    ' first item, answers 5,5 and saves. With no palette open, the choose and
                    ' dblclick lines find nothing to act on.
                    oProcess.StandardInput.Write(String.Join(vbLf, "ManageSymbol", "choose TreeViewComponent Pumps", "dblclick ListViewExplorer #1", "5,5", "SAVE " & Saved, ""))
                    oProcess.StandardInput.Close()
                    ' Output is drained before WaitForExit, so a full output pipe cannot stall the
                    ' child while the test waits on it.
                    oProcess.StandardOutput.ReadToEnd()
                    oProcess.WaitForExit()
                End Using
            Finally
                oCommand.Parameters("@Value").Value = "1"
                oCommand.ExecuteNonQuery()
            End Try
        End Using
        Assert.DoesNotContain(SavedReferences(Saved), Function(f) f.StartsWith("BlockReference"))
    End Sub

    ''' <summary>The default tree of a library is built from the menu data under the symbol library folder.</summary>
    <Fact>
    Public Sub PopulateDefaultTreeView_BuildsTheFoldersOfTheLibrarysMenuData()
        ' Both module methods read this list; a new one is assigned first, and the same instance
        ' is handed to the second module below.
        ZalroRia.PublicModule.oLibList = New ZalroRia.CLibraryList
        Dim oTree As New TreeView
        ZalroRia.PublicModule.PopulateDefaultTreeView(oTree, "Hydraulic Symbols")
        Assert.Equal({"Pumps", "Valves", "Actuators", "Hoses"}, oTree.Nodes.Cast(Of TreeNode).Select(Function(n) n.Text).ToArray())
        ' 011's module of the same name is Friend.
        Dim oModule As Type = GetType(DrareRix.VESTCommands).Assembly.GetType("DrareRix.PublicModule")
        oModule.GetField("oLibList").SetValue(Nothing, ZalroRia.PublicModule.oLibList)
        Dim oSubSystemTree As New TreeView
        oModule.GetMethod("PopulateDefaultTreeView").Invoke(Nothing, {oSubSystemTree, "Hydraulic Symbols"})
        ' Both modules build the same four folders from the Hydraulic Symbols menu data.
        Assert.Equal({"Pumps", "Valves", "Actuators", "Hoses"}, oSubSystemTree.Nodes.Cast(Of TreeNode).Select(Function(n) n.Text).ToArray())
    End Sub

    <Fact>
    Public Sub HyDrawManagePorts_ListsThePortsAndADoubleClickedPortIsInserted()
        Dim Saved As String = Path.Combine(Dir, "port.dwg")
        ' 5,5 places the port, the empty line accepts the default of the next prompt, and SAVE
        ' writes the drawing.
        Dim oHost As AcadHost.Host = StartHost("5,5" & vbLf & vbLf & "SAVE " & Saved & vbLf)
        oHost.Execute("HyDrawManagePorts")
        Dim oPalette As ValneVik.ManagePort = ValneVik.VESTCommands.mypalete
        Dim oList As ListView = Field(Of ListView)(oPalette, "ListViewPort")
        oList.Items(0).Selected = True
        Handle(oPalette, "ListViewExplorer_MouseDoubleClick", oList, Nothing)
        oHost.Run()
        oHost.Stop()
        Dim Found As List(Of String) = SavedReferences(Saved)
        Assert.Contains("Circle", Found)
        ' The ports lie 0.059055 above and below 5,5, which is 1.5 divided by 25.4 in the new inch
        ' drawing.
        Assert.Equal({"BlockReference PORT (5,5.059055,0)", "BlockReference PORT (5,4.940945,0)"}, Found.Where(Function(f) f.StartsWith("BlockReference")).ToArray())
    End Sub

    ''' <summary>The core's Port (030), typed before and after a port of this palette, comes in at the size of the
    ''' palette's ports (the library's mm port, x0.03937 in an inch drawing), whichever first brought the PORT block.</summary>
    <Theory>
    <InlineData(HyDrawCAD2024_Utility.Settings.EnumUnitType.kImperial, 0.019685)>
    <InlineData(HyDrawCAD2024_Utility.Settings.EnumUnitType.kMetric, 0.5)>
    Public Sub TheCoresPortComesInAtTheSizeOfThePalettesPort(ByVal Unit As HyDrawCAD2024_Utility.Settings.EnumUnitType, ByVal Radius As Double)
        ' Read separately from the copy changed below, so Finally can save the settings exactly as
        ' they were.
        Dim Before As HyDrawCAD2024_Utility.Settings = HyDrawCAD2024_Utility.CUtility.ReadData(Nothing)
        Dim oSettings As HyDrawCAD2024_Utility.Settings = HyDrawCAD2024_Utility.CUtility.ReadData(Nothing) ' the unit of new drawings
        oSettings.DrawingUnit = Unit
        ' Saved before the process starts, since its new drawing takes its unit from these
        ' settings.
        HyDrawCAD2024_Utility.CUtility.SaveData(oSettings, Nothing)
        Dim Saved As String = Path.Combine(Dir, "core-port-" & Unit.ToString() & ".dwg")
        ' Typed in the host program of its own (this process's host has shown the palette already).
        Dim Bin As String = Path.GetDirectoryName(GetType(PaletteTests).Assembly.Location)
        Dim Arguments As String = String.Format("""{0}"" --load ""{1}"" --load ""{2}""", Path.Combine(Bin, "AcadHost.exe"), Path.Combine(Bin, "ObvaRia.dll"), Path.Combine(Bin, "ValneVik.dll"))
        Try
            Using oProcess As Diagnostics.Process = Diagnostics.Process.Start(New Diagnostics.ProcessStartInfo("mono", Arguments) With {.RedirectStandardInput = True, .RedirectStandardOutput = True, .UseShellExecute = False})
                ' The script inserts a core port at 20,5, then a palette port at 5,5, then a
                ' second core port at 30,5, and saves. A core port therefore comes before and
                ' after the palette has brought the PORT block.
                oProcess.StandardInput.Write(String.Join(vbLf, "Port", "P", "", "20,5", "HyDrawManagePorts", "dblclick ListViewPort #1", "5,5", "Port", "T", "", "30,5", "SAVE " & Saved, ""))
                oProcess.StandardInput.Close()
                oProcess.StandardOutput.ReadToEnd()
                oProcess.WaitForExit()
            End Using
        Finally
            ' Restored even when the process fails, so later tests and other runs see the old
            ' drawing unit.
            HyDrawCAD2024_Utility.CUtility.SaveData(Before, Nothing)
        End Try
        Using db As New Database(False, True)
            db.ReadDwgFile(Saved, FileShare.Read, True, "")
            Using tr As Transaction = db.TransactionManager.StartTransaction()
                Dim ms As BlockTableRecord = tr.GetObject(CType(tr.GetObject(db.BlockTableId, OpenMode.ForRead), BlockTable)(BlockTableRecord.ModelSpace), OpenMode.ForRead)
                ' Each radius is a reference's X scale times the radius of the single circle in
                ' its block; Single throws if a block holds more or fewer than one circle.
                Dim Radii As Double() = ms.Cast(Of ObjectId)().Select(Function(id) tr.GetObject(id, OpenMode.ForRead)).OfType(Of BlockReference)().Select(Function(r) r.ScaleFactors.X *
                    CType(tr.GetObject(r.BlockTableRecord, OpenMode.ForRead), BlockTableRecord).Cast(Of ObjectId)().Select(Function(id) tr.GetObject(id, OpenMode.ForRead)).OfType(Of Circle)().Single().Radius).ToArray()
                Assert.Equal(4, Radii.Length) ' the core's two ports and the palette port's two
                ' The metric case expects the library's 0.5; the imperial case expects 0.5 ×
                ' 0.03937 = 0.019685, compared to six decimals.
                Assert.All(Radii, Sub(r) Assert.Equal(Radius, r, 6))
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub ManageSubSystems_ListsTheFoldersAndADoubleClickedSubSystemIsInserted()
        Dim Saved As String = Path.Combine(Dir, "subsystem.dwg")
        ' 5,5 places the sub-system, the empty line accepts the next prompt's default, and SAVE
        ' writes the drawing.
        Dim oHost As AcadHost.Host = StartHost("5,5" & vbLf & vbLf & "SAVE " & Saved & vbLf)
        oHost.Execute("JalnoVikManageSubSystems")
        Dim oPalette As DrareRix.ManageSubSystem = DrareRix.VESTCommands.mypalete
        Dim oTree As TreeView = Field(Of TreeView)(oPalette, "TreeViewComponent")
        Assert.Equal({"Power Units", "Manifolds"}, oTree.Nodes.Cast(Of TreeNode).Select(Function(n) n.Text).ToArray())
        Assert.Contains("Power Unit", Field(Of ComboBox)(oPalette, "ComboBoxCompType").Items.Cast(Of Object).Select(Function(i) i.ToString())) ' the type filter lists names
        Handle(oPalette, "TreeView1_NodeMouseClick", oTree, New TreeNodeMouseClickEventArgs(oTree.Nodes(0), MouseButtons.Left, 1, 200, 5))
        Dim oList As ListView = Field(Of ListView)(oPalette, "ListViewExplorer")
        oList.Items(0).Selected = True
        Handle(oPalette, "ListViewExplorer_MouseDoubleClick", oList, Nothing)
        oHost.Run()
        oHost.Stop()
        Dim Found As List(Of String) = SavedReferences(Saved)
        Assert.Contains("Circle", Found)
        ' The inserted sub-system brings its own two PORT references.
        Assert.Equal(2, Found.Where(Function(f) f.StartsWith("BlockReference PORT")).Count())
    End Sub

    ''' <summary>A selection of plain entities, no block reference, dropped on the palette is saved as a sub-system.</summary>
    <Fact>
    Public Sub ManageSubSystems_ADroppedSelectionOfOnlyPlainEntitiesIsSaved()
        ' Other tests also add drawings to this folder, so the check counts relative to what is
        ' there now.
        Dim Drawings As String = Path.Combine(Library, "SubSystems", "Symbols", "001", "001dwg")
        Dim Before As Integer = Directory.GetFiles(Drawings, "*.dwg").Length
        Dim oHost As AcadHost.Host = StartHost("")
        oHost.Execute("JalnoVikManageSubSystems")
        Dim oPalette As DrareRix.ManageSubSystem = DrareRix.VESTCommands.mypalete
        Dim oTree As TreeView = Field(Of TreeView)(oPalette, "TreeViewComponent")
        Handle(oPalette, "TreeView1_NodeMouseClick", oTree, New TreeNodeMouseClickEventArgs(oTree.Nodes(0), MouseButtons.Left, 1, 200, 5))
        ' A component type is set before the drop, as the palette's type box would be.
        Field(Of ComboBox)(oPalette, "ComboBoxCompType").Text = "Power Unit"
        Dim oDb As Database = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Database
        Dim oLine As New Line(New Point3d(0, 0, 0), New Point3d(20, 10, 0))
        Using tr As Transaction = oDb.TransactionManager.StartTransaction()
            ' The line is committed first, so the host's PICK can find it by handle.
            CType(tr.GetObject(oDb.CurrentSpaceId, OpenMode.ForWrite), BlockTableRecord).AppendEntity(oLine)
            tr.AddNewlyCreatedDBObject(oLine, True)
            tr.Commit()
        End Using
        oHost.Execute("PICK " & oLine.Handle.ToString())
        ' PICK has made the line the current selection; the drop handler, called with Nothing for
        ' its arguments, saves that selection as a new drawing.
        Handle(oPalette, "LblDropSymbol_DragDrop", Field(Of Label)(oPalette, "LblDropSymbol"), Nothing)
        oHost.Stop()
        Assert.Equal(Before + 1, Directory.GetFiles(Drawings, "*.dwg").Length)
    End Sub

    ''' <summary>A symbol with a solenoid, then a line, dropped on the palette in one session: the line's sub-system
    ''' gets no label of the symbol's solenoid.</summary>
    <Fact>
    Public Sub ManageSubSystems_ASecondDropGetsNoSolenoidOfTheFirst()
        Dim Drawings As String = Path.Combine(Library, "SubSystems", "Symbols", "001", "001dwg")
        Dim oHost As AcadHost.Host = StartHost("")
        oHost.Execute("JalnoVikManageSubSystems")
        Dim oPalette As DrareRix.ManageSubSystem = DrareRix.VESTCommands.mypalete
        Dim oTree As TreeView = Field(Of TreeView)(oPalette, "TreeViewComponent")
        Handle(oPalette, "TreeView1_NodeMouseClick", oTree, New TreeNodeMouseClickEventArgs(oTree.Nodes(0), MouseButtons.Left, 1, 200, 5))
        Field(Of ComboBox)(oPalette, "ComboBoxCompType").Text = "Power Unit"
        Dim oDb As Database = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Database
        Dim oRef As BlockReference, oLine As New Line(New Point3d(0, 0, 0), New Point3d(20, 10, 0))
        Using tr As Transaction = oDb.TransactionManager.StartTransaction()
            ' The application name is registered before XData uses it, as AutoCAD requires for
            ' extended data.
            Dim oRegApp As New RegAppTableRecord With {.Name = "VESTHyDraw"}
            CType(tr.GetObject(oDb.RegAppTableId, OpenMode.ForWrite), RegAppTable).Add(oRegApp)
            tr.AddNewlyCreatedDBObject(oRegApp, True)
            oRef = SolenoidValve(tr, oDb, "Solenoid1ID")
            CType(tr.GetObject(oDb.CurrentSpaceId, OpenMode.ForWrite), BlockTableRecord).AppendEntity(oLine)
            tr.AddNewlyCreatedDBObject(oLine, True)
            ' The 1004 binary chunk carries a properties XML giving the reference the component
            ' type Valve.
            oRef.XData = New ResultBuffer(New TypedValue(CInt(DxfCode.ExtendedDataRegAppName), "VESTHyDraw"),
                New TypedValue(1004, Text.Encoding.UTF8.GetBytes("<Properties><Property InternalName=""ComponentType"" Value=""Valve"" /></Properties>")))
            tr.Commit()
        End Using
        Dim Saved As New List(Of String)
        For Each Dropped As Entity In {oRef, oLine}
            ' The folder is listed before each drop, so Except finds exactly the one drawing that
            ' drop saved; Single throws if a drop saves none or several.
            Dim Before As String() = Directory.GetFiles(Drawings, "*.dwg")
            oHost.Execute("PICK " & Dropped.Handle.ToString())
            Handle(oPalette, "LblDropSymbol_DragDrop", Field(Of Label)(oPalette, "LblDropSymbol"), Nothing)
            Saved.Add(Directory.GetFiles(Drawings, "*.dwg").Except(Before).Single())
        Next
        oHost.Stop()
        ' Only the first saved drawing, made from the solenoid symbol, has a text; the line's
        ' drawing has none.
        Assert.Equal({True, False}, Saved.Select(Function(s) SavedReferences(s).Contains("DBText")).ToArray())
    End Sub

    <Fact>
    Public Sub ManageSubSystems_AFolderDroppedOnAFolderBelowItsChildStaysWhereItIs()
        Dim oHost As AcadHost.Host = StartHost("")
        oHost.Execute("JalnoVikManageSubSystems")
        Dim oTree As TreeView = Field(Of TreeView)(DrareRix.VESTCommands.mypalete, "TreeViewComponent")
        Dim oFolder As TreeNode = oTree.Nodes(0)
        ' A child keyed 11 and a grandchild keyed 12 are added under the first folder, with tags
        ' equal to their keys.
        Dim oGrandchild As TreeNode = oFolder.Nodes.Add("11", "Small").Nodes.Add("12", "Tandem")
        oGrandchild.Parent.Tag = "11" : oGrandchild.Tag = "12"
        ' Expanded so the grandchild's Bounds are real and the drop point falls on it.
        oFolder.ExpandAll()
        ' Drag events carry screen coordinates, so a point 2 units inside the grandchild's bounds
        ' is converted from tree coordinates.
        Dim Over As Drawing.Point = oTree.PointToScreen(New Drawing.Point(oGrandchild.Bounds.X + 2, oGrandchild.Bounds.Y + 2))
        Dim Drop As New DragEventArgs(New DataObject(oFolder), 0, Over.X, Over.Y, DragDropEffects.Move, DragDropEffects.Move)
        HostDialogs.Dialogs.Attach(Function() Nothing, New StringWriter(), Sub(l) Return) ' its question and message take their default button
        ' DragOver runs before DragDrop with the same arguments, as a real drag would deliver
        ' them.
        Handle(DrareRix.VESTCommands.mypalete, "TreeViewComponent_DragOver", oTree, Drop)
        Handle(DrareRix.VESTCommands.mypalete, "TreeViewComponent_DragDrop", oTree, Drop)
        ' Detached before the assertion, so later tests get the normal dialogs back.
        HostDialogs.Dialogs.Detach()
        oHost.Stop()
        Assert.Same(oFolder, oTree.Nodes(0)) ' refused: it would hang below its own grandchild, out of the tree
    End Sub

    ''' <summary>Before a symbol's picture is taken, the texts on the two description layers are erased, while a text
    ''' on a locked layer of its own stays.</summary>
    <Fact>
    Public Sub RemoveTextINLayerEUAndUS_ErasesTheDescriptionTextsBesideATextOnALockedLayer()
        Dim oHost As AcadHost.Host = StartHost("")
        Dim oDb As Database = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Database
        Dim Ids As New List(Of ObjectId)
        Using tr As Transaction = oDb.TransactionManager.StartTransaction()
            ' Frame is locked and ISO_TEX_DES_EU is not; each layer gets a text that names it, and
            ' the ids are kept in that order.
            Dim oLayers As LayerTable = CType(tr.GetObject(oDb.LayerTableId, OpenMode.ForWrite), LayerTable)
            For Each Name As String In {"Frame", "ISO_TEX_DES_EU"}
                Dim oLayer As New LayerTableRecord With {.Name = Name, .IsLocked = (Name = "Frame")}
                oLayers.Add(oLayer)
                tr.AddNewlyCreatedDBObject(oLayer, True)
                Dim oText As New DBText With {.TextString = Name, .Layer = Name, .Height = 1}
                Ids.Add(CType(tr.GetObject(oDb.CurrentSpaceId, OpenMode.ForWrite), BlockTableRecord).AppendEntity(oText))
                tr.AddNewlyCreatedDBObject(oText, True)
            Next
            tr.Commit()
        End Using
        ZalroRia.PublicModule.RemoveTextINLayerEUAndUS()
        oHost.Stop()
        ' In order: the text on Frame stays and the text on ISO_TEX_DES_EU is erased.
        Assert.Equal({False, True}, Ids.Select(Function(id) id.IsErased).ToArray())
    End Sub

    ''' <summary>FAssignOrifice keeps the disc chosen for a port symbol as the drawing's port shape.</summary>
    <Fact>
    Public Sub AssignOrifice_SavesAPortSymbolsDiscAsThePortShapeOfTheDrawing()
        ' Opening Nothing gives a new document, whose settings are read and written below.
        Dim oDoc As Autodesk.AutoCAD.ApplicationServices.Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.Open(Nothing, False)
        ' Kept so the assertion can show the ordinary disc is left as it was.
        Dim DiscBefore As String = HyDrawCAD2024_Utility.CUtility.ReadData(oDoc).OrificeDiscShapeName
        Dim Shapes As New DataTable
        ' One shape row, ORIFICE_A in folder 001, is the first list item selected below.
        Shapes.Columns.Add("DrawingName") : Shapes.Columns.Add("Path")
        Shapes.Rows.Add("ORIFICE_A", "001")
        ' A shared flag; with it set, the assignment goes to the port disc rather than the
        ' ordinary disc.
        BrariRa.InsertOrificeDisk.IsPortSymbol = True
        BrariRa.FAssignOrifice.SetResourceManager(New VestLocalization.ResManager)
        Dim oForm As New BrariRa.FAssignOrifice(HyDrawCAD2024_Utility.CUtility.ReadData(oDoc), Shapes, oDoc, True)
        oForm.Show()
        Field(Of ListView)(oForm, "ListView1").Items(0).Selected = True
        Handle(oForm, "BtnAssign_Click", oForm, EventArgs.Empty)
        Dim oRead As HyDrawCAD2024_Utility.Settings = HyDrawCAD2024_Utility.CUtility.ReadData(oDoc)
        ' The chosen name is stored with .dwg appended, and the ordinary disc name is unchanged.
        Assert.Equal({"ORIFICE_A.dwg", DiscBefore}, {oRead.OrificePortDiscShapeName, oRead.OrificeDiscShapeName})
    End Sub

    ''' <summary>OK in the save dialog while a command runs in the edited symbol drawing saves the edit to the
    ''' symbol's file before its picture and date are taken from that file.</summary>
    <Fact>
    Public Sub SaveForm_SavesTheEditedSymbolWhileACommandRuns()
        Dim oHost As AcadHost.Host = StartHost("")
        Dim Symbol As String = Path.Combine(Dir, "edited.dwg")
        ' The empty drawing is first saved under Symbol, so it can be opened as a second document
        ' and edited.
        Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Database.SaveAs(Symbol, DwgVersion.Current)
        Dim oEdited As Autodesk.AutoCAD.ApplicationServices.Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.Open(Symbol, False)
        Using tr As Transaction = oEdited.Database.TransactionManager.StartTransaction()
            Dim oCircle As New Circle(Point3d.Origin, Vector3d.ZAxis, 2)
            CType(tr.GetObject(oEdited.Database.CurrentSpaceId, OpenMode.ForWrite), BlockTableRecord).AppendEntity(oCircle)
            tr.AddNewlyCreatedDBObject(oCircle, True)
            tr.Commit()
        End Using
        ' The save form reads the symbol's drawing and picture paths from these shared fields.
        ZalroRia.ManageSymbol.mvrDrawingName = Symbol
        ZalroRia.ManageSymbol.strGifFilename = Path.ChangeExtension(Symbol, ".gif")
        ' Set through reflection, so the edited document reports LINE as a running command while
        ' the form saves.
        GetType(Autodesk.AutoCAD.ApplicationServices.Document).GetProperty("CommandInProgress").SetValue(oEdited, "LINE")
        Dim oForm As New ZalroRia.SaveForm(oEdited, True)
        oForm.Show()
        Handle(oForm, "Btn_SaveChanges_Click", oForm, EventArgs.Empty)
        oHost.Stop()
        ' The circle added only in memory is in the file, so the save wrote the edit.
        Assert.Contains("Circle", SavedReferences(Symbol))
    End Sub

    ''' <summary>A symbol whose two solenoid IDs are both empty is read with the position of each.</summary>
    <Fact>
    Public Sub ManageSubSystems_ReadsTwoSolenoidsOfTheSameText()
        Dim oHost As AcadHost.Host = StartHost("")
        oHost.Execute("JalnoVikManageSubSystems")
        Dim oDb As Database = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Database
        Using tr As Transaction = oDb.TransactionManager.StartTransaction()
            Dim oBlock As New BlockTableRecord With {.Name = "SOLENOIDS"}
            CType(tr.GetObject(oDb.BlockTableId, OpenMode.ForWrite), BlockTable).Add(oBlock)
            tr.AddNewlyCreatedDBObject(oBlock, True)
            oBlock.AppendEntity(New Circle(Point3d.Origin, Vector3d.ZAxis, 3))
            Dim oRef As New BlockReference(Point3d.Origin, oBlock.ObjectId)
            CType(tr.GetObject(oDb.CurrentSpaceId, OpenMode.ForWrite), BlockTableRecord).AppendEntity(oRef)
            tr.AddNewlyCreatedDBObject(oRef, True)
            For Each Y As Integer In {-2, 2}
                ' Integer division turns the Y values into tag numbers: Y = -2 gives (2)\2 = 1,
                ' Solenoid1ID; Y = 2 gives (6)\2 = 3, Solenoid3ID. Both texts are empty.
                Dim oAttribute As New AttributeReference With {.Tag = "Solenoid" & (Y + 4) \ 2 & "ID", .TextString = "", .Position = New Point3d(0, Y, 0), .Height = 1}
                oRef.AttributeCollection.AppendAttribute(oAttribute)
                tr.AddNewlyCreatedDBObject(oAttribute, True)
            Next
            Handle(DrareRix.VESTCommands.mypalete, "ReadSolenoidIDForComponent", tr, oRef)
            tr.Commit()
        End Using
        oHost.Stop()
        Dim Positions As Dictionary(Of String, Point3d) = GetType(DrareRix.ManageSubSystem).GetField("SolPositionDictionary", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(DrareRix.VESTCommands.mypalete)
        ' Both solenoids are kept in reading order, Y -2 then 2, even though their empty texts are
        ' alike.
        Assert.Equal({-2.0, 2.0}, Positions.Values.Select(Function(p) p.Y).ToArray())
    End Sub

    ''' <summary>A symbol's solenoid function is read under the number of its solenoid's ID.</summary>
    <Fact>
    Public Sub ManageSymbol_ReadsAFunctionUnderItsSolenoidsNumber()
        Dim oHost As AcadHost.Host = StartHost("")
        oHost.Execute("ManageSymbol")
        Dim oDb As Database = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Database
        Using tr As Transaction = oDb.TransactionManager.StartTransaction()
            Dim oRef As BlockReference = SolenoidValve(tr, oDb, "Solenoid1ID", "Solenoid1Function")
            Handle(ZalroRia.VESTCommands.mypalete, "ReadSolenoidIDForComponent", tr, oRef)
            tr.Commit()
        End Using
        oHost.Stop()
        ' The function attribute is stored beside the ID under the same solenoid number.
        Dim Read As Dictionary(Of String, String) = GetType(ZalroRia.ManageSymbol).GetField("SolDictionary", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(ZalroRia.VESTCommands.mypalete)
        Assert.Equal({"Solenoid1ID", "Solenoid1Function"}, Read.Keys.ToArray())
    End Sub

    ''' <summary>A symbol's solenoid function is read into a new sub-system under the number of its solenoid's ID.</summary>
    <Fact>
    Public Sub AddSubSystem_ReadsAFunctionUnderItsSolenoidsNumber()
        Dim oHost As AcadHost.Host = StartHost("")
        oHost.Execute("JalnoVikManageSubSystems")
        ' The add form is the palette's own instance, read through its AddFormObj property, so its
        ' private dictionary can be read after the call.
        Dim oAdd As DrareRix.AddSubSystem = Field(Of DrareRix.AddSubSystem)(DrareRix.VESTCommands.mypalete, "AddFormObj")
        Dim oDb As Database = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Database
        Using tr As Transaction = oDb.TransactionManager.StartTransaction()
            Dim oRef As BlockReference = SolenoidValve(tr, oDb, "Solenoid1ID", "Solenoid1Function")
            Handle(oAdd, "ReadSolenoidIDForComponent", tr, oRef)
            tr.Commit()
        End Using
        oHost.Stop()
        Dim Read As Dictionary(Of String, String) = GetType(DrareRix.AddSubSystem).GetField("SolDictionary", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(oAdd)
        Assert.Equal({"Solenoid1ID", "Solenoid1Function"}, Read.Keys.ToArray())
    End Sub
End Class

Imports System.IO
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Xunit

Public Class PaletteTests
    Private Shared ReadOnly Dir As String = Path.Combine(Path.GetTempPath(), "manage-palettes-" & Guid.NewGuid.ToString("N"))
    Private Shared ReadOnly Library As String = Path.Combine(Path.GetDirectoryName(GetType(PaletteTests).Assembly.Location), "HyDrawLibrary")

    Shared Sub New()
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", Path.Combine(Dir, "config"))
        Dim oUtility As New HyDrawCAD2024_Utility.CUtility
        oUtility.DataPath = Path.Combine(Library, "Data")
        oUtility.SymbolLibraryPath = Path.Combine(Library, "Symbols")
        oUtility.SubSystemDataPath = Path.Combine(Library, "SubSystems")
    End Sub

    Private Shared Function RunHost(ByVal Typed As String, Optional ByVal Drawing As String = Nothing) As String
        Dim output As New StringWriter()
        Dim host As New AcadHost.Host(New StringReader(Typed), output)
        host.Start({GetType(ZalroRia.VESTCommands).Assembly.Location, GetType(DrareRix.VESTCommands).Assembly.Location,
                    GetType(ValneVik.VESTCommands).Assembly.Location, GetType(BrariRa.InsertOrificeDisk).Assembly.Location}, Drawing)
        host.Run()
        host.Stop()
        Return output.ToString()
    End Function

    ''' <summary>A control of a palette, as its designer names it.</summary>
    Private Shared Function Field(Of T)(ByVal Owner As Object, ByVal Name As String) As T
        Return CType(Owner.GetType().GetProperty(Name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(Owner), T)
    End Function

    <Fact>
    Public Sub Probe()
        Dim output As New StringWriter()
        Dim host As New AcadHost.Host(New StringReader("5,5" & vbLf & "SAVE " & Path.Combine(Path.GetTempPath(), "ms.dwg") & vbLf), output)
        host.Start({GetType(ZalroRia.VESTCommands).Assembly.Location}, Nothing)
        host.Execute("ManageSymbol")
        Dim p = ZalroRia.VESTCommands.mypalete
        Dim lib1 = Field(Of Windows.Forms.ComboBox)(p, "ComLibrary")
        Console.WriteLine("libs: " & String.Join("|", lib1.Items.Cast(Of Object).Select(Function(o) o.ToString())) & " sel=" & lib1.Text)
        Dim tv = Field(Of Windows.Forms.TreeView)(p, "TreeViewComponent")
        For Each n As Windows.Forms.TreeNode In tv.Nodes
            Console.WriteLine("node " & n.Text & " tag=" & CStr(n.Tag) & " children=" & n.Nodes.Count)
            For Each c As Windows.Forms.TreeNode In n.Nodes
                Console.WriteLine("  node " & c.Text & " tag=" & CStr(c.Tag))
            Next
        Next
        Dim lv = Field(Of Windows.Forms.ListView)(p, "ListViewExplorer")
        For Each it As Windows.Forms.ListViewItem In lv.Items
            Console.WriteLine("item " & it.Text & " tag=" & CStr(it.Tag))
        Next
        tv.SelectedNode = tv.Nodes(0)
        p.GetType().GetMethod("TreeView1_NodeMouseClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(p, {tv, New Windows.Forms.TreeNodeMouseClickEventArgs(tv.Nodes(0), Windows.Forms.MouseButtons.Left, 1, 200, 5)})
        For Each it As Windows.Forms.ListViewItem In lv.Items
            Console.WriteLine("item " & it.Text & " tag=" & CStr(it.Tag))
        Next
        lv.Items(0).Selected = True
        p.GetType().GetMethod("ListViewExplorer_MouseDoubleClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(p, {lv, Nothing})
        host.Run()
        Console.WriteLine(output.ToString())
    End Sub
End Class

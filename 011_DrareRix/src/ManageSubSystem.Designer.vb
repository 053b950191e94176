Partial Class ManageSubSystem
    Inherits System.Windows.Forms.UserControl

    Friend WithEvents ImageTab As System.Windows.Forms.ImageList
    Friend WithEvents SplitContainerLibrary As System.Windows.Forms.SplitContainer
    Friend WithEvents TextParameter1Com As System.Windows.Forms.ComboBox
    Friend WithEvents PanelLibraryLabel As System.Windows.Forms.Panel
    Friend WithEvents LblModelCode As System.Windows.Forms.Label
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents ToolStripButton1 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButton2 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButton3 As System.Windows.Forms.ToolStripButton
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents ComboBox1 As System.Windows.Forms.ComboBox
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents SplitContainerSearch As System.Windows.Forms.SplitContainer
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents PanelMain As System.Windows.Forms.Panel
    Friend WithEvents SplitContainerSymbol As System.Windows.Forms.SplitContainer
    Friend WithEvents PanelEditDelete As System.Windows.Forms.Panel
    Friend WithEvents ToolStrip As System.Windows.Forms.ToolStrip
    Friend WithEvents Btn_DeleteSymbol As System.Windows.Forms.ToolStripButton
    Friend WithEvents Btn_EditSymbol As System.Windows.Forms.ToolStripButton
    Friend WithEvents ComboBoxCompType As System.Windows.Forms.ComboBox
    Friend WithEvents PanelSearchSymbol As System.Windows.Forms.Panel
    Friend WithEvents BtnCollapseSerach As System.Windows.Forms.Button
    Friend WithEvents LabelSearchBy As System.Windows.Forms.Label
    Friend WithEvents TreeViewComponent As System.Windows.Forms.TreeView
    Friend WithEvents tbSymols As System.Windows.Forms.ToolStrip
    Friend WithEvents LblHelpManage As System.Windows.Forms.Label
    Friend WithEvents LblResultStatus As System.Windows.Forms.Label
    Friend WithEvents Btn_AddNewFolder As System.Windows.Forms.ToolStripButton
    Friend WithEvents Btn_RenameFolder As System.Windows.Forms.ToolStripButton
    Friend WithEvents PanelInsideComponentLibrary As System.Windows.Forms.Panel
    Friend WithEvents tsbAddNewFolder As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsbRenameFolder As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsbDeleteFolderBut As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents LblCompType As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents tsbAddNewSymbol As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsbAddDWGSymbol As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsbEditSymbol As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsbDeleteSymbol As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Btn_DeleteFolder As System.Windows.Forms.ToolStripButton
    Friend WithEvents ImageList2 As System.Windows.Forms.ImageList
    Friend WithEvents ImageList4 As System.Windows.Forms.ImageList
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents Panel5 As System.Windows.Forms.Panel
    Friend WithEvents BtnCollapse As System.Windows.Forms.Button
    Friend WithEvents Panel6 As System.Windows.Forms.Panel
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents PanelHelp As System.Windows.Forms.Panel
    Friend WithEvents PanelBottom As System.Windows.Forms.Panel
    Friend WithEvents ContextMenuStripFolder As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents AddNewFolderToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RenameToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DeleteToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparatorCompFolder As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ExpandToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem

    ''' <summary>
    ''' The palette's layout: component-type choice on top, the folder tree with its
    ''' tool strips above the sub-system list, the search panel under the list, the drop area at the
    ''' bottom and the help line last.
    ''' </summary>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.PanelMain = New System.Windows.Forms.Panel()
        Me.Panel5 = New System.Windows.Forms.Panel()
        Me.ComboBoxCompType = New System.Windows.Forms.ComboBox() With {.Dock = DockStyle.Top, .DropDownStyle = ComboBoxStyle.DropDownList}
        Me.BtnCollapse = New System.Windows.Forms.Button() With {.Dock = DockStyle.Right, .Width = 24, .Text = "<"}
        Me.BtnExpand = New System.Windows.Forms.Button() With {.Dock = DockStyle.Left, .Width = 24, .Text = ">", .Visible = False}
        Me.SplitContainerLibrary = New System.Windows.Forms.SplitContainer() With {.Dock = DockStyle.Fill, .Orientation = Orientation.Horizontal}
        Me.tbSymols = New System.Windows.Forms.ToolStrip()
        Me.Btn_AddNewFolder = New System.Windows.Forms.ToolStripButton("New Folder")
        Me.Btn_RenameFolder = New System.Windows.Forms.ToolStripButton("Rename Folder")
        Me.Btn_DeleteFolder = New System.Windows.Forms.ToolStripButton("Delete Folder")
        Me.Btn_Add = New System.Windows.Forms.ToolStripButton("Add Symbol")
        Me.Btn_EditSymbol = New System.Windows.Forms.ToolStripButton("Edit Symbol")
        Me.Btn_DeleteSymbol = New System.Windows.Forms.ToolStripButton("Delete Symbol")
        Me.ToolStrip = New System.Windows.Forms.ToolStrip()
        Me.tsbRenameFolder = New System.Windows.Forms.ToolStripMenuItem("Rename Folder")
        Me.tsbDeleteFolderBut = New System.Windows.Forms.ToolStripMenuItem("Delete Folder")
        Me.tsbAddDWGSymbol = New System.Windows.Forms.ToolStripMenuItem("Add Drawing")
        Me.tsbEditSymbol = New System.Windows.Forms.ToolStripMenuItem("Edit Symbol")
        Me.tsbDeleteSymbol = New System.Windows.Forms.ToolStripMenuItem("Delete Symbol")
        Me.Panel4 = New System.Windows.Forms.Panel() With {.Dock = DockStyle.Bottom, .Height = 26}
        Me.tsbMoveUp = New System.Windows.Forms.Button() With {.Dock = DockStyle.Left, .Width = 60, .Text = "Up"}
        Me.tsbMoveDown = New System.Windows.Forms.Button() With {.Dock = DockStyle.Left, .Width = 60, .Text = "Down"}
        Me.TreeViewComponent = New System.Windows.Forms.TreeView() With {.Dock = DockStyle.Fill, .AllowDrop = True, .HideSelection = False}
        Me.SplitContainerSymbol = New System.Windows.Forms.SplitContainer() With {.Dock = DockStyle.Fill, .Orientation = Orientation.Horizontal}
        Me.SplitContainerSearch = New System.Windows.Forms.SplitContainer() With {.Dock = DockStyle.Fill, .Orientation = Orientation.Horizontal}
        Me.ListViewExplorer = New System.Windows.Forms.ListView() With {.Dock = DockStyle.Fill, .AllowDrop = True, .MultiSelect = False, .HideSelection = False}
        Me.PanelSearchSymbol = New System.Windows.Forms.Panel() With {.Dock = DockStyle.Fill}
        Me.BtnCollapseSerach = New System.Windows.Forms.Button() With {.Dock = DockStyle.Top, .Height = 24, .Text = "Search", .ImageList = Me.ImageList1}
        Me.LabelCompType = New System.Windows.Forms.Label() With {.Dock = DockStyle.Top, .Text = "Component Type"}
        Me.ComboCompSearch = New System.Windows.Forms.ComboBox() With {.Dock = DockStyle.Top}
        Me.LabelModelCode = New System.Windows.Forms.Label() With {.Dock = DockStyle.Top, .Text = "Model Code"}
        Me.TxtModelCode = New System.Windows.Forms.TextBox() With {.Dock = DockStyle.Top}
        Me.BtnSearch = New System.Windows.Forms.Button() With {.Dock = DockStyle.Top, .Text = "Search"}
        Me.BtnClear = New System.Windows.Forms.Button() With {.Dock = DockStyle.Top, .Text = "Clear"}
        Me.LblDropSymbol = New System.Windows.Forms.LinkLabel() With {.Dock = DockStyle.Fill, .AllowDrop = True, .Text = "Drop sub-system here", .TextAlign = ContentAlignment.MiddleCenter}
        Me.BtnAddSubSystem = New System.Windows.Forms.Button() With {.Dock = DockStyle.Bottom, .Text = "Add"}
        Me.LblHelpManage = New System.Windows.Forms.Label() With {.Dock = DockStyle.Bottom, .Height = 40}
        Me.ContextMenuStripFolder = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.AddNewFolderToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem("AddNewFolder")
        Me.RenameToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem("Rename")
        Me.DeleteToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem("Delete")
        Me.ToolStripSeparatorCompFolder = New System.Windows.Forms.ToolStripSeparator()
        Me.ExpandToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem("Expand")
        Me.CollapseToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem("Collapse")
        Me.ContextMenuLibrary = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.AddToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem("AddSubSystem")
        Me.EditSymbolToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem("EditSymbol")
        Me.DeleteSymbolToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem("DeleteSymbol")
        Me.ShowInFolderToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem("ShowInFolder")

        Me.ImageList1.Images.Add(New Bitmap(16, 16))
        Me.ImageList1.Images.Add(New Bitmap(16, 16))
        Me.BtnCollapseSerach.ImageIndex = 0
        Me.ContextMenuStripFolder.Items.AddRange(New ToolStripItem() {Me.AddNewFolderToolStripMenuItem, Me.RenameToolStripMenuItem, Me.DeleteToolStripMenuItem, Me.ToolStripSeparatorCompFolder, Me.ExpandToolStripMenuItem, Me.CollapseToolStripMenuItem})
        Me.ContextMenuLibrary.Items.AddRange(New ToolStripItem() {Me.AddToolStripMenuItem, Me.EditSymbolToolStripMenuItem, Me.DeleteSymbolToolStripMenuItem, Me.ShowInFolderToolStripMenuItem})
        Me.tbSymols.Items.AddRange(New ToolStripItem() {Me.Btn_AddNewFolder, Me.Btn_RenameFolder, Me.Btn_DeleteFolder, Me.Btn_Add, Me.Btn_EditSymbol, Me.Btn_DeleteSymbol})
        Me.ToolStrip.Items.AddRange(New ToolStripItem() {Me.tsbRenameFolder, Me.tsbDeleteFolderBut, Me.tsbAddDWGSymbol, Me.tsbEditSymbol, Me.tsbDeleteSymbol})
        Me.Panel4.Controls.AddRange(New Control() {Me.tsbMoveDown, Me.tsbMoveUp})
        Me.SplitContainerLibrary.Panel1.Controls.AddRange(New Control() {Me.TreeViewComponent, Me.Panel4, Me.ToolStrip, Me.tbSymols})
        Me.PanelSearchSymbol.Controls.AddRange(New Control() {Me.BtnClear, Me.BtnSearch, Me.TxtModelCode, Me.LabelModelCode, Me.ComboCompSearch, Me.LabelCompType, Me.BtnCollapseSerach})
        Me.SplitContainerSearch.Panel1.Controls.Add(Me.ListViewExplorer)
        Me.SplitContainerSearch.Panel2.Controls.Add(Me.PanelSearchSymbol)
        Me.SplitContainerSymbol.Panel1.Controls.Add(Me.SplitContainerSearch)
        Me.SplitContainerSymbol.Panel2.Controls.AddRange(New Control() {Me.LblDropSymbol, Me.BtnAddSubSystem})
        Me.SplitContainerLibrary.Panel2.Controls.Add(Me.SplitContainerSymbol)
        Me.Panel5.Controls.AddRange(New Control() {Me.ComboBoxCompType, Me.BtnCollapse, Me.BtnExpand})
        Me.Panel5.Dock = DockStyle.Top
        Me.Panel5.Height = 48
        Me.PanelMain.Dock = DockStyle.Fill
        Me.PanelMain.Controls.AddRange(New Control() {Me.SplitContainerLibrary, Me.Panel5, Me.LblHelpManage})
        Me.Controls.Add(Me.PanelMain)
        Me.Name = "ManageSubSystem"
        Me.Size = New Size(300, 600)
    End Sub
End Class

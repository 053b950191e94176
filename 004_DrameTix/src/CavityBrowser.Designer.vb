Partial Class CavityBrowser
    Inherits System.Windows.Forms.UserControl

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer. 
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(CavityBrowser))
        Dim TreeNode5 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Node21")
        Dim TreeNode1 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Cetop-1", 7, 7, New System.Windows.Forms.TreeNode() {TreeNode5})
        Dim TreeNode6 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Node22")
        Dim TreeNode2 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Cetop-2", 7, 7, New System.Windows.Forms.TreeNode() {TreeNode6})
        Dim TreeNode3 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("CBXN-1", 6, 6)
        Dim TreeNode4 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("CBXN-2", 6, 6)
        Dim TreeNode7 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("QB10", 6, 6)
        Dim TreeNode8 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("SC", 6, 6)
        Dim TreeNode9 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("   Components   ", New System.Windows.Forms.TreeNode() {TreeNode1, TreeNode2, TreeNode3, TreeNode4, TreeNode7, TreeNode8})
        Dim TreeNode10 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("P1", 6, 6)
        Dim TreeNode11 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("P2", 6, 6)
        Dim TreeNode12 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("T", 6, 6)
        Dim TreeNode13 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("   Ports    ", New System.Windows.Forms.TreeNode() {TreeNode10, TreeNode11, TreeNode12})
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.btnBrowseHI = New System.Windows.Forms.Button()
        Me.cmdInsert = New System.Windows.Forms.Button()
        Me.CommonDialog1Color = New System.Windows.Forms.ColorDialog()
        Me.BrowserImageList = New System.Windows.Forms.ImageList(Me.components)
        Me.PopupMenu = New System.Windows.Forms.MenuStrip()
        Me.mnu_Explorer = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_CavityExplorer = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_ConnectivityExplorer = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_popup = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_ShowSelectedCavity = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_restorecolor = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_SepE = New System.Windows.Forms.ToolStripSeparator()
        Me.mnu_EditNetName = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_EditCavity = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_StretchCavity = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_MoveCavity = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_SepM = New System.Windows.Forms.ToolStripSeparator()
        Me.mnu_DeleteCavity = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_SuppressCavity = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_CreateEditBlock = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_SuppressAll = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_FlushAll = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_rotatefootprint = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_ModifyNet = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_ShowonlythisNet = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_ShowAllNets = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_HideAllNets = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_EditFlow = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_ChangePressure = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_Sep1 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnu_ChangeNetColor = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_Sep2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_ShowthisNet = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_HidethisNet = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_EditStamp = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_DeleteStamp = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_AlignStamp = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_EditOring = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_DeleteOring = New System.Windows.Forms.ToolStripMenuItem()
        Me.SuggListMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.TurnONSuggestionsListToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.InsertCavityContextMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.InsertAsXDrillPlugToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.InsertToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.FileBrowser = New System.Windows.Forms.OpenFileDialog()
        Me.mnu_GroupCavityByFace = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_ShowEngraved = New System.Windows.Forms.ToolStripMenuItem()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.BtnSave = New System.Windows.Forms.Button()
        Me.BtnReport = New System.Windows.Forms.Button()
        Me.Export = New System.Windows.Forms.Button()
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.txtSchematicNameHI = New System.Windows.Forms.TextBox()
        Me.lblBold = New System.Windows.Forms.Label()
        Me.cGroupCompPortHI = New DrameTix.CollapsibleGroupBox()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.ManifoldBrowserHI = New System.Windows.Forms.TreeView()
        Me.TabControlCavityNetHS = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.GroupCavInfoHI = New System.Windows.Forms.GroupBox()
        Me.TabControl3 = New System.Windows.Forms.TabControl()
        Me.tabCavityInfo = New System.Windows.Forms.TabPage()
        Me.oFaceListBox = New System.Windows.Forms.CheckedListBox()
        Me.DGVCavityInfo = New System.Windows.Forms.DataGridView()
        Me.DataGridViewTextBoxColumn2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn3 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.PreferaedFace = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.tabNetInfo = New System.Windows.Forms.TabPage()
        Me.dataGridNetInfoHI = New System.Windows.Forms.DataGridView()
        Me.DataGridViewTextBoxColumn1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn4 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.clmConnTypeHI = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.clmNetNameHI = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.TabDocs = New System.Windows.Forms.TabPage()
        Me.DGVCADFiles = New System.Windows.Forms.DataGridView()
        Me.DataGridViewTextBoxColumn5 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn6 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.CollBoxNetInfoHW = New DrameTix.CollapsibleGroupBox()
        Me.lblHWNetPressureUnit = New System.Windows.Forms.Label()
        Me.CmbNetInfoType = New System.Windows.Forms.ComboBox()
        Me.CmbNetInfoFlow = New System.Windows.Forms.ComboBox()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.TxtNetInfoMaxPressure = New System.Windows.Forms.TextBox()
        Me.panelMenuControl2 = New System.Windows.Forms.Panel()
        Me.Picture2 = New System.Windows.Forms.PictureBox()
        Me.lblCavityBrowserHI = New System.Windows.Forms.Label()
        Me.Panel6 = New System.Windows.Forms.Panel()
        Me.Panel5 = New System.Windows.Forms.Panel()
        Me.Panel4 = New System.Windows.Forms.Panel()
        Me.cGroupManifoldHI = New DrameTix.CollapsibleGroupBox()
        Me.TxtManifoldPressure = New System.Windows.Forms.TextBox()
        Me.LblMaxPressure = New System.Windows.Forms.Label()
        Me.BlankSizeComb = New System.Windows.Forms.ComboBox()
        Me.txtUnitHI = New System.Windows.Forms.TextBox()
        Me.lblManifoldUnitHI = New System.Windows.Forms.Label()
        Me.lblMaterialHI = New System.Windows.Forms.Label()
        Me.cGroupMHHI = New DrameTix.CollapsibleGroupBox()
        Me.thruRdBtn = New System.Windows.Forms.RadioButton()
        Me.ThrdedRdBtn = New System.Windows.Forms.RadioButton()
        Me.NoneRdioBtn = New System.Windows.Forms.RadioButton()
        Me.SuggListMenu.SuspendLayout()
        Me.InsertCavityContextMenu.SuspendLayout()
        Me.Panel1.SuspendLayout()
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        Me.cGroupCompPortHI.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.TabControlCavityNetHS.SuspendLayout()
        Me.GroupCavInfoHI.SuspendLayout()
        Me.TabControl3.SuspendLayout()
        Me.tabCavityInfo.SuspendLayout()
        CType(Me.DGVCavityInfo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabNetInfo.SuspendLayout()
        CType(Me.dataGridNetInfoHI, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabDocs.SuspendLayout()
        CType(Me.DGVCADFiles, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.CollBoxNetInfoHW.SuspendLayout()
        Me.panelMenuControl2.SuspendLayout()
        CType(Me.Picture2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cGroupManifoldHI.SuspendLayout()
        Me.cGroupMHHI.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnBrowseHI
        '
        Me.btnBrowseHI.AccessibleName = "btnBrowseHI"
        Me.btnBrowseHI.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnBrowseHI.AutoSize = True
        Me.btnBrowseHI.Enabled = False
        Me.btnBrowseHI.Location = New System.Drawing.Point(329, 7)
        Me.btnBrowseHI.Margin = New System.Windows.Forms.Padding(0)
        Me.btnBrowseHI.Name = "btnBrowseHI"
        Me.btnBrowseHI.Size = New System.Drawing.Size(30, 27)
        Me.btnBrowseHI.TabIndex = 0
        Me.btnBrowseHI.Text = "..."
        Me.ToolTip1.SetToolTip(Me.btnBrowseHI, "Select HyDraw Schematic XML...")
        Me.btnBrowseHI.UseVisualStyleBackColor = True
        Me.btnBrowseHI.Visible = False
        '
        'cmdInsert
        '
        Me.cmdInsert.AccessibleName = "cmdInsert"
        Me.cmdInsert.Location = New System.Drawing.Point(0, 0)
        Me.cmdInsert.Name = "cmdInsert"
        Me.cmdInsert.Size = New System.Drawing.Size(75, 23)
        Me.cmdInsert.TabIndex = 0
        '
        'BrowserImageList
        '
        Me.BrowserImageList.ImageStream = CType(resources.GetObject("BrowserImageList.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.BrowserImageList.TransparentColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.BrowserImageList.Images.SetKeyName(0, "Port")
        Me.BrowserImageList.Images.SetKeyName(1, "Cavity")
        Me.BrowserImageList.Images.SetKeyName(2, "Connection")
        Me.BrowserImageList.Images.SetKeyName(3, "Footprint")
        Me.BrowserImageList.Images.SetKeyName(4, "Block")
        Me.BrowserImageList.Images.SetKeyName(5, "SuppressedCavity")
        Me.BrowserImageList.Images.SetKeyName(6, "XDrillCavity")
        Me.BrowserImageList.Images.SetKeyName(7, "XDrillSuppressedCavity")
        Me.BrowserImageList.Images.SetKeyName(8, "Face")
        Me.BrowserImageList.Images.SetKeyName(9, "Net")
        Me.BrowserImageList.Images.SetKeyName(10, "tree")
        Me.BrowserImageList.Images.SetKeyName(11, "UnderCut")
        Me.BrowserImageList.Images.SetKeyName(12, "Slot")
        Me.BrowserImageList.Images.SetKeyName(13, "ORing")
        Me.BrowserImageList.Images.SetKeyName(14, "Stamp")
        '
        'PopupMenu
        '
        Me.PopupMenu.AccessibleName = "PopupMenu"
        Me.PopupMenu.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.PopupMenu.Location = New System.Drawing.Point(0, 0)
        Me.PopupMenu.Name = "PopupMenu"
        Me.PopupMenu.Size = New System.Drawing.Size(200, 24)
        Me.PopupMenu.TabIndex = 0
        '
        'mnu_Explorer
        '
        Me.mnu_Explorer.AccessibleName = "mnu_Explorer"
        Me.mnu_Explorer.Name = "mnu_Explorer"
        Me.mnu_Explorer.Size = New System.Drawing.Size(32, 19)
        Me.mnu_Explorer.Text = "Explorer"
        '
        'mnu_CavityExplorer
        '
        Me.mnu_CavityExplorer.AccessibleName = "mnu_CavityExplorer"
        Me.mnu_CavityExplorer.Name = "mnu_CavityExplorer"
        Me.mnu_CavityExplorer.Size = New System.Drawing.Size(32, 19)
        Me.mnu_CavityExplorer.Text = "Cavity Browser"
        '
        'mnu_ConnectivityExplorer
        '
        Me.mnu_ConnectivityExplorer.AccessibleName = "mnu_ConnectivityExplorer"
        Me.mnu_ConnectivityExplorer.Name = "mnu_ConnectivityExplorer"
        Me.mnu_ConnectivityExplorer.Size = New System.Drawing.Size(32, 19)
        Me.mnu_ConnectivityExplorer.Text = "Connectivity Browser"
        '
        'mnu_popup
        '
        Me.mnu_popup.AccessibleName = "mnu_popup"
        Me.mnu_popup.Name = "mnu_popup"
        Me.mnu_popup.Size = New System.Drawing.Size(32, 19)
        Me.mnu_popup.Text = "NodePopup"
        '
        'mnu_ShowSelectedCavity
        '
        Me.mnu_ShowSelectedCavity.AccessibleName = "mnu_ShowSelectedCavity"
        Me.mnu_ShowSelectedCavity.Name = "mnu_ShowSelectedCavity"
        Me.mnu_ShowSelectedCavity.Size = New System.Drawing.Size(32, 19)
        Me.mnu_ShowSelectedCavity.Text = "Show Selected Cavity"
        '
        'mnu_restorecolor
        '
        Me.mnu_restorecolor.AccessibleName = "mnu_restorecolor"
        Me.mnu_restorecolor.Name = "mnu_restorecolor"
        Me.mnu_restorecolor.Size = New System.Drawing.Size(32, 19)
        Me.mnu_restorecolor.Text = "Restore Color"
        '
        'mnu_SepE
        '
        Me.mnu_SepE.AccessibleName = "mnu_SepE"
        Me.mnu_SepE.Name = "mnu_SepE"
        Me.mnu_SepE.Size = New System.Drawing.Size(6, 6)
        '
        'mnu_EditNetName
        '
        Me.mnu_EditNetName.AccessibleName = "mnu_EditNetName"
        Me.mnu_EditNetName.Name = "mnu_EditNetName"
        Me.mnu_EditNetName.Size = New System.Drawing.Size(32, 19)
        Me.mnu_EditNetName.Text = "Edit Net Name"
        '
        'mnu_EditCavity
        '
        Me.mnu_EditCavity.AccessibleName = "mnu_EditCavity"
        Me.mnu_EditCavity.Name = "mnu_EditCavity"
        Me.mnu_EditCavity.Size = New System.Drawing.Size(32, 19)
        Me.mnu_EditCavity.Text = "Edit Cavity"
        '
        'mnu_StretchCavity
        '
        Me.mnu_StretchCavity.AccessibleName = "mnu_StretchCavity"
        Me.mnu_StretchCavity.Name = "mnu_StretchCavity"
        Me.mnu_StretchCavity.Size = New System.Drawing.Size(32, 19)
        Me.mnu_StretchCavity.Text = "Stretch Drill"
        '
        'mnu_MoveCavity
        '
        Me.mnu_MoveCavity.AccessibleName = "mnu_MoveCavity"
        Me.mnu_MoveCavity.Name = "mnu_MoveCavity"
        Me.mnu_MoveCavity.Size = New System.Drawing.Size(32, 19)
        Me.mnu_MoveCavity.Text = "Move Cavity"
        '
        'mnu_SepM
        '
        Me.mnu_SepM.AccessibleName = "mnu_SepM"
        Me.mnu_SepM.Name = "mnu_SepM"
        Me.mnu_SepM.Size = New System.Drawing.Size(6, 6)
        '
        'mnu_DeleteCavity
        '
        Me.mnu_DeleteCavity.AccessibleName = "mnu_DeleteCavity"
        Me.mnu_DeleteCavity.Name = "mnu_DeleteCavity"
        Me.mnu_DeleteCavity.Size = New System.Drawing.Size(32, 19)
        Me.mnu_DeleteCavity.Text = "Delete Cavity"
        '
        'mnu_SuppressCavity
        '
        Me.mnu_SuppressCavity.AccessibleName = "mnu_SuppressCavity"
        Me.mnu_SuppressCavity.Name = "mnu_SuppressCavity"
        Me.mnu_SuppressCavity.Size = New System.Drawing.Size(32, 19)
        Me.mnu_SuppressCavity.Text = "Suppress Cavity"
        '
        'mnu_CreateEditBlock
        '
        Me.mnu_CreateEditBlock.AccessibleName = "mnu_CreateEditBlock"
        Me.mnu_CreateEditBlock.Name = "mnu_CreateEditBlock"
        Me.mnu_CreateEditBlock.Size = New System.Drawing.Size(32, 19)
        Me.mnu_CreateEditBlock.Text = "Draw/Modify Block"
        '
        'mnu_SuppressAll
        '
        Me.mnu_SuppressAll.AccessibleName = "mnu_SuppressAll"
        Me.mnu_SuppressAll.Name = "mnu_SuppressAll"
        Me.mnu_SuppressAll.Size = New System.Drawing.Size(32, 19)
        Me.mnu_SuppressAll.Text = "Suppress/Unsuppress All"
        '
        'mnu_FlushAll
        '
        Me.mnu_FlushAll.AccessibleName = "mnu_FlushAll"
        Me.mnu_FlushAll.Name = "mnu_FlushAll"
        Me.mnu_FlushAll.Size = New System.Drawing.Size(32, 19)
        Me.mnu_FlushAll.Text = "Flush All"
        '
        'mnu_rotatefootprint
        '
        Me.mnu_rotatefootprint.AccessibleName = "mnu_rotatefootprint"
        Me.mnu_rotatefootprint.Name = "mnu_rotatefootprint"
        Me.mnu_rotatefootprint.Size = New System.Drawing.Size(32, 19)
        Me.mnu_rotatefootprint.Text = "Rotate Cavity/Footprint"
        '
        'mnu_ModifyNet
        '
        Me.mnu_ModifyNet.AccessibleName = "mnu_ModifyNet"
        Me.mnu_ModifyNet.Name = "mnu_ModifyNet"
        Me.mnu_ModifyNet.Size = New System.Drawing.Size(32, 19)
        Me.mnu_ModifyNet.Text = "Net Properties"
        '
        'mnu_ShowonlythisNet
        '
        Me.mnu_ShowonlythisNet.AccessibleName = "mnu_ShowonlythisNet"
        Me.mnu_ShowonlythisNet.Name = "mnu_ShowonlythisNet"
        Me.mnu_ShowonlythisNet.Size = New System.Drawing.Size(32, 19)
        Me.mnu_ShowonlythisNet.Text = "Show Only this Net"
        '
        'mnu_ShowAllNets
        '
        Me.mnu_ShowAllNets.AccessibleName = "mnu_ShowAllNets"
        Me.mnu_ShowAllNets.Name = "mnu_ShowAllNets"
        Me.mnu_ShowAllNets.Size = New System.Drawing.Size(32, 19)
        Me.mnu_ShowAllNets.Text = "Show All Nets"
        '
        'mnu_HideAllNets
        '
        Me.mnu_HideAllNets.AccessibleName = "mnu_HideAllNets"
        Me.mnu_HideAllNets.Name = "mnu_HideAllNets"
        Me.mnu_HideAllNets.Size = New System.Drawing.Size(32, 19)
        Me.mnu_HideAllNets.Text = "Hide All Nets"
        '
        'mnu_EditFlow
        '
        Me.mnu_EditFlow.AccessibleName = "mnu_EditFlow"
        Me.mnu_EditFlow.Name = "mnu_EditFlow"
        Me.mnu_EditFlow.Size = New System.Drawing.Size(32, 19)
        Me.mnu_EditFlow.Text = "Edit Flow and Type"
        '
        'mnu_ChangePressure
        '
        Me.mnu_ChangePressure.AccessibleName = "mnu_ChangePressure"
        Me.mnu_ChangePressure.Name = "mnu_ChangePressure"
        Me.mnu_ChangePressure.Size = New System.Drawing.Size(32, 19)
        Me.mnu_ChangePressure.Text = "Change Max. Pressure"
        '
        'mnu_Sep1
        '
        Me.mnu_Sep1.AccessibleName = "mnu_Sep1"
        Me.mnu_Sep1.Name = "mnu_Sep1"
        Me.mnu_Sep1.Size = New System.Drawing.Size(6, 6)
        '
        'mnu_ChangeNetColor
        '
        Me.mnu_ChangeNetColor.AccessibleName = "mnu_ChangeNetColor"
        Me.mnu_ChangeNetColor.Name = "mnu_ChangeNetColor"
        Me.mnu_ChangeNetColor.Size = New System.Drawing.Size(32, 19)
        Me.mnu_ChangeNetColor.Text = "Change Color"
        '
        'mnu_Sep2
        '
        Me.mnu_Sep2.AccessibleName = "mnu_Sep2"
        Me.mnu_Sep2.Name = "mnu_Sep2"
        Me.mnu_Sep2.Size = New System.Drawing.Size(32, 19)
        Me.mnu_Sep2.Text = "NotUsed"
        '
        'mnu_ShowthisNet
        '
        Me.mnu_ShowthisNet.AccessibleName = "mnu_ShowthisNet"
        Me.mnu_ShowthisNet.Name = "mnu_ShowthisNet"
        Me.mnu_ShowthisNet.Size = New System.Drawing.Size(32, 19)
        Me.mnu_ShowthisNet.Text = "Show this Net"
        '
        'mnu_HidethisNet
        '
        Me.mnu_HidethisNet.AccessibleName = "mnu_HidethisNet"
        Me.mnu_HidethisNet.Name = "mnu_HidethisNet"
        Me.mnu_HidethisNet.Size = New System.Drawing.Size(32, 19)
        Me.mnu_HidethisNet.Text = "Hide this Net"
        '
        'mnu_EditStamp
        '
        Me.mnu_EditStamp.AccessibleName = "mnu_EditStamp"
        Me.mnu_EditStamp.Name = "mnu_EditStamp"
        Me.mnu_EditStamp.Size = New System.Drawing.Size(32, 19)
        Me.mnu_EditStamp.Text = "Edit Stamp"
        '
        'mnu_DeleteStamp
        '
        Me.mnu_DeleteStamp.AccessibleName = "mnu_DeleteStamp"
        Me.mnu_DeleteStamp.Name = "mnu_DeleteStamp"
        Me.mnu_DeleteStamp.Size = New System.Drawing.Size(32, 19)
        Me.mnu_DeleteStamp.Text = "Delete Stamp"
        '
        'mnu_AlignStamp
        '
        Me.mnu_AlignStamp.AccessibleName = "mnu_AlignStamp"
        Me.mnu_AlignStamp.Name = "mnu_AlignStamp"
        Me.mnu_AlignStamp.Size = New System.Drawing.Size(32, 19)
        Me.mnu_AlignStamp.Text = "Align Stamp"
        '
        'mnu_EditOring
        '
        Me.mnu_EditOring.AccessibleName = "mnu_EditOring"
        Me.mnu_EditOring.Name = "mnu_EditOring"
        Me.mnu_EditOring.Size = New System.Drawing.Size(32, 19)
        Me.mnu_EditOring.Text = "Edit Oring"
        '
        'mnu_DeleteOring
        '
        Me.mnu_DeleteOring.AccessibleName = "mnu_DeleteOring"
        Me.mnu_DeleteOring.Name = "mnu_DeleteOring"
        Me.mnu_DeleteOring.Size = New System.Drawing.Size(32, 19)
        Me.mnu_DeleteOring.Text = "Delete Oring"
        '
        'SuggListMenu
        '
        Me.SuggListMenu.AccessibleName = "SuggListMenu"
        Me.SuggListMenu.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.SuggListMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.TurnONSuggestionsListToolStripMenuItem})
        Me.SuggListMenu.Name = "SuggListMenu"
        Me.SuggListMenu.Size = New System.Drawing.Size(208, 26)
        '
        'TurnONSuggestionsListToolStripMenuItem
        '
        Me.TurnONSuggestionsListToolStripMenuItem.AccessibleName = "TurnONSuggestionsListToolStripMenuItem"
        Me.TurnONSuggestionsListToolStripMenuItem.Name = "TurnONSuggestionsListToolStripMenuItem"
        Me.TurnONSuggestionsListToolStripMenuItem.Size = New System.Drawing.Size(207, 22)
        Me.TurnONSuggestionsListToolStripMenuItem.Text = "Turn ON Suggestions List"
        '
        'InsertCavityContextMenu
        '
        Me.InsertCavityContextMenu.AccessibleName = "InsertCavityContextMenu"
        Me.InsertCavityContextMenu.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.InsertCavityContextMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.InsertAsXDrillPlugToolStripMenuItem, Me.InsertToolStripMenuItem})
        Me.InsertCavityContextMenu.Name = "InsertCavityContextMenu"
        Me.InsertCavityContextMenu.Size = New System.Drawing.Size(215, 48)
        '
        'InsertAsXDrillPlugToolStripMenuItem
        '
        Me.InsertAsXDrillPlugToolStripMenuItem.AccessibleName = "InsertAsXDrillPlugToolStripMenuItem"
        Me.InsertAsXDrillPlugToolStripMenuItem.Name = "InsertAsXDrillPlugToolStripMenuItem"
        Me.InsertAsXDrillPlugToolStripMenuItem.Size = New System.Drawing.Size(214, 22)
        Me.InsertAsXDrillPlugToolStripMenuItem.Text = "Insert as Construction Port"
        '
        'InsertToolStripMenuItem
        '
        Me.InsertToolStripMenuItem.AccessibleName = "InsertToolStripMenuItem"
        Me.InsertToolStripMenuItem.Name = "InsertToolStripMenuItem"
        Me.InsertToolStripMenuItem.Size = New System.Drawing.Size(214, 22)
        Me.InsertToolStripMenuItem.Text = "Insert"
        Me.InsertToolStripMenuItem.Visible = False
        '
        'FileBrowser
        '
        Me.FileBrowser.Filter = "HyDraw Schematic (*.xml)|*.xml;*.mbxml"
        Me.FileBrowser.Title = "Select HyDraw File"
        '
        'mnu_GroupCavityByFace
        '
        Me.mnu_GroupCavityByFace.AccessibleName = "mnu_GroupCavityByFace"
        Me.mnu_GroupCavityByFace.CheckOnClick = True
        Me.mnu_GroupCavityByFace.Name = "mnu_GroupCavityByFace"
        Me.mnu_GroupCavityByFace.Size = New System.Drawing.Size(32, 19)
        Me.mnu_GroupCavityByFace.Text = "Group Cavities by Face"
        '
        'mnu_ShowEngraved
        '
        Me.mnu_ShowEngraved.AccessibleName = "mnu_ShowEngraved"
        Me.mnu_ShowEngraved.CheckOnClick = True
        Me.mnu_ShowEngraved.Name = "mnu_ShowEngraved"
        Me.mnu_ShowEngraved.Size = New System.Drawing.Size(32, 19)
        Me.mnu_ShowEngraved.Text = "Show Engraved Text"
        '
        'Panel1
        '
        Me.Panel1.AccessibleName = "Panel1"
        Me.Panel1.Controls.Add(Me.BtnSave)
        Me.Panel1.Controls.Add(Me.BtnReport)
        Me.Panel1.Controls.Add(Me.Export)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.Location = New System.Drawing.Point(0, 628)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(359, 30)
        Me.Panel1.TabIndex = 36
        '
        'BtnSave
        '
        Me.BtnSave.AccessibleName = "BtnSave"
        Me.BtnSave.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BtnSave.Location = New System.Drawing.Point(208, 2)
        Me.BtnSave.Name = "BtnSave"
        Me.BtnSave.Size = New System.Drawing.Size(65, 25)
        Me.BtnSave.TabIndex = 1
        Me.BtnSave.Text = "Save"
        Me.BtnSave.UseVisualStyleBackColor = True
        '
        'BtnReport
        '
        Me.BtnReport.AccessibleName = "BtnReport"
        Me.BtnReport.Location = New System.Drawing.Point(4, 2)
        Me.BtnReport.Name = "BtnReport"
        Me.BtnReport.Size = New System.Drawing.Size(75, 25)
        Me.BtnReport.TabIndex = 0
        Me.BtnReport.Text = "Report"
        Me.BtnReport.UseVisualStyleBackColor = True
        '
        'Export
        '
        Me.Export.AccessibleName = "Export"
        Me.Export.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Export.Location = New System.Drawing.Point(279, 2)
        Me.Export.Name = "Export"
        Me.Export.Size = New System.Drawing.Size(75, 25)
        Me.Export.TabIndex = 0
        Me.Export.Text = "Export"
        Me.Export.UseVisualStyleBackColor = True
        '
        'SplitContainer1
        '
        Me.SplitContainer1.AccessibleName = "SplitContainer1"
        Me.SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer1.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.SplitContainer1.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainer1.Name = "SplitContainer1"
        Me.SplitContainer1.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.btnBrowseHI)
        Me.SplitContainer1.Panel1.Controls.Add(Me.Label7)
        Me.SplitContainer1.Panel1.Controls.Add(Me.Label6)
        Me.SplitContainer1.Panel1.Controls.Add(Me.txtSchematicNameHI)
        Me.SplitContainer1.Panel1.Controls.Add(Me.lblBold)
        Me.SplitContainer1.Panel1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SplitContainer1.Panel1Collapsed = True
        Me.SplitContainer1.Panel1MinSize = 30
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.Controls.Add(Me.cGroupCompPortHI)
        Me.SplitContainer1.Panel2.Controls.Add(Me.Panel6)
        Me.SplitContainer1.Panel2.Controls.Add(Me.Panel5)
        Me.SplitContainer1.Panel2.Controls.Add(Me.Panel4)
        Me.SplitContainer1.Panel2.Controls.Add(Me.cGroupManifoldHI)
        Me.SplitContainer1.Panel2.Controls.Add(Me.cGroupMHHI)
        Me.SplitContainer1.Panel2MinSize = 0
        Me.SplitContainer1.Size = New System.Drawing.Size(359, 628)
        Me.SplitContainer1.SplitterDistance = 45
        Me.SplitContainer1.TabIndex = 35
        '
        'Label7
        '
        Me.Label7.AccessibleName = "Label7"
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(1, 4)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(84, 13)
        Me.Label7.TabIndex = 20
        Me.Label7.Text = "MDTools Library"
        Me.Label7.Visible = False
        '
        'Label6
        '
        Me.Label6.AccessibleName = "Label6"
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(5, 56)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(76, 13)
        Me.Label6.TabIndex = 17
        Me.Label6.Text = "Schematic File"
        '
        'txtSchematicNameHI
        '
        Me.txtSchematicNameHI.AccessibleName = "txtSchematicNameHI"
        Me.txtSchematicNameHI.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtSchematicNameHI.BackColor = System.Drawing.SystemColors.Control
        Me.txtSchematicNameHI.Location = New System.Drawing.Point(0, 9)
        Me.txtSchematicNameHI.Name = "txtSchematicNameHI"
        Me.txtSchematicNameHI.ReadOnly = True
        Me.txtSchematicNameHI.Size = New System.Drawing.Size(330, 20)
        Me.txtSchematicNameHI.TabIndex = 1
        Me.txtSchematicNameHI.Visible = False
        '
        'lblBold
        '
        Me.lblBold.AccessibleName = "lblBold"
        Me.lblBold.AutoSize = True
        Me.lblBold.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblBold.Location = New System.Drawing.Point(110, 6)
        Me.lblBold.Name = "lblBold"
        Me.lblBold.Size = New System.Drawing.Size(85, 13)
        Me.lblBold.TabIndex = 21
        Me.lblBold.Text = "InvisibleLabel"
        Me.lblBold.Visible = False
        '
        'cGroupCompPortHI
        '
        Me.cGroupCompPortHI.AccessibleName = "cGroupCompPortHI"
        Me.cGroupCompPortHI.BackColor = System.Drawing.SystemColors.Window
        Me.cGroupCompPortHI.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.cGroupCompPortHI.Caption = "Components and External Ports"
        Me.cGroupCompPortHI.CaptionBackColor = System.Drawing.Color.WhiteSmoke
        Me.cGroupCompPortHI.Controls.Add(Me.Panel2)
        Me.cGroupCompPortHI.Controls.Add(Me.panelMenuControl2)
        Me.cGroupCompPortHI.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cGroupCompPortHI.Enabled = False
        Me.cGroupCompPortHI.Expanded = True
        Me.cGroupCompPortHI.GroupBackColor = System.Drawing.SystemColors.Window
        Me.cGroupCompPortHI.HideIcon = False
        Me.cGroupCompPortHI.Location = New System.Drawing.Point(0, 118)
        Me.cGroupCompPortHI.Margin = New System.Windows.Forms.Padding(0)
        Me.cGroupCompPortHI.Name = "cGroupCompPortHI"
        Me.cGroupCompPortHI.Size = New System.Drawing.Size(359, 397)
        Me.cGroupCompPortHI.TabIndex = 8
        Me.cGroupCompPortHI.Visible = False
        '
        'Panel2
        '
        Me.Panel2.AccessibleName = "Panel2"
        Me.Panel2.Controls.Add(Me.ManifoldBrowserHI)
        Me.Panel2.Controls.Add(Me.TabControlCavityNetHS)
        Me.Panel2.Controls.Add(Me.Panel3)
        Me.Panel2.Controls.Add(Me.GroupCavInfoHI)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel2.Location = New System.Drawing.Point(0, 0)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(357, 395)
        Me.Panel2.TabIndex = 0
        '
        'ManifoldBrowserHI
        '
        Me.ManifoldBrowserHI.AccessibleName = "ManifoldBrowserHI"
        Me.ManifoldBrowserHI.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ManifoldBrowserHI.HideSelection = False
        Me.ManifoldBrowserHI.ImageIndex = 0
        Me.ManifoldBrowserHI.ImageList = Me.BrowserImageList
        Me.ManifoldBrowserHI.Indent = 15
        Me.ManifoldBrowserHI.Location = New System.Drawing.Point(0, 50)
        Me.ManifoldBrowserHI.Name = "ManifoldBrowserHI"
        TreeNode5.Name = "Node21"
        TreeNode5.Text = "Node21"
        TreeNode1.ImageIndex = 7
        TreeNode1.Name = "Node5"
        TreeNode1.SelectedImageIndex = 7
        TreeNode1.Text = "Cetop-1"
        TreeNode6.Name = "Node22"
        TreeNode6.Text = "Node22"
        TreeNode2.ImageIndex = 7
        TreeNode2.Name = "Node6"
        TreeNode2.SelectedImageIndex = 7
        TreeNode2.Text = "Cetop-2"
        TreeNode3.ImageIndex = 6
        TreeNode3.Name = "Node7"
        TreeNode3.SelectedImageIndex = 6
        TreeNode3.Text = "CBXN-1"
        TreeNode4.ImageIndex = 6
        TreeNode4.Name = "Node8"
        TreeNode4.SelectedImageIndex = 6
        TreeNode4.Text = "CBXN-2"
        TreeNode7.ImageIndex = 6
        TreeNode7.Name = "Node9"
        TreeNode7.SelectedImageIndex = 6
        TreeNode7.Text = "QB10"
        TreeNode8.ImageIndex = 6
        TreeNode8.Name = "Node10"
        TreeNode8.SelectedImageIndex = 6
        TreeNode8.Text = "SC"
        TreeNode9.ForeColor = System.Drawing.SystemColors.ActiveCaptionText
        TreeNode9.ImageKey = "tree"
        TreeNode9.Name = "nodeComponents"
        TreeNode9.NodeFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        TreeNode9.SelectedImageKey = "tree"
        TreeNode9.Text = "   Components   "
        TreeNode10.ImageIndex = 6
        TreeNode10.Name = "Node11"
        TreeNode10.SelectedImageIndex = 6
        TreeNode10.Text = "P1"
        TreeNode11.ImageIndex = 6
        TreeNode11.Name = "Node12"
        TreeNode11.SelectedImageIndex = 6
        TreeNode11.Text = "P2"
        TreeNode12.ImageIndex = 6
        TreeNode12.Name = "Node13"
        TreeNode12.SelectedImageIndex = 6
        TreeNode12.Text = "T"
        TreeNode13.ForeColor = System.Drawing.SystemColors.ActiveCaptionText
        TreeNode13.ImageKey = "tree"
        TreeNode13.Name = "nodeExternalPorts"
        TreeNode13.NodeFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        TreeNode13.SelectedImageKey = "tree"
        TreeNode13.Text = "   Ports    "
        Me.ManifoldBrowserHI.Nodes.AddRange(New System.Windows.Forms.TreeNode() {TreeNode9, TreeNode13})
        Me.ManifoldBrowserHI.SelectedImageIndex = 0
        Me.ManifoldBrowserHI.ShowRootLines = False
        Me.ManifoldBrowserHI.Size = New System.Drawing.Size(357, 159)
        Me.ManifoldBrowserHI.TabIndex = 38
        '
        'TabControlCavityNetHS
        '
        Me.TabControlCavityNetHS.AccessibleName = "TabControlCavityNetHS"
        Me.TabControlCavityNetHS.Controls.Add(Me.TabPage1)
        Me.TabControlCavityNetHS.Controls.Add(Me.TabPage2)
        Me.TabControlCavityNetHS.Dock = System.Windows.Forms.DockStyle.Top
        Me.TabControlCavityNetHS.ItemSize = New System.Drawing.Size(57, 20)
        Me.TabControlCavityNetHS.Location = New System.Drawing.Point(0, 25)
        Me.TabControlCavityNetHS.Margin = New System.Windows.Forms.Padding(1)
        Me.TabControlCavityNetHS.Name = "TabControlCavityNetHS"
        Me.TabControlCavityNetHS.SelectedIndex = 0
        Me.TabControlCavityNetHS.Size = New System.Drawing.Size(357, 25)
        Me.TabControlCavityNetHS.TabIndex = 34
        '
        'TabPage1
        '
        Me.TabPage1.AccessibleName = "TabCavity"
        Me.TabPage1.Location = New System.Drawing.Point(4, 24)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(349, 0)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Cavities"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'TabPage2
        '
        Me.TabPage2.AccessibleName = "TabNets"
        Me.TabPage2.Location = New System.Drawing.Point(4, 24)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(349, 0)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "Nets"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'Panel3
        '
        Me.Panel3.AccessibleName = "Panel3"
        Me.Panel3.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel3.Location = New System.Drawing.Point(0, 0)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(357, 25)
        Me.Panel3.TabIndex = 36
        '
        'GroupCavInfoHI
        '
        Me.GroupCavInfoHI.AccessibleName = "GroupCavInfoHI"
        Me.GroupCavInfoHI.BackColor = System.Drawing.Color.Transparent
        Me.GroupCavInfoHI.Controls.Add(Me.TabControl3)
        Me.GroupCavInfoHI.Controls.Add(Me.CollBoxNetInfoHW)
        Me.GroupCavInfoHI.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.GroupCavInfoHI.Location = New System.Drawing.Point(0, 209)
        Me.GroupCavInfoHI.Name = "GroupCavInfoHI"
        Me.GroupCavInfoHI.Padding = New System.Windows.Forms.Padding(3, 5, 3, 3)
        Me.GroupCavInfoHI.Size = New System.Drawing.Size(357, 186)
        Me.GroupCavInfoHI.TabIndex = 31
        Me.GroupCavInfoHI.TabStop = False
        Me.GroupCavInfoHI.Text = "Cetop-1"
        '
        'TabControl3
        '
        Me.TabControl3.AccessibleName = "TabControl3"
        Me.TabControl3.Controls.Add(Me.tabCavityInfo)
        Me.TabControl3.Controls.Add(Me.tabNetInfo)
        Me.TabControl3.Controls.Add(Me.TabDocs)
        Me.TabControl3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControl3.ItemSize = New System.Drawing.Size(114, 25)
        Me.TabControl3.Location = New System.Drawing.Point(3, 18)
        Me.TabControl3.Margin = New System.Windows.Forms.Padding(0)
        Me.TabControl3.Name = "TabControl3"
        Me.TabControl3.SelectedIndex = 0
        Me.TabControl3.Size = New System.Drawing.Size(351, 165)
        Me.TabControl3.TabIndex = 0
        '
        'tabCavityInfo
        '
        Me.tabCavityInfo.AccessibleName = "tabCavityInfo"
        Me.tabCavityInfo.Controls.Add(Me.oFaceListBox)
        Me.tabCavityInfo.Controls.Add(Me.DGVCavityInfo)
        Me.tabCavityInfo.Location = New System.Drawing.Point(4, 29)
        Me.tabCavityInfo.Margin = New System.Windows.Forms.Padding(0)
        Me.tabCavityInfo.Name = "tabCavityInfo"
        Me.tabCavityInfo.Size = New System.Drawing.Size(343, 132)
        Me.tabCavityInfo.TabIndex = 0
        Me.tabCavityInfo.Text = "Cavity Information"
        Me.tabCavityInfo.UseVisualStyleBackColor = True
        '
        'oFaceListBox
        '
        Me.oFaceListBox.AccessibleName = "oFaceListBox"
        Me.oFaceListBox.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.oFaceListBox.CheckOnClick = True
        Me.oFaceListBox.FormattingEnabled = True
        Me.oFaceListBox.Location = New System.Drawing.Point(205, 27)
        Me.oFaceListBox.Margin = New System.Windows.Forms.Padding(1)
        Me.oFaceListBox.MultiColumn = True
        Me.oFaceListBox.Name = "oFaceListBox"
        Me.oFaceListBox.Size = New System.Drawing.Size(137, 79)
        Me.oFaceListBox.TabIndex = 4
        Me.oFaceListBox.Visible = False
        '
        'DGVCavityInfo
        '
        Me.DGVCavityInfo.AccessibleName = "DGVCavityInfo"
        Me.DGVCavityInfo.AllowUserToAddRows = False
        Me.DGVCavityInfo.AllowUserToDeleteRows = False
        Me.DGVCavityInfo.AllowUserToResizeRows = False
        Me.DGVCavityInfo.BackgroundColor = System.Drawing.SystemColors.Window
        Me.DGVCavityInfo.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.DGVCavityInfo.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DGVCavityInfo.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.DataGridViewTextBoxColumn2, Me.DataGridViewTextBoxColumn3, Me.PreferaedFace})
        Me.DGVCavityInfo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DGVCavityInfo.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnEnter
        Me.DGVCavityInfo.Location = New System.Drawing.Point(0, 0)
        Me.DGVCavityInfo.MultiSelect = False
        Me.DGVCavityInfo.Name = "DGVCavityInfo"
        Me.DGVCavityInfo.RowHeadersVisible = False
        Me.DGVCavityInfo.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
        Me.DGVCavityInfo.Size = New System.Drawing.Size(343, 132)
        Me.DGVCavityInfo.TabIndex = 7
        '
        'DataGridViewTextBoxColumn2
        '
        Me.DataGridViewTextBoxColumn2.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle1.ForeColor = System.Drawing.Color.Black
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.Color.Black
        Me.DataGridViewTextBoxColumn2.DefaultCellStyle = DataGridViewCellStyle1
        Me.DataGridViewTextBoxColumn2.HeaderText = "Cavity Name"
        Me.DataGridViewTextBoxColumn2.MinimumWidth = 100
        Me.DataGridViewTextBoxColumn2.Name = "DataGridViewTextBoxColumn2"
        Me.DataGridViewTextBoxColumn2.ReadOnly = True
        Me.DataGridViewTextBoxColumn2.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'DataGridViewTextBoxColumn3
        '
        Me.DataGridViewTextBoxColumn3.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.DataGridViewTextBoxColumn3.HeaderText = "Engraving"
        Me.DataGridViewTextBoxColumn3.MinimumWidth = 80
        Me.DataGridViewTextBoxColumn3.Name = "DataGridViewTextBoxColumn3"
        Me.DataGridViewTextBoxColumn3.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.DataGridViewTextBoxColumn3.Width = 80
        '
        'PreferaedFace
        '
        Me.PreferaedFace.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.PreferaedFace.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.PreferaedFace.HeaderText = "Preferred Face"
        Me.PreferaedFace.MinimumWidth = 100
        Me.PreferaedFace.Name = "PreferaedFace"
        Me.PreferaedFace.ReadOnly = True
        Me.PreferaedFace.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        '
        'tabNetInfo
        '
        Me.tabNetInfo.AccessibleName = "tabNetInfo"
        Me.tabNetInfo.Controls.Add(Me.dataGridNetInfoHI)
        Me.tabNetInfo.Location = New System.Drawing.Point(4, 29)
        Me.tabNetInfo.Margin = New System.Windows.Forms.Padding(0)
        Me.tabNetInfo.Name = "tabNetInfo"
        Me.tabNetInfo.Size = New System.Drawing.Size(343, 132)
        Me.tabNetInfo.TabIndex = 1
        Me.tabNetInfo.Text = "Port Information"
        Me.tabNetInfo.UseVisualStyleBackColor = True
        '
        'dataGridNetInfoHI
        '
        Me.dataGridNetInfoHI.AccessibleName = "dataGridNetInfoHI"
        Me.dataGridNetInfoHI.AllowUserToAddRows = False
        Me.dataGridNetInfoHI.AllowUserToDeleteRows = False
        Me.dataGridNetInfoHI.AllowUserToResizeRows = False
        Me.dataGridNetInfoHI.BackgroundColor = System.Drawing.SystemColors.Window
        Me.dataGridNetInfoHI.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.dataGridNetInfoHI.ColumnHeadersHeight = 28
        Me.dataGridNetInfoHI.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.dataGridNetInfoHI.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.DataGridViewTextBoxColumn1, Me.DataGridViewTextBoxColumn4, Me.clmConnTypeHI, Me.clmNetNameHI})
        Me.dataGridNetInfoHI.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dataGridNetInfoHI.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnEnter
        Me.dataGridNetInfoHI.Location = New System.Drawing.Point(0, 0)
        Me.dataGridNetInfoHI.MultiSelect = False
        Me.dataGridNetInfoHI.Name = "dataGridNetInfoHI"
        Me.dataGridNetInfoHI.RowHeadersVisible = False
        Me.dataGridNetInfoHI.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
        Me.dataGridNetInfoHI.Size = New System.Drawing.Size(343, 132)
        Me.dataGridNetInfoHI.TabIndex = 6
        '
        'DataGridViewTextBoxColumn1
        '
        Me.DataGridViewTextBoxColumn1.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle2.ForeColor = System.Drawing.Color.Black
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.Color.Black
        Me.DataGridViewTextBoxColumn1.DefaultCellStyle = DataGridViewCellStyle2
        Me.DataGridViewTextBoxColumn1.HeaderText = "Port"
        Me.DataGridViewTextBoxColumn1.Name = "DataGridViewTextBoxColumn1"
        Me.DataGridViewTextBoxColumn1.ReadOnly = True
        Me.DataGridViewTextBoxColumn1.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.DataGridViewTextBoxColumn1.Width = 35
        '
        'DataGridViewTextBoxColumn4
        '
        Me.DataGridViewTextBoxColumn4.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.DataGridViewTextBoxColumn4.HeaderText = "Flow"
        Me.DataGridViewTextBoxColumn4.Name = "DataGridViewTextBoxColumn4"
        Me.DataGridViewTextBoxColumn4.ReadOnly = True
        Me.DataGridViewTextBoxColumn4.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.DataGridViewTextBoxColumn4.Width = 40
        '
        'clmConnTypeHI
        '
        Me.clmConnTypeHI.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.clmConnTypeHI.HeaderText = "Type"
        Me.clmConnTypeHI.Name = "clmConnTypeHI"
        Me.clmConnTypeHI.ReadOnly = True
        Me.clmConnTypeHI.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.clmConnTypeHI.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'clmNetNameHI
        '
        Me.clmNetNameHI.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.clmNetNameHI.DividerWidth = 1
        Me.clmNetNameHI.HeaderText = "Net Name"
        Me.clmNetNameHI.Name = "clmNetNameHI"
        Me.clmNetNameHI.ReadOnly = True
        Me.clmNetNameHI.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'TabDocs
        '
        Me.TabDocs.AccessibleName = "TabDocs"
        Me.TabDocs.Controls.Add(Me.DGVCADFiles)
        Me.TabDocs.Location = New System.Drawing.Point(4, 29)
        Me.TabDocs.Name = "TabDocs"
        Me.TabDocs.Padding = New System.Windows.Forms.Padding(3)
        Me.TabDocs.Size = New System.Drawing.Size(343, 132)
        Me.TabDocs.TabIndex = 2
        Me.TabDocs.Text = "CAD Files"
        Me.TabDocs.UseVisualStyleBackColor = True
        '
        'DGVCADFiles
        '
        Me.DGVCADFiles.AccessibleName = "DGVCADFiles"
        Me.DGVCADFiles.AllowUserToAddRows = False
        Me.DGVCADFiles.AllowUserToDeleteRows = False
        Me.DGVCADFiles.AllowUserToResizeRows = False
        Me.DGVCADFiles.BackgroundColor = System.Drawing.SystemColors.Window
        Me.DGVCADFiles.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.DGVCADFiles.ColumnHeadersHeight = 28
        Me.DGVCADFiles.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.DGVCADFiles.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.DataGridViewTextBoxColumn5, Me.DataGridViewTextBoxColumn6})
        Me.DGVCADFiles.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DGVCADFiles.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnEnter
        Me.DGVCADFiles.Location = New System.Drawing.Point(3, 3)
        Me.DGVCADFiles.MultiSelect = False
        Me.DGVCADFiles.Name = "DGVCADFiles"
        Me.DGVCADFiles.RowHeadersVisible = False
        Me.DGVCADFiles.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
        Me.DGVCADFiles.Size = New System.Drawing.Size(337, 126)
        Me.DGVCADFiles.TabIndex = 8
        '
        'DataGridViewTextBoxColumn5
        '
        Me.DataGridViewTextBoxColumn5.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle3.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle3.ForeColor = System.Drawing.Color.Black
        DataGridViewCellStyle3.SelectionBackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle3.SelectionForeColor = System.Drawing.Color.Black
        Me.DataGridViewTextBoxColumn5.DefaultCellStyle = DataGridViewCellStyle3
        Me.DataGridViewTextBoxColumn5.FillWeight = 57.86803!
        Me.DataGridViewTextBoxColumn5.HeaderText = "File Name"
        Me.DataGridViewTextBoxColumn5.Name = "DataGridViewTextBoxColumn5"
        Me.DataGridViewTextBoxColumn5.ReadOnly = True
        Me.DataGridViewTextBoxColumn5.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'DataGridViewTextBoxColumn6
        '
        Me.DataGridViewTextBoxColumn6.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.DataGridViewTextBoxColumn6.FillWeight = 142.132!
        Me.DataGridViewTextBoxColumn6.HeaderText = "Descriptions"
        Me.DataGridViewTextBoxColumn6.Name = "DataGridViewTextBoxColumn6"
        Me.DataGridViewTextBoxColumn6.ReadOnly = True
        Me.DataGridViewTextBoxColumn6.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'CollBoxNetInfoHW
        '
        Me.CollBoxNetInfoHW.AccessibleName = "CollBoxNetInfoHW"
        Me.CollBoxNetInfoHW.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.CollBoxNetInfoHW.Caption = "Net Information"
        Me.CollBoxNetInfoHW.CaptionBackColor = System.Drawing.Color.WhiteSmoke
        Me.CollBoxNetInfoHW.Controls.Add(Me.lblHWNetPressureUnit)
        Me.CollBoxNetInfoHW.Controls.Add(Me.CmbNetInfoType)
        Me.CollBoxNetInfoHW.Controls.Add(Me.CmbNetInfoFlow)
        Me.CollBoxNetInfoHW.Controls.Add(Me.Label16)
        Me.CollBoxNetInfoHW.Controls.Add(Me.Label17)
        Me.CollBoxNetInfoHW.Controls.Add(Me.Label18)
        Me.CollBoxNetInfoHW.Controls.Add(Me.TxtNetInfoMaxPressure)
        Me.CollBoxNetInfoHW.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CollBoxNetInfoHW.Expanded = True
        Me.CollBoxNetInfoHW.GroupBackColor = System.Drawing.SystemColors.ControlLightLight
        Me.CollBoxNetInfoHW.HideIcon = True
        Me.CollBoxNetInfoHW.Location = New System.Drawing.Point(3, 18)
        Me.CollBoxNetInfoHW.Margin = New System.Windows.Forms.Padding(0)
        Me.CollBoxNetInfoHW.Name = "CollBoxNetInfoHW"
        Me.CollBoxNetInfoHW.Size = New System.Drawing.Size(351, 165)
        Me.CollBoxNetInfoHW.TabIndex = 19
        Me.CollBoxNetInfoHW.Visible = False
        '
        'lblHWNetPressureUnit
        '
        Me.lblHWNetPressureUnit.AccessibleName = "lblHWNetPressureUnit"
        Me.lblHWNetPressureUnit.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblHWNetPressureUnit.AutoSize = True
        Me.lblHWNetPressureUnit.Location = New System.Drawing.Point(314, 58)
        Me.lblHWNetPressureUnit.Name = "lblHWNetPressureUnit"
        Me.lblHWNetPressureUnit.Size = New System.Drawing.Size(21, 14)
        Me.lblHWNetPressureUnit.TabIndex = 9
        Me.lblHWNetPressureUnit.Text = "psi"
        '
        'CmbNetInfoType
        '
        Me.CmbNetInfoType.AccessibleName = "CmbNetInfoType"
        Me.CmbNetInfoType.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CmbNetInfoType.Enabled = False
        Me.CmbNetInfoType.FormattingEnabled = True
        Me.CmbNetInfoType.Location = New System.Drawing.Point(77, 24)
        Me.CmbNetInfoType.Name = "CmbNetInfoType"
        Me.CmbNetInfoType.Size = New System.Drawing.Size(235, 22)
        Me.CmbNetInfoType.TabIndex = 8
        '
        'CmbNetInfoFlow
        '
        Me.CmbNetInfoFlow.AccessibleName = "CmbNetInfoFlow"
        Me.CmbNetInfoFlow.Enabled = False
        Me.CmbNetInfoFlow.FormattingEnabled = True
        Me.CmbNetInfoFlow.Location = New System.Drawing.Point(155, 14)
        Me.CmbNetInfoFlow.Name = "CmbNetInfoFlow"
        Me.CmbNetInfoFlow.Size = New System.Drawing.Size(12, 22)
        Me.CmbNetInfoFlow.TabIndex = 7
        Me.CmbNetInfoFlow.Visible = False
        '
        'Label16
        '
        Me.Label16.AccessibleName = "Label16"
        Me.Label16.AutoSize = True
        Me.Label16.Location = New System.Drawing.Point(8, 28)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(30, 14)
        Me.Label16.TabIndex = 6
        Me.Label16.Text = "Type"
        '
        'Label17
        '
        Me.Label17.AccessibleName = "Label17"
        Me.Label17.AutoSize = True
        Me.Label17.Location = New System.Drawing.Point(128, 17)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(31, 14)
        Me.Label17.TabIndex = 5
        Me.Label17.Text = "Flow"
        Me.Label17.Visible = False
        '
        'Label18
        '
        Me.Label18.AccessibleName = "Label18"
        Me.Label18.AutoSize = True
        Me.Label18.Location = New System.Drawing.Point(8, 63)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(51, 14)
        Me.Label18.TabIndex = 4
        Me.Label18.Text = "Pressure"
        '
        'TxtNetInfoMaxPressure
        '
        Me.TxtNetInfoMaxPressure.AccessibleName = "TxtNetInfoMaxPressure"
        Me.TxtNetInfoMaxPressure.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TxtNetInfoMaxPressure.Enabled = False
        Me.TxtNetInfoMaxPressure.Location = New System.Drawing.Point(77, 59)
        Me.TxtNetInfoMaxPressure.Name = "TxtNetInfoMaxPressure"
        Me.TxtNetInfoMaxPressure.Size = New System.Drawing.Size(235, 20)
        Me.TxtNetInfoMaxPressure.TabIndex = 3
        '
        'panelMenuControl2
        '
        Me.panelMenuControl2.AccessibleName = "panelMenuControl2"
        Me.panelMenuControl2.AutoSize = True
        Me.panelMenuControl2.Controls.Add(Me.Picture2)
        Me.panelMenuControl2.Controls.Add(Me.lblCavityBrowserHI)
        Me.panelMenuControl2.Cursor = System.Windows.Forms.Cursors.Default
        Me.panelMenuControl2.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.panelMenuControl2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.panelMenuControl2.Location = New System.Drawing.Point(114, 23)
        Me.panelMenuControl2.Name = "panelMenuControl2"
        Me.panelMenuControl2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.panelMenuControl2.Size = New System.Drawing.Size(108, 19)
        Me.panelMenuControl2.TabIndex = 32
        Me.panelMenuControl2.Visible = False
        '
        'Picture2
        '
        Me.Picture2.AccessibleName = "Picture2"
        Me.Picture2.Cursor = System.Windows.Forms.Cursors.Default
        Me.Picture2.Dock = System.Windows.Forms.DockStyle.Right
        Me.Picture2.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Picture2.ForeColor = System.Drawing.SystemColors.WindowText
        Me.Picture2.Image = CType(resources.GetObject("Picture2.Image"), System.Drawing.Image)
        Me.Picture2.Location = New System.Drawing.Point(97, 0)
        Me.Picture2.Name = "Picture2"
        Me.Picture2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Picture2.Size = New System.Drawing.Size(11, 19)
        Me.Picture2.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.Picture2.TabIndex = 4
        Me.Picture2.TabStop = False
        Me.Picture2.Visible = False
        '
        'lblCavityBrowserHI
        '
        Me.lblCavityBrowserHI.AccessibleName = "lblCavityBrowserHI"
        Me.lblCavityBrowserHI.AutoSize = True
        Me.lblCavityBrowserHI.BackColor = System.Drawing.Color.Transparent
        Me.lblCavityBrowserHI.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblCavityBrowserHI.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblCavityBrowserHI.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.lblCavityBrowserHI.Location = New System.Drawing.Point(3, 3)
        Me.lblCavityBrowserHI.Name = "lblCavityBrowserHI"
        Me.lblCavityBrowserHI.Size = New System.Drawing.Size(83, 14)
        Me.lblCavityBrowserHI.TabIndex = 31
        Me.lblCavityBrowserHI.Text = "Cavity Browser"
        Me.lblCavityBrowserHI.Visible = False
        '
        'Panel6
        '
        Me.Panel6.AccessibleName = "Panel6"
        Me.Panel6.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel6.Location = New System.Drawing.Point(0, 515)
        Me.Panel6.Name = "Panel6"
        Me.Panel6.Size = New System.Drawing.Size(359, 5)
        Me.Panel6.TabIndex = 7
        Me.Panel6.Visible = False
        '
        'Panel5
        '
        Me.Panel5.AccessibleName = "Panel5"
        Me.Panel5.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel5.Location = New System.Drawing.Point(0, 113)
        Me.Panel5.Name = "Panel5"
        Me.Panel5.Size = New System.Drawing.Size(359, 5)
        Me.Panel5.TabIndex = 4
        Me.Panel5.Visible = False
        '
        'Panel4
        '
        Me.Panel4.AccessibleName = "Panel4"
        Me.Panel4.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel4.Location = New System.Drawing.Point(0, 520)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(359, 5)
        Me.Panel4.TabIndex = 3
        Me.Panel4.Visible = False
        '
        'cGroupManifoldHI
        '
        Me.cGroupManifoldHI.AccessibleName = "cGroupManifoldHI"
        Me.cGroupManifoldHI.BackColor = System.Drawing.SystemColors.Window
        Me.cGroupManifoldHI.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.cGroupManifoldHI.Caption = "Manifold Properties"
        Me.cGroupManifoldHI.CaptionBackColor = System.Drawing.Color.WhiteSmoke
        Me.cGroupManifoldHI.Controls.Add(Me.TxtManifoldPressure)
        Me.cGroupManifoldHI.Controls.Add(Me.LblMaxPressure)
        Me.cGroupManifoldHI.Controls.Add(Me.BlankSizeComb)
        Me.cGroupManifoldHI.Controls.Add(Me.txtUnitHI)
        Me.cGroupManifoldHI.Controls.Add(Me.lblManifoldUnitHI)
        Me.cGroupManifoldHI.Controls.Add(Me.lblMaterialHI)
        Me.cGroupManifoldHI.Dock = System.Windows.Forms.DockStyle.Top
        Me.cGroupManifoldHI.Expanded = True
        Me.cGroupManifoldHI.GroupBackColor = System.Drawing.SystemColors.Window
        Me.cGroupManifoldHI.HideIcon = False
        Me.cGroupManifoldHI.Location = New System.Drawing.Point(0, 0)
        Me.cGroupManifoldHI.Margin = New System.Windows.Forms.Padding(0)
        Me.cGroupManifoldHI.Name = "cGroupManifoldHI"
        Me.cGroupManifoldHI.Size = New System.Drawing.Size(359, 113)
        Me.cGroupManifoldHI.TabIndex = 0
        '
        'TxtManifoldPressure
        '
        Me.TxtManifoldPressure.AccessibleName = "TxtManifoldPressure"
        Me.TxtManifoldPressure.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TxtManifoldPressure.BackColor = System.Drawing.SystemColors.HighlightText
        Me.TxtManifoldPressure.Location = New System.Drawing.Point(134, 82)
        Me.TxtManifoldPressure.Name = "TxtManifoldPressure"
        Me.TxtManifoldPressure.Size = New System.Drawing.Size(217, 20)
        Me.TxtManifoldPressure.TabIndex = 17
        '
        'LblMaxPressure
        '
        Me.LblMaxPressure.AccessibleName = "LblMaxPressure"
        Me.LblMaxPressure.AutoSize = True
        Me.LblMaxPressure.Location = New System.Drawing.Point(2, 84)
        Me.LblMaxPressure.Name = "LblMaxPressure"
        Me.LblMaxPressure.Size = New System.Drawing.Size(94, 14)
        Me.LblMaxPressure.TabIndex = 16
        Me.LblMaxPressure.Text = "Manifold Pressure"
        '
        'BlankSizeComb
        '
        Me.BlankSizeComb.AccessibleName = "BlankSizeComb"
        Me.BlankSizeComb.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BlankSizeComb.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.BlankSizeComb.FormattingEnabled = True
        Me.BlankSizeComb.Location = New System.Drawing.Point(134, 52)
        Me.BlankSizeComb.Name = "BlankSizeComb"
        Me.BlankSizeComb.Size = New System.Drawing.Size(217, 22)
        Me.BlankSizeComb.Sorted = True
        Me.BlankSizeComb.TabIndex = 15
        '
        'txtUnitHI
        '
        Me.txtUnitHI.AccessibleName = "txtUnitHI"
        Me.txtUnitHI.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtUnitHI.BackColor = System.Drawing.SystemColors.Control
        Me.txtUnitHI.Location = New System.Drawing.Point(134, 24)
        Me.txtUnitHI.Name = "txtUnitHI"
        Me.txtUnitHI.ReadOnly = True
        Me.txtUnitHI.Size = New System.Drawing.Size(217, 20)
        Me.txtUnitHI.TabIndex = 14
        '
        'lblManifoldUnitHI
        '
        Me.lblManifoldUnitHI.AccessibleName = "lblManifoldUnitHI"
        Me.lblManifoldUnitHI.AutoSize = True
        Me.lblManifoldUnitHI.Location = New System.Drawing.Point(2, 27)
        Me.lblManifoldUnitHI.Name = "lblManifoldUnitHI"
        Me.lblManifoldUnitHI.Size = New System.Drawing.Size(61, 14)
        Me.lblManifoldUnitHI.TabIndex = 13
        Me.lblManifoldUnitHI.Text = "Design Unit"
        '
        'lblMaterialHI
        '
        Me.lblMaterialHI.AccessibleName = "lblMaterialHI"
        Me.lblMaterialHI.AutoSize = True
        Me.lblMaterialHI.Location = New System.Drawing.Point(2, 52)
        Me.lblMaterialHI.Name = "lblMaterialHI"
        Me.lblMaterialHI.Size = New System.Drawing.Size(44, 14)
        Me.lblMaterialHI.TabIndex = 12
        Me.lblMaterialHI.Text = "Material"
        '
        'cGroupMHHI
        '
        Me.cGroupMHHI.AccessibleName = "cGroupMHHI"
        Me.cGroupMHHI.BackColor = System.Drawing.SystemColors.Window
        Me.cGroupMHHI.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.cGroupMHHI.Caption = "Mounting Holes"
        Me.cGroupMHHI.CaptionBackColor = System.Drawing.Color.WhiteSmoke
        Me.cGroupMHHI.Controls.Add(Me.thruRdBtn)
        Me.cGroupMHHI.Controls.Add(Me.ThrdedRdBtn)
        Me.cGroupMHHI.Controls.Add(Me.NoneRdioBtn)
        Me.cGroupMHHI.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.cGroupMHHI.Enabled = False
        Me.cGroupMHHI.Expanded = True
        Me.cGroupMHHI.GroupBackColor = System.Drawing.SystemColors.Window
        Me.cGroupMHHI.HideIcon = False
        Me.cGroupMHHI.Location = New System.Drawing.Point(0, 525)
        Me.cGroupMHHI.Margin = New System.Windows.Forms.Padding(0)
        Me.cGroupMHHI.Name = "cGroupMHHI"
        Me.cGroupMHHI.Size = New System.Drawing.Size(359, 103)
        Me.cGroupMHHI.TabIndex = 2
        Me.cGroupMHHI.Visible = False
        '
        'thruRdBtn
        '
        Me.thruRdBtn.AccessibleName = "thruRdBtn"
        Me.thruRdBtn.AutoSize = True
        Me.thruRdBtn.Location = New System.Drawing.Point(15, 68)
        Me.thruRdBtn.Name = "thruRdBtn"
        Me.thruRdBtn.Size = New System.Drawing.Size(74, 18)
        Me.thruRdBtn.TabIndex = 5
        Me.thruRdBtn.Text = "Thru. Hole"
        Me.thruRdBtn.UseVisualStyleBackColor = True
        '
        'ThrdedRdBtn
        '
        Me.ThrdedRdBtn.AccessibleName = "ThrdedRdBtn"
        Me.ThrdedRdBtn.AutoSize = True
        Me.ThrdedRdBtn.Location = New System.Drawing.Point(15, 46)
        Me.ThrdedRdBtn.Name = "ThrdedRdBtn"
        Me.ThrdedRdBtn.Size = New System.Drawing.Size(116, 18)
        Me.ThrdedRdBtn.TabIndex = 4
        Me.ThrdedRdBtn.Text = "Threaded Bolt Hole"
        Me.ThrdedRdBtn.UseVisualStyleBackColor = True
        '
        'NoneRdioBtn
        '
        Me.NoneRdioBtn.AccessibleName = "NoneRdioBtn"
        Me.NoneRdioBtn.AutoSize = True
        Me.NoneRdioBtn.Checked = True
        Me.NoneRdioBtn.Location = New System.Drawing.Point(15, 23)
        Me.NoneRdioBtn.Name = "NoneRdioBtn"
        Me.NoneRdioBtn.Size = New System.Drawing.Size(50, 18)
        Me.NoneRdioBtn.TabIndex = 3
        Me.NoneRdioBtn.TabStop = True
        Me.NoneRdioBtn.Text = "None"
        Me.NoneRdioBtn.UseVisualStyleBackColor = True
        '
        'CavityBrowser
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoSize = True
        Me.Controls.Add(Me.SplitContainer1)
        Me.Controls.Add(Me.Panel1)
        Me.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ForeColor = System.Drawing.Color.Black
        Me.Name = "CavityBrowser"
        Me.Size = New System.Drawing.Size(359, 658)
        Me.SuggListMenu.ResumeLayout(False)
        Me.InsertCavityContextMenu.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel1.PerformLayout()
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer1.ResumeLayout(False)
        Me.cGroupCompPortHI.ResumeLayout(False)
        Me.cGroupCompPortHI.PerformLayout()
        Me.Panel2.ResumeLayout(False)
        Me.TabControlCavityNetHS.ResumeLayout(False)
        Me.GroupCavInfoHI.ResumeLayout(False)
        Me.TabControl3.ResumeLayout(False)
        Me.tabCavityInfo.ResumeLayout(False)
        CType(Me.DGVCavityInfo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabNetInfo.ResumeLayout(False)
        CType(Me.dataGridNetInfoHI, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabDocs.ResumeLayout(False)
        CType(Me.DGVCADFiles, System.ComponentModel.ISupportInitialize).EndInit()
        Me.CollBoxNetInfoHW.ResumeLayout(False)
        Me.CollBoxNetInfoHW.PerformLayout()
        Me.panelMenuControl2.ResumeLayout(False)
        Me.panelMenuControl2.PerformLayout()
        CType(Me.Picture2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cGroupManifoldHI.ResumeLayout(False)
        Me.cGroupManifoldHI.PerformLayout()
        Me.cGroupMHHI.ResumeLayout(False)
        Me.cGroupMHHI.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

End Class

Partial Class ListsCtl
    Inherits System.Windows.Forms.UserControl

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
        Dim TreeNode1 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Parts List")
        Dim TreeNode4 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Hose Assembly List")
        Dim TreeNode2 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Ports List")
        Dim TreeNode6 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Actuation Chart")
        Dim TreeNode7 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Net List")
        Dim TreeNode3 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Design Note")
        Dim TreeNode11 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Pipe & Tube")
        Dim TreeNode12 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Hose")
        Dim TreeNode10 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Connector List", New System.Windows.Forms.TreeNode() {TreeNode11, TreeNode12})
        Dim DataGridViewCellStyle17 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle18 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle19 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle20 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle21 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.PanelLeft = New System.Windows.Forms.Panel()
        Me.TreeViewListsNode = New System.Windows.Forms.TreeView()
        Me.PanelBottom = New System.Windows.Forms.Panel()
        Me.lblListFormatName = New System.Windows.Forms.Label()
        Me.lblFormattext = New System.Windows.Forms.Label()
        Me.TxtFormat = New System.Windows.Forms.TextBox()
        Me.ButtAddFormat = New System.Windows.Forms.Button()
        Me.ButtModifyFormat = New System.Windows.Forms.Button()
        Me.BtnDeleteFormat = New System.Windows.Forms.Button()
        Me.PortListGroup = New System.Windows.Forms.GroupBox()
        Me.GroupLine23 = New HyDrawControls.GroupLine()
        Me.Panel12 = New System.Windows.Forms.Panel()
        Me.Port_RbtnNoHeader = New System.Windows.Forms.RadioButton()
        Me.Port_RbtnHeaderDown = New System.Windows.Forms.RadioButton()
        Me.Port_RbtnHeaderUp = New System.Windows.Forms.RadioButton()
        Me.HeadingCtlPort = New CalvaTec.HeadingControl()
        Me.Panel8 = New System.Windows.Forms.Panel()
        Me.rBtnPortListAscending = New System.Windows.Forms.RadioButton()
        Me.rBtnPortListDescending = New System.Windows.Forms.RadioButton()
        Me.GroupLine1 = New HyDrawControls.GroupLine()
        Me.rBtnPortListPropertyUnit = New System.Windows.Forms.RadioButton()
        Me.rBtnPortListHeaderUnit = New System.Windows.Forms.RadioButton()
        Me.PortListChkUpperCase = New System.Windows.Forms.CheckBox()
        Me.GroupLine24 = New HyDrawControls.GroupLine()
        Me.PortListTextSize = New System.Windows.Forms.NumericUpDown()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.LblUnit4 = New System.Windows.Forms.Label()
        Me.GroupLine25 = New HyDrawControls.GroupLine()
        Me.PortListDataGridView = New System.Windows.Forms.DataGridView()
        Me.DataGridViewTextBoxColumn10 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn11 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn12 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn13 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Panel4 = New System.Windows.Forms.Panel()
        Me.PortListMoveUpBtn = New System.Windows.Forms.Button()
        Me.PortListMoveDownBtn = New System.Windows.Forms.Button()
        Me.PortListAddNewBtn = New System.Windows.Forms.Button()
        Me.PortListDeleteColumnBtn = New System.Windows.Forms.Button()
        Me.HoseConnectorListGroup = New System.Windows.Forms.GroupBox()
        Me.GrpLineHoseConnectorHeading = New HyDrawControls.GroupLine()
        Me.Panel14 = New System.Windows.Forms.Panel()
        Me.HoseConn_RbtnNoHeader = New System.Windows.Forms.RadioButton()
        Me.HoseConn_RbtnHeaderDown = New System.Windows.Forms.RadioButton()
        Me.HoseConn_RbtnHeaderUp = New System.Windows.Forms.RadioButton()
        Me.HeadingCtlHoseConnector = New CalvaTec.HeadingControl()
        Me.HoseConnectorPanel1 = New System.Windows.Forms.Panel()
        Me.rBtnHoseConnectorAscending = New System.Windows.Forms.RadioButton()
        Me.rbtnHoseConnectorDescending = New System.Windows.Forms.RadioButton()
        Me.GrpLineHoseConnectorDirection = New HyDrawControls.GroupLine()
        Me.rBtnHoseConnectorPropertyUnit = New System.Windows.Forms.RadioButton()
        Me.rBtnHoseConnectorHeaderUnit = New System.Windows.Forms.RadioButton()
        Me.HoseConnectorDataGridColumnView = New System.Windows.Forms.DataGridView()
        Me.DataGridViewTextBoxColumn25 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn26 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn27 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn28 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.HoseConnectorChkUpperCase = New System.Windows.Forms.CheckBox()
        Me.GrpLineHoseConnectorText = New HyDrawControls.GroupLine()
        Me.HoseConnectorTextSize = New System.Windows.Forms.NumericUpDown()
        Me.LblHoseConnectorSize = New System.Windows.Forms.Label()
        Me.LblHoseConnectorUnit = New System.Windows.Forms.Label()
        Me.GrpLineHoseConnectorUnits = New HyDrawControls.GroupLine()
        Me.HoseConnectorPanel = New System.Windows.Forms.Panel()
        Me.HoseConnectorMoveUpBtn = New System.Windows.Forms.Button()
        Me.HoseConnectorMoveDownBtn = New System.Windows.Forms.Button()
        Me.HoseConnectorAddNewBtn = New System.Windows.Forms.Button()
        Me.HoseConnectorDeleteColumnBtn = New System.Windows.Forms.Button()
        Me.Pipe_TubeListGroup = New System.Windows.Forms.GroupBox()
        Me.GrpLinePipe_TubeHeading = New HyDrawControls.GroupLine()
        Me.Panel13 = New System.Windows.Forms.Panel()
        Me.Pipe_RbtnNoHeader = New System.Windows.Forms.RadioButton()
        Me.Pipe_RbtnHeaderDown = New System.Windows.Forms.RadioButton()
        Me.Pipe_RbtnHeaderUp = New System.Windows.Forms.RadioButton()
        Me.Pipe_TubePanel1 = New System.Windows.Forms.Panel()
        Me.rBtnPipe_TubeAscending = New System.Windows.Forms.RadioButton()
        Me.rbtnPipe_TubeDescending = New System.Windows.Forms.RadioButton()
        Me.GrpLinePipe_TubeDirection = New HyDrawControls.GroupLine()
        Me.HeadingCtlPipe_Tube = New CalvaTec.HeadingControl()
        Me.rBtnPipe_TubePropertyUnit = New System.Windows.Forms.RadioButton()
        Me.rBtnPipe_TubeHeaderUnit = New System.Windows.Forms.RadioButton()
        Me.Pipe_TubeDataGridColumnView = New System.Windows.Forms.DataGridView()
        Me.DataGridViewTextBoxColumn3 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn7 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn8 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn9 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Pipe_TubeChkUpperCase = New System.Windows.Forms.CheckBox()
        Me.GrpLinePipe_TubeText = New HyDrawControls.GroupLine()
        Me.Pipe_TubeTextSize = New System.Windows.Forms.NumericUpDown()
        Me.LblPipe_TubeSize = New System.Windows.Forms.Label()
        Me.LblPipe_TubeUnit = New System.Windows.Forms.Label()
        Me.GrpLinePipe_TubeUnit = New HyDrawControls.GroupLine()
        Me.Pipe_TubePanel = New System.Windows.Forms.Panel()
        Me.Pipe_TubeMoveUpBtn = New System.Windows.Forms.Button()
        Me.Pipe_TubeMoveDownBtn = New System.Windows.Forms.Button()
        Me.Pipe_TubeAddNewBtn = New System.Windows.Forms.Button()
        Me.Pipe_TubeDeleteColumnBtn = New System.Windows.Forms.Button()
        Me.DesignListGroup = New System.Windows.Forms.GroupBox()
        Me.GroupLine37 = New HyDrawControls.GroupLine()
        Me.Panel18 = New System.Windows.Forms.Panel()
        Me.Design_RbtnNoHeader = New System.Windows.Forms.RadioButton()
        Me.Design_RbtnHeaderDown = New System.Windows.Forms.RadioButton()
        Me.Design_RbtnHeaderUp = New System.Windows.Forms.RadioButton()
        Me.HeadingCtlDesign = New CalvaTec.HeadingControl()
        Me.Panel10 = New System.Windows.Forms.Panel()
        Me.rBtnDesignNoteAscending = New System.Windows.Forms.RadioButton()
        Me.rBtnDesignNoteDescending = New System.Windows.Forms.RadioButton()
        Me.GroupLine36 = New HyDrawControls.GroupLine()
        Me.DesignNoteChkUpperCase = New System.Windows.Forms.CheckBox()
        Me.GroupLine38 = New HyDrawControls.GroupLine()
        Me.DesignNoteTextSize = New System.Windows.Forms.NumericUpDown()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.LblUnit2 = New System.Windows.Forms.Label()
        Me.DesignListDataGridView = New System.Windows.Forms.DataGridView()
        Me.DataGridViewTextBoxColumn21 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn22 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn23 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn24 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Panel7 = New System.Windows.Forms.Panel()
        Me.DesignNoteMoveUpBtn = New System.Windows.Forms.Button()
        Me.DesignNoteMoveDownBtn = New System.Windows.Forms.Button()
        Me.HoseAssemblyListGroup = New System.Windows.Forms.GroupBox()
        Me.GroupLine28 = New HyDrawControls.GroupLine()
        Me.Panel15 = New System.Windows.Forms.Panel()
        Me.HoseAssembly_RbtnNoHeader = New System.Windows.Forms.RadioButton()
        Me.HoseAssembly_RbtnHeaderDown = New System.Windows.Forms.RadioButton()
        Me.HoseAssembly_RbtnHeaderUp = New System.Windows.Forms.RadioButton()
        Me.HeadingCtlHose = New CalvaTec.HeadingControl()
        Me.Panel9 = New System.Windows.Forms.Panel()
        Me.rBtnHoseAssemblyListAscending = New System.Windows.Forms.RadioButton()
        Me.rBtnHoseAssemblyListDescending = New System.Windows.Forms.RadioButton()
        Me.GroupLine4 = New HyDrawControls.GroupLine()
        Me.rBtnHoseAssemblyListPropertyUnit = New System.Windows.Forms.RadioButton()
        Me.rBtnHoseAssemblyListHeaderUnit = New System.Windows.Forms.RadioButton()
        Me.HoseAssemblyListChkUpperCase = New System.Windows.Forms.CheckBox()
        Me.GroupLine29 = New HyDrawControls.GroupLine()
        Me.HoseAssemblyListTextSize = New System.Windows.Forms.NumericUpDown()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.LblUnit3 = New System.Windows.Forms.Label()
        Me.GroupLine30 = New HyDrawControls.GroupLine()
        Me.HoseAssemblyListDataGridView = New System.Windows.Forms.DataGridView()
        Me.DataGridViewTextBoxColumn14 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn15 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn16 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn17 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Panel5 = New System.Windows.Forms.Panel()
        Me.HoseAssemblyListMoveUpBtn = New System.Windows.Forms.Button()
        Me.HoseAssemblyListMoveDownBtn = New System.Windows.Forms.Button()
        Me.HoseAssemblyListAddNewBtn = New System.Windows.Forms.Button()
        Me.HoseAssemblyListDeleteColumnBtn = New System.Windows.Forms.Button()
        Me.ActuationListGroup = New System.Windows.Forms.GroupBox()
        Me.GroupLine5 = New HyDrawControls.GroupLine()
        Me.Panel17 = New System.Windows.Forms.Panel()
        Me.Actuation_RbtnNoHeader = New System.Windows.Forms.RadioButton()
        Me.Actuation_RbtnHeaderDown = New System.Windows.Forms.RadioButton()
        Me.Actuation_RbtnHeaderUp = New System.Windows.Forms.RadioButton()
        Me.HeadingCtlActuation = New CalvaTec.HeadingControl()
        Me.ActuationDataGridView = New System.Windows.Forms.DataGridView()
        Me.DataGridViewTextBoxColumn1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn4 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn5 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.rBtnActuationListAscending = New System.Windows.Forms.RadioButton()
        Me.rBtnActuationListDescending = New System.Windows.Forms.RadioButton()
        Me.GroupLine3 = New HyDrawControls.GroupLine()
        Me.ActuationListChkUpperCase = New System.Windows.Forms.CheckBox()
        Me.GroupLine6 = New HyDrawControls.GroupLine()
        Me.ActuationListTextSize = New System.Windows.Forms.NumericUpDown()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.LblUnit5 = New System.Windows.Forms.Label()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.ActuationListMoveUpBtn = New System.Windows.Forms.Button()
        Me.ActuationListMoveDownBtn = New System.Windows.Forms.Button()
        Me.PartListGroup = New System.Windows.Forms.GroupBox()
        Me.GroupLine16 = New HyDrawControls.GroupLine()
        Me.Panel11 = New System.Windows.Forms.Panel()
        Me.Part_RbtnNoHeader = New System.Windows.Forms.RadioButton()
        Me.Part_RbtnHeaderDown = New System.Windows.Forms.RadioButton()
        Me.Part_RbtnHeaderUp = New System.Windows.Forms.RadioButton()
        Me.BtnDeletePath = New System.Windows.Forms.Button()
        Me.HeadingCtlPart = New CalvaTec.HeadingControl()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.rBtnPartListAscending = New System.Windows.Forms.RadioButton()
        Me.rbtnPartListDescending = New System.Windows.Forms.RadioButton()
        Me.GroupLine18 = New HyDrawControls.GroupLine()
        Me.rBtnPartListPropertyUnit = New System.Windows.Forms.RadioButton()
        Me.rBtnPartListHeaderUnit = New System.Windows.Forms.RadioButton()
        Me.PartListDataGridColumnView = New System.Windows.Forms.DataGridView()
        Me.PropertyName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DisplayName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Alignment = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.oWidth = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.PartListChkUpperCase = New System.Windows.Forms.CheckBox()
        Me.GroupLine15 = New HyDrawControls.GroupLine()
        Me.PartListTextSize = New System.Windows.Forms.NumericUpDown()
        Me.LblMiscListItems = New System.Windows.Forms.Label()
        Me.LblUnit1 = New System.Windows.Forms.Label()
        Me.GroupLine13 = New HyDrawControls.GroupLine()
        Me.PartListStartColTxt = New System.Windows.Forms.TextBox()
        Me.PartListStartRowTxt = New System.Windows.Forms.TextBox()
        Me.PartListExcelPathTxt = New System.Windows.Forms.TextBox()
        Me.GroupLine11 = New HyDrawControls.GroupLine()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.PartListBrowseBtn = New System.Windows.Forms.Button()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.PartListMoveUpBtn = New System.Windows.Forms.Button()
        Me.PartListMoveDownBtn = New System.Windows.Forms.Button()
        Me.PartListAddNewBtn = New System.Windows.Forms.Button()
        Me.PartListDeleteColumnBtn = New System.Windows.Forms.Button()
        Me.NetListGroup = New System.Windows.Forms.GroupBox()
        Me.GroupLine33 = New HyDrawControls.GroupLine()
        Me.Panel16 = New System.Windows.Forms.Panel()
        Me.Net_RbtnNoHeader = New System.Windows.Forms.RadioButton()
        Me.Net_RbtnHeaderDown = New System.Windows.Forms.RadioButton()
        Me.Net_RbtnHeaderUp = New System.Windows.Forms.RadioButton()
        Me.HeadingCtlNet = New CalvaTec.HeadingControl()
        Me.rBtnNetListAscending = New System.Windows.Forms.RadioButton()
        Me.rBtnNetListDescending = New System.Windows.Forms.RadioButton()
        Me.GroupLine32 = New HyDrawControls.GroupLine()
        Me.NetListChkUpperCase = New System.Windows.Forms.CheckBox()
        Me.GroupLine34 = New HyDrawControls.GroupLine()
        Me.NetListTextSize = New System.Windows.Forms.NumericUpDown()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.LblUnit6 = New System.Windows.Forms.Label()
        Me.NetListDataGridView = New System.Windows.Forms.DataGridView()
        Me.DataGridViewTextBoxColumn6 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn18 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn19 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn20 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Panel6 = New System.Windows.Forms.Panel()
        Me.NetListMoveUpBtn = New System.Windows.Forms.Button()
        Me.NetListMoveDownBtn = New System.Windows.Forms.Button()
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.ToolTipSettings = New System.Windows.Forms.ToolTip(Me.components)
        Me.ContextMenuFolder = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.tsmAddNewFolder = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmRenameFolder = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmDeleteFolder = New System.Windows.Forms.ToolStripMenuItem()
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        Me.PanelLeft.SuspendLayout()
        Me.PanelBottom.SuspendLayout()
        Me.PortListGroup.SuspendLayout()
        Me.Panel12.SuspendLayout()
        Me.Panel8.SuspendLayout()
        CType(Me.PortListTextSize, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PortListDataGridView, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel4.SuspendLayout()
        Me.HoseConnectorListGroup.SuspendLayout()
        Me.Panel14.SuspendLayout()
        Me.HoseConnectorPanel1.SuspendLayout()
        CType(Me.HoseConnectorDataGridColumnView, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.HoseConnectorTextSize, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.HoseConnectorPanel.SuspendLayout()
        Me.Pipe_TubeListGroup.SuspendLayout()
        Me.Panel13.SuspendLayout()
        Me.Pipe_TubePanel1.SuspendLayout()
        CType(Me.Pipe_TubeDataGridColumnView, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Pipe_TubeTextSize, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Pipe_TubePanel.SuspendLayout()
        Me.DesignListGroup.SuspendLayout()
        Me.Panel18.SuspendLayout()
        Me.Panel10.SuspendLayout()
        CType(Me.DesignNoteTextSize, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DesignListDataGridView, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel7.SuspendLayout()
        Me.HoseAssemblyListGroup.SuspendLayout()
        Me.Panel15.SuspendLayout()
        Me.Panel9.SuspendLayout()
        CType(Me.HoseAssemblyListTextSize, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.HoseAssemblyListDataGridView, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel5.SuspendLayout()
        Me.ActuationListGroup.SuspendLayout()
        Me.Panel17.SuspendLayout()
        CType(Me.ActuationDataGridView, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ActuationListTextSize, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel2.SuspendLayout()
        Me.PartListGroup.SuspendLayout()
        Me.Panel11.SuspendLayout()
        Me.Panel1.SuspendLayout()
        CType(Me.PartListDataGridColumnView, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PartListTextSize, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel3.SuspendLayout()
        Me.NetListGroup.SuspendLayout()
        Me.Panel16.SuspendLayout()
        CType(Me.NetListTextSize, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NetListDataGridView, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel6.SuspendLayout()
        Me.ContextMenuFolder.SuspendLayout()
        Me.SuspendLayout()
        '
        'SplitContainer1
        '
        Me.SplitContainer1.AccessibleName = "SplitContainer1"
        Me.SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer1.IsSplitterFixed = True
        Me.SplitContainer1.Location = New System.Drawing.Point(6, 0)
        Me.SplitContainer1.Margin = New System.Windows.Forms.Padding(0)
        Me.SplitContainer1.Name = "SplitContainer1"
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.PanelLeft)
        Me.SplitContainer1.Panel1MinSize = 156
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.Controls.Add(Me.PortListGroup)
        Me.SplitContainer1.Panel2.Controls.Add(Me.HoseConnectorListGroup)
        Me.SplitContainer1.Panel2.Controls.Add(Me.Pipe_TubeListGroup)
        Me.SplitContainer1.Panel2.Controls.Add(Me.DesignListGroup)
        Me.SplitContainer1.Panel2.Controls.Add(Me.HoseAssemblyListGroup)
        Me.SplitContainer1.Panel2.Controls.Add(Me.ActuationListGroup)
        Me.SplitContainer1.Panel2.Controls.Add(Me.PartListGroup)
        Me.SplitContainer1.Panel2.Controls.Add(Me.NetListGroup)
        Me.SplitContainer1.Panel2.Padding = New System.Windows.Forms.Padding(3, 3, 6, 0)
        Me.SplitContainer1.Size = New System.Drawing.Size(1292, 921)
        Me.SplitContainer1.SplitterDistance = 161
        Me.SplitContainer1.TabIndex = 152
        '
        'PanelLeft
        '
        Me.PanelLeft.AccessibleName = "PanelLeft"
        Me.PanelLeft.Controls.Add(Me.TreeViewListsNode)
        Me.PanelLeft.Controls.Add(Me.PanelBottom)
        Me.PanelLeft.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelLeft.Location = New System.Drawing.Point(0, 0)
        Me.PanelLeft.Margin = New System.Windows.Forms.Padding(0)
        Me.PanelLeft.Name = "PanelLeft"
        Me.PanelLeft.Size = New System.Drawing.Size(161, 921)
        Me.PanelLeft.TabIndex = 141
        '
        'TreeViewListsNode
        '
        Me.TreeViewListsNode.AccessibleName = "TreeViewListsNode"
        Me.TreeViewListsNode.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TreeViewListsNode.CheckBoxes = True
        Me.TreeViewListsNode.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TreeViewListsNode.DrawMode = System.Windows.Forms.TreeViewDrawMode.OwnerDrawAll
        Me.TreeViewListsNode.FullRowSelect = True
        Me.TreeViewListsNode.HideSelection = False
        Me.TreeViewListsNode.Location = New System.Drawing.Point(0, 0)
        Me.TreeViewListsNode.Margin = New System.Windows.Forms.Padding(0)
        Me.TreeViewListsNode.Name = "TreeViewListsNode"
        TreeNode1.Checked = True
        TreeNode1.ForeColor = System.Drawing.Color.Black
        TreeNode1.Name = "PartsList"
        TreeNode1.NodeFont = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        TreeNode1.Text = "Parts List"
        TreeNode4.Name = "HoseAssemblyList"
        TreeNode4.Text = "Hose Assembly List"
        TreeNode2.Name = "PortsList"
        TreeNode2.Text = "Ports List"
        TreeNode6.Name = "ActuationList"
        TreeNode6.Text = "Actuation Chart"
        TreeNode7.Name = "NetsList"
        TreeNode7.Text = "Net List"
        TreeNode3.Name = "DesignNote"
        TreeNode3.Text = "Design Note"
        TreeNode11.Checked = True
        TreeNode11.Name = "PipeAndTubeList"
        TreeNode11.Text = "Pipe & Tube"
        TreeNode12.Checked = True
        TreeNode12.Name = "HoseConnectorList"
        TreeNode12.Text = "Hose"
        TreeNode10.Checked = True
        TreeNode10.Name = "ConnectorList"
        TreeNode10.Text = "Connector List"
        Me.TreeViewListsNode.Nodes.AddRange(New System.Windows.Forms.TreeNode() {TreeNode1, TreeNode4, TreeNode2, TreeNode6, TreeNode7, TreeNode3, TreeNode10})
        Me.TreeViewListsNode.Size = New System.Drawing.Size(161, 834)
        Me.TreeViewListsNode.TabIndex = 0
        '
        'PanelBottom
        '
        Me.PanelBottom.AccessibleName = "PanelBottom"
        Me.PanelBottom.Controls.Add(Me.lblListFormatName)
        Me.PanelBottom.Controls.Add(Me.lblFormattext)
        Me.PanelBottom.Controls.Add(Me.TxtFormat)
        Me.PanelBottom.Controls.Add(Me.ButtAddFormat)
        Me.PanelBottom.Controls.Add(Me.ButtModifyFormat)
        Me.PanelBottom.Controls.Add(Me.BtnDeleteFormat)
        Me.PanelBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PanelBottom.Location = New System.Drawing.Point(0, 834)
        Me.PanelBottom.Margin = New System.Windows.Forms.Padding(0)
        Me.PanelBottom.Name = "PanelBottom"
        Me.PanelBottom.Size = New System.Drawing.Size(161, 87)
        Me.PanelBottom.TabIndex = 1
        '
        'lblListFormatName
        '
        Me.lblListFormatName.AutoSize = True
        Me.lblListFormatName.Location = New System.Drawing.Point(-3, 8)
        Me.lblListFormatName.Name = "lblListFormatName"
        Me.lblListFormatName.Size = New System.Drawing.Size(70, 13)
        Me.lblListFormatName.TabIndex = 9
        Me.lblListFormatName.Text = "Format Name"
        '
        'lblFormattext
        '
        Me.lblFormattext.AccessibleName = "lblFormattext"
        Me.lblFormattext.AutoSize = True
        Me.lblFormattext.Location = New System.Drawing.Point(2, 42)
        Me.lblFormattext.Name = "lblFormattext"
        Me.lblFormattext.Size = New System.Drawing.Size(0, 13)
        Me.lblFormattext.TabIndex = 8
        Me.lblFormattext.Visible = False
        '
        'TxtFormat
        '
        Me.TxtFormat.AccessibleName = "TxtFormat"
        Me.TxtFormat.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TxtFormat.Enabled = False
        Me.TxtFormat.Location = New System.Drawing.Point(0, 26)
        Me.TxtFormat.Name = "TxtFormat"
        Me.TxtFormat.Size = New System.Drawing.Size(161, 20)
        Me.TxtFormat.TabIndex = 4
        '
        'ButtAddFormat
        '
        Me.ButtAddFormat.AccessibleName = "ButtAddFormat"
        Me.ButtAddFormat.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtAddFormat.Enabled = False
        Me.ButtAddFormat.Image = My.Resources.Resources.New_copy
        Me.ButtAddFormat.Location = New System.Drawing.Point(137, 52)
        Me.ButtAddFormat.Margin = New System.Windows.Forms.Padding(0)
        Me.ButtAddFormat.Name = "ButtAddFormat"
        Me.ButtAddFormat.Size = New System.Drawing.Size(25, 25)
        Me.ButtAddFormat.TabIndex = 7
        Me.ButtAddFormat.UseVisualStyleBackColor = True
        '
        'ButtModifyFormat
        '
        Me.ButtModifyFormat.AccessibleName = "ButtModifyFormat"
        Me.ButtModifyFormat.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtModifyFormat.Image = My.Resources.Resources.Update_copy
        Me.ButtModifyFormat.Location = New System.Drawing.Point(107, 52)
        Me.ButtModifyFormat.Margin = New System.Windows.Forms.Padding(0)
        Me.ButtModifyFormat.Name = "ButtModifyFormat"
        Me.ButtModifyFormat.Size = New System.Drawing.Size(25, 25)
        Me.ButtModifyFormat.TabIndex = 6
        Me.ButtModifyFormat.UseVisualStyleBackColor = True
        '
        'BtnDeleteFormat
        '
        Me.BtnDeleteFormat.AccessibleName = "BtnDeleteFormat"
        Me.BtnDeleteFormat.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BtnDeleteFormat.Enabled = False
        Me.BtnDeleteFormat.Image = My.Resources.Resources.DeleteSmall
        Me.BtnDeleteFormat.Location = New System.Drawing.Point(77, 52)
        Me.BtnDeleteFormat.Margin = New System.Windows.Forms.Padding(0)
        Me.BtnDeleteFormat.Name = "BtnDeleteFormat"
        Me.BtnDeleteFormat.Size = New System.Drawing.Size(25, 25)
        Me.BtnDeleteFormat.TabIndex = 5
        Me.BtnDeleteFormat.UseVisualStyleBackColor = True
        '
        'PortListGroup
        '
        Me.PortListGroup.AccessibleName = "PortListGroup"
        Me.PortListGroup.Controls.Add(Me.GroupLine23)
        Me.PortListGroup.Controls.Add(Me.Panel12)
        Me.PortListGroup.Controls.Add(Me.HeadingCtlPort)
        Me.PortListGroup.Controls.Add(Me.Panel8)
        Me.PortListGroup.Controls.Add(Me.rBtnPortListPropertyUnit)
        Me.PortListGroup.Controls.Add(Me.rBtnPortListHeaderUnit)
        Me.PortListGroup.Controls.Add(Me.PortListChkUpperCase)
        Me.PortListGroup.Controls.Add(Me.GroupLine24)
        Me.PortListGroup.Controls.Add(Me.PortListTextSize)
        Me.PortListGroup.Controls.Add(Me.Label11)
        Me.PortListGroup.Controls.Add(Me.LblUnit4)
        Me.PortListGroup.Controls.Add(Me.GroupLine25)
        Me.PortListGroup.Controls.Add(Me.PortListDataGridView)
        Me.PortListGroup.Controls.Add(Me.Panel4)
        Me.PortListGroup.Location = New System.Drawing.Point(589, 284)
        Me.PortListGroup.Margin = New System.Windows.Forms.Padding(0)
        Me.PortListGroup.Name = "PortListGroup"
        Me.PortListGroup.Padding = New System.Windows.Forms.Padding(0)
        Me.PortListGroup.Size = New System.Drawing.Size(470, 440)
        Me.PortListGroup.TabIndex = 153
        Me.PortListGroup.TabStop = False
        Me.PortListGroup.Text = "Ports List"
        Me.PortListGroup.Visible = False
        '
        'GroupLine23
        '
        Me.GroupLine23.AccessibleName = "GroupLine23"
        Me.GroupLine23.Caption = "Heading"
        Me.GroupLine23.LineColor = System.Drawing.Color.DarkGray
        Me.GroupLine23.Location = New System.Drawing.Point(253, 222)
        Me.GroupLine23.Margin = New System.Windows.Forms.Padding(0)
        Me.GroupLine23.Name = "GroupLine23"
        Me.GroupLine23.Size = New System.Drawing.Size(202, 19)
        Me.GroupLine23.TabIndex = 129
        Me.GroupLine23.TabStop = False
        Me.GroupLine23.TextColor = System.Drawing.SystemColors.ActiveCaptionText
        '
        'Panel12
        '
        Me.Panel12.AccessibleName = "Panel2"
        Me.Panel12.Controls.Add(Me.Port_RbtnNoHeader)
        Me.Panel12.Controls.Add(Me.Port_RbtnHeaderDown)
        Me.Panel12.Controls.Add(Me.Port_RbtnHeaderUp)
        Me.Panel12.Location = New System.Drawing.Point(250, 237)
        Me.Panel12.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel12.Name = "Panel12"
        Me.Panel12.Size = New System.Drawing.Size(160, 60)
        Me.Panel12.TabIndex = 152
        '
        'Port_RbtnNoHeader
        '
        Me.Port_RbtnNoHeader.AccessibleName = "Port_RbtnNoHeader"
        Me.Port_RbtnNoHeader.Appearance = System.Windows.Forms.Appearance.Button
        Me.Port_RbtnNoHeader.BackgroundImage = My.Resources.Resources.NoHeader
        Me.Port_RbtnNoHeader.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.Port_RbtnNoHeader.FlatAppearance.BorderSize = 0
        Me.Port_RbtnNoHeader.Location = New System.Drawing.Point(79, 4)
        Me.Port_RbtnNoHeader.Margin = New System.Windows.Forms.Padding(0)
        Me.Port_RbtnNoHeader.Name = "Port_RbtnNoHeader"
        Me.Port_RbtnNoHeader.Size = New System.Drawing.Size(32, 32)
        Me.Port_RbtnNoHeader.TabIndex = 5
        Me.Port_RbtnNoHeader.TabStop = True
        Me.Port_RbtnNoHeader.UseVisualStyleBackColor = True
        '
        'Port_RbtnHeaderDown
        '
        Me.Port_RbtnHeaderDown.AccessibleName = "Port_RbtnHeaderDown"
        Me.Port_RbtnHeaderDown.Appearance = System.Windows.Forms.Appearance.Button
        Me.Port_RbtnHeaderDown.BackgroundImage = My.Resources.Resources.HeaderDown
        Me.Port_RbtnHeaderDown.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.Port_RbtnHeaderDown.FlatAppearance.BorderSize = 0
        Me.Port_RbtnHeaderDown.Location = New System.Drawing.Point(42, 4)
        Me.Port_RbtnHeaderDown.Margin = New System.Windows.Forms.Padding(0)
        Me.Port_RbtnHeaderDown.Name = "Port_RbtnHeaderDown"
        Me.Port_RbtnHeaderDown.Size = New System.Drawing.Size(32, 32)
        Me.Port_RbtnHeaderDown.TabIndex = 4
        Me.Port_RbtnHeaderDown.TabStop = True
        Me.Port_RbtnHeaderDown.UseVisualStyleBackColor = True
        '
        'Port_RbtnHeaderUp
        '
        Me.Port_RbtnHeaderUp.AccessibleName = "Port_RbtnHeaderUp"
        Me.Port_RbtnHeaderUp.Appearance = System.Windows.Forms.Appearance.Button
        Me.Port_RbtnHeaderUp.BackgroundImage = My.Resources.Resources.HeaderUp
        Me.Port_RbtnHeaderUp.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.Port_RbtnHeaderUp.FlatAppearance.BorderSize = 0
        Me.Port_RbtnHeaderUp.Location = New System.Drawing.Point(5, 4)
        Me.Port_RbtnHeaderUp.Margin = New System.Windows.Forms.Padding(0)
        Me.Port_RbtnHeaderUp.Name = "Port_RbtnHeaderUp"
        Me.Port_RbtnHeaderUp.Size = New System.Drawing.Size(32, 32)
        Me.Port_RbtnHeaderUp.TabIndex = 3
        Me.Port_RbtnHeaderUp.TabStop = True
        Me.Port_RbtnHeaderUp.UseVisualStyleBackColor = True
        '
        'HeadingCtlPort
        '
        Me.HeadingCtlPort.AccessibleName = "HeadingCtlPort"
        Me.HeadingCtlPort.AutoSize = True
        Me.HeadingCtlPort.BackColor = System.Drawing.Color.Transparent
        Me.HeadingCtlPort.Location = New System.Drawing.Point(185, 254)
        Me.HeadingCtlPort.Margin = New System.Windows.Forms.Padding(4)
        Me.HeadingCtlPort.MaximumSize = New System.Drawing.Size(54, 183)
        Me.HeadingCtlPort.MinimumSize = New System.Drawing.Size(54, 48)
        Me.HeadingCtlPort.Name = "HeadingCtlPort"
        Me.HeadingCtlPort.Size = New System.Drawing.Size(54, 48)
        Me.HeadingCtlPort.TabIndex = 151
        Me.HeadingCtlPort.Visible = False
        '
        'Panel8
        '
        Me.Panel8.AccessibleName = "Panel8"
        Me.Panel8.Controls.Add(Me.rBtnPortListAscending)
        Me.Panel8.Controls.Add(Me.rBtnPortListDescending)
        Me.Panel8.Controls.Add(Me.GroupLine1)
        Me.Panel8.Location = New System.Drawing.Point(249, 306)
        Me.Panel8.Name = "Panel8"
        Me.Panel8.Size = New System.Drawing.Size(209, 71)
        Me.Panel8.TabIndex = 144
        '
        'rBtnPortListAscending
        '
        Me.rBtnPortListAscending.AccessibleName = "rBtnPortListAscending"
        Me.rBtnPortListAscending.Appearance = System.Windows.Forms.Appearance.Button
        Me.rBtnPortListAscending.Image = My.Resources.Resources.Direction1
        Me.rBtnPortListAscending.Location = New System.Drawing.Point(6, 24)
        Me.rBtnPortListAscending.Name = "rBtnPortListAscending"
        Me.rBtnPortListAscending.Size = New System.Drawing.Size(32, 32)
        Me.rBtnPortListAscending.TabIndex = 147
        Me.rBtnPortListAscending.UseVisualStyleBackColor = True
        '
        'rBtnPortListDescending
        '
        Me.rBtnPortListDescending.AccessibleName = "rBtnPortListDescending"
        Me.rBtnPortListDescending.Appearance = System.Windows.Forms.Appearance.Button
        Me.rBtnPortListDescending.Image = My.Resources.Resources.Direction2
        Me.rBtnPortListDescending.Location = New System.Drawing.Point(43, 24)
        Me.rBtnPortListDescending.Name = "rBtnPortListDescending"
        Me.rBtnPortListDescending.Size = New System.Drawing.Size(32, 32)
        Me.rBtnPortListDescending.TabIndex = 146
        Me.rBtnPortListDescending.UseVisualStyleBackColor = True
        '
        'GroupLine1
        '
        Me.GroupLine1.AccessibleName = "GroupLine1"
        Me.GroupLine1.Caption = "Direction"
        Me.GroupLine1.LineColor = System.Drawing.Color.DarkGray
        Me.GroupLine1.Location = New System.Drawing.Point(4, 3)
        Me.GroupLine1.Margin = New System.Windows.Forms.Padding(0)
        Me.GroupLine1.Name = "GroupLine1"
        Me.GroupLine1.Size = New System.Drawing.Size(202, 19)
        Me.GroupLine1.TabIndex = 143
        Me.GroupLine1.TabStop = False
        Me.GroupLine1.TextColor = System.Drawing.SystemColors.ActiveCaptionText
        '
        'rBtnPortListPropertyUnit
        '
        Me.rBtnPortListPropertyUnit.AccessibleName = "rBtnPortListPropertyUnit"
        Me.rBtnPortListPropertyUnit.AutoSize = True
        Me.rBtnPortListPropertyUnit.Location = New System.Drawing.Point(10, 259)
        Me.rBtnPortListPropertyUnit.Name = "rBtnPortListPropertyUnit"
        Me.rBtnPortListPropertyUnit.Size = New System.Drawing.Size(151, 17)
        Me.rBtnPortListPropertyUnit.TabIndex = 143
        Me.rBtnPortListPropertyUnit.Text = "Display with property value"
        Me.rBtnPortListPropertyUnit.UseVisualStyleBackColor = True
        '
        'rBtnPortListHeaderUnit
        '
        Me.rBtnPortListHeaderUnit.AccessibleName = "rBtnPortListHeaderUnit"
        Me.rBtnPortListHeaderUnit.AutoSize = True
        Me.rBtnPortListHeaderUnit.Location = New System.Drawing.Point(10, 239)
        Me.rBtnPortListHeaderUnit.Name = "rBtnPortListHeaderUnit"
        Me.rBtnPortListHeaderUnit.Size = New System.Drawing.Size(154, 17)
        Me.rBtnPortListHeaderUnit.TabIndex = 142
        Me.rBtnPortListHeaderUnit.Text = "Display with column header"
        Me.rBtnPortListHeaderUnit.UseVisualStyleBackColor = True
        '
        'PortListChkUpperCase
        '
        Me.PortListChkUpperCase.AccessibleName = "PortListChkUpperCase"
        Me.PortListChkUpperCase.AutoSize = True
        Me.PortListChkUpperCase.Location = New System.Drawing.Point(10, 329)
        Me.PortListChkUpperCase.Name = "PortListChkUpperCase"
        Me.PortListChkUpperCase.Size = New System.Drawing.Size(130, 17)
        Me.PortListChkUpperCase.TabIndex = 128
        Me.PortListChkUpperCase.Text = "Display in Upper Case"
        Me.PortListChkUpperCase.UseVisualStyleBackColor = True
        '
        'GroupLine24
        '
        Me.GroupLine24.AccessibleName = "GroupLine24"
        Me.GroupLine24.Caption = "Text"
        Me.GroupLine24.LineColor = System.Drawing.Color.DarkGray
        Me.GroupLine24.Location = New System.Drawing.Point(8, 309)
        Me.GroupLine24.Margin = New System.Windows.Forms.Padding(0)
        Me.GroupLine24.Name = "GroupLine24"
        Me.GroupLine24.Size = New System.Drawing.Size(211, 19)
        Me.GroupLine24.TabIndex = 127
        Me.GroupLine24.TabStop = False
        Me.GroupLine24.TextColor = System.Drawing.SystemColors.ActiveCaptionText
        '
        'PortListTextSize
        '
        Me.PortListTextSize.AccessibleName = "PortListTextSize"
        Me.PortListTextSize.DecimalPlaces = 2
        Me.PortListTextSize.Increment = New Decimal(New Integer() {1, 0, 0, 131072})
        Me.PortListTextSize.InterceptArrowKeys = False
        Me.PortListTextSize.Location = New System.Drawing.Point(70, 354)
        Me.PortListTextSize.Maximum = New Decimal(New Integer() {10, 0, 0, 0})
        Me.PortListTextSize.Minimum = New Decimal(New Integer() {1, 0, 0, 131072})
        Me.PortListTextSize.Name = "PortListTextSize"
        Me.PortListTextSize.Size = New System.Drawing.Size(64, 20)
        Me.PortListTextSize.TabIndex = 124
        Me.PortListTextSize.Value = New Decimal(New Integer() {13, 0, 0, 131072})
        '
        'Label11
        '
        Me.Label11.AccessibleName = "Label11"
        Me.Label11.AutoSize = True
        Me.Label11.BackColor = System.Drawing.Color.Transparent
        Me.Label11.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label11.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label11.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label11.Location = New System.Drawing.Point(7, 357)
        Me.Label11.Name = "Label11"
        Me.Label11.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label11.Size = New System.Drawing.Size(27, 13)
        Me.Label11.TabIndex = 125
        Me.Label11.Text = "Size"
        Me.Label11.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LblUnit4
        '
        Me.LblUnit4.AccessibleName = "LblUnit4"
        Me.LblUnit4.AutoSize = True
        Me.LblUnit4.BackColor = System.Drawing.Color.Transparent
        Me.LblUnit4.Cursor = System.Windows.Forms.Cursors.Default
        Me.LblUnit4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblUnit4.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LblUnit4.Location = New System.Drawing.Point(136, 357)
        Me.LblUnit4.Name = "LblUnit4"
        Me.LblUnit4.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LblUnit4.Size = New System.Drawing.Size(27, 13)
        Me.LblUnit4.TabIndex = 126
        Me.LblUnit4.Text = "inch"
        '
        'GroupLine25
        '
        Me.GroupLine25.AccessibleName = "GroupLine25"
        Me.GroupLine25.Caption = "Unit"
        Me.GroupLine25.LineColor = System.Drawing.Color.DarkGray
        Me.GroupLine25.Location = New System.Drawing.Point(7, 222)
        Me.GroupLine25.Margin = New System.Windows.Forms.Padding(0)
        Me.GroupLine25.Name = "GroupLine25"
        Me.GroupLine25.Size = New System.Drawing.Size(212, 19)
        Me.GroupLine25.TabIndex = 45
        Me.GroupLine25.TabStop = False
        Me.GroupLine25.TextColor = System.Drawing.SystemColors.ActiveCaptionText
        '
        'PortListDataGridView
        '
        Me.PortListDataGridView.AccessibleName = "PortListDataGridView"
        Me.PortListDataGridView.AllowUserToAddRows = False
        Me.PortListDataGridView.AllowUserToDeleteRows = False
        Me.PortListDataGridView.AllowUserToResizeRows = False
        DataGridViewCellStyle17.BackColor = System.Drawing.Color.WhiteSmoke
        Me.PortListDataGridView.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle17
        Me.PortListDataGridView.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.PortListDataGridView.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.AllCells
        Me.PortListDataGridView.BackgroundColor = System.Drawing.Color.White
        DataGridViewCellStyle18.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle18.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle18.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle18.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle18.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle18.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle18.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.PortListDataGridView.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle18
        Me.PortListDataGridView.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.PortListDataGridView.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.DataGridViewTextBoxColumn10, Me.DataGridViewTextBoxColumn11, Me.DataGridViewTextBoxColumn12, Me.DataGridViewTextBoxColumn13})
        Me.PortListDataGridView.Cursor = System.Windows.Forms.Cursors.Default
        DataGridViewCellStyle19.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle19.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle19.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle19.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle19.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle19.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle19.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.PortListDataGridView.DefaultCellStyle = DataGridViewCellStyle19
        Me.PortListDataGridView.Location = New System.Drawing.Point(10, 19)
        Me.PortListDataGridView.Name = "PortListDataGridView"
        DataGridViewCellStyle20.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle20.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle20.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle20.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle20.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle20.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle20.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.PortListDataGridView.RowHeadersDefaultCellStyle = DataGridViewCellStyle20
        Me.PortListDataGridView.RowHeadersVisible = False
        Me.PortListDataGridView.RowHeadersWidth = 20
        Me.PortListDataGridView.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.PortListDataGridView.Size = New System.Drawing.Size(415, 178)
        Me.PortListDataGridView.TabIndex = 25
        Me.PortListDataGridView.TabStop = False
        '
        'DataGridViewTextBoxColumn10
        '
        DataGridViewCellStyle21.BackColor = System.Drawing.SystemColors.ControlLight
        Me.DataGridViewTextBoxColumn10.DefaultCellStyle = DataGridViewCellStyle21
        Me.DataGridViewTextBoxColumn10.FillWeight = 99.49239!
        Me.DataGridViewTextBoxColumn10.HeaderText = "Property Name"
        Me.DataGridViewTextBoxColumn10.MinimumWidth = 85
        Me.DataGridViewTextBoxColumn10.Name = "DataGridViewTextBoxColumn10"
        Me.DataGridViewTextBoxColumn10.ReadOnly = True
        Me.DataGridViewTextBoxColumn10.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.DataGridViewTextBoxColumn10.Visible = False
        '
        'DataGridViewTextBoxColumn11
        '
        Me.DataGridViewTextBoxColumn11.FillWeight = 99.49239!
        Me.DataGridViewTextBoxColumn11.HeaderText = "Property Name"
        Me.DataGridViewTextBoxColumn11.MinimumWidth = 85
        Me.DataGridViewTextBoxColumn11.Name = "DataGridViewTextBoxColumn11"
        Me.DataGridViewTextBoxColumn11.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'DataGridViewTextBoxColumn12
        '
        Me.DataGridViewTextBoxColumn12.HeaderText = "Alignment"
        Me.DataGridViewTextBoxColumn12.MinimumWidth = 40
        Me.DataGridViewTextBoxColumn12.Name = "DataGridViewTextBoxColumn12"
        '
        'DataGridViewTextBoxColumn13
        '
        Me.DataGridViewTextBoxColumn13.FillWeight = 101.5228!
        Me.DataGridViewTextBoxColumn13.HeaderText = "Width"
        Me.DataGridViewTextBoxColumn13.MinimumWidth = 40
        Me.DataGridViewTextBoxColumn13.Name = "DataGridViewTextBoxColumn13"
        Me.DataGridViewTextBoxColumn13.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'Panel4
        '
        Me.Panel4.AccessibleName = "Panel4"
        Me.Panel4.Controls.Add(Me.PortListMoveUpBtn)
        Me.Panel4.Controls.Add(Me.PortListMoveDownBtn)
        Me.Panel4.Controls.Add(Me.PortListAddNewBtn)
        Me.Panel4.Controls.Add(Me.PortListDeleteColumnBtn)
        Me.Panel4.Location = New System.Drawing.Point(427, 19)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(32, 178)
        Me.Panel4.TabIndex = 24
        '
        'PortListMoveUpBtn
        '
        Me.PortListMoveUpBtn.AccessibleName = "PortListMoveUpBtn"
        Me.PortListMoveUpBtn.Image = My.Resources.Resources.Up_15_10
        Me.PortListMoveUpBtn.Location = New System.Drawing.Point(4, 91)
        Me.PortListMoveUpBtn.Name = "PortListMoveUpBtn"
        Me.PortListMoveUpBtn.Size = New System.Drawing.Size(25, 25)
        Me.PortListMoveUpBtn.TabIndex = 1
        Me.PortListMoveUpBtn.UseVisualStyleBackColor = True
        '
        'PortListMoveDownBtn
        '
        Me.PortListMoveDownBtn.AccessibleName = "PortListMoveDownBtn"
        Me.PortListMoveDownBtn.Image = My.Resources.Resources.Down_15_10
        Me.PortListMoveDownBtn.Location = New System.Drawing.Point(4, 121)
        Me.PortListMoveDownBtn.Name = "PortListMoveDownBtn"
        Me.PortListMoveDownBtn.Size = New System.Drawing.Size(25, 25)
        Me.PortListMoveDownBtn.TabIndex = 2
        Me.PortListMoveDownBtn.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.PortListMoveDownBtn.UseVisualStyleBackColor = True
        '
        'PortListAddNewBtn
        '
        Me.PortListAddNewBtn.AccessibleName = "PortListAddNewBtn"
        Me.PortListAddNewBtn.BackColor = System.Drawing.Color.Transparent
        Me.PortListAddNewBtn.Image = My.Resources.Resources.New_copy
        Me.PortListAddNewBtn.Location = New System.Drawing.Point(4, 31)
        Me.PortListAddNewBtn.Name = "PortListAddNewBtn"
        Me.PortListAddNewBtn.Size = New System.Drawing.Size(25, 25)
        Me.PortListAddNewBtn.TabIndex = 0
        Me.PortListAddNewBtn.UseVisualStyleBackColor = False
        '
        'PortListDeleteColumnBtn
        '
        Me.PortListDeleteColumnBtn.AccessibleName = "PortListDeleteColumnBtn"
        Me.PortListDeleteColumnBtn.BackColor = System.Drawing.Color.Transparent
        Me.PortListDeleteColumnBtn.Image = My.Resources.Resources.DeleteSmall
        Me.PortListDeleteColumnBtn.Location = New System.Drawing.Point(4, 61)
        Me.PortListDeleteColumnBtn.Name = "PortListDeleteColumnBtn"
        Me.PortListDeleteColumnBtn.Size = New System.Drawing.Size(25, 25)
        Me.PortListDeleteColumnBtn.TabIndex = 0
        Me.PortListDeleteColumnBtn.UseVisualStyleBackColor = False
        '
        'HoseConnectorListGroup
        '
        Me.HoseConnectorListGroup.AccessibleName = "HoseConnectorListGroup"
        Me.HoseConnectorListGroup.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.HoseConnectorListGroup.Controls.Add(Me.GrpLineHoseConnectorHeading)
        Me.HoseConnectorListGroup.Controls.Add(Me.Panel14)
        Me.HoseConnectorListGroup.Controls.Add(Me.HeadingCtlHoseConnector)
        Me.HoseConnectorListGroup.Controls.Add(Me.HoseConnectorPanel1)
        Me.HoseConnectorListGroup.Controls.Add(Me.rBtnHoseConnectorPropertyUnit)
        Me.HoseConnectorListGroup.Controls.Add(Me.rBtnHoseConnectorHeaderUnit)
        Me.HoseConnectorListGroup.Controls.Add(Me.HoseConnectorDataGridColumnView)
        Me.HoseConnectorListGroup.Controls.Add(Me.HoseConnectorChkUpperCase)
        Me.HoseConnectorListGroup.Controls.Add(Me.GrpLineHoseConnectorText)
        Me.HoseConnectorListGroup.Controls.Add(Me.HoseConnectorTextSize)
        Me.HoseConnectorListGroup.Controls.Add(Me.LblHoseConnectorSize)
        Me.HoseConnectorListGroup.Controls.Add(Me.LblHoseConnectorUnit)
        Me.HoseConnectorListGroup.Controls.Add(Me.GrpLineHoseConnectorUnits)
        Me.HoseConnectorListGroup.Controls.Add(Me.HoseConnectorPanel)
        Me.HoseConnectorListGroup.Location = New System.Drawing.Point(995, 508)
        Me.HoseConnectorListGroup.Name = "HoseConnectorListGroup"
        Me.HoseConnectorListGroup.Size = New System.Drawing.Size(468, 455)
        Me.HoseConnectorListGroup.TabIndex = 153
        Me.HoseConnectorListGroup.TabStop = False
        Me.HoseConnectorListGroup.Text = "Hose List"
        '
        'GrpLineHoseConnectorHeading
        '
        Me.GrpLineHoseConnectorHeading.AccessibleName = "GrpLineHoseConnectorHeading"
        Me.GrpLineHoseConnectorHeading.Caption = "Heading"
        Me.GrpLineHoseConnectorHeading.LineColor = System.Drawing.Color.DarkGray
        Me.GrpLineHoseConnectorHeading.Location = New System.Drawing.Point(253, 222)
        Me.GrpLineHoseConnectorHeading.Margin = New System.Windows.Forms.Padding(0)
        Me.GrpLineHoseConnectorHeading.Name = "GrpLineHoseConnectorHeading"
        Me.GrpLineHoseConnectorHeading.Size = New System.Drawing.Size(202, 19)
        Me.GrpLineHoseConnectorHeading.TabIndex = 135
        Me.GrpLineHoseConnectorHeading.TabStop = False
        Me.GrpLineHoseConnectorHeading.TextColor = System.Drawing.SystemColors.ActiveCaptionText
        '
        'Panel14
        '
        Me.Panel14.AccessibleName = "Panel2"
        Me.Panel14.Controls.Add(Me.HoseConn_RbtnNoHeader)
        Me.Panel14.Controls.Add(Me.HoseConn_RbtnHeaderDown)
        Me.Panel14.Controls.Add(Me.HoseConn_RbtnHeaderUp)
        Me.Panel14.Location = New System.Drawing.Point(250, 237)
        Me.Panel14.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel14.Name = "Panel14"
        Me.Panel14.Size = New System.Drawing.Size(160, 60)
        Me.Panel14.TabIndex = 144
        '
        'HoseConn_RbtnNoHeader
        '
        Me.HoseConn_RbtnNoHeader.AccessibleName = "HoseConn_RbtnNoHeader"
        Me.HoseConn_RbtnNoHeader.Appearance = System.Windows.Forms.Appearance.Button
        Me.HoseConn_RbtnNoHeader.BackgroundImage = My.Resources.Resources.NoHeader
        Me.HoseConn_RbtnNoHeader.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.HoseConn_RbtnNoHeader.FlatAppearance.BorderSize = 0
        Me.HoseConn_RbtnNoHeader.Location = New System.Drawing.Point(79, 4)
        Me.HoseConn_RbtnNoHeader.Margin = New System.Windows.Forms.Padding(0)
        Me.HoseConn_RbtnNoHeader.Name = "HoseConn_RbtnNoHeader"
        Me.HoseConn_RbtnNoHeader.Size = New System.Drawing.Size(32, 32)
        Me.HoseConn_RbtnNoHeader.TabIndex = 5
        Me.HoseConn_RbtnNoHeader.TabStop = True
        Me.HoseConn_RbtnNoHeader.UseVisualStyleBackColor = True
        '
        'HoseConn_RbtnHeaderDown
        '
        Me.HoseConn_RbtnHeaderDown.AccessibleName = "HoseConn_RbtnHeaderDown"
        Me.HoseConn_RbtnHeaderDown.Appearance = System.Windows.Forms.Appearance.Button
        Me.HoseConn_RbtnHeaderDown.BackgroundImage = My.Resources.Resources.HeaderDown
        Me.HoseConn_RbtnHeaderDown.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.HoseConn_RbtnHeaderDown.FlatAppearance.BorderSize = 0
        Me.HoseConn_RbtnHeaderDown.Location = New System.Drawing.Point(42, 4)
        Me.HoseConn_RbtnHeaderDown.Margin = New System.Windows.Forms.Padding(0)
        Me.HoseConn_RbtnHeaderDown.Name = "HoseConn_RbtnHeaderDown"
        Me.HoseConn_RbtnHeaderDown.Size = New System.Drawing.Size(32, 32)
        Me.HoseConn_RbtnHeaderDown.TabIndex = 4
        Me.HoseConn_RbtnHeaderDown.TabStop = True
        Me.HoseConn_RbtnHeaderDown.UseVisualStyleBackColor = True
        '
        'HoseConn_RbtnHeaderUp
        '
        Me.HoseConn_RbtnHeaderUp.AccessibleName = "HoseConn_RbtnHeaderUp"
        Me.HoseConn_RbtnHeaderUp.Appearance = System.Windows.Forms.Appearance.Button
        Me.HoseConn_RbtnHeaderUp.BackgroundImage = My.Resources.Resources.HeaderUp
        Me.HoseConn_RbtnHeaderUp.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.HoseConn_RbtnHeaderUp.FlatAppearance.BorderSize = 0
        Me.HoseConn_RbtnHeaderUp.Location = New System.Drawing.Point(5, 4)
        Me.HoseConn_RbtnHeaderUp.Margin = New System.Windows.Forms.Padding(0)
        Me.HoseConn_RbtnHeaderUp.Name = "HoseConn_RbtnHeaderUp"
        Me.HoseConn_RbtnHeaderUp.Size = New System.Drawing.Size(32, 32)
        Me.HoseConn_RbtnHeaderUp.TabIndex = 3
        Me.HoseConn_RbtnHeaderUp.TabStop = True
        Me.HoseConn_RbtnHeaderUp.UseVisualStyleBackColor = True
        '
        'HeadingCtlHoseConnector
        '
        Me.HeadingCtlHoseConnector.AccessibleName = "HeadingCtlHoseConnector"
        Me.HeadingCtlHoseConnector.AutoSize = True
        Me.HeadingCtlHoseConnector.BackColor = System.Drawing.Color.Transparent
        Me.HeadingCtlHoseConnector.Location = New System.Drawing.Point(194, 247)
        Me.HeadingCtlHoseConnector.Margin = New System.Windows.Forms.Padding(4)
        Me.HeadingCtlHoseConnector.MaximumSize = New System.Drawing.Size(54, 183)
        Me.HeadingCtlHoseConnector.MinimumSize = New System.Drawing.Size(54, 48)
        Me.HeadingCtlHoseConnector.Name = "HeadingCtlHoseConnector"
        Me.HeadingCtlHoseConnector.Size = New System.Drawing.Size(54, 48)
        Me.HeadingCtlHoseConnector.TabIndex = 142
        Me.HeadingCtlHoseConnector.Visible = False
        '
        'HoseConnectorPanel1
        '
        Me.HoseConnectorPanel1.AccessibleName = "HoseConnectorPanel1"
        Me.HoseConnectorPanel1.Controls.Add(Me.rBtnHoseConnectorAscending)
        Me.HoseConnectorPanel1.Controls.Add(Me.rbtnHoseConnectorDescending)
        Me.HoseConnectorPanel1.Controls.Add(Me.GrpLineHoseConnectorDirection)
        Me.HoseConnectorPanel1.Location = New System.Drawing.Point(249, 306)
        Me.HoseConnectorPanel1.Name = "HoseConnectorPanel1"
        Me.HoseConnectorPanel1.Size = New System.Drawing.Size(209, 71)
        Me.HoseConnectorPanel1.TabIndex = 141
        '
        'rBtnHoseConnectorAscending
        '
        Me.rBtnHoseConnectorAscending.AccessibleName = "rBtnHoseConnectorAscending"
        Me.rBtnHoseConnectorAscending.Appearance = System.Windows.Forms.Appearance.Button
        Me.rBtnHoseConnectorAscending.Image = My.Resources.Resources.Direction1
        Me.InitializeComponentPart2()
        Me.InitializeComponentPart3()
        Me.InitializeComponentPart4()
    End Sub
End Class

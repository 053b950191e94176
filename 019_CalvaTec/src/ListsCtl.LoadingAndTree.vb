Imports HyDrawCAD2024_Utility.modConstants
Imports VestLocalization
Imports HyDrawSystem.HyDrawFunctions
Imports HyDrawControls.HyDrawControls

Partial Public Class ListsCtl
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Each list has a trio of header-placement radio buttons (no header, header down, header up),
    ''' and the prefix names the list it belongs to. They are declared WithEvents, so handler
    ''' methods in this class can attach to them with Handles clauses.
    ''' </summary>
    Protected Friend WithEvents Port_RbtnHeaderUp As System.Windows.Forms.RadioButton
    Protected Friend WithEvents Pipe_RbtnHeaderDown As System.Windows.Forms.RadioButton
    Protected Friend WithEvents Pipe_RbtnHeaderUp As System.Windows.Forms.RadioButton
    Protected Friend WithEvents HoseConn_RbtnHeaderDown As System.Windows.Forms.RadioButton
    Protected Friend WithEvents HoseConn_RbtnHeaderUp As System.Windows.Forms.RadioButton
    Protected Friend WithEvents HoseAssembly_RbtnHeaderDown As System.Windows.Forms.RadioButton
    Protected Friend WithEvents HoseAssembly_RbtnHeaderUp As System.Windows.Forms.RadioButton
    Protected Friend WithEvents Net_RbtnHeaderDown As System.Windows.Forms.RadioButton
    Protected Friend WithEvents Net_RbtnHeaderUp As System.Windows.Forms.RadioButton
    Protected Friend WithEvents Actuation_RbtnHeaderDown As System.Windows.Forms.RadioButton
    Protected Friend WithEvents Actuation_RbtnHeaderUp As System.Windows.Forms.RadioButton
    Protected Friend WithEvents Design_RbtnHeaderDown As System.Windows.Forms.RadioButton
    Protected Friend WithEvents Design_RbtnHeaderUp As System.Windows.Forms.RadioButton

#Region "PRIVATE FIELDS"
    Dim oUtility As New HyDrawCAD2024_Utility.CUtility
#End Region

    ''' <summary>
    ''' Swaps the localization source for all instances at once. Because New overwrites the shared
    ''' field, a call made before the next ListsCtl is constructed will not last.
    ''' </summary>
    Public Shared Sub SetResourceManager(ByVal oResourceManager As ResManager)
        resManager = oResourceManager
    End Sub

    ''' <summary>
    ''' Runs for every node the tree paints when the tree is owner-drawn. Because it runs on each
    ''' repaint, the hidden checkboxes stay hidden. Setting DrawDefault hands the actual painting
    ''' back to the system, so only the checkbox state changes.
    ''' </summary>
    Private Sub TreeView1_DrawNode(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DrawTreeNodeEventArgs) Handles TreeViewListsNode.DrawNode
        ' For example, "PartsList" has no parent, so its checkbox is removed, while its format
        ' children keep theirs. "PipeAndTubeList" has a parent (ConnectorList) but matches by
        ' name, so it loses its checkbox too.
        If e.Node.Parent Is Nothing Or e.Node.Name = "PipeAndTubeList" Or e.Node.Name = "HoseConnectorList" Then HideRootCheckBox(e.Node)
        e.DrawDefault = True
    End Sub

    ''' <summary>
    ''' InitializeComponent must run first, because the lines after it touch designer-created
    ''' controls.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        ' Replaces any shared manager that was already set, for all instances.
        resManager = New ResManager()
        ' Docking the part list group with Fill makes layout decide its bounds, so this location
        ' only matters if the docking is later removed.
        PartListGroup.Location = New System.Drawing.Point(4, 1)
        PartListGroup.Dock = DockStyle.Fill
        msgCaption = resManager.GetString("HyDrawOptions")
    End Sub

    ''' <summary>
    ''' This function will remove the checkbox of the root node
    ''' in the treeview
    ''' </summary>
    ''' <param name="node"></param>
    ''' <remarks></remarks>
    Private Sub HideRootCheckBox(ByVal node As TreeNode)
        ' Win32 TVITEM update. TVIF_STATE tells the control that only state and stateMask are
        ' meaningful. TVIS_STATEIMAGEMASK limits the change to the state-image bits, and setting
        ' those bits to 0 clears the state image that draws the checkbox.
        Dim tv As New TVITEM
        ' The native item handle identifies the node inside the tree control, so the node must
        ' belong to TreeViewListsNode.
        tv.hItem = CType(node.Handle, IntPtr)
        tv.mask = TVIF_STATE
        tv.stateMask = TVIS_STATEIMAGEMASK
        tv.state = 0
        ' The message goes to the tree's native handle, so the tree's handle must already exist
        ' when this runs.
        SendMessage(TreeViewListsNode.Handle, TVM_SETITEM, IntPtr.Zero, tv)
    End Sub

    ''' <summary>
    ''' This function loads All the Controls present in the
    ''' Lists Tab during initialization.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub LoadListsTab()
        ' The order matters. Text localization, tooltips and alignment data come first, then
        ' ReadListSettingsFile fills ListSettings, which the default-node selection below reads.
        ' An exception at any step skips every step after it, and the error is shown in a message box.
        Try
            resManager.UpdateContexControls(ContextMenuFolder)
            ' Nodes("key") looks a node up by its Name. A missing key returns Nothing, so setting
            ' Text throws and execution jumps to the Catch.
            TreeViewListsNode.Nodes("PartsList").Text = resManager.GetString("PartsList")
            TreeViewListsNode.Nodes("PortsList").Text = resManager.GetString("PortsList")
            TreeViewListsNode.Nodes("HoseAssemblyList").Text = resManager.GetString("HoseAssemblyList")
            TreeViewListsNode.Nodes("NetsList").Text = resManager.GetString("NetList")
            TreeViewListsNode.Nodes("ActuationList").Text = resManager.GetString("ActuationChart")
            TreeViewListsNode.Nodes("DesignNote").Text = resManager.GetString("DesignNote")
            TreeViewListsNode.Nodes("ConnectorList").Text = resManager.GetString("ConnectorList")
            ' The two connector sub-categories are children of ConnectorList, so they are reached
            ' through that node's own Nodes collection.
            TreeViewListsNode.Nodes("ConnectorList").Nodes("PipeAndTubeList").Text = resManager.GetString("PipeANDTubeNodeText")
            TreeViewListsNode.Nodes("ConnectorList").Nodes("HoseConnectorList").Text = resManager.GetString("HoseConnector")
            SetToolTip()
            LoadListAlignMentData()
            ' This must run before the SelectedNode line, which looks up DefaultFormat in
            ' ListSettings.
            ReadListSettingsFile()
            TreeViewListsNode.Nodes("PartsList").Expand()
            HoseConnectorListGroup.Visible = False
            ' Picks the PartsList child whose Name equals the stored default format. Setting
            ' SelectedNode in code does not raise NodeMouseClick, so no group boxes are switched
            ' by this selection.
            TreeViewListsNode.SelectedNode = TreeViewListsNode.Nodes("PartsList").Nodes(Me.ListSettings.Lists("PartsList").DefaultFormat)
            ' Column index 2 requires each grid to have at least three columns; otherwise an
            ' exception ends the method here.
            PartListDataGridColumnView.Columns(2).MinimumWidth = 40
            HoseAssemblyListDataGridView.Columns(2).MinimumWidth = 40
            NetListDataGridView.Columns(2).MinimumWidth = 40
            ActuationDataGridView.Columns(2).MinimumWidth = 40
            PortListDataGridView.Columns(2).MinimumWidth = 40
            DesignListDataGridView.Columns(2).MinimumWidth = 40
            HeadingCtlPipe_Tube.ScaleControls()
            HeadingCtlActuation.ScaleControls()
            HeadingCtlDesign.ScaleControls()
            HeadingCtlHose.ScaleControls()
            HeadingCtlNet.ScaleControls()
            HeadingCtlPart.ScaleControls()
            HeadingCtlPort.ScaleControls()
            PartListGroup.Height = 481
        Catch ex As Exception
            MessageBox.Show(ex.Message, msgCaption, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Shows exactly one of the eight list group boxes and hides the rest, re-applying Fill docking
    ''' to the one shown. A root node chooses the group by its own name, and a deeper node chooses
    ''' it by its parent's name. For example, clicking a format under "PortsList" shows
    ''' PortListGroup and enables TxtFormat. Root clicks leave TxtFormat as the previous click set
    ''' it.
    ''' </summary>
    Private Sub TreeView1_NodeMouseClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles TreeViewListsNode.NodeMouseClick

        ' Root nodes are the list categories themselves, so this branch switches the display
        ' without changing TxtFormat.
        If e.Node.Parent Is Nothing Then
            If e.Node.Name = "PartsList" Then
                PartListGroup.Visible = True
                PartListGroup.Dock = DockStyle.Fill
                HoseAssemblyListGroup.Visible = False
                PortListGroup.Visible = False
                NetListGroup.Visible = False
                ActuationListGroup.Visible = False
                DesignListGroup.Visible = False
                Pipe_TubeListGroup.Visible = False
                HoseConnectorListGroup.Visible = False

            ElseIf e.Node.Name = "PortsList" Then

                PortListGroup.Visible = True
                PortListGroup.Dock = DockStyle.Fill
                PartListGroup.Visible = False
                HoseAssemblyListGroup.Visible = False
                NetListGroup.Visible = False
                ActuationListGroup.Visible = False
                DesignListGroup.Visible = False
                Pipe_TubeListGroup.Visible = False
                HoseConnectorListGroup.Visible = False

            ElseIf e.Node.Name = "HoseAssemblyList" Then

                HoseAssemblyListGroup.Visible = True
                HoseAssemblyListGroup.Dock = DockStyle.Fill
                PartListGroup.Visible = False
                PortListGroup.Visible = False
                NetListGroup.Visible = False
                ActuationListGroup.Visible = False
                DesignListGroup.Visible = False
                Pipe_TubeListGroup.Visible = False
                HoseConnectorListGroup.Visible = False


            ElseIf e.Node.Name = "ActuationList" Then

                ActuationListGroup.Visible = True
                ActuationListGroup.Dock = DockStyle.Fill
                PartListGroup.Visible = False
                HoseAssemblyListGroup.Visible = False
                PortListGroup.Visible = False
                NetListGroup.Visible = False
                DesignListGroup.Visible = False
                Pipe_TubeListGroup.Visible = False
                HoseConnectorListGroup.Visible = False


            ElseIf e.Node.Name = "NetsList" Then

                NetListGroup.Visible = True
                NetListGroup.Dock = DockStyle.Fill
                PartListGroup.Visible = False
                HoseAssemblyListGroup.Visible = False
                PortListGroup.Visible = False
                ActuationListGroup.Visible = False
                DesignListGroup.Visible = False
                Pipe_TubeListGroup.Visible = False
                HoseConnectorListGroup.Visible = False

            ElseIf e.Node.Name = "DesignNote" Then

                DesignListGroup.Visible = True
                DesignListGroup.Dock = DockStyle.Fill
                PartListGroup.Visible = False
                HoseAssemblyListGroup.Visible = False
                PortListGroup.Visible = False
                NetListGroup.Visible = False
                ActuationListGroup.Visible = False
                Pipe_TubeListGroup.Visible = False
                HoseConnectorListGroup.Visible = False

            ElseIf e.Node.Name = "ConnectorList" Then
                ' The ConnectorList root shows the pipe-and-tube group, the same one shown for its
                ' PipeAndTubeList child. The hose connector group is reached only through the
                ' HoseConnectorList branch.
                Pipe_TubeListGroup.Visible = True
                Pipe_TubeListGroup.Dock = DockStyle.Fill
                DesignListGroup.Visible = False
                PartListGroup.Visible = False
                HoseAssemblyListGroup.Visible = False
                PortListGroup.Visible = False
                NetListGroup.Visible = False
                ActuationListGroup.Visible = False
                HoseConnectorListGroup.Visible = False


            End If
        Else

            ' Children of a list category are its formats, so each match below also enables
            ' TxtFormat for editing the selected format.
            If e.Node.Parent.Name = "PartsList" Then
                PartListGroup.Visible = True
                PartListGroup.Dock = DockStyle.Fill
                HoseAssemblyListGroup.Visible = False
                PortListGroup.Visible = False
                NetListGroup.Visible = False
                ActuationListGroup.Visible = False
                DesignListGroup.Visible = False
                Pipe_TubeListGroup.Visible = False
                HoseConnectorListGroup.Visible = False
                TxtFormat.Enabled = True
            ElseIf e.Node.Parent.Name = "PortsList" Then
                PortListGroup.Visible = True
                PortListGroup.Dock = DockStyle.Fill
                PartListGroup.Visible = False
                HoseAssemblyListGroup.Visible = False
                NetListGroup.Visible = False
                ActuationListGroup.Visible = False
                DesignListGroup.Visible = False
                Pipe_TubeListGroup.Visible = False
                HoseConnectorListGroup.Visible = False
                TxtFormat.Enabled = True
            ElseIf e.Node.Parent.Name = "HoseAssemblyList" Then
                HoseAssemblyListGroup.Visible = True
                HoseAssemblyListGroup.Dock = DockStyle.Fill
                PartListGroup.Visible = False
                PortListGroup.Visible = False
                NetListGroup.Visible = False
                ActuationListGroup.Visible = False
                DesignListGroup.Visible = False
                Pipe_TubeListGroup.Visible = False
                HoseConnectorListGroup.Visible = False
                TxtFormat.Enabled = True
            ElseIf e.Node.Parent.Name = "ActuationList" Then
                ActuationListGroup.Visible = True
                ActuationListGroup.Dock = DockStyle.Fill
                PartListGroup.Visible = False
                HoseAssemblyListGroup.Visible = False
                PortListGroup.Visible = False
                NetListGroup.Visible = False
                DesignListGroup.Visible = False
                Pipe_TubeListGroup.Visible = False
                HoseConnectorListGroup.Visible = False
                TxtFormat.Enabled = True
            ElseIf e.Node.Parent.Name = "NetsList" Then
                NetListGroup.Visible = True
                NetListGroup.Dock = DockStyle.Fill
                PartListGroup.Visible = False
                HoseAssemblyListGroup.Visible = False
                PortListGroup.Visible = False
                ActuationListGroup.Visible = False
                DesignListGroup.Visible = False
                Pipe_TubeListGroup.Visible = False
                HoseConnectorListGroup.Visible = False
                TxtFormat.Enabled = True
            ElseIf e.Node.Parent.Name = "DesignNote" Then
                DesignListGroup.Visible = True
                DesignListGroup.Dock = DockStyle.Fill
                PartListGroup.Visible = False
                HoseAssemblyListGroup.Visible = False
                PortListGroup.Visible = False
                NetListGroup.Visible = False
                ActuationListGroup.Visible = False
                Pipe_TubeListGroup.Visible = False
                HoseConnectorListGroup.Visible = False
                TxtFormat.Enabled = True
            ElseIf e.Node.Name = "PipeAndTubeList" Or e.Node.Parent.Name = "PipeAndTubeList" Then
                Pipe_TubeListGroup.Visible = True
                Pipe_TubeListGroup.Dock = DockStyle.Fill
                DesignListGroup.Visible = False
                PartListGroup.Visible = False
                HoseAssemblyListGroup.Visible = False
                PortListGroup.Visible = False
                NetListGroup.Visible = False
                ActuationListGroup.Visible = False
                HoseConnectorListGroup.Visible = False
                TxtFormat.Enabled = True
            ElseIf e.Node.Name = "HoseConnectorList" Or e.Node.Parent.Name = "HoseConnectorList" Then
                HoseConnectorListGroup.Visible = True
                HoseConnectorListGroup.Dock = DockStyle.Fill
                PartListGroup.Visible = False
                HoseAssemblyListGroup.Visible = False
                PortListGroup.Visible = False
                NetListGroup.Visible = False
                ActuationListGroup.Visible = False
                Pipe_TubeListGroup.Visible = False
                DesignListGroup.Visible = False
                TxtFormat.Enabled = True
            Else
                ' A nested node whose parent is not one of the known lists leaves the visible
                ' group unchanged and disables TxtFormat.
                TxtFormat.Enabled = False
            End If
        End If
        ' The TreeView does not turn a right-click into a selection by itself. Assigning the node
        ' here makes any click, including a right-click, select the clicked node.
        Me.TreeViewListsNode.SelectedNode = e.Node
    End Sub

    ''' <summary>
    ''' Write-only, so callers can set the unit flag but cannot read it back through this property.
    ''' The value is stored in oMetric.
    ''' </summary>
    Public WriteOnly Property IsMetricUnitType() As Boolean
        Set(ByVal value As Boolean)
            oMetric = value
        End Set
    End Property


End Class

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmUpdateProperties
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.PanelSelection = New System.Windows.Forms.Panel()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.LblComp = New System.Windows.Forms.Label()
        Me.chkSubSystems = New System.Windows.Forms.CheckBox()
        Me.ChkConnLines = New System.Windows.Forms.CheckBox()
        Me.chkExternalPorts = New System.Windows.Forms.CheckBox()
        Me.GroupLine1 = New HyDrawControls.GroupLine()
        Me.chkComponents = New System.Windows.Forms.CheckBox()
        Me.chkSystemAccessories = New System.Windows.Forms.CheckBox()
        Me.chkCompAccessories = New System.Windows.Forms.CheckBox()
        Me.PanelBottomSC1 = New System.Windows.Forms.Panel()
        Me.ButtSelectCancel = New System.Windows.Forms.Button()
        Me.lblStatus = New System.Windows.Forms.Label()
        Me.ButtSelectNext = New System.Windows.Forms.Button()
        Me.PanelProperties = New System.Windows.Forms.Panel()
        Me.PanelSelectProp = New System.Windows.Forms.Panel()
        Me.ChkUpdateCompCode = New System.Windows.Forms.CheckBox()
        Me.ChkDelUnUsedProp = New System.Windows.Forms.CheckBox()
        Me.ChkUpdatePropDef = New System.Windows.Forms.CheckBox()
        Me.ChkAddNewDispProp = New System.Windows.Forms.CheckBox()
        Me.ChkAddNewModelProp = New System.Windows.Forms.CheckBox()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.ButtCancel = New System.Windows.Forms.Button()
        Me.ButtUpdate = New System.Windows.Forms.Button()
        Me.butBack = New System.Windows.Forms.Button()
        Me.ProgressBarUpdate = New System.Windows.Forms.ProgressBar()
        Me.lblUpdate = New System.Windows.Forms.Label()
        Me.BtnErrorLog = New System.Windows.Forms.Button()
        Me.BackgroundWorker1 = New System.ComponentModel.BackgroundWorker()
        Me.SplitContainerUpdateProp = New System.Windows.Forms.SplitContainer()
        Me.PanelUpdate = New System.Windows.Forms.Panel()
        Me.Panel4 = New System.Windows.Forms.Panel()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.BtnOK = New System.Windows.Forms.Button()
        Me.ButCancelUpdate = New System.Windows.Forms.Button()
        Me.GroupLine2 = New HyDrawControls.GroupLine()
        Me.PanelSelection.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.PanelBottomSC1.SuspendLayout()
        Me.PanelProperties.SuspendLayout()
        Me.PanelSelectProp.SuspendLayout()
        Me.Panel2.SuspendLayout()
        CType(Me.SplitContainerUpdateProp, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainerUpdateProp.Panel1.SuspendLayout()
        Me.SplitContainerUpdateProp.Panel2.SuspendLayout()
        Me.SplitContainerUpdateProp.SuspendLayout()
        Me.PanelUpdate.SuspendLayout()
        Me.Panel4.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.SuspendLayout()
        '
        'PanelSelection
        '
        Me.PanelSelection.Controls.Add(Me.Panel1)
        Me.PanelSelection.Controls.Add(Me.PanelBottomSC1)
        Me.PanelSelection.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelSelection.Location = New System.Drawing.Point(0, 0)
        Me.PanelSelection.Name = "PanelSelection"
        Me.PanelSelection.Size = New System.Drawing.Size(310, 370)
        Me.PanelSelection.TabIndex = 1
        '
        'Panel1
        '
        Me.Panel1.AccessibleName = "Panel1"
        Me.Panel1.Controls.Add(Me.LblComp)
        Me.Panel1.Controls.Add(Me.chkSubSystems)
        Me.Panel1.Controls.Add(Me.ChkConnLines)
        Me.Panel1.Controls.Add(Me.chkExternalPorts)
        Me.Panel1.Controls.Add(Me.GroupLine1)
        Me.Panel1.Controls.Add(Me.chkComponents)
        Me.Panel1.Controls.Add(Me.chkSystemAccessories)
        Me.Panel1.Controls.Add(Me.chkCompAccessories)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(310, 336)
        Me.Panel1.TabIndex = 2
        '
        'LblComp
        '
        Me.LblComp.AutoSize = True
        Me.LblComp.Location = New System.Drawing.Point(190, 9)
        Me.LblComp.Name = "LblComp"
        Me.LblComp.Size = New System.Drawing.Size(61, 13)
        Me.LblComp.TabIndex = 35
        Me.LblComp.Text = "Sub system"
        '
        'chkSubSystems
        '
        Me.chkSubSystems.AccessibleName = "chkSubSystems"
        Me.chkSubSystems.AutoSize = True
        Me.chkSubSystems.Checked = True
        Me.chkSubSystems.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkSubSystems.Location = New System.Drawing.Point(192, 25)
        Me.chkSubSystems.Name = "chkSubSystems"
        Me.chkSubSystems.Size = New System.Drawing.Size(113, 17)
        Me.chkSubSystems.TabIndex = 12
        Me.chkSubSystems.Text = "Include child items"
        Me.chkSubSystems.UseVisualStyleBackColor = True
        '
        'ChkConnLines
        '
        Me.ChkConnLines.AccessibleName = "ChkConnLines"
        Me.ChkConnLines.AutoSize = True
        Me.ChkConnLines.Checked = True
        Me.ChkConnLines.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ChkConnLines.Location = New System.Drawing.Point(10, 65)
        Me.ChkConnLines.Name = "ChkConnLines"
        Me.ChkConnLines.Size = New System.Drawing.Size(104, 17)
        Me.ChkConnLines.TabIndex = 4
        Me.ChkConnLines.Text = "Connection lines"
        Me.ChkConnLines.UseVisualStyleBackColor = True
        '
        'chkExternalPorts
        '
        Me.chkExternalPorts.AccessibleName = "chkExternalPorts"
        Me.chkExternalPorts.AutoSize = True
        Me.chkExternalPorts.Checked = True
        Me.chkExternalPorts.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkExternalPorts.Location = New System.Drawing.Point(10, 45)
        Me.chkExternalPorts.Name = "chkExternalPorts"
        Me.chkExternalPorts.Size = New System.Drawing.Size(90, 17)
        Me.chkExternalPorts.TabIndex = 3
        Me.chkExternalPorts.Text = "External ports"
        Me.chkExternalPorts.UseVisualStyleBackColor = True
        '
        'GroupLine1
        '
        Me.GroupLine1.AccessibleName = "GroupLine1"
        Me.GroupLine1.Caption = "Items included"
        Me.GroupLine1.LineColor = System.Drawing.Color.DarkGray
        Me.GroupLine1.Location = New System.Drawing.Point(7, 5)
        Me.GroupLine1.Margin = New System.Windows.Forms.Padding(0)
        Me.GroupLine1.Name = "GroupLine1"
        Me.GroupLine1.Size = New System.Drawing.Size(154, 19)
        Me.GroupLine1.TabIndex = 1
        Me.GroupLine1.TabStop = False
        Me.GroupLine1.TextColor = System.Drawing.SystemColors.ActiveCaptionText
        '
        'chkComponents
        '
        Me.chkComponents.AccessibleName = "chkComponents"
        Me.chkComponents.AutoSize = True
        Me.chkComponents.Checked = True
        Me.chkComponents.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkComponents.Location = New System.Drawing.Point(10, 25)
        Me.chkComponents.Name = "chkComponents"
        Me.chkComponents.Size = New System.Drawing.Size(155, 17)
        Me.chkComponents.TabIndex = 0
        Me.chkComponents.Text = "Sub systems && components"
        Me.chkComponents.UseVisualStyleBackColor = True
        '
        'chkSystemAccessories
        '
        Me.chkSystemAccessories.AccessibleName = "chkSystemAccessories"
        Me.chkSystemAccessories.AutoSize = True
        Me.chkSystemAccessories.Checked = True
        Me.chkSystemAccessories.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkSystemAccessories.Location = New System.Drawing.Point(10, 105)
        Me.chkSystemAccessories.Name = "chkSystemAccessories"
        Me.chkSystemAccessories.Size = New System.Drawing.Size(119, 17)
        Me.chkSystemAccessories.TabIndex = 2
        Me.chkSystemAccessories.Text = "System accessories"
        Me.chkSystemAccessories.UseVisualStyleBackColor = True
        '
        'chkCompAccessories
        '
        Me.chkCompAccessories.AccessibleName = "chkCompAccessories"
        Me.chkCompAccessories.AutoSize = True
        Me.chkCompAccessories.Checked = True
        Me.chkCompAccessories.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkCompAccessories.Location = New System.Drawing.Point(10, 85)
        Me.chkCompAccessories.Name = "chkCompAccessories"
        Me.chkCompAccessories.Size = New System.Drawing.Size(83, 17)
        Me.chkCompAccessories.TabIndex = 1
        Me.chkCompAccessories.Text = "Accessories"
        Me.chkCompAccessories.UseVisualStyleBackColor = True
        '
        'PanelBottomSC1
        '
        Me.PanelBottomSC1.AccessibleName = "PanelBottomSC1"
        Me.PanelBottomSC1.Controls.Add(Me.ButtSelectCancel)
        Me.PanelBottomSC1.Controls.Add(Me.lblStatus)
        Me.PanelBottomSC1.Controls.Add(Me.ButtSelectNext)
        Me.PanelBottomSC1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PanelBottomSC1.Location = New System.Drawing.Point(0, 336)
        Me.PanelBottomSC1.Name = "PanelBottomSC1"
        Me.PanelBottomSC1.Size = New System.Drawing.Size(310, 34)
        Me.PanelBottomSC1.TabIndex = 8
        '
        'ButtSelectCancel
        '
        Me.ButtSelectCancel.AccessibleName = "ButtSelectCancel"
        Me.ButtSelectCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtSelectCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ButtSelectCancel.Location = New System.Drawing.Point(226, 0)
        Me.ButtSelectCancel.Name = "ButtSelectCancel"
        Me.ButtSelectCancel.Size = New System.Drawing.Size(75, 25)
        Me.ButtSelectCancel.TabIndex = 1
        Me.ButtSelectCancel.Text = "Cancel"
        Me.ButtSelectCancel.UseVisualStyleBackColor = True
        '
        'lblStatus
        '
        Me.lblStatus.AccessibleName = "lblStatus"
        Me.lblStatus.Dock = System.Windows.Forms.DockStyle.Left
        Me.lblStatus.Location = New System.Drawing.Point(0, 0)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Padding = New System.Windows.Forms.Padding(7, 0, 0, 0)
        Me.lblStatus.Size = New System.Drawing.Size(136, 34)
        Me.lblStatus.TabIndex = 7
        Me.lblStatus.Text = "Reading the drawing..."
        Me.lblStatus.Visible = False
        '
        'ButtSelectNext
        '
        Me.ButtSelectNext.AccessibleName = "ButtSelectNext"
        Me.ButtSelectNext.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtSelectNext.Location = New System.Drawing.Point(146, 0)
        Me.ButtSelectNext.Name = "ButtSelectNext"
        Me.ButtSelectNext.Size = New System.Drawing.Size(75, 25)
        Me.ButtSelectNext.TabIndex = 0
        Me.ButtSelectNext.Text = "Next"
        Me.ButtSelectNext.UseVisualStyleBackColor = True
        '
        'PanelProperties
        '
        Me.PanelProperties.AccessibleName = "PanelProperties"
        Me.PanelProperties.Controls.Add(Me.PanelSelectProp)
        Me.PanelProperties.Controls.Add(Me.Panel2)
        Me.PanelProperties.Controls.Add(Me.butBack)
        Me.PanelProperties.Location = New System.Drawing.Point(6, 12)
        Me.PanelProperties.Name = "PanelProperties"
        Me.PanelProperties.Size = New System.Drawing.Size(390, 156)
        Me.PanelProperties.TabIndex = 2
        '
        'PanelSelectProp
        '
        Me.PanelSelectProp.AccessibleName = "PanelSelectProp"
        Me.PanelSelectProp.Controls.Add(Me.GroupLine2)
        Me.PanelSelectProp.Controls.Add(Me.ChkUpdateCompCode)
        Me.PanelSelectProp.Controls.Add(Me.ChkDelUnUsedProp)
        Me.PanelSelectProp.Controls.Add(Me.ChkUpdatePropDef)
        Me.PanelSelectProp.Controls.Add(Me.ChkAddNewDispProp)
        Me.PanelSelectProp.Controls.Add(Me.ChkAddNewModelProp)
        Me.PanelSelectProp.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelSelectProp.Location = New System.Drawing.Point(0, 0)
        Me.PanelSelectProp.Name = "PanelSelectProp"
        Me.PanelSelectProp.Size = New System.Drawing.Size(390, 119)
        Me.PanelSelectProp.TabIndex = 12
        '
        'ChkUpdateCompCode
        '
        Me.ChkUpdateCompCode.AccessibleName = "ChkUpdateCompCode"
        Me.ChkUpdateCompCode.AutoSize = True
        Me.ChkUpdateCompCode.Checked = True
        Me.ChkUpdateCompCode.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ChkUpdateCompCode.Location = New System.Drawing.Point(10, 105)
        Me.ChkUpdateCompCode.Name = "ChkUpdateCompCode"
        Me.ChkUpdateCompCode.Size = New System.Drawing.Size(144, 17)
        Me.ChkUpdateCompCode.TabIndex = 13
        Me.ChkUpdateCompCode.Text = "Update component code"
        Me.ChkUpdateCompCode.UseVisualStyleBackColor = True
        '
        'ChkDelUnUsedProp
        '
        Me.ChkDelUnUsedProp.AccessibleName = "ChkDelUnUsedProp"
        Me.ChkDelUnUsedProp.AutoSize = True
        Me.ChkDelUnUsedProp.Checked = True
        Me.ChkDelUnUsedProp.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ChkDelUnUsedProp.Location = New System.Drawing.Point(10, 85)
        Me.ChkDelUnUsedProp.Name = "ChkDelUnUsedProp"
        Me.ChkDelUnUsedProp.Size = New System.Drawing.Size(237, 17)
        Me.ChkDelUnUsedProp.TabIndex = 12
        Me.ChkDelUnUsedProp.Text = "Delete unused properties and display formats"
        Me.ChkDelUnUsedProp.UseVisualStyleBackColor = True
        '
        'ChkUpdatePropDef
        '
        Me.ChkUpdatePropDef.AccessibleName = "ChkUpdatePropDef"
        Me.ChkUpdatePropDef.AutoSize = True
        Me.ChkUpdatePropDef.Checked = True
        Me.ChkUpdatePropDef.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ChkUpdatePropDef.Location = New System.Drawing.Point(10, 65)
        Me.ChkUpdatePropDef.Name = "ChkUpdatePropDef"
        Me.ChkUpdatePropDef.Size = New System.Drawing.Size(240, 17)
        Me.ChkUpdatePropDef.TabIndex = 12
        Me.ChkUpdatePropDef.Text = "Update property and display format definitions"
        Me.ChkUpdatePropDef.UseVisualStyleBackColor = True
        '
        'ChkAddNewDispProp
        '
        Me.ChkAddNewDispProp.AccessibleName = "ChkAddNewDispProp"
        Me.ChkAddNewDispProp.AutoSize = True
        Me.ChkAddNewDispProp.Checked = True
        Me.ChkAddNewDispProp.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ChkAddNewDispProp.Location = New System.Drawing.Point(10, 45)
        Me.ChkAddNewDispProp.Name = "ChkAddNewDispProp"
        Me.ChkAddNewDispProp.Size = New System.Drawing.Size(140, 17)
        Me.ChkAddNewDispProp.TabIndex = 12
        Me.ChkAddNewDispProp.Text = "Add new display formats"
        Me.ChkAddNewDispProp.UseVisualStyleBackColor = True
        '
        'ChkAddNewModelProp
        '
        Me.ChkAddNewModelProp.AccessibleName = "ChkAddNewModelProp"
        Me.ChkAddNewModelProp.AutoSize = True
        Me.ChkAddNewModelProp.Checked = True
        Me.ChkAddNewModelProp.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ChkAddNewModelProp.Location = New System.Drawing.Point(10, 25)
        Me.ChkAddNewModelProp.Name = "ChkAddNewModelProp"
        Me.ChkAddNewModelProp.Size = New System.Drawing.Size(203, 17)
        Me.ChkAddNewModelProp.TabIndex = 12
        Me.ChkAddNewModelProp.Text = "Add new model and design properties"
        Me.ChkAddNewModelProp.UseVisualStyleBackColor = True
        '
        'Panel2
        '
        Me.Panel2.AccessibleName = "Panel2"
        Me.Panel2.Controls.Add(Me.ButtCancel)
        Me.Panel2.Controls.Add(Me.ButtUpdate)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel2.Location = New System.Drawing.Point(0, 119)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(390, 37)
        Me.Panel2.TabIndex = 13
        '
        'ButtCancel
        '
        Me.ButtCancel.AccessibleName = "ButtCancel"
        Me.ButtCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ButtCancel.Location = New System.Drawing.Point(306, 3)
        Me.ButtCancel.Name = "ButtCancel"
        Me.ButtCancel.Size = New System.Drawing.Size(75, 25)
        Me.ButtCancel.TabIndex = 1
        Me.ButtCancel.Text = "Cancel"
        Me.ButtCancel.UseVisualStyleBackColor = True
        '
        'ButtUpdate
        '
        Me.ButtUpdate.AccessibleName = "ButtUpdate"
        Me.ButtUpdate.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtUpdate.AutoSize = True
        Me.ButtUpdate.Location = New System.Drawing.Point(226, 3)
        Me.ButtUpdate.MinimumSize = New System.Drawing.Size(75, 25)
        Me.ButtUpdate.Name = "ButtUpdate"
        Me.ButtUpdate.Size = New System.Drawing.Size(75, 25)
        Me.ButtUpdate.TabIndex = 0
        Me.ButtUpdate.Text = "Update"
        Me.ButtUpdate.UseVisualStyleBackColor = True
        '
        'butBack
        '
        Me.butBack.AccessibleName = "butBack"
        Me.butBack.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.butBack.Location = New System.Drawing.Point(8, 160)
        Me.butBack.Name = "butBack"
        Me.butBack.Size = New System.Drawing.Size(75, 25)
        Me.butBack.TabIndex = 11
        Me.butBack.Text = "Back"
        Me.butBack.UseVisualStyleBackColor = True
        '
        'ProgressBarUpdate
        '
        Me.ProgressBarUpdate.AccessibleName = "ProgressBarUpdate"
        Me.ProgressBarUpdate.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ProgressBarUpdate.Location = New System.Drawing.Point(10, 26)
        Me.ProgressBarUpdate.Name = "ProgressBarUpdate"
        Me.ProgressBarUpdate.Size = New System.Drawing.Size(340, 23)
        Me.ProgressBarUpdate.TabIndex = 14
        '
        'lblUpdate
        '
        Me.lblUpdate.AccessibleName = "lblUpdate"
        Me.lblUpdate.AutoSize = True
        Me.lblUpdate.Location = New System.Drawing.Point(8, 8)
        Me.lblUpdate.Name = "lblUpdate"
        Me.lblUpdate.Size = New System.Drawing.Size(37, 13)
        Me.lblUpdate.TabIndex = 13
        Me.lblUpdate.Text = "Status"
        '
        'BtnErrorLog
        '
        Me.BtnErrorLog.AccessibleName = "BtnErrorLog"
        Me.BtnErrorLog.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.BtnErrorLog.AutoSize = True
        Me.BtnErrorLog.Location = New System.Drawing.Point(8, 7)
        Me.BtnErrorLog.MinimumSize = New System.Drawing.Size(75, 25)
        Me.BtnErrorLog.Name = "BtnErrorLog"
        Me.BtnErrorLog.Size = New System.Drawing.Size(75, 27)
        Me.BtnErrorLog.TabIndex = 8
        Me.BtnErrorLog.Tag = "1"
        Me.BtnErrorLog.Text = "View Log"
        Me.BtnErrorLog.UseVisualStyleBackColor = True
        Me.BtnErrorLog.Visible = False
        '
        'BackgroundWorker1
        '
        Me.BackgroundWorker1.WorkerSupportsCancellation = True
        '
        'SplitContainerUpdateProp
        '
        Me.SplitContainerUpdateProp.AccessibleName = "SplitContainerUpdateProp"
        Me.SplitContainerUpdateProp.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainerUpdateProp.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.SplitContainerUpdateProp.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainerUpdateProp.Name = "SplitContainerUpdateProp"
        '
        'SplitContainerUpdateProp.Panel1
        '
        Me.SplitContainerUpdateProp.Panel1.Controls.Add(Me.PanelSelection)
        '
        'SplitContainerUpdateProp.Panel2
        '
        Me.SplitContainerUpdateProp.Panel2.Controls.Add(Me.PanelUpdate)
        Me.SplitContainerUpdateProp.Panel2.Controls.Add(Me.PanelProperties)
        Me.SplitContainerUpdateProp.Size = New System.Drawing.Size(715, 370)
        Me.SplitContainerUpdateProp.SplitterDistance = 310
        Me.SplitContainerUpdateProp.TabIndex = 3
        '
        'PanelUpdate
        '
        Me.PanelUpdate.AccessibleName = "PanelUpdate"
        Me.PanelUpdate.Controls.Add(Me.Panel4)
        Me.PanelUpdate.Controls.Add(Me.Panel3)
        Me.PanelUpdate.Location = New System.Drawing.Point(6, 220)
        Me.PanelUpdate.Name = "PanelUpdate"
        Me.PanelUpdate.Size = New System.Drawing.Size(360, 118)
        Me.PanelUpdate.TabIndex = 3
        Me.PanelUpdate.Visible = False
        '
        'Panel4
        '
        Me.Panel4.AccessibleName = "Panel4"
        Me.Panel4.Controls.Add(Me.lblUpdate)
        Me.Panel4.Controls.Add(Me.ProgressBarUpdate)
        Me.Panel4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel4.Location = New System.Drawing.Point(0, 0)
        Me.Panel4.Margin = New System.Windows.Forms.Padding(2)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(360, 76)
        Me.Panel4.TabIndex = 16
        '
        'Panel3
        '
        Me.Panel3.AccessibleName = "Panel3"
        Me.Panel3.Controls.Add(Me.BtnOK)
        Me.Panel3.Controls.Add(Me.BtnErrorLog)
        Me.Panel3.Controls.Add(Me.ButCancelUpdate)
        Me.Panel3.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel3.Location = New System.Drawing.Point(0, 76)
        Me.Panel3.Margin = New System.Windows.Forms.Padding(2)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(360, 42)
        Me.Panel3.TabIndex = 15
        '
        'BtnOK
        '
        Me.BtnOK.AccessibleName = "BtnOK"
        Me.BtnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BtnOK.Location = New System.Drawing.Point(196, 8)
        Me.BtnOK.Name = "BtnOK"
        Me.BtnOK.Size = New System.Drawing.Size(75, 25)
        Me.BtnOK.TabIndex = 0
        Me.BtnOK.Text = "OK"
        Me.BtnOK.UseVisualStyleBackColor = True
        '
        'ButCancelUpdate
        '
        Me.ButCancelUpdate.AccessibleName = "ButCancelUpdate"
        Me.ButCancelUpdate.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButCancelUpdate.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ButCancelUpdate.Location = New System.Drawing.Point(276, 8)
        Me.ButCancelUpdate.Name = "ButCancelUpdate"
        Me.ButCancelUpdate.Size = New System.Drawing.Size(75, 25)
        Me.ButCancelUpdate.TabIndex = 1
        Me.ButCancelUpdate.Text = "Cancel"
        Me.ButCancelUpdate.UseVisualStyleBackColor = True
        '
        'GroupLine2
        '
        Me.GroupLine2.AccessibleName = "GroupLine1"
        Me.GroupLine2.Caption = "Select properties to update"
        Me.GroupLine2.LineColor = System.Drawing.Color.DarkGray
        Me.GroupLine2.Location = New System.Drawing.Point(7, 1)
        Me.GroupLine2.Margin = New System.Windows.Forms.Padding(0)
        Me.GroupLine2.Name = "GroupLine2"
        Me.GroupLine2.Size = New System.Drawing.Size(370, 19)
        Me.GroupLine2.TabIndex = 36
        Me.GroupLine2.TabStop = False
        Me.GroupLine2.TextColor = System.Drawing.SystemColors.ActiveCaptionText
        '
        'frmUpdateProperties
        '
        Me.AcceptButton = Me.ButtSelectNext
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.ButtSelectCancel
        Me.ClientSize = New System.Drawing.Size(715, 370)
        Me.Controls.Add(Me.SplitContainerUpdateProp)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Location = New System.Drawing.Point(1, 58)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmUpdateProperties"
        Me.ShowIcon = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Update Properties"
        Me.PanelSelection.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.PanelBottomSC1.ResumeLayout(False)
        Me.PanelProperties.ResumeLayout(False)
        Me.PanelSelectProp.ResumeLayout(False)
        Me.PanelSelectProp.PerformLayout()
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.SplitContainerUpdateProp.Panel1.ResumeLayout(False)
        Me.SplitContainerUpdateProp.Panel2.ResumeLayout(False)
        CType(Me.SplitContainerUpdateProp, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainerUpdateProp.ResumeLayout(False)
        Me.PanelUpdate.ResumeLayout(False)
        Me.Panel4.ResumeLayout(False)
        Me.Panel4.PerformLayout()
        Me.Panel3.ResumeLayout(False)
        Me.Panel3.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents PanelSelection As System.Windows.Forms.Panel
    Friend WithEvents ButtSelectCancel As System.Windows.Forms.Button
    Friend WithEvents lblStatus As System.Windows.Forms.Label
    Friend WithEvents ButtSelectNext As System.Windows.Forms.Button
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents chkComponents As System.Windows.Forms.CheckBox
    Friend WithEvents chkSystemAccessories As System.Windows.Forms.CheckBox
    Friend WithEvents chkCompAccessories As System.Windows.Forms.CheckBox
    Friend WithEvents GroupLine1 As HyDrawControls.GroupLine
    Friend WithEvents PanelProperties As System.Windows.Forms.Panel
    Friend WithEvents BtnErrorLog As System.Windows.Forms.Button
    Friend WithEvents ButtCancel As System.Windows.Forms.Button
    Friend WithEvents ButtUpdate As System.Windows.Forms.Button
    Friend WithEvents butBack As System.Windows.Forms.Button
    Friend WithEvents ChkConnLines As System.Windows.Forms.CheckBox
    Friend WithEvents chkExternalPorts As System.Windows.Forms.CheckBox
    Friend WithEvents ProgressBarUpdate As System.Windows.Forms.ProgressBar
    Friend WithEvents lblUpdate As System.Windows.Forms.Label
    Friend WithEvents PanelSelectProp As System.Windows.Forms.Panel
    Friend WithEvents ChkDelUnUsedProp As System.Windows.Forms.CheckBox
    Friend WithEvents ChkUpdatePropDef As System.Windows.Forms.CheckBox
    Friend WithEvents ChkAddNewDispProp As System.Windows.Forms.CheckBox
    Friend WithEvents ChkAddNewModelProp As System.Windows.Forms.CheckBox
    Friend WithEvents BackgroundWorker1 As System.ComponentModel.BackgroundWorker
    Friend WithEvents SplitContainerUpdateProp As System.Windows.Forms.SplitContainer
    Friend WithEvents PanelUpdate As System.Windows.Forms.Panel
    Friend WithEvents ButCancelUpdate As System.Windows.Forms.Button
    Friend WithEvents BtnOK As System.Windows.Forms.Button
    Friend WithEvents PanelBottomSC1 As System.Windows.Forms.Panel
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents Panel4 As System.Windows.Forms.Panel
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents chkSubSystems As System.Windows.Forms.CheckBox
    Friend WithEvents ChkUpdateCompCode As System.Windows.Forms.CheckBox
    Friend WithEvents LblComp As System.Windows.Forms.Label
    Friend WithEvents GroupLine2 As HyDrawControls.GroupLine
End Class

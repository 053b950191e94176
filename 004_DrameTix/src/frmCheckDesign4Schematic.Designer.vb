<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmCheckDesign4Schematic
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmCheckDesign4Schematic))
        Me.CommonDialog1Save = New System.Windows.Forms.SaveFileDialog()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.btnSave = New System.Windows.Forms.Button()
        Me.btnView = New System.Windows.Forms.Button()
        Me.PanelMain = New System.Windows.Forms.Panel()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.LabelStatus1 = New System.Windows.Forms.Label()
        Me.TextReport = New System.Windows.Forms.RichTextBox()
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar()
        Me.lblHeader = New System.Windows.Forms.Label()
        Me.NetListUC = New DrameTix.ShowReportUserControl1()
        Me.ExternalPortUC = New DrameTix.ShowReportUserControl()
        Me.ComponentUC = New DrameTix.ShowComponentReportUserControl()
        Me.grpReport = New DrameTix.CollapsibleGroupBox()
        Me.PanelMain.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.SuspendLayout()
        '
        'CommonDialog1Save
        '
        Me.CommonDialog1Save.Filter = "Text (*.txt)|*.txt"
        '
        'btnSave
        '
        Me.btnSave.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnSave.BackColor = System.Drawing.SystemColors.Control
        Me.btnSave.BackgroundImage = CType(resources.GetObject("btnSave.BackgroundImage"), System.Drawing.Image)
        Me.btnSave.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.btnSave.Cursor = System.Windows.Forms.Cursors.Default
        Me.btnSave.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnSave.Enabled = False
        Me.btnSave.FlatAppearance.BorderSize = 0
        Me.btnSave.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnSave.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnSave.Location = New System.Drawing.Point(777, 3)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.btnSave.Size = New System.Drawing.Size(27, 26)
        Me.btnSave.TabIndex = 3
        Me.ToolTip1.SetToolTip(Me.btnSave, "Save in a Text File")
        Me.btnSave.UseVisualStyleBackColor = True
        Me.btnSave.Visible = False
        '
        'btnView
        '
        Me.btnView.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnView.BackColor = System.Drawing.SystemColors.Control
        Me.btnView.BackgroundImage = CType(resources.GetObject("btnView.BackgroundImage"), System.Drawing.Image)
        Me.btnView.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.btnView.Cursor = System.Windows.Forms.Cursors.Default
        Me.btnView.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnView.Enabled = False
        Me.btnView.FlatAppearance.BorderSize = 0
        Me.btnView.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnView.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnView.Location = New System.Drawing.Point(959, 7)
        Me.btnView.Name = "btnView"
        Me.btnView.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.btnView.Size = New System.Drawing.Size(34, 30)
        Me.btnView.TabIndex = 2
        Me.ToolTip1.SetToolTip(Me.btnView, "View in a Text File")
        Me.btnView.UseVisualStyleBackColor = True
        '
        'PanelMain
        '
        Me.PanelMain.AutoScroll = True
        Me.PanelMain.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.PanelMain.Controls.Add(Me.NetListUC)
        Me.PanelMain.Controls.Add(Me.ExternalPortUC)
        Me.PanelMain.Controls.Add(Me.ComponentUC)
        Me.PanelMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelMain.Location = New System.Drawing.Point(5, 25)
        Me.PanelMain.Name = "PanelMain"
        Me.PanelMain.Size = New System.Drawing.Size(1004, 621)
        Me.PanelMain.TabIndex = 13
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.btnSave)
        Me.Panel2.Controls.Add(Me.cmdCancel)
        Me.Panel2.Controls.Add(Me.btnView)
        Me.Panel2.Controls.Add(Me.LabelStatus1)
        Me.Panel2.Controls.Add(Me.TextReport)
        Me.Panel2.Controls.Add(Me.ProgressBar1)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel2.Location = New System.Drawing.Point(5, 646)
        Me.Panel2.Margin = New System.Windows.Forms.Padding(4)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(1004, 44)
        Me.Panel2.TabIndex = 15
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCancel.Location = New System.Drawing.Point(868, 6)
        Me.cmdCancel.Margin = New System.Windows.Forms.Padding(4)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(88, 31)
        Me.cmdCancel.TabIndex = 1
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'LabelStatus1
        '
        Me.LabelStatus1.AutoSize = True
        Me.LabelStatus1.Location = New System.Drawing.Point(8, 28)
        Me.LabelStatus1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.LabelStatus1.Name = "LabelStatus1"
        Me.LabelStatus1.Size = New System.Drawing.Size(48, 17)
        Me.LabelStatus1.TabIndex = 3
        Me.LabelStatus1.Text = "Status"
        Me.LabelStatus1.Visible = False
        '
        'TextReport
        '
        Me.TextReport.AcceptsTab = True
        Me.TextReport.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextReport.BackColor = System.Drawing.SystemColors.Window
        Me.TextReport.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TextReport.BulletIndent = 4
        Me.TextReport.Location = New System.Drawing.Point(670, 3)
        Me.TextReport.Margin = New System.Windows.Forms.Padding(4)
        Me.TextReport.Name = "TextReport"
        Me.TextReport.ReadOnly = True
        Me.TextReport.Size = New System.Drawing.Size(39, 22)
        Me.TextReport.TabIndex = 5
        Me.TextReport.TabStop = False
        Me.TextReport.Text = ""
        Me.TextReport.Visible = False
        Me.TextReport.WordWrap = False
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.ProgressBar1.Location = New System.Drawing.Point(11, -2)
        Me.ProgressBar1.Margin = New System.Windows.Forms.Padding(4)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(190, 20)
        Me.ProgressBar1.TabIndex = 2
        Me.ProgressBar1.Visible = False
        '
        'lblHeader
        '
        Me.lblHeader.BackColor = System.Drawing.SystemColors.ControlDark
        Me.lblHeader.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblHeader.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblHeader.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.lblHeader.ImageIndex = 0
        Me.lblHeader.Location = New System.Drawing.Point(5, 5)
        Me.lblHeader.Margin = New System.Windows.Forms.Padding(0)
        Me.lblHeader.Name = "lblHeader"
        Me.lblHeader.Size = New System.Drawing.Size(1004, 20)
        Me.lblHeader.TabIndex = 32
        Me.lblHeader.Text = "Report"
        Me.lblHeader.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'NetListUC
        '
        Me.NetListUC.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.NetListUC.BackColor = System.Drawing.Color.White
        Me.NetListUC.ColumnHeaderVisible = True
        Me.NetListUC.ControlHeaderText = "Net List"
        Me.NetListUC.Dock = System.Windows.Forms.DockStyle.Top
        Me.NetListUC.IsSubSection = False
        Me.NetListUC.IssuesFound = False
        Me.NetListUC.Location = New System.Drawing.Point(0, 101)
        Me.NetListUC.Margin = New System.Windows.Forms.Padding(4)
        Me.NetListUC.Name = "NetListUC"
        Me.NetListUC.Size = New System.Drawing.Size(1004, 43)
        Me.NetListUC.TabIndex = 36
        '
        'ExternalPortUC
        '
        Me.ExternalPortUC.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.ExternalPortUC.BackColor = System.Drawing.Color.White
        Me.ExternalPortUC.ColumnHeaderVisible = True
        Me.ExternalPortUC.ControlHeaderText = "External Ports"
        Me.ExternalPortUC.Dock = System.Windows.Forms.DockStyle.Top
        Me.ExternalPortUC.IsSubSection = False
        Me.ExternalPortUC.IssuesFound = False
        Me.ExternalPortUC.Location = New System.Drawing.Point(0, 58)
        Me.ExternalPortUC.Margin = New System.Windows.Forms.Padding(4)
        Me.ExternalPortUC.Name = "ExternalPortUC"
        Me.ExternalPortUC.Size = New System.Drawing.Size(1004, 43)
        Me.ExternalPortUC.TabIndex = 35
        '
        'ComponentUC
        '
        Me.ComponentUC.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.ComponentUC.BackColor = System.Drawing.Color.White
        Me.ComponentUC.ColumnHeaderVisible = True
        Me.ComponentUC.ControlHeaderText = "Components"
        Me.ComponentUC.Dock = System.Windows.Forms.DockStyle.Top
        Me.ComponentUC.IsSubSection = False
        Me.ComponentUC.IssuesFound = False
        Me.ComponentUC.Location = New System.Drawing.Point(0, 0)
        Me.ComponentUC.Margin = New System.Windows.Forms.Padding(4)
        Me.ComponentUC.Name = "ComponentUC"
        Me.ComponentUC.NoOfPort = 0
        Me.ComponentUC.Size = New System.Drawing.Size(1004, 58)
        Me.ComponentUC.TabIndex = 34
        '
        'grpReport
        '
        Me.grpReport.BackColor = System.Drawing.SystemColors.Control
        Me.grpReport.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.grpReport.Caption = "Report"
        Me.grpReport.CaptionBackColor = System.Drawing.SystemColors.AppWorkspace
        Me.grpReport.Expanded = True
        Me.grpReport.GroupBackColor = System.Drawing.SystemColors.Control
        Me.grpReport.HideIcon = True
        Me.grpReport.Location = New System.Drawing.Point(1012, 413)
        Me.grpReport.Margin = New System.Windows.Forms.Padding(0)
        Me.grpReport.Name = "grpReport"
        Me.grpReport.Size = New System.Drawing.Size(226, 137)
        Me.grpReport.TabIndex = 4
        Me.grpReport.Visible = False
        '
        'btnSave
        '
        Me.btnSave.AccessibleName = "btnSave"
        '
        'btnView
        '
        Me.btnView.AccessibleName = "btnView"
        '
        'PanelMain
        '
        Me.PanelMain.AccessibleName = "PanelMain"
        '
        'Panel2
        '
        Me.Panel2.AccessibleName = "Panel2"
        '
        'cmdCancel
        '
        Me.cmdCancel.AccessibleName = "cmdCancel"
        '
        'LabelStatus1
        '
        Me.LabelStatus1.AccessibleName = "LabelStatus1"
        '
        'TextReport
        '
        Me.TextReport.AccessibleName = "TextReport"
        '
        'ProgressBar1
        '
        Me.ProgressBar1.AccessibleName = "ProgressBar1"
        '
        'lblHeader
        '
        Me.lblHeader.AccessibleName = "lblHeader"
        '
        'NetListUC
        '
        Me.NetListUC.AccessibleName = "NetListUC"
        '
        'ExternalPortUC
        '
        Me.ExternalPortUC.AccessibleName = "ExternalPortUC"
        '
        'ComponentUC
        '
        Me.ComponentUC.AccessibleName = "ComponentUC"
        '
        'grpReport
        '
        Me.grpReport.AccessibleName = "grpReport"
        '
        'frmCheckDesign4Schematic
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(120.0!, 120.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(1014, 695)
        Me.Controls.Add(Me.PanelMain)
        Me.Controls.Add(Me.lblHeader)
        Me.Controls.Add(Me.grpReport)
        Me.Controls.Add(Me.Panel2)
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(922, 742)
        Me.Name = "frmCheckDesign4Schematic"
        Me.Padding = New System.Windows.Forms.Padding(5)
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show
        Me.Text = "Export to MDTools Report"
        Me.PanelMain.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Public WithEvents CommonDialog1Save As System.Windows.Forms.SaveFileDialog
    Public WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents grpReport As DrameTix.CollapsibleGroupBox
    Friend WithEvents PanelMain As System.Windows.Forms.Panel
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents LabelStatus1 As System.Windows.Forms.Label
    Friend WithEvents TextReport As System.Windows.Forms.RichTextBox
    Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
    Friend WithEvents NetListUC As DrameTix.ShowReportUserControl1
    Friend WithEvents ExternalPortUC As DrameTix.ShowReportUserControl
    Friend WithEvents ComponentUC As DrameTix.ShowComponentReportUserControl
    Public WithEvents btnSave As System.Windows.Forms.Button
    Public WithEvents btnView As System.Windows.Forms.Button
    Friend WithEvents lblHeader As System.Windows.Forms.Label
End Class

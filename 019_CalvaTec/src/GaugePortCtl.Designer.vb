<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class GaugePortCtl
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(GaugePortCtl))
        Me.PanelClose = New System.Windows.Forms.Panel()
        Me.CmbClosePort = New System.Windows.Forms.ComboBox()
        Me.PanelOpen = New System.Windows.Forms.Panel()
        Me.CmbOpenPort = New System.Windows.Forms.ComboBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.LblUnitConnDst = New System.Windows.Forms.Label()
        Me.LblUnitDstFrmPort = New System.Windows.Forms.Label()
        Me.TxtConnDist = New System.Windows.Forms.TextBox()
        Me.TxtDstfrmPort = New System.Windows.Forms.TextBox()
        Me.LblExPortConnDist = New System.Windows.Forms.Label()
        Me.LblExPortDistFMainport = New System.Windows.Forms.Label()
        Me.GroupLineGauge = New HyDrawControls.GroupLine()
        Me.PictureBox2 = New System.Windows.Forms.PictureBox()
        Me.LblPrefix = New System.Windows.Forms.Label()
        Me.TxtGaugePrefix = New System.Windows.Forms.TextBox()
        Me.GroupLine7 = New HyDrawControls.GroupLine()
        Me.cmbGaugePortSize = New System.Windows.Forms.ComboBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.cmbGaugePortType = New System.Windows.Forms.ComboBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.SplitButtonImages = New System.Windows.Forms.ImageList(Me.components)
        Me.ClosePortUserControl = New CalvaTec.PortUserControl()
        Me.OpenPortUserControl = New CalvaTec.PortUserControl()
        Me.GroupLine1 = New HyDrawControls.GroupLine()
        Me.PanelClose.SuspendLayout()
        Me.PanelOpen.SuspendLayout()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'PanelClose
        '
        Me.PanelClose.AccessibleName = "PanelClose"
        Me.PanelClose.Controls.Add(Me.CmbClosePort)
        Me.PanelClose.Location = New System.Drawing.Point(150, 387)
        Me.PanelClose.Name = "PanelClose"
        Me.PanelClose.Size = New System.Drawing.Size(83, 37)
        Me.PanelClose.TabIndex = 107
        Me.PanelClose.Visible = False
        '
        'CmbClosePort
        '
        Me.CmbClosePort.AccessibleName = "CmbClosePort"
        Me.CmbClosePort.BackColor = System.Drawing.SystemColors.Control
        Me.CmbClosePort.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CmbClosePort.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.CmbClosePort.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CmbClosePort.DropDownWidth = 85
        Me.CmbClosePort.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.CmbClosePort.FormattingEnabled = True
        Me.CmbClosePort.Location = New System.Drawing.Point(0, 0)
        Me.CmbClosePort.Margin = New System.Windows.Forms.Padding(10)
        Me.CmbClosePort.Name = "CmbClosePort"
        Me.CmbClosePort.Size = New System.Drawing.Size(83, 21)
        Me.CmbClosePort.TabIndex = 80
        '
        'PanelOpen
        '
        Me.PanelOpen.AccessibleName = "PanelOpen"
        Me.PanelOpen.Controls.Add(Me.CmbOpenPort)
        Me.PanelOpen.Location = New System.Drawing.Point(8, 390)
        Me.PanelOpen.Margin = New System.Windows.Forms.Padding(0)
        Me.PanelOpen.Name = "PanelOpen"
        Me.PanelOpen.Size = New System.Drawing.Size(83, 37)
        Me.PanelOpen.TabIndex = 106
        Me.PanelOpen.Visible = False
        '
        'CmbOpenPort
        '
        Me.CmbOpenPort.AccessibleName = "CmbOpenPort"
        Me.CmbOpenPort.BackColor = System.Drawing.SystemColors.Control
        Me.CmbOpenPort.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CmbOpenPort.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.CmbOpenPort.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CmbOpenPort.DropDownWidth = 85
        Me.CmbOpenPort.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.CmbOpenPort.FormattingEnabled = True
        Me.CmbOpenPort.Location = New System.Drawing.Point(0, 0)
        Me.CmbOpenPort.Margin = New System.Windows.Forms.Padding(10)
        Me.CmbOpenPort.Name = "CmbOpenPort"
        Me.CmbOpenPort.Size = New System.Drawing.Size(83, 21)
        Me.CmbOpenPort.TabIndex = 79
        '
        'Label8
        '
        Me.Label8.AccessibleName = "Label8"
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(177, 193)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(46, 13)
        Me.Label8.TabIndex = 103
        Me.Label8.Text = "Plugged"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label7
        '
        Me.Label7.AccessibleName = "Label7"
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(4, 193)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(33, 13)
        Me.Label7.TabIndex = 102
        Me.Label7.Text = "Open"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LblUnitConnDst
        '
        Me.LblUnitConnDst.AccessibleName = "LblUnitConnDst"
        Me.LblUnitConnDst.AutoSize = True
        Me.LblUnitConnDst.Location = New System.Drawing.Point(469, 86)
        Me.LblUnitConnDst.Name = "LblUnitConnDst"
        Me.LblUnitConnDst.Size = New System.Drawing.Size(27, 13)
        Me.LblUnitConnDst.TabIndex = 95
        Me.LblUnitConnDst.Text = "inch"
        '
        'LblUnitDstFrmPort
        '
        Me.LblUnitDstFrmPort.AccessibleName = "LblUnitDstFrmPort"
        Me.LblUnitDstFrmPort.AutoSize = True
        Me.LblUnitDstFrmPort.Location = New System.Drawing.Point(469, 41)
        Me.LblUnitDstFrmPort.Name = "LblUnitDstFrmPort"
        Me.LblUnitDstFrmPort.Size = New System.Drawing.Size(27, 13)
        Me.LblUnitDstFrmPort.TabIndex = 96
        Me.LblUnitDstFrmPort.Text = "inch"
        '
        'TxtConnDist
        '
        Me.TxtConnDist.AccessibleName = "TxtConnDist"
        Me.TxtConnDist.Location = New System.Drawing.Point(330, 83)
        Me.TxtConnDist.MaxLength = 10
        Me.TxtConnDist.Name = "TxtConnDist"
        Me.TxtConnDist.Size = New System.Drawing.Size(135, 20)
        Me.TxtConnDist.TabIndex = 94
        '
        'TxtDstfrmPort
        '
        Me.TxtDstfrmPort.AccessibleName = "TxtDstfrmPort"
        Me.TxtDstfrmPort.Location = New System.Drawing.Point(330, 38)
        Me.TxtDstfrmPort.MaxLength = 10
        Me.TxtDstfrmPort.Name = "TxtDstfrmPort"
        Me.TxtDstfrmPort.Size = New System.Drawing.Size(135, 20)
        Me.TxtDstfrmPort.TabIndex = 93
        '
        'LblExPortConnDist
        '
        Me.LblExPortConnDist.AccessibleName = "LblExPortConnDist"
        Me.LblExPortConnDist.AutoSize = True
        Me.LblExPortConnDist.Location = New System.Drawing.Point(328, 67)
        Me.LblExPortConnDist.Name = "LblExPortConnDist"
        Me.LblExPortConnDist.Size = New System.Drawing.Size(120, 13)
        Me.LblExPortConnDist.TabIndex = 91
        Me.LblExPortConnDist.Text = "Connection distance (Y)"
        '
        'LblExPortDistFMainport
        '
        Me.LblExPortDistFMainport.AccessibleName = "LblExPortDistFMainport"
        Me.LblExPortDistFMainport.AutoSize = True
        Me.LblExPortDistFMainport.Location = New System.Drawing.Point(327, 20)
        Me.LblExPortDistFMainport.Name = "LblExPortDistFMainport"
        Me.LblExPortDistFMainport.Size = New System.Drawing.Size(134, 13)
        Me.LblExPortDistFMainport.TabIndex = 92
        Me.LblExPortDistFMainport.Text = "Distance from main port (X)"
        '
        'GroupLineGauge
        '
        Me.GroupLineGauge.AccessibleName = "GroupLineGauge"
        Me.GroupLineGauge.Caption = "Location"
        Me.GroupLineGauge.LineColor = System.Drawing.Color.DarkGray
        Me.GroupLineGauge.Location = New System.Drawing.Point(327, 0)
        Me.GroupLineGauge.Margin = New System.Windows.Forms.Padding(0)
        Me.GroupLineGauge.Name = "GroupLineGauge"
        Me.GroupLineGauge.Size = New System.Drawing.Size(289, 19)
        Me.GroupLineGauge.TabIndex = 90
        Me.GroupLineGauge.TabStop = False
        Me.GroupLineGauge.TextColor = System.Drawing.SystemColors.ActiveCaptionText
        '
        'PictureBox2
        '
        Me.PictureBox2.AccessibleName = "PictureBox2"
        Me.PictureBox2.Image = CType(resources.GetObject("PictureBox2.Image"), System.Drawing.Image)
        Me.PictureBox2.Location = New System.Drawing.Point(505, 36)
        Me.PictureBox2.Name = "PictureBox2"
        Me.PictureBox2.Size = New System.Drawing.Size(65, 59)
        Me.PictureBox2.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.PictureBox2.TabIndex = 97
        Me.PictureBox2.TabStop = False
        '
        'LblPrefix
        '
        Me.LblPrefix.AccessibleName = "LblPrefix"
        Me.LblPrefix.Location = New System.Drawing.Point(4, 112)
        Me.LblPrefix.Name = "LblPrefix"
        Me.LblPrefix.Size = New System.Drawing.Size(33, 12)
        Me.LblPrefix.TabIndex = 117
        Me.LblPrefix.Text = "Prefix"
        '
        'TxtGaugePrefix
        '
        Me.TxtGaugePrefix.AccessibleName = "TxtGaugePrefix"
        Me.TxtGaugePrefix.Location = New System.Drawing.Point(6, 128)
        Me.TxtGaugePrefix.MaxLength = 10
        Me.TxtGaugePrefix.Name = "TxtGaugePrefix"
        Me.TxtGaugePrefix.Size = New System.Drawing.Size(117, 20)
        Me.TxtGaugePrefix.TabIndex = 116
        Me.TxtGaugePrefix.Text = "G"
        '
        'GroupLine7
        '
        Me.GroupLine7.AccessibleName = "GroupLine7"
        Me.GroupLine7.Caption = "Configuration"
        Me.GroupLine7.LineColor = System.Drawing.Color.DarkGray
        Me.GroupLine7.Location = New System.Drawing.Point(4, 0)
        Me.GroupLine7.Margin = New System.Windows.Forms.Padding(0)
        Me.GroupLine7.Name = "GroupLine7"
        Me.GroupLine7.Size = New System.Drawing.Size(286, 19)
        Me.GroupLine7.TabIndex = 115
        Me.GroupLine7.TabStop = False
        Me.GroupLine7.TextColor = System.Drawing.SystemColors.ActiveCaptionText
        '
        'cmbGaugePortSize
        '
        Me.cmbGaugePortSize.AccessibleName = "cmbGaugePortSize"
        Me.cmbGaugePortSize.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbGaugePortSize.FormattingEnabled = True
        Me.cmbGaugePortSize.Location = New System.Drawing.Point(6, 83)
        Me.cmbGaugePortSize.Name = "cmbGaugePortSize"
        Me.cmbGaugePortSize.Size = New System.Drawing.Size(222, 21)
        Me.cmbGaugePortSize.TabIndex = 114
        '
        'Label5
        '
        Me.Label5.AccessibleName = "Label5"
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(4, 67)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(27, 13)
        Me.Label5.TabIndex = 113
        Me.Label5.Text = "Size"
        '
        'cmbGaugePortType
        '
        Me.cmbGaugePortType.AccessibleName = "cmbGaugePortType"
        Me.cmbGaugePortType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbGaugePortType.FormattingEnabled = True
        Me.cmbGaugePortType.Location = New System.Drawing.Point(6, 38)
        Me.cmbGaugePortType.Name = "cmbGaugePortType"
        Me.cmbGaugePortType.Size = New System.Drawing.Size(222, 21)
        Me.cmbGaugePortType.TabIndex = 112
        '
        'Label6
        '
        Me.Label6.AccessibleName = "Label6"
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(4, 20)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(31, 13)
        Me.Label6.TabIndex = 111
        Me.Label6.Text = "Type"
        '
        'SplitButtonImages
        '
        Me.SplitButtonImages.ImageStream = CType(resources.GetObject("SplitButtonImages.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.SplitButtonImages.TransparentColor = System.Drawing.Color.Transparent
        Me.SplitButtonImages.Images.SetKeyName(0, "Arrow.gif")
        '
        'ClosePortUserControl
        '
        Me.ClosePortUserControl.Location = New System.Drawing.Point(179, 212)
        Me.ClosePortUserControl.MaximumSize = New System.Drawing.Size(222, 170)
        Me.ClosePortUserControl.MinimumSize = New System.Drawing.Size(80, 75)
        Me.ClosePortUserControl.Name = "ClosePortUserControl"
        Me.ClosePortUserControl.Size = New System.Drawing.Size(222, 170)
        Me.ClosePortUserControl.TabIndex = 119
        '
        'OpenPortUserControl
        '
        Me.OpenPortUserControl.AccessibleName = "OpenPortUserControl"
        Me.OpenPortUserControl.Location = New System.Drawing.Point(5, 212)
        Me.OpenPortUserControl.MaximumSize = New System.Drawing.Size(222, 170)
        Me.OpenPortUserControl.MinimumSize = New System.Drawing.Size(80, 75)
        Me.OpenPortUserControl.Name = "OpenPortUserControl"
        Me.OpenPortUserControl.Size = New System.Drawing.Size(80, 170)
        Me.OpenPortUserControl.TabIndex = 118
        '
        'GroupLine1
        '
        Me.GroupLine1.AccessibleName = "GroupLine7"
        Me.GroupLine1.Caption = "Symbol"
        Me.GroupLine1.LineColor = System.Drawing.Color.DarkGray
        Me.GroupLine1.Location = New System.Drawing.Point(4, 173)
        Me.GroupLine1.Margin = New System.Windows.Forms.Padding(0)
        Me.GroupLine1.Name = "GroupLine1"
        Me.GroupLine1.Size = New System.Drawing.Size(286, 19)
        Me.GroupLine1.TabIndex = 120
        Me.GroupLine1.TabStop = False
        Me.GroupLine1.TextColor = System.Drawing.SystemColors.ActiveCaptionText
        '
        'GaugePortCtl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.Controls.Add(Me.ClosePortUserControl)
        Me.Controls.Add(Me.OpenPortUserControl)
        Me.Controls.Add(Me.GroupLine1)
        Me.Controls.Add(Me.LblPrefix)
        Me.Controls.Add(Me.TxtGaugePrefix)
        Me.Controls.Add(Me.GroupLine7)
        Me.Controls.Add(Me.cmbGaugePortSize)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.cmbGaugePortType)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.PanelClose)
        Me.Controls.Add(Me.PanelOpen)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.LblUnitConnDst)
        Me.Controls.Add(Me.LblUnitDstFrmPort)
        Me.Controls.Add(Me.TxtConnDist)
        Me.Controls.Add(Me.TxtDstfrmPort)
        Me.Controls.Add(Me.LblExPortConnDist)
        Me.Controls.Add(Me.LblExPortDistFMainport)
        Me.Controls.Add(Me.GroupLineGauge)
        Me.Controls.Add(Me.PictureBox2)
        Me.Controls.Add(Me.Label8)
        Me.Name = "GaugePortCtl"
        Me.Size = New System.Drawing.Size(625, 449)
        Me.PanelClose.ResumeLayout(False)
        Me.PanelOpen.ResumeLayout(False)
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents PanelClose As System.Windows.Forms.Panel
    Friend WithEvents CmbClosePort As System.Windows.Forms.ComboBox
    Friend WithEvents PanelOpen As System.Windows.Forms.Panel
    Friend WithEvents CmbOpenPort As System.Windows.Forms.ComboBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents LblUnitConnDst As System.Windows.Forms.Label
    Friend WithEvents LblUnitDstFrmPort As System.Windows.Forms.Label
    Friend WithEvents TxtConnDist As System.Windows.Forms.TextBox
    Friend WithEvents TxtDstfrmPort As System.Windows.Forms.TextBox
    Friend WithEvents LblExPortConnDist As System.Windows.Forms.Label
    Friend WithEvents LblExPortDistFMainport As System.Windows.Forms.Label
    Friend WithEvents GroupLineGauge As HyDrawControls.GroupLine
    Friend WithEvents PictureBox2 As System.Windows.Forms.PictureBox
    Friend WithEvents LblPrefix As System.Windows.Forms.Label
    Friend WithEvents TxtGaugePrefix As System.Windows.Forms.TextBox
    Friend WithEvents GroupLine7 As HyDrawControls.GroupLine
    Friend WithEvents cmbGaugePortSize As System.Windows.Forms.ComboBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents cmbGaugePortType As System.Windows.Forms.ComboBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Private WithEvents SplitButtonImages As System.Windows.Forms.ImageList
    Friend WithEvents ToolStripButton2 As System.Windows.Forms.ToolStripButton
    Friend WithEvents OpenPortUserControl As CalvaTec.PortUserControl
    Friend WithEvents ClosePortUserControl As CalvaTec.PortUserControl
    Friend WithEvents GroupLine1 As HyDrawControls.GroupLine
End Class

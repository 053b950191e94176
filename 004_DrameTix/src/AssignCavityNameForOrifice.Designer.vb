Imports VestLocalization
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AssignCavityNameForOrifice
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
        Me.OKBtn = New System.Windows.Forms.Button()
        Me.CancelBtn = New System.Windows.Forms.Button()
        Me.AllLibrariesRdBtn = New System.Windows.Forms.RadioButton()
        Me.LibRdBtn = New System.Windows.Forms.RadioButton()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.LibNmList = New System.Windows.Forms.ListBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.CavityList = New System.Windows.Forms.ListBox()
        Me.CavLbl = New System.Windows.Forms.Label()
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.ChkShowAll = New System.Windows.Forms.CheckBox()
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        Me.SuspendLayout()
        '
        'OKBtn
        '
        Me.OKBtn.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.OKBtn.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.OKBtn.Location = New System.Drawing.Point(138, 339)
        Me.OKBtn.Name = "OKBtn"
        Me.OKBtn.Size = New System.Drawing.Size(67, 25)
        Me.OKBtn.TabIndex = 4
        Me.OKBtn.Text = "OK"
        Me.OKBtn.UseVisualStyleBackColor = True
        '
        'CancelBtn
        '
        Me.CancelBtn.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.CancelBtn.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CancelBtn.Location = New System.Drawing.Point(211, 339)
        Me.CancelBtn.Name = "CancelBtn"
        Me.CancelBtn.Size = New System.Drawing.Size(67, 25)
        Me.CancelBtn.TabIndex = 5
        Me.CancelBtn.Text = "Cancel"
        Me.CancelBtn.UseVisualStyleBackColor = True
        '
        'AllLibrariesRdBtn
        '
        Me.AllLibrariesRdBtn.AutoSize = True
        Me.AllLibrariesRdBtn.Location = New System.Drawing.Point(204, 449)
        Me.AllLibrariesRdBtn.Name = "AllLibrariesRdBtn"
        Me.AllLibrariesRdBtn.Size = New System.Drawing.Size(78, 17)
        Me.AllLibrariesRdBtn.TabIndex = 6
        Me.AllLibrariesRdBtn.Text = "All Libraries"
        Me.AllLibrariesRdBtn.UseVisualStyleBackColor = True
        Me.AllLibrariesRdBtn.Visible = False
        '
        'LibRdBtn
        '
        Me.LibRdBtn.AutoSize = True
        Me.LibRdBtn.Location = New System.Drawing.Point(20, 432)
        Me.LibRdBtn.Name = "LibRdBtn"
        Me.LibRdBtn.Size = New System.Drawing.Size(178, 17)
        Me.LibRdBtn.TabIndex = 7
        Me.LibRdBtn.Text = "Libraries for selected component"
        Me.LibRdBtn.UseVisualStyleBackColor = True
        Me.LibRdBtn.Visible = False
        '
        'Label2
        '
        Me.Label2.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label2.AutoSize = True
        Me.Label2.ForeColor = System.Drawing.Color.Navy
        Me.Label2.Location = New System.Drawing.Point(7, 315)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(345, 13)
        Me.Label2.TabIndex = 10
        Me.Label2.Text = "Note: This is a solenoid valve.  You have to manually assign the outline." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        '
        'LibNmList
        '
        Me.LibNmList.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.LibNmList.FormattingEnabled = True
        Me.LibNmList.HorizontalScrollbar = True
        Me.LibNmList.Location = New System.Drawing.Point(6, 21)
        Me.LibNmList.Name = "LibNmList"
        Me.LibNmList.Size = New System.Drawing.Size(196, 251)
        Me.LibNmList.Sorted = True
        Me.LibNmList.TabIndex = 0
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(3, 3)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(46, 13)
        Me.Label1.TabIndex = 8
        Me.Label1.Text = "Libraries"
        '
        'CavityList
        '
        Me.CavityList.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.CavityList.FormattingEnabled = True
        Me.CavityList.HorizontalScrollbar = True
        Me.CavityList.Location = New System.Drawing.Point(213, 22)
        Me.CavityList.Name = "CavityList"
        Me.CavityList.Size = New System.Drawing.Size(196, 251)
        Me.CavityList.Sorted = True
        Me.CavityList.TabIndex = 1
        '
        'CavLbl
        '
        Me.CavLbl.AutoSize = True
        Me.CavLbl.Location = New System.Drawing.Point(210, 3)
        Me.CavLbl.Name = "CavLbl"
        Me.CavLbl.Size = New System.Drawing.Size(47, 13)
        Me.CavLbl.TabIndex = 3
        Me.CavLbl.Text = " Cavities"
        '
        'SplitContainer1
        '
        Me.SplitContainer1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SplitContainer1.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.SplitContainer1.Location = New System.Drawing.Point(1, 2)
        Me.SplitContainer1.Name = "SplitContainer1"
        Me.SplitContainer1.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SplitContainer1.Panel1Collapsed
        '
        Me.SplitContainer1.Panel1Collapsed = True
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.Controls.Add(Me.CavLbl)
        Me.SplitContainer1.Panel2.Controls.Add(Me.CavityList)
        Me.SplitContainer1.Panel2.Controls.Add(Me.Label1)
        Me.SplitContainer1.Panel2.Controls.Add(Me.LibNmList)
        Me.SplitContainer1.Size = New System.Drawing.Size(410, 285)
        Me.SplitContainer1.SplitterDistance = 36
        Me.SplitContainer1.TabIndex = 11
        '
        'ChkShowAll
        '
        Me.ChkShowAll.AutoSize = True
        Me.ChkShowAll.Location = New System.Drawing.Point(7, 292)
        Me.ChkShowAll.Name = "ChkShowAll"
        Me.ChkShowAll.Size = New System.Drawing.Size(106, 17)
        Me.ChkShowAll.TabIndex = 12
        Me.ChkShowAll.Text = "Show all Cavities"
        Me.ChkShowAll.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.ChkShowAll.UseVisualStyleBackColor = True
        '
        'CancelBtn
        '
        Me.CancelBtn.AccessibleName = "CancelBtn"
        '
        'AllLibrariesRdBtn
        '
        Me.AllLibrariesRdBtn.AccessibleName = "AllLibrariesRdBtn"
        '
        'LibRdBtn
        '
        Me.LibRdBtn.AccessibleName = "LibRdBtn"
        '
        'Label2
        '
        Me.Label2.AccessibleName = "Label2"
        '
        'LibNmList
        '
        Me.LibNmList.AccessibleName = "LibNmList"
        '
        'Label1
        '
        Me.Label1.AccessibleName = "Label1"
        '
        'CavityList
        '
        Me.CavityList.AccessibleName = "CavityList"
        '
        'CavLbl
        '
        Me.CavLbl.AccessibleName = "CavLbl"
        '
        'SplitContainer1
        '
        Me.SplitContainer1.AccessibleName = "SplitContainer1"
        '
        'ChkShowAll
        '
        Me.ChkShowAll.AccessibleName = "ChkShowAll"
        '
        'AssignCavityNameForOrifice
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(416, 376)
        Me.Controls.Add(Me.ChkShowAll)
        Me.Controls.Add(Me.SplitContainer1)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.LibRdBtn)
        Me.Controls.Add(Me.AllLibrariesRdBtn)
        Me.Controls.Add(Me.CancelBtn)
        Me.Controls.Add(Me.OKBtn)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "AssignCavityNameForOrifice"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Assign Cavity"
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        Me.SplitContainer1.Panel2.PerformLayout()
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents OKBtn As System.Windows.Forms.Button
    Friend WithEvents CancelBtn As System.Windows.Forms.Button
    Friend WithEvents AllLibrariesRdBtn As System.Windows.Forms.RadioButton
    Friend WithEvents LibRdBtn As System.Windows.Forms.RadioButton
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents LibNmList As System.Windows.Forms.ListBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents CavityList As System.Windows.Forms.ListBox
    Friend WithEvents CavLbl As System.Windows.Forms.Label
    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    Friend WithEvents ChkShowAll As System.Windows.Forms.CheckBox
End Class

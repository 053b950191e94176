<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AssignCavityName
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
        Me.LibNmList = New System.Windows.Forms.ListBox
        Me.CavityList = New System.Windows.Forms.ListBox
        Me.CavLbl = New System.Windows.Forms.Label
        Me.OKBtn = New System.Windows.Forms.Button
        Me.CancelBtn = New System.Windows.Forms.Button
        Me.AllLibrariesRdBtn = New System.Windows.Forms.RadioButton
        Me.LibRdBtn = New System.Windows.Forms.RadioButton
        Me.Label1 = New System.Windows.Forms.Label
        Me.CheckBox1 = New System.Windows.Forms.CheckBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        Me.SuspendLayout()
        '
        'LibNmList
        '
        Me.LibNmList.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.LibNmList.FormattingEnabled = True
        Me.LibNmList.HorizontalScrollbar = True
        Me.LibNmList.Location = New System.Drawing.Point(6, 25)
        Me.LibNmList.Name = "LibNmList"
        Me.LibNmList.Size = New System.Drawing.Size(210, 212)
        Me.LibNmList.Sorted = True
        Me.LibNmList.TabIndex = 0
        '
        'CavityList
        '
        Me.CavityList.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.CavityList.FormattingEnabled = True
        Me.CavityList.HorizontalScrollbar = True
        Me.CavityList.Location = New System.Drawing.Point(223, 25)
        Me.CavityList.Name = "CavityList"
        Me.CavityList.Size = New System.Drawing.Size(210, 212)
        Me.CavityList.Sorted = True
        Me.CavityList.TabIndex = 1
        '
        'CavLbl
        '
        Me.CavLbl.AutoSize = True
        Me.CavLbl.Location = New System.Drawing.Point(218, 5)
        Me.CavLbl.Name = "CavLbl"
        Me.CavLbl.Size = New System.Drawing.Size(47, 13)
        Me.CavLbl.TabIndex = 3
        Me.CavLbl.Text = " Cavities"
        '
        'OKBtn
        '
        Me.OKBtn.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.OKBtn.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.OKBtn.Location = New System.Drawing.Point(146, 354)
        Me.OKBtn.Name = "OKBtn"
        Me.OKBtn.Size = New System.Drawing.Size(75, 25)
        Me.OKBtn.TabIndex = 4
        Me.OKBtn.Text = "OK"
        Me.OKBtn.UseVisualStyleBackColor = True
        '
        'CancelBtn
        '
        Me.CancelBtn.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.CancelBtn.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CancelBtn.Location = New System.Drawing.Point(228, 354)
        Me.CancelBtn.Name = "CancelBtn"
        Me.CancelBtn.Size = New System.Drawing.Size(75, 25)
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
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(3, 5)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(46, 13)
        Me.Label1.TabIndex = 8
        Me.Label1.Text = "Libraries"
        '
        'CheckBox1
        '
        Me.CheckBox1.AutoSize = True
        Me.CheckBox1.Location = New System.Drawing.Point(7, 302)
        Me.CheckBox1.Name = "CheckBox1"
        Me.CheckBox1.Size = New System.Drawing.Size(106, 17)
        Me.CheckBox1.TabIndex = 9
        Me.CheckBox1.Text = "Show all Cavities"
        Me.CheckBox1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.CheckBox1.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label2.ForeColor = System.Drawing.Color.Navy
        Me.Label2.Location = New System.Drawing.Point(7, 322)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(436, 26)
        Me.Label2.TabIndex = 10
        Me.Label2.Text = "Note: This is a solenoid valve.  You have to manually assign the outline." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        '
        'Label3
        '
        Me.Label3.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label3.ForeColor = System.Drawing.Color.Navy
        Me.Label3.Location = New System.Drawing.Point(5, 3)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(434, 42)
        Me.Label3.TabIndex = 10
        Me.Label3.Text = "Symbol has 4 ports and 4 port cavities are displayed. Click Show All to display a" & _
            "ll the cavities." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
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
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.Label3)
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.Controls.Add(Me.CavLbl)
        Me.SplitContainer1.Panel2.Controls.Add(Me.CavityList)
        Me.SplitContainer1.Panel2.Controls.Add(Me.Label1)
        Me.SplitContainer1.Panel2.Controls.Add(Me.LibNmList)
        Me.SplitContainer1.Size = New System.Drawing.Size(442, 294)
        Me.SplitContainer1.SplitterDistance = 46
        Me.SplitContainer1.TabIndex = 11
        '
        'CavityList
        '
        Me.CavityList.AccessibleName = "CavityList"
        '
        'CavLbl
        '
        Me.CavLbl.AccessibleName = "CavLbl"
        '
        'OKBtn
        '
        Me.OKBtn.AccessibleName = "OKBtn"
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
        'Label1
        '
        Me.Label1.AccessibleName = "Label1"
        '
        'CheckBox1
        '
        Me.CheckBox1.AccessibleName = "CheckBox1"
        '
        'Label2
        '
        Me.Label2.AccessibleName = "Label2"
        '
        'Label3
        '
        Me.Label3.AccessibleName = "Label3"
        '
        'SplitContainer1
        '
        Me.SplitContainer1.AccessibleName = "SplitContainer1"
        '
        'AssignCavityName
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(448, 385)
        Me.Controls.Add(Me.SplitContainer1)
        Me.Controls.Add(Me.CheckBox1)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.LibRdBtn)
        Me.Controls.Add(Me.AllLibrariesRdBtn)
        Me.Controls.Add(Me.CancelBtn)
        Me.Controls.Add(Me.OKBtn)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "AssignCavityName"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Assign Cavity"
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        Me.SplitContainer1.Panel2.PerformLayout()
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents LibNmList As System.Windows.Forms.ListBox
    Friend WithEvents CavityList As System.Windows.Forms.ListBox
    Friend WithEvents CavLbl As System.Windows.Forms.Label
    Friend WithEvents OKBtn As System.Windows.Forms.Button
    Friend WithEvents CancelBtn As System.Windows.Forms.Button
    Friend WithEvents AllLibrariesRdBtn As System.Windows.Forms.RadioButton
    Friend WithEvents LibRdBtn As System.Windows.Forms.RadioButton
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents CheckBox1 As System.Windows.Forms.CheckBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
End Class

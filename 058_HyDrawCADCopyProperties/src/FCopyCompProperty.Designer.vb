<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FCopyCompProperty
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
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.chkDesignNote = New System.Windows.Forms.CheckBox()
        Me.GroupLine4 = New HyDrawControls.GroupLine()
        Me.ChkLinkCAD = New System.Windows.Forms.CheckBox()
        Me.ChkLinkDocs = New System.Windows.Forms.CheckBox()
        Me.GroupLine1 = New HyDrawControls.GroupLine()
        Me.ChkAccessories = New System.Windows.Forms.CheckBox()
        Me.GroupLine3 = New HyDrawControls.GroupLine()
        Me.GroupLine2 = New HyDrawControls.GroupLine()
        Me.BtnDAll = New System.Windows.Forms.Button()
        Me.BtnMAll = New System.Windows.Forms.Button()
        Me.CheckedListDesignData = New System.Windows.Forms.CheckedListBox()
        Me.CheckedListModelData = New System.Windows.Forms.CheckedListBox()
        Me.CmdCancel = New System.Windows.Forms.Button()
        Me.CmdOk = New System.Windows.Forms.Button()
        Me.Panel4 = New System.Windows.Forms.Panel()
        Me.Panel2.SuspendLayout()
        Me.Panel4.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel2
        '
        Me.Panel2.AccessibleName = "Panel2"
        Me.Panel2.Controls.Add(Me.chkDesignNote)
        Me.Panel2.Controls.Add(Me.GroupLine4)
        Me.Panel2.Controls.Add(Me.ChkLinkCAD)
        Me.Panel2.Controls.Add(Me.ChkLinkDocs)
        Me.Panel2.Controls.Add(Me.GroupLine1)
        Me.Panel2.Controls.Add(Me.ChkAccessories)
        Me.Panel2.Controls.Add(Me.GroupLine3)
        Me.Panel2.Controls.Add(Me.GroupLine2)
        Me.Panel2.Controls.Add(Me.BtnDAll)
        Me.Panel2.Controls.Add(Me.BtnMAll)
        Me.Panel2.Controls.Add(Me.CheckedListDesignData)
        Me.Panel2.Controls.Add(Me.CheckedListModelData)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel2.Location = New System.Drawing.Point(0, 0)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(403, 358)
        Me.Panel2.TabIndex = 11
        '
        'chkDesignNote
        '
        Me.chkDesignNote.AccessibleName = "chkDesignNote"
        Me.chkDesignNote.AutoSize = True
        Me.chkDesignNote.Checked = True
        Me.chkDesignNote.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkDesignNote.Location = New System.Drawing.Point(215, 211)
        Me.chkDesignNote.Name = "chkDesignNote"
        Me.chkDesignNote.Size = New System.Drawing.Size(90, 17)
        Me.chkDesignNote.TabIndex = 17
        Me.chkDesignNote.Text = "Design Notes"
        Me.chkDesignNote.UseVisualStyleBackColor = True
        '
        'GroupLine4
        '
        Me.GroupLine4.AccessibleName = "GroupLine4"
        Me.GroupLine4.Caption = "Linked data"
        Me.GroupLine4.LineColor = System.Drawing.Color.DarkGray
        Me.GroupLine4.Location = New System.Drawing.Point(215, 280)
        Me.GroupLine4.Margin = New System.Windows.Forms.Padding(0)
        Me.GroupLine4.Name = "GroupLine4"
        Me.GroupLine4.Size = New System.Drawing.Size(164, 17)
        Me.GroupLine4.TabIndex = 14
        Me.GroupLine4.TextColor = System.Drawing.SystemColors.ActiveCaption
        '
        'ChkLinkCAD
        '
        Me.ChkLinkCAD.AccessibleName = "ChkLinkCAD"
        Me.ChkLinkCAD.AutoSize = True
        Me.ChkLinkCAD.Checked = True
        Me.ChkLinkCAD.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ChkLinkCAD.Location = New System.Drawing.Point(228, 329)
        Me.ChkLinkCAD.Name = "ChkLinkCAD"
        Me.ChkLinkCAD.Size = New System.Drawing.Size(69, 17)
        Me.ChkLinkCAD.TabIndex = 15
        Me.ChkLinkCAD.Text = "CAD files"
        Me.ChkLinkCAD.UseVisualStyleBackColor = True
        '
        'ChkLinkDocs
        '
        Me.ChkLinkDocs.AccessibleName = "ChkLinkDocs"
        Me.ChkLinkDocs.AutoSize = True
        Me.ChkLinkDocs.Checked = True
        Me.ChkLinkDocs.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ChkLinkDocs.Location = New System.Drawing.Point(228, 308)
        Me.ChkLinkDocs.Name = "ChkLinkDocs"
        Me.ChkLinkDocs.Size = New System.Drawing.Size(80, 17)
        Me.ChkLinkDocs.TabIndex = 16
        Me.ChkLinkDocs.Text = "Documents"
        Me.ChkLinkDocs.UseVisualStyleBackColor = True
        '
        'GroupLine1
        '
        Me.GroupLine1.AccessibleName = "GroupLine1"
        Me.GroupLine1.Caption = "Accessories"
        Me.GroupLine1.LineColor = System.Drawing.Color.DarkGray
        Me.GroupLine1.Location = New System.Drawing.Point(215, 233)
        Me.GroupLine1.Margin = New System.Windows.Forms.Padding(0)
        Me.GroupLine1.Name = "GroupLine1"
        Me.GroupLine1.Size = New System.Drawing.Size(164, 16)
        Me.GroupLine1.TabIndex = 12
        Me.GroupLine1.TextColor = System.Drawing.SystemColors.ActiveCaption
        '
        'ChkAccessories
        '
        Me.ChkAccessories.AccessibleName = "ChkAccessories"
        Me.ChkAccessories.AutoSize = True
        Me.ChkAccessories.Checked = True
        Me.ChkAccessories.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ChkAccessories.Location = New System.Drawing.Point(228, 257)
        Me.ChkAccessories.Name = "ChkAccessories"
        Me.ChkAccessories.Size = New System.Drawing.Size(120, 17)
        Me.ChkAccessories.TabIndex = 13
        Me.ChkAccessories.Text = "Include accessories"
        Me.ChkAccessories.UseVisualStyleBackColor = True
        '
        'GroupLine3
        '
        Me.GroupLine3.AccessibleName = "GroupLine3"
        Me.GroupLine3.Caption = "Design requirements"
        Me.GroupLine3.LineColor = System.Drawing.Color.DarkGray
        Me.GroupLine3.Location = New System.Drawing.Point(215, 1)
        Me.GroupLine3.Margin = New System.Windows.Forms.Padding(0)
        Me.GroupLine3.Name = "GroupLine3"
        Me.GroupLine3.Size = New System.Drawing.Size(166, 16)
        Me.GroupLine3.TabIndex = 7
        Me.GroupLine3.TextColor = System.Drawing.SystemColors.ActiveCaption
        '
        'GroupLine2
        '
        Me.GroupLine2.AccessibleName = "GroupLine2"
        Me.GroupLine2.Caption = "Model Data"
        Me.GroupLine2.LineColor = System.Drawing.Color.DarkGray
        Me.GroupLine2.Location = New System.Drawing.Point(6, 1)
        Me.GroupLine2.Margin = New System.Windows.Forms.Padding(0)
        Me.GroupLine2.Name = "GroupLine2"
        Me.GroupLine2.Size = New System.Drawing.Size(194, 14)
        Me.GroupLine2.TabIndex = 6
        Me.GroupLine2.TextColor = System.Drawing.SystemColors.ActiveCaption
        '
        'BtnDAll
        '
        Me.BtnDAll.AccessibleName = "BtnDAll"
        Me.BtnDAll.Location = New System.Drawing.Point(284, 180)
        Me.BtnDAll.Name = "BtnDAll"
        Me.BtnDAll.Size = New System.Drawing.Size(97, 25)
        Me.BtnDAll.TabIndex = 4
        Me.BtnDAll.Tag = "0"
        Me.BtnDAll.Text = "None"
        Me.BtnDAll.UseVisualStyleBackColor = True
        '
        'BtnMAll
        '
        Me.BtnMAll.AccessibleName = "BtnMAll"
        Me.BtnMAll.Location = New System.Drawing.Point(107, 324)
        Me.BtnMAll.Name = "BtnMAll"
        Me.BtnMAll.Size = New System.Drawing.Size(93, 25)
        Me.BtnMAll.TabIndex = 3
        Me.BtnMAll.Tag = "0"
        Me.BtnMAll.Text = "None"
        Me.BtnMAll.UseVisualStyleBackColor = True
        '
        'CheckedListDesignData
        '
        Me.CheckedListDesignData.AccessibleName = "CheckedListDesignData"
        Me.CheckedListDesignData.FormattingEnabled = True
        Me.CheckedListDesignData.HorizontalScrollbar = True
        Me.CheckedListDesignData.Location = New System.Drawing.Point(215, 23)
        Me.CheckedListDesignData.Name = "CheckedListDesignData"
        Me.CheckedListDesignData.Size = New System.Drawing.Size(166, 154)
        Me.CheckedListDesignData.TabIndex = 8
        '
        'CheckedListModelData
        '
        Me.CheckedListModelData.AccessibleName = "CheckedListModelData"
        Me.CheckedListModelData.CheckOnClick = True
        Me.CheckedListModelData.FormattingEnabled = True
        Me.CheckedListModelData.HorizontalScrollbar = True
        Me.CheckedListModelData.Location = New System.Drawing.Point(6, 23)
        Me.CheckedListModelData.Name = "CheckedListModelData"
        Me.CheckedListModelData.Size = New System.Drawing.Size(194, 289)
        Me.CheckedListModelData.TabIndex = 7
        Me.CheckedListModelData.ThreeDCheckBoxes = True
        '
        'CmdCancel
        '
        Me.CmdCancel.AccessibleName = "CmdCancel"
        Me.CmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CmdCancel.Location = New System.Drawing.Point(324, 9)
        Me.CmdCancel.Name = "CmdCancel"
        Me.CmdCancel.Size = New System.Drawing.Size(75, 25)
        Me.CmdCancel.TabIndex = 1
        Me.CmdCancel.Text = "Cancel"
        Me.CmdCancel.UseVisualStyleBackColor = True
        '
        'CmdOk
        '
        Me.CmdOk.AccessibleName = "CmdOk"
        Me.CmdOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CmdOk.Location = New System.Drawing.Point(243, 9)
        Me.CmdOk.Name = "CmdOk"
        Me.CmdOk.Size = New System.Drawing.Size(75, 25)
        Me.CmdOk.TabIndex = 0
        Me.CmdOk.Text = "OK"
        Me.CmdOk.UseVisualStyleBackColor = True
        '
        'Panel4
        '
        Me.Panel4.AccessibleName = "Panel4"
        Me.Panel4.AutoSize = True
        Me.Panel4.Controls.Add(Me.CmdOk)
        Me.Panel4.Controls.Add(Me.CmdCancel)
        Me.Panel4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel4.Location = New System.Drawing.Point(0, 358)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(403, 41)
        Me.Panel4.TabIndex = 13
        '
        'FCopyCompProperty
        '
        Me.AcceptButton = Me.CmdOk
        Me.AccessibleName = "FCopyCompProperty"
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.CmdCancel
        Me.ClientSize = New System.Drawing.Size(403, 399)
        Me.Controls.Add(Me.Panel4)
        Me.Controls.Add(Me.Panel2)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Location = New System.Drawing.Point(1, 58)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FCopyCompProperty"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Copy Properties"
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.Panel4.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents BtnDAll As System.Windows.Forms.Button
    Friend WithEvents BtnMAll As System.Windows.Forms.Button
    Friend WithEvents CheckedListDesignData As System.Windows.Forms.CheckedListBox
    Friend WithEvents CheckedListModelData As System.Windows.Forms.CheckedListBox
    Friend WithEvents CmdCancel As System.Windows.Forms.Button
    Friend WithEvents CmdOk As System.Windows.Forms.Button
    Friend WithEvents Panel4 As System.Windows.Forms.Panel
    Friend WithEvents GroupLine3 As HyDrawControls.GroupLine
    Friend WithEvents GroupLine2 As HyDrawControls.GroupLine
    Friend WithEvents chkDesignNote As System.Windows.Forms.CheckBox
    Friend WithEvents GroupLine4 As HyDrawControls.GroupLine
    Friend WithEvents ChkLinkCAD As System.Windows.Forms.CheckBox
    Friend WithEvents ChkLinkDocs As System.Windows.Forms.CheckBox
    Friend WithEvents GroupLine1 As HyDrawControls.GroupLine
    Friend WithEvents ChkAccessories As System.Windows.Forms.CheckBox
End Class

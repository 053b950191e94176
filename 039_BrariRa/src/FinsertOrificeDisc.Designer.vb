<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FinsertOrificeDisc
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
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle5 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle6 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.ButCancel = New System.Windows.Forms.Button()
        Me.ButSave = New System.Windows.Forms.Button()
        Me.PanelLinkedSymbol = New System.Windows.Forms.Panel()
        Me.GroupLine2 = New HyDrawControls.GroupLine()
        Me.rbAllModels = New System.Windows.Forms.RadioButton()
        Me.rbLinkedModels = New System.Windows.Forms.RadioButton()
        Me.BOTTOMPanel = New System.Windows.Forms.Panel()
        Me.DataPanel = New System.Windows.Forms.Panel()
        Me.lblModelresult = New System.Windows.Forms.Label()
        Me.LVComp = New System.Windows.Forms.DataGridView()
        Me.GroupLine1 = New HyDrawControls.GroupLine()
        Me.SplitContainerMain = New System.Windows.Forms.SplitContainer()
        Me.ListViewSymbol = New System.Windows.Forms.ListView()
        Me.LblSymbolResult = New System.Windows.Forms.Label()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.PanelLinkedSymbol.SuspendLayout()
        Me.BOTTOMPanel.SuspendLayout()
        Me.DataPanel.SuspendLayout()
        CType(Me.LVComp, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SplitContainerMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainerMain.Panel1.SuspendLayout()
        Me.SplitContainerMain.Panel2.SuspendLayout()
        Me.SplitContainerMain.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'ButCancel
        '
        Me.ButCancel.AccessibleName = "ButCancel"
        Me.ButCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButCancel.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.ButCancel.Location = New System.Drawing.Point(436, 7)
        Me.ButCancel.Name = "ButCancel"
        Me.ButCancel.Size = New System.Drawing.Size(75, 25)
        Me.ButCancel.TabIndex = 13
        Me.ButCancel.Text = "Cancel"
        Me.ButCancel.UseVisualStyleBackColor = True
        '
        'ButSave
        '
        Me.ButSave.AccessibleName = "ButSave"
        Me.ButSave.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButSave.Enabled = False
        Me.ButSave.Location = New System.Drawing.Point(356, 7)
        Me.ButSave.Name = "ButSave"
        Me.ButSave.Size = New System.Drawing.Size(75, 25)
        Me.ButSave.TabIndex = 14
        Me.ButSave.Text = "OK"
        Me.ButSave.UseVisualStyleBackColor = True
        '
        'PanelLinkedSymbol
        '
        Me.PanelLinkedSymbol.AccessibleName = "PanelLinkedSymbol"
        Me.PanelLinkedSymbol.Controls.Add(Me.GroupLine2)
        Me.PanelLinkedSymbol.Controls.Add(Me.rbAllModels)
        Me.PanelLinkedSymbol.Controls.Add(Me.rbLinkedModels)
        Me.PanelLinkedSymbol.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelLinkedSymbol.Location = New System.Drawing.Point(0, 0)
        Me.PanelLinkedSymbol.Name = "PanelLinkedSymbol"
        Me.PanelLinkedSymbol.Size = New System.Drawing.Size(520, 18)
        Me.PanelLinkedSymbol.TabIndex = 132
        '
        'GroupLine2
        '
        Me.GroupLine2.AccessibleName = "GroupLine2"
        Me.GroupLine2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupLine2.AutoSize = True
        Me.GroupLine2.Caption = "Linked models"
        Me.GroupLine2.LineColor = System.Drawing.Color.DarkGray
        Me.GroupLine2.Location = New System.Drawing.Point(8, 1)
        Me.GroupLine2.Margin = New System.Windows.Forms.Padding(0)
        Me.GroupLine2.Name = "GroupLine2"
        Me.GroupLine2.Size = New System.Drawing.Size(75, 17)
        Me.GroupLine2.TabIndex = 129
        Me.GroupLine2.TabStop = False
        Me.GroupLine2.TextColor = System.Drawing.SystemColors.ActiveCaptionText
        '
        'rbAllModels
        '
        Me.rbAllModels.AccessibleName = "rbAllModels"
        Me.rbAllModels.AutoSize = True
        Me.rbAllModels.Location = New System.Drawing.Point(316, 25)
        Me.rbAllModels.Name = "rbAllModels"
        Me.rbAllModels.Size = New System.Drawing.Size(72, 17)
        Me.rbAllModels.TabIndex = 15
        Me.rbAllModels.Text = "All models"
        Me.rbAllModels.UseVisualStyleBackColor = True
        Me.rbAllModels.Visible = False
        '
        'rbLinkedModels
        '
        Me.rbLinkedModels.AccessibleName = "rbLinkedModels"
        Me.rbLinkedModels.AutoSize = True
        Me.rbLinkedModels.Checked = True
        Me.rbLinkedModels.Location = New System.Drawing.Point(21, 25)
        Me.rbLinkedModels.Name = "rbLinkedModels"
        Me.rbLinkedModels.Size = New System.Drawing.Size(137, 17)
        Me.rbLinkedModels.TabIndex = 14
        Me.rbLinkedModels.TabStop = True
        Me.rbLinkedModels.Text = "Models linked to symbol"
        Me.rbLinkedModels.UseVisualStyleBackColor = True
        Me.rbLinkedModels.Visible = False
        '
        'BOTTOMPanel
        '
        Me.BOTTOMPanel.AccessibleName = "BOTTOMPanel"
        Me.BOTTOMPanel.Controls.Add(Me.ButSave)
        Me.BOTTOMPanel.Controls.Add(Me.ButCancel)
        Me.BOTTOMPanel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.BOTTOMPanel.Location = New System.Drawing.Point(0, 446)
        Me.BOTTOMPanel.Name = "BOTTOMPanel"
        Me.BOTTOMPanel.Size = New System.Drawing.Size(520, 41)
        Me.BOTTOMPanel.TabIndex = 17
        '
        'DataPanel
        '
        Me.DataPanel.AccessibleName = "DataPanel"
        Me.DataPanel.Controls.Add(Me.lblModelresult)
        Me.DataPanel.Controls.Add(Me.LVComp)
        Me.DataPanel.Controls.Add(Me.GroupLine1)
        Me.DataPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DataPanel.Location = New System.Drawing.Point(0, 18)
        Me.DataPanel.Name = "DataPanel"
        Me.DataPanel.Size = New System.Drawing.Size(520, 203)
        Me.DataPanel.TabIndex = 18
        '
        'lblModelresult
        '
        Me.lblModelresult.AccessibleName = "lblModelresult"
        Me.lblModelresult.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.lblModelresult.BackColor = System.Drawing.SystemColors.Window
        Me.lblModelresult.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblModelresult.ForeColor = System.Drawing.SystemColors.Highlight
        Me.lblModelresult.Location = New System.Drawing.Point(125, 57)
        Me.lblModelresult.Name = "lblModelresult"
        Me.lblModelresult.Size = New System.Drawing.Size(263, 71)
        Me.lblModelresult.TabIndex = 129
        Me.lblModelresult.Text = "There is no model to display."
        Me.lblModelresult.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblModelresult.Visible = False
        '
        'LVComp
        '
        Me.LVComp.AccessibleName = "LVComp"
        Me.LVComp.AllowUserToAddRows = False
        Me.LVComp.AllowUserToDeleteRows = False
        Me.LVComp.AllowUserToResizeRows = False
        DataGridViewCellStyle4.BackColor = System.Drawing.Color.WhiteSmoke
        Me.LVComp.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle4
        Me.LVComp.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LVComp.BackgroundColor = System.Drawing.Color.White
        DataGridViewCellStyle5.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle5.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle5.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle5.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle5.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle5.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle5.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.LVComp.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle5
        Me.LVComp.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.LVComp.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
        Me.LVComp.Location = New System.Drawing.Point(10, 2)
        Me.LVComp.Name = "LVComp"
        Me.LVComp.RowHeadersVisible = False
        DataGridViewCellStyle6.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        Me.LVComp.RowsDefaultCellStyle = DataGridViewCellStyle6
        Me.LVComp.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.LVComp.Size = New System.Drawing.Size(500, 195)
        Me.LVComp.TabIndex = 129
        '
        'GroupLine1
        '
        Me.GroupLine1.AccessibleName = "GroupLine1"
        Me.GroupLine1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupLine1.Caption = "Available models"
        Me.GroupLine1.LineColor = System.Drawing.Color.DarkGray
        Me.GroupLine1.Location = New System.Drawing.Point(7, 3)
        Me.GroupLine1.Margin = New System.Windows.Forms.Padding(0)
        Me.GroupLine1.Name = "GroupLine1"
        Me.GroupLine1.Size = New System.Drawing.Size(501, 17)
        Me.GroupLine1.TabIndex = 128
        Me.GroupLine1.TabStop = False
        Me.GroupLine1.TextColor = System.Drawing.SystemColors.ActiveCaption
        '
        'SplitContainerMain
        '
        Me.SplitContainerMain.AccessibleName = "SplitContainerMain"
        Me.SplitContainerMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainerMain.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainerMain.Name = "SplitContainerMain"
        Me.SplitContainerMain.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SplitContainerMain.Panel1
        '
        Me.SplitContainerMain.Panel1.Controls.Add(Me.ListViewSymbol)
        Me.SplitContainerMain.Panel1.Controls.Add(Me.LblSymbolResult)
        Me.SplitContainerMain.Panel1.Controls.Add(Me.Panel1)
        '
        'SplitContainerMain.Panel2
        '
        Me.SplitContainerMain.Panel2.Controls.Add(Me.DataPanel)
        Me.SplitContainerMain.Panel2.Controls.Add(Me.PanelLinkedSymbol)
        Me.SplitContainerMain.Size = New System.Drawing.Size(520, 446)
        Me.SplitContainerMain.SplitterDistance = 221
        Me.SplitContainerMain.TabIndex = 19
        '
        'ListViewSymbol
        '
        Me.ListViewSymbol.AccessibleName = "ListViewSymbol"
        Me.ListViewSymbol.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ListViewSymbol.HideSelection = False
        Me.ListViewSymbol.Location = New System.Drawing.Point(10, 26)
        Me.ListViewSymbol.MultiSelect = False
        Me.ListViewSymbol.Name = "ListViewSymbol"
        Me.ListViewSymbol.Size = New System.Drawing.Size(500, 195)
        Me.ListViewSymbol.TabIndex = 130
        Me.ListViewSymbol.UseCompatibleStateImageBehavior = False
        '
        'LblSymbolResult
        '
        Me.LblSymbolResult.AccessibleName = "LblSymbolResult"
        Me.LblSymbolResult.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.LblSymbolResult.BackColor = System.Drawing.SystemColors.Window
        Me.LblSymbolResult.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblSymbolResult.ForeColor = System.Drawing.SystemColors.Highlight
        Me.LblSymbolResult.Location = New System.Drawing.Point(125, 61)
        Me.LblSymbolResult.Name = "LblSymbolResult"
        Me.LblSymbolResult.Size = New System.Drawing.Size(263, 102)
        Me.LblSymbolResult.TabIndex = 129
        Me.LblSymbolResult.Text = "There is no orifice symbol for 'Orifice Disc' component type in the database." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Add sy" & _
            "mbol and try again." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        Me.LblSymbolResult.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.LblSymbolResult.Visible = False
        '
        'Panel1
        '
        Me.Panel1.AccessibleName = "Panel1"
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(520, 24)
        Me.Panel1.TabIndex = 131
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(8, 8)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(46, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Symbols"
        '
        'FinsertOrificeDisc
        '
        Me.AcceptButton = Me.ButSave
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.ButCancel
        Me.ClientSize = New System.Drawing.Size(520, 487)
        Me.Controls.Add(Me.SplitContainerMain)
        Me.Controls.Add(Me.BOTTOMPanel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FinsertOrificeDisc"
        Me.ShowIcon = False
        Me.Text = "Insert Orifice Disc"
        Me.PanelLinkedSymbol.ResumeLayout(False)
        Me.PanelLinkedSymbol.PerformLayout()
        Me.BOTTOMPanel.ResumeLayout(False)
        Me.DataPanel.ResumeLayout(False)
        CType(Me.LVComp, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainerMain.Panel1.ResumeLayout(False)
        Me.SplitContainerMain.Panel2.ResumeLayout(False)
        CType(Me.SplitContainerMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainerMain.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ButCancel As System.Windows.Forms.Button
    Friend WithEvents ButSave As System.Windows.Forms.Button
    Friend WithEvents BOTTOMPanel As System.Windows.Forms.Panel
    Friend WithEvents DataPanel As System.Windows.Forms.Panel
    Friend WithEvents PanelLinkedSymbol As System.Windows.Forms.Panel
    Friend WithEvents rbAllModels As System.Windows.Forms.RadioButton
    Friend WithEvents rbLinkedModels As System.Windows.Forms.RadioButton
    Friend WithEvents GroupLine1 As HyDrawControls.GroupLine
    Friend WithEvents lblModelresult As System.Windows.Forms.Label
    Friend WithEvents SplitContainerMain As System.Windows.Forms.SplitContainer
    Friend WithEvents GroupLine2 As HyDrawControls.GroupLine
    Friend WithEvents LVComp As System.Windows.Forms.DataGridView
    Friend WithEvents LblSymbolResult As System.Windows.Forms.Label
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents ListViewSymbol As System.Windows.Forms.ListView
    Friend WithEvents Label1 As System.Windows.Forms.Label
End Class

Imports System.Windows.Forms

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FDesignNoteList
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
        Dim DataGridViewCellStyle9 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.PanelNetList = New System.Windows.Forms.Panel()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.ButtUp = New System.Windows.Forms.Button()
        Me.ButtDown = New System.Windows.Forms.Button()
        Me.ButtDelete = New System.Windows.Forms.Button()
        Me.DesinNoteDataGridView = New System.Windows.Forms.DataGridView()
        Me.ItemID = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DesignNote = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.PanelBotton = New System.Windows.Forms.Panel()
        Me.ButtInsert = New System.Windows.Forms.Button()
        Me.ButCancel = New System.Windows.Forms.Button()
        Me.cmdExport = New System.Windows.Forms.Button()
        Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.PanelNetList.SuspendLayout()
        Me.Panel2.SuspendLayout()
        CType(Me.DesinNoteDataGridView, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelBotton.SuspendLayout()
        Me.SuspendLayout()
        '
        'PanelNetList
        '
        Me.PanelNetList.AccessibleName = "PanelNetList"
        Me.PanelNetList.Controls.Add(Me.Panel2)
        Me.PanelNetList.Controls.Add(Me.DesinNoteDataGridView)
        Me.PanelNetList.Controls.Add(Me.PanelBotton)
        Me.PanelNetList.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelNetList.Location = New System.Drawing.Point(0, 0)
        Me.PanelNetList.Name = "PanelNetList"
        Me.PanelNetList.Size = New System.Drawing.Size(471, 267)
        Me.PanelNetList.TabIndex = 14
        '
        'Panel2
        '
        Me.Panel2.AccessibleName = "Panel2"
        Me.Panel2.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel2.Controls.Add(Me.ButtUp)
        Me.Panel2.Controls.Add(Me.ButtDown)
        Me.Panel2.Controls.Add(Me.ButtDelete)
        Me.Panel2.Location = New System.Drawing.Point(428, 8)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(43, 219)
        Me.Panel2.TabIndex = 14
        '
        'ButtUp
        '
        Me.ButtUp.AccessibleName = "ButtUp"
        Me.ButtUp.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtUp.Image = My.Resources.Resources.Move_Up_copy
        Me.ButtUp.Location = New System.Drawing.Point(5, 108)
        Me.ButtUp.Name = "ButtUp"
        Me.ButtUp.Size = New System.Drawing.Size(27, 27)
        Me.ButtUp.TabIndex = 1
        Me.ToolTip1.SetToolTip(Me.ButtUp, "Move Up")
        Me.ButtUp.UseVisualStyleBackColor = True
        '
        'ButtDown
        '
        Me.ButtDown.AccessibleName = "ButtDown"
        Me.ButtDown.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtDown.Image = My.Resources.Resources.Move_down_copy
        Me.ButtDown.Location = New System.Drawing.Point(5, 146)
        Me.ButtDown.Name = "ButtDown"
        Me.ButtDown.Size = New System.Drawing.Size(27, 27)
        Me.ButtDown.TabIndex = 2
        Me.ToolTip1.SetToolTip(Me.ButtDown, "Move down")
        Me.ButtDown.UseVisualStyleBackColor = True
        '
        'ButtDelete
        '
        Me.ButtDelete.AccessibleName = "ButtDelete"
        Me.ButtDelete.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtDelete.Image = My.Resources.Resources.DeleteSmall1
        Me.ButtDelete.Location = New System.Drawing.Point(5, 70)
        Me.ButtDelete.Name = "ButtDelete"
        Me.ButtDelete.Size = New System.Drawing.Size(27, 27)
        Me.ButtDelete.TabIndex = 0
        Me.ToolTip1.SetToolTip(Me.ButtDelete, "Delete")
        Me.ButtDelete.UseVisualStyleBackColor = True
        '
        'DesinNoteDataGridView
        '
        Me.DesinNoteDataGridView.AccessibleName = "DesinNoteDataGridView"
        Me.DesinNoteDataGridView.AllowUserToAddRows = False
        Me.DesinNoteDataGridView.AllowUserToDeleteRows = False
        Me.DesinNoteDataGridView.AllowUserToResizeRows = False
        DataGridViewCellStyle9.BackColor = System.Drawing.Color.Beige
        Me.DesinNoteDataGridView.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle9
        Me.DesinNoteDataGridView.BackgroundColor = System.Drawing.Color.Beige
        Me.DesinNoteDataGridView.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DesinNoteDataGridView.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.ItemID, Me.DesignNote})
        Me.DesinNoteDataGridView.Location = New System.Drawing.Point(11, 11)
        Me.DesinNoteDataGridView.MultiSelect = False
        Me.DesinNoteDataGridView.Name = "DesinNoteDataGridView"
        Me.DesinNoteDataGridView.RowHeadersVisible = False
        Me.DesinNoteDataGridView.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.DesinNoteDataGridView.Size = New System.Drawing.Size(414, 216)
        Me.DesinNoteDataGridView.TabIndex = 0
        '
        'ItemID
        '
        Me.ItemID.HeaderText = "Item ID"
        Me.ItemID.MinimumWidth = 50
        Me.ItemID.Name = "ItemID"
        Me.ItemID.Width = 80
        '
        'DesignNote
        '
        Me.DesignNote.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.DesignNote.HeaderText = "Design Note"
        Me.DesignNote.MinimumWidth = 150
        Me.DesignNote.Name = "DesignNote"
        Me.DesignNote.ReadOnly = True
        Me.DesignNote.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'PanelBotton
        '
        Me.PanelBotton.AccessibleName = "PanelBotton"
        Me.PanelBotton.Controls.Add(Me.ButtInsert)
        Me.PanelBotton.Controls.Add(Me.ButCancel)
        Me.PanelBotton.Controls.Add(Me.cmdExport)
        Me.PanelBotton.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PanelBotton.Location = New System.Drawing.Point(0, 228)
        Me.PanelBotton.Name = "PanelBotton"
        Me.PanelBotton.Size = New System.Drawing.Size(471, 39)
        Me.PanelBotton.TabIndex = 13
        '
        'ButtInsert
        '
        Me.ButtInsert.AccessibleName = "ButtInsert"
        Me.ButtInsert.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.ButtInsert.Location = New System.Drawing.Point(269, 7)
        Me.ButtInsert.Name = "ButtInsert"
        Me.ButtInsert.Size = New System.Drawing.Size(75, 25)
        Me.ButtInsert.TabIndex = 5
        Me.ButtInsert.Text = "Insert"
        Me.ButtInsert.UseVisualStyleBackColor = True
        '
        'ButCancel
        '
        Me.ButCancel.AccessibleName = "ButCancel"
        Me.ButCancel.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.ButCancel.Location = New System.Drawing.Point(350, 7)
        Me.ButCancel.Name = "ButCancel"
        Me.ButCancel.Size = New System.Drawing.Size(75, 25)
        Me.ButCancel.TabIndex = 4
        Me.ButCancel.Text = "Cancel"
        Me.ButCancel.UseVisualStyleBackColor = True
        '
        'cmdExport
        '
        Me.cmdExport.AccessibleName = "cmdExport"
        Me.cmdExport.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.cmdExport.Location = New System.Drawing.Point(12, 7)
        Me.cmdExport.Name = "cmdExport"
        Me.cmdExport.Size = New System.Drawing.Size(75, 25)
        Me.cmdExport.TabIndex = 2
        Me.cmdExport.Text = "Export"
        '
        'FDesignNoteList
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(471, 267)
        Me.Controls.Add(Me.PanelNetList)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FDesignNoteList"
        Me.ShowIcon = False
        Me.Text = "Create Design Note List"
        Me.PanelNetList.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        CType(Me.DesinNoteDataGridView, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelBotton.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents PanelNetList As System.Windows.Forms.Panel
    Friend WithEvents DesinNoteDataGridView As System.Windows.Forms.DataGridView
    Friend WithEvents ItemID As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DesignNote As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents PanelBotton As Panel
    Friend WithEvents ButtInsert As Button
    Friend WithEvents ButCancel As Button
    Friend WithEvents cmdExport As Button
    Friend WithEvents SaveFileDialog1 As SaveFileDialog
    Friend WithEvents ToolTip1 As ToolTip
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents ButtUp As System.Windows.Forms.Button
    Friend WithEvents ButtDown As System.Windows.Forms.Button
    Friend WithEvents ButtDelete As System.Windows.Forms.Button

End Class

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FetchFromERP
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
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.ButtUpdate = New System.Windows.Forms.Button()
        Me.ButtUpdateAll = New System.Windows.Forms.Button()
        Me.ButtCancel = New System.Windows.Forms.Button()
        Me.lblStatus = New System.Windows.Forms.Label()
        Me.dgvModelERPData = New System.Windows.Forms.DataGridView()
        CType(Me.dgvModelERPData, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ButtUpdate
        '
        Me.ButtUpdate.AccessibleName = "ButtUpdate"
        Me.ButtUpdate.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtUpdate.Enabled = False
        Me.ButtUpdate.Location = New System.Drawing.Point(310, 428)
        Me.ButtUpdate.Name = "ButtUpdate"
        Me.ButtUpdate.Size = New System.Drawing.Size(80, 25)
        Me.ButtUpdate.TabIndex = 3
        Me.ButtUpdate.Text = "Update"
        Me.ButtUpdate.UseVisualStyleBackColor = True
        '
        'ButtUpdateAll
        '
        Me.ButtUpdateAll.AccessibleName = "ButtUpdateAll"
        Me.ButtUpdateAll.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtUpdateAll.Enabled = False
        Me.ButtUpdateAll.Location = New System.Drawing.Point(395, 428)
        Me.ButtUpdateAll.Name = "ButtUpdateAll"
        Me.ButtUpdateAll.Size = New System.Drawing.Size(95, 25)
        Me.ButtUpdateAll.TabIndex = 4
        Me.ButtUpdateAll.Text = "Update All"
        Me.ButtUpdateAll.UseVisualStyleBackColor = True
        '
        'ButtCancel
        '
        Me.ButtCancel.AccessibleName = "ButtCancel"
        Me.ButtCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtCancel.Location = New System.Drawing.Point(495, 428)
        Me.ButtCancel.Name = "ButtCancel"
        Me.ButtCancel.Size = New System.Drawing.Size(80, 25)
        Me.ButtCancel.TabIndex = 5
        Me.ButtCancel.Text = "Cancel"
        Me.ButtCancel.UseVisualStyleBackColor = True
        '
        'lblStatus
        '
        Me.lblStatus.AccessibleName = "lblStatus"
        Me.lblStatus.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblStatus.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblStatus.ForeColor = System.Drawing.Color.Navy
        Me.lblStatus.Location = New System.Drawing.Point(13, 431)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Size = New System.Drawing.Size(255, 30)
        Me.lblStatus.TabIndex = 6
        Me.lblStatus.Text = "Populating Properties..."
        Me.lblStatus.Visible = False
        '
        'dgvModelERPData
        '
        Me.dgvModelERPData.AccessibleName = "dgvModelERPData"
        Me.dgvModelERPData.AllowUserToAddRows = False
        Me.dgvModelERPData.AllowUserToDeleteRows = False
        Me.dgvModelERPData.AllowUserToResizeRows = False
        DataGridViewCellStyle1.BackColor = System.Drawing.Color.WhiteSmoke
        Me.dgvModelERPData.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle1
        Me.dgvModelERPData.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgvModelERPData.BackgroundColor = System.Drawing.SystemColors.Window
        Me.dgvModelERPData.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.dgvModelERPData.ClipboardCopyMode = System.Windows.Forms.DataGridViewClipboardCopyMode.Disable
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgvModelERPData.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle2
        Me.dgvModelERPData.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle3.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle3.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle3.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle3.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle3.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.dgvModelERPData.DefaultCellStyle = DataGridViewCellStyle3
        Me.dgvModelERPData.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
        Me.dgvModelERPData.Location = New System.Drawing.Point(10, 10)
        Me.dgvModelERPData.MultiSelect = False
        Me.dgvModelERPData.Name = "dgvModelERPData"
        Me.dgvModelERPData.ReadOnly = True
        DataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle4.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle4.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle4.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle4.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle4.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgvModelERPData.RowHeadersDefaultCellStyle = DataGridViewCellStyle4
        Me.dgvModelERPData.RowHeadersVisible = False
        Me.dgvModelERPData.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        Me.dgvModelERPData.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvModelERPData.ShowCellErrors = False
        Me.dgvModelERPData.ShowEditingIcon = False
        Me.dgvModelERPData.ShowRowErrors = False
        Me.dgvModelERPData.Size = New System.Drawing.Size(564, 405)
        Me.dgvModelERPData.TabIndex = 124
        '
        'FetchFromERP
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(584, 462)
        Me.Controls.Add(Me.dgvModelERPData)
        Me.Controls.Add(Me.lblStatus)
        Me.Controls.Add(Me.ButtCancel)
        Me.Controls.Add(Me.ButtUpdateAll)
        Me.Controls.Add(Me.ButtUpdate)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FetchFromERP"
        Me.Padding = New System.Windows.Forms.Padding(10, 10, 10, 11)
        Me.ShowIcon = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Update From Excel"
        CType(Me.dgvModelERPData, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ButtUpdate As System.Windows.Forms.Button
    Friend WithEvents ButtUpdateAll As System.Windows.Forms.Button
    Friend WithEvents ButtCancel As System.Windows.Forms.Button
    Friend WithEvents lblStatus As System.Windows.Forms.Label
    Friend WithEvents dgvModelERPData As System.Windows.Forms.DataGridView

End Class

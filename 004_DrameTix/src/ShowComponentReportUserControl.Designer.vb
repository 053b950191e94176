<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ShowComponentReportUserControl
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
        Dim DataGridViewCellStyle13 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle14 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.ShowReportDatagrid = New System.Windows.Forms.DataGridView()
        Me.Column1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column3 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column4 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column5 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column6 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column7 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column8 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column9 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.PnlTitlename = New System.Windows.Forms.Panel()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.lblTitle = New System.Windows.Forms.Label()
        Me.lblnoissuesfound = New System.Windows.Forms.Label()
        CType(Me.ShowReportDatagrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PnlTitlename.SuspendLayout()
        Me.SuspendLayout()
        '
        'ShowReportDatagrid
        '
        Me.ShowReportDatagrid.AccessibleName = "ShowReportDatagrid"
        Me.ShowReportDatagrid.AllowUserToAddRows = False
        Me.ShowReportDatagrid.AllowUserToDeleteRows = False
        Me.ShowReportDatagrid.AllowUserToResizeRows = False
        Me.ShowReportDatagrid.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells
        Me.ShowReportDatagrid.BackgroundColor = System.Drawing.Color.White
        Me.ShowReportDatagrid.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.ShowReportDatagrid.ColumnHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.[Single]
        DataGridViewCellStyle13.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle13.BackColor = System.Drawing.SystemColors.ControlDark
        DataGridViewCellStyle13.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle13.ForeColor = System.Drawing.SystemColors.MenuText
        DataGridViewCellStyle13.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle13.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle13.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.ShowReportDatagrid.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle13
        Me.ShowReportDatagrid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.ShowReportDatagrid.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Column1, Me.Column2, Me.Column3, Me.Column4, Me.Column5, Me.Column6, Me.Column7, Me.Column8, Me.Column9})
        Me.ShowReportDatagrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ShowReportDatagrid.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
        Me.ShowReportDatagrid.GridColor = System.Drawing.SystemColors.Control
        Me.ShowReportDatagrid.Location = New System.Drawing.Point(0, 23)
        Me.ShowReportDatagrid.MultiSelect = False
        Me.ShowReportDatagrid.Name = "ShowReportDatagrid"
        Me.ShowReportDatagrid.ReadOnly = True
        Me.ShowReportDatagrid.RowHeadersVisible = False
        Me.ShowReportDatagrid.RowTemplate.Height = 21
        Me.ShowReportDatagrid.ScrollBars = System.Windows.Forms.ScrollBars.None
        Me.ShowReportDatagrid.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.ShowReportDatagrid.Size = New System.Drawing.Size(868, 40)
        Me.ShowReportDatagrid.TabIndex = 1
        Me.ShowReportDatagrid.Visible = False
        '
        'Column1
        '
        Me.Column1.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        DataGridViewCellStyle14.BackColor = System.Drawing.Color.White
        DataGridViewCellStyle14.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.Column1.DefaultCellStyle = DataGridViewCellStyle14
        Me.Column1.FillWeight = 107.5136!
        Me.Column1.HeaderText = "Column1"
        Me.Column1.MinimumWidth = 100
        Me.Column1.Name = "Column1"
        Me.Column1.ReadOnly = True
        Me.Column1.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'Column2
        '
        Me.Column2.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.Column2.FillWeight = 208.6084!
        Me.Column2.HeaderText = "Column2"
        Me.Column2.MinimumWidth = 100
        Me.Column2.Name = "Column2"
        Me.Column2.ReadOnly = True
        Me.Column2.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'Column3
        '
        Me.Column3.HeaderText = "Column3"
        Me.Column3.MinimumWidth = 100
        Me.Column3.Name = "Column3"
        Me.Column3.ReadOnly = True
        Me.Column3.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'Column4
        '
        Me.Column4.HeaderText = "Column4"
        Me.Column4.MinimumWidth = 50
        Me.Column4.Name = "Column4"
        Me.Column4.ReadOnly = True
        Me.Column4.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.Column4.Width = 63
        '
        'Column5
        '
        Me.Column5.HeaderText = "Column5"
        Me.Column5.Name = "Column5"
        Me.Column5.ReadOnly = True
        Me.Column5.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.Column5.Width = 63
        '
        'Column6
        '
        Me.Column6.HeaderText = "Column6"
        Me.Column6.Name = "Column6"
        Me.Column6.ReadOnly = True
        Me.Column6.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.Column6.Width = 63
        '
        'Column7
        '
        Me.Column7.HeaderText = "Column7"
        Me.Column7.Name = "Column7"
        Me.Column7.ReadOnly = True
        Me.Column7.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.Column7.Width = 63
        '
        'Column8
        '
        Me.Column8.HeaderText = "Column8"
        Me.Column8.Name = "Column8"
        Me.Column8.ReadOnly = True
        Me.Column8.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.Column8.Width = 63
        '
        'Column9
        '
        Me.Column9.HeaderText = "Column9"
        Me.Column9.Name = "Column9"
        Me.Column9.ReadOnly = True
        Me.Column9.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.Column9.Width = 63
        '
        'PnlTitlename
        '
        Me.PnlTitlename.AccessibleName = "PnlTitlename"
        Me.PnlTitlename.BackColor = System.Drawing.SystemColors.ControlLight
        Me.PnlTitlename.Controls.Add(Me.Panel1)
        Me.PnlTitlename.Controls.Add(Me.lblTitle)
        Me.PnlTitlename.Dock = System.Windows.Forms.DockStyle.Top
        Me.PnlTitlename.Location = New System.Drawing.Point(0, 0)
        Me.PnlTitlename.Name = "PnlTitlename"
        Me.PnlTitlename.Size = New System.Drawing.Size(868, 23)
        Me.PnlTitlename.TabIndex = 0
        '
        'Panel1
        '
        Me.Panel1.AccessibleName = "Panel1"
        Me.Panel1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(868, 1)
        Me.Panel1.TabIndex = 1
        Me.Panel1.Visible = False
        '
        'lblTitle
        '
        Me.lblTitle.AccessibleName = "lblTitle"
        Me.lblTitle.AutoSize = True
        Me.lblTitle.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTitle.ForeColor = System.Drawing.Color.Navy
        Me.lblTitle.Location = New System.Drawing.Point(0, 3)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(77, 15)
        Me.lblTitle.TabIndex = 0
        Me.lblTitle.Text = "Components"
        '
        'lblnoissuesfound
        '
        Me.lblnoissuesfound.AccessibleName = "lblnoissuesfound"
        Me.lblnoissuesfound.AutoSize = True
        Me.lblnoissuesfound.BackColor = System.Drawing.Color.Transparent
        Me.lblnoissuesfound.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblnoissuesfound.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblnoissuesfound.ForeColor = System.Drawing.SystemColors.GrayText
        Me.lblnoissuesfound.Location = New System.Drawing.Point(0, 23)
        Me.lblnoissuesfound.Name = "lblnoissuesfound"
        Me.lblnoissuesfound.Size = New System.Drawing.Size(97, 15)
        Me.lblnoissuesfound.TabIndex = 2
        Me.lblnoissuesfound.Text = " No Items Found"
        Me.lblnoissuesfound.Visible = False
        '
        'ShowComponentReportUserControl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.BackColor = System.Drawing.Color.White
        Me.Controls.Add(Me.lblnoissuesfound)
        Me.Controls.Add(Me.ShowReportDatagrid)
        Me.Controls.Add(Me.PnlTitlename)
        Me.Name = "ShowComponentReportUserControl"
        Me.Size = New System.Drawing.Size(868, 63)
        CType(Me.ShowReportDatagrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PnlTitlename.ResumeLayout(False)
        Me.PnlTitlename.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents ShowReportDatagrid As System.Windows.Forms.DataGridView
    Friend WithEvents PnlTitlename As System.Windows.Forms.Panel
    Friend WithEvents lblTitle As System.Windows.Forms.Label
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents lblnoissuesfound As System.Windows.Forms.Label
    Friend WithEvents Column1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column2 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column3 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column4 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column5 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column6 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column7 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column8 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column9 As System.Windows.Forms.DataGridViewTextBoxColumn

End Class

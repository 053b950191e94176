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
        Me.components = New System.ComponentModel.Container()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ShowComponentReportUserControl))
        Me.ShowReportDatagrid = New System.Windows.Forms.DataGridView()
        Me.Column1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.PnlTitlename = New System.Windows.Forms.Panel()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.lblTitle = New System.Windows.Forms.Label()
        Me.ImageList3 = New System.Windows.Forms.ImageList(Me.components)
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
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
        Me.ShowReportDatagrid.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.AllCells
        Me.ShowReportDatagrid.BackgroundColor = System.Drawing.Color.White
        Me.ShowReportDatagrid.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.ShowReportDatagrid.ColumnHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.[Single]
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.ControlDark
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.MenuText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.ShowReportDatagrid.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle1
        Me.ShowReportDatagrid.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Column1, Me.Column2})
        Me.ShowReportDatagrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ShowReportDatagrid.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
        Me.ShowReportDatagrid.GridColor = System.Drawing.SystemColors.Control
        Me.ShowReportDatagrid.Location = New System.Drawing.Point(0, 23)
        Me.ShowReportDatagrid.MultiSelect = False
        Me.ShowReportDatagrid.Name = "ShowReportDatagrid"
        Me.ShowReportDatagrid.ReadOnly = True
        Me.ShowReportDatagrid.RowHeadersVisible = False
        Me.ShowReportDatagrid.RowHeadersWidth = 25
        Me.ShowReportDatagrid.RowTemplate.DefaultCellStyle.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        Me.ShowReportDatagrid.RowTemplate.DefaultCellStyle.Padding = New System.Windows.Forms.Padding(6, 0, 0, 0)
        Me.ShowReportDatagrid.RowTemplate.Height = 21
        Me.ShowReportDatagrid.ScrollBars = System.Windows.Forms.ScrollBars.None
        Me.ShowReportDatagrid.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.ShowReportDatagrid.Size = New System.Drawing.Size(868, 52)
        Me.ShowReportDatagrid.StandardTab = True
        Me.ShowReportDatagrid.TabIndex = 1
        Me.ShowReportDatagrid.Visible = False
        '
        'Column1
        '
        Me.Column1.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        DataGridViewCellStyle2.BackColor = System.Drawing.Color.White
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.Column1.DefaultCellStyle = DataGridViewCellStyle2
        Me.Column1.FillWeight = 10.0!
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
        Me.lblTitle.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblTitle.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTitle.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lblTitle.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.lblTitle.ImageIndex = 1
        Me.lblTitle.ImageList = Me.ImageList3
        Me.lblTitle.Location = New System.Drawing.Point(0, 0)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Padding = New System.Windows.Forms.Padding(8, 0, 8, 0)
        Me.lblTitle.Size = New System.Drawing.Size(868, 20)
        Me.lblTitle.TabIndex = 0
        Me.lblTitle.Text = "Components"
        '
        'ImageList3
        '
        Me.ImageList3.ImageStream = CType(resources.GetObject("ImageList3.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList3.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList3.Images.SetKeyName(0, "ExpandN.ico")
        Me.ImageList3.Images.SetKeyName(1, "ColapseN.ico")
        '
        'ImageList1
        '
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList1.Images.SetKeyName(0, "up.ico")
        Me.ImageList1.Images.SetKeyName(1, "down.ico")
        Me.ImageList1.Images.SetKeyName(2, "collapse.ico")
        Me.ImageList1.Images.SetKeyName(3, "expand.ico")
        Me.ImageList1.Images.SetKeyName(4, "CloseButton.png")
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
        Me.lblnoissuesfound.Padding = New System.Windows.Forms.Padding(7, 0, 0, 0)
        Me.lblnoissuesfound.Size = New System.Drawing.Size(96, 15)
        Me.lblnoissuesfound.TabIndex = 2
        Me.lblnoissuesfound.Text = " No error found"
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
        Me.Size = New System.Drawing.Size(868, 75)
        CType(Me.ShowReportDatagrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PnlTitlename.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ShowReportDatagrid As System.Windows.Forms.DataGridView
    Friend WithEvents PnlTitlename As System.Windows.Forms.Panel
    Friend WithEvents lblTitle As System.Windows.Forms.Label
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents lblnoissuesfound As System.Windows.Forms.Label
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents ImageList3 As System.Windows.Forms.ImageList
    Friend WithEvents Column1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column2 As System.Windows.Forms.DataGridViewTextBoxColumn
End Class

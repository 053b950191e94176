<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SearchCriteriaCtl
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(SearchCriteriaCtl))
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle5 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.GroupLineSearchCriteria = New HyDrawControls.GroupLine()
        Me.SearchUsing = New HyDrawControls.GroupLine()
        Me.RadPartNo = New System.Windows.Forms.RadioButton()
        Me.RadModelCode = New System.Windows.Forms.RadioButton()
        Me.SearchCriteriaAddNewBtn = New System.Windows.Forms.Button()
        Me.SearchCriteriaDeleteColumnBtn = New System.Windows.Forms.Button()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.SearchCriteriaDataGridColumnView = New System.Windows.Forms.DataGridView()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.Col_PropertyName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.oRange = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Panel3.SuspendLayout()
        CType(Me.SearchCriteriaDataGridColumnView, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'GroupLineSearchCriteria
        '
        Me.GroupLineSearchCriteria.AccessibleName = "GroupLineSearchCriteria"
        Me.GroupLineSearchCriteria.Caption = "Search Criteria"
        Me.GroupLineSearchCriteria.LineColor = System.Drawing.Color.DarkGray
        Me.GroupLineSearchCriteria.Location = New System.Drawing.Point(4, 80)
        Me.GroupLineSearchCriteria.Margin = New System.Windows.Forms.Padding(0)
        Me.GroupLineSearchCriteria.Name = "GroupLineSearchCriteria"
        Me.GroupLineSearchCriteria.Size = New System.Drawing.Size(612, 19)
        Me.GroupLineSearchCriteria.TabIndex = 142
        Me.GroupLineSearchCriteria.TabStop = False
        Me.GroupLineSearchCriteria.TextColor = System.Drawing.SystemColors.ActiveCaptionText
        '
        'SearchUsing
        '
        Me.SearchUsing.AccessibleName = "SearchUsing"
        Me.SearchUsing.Caption = "Search using"
        Me.SearchUsing.LineColor = System.Drawing.Color.DarkGray
        Me.SearchUsing.Location = New System.Drawing.Point(4, 0)
        Me.SearchUsing.Margin = New System.Windows.Forms.Padding(0)
        Me.SearchUsing.Name = "SearchUsing"
        Me.SearchUsing.Size = New System.Drawing.Size(261, 19)
        Me.SearchUsing.TabIndex = 143
        Me.SearchUsing.TabStop = False
        Me.SearchUsing.TextColor = System.Drawing.SystemColors.ActiveCaptionText
        '
        'RadPartNo
        '
        Me.RadPartNo.AccessibleName = "RadPartNo"
        Me.RadPartNo.AutoSize = True
        Me.RadPartNo.Location = New System.Drawing.Point(6, 40)
        Me.RadPartNo.Name = "RadPartNo"
        Me.RadPartNo.Size = New System.Drawing.Size(84, 17)
        Me.RadPartNo.TabIndex = 8
        Me.RadPartNo.Text = "Part Number"
        Me.RadPartNo.UseVisualStyleBackColor = True
        '
        'RadModelCode
        '
        Me.RadModelCode.AccessibleName = "RadModelCode"
        Me.RadModelCode.AutoSize = True
        Me.RadModelCode.Checked = True
        Me.RadModelCode.Location = New System.Drawing.Point(6, 20)
        Me.RadModelCode.Name = "RadModelCode"
        Me.RadModelCode.Size = New System.Drawing.Size(82, 17)
        Me.RadModelCode.TabIndex = 8
        Me.RadModelCode.TabStop = True
        Me.RadModelCode.Text = "Model Code"
        Me.RadModelCode.UseVisualStyleBackColor = True
        '
        'SearchCriteriaAddNewBtn
        '
        Me.SearchCriteriaAddNewBtn.AccessibleName = "SearchCriteriaAddNewBtn"
        Me.SearchCriteriaAddNewBtn.BackColor = System.Drawing.Color.Transparent
        Me.SearchCriteriaAddNewBtn.Image = CType(resources.GetObject("SearchCriteriaAddNewBtn.Image"), System.Drawing.Image)
        Me.SearchCriteriaAddNewBtn.Location = New System.Drawing.Point(1, 162)
        Me.SearchCriteriaAddNewBtn.Name = "SearchCriteriaAddNewBtn"
        Me.SearchCriteriaAddNewBtn.Size = New System.Drawing.Size(25, 25)
        Me.SearchCriteriaAddNewBtn.TabIndex = 0
        Me.ToolTip1.SetToolTip(Me.SearchCriteriaAddNewBtn, "Add New")
        Me.SearchCriteriaAddNewBtn.UseVisualStyleBackColor = False
        '
        'SearchCriteriaDeleteColumnBtn
        '
        Me.SearchCriteriaDeleteColumnBtn.AccessibleName = "SearchCriteriaDeleteColumnBtn"
        Me.SearchCriteriaDeleteColumnBtn.BackColor = System.Drawing.Color.Transparent
        Me.SearchCriteriaDeleteColumnBtn.Image = CType(resources.GetObject("SearchCriteriaDeleteColumnBtn.Image"), System.Drawing.Image)
        Me.SearchCriteriaDeleteColumnBtn.Location = New System.Drawing.Point(1, 192)
        Me.SearchCriteriaDeleteColumnBtn.Name = "SearchCriteriaDeleteColumnBtn"
        Me.SearchCriteriaDeleteColumnBtn.Size = New System.Drawing.Size(25, 25)
        Me.SearchCriteriaDeleteColumnBtn.TabIndex = 0
        Me.ToolTip1.SetToolTip(Me.SearchCriteriaDeleteColumnBtn, "Delete")
        Me.SearchCriteriaDeleteColumnBtn.UseVisualStyleBackColor = False
        '
        'Panel3
        '
        Me.Panel3.AccessibleName = "Panel3"
        Me.Panel3.Controls.Add(Me.SearchCriteriaAddNewBtn)
        Me.Panel3.Controls.Add(Me.SearchCriteriaDeleteColumnBtn)
        Me.Panel3.Location = New System.Drawing.Point(591, 102)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(32, 349)
        Me.Panel3.TabIndex = 141
        '
        'SearchCriteriaDataGridColumnView
        '
        Me.SearchCriteriaDataGridColumnView.AccessibleName = "SearchCriteriaDataGridColumnView"
        Me.SearchCriteriaDataGridColumnView.AllowUserToAddRows = False
        Me.SearchCriteriaDataGridColumnView.AllowUserToDeleteRows = False
        Me.SearchCriteriaDataGridColumnView.AllowUserToResizeRows = False
        DataGridViewCellStyle1.BackColor = System.Drawing.Color.WhiteSmoke
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.Color.Black
        Me.SearchCriteriaDataGridColumnView.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle1
        Me.SearchCriteriaDataGridColumnView.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.SearchCriteriaDataGridColumnView.BackgroundColor = System.Drawing.Color.White
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.SearchCriteriaDataGridColumnView.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle2
        Me.SearchCriteriaDataGridColumnView.ColumnHeadersHeight = 32
        Me.SearchCriteriaDataGridColumnView.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.SearchCriteriaDataGridColumnView.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Col_PropertyName, Me.oRange})
        Me.SearchCriteriaDataGridColumnView.Cursor = System.Windows.Forms.Cursors.Default
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle3.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle3.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle3.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle3.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle3.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.SearchCriteriaDataGridColumnView.DefaultCellStyle = DataGridViewCellStyle3
        Me.SearchCriteriaDataGridColumnView.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnEnter
        Me.SearchCriteriaDataGridColumnView.Location = New System.Drawing.Point(6, 102)
        Me.SearchCriteriaDataGridColumnView.Margin = New System.Windows.Forms.Padding(0)
        Me.SearchCriteriaDataGridColumnView.MultiSelect = False
        Me.SearchCriteriaDataGridColumnView.Name = "SearchCriteriaDataGridColumnView"
        DataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle4.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle4.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle4.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle4.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle4.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.SearchCriteriaDataGridColumnView.RowHeadersDefaultCellStyle = DataGridViewCellStyle4
        Me.SearchCriteriaDataGridColumnView.RowHeadersVisible = False
        Me.SearchCriteriaDataGridColumnView.RowHeadersWidth = 20
        Me.SearchCriteriaDataGridColumnView.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.SearchCriteriaDataGridColumnView.Size = New System.Drawing.Size(580, 386)
        Me.SearchCriteriaDataGridColumnView.TabIndex = 145
        Me.SearchCriteriaDataGridColumnView.TabStop = False
        '
        'Col_PropertyName
        '
        DataGridViewCellStyle5.BackColor = System.Drawing.SystemColors.ControlLight
        Me.Col_PropertyName.DefaultCellStyle = DataGridViewCellStyle5
        Me.Col_PropertyName.FillWeight = 98.97704!
        Me.Col_PropertyName.HeaderText = "Property Name"
        Me.Col_PropertyName.MinimumWidth = 85
        Me.Col_PropertyName.Name = "Col_PropertyName"
        Me.Col_PropertyName.ReadOnly = True
        Me.Col_PropertyName.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'oRange
        '
        Me.oRange.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.oRange.FillWeight = 102.0382!
        Me.oRange.HeaderText = "Tolerance (%)"
        Me.oRange.MinimumWidth = 100
        Me.oRange.Name = "oRange"
        Me.oRange.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'SearchCriteriaCtl
        '
        Me.AccessibleName = "SearchCriteriaCtl"
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.BackColor = System.Drawing.SystemColors.ButtonHighlight
        Me.Controls.Add(Me.RadModelCode)
        Me.Controls.Add(Me.RadPartNo)
        Me.Controls.Add(Me.SearchCriteriaDataGridColumnView)
        Me.Controls.Add(Me.GroupLineSearchCriteria)
        Me.Controls.Add(Me.SearchUsing)
        Me.Controls.Add(Me.Panel3)
        Me.Margin = New System.Windows.Forms.Padding(0)
        Me.Name = "SearchCriteriaCtl"
        Me.Size = New System.Drawing.Size(625, 490)
        Me.Panel3.ResumeLayout(False)
        CType(Me.SearchCriteriaDataGridColumnView, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents GroupLineSearchCriteria As HyDrawControls.GroupLine
    Friend WithEvents SearchUsing As HyDrawControls.GroupLine
    Friend WithEvents RadPartNo As System.Windows.Forms.RadioButton
    Friend WithEvents RadModelCode As System.Windows.Forms.RadioButton
    Friend WithEvents SearchCriteriaAddNewBtn As System.Windows.Forms.Button
    Friend WithEvents SearchCriteriaDeleteColumnBtn As System.Windows.Forms.Button
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents SearchCriteriaDataGridColumnView As System.Windows.Forms.DataGridView
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents Col_PropertyName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents oRange As System.Windows.Forms.DataGridViewTextBoxColumn
End Class

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PropertyDisplayCtl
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
        Dim DataGridViewCellStyle22 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle23 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle24 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle25 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle26 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle27 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.BtnSelectDispProp = New System.Windows.Forms.Button()
        Me.BtnReset = New System.Windows.Forms.Button()
        Me.PortDataGridView = New System.Windows.Forms.DataGridView()
        Me.PortPropertyName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewCheckBoxColumn1 = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.ConnDataGridView = New System.Windows.Forms.DataGridView()
        Me.ConnPropertyName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewCheckBoxColumn2 = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.GroupLineConn = New HyDrawControls.GroupLine()
        Me.GroupLinePort = New HyDrawControls.GroupLine()
        Me.CompDataGridView = New System.Windows.Forms.DataGridView()
        Me.PropertyName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.PropShow = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.ToolTipSettings = New System.Windows.Forms.ToolTip(Me.components)
        Me.DataGridViewTextBoxColumn1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn3 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.LblComp = New System.Windows.Forms.Label()
        CType(Me.PortDataGridView, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ConnDataGridView, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CompDataGridView, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'BtnSelectDispProp
        '
        Me.BtnSelectDispProp.AccessibleName = "BtnSelectDispProp"
        Me.BtnSelectDispProp.Location = New System.Drawing.Point(5, 464)
        Me.BtnSelectDispProp.Margin = New System.Windows.Forms.Padding(0)
        Me.BtnSelectDispProp.Name = "BtnSelectDispProp"
        Me.BtnSelectDispProp.Size = New System.Drawing.Size(90, 25)
        Me.BtnSelectDispProp.TabIndex = 32
        Me.BtnSelectDispProp.Tag = "0"
        Me.BtnSelectDispProp.Text = "None"
        Me.BtnSelectDispProp.UseVisualStyleBackColor = True
        '
        'BtnReset
        '
        Me.BtnReset.AccessibleName = "BtnReset"
        Me.BtnReset.Location = New System.Drawing.Point(542, 464)
        Me.BtnReset.Margin = New System.Windows.Forms.Padding(0)
        Me.BtnReset.Name = "BtnReset"
        Me.BtnReset.Size = New System.Drawing.Size(75, 25)
        Me.BtnReset.TabIndex = 31
        Me.BtnReset.Text = "Reset"
        Me.ToolTipSettings.SetToolTip(Me.BtnReset, "Reset to the display formats defined in the library manager")
        Me.BtnReset.UseVisualStyleBackColor = True
        '
        'PortDataGridView
        '
        Me.PortDataGridView.AccessibleName = "PortDataGridView"
        Me.PortDataGridView.AllowUserToAddRows = False
        Me.PortDataGridView.AllowUserToDeleteRows = False
        Me.PortDataGridView.AllowUserToResizeColumns = False
        Me.PortDataGridView.AllowUserToResizeRows = False
        DataGridViewCellStyle22.BackColor = System.Drawing.Color.WhiteSmoke
        Me.PortDataGridView.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle22
        Me.PortDataGridView.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.PortDataGridView.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.AllCells
        Me.PortDataGridView.BackgroundColor = System.Drawing.SystemColors.ControlLightLight
        Me.PortDataGridView.ColumnHeadersHeight = 31
        Me.PortDataGridView.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.PortDataGridView.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.PortPropertyName, Me.DataGridViewCheckBoxColumn1})
        DataGridViewCellStyle23.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle23.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle23.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle23.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle23.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle23.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle23.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.PortDataGridView.DefaultCellStyle = DataGridViewCellStyle23
        Me.PortDataGridView.Location = New System.Drawing.Point(312, 22)
        Me.PortDataGridView.Name = "PortDataGridView"
        Me.PortDataGridView.RowHeadersVisible = False
        Me.PortDataGridView.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        Me.PortDataGridView.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.PortDataGridView.Size = New System.Drawing.Size(304, 196)
        Me.PortDataGridView.TabIndex = 28
        '
        'PortPropertyName
        '
        Me.PortPropertyName.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.PortPropertyName.FillWeight = 97.72731!
        Me.PortPropertyName.HeaderText = "Property Name"
        Me.PortPropertyName.Name = "PortPropertyName"
        '
        'DataGridViewCheckBoxColumn1
        '
        Me.DataGridViewCheckBoxColumn1.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.DataGridViewCheckBoxColumn1.FillWeight = 100.7498!
        Me.DataGridViewCheckBoxColumn1.HeaderText = "Show"
        Me.DataGridViewCheckBoxColumn1.MinimumWidth = 20
        Me.DataGridViewCheckBoxColumn1.Name = "DataGridViewCheckBoxColumn1"
        Me.DataGridViewCheckBoxColumn1.Width = 75
        '
        'ConnDataGridView
        '
        Me.ConnDataGridView.AccessibleName = "ConnDataGridView"
        Me.ConnDataGridView.AllowUserToAddRows = False
        Me.ConnDataGridView.AllowUserToDeleteRows = False
        Me.ConnDataGridView.AllowUserToOrderColumns = True
        Me.ConnDataGridView.AllowUserToResizeColumns = False
        Me.ConnDataGridView.AllowUserToResizeRows = False
        DataGridViewCellStyle24.BackColor = System.Drawing.Color.WhiteSmoke
        Me.ConnDataGridView.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle24
        Me.ConnDataGridView.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.ConnDataGridView.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.AllCells
        Me.ConnDataGridView.BackgroundColor = System.Drawing.SystemColors.ControlLightLight
        Me.ConnDataGridView.ColumnHeadersHeight = 31
        Me.ConnDataGridView.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.ConnDataGridView.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.ConnPropertyName, Me.DataGridViewCheckBoxColumn2})
        DataGridViewCellStyle25.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle25.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle25.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle25.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle25.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle25.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle25.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.ConnDataGridView.DefaultCellStyle = DataGridViewCellStyle25
        Me.ConnDataGridView.Location = New System.Drawing.Point(312, 245)
        Me.ConnDataGridView.Name = "ConnDataGridView"
        Me.ConnDataGridView.RowHeadersVisible = False
        Me.ConnDataGridView.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.ConnDataGridView.Size = New System.Drawing.Size(304, 210)
        Me.ConnDataGridView.TabIndex = 29
        '
        'ConnPropertyName
        '
        Me.ConnPropertyName.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.ConnPropertyName.HeaderText = "Property Name"
        Me.ConnPropertyName.Name = "ConnPropertyName"
        '
        'DataGridViewCheckBoxColumn2
        '
        Me.DataGridViewCheckBoxColumn2.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.DataGridViewCheckBoxColumn2.HeaderText = "Show"
        Me.DataGridViewCheckBoxColumn2.MinimumWidth = 20
        Me.DataGridViewCheckBoxColumn2.Name = "DataGridViewCheckBoxColumn2"
        Me.DataGridViewCheckBoxColumn2.Width = 75
        '
        'GroupLineConn
        '
        Me.GroupLineConn.AccessibleName = "GroupLineConn"
        Me.GroupLineConn.Caption = "Connections"
        Me.GroupLineConn.LineColor = System.Drawing.Color.DarkGray
        Me.GroupLineConn.Location = New System.Drawing.Point(310, 223)
        Me.GroupLineConn.Margin = New System.Windows.Forms.Padding(0)
        Me.GroupLineConn.Name = "GroupLineConn"
        Me.GroupLineConn.Size = New System.Drawing.Size(66, 19)
        Me.GroupLineConn.TabIndex = 25
        Me.GroupLineConn.TextColor = System.Drawing.SystemColors.ActiveCaptionText
        '
        'GroupLinePort
        '
        Me.GroupLinePort.AccessibleName = "GroupLinePort"
        Me.GroupLinePort.Caption = "External Ports"
        Me.GroupLinePort.LineColor = System.Drawing.Color.DarkGray
        Me.GroupLinePort.Location = New System.Drawing.Point(309, 0)
        Me.GroupLinePort.Margin = New System.Windows.Forms.Padding(0)
        Me.GroupLinePort.Name = "GroupLinePort"
        Me.GroupLinePort.Size = New System.Drawing.Size(73, 19)
        Me.GroupLinePort.TabIndex = 26
        Me.GroupLinePort.TextColor = System.Drawing.SystemColors.ActiveCaptionText
        '
        'CompDataGridView
        '
        Me.CompDataGridView.AccessibleName = "CompDataGridView"
        Me.CompDataGridView.AllowUserToAddRows = False
        Me.CompDataGridView.AllowUserToDeleteRows = False
        Me.CompDataGridView.AllowUserToOrderColumns = True
        Me.CompDataGridView.AllowUserToResizeColumns = False
        Me.CompDataGridView.AllowUserToResizeRows = False
        DataGridViewCellStyle26.BackColor = System.Drawing.Color.WhiteSmoke
        Me.CompDataGridView.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle26
        Me.CompDataGridView.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.CompDataGridView.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.AllCells
        Me.CompDataGridView.BackgroundColor = System.Drawing.SystemColors.ControlLightLight
        Me.CompDataGridView.ColumnHeadersHeight = 31
        Me.CompDataGridView.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.CompDataGridView.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.PropertyName, Me.PropShow})
        DataGridViewCellStyle27.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle27.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle27.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle27.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle27.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle27.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle27.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.CompDataGridView.DefaultCellStyle = DataGridViewCellStyle27
        Me.CompDataGridView.Location = New System.Drawing.Point(6, 22)
        Me.CompDataGridView.Name = "CompDataGridView"
        Me.CompDataGridView.RowHeadersVisible = False
        Me.CompDataGridView.RowTemplate.Height = 17
        Me.CompDataGridView.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.CompDataGridView.Size = New System.Drawing.Size(296, 433)
        Me.CompDataGridView.TabIndex = 30
        '
        'PropertyName
        '
        Me.PropertyName.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.PropertyName.HeaderText = "Property Name"
        Me.PropertyName.Name = "PropertyName"
        '
        'PropShow
        '
        Me.PropShow.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.PropShow.HeaderText = "Show"
        Me.PropShow.MinimumWidth = 20
        Me.PropShow.Name = "PropShow"
        Me.PropShow.Width = 75
        '
        'DataGridViewTextBoxColumn1
        '
        Me.DataGridViewTextBoxColumn1.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.DataGridViewTextBoxColumn1.HeaderText = "Property Name"
        Me.DataGridViewTextBoxColumn1.Name = "DataGridViewTextBoxColumn1"
        '
        'DataGridViewTextBoxColumn2
        '
        Me.DataGridViewTextBoxColumn2.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.DataGridViewTextBoxColumn2.HeaderText = "Property Name"
        Me.DataGridViewTextBoxColumn2.Name = "DataGridViewTextBoxColumn2"
        '
        'DataGridViewTextBoxColumn3
        '
        Me.DataGridViewTextBoxColumn3.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.DataGridViewTextBoxColumn3.FillWeight = 98.47716!
        Me.DataGridViewTextBoxColumn3.HeaderText = "Property Name"
        Me.DataGridViewTextBoxColumn3.Name = "DataGridViewTextBoxColumn3"
        '
        'LblComp
        '
        Me.LblComp.AutoSize = True
        Me.LblComp.Location = New System.Drawing.Point(6, 4)
        Me.LblComp.Name = "LblComp"
        Me.LblComp.Size = New System.Drawing.Size(66, 13)
        Me.LblComp.TabIndex = 33
        Me.LblComp.Text = "Components"
        '
        'PropertyDisplayCtl
        '
        Me.AccessibleName = "PropertyDisplay"
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.BackColor = System.Drawing.SystemColors.ButtonHighlight
        Me.Controls.Add(Me.LblComp)
        Me.Controls.Add(Me.BtnSelectDispProp)
        Me.Controls.Add(Me.BtnReset)
        Me.Controls.Add(Me.PortDataGridView)
        Me.Controls.Add(Me.ConnDataGridView)
        Me.Controls.Add(Me.GroupLineConn)
        Me.Controls.Add(Me.GroupLinePort)
        Me.Controls.Add(Me.CompDataGridView)
        Me.Margin = New System.Windows.Forms.Padding(0)
        Me.Name = "PropertyDisplayCtl"
        Me.Size = New System.Drawing.Size(625, 525)
        CType(Me.PortDataGridView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ConnDataGridView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CompDataGridView, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents BtnSelectDispProp As System.Windows.Forms.Button
    Friend WithEvents BtnReset As System.Windows.Forms.Button
    Friend WithEvents PortDataGridView As System.Windows.Forms.DataGridView
    Friend WithEvents ConnDataGridView As System.Windows.Forms.DataGridView
    Friend WithEvents GroupLineConn As HyDrawControls.GroupLine
    Friend WithEvents GroupLinePort As HyDrawControls.GroupLine
    Friend WithEvents CompDataGridView As System.Windows.Forms.DataGridView
    Friend WithEvents ToolTipSettings As System.Windows.Forms.ToolTip
    Friend WithEvents DataGridViewTextBoxColumn1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn2 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn3 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents PortPropertyName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewCheckBoxColumn1 As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents ConnPropertyName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewCheckBoxColumn2 As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents PropertyName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents PropShow As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents LblComp As System.Windows.Forms.Label

End Class

Imports System.ComponentModel
Imports System.Data.SqlClient
Imports HyDrawControls
Imports System.Resources
Imports HyDrawCAD2024_Utility
Imports System.Windows.Forms



<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ConnectionAppCtl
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
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle5 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle6 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle7 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.ToolTipSettings = New System.Windows.Forms.ToolTip(Me.components)
        Me.BtnReset = New System.Windows.Forms.Button()
        Me.PanelConnection = New System.Windows.Forms.Panel()
        Me.GroupLine13 = New HyDrawControls.GroupLine()
        Me.DGVConnections = New System.Windows.Forms.DataGridView()
        Me.ConnectionName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Type = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.ConnectionScale = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ConnectionLayer = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.ConnectionLineWeight = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.InternalName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn3 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.PanelConnection.SuspendLayout()
        CType(Me.DGVConnections, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'BtnReset
        '
        Me.BtnReset.AccessibleName = "BtnReset"
        Me.BtnReset.Location = New System.Drawing.Point(542, 464)
        Me.BtnReset.Name = "BtnReset"
        Me.BtnReset.Size = New System.Drawing.Size(75, 25)
        Me.BtnReset.TabIndex = 163
        Me.BtnReset.Text = "Reset"
        Me.ToolTipSettings.SetToolTip(Me.BtnReset, "Reset to the connection properties defined in the Library Manager")
        Me.BtnReset.UseVisualStyleBackColor = True
        '
        'PanelConnection
        '
        Me.PanelConnection.AccessibleName = "PanelConnection"
        Me.PanelConnection.Controls.Add(Me.GroupLine13)
        Me.PanelConnection.Controls.Add(Me.DGVConnections)
        Me.PanelConnection.Location = New System.Drawing.Point(6, 0)
        Me.PanelConnection.Margin = New System.Windows.Forms.Padding(0)
        Me.PanelConnection.Name = "PanelConnection"
        Me.PanelConnection.Size = New System.Drawing.Size(610, 458)
        Me.PanelConnection.TabIndex = 248
        '
        'GroupLine13
        '
        Me.GroupLine13.AccessibleName = "GroupLine13"
        Me.GroupLine13.Caption = "Connection properties            "
        Me.GroupLine13.LineColor = System.Drawing.Color.DarkGray
        Me.GroupLine13.Location = New System.Drawing.Point(0, 0)
        Me.GroupLine13.Margin = New System.Windows.Forms.Padding(0)
        Me.GroupLine13.Name = "GroupLine13"
        Me.GroupLine13.Size = New System.Drawing.Size(128, 18)
        Me.GroupLine13.TabIndex = 249
        Me.GroupLine13.TabStop = False
        Me.GroupLine13.TextColor = System.Drawing.SystemColors.ActiveCaptionText
        '
        'DGVConnections
        '
        Me.DGVConnections.AccessibleName = "DGVConnections"
        Me.DGVConnections.AllowUserToAddRows = False
        Me.DGVConnections.AllowUserToDeleteRows = False
        Me.DGVConnections.AllowUserToResizeRows = False
        DataGridViewCellStyle3.BackColor = System.Drawing.Color.WhiteSmoke
        DataGridViewCellStyle3.SelectionForeColor = System.Drawing.Color.Black
        Me.DGVConnections.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle3
        Me.DGVConnections.BackgroundColor = System.Drawing.Color.White
        DataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle4.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle4.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle4.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle4.SelectionForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle4.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DGVConnections.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle4
        Me.DGVConnections.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DGVConnections.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.ConnectionName, Me.Type, Me.ConnectionScale, Me.ConnectionLayer, Me.ConnectionLineWeight, Me.InternalName})
        Me.DGVConnections.Cursor = System.Windows.Forms.Cursors.Default
        DataGridViewCellStyle5.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle5.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle5.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle5.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle5.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle5.SelectionForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle5.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DGVConnections.DefaultCellStyle = DataGridViewCellStyle5
        Me.DGVConnections.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnEnter
        Me.DGVConnections.Location = New System.Drawing.Point(0, 21)
        Me.DGVConnections.Margin = New System.Windows.Forms.Padding(0)
        Me.DGVConnections.MultiSelect = False
        Me.DGVConnections.Name = "DGVConnections"
        DataGridViewCellStyle6.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle6.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle6.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle6.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle6.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle6.SelectionForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle6.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DGVConnections.RowHeadersDefaultCellStyle = DataGridViewCellStyle6
        Me.DGVConnections.RowHeadersVisible = False
        Me.DGVConnections.RowHeadersWidth = 20
        DataGridViewCellStyle7.SelectionForeColor = System.Drawing.Color.Black
        Me.DGVConnections.RowsDefaultCellStyle = DataGridViewCellStyle7
        Me.DGVConnections.RowTemplate.DefaultCellStyle.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DGVConnections.RowTemplate.DefaultCellStyle.SelectionForeColor = System.Drawing.Color.Black
        Me.DGVConnections.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.DGVConnections.ShowCellErrors = False
        Me.DGVConnections.ShowRowErrors = False
        Me.DGVConnections.Size = New System.Drawing.Size(610, 437)
        Me.DGVConnections.TabIndex = 246
        Me.DGVConnections.TabStop = False
        '
        'ConnectionName
        '
        Me.ConnectionName.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control
        Me.ConnectionName.DefaultCellStyle = DataGridViewCellStyle1
        Me.ConnectionName.FillWeight = 99.49239!
        Me.ConnectionName.HeaderText = "Name"
        Me.ConnectionName.MinimumWidth = 100
        Me.ConnectionName.Name = "ConnectionName"
        Me.ConnectionName.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.ConnectionName.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'Type
        '
        Me.Type.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.Type.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Type.HeaderText = "Type"
        Me.Type.Items.AddRange(New Object() {"Pressure", "Tank", "Pilot", "Drain", "Suction"})
        Me.Type.MinimumWidth = 100
        Me.Type.Name = "Type"
        '
        'ConnectionScale
        '
        Me.ConnectionScale.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.ColumnHeader
        Me.ConnectionScale.FillWeight = 101.5228!
        Me.ConnectionScale.HeaderText = "Scale"
        Me.ConnectionScale.MinimumWidth = 50
        Me.ConnectionScale.Name = "ConnectionScale"
        Me.ConnectionScale.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.ConnectionScale.Width = 50
        '
        'ConnectionLayer
        '
        Me.ConnectionLayer.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.ConnectionLayer.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ConnectionLayer.HeaderText = "Layer"
        Me.ConnectionLayer.MinimumWidth = 85
        Me.ConnectionLayer.Name = "ConnectionLayer"
        '
        'ConnectionLineWeight
        '
        Me.ConnectionLineWeight.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.ConnectionLineWeight.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ConnectionLineWeight.HeaderText = "Weight"
        Me.ConnectionLineWeight.MaxDropDownItems = 100
        Me.ConnectionLineWeight.MinimumWidth = 65
        Me.ConnectionLineWeight.Name = "ConnectionLineWeight"
        Me.ConnectionLineWeight.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        '
        'InternalName
        '
        Me.InternalName.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.InternalName.HeaderText = "Internal Name"
        Me.InternalName.Name = "InternalName"
        Me.InternalName.ReadOnly = True
        Me.InternalName.Visible = False
        Me.InternalName.Width = 50
        '
        'DataGridViewTextBoxColumn1
        '
        Me.DataGridViewTextBoxColumn1.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        DataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Control
        Me.DataGridViewTextBoxColumn1.DefaultCellStyle = DataGridViewCellStyle2
        Me.DataGridViewTextBoxColumn1.FillWeight = 99.49239!
        Me.DataGridViewTextBoxColumn1.HeaderText = "Type"
        Me.DataGridViewTextBoxColumn1.MinimumWidth = 75
        Me.DataGridViewTextBoxColumn1.Name = "DataGridViewTextBoxColumn1"
        Me.DataGridViewTextBoxColumn1.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DataGridViewTextBoxColumn1.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'DataGridViewTextBoxColumn2
        '
        Me.DataGridViewTextBoxColumn2.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.ColumnHeader
        Me.DataGridViewTextBoxColumn2.FillWeight = 101.5228!
        Me.DataGridViewTextBoxColumn2.HeaderText = "Scale"
        Me.DataGridViewTextBoxColumn2.MinimumWidth = 60
        Me.DataGridViewTextBoxColumn2.Name = "DataGridViewTextBoxColumn2"
        Me.DataGridViewTextBoxColumn2.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'DataGridViewTextBoxColumn3
        '
        Me.DataGridViewTextBoxColumn3.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.DataGridViewTextBoxColumn3.HeaderText = "Internal Name"
        Me.DataGridViewTextBoxColumn3.Name = "DataGridViewTextBoxColumn3"
        Me.DataGridViewTextBoxColumn3.ReadOnly = True
        Me.DataGridViewTextBoxColumn3.Visible = False
        '
        'ConnectionAppCtl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.Controls.Add(Me.PanelConnection)
        Me.Controls.Add(Me.BtnReset)
        Me.Margin = New System.Windows.Forms.Padding(0)
        Me.Name = "ConnectionAppCtl"
        Me.Size = New System.Drawing.Size(625, 495)
        Me.PanelConnection.ResumeLayout(False)
        CType(Me.DGVConnections, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ToolTipSettings As System.Windows.Forms.ToolTip
    Friend WithEvents PanelConnection As System.Windows.Forms.Panel
    Friend WithEvents DGVConnections As System.Windows.Forms.DataGridView
    Friend WithEvents GroupLine13 As HyDrawControls.GroupLine
    Friend WithEvents DataGridViewTextBoxColumn1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn2 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn3 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ConnectionName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Type As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents ConnectionScale As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ConnectionLayer As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents ConnectionLineWeight As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents InternalName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents BtnReset As System.Windows.Forms.Button
End Class

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AddNewSubSystem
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
        Me.butOK = New System.Windows.Forms.Button()
        Me.butCancel = New System.Windows.Forms.Button()
        Me.Panel7 = New System.Windows.Forms.Panel()
        Me.PropGridModelProperties = New HyDrawSystem.Editproperties()
        Me.PanelTypeGridSpace = New System.Windows.Forms.Panel()
        Me.PropGridType = New HyDrawSystem.Editproperties()
        Me.Panel7.SuspendLayout()
        Me.SuspendLayout()
        '
        'butOK
        '
        Me.butOK.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.butOK.BackColor = System.Drawing.SystemColors.Control
        Me.butOK.Cursor = System.Windows.Forms.Cursors.Default
        Me.butOK.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.butOK.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.butOK.ForeColor = System.Drawing.SystemColors.ControlText
        Me.butOK.Location = New System.Drawing.Point(104, 15)
        Me.butOK.Name = "butOK"
        Me.butOK.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.butOK.Size = New System.Drawing.Size(75, 25)
        Me.butOK.TabIndex = 3
        Me.butOK.Text = "OK"
        Me.butOK.UseVisualStyleBackColor = False
        '
        'butCancel
        '
        Me.butCancel.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.butCancel.BackColor = System.Drawing.SystemColors.Control
        Me.butCancel.Cursor = System.Windows.Forms.Cursors.Default
        Me.butCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.butCancel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.butCancel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.butCancel.Location = New System.Drawing.Point(185, 15)
        Me.butCancel.Name = "butCancel"
        Me.butCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.butCancel.Size = New System.Drawing.Size(75, 25)
        Me.butCancel.TabIndex = 2
        Me.butCancel.Text = "Cancel"
        Me.butCancel.UseVisualStyleBackColor = True
        '
        'Panel7
        '
        Me.Panel7.BackColor = System.Drawing.SystemColors.Control
        Me.Panel7.Controls.Add(Me.butOK)
        Me.Panel7.Controls.Add(Me.butCancel)
        Me.Panel7.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel7.Location = New System.Drawing.Point(0, 275)
        Me.Panel7.Name = "Panel7"
        Me.Panel7.Size = New System.Drawing.Size(365, 51)
        Me.Panel7.TabIndex = 21
        '
        'PropGridModelProperties
        '
        Me.PropGridModelProperties.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.PropGridModelProperties.BackColor = System.Drawing.SystemColors.Control
        Me.PropGridModelProperties.Caption = "Model Properties"
        Me.PropGridModelProperties.CaptionFontBold = True
        Me.PropGridModelProperties.DeleteButtonEnabled = True
        Me.PropGridModelProperties.DeleteButtonVisible = False
        Me.PropGridModelProperties.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PropGridModelProperties.ExpandCollapseButtonVisible = True
        Me.PropGridModelProperties.FetchButtonVisible = False
        Me.PropGridModelProperties.IncludeinPartListVisible = False
        Me.PropGridModelProperties.InitialColumnWidth = 150
        Me.PropGridModelProperties.Location = New System.Drawing.Point(0, 82)
        Me.PropGridModelProperties.Name = "PropGridModelProperties"
        Me.PropGridModelProperties.NewButtonVisible = False
        Me.PropGridModelProperties.NoteButtonVisible = False
        Me.PropGridModelProperties.PropertyVisible = False
        Me.PropGridModelProperties.SaveButtonVisible = False
        Me.PropGridModelProperties.SelectedObject = Nothing
        Me.PropGridModelProperties.SelectedObjects = New Object(-1) {}
        Me.PropGridModelProperties.Size = New System.Drawing.Size(365, 193)
        Me.PropGridModelProperties.TabIndex = 18
        '
        'PanelTypeGridSpace
        '
        Me.PanelTypeGridSpace.BackColor = System.Drawing.SystemColors.Control
        Me.PanelTypeGridSpace.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelTypeGridSpace.Location = New System.Drawing.Point(0, 72)
        Me.PanelTypeGridSpace.Name = "PanelTypeGridSpace"
        Me.PanelTypeGridSpace.Size = New System.Drawing.Size(365, 10)
        Me.PanelTypeGridSpace.TabIndex = 19
        '
        'PropGridType
        '
        Me.PropGridType.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.PropGridType.BackColor = System.Drawing.SystemColors.Control
        Me.PropGridType.Caption = "Type"
        Me.PropGridType.CaptionFontBold = True
        Me.PropGridType.DeleteButtonEnabled = True
        Me.PropGridType.DeleteButtonVisible = False
        Me.PropGridType.Dock = System.Windows.Forms.DockStyle.Top
        Me.PropGridType.ExpandCollapseButtonVisible = True
        Me.PropGridType.FetchButtonVisible = False
        Me.PropGridType.IncludeinPartListVisible = False
        Me.PropGridType.InitialColumnWidth = 150
        Me.PropGridType.Location = New System.Drawing.Point(0, 0)
        Me.PropGridType.Name = "PropGridType"
        Me.PropGridType.NewButtonVisible = False
        Me.PropGridType.NoteButtonVisible = False
        Me.PropGridType.PropertyVisible = False
        Me.PropGridType.SaveButtonVisible = False
        Me.PropGridType.SelectedObject = Nothing
        Me.PropGridType.SelectedObjects = New Object(-1) {}
        Me.PropGridType.Size = New System.Drawing.Size(365, 72)
        Me.PropGridType.TabIndex = 20
        '
        'AddNewSubSystem
        '
        Me.AcceptButton = Me.butOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.butCancel
        Me.ClientSize = New System.Drawing.Size(365, 326)
        Me.Controls.Add(Me.PropGridModelProperties)
        Me.Controls.Add(Me.Panel7)
        Me.Controls.Add(Me.PanelTypeGridSpace)
        Me.Controls.Add(Me.PropGridType)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "AddNewSubSystem"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Add New Sub-system"
        Me.Panel7.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Public WithEvents butOK As System.Windows.Forms.Button
    Public WithEvents butCancel As System.Windows.Forms.Button
    Friend WithEvents Panel7 As System.Windows.Forms.Panel
    Friend WithEvents PropGridModelProperties As HyDrawSystem.Editproperties
    Friend WithEvents PanelTypeGridSpace As System.Windows.Forms.Panel
    Friend WithEvents PropGridType As HyDrawSystem.Editproperties
End Class

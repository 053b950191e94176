<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PortUserControl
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(PortUserControl))
        Me.lblDropDown = New System.Windows.Forms.Label()
        Me.PortPanel = New System.Windows.Forms.Panel()
        Me.DropDownPanel = New System.Windows.Forms.Panel()
        Me.BtnHeading = New System.Windows.Forms.Button()
        Me.DropDownPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblDropDown
        '
        Me.lblDropDown.AccessibleName = "lblDropDown"
        Me.lblDropDown.BackColor = System.Drawing.Color.Transparent
        Me.lblDropDown.Image = CType(resources.GetObject("lblDropDown.Image"), System.Drawing.Image)
        Me.lblDropDown.Location = New System.Drawing.Point(0, 0)
        Me.lblDropDown.Name = "lblDropDown"
        Me.lblDropDown.Size = New System.Drawing.Size(9, 4)
        Me.lblDropDown.TabIndex = 133
        '
        'PortPanel
        '
        Me.PortPanel.AccessibleName = "PortPanel"
        Me.PortPanel.AutoScroll = True
        Me.PortPanel.AutoSize = True
        Me.PortPanel.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.PortPanel.BackColor = System.Drawing.Color.White
        Me.PortPanel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PortPanel.Location = New System.Drawing.Point(0, 51)
        Me.PortPanel.Margin = New System.Windows.Forms.Padding(0)
        Me.PortPanel.MaximumSize = New System.Drawing.Size(170, 100)
        Me.PortPanel.MinimumSize = New System.Drawing.Size(60, 100)
        Me.PortPanel.Name = "PortPanel"
        Me.PortPanel.Size = New System.Drawing.Size(60, 100)
        Me.PortPanel.TabIndex = 136
        Me.PortPanel.Visible = False
        '
        'DropDownPanel
        '
        Me.DropDownPanel.AccessibleDescription = "DropDownPanel"
        Me.DropDownPanel.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.DropDownPanel.Controls.Add(Me.lblDropDown)
        Me.DropDownPanel.Location = New System.Drawing.Point(30, 40)
        Me.DropDownPanel.Name = "DropDownPanel"
        Me.DropDownPanel.Size = New System.Drawing.Size(9, 4)
        Me.DropDownPanel.TabIndex = 138
        '
        'BtnHeading
        '
        Me.BtnHeading.AccessibleName = "BtnHeading"
        Me.BtnHeading.BackColor = System.Drawing.Color.White
        Me.BtnHeading.FlatAppearance.BorderColor = System.Drawing.SystemColors.Control
        Me.BtnHeading.FlatAppearance.BorderSize = 0
        Me.BtnHeading.Image = My.Resources.Resources.Roundopen_modify
        Me.BtnHeading.Location = New System.Drawing.Point(0, 0)
        Me.BtnHeading.Margin = New System.Windows.Forms.Padding(0)
        Me.BtnHeading.Name = "BtnHeading"
        Me.BtnHeading.Padding = New System.Windows.Forms.Padding(3)
        Me.BtnHeading.Size = New System.Drawing.Size(70, 50)
        Me.BtnHeading.TabIndex = 137
        Me.BtnHeading.TabStop = False
        Me.BtnHeading.UseVisualStyleBackColor = False
        '
        'PortUserControl
        '
        Me.Controls.Add(Me.PortPanel)
        Me.Controls.Add(Me.DropDownPanel)
        Me.Controls.Add(Me.BtnHeading)
        Me.MaximumSize = New System.Drawing.Size(222, 170)
        Me.MinimumSize = New System.Drawing.Size(80, 75)
        Me.Name = "PortUserControl"
        Me.Size = New System.Drawing.Size(222, 170)
        Me.DropDownPanel.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblDropDown As System.Windows.Forms.Label
    Friend WithEvents PortPanel As System.Windows.Forms.Panel
    Friend WithEvents DropDownPanel As System.Windows.Forms.Panel
    Friend WithEvents BtnHeading As System.Windows.Forms.Button

End Class

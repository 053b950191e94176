<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class HyDrawInformation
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
        Me.supportLink = New System.Windows.Forms.LinkLabel()
        Me.lblErrorMsg = New System.Windows.Forms.Label()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'supportLink
        '
        Me.supportLink.LinkArea = New System.Windows.Forms.LinkArea(67, 28)
        Me.supportLink.Location = New System.Drawing.Point(8, 54)
        Me.supportLink.Name = "supportLink"
        Me.supportLink.Size = New System.Drawing.Size(419, 30)
        Me.supportLink.TabIndex = 2
        Me.supportLink.TabStop = True
        Me.supportLink.Text = "For more information on this facilities please click on the link." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "My Online Database in " & _
            "HyDraw"
        Me.supportLink.UseCompatibleTextRendering = True
        '
        'lblErrorMsg
        '
        Me.lblErrorMsg.Location = New System.Drawing.Point(8, 8)
        Me.lblErrorMsg.Name = "lblErrorMsg"
        Me.lblErrorMsg.Size = New System.Drawing.Size(419, 35)
        Me.lblErrorMsg.TabIndex = 1
        Me.lblErrorMsg.Text = "Your component database can be made available to you over the web so that you can" & _
            " continue to use your data in office or from your home or while traveling."
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(344, 92)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(75, 25)
        Me.Button1.TabIndex = 3
        Me.Button1.Text = "OK"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'HyDrawInformation
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(431, 126)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.supportLink)
        Me.Controls.Add(Me.lblErrorMsg)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "HyDrawInformation"
        Me.ShowIcon = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "HyDraw CAD 2022"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents supportLink As System.Windows.Forms.LinkLabel
    Friend WithEvents lblErrorMsg As System.Windows.Forms.Label
    Friend WithEvents Button1 As System.Windows.Forms.Button
End Class

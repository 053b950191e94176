<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FDisplayFormat_Library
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
        Me.DisplayFormatList = New System.Windows.Forms.ListBox()
        Me.GroupLine1 = New HyDrawControls.GroupLine()
        Me.Cancel = New System.Windows.Forms.Button()
        Me.AddDisplay = New System.Windows.Forms.Button()
        Me.PanelDisplay = New System.Windows.Forms.Panel()
        Me.PanelDisplay.SuspendLayout
        Me.SuspendLayout
        '
        'DisplayFormatList
        '
        Me.DisplayFormatList.AccessibleName = "DisplayFormatList"
        Me.DisplayFormatList.FormattingEnabled = true
        Me.DisplayFormatList.Location = New System.Drawing.Point(10, 27)
        Me.DisplayFormatList.Name = "DisplayFormatList"
        Me.DisplayFormatList.Size = New System.Drawing.Size(337, 108)
        Me.DisplayFormatList.TabIndex = 4
        '
        'GroupLine1
        '
        Me.GroupLine1.AccessibleName = "GroupLine1"
        Me.GroupLine1.Caption = "Display formats"
        Me.GroupLine1.LineColor = System.Drawing.Color.DarkGray
        Me.GroupLine1.Location = New System.Drawing.Point(7, 5)
        Me.GroupLine1.Margin = New System.Windows.Forms.Padding(0)
        Me.GroupLine1.Name = "GroupLine1"
        Me.GroupLine1.Size = New System.Drawing.Size(340, 17)
        Me.GroupLine1.TabIndex = 18
        Me.GroupLine1.TextColor = System.Drawing.SystemColors.ActiveCaptionText
        '
        'Cancel
        '
        Me.Cancel.AccessibleName = "Cancel"
        Me.Cancel.Location = New System.Drawing.Point(278, 148)
        Me.Cancel.Name = "Cancel"
        Me.Cancel.Size = New System.Drawing.Size(70, 24)
        Me.Cancel.TabIndex = 34
        Me.Cancel.Text = "Cancel"
        Me.Cancel.UseVisualStyleBackColor = true
        '
        'AddDisplay
        '
        Me.AddDisplay.AccessibleName = "AddDisplay"
        Me.AddDisplay.Enabled = false
        Me.AddDisplay.Location = New System.Drawing.Point(203, 148)
        Me.AddDisplay.Name = "AddDisplay"
        Me.AddDisplay.Size = New System.Drawing.Size(70, 24)
        Me.AddDisplay.TabIndex = 33
        Me.AddDisplay.Text = "Add"
        Me.AddDisplay.UseVisualStyleBackColor = true
        '
        'PanelDisplay
        '
        Me.PanelDisplay.AccessibleName = "PanelDisplay"
        Me.PanelDisplay.Controls.Add(Me.GroupLine1)
        Me.PanelDisplay.Controls.Add(Me.DisplayFormatList)
        Me.PanelDisplay.Controls.Add(Me.Cancel)
        Me.PanelDisplay.Controls.Add(Me.AddDisplay)
        Me.PanelDisplay.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelDisplay.Location = New System.Drawing.Point(0, 0)
        Me.PanelDisplay.Name = "PanelDisplay"
        Me.PanelDisplay.Size = New System.Drawing.Size(357, 181)
        Me.PanelDisplay.TabIndex = 41
        '
        'FDisplayFormat_Library
        '
        Me.AccessibleName = "FDisplayFormat_Library"
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96!, 96!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(357, 181)
        Me.Controls.Add(Me.PanelDisplay)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = false
        Me.MinimizeBox = false
        Me.Name = "FDisplayFormat_Library"
        Me.ShowIcon = false
        Me.Text = "Add Display Format"
        Me.PanelDisplay.ResumeLayout(false)
        Me.ResumeLayout(false)

End Sub

    Friend WithEvents DisplayFormatList As ListBox
    Friend WithEvents GroupLine1 As HyDrawControls.GroupLine
    Friend WithEvents Cancel As Button
    Friend WithEvents AddDisplay As Button
    Friend WithEvents PanelDisplay As Panel
End Class

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ShowAllProperties
    Inherits System.Windows.Forms.Form

    'Form 覆寫 Dispose 以清除元件清單。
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

    '為 Windows Form 設計工具的必要項
    Private components As System.ComponentModel.IContainer

    '注意: 以下為 Windows Form 設計工具所需的程序
    '可以使用 Windows Form 設計工具進行修改。
    '請不要使用程式碼編輯器進行修改。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.chkListProps = New System.Windows.Forms.CheckedListBox
        Me.Buttons_Panel = New System.Windows.Forms.TableLayoutPanel
        Me.Prop_OK_Button = New System.Windows.Forms.Button
        Me.Prop_Cancel_Button = New System.Windows.Forms.Button
        Me.GroupLine1 = New HyDrawControls.GroupLine
        Me.Buttons_Panel.SuspendLayout()
        Me.SuspendLayout()
        '
        'chkListProps
        '
        Me.chkListProps.AccessibleName = "chkListProps"
        Me.chkListProps.CheckOnClick = True
        Me.chkListProps.ColumnWidth = 200
        Me.chkListProps.FormattingEnabled = True
        Me.chkListProps.Items.AddRange(New Object() {"1", "1", "1", "1", "1", "1", "1", "1", "1", "1", "1", "1", "1", "1", "1", "1", "1", "1", "1", "1"})
        Me.chkListProps.Location = New System.Drawing.Point(10, 27)
        Me.chkListProps.MultiColumn = True
        Me.chkListProps.Name = "chkListProps"
        Me.chkListProps.Size = New System.Drawing.Size(480, 289)
        Me.chkListProps.TabIndex = 7
        '
        'Buttons_Panel
        '
        Me.Buttons_Panel.AccessibleName = "Buttons_Panel"
        Me.Buttons_Panel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Buttons_Panel.ColumnCount = 2
        Me.Buttons_Panel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.Buttons_Panel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.Buttons_Panel.Controls.Add(Me.Prop_OK_Button, 0, 0)
        Me.Buttons_Panel.Controls.Add(Me.Prop_Cancel_Button, 1, 0)
        Me.Buttons_Panel.Location = New System.Drawing.Point(334, 324)
        Me.Buttons_Panel.Name = "Buttons_Panel"
        Me.Buttons_Panel.RowCount = 1
        Me.Buttons_Panel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.Buttons_Panel.Size = New System.Drawing.Size(160, 36)
        Me.Buttons_Panel.TabIndex = 10
        '
        'Prop_OK_Button
        '
        Me.Prop_OK_Button.AccessibleName = "Prop_OK_Button"
        Me.Prop_OK_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Prop_OK_Button.Location = New System.Drawing.Point(3, 5)
        Me.Prop_OK_Button.Name = "Prop_OK_Button"
        Me.Prop_OK_Button.Size = New System.Drawing.Size(74, 25)
        Me.Prop_OK_Button.TabIndex = 0
        Me.Prop_OK_Button.Text = "OK"
        '
        'Prop_Cancel_Button
        '
        Me.Prop_Cancel_Button.AccessibleName = "Prop_Cancel_Button"
        Me.Prop_Cancel_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Prop_Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Prop_Cancel_Button.Location = New System.Drawing.Point(83, 5)
        Me.Prop_Cancel_Button.Name = "Prop_Cancel_Button"
        Me.Prop_Cancel_Button.Size = New System.Drawing.Size(74, 25)
        Me.Prop_Cancel_Button.TabIndex = 1
        Me.Prop_Cancel_Button.Text = "Cancel"
        '
        'GroupLine1
        '
        Me.GroupLine1.AccessibleName = "GroupLine1"
        Me.GroupLine1.Caption = "Available Model properties"
        Me.GroupLine1.LineColor = System.Drawing.Color.DarkGray
        Me.GroupLine1.Location = New System.Drawing.Point(8, 5)
        Me.GroupLine1.Margin = New System.Windows.Forms.Padding(0)
        Me.GroupLine1.Name = "GroupLine1"
        Me.GroupLine1.Size = New System.Drawing.Size(482, 19)
        Me.GroupLine1.TabIndex = 11
        Me.GroupLine1.TextColor = System.Drawing.SystemColors.ActiveCaptionText
        '
        'ShowAllProperties
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(500, 363)
        Me.Controls.Add(Me.GroupLine1)
        Me.Controls.Add(Me.Buttons_Panel)
        Me.Controls.Add(Me.chkListProps)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ShowAllProperties"
        Me.ShowIcon = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Select Search Criteria"
        Me.Buttons_Panel.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents chkListProps As System.Windows.Forms.CheckedListBox
    Friend WithEvents Buttons_Panel As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents Prop_OK_Button As System.Windows.Forms.Button
    Friend WithEvents Prop_Cancel_Button As System.Windows.Forms.Button
    Friend WithEvents GroupLine1 As HyDrawControls.GroupLine
End Class

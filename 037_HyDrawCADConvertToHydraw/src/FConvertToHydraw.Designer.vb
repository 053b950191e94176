<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FConvertToHydraw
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
        Me.GrpCTHSymbol = New System.Windows.Forms.GroupBox()
        Me.Btn_ConvertComp = New System.Windows.Forms.Button()
        Me.LblSelComp = New System.Windows.Forms.Label()
        Me.Btn_SelComp = New System.Windows.Forms.Button()
        Me.TxtItmId = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.LblCompType = New System.Windows.Forms.Label()
        Me.ComboCompType = New System.Windows.Forms.ComboBox()
        Me.GrpCTHConn = New System.Windows.Forms.GroupBox()
        Me.Btn_ConvertCon = New System.Windows.Forms.Button()
        Me.LblSelCon = New System.Windows.Forms.Label()
        Me.Btn_SelCon = New System.Windows.Forms.Button()
        Me.LblConType = New System.Windows.Forms.Label()
        Me.ComboLineType = New System.Windows.Forms.ComboBox()
        Me.BtnOk = New System.Windows.Forms.Button()
        Me.BtnCncl = New System.Windows.Forms.Button()
        Me.LblStatus = New System.Windows.Forms.Label()
        Me.LblApplication = New System.Windows.Forms.Label()
        Me.CmbAppType = New System.Windows.Forms.ComboBox()
        Me.GrpCTHSymbol.SuspendLayout()
        Me.GrpCTHConn.SuspendLayout()
        Me.SuspendLayout()
        '
        'GrpCTHSymbol
        '
        Me.GrpCTHSymbol.AccessibleName = "GrpCTHSymbol"
        Me.GrpCTHSymbol.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GrpCTHSymbol.Controls.Add(Me.Btn_ConvertComp)
        Me.GrpCTHSymbol.Controls.Add(Me.LblSelComp)
        Me.GrpCTHSymbol.Controls.Add(Me.Btn_SelComp)
        Me.GrpCTHSymbol.Controls.Add(Me.TxtItmId)
        Me.GrpCTHSymbol.Controls.Add(Me.Label5)
        Me.GrpCTHSymbol.Controls.Add(Me.LblCompType)
        Me.GrpCTHSymbol.Controls.Add(Me.ComboCompType)
        Me.GrpCTHSymbol.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GrpCTHSymbol.Location = New System.Drawing.Point(8, 40)
        Me.GrpCTHSymbol.Name = "GrpCTHSymbol"
        Me.GrpCTHSymbol.Size = New System.Drawing.Size(352, 128)
        Me.GrpCTHSymbol.TabIndex = 0
        Me.GrpCTHSymbol.TabStop = False
        Me.GrpCTHSymbol.Text = "Convert Symbols"
        '
        'Btn_ConvertComp
        '
        Me.Btn_ConvertComp.AccessibleName = "Btn_ConvertComp"
        Me.Btn_ConvertComp.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Btn_ConvertComp.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Btn_ConvertComp.Location = New System.Drawing.Point(267, 87)
        Me.Btn_ConvertComp.Name = "Btn_ConvertComp"
        Me.Btn_ConvertComp.Size = New System.Drawing.Size(76, 25)
        Me.Btn_ConvertComp.TabIndex = 26
        Me.Btn_ConvertComp.Text = "Convert"
        Me.Btn_ConvertComp.UseVisualStyleBackColor = True
        '
        'LblSelComp
        '
        Me.LblSelComp.AccessibleName = "LblSelComp"
        Me.LblSelComp.AutoSize = True
        Me.LblSelComp.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblSelComp.Location = New System.Drawing.Point(162, 92)
        Me.LblSelComp.Name = "LblSelComp"
        Me.LblSelComp.Size = New System.Drawing.Size(76, 13)
        Me.LblSelComp.TabIndex = 24
        Me.LblSelComp.Text = "Select Objects"
        '
        'Btn_SelComp
        '
        Me.Btn_SelComp.AccessibleName = "Btn_SelComp"
        Me.Btn_SelComp.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Btn_SelComp.Image = My.Resources.Resources.inferconstraints_321
        Me.Btn_SelComp.Location = New System.Drawing.Point(133, 86)
        Me.Btn_SelComp.Name = "Btn_SelComp"
        Me.Btn_SelComp.Size = New System.Drawing.Size(27, 26)
        Me.Btn_SelComp.TabIndex = 25
        Me.Btn_SelComp.UseVisualStyleBackColor = True
        '
        'TxtItmId
        '
        Me.TxtItmId.AccessibleName = "TxtItmId"
        Me.TxtItmId.Location = New System.Drawing.Point(7, 88)
        Me.TxtItmId.Margin = New System.Windows.Forms.Padding(3, 0, 3, 0)
        Me.TxtItmId.Name = "TxtItmId"
        Me.TxtItmId.Size = New System.Drawing.Size(113, 21)
        Me.TxtItmId.TabIndex = 24
        '
        'Label5
        '
        Me.Label5.AccessibleName = "Label5"
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(4, 69)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(41, 13)
        Me.Label5.TabIndex = 23
        Me.Label5.Text = "Item ID"
        '
        'LblCompType
        '
        Me.LblCompType.AccessibleName = "LblCompType"
        Me.LblCompType.AutoSize = True
        Me.LblCompType.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblCompType.Location = New System.Drawing.Point(4, 22)
        Me.LblCompType.Name = "LblCompType"
        Me.LblCompType.Size = New System.Drawing.Size(88, 13)
        Me.LblCompType.TabIndex = 1
        Me.LblCompType.Text = "Component Type"
        '
        'ComboCompType
        '
        Me.ComboCompType.AccessibleName = "ComboCompType"
        Me.ComboCompType.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ComboCompType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboCompType.FormattingEnabled = True
        Me.ComboCompType.Location = New System.Drawing.Point(7, 41)
        Me.ComboCompType.Name = "ComboCompType"
        Me.ComboCompType.Size = New System.Drawing.Size(336, 23)
        Me.ComboCompType.TabIndex = 0
        '
        'GrpCTHConn
        '
        Me.GrpCTHConn.AccessibleName = "GrpCTHConn"
        Me.GrpCTHConn.Controls.Add(Me.Btn_ConvertCon)
        Me.GrpCTHConn.Controls.Add(Me.LblSelCon)
        Me.GrpCTHConn.Controls.Add(Me.Btn_SelCon)
        Me.GrpCTHConn.Controls.Add(Me.LblConType)
        Me.GrpCTHConn.Controls.Add(Me.ComboLineType)
        Me.GrpCTHConn.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GrpCTHConn.Location = New System.Drawing.Point(8, 183)
        Me.GrpCTHConn.Name = "GrpCTHConn"
        Me.GrpCTHConn.Size = New System.Drawing.Size(352, 87)
        Me.GrpCTHConn.TabIndex = 1
        Me.GrpCTHConn.TabStop = False
        Me.GrpCTHConn.Text = "Convert Connection Lines"
        '
        'Btn_ConvertCon
        '
        Me.Btn_ConvertCon.AccessibleName = "Btn_ConvertCon"
        Me.Btn_ConvertCon.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Btn_ConvertCon.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Btn_ConvertCon.Location = New System.Drawing.Point(267, 42)
        Me.Btn_ConvertCon.Name = "Btn_ConvertCon"
        Me.Btn_ConvertCon.Size = New System.Drawing.Size(76, 25)
        Me.Btn_ConvertCon.TabIndex = 29
        Me.Btn_ConvertCon.Text = "Convert"
        Me.Btn_ConvertCon.UseVisualStyleBackColor = True
        '
        'LblSelCon
        '
        Me.LblSelCon.AccessibleName = "LblSelCon"
        Me.LblSelCon.AutoSize = True
        Me.LblSelCon.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblSelCon.Location = New System.Drawing.Point(162, 47)
        Me.LblSelCon.Name = "LblSelCon"
        Me.LblSelCon.Size = New System.Drawing.Size(76, 13)
        Me.LblSelCon.TabIndex = 27
        Me.LblSelCon.Text = "Select Objects"
        '
        'Btn_SelCon
        '
        Me.Btn_SelCon.AccessibleName = "Btn_SelCon"
        Me.Btn_SelCon.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Btn_SelCon.Image = My.Resources.Resources.inferconstraints_321
        Me.Btn_SelCon.Location = New System.Drawing.Point(133, 41)
        Me.Btn_SelCon.Name = "Btn_SelCon"
        Me.Btn_SelCon.Size = New System.Drawing.Size(27, 26)
        Me.Btn_SelCon.TabIndex = 28
        Me.Btn_SelCon.UseVisualStyleBackColor = True
        '
        'LblConType
        '
        Me.LblConType.AccessibleName = "LblConType"
        Me.LblConType.AutoSize = True
        Me.LblConType.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblConType.Location = New System.Drawing.Point(4, 24)
        Me.LblConType.Name = "LblConType"
        Me.LblConType.Size = New System.Drawing.Size(91, 13)
        Me.LblConType.TabIndex = 6
        Me.LblConType.Text = "Connection Type "
        '
        'ComboLineType
        '
        Me.ComboLineType.AccessibleName = "ComboLineType"
        Me.ComboLineType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboLineType.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ComboLineType.FormattingEnabled = True
        Me.ComboLineType.ItemHeight = 13
        Me.ComboLineType.Location = New System.Drawing.Point(7, 44)
        Me.ComboLineType.Name = "ComboLineType"
        Me.ComboLineType.Size = New System.Drawing.Size(113, 21)
        Me.ComboLineType.TabIndex = 5
        '
        'BtnOk
        '
        Me.BtnOk.AccessibleName = "BtnOk"
        Me.BtnOk.Location = New System.Drawing.Point(212, 282)
        Me.BtnOk.Name = "BtnOk"
        Me.BtnOk.Size = New System.Drawing.Size(67, 27)
        Me.BtnOk.TabIndex = 2
        Me.BtnOk.Text = "OK"
        Me.BtnOk.UseVisualStyleBackColor = True
        '
        'BtnCncl
        '
        Me.BtnCncl.AccessibleName = "BtnCncl"
        Me.BtnCncl.Location = New System.Drawing.Point(284, 282)
        Me.BtnCncl.Name = "BtnCncl"
        Me.BtnCncl.Size = New System.Drawing.Size(67, 27)
        Me.BtnCncl.TabIndex = 3
        Me.BtnCncl.Text = "Cancel"
        Me.BtnCncl.UseVisualStyleBackColor = True
        '
        'LblStatus
        '
        Me.LblStatus.AccessibleName = "LblStatus"
        Me.LblStatus.ForeColor = System.Drawing.Color.Blue
        Me.LblStatus.Location = New System.Drawing.Point(6, 282)
        Me.LblStatus.Name = "LblStatus"
        Me.LblStatus.Size = New System.Drawing.Size(193, 27)
        Me.LblStatus.TabIndex = 5
        '
        'LblApplication
        '
        Me.LblApplication.AccessibleName = "LblApplication"
        Me.LblApplication.AutoSize = True
        Me.LblApplication.Location = New System.Drawing.Point(8, 11)
        Me.LblApplication.Name = "LblApplication"
        Me.LblApplication.Size = New System.Drawing.Size(59, 13)
        Me.LblApplication.TabIndex = 23
        Me.LblApplication.Text = "Application"
        '
        'CmbAppType
        '
        Me.CmbAppType.AccessibleName = "CmbAppType"
        Me.CmbAppType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CmbAppType.FormattingEnabled = True
        Me.CmbAppType.Items.AddRange(New Object() {"Hydraulic", "Pneumatic", "Electrical"})
        Me.CmbAppType.Location = New System.Drawing.Point(94, 9)
        Me.CmbAppType.Name = "CmbAppType"
        Me.CmbAppType.Size = New System.Drawing.Size(266, 21)
        Me.CmbAppType.TabIndex = 0
        '
        'FConvertToHydraw
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(364, 320)
        Me.Controls.Add(Me.LblStatus)
        Me.Controls.Add(Me.LblApplication)
        Me.Controls.Add(Me.BtnCncl)
        Me.Controls.Add(Me.BtnOk)
        Me.Controls.Add(Me.GrpCTHConn)
        Me.Controls.Add(Me.GrpCTHSymbol)
        Me.Controls.Add(Me.CmbAppType)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FConvertToHydraw"
        Me.Tag = "ABC"
        Me.Text = "Convert to HyDraw"
        Me.GrpCTHSymbol.ResumeLayout(False)
        Me.GrpCTHSymbol.PerformLayout()
        Me.GrpCTHConn.ResumeLayout(False)
        Me.GrpCTHConn.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents GrpCTHSymbol As System.Windows.Forms.GroupBox
    Friend WithEvents TxtItmId As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents LblCompType As System.Windows.Forms.Label
    Friend WithEvents ComboCompType As System.Windows.Forms.ComboBox
    Friend WithEvents GrpCTHConn As System.Windows.Forms.GroupBox
    Friend WithEvents LblConType As System.Windows.Forms.Label
    Friend WithEvents ComboLineType As System.Windows.Forms.ComboBox
    Friend WithEvents BtnOk As System.Windows.Forms.Button
    Friend WithEvents BtnCncl As System.Windows.Forms.Button
    Friend WithEvents LblStatus As System.Windows.Forms.Label
    Friend WithEvents LblApplication As System.Windows.Forms.Label
    Friend WithEvents CmbAppType As System.Windows.Forms.ComboBox
    Friend WithEvents Btn_ConvertComp As System.Windows.Forms.Button
    Friend WithEvents LblSelComp As System.Windows.Forms.Label
    Friend WithEvents Btn_SelComp As System.Windows.Forms.Button
    Friend WithEvents Btn_ConvertCon As System.Windows.Forms.Button
    Friend WithEvents LblSelCon As System.Windows.Forms.Label
    Friend WithEvents Btn_SelCon As System.Windows.Forms.Button
End Class

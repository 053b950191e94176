<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class fInsertfromBOM
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.TxtModelCode = New System.Windows.Forms.TextBox
        Me.txtFileName = New System.Windows.Forms.TextBox
        Me.ButtBrowse = New System.Windows.Forms.Button
        Me.ButtInsert = New System.Windows.Forms.Button
        Me.ButtInsertAll = New System.Windows.Forms.Button
        Me.ButtCancel = New System.Windows.Forms.Button
        Me.LVBOM = New System.Windows.Forms.ListView
        Me.FileDialog = New System.Windows.Forms.OpenFileDialog
        Me.PanelMain = New System.Windows.Forms.Panel
        Me.PicInfo = New System.Windows.Forms.PictureBox
        Me.BtnLog = New System.Windows.Forms.Button
        Me.ChkHeader = New System.Windows.Forms.CheckBox
        Me.LblStRowNo = New System.Windows.Forms.Label
        Me.TxtStartingRowNo = New System.Windows.Forms.TextBox
        Me.ToolTipInfo = New System.Windows.Forms.ToolTip(Me.components)
        Me.PanelMain.SuspendLayout()
        CType(Me.PicInfo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AccessibleName = "Label1"
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(3, 70)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(66, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Parts List file"
        '
        'Label2
        '
        Me.Label2.AccessibleName = "Label2"
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(322, 24)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(101, 13)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "Model Code column"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TxtModelCode
        '
        Me.TxtModelCode.AccessibleName = "TxtModelCode"
        Me.TxtModelCode.Location = New System.Drawing.Point(325, 42)
        Me.TxtModelCode.MaxLength = 10
        Me.TxtModelCode.Name = "TxtModelCode"
        Me.TxtModelCode.Size = New System.Drawing.Size(67, 20)
        Me.TxtModelCode.TabIndex = 4
        '
        'txtFileName
        '
        Me.txtFileName.AccessibleName = "txtFileName"
        Me.txtFileName.Location = New System.Drawing.Point(6, 88)
        Me.txtFileName.Name = "txtFileName"
        Me.txtFileName.Size = New System.Drawing.Size(467, 20)
        Me.txtFileName.TabIndex = 3
        Me.txtFileName.TabStop = False
        '
        'ButtBrowse
        '
        Me.ButtBrowse.AccessibleName = "ButtBrowse"
        Me.ButtBrowse.Location = New System.Drawing.Point(479, 84)
        Me.ButtBrowse.Name = "ButtBrowse"
        Me.ButtBrowse.Size = New System.Drawing.Size(75, 25)
        Me.ButtBrowse.TabIndex = 3
        Me.ButtBrowse.Text = "Browse..."
        Me.ButtBrowse.UseVisualStyleBackColor = True
        '
        'ButtInsert
        '
        Me.ButtInsert.AccessibleName = "ButtInsert"
        Me.ButtInsert.Enabled = False
        Me.ButtInsert.Location = New System.Drawing.Point(309, 389)
        Me.ButtInsert.Name = "ButtInsert"
        Me.ButtInsert.Size = New System.Drawing.Size(75, 25)
        Me.ButtInsert.TabIndex = 2
        Me.ButtInsert.Text = "Insert"
        Me.ButtInsert.UseVisualStyleBackColor = True
        '
        'ButtInsertAll
        '
        Me.ButtInsertAll.AccessibleName = "ButtInsertAll"
        Me.ButtInsertAll.Enabled = False
        Me.ButtInsertAll.Location = New System.Drawing.Point(389, 389)
        Me.ButtInsertAll.Name = "ButtInsertAll"
        Me.ButtInsertAll.Size = New System.Drawing.Size(85, 25)
        Me.ButtInsertAll.TabIndex = 1
        Me.ButtInsertAll.Text = "Insert All"
        Me.ButtInsertAll.UseVisualStyleBackColor = True
        '
        'ButtCancel
        '
        Me.ButtCancel.AccessibleName = "ButtCancel"
        Me.ButtCancel.BackColor = System.Drawing.SystemColors.Control
        Me.ButtCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ButtCancel.Location = New System.Drawing.Point(479, 389)
        Me.ButtCancel.Name = "ButtCancel"
        Me.ButtCancel.Size = New System.Drawing.Size(75, 25)
        Me.ButtCancel.TabIndex = 0
        Me.ButtCancel.Text = "Cancel"
        Me.ButtCancel.UseVisualStyleBackColor = True
        '
        'LVBOM
        '
        Me.LVBOM.AccessibleName = "LVBOM"
        Me.LVBOM.AutoArrange = False
        Me.LVBOM.FullRowSelect = True
        Me.LVBOM.GridLines = True
        Me.LVBOM.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None
        Me.LVBOM.Location = New System.Drawing.Point(6, 115)
        Me.LVBOM.Name = "LVBOM"
        Me.LVBOM.OwnerDraw = True
        Me.LVBOM.Size = New System.Drawing.Size(547, 261)
        Me.LVBOM.TabIndex = 9
        Me.LVBOM.TabStop = False
        Me.LVBOM.UseCompatibleStateImageBehavior = False
        Me.LVBOM.View = System.Windows.Forms.View.Details
        '
        'FileDialog
        '
        Me.FileDialog.FileName = "OpenFileDialog1"
        '
        'PanelMain
        '
        Me.PanelMain.AccessibleName = "PanelMain"
        Me.PanelMain.Controls.Add(Me.PicInfo)
        Me.PanelMain.Controls.Add(Me.BtnLog)
        Me.PanelMain.Controls.Add(Me.ChkHeader)
        Me.PanelMain.Controls.Add(Me.LblStRowNo)
        Me.PanelMain.Controls.Add(Me.Label2)
        Me.PanelMain.Controls.Add(Me.LVBOM)
        Me.PanelMain.Controls.Add(Me.Label1)
        Me.PanelMain.Controls.Add(Me.TxtStartingRowNo)
        Me.PanelMain.Controls.Add(Me.ButtCancel)
        Me.PanelMain.Controls.Add(Me.TxtModelCode)
        Me.PanelMain.Controls.Add(Me.ButtInsertAll)
        Me.PanelMain.Controls.Add(Me.txtFileName)
        Me.PanelMain.Controls.Add(Me.ButtInsert)
        Me.PanelMain.Controls.Add(Me.ButtBrowse)
        Me.PanelMain.Location = New System.Drawing.Point(4, 5)
        Me.PanelMain.Name = "PanelMain"
        Me.PanelMain.Size = New System.Drawing.Size(560, 416)
        Me.PanelMain.TabIndex = 0
        '
        'PicInfo
        '
        Me.PicInfo.AccessibleName = "PicInfo"
        Me.PicInfo.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.PicInfo.Image = My.Resources.Resources.if_Info_32687_1
        Me.PicInfo.InitialImage = Nothing
        Me.PicInfo.Location = New System.Drawing.Point(98, 43)
        Me.PicInfo.Name = "PicInfo"
        Me.PicInfo.Size = New System.Drawing.Size(18, 18)
        Me.PicInfo.TabIndex = 12
        Me.PicInfo.TabStop = False
        Me.ToolTipInfo.SetToolTip(Me.PicInfo, "Header Row in the Excel starting from index 1.")
        '
        'BtnLog
        '
        Me.BtnLog.Location = New System.Drawing.Point(5, 389)
        Me.BtnLog.Name = "BtnLog"
        Me.BtnLog.Size = New System.Drawing.Size(85, 25)
        Me.BtnLog.TabIndex = 11
        Me.BtnLog.Text = "View log"
        Me.BtnLog.UseVisualStyleBackColor = True
        '
        'ChkHeader
        '
        Me.ChkHeader.AccessibleName = "ChkHeader"
        Me.ChkHeader.AutoSize = True
        Me.ChkHeader.Checked = True
        Me.ChkHeader.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ChkHeader.Location = New System.Drawing.Point(6, 3)
        Me.ChkHeader.Name = "ChkHeader"
        Me.ChkHeader.Size = New System.Drawing.Size(127, 17)
        Me.ChkHeader.TabIndex = 10
        Me.ChkHeader.Text = "Part List has Headers"
        Me.ChkHeader.UseVisualStyleBackColor = True
        '
        'LblStRowNo
        '
        Me.LblStRowNo.AccessibleName = "LblStRowNo"
        Me.LblStRowNo.AutoSize = True
        Me.LblStRowNo.Location = New System.Drawing.Point(22, 24)
        Me.LblStRowNo.Name = "LblStRowNo"
        Me.LblStRowNo.Size = New System.Drawing.Size(62, 13)
        Me.LblStRowNo.TabIndex = 1
        Me.LblStRowNo.Text = "Header row"
        Me.LblStRowNo.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TxtStartingRowNo
        '
        Me.TxtStartingRowNo.AccessibleName = "TxtStartingRowNo"
        Me.TxtStartingRowNo.Location = New System.Drawing.Point(25, 42)
        Me.TxtStartingRowNo.MaxLength = 10
        Me.TxtStartingRowNo.Name = "TxtStartingRowNo"
        Me.TxtStartingRowNo.Size = New System.Drawing.Size(67, 20)
        Me.TxtStartingRowNo.TabIndex = 4
        '
        'fInsertfromBOM
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.ButtCancel
        Me.ClientSize = New System.Drawing.Size(567, 428)
        Me.Controls.Add(Me.PanelMain)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Location = New System.Drawing.Point(1, 58)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "fInsertfromBOM"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Insert Symbol from Parts List"
        Me.PanelMain.ResumeLayout(False)
        Me.PanelMain.PerformLayout()
        CType(Me.PicInfo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents TxtModelCode As System.Windows.Forms.TextBox
    Friend WithEvents txtFileName As System.Windows.Forms.TextBox
    Friend WithEvents ButtBrowse As System.Windows.Forms.Button
    Friend WithEvents ButtInsert As System.Windows.Forms.Button
    Friend WithEvents ButtInsertAll As System.Windows.Forms.Button
    Friend WithEvents ButtCancel As System.Windows.Forms.Button
    Friend WithEvents FileDialog As System.Windows.Forms.OpenFileDialog
    Friend WithEvents PanelMain As System.Windows.Forms.Panel
    Friend WithEvents LblStRowNo As System.Windows.Forms.Label
    Friend WithEvents TxtStartingRowNo As System.Windows.Forms.TextBox
    Friend WithEvents ChkHeader As System.Windows.Forms.CheckBox
    Friend WithEvents BtnLog As System.Windows.Forms.Button
    Friend WithEvents PicInfo As System.Windows.Forms.PictureBox
    Friend WithEvents ToolTipInfo As System.Windows.Forms.ToolTip
    Friend WithEvents LVBOM As System.Windows.Forms.ListView
End Class

Imports HyDrawCAD2024_Utility
Imports System.Windows.Forms

Imports System.Drawing
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.ApplicationServices
Imports HyDrawCAD2024_Utility.CUtility
Imports HyDrawCAD2024_Utility.CDimension

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class UpdateBalloon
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(UpdateBalloon))
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.butCancel = New System.Windows.Forms.Button()
        Me.butOk = New System.Windows.Forms.Button()
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.lblStatus = New System.Windows.Forms.Label()
        Me.GrpLineCompBalloon = New HyDrawControls.GroupLine()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.AccessoryBalloonCtrl = New GallaNo.HeadingControl()
        Me.HoseBalloonCtrl = New GallaNo.HeadingControl()
        Me.SubSystemBalloonCtrl = New GallaNo.HeadingControl()
        Me.CompBalloonCtrl = New GallaNo.HeadingControl()
        Me.ChkUseCurntBalloonType = New System.Windows.Forms.CheckBox()
        Me.ChkIncludeChild = New System.Windows.Forms.CheckBox()
        Me.Panel3.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel3
        '
        Me.Panel3.AccessibleName = "Panel3"
        Me.Panel3.Controls.Add(Me.butCancel)
        Me.Panel3.Controls.Add(Me.butOk)
        Me.Panel3.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel3.Location = New System.Drawing.Point(0, 212)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(264, 33)
        Me.Panel3.TabIndex = 18
        '
        'butCancel
        '
        Me.butCancel.AccessibleName = "butCancel"
        Me.butCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.butCancel.BackColor = System.Drawing.SystemColors.Control
        Me.butCancel.Cursor = System.Windows.Forms.Cursors.Default
        Me.butCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.butCancel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.butCancel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.butCancel.Location = New System.Drawing.Point(180, -1)
        Me.butCancel.Name = "butCancel"
        Me.butCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.butCancel.Size = New System.Drawing.Size(75, 25)
        Me.butCancel.TabIndex = 2
        Me.butCancel.Text = "Cancel"
        Me.butCancel.UseVisualStyleBackColor = True
        '
        'butOk
        '
        Me.butOk.AccessibleName = "butOk"
        Me.butOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.butOk.BackColor = System.Drawing.SystemColors.Control
        Me.butOk.Cursor = System.Windows.Forms.Cursors.Default
        Me.butOk.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.butOk.ForeColor = System.Drawing.SystemColors.ControlText
        Me.butOk.Location = New System.Drawing.Point(100, -1)
        Me.butOk.Name = "butOk"
        Me.butOk.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.butOk.Size = New System.Drawing.Size(75, 25)
        Me.butOk.TabIndex = 1
        Me.butOk.Text = "OK"
        Me.butOk.UseVisualStyleBackColor = True
        '
        'ImageList1
        '
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList1.Images.SetKeyName(0, "up.ico")
        Me.ImageList1.Images.SetKeyName(1, "down.ico")
        Me.ImageList1.Images.SetKeyName(2, "collapse.ico")
        Me.ImageList1.Images.SetKeyName(3, "expand.ico")
        Me.ImageList1.Images.SetKeyName(4, "CloseButton.png")
        '
        'lblStatus
        '
        Me.lblStatus.AccessibleName = "lblStatus"
        Me.lblStatus.AutoSize = True
        Me.lblStatus.Location = New System.Drawing.Point(20, 104)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Size = New System.Drawing.Size(0, 13)
        Me.lblStatus.TabIndex = 5
        '
        'GrpLineCompBalloon
        '
        Me.GrpLineCompBalloon.AccessibleName = "GrpLineCompBalloon"
        Me.GrpLineCompBalloon.Caption = "Balloon type"
        Me.GrpLineCompBalloon.LineColor = System.Drawing.Color.DarkGray
        Me.GrpLineCompBalloon.Location = New System.Drawing.Point(7, 5)
        Me.GrpLineCompBalloon.Margin = New System.Windows.Forms.Padding(0)
        Me.GrpLineCompBalloon.Name = "GrpLineCompBalloon"
        Me.GrpLineCompBalloon.Size = New System.Drawing.Size(247, 19)
        Me.GrpLineCompBalloon.TabIndex = 174
        Me.GrpLineCompBalloon.TextColor = System.Drawing.SystemColors.ActiveCaptionText
        '
        'Label1
        '
        Me.Label1.AccessibleName = "Label1"
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(8, 25)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(61, 13)
        Me.Label1.TabIndex = 184
        Me.Label1.Text = "Component"
        '
        'Label2
        '
        Me.Label2.AccessibleName = "Label2"
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(124, 25)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(56, 13)
        Me.Label2.TabIndex = 185
        Me.Label2.Text = "Accessory"
        '
        'Label3
        '
        Me.Label3.AccessibleName = "Label3"
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(7, 94)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(61, 13)
        Me.Label3.TabIndex = 186
        Me.Label3.Text = "Sub system"
        '
        'Label4
        '
        Me.Label4.AccessibleName = "Label4"
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(123, 94)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(37, 13)
        Me.Label4.TabIndex = 186
        Me.Label4.Text = "Hoses"
        '
        'AccessoryBalloonCtrl
        '
        Me.AccessoryBalloonCtrl.AccessibleName = "AccessoryBalloonCtrl"
        Me.AccessoryBalloonCtrl.AutoSize = True
        Me.AccessoryBalloonCtrl.BackColor = System.Drawing.Color.Transparent
        Me.AccessoryBalloonCtrl.Location = New System.Drawing.Point(125, 42)
        Me.AccessoryBalloonCtrl.MaximumSize = New System.Drawing.Size(150, 125)
        Me.AccessoryBalloonCtrl.MinimumSize = New System.Drawing.Size(50, 45)
        Me.AccessoryBalloonCtrl.Name = "AccessoryBalloonCtrl"
        Me.AccessoryBalloonCtrl.Size = New System.Drawing.Size(50, 45)
        Me.AccessoryBalloonCtrl.TabIndex = 173
        '
        'HoseBalloonCtrl
        '
        Me.HoseBalloonCtrl.AccessibleName = "HoseBalloonCtrl"
        Me.HoseBalloonCtrl.AutoSize = True
        Me.HoseBalloonCtrl.BackColor = System.Drawing.Color.Transparent
        Me.HoseBalloonCtrl.Location = New System.Drawing.Point(125, 111)
        Me.HoseBalloonCtrl.MaximumSize = New System.Drawing.Size(150, 125)
        Me.HoseBalloonCtrl.MinimumSize = New System.Drawing.Size(50, 45)
        Me.HoseBalloonCtrl.Name = "HoseBalloonCtrl"
        Me.HoseBalloonCtrl.Size = New System.Drawing.Size(50, 45)
        Me.HoseBalloonCtrl.TabIndex = 172
        '
        'SubSystemBalloonCtrl
        '
        Me.SubSystemBalloonCtrl.AccessibleName = "SubSystemBalloonCtrl"
        Me.SubSystemBalloonCtrl.AutoSize = True
        Me.SubSystemBalloonCtrl.BackColor = System.Drawing.Color.Transparent
        Me.SubSystemBalloonCtrl.Location = New System.Drawing.Point(9, 111)
        Me.SubSystemBalloonCtrl.MaximumSize = New System.Drawing.Size(150, 125)
        Me.SubSystemBalloonCtrl.MinimumSize = New System.Drawing.Size(50, 45)
        Me.SubSystemBalloonCtrl.Name = "SubSystemBalloonCtrl"
        Me.SubSystemBalloonCtrl.Size = New System.Drawing.Size(50, 45)
        Me.SubSystemBalloonCtrl.TabIndex = 172
        '
        'CompBalloonCtrl
        '
        Me.CompBalloonCtrl.AccessibleName = "CompBalloonCtrl"
        Me.CompBalloonCtrl.AutoSize = True
        Me.CompBalloonCtrl.BackColor = System.Drawing.Color.Transparent
        Me.CompBalloonCtrl.Location = New System.Drawing.Point(9, 42)
        Me.CompBalloonCtrl.MaximumSize = New System.Drawing.Size(150, 125)
        Me.CompBalloonCtrl.MinimumSize = New System.Drawing.Size(50, 45)
        Me.CompBalloonCtrl.Name = "CompBalloonCtrl"
        Me.CompBalloonCtrl.Size = New System.Drawing.Size(50, 45)
        Me.CompBalloonCtrl.TabIndex = 171
        '
        'ChkUseCurntBalloonType
        '
        Me.ChkUseCurntBalloonType.AccessibleName = "ChkUseCurntBalloonType"
        Me.ChkUseCurntBalloonType.Checked = True
        Me.ChkUseCurntBalloonType.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ChkUseCurntBalloonType.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ChkUseCurntBalloonType.Location = New System.Drawing.Point(10, 162)
        Me.ChkUseCurntBalloonType.Name = "ChkUseCurntBalloonType"
        Me.ChkUseCurntBalloonType.Size = New System.Drawing.Size(172, 20)
        Me.ChkUseCurntBalloonType.TabIndex = 187
        Me.ChkUseCurntBalloonType.Text = "Use current balloon type"
        Me.ChkUseCurntBalloonType.UseVisualStyleBackColor = True
        '
        'ChkIncludeChild
        '
        Me.ChkIncludeChild.AccessibleName = "ChkIncludeChild"
        Me.ChkIncludeChild.Checked = True
        Me.ChkIncludeChild.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ChkIncludeChild.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ChkIncludeChild.Location = New System.Drawing.Point(10, 182)
        Me.ChkIncludeChild.Name = "ChkIncludeChild"
        Me.ChkIncludeChild.Size = New System.Drawing.Size(172, 20)
        Me.ChkIncludeChild.TabIndex = 188
        Me.ChkIncludeChild.Text = "Include child items"
        Me.ChkIncludeChild.UseVisualStyleBackColor = True
        '
        'UpdateBalloon
        '
        Me.AcceptButton = Me.butOk
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.butCancel
        Me.ClientSize = New System.Drawing.Size(264, 245)
        Me.Controls.Add(Me.HoseBalloonCtrl)
        Me.Controls.Add(Me.SubSystemBalloonCtrl)
        Me.Controls.Add(Me.AccessoryBalloonCtrl)
        Me.Controls.Add(Me.CompBalloonCtrl)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.GrpLineCompBalloon)
        Me.Controls.Add(Me.lblStatus)
        Me.Controls.Add(Me.Panel3)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.ChkUseCurntBalloonType)
        Me.Controls.Add(Me.ChkIncludeChild)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Location = New System.Drawing.Point(1, 58)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "UpdateBalloon"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Update Balloon"
        Me.Panel3.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Public WithEvents butCancel As System.Windows.Forms.Button
    Public WithEvents butOk As System.Windows.Forms.Button
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents lblStatus As System.Windows.Forms.Label
    Friend WithEvents AccessoryBalloonCtrl As HeadingControl
    Friend WithEvents SubSystemBalloonCtrl As HeadingControl
    Friend WithEvents CompBalloonCtrl As HeadingControl
    Friend WithEvents GrpLineCompBalloon As HyDrawControls.GroupLine
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents HoseBalloonCtrl As HeadingControl
    Friend WithEvents Label4 As Label
    Friend WithEvents ChkUseCurntBalloonType As CheckBox
    Friend WithEvents ChkIncludeChild As CheckBox
End Class

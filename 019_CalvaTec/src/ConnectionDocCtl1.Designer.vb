<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class ConnectionDocCtl1
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.Distancebwlines = New System.Windows.Forms.NumericUpDown()
        Me.TxtReturnLineVelocity = New System.Windows.Forms.TextBox()
        Me.TxtPressureLineVelocity = New System.Windows.Forms.TextBox()
        Me.LblReturnLine = New System.Windows.Forms.Label()
        Me.LblPressureLine = New System.Windows.Forms.Label()
        Me.lblVelocityUnit2 = New System.Windows.Forms.Label()
        Me.lblVelocityUnit1 = New System.Windows.Forms.Label()
        Me.ConnLineVelocity = New HyDrawControls.GroupLine()
        Me.Lbldotsizeunit = New System.Windows.Forms.Label()
        Me.Lbljumperunit = New System.Windows.Forms.Label()
        Me.TxtDotSize = New System.Windows.Forms.TextBox()
        Me.TxtJumperSize = New System.Windows.Forms.TextBox()
        Me.chkAutoInsert = New System.Windows.Forms.CheckBox()
        Me.chkGridSquare = New System.Windows.Forms.CheckBox()
        Me.chkCircuitType = New System.Windows.Forms.CheckBox()
        Me.ChkNoJumper = New System.Windows.Forms.CheckBox()
        Me.GroupLine1 = New HyDrawControls.GroupLine()
        Me.GroupLine16 = New HyDrawControls.GroupLine()
        Me.GroupLine15 = New HyDrawControls.GroupLine()
        Me.LblJumperSize = New System.Windows.Forms.Label()
        Me.LblDotSize = New System.Windows.Forms.Label()
        Me.ImageConn = New System.Windows.Forms.PictureBox()
        Me.ImageLjump = New System.Windows.Forms.PictureBox()
        Me.ImageNjump = New System.Windows.Forms.PictureBox()
        Me.GroupLine2 = New HyDrawControls.GroupLine()
        Me.TxtMinLength = New System.Windows.Forms.TextBox()
        Me.chkDoubleSideText = New System.Windows.Forms.CheckBox()
        Me.LblMinLengthUnit = New System.Windows.Forms.Label()
        Me.LblUnitDistanceBwLine = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        CType(Me.Distancebwlines, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ImageConn, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ImageLjump, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ImageNjump, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Distancebwlines
        '
        Me.Distancebwlines.AccessibleName = "Distancebwlines"
        Me.Distancebwlines.AllowDrop = True
        Me.Distancebwlines.AutoSize = True
        Me.Distancebwlines.DecimalPlaces = 4
        Me.Distancebwlines.Increment = New Decimal(New Integer() {1, 0, 0, 131072})
        Me.Distancebwlines.InterceptArrowKeys = False
        Me.Distancebwlines.Location = New System.Drawing.Point(126, 27)
        Me.Distancebwlines.Maximum = New Decimal(New Integer() {10, 0, 0, 0})
        Me.Distancebwlines.Name = "Distancebwlines"
        Me.Distancebwlines.Size = New System.Drawing.Size(64, 20)
        Me.Distancebwlines.TabIndex = 276
        Me.Distancebwlines.Value = New Decimal(New Integer() {157, 0, 0, 196608})
        '
        'TxtReturnLineVelocity
        '
        Me.TxtReturnLineVelocity.AccessibleName = "TxtReturnLineVelocity"
        Me.TxtReturnLineVelocity.Location = New System.Drawing.Point(119, 108)
        Me.TxtReturnLineVelocity.MaxLength = 10
        Me.TxtReturnLineVelocity.Name = "TxtReturnLineVelocity"
        Me.TxtReturnLineVelocity.Size = New System.Drawing.Size(64, 20)
        Me.TxtReturnLineVelocity.TabIndex = 274
        '
        'TxtPressureLineVelocity
        '
        Me.TxtPressureLineVelocity.AccessibleName = "TxtPressureLineVelocity"
        Me.TxtPressureLineVelocity.Location = New System.Drawing.Point(6, 108)
        Me.TxtPressureLineVelocity.MaxLength = 10
        Me.TxtPressureLineVelocity.Name = "TxtPressureLineVelocity"
        Me.TxtPressureLineVelocity.Size = New System.Drawing.Size(64, 20)
        Me.TxtPressureLineVelocity.TabIndex = 275
        '
        'LblReturnLine
        '
        Me.LblReturnLine.AccessibleName = "LblReturnLine"
        Me.LblReturnLine.AutoSize = True
        Me.LblReturnLine.Location = New System.Drawing.Point(116, 92)
        Me.LblReturnLine.Name = "LblReturnLine"
        Me.LblReturnLine.Size = New System.Drawing.Size(62, 13)
        Me.LblReturnLine.TabIndex = 273
        Me.LblReturnLine.Text = "Return Line"
        '
        'LblPressureLine
        '
        Me.LblPressureLine.AccessibleName = "LblPressureLine"
        Me.LblPressureLine.AutoSize = True
        Me.LblPressureLine.Location = New System.Drawing.Point(3, 92)
        Me.LblPressureLine.Name = "LblPressureLine"
        Me.LblPressureLine.Size = New System.Drawing.Size(71, 13)
        Me.LblPressureLine.TabIndex = 272
        Me.LblPressureLine.Text = "Pressure Line"
        '
        'lblVelocityUnit2
        '
        Me.lblVelocityUnit2.AccessibleName = "lblVelocityUnit2"
        Me.lblVelocityUnit2.AutoSize = True
        Me.lblVelocityUnit2.BackColor = System.Drawing.Color.Transparent
        Me.lblVelocityUnit2.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblVelocityUnit2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblVelocityUnit2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblVelocityUnit2.Location = New System.Drawing.Point(188, 111)
        Me.lblVelocityUnit2.Name = "lblVelocityUnit2"
        Me.lblVelocityUnit2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblVelocityUnit2.Size = New System.Drawing.Size(23, 13)
        Me.lblVelocityUnit2.TabIndex = 270
        Me.lblVelocityUnit2.Text = "ft/s"
        '
        'lblVelocityUnit1
        '
        Me.lblVelocityUnit1.AccessibleName = "lblVelocityUnit1"
        Me.lblVelocityUnit1.AutoSize = True
        Me.lblVelocityUnit1.BackColor = System.Drawing.Color.Transparent
        Me.lblVelocityUnit1.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblVelocityUnit1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblVelocityUnit1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblVelocityUnit1.Location = New System.Drawing.Point(75, 111)
        Me.lblVelocityUnit1.Name = "lblVelocityUnit1"
        Me.lblVelocityUnit1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblVelocityUnit1.Size = New System.Drawing.Size(23, 13)
        Me.lblVelocityUnit1.TabIndex = 271
        Me.lblVelocityUnit1.Text = "ft/s"
        '
        'ConnLineVelocity
        '
        Me.ConnLineVelocity.AccessibleName = "ConnLineVelocity"
        Me.ConnLineVelocity.Caption = "Recommended velocity"
        Me.ConnLineVelocity.LineColor = System.Drawing.Color.DarkGray
        Me.ConnLineVelocity.Location = New System.Drawing.Point(3, 72)
        Me.ConnLineVelocity.Margin = New System.Windows.Forms.Padding(0)
        Me.ConnLineVelocity.Name = "ConnLineVelocity"
        Me.ConnLineVelocity.Size = New System.Drawing.Size(287, 19)
        Me.ConnLineVelocity.TabIndex = 269
        Me.ConnLineVelocity.TabStop = False
        Me.ConnLineVelocity.TextColor = System.Drawing.SystemColors.ActiveCaptionText
        '
        'Lbldotsizeunit
        '
        Me.Lbldotsizeunit.AccessibleName = "Lbldotsizeunit"
        Me.Lbldotsizeunit.AutoSize = True
        Me.Lbldotsizeunit.BackColor = System.Drawing.Color.Transparent
        Me.Lbldotsizeunit.Cursor = System.Windows.Forms.Cursors.Default
        Me.Lbldotsizeunit.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Lbldotsizeunit.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Lbldotsizeunit.Location = New System.Drawing.Point(465, 111)
        Me.Lbldotsizeunit.Name = "Lbldotsizeunit"
        Me.Lbldotsizeunit.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Lbldotsizeunit.Size = New System.Drawing.Size(27, 13)
        Me.Lbldotsizeunit.TabIndex = 268
        Me.Lbldotsizeunit.Text = "inch"
        '
        'Lbljumperunit
        '
        Me.Lbljumperunit.AccessibleName = "Lbljumperunit"
        Me.Lbljumperunit.AutoSize = True
        Me.Lbljumperunit.BackColor = System.Drawing.Color.Transparent
        Me.Lbljumperunit.Cursor = System.Windows.Forms.Cursors.Default
        Me.Lbljumperunit.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Lbljumperunit.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Lbljumperunit.Location = New System.Drawing.Point(523, 192)
        Me.Lbljumperunit.Name = "Lbljumperunit"
        Me.Lbljumperunit.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Lbljumperunit.Size = New System.Drawing.Size(27, 13)
        Me.Lbljumperunit.TabIndex = 267
        Me.Lbljumperunit.Text = "inch"
        '
        'TxtDotSize
        '
        Me.TxtDotSize.AccessibleName = "TxtDotSize"
        Me.TxtDotSize.Location = New System.Drawing.Point(395, 108)
        Me.TxtDotSize.MaxLength = 10
        Me.TxtDotSize.Name = "TxtDotSize"
        Me.TxtDotSize.Size = New System.Drawing.Size(64, 20)
        Me.TxtDotSize.TabIndex = 260
        '
        'TxtJumperSize
        '
        Me.TxtJumperSize.AccessibleName = "TxtJumperSize"
        Me.TxtJumperSize.Location = New System.Drawing.Point(454, 189)
        Me.TxtJumperSize.MaxLength = 10
        Me.TxtJumperSize.Name = "TxtJumperSize"
        Me.TxtJumperSize.Size = New System.Drawing.Size(64, 20)
        Me.TxtJumperSize.TabIndex = 259
        '
        'chkAutoInsert
        '
        Me.chkAutoInsert.AccessibleName = "chkAutoInsert"
        Me.chkAutoInsert.AutoSize = True
        Me.chkAutoInsert.Location = New System.Drawing.Point(6, 2)
        Me.chkAutoInsert.Name = "chkAutoInsert"
        Me.chkAutoInsert.Size = New System.Drawing.Size(171, 17)
        Me.chkAutoInsert.TabIndex = 258
        Me.chkAutoInsert.Text = "Auto insert Jumping Reference"
        Me.chkAutoInsert.UseVisualStyleBackColor = True
        '
        'chkGridSquare
        '
        Me.chkGridSquare.AccessibleName = "chkGridSquare"
        Me.chkGridSquare.AutoSize = True
        Me.chkGridSquare.Checked = True
        Me.chkGridSquare.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkGridSquare.Location = New System.Drawing.Point(331, 36)
        Me.chkGridSquare.Name = "chkGridSquare"
        Me.chkGridSquare.Size = New System.Drawing.Size(100, 17)
        Me.chkGridSquare.TabIndex = 257
        Me.chkGridSquare.Text = "Use grid square"
        Me.chkGridSquare.UseVisualStyleBackColor = True
        Me.chkGridSquare.Visible = False
        '
        'chkCircuitType
        '
        Me.chkCircuitType.AccessibleName = "chkCircuitType"
        Me.chkCircuitType.AutoSize = True
        Me.chkCircuitType.Checked = True
        Me.chkCircuitType.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkCircuitType.Location = New System.Drawing.Point(441, 38)
        Me.chkCircuitType.Name = "chkCircuitType"
        Me.chkCircuitType.Size = New System.Drawing.Size(99, 17)
        Me.chkCircuitType.TabIndex = 256
        Me.chkCircuitType.Text = "Use circuit type"
        Me.chkCircuitType.UseVisualStyleBackColor = True
        Me.chkCircuitType.Visible = False
        '
        'ChkNoJumper
        '
        Me.ChkNoJumper.AccessibleName = "ChkNoJumper"
        Me.ChkNoJumper.AutoSize = True
        Me.ChkNoJumper.Location = New System.Drawing.Point(330, 187)
        Me.ChkNoJumper.Name = "ChkNoJumper"
        Me.ChkNoJumper.Size = New System.Drawing.Size(52, 17)
        Me.ChkNoJumper.TabIndex = 255
        Me.ChkNoJumper.Text = "None"
        Me.ChkNoJumper.UseVisualStyleBackColor = True
        '
        'GroupLine1
        '
        Me.GroupLine1.AccessibleName = "GroupLine1"
        Me.GroupLine1.Caption = "Jumping reference"
        Me.GroupLine1.LineColor = System.Drawing.Color.DarkGray
        Me.GroupLine1.Location = New System.Drawing.Point(328, 0)
        Me.GroupLine1.Margin = New System.Windows.Forms.Padding(0)
        Me.GroupLine1.Name = "GroupLine1"
        Me.GroupLine1.Size = New System.Drawing.Size(98, 19)
        Me.GroupLine1.TabIndex = 265
        Me.GroupLine1.TabStop = False
        Me.GroupLine1.TextColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.GroupLine1.Visible = False
        '
        'GroupLine16
        '
        Me.GroupLine16.AccessibleName = "GroupLine16"
        Me.GroupLine16.Caption = "Dot"
        Me.GroupLine16.LineColor = System.Drawing.Color.DarkGray
        Me.GroupLine16.Location = New System.Drawing.Point(328, 72)
        Me.GroupLine16.Margin = New System.Windows.Forms.Padding(0)
        Me.GroupLine16.Name = "GroupLine16"
        Me.GroupLine16.Size = New System.Drawing.Size(288, 19)
        Me.GroupLine16.TabIndex = 264
        Me.GroupLine16.TabStop = False
        Me.GroupLine16.TextColor = System.Drawing.SystemColors.ActiveCaptionText
        '
        'GroupLine15
        '
        Me.GroupLine15.AccessibleName = "GroupLine15"
        Me.GroupLine15.Caption = "Jumper"
        Me.GroupLine15.LineColor = System.Drawing.Color.DarkGray
        Me.GroupLine15.Location = New System.Drawing.Point(328, 153)
        Me.GroupLine15.Margin = New System.Windows.Forms.Padding(0)
        Me.GroupLine15.Name = "GroupLine15"
        Me.GroupLine15.Size = New System.Drawing.Size(288, 19)
        Me.GroupLine15.TabIndex = 263
        Me.GroupLine15.TabStop = False
        Me.GroupLine15.TextColor = System.Drawing.SystemColors.ActiveCaptionText
        '
        'LblJumperSize
        '
        Me.LblJumperSize.AccessibleName = "LblJumperSize"
        Me.LblJumperSize.AutoSize = True
        Me.LblJumperSize.Location = New System.Drawing.Point(451, 173)
        Me.LblJumperSize.Name = "LblJumperSize"
        Me.LblJumperSize.Size = New System.Drawing.Size(27, 13)
        Me.LblJumperSize.TabIndex = 253
        Me.LblJumperSize.Text = "Size"
        '
        'LblDotSize
        '
        Me.LblDotSize.AccessibleName = "LblDotSize"
        Me.LblDotSize.AutoSize = True
        Me.LblDotSize.Location = New System.Drawing.Point(392, 92)
        Me.LblDotSize.Name = "LblDotSize"
        Me.LblDotSize.Size = New System.Drawing.Size(27, 13)
        Me.LblDotSize.TabIndex = 254
        Me.LblDotSize.Text = "Size"
        '
        'ImageConn
        '
        Me.ImageConn.AccessibleName = "ImageConn"
        Me.ImageConn.Cursor = System.Windows.Forms.Cursors.Default
        Me.ImageConn.ErrorImage = My.Resources.Resources.LineJump
        Me.ImageConn.Image = My.Resources.Resources.ConnectionDot
        Me.ImageConn.Location = New System.Drawing.Point(330, 101)
        Me.ImageConn.Name = "ImageConn"
        Me.ImageConn.Size = New System.Drawing.Size(51, 28)
        Me.ImageConn.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.ImageConn.TabIndex = 261
        Me.ImageConn.TabStop = False
        '
        'ImageLjump
        '
        Me.ImageLjump.AccessibleName = "ImageLjump"
        Me.ImageLjump.Cursor = System.Windows.Forms.Cursors.Default
        Me.ImageLjump.Image = My.Resources.Resources.LineJump
        Me.ImageLjump.Location = New System.Drawing.Point(393, 182)
        Me.ImageLjump.Name = "ImageLjump"
        Me.ImageLjump.Size = New System.Drawing.Size(51, 28)
        Me.ImageLjump.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.ImageLjump.TabIndex = 262
        Me.ImageLjump.TabStop = False
        '
        'ImageNjump
        '
        Me.ImageNjump.AccessibleName = "ImageNjump"
        Me.ImageNjump.Cursor = System.Windows.Forms.Cursors.Default
        Me.ImageNjump.Image = My.Resources.Resources.NoLineJump
        Me.ImageNjump.Location = New System.Drawing.Point(393, 182)
        Me.ImageNjump.Name = "ImageNjump"
        Me.ImageNjump.Size = New System.Drawing.Size(51, 28)
        Me.ImageNjump.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.ImageNjump.TabIndex = 266
        Me.ImageNjump.TabStop = False
        Me.ImageNjump.Visible = False
        '
        'GroupLine2
        '
        Me.GroupLine2.AccessibleName = "GroupLine15"
        Me.GroupLine2.Caption = "Line ID && Properties"
        Me.GroupLine2.LineColor = System.Drawing.Color.DarkGray
        Me.GroupLine2.Location = New System.Drawing.Point(3, 153)
        Me.GroupLine2.Margin = New System.Windows.Forms.Padding(0)
        Me.GroupLine2.Name = "GroupLine2"
        Me.GroupLine2.Size = New System.Drawing.Size(287, 19)
        Me.GroupLine2.TabIndex = 279
        Me.GroupLine2.TabStop = False
        Me.GroupLine2.TextColor = System.Drawing.SystemColors.ActiveCaptionText
        '
        'TxtMinLength
        '
        Me.TxtMinLength.AccessibleName = "TxtMinLength"
        Me.TxtMinLength.Enabled = False
        Me.TxtMinLength.Location = New System.Drawing.Point(23, 195)
        Me.TxtMinLength.MaxLength = 10
        Me.TxtMinLength.Name = "TxtMinLength"
        Me.TxtMinLength.Size = New System.Drawing.Size(64, 20)
        Me.TxtMinLength.TabIndex = 281
        '
        'chkDoubleSideText
        '
        Me.chkDoubleSideText.AccessibleName = "chkDoubleSideText"
        Me.chkDoubleSideText.AutoSize = True
        Me.chkDoubleSideText.Location = New System.Drawing.Point(6, 173)
        Me.chkDoubleSideText.Name = "chkDoubleSideText"
        Me.chkDoubleSideText.Size = New System.Drawing.Size(173, 17)
        Me.chkDoubleSideText.TabIndex = 282
        Me.chkDoubleSideText.Text = "Show on both ends if length >="
        Me.chkDoubleSideText.UseVisualStyleBackColor = True
        '
        'LblMinLengthUnit
        '
        Me.LblMinLengthUnit.AccessibleName = "LblMinLengthUnit"
        Me.LblMinLengthUnit.AutoSize = True
        Me.LblMinLengthUnit.BackColor = System.Drawing.Color.Transparent
        Me.LblMinLengthUnit.Cursor = System.Windows.Forms.Cursors.Default
        Me.LblMinLengthUnit.Enabled = False
        Me.LblMinLengthUnit.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblMinLengthUnit.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LblMinLengthUnit.Location = New System.Drawing.Point(92, 198)
        Me.LblMinLengthUnit.Name = "LblMinLengthUnit"
        Me.LblMinLengthUnit.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LblMinLengthUnit.Size = New System.Drawing.Size(27, 13)
        Me.LblMinLengthUnit.TabIndex = 283
        Me.LblMinLengthUnit.Text = "inch"
        '
        'LblUnitDistanceBwLine
        '
        Me.LblUnitDistanceBwLine.AccessibleName = "LblUnitDistanceBwLine"
        Me.LblUnitDistanceBwLine.AutoSize = True
        Me.LblUnitDistanceBwLine.BackColor = System.Drawing.Color.Transparent
        Me.LblUnitDistanceBwLine.Cursor = System.Windows.Forms.Cursors.Default
        Me.LblUnitDistanceBwLine.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblUnitDistanceBwLine.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LblUnitDistanceBwLine.Location = New System.Drawing.Point(194, 29)
        Me.LblUnitDistanceBwLine.Name = "LblUnitDistanceBwLine"
        Me.LblUnitDistanceBwLine.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LblUnitDistanceBwLine.Size = New System.Drawing.Size(27, 13)
        Me.LblUnitDistanceBwLine.TabIndex = 277
        Me.LblUnitDistanceBwLine.Text = "inch"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(3, 29)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(117, 13)
        Me.Label1.TabIndex = 285
        Me.Label1.Text = "Distance between lines"
        '
        'ConnectionDocCtl1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.LblMinLengthUnit)
        Me.Controls.Add(Me.chkDoubleSideText)
        Me.Controls.Add(Me.TxtMinLength)
        Me.Controls.Add(Me.GroupLine2)
        Me.Controls.Add(Me.Distancebwlines)
        Me.Controls.Add(Me.LblUnitDistanceBwLine)
        Me.Controls.Add(Me.TxtReturnLineVelocity)
        Me.Controls.Add(Me.TxtPressureLineVelocity)
        Me.Controls.Add(Me.LblReturnLine)
        Me.Controls.Add(Me.LblPressureLine)
        Me.Controls.Add(Me.lblVelocityUnit2)
        Me.Controls.Add(Me.lblVelocityUnit1)
        Me.Controls.Add(Me.ConnLineVelocity)
        Me.Controls.Add(Me.Lbldotsizeunit)
        Me.Controls.Add(Me.Lbljumperunit)
        Me.Controls.Add(Me.TxtDotSize)
        Me.Controls.Add(Me.TxtJumperSize)
        Me.Controls.Add(Me.chkAutoInsert)
        Me.Controls.Add(Me.chkGridSquare)
        Me.Controls.Add(Me.chkCircuitType)
        Me.Controls.Add(Me.ChkNoJumper)
        Me.Controls.Add(Me.GroupLine1)
        Me.Controls.Add(Me.GroupLine16)
        Me.Controls.Add(Me.GroupLine15)
        Me.Controls.Add(Me.LblJumperSize)
        Me.Controls.Add(Me.LblDotSize)
        Me.Controls.Add(Me.ImageConn)
        Me.Controls.Add(Me.ImageLjump)
        Me.Controls.Add(Me.ImageNjump)
        Me.Name = "ConnectionDocCtl1"
        Me.Size = New System.Drawing.Size(625, 449)
        CType(Me.Distancebwlines, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ImageConn, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ImageLjump, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ImageNjump, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Distancebwlines As System.Windows.Forms.NumericUpDown
    Friend WithEvents TxtReturnLineVelocity As System.Windows.Forms.TextBox
    Friend WithEvents TxtPressureLineVelocity As System.Windows.Forms.TextBox
    Friend WithEvents LblReturnLine As System.Windows.Forms.Label
    Friend WithEvents LblPressureLine As System.Windows.Forms.Label
    Public WithEvents lblVelocityUnit2 As System.Windows.Forms.Label
    Public WithEvents lblVelocityUnit1 As System.Windows.Forms.Label
    Friend WithEvents ConnLineVelocity As HyDrawControls.GroupLine
    Public WithEvents Lbldotsizeunit As System.Windows.Forms.Label
    Public WithEvents Lbljumperunit As System.Windows.Forms.Label
    Friend WithEvents TxtDotSize As System.Windows.Forms.TextBox
    Friend WithEvents TxtJumperSize As System.Windows.Forms.TextBox
    Friend WithEvents chkAutoInsert As System.Windows.Forms.CheckBox
    Friend WithEvents chkGridSquare As System.Windows.Forms.CheckBox
    Friend WithEvents chkCircuitType As System.Windows.Forms.CheckBox
    Friend WithEvents ChkNoJumper As System.Windows.Forms.CheckBox
    Friend WithEvents GroupLine1 As HyDrawControls.GroupLine
    Friend WithEvents GroupLine16 As HyDrawControls.GroupLine
    Friend WithEvents GroupLine15 As HyDrawControls.GroupLine
    Friend WithEvents LblJumperSize As System.Windows.Forms.Label
    Friend WithEvents LblDotSize As System.Windows.Forms.Label
    Public WithEvents ImageConn As System.Windows.Forms.PictureBox
    Public WithEvents ImageLjump As System.Windows.Forms.PictureBox
    Public WithEvents ImageNjump As System.Windows.Forms.PictureBox
    Friend WithEvents GroupLine2 As HyDrawControls.GroupLine
    Friend WithEvents TxtMinLength As System.Windows.Forms.TextBox
    Friend WithEvents chkDoubleSideText As System.Windows.Forms.CheckBox
    Public WithEvents LblMinLengthUnit As System.Windows.Forms.Label
    Public WithEvents LblUnitDistanceBwLine As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label

End Class

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ItemIDCtl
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ItemIDCtl))
        Me.PanelAccessoryAsPerComponent = New System.Windows.Forms.Panel()
        Me.cmbAccessoryID = New System.Windows.Forms.ComboBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.ChkCompItemNo1 = New System.Windows.Forms.CheckBox()
        Me.CmbItemIDSeparator = New System.Windows.Forms.ComboBox()
        Me.LblBallonItemIDSeprator = New System.Windows.Forms.Label()
        Me.ChkAccessoryIdAsComp = New System.Windows.Forms.CheckBox()
        Me.chkDiaplyAccryID = New System.Windows.Forms.CheckBox()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.PicInformation = New System.Windows.Forms.PictureBox()
        Me.PanelGroupIdenticalItems = New System.Windows.Forms.Panel()
        Me.CmbComponentSeparator = New System.Windows.Forms.ComboBox()
        Me.CmbComponentCount = New System.Windows.Forms.ComboBox()
        Me.LabelSeparator = New System.Windows.Forms.Label()
        Me.LabelCount = New System.Windows.Forms.Label()
        Me.ChkComponentCode = New System.Windows.Forms.CheckBox()
        Me.chkCompIdenticalGrouping = New System.Windows.Forms.CheckBox()
        Me.TxtCompItemID = New System.Windows.Forms.TextBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.lblCompIDExample = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.GroupLine4 = New HyDrawControls.GroupLine()
        Me.OptionNameStyleSequential = New System.Windows.Forms.RadioButton()
        Me.OptionNameStyleISO = New System.Windows.Forms.RadioButton()
        Me.ChkDispAssemblyID = New System.Windows.Forms.CheckBox()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.chkHoseIdenticalGrouping = New System.Windows.Forms.CheckBox()
        Me.PanelHoseIdentical = New System.Windows.Forms.Panel()
        Me.CmbHoseSeparator = New System.Windows.Forms.ComboBox()
        Me.cmbHoseCount = New System.Windows.Forms.ComboBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.TxtHoseID = New System.Windows.Forms.TextBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.lblHoseIDExample = New System.Windows.Forms.Label()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.GroupLine5 = New HyDrawControls.GroupLine()
        Me.ChkHoseIDSameAsComp = New System.Windows.Forms.CheckBox()
        Me.LblDisplay = New HyDrawControls.GroupLine()
        Me.ToolTipSettings = New System.Windows.Forms.ToolTip(Me.components)
        Me.RadAccIDH = New System.Windows.Forms.RadioButton()
        Me.RadAccIDV = New System.Windows.Forms.RadioButton()
        Me.LblAccessories = New HyDrawControls.GroupLine()
        Me.ChkAutoNumbering = New System.Windows.Forms.CheckBox()
        Me.PanelAccIDStack = New System.Windows.Forms.Panel()
        Me.PanelAccessoryAsPerComponent.SuspendLayout()
        Me.Panel1.SuspendLayout()
        CType(Me.PicInformation, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelGroupIdenticalItems.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.PanelHoseIdentical.SuspendLayout()
        Me.PanelAccIDStack.SuspendLayout()
        Me.SuspendLayout()
        '
        'PanelAccessoryAsPerComponent
        '
        Me.PanelAccessoryAsPerComponent.AccessibleName = "PanelAccessoryAsPerComponent"
        Me.PanelAccessoryAsPerComponent.Controls.Add(Me.cmbAccessoryID)
        Me.PanelAccessoryAsPerComponent.Controls.Add(Me.Label10)
        Me.PanelAccessoryAsPerComponent.Controls.Add(Me.ChkCompItemNo1)
        Me.PanelAccessoryAsPerComponent.Controls.Add(Me.CmbItemIDSeparator)
        Me.PanelAccessoryAsPerComponent.Controls.Add(Me.LblBallonItemIDSeprator)
        Me.PanelAccessoryAsPerComponent.Enabled = False
        Me.PanelAccessoryAsPerComponent.Location = New System.Drawing.Point(21, 267)
        Me.PanelAccessoryAsPerComponent.Name = "PanelAccessoryAsPerComponent"
        Me.PanelAccessoryAsPerComponent.Size = New System.Drawing.Size(221, 76)
        Me.PanelAccessoryAsPerComponent.TabIndex = 31
        '
        'cmbAccessoryID
        '
        Me.cmbAccessoryID.AccessibleName = "cmbAccessoryID"
        Me.cmbAccessoryID.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbAccessoryID.FormattingEnabled = True
        Me.cmbAccessoryID.Location = New System.Drawing.Point(107, 22)
        Me.cmbAccessoryID.MaxDropDownItems = 4
        Me.cmbAccessoryID.Name = "cmbAccessoryID"
        Me.cmbAccessoryID.Size = New System.Drawing.Size(81, 21)
        Me.cmbAccessoryID.TabIndex = 20
        '
        'Label10
        '
        Me.Label10.AccessibleName = "Label10"
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(105, 2)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(70, 13)
        Me.Label10.TabIndex = 19
        Me.Label10.Text = "Accessory ID"
        '
        'ChkCompItemNo1
        '
        Me.ChkCompItemNo1.AccessibleName = "ChkCompItemNo1"
        Me.ChkCompItemNo1.AutoSize = True
        Me.ChkCompItemNo1.Location = New System.Drawing.Point(2, 51)
        Me.ChkCompItemNo1.Name = "ChkCompItemNo1"
        Me.ChkCompItemNo1.Size = New System.Drawing.Size(173, 17)
        Me.ChkCompItemNo1.TabIndex = 16
        Me.ChkCompItemNo1.Text = "List component as first sub-item"
        Me.ChkCompItemNo1.UseVisualStyleBackColor = True
        '
        'CmbItemIDSeparator
        '
        Me.CmbItemIDSeparator.AccessibleName = "CmbItemIDSeparator"
        Me.CmbItemIDSeparator.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CmbItemIDSeparator.FormattingEnabled = True
        Me.CmbItemIDSeparator.Location = New System.Drawing.Point(2, 22)
        Me.CmbItemIDSeparator.MaxDropDownItems = 4
        Me.CmbItemIDSeparator.Name = "CmbItemIDSeparator"
        Me.CmbItemIDSeparator.Size = New System.Drawing.Size(80, 21)
        Me.CmbItemIDSeparator.TabIndex = 4
        '
        'LblBallonItemIDSeprator
        '
        Me.LblBallonItemIDSeprator.AccessibleName = "LblBallonItemIDSeprator"
        Me.LblBallonItemIDSeprator.AutoSize = True
        Me.LblBallonItemIDSeprator.Location = New System.Drawing.Point(0, 2)
        Me.LblBallonItemIDSeprator.Name = "LblBallonItemIDSeprator"
        Me.LblBallonItemIDSeprator.Size = New System.Drawing.Size(53, 13)
        Me.LblBallonItemIDSeprator.TabIndex = 3
        Me.LblBallonItemIDSeprator.Text = "Separator"
        Me.LblBallonItemIDSeprator.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ChkAccessoryIdAsComp
        '
        Me.ChkAccessoryIdAsComp.AccessibleName = "ChkAccessoryIdAsComp"
        Me.ChkAccessoryIdAsComp.AutoSize = True
        Me.ChkAccessoryIdAsComp.Location = New System.Drawing.Point(6, 251)
        Me.ChkAccessoryIdAsComp.Name = "ChkAccessoryIdAsComp"
        Me.ChkAccessoryIdAsComp.Size = New System.Drawing.Size(148, 17)
        Me.ChkAccessoryIdAsComp.TabIndex = 30
        Me.ChkAccessoryIdAsComp.Text = "As sub-item of component"
        Me.ChkAccessoryIdAsComp.UseVisualStyleBackColor = True
        '
        'chkDiaplyAccryID
        '
        Me.chkDiaplyAccryID.AccessibleName = "chkDiaplyAccryID"
        Me.chkDiaplyAccryID.AutoSize = True
        Me.chkDiaplyAccryID.Location = New System.Drawing.Point(331, 271)
        Me.chkDiaplyAccryID.Name = "chkDiaplyAccryID"
        Me.chkDiaplyAccryID.Size = New System.Drawing.Size(112, 17)
        Me.chkDiaplyAccryID.TabIndex = 28
        Me.chkDiaplyAccryID.Text = "Accessory Item ID"
        Me.chkDiaplyAccryID.UseVisualStyleBackColor = True
        '
        'Panel1
        '
        Me.Panel1.AccessibleName = "Panel1"
        Me.Panel1.Controls.Add(Me.PicInformation)
        Me.Panel1.Controls.Add(Me.PanelGroupIdenticalItems)
        Me.Panel1.Controls.Add(Me.ChkComponentCode)
        Me.Panel1.Controls.Add(Me.chkCompIdenticalGrouping)
        Me.Panel1.Controls.Add(Me.TxtCompItemID)
        Me.Panel1.Controls.Add(Me.Label9)
        Me.Panel1.Controls.Add(Me.lblCompIDExample)
        Me.Panel1.Controls.Add(Me.Label5)
        Me.Panel1.Location = New System.Drawing.Point(18, 80)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(219, 148)
        Me.Panel1.TabIndex = 44
        '
        'PicInformation
        '
        Me.PicInformation.AccessibleName = "PicInformation"
        Me.PicInformation.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.PicInformation.Image = CType(resources.GetObject("PicInformation.Image"), System.Drawing.Image)
        Me.PicInformation.Location = New System.Drawing.Point(196, 28)
        Me.PicInformation.Name = "PicInformation"
        Me.PicInformation.Size = New System.Drawing.Size(18, 18)
        Me.PicInformation.TabIndex = 46
        Me.PicInformation.TabStop = False
        Me.ToolTipSettings.SetToolTip(Me.PicInformation, "Components in the drawing will be grouped by Component Code " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "defined for each Component Typ" & _
        "e in the HyDraw Library Manager")
        '
        'PanelGroupIdenticalItems
        '
        Me.PanelGroupIdenticalItems.AccessibleName = "PanelGroupIdenticalItems"
        Me.PanelGroupIdenticalItems.Controls.Add(Me.CmbComponentSeparator)
        Me.PanelGroupIdenticalItems.Controls.Add(Me.CmbComponentCount)
        Me.PanelGroupIdenticalItems.Controls.Add(Me.LabelSeparator)
        Me.PanelGroupIdenticalItems.Controls.Add(Me.LabelCount)
        Me.PanelGroupIdenticalItems.Location = New System.Drawing.Point(3, 64)
        Me.PanelGroupIdenticalItems.Name = "PanelGroupIdenticalItems"
        Me.PanelGroupIdenticalItems.Size = New System.Drawing.Size(194, 50)
        Me.PanelGroupIdenticalItems.TabIndex = 39
        '
        'CmbComponentSeparator
        '
        Me.CmbComponentSeparator.AccessibleName = "CmbComponentSeparator"
        Me.CmbComponentSeparator.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CmbComponentSeparator.FormattingEnabled = True
        Me.CmbComponentSeparator.Location = New System.Drawing.Point(2, 23)
        Me.CmbComponentSeparator.MaxDropDownItems = 4
        Me.CmbComponentSeparator.Name = "CmbComponentSeparator"
        Me.CmbComponentSeparator.Size = New System.Drawing.Size(80, 21)
        Me.CmbComponentSeparator.TabIndex = 19
        '
        'CmbComponentCount
        '
        Me.CmbComponentCount.AccessibleName = "CmbComponentCount"
        Me.CmbComponentCount.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CmbComponentCount.FormattingEnabled = True
        Me.CmbComponentCount.Location = New System.Drawing.Point(107, 23)
        Me.CmbComponentCount.MaxDropDownItems = 4
        Me.CmbComponentCount.Name = "CmbComponentCount"
        Me.CmbComponentCount.Size = New System.Drawing.Size(81, 21)
        Me.CmbComponentCount.TabIndex = 18
        '
        'LabelSeparator
        '
        Me.LabelSeparator.AccessibleName = "LabelSeparator"
        Me.LabelSeparator.AutoSize = True
        Me.LabelSeparator.Location = New System.Drawing.Point(0, 5)
        Me.LabelSeparator.Name = "LabelSeparator"
        Me.LabelSeparator.Size = New System.Drawing.Size(53, 13)
        Me.LabelSeparator.TabIndex = 7
        Me.LabelSeparator.Text = "Separator"
        '
        'LabelCount
        '
        Me.LabelCount.AccessibleName = "LabelCount"
        Me.LabelCount.AutoSize = True
        Me.LabelCount.Location = New System.Drawing.Point(105, 5)
        Me.LabelCount.Name = "LabelCount"
        Me.LabelCount.Size = New System.Drawing.Size(35, 13)
        Me.LabelCount.TabIndex = 6
        Me.LabelCount.Text = "Count"
        '
        'ChkComponentCode
        '
        Me.ChkComponentCode.AccessibleName = "ChkComponentCode"
        Me.ChkComponentCode.AutoSize = True
        Me.ChkComponentCode.Location = New System.Drawing.Point(5, 29)
        Me.ChkComponentCode.Name = "ChkComponentCode"
        Me.ChkComponentCode.Size = New System.Drawing.Size(152, 17)
        Me.ChkComponentCode.TabIndex = 41
        Me.ChkComponentCode.Text = "Group by component code"
        Me.ChkComponentCode.UseVisualStyleBackColor = True
        '
        'chkCompIdenticalGrouping
        '
        Me.chkCompIdenticalGrouping.AccessibleName = "chkCompIdenticalGrouping"
        Me.chkCompIdenticalGrouping.AutoSize = True
        Me.chkCompIdenticalGrouping.Location = New System.Drawing.Point(5, 49)
        Me.chkCompIdenticalGrouping.Name = "chkCompIdenticalGrouping"
        Me.chkCompIdenticalGrouping.Size = New System.Drawing.Size(124, 17)
        Me.chkCompIdenticalGrouping.TabIndex = 40
        Me.chkCompIdenticalGrouping.Text = "Group identical items"
        Me.chkCompIdenticalGrouping.UseVisualStyleBackColor = True
        '
        'TxtCompItemID
        '
        Me.TxtCompItemID.AccessibleName = "TxtCompItemID"
        Me.TxtCompItemID.Location = New System.Drawing.Point(110, 4)
        Me.TxtCompItemID.MaxLength = 9
        Me.TxtCompItemID.Name = "TxtCompItemID"
        Me.TxtCompItemID.Size = New System.Drawing.Size(53, 20)
        Me.TxtCompItemID.TabIndex = 38
        Me.TxtCompItemID.Text = "1"
        '
        'Label9
        '
        Me.Label9.AccessibleName = "Label9"
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(2, 7)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(91, 13)
        Me.Label9.TabIndex = 37
        Me.Label9.Text = "Item ID starts with"
        '
        'lblCompIDExample
        '
        Me.lblCompIDExample.AccessibleName = "lblCompIDExample"
        Me.lblCompIDExample.AutoSize = True
        Me.lblCompIDExample.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCompIDExample.Location = New System.Drawing.Point(26, 113)
        Me.lblCompIDExample.Name = "lblCompIDExample"
        Me.lblCompIDExample.Size = New System.Drawing.Size(64, 13)
        Me.lblCompIDExample.TabIndex = 36
        Me.lblCompIDExample.Text = "1, 2, 3, 4....."
        '
        'Label5
        '
        Me.Label5.AccessibleName = "Label5"
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(3, 113)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(25, 13)
        Me.Label5.TabIndex = 35
        Me.Label5.Text = "e.g."
        '
        'GroupLine4
        '
        Me.GroupLine4.AccessibleName = "GroupLine4"
        Me.GroupLine4.Caption = "Components && Accessories"
        Me.GroupLine4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupLine4.LineColor = System.Drawing.Color.DarkGray
        Me.GroupLine4.Location = New System.Drawing.Point(4, 22)
        Me.GroupLine4.Margin = New System.Windows.Forms.Padding(0)
        Me.GroupLine4.Name = "GroupLine4"
        Me.GroupLine4.Size = New System.Drawing.Size(287, 19)
        Me.GroupLine4.TabIndex = 39
        Me.GroupLine4.TabStop = False
        Me.GroupLine4.TextColor = System.Drawing.SystemColors.ActiveCaptionText
        '
        'OptionNameStyleSequential
        '
        Me.OptionNameStyleSequential.AccessibleName = "OptionNameStyleSequential"
        Me.OptionNameStyleSequential.AutoSize = True
        Me.OptionNameStyleSequential.BackColor = System.Drawing.Color.Transparent
        Me.OptionNameStyleSequential.Cursor = System.Windows.Forms.Cursors.Default
        Me.OptionNameStyleSequential.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.OptionNameStyleSequential.ForeColor = System.Drawing.SystemColors.ControlText
        Me.OptionNameStyleSequential.Location = New System.Drawing.Point(6, 62)
        Me.OptionNameStyleSequential.Name = "OptionNameStyleSequential"
        Me.OptionNameStyleSequential.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.OptionNameStyleSequential.Size = New System.Drawing.Size(129, 17)
        Me.OptionNameStyleSequential.TabIndex = 0
        Me.OptionNameStyleSequential.Text = "Sequential Numbering"
        Me.OptionNameStyleSequential.UseVisualStyleBackColor = False
        '
        'OptionNameStyleISO
        '
        Me.OptionNameStyleISO.AccessibleName = "OptionNameStyleISO"
        Me.OptionNameStyleISO.AutoSize = True
        Me.OptionNameStyleISO.BackColor = System.Drawing.Color.Transparent
        Me.OptionNameStyleISO.Cursor = System.Windows.Forms.Cursors.Default
        Me.OptionNameStyleISO.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.OptionNameStyleISO.ForeColor = System.Drawing.SystemColors.ControlText
        Me.OptionNameStyleISO.Location = New System.Drawing.Point(6, 42)
        Me.OptionNameStyleISO.Name = "OptionNameStyleISO"
        Me.OptionNameStyleISO.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.OptionNameStyleISO.Size = New System.Drawing.Size(70, 17)
        Me.OptionNameStyleISO.TabIndex = 4
        Me.OptionNameStyleISO.Text = "ISO 1219"
        Me.OptionNameStyleISO.UseVisualStyleBackColor = False
        '
        'ChkDispAssemblyID
        '
        Me.ChkDispAssemblyID.AccessibleName = "ChkDispAssemblyID"
        Me.ChkDispAssemblyID.AutoSize = True
        Me.ChkDispAssemblyID.Location = New System.Drawing.Point(331, 251)
        Me.ChkDispAssemblyID.Name = "ChkDispAssemblyID"
        Me.ChkDispAssemblyID.Size = New System.Drawing.Size(84, 17)
        Me.ChkDispAssemblyID.TabIndex = 45
        Me.ChkDispAssemblyID.Text = "Assembly ID"
        Me.ChkDispAssemblyID.UseVisualStyleBackColor = True
        '
        'Panel3
        '
        Me.Panel3.AccessibleName = "Panel3"
        Me.Panel3.Controls.Add(Me.chkHoseIdenticalGrouping)
        Me.Panel3.Controls.Add(Me.PanelHoseIdentical)
        Me.Panel3.Controls.Add(Me.TxtHoseID)
        Me.Panel3.Controls.Add(Me.Label8)
        Me.Panel3.Controls.Add(Me.lblHoseIDExample)
        Me.Panel3.Controls.Add(Me.Label16)
        Me.Panel3.Location = New System.Drawing.Point(341, 59)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(218, 148)
        Me.Panel3.TabIndex = 43
        '
        'chkHoseIdenticalGrouping
        '
        Me.chkHoseIdenticalGrouping.AccessibleName = "chkHoseIdenticalGrouping"
        Me.chkHoseIdenticalGrouping.AutoSize = True
        Me.chkHoseIdenticalGrouping.Location = New System.Drawing.Point(7, 30)
        Me.chkHoseIdenticalGrouping.Name = "chkHoseIdenticalGrouping"
        Me.chkHoseIdenticalGrouping.Size = New System.Drawing.Size(124, 17)
        Me.chkHoseIdenticalGrouping.TabIndex = 48
        Me.chkHoseIdenticalGrouping.Text = "Group identical items"
        Me.chkHoseIdenticalGrouping.UseVisualStyleBackColor = True
        '
        'PanelHoseIdentical
        '
        Me.PanelHoseIdentical.AccessibleName = "PanelHoseIdentical"
        Me.PanelHoseIdentical.Controls.Add(Me.CmbHoseSeparator)
        Me.PanelHoseIdentical.Controls.Add(Me.cmbHoseCount)
        Me.PanelHoseIdentical.Controls.Add(Me.Label3)
        Me.PanelHoseIdentical.Controls.Add(Me.Label4)
        Me.PanelHoseIdentical.Enabled = False
        Me.PanelHoseIdentical.Location = New System.Drawing.Point(3, 45)
        Me.PanelHoseIdentical.Name = "PanelHoseIdentical"
        Me.PanelHoseIdentical.Size = New System.Drawing.Size(188, 46)
        Me.PanelHoseIdentical.TabIndex = 44
        '
        'CmbHoseSeparator
        '
        Me.CmbHoseSeparator.AccessibleName = "CmbHoseSeparator"
        Me.CmbHoseSeparator.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CmbHoseSeparator.FormattingEnabled = True
        Me.CmbHoseSeparator.Location = New System.Drawing.Point(4, 23)
        Me.CmbHoseSeparator.MaxDropDownItems = 4
        Me.CmbHoseSeparator.Name = "CmbHoseSeparator"
        Me.CmbHoseSeparator.Size = New System.Drawing.Size(80, 21)
        Me.CmbHoseSeparator.TabIndex = 19
        '
        'cmbHoseCount
        '
        Me.cmbHoseCount.AccessibleName = "cmbHoseCount"
        Me.cmbHoseCount.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbHoseCount.FormattingEnabled = True
        Me.cmbHoseCount.Location = New System.Drawing.Point(94, 23)
        Me.cmbHoseCount.MaxDropDownItems = 4
        Me.cmbHoseCount.Name = "cmbHoseCount"
        Me.cmbHoseCount.Size = New System.Drawing.Size(81, 21)
        Me.cmbHoseCount.TabIndex = 18
        '
        'Label3
        '
        Me.Label3.AccessibleName = "Label3"
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(2, 5)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(53, 13)
        Me.Label3.TabIndex = 7
        Me.Label3.Text = "Separator"
        '
        'Label4
        '
        Me.Label4.AccessibleName = "Label4"
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(92, 5)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(35, 13)
        Me.Label4.TabIndex = 6
        Me.Label4.Text = "Count"
        '
        'TxtHoseID
        '
        Me.TxtHoseID.AccessibleName = "TxtHoseID"
        Me.TxtHoseID.Location = New System.Drawing.Point(107, 5)
        Me.TxtHoseID.MaxLength = 10
        Me.TxtHoseID.Name = "TxtHoseID"
        Me.TxtHoseID.Size = New System.Drawing.Size(63, 20)
        Me.TxtHoseID.TabIndex = 47
        Me.TxtHoseID.Text = "PH201"
        '
        'Label8
        '
        Me.Label8.AccessibleDescription = "Label8"
        Me.Label8.AccessibleName = "Label8"
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(4, 8)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(96, 13)
        Me.Label8.TabIndex = 46
        Me.Label8.Text = "Hose ID starts with"
        '
        'lblHoseIDExample
        '
        Me.lblHoseIDExample.AccessibleName = "lblHoseIDExample"
        Me.lblHoseIDExample.AutoSize = True
        Me.lblHoseIDExample.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblHoseIDExample.Location = New System.Drawing.Point(28, 94)
        Me.lblHoseIDExample.Name = "lblHoseIDExample"
        Me.lblHoseIDExample.Size = New System.Drawing.Size(91, 13)
        Me.lblHoseIDExample.TabIndex = 45
        Me.lblHoseIDExample.Text = "PH201,PH202....."
        '
        'Label16
        '
        Me.Label16.AccessibleName = "Label16"
        Me.Label16.AutoSize = True
        Me.Label16.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label16.Location = New System.Drawing.Point(5, 94)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(25, 13)
        Me.Label16.TabIndex = 43
        Me.Label16.Text = "e.g."
        '
        'GroupLine5
        '
        Me.GroupLine5.AccessibleName = "GroupLine5"
        Me.GroupLine5.Caption = "Hoses"
        Me.GroupLine5.LineColor = System.Drawing.Color.DarkGray
        Me.GroupLine5.Location = New System.Drawing.Point(328, 22)
        Me.GroupLine5.Margin = New System.Windows.Forms.Padding(0)
        Me.GroupLine5.Name = "GroupLine5"
        Me.GroupLine5.Size = New System.Drawing.Size(288, 19)
        Me.GroupLine5.TabIndex = 40
        Me.GroupLine5.TabStop = False
        Me.GroupLine5.TextColor = System.Drawing.SystemColors.ActiveCaptionText
        '
        'ChkHoseIDSameAsComp
        '
        Me.ChkHoseIDSameAsComp.AccessibleName = "ChkHoseIDSameAsComp"
        Me.ChkHoseIDSameAsComp.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ChkHoseIDSameAsComp.Location = New System.Drawing.Point(331, 40)
        Me.ChkHoseIDSameAsComp.Name = "ChkHoseIDSameAsComp"
        Me.ChkHoseIDSameAsComp.Size = New System.Drawing.Size(237, 23)
        Me.ChkHoseIDSameAsComp.TabIndex = 7
        Me.ChkHoseIDSameAsComp.Text = "Same scheme as Components"
        Me.ChkHoseIDSameAsComp.UseVisualStyleBackColor = True
        '
        'LblDisplay
        '
        Me.LblDisplay.AccessibleName = "LblDisplay"
        Me.LblDisplay.Caption = "Display"
        Me.LblDisplay.LineColor = System.Drawing.Color.DarkGray
        Me.LblDisplay.Location = New System.Drawing.Point(328, 231)
        Me.LblDisplay.Margin = New System.Windows.Forms.Padding(0)
        Me.LblDisplay.Name = "LblDisplay"
        Me.LblDisplay.Size = New System.Drawing.Size(288, 19)
        Me.LblDisplay.TabIndex = 25
        Me.LblDisplay.TabStop = False
        Me.LblDisplay.TextColor = System.Drawing.SystemColors.ActiveCaptionText
        '
        'RadAccIDH
        '
        Me.RadAccIDH.AccessibleName = "RadAccIDH"
        Me.RadAccIDH.AutoSize = True
        Me.RadAccIDH.Location = New System.Drawing.Point(3, 3)
        Me.RadAccIDH.Name = "RadAccIDH"
        Me.RadAccIDH.Size = New System.Drawing.Size(108, 17)
        Me.RadAccIDH.TabIndex = 0
        Me.RadAccIDH.Text = "Stack horizontally"
        Me.RadAccIDH.UseVisualStyleBackColor = True
        '
        'RadAccIDV
        '
        Me.RadAccIDV.AccessibleName = "RadAccIDV"
        Me.RadAccIDV.AutoSize = True
        Me.RadAccIDV.Checked = True
        Me.RadAccIDV.Location = New System.Drawing.Point(3, 23)
        Me.RadAccIDV.Name = "RadAccIDV"
        Me.RadAccIDV.Size = New System.Drawing.Size(97, 17)
        Me.RadAccIDV.TabIndex = 0
        Me.RadAccIDV.TabStop = True
        Me.RadAccIDV.Text = "Stack vertically"
        Me.RadAccIDV.UseVisualStyleBackColor = True
        '
        'LblAccessories
        '
        Me.LblAccessories.AccessibleName = "LblAccessories"
        Me.LblAccessories.Caption = "Accessories"
        Me.LblAccessories.LineColor = System.Drawing.Color.DarkGray
        Me.LblAccessories.Location = New System.Drawing.Point(4, 231)
        Me.LblAccessories.Margin = New System.Windows.Forms.Padding(0)
        Me.LblAccessories.Name = "LblAccessories"
        Me.LblAccessories.Size = New System.Drawing.Size(287, 19)
        Me.LblAccessories.TabIndex = 25
        Me.LblAccessories.TabStop = False
        Me.LblAccessories.TextColor = System.Drawing.SystemColors.ActiveCaptionText
        '
        'ChkAutoNumbering
        '
        Me.ChkAutoNumbering.AccessibleName = "ChkAutoNumbering"
        Me.ChkAutoNumbering.AutoSize = True
        Me.ChkAutoNumbering.Location = New System.Drawing.Point(6, 2)
        Me.ChkAutoNumbering.Name = "ChkAutoNumbering"
        Me.ChkAutoNumbering.Size = New System.Drawing.Size(127, 17)
        Me.ChkAutoNumbering.TabIndex = 46
        Me.ChkAutoNumbering.Text = "Automatic Numbering"
        Me.ChkAutoNumbering.UseVisualStyleBackColor = True
        '
        'PanelAccIDStack
        '
        Me.PanelAccIDStack.AccessibleName = "GroupBoxAccIDStack"
        Me.PanelAccIDStack.Controls.Add(Me.RadAccIDH)
        Me.PanelAccIDStack.Controls.Add(Me.RadAccIDV)
        Me.PanelAccIDStack.Location = New System.Drawing.Point(345, 288)
        Me.PanelAccIDStack.Name = "PanelAccIDStack"
        Me.PanelAccIDStack.Size = New System.Drawing.Size(148, 56)
        Me.PanelAccIDStack.TabIndex = 47
        '
        'ItemIDCtl
        '
        Me.AccessibleName = "ItemIDCtl"
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.Controls.Add(Me.PanelAccIDStack)
        Me.Controls.Add(Me.ChkAutoNumbering)
        Me.Controls.Add(Me.GroupLine4)
        Me.Controls.Add(Me.OptionNameStyleSequential)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.OptionNameStyleISO)
        Me.Controls.Add(Me.ChkDispAssemblyID)
        Me.Controls.Add(Me.LblAccessories)
        Me.Controls.Add(Me.LblDisplay)
        Me.Controls.Add(Me.PanelAccessoryAsPerComponent)
        Me.Controls.Add(Me.Panel3)
        Me.Controls.Add(Me.chkDiaplyAccryID)
        Me.Controls.Add(Me.GroupLine5)
        Me.Controls.Add(Me.ChkAccessoryIdAsComp)
        Me.Controls.Add(Me.ChkHoseIDSameAsComp)
        Me.Name = "ItemIDCtl"
        Me.Size = New System.Drawing.Size(625, 449)
        Me.PanelAccessoryAsPerComponent.ResumeLayout(False)
        Me.PanelAccessoryAsPerComponent.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        CType(Me.PicInformation, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelGroupIdenticalItems.ResumeLayout(False)
        Me.PanelGroupIdenticalItems.PerformLayout()
        Me.Panel3.ResumeLayout(False)
        Me.Panel3.PerformLayout()
        Me.PanelHoseIdentical.ResumeLayout(False)
        Me.PanelHoseIdentical.PerformLayout()
        Me.PanelAccIDStack.ResumeLayout(False)
        Me.PanelAccIDStack.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents PanelAccessoryAsPerComponent As System.Windows.Forms.Panel
    Friend WithEvents ChkCompItemNo1 As System.Windows.Forms.CheckBox
    Friend WithEvents CmbItemIDSeparator As System.Windows.Forms.ComboBox
    Friend WithEvents LblBallonItemIDSeprator As System.Windows.Forms.Label
    Friend WithEvents ChkAccessoryIdAsComp As System.Windows.Forms.CheckBox
    Friend WithEvents chkDiaplyAccryID As System.Windows.Forms.CheckBox
    Friend WithEvents ChkHoseIDSameAsComp As System.Windows.Forms.CheckBox
    Public WithEvents OptionNameStyleSequential As System.Windows.Forms.RadioButton
    Public WithEvents OptionNameStyleISO As System.Windows.Forms.RadioButton
    Friend WithEvents LblDisplay As HyDrawControls.GroupLine
    Friend WithEvents ToolTipSettings As System.Windows.Forms.ToolTip
    Friend WithEvents GroupLine5 As HyDrawControls.GroupLine
    Friend WithEvents GroupLine4 As HyDrawControls.GroupLine
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents PanelHoseIdentical As System.Windows.Forms.Panel
    Friend WithEvents CmbHoseSeparator As System.Windows.Forms.ComboBox
    Friend WithEvents cmbHoseCount As System.Windows.Forms.ComboBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents TxtHoseID As System.Windows.Forms.TextBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents lblHoseIDExample As System.Windows.Forms.Label
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents PanelGroupIdenticalItems As System.Windows.Forms.Panel
    Friend WithEvents CmbComponentSeparator As System.Windows.Forms.ComboBox
    Friend WithEvents CmbComponentCount As System.Windows.Forms.ComboBox
    Friend WithEvents LabelSeparator As System.Windows.Forms.Label
    Friend WithEvents LabelCount As System.Windows.Forms.Label
    Friend WithEvents TxtCompItemID As System.Windows.Forms.TextBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents lblCompIDExample As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents cmbAccessoryID As System.Windows.Forms.ComboBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents chkCompIdenticalGrouping As System.Windows.Forms.CheckBox
    Friend WithEvents chkHoseIdenticalGrouping As System.Windows.Forms.CheckBox
    Friend WithEvents ChkDispAssemblyID As System.Windows.Forms.CheckBox
    Friend WithEvents ChkComponentCode As System.Windows.Forms.CheckBox
    Friend WithEvents RadAccIDH As System.Windows.Forms.RadioButton
    Friend WithEvents RadAccIDV As System.Windows.Forms.RadioButton
    Friend WithEvents LblAccessories As HyDrawControls.GroupLine
    Friend WithEvents PicInformation As System.Windows.Forms.PictureBox
    Friend WithEvents ChkAutoNumbering As System.Windows.Forms.CheckBox
    Friend WithEvents PanelAccIDStack As System.Windows.Forms.Panel

End Class

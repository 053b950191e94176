<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmPurgeProperties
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmPurgeProperties))
        Me.PanelSelection = New System.Windows.Forms.Panel()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.chkSubSystems = New System.Windows.Forms.CheckBox()
        Me.chkComponents = New System.Windows.Forms.CheckBox()
        Me.chkSystemAccessories = New System.Windows.Forms.CheckBox()
        Me.chkCompAccessories = New System.Windows.Forms.CheckBox()
        Me.ButtSelectCancel = New System.Windows.Forms.Button()
        Me.lblStatus = New System.Windows.Forms.Label()
        Me.ButtSelectNext = New System.Windows.Forms.Button()
        Me.GroupLine1 = New HyDrawControls.GroupLine()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.RadActivePage = New System.Windows.Forms.RadioButton()
        Me.RadSelect = New System.Windows.Forms.RadioButton()
        Me.GroupLine3 = New HyDrawControls.GroupLine()
        Me.PanelUpdate = New System.Windows.Forms.Panel()
        Me.butUpdateOK = New System.Windows.Forms.Button()
        Me.ProgressBarUpdate = New System.Windows.Forms.ProgressBar()
        Me.lblUpdate = New System.Windows.Forms.Label()
        Me.buttCancelUpdate = New System.Windows.Forms.Button()
        Me.PanelPurgePropertiesPanelPurgeProperties = New System.Windows.Forms.Panel()
        Me.chkDesignNote = New System.Windows.Forms.CheckBox()
        Me.ChkLinkCAD = New System.Windows.Forms.CheckBox()
        Me.ChkLinkDocs = New System.Windows.Forms.CheckBox()
        Me.ButtBack = New System.Windows.Forms.Button()
        Me.ButtCancel = New System.Windows.Forms.Button()
        Me.BtnMAll2 = New System.Windows.Forms.Button()
        Me.BtnMAll1 = New System.Windows.Forms.Button()
        Me.ButtOK = New System.Windows.Forms.Button()
        Me.ChkBoxDesignData = New System.Windows.Forms.CheckedListBox()
        Me.ChkBoxModelData = New System.Windows.Forms.CheckedListBox()
        Me.LblComp = New System.Windows.Forms.Label()
        Me.LblMdlData = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.PanelSelection.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.PanelUpdate.SuspendLayout()
        Me.PanelPurgePropertiesPanelPurgeProperties.SuspendLayout()
        Me.SuspendLayout()
        '
        'PanelSelection
        '
        Me.PanelSelection.AccessibleName = "PanelSelection"
        Me.PanelSelection.Controls.Add(Me.LblComp)
        Me.PanelSelection.Controls.Add(Me.Panel1)
        Me.PanelSelection.Controls.Add(Me.ButtSelectCancel)
        Me.PanelSelection.Controls.Add(Me.lblStatus)
        Me.PanelSelection.Controls.Add(Me.ButtSelectNext)
        Me.PanelSelection.Controls.Add(Me.GroupLine1)
        Me.PanelSelection.Location = New System.Drawing.Point(2, 2)
        Me.PanelSelection.Name = "PanelSelection"
        Me.PanelSelection.Size = New System.Drawing.Size(324, 141)
        Me.PanelSelection.TabIndex = 1
        '
        'Panel1
        '
        Me.Panel1.AccessibleName = "Panel1"
        Me.Panel1.Controls.Add(Me.chkSubSystems)
        Me.Panel1.Controls.Add(Me.chkComponents)
        Me.Panel1.Controls.Add(Me.chkSystemAccessories)
        Me.Panel1.Controls.Add(Me.chkCompAccessories)
        Me.Panel1.Location = New System.Drawing.Point(7, 22)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(308, 60)
        Me.Panel1.TabIndex = 2
        '
        'chkSubSystems
        '
        Me.chkSubSystems.AccessibleName = "chkSubSystems"
        Me.chkSubSystems.AutoSize = True
        Me.chkSubSystems.Checked = True
        Me.chkSubSystems.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkSubSystems.Location = New System.Drawing.Point(172, 0)
        Me.chkSubSystems.Name = "chkSubSystems"
        Me.chkSubSystems.Size = New System.Drawing.Size(113, 17)
        Me.chkSubSystems.TabIndex = 3
        Me.chkSubSystems.Text = "Include child items"
        Me.chkSubSystems.UseVisualStyleBackColor = True
        '
        'chkComponents
        '
        Me.chkComponents.AccessibleName = "chkComponents"
        Me.chkComponents.AutoSize = True
        Me.chkComponents.Checked = True
        Me.chkComponents.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkComponents.Location = New System.Drawing.Point(1, 0)
        Me.chkComponents.Name = "chkComponents"
        Me.chkComponents.Size = New System.Drawing.Size(155, 17)
        Me.chkComponents.TabIndex = 0
        Me.chkComponents.Text = "Sub systems && components"
        Me.chkComponents.UseVisualStyleBackColor = True
        '
        'chkSystemAccessories
        '
        Me.chkSystemAccessories.AccessibleName = "chkSystemAccessories"
        Me.chkSystemAccessories.AutoSize = True
        Me.chkSystemAccessories.Checked = True
        Me.chkSystemAccessories.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkSystemAccessories.Location = New System.Drawing.Point(1, 40)
        Me.chkSystemAccessories.Name = "chkSystemAccessories"
        Me.chkSystemAccessories.Size = New System.Drawing.Size(119, 17)
        Me.chkSystemAccessories.TabIndex = 2
        Me.chkSystemAccessories.Text = "System accessories"
        Me.chkSystemAccessories.UseVisualStyleBackColor = True
        '
        'chkCompAccessories
        '
        Me.chkCompAccessories.AccessibleName = "chkCompAccessories"
        Me.chkCompAccessories.AutoSize = True
        Me.chkCompAccessories.Checked = True
        Me.chkCompAccessories.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkCompAccessories.Location = New System.Drawing.Point(1, 20)
        Me.chkCompAccessories.Name = "chkCompAccessories"
        Me.chkCompAccessories.Size = New System.Drawing.Size(83, 17)
        Me.chkCompAccessories.TabIndex = 1
        Me.chkCompAccessories.Text = "Accessories"
        Me.chkCompAccessories.UseVisualStyleBackColor = True
        '
        'ButtSelectCancel
        '
        Me.ButtSelectCancel.AccessibleName = "ButtSelectCancel"
        Me.ButtSelectCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtSelectCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ButtSelectCancel.Location = New System.Drawing.Point(232, 106)
        Me.ButtSelectCancel.Name = "ButtSelectCancel"
        Me.ButtSelectCancel.Size = New System.Drawing.Size(75, 25)
        Me.ButtSelectCancel.TabIndex = 1
        Me.ButtSelectCancel.Text = "Cancel"
        Me.ButtSelectCancel.UseVisualStyleBackColor = True
        '
        'lblStatus
        '
        Me.lblStatus.AccessibleName = "lblStatus"
        Me.lblStatus.AutoEllipsis = True
        Me.lblStatus.Location = New System.Drawing.Point(5, 80)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Size = New System.Drawing.Size(222, 22)
        Me.lblStatus.TabIndex = 7
        Me.lblStatus.Text = "Reading the properties..."
        Me.lblStatus.Visible = False
        '
        'ButtSelectNext
        '
        Me.ButtSelectNext.AccessibleName = "ButtSelectNext"
        Me.ButtSelectNext.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtSelectNext.Location = New System.Drawing.Point(152, 106)
        Me.ButtSelectNext.Name = "ButtSelectNext"
        Me.ButtSelectNext.Size = New System.Drawing.Size(75, 25)
        Me.ButtSelectNext.TabIndex = 0
        Me.ButtSelectNext.Text = "Next"
        Me.ButtSelectNext.UseVisualStyleBackColor = True
        '
        'GroupLine1
        '
        Me.GroupLine1.AccessibleName = "GroupLine1"
        Me.GroupLine1.Caption = "Items included"
        Me.GroupLine1.LineColor = System.Drawing.Color.DarkGray
        Me.GroupLine1.Location = New System.Drawing.Point(5, 3)
        Me.GroupLine1.Margin = New System.Windows.Forms.Padding(0)
        Me.GroupLine1.Name = "GroupLine1"
        Me.GroupLine1.Size = New System.Drawing.Size(154, 19)
        Me.GroupLine1.TabIndex = 1
        Me.GroupLine1.TabStop = False
        Me.GroupLine1.TextColor = System.Drawing.SystemColors.ActiveCaptionText
        '
        'Panel3
        '
        Me.Panel3.AccessibleName = "Panel3"
        Me.Panel3.Controls.Add(Me.Label2)
        Me.Panel3.Controls.Add(Me.Label1)
        Me.Panel3.Controls.Add(Me.RadActivePage)
        Me.Panel3.Controls.Add(Me.RadSelect)
        Me.Panel3.Location = New System.Drawing.Point(2, 174)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(209, 74)
        Me.Panel3.TabIndex = 1
        Me.Panel3.Visible = False
        '
        'Label2
        '
        Me.Label2.AccessibleName = "Label2"
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(43, 48)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(89, 13)
        Me.Label2.TabIndex = 7
        Me.Label2.Text = "Selected symbols"
        '
        'Label1
        '
        Me.Label1.AccessibleName = "Label1"
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(43, 12)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(77, 13)
        Me.Label1.TabIndex = 7
        Me.Label1.Text = "Active drawing"
        '
        'RadActivePage
        '
        Me.RadActivePage.AccessibleName = "RadActivePage"
        Me.RadActivePage.Appearance = System.Windows.Forms.Appearance.Button
        Me.RadActivePage.BackColor = System.Drawing.SystemColors.Control
        Me.RadActivePage.Image = CType(resources.GetObject("RadActivePage.Image"), System.Drawing.Image)
        Me.RadActivePage.Location = New System.Drawing.Point(10, 5)
        Me.RadActivePage.Name = "RadActivePage"
        Me.RadActivePage.Size = New System.Drawing.Size(27, 27)
        Me.RadActivePage.TabIndex = 0
        Me.RadActivePage.UseVisualStyleBackColor = False
        '
        'RadSelect
        '
        Me.RadSelect.AccessibleName = "RadSelect"
        Me.RadSelect.Appearance = System.Windows.Forms.Appearance.Button
        Me.RadSelect.Image = CType(resources.GetObject("RadSelect.Image"), System.Drawing.Image)
        Me.RadSelect.Location = New System.Drawing.Point(10, 41)
        Me.RadSelect.Name = "RadSelect"
        Me.RadSelect.Size = New System.Drawing.Size(27, 27)
        Me.RadSelect.TabIndex = 2
        Me.RadSelect.UseVisualStyleBackColor = True
        '
        'GroupLine3
        '
        Me.GroupLine3.AccessibleName = "GroupLine3"
        Me.GroupLine3.Caption = "Selection"
        Me.GroupLine3.LineColor = System.Drawing.Color.DarkGray
        Me.GroupLine3.Location = New System.Drawing.Point(2, 156)
        Me.GroupLine3.Margin = New System.Windows.Forms.Padding(0)
        Me.GroupLine3.Name = "GroupLine3"
        Me.GroupLine3.Size = New System.Drawing.Size(209, 19)
        Me.GroupLine3.TabIndex = 1
        Me.GroupLine3.TabStop = False
        Me.GroupLine3.TextColor = System.Drawing.Color.DodgerBlue
        Me.GroupLine3.Visible = False
        '
        'PanelUpdate
        '
        Me.PanelUpdate.AccessibleName = "PanelUpdate"
        Me.PanelUpdate.Controls.Add(Me.butUpdateOK)
        Me.PanelUpdate.Controls.Add(Me.ProgressBarUpdate)
        Me.PanelUpdate.Controls.Add(Me.lblUpdate)
        Me.PanelUpdate.Controls.Add(Me.buttCancelUpdate)
        Me.PanelUpdate.Location = New System.Drawing.Point(9, 351)
        Me.PanelUpdate.Name = "PanelUpdate"
        Me.PanelUpdate.Size = New System.Drawing.Size(317, 95)
        Me.PanelUpdate.TabIndex = 3
        Me.PanelUpdate.Visible = False
        '
        'butUpdateOK
        '
        Me.butUpdateOK.AccessibleName = "butUpdateOK"
        Me.butUpdateOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.butUpdateOK.Enabled = False
        Me.butUpdateOK.Location = New System.Drawing.Point(156, 62)
        Me.butUpdateOK.Name = "butUpdateOK"
        Me.butUpdateOK.Size = New System.Drawing.Size(75, 25)
        Me.butUpdateOK.TabIndex = 8
        Me.butUpdateOK.Text = "OK"
        Me.butUpdateOK.UseVisualStyleBackColor = True
        Me.butUpdateOK.Visible = False
        '
        'ProgressBarUpdate
        '
        Me.ProgressBarUpdate.AccessibleName = "ProgressBarUpdate"
        Me.ProgressBarUpdate.Location = New System.Drawing.Point(8, 32)
        Me.ProgressBarUpdate.Name = "ProgressBarUpdate"
        Me.ProgressBarUpdate.Size = New System.Drawing.Size(300, 23)
        Me.ProgressBarUpdate.TabIndex = 7
        '
        'lblUpdate
        '
        Me.lblUpdate.AccessibleName = "lblUpdate"
        Me.lblUpdate.AutoSize = True
        Me.lblUpdate.Location = New System.Drawing.Point(5, 14)
        Me.lblUpdate.Name = "lblUpdate"
        Me.lblUpdate.Size = New System.Drawing.Size(117, 13)
        Me.lblUpdate.TabIndex = 7
        Me.lblUpdate.Text = "Updating the drawing..."
        '
        'buttCancelUpdate
        '
        Me.buttCancelUpdate.AccessibleName = "buttCancelUpdate"
        Me.buttCancelUpdate.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.buttCancelUpdate.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.buttCancelUpdate.Location = New System.Drawing.Point(233, 62)
        Me.buttCancelUpdate.Name = "buttCancelUpdate"
        Me.buttCancelUpdate.Size = New System.Drawing.Size(75, 25)
        Me.buttCancelUpdate.TabIndex = 1
        Me.buttCancelUpdate.Text = "Cancel"
        Me.buttCancelUpdate.UseVisualStyleBackColor = True
        Me.buttCancelUpdate.Visible = False
        '
        'PanelPurgePropertiesPanelPurgeProperties
        '
        Me.PanelPurgePropertiesPanelPurgeProperties.AccessibleName = "PanelPurgeProperties"
        Me.PanelPurgePropertiesPanelPurgeProperties.Controls.Add(Me.Label3)
        Me.PanelPurgePropertiesPanelPurgeProperties.Controls.Add(Me.LblMdlData)
        Me.PanelPurgePropertiesPanelPurgeProperties.Controls.Add(Me.chkDesignNote)
        Me.PanelPurgePropertiesPanelPurgeProperties.Controls.Add(Me.ChkLinkCAD)
        Me.PanelPurgePropertiesPanelPurgeProperties.Controls.Add(Me.ChkLinkDocs)
        Me.PanelPurgePropertiesPanelPurgeProperties.Controls.Add(Me.ButtBack)
        Me.PanelPurgePropertiesPanelPurgeProperties.Controls.Add(Me.ButtCancel)
        Me.PanelPurgePropertiesPanelPurgeProperties.Controls.Add(Me.BtnMAll2)
        Me.PanelPurgePropertiesPanelPurgeProperties.Controls.Add(Me.BtnMAll1)
        Me.PanelPurgePropertiesPanelPurgeProperties.Controls.Add(Me.ButtOK)
        Me.PanelPurgePropertiesPanelPurgeProperties.Controls.Add(Me.ChkBoxDesignData)
        Me.PanelPurgePropertiesPanelPurgeProperties.Controls.Add(Me.ChkBoxModelData)
        Me.PanelPurgePropertiesPanelPurgeProperties.Location = New System.Drawing.Point(332, 6)
        Me.PanelPurgePropertiesPanelPurgeProperties.Name = "PanelPurgePropertiesPanelPurgeProperties"
        Me.PanelPurgePropertiesPanelPurgeProperties.Size = New System.Drawing.Size(436, 361)
        Me.PanelPurgePropertiesPanelPurgeProperties.TabIndex = 12
        '
        'chkDesignNote
        '
        Me.chkDesignNote.AccessibleName = "chkDesignNote"
        Me.chkDesignNote.AutoSize = True
        Me.chkDesignNote.Checked = True
        Me.chkDesignNote.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkDesignNote.Location = New System.Drawing.Point(218, 224)
        Me.chkDesignNote.Name = "chkDesignNote"
        Me.chkDesignNote.Size = New System.Drawing.Size(90, 17)
        Me.chkDesignNote.TabIndex = 15
        Me.chkDesignNote.Text = "Design Notes"
        Me.chkDesignNote.UseVisualStyleBackColor = True
        '
        'ChkLinkCAD
        '
        Me.ChkLinkCAD.AccessibleName = "ChkLinkCAD"
        Me.ChkLinkCAD.AutoSize = True
        Me.ChkLinkCAD.Checked = True
        Me.ChkLinkCAD.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ChkLinkCAD.Location = New System.Drawing.Point(218, 264)
        Me.ChkLinkCAD.Name = "ChkLinkCAD"
        Me.ChkLinkCAD.Size = New System.Drawing.Size(69, 17)
        Me.ChkLinkCAD.TabIndex = 13
        Me.ChkLinkCAD.Text = "CAD files"
        Me.ChkLinkCAD.UseVisualStyleBackColor = True
        '
        'ChkLinkDocs
        '
        Me.ChkLinkDocs.AccessibleName = "ChkLinkDocs"
        Me.ChkLinkDocs.AutoSize = True
        Me.ChkLinkDocs.Checked = True
        Me.ChkLinkDocs.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ChkLinkDocs.Location = New System.Drawing.Point(218, 244)
        Me.ChkLinkDocs.Name = "ChkLinkDocs"
        Me.ChkLinkDocs.Size = New System.Drawing.Size(80, 17)
        Me.ChkLinkDocs.TabIndex = 14
        Me.ChkLinkDocs.Text = "Documents"
        Me.ChkLinkDocs.UseVisualStyleBackColor = True
        '
        'ButtBack
        '
        Me.ButtBack.AccessibleName = "ButtBack"
        Me.ButtBack.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtBack.Location = New System.Drawing.Point(184, 322)
        Me.ButtBack.Name = "ButtBack"
        Me.ButtBack.Size = New System.Drawing.Size(75, 25)
        Me.ButtBack.TabIndex = 11
        Me.ButtBack.Text = "Back"
        Me.ButtBack.UseVisualStyleBackColor = True
        '
        'ButtCancel
        '
        Me.ButtCancel.AccessibleName = "ButtCancel"
        Me.ButtCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ButtCancel.Location = New System.Drawing.Point(344, 322)
        Me.ButtCancel.Name = "ButtCancel"
        Me.ButtCancel.Size = New System.Drawing.Size(75, 25)
        Me.ButtCancel.TabIndex = 1
        Me.ButtCancel.Text = "Cancel"
        Me.ButtCancel.UseVisualStyleBackColor = True
        '
        'BtnMAll2
        '
        Me.BtnMAll2.AccessibleName = "BtnMAll2"
        Me.BtnMAll2.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.BtnMAll2.Location = New System.Drawing.Point(217, 195)
        Me.BtnMAll2.Name = "BtnMAll2"
        Me.BtnMAll2.Size = New System.Drawing.Size(90, 25)
        Me.BtnMAll2.TabIndex = 8
        Me.BtnMAll2.Tag = "1"
        Me.BtnMAll2.Text = "Select All"
        Me.BtnMAll2.UseVisualStyleBackColor = True
        '
        'BtnMAll1
        '
        Me.BtnMAll1.AccessibleName = "BtnMAll1"
        Me.BtnMAll1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.BtnMAll1.Location = New System.Drawing.Point(7, 285)
        Me.BtnMAll1.Name = "BtnMAll1"
        Me.BtnMAll1.Size = New System.Drawing.Size(90, 25)
        Me.BtnMAll1.TabIndex = 8
        Me.BtnMAll1.Tag = "1"
        Me.BtnMAll1.Text = "Select All"
        Me.BtnMAll1.UseVisualStyleBackColor = True
        '
        'ButtOK
        '
        Me.ButtOK.AccessibleName = "ButtOK"
        Me.ButtOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtOK.Location = New System.Drawing.Point(264, 322)
        Me.ButtOK.Name = "ButtOK"
        Me.ButtOK.Size = New System.Drawing.Size(75, 25)
        Me.ButtOK.TabIndex = 0
        Me.ButtOK.Text = "OK"
        Me.ButtOK.UseVisualStyleBackColor = True
        '
        'ChkBoxDesignData
        '
        Me.ChkBoxDesignData.AccessibleName = "ChkBoxDesignData"
        Me.ChkBoxDesignData.CheckOnClick = True
        Me.ChkBoxDesignData.FormattingEnabled = True
        Me.ChkBoxDesignData.HorizontalScrollbar = True
        Me.ChkBoxDesignData.Location = New System.Drawing.Point(218, 20)
        Me.ChkBoxDesignData.MaximumSize = New System.Drawing.Size(200, 199)
        Me.ChkBoxDesignData.MinimumSize = New System.Drawing.Size(200, 169)
        Me.ChkBoxDesignData.Name = "ChkBoxDesignData"
        Me.ChkBoxDesignData.Size = New System.Drawing.Size(200, 169)
        Me.ChkBoxDesignData.TabIndex = 10
        Me.ChkBoxDesignData.ThreeDCheckBoxes = True
        '
        'ChkBoxModelData
        '
        Me.ChkBoxModelData.AccessibleName = "ChkBoxModelData"
        Me.ChkBoxModelData.CheckOnClick = True
        Me.ChkBoxModelData.FormattingEnabled = True
        Me.ChkBoxModelData.HorizontalScrollbar = True
        Me.ChkBoxModelData.Location = New System.Drawing.Point(8, 20)
        Me.ChkBoxModelData.MinimumSize = New System.Drawing.Size(200, 259)
        Me.ChkBoxModelData.Name = "ChkBoxModelData"
        Me.ChkBoxModelData.Size = New System.Drawing.Size(200, 259)
        Me.ChkBoxModelData.TabIndex = 10
        Me.ChkBoxModelData.ThreeDCheckBoxes = True
        '
        'LblComp
        '
        Me.LblComp.AutoSize = True
        Me.LblComp.Location = New System.Drawing.Point(177, 6)
        Me.LblComp.Name = "LblComp"
        Me.LblComp.Size = New System.Drawing.Size(61, 13)
        Me.LblComp.TabIndex = 36
        Me.LblComp.Text = "Sub system"
        '
        'LblMdlData
        '
        Me.LblMdlData.AutoSize = True
        Me.LblMdlData.Location = New System.Drawing.Point(5, 5)
        Me.LblMdlData.Name = "LblMdlData"
        Me.LblMdlData.Size = New System.Drawing.Size(62, 13)
        Me.LblMdlData.TabIndex = 17
        Me.LblMdlData.Text = "Model Data"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(215, 5)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(108, 13)
        Me.Label3.TabIndex = 18
        Me.Label3.Text = "Design Requirements"
        '
        'frmPurgeProperties
        '
        Me.AcceptButton = Me.ButtSelectNext
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.ButtSelectCancel
        Me.ClientSize = New System.Drawing.Size(780, 457)
        Me.Controls.Add(Me.PanelPurgePropertiesPanelPurgeProperties)
        Me.Controls.Add(Me.PanelUpdate)
        Me.Controls.Add(Me.Panel3)
        Me.Controls.Add(Me.PanelSelection)
        Me.Controls.Add(Me.GroupLine3)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Location = New System.Drawing.Point(1, 58)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmPurgeProperties"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Purge Properties"
        Me.PanelSelection.ResumeLayout(False)
        Me.PanelSelection.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.Panel3.ResumeLayout(False)
        Me.Panel3.PerformLayout()
        Me.PanelUpdate.ResumeLayout(False)
        Me.PanelUpdate.PerformLayout()
        Me.PanelPurgePropertiesPanelPurgeProperties.ResumeLayout(False)
        Me.PanelPurgePropertiesPanelPurgeProperties.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents PanelSelection As System.Windows.Forms.Panel
    Friend WithEvents ButtSelectCancel As System.Windows.Forms.Button
    Friend WithEvents lblStatus As System.Windows.Forms.Label
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents RadActivePage As System.Windows.Forms.RadioButton
    Friend WithEvents RadSelect As System.Windows.Forms.RadioButton
    Friend WithEvents ButtSelectNext As System.Windows.Forms.Button
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents chkComponents As System.Windows.Forms.CheckBox
    Friend WithEvents chkSystemAccessories As System.Windows.Forms.CheckBox
    Friend WithEvents chkCompAccessories As System.Windows.Forms.CheckBox
    Friend WithEvents GroupLine1 As HyDrawControls.GroupLine
    Friend WithEvents GroupLine3 As HyDrawControls.GroupLine
    Friend WithEvents PanelUpdate As System.Windows.Forms.Panel
    Friend WithEvents buttCancelUpdate As System.Windows.Forms.Button
    Friend WithEvents ProgressBarUpdate As System.Windows.Forms.ProgressBar
    Friend WithEvents lblUpdate As System.Windows.Forms.Label
    Friend WithEvents butUpdateOK As System.Windows.Forms.Button
    Friend WithEvents PanelPurgePropertiesPanelPurgeProperties As System.Windows.Forms.Panel
    Friend WithEvents ButtBack As System.Windows.Forms.Button
    Friend WithEvents ButtCancel As System.Windows.Forms.Button
    Friend WithEvents BtnMAll1 As System.Windows.Forms.Button
    Friend WithEvents ButtOK As System.Windows.Forms.Button
    Friend WithEvents ChkBoxModelData As System.Windows.Forms.CheckedListBox
    Friend WithEvents chkDesignNote As System.Windows.Forms.CheckBox
    Friend WithEvents ChkLinkCAD As System.Windows.Forms.CheckBox
    Friend WithEvents ChkLinkDocs As System.Windows.Forms.CheckBox
    Friend WithEvents ChkBoxDesignData As System.Windows.Forms.CheckedListBox
    Friend WithEvents BtnMAll2 As System.Windows.Forms.Button
    Friend WithEvents chkSubSystems As System.Windows.Forms.CheckBox
    Friend WithEvents LblComp As Label
    Friend WithEvents Label3 As Label
    Friend WithEvents LblMdlData As Label
End Class

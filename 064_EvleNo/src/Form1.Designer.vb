<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class Form1
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If components IsNot Nothing Then
                components.Dispose()
            End If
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form1))
        Me.Label2 = New System.Windows.Forms.Label()
        Me.lblDesktopAppInstall = New System.Windows.Forms.Label()
        Me.lblLibrary = New System.Windows.Forms.Label()
        Me.LinklblReadMe = New System.Windows.Forms.LinkLabel()
        Me.LinklblLIbraryUserManual = New System.Windows.Forms.LinkLabel()
        Me.LinklblDocumentation = New System.Windows.Forms.LinkLabel()
        Me.LblExit = New System.Windows.Forms.Label()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.LinklblWhatsNew = New System.Windows.Forms.LinkLabel()
        Me.lblMDToolsInstall = New System.Windows.Forms.Label()
        Me.LinklblVESTDesktopHelp = New System.Windows.Forms.LinkLabel()
        Me.LblBackMDToolslnstall = New System.Windows.Forms.Label()
        Me.LblBackDalriRioInstall = New System.Windows.Forms.Label()
        Me.lblLibraryInstall = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.Color.FromArgb(CType(CType(45, Byte), Integer), CType(CType(45, Byte), Integer), CType(CType(45, Byte), Integer))
        Me.Label2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Label2.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.ForeColor = System.Drawing.SystemColors.Window
        Me.Label2.Location = New System.Drawing.Point(776, 606)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(76, 31)
        Me.Label2.TabIndex = 70
        Me.Label2.Text = "Exit"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblDesktopAppInstall
        '
        Me.lblDesktopAppInstall.BackColor = System.Drawing.Color.Transparent
        Me.lblDesktopAppInstall.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lblDesktopAppInstall.Font = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDesktopAppInstall.ForeColor = System.Drawing.SystemColors.ControlLightLight
        Me.lblDesktopAppInstall.Location = New System.Drawing.Point(214, 541)
        Me.lblDesktopAppInstall.Name = "lblDesktopAppInstall"
        Me.lblDesktopAppInstall.Padding = New System.Windows.Forms.Padding(3, 0, 3, 0)
        Me.lblDesktopAppInstall.Size = New System.Drawing.Size(214, 23)
        Me.lblDesktopAppInstall.TabIndex = 72
        Me.lblDesktopAppInstall.Text = "Install VEST Desktop App"
        Me.lblDesktopAppInstall.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblLibrary
        '
        Me.lblLibrary.BackColor = System.Drawing.Color.Transparent
        Me.lblLibrary.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lblLibrary.Font = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblLibrary.ForeColor = System.Drawing.SystemColors.ControlLightLight
        Me.lblLibrary.Location = New System.Drawing.Point(432, 540)
        Me.lblLibrary.Name = "lblLibrary"
        Me.lblLibrary.Size = New System.Drawing.Size(215, 23)
        Me.lblLibrary.TabIndex = 56
        Me.lblLibrary.Text = "Install Library Manager"
        Me.lblLibrary.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'LinklblReadMe
        '
        Me.LinklblReadMe.ActiveLinkColor = System.Drawing.Color.FromArgb(CType(CType(205, Byte), Integer), CType(CType(205, Byte), Integer), CType(CType(205, Byte), Integer))
        Me.LinklblReadMe.BackColor = System.Drawing.Color.Transparent
        Me.LinklblReadMe.Cursor = System.Windows.Forms.Cursors.Hand
        Me.LinklblReadMe.DisabledLinkColor = System.Drawing.Color.FromArgb(CType(CType(205, Byte), Integer), CType(CType(205, Byte), Integer), CType(CType(205, Byte), Integer))
        Me.LinklblReadMe.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LinklblReadMe.ForeColor = System.Drawing.Color.White
        Me.LinklblReadMe.LinkBehavior = System.Windows.Forms.LinkBehavior.NeverUnderline
        Me.LinklblReadMe.LinkColor = System.Drawing.SystemColors.ControlLightLight
        Me.LinklblReadMe.Location = New System.Drawing.Point(4, 489)
        Me.LinklblReadMe.Name = "LinklblReadMe"
        Me.LinklblReadMe.Size = New System.Drawing.Size(209, 18)
        Me.LinklblReadMe.TabIndex = 58
        Me.LinklblReadMe.TabStop = True
        Me.LinklblReadMe.Text = "ReadMe"
        Me.LinklblReadMe.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.LinklblReadMe.VisitedLinkColor = System.Drawing.Color.FromArgb(CType(CType(205, Byte), Integer), CType(CType(205, Byte), Integer), CType(CType(205, Byte), Integer))
        '
        'LinklblLIbraryUserManual
        '
        Me.LinklblLIbraryUserManual.ActiveLinkColor = System.Drawing.Color.FromArgb(CType(CType(205, Byte), Integer), CType(CType(205, Byte), Integer), CType(CType(205, Byte), Integer))
        Me.LinklblLIbraryUserManual.BackColor = System.Drawing.Color.Transparent
        Me.LinklblLIbraryUserManual.Cursor = System.Windows.Forms.Cursors.Hand
        Me.LinklblLIbraryUserManual.DisabledLinkColor = System.Drawing.Color.FromArgb(CType(CType(205, Byte), Integer), CType(CType(205, Byte), Integer), CType(CType(205, Byte), Integer))
        Me.LinklblLIbraryUserManual.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LinklblLIbraryUserManual.ForeColor = System.Drawing.Color.White
        Me.LinklblLIbraryUserManual.LinkBehavior = System.Windows.Forms.LinkBehavior.NeverUnderline
        Me.LinklblLIbraryUserManual.LinkColor = System.Drawing.SystemColors.ControlLightLight
        Me.LinklblLIbraryUserManual.Location = New System.Drawing.Point(4, 552)
        Me.LinklblLIbraryUserManual.Name = "LinklblLIbraryUserManual"
        Me.LinklblLIbraryUserManual.Size = New System.Drawing.Size(210, 18)
        Me.LinklblLIbraryUserManual.TabIndex = 59
        Me.LinklblLIbraryUserManual.TabStop = True
        Me.LinklblLIbraryUserManual.Text = "Library Manager Help"
        Me.LinklblLIbraryUserManual.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.LinklblLIbraryUserManual.VisitedLinkColor = System.Drawing.Color.FromArgb(CType(CType(205, Byte), Integer), CType(CType(205, Byte), Integer), CType(CType(205, Byte), Integer))
        '
        'LinklblDocumentation
        '
        Me.LinklblDocumentation.ActiveLinkColor = System.Drawing.Color.FromArgb(CType(CType(205, Byte), Integer), CType(CType(205, Byte), Integer), CType(CType(205, Byte), Integer))
        Me.LinklblDocumentation.BackColor = System.Drawing.Color.Transparent
        Me.LinklblDocumentation.Cursor = System.Windows.Forms.Cursors.Hand
        Me.LinklblDocumentation.DisabledLinkColor = System.Drawing.Color.FromArgb(CType(CType(205, Byte), Integer), CType(CType(205, Byte), Integer), CType(CType(205, Byte), Integer))
        Me.LinklblDocumentation.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LinklblDocumentation.ForeColor = System.Drawing.Color.White
        Me.LinklblDocumentation.LinkBehavior = System.Windows.Forms.LinkBehavior.NeverUnderline
        Me.LinklblDocumentation.LinkColor = System.Drawing.SystemColors.ControlLightLight
        Me.LinklblDocumentation.Location = New System.Drawing.Point(4, 531)
        Me.LinklblDocumentation.Name = "LinklblDocumentation"
        Me.LinklblDocumentation.Size = New System.Drawing.Size(209, 18)
        Me.LinklblDocumentation.TabIndex = 60
        Me.LinklblDocumentation.TabStop = True
        Me.LinklblDocumentation.Text = "MDTools Help"
        Me.LinklblDocumentation.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.LinklblDocumentation.VisitedLinkColor = System.Drawing.Color.FromArgb(CType(CType(205, Byte), Integer), CType(CType(205, Byte), Integer), CType(CType(205, Byte), Integer))
        '
        'LblExit
        '
        Me.LblExit.BackColor = System.Drawing.Color.FromArgb(CType(CType(75, Byte), Integer), CType(CType(75, Byte), Integer), CType(CType(75, Byte), Integer))
        Me.LblExit.Cursor = System.Windows.Forms.Cursors.Hand
        Me.LblExit.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.LblExit.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblExit.ForeColor = System.Drawing.SystemColors.Window
        Me.LblExit.Location = New System.Drawing.Point(777, 606)
        Me.LblExit.Name = "LblExit"
        Me.LblExit.Size = New System.Drawing.Size(74, 26)
        Me.LblExit.TabIndex = 69
        Me.LblExit.Text = "Exit"
        Me.LblExit.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Button1
        '
        Me.Button1.BackColor = System.Drawing.Color.FromArgb(CType(CType(75, Byte), Integer), CType(CType(75, Byte), Integer), CType(CType(75, Byte), Integer))
        Me.Button1.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button1.FlatAppearance.BorderColor = System.Drawing.Color.Black
        Me.Button1.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button1.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button1.ForeColor = System.Drawing.SystemColors.Window
        Me.Button1.Location = New System.Drawing.Point(776, 605)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(76, 29)
        Me.Button1.TabIndex = 68
        Me.Button1.Text = "Exit"
        Me.Button1.UseVisualStyleBackColor = False
        '
        'LinklblWhatsNew
        '
        Me.LinklblWhatsNew.ActiveLinkColor = System.Drawing.Color.FromArgb(CType(CType(205, Byte), Integer), CType(CType(205, Byte), Integer), CType(CType(205, Byte), Integer))
        Me.LinklblWhatsNew.BackColor = System.Drawing.Color.Transparent
        Me.LinklblWhatsNew.Cursor = System.Windows.Forms.Cursors.Hand
        Me.LinklblWhatsNew.DisabledLinkColor = System.Drawing.Color.FromArgb(CType(CType(205, Byte), Integer), CType(CType(205, Byte), Integer), CType(CType(205, Byte), Integer))
        Me.LinklblWhatsNew.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LinklblWhatsNew.ForeColor = System.Drawing.Color.White
        Me.LinklblWhatsNew.LinkBehavior = System.Windows.Forms.LinkBehavior.NeverUnderline
        Me.LinklblWhatsNew.LinkColor = System.Drawing.SystemColors.ControlLightLight
        Me.LinklblWhatsNew.Location = New System.Drawing.Point(4, 509)
        Me.LinklblWhatsNew.Name = "LinklblWhatsNew"
        Me.LinklblWhatsNew.Size = New System.Drawing.Size(209, 18)
        Me.LinklblWhatsNew.TabIndex = 71
        Me.LinklblWhatsNew.TabStop = True
        Me.LinklblWhatsNew.Text = "What's New"
        Me.LinklblWhatsNew.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.LinklblWhatsNew.VisitedLinkColor = System.Drawing.Color.FromArgb(CType(CType(205, Byte), Integer), CType(CType(205, Byte), Integer), CType(CType(205, Byte), Integer))
        '
        'lblMDToolsInstall
        '
        Me.lblMDToolsInstall.BackColor = System.Drawing.Color.Transparent
        Me.lblMDToolsInstall.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lblMDToolsInstall.Font = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMDToolsInstall.ForeColor = System.Drawing.SystemColors.ControlLightLight
        Me.lblMDToolsInstall.Location = New System.Drawing.Point(652, 541)
        Me.lblMDToolsInstall.Name = "lblMDToolsInstall"
        Me.lblMDToolsInstall.Size = New System.Drawing.Size(209, 23)
        Me.lblMDToolsInstall.TabIndex = 55
        Me.lblMDToolsInstall.Text = "Install MDTools 985"
        Me.lblMDToolsInstall.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'LinklblVESTDesktopHelp
        '
        Me.LinklblVESTDesktopHelp.ActiveLinkColor = System.Drawing.Color.FromArgb(CType(CType(205, Byte), Integer), CType(CType(205, Byte), Integer), CType(CType(205, Byte), Integer))
        Me.LinklblVESTDesktopHelp.BackColor = System.Drawing.Color.Transparent
        Me.LinklblVESTDesktopHelp.Cursor = System.Windows.Forms.Cursors.Hand
        Me.LinklblVESTDesktopHelp.DisabledLinkColor = System.Drawing.Color.FromArgb(CType(CType(205, Byte), Integer), CType(CType(205, Byte), Integer), CType(CType(205, Byte), Integer))
        Me.LinklblVESTDesktopHelp.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LinklblVESTDesktopHelp.ForeColor = System.Drawing.Color.White
        Me.LinklblVESTDesktopHelp.LinkBehavior = System.Windows.Forms.LinkBehavior.NeverUnderline
        Me.LinklblVESTDesktopHelp.LinkColor = System.Drawing.SystemColors.ControlLightLight
        Me.LinklblVESTDesktopHelp.Location = New System.Drawing.Point(4, 576)
        Me.LinklblVESTDesktopHelp.Name = "LinklblVESTDesktopHelp"
        Me.LinklblVESTDesktopHelp.Size = New System.Drawing.Size(210, 18)
        Me.LinklblVESTDesktopHelp.TabIndex = 73
        Me.LinklblVESTDesktopHelp.TabStop = True
        Me.LinklblVESTDesktopHelp.Text = "VEST Desktop App Help"
        Me.LinklblVESTDesktopHelp.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.LinklblVESTDesktopHelp.VisitedLinkColor = System.Drawing.Color.FromArgb(CType(CType(205, Byte), Integer), CType(CType(205, Byte), Integer), CType(CType(205, Byte), Integer))
        '
        'LblBackMDToolslnstall
        '
        Me.LblBackMDToolslnstall.BackColor = System.Drawing.Color.Transparent
        Me.LblBackMDToolslnstall.Cursor = System.Windows.Forms.Cursors.Hand
        Me.LblBackMDToolslnstall.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblBackMDToolslnstall.ForeColor = System.Drawing.SystemColors.Window
        Me.LblBackMDToolslnstall.Location = New System.Drawing.Point(649, 486)
        Me.LblBackMDToolslnstall.Name = "LblBackMDToolslnstall"
        Me.LblBackMDToolslnstall.Size = New System.Drawing.Size(215, 112)
        Me.LblBackMDToolslnstall.TabIndex = 63
        Me.LblBackMDToolslnstall.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'LblBackDalriRioInstall
        '
        Me.LblBackDalriRioInstall.BackColor = System.Drawing.Color.Transparent
        Me.LblBackDalriRioInstall.Cursor = System.Windows.Forms.Cursors.Hand
        Me.LblBackDalriRioInstall.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblBackDalriRioInstall.ForeColor = System.Drawing.SystemColors.Window
        Me.LblBackDalriRioInstall.Location = New System.Drawing.Point(216, 486)
        Me.LblBackDalriRioInstall.Name = "LblBackDalriRioInstall"
        Me.LblBackDalriRioInstall.Size = New System.Drawing.Size(215, 112)
        Me.LblBackDalriRioInstall.TabIndex = 64
        Me.LblBackDalriRioInstall.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblLibraryInstall
        '
        Me.lblLibraryInstall.BackColor = System.Drawing.Color.Transparent
        Me.lblLibraryInstall.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lblLibraryInstall.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblLibraryInstall.ForeColor = System.Drawing.SystemColors.Window
        Me.lblLibraryInstall.Location = New System.Drawing.Point(432, 486)
        Me.lblLibraryInstall.Name = "lblLibraryInstall"
        Me.lblLibraryInstall.Size = New System.Drawing.Size(216, 112)
        Me.lblLibraryInstall.TabIndex = 64
        Me.lblLibraryInstall.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.BackColor = System.Drawing.SystemColors.Window
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.ClientSize = New System.Drawing.Size(865, 642)
        Me.Controls.Add(Me.lblLibrary)
        Me.Controls.Add(Me.lblMDToolsInstall)
        Me.Controls.Add(Me.LinklblReadMe)
        Me.Controls.Add(Me.LinklblWhatsNew)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.LblExit)
        Me.Controls.Add(Me.LblBackMDToolslnstall)
        Me.Controls.Add(Me.LinklblDocumentation)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.LinklblVESTDesktopHelp)
        Me.Controls.Add(Me.lblDesktopAppInstall)
        Me.Controls.Add(Me.LinklblLIbraryUserManual)
        Me.Controls.Add(Me.LblBackDalriRioInstall)
        Me.Controls.Add(Me.lblLibraryInstall)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.DoubleBuffered = True
        Me.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Location = New System.Drawing.Point(3, 22)
        Me.MaximizeBox = False
        Me.Name = "Form1"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "MDTools 985"
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents lblDesktopAppInstall As System.Windows.Forms.Label
    Friend WithEvents lblLibrary As Label
    Friend WithEvents LinklblReadMe As LinkLabel
    Friend WithEvents LinklblLIbraryUserManual As LinkLabel
    Friend WithEvents LinklblDocumentation As LinkLabel
    Friend WithEvents LblExit As Label
    Friend WithEvents Button1 As Button
    Friend WithEvents LinklblWhatsNew As LinkLabel
    Friend WithEvents LinklblVESTDesktopHelp As LinkLabel
    Friend WithEvents LblBackMDToolslnstall As Label
    Friend WithEvents lblLibraryInstall As Label
    Friend WithEvents LblBackDalriRioInstall As Label
    Friend WithEvents lblMDToolsInstall As Label
End Class

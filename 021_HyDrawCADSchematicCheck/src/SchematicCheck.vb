' Declares the controls and fields of the Schematic Check dialog, a Windows form shown inside
' AutoCAD. InitializeComponent builds three docked panels: the top one holds the four Include
' check boxes, the middle one holds four report sections, and the bottom one holds the zoom
' option, a status label and the buttons. The fields below it keep the active document, the error
' texts, several AutoCAD id and block collections, and a resource manager that is shared by every
' instance.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.Windows
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.GraphicsInterface
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class SchematicCheck
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally block makes sure the base form's Dispose runs even if disposing the
        ' component container throws.
        Try
            ' When disposing is False the call comes from the finalizer, so the managed component
            ' container is left alone and only the base cleanup runs.
            If disposing AndAlso components IsNot Nothing Then
                ' The container is never created in InitializeComponent, so components may still
                ' be Nothing here, and the null check is what keeps this call from failing.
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
        Me.PanelBottom = New System.Windows.Forms.Panel()
        Me.Btn_ClearDots = New System.Windows.Forms.Button()
        Me.LabelStatus1 = New System.Windows.Forms.Label()
        Me.CommandCancel = New System.Windows.Forms.Button()
        Me.BtnRun = New System.Windows.Forms.Button()
        Me.chkZoom = New System.Windows.Forms.CheckBox()
        Me.PanelUp = New System.Windows.Forms.Panel()
        Me.ChkEnvelope = New System.Windows.Forms.CheckBox()
        Me.ChkConnections = New System.Windows.Forms.CheckBox()
        Me.ChkPorts = New System.Windows.Forms.CheckBox()
        Me.ChkComponents = New System.Windows.Forms.CheckBox()
        Me.GroupLine14 = New HyDrawControls.GroupLine()
        Me.PanelFILL = New System.Windows.Forms.Panel()
        Me.EnvelopesUC = New HyDrawCAD_SchematicCheck.ShowComponentReportUserControl()
        Me.PortsUC = New HyDrawCAD_SchematicCheck.ShowComponentReportUserControl()
        Me.ConUC = New HyDrawCAD_SchematicCheck.ShowComponentReportUserControl()
        Me.ComponentsUC = New HyDrawCAD_SchematicCheck.ShowComponentReportUserControl()
        Me.BackgroundWorker1 = New System.ComponentModel.BackgroundWorker()
        Me.PanelBottom.SuspendLayout()
        Me.PanelUp.SuspendLayout()
        Me.PanelFILL.SuspendLayout()
        Me.SuspendLayout()
        '
        'PanelBottom
        '
        Me.PanelBottom.Controls.Add(Me.Btn_ClearDots)
        Me.PanelBottom.Controls.Add(Me.LabelStatus1)
        Me.PanelBottom.Controls.Add(Me.CommandCancel)
        Me.PanelBottom.Controls.Add(Me.BtnRun)
        Me.PanelBottom.Controls.Add(Me.chkZoom)
        Me.PanelBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PanelBottom.Location = New System.Drawing.Point(0, 481)
        Me.PanelBottom.Name = "PanelBottom"
        Me.PanelBottom.Size = New System.Drawing.Size(624, 40)
        Me.PanelBottom.TabIndex = 11
        '
        'Btn_ClearDots
        '
        Me.Btn_ClearDots.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Btn_ClearDots.Enabled = False
        Me.Btn_ClearDots.Location = New System.Drawing.Point(384, 6)
        Me.Btn_ClearDots.Name = "Btn_ClearDots"
        Me.Btn_ClearDots.Size = New System.Drawing.Size(75, 25)
        Me.Btn_ClearDots.TabIndex = 18
        Me.Btn_ClearDots.Text = "Clear Flags"
        Me.Btn_ClearDots.UseVisualStyleBackColor = True
        '
        'LabelStatus1
        '
        Me.LabelStatus1.AccessibleName = "LabelStatus1"
        Me.LabelStatus1.AutoSize = True
        Me.LabelStatus1.Location = New System.Drawing.Point(0, 22)
        Me.LabelStatus1.Name = "LabelStatus1"
        Me.LabelStatus1.Size = New System.Drawing.Size(0, 13)
        Me.LabelStatus1.TabIndex = 17
        '
        'CommandCancel
        '
        Me.CommandCancel.AccessibleName = "CommandCancel"
        Me.CommandCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CommandCancel.BackColor = System.Drawing.SystemColors.Control
        Me.CommandCancel.Cursor = System.Windows.Forms.Cursors.Default
        Me.CommandCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CommandCancel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CommandCancel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CommandCancel.Location = New System.Drawing.Point(545, 6)
        Me.CommandCancel.Name = "CommandCancel"
        Me.CommandCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CommandCancel.Size = New System.Drawing.Size(70, 25)
        Me.CommandCancel.TabIndex = 9
        Me.CommandCancel.Text = "Cancel"
        Me.CommandCancel.UseVisualStyleBackColor = True
        '
        'BtnRun
        '
        Me.BtnRun.AccessibleName = "BtnRun"
        Me.BtnRun.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BtnRun.Location = New System.Drawing.Point(465, 6)
        Me.BtnRun.Name = "BtnRun"
        Me.BtnRun.Size = New System.Drawing.Size(75, 25)
        Me.BtnRun.TabIndex = 8
        Me.BtnRun.Text = "Check"
        Me.BtnRun.UseVisualStyleBackColor = True
        '
        'chkZoom
        '
        Me.chkZoom.AccessibleName = "chkZoom"
        Me.chkZoom.AutoSize = True
        Me.chkZoom.Location = New System.Drawing.Point(10, 7)
        Me.chkZoom.Name = "chkZoom"
        Me.chkZoom.Size = New System.Drawing.Size(113, 17)
        Me.chkZoom.TabIndex = 7
        Me.chkZoom.Text = "Zoom on selection"
        Me.chkZoom.UseVisualStyleBackColor = True
        '
        'PanelUp
        '
        Me.PanelUp.AccessibleName = "PanelUp"
        Me.PanelUp.Controls.Add(Me.ChkEnvelope)
        Me.PanelUp.Controls.Add(Me.ChkConnections)
        Me.PanelUp.Controls.Add(Me.ChkPorts)
        Me.PanelUp.Controls.Add(Me.ChkComponents)
        Me.PanelUp.Controls.Add(Me.GroupLine14)
        Me.PanelUp.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelUp.Location = New System.Drawing.Point(0, 0)
        Me.PanelUp.Name = "PanelUp"
        Me.PanelUp.Size = New System.Drawing.Size(624, 50)
        Me.PanelUp.TabIndex = 0
        '
        'ChkEnvelope
        '
        Me.ChkEnvelope.AccessibleName = "ChkEnvelope"
        Me.ChkEnvelope.AutoSize = True
        Me.ChkEnvelope.Location = New System.Drawing.Point(431, 26)
        Me.ChkEnvelope.Name = "ChkEnvelope"
        Me.ChkEnvelope.Size = New System.Drawing.Size(76, 17)
        Me.ChkEnvelope.TabIndex = 4
        Me.ChkEnvelope.Text = "Envelopes"
        Me.ChkEnvelope.UseVisualStyleBackColor = True
        '
        'ChkConnections
        '
        Me.ChkConnections.AccessibleName = "ChkConnections"
        Me.ChkConnections.AutoSize = True
        Me.ChkConnections.Location = New System.Drawing.Point(280, 26)
        Me.ChkConnections.Name = "ChkConnections"
        Me.ChkConnections.Size = New System.Drawing.Size(85, 17)
        Me.ChkConnections.TabIndex = 3
        Me.ChkConnections.Text = "Connections"
        Me.ChkConnections.UseVisualStyleBackColor = True
        '
        'ChkPorts
        '
        Me.ChkPorts.AccessibleName = "ChkPorts"
        Me.ChkPorts.AutoSize = True
        Me.ChkPorts.Location = New System.Drawing.Point(164, 26)
        Me.ChkPorts.Name = "ChkPorts"
        Me.ChkPorts.Size = New System.Drawing.Size(50, 17)
        Me.ChkPorts.TabIndex = 2
        Me.ChkPorts.Text = "Ports"
        Me.ChkPorts.UseVisualStyleBackColor = True
        '
        'ChkComponents
        '
        Me.ChkComponents.AccessibleName = "ChkComponents"
        Me.ChkComponents.AutoSize = True
        Me.ChkComponents.Location = New System.Drawing.Point(10, 26)
        Me.ChkComponents.Name = "ChkComponents"
        Me.ChkComponents.Size = New System.Drawing.Size(85, 17)
        Me.ChkComponents.TabIndex = 1
        Me.ChkComponents.Text = "Components"
        Me.ChkComponents.UseVisualStyleBackColor = True
        '
        'GroupLine14
        '
        Me.GroupLine14.AccessibleName = "GroupLine14"
        Me.GroupLine14.Caption = "Includes"
        Me.GroupLine14.LineColor = System.Drawing.Color.DarkGray
        Me.GroupLine14.Location = New System.Drawing.Point(7, 5)
        Me.GroupLine14.Margin = New System.Windows.Forms.Padding(0)
        Me.GroupLine14.Name = "GroupLine14"
        Me.GroupLine14.Size = New System.Drawing.Size(607, 19)
        Me.GroupLine14.TabIndex = 0
        Me.GroupLine14.TabStop = False
        Me.GroupLine14.TextColor = System.Drawing.SystemColors.ActiveCaptionText
        '
        'PanelFILL
        '
        Me.PanelFILL.AccessibleName = "PanelFILL"
        Me.PanelFILL.AutoScroll = True
        Me.PanelFILL.Controls.Add(Me.EnvelopesUC)
        Me.PanelFILL.Controls.Add(Me.PortsUC)
        Me.PanelFILL.Controls.Add(Me.ConUC)
        Me.PanelFILL.Controls.Add(Me.ComponentsUC)
        Me.PanelFILL.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelFILL.Location = New System.Drawing.Point(0, 50)
        Me.PanelFILL.Name = "PanelFILL"
        Me.PanelFILL.Size = New System.Drawing.Size(624, 431)
        Me.PanelFILL.TabIndex = 7
        '
        'EnvelopesUC
        '
        Me.EnvelopesUC.AccessibleName = "EnvelopesUC"
        Me.EnvelopesUC.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.EnvelopesUC.BackColor = System.Drawing.Color.White
        Me.EnvelopesUC.ColumnHeaderVisible = True
        Me.EnvelopesUC.ControlHeaderText = "Envelopes"
        Me.EnvelopesUC.Dock = System.Windows.Forms.DockStyle.Top
        Me.EnvelopesUC.IsSubSection = False
        Me.EnvelopesUC.IssuesFound = False
        Me.EnvelopesUC.Location = New System.Drawing.Point(0, 315)
        Me.EnvelopesUC.Name = "EnvelopesUC"
        Me.EnvelopesUC.NoOfPort = 0
        Me.EnvelopesUC.Size = New System.Drawing.Size(624, 97)
        Me.EnvelopesUC.TabIndex = 7
        Me.EnvelopesUC.Zoom = False
        '
        'PortsUC
        '
        Me.PortsUC.AccessibleName = "PortsUC"
        Me.PortsUC.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.PortsUC.BackColor = System.Drawing.Color.White
        Me.PortsUC.ColumnHeaderVisible = True
        Me.PortsUC.ControlHeaderText = "Ports"
        Me.PortsUC.Dock = System.Windows.Forms.DockStyle.Top
        Me.PortsUC.IsSubSection = False
        Me.PortsUC.IssuesFound = False
        Me.PortsUC.Location = New System.Drawing.Point(0, 210)
        Me.PortsUC.Name = "PortsUC"
        Me.PortsUC.NoOfPort = 0
        Me.PortsUC.Size = New System.Drawing.Size(624, 105)
        Me.PortsUC.TabIndex = 6
        Me.PortsUC.Zoom = False
        '
        'ConUC
        '
        Me.ConUC.AccessibleName = "ConUC"
        Me.ConUC.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.ConUC.BackColor = System.Drawing.Color.White
        Me.ConUC.ColumnHeaderVisible = True
        Me.ConUC.ControlHeaderText = "Connections"
        Me.ConUC.Dock = System.Windows.Forms.DockStyle.Top
        Me.ConUC.IsSubSection = False
        Me.ConUC.IssuesFound = False
        Me.ConUC.Location = New System.Drawing.Point(0, 105)
        Me.ConUC.Name = "ConUC"
        Me.ConUC.NoOfPort = 0
        Me.ConUC.Size = New System.Drawing.Size(624, 105)
        Me.ConUC.TabIndex = 5
        Me.ConUC.Zoom = False
        '
        'ComponentsUC
        '
        Me.ComponentsUC.AccessibleName = "ComponentsUC"
        Me.ComponentsUC.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.ComponentsUC.BackColor = System.Drawing.SystemColors.Control
        Me.ComponentsUC.ColumnHeaderVisible = True
        Me.ComponentsUC.ControlHeaderText = "Components"
        Me.ComponentsUC.Dock = System.Windows.Forms.DockStyle.Top
        Me.ComponentsUC.IsSubSection = False
        Me.ComponentsUC.IssuesFound = False
        Me.ComponentsUC.Location = New System.Drawing.Point(0, 0)
        Me.ComponentsUC.Name = "ComponentsUC"
        Me.ComponentsUC.NoOfPort = 0
        Me.ComponentsUC.Size = New System.Drawing.Size(624, 105)
        Me.ComponentsUC.TabIndex = 4
        Me.ComponentsUC.Zoom = False
        '
        'BackgroundWorker1
        '
        Me.BackgroundWorker1.WorkerSupportsCancellation = True
        '
        'SchematicCheck
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoSize = True
        Me.ClientSize = New System.Drawing.Size(624, 521)
        Me.Controls.Add(Me.PanelFILL)
        Me.Controls.Add(Me.PanelUp)
        Me.Controls.Add(Me.PanelBottom)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(640, 560)
        Me.Name = "SchematicCheck"
        Me.ShowIcon = False
        Me.Text = "Schematic Check"
        Me.PanelBottom.ResumeLayout(False)
        Me.PanelBottom.PerformLayout()
        Me.PanelUp.ResumeLayout(False)
        Me.PanelUp.PerformLayout()
        Me.PanelFILL.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    ''' <summary>
    ''' PanelFILL is added to the form before PanelUp and PanelBottom, so it is docked last and its
    ''' Fill takes only the space between the top and bottom panels; changing that Add order breaks
    ''' the layout.
    ''' </summary>
    Friend WithEvents PanelBottom As System.Windows.Forms.Panel
    ''' <summary>
    ''' AutoSize is on and the label's initial size is 0 by 13, so it takes no visible space until
    ''' it is given text.
    ''' </summary>
    Friend WithEvents LabelStatus1 As System.Windows.Forms.Label
    ''' <summary>
    ''' The designer sets DialogResult to Cancel on this button, so clicking it closes a modal form
    ''' with a Cancel result without any handler.
    ''' </summary>
    Public WithEvents CommandCancel As System.Windows.Forms.Button
    Friend WithEvents PanelUp As System.Windows.Forms.Panel
    ''' <summary>
    ''' No DialogResult is set on this button, so unlike Cancel it does not close the form when
    ''' clicked.
    ''' </summary>
    Friend WithEvents BtnRun As System.Windows.Forms.Button
    Friend WithEvents PanelFILL As System.Windows.Forms.Panel
    ''' <summary>
    ''' Within PanelFILL the Top-docked sections stack in reverse order of their Controls.Add calls:
    ''' Components, then Connections, Ports and Envelopes. PanelFILL scrolls when they grow past its
    ''' height.
    ''' </summary>
    Friend WithEvents PortsUC As HyDrawCAD_SchematicCheck.ShowComponentReportUserControl
    Friend WithEvents ConUC As HyDrawCAD_SchematicCheck.ShowComponentReportUserControl
    ''' <summary>
    ''' This section gets SystemColors.Control as its background, while the other three sections are
    ''' set to White.
    ''' </summary>
    Friend WithEvents ComponentsUC As HyDrawCAD_SchematicCheck.ShowComponentReportUserControl
    Friend WithEvents chkZoom As System.Windows.Forms.CheckBox
    Friend WithEvents ChkConnections As System.Windows.Forms.CheckBox
    Friend WithEvents ChkPorts As System.Windows.Forms.CheckBox
    ''' <summary>
    ''' Checked is never set on the four Include boxes, so each one starts cleared.
    ''' </summary>
    Friend WithEvents ChkComponents As System.Windows.Forms.CheckBox
    ''' <summary>
    ''' Draws the "Includes" caption line in DarkGray above the check boxes, and TabStop False keeps
    ''' keyboard focus off it.
    ''' </summary>
    Friend WithEvents GroupLine14 As HyDrawControls.GroupLine
    Friend WithEvents ChkEnvelope As System.Windows.Forms.CheckBox
    Friend WithEvents EnvelopesUC As HyDrawCAD_SchematicCheck.ShowComponentReportUserControl
    ''' <summary>
    ''' The designer creates this button disabled, so it stays unusable until code enables it.
    ''' </summary>
    Friend WithEvents Btn_ClearDots As System.Windows.Forms.Button
    ''' <summary>
    ''' WorkerSupportsCancellation is set True in InitializeComponent; without it, CancelAsync on
    ''' this worker throws InvalidOperationException.
    ''' </summary>
    Friend WithEvents BackgroundWorker1 As System.ComponentModel.BackgroundWorker

    Private oDoc As Document
    ''' <summary>
    ''' Dictionary keys are compared case-sensitively by default, and calling Add with an existing
    ''' key throws ArgumentException.
    ''' </summary>
    Private ErrorDict As Dictionary(Of String, String) 'To store the Error Message and Error DB name
    ''' <summary>
    ''' A Public Const is compiled into every caller that references it, so changing the value needs
    ''' those callers rebuilt.
    ''' </summary>
    Public Const ConXdataAppName As String = "VESTHyDraw"
    Public Const SymbolPortBlockName As String = "PORT"
    Private Shared oResManager As VestLocalization.ResManager
    Private oSymbolproperty As ObvaRia.SymbolProperty

    ''' <summary>
    ''' oResManager is Shared, so the manager passed here applies to every instance of the form
    ''' until it is replaced.
    ''' </summary>
    Public Shared Sub FillResourceManger(ResManager As VestLocalization.ResManager)
        oResManager = ResManager
    End Sub

    Private WithEvents mvarComponent As Object
    ''' <summary>
    ''' ObjectIds are tied to their database and have meaning only while that drawing is open.
    ''' </summary>
    Private objCollection As ObjectIdCollection
    ''' <summary>
    ''' These Visual Basic Collection fields index from 1, and their string keys match without
    ''' regard to case.
    ''' </summary>
    Private BlkRefCollection As Collection
    Public oView As ViewTableRecord
    ''' <summary>
    ''' Being Shared, this one reference is common to every SchematicCheck instance.
    ''' </summary>
    Private Shared myInstance As SchematicCheck
    Private oConnections As HyDrawCAD_Connections.Connections

    'To store port errors
    'To store component errors
    'To store Envelope errors
    Private TerminatorsID As ObjectIdCollection
    ''' <summary>
    ''' This field is also a Visual Basic Collection, so its indexes start at 1 and its string keys
    ''' ignore case.
    ''' </summary>
    Private SymbolBoundingBoxColl As Collection

End Class

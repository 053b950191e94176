Imports System.Linq
Imports System.Linq.Expressions

Imports HyDrawSystem
Imports ObvaRia
Imports TalvaBex
Imports HyDrawCAD_Connections
Imports HyDrawCAD_ObjectsManager

Imports Autodesk.AutoCAD.ApplicationServices
Imports Microsoft.Win32
Imports HyDrawControls
Namespace Global.HyDrawCAD_PropertyManager


<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class PropertyManager
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Shared, so every instance of this panel reads and writes the same text, and it starts empty
    ''' rather than Nothing.
    ''' </summary>
    Shared PortText As String = String.Empty
    ''' <summary>
    ''' Shared across all panel instances and created once for the type, so entries added through
    ''' one panel are visible to every other until they are removed.
    ''' </summary>
    Shared portsPositionDict As Dictionary(Of Autodesk.AutoCAD.Geometry.Point3d, String) = New Dictionary(Of Autodesk.AutoCAD.Geometry.Point3d, String)()

    Private oWindows As Autodesk.AutoCAD.Windows.Window

    Private oSymbolProperty As ObvaRia.SymbolProperty
    Private oConnectionProperty As HyDrawCAD_Connections.ConnectionProperties

    Private ocomponentdata As TalvaBex.ComponentData


    Private acSelFtr As Autodesk.AutoCAD.EditorInput.SelectionFilter

    Private HyDrawLicenceSerialNo As String

    Private oInitialAccessories As Microsoft.VisualBasic.Collection

    Private oAccessoriesItem As Microsoft.VisualBasic.Collection
    Private HyDrawVersionNo As String

    Private oTransactionManager As Autodesk.AutoCAD.DatabaseServices.TransactionManager
    Private oDocsManager As Autodesk.AutoCAD.ApplicationServices.DocumentCollection

    ''' <summary>
    ''' Command names are separated by "|" and this list ends with a separator, while
    ''' CommandsForPopulating does not, so a test against either string has to allow for that
    ''' difference.
    ''' </summary>
    Const CommandstoHandle As String = "ERASE|COPY|PASTECLIP|EATTEDIT|GRIP_STRETCH|OFFSET|MIRROR|"
    Const CommandsForPopulating As String = "COPY|PASTECLIP|EATTEDIT|OFFSET|ASSIGNITEMID|PURGEPROPS|PURGEPRICE|UPDATEPROPS|REFRESHPROPS|EDITPORTNAME|MATCHCONNPROP"
    ''' <summary>
    ''' Public and Shared, so a single value serves every panel and can be set from outside the
    ''' class; it holds an empty string at the start.
    ''' </summary>
    Public Shared CommandInProgress As String = String.Empty


    Private ModifiedObjects As Autodesk.AutoCAD.DatabaseServices.ObjectIdCollection
    Private Caption As String
    Private CurrentSymbolID As Autodesk.AutoCAD.DatabaseServices.ObjectId
    Private LastPopultedTime As System.TimeSpan

    'When use do change of Selection in AutoCAD, if we do a DB traverse, we can 
    'better restore the access fields, however this takes a few seconds
    'When the user clicks fetch latest data, we store the value in the dictionary
    'And if this dictionary has value, we can simply update the UI from the Dictionary
    Private accessdict As Dictionary(Of Autodesk.AutoCAD.DatabaseServices.ObjectId, String)

    Private Shared resManager As VestLocalization.ResManager

#Region " Save varibales for restoring variables when plug is replaced"
#End Region

    ''' <summary>
    ''' Shared like portsPositionDict, so polyline entries outlive any single panel instance.
    ''' </summary>
    Shared polyLineList As Dictionary(Of Autodesk.AutoCAD.DatabaseServices.ObjectId, String) = New Dictionary(Of Autodesk.AutoCAD.DatabaseServices.ObjectId, String)()

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally block makes the base class dispose even if disposing a component throws.
        Try
            ' When disposing is False, the call comes from finalization, and the managed component
            ' container is not touched.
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
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.lblHelp = New System.Windows.Forms.Label
        Me.LblPropName = New System.Windows.Forms.Label
        Me.TabControl1 = New System.Windows.Forms.TabControl
        Me.TabSelection = New System.Windows.Forms.TabPage
        Me.HyDrawPropertyGrid = New HyDrawSystem.HyDrawPropertyGrid
        Me.TabSystem = New System.Windows.Forms.TabPage
        Me.HyDrawPropertyGridSystem = New HyDrawSystem.HyDrawPropertyGrid
        Me.Panel1.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.TabSelection.SuspendLayout()
        Me.TabSystem.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.GroupBox1)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.Location = New System.Drawing.Point(0, 301)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(288, 43)
        Me.Panel1.TabIndex = 4
        '
        'GroupBox1
        '
        Me.GroupBox1.AccessibleName = "GroupBox1"
        Me.GroupBox1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox1.Controls.Add(Me.lblHelp)
        Me.GroupBox1.Controls.Add(Me.LblPropName)
        Me.GroupBox1.Location = New System.Drawing.Point(2, 3)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(279, 35)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        '
        'lblHelp
        '
        Me.lblHelp.AccessibleName = "lblHelp"
        Me.lblHelp.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblHelp.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblHelp.Location = New System.Drawing.Point(5, 16)
        Me.lblHelp.Name = "lblHelp"
        Me.lblHelp.Size = New System.Drawing.Size(270, 15)
        Me.lblHelp.TabIndex = 1
        '
        'LblPropName
        '
        Me.LblPropName.AccessibleName = "LblPropName"
        Me.LblPropName.AutoSize = True
        Me.LblPropName.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblPropName.Location = New System.Drawing.Point(5, 10)
        Me.LblPropName.Name = "LblPropName"
        Me.LblPropName.Size = New System.Drawing.Size(0, 13)
        Me.LblPropName.TabIndex = 0
        '
        'TabControl1
        '
        Me.TabControl1.AccessibleName = "TabControl1"
        Me.TabControl1.Controls.Add(Me.TabSelection)
        Me.TabControl1.Controls.Add(Me.TabSystem)
        Me.TabControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControl1.Location = New System.Drawing.Point(0, 0)
        Me.TabControl1.Margin = New System.Windows.Forms.Padding(2)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(288, 301)
        Me.TabControl1.TabIndex = 0
        '
        'TabSelection
        '
        Me.TabSelection.AccessibleName = "TabSelection"
        Me.TabSelection.BackColor = System.Drawing.Color.Transparent
        Me.TabSelection.Controls.Add(Me.HyDrawPropertyGrid)
        Me.TabSelection.Location = New System.Drawing.Point(4, 22)
        Me.TabSelection.Margin = New System.Windows.Forms.Padding(0)
        Me.TabSelection.Name = "TabSelection"
        Me.TabSelection.Size = New System.Drawing.Size(280, 275)
        Me.TabSelection.TabIndex = 2
        Me.TabSelection.Text = "Selected Item"
        Me.TabSelection.UseVisualStyleBackColor = True
        '
        'HyDrawPropertyGrid
        '
        Me.HyDrawPropertyGrid.AccessibleName = "HyDrawPropertyGrid"
        Me.HyDrawPropertyGrid.AcessoryGridVisible = True
        Me.HyDrawPropertyGrid.AutoScroll = True
        Me.HyDrawPropertyGrid.BackColor = System.Drawing.SystemColors.Control
        Me.HyDrawPropertyGrid.CompleteCartrigeInfoVisible = False
        Me.HyDrawPropertyGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.HyDrawPropertyGrid.EnvelopeGridVisible = True
        Me.HyDrawPropertyGrid.IncludeinPartListVisible = True
        Me.HyDrawPropertyGrid.Location = New System.Drawing.Point(0, 0)
        Me.HyDrawPropertyGrid.ModelFetchButtonVisible = True
        Me.HyDrawPropertyGrid.ModelSaveButtonEnabled = False
        Me.HyDrawPropertyGrid.ModelSaveButtonVisible = True
        Me.HyDrawPropertyGrid.Name = "HyDrawPropertyGrid"
        Me.HyDrawPropertyGrid.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.HyDrawPropertyGrid.SelectedObject = Nothing
        Me.HyDrawPropertyGrid.SelectedObjects = Nothing
        Me.HyDrawPropertyGrid.Size = New System.Drawing.Size(280, 275)
        Me.HyDrawPropertyGrid.SymbolLibraryPathString = ""
        Me.HyDrawPropertyGrid.TabIndex = 0
        '
        'TabSystem
        '
        Me.TabSystem.AccessibleName = "TabSystem"
        Me.TabSystem.BackColor = System.Drawing.Color.Transparent
        Me.TabSystem.Controls.Add(Me.HyDrawPropertyGridSystem)
        Me.TabSystem.Location = New System.Drawing.Point(4, 22)
        Me.TabSystem.Name = "TabSystem"
        Me.TabSystem.Padding = New System.Windows.Forms.Padding(3)
        Me.TabSystem.Size = New System.Drawing.Size(280, 275)
        Me.TabSystem.TabIndex = 1
        Me.TabSystem.Text = "System"
        Me.TabSystem.UseVisualStyleBackColor = True
        '
        'HyDrawPropertyGridSystem
        '
        Me.HyDrawPropertyGridSystem.AccessibleName = "HyDrawPropertyGridSystem"
        Me.HyDrawPropertyGridSystem.AcessoryGridVisible = False
        Me.HyDrawPropertyGridSystem.AutoScroll = True
        Me.HyDrawPropertyGridSystem.BackColor = System.Drawing.SystemColors.Control
        Me.HyDrawPropertyGridSystem.CompleteCartrigeInfoVisible = False
        Me.HyDrawPropertyGridSystem.Dock = System.Windows.Forms.DockStyle.Fill
        Me.HyDrawPropertyGridSystem.EnvelopeGridVisible = True
        Me.HyDrawPropertyGridSystem.IncludeinPartListVisible = True
        Me.HyDrawPropertyGridSystem.Location = New System.Drawing.Point(3, 3)
        Me.HyDrawPropertyGridSystem.MinimumSize = New System.Drawing.Size(150, 0)
        Me.HyDrawPropertyGridSystem.ModelFetchButtonVisible = False
        Me.HyDrawPropertyGridSystem.ModelSaveButtonEnabled = False
        Me.HyDrawPropertyGridSystem.ModelSaveButtonVisible = False
        Me.HyDrawPropertyGridSystem.Name = "HyDrawPropertyGridSystem"
        Me.HyDrawPropertyGridSystem.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.HyDrawPropertyGridSystem.SelectedObject = Nothing
        Me.HyDrawPropertyGridSystem.SelectedObjects = Nothing
        Me.HyDrawPropertyGridSystem.Size = New System.Drawing.Size(274, 269)
        Me.HyDrawPropertyGridSystem.SymbolLibraryPathString = ""
        Me.HyDrawPropertyGridSystem.TabIndex = 0
        '
        'PropertyManager
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.Panel1)
        Me.Name = "PropertyManager"
        Me.Size = New System.Drawing.Size(288, 344)
        Me.Panel1.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.TabControl1.ResumeLayout(False)
        Me.TabSelection.ResumeLayout(False)
        Me.TabSystem.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents lblHelp As System.Windows.Forms.Label
    Friend WithEvents LblPropName As System.Windows.Forms.Label
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabSelection As System.Windows.Forms.TabPage
    ''' <summary>
    ''' Same grid type as HyDrawPropertyGridSystem, but InitializeComponent shows the accessory grid
    ''' and the model fetch and save buttons only on this selection grid and hides them on the
    ''' system grid.
    ''' </summary>
    Friend WithEvents HyDrawPropertyGrid As HyDrawSystem.HyDrawPropertyGrid
    Friend WithEvents TabSystem As System.Windows.Forms.TabPage
    Friend WithEvents HyDrawPropertyGridSystem As HyDrawSystem.HyDrawPropertyGrid

End Class
End Namespace

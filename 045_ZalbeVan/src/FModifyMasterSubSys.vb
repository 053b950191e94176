Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.BoundaryRepresentation
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports HyDrawCAD2024_Utility
Imports Microsoft.VisualBasic.CompilerServices
Imports VestLocalization.ResManager
Imports Point3d = Autodesk.AutoCAD.Geometry.Point3d
Imports Application = Autodesk.AutoCAD.ApplicationServices.Application
Imports System.Collections.Generic
Imports System.IO
Imports Autodesk.AutoCAD.Runtime
Imports System.ComponentModel
Imports System.Windows.Forms
Imports HyDrawControls
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Friend Class FModifyMasterSubSys
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Created by InitializeComponent; the constructor then loads the localized tooltip texts for
    ''' every control into it.
    ''' </summary>
    Public ToolTip1 As System.Windows.Forms.ToolTip
    Public WithEvents cmdInsert As System.Windows.Forms.Button
    Public WithEvents TxtPortName As System.Windows.Forms.TextBox
    Public WithEvents LabelName As System.Windows.Forms.Label
    Public WithEvents cmdCancel As System.Windows.Forms.Button
    Public WithEvents cmdSave As System.Windows.Forms.Button
    Friend WithEvents DataGridViewPorts As System.Windows.Forms.DataGridView
    Friend WithEvents GroupLine3 As HyDrawControls.GroupLine
    Friend WithEvents GroupLine2 As HyDrawControls.GroupLine
    Friend WithEvents TxtOtherName As System.Windows.Forms.TextBox
    Friend WithEvents LabelOtherName As System.Windows.Forms.Label
    Friend WithEvents chkName As System.Windows.Forms.CheckBox
    Friend WithEvents GroupLine5 As HyDrawControls.GroupLine
    Friend WithEvents ChkOtherName As System.Windows.Forms.CheckBox
    Friend WithEvents BtnOpenDrawingWindow As System.Windows.Forms.Button
    Friend WithEvents BtnBluildingBlocks As System.Windows.Forms.Button
    Friend WithEvents butMax As System.Windows.Forms.Button
    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    Friend WithEvents listProps As System.Windows.Forms.ListBox
    Friend WithEvents BtnAddProp As System.Windows.Forms.Button
    Friend WithEvents BtnRotateRight As System.Windows.Forms.Button
    Friend WithEvents butDeleteProp As System.Windows.Forms.Button
    Friend WithEvents BtnRotateLeft As System.Windows.Forms.Button
    Friend WithEvents GroupLine1 As HyDrawControls.GroupLine
    Friend WithEvents GroupLine4 As HyDrawControls.GroupLine
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents ErrorProvider1 As System.Windows.Forms.ErrorProvider
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents DataGridViewSolenoid As System.Windows.Forms.DataGridView
    Friend WithEvents Sol As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents SolId As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents PanelBottom As System.Windows.Forms.Panel
    Friend WithEvents BtnAddSol As System.Windows.Forms.Button
    Friend WithEvents butAddUpdateSolInfo As System.Windows.Forms.Button
    Friend WithEvents butDeleteSol As System.Windows.Forms.Button
    Friend WithEvents ID As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents NewName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents OtherName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ApplicationType As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents ConnectionType As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents PortType As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents Delete As System.Windows.Forms.DataGridViewButtonColumn
    Friend WithEvents GroupLine6 As HyDrawControls.GroupLine

    Private DrawWindowCaption As String
    Private DrawGrpWindowCaption As String

    ''' <summary>
    ''' VB array bounds are inclusive, so this holds eight rows of two Double values each, and
    ''' ConnectionPtsTag below holds eight strings, one per row index 0 to 7.
    ''' </summary>
    Private ConnectionPts(7, 1) As Double
    Private ConnectionPtsTag(7) As String


    ''' <summary>
    ''' Int16 caps this count at 32767.
    ''' </summary>
    Private NoOfConnPts As Int16
    Private CustPropVal() As String
    Private NoOfCustProp As Int16


    Private oWindow As Autodesk.AutoCAD.Windows.Window

    Private IsControlText As Boolean
    Private ClosedFrmGUI As Boolean
    Dim NeedToCreateGIF As Boolean

    Dim AddConnToMouse As Boolean
    Private SelectedPortRow As Int16
    Private SaveAndClose As Boolean
    Private saveAndCancel As Boolean

    Dim isWindowVisible As Boolean
    Private CpointSwitchedon As Boolean = False

    Private strDrawingName As String

    Private LTop As Boolean
    Private LBottom As Boolean
    Private LRight As Boolean
    Private LLeft As Boolean
    Private PageLoad As Boolean = False
    Private AddedDisplayShape() As String

    Private oHydSettings As HyDrawCAD2024_Utility.Settings
    Private mvarCompType As String
    Private acDocMgr As DocumentCollection
    Private oSymbol As BlockReference
    ''' <summary>
    ''' Each extent array has two elements, indexes 0 and 1, matching the two-column rows of
    ''' ConnectionPts.
    ''' </summary>
    Private minBoundryExt(1) As Double
    Private maxBoundryExt(1) As Double

    ''' <summary>
    ''' Shared by every instance and never assigned in this class, so it must be set before the
    ''' first New runs; otherwise the resource calls at the end of the constructor throw a
    ''' NullReferenceException.
    ''' </summary>
    Private Shared resManager As VestLocalization.ResManager

    Dim PressedESC As Boolean = False
    Dim PressedESCANDCancel As Boolean = False
    ''' <summary>
    ''' A single shared slot, so only one form reference can be held here at a time across all
    ''' instances.
    ''' </summary>
    Friend Shared myInstance As FModifyMasterSubSys
    ''' <summary>
    ''' Caption used for message boxes unless replaced at run time.
    ''' </summary>
    Private msgboxCap As String = "Edit Symbol"
    ''' <summary>
    ''' Class members win over Imports aliases in VB name lookup, so inside this class Application
    ''' means this string field, and reaching the AutoCAD Application object needs its full
    ''' namespace.
    ''' </summary>
    Private Application As String = String.Empty

    ''' <summary>
    ''' Because the field is WithEvents, any Handles TxtChange handlers are attached to this initial
    ''' instance and move to whatever editing control is later assigned to the field.
    ''' </summary>
    Private WithEvents TxtChange As System.Windows.Forms.DataGridViewTextBoxEditingControl = New System.Windows.Forms.DataGridViewTextBoxEditingControl()


    ''' <summary>
    ''' Starts as Nothing, so code reading it must check for Nothing before use.
    ''' </summary>
    Dim oDisplayPropTable As DataTable = Nothing

    Public Sub New()

        ' InitializeComponent must run before the resource calls below, because they walk
        ' Me.Controls and ToolTip1, which exist only after it has built the controls.
        MyBase.New()
        InitializeComponent()

        ' Any exception from the delete, such as a locked file or a missing folder, is swallowed,
        ' so the dialog still opens and the old log simply stays.
        Try
            File.Delete(New CUtility().LocalSettingsPath & "\VESTEditSymbolLog.txt")
        Catch ex As Exception
        End Try
        ' Replaces control texts with localized ones, passing the form's current caption along.
        resManager.UpdateFromResourceFile(Me.Controls, Text)
        resManager.UpdateToolTipFromResourseFile(Me.Controls, ToolTip1)
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
        ' Owned components are released only on an explicit Dispose, not during finalization, and
        ' only when the designer created a container.
        If Disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        ' Always reached, so the base form releases its window handle and child controls whether
        ' or not components existed.
        MyBase.Dispose(Disposing)
    End Sub
End Class

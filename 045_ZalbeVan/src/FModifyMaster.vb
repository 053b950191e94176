Imports Autodesk.AutoCAD
Imports Autodesk.AutoCAD.DatabaseServices
Imports HyDrawCAD_ConnectionMgd
Imports System.Math

Imports System.Data.OleDb
Imports System.IO
Imports Autodesk.AutoCAD.ApplicationServices.Application
Imports Autodesk.AutoCAD.Runtime
Imports TalvaBex
Imports Autodesk.AutoCAD.Geometry
Imports HyDrawControls
Imports HyDrawCAD_CommonFunction
Imports VestLocalization

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Friend Class FModifyMaster
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
        ' Managed components are released only when Dispose is called explicitly (Disposing is
        ' True); the base form's cleanup runs in both cases.
        If Disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(Disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' The constructor hands this component to resManager, which fills the tooltip text for the
    ''' form's controls from the resource file.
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

    Dim DrawWindowCaption As String
    Dim DrawGrpWindowCaption As String

    ''' <summary>
    ''' VB array bounds are inclusive, so this holds eight rows of two Doubles each.
    ''' ConnectionPtsTag(7) likewise has eight slots, one per row at the same index.
    ''' </summary>
    Dim ConnectionPts(7, 1) As Double
    Dim ConnectionPtsTag(7) As String
    ''' <summary>
    ''' The count is kept apart from the fixed-size arrays above, so the arrays may hold fewer
    ''' entries than their eight slots.
    ''' </summary>
    Dim NoOfConnPts As Short


    ''' <summary>
    ''' This array is declared without bounds, so it is Nothing until it is sized. NoOfCustProp is a
    ''' separate count.
    ''' </summary>
    Dim CustPropVal() As String
    Dim NoOfCustProp As Short

    Dim oWindow As Autodesk.AutoCAD.Windows.Window

    Dim IsControlText As Boolean
    Dim ClosedFrmGUI As Boolean
    Dim NeedToCreateGIF As Boolean
    Dim AddConnToMouse As Boolean

    Dim SelectedPortRow As Short
    Dim SaveAndClose As Boolean
    Dim saveAndCancel As Boolean

    <System.Diagnostics.DebuggerNonUserCode()>
    Public Sub New()
        InitializeComponent()
        ' File.Delete does not throw when the file is simply absent. It does throw for a missing
        ' folder, a locked file or denied access. The empty Catch swallows those errors so that a
        ' stale log can never stop the dialog from opening.
        Try
            ' The utility object is created here only to read LocalSettingsPath, which is the
            ' folder the old edit log is deleted from.
            Dim oUtility As New HyDrawCAD2024_Utility.CUtility
            System.IO.File.Delete(oUtility.LocalSettingsPath & "\VESTEditSymbolLog.txt")
        Catch ex As System.Exception
        End Try

        ' This must come after InitializeComponent, because it walks Me.Controls and those
        ' controls must already exist. It sits outside the Try, so an error while loading
        ' resources escapes the constructor and the form is not created.
        resManager.UpdateFromResourceFile(Me.Controls, Me.Text)
        ' ToolTip1 is itself created by InitializeComponent, so these tooltip updates also depend
        ' on running after it.
        resManager.UpdateToolTipFromResourseFile(Me.Controls, ToolTip1)
    End Sub

    Dim isWindowVisible As Boolean
    Dim CpointSwitchedon As Boolean = False
    Dim strDrawingName As String

    Dim LTop As Boolean
    Dim LBottom As Boolean
    Dim LRight As Boolean
    Dim LLeft As Boolean

    Dim PageLoad As Boolean = False
    Dim AddedDisplayShape() As String

    Dim oHydSettings As HyDrawCAD2024_Utility.Settings
    Dim mvarCompType As String

    Dim acDocMgr As Autodesk.AutoCAD.ApplicationServices.DocumentCollection
    Dim oSymbol As BlockReference
    ''' <summary>
    ''' Because the field is WithEvents, assigning a different editing control to it moves any
    ''' Handles-bound event handlers onto that new control.
    ''' </summary>
    Private WithEvents TxtChange As New System.Windows.Forms.DataGridViewTextBoxEditingControl

    ''' <summary>
    ''' Each of these arrays has two elements, at indexes 0 and 1.
    ''' </summary>
    Dim minBoundryExt(1) As Double
    Dim maxBoundryExt(1) As Double

    ''' <summary>
    ''' Being Shared, this single ResManager is used by every FModifyMaster instance.
    ''' </summary>
    Private Shared resManager As ResManager

    Dim PressedESC As Boolean = False
    Dim PressedESCANDCancel As Boolean = False

    ''' <summary>
    ''' This Shared field is one slot for the whole class, not one per form, so at most one
    ''' FModifyMaster can be referenced through it at a time.
    ''' </summary>
    Friend Shared myInstance As FModifyMaster

    Dim msgboxCap As String = String.Empty
    ''' <summary>
    ''' Inside this class the name Application resolves to this String field. AutoCAD's Application
    ''' object must therefore be written with its full qualification here.
    ''' </summary>
    Dim Application As String = String.Empty

#Region "Form Load & Form Deactivate"
#End Region

#Region "Form Unlaod"
#Region "Form UnLoad"
#End Region
#End Region

#Region "Form Functions"
#End Region

#Region "Property Name Validation"
#End Region

#Region "Form Function"
#End Region

#Region "Commandbutton Click Event"
#End Region

#Region "Form  Events"
#End Region

#Region "Form Events"
    Friend WithEvents TxtOtherName As System.Windows.Forms.TextBox
    Friend WithEvents LabelOtherName As System.Windows.Forms.Label
    Friend WithEvents chkName As System.Windows.Forms.CheckBox
    Friend WithEvents GroupLine5 As HyDrawControls.GroupLine
    Friend WithEvents ChkOtherName As System.Windows.Forms.CheckBox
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
    Friend WithEvents ID As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents NewName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents OtherName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ApplicationType As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents ConnectionType As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents PortType As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents Delete As System.Windows.Forms.DataGridViewButtonColumn
    Friend WithEvents GroupLine6 As HyDrawControls.GroupLine
    Friend WithEvents butDeleteSol As System.Windows.Forms.Button

    ''' <summary>
    ''' The table stays Nothing until something assigns it, so code that reads it needs a null
    ''' check.
    ''' </summary>
    Dim oDisplayPropTable As System.Data.DataTable = Nothing

#End Region

End Class

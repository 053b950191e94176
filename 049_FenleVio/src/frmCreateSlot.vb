' Declares a Windows form that works against an open SolidWorks part document, holding its
' designer controls, SolidWorks handles and cavity and slot data fields. The constructor accepts
' the application, a document, a length unit and a Slots collection, but wires them up only when
' both references are present and the document is a part; otherwise the fields stay unset and
' isInitialised stays False. On success it also writes diameter, location and depth decimal counts
' into the shared Variables_functions module, so other code reading those values depends on this
' form having been constructed first.
Imports SolidWorks.Interop.sldworks
Imports VESTReadCavityData985.Extensions.classes
Imports SolidWorks.Interop.swconst
Imports System.Runtime.InteropServices
Imports SolidWorks.Interop.swpublished
Imports VESTCavityGraphics985
Imports VESTReadCavityData985

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Friend Class frmCreateSlot
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Receives its localized tooltip texts in the constructor through resManager.
    ''' </summary>
    Public ToolTip1 As System.Windows.Forms.ToolTip
    Public WithEvents CmdCancel As System.Windows.Forms.Button
    Public WithEvents CmdOK As System.Windows.Forms.Button
    Friend WithEvents CmdExpend As System.Windows.Forms.Button
    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    Friend WithEvents LblPort As System.Windows.Forms.Label
    Friend WithEvents ComboConnectingCavity1Port As System.Windows.Forms.ComboBox
    Friend WithEvents LstBoxSlots As System.Windows.Forms.ListBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents ChkConsCavity As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBoxMachInfo As System.Windows.Forms.GroupBox
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents DataGridView1 As System.Windows.Forms.DataGridView
    Friend WithEvents Column1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column2 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column3 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column4 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridView2 As System.Windows.Forms.DataGridView
    Friend WithEvents Command1 As System.Windows.Forms.Button
    Friend WithEvents PictureR0 As System.Windows.Forms.PictureBox
    Friend WithEvents PictureR90 As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox

#Region "to make tabbing from keyboard"
    Private unhookRequired As Boolean = True
    Private isKeyPressed As Boolean = False
    Private isKeyDown As Boolean = True
    ''' <summary>
    ''' Becomes True only when the constructor accepted a part document, so it separates a fully
    ''' wired form from one whose SolidWorks fields are still Nothing.
    ''' </summary>
    Private isInitialised As Boolean = False
#End Region

#Region "Private Variables"
    Private SlotRotation As Double
    Private IsCancel As Boolean
    Private oApp As SldWorks
    Private Model As ModelDoc2
    Private swSelMgr As SelectionMgr
    Private oSlotsObject As Slots
    Private oSelectedCavity As Feature
    Private oConnectingCavity As Feature
    Private LengthUnit As swLengthUnit_e
    ''' <summary>
    ''' WithEvents lets this form handle part document events through Handles clauses.
    ''' </summary>
    Private WithEvents oPartDoc As PartDoc
    Private Shared myInstance As frmCreateSlot
#End Region

#Region "Finding the current and the designed sixe of the from"

    ''' <summary>
    ''' These are the width and height gaps between the outer form size and its ClientSize. For
    ''' example, a form 406 pixels wide with a 400-pixel client area matches the designed width gap
    ''' of 6.
    ''' </summary>
    Private DesignedDiffBtwnClientSizeAndFormWidth As Integer = 6 'Changes with the resolution
    Private DesignedDiffBtwnClientSizeAndFormHeight As Integer = 28
    ' these variable are used to track the current difference between the size of the form and the clientsize
    ' this is done so the control are resized only when the form is resized and not when the clientsize changed
    Private CurrentDiffBtwnClientSizeAndFormWidth As Integer
    Private CurrentDiffBtwnClientSizeAndFormHeight As Integer

#End Region

#Region "Public functions and variables"
    Private Shared resManager As VestLocalization.ResManager
    Private IsVirtual As Boolean ' checks is virtual as not if so then the connecting cavity cant be in part or <
    Private UnitConverter As Double
    Private swMathUtil As MathUtility
    Private SlotNetName As String = ""
    Private NetMismatchExist As Boolean
    Private NetMisMatchedAccepted As Boolean = False
    Private MinSlotDepth As Double = 0
    Private oPointToInsert As MathPoint
    Private oFaceForCavity As Face2
    Private oNewCPointForCavity As MathPoint
    Private oCavityCPoint As MathPoint
    Private oFaceToInsert As Face2
    Private oCavityStruct As VESTCavityStructure985.CCavityStructure
    Private oCavityStructColl As VESTCavityStructure985.CCavityStructs
    Private oCavity As VESTReadCavityData985.Extensions.classes.CavityData
    Private ConnectingCavData As VESTReadCavityData985.Extensions.classes.CavityData
    Private oCoordinateSystem As VESTCavityGraphics985.CoordinateSystem
    Private oCavityGraphics As VESTCavityGraphics985.CreateGraphics
    Private oSlotGraphics As VESTCavityGraphics985.CreateGraphics
    Private oUtility As VESTReadCavityData985.Extensions.classes.Utility
#End Region

    Private LocOffsetX As Integer
    Private LocOffsetY As Integer

    <System.Diagnostics.DebuggerNonUserCode()>
    Public Sub New(ByRef value As SldWorks, ByRef oDocument As ModelDoc2, ByVal nLengthUnit As swLengthUnit_e, ByRef oSlots As Slots)
        InitializeComponent()
        ' Localization runs before the document check, so control texts and tooltips are updated
        ' even when the document is rejected.
        resManager.UpdateFromResourceFile(Me.Controls, Me.Text)
        resManager.UpdateToolTipFromResourseFile(Me.Controls, ToolTip1)
        ' And and AndAlso share precedence and group left to right, so both null checks run first
        ' and GetType is called only when both references exist. GetType here is the SolidWorks
        ' document type query, so only a part document passes.
        If value IsNot Nothing And oDocument IsNot Nothing AndAlso CType(oDocument, IModelDoc2).GetType() = swDocumentTypes_e.swDocPART Then
            oApp = value
            Model = oDocument
            swSelMgr = Model.SelectionManager
            ' The event-bound part comes from oApp.ActiveDoc, not from oDocument, so Model and
            ' oPartDoc are the same document only when the passed document is the active one.
            oPartDoc = oApp.ActiveDoc
            swMathUtil = oApp.GetMathUtility()
            oUtility = New Utility()
            LengthUnit = nLengthUnit
            oSlotsObject = oSlots
            isInitialised = True
            oCoordinateSystem = New CoordinateSystem(oApp, oPartDoc)
            ' Millimetres give 3 decimals for diameters; every other unit, such as inches, gives
            ' 4.
            If LengthUnit = swLengthUnit_e.swMM Then
                Variables_functions.nDecimalDia = 3
            Else
                Variables_functions.nDecimalDia = 4
            End If
            Dim oLayoutVariables As New LayoutVariables(oApp, oPartDoc)
            ' Location and depth precision come from the document's current layout settings rather
            ' than the unit. They are stored in the shared module, so later formatting anywhere
            ' reads the same counts.
            Variables_functions.nDecimalLocation = oLayoutVariables.GetCurrentPrecision(oApp, oPartDoc, PrecisionType.Location)
            Variables_functions.nDecimalDepth = oLayoutVariables.GetCurrentPrecision(oApp, oPartDoc, PrecisionType.Depth)
        End If
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal Disposing As Boolean)

            ' components holds designer-created non-control parts such as ToolTip1 and is released
            ' only on an explicit dispose, not during finalization.
            If Disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If

        ' The base call always runs, releasing the form's window handle and child controls whether
        ' or not components existed.
        MyBase.Dispose(Disposing)


    End Sub

End Class

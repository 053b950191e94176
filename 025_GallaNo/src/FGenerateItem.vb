Option Explicit On

Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Runtime
Imports HyDrawCAD2024_Utility.Settings
Imports ObvaRia

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class FGenerateItem
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Both command buttons are declared Public, so code outside the assembly can reach them, while
    ''' every other control below is Friend and visible only inside this assembly.
    ''' </summary>
    Public WithEvents CommandGenerateItem As System.Windows.Forms.Button
    Public WithEvents CommandCancel As System.Windows.Forms.Button
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents PanelISO As System.Windows.Forms.Panel
    Friend WithEvents PanelGen As System.Windows.Forms.Panel
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents txtStartWith As System.Windows.Forms.TextBox
    Friend WithEvents GrpLineItemIDOp As HyDrawControls.GroupLine
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents txtAssemblyID As System.Windows.Forms.TextBox
    Friend WithEvents GroupLine5 As HyDrawControls.GroupLine
    Friend WithEvents lblStatus As System.Windows.Forms.Label
    Friend WithEvents LabelMediumCode As System.Windows.Forms.Label
    Friend WithEvents CmbMediumCode As System.Windows.Forms.ComboBox
    Friend WithEvents ChkAssmblyID As System.Windows.Forms.CheckBox
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents ChkIncludeChild As System.Windows.Forms.CheckBox
    Friend WithEvents ChkIncludeChildISO As System.Windows.Forms.CheckBox

    Friend WithEvents ChkUseCurntBalloonType As System.Windows.Forms.CheckBox
    Friend WithEvents GrpLineCompBalloon As HyDrawControls.GroupLine
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents HoseBalloonControl As HeadingControl
    Friend WithEvents SubSystemBalloonCtrl As HeadingControl
    Friend WithEvents AccessoryBalloonCtrl As HeadingControl
    Friend WithEvents CompBalloonCtrl As HeadingControl
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents ChkHoses As System.Windows.Forms.CheckBox
    Friend WithEvents chkComponents As System.Windows.Forms.CheckBox
    Friend WithEvents GrpLineItemIncluded As HyDrawControls.GroupLine
    Friend WithEvents chkSystemAccessories As System.Windows.Forms.CheckBox
    Friend WithEvents chkCompAccessories As System.Windows.Forms.CheckBox

    ''' <summary>
    ''' At class level Dim declares a Private field, so these fields have the same access as the
    ''' Private ones mixed in among them.
    ''' </summary>
    Dim BlockFound As Boolean
    ''' <summary>
    ''' These arrays are Nothing until they are allocated, so any use of them before that raises
    ''' NullReferenceException.
    ''' </summary>
    Dim ArrComponents() As ModelInfo
    Dim ArrComponentAccessories() As ModelInfo
    ''' <summary>
    ''' These counters are Short, which holds at most 32767; with Visual Basic's default overflow
    ''' checking, one more increment from that value raises OverflowException rather than wrapping.
    ''' </summary>
    Dim CompAccryCount As Short
    Dim SystemAccryCount As Short
    Dim totalSymbol As Short
    Dim tempArrayshape As ModelInfo
    Private installationNumber As String
    Private circuitNumber As String
    Private MediumCode As String
    Private ItemIdSeparator As String
    Private IsAccerySubIDNumeric As Boolean


    ''' <summary>
    ''' Because this field is Shared, one reference is held for the whole class rather than one per
    ''' form instance, and it lives as long as the application domain.
    ''' </summary>
    Private Shared myInstance As FGenerateItem

    Dim OnamingStyle As EnumNamingStyle
    Dim BalloonStyle As EnumBalloonType
    Dim SubsystemBalloonStyle As EnumBalloonType
    Dim HoseBalloonStyle As EnumBalloonType
    Dim AccessoryBalloonStyle As EnumBalloonType
    Dim NumberStartAt As Integer
    ''' <summary>
    ''' This ObjectIdCollection is Nothing until a new collection is assigned, so adding IDs to it
    ''' before then fails.
    ''' </summary>
    Dim SymbolObjIds As ObjectIdCollection
    Dim acDoc As Document
    Private oHyDwSetting As HyDrawCAD2024_Utility.Settings
    Private oSymbolProperty As SymbolProperty
    Private ISOItemCodeIndexColl As Collection
    ''' <summary>
    ''' As a Shared field, one ResManager reference is used by every instance of the form.
    ''' </summary>
    Private Shared resManager As VestLocalization.ResManager
    ''' <summary>
    ''' These initializers run when the form is constructed, before the body of New and therefore
    ''' before InitializeComponent.
    ''' </summary>
    Private IsSubsystem As Boolean = False
    Private ItemIdStartAt As String = String.Empty
    Private SubsystemWithNoChildSelected As Boolean = False
    Private SubSystemObjIDs As ObjectIdCollection

    ''' <summary>
    ''' The WithEvents control fields stay Nothing until InitializeComponent creates them, so no
    ''' control is usable before this call completes.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
        InitializeComponent()
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
        ' Disposing is True only for an explicit Dispose call, not for finalization, so managed
        ' components are released only on that path.
        If Disposing Then
            ' The components container can be Nothing when no designer component was registered,
            ' so it is checked before it is disposed.
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        ' The base call always runs, whichever path was taken, so the form's window handle and its
        ' controls are released.
        MyBase.Dispose(Disposing)
    End Sub

End Class

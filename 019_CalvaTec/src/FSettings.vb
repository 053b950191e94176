<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Friend Class FSettings
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Managed cleanup runs only when disposing is True, meaning the call came through
        ' Dispose() rather than from the finalizer. The null check covers a form whose designer
        ' code created no container-owned components.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        ' The base call has to run whether or not disposing is True. Without it the Form would not
        ' release its window handle and child controls.
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents GroupLine2 As HyDrawControls.GroupLine
    Friend WithEvents DGVTitleSize As System.Windows.Forms.DataGridView
    Friend WithEvents ListsCtl1 As ListsCtl
    Friend WithEvents DataGridViewTextBoxColumn1 As DataGridViewTextBoxColumn
    Friend WithEvents PortPropertyName As DataGridViewTextBoxColumn
    ''' <summary>
    ''' Checkbox columns hold Boolean cell values, but an untouched cell can read as Nothing rather
    ''' than False, so code that reads these columns has to handle both.
    ''' </summary>
    Friend WithEvents DataGridViewCheckBoxColumn1 As DataGridViewCheckBoxColumn
    Friend WithEvents ConnPropertyName As DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewCheckBoxColumn2 As DataGridViewCheckBoxColumn
    Friend WithEvents PropertyName As DataGridViewTextBoxColumn
    Friend WithEvents PropShow As DataGridViewCheckBoxColumn
    Friend WithEvents oSize As DataGridViewTextBoxColumn
    ''' <summary>
    ''' A combo box column accepts only cell values found in its Items or data source. Any other
    ''' value makes the grid raise DataError when the cell is formatted or painted.
    ''' </summary>
    Friend WithEvents ColumnFileName As DataGridViewComboBoxColumn
    Friend WithEvents TabNewBalloon As TabPage
    Friend WithEvents ChkPortBalloons As CheckBox
    Friend WithEvents GroupLine3 As HyDrawControls.GroupLine
    Friend WithEvents GroupLine6 As HyDrawControls.GroupLine
    Friend WithEvents GroupLine5 As HyDrawControls.GroupLine
    Friend WithEvents DataGridViewTextBoxColumn2 As DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn3 As DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn4 As DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewUnit As DataGridView
    Friend WithEvents SubSystemBalloonCtrl As HeadingControlBalloon
    Friend WithEvents CompBalloonCtrl As HeadingControlBalloon
    Friend WithEvents AccessoryBalloonCtrl As HeadingControlBalloon
    Friend WithEvents HoseBalloonCtrl As HeadingControlBalloon
    Friend WithEvents GroupLine7 As HyDrawControls.GroupLine
    Friend WithEvents SearchCriteria As TabPage
    Friend WithEvents SearchCriteriaDataGridColumnView As DataGridView
    Friend WithEvents Panel3 As Panel
    Friend WithEvents SearchCriteriaAddNewBtn As Button
    Friend WithEvents SearchCriteriaDeleteColumnBtn As Button
    Friend WithEvents SearchUsing As HyDrawControls.GroupLine
    Friend WithEvents Panel4 As Panel
    Friend WithEvents RadPartNo As RadioButton
    Friend WithEvents RadModelCode As RadioButton
    Friend WithEvents MDToolsLibrary As TabPage
    Friend WithEvents LblMDLib As Label
    Friend WithEvents PanelSQLMDTools As Panel
    Friend WithEvents DataGridViewTextBoxColumn5 As DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn6 As DataGridViewTextBoxColumn
    Friend WithEvents LblCavityCommon As Label
    Friend WithEvents LblCavityMM As Label
    Friend WithEvents LblCavityInch As Label
    Friend WithEvents ConnectionCtl1 As ConnectionCtl
    Friend WithEvents DataPathCtl1 As DataPathCtl
    Friend WithEvents ERPSettingsCtl1 As ERPSettingsCtl
    Friend WithEvents ExtrnalPortCtl1 As ExtrnalPortCtl
    Friend WithEvents GaugePortCtl1 As GaugePortCtl
    Friend WithEvents ItemIDCtl1 As ItemIDCtl
    Friend WithEvents MiscClt1 As MiscClt
    Friend WithEvents GroupLineSearchCriteria As HyDrawControls.GroupLine
    Friend WithEvents oUnitCategory As DataGridViewTextBoxColumn
    ''' <summary>
    ''' The same combo box rule applies to the unit and alternate unit columns. A stored unit that
    ''' is missing from the column's list fails there instead of showing.
    ''' </summary>
    Friend WithEvents DataGridViewComboBoxUnit As DataGridViewComboBoxColumn
    Friend WithEvents DataGridViewComboBoxAlternateUnit As DataGridViewComboBoxColumn
    Friend WithEvents Col_PropertyName As DataGridViewTextBoxColumn
    Friend WithEvents oRange As DataGridViewTextBoxColumn

    ''' <summary>
    ''' Both settings objects are private and Nothing until assigned, so any member that reads them
    ''' depends on them being set first.
    ''' </summary>
    Private dispSettings As DisplaySettings
    Private SearchCriteriaSettings As SearchCriteria

    Dim oUtility As HyDrawCAD2024_Utility.CUtility

    ''' <summary>
    ''' The square brackets make this an escaped identifier, so callers write it as bool. Public on
    ''' a Friend class means any code in the assembly can read or change it, and it starts as False.
    ''' </summary>
    Public [bool] As Boolean

    ''' <summary>
    ''' Both proxy flags start as False until code elsewhere in the class assigns them.
    ''' </summary>
    Dim IsProxyConn As Boolean

    Dim IsProxyAuth As Boolean

    ''' <summary>
    ''' Starts at 0 until assigned.
    ''' </summary>
    Dim LastUsedConn As Integer

    Private HyDrawSettingsPath As String

    ''' <summary>
    ''' Starts as False. Its value depends entirely on where the rest of the class sets it.
    ''' </summary>
    Dim IsCompledLoaded As Boolean
    Dim selectedTabIndex As Integer

    ''' <summary>
    ''' Starts as IntPtr.Zero. Dispose above only disposes components and the base form, so nothing
    ''' in the shown cleanup releases whatever this handle refers to.
    ''' </summary>
    Dim LicenseJob As IntPtr

    Dim oConfig As HyDrawCAD2024_Utility.Settings
    Dim appObj As Application
    Dim isInitialise As Boolean

    ''' <summary>
    ''' Shared, so one reference spans every FSettings instance. While it is set, the form it points
    ''' to stays reachable by the garbage collector even after that form closes.
    ''' </summary>
    Private Shared myInStance As FSettings
    Dim msgCaption As String

    ''' <summary>
    ''' An enum field starts as 0 of its type, not as a value read from settings, until it is
    ''' assigned.
    ''' </summary>
    Dim AppUnitType As HyDrawCAD2024_Utility.Settings.EnumUnitType

    ''' <summary>
    ''' Being Const, the value is fixed at compile time and is the same for every instance. Friend
    ''' exposes it to the rest of the assembly.
    ''' </summary>
    Friend Const SelectedBackColor As Integer = &H69D5F9


    ''' <summary>
    ''' Shared like myInStance, so it is set once for all instances and outlives any single form.
    ''' </summary>
    Private Shared resManager As VestLocalization.ResManager

    Private oReset As Boolean
    ''' <summary>
    ''' Nothing until created, so code that reads its rows has to run after it has been filled.
    ''' </summary>
    Private ModelProps As DataTable
End Class

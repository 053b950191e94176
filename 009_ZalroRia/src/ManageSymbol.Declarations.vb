Imports ObvaRia
Imports HyDrawCAD2024_Utility
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports TalvaBex
Imports CalvaTec

''' <summary>
''' Partial class of manage symbol which contains declaration part only
''' </summary>
''' <remarks></remarks>
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class ManageSymbol
    Inherits System.Windows.Forms.UserControl

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Private Shared SubSystemLibPath As String
    Private Shared HyDrawLicenceSerialNo As String
    Private Shared oSymbolProperty As ObvaRia.SymbolProperty
    Private Shared SelectedSymbolName As String
    Private Shared AskForSymbolInsertionPoint As Boolean
    ''' <summary>
    ''' Point3d is a structure, so this starts at the origin (0,0,0) rather than Nothing, and every
    ''' assignment stores a copy.
    ''' </summary>
    Private Shared SymbolInsertionPoint As Autodesk.AutoCAD.Geometry.Point3d
    Private Shared SelectedModelCode As String
    Private Shared SelectedSubSystemModelCode As String
    Private Applicationid As Integer
    Private oApplication As String
    ''' <summary>
    ''' Pi to fourteen decimal places; it differs from Math.PI by about 3.2e-15, so angles computed
    ''' with the two constants can disagree in the last digits.
    ''' </summary>
    Private Const PIVal As Double = 3.14159265358979
    ''' <summary>
    ''' Both search tables stay Nothing until assigned; reading Rows before that throws
    ''' NullReferenceException.
    ''' </summary>
    Private BaseSearchDataTable As System.Data.DataTable
    Private SubSysSearchDataTable As System.Data.DataTable
    Private DiskID As String
    ''' <summary>
    ''' Defaults to Keys.None (zero) until a key is stored.
    ''' </summary>
    Private KeyPressed As System.Windows.Forms.Keys
    Private InsertStatusMsg As String
    Private InsertSelectedStatusMsg As String
    ''' <summary>
    ''' Three command names joined by pipes; splitting on "|" yields HYDRAWOPTIONS, CONFIGCON and
    ''' INTERNETSETTINGS, and a space beside a pipe would become part of the neighbouring name after
    ''' the split.
    ''' </summary>
    Private Const OptionCommands As String = "HYDRAWOPTIONS|CONFIGCON|INTERNETSETTINGS"
    Private Shared dist As Double
    Private Shared oldPosition As Autodesk.AutoCAD.Geometry.Point3d
    Private SymbolsDataTable As System.Data.DataTable
    ''' <summary>
    ''' Nothing until sized with ReDim or assigned, so reading Length or an element before then
    ''' throws NullReferenceException.
    ''' </summary>
    Private CompTypeIDList() As Integer
    Private libSubsystemMenuData As TalvaBex.SymbolLibraryData
    Private SearchCriteriaSettings As CalvaTec.SearchCriteria
    Private mvarVESTOnlineDataSettings As TalvaBex.ManufacturersSettings
    Private PopulatedPropertiesCount As Integer
    Private PopulatedPropertiesCountSubSystem As Integer
    Private gph As System.Drawing.Graphics
    Private SelectedEntities() As Autodesk.AutoCAD.DatabaseServices.ObjectId
    Private mDroptarget As ManageSymbol.MyDropTarget
    Private DragSelectedNode As System.Windows.Forms.TreeNode
    ''' <summary>
    ''' Win32 tree-view message for setting extended styles; 4396 is 0x112C, TV_FIRST (0x1100) plus
    ''' 44.
    ''' </summary>
    Private Const TVM_SETEXTENDEDSTYLE As Integer = 4396
    ''' <summary>
    ''' Extended tree-view style that makes the control paint through an off-screen buffer, which
    ''' reduces flicker during redraws.
    ''' </summary>
    Private Const TVS_EX_DOUBLEBUFFER As Integer = 4

    ''' <summary>
    ''' Ansi selects the single-byte entry point; the IntPtr parameters and return value are pointer
    ''' sized, so one declaration serves both 32-bit and 64-bit processes.
    ''' </summary>
    Private Declare Ansi Function SendMessageA Lib "User32" Alias "SendMessageA" (ByVal hWnd As IntPtr, ByVal m As Integer, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As IntPtr
    ''' <summary>
    ''' Returns the handle of the window that previously had focus, or zero when the call fails.
    ''' </summary>
    Public Declare Ansi Function SetFocus Lib "user32" Alias "SetFocus" (ByVal hwnd As IntPtr) As IntPtr

    Private Shared IsSelectionAddedHandler As Boolean = False
    Private Shared TextSymbolReplace As String = String.Empty
    ''' <summary>
    ''' Separate from the instance field ClearingPortData; setting one leaves the other unchanged.
    ''' </summary>
    Private Shared ClearPortData As Boolean = False
    ''' <summary>
    ''' One flag for the whole process: once any instance sets it, every later instance sees it
    ''' already set.
    ''' </summary>
    Public Shared isInitialize As Boolean = False
    Private Shared PortText As String = String.Empty
    ''' <summary>
    ''' Typed String and starting as Nothing. VB's = operator treats Nothing and "" as equal, while
    ''' Is Nothing and String.Equals do not, so the comparison chosen decides whether an unset value
    ''' matches empty text.
    ''' </summary>
    Private Shared IsReplaceIncludedInPartList As String = Nothing
    Public Shared ComponentType As String = String.Empty
    Public Shared SearchedFrom As String = String.Empty
    Public Shared mvrDrawingName As String = String.Empty
    Public Shared strGifFilename As String = String.Empty
    Public Shared StrSymbolName As String = String.Empty
    Public Shared IsOpenForEdit As Boolean = False
    ''' <summary>
    ''' Starts at 0.0; Double division by zero yields Infinity or NaN instead of throwing, so a
    ''' value read before assignment spreads silently through any arithmetic.
    ''' </summary>
    Public Shared Scalefactor As Double = 0.0

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally block guarantees the base control still releases its window handle even if
        ' disposing a component throws.
        Try
            ' disposing is False when called from the finalizer, where other managed objects may
            ' already be finalized, so components is touched only on an explicit Dispose. It stays
            ' Nothing when no component needing disposal was added.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class

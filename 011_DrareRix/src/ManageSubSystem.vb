Imports Autodesk.AutoCAD.Windows
Imports System.Drawing
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime
Imports System.IO
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Winforms = System.Windows.Forms
Imports TalvaBex
Imports HyDrawCAD2024_Utility
Imports HyDrawCAD_CommonFunction.Functions
Imports ObvaRia
Imports CalvaTec
Imports HyDrawCAD_PropertyManager.AddComponent
Imports System.Collections.Generic
Imports System.Data.SqlClient
Imports System.Data
Imports VestLocalization
Imports HyDrawCAD_PropertyManager

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class ManageSubSystem
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Container for the control's non-visual components, so that disposing the control can dispose
    ''' them as one group.
    ''' </summary>
    Private components As System.ComponentModel.IContainer
    Friend WithEvents CollapseToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ContextMenuLibrary As ContextMenuStrip
    Friend WithEvents EditSymbolToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents DeleteSymbolToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ShowInFolderToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ListViewExplorer As ListView
    Friend WithEvents tsbMoveDown As Button
    Friend WithEvents tsbMoveUp As Button
    Friend WithEvents BtnClear As Button
    Friend WithEvents BtnSearch As Button
    Friend WithEvents Panel4 As Panel
    Friend WithEvents LabelCompType As Label
    Friend WithEvents ComboCompSearch As ComboBox
    Friend WithEvents LabelModelCode As Label
    Friend WithEvents TxtModelCode As TextBox
    Friend WithEvents BtnExpand As Button
    Friend WithEvents LblDropSymbol As LinkLabel
    Friend WithEvents BtnAddSubSystem As Button
    Friend WithEvents Btn_Add As ToolStripButton
    Friend WithEvents AddToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents Panel3 As Panel
    Friend WithEvents ToolTip1 As ToolTip

    Private BaseDoc As Autodesk.AutoCAD.ApplicationServices.Document
#Region "Variable Declaration"
    ''' <summary>
    ''' Shared, so every instance of this panel reads and writes the same value. Setting it from one
    ''' panel changes it for all the others, and it outlives any single panel.
    ''' </summary>
    Private Shared symbolLibPath As String 'Complete symbol management & library folder path
    Private Shared SubSystemLibPath As String 'Complete symbol management & projects folder path
    Private Shared DrawingSettings As HyDrawCAD2024_Utility.Settings
    Private oUtility As HyDrawCAD2024_Utility.CUtility
    Private Shared HyDrawLicenceSerialNo As String
    Private Shared oSymbolProperty As SymbolProperty
    Private Shared SelectedSymbolName As String
    Private Shared AskForSymbolInsertionPoint As Boolean
    Private Shared SymbolInsertionPoint As Point3d
    ''' <summary>
    ''' Dim at class level declares a Private instance field, like the Private fields around it.
    ''' </summary>
    Dim MsgCaption As String
    Private Shared SelectedModelCode As String
    Private Shared SelectedSubSystemModelCode As String
    ''' <summary>
    ''' Public and Shared, so code outside this class can read or overwrite the current library name
    ''' without holding a panel instance.
    ''' </summary>
    Public Shared SelectedLibraryName As String
    Private Applicationid As Integer
    Private oApplication As String
    Private oCNodeData As CNodeData
    ''' <summary>
    ''' Pi to 15 significant digits (3.14159265358979), slightly below Math.PI (3.141592653589793).
    ''' Angles computed from it can therefore differ from Math.PI-based results in the last digits.
    ''' </summary>
    Private Const PIVal As Double = 3.14159265358979

    Private LibraryName As String
    Private BaseSearchDataTable As DataTable
    Private SubSysSearchDataTable As DataTable
    Private StartingRows As Integer
    Private OnlineComponentTypes As DataTable
    Private FPtMsgCaption As String
    Private SubscriptionStartDate As Date
    Private SubscriptionExpiryDate As Date
    Private DiskID As String
    Private KeyPressed As Keys
    Private oDocsManager As Autodesk.AutoCAD.ApplicationServices.DocumentCollection
    Private GaugePortParentSelected As BlockReference

    Dim InsertStatusMsg As String
    Dim InsertSelectedStatusMsg As String
    Private IsMidlleAligned As Boolean
    ''' <summary>
    ''' Three command names joined by '|' in one string. Splitting on '|' gives HYDRAWOPTIONS,
    ''' CONFIGCON and INTERNETSETTINGS.
    ''' </summary>
    Private Const OptionCommands As String = "HYDRAWOPTIONS|CONFIGCON|INTERNETSETTINGS"
    Private Shared resManager As VestLocalization.ResManager
#End Region
#Region "Dictionary Variables "
    ''' <summary>
    ''' Keyed by Point3d value, so lookups depend on the Equals and GetHashCode of the Point3d
    ''' structure, not on object identity. Adding two equal points throws on Add and overwrites on
    ''' indexer assignment.
    ''' </summary>
    Private Shared portsPositionDict As Dictionary(Of Point3d, String)
    Private Shared portsPositionList As List(Of Point3d)
    Private Shared polyLineList As Dictionary(Of ObjectId, String)
    Private Shared dist As Double
    Private Shared oldPosition As Point3d
#End Region
    Private SymbolsDataTable As DataTable
    ''' <summary>
    ''' Arrays declared without bounds are Nothing until assigned or ReDim'd, so reading Length or
    ''' an element before that throws.
    ''' </summary>
    Private CompTypeIDList() As Integer
    Private libSubsystemMenuData As SymbolLibraryData
    Private SearchCriteriaSettings As SearchCriteria
    Private mvarVESTOnlineDataSettings As ManufacturersSettings
    Private PopulatedPropertiesCount As Integer
    Private PopulatedPropertiesCountSubSystem As Integer
    Private gph As Graphics
    ''' <summary>
    ''' Nothing until filled, like the other unbounded arrays here. Code reading it must first check
    ''' that it has been assigned.
    ''' </summary>
    Private SelectedEntities() As ObjectId
    Public Shared LibraryID As Integer 'variable used in Version Compare
    Public Shared mvrFolderID As Integer 'variable used in Version Compare

    ''' <summary>
    ''' Drop target and window kept as fields so that the drag-and-drop registration stays
    ''' referenced for as long as the panel lives.
    ''' </summary>
    Private mDroptarget As MyDropTarget
    Private oWindow As Window
    ''' <summary>
    ''' Tree node remembered between drag events, so the node being dragged is still known when the
    ''' drop arrives.
    ''' </summary>
    Private DragSelectedNode As TreeNode
    Dim ParentNode As TreeNode

    ''' <summary>
    ''' A Shared event stores its subscribers statically. Handlers added from any instance stay
    ''' referenced, and keep their targets alive, until they are removed with RemoveHandler. It is
    ''' raised without an instance.
    ''' </summary>
    Public Shared Event LibraryChangedEvent As LibraryChangedEventEventHandler
#Region "   Declarations to Hide the node expand / collapse signs"

    ''' <summary>
    ''' The Win32 tree-view message base TV_FIRST (&amp;H1100) plus 44, which is
    ''' TVM_SETEXTENDEDSTYLE (&amp;H112C). Sent to a TreeView handle, it sets the control's extended
    ''' styles.
    ''' </summary>
    Const TVM_SETEXTENDEDSTYLE As Integer = &H1100 + 44
    ''' <summary>
    ''' The TVS_EX_DOUBLEBUFFER extended style. When set with TVM_SETEXTENDEDSTYLE, the tree view
    ''' paints through an off-screen buffer, which reduces flicker while nodes are added or
    ''' expanded.
    ''' </summary>
    Const TVS_EX_DOUBLEBUFFER As Integer = &H4
    ''' <summary>
    ''' The ANSI SendMessage entry point from user32. IntPtr is used for the handle, wParam, lParam
    ''' and result, so the same declaration is pointer-sized on both 32-bit and 64-bit AutoCAD. For
    ''' TVM_SETEXTENDEDSTYLE, wParam is the mask of styles to change and lParam is their new values.
    ''' </summary>
    Private Declare Function SendMessageA Lib "User32" (ByVal hWnd As IntPtr, ByVal m As Integer, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As IntPtr

#End Region
#Region "Function"
    ''' <summary>
    ''' The Win32 SetFocus call. It gives keyboard focus to the window with the given handle and
    ''' returns the handle that had focus before, or zero on failure. It must be called on the
    ''' thread that owns that window.
    ''' </summary>
    Public Declare Function SetFocus Lib "user32" (ByVal hwnd As IntPtr) As IntPtr
#End Region

#Region "Form Events Declared For Add and Edit"
#End Region
End Class

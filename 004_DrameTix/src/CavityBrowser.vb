Option Explicit On
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Colors
Imports System.Collections.ObjectModel
Imports System.Windows.Forms.VisualStyles
Imports Microsoft.VisualBasic.ControlChars
Imports System.Security.Cryptography
Imports VelviNex
Imports VestLocalization
Imports HyDrawSystem
Imports IxmeMex
Imports System.Text

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class CavityBrowser
    Inherits System.Windows.Forms.UserControl

    'Required by the Control Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents cmdInsert As System.Windows.Forms.Button
    ''' <summary>
    ''' This field is not declared WithEvents, so no Handles clause can bind to it. A ColorDialog
    ''' reports the picked colour in its Color property only after ShowDialog returns OK.
    ''' </summary>
    Public CommonDialog1Color As System.Windows.Forms.ColorDialog
    Friend WithEvents BrowserImageList As ImageList
    Friend WithEvents mnu_CavityExplorer As ToolStripMenuItem
    Friend WithEvents mnu_ConnectivityExplorer As ToolStripMenuItem
    Friend WithEvents mnu_Explorer As ToolStripMenuItem
    Friend WithEvents mnu_ShowSelectedCavity As ToolStripMenuItem
    Friend WithEvents mnu_restorecolor As ToolStripMenuItem
    Friend WithEvents mnu_SepE As ToolStripSeparator
    Friend WithEvents mnu_EditNetName As ToolStripMenuItem
    Friend WithEvents mnu_EditCavity As ToolStripMenuItem
    Friend WithEvents mnu_StretchCavity As ToolStripMenuItem
    Friend WithEvents mnu_MoveCavity As ToolStripMenuItem
    Friend WithEvents mnu_SepM As ToolStripSeparator
    Friend WithEvents mnu_DeleteCavity As ToolStripMenuItem
    Friend WithEvents mnu_SuppressCavity As ToolStripMenuItem
    Friend WithEvents mnu_rotatefootprint As ToolStripMenuItem
    Friend WithEvents mnu_popup As ToolStripMenuItem
    Friend WithEvents mnu_ShowonlythisNet As ToolStripMenuItem
    Friend WithEvents mnu_ShowAllNets As ToolStripMenuItem
    Friend WithEvents mnu_HideAllNets As ToolStripMenuItem
    Friend WithEvents mnu_EditFlow As ToolStripMenuItem
    Friend WithEvents mnu_ChangePressure As ToolStripMenuItem
    Friend WithEvents mnu_Sep1 As ToolStripSeparator
    Friend WithEvents mnu_ChangeNetColor As ToolStripMenuItem
    Friend WithEvents mnu_ModifyNet As ToolStripMenuItem
    Friend WithEvents mnu_ShowthisNet As ToolStripMenuItem
    Friend WithEvents mnu_HidethisNet As ToolStripMenuItem
    Friend WithEvents mnu_Sep2 As ToolStripMenuItem
    ''' <summary>
    ''' Every menu item above is a ToolStripMenuItem, so it can sit under this MenuStrip or under
    ''' either ContextMenuStrip below.
    ''' </summary>
    Friend WithEvents PopupMenu As MenuStrip
    Friend WithEvents mnu_CreateEditBlock As ToolStripMenuItem
    Friend WithEvents mnu_SuppressAll As ToolStripMenuItem
    Friend WithEvents mnu_FlushAll As ToolStripMenuItem
    Friend WithEvents mnu_GroupCavityByFace As ToolStripMenuItem
    Friend WithEvents mnu_ShowEngraved As ToolStripMenuItem
    Friend WithEvents DataGridViewTextBoxColumn3 As DataGridViewTextBoxColumn
    ''' <summary>
    ''' A value in a cell of a DataGridViewComboBoxColumn must match one of the column's Items or
    ''' DataSource entries. Otherwise the grid raises its DataError event when the cell is formatted
    ''' or painted.
    ''' </summary>
    Friend WithEvents PreferaedFace As DataGridViewComboBoxColumn

    ''' <summary>
    ''' SetParent makes hWndNewParent the parent window of hWndChild. It returns the previous parent
    ''' handle, or zero on failure. Because SetLastError is True, Marshal.GetLastWin32Error returns
    ''' the failure code. ExactSpelling makes the entry point exactly "SetParent", with no A or W
    ''' suffix; the call passes no strings, so the character set has no effect.
    ''' </summary>
    <Runtime.InteropServices.DllImport("user32", CharSet:=Runtime.InteropServices.CharSet.Ansi, SetLastError:=True, ExactSpelling:=True)> _
    Private Shared Function SetParent(ByVal hWndChild As Integer, ByVal hWndNewParent As Integer) As Integer
    End Function
    ''' <summary>
    ''' Object fields such as this one stay Nothing until assigned, so any reader has to allow for
    ''' Nothing before first use.
    ''' </summary>
    Dim CavitiesDetailsTable As DataTable
    Dim hydSysComp As Components
    Dim hydSysPort As Ports
    Dim hydSysOrifice As Components
    ''' <summary>
    ''' This constant and DIALOGBOXCAPTION hold the same text, so a message box titled with either
    ''' one shows the same caption.
    ''' </summary>
    Private Const CavityLimitMsgTitle As String = "HyDraw"
    Private Const DIALOGBOXCAPTION As String = "HyDraw"
    Private Const QMUserDataAppName As String = "QuickManifoldsProperties"
    Private Const QMsymbolDataAppName As String = "QMProperties"
    Dim oManifoldNode As TreeNode
    Dim oFootprintNode As TreeNode
    Dim oParentCavityNode As TreeNode
    Dim oConnectionNode As TreeNode
    Dim oPortNode As TreeNode
    ''' <summary>
    ''' Boolean fields start as False until some code sets them.
    ''' </summary>
    Dim IsHWLockPresent As Boolean
    Dim IsMsgShown As Boolean
    Dim AccessCode As String
    Dim IsCavityBrowser As Boolean
    ''' <summary>
    ''' A VB Collection is 1-based: its first item is at index 1, not 0.
    ''' </summary>
    Dim oSelectedNodes As Collection
    Dim oScreenGraphics As Graphics
    Dim MountingHoleCavityName As String
    Dim BrowserGroupByFace As Boolean
    ''' <summary>
    ''' The array is Nothing until it is assigned or ReDim'd, so its length can't be read before
    ''' that.
    ''' </summary>
    Dim SelectedCavityColl() As Cavity
    Dim CavityLibraryNameColl As Collection
    ''' <summary>
    ''' Being Friend Const, this text is fixed when the code is compiled and can be read by any code
    ''' in the same assembly.
    ''' </summary>
    Friend Const SearchMessage As String = "Enter Name to Search..."
    Public strLibraryPath As String
    Public strDesignUnit As String
    Dim FirstTimeLoad As Boolean
    Dim SelectedCavityFeature As Object
    Dim StrFaceSelect As String
    Dim oselectedRowIndex As Integer
    Dim oSelectedColumnIndex As Integer

    'Horizontal Interface Specific variable
    Dim objManifoldHI As Manifold
    Dim NetLists As HyDrawCAD_NetList.NetLists
    ''' <summary>
    ''' This array is also unsized, and so Nothing, until it is ReDim'd or assigned.
    ''' </summary>
    Dim cavityCollHI() As String
    Dim EmbossTextCollHI As Collection
    Dim CavitiesCollection As Collection
    Public VirtualDesign As Boolean
    ''' <summary>
    ''' Integer fields start at 0 until assigned.
    ''' </summary>
    Dim XDrillIndex As Integer
    Private LocOffsetX As Integer
    Private LocOffsetY As Integer
    Private ColumnNumber As Integer
    Private RowNumber As Integer
    Private SelectedDatagrid As DataGridView
    Dim UsedNetsColl As Collection
    'Form loaded variable
    ''' <summary>
    ''' Like the other Collections here, this stays Nothing until an instance is created; calling
    ''' Add or Count before then throws NullReferenceException.
    ''' </summary>
    Private CavityNetInfoColl As Collection
    Private ModelCavNetInfoColl As Collection
    Private NetTypeCollectionHI As Collection
    Private SelectedNode As TreeNode

    ''' <summary>
    ''' Because the field is Shared, one ResManager is used by every CavityBrowser instance in the
    ''' process. Whatever it is set to by one panel is seen by all the others.
    ''' </summary>
    Private Shared resManager As VestLocalization.ResManager
    Dim MDToolsLibraryPath As String
    Private oManifoldDataInterface As HyDrawCAD_ManifoldInterface.ManifoldInterface
    ''' <summary>
    ''' This field and docmanager below have the same type, but only docmanager is declared
    ''' WithEvents. Only docmanager can therefore take Handles clauses for DocumentCollection
    ''' events.
    ''' </summary>
    Private oDocsManager As Autodesk.AutoCAD.ApplicationServices.DocumentCollection

    ''' <summary>
    ''' UTF8Encoding turns strings into bytes and bytes back into strings through GetBytes and
    ''' GetString.
    ''' </summary>
    Dim enc As System.Text.UTF8Encoding
    ''' <summary>
    ''' An ICryptoTransform has state. Its CanReuseTransform property tells whether the same
    ''' instance can be used again after TransformFinalBlock has been called.
    ''' </summary>
    Dim decryptor As ICryptoTransform

End Class

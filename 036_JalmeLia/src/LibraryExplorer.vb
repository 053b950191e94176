Imports System.ComponentModel

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class LibraryExplorer
    Inherits System.Windows.Forms.UserControl

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' A BackgroundWorker runs DoWork on a thread-pool thread, where controls must not be
    ''' touched; ProgressChanged and RunWorkerCompleted come back on the UI thread when the
    ''' worker was started from it. Calling RunWorkerAsync while IsBusy is True throws
    ''' InvalidOperationException.
    ''' </summary>
    Private WithEvents BackgroundWorker1 As System.ComponentModel.BackgroundWorker
    ''' <summary>
    ''' This second worker is independent of BackgroundWorker1, so both may run at once and any
    ''' shared fields they touch are reached from two threads.
    ''' </summary>
    Private WithEvents BgBringCompTypeTable As System.ComponentModel.BackgroundWorker
    Friend WithEvents CombCompType As ComboBox
    Friend WithEvents CombCompGroup As ComboBox
    Friend WithEvents CheckedComboBoxManufacturer As VESTCheckComboBox.CheckedComboBox
    Friend WithEvents TextModelCode As TextBox
    Friend WithEvents cmbApplication As ComboBox
    Friend WithEvents lblManufacturer As Label
    Friend WithEvents LblCompGroup As Label
    Friend WithEvents LblCompType As Label
    Friend WithEvents LblModelCode As Label
    Friend WithEvents Label2 As Label
    Friend WithEvents Panel30 As Panel
    Friend WithEvents RbtMC As RadioButton
    Friend WithEvents RbtLocalDB As RadioButton
    Friend WithEvents PanelSearchButton As Panel
    Friend WithEvents BtnSearch As Button
    Friend WithEvents BtnClear As Button

    ''' <summary>
    ''' Shared fields belong to the type, not to one panel, so every LibraryExplorer in the
    ''' process reads and writes the same values. Until they are assigned, numbers are 0,
    ''' Booleans are False and references are Nothing.
    ''' </summary>
    Private Shared curNodeId As Integer
    ''' <summary>
    ''' As a Byte, cutSymbol holds only 0 to 255; with VB's default overflow checking, assigning
    ''' 256 throws OverflowException instead of wrapping to 0.
    ''' </summary>
    Private Shared cutSymbol As Byte

    Private Shared isLibraryChanged As Boolean


    Private Shared prevODataLayer As TalvaBex.SymbolLibraryData
    Private Shared fileList As List(Of String)
    Private Shared drawingData As DataTable
    ''' <summary>
    ''' A VB Collection is indexed from 1, not 0, treats string keys without regard to case, and
    ''' throws ArgumentException when an item is added under a key it already holds.
    ''' </summary>
    Private Shared dwgsList As Collection
    ''' <summary>
    ''' Reading a missing key through the indexer throws KeyNotFoundException and Add with an
    ''' existing key throws ArgumentException, while assigning through the indexer overwrites,
    ''' so TryGetValue or ContainsKey decides which path is taken.
    ''' </summary>
    Private Shared SymbolDictionry As Dictionary(Of String, Boolean)

    ''' <summary>
    ''' The dictionary holds Image objects but never disposes them itself, so removing or
    ''' replacing an entry leaves the old image's resources alive until something disposes it.
    ''' </summary>
    Public Shared itemIndxNImage As Dictionary(Of Integer, Image)

    ''' <summary>
    ''' The fields ending in subsys mirror the component-library state one to one (node id,
    ''' copied symbols, images, drawing list, cut and ctrl flags), so the subsystem tree keeps
    ''' its own state and changes to one set never affect the other.
    ''' </summary>
    Private Shared curNodeIdsubsys As Integer

    Public Shared itemIndxNImagesubsys As Dictionary(Of Integer, Image)

    Private Shared dwgsListsubsys As Collection
    Private Shared SymbolDictionrysubsys As Dictionary(Of String, Boolean)

    Private Shared prevODataLayersubsys As TalvaBex.SymbolLibraryData
    Private Shared fileListsubsys As List(Of String)
    Private Shared drawingDatasubsys As DataTable

    Private Shared isLibraryChangedsubsys As Boolean
    Private Shared cutSymbolsubsys As Byte

    ''' <summary>
    ''' olderlibrary is per instance, unlike the shared library flags beside it, so each panel
    ''' keeps its own value.
    ''' </summary>
    Private olderlibrary As Boolean

    ''' <summary>
    ''' Because this is WithEvents, assigning another Document detaches the Handles-bound
    ''' methods from the old document and attaches them to the new one, and assigning Nothing
    ''' detaches them all.
    ''' </summary>
    Public WithEvents oActiveDocument As Autodesk.AutoCAD.ApplicationServices.Document

#Region "Variables"
    Public Shared symbolLibPath As String
    Private Shared SubSystemLibPath As String

    Private Shared DrawingSettings As HyDrawCAD2024_Utility.Settings
    Private oUtility As HyDrawCAD2024_Utility.CUtility
    Private Shared HyDrawLicenceSerialNo As String

    Private Shared oSymbolProperty As ObvaRia.SymbolProperty

    Private Shared oPortSizeList As CPortSizeList
    Private Shared SelectedSymbolName As String
    Private Shared ExternalPortSymbolName As String
    Private Shared AskForSymbolInsertionPoint As Boolean
    ''' <summary>
    ''' Point3d is a structure, so before any assignment this is the origin (0, 0, 0) rather
    ''' than Nothing; AskForSymbolInsertionPoint tells whether a stored point is meant to be
    ''' used.
    ''' </summary>
    Private Shared SymbolInsertionPoint As Autodesk.AutoCAD.Geometry.Point3d
    Private MsgCaption As String
    Private Shared SelectedModelCode As String
    Private Shared SelectedSubSystemModelCode As String
    Private Shared SelectedLibraryName As String

    Private Shared ExternalPortOpPressure As String
    Private Shared ExternalPortFlow As String

    Private Applicationid As Integer
    Private oApplication As String

    Private oCNodeData As CNodeData

    ''' <summary>
    ''' Pi written to 14 decimal places; for example 90 * PIVal / 180 gives about 1.5707963
    ''' radians.
    ''' </summary>
    Private Const PIVal As Double = 3.14159265358979

    Private LibraryName As String

    Private BaseSearchDataTable As DataTable
    Private SubSysSearchDataTable As DataTable
    Private StartingRows As Integer

    Private OnlineComponentTypes As DataTable

    Private FPtMsgCaption As String
    ''' <summary>
    ''' Date is a structure, so these fields hold Date.MinValue until assigned rather than
    ''' Nothing.
    ''' </summary>
    Private SubscriptionStartDate As Date
    Private SubscriptionExpiryDate As Date
    Private DiskID As String

    ''' <summary>
    ''' Keys is a flags enumeration, so one value can carry a key and its modifiers, for example
    ''' Keys.Control Or Keys.C; masking with Keys.KeyCode leaves only the C part for comparison.
    ''' </summary>
    Private KeyPressed As Keys

    Private oDocsManager As Autodesk.AutoCAD.ApplicationServices.DocumentCollection
    Private GaugePortParentSelected As Autodesk.AutoCAD.DatabaseServices.BlockReference
    Private InsertStatusMsg As String
    Private InsertSelectedStatusMsg As String
    ''' <summary>
    ''' Splitting this on the pipe gives three command names in upper case; comparing with those
    ''' entries matches whole names, while a substring test on the joined text would also match
    ''' a fragment such as CONFIG.
    ''' </summary>
    Private Const OptionCommands As String = "HYDRAWOPTIONS|CONFIGCON|INTERNETSETTINGS"
    Private Shared resManager As VestLocalization.ResManager
    ''' <summary>
    ''' Keys are Point3d values, so a lookup succeeds only when Point3d's equality treats the
    ''' given point as equal to a stored one; portsPositionList holds points of the same type as
    ''' a plain list, in insertion order.
    ''' </summary>
    Private Shared portsPositionDict As Dictionary(Of Autodesk.AutoCAD.Geometry.Point3d, String)
    Private Shared portsPositionList As List(Of Autodesk.AutoCAD.Geometry.Point3d)
    ''' <summary>
    ''' polyLineList is a dictionary keyed by ObjectId, not a list, so each entity maps to one
    ''' String and its ids share the session-bound lifetime of ObjectIds.
    ''' </summary>
    Private Shared polyLineList As Dictionary(Of Autodesk.AutoCAD.DatabaseServices.ObjectId, String)

    Private Shared dist As Double
    Private Shared oldPosition As Autodesk.AutoCAD.Geometry.Point3d
    Public Shared SymRotAngle As Double
    Private SymbolsDataTable As DataTable
    ''' <summary>
    ''' The array is Nothing until assigned, and once allocated its length is fixed, so growing
    ''' it needs ReDim Preserve or a new array.
    ''' </summary>
    Private CompTypeIDList As Integer()
    Private oFPTUnitCol As Dictionary(Of String, String)

    Private libMenuData As TalvaBex.SymbolLibraryData
    Private libSubsystemMenuData As TalvaBex.SymbolLibraryData
    ''' <summary>
    ''' Despite the Is prefix this is a String, not a Boolean, so comparisons on it are text
    ''' comparisons.
    ''' </summary>
    Private Shared IsReplaceIncludedInPartList As String

    Private IsModelCodeSearch As Boolean

    Private SearchCriteriaSettings As CalvaTec.SearchCriteria

    Private mvarVESTOnlineDataSettings As TalvaBex.ManufacturersSettings
    Private PopulatedPropertiesCount As Integer
    Private PopulatedPropertiesCountSubSystem As Integer
    Private IsLinkedSymbolPopulate As Boolean
    Private ModelFamilyTable As DataTable
    Private FPTComponentType As DataTable
    Private FPTComponentGroup As DataTable
    Private LinkedSymbolTableClick As Boolean
    Private FPTComponentsFetched As Boolean
    ''' <summary>
    ''' The Win32 tree-view message to set extended styles, &amp;H1100 + 44 = &amp;H112C (4396);
    ''' sending it with TVS_EX_DOUBLEBUFFER as both the wParam mask and the lParam value turns
    ''' on double-buffered painting for a tree view.
    ''' </summary>
    Private Const TVM_SETEXTENDEDSTYLE As Integer = &H1100 + 44
    Private Const TVS_EX_DOUBLEBUFFER As Integer = &H4
    ''' <summary>
    ''' Shared events are subscribed at type level with AddHandler, without any instance; a
    ''' handler stays attached for the life of the process until RemoveHandler is called, and
    ''' every instance raises to the same subscribers.
    ''' </summary>
    Public Shared Event ShowLinkedSymbolClicked As ShowLinkedSymbolClickedEventHandler

    Public Shared Event EditLinkedSymbolClicked As EditLinkedSymbolClickedEventHandler

    Public Shared Event EditMode As EditModeEventHandler

    ''' <summary>
    ''' Public Shared folder ids are visible to other code and shared by all instances, unlike
    ''' curNodeId and curNodeIdsubsys, which are Private.
    ''' </summary>
    Public Shared mvrComponentFolderID As Integer
    Public Shared mvrSubsystemFolderID As Integer
    Private DragSelectedNode As TreeNode
    ''' <summary>
    ''' BlockEditorTabID and SymbolEditorTabID are Nothing until created, so Add or Contains on
    ''' them before then throws NullReferenceException.
    ''' </summary>
    Private BlockEditorTabID As List(Of String)

    Private SymbolEditorTabID As List(Of String)

    Private RowSelectedProgramatically As Boolean

    Private DataComponent As TalvaBex.ComponentData

    Private HydGenData As TalvaBex.HyDrawGenData
    ''' <summary>
    ''' An ElementHost places a WPF element inside Windows Forms through its Child property;
    ''' elementHost and elementHostSub each host their own element, and
    ''' SearchAndNavigatorCompType and SearchAndNavigatorSubsystem are separate Navigator
    ''' instances.
    ''' </summary>
    Private elementHost As System.Windows.Forms.Integration.ElementHost
    Private elementHostSub As System.Windows.Forms.Integration.ElementHost
    Private SearchAndNavigatorCompType As SearchBarAndNavigator.Navigator
    Private SearchAndNavigatorSubsystem As SearchBarAndNavigator.Navigator
    ''' <summary>
    ''' A Public Shared array can have its elements changed by any caller even when the field
    ''' itself is not reassigned.
    ''' </summary>
    Public Shared LinkedSymbolManufacturs As String()
#End Region
#Region "OEMDefinition"
    Private OEMCompType As DataTable
    Private OEMCompGroup As DataTable
    Private OEMManufacturerCombobox As ComboBox
    Private IsLastOEMmanufacturer As String
    Private NoExceptionCheckForDWGDownload As Boolean
    Private OEMApplicationID As Integer
    Private OEMstrSymbolType As String
    Private OEMPageWComp As DataTable
    Private OEMMenuTable As DataTable

#End Region

    Private splitContainerPortHeight As Integer

    ''' <summary>
    ''' Declared against the ANSI entry point; wParam and lParam are IntPtr, so integer
    ''' arguments such as TVS_EX_DOUBLEBUFFER are wrapped with New IntPtr before the call.
    ''' </summary>
    Private Declare Function SendMessageA Lib "User32" (hWnd As IntPtr, m As Integer, wParam As IntPtr, lParam As IntPtr) As IntPtr
    ''' <summary>
    ''' SetFocus returns the handle of the window that had the focus before, or IntPtr.Zero when
    ''' the call fails.
    ''' </summary>
    Public Declare Function SetFocus Lib "user32" (hwnd As IntPtr) As IntPtr

End Class

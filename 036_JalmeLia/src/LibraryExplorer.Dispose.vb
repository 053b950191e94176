Imports System.Runtime.Caching
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports TalvaBex

Partial Public Class LibraryExplorer
    Inherits System.Windows.Forms.UserControl

    'LibraryExplorer overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Try/Finally makes sure the base class Dispose still runs even if disposing the
        ' component container throws.
        Try
            ' Managed components are released only when disposing is True, meaning Dispose was
            ' called from code. It is skipped when components is Nothing, which is the case if
            ' the designer added no components.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' The same disposing flag is passed on so the base UserControl releases its own
            ' handle and resources.
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer

    ''' <summary>
    ''' Every field below is Shared, so all panel instances in the process use one copy, and the
    ''' values survive after a panel is disposed.
    ''' </summary>
    Private Shared ctrlKeyDown As Boolean = False
    Private Shared cutSymbolSelected As Boolean = False
    ''' <summary>
    ''' These dictionaries are Public as well as Shared, so any code can add or remove entries
    ''' and every panel sees the change.
    ''' </summary>
    Public Shared copiedSymbolsGif As Dictionary(Of String, DataTable) = New Dictionary(Of String, DataTable)()
    Public Shared copiedSymbolsGifsubsys As Dictionary(Of String, DataTable) = New Dictionary(Of String, DataTable)()
    Private Shared cutSymbolSelectedsubsys As Boolean = False
    Private Shared ctrlKeyDownsubsys As Boolean = False
    Private Shared IsSelectionAddedHandler As Boolean = False
    Private Shared IsUserOnlineData As Boolean = False
    Private Shared TextSymbolReplace As String = String.Empty
    Private Shared TextSubSystemReplace As String = String.Empty
    Private Shared AcceIDSymbolReplace As String = String.Empty
    ''' <summary>
    ''' Starts as the default ObjectId value.
    ''' </summary>
    Private Shared ReplaceSymbolObjectId As ObjectId = New ObjectId()
    Private Shared ReplaceSubSystemObjectId As ObjectId = New ObjectId()
    Private Shared IsSubSystem As Boolean = False
    Private Shared IsLocalComponentData As Boolean = False
    ''' <summary>
    ''' Starts as a literal question mark rather than an empty string like its neighbours, so an
    ''' emptiness check will not treat the initial value as blank.
    ''' </summary>
    Private Shared ExternalPortItemID As String = "?"
    Private Shared ClearPortData As Boolean = False
    Public Shared isInitialize As Boolean = False
    Public Shared oLibraryID As Integer = 0
    ''' <summary>
    ''' Point3d is a structure, so each position stored here is a copy and changing a read-out
    ''' value does not change the dictionary entry.
    ''' </summary>
    Private Shared PortPosDict As Dictionary(Of String, Point3d) = New Dictionary(Of String, Point3d)()
    Private Shared PortAlignmentDict As Dictionary(Of String, String) = New Dictionary(Of String, String)()
    Private Shared PortLeftRightDict As Dictionary(Of String, String) = New Dictionary(Of String, String)()
    Private Shared PortTopBottomDict As Dictionary(Of String, String) = New Dictionary(Of String, String)()
    Private Shared PortText As String = String.Empty
    Private Shared Pos As String = String.Empty
    Private Shared PosTopBottom As String = String.Empty
    Private Shared PortAlignment As String = String.Empty
    Private Shared PortAlignmentPrevious As String = String.Empty
    Private Shared PortTextPrevious As String = String.Empty
    Private Shared PosPrevious As String = String.Empty
    Private Shared PosTopBottomPrevious As String = String.Empty
    Private Shared Alignment As String = String.Empty
    ''' <summary>
    ''' Starts at Point3d.Origin, the point (0, 0, 0).
    ''' </summary>
    Private Shared ReplaceOldItemIdCenter As Point3d = Point3d.Origin
    Public Shared SymFlipVert As Boolean = False
    Public Shared SymFlipHorz As Boolean = False
    Public Shared SymRot As Boolean = False
    Public Shared SymRotationCount As Integer = 0
    Public Shared ComponentTypeSymbol As String = ""
    Public Shared ComponentTypeSubSystem As String = ""
    Public Shared ImagePopulated As Boolean = False
    Public Shared ChildLibrary As Boolean = False
    ''' <summary>
    ''' ReadOnly means this cache object can never be swapped out. It is created once when the
    ''' class is first used and is not released by the Dispose above.
    ''' </summary>
    Private Shared ReadOnly AdvCache As MemoryCache = New MemoryCache("SearchCache")
    Private Shared IsOEMInsertSymbol As Boolean = False
    Public Shared OEMLibList As OEMLibraryList = New OEMLibraryList(False, False, True)
    ''' <summary>
    ''' Not ReadOnly, unlike the search cache, so code may assign a new MemoryCache here.
    ''' </summary>
    Private Shared Cache As MemoryCache = New MemoryCache("ImageCache")
    Public Shared hydrawOEMServices As OEMComponentDataService = New OEMComponentDataService()
    Private Shared isLocalDB As Boolean = False
End Class

' Manages one symbol library's menu file and reads a second file, the component library, for names
' and IDs. The menu file holds a folder tree in MenuData, where NodeOrder ranks siblings and
' ParentID 0 marks the top, and the symbols filed under its nodes in SymbolData. Adding or editing
' a symbol turns a component type and application name into IDs, or IDs into names, from the
' component library, and stores both in SymbolData. On the first successful open in a process, the
' menu file gets any of the SymbolData columns the symbol queries select that it lacks.
Imports HyDrawCAD2024_Utility
''' <summary>
''' One symbol library's menu file (the path given, e.g. SymbolLibraryPath\Hydraulic
''' Symbols\MenuData\HydraulicGenericData.mdb): the folder tree (MenuData: NodeID, NodeName,
''' ParentID) and the symbols filed in it (SymbolData). Component types and applications named by
''' a symbol are looked up in the component library of the data path.
''' </summary>
Public Class LibrariesData
    Implements IDisposable
    ''' <summary>
    ''' The menu file; every query of the tree and of the symbols runs here.
    ''' </summary>
    Private oConn As HyDrawDataBase
    ''' <summary>
    ''' The component library at DataPath\LibraryName, used only for the Applications and
    ''' ComponentType lookups.
    ''' </summary>
    Private oLibrary As HyDrawDataBase
    ''' <summary>
    ''' A shared column list, so every symbol query returns the same columns in the same order.
    ''' </summary>
    Private Const SymbolColumns As String = "SELECT SymbolID, DrawingName, NodeID, Path, ApplicationID, ComponentTypeID, ComponentType, SymbolType, IsStackable, DateCreated, DateModified, DisplayOrder, VESTModified, ModifiedBy FROM SymbolData "

    ''' <summary>False until a menu file has been given the SymbolData columns it lacks (once a session).</summary>
    Public Shared IsDisplayOrderChecked As Boolean

    Public Sub New(ByVal LibraryPath As String, ByVal DataPath As String, ByVal oUtility As CUtility)
        oConn = New HyDrawDataBase(LibraryPath)
        oLibrary = New HyDrawDataBase(DataPath & "\" & oUtility.LibraryName)
        ' The shared flag makes this run for the first menu file that opens in the process. It is
        ' set only after the columns are added, and a failed open leaves it False for the next
        ' instance.
        If Not IsDisplayOrderChecked AndAlso Not oConn.ErrorInDataConnection Then
            CheckMissingColumnAndInsertNew()
            IsDisplayOrderChecked = True
        End If
    End Sub

    Public ReadOnly Property ErrorInDataConnection() As Boolean
        Get
            Return oConn.ErrorInDataConnection
        End Get
    End Property

    Public Sub Dispose() Implements IDisposable.Dispose
        oConn.Dispose()
        oLibrary.Dispose()
    End Sub

    Private Function Number(ByVal Sql As String, ParamArray Values() As Object) As Integer
        ' Scalar gives Nothing for no row or a NULL; that becomes 0, which the ID and count
        ' lookups below read as not found.
        Return CInt(If(oConn.Scalar(Sql, Values), 0))
    End Function

#Region "Menu tree"
    Public Function GetMenuData() As DataTable
        ' Sorting by ParentID and then NodeOrder keeps each folder's children together in display
        ' order; NodeID breaks ties.
        Return oConn.Table("SELECT NodeID, NodeName, ParentID, NodeOrder FROM MenuData ORDER BY ParentID, NodeOrder, NodeID")
    End Function

    Public Function GetMenuItemID(ByVal ParentNodeID As Integer, ByVal NodeName As String) As Integer
        Return Number("SELECT NodeID FROM MenuData WHERE ParentID=@p0 AND NodeName=@p1", ParentNodeID, NodeName)
    End Function

    Public Function IsMenuItemExist(ByVal ParentNodeID As Integer, ByVal NodeName As String) As Boolean
        ' A name with no matching sibling gives ID 0, so 0 means absent.
        Return GetMenuItemID(ParentNodeID, NodeName) > 0
    End Function

    ''' <summary>Whether another node (not NodeID) of the parent has the name.</summary>
    Public Function IsMenuItemExist(ByVal ParentNodeID As Integer, ByVal NodeID As Integer, ByVal NodeName As String) As Boolean
        Return Number("SELECT COUNT(*) FROM MenuData WHERE ParentID=@p0 AND NodeName=@p1 AND NodeID<>@p2", ParentNodeID, NodeName, NodeID) > 0
    End Function

    Public Function AddMenuItem(ByVal ParentNodeID As Integer, ByVal NodeName As String) As Boolean
        ' NodeName is @p1 and the parent is @p0. NodeOrder is one past the largest among the new
        ' node's siblings, or 1 for a first child; example: sibling orders 1, 2 and 5 give 6.
        ' NodeID is left to the table.
        Return oConn.Exec("INSERT INTO MenuData(NodeName, ParentID, NodeOrder) VALUES(@p1,@p0,(SELECT IFNULL(MAX(NodeOrder),0)+1 FROM MenuData WHERE ParentID=@p0))", ParentNodeID, NodeName) = 1
    End Function

    Public Function EditMenuItem(ByVal NodeID As Integer, ByVal NodeName As String) As Boolean
        ' True only when exactly one row changed, so an unknown ID gives False. Sibling names are
        ' not checked here; the three-argument IsMenuItemExist answers that.
        Return oConn.Exec("UPDATE MenuData SET NodeName=@p1 WHERE NodeID=@p0", NodeID, NodeName) = 1
    End Function

    Public Sub ChangeParentFolder(ByVal NewParentID As String, ByVal NodeID As String)
        ' CInt throws on non-numeric text. The node keeps its NodeOrder, which now ranks it among
        ' the new parent's children.
        oConn.Exec("UPDATE MenuData SET ParentID=@p0 WHERE NodeID=@p1", CInt(NewParentID), CInt(NodeID))
    End Sub

    ''' <summary>Swaps the places of two nodes among their siblings.</summary>
    Public Sub ChangeNodeOrder(ByVal FirstNodeID As Integer, ByVal SecondNodeID As Integer)
        ' Both orders are read before either is written, so each update gets the other node's old
        ' value; example: orders 3 and 5 become 5 and 3. A missing node reads as 0.
        Dim First As Integer = Number("SELECT NodeOrder FROM MenuData WHERE NodeID=@p0", FirstNodeID)
        Dim Second As Integer = Number("SELECT NodeOrder FROM MenuData WHERE NodeID=@p0", SecondNodeID)
        oConn.Exec("UPDATE MenuData SET NodeOrder=@p1 WHERE NodeID=@p0", FirstNodeID, Second)
        oConn.Exec("UPDATE MenuData SET NodeOrder=@p1 WHERE NodeID=@p0", SecondNodeID, First)
    End Sub

    Public Function UpdateNodeId(ByVal NewNodeID As Integer, ByVal OldNodeID As Integer) As Boolean
        ' Moves every symbol of the old node to the new one; the result is True whatever the row
        ' count.
        oConn.Exec("UPDATE SymbolData SET NodeID=@p0 WHERE NodeID=@p1", NewNodeID, OldNodeID)
        Return True
    End Function

    ''' <summary>Deletes the folder, its sub-folders, their symbols and the symbols' drawing files under SymbolLibraryPath.</summary>
    Public Sub DeleteFolderAndSymbol(ByVal FolderID As Integer, ByVal SymbolLibraryPath As String, Optional ByVal SymbolLibrary As String = "")
        ' Children are handled first, depth first, so each sub-folder's files and rows are gone
        ' before its parent's.
        For Each oChild As DataRow In oConn.Table("SELECT NodeID FROM MenuData WHERE ParentID=@p0", FolderID).Rows
            DeleteFolderAndSymbol(CInt(oChild(0)), SymbolLibraryPath, SymbolLibrary)
        Next
        For Each oSymbol As DataRow In GetSymbolListForNodeID(FolderID).Rows
            ' The file sits under SymbolLibraryPath\Path\ in a folder named Path followed by dwg.
            ' Example: Path Valves and drawing V1 give SymbolLibraryPath\Valves\Valvesdwg\V1.dwg.
            ' A file that is not there is skipped.
            Dim sFile As String = IO.Path.Combine(SymbolLibraryPath, oSymbol("Path").ToString, oSymbol("Path").ToString & "dwg", oSymbol("DrawingName").ToString & ".dwg").Replace("\"c, IO.Path.DirectorySeparatorChar)
            If IO.File.Exists(sFile) Then IO.File.Delete(sFile)
        Next
        ' The rows are deleted after the files, because the file paths come from these SymbolData
        ' rows.
        oConn.Exec("DELETE FROM SymbolData WHERE NodeID=@p0", FolderID)
        oConn.Exec("DELETE FROM MenuData WHERE NodeID=@p0", FolderID)
    End Sub
#End Region

#Region "Symbols"
    Public Function GetPageDataNew(ByVal NodeID As Integer) As DataTable
        ' The symbols of one node in DisplayOrder, with the drawing name breaking ties.
        Return oConn.Table(SymbolColumns & "WHERE NodeID=@p0 ORDER BY DisplayOrder, DrawingName", NodeID)
    End Function

    Public Function GetSymbolListForNodeID(ByVal NodeID As Integer) As DataTable
        Return GetPageDataNew(NodeID)
    End Function

    Public Function GetSymbolDetailsByDrawingName(ByVal DrawingName As String) As DataTable
        Return oConn.Table(SymbolColumns & "WHERE DrawingName=@p0", DrawingName)
    End Function

    Public Function FetchDataTablebyDrawingNames(ByVal DrawingNames As Collection) As DataTable
        ' CObj wraps the Object array so the ParamArray takes it as one value, @p0, which
        ' MakeCommand expands into the IN list; passed bare, the array would become the whole
        ' parameter list. An empty collection matches no rows.
        Return oConn.Table(SymbolColumns & "WHERE DrawingName IN (@p0)", CObj(DrawingNames.Cast(Of Object).ToArray))
    End Function

    Public Function GetCountByDrawingName(ByVal DrawingName As String) As Integer
        Return Number("SELECT COUNT(*) FROM SymbolData WHERE DrawingName=@p0", DrawingName)
    End Function

    Public Function GetSymbolNodeID(ByVal DrawingName As String) As Integer
        ' When several rows share the name, the first row SQLite returns gives the node.
        Return Number("SELECT NodeID FROM SymbolData WHERE DrawingName=@p0", DrawingName)
    End Function

    Public Function SearchSymbols(ByVal ComponentTypeIDs() As Integer) As DataTable
        ' An Integer array is not an Object array, so it reaches the ParamArray as the single
        ' value @p0 without CObj.
        Return oConn.Table(SymbolColumns & "WHERE ComponentTypeID IN (@p0) ORDER BY DrawingName", ComponentTypeIDs)
    End Function

    ''' <summary>The menu folders that hold symbols of the component types, with their parents up to the root.</summary>
    Public Function GetCompleteManuDataWithComponentType(ByVal ComponentTypeIDs() As Integer) As DataTable
        ' The recursive set starts with the nodes that hold symbols of the types and adds each
        ' node's parent until ParentID is 0; UNION keeps each node once. Example: a symbol in node
        ' 7, whose parent is 3, whose parent is 0, gives nodes 7 and 3.
        Return oConn.Table("WITH RECURSIVE Used(NodeID) AS (SELECT NodeID FROM SymbolData WHERE ComponentTypeID IN (@p0) UNION SELECT m.ParentID FROM MenuData m JOIN Used u ON u.NodeID=m.NodeID WHERE m.ParentID<>0) " &
                           "SELECT NodeID, NodeName, ParentID, NodeOrder FROM MenuData WHERE NodeID IN (SELECT NodeID FROM Used) ORDER BY ParentID, NodeOrder", ComponentTypeIDs)
    End Function

    Public Function GetDwgNameAndPathbyCompID(ByVal ComponentTypeIDs As Collection) As DataTable
        Return oConn.Table("SELECT DrawingName, Path, ComponentTypeID FROM SymbolData WHERE ComponentTypeID IN (@p0)", CObj(ComponentTypeIDs.Cast(Of Object).ToArray))
    End Function

    Public Function GetDwgNameAndPathbyCompID(ByVal ComponentTypeID As Integer) As DataTable
        Return oConn.Table("SELECT DrawingName, Path, ComponentTypeID FROM SymbolData WHERE ComponentTypeID=@p0", ComponentTypeID)
    End Function

    Public Function GetComponentTypeIDsUsed() As DataTable
        Return oConn.Table("SELECT DISTINCT ComponentTypeID FROM SymbolData")
    End Function

    Public Function GetComponentTypeIDFromNode(ByVal NodeID As Integer) As DataTable
        Return oConn.Table("SELECT DISTINCT ComponentTypeID FROM SymbolData WHERE NodeID=@p0", NodeID)
    End Function

    Public Function AddNewSymbolData(ByVal DrawingName As String, ByVal NodeID As Integer, ByVal Path As String, ByVal CompType As String, ByVal SymbolType As String, ByVal IsStackable As Boolean) As Boolean
        ' An unknown application name gives 0.
        Dim ApplicationID As Integer = CInt(If(oLibrary.Scalar("SELECT ApplicationID FROM Applications WHERE ApplicationName=@p0", SymbolType), 0))
        ' With ApplicationID 0 the @p1=0 test drops the application filter, so the first type of
        ' that name in any application is taken. An unknown type gives 0.
        Dim ComponentTypeID As Integer = CInt(If(oLibrary.Scalar("SELECT ComponentTypeID FROM ComponentType WHERE ComponentType=@p0 AND (@p1=0 OR ApplicationID=@p1)", CompType, ApplicationID), 0))
        ' @p8 fills both DateCreated and DateModified with the same local time in the sortable
        ' yyyy-MM-ddTHH:mm:ss form. DisplayOrder is one past the largest in the node, so the new
        ' symbol lists last. VESTModified starts at 0 and ModifiedBy empty.
        Return oConn.Exec("INSERT INTO SymbolData(DrawingName, NodeID, Path, ApplicationID, ComponentTypeID, ComponentType, SymbolType, IsStackable, DateCreated, DateModified, DisplayOrder, VESTModified, ModifiedBy) " &
                          "VALUES(@p0,@p1,@p2,@p3,@p4,@p5,@p6,@p7,@p8,@p8,(SELECT IFNULL(MAX(DisplayOrder),0)+1 FROM SymbolData WHERE NodeID=@p1),0,'')",
                          DrawingName, NodeID, Path, ApplicationID, ComponentTypeID, CompType, SymbolType, If(IsStackable, 1, 0), Now.ToString("s")) = 1
    End Function

    Public Function AddNewSymbolDataNew(ByVal DrawingName As String, ByVal NodeID As Integer, ByVal Path As String, ByVal ApplicationID As Integer, ByVal ComponentTypeID As Integer, ByVal IsStackable As Boolean, ByVal DateCreated As DateTime, ByVal DateModified As DateTime, ByVal SortOrder As Integer, ByVal VESTModified As Date, ByVal ModifiedBy As String) As Boolean
        ' The reverse of AddNewSymbolData: the names come from the IDs, and are empty when the
        ' component library has no row. Every date and the display order are taken as given.
        Dim CompType As String = CStr(If(oLibrary.Scalar("SELECT ComponentType FROM ComponentType WHERE ComponentTypeID=@p0", ComponentTypeID), ""))
        Dim SymbolType As String = CStr(If(oLibrary.Scalar("SELECT ApplicationName FROM Applications WHERE ApplicationID=@p0", ApplicationID), ""))
        Return oConn.Exec("INSERT INTO SymbolData(DrawingName, NodeID, Path, ApplicationID, ComponentTypeID, ComponentType, SymbolType, IsStackable, DateCreated, DateModified, DisplayOrder, VESTModified, ModifiedBy) VALUES(@p0,@p1,@p2,@p3,@p4,@p5,@p6,@p7,@p8,@p9,@p10,@p11,@p12)",
                          DrawingName, NodeID, Path, ApplicationID, ComponentTypeID, CompType, SymbolType, If(IsStackable, 1, 0), DateCreated.ToString("s"), DateModified.ToString("s"), SortOrder, VESTModified.ToString("s"), ModifiedBy) = 1
    End Function

    Public Function UpdateSymbolPropery(ByVal SymbolName As String, ByVal ComponentType As String, ByVal Application As String, ByVal IsStackable As Boolean) As Boolean
        Dim ApplicationID As Integer = CInt(If(oLibrary.Scalar("SELECT ApplicationID FROM Applications WHERE ApplicationName=@p0", Application), 0))
        Dim ComponentTypeID As Integer = CInt(If(oLibrary.Scalar("SELECT ComponentTypeID FROM ComponentType WHERE ComponentType=@p0 AND (@p1=0 OR ApplicationID=@p1)", ComponentType, ApplicationID), 0))
        ' Stores the names as given and the IDs found for them, 0 when not found. Every row with
        ' the drawing name changes.
        Return oConn.Exec("UPDATE SymbolData SET ComponentType=@p1, ComponentTypeID=@p2, SymbolType=@p3, ApplicationID=@p4, IsStackable=@p5 WHERE DrawingName=@p0", SymbolName, ComponentType, ComponentTypeID, Application, ApplicationID, If(IsStackable, 1, 0)) > 0
    End Function

    Public Function UpdateSymbolFolder(ByVal SymbolName As String, ByVal Node As String) As Boolean
        ' Moves every row of the drawing name, and CInt throws on non-numeric text. The symbol
        ' keeps its DisplayOrder in the new node.
        Return oConn.Exec("UPDATE SymbolData SET NodeID=@p1 WHERE DrawingName=@p0", SymbolName, CInt(Node)) > 0
    End Function

    Public Function UpdateDisplayOrder(ByVal DrawingOrder As Integer, ByVal DrawingName As String) As Integer
        ' Returns the number of rows changed, which is 0 when no symbol has the name.
        Return oConn.Exec("UPDATE SymbolData SET DisplayOrder=@p0 WHERE DrawingName=@p1", DrawingOrder, DrawingName)
    End Function

    Public Function UpdateDateModified(ByVal SymbolName As String, Optional ByVal IsSubSystem As Boolean = False) As Boolean
        Return oConn.Exec("UPDATE SymbolData SET DateModified=@p1 WHERE DrawingName=@p0", SymbolName, Now.ToString("s")) > 0
    End Function

    Public Function DeleteSymbolDrawingName(ByVal DrawingName As String) As Boolean
        Return oConn.Exec("DELETE FROM SymbolData WHERE DrawingName=@p0", DrawingName) > 0
    End Function

    ''' <summary>Adds to an older menu file the SymbolData columns it lacks.</summary>
    Public Sub CheckMissingColumnAndInsertNew()
        Dim Columns As New Dictionary(Of String, String) From {{"DisplayOrder", "INTEGER DEFAULT 0"}, {"VESTModified", "TEXT"}, {"ModifiedBy", "TEXT DEFAULT ''"}, {"DateCreated", "TEXT"}, {"DateModified", "TEXT"}}
        Dim Present As List(Of String) = oConn.Table("SELECT name FROM pragma_table_info('SymbolData')").AsEnumerable.Select(Function(r) r(0).ToString).ToList
        For Each oColumn As KeyValuePair(Of String, String) In Columns
            ' ADD COLUMN fills existing rows with the column default: 0 for DisplayOrder, an empty
            ' string for ModifiedBy, and NULL for the rest.
            If Not Present.Contains(oColumn.Key, StringComparer.OrdinalIgnoreCase) Then oConn.Exec("ALTER TABLE SymbolData ADD COLUMN " & oColumn.Key & " " & oColumn.Value)
        Next
    End Sub
#End Region
End Class

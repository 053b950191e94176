' Reads the geometry catalogue of the library file at DataPath\LibraryName through one
' HyDrawDataBase connection: categories, geometry rows joined to their category and optional
' folder, the geometries linked to a model code, and folder paths by ID. Each lookup is a single
' parameterised query. The lookups by ID or name answer 0, an empty string or False when no row
' matches. The connection opens in the constructor and stays open until Dispose.
Imports HyDrawCAD2024_Utility
''' <summary>Geometry drawings (cavities, ports) by category, their folders and the models they are linked to.</summary>
Public Class GeometryData
    Implements IDisposable
    Private oConn As HyDrawDataBase

    Public Sub New(ByVal DataPath As String, ByVal oUtility As CUtility)
        oConn = New HyDrawDataBase(DataPath & "\" & oUtility.LibraryName)
    End Sub

    Public ReadOnly Property ErrorInDataConnection() As Boolean
        Get
            Return oConn.ErrorInDataConnection
        End Get
    End Property

    Public Function GetCategories() As DataTable
        Return oConn.Table("SELECT CategoryID, Category FROM GeometryCategory ORDER BY Category")
    End Function

    Public Function GetCategoryID(ByVal Category As String) As Integer
        ' Scalar gives Nothing for no row or a NULL, and that becomes 0, so an unknown category
        ' name answers 0.
        Return CInt(If(oConn.Scalar("SELECT CategoryID FROM GeometryCategory WHERE Category=@p0", Category), 0))
    End Function

    Public Function GetGeometry(ByVal Category As String, ByVal FileName As String) As DataTable
        ' An empty or Nothing filter is sent as '', so its @p0='' test is true and that condition
        ' matches any row. The LEFT JOIN keeps geometries that have no folder, with FolderPath as
        ' DBNull.
        Return oConn.Table("SELECT g.GeometryID, c.Category, g.FileName, f.FolderPath, g.Description FROM Geometry g JOIN GeometryCategory c ON c.CategoryID=g.CategoryID LEFT JOIN GeometryFolder f ON f.FolderID=g.FolderID WHERE (@p0='' OR c.Category=@p0) AND (@p1='' OR g.FileName=@p1)", If(Category, ""), If(FileName, ""))
    End Function

    ''' <summary>The geometries linked to a model, in the column order their callers read: ID, file name, description, category (the subfolder), folder and a 0 absolute-path flag.</summary>
    Public Function GetLinkDataByModelCodeID(ByVal ModelCodeID As Integer) As DataTable
        ' The inner joins drop links whose geometry or category row is missing. IsExternal is the
        ' constant 0 in every row.
        Return oConn.Table("SELECT g.GeometryID, g.FileName, g.Description, c.Category, f.FolderPath, 0 AS IsExternal FROM ModelLinkedGeometry l JOIN Geometry g ON g.GeometryID=l.GeometryID JOIN GeometryCategory c ON c.CategoryID=g.CategoryID LEFT JOIN GeometryFolder f ON f.FolderID=g.FolderID WHERE l.ModelCodeID=@p0", ModelCodeID)
    End Function

    Public Function GetFileDataByID(ByVal ID As Integer) As DataTable
        Return oConn.Table("SELECT GeometryID, CategoryID, FileName, FolderID, Description FROM Geometry WHERE GeometryID=@p0", ID)
    End Function

    Public Function GetFileNameByID(ByVal ID As Integer) As String
        Return CStr(If(oConn.Scalar("SELECT FileName FROM Geometry WHERE GeometryID=@p0", ID), String.Empty))
    End Function

    ''' <summary>Finds the folder path of the folder ID; False when there is none.</summary>
    Public Function GetFolderPathByFolderID(ByRef PathID As Integer, ByRef FolderPath As String) As Boolean
        Dim oPath As Object = oConn.Scalar("SELECT FolderPath FROM GeometryFolder WHERE FolderID=@p0", PathID)
        ' No row and a NULL FolderPath both come back as Nothing, so FolderPath is left as the
        ' caller passed it and the answer is False.
        If oPath Is Nothing Then Return False
        FolderPath = oPath.ToString
        Return True
    End Function

    Public Function isWebFolder(ByVal FolderPath As String) As Boolean
        ' A case-insensitive prefix test; a drive or UNC path answers False.
        Return FolderPath.StartsWith("http://", StringComparison.OrdinalIgnoreCase) Or FolderPath.StartsWith("https://", StringComparison.OrdinalIgnoreCase)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        oConn.Dispose()
    End Sub
End Class

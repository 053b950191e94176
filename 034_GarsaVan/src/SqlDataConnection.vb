Imports System.Xml.Serialization
Imports PrideLia
''' <summary>
''' Builds an OLE DB connection string for SQL Server from stored settings and hands it back through
''' the ByRef DataBasePath argument, so callers get a string rather than a connection object. Both
''' constructors first decide whether SQL is used by setting the UseSqlConnection flag, which
''' ToolLibrary reads after constructing this class. When that flag ends up False, DataBasePath is
''' left exactly as the caller passed it. The first constructor takes the settings and the SQL
''' choice from the caller, while the second loads the settings through SqlSettings and takes the
''' choice from their LibraryMode.
''' </summary>
Public Class SqlDataConnection
    ''' <summary>
    ''' Catalog names and credentials copied from the settings object; they are read only while the
    ''' constructor that filled them builds the connection string.
    ''' </summary>
    Dim SqlInchDB As String = ""
    Dim SqlMMDB As String = ""
    Dim SqlCommonData As String = ""
    Dim DataSource As String = ""
    Dim SqlConnectionString As String = ""
    Dim User As String = ""
    Dim Pass As String = ""

    ''' <summary>
    ''' GetToolLibraryPath True selects the common catalog whatever the unit; otherwise strUnit
    ''' picks inch or metric. Example: strUnit "INCH" lowercases to "inch", so Initial Catalog
    ''' becomes the InchDatabase value.
    ''' </summary>
    Public Sub New(ByRef DataBasePath As String, ByVal strUnit As String, ByVal UseSQLDB As Boolean, ByVal SQLDbParam As VESTMDToolsSqlSetting, Optional ByRef GetToolLibraryPath As Boolean = False)
        ' TypeOf is False when SQLDbParam is Nothing, so UseSqlConnection then keeps whatever
        ' value it held before this call.
        If TypeOf SQLDbParam Is VESTMDToolsSqlSetting Then
            UseSqlConnection = UseSQLDB
        End If
        If UseSqlConnection AndAlso SQLDbParam IsNot Nothing Then
            SqlInchDB = SQLDbParam.InchDatabase
            SqlMMDB = SQLDbParam.MMDatabase
            SqlCommonData = SQLDbParam.CommonDatabase
            DataSource = SQLDbParam.DataSource
            User = SQLDbParam.UserName
            Pass = SQLDbParam.Password
            If (GetToolLibraryPath = False) Then
                ' Any unit text other than inch in any letter case, including "mm" or an empty
                ' string, falls through to the metric catalog.
                If (strUnit.ToLower = "Inch".ToLower) Then
                    SqlConnectionString = "Provider=MSOLEDBSQL;Data Source=" & DataSource & ";Initial Catalog=" & SqlInchDB & ";User id=" & User & ";Password=" & Pass & ";"
                    DataBasePath = SqlConnectionString
                Else
                    SqlConnectionString = "Provider=MSOLEDBSQL;Data Source=" & DataSource & ";Initial Catalog=" & SqlMMDB & ";User id=" & User & ";Password=" & Pass & ";"
                    DataBasePath = SqlConnectionString
                End If
            Else
                SqlConnectionString = "Provider=MSOLEDBSQL;Data Source=" & DataSource & ";Initial Catalog=" & SqlCommonData & ";User id=" & User & ";Password=" & Pass & ";"
                DataBasePath = SqlConnectionString
            End If
        End If
    End Sub

    Public Sub New(ByRef DataBasePath As String, ByVal strUnit As String, Optional ByRef GetToolLibraryPath As Boolean = False)
        Dim SqlDbParam As New VESTMDToolsSqlSetting
        Dim oSettings As New SqlSettings
        ' GetSettings returns Nothing when the XML file cannot be read or parsed, and the TypeOf
        ' test below then leaves UseSqlConnection at its earlier value.
        SqlDbParam = oSettings.GetSettings()
        If TypeOf SqlDbParam Is VESTMDToolsSqlSetting Then
            UseSqlConnection = SqlDbParam.LibraryMode
        End If
        If UseSqlConnection AndAlso SqlDbParam IsNot Nothing Then
            SqlInchDB = SqlDbParam.InchDatabase
            SqlMMDB = SqlDbParam.MMDatabase
            SqlCommonData = SqlDbParam.CommonDatabase
            DataSource = SqlDbParam.DataSource
            User = SqlDbParam.UserName
            Pass = SqlDbParam.Password
            If (GetToolLibraryPath = False) Then
                If (strUnit.ToLower = "Inch".ToLower) Then
                    SqlConnectionString = "Provider=MSOLEDBSQL;Data Source=" & DataSource & ";Initial Catalog=" & SqlInchDB & ";User id=" & User & ";Password=" & Pass & ";"
                    DataBasePath = SqlConnectionString
                Else
                    SqlConnectionString = "Provider=MSOLEDBSQL;Data Source=" & DataSource & ";Initial Catalog=" & SqlMMDB & ";User id=" & User & ";Password=" & Pass & ";"
                    DataBasePath = SqlConnectionString
                End If
            Else
                SqlConnectionString = "Provider=MSOLEDBSQL;Data Source=" & DataSource & ";Initial Catalog=" & SqlCommonData & ";User id=" & User & ";Password=" & Pass & ";"
                DataBasePath = SqlConnectionString
            End If
        End If

    End Sub

End Class

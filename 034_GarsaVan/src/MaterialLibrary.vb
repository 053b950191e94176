Imports System
Imports System.Data
Imports System.Data.OleDb
''' <summary>
''' Every method below works through the single connection opened by the constructor. Methods that
''' use a material first look up its row in MaterialTableNameIndex. That row names two size tables,
''' one for inches and one for millimetres, and the unit given at construction decides which table
''' is read or written. Once CloseConn has run, the connection is gone and the other methods cannot
''' run queries.
''' </summary>
Public Class MaterialLibrary
    ''' <summary>
    ''' This is opened in the constructor and used by every query. CloseConn sets it to Nothing, but
    ''' only when it was open.
    ''' </summary>
    Dim oDatabaseconn As OleDbConnection
    ''' <summary>
    ''' This is compared with "Inch" without regard to case. Any other value, including "MM",
    ''' selects the millimetre size table.
    ''' </summary>
    Dim oUnit As String
    ''' <summary>
    ''' This keeps the constructor argument exactly as passed. In SQL mode that argument is used
    ''' directly as the OLE DB connection string.
    ''' </summary>
    Dim dbPath As String
#Region "Constructors"
    ''' <summary>
    ''' Initialized new instance of the MaterialLibrary class
    ''' </summary>
    ''' <param name="DataBasePath">Material Library folder path</param>
    ''' <param name="strUnit">Unit of measurement (Inch or MM)</param>
    Public Sub New(ByVal DataBasePath As String, ByVal strUnit As String, ByVal UseSQLDB As Boolean, ByVal SQLDbParam As VESTMDToolsSqlSetting)
        ' The argument is saved before DataBasePath gets a trailing backslash and the file name
        ' appended, so the SQL branch below receives the untouched text.
        dbPath = DataBasePath
        Dim con As New SqlDataConnection(dbPath, strUnit, UseSQLDB, SQLDbParam, True)
        Me.oUnit = strUnit
        Try
            ' The shared flag Common_Data.UseSqlConnection chooses the mode. When it is False, the
            ' path is a folder holding the Access file. Otherwise the path itself is the
            ' connection string.
            If Common_Data.UseSqlConnection = False Then
                ' The backslash makes the joins below produce a proper file path. For example,
                ' "C:\Lib" becomes "C:\Lib\VESTMDToolsMaterialLibrary" followed by the extension.
                If Not DataBasePath.EndsWith("\") Then DataBasePath = DataBasePath & "\"
                ' The shared extension is tried first. If that file is missing but an .mdb file
                ' exists, the extension is written back to Common_Data.DBExtension, so later code
                ' in the process also uses .mdb.
                If My.Computer.FileSystem.FileExists(DataBasePath & "VESTMDToolsMaterialLibrary" & Common_Data.DBExtension) = False Then
                    If My.Computer.FileSystem.FileExists(DataBasePath & "VESTMDToolsMaterialLibrary.mdb") = False Then
                        Throw New System.IO.FileNotFoundException("Cavity Library does not exist on specified path")
                    Else
                        Common_Data.DBExtension = ".mdb"
                    End If
                End If
                ' The full file path is built with whichever extension passed the checks above.
                DataBasePath = DataBasePath & "VESTMDToolsMaterialLibrary" & Common_Data.DBExtension

                Me.oDatabaseconn = New System.Data.OleDb.OleDbConnection("Provider=Microsoft.ACE.OLEDB.12.0;OLE DB Services = -4;Data Source=" & DataBasePath & ";")

            Else
                Me.oDatabaseconn = New System.Data.OleDb.OleDbConnection(dbPath)
            End If
            ' Any failure, including the FileNotFoundException thrown above, reaches the caller as
            ' an ArgumentException that carries only the original message.
            oDatabaseconn.Open()
        Catch ex As Exception
            Throw New ArgumentException(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Initialized new instance of the MaterialLibrary class
    ''' </summary>
    ''' <param name="DataBasePath">Material Library folder path</param>
    ''' <param name="strUnit">Unit of measurement (Inch or MM)</param>
    Public Sub New(ByVal DataBasePath As String, ByVal strUnit As String)
        ' The steps are the same as in the four-argument constructor, but no SQL settings are
        ' passed on. The shared flag alone decides the mode.
        dbPath = DataBasePath
        Dim con As New SqlDataConnection(dbPath, strUnit, True)
        Me.oUnit = strUnit
        Try
            If Common_Data.UseSqlConnection = False Then
                If Not DataBasePath.EndsWith("\") Then DataBasePath = DataBasePath & "\"
                If My.Computer.FileSystem.FileExists(DataBasePath & "VESTMDToolsMaterialLibrary" & Common_Data.DBExtension) = False Then
                    If My.Computer.FileSystem.FileExists(DataBasePath & "VESTMDToolsMaterialLibrary.mdb") = False Then
                        Throw New System.IO.FileNotFoundException("Cavity Library does not exist on specified path")
                    Else
                        Common_Data.DBExtension = ".mdb"
                    End If
                End If
                DataBasePath = DataBasePath & "VESTMDToolsMaterialLibrary" & Common_Data.DBExtension

                Me.oDatabaseconn = New System.Data.OleDb.OleDbConnection("Provider=Microsoft.ACE.OLEDB.12.0;OLE DB Services = -4;Data Source=" & DataBasePath & ";")

            Else
                Me.oDatabaseconn = New System.Data.OleDb.OleDbConnection(dbPath)
            End If
            oDatabaseconn.Open()
        Catch ex As Exception
            Throw New ArgumentException(ex.Message)
        End Try
    End Sub
#End Region
    ''' <summary>
    ''' To close Material library
    ''' </summary>
    Public Sub CloseConn()
        ' Errors are swallowed. A second call, or a call on a closed connection, does nothing.
        Try
            If Not oDatabaseconn Is Nothing Then
                If oDatabaseconn.State = ConnectionState.Open Then
                    oDatabaseconn.Close()
                    oDatabaseconn = Nothing
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Function to get list of Materials
    ''' </summary>
    ''' <param name="MaterialList">Populated material list</param>
    Public Sub GetMaterialList(ByRef MaterialList As String())
        ' The array grows by one slot per row, in name order. If the index table has no rows,
        ' MaterialList keeps whatever the caller passed in.
        Dim i As Integer = 0
        Dim CmdSelect As New Data.OleDb.OleDbDataAdapter("Select * from MaterialTableNameIndex order by MaterialName", oDatabaseconn)
        Dim dSet As New DataSet
        CmdSelect.Fill(dSet)
        For Each DRow As DataRow In dSet.Tables(0).Rows
            ReDim Preserve MaterialList(i)
            MaterialList(i) = DRow("MaterialName").ToString
            i = i + 1
        Next
    End Sub
    ''' <summary>
    ''' Function to get list of Xsection for a given Material based on unit measurement
    ''' </summary>
    ''' <param name="MaterialName">Material Name</param>
    ''' <param name="XSectionList">Xsection List</param>
    Public Sub PopulateXSectionList(ByVal MaterialName As String, ByRef XSectionList() As MaterialXSection)
        ' If no index row matches the name, Rows(0) throws to the caller. The name is matched as
        ' given, without trimming.
        Dim strXSectionTable As String
        Dim strSQL As String = "Select * from MaterialTableNameIndex where MaterialName=?"
        Dim CmdSelect As New Data.OleDb.OleDbDataAdapter(strSQL, oDatabaseconn)
        CmdSelect.SelectCommand.Parameters.AddWithValue("@MaterialName", MaterialName)
        Dim dSet As New DataSet
        CmdSelect.Fill(dSet)
        If Me.oUnit.ToLower = "Inch".ToLower Then
            strXSectionTable = dSet.Tables(0).Rows(0)("MaterialSizeTableNameInch").ToString
        Else
            strXSectionTable = dSet.Tables(0).Rows(0)("MaterialSizeTableNameMM").ToString
        End If
        ' Table names cannot be query parameters, so the stored name is bracket-quoted and
        ' concatenated. The ORDER BY returns sizes ascending by Side1, then by Side2.
        strSQL = "Select * from " & QuoteTableName(strXSectionTable) & " order by MaterialSize1, MaterialSize2"
        CmdSelect = New Data.OleDb.OleDbDataAdapter(strSQL, oDatabaseconn)
        dSet = New DataSet
        CmdSelect.Fill(dSet)
        Dim i As Integer = 0
        ' For a table with no rows, XSectionList keeps the caller's value, which may be Nothing.
        For Each DRow As DataRow In dSet.Tables(0).Rows
            ReDim Preserve XSectionList(i)
            Dim xs As New MaterialXSection()
            ' Double.Parse uses the current culture. A NULL or empty size cell throws
            ' FormatException.
            xs.Side1 = Double.Parse(Trim(DRow("MaterialSize1").ToString))
            xs.Side2 = Double.Parse(Trim(DRow("MaterialSize2")).ToString)
            XSectionList(i) = xs
            i = i + 1
        Next
        dSet.Dispose()
        CmdSelect.Dispose()
        dSet = Nothing
        CmdSelect = Nothing
    End Sub
    ''' <summary>
    ''' Function to get list of Xsection for a given Material based on unit measurement
    ''' </summary>
    ''' <param name="MaterialName">Material Name</param>
    ''' <param name="XSectionList">Xsection List</param>
    Public Sub PopulateXSectionList(ByVal MaterialName As String, ByRef XSectionList() As String)
        ' Each result is the stored text of both sides joined by ";", for example "2;4.5". There
        ' is no numeric parsing, so the text is whatever the provider turns the value into.
        Dim strXSectionTable As String
        Dim strSQL As String = "Select * from MaterialTableNameIndex where MaterialName=?"
        Dim CmdSelect As New Data.OleDb.OleDbDataAdapter(strSQL, oDatabaseconn)
        CmdSelect.SelectCommand.Parameters.AddWithValue("@MaterialName", MaterialName)
        Dim dSet As New DataSet
        CmdSelect.Fill(dSet)
        If Me.oUnit.ToLower = "Inch".ToLower Then
            strXSectionTable = dSet.Tables(0).Rows(0)("MaterialSizeTableNameInch").ToString
        Else
            strXSectionTable = dSet.Tables(0).Rows(0)("MaterialSizeTableNameMM").ToString
        End If
        ' The index lookup objects are released before the size table is queried.
        dSet.Dispose()
        CmdSelect.Dispose()
        dSet = Nothing
        CmdSelect = Nothing

        strSQL = "Select * from " & QuoteTableName(strXSectionTable) & " order by MaterialSize1, MaterialSize2"
        CmdSelect = New Data.OleDb.OleDbDataAdapter(strSQL, oDatabaseconn)
        dSet = New DataSet
        CmdSelect.Fill(dSet)
        Dim i As Integer = 0
        For Each DRow As DataRow In dSet.Tables(0).Rows
            ReDim Preserve XSectionList(i)
            ' getXSection and FindXSection depend on this "Side1;Side2" format, and they compare
            ' entries as strings.
            XSectionList(i) = Trim(DRow("MaterialSize1")).ToString & ";" & Trim(DRow("MaterialSize2")).ToString
            i = i + 1
        Next
    End Sub
    ''' <summary>
    ''' Function to get list of Xsection for a given Material based on unit measurement
    ''' </summary>
    ''' <param name="MaterialName">Material Name</param>
    ''' <param name="XSectionList">Xsection List</param>
    Public Sub PopulateXSectionList(ByVal MaterialName As String, ByRef XSectionList() As String, ByRef ID() As Integer)
        ' This returns two parallel arrays: XSectionList(i) and ID(i) describe the same row.
        ' DeleteMaterialXSection uses this to turn a size into its row ID.
        Dim strXSectionTable As String
        Dim strSQL As String = "Select * from MaterialTableNameIndex where MaterialName=?"
        Dim CmdSelect As New Data.OleDb.OleDbDataAdapter(strSQL, oDatabaseconn)
        CmdSelect.SelectCommand.Parameters.AddWithValue("@MaterialName", MaterialName)
        Dim dSet As New DataSet
        CmdSelect.Fill(dSet)
        If Me.oUnit.ToLower = "Inch".ToLower Then
            strXSectionTable = dSet.Tables(0).Rows(0)("MaterialSizeTableNameInch").ToString
        Else
            strXSectionTable = dSet.Tables(0).Rows(0)("MaterialSizeTableNameMM").ToString
        End If
        dSet.Dispose()
        CmdSelect.Dispose()
        dSet = Nothing
        CmdSelect = Nothing

        strSQL = "Select * from " & QuoteTableName(strXSectionTable) & " order by MaterialSize1, MaterialSize2"
        CmdSelect = New Data.OleDb.OleDbDataAdapter(strSQL, oDatabaseconn)
        dSet = New DataSet
        CmdSelect.Fill(dSet)
        Dim i As Integer = 0
        For Each DRow As DataRow In dSet.Tables(0).Rows
            ReDim Preserve XSectionList(i)
            ReDim Preserve ID(i)
            ' Parsing and then concatenating normalises the text. For example, stored 2.50 and 4
            ' become "2.5;4".
            XSectionList(i) = Double.Parse(Trim(DRow("MaterialSize1")).ToString) & ";" & Double.Parse(Trim(DRow("MaterialSize2")).ToString)
            ' Column 0 is taken as the ID. AddMaterial creates size tables with ID as their first,
            ' identity column.
            ID(i) = DRow(0)
            i = i + 1
        Next
        dSet.Dispose()
        CmdSelect.Dispose()
        dSet = Nothing
        CmdSelect = Nothing
    End Sub
    ''' <summary>
    ''' Function to add material name to the database
    ''' </summary>
    ''' <param name="MaterialName"> Material name </param>
    Public Sub AddMaterial(ByVal MaterialName As String)
        ' A name that already exists, compared after trimming, makes the whole call do nothing,
        ' with no error.
        If Not IsMaterialexists(MaterialName) Then
            Dim strSQL As String
            strSQL = "SELECT * FROM MaterialTableNameIndex "
            ' The whole index table is loaded so that the command builder can derive an INSERT
            ' from its schema. The builder must exist before Update is called.
            Dim DAdapt As New OleDb.OleDbDataAdapter(strSQL, oDatabaseconn)
            Dim DSet As New DataSet
            DAdapt.Fill(DSet)
            Dim CommanB As New OleDb.OleDbCommandBuilder(DAdapt)
            Dim strxsecIN As String
            Dim strxsecMM As String
            Dim s As String
            Dim strSpecialCharacters() As String = New String() {".", ",", "<", ">", ":", "?", """", "/", "{", "[", "}", "]", "`", "~", "!", "@", "#", "$", "%", "^", "&", "*", "(", ")", "-", "+", "=", "|", " ", "\"}
            ' Split with no arguments splits on whitespace, and the parts are joined with "_".
            ' Consecutive spaces leave empty parts, which produce doubled underscores.
            Dim strSplit() As String = MaterialName.Split

            If UBound(strSplit) > 0 Then
                For index As Integer = LBound(strSplit) To UBound(strSplit)
                    If index = 0 Then
                        s = strSplit(index)
                    Else
                        s = s & "_" & strSplit(index)
                    End If
                Next
                ' Example: "Mild Steel 1.0" gives "MaterialSize_Mild_Steel_1.0INCH" here. The
                ' replacement loop below then changes it to "MaterialSize_Mild_Steel_1_0INCH".
                strxsecIN = "MaterialSize_" & s & "INCH"
                strxsecMM = "MaterialSize_" & s & "MM"
            Else
                strxsecIN = "MaterialSize_" & MaterialName & "INCH"
                strxsecMM = "MaterialSize_" & MaterialName & "MM"
            End If

            ' Each listed character becomes "_". Names that differ only in these characters map to
            ' the same table names. For example, "A-B" and "A+B" both give MaterialSize_A_BINCH,
            ' and the later CREATE TABLE then throws.
            For i As Integer = LBound(strSpecialCharacters) To UBound(strSpecialCharacters)
                strxsecIN = Replace(strxsecIN, strSpecialCharacters(i), "_")
                strxsecMM = Replace(strxsecMM, strSpecialCharacters(i), "_")
            Next

            ' The identity ID column is what the delete and modify methods use to target a single
            ' size row.
            strSQL = "CREATE TABLE " & QuoteTableName(strxsecIN) & " (ID int NOT NULL IDENTITY, MaterialSize1 float, MaterialSize2 float)"
            Dim cmd As New OleDb.OleDbCommand
            cmd.CommandText = strSQL
            cmd.Connection = oDatabaseconn
            cmd.ExecuteNonQuery()
            cmd = Nothing
            ' The MM table is created after the inch table. If this statement throws, the inch
            ' table stays in place with no index row pointing to it.
            strSQL = "CREATE TABLE " & QuoteTableName(strxsecMM) & " (ID int NOT NULL IDENTITY, MaterialSize1 float, MaterialSize2 float)"
            cmd = New OleDb.OleDbCommand(strSQL, oDatabaseconn)
            cmd.ExecuteNonQuery()
            ' Columns are set by position: 1 is the material name, 2 is the inch table and 3 is
            ' the MM table. Column 0 is not set here.
            Dim DRow As DataRow = DSet.Tables(0).NewRow
            DRow(1) = MaterialName
            DRow(2) = strxsecIN
            DRow(3) = strxsecMM
            DSet.Tables(0).Rows.Add(DRow)
            ' Update runs the builder-generated INSERT for the one row that was added.
            DAdapt.Update(DSet)
        End If
    End Sub
    ''' <summary>
    ''' Function to delete Material 
    ''' </summary>
    ''' <param name="MaterialName">Material name to be deleted</param>
    Public Sub DeleteMaterialName(ByVal MaterialName As String)
        ' Nothing is thrown to the caller; every failure is shown in a message box. Both size
        ' tables are dropped first, and then the index row is deleted.
        Try
            Dim CmdSelect As OleDbDataAdapter
            Dim cmd As OleDbCommand
            Dim strSQL As String = "Select * from MaterialTableNameIndex where MaterialName=?"
            CmdSelect = New Data.OleDb.OleDbDataAdapter(strSQL, oDatabaseconn)
            CmdSelect.SelectCommand.Parameters.AddWithValue("@MaterialName", MaterialName)
            Dim dSet As New DataSet
            CmdSelect.Fill(dSet)
            ' If the material has no index row, or a DROP fails, the message is shown and the
            ' method returns without deleting the index row.
            Try
                Dim strXSectionTableIN As String = dSet.Tables(0).Rows(0)("MaterialSizeTableNameInch").ToString
                strSQL = "DROP TABLE " & QuoteTableName(strXSectionTableIN) & ""
                cmd = New OleDbCommand(strSQL, oDatabaseconn)
                cmd.ExecuteNonQuery()
                cmd = Nothing

                Dim strXSectionTableMM As String = dSet.Tables(0).Rows(0)("MaterialSizeTableNameMM").ToString
                strSQL = "DROP TABLE " & QuoteTableName(strXSectionTableMM) & ""
                cmd = New OleDbCommand(strSQL, oDatabaseconn)
                cmd.ExecuteNonQuery()
                cmd = Nothing
            Catch ex As Exception
                MsgBox(ex.Message, MsgBoxStyle.Critical, "VEST Database Utility")
                Exit Sub
            End Try
            strSQL = "DELETE FROM MaterialTableNameIndex WHERE MaterialName=?"
            cmd = New OleDbCommand(strSQL, oDatabaseconn)
            cmd.Parameters.AddWithValue("@MaterialName", MaterialName)
            cmd.ExecuteNonQuery()
        Catch ex As Exception
            MsgBox(ex.Message, , "VEST Database Utility")
        End Try
    End Sub
    ''' <summary>
    ''' Function to modify Material
    ''' </summary>
    Public Sub ModifyMaterial(ByVal oldMaterialName As String, ByVal newMaterialName As String)
        ' The whole rename is skipped if newMaterialName already exists. This includes the case
        ' where it equals the old name.
        If Not IsMaterialexists(newMaterialName) Then
            Dim CmdSelect As New Data.OleDb.OleDbDataAdapter("Select * from MaterialTableNameIndex where MaterialName=?", oDatabaseconn)
            CmdSelect.SelectCommand.Parameters.AddWithValue("@MaterialName", If(oldMaterialName, String.Empty))
            Dim dSet As New DataSet
            CmdSelect.Fill(dSet)
            Dim oldxSectionNameIN As String = dSet.Tables(0).Rows(0)("MaterialSizeTableNameInch").ToString
            Dim oldxSectionNameMM As String = dSet.Tables(0).Rows(0)("MaterialSizeTableNameMM").ToString
            Dim strSQL As String = "UPDATE MaterialTableNameIndex  SET MaterialName = ? WHERE MaterialName = ?"
            Dim cmd As New OleDbCommand(strSQL, oDatabaseconn)
            ' If() replaces Nothing with an empty string, so each parameter always has a value.
            cmd.Parameters.AddWithValue("@newMaterialName", If(newMaterialName, String.Empty))
            cmd.Parameters.AddWithValue("@oldMaterialName", If(oldMaterialName, String.Empty))
            cmd.ExecuteNonQuery()
            cmd = Nothing

            ' The old table names are the ones stored in the index row, and the new names are
            ' built the way AddMaterial builds them. The UPDATE below changes only index rows
            ' whose stored table name equals the old name.
            Dim xSectionNameIN As String = SizeTableName(newMaterialName, "INCH")

            strSQL = "UPDATE MaterialTableNameIndex  SET MaterialSizeTableNameInch = ? WHERE MaterialSizeTableNameInch = ?"

            cmd = New OleDbCommand(strSQL, oDatabaseconn)
            cmd.Parameters.AddWithValue("@xSectionNameIN", xSectionNameIN)
            cmd.Parameters.AddWithValue("@oldxSectionNameIN", oldxSectionNameIN)
            cmd.ExecuteNonQuery()
            cmd = Nothing

            Dim xSectionNameMM As String = SizeTableName(newMaterialName, "MM")

            strSQL = "UPDATE MaterialTableNameIndex  SET MaterialSizeTableNameMM = ? WHERE MaterialSizeTableNameMM = ?"

            cmd = New OleDbCommand(strSQL, oDatabaseconn)
            cmd.Parameters.AddWithValue("@xSectionNameMM", xSectionNameMM)
            cmd.Parameters.AddWithValue("@oldxSectionNameMM", oldxSectionNameMM)
            cmd.ExecuteNonQuery()
            cmd = Nothing
            ' The index rows are updated first and then the physical tables are renamed. In file
            ' mode this is done through DAO TableDefs; in SQL mode through sp_rename.
            If Common_Data.UseSqlConnection = False Then
                Dim access As New Microsoft.Office.Interop.Access.Dao.DBEngine
                Dim access_db As Microsoft.Office.Interop.Access.Dao.Database
                ' The same file is opened a second time through DAO, using the DataSource of the
                ' OLE DB connection, while that connection stays open. Indexing TableDefs with a
                ' name that has no table throws.
                access_db = access.Workspaces(0).OpenDatabase(oDatabaseconn.DataSource)
                Try
                    access_db.TableDefs(oldxSectionNameIN).Name = xSectionNameIN
                    access_db.TableDefs(oldxSectionNameMM).Name = xSectionNameMM
                Finally
                    access_db.Close()
                End Try
            Else
                ' Single quotes are doubled, so a name containing ' stays one string literal
                ' inside the EXEC text.
                strSQL = "EXEC sp_rename'" & Replace(oldxSectionNameIN, "'", "''") & "','" & Replace(xSectionNameIN, "'", "''") & "'"
                cmd = New OleDbCommand(strSQL, oDatabaseconn)
                cmd.ExecuteNonQuery()
                cmd = Nothing
                strSQL = "EXEC sp_rename'" & Replace(oldxSectionNameMM, "'", "''") & "','" & Replace(xSectionNameMM, "'", "''") & "'"
                cmd = New OleDbCommand(strSQL, oDatabaseconn)
                cmd.ExecuteNonQuery()
                cmd = Nothing
            End If
        End If
    End Sub
    ''' <summary>
    ''' Checks if material name exists in database
    ''' </summary>
    ''' <param name="MaterialName">Material Name</param>
    ''' <returns>True if exists</returns>
    Private Function IsMaterialexists(ByVal MaterialName As String) As Boolean
        ' The name is trimmed before the lookup, while other methods use names as given. So
        ' AddMaterial(" Steel ") is skipped when "Steel" exists.
        Dim dAdapt As New OleDb.OleDbDataAdapter("SELECT * FROM MaterialTableNameIndex where MaterialName=?", oDatabaseconn)
        dAdapt.SelectCommand.Parameters.AddWithValue("@MaterialName", Trim(MaterialName))
        Dim DSet As New DataSet
        dAdapt.Fill(DSet)
        IsMaterialexists = False
        ' Any number of matching rows, one or more, counts as existing.
        If DSet.Tables(0).Rows.Count > 0 Then
            IsMaterialexists = True
        Else
            IsMaterialexists = False
        End If
        dAdapt = Nothing
        DSet = Nothing
    End Function
    ''' <summary>
    ''' Function to add Xsection to Material
    ''' </summary>
    ''' <param name="MaterialName">Material Name</param>
    ''' <param name="xSection">Xsection in 'Side1;Side2' format</param>
    Public Sub AddMaterialXSection(ByVal MaterialName As String, ByVal xSection As String)
        ' xSection must contain ";", or strSplit(1) throws. Anything after a second ";" is
        ' ignored. "2;4.5" inserts 2.0 and 4.5.
        Dim Side1, Side2 As String
        Dim strSplit() As String = Split(xSection, ";")
        Side1 = strSplit(0)
        Side2 = strSplit(1)
        Dim strSQL As String
        Dim strXSectionTable As String
        strSQL = "Select * from MaterialTableNameIndex where MaterialName=?"
        Dim CmdSelect As New Data.OleDb.OleDbDataAdapter(strSQL, oDatabaseconn)
        CmdSelect.SelectCommand.Parameters.AddWithValue("@MaterialName", MaterialName)
        Dim dSet As New DataSet
        CmdSelect.Fill(dSet)
        ' Only the table for the current unit gets the row. Inch and MM lists are separate and are
        ' never converted into each other.
        If Me.oUnit.ToLower = "Inch".ToLower Then
            strXSectionTable = dSet.Tables(0).Rows(0)("MaterialSizeTableNameInch").ToString
        Else
            strXSectionTable = dSet.Tables(0).Rows(0)("MaterialSizeTableNameMM").ToString
        End If
        strSQL = "INSERT Into " & QuoteTableName(strXSectionTable) & " (MaterialSize1, MaterialSize2) Values(?,?)"
        Dim cmd As New OleDb.OleDbCommand(strSQL, oDatabaseconn)
        ' CDbl parses using the current culture. No duplicate check is made, so the same size can
        ' be stored twice.
        cmd.Parameters.AddWithValue("@MaterialSize1", CDbl(Trim(Side1)))
        cmd.Parameters.AddWithValue("@MaterialSize2", CDbl(Trim(Side2)))
        cmd.ExecuteNonQuery()
    End Sub
    ''' <summary>
    ''' Function to delete Xsection of a Material
    ''' </summary>
    ''' <param name="MaterialName">Material name</param>
    ''' <param name="xSection">Xsection in ('Side1;Side2') format</param>
    Public Sub DeleteMaterialXSection(ByVal MaterialName As String, ByVal xSection As String)
        ' The size is matched numerically to a row ID through the ID overload, and that one row is
        ' then deleted by ID.
        Dim Side1, Side2 As String
        Dim strSplit() As String = Split(xSection, ";")
        Side1 = strSplit(0)
        Side2 = strSplit(1)
        Dim strSQL As String
        Dim strXSectionTable As String
        strSQL = "Select * from MaterialTableNameIndex where MaterialName=?"
        Dim CmdSelect As New Data.OleDb.OleDbDataAdapter(strSQL, oDatabaseconn)
        CmdSelect.SelectCommand.Parameters.AddWithValue("@MaterialName", MaterialName)
        Dim dSet As New DataSet
        CmdSelect.Fill(dSet)
        If Me.oUnit.ToLower = "Inch".ToLower Then
            strXSectionTable = dSet.Tables(0).Rows(0)("MaterialSizeTableNameInch").ToString
        Else
            strXSectionTable = dSet.Tables(0).Rows(0)("MaterialSizeTableNameMM").ToString
        End If
        dSet = Nothing
        CmdSelect = Nothing
        Dim xsecId As Integer
        Dim ID() As Integer
        Dim xList() As String
        ' If the size table is empty, xList stays Nothing. LBound then raises an error, outside
        ' the Try, so it reaches the caller.
        PopulateXSectionList(MaterialName, xList, ID)
        For Index As Integer = LBound(xList) To UBound(xList)
            Dim s1 As String() = Split(xList(Index), ";")
            ' The comparison is done on Double values, so "2.50;4" matches a stored 2.5 and 4.
            ' Only the first match is used, so a duplicate size keeps its other rows.
            If CDbl(s1(0)) = CDbl(Side1) And CDbl(s1(1)) = CDbl(Side2) Then
                xsecId = ID(Index)
                Exit For
            End If
        Next
        ' If nothing matched, xsecId keeps its default of 0 and the DELETE targets ID 0. Any error
        ' here is passed on to the caller.
        Try
            strSQL = "DELETE FROM " & QuoteTableName(strXSectionTable) & " WHERE ID =" & xsecId
            Dim cmd As New OleDb.OleDbCommand(strSQL, oDatabaseconn)
            cmd.ExecuteNonQuery()

        Catch ex As Exception
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Function to modify Xsection of a Material 
    ''' </summary>
    ''' <param name="MaterialName">Material Name</param>
    ''' <param name="oldxSection">Old Xsection in ('Side1;Side2') format</param>
    ''' <param name="newxSection">New Xsection in ('Side1;Side2') format</param>
    Public Sub ModifyMaterialXSection(ByVal MaterialName As String, ByVal oldxSection As String, ByVal newxSection As String)
        ' The first row whose sizes equal the old pair is found numerically, and that row is
        ' updated by ID. If no row matches, the method returns without any change or error.
        Dim strSQL As String
        Dim strXSectionTable As String
        strSQL = "Select * from MaterialTableNameIndex where MaterialName=?"
        Dim CmdSelect As New Data.OleDb.OleDbDataAdapter(strSQL, oDatabaseconn)
        CmdSelect.SelectCommand.Parameters.AddWithValue("@MaterialName", MaterialName)
        Dim dSet As New DataSet
        CmdSelect.Fill(dSet)
        If Me.oUnit.ToLower = "Inch".ToLower Then
            strXSectionTable = dSet.Tables(0).Rows(0)("MaterialSizeTableNameInch").ToString
        Else
            strXSectionTable = dSet.Tables(0).Rows(0)("MaterialSizeTableNameMM").ToString
        End If
        dSet = Nothing
        CmdSelect = Nothing
        Dim Side1, Side2 As String
        Dim strSplit() As String = Split(newxSection, ";")
        Side1 = strSplit(0)
        Side2 = strSplit(1)
        Dim oldSide1, oldSide2 As String
        Dim strOldSplit() As String = Split(oldxSection, ";")
        oldSide1 = strOldSplit(0)
        oldSide2 = strOldSplit(1)
        strSQL = "Select * from " & QuoteTableName(strXSectionTable)
        CmdSelect = New Data.OleDb.OleDbDataAdapter(strSQL, oDatabaseconn)
        dSet = New DataSet
        ' The DataTable takes the size table's name, and it is the only table in the set, so
        ' Tables(0) refers to it. There is no ORDER BY, so among duplicates the first row in
        ' database order is the one chosen.
        CmdSelect.Fill(dSet, strXSectionTable)
        Dim xsecId As Integer
        Dim found As Boolean = False
        For Each DRow As DataRow In dSet.Tables(0).Rows
            If CDbl(Trim(DRow("MaterialSize1")).ToString) = CDbl(oldSide1) And CDbl(Trim(DRow("MaterialSize2")).ToString) = CDbl(oldSide2) Then
                ' These assignments change only the in-memory copy, which is never saved back. The
                ' database is changed by the parameterised UPDATE below.
                DRow("MaterialSize1") = CDbl(Trim(Side1))
                DRow("MaterialSize2") = CDbl(Trim(Side2))
                xsecId = DRow("ID")
                found = True
                Exit For
            End If
        Next
        If found = False Then Exit Sub
        ' The ID is concatenated as an Integer. The new sizes are passed as parameters and parsed
        ' with CDbl using the current culture.
        strSQL = "UPDATE " & QuoteTableName(strXSectionTable) & " SET MaterialSize1= ?, MaterialSize2= ? WHERE ID=" & xsecId
        Dim cmd As New OleDbCommand(strSQL, oDatabaseconn)
        cmd.Parameters.AddWithValue("@MaterialSize1", CDbl(Trim(Side1)))
        cmd.Parameters.AddWithValue("@MaterialSize2", CDbl(Trim(Side2)))
        cmd.ExecuteNonQuery()
    End Sub
    ''' <summary>
    ''' Formats double type value 
    ''' </summary>
    ''' <param name="expression">Double expression</param>
    ''' <param name="NoOfDigits">Number of digits after decimal</param>
    ''' <param name="DigitsAfterDecimalIfZero">True is digits value to be included if decimal value is. Eg: '8.00' if TRUE else '8'</param>
    ''' <returns>Fromatted value in STRING</returns>
    Private Function FormatNumberVal(ByVal expression As Double, ByVal NoOfDigits As Short, Optional ByVal DigitsAfterDecimalIfZero As Boolean = False) As String
        ' Example: 8 with two digits gives "8.00" when the flag is True. Otherwise CDbl and then
        ' CStr give "8", and 8.25 gives "8.25".
        If DigitsAfterDecimalIfZero Then Return FormatNumber(expression, NoOfDigits)
        Return CStr(CDbl(FormatNumber(expression, NoOfDigits)))
    End Function
    ''' <summary>
    ''' Returns the table name as a bracket-delimited identifier
    ''' </summary>
    ''' <param name="TableName">Table name</param>
    ''' <returns>Delimited table name</returns>
    Private Function QuoteTableName(ByVal TableName As String) As String
        ' Any closing bracket is doubled so it stays inside the identifier. For example, "a]b"
        ' becomes "[a]]b]".
        Return "[" & Replace(TableName, "]", "]]") & "]"
    End Function
    ''' <summary>
    ''' Builds a size table name from a material name in the same way as AddMaterial
    ''' </summary>
    ''' <param name="MaterialName">Material name</param>
    ''' <param name="Suffix">Table name suffix</param>
    ''' <returns>Size table name</returns>
    Private Function SizeTableName(ByVal MaterialName As String, ByVal Suffix As String) As String
        Dim s As String = "MaterialSize_" & String.Join("_", MaterialName.Split) & Suffix
        For Each c As String In New String() {".", ",", "<", ">", ":", "?", """", "/", "{", "[", "}", "]", "`", "~", "!", "@", "#", "$", "%", "^", "&", "*", "(", ")", "-", "+", "=", "|", " ", "\"}
            s = Replace(s, c, "_")
        Next
        Return s
    End Function
    ''' <summary>
    ''' Returns closest x-section match based on Material Name and part dimension
    ''' </summary>
    ''' <param name="MaterialName">Material Name</param>
    ''' <remarks>L,W,H Part dimension in follwing format</remarks>
    ''' <remarks>xsectionList is XSection list in "SIDE1;SIDE2" format.</remarks>
    Public Sub FindXSection(ByVal MaterialName As String, ByVal L As Double, ByVal W As Double, ByVal H As Double, ByRef xSectionList() As String)
        ' getXSection is called for all six ordered pairs of L, W and H, and each call appends one
        ' closest entry. Example with sizes "2;4" and "4;10" and L=10, W=2, H=4: the pairs yield
        ' 4;10, 4;10, 2;4, 2;4, 4;10, 4;10.
        Dim xList() As String
        getXSection(L, W, MaterialName, xList)
        getXSection(L, H, MaterialName, xList)
        getXSection(W, H, MaterialName, xList)
        getXSection(W, L, MaterialName, xList)
        getXSection(H, L, MaterialName, xList)
        getXSection(H, W, MaterialName, xList)
        ' If the material has no sizes, nothing was appended and xSectionList keeps the caller's
        ' value.
        If xList Is Nothing Then Exit Sub
        ' ReDim discards whatever the caller passed in. The first candidate is then kept.
        ReDim xSectionList(0)
        xSectionList(0) = xList(0)
        Dim found As Boolean
        Dim Index As Integer
        ' Duplicates are dropped by exact string equality, keeping the order in which entries were
        ' first seen. The example above ends as "4;10", "2;4".
        For i As Integer = LBound(xList) To UBound(xList) - 1 Step 1
            found = False
            For Index2 As Integer = LBound(xSectionList) To UBound(xSectionList) Step 1
                If xSectionList(Index2) = xList(i + 1) Then
                    found = True
                    Exit For
                End If
            Next
            If found = False Then
                Index = UBound(xSectionList) + 1
                ReDim Preserve xSectionList(Index)
                xSectionList(Index) = xList(i + 1)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Adds the closest x-section of the material for the given dimensions to the x-section list
    ''' </summary>
    ''' <param name="dim1">part X dimension</param>
    ''' <param name="dim2">part Y dimension</param>
    ''' <param name="xsection">xsection List</param>
    Private Sub getXSection(ByVal dim1 As String, ByVal dim2 As String, ByVal MaterialName As String, ByRef xsection() As String)
        ' The dimensions arrive as strings. Each subtraction below converts both operands to
        ' Double using the current culture. Every call reloads the size list from the database.
        Dim Index As Integer
        Dim diff As Double
        Dim xList() As String
        PopulateXSectionList(MaterialName, xList)
        ' If the material has no sizes, the method returns without appending, so the caller's list
        ' does not grow.
        If xList Is Nothing Then Exit Sub
        If xsection Is Nothing Then
            ReDim xsection(0)
            Index = 0
        Else
            Index = UBound(xsection) + 1
            ReDim Preserve xsection(Index)
        End If
        ' The search starts from the first entry, which has the smallest Side1 because of the
        ' ORDER BY in PopulateXSectionList. This entry is appended as a new slot, so earlier
        ' results are kept.
        xsection(Index) = xList(0)
        diff = System.Math.Abs(xsection(Index).Split(New [Char]() {";"c})(0) - dim1)
        ' An entry replaces the best so far when its Side1 is strictly closer to dim1. On a tie,
        ' it replaces the best only if its Side2 is strictly closer to dim2. Example with dim1=3,
        ' dim2=5 and sizes "2;5", "4;1", "4;6": all are 1 away on Side1, and "2;5" is kept because
        ' its Side2 is exact.
        For i As Integer = LBound(xList) To UBound(xList) - 1
            If System.Math.Abs(xList(i + 1).Split(New [Char]() {";"c})(0) - dim1) = diff Then
                If System.Math.Abs(xList(i + 1).Split(New [Char]() {";"c})(1) - dim2) < System.Math.Abs(xsection(Index).Split(New [Char]() {";"c})(1) - dim2) Then
                    xsection(Index) = xList(i + 1)
                    ' In the tie branch, diff is recomputed but keeps the same value, since the
                    ' new entry is the same distance from dim1.
                    diff = System.Math.Abs(xsection(Index).Split(New [Char]() {";"c})(0) - dim1)
                End If
            Else
                If System.Math.Abs(xList(i + 1).Split(New [Char]() {";"c})(0) - dim1) < diff Then
                    xsection(Index) = xList(i + 1)
                    diff = System.Math.Abs(xsection(Index).Split(New [Char]() {";"c})(0) - dim1)
                End If
            End If
        Next
    End Sub
End Class

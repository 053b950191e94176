' Keeps one open OleDb connection to a material library and reads and edits it through that
' connection. An index table, MaterialTableNameIndex, maps each material name to two per-material
' size tables, one for inch values and one for millimetre values. Nearly every method first
' fetches the material's index row, picks one of those two tables by the unit string given to the
' constructor, and then queries or changes that table. Sizes are pairs of floats with optional
' machining allowance columns, and they reach callers either as "side1;side2" strings or as
' MaterialXSection and MachiningAllowance objects. FindXSection and FindPlate build on
' PopulateXSectionList to choose the stored sizes closest to given dimensions.
Imports System.IO
Imports Microsoft.Office.Interop
Imports System.Security
Imports System.Windows.Forms
Imports VelviNex.ZalbeTo

Public Class MaterialLibrary
    ''' <summary>
    ''' The single connection shared by every method. It is opened in the constructor and never
    ''' reopened, so the object cannot be used after CloseConn sets it to Nothing.
    ''' </summary>
    Private oDatabaseconn As System.Data.OleDb.OleDbConnection
    ''' <summary>
    ''' Unit string that decides which size table is used. Most methods compare it, untrimmed and
    ''' case-insensitively, with "Inch", and any other value selects the MM table. AddMaterial and
    ''' GetMaterialTypeByName trim it first, and the four-argument ModifyMaterial tests for "mm"
    ''' instead.
    ''' </summary>
    Private oUnit As String
    ''' <summary>
    ''' Holds the constructor argument unchanged. In SQL mode it is the full connection string, not
    ''' a folder.
    ''' </summary>
    Private dbPath As String
    ''' <summary>
    ''' Constructor of the class 
    ''' </summary>
    Public Sub New(ByVal DataBasePath As String, ByVal strUnit As String)
        ' Stored before DataBasePath is changed below, so the SQL-mode branch still gets the
        ' caller's exact string.
        dbPath = DataBasePath

        Dim sqlcommon As New SqlDataConnection(dbPath, strUnit, True)

        oUnit = strUnit

        ' Any failure, including the FileNotFoundException below, reaches the caller as an
        ' ArgumentException that carries only the original message.
        Try
            ' When UseSqlConnection is False, DataBasePath is treated as a folder that holds the
            ' library file. Otherwise the stored dbPath is passed straight to OleDbConnection as
            ' its connection string.
            If (Common_Data.UseSqlConnection = False) Then
                ' Adds the separator so the file name can be appended directly. For example,
                ' "C:\Lib" becomes "C:\Lib\".
                If Not DataBasePath.EndsWith("\") Then
                    DataBasePath = DataBasePath & "\"
                End If
                ' The file is looked for first as VESTMDToolsMaterialLibrary with the configured extension, and
                ' VESTMDToolsMaterialLibrary.mdb is the fallback. The fallback rewrites Common_Data.DBExtension, so
                ' later code that reads it sees ".mdb".
                If Not My.Computer.FileSystem.FileExists(DataBasePath & "VESTMDToolsMaterialLibrary" & Common_Data.DBExtension) Then
                    If Not My.Computer.FileSystem.FileExists(DataBasePath & "VESTMDToolsMaterialLibrary.mdb") Then
                        Throw New System.IO.FileNotFoundException("Cavity Library does not exist on specified path")
                    Else
                        Common_Data.DBExtension = ".mdb"
                    End If
                End If
                ' Builds the full file path from the folder, the fixed base name and whichever
                ' extension the checks above left in Common_Data.DBExtension.
                DataBasePath = DataBasePath & "VESTMDToolsMaterialLibrary" & Common_Data.DBExtension
                ' Uses the ACE OLE DB provider with the file path inserted as the Data Source.
                oDatabaseconn = New System.Data.OleDb.OleDbConnection("Provider=Microsoft.ACE.OLEDB.16.0;OLE DB Services = -4;Data Source=" & DataBasePath & ";")
            Else
                oDatabaseconn = New System.Data.OleDb.OleDbConnection(dbPath)

            End If
            ' The connection stays open for the object's lifetime. Every later command and adapter
            ' runs on it without opening it again.
            oDatabaseconn.Open()
        Catch ex As Exception
            Throw New ArgumentException(ex.Message)
        End Try
    End Sub
    '''<summary>
    '''Closes the database connection
    '''</summary>
    Public Sub CloseConn()
        Try
            If Not (oDatabaseconn Is Nothing) Then
                If (oDatabaseconn.State = ConnectionState.Open) Then
                    oDatabaseconn.Close()
                    oDatabaseconn = Nothing
                End If
            End If

        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' returns Material List from the database
    ''' </summary>
    Public Sub GetMaterialList(ByRef MaterialList() As String)
        Dim i As Integer = 0
        Dim oDataAdapter As New System.Data.OleDb.OleDbDataAdapter("Select * from MaterialTableNameIndex order by MaterialName", oDatabaseconn)
        Dim oDataset As New DataSet
        oDataAdapter.Fill(oDataset)


        For Each Row As DataRow In oDataset.Tables(0).Rows
            ' ReDim Preserve keeps the names already copied while extending the array to index i.
            ReDim Preserve MaterialList(i)
            MaterialList(i) = Row("MaterialName").ToString
            i = i + 1
        Next
    End Sub

    ''' <summary>
    ''' Adds the MaterialType and two default-allowance columns to the index table. Any error, such
    ''' as the columns already existing, is swallowed, so repeat calls are quiet. The three-argument
    ''' AddMaterial writes positions 4, 5 and 6 in this order, which lines up when the index table
    ''' had four columns before this ALTER.
    ''' </summary>
    Public Sub AddMaterialTypeColumnIfNotExists()
        Try
            Dim sqlQuery As String
            Dim tableName = "MaterialTableNameIndex"
            sqlQuery = "ALTER TABLE " & tableName & " ADD MaterialType varchar(255), DefaultAllowanceINCH float, DefaultAllowanceMM float"
            Dim oCommand As New System.Data.OleDb.OleDbCommand(sqlQuery, oDatabaseconn)
            oCommand.ExecuteNonQuery()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Returns the material's sizes as MaterialXSection objects ordered by MaterialSize1 and then
    ''' MaterialSize2. An unknown material makes Rows(0) throw. An empty size table leaves the ByRef
    ''' array untouched.
    ''' </summary>
    Public Sub PopulateXSectionList(ByVal MaterialName As String, ByRef XSectionList() As MaterialXSection)

        Dim sqlQuery As String = "Select * from MaterialTableNameIndex where MaterialName=?"
        Dim oDataAdapter2003 As New System.Data.OleDb.OleDbDataAdapter(sqlQuery, oDatabaseconn)
        oDataAdapter2003.SelectCommand.Parameters.AddWithValue("@MaterialName", MaterialName)
        Dim oDataSet2003 As New Data.DataSet
        oDataAdapter2003.Fill(oDataSet2003)
        Dim tableName As String
        ' "Inch" in any letter case selects the inch table. Every other unit value selects the MM
        ' table.
        If oUnit.ToLower() = "Inch".ToLower() Then
            tableName = oDataSet2003.Tables(0).Rows(0).Item("MaterialSizeTableNameInch").ToString()
        Else
            tableName = oDataSet2003.Tables(0).Rows(0).Item("MaterialSizeTableNameMM").ToString()
        End If

        ' QuoteName brackets the stored table name so that it is read as one identifier even if it
        ' contains spaces or symbols.
        sqlQuery = "Select * from " & QuoteName(tableName) & " order by MaterialSize1, MaterialSize2"
        oDataAdapter2003 = New System.Data.OleDb.OleDbDataAdapter(sqlQuery, oDatabaseconn)
        oDataSet2003 = New Data.DataSet
        oDataAdapter2003.Fill(oDataSet2003)
        Dim i As Integer = 0
        For Each Row As Data.DataRow In oDataSet2003.Tables(0).Rows
            ReDim Preserve XSectionList(i)
            Dim oXsection As New MaterialXSection

            ' Each value is turned into text, trimmed and parsed. An empty or non-numeric field
            ' makes Double.Parse throw, and the method stops there.
            oXsection.Side1 = Double.Parse(Trim(Row.Item("MaterialSize1").ToString()))
            oXsection.Side2 = Double.Parse(Trim(Row.Item("MaterialSize2")).ToString())

            XSectionList(i) = oXsection
            i = i + 1
        Next

        oDataSet2003.Dispose()
        oDataAdapter2003.Dispose()

        oDataSet2003 = Nothing
        oDataAdapter2003 = Nothing
    End Sub

    ''' <summary>
    ''' Returns the sizes as "side1;side2" strings together with each row's first column in ID. Both
    ''' arrays grow together, so ID(i) belongs to XSectionList(i). For example, a row with ID 7, 2.5
    ''' and 10 gives "2.5;10" and 7.
    ''' </summary>
    Public Sub PopulateXSectionList(ByVal MaterialName As String, ByRef XSectionList() As String, ByRef ID() As Integer)

        Dim sqlQuery As String = "Select * from MaterialTableNameIndex where MaterialName=?"
        Dim oDataAdapter2003 As New System.Data.OleDb.OleDbDataAdapter(sqlQuery, oDatabaseconn)
        oDataAdapter2003.SelectCommand.Parameters.AddWithValue("@MaterialName", MaterialName)
        Dim oDataSet2003 As New Data.DataSet
        oDataAdapter2003.Fill(oDataSet2003)
        Dim tableName As String
        If oUnit.ToLower() = "Inch".ToLower() Then
            tableName = oDataSet2003.Tables(0).Rows(0).Item("MaterialSizeTableNameInch").ToString()
        Else
            tableName = oDataSet2003.Tables(0).Rows(0).Item("MaterialSizeTableNameMM").ToString()
        End If

        oDataSet2003.Dispose()
        oDataAdapter2003.Dispose()

        oDataSet2003 = Nothing
        oDataAdapter2003 = Nothing

        sqlQuery = "Select * from " & QuoteName(tableName) & " order by MaterialSize1, MaterialSize2"
        oDataAdapter2003 = New System.Data.OleDb.OleDbDataAdapter(sqlQuery, oDatabaseconn)
        oDataSet2003 = New Data.DataSet
        oDataAdapter2003.Fill(oDataSet2003)
        Dim i As Integer = 0
        For Each Row As Data.DataRow In oDataSet2003.Tables(0).Rows
            ReDim Preserve XSectionList(i)
            ReDim Preserve ID(i)

            ' Both sides go through Double.Parse before they are joined, so each part is the text
            ' form of a Double rather than the raw field text.
            XSectionList(i) = Double.Parse(Trim(Row.Item("MaterialSize1")).ToString()) & ";" & Double.Parse(Trim(Row.Item("MaterialSize2")).ToString())
            ' Row(0) is the first column, which AddMaterial creates as the IDENTITY ID, and it is
            ' converted implicitly to Integer.
            ID(i) = Row(0)

            i = i + 1
        Next

        oDataSet2003.Dispose()
        oDataAdapter2003.Dispose()

        oDataSet2003 = Nothing
        oDataAdapter2003 = Nothing

    End Sub

    ''' <summary>
    ''' Creates a material only if its name is not already indexed. It builds two table names,
    ''' creates both size tables without allowance columns, and then appends the index row through
    ''' the adapter.
    ''' </summary>
    Public Sub AddMaterial(ByVal MaterialName As String)
        If Not IsMaterialexists(MaterialName) Then
            Dim sqlquery As String = "SELECT * FROM MaterialTableNameIndex "
            Dim oDataAdapter As New System.Data.OleDb.OleDbDataAdapter(sqlquery, oDatabaseconn)
            Dim oDataset As New Data.DataSet
            oDataAdapter.Fill(oDataset)
            ' The command builder derives the INSERT that Update uses at the end from the
            ' adapter's SELECT.
            Dim cmdBuilder As New System.Data.OleDb.OleDbCommandBuilder(oDataAdapter)
            Dim strSplitist() As String
            Dim str As String
            Dim str1 As String
            Dim J As Integer
            ' Split with no arguments breaks on whitespace, and the pieces are rejoined with
            ' underscores. For example, "Mild Steel 1.2" becomes "Mild_Steel_1.2". Two spaces in a
            ' row leave an empty piece, which gives a double underscore.
            strSplitist = MaterialName.Split()
            If UBound(strSplitist) > 0 Then
                For J = LBound(strSplitist) To UBound(strSplitist)
                    If J = 0 Then
                        str = strSplitist(J)
                    Else
                        str = str & "_" & strSplitist(J)
                    End If
                Next J
                ' Continuing the example, the inch name becomes "MaterialSize_Mild_Steel_1.2INCH"
                ' before the symbol replacement below.
                str1 = "MaterialSize_" & str & "INCH"
                str = "MaterialSize_" & str & "MM"
            Else
                str1 = "MaterialSize_" & MaterialName & "INCH"
                str = "MaterialSize_" & MaterialName & "MM"
            End If
            Dim arr() As String
            ' Each listed character, including space and backslash, is replaced by an underscore.
            ' The example then becomes "MaterialSize_Mild_Steel_1_2INCH".
            arr = New String() {".", ",", "<", ">", ":", "?", Chr(34), "/", "{", "[", "}", "]", "`", "~", "!", "@", "#", "$", "%", "^", "&", "*", "(", ")", "-", "+", "=", "|", " ", "\"}
            For J = LBound(arr) To UBound(arr)
                str1 = Replace(str1, arr(J), "_", Compare:=CompareMethod.Binary)
                str = Replace(str, arr(J), "_", Compare:=CompareMethod.Binary)
            Next J
            ' The table name is not bracketed here, so the replacement loop above is what keeps it
            ' a plain identifier in this statement.
            sqlquery = "CREATE TABLE " & str1 & " (ID int NOT NULL IDENTITY, MaterialSize1 float, MaterialSize2 float)"
            Dim oCommand As New System.Data.OleDb.OleDbCommand
            oCommand.CommandText = sqlquery
            oCommand.Connection = oDatabaseconn
            oCommand.ExecuteNonQuery()
            sqlquery = "CREATE TABLE " & str & " (ID int NOT NULL IDENTITY, MaterialSize1 float, MaterialSize2 float)"
            oCommand = New System.Data.OleDb.OleDbCommand(sqlquery, oDatabaseconn)
            oCommand.ExecuteNonQuery()
            ' The new row is filled by column position: 1 is the name, 2 is the inch table and 3
            ' is the MM table, with column 0 left unset. The stored names are the rewritten ones,
            ' and later lookups read them from here rather than rebuilding them.
            Dim oRow As DataRow = oDataset.Tables(0).NewRow
            oRow(1) = MaterialName
            oRow(2) = str1
            oRow(3) = str
            oDataset.Tables(0).Rows.Add(oRow)
            ' Update runs only after both CREATE TABLE commands succeed. If the second CREATE
            ' fails, the first table exists but no index row points to it.
            oDataAdapter.Update(oDataset)
        End If
    End Sub

    ''' <summary>
    ''' Returns sizes as raw "side1;side2" text with no numeric conversion, sorted like the other
    ''' overloads. getXSection reads this form.
    ''' </summary>
    Public Sub PopulateXSectionList(ByVal MaterialName As String, ByRef XSectionList() As String)

        Dim sqlQuery As String = "Select * from MaterialTableNameIndex where MaterialName=?"
        Dim oDataAdapter As New System.Data.OleDb.OleDbDataAdapter(sqlQuery, oDatabaseconn)
        oDataAdapter.SelectCommand.Parameters.AddWithValue("@MaterialName", MaterialName)
        Dim oDataSet As New Data.DataSet
        oDataAdapter.Fill(oDataSet)
        Dim tableName As String

        If oUnit.ToLower() = "Inch".ToLower() Then
            tableName = oDataSet.Tables(0).Rows(0).Item("MaterialSizeTableNameInch").ToString()
        Else
            tableName = oDataSet.Tables(0).Rows(0).Item("MaterialSizeTableNameMM").ToString()
        End If

        oDataSet.Dispose()
        oDataAdapter.Dispose()

        oDataSet = Nothing
        oDataAdapter = Nothing

        sqlQuery = "Select * from " & QuoteName(tableName) & " order by MaterialSize1, MaterialSize2"
        oDataAdapter = New System.Data.OleDb.OleDbDataAdapter(sqlQuery, oDatabaseconn)
        oDataSet = New Data.DataSet
        oDataAdapter.Fill(oDataSet)
        Dim i As Integer = 0
        For Each Row As Data.DataRow In oDataSet.Tables(0).Rows
            ReDim Preserve XSectionList(i)
            ' Trim is applied to each field before ToString, so a NULL size would throw during the
            ' conversion to String rather than produce an empty part.
            XSectionList(i) = Trim(Row.Item("MaterialSize1")).ToString() & ";" & Trim(Row.Item("MaterialSize2")).ToString()
            i = i + 1
        Next

    End Sub

    ''' <summary>
    ''' Returns sizes and machining allowances as parallel arrays of MaterialXSection and
    ''' MachiningAllowance. The ALTER first adds allowance columns to size tables created by the
    ''' one-argument AddMaterial. It runs on every call, and its failure, such as the columns
    ''' already existing, is ignored.
    ''' </summary>
    Public Sub PopulateXSectionList(ByVal MaterialName As String, ByRef XSectionList() As MaterialXSection, ByRef MatMachiningAllowance() As MachiningAllowance)

        Dim sqlQuery As String = "Select * from MaterialTableNameIndex where MaterialName=?"
        Dim oDataAdapter As New System.Data.OleDb.OleDbDataAdapter(sqlQuery, oDatabaseconn)
        oDataAdapter.SelectCommand.Parameters.AddWithValue("@MaterialName", MaterialName)
        Dim oDataSet As New Data.DataSet
        oDataAdapter.Fill(oDataSet)
        Dim tableName As String
        If oUnit.ToLower() = "Inch".ToLower() Then
            tableName = oDataSet.Tables(0).Rows(0).Item("MaterialSizeTableNameInch").ToString()
        Else
            tableName = oDataSet.Tables(0).Rows(0).Item("MaterialSizeTableNameMM").ToString()
        End If

        'Alter Database
        Try
            ' The ALTER must come before the SELECT so that the fetched rows carry the allowance
            ' columns.
            sqlQuery = "ALTER TABLE " & QuoteName(tableName) & " ADD MachiningAllowance1 float, MachiningAllowance2 float"
            Dim oCommand As New System.Data.OleDb.OleDbCommand(sqlQuery, oDatabaseconn)
            oCommand.ExecuteNonQuery()
        Catch ex As Exception
        End Try

        sqlQuery = "Select * from " & QuoteName(tableName) & " order by MaterialSize1, MaterialSize2"
        oDataAdapter = New System.Data.OleDb.OleDbDataAdapter(sqlQuery, oDatabaseconn)
        oDataSet = New Data.DataSet
        oDataAdapter.Fill(oDataSet)
        Dim i As Integer = 0
        For Each Row As Data.DataRow In oDataSet.Tables(0).Rows
            ReDim Preserve XSectionList(i)
            Dim oXsection As New MaterialXSection
            ReDim Preserve MatMachiningAllowance(i)
            Dim mAllowance As New MachiningAllowance

            ' Sizes pass through Common_Data.evaluateCircleDia instead of Double.Parse. A failure
            ' here is not caught and ends the method.
            oXsection.Side1 = Common_Data.evaluateCircleDia(Trim(Row.Item("MaterialSize1").ToString()))
            oXsection.Side2 = Common_Data.evaluateCircleDia(Trim(Row.Item("MaterialSize2")).ToString())

            XSectionList(i) = oXsection
            ' Each allowance is converted on its own. Any exception while reading or converting it
            ' sets that allowance to 0.0, so one bad value does not stop the list.
            Try
                mAllowance.MachinigAllowance1 = Common_Data.evaluateCircleDia(Trim(Row.Item("MachiningAllowance1").ToString()))
            Catch ex As Exception
                mAllowance.MachinigAllowance1 = 0.0
            End Try
            Try
                mAllowance.MachinigAllowance2 = Common_Data.evaluateCircleDia(Trim(Row.Item("MachiningAllowance2")).ToString())
            Catch ex As Exception
                mAllowance.MachinigAllowance2 = 0.0
            End Try

            MatMachiningAllowance(i) = mAllowance
            i = i + 1
        Next

        oDataSet.Dispose()
        oDataAdapter.Dispose()

        oDataSet = Nothing
        oDataAdapter = Nothing
    End Sub

    ''' <summary>
    ''' String form of the allowance overload. Sizes come back as trimmed "side1;side2" text, and
    ''' allowances as "a1;a2" in a parallel array. It also runs the same tolerant ALTER before
    ''' reading.
    ''' </summary>
    Public Sub PopulateXSectionList(ByVal MaterialName As String, ByRef XSectionList() As String, ByRef MatMachiningAllowance() As String)

        Dim sqlQuery As String = "Select * from MaterialTableNameIndex where MaterialName=?"
        Dim oDataAdapter As New System.Data.OleDb.OleDbDataAdapter(sqlQuery, oDatabaseconn)
        oDataAdapter.SelectCommand.Parameters.AddWithValue("@MaterialName", MaterialName)
        Dim oDataSet As New Data.DataSet
        oDataAdapter.Fill(oDataSet)
        Dim tableName As String
        If oUnit.ToLower() = "Inch".ToLower() Then
            tableName = oDataSet.Tables(0).Rows(0).Item("MaterialSizeTableNameInch").ToString()
        Else
            tableName = oDataSet.Tables(0).Rows(0).Item("MaterialSizeTableNameMM").ToString()
        End If

        'Alter Database
        Try
            sqlQuery = "ALTER TABLE " & QuoteName(tableName) & " ADD MachiningAllowance1 float,MachiningAllowance2 float"
            Dim oCommand As New System.Data.OleDb.OleDbCommand(sqlQuery, oDatabaseconn)
            oCommand.ExecuteNonQuery()
        Catch ex As Exception
        End Try

        oDataSet.Dispose()
        oDataAdapter.Dispose()

        oDataSet = Nothing
        oDataAdapter = Nothing

        sqlQuery = "Select * from " & QuoteName(tableName) & " order by MaterialSize1, MaterialSize2"
        oDataAdapter = New System.Data.OleDb.OleDbDataAdapter(sqlQuery, oDatabaseconn)
        oDataSet = New Data.DataSet
        oDataAdapter.Fill(oDataSet)
        Dim i As Integer = 0
        For Each Row As Data.DataRow In oDataSet.Tables(0).Rows
            ReDim Preserve XSectionList(i)
            ' ToString is called before Trim here, so NULL sizes give an empty part, for example
            ' ";".
            XSectionList(i) = Trim(Row.Item("MaterialSize1").ToString()) & ";" & Trim(Row.Item("MaterialSize2").ToString())

            ReDim Preserve MatMachiningAllowance(i)

            Try
                ' Here Trim receives the raw field. A NULL allowance fails the conversion to
                ' String, and the Catch stores "0;0" for that row.
                MatMachiningAllowance(i) = Trim(Row.Item("MachiningAllowance1")).ToString() & ";" & Trim(Row.Item("MachiningAllowance2")).ToString()
            Catch ex As Exception
                MatMachiningAllowance(i) = "0;0"
            End Try

            i = i + 1
        Next

    End Sub

    ''' <summary>
    ''' Combines sizes converted by evaluateCircleDia, "a1;a2" allowance text and row IDs in three
    ''' parallel arrays. DeleteMaterialXSection uses it and compares against evaluateCircleDia of
    ''' its own input, so both sides come from the same conversion.
    ''' </summary>
    Public Sub PopulateXSectionList(ByVal MaterialName As String, ByRef XSectionList() As String, ByRef MatMachiningAllowance() As String, ByRef ID() As Integer)

        Dim sqlQuery As String = "Select * from MaterialTableNameIndex where MaterialName=?"
        Dim oDataAdapter As New System.Data.OleDb.OleDbDataAdapter(sqlQuery, oDatabaseconn)
        oDataAdapter.SelectCommand.Parameters.AddWithValue("@MaterialName", MaterialName)
        Dim oDataSet As New Data.DataSet
        oDataAdapter.Fill(oDataSet)
        Dim tableName As String
        If oUnit.ToLower() = "Inch".ToLower() Then
            tableName = oDataSet.Tables(0).Rows(0).Item("MaterialSizeTableNameInch").ToString()
        Else
            tableName = oDataSet.Tables(0).Rows(0).Item("MaterialSizeTableNameMM").ToString()
        End If

        'Alter Database
        Try
            sqlQuery = "ALTER TABLE " & QuoteName(tableName) & " ADD MachiningAllowance1 float, MachiningAllowance2 float"
            Dim oCommand As New System.Data.OleDb.OleDbCommand(sqlQuery, oDatabaseconn)
            oCommand.ExecuteNonQuery()
        Catch ex As Exception
        End Try
        oDataSet.Dispose()
        oDataAdapter.Dispose()

        oDataSet = Nothing
        oDataAdapter = Nothing

        sqlQuery = "Select * from " & QuoteName(tableName) & " order by MaterialSize1, MaterialSize2"
        oDataAdapter = New System.Data.OleDb.OleDbDataAdapter(sqlQuery, oDatabaseconn)
        oDataSet = New Data.DataSet
        oDataAdapter.Fill(oDataSet)
        Dim i As Integer = 0
        For Each Row As Data.DataRow In oDataSet.Tables(0).Rows
            ReDim Preserve XSectionList(i)
            ReDim Preserve ID(i)
            ReDim Preserve MatMachiningAllowance(i)
            XSectionList(i) = Common_Data.evaluateCircleDia(Trim(Row.Item("MaterialSize1")).ToString()) & ";" & Common_Data.evaluateCircleDia(Trim(Row.Item("MaterialSize2")).ToString())
            ' Column 0 of the row, the table's ID, is kept in step with XSectionList so that a
            ' matched size can be turned into its ID.
            ID(i) = Row(0)

            Try
                MatMachiningAllowance(i) = Trim(Row.Item("MachiningAllowance1")).ToString() & ";" & Trim(Row.Item("MachiningAllowance2")).ToString()
            Catch ex As Exception
                MatMachiningAllowance(i) = "0;0"
            End Try

            i = i + 1
        Next

        oDataSet.Dispose()
        oDataAdapter.Dispose()

        oDataSet = Nothing
        oDataAdapter = Nothing
    End Sub

    ''' <summary>
    ''' Like the one-argument AddMaterial, but it creates both size tables with allowance columns
    ''' and also fills MaterialType and the default allowance for the current unit. The other unit's
    ''' default column stays empty in the new row.
    ''' </summary>
    Public Sub AddMaterial(ByVal MaterialName As String, ByVal MaterialType As String, ByVal DefaultMachiningAllowance As Double)
        If Not IsMaterialexists(MaterialName) Then
            Dim sqlQuery As String = "SELECT * FROM MaterialTableNameIndex "
            Dim oDataAdapter As New System.Data.OleDb.OleDbDataAdapter(sqlQuery, oDatabaseconn)
            Dim oDataset As New Data.DataSet
            oDataAdapter.Fill(oDataset)

            Dim cmdBuilder As New System.Data.OleDb.OleDbCommandBuilder(oDataAdapter)
            Dim tableNamebsp As String
            Dim tableNameMM As String
            Dim string_Renamed As String
            Dim i As Integer
            Dim strSplitList() As String
            strSplitList = MaterialName.Split()
            If UBound(strSplitList) > 0 Then
                For i = LBound(strSplitList) To UBound(strSplitList)
                    If i = 0 Then
                        string_Renamed = strSplitList(i)
                    Else
                        string_Renamed = string_Renamed & "_" & strSplitList(i)
                    End If
                Next i
                tableNamebsp = "MaterialSize_" & string_Renamed & "INCH"
                tableNameMM = "MaterialSize_" & string_Renamed & "MM"
            Else
                tableNamebsp = "MaterialSize_" & MaterialName & "INCH"
                tableNameMM = "MaterialSize_" & MaterialName & "MM"
            End If

            Dim arr() As String
            arr = New String() {".", ",", "<", ">", ":", "?", Chr(34), "/", "{", "[", "}", "]", "`", "~", "!", "@", "#", "$", "%", "^", "&", "*", "(", ")", "-", "+", "=", "|", " ", "\"}

            For i = LBound(arr) To UBound(arr)
                ' Replace is called without a Compare argument here, so it uses its default binary
                ' comparison, the same as the explicit form in the other AddMaterial.
                tableNamebsp = Replace(tableNamebsp, arr(i), "_")
                tableNameMM = Replace(tableNameMM, arr(i), "_")
            Next i

            sqlQuery = "CREATE TABLE " & tableNamebsp & " (ID int NOT NULL IDENTITY, MaterialSize1 float, MaterialSize2 float,MachiningAllowance1 float,MachiningAllowance2 float)"
            Dim oCommand As New System.Data.OleDb.OleDbCommand
            oCommand.CommandText = sqlQuery
            oCommand.Connection = oDatabaseconn
            oCommand.ExecuteNonQuery()

            sqlQuery = "CREATE TABLE " & tableNameMM & " (ID int NOT NULL IDENTITY, MaterialSize1 float, MaterialSize2 float,MachiningAllowance1 float,MachiningAllowance2 float)"
            oCommand = New System.Data.OleDb.OleDbCommand(sqlQuery, oDatabaseconn)
            oCommand.ExecuteNonQuery()
            Dim oRow As DataRow = oDataset.Tables(0).NewRow
            oRow(1) = MaterialName
            oRow(2) = tableNamebsp
            oRow(3) = tableNameMM
            ' Columns 4 to 6 are written by position. They must match the order MaterialType,
            ' DefaultAllowanceINCH, DefaultAllowanceMM that AddMaterialTypeColumnIfNotExists adds.
            oRow(4) = MaterialType
            ' The unit is trimmed and compared case-insensitively with "inch". For example, " Inch
            ' " writes column 5, and anything else writes column 6.
            If Trim(oUnit).ToUpper() = "inch".ToUpper() Then
                oRow(5) = DefaultMachiningAllowance
            Else
                oRow(6) = DefaultMachiningAllowance
            End If

            oDataset.Tables(0).Rows.Add(oRow)
            oDataAdapter.Update(oDataset)
        End If
    End Sub

    ''' <summary>
    ''' Returns the material's type and its default allowance for the current unit as text. NULL
    ''' fields come back as empty strings through ToString. An unknown material makes Rows(0) throw.
    ''' </summary>
    Public Sub GetMaterialTypeByName(ByVal MaterialName As String, ByRef MaterialType As String, ByRef DefaultAllowance As String)
        Dim sqlQuery As String = "Select * from MaterialTableNameIndex where MaterialName=?"
        Dim oDataAdapter As New System.Data.OleDb.OleDbDataAdapter(sqlQuery, oDatabaseconn)
        oDataAdapter.SelectCommand.Parameters.AddWithValue("@MaterialName", MaterialName)
        Dim oDataSet As New Data.DataSet
        oDataAdapter.Fill(oDataSet)

        MaterialType = oDataSet.Tables(0).Rows(0).Item("MaterialType").ToString()

        If Trim(oUnit).ToUpper() = "inch".ToUpper() Then
            DefaultAllowance = oDataSet.Tables(0).Rows(0).Item("DefaultAllowanceINCH").ToString()
        Else
            DefaultAllowance = oDataSet.Tables(0).Rows(0).Item("DefaultAllowanceMM").ToString()
        End If

        oDataSet.Dispose()
        oDataAdapter.Dispose()

        oDataSet = Nothing
        oDataAdapter = Nothing
    End Sub

    ''' <summary>
    ''' Removes a material by dropping both of its size tables and then deleting its index row.
    ''' Errors appear in message boxes instead of being thrown to the caller.
    ''' </summary>
    Public Sub DeleteMaterialName(ByVal MaterialName As String)

        Try

            Dim sqlQuery As String = "Select * from MaterialTableNameIndex where MaterialName=?"
            Dim oDataAdapter As New System.Data.OleDb.OleDbDataAdapter(sqlQuery, oDatabaseconn)
            oDataAdapter.SelectCommand.Parameters.AddWithValue("@MaterialName", MaterialName)
            Dim oDataSet As New Data.DataSet

            oDataAdapter.Fill(oDataSet)

            ' A failed DROP, for example when a table is missing, is reported, but execution still
            ' goes on to the DELETE. The index row is removed even if a size table could not be
            ' dropped.
            Try
                Dim tableName As String
                tableName = oDataSet.Tables(0).Rows(0).Item("MaterialSizeTableNameInch").ToString()
                sqlQuery = "DROP TABLE " & QuoteName(tableName)
                Dim oCommand As New System.Data.OleDb.OleDbCommand(sqlQuery, oDatabaseconn)
                oCommand.ExecuteNonQuery()


                tableName = oDataSet.Tables(0).Rows(0).Item("MaterialSizeTableNameMM").ToString()
                sqlQuery = "DROP TABLE " & QuoteName(tableName)
                oCommand = New System.Data.OleDb.OleDbCommand(sqlQuery, oDatabaseconn)
                oCommand.ExecuteNonQuery()
            Catch ex As Exception
                MsgBox(ex.Message, MsgBoxStyle.Critical, "Material Database Utility")
            End Try


            ' The DELETE is parameterised and removes every index row with this exact name.
            sqlQuery = "DELETE FROM MaterialTableNameIndex WHERE MaterialName=?"
            Dim oCommand2 As New System.Data.OleDb.OleDbCommand(sqlQuery, oDatabaseconn)
            oCommand2.Parameters.AddWithValue("@MaterialName", MaterialName)
            oCommand2.ExecuteNonQuery()

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, "Material Database Utility")
        End Try
    End Sub

    ''' <summary>
    ''' Renames a material if the new name is not already indexed. It updates the index name,
    ''' updates the stored table names, and then renames both physical tables. When the new name
    ''' exists, nothing happens and nothing is reported.
    ''' </summary>
    Public Sub ModifyMaterial(ByVal oldMaterialName As String, ByVal newMaterialName As String)
        If Not IsMaterialexists(newMaterialName) Then
            'Update in MaterialTableNameIndex
            Dim sqlQuery As String = "UPDATE MaterialTableNameIndex " & _
            " SET MaterialName = ? " & _
            "WHERE MaterialName = ?"
            Dim oCommand As New System.Data.OleDb.OleDbCommand(sqlQuery, oDatabaseconn)
            oCommand.Parameters.AddWithValue("@NewMaterialName", newMaterialName)
            oCommand.Parameters.AddWithValue("@OldMaterialName", oldMaterialName)
            oCommand.ExecuteNonQuery()
            'Update in MaterialTableNameIndex and Changed the tablename MaterialSize_INCH field
            Dim newtablename As String = "MaterialSize_" & newMaterialName & "Inch"
            Dim oldtablename As String = "MaterialSize_" & oldMaterialName & "Inch"
            sqlQuery = "UPDATE MaterialTableNameIndex " & _
            " SET MaterialSizeTableNameInch = ? " & _
            "WHERE MaterialSizeTableNameInch = ?"
            oCommand = New System.Data.OleDb.OleDbCommand(sqlQuery, oDatabaseconn)
            oCommand.Parameters.AddWithValue("@NewTableName", newtablename)
            oCommand.Parameters.AddWithValue("@OldTableName", oldtablename)
            oCommand.ExecuteNonQuery()

            Dim newtablenameMM As String = "MaterialSize_" & newMaterialName & "MM"
            Dim oldtablenameMM As String = "MaterialSize_" & oldMaterialName & "MM"
            'Update in MaterialTableNameIndex and Changed the tablename MaterialSize_MM field
            sqlQuery = "UPDATE MaterialTableNameIndex " & _
            " SET MaterialSizeTableNameMM = ? " & _
            "WHERE MaterialSizeTableNameMM = ?"
            oCommand = New System.Data.OleDb.OleDbCommand(sqlQuery, oDatabaseconn)
            oCommand.Parameters.AddWithValue("@NewTableName", newtablenameMM)
            oCommand.Parameters.AddWithValue("@OldTableName", oldtablenameMM)
            oCommand.ExecuteNonQuery()
            'Rename the Inch and MM tables
            If Common_Data.UseSqlConnection = False Then
                ' For a file database, DAO opens the same file named by the connection's
                ' DataSource and renames each TableDef. Item throws if a table with the old name
                ' is not found.
                Dim dao As New Microsoft.Office.Interop.Access.Dao.DBEngine

                Dim db As Microsoft.Office.Interop.Access.Dao.Database
                db = dao.Workspaces(0).OpenDatabase(oDatabaseconn.DataSource())

                db.TableDefs.Item(oldtablename).Name = newtablename
                db.TableDefs.Item(oldtablenameMM).Name = newtablenameMM
            Else
                ' On a SQL connection the rename uses sp_rename. Its two positional parameters are
                ' bound in order, old name first and new name second.
                sqlQuery = "EXEC sp_rename ?, ?"
                oCommand = New System.Data.OleDb.OleDbCommand(sqlQuery, oDatabaseconn)
                oCommand.Parameters.AddWithValue("@OldTableName", oldtablename)
                oCommand.Parameters.AddWithValue("@NewTableName", newtablename)
                oCommand.ExecuteNonQuery()

                sqlQuery = "EXEC sp_rename ?, ?"
                oCommand = New System.Data.OleDb.OleDbCommand(sqlQuery, oDatabaseconn)
                oCommand.Parameters.AddWithValue("@OldTableName", oldtablenameMM)
                oCommand.Parameters.AddWithValue("@NewTableName", newtablenameMM)
                oCommand.ExecuteNonQuery()

            End If

        End If


    End Sub

    ''' <summary>
    ''' Updates a material's name, type and default allowance. A new name that differs from the old
    ''' one only by letter case or surrounding spaces counts as the same material, so an unchanged
    ''' name still allows the type and allowance to be edited.
    ''' </summary>
    Public Sub ModifyMaterial(ByVal oldMaterialName As String, ByVal newMaterialName As String, ByVal newMaterialType As String, ByVal DefaultAllowance As String)

        Dim newflag As Boolean = False
        ' For example, old "steel" and new "Steel " are equal after upper-casing and trimming, so
        ' newflag is set without the existence check, and the name UPDATE below is skipped.
        If Trim(oldMaterialName.ToUpper()) = Trim(newMaterialName.ToUpper()) Then
            newflag = True
        Else
            If Not IsMaterialexists(newMaterialName) Then
                newflag = True
            End If
        End If


        If newflag = True Then
            Dim AllowanceINCH As String
            Dim AllowanceMM As String
            ' Only one of the two locals is assigned. The SQL choice below repeats the same "mm"
            ' test, so it reads the local that was filled.
            If oUnit.ToUpper() = "mm".ToUpper Then
                AllowanceMM = DefaultAllowance
            Else
                AllowanceINCH = DefaultAllowance
            End If
            'Update in MaterialTableNameIndex
            Dim sqlQuery As String
            If Not oldMaterialName.ToUpper().Trim() = newMaterialName.ToUpper().Trim() Then
                sqlQuery = "UPDATE MaterialTableNameIndex " & _
                          " SET MaterialName = ? " & _
                          "WHERE MaterialName = ?"
                Dim oCommand1 As New System.Data.OleDb.OleDbCommand(sqlQuery, oDatabaseconn)
                oCommand1.Parameters.AddWithValue("@NewMaterialName", newMaterialName)
                oCommand1.Parameters.AddWithValue("@OldMaterialName", oldMaterialName)
                oCommand1.ExecuteNonQuery()
            End If

            'Update in MaterialTableNameIndex and Changed the tablename MaterialSize_INCH field
            Dim newtablename As String = "MaterialSize_" & newMaterialName & "Inch"
            Dim oldtablename As String = "MaterialSize_" & oldMaterialName & "Inch"
            Dim oCommand As System.Data.OleDb.OleDbCommand
            If oUnit.ToUpper() = "mm".ToUpper Then
                ' The allowance is parsed with Double.Parse and written into the SQL text. A
                ' non-numeric DefaultAllowance throws here, after the name UPDATE above has
                ' already run.
                sqlQuery = "UPDATE MaterialTableNameIndex " & _
                    " SET MaterialSizeTableNameInch = ?, " & _
                    "MaterialType = ?, DefaultAllowanceMM = " & Double.Parse(AllowanceMM) & " " & _
                    "WHERE MaterialSizeTableNameInch = ?"
            Else
                sqlQuery = "UPDATE MaterialTableNameIndex " & _
                    " SET MaterialSizeTableNameInch = ?, " & _
                    "MaterialType = ?, DefaultAllowanceINCH = " & Double.Parse(AllowanceINCH) & " " & _
                    "WHERE MaterialSizeTableNameInch = ?"
            End If
            ' Parameters bind in order to the three ? marks: the new inch table name, the type and
            ' the old inch table name in the WHERE clause.
            oCommand = New System.Data.OleDb.OleDbCommand(sqlQuery, oDatabaseconn)
            oCommand.Parameters.AddWithValue("@NewTableName", newtablename)
            oCommand.Parameters.AddWithValue("@MaterialType", newMaterialType)
            oCommand.Parameters.AddWithValue("@OldTableName", oldtablename)
            oCommand.ExecuteNonQuery()

            ' Adds allowance columns to the inch table under its new name. Failures are ignored,
            ' as they are for the other ALTER statements in this class.
            Try
                sqlQuery = "ALTER TABLE " & QuoteName(newtablename) & " ADD MachiningAllowance1 float, MachiningAllowance2 float"
                Dim oCommand3 As New System.Data.OleDb.OleDbCommand(sqlQuery, oDatabaseconn)
                oCommand3.ExecuteNonQuery()
            Catch ex As Exception

            End Try

            ' The MM table name and both physical tables change only when the name actually
            ' changed. Otherwise the Else branch below only tries to add allowance columns to the
            ' existing MM table.
            If Not oldMaterialName.ToUpper().Trim() = newMaterialName.ToUpper().Trim() Then
                Dim newtablenameMM As String = "MaterialSize_" & newMaterialName & "MM"
                Dim oldtablenameMM As String = "MaterialSize_" & oldMaterialName & "MM"
                'Update in MaterialTableNameIndex and Changed the tablename MaterialSize_MM field
                sqlQuery = "UPDATE MaterialTableNameIndex " & _
                       " SET MaterialSizeTableNameMM = ? " & _
                       "WHERE MaterialSizeTableNameMM = ?"
                Dim oCommand4 As New System.Data.OleDb.OleDbCommand(sqlQuery, oDatabaseconn)
                oCommand4.Parameters.AddWithValue("@NewTableName", newtablenameMM)
                oCommand4.Parameters.AddWithValue("@OldTableName", oldtablenameMM)
                oCommand4.ExecuteNonQuery()

                Try
                    sqlQuery = "ALTER TABLE " & QuoteName(newtablenameMM) & " ADD MachiningAllowance1 float, MachiningAllowance2 float"
                    Dim oCommand5 As New System.Data.OleDb.OleDbCommand(sqlQuery, oDatabaseconn)
                    oCommand5.ExecuteNonQuery()
                Catch ex As Exception

                End Try


                'Rename the Inch and MM tables
                If Common_Data.UseSqlConnection = False Then
                    Dim dao As New Microsoft.Office.Interop.Access.Dao.DBEngine

                    Dim db As Microsoft.Office.Interop.Access.Dao.Database = dao.Workspaces(0).OpenDatabase(oDatabaseconn.DataSource())

                    db.TableDefs.Item(oldtablename).Name = newtablename
                    db.TableDefs.Item(oldtablenameMM).Name = newtablenameMM
                Else

                    sqlQuery = "EXEC sp_rename ?, ?"
                    Dim oCommand6 As New System.Data.OleDb.OleDbCommand(sqlQuery, oDatabaseconn)
                    oCommand6.Parameters.AddWithValue("@OldTableName", oldtablename)
                    oCommand6.Parameters.AddWithValue("@NewTableName", newtablename)
                    oCommand6.ExecuteNonQuery()

                    sqlQuery = "EXEC sp_rename ?, ?"
                    Dim oCommand7 As New System.Data.OleDb.OleDbCommand(sqlQuery, oDatabaseconn)
                    oCommand7.Parameters.AddWithValue("@OldTableName", oldtablenameMM)
                    oCommand7.Parameters.AddWithValue("@NewTableName", newtablenameMM)
                    oCommand7.ExecuteNonQuery()
                End If
            Else
                Dim oldtablenameMM As String = "MaterialSize_" & oldMaterialName & "MM"
                Try
                    sqlQuery = "ALTER TABLE " & QuoteName(oldtablenameMM) & " ADD MachiningAllowance1 float, MachiningAllowance2 float"
                    Dim oCommand5 As New System.Data.OleDb.OleDbCommand(sqlQuery, oDatabaseconn)
                    oCommand5.ExecuteNonQuery()
                Catch ex As Exception

                End Try
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns True when at least one index row has the trimmed name. The comparison is a plain
    ''' parameterised equality, so its case rules are those of the database.
    ''' </summary>
    Public Function IsMaterialexists(ByVal MaterialName As String) As Boolean
        Dim oDataAdapter As New System.Data.OleDb.OleDbDataAdapter("SELECT * FROM MaterialTableNameIndex where MaterialName=?", oDatabaseconn)
        oDataAdapter.SelectCommand.Parameters.AddWithValue("@MaterialName", Trim(MaterialName))
        Dim oDataset As New Data.DataSet
        oDataAdapter.Fill(oDataset)
        IsMaterialexists = False
        If (oDataset.Tables(0).Rows.Count > 0) Then
            IsMaterialexists = True
        Else
            IsMaterialexists = False
        End If
        oDataset = Nothing
    End Function

    'IsMaterialXSectionExists
    Public Function IsMaterialXSectionExists(ByVal MaterialName As String, ByVal xSection As String)
        Dim arr() As String = Split(xSection, ";")
        Dim Side1 As String = arr(0)
        Dim Side2 As String = arr(1)

        Dim sqlQuery As String = "Select * from MaterialTableNameIndex where MaterialName=?"
        Dim oDataAdapter As New System.Data.OleDb.OleDbDataAdapter(sqlQuery, oDatabaseconn)
        oDataAdapter.SelectCommand.Parameters.AddWithValue("@MaterialName", MaterialName)
        Dim oDataSet As New Data.DataSet
        oDataAdapter.Fill(oDataSet)
        Dim tableName As String
        If oUnit.ToLower() = "Inch".ToLower() Then
            tableName = oDataSet.Tables(0).Rows(0).Item("MaterialSizeTableNameInch").ToString()
        Else
            tableName = oDataSet.Tables(0).Rows(0).Item("MaterialSizeTableNameMM").ToString()
        End If

        ' The float columns are matched with LIKE against the text form of the evaluateCircleDia
        ' result, which contains no wildcards. The test is therefore a comparison of the stored
        ' value with that text.
        Dim oDataAdapter2003 As New System.Data.OleDb.OleDbDataAdapter("SELECT * FROM " & QuoteName(tableName) & " where MaterialSize1 Like ? and MaterialSize2 Like ?", oDatabaseconn)
        oDataAdapter2003.SelectCommand.Parameters.AddWithValue("@MaterialSize1", CStr(Common_Data.evaluateCircleDia(Trim(Side1))))
        oDataAdapter2003.SelectCommand.Parameters.AddWithValue("@MaterialSize2", CStr(Common_Data.evaluateCircleDia(Trim(Side2))))
        oDataSet = New Data.DataSet
        oDataAdapter2003.Fill(oDataSet)
        IsMaterialXSectionExists = False
        If (oDataSet.Tables(0).Rows.Count > 0) Then
            IsMaterialXSectionExists = True
        Else
            IsMaterialXSectionExists = False
        End If
        oDataSet = Nothing
    End Function

    ''' <summary>
    ''' Inserts one size row with no allowance values, and the IDENTITY column supplies the ID. For
    ''' example, "2.5;10" is stored as 2.5 and 10 through CDbl. No duplicate check is done here;
    ''' IsMaterialXSectionExists gives that answer separately.
    ''' </summary>
    Public Sub AddMaterialXSection(ByVal MaterialName As String, ByVal xSection As String)
        Dim arr() As String = Split(xSection, ";")
        Dim Side1 As String = arr(0)
        Dim Side2 As String = arr(1)
        Dim sqlQuery As String = "Select * from MaterialTableNameIndex where MaterialName=?"
        Dim oDataAdapter As New System.Data.OleDb.OleDbDataAdapter(sqlQuery, oDatabaseconn)
        oDataAdapter.SelectCommand.Parameters.AddWithValue("@MaterialName", MaterialName)
        Dim oDataSet As New Data.DataSet
        oDataAdapter.Fill(oDataSet)
        Dim tableName As String
        If oUnit.ToLower() = "Inch".ToLower() Then
            tableName = oDataSet.Tables(0).Rows(0).Item("MaterialSizeTableNameInch").ToString()
        Else
            tableName = oDataSet.Tables(0).Rows(0).Item("MaterialSizeTableNameMM").ToString()
        End If

        sqlQuery = "INSERT Into " & QuoteName(tableName) & " (MaterialSize1, MaterialSize2) Values(?,?)"
        Dim oCommand As New System.Data.OleDb.OleDbCommand(sqlQuery, oDatabaseconn)
        oCommand.Parameters.AddWithValue("@MaterialSize1", CDbl(Trim(Side1)))
        oCommand.Parameters.AddWithValue("@MaterialSize2", CDbl(Trim(Side2)))
        oCommand.ExecuteNonQuery()
    End Sub

    ''' <summary>
    ''' Same as the two-argument AddMaterialXSection, but it also takes "a1;a2" allowances. All four
    ''' values pass through evaluateCircleDia before they are inserted.
    ''' </summary>
    Public Sub AddMaterialXSection(ByVal MaterialName As String, ByVal xSection As String, ByVal MaterialAllowance As String)
        Dim arr() As String = Split(xSection, ";")
        Dim Side1 As String = arr(0)
        Dim Side2 As String = arr(1)
        Dim arrAllowance() As String = Split(MaterialAllowance, ";")
        Dim Allowance1 As String = arrAllowance(0)
        Dim Allowance2 As String = arrAllowance(1)
        Dim sqlQuery As String = "Select * from MaterialTableNameIndex where MaterialName=?"
        Dim oDataAdapter As New System.Data.OleDb.OleDbDataAdapter(sqlQuery, oDatabaseconn)
        oDataAdapter.SelectCommand.Parameters.AddWithValue("@MaterialName", MaterialName)
        Dim oDataSet As New Data.DataSet
        oDataAdapter.Fill(oDataSet)
        Dim tableName As String
        If oUnit.ToLower() = "Inch".ToLower() Then
            tableName = oDataSet.Tables(0).Rows(0).Item("MaterialSizeTableNameInch").ToString()
        Else
            tableName = oDataSet.Tables(0).Rows(0).Item("MaterialSizeTableNameMM").ToString()
        End If

        sqlQuery = "INSERT Into " & QuoteName(tableName) & " (MaterialSize1, MaterialSize2, MachiningAllowance1, MachiningAllowance2) Values(?,?,?,?)"
        Dim oCommand As New System.Data.OleDb.OleDbCommand(sqlQuery, oDatabaseconn)
        oCommand.Parameters.AddWithValue("@MaterialSize1", Common_Data.evaluateCircleDia(Trim(Side1)))
        oCommand.Parameters.AddWithValue("@MaterialSize2", Common_Data.evaluateCircleDia(Trim(Side2)))
        oCommand.Parameters.AddWithValue("@MachiningAllowance1", Common_Data.evaluateCircleDia(Trim(Allowance1)))
        oCommand.Parameters.AddWithValue("@MachiningAllowance2", Common_Data.evaluateCircleDia(Trim(Allowance2)))
        oCommand.ExecuteNonQuery()
    End Sub

    ''' <summary>
    ''' Deletes one size by finding its ID through the four-array PopulateXSectionList, which also
    ''' runs that overload's ALTER. The first entry whose parts match evaluateCircleDia of the input
    ''' sides is the one removed.
    ''' </summary>
    Public Sub DeleteMaterialXSection(ByVal MaterialName As String, ByVal xSection As String)

        Dim arr() As String = Split(xSection, ";")
        Dim Side1 As String = arr(0)
        Dim Side2 As String = arr(1)

        Dim sqlQuery As String = "Select * from MaterialTableNameIndex where MaterialName=?"
        Dim oDataAdapter As New System.Data.OleDb.OleDbDataAdapter(sqlQuery, oDatabaseconn)
        oDataAdapter.SelectCommand.Parameters.AddWithValue("@MaterialName", MaterialName)
        Dim oDataSet As New Data.DataSet
        oDataAdapter.Fill(oDataSet)
        Dim tableName As String
        If oUnit.ToLower() = "Inch".ToLower() Then
            tableName = oDataSet.Tables(0).Rows(0).Item("MaterialSizeTableNameInch").ToString()
        Else
            tableName = oDataSet.Tables(0).Rows(0).Item("MaterialSizeTableNameMM").ToString()
        End If
        oDataSet = Nothing

        Dim xSectionListString() As String
        Dim ID() As Integer
        Dim MatMachinigAllownaceString() As String
        ' An empty size table leaves xSectionListString as Nothing, and LBound then throws outside
        ' the Try below.
        PopulateXSectionList(MaterialName, xSectionListString, MatMachinigAllownaceString, ID)
        Dim deleteID As Integer
        ' If no entry matches, deleteID keeps its default of 0, and the DELETE targets ID 0.
        For i As Integer = LBound(xSectionListString) To UBound(xSectionListString)
            Dim sp() As String = Split(xSectionListString(i), ";")
            If sp(0) = Common_Data.evaluateCircleDia(Side1) And sp(1) = Common_Data.evaluateCircleDia(Side2) Then
                deleteID = ID(i)
                Exit For
            End If
        Next

        Try
            ' The ID is an Integer, so it is concatenated into the statement as a number. A failed
            ' DELETE is swallowed.
            sqlQuery = "DELETE FROM " & QuoteName(tableName) & " WHERE ID =" & deleteID
            Dim oCommand As New System.Data.OleDb.OleDbCommand(sqlQuery, oDatabaseconn)
            oCommand.ExecuteNonQuery()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Replaces the first stored size whose two sides equal the old ones after CDbl conversion. If
    ''' no row matches, nothing is written.
    ''' </summary>
    Public Sub ModifyMaterialXSection(ByVal MaterialName As String, ByVal oldxSection As String, ByVal newxSection As String)

        Dim tableName As String

        Dim sqlQuery As String = "Select * from MaterialTableNameIndex where MaterialName=?"
        Dim oDataAdapter As New System.Data.OleDb.OleDbDataAdapter(sqlQuery, oDatabaseconn)
        oDataAdapter.SelectCommand.Parameters.AddWithValue("@MaterialName", MaterialName)
        Dim oDataSet As New Data.DataSet
        oDataAdapter.Fill(oDataSet)
        If oUnit.ToLower() = "Inch".ToLower() Then
            tableName = oDataSet.Tables(0).Rows(0).Item("MaterialSizeTableNameInch").ToString()
        Else
            tableName = oDataSet.Tables(0).Rows(0).Item("MaterialSizeTableNameMM").ToString()
        End If
        oDataSet = Nothing

        Dim newArr() As String = Split(newxSection, ";")
        Dim newSide1 As String = newArr(0)
        Dim newSide2 As String = newArr(1)

        Dim oldArr() As String = Split(oldxSection, ";")
        Dim oldSide1 As String = oldArr(0)
        Dim oldSide2 As String = oldArr(1)

        sqlQuery = "Select * from " & QuoteName(tableName)
        oDataAdapter = New System.Data.OleDb.OleDbDataAdapter(sqlQuery, oDatabaseconn)
        oDataSet = New Data.DataSet
        Dim oDataRow As Data.DataRow
        oDataAdapter.Fill(oDataSet, tableName)
        Dim IDValue As Integer
        Dim flag As Boolean = False
        For Each oDataRow In oDataSet.Tables(0).Rows
            ' The in-memory row is edited but never sent through the adapter. The UPDATE below,
            ' keyed by IDValue, is what changes the database.
            If CDbl(Trim(oDataRow.Item("MaterialSize1")).ToString()) = CDbl(oldSide1) And CDbl(Trim(oDataRow.Item("MaterialSize2")).ToString()) = CDbl(oldSide2) Then
                oDataRow.Item("MaterialSize1") = CDbl(Trim(newSide1))
                oDataRow.Item("MaterialSize2") = CDbl(Trim(newSide2))
                IDValue = oDataRow.Item("ID")
                flag = True
                Exit For
            End If
        Next

        If flag = True Then
            sqlQuery = "UPDATE " & QuoteName(tableName) & " SET MaterialSize1= ?, MaterialSize2= ? WHERE ID=" & IDValue
            Dim oCommand As New System.Data.OleDb.OleDbCommand(sqlQuery, oDatabaseconn)
            oCommand.Parameters.AddWithValue("@MaterialSize1", CDbl(Trim(newSide1)))
            oCommand.Parameters.AddWithValue("@MaterialSize2", CDbl(Trim(newSide2)))
            oCommand.ExecuteNonQuery()
        End If
    End Sub

    ''' <summary>
    ''' Like the three-argument ModifyMaterialXSection, but a row matches only when both sizes and
    ''' both allowances equal the old values after evaluateCircleDia. All four columns are then
    ''' updated by ID.
    ''' </summary>
    Public Sub ModifyMaterialXSection(ByVal MaterialName As String, ByVal oldxSection As String, ByVal newxSection As String, ByVal oldMatAllowance As String, ByVal newMatAllowance As String)

        Dim tableName As String

        Dim sqlQuery As String = "Select * from MaterialTableNameIndex where MaterialName=?"
        Dim oDataAdapter As New System.Data.OleDb.OleDbDataAdapter(sqlQuery, oDatabaseconn)
        oDataAdapter.SelectCommand.Parameters.AddWithValue("@MaterialName", MaterialName)
        Dim oDataSet As New Data.DataSet
        oDataAdapter.Fill(oDataSet)
        If oUnit.ToLower() = "Inch".ToLower() Then
            tableName = oDataSet.Tables(0).Rows(0).Item("MaterialSizeTableNameInch").ToString()
        Else
            tableName = oDataSet.Tables(0).Rows(0).Item("MaterialSizeTableNameMM").ToString()
        End If
        oDataSet = Nothing

        Dim newArr() As String = Split(newxSection, ";")
        Dim newSide1 As String = newArr(0)
        Dim newSide2 As String = newArr(1)

        Dim oldArr() As String = Split(oldxSection, ";")
        Dim oldSide1 As String = oldArr(0)
        Dim oldSide2 As String = oldArr(1)

        Dim newAllowence() As String = Split(newMatAllowance, ";")
        Dim newa1 As String = newAllowence(0)
        Dim newa2 As String = newAllowence(1)

        Dim oldAllowence() As String = Split(oldMatAllowance, ";")
        Dim olda1 As String = oldAllowence(0)
        Dim olda2 As String = oldAllowence(1)

        sqlQuery = "Select * from " & QuoteName(tableName)
        oDataAdapter = New System.Data.OleDb.OleDbDataAdapter(sqlQuery, oDatabaseconn)
        oDataSet = New Data.DataSet
        Dim oDataRow As Data.DataRow
        oDataAdapter.Fill(oDataSet, tableName)
        Dim IDValue As Integer
        Dim flag As Boolean = False
        For Each oDataRow In oDataSet.Tables(0).Rows
            ' All four comparisons must hold. A size that matches but has different allowances is
            ' left unchanged.
            If Common_Data.evaluateCircleDia(Trim(oDataRow.Item("MaterialSize1")).ToString()) = Common_Data.evaluateCircleDia(oldSide1) And _
                Common_Data.evaluateCircleDia(Trim((oDataRow.Item("MaterialSize2")).ToString())) = Common_Data.evaluateCircleDia(oldSide2) And _
                Common_Data.evaluateCircleDia(Trim((oDataRow.Item("MachiningAllowance1")).ToString())) = Common_Data.evaluateCircleDia(olda1) And _
                Common_Data.evaluateCircleDia(Trim((oDataRow.Item("MachiningAllowance2")).ToString())) = Common_Data.evaluateCircleDia(olda2) Then
                oDataRow.Item("MaterialSize1") = Common_Data.evaluateCircleDia(Trim(newSide1))
                oDataRow.Item("MaterialSize2") = Common_Data.evaluateCircleDia(Trim(newSide2))
                oDataRow.Item("machiningAllowance1") = Common_Data.evaluateCircleDia(Trim(newa1))
                oDataRow.Item("machiningAllowance2") = Common_Data.evaluateCircleDia(Trim(newa2))
                IDValue = oDataRow.Item("ID")
                flag = True
                Exit For
            End If
        Next

        If flag = True Then
            sqlQuery = "UPDATE " & QuoteName(tableName) & " SET MaterialSize1= ?, MaterialSize2= ?, MachiningAllowance1= ?, MachiningAllowance2= ? WHERE ID=" & IDValue
            Dim oCommand As New System.Data.OleDb.OleDbCommand(sqlQuery, oDatabaseconn)
            oCommand.Parameters.AddWithValue("@MaterialSize1", Common_Data.evaluateCircleDia(Trim(newSide1)))
            oCommand.Parameters.AddWithValue("@MaterialSize2", Common_Data.evaluateCircleDia(Trim(newSide2)))
            oCommand.Parameters.AddWithValue("@MachiningAllowance1", Common_Data.evaluateCircleDia(Trim(newa1)))
            oCommand.Parameters.AddWithValue("@MachiningAllowance2", Common_Data.evaluateCircleDia(Trim(newa2)))
            oCommand.ExecuteNonQuery()
        End If
    End Sub

    ''' <summary>
    ''' Wraps a name in square brackets and doubles any closing bracket inside it. For example,
    ''' "a]b" becomes "[a]]b]".
    ''' </summary>
    Private Shared Function QuoteName(ByVal name As String) As String
        Return "[" & name.Replace("]", "]]") & "]"
    End Function

    ''' <summary>
    ''' Formats a number to NoOfDigits decimal places. When DigitsAfterDecimalIfZero is False, the
    ''' result is parsed back to Double and returned as text, which drops trailing zeros. For
    ''' example, 2.5 with 3 digits gives "2.5" instead of "2.500".
    ''' </summary>
    Private Function FormatNumberVal(ByVal expression As Double, _
        ByVal NoOfDigits As Short, _
        Optional ByVal DigitsAfterDecimalIfZero As Boolean = False) As String
        If DigitsAfterDecimalIfZero = True Then
            Return FormatNumber(expression, NoOfDigits)
        Else
            Return CDbl(FormatNumber(expression, NoOfDigits))
        End If
    End Function

    'Find XSection
    Public Sub FindXSection(ByVal MaterialName As String, ByVal L As Double, ByVal W As Double, ByVal H As Double, ByRef xSectionList As String())
        Dim itemp() As String
        getXSection(L, W, MaterialName, itemp)
        getXSection(L, H, MaterialName, itemp)
        getXSection(W, H, MaterialName, itemp)
        getXSection(W, L, MaterialName, itemp)
        getXSection(H, L, MaterialName, itemp)
        getXSection(H, W, MaterialName, itemp)
        ' If the material has no sizes, itemp stays Nothing, and xSectionList is returned as the
        ' caller passed it.
        If Not itemp Is Nothing Then
            ReDim xSectionList(0)
            xSectionList(0) = itemp(0)
            Dim intCount As Integer
            Dim flag As Boolean
            ' Element 0 is already placed, so j runs to one less than the last index and checks
            ' itemp(j + 1). For example, ["2;4","2;4","3;5"] gives ["2;4","3;5"].
            For j As Integer = LBound(itemp) To UBound(itemp) - 1
                flag = False
                For k As Integer = LBound(xSectionList) To UBound(xSectionList)
                    If xSectionList(k) = itemp(j + 1) Then
                        flag = True
                        Exit For
                    End If
                Next k
                If Not flag Then
                    intCount = UBound(xSectionList) + 1
                    ReDim Preserve xSectionList(intCount)
                    xSectionList(intCount) = itemp(j + 1)
                End If
            Next j
        End If
    End Sub

    ''' <summary>
    ''' For each of L, W and H, picks the stored size whose first side is closest, then removes
    ''' duplicates in the same way as FindXSection.
    ''' </summary>
    Public Sub FindPlate(ByVal MaterialName As String, ByVal L As Double, ByVal W As Double, ByVal H As Double, ByRef PlateList As String())
        Dim itemp() As String
        getPlate(L, MaterialName, itemp)
        getPlate(W, MaterialName, itemp)
        getPlate(H, MaterialName, itemp)
        If Not itemp Is Nothing Then
            ReDim PlateList(0)
            PlateList(0) = itemp(0)
            Dim flag As Boolean
            For j As Integer = LBound(itemp) To UBound(itemp) - 1
                flag = False
                For k As Integer = LBound(PlateList) To UBound(PlateList)
                    If PlateList(k) = itemp(j + 1) Then
                        flag = True
                        Exit For
                    End If
                Next k
                If Not flag Then
                    Dim intCount As Integer = UBound(PlateList) + 1
                    ReDim Preserve PlateList(intCount)
                    PlateList(intCount) = itemp(j + 1)
                End If
            Next j
        End If
    End Sub

    ''' <summary>
    ''' Appends one entry to xPlate: the size whose first side is nearest dim1. The strict "&lt;"
    ''' means a tie keeps the earlier entry, which is the one with the smaller second side because
    ''' the list is sorted.
    ''' </summary>
    Private Sub getPlate(ByVal dim1 As String, ByVal MaterialName As String, ByRef xPlate As String())
        Dim xSectionList() As String
        Dim MatMachiningAllowance() As String
        Dim Pos As Integer
        ' This uses the overload that also runs the allowance ALTER, so finding a plate can add
        ' columns to the size table.
        PopulateXSectionList(MaterialName, xSectionList, MatMachiningAllowance)
        If Not xSectionList Is Nothing Then
            If xPlate Is Nothing Then
                ReDim xPlate(0)
                Pos = 0
            Else
                Pos = UBound(xPlate) + 1
                ReDim Preserve xPlate(Pos)
            End If
            xPlate(Pos) = xSectionList(0)
            ' dim1 is a String, so the Double arguments from FindPlate are converted to text here
            ' and converted back to numbers for the subtraction. For example, with dim1 5, the
            ' sizes "4;1", "5.5;3" and "6;2" have differences 1, 0.5 and 1, so "5.5;3" is chosen.
            Dim diff As Double = Math.Abs(xPlate(Pos).Split(";")(0) - dim1)
            For i As Integer = LBound(xSectionList) To UBound(xSectionList) - 1
                If Math.Abs(xSectionList(i + 1).Split(";")(0) - dim1) < diff Then
                    xPlate(Pos) = xSectionList(i + 1)
                    diff = Math.Abs(xPlate(Pos).Split(";")(0) - dim1)

                End If
            Next i
        End If
    End Sub

    ''' <summary>
    ''' Appends one entry to xsection: the size whose first side is nearest dim1. Ties on that
    ''' distance are settled by the second side nearest dim2.
    ''' </summary>
    Private Sub getXSection(ByVal dim1 As String, ByVal dim2 As String, ByVal MaterialName As String, ByRef xsection As String())
        Dim xSectionList() As String
        Dim Pos As Integer
        PopulateXSectionList(MaterialName, xSectionList)
        If Not xSectionList Is Nothing Then
            If xsection Is Nothing Then
                ReDim xsection(0)
                Pos = 0
            Else
                Pos = UBound(xsection) + 1
                ReDim Preserve xsection(Pos)
            End If
            xsection(Pos) = xSectionList(0)
            Dim diff As Double = Math.Abs(xsection(Pos).Split(";")(0) - dim1)
            For i As Integer = LBound(xSectionList) To UBound(xSectionList) - 1
                ' For example, with dim1 10 and dim2 20 and the list "10;15", "10;19", "10;25",
                ' all first sides tie. The second-side distances are 5, 1 and 5, so "10;19" is
                ' kept.
                If Math.Abs(xSectionList(i + 1).Split(";")(0) - dim1) = diff Then
                    If Math.Abs(xSectionList(i + 1).Split(";")(1) - dim2) < Math.Abs(xsection(Pos).Split(";")(1) - dim2) Then
                        xsection(Pos) = xSectionList(i + 1)
                        diff = Math.Abs(xsection(Pos).Split(";")(0) - dim1)
                    End If
                ElseIf Math.Abs(xSectionList(i + 1).Split(";")(0) - dim1) < diff Then
                    xsection(Pos) = xSectionList(i + 1)
                    diff = Math.Abs(xsection(Pos).Split(";")(0) - dim1)

                End If
            Next i
        End If
    End Sub

    ''' <summary>
    ''' Reads the machining allowances of the size whose stored sides match XSectionX and XSectionY
    ''' after evaluateCircleDia. If several rows match, the last one wins. If none match, both ByRef
    ''' outputs keep their incoming values.
    ''' </summary>
    Public Sub PopulateAllowaceOfXSection(ByVal MaterialName As String, ByVal XSectionX As String, ByVal XSectionY As String, ByRef MachAllowance1 As String, ByRef MachAllowance2 As String)
        Dim sqlQuery As String = "Select * from MaterialTableNameIndex where MaterialName=?"
        Dim oDataAdapter As New System.Data.OleDb.OleDbDataAdapter(sqlQuery, oDatabaseconn)
        oDataAdapter.SelectCommand.Parameters.AddWithValue("@MaterialName", MaterialName)
        Dim oDataSet As New Data.DataSet
        oDataAdapter.Fill(oDataSet)
        Dim tableName As String

        If oUnit.ToLower() = "Inch".ToLower() Then
            tableName = oDataSet.Tables(0).Rows(0).Item("MaterialSizeTableNameInch").ToString()
        Else
            tableName = oDataSet.Tables(0).Rows(0).Item("MaterialSizeTableNameMM").ToString()
        End If

        oDataSet.Dispose()
        oDataAdapter.Dispose()

        oDataSet = Nothing
        oDataAdapter = Nothing

        sqlQuery = "Select * from " & QuoteName(tableName) & " Where MaterialSize1 Like ? and MaterialSize2 Like ?"
        oDataAdapter = New System.Data.OleDb.OleDbDataAdapter(sqlQuery, oDatabaseconn)
        oDataAdapter.SelectCommand.Parameters.AddWithValue("@MaterialSize1", CStr(Common_Data.evaluateCircleDia(XSectionX)))
        oDataAdapter.SelectCommand.Parameters.AddWithValue("@MaterialSize2", CStr(Common_Data.evaluateCircleDia(XSectionY)))
        oDataSet = New Data.DataSet
        oDataAdapter.Fill(oDataSet)

        For Each oRow As Data.DataRow In oDataSet.Tables(0).Rows

            Try
                ' CStr of a NULL allowance throws, and the Catch then sets the output to the text
                ' "0".
                MachAllowance1 = Common_Data.evaluateCircleDia(Trim(CStr(oRow!MachiningAllowance1)).ToString())
            Catch ex As Exception
                MachAllowance1 = 0
            End Try

            Try
                MachAllowance2 = Common_Data.evaluateCircleDia(Trim(CStr(oRow!MachiningAllowance2)).ToString())
            Catch ex As Exception
                MachAllowance2 = 0
            End Try


        Next

        oDataSet.Dispose()
        oDataAdapter.Dispose()

        oDataSet = Nothing
        oDataAdapter = Nothing
    End Sub
End Class

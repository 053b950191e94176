' Reads and edits tool records, each a diameter and a maximum depth, in a tooling database, using
' an inch or metric table for each tool type. The constructor opens one OleDbConnection, either to
' a database file in a folder or to the SQL connection string made by SqlDataConnection, depending
' on the shared UseSqlConnection flag. Every other method runs on that connection, so construction
' must succeed first and CloseConn ends its use. GetToolsList filters rows by diameter through
' EvaluateCircleDia, which reads decimal, fraction and mixed-number text. GetTools returns rows
' unfiltered, and AddTool, UpdateTool and DeleteTool write changes back.
Imports System.Data.OleDb
Imports System.Windows.Forms
Imports IxmeMex.Common_Data
Imports VelviNex
Imports System.IO
Public Class ToolLibrary
    Public Enum VestToolType
        VestDrillTool = 0
        VestSpotFaceTool = 1
        VestFlatBottomTool = 2
    End Enum
    Private oDatabaseconn As OleDbConnection
    Private oUnit As String
    Private dbPath As String
    ''' <summary>
    ''' Dia and maxDepth are kept as the text read from the table, so Dia may hold a fraction that
    ''' only EvaluateCircleDia turns into a number.
    ''' </summary>
    Public Structure VESTTool
        Public ToolType As VestToolType
        Public ToolID As Integer
        Public Dia As String
        Public maxDepth As String

    End Structure
    ''' <summary>
    ''' dbPath goes ByRef into SqlDataConnection, so in SQL mode it becomes the connection string
    ''' while DataBasePath keeps the caller's folder. With three arguments, the overload chosen is
    ''' the one whose third parameter is GetToolLibraryPath, because the other would need a default,
    ''' so the common catalog is used. In file mode the file named with the shared DBExtension is
    ''' tried first, then the .mdb name, and DBExtension switches to .mdb when only that file
    ''' exists.
    ''' </summary>
    Public Sub New(ByVal DataBasePath As String, ByVal strUnit As String)
        dbPath = DataBasePath
        Dim objSqlConn As New SqlDataConnection(dbPath, strUnit, True)
        oUnit = strUnit
        Try
            If UseSqlConnection = False Then
                If Not DataBasePath.EndsWith("\") Then DataBasePath = DataBasePath & "\"
                If My.Computer.FileSystem.FileExists(DataBasePath & "ToolingAndManufacturing" & DBExtension) = False Then
                    If My.Computer.FileSystem.FileExists(DataBasePath & "ToolingAndManufacturing.mdb") = False Then
                        ' With neither file present the constructor returns here and oDatabaseconn
                        ' stays Nothing.
                        Finalize()
                        Exit Sub
                    Else
                        DBExtension = ".mdb"
                    End If
                End If
                DataBasePath = DataBasePath & "ToolingAndManufacturing" & DBExtension
                oDatabaseconn = New OleDbConnection("Provider=Microsoft.ACE.OLEDB.16.0;OLE DB Services = -4;Data Source=" & DataBasePath & ";")
            Else
                oDatabaseconn = New OleDbConnection(dbPath)
            End If
            oDatabaseconn.Open()
        Catch ex As Exception
            ' Any failure, including a bad connection string or a server error, is rethrown as
            ' FileNotFoundException carrying the original message.
            Throw New IO.FileNotFoundException(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Can be called more than once: after the first call the field is Nothing and nothing happens;
    ''' errors while closing are ignored.
    ''' </summary>
    Public Sub CloseConn()
        Try
            If Not oDatabaseconn Is Nothing Then
                If oDatabaseconn.State = ConnectionState.Open Then oDatabaseconn.Close()
                oDatabaseconn = Nothing
            End If
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' The inch table is used when oUnit equals "Inch" in any case, and every other unit uses the
    ''' Metric-prefixed one. A ToolType outside the enum leaves strSQL empty and nothing happens.
    ''' Each row whose evaluated diameter lies in minDia..maxDia, both ends included, adds one
    ''' "diameter;depth" string. For example, a row evaluating to 0.25 passes for 0.2..0.3.
    ''' ToolsList is resized per match and left as passed in when nothing matches.
    ''' </summary>
    Public Sub GetToolsList(ByVal ToolType As VestToolType, ByVal minDia As Double, ByVal maxDia As Double, ByRef ToolsList() As String)
        Dim strSQL As String = ""
        Dim iCount As Integer
        Dim mDataSet As DataSet
        Dim mDataAdapter As OleDbDataAdapter
        Dim mDataRow As DataRow
        Dim varDia As String
        Select Case ToolType
            Case VestToolType.VestDrillTool
                If oUnit.ToLower = "Inch".ToLower Then
                    strSQL = "Select * from DrillTool order by ToolDia"
                Else
                    strSQL = "Select * from MetricDrillTool order by ToolDia"
                End If
            Case VestToolType.VestFlatBottomTool
                If oUnit.ToLower = "Inch".ToLower Then
                    strSQL = "Select * from FlatBottomDrillTool order by ToolDia"
                Else
                    strSQL = "Select * from MetricFlatBottomDrillTool order by ToolDia"
                End If
            Case VestToolType.VestSpotFaceTool
                If oUnit.ToLower = "Inch".ToLower Then
                    strSQL = "Select * from SpotFaceTool order by ToolDia"
                Else
                    strSQL = "Select * from MetricSpotFaceTool order by ToolDia"
                End If
        End Select
        If strSQL.Trim <> "" Then
            iCount = 0
            mDataAdapter = New OleDbDataAdapter(strSQL, oDatabaseconn)
            mDataSet = New DataSet
            mDataAdapter.Fill(mDataSet)
            For Each mDataRow In mDataSet.Tables(0).Rows
                varDia = mDataRow("ToolDia").ToString
                If EvaluateCircleDia(ConvertToCurrentDecimalSeperator(varDia)) >= minDia And EvaluateCircleDia(ConvertToCurrentDecimalSeperator(varDia)) <= maxDia Then
                    ReDim Preserve ToolsList(iCount)
                    ' Double.Parse throws when MaxToolDepth is empty or not a number in the
                    ' current culture, which ends the whole call.
                    ToolsList(iCount) = ConvertToCurrentDecimalSeperator(varDia) & ";" & CStr(Double.Parse(mDataRow("MaxToolDepth").ToString))
                    iCount += 1
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' Returns 0 for empty or unreadable text. Plain numbers go through CDbl, "a/b" gives a divided
    ''' by b, and "w-a/b" gives (w*b+a)/b. For example, "1-3/4" gives (1*4+3)/4 = 1.75 and "3/8"
    ''' gives 0.375. A leading minus, as in "-1/2", splits into an empty whole part and yields 0. A
    ''' zero denominator gives Infinity through Double division rather than an error.
    ''' </summary>
    Public Function EvaluateCircleDia(ByVal vData As String) As Double
        Dim mStr As String
        Dim mArray() As String
        Dim WholeNumber As String
        Dim Numerator As String
        Dim Denominator As String
        mStr = Trim(vData)
        If mStr = "" Then
            EvaluateCircleDia = 0
        ElseIf IsNumeric(mStr) Then
            EvaluateCircleDia = CDbl(mStr)
        Else
            If Not (IsNumeric(mStr)) Then
                If InStr(mStr, "/") = 0 Then
                    EvaluateCircleDia = 0
                End If
            End If
            mArray = Split(mStr, "-")
            ' Exactly one hyphen means a mixed number. Any other count is tried as a simple
            ' fraction, so "1-1-1/2" splits on the slash into a non-numeric part and yields 0.
            If UBound(mArray) = 1 Then
                ' Both parts non-numeric assigns nothing, so the function returns its default of
                ' 0.
                If (Not IsNumeric(mArray(0))) And (Not IsNumeric(mArray(1))) Then
                ElseIf IsNumeric(mArray(0)) And (Not IsNumeric(mArray(1))) Then
                    WholeNumber = Trim(mArray(0))
                    mArray = Split(mArray(1), "/")
                    If UBound(mArray) = 1 Then
                        If IsNumeric(mArray(0)) And IsNumeric(mArray(1)) Then
                            Numerator = Trim(mArray(0))
                            Denominator = Trim(mArray(1))
                            EvaluateCircleDia = (CDbl(WholeNumber) * CDbl(Denominator) + CDbl(Numerator)) / CDbl(Denominator)
                        Else
                            EvaluateCircleDia = 0
                        End If
                    Else
                        EvaluateCircleDia = 0
                    End If
                ElseIf (Not IsNumeric(mArray(0))) And IsNumeric(mArray(1)) Then
                    EvaluateCircleDia = 0
                ElseIf IsNumeric(mArray(0)) And IsNumeric(mArray(1)) Then
                    EvaluateCircleDia = 0
                End If
            Else
                mArray = Split(mStr, "/")
                If UBound(mArray) = 1 Then
                    If IsNumeric(mArray(0)) And IsNumeric(mArray(1)) Then
                        Numerator = Trim(mArray(0))
                        Denominator = Trim(mArray(1))
                        EvaluateCircleDia = CDbl(Numerator) / CDbl(Denominator)
                    Else
                        EvaluateCircleDia = 0
                    End If
                Else
                    EvaluateCircleDia = 0
                End If
            End If
        End If
    End Function
    ''' <summary>
    ''' Returns every row of the chosen table in diameter order, with no filtering. Tools is resized
    ''' per row and left unchanged when the table is empty. ID is converted implicitly to Integer,
    ''' so a null ID throws.
    ''' </summary>
    Public Sub GetTools(ByVal ToolType As VestToolType, ByRef Tools() As VESTTool)
        Dim strSQL As String = ""
        Dim iCount As Integer
        Dim mDataSet As DataSet
        Dim mDataAdapter As OleDbDataAdapter
        Dim mDataRow As DataRow
        Select Case ToolType
            Case VestToolType.VestDrillTool
                If oUnit.ToLower = "Inch".ToLower Then
                    strSQL = "Select * from DrillTool order by ToolDia"
                Else
                    strSQL = "Select * from MetricDrillTool order by ToolDia"
                End If
            Case VestToolType.VestFlatBottomTool
                If oUnit.ToLower = "Inch".ToLower Then
                    strSQL = "Select * from FlatBottomDrillTool order by ToolDia"
                Else
                    strSQL = "Select * from MetricFlatBottomDrillTool order by ToolDia"
                End If
            Case VestToolType.VestSpotFaceTool
                If oUnit.ToLower = "Inch".ToLower Then
                    strSQL = "Select * from SpotFaceTool order by ToolDia"
                Else
                    strSQL = "Select * from MetricSpotFaceTool order by ToolDia"
                End If
        End Select
        If strSQL.Trim <> "" Then
            iCount = 0
            mDataAdapter = New OleDbDataAdapter(strSQL, oDatabaseconn)
            mDataSet = New DataSet
            mDataAdapter.Fill(mDataSet)
            For Each mDataRow In mDataSet.Tables(0).Rows
                ReDim Preserve Tools(iCount)
                Tools(iCount) = New VESTTool
                Tools(iCount).ToolID = mDataRow("ID")
                Tools(iCount).ToolType = ToolType
                Tools(iCount).Dia = mDataRow("ToolDia").ToString
                Tools(iCount).maxDepth = mDataRow("MaxToolDepth").ToString
                iCount += 1
            Next
        End If
    End Sub
    ''' <summary>
    ''' Loads the whole table so OleDbCommandBuilder can derive the insert command from the select,
    ''' then appends one row. Columns are set by position: the second takes Dia and the third
    ''' maxDepth, so the table's column order must match. The first column is left unset and
    ''' Tool.ToolID is not used.
    ''' </summary>
    Public Sub AddTool(ByVal Tool As VESTTool)
        Dim strSQL As String = ""
        Select Case Tool.ToolType
            Case VestToolType.VestDrillTool
                If oUnit.ToLower = "Inch".ToLower Then
                    strSQL = "Select * from DrillTool order by ToolDia"
                Else
                    strSQL = "Select * from MetricDrillTool order by ToolDia"
                End If
            Case VestToolType.VestFlatBottomTool
                If oUnit.ToLower = "Inch".ToLower Then
                    strSQL = "Select * from FlatBottomDrillTool order by ToolDia"
                Else
                    strSQL = "Select * from MetricFlatBottomDrillTool order by ToolDia"
                End If
            Case VestToolType.VestSpotFaceTool
                If oUnit.ToLower = "Inch".ToLower Then
                    strSQL = "Select * from SpotFaceTool order by ToolDia"
                Else
                    strSQL = "Select * from MetricSpotFaceTool order by ToolDia"
                End If
        End Select
        If strSQL.Trim <> "" Then
            Dim mDataAdapter As OleDbDataAdapter
            Dim mDataSet As DataSet
            Dim mDataRow As DataRow
            mDataAdapter = New OleDbDataAdapter(strSQL, oDatabaseconn)
            mDataSet = New DataSet
            mDataAdapter.Fill(mDataSet)
            Dim cmd As OleDb.OleDbCommandBuilder
            cmd = New OleDb.OleDbCommandBuilder(mDataAdapter)
            mDataRow = mDataSet.Tables(0).NewRow
            mDataRow(1) = Tool.Dia
            mDataRow(2) = Tool.maxDepth
            mDataSet.Tables(0).Rows.Add(mDataRow)
            mDataAdapter.Update(mDataSet)
        End If
    End Sub
    ''' <summary>
    ''' OLE DB parameters are positional, so the order of the AddWithValue calls must match the
    ''' question marks; their names do not matter. A Nothing Dia is stored as empty text, and CDbl
    ''' throws when maxDepth is not numeric. The row is matched by ToolID, and no error is raised
    ''' when no row matches.
    ''' </summary>
    Public Sub UpdateTool(ByVal Tool As VESTTool)
        Dim strTable As String = ""
        Select Case Tool.ToolType
            Case VestToolType.VestDrillTool
                If oUnit.ToLower = "Inch".ToLower Then
                    strTable = "DrillTool"
                Else
                    strTable = "MetricDrillTool"
                End If
            Case VestToolType.VestFlatBottomTool
                If oUnit.ToLower = "Inch".ToLower Then
                    strTable = "FlatBottomDrillTool"
                Else
                    strTable = "MetricFlatBottomDrillTool"
                End If
            Case VestToolType.VestSpotFaceTool
                If oUnit.ToLower = "Inch".ToLower Then
                    strTable = "SpotFaceTool"
                Else
                    strTable = "MetricSpotFaceTool"
                End If
        End Select
        If strTable.Trim <> "" Then
            Dim strSQL As String = "UPDATE " & strTable & " SET ToolDia=?,MaxToolDepth=? WHERE ID=" & Tool.ToolID
            Dim cmd As OleDbCommand = New OleDbCommand(strSQL, oDatabaseconn)
            cmd.Parameters.AddWithValue("@ToolDia", If(Tool.Dia, ""))
            cmd.Parameters.AddWithValue("@MaxToolDepth", CDbl(Tool.maxDepth))
            cmd.ExecuteNonQuery()
        End If
    End Sub
    ''' <summary>
    ''' Removes the row whose ID equals ToolID from the unit's table for the tool type; a ToolType
    ''' outside the enum leaves strSQL empty and nothing is run.
    ''' </summary>
    Public Sub DeleteTool(ByVal Tool As VESTTool)
        Dim strSQL As String = ""
        Select Case Tool.ToolType
            Case VestToolType.VestDrillTool
                If oUnit.ToLower = "Inch".ToLower Then
                    strSQL = "DELETE from DrillTool WHERE ID=" & Tool.ToolID
                Else
                    strSQL = "DELETE from MetricDrillTool WHERE ID=" & Tool.ToolID
                End If
            Case VestToolType.VestFlatBottomTool
                If oUnit.ToLower = "Inch".ToLower Then
                    strSQL = "DELETE from FlatBottomDrillTool WHERE ID=" & Tool.ToolID
                Else
                    strSQL = "DELETE from MetricFlatBottomDrillTool WHERE ID=" & Tool.ToolID
                End If
            Case VestToolType.VestSpotFaceTool
                If oUnit.ToLower = "Inch".ToLower Then
                    strSQL = "DELETE from SpotFaceTool WHERE ID=" & Tool.ToolID
                Else
                    strSQL = "DELETE from MetricSpotFaceTool WHERE ID=" & Tool.ToolID
                End If
        End Select
        If strSQL.Trim <> "" Then
            Dim cmd As OleDbCommand = New OleDbCommand(strSQL, oDatabaseconn)
            cmd.ExecuteNonQuery()
        End If
    End Sub
End Class

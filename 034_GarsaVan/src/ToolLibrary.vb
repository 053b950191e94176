Imports System.Data
Imports System.Data.OleDb
Imports PrideLia

''' <summary>
''' Opens one OLE DB connection in the constructor and reuses it for listing, filtering, adding,
''' updating and deleting drill, spot-face and flat-bottom tools until CloseConn is called. Each
''' tool type maps to a table, and the unit given at construction chooses between the inch table and
''' its Metric-prefixed twin. The constructor asks SqlDataConnection, with the common-catalog flag
''' set, whether SQL Server is used. If so, its connection string replaces the path; otherwise an
''' Access file named ToolingAndManufacturing is opened from the given folder. Diameters are stored
''' as text and read back through EvaluateCircleDia, which also accepts fractions.
''' </summary>
Public Class ToolLibrary
    ''' <summary>
    ''' Shared by every query method below; it stays Nothing when no database file is found and
    ''' after CloseConn.
    ''' </summary>
    Dim oDatabaseconn As OleDbConnection
    Dim oUnit As String
    Dim dbPath As String

    ''' <summary>
    ''' dbPath is passed ByRef, so when SQL is chosen it holds the common-catalog connection string
    ''' afterwards. DataBasePath keeps the folder for the Access case. Any open failure is rethrown
    ''' as FileNotFoundException carrying the original message.
    ''' </summary>
    Public Sub New(ByVal DataBasePath As String, ByVal strUnit As String, ByVal UseSQLDB As Boolean, ByVal SQLDbParam As VESTMDToolsSqlSetting)
        dbPath = DataBasePath
        Dim oSqlconn As New SqlDataConnection(dbPath, strUnit, UseSQLDB, SQLDbParam, True)
        oUnit = strUnit
        Try
            If UseSqlConnection = False Then
                If Not DataBasePath.EndsWith("\") Then
                    DataBasePath = DataBasePath & "\"
                End If
                ' DBExtension is not local: when no file with its current extension exists but an
                ' .mdb does, it is switched to ".mdb". Later constructors then see that new value.
                If Not My.Computer.FileSystem.FileExists(DataBasePath & "ToolingAndManufacturing" & DBExtension) Then
                    If Not My.Computer.FileSystem.FileExists(DataBasePath & "ToolingAndManufacturing.mdb") Then
                        ' With neither file present the constructor returns early, leaving
                        ' oDatabaseconn unset.
                        Finalize()
                        Exit Sub
                    Else
                        DBExtension = ".mdb"
                    End If
                End If
                DataBasePath = DataBasePath & "ToolingAndManufacturing" & DBExtension
                oDatabaseconn = New OleDbConnection("Provider=Microsoft.ACE.OLEDB.12.0;OLE DB Services = -4;" & "Data Source=" & DataBasePath & ";")
            Else
                oDatabaseconn = New OleDbConnection(dbPath)
            End If
            oDatabaseconn.Open()
        Catch ex As Exception
            Throw New IO.FileNotFoundException(ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' Works like the first constructor, except that SqlDataConnection reads the settings and the
    ''' SQL choice from the XML file, still with the common-catalog flag True.
    ''' </summary>
    Public Sub New(ByVal DataBasePath As String, ByVal strUnit As String)
        dbPath = DataBasePath
        Dim oSqlconn As New SqlDataConnection(dbPath, strUnit, True)
        oUnit = strUnit
        Try
            If UseSqlConnection = False Then
                If Not DataBasePath.EndsWith("\") Then
                    DataBasePath = DataBasePath & "\"
                End If
                If Not My.Computer.FileSystem.FileExists(DataBasePath & "ToolingAndManufacturing" & DBExtension) Then
                    If Not My.Computer.FileSystem.FileExists(DataBasePath & "ToolingAndManufacturing.mdb") Then
                        Finalize()
                        Exit Sub
                    Else
                        DBExtension = ".mdb"
                    End If
                End If
                DataBasePath = DataBasePath & "ToolingAndManufacturing" & DBExtension
                oDatabaseconn = New OleDbConnection("Provider=Microsoft.ACE.OLEDB.12.0;OLE DB Services = -4;" & "Data Source=" & DataBasePath & ";")
            Else
                oDatabaseconn = New OleDbConnection(dbPath)
            End If
            oDatabaseconn.Open()
        Catch ex As Exception
            Throw New IO.FileNotFoundException(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Can be called more than once: after the first call the field is Nothing and the method does
    ''' nothing, and errors while closing are ignored.
    ''' </summary>
    Public Sub CloseConn()
        Try
            If Not IsNothing(oDatabaseconn) Then
                If oDatabaseconn.State = ConnectionState.Open Then
                    oDatabaseconn.Close()
                End If
                oDatabaseconn = Nothing
            End If
        Catch ex As Exception

        End Try
    End Sub
    Public Enum VestToolType
        VestDrillTool
        VestSpotFaceTool
        VestFlatBottomTool
    End Enum

    ''' <summary>
    ''' Keeps only rows whose parsed ToolDia lies within minDia to maxDia, both ends inclusive, and
    ''' fills ToolsList with "diameter;depth" strings in query order. Example: rows "1/4" with depth
    ''' 2 and "0.5" with depth 3, over the range 0.2 to 0.3, give one entry "1/4;2". When nothing
    ''' matches, ToolsList is never resized and keeps what the caller passed in.
    ''' </summary>
    Public Sub GetToolsList(ByVal ToolType As VestToolType, ByVal minDia As Double, ByVal maxDia As Double, ByRef ToolsList() As String)
        Dim sSQl As String = ""
        Select Case ToolType
            Case VestToolType.VestDrillTool
                If (oUnit.ToLower = "Inch".ToLower) Then
                    sSQl = "Select * from DrillTool order by ToolDia"
                Else
                    sSQl = "Select * from MetricDrillTool order by ToolDia"
                End If
            Case VestToolType.VestFlatBottomTool
                If (oUnit.ToLower = "Inch".ToLower) Then
                    sSQl = "Select * from FlatBottomDrillTool order by ToolDia"
                Else
                    sSQl = "Select * from MetricFlatBottomDrillTool order by ToolDia"
                End If
            Case VestToolType.VestSpotFaceTool
                If (oUnit.ToLower = "Inch".ToLower) Then
                    sSQl = "Select * from SpotFaceTool order by ToolDia"
                Else
                    sSQl = "Select * from MetricSpotFaceTool order by ToolDia"
                End If
        End Select
        ' An empty query arises only for a ToolType value outside the three enum members; the
        ' method then returns without touching ToolsList.
        If sSQl.Trim = "" Then Exit Sub

        Dim oData As OleDbDataAdapter
        Dim oDataset As DataSet
        Dim iRow As DataRow
        Dim sToolDia As String
        Dim iIndex As Integer = 0
        oData = New OleDbDataAdapter(sSQl, oDatabaseconn)
        oDataset = New DataSet
        oData.Fill(oDataset)
        For Each iRow In oDataset.Tables(0).Rows
            sToolDia = iRow.Item("ToolDia").ToString()
            ' EvaluateCircleDia runs twice per row, once for each bound.
            If ((EvaluateCircleDia(sToolDia) >= minDia) And (EvaluateCircleDia(sToolDia) <= maxDia)) Then
                ReDim Preserve ToolsList(iIndex)
                ' The depth is reparsed with Double.Parse, so an empty or non-numeric MaxToolDepth
                ' throws and stops the whole listing.
                ToolsList(iIndex) = sToolDia & ";" & Double.Parse(iRow.Item("MaxToolDepth").ToString())
                iIndex += 1
            End If
        Next
    End Sub

    ''' <summary>
    ''' Turns diameter text into a number, accepting plain numbers, "a/b" fractions and mixed
    ''' "whole-num/den" values. Example: "1-3/4" splits on the hyphen into "1" and "3/4", giving
    ''' (1*4+3)/4 = 1.75. "3/8" gives 0.375, and an empty string gives 0.
    ''' </summary>
    Public Function EvaluateCircleDia(ByVal vData As String) As Double
        Dim sStr As String = Trim(vData)
        If sStr = "" Then
            EvaluateCircleDia = 0
        ElseIf IsNumeric(sStr) Then
            EvaluateCircleDia = CDbl(sStr)
        ElseIf Not IsNumeric(sStr) Then
            If InStr(sStr, "/") = 0 Then
                EvaluateCircleDia = 0
            End If
            Dim aryStr() As String
            Dim sPart1 As String
            Dim sPart2 As String
            Dim sPart3 As String
            ' Exactly one hyphen means a whole part followed by a fraction, and that fraction must
            ' have exactly one slash with numeric parts on both sides.
            aryStr = Split(sStr, "-")
            If UBound(aryStr) = 1 Then
                If Not IsNumeric(aryStr(0)) And Not IsNumeric(aryStr(1)) Then
                    ' Exit Function here returns the Double default of 0.
                    Exit Function
                ElseIf IsNumeric(aryStr(0)) And Not IsNumeric(aryStr(1)) Then
                    sPart1 = Trim(aryStr(0))
                    aryStr = Split(aryStr(1), "/")
                    If UBound(aryStr) = 1 Then
                        If IsNumeric(aryStr(0)) And IsNumeric(aryStr(1)) Then
                            sPart2 = Trim(aryStr(0))
                            sPart3 = Trim(aryStr(1))
                            EvaluateCircleDia = ((CDbl(sPart1) * CDbl(sPart3)) + CDbl(sPart2)) / CDbl(sPart3)
                        Else
                            EvaluateCircleDia = 0
                        End If
                    Else
                        EvaluateCircleDia = 0
                    End If
                ElseIf Not IsNumeric(aryStr(0)) And IsNumeric(aryStr(1)) Then
                    ' Shapes such as "x-2" or "1-2" do not fit the whole-and-fraction pattern and
                    ' yield 0.
                    EvaluateCircleDia = 0
                ElseIf IsNumeric(aryStr(0)) And IsNumeric(aryStr(1)) Then
                    EvaluateCircleDia = 0
                End If
            Else
                ' Without a single hyphen, only a plain fraction is tried. Division is floating
                ' point, so "1/0" gives infinity rather than an error.
                aryStr = Split(sStr, "/")
                If UBound(aryStr) = 1 Then
                    If IsNumeric(aryStr(0)) And IsNumeric(aryStr(1)) Then
                        sPart1 = Trim(aryStr(0))
                        sPart2 = Trim(aryStr(1))
                        EvaluateCircleDia = CDbl(sPart1) / CDbl(sPart2)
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
    ''' ToolID carries the table's ID key, which UpdateTool and DeleteTool use to find the row. Dia
    ''' and maxDepth keep the stored text unconverted.
    ''' </summary>
    Public Structure VESTTool
        Dim ToolType As VestToolType
        Dim ToolID As Integer
        Dim Dia As String
        Dim maxDepth As String
    End Structure


    ''' <summary>
    ''' Copies every row of the chosen table, without filtering, in ToolDia order. An empty table
    ''' leaves Tools as the caller passed it.
    ''' </summary>
    Public Sub GetTools(ByVal ToolType As VestToolType, ByRef Tools() As VESTTool)
        Dim sSQl As String = ""
        Select Case ToolType
            Case VestToolType.VestDrillTool
                If (oUnit.ToLower = "Inch".ToLower) Then
                    sSQl = "Select * from DrillTool order by ToolDia"
                Else
                    sSQl = "Select * from MetricDrillTool order by ToolDia"
                End If
            Case VestToolType.VestFlatBottomTool
                If (oUnit.ToLower = "Inch".ToLower) Then
                    sSQl = "Select * from FlatBottomDrillTool order by ToolDia"
                Else
                    sSQl = "Select * from MetricFlatBottomDrillTool order by ToolDia"
                End If
            Case VestToolType.VestSpotFaceTool
                If (oUnit.ToLower = "Inch".ToLower) Then
                    sSQl = "Select * from SpotFaceTool order by ToolDia"
                Else
                    sSQl = "Select * from MetricSpotFaceTool order by ToolDia"
                End If
        End Select
        If sSQl.Trim = "" Then Exit Sub

        Dim oData As OleDbDataAdapter
        Dim oDataset As DataSet
        Dim iRow As DataRow
        Dim iIndex As Integer = 0
        oData = New OleDbDataAdapter(sSQl, oDatabaseconn)
        oDataset = New DataSet
        oData.Fill(oDataset)
        For Each iRow In oDataset.Tables(0).Rows
            ReDim Preserve Tools(iIndex)
            Tools(iIndex) = New VESTTool
            ' The ID column value is converted implicitly to Integer, so a null or non-integer ID
            ' throws.
            Tools(iIndex).ToolID = iRow.Item("ID")
            Tools(iIndex).ToolType = ToolType
            Tools(iIndex).Dia = iRow.Item("ToolDia").ToString()
            Tools(iIndex).maxDepth = iRow.Item("MaxToolDepth").ToString()
            iIndex += 1
        Next
    End Sub

    ''' <summary>
    ''' Loads the whole table so that OleDbCommandBuilder can derive an INSERT from the SELECT, then
    ''' appends one row. ToolID is never written.
    ''' </summary>
    Public Sub AddTool(ByVal Tool As VESTTool)
        Dim sSQl As String = ""
        Select Case Tool.ToolType
            Case VestToolType.VestDrillTool
                If (oUnit.ToLower = "Inch".ToLower) Then
                    sSQl = "Select * from DrillTool order by ToolDia"
                Else
                    sSQl = "Select * from MetricDrillTool order by ToolDia"
                End If
            Case VestToolType.VestFlatBottomTool
                If (oUnit.ToLower = "Inch".ToLower) Then
                    sSQl = "Select * from FlatBottomDrillTool order by ToolDia"
                Else
                    sSQl = "Select * from MetricFlatBottomDrillTool order by ToolDia"
                End If
            Case VestToolType.VestSpotFaceTool
                If (oUnit.ToLower = "Inch".ToLower) Then
                    sSQl = "Select * from SpotFaceTool order by ToolDia"
                Else
                    sSQl = "Select * from MetricSpotFaceTool order by ToolDia"
                End If
        End Select
        If sSQl.Trim = "" Then Exit Sub

        Dim oData As OleDbDataAdapter
        Dim oCommandBuilder As OleDbCommandBuilder
        Dim oDataset As DataSet
        Dim iRow As DataRow
        oData = New OleDbDataAdapter(sSQl, oDatabaseconn)
        oDataset = New DataSet
        oData.Fill(oDataset)
        ' The builder must be attached to the adapter before Update so that Update has an insert
        ' command to run.
        oCommandBuilder = New OleDbCommandBuilder(oData)
        iRow = oDataset.Tables(0).NewRow
        ' Columns are set by position: index 1 gets the diameter and index 2 the depth. The table
        ' must therefore list ToolDia and MaxToolDepth straight after its first column.
        iRow.Item(1) = Tool.Dia
        iRow.Item(2) = Tool.maxDepth
        oDataset.Tables(0).Rows.Add(iRow)
        oData.Update(oDataset)
    End Sub

    ''' <summary>
    ''' Maps the tool type and unit to a table name, then overwrites the diameter and depth of the
    ''' row whose ID matches. When no row matches, nothing changes and no error is raised.
    ''' </summary>
    Public Sub UpdateTool(ByVal Tool As VESTTool)
        Dim sTable As String = ""
        Select Case Tool.ToolType
            Case VestToolType.VestDrillTool
                If (oUnit.ToLower = "Inch".ToLower) Then
                    sTable = "DrillTool"
                Else
                    sTable = "MetricDrillTool"
                End If
            Case VestToolType.VestFlatBottomTool
                If (oUnit.ToLower = "Inch".ToLower) Then
                    sTable = "FlatBottomDrillTool"
                Else
                    sTable = "MetricFlatBottomDrillTool"
                End If
            Case VestToolType.VestSpotFaceTool
                If (oUnit.ToLower = "Inch".ToLower) Then
                    sTable = "SpotFaceTool"
                Else
                    sTable = "MetricSpotFaceTool"
                End If
        End Select
        If sTable.Trim = "" Then Exit Sub
        ' ToolID is an Integer, so concatenating it adds only digits and an optional sign to the
        ' SQL text.
        Dim sSQl As String = "UPDATE " & sTable & " SET ToolDia=?,MaxToolDepth=? WHERE ID=" & Tool.ToolID
        Dim oCmd As New OleDbCommand(sSQl, oDatabaseconn)
        ' OLE DB parameters bind by position, not by name, so these calls must follow the order of
        ' the question marks. A Nothing diameter is stored as an empty string.
        oCmd.Parameters.AddWithValue("@ToolDia", If(Tool.Dia, ""))
        ' CDbl throws InvalidCastException for empty or non-numeric depth text, before anything is
        ' executed.
        oCmd.Parameters.AddWithValue("@MaxToolDepth", CDbl(Tool.maxDepth))
        oCmd.ExecuteNonQuery()
    End Sub

    ''' <summary>
    ''' Uses only ToolType and ToolID from the tool; an ID with no matching row deletes nothing and
    ''' raises no error.
    ''' </summary>
    Public Sub DeleteTool(ByVal Tool As VESTTool)
        Dim sSQl As String = ""
        Select Case Tool.ToolType
            Case VestToolType.VestDrillTool
                If (oUnit.ToLower = "Inch".ToLower) Then
                    sSQl = "DELETE from DrillTool WHERE ID=" & Tool.ToolID
                Else
                    sSQl = "DELETE from MetricDrillTool WHERE ID=" & Tool.ToolID
                End If
            Case VestToolType.VestFlatBottomTool
                If (oUnit.ToLower = "Inch".ToLower) Then
                    sSQl = "DELETE from FlatBottomDrillTool WHERE ID=" & Tool.ToolID
                Else
                    sSQl = "DELETE from MetricFlatBottomDrillTool WHERE ID=" & Tool.ToolID
                End If
            Case VestToolType.VestSpotFaceTool
                If (oUnit.ToLower = "Inch".ToLower) Then
                    sSQl = "DELETE from SpotFaceTool WHERE ID=" & Tool.ToolID
                Else
                    sSQl = "DELETE from MetricSpotFaceTool WHERE ID=" & Tool.ToolID
                End If
        End Select
        If sSQl.Trim = "" Then Exit Sub
        Dim oCmd As New OleDbCommand(sSQl, oDatabaseconn)
        oCmd.ExecuteNonQuery()
    End Sub
End Class

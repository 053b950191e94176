' Reads, rewrites and deletes footprint rows of a cavity library held in an OLE DB database, and
' provides scalar-query helpers and library filters. Each public footprint operation first looks
' up the library's row in LibraryNameIndex to get the names of its own footprint and cavity data
' tables. It then works on those tables through the shared connection oDatabaseconn, which must be
' open beforehand and is released by CloseConn. Updates load the row by FootPrintIndex, refill its
' columns from a Cavity, and write it back through a command builder; MLM calls for a dimensioning
' cavity then reconcile that flag across footprint rows of the same cavity index. The
' ExecuteScalar helpers turn failures into Nothing, an empty string, False or 0, so the library
' filters treat errors as no match.
Imports VelviNex

Partial Public Class CavityLibrary
    Inherits System.IO.IOException


#Region "Data Member"

#End Region

    ''' <summary>
    ''' LibName must exist in LibraryNameIndex and FootPrintIndex must match at least one footprint
    ''' row, or the Rows(0) lookups throw. Only the first matched row is rewritten. Its CavityIndex
    ''' is taken from the stored row, not from FPcavity, so the footprint stays attached to the same
    ''' cavity.
    ''' </summary>
    Public Sub UpdateFootprintV2(ByVal LibName As String, ByVal FootPrintIndex As String, ByVal FPcavity As Cavity, Optional IsCallFromMLM As Boolean = False)
        'Get Foot print data table name 
        Dim cmdLibIndex As New OleDb.OleDbDataAdapter("Select * from LibraryNameIndex where LibraryName=?", oDatabaseconn)
        cmdLibIndex.SelectCommand.Parameters.AddWithValue("?", LibName)
        Dim LibIndexds As New DataSet
        cmdLibIndex.Fill(LibIndexds)
        Dim FPdsn As String
        ' The table name read here is concatenated into the SQL below, so it cannot be passed as a
        ' parameter like the index values.
        FPdsn = LibIndexds.Tables(0).Rows(0)("FootprintDataTableName")
        cmdLibIndex = Nothing
        LibIndexds = Nothing

        'Check if primary key exists
        Call CheckNSetPrimaryKey(FPdsn, True)

        'Set and update the Footprint Table
        Dim cmdFP As OleDb.OleDbDataAdapter
        Dim CBfp As OleDb.OleDbCommandBuilder
        cmdFP = New OleDb.OleDbDataAdapter("Select * from " & FPdsn & " where FootPrintIndex = ?", oDatabaseconn)
        cmdFP.SelectCommand.Parameters.AddWithValue("?", FootPrintIndex)
        Dim FPds As New DataSet
        CBfp = New OleDb.OleDbCommandBuilder(cmdFP)
        ' OverwriteChanges makes the generated UPDATE match on the key alone, so changes made
        ' meanwhile to other columns do not raise a concurrency error; this write replaces them.
        CBfp.ConflictOption = ConflictOption.OverwriteChanges
        cmdFP.Fill(FPds, "FootprintTable")

        ' newrow is the table's own row object, so PopulateFootprintTableV2 edits it in place and
        ' the ItemArray assignment below copies the row onto itself.
        Dim newrow As DataRow = FPds.Tables("FootprintTable").Rows(0)
        Dim CavIndex As String = newrow("CavityIndex")
        Call PopulateFootprintTableV2(newrow, FPcavity, CavIndex, IsCallFromMLM)

        'Update the record 
        FPds.Tables("FootprintTable").Rows(0).ItemArray = newrow.ItemArray

        ' Update sends the edited row back through the UPDATE that CBfp generates from the select.
        cmdFP.Update(FPds, "FootprintTable")
        cmdFP.Dispose()
        FPds.Dispose()
        cmdFP = Nothing
        FPds = Nothing

        ' The flag is reconciled only after the row itself is saved, and only for MLM calls whose
        ' cavity is marked as the dimensioning one. The trimmed cavity name serves as the lookup
        ' name and PortApplicationName as the port to keep.
        If IsCallFromMLM Then
            If FPcavity.IsDimensionedFromThisCav = True Then
                Call UpdateFootprintIsDimensionedCavity(LibName, FPcavity.CavityName.Trim, FPcavity.PortApplicationName)
            End If
        End If

    End Sub
    ''' <summary>
    ''' Finds the CavityIndex whose CavityName matches FootPrintName, then walks every footprint row
    ''' with that index. Rows whose PortApplicationName equals SeletedCavityName get
    ''' IsDimensionedFromThisCav set to True, and every other row that is True is cleared. For
    ''' example, with rows A(True) and B(False) and B selected, B becomes True and A becomes False.
    ''' Rows with a null port name are cleared as well.
    ''' </summary>
    Private Sub UpdateFootprintIsDimensionedCavity(ByVal LibName As String, ByVal FootPrintName As String, ByVal SeletedCavityName As String)

        Dim cmdLibIndex As New OleDb.OleDbDataAdapter("Select * from LibraryNameIndex where LibraryName = ?", oDatabaseconn)
        cmdLibIndex.SelectCommand.Parameters.AddWithValue("?", Trim(LibName))
        Dim LibIndexds As New DataSet
        cmdLibIndex.Fill(LibIndexds)
        Dim FPD_dataTableName As String
        Dim CD_dataTableName As String
        CD_dataTableName = LibIndexds.Tables(0).Rows(0)("CavityDataTableName")
        FPD_dataTableName = LibIndexds.Tables(0).Rows(0)("FootprintDataTableName")
        LibIndexds.Dispose()
        cmdLibIndex.Dispose()
        LibIndexds = Nothing
        cmdLibIndex = Nothing


        Dim strCavIndex As String

        Dim SelectCavitySQLText As String
        Dim CavityDoS As DataSet
        Dim CavityCmd As System.Data.OleDb.OleDbDataAdapter


        SelectCavitySQLText = "Select CavityIndex, IsDimensionedFromThisCav  from " & Trim(CD_dataTableName) & " where CavityName = ?"
        CavityDoS = New DataSet
        CavityCmd = New OleDb.OleDbDataAdapter(SelectCavitySQLText, oDatabaseconn)
        CavityCmd.SelectCommand.Parameters.AddWithValue("?", Trim(FootPrintName))
        CavityCmd.Fill(CavityDoS)
        Dim NewCavity As New Cavity


        Dim CavityRow As DataRow
        Try
            ' With no matching cavity, Rows(0) throws; the exception is swallowed so CavityRow
            ' stays Nothing and nothing is updated.
            CavityRow = CavityDoS.Tables(0).Rows(0)
        Catch ex As Exception
        End Try

        If CavityRow IsNot Nothing Then

            strCavIndex = CavityRow("CavityIndex")

            SelectCavitySQLText = "SELECT IsDimensionedFromThisCav, PortApplicationName FROM " & Trim(FPD_dataTableName) & _
                                    " WHERE CavityIndex = ?"
            CavityDoS = Nothing
            CavityCmd = Nothing
            CavityDoS = New DataSet
            CavityCmd = New OleDb.OleDbDataAdapter(SelectCavitySQLText, oDatabaseconn)
            CavityCmd.SelectCommand.Parameters.AddWithValue("?", Trim(strCavIndex))
            CavityCmd.Fill(CavityDoS)


            For Each MyDataTable As DataTable In CavityDoS.Tables
                For Each FPRow As DataRow In MyDataTable.Rows

                    ' The DBNull check comes first because comparing DBNull to a string would
                    ' throw; null port names fall through to the ElseIf.
                    If Not IsDBNull(FPRow("PortApplicationName")) AndAlso FPRow("PortApplicationName") = SeletedCavityName Then
                        If FPRow("IsDimensionedFromThisCav") = False Then
                            ' The boolean literal depends on the backend: GetBooleanIntegerValue
                            ' is used for the SQL connection mode, otherwise VB concatenation
                            ' turns True into the text "True".
                            If UseSqlConnection = True Then
                                CavityCmd.UpdateCommand = New System.Data.OleDb.OleDbCommand("Update " & Trim(FPD_dataTableName) & " Set IsDimensionedFromThisCav=" & GetBooleanIntegerValue(True) & " Where PortApplicationName=? And CavityIndex=?", oDatabaseconn)
                            Else
                                CavityCmd.UpdateCommand = New System.Data.OleDb.OleDbCommand("Update " & Trim(FPD_dataTableName) & " Set IsDimensionedFromThisCav=" & True & " Where PortApplicationName=? And CavityIndex=?", oDatabaseconn)
                            End If
                            CavityCmd.UpdateCommand.Parameters.AddWithValue("?", FPRow("PortApplicationName").ToString)
                            CavityCmd.UpdateCommand.Parameters.AddWithValue("?", Trim(strCavIndex))
                            ' Each UPDATE runs at once against the database, while the loop keeps
                            ' reading the values already filled into CavityDoS.
                            CavityCmd.UpdateCommand.ExecuteNonQuery()
                        End If
                    ElseIf FPRow("IsDimensionedFromThisCav") = True Then
                        If UseSqlConnection = True Then
                            CavityCmd.UpdateCommand = New System.Data.OleDb.OleDbCommand("Update " & Trim(FPD_dataTableName) & " Set IsDimensionedFromThisCav=" & GetBooleanIntegerValue(False) & " Where PortApplicationName=? And CavityIndex=?", oDatabaseconn)
                        Else
                            CavityCmd.UpdateCommand = New System.Data.OleDb.OleDbCommand("Update " & Trim(FPD_dataTableName) & " Set IsDimensionedFromThisCav=" & False & " Where PortApplicationName=? And CavityIndex=?", oDatabaseconn)
                        End If
                        CavityCmd.UpdateCommand.Parameters.AddWithValue("?", FPRow("PortApplicationName").ToString)
                        CavityCmd.UpdateCommand.Parameters.AddWithValue("?", Trim(strCavIndex))
                        CavityCmd.UpdateCommand.ExecuteNonQuery()
                    End If
                Next FPRow
            Next MyDataTable
            CavityDoS.Dispose()
            CavityCmd.Dispose()
            CavityDoS = Nothing
            CavityCmd = Nothing

        End If
    End Sub
    ''' <summary>
    ''' O-rings and grooves are deleted before the footprint row. If that step throws, the adapter
    ''' and dataset are released and the error is rethrown with only its message, so the footprint
    ''' row is left in place. CavityIndexValue is Nothing when the scalar query fails or finds no
    ''' row.
    ''' </summary>
    Public Sub DeleteFootprint(ByVal LibName As String, ByVal FootPrintIndex As String)
        'Get Foot print data table name 
        Dim cmdLibIndex As New OleDb.OleDbDataAdapter("Select * from LibraryNameIndex where LibraryName=?", oDatabaseconn)
        cmdLibIndex.SelectCommand.Parameters.AddWithValue("?", LibName)
        Dim LibIndexds As New DataSet
        cmdLibIndex.Fill(LibIndexds)
        Dim FPdsn As String
        Dim LibraryCode As String
        FPdsn = LibIndexds.Tables(0).Rows(0)("FootprintDataTableName")
        LibraryCode = LibIndexds.Tables(0).Rows(0)("LibraryCode")
        Dim CavityIndexValue As String = GetValueUsingCommandExecuteScalar("Select Distinct CavityIndex From " & FPdsn & " where FootPrintindex = ?", FootPrintIndex)
        Try
            If IsDatabaseUpgraded() Then
                Dim oCavityAddOns As New CavityAddOns(dbPath, dbUnit)
                'Delete all O-rings and grooves of the footprint and its children
                oCavityAddOns.DeleteFootprintAllOringGrooves(LibraryCode, CavityIndexValue, FootPrintIndex)
            End If
        Catch ex As Exception
            cmdLibIndex.Dispose() : LibIndexds.Dispose() : cmdLibIndex = Nothing : LibIndexds = Nothing
            Throw New Exception(ex.Message)
        End Try


        Dim SqlStr As String
        ' This removes every row carrying this FootPrintIndex, not only the first.
        SqlStr = "Delete FROM " & FPdsn & " where FootPrintindex = ?"
        Dim cmdFP = New OleDb.OleDbCommand(SqlStr, oDatabaseconn)
        cmdFP.Parameters.AddWithValue("?", FootPrintIndex)
        cmdFP.ExecuteNonQuery()
        cmdLibIndex.Dispose()
        LibIndexds.Dispose()
        cmdLibIndex = Nothing
        LibIndexds = Nothing

    End Sub
    ''' <summary>
    ''' Copies a Cavity into a footprint row: 13 circle sets (0 to 12, three columns each, 39
    ''' columns) and 7 machining steps (1 to 7, four columns each, 28 columns), plus thread and
    ''' extra fields. IsDimensionedFromThisCav is written as the text "True" or "False".
    ''' </summary>
    Private Sub PopulateFootprintTable(ByRef oRow As DataRow, ByVal FPcavity As Cavity, ByVal CavityIndex As String)

        'Update the record 
        oRow("CavityIndex") = CavityIndex
        oRow("CavityType") = FPcavity.CavityType
        Dim i As Integer
        For i = 0 To 12
            CheckNsetValueExistOrNot(oRow("Circle" & i & "Angle"), FPcavity.GetCircleAngle(i), True)
            CheckNsetValueExistOrNot(oRow("Circle" & i & "Depth"), FPcavity.GetCircleDepth(i), True)
            CheckNsetValueExistOrNot(oRow("Circle" & i & "Dia"), FPcavity.GetCircleDia(i), True)
        Next
        CheckNsetValueExistOrNot(oRow("ThreadSize"), FPcavity.ThreadSize1, False)
        CheckNsetValueExistOrNot(oRow("ThreadPitch"), FPcavity.ThreadPitch1, False)
        CheckNsetValueExistOrNot(oRow("ThreadCircle"), FPcavity.ThreadCircle1, False)
        CheckNsetValueExistOrNot(oRow("ThreadClass"), FPcavity.ThreadClass1, False)

        For i = 1 To 7
            CheckNsetValueExistOrNot(oRow("MachineDepth" & i), FPcavity.GetMachineDepth(i), False)
            CheckNsetValueExistOrNot(oRow("MachineDia" & i), FPcavity.GetMachineDia(i), False)
            CheckNsetValueExistOrNot(oRow("MachineOperation" & i), FPcavity.GetMachineOperation(i), False)
            CheckNsetValueExistOrNot(oRow("MachineTool" & i), FPcavity.GetMachineTool(i), False)
        Next
        CheckNsetValueExistOrNot(oRow("PortApplicationName"), FPcavity.PortApplicationName, False)
        'Additional fields
        CheckNsetValueExistOrNot(oRow("CavityXDim"), FPcavity.CavityXDim, False)
        CheckNsetValueExistOrNot(oRow("CavityYDim"), FPcavity.CavityYDim, False)
        CheckNsetValueExistOrNot(oRow("EnvelopDimensions"), FPcavity.EnvelopDimensions, False)
        CheckNsetValueExistOrNot(oRow("MaxCircle12Dia"), FPcavity.MaxCircle12Dia, False)
        If FPcavity.IsDimensionedFromThisCav = True Then
            oRow("IsDimensionedFromThisCav") = "True"
        Else
            oRow("IsDimensionedFromThisCav") = "False"
        End If

        CheckNsetValueExistOrNot(oRow("Comments"), FPcavity.Comments, False)
    End Sub
    ''' <summary>
    ''' This fills the same columns as PopulateFootprintTable. Free9 is written to EnvelopeType only
    ''' for MLM calls, so other callers leave the stored EnvelopeType unchanged.
    ''' </summary>
    Private Sub PopulateFootprintTableV2(ByRef oRow As DataRow, ByVal FPcavity As Cavity, ByVal CavityIndex As String, Optional IsCallFromMLM As Boolean = False)

        'Update the record 
        oRow("CavityIndex") = CavityIndex
        oRow("CavityType") = FPcavity.CavityType
        Dim i As Integer
        For i = 0 To 12
            CheckNsetValueExistOrNot(oRow("Circle" & i & "Angle"), FPcavity.GetCircleAngle(i), True)
            CheckNsetValueExistOrNot(oRow("Circle" & i & "Depth"), FPcavity.GetCircleDepth(i), True)
            CheckNsetValueExistOrNot(oRow("Circle" & i & "Dia"), FPcavity.GetCircleDia(i), True)
        Next
        CheckNsetValueExistOrNot(oRow("ThreadSize"), FPcavity.ThreadSize1, False)
        CheckNsetValueExistOrNot(oRow("ThreadPitch"), FPcavity.ThreadPitch1, False)
        CheckNsetValueExistOrNot(oRow("ThreadCircle"), FPcavity.ThreadCircle1, False)
        CheckNsetValueExistOrNot(oRow("ThreadClass"), FPcavity.ThreadClass1, False)

        For i = 1 To 7
            CheckNsetValueExistOrNot(oRow("MachineDepth" & i), FPcavity.GetMachineDepth(i), False)
            CheckNsetValueExistOrNot(oRow("MachineDia" & i), FPcavity.GetMachineDia(i), False)
            CheckNsetValueExistOrNot(oRow("MachineOperation" & i), FPcavity.GetMachineOperation(i), False)
            CheckNsetValueExistOrNot(oRow("MachineTool" & i), FPcavity.GetMachineTool(i), False)
        Next
        CheckNsetValueExistOrNot(oRow("PortApplicationName"), FPcavity.PortApplicationName, False)
        'Additional fields
        CheckNsetValueExistOrNot(oRow("CavityXDim"), FPcavity.CavityXDim, False)
        CheckNsetValueExistOrNot(oRow("CavityYDim"), FPcavity.CavityYDim, False)
        CheckNsetValueExistOrNot(oRow("EnvelopDimensions"), FPcavity.EnvelopDimensions, False)
        CheckNsetValueExistOrNot(oRow("MaxCircle12Dia"), FPcavity.MaxCircle12Dia, False)
        If FPcavity.IsDimensionedFromThisCav = True Then
            oRow("IsDimensionedFromThisCav") = "True"
        Else
            oRow("IsDimensionedFromThisCav") = "False"
        End If

        If IsCallFromMLM = True Then
            CheckNsetValueExistOrNot(oRow("EnvelopeType"), FPcavity.Free9, False)
        End If

        CheckNsetValueExistOrNot(oRow("Comments"), FPcavity.Comments, False)
    End Sub


    ''' <summary>
    ''' The connection is closed and disposed only when open, but the field is set to Nothing
    ''' whenever it is set. Errors are swallowed. Any later query needs oDatabaseconn assigned
    ''' again.
    ''' </summary>
    Public Sub CloseConn()
        Try
            If oDatabaseconn IsNot Nothing Then
                If oDatabaseconn.State = ConnectionState.Open Then
                    oDatabaseconn.Close()
                    oDatabaseconn.Dispose()
                End If
                oDatabaseconn = Nothing
            End If

        Catch ex As Exception

        End Try


    End Sub
    ''' <summary>
    ''' Turns a dimension string into a Double. Empty gives 0. A plain number is parsed with the
    ''' invariant culture after commas become dots. A mixed fraction such as "5-4/16" gives 5 + 4/16
    ''' = 5.25, and a bare fraction such as "4/16" gives 0.25.
    ''' </summary>
    Private Function EvaluateToDouble(ByVal CDia As String) As Double
        Dim strNumerator As String
        Dim strDenominator As String
        Dim strInteger As String
        Dim TrimStr As String
        TrimStr = CDia

        If TrimStr = "" Then
            EvaluateToDouble = 0.0
        ElseIf IsNumeric(TrimStr) Then
            If TrimStr.Contains(",") = True Then
                TrimStr = TrimStr.Replace(",", ".")
            End If
            EvaluateToDouble = Double.Parse(TrimStr, System.Globalization.CultureInfo.InvariantCulture)

        Else

            ' Non-numeric text without a slash goes to culture-dependent Double.Parse, and any
            ' exception it raises propagates to the caller.
            If IsNumeric(TrimStr) = False AndAlso (InStr(TrimStr, "/") = 0) Then
                EvaluateToDouble = Double.Parse(TrimStr)
            End If

            If IsNumeric(TrimStr) = False Then
                'Input value ex: 5-4/16 or 4/16
                'first check for "/" 
                Dim splitstring() As String
                splitstring = Split(TrimStr, "-")
                ' UBound = 1 means exactly one hyphen. A leading hyphen such as "-4/16" leaves an
                ' empty whole part, which Double.Parse rejects.
                If UBound(splitstring) = 1 Then
                    strInteger = splitstring(0)
                    splitstring = Split(splitstring(1), "/")
                    strNumerator = splitstring(0)
                    strDenominator = splitstring(1)
                    EvaluateToDouble = Double.Parse(strInteger) + (Double.Parse(strNumerator) / Double.Parse(strDenominator))

                Else
                    ' Without a hyphen the text must hold a slash; a missing denominator makes
                    ' splitstring(1) throw.
                    splitstring = Split(TrimStr, "/")
                    strNumerator = splitstring(0)
                    strDenominator = splitstring(1)

                    EvaluateToDouble = Double.Parse(strNumerator) / Double.Parse(strDenominator)
                End If

            End If

            'the above code checks for demnions such as 5-4/16, however if direct decimal value is provided
            'need to check the dimensions


        End If

    End Function

    ''' <summary>
    ''' Each value binds in order to the next "?" placeholder, since OLE DB parameters are
    ''' positional. Any exception, such as bad SQL or a closed connection, returns Nothing, as
    ''' ExecuteScalar does when no row comes back. A null first column comes back as DBNull.Value.
    ''' </summary>
    Private Function GetValueUsingCommandExecuteScalar(ByVal sqlCommandText As String, ByVal ParamArray ParamValues() As Object) As Object

        Try
            Dim oCmd As New OleDb.OleDbCommand(sqlCommandText, oDatabaseconn)
            If ParamValues IsNot Nothing Then
                For Each ParamValue As Object In ParamValues
                    oCmd.Parameters.AddWithValue("?", ParamValue)
                Next
            End If
            Return oCmd.ExecuteScalar
        Catch ex As Exception
            Return Nothing
        Finally

        End Try

    End Function
    ''' <summary>
    ''' DBNull.ToString is also empty, so no row, a null value and a failed query all give
    ''' String.Empty.
    ''' </summary>
    Private Function GetStringValueUsingCommandExecuteScalar(ByVal sqlCommandText As String, ByVal ParamArray ParamValues() As Object) As String
        Dim Ov As Object = GetValueUsingCommandExecuteScalar(sqlCommandText, ParamValues)
        If Ov Is Nothing Then
            Return String.Empty
        Else
            Return Ov.ToString
        End If
    End Function
    ''' <summary>
    ''' Convert.ToBoolean(Nothing) is False, and DBNull throws InvalidCastException, which is also
    ''' mapped to False.
    ''' </summary>
    Private Function GetBooleanValueUsingCommandExecuteScalar(ByVal sqlCommandText As String) As Boolean

        Dim Ov As Object = GetValueUsingCommandExecuteScalar(sqlCommandText)
        Try
            Return Convert.ToBoolean(Ov)
            'True: For not null
        Catch ex As Exception
            Return False
        End Try
        'False for Null

    End Function
    ''' <summary>
    ''' Convert.ToInt32(Nothing) is 0, and DBNull or non-numeric results throw and also become 0.
    ''' </summary>
    Private Function GetIntegerValueUsingCommandExecuteScalar(ByVal sqlCommandText As String) As Integer

        Dim Ov As Object = GetValueUsingCommandExecuteScalar(sqlCommandText)
        Try
            Return Convert.ToInt32(Ov)
            'True: For not null
        Catch ex As Exception
            Return 0
        End Try
        'False for Null

    End Function

    ''' <summary>
    ''' True when the library's cavity table holds at least one non-footprint cavity of type BH, DH
    ''' or LP. An unknown library yields an empty table name and False. A Nothing name is bound as
    ''' an empty string.
    ''' </summary>
    Private Function IsCavityForFPChildExistInlibrary(ByVal LibraryName As String) As Boolean
        Dim sql As String = "Select CavityDataTableName from LibraryNameIndex where LibraryName = ?"


        Dim strCDataTableName As String = GetStringValueUsingCommandExecuteScalar(sql, If(LibraryName, String.Empty))
        If strCDataTableName <> String.Empty Then
            sql = "Select Count(*) From " & strCDataTableName & " Where (CavityType ='BH' OR CavityType ='DH' OR CavityType ='LP') AND IsFootPrint=0"
            ' A failing count query returns 0, so that library is treated as having no such
            ' cavity.
            If GetIntegerValueUsingCommandExecuteScalar(sql) > 0 Then
                Return True
            Else
                Return False
            End If
        Else
            Return False
        End If

    End Function
    ''' <summary>
    ''' Returns the names from PopulateLibraryName that pass IsCavityForFPChildExistInlibrary, in
    ''' the same order. When none pass, the result is a one-element array holding Nothing rather
    ''' than an empty array.
    ''' </summary>
    Public Function GetLibrariesForFootprintChild() As String()
        Dim Libs() As String
        Dim optLibs(0) As String
        Dim iCount As String = 0
        PopulateLibraryName(Libs)
        If Libs.Length > 0 Then
            For Each Lb As String In Libs
                If IsCavityForFPChildExistInlibrary(Lb) = True Then
                    ' The array grows by one slot per match, and the first match reuses the
                    ' preallocated slot 0. For example, matches on the first and third library
                    ' give sizes 1 and then 2.
                    ReDim Preserve optLibs(iCount)
                    optLibs(iCount) = Lb
                    iCount = iCount + 1
                End If
            Next
        End If

        Return optLibs

    End Function
    ''' <summary>
    ''' Filters libraries the same way, using IsChildCavityForFootprintExistInlibrary with all four
    ''' criteria passed unchanged. The defaults include flanges and cavity type "CV", and no match
    ''' again yields a single Nothing entry.
    ''' </summary>
    Public Function GetLibraries(ByVal IsFootprint As Boolean, ByVal NoOfPorts As Integer, Optional ByVal IncludeFlanges As Boolean = True, Optional ByVal CavityType As String = "CV") As String()
        Dim Libs() As String
        Dim optLibs(0) As String
        Dim iCount As String = 0
        PopulateLibraryName(Libs)
        If Libs.Length > 0 Then
            For Each Lb As String In Libs
                If IsChildCavityForFootprintExistInlibrary(Lb, IsFootprint, NoOfPorts, IncludeFlanges, CavityType) = True Then
                    ReDim Preserve optLibs(iCount)
                    optLibs(iCount) = Lb
                    iCount = iCount + 1
                End If
            Next
        End If

        Return optLibs

    End Function

End Class

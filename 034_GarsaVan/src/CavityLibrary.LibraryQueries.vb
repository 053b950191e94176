Imports System.Windows.Forms
Imports System.Data.OleDb
Imports PrideLia
Imports System.Drawing
Imports System.Text.RegularExpressions
Partial Public Class CavityLibrary
    Inherits System.IO.IOException

#Region " Private Member variables "
#End Region

#Region " Private Methods "
    ''' <summary>
    ''' Copies one Cavity into a footprint row. CavityIndex and CavityType are written directly.
    ''' Every other field goes through CheckNsetValueExistOrNot, with the last argument True only
    ''' for the circle values. Column names are built by concatenation, so the row's table must
    ''' contain Circle0Angle through Circle12Dia and MachineDepth1 through MachineTool7, or Item
    ''' throws. oRow is ByRef, but the fields are written into the DataRow object the caller passed
    ''' in.
    ''' </summary>
    Private Sub PopulateFootprintTableV2(ByRef oRow As DataRow, ByVal FPcavity As Cavity, ByVal CavityIndex As String, Optional ByVal IsCallFromMLM As Boolean = False)
        Dim i As Integer

        oRow.Item("CavityIndex") = CavityIndex
        oRow.Item("CavityType") = FPcavity.CavityType

        ' Circle slots run from 0 to 12, thirteen in all. For example, i = 3 pairs the columns
        ' Circle3Angle, Circle3Depth and Circle3Dia with GetCircleAngle(3), GetCircleDepth(3) and
        ' GetCircleDia(3).
        For i = 0 To 12
            Me.CheckNsetValueExistOrNot(oRow.Item("Circle" & i & "Angle"), FPcavity.GetCircleAngle(i), True)
            Me.CheckNsetValueExistOrNot(oRow.Item("Circle" & i & "Depth"), FPcavity.GetCircleDepth(i), True)
            Me.CheckNsetValueExistOrNot(oRow.Item("Circle" & i & "Dia"), FPcavity.GetCircleDia(i), True)
        Next
        Me.CheckNsetValueExistOrNot(oRow.Item("ThreadSize"), FPcavity.ThreadSize1, False)
        Me.CheckNsetValueExistOrNot(oRow.Item("ThreadPitch"), FPcavity.ThreadPitch1, False)
        Me.CheckNsetValueExistOrNot(oRow.Item("ThreadCircle"), FPcavity.ThreadCircle1, False)
        Me.CheckNsetValueExistOrNot(oRow.Item("ThreadClass"), FPcavity.ThreadClass1, False)

        ' Machining slots are 1-based, unlike the circles. The last pass, i = 7, fills
        ' MachineDepth7, MachineDia7, MachineOperation7 and MachineTool7.
        For i = 1 To 7
            Me.CheckNsetValueExistOrNot(oRow.Item("MachineDepth" & i), FPcavity.GetMachineDepth(i), False)
            Me.CheckNsetValueExistOrNot(oRow.Item("MachineDia" & i), FPcavity.GetMachineDia(i), False)
            Me.CheckNsetValueExistOrNot(oRow.Item("MachineOperation" & i), FPcavity.GetMachineOperation(i), False)
            Me.CheckNsetValueExistOrNot(oRow.Item("MachineTool" & i), FPcavity.GetMachineTool(i), False)
        Next i

        Me.CheckNsetValueExistOrNot(oRow.Item("PortApplicationName"), FPcavity.PortApplicationName, False)
        Me.CheckNsetValueExistOrNot(oRow.Item("CavityXDim"), FPcavity.CavityXDim, False)
        Me.CheckNsetValueExistOrNot(oRow.Item("CavityYDim"), FPcavity.CavityYDim, False)
        Me.CheckNsetValueExistOrNot(oRow.Item("EnvelopDimensions"), FPcavity.EnvelopDimensions, False)
        Me.CheckNsetValueExistOrNot(oRow.Item("MaxCircle12Dia"), FPcavity.MaxCircle12Dia, False)

        ' The flag is stored as the text "True" or "False", not as a Boolean value.
        If FPcavity.IsDimensionedFromThisCav = True Then
            oRow.Item("IsDimensionedFromThisCav") = "True"
        Else
            oRow.Item("IsDimensionedFromThisCav") = "False"
        End If
        ' EnvelopeType is written only when the caller sets IsCallFromMLM, and its value comes
        ' from Free9. In every other call the column keeps whatever the row already held.
        If IsCallFromMLM = True Then
            Me.CheckNsetValueExistOrNot(oRow.Item("EnvelopeType"), FPcavity.Free9, False)
        End If
        Me.CheckNsetValueExistOrNot(oRow.Item("Comments"), FPcavity.Comments, False)
    End Sub

#End Region

#Region " Public Methods "
    Public Sub CloseConn()
        'Closes the database connection, if currently open.
        Try
            ' A connection in any state other than Open is not closed or disposed here, but its
            ' reference is still dropped. Exceptions are swallowed, so calling this again after
            ' the field is Nothing does nothing.
            If Not oDatabaseconn Is Nothing Then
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
    ''' Turns dimension text into a Double. Empty text gives 0. Text that IsNumeric accepts has its
    ''' commas turned into dots before Double.Parse, so "12,5" is parsed as "12.5". A mixed fraction
    ''' "1-3/4" is split on the hyphen and then on the slash, giving 1 + 3/4 = 1.75. A plain
    ''' fraction "3/8" gives 3 / 8 = 0.375.
    ''' </summary>
    Private Function EvaluateToDouble(ByVal CDia As String) As Double
        Dim arrCircularDimension As String()
        Dim strWholeNumber As String
        Dim strNumerator As String
        Dim strDenominator As String

        Dim oReturnValue As Double

        Select Case CDia
            Case ""
                oReturnValue = 0.0#
            Case Else
                If IsNumeric(CDia) Then
                    If CDia.Contains(",") Then
                        CDia = CDia.Replace(",", ".")
                    End If
                    oReturnValue = Double.Parse(CDia, System.Globalization.CultureInfo.InvariantCulture)
                Else
                    If Not IsNumeric(CDia) And InStr(CDia, "/") = 0 Then
                        oReturnValue = Double.Parse(CDia)
                    End If
                    If Not IsNumeric(CDia) Then
                        arrCircularDimension = Split(CDia, "-")
                        ' UBound = 1 means exactly one hyphen: a whole part, then a fraction. For
                        ' "2-1/2", the whole part is "2" and the fraction "1/2", so the result is
                        ' 2 + 0.5 = 2.5.
                        If UBound(arrCircularDimension) = 1 Then
                            strWholeNumber = arrCircularDimension(0)

                            arrCircularDimension = Split(arrCircularDimension(1), "/")
                            strNumerator = arrCircularDimension(0)
                            strDenominator = arrCircularDimension(1)

                            oReturnValue = Double.Parse(strWholeNumber) + ((Double.Parse(strNumerator)) / Double.Parse(strDenominator))
                        Else
                            ' With no hyphen, the whole text is read as numerator/denominator. For
                            ' example, "5/16" gives 0.3125.
                            arrCircularDimension = Split(CDia, "/")
                            strNumerator = arrCircularDimension(0)
                            strDenominator = arrCircularDimension(1)

                            oReturnValue = Double.Parse(strNumerator) / Double.Parse(strDenominator)
                        End If
                    End If
                End If
        End Select
        Return oReturnValue
    End Function

    ''' <summary>
    ''' Runs the SQL on the shared connection and returns the first column of the first row.
    ''' ExecuteScalar gives Nothing when there are no rows. Any exception (bad SQL, a closed
    ''' connection, a missing table) also yields Nothing, so callers cannot tell a failure from an
    ''' empty result.
    ''' </summary>
    Private Overloads Function GetValueUsingCommandExecuteScalar(ByVal sqlCommandText As String) As Object
        Dim oValue As Object
        Dim oCommand As OleDbCommand
        Try
            oCommand = New OleDb.OleDbCommand(sqlCommandText, oDatabaseconn)
            oValue = oCommand.ExecuteScalar()
        Catch ex As Exception
            oValue = Nothing
        Finally
            oCommand = Nothing
        End Try
        Return oValue
    End Function

    ''' <summary>
    ''' Both Nothing and DBNull come back as an empty string, because DBNull.ToString is empty. An
    ''' unknown key and a null column therefore look the same to the caller.
    ''' </summary>
    Private Overloads Function GetStringValueUsingCommandExecuteScalar(ByVal sqlCommandText As String) As String
        Dim oStringValue As Object
        oStringValue = GetValueUsingCommandExecuteScalar(sqlCommandText)
        If oStringValue Is Nothing Then
            Return String.Empty
        Else
            Return (oStringValue.ToString)
        End If
    End Function

    ''' <summary>
    ''' Convert.ToBoolean(Nothing) is False. A value that cannot convert, such as DBNull or
    ''' unparsable text, is caught and also gives False.
    ''' </summary>
    Private Function GetBooleanValueUsingCommandExecuteScalar(ByVal sqlCommandText As String) As Boolean
        Dim oValue As Object
        Dim oBoolValue As Boolean

        oValue = GetValueUsingCommandExecuteScalar(sqlCommandText)
        Try
            oBoolValue = Convert.ToBoolean(oValue)
        Catch ex As Exception
            oBoolValue = False
        End Try
        Return oBoolValue
    End Function

    ''' <summary>
    ''' Nothing converts to 0, and conversion errors are caught and give 0. Callers that count rows
    ''' therefore read a failed query as "no records".
    ''' </summary>
    Private Function GetIntegerValueUsingCommandExecuteScalar(ByVal sqlCommandText As String) As Integer
        Dim oValue As Object
        Dim oIntValue As Integer
        oValue = GetValueUsingCommandExecuteScalar(sqlCommandText)
        Try
            oIntValue = Convert.ToInt32(oValue)
        Catch ex As Exception
            oIntValue = 0
        End Try
        Return oIntValue
    End Function

    ''' <summary>
    ''' Works in two steps. First it finds the library's cavity table name. Then it counts
    ''' non-footprint cavities of type BH, DH or LP. It is True only when at least one such row
    ''' exists. An unknown library gives an empty table name, and then it returns False without
    ''' running the count.
    ''' </summary>
    Private Function IsCavityForFPChildExistInlibrary(ByVal LibraryName As String) As Boolean
        Dim strQuery As String
        Dim CavityDataTableName As String

        ' Doubling single quotes keeps a library name that contains an apostrophe inside one SQL
        ' string literal.
        strQuery = "Select CavityDataTableName from LibraryNameIndex where LibraryName = '" & Replace(LibraryName, "'", "''") & "'"


        CavityDataTableName = GetStringValueUsingCommandExecuteScalar(strQuery)

        If CavityDataTableName <> String.Empty Then
            ' The table name read from LibraryNameIndex is put into the SQL exactly as stored.
            strQuery = "Select Count(*) From " & CavityDataTableName & " Where (CavityType ='BH' OR CavityType ='DH' OR CavityType ='LP') AND IsFootPrint=0"
            Dim RecordCount As Integer
            RecordCount = GetIntegerValueUsingCommandExecuteScalar(strQuery)

            If RecordCount > 0 Then
                Return True
            Else
                Return False
            End If
        Else
            Return False
        End If


    End Function

    ''' <summary>
    ''' Walks the names PopulateLibraryName supplies and keeps, in their original order, those for
    ''' which IsCavityForFPChildExistInlibrary is True. The result array starts with one slot. If no
    ''' library matches, the caller gets a one-element array holding Nothing, not an empty array.
    ''' Example: libraries A, B and C, where only B and C match, give {B, C}.
    ''' </summary>
    Public Function GetLibrariesForFootprintChild() As String()
        Dim oLibraryNames(0) As String
        Dim iCount As String
        iCount = 0
        Dim strLibraryname As String
        Dim LibrariesInAComponentLibrary() As String
        PopulateLibraryName(LibrariesInAComponentLibrary)

        If LibrariesInAComponentLibrary.Length > 0 Then
            Dim i As Integer
            For i = 0 To LibrariesInAComponentLibrary.Length - 1
                strLibraryname = LibrariesInAComponentLibrary(i)
                If IsCavityForFPChildExistInlibrary(strLibraryname) = True Then
                    ' Each match grows the array to iCount + 1 slots. The first match reuses the
                    ' initial slot 0.
                    ReDim Preserve oLibraryNames(CInt(iCount))
                    oLibraryNames(CInt(iCount)) = strLibraryname
                    iCount += 1
                End If
            Next i
        End If
        Return oLibraryNames
    End Function

    ''' <summary>
    ''' Same collection loop as GetLibrariesForFootprintChild. The filter is
    ''' IsChildCavityForFootprintExistInlibrary, which receives the footprint flag, port count,
    ''' flange option and cavity type unchanged. A library is kept only when that check finds at
    ''' least one matching cavity.
    ''' </summary>
    Public Function GetLibraries(ByVal IsFootprint As Boolean, ByVal NoOfPorts As Integer, Optional ByVal IncludeFlanges As Boolean = True, Optional ByVal CavityType As String = "CV") As String()
        Dim oLibraryNames(0) As String
        Dim iCount As String
        iCount = 0
        Dim strLibraryname As String
        Dim LibrariesInAComponentLibrary() As String
        PopulateLibraryName(LibrariesInAComponentLibrary)

        If LibrariesInAComponentLibrary.Length > 0 Then
            Dim i As Integer
            For i = 0 To LibrariesInAComponentLibrary.Length - 1
                strLibraryname = LibrariesInAComponentLibrary(i)
                If IsChildCavityForFootprintExistInlibrary(strLibraryname, IsFootprint, NoOfPorts, IncludeFlanges, CavityType) = True Then
                    ReDim Preserve oLibraryNames(CInt(iCount))
                    oLibraryNames(CInt(iCount)) = strLibraryname
                    iCount += 1
                End If
            Next i
        End If
        Return oLibraryNames
    End Function

    ''' <summary>
    ''' Lists cavity names in one library. It looks up the library's cavity and footprint table
    ''' names, then picks a query by port count and footprint flag. Names from GetFootprintCavities
    ''' fill the array first. Names from the plain cavity query are written afterwards from the
    ''' shared data set. An unknown library skips all queries and returns a one-element array
    ''' holding Nothing.
    ''' </summary>
    Public Function GetCavitiesInALibrary(ByVal LibraryName As String, ByVal IsFootprint As Boolean, ByVal NoOfPorts As Integer, Optional ByVal IncludeFlanges As Boolean = True, Optional ByVal CavityType As String = "CV") As String()

        Dim strQuery As String
        Dim NoOfFootprintCavities As Integer
        Dim oCavitiesName(0) As String

        'First check if the library with 'LibraryName' exists or not
        Dim blnReturnValue As Boolean = True

        Dim oCavitiesDA As OleDbDataAdapter
        Dim oCavitiesDS As DataSet
        Dim CavityTableName As String
        Dim sTempval As String
        Dim i As Integer

        'and get the Datatable for the library
        strQuery = "Select CavityDataTableName, FootprintDataTableName from LibraryNameIndex where LibraryName = '" & Replace(LibraryName, "'", "''") & "'"

        oCavitiesDA = New OleDbDataAdapter(strQuery, oDatabaseconn)
        oCavitiesDS = New DataSet()
        oCavitiesDA.Fill(oCavitiesDS)

        CavityTableName = ""
        Dim FootPrintTable As String = ""
        ' No matching row in LibraryNameIndex means the library does not exist. The flag then
        ' stops every later query.
        If oCavitiesDS.Tables(0).Rows.Count > 0 Then
            CavityTableName = oCavitiesDS.Tables(0).Rows(0).Item("CavityDataTableName")
            FootPrintTable = oCavitiesDS.Tables(0).Rows(0).Item("FootprintDataTableName")
        Else
            blnReturnValue = False
        End If

        oCavitiesDA.Dispose()
        ' Clear removes the rows but keeps the data set and its first table, so the later Fill
        ' calls reuse it.
        oCavitiesDS.Clear()

        If blnReturnValue = True Then

            If CavityTableName <> String.Empty Then

                'Select simple cavities

                'if Number of Ports=1 and IsFootPrint = False then Only Return SeAt Flanges
                If NoOfPorts = 1 Then
                    ' One port selects PORT-type, non-footprint cavities. Footprint cavities with
                    ' exactly one DH entry are added only when IncludeFlanges is True.
                    strQuery = "Select distinct CavityName From " & CavityTableName & " Where (CavityType ='PORT' And IsFootprint=0)"
                    oCavitiesDA = New OleDbDataAdapter(strQuery, oDatabaseconn)
                    oCavitiesDA.Fill(oCavitiesDS)

                    If IncludeFlanges = True Then
                        oCavitiesName = GetFootprintCavities(NoOfPorts, CavityTableName, FootPrintTable)

                    End If
                Else
                    If IsFootprint = False Then
                        ' The port count selects the filter. -1 means CV cavities with more than
                        ' one port. 0 means any cavity of the given CavityType. A positive value
                        ' means CV cavities with exactly that many ports; for example, 3 gives
                        ' "NumberOfPorts = 3".
                        If NoOfPorts = -1 Then
                            strQuery = "Select distinct CavityName From " & CavityTableName & " Where CavityType ='CV' AND IsFootPrint= 0 AND NumberOfPorts > 1"
                        Else
                            If NoOfPorts = 0 Then
                                strQuery = "Select distinct CavityName From " & CavityTableName & " Where CavityType ='" & Replace(CavityType, "'", "''") & "' AND IsFootPrint= 0"
                            Else
                                strQuery = "Select distinct CavityName From " & CavityTableName & " Where CavityType ='CV' AND IsFootPrint= 0 AND NumberOfPorts = " & CStr(NoOfPorts)
                            End If
                        End If

                        oCavitiesDA = New OleDbDataAdapter(strQuery, oDatabaseconn)
                        oCavitiesDA.Fill(oCavitiesDS)
                    ElseIf IsFootprint = True Then
                        oCavitiesName = GetFootprintCavities(NoOfPorts, CavityTableName, FootPrintTable)

                    End If
                End If
            End If


            ' Data-set rows are written after the last footprint name. With the initial one-slot
            ' array holding Nothing, row i lands at index i.
            NoOfFootprintCavities = oCavitiesName.Length - 1
            If oCavitiesName(NoOfFootprintCavities) IsNot Nothing Then NoOfFootprintCavities = oCavitiesName.Length

            'Adding cavity combinations to the list box
            sTempval = ""
            ' When no second Fill ran, Tables(0) still exists after Clear but has no rows. The
            ' loop is then skipped, and only the footprint names, or the initial Nothing slot, are
            ' returned.
            For i = 0 To oCavitiesDS.Tables(0).Rows.Count - 1
                sTempval = oCavitiesDS.Tables(0).Rows(i).Item("CavityName")
                ReDim Preserve oCavitiesName(CInt(NoOfFootprintCavities + i))
                oCavitiesName(CInt(NoOfFootprintCavities + i)) = sTempval

            Next i

            oCavitiesDA.Dispose()
            oCavitiesDA = Nothing

            oCavitiesDS.Dispose()
            oCavitiesDS = Nothing

        End If

        Return oCavitiesName

    End Function

    ''' <summary>
    ''' Builds one query from three nested ones. The first lists CavityType and CavityIndex for
    ''' footprint cavities and their footprint-table rows. The second counts the DH rows per
    ''' CavityIndex as NoOfPorts. The third keeps indices whose count fits the requested ports. The
    ''' outer join then maps those indices back to cavity names. Example: a footprint whose list
    ''' holds three DH rows has NoOfPorts 3, so its name is returned for a request of 3 ports.
    ''' </summary>
    Public Function GetFootprintCavities(ByVal NoOfPorts As Integer, ByVal oCavityTableName As String, ByVal oLibraryTableName As String) As String()
        Dim strSelect As String
        Dim NoOfFootprintCavities As Integer
        Dim oCavitiesName(0) As String
        Dim sTempval As String
        Dim oCavitiesDA As OleDbDataAdapter
        Dim oCavitiesDS As DataSet
        Dim i As Integer
        Dim CavityIndexWiseCavityTypeCounts As String
        ' The counted type is fixed to DH. An index of -1 applies no single-index filter.
        Dim CavityTypeInAFootprint As String = "DH"
        Dim CavityIndexFromCavityDataTable As Integer = -1
        Dim QueryForListOfCavityIndicesAndCavityTypes As String
        Dim QueryForCountOfCavityTypeInAFootprint As String
        Dim QueryForTotalCavityTypesInFootprints As String

        QueryForListOfCavityIndicesAndCavityTypes = CreateQueryForFootprintsAllCavityIndexAndCavityTypes(oCavityTableName, oLibraryTableName)


        QueryForTotalCavityTypesInFootprints = CreateQueryForTotalCavityTypesInFootprints(QueryForListOfCavityIndicesAndCavityTypes, CavityTypeInAFootprint, CavityIndexFromCavityDataTable)


        QueryForCountOfCavityTypeInAFootprint = CreateQueryForCountOfCavityTypeInAFootprint(QueryForTotalCavityTypesInFootprints, NoOfPorts)

        strSelect = "Select CT1.CavityName, CavityIndexWithCavityTypeCount.NoOfPorts from " & oCavityTableName & " as CT1 Inner Join (" & QueryForCountOfCavityTypeInAFootprint & ") as CavityIndexWithCavityTypeCount on CT1.CavityIndex =CavityIndexWithCavityTypeCount.CavityIndex"

        ' Any error from the query is passed on to the caller.
        ReDim oCavitiesName(0)
        Try
            oCavitiesDA = New OleDbDataAdapter(strSelect, oDatabaseconn)
            oCavitiesDS = New DataSet()
            oCavitiesDA.Fill(oCavitiesDS)
            Dim TempCount As Integer = 0
            If oCavitiesDS.Tables(0).Rows.Count > 0 Then
                TempCount = oCavitiesDS.Tables(0).Rows.Count
            End If
            'cavity combinations to the list box
            sTempval = ""
            CavityIndexWiseCavityTypeCounts = ""
            For i = 0 To oCavitiesDS.Tables(0).Rows.Count - 1
                sTempval = oCavitiesDS.Tables(0).Rows(i).Item("CavityName")
                CavityIndexWiseCavityTypeCounts = oCavitiesDS.Tables(0).Rows(i).Item("NoOfPorts")

                ReDim Preserve oCavitiesName(i)
                oCavitiesName(i) = sTempval
            Next i
            oCavitiesDA.Dispose()
            oCavitiesDA = Nothing

            oCavitiesDS.Dispose()
            oCavitiesDS = Nothing
        Catch ex As Exception
            Throw
        End Try
        Return oCavitiesName
    End Function

    ''' <summary>
    ''' Applies the same branching as GetCavitiesInALibrary, but uses Count(*) queries and returns
    ''' True only when the library exists and the chosen count is above zero.
    ''' </summary>
    Private Function IsChildCavityForFootprintExistInlibrary(ByVal LibraryName As String, ByVal IsFootprint As Boolean, ByVal NoOfPorts As Integer, Optional ByVal IncludeFlanges As Boolean = True, Optional ByVal CavityType As String = "CV") As Boolean

        Dim strQuery As String

        'First check if the library with 'LibraryName' exists or not
        Dim blnReturnValue As Boolean = True

        Dim oCavitiesDA As OleDbDataAdapter
        Dim oCavitiesDS As DataSet
        Dim CavityTableName As String

        'and get the Datatable for the library
        strQuery = "Select CavityDataTableName, FootprintDataTableName from LibraryNameIndex where LibraryName = '" & Replace(LibraryName, "'", "''") & "'"

        oCavitiesDA = New OleDbDataAdapter(strQuery, oDatabaseconn)
        oCavitiesDS = New DataSet()
        oCavitiesDA.Fill(oCavitiesDS)

        CavityTableName = ""
        Dim FootPrintTable As String = ""
        If oCavitiesDS.Tables(0).Rows.Count > 0 Then
            CavityTableName = oCavitiesDS.Tables(0).Rows(0).Item("CavityDataTableName")
            FootPrintTable = oCavitiesDS.Tables(0).Rows(0).Item("FootprintDataTableName")
        Else
            blnReturnValue = False
        End If

        oCavitiesDA.Dispose()
        oCavitiesDA = Nothing
        oCavitiesDS.Dispose()
        oCavitiesDS = Nothing

        If blnReturnValue = True Then
            Dim RecordCount As Integer = 0
            If CavityTableName <> String.Empty Then

                'Select simple cavities

                'if Number of Ports=1 and IsFootPrint = False then Only Return SeAt Flanges
                If NoOfPorts = 1 Then
                    strQuery = "Select Count(*) From " & CavityTableName & " Where (CavityType ='PORT' And IsFootprint=0)"
                    RecordCount = GetIntegerValueUsingCommandExecuteScalar(strQuery)
                    ' The footprint count is computed only when no plain PORT cavity was found. An
                    ' existence check needs just one match.
                    If RecordCount = 0 And IncludeFlanges = True Then
                        RecordCount = CalculateFootprintCavitiesCount(NoOfPorts, CavityTableName, FootPrintTable)
                    End If
                Else
                    If IsFootprint = False Then
                        If NoOfPorts = -1 Then
                            strQuery = "Select Count(*) From " & CavityTableName & " Where CavityType ='CV' AND IsFootPrint= 0 AND NumberOfPorts > 1"
                        Else
                            If NoOfPorts = 0 Then
                                strQuery = "Select Count(*) From " & CavityTableName & " Where CavityType ='" & Replace(CavityType, "'", "''") & "' AND IsFootPrint= 0"
                            Else
                                strQuery = "Select Count(*) From " & CavityTableName & " Where CavityType ='CV' AND IsFootPrint= 0 AND NumberOfPorts = " & CStr(NoOfPorts)
                            End If
                        End If

                        RecordCount = GetIntegerValueUsingCommandExecuteScalar(strQuery)
                    ElseIf IsFootprint = True Then
                        RecordCount = CalculateFootprintCavitiesCount(NoOfPorts, CavityTableName, FootPrintTable)
                    End If
                End If
            End If

            ' RecordCount is still 0 when the cavity table name is empty, so such a library
            ' reports False.
            If RecordCount = 0 Then
                blnReturnValue = False
            End If
        End If
        Return blnReturnValue

    End Function

    ''' <summary>
    ''' Runs the same composed query as GetFootprintCavities and returns its row count. That count
    ''' equals the number of names GetFootprintCavities would list. Query errors are passed on to
    ''' the caller.
    ''' </summary>
    Public Function CalculateFootprintCavitiesCount(ByVal NoOfPorts As Integer, ByVal oCavityTableName As String, ByVal oLibraryTableName As String) As Integer
        Dim strSelect As String
        Dim NoOfFootprintCavities As Integer
        Dim oCavitiesDA As OleDbDataAdapter
        Dim oCavitiesDS As DataSet
        Dim i As Integer
        Dim CavityIndexWiseCavityTypeCounts As String
        Dim CavityTypeInAFootprint As String = "DH"
        Dim CavityIndexFromCavityDataTable As Integer = -1
        Dim QueryForListOfCavityIndicesAndCavityTypes As String
        Dim QueryForCountOfCavityTypeInAFootprint As String
        Dim QueryForTotalCavityTypesInFootprints As String

        QueryForListOfCavityIndicesAndCavityTypes = CreateQueryForFootprintsAllCavityIndexAndCavityTypes(oCavityTableName, oLibraryTableName)


        QueryForTotalCavityTypesInFootprints = CreateQueryForTotalCavityTypesInFootprints(QueryForListOfCavityIndicesAndCavityTypes, CavityTypeInAFootprint, CavityIndexFromCavityDataTable)


        QueryForCountOfCavityTypeInAFootprint = CreateQueryForCountOfCavityTypeInAFootprint(QueryForTotalCavityTypesInFootprints, NoOfPorts)

        strSelect = "Select CT1.CavityName, CavityIndexWithCavityTypeCount.NoOfPorts from " & oCavityTableName & " as CT1 Inner Join (" & QueryForCountOfCavityTypeInAFootprint & ") as CavityIndexWithCavityTypeCount on CT1.CavityIndex =CavityIndexWithCavityTypeCount.CavityIndex"

        Try
            oCavitiesDA = New OleDbDataAdapter(strSelect, oDatabaseconn)
            oCavitiesDS = New DataSet()
            oCavitiesDA.Fill(oCavitiesDS)
            If oCavitiesDS.Tables(0).Rows.Count > 0 Then
                NoOfFootprintCavities = oCavitiesDS.Tables(0).Rows.Count
            End If
            oCavitiesDA.Dispose()
            oCavitiesDA = Nothing

            oCavitiesDS.Dispose()
            oCavitiesDS = Nothing
        Catch ex As Exception
            Throw
        End Try
        Return NoOfFootprintCavities
    End Function

    ''' <summary>
    ''' Maps the port request to a filter on the DH count. 1 gives "=1". A value above 1 gives an
    ''' exact match; for example, 4 gives " where NoOfPorts=4 ". Zero or a negative value gives
    ''' "&gt;1".
    ''' </summary>
    Private Function CreateQueryForCountOfCavityTypeInAFootprint(ByVal QueryForTotalCavityTypesInFootprints As String, ByVal NoOfPorts As Integer) As String
        Dim QueryForCountOfCavityTypeInAFootprint As String
        Dim WhereCondition As String = ""
        If NoOfPorts = 1 Then
            WhereCondition = " where NoOfPorts=1 "
        ElseIf NoOfPorts > 1 Then
            WhereCondition = " where NoOfPorts=" & NoOfPorts & " "
        Else
            WhereCondition = " where NoOfPorts>1 "
        End If

        QueryForCountOfCavityTypeInAFootprint = "Select CavityIndex, NoOfPorts from (" & QueryForTotalCavityTypesInFootprints & " )" & WhereCondition
        Return QueryForCountOfCavityTypeInAFootprint
    End Function

    ''' <summary>
    ''' Groups the listed rows by CavityIndex and counts the rows of the given type. That count is
    ''' exposed as NoOfPorts. The type is trimmed before use. An index other than -1 adds a filter
    ''' of the form "And CavityIndex = n".
    ''' </summary>
    Private Function CreateQueryForTotalCavityTypesInFootprints(ByVal QueryForListOfCavityIndicesAndCavityTypes As String, ByVal CavityTypeInAFootprint As String, Optional ByVal CavityIndexFromCavityDataTable As Integer = -1) As String
        Dim QueryForTotalCavityTypesInFootprints As String
        Dim CavityIndexCondition As String = ""
        If CavityIndexFromCavityDataTable = -1 Then
            CavityIndexCondition = " "
        Else
            CavityIndexCondition = " And CavityIndex = " & CavityIndexFromCavityDataTable & " "
        End If
        QueryForTotalCavityTypesInFootprints = "Select CavityIndex, Count(*) as NoOfPorts from (" & QueryForListOfCavityIndicesAndCavityTypes & " ) where CavityType = '" & Trim(CavityTypeInAFootprint) & "' " & CavityIndexCondition & " Group by CavityIndex"
        Return QueryForTotalCavityTypesInFootprints
    End Function

    ''' <summary>
    ''' The first branch takes footprint cavities that are not CV from the cavity table. The second
    ''' takes rows from the footprint table whose CavityIndex belongs to such a cavity. UNION ALL
    ''' keeps duplicate rows, so every footprint-table row is counted. Callers pass
    ''' FootprintDataTableName as oLibraryTableName.
    ''' </summary>
    Private Function CreateQueryForFootprintsAllCavityIndexAndCavityTypes(ByVal oCavityTableName As String, ByVal oLibraryTableName As String) As String
        Dim QueryForListOfCavityIndicesAndCavityTypes As String
        QueryForListOfCavityIndicesAndCavityTypes = "Select CT.CavityType, CT.CavityIndex from " & oCavityTableName & " as CT  where CT.IsFootprint=True and CT.CavityType<>'CV' union ALL " & _
                                "Select FT1.CavityType, FT1.CavityIndex from  " & oLibraryTableName & "  as FT1 Inner Join  " & oCavityTableName & "  as CT1 on CT1.CavityIndex=FT1.CavityIndex " & _
                                " where CT1.IsFootprint=True and CT1.CavityType<>'CV' Order By CT.CavityIndex"
        Return QueryForListOfCavityIndicesAndCavityTypes
    End Function

    ''' <summary>
    ''' Treats column 0 of each caller row as a cavity name and writes the result into column 1. The
    ''' result is True when at least one row with that name is found in the combined cavity list. The
    ''' method returns False only when an exception occurs. Rows handled before the exception keep
    ''' the values already written.
    ''' </summary>
    Public Function GetCavitiesAvailability(ByRef CavitiesDataTable As DataTable) As Boolean
        Dim Result As Boolean = True
        Dim CurrentRow As Integer = 0
        Try
            Dim AllCavities As New DataTable
            GetAllDistinctCavitiesNameFromCavityDataTables(AllCavities)
            Dim CurrentCavityName As String = String.Empty
            Dim FiltredDataRows() As DataRow
            For CurrentRow = 0 To CavitiesDataTable.Rows.Count - 1
                CurrentCavityName = CavitiesDataTable.Rows(CurrentRow).Item(0)
                ' An empty name is marked False without a lookup.
                If CurrentCavityName <> String.Empty Then

                    ' Doubling quotes keeps the name a single literal in the DataTable.Select
                    ' expression.
                    FiltredDataRows = AllCavities.Select("CavityName = '" & CurrentCavityName.Replace("'", "''") & "'", "CavityName ASC")
                    If FiltredDataRows.Length > 0 Then
                        CavitiesDataTable.Rows(CurrentRow).Item(1) = True
                    Else
                        CavitiesDataTable.Rows(CurrentRow).Item(1) = False
                    End If
                Else
                    CavitiesDataTable.Rows(CurrentRow).Item(1) = False
                End If
            Next
        Catch ex As Exception
            Result = False
        End Try
        Return Result
    End Function
    ''' <summary>
    ''' Reads every CavityDataTableName from LibraryNameIndex and fills the caller's table with the
    ''' distinct CavityName values of each one. Each Fill adds to the same table, so names from all
    ''' libraries accumulate. DISTINCT applies within one table only. Errors are shown in a message
    ''' box rather than thrown, so callers continue with whatever rows were filled.
    ''' </summary>
    Public Sub GetAllDistinctCavitiesNameFromCavityDataTables(ByRef oCavitiesDataTable As DataTable)
        Dim strSQL As String
        Dim oDataReader As OleDb.OleDbDataReader
        Dim oCavitiesDataAdapter As OleDbDataAdapter
        Dim CurrentCavityDataTable As String
        Dim RowCount As Integer

        strSQL = "Select CavityDataTableName from LibraryNameIndex"
        CurrentCavityDataTable = ""

        oDataReader = GetDataReaderReader(strSQL)
        ' The adapter's initial select command is replaced on every pass. It serves only as the
        ' Fill vehicle.
        oCavitiesDataAdapter = New OleDbDataAdapter(strSQL, oDatabaseconn)
        RowCount = -1
        Try
            'Read all cavity datatables names from "LibraryNameIndex" table
            While oDataReader.Read
                CurrentCavityDataTable = oDataReader("CavityDataTableName")
                'get the distinct cavity names from the current cavity datatables
                oCavitiesDataAdapter.SelectCommand = New OleDbCommand("Select distinct CavityName from " & CurrentCavityDataTable, oDatabaseconn)
                oCavitiesDataAdapter.Fill(oCavitiesDataTable)
            End While
        Catch ex As Exception
            MsgBox("Error while reading data from Cavity Library" & vbCrLf & ex.Message)
        Finally
            oCavitiesDataAdapter.Dispose()
            oCavitiesDataAdapter = Nothing

            oDataReader.Close()
            oDataReader = Nothing
        End Try
    End Sub

#End Region
End Class

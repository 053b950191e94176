Imports System.IO
Imports IxmeMex.Common_Data
Imports VESTDLL985
Imports System.Data.OleDb
Imports System.Data.SqlClient

Partial Public Class CavityLibrary
    Inherits IOException

#Region "Copied variables"
#End Region


#Region "Utility functions"

    ''***********************************************************************
    ' FUNCTION:     GetCavitiesInALibrary
    ' PURPOSE:      To get all distinct cavities in a library
    ' INPUT:        Library Name
    '               Footprint cavity flag
    '               Number of ports
    '               "Yes" to include Flanges in the list of header Cavities
    '               Cavity Type
    ' OUTPUT:       An array of cavity names
    '
    '
    ' REVISIONS:
    ' Date        Reason
    ' 08/31/2009  created
    ' 10/11/2010  Done changes to get flanges in 
    ' 01/07/2011  Added change to show only footprint cavitis from library selected (from dropdown)
    ' 03/29/2011  Added CavityFilter to filter external outfiles, shield pices and header flanges
    ' 05/18/2011  Changed function complete logic to speedup the cavity showing.
    ' 10/2/2011   Added code to get only those cavity which is appropriate to No of ports selected

    '***********************************************************************
    Public Function GetCavitiesInALibrary(ByVal LibraryName As String, ByVal IsFootprint As Boolean, ByVal NoOfPorts As Integer,
                                          Optional ByVal IncludeFlanges As Boolean = True,
                                          Optional ByVal CavityType As String = "CV") As String()
        ' Starts with one slot holding Nothing. In VB, Nothing compares equal to "", so the check
        ' below treats an untouched slot as free and query rows overwrite it rather than leaving a
        ' blank first entry.
        Dim strCavityColl(0) As String, bOkay As Boolean = True
        Dim sSQL As String = "Select CavityDataTableName, FootprintDataTableName from LibraryNameIndex where LibraryName = '" & Replace(LibraryName, "'", "''") & "'"
        Dim oDataAdapter As New OleDbDataAdapter(sSQL, oDatabaseconn)
        Dim oDS As New DataSet
        oDataAdapter.Fill(oDS)
        Dim strCavityTableName As String = ""
        Dim strFootprintTableName As String = ""


        If oDS.Tables(0).Rows.Count > 0 Then
            strCavityTableName = oDS.Tables(0).Rows(0).Item("CavityDataTableName")
            strFootprintTableName = oDS.Tables(0).Rows(0).Item("FootprintDataTableName")
        Else
            bOkay = False
        End If
        oDataAdapter.Dispose()
        ' Clear is used rather than Dispose because the loop below still needs Tables(0). When no
        ' second query runs (unknown library, empty table name, or the flange branch), the cleared
        ' table has zero rows and nothing is appended.
        oDS.Clear()

        If bOkay Then
            If strCavityTableName <> String.Empty Then
                ' NoOfPorts = 1 selects ports whatever IsFootprint says. -1 selects CV cavities
                ' with more than one port. 0 selects every non-footprint cavity of CavityType. Any
                ' other value is an exact port count. The flange branch is reached only when
                ' IsFootprint is True and NoOfPorts is not 1.
                If NoOfPorts = 1 Then ' For Ports
                    sSQL = "Select distinct CavityName From " & strCavityTableName & " Where (CavityType ='PORT' And IsFootprint=0)"
                    oDataAdapter = New OleDbDataAdapter(sSQL, oDatabaseconn)
                    oDataAdapter.Fill(oDS)
                    ' Flange names go in first, and the port rows fetched above are appended after
                    ' them by the loop below.
                    If IncludeFlanges Then strCavityColl = GetFootprintCavities(NoOfPorts, strCavityTableName, strFootprintTableName)
                ElseIf Not IsFootprint Then ' For cavities
                    If NoOfPorts = -1 Then
                        sSQL = "Select distinct CavityName From " & strCavityTableName & " Where CavityType ='CV' AND IsFootPrint= 0 AND NumberOfPorts > 1"
                    ElseIf NoOfPorts = 0 Then
                        sSQL = "Select distinct CavityName From " & strCavityTableName & " Where CavityType ='" & Replace(CavityType, "'", "''") & "' AND IsFootPrint= 0"
                    Else
                        sSQL = "Select distinct CavityName From " & strCavityTableName & " Where CavityType ='CV' AND IsFootPrint= 0 AND NumberOfPorts = " & NoOfPorts
                    End If
                    oDataAdapter = New OleDbDataAdapter(sSQL, oDatabaseconn)
                    oDataAdapter.Fill(oDS)
                Else ' For Flanges
                    strCavityColl = GetFootprintCavities(NoOfPorts, strCavityTableName, strFootprintTableName)
                End If

            End If
        End If

        ' Sets where appending starts. Example: if GetFootprintCavities returns {"F1","F2"}, i
        ' starts at 1, slot 1 is filled so i becomes 2, and query rows land in slots 2, 3 and so
        ' on. With a single untouched slot, i stays 0.
        Dim i As Integer = strCavityColl.Length - 1
        If strCavityColl(i) <> "" Then i += 1
        Dim sCavityname As String = ""
        Dim nIndex As Integer = 0
        For nIndex = 0 To oDS.Tables(0).Rows.Count - 1
            sCavityname = oDS.Tables(0).Rows(nIndex).Item("CavityName")
            ' The array grows by one slot per row, so its final length is the flange count plus
            ' the row count, and never less than 1.
            ReDim Preserve strCavityColl(i + nIndex)
            strCavityColl(i + nIndex) = sCavityname
        Next

        oDataAdapter.Dispose()
        oDataAdapter = Nothing
        oDS.Dispose()
        oDS = Nothing
        Return strCavityColl

    End Function


    ''**************************************************
    ' FUNCTION:    GetFootprintCavities
    ' PURPOSE:     It accepts a footprint cavity And return a collection of all the elements that makes that footrint
    ' INPUT:       Footprint cavity name AsString
    '               <ByVal _oCavityTableName As String> 'Cavity Access table name (copy table name of the library selected by the user)
    '               <ByVal _oLibraryTableName As String> 'Library access table name (as it is)
    ' OUTPUT:      Collection of cavities that are the member of the "FootPrint"
    '
    'example: Vacancy cavity Header (footprint) = contains Top Urethane Cavity(Element), Bottom Urethane cavity (Element), Wax (Element) & Face Plate( Element)
    'ELEMENTS That are contains in FOOTPRINTS Are stored at Library access table in CavityName column and The type (Ports/Cavities or any other) is
    'decided using the cavities name and the data stored in CavityType column of the Cavity table that was created for that library
    '
    'The Temp Library data is store at two place
    ' Design Library Access table -Library data stores in the Cavity Index table in an appropriate cavity type column. Each record in this table contains the reference to Library Code and CavityIndex from CavityInde Table
    ' Temp Library Access DB created for that library- All cavities data reference of that Library is stored at two table CavityIndex table and the Cavity Data table. Both the table contains a common unique index
    ' number named "Cavity index"

    ' REVISIONS:
    ' Date        Reason
    ' 17/01/2011  Created
    ' 03/29/2011  change logic to get the footprint elements based on type of cavities (DH, DB, Ports etc), as in case of multiple dimeter cavity, Same cavity can be of multiple types (eg DB may contains both DH and CV element).
    ' 05/14/2012  Code Change for the new db design
    '*******************************************************************************
    Function GetFootprintCavities(ByVal NoOfPorts As Integer, ByVal oCavityTableName As String, ByVal oLibraryTableName As String) As String()
        '------------------------------------------------------
        'STEP1:GET's all the cavity types and cavity indices of all the element (Cavitytype= DH,DB etc) used in those footprints in a library.
        '------------------------------------------------------
        Dim SqlGetCavityIndicesAndCavityTypes As String = CreateQueryForFootprintsAllCavityIndexAndCavityTypes(oCavityTableName, oLibraryTableName)

        '-------------------------------------------------
        'STEP2: Add count field for a selected cavity type (DH,DB etc) for all the cavities present in a footprint and add this information as a subquery on the top of the step1, and group type this result by cavity ids.
        ' So the first query will give the: count of cavity type= selected type field for all the footprint that contains that type of elements in a library
        ' And the second query will give  Count of cavity type = selectedtype in that footprint. 
        '-----------------------------------------------------
        Dim SQLCountofCavityInFootprint As String = CreateQueryForTotalCavityTypesInFootprints(SqlGetCavityIndicesAndCavityTypes, "DH")

        '------------------------------------------------------
        'STEP3 = Display only those footprint from library access table whose number of ports match with the selected one
        '------------------------------------------------------
        Dim SqlCocavityindexofflangestvalidate As String = CreateQueryForCountOfCavityTypeInAFootprint(SQLCountofCavityInFootprint, NoOfPorts)

        '------------------------------------------------------
        'STEP4 = This is the Last step in navigation to retrieves the footprint names of those footprint that has selected no of type of element in that footprint
        '------------------------------------------------------
        Dim sSQL As String = "Select CT1.CavityName, CavityIndexWithCavityTypeCount.NoOfPorts from " & oCavityTableName & " as CT1 " & _
                             "Inner Join (" & SqlCocavityindexofflangestvalidate & ") " & _
                             "as CavityIndexWithCavityTypeCount on CT1.CavityIndex =CavityIndexWithCavityTypeCount.CavityIndex"
        ' Stays a single Nothing slot when the join yields no rows, which GetCavitiesInALibrary
        ' treats as empty. A failed query is passed on to the caller.
        Dim FootprintCavities(0) As String
        Try
            Dim Odataadapter As New OleDbDataAdapter(sSQL, oDatabaseconn)
            Dim oDS As New DataSet

            Odataadapter.Fill(oDS)

            If oDS.Tables(0).Rows.Count > 0 Then
                Dim nTotalCount As Integer = oDS.Tables(0).Rows.Count
            End If
            Dim Cavityname As String = "", sNoOfPorts As String
            For nIndex As Integer = 0 To oDS.Tables(0).Rows.Count - 1
                ' Get the data collection of the working library

                Cavityname = oDS.Tables(0).Rows(nIndex).Item("CavityName")
                sNoOfPorts = oDS.Tables(0).Rows(nIndex).Item("NoOfPorts")

                ReDim Preserve FootprintCavities(nIndex)
                FootprintCavities(nIndex) = Cavityname
            Next

            Odataadapter.Dispose()
            Odataadapter = Nothing
            oDS.Dispose()
            oDS = Nothing
        Catch ex As Exception
            Throw
        End Try
        Return FootprintCavities
    End Function

    ''**************************************************
    ' FUNCTION:    ISChildCavityForFootprintExistInlibrary
    ' PURPOSE:     Check If footprint at least contains a port or cavity element
    ' INPUT:       LibName as String
    '               CavityName as String
    ' OUTPUT:      returns true if this library exists in the design library, else return false
    'REVIEWS:      
    'Date           Reason
    '17/01/2011	  Created
    '*******************************************************************************
    Private Function IsChildCavityForFootprintExistInlibrary(ByVal LibraryName As String,
                                                             ByVal IsFootprint As Boolean,
                                                             ByVal NoOfPorts As Integer,
                                                             Optional ByVal IncludeFlanges As Boolean = True,
                                                             Optional ByVal CavityType As String = "CV") As Boolean

        ' Follows GetCavitiesInALibrary branch for branch but counts instead of listing. Returns
        ' False for an unknown library or when the chosen branch counts zero.
        Dim bOkay As Boolean = True
        Dim sSQL As String = "Select CavityDataTableName, FootprintDataTableName from LibraryNameIndex where LibraryName = '" & Replace(LibraryName, "'", "''") & "'"
        Dim oDataAdapter As New OleDbDataAdapter(sSQL, oDatabaseconn)
        Dim oDS As New DataSet
        oDataAdapter.Fill(oDS)
        Dim strCavityTableName As String = ""
        Dim strFootprintTableName As String = ""

        If oDS.Tables(0).Rows.Count > 0 Then
            strCavityTableName = oDS.Tables(0).Rows(0).Item("CavityDataTableName")
            strFootprintTableName = oDS.Tables(0).Rows(0).Item("FootprintDataTableName")
        Else
            bOkay = False
        End If
        oDataAdapter.Dispose()
        oDS.Dispose()
        oDS = Nothing
        If bOkay Then
            Dim nCount As Integer = 0
            If strCavityTableName <> String.Empty Then
                If NoOfPorts = 1 Then ' For Ports
                    sSQL = "Select Count(*) From " & strCavityTableName & " Where (CavityType ='PORT' And IsFootprint=0)"
                    nCount = GetIntegerValueUsingCommandExecuteScalar(sSQL)
                    ' Flanges are counted only when the library has no plain ports, so a library
                    ' with ports returns True without looking at flanges.
                    If (nCount = 0) And IncludeFlanges Then  'If no port found then find out the Flanges 
                        nCount = CalculateFootprintCavitiesCount(NoOfPorts, strCavityTableName, strFootprintTableName)
                    End If
                ElseIf Not IsFootprint Then ' For cavities
                    If NoOfPorts = -1 Then
                        sSQL = "Select Count(*) From " & strCavityTableName & " Where CavityType ='CV' AND IsFootPrint= 0 AND NumberOfPorts > 1"
                    ElseIf NoOfPorts = 0 Then
                        sSQL = "Select Count(*) From " & strCavityTableName & " Where CavityType ='" & Replace(CavityType, "'", "''") & "' AND IsFootPrint= 0"
                    Else
                        sSQL = "Select Count(*) From " & strCavityTableName & " Where CavityType ='CV' AND IsFootPrint= 0 AND NumberOfPorts = " & NoOfPorts
                    End If
                    nCount = GetIntegerValueUsingCommandExecuteScalar(sSQL)
                Else ' For Flanges
                    nCount = CalculateFootprintCavitiesCount(NoOfPorts, strCavityTableName, strFootprintTableName)
                End If
            End If
            If nCount = 0 Then Return False
        End If
        ' bOkay is still True here only after a nonzero count.
        Return bOkay
    End Function

    ''**************************************************
    ' FUNCTION:    CalculateFootprintCavitiesCount
    ' PURPOSE:     To calculate the footprint cavities count based on Cavity type count
    ' INPUT:       <ByVal NoOfPorts As Integer>
    '               <ByVal _oCavityTableName As String> 'Cavity Access table name
    '               <ByVal _oLibraryTableName As String> 'Library access table name (as it is)
    ' OUTPUT:      No of Cavities of this Footprint
    'REVIEWS:      'Date           Reason
    '5/02/2011      Created
    '*******************************************************************************
    Public Function CalculateFootprintCavitiesCount(ByVal NoOfPorts As Integer, ByVal oCavityTableName As String, ByVal oLibraryTableName As String) As Integer
        '------------------------------------------------------
        'STEP1:GET's all the cavity types and cavity indices of all the element (Cavitytype= DH,DB etc) used in those footprints in a library.
        '------------------------------------------------------
        Dim nCount As Integer = 0
        ' Builds the same four-level query as GetFootprintCavities, so this count equals that
        ' list's length whenever the list is not empty.
        Dim SqlGetCavityIndicesAndCavityTypes As String = CreateQueryForFootprintsAllCavityIndexAndCavityTypes(oCavityTableName, oLibraryTableName)

        '-------------------------------------------------
        'STEP2: Add count field for a selected cavity type (DH,DB etc) for all the cavities present in a footprint and add this information as a subquery on the top of the step1, and group type this result by cavity ids.
        ' So the first query will give the: count of cavity type= selected type field for all the footprint that contains that type of elements in a library
        ' And the second query will give  Count of cavity type = selectedtype in that footprint. 
        '-----------------------------------------------------
        Dim SQLCountofCavityInFootprint As String = CreateQueryForTotalCavityTypesInFootprints(SqlGetCavityIndicesAndCavityTypes, "DH")

        '------------------------------------------------------
        'STEP3 = Display only those footprint from library access table whose number of ports match with the selected one
        '------------------------------------------------------
        Dim SqlCocavityindexofflangestvalidate As String = CreateQueryForCountOfCavityTypeInAFootprint(SQLCountofCavityInFootprint, NoOfPorts)

        '------------------------------------------------------
        'STEP4 = This is the Last step in navigation to retrieves the footprint names of those footprint that has selected no of type of element in that footprint
        '------------------------------------------------------
        Dim sSQL As String = "Select CT1.CavityName, CavityIndexWithCavityTypeCount.NoOfPorts from " & oCavityTableName & " as CT1 " & _
                             "Inner Join (" & SqlCocavityindexofflangestvalidate & ") " & _
                             "as CavityIndexWithCavityTypeCount on CT1.CavityIndex =CavityIndexWithCavityTypeCount.CavityIndex"
        ' Returns 0 when no footprint matches. A failed query is passed on to the caller.
        Try
            Dim Odataadapter As New OleDbDataAdapter(sSQL, oDatabaseconn)
            Dim oDS As New DataSet
            Odataadapter.Fill(oDS)
            If oDS.Tables(0).Rows.Count > 0 Then
                nCount = oDS.Tables(0).Rows.Count
            End If
            Odataadapter.Dispose()
            oDS.Dispose()
            oDS = Nothing
        Catch ex As Exception
            Throw
        End Try
        Return nCount
    End Function

    ''**************************************************
    Private Function CreateQueryForCountOfCavityTypeInAFootprint(ByVal QueryForTotalCavityTypesInFootprints As String,
                                                                 ByVal NoOfPorts As Integer) As String

        ' Filters on the per-footprint element count produced by the inner query. A value of 1, or
        ' any positive value, selects that exact count. 0 and all negatives fall through to "more
        ' than one", which is what the -1 and 0 callers get.
        Dim strnoOfPorts As String = ""

        If NoOfPorts = 1 Then ' Twist cavity selection
            strnoOfPorts = " where NoOfPorts=1 "
        ElseIf NoOfPorts > 1 Then ' for Octagonal cavity Multipart or cavities with more than 1 ports
            strnoOfPorts = " where NoOfPorts=" & NoOfPorts & " "
        Else
            strnoOfPorts = " where NoOfPorts>1 "
        End If

        Dim SQelement As String = "Select CavityIndex, NoOfPorts from (" & QueryForTotalCavityTypesInFootprints & " )" & strnoOfPorts

        Return SQelement
    End Function

    Private Function CreateQueryForTotalCavityTypesInFootprints(ByVal QueryForListOfCavityIndicesAndCavityTypes As String,
                                                                ByVal CavityTypeInAFootprint As String,
                                                                Optional ByVal CavityIndexFromCavityDataTable As Integer = -1
                                                                ) As String

        ' -1 means no single-cavity filter.
        Dim strCavityIndex As String = ""

        If CavityIndexFromCavityDataTable = -1 Then 'varible Nocavity
            strCavityIndex = " "
        Else
            strCavityIndex = " And CavityIndex = " & CavityIndexFromCavityDataTable & " "
        End If

        ' Counts the rows of one element type per CavityIndex and names that count NoOfPorts.
        ' Example: a footprint at index 7 with three DH rows in the inner result gives (7, 3). The
        ' type is trimmed but not quote-escaped; the callers here pass only the literal "DH".
        Dim SQlCreateQueryForTotalCavityType As String = "Select CavityIndex, Count(*) as NoOfPorts from (" &
            QueryForListOfCavityIndicesAndCavityTypes & " ) where CavityType = '" & Trim(CavityTypeInAFootprint) & "' " & strCavityIndex & " Group by CavityIndex"
        Return SQlCreateQueryForTotalCavityType
    End Function


    ''' <summary>
    ''' Builds the innermost query. It yields one row per footprint cavity with its own type, plus
    ''' one row per element listed for it in the footprint data table, both keyed by the footprint's
    ''' CavityIndex. Footprints typed CV are left out on both sides. UNION ALL keeps duplicate rows,
    ''' so every element row adds to the counts taken in the next step.
    ''' </summary>
    Private Function CreateQueryForFootprintsAllCavityIndexAndCavityTypes(ByVal oCavityTableName As String, ByVal oLibraryTableName As String) As String

        'THIS IS  How GETING SQL result is Like
        ' Cavity type and Cavity index get retrieves from Design library access Table
        ' Cavity type and Cavity index Of all the elements which are part of footprint (Temp Library access table)"

        Dim SqlGetCavityIndicesAndCavityTypes As String = "Select CT.CavityType, CT.CavityIndex from " & oCavityTableName & " as CT " &
                                           " where CT.IsFootprint=True and CT.CavityType<>'CV' " &
                                           "union ALL " &
                                           "Select FT1.CavityType, FT1.CavityIndex from " &
                                            " " & oLibraryTableName & "  as FT1 Inner Join " &
                                            " " & oCavityTableName & "  as CT1 on CT1.CavityIndex=FT1.CavityIndex " &
                                            " where CT1.IsFootprint=True and CT1.CavityType<>'CV' Order By CT.CavityIndex"
        Return SqlGetCavityIndicesAndCavityTypes
    End Function


    ''***************************************************************
    ' FUNCTION:    GetCavitiesAvailability
    ' PURPOSE:     To Check if cavity including header exists in library
    ' INPUT:       ByRef Datatable (Table containg two cols one contains cavity name and second will show the Availability True/False)
    ' OUTPUT:      true/ false
    '
    ' REVISIONS:
    ' <Date>       <Reason>
    ' 06.16.2009   Created
    '***************************************************************
    'NOT IN USE
    Public Function GetCavitiesAvailability(ByRef CavitiesDataTable As DataTable) As Boolean
        ' Sets column 1 of each row to True or False for the name in column 0, so column 1 must
        ' accept a Boolean. An exception stops the loop and returns False, leaving rows already
        ' marked as they are.
        Dim bOkay As Boolean = True
        Dim i As Integer = 0
        Try

            Dim dtCavities As New DataTable
            GetAllDistinctCavitiesNameFromCavityDataTables(dtCavities)
            Dim cavityname As String = String.Empty

            For i = 0 To CavitiesDataTable.Rows.Count - 1
                cavityname = CavitiesDataTable.Rows(i).Item(0)
                If cavityname <> String.Empty Then
                    'Check for footprint in Header
                    If dtCavities.Select("CavityName = '" & Replace(cavityname, "'", "''") & "'", "CavityName ASC").Length > 0 Then
                        CavitiesDataTable.Rows(i).Item(1) = True
                    Else
                        CavitiesDataTable.Rows(i).Item(1) = False
                    End If

                Else
                    CavitiesDataTable.Rows(i).Item(1) = False
                End If
            Next
        Catch ex As Exception
            bOkay = False
        End Try
        Return bOkay

    End Function

    '***********************************************************************
    ' FUNCTION:    GetAllDistinctCavitiesNameFromCavityDataTables
    ' PURPOSE:     It accepts a datatable and fill all the distinct cavitites available in our CAVITY_Database
    ' INPUT:       ByRef oCavitiesDataTable As DataTable
    ' OUTPUT:      void
    '
    ' REVISIONS:
    ' <Date>       <Reason>
    ' 06.16.2009   Created
    '***********************************************************************
    Public Sub GetAllDistinctCavitiesNameFromCavityDataTables(ByRef oCavitiesDataTable As DataTable)

        ' All tables contains the same column list. So No need to get the columnlist from all tables.       
        Dim sSQL As String = "Select CavityDataTableName from LibraryNameIndex"
        Dim strCavityTableName As String = ""

        ' Rows from each library are appended to the caller's table in turn. The table is not
        ' cleared first.
        Dim dataReader As OleDbDataReader = GetDataReaderReader(sSQL)
        Dim odataadapter As New OleDbDataAdapter(sSQL, oDatabaseconn)

        Try
            While dataReader.Read
                strCavityTableName = dataReader("CavityDataTableName")
                odataadapter.SelectCommand = New OleDbCommand("Select distinct CavityName from " & strCavityTableName, oDatabaseconn)
                odataadapter.Fill(oCavitiesDataTable)

            End While
        Catch ex As Exception
            ' The error is shown to the user, and the table keeps whatever rows were added before
            ' the failure.
            MsgBox("Error while reading data from Cavity Library" & vbNewLine & ex.Message)
        Finally
            odataadapter.Dispose()
            odataadapter = Nothing
            dataReader.Close()
            dataReader = Nothing
        End Try

    End Sub

    ''*******************************************************
    ' FUNCTION:     GetInvalidCavities
    ' PURPOSE:      To find out the invalid cavity names from Cavity Library
    '               This function is used to check the Invalid Cavity assignment in  Outfile analysis as According to new database structure No two library can have same name (But cavity names can be same for different library name)
    ' INPUT:        User Cavity Collection
    ' OUTPUT:       Invalid cavity collection
    '
    ' REVISIONS:
    ' Date        Comments
    ' 08/01/2011  Created
    ' 03/23/2011  Check Cavity index in column  instead of cavityname (As cavity index is unique but cavity name is not)
    '*********************************************************
    Public Function GetInvalidCavities(ByRef cavityColl As String()) As Microsoft.VisualBasic.Collection
        ' A name counts as invalid when FindTableName finds it in no library. Entries keep input
        ' order, a repeated name is added once per occurrence, and the passed array is not
        ' changed.
        Dim strNewCavityColl As New Microsoft.VisualBasic.Collection
        For i As Integer = 0 To cavityColl.Length - 1
            Dim sCavityName As String = "", sCavityTableName As String = "", sLibName As String = "", sFootprintTableName As String = ""
            Dim strCavityName As String = cavityColl(i).ToString

            If FindTableName( _
                strCavityName, _
                sCavityTableName, _
                sFootprintTableName, _
                sLibName) = -1 Then
                strNewCavityColl.Add(strCavityName)
            End If
        Next
        Return strNewCavityColl
    End Function


    ''***********************************************************************
    ' FUNCTION:    IsFootPrint 
    ' PURPOSE:     checks if cavity is Footprint cavity/ not
    ' INPUT:      <ByVal LibraryName> <ByVal CavityName>
    ' OUTPUT:     bool
    '
    ' REVISIONS:
    ' <Date>       <Reason>
    ' 06.16.2009   Created
    '***********************************************************************
    Public Function IsFootPrint(ByVal LibraryName As String, ByVal CavityName As String) As Boolean
        ' Only the named library's table is searched. An unknown library gives False.
        Dim bIsFootPrint As Boolean = False
        Dim strSQL As String = "Select CavityDataTableName from LibraryNameIndex where LibraryName = '" & Replace(LibraryName, "'", "''") & "'"
        Dim strCavityTableName As String = GetStringValueUsingCommandExecuteScalar(strSQL)
        If strCavityTableName <> String.Empty Then
            strSQL = "Select IsFootPrint " & _
                    "From " & strCavityTableName & " Where CavityName ='" & Replace(CavityName, "'", "''") & "'"
            bIsFootPrint = GetBooleanValueUsingCommandExecuteScalar(strSQL)
        End If
        Return bIsFootPrint
    End Function

    ''***********************************************************************
    ' FUNCTION:     IsFooptPrint
    ' PURPOSE:      To check if cavity is footprint cavity
    ' INPUT:        CavityName as string
    ' OUTPUT:       True/ false
    '
    ' REVISIONS:
    ' <Date>       <Reason>
    ' 06.16.2009   Created
    '***********************************************************************
    Public Function IsFootPrint(ByVal CavityName As String) As Boolean
        ' With an empty library name, FindTableName scans every library and stops at the first one
        ' holding the name, so the flag comes from that library.
        Dim bIsFootPrint As Boolean = False
        Dim strCavityTableName As String = "", sFootprintTableName As String = "", sLibName As String = ""
        If FindTableName( _
            CavityName, _
            strCavityTableName, _
            sFootprintTableName, _
            sLibName) <> -1 Then
            Dim strSQL As String = "Select IsFootPrint " & _
                    "From " & strCavityTableName & " Where CavityName ='" & Replace(CavityName, "'", "''") & "'"
            bIsFootPrint = GetBooleanValueUsingCommandExecuteScalar(strSQL)
        End If
        Return bIsFootPrint
    End Function

    ''***********************************************************************
    ' FUNCTION:        GetStep0Dia
    ' PURPOSE:         To get the dia of step0 at which the biggest dia start
    ' INPUT:              CavityName as string
    ' OUTPUT:        Circle0dia
    '
    ' REVISIONS:
    ' <Date>       <Reason>
    ' 06.16.2009   Created
    '***********************************************************************
    Public Function GetStep0Dia(ByVal CavityName As String) As String
        ' The Double from EvaluateToDouble is returned as text, and an unknown cavity gives "0".
        Dim strStep0DiaNumber As String = "", sCavityTableName As String = "", sLibName As String = "", sFootprintTableName As String = ""
        If FindTableName( _
            CavityName, _
            sCavityTableName, _
            sFootprintTableName, _
            sLibName) <> -1 Then
            Dim strSQL As String = "Select Circle0Dia " & _
                             "From " & sCavityTableName & " Where CavityName ='" & Replace(CavityName, "'", "''") & "'"
            strStep0DiaNumber = EvaluateToDouble(GetStringValueUsingCommandExecuteScalar(strSQL))
        Else
            strStep0DiaNumber = 0
        End If
        Return strStep0DiaNumber
    End Function

    ''************************************************
    ' <Function>   FindTableName
    ' <Purpose>    To locate the cavity from library
    '              If library name sent then look only into
    '              that library, other wise search the whole
    '              library
    ' <Date>        <Reason>
    ' 05/25/2011    modified
    ' 11/22/2011    Modified
    ' 02/01/2012    Modified
    ' 08/13/2012    Modified
    '*********************************************************
    Private Function FindTableName(ByVal strCavityName As String,
                                   ByRef CavityTableName As String,
                                   ByRef FootPrintTableName As String,
                                   ByRef TempLibName As String,
                                   Optional ByRef LibraryCode As String = Nothing) As Integer
        ' An empty TempLibName searches every library in LibraryNameIndex order. A non-empty one
        ' restricts the search to that library.
        Dim strSQL As String = ""
        If TempLibName <> "" Then
            strSQL = "Select CavityDataTableName,FootprintDataTableName,LibraryName,LibraryCode from LibraryNameIndex where LibraryName='" & Replace(TempLibName, "'", "''") & " '"
        Else
            strSQL = "Select CavityDataTableName,FootprintDataTableName,LibraryName,LibraryCode  from LibraryNameIndex"
        End If

        Dim dataReader As OleDbDataReader
        dataReader = GetDataReaderReader(strSQL)
        Dim i As Integer = -1

        Try
            While dataReader.Read

                ' The ByRef outputs are overwritten for each library tried and cleared again on a
                ' miss, so after a -1 they are all empty. The exception is when LibraryNameIndex
                ' returns no rows; then they keep what the caller passed.
                TempLibName = dataReader("LibraryName")
                CavityTableName = dataReader("CavityDataTableName")
                FootPrintTableName = dataReader("FootprintDataTableName")
                ' LibraryCode is filled only when the caller passes a string, even an empty one.
                ' The default Nothing skips it.
                If LibraryCode IsNot Nothing Then LibraryCode = dataReader("LibraryCode")


                strSQL = "Select CavityIndex from " & CavityTableName & " where CavityName = '" & Replace(strCavityName, "'", "''") & "'"
                Dim dataReader2 As OleDbDataReader = GetDataReaderReader(strSQL)

                ' The first library holding the name wins; its CavityIndex is returned and the
                ' loop stops.
                If dataReader2.Read Then
                    i = dataReader2("CavityIndex")
                    dataReader2.Close()
                    dataReader2 = Nothing
                    Exit While
                Else
                    CavityTableName = String.Empty
                    FootPrintTableName = String.Empty
                    TempLibName = String.Empty
                    If LibraryCode IsNot Nothing Then LibraryCode = String.Empty

                End If
                dataReader2.Close()
                dataReader2 = Nothing

            End While
        Catch ex As Exception
            MsgBox("Error while reading data from Cavity Library" & vbNewLine & ex.Message)
        Finally
            dataReader.Close()
            dataReader = Nothing
        End Try
        ' The CavityIndex found, or -1 when no library holds the name or reading failed after the
        ' message box.
        Return i
    End Function

    Private Function getCavityIndex(ByVal cavityTableName As String, ByVal CavityName As String) As Integer
        Dim strSQL As String = ""
        ' -1 when the name is absent. Only the first matching row is read.
        Dim strCavityIndex As Integer = -1
        'To get Cavity index we can use the SQL query Select CavityIndex from (CavityTable) where Cavityname = 'CavityName'. I have modified cavity data table and added a Cavity Index column and created CavityIndex table to reduce the redundency.
        strSQL = "select * from " & cavityTableName & " where CavityName = '" & Replace(CavityName, "'", "''") & "'"
        Dim dataReader As OleDbDataReader = GetDataReaderReader(strSQL)
        If dataReader.Read Then
            strCavityIndex = dataReader("CavityIndex")
        End If
        dataReader.Close()

        Return strCavityIndex
    End Function

    ''************************************************
    ' Function :    GetFootPrintEnvelope
    ' Purpose :     It return the footprint envelope for a cavity
    ' Historical
    ' Date          <Reason>
    ' Aug-17-2007   Created
    ' Aug-29-2007   Modified to reduces the side effects
    '*********************************************************        
    Public Function GetFootPrintEnvelope(ByVal CavityName As String) As String

        Dim strCavityTableName As String = "", sFootprintTableName As String = "", sLibName As String = ""
        Dim strSQL As String = ""
        Dim i As Integer = -1
        Dim strenvelopDimensions As String = ""
        ' Only the footprint row whose port application name is BH1 is read.
        Dim strPortApplicationName As String = "BH1"
        'rows that are being returned the footprint envelope 
        i = FindTableName( _
              CavityName, _
              strCavityTableName, _
              sFootprintTableName, _
              sLibName)
        If i <> -1 Then
            strSQL = ("Select * from " & sFootprintTableName & " where PortApplicationName='" & strPortApplicationName & "' " & _
                " AND CavityIndex=" & i)
            Dim dataReader As OleDbDataReader = GetDataReaderReader(strSQL)

            ' If several rows match, the last one read wins. An unknown cavity or no matching row
            ' gives "".
            While dataReader.Read

                strenvelopDimensions = dataReader("EnvelopDimensions")
            End While

            dataReader.Close()
        End If

        Return strenvelopDimensions
    End Function

    ''************************************************
    ' FUNCTION:        GetDataReaderReader 
    ' PURPOSE:       It return the data reader on the basis of sql command queris.
    ' INPUT :          byVal SQLcommand  string
    ' OUTPUT :       SQLData reader 
    '
    ' Data update with every new cavity submission  for a Codename
    '*********************************************************

    Private Function GetDataReaderReader(ByVal sqlCommandText As String) As OleDbDataReader
        ' The caller owns the returned reader and must close it. Any failure is passed on to the
        ' caller.
        Try
            Dim odbCommandobj As New OleDbCommand(sqlCommandText, oDatabaseconn)
            GetDataReaderReader = odbCommandobj.ExecuteReader
        Catch ex As Exception
            Throw
        Finally

        End Try
    End Function


    ''************************************************
    ' function :    GetCavityType
    ' purpose :      To return the cavity type
    ' input   :     cavityname AS STRING
    ' output :       cavity type as string
    '
    ' date          reason
    ' 12/27/2011    created
    '********************************************************* 
    Public Function GetCavityType(ByVal LibraryName As String, ByVal CavityName As String) As String
        Dim strCavityType As String = ""
        'cavity name identifies the library name 
        Dim strSQL As String = "Select CavityDataTableName from LibraryNameIndex where LibraryName = '" & Replace(LibraryName, "'", "''") & "'"
        Dim strCavityTableName As String = GetStringValueUsingCommandExecuteScalar(strSQL)
        If strCavityTableName <> String.Empty Then
            strSQL = "Select CavityType " &
                    "From " & strCavityTableName & " Where CavityName ='" & Replace(CavityName, "'", "''") & "'"
            'rows that are being returned the footprint envelope 
            strCavityType = GetStringValueUsingCommandExecuteScalar(strSQL)

        Else
            ' Assigning False to a String gives the text "False", so an unknown library returns
            ' "False" rather than "".
            strCavityType = False
        End If
        Return strCavityType


    End Function

    ''************************************************
    ' Function :    GetLibraryCodeCavityIndexAndFootPrintIndex (Overloaded ----------It REALLY NO NEED after decision of sending junction name as footprint name)
    ' Purpose :     It return  the cavity index/footprint index based on the version of manifold of cavity attached to the given port.
    '*********************************************************        
    Public Function GetLibraryCodeCavityIndexAndFootPrintIndex(ByVal CavityName As String,
                                                               ByVal PortApplicationName As String) As String

        'First find out the footprint envelope name for the footprint according to version
        'Second find out the footprint name for the footprint envelope ID

        'Find out Cavity Table name and Footprint Table Name and index for the cavity
        Dim sCavityTableName As String = ""
        Dim sFootprintTableName As String = ""
        Dim strLibName As String = ""
        ' Starts as "" rather than Nothing so that FindTableName fills in the library code.
        Dim strLibNameCode As String = ""

        Dim strSQL As String = ""
        Dim intCavityIndex As Integer = -1
        ' The result has the form "code;cavityIndex;footprintIndex;" with a trailing semicolon.
        ' Example: library code M2, cavity index 14 and footprint index 3 give "M2;14;3;". It
        ' stays empty when either input is empty or nothing matches.
        Dim CavityLib_Index_Subindex As String = String.Empty
        'rows that are being returned the footprint envelope 
        If PortApplicationName <> "" And CavityName <> "" Then
            intCavityIndex = FindTableName( _
                  CavityName, _
                  sCavityTableName, _
                  sFootprintTableName, _
                  strLibName, _
                  strLibNameCode)
            If intCavityIndex <> -1 Then

                'Unique port name
                If GetPortApplicationName(CavityName, sCavityTableName).ToUpper = PortApplicationName.ToUpper() Then
                    CavityLib_Index_Subindex = strLibNameCode & ";" & intCavityIndex & ";" & -1 & ";"
                Else
                    ' strLibName now holds the library that FindTableName found the cavity in.
                    If IsFootPrint(strLibName, CavityName) Then
                        strSQL = ("Select FootprintIndex from " & sFootprintTableName & " where PortApplicationName='" & Replace(PortApplicationName, "'", "''") & "' " & _
                                   " AND CavityIndex=" & intCavityIndex)
                        Dim dataReader As OleDbDataReader = GetDataReaderReader(strSQL)

                        ' With several matching footprint rows, the last one read wins.
                        While dataReader.Read
                            CavityLib_Index_Subindex = strLibNameCode & ";" & intCavityIndex & ";" & dataReader("FootprintIndex") & ";"
                        End While

                        dataReader.Close()
                    End If
                End If
            End If
        End If

        Return CavityLib_Index_Subindex
    End Function

    ''----------------------------------------------

    ''************************************************
    ' function :    GetLibraryCodeCavityIndexAndFootPrintIndex (Overloaded ----------It REALLY NO NEED after decision of sending junction name as footprint name)
    ' purpose :     it return  the cavity index/footprint index based on the version of manifold of cavity attached to the given port.
    '*********************************************************        
    Public Function GetLibraryCodeCavityIndexAndFootPrintIndex(ByVal CavityLibraryName As String,
                                                               ByVal CavityName As String,
                                                              ByVal PortApplicationName As String) As String
        'First find out the footprint envelope name for the footprint according to version
        'Second find out the footprint name for the footprint envelope ID

        'Find out Cavity Table name and Footprint Table Name and index for the cavity
        Dim sCavityTableName As String = ""
        Dim sFootprintTableName As String = ""
        ' Starts as "" so that FindTableName fills in the library code.
        Dim strLibNameCode As String = ""
        Dim strSQL As String = ""
        Dim intCavityIndex As Integer = -1
        Dim CavityLib_Index_Subindex As String = String.Empty
        'rows that are being returned the footprint envelope 
        If PortApplicationName <> "" And CavityName <> "" Then
            ' CavityLibraryName arrives ByVal, so FindTableName rewrites only this local copy. An
            ' empty name searches every library.
            intCavityIndex = FindTableName(CavityName, sCavityTableName, sFootprintTableName, CavityLibraryName, strLibNameCode)
            If intCavityIndex <> -1 Then
                'Unique port name
                If GetPortApplicationName(CavityName, sCavityTableName).ToUpper = PortApplicationName.ToUpper() Then
                    CavityLib_Index_Subindex = strLibNameCode & ";" & intCavityIndex & ";" & -1 & ";"
                Else
                    ' Uses the library name as FindTableName left it.
                    If IsFootPrint(CavityLibraryName, CavityName) Then
                        strSQL = ("Select FootprintIndex from " & sFootprintTableName & " where PortApplicationName='" & Replace(PortApplicationName, "'", "''") & "' " & _
                                   " AND CavityIndex=" & intCavityIndex)
                        Dim dataReader As OleDbDataReader = GetDataReaderReader(strSQL)

                        While dataReader.Read
                            ' With several matching footprint rows, the last one read wins.
                            CavityLib_Index_Subindex = strLibNameCode & ";" & intCavityIndex & ";" & dataReader("FootprintIndex") & ";"
                        End While
                        dataReader.Close()
                    End If
                End If
            End If
        End If

        Return CavityLib_Index_Subindex
    End Function

    ''************************************************
    ' function :    GetPortApplicationName (Overloaded)
    ' purpose :     To return the port application name for designated cavity
    ' input   :     cavityname and cavity table name as string
    ' output :       port application name as string
    '
    ' date          reason
    ' 12/27/2011    created
    '********************************************************* 
    Private Function GetPortApplicationName(ByVal CavityName As String, ByVal CavityTableName As String) As String
        ' The last matching row wins, and "" is returned when the cavity is not in the table.
        Dim strPortApplicationName As String = String.Empty
        'cavityIndex name identifies the library name 
        Dim strSQL As String = "Select PortApplicationName from " & CavityTableName & " where CavityName = '" & Replace(CavityName, "'", "''") & "'"
        Dim dataReader As OleDbDataReader = GetDataReaderReader(strSQL)
        While dataReader.Read
            strPortApplicationName = dataReader("PortApplicationName")
        End While
        dataReader.Close()
        Return strPortApplicationName

    End Function


#Region "Version increment functions"


    'Steps:
    ' check for the oring grooves & underlatches attached with this cavity. 
    Public Function IsDatabaseUpgraded() As Boolean
        ' The presence of the OringGrooves table is the upgrade marker. Any failure, including a
        ' closed connection, reads as not upgraded.
        Dim sSql As String = "Select count(*) from OringGrooves"
        Dim odbCommandobj As New OleDbCommand(sSql, oDatabaseconn)
        Try
            odbCommandobj.ExecuteScalar()
            Return True
        Catch ex As Exception
            Return False
        Finally
        End Try
    End Function

#End Region


    ''************************************************
    ' Function :    DeleteORingOrUnderCutsAttachedToThisCavity
    ' Purpose :     To Delete  Oring groove or underlatches   
    '               attached to this cavity
    '   Inpnut: LibraryCode,  CavityIndex
    '   ' Output: N/A ( just delete if found any under cuts or Oring grooves)
    '
    ' Historical
    ' Date          <Reason>
    ' 05/30/2013    Created
    '*********************************************************
    Private Sub DeleteORingOrUnderCutsAttachedToThisCavity(ByVal LibraryCode As String, ByVal CavityIndex As String)
        ' Does nothing on a database without OringGrooves. Any exception is swallowed, so the
        ' caller never learns that a delete failed.
        Dim oCavityAddOn As CavityAddOns = Nothing
        Try
            If IsDatabaseUpgraded() Then
                oCavityAddOn = New CavityAddOns(dbPath, dbUnit)
                'First  delete oring grooves of this selected  cavity attached to this library
                oCavityAddOn.DeleteSingleCavityAllOringGrooves(LibraryCode, CavityIndex)

                'Then need to delete underlatches,  they will be deleted if no cavity linked to that under latch in this libcode

                Dim oUnderLatchIndices() As String = Nothing
                ' Undercut indices are collected only after this cavity's grooves are deleted.
                oCavityAddOn.GetAllUnderCutIndicesForACavity(oUnderLatchIndices, LibraryCode, CavityIndex)

                If Not oUnderLatchIndices Is Nothing AndAlso oUnderLatchIndices.Length > 0 Then
                    ' The Int16 counter limits this loop to 32,767 indices; a longer array would
                    ' overflow it.
                    For nCnt As Int16 = 0 To oUnderLatchIndices.Length - 1
                        oCavityAddOn.DeleteUnderCut(oUnderLatchIndices(nCnt))
                    Next
                End If
            End If
        Catch ex As Exception

        Finally
            ' The add-on connection is closed on every path, including after an error.
            If oCavityAddOn IsNot Nothing Then
                oCavityAddOn.CloseConn()
                oCavityAddOn = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' This procedure deletes the oring grooves and under cuts attached to the cavities of this library
    ''' </summary>
    ''' <param name="LibraryCode"></param>
    Private Sub DeleteORingOrUnderCutsAttachedToThisLibrary(ByVal LibName As String, ByVal CavityName As String, ByVal LibraryCode As String)
        ' Uses the same order as the single-cavity version, but over every cavity under the
        ' library code. LibName and CavityName play no part. Failures are rethrown as
        ' FileNotFoundException carrying only the original message.
        Dim oCavityAddOn As CavityAddOns = Nothing
        Try
            If IsDatabaseUpgraded() Then

                oCavityAddOn = New CavityAddOns(dbPath, dbUnit)
                'First  delete oring grooves of every cavity  attached to this library
                oCavityAddOn.DeleteLibraryAllCavityOringGrooves(LibraryCode)

                'Then need to delete underlatches,  they will be deleted if no cavity linked to that under latch in this libcode
                Dim oUnderLatchIndices() As String = Nothing
                oCavityAddOn.GetAllUnderCutIndicesForALibrary(oUnderLatchIndices, LibraryCode)

                If Not oUnderLatchIndices Is Nothing AndAlso oUnderLatchIndices.Length > 0 Then
                    ' The Int16 counter limits this loop to 32,767 indices.
                    For nCnt As Int16 = 0 To oUnderLatchIndices.Length - 1
                        oCavityAddOn.DeleteUnderCut(oUnderLatchIndices(nCnt))
                    Next
                End If
            End If
        Catch ex As Exception
            Throw New FileNotFoundException(ex.Message)
        Finally
            ' The add-on connection is closed on every path, including when the exception is
            ' rethrown.
            If oCavityAddOn IsNot Nothing Then
                oCavityAddOn.CloseConn()
                oCavityAddOn = Nothing
            End If
        End Try
    End Sub

    ''************************************************
    ' function :    AddNewColumnIfNotExist
    ' purpose :     To check if the column is  present in the database then returns true 
    '               else create new column and add data to the footprint.
    ' input   :    columnname (envelop type) , libname , cavityname 
    ' output :     bool
    ' date          reason
    ' 01/13/2011    created
    '********************************************************* 
    Public Function AddNewColumnIfNotExist(ByVal ColumnName As String, ByVal LibName As String, ByVal CavityName As String) As Boolean
        'cavity name identifies the library name 
        Dim strSQL As String = "Select FootprintDataTableName from LibraryNameIndex where LibraryName = '" & Replace(LibName, "'", "''") & "'"
        ' Holds the footprint data table name, so both the column probe and ALTER TABLE target the
        ' footprint table.
        Dim strCavityTableName As String = GetStringValueUsingCommandExecuteScalar(strSQL)
        ' An unknown library returns False without touching any table.
        If strCavityTableName <> String.Empty Then
            strSQL = "Select " & ColumnName & " From " & strCavityTableName & " Where CavityName ='" & Replace(CavityName, "'", "''") & "'"
            'rows that are being returned the footprint envelope 
            Dim retVal As Object = GetValueUsingCommandExecuteScalar(strSQL)
            ' Only a Nothing probe result leads to ALTER TABLE. Any other value, DBNull included,
            ' counts as the column existing.
            If retVal IsNot Nothing Then
                'means column exist
                Return True
            Else
                'Add new column
                If UseSqlConnection = False Then
                    ' On the OLE DB path the column is nullable, with Custom written unquoted as
                    ' the default.
                    strSQL = "ALTER TABLE " & strCavityTableName & " ADD " & ColumnName & " VARCHAR(200) NUll Default Custom"
                Else
                    ' On the SQL Server path EnvelopeType stays nullable, while any other column
                    ' is NOT NULL with default 'Custom', so existing rows receive that value.
                    If ColumnName.ToUpperInvariant = "EnvelopeType".ToUpperInvariant Then
                        strSQL = "ALTER TABLE " & strCavityTableName & " ADD " & ColumnName & " VARCHAR(200) NUll Default 'Custom'"
                    Else
                        strSQL = "ALTER TABLE " & strCavityTableName & " ADD " & ColumnName & " VARCHAR(200) NOT NUll Default 'Custom'"
                    End If


                End If
                Try
                    Dim odbCommandobj3 As New OleDbCommand(strSQL, oDatabaseconn)
                    odbCommandobj3.ExecuteNonQuery()
                    Return True
                Catch ex As OleDbException
                    Return False
                Finally
                End Try
            End If
        Else
            Return False
        End If
    End Function

#End Region

End Class

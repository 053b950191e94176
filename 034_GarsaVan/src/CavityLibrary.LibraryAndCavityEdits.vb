Imports vms = PrideLia
Imports System.Data.OleDb
Imports QuateRa
Partial Public Class CavityLibrary
    Inherits System.IO.IOException
#Region "Common Methods"
    ''' <summary>
    ''' Copies one cavity-table or footprint-table row onto an existing cavity. Almost every column
    ''' is null-checked, and a DBNull leaves the cavity's current value in place, so a reused cavity
    ''' object keeps stale values for null columns. CavityType and CavityName are read unguarded, so
    ''' a null in either makes CStr throw. IsFootprintCav selects the footprint layout: it skips the
    ''' sun-cavity, step, LS, second-thread, port and plug columns and reads the X/Y dimensions and
    ''' envelope instead.
    ''' </summary>
    Private Sub copyDataV2(ByVal oRow As DataRow, ByRef oCavity As vms.Cavity, Optional ByVal IsFootprintCav As Boolean = False, Optional ByVal IsCallFromMLM As Boolean = False)

        oCavity.CavityType = CStr(oRow("CavityType"))
        oCavity.CavityName = CStr(oRow("CavityName"))

        ' Thirteen circles, 0 through 12 inclusive. Every column Circle0Angle to Circle12Dia must
        ' exist in the row's table, or the indexer throws before the null test is reached.
        For i1 As Integer = 0 To 12
            If oRow.IsNull("Circle" & i1 & "Angle") Then
            Else
                oCavity.SetCircleAngle(CShort(i1), Me.GetCultureDependentDoubleStringValue(oRow.Item("Circle" & i1 & "Angle")))
            End If

            If oRow.IsNull("Circle" & i1 & "Depth") Then
            Else
                oCavity.SetCircleDepth(CShort(i1), Me.GetCultureDependentDoubleStringValue(oRow.Item("Circle" & i1 & "Depth")))
            End If

            If oRow.IsNull("Circle" & i1 & "Dia") Then
            Else
                oCavity.SetCircleDia(CShort(i1), Me.GetCultureDependentDoubleStringValue(oRow.Item("Circle" & i1 & "Dia")))
            End If
        Next

        If (Not IsFootprintCav) Then

            If IsDBNull(oRow("IsSunCavity")) Then
            Else
                oCavity.IsSunCavity = CBool(oRow("IsSunCavity"))
            End If

            If IsDBNull(oRow("Step0Dia")) Then
            Else
                oCavity.Step0Dia = Me.GetCultureDependentDoubleStringValue(oRow("Step0Dia"))
            End If

            If IsDBNull(oRow("Step0Depth")) Then
            Else
                oCavity.Step0Depth = Me.GetCultureDependentDoubleStringValue(oRow("Step0Depth"))
            End If

            If IsDBNull(oRow("Step0Angle")) Then
            Else
                oCavity.Step0Angle = Me.GetCultureDependentDoubleStringValue(oRow("Step0Angle"))
            End If

            ' Both MinLSDepth and LSDepth are set from the single LSMinDepth column, so a freshly
            ' loaded cavity starts with its LS depth equal to the minimum.
            If IsDBNull(oRow("LSMinDepth")) Then
            Else
                oCavity.MinLSDepth = Me.GetCultureDependentDoubleStringValue(oRow("LSMinDepth"))
                oCavity.LSDepth = Me.GetCultureDependentDoubleStringValue(oRow("LSMinDepth"))
            End If

            If IsDBNull(oRow("LSCircleNumber")) Then
            Else
                oCavity.LSCircleNumber = CStr(oRow("LSCircleNumber"))
            End If
        End If

        If IsDBNull(oRow("ThreadSize")) Then
        Else
            oCavity.ThreadSize1 = Me.GetCultureDependentDoubleStringValue(oRow("ThreadSize"))
        End If

        If IsDBNull(oRow("ThreadPitch")) Then
        Else
            oCavity.ThreadPitch1 = CStr(oRow("ThreadPitch"))
        End If

        If IsDBNull(oRow("ThreadCircle")) Then
        Else
            oCavity.ThreadCircle1 = CStr(oRow("ThreadCircle"))
        End If

        If IsDBNull(oRow("ThreadClass")) Then
        Else
            oCavity.ThreadClass1 = CStr(oRow("ThreadClass"))
        End If

        If (Not IsFootprintCav) Then

            ' The column names are one behind the properties: ThreadSize, ThreadPitch,
            ' ThreadCircle and ThreadClass fill the first thread, and ThreadSize1, ThreadPitch1,
            ' ThreadCircle1 and ThreadClass1 fill ThreadSize2, ThreadPitch2, ThreadCircle2 and
            ' ThreadClass2.
            If IsDBNull(oRow("ThreadSize1")) Then
            Else
                oCavity.ThreadSize2 = Me.GetCultureDependentDoubleStringValue(oRow("ThreadSize1"))
            End If

            If IsDBNull(oRow("ThreadPitch1")) Then
            Else
                oCavity.ThreadPitch2 = CStr(oRow("ThreadPitch1"))
            End If

            If IsDBNull(oRow("ThreadCircle1")) Then
            Else
                oCavity.ThreadCircle2 = CStr(oRow("ThreadCircle1"))
            End If

            If IsDBNull(oRow("ThreadClass1")) Then
            Else
                oCavity.ThreadClass2 = CStr(oRow("ThreadClass1"))
            End If

            If IsDBNull(oRow("NumberofPorts")) Then
            Else
            End If

            ' Ports are numbered 1 to 6, not from 0 like the circles, so Port1ConnectingCavity
            ' through Port6Diameter must all exist.
            For i3 As Integer = 1 To 6

                If IsDBNull(oRow("Port" & i3 & "ConnectingCavity")) Then
                Else
                    oCavity.SetPortConnectingCavity(CShort(i3), CStr(oRow("Port" & i3 & "ConnectingCavity")))
                End If

                If IsDBNull(oRow("Port" & i3 & "Depth")) Then
                Else
                    oCavity.SetPortDepth(CShort(i3), Me.GetCultureDependentDoubleStringValue(oRow("Port" & i3 & "Depth")))
                End If

                If IsDBNull(oRow("Port" & i3 & "Diameter")) Then
                Else
                    oCavity.SetPortDia(CShort(i3), Me.GetCultureDependentDoubleStringValue(oRow("Port" & i3 & "Diameter")))
                End If
            Next

        End If

        If (Not IsFootprintCav) Then

            If IsDBNull(oRow("PlugHeadHeight")) Then
            Else
                oCavity.PlugHeadHeight = Me.GetCultureDependentDoubleStringValue(oRow("PlugHeadHeight"))
            End If

            If IsDBNull(oRow("InsertionDepth")) Then
            Else
                oCavity.InsertionDepth = Me.GetCultureDependentDoubleStringValue(oRow("InsertionDepth"))
            End If

            If IsDBNull(oRow("MaxPressure")) Then
            Else
                oCavity.MaxPressure = CStr(oRow("MaxPressure"))
            End If

        End If

        ' Machining steps run from 1 to 7 and are read for both cavity and footprint rows.
        For iMachineIndex As Integer = 1 To 7
            If IsDBNull(oRow("MachineDepth" & iMachineIndex)) Then
            Else
                oCavity.SetMachineDepth(CShort(iMachineIndex), Me.GetCultureDependentDoubleStringValue(oRow("MachineDepth" & iMachineIndex)))
            End If

            If IsDBNull(oRow("MachineDia" & iMachineIndex)) Then
            Else
                oCavity.SetMachineDia(CShort(iMachineIndex), Me.GetCultureDependentDoubleStringValue(oRow("MachineDia" & iMachineIndex)))
            End If

            If IsDBNull(oRow("MachineOperation" & iMachineIndex)) Then
            Else
                oCavity.SetMachineOperation(CShort(iMachineIndex), CStr(oRow("MachineOperation" & iMachineIndex)))
            End If

            If IsDBNull(oRow("MachineTool" & iMachineIndex)) Then
            Else
                oCavity.SetMachineTool(CShort(iMachineIndex), CStr(oRow("MachineTool" & iMachineIndex)))
            End If

        Next


        If (Not IsFootprintCav) Then

            If IsDBNull(oRow("PlugPort")) Then
            Else
                oCavity.PlugPort = CStr(oRow("PlugPort"))
                ' The construction-port flag is true only when the trimmed text is exactly "1".
                ' For example, " 1 " gives true, while "01" or "2" gives false.
                If oRow.Item("PlugPort").ToString.Trim = "1" Then
                    oCavity.IsConstructionPort = True
                Else
                    oCavity.IsConstructionPort = False
                End If
            End If

            If IsDBNull(oRow("FootPrintOEMName")) Then
            Else
                oCavity.FootPrintOEMName = CStr(oRow("FootPrintOEMName"))
            End If

            ' Unlike the other guarded columns, a null here actively resets the flag to False
            ' instead of leaving the previous value.
            If IsDBNull(oRow("IsFootPrint")) Then
                oCavity.IsFootPrint = False
            Else
                oCavity.IsFootPrint = CBool(oRow("IsFootPrint"))
            End If

        Else

            ' Footprint rows always set IsFootPrint to True, whatever the row holds, because the
            ' footprint table is chosen by the caller rather than flagged per row.
            oCavity.IsFootPrint = True

            If IsDBNull(oRow("FootPrintOEMName")) Then
            Else
                oCavity.FootPrintOEMName = CStr(oRow("FootPrintOEMName"))
            End If

            If IsDBNull(oRow("CavityXDim")) Then
            Else
                oCavity.CavityXDim = Me.GetCultureDependentDoubleStringValue(oRow("CavityXDim"))
            End If

            If IsDBNull(oRow("CavityYDim")) Then
            Else
                oCavity.CavityYDim = Me.GetCultureDependentDoubleStringValue(oRow("CavityYDim"))
            End If

            If IsDBNull(oRow("EnvelopDimensions")) Then
            Else
                oCavity.EnvelopDimensions = Me.ConvertCultureDependentEnvelopDimensionsValues(CStr(oRow("EnvelopDimensions")))
            End If

        End If

        If IsDBNull(oRow("PortApplicationName")) Then
        Else
            oCavity.PortApplicationName = CStr(oRow("PortApplicationName"))
        End If

        If IsDBNull(oRow("MaxCircle12Dia")) Then
        Else
            oCavity.MaxCircle12Dia = Me.GetCultureDependentDoubleStringValue(oRow("MaxCircle12Dia"))
        End If
        ' A null leaves the flag as it is, like its neighbours. Any value that does not compare
        ' equal to False sets the flag to True.
        If Not IsDBNull(oRow.Item("IsDimensionedFromThisCav")) Then
            If (oRow.Item("IsDimensionedFromThisCav") = False) Then
                oCavity.IsDimensionedFromThisCav = False
            Else
                oCavity.IsDimensionedFromThisCav = True
            End If
        End If

        '#2880 flanged footprint index 
        If IsFootprintCav Then
            If Not (IsDBNull(oRow.Item("FootprintIndex"))) Then
                oCavity.Free10 = oRow.Item("FootprintIndex").ToString
            End If
        End If

        ' Comments is always overwritten. DBNull.ToString yields an empty string, so a null column
        ' clears any comment already on the cavity.
        oCavity.Comments = oRow.Item("Comments").ToString

        ' When IsCallFromMLM is false, Free9 is never touched here and keeps whatever the cavity
        ' already held.
        If IsCallFromMLM Then
            ' if envelope is custom it is stored as null.
            If IsDBNull(oRow.Item("EnvelopeType")) = True Then
                oCavity.Free9 = "Custom"
            Else
                oCavity.Free9 = oRow.Item("EnvelopeType").ToString
            End If
        End If

    End Sub
    ''' <summary>
    ''' Lighter counterpart of copyDataV2 that sets only type and name. IsFootprintCav is accepted
    ''' but does not change anything.
    ''' </summary>
    Private Sub copyNameAndType(ByVal oRow As DataRow, ByRef oCavity As vms.Cavity, Optional ByVal IsFootprintCav As Boolean = False)
        oCavity.CavityType = CStr(oRow("CavityType"))
        oCavity.CavityName = CStr(oRow("CavityName"))
    End Sub
#End Region
    ' plug type , water plug, sun cavity, mp register, o-ring, footprint registry, 
    Public Sub AddLibrary(ByVal LibraryName As String)
        ' Adding a name that already exists is a silent no-op, with no exception or return value.
        ' The existence check trims the name, but the insert below stores it untrimmed.
        If IsLibraryExists(LibraryName) = True Then
        Else

            Dim oRow As System.Data.DataRow
            Dim oDataAdapter As System.Data.OleDb.OleDbDataAdapter
            Dim oCB As OleDbCommandBuilder

            Dim oDataSet As System.Data.DataSet
            Dim SelectQuery As String

            Dim cavTableName, FPTableName As String

            SelectQuery = "SELECT * FROM LibraryNameIndex"
            oDataAdapter = New System.Data.OleDb.OleDbDataAdapter(SelectQuery, oDatabaseconn)
            oDataSet = New System.Data.DataSet
            oCB = New OleDbCommandBuilder(oDataAdapter)

            oDataAdapter.Fill(oDataSet, "LibraryNameIndex")
            oRow = oDataSet.Tables("LibraryNameIndex").NewRow

            ' Positional write: it relies on LibraryNameIndex having the library name at ordinal
            ' 1, and the two table-name columns at ordinals 2 and 3.
            oRow.Item(1) = LibraryName
            oDataSet.Tables("LibraryNameIndex").Rows.Add(oRow)

            oDataAdapter.Update(oDataSet, "LibraryNameIndex")

            oDataAdapter = Nothing
            oDataSet = Nothing
            oCB = Nothing

            '---
            SelectQuery = "SELECT * FROM LibraryNameIndex WHERE LibraryName=?"
            ' Second pass over the new index row. LibraryCode was never set above, so this reads
            ' whatever value the database stored for it, and Rows(0) takes the first match if
            ' names repeat.
            oDataAdapter = New OleDb.OleDbDataAdapter(SelectQuery, oDatabaseconn)
            oDataAdapter.SelectCommand.Parameters.AddWithValue("@LibraryName", If(LibraryName, ""))
            oDataSet = New DataSet

            Dim LibCode As String

            oDataAdapter.Fill(oDataSet, "LibraryNameIndex")
            ' The builder must exist before Update so the adapter can generate an UPDATE command.
            ' That generation needs a primary key in the selected columns.
            oCB = New OleDbCommandBuilder(oDataAdapter)
            LibCode = CStr(oDataSet.Tables("LibraryNameIndex").Rows(0)("LibraryCode"))
            ' The table names come from the library code. For example, code "7 " trims to "7",
            ' giving CavityTable7 and FootprintTable7.
            cavTableName = "CavityTable" & LibCode.Trim
            FPTableName = "FootprintTable" & LibCode.Trim
            oDataSet.Tables("LibraryNameIndex").Rows(0).Item(2) = cavTableName
            oDataSet.Tables("LibraryNameIndex").Rows(0).Item(3) = FPTableName

            oDataAdapter.Update(oDataSet, "LibraryNameIndex")

            oDataAdapter = Nothing
            oDataSet = Nothing
            oCB = Nothing

            ' The tables are created only after the index row names them. If creation fails, the
            ' index row already points at tables that do not exist.
            CreateTable(cavTableName, "SampleCavityTable", False)
            CreateTable(FPTableName, "SampleFootprintTable", True)

        End If
    End Sub
    ''' <summary>
    ''' Renames only the index row. The cavity and footprint tables are named from LibraryCode, not
    ''' from the name, so they need no renaming.
    ''' </summary>
    Public Sub UpdateLibrary(ByVal TargetLib As String, ByVal NewName As String)

        Dim oDS As New DataSet
        Dim oDtAdapter As OleDbDataAdapter
        oDtAdapter = New OleDbDataAdapter("Select * from LibraryNameIndex", Me.oDatabaseconn)
        oDtAdapter.Fill(oDS, "LibraryNameIndex")
        '=======================================================
        Dim intReturn As Integer
        oDtAdapter.UpdateCommand = New OleDbCommand("Update LibraryNameIndex Set LibraryName=? Where LibraryName=?", Me.oDatabaseconn)
        oDtAdapter.UpdateCommand.Parameters.AddWithValue("@NewName", Trim(NewName))
        oDtAdapter.UpdateCommand.Parameters.AddWithValue("@TargetLib", If(TargetLib, ""))
        ' Runs the rename directly and returns the rows affected. An unknown TargetLib simply
        ' affects 0 rows and raises no error. NewName is trimmed here, while TargetLib must match
        ' exactly.
        intReturn = oDtAdapter.UpdateCommand.ExecuteNonQuery()
        intReturn = oDtAdapter.Update(oDS, "LibraryNameIndex")
        oDtAdapter.Dispose()
        oDS.Dispose()
        oDtAdapter = Nothing
        oDS = Nothing

    End Sub

    ''' <summary>
    ''' The order matters: table names and code are read first, add-on data is removed next, then
    ''' the index row is deleted and both tables are dropped last. Rows(0) throws when no library
    ''' has this exact name, before anything is deleted.
    ''' </summary>
    Public Sub DeleteLibrary(ByVal LibraryName As String)
        Dim oDt As OleDbDataAdapter = New OleDbDataAdapter("Select * from LibraryNameIndex where LibraryName=?", Me.oDatabaseconn)
        oDt.SelectCommand.Parameters.AddWithValue("@LibraryName", If(LibraryName, ""))
        Dim oDS As New DataSet
        oDt.Fill(oDS, "LibraryNameIndex")

        Dim CavityTablename, FootprintTablename As String
        CavityTablename = CStr(oDS.Tables("LibraryNameIndex").Rows(0).Item("CavityDataTableName"))
        FootprintTablename = CStr(oDS.Tables("LibraryNameIndex").Rows(0).Item("FootprintDataTableName"))
        Dim LibraryCode As String
        LibraryCode = CStr(oDS.Tables(0).Rows(0)("LibraryCode"))

        ' Any failure in undercut removal is swallowed, so the deletion continues regardless.
        Dim oCAddOn As CavityAddOns = Nothing
        Try ' 2037
            oCAddOn = New CavityAddOns(dbPath, dbUnit)
            oCAddOn.DeleteUnderCutFromCavityUndercuts(CInt(LibraryCode)) 'getting error due to library code : Invalid cast from String
        Catch ex As Exception

        Finally
            If Not oCAddOn Is Nothing Then
                oCAddOn.CloseConn()
                oCAddOn = Nothing
            End If
        End Try

        ' A failure here aborts the whole deletion before the index row or tables are touched, so
        ' the library stays listed.
        Try
            '#4423
            DeleteORingOrUnderCutsAttachedToThisLibrary(dbPath, dbUnit, LibraryCode)
            '#1450          
        Catch ex As Exception
            oDt.Dispose()
            oDS.Dispose()
            oDt = Nothing
            oDS = Nothing
            ' Callers receive a plain Exception carrying only the original message; the original
            ' type and stack trace are not kept.
            Throw New Exception(ex.Message)
        End Try
        Dim sqlString As String = "Delete from LibraryNameIndex Where LibraryName=?"
        Dim queryCommand As OleDbCommand = New OleDbCommand(sqlString, Me.oDatabaseconn)
        ' The delete matches the name exactly as the lookup above did.
        queryCommand.Parameters.AddWithValue("@LibraryName", If(LibraryName, ""))
        queryCommand.ExecuteNonQuery()
        queryCommand = Nothing


        ' The table names come from the index row read at the start. The row itself is already
        ' deleted, so if a drop fails here, the table is left with no index entry.
        sqlString = "Drop TABLE " & CavityTablename & ""
        queryCommand = New OleDbCommand(sqlString, Me.oDatabaseconn)
        queryCommand.ExecuteNonQuery()
        queryCommand = Nothing

        sqlString = "Drop TABLE " & FootprintTablename & ""
        queryCommand = New OleDbCommand(sqlString, Me.oDatabaseconn)
        queryCommand.ExecuteNonQuery()
        queryCommand = Nothing

        oDt.Dispose()
        oDS.Dispose()
        oDt = Nothing
        oDS = Nothing

    End Sub

    ''' <summary>
    ''' Returns True when at least one index row matches the trimmed name. The GoTo only skips the
    ''' Else branch, and both paths release the adapter and dataset references the same way.
    ''' </summary>
    Public Function IsLibraryExists(ByVal LibName As String) As Boolean
        Dim oDt As OleDbDataAdapter = New OleDbDataAdapter("Select * from  LibraryNameIndex where LibraryName=?", Me.oDatabaseconn)
        oDt.SelectCommand.Parameters.AddWithValue("@LibraryName", Trim(LibName))
        Dim oDs As New DataSet
        oDt.Fill(oDs)
        IsLibraryExists = False
        If oDs.Tables(0).Rows.Count > 0 Then
            IsLibraryExists = True
            GoTo ExitHandler
        Else
            IsLibraryExists = False
        End If
ExitHandler:
        oDt = Nothing
        oDs = Nothing
    End Function

    ''' <summary>
    ''' SELECT INTO creates TableName with the sample table's columns and copies its rows. In
    ''' Access, this fails if TableName already exists, and it does not carry over primary keys or
    ''' indexes. The source is chosen only by isFPTable.
    ''' </summary>
    Private Sub CreateTable(ByVal TableName As String, ByVal SampleTable As String, Optional ByVal isFPTable As Boolean = False)

        Dim TableCreateQuery As String
        Dim objcmdcreatTable As OleDbCommand
        If isFPTable = False Then
            TableCreateQuery = "select * into  " & TableName & "  from SampleCavityTable"
        Else
            TableCreateQuery = "select * into  " & TableName & " from SampleFootprintTable"
        End If
        objcmdcreatTable = New OleDbCommand(TableCreateQuery, Me.oDatabaseconn)
        objcmdcreatTable.ExecuteNonQuery()

    End Sub


    ''' <summary>
    ''' Inserts one cavity row. It resolves the library's table names, loads the cavity table to get
    ''' its schema, fills a new row through PopulateCavityTable, and saves it with Update. An
    ''' unknown library name makes Rows(0) throw.
    ''' </summary>
    Public Sub AddCavity(ByVal LibName As String, ByVal Cavity As vms.Cavity)
        Dim oDt As OleDbDataAdapter = New OleDbDataAdapter("Select * from LibraryNameIndex where LibraryName=?", Me.oDatabaseconn)
        oDt.SelectCommand.Parameters.AddWithValue("@LibraryName", If(LibName, ""))
        Dim oDs As New DataSet
        oDt.Fill(oDs)

        Dim CavityTablename, FootprintTableName As String
        CavityTablename = CStr(oDs.Tables(0).Rows(0).Item("CavityDataTableName"))
        FootprintTableName = CStr(oDs.Tables(0).Rows(0).Item("FootprintDataTableName"))
        oDt = Nothing
        oDs = Nothing

        ' Fills every row of the cavity table only to obtain its schema, so the cost of one insert
        ' grows with the size of the library.
        oDt = New OleDbDataAdapter("Select * from " & CavityTablename, Me.oDatabaseconn)
        oDs = New DataSet
        oDt.Fill(oDs)
        ' Created after Fill; it supplies the InsertCommand that Update uses for the added row.
        Dim oCb As OleDbCommandBuilder = New OleDbCommandBuilder(oDt)

        Dim oRow As DataRow = oDs.Tables(0).NewRow


        PopulateCavityTable(oRow, Cavity, FootprintTableName)
        oDs.Tables(0).Rows.Add(oRow)
        oDt.Update(oDs)

        oDt.Dispose()
        oDs.Dispose()
        oDt = Nothing
        oDs = Nothing
    End Sub

    ''' <summary>
    ''' Same flow as AddCavity, except the row is filled by PopulateCavityTableV2, which also
    ''' receives IsCallFromMLM.
    ''' </summary>
    Public Sub AddCavityV2(ByVal LibName As String, ByVal Cavity As vms.Cavity, Optional ByVal IsCallFromMLM As Boolean = False)
        Dim oDt As OleDbDataAdapter = New OleDbDataAdapter("Select * from LibraryNameIndex where LibraryName=?", Me.oDatabaseconn)
        oDt.SelectCommand.Parameters.AddWithValue("@LibraryName", If(LibName, ""))
        Dim oDs As New DataSet
        oDt.Fill(oDs)

        Dim CavityTablename, FootprintTableName As String
        CavityTablename = CStr(oDs.Tables(0).Rows(0).Item("CavityDataTableName"))
        FootprintTableName = CStr(oDs.Tables(0).Rows(0).Item("FootprintDataTableName"))
        oDt = Nothing
        oDs = Nothing

        oDt = New OleDbDataAdapter("Select * from " & CavityTablename, Me.oDatabaseconn)
        oDs = New DataSet
        oDt.Fill(oDs)
        Dim oCb As OleDbCommandBuilder = New OleDbCommandBuilder(oDt)

        Dim oRow As DataRow = oDs.Tables(0).NewRow


        PopulateCavityTableV2(oRow, Cavity, FootprintTableName, IsCallFromMLM)
        oDs.Tables(0).Rows.Add(oRow)
        oDt.Update(oDs)

        oDt.Dispose()
        oDs.Dispose()
        oDt = Nothing
        oDs = Nothing
    End Sub

    ''' <summary>
    ''' Overwrites the row found by oldCavityName with the values from Cavity, which lets a cavity
    ''' be renamed. After the save, and only for these calls, it also updates the footprint's
    ''' dimensioned cavity.
    ''' </summary>
    Public Sub UpdateCavity(ByVal LibName As String, ByVal oldCavityName As String, ByVal Cavity As vms.Cavity, Optional ByVal IsCallFromMLM As Boolean = False)

        Dim oDt As OleDbDataAdapter = New OleDbDataAdapter("Select * from LibraryNameIndex where LibraryName=?", Me.oDatabaseconn)
        oDt.SelectCommand.Parameters.AddWithValue("@LibraryName", If(LibName, ""))
        Dim oDs As New DataSet
        oDt.Fill(oDs)

        Dim CavityTablename, FootprintTableName As String
        CavityTablename = CStr(oDs.Tables(0).Rows(0).Item("CavityDataTableName"))
        FootprintTableName = CStr(oDs.Tables(0).Rows(0).Item("FootprintDataTableName"))
        oDt = Nothing
        oDs = Nothing

        '--
        CheckNSetPrimaryKey(CavityTablename, False)
        Dim oRows(0) As DataRow

        oDt = New OleDbDataAdapter("Select * from " & CavityTablename & " where CavityName =?", Me.oDatabaseconn)
        oDt.SelectCommand.Parameters.AddWithValue("@CavityName", If(oldCavityName, ""))
        oDs = New DataSet
        Dim oCb As OleDbCommandBuilder = New OleDbCommandBuilder(oDt)
        ' With OverwriteChanges, the generated UPDATE matches on the key alone, so changes others
        ' saved since the Fill are overwritten without a concurrency error.
        oCb.ConflictOption = ConflictOption.OverwriteChanges
        oDt.Fill(oDs, CavityTablename)
        ' Throws when no row has oldCavityName. If several rows share it, only the first is
        ' updated.
        oRows(0) = oDs.Tables(CavityTablename).Rows(0)

        PopulateCavityTable(oRows(0), Cavity, FootprintTableName)

        oDs.Tables(CavityTablename).Rows(0).ItemArray = oRows(0).ItemArray
        oDt.Update(oDs, CavityTablename)

        oDt.Dispose()
        oDs.Dispose()
        oDt = Nothing
        oDs = Nothing

        ' Runs only after the row is saved, and only for a footprint cavity marked as
        ' dimensioned-from. It passes the new trimmed name, not oldCavityName.
        If IsCallFromMLM = True And Cavity.IsFootPrint = True AndAlso Cavity.IsDimensionedFromThisCav = True Then
            UpdateFootprintIsDimensionedCavity(LibName, Cavity.CavityName.Trim, Cavity.PortApplicationName)
        End If
    End Sub

    ''' <summary>
    ''' Same steps as UpdateCavity, but the row is filled by PopulateCavityTableV2, and
    ''' UpdateFootprintIsDimensionedCavity is never called, whatever the flags.
    ''' </summary>
    Public Sub UpdateCavityV2(ByVal LibName As String, ByVal oldCavityName As String, ByVal Cavity As vms.Cavity, Optional ByVal IsCallFromMLM As Boolean = False)

        Dim oDt As OleDbDataAdapter = New OleDbDataAdapter("Select * from LibraryNameIndex where LibraryName=?", Me.oDatabaseconn)
        oDt.SelectCommand.Parameters.AddWithValue("@LibraryName", If(LibName, ""))
        Dim oDs As New DataSet
        oDt.Fill(oDs)

        Dim CavityTablename, FootprintTableName As String
        CavityTablename = CStr(oDs.Tables(0).Rows(0).Item("CavityDataTableName"))
        FootprintTableName = CStr(oDs.Tables(0).Rows(0).Item("FootprintDataTableName"))
        oDt = Nothing
        oDs = Nothing

        '--
        CheckNSetPrimaryKey(CavityTablename, False)
        Dim oRows(0) As DataRow

        oDt = New OleDbDataAdapter("Select * from " & CavityTablename & " where CavityName =?", Me.oDatabaseconn)
        oDt.SelectCommand.Parameters.AddWithValue("@CavityName", If(oldCavityName, ""))
        oDs = New DataSet
        Dim oCb As OleDbCommandBuilder = New OleDbCommandBuilder(oDt)
        oCb.ConflictOption = ConflictOption.OverwriteChanges
        oDt.Fill(oDs, CavityTablename)
        oRows(0) = oDs.Tables(CavityTablename).Rows(0)

        PopulateCavityTableV2(oRows(0), Cavity, FootprintTableName, IsCallFromMLM)

        oDs.Tables(CavityTablename).Rows(0).ItemArray = oRows(0).ItemArray
        oDt.Update(oDs, CavityTablename)

        oDt.Dispose()
        oDs.Dispose()
        oDt = Nothing
        oDs = Nothing
    End Sub

End Class

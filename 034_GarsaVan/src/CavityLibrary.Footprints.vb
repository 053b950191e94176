Imports System
Imports System.Data
Imports System.Data.OleDb
Imports Microsoft.VisualBasic
Imports PrideLia

Partial Public Class CavityLibrary
    Inherits System.IO.IOException


#Region "Footprint/Groove Table"
    ''' <summary>
    ''' Three steps: read the library's table names from LibraryNameIndex, find the parent
    ''' cavity's CavityIndex by name, then add one footprint row for each Cavity in
    ''' collFootPrint. An unknown library or cavity name has no Rows(0) and throws before
    ''' anything is written. An empty array writes nothing.
    ''' </summary>
    Public Sub AddFootprint(ByVal LibName As String, ByVal ParentCavName As String, ByVal collFootPrint() As PrideLia.Cavity)
        Dim ParentCavIndex As String

        Dim obj_dataAdapter As New OleDb.OleDbDataAdapter( _
          "Select * from LibraryNameIndex where LibraryName=?", oDatabaseconn)
        ' A Nothing library name is sent as an empty string. OleDb binds ? placeholders by
        ' position, so "@LibraryName" is only a label and the order of AddWithValue calls
        ' decides the binding.
        obj_dataAdapter.SelectCommand.Parameters.AddWithValue("@LibraryName", If(LibName, String.Empty))
        Dim obj_Dataset As New DataSet()
        obj_dataAdapter.Fill(obj_Dataset)

        ' Each library names its own cavity and footprint tables. The later SQL has these
        ' names joined into its text because a table name can't be a parameter. Only the first
        ' matching index row is used.
        Dim CavityMasterTableName As String = CType(obj_Dataset.Tables(0).Rows(0).Item("CavityDataTableName"), Global.System.String)
        Dim FootprintMasterTableName As String = CType(obj_Dataset.Tables(0).Rows(0).Item("FootprintDataTableName"), Global.System.String)

        obj_dataAdapter = Nothing
        obj_Dataset = Nothing

        Dim strCavitySQL As String = "SELECT * From " & CavityMasterTableName & " Where CavityName=?"

        obj_dataAdapter = New OleDb.OleDbDataAdapter(strCavitySQL, oDatabaseconn)
        obj_dataAdapter.SelectCommand.Parameters.AddWithValue("@CavityName", If(ParentCavName, String.Empty))
        obj_Dataset = New DataSet()
        obj_dataAdapter.Fill(obj_Dataset)
        ' This CavityIndex becomes the foreign key in every new footprint row. If two cavities
        ' share the name, the first row returned wins.
        ParentCavIndex = CType(obj_Dataset.Tables(0).Rows(0).Item("CavityIndex"), Global.System.String)
        'Add this Groove in the footprint table
        obj_dataAdapter = New OleDb.OleDbDataAdapter("Select * from " & FootprintMasterTableName & "", oDatabaseconn)
        ' The whole footprint table is loaded only so the DataTable has the schema that NewRow
        ' needs and the command builder can derive an INSERT from the select.
        obj_Dataset = New DataSet()
        obj_dataAdapter.Fill(obj_Dataset)
        ' Once attached, the builder supplies the adapter's insert, update and delete commands
        ' when Update is called. No command is set by hand.
        Dim obj_cmddBuilder As New OleDb.OleDbCommandBuilder(obj_dataAdapter)

        ' OverwriteChanges makes generated WHERE clauses match on the key alone, so a write
        ' doesn't fail when the stored values differ from those read.
        obj_cmddBuilder.ConflictOption = ConflictOption.OverwriteChanges

        Dim objRow As DataRow
        For Each FPcavity As PrideLia.Cavity In collFootPrint

            objRow = obj_Dataset.Tables(0).NewRow()
            PopulateFootprintTable(objRow, FPcavity, ParentCavIndex)
            obj_Dataset.Tables(0).Rows.Add(objRow)
            ' Update sends only rows in the Added state and accepts them afterwards, so each
            ' pass inserts just the new row. For example, three cavities cause three Update
            ' calls that each insert one row.
            obj_dataAdapter.Update(obj_Dataset)

        Next
        ' Dispose is never reached if a row fails to insert. Rows sent on earlier passes stay
        ' in the table.
        obj_dataAdapter.Dispose()
        obj_Dataset.Dispose()
        obj_dataAdapter = Nothing
        obj_Dataset = Nothing
    End Sub

    ''' <summary>
    ''' Works exactly like AddFootprint, except that the rows are filled by
    ''' PopulateFootprintTableV2, which also receives IsCallFromMLM.
    ''' </summary>
    Public Sub AddFootprintV2(ByVal LibName As String, ByVal ParentCavName As String, ByVal collFootPrint() As PrideLia.Cavity, Optional ByVal IsCallFromMLM As Boolean = False)
        Dim ParentCavIndex As String

        Dim obj_dataAdapter As New OleDb.OleDbDataAdapter( _
          "Select * from LibraryNameIndex where LibraryName=?", oDatabaseconn)
        obj_dataAdapter.SelectCommand.Parameters.AddWithValue("@LibraryName", If(LibName, String.Empty))
        Dim obj_Dataset As New DataSet()
        obj_dataAdapter.Fill(obj_Dataset)

        Dim CavityMasterTableName As String = CType(obj_Dataset.Tables(0).Rows(0).Item("CavityDataTableName"), Global.System.String)
        Dim FootprintMasterTableName As String = CType(obj_Dataset.Tables(0).Rows(0).Item("FootprintDataTableName"), Global.System.String)

        obj_dataAdapter = Nothing
        obj_Dataset = Nothing

        Dim strCavitySQL As String = "SELECT * From " & CavityMasterTableName & " Where CavityName=?"

        obj_dataAdapter = New OleDb.OleDbDataAdapter(strCavitySQL, oDatabaseconn)
        obj_dataAdapter.SelectCommand.Parameters.AddWithValue("@CavityName", If(ParentCavName, String.Empty))
        obj_Dataset = New DataSet()
        obj_dataAdapter.Fill(obj_Dataset)
        ParentCavIndex = CType(obj_Dataset.Tables(0).Rows(0).Item("CavityIndex"), Global.System.String)
        'Add this Groove in the footprint table
        obj_dataAdapter = New OleDb.OleDbDataAdapter("Select * from " & FootprintMasterTableName & "", oDatabaseconn)
        obj_Dataset = New DataSet()
        obj_dataAdapter.Fill(obj_Dataset)
        Dim obj_cmddBuilder As New OleDb.OleDbCommandBuilder(obj_dataAdapter)

        obj_cmddBuilder.ConflictOption = ConflictOption.OverwriteChanges

        Dim objRow As DataRow
        For Each FPcavity As PrideLia.Cavity In collFootPrint

            objRow = obj_Dataset.Tables(0).NewRow()
            ' The caller's IsCallFromMLM flag is passed through for every row. Nothing else in
            ' this loop differs from AddFootprint.
            PopulateFootprintTableV2(objRow, FPcavity, ParentCavIndex, IsCallFromMLM)
            obj_Dataset.Tables(0).Rows.Add(objRow)
            obj_dataAdapter.Update(obj_Dataset)

        Next
        obj_dataAdapter.Dispose()
        obj_Dataset.Dispose()
        obj_dataAdapter = Nothing
        obj_Dataset = Nothing
    End Sub

    ''' <summary>
    ''' Despite its name, LibName here must be a table name: the callers pass the footprint
    ''' table's name. The key column is FootprintIndex when IsFootprint is True, otherwise
    ''' CavityIndex.
    ''' </summary>
    Public Sub CheckNSetPrimaryKey(ByVal LibName As String, Optional ByVal IsFootprint As Boolean = False)
        Dim strPKeyName As String
        If IsFootprint Then
            strPKeyName = "FootprintIndex"
        Else
            strPKeyName = "CavityIndex"
        End If
        ' The table name is joined into the DDL text, so it has to be a bare Access table
        ' name.
        Dim strPKsql As String = "ALTER TABLE " & LibName & " ADD PRIMARY KEY (" & strPKeyName & "); "
        ' Every exception is caught and dropped, so a call whose ALTER fails, for example
        ' because the key already exists, returns normally. Callers can therefore run this
        ' before every update.
        Try
            Dim ocmd As New OleDb.OleDbCommand(strPKsql, oDatabaseconn)
            ocmd.ExecuteNonQuery()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Steps: find the footprint table, make sure it has a key, load the single row with this
    ''' FootPrintIndex, overwrite its columns from FPcavity while keeping its existing
    ''' CavityIndex, then write it back.
    ''' </summary>
    Public Sub UpdateFootprint(ByVal LibName As String, ByVal FootPrintIndex As String, _
                               ByVal FPcavity As PrideLia.Cavity)
        Dim ParentCavIndex As String
        Dim obj_dataAdapter As New OleDb.OleDbDataAdapter( _
        "Select * from LibraryNameIndex where LibraryName=?", oDatabaseconn)
        obj_dataAdapter.SelectCommand.Parameters.AddWithValue("@LibraryName", If(LibName, String.Empty))
        Dim obj_Dataset As New DataSet()
        obj_dataAdapter.Fill(obj_Dataset)
        Dim FootprintMasterTableName As String = CType(obj_Dataset.Tables(0).Rows(0).Item("FootprintDataTableName"), Global.System.String)
        obj_dataAdapter = Nothing
        obj_Dataset = Nothing
        Dim objRow As DataRow
        ' Runs before the select so the table has a key from which the command builder can
        ' build the UPDATE for this row.
        CheckNSetPrimaryKey(FootprintMasterTableName, True)

        obj_dataAdapter = New OleDb.OleDbDataAdapter("Select * from " & FootprintMasterTableName & " where FootPrintIndex =?", oDatabaseconn)
        obj_dataAdapter.SelectCommand.Parameters.AddWithValue("@FootPrintIndex", If(FootPrintIndex, String.Empty))
        obj_Dataset = New DataSet()

        ' The builder can be attached before Fill because it only generates its commands when
        ' Update runs.
        Dim cmdbuilder As New OleDb.OleDbCommandBuilder(obj_dataAdapter)
        cmdbuilder.ConflictOption = ConflictOption.OverwriteChanges
        obj_dataAdapter.Fill(obj_Dataset, "FootprintTable")
        ' Rows(0) throws if no footprint has this index, and then nothing is changed.
        objRow = obj_Dataset.Tables("FootprintTable").Rows(0)
        ' The stored parent index is read back and handed to PopulateFootprintTable, which
        ' rewrites CavityIndex with the same value. This keeps the footprint attached to its
        ' cavity.
        ParentCavIndex = CType(objRow.Item("CavityIndex"), Global.System.String)
        PopulateFootprintTable(objRow, FPcavity, ParentCavIndex)
        obj_Dataset.Tables("FootprintTable").Rows(0).ItemArray = objRow.ItemArray
        ' Only the one modified row is sent. With OverwriteChanges, its UPDATE matches on
        ' FootprintIndex alone.
        obj_dataAdapter.Update(obj_Dataset, "FootprintTable")
        obj_dataAdapter.Dispose()
        obj_Dataset.Dispose()
        obj_dataAdapter = Nothing
        obj_Dataset = Nothing
    End Sub

    ''' <summary>
    ''' Same as UpdateFootprint, except that the row is filled by PopulateFootprintTableV2. For
    ''' MLM calls whose footprint is flagged as the dimensioned one, the flag is then reconciled
    ''' across the cavity's footprints.
    ''' </summary>
    Public Sub UpdateFootprintV2(ByVal LibName As String, ByVal FootPrintIndex As String, _
                               ByVal FPcavity As PrideLia.Cavity, Optional ByVal IsCallFromMLM As Boolean = False)
        Dim ParentCavIndex As String
        Dim obj_dataAdapter As New OleDb.OleDbDataAdapter( _
        "Select * from LibraryNameIndex where LibraryName=?", oDatabaseconn)
        obj_dataAdapter.SelectCommand.Parameters.AddWithValue("@LibraryName", If(LibName, String.Empty))
        Dim obj_Dataset As New DataSet()
        obj_dataAdapter.Fill(obj_Dataset)
        Dim FootprintMasterTableName As String = CType(obj_Dataset.Tables(0).Rows(0).Item("FootprintDataTableName"), Global.System.String)
        obj_dataAdapter = Nothing
        obj_Dataset = Nothing
        Dim objRow As DataRow
        CheckNSetPrimaryKey(FootprintMasterTableName, True)

        obj_dataAdapter = New OleDb.OleDbDataAdapter("Select * from " & FootprintMasterTableName & " where FootPrintIndex =?", oDatabaseconn)
        obj_dataAdapter.SelectCommand.Parameters.AddWithValue("@FootPrintIndex", If(FootPrintIndex, String.Empty))
        obj_Dataset = New DataSet()

        Dim cmdbuilder As New OleDb.OleDbCommandBuilder(obj_dataAdapter)
        cmdbuilder.ConflictOption = ConflictOption.OverwriteChanges
        obj_dataAdapter.Fill(obj_Dataset, "FootprintTable")
        objRow = obj_Dataset.Tables("FootprintTable").Rows(0)
        ParentCavIndex = CType(objRow.Item("CavityIndex"), Global.System.String)
        PopulateFootprintTableV2(objRow, FPcavity, ParentCavIndex, IsCallFromMLM)
        obj_Dataset.Tables("FootprintTable").Rows(0).ItemArray = objRow.ItemArray
        obj_dataAdapter.Update(obj_Dataset, "FootprintTable")
        obj_dataAdapter.Dispose()
        obj_Dataset.Dispose()
        obj_dataAdapter = Nothing
        obj_Dataset = Nothing

        ' Runs after the row is saved, so the reconciliation sees the new values.
        ' FPcavity.CavityName is looked up in the cavity table and so must hold the parent
        ' cavity's name. PortApplicationName selects which footprint keeps the flag. A Nothing
        ' CavityName throws at Trim.
        If IsCallFromMLM AndAlso FPcavity.IsDimensionedFromThisCav Then
            UpdateFootprintIsDimensionedCavity(LibName, FPcavity.CavityName.Trim(), FPcavity.PortApplicationName)
        End If
    End Sub

    ''' <summary>
    ''' Steps: resolve the library's tables, get the CavityIndex for the cavity named
    ''' FootPrintName, load that cavity's footprints, then set IsDimensionedFromThisCav to True
    ''' for the one whose PortApplicationName equals SeletedCavityName and to False for the
    ''' others.
    ''' </summary>
    Private Sub UpdateFootprintIsDimensionedCavity(ByVal LibName As String, ByVal FootPrintName As String, ByVal SeletedCavityName As String)
        Dim sCavityIndex As String
        Dim strLibraryMasterSql As String
        Dim sCavityTable As String
        Dim sFootPrintTable As String

        Dim obj_dataAdapter As New OleDb.OleDbDataAdapter( _
             "Select * from LibraryNameIndex where LibraryName = ?", oDatabaseconn)
        ' Microsoft.VisualBasic Trim turns Nothing into an empty string and removes
        ' surrounding spaces before the match. An unknown library still throws at Rows(0)
        ' below.
        obj_dataAdapter.SelectCommand.Parameters.AddWithValue("@LibraryName", Trim(LibName))

        Dim obj_Dataset As New DataSet()
        obj_dataAdapter.Fill(obj_Dataset)
        sCavityTable = CType(obj_Dataset.Tables(0).Rows(0).Item("CavityDataTableName"), Global.System.String)
        sFootPrintTable = CType(obj_Dataset.Tables(0).Rows(0).Item("FootprintDataTableName"), Global.System.String)
        obj_Dataset.Dispose()
        obj_dataAdapter.Dispose()
        obj_Dataset = Nothing
        obj_dataAdapter = Nothing

        strLibraryMasterSql = "Select CavityIndex, IsDimensionedFromThisCav  from " & Trim(sCavityTable) & " where CavityName = ?"
        obj_Dataset = New DataSet()
        obj_dataAdapter = New OleDb.OleDbDataAdapter(strLibraryMasterSql, oDatabaseconn)
        obj_dataAdapter.SelectCommand.Parameters.AddWithValue("@CavityName", Trim(FootPrintName))

        obj_dataAdapter.Fill(obj_Dataset)
        Dim FPcavity As New PrideLia.Cavity()
        Dim oRow As DataRow = Nothing

        ' Unlike the library lookup, a missing cavity is tolerated here. Rows(0) throws, the
        ' exception is caught, oRow stays Nothing and the method returns without changing
        ' anything.
        Try
            oRow = obj_Dataset.Tables(0).Rows(0)
        Catch ex As Exception
        End Try
        If oRow Is Nothing Then
            Exit Sub
        Else
            sCavityIndex = CType(oRow.Item("CavityIndex"), Global.System.String)
        End If

        ' CavityIndex is joined into the SQL unquoted, so it has to be the numeric text read
        ' from the cavity table.
        strLibraryMasterSql = "SELECT IsDimensionedFromThisCav, PortApplicationName FROM " & Trim(sFootPrintTable) & " WHERE CavityIndex=" & Trim(sCavityIndex)


        obj_Dataset = Nothing
        obj_dataAdapter = Nothing

        obj_Dataset = New DataSet()
        obj_dataAdapter = New OleDb.OleDbDataAdapter(strLibraryMasterSql, oDatabaseconn)
        obj_dataAdapter.Fill(obj_Dataset)

        For Each odt As DataTable In obj_Dataset.Tables
            For Each odr As DataRow In odt.Rows
                ' Writes happen only where a value actually changes. Example: footprints A, B
                ' and C with B flagged, and C selected: B is set False, C is set True and A is
                ' left alone.
                If Not IsDBNull(odr.Item("PortApplicationName")) AndAlso odr.Item("PortApplicationName") = SeletedCavityName Then
                    If odr.Item("IsDimensionedFromThisCav") = False Then

                        ' Joining True into the string produces "Set
                        ' IsDimensionedFromThisCav=True", which Access reads as a boolean
                        ' literal. The command runs directly through ExecuteNonQuery, not
                        ' through the adapter's Update.
                        obj_dataAdapter.UpdateCommand = New OleDb.OleDbCommand("Update " & Trim(sFootPrintTable) & " Set IsDimensionedFromThisCav=" & True & " Where PortApplicationName=? And CavityIndex=?", oDatabaseconn)
                        obj_dataAdapter.UpdateCommand.Parameters.AddWithValue("@PortApplicationName", odr.Item("PortApplicationName"))
                        obj_dataAdapter.UpdateCommand.Parameters.AddWithValue("@CavityIndex", Trim(sCavityIndex))
                        obj_dataAdapter.UpdateCommand.ExecuteNonQuery()
                    End If
                Else
                    If odr.Item("IsDimensionedFromThisCav") = True Then
                        obj_dataAdapter.UpdateCommand = New OleDb.OleDbCommand("Update " & Trim(sFootPrintTable) & " Set IsDimensionedFromThisCav=" & False & " Where PortApplicationName=? And CavityIndex=?", oDatabaseconn)
                        obj_dataAdapter.UpdateCommand.Parameters.AddWithValue("@PortApplicationName", odr.Item("PortApplicationName"))
                        obj_dataAdapter.UpdateCommand.Parameters.AddWithValue("@CavityIndex", Trim(sCavityIndex))
                        obj_dataAdapter.UpdateCommand.ExecuteNonQuery()
                    End If
                End If
            Next
        Next

        obj_Dataset.Dispose()
        obj_dataAdapter.Dispose()
        obj_Dataset = Nothing
        obj_dataAdapter = Nothing

    End Sub

    ''' <summary>
    ''' The dependent groove records are removed first, then the footprint row. If the groove
    ''' removal throws, the footprint row is left in place and the error goes back to the
    ''' caller.
    ''' </summary>
    Public Sub DeleteFootprint(ByVal LibName As String, ByVal FootPrintIndex As String)
        Dim ParentCavIndex As String
        Dim LibCode As String
        Dim cav As CavityAddOns
        Dim obj_dataAdapter As New OleDb.OleDbDataAdapter( _
      "Select * from LibraryNameIndex where LibraryName=?", oDatabaseconn)
        obj_dataAdapter.SelectCommand.Parameters.AddWithValue("@LibraryName", If(LibName, String.Empty))
        Dim obj_Dataset As New DataSet()
        obj_dataAdapter.Fill(obj_Dataset)
        Dim FootprintMasterTableName As String = CType(obj_Dataset.Tables(0).Rows(0).Item("FootprintDataTableName"), Global.System.String)
        ' LibraryCode identifies the library to CavityAddOns. It is converted with CInt below,
        ' so it must be numeric text.
        LibCode = CType(obj_Dataset.Tables(0).Rows(0).Item("LibraryCode"), Global.System.String)

        Dim obj_scalarCmd As New OleDb.OleDbCommand("Select Distinct CavityIndex From " & FootprintMasterTableName & " where FootPrintindex=?", oDatabaseconn)
        obj_scalarCmd.Parameters.AddWithValue("@FootPrintindex", If(FootPrintIndex, String.Empty))
        ' ExecuteScalar returns the first column of the first row, which is the parent
        ' cavity's index for this footprint.
        ParentCavIndex = CStr(obj_scalarCmd.ExecuteScalar())
        Try
            ' Groove cleanup runs only when IsDatabaseUpgraded returns True. Otherwise only
            ' the footprint row is deleted.
            If IsDatabaseUpgraded() Then
                cav = New CavityAddOns(dbPath, dbUnit)
                ' All three values go through CInt, so non-numeric text throws here and is
                ' handled by the Catch below.
                cav.DeleteFootprintAllOringGrooves(CInt(LibCode), CInt(ParentCavIndex), CInt(FootPrintIndex))
            End If
        Catch ex As Exception
            obj_dataAdapter.Dispose()
            obj_Dataset.Dispose()
            obj_dataAdapter = Nothing
            obj_Dataset = Nothing
            ' The adapter and dataset are released before the rethrow. The new Exception
            ' carries only the original message, not its type or stack trace.
            Throw New Exception(ex.Message)
        End Try
        Dim obj_cnd As OleDb.OleDbCommand
        ' Reached only after the groove cleanup has succeeded or been skipped.
        obj_cnd = New OleDb.OleDbCommand("Delete FROM " & FootprintMasterTableName & " where FootPrintindex=?", oDatabaseconn)
        obj_cnd.Parameters.AddWithValue("@FootPrintindex", If(FootPrintIndex, String.Empty))
        obj_cnd.ExecuteNonQuery()
        obj_dataAdapter.Dispose()
        obj_Dataset.Dispose()
        obj_dataAdapter = Nothing
        obj_Dataset = Nothing

    End Sub

#End Region

    ''' <summary>
    ''' Writes every footprint column of oRow from FPcavity, with each value passing through
    ''' CheckNsetValueExistOrNot. Each column name used here must exist in the table, because a
    ''' DataRow indexer given an unknown name throws ArgumentException.
    ''' </summary>
    Private Sub PopulateFootprintTable(ByRef oRow As DataRow, ByVal FPcavity As PrideLia.Cavity, ByVal CavityIndex As String)
        ' CavityIndex and CavityType are assigned directly, without going through
        ' CheckNsetValueExistOrNot.
        oRow("CavityIndex") = CavityIndex
        oRow("CavityType") = FPcavity.CavityType
        ' Circles are numbered 0 through 12, so the row needs 39 columns, from Circle0Angle to
        ' Circle12Dia. Only circle values are passed True as the third argument.
        For indx As Integer = 0 To 12
            CheckNsetValueExistOrNot(oRow("Circle" & indx & "Angle"), FPcavity.GetCircleAngle(CShort(indx)), True)
            CheckNsetValueExistOrNot(oRow("Circle" & indx & "Depth"), FPcavity.GetCircleDepth(CShort(indx)), True)
            CheckNsetValueExistOrNot(oRow("Circle" & indx & "Dia"), FPcavity.GetCircleDia(CShort(indx)), True)
        Next
        CheckNsetValueExistOrNot(oRow("ThreadSize"), FPcavity.ThreadSize1, False)
        CheckNsetValueExistOrNot(oRow("ThreadPitch"), FPcavity.ThreadPitch1, False)
        CheckNsetValueExistOrNot(oRow("ThreadCircle"), FPcavity.ThreadCircle1, False)
        CheckNsetValueExistOrNot(oRow("ThreadClass"), FPcavity.ThreadClass1, False)
        ' Machining steps are numbered 1 through 7, which gives 28 columns, from MachineDepth1
        ' to MachineTool7.
        For indx As Integer = 1 To 7
            CheckNsetValueExistOrNot(oRow("MachineDepth" & indx), FPcavity.GetMachineDepth(CShort(indx)), False)
            CheckNsetValueExistOrNot(oRow("MachineDia" & indx), FPcavity.GetMachineDia(CShort(indx)), False)
            CheckNsetValueExistOrNot(oRow("MachineOperation" & indx), FPcavity.GetMachineOperation(CShort(indx)), False)
            CheckNsetValueExistOrNot(oRow("MachineTool" & indx), FPcavity.GetMachineTool(CShort(indx)), False)
        Next
        CheckNsetValueExistOrNot(oRow("PortApplicationName"), FPcavity.PortApplicationName, False)
        CheckNsetValueExistOrNot(oRow("CavityXDim"), FPcavity.CavityXDim, False)
        CheckNsetValueExistOrNot(oRow("CavityYDim"), FPcavity.CavityYDim, False)
        CheckNsetValueExistOrNot(oRow("EnvelopDimensions"), FPcavity.EnvelopDimensions, False)
        CheckNsetValueExistOrNot(oRow("MaxCircle12Dia"), FPcavity.MaxCircle12Dia, False)
        ' The flag is assigned as the text "True" or "False" rather than as a Boolean value.
        If FPcavity.IsDimensionedFromThisCav = True Then
            oRow("IsDimensionedFromThisCav") = "True"
        Else
            oRow("IsDimensionedFromThisCav") = "False"
        End If
        CheckNsetValueExistOrNot(oRow("Comments"), FPcavity.Comments, False)
    End Sub


End Class

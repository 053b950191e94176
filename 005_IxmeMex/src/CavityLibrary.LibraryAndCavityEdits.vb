' Keeps a cavity library database in step with in-memory Cavity objects through OLE DB, using the
' shared open connection oDatabaseconn. Each library is a row in LibraryNameIndex that names its
' own cavity table and footprint table, so most methods first look up that row by library name and
' then read or write the named table. Creating a library inserts the index row, reads back its
' LibraryCode to build the table names, then copies the sample tables; deleting one removes
' attached add-on rows before the index row and both tables are dropped. Cavity writes fill a
' DataRow through PopulateCavityTable or its V2 form and send it with a data adapter, while
' copyDataV2 maps a row back onto a Cavity.
Option Explicit On
Imports VelviNex

Partial Public Class CavityLibrary
    Inherits System.IO.IOException



    ''' <summary>
    ''' Fills a Cavity from one DataRow, copying each column only when it is not null, so a null
    ''' column leaves the matching Cavity member with whatever value it already had. IsFootprintCav
    ''' selects the column set: a footprint row skips the sun-cavity, step, LS, second thread, port,
    ''' plug and pressure columns and instead reads X/Y dimensions, envelope dimensions and the
    ''' footprint index. Numeric columns pass through GetCultureDependentDoubleStringValue before
    ''' being assigned.
    ''' </summary>
    Private Sub copyDataV2(ByVal oRow As System.Data.DataRow, ByRef oCavity As Cavity, Optional IsFootprintCav As Boolean = False, Optional ByVal IsCallFromMLM As Boolean = False)
        ' CavityType and CavityName are assigned with no null check, so the row must carry both
        ' values.
        oCavity.CavityType = oRow.Item("CavityType")
        oCavity.CavityName = oRow.Item("CavityName")
        ' Circles are indexed 0 through 12, thirteen in all, and angle, depth and diameter are set
        ' independently; for example a row with Circle3Depth set but Circle3Dia null updates only
        ' the depth of circle 3.
        For j = 0 To 12
            If Not oRow.IsNull("Circle" + j.ToString + "Angle") Then
                oCavity.SetCircleAngle(j, GetCultureDependentDoubleStringValue(oRow.Item("Circle" + j.ToString + "Angle")))
            End If
            If Not oRow.IsNull("Circle" + j.ToString + "Depth") Then
                oCavity.SetCircleDepth(j, GetCultureDependentDoubleStringValue(oRow.Item("Circle" + j.ToString + "Depth")))
            End If
            If Not oRow.IsNull("Circle" + j.ToString + "Dia") Then
                oCavity.SetCircleDia(j, GetCultureDependentDoubleStringValue(oRow.Item("Circle" + j.ToString + "Dia")))
            End If
        Next
        If IsFootprintCav = False Then
            If Not IsDBNull(oRow.Item("IsSunCavity")) Then
                oCavity.IsSunCavity = oRow.Item("IsSunCavity")
            End If
            If Not IsDBNull(oRow.Item("Step0Dia")) Then
                oCavity.Step0Dia = GetCultureDependentDoubleStringValue(oRow.Item("Step0Dia"))
            End If
            If Not IsDBNull(oRow.Item("Step0Depth")) Then
                oCavity.Step0Depth = GetCultureDependentDoubleStringValue(oRow.Item("Step0Depth"))
            End If
            If Not IsDBNull(oRow.Item("Step0Angle")) Then
                oCavity.Step0Angle = GetCultureDependentDoubleStringValue(oRow.Item("Step0Angle"))
            End If
            If Not IsDBNull(oRow.Item("LSMinDepth")) Then
                ' The LS minimum depth seeds both MinLSDepth and LSDepth with the same value.
                oCavity.MinLSDepth = GetCultureDependentDoubleStringValue(oRow.Item("LSMinDepth"))
                oCavity.LSDepth = GetCultureDependentDoubleStringValue(oRow.Item("LSMinDepth"))
            End If
            If Not IsDBNull(oRow.Item("LSCircleNumber")) Then
                oCavity.LSCircleNumber = oRow.Item("LSCircleNumber")
            End If
        End If
        ' The unsuffixed Thread columns fill the cavity's first thread for both row kinds; the
        ' columns suffixed 1 fill its second thread and are read only for non-footprint rows.
        If Not IsDBNull(oRow.Item("ThreadSize")) Then
            oCavity.ThreadSize1 = GetCultureDependentDoubleStringValue(oRow.Item("ThreadSize"))
        End If
        If Not IsDBNull(oRow.Item("ThreadPitch")) Then
            oCavity.ThreadPitch1 = oRow.Item("ThreadPitch")
        End If
        If Not IsDBNull(oRow.Item("ThreadCircle")) Then
            oCavity.ThreadCircle1 = oRow.Item("ThreadCircle")
        End If
        If Not IsDBNull(oRow.Item("ThreadClass")) Then
            oCavity.ThreadClass1 = oRow.Item("ThreadClass")
        End If
        If IsFootprintCav = False Then
            If Not IsDBNull(oRow.Item("ThreadSize1")) Then
                oCavity.ThreadSize2 = GetCultureDependentDoubleStringValue(oRow.Item("ThreadSize1"))
            End If
            If Not IsDBNull(oRow.Item("ThreadPitch1")) Then
                oCavity.ThreadPitch2 = oRow.Item("ThreadPitch1")
            End If
            If Not IsDBNull(oRow.Item("ThreadCircle1")) Then
                oCavity.ThreadCircle2 = oRow.Item("ThreadCircle1")
            End If
            If Not IsDBNull(oRow.Item("ThreadClass1")) Then
                oCavity.ThreadClass2 = oRow.Item("ThreadClass1")
            End If
            Dim NumPorts As Boolean = IsDBNull(oRow.Item("NumberofPorts"))
            ' Ports are numbered 1 through 6, so a non-footprint row must contain Port1 to Port6
            ' columns for connecting cavity, depth and diameter.
            For j = 1 To 6
                If Not IsDBNull(oRow.Item("Port" + j.ToString + "ConnectingCavity")) Then
                    oCavity.SetPortConnectingCavity(j, CType(oRow.Item("Port" + j.ToString + "ConnectingCavity"), String))
                End If
                If Not IsDBNull(oRow.Item("Port" + j.ToString + "Depth")) Then
                    oCavity.SetPortDepth(j, GetCultureDependentDoubleStringValue(oRow.Item("Port" + j.ToString + "Depth")))
                End If
                If Not IsDBNull(oRow.Item("Port" + j.ToString + "Diameter")) Then
                    oCavity.SetPortDia(j, GetCultureDependentDoubleStringValue(oRow.Item("Port" + j.ToString + "Diameter")))
                End If
            Next

            If Not IsDBNull(oRow.Item("PlugHeadHeight")) Then
                oCavity.PlugHeadHeight = GetCultureDependentDoubleStringValue(oRow.Item("PlugHeadHeight"))
            End If
            If Not IsDBNull(oRow.Item("InsertionDepth")) Then
                oCavity.InsertionDepth = GetCultureDependentDoubleStringValue(oRow.Item("InsertionDepth"))
            End If
            If Not IsDBNull(oRow.Item("MaxPressure")) Then
                oCavity.MaxPressure = oRow.Item("MaxPressure")
            End If
        End If

        ' Machining steps 1 through 7 are read for footprint and non-footprint rows alike.
        For k = 1 To 7
            If Not IsDBNull(oRow.Item("MachineDepth" + k.ToString)) Then
                oCavity.SetMachineDepth(k, GetCultureDependentDoubleStringValue(oRow.Item("MachineDepth" + k.ToString)))
            End If
            If Not IsDBNull(oRow.Item("MachineDia" + k.ToString)) Then
                oCavity.SetMachineDia(k, GetCultureDependentDoubleStringValue(oRow.Item("MachineDia" + k.ToString)))
            End If
            If Not IsDBNull(oRow.Item("MachineOperation" + k.ToString)) Then
                oCavity.SetMachineOperation(k, oRow.Item("MachineOperation" + k.ToString))
            End If
            If Not IsDBNull(oRow.Item("MachineTool" + k.ToString)) Then
                oCavity.SetMachineTool(k, oRow.Item("MachineTool" + k.ToString))
            End If
        Next

        If Not IsFootprintCav Then
            If Not IsDBNull(oRow.Item("PlugPort")) Then
                oCavity.PlugPort = CType(oRow.Item("PlugPort"), String)
                ' Only a PlugPort value that trims to "1" marks a construction port; for example "
                ' 1 " gives True, while "2" or "" gives False.
                If oRow.Item("PlugPort").ToString.Trim = "1" Then
                    oCavity.IsConstructionPort = True
                Else
                    oCavity.IsConstructionPort = False
                End If
            End If

            If Not IsDBNull(oRow.Item("FootPrintOEMName")) Then
                oCavity.FootPrintOEMName = oRow.Item("FootPrintOEMName")
            End If
            ' For non-footprint rows a null IsFootPrint column is turned into False rather than
            ' leaving the previous value.
            If IsDBNull(oRow.Item("IsFootPrint")) Then
                oCavity.IsFootPrint = False
            Else
                oCavity.IsFootPrint = oRow.Item("IsFootPrint")
            End If
        Else 'IsFootprintCav=True
            oCavity.IsFootPrint = True 'by default Footprint should point to itself
            If Not IsDBNull(oRow.Item("FootPrintOEMName")) Then
                oCavity.FootPrintOEMName = oRow.Item("FootPrintOEMName")
            End If
            If Not IsDBNull(oRow.Item("CavityXDim")) Then
                oCavity.CavityXDim = GetCultureDependentDoubleStringValue(oRow.Item("CavityXDim"))
            End If
            If Not IsDBNull(oRow.Item("CavityYDim")) Then
                oCavity.CavityYDim = GetCultureDependentDoubleStringValue(oRow.Item("CavityYDim"))
            End If
            If Not IsDBNull(oRow.Item("EnvelopDimensions")) Then
                ' Envelope dimensions use their own conversion helper rather than the single-value
                ' one used for the other numeric columns.
                oCavity.EnvelopDimensions = ConvertCultureDependentEnvelopDimensionsValues(oRow.Item("EnvelopDimensions"))
            End If
        End If

        If Not IsDBNull(oRow.Item("PortApplicationName")) Then
            oCavity.PortApplicationName = oRow.Item("PortApplicationName")
        End If
        If Not IsDBNull(oRow.Item("MaxCircle12Dia")) Then
            oCavity.MaxCircle12Dia = GetCultureDependentDoubleStringValue(oRow.Item("MaxCircle12Dia"))
        End If
        If Not IsDBNull(oRow.Item("IsDimensionedFromThisCav")) Then
            ' Any non-null value that does not compare equal to False sets the flag to True.
            If oRow.Item("IsDimensionedFromThisCav") = False Then
                oCavity.IsDimensionedFromThisCav = False
            Else
                oCavity.IsDimensionedFromThisCav = True
            End If
        End If
        If IsFootprintCav = True Then
            If Not IsDBNull(oRow.Item("FootprintIndex")) Then
                ' For footprint rows the footprint index is kept as text in Free10.
                oCavity.Free10 = oRow.Item("FootprintIndex").ToString
            End If
        End If
        ' Comments has no null check; ToString on DBNull returns an empty string, so a null
        ' comment becomes "".
        oCavity.Comments = oRow.Item("Comments").ToString

        If IsCallFromMLM Then
            ' Only when IsCallFromMLM is set, Free9 receives the envelope type text, with "Custom"
            ' used when the column is null.
            If IsDBNull(oRow.Item("EnvelopeType")) Then
                oCavity.Free9 = "Custom"
            Else
                oCavity.Free9 = oRow.Item("EnvelopeType").ToString
            End If
        End If

    End Sub


    ''' <summary>
    ''' Copies only CavityType and CavityName; every other Cavity member is left as it was, and
    ''' IsFootprintCav does not change what is copied.
    ''' </summary>
    Private Sub copyNameAndType(ByVal oRow As System.Data.DataRow, ByRef oCavity As Cavity, Optional IsFootprintCav As Boolean = False)
        oCavity.CavityType = oRow.Item("CavityType")
        oCavity.CavityName = oRow.Item("CavityName")
    End Sub

    ''' <summary>
    ''' Creates a library in a fixed order: insert the index row, read that row back to get its
    ''' LibraryCode, which this code never assigns, write the derived table names into it, and then
    ''' create the two tables. Nothing happens when the name already exists.
    ''' </summary>
    Public Sub AddLibrary(ByVal LibraryName As String)
        'Add library to the database (create New entry in Librarynameindex and create New Tables For the new library
        'check here if library already Exists.If Not then Proceed
        If Not (IsLibraryExists(LibraryName)) Then
            Dim strSQL As String
            strSQL = "SELECT * FROM LibraryNameIndex"
            Dim DatabaseadapterLib As OleDb.OleDbDataAdapter
            DatabaseadapterLib = New OleDb.OleDbDataAdapter(strSQL, oDatabaseconn)
            Dim oDatasetLib As DataSet
            oDatasetLib = New DataSet
            Dim cmdDB As OleDb.OleDbCommandBuilder
            ' The command builder supplies the INSERT that the Update call sends; without it the
            ' adapter would have no insert command for the added row.
            cmdDB = New OleDb.OleDbCommandBuilder(DatabaseadapterLib)
            DatabaseadapterLib.Fill(oDatasetLib, "LibraryNameIndex")
            Dim oRowIndex As DataRow
            oRowIndex = oDatasetLib.Tables("LibraryNameIndex").NewRow
            ' Column ordinal 1 holds the library name and ordinals 2 and 3 later receive the table
            ' names, so this depends on the column order of LibraryNameIndex.
            oRowIndex.Item(1) = LibraryName
            oDatasetLib.Tables("LibraryNameIndex").Rows.Add(oRowIndex)
            DatabaseadapterLib.Update(oDatasetLib, "LibraryNameIndex")
            DatabaseadapterLib = Nothing
            oDatasetLib = Nothing

            'now update the new library names to LibraryNameIndex Table
            strSQL = "SELECT * FROM LibraryNameIndex WHERE LibraryName=?"
            DatabaseadapterLib = New OleDb.OleDbDataAdapter(strSQL, oDatabaseconn)
            DatabaseadapterLib.SelectCommand.Parameters.AddWithValue("@LibraryName", LibraryName)
            oDatasetLib = New DataSet
            DatabaseadapterLib.Fill(oDatasetLib, "LibraryNameIndex")
            cmdDB = New OleDb.OleDbCommandBuilder(DatabaseadapterLib)
            Dim libVal As String
            ' Takes the first row matching the name, so at least one row must exist; for example a
            ' LibraryCode of "7" yields CavityTable7 and FootprintTable7.
            libVal = oDatasetLib.Tables("LibraryNameIndex").Rows(0).Item("LibraryCode")
            Dim CavityTableName As String = "CavityTable" & libVal.Trim
            Dim FootprintTableName As String = "FootprintTable" & libVal.Trim
            oDatasetLib.Tables("LibraryNameIndex").Rows(0).Item(2) = CavityTableName
            oDatasetLib.Tables("LibraryNameIndex").Rows(0).Item(3) = FootprintTableName
            DatabaseadapterLib.Update(oDatasetLib, "LibraryNameIndex")
            DatabaseadapterLib = Nothing
            oDatasetLib = Nothing

            'now create new tables
            CreateTable(CavityTableName, "SampleCavityTable")
            CreateTable(FootprintTableName, "SampleFootprintTable", True)
        End If

    End Sub

    ''' <summary>
    ''' Renames a library by running the UPDATE directly through ExecuteNonQuery; NewName is trimmed
    ''' but TargetLib is matched as given. The stored table names are unchanged, since they come
    ''' from LibraryCode rather than the name.
    ''' </summary>
    Public Sub UpdateLibrary(ByVal TargetLib As String, ByVal NewName As String)
        Dim oDataset As DataSet
        oDataset = New DataSet
        Dim oAdapter As OleDb.OleDbDataAdapter

        oAdapter = New OleDb.OleDbDataAdapter("Select * from LibraryNameIndex", oDatabaseconn)
        oAdapter.Fill(oDataset, "LibraryNameIndex")
        oAdapter.UpdateCommand = New OleDb.OleDbCommand("Update LibraryNameIndex Set LibraryName=? Where LibraryName=?", oDatabaseconn)
        oAdapter.UpdateCommand.Parameters.AddWithValue("@NewName", Trim(NewName))
        oAdapter.UpdateCommand.Parameters.AddWithValue("@TargetLib", TargetLib)
        oAdapter.UpdateCommand.ExecuteNonQuery()
        oAdapter.Update(oDataset, "LibraryNameIndex")

        oAdapter.Dispose()
        oDataset.Dispose()
        oAdapter = Nothing
        oDataset = Nothing

    End Sub


    ''' <summary>
    ''' Reads the table names and LibraryCode before any deletion because the index row is removed
    ''' before the tables are dropped. It then clears undercuts, then O-rings or undercuts attached
    ''' to the library, deletes the index row, and drops the cavity and footprint tables in that
    ''' order.
    ''' </summary>
    Public Sub DeleteLibrary(ByVal LibraryName As String)
        Dim oDataset As DataSet
        oDataset = New DataSet
        Dim oAdapter As OleDb.OleDbDataAdapter
        Dim StrSQLstmt As String

        oAdapter = New OleDb.OleDbDataAdapter("Select * from LibraryNameIndex where LibraryName=?", oDatabaseconn)
        oAdapter.SelectCommand.Parameters.AddWithValue("@LibraryName", LibraryName)
        oAdapter.Fill(oDataset, "LibraryNameIndex")

        ' Rows(0) requires the library to exist; an unknown name raises an exception before
        ' anything is deleted.
        Dim CavTableName As String = oDataset.Tables("LibraryNameIndex").Rows(0).Item("CavityDataTableName")
        Dim FPTableName As String = oDataset.Tables("LibraryNameIndex").Rows(0).Item("FootprintDataTableName")
        Dim LibCode As String = oDataset.Tables(0).Rows(0).Item("LibraryCode")
        Dim OCavityAddons As CavityAddOns = Nothing
        Try
            OCavityAddons = New CavityAddOns(dbPath, dbUnit)
            ' Any failure while removing undercuts is caught and ignored, and the Finally block
            ' still closes the add-on object's connection.
            OCavityAddons.DeleteUnderCutFromCavityUndercuts(LibCode)
        Catch ex As Exception
        Finally
            If Not (OCavityAddons Is Nothing) Then
                OCavityAddons.CloseConn()
                OCavityAddons = Nothing
            End If
        End Try

        Try
            DeleteORingOrUnderCutsAttachedToThisLibrary(dbPath, dbUnit, LibCode)
        Catch ex As Exception
            oAdapter.Dispose() : oDataset.Dispose() : oAdapter = Nothing : oDataset = Nothing
            ' Rethrown as a new Exception carrying only the original message; at this point the
            ' index row and both tables are still in place.
            Throw New Exception(ex.Message)
        End Try

        StrSQLstmt = "Delete from LibraryNameIndex Where LibraryName=?"
        Dim Command As OleDb.OleDbCommand
        Command = New OleDb.OleDbCommand(StrSQLstmt, oDatabaseconn)
        Command.Parameters.AddWithValue("@LibraryName", Trim(LibraryName))
        Command.ExecuteNonQuery()

        ' Table names are joined into the DROP statement because identifiers cannot be passed as
        ' parameters; they come from the index row read above.
        StrSQLstmt = "Drop TABLE " & CavTableName & ""
        Command = New OleDb.OleDbCommand(StrSQLstmt, oDatabaseconn)
        Command.ExecuteNonQuery()

        StrSQLstmt = "Drop TABLE " & FPTableName & ""
        Command = New OleDb.OleDbCommand(StrSQLstmt, oDatabaseconn)
        Command.ExecuteNonQuery()
        oAdapter.Dispose() : oDataset.Dispose() : oAdapter = Nothing : oDataset = Nothing

    End Sub

    ''' <summary>
    ''' Trims the name and returns True when at least one LibraryNameIndex row matches it.
    ''' </summary>
    Public Function IsLibraryExists(ByVal LibName As String) As Boolean
        Dim oDataset As DataSet
        Dim oadapter As OleDb.OleDbDataAdapter

        oadapter = New OleDb.OleDbDataAdapter("Select * from  LibraryNameIndex where LibraryName=?", oDatabaseconn)
        oadapter.SelectCommand.Parameters.AddWithValue("@LibraryName", Trim(LibName))
        oDataset = New DataSet
        oadapter.Fill(oDataset)
        IsLibraryExists = False
        If oDataset.Tables(0).Rows.Count > 0 Then
            IsLibraryExists = True
        Else
            IsLibraryExists = False
        End If
        oDataset = Nothing
    End Function

    ''' <summary>
    ''' The source is picked by isFPTable alone: False copies SampleCavityTable and True copies
    ''' SampleFootprintTable, and SELECT INTO creates the target table with the source's columns and
    ''' rows. SampleTable does not affect the statement.
    ''' </summary>
    Private Sub CreateTable(ByVal TableName As String, ByVal SampleTable As String, Optional ByVal isFPTable As Boolean = False)
        Dim StrSQLstmt As String
        If isFPTable = False Then
            StrSQLstmt = "select * into  " & TableName & "  from SampleCavityTable"
        Else
            StrSQLstmt = "select * into  " & TableName & " from SampleFootprintTable"
        End If
        Dim Command As OleDb.OleDbCommand
        Command = New OleDb.OleDbCommand(StrSQLstmt, oDatabaseconn)
        Command.ExecuteNonQuery()
    End Sub

    ''' <summary>
    ''' Adds one cavity row: looks up the library's table names, loads the cavity table to get its
    ''' schema, fills a new row with PopulateCavityTable, which also receives the footprint table
    ''' name, and sends it through an INSERT generated by the command builder.
    ''' </summary>
    Public Sub AddCavity(ByVal LibName As String, ByVal Cavity As Cavity)
        Dim oDataset As DataSet
        Dim oadapter As OleDb.OleDbDataAdapter

        'get the Cavity table name and Footprint table name for the given library
        oadapter = New OleDb.OleDbDataAdapter("Select * from LibraryNameIndex where LibraryName=?", oDatabaseconn)
        oadapter.SelectCommand.Parameters.AddWithValue("@LibraryName", LibName)
        oDataset = New DataSet
        oadapter.Fill(oDataset)
        Dim CavityTableName As String = oDataset.Tables(0).Rows(0).Item("CavityDataTableName")
        Dim FootprintTableName As String = oDataset.Tables(0).Rows(0).Item("FootprintDataTableName")
        oadapter = Nothing
        oDataset = Nothing

        oadapter = New OleDb.OleDbDataAdapter("Select * from " & CavityTableName, oDatabaseconn)
        oDataset = New DataSet
        ' Fill loads every existing row, but Update sends only the new row, because it is the only
        ' row in the Added state.
        oadapter.Fill(oDataset)
        Dim dbCmd As New OleDb.OleDbCommandBuilder(oadapter)
        Dim drNew As DataRow
        drNew = oDataset.Tables(0).NewRow
        PopulateCavityTable(drNew, Cavity, FootprintTableName)


        oDataset.Tables(0).Rows.Add(drNew)
        oadapter.Update(oDataset)


        oadapter.Dispose()
        oDataset.Dispose()
        oadapter = Nothing
        oDataset = Nothing


    End Sub

    ''' <summary>
    ''' Same steps as AddCavity, except the row is filled by PopulateCavityTableV2, which also
    ''' receives IsCallFromMLM.
    ''' </summary>
    Public Sub AddCavityV2(ByVal LibName As String, ByVal Cavity As Cavity, Optional ByVal IsCallFromMLM As Boolean = False)
        Dim oDataset As DataSet
        Dim oadapter As OleDb.OleDbDataAdapter

        'get the Cavity table name and Footprint table name for the given library
        oadapter = New OleDb.OleDbDataAdapter("Select * from LibraryNameIndex where LibraryName=?", oDatabaseconn)
        oadapter.SelectCommand.Parameters.AddWithValue("@LibraryName", LibName)
        oDataset = New DataSet
        oadapter.Fill(oDataset)
        Dim CavityTableName As String = oDataset.Tables(0).Rows(0).Item("CavityDataTableName")
        Dim FootprintTableName As String = oDataset.Tables(0).Rows(0).Item("FootprintDataTableName")
        oadapter = Nothing
        oDataset = Nothing

        oadapter = New OleDb.OleDbDataAdapter("Select * from " & CavityTableName, oDatabaseconn)
        oDataset = New DataSet
        oadapter.Fill(oDataset)
        Dim dbCmd As New OleDb.OleDbCommandBuilder(oadapter)
        Dim drNew As DataRow
        drNew = oDataset.Tables(0).NewRow
        PopulateCavityTableV2(drNew, Cavity, FootprintTableName, IsCallFromMLM)


        oDataset.Tables(0).Rows.Add(drNew)
        oadapter.Update(oDataset)


        oadapter.Dispose()
        oDataset.Dispose()
        oadapter = Nothing
        oDataset = Nothing


    End Sub



    ''' <summary>
    ''' Rewrites the row currently named oldCavityName with the values of Cavity, so a rename works
    ''' because the lookup uses the old name while Cavity carries the new one. When IsCallFromMLM is
    ''' set and the cavity is a footprint dimensioned from itself, the footprint record is updated
    ''' afterwards.
    ''' </summary>
    Public Sub UpdateCavity(ByVal LibName As String, ByVal oldCavityName As String, ByVal Cavity As Cavity, Optional ByVal IsCallFromMLM As Boolean = False)
        Dim oDataset As DataSet
        Dim oadapter As OleDb.OleDbDataAdapter


        'get the Cavity table name and Footprint table name for the given library
        oadapter = New OleDb.OleDbDataAdapter("Select * from LibraryNameIndex where LibraryName=?", oDatabaseconn)
        oadapter.SelectCommand.Parameters.AddWithValue("@LibraryName", LibName)
        oDataset = New DataSet
        oadapter.Fill(oDataset)
        Dim CavityTableName As String = oDataset.Tables(0).Rows(0).Item("CavityDataTableName")
        Dim FootprintTableName As String = oDataset.Tables(0).Rows(0).Item("FootprintDataTableName")
        oadapter = Nothing
        oDataset = Nothing
        'add primary key to the table to set teh delete configuration
        CheckNSetPrimaryKey(CavityTableName, False)

        Dim drModify(0) As DataRow

        oadapter = New OleDb.OleDbDataAdapter("Select * from " & CavityTableName & " where CavityName =?", oDatabaseconn)
        oadapter.SelectCommand.Parameters.AddWithValue("@CavityName", oldCavityName)
        oDataset = New DataSet
        Dim dbCmd As New OleDb.OleDbCommandBuilder(oadapter)
        ' OverwriteChanges makes the generated UPDATE match on the key only, so changes made to
        ' other columns since the fill do not cause a concurrency failure.
        dbCmd.ConflictOption = ConflictOption.OverwriteChanges

        oadapter.Fill(oDataset, CavityTableName)

        ' Takes the first row with the old name; if none exists, Rows(0) throws before any change
        ' is written.
        drModify(0) = oDataset.Tables(CavityTableName).Rows(0)

        PopulateCavityTable(drModify(0), Cavity, FootprintTableName)
        oDataset.Tables(CavityTableName).Rows(0).ItemArray = drModify(0).ItemArray

        oadapter.Update(oDataset, CavityTableName)


        oadapter.Dispose()
        oDataset.Dispose()
        oadapter = Nothing
        oDataset = Nothing


        ' This follow-up runs only after the row update has succeeded, and only when all three
        ' conditions hold.
        If IsCallFromMLM And Cavity.IsFootPrint Then
            If Cavity.IsDimensionedFromThisCav Then
                UpdateFootprintIsDimensionedCavity(LibName, Cavity.CavityName.Trim, Cavity.PortApplicationName)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same as UpdateCavity, but fills the row with PopulateCavityTableV2, passes IsCallFromMLM to
    ''' it, and has no footprint follow-up step.
    ''' </summary>
    Public Sub UpdateCavityV2(ByVal LibName As String, ByVal oldCavityName As String, ByVal Cavity As Cavity, Optional ByVal IsCallFromMLM As Boolean = False)
        Dim oDataset As DataSet
        Dim oadapter As OleDb.OleDbDataAdapter


        'get the Cavity table name and Footprint table name for the given library
        oadapter = New OleDb.OleDbDataAdapter("Select * from LibraryNameIndex where LibraryName=?", oDatabaseconn)
        oadapter.SelectCommand.Parameters.AddWithValue("@LibraryName", LibName)
        oDataset = New DataSet
        oadapter.Fill(oDataset)
        Dim CavityTableName As String = oDataset.Tables(0).Rows(0).Item("CavityDataTableName")
        Dim FootprintTableName As String = oDataset.Tables(0).Rows(0).Item("FootprintDataTableName")
        oadapter = Nothing
        oDataset = Nothing
        'add primary key to the table to set teh delete configuration
        CheckNSetPrimaryKey(CavityTableName, False)

        Dim drModify(0) As DataRow

        oadapter = New OleDb.OleDbDataAdapter("Select * from " & CavityTableName & " where CavityName =?", oDatabaseconn)
        oadapter.SelectCommand.Parameters.AddWithValue("@CavityName", oldCavityName)
        oDataset = New DataSet
        Dim dbCmd As New OleDb.OleDbCommandBuilder(oadapter)
        dbCmd.ConflictOption = ConflictOption.OverwriteChanges

        oadapter.Fill(oDataset, CavityTableName)

        drModify(0) = oDataset.Tables(CavityTableName).Rows(0)

        PopulateCavityTableV2(drModify(0), Cavity, FootprintTableName, IsCallFromMLM)
        oDataset.Tables(CavityTableName).Rows(0).ItemArray = drModify(0).ItemArray

        oadapter.Update(oDataset, CavityTableName)


        oadapter.Dispose()
        oDataset.Dispose()
        oadapter = Nothing
        oDataset = Nothing

    End Sub

    ''' <summary>
    ''' Deletes a cavity by name after reading its CavityIndex and IsFootprint flag, which must be
    ''' read first because the row is gone afterwards. Failures while removing attached O-rings or
    ''' undercuts are ignored, and the matching footprint row is removed only for footprint
    ''' cavities.
    ''' </summary>
    Public Sub DeleteCavity(ByVal LibName As String, ByVal CavityName As String)
        Dim oDataset As DataSet
        Dim oadapter As OleDb.OleDbDataAdapter

        'get the Cavity table name and Footprint table name for the given library
        oadapter = New OleDb.OleDbDataAdapter("Select * from LibraryNameIndex where LibraryName=?", oDatabaseconn)
        oadapter.SelectCommand.Parameters.AddWithValue("@LibraryName", LibName)
        oDataset = New DataSet
        oadapter.Fill(oDataset)
        Dim CavityTableName As String = oDataset.Tables(0).Rows(0).Item("CavityDataTableName")
        Dim FootprintTableName As String = oDataset.Tables(0).Rows(0).Item("FootprintDataTableName")
        Dim LibraryCode As String = oDataset.Tables(0).Rows(0).Item("LibraryCode")

        oadapter = Nothing
        oDataset = Nothing


        'get index and Footprint flag of the cavity which is to be deleted. if footprint then delete its footprint entry
        Dim StrSQLstmt As String
        StrSQLstmt = "SELECT * From " & CavityTableName & " Where CavityName=?"
        oadapter = New OleDb.OleDbDataAdapter(StrSQLstmt, oDatabaseconn)
        oadapter.SelectCommand.Parameters.AddWithValue("@CavityName", CavityName)
        oDataset = New DataSet
        oadapter.Fill(oDataset)
        ' CavityIndex is read as a String and later joined into the footprint DELETE without
        ' quotes, so it is compared as a numeric literal; for example "12" gives WHERE
        ' CavityIndex= 12.
        Dim CavityIndex As String = oDataset.Tables(0).Rows(0).Item("CavityIndex")
        ' Converting a null IsFootprint value to Boolean throws, so the row must carry a value
        ' here.
        Dim IsFootPrint As Boolean = oDataset.Tables(0).Rows(0).Item("IsFootprint")


        Try
            DeleteORingOrUnderCutsAttachedToThisCavity(LibraryCode, CavityIndex)
        Catch ex As Exception

        End Try


        StrSQLstmt = "DELETE FROM " & CavityTableName & " Where CavityName=?"
        Dim Command As OleDb.OleDbCommand
        Command = New OleDb.OleDbCommand(StrSQLstmt, oDatabaseconn)
        Command.Parameters.AddWithValue("@CavityName", CavityName)
        Command.ExecuteNonQuery()

        'delete from footprint if IsFootPrint=True
        If IsFootPrint Then

            StrSQLstmt = "Delete from " & FootprintTableName & " WHERE CavityIndex= " & CavityIndex
            Command = New OleDb.OleDbCommand(StrSQLstmt, oDatabaseconn)
            Command.ExecuteNonQuery()

        End If
        oadapter.Dispose()
        oDataset.Dispose()
        oadapter = Nothing
        oDataset = Nothing


    End Sub


End Class

' Writes cavity and footprint records from Cavity objects into library tables over the shared
' OleDb connection oDatabaseconn. PopulateCavityTableV2 copies a cavity's properties into a
' DataRow column by column. Nearly every value goes through CheckNsetValueExistOrNot, so missing
' or blank values become DBNull. The footprint methods first look up a library's physical table
' names in the LibraryNameIndex table, then load the footprint table into a DataSet and let an
' OleDbCommandBuilder generate the INSERT or UPDATE statements. UpdateFootprint calls
' CheckNSetPrimaryKey before building its adapter, because the command builder needs a key column
' to generate an UPDATE.
Imports System.IO
Imports VelviNex
Imports System.Object
Imports System.Data.OleDb
Imports System.Data

Partial Public Class CavityLibrary
    Inherits IOException
    ''' <summary>
    ''' Fills one cavity-table row from oCavity. The columns are named by a fixed pattern, so the
    ''' table must already contain every column listed here, including 13 circle sets, 10 O-ring
    ''' sets, 6 ports and 7 machining steps, or the Item lookup throws. FootprintTable is stored in
    ''' the row as the name of the footprint table tied to this cavity.
    ''' </summary>
    Private Sub PopulateCavityTableV2(ByRef oRow As DataRow, ByVal oCavity As Cavity, ByVal FootprintTable As String, Optional ByVal IsCallFromMLM As Boolean = False)

        oRow.Item("CavityName") = oCavity.CavityName
        oRow.Item("CavityType") = oCavity.CavityType

        ' Circle indices run from 0 to 12, so thirteen column triples are written; for k = 3 the
        ' columns are Circle3Angle, Circle3Depth and Circle3Dia.
        For k = 0 To 12
            CheckNsetValueExistOrNot(oRow.Item("Circle" & k & "Angle"), oCavity.GetCircleAngle(k), True)
            CheckNsetValueExistOrNot(oRow.Item("Circle" & k & "Depth"), oCavity.GetCircleDepth(k), True)
            CheckNsetValueExistOrNot(oRow.Item("Circle" & k & "Dia"), oCavity.GetCircleDia(k), True)
        Next

        CheckNsetValueExistOrNot(oRow.Item("ORing1CavityDia"), oCavity.ORing1CavityDia)
        CheckNsetValueExistOrNot(oRow.Item("ORing2CavityDia"), oCavity.ORing2CavityDia)
        CheckNsetValueExistOrNot(oRow.Item("ORing3CavityDia"), oCavity.ORing3CavityDia)
        CheckNsetValueExistOrNot(oRow.Item("ORing4CavityDia"), oCavity.ORing4CavityDia)
        CheckNsetValueExistOrNot(oRow.Item("ORing5CavityDia"), oCavity.ORing5CavityDia)
        CheckNsetValueExistOrNot(oRow.Item("ORing6CavityDia"), oCavity.ORing6CavityDia)
        CheckNsetValueExistOrNot(oRow.Item("ORing7CavityDia"), oCavity.ORing7CavityDia)
        CheckNsetValueExistOrNot(oRow.Item("ORing8CavityDia"), oCavity.ORing8CavityDia)
        CheckNsetValueExistOrNot(oRow.Item("ORing9CavityDia"), oCavity.ORing9CavityDia)
        CheckNsetValueExistOrNot(oRow.Item("ORing10CavityDia"), oCavity.ORing10CavityDia)

        CheckNsetValueExistOrNot(oRow.Item("ORing1Depth"), oCavity.ORing1Depth, True)
        CheckNsetValueExistOrNot(oRow.Item("ORing2Depth"), oCavity.ORing2Depth, True)
        CheckNsetValueExistOrNot(oRow.Item("ORing3Depth"), oCavity.ORing3Depth, True)
        CheckNsetValueExistOrNot(oRow.Item("ORing4Depth"), oCavity.ORing4Depth, True)
        CheckNsetValueExistOrNot(oRow.Item("ORing5Depth"), oCavity.ORing5Depth, True)
        CheckNsetValueExistOrNot(oRow.Item("ORing6Depth"), oCavity.ORing6Depth, True)
        CheckNsetValueExistOrNot(oRow.Item("ORing7Depth"), oCavity.ORing7Depth, True)
        CheckNsetValueExistOrNot(oRow.Item("ORing8Depth"), oCavity.ORing8Depth, True)
        CheckNsetValueExistOrNot(oRow.Item("ORing9Depth"), oCavity.ORing9Depth, True)
        CheckNsetValueExistOrNot(oRow.Item("ORing10Depth"), oCavity.ORing10Depth, True)

        CheckNsetValueExistOrNot(oRow.Item("ORing1Width"), oCavity.ORing1Width)
        CheckNsetValueExistOrNot(oRow.Item("ORing2Width"), oCavity.ORing2Width)
        CheckNsetValueExistOrNot(oRow.Item("ORing3Width"), oCavity.ORing3Width)
        CheckNsetValueExistOrNot(oRow.Item("ORing4Width"), oCavity.ORing4Width)
        CheckNsetValueExistOrNot(oRow.Item("ORing5Width"), oCavity.ORing5Width)
        CheckNsetValueExistOrNot(oRow.Item("ORing6Width"), oCavity.ORing6Width)
        CheckNsetValueExistOrNot(oRow.Item("ORing7Width"), oCavity.ORing7Width)
        CheckNsetValueExistOrNot(oRow.Item("ORing8Width"), oCavity.ORing8Width)
        CheckNsetValueExistOrNot(oRow.Item("ORing9Width"), oCavity.ORing9Width)
        CheckNsetValueExistOrNot(oRow.Item("ORing10Width"), oCavity.ORing10Width)

        oRow.Item("IsSunCavity") = oCavity.IsSunCavity
        CheckNsetValueExistOrNot(oRow.Item("LSMinDepth"), oCavity.MinLSDepth, True)

        CheckNsetValueExistOrNot(oRow.Item("Step0Dia"), oCavity.Step0Dia)
        CheckNsetValueExistOrNot(oRow.Item("Step0Depth"), oCavity.Step0Depth, True)
        CheckNsetValueExistOrNot(oRow.Item("Step0Angle"), oCavity.Step0Angle, True)

        CheckNsetValueExistOrNot(oRow.Item("LSCircleNumber"), oCavity.LSCircleNumber, True)

        CheckNsetValueExistOrNot(oRow.Item("ThreadSize"), oCavity.ThreadSize1)
        CheckNsetValueExistOrNot(oRow.Item("ThreadPitch"), oCavity.ThreadPitch1)
        CheckNsetValueExistOrNot(oRow.Item("ThreadCircle"), oCavity.ThreadCircle1)
        CheckNsetValueExistOrNot(oRow.Item("ThreadClass"), oCavity.ThreadClass1)

        ' Columns ending in 1 hold the second thread (ThreadSize2 and so on), while the unsuffixed
        ' columns above hold the first, so column suffixes run one behind property suffixes.
        CheckNsetValueExistOrNot(oRow.Item("ThreadSize1"), oCavity.ThreadSize2)
        CheckNsetValueExistOrNot(oRow.Item("ThreadPitch1"), oCavity.ThreadPitch2)
        CheckNsetValueExistOrNot(oRow.Item("ThreadCircle1"), oCavity.ThreadCircle2, True)
        CheckNsetValueExistOrNot(oRow.Item("ThreadClass1"), oCavity.ThreadClass2)

        CheckNsetValueExistOrNot(oRow.Item("NumberofPorts"), oCavity.NumberOfPorts, True)

        ' Ports are numbered from 1, so Port1 to Port6 are written and the port getters are called
        ' with 1 to 6, never 0.
        For o = 1 To 6
            CheckNsetValueExistOrNot(oRow.Item("Port" & o & "ConnectingCavity"), oCavity.GetPortConnectingCavity(o))
            CheckNsetValueExistOrNot(oRow.Item("Port" & o & "Depth"), oCavity.GetPortDepth(o), True)
            CheckNsetValueExistOrNot(oRow.Item("Port" & o & "Diameter"), oCavity.GetPortDia(o))

        Next
        CheckNsetValueExistOrNot(oRow.Item("PlugHeadHeight"), oCavity.PlugHeadHeight, True)
        CheckNsetValueExistOrNot(oRow.Item("InsertionDepth"), oCavity.InsertionDepth, True)
        CheckNsetValueExistOrNot(oRow.Item("MaxPressure"), oCavity.MaxPressure)

        ' Machining steps use columns MachineDepth1 to MachineDepth7 and their siblings, with the
        ' index appended directly after the name.
        For k = 1 To 7
            CheckNsetValueExistOrNot(oRow.Item("MachineDepth" & k), oCavity.GetMachineDepth(k))
            CheckNsetValueExistOrNot(oRow.Item("MachineDia" & k), oCavity.GetMachineDia(k))
            CheckNsetValueExistOrNot(oRow.Item("MachineOperation" & k), oCavity.GetMachineOperation(k))
            CheckNsetValueExistOrNot(oRow.Item("MachineTool" & k), oCavity.GetMachineTool(k))
        Next

        CheckNsetValueExistOrNot(oRow.Item("FootPrintOEMName"), oCavity.FootPrintOEMName)
        CheckNsetValueExistOrNot(oRow.Item("IsFootPrint"), oCavity.IsFootPrint)
        CheckNsetValueExistOrNot(oRow.Item("PlugPort"), oCavity.PlugPort)
        ' The stored PlugPort value depends only on IsConstructionPort, as "1" or "0"; the
        ' PlugPort property value written just above is always replaced here.
        If oCavity.IsConstructionPort Then
            oRow.Item("PlugPort") = "1"
        Else
            oRow.Item("PlugPort") = "0"
        End If
        CheckNsetValueExistOrNot(oRow.Item("PortApplicationName"), oCavity.PortApplicationName)
        CheckNsetValueExistOrNot(oRow.Item("MaxCircle12Dia"), oCavity.MaxCircle12Dia)

        ' The call below writes over this string, storing the property value itself, or DBNull if
        ' it is Nothing or blank.
        If oCavity.IsDimensionedFromThisCav Then
            oRow.Item("IsDimensionedFromThisCav") = "True"
        Else
            oRow.Item("IsDimensionedFromThisCav") = "False"
        End If
        CheckNsetValueExistOrNot(oRow.Item("IsDimensionedFromThisCav"), oCavity.IsDimensionedFromThisCav)

        CheckNsetValueExistOrNot(oRow.Item("Comments"), oCavity.Comments)
        CheckNsetValueExistOrNot(oRow.Item("FootprintDataTable"), FootprintTable)

        ' EnvelopeType is written, from Free9, only for calls flagged IsCallFromMLM; otherwise the
        ' column keeps whatever the row already held.
        If IsCallFromMLM Then

            CheckNsetValueExistOrNot(oRow.Item("EnvelopeType"), oCavity.Free9)

        End If

    End Sub
    ''' <summary>
    ''' Stores Str into the referenced row cell; because the cell is passed ByRef, Visual Basic
    ''' copies the assigned value back into oRow.Item. Nothing, DBNull and any value whose text
    ''' trims to empty all become DBNull. Any other value is stored untrimmed, so " 5 " stays " 5 "
    ''' while "   " becomes DBNull.
    ''' </summary>
    Private Sub CheckNsetValueExistOrNot(ByRef RowObject As Object, ByVal Str As Object, Optional ByVal DoEvaluateStringInDouble As Boolean = False)

        Dim str1 As Object = RowObject.GetType()

        ' Checked first because Str.ToString below would throw on Nothing.
        If Str Is Nothing Then
            RowObject = DBNull.Value
            Exit Sub
        End If

        If IsDBNull(Str) = False Then
            If Str.ToString.Trim() = "" Then
                RowObject = DBNull.Value
            Else
                RowObject = Str
            End If
        Else
            RowObject = DBNull.Value
        End If

    End Sub

    ''' <summary>
    ''' Adds each Cavity in collFootPrint as a new row of the library's footprint table, linked to
    ''' the parent cavity through that cavity's CavityIndex; an empty array writes nothing. The
    ''' library and the parent cavity must both exist, because Rows(0) throws when a lookup returns
    ''' no rows.
    ''' </summary>
    Public Sub AddFootprint(ByVal LibName As String, ByVal ParentCavName As String, ByVal collFootPrint() As Cavity)

        ''Read attached table names from Library Name Index
        Dim cmdAttachedTablesName As New OleDbDataAdapter("Select * from LibraryNameIndex where LibraryName=?", oDatabaseconn)
        cmdAttachedTablesName.SelectCommand.Parameters.AddWithValue("?", If(LibName, ""))
        Dim dstLibraryInfo As New DataSet()
        cmdAttachedTablesName.Fill(dstLibraryInfo)
        ' LibraryNameIndex maps a library name to its physical table names, which are then
        ' concatenated into the later SQL text, since table names cannot be passed as parameters.
        Dim strFootprintTableName As String = dstLibraryInfo.Tables(0).Rows(0).Item("FootprintDataTableName")
        Dim strCavityTableName As String = dstLibraryInfo.Tables(0).Rows(0).Item("CavityDataTableName")

        cmdAttachedTablesName = Nothing
        dstLibraryInfo = Nothing

        ''Read ParentCavity Footprint_Index value
        Dim cmdParentCavTableName As New OleDbDataAdapter("SELECT * From " & strCavityTableName & " Where CavityName=?", oDatabaseconn)
        cmdParentCavTableName.SelectCommand.Parameters.AddWithValue("?", If(ParentCavName, ""))
        Dim strFootprintIndexOfParent As String
        Dim dstCavityInfo As New DataSet()
        cmdParentCavTableName.Fill(dstCavityInfo)
        ' Only the first matching cavity row is used if several share the name.
        strFootprintIndexOfParent = dstCavityInfo.Tables(0).Rows(0).Item("CavityIndex")
        Dim cmdFootprint As New OleDbDataAdapter("Select * from " & strFootprintTableName & "", oDatabaseconn)
        Dim dstFPprintInfo As New DataSet()
        ' The whole footprint table is loaded so the adapter has its schema; the command builder
        ' derives the INSERT from this same SELECT.
        cmdFootprint.Fill(dstFPprintInfo)
        Dim cmdFootprintBldr As OleDbCommandBuilder = New OleDbCommandBuilder(cmdFootprint)
        'Multi User Access 
        cmdFootprintBldr.ConflictOption = ConflictOption.OverwriteChanges
        Dim drFootprint As DataRow
        For Each foot As Cavity In collFootPrint

            drFootprint = dstFPprintInfo.Tables(0).NewRow()
            PopulateFootprintTable(drFootprint, foot, strFootprintIndexOfParent)
            dstFPprintInfo.Tables(0).Rows.Add(drFootprint)
            ' Update runs inside the loop, so each footprint is committed as soon as it is added.
            ' Rows already sent leave the Added state and are not inserted again, and a failure
            ' part-way leaves the earlier footprints saved.
            cmdFootprint.Update(dstFPprintInfo)

        Next

        cmdFootprint.Dispose()
        dstFPprintInfo.Dispose()

        cmdFootprint = Nothing
        dstFPprintInfo = Nothing

    End Sub
    ''' <summary>
    ''' Same flow as AddFootprint, but each row is filled by PopulateFootprintTableV2, with
    ''' IsCallFromMLM passed through.
    ''' </summary>
    Public Sub AddFootprintV2(ByVal LibName As String, ByVal ParentCavName As String, ByVal collFootPrint() As Cavity, Optional ByVal IsCallFromMLM As Boolean = False)

        ''Read attached table names from Library Name Index
        Dim cmdAttachedTablesName As New OleDbDataAdapter("Select * from LibraryNameIndex where LibraryName=?", oDatabaseconn)
        cmdAttachedTablesName.SelectCommand.Parameters.AddWithValue("?", If(LibName, ""))
        Dim dstLibraryInfo As New DataSet()
        cmdAttachedTablesName.Fill(dstLibraryInfo)
        Dim strFootprintTableName As String = dstLibraryInfo.Tables(0).Rows(0).Item("FootprintDataTableName")
        Dim strCavityTableName As String = dstLibraryInfo.Tables(0).Rows(0).Item("CavityDataTableName")

        cmdAttachedTablesName = Nothing
        dstLibraryInfo = Nothing

        ''Read ParentCavity Footprint_Index value
        Dim cmdParentCavTableName As New OleDbDataAdapter("SELECT * From " & strCavityTableName & " Where CavityName=?", oDatabaseconn)
        cmdParentCavTableName.SelectCommand.Parameters.AddWithValue("?", If(ParentCavName, ""))
        Dim strFootprintIndexOfParent As String
        Dim dstCavityInfo As New DataSet()
        cmdParentCavTableName.Fill(dstCavityInfo)
        strFootprintIndexOfParent = dstCavityInfo.Tables(0).Rows(0).Item("CavityIndex")
        Dim cmdFootprint As New OleDbDataAdapter("Select * from " & strFootprintTableName & "", oDatabaseconn)
        Dim dstFPprintInfo As New DataSet()
        cmdFootprint.Fill(dstFPprintInfo)
        Dim cmdFootprintBldr As OleDbCommandBuilder = New OleDbCommandBuilder(cmdFootprint)
        'Multi User Access 
        cmdFootprintBldr.ConflictOption = ConflictOption.OverwriteChanges
        Dim drFootprint As DataRow
        For Each foot As Cavity In collFootPrint

            drFootprint = dstFPprintInfo.Tables(0).NewRow()
            PopulateFootprintTableV2(drFootprint, foot, strFootprintIndexOfParent, IsCallFromMLM)
            dstFPprintInfo.Tables(0).Rows.Add(drFootprint)
            cmdFootprint.Update(dstFPprintInfo)

        Next

        cmdFootprint.Dispose()
        dstFPprintInfo.Dispose()

        cmdFootprint = Nothing
        dstFPprintInfo = Nothing

    End Sub
    ''' <summary>
    ''' Adds a primary key on FootprintIndex or CavityIndex to the table whose name is passed in
    ''' LibName. Every exception is swallowed, so a failed ALTER TABLE, such as on a table that
    ''' already has a key, is ignored and the caller continues.
    ''' </summary>
    Public Sub CheckNSetPrimaryKey(ByVal LibName As String, Optional ByVal IsFootprint As Boolean = False)

        Dim strIndexValue As String
        If IsFootprint Then
            strIndexValue = "FootprintIndex"
        Else
            strIndexValue = "CavityIndex"
        End If
        Dim strQuery As String = "ALTER TABLE " & LibName & " ADD PRIMARY KEY (" & strIndexValue & "); "
        Try
            Dim dtTableReader As OleDbCommand = New OleDbCommand(strQuery, oDatabaseconn)
            dtTableReader.ExecuteNonQuery()
        Catch ex As Exception
        End Try

    End Sub
    ''' <summary>
    ''' Rewrites one footprint row, found by FootPrintIndex, from FPcavity while keeping its
    ''' existing CavityIndex, so the footprint stays attached to the same parent cavity.
    ''' </summary>
    Public Sub UpdateFootprint(ByVal LibName As String, ByVal FootPrintIndex As String, ByVal FPcavity As Cavity)

        ''Read Footprint Table Name
        Dim cmdAttachedTablesName As New OleDbDataAdapter("Select * from LibraryNameIndex where LibraryName=?", oDatabaseconn)
        cmdAttachedTablesName.SelectCommand.Parameters.AddWithValue("?", If(LibName, ""))
        Dim dstLibraryInfo As New DataSet()
        cmdAttachedTablesName.Fill(dstLibraryInfo)
        Dim strFootprintTableName As String = dstLibraryInfo.Tables(0).Rows(0).Item("FootprintDataTableName")
        cmdAttachedTablesName = Nothing
        dstLibraryInfo = Nothing

        ''Add primary key on Footprint Index
        CheckNSetPrimaryKey(strFootprintTableName, True)

        ' The primary key added above matters here. OleDbCommandBuilder can generate the UPDATE
        ' only when the selected columns include a primary key or unique column, and with
        ' OverwriteChanges its WHERE clause matches on that key alone.
        Dim cmdFootprintSelect As New OleDbDataAdapter("Select * from " & strFootprintTableName & " where FootPrintIndex =?", oDatabaseconn)
        cmdFootprintSelect.SelectCommand.Parameters.AddWithValue("?", If(FootPrintIndex, ""))

        Dim dstFootPrint As New DataSet()
        Dim cmdFootprintBldr As OleDbCommandBuilder = New OleDbCommandBuilder(cmdFootprintSelect)
        'Multi User Access 
        cmdFootprintBldr.ConflictOption = ConflictOption.OverwriteChanges
        cmdFootprintSelect.Fill(dstFootPrint, "FootprintTable")

        ' Rows(0) throws if no footprint has this index.
        Dim rowFootprint As DataRow = dstFootPrint.Tables("FootprintTable").Rows(0)
        Dim CavIndex As String = rowFootprint.Item("CavityIndex")
        PopulateFootprintTable(rowFootprint, FPcavity, CavIndex)
        dstFootPrint.Tables("FootprintTable").Rows(0).ItemArray = rowFootprint.ItemArray

        ' Sends the modified row back as an UPDATE keyed on the primary key, so its columns are
        ' overwritten even if another user changed them since the row was read.
        cmdFootprintSelect.Update(dstFootPrint, "FootprintTable")

        cmdFootprintSelect.Dispose()
        dstFootPrint.Dispose()

        cmdFootprintSelect = Nothing
        dstFootPrint = Nothing
    End Sub
End Class

Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports PrideLia
Imports System.IO

Partial Public Class CavityLibrary
        Inherits System.IO.IOException

    ''' <summary>
    ''' Looks up the library's table names and code, reads the cavity's index and footprint flag,
    ''' deletes the attached seal and undercut entries, then the cavity rows, then the footprint
    ''' record. The lookups must come before any delete because the later steps need their results.
    ''' </summary>
    Public Sub DeleteCavity(ByVal LibName As String, ByVal CavityName As String)
        Dim strSQL As String
        Dim strCmd As String
        Dim sCavIndex As String
        Dim bIsFootprint As Boolean
        Dim FootprintDataTable As String
        Dim CavityDataTable As String
        Dim LibCode As String
        Dim oAdapter As New System.Data.OleDb.OleDbDataAdapter("Select * from " & "LibraryNameIndex" & _
                                                       " where " & "LibraryName" & "=?", oDatabaseconn)
        ' OLE DB binds "?" placeholders by position, so the order of added parameters matters and
        ' the name given here is not used for matching.
        oAdapter.SelectCommand.Parameters.AddWithValue("LibraryName", LibName)
        Dim oDs As New System.Data.DataSet

        ' If no library has this name, the table is empty and the Rows(0) read below throws, so
        ' nothing is deleted.
        oAdapter.Fill(oDs)
        ' Item returns an Object that is converted to String on assignment, so a DBNull in any of
        ' these three columns throws before any delete runs.
        CavityDataTable = oDs.Tables(0).Rows(0).Item("CavityDataTableName")
        FootprintDataTable = oDs.Tables(0).Rows(0).Item("FootprintDataTableName") 'Footprint Library table name
        LibCode = oDs.Tables(0).Rows(0).Item("LibraryCode")
        oAdapter = Nothing
        oDs = Nothing
        Dim oCmd As OleDb.OleDbCommand

        ' Table names cannot be bound as parameters, so the table name from the index row is
        ' joined into the SQL text and only the cavity name is bound.
        strSQL = "SELECT * From " & CavityDataTable & " Where " & "CavityName" & "=?"
        oAdapter = New System.Data.OleDb.OleDbDataAdapter(strSQL, oDatabaseconn)
        oAdapter.SelectCommand.Parameters.AddWithValue("CavityName", CavityName)
        oDs = New System.Data.DataSet
        oAdapter.Fill(oDs)
        ' The index and the footprint flag come from the first matching row only, and are read now
        ' because that row is deleted below.
        sCavIndex = oDs.Tables(0).Rows(0).Item("CavityIndex")
        bIsFootprint = oDs.Tables(0).Rows(0).Item("IsFootprint")
        ' Any exception from removing the attached seal and undercut entries is passed on to the
        ' caller, so the cavity row is not deleted if that step fails.
        Try
            DeleteORingOrUnderCutsAttachedToThisCavity(LibCode, sCavIndex)
        Catch ex As Exception
            Throw
        End Try

        ' This removes every row with this cavity name, not just the first row read above.
        strSQL = "DELETE FROM " & CavityDataTable & _
                " Where " & "CavityName" & "=?"

        oCmd = New OleDb.OleDbCommand(strSQL, oDatabaseconn)
        oCmd.Parameters.AddWithValue("CavityName", CavityName)
        oCmd.ExecuteNonQuery()
        oCmd = Nothing
        ' A true footprint flag also removes the matching row from the library's footprint table,
        ' keyed by the index read earlier.
        If bIsFootprint Then       'To delete the Footprint record, for and only for a Footprint cavity
            ' The index is written into the SQL text as it stands rather than bound, so it is
            ' compared as a literal in the WHERE clause.
            strCmd = "Delete from " & FootprintDataTable & " WHERE CavityIndex= " & sCavIndex
            oCmd = New OleDb.OleDbCommand(strCmd, oDatabaseconn)
            oCmd.ExecuteNonQuery()
            oCmd = Nothing
        End If
        ' Only the second adapter and dataset reach here; the first pair was released by setting
        ' them to Nothing after the library lookup.
        oAdapter.Dispose()
        oDs.Dispose()
        oAdapter = Nothing
        oDs = Nothing
    End Sub




    ''' <summary>
    ''' Copies a cavity's values into a library table row one column at a time, most through
    ''' CheckNsetValueExistOrNot with a per-column Boolean. The footprint table name supplied by the
    ''' caller is stored in the row as well.
    ''' </summary>
    Private Sub PopulateCavityTable(ByRef oRow As System.Data.DataRow, ByVal oCavity As PrideLia.Cavity, ByVal FootprintTable As String)
        Dim i As Integer
        oRow("CavityName") = oCavity.CavityName
        oRow("CavityType") = oCavity.CavityType

        ' Indexes 0 through 12 cover thirteen circles, so i = 3 fills the columns Circle3Angle,
        ' Circle3Depth and Circle3Dia from the cavity's values for circle 3.
        For i = 0 To 12
            Call CheckNsetValueExistOrNot(oRow("Circle" & CStr(i) & "Angle"), oCavity.GetCircleAngle(CShort(i)), True)
            Call CheckNsetValueExistOrNot(oRow("Circle" & CStr(i) & "Depth"), oCavity.GetCircleDepth(CShort(i)), True)
            Call CheckNsetValueExistOrNot(oRow("Circle" & CStr(i) & "Dia"), oCavity.GetCircleDia(CShort(i)), True)
        Next

        Call CheckNsetValueExistOrNot(oRow("ORing1CavityDia"), oCavity.ORing1CavityDia, False)
        Call CheckNsetValueExistOrNot(oRow("ORing2CavityDia"), oCavity.ORing2CavityDia, False)
        Call CheckNsetValueExistOrNot(oRow("ORing3CavityDia"), oCavity.ORing3CavityDia, False)
        Call CheckNsetValueExistOrNot(oRow("ORing4CavityDia"), oCavity.ORing4CavityDia, False)
        Call CheckNsetValueExistOrNot(oRow("ORing5CavityDia"), oCavity.ORing5CavityDia, False)
        Call CheckNsetValueExistOrNot(oRow("ORing6CavityDia"), oCavity.ORing6CavityDia, False)
        Call CheckNsetValueExistOrNot(oRow("ORing7CavityDia"), oCavity.ORing7CavityDia, False)
        Call CheckNsetValueExistOrNot(oRow("ORing8CavityDia"), oCavity.ORing8CavityDia, False)
        Call CheckNsetValueExistOrNot(oRow("ORing9CavityDia"), oCavity.ORing9CavityDia, False)
        Call CheckNsetValueExistOrNot(oRow("ORing10CavityDia"), oCavity.ORing10CavityDia, False)
        Call CheckNsetValueExistOrNot(oRow("ORing1Depth"), oCavity.ORing1Depth, True)
        Call CheckNsetValueExistOrNot(oRow("ORing2Depth"), oCavity.ORing2Depth, True)
        Call CheckNsetValueExistOrNot(oRow("ORing3Depth"), oCavity.ORing3Depth, True)
        Call CheckNsetValueExistOrNot(oRow("ORing4Depth"), oCavity.ORing4Depth, True)
        Call CheckNsetValueExistOrNot(oRow("ORing5Depth"), oCavity.ORing5Depth, True)
        Call CheckNsetValueExistOrNot(oRow("ORing6Depth"), oCavity.ORing6Depth, True)
        Call CheckNsetValueExistOrNot(oRow("ORing7Depth"), oCavity.ORing7Depth, True)
        Call CheckNsetValueExistOrNot(oRow("ORing8Depth"), oCavity.ORing8Depth, True)
        Call CheckNsetValueExistOrNot(oRow("ORing9Depth"), oCavity.ORing9Depth, True)
        Call CheckNsetValueExistOrNot(oRow("ORing10Depth"), oCavity.ORing10Depth, True)
        Call CheckNsetValueExistOrNot(oRow("ORing1Width"), oCavity.ORing1Width, False)
        Call CheckNsetValueExistOrNot(oRow("ORing2Width"), oCavity.ORing2Width, False)
        Call CheckNsetValueExistOrNot(oRow("ORing3Width"), oCavity.ORing3Width, False)
        Call CheckNsetValueExistOrNot(oRow("ORing4Width"), oCavity.ORing4Width, False)
        Call CheckNsetValueExistOrNot(oRow("ORing5Width"), oCavity.ORing5Width, False)
        Call CheckNsetValueExistOrNot(oRow("ORing6Width"), oCavity.ORing6Width, False)
        Call CheckNsetValueExistOrNot(oRow("ORing7Width"), oCavity.ORing7Width, False)
        Call CheckNsetValueExistOrNot(oRow("ORing8Width"), oCavity.ORing8Width, False)
        Call CheckNsetValueExistOrNot(oRow("ORing9Width"), oCavity.ORing9Width, False)
        Call CheckNsetValueExistOrNot(oRow("ORing10Width"), oCavity.ORing10Width, False)
        oRow("IsSunCavity") = oCavity.IsSunCavity
        Call CheckNsetValueExistOrNot(oRow("LSMinDepth"), oCavity.MinLSDepth, True)
        Call CheckNsetValueExistOrNot(oRow("Step0Dia"), oCavity.Step0Dia, False)
        Call CheckNsetValueExistOrNot(oRow("Step0Depth"), oCavity.Step0Depth, True)
        Call CheckNsetValueExistOrNot(oRow("Step0Angle"), oCavity.Step0Angle, True)
        Call CheckNsetValueExistOrNot(oRow("LSCircleNumber"), oCavity.LSCircleNumber, True)
        ' The first thread set goes to the unsuffixed columns and the second set goes to the
        ' columns ending in 1, so ThreadSize2 lands in ThreadSize1.
        Call CheckNsetValueExistOrNot(oRow("ThreadSize"), oCavity.ThreadSize1, False)
        Call CheckNsetValueExistOrNot(oRow("ThreadPitch"), oCavity.ThreadPitch1, False)
        Call CheckNsetValueExistOrNot(oRow("ThreadCircle"), oCavity.ThreadCircle1, False)
        Call CheckNsetValueExistOrNot(oRow("ThreadClass"), oCavity.ThreadClass1, False)
        Call CheckNsetValueExistOrNot(oRow("ThreadSize1"), oCavity.ThreadSize2, False)
        Call CheckNsetValueExistOrNot(oRow("ThreadPitch1"), oCavity.ThreadPitch2, False)
        Call CheckNsetValueExistOrNot(oRow("ThreadCircle1"), oCavity.ThreadCircle2, True)
        Call CheckNsetValueExistOrNot(oRow("ThreadClass1"), oCavity.ThreadClass2, False)
        Call CheckNsetValueExistOrNot(oRow("NumberofPorts"), oCavity.NumberOfPorts, True)
        ' Ports are numbered 1 to 6, so i = 2 fills Port2ConnectingCavity, Port2Depth and
        ' Port2Diameter.
        For i = 1 To 6
            Call CheckNsetValueExistOrNot(oRow("Port" & CStr(i) & "ConnectingCavity"), oCavity.GetPortConnectingCavity(CShort(i)), False)
            Call CheckNsetValueExistOrNot(oRow("Port" & CStr(i) & "Depth"), oCavity.GetPortDepth(CShort(i)), True)
            Call CheckNsetValueExistOrNot(oRow("Port" & CStr(i) & "Diameter"), oCavity.GetPortDia(CShort(i)), False)
        Next
        Call CheckNsetValueExistOrNot(oRow("PlugHeadHeight"), oCavity.PlugHeadHeight, True)
        Call CheckNsetValueExistOrNot(oRow("InsertionDepth"), oCavity.InsertionDepth, True)
        Call CheckNsetValueExistOrNot(oRow("MaxPressure"), oCavity.MaxPressure, False)
        ' Machining steps are numbered 1 to 7, and each step fills four columns, such as
        ' MachineDepth1 through MachineTool1 for i = 1.
        For i = 1 To 7
            Call CheckNsetValueExistOrNot(oRow("MachineDepth" & CStr(i)), oCavity.GetMachineDepth(CShort(i)), False)
            Call CheckNsetValueExistOrNot(oRow("MachineDia" & CStr(i)), oCavity.GetMachineDia(CShort(i)), False)
            Call CheckNsetValueExistOrNot(oRow("MachineOperation" & CStr(i)), oCavity.GetMachineOperation(CShort(i)), False)
            Call CheckNsetValueExistOrNot(oRow("MachineTool" & CStr(i)), oCavity.GetMachineTool(CShort(i)), False)
        Next
        Call CheckNsetValueExistOrNot(oRow("FootPrintOEMName"), oCavity.FootPrintOEMName, False)
        Call CheckNsetValueExistOrNot(oRow("IsFootPrint"), oCavity.IsFootPrint, False)
        Call CheckNsetValueExistOrNot(oRow("PlugPort"), oCavity.PlugPort, False)
        ' This assignment runs after the helper call above, so the value left in PlugPort is "1"
        ' or "0" from IsConstructionPort, whatever PlugPort held.
        If oCavity.IsConstructionPort Then
            oRow("PlugPort") = CStr(1)
        Else
            oRow("PlugPort") = CStr(0)
        End If
        Call CheckNsetValueExistOrNot(oRow("PortApplicationName"), oCavity.PortApplicationName, False)
        Call CheckNsetValueExistOrNot(oRow("MaxCircle12Dia"), oCavity.MaxCircle12Dia, False)

        ' The flag is written as the text "True" or "False" first, and then the helper is called
        ' for the same column with the Boolean value.
        If oCavity.IsDimensionedFromThisCav Then
            oRow("IsDimensionedFromThisCav") = "True"
        Else
            oRow("IsDimensionedFromThisCav") = "False"
        End If
        Call CheckNsetValueExistOrNot(oRow("IsDimensionedFromThisCav"), oCavity.IsDimensionedFromThisCav, False)
        Call CheckNsetValueExistOrNot(oRow("Comments"), oCavity.Comments, False)
        ' Each row records which footprint table it belongs to, taken from the caller's argument
        ' rather than from the cavity.
        Call CheckNsetValueExistOrNot(oRow("FootprintDataTable"), FootprintTable, False)
    End Sub


End Class

' Collects the cavities from one library that fit within a parent drill diameter. It first
' resolves the library's cavity table through LibraryNameIndex, then queries that table.
' TempDataRow is a plain holder pairing a cavity name and type with its library name.
Imports System.IO
Imports System.Data
Imports System.Data.OleDb


Partial Public Class CavityLibrary
    Inherits System.IO.IOException

    ''' <summary>
    ''' Adds Port cavities, and CV cavities with one or two ports, whose Circle0Dia is at most
    ''' ParentCavityDrillDia, ordered by name. Any exception is swallowed, so oCavityDict keeps
    ''' whatever was added before the failure.
    ''' </summary>
    Public Sub PopulateOrificeList(ByVal LibraryName As String, ByVal ParentCavityDrillDia As Double, ByRef oCavityDict As Dictionary(Of String, String))
        Try

            Dim Adapter As New OleDbDataAdapter("Select CavityDataTableName from LibraryNameIndex where LibraryName = ?", oDatabaseconn)
            Adapter.SelectCommand.Parameters.AddWithValue("LibraryName", If(LibraryName, String.Empty))
            Dim oDataset As New DataSet
            Adapter.Fill(oDataset)
            ' Throws when the library name is not found; the catch below then leaves the
            ' dictionary unchanged.
            Dim LibraryTableName As String = oDataset.Tables(0).Rows(0).Item(0)
            oDataset.Dispose()
            Adapter.Dispose()
            Adapter = Nothing : oDataset = Nothing

            oDataset = New DataSet
            ' Invariant culture keeps "." as the decimal mark in the SQL text, so 12.5 is written
            ' as 12.5 and not as 12,5.
            Adapter = New OleDbDataAdapter("Select CavityName, CavityType From " + LibraryTableName + " where (CavityType = 'Port' Or (CavityType = 'CV' and (NumberofPorts = 1 Or NumberOfPorts = 2))) And Convert(decimal(10,3), [Circle0Dia]) <=" _
                                           + ParentCavityDrillDia.ToString(System.Globalization.CultureInfo.InvariantCulture) + " order by CavityName", oDatabaseconn)

            Adapter.Fill(oDataset)


            For Each dt As DataTable In oDataset.Tables
                For Each dr As DataRow In dt.Rows
                    ' Add throws on a cavity name already present in the dictionary, which ends
                    ' the loop early.
                    oCavityDict.Add(dr.Item("CavityName").ToString, dr.Item("CavityType").ToString)
                Next
            Next

            oDataset.Dispose()
            Adapter.Dispose()
            Adapter = Nothing : oDataset = Nothing
        Catch ex As Exception

        End Try
    End Sub
End Class

Public Class TempDataRow
    Public Property Name As String = String.Empty
    Public Property CavityType As String = String.Empty
    Public Property LibraryName As String = String.Empty

    Public Sub New(_Name As String, _CavityType As String, _LibraryName As String)
        Name = _Name
        CavityType = _CavityType
        LibraryName = _LibraryName
    End Sub
End Class

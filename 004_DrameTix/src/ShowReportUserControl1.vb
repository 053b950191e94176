''' <summary>
''' The net-list report of the schematic check: a ShowReportUserControl showing its first three
''' columns, net name, connected cavities/ports and pressure.
''' </summary>
Public Class ShowReportUserControl1
    Inherits ShowReportUserControl

    Public Overloads Sub PopulateGrid(ByVal NetName As String, ByVal NetListString As String, ByVal NetPressure As String)
        MyBase.PopulateGrid(NetName, NetListString, NetPressure, Nothing, Nothing, Nothing, Nothing, Nothing)
        For col As Integer = 3 To ShowReportDatagrid.Columns.Count - 1
            ShowReportDatagrid.Columns(col).Visible = False
        Next
    End Sub

End Class

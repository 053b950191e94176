''' <summary>
''' Lets the user choose one symbol when a model code or part number matches several library
''' symbols: the matches (the SymbolName column of the library rows) are listed, OK takes the
''' selected one, Cancel or closing takes none.
''' </summary>
Public Class FSelectSymbol
    Inherits Form

    Private Shared resManager As VestLocalization.ResManager
    Private ReadOnly LstSymbols As New ListBox With {.Dock = DockStyle.Fill, .Name = "LstSymbols"}
    Private ReadOnly ButtOK As New Button With {.Dock = DockStyle.Bottom, .Name = "ButtOK"}
    Private strSelectedDrawingName As String = String.Empty

    ''' <summary>Must be called before the constructor, which reads the texts from it.</summary>
    Public Shared Sub SetResourceManager(ByVal oResourceManager As VestLocalization.ResManager)
        resManager = oResourceManager
    End Sub

    Public Sub New(ByVal SymbolsTable As DataTable, ByVal ModelCode As String, ByVal IsSearchByModelCode As Boolean)
        Text = resManager.GetString("SelectSymbol") & " - " & resManager.GetString(If(IsSearchByModelCode, "ModelCode", "PartNumber")) & " " & ModelCode
        ButtOK.Text = resManager.GetString("OK")
        For Each oRow As DataRow In SymbolsTable.Rows
            LstSymbols.Items.Add(oRow("SymbolName").ToString)
        Next
        If LstSymbols.Items.Count > 0 Then LstSymbols.SelectedIndex = 0
        Controls.Add(LstSymbols)
        Controls.Add(ButtOK)
        AcceptButton = ButtOK
        StartPosition = FormStartPosition.CenterScreen
        AddHandler ButtOK.Click, AddressOf ButtOK_Click
    End Sub

    Private Sub ButtOK_Click(ByVal sender As Object, ByVal e As EventArgs)
        If LstSymbols.SelectedItem IsNot Nothing Then strSelectedDrawingName = LstSymbols.SelectedItem.ToString
        Close()
    End Sub

    ''' <summary>The chosen symbol's name, or an empty string when none was chosen.</summary>
    Public Function SelectedDrawingName() As String
        Return strSelectedDrawingName
    End Function
End Class

Partial Friend Class FAddSymbol

    ''' <summary>Starts on the first symbol type, with the component type asked only for components.</summary>
    Private Sub FAddSymbol_Load(ByVal sender As Object, ByVal e As EventArgs)
        If ComboSymbolType.Items.Count > 0 Then ComboSymbolType.SelectedIndex = 0
        ComboSymbolType_SelectedIndexChanged(ComboSymbolType, EventArgs.Empty)
    End Sub

    Private Sub ComboSymbolType_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)
        ComboCompType.Enabled = Not SubSystem
        chkStackable.Enabled = Not SubSystem
    End Sub

    Private Sub cmdOk_Click(ByVal sender As Object, ByVal e As EventArgs)
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

End Class

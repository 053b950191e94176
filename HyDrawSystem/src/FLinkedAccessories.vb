''' <summary>
''' Shows the accessories the component library links to a model (all checked) when a symbol is
''' inserted or its model is fetched; the ones the user unchecks are taken out of the set. Cancel
''' keeps none. With bSilent the set is kept whole without asking.
''' </summary>
Public Class FLinkedAccessories
    Inherits Form

    Private ReadOnly lstAccessories As New CheckedListBox With {.Dock = DockStyle.Fill, .CheckOnClick = True, .DisplayMember = "ComponentType"}

    Public Sub New()
        Text = "Linked Accessories"
        StartPosition = FormStartPosition.CenterParent
        Width = 400
        Height = 320
        Dim oButtons As New Panel With {.Dock = DockStyle.Bottom, .Height = 30}
        Dim butOK As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Dock = DockStyle.Right}
        Dim butCancel As New Button With {.Text = "Cancel", .DialogResult = DialogResult.Cancel, .Dock = DockStyle.Right}
        oButtons.Controls.Add(butOK)
        oButtons.Controls.Add(butCancel)
        Controls.Add(lstAccessories)
        Controls.Add(oButtons)
        AcceptButton = butOK
        CancelButton = butCancel
    End Sub

    ''' <summary>Lets the user choose which of the model's linked accessories to keep in oAccessories.</summary>
    Public Sub SelectLinkedAccessories(ByRef oAccessories As Accessories, ByVal ModelCode As String, ByVal Application As String, ByVal UnitType As Utilities.EnumUnitType, ByVal bSilent As Boolean)
        If bSilent OrElse oAccessories Is Nothing OrElse oAccessories.Count = 0 Then Return
        Text = ModelCode
        lstAccessories.Items.Clear()
        For Each oAccessory As Accessory In oAccessories
            lstAccessories.Items.Add(oAccessory, True)
        Next
        If ShowDialog() <> DialogResult.OK Then
            oAccessories.Clear()
            Return
        End If
        For i As Integer = 0 To lstAccessories.Items.Count - 1
            If Not lstAccessories.GetItemChecked(i) Then oAccessories.Remove(DirectCast(lstAccessories.Items(i), Accessory))
        Next
    End Sub
End Class

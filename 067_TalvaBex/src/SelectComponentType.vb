''' <summary>
''' Picks a component type of the application from the library (accessory types when IsAccessory
''' is set), in the list dialog of SelectProperty; SelectedItem is the type picked.
''' </summary>
Public Class SelectComponentType
    Inherits SelectProperty

    Public Sub New(ByVal ApplicationID As Integer, ByVal IsAccessory As Boolean)
        MyBase.New()
        Text = "Select Component Type"
        Using oData As New ComponentData
            Dim oTypes As DataTable = If(IsAccessory, oData.GetComponentTypeAcce(ApplicationID), oData.GetComponentTypes(ApplicationID, False))
            For Each oRow As DataRow In oTypes.Rows
                ListBox1.Items.Add(oRow("ComponentType").ToString)
            Next
        End Using
    End Sub

    Public ReadOnly Property SelectedItem As String
        Get
            Return ListBox1.Text
        End Get
    End Property
End Class

''' <summary>The online data subscription is missing or expired: OK searches anyway, Cancel stops.</summary>
Public Class SubscriptionExpired
    Inherits Form

    Public Sub New()
        Text = "HyDraw Online Data"
        FormBorderStyle = FormBorderStyle.FixedDialog
        ClientSize = New Size(360, 110)
        Dim oMessage As New Label With {.Text = "Your subscription to the online component data is not active.", .Location = New Point(12, 12), .Size = New Size(336, 50)}
        Dim oOK As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Location = New Point(192, 72)}
        Dim oCancel As New Button With {.Text = "Cancel", .DialogResult = DialogResult.Cancel, .Location = New Point(276, 72)}
        Controls.AddRange(New Control() {oMessage, oOK, oCancel})
        AcceptButton = oOK
        CancelButton = oCancel
    End Sub
End Class

''' <summary>The online data subscription of the licence: its start and expiry dates.</summary>
Public Class SubscriptionDetails
    Inherits Form

    Public Sub New(ByVal StartDate As DateTime, ByVal ExpiryDate As DateTime, ByVal SerialNo As String, ByVal Version As String)
        Text = "Subscription Details"
        FormBorderStyle = FormBorderStyle.FixedDialog
        ClientSize = New Size(360, 130)
        Dim oDetails As New Label With {.Location = New Point(12, 12), .Size = New Size(336, 70),
            .Text = String.Format("Serial number: {0}{4}Version: {1}{4}Start date: {2:d}{4}Expiry date: {3:d}", SerialNo, Version, StartDate, ExpiryDate, Environment.NewLine)}
        Dim oOK As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Location = New Point(276, 92)}
        Controls.AddRange(New Control() {oDetails, oOK})
        AcceptButton = oOK
    End Sub
End Class

Imports VestLocalization

''' <summary>
''' Asks for the name of a new list format (ListsCtl, "Add" on a list node). OK returns the typed
''' name in FormatName; Cancel leaves it empty.
''' </summary>
Public Class FAddNewListFormat
    Inherits System.Windows.Forms.Form

    Protected Shared resManager As ResManager
    Friend WithEvents TxtFormatName As New TextBox With {.Dock = DockStyle.Top}
    Friend WithEvents OK_Button As New Button With {.Name = "OK", .DialogResult = DialogResult.OK}
    Friend WithEvents Cancel_Button As New Button With {.Name = "Cancel", .DialogResult = DialogResult.Cancel}

    Public Shared Sub SetResourceManager(ByVal oResourceManager As ResManager)
        resManager = oResourceManager
    End Sub

    Public Sub New()
        Dim panelButtons As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .FlowDirection = FlowDirection.RightToLeft, .AutoSize = True}
        panelButtons.Controls.AddRange(New Control() {Cancel_Button, OK_Button})
        Controls.Add(panelButtons)
        Controls.Add(TxtFormatName)
        ClientSize = New Size(300, 70)
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        StartPosition = FormStartPosition.CenterParent
        AcceptButton = OK_Button
        CancelButton = Cancel_Button
        Text = resManager.GetString("EnterFormatName")
        OK_Button.Text = resManager.GetString("OK")
        Cancel_Button.Text = resManager.GetString("Cancel")
    End Sub

    ''' <summary>The name typed, trimmed; empty unless the dialog closed with OK.</summary>
    Public ReadOnly Property FormatName As String
        Get
            If DialogResult <> DialogResult.OK Then Return String.Empty
            Return TxtFormatName.Text.Trim()
        End Get
    End Property
End Class

''' <summary>The same dialog for renaming a list format: it opens on the current name.</summary>
Public Class FEditListFormatName
    Inherits FAddNewListFormat

    Public Sub New(ByVal CurrentName As String)
        TxtFormatName.Text = CurrentName
    End Sub
End Class

Imports VestLocalization

''' <summary>
''' Lets the user pick one component property of the library (used by the ERP settings page to map
''' a spreadsheet column onto a property). The list shows display names; OK returns the chosen
''' property's internal and display name, and Nothing when no property is chosen.
''' </summary>
Public Class FProperties
    Inherits System.Windows.Forms.Form

    Private Shared resManager As ResManager
    Friend WithEvents LstProperties As New ListBox With {.Dock = DockStyle.Fill, .IntegralHeight = False}
    Friend WithEvents OK_Button As New Button With {.Name = "OK", .DialogResult = DialogResult.OK}
    Friend WithEvents Cancel_Button As New Button With {.Name = "Cancel", .DialogResult = DialogResult.Cancel}

    Public Shared Sub SetResourceManager(ByVal oResourceManager As ResManager)
        resManager = oResourceManager
    End Sub

    Public Sub New()
        Dim panelButtons As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .FlowDirection = FlowDirection.RightToLeft, .AutoSize = True}
        panelButtons.Controls.AddRange(New Control() {Cancel_Button, OK_Button})
        Controls.Add(LstProperties)
        Controls.Add(panelButtons)
        Size = New Size(320, 400)
        FormBorderStyle = FormBorderStyle.SizableToolWindow
        StartPosition = FormStartPosition.CenterParent
        AcceptButton = OK_Button
        CancelButton = Cancel_Button
        Text = resManager.GetString("Properties")
        OK_Button.Text = resManager.GetString("OK")
        Cancel_Button.Text = resManager.GetString("Cancel")
        Dim oProperties As DataTable = CommonFunc.GetComponentDataObject().GetProperties()
        ' The model's own columns (the ERP key ModelCode or PartNumber among them) come first, named as the library names them.
        For Each sName As String In {"PartNumber", "BaseModel", "Manufacturer", "ModelCode"}
            Dim oRow As DataRow = oProperties.NewRow()
            oRow("InternalName") = sName
            oRow("DisplayName") = sName
            oProperties.Rows.InsertAt(oRow, 0)
        Next
        LstProperties.DataSource = oProperties
        LstProperties.DisplayMember = "DisplayName"
        LstProperties.ValueMember = "InternalName"
    End Sub

    Public Function selectedProperty() As String
        If LstProperties.SelectedIndex < 0 Then Return Nothing
        Return CStr(LstProperties.SelectedValue)
    End Function

    Public Function SelectedDisplayName() As String
        If LstProperties.SelectedIndex < 0 Then Return Nothing
        Return LstProperties.GetItemText(LstProperties.SelectedItem)
    End Function
End Class

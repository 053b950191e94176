Imports HyDrawCAD2024_Utility

''' <summary>
''' The pump-motor adaptor dialog of the property manager: lists the library's adaptors that fit the
''' pump mount and motor frame size found beside the adaptor symbol and whose flange-to-flange
''' length covers both shafts, and on OK writes the chosen adaptor's columns into the component's
''' model data. SetResourceManager must be called before the dialog is created.
''' </summary>
Public Class PumpMotorAdaptor
    Inherits System.Windows.Forms.Form

    Private Shared resManager As VestLocalization.ResManager
    Private ReadOnly GridAdaptors As New DataGridView With {.Dock = DockStyle.Fill, .ReadOnly = True, .AllowUserToAddRows = False, .MultiSelect = False, .SelectionMode = DataGridViewSelectionMode.FullRowSelect}
    Private ReadOnly ButOK As New Button With {.Text = "OK", .DialogResult = Windows.Forms.DialogResult.OK, .Dock = DockStyle.Right}
    Private ReadOnly ButCancel As New Button With {.Text = "Cancel", .DialogResult = Windows.Forms.DialogResult.Cancel, .Dock = DockStyle.Right}

    Public Shared Sub SetResourceManager(ByVal oResourceManager As VestLocalization.ResManager)
        resManager = oResourceManager
    End Sub

    Public Sub New()
        Dim oButtons As New Panel With {.Dock = DockStyle.Bottom, .Height = 28}
        oButtons.Controls.AddRange({ButCancel, ButOK})
        Controls.Add(GridAdaptors)
        Controls.Add(oButtons)
        AcceptButton = ButOK
        CancelButton = ButCancel
        Text = resManager.GetString("SelectFromLibrary")
        StartPosition = FormStartPosition.CenterParent
    End Sub

    ''' <summary>
    ''' Shows the fitting adaptors and puts the chosen one's values into Modeldata. Returns False
    ''' when none fits or on Cancel, leaving Modeldata unchanged. The adaptors come from the
    ''' library, so IsCLModel stays False and no catalogue item is returned.
    ''' </summary>
    Public Function getpumpmotordata(ByVal ComponentType As String, ByVal HyDrawSerialNumber As String, ByVal Modeldata As HyDrawSystem.ModelData,
                                     ByVal UnitType As Settings.EnumUnitType, ByVal ApplicationType As String, ByVal PumpMount As String,
                                     ByVal FrameSize As String, ByVal MotorShaftLength As Double, ByVal PumpShaftLength As Double,
                                     ByVal IsEvalVersion As Boolean, ByRef IsCLModel As Boolean, ByRef CatalogueItem As HyDrawSystem.LinkedDocument) As Boolean
        IsCLModel = False
        Dim oAdaptors As DataTable = New ComponentData().SelectPumpMotorAdaptor(MotorShaftLength + PumpShaftLength, FrameSize, PumpMount, GetHyDrawGentData().GetApplicationID(ApplicationType), UnitType)
        If oAdaptors Is Nothing OrElse oAdaptors.Rows.Count = 0 Then
            MsgBox(resManager.GetString("NoDataFound"), MsgBoxStyle.OkOnly, Text)
            Return False
        End If
        GridAdaptors.DataSource = oAdaptors
        If Autodesk.AutoCAD.ApplicationServices.Application.ShowModalDialog(Me) <> Windows.Forms.DialogResult.OK OrElse GridAdaptors.CurrentRow Is Nothing Then Return False
        Dim oRow As DataRow = CType(GridAdaptors.CurrentRow.DataBoundItem, DataRowView).Row
        For Each oColumn As DataColumn In oAdaptors.Columns
            If Modeldata.PropertyExists(oColumn.ColumnName) Then
                Modeldata.Item(oColumn.ColumnName).Value = oRow(oColumn).ToString
            Else
                Modeldata.AddProperty(New HyDrawSystem.PropertySpec(oColumn.ColumnName, oColumn.ColumnName, oRow(oColumn).ToString))
            End If
        Next
        Return True
    End Function
End Class

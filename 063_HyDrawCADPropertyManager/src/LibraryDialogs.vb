Imports System.IO
Imports HyDrawSystem
Imports TalvaBex
Imports VestLocalization

Namespace Global.HyDrawCAD_PropertyManager

''' <summary>
''' What the property manager's small dialogs share: the string table they take through
''' SetResourceManager, OK and Cancel buttons, and a body the subclass fills.
''' </summary>
Public MustInherit Class PropertyManagerDialog
    Inherits Form

    Protected Shared resManager As ResManager
    Protected ReadOnly butOK As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Dock = DockStyle.Right}
    Protected ReadOnly butCancel As New Button With {.Text = "Cancel", .DialogResult = DialogResult.Cancel, .Dock = DockStyle.Right}

    Public Shared Sub SetResourceManager(ByVal oResourceManager As ResManager)
        resManager = oResourceManager
    End Sub

    Protected Sub New(ByVal title As String, ByVal body As Control)
        Text = If(resManager Is Nothing, title, resManager.GetString(title))
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterParent
        MinimizeBox = False
        MaximizeBox = False
        Width = 420
        Height = 360
        Dim oButtons As New Panel With {.Dock = DockStyle.Bottom, .Height = 30}
        oButtons.Controls.Add(butOK)
        oButtons.Controls.Add(butCancel)
        body.Dock = DockStyle.Fill
        Controls.Add(body)
        Controls.Add(oButtons)
        AcceptButton = butOK
        CancelButton = butCancel
    End Sub
End Class

''' <summary>A list of values from the component library; SelectedItem is the one chosen with OK.</summary>
Public MustInherit Class SelectValueDialog
    Inherits PropertyManagerDialog

    Protected ReadOnly lsbValues As New ListBox With {.Sorted = True}

    Protected Sub New(ByVal title As String)
        MyBase.New(title, New Panel)
        Controls(0).Controls.Add(lsbValues)
        lsbValues.Dock = DockStyle.Fill
        AddHandler lsbValues.DoubleClick, Sub(s, e) If lsbValues.SelectedItem IsNot Nothing Then DialogResult = DialogResult.OK
    End Sub

    Public ReadOnly Property SelectedItem As String
        Get
            Return If(lsbValues.SelectedItem, String.Empty).ToString()
        End Get
    End Property

    ''' <summary>Lists the first column of the table's rows, each value once.</summary>
    Protected Sub ShowValues(ByVal oTable As DataTable)
        lsbValues.Items.Clear()
        If oTable Is Nothing OrElse oTable.Columns.Count = 0 Then Return
        For Each oRow As DataRow In oTable.Rows
            Dim value As String = oRow(0).ToString()
            If value <> String.Empty AndAlso Not lsbValues.Items.Contains(value) Then lsbValues.Items.Add(value)
        Next
    End Sub
End Class

''' <summary>The manufacturers of the component library.</summary>
Public Class SelectManufacturer
    Inherits SelectValueDialog

    Public Sub New()
        MyBase.New("SelectManufacturer")
        Dim oData As New ComponentData
        ShowValues(oData.GetManufacturers())
        oData.Dispose()
    End Sub
End Class

''' <summary>The values of a property's master table (the library table named as the property).</summary>
Public Class SelectFromMasterList
    Inherits SelectValueDialog

    Public Sub New(ByVal internalName As String)
        MyBase.New(internalName)
        Dim oData As New ComponentData
        ShowValues(oData.GetTableData(internalName))
        oData.Dispose()
    End Sub
End Class

''' <summary>Picks a file to link: its path, typed or browsed for.</summary>
Public MustInherit Class LinkFileDialog
    Inherits PropertyManagerDialog

    Private ReadOnly txtFile As New TextBox With {.Dock = DockStyle.Top}

    Protected Sub New(ByVal title As String, ByVal filter As String)
        MyBase.New(title, New Panel)
        Height = 120
        Dim butBrowse As New Button With {.Text = "...", .Dock = DockStyle.Right, .Width = 30}
        AddHandler butBrowse.Click,
            Sub(s, e)
                Using oOpen As New OpenFileDialog With {.Filter = filter}
                    If oOpen.ShowDialog(Me) = DialogResult.OK Then txtFile.Text = oOpen.FileName
                End Using
            End Sub
        Controls(0).Controls.Add(txtFile)
        Controls(0).Controls.Add(butBrowse)
        AddHandler FormClosing, Sub(s, e) If DialogResult = DialogResult.OK AndAlso Not File.Exists(SelectedFileName) Then e.Cancel = True
    End Sub

    Public ReadOnly Property SelectedFileName As String
        Get
            Return txtFile.Text.Trim()
        End Get
    End Property
End Class

''' <summary>Links a CAD drawing to a symbol.</summary>
Public Class fLinkCADFile
    Inherits LinkFileDialog

    Public Sub New()
        MyBase.New("LinkCADFile", "CAD files (*.dwg)|*.dwg|All files (*.*)|*.*")
    End Sub

    Public ReadOnly Property SelectedCADFile As LinkedDocument
        Get
            If SelectedFileName = String.Empty Then Return Nothing
            Return New LinkedDocument With {.FileName = Path.GetFileName(SelectedFileName), .FolderPath = Path.GetDirectoryName(SelectedFileName)}
        End Get
    End Property
End Class

''' <summary>Links a document (data sheet, manual) to a symbol.</summary>
Public Class FLinkDocument
    Inherits LinkFileDialog

    Public Sub New()
        MyBase.New("LinkDocument", "All files (*.*)|*.*")
    End Sub
End Class

''' <summary>
''' Adds a library accessory to a set of accessories through the library's accessory dialog
''' (TalvaBex FAccessory); GetAddedAccessory is the one added last.
''' </summary>
Public Class SelectNewAccessory

    Private oAdded As Accessory

    Public Shared Sub SetResourceManager(ByVal oResourceManager As ResManager)
        PropertyManagerDialog.SetResourceManager(oResourceManager)
    End Sub

    Public Function SelectAccessory(ByVal oAccessories As Accessories, ByVal application As String) As Boolean
        Dim oNew As New Accessories
        If Not New FAccessory().SelectComponent(oAccessories, String.Empty, application, objsettingsutilty.DrawingUnit, oNew) OrElse oNew.Count = 0 Then Return False
        oAdded = oNew(oNew.Count - 1)
        Return True
    End Function

    Public Function GetAddedAccessory() As Accessory
        Return oAdded
    End Function
End Class

''' <summary>
''' Edits the item IDs of a symbol's accessories. With OK the form's Tag is set, so the property
''' manager handles the changes, and each changed ID is reported to the active system.
''' </summary>
Public Class FManageAccessories
    Inherits PropertyManagerDialog

    Private ReadOnly dgvAccessories As New DataGridView With {.AllowUserToAddRows = False, .AllowUserToDeleteRows = False, .RowHeadersVisible = False}

    Public Sub New(ByVal oSymbol As ComponentBase)
        MyBase.New("ManageAccessories", New Panel)
        Controls(0).Controls.Add(dgvAccessories)
        dgvAccessories.Dock = DockStyle.Fill
        dgvAccessories.Columns.Add("NameID", "Name ID")
        dgvAccessories.Columns.Add("ComponentType", "Component Type")
        dgvAccessories.Columns.Add("ItemID", "Item ID")
        dgvAccessories.Columns(0).ReadOnly = True
        dgvAccessories.Columns(1).ReadOnly = True
        For Each oAccessory As Accessory In oSymbol.Accessories
            dgvAccessories.Rows.Add(oAccessory.NameID, oAccessory.ComponentType, oAccessory.ItemID.Value)
        Next
        AddHandler butOK.Click, Sub(s, e) Apply(oSymbol)
    End Sub

    Private Sub Apply(ByVal oSymbol As ComponentBase)
        Tag = True
        Dim oSystem As HyDSystem = HyDrawCAD_ObjectsManager.HyDrawObjectsManager.ActiveHydrawSystem
        For i As Integer = 0 To dgvAccessories.Rows.Count - 1
            Dim oAccessory As Accessory = oSymbol.Accessories(i)
            Dim newValue As String = If(dgvAccessories.Rows(i).Cells(2).Value, String.Empty).ToString()
            Dim oldValue As Object = oAccessory.ItemID.Value
            If newValue = If(oldValue, String.Empty).ToString() Then Continue For
            oAccessory.ItemID.Value = newValue
            If oSystem IsNot Nothing Then oSystem.NotifyAccessoryChanged(oSymbol, oAccessory, oAccessory.ItemID, oldValue)
        Next
    End Sub
End Class

''' <summary>
''' Fills a port's model data from the library's port sizes: the user picks a port type and a
''' size row, and each column of that row sets the port property of the same name.
''' </summary>
Public Class FetchPortFromLibrary
    Inherits PropertyManagerDialog

    Private ReadOnly cmbPortType As New ComboBox With {.Dock = DockStyle.Top, .DropDownStyle = ComboBoxStyle.DropDownList}
    Private ReadOnly dgvSizes As New DataGridView With {.Dock = DockStyle.Fill, .ReadOnly = True, .AllowUserToAddRows = False, .SelectionMode = DataGridViewSelectionMode.FullRowSelect, .MultiSelect = False}

    Public Sub New(ByVal oPort As Port, ByVal oGrid As HyDrawPropertyGrid, ByVal unitType As Utilities.EnumUnitType)
        MyBase.New("FetchPortFromLibrary", New Panel)
        Controls(0).Controls.Add(dgvSizes)
        Controls(0).Controls.Add(cmbPortType)
        Dim oPortData As New ExternalPortData
        Dim oTypes As DataTable = oPortData.GetPortType()
        If oTypes IsNot Nothing Then
            For Each oRow As DataRow In oTypes.Rows
                cmbPortType.Items.Add(oRow(0).ToString())
            Next
        End If
        AddHandler cmbPortType.SelectedIndexChanged, Sub(s, e) dgvSizes.DataSource = oPortData.GetPortSizeForPortType(cmbPortType.Text, unitType)
        AddHandler butOK.Click,
            Sub(s, e)
                If dgvSizes.CurrentRow Is Nothing Then Return
                Dim oRow As DataRowView = TryCast(dgvSizes.CurrentRow.DataBoundItem, DataRowView)
                If oRow Is Nothing Then Return
                For Each oColumn As DataColumn In oRow.Row.Table.Columns
                    If oPort.ModelData.PropertyExists(oColumn.ColumnName) Then oPort.ModelData(oColumn.ColumnName).Value = oRow(oColumn.ColumnName).ToString()
                Next
                oGrid.SelectedObject = oPort
            End Sub
        If cmbPortType.Items.Count > 0 Then cmbPortType.SelectedIndex = 0
    End Sub
End Class
End Namespace

Imports HyDrawCAD2024_Utility.CUtility
Imports VestLocalization
Public Class DShowData
    ''' <summary>
    ''' Set by the constructor; when True the Shown handler replaces the caption with the subsystem
    ''' title.
    ''' </summary>
    Private IsSub As Boolean
	''' <summary>
	''' Passed to each display-name lookup so the labels match the drawing's unit system.
	''' </summary>
	Private DrgUnitType As HyDrawCAD2024_Utility.Settings.EnumUnitType
    ''' <summary>
    ''' Shared across all instances. SetResourceManager must run before the first dialog is
    ''' constructed, because New and the Shown handler both call it.
    ''' </summary>
    Private Shared resManager As ResManager

    Public Shared Sub SetResourceManager(ByVal oResourceManager As ResManager)
        resManager = oResourceManager
    End Sub
    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        ' Sets OK explicitly, replacing the Cancel result that the designer assigns to this
        ' button.
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    ''' <summary>
    ''' Rebuilds the grid as a two-column name/value sheet with Propcount rows. Columns are cleared
    ''' first so repeated calls do not stack columns. The first column is shaded like a label, and
    ''' the grid is read-only with no adding, deleting or header rows.
    ''' </summary>
    Private Sub InitializeDataGrid(ByVal Propcount As Integer)

        DataGridView1.Columns.Clear()
        DataGridView1.Rows.Clear()

        DataGridView1.ColumnCount = 2

        DataGridView1.RowCount = Propcount

        With DataGridView1
            .ColumnHeadersVisible = False
            .RowHeadersVisible = False
            .AllowUserToAddRows = False
            .AllowUserToDeleteRows = False
            .AllowUserToResizeRows = False
            .AllowUserToOrderColumns = False
            .ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect

            .Columns(0).AutoSizeMode = DataGridViewAutoSizeColumnMode.DisplayedCells
            .Columns(1).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill

            .Columns(0).DefaultCellStyle.BackColor = System.Drawing.SystemColors.Control
            .Columns(0).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
            .Columns(1).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
            .Columns(0).Width = 75

            .ReadOnly = True
        End With

    End Sub

#Region " New "

	Public Sub New(ByVal UnitType As HyDrawCAD2024_Utility.Settings.EnumUnitType, _
					Optional ByVal oIsSubSystem As Boolean = False)
		MyBase.New()
		'This call is required by the Windows Form Designer.
		InitializeComponent()
		'Add any initialization after the InitializeComponent() call.
		DrgUnitType = UnitType
        IsSub = oIsSubSystem
        resManager.UpdateFromResourceFile(Me.Controls, Me.Text)
    End Sub

#End Region

#Region " Form Objects "

	Public Sub PopulateData(ByVal oProps As HyDrawSystem.Properties)
        Dim Count As Integer

        InitializeDataGrid(oProps.Count + 1)

        Dim oHyDrawProperty As TalvaBex.ComponentData
		Dim DispName As String

		' One ComponentData instance serves every lookup and is disposed after the loop.
		oHyDrawProperty = New TalvaBex.ComponentData

        For Count = 0 To oProps.Count - 1
			DispName = oHyDrawProperty.GetPropertyDisplayname(oProps.Item(Count).InternalName, If(DrgUnitType = HyDrawCAD2024_Utility.Settings.EnumUnitType.kImperial, HyDrawSystem.Utilities.EnumUnitType.Imperial, HyDrawSystem.Utilities.EnumUnitType.Metric))
			' Falls back to the internal name when the lookup returns blank or whitespace.
			If DispName.Trim <> String.Empty Then
				DataGridView1.Rows(Count).Cells(0).Value = DispName
			Else
				DataGridView1.Rows(Count).Cells(0).Value = oProps.Item(Count).InternalName
			End If
			DataGridView1.Rows(Count).Cells(1).Value = oProps.Item(Count).Value
			Dim Mod2 As Integer
            ' The remainder of the row number by 2 stripes the rows: even rows (0, 2, ...) use the
            ' window colour and odd rows use WhiteSmoke.
            Math.DivRem(Count, 2, Mod2)
            If Mod2 > 0 Then
                DataGridView1.Rows(Count).DefaultCellStyle.BackColor = Color.WhiteSmoke
            Else
                DataGridView1.Rows(Count).DefaultCellStyle.BackColor = SystemColors.Window
            End If
		Next

		If Not oHyDrawProperty Is Nothing Then
			oHyDrawProperty.Dispose()
			oHyDrawProperty = Nothing
		End If

	End Sub

	''' <summary>
	''' Shows only the first data row, as name/value pairs with one grid row per column. Column 0 is
	''' skipped and column i lands in grid row i-1, so a table with columns 0..3 fills grid rows
	''' 0..2. A missing or empty table leaves the grid untouched.
	''' </summary>
	Public Sub PopulateData(ByVal tempTable As DataTable)
        If tempTable Is Nothing Then Exit Sub
        If tempTable.Rows.Count <= 0 Then Exit Sub
        Dim Count As Integer
        Dim ColumnName As String
        InitializeDataGrid(tempTable.Columns.Count)

		Dim dbSub As TalvaBex.Subsystems
		' One Subsystems instance serves every lookup and is disposed after the loop.
		dbSub = New TalvaBex.Subsystems

		For Count = 1 To tempTable.Columns.Count - 1
			ColumnName = dbSub.GetPropertyDisplayName(tempTable.Columns.Item(Count).ToString, If(DrgUnitType = HyDrawCAD2024_Utility.Settings.EnumUnitType.kImperial, HyDrawSystem.Utilities.EnumUnitType.Imperial, HyDrawSystem.Utilities.EnumUnitType.Metric))
			If ColumnName.Trim <> String.Empty Then
				DataGridView1.Rows(Count - 1).Cells(0).Value = ColumnName
			Else
				DataGridView1.Rows(Count - 1).Cells(0).Value = tempTable.Columns.Item(Count).ToString
			End If
			DataGridView1.Rows(Count - 1).Cells(1).Value = tempTable.Rows(0).Item(Count)
            Dim Mod2 As Integer
            ' Striping here uses the column index, so grid row 0 (column 1) is WhiteSmoke, the
            ' opposite phase from the other overload.
            Math.DivRem(Count, 2, Mod2)
            If Mod2 > 0 Then
                DataGridView1.Rows(Count - 1).DefaultCellStyle.BackColor = Color.WhiteSmoke
            Else
                DataGridView1.Rows(Count - 1).DefaultCellStyle.BackColor = SystemColors.Window
            End If
        Next

		If Not dbSub Is Nothing Then
			dbSub.Dispose()
			dbSub = Nothing
		End If

	End Sub

    Private Sub DShowData_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        ' Subsystem dialogs take their caption from the resource key. The form is then positioned
        ' by the shared screen-location helper.
        If IsSub = True Then Me.Text = resManager.GetString("SubSystemModelProperties")
        GetFormLocationAsPerScreen(Me)
    End Sub

#End Region

End Class

Imports TalvaBex
Imports HyDrawCAD2024_Utility
Public Class LinkedModelCode
    ''' <summary>
    ''' Filled from the first cell of the selected row when Insert is pressed; stays empty if Insert
    ''' finds no single selected row or the dialog is cancelled.
    ''' </summary>
    Private SelectedModelCode As String = String.Empty
    Private ModelCodesTable As DataTable = Nothing
    ''' <summary>
    ''' Shared by all instances, so SetResourceManager must run before the first dialog is built,
    ''' since both the constructor and Load use it.
    ''' </summary>
    Private Shared oResManager As VestLocalization.ResManager

    Public Sub New(ModelCodeLinkedWithModelFamily As DataTable)
        ModelCodesTable = ModelCodeLinkedWithModelFamily
        ' Headings are renamed on the passed table itself, before the grid binds to it.
        ChangeColumnNames(ModelCodesTable)
        InitializeComponent()
        oResManager.UpdateFromResourceFile(Me.Controls, Me.Text)
    End Sub

    Public Shared Sub SetResourceManager(ByVal oResourceManager As VestLocalization.ResManager)
        oResManager = oResourceManager
    End Sub

    Public Function ReturnModelData() As String
        If SelectedModelCode <> String.Empty Then
            Return SelectedModelCode
        End If
    End Function
    ''' <summary>
    ''' Each column's internal name is looked up in the property table's InternalName column; when
    ''' no row matches, arrFoundRows(0) throws and the empty Catch keeps the old name.
    ''' ComponentTypeId is skipped because Load finds that column by that name.
    ''' </summary>
    Private Sub ChangeColumnNames(ByRef oTable As DataTable)
        Dim oCompData As New ComponentData

        Dim oProDataTable As DataTable = oCompData.GetProperties
        For index As Int32 = 0 To oTable.Columns.Count - 1
            If oTable.Columns(index).ColumnName <> "ComponentTypeId" Then
                Try
                    Dim strQuery As String = "InternalName = '" & oTable.Columns(index).ColumnName & "'"
                    Dim arrFoundRows() As DataRow = oProDataTable.Select(strQuery) 'Select Query on Data Table.

                    oTable.Columns(index).ColumnName = arrFoundRows(0).Item("DisplayName")
                Catch ex As Exception

                End Try
            End If
        Next
        oCompData.Dispose()
        oCompData = Nothing
    End Sub

    Private Sub ButSave_Click(sender As Object, e As EventArgs) Handles ButInsert.Click
        Dim oRows As DataGridViewSelectedRowCollection = DataGridViewLMC.SelectedRows
        If oRows.Count = 1 Then
            Dim oCurrentRow As DataGridViewRow = oRows(0)
            SelectedModelCode = oCurrentRow.Cells(0).Value
        End If
        ' OK is returned even when no row is selected, so an OK result alone does not mean a code
        ' was chosen.
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub
    Private Sub ButCancel_Click(sender As Object, e As EventArgs) Handles ButCancel.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
    End Sub
    Private Sub LinkedModelCode_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        DataGridViewLMC.Columns.Clear()
        DataGridViewLMC.ColumnHeadersVisible = True
        DataGridViewLMC.DataSource = ModelCodesTable
        DataGridViewLMC.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.DisplayedCells
        ' The table must contain a ComponentTypeId column or this line fails; the column is
        ' hidden, not removed.
        DataGridViewLMC.Columns("ComponentTypeId").Visible = False

        ' Freezes the model code column so it stays put during sideways scrolling, trying the
        ' localized heading first and then "Model Code".
        If DataGridViewLMC.Columns.Contains(oResManager.GetString("ModelCode")) Then
            DataGridViewLMC.Columns(oResManager.GetString("ModelCode")).Frozen = True
        ElseIf DataGridViewLMC.Columns.Contains("Model Code") Then
            DataGridViewLMC.Columns("Model Code").Frozen = True
        End If
        ' The rightmost visible column takes the leftover width. If a hidden ComponentTypeId
        ' column is last, the column before it fills. Otherwise the last column fills and also
        ' keeps its header width as a minimum.
        If DataGridViewLMC.Columns(DataGridViewLMC.Columns.Count - 1).Name = "ComponentTypeId" Then
            DataGridViewLMC.Columns(DataGridViewLMC.Columns.Count - 2).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        Else
            DataGridViewLMC.Columns(DataGridViewLMC.Columns.Count - 1).MinimumWidth = DataGridViewLMC.Columns(DataGridViewLMC.Columns.Count - 1).HeaderCell.Size.Width
            DataGridViewLMC.Columns(DataGridViewLMC.Columns.Count - 1).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        End If
        DataGridViewLMC.AutoResizeColumns()
        ' Sizes the columns once to their content, then turns auto-sizing off so manual column
        ' resizing is not undone.
        DataGridViewLMC.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.None
        DataGridViewLMC.AllowUserToResizeColumns = True
    End Sub

    Private Sub LinkedModelCode_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown
        CUtility.GetFormLocationAsPerScreen(Me)
    End Sub
End Class

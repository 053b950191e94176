Imports HyDrawCAD2024_Utility
Imports System.IO
Imports System.Reflection
Imports System.Xml
Imports System.Xml.Serialization

''' <summary>
''' Lets the user edit the properties used to match parts. It shows a grid with one row per property
''' (name, operator, tolerance) and a choice between matching by model code or by part number.
''' Settings arrive as a SearchCriteria object, deserialized either from the user settings file or
''' from an embedded default resource, and PopulateSearchCriteriaDGV turns that object into grid
''' rows. PopulateSearchCriteriaDGV must run with settings present before the add, delete and grid
''' handlers can work. It inserts the operator combo column at index 1, which shifts the tolerance
''' column to index 2, the index the handlers use. Each row keeps its internal property name in the
''' Tag of its first cell.
''' </summary>
Public Class SearchCriteriaCtl

    ''' <summary>
    ''' Property table from NewfSettings.oprop, refreshed on every populate. It is looked up by
    ''' InternalName to read PropertyDataType and is handed to the property picker dialog.
    ''' </summary>
    Public ModelProps As DataTable
    ''' <summary>
    ''' Last loaded settings; stays Nothing until a load succeeds, and while it is Nothing
    ''' PopulateSearchCriteriaDGV leaves the grid untouched.
    ''' </summary>
    Private SearchCriteriaSettings As SearchCriteria = Nothing
    ''' <summary>
    ''' Operator column with the items "=", "&gt;=" and "&lt;=". It is configured and added to the
    ''' grid once, on the first populate that has settings.
    ''' </summary>
    Public WithEvents OperatorType As New DataGridViewComboBoxColumn

    ''' <summary>
    ''' Choosing "=" on a row whose property has data type 2 resets that row's tolerance to "10" and
    ''' makes it editable. Other operators and data types leave the tolerance as it is.
    ''' </summary>
    Private Sub SearchCriteriaDataGridColumnView_CellValueChanged(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles SearchCriteriaDataGridColumnView.CellValueChanged
        If SearchCriteriaDataGridColumnView.Rows.Count > 0 Then
            If e.ColumnIndex = 1 And e.RowIndex <> -1 Then
                If SearchCriteriaDataGridColumnView.Rows(e.RowIndex).Cells("oOpertor_Combobox").Value = "=" Then
                    Dim InternalName As String = SearchCriteriaDataGridColumnView.Rows(e.RowIndex).Cells(0).Tag
                    Dim dRows As DataRow()
                    ' Single quotes are doubled so the name stays one literal inside the DataTable
                    ' filter, e.g. O'Ring becomes 'O''Ring'. The first matching row is taken as
                    ' the property's definition; a property the library lacks leaves the row as it is.
                    dRows = ModelProps.Select("InternalName ='" & Replace(InternalName, "'", "''") & "'")
                    Dim DataType As Integer = If(dRows.Length > 0, dRows(0)("PropertyDataType"), 0)
                    If DataType = 2 Then
                        SearchCriteriaDataGridColumnView.Rows(e.RowIndex).Cells(2).Value = "10"
                        SearchCriteriaDataGridColumnView.Rows(e.RowIndex).Cells(2).ReadOnly = False
                    End If
                End If
            ElseIf e.ColumnIndex = 2 And e.RowIndex <> -1 Then
                If IsNumeric(SearchCriteriaDataGridColumnView.Rows(e.RowIndex).Cells("ORange").Value) Then
                    SearchCriteriaDataGridColumnView.Rows(e.RowIndex).Cells("ORange").Value = SearchCriteriaDataGridColumnView.Rows(e.RowIndex).Cells("ORange").Value
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Runs for every row on each selection change, so it also enforces the tolerance rule
    ''' grid-wide. Only "=" rows keep an editable tolerance; rows with any other operator have their
    ''' tolerance blanked and locked.
    ''' </summary>
    Private Sub SearchCriteriaDataGridColumnView_SelectionChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SearchCriteriaDataGridColumnView.SelectionChanged
        If SearchCriteriaDataGridColumnView.RowCount > 0 Then
            For Each row In SearchCriteriaDataGridColumnView.Rows
                Dim OperatorRowCombobox As DataGridViewComboBoxCell = row.Cells("oOpertor_Combobox")
                ' The dropdown button shows only on the current row, and the "=" branch below
                ' hides it again even there.
                If row.Index = SearchCriteriaDataGridColumnView.CurrentRow.Index Then
                    OperatorRowCombobox.DisplayStyle = DataGridViewComboBoxDisplayStyle.DropDownButton
                Else
                    OperatorRowCombobox.DisplayStyle = DataGridViewComboBoxDisplayStyle.Nothing
                End If
                If OperatorRowCombobox.Value = "=" Then
                    SearchCriteriaDataGridColumnView.Rows(row.Index).Cells(2).ReadOnly = False
                    OperatorRowCombobox.DisplayStyle = DataGridViewComboBoxDisplayStyle.Nothing
                Else
                    SearchCriteriaDataGridColumnView.Rows(row.Index).Cells(2).Value = ""
                    SearchCriteriaDataGridColumnView.Rows(row.Index).Cells(2).ReadOnly = True
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' The tolerance column is edited through a TextBox, which gets the keystroke filter below.
    ''' </summary>
    Private Sub SearchCriteriaDataGridColumnView_EditingControlShowing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewEditingControlShowingEventArgs) Handles SearchCriteriaDataGridColumnView.EditingControlShowing
        Dim txt As TextBox = TryCast(e.Control, TextBox)
        If txt IsNot Nothing Then RemoveHandler txt.KeyPress, AddressOf TextBox_keyPress
        If SearchCriteriaDataGridColumnView.CurrentCell.ColumnIndex = 2 Then
            AddHandler txt.KeyPress, AddressOf TextBox_keyPress
        End If
    End Sub

    ''' <summary>
    ''' Lets through digits, '.' and control keys such as Backspace; every other key is marked
    ''' handled and never reaches the cell.
    ''' </summary>
    Private Sub TextBox_keyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs)
        If Not (Char.IsDigit(CStr(e.KeyChar)) Or e.KeyChar = "." Or Char.IsControl(e.KeyChar)) Then
            e.Handled = True
        End If
    End Sub
    ''' <summary>
    ''' Opens the property picker with the full property table and the saved display properties.
    ''' Each checked entry is read as (1) internal name, (2) display name, (3) data type.
    ''' </summary>
    Private Sub SearchCriteriaAddNewBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SearchCriteriaAddNewBtn.Click
        Dim oDisplayProperty As oPropertyy() = Nothing
        If Not SearchCriteriaSettings Is Nothing Then
            oDisplayProperty = SearchCriteriaSettings.DisplayProperty
        End If
        ShowAllProperties.SetResource(resManager)
        Dim dlg As New ShowAllProperties(ModelProps, oDisplayProperty)
        If dlg.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
            Dim CheckedItems As CheckedListBox.CheckedItemCollection = dlg.chkListProps.CheckedItems
            Dim RowAdded As Integer = 0
            ' Entries that are excluded or already in the grid are skipped, so adding the same
            ' property twice yields one row.
            For Each item In CheckedItems
                If IsExistinDGV(item.item(1).ToString) = False Then
                    Dim displayName As String = item.item(2).ToString
                    Dim internalName As String = item.item(1).ToString
                    Dim DataType As Integer = CInt(item.item(3).ToString)
                    RowAdded = SearchCriteriaDataGridColumnView.Rows.Add
                    SearchCriteriaDataGridColumnView.Rows(RowAdded).Cells(0).Value = displayName
                    SearchCriteriaDataGridColumnView.Rows(RowAdded).Cells(0).Tag = internalName
                    SearchCriteriaDataGridColumnView.Rows(RowAdded).Cells(2).ReadOnly = True
                    ' Numeric-style types 2 and 3 start at ">=" with the operator open for
                    ' editing; types 1 and 4 are fixed to "=" with both operator and tolerance
                    ' locked.
                    If DataType = 2 Or DataType = 3 Then
                        SearchCriteriaDataGridColumnView.Rows(RowAdded).Cells("oOpertor_Combobox").Value = ">="
                        SearchCriteriaDataGridColumnView.Rows(RowAdded).Cells(2).ReadOnly = False
                    ElseIf DataType = 1 Then
                        SearchCriteriaDataGridColumnView.Rows(RowAdded).Cells("oOpertor_Combobox").Value = "="
                        SearchCriteriaDataGridColumnView.Rows(RowAdded).Cells("oOpertor_Combobox").ReadOnly = True
                        SearchCriteriaDataGridColumnView.Rows(RowAdded).Cells(2).ReadOnly = True
                    ElseIf DataType = 4 Then
                        SearchCriteriaDataGridColumnView.Rows(RowAdded).Cells("oOpertor_Combobox").Value = "="
                        SearchCriteriaDataGridColumnView.Rows(RowAdded).Cells("oOpertor_Combobox").ReadOnly = True
                        SearchCriteriaDataGridColumnView.Rows(RowAdded).Cells(2).ReadOnly = True
                    End If
                End If
            Next
            ' New rows are appended at the bottom, so the grid is sorted by display name again
            ' afterwards.
            SearchCriteriaDataGridColumnView.Sort(SearchCriteriaDataGridColumnView.Columns(0), System.ComponentModel.ListSortDirection.Ascending)
        End If
    End Sub

    ''' <summary>
    ''' Returns True to block adding a name. It blocks when the name already tags a row, or when it
    ''' is a whole name of the fixed list, so e.g. "Family" is not blocked.
    ''' </summary>
    Private Function IsExistinDGV(ByVal InternalName As String) As Boolean
        If Array.IndexOf("ModelCode,BaseFamily,Manufacturer,PartNumber".Split(","c), InternalName) < 0 Then    ' Not Add these Properties
            Dim i As Integer = 0
            For i = 0 To SearchCriteriaDataGridColumnView.RowCount - 1
                If SearchCriteriaDataGridColumnView.Rows(i).Cells(0).Tag = InternalName Then Return True
            Next
        Else
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Serializes the given settings to the settings file path, overwriting any existing file.
    ''' </summary>
    Public Sub WriteSearchCriteriaSetttings(ByVal oSearchCriteriaProp As SearchCriteria)
        Dim MySerializer As New XmlSerializer(GetType(SearchCriteria))
        Dim sr As New StreamWriter(oUtility.SearchCriteriaSettingsFile)
        MySerializer.Serialize(sr, oSearchCriteriaProp)
        sr.Close()
    End Sub

    ''' <summary>
    ''' A missing file exits before the grid is populated. A read or parse failure is swallowed, and
    ''' the grid is then filled from whatever settings were held before, if any.
    ''' </summary>
    Public Sub LoadSearchCriteriaSettings()
        Try
            Dim m_Serializer As New XmlSerializer(GetType(SearchCriteria))
            Dim SearchCriteriaSettingsFileName As String = oUtility.SearchCriteriaSettingsFile
            If Not IO.File.Exists(SearchCriteriaSettingsFileName) Then Exit Sub
            Dim m_TextReader As IO.StreamReader = Nothing
            m_TextReader = New IO.StreamReader(SearchCriteriaSettingsFileName)
            Try
                SearchCriteriaSettings = m_Serializer.Deserialize(m_TextReader)
            Finally
                m_TextReader.Close()
            End Try
        Catch ex As Exception

        End Try
        PopulateSearchCriteriaDGV()
    End Sub

    ''' <summary>
    ''' Loads the embedded defaults, using the Italian resource only when the current culture is
    ''' exactly "it-IT" (other Italian cultures get the default file). Failures are swallowed, and
    ''' the grid is still populated from the existing settings.
    ''' </summary>
    Public Sub LoadDefaultSearchCriteriaSettings()
        Try
            Dim m_Serializer As New XmlSerializer(GetType(SearchCriteria))
            Dim m_TextReader As Stream
            If resManager.GetCurrentCulture().ToString() = "it-IT" Then
                m_TextReader = System.Reflection.Assembly.GetAssembly(GetType(HyDrawCAD2024_Utility.CUtility)).GetManifestResourceStream("HyDrawCAD2024_Utility.SearchCriteriaSettings_IT.xml")
            Else
                m_TextReader = System.Reflection.Assembly.GetAssembly(GetType(HyDrawCAD2024_Utility.CUtility)).GetManifestResourceStream("HyDrawCAD2024_Utility.SearchCriteriaSettings.xml")
            End If
            SearchCriteriaSettings = m_Serializer.Deserialize(m_TextReader)
            m_TextReader.Close()
            m_Serializer = Nothing
            m_TextReader = Nothing
        Catch ex As Exception

        End Try
        PopulateSearchCriteriaDGV()
    End Sub

    Private Sub PopulateSearchCriteriaDGV()
        ModelProps = NewfSettings.oprop
        If Not SearchCriteriaSettings Is Nothing Then
            ' Any SearchUsing value other than exactly "MODELCODE" selects part-number matching.
            If SearchCriteriaSettings.SearchUsing = "MODELCODE" Then
                RadModelCode.Checked = True
            Else
                RadPartNo.Checked = True
            End If
            Dim i As Integer = 0
            If SearchCriteriaDataGridColumnView.Columns.Contains("oOpertor_Combobox") = False Then
                OperatorType.Name = "oOpertor_Combobox"
                ' Inserting at index 1 places the operator between property name and tolerance;
                ' from here on the tolerance column is index 2.
                SearchCriteriaDataGridColumnView.Columns.Insert(1, OperatorType)
                SearchCriteriaDataGridColumnView.Columns("oOpertor_Combobox").HeaderText = "Operator"
                SearchCriteriaDataGridColumnView.Columns("oOpertor_Combobox").HeaderText = resManager.GetString("kOperator")
                SearchCriteriaDataGridColumnView.Columns("oOpertor_Combobox").Selected = False
                SearchCriteriaDataGridColumnView.Columns("oOpertor_Combobox").MinimumWidth = 120
                SearchCriteriaDataGridColumnView.Columns("oOpertor_Combobox").Width = 120
                OperatorType.MinimumWidth = 120
                OperatorType.Width = 120
                OperatorType.FlatStyle = FlatStyle.Flat
                OperatorType.DropDownWidth = 130
                OperatorType.Items.Add("=")
                OperatorType.Items.Add(">=")
                OperatorType.Items.Add("<=")
                OperatorType.DisplayStyle = DataGridViewComboBoxDisplayStyle.Nothing
            End If

            ' Row i is taken to be the row just added, which holds only when the grid starts
            ' empty, because Rows.Add appends at the end.
            For Each Searchprop As oPropertyy In SearchCriteriaSettings.DisplayProperty
                SearchCriteriaDataGridColumnView.Rows.Add()
                SearchCriteriaDataGridColumnView.Rows(i).Cells(0).Value = Searchprop.DisplayName
                SearchCriteriaDataGridColumnView.Rows(i).Cells(0).Tag = Searchprop.InternalName
                SearchCriteriaDataGridColumnView.Rows(i).Cells("oOpertor_Combobox").Value = Searchprop.Condition
                SearchCriteriaDataGridColumnView.Rows(i).Cells(2).Value = Searchprop.Range
                ' Types 1 and 4 are locked to their saved operator and tolerance; every other type
                ' gets an editable operator and tolerance whatever its condition.
                If Searchprop.DataType = 1 Or Searchprop.DataType = 4 Then
                    SearchCriteriaDataGridColumnView.Rows(i).Cells("oOpertor_Combobox").ReadOnly = True
                    SearchCriteriaDataGridColumnView.Rows(i).Cells(2).ReadOnly = True
                Else
                    SearchCriteriaDataGridColumnView.Rows(i).Cells("oOpertor_Combobox").ReadOnly = False
                    If Searchprop.Condition = "=" Then
                        SearchCriteriaDataGridColumnView.Rows(i).Cells(2).ReadOnly = False
                    Else
                        SearchCriteriaDataGridColumnView.Rows(i).Cells(2).ReadOnly = False
                    End If
                End If
                i = i + 1
            Next
            SearchCriteriaDataGridColumnView.ClearSelection()
            ' Rows are added in file order and then sorted by display name, matching the order
            ' produced by the add button.
            SearchCriteriaDataGridColumnView.Sort(SearchCriteriaDataGridColumnView.Columns(0), System.ComponentModel.ListSortDirection.Ascending)
        End If
    End Sub

    ''' <summary>
    ''' Deletes only when exactly one row is selected and at least two rows exist, so the grid
    ''' always keeps one property. It shifts each following row's values, tag and read-only flags up
    ''' one row and then removes the last row. E.g. with A, B, C and B selected, row 1 takes C's
    ''' values, and the old last row is removed, leaving A, C.
    ''' </summary>
    Private Sub SearchCriteriaDeleteColumnBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SearchCriteriaDeleteColumnBtn.Click
        If SearchCriteriaDataGridColumnView.RowCount > 1 Then
            Dim DGVRows As DataGridViewSelectedRowCollection = SearchCriteriaDataGridColumnView.SelectedRows
            If DGVRows.Count = 1 Then
                Dim dgvRow As DataGridViewRow = DGVRows(0)
                Dim SelectedPropertyNameToDelete As String = dgvRow.Cells("Col_PropertyName").Value
                Dim index = dgvRow.Index
                If SearchCriteriaDataGridColumnView.RowCount = 1 Then SearchCriteriaDataGridColumnView.Rows.Clear()

                For i As Integer = index To SearchCriteriaDataGridColumnView.RowCount - 1   'Delete Logic
                    If (SearchCriteriaDataGridColumnView.RowCount - 1 = i) Then
                        '' selected row is last row
                        SearchCriteriaDataGridColumnView.Rows.RemoveAt(i)
                        Exit For
                    Else
                        SearchCriteriaDataGridColumnView.Rows(i).Cells(0).Value = SearchCriteriaDataGridColumnView.Rows(i + 1).Cells(0).Value
                        SearchCriteriaDataGridColumnView.Rows(i).Cells(0).Tag = SearchCriteriaDataGridColumnView.Rows(i + 1).Cells(0).Tag
                        SearchCriteriaDataGridColumnView.Rows(i).Cells("oOpertor_Combobox").Value = SearchCriteriaDataGridColumnView.Rows(i + 1).Cells(1).Value
                        SearchCriteriaDataGridColumnView.Rows(i).Cells(2).Value = SearchCriteriaDataGridColumnView.Rows(i + 1).Cells(2).Value
                        SearchCriteriaDataGridColumnView.Rows(i).Cells("oOpertor_Combobox").ReadOnly = SearchCriteriaDataGridColumnView.Rows(i + 1).Cells("oOpertor_Combobox").ReadOnly
                        SearchCriteriaDataGridColumnView.Rows(i).Cells(2).ReadOnly = SearchCriteriaDataGridColumnView.Rows(i + 1).Cells(2).ReadOnly
                    End If
                Next
            End If
        Else
            MsgBox(resManager.GetString("YouCanNotDeleteTheLastProperty"), , msgCaption)
        End If
    End Sub

End Class

Imports HyDrawControls
Imports HyDrawCAD2024_Utility
Imports VestLocalization

Partial Friend Class FSettings
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Maps the internal alignment names Left, Center and Right to localized display names and
    ''' back. Both lookups use exact string comparison and return Nothing for any other input.
    ''' </summary>
    Private Class ListAlignmnet

        Const LeftAlignmentIntName = "Left"
        Const CenterAlignmentIntName = "Center"
        Const RightAlignmentIntName = "Right"
        Dim mvrLeftAlignmentDispName As String
        Dim mvrCenterAlignmentDispName As String
        Dim mvrRightAlignmentDispName As String


        ''' <summary>
        ''' The display names are read once here. The Shared resManager must therefore be assigned
        ''' before any instance is created.
        ''' </summary>
        Sub New()
            mvrLeftAlignmentDispName = resManager.GetString(LeftAlignmentIntName)
            mvrCenterAlignmentDispName = resManager.GetString(CenterAlignmentIntName)
            mvrRightAlignmentDispName = resManager.GetString(RightAlignmentIntName)
        End Sub


        ''' <summary>
        ''' Because this is the default property, an instance indexed with "Center" returns the
        ''' localized Center text, while "Middle" returns Nothing.
        ''' </summary>
        Default Public ReadOnly Property GetAlignmentDisplayName(ByVal InternalName As String)
            Get
                'Validate the Internal Name
                If InternalName = LeftAlignmentIntName Then
                    Return mvrLeftAlignmentDispName
                ElseIf InternalName = CenterAlignmentIntName Then
                    Return mvrCenterAlignmentDispName
                ElseIf InternalName = RightAlignmentIntName Then
                    Return mvrRightAlignmentDispName
                End If
                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' The checks run in the order Left, Center, Right. If two resources share the same display
        ''' text, the earlier internal name is returned.
        ''' </summary>
        Public ReadOnly Property GetAlignmentInternalName(ByVal DisplayName As String)
            Get
                If DisplayName = mvrLeftAlignmentDispName Then
                    Return LeftAlignmentIntName
                ElseIf DisplayName = mvrCenterAlignmentDispName Then
                    Return CenterAlignmentIntName
                ElseIf DisplayName = mvrRightAlignmentDispName Then
                    Return RightAlignmentIntName
                End If
                Return Nothing
            End Get
        End Property
    End Class


    ''' <summary>
    ''' Translates each of the four balloon types in oConfig to a control index in the fixed order
    ''' Simple=1, Circle=2, BorderLine=3, Rectangle=4, Ellipse=5, Triangle=6. oConfig must be set
    ''' before this runs.
    ''' </summary>
    Private Sub LoadBalloonTabSettings()
        Select Case oConfig.BalloonType
            Case Settings.EnumBalloonType.Simple
                Me.CompBalloonCtrl.StateChanged(1)
            Case Settings.EnumBalloonType.Circle
                Me.CompBalloonCtrl.StateChanged(2)
            Case Settings.EnumBalloonType.BorderLine
                Me.CompBalloonCtrl.StateChanged(3)
            Case Settings.EnumBalloonType.Rectangle
                Me.CompBalloonCtrl.StateChanged(4)
            Case Settings.EnumBalloonType.Ellipse
                Me.CompBalloonCtrl.StateChanged(5)
            Case Settings.EnumBalloonType.Triangle
                Me.CompBalloonCtrl.StateChanged(6)
            ' Any unrecognised balloon type falls back to index 1, the Simple style. The same
            ' fallback is used for the other three controls.
            Case Else
                Me.CompBalloonCtrl.StateChanged(1)
        End Select

        Select Case oConfig.AccessoryBalloonType
            Case Settings.EnumBalloonType.Simple
                Me.AccessoryBalloonCtrl.StateChanged(1)
            Case Settings.EnumBalloonType.Circle
                Me.AccessoryBalloonCtrl.StateChanged(2)
            Case Settings.EnumBalloonType.BorderLine
                Me.AccessoryBalloonCtrl.StateChanged(3)
            Case Settings.EnumBalloonType.Rectangle
                Me.AccessoryBalloonCtrl.StateChanged(4)
            Case Settings.EnumBalloonType.Ellipse
                Me.AccessoryBalloonCtrl.StateChanged(5)
            Case Settings.EnumBalloonType.Triangle
                Me.AccessoryBalloonCtrl.StateChanged(6)
            Case Else
                Me.AccessoryBalloonCtrl.StateChanged(1)
        End Select

        Select Case oConfig.SubSystemBalloonType
            Case Settings.EnumBalloonType.Simple
                Me.SubSystemBalloonCtrl.StateChanged(1)
            Case Settings.EnumBalloonType.Circle
                Me.SubSystemBalloonCtrl.StateChanged(2)
            Case Settings.EnumBalloonType.BorderLine
                Me.SubSystemBalloonCtrl.StateChanged(3)
            Case Settings.EnumBalloonType.Rectangle
                Me.SubSystemBalloonCtrl.StateChanged(4)
            Case Settings.EnumBalloonType.Ellipse
                Me.SubSystemBalloonCtrl.StateChanged(5)
            Case Settings.EnumBalloonType.Triangle
                Me.SubSystemBalloonCtrl.StateChanged(6)
            Case Else
                Me.SubSystemBalloonCtrl.StateChanged(1)
        End Select

        Select Case oConfig.HoseBalloonType
            Case Settings.EnumBalloonType.Simple
                Me.HoseBalloonCtrl.StateChanged(1)
            Case Settings.EnumBalloonType.Circle
                Me.HoseBalloonCtrl.StateChanged(2)
            Case Settings.EnumBalloonType.BorderLine
                Me.HoseBalloonCtrl.StateChanged(3)
            Case Settings.EnumBalloonType.Rectangle
                Me.HoseBalloonCtrl.StateChanged(4)
            Case Settings.EnumBalloonType.Ellipse
                Me.HoseBalloonCtrl.StateChanged(5)
            Case Settings.EnumBalloonType.Triangle
                Me.HoseBalloonCtrl.StateChanged(6)
            Case Else
                Me.HoseBalloonCtrl.StateChanged(1)
        End Select

        ' The checkbox shows the negation of Portballoon: a False setting checks the box, and True
        ' clears it.
        If oConfig.Portballoon = False Then
            ChkPortBalloons.Checked = True
        Else
            ChkPortBalloons.Checked = False
        End If

    End Sub

    ''' <summary>
    ''' Lets the user pick the tool library folder. The text box changes only when the dialog is
    ''' closed with a result other than Cancel.
    ''' </summary>
    Private Sub MDToolPathBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MDToolPathBrowse.Click
        FolderBrowserDialog1.Description = resManager.GetString("SelectMdtoolsLibraryPath")
        ' With an empty text box the dialog keeps its own default start folder.
        If TextMDToolPath.Text <> String.Empty Then
            FolderBrowserDialog1.SelectedPath = Me.TextMDToolPath.Text
        End If
        FolderBrowserDialog1.ShowNewFolderButton = False
        ' On Cancel the existing path is left untouched.
        If FolderBrowserDialog1.ShowDialog(Me) = DialogResult.Cancel Then
            Exit Sub
        Else
            TextMDToolPath.Text = String.Empty
            TextMDToolPath.Text = FolderBrowserDialog1.SelectedPath
        End If
    End Sub

    ''' <summary>
    ''' Opens the property picker with ModelProps and the properties already active. Each checked
    ''' item is then added as a new grid row with its operator and range lock set from the
    ''' property's data type code.
    ''' </summary>
    Private Sub SearchCriteriaAddNewBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SearchCriteriaAddNewBtn.Click
        Dim ActiveProperties As oPropertyy()
        If Not SearchCriteriaSettings Is Nothing Then
            ActiveProperties = SearchCriteriaSettings.DisplayProperty
        Else
            ActiveProperties = Nothing
        End If

        ' SetResource must run before ShowAllProperties is constructed so that the picker can
        ' localize its texts.
        ShowAllProperties.SetResource(resManager)
        Dim ShowAllProperty As ShowAllProperties = New ShowAllProperties(ModelProps, ActiveProperties)
        Dim CheckedItemsList As CheckedListBox.CheckedItemCollection
        Dim Row As Integer
        If ShowAllProperty.ShowDialog(Me) = System.Windows.Forms.DialogResult.OK Then
            CheckedItemsList = ShowAllProperty.chkListProps.CheckedItems
            Row = 0
            ' Each checked item is read late-bound by position: item(1) is the internal name,
            ' item(2) the display name and item(3) the data type code.
            For Each b In CheckedItemsList
                'check if the property is already in the grid
                If Not IsExistinDGV(b.item(1).ToString()) Then

                    Dim DispName As String = b.item(2).ToString()
                    Dim IntName As String = b.item(1).ToString()
                    ' The code text is converted implicitly to Integer, so a non-numeric value
                    ' throws InvalidCastException here.
                    Dim DataType As Integer = b.item(3).ToString()
                    Row = SearchCriteriaDataGridColumnView.Rows.Add()
                    SearchCriteriaDataGridColumnView.Rows.Item(Row).Cells(0).Value = DispName
                    SearchCriteriaDataGridColumnView.Rows.Item(Row).Cells(0).Tag = IntName
                    ' The range starts locked and is unlocked below only for data types 2 and 3.
                    SearchCriteriaDataGridColumnView.Rows.Item(Row).Cells(2).ReadOnly = True
                    ' Types 2 and 3 start with ">=" and an editable range. Types 1 and 4 are fixed
                    ' to "=" with both the operator and the range locked. Any other code leaves
                    ' the operator blank and the range locked. For example, type 3 gives ">=" and
                    ' an editable range.
                    If DataType = 2 Or DataType = 3 Then
                        ' The lookup by name needs the operator column that
                        ' PopulateSearchCriteriaDGV inserts.
                        SearchCriteriaDataGridColumnView.Rows.Item(Row).Cells("oOpertor_Combobox").Value = ">="
                        SearchCriteriaDataGridColumnView.Rows.Item(Row).Cells(2).ReadOnly = False
                    ElseIf DataType = 1 Then
                        SearchCriteriaDataGridColumnView.Rows.Item(Row).Cells("oOpertor_Combobox").Value = "="
                        SearchCriteriaDataGridColumnView.Rows.Item(Row).Cells("oOpertor_Combobox").ReadOnly = True
                        SearchCriteriaDataGridColumnView.Rows.Item(Row).Cells(2).ReadOnly = True
                    ElseIf DataType = 4 Then
                        SearchCriteriaDataGridColumnView.Rows.Item(Row).Cells("oOpertor_Combobox").Value = "="
                        SearchCriteriaDataGridColumnView.Rows.Item(Row).Cells("oOpertor_Combobox").ReadOnly = True
                        SearchCriteriaDataGridColumnView.Rows.Item(Row).Cells(2).ReadOnly = True
                    End If

                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Returns True when the name belongs to the default catalog search properties or already
    ''' appears as a Tag in column 0. The default check compares whole names from the joined list, so
    ''' a name such as "Family" does not count as existing.
    ''' </summary>
    Private Function IsExistinDGV(ByVal InternalName As String) As Boolean
        If Array.IndexOf("ModelCode,BaseFamily,Manufacturer,PartNumber".Split(","c), InternalName) >= 0 Then
            'Can not add those properties as they are default properties to search the catalog.
            Return True
        Else
            For Row As Integer = 0 To Me.SearchCriteriaDataGridColumnView.RowCount - 1
                ' Tag is an Object, so this is a late-bound string comparison against the internal
                ' name.
                If Me.SearchCriteriaDataGridColumnView.Rows.Item(Row).Cells(0).Tag = InternalName Then
                    Return True
                End If
            Next
        End If
        Return False
    End Function

    ''' <summary>
    ''' Deletes the selected row by copying every following row one place up and then removing the
    ''' last row. For example, with rows A, B, C and B selected: index 1 receives C's values, index
    ''' 2 is the last row and is removed, leaving A, C. The loop bound is evaluated once, so the
    ''' loop ends after the removal.
    ''' </summary>
    Private Sub SearchCriteriaDeleteColumnBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SearchCriteriaDeleteColumnBtn.Click
        If Me.SearchCriteriaDataGridColumnView.RowCount > 1 Then
            Dim SelectedRow As DataGridViewSelectedRowCollection = Me.SearchCriteriaDataGridColumnView.SelectedRows
            ' Nothing happens unless exactly one row is selected.
            If SelectedRow.Count = 1 Then
                Dim Row As DataGridViewRow = SelectedRow(0)
                Dim DelProp As String = Row.Cells("Col_PropertyName").Value
                Dim Index As Integer = Row.Index
                If Me.SearchCriteriaDataGridColumnView.RowCount = 1 Then
                    Me.SearchCriteriaDataGridColumnView.Rows.Clear()
                Else
                    For CurIndex As Integer = Index To SearchCriteriaDataGridColumnView.RowCount - 1
                        'Check if the current index is the last index
                        If (Me.SearchCriteriaDataGridColumnView.RowCount - 1) = CurIndex Then
                            Me.SearchCriteriaDataGridColumnView.Rows.RemoveAt(CurIndex)
                        Else
                            Me.SearchCriteriaDataGridColumnView.Rows(CurIndex).Cells(0).Value = Me.SearchCriteriaDataGridColumnView.Rows(CurIndex + 1).Cells(0).Value
                            Me.SearchCriteriaDataGridColumnView.Rows(CurIndex).Cells(0).Tag = Me.SearchCriteriaDataGridColumnView.Rows(CurIndex + 1).Cells(0).Tag
                            ' The source cell is read by index 1 and the target by name. Both
                            ' refer to the operator column because it was inserted at index 1.
                            Me.SearchCriteriaDataGridColumnView.Rows(CurIndex).Cells("oOpertor_Combobox").Value = Me.SearchCriteriaDataGridColumnView.Rows(CurIndex + 1).Cells(1).Value
                            Me.SearchCriteriaDataGridColumnView.Rows(CurIndex).Cells(2).Value = Me.SearchCriteriaDataGridColumnView.Rows(CurIndex + 1).Cells(2).Value
                            Me.SearchCriteriaDataGridColumnView.Rows(CurIndex).Cells("oOpertor_Combobox").ReadOnly = Me.SearchCriteriaDataGridColumnView.Rows(CurIndex + 1).Cells("oOpertor_Combobox").ReadOnly
                            Me.SearchCriteriaDataGridColumnView.Rows(CurIndex).Cells(2).ReadOnly = Me.SearchCriteriaDataGridColumnView.Rows(CurIndex + 1).Cells(2).ReadOnly
                        End If
                    Next
                End If
            End If
        Else
            ' Reached when the grid holds one row or none, so at least one search property always
            ' remains.
            MsgBox(resManager.GetString("YouCanNotDeleteTheLastProperty"), MsgBoxStyle.OkOnly, msgCaption)
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Loads ModelProps even when no settings exist, then sets the search-by radio button. It adds
    ''' the operator column once and creates one row per stored DisplayProperty.
    ''' </summary>
    Private Sub PopulateSearchCriteriaDGV()
        ModelProps = GetComponentDataObject.GetProperties

        If Not Me.SearchCriteriaSettings Is Nothing Then

            If Me.SearchCriteriaSettings.SearchUsing = "MODELCODE" Then
                Me.RadModelCode.Checked = True
            Else
                Me.RadPartNo.Checked = True
            End If

            Dim c As Integer = 0
            'Adding  Operator Type Column
            If SearchCriteriaDataGridColumnView.Columns.Contains("oOpertor_Combobox") = False Then


                OperatorType.Name = "oOpertor_Combobox"
                SearchCriteriaDataGridColumnView.Columns.Insert(1, OperatorType)
                SearchCriteriaDataGridColumnView.Columns.Item("oOpertor_Combobox").HeaderText = "Operator"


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
                ' The dropdown arrow is hidden here.
                ' SearchCriteriaDataGridColumnView_SelectionChanged shows it only on the current
                ' row.
                OperatorType.DisplayStyle = DataGridViewComboBoxDisplayStyle.Nothing
            End If

            ' c matches the row just appended only when the grid starts empty, because Rows.Add
            ' always adds at the end.
            For Each oProp In Me.SearchCriteriaSettings.DisplayProperty
                SearchCriteriaDataGridColumnView.Rows.Add()
                SearchCriteriaDataGridColumnView.Rows(c).Cells(0).Value = oProp.DisplayName
                SearchCriteriaDataGridColumnView.Rows(c).Cells(0).Tag = oProp.InternalName
                Me.SearchCriteriaDataGridColumnView.Rows(c).Cells("oOpertor_Combobox").Value = oProp.Condition
                Me.SearchCriteriaDataGridColumnView.Rows(c).Cells(2).Value = oProp.Range
                ' Data types 1 and 4 lock both the operator and the range. Every other type leaves
                ' both editable whatever the stored condition is.
                If oProp.DataType = 1 Or oProp.DataType = 4 Then
                    Me.SearchCriteriaDataGridColumnView.Rows(c).Cells("oOpertor_Combobox").ReadOnly = True
                    Me.SearchCriteriaDataGridColumnView.Rows(c).Cells(2).ReadOnly = True
                Else
                    Me.SearchCriteriaDataGridColumnView.Rows(c).Cells("oOpertor_Combobox").ReadOnly = False
                    If oProp.Condition = "=" Then
                        Me.SearchCriteriaDataGridColumnView.Rows(c).Cells(2).ReadOnly = False
                    Else
                        Me.SearchCriteriaDataGridColumnView.Rows(c).Cells(2).ReadOnly = False
                    End If
                End If
                c += 1
            Next
            ' Clears the selection so that no row starts selected.
            Me.SearchCriteriaDataGridColumnView.ClearSelection()
        End If
    End Sub
    ''' <summary>
    ''' When a row's operator becomes "=", a data type 2 property gets its range reset to "10" and
    ''' unlocked. Edits to the range column only reassign the value when it is numeric.
    ''' </summary>
    Private Sub SearchCriteriaDataGridColumnView_CellValueChanged(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles SearchCriteriaDataGridColumnView.CellValueChanged
        If Me.SearchCriteriaDataGridColumnView.Rows.Count > 0 Then
            ' RowIndex -1 is the header row and is ignored.
            If e.ColumnIndex = 1 And Not e.RowIndex = -1 Then
                'ComboBox
                If Me.SearchCriteriaDataGridColumnView.Rows.Item(e.RowIndex).Cells("oOpertor_Combobox").Value = "=" Then
                    Dim InternalName As String = Me.SearchCriteriaDataGridColumnView.Rows.Item(e.RowIndex).Cells(0).Tag
                    ' Apostrophes are doubled so that the name is a valid literal in the DataTable
                    ' filter expression. The (0) index requires the internal name to exist in
                    ' ModelProps.
                    Dim DataType As Integer = ModelProps.Select("InternalName ='" & Replace(InternalName, "'", "''") & "'")(0).Item("PropertyDataType")

                    If DataType = 2 Then
                        Me.SearchCriteriaDataGridColumnView.Rows.Item(e.RowIndex).Cells(2).Value = "10"
                        Me.SearchCriteriaDataGridColumnView.Rows.Item(e.RowIndex).Cells(2).ReadOnly = False
                    End If
                End If
            ElseIf e.ColumnIndex = 2 And Not e.RowIndex = -1 Then
                If IsNumeric(Me.SearchCriteriaDataGridColumnView.Rows.Item(e.RowIndex).Cells("ORange").Value) Then
                    Me.SearchCriteriaDataGridColumnView.Rows.Item(e.RowIndex).Cells("ORange").Value = Me.SearchCriteriaDataGridColumnView.Rows.Item(e.RowIndex).Cells("ORange").Value
                End If
            End If
        End If
    End Sub


    ''' <summary>
    ''' On every selection change, the dropdown arrow is shown only on the current row. Every row
    ''' whose operator is not "=" has its range cleared and locked, so a "&gt;=" row loses any typed
    ''' range as soon as the selection moves.
    ''' </summary>
    Private Sub SearchCriteriaDataGridColumnView_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles SearchCriteriaDataGridColumnView.SelectionChanged
        If SearchCriteriaDataGridColumnView.RowCount > 0 Then
            For Each Row In SearchCriteriaDataGridColumnView.Rows

                Dim oCellbox As DataGridViewComboBoxCell = Row.Cells("oOpertor_Combobox")
                If Row.Index = SearchCriteriaDataGridColumnView.CurrentRow.Index Then
                    oCellbox.DisplayStyle = Windows.Forms.DataGridViewComboBoxDisplayStyle.DropDownButton
                Else
                    oCellbox.DisplayStyle = Windows.Forms.DataGridViewComboBoxDisplayStyle.Nothing
                End If

                ' A blank or Nothing operator takes the Else branch, so such rows also have their
                ' range cleared and locked.
                If oCellbox.Value = "=" Then
                    SearchCriteriaDataGridColumnView.Rows(Row.Index).Cells(2).ReadOnly = False
                Else
                    SearchCriteriaDataGridColumnView.Rows(Row.Index).Cells(2).Value = ""
                    SearchCriteriaDataGridColumnView.Rows(Row.Index).Cells(2).ReadOnly = True
                End If
            Next
        End If
    End Sub

    Private Sub ERPSettingsCtl1_Load(sender As Object, e As EventArgs) Handles ERPSettingsCtl1.Load

    End Sub

    ''' <summary>
    ''' For the range column, hooks the digit filter to the TextBox editing control that the grid
    ''' supplies for that cell.
    ''' </summary>
    Private Sub SearchCriteriaDataGridColumnView_EditingControlShowing(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewEditingControlShowingEventArgs) Handles SearchCriteriaDataGridColumnView.EditingControlShowing
        Dim oTextBox As TextBox = TryCast(e.Control, TextBox)
        If oTextBox IsNot Nothing Then
            RemoveHandler oTextBox.KeyPress, AddressOf TextBox_keyPress
        End If
        If SearchCriteriaDataGridColumnView.CurrentCell.ColumnIndex = 2 Then
            AddHandler CType(e.Control, TextBox).KeyPress, AddressOf TextBox_keyPress
        End If

    End Sub


    ''' <summary>
    ''' Keeps digits, the decimal point and control characters such as Backspace. Any other key is
    ''' marked handled and discarded, so a minus sign cannot be typed, while more than one point is
    ''' still accepted.
    ''' </summary>
    Private Sub TextBox_keyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        'Is Digit, or Deciaml point, or Control Character accepted
        If (Char.IsDigit(e.KeyChar) Or e.KeyChar = ".") Or Char.IsControl(e.KeyChar) Then
        Else
            e.Handled = True
        End If
    End Sub

End Class

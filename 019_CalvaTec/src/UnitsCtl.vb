''' <summary>
''' Column 0 of DataGridViewUnit holds the category name, column 1 the primary unit combo and column
''' 2 the alternate unit combo. Each row's Tag holds the category's internal name. Cells(2).Tag
''' holds the unit name left out of the alternate list because it is the current primary, so
''' DataGridViewUnit_CellValueChanged can put it back when the primary changes.
''' </summary>
Public Class UnitsCtl

#Region " Variables "

    ''' <summary>
    ''' While this is False, DataGridViewUnit_CellValueChanged does nothing, so the values written
    ''' by DisplayUnits and the reset do not trigger the alternate-list sync. Nothing in this class
    ''' sets it to True, so the host must set it once the grid is filled, or the sync never runs.
    ''' </summary>
    Public IsCompledLoaded As Boolean = False
    ''' <summary>
    ''' Only a confirmed reset that finishes without an exception sets this to True; this class
    ''' never clears or reads it.
    ''' </summary>
    Public oReset As Boolean = False

#End Region

#Region " Events "

    ''' <summary>
    ''' RadioButton.CheckedChanged fires both when a button is checked and when it is unchecked, so
    ''' switching systems raises both of these events; handlers should read RadImperial or RadMetric
    ''' rather than rely on which event fired.
    ''' </summary>
    Public Event UnitImperialChanged()
    Public Event UnitMetricChanged()

#End Region

#Region " Form Events "

    ''' <summary>
    ''' When isDataAlreadyMigratedFor700 is False, turning advanced mode on is refused and the box
    ''' is unchecked again; that unchecking re-enters this handler, which then only hides the panel.
    ''' </summary>
    Public Sub ChkAdvancedUnit_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ChkAdvancedUnit.CheckedChanged

        If (ChkAdvancedUnit.Checked = True) Then
            If CommonFunc.GetComponentDataObject.isDataAlreadyMigratedFor700 = False Then
                MsgBox(resManager.GetString("DataBaseIsNotMigratedMigrateYourDataBaseFromJalnovikLibraryManager"), MsgBoxStyle.Critical, Me.Text)
                ChkAdvancedUnit.Checked = False
                Exit Sub
            End If

            ' The grid is rebuilt from scratch every time advanced mode is turned on, so edits not
            ' yet saved elsewhere are lost.
            PanelUnit.Visible = True
            DisplayUnits()
        Else
            PanelUnit.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Builds one row per unit category of the active drawing and picks the primary and alternate
    ''' units for the selected system, falling back to the first listed unit. Any exception ends the
    ''' build silently and can leave the grid half filled.
    ''' </summary>
    Public Sub DisplayUnits()

        Dim oDgComboBoxCellUnit As New DataGridViewComboBoxCell
        Dim oDgComboBoxCellAlternateUnit As New DataGridViewComboBoxCell
        Try
            DataGridViewUnit.Rows.Clear()

            acDoc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument

            Dim oJalnoVikUnits As New HyDrawCAD2024_Utility.HyDrawUnits(acDoc, False)

            With oJalnoVikUnits.Categories
                For i As Integer = 0 To .UnitCategories.Length - 1
                    Dim iRow As Integer = DataGridViewUnit.Rows.Add()
                    ' The internal name goes on the row so callers can identify the category apart
                    ' from its display text.
                    DataGridViewUnit.Rows(iRow).Tag = .UnitCategories(i).InternalName.Trim
                    DataGridViewUnit.Rows(iRow).Cells(0).Value = .UnitCategories(i).Name.Trim
                    Dim strCatID As String = .UnitCategories(i).ID

                    '-- Set The DataGridViewComboBoxCell
                    oDgComboBoxCellUnit = DataGridViewUnit.Rows(iRow).Cells(1)
                    ' DisplayStyle Nothing draws the combo as plain text until the cell is edited;
                    ' DataGridViewUnit_CellMouseClick starts editing on the first click.
                    oDgComboBoxCellUnit.DisplayStyle = DataGridViewComboBoxDisplayStyle.Nothing
                    For j As Integer = 0 To .UnitCategories(i).Units.Length - 1
                        ' Items hold the unescaped names, and the matches below unescape the
                        ' stored DisplayName the same way; when no item matches, the first item
                        ' is used.
                        oDgComboBoxCellUnit.Items.Add(ReplaceCharatersFromXmlString(.UnitCategories(i).Units(j).DisplayName.Trim))
                    Next
                    ' Items are sorted, so the fallback Items(0) is the alphabetically first unit:
                    ' for "mm", "cm" and "m" it is "cm".
                    oDgComboBoxCellUnit.Sorted = True


                    Dim strDefaultUnit As String
                    Dim strAlternateUnit As String
                    ' When neither radio button is checked, the metric defaults are used.
                    If (RadImperial.Checked = True) Then
                        strDefaultUnit = .UnitCategories(i).PrimaryUnitImperial
                        strAlternateUnit = .UnitCategories(i).AlternateUnitImperial
                    Else
                        strDefaultUnit = .UnitCategories(i).PrimaryUnitMetric
                        strAlternateUnit = .UnitCategories(i).AlternateUnitMetric
                    End If

                    ' With no stored default, the first sorted unit is used; a category with no
                    ' units leaves the cell empty.
                    If (strDefaultUnit = String.Empty) Then
                        If oDgComboBoxCellUnit.Items.Count > 0 Then
                            DataGridViewUnit.Rows(iRow).Cells(1).Value = oDgComboBoxCellUnit.Items(0)
                        End If
                    Else
                        Try
                            ' Both operands of And are always evaluated, so the lookup runs even
                            ' on an empty list; any exception it raises falls to the Catch below,
                            ' which uses the same first-item fallback.
                            If ((oDgComboBoxCellUnit.Items.Count > 0) And (oDgComboBoxCellUnit.Items.Contains(ReplaceCharatersFromXmlString(.UnitCategories(i).UnitByInternalName(strDefaultUnit).DisplayName.Trim)) = True)) Then
                                DataGridViewUnit.Rows(iRow).Cells(1).Value = ReplaceCharatersFromXmlString(.UnitCategories(i).UnitByInternalName(strDefaultUnit).DisplayName.Trim)
                            Else
                                If oDgComboBoxCellUnit.Items.Count > 0 Then
                                    DataGridViewUnit.Rows(iRow).Cells(1).Value = oDgComboBoxCellUnit.Items(0)
                                End If
                            End If
                        Catch ex As Exception
                            If oDgComboBoxCellUnit.Items.Count > 0 Then
                                DataGridViewUnit.Rows(iRow).Cells(1).Value = oDgComboBoxCellUnit.Items(0)
                            End If
                        End Try
                    End If

                    '----------------------------------------
                    oDgComboBoxCellAlternateUnit = DataGridViewUnit.Rows(iRow).Cells(2)
                    oDgComboBoxCellAlternateUnit.DisplayStyle = DataGridViewComboBoxDisplayStyle.Nothing

                    ' The blank entry lets the alternate be "none". An empty string sorts before
                    ' every name, so after sorting it is always Items(0).
                    oDgComboBoxCellAlternateUnit.Items.Add("")
                    For k As Integer = 0 To .UnitCategories(i).Units.Length - 1
                        ' The unit chosen as primary is left out of the alternate list. Its unescaped
                        ' display name is kept in Cells(2).Tag for the later swap.
                        If (ReplaceCharatersFromXmlString(.UnitCategories(i).Units(k).DisplayName.Trim) <> DataGridViewUnit.Rows(iRow).Cells(1).Value) Then
                            oDgComboBoxCellAlternateUnit.Items.Add(ReplaceCharatersFromXmlString(.UnitCategories(i).Units(k).DisplayName.Trim))
                        Else
                            DataGridViewUnit.Rows(iRow).Cells(2).Tag = ReplaceCharatersFromXmlString(.UnitCategories(i).Units(k).DisplayName.Trim)
                        End If
                    Next
                    oDgComboBoxCellAlternateUnit.Sorted = True


                    ' Unlike the primary, a missing or unmatched alternate becomes blank rather
                    ' than the first unit.
                    If (strAlternateUnit = String.Empty) Then
                        DataGridViewUnit.Rows(iRow).Cells(2).Value = ""
                    Else
                        Try
                            If ((oDgComboBoxCellAlternateUnit.Items.Count > 0) And (oDgComboBoxCellAlternateUnit.Items.Contains(ReplaceCharatersFromXmlString(.UnitCategories(i).UnitByInternalName(strAlternateUnit).DisplayName.Trim)) = True)) Then
                                DataGridViewUnit.Rows(iRow).Cells(2).Value = ReplaceCharatersFromXmlString(.UnitCategories(i).UnitByInternalName(strAlternateUnit).DisplayName.Trim)
                            Else
                                DataGridViewUnit.Rows(iRow).Cells(2).Value = ""
                            End If
                        Catch ex As Exception
                            DataGridViewUnit.Rows(iRow).Cells(2).Value = ""
                        End Try
                    End If
                Next
            End With
            oJalnoVikUnits = Nothing

            ' Rows were added in source order; the sort by category name runs only after every row
            ' is complete.
            DataGridViewUnit.Sort(DataGridViewUnit.Columns(0), System.ComponentModel.ListSortDirection.Ascending)

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' "&amp;amp;" is replaced first, so a doubly escaped "&amp;amp;lt;" becomes "&amp;lt;" and
    ''' then "&lt;". "&amp;deg;" and "??" both become the degree sign, and "&amp;mu;" becomes μ.
    ''' </summary>
    Private Function ReplaceCharatersFromXmlString(ByVal s As String) As String
        s = s.Replace("&amp;", "&")
        s = s.Replace("&lt;", "<")
        s = s.Replace("&gt;", ">")
        s = s.Replace("&quot;", Chr(34))
        s = s.Replace("&apos;", "'")
        s = s.Replace("&deg;", "°")
        s = s.Replace("??", "°")
        s = s.Replace("&mu;", "μ")
        Return s
    End Function

    ''' <summary>
    ''' After the user confirms, rebuilds the rows from the general data tables rather than from the
    ''' drawing. The primary unit comes from GetDefaultUnit for the selected system. The alternate
    ''' list is rebuilt, but no alternate value is set, and the rows are not re-sorted as in
    ''' DisplayUnits.
    ''' </summary>
    Private Sub ButtonResetUnit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonResetUnit.Click

        Dim oDTUnitCategories As DataTable = Nothing
        Dim oDatatable As DataTable

        If (MsgBox(resManager.GetString("ThisWillRestoreAllTheDefaultUnits"), MsgBoxStyle.OkCancel, msgCaption) = MsgBoxResult.Ok) Then

            Dim strDefaultUnitname As String
            Dim oDgComboBoxCellUnit As New DataGridViewComboBoxCell
            Dim oDgComboBoxCellAlternateUnit As New DataGridViewComboBoxCell

            Try
                oDTUnitCategories = CommonFunc.GetHyDrawGenData.GetUnitsCategories
                If (Not oDTUnitCategories Is Nothing) Then
                    DataGridViewUnit.Rows.Clear()

                    For i As Integer = 0 To oDTUnitCategories.Rows.Count - 1
                        Dim iRow As Integer = DataGridViewUnit.Rows.Add()
                        ' Table column 2 goes to the row Tag and column 1 to the visible name.
                        ' Column 0 is the category ID, which the loop below uses to fetch that
                        ' category's units.
                        DataGridViewUnit.Rows(iRow).Tag = oDTUnitCategories.Rows(i)(2)
                        DataGridViewUnit.Item(0, iRow).Value = oDTUnitCategories.Rows(i)(1)
                        DataGridViewUnit.Item(0, iRow).Tag = oDTUnitCategories.Rows(i)(0)
                    Next
                End If

                For iRow As Integer = 0 To DataGridViewUnit.Rows.Count - 1
                    ' Column 0 of the returned table is the unit name used as the combo item.
                    oDatatable = CommonFunc.GetHyDrawGenData.GetUnitsByCategoryID(DataGridViewUnit.Item(0, iRow).Tag)

                    '-- Set The DataGridViewComboBoxCell
                    oDgComboBoxCellUnit = DataGridViewUnit.Rows(iRow).Cells(1)
                    oDgComboBoxCellUnit.DisplayStyle = DataGridViewComboBoxDisplayStyle.Nothing
                    For j As Integer = 0 To oDatatable.Rows.Count - 1
                        oDgComboBoxCellUnit.Items.Add(oDatatable.Rows(j).Item(0).ToString.Trim)
                    Next
                    oDgComboBoxCellUnit.Sorted = True


                    If (RadImperial.Checked = True) Then
                        ' The default is looked up by the category's display name (cell 0 Value),
                        ' not by its ID.
                        strDefaultUnitname = CommonFunc.GetHyDrawGenData.GetDefaultUnit(DataGridViewUnit.Rows(iRow).Cells(0).Value, HyDrawSystem.Utilities.EnumUnitType.Imperial)
                    Else
                        strDefaultUnitname = CommonFunc.GetHyDrawGenData.GetDefaultUnit(DataGridViewUnit.Rows(iRow).Cells(0).Value, HyDrawSystem.Utilities.EnumUnitType.Metric)
                    End If

                    If (strDefaultUnitname.Trim = String.Empty) Then
                        If oDgComboBoxCellUnit.Items.Count > 0 Then
                            DataGridViewUnit.Rows(iRow).Cells(1).Value = oDgComboBoxCellUnit.Items(0)
                        End If
                    Else
                        Try
                            If ((oDgComboBoxCellUnit.Items.Count > 0) And (oDgComboBoxCellUnit.Items.Contains(strDefaultUnitname.Trim) = True)) Then
                                DataGridViewUnit.Rows(iRow).Cells(1).Value = strDefaultUnitname.Trim
                            Else
                                If oDgComboBoxCellUnit.Items.Count > 0 Then
                                    DataGridViewUnit.Rows(iRow).Cells(1).Value = oDgComboBoxCellUnit.Items(0)
                                End If
                            End If
                        Catch ex As Exception
                            If oDgComboBoxCellUnit.Items.Count > 0 Then
                                DataGridViewUnit.Rows(iRow).Cells(1).Value = oDgComboBoxCellUnit.Items(0)
                            End If
                        End Try
                    End If


                    '----------------------------------------
                    oDgComboBoxCellAlternateUnit = DataGridViewUnit.Rows(iRow).Cells(2)
                    oDgComboBoxCellAlternateUnit.DisplayStyle = DataGridViewComboBoxDisplayStyle.Nothing

                    oDgComboBoxCellAlternateUnit.Items.Add("")

                    For j As Integer = 0 To oDatatable.Rows.Count - 1
                        ' The same exclusion as in DisplayUnits, but here the names are compared
                        ' trimmed and without unescaping.
                        If (oDatatable.Rows(j).Item(0).ToString.Trim <> DataGridViewUnit.Rows(iRow).Cells(1).Value.Trim) Then
                            oDgComboBoxCellAlternateUnit.Items.Add(oDatatable.Rows(j).Item(0).ToString.Trim)
                        Else
                            DataGridViewUnit.Rows(iRow).Cells(2).Tag = oDatatable.Rows(j).Item(0).ToString.Trim
                        End If
                    Next
                    oDgComboBoxCellAlternateUnit.Sorted = True
                Next

                ' This is reached only when every row was processed without an exception.
                oReset = True

            Catch ex As Exception
                MsgBox(ex.Message, MsgBoxStyle.Critical, msgCaption)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Hiding the column does not clear the alternate values already chosen.
    ''' </summary>
    Private Sub ChkDuaUnit_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ChkDualUnit.CheckedChanged

        If (ChkDualUnit.Checked = True) Then
            DataGridViewUnit.Columns(2).Visible = True
        Else
            DataGridViewUnit.Columns(2).Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Header clicks have RowIndex -1 and are ignored. Any other click puts the cell into edit mode
    ''' at once, with its text selected, so the combo editor opens on the first click.
    ''' </summary>
    Private Sub DataGridViewUnit_CellMouseClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles DataGridViewUnit.CellMouseClick
        If (e.RowIndex < 0) Then
            Exit Sub
        End If
        DataGridViewUnit.BeginEdit(True)
    End Sub

    ''' <summary>
    ''' Keeps the primary unit out of the alternate list. Example: primary changes from "mm" to
    ''' "cm"; "mm" is added back, "cm" is removed and stored in the Tag, and an alternate of "cm"
    ''' becomes Items(0), the blank entry.
    ''' </summary>
    Private Sub DataGridViewUnit_CellValueChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DataGridViewUnit.CellValueChanged

        If (IsCompledLoaded = False) Then
            Exit Sub
        End If

        Dim selStr As String = DataGridViewUnit.Rows(e.RowIndex).Cells(1).Value

        If (e.ColumnIndex = 1) Then

            Dim oDgComboBoxCellAlternateUnit As DataGridViewComboBoxCell = DataGridViewUnit.Rows(e.RowIndex).Cells(2)

            ' A Tag that is Nothing compares equal to "" in VB, so on the first change nothing is
            ' added back.
            If (DataGridViewUnit.Rows(e.RowIndex).Cells(2).Tag <> "") Then
                oDgComboBoxCellAlternateUnit.Items.Add(DataGridViewUnit.Rows(e.RowIndex).Cells(2).Tag)
            End If

            oDgComboBoxCellAlternateUnit.Items.Remove(selStr)
            DataGridViewUnit.Rows(e.RowIndex).Cells(2).Tag = selStr
            oDgComboBoxCellAlternateUnit.Sorted = True

            If (DataGridViewUnit.Rows(e.RowIndex).Cells(2).Value = selStr) Then
                DataGridViewUnit.Rows(e.RowIndex).Cells(2).Value = oDgComboBoxCellAlternateUnit.Items(0)
            End If
            ' Refreshes the edited primary cell after the alternate cell was changed.
            DataGridViewUnit.UpdateCellValue(e.ColumnIndex, e.RowIndex)
        End If

    End Sub

#End Region

#Region " Private Methods "

    ''' <summary>
    ''' Returns a new Units that holds, in their original order, only the categories whose
    ''' InternalName is a key in oCurrentUnitCat; an empty collection gives an empty result.
    ''' </summary>
    Public Function UnusedUnitCategory(ByVal oUnitCategories As HyDrawCAD2024_Utility.HyDrawUnits.Units, ByVal oCurrentUnitCat As Collection) As HyDrawCAD2024_Utility.HyDrawUnits.Units

        Dim oRetValUnits As New HyDrawCAD2024_Utility.HyDrawUnits.Units

        If oCurrentUnitCat.Count > 0 Then
            For Each oUnitCategory As HyDrawCAD2024_Utility.HyDrawUnits.UnitCategory In oUnitCategories.UnitCategories
                If (oCurrentUnitCat.Contains(oUnitCategory.InternalName) = True) Then
                    oRetValUnits.AddCaterory(oUnitCategory)
                End If
            Next
        End If
        Return oRetValUnits
    End Function

    Private Sub RadImperial_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadImperial.CheckedChanged
        ' Raised for both checking and unchecking of the Imperial button.
        RaiseEvent UnitImperialChanged()
    End Sub

    Private Sub RadMetric_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadMetric.CheckedChanged
        RaiseEvent UnitMetricChanged()
    End Sub

#End Region

End Class

Imports System.Windows.Forms

Partial Class FSettings
    Inherits System.Windows.Forms.Form

    Private Sub LoadUnits()
        Try
            ' Contains is tested in this order, so a value holding more than one of these words
            ' resolves to the first match, and a value holding none falls back to Hydraulic.
            If oConfig.Application.Contains("Hydraulic") Then
                RadHydraulic.Checked = True
            ElseIf oConfig.Application.Contains("Pneumatic") Then
                RadPneumatic.Checked = True
            ElseIf oConfig.Application.Contains("Electrical") Then
                RadElectrical.Checked = True
            Else
                RadHydraulic.Checked = True
            End If

            ' Changing Checked raises the matching CheckedChanged handler, which refreshes
            ' captions and sizes only if isInitialise is already True.
            If oConfig.DrawingUnit = HyDrawCAD2024_Utility.Settings.EnumUnitType.INCH Then
                RadImperial.Checked = True
            Else
                ' RadMetric is default
                RadMetric.Checked = True
            End If

            If oConfig.DisplayDualUnit Then
                ChkDualUnit.Checked = True
                ' Column 2 is the alternate unit column, shown only while dual units are on.
                DataGridViewUnit.Columns(2).Visible = True
            Else
                ChkDualUnit.Checked = False
                DataGridViewUnit.Columns(2).Visible = False
            End If

            ' CheckedChanged fires only on a real change, so setting False on an already unchecked
            ' box raises nothing; the handler is called directly so the unchecked state is applied
            ' every time.
            ChkAdvancedUnit.Checked = False
            ChkAdvancedUnit_CheckedChanged(Nothing, Nothing)
        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' Rebuilds the unit grid from the categories HyDrawUnits reports for acDoc. For each category
    ''' it fills the primary list with decoded display names, picks the primary unit stored for the
    ''' current unit system, then fills the alternate list with every other unit plus a blank entry
    ''' and picks the stored alternate. Any exception ends the rebuild silently, leaving the rows
    ''' added so far.
    ''' </summary>
    Private Sub DisplayUnits()
        Try
            Dim iRowIndex As Int32
            ' Cleared first because the unit handlers call this on every switch; without it the
            ' rows would pile up.
            DataGridViewUnit.Rows.Clear()
            Dim ComboBoxCell1 As New DataGridViewComboBoxCell
            Dim ComboBoxCell2 As New DataGridViewComboBoxCell
            Dim hdu As New HyDrawCAD2024_Utility.HyDrawUnits(acDoc, False)
            Dim oUnitCategories As HyDrawCAD2024_Utility.HyDrawUnits.Units = hdu.Categories
            If oUnitCategories IsNot Nothing Then
                For i As Integer = 0 To oUnitCategories.UnitCategories.Length - 1
                    iRowIndex = DataGridViewUnit.Rows.Add
                    ' The trimmed internal name goes into the row Tag, where SaveUnitInXML reads
                    ' it back to match rows to categories.
                    DataGridViewUnit.Rows(iRowIndex).Tag = oUnitCategories.UnitCategories(i).InternalName.Trim
                    DataGridViewUnit.Rows(iRowIndex).Cells(0).Value = oUnitCategories.UnitCategories(i).Name.Trim
                    oUnitCategories.UnitCategories(i).ID.ToString()
                    ComboBoxCell1 = DataGridViewUnit.Rows(iRowIndex).Cells(1)
                    ComboBoxCell1.DisplayStyle = DataGridViewComboBoxDisplayStyle.Nothing

                    For j As Integer = 0 To oUnitCategories.UnitCategories(i).Units.Length - 1
                        ComboBoxCell1.Items.Add(ReplaceCharatersFromXmlString(oUnitCategories.UnitCategories(i).Units(j).DisplayName.Trim))
                    Next
                    ' Sorting makes Items(0), the fallback primary, the alphabetically first
                    ' display name rather than the first one in the category.
                    ComboBoxCell1.Sorted = True
                    ' populate primary unit
                    Dim strPrimaryUnit As String
                    Dim sztrAlternateUnit As String
                    ' The radio state at call time decides which stored pair, imperial or metric,
                    ' seeds the two combos.
                    If RadImperial.Checked Then
                        strPrimaryUnit = oUnitCategories.UnitCategories(i).PrimaryUnitImperial
                        sztrAlternateUnit = oUnitCategories.UnitCategories(i).AlternateUnitImperial
                    Else
                        strPrimaryUnit = oUnitCategories.UnitCategories(i).PrimaryUnitMetric
                        sztrAlternateUnit = oUnitCategories.UnitCategories(i).AlternateUnitMetric
                    End If

                    ' Fallback rule: with no stored primary, an unknown one, or a lookup that
                    ' throws, the first sorted item is chosen; with an empty list the cell stays
                    ' unset.
                    If strPrimaryUnit = String.Empty Then
                        If ComboBoxCell1.Items.Count > 0 Then
                            DataGridViewUnit.Rows(iRowIndex).Cells(1).Value = ComboBoxCell1.Items(0)
                        End If
                    Else
                        Try
                            ' And evaluates both sides, so UnitByInternalName runs even when the
                            ' list is empty; if it throws, the Catch below picks the first item.
                            If ComboBoxCell1.Items.Count > 0 And ComboBoxCell1.Items.Contains(ReplaceCharatersFromXmlString(oUnitCategories.UnitCategories(i).UnitByInternalName(strPrimaryUnit).DisplayName.Trim)) Then
                                DataGridViewUnit.Rows(iRowIndex).Cells(1).Value = ReplaceCharatersFromXmlString(oUnitCategories.UnitCategories(i).UnitByInternalName(strPrimaryUnit).DisplayName.Trim)
                            Else
                                If ComboBoxCell1.Items.Count > 0 Then
                                    DataGridViewUnit.Rows(iRowIndex).Cells(1).Value = ComboBoxCell1.Items(0)
                                End If
                            End If
                        Catch
                            If ComboBoxCell1.Items.Count > 0 Then
                                DataGridViewUnit.Rows(iRowIndex).Cells(1).Value = ComboBoxCell1.Items(0)
                            End If
                        End Try
                    End If

                    ComboBoxCell2 = DataGridViewUnit.Rows(iRowIndex).Cells(2)
                    ComboBoxCell2.DisplayStyle = DataGridViewComboBoxDisplayStyle.Nothing
                    ' The blank entry lets the user pick no alternate; after sorting it comes
                    ' first, since the empty string sorts before any name.
                    ComboBoxCell2.Items.Add("")
                    For j As Integer = 0 To oUnitCategories.UnitCategories(i).Units.Length - 1

                        ' The unit already chosen as primary is left out of the alternate list, so
                        ' primary and alternate start out different; for that unit its undecoded
                        ' display name is kept in the cell's Tag instead.
                        If ReplaceCharatersFromXmlString(oUnitCategories.UnitCategories(i).Units(j).DisplayName.Trim) <> DataGridViewUnit.Rows(iRowIndex).Cells(1).Value Then
                            ComboBoxCell2.Items.Add(ReplaceCharatersFromXmlString(oUnitCategories.UnitCategories(i).Units(j).DisplayName.Trim))
                        Else
                            DataGridViewUnit.Rows(iRowIndex).Cells(2).Tag = oUnitCategories.UnitCategories(i).Units(j).DisplayName.Trim
                        End If
                    Next
                    ComboBoxCell2.Sorted = True
                    ' The alternate defaults to blank when none is stored, when the stored unit is
                    ' not in the list (for example because it is the primary), or when the lookup
                    ' throws.
                    If sztrAlternateUnit = String.Empty Then
                        DataGridViewUnit.Rows(iRowIndex).Cells(2).Value = ""
                    Else
                        Try
                            If ComboBoxCell2.Items.Count > 0 And ComboBoxCell2.Items.Contains(ReplaceCharatersFromXmlString(oUnitCategories.UnitCategories(i).UnitByInternalName(sztrAlternateUnit).DisplayName.Trim)) Then
                                DataGridViewUnit.Rows(iRowIndex).Cells(2).Value = ReplaceCharatersFromXmlString(oUnitCategories.UnitCategories(i).UnitByInternalName(sztrAlternateUnit).DisplayName.Trim)
                            Else
                                DataGridViewUnit.Rows(iRowIndex).Cells(2).Value = ""
                            End If
                        Catch
                            DataGridViewUnit.Rows(iRowIndex).Cells(2).Value = ""
                        End Try
                    End If

                Next
            End If


        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Walks the table rows and returns True at the first row whose column 0 equals UnitCategoryID;
    ''' an empty table returns False.
    ''' </summary>
    Private Function IsExistinDataTable(ByVal UnitCategoryID As Integer, ByVal oTable As DataTable)
        For j As Integer = 0 To oTable.Rows.Count - 1
            If UnitCategoryID = oTable.Rows(j).Item(0) Then
                Return True
            End If
        Next
        Return False
    End Function
    ''' <summary>
    ''' Runs only once isInitialise is True and only for the newly checked button, since unchecking
    ''' also raises CheckedChanged.
    ''' </summary>
    Private Sub RadImperial_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadImperial.CheckedChanged
        If isInitialise Then
            If RadImperial.Checked Then

                ConnectionCtl1.ImperialUnit = True
                ListsCtl1.IsMetricUnitType = False
                GaugePortCtl1.LblUnitDstFrmPort.Text = "inch"
                GaugePortCtl1.LblUnitConnDst.Text = "inch"
                MiscClt1.LblUnitCaption1.Text = "inch"
                MiscClt1.LblUnitCaption2.Text = "inch"
                MiscClt1.LblUnitCaption3.Text = "inch"
                MiscClt1.LblUnitCaption4.Text = "inch"
                MiscClt1.LblEnvelopeUnit.Text = "inch"
                ConnectionCtl1.Lbldotsizeunit.Text = "inch"
                ConnectionCtl1.Lbljumperunit.Text = "inch"
                ' DisplayUnits reads RadImperial.Checked, which is already True here, so the
                ' rebuilt grid shows the imperial primary and alternate units; with the advanced
                ' box off the grid is left alone.
                If ChkAdvancedUnit.Checked Then
                    DisplayUnits()
                End If
                ConnectionCtl1.lblVelocityUnit1.Text = HyDrawCAD2024_Utility.CUtility.GetVelocityUnit(HyDrawCAD2024_Utility.Settings.EnumUnitType.INCH)
                ConnectionCtl1.lblVelocityUnit2.Text = ConnectionCtl1.lblVelocityUnit1.Text
                ' NumericUpDown throws if Value falls outside Minimum..Maximum, so the maximum is
                ' set before the config values; a stored inch size above 2 raises an exception
                ' from this handler.
                MiscClt1.NumericItemID.Maximum = 2
                MiscClt1.NumericDisplayProp.Maximum = 2
                MiscClt1.NumericList.Maximum = 2
                MiscClt1.NumericSolTextProp.Maximum = 2
                MiscClt1.NumericItemID.Value = oConfig.ItemNoTextSizeIN
                MiscClt1.NumericDisplayProp.Value = oConfig.DisplayTextSizeIN
                MiscClt1.NumericList.Value = oConfig.ListTextSizeIN
                MiscClt1.NumericSolTextProp.Value = oConfig.SolenoidTextSizeIN

                GaugePortCtl1.TxtDstfrmPort.Text = oConfig.PortDistanceIN
                GaugePortCtl1.TxtConnDist.Text = oConfig.ConnectionDistanceIN
                ConnectionCtl1.TxtDotSize.Text = oConfig.ConnectorSizeIN
                ConnectionCtl1.TxtJumperSize.Text = oConfig.JumperRadiusIN
                ' One failing lookup or out-of-range size stops the remaining assignments, leaving
                ' those spinners at their old values, and the error is swallowed.
                Try
                    ListsCtl1.PartListTextSize.Value = ListsCtl1.GetTextSize("PARTLIST", "INCH")
                    ListsCtl1.PortListTextSize.Value = ListsCtl1.GetTextSize("PORTLIST", "INCH")
                    ListsCtl1.HoseListTextSize.Value = ListsCtl1.GetTextSize("HOSELIST", "INCH")
                    ListsCtl1.NetListTextSize.Value = ListsCtl1.GetTextSize("NETLIST", "INCH")
                    ListsCtl1.ActuationListTextSize.Value = ListsCtl1.GetTextSize("ACTUATIONLIST", "INCH")
                    ListsCtl1.DesignNoteTextSize.Value = ListsCtl1.GetTextSize("DESIGNLIST", "INCH")
                Catch ex As Exception

                End Try

                ListsCtl1.LblUnit1.Text = "inch"
                ListsCtl1.LblUnit2.Text = "inch"
                ListsCtl1.LblUnit3.Text = "inch"
                ListsCtl1.LblUnit4.Text = "inch"
                ListsCtl1.LblUnit5.Text = "inch"
                ListsCtl1.LblUnit6.Text = "inch"
                ListsCtl1.PopulateFormatsSettingsValue("")

                ' The line-weight list is refilled before the envelope weight index is looked up
                ' and selected.
                SetLineWeightDropdownlist()
                MiscClt1.ComboEnvLweight.SelectedIndex = GetLineWeightindex(oConfig.EnvelopeLineWeight, True)

                ' The argument pair is the reverse of the one the metric handler passes.
                ConnectionCtl1.UpdateConnectionLines("Imperial", "MM")

            End If
        End If
    End Sub

    ''' <summary>
    ''' Scales value by convfact and rounds to Prec decimals; e.g. 10 × 0.0393701 = 0.393701, which
    ''' rounds to 0.394 at 3 decimals. Math.Round defaults to round-half-to-even, so 0.125 at 2
    ''' decimals gives 0.12.
    ''' </summary>
    Private Function UnitConversion(ByVal value As Double, ByVal Prec As Integer, ByVal convfact As Double) As Double
        Return Math.Round(value * convfact, Prec)
    End Function

    ''' <summary>
    ''' Metric counterpart of RadImperial_CheckedChanged: the same steps with mm captions, the MM
    ''' config values and a maximum of 25.
    ''' </summary>
    Private Sub RadMetric_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadMetric.CheckedChanged
        If isInitialise Then
            If RadMetric.Checked Then
                ConnectionCtl1.ImperialUnit = False
                ListsCtl1.IsMetricUnitType = True
                GaugePortCtl1.LblUnitDstFrmPort.Text = "mm"
                GaugePortCtl1.LblUnitConnDst.Text = "mm"
                MiscClt1.LblUnitCaption1.Text = "mm"
                MiscClt1.LblUnitCaption2.Text = "mm"
                MiscClt1.LblUnitCaption3.Text = "mm"
                MiscClt1.LblUnitCaption4.Text = "mm"
                MiscClt1.LblEnvelopeUnit.Text = "mm"
                ConnectionCtl1.Lbljumperunit.Text = "mm"
                ConnectionCtl1.Lbldotsizeunit.Text = "mm"
                ' DisplayUnits takes the metric primary and alternate whenever RadImperial is not
                ' checked.
                If ChkAdvancedUnit.Checked Then
                    DisplayUnits()
                End If
                ConnectionCtl1.lblVelocityUnit1.Text = HyDrawCAD2024_Utility.CUtility.GetVelocityUnit(HyDrawCAD2024_Utility.Settings.EnumUnitType.MM)
                ConnectionCtl1.lblVelocityUnit2.Text = ConnectionCtl1.lblVelocityUnit1.Text
                ' Maxima go up to 25 before the mm values are assigned, for the same range rule as
                ' in the inch handler.
                MiscClt1.NumericItemID.Maximum = 25
                MiscClt1.NumericDisplayProp.Maximum = 25
                MiscClt1.NumericList.Maximum = 25
                MiscClt1.NumericSolTextProp.Maximum = 25
                MiscClt1.NumericItemID.Value = oConfig.ItemNoTextSizeMM
                MiscClt1.NumericDisplayProp.Value = oConfig.DisplayTextSizeMM
                MiscClt1.NumericList.Value = oConfig.ListTextSizeMM
                MiscClt1.NumericSolTextProp.Value = oConfig.SolenoidTextSizeMM
                GaugePortCtl1.TxtDstfrmPort.Text = oConfig.PortDistanceMM
                GaugePortCtl1.TxtConnDist.Text = oConfig.ConnectionDistanceMM
                ConnectionCtl1.TxtDotSize.Text = oConfig.ConnectorSizeMM
                ConnectionCtl1.TxtJumperSize.Text = oConfig.JumperRadiusMM

                ' The list spinners' maxima are raised to 25 before their values are set; the inch
                ' handler does not change these maxima.
                ListsCtl1.PartListTextSize.Maximum = 25
                ListsCtl1.PortListTextSize.Maximum = 25
                ListsCtl1.NetListTextSize.Maximum = 25
                ListsCtl1.HoseListTextSize.Maximum = 25
                ListsCtl1.ActuationListTextSize.Maximum = 25
                ListsCtl1.DesignNoteTextSize.Maximum = 25

                Try
                    ListsCtl1.PartListTextSize.Value = ListsCtl1.GetTextSize("PARTLIST", "MM")
                    ListsCtl1.PortListTextSize.Value = ListsCtl1.GetTextSize("PORTLIST", "MM")
                    ListsCtl1.HoseListTextSize.Value = ListsCtl1.GetTextSize("HOSELIST", "MM")
                    ListsCtl1.NetListTextSize.Value = ListsCtl1.GetTextSize("NETLIST", "MM")
                    ListsCtl1.ActuationListTextSize.Value = ListsCtl1.GetTextSize("ACTUATIONLIST", "MM")
                    ListsCtl1.DesignNoteTextSize.Value = ListsCtl1.GetTextSize("DESIGNLIST", "MM")
                Catch ex As Exception

                End Try

                ListsCtl1.LblUnit1.Text = "mm"
                ListsCtl1.LblUnit2.Text = "mm"
                ListsCtl1.LblUnit3.Text = "mm"
                ListsCtl1.LblUnit4.Text = "mm"
                ListsCtl1.LblUnit5.Text = "mm"
                ListsCtl1.LblUnit6.Text = "mm"

                ListsCtl1.PopulateFormatsSettingsValue("")
                SetLineWeightDropdownlist()
                MiscClt1.ComboEnvLweight.SelectedIndex = GetLineWeightindex(oConfig.EnvelopeLineWeight, True)
                ConnectionCtl1.UpdateConnectionLines("MM", "Imperial")
            End If
        End If
    End Sub
    ''' <summary>
    ''' Copies the form's choices into oConfig, then writes the unit grid through SaveUnitInXML. The
    ''' order matters: SaveUnitInXML and ResetPrecision both read oReset, which is cleared only
    ''' after them. The advanced-unit box is stored in My.Settings.ShowUnit and saved at once.
    ''' </summary>
    Public Sub SaveUnits()
        ' With no application button checked this falls back to Hydraulic, matching LoadUnits.
        If RadHydraulic.Checked Then
            oConfig.Application = "Hydraulic"
        ElseIf RadPneumatic.Checked Then
            oConfig.Application = "Pneumatic"
        ElseIf RadElectrical.Checked Then
            oConfig.Application = "Electrical"
        Else
            oConfig.Application = "Hydraulic"
        End If

        If RadImperial.Checked Then
            oConfig.DrawingUnit = HyDrawCAD2024_Utility.Settings.EnumUnitType.INCH
        Else
            ' RadMetric is default
            oConfig.DrawingUnit = HyDrawCAD2024_Utility.Settings.EnumUnitType.MM
        End If

        If ChkDualUnit.Checked Then
            oConfig.DisplayDualUnit = True
        Else
            oConfig.DisplayDualUnit = False
        End If
        SaveUnitInXML()
        If oReset Then
            ResetPrecision()

        End If
        If ChkAdvancedUnit.Checked Then
            My.Settings.ShowUnit = True
        Else
            My.Settings.ShowUnit = False
        End If
        My.Settings.Save()

        oReset = False

    End Sub


    ''' <summary>
    ''' Writes each grid row's primary and alternate choice into the unit categories of a fresh
    ''' HyDrawUnits, matched by the row Tag. Rows whose category is not on file become new
    ''' categories built from the row; existing ones get their unit-system fields updated, and with
    ''' oReset also their name, ID and unit list. Afterwards the set is narrowed to the categories
    ''' present in the grid before being assigned back.
    ''' </summary>
    Private Sub SaveUnitInXML()
        Try
            Dim sztrAlternateUnit As String
            Dim sztrPrimaryUnit As String = String.Empty
            Dim sztrAlternateUnitInternalName As String = String.Empty
            Dim sztrPrimaryUnitInternalName As String = String.Empty
            Dim hdu As New HyDrawCAD2024_Utility.HyDrawUnits(acDoc, oReset)
            Dim oUnitCategories As HyDrawCAD2024_Utility.HyDrawUnits.Units = hdu.Categories
            ' Collects the internal name of every grid row, used as both key and item; duplicates
            ' are skipped, and VB Collection keys compare case-insensitively.
            Dim oCurrentUnitCat As New Collection
            Try
                For i As Integer = 0 To DataGridViewUnit.RowCount - 1
                    Try
                    ' Reset per row so a previous row's names cannot carry over into this one.
                    sztrPrimaryUnitInternalName = String.Empty
                    sztrAlternateUnitInternalName = String.Empty
                    sztrPrimaryUnit = String.Empty
                    sztrAlternateUnit = String.Empty
                    If oCurrentUnitCat.Contains(DataGridViewUnit.Rows(i).Tag.ToString()) = False Then
                        oCurrentUnitCat.Add(DataGridViewUnit.Rows(i).Tag.ToString(), DataGridViewUnit.Rows(i).Tag.ToString())
                    End If
                    ' UnitCategoryExist decides between building a new category from the row and
                    ' updating the stored one.
                    If oUnitCategories.UnitCategoryExist(DataGridViewUnit.Rows(i).Tag.ToString()) = False Then
                        Dim ComboBoxCell As New DataGridViewComboBoxCell
                        ComboBoxCell = DataGridViewUnit.Rows(i).Cells(1)
                        Dim oUnitCategory As New HyDrawCAD2024_Utility.HyDrawUnits.UnitCategory
                        oUnitCategory.Name = DataGridViewUnit.Rows(i).Cells(0).Value
                        oUnitCategory.InternalName = DataGridViewUnit.Rows(i).Tag.ToString
                        ' The ID comes from GetHyDrawGenData by internal name, not from the grid.
                        oUnitCategory.ID = GetHyDrawGenData.GetCategoryIDByInternalName(DataGridViewUnit.Rows(i).Tag.ToString)
                        sztrPrimaryUnit = DataGridViewUnit.Rows(i).Cells(1).Value
                        ' add new unit to config file
                        Dim ouUnits(ComboBoxCell.Items.Count - 1) As HyDrawCAD2024_Utility.HyDrawUnits.Unit
                        For j As Integer = 0 To ComboBoxCell.Items.Count - 1
                            Dim ouUnit As New HyDrawCAD2024_Utility.HyDrawUnits.Unit
                            ouUnit.DisplayName = ComboBoxCell.Items(j).ToString.Trim
                            ouUnit.InternalName = CommonModule.GetHyDrawGenData.GetUnitInternalName(ComboBoxCell.Items(j).ToString.Trim)
                            ouUnits(j) = ouUnit
                        Next
                        oUnitCategory.Units = ouUnits
                        ' A blank or Nothing alternate counts as none, since VB treats Nothing as
                        ' an empty string in this comparison; alternates are read only with dual
                        ' units on.
                        If ChkDualUnit.Checked AndAlso DataGridViewUnit.Rows(i).Cells(2).Value <> "" Then
                            sztrAlternateUnit = DataGridViewUnit.Rows(i).Cells(2).Value
                            sztrAlternateUnitInternalName = GetHyDrawGenData.GetUnitInternalName(sztrAlternateUnit.Trim)
                        End If
                        sztrPrimaryUnitInternalName = GetHyDrawGenData.GetUnitInternalName(sztrPrimaryUnit.Trim)

                        ' Only the fields of the active unit system are written, so the other
                        ' system's stored choices are kept. With dual units on and a blank
                        ' alternate, the alternate field is set to an empty string; with dual
                        ' units off it is left untouched.
                        If RadImperial.Checked Then
                            oUnitCategory.PrimaryUnitImperial = sztrPrimaryUnitInternalName
                            If ChkDualUnit.Checked Then
                                oUnitCategory.AlternateUnitImperial = sztrAlternateUnitInternalName
                            End If
                        Else
                            oUnitCategory.PrimaryUnitMetric = sztrPrimaryUnitInternalName
                            If ChkDualUnit.Checked Then
                                oUnitCategory.AlternateUnitMetric = sztrAlternateUnitInternalName
                            End If
                        End If
                        oUnitCategories.AddCaterory(oUnitCategory)
                    Else
                        ' Linear search for the category whose internal name equals the row Tag;
                        ' the first match is updated and the search stops.
                        For j As Integer = 0 To oUnitCategories.UnitCategories.Length - 1
                            If oUnitCategories.UnitCategories(j).InternalName = DataGridViewUnit.Rows(i).Tag.ToString Then

                                Try
                                    sztrPrimaryUnit = DataGridViewUnit.Rows(i).Cells(1).Value
                                    ' On reset the category's name, ID and unit list are rebuilt
                                    ' from the grid row, the same way a new category is built.
                                    If oReset Then
                                        oUnitCategories.UnitCategories(j).Name = DataGridViewUnit.Rows(i).Cells(0).Value
                                        oUnitCategories.UnitCategories(j).ID = GetHyDrawGenData.GetCategoryIDByInternalName(oUnitCategories.UnitCategories(j).InternalName)
                                        Dim ComboBoxCell As New DataGridViewComboBoxCell
                                        ComboBoxCell = DataGridViewUnit.Rows(i).Cells(1)
                                        Dim ouUnits(ComboBoxCell.Items.Count - 1) As HyDrawCAD2024_Utility.HyDrawUnits.Unit
                                        For k As Integer = 0 To ComboBoxCell.Items.Count - 1
                                            Dim ouUnit As New HyDrawCAD2024_Utility.HyDrawUnits.Unit
                                            ouUnit.DisplayName = ComboBoxCell.Items(k).ToString.Trim
                                            ouUnit.InternalName = GetHyDrawGenData.GetUnitInternalName(ComboBoxCell.Items(k).ToString.Trim)
                                            ouUnits(k) = ouUnit
                                        Next
                                        oUnitCategories.UnitCategories(j).Units = ouUnits
                                    End If
                                    If ChkDualUnit.Checked AndAlso DataGridViewUnit.Rows(i).Cells(2).Value <> "" Then
                                        sztrAlternateUnit = DataGridViewUnit.Rows(i).Cells(2).Value
                                        ' Here display names are mapped to internal names through
                                        ' the category's own units rather than through
                                        ' GetHyDrawGenData.
                                        sztrAlternateUnitInternalName = UnitInternalNameByDisplayName(oUnitCategories.UnitCategories(j), sztrAlternateUnit)
                                    End If
                                    sztrPrimaryUnitInternalName = UnitInternalNameByDisplayName(oUnitCategories.UnitCategories(j), sztrPrimaryUnit.Trim)

                                    If RadImperial.Checked Then
                                        oUnitCategories.UnitCategories(j).PrimaryUnitImperial = sztrPrimaryUnitInternalName
                                        If ChkDualUnit.Checked Then
                                            oUnitCategories.UnitCategories(j).AlternateUnitImperial = sztrAlternateUnitInternalName
                                        End If
                                    Else
                                        oUnitCategories.UnitCategories(j).PrimaryUnitMetric = sztrPrimaryUnitInternalName
                                        If ChkDualUnit.Checked Then
                                            oUnitCategories.UnitCategories(j).AlternateUnitMetric = sztrAlternateUnitInternalName
                                        End If
                                    End If
                                    Exit For
                                Catch ex As Exception
                                    ' If a lookup throws, the search ends for this row with its
                                    ' primary and alternate fields unchanged, and the loop moves
                                    ' on to the next row.
                                    Exit For
                                End Try

                            End If

                        Next

                    End If
                    Catch
                    End Try
                Next
            Catch ex As Exception

            End Try
            ' A failure in one row skips only that row; the other rows are still processed and
            ' kept.
            Dim ouUnitCat As HyDrawCAD2024_Utility.HyDrawUnits.Units
            ouUnitCat = UnusedUnitCategory(oUnitCategories, oCurrentUnitCat)
            ' When the filter keeps nothing, for instance with an empty grid, the whole unfiltered
            ' set is assigned instead of an empty one.
            If ouUnitCat.UnitCategories Is Nothing Then
                hdu.Categories = oUnitCategories
            Else
                hdu.Categories = ouUnitCat
            End If

            hdu = Nothing
        Catch ex As Exception
            ' Any other error is shown in a message box titled with the form caption.
            MsgBox(ex.Message, , Me.Text)
        End Try
    End Sub

    ''' <summary>
    ''' Escapes characters for XML text, replacing &amp; first so the ampersands added by later
    ''' replacements are not escaped again; e.g. "&lt;5°" becomes "&amp;lt;5&amp;deg;".
    ''' </summary>
    Private Function ReplaceSpecialCharatersInXmlString(ByVal s As String) As String
        s = s.Replace("&", "&amp;")
        s = s.Replace("<", "&lt;")
        s = s.Replace(">", "&gt;")
        s = s.Replace("""", "&quot;")
        s = s.Replace("'", "&apos;")
        s = s.Replace("°", "&deg;")
        s = s.Replace("μ", "&mu;")
        Return s
    End Function

    ''' <summary>
    ''' Reverse of ReplaceSpecialCharatersInXmlString, applied to display names before they fill the
    ''' combo lists; e.g. "&amp;deg;C" becomes "°C". A literal ?? is also turned into °.
    ''' </summary>
    Private Function ReplaceCharatersFromXmlString(ByVal s As String) As String
        s = s.Replace("&amp;", "&")
        s = s.Replace("&lt;", "<")
        s = s.Replace("&gt;", ">")
        s = s.Replace("&quot;", """")
        s = s.Replace("&apos;", "'")
        s = s.Replace("&deg;", "°")
        s = s.Replace("??", "°")
        s = s.Replace("&mu;", "μ")
        Return s
    End Function

    Private Function UnitInternalNameByDisplayName(ByVal oCategory As HyDrawCAD2024_Utility.HyDrawUnits.UnitCategory, ByVal strDisplayName As String) As String
        For Each oUnit As HyDrawCAD2024_Utility.HyDrawUnits.Unit In oCategory.Units
            If ReplaceCharatersFromXmlString(oUnit.DisplayName.Trim) = strDisplayName.Trim Then
                Return oUnit.InternalName
            End If
        Next
        Return oCategory.UnitByDisplayName(strDisplayName).InternalName
    End Function

    ''' <summary>
    ''' Builds a new Units holding, in their original order, only the categories whose internal name
    ''' is in oCurrentUnitCat, that is those shown in the grid. An empty collection yields a Units
    ''' with nothing added, which SaveUnitInXML checks for before choosing what to assign.
    ''' </summary>
    Private Function UnusedUnitCategory(ByVal oUnitCategories As HyDrawCAD2024_Utility.HyDrawUnits.Units, ByVal oCurrentUnitCat As Microsoft.VisualBasic.Collection) As HyDrawCAD2024_Utility.HyDrawUnits.Units
        Dim oNewUnitCategories As New HyDrawCAD2024_Utility.HyDrawUnits.Units
        If oCurrentUnitCat.Count > 0 Then
            For i As Integer = 0 To oUnitCategories.UnitCategories.Count - 1
                If oCurrentUnitCat.Contains(oUnitCategories.UnitCategories(i).InternalName) Then
                    oNewUnitCategories.AddCaterory(oUnitCategories.UnitCategories(i))
                End If
            Next
        End If

        Return oNewUnitCategories
    End Function

End Class

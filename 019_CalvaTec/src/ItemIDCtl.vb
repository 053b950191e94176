Imports System.Windows.Forms
Imports HyDrawControls
Imports CalvaTec.CommonFunc
Imports HyDrawCAD2024_Utility
Imports VestLocalization
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
''' <summary>
''' Lets the user edit how item IDs are numbered for components, hoses and accessories, keeping the
''' controls consistent and showing live example IDs. LoadItemIDTabSettings calls
''' FillSeparatorComboBox, which stores the Settings object in oUtil and fills the separator lists,
''' then pushes each saved value into a control. Every such assignment, like every user edit, fires
''' change handlers that enable or disable dependent panels, rebuild the dependent lists in the
''' chain component grouping, sub-item separator, accessory count, and regenerate the example
''' labels. All list texts and comparisons go through resManager, and the hose example writes its
''' derived prefix back into oUtil.
''' </summary>
Public Class ItemIDCtl
    Friend Const SelectedBackColor As Integer = &H69D5F9
    ''' <summary>
    ''' Every list item is added and compared as a string from GetString, so a control matches a
    ''' saved setting only when both sides use the same key, such as "Dash" or "None".
    ''' </summary>
    Dim resManager As ResManager
    ''' <summary>
    ''' Set by FillSeparatorComboBox. The separator and accessory helpers read saved choices from
    ''' it, and the hose example writes HoseItemIDPrefix into it. While it is unset, those helpers
    ''' throw inside their Try blocks and take the first list item in their Catch blocks.
    ''' </summary>
    Dim oUtil As Settings
    Dim oDoc As Document

    ''' <summary>
    ''' Sub-item options are usable only while accessories are numbered as sub-items of their
    ''' component. Unchecking also clears ChkCompItemNo1, so "component as first sub-item" is never
    ''' left set while its parent option is off. LoadItemIDTabSettings applies the same pairing.
    ''' </summary>
    Private Sub ChkAccessoryIdAsComp_CheckedChanged(sender As Object, e As EventArgs) Handles ChkAccessoryIdAsComp.CheckedChanged
        If ChkAccessoryIdAsComp.Checked Then
            PanelAccessoryAsPerComponent.Enabled = True
        Else
            PanelAccessoryAsPerComponent.Enabled = False
            ChkCompItemNo1.Checked = False
        End If
    End Sub
    ''' <summary>
    ''' Localization must follow InitializeComponent because it rewrites the texts and tooltips of
    ''' the controls already placed in Me.Controls.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        resManager = New ResManager()
        '============ for Localization ================
        resManager.UpdateFromResourceFile(Me.Controls, Me.Text)
        resManager.UpdateToolTipFromResourseFile(Me.Controls, ToolTipSettings)
        '===============================================

    End Sub

    ''' <summary>
    ''' Same scheme as Components copies the component grouping flag to the hose box. It then
    ''' disables the whole hose block (start ID, grouping, separator and count), so the hose
    ''' settings cannot diverge. chkCompIdenticalGrouping_CheckedChanged keeps copying the flag
    ''' while this stays checked.
    ''' </summary>
    Private Sub CheckBox3_CheckedChanged(sender As Object, e As EventArgs) Handles ChkHoseIDSameAsComp.CheckedChanged
        If ChkHoseIDSameAsComp.Checked Then
            chkHoseIdenticalGrouping.Checked = chkCompIdenticalGrouping.Checked

            Panel3.Enabled = False

        Else
            Panel3.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Runs on both radio transitions, since checking Sequential unchecks ISO and raises this event
    ''' too. ISO clears component-code and identical grouping and turns off the assembly ID display.
    ''' Returning to Sequential re-enables them; if grouping is still on, ChkCompItemNo1 is kept
    ''' off, as chkCompIdenticalGrouping_CheckedChanged does.
    ''' </summary>
    Private Sub OptionNameStyleISO_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles OptionNameStyleISO.CheckedChanged
        If OptionNameStyleISO.Checked Then
            Panel1.Enabled = False 'ISO(T) style not supporting identical grouping
            ChkComponentCode.Enabled = False
            chkCompIdenticalGrouping.Enabled = False

            ChkComponentCode.Checked = False
            chkCompIdenticalGrouping.Checked = False


            ' The first-sub-item option is re-enabled only when accessories are already sub-items.
            ' ShowSubItemOptionAsPerNumberingScheme, called below, then forces
            ' ChkAccessoryIdAsComp on for ISO anyway.
            If ChkAccessoryIdAsComp.Checked Then
                ChkCompItemNo1.Enabled = True
            End If
            ChkDispAssemblyID.Checked = False
            ChkDispAssemblyID.Enabled = False

        Else
            Panel1.Enabled = True
            ChkComponentCode.Enabled = True
            chkCompIdenticalGrouping.Enabled = True
            ChkDispAssemblyID.Enabled = True
            If chkCompIdenticalGrouping.Checked Then
                ChkCompItemNo1.Checked = False
                ChkCompItemNo1.Enabled = False
            End If
        End If
        ' Rebuilding the sub-item separator list for the new style cascades into the separator and
        ' accessory count selections.
        ShowSubItemOptionAsPerNumberingScheme()
    End Sub
    ''' <summary>
    ''' Builds the sub-item separator list from the numbering style and the component grouping.
    ''' Without grouping it offers None, Dash and Dot. With grouping it depends on the component
    ''' separator and count: Dash with Numeric (IDs like 5-1) leaves Dot and None, and None with
    ''' Alphabetic (5A) leaves Dash and Dot. The result then flows into ShowSelectedItemIDSeparator
    ''' and ShowSelectedAccessoryID.
    ''' </summary>
    Private Sub ShowSubItemOptionAsPerNumberingScheme()
        If OptionNameStyleSequential.Checked Then  'Sequential numbering style
            If chkCompIdenticalGrouping.Checked = False Then
                ' ChkAccessoryIdAsComp is re-enabled only when component-code grouping is also
                ' off. ChkComponentCode_CheckedChanged disables it while that grouping is on.
                If ChkComponentCode.Checked = False Then
                    ChkAccessoryIdAsComp.Enabled = True
                End If
                CmbItemIDSeparator.Items.Clear()
                CmbItemIDSeparator.Items.Add(resManager.GetString("None"))
                CmbItemIDSeparator.Items.Add(resManager.GetString("Dash"))
                CmbItemIDSeparator.Items.Add(resManager.GetString("Dot"))
            Else
                If CmbComponentSeparator.Text = resManager.GetString("None") And CmbComponentCount.Text = resManager.GetString("Alphabetic") Then
                    CmbItemIDSeparator.Items.Clear()
                    CmbItemIDSeparator.Items.Add(resManager.GetString("Dash"))
                    CmbItemIDSeparator.Items.Add(resManager.GetString("Dot"))
                ElseIf CmbComponentSeparator.Text = resManager.GetString("None") And CmbComponentCount.Text = resManager.GetString("None") Then
                    CmbItemIDSeparator.Items.Clear()
                    CmbItemIDSeparator.Items.Add(resManager.GetString("Dash"))
                    CmbItemIDSeparator.Items.Add(resManager.GetString("Dot"))
                    CmbItemIDSeparator.Items.Add(resManager.GetString("None"))

                ElseIf (CmbComponentSeparator.Text = resManager.GetString("Dash") And CmbComponentCount.Text = resManager.GetString("Numeric")) Then
                    CmbItemIDSeparator.Items.Clear()
                    CmbItemIDSeparator.Items.Add(resManager.GetString("Dot"))
                    CmbItemIDSeparator.Items.Add(resManager.GetString("None"))

                ElseIf (CmbComponentSeparator.Text = resManager.GetString("Dot") And CmbComponentCount.Text = resManager.GetString("Numeric")) Then
                    CmbItemIDSeparator.Items.Clear()
                    CmbItemIDSeparator.Items.Add(resManager.GetString("Dash"))
                    CmbItemIDSeparator.Items.Add(resManager.GetString("None"))
                End If
            End If
            ' Items.Clear leaves nothing selected, so if ComponentItemIDSeparator matches no item
            ' the check below takes the first one. An unset oUtil throws here and is ignored.
            ' ShowSelectedItemIDSeparator makes the final choice in any case.
            Try
                CmbItemIDSeparator.SelectedItem = oUtil.ComponentItemIDSeparator
                If CmbItemIDSeparator.SelectedItem Is Nothing Then
                    CmbItemIDSeparator.SelectedIndex = 0
                End If
            Catch
            End Try

        ElseIf OptionNameStyleISO.Checked Then  'ISO numbering style
            ' ISO numbering always shows accessories as sub-items, and offers only a dot as the
            ' separator.
            ChkAccessoryIdAsComp.Checked = True
            ChkAccessoryIdAsComp.Enabled = True
            CmbItemIDSeparator.Items.Clear()
            CmbItemIDSeparator.Items.Add(resManager.GetString("Dot"))
        End If
        Call ShowSelectedItemIDSeparator()
    End Sub

    ''' <summary>
    ''' Selects the saved sub-item separator from oUtil.ItemIDSeparator when the current list offers
    ''' it, otherwise the first entry. For example, a saved Dash after the list was built as Dot,
    ''' None picks Dot. Setting the selection raises CmbItemIDSeparator_SelectedIndexChanged, so
    ''' ShowSelectedAccessoryID may run twice; the explicit call below covers the case where the
    ''' selection did not change.
    ''' </summary>
    Private Sub ShowSelectedItemIDSeparator()
        Try
            If oUtil.ItemIDSeparator = Settings.EnumItemIDSeparator.Dash Then
                If (CmbItemIDSeparator.Items.Contains(resManager.GetString("Dash"))) = True Then
                    CmbItemIDSeparator.SelectedItem = resManager.GetString("Dash")
                Else
                    CmbItemIDSeparator.SelectedIndex = 0
                End If
            ElseIf oUtil.ItemIDSeparator = Settings.EnumItemIDSeparator.kDot Then
                If (CmbItemIDSeparator.Items.Contains(resManager.GetString("Dot"))) = True Then
                    CmbItemIDSeparator.SelectedItem = resManager.GetString("Dot")
                Else
                    CmbItemIDSeparator.SelectedIndex = 0
                End If
            ElseIf oUtil.ItemIDSeparator = Settings.EnumItemIDSeparator.kNone Then
                ' If the list lacks None, the first entry is taken instead.
                If (CmbItemIDSeparator.Items.Contains(resManager.GetString("None"))) = True Then
                    CmbItemIDSeparator.SelectedItem = resManager.GetString("None")
                Else
                    CmbItemIDSeparator.SelectedIndex = 0
                End If
            Else
                CmbItemIDSeparator.SelectedIndex = 0
            End If
        Catch ex As Exception
            CmbItemIDSeparator.SelectedIndex = 0
        End Try
        'call this method to show setting for accessory ITemID
        Call ShowSelectedAccessoryID()
    End Sub
    ''' <summary>
    ''' Derives the accessory count choice from the sub-item separator and component grouping,
    ''' testing branches in order; the first match wins. After the ISO case: no grouping with a None
    ''' sub-item separator gives Alphabetic; a Numeric component count with a None sub-item
    ''' separator gives Alphabetic; grouping with an Alphabetic component count gives Numeric
    ''' whatever the separator; a None count with a None separator gives Alphabetic. Otherwise a
    ''' Dash or Dot separator offers both. For example, grouping with None/Alphabetic (5A) and a
    ''' Dash sub-item separator yields Numeric only. Fixed choices hold one item and stay disabled.
    ''' </summary>
    Private Sub ShowSelectedAccessoryID()
        Try
            If OptionNameStyleISO.Checked Then 'for ISO style, always numeric count is available
                cmbAccessoryID.Items.Clear()
                cmbAccessoryID.Items.Add(resManager.GetString("Numeric"))
                cmbAccessoryID.SelectedItem = resManager.GetString("Numeric")
                cmbAccessoryID.Enabled = False
            ElseIf (chkCompIdenticalGrouping.Checked = False) And (CmbItemIDSeparator.SelectedItem = resManager.GetString("None")) Then
                cmbAccessoryID.Items.Clear()
                cmbAccessoryID.Items.Add(resManager.GetString("Alphabetic"))
                cmbAccessoryID.SelectedItem = resManager.GetString("Alphabetic")
                cmbAccessoryID.Enabled = False
            ElseIf ((CmbComponentCount.SelectedItem = resManager.GetString("Numeric") And (CmbItemIDSeparator.SelectedItem = resManager.GetString("None")))) Then
                cmbAccessoryID.Items.Clear()
                cmbAccessoryID.Items.Add(resManager.GetString("Alphabetic"))
                cmbAccessoryID.SelectedItem = resManager.GetString("Alphabetic")
                cmbAccessoryID.Enabled = False
            ElseIf (chkCompIdenticalGrouping.Checked = True) And (CmbComponentCount.SelectedItem = resManager.GetString("Alphabetic")) Then
                cmbAccessoryID.Items.Clear()
                cmbAccessoryID.Items.Add(resManager.GetString("Numeric"))
                cmbAccessoryID.SelectedItem = resManager.GetString("Numeric")
                cmbAccessoryID.Enabled = False
            ElseIf ((CmbComponentCount.SelectedItem = resManager.GetString("None")) And (CmbItemIDSeparator.SelectedItem = resManager.GetString("None"))) Then
                cmbAccessoryID.Items.Clear()
                cmbAccessoryID.Items.Add(resManager.GetString("Alphabetic"))
                cmbAccessoryID.SelectedItem = resManager.GetString("Alphabetic")
                cmbAccessoryID.Enabled = False
            ElseIf CmbItemIDSeparator.SelectedItem = resManager.GetString("Dash") Or CmbItemIDSeparator.SelectedItem = resManager.GetString("Dot") Then
                cmbAccessoryID.Items.Clear()
                cmbAccessoryID.Items.Add(resManager.GetString("Alphabetic"))
                cmbAccessoryID.Items.Add(resManager.GetString("Numeric"))
                cmbAccessoryID.Enabled = True

            End If

            ' Only a list the user can choose from takes the saved AccessoryItemIDCount; a fixed
            ' list keeps its single item.
            If cmbAccessoryID.Enabled = True Then
                If oUtil.AccessoryItemIDCount = Settings.EnumItemIDCount.kAlphabetic Then
                    cmbAccessoryID.SelectedItem = resManager.GetString("Alphabetic")
                ElseIf oUtil.AccessoryItemIDCount = Settings.EnumItemIDCount.kNumeric Then
                    cmbAccessoryID.SelectedItem = resManager.GetString("Numeric")
                Else
                    cmbAccessoryID.SelectedIndex = 0
                End If
            End If
            ' Takes the first item when the saved count is not in the list.
            If cmbAccessoryID.SelectedItem Is Nothing Then
                cmbAccessoryID.SelectedIndex = 0
            End If
        Catch ex As Exception
            cmbAccessoryID.SelectedIndex = 0
        End Try

    End Sub
    ''' <summary>
    ''' Handles CmbComponentSeparator despite its name. With no separator, the count can be
    ''' Alphabetic or None, and the previous count is kept when still offered. A Dash or Dot
    ''' separator forces a Numeric count and locks it, so only the forms 5-1 and 5.1 remain.
    ''' Reselecting the count raises CmbComponentCount_SelectedIndexChanged, which also rebuilds the
    ''' sub-item separator list.
    ''' </summary>
    Private Sub CmbSequentialSeparator_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles CmbComponentSeparator.SelectedIndexChanged
        If CmbComponentSeparator.Text = resManager.GetString("None") Then
            Dim oSearchText As String
            ' The count text is read before Clear, which drops the current selection and its text.
            oSearchText = CmbComponentCount.Text
            CmbComponentCount.Items.Clear()
            CmbComponentCount.Items.Add(resManager.GetString("Alphabetic"))
            CmbComponentCount.Items.Add(resManager.GetString("None"))

            If CmbComponentCount.Items.Contains(oSearchText) = True Then
                CmbComponentCount.SelectedItem = oSearchText
            Else
                CmbComponentCount.SelectedIndex = 0
            End If
            CmbComponentCount.Enabled = True
        Else
            CmbComponentCount.Items.Clear()
            CmbComponentCount.Items.Add(resManager.GetString("Numeric"))
            CmbComponentCount.SelectedIndex = 0
            CmbComponentCount.Enabled = False

        End If

        CreateCompNumberingOptionExample()

    End Sub

    ''' <summary>
    ''' The example is rebuilt first, then the sub-item separator list, because the allowed sub-item
    ''' separators depend on the component count.
    ''' </summary>
    Private Sub CmbComponentCount_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles CmbComponentCount.SelectedIndexChanged
        CreateCompNumberingOptionExample()
        ShowSubItemOptionAsPerNumberingScheme()
    End Sub

    ''' <summary>
    ''' Grouping identical components unlocks the separator and count combos and rules out listing
    ''' the component as first sub-item. ChkComponentCode_CheckedChanged also calls this directly
    ''' with Nothing arguments to reapply this state, so it must not use sender or e.
    ''' </summary>
    Private Sub chkCompIdenticalGrouping_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkCompIdenticalGrouping.CheckedChanged
        If chkCompIdenticalGrouping.Checked Then ' enabled group identical items for components
            PanelGroupIdenticalItems.Enabled = True
            ChkCompItemNo1.Checked = False
            ChkCompItemNo1.Enabled = False

            CmbComponentSeparator.Enabled = True
            CmbComponentCount.Enabled = True
        Else
            PanelGroupIdenticalItems.Enabled = False
            ' Unchecking grouping re-enables ChkCompItemNo1 but does not re-check it.
            ChkCompItemNo1.Enabled = True

            CmbComponentSeparator.Enabled = False
            CmbComponentCount.Enabled = False
        End If

        ' Keeps hose grouping in step while hoses share the component scheme.
        If ChkHoseIDSameAsComp.Checked Then
            chkHoseIdenticalGrouping.Checked = chkCompIdenticalGrouping.Checked
        End If

        CreateCompNumberingOptionExample()
        ShowSubItemOptionAsPerNumberingScheme()
    End Sub
    ''' <summary>
    ''' Hose counterpart of the component separator handler. None allows an Alphabetic or None count
    ''' and keeps the previous one if it is still offered. Dash or Dot locks the count to Numeric.
    ''' The hose example is rebuilt afterwards.
    ''' </summary>
    Private Sub CmbHoseSeparator_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles CmbHoseSeparator.SelectedIndexChanged
        If CmbHoseSeparator.Text = resManager.GetString("None") Then
            Dim oSearchText As String
            oSearchText = cmbHoseCount.Text
            cmbHoseCount.Items.Clear()
            cmbHoseCount.Items.Add(resManager.GetString("Alphabetic"))
            cmbHoseCount.Items.Add(resManager.GetString("None"))


            If cmbHoseCount.Items.Contains(oSearchText) = True Then
                cmbHoseCount.SelectedItem = oSearchText
            Else
                cmbHoseCount.SelectedIndex = 0
            End If
            cmbHoseCount.Enabled = True
        Else
            cmbHoseCount.Items.Clear()
            cmbHoseCount.Items.Add(resManager.GetString("Numeric"))
            cmbHoseCount.SelectedIndex = 0
            cmbHoseCount.Enabled = False
        End If

        CreateHoseNumberingOptionExample()
    End Sub
    ''' <summary>
    ''' Stores the settings object used by the other helpers and refills the three separator lists
    ''' from scratch, so repeated loads do not duplicate items. It must run before any selection is
    ''' restored, because SelectedItem only matches items already in a list.
    ''' </summary>
    Public Sub FillSeparatorComboBox(ByRef oConfi As Settings)
        oUtil = oConfi
        oDoc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        CmbComponentSeparator.Items.Clear()
        CmbComponentSeparator.Items.Add(resManager.GetString("Dash"))
        CmbComponentSeparator.Items.Add(resManager.GetString("Dot"))
        CmbComponentSeparator.Items.Add(resManager.GetString("None"))

        CmbHoseSeparator.Items.Clear()
        CmbHoseSeparator.Items.Add(resManager.GetString("Dash"))
        CmbHoseSeparator.Items.Add(resManager.GetString("Dot"))
        CmbHoseSeparator.Items.Add(resManager.GetString("None"))

        CmbItemIDSeparator.Items.Clear()
        CmbItemIDSeparator.Items.Add(resManager.GetString("Dash"))
        CmbItemIDSeparator.Items.Add(resManager.GetString("Dot"))
        CmbItemIDSeparator.Items.Add(resManager.GetString("None"))
    End Sub
    ''' <summary>
    ''' Writes sample component IDs to lblCompIDExample and records the matching pattern key in
    ''' OptionNameStyleSequential.Tag. A non-numeric start takes its next two IDs from
    ''' CUtility.GetNewItemID applied in a chain, ignoring grouping. A numeric start is counted
    ''' directly. With start 5: no grouping gives 5, 6, 7, 8; Dash gives 5-1, 5-2, 6-1, 6-2
    ''' (kOption3); Dot gives 5.1 forms (kOption2); None with Alphabetic gives 5A, 5B, 6A, 6B
    ''' (kOption1); None with None gives 5, 5, 6, 6 (kOption0).
    ''' </summary>
    Private Sub CreateCompNumberingOptionExample()
        If Not IsNumeric(TxtCompItemID.Text) Then
            OptionNameStyleSequential.Tag = "kOptionSequential"
            Dim A As String, B As String, C As String
            A = TxtCompItemID.Text
            B = CUtility.GetNewItemID(A)
            C = CUtility.GetNewItemID(B)
            lblCompIDExample.Text = A & ", " & B & ", " & C & " ..."
        Else
            Dim i As Integer
            ' The nine-character limit on TxtCompItemID keeps a plain digit string within Integer
            ' range for CInt.
            i = CInt(TxtCompItemID.Text)

            If chkCompIdenticalGrouping.Checked = False Then
                OptionNameStyleSequential.Tag = "kOptionSequential"
                ' CV and RV are fixed sample codes, each counting from the start value. With start
                ' 5 the sample is CV5, CV6, CV7, RV5, RV6.
                If ChkComponentCode.Checked = True Then
                    lblCompIDExample.Text = "CV" & i & ", " & "CV" & i + 1 & ", " & "CV" & i + 2 & ", " & "RV" & i & ", " & "RV" & i + 1 & " ..."
                Else
                    lblCompIDExample.Text = i & ", " & i + 1 & ", " & i + 2 & ", " & i + 3 & " ..."
                End If
            Else
                If CmbComponentSeparator.Text = resManager.GetString("Dash") Then
                    OptionNameStyleSequential.Tag = "kOption3"
                    If ChkComponentCode.Checked = True Then
                        lblCompIDExample.Text = "CV" & i & "-1, " & "CV" & i & "-2, " & "CV" & i + 1 & "-1, " & "CV" & i + 1 & "-2, " & "RV" & i & "-1, " & "RV" & i & "-2 ..."
                    Else
                        lblCompIDExample.Text = i & "-1, " & i & "-2, " & i + 1 & "-1, " & i + 1 & "-2 ..."
                    End If
                ElseIf CmbComponentSeparator.Text = resManager.GetString("Dot") Then
                    OptionNameStyleSequential.Tag = "kOption2"
                    If ChkComponentCode.Checked = True Then
                        lblCompIDExample.Text = "CV" & i & ".1, " & "CV" & i & ".2, " & "CV" & i + 1 & ".1, " & "CV" & i + 1 & ".2, " & "RV" & i & ".1, " & "RV" & i & ".2 ..."
                    Else
                        lblCompIDExample.Text = i & ".1, " & i & ".2, " & i + 1 & ".1, " & i + 1 & ".2 ..."
                    End If
                ElseIf CmbComponentSeparator.Text = resManager.GetString("None") And CmbComponentCount.Text = resManager.GetString("Alphabetic") Then
                    OptionNameStyleSequential.Tag = "kOption1"
                    If ChkComponentCode.Checked = True Then
                        lblCompIDExample.Text = "CV" & i & "A, " & "CV" & i & "B, " & "CV" & i + 1 & "A, " & "CV" & i + 1 & "B, " & "RV" & i & "A, " & "RV" & i & "B ..."
                    Else
                        lblCompIDExample.Text = i & "A, " & i & "B, " & i + 1 & "A, " & i + 1 & "B ..."
                    End If
                ElseIf CmbComponentSeparator.Text = resManager.GetString("None") And CmbComponentCount.Text = resManager.GetString("None") Then
                    OptionNameStyleSequential.Tag = "kOption0"
                    If ChkComponentCode.Checked = True Then
                        lblCompIDExample.Text = "CV" & i & ", " & "CV" & i & ", " & "CV" & i + 1 & ", " & "CV" & i + 1 & ", " & "RV" & i & ", " & "RV" & i & " ..."
                    Else
                        lblCompIDExample.Text = i & ", " & i & ", " & i + 1 & ", " & i + 1 & " ..."
                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Builds the hose example from TxtHoseID and stores the text prefix in oUtil.HoseItemIDPrefix,
    ''' creating a Settings object if none was supplied yet. A numeric start is counted directly and
    ''' clears the prefix. Otherwise the prefix is everything before the first digit: PH201 splits
    ''' into PH and 201, giving PH201, PH202, PH203, PH204...... A start with no digit, such as PH,
    ''' counts from 1: PH1, PH2, PH3, PH4. Any exception is swallowed and the previous example
    ''' stays.
    ''' </summary>
    Private Sub CreateHoseNumberingOptionExample()
        If oUtil Is Nothing Then oUtil = New Settings

        Try
            If TxtHoseID.Text = String.Empty Then
                lblHoseIDExample.Text = String.Empty
                oUtil.HoseItemIDPrefix = String.Empty
                Exit Sub
            End If
            Dim oLastItemID As String
            oLastItemID = TxtHoseID.Text
            If IsNumeric(oLastItemID) Then
                If chkHoseIdenticalGrouping.Checked = False Then
                    ' With grouping off, four consecutive numbers are listed. With grouping on,
                    ' the separator and count pick one of four grouped forms, and a combination
                    ' matching none of them leaves the label unchanged.
                    lblHoseIDExample.Text = oLastItemID & ", " & (CDbl(oLastItemID) + 1) & ", " & (CDbl(oLastItemID) + 2) & ", " & (CDbl(oLastItemID) + 3) & "....."
                Else
                    If CmbHoseSeparator.Text = resManager.GetString("Dash") Then
                        lblHoseIDExample.Text = oLastItemID & "-1, " & oLastItemID & "-2, " & (CDbl(oLastItemID) + 1) & "-1, " & (CDbl(oLastItemID) + 1) & "-2....."
                    ElseIf CmbHoseSeparator.Text = resManager.GetString("Dot") Then
                        lblHoseIDExample.Text = oLastItemID & ".1, " & oLastItemID & ".2, " & (CDbl(oLastItemID) + 1) & ".1, " & (CDbl(oLastItemID) + 1) & ".2....."
                    ElseIf CmbHoseSeparator.Text = resManager.GetString("None") And cmbHoseCount.Text = resManager.GetString("Alphabetic") Then
                        lblHoseIDExample.Text = oLastItemID & "A, " & oLastItemID & "B, " & (CDbl(oLastItemID) + 1) & "A, " & (CDbl(oLastItemID) + 1) & "B....."
                    ElseIf CmbHoseSeparator.Text = resManager.GetString("None") And cmbHoseCount.Text = resManager.GetString("None") Then
                        lblHoseIDExample.Text = oLastItemID & ", " & oLastItemID & ", " & (CDbl(oLastItemID) + 1) & ", " & (CDbl(oLastItemID) + 1) & "....."
                    End If
                End If

                oUtil.HoseItemIDPrefix = String.Empty
            Else
                Dim oPrefix As String = String.Empty
                Dim oSufffix As String = String.Empty
                ' Kept as a String so that an empty value means no digit was found, while index 0
                ' still counts as found. Substring converts it back to an Integer.
                Dim oNumStartIDX As String = String.Empty
                For i As Integer = 0 To oLastItemID.Length - 1
                    If IsNumeric(oLastItemID.Chars(i)) = True Then
                        oNumStartIDX = i
                        Exit For
                    End If
                Next
                If oNumStartIDX <> String.Empty Then
                    oPrefix = oLastItemID.Substring(0, oNumStartIDX)
                    oSufffix = oLastItemID.Substring(oNumStartIDX, oLastItemID.Length - oNumStartIDX)
                Else
                    oPrefix = oLastItemID
                    ' Assigning 1 stores the text "1", so a start without digits counts from 1.
                    oSufffix = 1
                End If

                ' The suffix can still be non-numeric when letters follow a digit: PH2A gives the
                ' suffix 2A. That case goes to the trailing-digit split below.
                If IsNumeric(oSufffix) Then
                    If chkHoseIdenticalGrouping.Checked = False Then
                        lblHoseIDExample.Text = oPrefix & oSufffix & ", " & oPrefix & (CDbl(oSufffix) + 1) & ", " & oPrefix & (CDbl(oSufffix) + 2) & ", " & oPrefix & (CDbl(oSufffix) + 3) & "....."
                    Else

                        If CmbHoseSeparator.Text = resManager.GetString("Dash") Then
                            lblHoseIDExample.Text = oPrefix & oSufffix & "-1, " & oPrefix & oSufffix & "-2, " & oPrefix & (CDbl(oSufffix) + 1) & "-1, " & oPrefix & (CDbl(oSufffix) + 1) & "-2....."
                        ElseIf CmbHoseSeparator.Text = resManager.GetString("Dot") Then
                            lblHoseIDExample.Text = oPrefix & oSufffix & ".1, " & oPrefix & oSufffix & ".2, " & oPrefix & (CDbl(oSufffix) + 1) & ".1, " & oPrefix & (CDbl(oSufffix) + 1) & ".2....."
                        ElseIf CmbHoseSeparator.Text = resManager.GetString("None") And cmbHoseCount.Text = resManager.GetString("Alphabetic") Then
                            lblHoseIDExample.Text = oPrefix & oSufffix & "A, " & oPrefix & oSufffix & "B, " & oPrefix & (CDbl(oSufffix) + 1) & "A, " & oPrefix & (CDbl(oSufffix) + 1) & "B....."
                        ElseIf CmbHoseSeparator.Text = resManager.GetString("None") And cmbHoseCount.Text = resManager.GetString("None") Then
                            lblHoseIDExample.Text = oPrefix & oSufffix & ", " & oPrefix & oSufffix & ", " & oPrefix & (CDbl(oSufffix) + 1) & ", " & oPrefix & (CDbl(oSufffix) + 1) & "....."
                        End If
                    End If
                Else
                    ' Text reaching here has a digit followed by at least one more character, so
                    ' it is at least two long and Substring(Length - 2) is in range. The split
                    ' retries with the last two characters, then the last one, as the number.
                    ' P1A12 becomes P1A and 12, giving P1A12, P1A13. For PH2A neither is numeric,
                    ' so the whole text is the prefix and counting starts at 1: PH2A1, PH2A2.
                    Dim oSufx As String
                    If IsNumeric(TxtHoseID.Text.Substring(TxtHoseID.Text.Length - 2, 2)) Then ' two character is numeric
                        oPrefix = TxtHoseID.Text.Substring(0, TxtHoseID.Text.Length - 2)
                        oSufx = TxtHoseID.Text.Substring(TxtHoseID.Text.Length - 2, 2)

                    ElseIf IsNumeric(TxtHoseID.Text.Substring(TxtHoseID.Text.Length - 1, 1)) Then 'single character is numeric
                        oPrefix = TxtHoseID.Text.Substring(0, TxtHoseID.Text.Length - 1)
                        oSufx = TxtHoseID.Text.Substring(TxtHoseID.Text.Length - 1, 1)

                    Else
                        oPrefix = TxtHoseID.Text
                        oSufx = 1
                    End If
                    If chkHoseIdenticalGrouping.Checked = False Then
                        lblHoseIDExample.Text = oPrefix & oSufx & ", " & oPrefix & (CDbl(oSufx) + 1) & ", " & oPrefix & (CDbl(oSufx) + 2) & ", " & oPrefix & (CDbl(oSufx) + 3) & "....."
                    Else
                        If CmbHoseSeparator.Text = resManager.GetString("Dash") Then
                            lblHoseIDExample.Text = oPrefix & oSufx & "-1, " & oPrefix & oSufx & "-2, " & oPrefix & (CDbl(oSufx) + 1) & "-1, " & oPrefix & (CDbl(oSufx) + 1) & "-2....."
                        ElseIf CmbHoseSeparator.Text = resManager.GetString("Dot") Then
                            lblHoseIDExample.Text = oPrefix & oSufx & ".1, " & oPrefix & oSufx & ".2, " & oPrefix & (CDbl(oSufx) + 1) & ".1, " & oPrefix & (CDbl(oSufx) + 1) & ".2....."
                        ElseIf CmbHoseSeparator.Text = resManager.GetString("None") And cmbHoseCount.Text = resManager.GetString("Alphabetic") Then
                            lblHoseIDExample.Text = oPrefix & oSufx & "A, " & oPrefix & oSufx & "B, " & oPrefix & (CDbl(oSufx) + 1) & "A, " & oPrefix & (CDbl(oSufx) + 1) & "B....."
                        ElseIf CmbHoseSeparator.Text = resManager.GetString("None") And cmbHoseCount.Text = resManager.GetString("None") Then
                            lblHoseIDExample.Text = oPrefix & oSufx & ", " & oPrefix & oSufx & ", " & oPrefix & (CDbl(oSufx) + 1) & ", " & oPrefix & (CDbl(oSufx) + 1) & "....."
                        End If

                    End If
                End If
                If oUtil IsNot Nothing Then
                    oUtil.HoseItemIDPrefix = oPrefix
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Returns True when every character passes Char.IsLetter, which accepts letters of any script.
    ''' An empty string returns True because the loop never runs.
    ''' </summary>
    Public Function IsAlphabetic(ByVal StringToCheck As String)

        For i = 0 To StringToCheck.Length - 1
            If Char.IsLetter(StringToCheck.Chars(i)) = False Then
                Return False
            End If
        Next
        Return True
    End Function
    ''' <summary>
    ''' Accepts a start that is purely numeric or purely alphabetic. Numeric enables code grouping
    ''' and identical grouping; alphabetic clears and disables both. Mixed text shows a message and
    ''' drops the last character, which raises this event again: typing A1 warns once and leaves A.
    ''' The message caption comes from Me.Parent.Text, so the control must have a parent. Empty text
    ''' skips everything and keeps the previous example.
    ''' </summary>
    Private Sub TxtCompItemID_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles TxtCompItemID.TextChanged
        If Not TxtCompItemID.Text = String.Empty Then
            If IsNumeric(TxtCompItemID.Text) = True Then
                ChkComponentCode.Enabled = Not OptionNameStyleISO.Checked
                chkCompIdenticalGrouping.Enabled = Not OptionNameStyleISO.Checked
            ElseIf IsAlphabetic(TxtCompItemID.Text) = True Then
                ChkComponentCode.Checked = False
                ChkComponentCode.Enabled = False
                chkCompIdenticalGrouping.Checked = False
                chkCompIdenticalGrouping.Enabled = False
            Else
                MsgBox(resManager.GetString("ItemIdShouldBeEitherNumericOrAlphabetic"), MsgBoxStyle.OkOnly, Me.Parent.Text)
                TxtCompItemID.Text = TxtCompItemID.Text.Remove(TxtCompItemID.Text.Length - 1)
                TxtCompItemID.SelectAll()
                TxtCompItemID.Focus()
            End If
            CreateCompNumberingOptionExample()
        End If
    End Sub

    ''' <summary>
    ''' The hose separator and count apply only while hose grouping is on.
    ''' </summary>
    Private Sub chkHoseIdenticalGrouping_CheckedChanged(sender As Object, e As EventArgs) Handles chkHoseIdenticalGrouping.CheckedChanged
        If chkHoseIdenticalGrouping.Checked Then
            PanelHoseIdentical.Enabled = True
        Else
            PanelHoseIdentical.Enabled = False
        End If
        CreateHoseNumberingOptionExample()
    End Sub

    ''' <summary>
    ''' Each sub-item separator change re-derives the accessory count choices.
    ''' </summary>
    Private Sub CmbItemIDSeparator_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CmbItemIDSeparator.SelectedIndexChanged
        Call ShowSelectedAccessoryID()
    End Sub

    Private Sub TxtHoseID_TextChanged(sender As Object, e As EventArgs) Handles TxtHoseID.TextChanged
        CreateHoseNumberingOptionExample()
    End Sub

    Private Sub cmbHoseCount_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbHoseCount.SelectedIndexChanged
        CreateHoseNumberingOptionExample()
    End Sub


    ''' <summary>
    ''' Grouping by component code rules out accessories as sub-items and unchecks that option. The
    ''' grouping handler is replayed to reapply its enable state, then the example and the sub-item
    ''' separator list are rebuilt. ShowSubItemOptionAsPerNumberingScheme re-enables
    ''' ChkAccessoryIdAsComp only when both groupings are off.
    ''' </summary>
    Private Sub ChkComponentCode_CheckedChanged(sender As Object, e As EventArgs) Handles ChkComponentCode.CheckedChanged
        If ChkComponentCode.Checked Then
            ChkAccessoryIdAsComp.Checked = False
            ChkAccessoryIdAsComp.Enabled = False
        Else
            ChkAccessoryIdAsComp.Enabled = True
        End If
        chkCompIdenticalGrouping_CheckedChanged(Nothing, Nothing)
        CreateCompNumberingOptionExample()
        ShowSubItemOptionAsPerNumberingScheme()
    End Sub

    ''' <summary>
    ''' Stack direction only matters while accessory IDs are displayed.
    ''' </summary>
    Private Sub chkDiaplyAccryID_CheckedChanged(sender As Object, e As EventArgs) Handles chkDiaplyAccryID.CheckedChanged
        If chkDiaplyAccryID.Checked Then
            PanelAccIDStack.Enabled = True
        Else
            PanelAccIDStack.Enabled = False
        End If
    End Sub
    Private Sub GroupLine4_Load(sender As Object, e As EventArgs) Handles GroupLine4.Load

    End Sub


    ''' <summary>
    ''' Pushes the saved configuration from oConfig into the controls. FillSeparatorComboBox runs
    ''' first, so the lists exist for SelectedItem to match. The naming style sets the scheme and
    ''' grouping; later steps apply CompGroupIdenticalItems, the hose options, the display flags and
    ''' the sub-item and accessory choices. Each assignment fires handlers that rebuild dependent
    ''' lists, so the accessory selections are restored last. Any exception silently ends loading
    ''' and leaves later controls at their previous values.
    ''' </summary>
    Sub LoadItemIDTabSettings()
        Try

            FillSeparatorComboBox(oConfig)
            '------------------------------------------------------------------

            Select Case oConfig.NamingStyle
                ' Checking ISO fires OptionNameStyleISO_CheckedChanged, which clears grouping. The
                ' saved component separator and count are still placed in the disabled combos.
                ' Their own Try keeps a failed selection from aborting the load.
                Case Settings.EnumNamingStyle.kISOStyle
                    OptionNameStyleISO.Checked = True
                    ChkComponentCode.Enabled = False
                    chkCompIdenticalGrouping.Enabled = False
                    CmbComponentSeparator.Enabled = False
                    CmbComponentCount.Enabled = False
                    Try
                        If oConfig.ComponentItemIDSeparator = Settings.EnumItemIDSeparator.Dash Then
                            CmbComponentSeparator.SelectedItem = resManager.GetString("Dash")
                        ElseIf oConfig.ComponentItemIDSeparator = Settings.EnumItemIDSeparator.kDot Then
                            CmbComponentSeparator.SelectedItem = resManager.GetString("Dot")
                        Else
                            CmbComponentSeparator.SelectedItem = resManager.GetString("None")
                        End If


                        If oConfig.ComponentItemIDCount = Settings.EnumItemIDCount.kAlphabetic Then
                            CmbComponentCount.SelectedItem = resManager.GetString("Alphabetic")
                        ElseIf oConfig.ComponentItemIDCount = Settings.EnumItemIDCount.kNumeric Then
                            CmbComponentCount.SelectedItem = resManager.GetString("Numeric")
                        Else
                            CmbComponentCount.SelectedItem = resManager.GetString("None")
                        End If
                    Catch

                    End Try

                ' The four identical-grouping styles differ only in the separator and count they
                ' restore: None/None, None/Alphabetic, Dot/Numeric and Dash/Numeric. The separator
                ' is set before the count because the separator handler rebuilds the count list,
                ' and Dot or Dash leaves only Numeric.
                Case Settings.EnumNamingStyle.kOption0
                    ChkComponentCode.Checked = oConfig.GroupByComponentCode
                    chkCompIdenticalGrouping.Checked = True
                    CmbComponentSeparator.Enabled = True
                    CmbComponentCount.Enabled = True
                    OptionNameStyleSequential.Checked = True
                    CmbComponentSeparator.SelectedItem = resManager.GetString("None")
                    CmbComponentCount.SelectedItem = resManager.GetString("None")
                Case Settings.EnumNamingStyle.kOption1
                    ChkComponentCode.Checked = oConfig.GroupByComponentCode
                    chkCompIdenticalGrouping.Checked = True
                    CmbComponentSeparator.Enabled = True
                    CmbComponentCount.Enabled = True
                    OptionNameStyleSequential.Checked = True
                    CmbComponentSeparator.SelectedItem = resManager.GetString("None")
                    CmbComponentCount.SelectedItem = resManager.GetString("Alphabetic")
                Case Settings.EnumNamingStyle.kOption2
                    ChkComponentCode.Checked = oConfig.GroupByComponentCode
                    chkCompIdenticalGrouping.Checked = True
                    CmbComponentSeparator.Enabled = True
                    CmbComponentCount.Enabled = True
                    OptionNameStyleSequential.Checked = True
                    CmbComponentSeparator.SelectedItem = resManager.GetString("Dot")
                    CmbComponentCount.SelectedItem = resManager.GetString("Numeric")
                Case Settings.EnumNamingStyle.kOption3
                    ChkComponentCode.Checked = oConfig.GroupByComponentCode
                    chkCompIdenticalGrouping.Checked = True
                    CmbComponentSeparator.Enabled = True
                    CmbComponentCount.Enabled = True
                    OptionNameStyleSequential.Checked = True
                    CmbComponentSeparator.SelectedItem = resManager.GetString("Dash")
                    CmbComponentCount.SelectedItem = resManager.GetString("Numeric")
                ' The custom sequential style starts without identical grouping and restores the
                ' saved separator and count into the disabled combos. Component-code grouping is
                ' allowed only for a numeric start ID.
                Case Settings.EnumNamingStyle.kOptionSequential
                    OptionNameStyleSequential.Checked = True

                    chkCompIdenticalGrouping.Checked = False
                    chkCompIdenticalGrouping.Enabled = True
                    CmbComponentSeparator.Enabled = False
                    CmbComponentCount.Enabled = False
                    If oConfig.ComponentItemIDSeparator = Settings.EnumItemIDSeparator.Dash Then
                        CmbComponentSeparator.SelectedItem = resManager.GetString("Dash")
                    ElseIf oConfig.ComponentItemIDSeparator = Settings.EnumItemIDSeparator.kDot Then
                        CmbComponentSeparator.SelectedItem = resManager.GetString("Dot")
                    Else
                        CmbComponentSeparator.SelectedItem = resManager.GetString("None")
                    End If

                    If oConfig.ComponentItemIDCount = Settings.EnumItemIDCount.kAlphabetic Then
                        CmbComponentCount.SelectedItem = resManager.GetString("Alphabetic")
                    ElseIf oConfig.ComponentItemIDCount = Settings.EnumItemIDCount.kNumeric Then
                        CmbComponentCount.SelectedItem = resManager.GetString("Numeric")
                    Else
                        CmbComponentCount.SelectedItem = resManager.GetString("None")
                    End If

                    If IsNumeric(oConfig.CompItemIDStartWith) Then
                        ChkComponentCode.Enabled = True
                        ChkComponentCode.Checked = oConfig.GroupByComponentCode
                    Else
                        ChkComponentCode.Enabled = False
                        ChkComponentCode.Checked = False
                    End If
            End Select
            ' Setting the start text fires TxtCompItemID_TextChanged, which rebuilds the example.
            ' The explicit grouping flag then overrides whatever the style case chose.
            TxtCompItemID.Text = oConfig.CompItemIDStartWith
            If oConfig.CompGroupIdenticalItems Then
                chkCompIdenticalGrouping.Checked = True
                CmbComponentSeparator.Enabled = True
                CmbComponentCount.Enabled = True
            Else
                chkCompIdenticalGrouping.Checked = False
                CmbComponentSeparator.Enabled = False
                CmbComponentCount.Enabled = False
            End If

            If oConfig.HoseGroupIdenticalItems Then
                chkHoseIdenticalGrouping.Checked = True

            Else
                chkHoseIdenticalGrouping.Checked = False
            End If
            ' Applied after hose grouping, because checking it copies the component grouping flag
            ' over the hose one.
            If oConfig.HoseItemIDSameAsComponent Then
                ChkHoseIDSameAsComp.Checked = True
            Else
                ChkHoseIDSameAsComp.Checked = False
            End If
            '--------------------------------------------------------------------
            TxtHoseID.Text = oConfig.HoseItemIDStartWith
            ' The hose separator is set before the count, for the same reason as the component
            ' combos.
            If oConfig.HoseItemIDSeparator = Settings.EnumItemIDSeparator.Dash Then
                CmbHoseSeparator.SelectedItem = resManager.GetString("Dash")
            ElseIf oConfig.HoseItemIDSeparator = Settings.EnumItemIDSeparator.kDot Then
                CmbHoseSeparator.SelectedItem = resManager.GetString("Dot")
            Else
                CmbHoseSeparator.SelectedItem = resManager.GetString("None")
            End If

            If oConfig.HoseItemIDCount = Settings.EnumItemIDCount.kAlphabetic Then
                cmbHoseCount.SelectedItem = resManager.GetString("Alphabetic")
            ElseIf oConfig.HoseItemIDCount = Settings.EnumItemIDCount.kNumeric Then
                cmbHoseCount.SelectedItem = resManager.GetString("Numeric")
            Else
                cmbHoseCount.SelectedItem = resManager.GetString("None")
            End If
            '========================================================================
            ToolTipSettings.ToolTipTitle = resManager.GetString("ComponentGroupTooltip")

            If oConfig.DisplayAccessoryItemID = True Then
                chkDiaplyAccryID.Checked = True
            Else
                chkDiaplyAccryID.Checked = False
            End If
            If oConfig.DisplayAssemblyID = True Then
                ChkDispAssemblyID.Checked = True
            Else
                ChkDispAssemblyID.Checked = False
            End If

            ' Checking this enables the sub-item panel. ChkCompItemNo1 is restored only if both
            ' flags are set, matching ChkAccessoryIdAsComp_CheckedChanged.
            If oConfig.DisplayAccessoryItemIDAsPerComponent = True Then
                ChkAccessoryIdAsComp.Checked = True
            Else
                ChkAccessoryIdAsComp.Checked = False
            End If
            If oConfig.DisplayItemIDAsNo1 = True And oConfig.DisplayAccessoryItemIDAsPerComponent = True Then
                ChkCompItemNo1.Checked = True
            Else
                ChkCompItemNo1.Checked = False
            End If
            '=========================================================================
            If oConfig.ItemIDSeparator = Settings.EnumItemIDSeparator.Dash Then
                ' The sub-item separator is restored after the lists are rebuilt. A value the
                ' current list does not offer leaves the selection made by
                ' ShowSelectedItemIDSeparator. Any resulting change event re-derives the accessory
                ' list before its own value is set below.
                CmbItemIDSeparator.SelectedItem = resManager.GetString("Dash")
            ElseIf oConfig.ItemIDSeparator = Settings.EnumItemIDSeparator.kDot Then
                CmbItemIDSeparator.SelectedItem = resManager.GetString("Dot")
            Else
                CmbItemIDSeparator.SelectedItem = resManager.GetString("None")
            End If

            ' A value absent from the accessory list built by ShowSelectedAccessoryID leaves the
            ' current choice in place.
            If oConfig.AccessoryItemIDCount = Settings.EnumItemIDCount.kAlphabetic Then
                cmbAccessoryID.SelectedItem = resManager.GetString("Alphabetic")
            ElseIf oConfig.AccessoryItemIDCount = Settings.EnumItemIDCount.kNumeric Then
                cmbAccessoryID.SelectedItem = resManager.GetString("Numeric")
            Else
                cmbAccessoryID.SelectedItem = resManager.GetString("None")
            End If

            ' Any value other than H restores vertical stacking, the designer default.
            If oConfig.AutoStackAccID = Settings.EnumAutoStackAccessoryID.kHorizontal Then
                RadAccIDH.Checked = True
            Else
                RadAccIDV.Checked = True
            End If
            If oConfig.AutomaticNumbering = True Then
                ChkAutoNumbering.Checked = True
            Else
                ChkAutoNumbering.Checked = False
            End If
        Catch Ex As Exception
        End Try
    End Sub
End Class

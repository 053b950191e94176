' Handles input events for the slot-creation form: it seeds a seven-row machining sequence grid
' from application settings, loads distinct slots from the cavity database into a list box, and
' switches slot rotation between 0 and 90 with a matching preview picture. The depth, diameter,
' width, name and machining ID text boxes share one pattern: Enter sets the selection length to
' the text length, Leave puts back the Tag value when the box is emptied, and TextChanged calls
' ValidateNumericData. Validating rejects bad values by cancelling the focus change and otherwise
' redraws the preview through DrawSlotPreviewGraphics(oNewCPointForCavity). Selection changes in
' the part document re-run the cavity or connect-slot check handlers.
Option Explicit On

Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports VESTCavityStructure985
Imports VESTVirtualFeature985
Imports IxmeMex
Imports System.Runtime.InteropServices
Imports VestLocalization
Partial Friend Class frmCreateSlot
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Copies operation, diameter, depth and remarks for rows 0 to 6 from My.Settings into columns
    ''' 0 to 3, writing each setting to both the cell Value and its Tag so the loaded value is kept
    ''' next to the editable one; the grid must already hold at least seven rows and four columns,
    ''' or Item throws ArgumentOutOfRangeException.
    ''' </summary>
    Private Sub FillMachiningSequenceFromSettings()
        DataGridView1.Item(0, 0).Value = My.Settings.MSOperation0
        DataGridView1.Item(1, 0).Value = My.Settings.MSDia0
        DataGridView1.Item(2, 0).Value = My.Settings.MSDepth0
        DataGridView1.Item(3, 0).Value = My.Settings.MSRemarks0

        DataGridView1.Item(0, 0).Tag = My.Settings.MSOperation0
        DataGridView1.Item(1, 0).Tag = My.Settings.MSDia0
        DataGridView1.Item(2, 0).Tag = My.Settings.MSDepth0
        DataGridView1.Item(3, 0).Tag = My.Settings.MSRemarks0

        DataGridView1.Item(0, 1).Value = My.Settings.MSOperation1
        DataGridView1.Item(1, 1).Value = My.Settings.MSDia1
        DataGridView1.Item(2, 1).Value = My.Settings.MSDepth1
        DataGridView1.Item(3, 1).Value = My.Settings.MSRemarks1

        DataGridView1.Item(0, 1).Tag = My.Settings.MSOperation1
        DataGridView1.Item(1, 1).Tag = My.Settings.MSDia1
        DataGridView1.Item(2, 1).Tag = My.Settings.MSDepth1
        DataGridView1.Item(3, 1).Tag = My.Settings.MSRemarks1

        DataGridView1.Item(0, 2).Value = My.Settings.MSOperation2
        DataGridView1.Item(1, 2).Value = My.Settings.MSDia2
        DataGridView1.Item(2, 2).Value = My.Settings.MSDepth2
        DataGridView1.Item(3, 2).Value = My.Settings.MSRemarks2

        DataGridView1.Item(0, 2).Tag = My.Settings.MSOperation2
        DataGridView1.Item(1, 2).Tag = My.Settings.MSDia2
        DataGridView1.Item(2, 2).Tag = My.Settings.MSDepth2
        DataGridView1.Item(3, 2).Tag = My.Settings.MSRemarks2

        DataGridView1.Item(0, 3).Value = My.Settings.MSOperation3
        DataGridView1.Item(1, 3).Value = My.Settings.MSDia3
        DataGridView1.Item(2, 3).Value = My.Settings.MSDepth3
        DataGridView1.Item(3, 3).Value = My.Settings.MSRemarks3

        DataGridView1.Item(0, 3).Tag = My.Settings.MSOperation3
        DataGridView1.Item(1, 3).Tag = My.Settings.MSDia3
        DataGridView1.Item(2, 3).Tag = My.Settings.MSDepth3
        DataGridView1.Item(3, 3).Tag = My.Settings.MSRemarks3

        DataGridView1.Item(0, 4).Value = My.Settings.MSOperation4
        DataGridView1.Item(1, 4).Value = My.Settings.MSDia4
        DataGridView1.Item(2, 4).Value = My.Settings.MSDepth4
        DataGridView1.Item(3, 4).Value = My.Settings.MSRemarks4

        DataGridView1.Item(0, 4).Tag = My.Settings.MSOperation4
        DataGridView1.Item(1, 4).Tag = My.Settings.MSDia4
        DataGridView1.Item(2, 4).Tag = My.Settings.MSDepth4
        DataGridView1.Item(3, 4).Tag = My.Settings.MSRemarks4

        DataGridView1.Item(0, 5).Value = My.Settings.MSOperation5
        DataGridView1.Item(1, 5).Value = My.Settings.MSDia5
        DataGridView1.Item(2, 5).Value = My.Settings.MSDepth5
        DataGridView1.Item(3, 5).Value = My.Settings.MSRemarks5

        DataGridView1.Item(0, 5).Tag = My.Settings.MSOperation5
        DataGridView1.Item(1, 5).Tag = My.Settings.MSDia5
        DataGridView1.Item(2, 5).Tag = My.Settings.MSDepth5
        DataGridView1.Item(3, 5).Tag = My.Settings.MSRemarks5

        DataGridView1.Item(0, 6).Value = My.Settings.MSOperation6
        DataGridView1.Item(1, 6).Value = My.Settings.MSDia6
        DataGridView1.Item(2, 6).Value = My.Settings.MSDepth6
        DataGridView1.Item(3, 6).Value = My.Settings.MSRemarks6

        DataGridView1.Item(0, 6).Tag = My.Settings.MSOperation6
        DataGridView1.Item(1, 6).Tag = My.Settings.MSDia6
        DataGridView1.Item(2, 6).Tag = My.Settings.MSDepth6
        DataGridView1.Item(3, 6).Tag = My.Settings.MSRemarks6

        ' Leaves no cell highlighted after loading.
        DataGridView1.ClearSelection()

    End Sub
    ''' <summary>
    ''' Reuses dtSlots when it exists, asks CavityAddOns to fill it with distinct slots, and adds
    ''' one list item per row; with no rows the list box is only disabled, so items from an earlier
    ''' load stay visible but cannot be picked.
    ''' </summary>
    Private Sub FillSlotListForCavity()
        Dim objDB As CavityAddOns = Nothing
        Try
            If dtSlots IsNot Nothing Then
                ' Clear removes the rows but keeps the table, so GetAllDistinctSlots refills the
                ' same object.
                dtSlots.Clear()
            Else
                dtSlots = New DataTable
            End If

            objDB = New CavityAddOns(DatabasePath, MDToolsUnitString)
            objDB.GetAllDistinctSlots(dtSlots)

            If dtSlots.Rows.Count > 0 Then
                ' Old items are cleared only on this branch, just before new rows are added, which
                ' keeps the list and dtSlots row order in step.
                LstBoxSlots.Items.Clear()
                LstBoxSlots.Enabled = True
                For SlotConfIndex = 0 To dtSlots.Rows.Count - 1
                    ' Each row's SlotIndex must convert to Integer with CInt, or the exception
                    ' ends the loop and the remaining rows are not added.
                    InsertItemInLstBoxSlots(CInt(dtSlots.Rows(SlotConfIndex)("SlotIndex")), dtSlots.Rows(SlotConfIndex)("SlotID"))
                Next
            Else
                LstBoxSlots.Enabled = False
            End If
            ' The connection is closed here, or in Finally when an exception is raised first.
            objDB.CloseConn() : objDB = Nothing
        Catch ex As Exception

        Finally
            ' objDB is set to Nothing right after the normal close, so this runs only when an
            ' exception came first and the connection was not yet closed; the empty Catch means a
            ' failed load leaves the list as it was.
            If objDB IsNot Nothing Then
                objDB.CloseConn() : objDB = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Wraps the slot index as Key and the ID as Value so each list item carries both; clearing
    ''' oKVP only drops the local reference, and the item stays in the list.
    ''' </summary>
    Private Sub InsertItemInLstBoxSlots(ByVal oSlotIndex As Integer, ByVal SlotID As String)
        Dim oKVP As New CKeyValuePair
        oKVP.Key = oSlotIndex
        oKVP.Value = SlotID
        LstBoxSlots.Items.Add(oKVP)
        oKVP = Nothing
    End Sub
    Private Sub Option0_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Option0.CheckedChanged
        ' CheckedChanged also fires when an option is unchecked, so only the newly checked option
        ' sets the rotation and redraws.
        If sender.Checked Then
            ' Rotation 0 shows PictureBox1 and hides PictureR90; the 90 handler does the reverse,
            ' so one picture is visible at a time.
            SlotRotation = 0
            PictureBox1.Visible = True
            PictureR90.Visible = False
            DrawSlotPreviewGraphics(oNewCPointForCavity)
        End If
    End Sub

    Private Sub Option90_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Option90.CheckedChanged
        If sender.Checked Then
            SlotRotation = 90
            PictureBox1.Visible = False
            PictureR90.Visible = True
            DrawSlotPreviewGraphics(oNewCPointForCavity)

        End If
    End Sub



    Private Sub TextSFName_Enter(ByVal eventSender As Object, _
                                 ByVal eventArgs As EventArgs) _
                                 Handles TextSFName.Enter
        ' The selection starts at the current SelectionStart, so the whole text is selected only
        ' when that is 0.
        TextSFName.SelectionLength = Len(TextSFName.Text)
    End Sub
    Private Sub TextSFName_Leave(ByVal eventSender As Object, _
                                 ByVal eventArgs As EventArgs) _
                                 Handles TextSFName.Leave
        ' An emptied name box reverts to its Tag, so the field is never left blank after losing
        ' focus.
        If TextSFName.Text = "" Then
            TextSFName.Text = TextSFName.Tag
        End If
    End Sub


    Private Sub TxtSlDepth_KeyPress(ByVal sender As Object, _
                                   ByVal e As KeyPressEventArgs) _
                                   Handles TxtSlDepth.KeyPress
        ' Filters keystrokes for the depth box, using nDecimalDepth for the number of decimal
        ' places.
        ProcessTextBoxForNumericValueNew(sender, e, nDecimalDepth, False)
    End Sub

    Private Sub TxtSlDepth_Leave(ByVal eventSender As Object, _
                             ByVal eventArgs As EventArgs) _
                             Handles TxtSlDepth.Leave
        ' Setting Text here raises TextChanged, so the restored value also passes through
        ' ValidateNumericData.
        If TxtSlDepth.Text = "" Then
            TxtSlDepth.Text = TxtSlDepth.Tag
        End If
    End Sub
    Private Sub TxtSlDepth_TextChanged(ByVal eventSender As Object, _
                                     ByVal eventArgs As EventArgs) _
                                     Handles TxtSlDepth.TextChanged
        ' Runs on every change, including the programmatic restore made in Leave.
        ValidateNumericData(TxtSlDepth)

    End Sub

    Private Sub TxtSlDepth_Enter(ByVal eventSender As Object, _
                             ByVal eventArgs As EventArgs) _
                             Handles TxtSlDepth.Enter
        TxtSlDepth.SelectionLength = Len(TxtSlDepth.Text)
    End Sub

    Private Sub TxtSlDepth_Validating(ByVal eventSender As Object, _
                                 ByVal eventArgs As System.ComponentModel.CancelEventArgs) _
                                 Handles TxtSlDepth.Validating
        ' During Validating, ActiveControl is the control that is about to receive focus, so c
        ' tells where the user is moving to.
        Dim c As Control = Me.ActiveControl
        ''skip validation if listbox is selected
        If c.GetType Is GetType(SplitContainer) Then
            ' If focus is going to a list box inside a SplitContainer, checks are skipped so
            ' picking a list item raises no message box.
            If TypeOf CType(c, SplitContainer).ActiveControl Is ListBox Then
                Return
            End If
        End If

        ' Moving to Cancel skips every check, so the form can be closed while a field is invalid.
        If Me.ActiveControl Is Me.CmdCancel Then
            Return
        End If
        If EvaluateToDouble(TxtSlDia.Text) <= 0 Then
            MsgBox(resManager.GetString("DiameterShouldBeNumericValueGreaterThanZero"), vbInformation, "MDTools")
           
            ' Cancel keeps focus in the text box until the value is corrected.
            eventArgs.Cancel = True
            Exit Sub
        End If
        '16114 - changes done to validate slot depth
        If Not (ValidateSlotDepth(TxtSlDepth.Text)) Then
            ' Any message for a failed depth check comes from ValidateSlotDepth; this handler only
            ' blocks the focus change.
            eventArgs.Cancel = True
            Exit Sub
        End If
        'Changes done to fix the error stating control given focus cannot be seen
        DrawSlotPreviewGraphics(oNewCPointForCavity)
        ' c is the control that was gaining focus, so focus goes to it once the preview has been
        ' redrawn.
        c.Focus()

    End Sub

    Private Sub TxtSlDia_TextChanged(ByVal eventSender As Object, _
                                     ByVal eventArgs As EventArgs) _
                                     Handles TxtSlDia.TextChanged
        ValidateNumericData(TxtSlDia)

    End Sub

    Private Sub TxtSlDia_Enter(ByVal eventSender As Object, _
                             ByVal eventArgs As EventArgs) _
                             Handles TxtSlDia.Enter
        TxtSlDia.SelectionLength = Len(TxtSlDia.Text)
    End Sub
    Private Sub TxtSlDia_Leave(ByVal eventSender As Object, _
                             ByVal eventArgs As EventArgs) _
                             Handles TxtSlDia.Leave
        If TxtSlDia.Text = "" Then
            TxtSlDia.Text = TxtSlDia.Tag
        End If
    End Sub


    Private Sub TxtSlDia_Validating(ByVal eventSender As Object, _
                                 ByVal eventArgs As System.ComponentModel.CancelEventArgs) _
                                 Handles TxtSlDia.Validating
        ' Uses the same skip rules as the depth handler for a target list box or the Cancel
        ' button.
        Dim c As Control = Me.ActiveControl
        ''skip validation if listbox is selected
        If c.GetType Is GetType(SplitContainer) Then
            If TypeOf CType(c, SplitContainer).ActiveControl Is ListBox Then
                Return
            End If
        End If

        If Me.ActiveControl Is Me.CmdCancel Then
            Return
        End If
        If EvaluateToDouble(TxtSlDia.Text) <= 0 Then
            MsgBox(resManager.GetString("DiameterShouldBeNumericValueGreaterThanZero"), vbInformation, "MDTools")

            ' Cancels the change and refocuses the box; for example, "0" or "-3" evaluates to 0 or
            ' less and is rejected here.
            eventArgs.Cancel = True
            TxtSlDia.Focus()
            Exit Sub
        End If
        '16114 - changes done to vailidate slot Diameter
        If ValidateSlotDia(TxtSlDia.Text) Then
            ' When ValidateSlotDia returns False, the preview is not redrawn but the event is not
            ' cancelled, so focus still moves on.
            DrawSlotPreviewGraphics(oNewCPointForCavity)
        End If
    End Sub

    Private Sub TxtSlwidth_Enter(ByVal eventSender As Object, _
                             ByVal eventArgs As EventArgs) _
                             Handles TxtSlwidth.Enter
        TxtSlwidth.SelectionLength = Len(TxtSlwidth.Text)
    End Sub
    Private Sub TxtSlwidth_Leave(ByVal eventSender As Object, _
                             ByVal eventArgs As EventArgs) _
                             Handles TxtSlwidth.Leave
        If TxtSlwidth.Text = "" Then
            TxtSlwidth.Text = TxtSlwidth.Tag
        End If
    End Sub
    Private Sub TxtSlwidth_TextChanged(ByVal eventSender As Object, _
                                     ByVal eventArgs As EventArgs) _
                                     Handles TxtSlwidth.TextChanged
        ValidateNumericData(TxtSlwidth)

    End Sub
    Private Sub TxtSlwidth_Validating(ByVal eventSender As Object, _
                                 ByVal eventArgs As System.ComponentModel.CancelEventArgs) _
                            Handles TxtSlwidth.Validating

        '20Mar17:G:LwP Cancel button sets focus for each control validation and shows validation message. Avoid CmdCancel button
        'Check ActiveControl is cmdCancel button then exit.This is to avoid Validation firing on every control which has focus
        '12Sep11 Background;Validation ;Fix;LwP: ignore validation is listbox item is selected-module friday card20110906
        'Issue :  LWP--->  When LwP is clicked then we get the MSGBOX for validation of the controls
        Dim c As Control = Me.ActiveControl
        ''skip validation if listbox is selected
        If c.GetType Is GetType(SplitContainer) Then
            If TypeOf CType(c, SplitContainer).ActiveControl Is ListBox Then
                Return
            Else
                c = CType(c, SplitContainer).ActiveControl
            End If
        End If

        If Me.ActiveControl Is Me.CmdCancel Then
            Return
        End If


        ' A width of "0" or "-5" evaluates to 0 or less, shows the width message, cancels the
        ' change and returns focus to this box.
        If EvaluateToDouble(TxtSlwidth.Text) <= 0 Then
            MsgBox(resManager.GetString("WidthShouldBeGreaterThanZero"), vbInformation, "MDTools")

            eventArgs.Cancel = True
            TxtSlwidth.Focus()
            Exit Sub
        End If

        '16114 changes done to validate slot width
        If ValidateSlotWidth(TxtSlwidth.Text, True) Then
            ' ValidateSlotWidth is called with True; the preview is redrawn only when it succeeds,
            ' and a failure does not cancel the focus change.
            DrawSlotPreviewGraphics(oNewCPointForCavity)
        End If

    End Sub

    ''' <summary>
    ''' Runs on each new selection in the part document; when both boxes are checked only the cavity
    ''' handler runs, and the function returns the default value 0.
    ''' </summary>
    Private Function oPartDoc_NewSelectionNotify() As Integer Handles oPartDoc.NewSelectionNotify

        If (chkCavity.CheckState = CheckState.Checked) Then
            chkCavity_CheckStateChanged()
        ElseIf (ChkConnecSlotTo.CheckState = CheckState.Checked) Then
            ChkConnecSlotTo_CheckStateChanged()
        End If
    End Function

    Private Sub TxtMachiningID_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TxtMachiningID.Enter
        ' Follows the same Enter pattern as the slot text boxes.
        TxtMachiningID.SelectionLength = Len(TxtMachiningID.Text)
    End Sub
    Private Sub TxtMachiningID_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TxtMachiningID.Leave
        ' An emptied machining ID reverts to the value held in its Tag.
        If TxtMachiningID.Text = "" Then
            TxtMachiningID.Text = TxtMachiningID.Tag
        End If
    End Sub


    Private Sub TxtNetName_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub TxtNetName_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

End Class

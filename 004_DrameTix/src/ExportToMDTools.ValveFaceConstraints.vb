#Region "Imports"
Imports VestLocalization
#End Region

Partial Public Class ExportToMDTools
    Inherits System.Windows.Forms.UserControl
#Region "PrivateData"

#End Region
#Region "private methods"
    ''' <summary>
    ''' Fills the face lists and the pattern grid from hydSysComp, then greys out every face that
    ''' the manifold reports as free or that is the mounting face. Non-footprint valves are added to
    ''' all six lists, with check states taken from their FaceConstraints bit mask; each footprint
    ''' valve gets one grid row instead.
    ''' </summary>
    Private Sub PopulateValvesFace()
        Dim index As Integer
        Dim PatternIndx As Integer
        ' Counts the footprint valves seen so far, so it is the index of the grid row added for
        ' the current footprint valve.
        PatternIndx = 0
        ' Only the six lists are cleared here; grid rows are appended to whatever rows the grid
        ' already holds.
        TopVChkList.Items.Clear()
        FrontVChkList.Items.Clear()
        BackVChkList.Items.Clear()
        LftVChkList.Items.Clear()
        RightVChkList.Items.Clear()
        BtmVChkList.Items.Clear()
        Dim tempString As String
        For index = 0 To hydSysComp.Count - 1
            tempString = hydSysComp(index).InternalProperties.Item("FaceConstraints").Value
            ' For a non-footprint valve, FaceConstraints is a bit mask of allowed faces. For
            ' example, 37 = 32 + 4 + 1 checks the valve in the Back, Bottom and Top lists and
            ' leaves it unchecked in the other three.
            Dim Constraint As Integer
            ' The flag is compared upper-cased with FALSE; any other value, including TRUE, sends
            ' the component to the grid instead of the lists.
            If hydSysComp(index).InternalProperties.Item("IsFootPrint").Value.ToUpper = "FALSE" Then
                Constraint = CInt(tempString)
                TopVChkList.Items.Add(hydSysComp(index).Symbol.ItemID.Value, IsPreferedFace(Constraint, resManager.GetString("Top").ToUpper))
                FrontVChkList.Items.Add(hydSysComp(index).Symbol.ItemID.Value, IsPreferedFace(Constraint, resManager.GetString("Front").ToUpper))
                BackVChkList.Items.Add(hydSysComp(index).Symbol.ItemID.Value, IsPreferedFace(Constraint, resManager.GetString("BackMDTools").ToUpper))
                LftVChkList.Items.Add(hydSysComp(index).Symbol.ItemID.Value, IsPreferedFace(Constraint, resManager.GetString("LeftMDTools").ToUpper))
                RightVChkList.Items.Add(hydSysComp(index).Symbol.ItemID.Value, IsPreferedFace(Constraint, resManager.GetString("RightMDTools").ToUpper))
                BtmVChkList.Items.Add(hydSysComp(index).Symbol.ItemID.Value, IsPreferedFace(Constraint, resManager.GetString("Bottom").ToUpper))
            Else
                ' A footprint valve is placed on a single face at an angle, so it gets a grid row
                ' rather than list items.
                DataGridPattern.Rows.Add()
                DataGridPattern.Rows(PatternIndx).Cells(0).Value = hydSysComp(index).Symbol.ItemID.Value
                ' Only a value that is non-blank after trimming is turned into a face name.
                If hydSysComp(index).InternalProperties.Item("FaceConstraints").Value.Trim <> String.Empty Then
                    Try
                        ' GetFaceName turns the stored value into the face name for the combo
                        ' cell; if it throws an AutoCAD runtime exception, the cell is left empty.
                        DataGridPattern.Rows(PatternIndx).Cells(1).Value = GetFaceName(hydSysComp(index).InternalProperties.Item("FaceConstraints").Value.Trim)
                    Catch ex As Autodesk.AutoCAD.Runtime.Exception
                    End Try
                Else
                    ' A blank face constraint puts the footprint valve on Top by default.
                    DataGridPattern.Rows(PatternIndx).Cells(1).Value = resManager.GetString("Top")
                End If
                If hydSysComp(index).InternalProperties.Item("FPEnvelopeAngle").Value.Trim <> String.Empty Then
                    Try
                        DataGridPattern.Rows(PatternIndx).Cells(2).Value = hydSysComp(index).InternalProperties.Item("FPEnvelopeAngle").Value.Trim
                    Catch ex As Autodesk.AutoCAD.Runtime.Exception
                    End Try
                Else
                    ' A blank envelope angle is shown as zero.
                    DataGridPattern.Rows(PatternIndx).Cells(2).Value = "0"
                End If
                PatternIndx += 1
            End If
        Next index
        ' Free faces are applied only after every list is filled, so clearing a list here drops
        ' all of that face's valve items at once.
        Dim selectedMtgFace As String = MountFaceComb.Text.ToUpper
        'Chk For Freeness Of Vavles
        If (Manifold.IsBackFreeOfValves Or (selectedMtgFace = resManager.GetString("BackMDTools").ToUpper)) Then
            ' A face is forced free both when the manifold already reports it free and when it is
            ' the mounting face. Setting Checked raises that checkbox's CheckedChanged handler
            ' when the value changes, and the handler also takes the face out of the grid's face
            ' column.
            BackVChkList.Items.Clear()
            BackVChkList.BackColor = System.Drawing.Color.FromName("InactiveBorder")
            BckVChk.Checked = True
        End If
        If (Manifold.IsBottomFreeOfValves Or (selectedMtgFace = resManager.GetString("Bottom").ToUpper)) Then
            BtmVChkList.Items.Clear()
            BtmVChkList.BackColor = System.Drawing.Color.FromName("InactiveBorder")
            BtmVchk.Checked = True
        End If
        If (Manifold.IsFrontFreeOfValves Or (selectedMtgFace = resManager.GetString("Front").ToUpper)) Then
            FrontVChkList.Items.Clear()
            FrontVChkList.BackColor = System.Drawing.Color.FromName("InactiveBorder")
            FrontVChk.Checked = True
        End If
        If (Manifold.IsLeftFreeOfValves Or (selectedMtgFace = resManager.GetString("LeftMDTools").ToUpper)) Then
            LftVChkList.Items.Clear()
            LftVChkList.BackColor = System.Drawing.Color.FromName("InactiveBorder")
            LftVChk.Checked = True
        End If
        If (Manifold.IsRightFreeOfValves Or (selectedMtgFace = resManager.GetString("RightMDTools").ToUpper)) Then
            RightVChkList.Items.Clear()
            RightVChkList.BackColor = System.Drawing.Color.FromName("InactiveBorder")
            RightChk.Checked = True
        End If
        If (Manifold.IsTopFreeOfValves Or (selectedMtgFace = resManager.GetString("Top").ToUpper)) Then
            TopVChkList.Items.Clear()
            TopVChkList.BackColor = System.Drawing.Color.FromName("InactiveBorder")
            TopVChk.Checked = True
        End If
    End Sub

    ''' <summary>
    ''' Tells whether FaceName is allowed in the FaceConstraints mask FPIndex, with values 1 Top, 2
    ''' Front, 4 Bottom, 8 Left, 16 Right and 32 Back. It strips the Top bit first, then walks the
    ''' other bits from largest to smallest, subtracting each one it passes, and returns as soon as
    ''' it reaches the requested face. A name that matches none of the six faces falls off the end
    ''' and yields False. For values 0 to 63, each step is equivalent to a bit test.
    ''' </summary>
    Private Function IsPreferedFace(ByVal FPIndex As Integer, ByVal FaceName As String) As Boolean
        Dim mod2 As Integer
        ' Top is the odd bit, read as the remainder mod 2 and then removed by subtracting one,
        ' which leaves an even value for the later steps.
        mod2 = FPIndex Mod 2
        If mod2 = 0 Then
            If FaceName.ToUpper = resManager.GetString("Top").ToUpper Then
                Return False
            End If
        Else
            FPIndex -= 1
            If FaceName.ToUpper = resManager.GetString("Top").ToUpper Then
                Return True
            End If

        End If
        ' Example with 37: after Top the value is 36. Since 36 - 32 >= 0, Back is True; for any
        ' other face, 32 is subtracted and 4 remains, which fails the 16 and 8 steps (Right and
        ' Left False) and passes the 4 step (Bottom True).
        If (FPIndex - 32 >= 0) Then
            If FaceName.ToUpper = resManager.GetString("BackMDTools").ToUpper Then
                Return True
            Else
                FPIndex -= 32
            End If
        Else
            If FaceName.ToUpper = resManager.GetString("BackMDTools").ToUpper Then
                Return False
            End If
        End If
        ' Each later step runs only for faces not yet matched, and works on the value left after
        ' the larger bits were removed. The subtraction in each Else keeps that value below the
        ' bit being tested.
        If (FPIndex - 16 >= 0) Then
            If FaceName.ToUpper = resManager.GetString("RightMDTools").ToUpper Then
                Return True
            Else
                FPIndex -= 16
            End If
        Else
            If FaceName.ToUpper = resManager.GetString("RightMDTools").ToUpper Then
                Return False
            End If
        End If
        If (FPIndex - 8 >= 0) Then
            If FaceName.ToUpper = resManager.GetString("LeftMDTools").ToUpper Then
                Return True
            Else
                FPIndex -= 8
            End If
        Else
            If FaceName.ToUpper = resManager.GetString("LeftMDTools").ToUpper Then
                Return False
            End If
        End If
        If (FPIndex - 4 >= 0) Then
            If FaceName.ToUpper = resManager.GetString("Bottom").ToUpper Then
                Return True
            Else
                FPIndex -= 4
            End If
        Else
            If FaceName.ToUpper = resManager.GetString("Bottom").ToUpper Then
                Return False
            End If
        End If
        ' Front is the last bit tested. With 37 the value that reaches this step is 0, so Front is
        ' False.
        If (FPIndex - 2 >= 0) Then
            If FaceName.ToUpper = resManager.GetString("Front").ToUpper Then
                Return True
            Else
                FPIndex -= 2
            End If
        Else
            If FaceName.ToUpper = resManager.GetString("Front").ToUpper Then
                Return False
            Else
            End If
        End If
    End Function
    ''' <summary>
    ''' Returns True, after showing a message, only when all six face checkboxes are checked.
    ''' Callers run it after a box has just become checked, so that box is counted, and on True the
    ''' caller unchecks it again.
    ''' </summary>
    Private Function IsAllFacesFreeOfValves() As Boolean
        If TopVChk.Checked = False Then
            Return False
        ElseIf FrontVChk.Checked = False Then
            Return False
        ElseIf LftVChk.Checked = False Then
            Return False
        ElseIf BtmVchk.Checked = False Then
            Return False
        ElseIf BckVChk.Checked = False Then
            Return False
        ElseIf RightChk.Checked = False Then
            Return False
        Else
            MsgBox(resManager.GetString("AllFacesCannotBeSetFreeOfValves"), MsgBoxStyle.OkOnly, msgboxCaption)
            Return True
        End If
    End Function
    ''' <summary>
    ''' Handles Top being marked free or cleared. When CheckAndConfirmForValvesOnMountingFace
    ''' returns False, the box is forced back to checked. Otherwise, checking clears and greys the
    ''' Top list and removes Top from the grid's face choices; unchecking rebuilds the list if it is
    ''' empty and offers Top again.
    ''' </summary>
    Private Sub TopVChk_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TopVChk.CheckedChanged
        If Not CheckAndConfirmForValvesOnMountingFace(TopVChk) Then
            ' Assigning Checked inside the handler raises CheckedChanged again when the value
            ' changes, so the handler runs once more with the new state.
            TopVChk.Checked = True
        Else
            Dim col As DataGridViewComboBoxColumn = CType(DataGridPattern.Columns(1), DataGridViewComboBoxColumn)
            If TopVChk.Checked = True Then
                If IsAllFacesFreeOfValves() Then
                    ' The return comes before the list is cleared, so the re-raised unchecked pass
                    ' sees the list as it was before the box was checked.
                    TopVChk.Checked = False
                    Return
                End If
                TopVChkList.Items.Clear()
                TopVChkList.BackColor = System.Drawing.Color.FromName("InactiveBorder")
                Dim ColItemExist As Boolean
                ColItemExist = False
                Dim itm As Integer
                ' The presence scan compares the column items with the localized name as stored,
                ' not upper-cased, and stops at the first match.
                For itm = 0 To col.Items.Count - 1
                    If col.Items(itm) = resManager.GetString("Top") Then
                        ColItemExist = True
                        Exit For
                    End If
                Next
                Try
                    If (ColItemExist) Then
                        ' Removing Top from the column's items stops footprint valves from being
                        ' offered Top while it is free. An ArgumentException here ends the
                        ' handler.
                        col.Items.Remove(resManager.GetString("Top"))
                    End If
                Catch exmsg As ArgumentException
                    Exit Sub
                End Try
            Else
                ' The list is rebuilt only when it is empty, so existing check marks are kept. A
                ' rebuilt list takes its states from the current FaceConstraints masks in
                ' hydSysComp order, which keeps it aligned with UpdateValvesFaceConstraints.
                If TopVChkList.Items.Count = 0 Then
                    Dim index As Integer
                    Dim tempString As String
                    For index = 0 To hydSysComp.Count - 1
                        If hydSysComp(index).InternalProperties.Item("IsFootPrint").Value.ToUpper = "FALSE" Then
                            tempString = hydSysComp(index).InternalProperties.Item("FaceConstraints").Value
                            Dim Constraint As Integer = CInt(tempString)
                            TopVChkList.Items.Add(hydSysComp(index).Symbol.ItemID.Value, IsPreferedFace(Constraint, resManager.GetString("Top").ToUpper))
                        End If
                    Next index
                    ' Restores the normal background that replaced the greyed colour.
                    TopVChkList.BackColor = System.Drawing.Color.FromName("Window")
                End If
                Dim IsColItem As Boolean
                IsColItem = False
                Dim itm As Integer
                For itm = 0 To col.Items.Count - 1
                    If col.Items(itm) = resManager.GetString("Top") Then
                        IsColItem = True
                    End If
                Next
                ' Top is appended only when absent, so repeated unchecking never adds a duplicate;
                ' an appended entry goes to the end of the column's items.
                If (Not IsColItem) Then
                    col.Items.Add(resManager.GetString("Top"))
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Front counterpart of the Top handler, using bit 2. Here the presence scan runs to the end
    ''' instead of stopping at the first match, and the removal has no exception handling.
    ''' </summary>
    Private Sub FrontVChk_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles FrontVChk.CheckedChanged
        If Not CheckAndConfirmForValvesOnMountingFace(FrontVChk) Then
            FrontVChk.Checked = True
        Else
            Dim col As DataGridViewComboBoxColumn = CType(DataGridPattern.Columns(1), DataGridViewComboBoxColumn)
            If FrontVChk.Checked = True Then
                If IsAllFacesFreeOfValves() Then
                    ' Unchecking here re-raises this handler, which then takes the unchecked
                    ' branch.
                    FrontVChk.Checked = False
                    Return
                End If
                FrontVChkList.Items.Clear()
                FrontVChkList.BackColor = System.Drawing.Color.FromName("InactiveBorder")
                Dim ColItemExist As Boolean
                ColItemExist = False
                Dim itm As Integer
                For itm = 0 To col.Items.Count - 1
                    If col.Items(itm) = resManager.GetString("Front") Then
                        ColItemExist = True
                    End If
                Next
                If (ColItemExist) Then
                    col.Items.Remove(resManager.GetString("Front"))
                End If
            Else
                If FrontVChkList.Items.Count = 0 Then
                    Dim index As Integer
                    Dim tempString As String
                    For index = 0 To hydSysComp.Count - 1
                        If hydSysComp(index).InternalProperties.Item("IsFootPrint").Value.ToUpper = "FALSE" Then
                            tempString = hydSysComp(index).InternalProperties.Item("FaceConstraints").Value
                            Dim Constraint As Integer = CInt(tempString)
                            ' Each rebuilt item is checked when the valve's mask has the Front
                            ' bit: a mask of 3 gives a checked item, and 5 an unchecked one.
                            FrontVChkList.Items.Add(hydSysComp(index).Symbol.ItemID.Value, IsPreferedFace(Constraint, resManager.GetString("Front").ToUpper))
                        End If
                    Next index
                    FrontVChkList.BackColor = System.Drawing.Color.FromName("Window")
                End If
                Dim IsColItem As Boolean
                IsColItem = False
                Dim itm As Integer
                For itm = 0 To col.Items.Count - 1
                    If col.Items(itm) = resManager.GetString("Front") Then
                        IsColItem = True
                    End If
                Next
                If (Not IsColItem) Then
                    col.Items.Add(resManager.GetString("Front"))
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Left counterpart of the Top handler. The face is identified by the LeftMDTools resource
    ''' string both in the list rebuild and in the grid's face column.
    ''' </summary>
    Private Sub LftVChk_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles LftVChk.CheckedChanged
        If Not CheckAndConfirmForValvesOnMountingFace(LftVChk) Then
            LftVChk.Checked = True
        Else
            Dim col As DataGridViewComboBoxColumn = CType(DataGridPattern.Columns(1), DataGridViewComboBoxColumn)
            If LftVChk.Checked = True Then
                If IsAllFacesFreeOfValves() Then
                    LftVChk.Checked = False
                    Return
                End If
                LftVChkList.Items.Clear()
                LftVChkList.BackColor = System.Drawing.Color.FromName("InactiveBorder")
                Dim ColItemExist As Boolean
                ColItemExist = False
                Dim itm As Integer
                For itm = 0 To col.Items.Count - 1
                    If col.Items(itm) = resManager.GetString("LeftMDTools") Then
                        ColItemExist = True
                    End If
                Next
                If (ColItemExist) Then
                    col.Items.Remove(resManager.GetString("LeftMDTools"))
                End If
            Else
                If LftVChkList.Items.Count = 0 Then
                    Dim index As Integer
                    Dim tempString As String
                    For index = 0 To hydSysComp.Count - 1
                        If hydSysComp(index).InternalProperties.Item("IsFootPrint").Value.ToUpper = "FALSE" Then
                            tempString = hydSysComp(index).InternalProperties.Item("FaceConstraints").Value
                            Dim Constraint As Integer = CInt(tempString)
                            ' Each item's state is the Left bit (8) of that valve's mask: 13 = 8 +
                            ' 4 + 1 is checked, and 5 is not.
                            LftVChkList.Items.Add(hydSysComp(index).Symbol.ItemID.Value, IsPreferedFace(Constraint, resManager.GetString("LeftMDTools").ToUpper))
                        End If
                    Next index
                    LftVChkList.BackColor = System.Drawing.Color.FromName("Window")
                End If
                Dim IsColItem As Boolean
                IsColItem = False
                Dim itm As Integer
                For itm = 0 To col.Items.Count - 1
                    If col.Items(itm) = resManager.GetString("LeftMDTools") Then
                        IsColItem = True
                    End If
                Next
                If (Not IsColItem) Then
                    col.Items.Add(resManager.GetString("LeftMDTools"))
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Bottom counterpart of the Top handler, using bit 4 and the Bottom resource string.
    ''' </summary>
    Private Sub BtmVchk_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtmVchk.CheckedChanged
        If Not CheckAndConfirmForValvesOnMountingFace(BtmVchk) Then
            BtmVchk.Checked = True
        Else
            Dim col As DataGridViewComboBoxColumn = CType(DataGridPattern.Columns(1), DataGridViewComboBoxColumn)
            If BtmVchk.Checked = True Then
                If IsAllFacesFreeOfValves() Then
                    BtmVchk.Checked = False
                    Return
                End If
                BtmVChkList.Items.Clear()
                BtmVChkList.BackColor = System.Drawing.Color.FromName("InactiveBorder")
                Dim ColItemExist As Boolean
                ColItemExist = False
                Dim itm As Integer
                For itm = 0 To col.Items.Count - 1
                    If col.Items(itm) = resManager.GetString("Bottom") Then
                        ColItemExist = True
                    End If
                Next
                If (ColItemExist) Then
                    col.Items.Remove(resManager.GetString("Bottom"))
                End If
            Else
                If BtmVChkList.Items.Count = 0 Then
                    Dim index As Integer
                    Dim tempString As String
                    For index = 0 To hydSysComp.Count - 1
                        If hydSysComp(index).InternalProperties.Item("IsFootPrint").Value.ToUpper = "FALSE" Then
                            tempString = hydSysComp(index).InternalProperties.Item("FaceConstraints").Value
                            Dim Constraint As Integer = CInt(tempString)
                            ' With mask 13 the Bottom bit (4) is set, so the item is checked; with
                            ' mask 9 it is unchecked.
                            BtmVChkList.Items.Add(hydSysComp(index).Symbol.ItemID.Value, IsPreferedFace(Constraint, resManager.GetString("Bottom").ToUpper))
                        End If
                    Next index
                    BtmVChkList.BackColor = System.Drawing.Color.FromName("Window")
                End If
                Dim IsColItem As Boolean
                IsColItem = False
                Dim itm As Integer
                For itm = 0 To col.Items.Count - 1
                    If col.Items(itm) = resManager.GetString("Bottom") Then
                        IsColItem = True
                    End If
                Next
                If (Not IsColItem) Then
                    col.Items.Add(resManager.GetString("Bottom"))
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Back counterpart of the Top handler, using bit 32, the first of the larger bits that
    ''' IsPreferedFace tests, and the BackMDTools resource string.
    ''' </summary>
    Private Sub BckVChk_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles BckVChk.CheckedChanged
        If Not CheckAndConfirmForValvesOnMountingFace(BckVChk) Then
            BckVChk.Checked = True
        Else
            Dim col As DataGridViewComboBoxColumn = CType(DataGridPattern.Columns(1), DataGridViewComboBoxColumn)
            If BckVChk.Checked = True Then
                If IsAllFacesFreeOfValves() Then
                    BckVChk.Checked = False
                    Return
                End If
                BackVChkList.Items.Clear()
                BackVChkList.BackColor = System.Drawing.Color.FromName("InactiveBorder")
                Dim ColItemExist As Boolean
                ColItemExist = False
                Dim itm As Integer
                For itm = 0 To col.Items.Count - 1
                    If col.Items(itm) = resManager.GetString("BackMDTools") Then
                        ColItemExist = True
                    End If
                Next
                If (ColItemExist) Then
                    col.Items.Remove(resManager.GetString("BackMDTools"))
                End If
            Else
                If BackVChkList.Items.Count = 0 Then
                    Dim index As Integer
                    Dim tempString As String
                    For index = 0 To hydSysComp.Count - 1
                        If hydSysComp(index).InternalProperties.Item("IsFootPrint").Value.ToUpper = "FALSE" Then
                            tempString = hydSysComp(index).InternalProperties.Item("FaceConstraints").Value
                            Dim Constraint As Integer = CInt(tempString)
                            BackVChkList.Items.Add(hydSysComp(index).Symbol.ItemID.Value, IsPreferedFace(Constraint, resManager.GetString("BackMDTools").ToUpper))
                        End If
                    Next index
                    BackVChkList.BackColor = System.Drawing.Color.FromName("Window")
                End If
                Dim IsColItem As Boolean
                IsColItem = False
                Dim itm As Integer
                For itm = 0 To col.Items.Count - 1
                    If col.Items(itm) = resManager.GetString("BackMDTools") Then
                        IsColItem = True
                    End If
                Next
                If (Not IsColItem) Then
                    col.Items.Add(resManager.GetString("BackMDTools"))
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Right counterpart of the Top handler, using bit 16 and the RightMDTools resource string.
    ''' </summary>
    Private Sub RightChk_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles RightChk.CheckedChanged
        If Not CheckAndConfirmForValvesOnMountingFace(RightChk) Then
            RightChk.Checked = True
        Else
            Dim col As DataGridViewComboBoxColumn = CType(DataGridPattern.Columns(1), DataGridViewComboBoxColumn)
            If RightChk.Checked = True Then
                If IsAllFacesFreeOfValves() Then
                    RightChk.Checked = False
                    Return
                End If
                RightVChkList.Items.Clear()
                RightVChkList.BackColor = System.Drawing.Color.FromName("InactiveBorder")
                Dim ColItemExist As Boolean
                ColItemExist = False
                Dim itm As Integer
                For itm = 0 To col.Items.Count - 1
                    If col.Items(itm) = resManager.GetString("RightMDTools") Then
                        ColItemExist = True
                    End If
                Next
                If (ColItemExist) Then
                    col.Items.Remove(resManager.GetString("RightMDTools"))
                End If
            Else
                If RightVChkList.Items.Count = 0 Then
                    Dim index As Integer
                    Dim tempString As String
                    For index = 0 To hydSysComp.Count - 1
                        If hydSysComp(index).InternalProperties.Item("IsFootPrint").Value.ToUpper = "FALSE" Then
                            tempString = hydSysComp(index).InternalProperties.Item("FaceConstraints").Value
                            Dim Constraint As Integer = CInt(tempString)
                            RightVChkList.Items.Add(hydSysComp(index).Symbol.ItemID.Value, IsPreferedFace(Constraint, resManager.GetString("RightMDTools").ToUpper))
                        End If
                    Next index
                    RightVChkList.BackColor = System.Drawing.Color.FromName("Window")
                End If
                Dim IsColItem As Boolean
                IsColItem = False
                Dim itm As Integer
                For itm = 0 To col.Items.Count - 1
                    If col.Items(itm) = resManager.GetString("RightMDTools") Then
                        IsColItem = True
                    End If
                Next
                If (Not IsColItem) Then
                    col.Items.Add(resManager.GetString("RightMDTools"))
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Writes one face's choices back into the FaceConstraints masks of non-footprint valves by
    ''' adding or subtracting the value in the checkbox Tag. The face is identified by the checkbox
    ''' Text, which IsPreferedFace compares with the localized names. A face marked free clears its
    ''' bit on every valve; otherwise each list item's check state sets or clears the bit for its
    ''' valve.
    ''' </summary>
    Private Sub UpdateValvesFaceConstraints(ByVal chkbox As CheckBox, ByVal chkListBx As CheckedListBox)
        Dim FacePref As Integer
        FacePref = chkbox.Tag
        Dim FaceName As String
        FaceName = chkbox.Text
        Dim valveIndex As Integer
        valveIndex = 0
        'Updating Originals
        If chkbox.Checked = True Then
            Dim index As Integer
            For index = 0 To hydSysComp.Count - 1
                If hydSysComp(index).InternalProperties.Item("IsFootPrint").Value.ToUpper = "FALSE" Then
                    Dim tmpFPIndex As Integer = CInt(hydSysComp(index).InternalProperties.Item("FaceConstraints").Value)
                    If IsPreferedFace(tmpFPIndex, FaceName) Then
                        ' Subtracting only when the face is set keeps the mask consistent. With a
                        ' Tag of 8 for Left, 13 becomes 5, while a valve already at 5 is left
                        ' alone.
                        hydSysComp(index).InternalProperties.Item("FaceConstraints").Value = tmpFPIndex - FacePref
                    End If
                End If
            Next index
        Else
            Dim index As Integer
            For index = 0 To hydSysComp.Count - 1

                If hydSysComp(index).InternalProperties.Item("IsFootPrint").Value.ToUpper = "FALSE" Then

                    Dim tmpIn As String
                    tmpIn = hydSysComp(index).InternalProperties.Item("FaceConstraints").Value
                    Dim tmpFPIndex As Integer = CInt(tmpIn)
                    ' valveIndex counts only non-footprint valves, matching the order in which
                    ' PopulateValvesFace and the handlers add list items, so the list must hold
                    ' one item per such valve.
                    If chkListBx.GetItemChecked(valveIndex) Then
                        If IsPreferedFace(tmpFPIndex, FaceName) = False Then
                            ' Adding only when the face is not already set avoids counting the bit
                            ' twice. With a Tag of 16 for Right, a checked item on mask 5 makes it
                            ' 21, and a valve already at 21 is unchanged.
                            hydSysComp(index).InternalProperties.Item("FaceConstraints").Value = tmpFPIndex + FacePref
                        End If
                    Else
                        If IsPreferedFace(tmpFPIndex, FaceName) Then
                            ' An unchecked item clears the bit: with a Tag of 16, mask 21 becomes
                            ' 5.
                            hydSysComp(index).InternalProperties.Item("FaceConstraints").Value = tmpFPIndex - FacePref
                        End If
                    End If
                    valveIndex = valveIndex + 1
                End If
            Next index
        End If

    End Sub
    ''' <summary>
    ''' Footprint-valve counterpart: when the face is marked free, it removes the face's Tag value
    ''' from each footprint valve whose FaceConstraints mask has that face. An unchecked face leaves
    ''' footprint valves unchanged.
    ''' </summary>
    Private Sub UpdatePatternValvesFaceConstraints(ByVal chkbox As CheckBox)
        Dim FacePref As Integer
        FacePref = chkbox.Tag
        Dim FaceName As String
        FaceName = chkbox.Text
        'Updating Originals
        If chkbox.Checked = True Then
            Dim index As Integer
            For index = 0 To hydSysComp.Count - 1
                ' Matching the upper-cased flag against TRUE selects footprint valves, while the
                ' list method takes FALSE, so a value that is neither is skipped by both.
                If hydSysComp(index).InternalProperties.Item("IsFootPrint").Value.ToUpper = "TRUE" Then 'Only For FootPrint Valves
                    Dim tmpFPIndex As Integer = CInt(hydSysComp(index).InternalProperties.Item("FaceConstraints").Value)
                    If IsPreferedFace(tmpFPIndex, FaceName) Then
                        ' With a Tag equal to the face's bit, for example 1 for Top, a mask of 3
                        ' becomes 2.
                        hydSysComp(index).InternalProperties.Item("FaceConstraints").Value = tmpFPIndex - FacePref
                    End If
                End If
            Next index
        End If

    End Sub
#End Region
End Class

Imports HyDrawSystem
Imports VestLocalization
Imports VelviNex


Partial Public Class ExportToMDTools
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Writes a single face to each footprint component from column 1 of DataGridPattern. rowIndex
    ''' advances only on footprints, so pattern row n belongs to the n-th footprint in hydSysComp,
    ''' and the grid needs at least that many rows. The face bits are Top 1, Front 2, Bottom 4, Left
    ''' 8, Right 16 and Back 32. For example, a row reading the localized Left name sets
    ''' FaceConstraints to 8, replacing any earlier multi-face mask.
    ''' </summary>
    Private Sub UpdatePatternValvesFaceConstraints()
        Dim i As Integer, faceConstr As Integer

        Dim rowIndex As Integer = 0
        For i = 0 To hydSysComp.Count - 1
            If hydSysComp(i).InternalProperties.Item("IsFootPrint").Value.ToUpper = "TRUE" Then
                Dim strFaceConstr As String = hydSysComp(i).InternalProperties.Item("FaceConstraints").Value
                Dim ushortFaceConst As Integer = CType(strFaceConstr, Integer)
                Dim dgVal As String = ""
                ' Both the cell text and every Case value are uppercased, so the match ignores
                ' letter case in the grid.
                dgVal = DataGridPattern.Rows(rowIndex).Cells(1).Value.ToString.ToUpper
                rowIndex += 1
                Select Case dgVal
                    Case resManager.GetString("Top").ToUpper
                        faceConstr = 1

                    Case resManager.GetString("Front").ToUpper
                        faceConstr = 2
                    Case resManager.GetString("Bottom").ToUpper
                        faceConstr = 4
                    Case resManager.GetString("LeftMDTools").ToUpper
                        faceConstr = 8

                    Case resManager.GetString("RightMDTools").ToUpper
                        faceConstr = 16
                    Case resManager.GetString("BackMDTools").ToUpper
                        faceConstr = 32

                End Select
                hydSysComp(i).InternalProperties.Item("FaceConstraints").Value = faceConstr
            End If
        Next
    End Sub
    ''' <summary>
    ''' Returns False and writes nothing when any valve or port lacks a face, because both checks
    ''' run before the first update. Otherwise it stores the orifice, valve, footprint,
    ''' envelope-angle and port constraints on the design objects and returns True.
    ''' </summary>
    Private Function SubmitDesignSaveFaceConst() As Boolean


        If IsAllCompNotInAllFaces() = False Then Return False
        If IsAllPortsNotInAllFaces() = False Then Return False

        ' Orifices get the complement of the ticked free-valve faces, computed from the checkbox
        ' states.
        UpdateFaceConstraintOfOrifice()
        UpdateValvesFaceConstraints(TopVChk, TopVChkList)
        UpdateValvesFaceConstraints(FrontVChk, FrontVChkList)
        UpdateValvesFaceConstraints(BtmVchk, BtmVChkList)
        UpdateValvesFaceConstraints(BckVChk, BackVChkList)
        UpdateValvesFaceConstraints(LftVChk, LftVChkList)
        UpdateValvesFaceConstraints(RightChk, RightVChkList)

        UpdatePatternValvesFaceConstraints(TopVChk)
        UpdatePatternValvesFaceConstraints(FrontVChk)
        UpdatePatternValvesFaceConstraints(BtmVchk)
        UpdatePatternValvesFaceConstraints(BckVChk)
        UpdatePatternValvesFaceConstraints(LftVChk)
        UpdatePatternValvesFaceConstraints(RightChk)
        ' Runs after the per-checkbox valve updates above. For every footprint component, the
        ' single face chosen in the pattern grid therefore overwrites whatever FaceConstraints
        ' those calls left.
        UpdatePatternValvesFaceConstraints()
        SaveEnvelopeAngle()
        ' Each call pairs one face's checkbox with the list for that same face. Pairing a checkbox
        ' with another face's list would apply one face's bit using another face's choices.
        UpdatePortsFaceConstraints(TopPChk, TopPChkList)
        UpdatePortsFaceConstraints(FrntPChk, FrntPChkList)
        UpdatePortsFaceConstraints(BtmPChk, BtmPChkList)
        UpdatePortsFaceConstraints(BckPChk, BckPChkList)
        UpdatePortsFaceConstraints(LftPChk, LftpChkList)
        UpdatePortsFaceConstraints(RghtPChk, RghtPChkList)
        Return True

    End Function

    ''' <summary>
    ''' Copies column 2 of DataGridPattern into FPEnvelopeAngle of each footprint component, stored
    ''' with no conversion. It uses the same footprint-order row mapping as
    ''' UpdatePatternValvesFaceConstraints.
    ''' </summary>
    Private Sub SaveEnvelopeAngle()
        Dim index As Integer = 0
        For i As Integer = 0 To hydSysComp.Count - 1
            If hydSysComp(i).InternalProperties.Item("IsFootPrint").Value.ToUpper = "TRUE" Then
                hydSysComp(i).InternalProperties.Item("FPEnvelopeAngle").Value = DataGridPattern.Rows(index).Cells(2).Value
                index += 1
            End If
        Next
    End Sub
    ''' <summary>
    ''' Returns True when every non-pattern valve is checked in at least one face list. row is the
    ''' number of valves in those lists: component grid rows minus pattern rows. For example, 7
    ''' components with 2 patterns gives 5 slots in count. If all six lists are empty (Validate
    ''' reaches 6), it passes at once. If some list has items but no list has a check, it fails.
    ''' Otherwise it fails when any slot is still 0.
    ''' </summary>
    Private Function IsAllCompNotInAllFaces() As Boolean
        Dim Validate As Integer = 0
        Dim flag As Boolean = False
        Dim row As Integer = DataGridComponents.Rows.Count

        row = row - DataGridPattern.RowCount

        Dim count(row - 1) As Integer

        ' Each call adds one to count(i) for every valve i checked in that face's list. The order
        ' of the six calls does not change the totals.
        validateValvesFaces(Validate, flag, TopVChkList, count, row)
        validateValvesFaces(Validate, flag, FrontVChkList, count, row)
        validateValvesFaces(Validate, flag, BtmVChkList, count, row)
        validateValvesFaces(Validate, flag, LftVChkList, count, row)
        validateValvesFaces(Validate, flag, BackVChkList, count, row)
        validateValvesFaces(Validate, flag, RightVChkList, count, row)

        ' Example: with 3 valves, the Top list checks valves 0 and 1 and the Front list checks
        ' valve 2. count becomes {1, 1, 1} and flag is True, and the loop below finds no zero, so
        ' the check passes.
        If Not Validate >= 6 Then
            If Not flag Then
                MsgBox(resManager.GetString("FaceNotAssignedForOneOrMoreValves"), MsgBoxStyle.OkOnly, msgboxCaption)
                Return False
            Else
                For j As Integer = 0 To row - 1
                    If (count(j) = 0) Then
                        MsgBox(resManager.GetString("FaceNotAssignedForOneOrMoreValves"), MsgBoxStyle.OkOnly, msgboxCaption)
                        Return False
                    End If
                Next
                Return True
            End If
        Else
            Return True
        End If
    End Function
    ''' <summary>
    ''' Results come back only through the ByRef arguments. An empty list adds one to Validate, and
    ''' a list with items but no checks changes nothing. A list with checks bumps arr(i) for each
    ''' checked index below count and sets flag. The list must hold at least count items, since
    ''' GetItemChecked is called for indexes 0 to count - 1.
    ''' </summary>
    Private Function validateValvesFaces(ByRef Validate As Integer, ByRef flag As Boolean, ByVal chkLstBox As System.Windows.Forms.CheckedListBox, ByRef arr() As Integer, ByRef count As Integer) As Boolean
        If chkLstBox.Items.Count = 0 Then
            Validate += 1
        Else
            If chkLstBox.CheckedItems.Count = 0 Then
            Else
                For i As Integer = 0 To count - 1
                    If (chkLstBox.GetItemChecked(i)) Then
                        arr(i) += 1
                    End If
                Next
                flag = True
            End If


        End If
    End Function
    ''' <summary>
    ''' Uses the same per-item tally as the valve check, done inline over the DataGridPorts rows.
    ''' Here any list with no checks adds to Validate, whether it was cleared because its face is
    ''' free or simply left unchecked. It fails when all six lists have no checks, or when any port
    ''' tallies zero. For example, with 2 ports, Top checking port 0 only and the rest unchecked
    ''' gives {1, 0} and fails.
    ''' </summary>
    Private Function IsAllPortsNotInAllFaces() As Boolean
        Dim Validate As Integer = 0
        Dim Count As Integer = DataGridPorts.Rows.Count
        ' One tally slot per port row. Every list that has checks is read at these same positions,
        ' so it must hold at least as many items as the grid has rows.
        Dim arr(Count - 1) As Integer
        Dim flag As Boolean = False
        'Check for Only Top Ports
        If TopPChkList.CheckedItems.Count = 0 Then
            Validate += 1
        Else
            For i As Integer = 0 To Count - 1
                If TopPChkList.GetItemChecked(i) Then
                    arr(i) += 1
                End If
            Next
        End If
        'Check for Only Front Ports
        If FrntPChkList.CheckedItems.Count = 0 Then
            Validate += 1

        Else
            For i As Integer = 0 To Count - 1
                If FrntPChkList.GetItemChecked(i) Then
                    arr(i) += 1
                End If
            Next
        End If

        'Check for Only Bottom Ports
        If BtmPChkList.CheckedItems.Count = 0 Then
            Validate += 1
        Else
            For i As Integer = 0 To Count - 1
                If BtmPChkList.GetItemChecked(i) Then
                    arr(i) += 1
                End If
            Next
        End If

        'Check for Only Back Ports
        If BckPChkList.CheckedItems.Count = 0 Then
            Validate += 1
        Else
            For i As Integer = 0 To Count - 1
                If BckPChkList.GetItemChecked(i) Then
                    arr(i) += 1
                End If
            Next
        End If
        'Check for Only LeftPorts
        If LftpChkList.CheckedItems.Count = 0 Then
            Validate += 1
        Else
            For i As Integer = 0 To Count - 1
                If LftpChkList.GetItemChecked(i) Then
                    arr(i) += 1
                End If
            Next
        End If

        'Check for Only Right Ports
        If RghtPChkList.CheckedItems.Count = 0 Then
            Validate += 1
        Else
            For i As Integer = 0 To Count - 1
                If RghtPChkList.GetItemChecked(i) Then
                    arr(i) += 1
                End If
            Next

        End If
        ' Validate reaches 6 only when no port list has a single check, which also covers the case
        ' of every face set free.
        If Validate >= 6 Then
            MsgBox(resManager.GetString("FaceNotAssignedForOneOrMorePorts"), MsgBoxStyle.OkOnly, msgboxCaption)
            Return False
        Else
            For j As Integer = 0 To Count - 1
                If (arr(j) = 0) Then
                    MsgBox(resManager.GetString("FaceNotAssignedForOneOrMorePorts"), MsgBoxStyle.OkOnly, msgboxCaption)
                    Return False
                End If
            Next
            Return True
        End If

    End Function
    ''' <summary>
    ''' Sums the bits of the ticked free-valve faces, then stores 63 minus that sum on every
    ''' orifice. 63 is all six bits, so the result is the mask of the remaining faces. For example,
    ''' Top and Bottom ticked gives 1 + 4 = 5, so each orifice gets 58: Front 2 + Left 8 + Right 16
    ''' + Back 32.
    ''' </summary>
    Private Sub UpdateFaceConstraintOfOrifice()

        Dim FC As Integer = 0
        If TopVChk.Checked = True Then FC = FC + 1
        If FrontVChk.Checked = True Then FC = FC + 2
        If BtmVchk.Checked = True Then FC = FC + 4
        If LftVChk.Checked = True Then FC = FC + 8
        If RightChk.Checked = True Then FC = FC + 16
        If BckVChk.Checked = True Then FC = FC + 32

        For ii As Integer = 0 To hydSysOrifice.Count - 1
            hydSysOrifice(ii).InternalProperties.Item("FaceConstraints").Value = 63 - FC
        Next

    End Sub
    ''' <summary>
    ''' The steps after the first line run only when every valve and port has a face and all
    ''' constraints have been written. A failed check has already shown its message.
    ''' </summary>
    Private Sub SaveConstrBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SaveConstrBtn.Click
        If Not SubmitDesignSaveFaceConst() Then Exit Sub

        PopulatePageSheet()
        PopulateManifoldProperties()


        SaveQMDataToComponentPortAndOrificesymbol()

    End Sub

    ''' <summary>
    ''' True only for the six one-bit values, that is, a mask naming exactly one face. For example,
    ''' 8 gives True, while 9 (Top plus Left), 0 and 63 give False.
    ''' </summary>
    Private Function IsConstrainedToSingleFace(ByVal FPIndex As Integer) As Boolean
        Select Case FPIndex
            Case 1
                Return True
            Case 2
                Return True
            Case 4
                Return True
            Case 8
                Return True
            Case 16
                Return True
            Case 32
                Return True
            Case Else
                Return False

        End Select

    End Function

    ''' <summary>
    ''' Rebuilds all six port lists. Item i of each list is port i's ItemID, checked when
    ''' IsPreferedFace reports that face for the port's FaceConstraints. Then every face the
    ''' manifold marks free of ports, or that matches the mounting face in MountFaceComb, has its
    ''' list emptied and grayed and its checkbox ticked.
    ''' </summary>
    Private Sub PopulatePortsFace()
        TopPChkList.Items.Clear()
        FrntPChkList.Items.Clear()
        BckPChkList.Items.Clear()
        LftpChkList.Items.Clear()
        RghtPChkList.Items.Clear()
        BtmPChkList.Items.Clear()

        Dim Index As Integer
        For Index = 0 To hydSysPort.Count - 1
            Dim strFaceConstr As String = hydSysPort(Index).InternalProperties.Item("FaceConstraints").Value
            ' FaceConstraints is stored as a string. CType throws here if it does not hold a
            ' number.
            Dim ushortFaceConst As Integer = CType(strFaceConstr, Integer)

            TopPChkList.Items.Add(hydSysPort(Index).Symbol.ItemID.Value, IsPreferedFace(ushortFaceConst, resManager.GetString("Top").ToUpper()))
            FrntPChkList.Items.Add(hydSysPort(Index).Symbol.ItemID.Value, IsPreferedFace(ushortFaceConst, resManager.GetString("Front").ToUpper()))
            BckPChkList.Items.Add(hydSysPort(Index).Symbol.ItemID.Value, IsPreferedFace(ushortFaceConst, resManager.GetString("BackMDTools").ToUpper()))
            LftpChkList.Items.Add(hydSysPort(Index).Symbol.ItemID.Value, IsPreferedFace(ushortFaceConst, resManager.GetString("LeftMDTools").ToUpper()))
            RghtPChkList.Items.Add(hydSysPort(Index).Symbol.ItemID.Value, IsPreferedFace(ushortFaceConst, resManager.GetString("RightMDTools").ToUpper()))
            BtmPChkList.Items.Add(hydSysPort(Index).Symbol.ItemID.Value, IsPreferedFace(ushortFaceConst, resManager.GetString("Bottom").ToUpper()))
        Next
        ' Uppercased so it compares with the uppercased localized face names below.
        Dim tmntType As String = MountFaceComb.Text.ToUpper
        ' Setting Checked raises the checkbox's CheckedChanged handler whenever the value changes,
        ' so that handler also runs for each face forced free here.
        If Manifold.IsBackFreeOfPorts Or tmntType = resManager.GetString("BackMDTools").ToUpper() Then
            BckPChkList.Items.Clear()
            BckPChkList.BackColor = Color.FromName("InactiveBorder")
            BckPChk.Checked = True
        End If
        If Manifold.IsBottomFreeOfPorts Or tmntType = resManager.GetString("Bottom").ToUpper() Then
            BtmPChkList.Items.Clear()
            BtmPChkList.BackColor = Color.FromName("InactiveBorder")
            BtmPChk.Checked = True
        End If
        If Manifold.IsFrontFreeOfPorts Or tmntType = resManager.GetString("Front").ToUpper Then
            FrntPChkList.Items.Clear()
            FrntPChkList.BackColor = Color.FromName("InactiveBorder")
            FrntPChk.Checked = True
        End If
        If Manifold.IsLeftFreeOfPorts Or tmntType = resManager.GetString("LeftMDTools").ToUpper Then
            LftpChkList.Items.Clear()
            LftpChkList.BackColor = Color.FromName("InactiveBorder")
            LftPChk.Checked = True
        End If

        If Manifold.IsRightFreeOfPorts Or tmntType = resManager.GetString("RightMDTools").ToUpper Then
            RghtPChkList.Items.Clear()
            RghtPChkList.BackColor = Color.FromName("InactiveBorder")
            RghtPChk.Checked = True
        End If
        If Manifold.IsTopFreeOfPorts Or tmntType = resManager.GetString("Top").ToUpper Then
            TopPChkList.Items.Clear()
            TopPChkList.BackColor = Color.FromName("InactiveBorder")
            TopPChk.Checked = True
        End If
    End Sub

    ''' <summary>
    ''' Returns True, with a message, only when all six free-of-ports boxes are ticked. The first
    ''' unticked box returns False with no message. The handlers use it to refuse a change that
    ''' would leave no face for ports.
    ''' </summary>
    Private Function IsAllFacesFreeOfPorts() As Boolean
        If TopPChk.Checked = False Then Return False
        If FrntPChk.Checked = False Then Return False
        If LftPChk.Checked = False Then Return False
        If BtmPChk.Checked = False Then Return False
        If BckPChk.Checked = False Then Return False
        If RghtPChk.Checked = False Then Return False
        MsgBox(resManager.GetString("AllFacesCannotBeSetFreeOfPorts"), MsgBoxStyle.OkOnly, msgboxCaption)
        Return True
    End Function

    ''' <summary>
    ''' Shared pattern of the six port checkbox handlers. If the mounting-face check refuses the
    ''' change, the box is put back to ticked. Ticking a face clears and grays its list, unless that
    ''' would free all six faces, in which case the box is unticked again. Unticking refills an
    ''' empty list from each port's stored FaceConstraints and restores the normal background.
    ''' </summary>
    Private Sub TopPChk_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TopPChk.CheckedChanged
        If Not CheckAndConfirmaForPortsOnMountingFace(TopPChk) Then
            TopPChk.Checked = True
            Exit Sub
        End If
        If TopPChk.Checked Then
            If IsAllFacesFreeOfPorts() Then
                ' Exits before the list is cleared. Unticking raises this handler again, which
                ' takes the Else branch, and that branch rebuilds the list only if it is empty.
                TopPChk.Checked = False
                Exit Sub
            Else
                TopPChkList.Items.Clear()
                TopPChkList.BackColor = Color.FromName("InactiveBorder")
            End If
        Else
            ' Only an empty list is rebuilt, so checks made while the face was unticked are kept.
            ' Rebuilt items take their checked state from the saved FaceConstraints, not from
            ' earlier unsaved checks.
            If TopPChkList.Items.Count = 0 Then
                Dim Index As Integer
                For Index = 0 To hydSysPort.Count - 1
                    Dim strFaceConstr As String = hydSysPort(Index).InternalProperties.Item("FaceConstraints").Value
                    Dim ushortFaceConst As Integer = CType(strFaceConstr, Integer)
                    TopPChkList.Items.Add(hydSysPort(Index).Symbol.ItemID.Value, IsPreferedFace(ushortFaceConst, resManager.GetString("Top").ToUpper()))
                Next
                TopPChkList.BackColor = Color.FromName("Window")
            End If
        End If

    End Sub

    ''' <summary>
    ''' Same flow as the Top handler, using the Front face name and FrntPChkList.
    ''' </summary>
    Private Sub FrntPChk_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FrntPChk.CheckedChanged

        If Not CheckAndConfirmaForPortsOnMountingFace(FrntPChk) Then
            FrntPChk.Checked = True
            Exit Sub
        End If

        If FrntPChk.Checked Then
            If IsAllFacesFreeOfPorts() Then
                FrntPChk.Checked = False
                Exit Sub
            Else
                FrntPChkList.Items.Clear()
                FrntPChkList.BackColor = Color.FromName("InactiveBorder")
            End If
        Else
            If FrntPChkList.Items.Count = 0 Then
                Dim Index As Integer
                For Index = 0 To hydSysPort.Count - 1
                    Dim strFaceConstr As String = hydSysPort(Index).InternalProperties.Item("FaceConstraints").Value
                    Dim ushortFaceConst As Integer = CType(strFaceConstr, Integer)
                    FrntPChkList.Items.Add(hydSysPort(Index).Symbol.ItemID.Value, IsPreferedFace(ushortFaceConst, resManager.GetString("Front").ToUpper()))
                Next
                FrntPChkList.BackColor = Color.FromName("Window")
            End If
        End If

    End Sub

    ''' <summary>
    ''' Same flow, for the left face. Its localized name comes from the "LeftMDTools" key.
    ''' </summary>
    Private Sub LftPChk_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LftPChk.CheckedChanged
        If Not CheckAndConfirmaForPortsOnMountingFace(LftPChk) Then
            LftPChk.Checked = True
            Exit Sub
        End If
        If LftPChk.Checked Then
            If IsAllFacesFreeOfPorts() Then
                LftPChk.Checked = False
                Exit Sub
            Else
                LftpChkList.Items.Clear()
                LftpChkList.BackColor = Color.FromName("InactiveBorder")
            End If
        Else
            If LftpChkList.Items.Count = 0 Then
                Dim Index As Integer
                For Index = 0 To hydSysPort.Count - 1
                    Dim strFaceConstr As String = hydSysPort(Index).InternalProperties.Item("FaceConstraints").Value
                    Dim ushortFaceConst As Integer = CType(strFaceConstr, Integer)
                    LftpChkList.Items.Add(hydSysPort(Index).Symbol.ItemID.Value, IsPreferedFace(ushortFaceConst, resManager.GetString("LeftMDTools").ToUpper()))
                Next
                LftpChkList.BackColor = Color.FromName("Window")
            End If
        End If

    End Sub

    ''' <summary>
    ''' Same flow, using the Bottom face name and BtmPChkList.
    ''' </summary>
    Private Sub BtmPChk_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtmPChk.CheckedChanged
        If Not CheckAndConfirmaForPortsOnMountingFace(BtmPChk) Then
            BtmPChk.Checked = True
            Exit Sub
        End If
        If BtmPChk.Checked Then
            If IsAllFacesFreeOfPorts() Then
                BtmPChk.Checked = False
                Exit Sub
            Else
                BtmPChkList.Items.Clear()
                BtmPChkList.BackColor = Color.FromName("InactiveBorder")
            End If
        Else
            If BtmPChkList.Items.Count = 0 Then
                Dim Index As Integer
                For Index = 0 To hydSysPort.Count - 1
                    Dim strFaceConstr As String = hydSysPort(Index).InternalProperties.Item("FaceConstraints").Value
                    Dim ushortFaceConst As Integer = CType(strFaceConstr, Integer)
                    BtmPChkList.Items.Add(hydSysPort(Index).Symbol.ItemID.Value, IsPreferedFace(ushortFaceConst, resManager.GetString("Bottom").ToUpper()))
                Next
                BtmPChkList.BackColor = Color.FromName("Window")
            End If
        End If

    End Sub

    ''' <summary>
    ''' Same flow, for the back face. Its localized name comes from the "BackMDTools" key.
    ''' </summary>
    Private Sub BckPChk_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BckPChk.CheckedChanged
        If Not CheckAndConfirmaForPortsOnMountingFace(BckPChk) Then
            BckPChk.Checked = True
            Exit Sub
        End If
        If BckPChk.Checked Then
            If IsAllFacesFreeOfPorts() Then
                BckPChk.Checked = False
                Exit Sub
            Else
                BckPChkList.Items.Clear()
                BckPChkList.BackColor = Color.FromName("InactiveBorder")
            End If
        Else
            If BckPChkList.Items.Count = 0 Then
                Dim Index As Integer
                For Index = 0 To hydSysPort.Count - 1
                    Dim strFaceConstr As String = hydSysPort(Index).InternalProperties.Item("FaceConstraints").Value
                    Dim ushortFaceConst As Integer = CType(strFaceConstr, Integer)
                    BckPChkList.Items.Add(hydSysPort(Index).Symbol.ItemID.Value, IsPreferedFace(ushortFaceConst, resManager.GetString("BackMDTools").ToUpper()))
                Next
                BckPChkList.BackColor = Color.FromName("Window")
            End If
        End If

    End Sub

    ''' <summary>
    ''' Same flow, for the right face. Its localized name comes from the "RightMDTools" key.
    ''' </summary>
    Private Sub RghtPChk_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RghtPChk.CheckedChanged

        If Not CheckAndConfirmaForPortsOnMountingFace(RghtPChk) Then
            RghtPChk.Checked = True
            Exit Sub
        End If
        If RghtPChk.Checked Then
            If IsAllFacesFreeOfPorts() Then
                RghtPChk.Checked = False
                Exit Sub
            Else
                RghtPChkList.Items.Clear()
                RghtPChkList.BackColor = Color.FromName("InactiveBorder")
            End If
        Else


            If RghtPChkList.Items.Count = 0 Then
                Dim Index As Integer
                For Index = 0 To hydSysPort.Count - 1
                    Dim strFaceConstr As String = hydSysPort(Index).InternalProperties.Item("FaceConstraints").Value
                    Dim ushortFaceConst As Integer = CType(strFaceConstr, Integer)
                    RghtPChkList.Items.Add(hydSysPort(Index).Symbol.ItemID.Value, IsPreferedFace(ushortFaceConst, resManager.GetString("RightMDTools").ToUpper()))
                Next
                RghtPChkList.BackColor = Color.FromName("Window")
            End If
        End If

    End Sub


    ''' <summary>
    ''' Applies one face's choice to every port by adding or removing that face's bit. The bit is
    ''' the value in the checkbox's Tag, and the checkbox's Text is the face name passed to
    ''' IsPreferedFace. Ticked (face free of ports): the bit is removed from every port reporting
    ''' that face. Unticked: list item i decides for port i, adding the bit when checked and absent,
    ''' and removing it when unchecked and present. Example: Top bit 1 on a port mask of 5 with the
    ''' Top item unchecked gives 4.
    ''' </summary>
    Private Sub UpdatePortsFaceConstraints(ByVal chkbox As CheckBox, ByVal chkListBx As CheckedListBox)
        Dim faceVal As Integer = chkbox.Tag
        Dim faceString As String = chkbox.Text
        If chkbox.Checked Then
            For index As Integer = 0 To hydSysPort.Count - 1
                Dim orgFaceConstraints As Integer = CInt(hydSysPort(index).InternalProperties.Item("FaceConstraints").Value)
                ' The subtraction is guarded by IsPreferedFace, so it runs only for ports that
                ' report this face.
                If IsPreferedFace(orgFaceConstraints, faceString) Then
                    hydSysPort(index).InternalProperties.Item("FaceConstraints").Value = orgFaceConstraints - faceVal
                End If
            Next
        Else
            For index As Integer = 0 To hydSysPort.Count - 1
                Dim strFaceConstr As String = hydSysPort(index).InternalProperties.Item("FaceConstraints").Value
                Dim ushortFaceConst As Integer = CInt(strFaceConstr)
                ' Relies on the list holding one item per port in hydSysPort order. The handlers
                ' rebuild an empty list when its face is unticked, which keeps that true.
                If chkListBx.GetItemChecked(index) Then
                    If Not IsPreferedFace(ushortFaceConst, faceString) Then
                        hydSysPort(index).InternalProperties.Item("FaceConstraints").Value = ushortFaceConst + faceVal
                    End If
                Else
                    If IsPreferedFace(ushortFaceConst, faceString) Then
                        hydSysPort(index).InternalProperties.Item("FaceConstraints").Value = ushortFaceConst - faceVal
                    End If
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' Selecting is raised before the tab changes, so SelectedIndex is still the tab being left.
    ''' Leaving tab 1 shows the free-valves group, and leaving tab 0 shows the free-ports group.
    ''' </summary>
    Private Sub TabControl1_Selecting(sender As Object, e As TabControlCancelEventArgs) Handles TabControl1.Selecting
        If TabControl1.SelectedIndex = 1 Then
            FreePortGrp.Visible = False
            FreValvesGrp.Visible = True
        ElseIf TabControl1.SelectedIndex = 0 Then
            FreValvesGrp.Visible = False
            FreePortGrp.Visible = True
        End If
    End Sub

End Class

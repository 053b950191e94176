Imports HyDrawCAD2024_Utility

Public Class ConnectionDocCtl1
    ''' <summary>
    ''' The checkbox handlers write their states into this instance, while LoadConnectionDocData
    ''' reads its values from oConfig.
    ''' </summary>
    Dim outil As HyDrawCAD2024_Utility.Settings = New HyDrawCAD2024_Utility.Settings
    ''' <summary>
    ''' Set this before calling LoadConnectionDocData or SetDistanceBetweenLines, because it decides
    ''' whether the inch or millimetre sizes and the matching spinner range are used.
    ''' </summary>
    Public IsImperial As Boolean
#Region "Use grid square and Use circuit type"
    ''' <summary>
    ''' Loading sets Checked, and that raises this handler only when the value actually changes, so
    ''' outil follows loaded values that differ from the control's current state.
    ''' </summary>
    Private Sub chkCircuitType_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkCircuitType.CheckedChanged
        If chkCircuitType.Checked = True Then
            outil.CircuitType = True
        Else
            outil.CircuitType = False
        End If
    End Sub

    Private Sub chkGridSquare_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkGridSquare.CheckedChanged
        If chkGridSquare.Checked = True Then
            outil.GridSquare = True
        Else
            outil.GridSquare = False
        End If
    End Sub
#End Region
#Region "Auto Insert Jumping Reference"
    Private Sub chkAutoInsert_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkAutoInsert.CheckedChanged
        If chkAutoInsert.Checked = True Then
            outil.AutoInsert = True
        Else
            outil.AutoInsert = False
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Both jumper previews sit at the same location, so the two images swap in place. The size box
    ''' is locked while no jumper is drawn.
    ''' </summary>
    Private Sub ChkNoJumper_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChkNoJumper.CheckedChanged
        If ChkNoJumper.Checked = True Then
            TxtJumperSize.Enabled = False
            ImageLjump.Visible = False
            ImageNjump.Visible = True
        Else
            TxtJumperSize.Enabled = True
            ImageLjump.Visible = True
            ImageNjump.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' The blank test runs before IsNumeric, so CDbl is reached only for numeric text. For example,
    ''' "0" or "-1" passes the first two tests but fails the greater-than-zero test. Focus() pulls
    ''' the user back to the box after the message.
    ''' </summary>
    Private Sub TxtJumperSize_Validated(sender As Object, e As EventArgs) Handles TxtJumperSize.Validated
        If (String.IsNullOrEmpty(Trim(TxtJumperSize.Text))) Then
            MsgBox(resManager.GetString("JumperSizeCannotBeBlank"), MsgBoxStyle.OkOnly, msgCaption)
            TxtJumperSize.Focus()
        ElseIf Not IsNumeric(TxtJumperSize.Text) Then
            MsgBox(resManager.GetString("JumperSizeShouldBeNumericValue"), MsgBoxStyle.OkOnly, msgCaption)
            TxtJumperSize.Focus()
        ElseIf Not CDbl(TxtJumperSize.Text) > 0 Then
            MsgBox(resManager.GetString("JumperSizeShouldBeGreaterThanZero"), MsgBoxStyle.OkOnly, msgCaption)
            TxtJumperSize.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Applies the same three checks, in the same order, as the jumper size box.
    ''' </summary>
    Private Sub TxtDotSize_Validated(sender As Object, e As EventArgs) Handles TxtDotSize.Validated
        If (String.IsNullOrEmpty(Trim(TxtDotSize.Text))) Then
            MsgBox(resManager.GetString("DotSizeCannotBeBlank"), MsgBoxStyle.OkOnly, msgCaption)
            TxtDotSize.Focus()
        ElseIf Not IsNumeric(TxtDotSize.Text) Then
            MsgBox(resManager.GetString("DotSizeShouldBeNumericValue"), MsgBoxStyle.OkOnly, msgCaption)
            TxtDotSize.Focus()
        ElseIf Not CDbl(TxtDotSize.Text) > 0 Then
            MsgBox(resManager.GetString("DotSizeShouldBeGreaterThanZero"), MsgBoxStyle.OkOnly, msgCaption)
            TxtDotSize.Focus()
        End If
    End Sub
    ''' <summary>
    ''' Maximum and Minimum are set before Value, because NumericUpDown rejects a Value outside its
    ''' current range. For example, a metric value of 16 set while the maximum is still 10 would
    ''' throw. Imperial uses 0.1–1 inch in steps of 0.0787. Metric uses 4–24 mm in steps of 2.
    ''' </summary>
    Public Sub SetDistanceBetweenLines()
        If IsImperial Then
            TxtJumperSize.Text = oConfig.JumperRadiusIN
            TxtDotSize.Text = oConfig.ConnectorSizeIN
            Distancebwlines.Maximum = 1
            Distancebwlines.Minimum = 0.1
            Distancebwlines.Value = oConfig.DistanceBwLinesIN
            Distancebwlines.Increment = 0.0787
            Distancebwlines.DecimalPlaces = 4
        Else
            TxtJumperSize.Text = oConfig.JumperRadiusMM
            TxtDotSize.Text = oConfig.ConnectorSizeMM
            Distancebwlines.Maximum = 24
            Distancebwlines.Minimum = 4
            Distancebwlines.Value = oConfig.DistanceBwLinesMM
            Distancebwlines.Increment = 2
            Distancebwlines.DecimalPlaces = 2
        End If
    End Sub
    ''' <summary>
    ''' Any exception ends loading at the failing line and shows its message, and the fields after it keep
    ''' their previous contents.
    ''' </summary>
    Public Sub LoadConnectionDocData()
        Try

            TxtPressureLineVelocity.Text = oConfig.PressureLineVelocity
            TxtReturnLineVelocity.Text = oConfig.ReturnLineVelocity
            lblVelocityUnit1.Text = HyDrawCAD2024_Utility.CUtility.GetVelocityUnit(oConfig.DrawingUnit)
            lblVelocityUnit2.Text = lblVelocityUnit1.Text

            chkCircuitType.Checked = oConfig.CircuitType
            chkGridSquare.Checked = oConfig.GridSquare
            chkAutoInsert.Checked = oConfig.AutoInsert
            ' The checkbox means "no jumper", so it is the inverse of JumperOnIntersection.
            If oConfig.JumperOnIntersection Then
                ChkNoJumper.Checked = False
            Else
                ChkNoJumper.Checked = True
            End If

            chkDoubleSideText.Checked = oConfig.DisplayTextBothSide
            TxtMinLength.Text = oConfig.MinConLengthDualDispText
            ' This also fills the jumper and dot size boxes in the chosen unit system.
            SetDistanceBetweenLines()
            chkDoubleSideText.Text = resManager.GetString("ShowOnBothEndsIfLength")
            GroupLine2.Caption = resManager.GetString("LineIdProperties")

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, msgCaption)
        End Try

    End Sub

    ''' <summary>
    ''' The minimum length and its unit only apply when labels appear on both ends. The designer
    ''' starts them disabled.
    ''' </summary>
    Private Sub chkDoubleSideText_CheckedChanged(sender As Object, e As EventArgs) Handles chkDoubleSideText.CheckedChanged
        If chkDoubleSideText.Checked Then
            LblMinLengthUnit.Enabled = True
            TxtMinLength.Enabled = True
        Else
            LblMinLengthUnit.Enabled = False
            TxtMinLength.Enabled = False
        End If
    End Sub
End Class

Imports Autodesk.AutoCAD.DatabaseServices
Imports HyDrawCAD.COMMONConstants
Imports HyDrawCAD.Functional.CommonFunction
Imports HyDrawCAD.ManifoldUtils

Imports VelviNex
Imports System.Math
Imports System.Windows.Forms
Partial Public Class ExportToMDTools
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Moves the mounting-face mark in three steps: uncheck the old face's box in each set, store
    ''' the new face, then check the matching box in each set. For example, going from a face
    ''' matching TopVChk's text to one matching FrontVChk's text unchecks TopVChk and TopPChk and
    ''' checks FrontVChk and FrontPChk.
    ''' </summary>
    Private Sub MountFaceComb_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Reselecting the face already stored exits at once, so the boxes are left untouched.
        If ((SelectedMountingFace = MountFaceComb.Text.ToUpper)) Then Exit Sub

        ' A Select Case runs only its first matching branch, so at most one box per set is
        ' changed, the first whose upper-cased text equals the stored face; two separate blocks
        ' are needed so both sets are updated.
        Select Case SelectedMountingFace

            Case BtmVchk.Text.ToUpper
                BtmVchk.Checked = False

            Case TopVChk.Text.ToUpper
                TopVChk.Checked = False

            Case FrontVChk.Text.ToUpper
                FrontVChk.Checked = False

            Case BckVChk.Text.ToUpper
                BckVChk.Checked = False

            Case LftVChk.Text.ToUpper
                LftVChk.Checked = False

            Case RightChk.Text.ToUpper
                RightChk.Checked = False

        End Select


        Select Case SelectedMountingFace

            Case BtmPChk.Text.ToUpper
                BtmPChk.Checked = False

            Case TopPChk.Text.ToUpper
                TopPChk.Checked = False

            Case FrntPChk.Text.ToUpper
                FrntPChk.Checked = False

            Case BckPChk.Text.ToUpper
                BckPChk.Checked = False

            Case LftPChk.Text.ToUpper
                LftPChk.Checked = False

            Case RghtPChk.Text.ToUpper
                RghtPChk.Checked = False

        End Select


        ' Stored before checking so the next change of selection knows which boxes to clear.
        SelectedMountingFace = MountFaceComb.Text.ToUpper
        Select Case SelectedMountingFace

            Case BtmVchk.Text.ToUpper
                BtmVchk.Checked = True

            Case TopVChk.Text.ToUpper
                TopVChk.Checked = True

            Case FrontVChk.Text.ToUpper
                FrontVChk.Checked = True

            Case BckVChk.Text.ToUpper
                BckVChk.Checked = True

            Case LftVChk.Text.ToUpper
                LftVChk.Checked = True

            Case RightChk.Text.ToUpper
                RightChk.Checked = True

        End Select

        Select Case SelectedMountingFace

            Case BtmPChk.Text.ToUpper
                BtmPChk.Checked = True

            Case TopPChk.Text.ToUpper
                TopPChk.Checked = True

            Case FrntPChk.Text.ToUpper
                FrntPChk.Checked = True

            Case BckPChk.Text.ToUpper
                BckPChk.Checked = True

            Case LftPChk.Text.ToUpper
                LftPChk.Checked = True

            Case RghtPChk.Text.ToUpper
                RghtPChk.Checked = True

        End Select

        'check Mounting face is None

        If (SelectedMountingFace = resManager.GetString("None")) Then
            ' Only the None face touches the radio buttons; choosing any other face leaves the
            ' current hole type as it was.
            NoneRdioBtn.Checked = True
        End If
    End Sub

    Private Sub Save_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
      Handles Save.Click
        PopulatePageSheet()
        SaveQMDataToComponentPortAndOrificesymbol()
    End Sub


    ''' <summary>
    ''' Returns one line per problem with wall thickness, component clearance, slenderness ratio and
    ''' the three standards combos, or an empty string when all pass. Each numeric box is tested in
    ''' turn for blank, then non-numeric, then out of range, so it yields at most one message.
    ''' </summary>
    Function ValidateDesignParam() As String
        Dim message As String = String.Empty
        If (WallThickTxtBox.Text.Trim() = "") Then
            ' The first check assigns the message; every later check appends with +=.
            message = resManager.GetString("WallThickness") + " " + Environment.NewLine
        Else
            If (Not IsNumeric(WallThickTxtBox.Text)) Then
                message = resManager.GetString("InvalidWallThickness") + " " + WallThickTxtBox.Text + resManager.GetString("NumericValueShouldBeEntered") + Environment.NewLine
            Else
                ' Only a unit equal to INCH, ignoring case, uses inch limits; any other unit falls
                ' to the millimetre limits.
                If (Manifold.LengthUnit.ToUpper = "INCH") Then
                    ' The trimmed text is converted to Double for the comparison, which succeeds
                    ' because IsNumeric has already accepted it. Both ends are allowed: 0.18 and
                    ' 0.25 pass, while "0.3" is above 0.25 and adds the range message.
                    If ((WallThickTxtBox.Text.Trim < 0.18) Or (WallThickTxtBox.Text.Trim > 0.25)) Then
                        message = resManager.GetString("InvalidWallThicknessValidWallThickness") + " " + CStr(0.18) + " - " + CStr(0.25) + " in." + Environment.NewLine
                    End If
                Else
                    ' Millimetre range 4.6 to 6.5 inclusive; for example "4.5" fails the lower
                    ' bound.
                    If ((WallThickTxtBox.Text.Trim < 4.6) Or (WallThickTxtBox.Text.Trim > 6.5)) Then
                        message = resManager.GetString("InvalidWallThicknessValidWallThickness") + " " + CStr(4.6) + " - " + CStr(6.5) + " mm." + Environment.NewLine
                    End If
                End If
            End If
        End If

        If (ClearanceTxtBox.Text.Trim() = "") Then
            message += resManager.GetString("ComponentClearance") + Environment.NewLine
        Else
            If (Not IsNumeric(ClearanceTxtBox.Text)) Then
                message += resManager.GetString("InvalidComponentClearance") + " " + ClearanceTxtBox.Text + resManager.GetString("NumericValueShouldBeEntered") + Environment.NewLine
            Else
                If (Manifold.LengthUnit.ToUpper = "INCH") Then
                    ' Inch clearance must lie between 0.03 and 0.125 inclusive; "0.2" adds the
                    ' range message.
                    If ((ClearanceTxtBox.Text.Trim < 0.03) Or (ClearanceTxtBox.Text.Trim > 0.125)) Then
                        message += resManager.GetString("InvalidComponentClearanceValidComponentClearance") + " " + CStr(0.03) + " - " + CStr(0.125) + " in.  " + Environment.NewLine
                    End If
                Else
                    If ((ClearanceTxtBox.Text.Trim < 0.8) Or (ClearanceTxtBox.Text.Trim > 3.2)) Then
                        message += resManager.GetString("InvalidComponentClearanceValidComponentClearance") + " " + CStr(0.8) + " - " + CStr(3.2) + " mm. " + Environment.NewLine
                    End If
                End If
            End If
        End If

        If (SlenderTxtBox.Text.Trim() = "") Then
            message += resManager.GetString("SlendernessRatio") + Environment.NewLine
        Else
            If (Not IsNumeric(SlenderTxtBox.Text)) Then
                message += resManager.GetString("InvalidSlendernessRatio") + " " + SlenderTxtBox.Text + resManager.GetString("NumericValueShouldBeEntered") + Environment.NewLine
            Else
                ' The slenderness ratio has one range for both units, 20 to 100 inclusive, so "15"
                ' fails; its message carries no limits in text.
                If ((SlenderTxtBox.Text.Trim < 20) Or (SlenderTxtBox.Text.Trim > 100)) Then
                    message += resManager.GetString("InvalidSlendernessRatioValidSlendernessRatioValues") + " " + Environment.NewLine
                End If
            End If
        End If

        ' The blank size, cross-drill standard and drill diameter combos are only required to be
        ' non-blank; their values are not checked further.
        If (BlankSizeComb.Text.Trim() = "") Then
            message += resManager.GetString("MaterialBlankSizes") + Environment.NewLine
        End If

        If (XDrillComb.Text.Trim() = "") Then
            message += resManager.GetString("XDrillStandard") + Environment.NewLine
        End If

        If (DrillDiaComb.Text.Trim() = "") Then
            message += resManager.GetString("DrillDiameters") + Environment.NewLine
        End If

        Return message

    End Function

    ''' <summary>
    ''' Scans the orifice, component and port grids and returns at most two lines per grid, one for
    ''' missing cavities and one for unspecified outlines. Flags are set per grid rather than per
    ''' row, so ten bad rows still give one line. Orifice and port grids keep the cavity name in
    ''' column 1, the outline in column 2 and the shape tag in column 4; the component grid has each
    ''' of these one column to the right.
    ''' </summary>
    Public Function validateCompOutandCavName() As String
        Dim message As String = String.Empty
        Dim isCavityPortMissing As Boolean = False
        Dim isCavityOriMissing As Boolean = False
        Dim isCavityCompMissing As Boolean = False
        Dim isCompOutlineNotSpecified As Boolean = False
        Dim isOriOutlineNotSpecified As Boolean = False
        Dim isPortOutlineNotSpecified As Boolean = False
        'orifice
        Dim isCavityOutlineNotSpecified As Boolean = False

        For i As Integer = 0 To (DataGridOrifice.RowCount - 1)
            If (DataGridOrifice.Rows(i).Cells(1).Value = "") Then
                'Component name empty
                isCavityOriMissing = True
            End If

            ' An outline counts as unspecified when its cell is empty, "0" or a zero-by-zero size.
            If (DataGridOrifice.Rows(i).Cells(2).Value = String.Empty Or DataGridOrifice.Rows(i).Cells(2).Value = "0" Or DataGridOrifice.Rows(i).Cells(2).Value = "0*0") Then
                isCavityOutlineNotSpecified = True
            End If

            ' A shape tag of 0 is reported under the same cavity message as an empty name, so the
            ' user sees one line for either cause.
            If (DataGridOrifice.Rows(i).Cells(4).Tag = 0) Then
                'Component ShapeID empty
                isCavityOriMissing = True
            End If
        Next

        If (isCavityOriMissing) Then
            message = resManager.GetString("OrificeCavityNameMissingUnavailable") + Environment.NewLine
        End If

        If (isCavityOutlineNotSpecified) Then
            message += resManager.GetString("ComponentOutlineOfOrifice") + Environment.NewLine
        End If


        For i As Integer = 0 To (DataGridComponents.RowCount - 1)
            If (DataGridComponents.Rows(i).Cells(2).Value = "") Then
                'Component name empty
                isCavityCompMissing = True
            End If

            ' Component outlines are compared through ToString, and the zero-by-zero form tested
            ' here is "0 * 0".
            If (Convert.ToString(DataGridComponents.Rows(i).Cells(3).Value) = String.Empty Or Convert.ToString(DataGridComponents.Rows(i).Cells(3).Value) = "0" Or Convert.ToString(DataGridComponents.Rows(i).Cells(3).Value) = "0 * 0") Then
                isCompOutlineNotSpecified = True
            End If

            If (DataGridComponents.Rows(i).Cells(5).Tag = 0) Then
                'Component ShapeID empty
                isCavityCompMissing = True
            End If
        Next

        If (isCavityCompMissing) Then
            message += resManager.GetString("ComponentCavityNameIsMissingUnavailable") + Environment.NewLine
        End If

        If (isCompOutlineNotSpecified) Then
            message += resManager.GetString("ComponentOutlineNotSpecifiedForAllTheComponents") + Environment.NewLine
        End If

        For i As Integer = 0 To (DataGridPorts.RowCount - 1)
            If (DataGridPorts.Rows(i).Cells(1).Value = "") Then
                'Component name empty
                isCavityPortMissing = True
            End If

            If (DataGridPorts.Rows(i).Cells(2).Value = String.Empty Or DataGridPorts.Rows(i).Cells(2).Value = "0" Or DataGridPorts.Rows(i).Cells(2).Value = "0*0") Then
                isPortOutlineNotSpecified = True
            End If

            If (DataGridPorts.Rows(i).Cells(4).Tag = 0) Then
                'Component ShapeID empty
                isCavityPortMissing = True
            End If
        Next

        ' For ports the outline line is added before the cavity line, the reverse of the orifice
        ' and component order.
        If (isPortOutlineNotSpecified) Then
            message += resManager.GetString("OutlineNotSpecifiedForAllThePorts") + Environment.NewLine
        End If

        If (isCavityPortMissing) Then
            message += resManager.GetString("PortCavityNameIsMissingUnavailable") + Environment.NewLine
        End If

        Return message

    End Function

    ''' <summary>
    ''' Gathers all problems into one text, runs design parameters first, then grid contents, then
    ''' the mounting-hole rule, and shows them in a single message box. Returns True only when no
    ''' check produced text.
    ''' </summary>
    Function validation() As Boolean
        Dim message As String = String.Empty
        Dim status As Boolean = False
        Dim validationMessage As String = ValidateDesignParam()


        If Not (validationMessage = String.Empty) Then
            ' The extra newline leaves a blank line between the design-parameter block and the
            ' grid block in the box.
            message = message + validationMessage + Environment.NewLine

        End If

        validationMessage = validateCompOutandCavName()
        If Not (validationMessage = String.Empty) Then
            message = message + validationMessage + Environment.NewLine
        End If

        ' In MDTools mode a through or threaded mounting hole may not keep the cavity name "BH";
        ' the None option skips this rule.
        If ((thruRdBtn.Checked Or ThrdedRdBtn.Checked) And (MountingHoleCavityName = "BH") And (MDToolsMode = True)) Then
            message += resManager.GetString("AssignMountingHoleCavity") + Environment.NewLine
        End If

        If Not message = String.Empty Then
            ' Only a failed validation shows a box; success returns True silently.
            MsgBox(resManager.GetString("EnterTheFollowingProperties") + " " + Environment.NewLine + Environment.NewLine + message, , msgboxCaption)
            Return False
        Else
            Return True
        End If
    End Function

    Public Function ValidationOfcavities() As Boolean
        Dim index As Integer

        Dim countComp As Integer = DataGridComponents.RowCount
        Dim countcompandPort As Integer = DataGridComponents.RowCount + DataGridPorts.RowCount
        Dim countoriComPort As Integer = DataGridOrifice.RowCount
        Dim AllCavityid(((countcompandPort + countoriComPort) - 1)) As String
        For i As Integer = 0 To (DataGridComponents.RowCount - 1)
            AllCavityid(i) = DataGridComponents.Rows(i).Cells(2).Value
        Next
        For i As Integer = 0 To (DataGridPorts.RowCount - 1)
            AllCavityid(i + countComp) = DataGridPorts.Rows(i).Cells(1).Value
        Next
        For i As Integer = 0 To countoriComPort - 1
            AllCavityid(i + countcompandPort) = DataGridOrifice.Rows(i).Cells(1).Value
        Next

        Dim invalidCavities As New System.ComponentModel.BindingList(Of Object)
        Dim message As String = String.Empty
        Dim cavities As String = String.Empty

        If Not invalidCavities.Count() < 1 Then
            For index = 0 To invalidCavities.Count() - 1
                If cavities = String.Empty Then
                    cavities = invalidCavities(index)
                ElseIf index = invalidCavities.Count() - 1 Then
                    cavities = cavities + " " + resManager.GetString("And") + " " & invalidCavities(index)
                Else
                    cavities = cavities + "," & invalidCavities(index)
                End If
            Next
            message = cavities
            MsgBox(resManager.GetString("Cavities") + " " + message + " " + resManager.GetString("DoesNotExistInQuickManifoldsLibrary"), , msgboxCaption)
            Return False
        End If

        Return True

    End Function

    ''' <summary>
    ''' Gathers every cavity name from the three grids into one array, asks the MDTools cavity
    ''' library which ones it does not hold, and lists them in a message box. Returns False when the
    ''' library cannot be queried or when any name is missing, otherwise True.
    ''' </summary>
    Public Function ValidationOfMDToolscavities() As Boolean
        Dim index As Integer

        Dim countComp As Integer = DataGridComponents.RowCount
        Dim countcompandPort As Integer = DataGridComponents.RowCount + DataGridPorts.RowCount
        Dim countoriComPort As Integer = DataGridOrifice.RowCount
        ' Names are laid out component rows first, then ports, then orifices. With 2 components, 3
        ' ports and 1 orifice the array has 6 slots: components at 0 and 1, ports at 2 to 4, the
        ' orifice at 5. With all grids empty the array has no elements.
        Dim AllCavityid(((countcompandPort + countoriComPort) - 1)) As String
        For i As Integer = 0 To (DataGridComponents.RowCount - 1)
            AllCavityid(i) = DataGridComponents.Rows(i).Cells(2).Value
        Next
        For i As Integer = 0 To (DataGridPorts.RowCount - 1)
            AllCavityid(i + countComp) = DataGridPorts.Rows(i).Cells(1).Value
        Next
        For i As Integer = 0 To countoriComPort - 1
            AllCavityid(i + countcompandPort) = DataGridOrifice.Rows(i).Cells(1).Value
        Next

        Dim cavLibrary As GarsaVan.CavityLibrary = Nothing
        Dim invalidCavities As New Collection
        Try
            ' The library is opened with the manifold's length unit as well as the path.
            cavLibrary = New GarsaVan.CavityLibrary(MDToolsLibraryPath, Manifold.LengthUnit)

            'Returns the invalid cavities from the database
            invalidCavities = cavLibrary.GetInvalidCavities(AllCavityid)
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            ' Only AutoCAD runtime exceptions become the library-path message and a False result;
            ' any other exception leaves the method after the Finally block runs.
            MsgBox(resManager.GetString("UnableToVerifyCavitiesFromMdtoolsCavityLibraryPleaseCheckTheLibraryPathSpecified"), , resManager.GetString("CavityValidations"))
            Return False
        Finally
            ' Finally closes the connection on every path, including the early Return in the Catch
            ' block.
            If Not cavLibrary Is Nothing Then
                cavLibrary.CloseConn()
                cavLibrary = Nothing
            End If
        End Try

        Dim message As String = String.Empty
        Dim cavities As String = String.Empty
        ' A Collection that stays empty means every name was found, so the method goes straight to
        ' returning True.
        If Not invalidCavities.Count < 1 Then
            'some cavities are missing from library
            Dim length As Integer = invalidCavities.Count
            ' A VB Collection is indexed from 1, so the loop runs 1 To Count.
            For index = 1 To length
                ' Joins the names as a sentence: the first alone, middle ones after a comma, the
                ' last after the localised "And". Three names A, B and C give "A,B And C"; two
                ' give "A And B"; one gives "A".
                If cavities = String.Empty Then
                    cavities = invalidCavities(index)
                ElseIf index = invalidCavities.Count Then
                    cavities = cavities + " " + resManager.GetString("And") + " " & invalidCavities(index)
                Else
                    cavities = cavities + "," & invalidCavities(index)
                End If
            Next
            message = cavities

            ' The list is shown in one message box, after which the method returns False.
            MsgBox(resManager.GetString("Cavities") + " " + message + " " + resManager.GetString("DoesNotExistInYourMdtoolsLibrary"), , msgboxCaption)
            Return False
        End If

        Return True
    End Function


    Private Sub SaveQMCavityNameInShapesheet()


    End Sub

End Class

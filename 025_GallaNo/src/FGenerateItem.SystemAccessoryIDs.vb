Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices

Imports HyDrawCAD2024_Utility
Imports VestLocalization

Partial Public Class FGenerateItem
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Groups what is known about one symbol: its model code, drawing object, pin coordinates,
    ''' component and accessory IDs, prefix, type data, and whether it is an envelope or a
    ''' subsystem.
    ''' </summary>
    Structure ModelInfo
        Dim ModelCode As String
        Dim SymbolObjID As ObjectId
        Dim PinX As Double
        Dim PinY As Double
        Dim CompID As String
        Dim Prefix As String
        Dim AccessoryID As String 'added on Mar 08
        Dim ComponentType As String   'for component ID naming as per component type, Sep 04, 2013 
        Dim ComponentTypeGroup As String 'for component ID naming as per component type, Sep 04, 2013 
        Dim IsEnvelope As Boolean
        Dim IsSubSystem As Boolean
        Dim ComponentCode As String 'for component ID naming as per component type, Sep 04, 2013 
    End Structure

    'for standards, March 11, 2016

#Region "Function"

    ''' <summary>
    ''' Numbers the drawing's system accessories. It copies their model codes into a 1-based array
    ''' and moves equal codes next to each other. Each position then gets a number, plus a suffix
    ''' index for repeated models in the suffix styles. Finally the formatted IDs are written back
    ''' in the accessories' original order and saved.
    ''' </summary>
    Private Sub AssignSystemAccessoriesID()
        'assign same accessory with same id along with also arrange serially (in case of non sequence accessory consider as a same symbol type)

        'assigning the ItemID (Accessory ID) to the System Accessories
        Dim oHydAccessries As New HyDrawSystem.Accessories
        oSymbolProperty.ReadSystemAccessory(oHydAccessries)
        Dim oHydAccessory As HyDrawSystem.Accessory
        ' An empty list returns at once and leaves both start values untouched.
        If oHydAccessries.Count = 0 Then Exit Sub

        Dim i As Short
        Dim j As Short
        Dim k As Short

        Dim strarySystemAcryModelCode() As String

        ' Reset so a second call does not add to the previous count.
        SystemAccryCount = 0

        For i = 0 To oHydAccessries.Count - 1
            oHydAccessory = oHydAccessries.Item(i)
            SystemAccryCount = SystemAccryCount + 1
            ' Grows the array one slot at a time; index 0 is never filled, so positions run from 1
            ' to SystemAccryCount.
            ReDim Preserve strarySystemAcryModelCode(SystemAccryCount)
            strarySystemAcryModelCode(SystemAccryCount) = oHydAccessory.ModelData("ModelCode").Value
        Next

        Dim strAccessoryTemp As String

        ' Grouping pass: for each position i, the first later duplicate j is pulled to i+1 and the
        ' entries between shift right by one. Exit For stops after one move; the next i then pulls
        ' the following copy. Example A B A C A: i=1 gives A A B C A, and i=2 gives A A A B C.
        For i = 1 To SystemAccryCount
            For j = i + 1 To SystemAccryCount
                If strarySystemAcryModelCode(i) = strarySystemAcryModelCode(j) Then
                    strAccessoryTemp = strarySystemAcryModelCode(j)

                    For k = j - 1 To i + 1 Step -1
                        strarySystemAcryModelCode(k + 1) = strarySystemAcryModelCode(k)
                    Next

                    strarySystemAcryModelCode(i + 1) = strAccessoryTemp
                    Exit For
                End If
            Next
        Next

        ' Parallel 1-based arrays, one entry per grouped position: the serial number, the suffix
        ' index (0 means no suffix), and a literal ID used when ItemIdStartAt was given.
        Dim aryiNumberAtPosition() As Short
        Dim aryiIndexAtPosition() As Short
        Dim strarySystemAcryItemID() As String

        ReDim Preserve aryiNumberAtPosition(SystemAccryCount)
        ReDim Preserve aryiIndexAtPosition(SystemAccryCount)
        ReDim Preserve strarySystemAcryItemID(SystemAccryCount)

        ' Each loop step i decides position i+1; position 1 is seeded on the first step only.
        If SystemAccryCount > 1 Then

            For i = 1 To SystemAccryCount - 1
                If i = 1 Then

                    ' Seeds position 1 from the literal start ID if one was typed, otherwise from
                    ' NumberStartAt.
                    If Not ItemIdStartAt = String.Empty Then
                        strarySystemAcryItemID(i) = ItemIdStartAt
                        aryiNumberAtPosition(i) = 0
                        aryiIndexAtPosition(i) = 0
                    Else
                        aryiNumberAtPosition(i) = NumberStartAt
                        aryiIndexAtPosition(i) = 0
                    End If

                    ' Designation gives every position its own ID, even for equal models: either
                    ' the literal ID advances or the number rises by one.
                    If OnamingStyle = Settings.EnumNamingStyle.Designation Then
                        If Not ItemIdStartAt = String.Empty Then
                            ' GetNewItemID derives the next literal ID from the current one, and
                            ' the result is kept for position 2 and for later steps.
                            ItemIdStartAt = CUtility.GetNewItemID(ItemIdStartAt)
                            strarySystemAcryItemID(i + 1) = ItemIdStartAt
                            aryiNumberAtPosition(i + 1) = 0
                            aryiIndexAtPosition(i + 1) = 0
                        Else
                            NumberStartAt = NumberStartAt + 1
                            aryiNumberAtPosition(i + 1) = NumberStartAt
                            aryiIndexAtPosition(i + 1) = 0
                        End If
                    ElseIf OnamingStyle = Settings.EnumNamingStyle.Component Then
                        ' Component style also ignores grouping and the literal start ID here:
                        ' each position simply takes the next number.
                        aryiNumberAtPosition(i) = NumberStartAt
                        NumberStartAt = NumberStartAt + 1
                        aryiNumberAtPosition(i + 1) = NumberStartAt
                        aryiIndexAtPosition(i + 1) = 0
                    Else
                        ' The remaining styles seed position 1 from NumberStartAt and then group
                        ' equal neighbours under one number.
                        aryiNumberAtPosition(i) = NumberStartAt
                        aryiIndexAtPosition(i) = 0

                        ' Equal, non-empty models (case ignored) share a number: the first gets
                        ' index 1 and the second index 2. Example A A B starting at 1 gives 1/1,
                        ' 1/2, then 2/0, which NumericFullStop writes as 1.1, 1.2 and 2.
                        If UCase(strarySystemAcryModelCode(i)) = UCase(strarySystemAcryModelCode(i + 1)) And _
                            strarySystemAcryModelCode(i) <> "" And strarySystemAcryModelCode(i + 1) <> "" Then
                            aryiIndexAtPosition(i) = aryiIndexAtPosition(i) + 1

                            aryiNumberAtPosition(i + 1) = aryiNumberAtPosition(i)
                            aryiIndexAtPosition(i + 1) = aryiIndexAtPosition(i) + 1

                        Else
                            ' A different or empty model starts a new number with no suffix.
                            NumberStartAt = NumberStartAt + 1
                            aryiNumberAtPosition(i + 1) = NumberStartAt
                            aryiIndexAtPosition(i + 1) = 0
                        End If
                    End If
                Else
                    ' Same rules as on the first step, now deciding positions 3 and up.
                    If OnamingStyle = Settings.EnumNamingStyle.Designation Then
                        If Not ItemIdStartAt = String.Empty Then
                            ItemIdStartAt = CUtility.GetNewItemID(ItemIdStartAt)
                            strarySystemAcryItemID(i + 1) = ItemIdStartAt
                            aryiNumberAtPosition(i + 1) = 0
                            aryiIndexAtPosition(i + 1) = 0
                        Else
                            NumberStartAt = NumberStartAt + 1
                            aryiNumberAtPosition(i + 1) = NumberStartAt
                            aryiIndexAtPosition(i + 1) = 0
                        End If
                    ElseIf OnamingStyle = Settings.EnumNamingStyle.Component Then
                        NumberStartAt = NumberStartAt + 1
                        aryiNumberAtPosition(i + 1) = NumberStartAt
                        aryiIndexAtPosition(i + 1) = 0
                    Else
                        If UCase(strarySystemAcryModelCode(i)) = UCase(strarySystemAcryModelCode(i + 1)) And _
                                                        strarySystemAcryModelCode(i) <> "" And strarySystemAcryModelCode(i + 1) <> "" Then
                            ' If position i already continues a group from i-1, its index is
                            ' already set. Otherwise i starts a group and gets index 1. The next
                            ' position takes the following index, so a run of three equal models
                            ' gets 1, 2 and 3.
                            If UCase(strarySystemAcryModelCode(i - 1)) = UCase(strarySystemAcryModelCode(i)) Then
                            Else
                                aryiIndexAtPosition(i) = aryiIndexAtPosition(i) + 1

                            End If
                            aryiNumberAtPosition(i + 1) = aryiNumberAtPosition(i)
                            aryiIndexAtPosition(i + 1) = aryiIndexAtPosition(i) + 1

                        Else
                            NumberStartAt = NumberStartAt + 1
                            aryiNumberAtPosition(i + 1) = NumberStartAt
                            aryiIndexAtPosition(i + 1) = 0
                        End If
                    End If
                End If
            Next
        ElseIf SystemAccryCount = 1 Then
            If Not ItemIdStartAt = String.Empty Then
                strarySystemAcryItemID(1) = ItemIdStartAt
                aryiNumberAtPosition(1) = 0
                aryiIndexAtPosition(1) = 0
            Else
                aryiNumberAtPosition(1) = NumberStartAt
                aryiIndexAtPosition(1) = 0
            End If
        Else
            Exit Sub
        End If

        Dim strItem As String

        ' Maps results back in original order. Each accessory takes the first grouped position
        ' with its exact model code. That slot is then overwritten with a marker, so the next
        ' accessory of the same model gets the following position and its own suffix.
        For i = 0 To oHydAccessries.Count - 1
            strItem = String.Empty

            For j = 1 To SystemAccryCount
                If oHydAccessries.Item(i).ModelData("ModelCode").Value = strarySystemAcryModelCode(j) Then

                    ' Component style builds installation number and dash (if set), trimmed medium
                    ' code (if set), circuit number, a full stop and the serial number. Example:
                    ' installation 1, medium H, circuit 2 and number 5 give 1-H2.5.
                    If OnamingStyle = Settings.EnumNamingStyle.Component Then
                        If Not installationNumber = "" Then
                            strItem = strItem & installationNumber & "-"
                        End If
                        If Not MediumCode.Trim = "" Then
                            strItem = strItem & MediumCode.Trim
                        End If
                        strItem = strItem & circuitNumber & "." & CStr(aryiNumberAtPosition(j))
                    Else
                        ' A non-zero index marks a repeated model and is formatted per style.
                        ' ComponentNumber drops the index, so repeats share the plain number.
                        If aryiIndexAtPosition(j) <> 0 Then
                            If OnamingStyle = Settings.EnumNamingStyle.AlphabeticalNumeric Then
                                ' Appends the text GetSuffixChar returns for the index, e.g.
                                ' number 1 with index 2.
                                strItem = CStr(aryiNumberAtPosition(j)) & GetSuffixChar(aryiIndexAtPosition(j))
                            ElseIf OnamingStyle = Settings.EnumNamingStyle.NumericFullStop Then
                                strItem = CStr(aryiNumberAtPosition(j)) & "." & aryiIndexAtPosition(j)
                            ElseIf OnamingStyle = Settings.EnumNamingStyle.NumericDash Then
                                strItem = CStr(aryiNumberAtPosition(j)) & "-" & aryiIndexAtPosition(j)
                            ElseIf OnamingStyle = Settings.EnumNamingStyle.ComponentNumber Then
                                strItem = CStr(aryiNumberAtPosition(j))
                            End If
                        Else
                            ' Without an index, the literal ID is used whenever this position
                            ' has one; otherwise the plain number is used.
                            If Not String.IsNullOrEmpty(strarySystemAcryItemID(j)) Then
                                strItem = strarySystemAcryItemID(j)
                            Else
                                strItem = CStr(aryiNumberAtPosition(j))
                            End If
                        End If
                    End If

                    oHydAccessries.Item(i).ItemID.Value = strItem.Trim()
                    strarySystemAcryModelCode(j) = "HyDraw"
                    Exit For
                End If
            Next

            lblStatus.Text = resManager.GetString("UpdatingSystemAccessories") & CStr(i + 1) & resManager.GetString("Of") & CStr(oHydAccessries.Count)
            ' DoEvents lets the status label repaint during a long run; it also lets other form
            ' events run before the loop ends.
            System.Windows.Forms.Application.DoEvents()
        Next i

        ' Writes all changed ItemIDs back in one call after the loop.
        oSymbolProperty.SaveSystemAccessory(oHydAccessries)

        ' Steps past the last ID handed out, so the next numbering continues from an unused value.
        If Not ItemIdStartAt = String.Empty Then
            ItemIdStartAt = CUtility.GetNewItemID(ItemIdStartAt)
        Else
            NumberStartAt = NumberStartAt + 1
        End If
    End Sub

    ''' <summary>
    ''' Resolves a component code in three lookups: application name to application ID, then
    ''' component type plus that ID to a type ID, then type ID to code. Both data objects are
    ''' disposed afterwards.
    ''' </summary>
    Private Function GetComponentCode(ByVal compType As String, ByVal HyDrawApplication As String) As String
        'component numbering according to component type
        Dim oCompData As New TalvaBex.ComponentData
        Dim oGenData As New TalvaBex.HyDrawGenData
        GetComponentCode = oCompData.GetComponentCode(oCompData.GetCompTypeIDFromCompType(compType, oGenData.GetApplicationID(HyDrawApplication)))
        oCompData.Dispose()
        oCompData = Nothing
        oGenData.Dispose()
        oGenData = Nothing
    End Function

#End Region

    ''' <summary>
    ''' Returns True when every character is a letter; an empty string also returns True because the
    ''' loop never runs. With no declared return type, the result is an Object holding a Boolean.
    ''' </summary>
    Public Function IsAlphabetic(ByVal StringToCheck As String)
        Dim i As Integer
        For i = 0 To StringToCheck.Length - 1
            If Char.IsLetter(StringToCheck(i)) = False Then
                Return (False)
            End If
        Next
        Return (True)
    End Function

    ''' <summary>
    ''' Validates the start box on every edit; edits of txtAssemblyID also land here, but only
    ''' txtStartWith is checked. Text that is neither numeric nor all letters loses its last
    ''' character, which raises TextChanged again with the shorter text. Alphabetic text leaves
    ''' NumberStartAt as it was.
    ''' </summary>
    Private Sub txtStartWith_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtStartWith.TextChanged, txtAssemblyID.TextChanged
        If txtStartWith.Text <> String.Empty Then
            If Not IsNumeric(txtStartWith.Text) = True And Not IsAlphabetic(txtStartWith.Text) = True Then
                MsgBox(resManager.GetString("ItemIdShouldBeEitherNumericOrAlphabetic"), MsgBoxStyle.OkOnly, Me.Text)
                txtStartWith.Text = txtStartWith.Text.Remove(txtStartWith.Text.Length - 1)
                txtStartWith.SelectAll()
                txtStartWith.Focus()
                Exit Sub
            ElseIf IsNumeric(txtStartWith.Text) = True Then
                Dim bValidSerialNum As Boolean
                ' IsNumeric also accepts text such as decimals or values beyond Integer range.
                ' TryParse rejects those and sets NumberStartAt to 0, then the message is shown.
                bValidSerialNum = Integer.TryParse(txtStartWith.Text, NumberStartAt)
                If bValidSerialNum = False Then
                    MsgBox(resManager.GetString("TheNumberIsInvalidOrTooLarge"), MsgBoxStyle.OkOnly, Me.Text)
                    txtStartWith.SelectAll()
                    txtStartWith.Focus()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' When checked, this clears every shape button on the component, subsystem and accessory
    ''' balloon controls. It also disables them, their labels and the hose control. When unchecked,
    ''' it re-enables them all and presets shapes from oHyDwSetting.
    ''' </summary>
    Private Sub ChkUseCurntBalloonType_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ChkUseCurntBalloonType.CheckedChanged
        If Me.ChkUseCurntBalloonType.Checked = True Then
            Me.CompBalloonCtrl.RbtnCircle.Checked = False
            Me.CompBalloonCtrl.RbtnOval.Checked = False
            Me.CompBalloonCtrl.RbtnRectangle.Checked = False
            Me.CompBalloonCtrl.RbtnRoundedRectangle.Checked = False
            Me.CompBalloonCtrl.RbtnHexagon.Checked = False
            Me.CompBalloonCtrl.RbtnNone.Checked = False

            Me.SubSystemBalloonCtrl.RbtnCircle.Checked = False
            Me.SubSystemBalloonCtrl.RbtnOval.Checked = False
            Me.SubSystemBalloonCtrl.RbtnRectangle.Checked = False
            Me.SubSystemBalloonCtrl.RbtnRoundedRectangle.Checked = False
            Me.SubSystemBalloonCtrl.RbtnHexagon.Checked = False
            Me.SubSystemBalloonCtrl.RbtnNone.Checked = False

            Me.AccessoryBalloonCtrl.RbtnCircle.Checked = False
            Me.AccessoryBalloonCtrl.RbtnOval.Checked = False
            Me.AccessoryBalloonCtrl.RbtnRectangle.Checked = False
            Me.AccessoryBalloonCtrl.RbtnRoundedRectangle.Checked = False
            Me.AccessoryBalloonCtrl.RbtnHexagon.Checked = False
            Me.AccessoryBalloonCtrl.RbtnNone.Checked = False

            Label2.Enabled = False
            Label5.Enabled = False
            Label6.Enabled = False
            Label1.Enabled = False

            Me.CompBalloonCtrl.Enabled = False
            Me.AccessoryBalloonCtrl.Enabled = False
            Me.SubSystemBalloonCtrl.Enabled = False
            Me.HoseBalloonControl.Enabled = False
        Else
            ' Restores from settings only when no shape is selected; an unknown stored value falls
            ' back to Circle. The same pattern repeats for subsystem and accessory balloons, while
            ' the hose control is only re-enabled.
            If Me.CompBalloonCtrl.RbtnCircle.Checked = False And Me.CompBalloonCtrl.RbtnOval.Checked = False And Me.CompBalloonCtrl.RbtnRectangle.Checked = False And Me.CompBalloonCtrl.RbtnRoundedRectangle.Checked = False And Me.CompBalloonCtrl.RbtnHexagon.Checked = False And Me.CompBalloonCtrl.RbtnNone.Checked = False Then
                Select Case oHyDwSetting.BalloonType
                    Case Settings.EnumBalloonType.Circle
                        Me.CompBalloonCtrl.RbtnCircle.Checked = True
                    Case Settings.EnumBalloonType.Oval
                        Me.CompBalloonCtrl.RbtnOval.Checked = True
                    Case Settings.EnumBalloonType.Rectangle
                        Me.CompBalloonCtrl.RbtnRectangle.Checked = True
                    Case Settings.EnumBalloonType.RoundedRectangle
                        Me.CompBalloonCtrl.RbtnRoundedRectangle.Checked = True
                    Case Settings.EnumBalloonType.Hexagon
                        Me.CompBalloonCtrl.RbtnHexagon.Checked = True
                    Case Settings.EnumBalloonType.None
                        Me.CompBalloonCtrl.RbtnNone.Checked = True
                    Case Else
                        Me.CompBalloonCtrl.RbtnCircle.Checked = True
                End Select
            End If

            If Me.SubSystemBalloonCtrl.RbtnCircle.Checked = False And Me.SubSystemBalloonCtrl.RbtnOval.Checked = False And Me.SubSystemBalloonCtrl.RbtnRectangle.Checked = False And Me.SubSystemBalloonCtrl.RbtnRoundedRectangle.Checked = False And Me.SubSystemBalloonCtrl.RbtnHexagon.Checked = False And Me.SubSystemBalloonCtrl.RbtnNone.Checked = False Then
                Select Case oHyDwSetting.SubSystemBalloonType
                    Case Settings.EnumBalloonType.Circle
                        Me.SubSystemBalloonCtrl.RbtnCircle.Checked = True
                    Case Settings.EnumBalloonType.Oval
                        Me.SubSystemBalloonCtrl.RbtnOval.Checked = True
                    Case Settings.EnumBalloonType.Rectangle
                        Me.SubSystemBalloonCtrl.RbtnRectangle.Checked = True
                    Case Settings.EnumBalloonType.RoundedRectangle
                        Me.SubSystemBalloonCtrl.RbtnRoundedRectangle.Checked = True
                    Case Settings.EnumBalloonType.Hexagon
                        Me.SubSystemBalloonCtrl.RbtnHexagon.Checked = True
                    Case Settings.EnumBalloonType.None
                        Me.SubSystemBalloonCtrl.RbtnNone.Checked = True
                    Case Else
                        Me.SubSystemBalloonCtrl.RbtnCircle.Checked = True
                End Select
            End If

            If Me.AccessoryBalloonCtrl.RbtnCircle.Checked = False And Me.AccessoryBalloonCtrl.RbtnOval.Checked = False And Me.AccessoryBalloonCtrl.RbtnRectangle.Checked = False And Me.AccessoryBalloonCtrl.RbtnRoundedRectangle.Checked = False And Me.AccessoryBalloonCtrl.RbtnHexagon.Checked = False And Me.AccessoryBalloonCtrl.RbtnNone.Checked = False Then
                Select Case oHyDwSetting.AccessoryBalloonType
                    Case Settings.EnumBalloonType.Circle
                        Me.AccessoryBalloonCtrl.RbtnCircle.Checked = True
                    Case Settings.EnumBalloonType.Oval
                        Me.AccessoryBalloonCtrl.RbtnOval.Checked = True
                    Case Settings.EnumBalloonType.Rectangle
                        Me.AccessoryBalloonCtrl.RbtnRectangle.Checked = True
                    Case Settings.EnumBalloonType.RoundedRectangle
                        Me.AccessoryBalloonCtrl.RbtnRoundedRectangle.Checked = True
                    Case Settings.EnumBalloonType.Hexagon
                        Me.AccessoryBalloonCtrl.RbtnHexagon.Checked = True
                    Case Settings.EnumBalloonType.None
                        Me.AccessoryBalloonCtrl.RbtnNone.Checked = True
                    Case Else
                        Me.AccessoryBalloonCtrl.RbtnCircle.Checked = True
                End Select
            End If

            Label2.Enabled = True
            Label5.Enabled = True
            Label6.Enabled = True
            Label1.Enabled = True

            Me.CompBalloonCtrl.Enabled = True
            Me.AccessoryBalloonCtrl.Enabled = True
            Me.SubSystemBalloonCtrl.Enabled = True
            Me.HoseBalloonControl.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Reads settings from the document on first use. When DisplayAccessoryItemIDAsPerComponent is
    ''' on, the component-accessory box follows the components box.
    ''' </summary>
    Private Sub chkComponents_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkComponents.CheckedChanged
        If oHyDwSetting Is Nothing Then oHyDwSetting = CUtility.ReadData(acDoc)
        If oHyDwSetting.DisplayAccessoryItemIDAsPerComponent = True Then
            If chkComponents.Checked = True Then
                chkCompAccessories.Checked = True
            Else
                chkCompAccessories.Checked = False
            End If
        End If

        ' Hoses can only be chosen together with components, so clearing components also clears
        ' and disables hoses.
        If chkComponents.Checked = True Then
            ChkHoses.Enabled = True
        Else
            ChkHoses.Checked = False
            ChkHoses.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Stores an accessory list on one symbol inside its own transaction and document lock. Block
    ''' references save directly. Polylines save only when they are envelopes, which also refreshes
    ''' the envelope display text for each accessory's NameID with its ItemID. Other entity types
    ''' change nothing, but the transaction still commits.
    ''' </summary>
    Private Sub SaveSymbolAccessoriesData(ByVal SymbolId As ObjectId, ByVal oHydAccessries As HyDrawSystem.Accessories)
        Dim tr As Transaction = acDoc.Database.TransactionManager.StartTransaction()

        Dim aclckDoc As DocumentLock = acDoc.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
        Try
            Dim oBlkRef As Entity
            oBlkRef = tr.GetObject(SymbolId, OpenMode.ForWrite)
            If TypeOf (oBlkRef) Is BlockReference Then
                oSymbolProperty.SaveAccessories(oBlkRef, oHydAccessries)
            ElseIf TypeOf (oBlkRef) Is Polyline Then
                If oSymbolProperty.IsEnvelope(oBlkRef) = True Then
                    oSymbolProperty.SaveEnvelopeAccessories(oBlkRef, oHydAccessries)
                    For Each oHydAccsry As HyDrawSystem.Accessory In oHydAccessries
                        oSymbolProperty.UpdateEnvelopeDisplayText(oBlkRef.Id, oHydAccsry.NameID, oHydAccsry.ItemID.Value)
                    Next
                End If
            End If
            tr.Commit()
        Catch ex As System.Exception
            tr.Abort()
        Finally
            aclckDoc.Dispose()
            tr.Dispose()
        End Try
    End Sub

    'for component ID naming as per component type, Sep 04, 2013
    'function to retrieve the component type from it's symbol id
    Private Function GetComponentType(ByVal SymbolId As ObjectId) As String
        ' Stays empty if the object is not a BlockReference: the cast throws, the transaction
        ' aborts, and this default is returned.
        Dim strCompType As String = String.Empty
        Dim tr As Transaction = acDoc.Database.TransactionManager.StartTransaction()

        ' Locks the document for this read as well, in the same way SaveSymbolAccessoriesData does
        ' for writes.
        Dim aclckDoc As DocumentLock = acDoc.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
        Try
            Dim oBlkRef As BlockReference = tr.GetObject(SymbolId, OpenMode.ForRead)
            strCompType = oSymbolProperty.GetComponentType(oBlkRef)
            tr.Commit()
        Catch ex As System.Exception
            tr.Abort()
        Finally
            aclckDoc.Dispose()
            tr.Dispose()
        End Try
        Return strCompType
    End Function

#Region "Shown"
    Private Sub FGenerateItem_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        ' Repositions the form once it is visible, using the shared screen-placement helper.
        CUtility.GetFormLocationAsPerScreen(Me)
    End Sub
#End Region

    ''' <summary>
    ''' Each entry starts with the single-letter medium code, then a dash and the localized medium
    ''' name; the add order fixes each item's index.
    ''' </summary>
    Private Sub FillMediumCodeCombo()
        CmbMediumCode.Items.Add("H - " & resManager.GetString("Hydraulics"))
        CmbMediumCode.Items.Add("P - " & resManager.GetString("Pneumatics"))
        CmbMediumCode.Items.Add("C - " & resManager.GetString("Cooling"))
        CmbMediumCode.Items.Add("K - " & resManager.GetString("CoolingLubricant"))
        CmbMediumCode.Items.Add("L - " & resManager.GetString("Lubricant"))
        CmbMediumCode.Items.Add("G - " & resManager.GetString("GasEngineering"))
    End Sub

    ''' <summary>
    ''' Checking the assembly ID option disables the start box and forces system accessories off.
    ''' Unchecking re-enables both but leaves system accessories unchecked until the user ticks the
    ''' box again.
    ''' </summary>
    Private Sub ChkAssmblyID_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ChkAssmblyID.CheckedChanged
        If ChkAssmblyID.Checked = True Then
            txtStartWith.Enabled = False

            chkSystemAccessories.Checked = False
            chkSystemAccessories.Enabled = False
        Else
            txtStartWith.Enabled = True

            chkSystemAccessories.Enabled = True
        End If
    End Sub

End Class

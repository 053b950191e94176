Imports HyDrawCAD2024_Utility.CFunctions
Imports HyDrawCAD2024_Utility.CUtility
Imports HyDrawCAD2024_Utility.Settings
Imports TalvaBex

Partial Public Class NewfSettings
    Inherits System.Windows.Forms.Form

#Region " Validation Methods "

    ''' <summary>
    ''' Returns False at the first bad entry, after showing a resource message and focusing the
    ''' offending box; the checks run in order: proxy fields, host/port pairing, port format, then
    ''' credentials. Every text value is trimmed, so a box holding only spaces counts as empty.
    ''' </summary>
    Private Function validateConnSettinsData() As Boolean


        ' With the proxy option on, both host and port are required; later checks also apply when
        ' it is off.
        If InternetSettingCtl1.RadProxy.Checked = True Then
            If InternetSettingCtl1.TxtHost.Text.Trim() = "" Then
                'During proxy connectionm,hostname shouldn't be empty
                MsgBox(CommonFunc.resManager.GetString("EnterHost"), MsgBoxStyle.OkOnly, CommonFunc.msgCaption)
                InternetSettingCtl1.TxtHost.Focus()
                Return (False)
            End If
            If InternetSettingCtl1.TxtPort.Text.Trim() = "" Then
                '  During proxy connectionm,port shouldn't be empty
                MsgBox(CommonFunc.resManager.GetString("EnterHost"), MsgBoxStyle.OkOnly, CommonFunc.msgCaption)
                InternetSettingCtl1.TxtPort.Focus()
                Return (False)
            End If
        End If
        ' if hostname is entered,but port is empty in local lan
        If InternetSettingCtl1.TxtHost.Text.Trim() <> "" Then
            If InternetSettingCtl1.TxtPort.Text.Trim() = "" Then
                'During LAN connectionm,either hostname or port is empty
                MsgBox(CommonFunc.resManager.GetString("EnterHost"), MsgBoxStyle.OkOnly, CommonFunc.msgCaption)
                InternetSettingCtl1.TxtPort.Focus()
                Return (False)
            ElseIf IsNumeric(InternetSettingCtl1.TxtPort.Text.Trim()) = False Then


                ' Port should be numeric 
                MsgBox(CommonFunc.resManager.GetString("PortShouldBeNumericValue"), MsgBoxStyle.OkOnly, CommonFunc.msgCaption)
                InternetSettingCtl1.TxtPort.Focus()
                Return (False)
            End If
        End If
        ' if port is entered,but hostname is empty in local lan
        If InternetSettingCtl1.TxtPort.Text.Trim() <> "" Then
            If InternetSettingCtl1.TxtHost.Text.Trim() = "" Then
                ' During LAN connectionm,either hostname or port is empty
                MsgBox(CommonFunc.resManager.GetString("EnterHost"), MsgBoxStyle.OkOnly, CommonFunc.msgCaption)
                InternetSettingCtl1.TxtHost.Focus()
                Return (False)
            ElseIf IsNumeric(InternetSettingCtl1.TxtPort.Text.Trim()) = False Then


                'Pport should be numeric 
                MsgBox(CommonFunc.resManager.GetString("PortShouldBeNumericValue"), MsgBoxStyle.OkOnly, CommonFunc.msgCaption)
                InternetSettingCtl1.TxtPort.Focus()
                Return (False)
            End If
        End If
        ' if authenticated is checked
        If InternetSettingCtl1.ChkAuth.Checked = True Then
            If InternetSettingCtl1.TxtUserName.Text.Trim() <> "" Then

                If InternetSettingCtl1.TxtPwd.Text.Trim = "" Then
                    'Enter Password For Authenticated connection
                    MsgBox(CommonFunc.resManager.GetString("EnterPassword"), MsgBoxStyle.OkOnly, CommonFunc.msgCaption)
                    InternetSettingCtl1.TxtPwd.Focus()
                    Return (False)
                End If
            Else
                'Enter Username For Authenticated connection
                MsgBox(CommonFunc.resManager.GetString("EnterUsername"), MsgBoxStyle.OkOnly, CommonFunc.msgCaption)
                InternetSettingCtl1.TxtUserName.Focus()
                Return (False)
            End If

            ' Repeats the pairing from the other side; reaching it needs a non-empty username and
            ' password, so in practice it only re-confirms the pair.
            If InternetSettingCtl1.TxtPwd.Text.Trim <> "" Then
                If InternetSettingCtl1.TxtUserName.Text.Trim() = "" Then

                    MsgBox(CommonFunc.resManager.GetString("EnterUsername"), MsgBoxStyle.OkOnly, CommonFunc.msgCaption)
                    InternetSettingCtl1.TxtUserName.Focus()
                    Return (False)
                End If
            Else
                'Enter Password For Authenticated connection

                MsgBox(CommonFunc.resManager.GetString("EnterPassword"), MsgBoxStyle.OkOnly, CommonFunc.msgCaption)
                InternetSettingCtl1.TxtPwd.Focus()
                Return (False)
            End If


        End If
        Return (True)
    End Function

    ''' <summary>
    ''' Accepts one or more ASCII letters only; the anchors make "AB" match but "A1", "Ä" or ""
    ''' fail.
    ''' </summary>
    Private Function IsAlphabetic(ByVal str As String)
        Dim rgx As System.Text.RegularExpressions.Regex
        rgx = New System.Text.RegularExpressions.Regex("^[a-zA-Z]+$")
        Return rgx.IsMatch(str)
    End Function

    ''' <summary>
    ''' A start column may be a spreadsheet-style letter reference or a positive whole number, and a
    ''' blank box is allowed. Traces: "3" passes; "C" passes through IsAlphabetic; "1.5" fails on
    ''' the separator check; "-2" and "0" fail the greater-than-zero test; "C3" is neither numeric
    ''' nor alphabetic and fails.
    ''' </summary>
    Private Function ValidateColumnNumberInListsData() As Boolean


        If ListsCtl1.PartListStartColTxt.Text <> "" Then
            If IsNumeric(ListsCtl1.PartListStartColTxt.Text) Then
                ' IsNumeric accepts decimal values, so the presence of either separator is used to
                ' refuse them before CInt would round them.
                If ListsCtl1.PartListStartColTxt.Text.Contains(".") Or ListsCtl1.PartListStartColTxt.Text.Contains(",") Then
                    MsgBox(CommonFunc.resManager.GetString("ColumnNumberCanNotBeADecimalValue"), MsgBoxStyle.OkOnly, CommonFunc.msgCaption)
                    ListsCtl1.PartListStartColTxt.Focus()
                    Return (False)
                End If
                If CInt(ListsCtl1.PartListStartColTxt.Text) <= 0 Then
                    MsgBox(CommonFunc.resManager.GetString("ColumnNumberCanOnlyBeGreaterThanZero"), MsgBoxStyle.OkOnly, CommonFunc.msgCaption)
                    ListsCtl1.PartListStartColTxt.Focus()
                    Return (False)
                End If
            Else
                If IsAlphabetic(ListsCtl1.PartListStartColTxt.Text) = False Then
                    MsgBox(CommonFunc.resManager.GetString("ColumnNumberCanEitherBeNumericOrAlphabetic"), MsgBoxStyle.OkOnly, CommonFunc.msgCaption)
                    ListsCtl1.PartListStartColTxt.Focus()
                    Return (False)
                End If

            End If
        End If

        Return (True)
    End Function

    ''' <summary>
    ''' Unlike the column, the start row must be numeric; blank is allowed and skips every check.
    ''' </summary>
    Private Function ValidateRowNumberInListsData() As Boolean

        If ListsCtl1.PartListStartRowTxt.Text <> "" Then

            ' Numeric is tested first so that CInt below only ever receives text IsNumeric
            ' accepts.
            If IsNumeric(ListsCtl1.PartListStartRowTxt.Text) = False Then
                MsgBox(CommonFunc.resManager.GetString("RowNumberCanOnlyBeNumeric"), MsgBoxStyle.OkOnly, CommonFunc.msgCaption)
                ListsCtl1.PartListStartRowTxt.Focus()
                Return (False)
            End If
            ' A value such as "2.5" is numeric but is refused here instead of being rounded by
            ' CInt.
            If ListsCtl1.PartListStartRowTxt.Text.Contains(".") Or ListsCtl1.PartListStartRowTxt.Text.Contains(",") Then
                MsgBox(CommonFunc.resManager.GetString("RowNumberCanNotBeADecimalValue"), MsgBoxStyle.OkOnly, CommonFunc.msgCaption)
                ListsCtl1.PartListStartRowTxt.Focus()
                Return (False)
            End If
            ' Zero and negatives are refused, e.g. "0" or "-4"; "7" passes.
            If CInt(ListsCtl1.PartListStartRowTxt.Text) <= 0 Then
                MsgBox(CommonFunc.resManager.GetString("RowNumberCanOnlyBeGreaterThanZero"), MsgBoxStyle.OkOnly, CommonFunc.msgCaption)
                ListsCtl1.PartListStartRowTxt.Focus()
                Return (False)
            End If

        End If

        Return (True)
    End Function

    ''' <summary>
    ''' Checks list settings in a fixed order: part list text size, row, column, then the port, hose
    ''' assembly, net, actuation and design note text sizes; only the first failure is reported and
    ''' focused.
    ''' </summary>
    Private Function ValidateListsData() As Boolean

        ' A text size must be strictly positive; zero is refused with the same message as negative
        ' values.
        If ListsCtl1.PartListTextSize.Value <= 0 Then
            MsgBox(CommonFunc.resManager.GetString("TextSizeShouldNotBeZero"), MsgBoxStyle.OkOnly, CommonFunc.msgCaption)
            ListsCtl1.PartListTextSize.Focus()
            Return (False)
        End If

        ' Row and column checks show their own messages and set focus, so only the result is used
        ' here.
        If ValidateRowNumberInListsData() = False Then
            Return (False)
        End If

        If ValidateColumnNumberInListsData() = False Then
            Return (False)
        End If

        If ListsCtl1.PortListTextSize.Value <= 0 Then
            MsgBox(CommonFunc.resManager.GetString("TextSizeShouldNotBeZero"), MsgBoxStyle.OkOnly, CommonFunc.msgCaption)
            ListsCtl1.PortListTextSize.Focus()
            Return (False)
        End If

        If ListsCtl1.HoseAssemblyListTextSize.Value <= 0 Then
            MsgBox(CommonFunc.resManager.GetString("TextSizeShouldNotBeZero"), MsgBoxStyle.OkOnly, CommonFunc.msgCaption)
            ListsCtl1.HoseAssemblyListTextSize.Focus()
            Return (False)
        End If

        If ListsCtl1.NetListTextSize.Value <= 0 Then
            MsgBox(CommonFunc.resManager.GetString("TextSizeShouldNotBeZero"), MsgBoxStyle.OkOnly, CommonFunc.msgCaption)
            ListsCtl1.NetListTextSize.Focus()
            Return (False)
        End If

        If ListsCtl1.ActuationListTextSize.Value <= 0 Then
            MsgBox(CommonFunc.resManager.GetString("TextSizeShouldNotBeZero"), MsgBoxStyle.OkOnly, CommonFunc.msgCaption)
            ListsCtl1.ActuationListTextSize.Focus()
            Return (False)
        End If

        If ListsCtl1.DesignNoteTextSize.Value <= 0 Then
            MsgBox(CommonFunc.resManager.GetString("TextSizeShouldNotBeZero"), MsgBoxStyle.OkOnly, CommonFunc.msgCaption)
            ListsCtl1.DesignNoteTextSize.Focus()
            Return (False)
        End If


        Return (True)

    End Function

    Private Function ValidateERPSettings() As Boolean

        Return (True)
    End Function

    ''' <summary>
    ''' Passes as soon as any one of the six external port shapes is ticked; with none ticked it
    ''' reports the problem and moves the dialog to the first tab and the "ExternalPort" tree node.
    ''' </summary>
    Private Function ValidateExternalPortSettings() As Boolean
        'Checking any external port is selected or not  
        If ExtrnalPortCtl1.chkCircle.Checked = True Then
            Return (True)
        End If

        If ExtrnalPortCtl1.chkOval.Checked = True Then
            Return (True)
        End If

        If ExtrnalPortCtl1.ChkRectangle.Checked = True Then
            Return (True)
        End If

        If ExtrnalPortCtl1.ChkSquare.Checked = True Then
            Return (True)
        End If

        If ExtrnalPortCtl1.ChkDline.Checked = True Then
            Return (True)
        End If

        If ExtrnalPortCtl1.ChkCustom.Checked = True Then
            Return (True)
        End If

        ' Unlike the connection checks, this message uses the form title as its caption.
        MsgBox(CommonFunc.resManager.GetString("NoExternalPortIsSelected"), MsgBoxStyle.OkOnly, Me.Text)
        TabHyDrawOption.SelectedIndex = 0
        TreeAppSetting.SelectedNode = TreeAppSetting.Nodes("ExternalPort")
        Return (False)
    End Function

    ''' <summary>
    ''' Both starting IDs must be non-empty; the comparison is not trimmed, so an ID of only spaces
    ''' passes. A failure opens the second tab and the "ItemId" tree node before focusing the box.
    ''' </summary>
    Private Function ValidateItemIDTabSettings() As Boolean

        If ItemIDCtl1.TxtCompItemID.Text = String.Empty Then
            MsgBox(CommonFunc.resManager.GetString("PleaseEnterTheStartingItemID"), MsgBoxStyle.OkOnly, Me.Text)
            TabHyDrawOption.SelectedIndex = 1
            TreeAppSetting.SelectedNode = TreeAppSetting.Nodes("ItemId")
            ItemIDCtl1.TxtCompItemID.Focus()
            Return (False)
        End If
        If ItemIDCtl1.TxtHoseID.Text = String.Empty Then
            MsgBox(CommonFunc.resManager.GetString("PleaseEnterTheStartingHoseID"), MsgBoxStyle.OkOnly, Me.Text)
            TabHyDrawOption.SelectedIndex = 1
            TreeAppSetting.SelectedNode = TreeAppSetting.Nodes("ItemId")
            ItemIDCtl1.TxtHoseID.Focus()
            Return (False)

        End If
        Return (True)
    End Function

#End Region

#Region " Save Setting Methods "

    ''' <summary>
    ''' Copies each panel's values into oConfig or the panels' own stores, then writes oConfig to
    ''' the active document in the last step, so any new setting must be applied before that final
    ''' call to be persisted with the drawing.
    ''' </summary>
    Private Sub SaveSettings()

        ListsCtl1.SaveListsSettings()


        SaveMiscellaneousSettings()

        ' SaveTitleBlock runs before SaveUnits, so the unit it branches on is whatever oConfig
        ' held when it is called.
        SaveTitleBlock()

        SaveUnits()

        SaveItemIDTabSettings()


        SaveConnectionLineData()

        SavePortsettings()

        DataPathCtl1.SaveDataPath()

        SaveConnectionSettings()

        SaveERPSettings()

        SaveGaugePortSettings()

        SaveDisplaySettings()

        SaveBalloonTabSettings()

        SaveSearchCriteriaSettings()

        MdToolsLibraryCtl1.SaveMDToolPath()

        ' Persists the whole configuration object to acDoc; everything set by the calls above
        ' reaches the drawing through this one call.
        Call HyDrawCAD2024_Utility.CUtility.SaveData(oConfig, acDoc)

    End Sub

    ' Miscellaneous Tab Save Settings

    Public Sub SaveMiscellaneousSettings()
        ' Any exception ends the method with a message, so fields after the failing line keep their
        ' previous oConfig values.
        Try
            ' ColorTranslator.ToOle turns the button's back colour into an OLE colour integer for
            ' storage.
            oConfig.EnvelopeLineColor = System.Drawing.ColorTranslator.ToOle(MiscDocClt1.ButtEnvelopeColor.BackColor)
            oConfig.EnvelopeLineType = MiscDocClt1.ComEnvelopeLineType.Text
            oConfig.EnvelopeLineLayer = MiscDocClt1.ComEnvelopeLayer.Text
            ' A scale that does not parse as a number falls back to 1 instead of raising an error.
            If IsNumeric(MiscDocClt1.TxtEnvelopeLineTypeScale.Text.Trim) = True Then
                oConfig.EnvelopeLineTypeScale = CDbl(MiscDocClt1.TxtEnvelopeLineTypeScale.Text.Trim)
            Else
                oConfig.EnvelopeLineTypeScale = 1
            End If


            ' The combo's selected index is used as a position into LineWeightMetric, so the order
            ' of combo items must match that table; an index of -1 (nothing selected) would throw
            ' and skip the rest of the method.
            oConfig.EnvelopeLineWeight = CDbl(LineWeightMetric(MiscDocClt1.ComboEnvLweight.SelectedIndex))
            ' The stored flag is the negation of the checkbox, whereas SetSymbolColor below
            ' receives the checkbox value unchanged.
            oConfig.ChangeSymbolColor = Not MiscDocClt1.chkChangeSymbolColor.Checked
            oConfig.PropertyManagerLoadAtStartup = MiscAppCtl1.ChkPropertyLoadbehavior.Checked
            oConfig.ExplorerLoadAtStartup = MiscAppCtl1.ChkExplorerLoadbehavior.Checked
            oConfig.ISOElementLoadAtStartup = MiscAppCtl1.ChkISOElementLoad.Checked
            oConfig.UseCommandLine = MiscAppCtl1.ChkCommandLine.Checked
            ' Text sizes are saved only into the unit family picked on UnitsCtl1; the other
            ' family's values stay as they were.
            If UnitsCtl1.RadImperial.Checked Then
                oConfig.ItemNoTextSizeIN = Convert.ToDouble(MiscDocClt1.NumericItemID.Text)
                oConfig.DisplayTextSizeIN = Convert.ToDouble(MiscDocClt1.NumericDisplayProp.Text)
                oConfig.SolenoidTextSizeIN = Convert.ToDouble(MiscDocClt1.NumericSolTextProp.Text)
            Else
                oConfig.ItemNoTextSizeMM = Convert.ToDouble(MiscDocClt1.NumericItemID.Text)
                oConfig.DisplayTextSizeMM = Convert.ToDouble(MiscDocClt1.NumericDisplayProp.Text)
                oConfig.SolenoidTextSizeMM = Convert.ToDouble(MiscDocClt1.NumericSolTextProp.Text)
            End If

            ' Exactly one of the two solenoid layers is passed True: the US style passes False for
            ' "ISO_TEX_DES_EU" and True for "ISO_TEX_DES_US", and the European style swaps them.
            If MiscDocClt1.RadUs.Checked = True Then

                oConfig.SolinoidNamingStyle = HyDrawCAD2024_Utility.Settings.EnumSolenoidNamingStyle.kus
                ChangeSolinoidLayer("ISO_TEX_DES_EU", False)
                ChangeSolinoidLayer("ISO_TEX_DES_US", True)
            Else

                oConfig.SolinoidNamingStyle = HyDrawCAD2024_Utility.Settings.EnumSolenoidNamingStyle.kEurope
                ChangeSolinoidLayer("ISO_TEX_DES_EU", True)
                ChangeSolinoidLayer("ISO_TEX_DES_US", False)
            End If

            ' Applied to the drawing right away, not deferred to SaveData.
            Call SetSymbolColor(MiscDocClt1.chkChangeSymbolColor.Checked)
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, CommonFunc.msgCaption)
        End Try


    End Sub

    ''' <summary>
    ''' Creates a LayerSettings helper and applies the coloured or non-coloured symbol scheme to
    ''' acDoc depending on IsColor.
    ''' </summary>
    Private Sub SetSymbolColor(ByVal IsColor As Boolean)

        Dim oLayer As HyDrawCAD2024_Utility.LayerSettings
        oLayer = New HyDrawCAD2024_Utility.LayerSettings
        If IsColor = True Then
            oLayer.ChangeSymbolTOColor(acDoc)
        Else
            oLayer.ChangeSymbolToNonColor(acDoc)
        End If

    End Sub

    ''' <summary>
    ''' Maps each of the four balloon pickers (component, subsystem, accessory, hose) to an
    ''' EnumBalloonType. If no radio button in a group is checked, that balloon type in oConfig is
    ''' left unchanged.
    ''' </summary>
    Private Sub SaveBalloonTabSettings()
        Try

            If BallloonCtl1.CompBalloonCtrl.RbtnCircle.Checked = True Then
                oConfig.BalloonType = EnumBalloonType.kCircle

            ElseIf BallloonCtl1.CompBalloonCtrl.RbtnOval.Checked = True Then


                oConfig.BalloonType = EnumBalloonType.kOval


            ElseIf BallloonCtl1.CompBalloonCtrl.RbtnRectangle.Checked = True Then


                oConfig.BalloonType = EnumBalloonType.kRectangle


            ElseIf BallloonCtl1.CompBalloonCtrl.RbtnRoundedRectangle.Checked = True Then


                oConfig.BalloonType = EnumBalloonType.kRoundedRectangle


            ElseIf BallloonCtl1.CompBalloonCtrl.RbtnHexagon.Checked = True Then


                oConfig.BalloonType = EnumBalloonType.kHexagon


            ElseIf BallloonCtl1.CompBalloonCtrl.RbtnNone.Checked = True Then
                oConfig.BalloonType = EnumBalloonType.kNone


            End If

            If BallloonCtl1.SubSystemBalloonCtrl.RbtnCircle.Checked = True Then

                oConfig.SubSystemBalloonType = EnumBalloonType.kCircle

            ElseIf BallloonCtl1.SubSystemBalloonCtrl.RbtnOval.Checked = True Then

                oConfig.SubSystemBalloonType = EnumBalloonType.kOval

            ElseIf BallloonCtl1.SubSystemBalloonCtrl.RbtnRectangle.Checked = True Then


                oConfig.SubSystemBalloonType = EnumBalloonType.kRectangle

            ElseIf BallloonCtl1.SubSystemBalloonCtrl.RbtnRoundedRectangle.Checked = True Then


                oConfig.SubSystemBalloonType = EnumBalloonType.kRoundedRectangle

            ElseIf BallloonCtl1.SubSystemBalloonCtrl.RbtnHexagon.Checked = True Then


                oConfig.SubSystemBalloonType = EnumBalloonType.kHexagon

            ElseIf BallloonCtl1.SubSystemBalloonCtrl.RbtnNone.Checked = True Then
                oConfig.SubSystemBalloonType = EnumBalloonType.kNone
            End If
            If BallloonCtl1.AccessoryBalloonCtrl.RbtnCircle.Checked = True Then

                oConfig.AccessoryBalloonType = EnumBalloonType.kCircle
            ElseIf BallloonCtl1.AccessoryBalloonCtrl.RbtnOval.Checked = True Then

                oConfig.AccessoryBalloonType = EnumBalloonType.kOval

            ElseIf BallloonCtl1.AccessoryBalloonCtrl.RbtnRectangle.Checked = True Then


                oConfig.AccessoryBalloonType = EnumBalloonType.kRectangle
            ElseIf BallloonCtl1.AccessoryBalloonCtrl.RbtnRoundedRectangle.Checked = True Then

                oConfig.AccessoryBalloonType = EnumBalloonType.kRoundedRectangle
            ElseIf BallloonCtl1.AccessoryBalloonCtrl.RbtnHexagon.Checked = True Then


                oConfig.AccessoryBalloonType = EnumBalloonType.kHexagon
            ElseIf BallloonCtl1.AccessoryBalloonCtrl.RbtnNone.Checked = True Then
                oConfig.AccessoryBalloonType = EnumBalloonType.kNone
            End If

            If BallloonCtl1.HoseBalloonCtrl.RbtnCircle.Checked = True Then

                oConfig.HoseBalloonType = EnumBalloonType.kCircle
            ElseIf BallloonCtl1.HoseBalloonCtrl.RbtnOval.Checked = True Then

                oConfig.HoseBalloonType = EnumBalloonType.kOval

            ElseIf BallloonCtl1.HoseBalloonCtrl.RbtnRectangle.Checked = True Then


                oConfig.HoseBalloonType = EnumBalloonType.kRectangle
            ElseIf BallloonCtl1.HoseBalloonCtrl.RbtnRoundedRectangle.Checked = True Then


                oConfig.HoseBalloonType = EnumBalloonType.kRoundedRectangle
            ElseIf BallloonCtl1.HoseBalloonCtrl.RbtnHexagon.Checked = True Then


                oConfig.HoseBalloonType = EnumBalloonType.kHexagon
            ElseIf BallloonCtl1.HoseBalloonCtrl.RbtnNone.Checked = True Then
                oConfig.HoseBalloonType = EnumBalloonType.kNone

            End If
            ' The stored Portballoon value is the inverse of the checkbox: ticked saves False,
            ' unticked saves True.
            If BallloonCtl1.ChkPortBalloons.Checked = True Then

                oConfig.Portballoon = False
            Else

                oConfig.Portballoon = True
            End If

        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Collects the authentication and proxy flags plus trimmed host, port, user name and password,
    ''' and hands them to CUtility.SaveConnectionSettings; these values go through that call, not
    ''' through oConfig.
    ''' </summary>
    Private Sub SaveConnectionSettings()


        Try

            Dim chkTC As Boolean
            Dim chkTp As Boolean
            Dim chkTHost As String = String.Empty
            Dim chkTport As String = String.Empty
            Dim chkTUname As String = String.Empty
            Dim chkTPwd As String = String.Empty
            ' The If/Else blocks simply copy the checkbox and radio states into the two Boolean
            ' arguments.
            If InternetSettingCtl1.ChkAuth.Checked = True Then

                chkTC = True
            Else
                chkTC = False
            End If
            If InternetSettingCtl1.RadProxy.Checked = True Then
                chkTp = True

            Else
                chkTp = False
            End If

            chkTHost = InternetSettingCtl1.TxtHost.Text.Trim()
            chkTport = InternetSettingCtl1.TxtPort.Text.Trim()
            chkTUname = InternetSettingCtl1.TxtUserName.Text.Trim()
            chkTPwd = InternetSettingCtl1.TxtPwd.Text.Trim()
            Dim oUtility As HyDrawCAD2024_Utility.CUtility

            oUtility = New HyDrawCAD2024_Utility.CUtility
            oUtility.SaveConnectionSettings(chkTC, chkTp, chkTHost, chkTport, chkTUname, chkTPwd)
            oUtility = Nothing

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Title and border names are only overwritten when the box holds more than spaces, so clearing
    ''' them keeps the previous names; the path is always overwritten, even with an empty string.
    ''' </summary>
    Private Sub SaveTitleBlock()
        Try


            If DrawingTemplateCtl1.TxtTitleName.Text.Trim() <> "" Then
                oConfig.TitleBlockName = DrawingTemplateCtl1.TxtTitleName.Text
            End If

            If DrawingTemplateCtl1.TxtBoderName.Text.Trim() <> "" Then

                oConfig.TitleBoderName = DrawingTemplateCtl1.TxtBoderName.Text
            End If

            oConfig.TitleBlockPath = DrawingTemplateCtl1.TxtPath.Text

            ' Branches on the unit already stored in oConfig rather than on UnitsCtl1, so the grid
            ' text goes to the inch or millimetre title size slot for that unit.
            If oConfig.DrawingUnit = EnumUnitType.Inches Then
                oConfig.TitleInchSize = DrawingTemplateCtl1.GetSttringFromDatagrid()
            Else
                oConfig.TitleMMSize = DrawingTemplateCtl1.GetSttringFromDatagrid()
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Copies the ERP path from the application settings, and sets search-by-model-code from the
    ''' two radio buttons; if neither is checked the previous choice is kept.
    ''' </summary>
    Private Sub SaveERPSettings()
        Try


            oUtility.ERPPath = My.Settings.LocalERPPath


            If SearchCriteriaCtl1.RadModelCode.Checked Then

                oUtility.ERPSearchUsingModelCode = True

            ElseIf SearchCriteriaCtl1.RadPartNo.Checked Then
                oUtility.ERPSearchUsingModelCode = False
            End If

        Catch ex As Exception
        End Try


    End Sub

    ''' <summary>
    ''' The two distances go to the IN or MM fields according to the unit radio button; CDbl throws
    ''' on non-numeric text, which shows a message and skips the rest of this method, including the
    ''' gauge prefix, type, size and shape names.
    ''' </summary>
    Private Sub SaveGaugePortSettings()
        Try
            If UnitsCtl1.RadImperial.Checked Then

                oConfig.PortDistanceIN = CDbl(GaugePortCtl1.TxtDstfrmPort.Text)
                oConfig.ConnectionDistanceIN = CDbl(GaugePortCtl1.TxtConnDist.Text)
            Else


                oConfig.PortDistanceMM = CDbl(GaugePortCtl1.TxtDstfrmPort.Text)
                oConfig.ConnectionDistanceMM = CDbl(GaugePortCtl1.TxtConnDist.Text)
            End If

            oConfig.GaugePortPrefix = GaugePortCtl1.TxtGaugePrefix.Text
            oConfig.GaugePortType = GaugePortCtl1.cmbGaugePortType.Text
            oConfig.GaugePortSize = GaugePortCtl1.cmbGaugePortSize.Text
            ' The selected shape name is read from each heading button's Tag; a Tag of Nothing
            ' makes Contains throw, ending the method.
            Dim OpenPortName As String = GaugePortCtl1.OpenPortUserControl.BtnHeading.Tag
            Dim ClosePortName As String = GaugePortCtl1.ClosePortUserControl.BtnHeading.Tag
            ' If the Tag holds a .gif file name it is reduced to the bare name, e.g.
            ' "C:\Shapes\OpenPort.gif" becomes "OpenPort"; the test is case-sensitive, so ".GIF"
            ' is kept as is.
            If OpenPortName.Contains(".gif") Then
                OpenPortName = System.IO.Path.GetFileNameWithoutExtension(OpenPortName)
            End If
            If ClosePortName.Contains(".gif") Then
                ClosePortName = System.IO.Path.GetFileNameWithoutExtension(ClosePortName)
            End If
            oConfig.GaugeOpenPortShapeName = OpenPortName
            oConfig.GaugeClosePortShapeName = ClosePortName
        Catch ex As InvalidCastException
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, CommonFunc.msgCaption)
        Catch ex As Exception
        End Try

    End Sub


#End Region


End Class

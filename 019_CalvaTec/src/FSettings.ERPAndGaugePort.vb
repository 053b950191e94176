Imports System.IO
Imports System.Xml.Serialization
Imports TalvaBex
Imports HyDrawCAD2024_Utility.Settings

Partial Class FSettings
    Inherits System.Windows.Forms.Form

    Private Sub DataGridViewUnit_CellValueChanged(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles DataGridViewUnit.CellValueChanged
        ' Before IsCompledLoaded is set, value changes are ignored, so loading rows does not
        ' rebuild the unit lists.
        If IsCompledLoaded Then
            ' Reads the option just chosen in column 1; it is only acted on when the edited column
            ' is 1.
            Dim optName As String = DataGridViewUnit.Rows(e.RowIndex).Cells(1).Value
            If e.ColumnIndex = 1 Then
                Dim UnitCombo As DataGridViewComboBoxCell = DataGridViewUnit.Rows(e.RowIndex).Cells(2)
                ' The Tag of the column 2 cell remembers which option was removed last time, so
                ' that option can be offered again. Example: the Tag holds "inch" and the user
                ' picks "mm" in column 1. "inch" is added back, "mm" is removed and the Tag
                ' becomes "mm". Column 1 and column 2 therefore never offer the same option.
                If DataGridViewUnit.Rows(e.RowIndex).Cells(2).Tag <> "" Then
                    UnitCombo.Items.Add(DataGridViewUnit.Rows(e.RowIndex).Cells(2).Tag)
                End If
                UnitCombo.Items.Remove(optName)
                DataGridViewUnit.Rows(e.RowIndex).Cells(2).Tag = optName
                ' Sorting after the add and remove keeps the list in a stable order, so Items(0)
                ' below is the first option alphabetically.
                UnitCombo.Sorted = True
                ' If column 2 still shows the option now chosen in column 1, it is switched to the
                ' first remaining item so the two columns cannot match; this needs at least one
                ' item left in the list.
                If DataGridViewUnit.Rows(e.RowIndex).Cells(2).Value = optName Then
                    DataGridViewUnit.Rows(e.RowIndex).Cells(2).Value = UnitCombo.Items(0)
                End If


                ' Asks the grid to redraw the edited cell after the combo items and Tag have
                ' changed.
                DataGridViewUnit.UpdateCellValue(e.ColumnIndex, e.RowIndex)

            End If
        End If

    End Sub


    Private Sub FSettings_Shown(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Shown
        ' Runs on Shown rather than Load so the form has its final size when it is placed on the
        ' screen.
        HyDrawCAD2024_Utility.CUtility.GetFormLocationAsPerScreen(Me)
    End Sub

    Private Sub LoadERPSettings()
        Try
            Dim exMes As String = String.Empty

            ' Offline mode checks the local radio button and fills only the local path box; online
            ' mode checks the ERP radio button and fills only the URL box, so the other box keeps
            ' its designer text.
            If oUtility.ERPIsOnline = False Then
                ERPSettingsCtl1.RadMyLocal.Checked = True
                ERPSettingsCtl1.TxtLocalERPPath.Text = oUtility.ERPPath
            Else
                ERPSettingsCtl1.RadERP.Checked = True
                ERPSettingsCtl1.TxtERPPath.Text = oUtility.ERPOnlinePath

            End If


            If oUtility.ERPSearchUsingModelCode = True Then
                ERPSettingsCtl1.RadModelCode.Checked = True
            Else
                ERPSettingsCtl1.RadPartNo.Checked = True
            End If

        Catch ex As Exception
        End Try
    End Sub

    Private Sub SaveERPSettings()
        ' The mode flag is always saved from the radio buttons. A path is saved only when its box
        ' is not blank, so clearing the box keeps the path stored before.
        If ERPSettingsCtl1.RadMyLocal.Checked Then
            oUtility.ERPIsOnline = False

            If ERPSettingsCtl1.TxtLocalERPPath.Text.Trim() <> "" Then
                oUtility.ERPPath = ERPSettingsCtl1.TxtLocalERPPath.Text
            End If

        ElseIf ERPSettingsCtl1.RadERP.Checked Then
            oUtility.ERPIsOnline = True

            If ERPSettingsCtl1.TxtERPPath.Text.Trim() <> "" Then
                oUtility.ERPOnlinePath = ERPSettingsCtl1.TxtERPPath.Text
            End If

        End If

        ' If neither search radio button is checked, ERPSearchUsingModelCode keeps its earlier
        ' value.
        If ERPSettingsCtl1.RadModelCode.Checked Then
            oUtility.ERPSearchUsingModelCode = True

        ElseIf ERPSettingsCtl1.RadPartNo.Checked Then
            oUtility.ERPSearchUsingModelCode = False

        End If

    End Sub

    Private Function ValidateERPSettings() As Boolean
        ' Only online mode with a non-blank URL is checked; a blank URL and the local mode both
        ' pass.
        If ERPSettingsCtl1.RadMyLocal.Checked Then
            If ERPSettingsCtl1.TxtLocalERPPath.Text.Trim() <> "" Then

            End If
        ElseIf ERPSettingsCtl1.RadERP.Checked Then

            If ERPSettingsCtl1.TxtERPPath.Text.Trim() <> "" Then
                If CheckValidURL(ERPSettingsCtl1.TxtERPPath.Text.Trim()) = False Then
                    ' On a URL that CheckValidURL rejects, the user is told, the ERP tab (index
                    ' 11) is shown and the URL box gets focus. Exit Function then returns the
                    ' Boolean default, False.
                    MsgBox(resManager.GetString("EnterValidERPURLpath"), , msgCaption)
                    TabSettings.SelectedIndex = 11
                    ERPSettingsCtl1.TxtERPPath.Focus()
                    Exit Function
                End If
            End If
        End If


        Return True
    End Function

    Private Sub SaveConfigFile(ByVal PropList As ERPPropertiesList)
        Try

            ' The output file is My.Settings.XMLPath. StreamWriter replaces any existing file
            ' there with the serialized ERPPropertiesList.
            Dim FN As String = My.Settings.XMLPath

            Dim oSer As New XmlSerializer(GetType(ERPPropertiesList))
            Dim oWri As StreamWriter = New StreamWriter(FN)

            oSer.Serialize(oWri, PropList)
            oWri.Close()
            oWri = Nothing
        Catch ex As Exception
            ' Any serialization or file error is shown to the user with the exception text and not
            ' passed on to the caller.
            MsgBox("Error! " & ex.Message)
        End Try
    End Sub

    Public Function CheckValidURL(ByVal path As String) As Boolean
        Dim ci As New Globalization.CultureInfo("en-US")
        ' A single colon or ":/" is widened to "://" so that the split below can find the scheme.
        If Not path.Contains("://") Then
            If path.Contains(":/") Then
                path = path.Replace(":/", "://")
            ElseIf path.Contains(":") Then
                path = path.Replace(":", "://")
            End If
        End If
        If path.Contains("://") Then
            Dim tmp() As String = path.Split((":").ToCharArray)
            If tmp(0).ToUpper(ci) <> "http".ToUpper(ci) And tmp(0).ToUpper(ci) <> "https".ToUpper(ci) Then
                path = "http://" & path.Substring(path.IndexOf("://") + 3)
            End If
        Else
            path = "http://" & path
        End If
        path = path.Replace("\", "/")
        Try
            ' The Uri constructor is the only real test: if it throws, the address is rejected.
            Dim parsedUri As New Uri(path)
        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function

    Private Sub LoadGaugePortSettings()
        ' The control gets the configuration object first, and its port type and image lists are
        ' filled before any selection. The SelectedItem and SelectedIndex calls below need those
        ' items to exist.
        GaugePortCtl1.oUtility = oConfig
        GaugePortCtl1.PopulatePortTypeList()
        GaugePortCtl1.PopulateGaugePortImage()

        ' The distance boxes show the inch or millimetre values according to the drawing unit, and
        ' both unit labels are set to match.
        If oConfig.DrawingUnit = EnumUnitType.IN Then
            GaugePortCtl1.TxtDstfrmPort.Text = CStr(oConfig.PortDistanceIN)
            GaugePortCtl1.TxtConnDist.Text = CStr(oConfig.ConnectionDistanceIN)
            GaugePortCtl1.LblUnitDstFrmPort.Text = "inch"
            GaugePortCtl1.LblUnitConnDst.Text = "inch"

        Else
            GaugePortCtl1.TxtDstfrmPort.Text = CStr(oConfig.PortDistanceMM)
            GaugePortCtl1.TxtConnDist.Text = CStr(oConfig.ConnectionDistanceMM)
            GaugePortCtl1.LblUnitDstFrmPort.Text = "mm"
            GaugePortCtl1.LblUnitConnDst.Text = "mm"

        End If
        GaugePortCtl1.TxtGaugePrefix.Text = oConfig.GaugePortPrefix
        ' A saved type that is empty or not in the list falls back to the first entry; index 0
        ' requires the list to have at least one item.
        If oConfig.GaugePortType <> String.Empty Then
            If GaugePortCtl1.cmbGaugePortType.Items.Contains(oConfig.GaugePortType) Then
                GaugePortCtl1.cmbGaugePortType.SelectedItem = oConfig.GaugePortType
            Else
                GaugePortCtl1.cmbGaugePortType.SelectedIndex = 0
            End If
        Else
            GaugePortCtl1.cmbGaugePortType.SelectedIndex = 0
        End If
        ' The port size uses the same fallback as the type: an empty or unknown saved size selects
        ' the first entry.
        If oConfig.GaugePortSize <> String.Empty Then
            If GaugePortCtl1.cmbGaugePortSize.Items.Contains(oConfig.GaugePortSize) Then
                GaugePortCtl1.cmbGaugePortSize.SelectedItem = oConfig.GaugePortSize
            Else
                GaugePortCtl1.cmbGaugePortSize.SelectedIndex = 0
            End If

        Else
            GaugePortCtl1.cmbGaugePortSize.SelectedIndex = 0
        End If

        ' The open and closed port shapes are selected by value, so they depend on the data source
        ' the control set up in PopulateGaugePortImage.
        GaugePortCtl1.CmbOpenPort.SelectedValue = oConfig.GaugeOpenPortShapeName
        GaugePortCtl1.CmbClosePort.SelectedValue = oConfig.GaugeClosePortShapeName
    End Sub

    Private Sub SaveGaugePortSettings()

        ' The inch or millimetre fields are chosen by the RadImperial button, while
        ' LoadGaugePortSettings chooses by oConfig.DrawingUnit. Only the fields for the chosen
        ' unit are overwritten with the box text.
        If RadImperial.Checked Then
            oConfig.PortDistanceIN = GaugePortCtl1.TxtDstfrmPort.Text
            oConfig.ConnectionDistanceIN = GaugePortCtl1.TxtConnDist.Text
        Else
            oConfig.PortDistanceMM = GaugePortCtl1.TxtDstfrmPort.Text
            oConfig.ConnectionDistanceMM = GaugePortCtl1.TxtConnDist.Text
        End If

        oConfig.GaugePortPrefix = Me.GaugePortCtl1.TxtGaugePrefix.Text
        ' Type and size are saved from the combo text, and the port shapes from SelectedValue,
        ' matching how LoadGaugePortSettings restores them.
        oConfig.GaugePortType = GaugePortCtl1.cmbGaugePortType.Text
        oConfig.GaugePortSize = GaugePortCtl1.cmbGaugePortSize.Text
        oConfig.GaugeOpenPortShapeName = GaugePortCtl1.CmbOpenPort.SelectedValue
        oConfig.GaugeClosePortShapeName = GaugePortCtl1.CmbClosePort.SelectedValue
    End Sub

    Private Function ValidateListsData() As Boolean

        ' The six list text sizes are checked in a fixed order. The first one that is zero or
        ' negative shows the message, takes the focus and ends the check with False. Unlike the
        ' other validators, this one does not switch tabs.
        If Me.ListsCtl1.PartListTextSize.Value <= 0 Then
            MsgBox(resManager.GetString("TextSizeShouldNotBeZero"), , msgCaption)
            ListsCtl1.PartListTextSize.Focus()
            Return False

        End If

        If Me.ListsCtl1.PortListTextSize.Value <= 0 Then
            MsgBox(resManager.GetString("TextSizeShouldNotBeZero"), , msgCaption)
            ListsCtl1.PortListTextSize.Focus()
            Return False
        End If

        If Me.ListsCtl1.HoseListTextSize.Value <= 0 Then
            MsgBox(resManager.GetString("TextSizeShouldNotBeZero"), , msgCaption)
            ListsCtl1.HoseListTextSize.Focus()
            Return False
        End If

        If Me.ListsCtl1.NetListTextSize.Value <= 0 Then
            MsgBox(resManager.GetString("TextSizeShouldNotBeZero"), , msgCaption)
            ListsCtl1.NetListTextSize.Focus()
            Return False
        End If

        If Me.ListsCtl1.ActuationListTextSize.Value <= 0 Then
            MsgBox(resManager.GetString("TextSizeShouldNotBeZero"), , msgCaption)
            ListsCtl1.ActuationListTextSize.Focus()
            Return False
        End If

        If Me.ListsCtl1.DesignNoteTextSize.Value <= 0 Then
            MsgBox(resManager.GetString("TextSizeShouldNotBeZero"), , msgCaption)
            Me.ListsCtl1.DesignNoteTextSize.Focus()
            Return False
        End If

        Return True


    End Function

    ''' <summary>
    ''' Cancelling Validating when the component item ID is blank keeps the focus in that box until
    ''' a value is entered.
    ''' </summary>
    Private Sub ItemIDCtl1_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
        If Me.ItemIDCtl1.TxtCompItemID.Text = String.Empty Then
            e.Cancel = True
        End If
    End Sub

    Private Sub FSettings_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Click
        ' Clicking the form background moves focus to OK, so the control being edited loses focus
        ' and its Validating event runs.
        ButtOK.Focus()
    End Sub

    Private Function ValidateItemIDTabSettings() As Boolean

        ' The component ID is checked before the hose ID, so only the first blank box is reported.
        ' Both cases show the item ID tab (index 2) and focus the blank box.
        If ItemIDCtl1.TxtCompItemID.Text = String.Empty Then
            MsgBox(resManager.GetString("PleaseEnterTheStartingItemID"), , Me.Text)
            TabSettings.SelectedIndex = 2
            ItemIDCtl1.TxtCompItemID.Focus()
            Return False
        ElseIf ItemIDCtl1.TxtHoseID.Text = String.Empty Then
            MsgBox(resManager.GetString("PleaseEnterTheStartingHoseID"), , Me.Text)
            TabSettings.SelectedIndex = 2
            ItemIDCtl1.TxtHoseID.Focus()
            Return False
        Else
            Return True
        End If
    End Function

    Private Function ValidateExternalPortSettings() As Boolean
        ' Passes as soon as any one of the six external port shape boxes is checked. If none is
        ' checked, the user is told, the external port tab (index 4) is shown and the result is
        ' False.
        If ExtrnalPortCtl1.chkCircle.Checked Then
            Return True
        ElseIf ExtrnalPortCtl1.chkOval.Checked Then

            Return True
        ElseIf ExtrnalPortCtl1.ChkRectangle.Checked Then

            Return True
        ElseIf ExtrnalPortCtl1.ChkSquare.Checked Then

            Return True
        ElseIf ExtrnalPortCtl1.ChkDline.Checked Then

            Return True
        ElseIf ExtrnalPortCtl1.ChkCustom.Checked Then

            Return True
        Else
            MsgBox(resManager.GetString("NoExternalPortIsSelected"), , Me.Text)
            TabSettings.SelectedIndex = 4

            Return False
        End If
    End Function

    Private Sub BtnReset_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnReset.Click
        ' The grids must be cleared first. LoadDisplayFormat writes to Rows(count) starting at 0,
        ' so leftover rows would be overwritten instead of new rows being filled.
        CompDataGridView.Rows.Clear()
        PortDataGridView.Rows.Clear()
        ConnDataGridView.Rows.Clear()
        LoadDisplayFormat()
    End Sub
    Private Sub LoadDisplayFormat()
        ' Three data objects each give a table of display properties. For every table row, one
        ' grid row is added: the text from column 2 is shown, the value from column 1 is kept in
        ' the cell Tag, and the check cell is set to 1, so every property starts selected.
        Dim CompData As New TalvaBex.ComponentData
        Dim PortData As New TalvaBex.ExternalPortData
        Dim ConnData As New TalvaBex.ConnectionLineData
        Dim CompDispData As System.Data.DataTable = Nothing
        Dim PortDispData As System.Data.DataTable = Nothing
        Dim ConnDispData As System.Data.DataTable = Nothing
        ' These calls run before the Try, so an exception here skips the Finally and the Dispose
        ' calls.
        CompDispData = CompData.GetDisplayProperties
        PortDispData = PortData.GetDisplayProperties
        ConnDispData = ConnData.GetConnectionDisplayProperties
        Try
            If Not CompDispData Is Nothing Then
                For count As Integer = 0 To CompDispData.Rows.Count - 1
                    CompDataGridView.Rows.Add()
                    CompDataGridView.Rows(count).Cells(0).Value = CompDispData.Rows(count).Item(2)
                    CompDataGridView.Rows(count).Cells(0).Tag = CompDispData.Rows(count).Item(1)
                    CompDataGridView.Rows(count).Cells(1).Value = 1
                Next
            End If
            If Not PortDispData Is Nothing Then
                For count As Integer = 0 To PortDispData.Rows.Count - 1
                    PortDataGridView.Rows.Add()
                    PortDataGridView.Rows(count).Cells(0).Value = PortDispData.Rows(count).Item(2)
                    PortDataGridView.Rows(count).Cells(0).Tag = PortDispData.Rows(count).Item(1)
                    PortDataGridView.Rows(count).Cells(1).Value = 1
                Next
            End If
            If Not ConnDispData Is Nothing Then
                For count As Integer = 0 To ConnDispData.Rows.Count - 1
                    ConnDataGridView.Rows.Add()
                    ConnDataGridView.Rows(count).Cells(0).Value = ConnDispData.Rows(count).Item(2)
                    ConnDataGridView.Rows(count).Cells(0).Tag = ConnDispData.Rows(count).Item(1)
                    ConnDataGridView.Rows(count).Cells(1).Value = 1
                Next
            End If
        Catch ex As Exception
        Finally
            ' The data objects are disposed after filling, whether it succeeded or not.
            CompData.Dispose()
            ConnData.Dispose()
            PortData.Dispose()
        End Try
    End Sub

    Private Sub BtnSelectDispProp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnSelectDispProp.Click
        ' The button Tag holds the value to apply, 1 or 0, and it is written into the check cell
        ' of every row in all three grids.
        For count As Integer = 0 To CompDataGridView.Rows.Count - 1
            CompDataGridView.Rows(count).Cells(1).Value = CInt(BtnSelectDispProp.Tag)
        Next
        For count As Integer = 0 To PortDataGridView.Rows.Count - 1
            PortDataGridView.Rows(count).Cells(1).Value = CInt(BtnSelectDispProp.Tag)
        Next
        For count As Integer = 0 To ConnDataGridView.Rows.Count - 1
            ConnDataGridView.Rows(count).Cells(1).Value = CInt(BtnSelectDispProp.Tag)
        Next
        ' After applying, the Tag flips and the caption names the next action. After applying 1
        ' (all selected), the Tag becomes 0 and the caption reads "None"; the next click clears
        ' every box.
        If BtnSelectDispProp.Tag = 1 Then
            BtnSelectDispProp.Tag = 0
            BtnSelectDispProp.Text = resManager.GetString("None")
        Else
            BtnSelectDispProp.Tag = 1
            BtnSelectDispProp.Text = resManager.GetString("SelectAll")
        End If
    End Sub
    Private Sub TitleBlockBrowse_Click(ByVal sender As Object, ByVal e As EventArgs) Handles TitleBlockBrowse.Click
        FolderBrowserDialog1.Description = resManager.GetString("SelectTitleBlockFolderPath")
        ' The folder dialog opens at the current path when there is one, and it cannot create new
        ' folders.
        If TxtPath.Text <> String.Empty Then
            Me.FolderBrowserDialog1.SelectedPath = TxtPath.Text
        End If
        FolderBrowserDialog1.ShowNewFolderButton = False
        Dim res As System.Windows.Forms.DialogResult = FolderBrowserDialog1.ShowDialog(Me)
        ' Any result other than Cancel is taken as a choice.
        If res <> System.Windows.Forms.DialogResult.Cancel Then
            ' The box is blanked before the new path is set, so TextChanged runs even when the
            ' same folder is picked again.
            TxtPath.Text = String.Empty
            TxtPath.Text = FolderBrowserDialog1.SelectedPath

        End If
    End Sub
    Private Sub PopulateDataGrid()
        ' The five paper size rows are created only once; later calls just relabel and refill
        ' them.
        If DGVTitleSize.Rows.Count = 0 Then
            DGVTitleSize.Rows.Add()
            DGVTitleSize.Rows.Add()
            DGVTitleSize.Rows.Add()
            DGVTitleSize.Rows.Add()
            DGVTitleSize.Rows.Add()
        End If
        ' The row labels follow the drawing unit: metric sheets A0 to A4 for millimetres, and
        ' letter sizes A to E otherwise.
        If oConfig.DrawingUnit = EnumUnitType.mm Then
            DGVTitleSize.Rows(0).Cells(0).Value = "A0"
            DGVTitleSize.Rows(1).Cells(0).Value = "A1"
            DGVTitleSize.Rows(2).Cells(0).Value = "A2"
            DGVTitleSize.Rows(3).Cells(0).Value = "A3"
            DGVTitleSize.Rows(4).Cells(0).Value = "A4"
        Else
            DGVTitleSize.Rows(0).Cells(0).Value = "A"
            DGVTitleSize.Rows(1).Cells(0).Value = "B"
            DGVTitleSize.Rows(2).Cells(0).Value = "C"
            DGVTitleSize.Rows(3).Cells(0).Value = "D"
            DGVTitleSize.Rows(4).Cells(0).Value = "E"
        End If

        ' If the folder does not exist, the file list and the template cells are left as they
        ' were.
        If System.IO.Directory.Exists(TxtPath.Text.Trim()) Then
            If TxtPath.Text.Trim() <> "" Then
                ' The combo column list is rebuilt with the .dwt file names, without their
                ' folders, from the top level of the chosen directory.
                ColumnFileName.Items.Clear()
                Dim dirInfo As DirectoryInfo = New DirectoryInfo(TxtPath.Text)
                If dirInfo Is Nothing Then Exit Sub
                Dim files() As FileInfo = dirInfo.GetFiles("*.dwt")
                If files.Length > 0 Then
                    bool = True
                    For count As Integer = 0 To files.Length - 1
                        ColumnFileName.Items.Add(files(count).Name)
                    Next
                End If
            End If
            ' Both branches blank the template cell of all five rows, so no file name chosen from
            ' an earlier folder stays selected.
            If oConfig.DrawingUnit = EnumUnitType.mm Then
                DGVTitleSize.Rows(0).Cells(1).Value = ""
                DGVTitleSize.Rows(1).Cells(1).Value = ""
                DGVTitleSize.Rows(2).Cells(1).Value = ""
                DGVTitleSize.Rows(3).Cells(1).Value = ""
                DGVTitleSize.Rows(4).Cells(1).Value = ""
            Else
                DGVTitleSize.Rows(0).Cells(1).Value = ""
                DGVTitleSize.Rows(1).Cells(1).Value = ""
                DGVTitleSize.Rows(2).Cells(1).Value = ""
                DGVTitleSize.Rows(3).Cells(1).Value = ""
                DGVTitleSize.Rows(4).Cells(1).Value = ""
            End If
        End If
    End Sub


    Private Sub TxtPath_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TxtPath.TextChanged
        ' PopulateDataGrid rebuilds the rows and file list first, and then the stored title size
        ' string for the current drawing unit is passed to GetValueFromString.
        PopulateDataGrid()

        If oConfig.DrawingUnit = EnumUnitType.IN Then
            GetValueFromString(oConfig.TitleInchSize)
        Else
            GetValueFromString(oConfig.TitleMMSize)
        End If
    End Sub

    Private Sub SaveBalloonTabSettings()
        ' Each of the four balloon controls is mapped the same way: the checked radio button sets
        ' the matching EnumBalloonType. If no button is checked, the stored type is left
        ' unchanged.
        If CompBalloonCtrl.RbtnCircle.Checked = True Then
            oConfig.BalloonType = EnumBalloonType.CIRCLE
        ElseIf CompBalloonCtrl.RbtnOval.Checked = True Then
            oConfig.BalloonType = EnumBalloonType.OVAL
        ElseIf CompBalloonCtrl.RbtnRectangle.Checked = True Then
            oConfig.BalloonType = EnumBalloonType.RECT
        ElseIf CompBalloonCtrl.RbtnRoundedRectangle.Checked = True Then
            oConfig.BalloonType = EnumBalloonType.ROUNDEDRECT
        ElseIf CompBalloonCtrl.RbtnHexagon.Checked = True Then
            oConfig.BalloonType = EnumBalloonType.HEXAGON
        ElseIf CompBalloonCtrl.RbtnNone.Checked = True Then
            oConfig.BalloonType = EnumBalloonType.None
        End If

        ' Sub System Balloon
        If SubSystemBalloonCtrl.RbtnCircle.Checked = True Then

            oConfig.SubSystemBalloonType = EnumBalloonType.CIRCLE
        ElseIf SubSystemBalloonCtrl.RbtnOval.Checked = True Then

            oConfig.SubSystemBalloonType = EnumBalloonType.OVAL
        ElseIf SubSystemBalloonCtrl.RbtnRectangle.Checked = True Then

            oConfig.SubSystemBalloonType = EnumBalloonType.RECT
        ElseIf SubSystemBalloonCtrl.RbtnRoundedRectangle.Checked = True Then

            oConfig.SubSystemBalloonType = EnumBalloonType.ROUNDEDRECT
        ElseIf SubSystemBalloonCtrl.RbtnHexagon.Checked = True Then

            oConfig.SubSystemBalloonType = EnumBalloonType.HEXAGON
        ElseIf SubSystemBalloonCtrl.RbtnNone.Checked = True Then

            oConfig.SubSystemBalloonType = EnumBalloonType.None
        End If

        ' Accessory Balloon
        If AccessoryBalloonCtrl.RbtnCircle.Checked = True Then

            oConfig.AccessoryBalloonType = EnumBalloonType.CIRCLE
        ElseIf AccessoryBalloonCtrl.RbtnOval.Checked = True Then

            oConfig.AccessoryBalloonType = EnumBalloonType.OVAL
        ElseIf AccessoryBalloonCtrl.RbtnRectangle.Checked = True Then

            oConfig.AccessoryBalloonType = EnumBalloonType.RECT
        ElseIf AccessoryBalloonCtrl.RbtnRoundedRectangle.Checked = True Then

            oConfig.AccessoryBalloonType = EnumBalloonType.ROUNDEDRECT
        ElseIf AccessoryBalloonCtrl.RbtnHexagon.Checked = True Then

            oConfig.AccessoryBalloonType = EnumBalloonType.HEXAGON
        ElseIf AccessoryBalloonCtrl.RbtnNone.Checked = True Then

            oConfig.AccessoryBalloonType = EnumBalloonType.None
        End If

        ' Hose Balloon
        If HoseBalloonCtrl.RbtnCircle.Checked = True Then

            oConfig.HoseBalloonType = EnumBalloonType.CIRCLE
        ElseIf HoseBalloonCtrl.RbtnOval.Checked = True Then

            oConfig.HoseBalloonType = EnumBalloonType.OVAL
        ElseIf HoseBalloonCtrl.RbtnRectangle.Checked = True Then

            oConfig.HoseBalloonType = EnumBalloonType.RECT
        ElseIf HoseBalloonCtrl.RbtnRoundedRectangle.Checked = True Then

            oConfig.HoseBalloonType = EnumBalloonType.ROUNDEDRECT
        ElseIf HoseBalloonCtrl.RbtnHexagon.Checked = True Then

            oConfig.HoseBalloonType = EnumBalloonType.HEXAGON
        ElseIf HoseBalloonCtrl.RbtnNone.Checked = True Then

            oConfig.HoseBalloonType = EnumBalloonType.None
        End If

        ' The port balloon setting is stored inverted: a checked ChkPortBalloons saves Portballoon
        ' as False, and an unchecked one saves True.
        If ChkPortBalloons.Checked = True Then
            oConfig.Portballoon = False
        Else
            oConfig.Portballoon = True
        End If

    End Sub

End Class

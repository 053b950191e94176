Imports System.Windows.Forms
Imports VestLocalization

Partial Class FSettings
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Fills and checks the option tabs of a settings form: display-property grids from an XML
    ''' file, title-block names and template folder, library and tool-library locations, line-weight
    ''' choices, proxy connection fields and a unit table. The constructor localizes the form; the
    ''' Load routines then copy stored values into the controls. OK runs every tab's validator in a
    ''' fixed order and only saves, regenerates the drawing and closes once all of them pass. The
    ''' two line-weight tables below feed the same combo box, and GetLineWeightindex maps a stored
    ''' value back to a position in one of them.
    ''' </summary>
    Private LineWeightMetric As String() = New String() {"0.00", "0.05", "0.09", "0.13", "0.15", "0.18", "0.20", "0.25",
                                                         "0.30", "0.35", "0.40", "0.50", "0.53", "0.60", "0.70", "0.80",
                                                         "0.90", "1.00", "1.06", "1.20", "1.40", "1.58", "2.00", "2.11"}
    ''' <summary>
    ''' Has 24 entries, the same count as the metric table, so any index taken from one table is
    ''' also in range for the other.
    ''' </summary>
    Private LineWeightImperial As String() = New String() {"0.00", "0.002", "0.004", "0.005", "0.006", "0.007", "0.008",
                                                            "0.010", "0.012", "0.014", "0.016", "0.020", "0.021", "0.024",
                                                            "0.028", "0.031", "0.035", "0.039", "0.042", "0.047", "0.055",
                                                             "0.062", "0.079", "0.083"}

    ''' <summary>
    ''' The XML is read into the form-level dispSettings, which PopulateDisplayList then reads. If
    ''' the file is missing or unreadable, the exception is swallowed and the grids keep whatever
    ''' they already held.
    ''' </summary>
    Private Sub LoadDisplaySettings()
        Try
            Dim dispXmlSerializer As New System.Xml.Serialization.XmlSerializer(GetType(DisplaySettings))
            Dim dispFileName As String = oUtility.DispSettingsFile
            Dim dispStreamReader As System.IO.StreamReader = Nothing

            dispStreamReader = New System.IO.StreamReader(dispFileName)
            Try
                dispSettings = DirectCast(dispXmlSerializer.Deserialize(dispStreamReader), DisplaySettings)
            Finally
                dispStreamReader.Close()
            End Try
            ' A file that parses but has no Properties element leaves all three grids empty rather
            ' than half filled.
            If (Not dispSettings.Properties Is Nothing) Then
                PopulateDisplayList()

            Else
                CompDataGridView.Rows.Clear()
                PortDataGridView.Rows.Clear()
                ConnDataGridView.Rows.Clear()
            End If

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Fallback names are used only when the config value is Nothing; an empty string from the
    ''' config is shown as it is.
    ''' </summary>
    Private Sub LoadTitleBlock()
        '##2915 Start
        If (Not oConfig.TitleBlockName Is Nothing) Then
            Me.TxtTitleName.Text = oConfig.TitleBlockName
        Else
            Me.TxtTitleName.Text = "HyDraw Title Block"
        End If
        If (Not oConfig.TitleBoderName Is Nothing) Then
            Me.TxtBoderName.Text = oConfig.TitleBoderName
        Else
            Me.TxtBoderName.Text = "HyDraw Border"
        End If
        '2915 End

        Dim additionalPath As String = "\Fabrikam\HyDraw CAD 2020\R2020\enu\Template"
        '##1938 - start
        If resManager.GetCurrentCulture().Name = "it-IT" Then
            additionalPath = "\Fabrikam\HyDraw CAD 2020\R2020\ita\Template"
        End If

        ' Nothing and whitespace-only paths both fall back to the per-user local application data
        ' folder plus the template subfolder. For example, "   " trims to "" and gets the default
        ' path.
        If (oConfig.TitleBlockPath Is Nothing) Then
            Dim dirStr As String = System.Environment.GetFolderPath(System.Environment.SpecialFolder.LocalApplicationData) & additionalPath
            Me.TxtPath.Text = dirStr
        ElseIf (oConfig.TitleBlockPath.Trim() = "") Then
            Dim dirStr As String = System.Environment.GetFolderPath(System.Environment.SpecialFolder.LocalApplicationData) & additionalPath
            Me.TxtPath.Text = dirStr
        Else
            Me.TxtPath.Text = oConfig.TitleBlockPath
        End If


    End Sub

#Region "Display Settings"

    ''' <summary>
    ''' Properties(0), (1) and (2) hold the component, port and connection lists. The grids are
    ''' cleared first, so each Rows.Add lands at the same index as the loop counter.
    ''' </summary>
    Private Sub PopulateDisplayList()
        CompDataGridView.Rows.Clear()
        PortDataGridView.Rows.Clear()
        ConnDataGridView.Rows.Clear()
        Dim CompArray As oProperty()
        Dim PortArray As oProperty()
        Dim ConnArray As oProperty()
        ' The assignments run in order, so a shorter Properties array keeps the lists it did have.
        ' With two entries, CompArray and PortArray are set, the index error is swallowed, and
        ' ConnArray stays Nothing, leaving the connection grid empty.
        Try
            CompArray = dispSettings.Properties(0).DisplayProperty
            PortArray = dispSettings.Properties(1).DisplayProperty
            ConnArray = dispSettings.Properties(2).DisplayProperty
        Catch

        End Try
        ' Starts True and becomes False once any item in any of the three lists is checked. It
        ' decides which label the select button shows.
        Dim allFalse As Boolean = True
        If (Not IsNothing(CompArray)) Then
            For index As Integer = 0 To CompArray.Length - 1
                CompDataGridView.Rows.Add()
                CompDataGridView.Rows(index).Cells(0).Value = CompArray(index).DisplayName
                CompDataGridView.Rows(index).Cells(0).Tag = CompArray(index).InternalName
                If (CompArray(index).CheckStatus = False) Then
                    ' Check-box cells take 0 or 1 here instead of a Boolean.
                    CompDataGridView.Rows.Item(index).Cells(1).Value = 0
                Else
                    CompDataGridView.Rows.Item(index).Cells(1).Value = 1
                    allFalse = False
                End If
            Next
        End If

        If (Not IsNothing(PortArray)) Then
            For index As Integer = 0 To PortArray.Length - 1
                PortDataGridView.Rows.Add()
                PortDataGridView.Rows(index).Cells(0).Value = PortArray(index).DisplayName
                PortDataGridView.Rows(index).Cells(0).Tag = PortArray(index).InternalName

                If (PortArray(index).CheckStatus = True) Then
                    PortDataGridView.Rows.Item(index).Cells(1).Value = 1
                    allFalse = False
                Else
                    PortDataGridView.Rows.Item(index).Cells(1).Value = 0
                End If
            Next
        End If


        If (Not IsNothing(ConnArray)) Then
            For index As Integer = 0 To ConnArray.Length - 1
                ConnDataGridView.Rows.Add()
                ConnDataGridView.Rows(index).Cells(0).Value = ConnArray(index).DisplayName
                ConnDataGridView.Rows(index).Cells(0).Tag = ConnArray(index).InternalName
                If (ConnArray(index).CheckStatus = True) Then
                    ConnDataGridView.Rows.Item(index).Cells(1).Value = 1
                    allFalse = False
                Else
                    ConnDataGridView.Rows.Item(index).Cells(1).Value = 0
                End If
            Next
        End If
        Me.CompDataGridView.Columns(1).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter

        ' When nothing is checked, the button offers SelectAll with Tag 1. Otherwise it offers
        ' None with Tag 0, so the button's text and Tag always change together.
        If (allFalse) Then
            BtnSelectDispProp.Text = resManager.GetString("SelectAll")
            BtnSelectDispProp.Tag = 1
        Else
            BtnSelectDispProp.Text = resManager.GetString("None")
            BtnSelectDispProp.Tag = 0
        End If

    End Sub


#End Region

#Region "DataPath Setting"

    ' =====================================================================================================================
    ' FUNCTION: LoadDataPath
    ' 
    ' DESCRIPTION: Loading the  Datapath values to the controls
    '
    ' PARAMETERS: N/A
    ' RETURNS: N/A
    ' =====================================================================================================================
    Private Sub LoadDataPath()
        ' In SQL mode the local-data field shows the server name and is locked. All corporate
        ' paths, corporate buttons and library radio buttons are hidden, because only the SQL
        ' libraries apply.
        If oUtility.UseSQLLibrary Then

            DataPathCtl1.LblLocalData.Text = "SQL Server"
            DataPathCtl1.TextCompDataPath.Text = oUtility.SQLServerName
            DataPathCtl1.TextCompDataPath.Enabled = False
            DataPathCtl1.TextLibraryDataPath.Text = oUtility.SQLSymbolLibrary
            DataPathCtl1.TextStackDataPath.Text = oUtility.SQLSubSystemLibrary

            DataPathCtl1.TextCorporateDataPath.Visible = False
            DataPathCtl1.TextCorporateSymLibPath.Visible = False
            DataPathCtl1.TextCorporateSubSysPath.Visible = False
            DataPathCtl1.CommandCompDataPathBrowse.Visible = False
            ' The permission box shows the SQL modification setting but cannot be changed from
            ' this form.
            DataPathCtl1.ChkIsLocalDataAccess.Checked = oUtility.SQLEnableLibraryModification
            DataPathCtl1.ChkIsLocalDataAccess.Enabled = False
            DataPathCtl1.ChkIsCorporateDataAccess.Visible = False
            DataPathCtl1.RBtnLocalLibrary.Visible = False
            DataPathCtl1.RBtnCorporateLibrary.Visible = False
            ' Cleared after the fields are filled, so the control starts out marked as unchanged.
            DataPathCtl1.DataChanged = False


            ' Symbol and subsystem library names stay editable only when the SQL setup allows the
            ' user to configure them.
            If Not oUtility.SQLUserConfigurable Then
                DataPathCtl1.TextLibraryDataPath.Enabled = False
                DataPathCtl1.TextStackDataPath.Enabled = False
                DataPathCtl1.CommandLibraryDataPathBrowse.Enabled = False
                DataPathCtl1.CommandStackDataPathBrowse.Enabled = False
            End If
            DataPathCtl1.LblCorpData.Visible = False
            DataPathCtl1.BtnCorporateData.Visible = False
            DataPathCtl1.LblCorpSymbol.Visible = False
            DataPathCtl1.BtnCorporateSymbolLibrary.Visible = False
            DataPathCtl1.LblCorpSubSystem.Visible = False
            DataPathCtl1.BtnCorporateSubSystem.Visible = False

        Else
            DataPathCtl1.TextCompDataPath.Text = oUtility.LocalDataPath
            DataPathCtl1.TextLibraryDataPath.Text = oUtility.LocalSymbolLibraryPath
            DataPathCtl1.TextStackDataPath.Text = oUtility.LocalSubSystemDataPath
            DataPathCtl1.TextCorporateDataPath.Text = oUtility.CorporateDataPath
            DataPathCtl1.TextCorporateSymLibPath.Text = oUtility.CorporateSymbolLibraryPath
            DataPathCtl1.TextCorporateSubSysPath.Text = oUtility.CorporateSubSystemDataPath
            DataPathCtl1.ChkIsLocalDataAccess.Checked = oUtility.IsLocalDataPermission
            DataPathCtl1.ChkIsCorporateDataAccess.Checked = oUtility.IsCorporateDataPermission
            ' Exactly one of the two radio buttons ends up checked, chosen by IsLocalData.
            If oUtility.IsLocalData Then
                DataPathCtl1.RBtnLocalLibrary.Checked = True
                DataPathCtl1.RBtnCorporateLibrary.Checked = False
            Else
                DataPathCtl1.RBtnLocalLibrary.Checked = False
                DataPathCtl1.RBtnCorporateLibrary.Checked = True
            End If
            ' Reset here too, so loading in file mode also leaves the control marked as unchanged.
            DataPathCtl1.DataChanged = False

        End If

    End Sub

    Private Sub LoadMDToolPath()


        ' In SQL mode the three database names sit in a panel that is shown but locked, and the
        ' browse button is hidden. In file mode only the path and browse button are shown.
        If oUtility.UseMDToolsSQLLibrary Then


            LblMDLib.Text = "SQL Server"

            Me.TextMDToolPath.Text = oUtility.SQLServerName

            Me.MDToolPathBrowse.Visible = False

            TextMDInch.Text = oUtility.SQLInchMDToolDatabase
            TextMDMM.Text = oUtility.SQLMMMDToolDatabase
            TextMDCommon.Text = oUtility.SQLCommonMDToolDatabase

            TextMDToolPath.Enabled = False
            TextMDInch.Enabled = False
            TextMDMM.Enabled = False

            TextMDCommon.Enabled = False

            PanelSQLMDTools.Visible = True
        Else
            LblMDLib.Text = resManager.GetString("LibraryPath")

            TextMDToolPath.Text = oUtility.MDToolLibraryPath
            MDToolPathBrowse.Visible = True
            PanelSQLMDTools.Visible = False

        End If

    End Sub


#End Region

    ''' <summary>
    ''' Clears the list before adding either table, so changing the unit system replaces the entries
    ''' instead of adding to them.
    ''' </summary>
    Private Sub SetLineWeightDropdownlist()
        Me.MiscClt1.ComboEnvLweight.Items.Clear()

        If RadMetric.Checked Then

            Me.MiscClt1.ComboEnvLweight.Items.AddRange(LineWeightMetric)
        Else
            Me.MiscClt1.ComboEnvLweight.Items.AddRange(LineWeightImperial)
        End If
    End Sub


    ''' <summary>
    ''' isInitialise is set right after InitializeComponent, before any Load routine runs.
    ''' selectedTabIndex stores the tab requested by the caller.
    ''' </summary>
    Public Sub New(SelectedTabID As Integer)
        InitializeComponent()
        isInitialise = True
        selectedTabIndex = SelectedTabID
        ' Localized text and tooltips are applied to all child controls. The localized caption is
        ' also kept in msgCaption, which every message box on the form uses.
        resManager.UpdateFromResourceFile(Me.Controls, Me.Text)
        resManager.UpdateToolTipFromResourseFile(Me.Controls, ToolTipSettings)
        msgCaption = resManager.GetString("HyDrawOptions")
        Me.Text = resManager.GetString("HyDrawOptions")
    End Sub

    Private Sub ButtOK_Click(sender As Object, e As EventArgs) Handles ButtOK.Click
        ' AndAlso stops at the first validator that returns False, so only the first failing tab's
        ' message is shown and the dialog stays open.
        If ValidateMiscData() AndAlso ValidateConnData() AndAlso ValidateData() AndAlso ValidateListsData() AndAlso validateConnSettinsData() AndAlso ValidateERPSettings() AndAlso ValidateItemIDTabSettings() AndAlso ValidateExternalPortSettings() AndAlso ValidateMDToolsData() Then
            ' An exception from SaveSettings is shown to the user, and the dialog stays open
            ' without regenerating the drawing.
            Try
                SaveSettings()
            Catch ex As Exception
                MsgBox(ex.Message, MsgBoxStyle.Critical, msgCaption)
                Return
            End Try
            acDoc.Editor.Regen()
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' The dialog opens on the button's current colour. Cancelling leaves the button's BackColor as
    ''' it was.
    ''' </summary>
    Private Sub ChangeColor(buttonCtrl As Button)
        ColorDialog1.Color = buttonCtrl.BackColor
        If ColorDialog1.ShowDialog(buttonCtrl) = System.Windows.Forms.DialogResult.OK Then
            buttonCtrl.BackColor = ColorDialog1.Color
        End If
    End Sub

    ''' <summary>
    ''' Creates the form only when no instance is held yet. Otherwise it returns Nothing, so callers
    ''' must check for Nothing before showing the form.
    ''' </summary>
    Public Shared Function getInstance(selectedTabIndex As Integer) As FSettings
        If myInStance Is Nothing Then
            myInStance = New FSettings(selectedTabIndex)
            Return myInStance
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Switching between the two radio buttons raises CheckedChanged on both. Each handler
    ''' recomputes the state from RadDirectConn, so the order of the two events does not matter.
    ''' </summary>
    Private Sub RadDirectConn_CheckedChanged(sender As Object, e As EventArgs) Handles RadDirectConn.CheckedChanged
        ProxyRadSettings()
    End Sub

    ''' <summary>
    ''' Host and port can be edited in every mode except a direct connection.
    ''' </summary>
    Public Sub ProxyRadSettings()
        If RadDirectConn.Checked Then
            TxtHost.Enabled = False
            TxtPort.Enabled = False
        Else
            TxtHost.Enabled = True
            TxtPort.Enabled = True
        End If
    End Sub

    Private Sub RadProxy_CheckedChanged(sender As Object, e As EventArgs) Handles RadProxy.CheckedChanged
        ProxyRadSettings()
    End Sub

    ''' <summary>
    ''' User name and password boxes can be edited only while authentication is ticked.
    ''' </summary>
    Private Sub ChkAuth_CheckedChanged(sender As Object, e As EventArgs) Handles ChkAuth.CheckedChanged
        If ChkAuth.Checked Then
            TxtUserName.Enabled = True
            TxtPwd.Enabled = True
        Else
            TxtUserName.Enabled = False
            TxtPwd.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' All four text values are trimmed before saving, including the password. They go to a new
    ''' utility instance with the two flags taken from the check box and radio button.
    ''' </summary>
    Private Sub SaveConnectionSettings()
        Dim isAuthentication, isProxy As Boolean
        Dim host As String = String.Empty
        Dim port As String = String.Empty
        Dim userName As String = String.Empty
        Dim password As String = String.Empty
        If ChkAuth.Checked Then
            isAuthentication = True
        Else
            isAuthentication = False
        End If
        If RadProxy.Checked Then
            isProxy = True
        Else
            isProxy = False
        End If
        host = TxtHost.Text.Trim()
        port = TxtPort.Text.Trim()
        userName = TxtUserName.Text.Trim()
        password = TxtPwd.Text.Trim()
        Call New HyDrawCAD2024_Utility.CUtility().SaveConnectionSettings(isAuthentication, isProxy, host, port, userName, password)
    End Sub

    ''' <summary>
    ''' Rules checked in order: proxy mode needs both host and port; a host needs a numeric port; a
    ''' port needs a host and must be numeric; authentication needs a user name and a password. Each
    ''' failure shows a message, focuses the field at fault and returns False.
    ''' </summary>
    Private Function validateConnSettinsData() As Boolean
        If RadProxy.Checked Then
            If TxtHost.Text.Trim() = "" Then
                MsgBox(resManager.GetString("EnterHost"), MsgBoxStyle.OkOnly, msgCaption)
                TxtHost.Focus()
                Return False
            End If
            If TxtPort.Text.Trim() = "" Then
                MsgBox(resManager.GetString("EnterHost"), MsgBoxStyle.OkOnly, msgCaption)
                TxtPort.Focus()
                Return False
            End If
        End If
        ' This runs in every mode, so a host typed with Direct selected must still have a numeric
        ' port.
        If TxtHost.Text.Trim() <> "" Then
            If TxtPort.Text.Trim() = "" Then
                MsgBox(resManager.GetString("EnterHost"), MsgBoxStyle.OkOnly, msgCaption)
                TxtPort.Focus()
                Return False
            End If
            ' IsNumeric accepts any numeric text, so values such as "80.5" pass this check.
            If Not IsNumeric(TxtPort.Text.Trim()) Then
                MsgBox(resManager.GetString("PortShouldBeNumericValue"), MsgBoxStyle.OkOnly, msgCaption)
                TxtPort.Focus()
                Return False
            End If
        End If
        If TxtPort.Text.Trim() <> "" Then
            If TxtHost.Text.Trim() = "" Then
                MsgBox(resManager.GetString("EnterHost"), MsgBoxStyle.OkOnly, msgCaption)
                TxtHost.Focus()
                Return False
            End If
            If Not IsNumeric(TxtPort.Text.Trim()) Then
                MsgBox(resManager.GetString("PortShouldBeNumericValue"), MsgBoxStyle.OkOnly, msgCaption)
                TxtPort.Focus()
                Return False
            End If
        End If
        ' The user name is checked before the password. With both empty, the user-name message is
        ' the one shown.
        If ChkAuth.Checked Then
            If TxtUserName.Text.Trim() = "" Then
                MsgBox(resManager.GetString("EnterUsername"), MsgBoxStyle.OkOnly, msgCaption)
                TxtUserName.Focus()
                Return False
            ElseIf TxtPwd.Text.Trim() = "" Then
                MsgBox(resManager.GetString("EnterPassword"), MsgBoxStyle.OkOnly, msgCaption)
                TxtPwd.Focus()
                Return False
            End If
            If TxtPwd.Text.Trim() = "" Then
                MsgBox(resManager.GetString("EnterPassword"), MsgBoxStyle.OkOnly, msgCaption)
                TxtPwd.Focus()
                Return False
            ElseIf TxtUserName.Text.Trim() = "" Then
                MsgBox(resManager.GetString("EnterUsername"), MsgBoxStyle.OkOnly, msgCaption)
                TxtUserName.Focus()
                Return False
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' Column 2 holds the second (dual) unit for each category and is shown only while dual units
    ''' are ticked.
    ''' </summary>
    Private Sub ChkDuaUnit_CheckedChanged(sender As Object, e As EventArgs) Handles ChkDualUnit.CheckedChanged
        If ChkDualUnit.Checked Then
            DataGridViewUnit.Columns(2).Visible = True
        Else
            DataGridViewUnit.Columns(2).Visible = False
        End If
    End Sub

    Private Sub ChkAdvancedUnit_CheckedChanged(sender As Object, e As EventArgs) Handles ChkAdvancedUnit.CheckedChanged
        If ChkAdvancedUnit.Checked Then
            ' If the data has not been migrated, the box unchecks itself. That raises
            ' CheckedChanged again and runs the Else branch, which hides the unit panel.
            If Not CommonModule.GetComponentDataObject().isDataAlreadyMigratedFor700() Then
                MsgBox(resManager.GetString("DataBaseIsNotMigratedMigrateYourDataBaseFromHydrawLibraryManager"), MsgBoxStyle.Critical, Me.Text)
                ChkAdvancedUnit.Checked = False
                Return
            End If
            PanelUnit.Visible = True
            DisplayUnits()
        Else
            PanelUnit.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' After the user confirms, the rows are rebuilt from the category table. Each row's Tag gets
    ''' column 2, cell 0 gets the name from column 1, and cell 0's Tag gets the category ID from
    ''' column 0, which is later used to look up that category's units.
    ''' </summary>
    Private Sub ButtonResetUnit_Click(sender As Object, e As EventArgs) Handles ButtonResetUnit.Click
        If MsgBox(resManager.GetString("ThisWillRestoreAllTheDefaultUnits"), MsgBoxStyle.OkCancel, msgCaption) = MsgBoxResult.Ok Then
            Dim unitCell As New DataGridViewComboBoxCell()
            Dim dualUnitCell As New DataGridViewComboBoxCell()
            Dim unitsTable As DataTable
            Dim categoriesTable As DataTable = Nothing
            Try
                categoriesTable = CommonModule.GetHyDrawGenData().GetUnitsCategories()
                If categoriesTable IsNot Nothing Then
                    DataGridViewUnit.Rows.Clear()
                    Dim rowIndex As Integer
                    For i As Integer = 0 To categoriesTable.Rows.Count - 1
                        rowIndex = DataGridViewUnit.Rows.Add()
                        DataGridViewUnit.Rows(rowIndex).Tag = categoriesTable.Rows(i)(2)
                        DataGridViewUnit(0, rowIndex).Value = categoriesTable.Rows(i)(1)
                        DataGridViewUnit(0, rowIndex).Tag = categoriesTable.Rows(i)(0)
                    Next
                End If
                For rowNo As Integer = 0 To DataGridViewUnit.Rows.Count - 1
                    unitsTable = CommonModule.GetHyDrawGenData().GetUnitsByCategoryID(CInt(DataGridViewUnit(0, rowNo).Tag))
                    unitCell = CType(DataGridViewUnit.Rows(rowNo).Cells(1), DataGridViewComboBoxCell)
                    ' With DisplayStyle Nothing, the combo arrow stays hidden until the cell is
                    ' edited. The CellMouseClick handler starts that edit.
                    unitCell.DisplayStyle = DataGridViewComboBoxDisplayStyle.Nothing
                    Dim defaultUnit As String
                    For j As Integer = 0 To unitsTable.Rows.Count - 1
                        unitCell.Items.Add(unitsTable.Rows(j)(0).ToString().Trim())
                    Next
                    unitCell.Sorted = True
                    If RadImperial.Checked Then
                        ' The default unit is looked up by category name for whichever unit system
                        ' is selected, so Metric and Imperial can reset the same row to different
                        ' units.
                        defaultUnit = CommonModule.GetHyDrawGenData().GetDefaultUnit(DataGridViewUnit.Rows(rowNo).Cells(0).Value, HyDrawSystem.Utilities.EnumUnitType.Imperial)
                    Else
                        defaultUnit = CommonModule.GetHyDrawGenData().GetDefaultUnit(DataGridViewUnit.Rows(rowNo).Cells(0).Value, HyDrawSystem.Utilities.EnumUnitType.Metric)
                    End If
                    ' Falls back to the first sorted item when there is no default or the default
                    ' is not among the category's units. For example, items "cm", "in", "mm" with
                    ' default "ft" select "cm".
                    If defaultUnit.Trim() = String.Empty Then
                        If unitCell.Items.Count > 0 Then
                            DataGridViewUnit.Rows(rowNo).Cells(1).Value = unitCell.Items(0)
                        End If
                    Else
                        Try
                            If unitCell.Items.Count > 0 And unitCell.Items.Contains(defaultUnit.Trim()) Then
                                DataGridViewUnit.Rows(rowNo).Cells(1).Value = defaultUnit.Trim()
                            ElseIf unitCell.Items.Count > 0 Then
                                DataGridViewUnit.Rows(rowNo).Cells(1).Value = unitCell.Items(0)
                            End If
                        Catch ex As Exception
                            If unitCell.Items.Count > 0 Then
                                DataGridViewUnit.Rows(rowNo).Cells(1).Value = unitCell.Items(0)
                            End If
                        End Try
                    End If
                    dualUnitCell = CType(DataGridViewUnit.Rows(rowNo).Cells(2), DataGridViewComboBoxCell)
                    dualUnitCell.DisplayStyle = DataGridViewComboBoxDisplayStyle.Nothing
                    ' The dual list starts with an empty entry so that "no second unit" can be
                    ' chosen.
                    dualUnitCell.Items.Add("")
                    For j As Integer = 0 To unitsTable.Rows.Count - 1
                        ' Every unit except the primary goes into the dual list, and the primary
                        ' is kept in the dual cell's Tag. For example, units mm, cm and in with
                        ' primary "mm" give dual choices "", cm and in, with Tag "mm".
                        If unitsTable.Rows(j)(0).ToString().Trim() <> DataGridViewUnit.Rows(rowNo).Cells(1).Value.Trim() Then
                            dualUnitCell.Items.Add(unitsTable.Rows(j)(0).ToString().Trim())
                        Else
                            DataGridViewUnit.Rows(rowNo).Cells(2).Tag = unitsTable.Rows(j)(0).ToString().Trim()
                        End If
                    Next
                    dualUnitCell.Sorted = True
                Next
                ' Set only after every row has been filled. If an exception is caught partway
                ' through, oReset is left unchanged.
                oReset = True
            Catch ex As Exception

            End Try
        End If
    End Sub

    ''' <summary>
    ''' Any click on a data row starts editing at once, so a single click opens the combo cells.
    ''' Header clicks have RowIndex -1 and are ignored.
    ''' </summary>
    Private Sub DataGridViewUnit_CellMouseClick(sender As Object, e As DataGridViewCellMouseEventArgs) Handles DataGridViewUnit.CellMouseClick
        If e.RowIndex >= 0 Then
            DataGridViewUnit.BeginEdit(True)
        End If
    End Sub
End Class

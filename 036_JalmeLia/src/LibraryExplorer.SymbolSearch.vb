Imports TalvaBex
Imports HyDrawCAD_Exception

Partial Public Class LibraryExplorer
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Builds one symbol table from the symbols linked to every row of BaseSearchDataTable, shows
    ''' it in LsSearchedSymbol and stores it in SymbolsDataTable. SearchBy decides only in the local
    ''' branch whether rows are looked up by base model (column 0) or by the ModelCode column. The
    ''' online branch decides instead from the Tag of the grid's first column.
    ''' </summary>
    Private Sub SearchLinkedSymbol(SearchBy As String)
        ' Runs only when a model code is typed or the manufacturer box is not "None", and only
        ' when the base search returned rows.
        If Not TextModelCode.Text.Trim = "" Or Not CheckedComboBoxManufacturer.Text = "None" Then
            If BaseSearchDataTable.Rows.Count > 0 Then
                Dim ModifiedSymbolTable As DataTable = Nothing
                Dim ModifiedSymbolTableTemp As DataTable
                ' Used as a set of symbol names already taken: each name is the key and the stored
                ' item is just 0. Microsoft.VisualBasic.Collection compares keys without regard to
                ' case, so "Valve" and "VALVE" count as one symbol.
                Dim SymbolDisplayFilter As New Collection
                If rbLocalComponentData.Checked Then
                    Dim Component As New ComponentData
                    For i = 0 To BaseSearchDataTable.Rows.Count - 1 Step 1

                        ModifiedSymbolTableTemp = Nothing
                        If SearchBy.Contains("Base") Then
                            ModifiedSymbolTableTemp = Component.GetSymbolNamesFromBaseModel(BaseSearchDataTable.Rows(i)(0))
                        Else
                            If DGVBaseModels.Columns.Contains("ModelCode") Then
                                ModifiedSymbolTableTemp = Component.GetSymbolNamesFromModelCode(BaseSearchDataTable.Rows(i)("ModelCode"))
                            End If

                        End If

                        ' Merge rule: the first non-empty lookup is copied whole, with its own
                        ' rows as they are, and all its names are registered. For example, lookups
                        ' {S1,S2} then {S2,S3} give S1,S2,S3. After the copy, later rowIDs of that
                        ' same table are skipped because their names are already keys. Later
                        ' tables append only names not seen before.
                        If ModifiedSymbolTableTemp IsNot Nothing AndAlso ModifiedSymbolTableTemp.Rows.Count > 0 Then
                            For rowID = 0 To ModifiedSymbolTableTemp.Rows.Count - 1 Step 1
                                If ModifiedSymbolTable Is Nothing Then
                                    ModifiedSymbolTable = ModifiedSymbolTableTemp.Copy
                                    'To Avoid Duplicate Entry
                                    For rowId1 = 0 To ModifiedSymbolTableTemp.Rows.Count - 1 Step 1
                                        If SymbolDisplayFilter.Contains(ModifiedSymbolTableTemp.Rows(rowId1)(0).ToString) = False Then
                                            SymbolDisplayFilter.Add(0, ModifiedSymbolTableTemp.Rows(rowId1)(0).ToString)
                                        End If
                                    Next
                                Else
                                    If SymbolDisplayFilter.Contains(ModifiedSymbolTableTemp.Rows(rowID)(0).ToString) = False Then
                                        SymbolDisplayFilter.Add(0, ModifiedSymbolTableTemp.Rows(rowID)(0).ToString)
                                        ' Only the first two columns, name and its companion
                                        ' value, are carried into the merged table. The merged
                                        ' table's schema therefore comes from the first non-empty
                                        ' lookup.
                                        ModifiedSymbolTable.Rows.Add(ModifiedSymbolTableTemp.Rows(rowID)(0).ToString, ModifiedSymbolTableTemp.Rows(rowID)(1).ToString)
                                    End If
                                End If
                            Next

                        End If

                    Next
                Else
                    ' Online lookups send the licence serial, online-data flag and DiskID with
                    ' each row, so one service call is made per result row under a wait cursor.
                    Dim HyDrawComponentDataService As New HyDrawComponentDataService
                    Cursor.Current = Cursors.WaitCursor
                    For i = 0 To BaseSearchDataTable.Rows.Count - 1 Step 1
                        ' Here the lookup kind comes from the grid column Tag ("Base" or not), not
                        ' from SearchBy, so the grid must already be bound from the current
                        ' search.
                        If DGVBaseModels.Columns(0).Tag.ToString.Contains("Base") Then
                            ModifiedSymbolTableTemp = HyDrawComponentDataService.GetSymbolNamesFromBaseModelServices(BaseSearchDataTable.Rows(i)(0), HyDrawLicenceSerialNo, IsUserOnlineData, DiskID)
                        Else
                            ModifiedSymbolTableTemp = HyDrawComponentDataService.GetSymbolNamesFromModelCodeServices(BaseSearchDataTable.Rows(i)("ModelCode"), HyDrawLicenceSerialNo, IsUserOnlineData, DiskID)
                        End If
                        If ModifiedSymbolTableTemp.Rows.Count > 0 Then
                            For rowID = 0 To ModifiedSymbolTableTemp.Rows.Count - 1 Step 1
                                If ModifiedSymbolTable Is Nothing Then
                                    ModifiedSymbolTable = ModifiedSymbolTableTemp.Copy
                                    'To Avoid Duplicate Entry
                                    For rowId1 = 0 To ModifiedSymbolTableTemp.Rows.Count - 1 Step 1
                                        If SymbolDisplayFilter.Contains(ModifiedSymbolTableTemp.Rows(rowId1)(0).ToString) = False Then
                                            SymbolDisplayFilter.Add(0, ModifiedSymbolTableTemp.Rows(rowId1)(0).ToString)
                                        End If
                                    Next
                                Else
                                    If SymbolDisplayFilter.Contains(ModifiedSymbolTableTemp.Rows(rowID)(0).ToString) = False Then
                                        SymbolDisplayFilter.Add(0, ModifiedSymbolTableTemp.Rows(rowID)(0).ToString)
                                        ModifiedSymbolTable.Rows.Add(ModifiedSymbolTableTemp.Rows(rowID)(0).ToString, ModifiedSymbolTableTemp.Rows(rowID)(1).ToString)
                                    End If
                                End If
                            Next

                        End If

                    Next
                    Cursor.Current = Cursors.Default
                    HyDrawComponentDataService = Nothing
                End If
                ' The list is cleared before the empty check. When no symbols were found, the list
                ' stays empty and SymbolsDataTable keeps its previous value, because the early
                ' exit skips the assignment below.
                LsSearchedSymbol.ClearDisplayedItems()
                If ModifiedSymbolTable IsNot Nothing Then
                    PopulateSymbols(ModifiedSymbolTable, False, False)
                Else
                    Exit Sub
                End If
                ' Stored after display so later actions on the searched symbols work on this
                ' merged table.
                SymbolsDataTable = ModifiedSymbolTable


            End If
        End If

    End Sub

    ''' <summary>
    ''' Subsystem counterpart of SearchLinkedSymbol. It always uses local ComponentData, reads rows
    ''' from SubSysSearchDataTable, and shows the merged, de-duplicated table through
    ''' PopulateSubSystems. It does nothing when the subsystem model code box is blank or the
    ''' subsystem search found no rows.
    ''' </summary>
    Private Sub SearchLinkedSymbolForSubSys(SearchBy As String)
        If Not TxtSubSystemModelCode.Text.Trim = "" Then
            If SubSysSearchDataTable.Rows.Count > 0 Then
                Dim Component As New ComponentData
                Dim ModifiedSymbolTable As DataTable = Nothing
                Dim ModifiedSymbolTableTemp As DataTable = Nothing
                Dim SymbolDisplayFilter As New Collection
                For i = 0 To SubSysSearchDataTable.Rows.Count - 1 Step 1

                    ' Reset each pass so a row whose lookup is skipped (no ModelCode column) does
                    ' not reuse the previous row's symbols.
                    ModifiedSymbolTableTemp = Nothing
                    If SearchBy.Contains("Base") Then
                        ModifiedSymbolTableTemp = Component.GetSymbolNamesFromBaseModel(SubSysSearchDataTable.Rows(i)(0))
                    Else
                        If DGVSubSystem.Columns.Contains("ModelCode") Then
                            ModifiedSymbolTableTemp = Component.GetSymbolNamesFromModelCode(SubSysSearchDataTable.Rows(i)("ModelCode"))
                        End If
                    End If

                    ' Same merge as in SearchLinkedSymbol: the first non-empty table is copied and
                    ' registered, and later tables only add names that are not already keys.
                    If ModifiedSymbolTableTemp IsNot Nothing AndAlso ModifiedSymbolTableTemp.Rows.Count > 0 Then
                        For rowId = 0 To ModifiedSymbolTableTemp.Rows.Count - 1 Step 1
                            If ModifiedSymbolTable Is Nothing Then
                                ModifiedSymbolTable = ModifiedSymbolTableTemp.Copy
                                'To Avoid Duplicate Entry
                                For rowId1 = 0 To ModifiedSymbolTableTemp.Rows.Count - 1 Step 1
                                    If SymbolDisplayFilter.Contains(ModifiedSymbolTableTemp.Rows(rowId1)(0).ToString) = False Then
                                        SymbolDisplayFilter.Add(0, ModifiedSymbolTableTemp.Rows(rowId1)(0).ToString)
                                    End If
                                Next
                            Else
                                If SymbolDisplayFilter.Contains(ModifiedSymbolTableTemp.Rows(rowId)(0).ToString) = False Then
                                    SymbolDisplayFilter.Add(0, ModifiedSymbolTableTemp.Rows(rowId)(0).ToString)
                                    ModifiedSymbolTable.Rows.Add(ModifiedSymbolTableTemp.Rows(rowId)(0).ToString, ModifiedSymbolTableTemp.Rows(rowId)(1).ToString)
                                End If

                            End If
                        Next
                    End If
                Next
                HyDrawSubSysListViewSearch.ClearDisplayedItems()
                If ModifiedSymbolTable IsNot Nothing Then
                    PopulateSubSystems(ModifiedSymbolTable, False)
                Else
                    Exit Sub
                End If
                ' Overwrites the same SymbolsDataTable used by the component search, so the most
                ' recent of the two searches owns it.
                SymbolsDataTable = ModifiedSymbolTable

            End If
        End If
    End Sub


    ''' <summary>
    ''' Searches the symbol library chosen in ComLibrary for the component types in CompTypeIDList.
    ''' It puts the rows in SymbolsDataTable and switches the layout from the search form to the
    ''' result panel.
    ''' </summary>
    Private Sub SearchSymbols()
        Dim LibName As String = String.Empty
        Dim SymbolLibraryPath As String = String.Empty
        Dim Cutility As New HyDrawCAD2024_Utility.CUtility
        LibName = ComLibrary.Text
        Dim LibPath As String = String.Empty
        Dim DbName As String = String.Empty
        ' DbName is read right after this call, so this call is what supplies the database file
        ' name for the selected library name.
        GetDatabaseNamebyLibraryName(LibName, LibPath, DbName)
        SymbolLibraryPath = Cutility.SymbolLibraryPath & DbName
        ' The library is opened for this one query and disposed right away, so no connection is
        ' held between searches.
        Dim SymbolDb As New SymbolLibraryData(SymbolLibraryPath)
        Try
            SymbolsDataTable = SymbolDb.SearchSymbols(CompTypeIDList)
        Finally
            SymbolDb.Dispose()
        End Try
        SymbolDb = Nothing
        lblResultStatus.Visible = False
        If SymbolsDataTable.Rows.Count > 0 Then

            ' The warning appears only above 200 rows, and includes the real row count. The full
            ' table is still handed to PopulateSymbolSearch.
            If SymbolsDataTable.Rows.Count > 200 Then
                Dim HyDrawException As New HyDrawException
                HyDrawException.ShowHyDrawMessage(resManager.GetString("ThereAre") & SymbolsDataTable.Rows.Count & " " & resManager.GetString("ItemsMatchingToSearchCriteriaFirst200ItemsAreDisplayed"))
                HyDrawException = Nothing
            End If
            PopulateSymbolSearch(SymbolsDataTable)
            PictureBoxClrSymbolSearch.Enabled = True
        Else
            ' No match: the status label fills the result area and the clear-search button is
            ' disabled.
            lblResultStatus.Visible = True
            lblResultStatus.Dock = DockStyle.Fill
            PictureBoxClrSymbolSearch.Enabled = False
        End If
        ' Collapsing Panel1 of both containers shows the result panes. CloseSearchResult reverses
        ' exactly these four settings.
        SplitContainerMain.Panel1Collapsed = True
        SplitContainerMain.Panel2Collapsed = False
        SplitContainerInsertComponent.Panel1Collapsed = True
        SplitContainerInsertComponent.Panel2Collapsed = False
    End Sub

    ''' <summary>
    ''' Entry point for a component search by model code or part number. For online data it first
    ''' checks the user's subscription, unless this is an evaluation copy. Then it fills the base
    ''' model grid through PopulateBaseModels. Any validation failure, error or cancelled expiry
    ''' dialog returns before the grid is touched.
    ''' </summary>
    Private Sub SearchWithModelCode(ModelCode As String)
        SaveSettings()
        Dim HelpTextBackup As String = LblHelp.Text
        Me.chkReplaceByModel.Visible = True
        ' rowsDisplay is reset to 10 on every new search.
        rowsDisplay = 10
        If rbVESTOnlineData.Checked Then
            If IsEvalVersion = True Then
                Me.LsSearchedSymbol.Enabled = True
            Else
                ' OnlineDataUserValidated is set True only when validation returned an invalid
                ' user. A successful validation leaves it False, so the service is asked again on
                ' the next search. A known-invalid user goes straight to the expiry dialog.
                If OnlineDataUserValidated = False Then
                    Try
                        ValidOnlineDataUser = False
                        Cursor.Current = Cursors.WaitCursor
                        ' Lets the wait cursor and the "connecting" help text paint before the
                        ' blocking service call.
                        Application.DoEvents()
                        Dim HydrawComponentDataService As New HyDrawComponentDataService
                        Dim Tempblnvalid As Boolean = False
                        LblHelp.Text = resManager.GetString("ConnectingToCydevikCom")
                        ValidOnlineDataUser = HydrawComponentDataService.ValidateVESTOnlineDataUser(HyDrawLicenceSerialNo, Tempblnvalid, SubscriptionStartDate, SubscriptionExpiryDate, SubscriptionExpired)
                        ' Restores the help text that was shown before the connection message.
                        LblHelp.Text = HelpTextBackup
                        HydrawComponentDataService = Nothing
                        LblHelp.Text = HelpTextBackup
                        ' Tempblnvalid True ends the search without a message. With it False and
                        ' the user invalid, the expiry dialog decides: Cancel aborts, and any
                        ' other result continues with the symbol list disabled.
                        If Tempblnvalid = False Then
                            If ValidOnlineDataUser = False Then
                                OnlineDataUserValidated = True
                                Dim frmSubsExpired As New SubscriptionExpired
                                If frmSubsExpired.ShowDialog() = Windows.Forms.DialogResult.Cancel Then
                                    frmSubsExpired = Nothing
                                    Exit Sub
                                End If
                                frmSubsExpired = Nothing
                            End If
                        Else
                            Exit Sub
                        End If
                    Catch ex As Exception
                        LblHelp.Text = HelpTextBackup
                        MsgBox(resManager.GetString("FollowingErrorOccurredWhileAuthenticatingTheUser") & Environment.NewLine & ex.Message, MsgBoxStyle.ApplicationModal, MsgCaption)
                        Cursor.Current = Cursors.Default
                        Exit Sub
                    Finally
                        Cursor.Current = Cursors.Default
                    End Try
                Else
                    If ValidOnlineDataUser = False Then
                        Dim frmSubsExpired As New SubscriptionExpired
                        If frmSubsExpired.ShowDialog() = Windows.Forms.DialogResult.Cancel Then
                            frmSubsExpired = Nothing
                            Exit Sub
                        End If
                        frmSubsExpired = Nothing
                    End If
                End If
                ' The symbol list is usable only for a validated online user, even when the search
                ' goes ahead after the expiry dialog.
                Me.LsSearchedSymbol.Enabled = ValidOnlineDataUser
            End If
        Else
            Me.LsSearchedSymbol.Enabled = True
        End If
        Dim ComponentData As New ComponentData
        ' The PARTNUMBER setting with local data switches IsModelCodeSearch off. Nothing here
        ' turns it back on, so later searches stay in part-number mode.
        If SearchCriteriaSettings.SearchUsing = "PARTNUMBER" And rbLocalComponentData.Checked Then
            IsModelCodeSearch = False
        End If
        ' The mode strings contain "Base" and "Part", the same substrings the grid handlers look
        ' for in the first column's Tag.
        If IsModelCodeSearch Then
            PopulateBaseModels("Base Model", ModelCode, False, CompTypeIDList, ComponentData, Nothing, False)
        Else
            PopulateBaseModels("Part Number", ModelCode, False, CompTypeIDList, ComponentData, Nothing, False)
        End If
        Cursor.Current = Cursors.Default
        ' ComponentData is created here and disposed once PopulateBaseModels returns, so it lives
        ' only for this call.
        If ComponentData IsNot Nothing Then
            ComponentData.Dispose()
            ComponentData = Nothing
        End If
    End Sub


    ''' <summary>
    ''' Returns the panel to the search form: reverses the collapse flags set by SearchSymbols,
    ''' hides the linked symbol pane and re-evaluates the Search button.
    ''' </summary>
    Private Sub CloseSearchResult()
        SplitContainerInsertComponent.Panel1Collapsed = False
        SplitContainerInsertComponent.Panel2Collapsed = True
        SplitContainerMain.Panel1Collapsed = False
        SplitContainerMain.Panel2Collapsed = True
        SplitContainerLinkedSymbol.Panel2Collapsed = True
        ButtonSearchEnable()

    End Sub

    ''' <summary>
    ''' Closes the search results. It first undoes the side-by-side linked symbol view when
    ''' BtnBack.Tag is "Symbol", then clears the grid bindings and resets the edit controls for the
    ''' active library source.
    ''' </summary>
    Private Sub PictureBoxClose_Click(sender As Object, e As EventArgs) Handles PictureBoxClose.Click
        ' SetButtonState sets the "Symbol" tag only when both panes of SplitContainerLinkedSymbol
        ' are open, which is the state undone here.
        If BtnBack.Tag = "Symbol" Then
            SplitContainerSearch.Panel1Collapsed = False
            SplitContainerLinkedSymbol.Panel2Collapsed = True
            ' Puts the replace-symbol bottom panel back into Panel1 of the linked symbol
            ' container.
            SplitContainerLinkedSymbol.Panel1.Controls.Add(PanelReplaceSymbolBottm)
            SplitContainerLinkedSymbol.Panel2.Controls.Remove(PanelReplaceSymbolBottm)
        End If
        SplitContainerInsertComponent.BorderStyle = BorderStyle.FixedSingle
        CloseSearchResult()
        ModelFamilyTable = Nothing
        DGVBaseModels.DataSource = Nothing
        DGVLinkedSymbol.DataSource = Nothing
        PanelAvlSymbols.Visible = True
        LblHelp.Text = resManager.GetString("NavigateThroughSymbolLibrary")
        ' When IsOpenINBE is True, ChangeEditButtonState alone decides the edit buttons. Otherwise
        ' a local database allows editing and the RbtMC source forces it off.
        If IsOpenINBE() = True Then
            ChangeEditButtonState()
        Else
            If RbtLocalDB.Checked Then
                BtnEditMode.Enabled = True
                If PanelEditControls.Visible = True Then
                    ' Edit sections are re-expanded only while the edit panel is shown; the
                    ' component section follows the edit toggle.
                    ExpandedEditModeComponent(BtnEditMode.Checked, True)
                    ExpandedEditPort(True)
                    ExpandedEditModeSubsystem(True, False)
                    HyDrawSymbolListView.ShowLinkedContextMenu = True
                    HyDrawSymbolListView.IsEditEnabled = True
                Else
                    If BtnEditMode.Visible = False Then
                        BtnEditMode.Checked = False
                        ExpandedEditModeComponent(False, False)
                        ExpandedEditPort(False)
                        ExpandedEditModeSubsystem(False, False)
                    End If
                End If
            ElseIf RbtMC.Checked Then
                BtnEditMode.Enabled = False
                If PanelEditControls.Visible = True Then
                    ExpandedEditModeComponent(False, False)
                    ExpandedEditPort(False)
                    ExpandedEditModeSubsystem(False, False)
                    HyDrawSymbolListView.ShowLinkedContextMenu = True
                Else
                    If BtnEditMode.Visible = False Then
                        BtnEditMode.Checked = False
                    End If
                End If
                ' The RbtMC source never allows symbol editing from the list, whichever branch ran
                ' above.
                HyDrawSymbolListView.IsEditEnabled = False
            End If

            ' Whatever the source, a hidden edit panel leaves all three edit sections collapsed.
            If PanelEditControls.Visible = False Then
                ExpandedEditModeComponent(False, False)
                ExpandedEditPort(False)
                ExpandedEditModeSubsystem(False, False)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Search is enabled when any filter differs from its default: text in the model code box, or a
    ''' manufacturer, group or type other than the "All" entries. The OEM check at the end overrides
    ''' all of these.
    ''' </summary>
    Private Sub ButtonSearchEnable()
        BtnSearch.Enabled = False
        If Not TextModelCode.Text.Trim = "" Then
            BtnSearch.Enabled = True
        End If
        If Not CheckedComboBoxManufacturer.Text = resManager.GetString("All") Then
            BtnSearch.Enabled = True
        End If
        If Not CombCompGroup.Text = resManager.GetString("AllComponentGroups") Then
            BtnSearch.Enabled = True
        End If
        If Not CombCompType.Text = resManager.GetString("AllComponentTypes") Then
            BtnSearch.Enabled = True
        End If
        If Not TextModelCode.Text.Trim = "" Then
            BtnSearch.Enabled = True
        End If
        ' In OEM mode the button depends only on a manufacturer being entered and OEMCompGroup
        ' holding at least one row. A Nothing group table disables it.
        If RbtOEM.Checked = True Then
            If OEMCompGroup IsNot Nothing Then
                If (OEMManufacturerCombobox.Text <> "" AndAlso OEMCompGroup.Rows.Count > 0) Or (OEMManufacturerCombobox.Text <> String.Empty AndAlso OEMCompGroup.Rows.Count > 0) Then
                    BtnSearch.Enabled = True
                Else
                    BtnSearch.Enabled = False
                End If
            Else
                BtnSearch.Enabled = False
            End If
        End If
    End Sub

    Private Sub TextModelCode_TextChanged(sender As Object, e As EventArgs) Handles TextModelCode.TextChanged
        ButtonSearchEnable()
    End Sub

    ''' <summary>
    ''' Resets every search filter to its default. Clearing TextModelCode raises TextChanged when it
    ''' had text, which re-runs ButtonSearchEnable.
    ''' </summary>
    Private Sub BtnClear_Click(sender As Object, e As EventArgs) Handles BtnClear.Click
        ' Item 0 of each combo is assumed to be the "all" entry that ButtonSearchEnable treats as
        ' no filter.
        CombCompGroup.Text = CombCompGroup.Items(0)
        CombCompType.Text = CombCompType.Items(0)
        PopulatedPropertiesCount = 0
        ' The OEM manufacturer list is left alone. Otherwise item 0 is checked and the text is
        ' forced to the localized "All".
        If Not RbtOEM.Checked Then
            If CheckedComboBoxManufacturer.Items.Count > 0 Then
                CheckedComboBoxManufacturer.SetItemCheckState(0, CheckState.Checked)
                CheckedComboBoxManufacturer.Text = resManager.GetString("All")
            End If
        End If


        TextModelCode.Text = String.Empty
        ResetComponentControls()
    End Sub

    Private Sub chkReplaceByModel_CheckedChanged(sender As Object, e As EventArgs) Handles chkReplaceByModel.CheckedChanged
        ' Tells the symbol list whether picking a symbol should replace the one in the drawing
        ' rather than insert a new one.
        Me.LsSearchedSymbol.ReplaceSymbol = chkReplaceByModel.Checked
    End Sub

    ''' <summary>
    ''' After the grid is rebound, the selected row's symbols are refreshed only while a column
    ''' filter is active. Otherwise they are left for the next explicit selection.
    ''' </summary>
    Private Sub DGVBaseModels_DataBindingComplete(sender As Object, e As DataGridViewBindingCompleteEventArgs) Handles DGVBaseModels.DataBindingComplete
        Dim filterStatus As String = VESTDataGridViewAutoFilter.DataGridViewAutoFilterColumnHeaderCell.GetFilterStatus(Me.DGVBaseModels)
        If String.IsNullOrEmpty(filterStatus) Then
        Else
            DGVBaseModels_MouseClick1(False)
        End If
    End Sub


    Private Sub DGVBaseModels_KeyDown(sender As Object, e As KeyEventArgs) Handles DGVBaseModels.KeyDown
        ' Check if User pressed Alt+Down or Alt+Up

        If e.Alt AndAlso (e.KeyCode = Keys.Down OrElse e.KeyCode = Keys.Up) Then
            '   Retrieve the column header cell
            Dim columnHeaderCell As VESTDataGridViewAutoFilter.DataGridViewAutoFilterColumnHeaderCell = TryCast(Me.DGVBaseModels.CurrentCell.OwningColumn.HeaderCell, VESTDataGridViewAutoFilter.DataGridViewAutoFilterColumnHeaderCell)

            '   Make sure the header cell is an auto-filter header cell
            If Not columnHeaderCell Is Nothing Then
                '   Show the drop-down list
                columnHeaderCell.ShowDropDownList()
                '   Mark the event as handled so that the DataGridView code
                '   doesn't try to handle it
                e.Handled = True
            End If
            ' Runs for every Alt+Up/Down, even when the column has no auto-filter cell, and
            ' refreshes the linked symbols with DefaultSelection True.
            DGVBaseModels_MouseClick1(True)
        End If
    End Sub

    ''' <summary>
    ''' Sets the result toolbar for the kind of rows in DGVBaseModels. It does nothing while no row
    ''' is selected.
    ''' </summary>
    Private Sub SetButtonState()
        If DGVBaseModels IsNot Nothing Then
            If DGVBaseModels.SelectedRows.Count = 0 Then
                Return
            End If
        End If
        ' Base model rows can be drilled into model codes and have a datasheet, but no model
        ' properties. Model code and part number rows get model properties, and their datasheet
        ' state comes from the catalog check.
        If DGVBaseModels IsNot Nothing AndAlso DGVBaseModels.Columns(0).Tag.ToString.Contains("Base") Then
            BtnBack.Visible = True
            BtnBack.Tag = "Model"
            BtnSearchModelCode.Visible = True
            BtnSearchModelCode.Enabled = True
            BtnViewModelProp.Visible = False
            BtnViewModelProp.Enabled = False
            BtnViewDatatSheet.Visible = True
            BtnViewDatatSheet.Enabled = True
        Else
            BtnBack.Visible = True

            ' "Symbol" records that both linked symbol panes are open, which PictureBoxClose_Click
            ' later undoes.
            If SplitContainerLinkedSymbol.Panel1Collapsed = False And SplitContainerLinkedSymbol.Panel2Collapsed = False Then
                BtnBack.Tag = "Symbol"
            Else
                BtnBack.Tag = "Model"
            End If
            BtnSearchModelCode.Visible = False
            BtnSearchModelCode.Enabled = False
            BtnViewModelProp.Visible = True
            BtnViewModelProp.Enabled = True
            BtnViewDatatSheet.Visible = True
            SetButtonStateForCatalog()
        End If
        ' Every call here leaves the linked-model, edit and delete symbol buttons disabled.
        BtnShowLinkedModel.Visible = True
        BtnEditSymbolFromSearch.Visible = True
        BtnShowLinkedModel.Enabled = False
        BtnEditSymbolFromSearch.Enabled = False
        BtnDeleteSymbolFromSearch.Enabled = False
    End Sub

    ''' <summary>
    ''' For local data the datasheet button is enabled only when a catalog exists for the selected
    ''' row. For other sources it is always enabled.
    ''' </summary>
    Private Sub SetButtonStateForCatalog()
        If rbLocalComponentData.Checked Then
            If DGVBaseModels Is Nothing Then
                BtnViewDatatSheet.Enabled = False
                Exit Sub
            End If
            If DGVBaseModels.SelectedRows.Count < 1 Then
                BtnViewDatatSheet.Enabled = False
                Exit Sub
            End If
            Dim rowId As Integer = DGVBaseModels.SelectedRows(0).Index
            Dim ColId As Integer
            ' Picks the key column from the first column's Tag. For example, a Tag of "Part
            ' Number" has no "Model", so the PartNumber cell is passed to IsCatalogPresent.
            If DGVBaseModels.Columns(0).Tag.ToString.Contains("Model") Then
                ColId = DGVBaseModels.Columns("ModelCode").Index
            Else
                ColId = DGVBaseModels.Columns("PartNumber").Index
            End If

            Dim CatalogNbr As String = DGVBaseModels.Rows(rowId).Cells(ColId).Value
            Dim CatalogPresent As Boolean = IsCatalogPresent(CatalogNbr)
            If CatalogPresent = False Then
                BtnViewDatatSheet.Enabled = False
            Else
                BtnViewDatatSheet.Enabled = True
            End If
        Else
            BtnViewDatatSheet.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Shows the symbols linked to the selected grid row. It uses local ComponentData lookups, the
    ''' OEM image cache or ViewSymbolsOfOnlineModels depending on the data source, then updates the
    ''' toolbar. It returns at once until Isdatagridpopulate is set.
    ''' </summary>
    Private Sub DGVBaseModels_MouseClick1(Optional DefaultSelection As Boolean = False)
        If Not Isdatagridpopulate Then
            Return
        End If
        ' With no selection, the first row is selected, so the grid must have at least one row
        ' when this runs.
        If DGVBaseModels.SelectedRows.Count = 0 Then
            DGVBaseModels.Rows(0).Selected = True
        End If
        PictureBoxClrSymbolSearch.Enabled = True
        Dim LinkedSymbolTable As DataTable = Nothing
        If rbLocalComponentData.Checked Then
            Dim Component As New ComponentData
            If DGVBaseModels.Columns(0).Tag.ToString.Contains("Base") Then
                ' Base model lookups are narrowed by the row's manufacturer and its single
                ' component type id, with the base model taken from the first cell.
                Dim CompTypeIDs() As Integer = {CInt(DGVBaseModels.SelectedRows(0).Cells("componenttypeid").Value)}
                LinkedSymbolTable = Component.GetSymbolsLinkedToBaseModelManufacturerNCompTypeID(CStr(DGVBaseModels.SelectedRows(0).Cells("Manufacturer").Value), CompTypeIDs, DGVBaseModels.SelectedRows(0).Cells(0).Value.ToString)
            ElseIf DGVBaseModels.Columns(0).Tag.ToString.Contains("Part") Then
                ' Part number rows use the ModelCode column when the grid has one and fall back to
                ' PartNumber otherwise.
                If DGVBaseModels.Columns.Contains("ModelCode") Then
                    LinkedSymbolTable = Component.GetSymbolNamesFromModelCode(DGVBaseModels.SelectedRows(0).Cells("ModelCode").Value.ToString)
                Else
                    LinkedSymbolTable = Component.GetSymbolNamesFromPartNumber(DGVBaseModels.SelectedRows(0).Cells("PartNumber").Value.ToString)
                End If
            Else
                If DGVBaseModels.Columns.Contains("ModelCode") Then
                    LinkedSymbolTable = Component.GetSymbolNamesFromModelCode(DGVBaseModels.SelectedRows(0).Cells("ModelCode").Value.ToString)
                End If
            End If
            If Component IsNot Nothing Then
                Component.Dispose()
                Component = Nothing
            End If
            LsSearchedSymbol.ClearDisplayedItems()
            ' When no symbol is linked, the label says so and the method returns early. That path
            ' skips the IsOEMSearch update and the help text below.
            If LinkedSymbolTable.Rows.Count = 0 Then
                LblNoSymbol.Visible = True
                LblNoSymbol.Text = resManager.GetString("ThereIsNoSymbolLinkedToTheModel")
                SetButtonState()
                Return
            End If
            LblNoSymbol.Visible = False
            PopulateSymbols(LinkedSymbolTable, False, False)
            LinkedSymbolTable = Nothing
        ElseIf RbtOEM.Checked Then
            ' The OEM cache key is the model code, or the base model followed by its component
            ' type id. For example, "ABC" with type 12 gives "ABC12".
            Dim CacheKey As String = ""
            If DGVBaseModels.Columns.Contains("ModelCode") Then
                CacheKey = DGVBaseModels.SelectedRows(0).Cells("ModelCode").Value.ToString
            ElseIf DGVBaseModels.Columns.Contains("BaseModel") Then
                CacheKey = DGVBaseModels.SelectedRows(0).Cells("BaseModel").Value.ToString
                If DGVBaseModels.CurrentRow Is Nothing Then
                    CacheKey &= DGVBaseModels.Rows(0).Cells("ComponentTypeID").Value.ToString
                Else
                    CacheKey &= DGVBaseModels.SelectedRows(0).Cells("ComponentTypeID").Value.ToString
                End If
            End If
            Dim CachedImages As System.ComponentModel.BindingList(Of TalvaBex.HyDrawDataService.ImageData) = CType(AdvCache(CacheKey), System.ComponentModel.BindingList(Of TalvaBex.HyDrawDataService.ImageData))
            ' Nothing is shown on a cache miss; OEM symbols here come only from AdvCache.
            If CachedImages IsNot Nothing Then
                LsSearchedSymbol.DisplaySymbols(OEMLibList.GetOEMSymbolLibrary(OEMManufacturerCombobox.SelectedIndex), Nothing, False, "", True, CachedImages)
                LblHelp.Text = InsertStatusMsg
            End If
        Else
            ViewSymbolsOfOnlineModels(DefaultSelection)
        End If
        ' Tells the list control which symbol source it is showing, for every path that reaches
        ' this point.
        If RbtOEM.Checked Then
            LsSearchedSymbol.IsOEMSearch = True
        Else
            LsSearchedSymbol.IsOEMSearch = False
        End If
        SetButtonState()
        LblHelp.Text = InsertStatusMsg
    End Sub

    Private Sub DGVBaseModels_MouseClick(sender As Object, e As MouseEventArgs) Handles DGVBaseModels.MouseClick

    End Sub

    Private Sub DGVBaseModels_MouseDown(sender As Object, e As MouseEventArgs) Handles DGVBaseModels.MouseDown

    End Sub

    ''' <summary>
    ''' Clears every column filter on the base model grid. With no Handles clause, it runs only when
    ''' attached through AddHandler.
    ''' </summary>
    Private Sub showAllLabel_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs)
        VESTDataGridViewAutoFilter.DataGridViewAutoFilterColumnHeaderCell.RemoveFilter(Me.DGVBaseModels, False)
    End Sub

    ''' <summary>
    ''' Runs a subsystem search. It clears the old results, reloads drawing settings and the
    ''' application id, builds the component type filter, searches by model code, and falls back to
    ''' SearchSubSystems when no model code is typed. Any exception is swallowed, and the cursor is
    ''' reset at the end.
    ''' </summary>
    Private Sub BtnSearchSubSystem_Click(sender As Object, e As EventArgs) Handles BtnSearchSubSystem.Click
        CompTypeIDList = Nothing
        Dim modelSearchKey As String = TxtSubSystemModelCode.Text
        Try

            SubSysSearchDataTable = Nothing
            DrawingSettings = HyDrawCAD2024_Utility.CUtility.ReadData(oActiveDocument)
            Dim HyDrawGenData As New TalvaBex.HyDrawGenData
            ' A failed application id lookup is ignored, so Applicationid keeps its previous
            ' value.
            Try
                Applicationid = HyDrawGenData.GetApplicationID(DrawingSettings.Application)
            Catch ex As Exception

            End Try
            HyDrawGenData.Dispose()
            HyDrawGenData = Nothing
            ' CompTypeIDList was set to Nothing above, so a Nothing result here means the filter
            ' produced no component types.
            GetComponentTypeFilterDataSubSystem()
            If CompTypeIDList Is Nothing Then

                CloseSearchResultSubSys()
                MsgBox(resManager.GetString("SearchIsCompleteNoResultToDisplay"), MsgBoxStyle.ApplicationModal, MsgCaption)
            Else

                SearchWithModelCodeSubSys(modelSearchKey)
                If SubSysSearchDataTable IsNot Nothing Then
                    If SubSysSearchDataTable.Rows.Count > 0 Then
                        ' Switches to the result layout and opens the model result pane only when
                        ' the model code search returned rows.
                        SplitContainerSubSystemMain.Panel2Collapsed = False
                        SplitContainerSubSystemMain.Panel1Collapsed = True
                        SplitContainerSubsysSearch.Visible = True
                        SplitContainerSubsysMainBottom.Panel2Collapsed = False
                        SplitContainerSubsysMainBottom.Panel1Collapsed = True
                        SplitContainerSubsysSearch.Panel1Collapsed = False
                        SplitContainerSubsysSearch.Panel2Collapsed = False
                        LblSubSysSearchResultColapse.ImageIndex = 1
                        ExpandedLabelSearchSubSysResult()
                    End If
                End If
            End If
            ' With no model code, SearchSubSystems decides whether the result layout opens. This
            ' also runs after the "no result" message above. The model result pane stays collapsed
            ' when SubSysSearchDataTable is empty or Nothing.
            If modelSearchKey.Trim = "" Then
                If SearchSubSystems() Then
                    SplitContainerSubSystemMain.Panel2Collapsed = False
                    SplitContainerSubSystemMain.Panel1Collapsed = True
                    SplitContainerSubsysSearch.Visible = True
                    SplitContainerSubsysMainBottom.Panel1Collapsed = True
                    SplitContainerSubsysMainBottom.Panel2Collapsed = False
                    If SubSysSearchDataTable Is Nothing Then
                        SplitContainerSubsysSearch.Panel1Collapsed = True
                    Else
                        If SubSysSearchDataTable.Rows.Count = 0 Then
                            SplitContainerSubsysSearch.Panel1Collapsed = True
                        Else
                            SplitContainerSubsysSearch.Panel1Collapsed = False
                        End If
                    End If
                    SplitContainerSubsysSearch.Panel2Collapsed = False
                    LblSubSysSearchResultColapse.ImageIndex = 1
                    ExpandedLabelSearchSubSysResult()
                End If
            Else
                ' With a model code, an empty or missing result table closes the result view
                ' again.
                If SubSysSearchDataTable Is Nothing Then
                    CloseSearchResultSubSys()
                Else
                    If SubSysSearchDataTable.Rows.Count = 0 Then
                        CloseSearchResultSubSys()
                    End If
                End If
            End If

        Catch ex As Exception

        End Try
        Cursor.Current = Cursors.Default
    End Sub


End Class

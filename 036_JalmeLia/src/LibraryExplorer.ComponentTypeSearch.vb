Imports System.Text.RegularExpressions
Imports TalvaBex
Imports HyDrawCAD2024_Utility

Partial Public Class LibraryExplorer
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Acts only while BtnEditMode.Tag is True. It first chooses which subsystem editing buttons to
    ''' show, based on which pane is open. Then it enables each button from the current selection.
    ''' Because the check on SplitContainerSubSystemMain runs last, a collapsed Panel2 there
    ''' disables every folder and symbol button set earlier. That override leaves Visible as it was
    ''' and does not touch the two search-result buttons.
    ''' </summary>
    Private Sub ShowHideEditButtonsSubsystem()
        If BtnEditMode.Tag = True Then
            If Not SplitContainerSubsysMainBottom.Panel1Collapsed Then
                ' With the folder pane collapsed only the symbol list is in view, so the folder
                ' buttons and move arrows are hidden and the symbol add, edit and delete buttons
                ' are shown instead.
                If SplitContainerSubSysLibrary.Panel1Collapsed Then
                    Btn_AddNewFolder_SubSystem.Visible = False
                    Btn_RenameFolder_SubSystem.Visible = False
                    Btn_DeleteFolder_SubSystem.Visible = False
                    tsbFolderSeperatorSubSystem.Visible = False

                    tsbMoveDownFolderSubsystem.Visible = False
                    tsbMoveUpFolderSubsystem.Visible = False

                    ' Adding a symbol needs no selection, so Add is always enabled in this branch.
                    ' Edit and Delete follow the list selection below.
                    Btn_AddSubSymbol_SubSystem.Visible = True
                    Btn_AddSubSymbol_SubSystem.Enabled = True
                    Btn_EditSymbol_SubSymbol.Visible = True
                    Btn_DeleteSymbol_SubSystem.Visible = True

                    ' Edit and Delete need a target. They are enabled only while at least one list
                    ' item is selected, so with zero selected items both stay disabled.
                    If ListViewSusSystem.ListViewExplorer.SelectedItems.Count > 0 Then
                        Btn_EditSymbol_SubSymbol.Enabled = True
                        Btn_DeleteSymbol_SubSystem.Enabled = True
                    Else
                        Btn_EditSymbol_SubSymbol.Enabled = False
                        Btn_DeleteSymbol_SubSystem.Enabled = False
                    End If
                    tsbsubsystemseperator.Visible = True
                Else
                    ' With the folder pane open the roles swap: folder buttons are shown, the
                    ' separator before the symbol buttons is hidden, and the three symbol buttons
                    ' are hidden at the end of this branch.
                    Btn_AddNewFolder_SubSystem.Visible = True
                    Btn_AddNewFolder_SubSystem.Enabled = True
                    Btn_RenameFolder_SubSystem.Visible = True
                    Btn_DeleteFolder_SubSystem.Visible = True
                    tsbFolderSeperatorSubSystem.Visible = True
                    tsbMoveDownFolderSubsystem.Visible = True
                    tsbMoveUpFolderSubsystem.Visible = True
                    tsbsubsystemseperator.Visible = False

                    ' Rename, Delete and the move arrows need a folder to act on, so they stay
                    ' disabled until a node is selected. Add New Folder stays enabled either way.
                    If TreeViewSubSystem.SelectedNode Is Nothing Then
                        Btn_RenameFolder_SubSystem.Enabled = False
                        Btn_DeleteFolder_SubSystem.Enabled = False
                        tsbFolderSeperatorSubSystem.Enabled = False
                        tsbMoveDownFolderSubsystem.Enabled = False
                        tsbMoveUpFolderSubsystem.Enabled = False
                    Else
                        Btn_RenameFolder_SubSystem.Enabled = True
                        Btn_DeleteFolder_SubSystem.Enabled = True
                        tsbFolderSeperatorSubSystem.Enabled = True
                        ' With a folder selected, the up and down arrows are not simply enabled.
                        ' Their state is left to SetMoveUpMoveDownButtonStateSubsys, called with
                        ' Nothing.
                        SetMoveUpMoveDownButtonStateSubsys(Nothing)
                    End If


                    Btn_AddSubSymbol_SubSystem.Visible = False

                    Btn_EditSymbol_SubSymbol.Visible = False
                    Btn_DeleteSymbol_SubSystem.Visible = False
                End If
            Else
                ' When the bottom pane is collapsed the search result list is the one in use. Its
                ' own Edit and Delete buttons follow its selection in the same way as the symbol
                ' list's buttons.
                If HyDrawSubSysListViewSearch.ListViewExplorer.SelectedItems.Count > 0 Then
                    BtnEditSubsysFromSearch.Enabled = True
                    BtnDeleteSubsysFromSearch.Enabled = True
                Else
                    BtnEditSubsysFromSearch.Enabled = False
                    BtnDeleteSubsysFromSearch.Enabled = False
                End If
            End If

            ' This runs after both branches above, so it wins over any Enabled value they set.
            If SplitContainerSubSystemMain.Panel2Collapsed Then

                Btn_AddNewFolder_SubSystem.Enabled = False
                Btn_RenameFolder_SubSystem.Enabled = False
                Btn_DeleteFolder_SubSystem.Enabled = False
                tsbFolderSeperatorSubSystem.Enabled = False
                tsbMoveDownFolderSubsystem.Enabled = False
                tsbMoveUpFolderSubsystem.Enabled = False

                Btn_AddSubSymbol_SubSystem.Enabled = False
                Btn_EditSymbol_SubSymbol.Enabled = False
                Btn_DeleteSymbol_SubSystem.Enabled = False


            End If


        End If
    End Sub

    ''' <summary>
    ''' The label's ImageIndex doubles as the pane state: 0 means expanded and 1 means collapsed. A
    ''' click flips both together, so the icon and the pane cannot drift apart.
    ''' </summary>
    Private Sub LblSearchModel_Click(sender As Object, e As EventArgs) Handles LblAvlSymbolColapse.Click

        If LblAvlSymbolColapse.ImageIndex = 0 Then
            LblAvlSymbolColapse.ImageIndex = 1
            SplitContainerSearch.Panel1Collapsed = True
        Else
            LblAvlSymbolColapse.ImageIndex = 0
            SplitContainerSearch.Panel1Collapsed = False
        End If

    End Sub

    ''' <summary>
    ''' When BtnBack.Tag is "Symbol", this toggles the linked-symbol pane, using LblSearchModel's
    ''' ImageIndex as the state (1 means collapsed). In any other mode it only expands the search
    ''' pane and never collapses it.
    ''' </summary>
    Public Sub ExpandedModelCodeSearch()
        If BtnBack.Tag = "Symbol" Then
            If LblSearchModel.ImageIndex = 1 Then
                LblSearchModel.ImageIndex = 0
                SplitContainerLinkedSymbol.Panel1Collapsed = False
            Else
                LblSearchModel.ImageIndex = 1
                SplitContainerLinkedSymbol.Panel1Collapsed = True
            End If
        Else
            SplitContainerSearch.Panel1Collapsed = False
        End If
    End Sub

    ''' <summary>
    ''' Both the collapse label and the search label call ExpandedLabelSearch, so either click
    ''' toggles the same pane.
    ''' </summary>
    Private Sub LblSerachColapse_Click(sender As Object, e As EventArgs)
        ExpandedLabelSearch()
    End Sub

    Private Sub LabelSearch_Click(sender As Object, e As EventArgs)
        ExpandedLabelSearch()
    End Sub

    ''' <summary>
    ''' A new manufacturer choice can change whether a search is possible, so the search button's
    ''' state is worked out again.
    ''' </summary>
    Private Sub CombManufacturer_SelectedIndexChanged(sender As Object, e As EventArgs)
        ButtonSearchEnable()
    End Sub

    Private Sub PictureBoxReset_Click(sender As Object, e As EventArgs)
    End Sub

    ''' <summary>
    ''' Runs the symbol-library component type search and switches the library view to the filtered
    ''' tree. An empty searchString does nothing at all. Rename and Delete Folder are disabled
    ''' first, because the filtered tree holds no folder to act on. When the search reports no
    ''' result through ExitYN, it puts the help text back and returns before the panes change. By then the
    ''' search has already cleared the tree.
    ''' </summary>
    Private Sub SearchComponentType(Optional ByRef searchString As String = "")

        If Not searchString = "" Then
            Dim LblTemp = LblHelp.Text
            LblHelp.Text = resManager.GetString("Searching..")
            tsbRenameFolder.Enabled = False
            tsbDeleteFolderBut.Enabled = False
            ' ExitYN starts False, and only SearchTreeWithCoponentType can set it to True.
            Dim ExitYN As Boolean
            SearchTreeWithCoponentType(ExitYN, searchString)
            If ExitYN Then
                LblHelp.Text = LblTemp
                IsCompTypeTreeSearch = True
                Cursor.Current = Cursors.Default
                Exit Sub
            End If
            If SplitContainerLibrary.Panel1Collapsed Then
            End If
            ' Showing Panel1 and hiding Panel2 together puts the filtered tree in view whichever
            ' pane was open before.
            SplitContainerLibrary.Panel1Collapsed = False
            SplitContainerLibrary.Panel2Collapsed = True
            LblHelp.Text = resManager.GetString("NavigateThroughSymbolLibrary")
            Cursor.Current = Cursors.Default
        End If
    End Sub

    ''' <summary>
    ''' Does the same as SearchComponentType, but against the subsystem tree and split container,
    ''' with its own pair of folder buttons disabled.
    ''' </summary>
    Private Sub SearchSubSysComponentType(Optional ByRef searchString As String = "")

        If Not searchString = String.Empty Then
            Dim LblTemp = LblHelp.Text
            LblHelp.Text = resManager.GetString("Searching..")
            tsbRenameFolderSubSys.Enabled = False
            tsbDeleteFolderButSubSys.Enabled = False
            Dim ExitYN As Boolean
            SearchTreeWithCoponentTypeSubsystem(ExitYN, searchString)
            If ExitYN Then
                LblHelp.Text = LblTemp
                IsCompTypeTreeSearch = True
                Cursor.Current = Cursors.Default
                Exit Sub
            End If
            If SplitContainerSubSysLibrary.Panel1Collapsed Then
            End If
            SplitContainerSubSysLibrary.Panel1Collapsed = False
            SplitContainerSubSysLibrary.Panel2Collapsed = True
            LblHelp.Text = resManager.GetString("NavigateThroughSymbolLibrary")
            Cursor.Current = Cursors.Default
        End If
    End Sub

    ''' <summary>
    ''' The string passed here is empty, so SearchComponentType returns at once.
    ''' </summary>
    Private Sub PictBoxSearchSymbol_Click(sender As Object, e As EventArgs)
        Dim SearchStr As String = ""
        SearchComponentType(SearchStr)
    End Sub

    ''' <summary>
    ''' Searches by component type in one of three modes. With local database checked it runs a LIKE
    ''' query. With the manufacturer catalogue checked, a service available and OEMMenuTable loaded,
    ''' it filters the catalogue in memory. With the catalogue checked but OEMMenuTable not loaded,
    ''' it reports no result. ExitYN = True means no result: each such path also clears
    ''' TreeViewComponent and focuses the search box. If none of the branches applies, nothing
    ''' changes and ExitYN stays False.
    ''' </summary>
    Private Sub SearchTreeWithCoponentType(ByRef ExitYN As Boolean, Optional ByRef searchString As String = "")

        If RbtLocalDB.Checked Then

            Dim value As String = searchString

            ' Turns the user's wildcard into SQL LIKE syntax. For example, "valve*" becomes
            ' "valve%", a starts-with match. A plain "valve" becomes "%valve%", a contains match.
            If value.Contains("*") Then
                value = value.Replace("*", "%")
            Else
                value = "%" & value & "%"
            End If

            Dim iCompData As New ComponentData()
            Dim dt As DataTable = iCompData.GetComponentTypeWithPartialName(IsSubSystem, value)
            iCompData.Dispose()
            iCompData = Nothing

            ' A missing table and an empty table are handled the same way: there is no type to
            ' look up menus for.
            If dt Is Nothing Then
                SearchAndNavigatorCompType.Focus()
                TreeViewComponent.Nodes.Clear()
                ExitYN = True
                Exit Sub
            Else
                If dt.Rows.Count = 0 Then
                    SearchAndNavigatorCompType.Focus()
                    TreeViewComponent.Nodes.Clear()
                    ExitYN = True
                    Exit Sub
                End If
            End If

            ' Copies column 0 of every row into an Integer array that grows by one slot per row,
            ' so 3 rows give lengths 1, 2 and 3. dt has at least one row here, so the array is
            ' never Nothing after the loop.
            Dim ComponentIDFiltered() As Integer
            For i As Integer = 0 To dt.Rows.Count - 1
                If ComponentIDFiltered Is Nothing Then
                    ReDim ComponentIDFiltered(0)
                    ComponentIDFiltered(0) = dt.Rows(i)(0)
                Else
                    ReDim Preserve ComponentIDFiltered(ComponentIDFiltered.Length)
                    ComponentIDFiltered(ComponentIDFiltered.Length - 1) = dt.Rows(i)(0)
                End If
            Next
            Dim LibraryName As String = ComLibrary.Text
            Dim dBaseID As String = ""
            Dim Database As String = ""
            ' Resolves the library chosen in ComLibrary to its database file through the two ByRef
            ' arguments. The file name is appended to SymbolLibraryPath as it stands, with no
            ' separator added.
            GetDatabaseNamebyLibraryName(LibraryName, dBaseID, Database)
            Dim DatabasePath As String = oUtility.SymbolLibraryPath & Database
            Dim symlibData As New TalvaBex.SymbolLibraryData(DatabasePath)
            Dim dtMenu As DataTable = symlibData.GetManuDataWithComponentType(ComponentIDFiltered)
            symlibData.Dispose()
            symlibData = Nothing
            Dim dv As New DataView(dtMenu)

            ' If setting the sort throws, for example when the table has no SortOrder column, the
            ' error is swallowed and the rows keep the order the query gave.
            Try
                dv.Sort = " SortOrder ASC"
            Catch

            End Try

            Dim newDt As DataTable = dv.ToTable()

            ' The count is read from dtMenu, but the sorted copy newDt is what gets shown. Both
            ' hold the same rows.
            If dtMenu.Rows.Count > 0 Then

                PopulateSearchTreeView(newDt, False)

            ElseIf dtMenu.Rows.Count = 0 Then
                SearchAndNavigatorCompType.Focus()
                TreeViewComponent.Nodes.Clear()
                ExitYN = True
                Exit Sub

            End If
            IsCompTypeTreeSearch = True
        ElseIf RbtMC.Checked And Not OEMLibList.ServiceNotAvailable And Not OEMMenuTable Is Nothing Then
            ' Any exception in the catalogue search ends up in the Catch below. There it counts as
            ' no result: the tree is cleared and ExitYN is set.
            Try
                'Search for all (*) char
                Dim reg As New Regex("^\*+$")
                Dim reg1 As New Regex("^%+$")
                Dim value As String = searchString
                value = value.Trim()
                If reg.IsMatch(value) Then
                    PopulateSearchTreeView(OEMMenuTable, False)
                    IsCompTypeTreeSearch = True
                ElseIf reg1.IsMatch(value) Then
                    PopulateSearchTreeView(OEMMenuTable, False)
                    IsCompTypeTreeSearch = True
                Else
                    'Normal Sercah
                    If value.Contains("%") Then
                        ' The in-memory catalogue filter works with "*" wildcards, so a SQL-style
                        ' "%" typed by the user is turned back into "*".
                        value = value.Replace("%", "*")
                    End If
                    ' Three steps: first find the matching catalogue rows, then map them to menu
                    ' nodes, then add each node's ancestors, so every match hangs under its full
                    ' folder path.
                    Dim FilteredCompTypeTbl As DataTable = GetComponentTypeWithPartialName(value)

                    If Not FilteredCompTypeTbl Is Nothing AndAlso FilteredCompTypeTbl.Rows.Count > 0 Then
                        Dim NodeIDsRecord As DataTable = GetMenuDataFromPartialSearch(FilteredCompTypeTbl)
                        Dim MenuDataTable As DataTable = GetCompleteMenuDataWithNodes(NodeIDsRecord)
                        Dim dv As New DataView(MenuDataTable)

                        Try
                            dv.Sort = " SortOrder ASC"
                        Catch

                        End Try

                        MenuDataTable = dv.ToTable()
                        If MenuDataTable.Rows.Count > 0 Then
                            PopulateSearchTreeView(MenuDataTable, False)
                            IsCompTypeTreeSearch = True
                        End If
                    ElseIf FilteredCompTypeTbl.Rows.Count = 0 Then
                        SearchAndNavigatorCompType.Focus()
                        TreeViewComponent.Nodes.Clear()
                        ExitYN = True
                        Exit Sub
                    End If
                End If
            Catch
                SearchAndNavigatorCompType.Focus()
                TreeViewComponent.Nodes.Clear()
                ExitYN = True
            End Try
        ElseIf RbtMC.Checked And OEMMenuTable Is Nothing Then
            SearchAndNavigatorCompType.Focus()
            TreeViewComponent.Nodes.Clear()
            ExitYN = True
        End If
    End Sub

    ''' <summary>
    ''' Filters OEMPageWComp by ItemDescription first. Only when no description matches does it try
    ''' PartNumber instead. A blank pattern keeps every row. With no matches it returns an empty
    ''' Clone, which has the same columns as OEMPageWComp, because CopyToDataTable cannot build a
    ''' table from zero rows. When OEMPageWComp is Nothing it returns a new DataTable with no
    ''' columns.
    ''' </summary>
    Public Function GetComponentTypeWithPartialName(ByVal PartialCompType As String) As DataTable
        If Not OEMPageWComp Is Nothing Then
            Dim DtFiltered As DataRow() = OEMPageWComp.Select()
            If Not PartialCompType.Trim() = String.Empty Then
                DtFiltered = DtFiltered.Where(Function(row) WildcardSearch(row("ItemDescription").ToString(), PartialCompType)).ToArray()
            End If
            If DtFiltered.Count() = 0 Then
                DtFiltered = OEMPageWComp.Select()
                If Not PartialCompType.Trim() = String.Empty Then
                    DtFiltered = DtFiltered.Where(Function(row) WildcardSearch(CStr(row("PartNumber")), PartialCompType)).ToArray()
                End If
            End If
            Dim FilteredDTable As DataTable
            If DtFiltered.Count() = 0 Then
                FilteredDTable = OEMPageWComp.Clone()
            Else
                FilteredDTable = DtFiltered.CopyToDataTable()
            End If

            Return FilteredDTable
        Else
            Return New DataTable
        End If
    End Function


    ''' <summary>
    ''' Only leading and trailing stars act as wildcards, and every comparison ignores case.
    ''' "*pump*" means contains, "pump*" means starts with, and "*pump" means ends with. Any other
    ''' pattern must equal the input, so a star in the middle, as in "p*mp", is matched literally.
    ''' </summary>
    Private Function WildcardSearch(input As String, pattern As String) As Boolean
        If pattern.StartsWith("*") AndAlso pattern.EndsWith("*") Then
            Dim searchTerm = pattern.Trim("*"c)
            Return input.IndexOf(searchTerm, StringComparison.OrdinalIgnoreCase) <> -1
        ElseIf pattern.EndsWith("*") Then
            Dim searchTerm = pattern.TrimEnd("*"c)
            Return input.StartsWith(searchTerm, StringComparison.OrdinalIgnoreCase)
        ElseIf pattern.StartsWith("*") Then
            Dim searchTerm = pattern.TrimStart("*"c)
            Return input.EndsWith(searchTerm, StringComparison.OrdinalIgnoreCase)
        Else
            Return String.Equals(input, pattern, StringComparison.OrdinalIgnoreCase)
        End If
    End Function

    ''' <summary>
    ''' Builds the rows the search tree needs: the matched menu nodes plus every ancestor up to the
    ''' root. NodeID becomes an Int32 primary key so that Rows.Contains can look nodes up by ID.
    ''' Returns Nothing when given Nothing.
    ''' </summary>
    Public Function GetCompleteMenuDataWithNodes(NodeIDsFiltered As DataTable) As DataTable
        If Not NodeIDsFiltered Is Nothing Then
            Dim nodePK(1) As DataColumn
            Dim nodeColumn As DataColumn

            nodeColumn = NodeIDsFiltered.Columns("NodeID")
            nodeColumn.ColumnName = "NodeID"
            nodeColumn.DataType = System.Type.GetType("System.Int32")

            nodePK(0) = nodeColumn
            NodeIDsFiltered.PrimaryKey = nodePK

            Dim DataTableOut As New DataTable("MenuData")

            ' Copy carries the primary key along with the rows. GetParent depends on this when it
            ' calls Rows.Contains on the output table.
            DataTableOut = NodeIDsFiltered.Copy
            ' Column 2 of a menu row holds the parent NodeID, and 0 marks a top-level node.
            For i As Integer = 0 To NodeIDsFiltered.Rows.Count - 1

                'Recursive Call for Parent
                GetParent(NodeIDsFiltered.Rows(i)(2), NodeIDsFiltered, DataTableOut, OEMMenuTable)

            Next

            Return DataTableOut
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Climbs from ParentID toward the root, importing each missing ancestor row from oMaintable
    ''' into otable. It stops at 0. It also stops at a parent that is one of the original matches,
    ''' because that row's own chain is walked when its turn comes in the loop. Finally it skips a
    ''' parent that is already imported, so siblings sharing ancestors add them only once. For
    ''' example, a match under parent 5, with 5 under 1 and 1 under 0, imports 5 and then 1.
    ''' </summary>
    Private Sub GetParent(ParentID As Integer, oMenudata As DataTable, ByRef otable As DataTable, oMaintable As DataTable)

        If Not ParentID = 0 Then
            If Not (oMenudata.Rows.Contains(ParentID)) Then
                Dim ParentRow As DataRow() = oMaintable.Select("NodeID='" & CStr(ParentID) & "'")
                If Not (otable.Rows.Contains(ParentRow(0)(0))) Then
                    otable.ImportRow(ParentRow(0))
                    If Not CInt(ParentRow(0)(2)) = 0 Then
                        GetParent(ParentRow(0)(2), oMenudata, otable, oMaintable)

                    End If

                End If

            End If

        End If
    End Sub

    ''' <summary>
    ''' Inner-joins OEMMenuTable with the given rows on NodeID and keeps the OEMMenuTable side. The
    ''' result therefore has OEMMenuTable's columns, with each matching menu row imported once even
    ''' when several filtered rows share a node. Both tables need an integer NodeID column for
    ''' Field(Of Int32) to read.
    ''' </summary>
    Public Function GetMenuDataFromPartialSearch(NodeIDTable As DataTable) As DataTable
        Dim Employees = OEMMenuTable.AsEnumerable()
        Dim EnumerableComp = NodeIDTable.AsEnumerable()
        Dim resultTbl As DataTable
        Dim inn = (From row1 In Employees _
                   Join row2 In EnumerableComp _
                   On row1.Field(Of Int32)("NodeID") Equals row2.Field(Of Int32)("NodeID") _
                   Select row1).Distinct(DataRowComparer.Default)

        resultTbl = OEMMenuTable.Clone()

        For Each res As DataRow In inn
            resultTbl.ImportRow(res)
        Next

        Return resultTbl

    End Function

    ''' <summary>
    ''' Works like the local-database branch of SearchTreeWithCoponentType, with three differences:
    ''' the subsystem flag is always True, the menu database comes from the "Subsystems" library,
    ''' and the sort is not wrapped in a Try, so a missing SortOrder column throws to the caller.
    ''' </summary>
    Private Sub SearchTreeWithCoponentTypeSubsystem(ByRef ExitYN As Boolean, Optional ByRef searchString As String = "")
        Dim value As String = searchString
        If value.Contains("*") Then
            value = value.Replace("*", "%")
        Else
            value = "%" & value & "%"
        End If

        Dim iCompData As New ComponentData()
        Dim dt As DataTable = iCompData.GetComponentTypeWithPartialName(True, value)
        iCompData.Dispose()
        iCompData = Nothing

        If dt Is Nothing Then
            SearchAndNavigatorSubsystem.Focus()
            TreeViewSubSystem.Nodes.Clear()
            ExitYN = True
            Exit Sub
        Else
            If dt.Rows.Count = 0 Then
                SearchAndNavigatorSubsystem.Focus()
                TreeViewSubSystem.Nodes.Clear()
                ExitYN = True
                Exit Sub
            End If
        End If

        Dim ComponentIDFiltered() As Integer
        For i As Integer = 0 To dt.Rows.Count - 1
            If ComponentIDFiltered Is Nothing Then
                ReDim ComponentIDFiltered(0)
                ComponentIDFiltered(0) = dt.Rows(i)(0)
            Else
                ReDim Preserve ComponentIDFiltered(ComponentIDFiltered.Length)
                ComponentIDFiltered(ComponentIDFiltered.Length - 1) = dt.Rows(i)(0)
            End If
        Next
        Dim oHyDrawGenData = New TalvaBex.HyDrawGenData()
        ' The library ID is stored in the shared field oLibraryID, not in a local. Its first
        ' detail row supplies the DataBaseName that goes under SubSystemDataPath\MenuData\.
        oLibraryID = oHyDrawGenData.GetLibraryID("Subsystems")
        Dim oDt As DataTable = oHyDrawGenData.GetLibraryDetail(oLibraryID)

        Dim DatabasePath As String = oUtility.SubSystemDataPath & "\MenuData\" & oDt.Rows(0)("DataBaseName")
        oHyDrawGenData.Dispose()
        oHyDrawGenData = Nothing
        Dim symlibData As New TalvaBex.SymbolLibraryData(DatabasePath)
        Dim dtMenu As DataTable = symlibData.GetManuDataWithComponentType(ComponentIDFiltered)
        symlibData.Dispose()
        symlibData = Nothing
        Dim dv As New DataView(dtMenu)
        dv.Sort = " SortOrder ASC"
        Dim newDt As DataTable = dv.ToTable()

        If dtMenu.Rows.Count > 0 Then

            PopulateSearchTreeView(newDt, True)

        ElseIf dtMenu.Rows.Count = 0 Then
            SearchAndNavigatorSubsystem.Focus()
            TreeViewSubSystem.Nodes.Clear()
            ExitYN = True
            Exit Sub

        End If
        IsCompTypeTreeSearch = True
    End Sub


    ''' <summary>
    ''' Owner-draws subsystem tree nodes. A node with Bounds.X of 0 is left undrawn. Parents get an
    ''' expand or collapse glyph, a folder icon and the node text. Leaves get the same icon and text
    ''' with no glyph. The selected node gets an open folder over a light blue fill. Every offset
    ''' goes through ChangeDimValueAccordingToDPI, so the layout scales with the display.
    ''' </summary>
    Private Sub TreeViewSubSystem_DrawNode(sender As Object, e As DrawTreeNodeEventArgs) Handles TreeViewSubSystem.DrawNode
        Dim rect As Rectangle = e.Node.Bounds

        If e.Node.IsSelected Then
            ' The fill starts 35 to the right, clear of the glyph and icon. X is moved back
            ' afterwards so later offsets count from the node's own left edge. The extra 10 of
            ' width stays, so a selected node's text rectangle is 10 wider.
            rect.Width = rect.Width + CUtility.ChangeDimValueAccordingToDPI(10, Me)
            rect.X = rect.X + CUtility.ChangeDimValueAccordingToDPI(35, Me)

            Dim nodeLeft As Integer = rect.Left
            Dim p As New SolidBrush(Color.LightSkyBlue)
            e.Graphics.FillRectangle(p, rect)
            p.Dispose()

            rect.X = rect.X - CUtility.ChangeDimValueAccordingToDPI(35, Me)
        End If

        If e.Node.Nodes.Count > 0 Then
            ' The glyph sits 1 left of the node bounds and 2 down, and the folder icon goes 17 to
            ' its right.
            Dim minusBoxLocation As New Point((rect.Location.X - CUtility.ChangeDimValueAccordingToDPI(1, Me)), (rect.Location.Y + CUtility.ChangeDimValueAccordingToDPI(2, Me)))

            Dim folderImage As Image = Nothing
            If e.Node.Bounds.X <> "0" Then

                ' An expanded node shows the collapse image, and a collapsed node shows the expand
                ' image.
                If e.Node.IsExpanded OrElse e.Node.Nodes.Count < 1 Then
                    folderImage = My.Resources.collapse_16
                Else
                    folderImage = My.Resources.expand_16
                End If

                Dim grx As Graphics = Graphics.FromImage(folderImage)
                Dim hdc As IntPtr = grx.GetHdc()
                grx.ReleaseHdc()
                grx.Dispose()

                e.Graphics.DrawImage(folderImage, minusBoxLocation)

                Dim folderLocation As New Point((rect.Location.X + CUtility.ChangeDimValueAccordingToDPI(17, Me)), (rect.Location.Y + CUtility.ChangeDimValueAccordingToDPI(2, Me)))

                Dim cTreeNodeImage As Image

                If e.Node.IsSelected Then
                    cTreeNodeImage = My.Resources.Open_standing_folder_16
                Else
                    cTreeNodeImage = My.Resources.Closed_standing_folder_16
                End If

                grx = Graphics.FromImage(cTreeNodeImage)
                hdc = grx.GetHdc()
                grx.ReleaseHdc()
                grx.Dispose()

                e.Graphics.DrawImage(cTreeNodeImage, folderLocation)

                Dim tempfont As Font = e.Node.NodeFont
                If tempfont Is Nothing Then
                    tempfont = TreeViewComponent.Font
                End If
                Dim bg As Brush = SystemBrushes.WindowText

                ' The text box is widened by 100 and then shrunk by 35 on each side. For example,
                ' bounds at X 40 and width 60 give a box at X 75 and width 90, which moves the
                ' text past the icon.
                Dim newRect As Rectangle = rect
                newRect.Width = newRect.Width + CUtility.ChangeDimValueAccordingToDPI(100, Me)

                e.Graphics.DrawString(e.Node.Text, tempfont, bg, Rectangle.Inflate(newRect, CUtility.ChangeDimValueAccordingToDPI(-35, Me), 0))
            End If
        Else
            ' A leaf uses the same 17 offset for its icon as a parent, so leaves and folders at
            ' one depth line up even though leaves have no glyph.
            If Not e.Node.Bounds.X = 0 Then
                Dim folderLocation As New Point((rect.Location.X + CUtility.ChangeDimValueAccordingToDPI(17, Me)), (rect.Location.Y + CUtility.ChangeDimValueAccordingToDPI(2, Me)))

                Dim cTreeNodeImage As Image

                If e.Node.IsSelected Then
                    cTreeNodeImage = My.Resources.Open_standing_folder_16
                Else
                    cTreeNodeImage = My.Resources.Closed_standing_folder_16
                End If

                e.Graphics.DrawImage(cTreeNodeImage, folderLocation)

                Dim tempfont As Font = e.Node.NodeFont
                If tempfont Is Nothing Then
                    tempfont = TreeViewComponent.Font
                End If
                Dim bg As Brush = SystemBrushes.WindowText

                Dim newRect As Rectangle = rect
                newRect.Width = newRect.Width + CUtility.ChangeDimValueAccordingToDPI(100, Me)

                e.Graphics.DrawString(e.Node.Text, tempfont, bg, Rectangle.Inflate(newRect, CUtility.ChangeDimValueAccordingToDPI(-35, Me), 0))
            End If

        End If

    End Sub

    ''' <summary>
    ''' Clearing the selection after a collapse removes the selected look in DrawNode. Rename,
    ''' Delete and the move buttons then count as having no target whenever
    ''' ShowHideEditButtonsSubsystem next runs.
    ''' </summary>
    Private Sub TreeViewSubSystem_AfterCollapse(sender As Object, e As TreeViewEventArgs) Handles TreeViewSubSystem.AfterCollapse
        e.Node.TreeView.SelectedNode = Nothing
    End Sub

    ''' <summary>
    ''' Expanding a node clears the selection in the same way as collapsing one.
    ''' </summary>
    Private Sub TreeViewSubSystem_AfterExpand(sender As Object, e As TreeViewEventArgs) Handles TreeViewSubSystem.AfterExpand
        e.Node.TreeView.SelectedNode = Nothing
    End Sub

End Class

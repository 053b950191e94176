Imports System.ComponentModel
Imports HyDrawCAD2024_Utility
Imports HyDrawCAD2024_Utility.CUtility
Imports TalvaBex
Imports Autodesk.AutoCAD.ApplicationServices
Imports HyDrawCAD2024_Utility.Settings
Imports System.Text
Imports HyDrawLibraryManager.Utility
Imports HyDrawCAD_Exception
Imports HyDrawCAD_Connections
Imports System.Text.RegularExpressions
Imports HyDrawCAD_CommonFunction
Imports System.Security.Cryptography
Imports VestLocalization
Imports VestLocalization.ResManager

Partial Public Class LibraryExplorer
    Inherits System.Windows.Forms.UserControl

#Region "Variables"
#End Region

#Region "Search Related Functions."

#Region "Delete Button"

    ''' <summary>
    ''' Handles Click of the toolbar button and passes the delete on to the symbol list's context
    ''' menu item, so that one delete routine serves both the toolbar and the menu.
    ''' </summary>
    Private Sub tsbDeleteSymbol_Click(sender As Object, e As EventArgs) Handles Btn_DeleteSymbol_Component.Click
        ' ToolStripItem.PerformClick does nothing on a disabled item, so the menu item is enabled
        ' first to make sure the delete runs.
        If LSviewMenuSymbol.DeleteSymbolToolStripMenuItem.Enabled = False Then
            LSviewMenuSymbol.DeleteSymbolToolStripMenuItem.Enabled = True
        End If

        LSviewMenuSymbol.DeleteSymbolToolStripMenuItem.PerformClick()

        ' After the delete, the button states are refreshed with a flag that says whether any item
        ' is still selected.
        If LSviewMenuSymbol.ListViewExplorer.SelectedItems.Count > 0 Then
            LSviewMenuSymbol_ControlListViewClick(Nothing, True, False)
        Else
            LSviewMenuSymbol_ControlListViewClick(Nothing, False, False)
        End If
    End Sub

    ''' <summary>
    ''' Same flow as the component delete, but for the search results list, and it refreshes that
    ''' list's button states instead.
    ''' </summary>
    Private Sub BtnDeleteSymbolFromSearch_Click(sender As Object, e As EventArgs) Handles BtnDeleteSymbolFromSearch.Click
        If LsSearchedSymbol.DeleteSymbolToolStripMenuItem.Enabled = False Then
            LsSearchedSymbol.DeleteSymbolToolStripMenuItem.Enabled = True
        End If

        LsSearchedSymbol.DeleteSymbolToolStripMenuItem.PerformClick()

        If LsSearchedSymbol.ListViewExplorer.SelectedItems.Count > 0 Then
            LSviewSearchedSymbol_ControlListViewClick(Nothing, True, False)
        Else
            LSviewSearchedSymbol_ControlListViewClick(Nothing, False, False)
        End If
    End Sub

#End Region

#Region "TreeView Draw Result"

    ''' <summary>
    ''' Owner-draws each tree node. A selection highlight shifted right, then an expand or collapse
    ''' arrow for nodes with children, then an open or closed folder icon, then the text. All
    ''' offsets pass through the DPI helper so the layout scales.
    ''' </summary>
    Private Sub TreeViewComponent_DrawNode(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DrawTreeNodeEventArgs) Handles TreeViewComponent.DrawNode
        Dim OverDimentions As Rectangle = e.Node.Bounds
        Dim ExpandImage As Image
        Dim FolderImage As Image
        Dim BitmapImagePointer As IntPtr
        Dim G As Graphics
        Dim textOffset As Double
        ' The highlight starts 35 units right of the node bounds to leave the arrow and the icon
        ' unshaded, and is widened by 10. X is moved back afterwards, but the extra width stays
        ' and also widens the text rectangle.
        If e.Node.IsSelected Then 'Selection Highligt Area
            OverDimentions.Width = CInt(OverDimentions.Width + CUtility.ChangeDimValueAccordingToDPI(10, Me))
            OverDimentions.X = CInt(OverDimentions.X + CUtility.ChangeDimValueAccordingToDPI(35, Me))
            Dim xst As Integer = OverDimentions.Left
            Dim br As New SolidBrush(Color.LightSkyBlue)
            e.Graphics.FillRectangle(br, OverDimentions)
            br.Dispose()
            OverDimentions.X = CInt(OverDimentions.X - CUtility.ChangeDimValueAccordingToDPI(35, Me))
        End If

        textOffset = 0

        If e.Node.Nodes.Count > 0 Then
            'Expand-Collapse Indicator Draw
            Dim indicatorLocation As Point = New Point(CInt(OverDimentions.Location.X - CUtility.ChangeDimValueAccordingToDPI(1, Me)), CInt(OverDimentions.Location.Y + CUtility.ChangeDimValueAccordingToDPI(2, Me)))
            ExpandImage = Nothing
            ' Nodes whose bounds have an X of zero are not drawn at all; the integer is compared
            ' with the string "0" through VB conversion.
            If e.Node.Bounds.X <> ("0") Then
                If e.Node.IsExpanded OrElse e.Node.Nodes.Count < 1 Then
                    ExpandImage = My.Resources.collapse_16
                Else
                    ExpandImage = My.Resources.expand_16
                End If

                G = Graphics.FromImage(ExpandImage)
                BitmapImagePointer = G.GetHdc()
                G.ReleaseHdc()
                G.Dispose()
                e.Graphics.DrawImage(ExpandImage, indicatorLocation)

                'EndOfTheBlock

                'Folder Image Draw
                Dim imageOffset As Point = New Point(CInt(OverDimentions.Location.X + CUtility.ChangeDimValueAccordingToDPI(17, Me)), CInt(OverDimentions.Location.Y + CUtility.ChangeDimValueAccordingToDPI(2, Me)))
                If e.Node.IsSelected Then
                    FolderImage = My.Resources.Open_standing_folder_16
                Else
                    FolderImage = My.Resources.Closed_standing_folder_16
                End If
                G = Graphics.FromImage(FolderImage)
                BitmapImagePointer = G.GetHdc()
                G.ReleaseHdc()
                G.Dispose()
                e.Graphics.DrawImage(FolderImage, imageOffset)
                'EndOffTheBlock

                'Folder Name Draw
                Dim NodeFont As Font = e.Node.NodeFont
                If NodeFont Is Nothing Then NodeFont = TreeViewComponent.Font

                Dim NodeForeBrush As Brush = System.Drawing.SystemBrushes.WindowText

                Dim nodeR As Rectangle = OverDimentions
                ' Width grows by 100 and Inflate then takes 35 from each side. With unscaled
                ' values, bounds X=40 and W=60 give a text rectangle at X=75 with W=90, which
                ' starts just after the folder icon that ends at X+33.
                nodeR.Width = CInt(nodeR.Width + CUtility.ChangeDimValueAccordingToDPI(100, Me))
                nodeR.Height = CInt(nodeR.Height + textOffset)

                e.Graphics.DrawString(e.Node.Text, NodeFont, NodeForeBrush, Rectangle.Inflate(nodeR, CInt(CUtility.ChangeDimValueAccordingToDPI(-35, Me)), 0))
            End If
        Else
            ' Leaf nodes get no arrow, but are given the same folder icon and text layout as
            ' parent nodes so that names line up in one column.
            If e.Node.Bounds.X <> ("0") Then
                'Folder Image Draw
                Dim folderOffset As Point = New Point(CInt(OverDimentions.Location.X + CUtility.ChangeDimValueAccordingToDPI(17, Me)), CInt(OverDimentions.Location.Y + CUtility.ChangeDimValueAccordingToDPI(2, Me)))
                Dim FolderImage1 As Image
                If e.Node.IsSelected Then
                    FolderImage1 = My.Resources.Open_standing_folder_16
                Else
                    FolderImage1 = My.Resources.Closed_standing_folder_16
                End If

                e.Graphics.DrawImage(FolderImage1, folderOffset)
                'EndOffTheBlock

                'Folder Name Draw
                Dim NodeFont As Font = e.Node.NodeFont
                If NodeFont Is Nothing Then NodeFont = TreeViewComponent.Font

                Dim NodeForeBrush As Brush = System.Drawing.SystemBrushes.WindowText

                Dim nodeR As Rectangle = OverDimentions
                nodeR.Width = CInt(nodeR.Width + CUtility.ChangeDimValueAccordingToDPI(100, Me))
                nodeR.Height = CInt(nodeR.Height + textOffset)

                e.Graphics.DrawString(e.Node.Text, NodeFont, NodeForeBrush, Rectangle.Inflate(nodeR, CInt(CUtility.ChangeDimValueAccordingToDPI(-35, Me)), 0))
            End If
        End If

    End Sub

#End Region


#End Region

#Region "Public Methods"

    ''' <summary>
    ''' Sets the local source radio button caption from CUtility.IsLocalData, showing either the
    ''' local or the corporate database wording.
    ''' </summary>
    Public Sub SearchUsingLibrary()
        oUtility = New CUtility
        If oUtility.IsLocalData Then
            rbLocalComponentData.Text = resManager.GetString("MyLocalDatabase")
        Else
            rbLocalComponentData.Text = resManager.GetString("MyCorporateDatabase")
        End If
    End Sub

#Region "Add Edit Delete Port"

    ''' <summary>
    ''' Sets the list to port mode before passing the click on, so the shared edit routine of the
    ''' list works on ports rather than component symbols.
    ''' </summary>
    Private Sub ToolStripPortEdit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Btn_EditPort.Click
        ' The item is enabled first because PerformClick has no effect on a disabled menu item.
        If ListViewPort.EditSymbolToolStripMenuItem.Enabled = False Then
            ListViewPort.EditSymbolToolStripMenuItem.Enabled = True
        End If

        ListViewPort.SearchedFrom = "PORT"
        ListViewPort.EditSymbolToolStripMenuItem.PerformClick()

    End Sub

    ''' <summary>
    ''' Deletes through the port list's own menu item, then enables Edit and Delete only while a
    ''' port is still selected, so neither button is left enabled with nothing to act on.
    ''' </summary>
    Private Sub ToolStripPortDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Btn_DeletePort.Click
        If ListViewPort.DeleteSymbolToolStripMenuItem.Enabled = False Then
            ListViewPort.DeleteSymbolToolStripMenuItem.Enabled = True
        End If

        ListViewPort.SearchedFrom = "PORT"
        ListViewPort.DeleteSymbolToolStripMenuItem.PerformClick()

        If ListViewPort.ListViewExplorer.SelectedItems.Count > 0 Then
            Btn_EditPort.Enabled = True
            Btn_DeletePort.Enabled = True
        Else
            Btn_EditPort.Enabled = False
            Btn_DeletePort.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Wired to MouseDown rather than Click, so the add routine starts as soon as the button is
    ''' pressed.
    ''' </summary>
    Private Sub Btn_AddPort_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Btn_AddPort.MouseDown
        If ListViewPort.AddSymbolToolStripMenuItem.Enabled = False Then
            ListViewPort.AddSymbolToolStripMenuItem.Enabled = True
        End If

        ListViewPort.SearchedFrom = "PORT"
        ListViewPort.AddSymbolToolStripMenuItem.PerformClick()

    End Sub

#End Region

    ''' <summary>
    ''' Opens the port list's build-new-symbol routine in port mode, enabling the menu item first so
    ''' PerformClick takes effect.
    ''' </summary>
    Private Sub Btn_BuildNewPort_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Btn_BuildNewPort.Click
        If ListViewPort.BuildNewSymbolToolStripMenuItem.Enabled = False Then
            ListViewPort.BuildNewSymbolToolStripMenuItem.Enabled = True
        End If

        ListViewPort.SearchedFrom = "PORT"
        ListViewPort.BuildNewSymbolToolStripMenuItem.PerformClick()
    End Sub

#Region "Component Group"

    ''' <summary>
    ''' DoEvents pumps pending window messages so the dropdown can close and repaint before the type
    ''' list is rebuilt. Other queued events can run inside this handler at these points.
    ''' </summary>
    Private Sub CombCompGroup_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CombCompGroup.SelectedIndexChanged
        System.Windows.Forms.Application.DoEvents()
        System.Windows.Forms.Application.DoEvents()
        System.Windows.Forms.Application.DoEvents()
        System.Windows.Forms.Application.DoEvents()
        System.Windows.Forms.Application.DoEvents()

        ' Rebuilds the component type list for the new group, using the local source when that
        ' radio button is checked.
        PopulateComponentType(rbLocalComponentData.Checked, False)
        System.Windows.Forms.Application.DoEvents()
        System.Windows.Forms.Application.DoEvents()
        System.Windows.Forms.Application.DoEvents()
        System.Windows.Forms.Application.DoEvents()

        ' Runs last so the Search button reflects the rebuilt type list.
        ButtonSearchEnable()
    End Sub

#End Region

#Region "AutoSearch"

    ''' <summary>
    ''' Resets the linked-symbol and filter state, resolves the component type IDs, and then takes
    ''' one of three paths. It fetches online data when the filter asked for a type, fetches online
    ''' data when no IDs were resolved, and otherwise runs a model-code search and falls back to a
    ''' full symbol search.
    ''' </summary>
    Private Sub BtnSearch_Click(sender As Object, e As EventArgs) Handles BtnSearch.Click
        LblNoSymbol.Visible = False
        LinkedSymbolTableClick = False
        ' Must be Nothing before GetComponentTypeFilterData runs, because some of its branches
        ' append to the existing list rather than replacing it.
        CompTypeIDList = Nothing
        SelectedModelCode = String.Empty
        IsLinkedSymbolPopulate = False
        HyDrawSymbolListView.ShowLinkedContextMenu = True
        PictureBoxClrSymbolSearch.Enabled = False
        Dim ModelCode As String = TextModelCode.Text.Trim()
        Dim IsFiltered As Boolean = False
        Try
            Cursor.Current = Cursors.WaitCursor

            BaseSearchDataTable = Nothing

            DrawingSettings = ReadData(oActiveDocument)

            ' True only when the online source has a specific group but "all types"; the user has
            ' been told to pick a type at that point.
            IsFiltered = GetComponentTypeFilterData()
            If IsFiltered Then
                GetOnlineComponents(False)
                Cursor.Current = Cursors.Default
                Exit Sub
            ElseIf CompTypeIDList Is Nothing Then
                FPTComponentsFetched = False
                GetOnlineComponents(False)
                FPTComponentsFetched = True
                Cursor.Current = Cursors.Default
                Exit Sub
            End If

            'Search Using Model Code
            SearchWithModelCode(ModelCode)

            ' The full symbol search runs only when both the model code and the manufacturer
            ' filter are blank ("None"). Otherwise an empty or missing model-code result closes
            ' the results view.
            If ModelCode.Trim() = "" And CheckedComboBoxManufacturer.Text = "None" Then
                SearchSymbols()
            Else
                If BaseSearchDataTable Is Nothing Then
                    CloseSearchResult()
                ElseIf BaseSearchDataTable.Rows.Count = 0 Then
                    CloseSearchResult()
                End If
            End If
            Cursor.Current = Cursors.Default
        Catch ex As Exception
            ' Any failure in the search chain closes the results view rather than leaving stale
            ' results on screen.
            CloseSearchResult()
            Cursor.Current = Cursors.Default
        End Try
        Cursor.Current = Cursors.Default
    End Sub

    ''' <summary>
    ''' Gathers subsystem type IDs from the category selection, opens the subsystem symbol database
    ''' under the MenuData folder of the subsystem data path, and searches it by those IDs. Returns
    ''' True only when matches were found and shown.
    ''' </summary>
    Private Function SearchSubSystems() As Boolean
        Dim ComponentTypeData As New ComponentData
        Dim oDataTable As DataTable
        Dim ComponentDatabase As String
        Dim LibraryType As String
        Dim libraryName As String
        Dim sDBPath As String
        Dim oCUtility As CUtility
        Dim DatabaseName As String
        Dim aSymbolsData As SymbolLibraryData
        Dim Response As DialogResult
        ' The "all subsystem types" case collects the IDs of every component type that has a
        ' symbol, taken from column 0 of the returned table.
        Dim IsSubSystemTypeSelected As Boolean = (CombStackCategory.Text = resManager.GetString("AllSubSystemType"))
        If IsSubSystemTypeSelected Then
            Dim bAce As Boolean = (CombStackCategory.Text = resManager.GetString("AllSubSystemType"))
            If bAce Then
                oDataTable = ComponentTypeData.GetComponentTypesWithSymbol(Applicationid, True)

                If oDataTable IsNot Nothing Then
                    For i As Integer = 0 To oDataTable.Rows.Count - 1
                        If CompTypeIDList Is Nothing Then
                            ReDim CompTypeIDList(0)
                            CompTypeIDList(0) = CType(oDataTable.Rows(i).Item(0), Integer)
                        Else
                            ' ReDim Preserve to the current length grows the array by one. A
                            ' 2-item list becomes 3 items, and the new ID goes at index 2.
                            ReDim Preserve CompTypeIDList(CompTypeIDList.Length)
                            CompTypeIDList(CompTypeIDList.Length - 1) = CType(oDataTable.Rows(i).Item(0), Integer)
                        End If

                    Next
                End If

            Else
                oDataTable = ComponentTypeData.GetComponentTypesWithSymbol(Applicationid, IsSubSystem)

                If oDataTable IsNot Nothing Then
                    For i As Integer = 0 To oDataTable.Rows.Count - 1
                        CombStackCategory.Items.Add(oDataTable.Rows(i).Item(1))

                    Next
                End If

                Dim ComponentGroupName As String = ComponentTypeData.GetComponentGroupInternalName(CombCompGroup.Text)
                oDataTable = ComponentTypeData.GetComponentTypeFromComponentGroup(ComponentGroupName, Applicationid)

                If oDataTable IsNot Nothing Then
                    For i As Integer = 0 To oDataTable.Rows.Count - 1
                        Dim CompTypeID As Integer = ComponentTypeData.GetCompTypeIDFromCompType(oDataTable.Rows(i).Item(0), Applicationid)

                        If CompTypeIDList Is Nothing Then
                            ReDim CompTypeIDList(0)
                            CompTypeIDList(0) = CType(CompTypeID, Integer)
                        Else
                            ReDim CompTypeIDList(0)
                            CompTypeIDList(CompTypeIDList.Length - 1) = CType(CompTypeID, Integer)
                        End If
                    Next
                End If
            End If
        Else
            ' A single named category replaces the list with exactly one ID. ReDim Preserve to (0)
            ' keeps only element 0, or creates a one-element array when the list is Nothing.
            Dim CompTypeID As Integer = ComponentTypeData.GetCompTypeIDFromCompType(CombStackCategory.Text, Applicationid)
            ReDim Preserve CompTypeIDList(0)
            CompTypeIDList(0) = CompTypeID
        End If

        oCUtility = New CUtility()
        LibraryType = "Subsystems"
        ComponentDatabase = String.Empty
        libraryName = String.Empty
        DatabaseName = GetDatabaseNamebyLibraryNameSubSystem(LibraryType, ComponentDatabase, libraryName)
        ' The returned database name is joined under MenuData, and the result is appended to the
        ' subsystem data root to form the database file path.
        libraryName = "\MenuData\" + DatabaseName
        sDBPath = oCUtility.SubSystemDataPath + libraryName
        aSymbolsData = New SymbolLibraryData(sDBPath)

        SymbolsDataTable = aSymbolsData.SearchSymbols(CompTypeIDList)
        ' The library object is disposed right after the search so the database file is not kept
        ' open while results are shown.
        aSymbolsData.Dispose()
        aSymbolsData = Nothing

        lblResultStatus.Visible = False

        If SymbolsDataTable.Rows.Count > 0 Then
            ' Confirmation is asked only when there are no earlier subsystem results; answering No
            ' leaves the grid cleared and returns False.
            If SubSysSearchDataTable Is Nothing OrElse SubSysSearchDataTable.Rows.Count = 0 Then
                DGVSubSystem.DataSource = Nothing
                Response = MessageBox.Show(resManager.GetString("ThereAre") & SymbolsDataTable.Rows.Count & " " & resManager.GetString("SubsystemSymbolsFoundUsingSpecifiedCriteria") & vbCrLf &
                                                resManager.GetString("DoYouWantToPopulate"), resManager.GetString("LibraryExplorer"), MessageBoxButtons.YesNo, MessageBoxIcon.Information)

                If Response = DialogResult.No Then
                    Return False
                End If
            End If

            ' Warns when more than 200 rows match, for example 350 matches, and then still passes
            ' the full table on to be shown.
            If SymbolsDataTable.Rows.Count > 200 Then
                Dim oExc As New HyDrawException
                oExc.ShowHyDrawMessage(resManager.GetString("ThereAre") & SymbolsDataTable.Rows.Count & " " & resManager.GetString("ItemsMatchingToSearchCriteriaFirst200ItemsAreDisplayed"))
                oExc = Nothing
            End If

            PopulateSubSystemSearch(SymbolsDataTable)
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' Saves settings first, then shows the replace-by-model option and fills the subsystem list
    ''' with models that match the code, limited to the current type IDs. The data object is
    ''' disposed afterwards.
    ''' </summary>
    Private Sub SearchWithModelCodeSubSys(ModelCode As String)
        SaveSettings()
        Dim ModelCodeList As String = String.Empty
        chkReplaceByModel.Visible = True
        HyDrawSubSysListViewSearch.Enabled = True
        Dim aSubSystemData As New ComponentData()
        PopulateSubSystemModels("SubSystemModel", ModelCode, False, CompTypeIDList, aSubSystemData)

        If aSubSystemData IsNot Nothing Then
            aSubSystemData.Dispose()
            aSubSystemData = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Fills CompTypeIDList from the group, type and source selections. It returns True only in the
    ''' online case where a group was chosen without a type; every other path reaches the end and
    ''' returns False.
    ''' </summary>
    Private Function GetComponentTypeFilterData() As Boolean

        Dim ComponentData As New ComponentData

        'Filter Data according to Filter
        If rbVESTOnlineData.Checked Then
            ' For the online source, a specific group with "all types" is refused, and the user is
            ' asked to pick a type.
            If CombCompGroup.Text <> resManager.GetString("AllComponentGroups") And CombCompGroup.Text <> "" Then
                If CombCompType.Text = resManager.GetString("AllComponentTypes") Then
                    MsgBox(resManager.GetString("PleaseSelectTheComponentType"), MsgBoxStyle.ApplicationModal, MsgCaption)
                    Return True
                End If
            End If
        End If


        If CombCompType.Text = resManager.GetString("AllComponentTypes") Then
            If CombCompGroup.Text = resManager.GetString("AllComponentGroups") Then
                ' Clears the list only for "all groups and all types", so that every loaded type
                ' ID for the active source is added from scratch.
                CompTypeIDList = Nothing

                If Not RbtOEM.Checked Then
                    If oComponentType IsNot Nothing Then
                        For i As Integer = 0 To oComponentType.Rows.Count - 1

                            If CompTypeIDList Is Nothing Then
                                ReDim CompTypeIDList(0)
                                CompTypeIDList(0) = CType(oComponentType.Rows(i).Item(0), Integer)
                            Else
                                ReDim Preserve CompTypeIDList(CompTypeIDList.Length)
                                CompTypeIDList(CompTypeIDList.Length - 1) = CType(oComponentType.Rows(i).Item(0), Integer)
                            End If
                        Next
                    End If
                ElseIf RbtOEM.Checked Then
                    If oOEMComponentType IsNot Nothing Then
                        For i As Integer = 0 To oOEMComponentType.Rows.Count - 1

                            If CompTypeIDList Is Nothing Then
                                ReDim CompTypeIDList(0)
                                CompTypeIDList(0) = CType(oOEMComponentType.Rows(i).Item(0), Integer)
                            Else
                                ReDim Preserve CompTypeIDList(CompTypeIDList.Length)
                                CompTypeIDList(CompTypeIDList.Length - 1) = CType(oOEMComponentType.Rows(i).Item(0), Integer)
                            End If
                        Next
                    End If
                End If
            Else
                If Not RbtOEM.Checked Then
                    If oComponentType IsNot Nothing Then
                        For i As Integer = 0 To oComponentType.Rows.Count - 1
                            ' With a specific group on the local or online source, IDs come from
                            ' column 1 of the type table rather than column 0.
                            Dim CompTypeID As Integer = CType(oComponentType.Rows(i).Item(1), Integer)

                            If CompTypeIDList Is Nothing Then
                                ReDim CompTypeIDList(0)
                                CompTypeIDList(0) = CompTypeID
                            Else
                                ReDim Preserve CompTypeIDList(CompTypeIDList.Length)
                                CompTypeIDList(CompTypeIDList.Length - 1) = CompTypeID
                            End If
                        Next
                    End If
                ElseIf RbtOEM.Checked Then
                    If oOEMComponentType IsNot Nothing Then
                        If oOEMComponentType IsNot Nothing Then
                            For i As Integer = 0 To oOEMComponentType.Rows.Count - 1
                                Dim CompTypeID As Integer = CType(oOEMComponentType.Rows(i).Item(0), Integer)

                                If CompTypeIDList Is Nothing Then
                                    ReDim CompTypeIDList(0)
                                    CompTypeIDList(0) = CompTypeID
                                Else
                                    ReDim Preserve CompTypeIDList(CompTypeIDList.Length)
                                    CompTypeIDList(CompTypeIDList.Length - 1) = CompTypeID
                                End If
                            Next
                        End If
                    End If
                End If
            End If
        Else
            ' A specific type resolves to a single ID. Each source resolves the name through its
            ' own service: the online service, the manufacturer service with the selected
            ' manufacturer's database, or local component data.
            Dim CompTypeID As Integer
            If rbVESTOnlineData.Checked Then
                Dim hydrawDataService As New HyDrawComponentDataService()
                CompTypeID = hydrawDataService.GetCompTypeIDFromCompType(CombCompType.Text, Applicationid)
                hydrawDataService = Nothing

            ElseIf RbtOEM.Checked Then
                Dim CompData As OEMComponentDataService
                CompData = hydrawOEMServices

                ' The manufacturer database is picked by the combo box index, so OEMLibList must
                ' be in the same order as OEMManufacturerCombobox.
                CompTypeID = CompData.GetCompTypeIDFromCompTypeOEM(OEMLibList.GetOEMDatabaseName(OEMManufacturerCombobox.SelectedIndex), CombCompType.Text, OEMApplicationID)
            Else
                CompTypeID = ComponentData.GetCompTypeIDFromCompType(CombCompType.Text, Applicationid)
            End If
            ' Keeps only one element, so the list holds just this type's ID.
            ReDim Preserve CompTypeIDList(0)
            CompTypeIDList(0) = CompTypeID
        End If
        ComponentData.Dispose()
        ComponentData = Nothing
    End Function
    ''' <summary>
    ''' Builds CompTypeIDList for subsystems from the stack category. "All" adds every ID in column
    ''' 0 of oSubSystemType, and a single category replaces the list with one ID. The "all" branch
    ''' appends, so callers must clear the list first.
    ''' </summary>
    Private Sub GetComponentTypeFilterDataSubSystem()
        Dim CompTypeStr As String = CombStackCategory.Text

        Dim ComponentData As New ComponentData

        If CombStackCategory.Text = resManager.GetString("AllSubSystemType") Then
            If oSubSystemType IsNot Nothing Then
                For i As Integer = 0 To oSubSystemType.Rows.Count - 1
                    If CompTypeIDList Is Nothing Then
                        ReDim CompTypeIDList(0)
                        CompTypeIDList(0) = CType(oSubSystemType.Rows(i).Item(0), Integer)
                    Else
                        ReDim Preserve CompTypeIDList(CompTypeIDList.Length)
                        CompTypeIDList(CompTypeIDList.Length - 1) = CType(oSubSystemType.Rows(i).Item(0), Integer)
                    End If
                Next
            End If
        Else
            Dim CompTypeID As Integer = ComponentData.GetCompTypeIDFromCompType(CombStackCategory.Text, Applicationid)
            ReDim Preserve CompTypeIDList(0)
            CompTypeIDList(0) = CompTypeID
        End If

        ComponentData.Dispose()
        ComponentData = Nothing
    End Sub

#End Region

#End Region

End Class

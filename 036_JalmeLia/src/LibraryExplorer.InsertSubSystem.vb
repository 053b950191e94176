Imports Autodesk
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports HyDrawCAD_CommonFunction
Imports TalvaBex
Imports ObvaRia
Imports HyDrawCAD2024_LicenseCheck
Imports HyDrawCAD2024_Utility
Imports HyDrawSystem
Imports VestLocalization
Imports VESTDataGridViewAutoFilter

Partial Public Class LibraryExplorer
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Turns a table of drawing names (column 0) into "imagePath@drawingName@/Symbols" entries and
    ''' shows them in HyDrawSubSysListViewSearch. A drawing without an image path is left out. When
    ''' online data gives no matches at all, a local or corporate library message is shown instead
    ''' of the results.
    ''' </summary>
    Private Sub PopulateSubSystems(ByRef drawingNames As System.Data.DataTable, ByVal isOnlineData As Boolean)

        Dim DBPath, LibraryCategory, LibraryName, SubSysPath As String
        Dim oUtility As New CUtility
        DBPath = String.Empty
        LibraryName = String.Empty
        Dim DrawingNameArray() As String
        ' Starts with one slot. Each match grows the array by one and fills the slot before the
        ' new last one, so the last slot always stays empty.
        ReDim Preserve DrawingNameArray(0)
        Dim DrawingName, GetSymbolImage As String
        Dim ObjSubSyss As SymbolLibraryData = Nothing
        Dim dtSymbDetails As System.Data.DataTable
        Dim CurrentCount As Integer = 0
        Dim ObjGenData As HyDrawGenData = New HyDrawGenData()
        For i As Integer = 0 To drawingNames.Rows.Count - 1

            LibraryCategory = "SubSystems"
            If LibraryCategory.Trim <> String.Empty Then
                ' The library database name is looked up again on every row. LibraryName becomes
                ' "\MenuData\" plus that name, and the full path is SubSystemDataPath followed by
                ' it.
                Dim odbNmae As String = GetDatabaseNamebyLibraryName(LibraryCategory, DBPath, LibraryName)
                LibraryName = "\MenuData\" & odbNmae
                SubSysPath = oUtility.SubSystemDataPath & LibraryName
                If ObjSubSyss IsNot Nothing Then ObjSubSyss.Dispose()
                ObjSubSyss = New SymbolLibraryData(SubSysPath)
            End If

            If ObjSubSyss IsNot Nothing Then
                'Fetch drawing names to get symbol images.
                DrawingName = drawingNames.Rows(i)(0)

                'Fetch subsystem image from its drawing name
                GetSymbolImage = String.Empty
                ' Several detail rows may come back; the loop below keeps the Path of the last
                ' row.
                dtSymbDetails = ObjSubSyss.GetSymbolDetailsByDrawingName(DrawingName)
                GetSymbolImage = String.Empty

                If Not dtSymbDetails Is Nothing Then
                    For j As Integer = 0 To dtSymbDetails.Rows.Count - 1
                        GetSymbolImage = dtSymbDetails.Rows(j)("Path")
                    Next
                    If GetSymbolImage <> String.Empty Then
                        CurrentCount += 1
                        ' Example: the first match makes CurrentCount 1, so the array has slots 0
                        ' and 1 and slot 0 is filled. After two matches the Length is 3 and slot 2
                        ' is empty.
                        ReDim Preserve DrawingNameArray(CurrentCount)
                        DrawingNameArray(CurrentCount - 1) = GetSymbolImage & "@" & DrawingName & "@" & "/Symbols"
                        dtSymbDetails = Nothing
                    End If

                End If
            End If

        Next
        If ObjSubSyss IsNot Nothing Then
            ObjSubSyss.Dispose()
            ObjSubSyss = Nothing
        End If
        If ObjGenData IsNot Nothing Then
            ObjGenData.Dispose()
            ObjGenData = Nothing
        End If

        ' Because of the spare empty slot, a Length of 1 means no drawing produced an image path.
        If DrawingNameArray.Length = 1 Then

            ' For data that is not online, an empty result is still passed on to the list view and
            ' no message is shown.
            If isOnlineData Then

                ' IsLocalData chooses the wording: local library versus corporate library. Both
                ' messages add the same advice to update the library.
                If oUtility.IsLocalData Then

                    MsgBox(resManager.GetString("TheSymbolDoesnotExistInYourLocalLibrary") & vbNewLine &
                               resManager.GetString(
                           "UpdateTheSymbolLibraryUsingTheHydrawLibraryManagerIfYouDoNotHaveAccessPermissionsToUpdateTheLibraryContactYourSystemAdministrator"),
                           MsgBoxStyle.ApplicationModal,
                           FPtMsgCaption)

                Else

                    MsgBox(resManager.GetString("TheSymbolDoesnotExistInYourCorporateLibrary") & vbNewLine &
                               resManager.GetString(
                           "UpdateTheSymbolLibraryUsingTheHydrawLibraryManagerIfYouDoNotHaveAccessPermissionsToUpdateTheLibraryContactYourSystemAdministrator"),
                           MsgBoxStyle.ApplicationModal,
                           FPtMsgCaption)
                End If
                Exit Sub
            End If

        End If


        Try
            ' The list view is tagged with its source before it is filled.
            HyDrawSubSysListViewSearch.SearchedFrom = "SEARCHSUBSYSTEM"
            HyDrawSubSysListViewSearch.DisplaySymbols(oUtility.SubSystemDataPath, DrawingNameArray, False, "", False, Nothing)
            LblHelp.Text = InsertStatusMsg
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.ApplicationModal, FPtMsgCaption)
        Finally

        End Try

    End Sub

    ''' <summary>
    ''' AutoCAD command that inserts the symbol chosen in the panel. It runs a licence check, reads
    ''' the symbol's item ID, type, component type and path from the subsystem database, configures
    ''' CInsertSymbol, and inserts the symbol as a block or exploded in one transaction. It then
    ''' sets the colour and selects the symbol before committing. After the commit, block insertions
    ''' also get their child assembly IDs, balloon rotation and a regeneration.
    ''' </summary>
    <AutoCAD.Runtime.CommandMethod("InsertSubSys")>
    Public Sub InsertSubSys()

        Dim SAngle As Boolean = False
        Dim ObjId As ObjectId = Nothing
        Dim clearSymbol As Boolean = False
        Dim oLicence As CLicenseCheck

        Dim DwgName, Itemid, item_id, Path, ComponentType As String

        Try

            If SelectedSymbolName = String.Empty Then
                Exit Sub
            End If
            oLicence = New CLicenseCheck
            Dim LicenseAcheived As String = String.Empty
            ' A failed licence check ends the command before the drawing is opened for any change.
            If Not oLicence.CheckLicenseOnCommandRun(LicenseAcheived) Then
                oLicence = Nothing
                Exit Sub
            End If

            oLicence = Nothing
            oUtility = New CUtility
            ObjId = Nothing

            ' DwgName and DwgPath both hold the file name of SelectedSymbolName. DwgPath is the
            ' one given to the inserter and compared with model-code symbol names.
            DwgName = oUtility.GetFileName(SelectedSymbolName)
            Path = String.Empty
            Itemid = String.Empty
            item_id = String.Empty
            Dim LibName As String = String.Empty
            Dim datalibrary As String = String.Empty
            ComponentType = String.Empty
            ' datalibrary is replaced next with "\MenuData\" plus the database name, and then
            ' prefixed with SubSystemDataPath. LibName is what the inserter later gets as
            ' DataLibrary.
            Dim DatabaseName As String = GetDatabaseNamebyLibraryNameSubSystem("Subsystems", LibName, datalibrary)
            datalibrary = "\MenuData\" & DatabaseName
            Dim DwgPath As String = oUtility.GetFileName(SelectedSymbolName)
            ' Only the text before the first dot is used as the lookup key. Example: "Pump.A.dwg"
            ' splits into "Pump", "A" and "dwg", and "Pump" is searched.
            Dim NewDwgPath() As String = DwgPath.Split(".")
            datalibrary = oUtility.SubSystemDataPath & datalibrary
            Dim SymbolPath As String = oUtility.SubSystemDataPath & "\Symbols"
            Dim ObjNodeData = New CNodeData
            ' This call fills Itemid, item_id, ComponentType and Path. If no details are found,
            ' the command ends without opening a transaction.
            If ObjNodeData.GetSymbolDetailsByDrawingName(datalibrary, NewDwgPath(0), Itemid, item_id, ComponentType, Path) = False Then
                Exit Sub
            End If
            ObjNodeData = Nothing


            Dim ObjSymbolInsert As New CInsertSymbol

            Using Trans As Transaction = oActiveDocument.Database.TransactionManager.StartTransaction()

                Dim drawingpath As String = SymbolPath & "\" & Itemid & "\" & Itemid & "dwg"
                ObjSymbolInsert.DrawingFolderPath = drawingpath
                ObjSymbolInsert.DrawingName = DwgPath

                ' A replacement ID forces exploded insertion. It also skips the post-commit block
                ' processing at the end of the command.
                If TextSubSystemReplace <> String.Empty Then
                    ObjSymbolInsert.ItemID = TextSubSystemReplace
                    clearSymbol = True
                End If
                ObjSymbolInsert.DataLibrary = LibName
                ObjSymbolInsert.ComponentType = ComponentType
                ObjSymbolInsert.SymbolType = item_id
                ObjSymbolInsert.IsSubSystem = True
                ObjSymbolInsert.AskInsertionPoint = AskForSymbolInsertionPoint

                ' Each non-matching row clears ModelCode, and the first matching row sets it and
                ' stops. Example: rows "A" and "B" with DwgPath "B.dwg" set the code. Rows "A" and
                ' "C" leave it empty. With no rows, ModelCode is never assigned.
                If (SelectedSubSystemModelCode IsNot Nothing) AndAlso (SelectedSubSystemModelCode.Trim() <> "") Then

                    Dim oComponentData As New ComponentData()
                    Dim dt2 = oComponentData.GetSymbolNamesFromModelCode(SelectedSubSystemModelCode.Trim())
                    For Each dr As DataRow In dt2.Rows

                        If dr(0) & ".dwg" = DwgPath Then

                            ObjSymbolInsert.ModelCode = SelectedSubSystemModelCode
                            Exit For
                        Else

                            ObjSymbolInsert.ModelCode = String.Empty

                        End If
                    Next

                End If
                ObjSymbolInsert.InsertPointX = SymbolInsertionPoint.X
                ObjSymbolInsert.InsertPointY = SymbolInsertionPoint.Y
                ObjSymbolInsert.InsertPointZ = SymbolInsertionPoint.Z

                ' A library in COMPONENT or PORT edit mode, compared without case, also forces
                ' exploded insertion.
                Dim LibMode As String = GetLibraryModeInEdit()

                If (LibMode.ToUpper.Equals("COMPONENT")) Or (LibMode.ToUpper.Equals("PORT")) Then clearSymbol = True

                ' clearSymbol decides the path: exploded insertion or a block insertion. Both fill
                ' ObjId with the new object.
                If clearSymbol Then
                    If ObjSymbolInsert.InsertExplodedSymbol(ObjId, Path, False) = False Then
                        Exit Sub
                    End If
                Else
                    If ObjSymbolInsert.InsertSymbol(ObjId, Path, False) = False Then
                        Exit Sub
                    End If
                End If

                ' A non-zero angle after insertion is remembered so the balloons can be rotated
                ' once the transaction has ended.
                If ObjSymbolInsert.angleR <> 0 Then
                    SAngle = True
                End If
                ' Colour and selection are applied before Commit, so they are committed together
                ' with the insertion.
                SetSymbolColorPerSetting(ObjId)

                ObjSymbolInsert = Nothing
                SelectSymbol(ObjId, Trans)

                Trans.Commit()

                oActiveDocument.Editor.UpdateScreen()

            End Using

        Catch ex As AutoCAD.Runtime.Exception
            MsgBox(ex.Message, MsgBoxStyle.ApplicationModal, FPtMsgCaption)
            Exit Sub
        End Try

        ' Runs outside the insertion transaction. Only for block insertions, it updates child
        ' assembly IDs, rotates balloons if the symbol was rotated, and regenerates the symbol
        ' along with the objects SelectPolygonCrossing returns for it.
        oSymbolProperty = New SymbolProperty(oActiveDocument)
        If Not clearSymbol Then

            oSymbolProperty.UpadateSubSystemChildAssemblyID(ObjId)
            If SAngle = True Then
                DrawRotatedBalloon(ObjId)
            End If
            Dim ObjCommand As New CCommand(oActiveDocument)
            Dim ObjCollection = ObjCommand.SelectPolygonCrossing(ObjId)
            ObjCollection.Add(ObjId)
            RegenEntity(ObjCollection)
            ObjCommand = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Works in its own transaction on a symbol that is already committed. It first rotates the
    ''' subsystem balloons. It then gathers every block reference nested in the symbol's definition
    ''' and aligns their child balloons. Any exception aborts the transaction, and Finally always
    ''' disposes it.
    ''' </summary>
    Private Sub DrawRotatedBalloon(SymbolObjId As ObjectId)

        Dim trans As Transaction = oActiveDocument.Database.TransactionManager.StartTransaction()
        Try
            Dim oCCommand As New CCommand
            Dim UsedSymbol As BlockReference = trans.GetObject(SymbolObjId, OpenMode.ForRead)
            oCCommand.RotateBalloonsForSubSystem(oActiveDocument, UsedSymbol)

            Dim oBlockTableRecord As BlockTableRecord = trans.GetObject(UsedSymbol.BlockTableRecord, OpenMode.ForRead)
            Dim oAssSymColleciton As New ObjectIdCollection

            For Each oAssSymID As ObjectId In oBlockTableRecord
                ' "INSERT" is the DXF class name of a block reference, so only nested symbols are
                ' collected.
                If (oAssSymID.ObjectClass.DxfName.ToUpperInvariant().Equals("INSERT")) Then

                    oAssSymColleciton.Add(oAssSymID)
                End If
            Next
            oCCommand.AlignChildBalloonsAfterRotation(oAssSymColleciton, trans)
            trans.Commit()

        Catch oEX As Exception
            trans.Abort()
        Finally
            trans.Dispose()
        End Try


    End Sub
    Sub TempBalloon(ByVal SymbID As ObjectId)

        Try
            Using trans As Autodesk.AutoCAD.DatabaseServices.Transaction = oActiveDocument.Database.TransactionManager.StartTransaction()
                Dim vsnBlkRef As BlockReference = DirectCast(trans.GetObject(SymbID, OpenMode.ForWrite), BlockReference)
                trans.Commit()
            End Using
        Catch exx As AutoCAD.Runtime.Exception
        End Try


    End Sub

    Sub ExpandedSubSysSearch()

    End Sub
    ''' <summary>
    ''' Shows the search criteria: Panel1 is expanded, Panel2 collapsed and the advanced-search
    ''' panel made visible. Edit controls are hidden when BtnEditMode is visible or IsOpenINBE is
    ''' true. Otherwise the edit panel is shown with every folder and symbol button disabled.
    ''' </summary>
    Sub ExpandedLabelSearchSubSys()

        SplitContainerSubSystemMain.Panel1Collapsed = False
        SplitContainerSubSystemMain.Panel2Collapsed = True
        PanelAdvSearchSubsystem.Visible = True

        If BtnEditMode.Visible Or IsOpenINBE() Then
            PanelEditControlSubsystem.Visible = False
        Else
            PanelEditControlSubsystem.Visible = True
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

        ' Panel2 keeps its size when the container resizes. The splitter goes to 42, passed
        ' through ChangeDimValueAccordingToDPI.
        SplitContainerSubSystemMain.FixedPanel = FixedPanel.Panel2
        SplitContainerSubSystemMain.SplitterDistance = CUtility.ChangeDimValueAccordingToDPI(42, Me)
        LblHelp.Text = resManager.GetString("SpecifySearchCriteriaAndClickSearch")
    End Sub
    ''' <summary>
    ''' ImageIndex serves as the state: 1 means the result list is collapsed. Clicking then expands
    ''' both panels with the splitter at 233 after DPI scaling. Index 0 collapses Panel1. The edit
    ''' panel follows the same BtnEditMode and IsOpenINBE rule as the search view.
    ''' </summary>
    Sub ExpandedLabelSearchSubSysResult()
        If LblSubSysSearchResultColapse.ImageIndex = 1 Then
            LblSubSysSearchResultColapse.ImageIndex = 0
            SplitContainerSubsysSearch.Panel1Collapsed = False
            SplitContainerSubsysSearch.Panel2Collapsed = False

            SplitContainerSubsysSearch.SplitterDistance = CUtility.ChangeDimValueAccordingToDPI(233, Me)

        Else
            LblSubSysSearchResultColapse.ImageIndex = 1

            SplitContainerSubsysSearch.Panel1Collapsed = True
            SplitContainerSubsysSearch.Panel2Collapsed = False

        End If
        If IsOpenINBE() Then
            PanelEditSubsysSearch.Visible = False
        Else
            If Not BtnEditMode.Visible Then
                PanelEditSubsysSearch.Visible = True
                ShowHideEditButtonsSubsystem()
            Else
                PanelEditSubsysSearch.Visible = False
            End If
        End If

    End Sub

    ''' <summary>
    ''' Search is enabled only when some criterion differs from its default. Example: a blank model
    ''' code, manufacturer showing the localized "All" and category showing "AllSubSystemType" leave
    ''' the button disabled. Any one change enables it.
    ''' </summary>
    Private Sub ButtonSearchSubSysEnable()
        BtnSearchSubSystem.Enabled = False

        If Not TxtSubSystemModelCode.Text.Trim = "" Then BtnSearchSubSystem.Enabled = True

        If Not CombStackManufacturer.Text = resManager.GetString("All") Then BtnSearchSubSystem.Enabled = True

        If Not CombStackCategory.Text = resManager.GetString("AllSubSystemType") Then BtnSearchSubSystem.Enabled = True
    End Sub

    Private Sub SearchSubSysCriteriaDisable()
        ResetSubsystemControls()
    End Sub

    ''' <summary>
    ''' Makes the no-data label visible and docks it to fill its container.
    ''' </summary>
    Private Sub ShowHidePanelSubSystem()
        LblSubsysNodata.Visible = True
        LblSubsysNodata.Dock = DockStyle.Fill
    End Sub

    Private Sub PictBoxSearchSymbol_MouseHover(sender As Object, e As EventArgs)

    End Sub

    Private Sub PictBoxSearchSymbol_MouseLeave(sender As Object, e As EventArgs)

    End Sub

    Private Sub PictureBoxReset_MouseHover(sender As Object, e As EventArgs)

    End Sub

    Private Sub PictureBoxReset_MouseLeave(sender As Object, e As EventArgs)

    End Sub
    ''' <summary>
    ''' Clears the shown results and the base-model grid selection, and disables the clear icon
    ''' itself until SetButtonState and other code change things again.
    ''' </summary>
    Private Sub PictureBoxClrSymbolSearch_Click(sender As Object, e As EventArgs) Handles PictureBoxClrSymbolSearch.Click
        PictureBoxClrSymbolSearch.Enabled = False
        LsSearchedSymbol.ClearDisplayedItems()
        DGVBaseModels.ClearSelection()
        SetButtonState()

    End Sub

    ''' <summary>
    ''' Switches to the linked-symbol view: the search panel collapses, its edit controls hide and
    ''' the linked grid panel opens.
    ''' </summary>
    Public Sub LinkedSymbolMenuItem_Click()
        SplitContainerSearch.Panel1Collapsed = True
        PanelEditControlsInSearch.Visible = False
        SplitContainerLinkedSymbol.Panel2Collapsed = False

    End Sub

    ''' <summary>
    ''' Binds the linked model rows in TemDt to DGVLinkedSymbol with auto-filter headers and
    ''' unit-aware display names, then rearranges the panel for the linked view. A click from the
    ''' list is ignored while the linked panel is closed, so list clicks only refresh a view that is
    ''' already open. Other callers always open it.
    ''' </summary>
    Private Sub LsSearchedSymbol_SymbolLinkedClick(DwgName As String, TemDt As System.Data.DataTable, ByVal FromList As Boolean) Handles LsSearchedSymbol.SymbolLinkedClick
        Try
            If SplitContainerLinkedSymbol.Panel2Collapsed = True Then
                If FromList Then
                    Exit Sub

                End If
            End If
            LinkedSymbolTableClick = True
            LinkedSymbolMenuItem_Click()
            SelectedSymbolName = DwgName
            ' The drawing unit read from the active document's data decides how
            ' GetPropertyDisplayname labels each property.
            Dim objUtl = CUtility.ReadData(oActiveDocument)
            Dim oUnit As Utilities.EnumUnitType = objUtl.DrawingUnit
            objUtl = Nothing
            ' The data source is detached and the columns are cleared first, so columns from an
            ' earlier table with a different layout are not kept.
            DGVLinkedSymbol.DataSource = Nothing

            DGVLinkedSymbol.Columns.Clear()
            Dim BindingSourceLs As New BindingSource(TemDt, Nothing)
            DGVLinkedSymbol.DataSource = BindingSourceLs
            Dim ComponentDataCls As New ComponentData
            If DGVLinkedSymbol.Columns.Contains("ModelCodeId") Then
                DGVLinkedSymbol.Columns("ModelCodeId").Visible = False
            End If


            For Each column As DataGridViewColumn In DGVLinkedSymbol.Columns

                ' Every column gets an auto-filter header so the grid can be filtered by column
                ' values.
                column.HeaderCell = New DataGridViewAutoFilterColumnHeaderCell(column.HeaderCell)
                column.HeaderText = ComponentDataCls.GetPropertyDisplayname(column.Name, oUnit)
                ' Width asks for 6 pixels per header character. Example: a 9-character header asks
                ' for 54, but the MinimumWidth of 80 set below still applies.
                If column.Width < column.HeaderText.Length * 6 Then
                    column.Width = column.HeaderText.Length * 6
                End If
                If Not column.Frozen Then column.AutoSizeMode = DataGridViewAutoSizeColumnMode.None

                column.MinimumWidth = 80

            Next
            ComponentDataCls.Dispose()
            ComponentDataCls = Nothing
            oUnit = 0
            IsLinkedSymbolPopulate = True
            ' An empty TemDt has no row 0. The outer Catch then ends the method, and the remaining
            ' layout steps are skipped.
            DGVLinkedSymbol.Rows(0).Selected = True
            ' The ModelCode column is shown first, while index 0 in data order is the one frozen
            ' below.
            DGVLinkedSymbol.Columns("ModelCode").DisplayIndex = 0
            DGVLinkedSymbol.AutoResizeColumns()
            DGVLinkedSymbol.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.DisplayedCells
            DGVLinkedSymbol.AllowUserToResizeColumns = True
            DGVLinkedSymbol.Columns(0).Frozen = True
            BtnBack.Visible = True
            BtnBack.Tag = "Symbol"
            BtnShowLinkedModel.Visible = True
            If BtnEditMode.Visible Or IsOpenINBE() Then
                PanelEditControlsInSearch.Visible = False
            Else
                PanelEditControlsInSearch.Visible = True
            End If
            LblAvLinkedSymbolColapse.ImageIndex = 0

            PanelAvlSymbols.Visible = False

            BtnSearchModelCode.Visible = False

            BtnViewDatatSheet.Visible = False
            BtnViewModelProp.Visible = False
            ' The bottom panel moves into Panel2 so it stays with the grid when
            ' LblAvLinkedSymbolColapse collapses Panel1.
            SplitContainerLinkedSymbol.Panel1.Controls.Remove(PanelReplaceSymbolBottm)
            SplitContainerLinkedSymbol.Panel2.Controls.Add(PanelReplaceSymbolBottm)
            Try


                ' Setting SplitterDistance throws when the value does not fit the container, so
                ' this step has its own Try and only it is skipped on failure.
                SplitContainerLinkedSymbol.SplitterDistance = CUtility.ChangeDimValueAccordingToDPI(250, Me)
                ' The last column fills the remaining width only when the grid has at least two
                ' columns.
                If DGVLinkedSymbol.Columns.Count - 1 > 0 Then
                    DGVLinkedSymbol.Columns(DGVLinkedSymbol.Columns.Count - 1).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                End If
            Catch
            End Try
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' ImageIndex 0 means the available-symbols panel is open and 1 means it is collapsed. Each
    ''' click flips both the index and the panel.
    ''' </summary>
    Private Sub LblAvLinkedSymbolColapse_Click(sender As Object, e As EventArgs) Handles LblAvLinkedSymbolColapse.Click
        If LblAvLinkedSymbolColapse.ImageIndex = 0 Then
            LblAvLinkedSymbolColapse.ImageIndex = 1

            SplitContainerLinkedSymbol.Panel1Collapsed = True
        Else
            LblAvLinkedSymbolColapse.ImageIndex = 0

            SplitContainerLinkedSymbol.Panel1Collapsed = False
        End If
    End Sub


    ''' <summary>
    ''' A double-click on the grid reuses the symbol double-click handler, using the
    ''' SelectedSymbolName stored by the linked click.
    ''' </summary>
    Private Sub DGVLinkedSymbol_MouseDoubleClick(sender As Object, e As MouseEventArgs) Handles DGVLinkedSymbol.MouseDoubleClick
        LinkedSymbolTableClick = True
        LsSearchedSymbol_SymbolDoubleClick(SelectedSymbolName)
    End Sub

    Private Sub PictureBoxClrSymbolSearch_MouseHover(sender As Object, e As EventArgs)
        ' The icon zooms on hover only while it is enabled. Leaving always restores CenterImage.
        If PictureBoxClrSymbolSearch.Enabled Then
            PictureBoxClrSymbolSearch.SizeMode = PictureBoxSizeMode.Zoom
        End If
    End Sub

    Private Sub PictureBoxClrSymbolSearch_MouseLeave(sender As Object, e As EventArgs)
        PictureBoxClrSymbolSearch.SizeMode = PictureBoxSizeMode.CenterImage
    End Sub

    Private Sub BtnClearSubsystem_Click(sender As Object, e As EventArgs)

    End Sub

    Private Sub LblSubSysSearchResultColapse_Click(sender As Object, e As EventArgs) Handles LblSubSysSearchResultColapse.Click
        ExpandedLabelSearchSubSysResult()
    End Sub


    Private Sub BtnClearSubsystem_MouseLeave(sender As Object, e As EventArgs)
    End Sub

    Private Sub BtnClearSubsystem_MouseHover(sender As Object, e As EventArgs)

    End Sub

    ''' <summary>
    ''' The application ID is looked up from the combo text. Component groups are reloaded only when
    ''' the OEM option is not checked.
    ''' </summary>
    Private Sub cmbApplication_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbApplication.SelectedIndexChanged
        Dim objGenData As New HyDrawGenData()
        Applicationid = objGenData.GetApplicationID(cmbApplication.Text)
        If Not RbtOEM.Checked Then
            PopulateComponentGroup(True)
        End If
        objGenData.Dispose()
        objGenData = Nothing
    End Sub

    ''' <summary>
    ''' Key presses, such as arrow navigation, rerun the base-model click handling so the selection
    ''' effects follow the keyboard.
    ''' </summary>
    Private Sub DGVBaseModels_KeyUp(sender As Object, e As KeyEventArgs) Handles DGVBaseModels.KeyUp
        DGVBaseModels_MouseClick1(False)
    End Sub

End Class

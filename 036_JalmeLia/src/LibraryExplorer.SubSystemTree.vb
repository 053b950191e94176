Imports System.Data.OleDb
Imports HyDrawCAD2024_Utility
Imports HyDrawCAD2024_Utility.Settings
Imports CalvaTec
Imports HyDrawSystem
Imports VestLocalization


Partial Public Class LibraryExplorer
    Inherits System.Windows.Forms.UserControl

#Region "Subsystem Events"
#Region " TreeView Events "
    ''' <summary>
    ''' Selects whatever node is under the cursor, so clicking empty space sets SelectedNode to
    ''' Nothing and clears the selection. A right click sets which context-menu items are enabled,
    ''' and a left click does the same for the folder toolbar and buttons. Expand is enabled only
    ''' for a collapsed node with children, and Collapse only for an expanded node with children. A
    ''' leaf therefore gets neither, whatever its state.
    ''' </summary>
    Private Sub TreeViewSubSystem_MouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles TreeViewSubSystem.MouseDown
        Dim treeViewSubSysNode As TreeNode = TreeViewSubSystem.GetNodeAt(e.X, e.Y)
        TreeViewSubSystem.SelectedNode = treeViewSubSysNode
        If e.Button = Windows.Forms.MouseButtons.Right Then
            If treeViewSubSysNode Is Nothing Then
                RenameToolStripMenuItemSubSys.Enabled = False
                DeleteToolStripMenuItemSubSys.Enabled = False
                ExpandToolStripMenuItemSubSys.Enabled = False
                CollapseToolStripMenuItemSubSys.Enabled = False
            Else
                RenameToolStripMenuItemSubSys.Enabled = True
                DeleteToolStripMenuItemSubSys.Enabled = True
                If Not treeViewSubSysNode.IsExpanded Then
                    If treeViewSubSysNode.Nodes.Count = 0 Then
                        ExpandToolStripMenuItemSubSys.Enabled = False
                    Else
                        ExpandToolStripMenuItemSubSys.Enabled = True
                    End If
                Else
                    ExpandToolStripMenuItemSubSys.Enabled = False
                End If

                If treeViewSubSysNode.IsExpanded Then
                    If treeViewSubSysNode.Nodes.Count = 0 Then
                        CollapseToolStripMenuItemSubSys.Enabled = False
                    Else
                        CollapseToolStripMenuItemSubSys.Enabled = True
                    End If
                Else
                    CollapseToolStripMenuItemSubSys.Enabled = False
                End If
            End If

            ' The real folder context menu is attached only in edit mode and only when
            ' IsOpenINBE() is False. In every other case an empty ContextMenuStrip is attached, so
            ' the right click opens nothing instead of a menu left over from an earlier click.
            If BtnEditMode.Tag = True Then
                If Not IsOpenINBE() Then
                    TreeViewSubSystem.ContextMenuStrip = ContextMenuStripSubSys
                Else
                    TreeViewSubSystem.ContextMenuStrip = New ContextMenuStrip
                End If
            Else
                TreeViewSubSystem.ContextMenuStrip = New ContextMenuStrip
            End If

        ElseIf e.Button = Windows.Forms.MouseButtons.Left Then
            ' SelectedNode was set just above from the hit test, so this branch enables or
            ' disables the whole group of folder actions, including move up and move down, based
            ' on whether a node was actually hit.
            If TreeViewSubSystem.SelectedNode Is Nothing Then
                tsbRenameFolderSubSys.Enabled = False
                tsbDeleteFolderButSubSys.Enabled = False
                Btn_RenameFolder_SubSystem.Enabled = False
                Btn_DeleteFolder_SubSystem.Enabled = False
                tsbFolderSeperatorSubSystem.Enabled = False
                tsbMoveUpFolderSubsystem.Enabled = False
                tsbMoveDownFolderSubsystem.Enabled = False
            Else
                tsbRenameFolderSubSys.Enabled = True
                tsbDeleteFolderButSubSys.Enabled = True
                Btn_RenameFolder_SubSystem.Enabled = True
                Btn_DeleteFolder_SubSystem.Enabled = True
                tsbFolderSeperatorSubSystem.Enabled = True
                tsbMoveUpFolderSubsystem.Enabled = True
                tsbMoveDownFolderSubsystem.Enabled = True
            End If
        End If
    End Sub
    Private Sub TreeViewSubSystem_MouseUp(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles TreeViewSubSystem.MouseUp
        ' NodeMouseClick and the list view's GotFocus set LblHelp to InsertStatusMsg once a
        ' folder's symbols are on show. While that text stands, the mouse-up leaves selection and
        ' button states exactly as the mouse-down left them.
        If LblHelp.Text = InsertStatusMsg Then
            Exit Sub
        End If

        Dim treeViewSubSysNode As TreeNode = TreeViewSubSystem.GetNodeAt(e.X, e.Y)
        TreeViewSubSystem.SelectedNode = treeViewSubSysNode

        ' Repeats the mouse-down rules. On an empty spot only the rename and delete buttons are
        ' switched off, and the Expand and Collapse items keep their earlier states.
        If e.Button = Windows.Forms.MouseButtons.Right Then
            If treeViewSubSysNode Is Nothing Then
                Btn_RenameFolder_SubSystem.Enabled = False
                Btn_DeleteFolder_SubSystem.Enabled = False
            Else
                If Not treeViewSubSysNode.IsExpanded Then
                    If treeViewSubSysNode.Nodes.Count = 0 Then
                        ExpandToolStripMenuItemSubSys.Enabled = False
                    Else
                        ExpandToolStripMenuItemSubSys.Enabled = True
                    End If
                Else
                    ExpandToolStripMenuItemSubSys.Enabled = False
                End If
                If treeViewSubSysNode.IsExpanded Then
                    If treeViewSubSysNode.Nodes.Count = 0 Then
                        CollapseToolStripMenuItemSubSys.Enabled = False
                    Else
                        CollapseToolStripMenuItemSubSys.Enabled = True
                    End If
                Else
                    CollapseToolStripMenuItemSubSys.Enabled = False
                End If
                Btn_RenameFolder_SubSystem.Enabled = True
                Btn_DeleteFolder_SubSystem.Enabled = True
            End If

            ' Besides choosing the menu as the mouse-down does, edit mode also refreshes the move
            ' up and move down state with no node passed.
            If BtnEditMode.Tag = True Then
                If Not IsOpenINBE() Then
                    TreeViewSubSystem.ContextMenuStrip = ContextMenuStripSubSys
                    SetMoveUpMoveDownButtonStateSubsys(Nothing)
                Else
                    TreeViewSubSystem.ContextMenuStrip = New ContextMenuStrip
                End If
            Else
                TreeViewSubSystem.ContextMenuStrip = New ContextMenuStrip
            End If
        ElseIf e.Button = Windows.Forms.MouseButtons.Left Then
            If TreeViewSubSystem.SelectedNode Is Nothing Then
                tsbRenameFolderSubSys.Enabled = False
                tsbDeleteFolderButSubSys.Enabled = False
                Btn_RenameFolder_SubSystem.Enabled = False
                Btn_DeleteFolder_SubSystem.Enabled = False
                tsbFolderSeperatorSubSystem.Enabled = False
                tsbMoveUpFolderSubsystem.Enabled = False
                tsbMoveDownFolderSubsystem.Enabled = False
            Else
                tsbRenameFolderSubSys.Enabled = True
                tsbDeleteFolderButSubSys.Enabled = True
                Btn_RenameFolder_SubSystem.Enabled = True
                Btn_DeleteFolder_SubSystem.Enabled = True
                tsbFolderSeperatorSubSystem.Enabled = True
                tsbMoveUpFolderSubsystem.Enabled = True
                tsbMoveDownFolderSubsystem.Enabled = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' A single left click on a folder with children only toggles it open or shut. A click on a
    ''' leaf loads that folder's symbols into the list view and swaps the split container to the
    ''' list panel. Any exception raised on the way ends the handler through the Catch, which
    ''' shows its message, leaving whatever was already changed.
    ''' </summary>
    Private Sub TreeViewSubSystem_NodeMouseClick(sender As Object, e As TreeNodeMouseClickEventArgs) Handles TreeViewSubSystem.NodeMouseClick
        Try
            If e.Button = Windows.Forms.MouseButtons.Left Then
                ' The toggle happens on one click only. The handler then exits early, so folders
                ' with children never load symbols into the list.
                If e.Node.Nodes.Count > 0 And e.Clicks = 1 Then
                    e.Node.TreeView.SelectedNode = e.Node
                    If e.Node.IsExpanded Then
                        e.Node.Collapse()
                    Else
                        e.Node.Expand()
                    End If
                    ShowHideEditButtonsSubsystem()
                    Exit Sub
                End If
                If e.Node.Nodes.Count = 0 Then
                    ' Fetches the menu data again on every leaf click and asks it for the rows of
                    ' the page whose ID is stored in the node's Tag.
                    libSubsystemMenuData = GetSubsystemMenuData()
                    Dim tempTable As DataTable = libSubsystemMenuData.GetPageData(e.Node.Tag)
                    If tempTable.Rows.Count <= 0 And e.Clicks = 2 And e.Node.Nodes.Count > 0 Then
                        Exit Sub
                    End If
                    ' Nodes without an ID in Tag stop here, before any list or panel state is
                    ' touched.
                    If e.Node.Tag Is Nothing Then
                        Exit Sub
                    End If
                    mvrSubsystemFolderID = e.Node.Tag
                    ' The Tag must convert to a Short, which means a value from -32768 to 32767.
                    ' Anything outside that range raises an overflow, which the Catch reports, so
                    ' the list is not filled.
                    PopulateImagesWithDisplayOrderInSubSys(CShort(e.Node.Tag), tempTable, False, "")
                    ' Collapsing Panel1 and expanding Panel2 leaves only the symbol list visible
                    ' in the split container.
                    SplitContainerSubSysLibrary.Panel1Collapsed = True
                    SplitContainerSubSysLibrary.Panel2Collapsed = False
                    ListViewSusSystem.Visible = True
                    ' Putting InsertStatusMsg in the help label also makes
                    ' TreeViewSubSystem_MouseUp return early from now on.
                    LblHelp.Text = InsertStatusMsg
                    SetComponentTypeforsubsystem(e.Node.Tag)
                    ShowHideEditButtonsSubsystem()
                    SearchAndNavigatorSubsystem.SetTreeView(TreeViewSubSystem)
                End If
                ' Runs for every left click, for parents that did not exit above as well as for
                ' leaves, so the move buttons follow the clicked node.
                SetMoveUpMoveDownButtonStateSubsys(e.Node)
            End If

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, resManager.GetString("LibraryExplorer"))
        End Try
    End Sub



#End Region

#Region " ListView Events "
    ''' <summary>
    ''' Raised by the list view with two flags: whether a symbol is selected and whether it already
    ''' has a DWG. Build and Add stay enabled in both cases because they do not depend on a
    ''' selection.
    ''' </summary>
    Private Sub ListViewSusSystem_ControlListViewClick(ByVal sender As Object, SymbolSelected As Boolean, DWGSymbolExist As Boolean) Handles ListViewSusSystem.ControlListViewClick
        If SymbolSelected = True Then
            Btn_BuildnewSymbol_SubSystem.Enabled = True
            Btn_AddSubSymbol_SubSystem.Enabled = True
            Btn_DeleteSymbol_SubSystem.Enabled = True
            Btn_EditSymbol_SubSymbol.Enabled = True
            tsbDeleteSubSys.Enabled = True
            ' Edit and Add DWG are exclusive. A symbol with a drawing can be edited, and one
            ' without can only have a drawing added.
            If DWGSymbolExist Then
                tsbEditSubSys.Enabled = True
                tsbAddDWGSubSys.Enabled = False
            Else
                Dim IsEnable = True
                tsbAddDWGSubSys.Enabled = True
                tsbEditSubSys.Enabled = False
            End If
        Else
            tsbDeleteSubSys.Enabled = False
            tsbEditSubSys.Enabled = False
            tsbAddDWGSubSys.Enabled = False
            Btn_BuildnewSymbol_SubSystem.Enabled = True
            Btn_AddSubSymbol_SubSystem.Enabled = True
            Btn_DeleteSymbol_SubSystem.Enabled = False
            Btn_EditSymbol_SubSymbol.Enabled = False
        End If

    End Sub

    ''' <summary>
    ''' Entering the list sets the insert hint, which in turn makes the tree's MouseUp handler skip
    ''' its state updates.
    ''' </summary>
    Private Sub ListViewSusSystem_GotFocus(sender As Object, e As System.EventArgs) Handles ListViewSusSystem.GotFocus
        LblHelp.Text = InsertStatusMsg
    End Sub

    ''' <summary>
    ''' SymbolDroped does not read the explode checkbox, so the explode choice is stored here at the
    ''' start of the drag. It is then already in place when the drop sends the insert command.
    ''' </summary>
    Private Sub ListViewSusSystem_StartDrag() Handles ListViewSusSystem.StartDrag
        If ChkBxSubSysExplode.Checked = False Then
            TextSubSystemReplace = String.Empty
        Else
            TextSubSystemReplace = "Explode"
        End If
    End Sub
    ''' <summary>
    ''' A double click has no target point, so AskForSymbolInsertionPoint is True.
    ''' SymbolInsertionPoint is reset to a default Point3d, which is (0,0,0), instead of keeping a
    ''' point from an earlier drop.
    ''' </summary>
    Private Sub ListViewSusSystem_SymbolDoubleClick(ByVal SymbolFileName As String) Handles ListViewSusSystem.SymbolDoubleClick
        ' Cleared so that no model code chosen earlier stays attached to this insert.
        SelectedSubSystemModelCode = String.Empty
        SelectedSymbolName = SymbolFileName
        AskForSymbolInsertionPoint = True
        SymbolInsertionPoint = New Autodesk.AutoCAD.Geometry.Point3d
        If ChkBxSubSysExplode.Checked = False Then
            TextSubSystemReplace = String.Empty
        Else
            TextSubSystemReplace = "Explode"
        End If
        ' Focus moves to the AutoCAD main window before InsertSubSys is sent, so the command runs
        ' in the drawing rather than in the palette.
        SetFocus(Autodesk.AutoCAD.ApplicationServices.Core.Application.MainWindow.Handle)
        SendCommand("InsertSubSys")
    End Sub

    ''' <summary>
    ''' A drop already carries its drawing point, so no prompt is needed. The explode setting is
    ''' whatever StartDrag stored when this drag began.
    ''' </summary>
    Private Sub ListViewSusSystem_SymbolDroped(ByVal SymbolFileName As String, InsPoint As Autodesk.AutoCAD.Geometry.Point3d) Handles ListViewSusSystem.SymbolDroped
        SelectedSubSystemModelCode = String.Empty
        SelectedSymbolName = SymbolFileName
        AskForSymbolInsertionPoint = False
        SymbolInsertionPoint = InsPoint
        SetFocus(Autodesk.AutoCAD.ApplicationServices.Core.Application.MainWindow.Handle)
        SendCommand("InsertSubSys")
    End Sub

#End Region

#Region " Components Buttons Click "

    ''' <summary>
    ''' Returns every subsystem filter to its starting state. The model code is emptied and the
    ''' category goes to the first item, which CombStackCategory_SelectedIndexChanged treats as no
    ''' category. The first manufacturer entry is checked and the shown text is set to the localized
    ''' "All".
    ''' </summary>
    Private Sub BtnResetSubSystem_Click(sender As Object, e As EventArgs) Handles BtnResetSubSystem.Click
        TxtSubSystemModelCode.Text = ""
        CombStackCategory.Text = CombStackCategory.Items.Item(0)
        CombStackManufacturer.SetItemCheckState(0, CheckState.Checked)
        CombStackManufacturer.Text = resManager.GetString("All")
        ' Zeroed here and again inside ResetSubsystemControls, so the count is 0 even if the call
        ' below is skipped or fails.
        PopulatedPropertiesCountSubSystem = 0
        Call ResetSubsystemControls()
    End Sub

#End Region
    Private Sub ResetComponentControls()

        ' Walks backwards because removing a control shifts the indexes of the ones after it. A
        ' forward loop would skip the control that slides into the removed slot. Each removed
        ' control is disposed, because removal alone does not release it.
        For i = PanelInsideAdvanceSearch.Controls.Count - 1 To 0 Step -1
            If PanelInsideAdvanceSearch.Controls(i).Name <> "TextParameterTest" And
                PanelInsideAdvanceSearch.Controls(i).Name <> "LblParameterTest" Then
                Dim ctl As Control = PanelInsideAdvanceSearch.Controls(i)
                PanelInsideAdvanceSearch.Controls.Remove(PanelInsideAdvanceSearch.Controls(i))
                ctl.Dispose()
            End If


        Next

        PopulatedPropertiesCount = 0
    End Sub
    ''' <summary>
    ''' Clears the dynamic search rows but keeps ComboBox1 and LblStackParameterTest.
    ''' SetDesignSearchSubSysParameter copies their location, size, anchor and font for every new
    ''' row, so the panel cannot be rebuilt without them.
    ''' </summary>
    Private Sub ResetSubsystemControls()
        For i = PanelSubsystemSearchCriteria.Controls.Count - 1 To 0 Step -1
            If PanelSubsystemSearchCriteria.Controls(i).Name <> "ComboBox1" And
                PanelSubsystemSearchCriteria.Controls(i).Name <> "LblStackParameterTest" Then
                Dim ctl As Control = PanelSubsystemSearchCriteria.Controls(i)
                PanelSubsystemSearchCriteria.Controls.Remove(PanelSubsystemSearchCriteria.Controls(i))
                ctl.Dispose()
            End If
        Next
        PopulatedPropertiesCountSubSystem = 0
    End Sub
    ''' <summary>
    ''' Every category change first removes the old rows. Index 0 turns the criteria off; any other
    ''' category reloads the criteria settings and builds one row per listed property. The search
    ''' button state is recomputed in both cases.
    ''' </summary>
    Private Sub CombStackCategory_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles CombStackCategory.SelectedIndexChanged
        ResetSubsystemControls()

        If CombStackCategory.SelectedIndex = 0 Then
            SearchSubSysCriteriaDisable()
        Else
            ReadSearchCriteria()
            UpdateDesignSearchCriteriaSubSystem()
        End If
        ButtonSearchSubSysEnable()
    End Sub
    ''' <summary>
    ''' Asks the component data for the properties of the chosen category, in imperial units when
    ''' DrawingUnit is 1 and in metric otherwise. It then adds a row for each property that
    ''' SearchCriteriaSettings lists. If the settings or their DisplayProperty are missing, no rows
    ''' are made.
    ''' </summary>
    Private Sub UpdateDesignSearchCriteriaSubSystem()
        Dim dataComponents As TalvaBex.ComponentData = New TalvaBex.ComponentData
        Dim PropertiesInsertSymbol As HyDrawSystem.Properties
        If DrawingSettings.DrawingUnit = HyDrawCAD2024_Utility.Settings.EnumUnitType.kImperial Then
            PropertiesInsertSymbol = dataComponents.GetPropertiesInsertSymbol(CombStackCategory.SelectedItem.ToString.Trim, Applicationid, Utilities.EnumUnitType.Imperial, "")
        Else
            PropertiesInsertSymbol = dataComponents.GetPropertiesInsertSymbol(CombStackCategory.SelectedItem.ToString.Trim, Applicationid, Utilities.EnumUnitType.Metric, "")
        End If


        If PropertiesInsertSymbol.Count > 0 Then
            ' Index starts at 1 and goes up only when a row is actually added. Rows therefore stay
            ' contiguous even when a property is skipped or its combo cannot be filled.
            Dim Index As Integer = 1
            Dim ColLeft As New Point(150, 15)
            For i As Integer = 0 To PropertiesInsertSymbol.Count - 1
                Dim oPropSpec As HyDrawSystem.PropertySpec = PropertiesInsertSymbol.Item(i)
                ' This is an exact match against the entries of the comma-joined list, so only
                ' those internal names are excluded from the dynamic rows.
                If Array.IndexOf("ModelCode,BaseModel,Manufacturer,PartNumber".Split(","c), oPropSpec.InternalName) >= 0 Then
                    Continue For
                End If
                If Not SearchCriteriaSettings Is Nothing Then
                    If Not SearchCriteriaSettings.DisplayProperty Is Nothing Then
                        If SearchCriteriaSettings.IsContains(oPropSpec.InternalName) Then
                            If SetDesignSearchSubSysParameter(Index, oPropSpec, dataComponents, SearchCriteriaSettings) Then Index = Index + 1
                        End If
                    End If
                End If
            Next

            ' Index ends one past the last row added. For example, three rows give Index 4 and a
            ' count of 3; no rows leave Index at 1 and a count of 0.
            PopulatedPropertiesCountSubSystem = Index - 1
        End If
        dataComponents.Dispose()
        dataComponents = Nothing
    End Sub
    ''' <summary>
    ''' Adds one label and one input row to the search panel and returns whether that row counts.
    ''' Leaving through Exit Function on a Nothing spec returns False, the default for Boolean.
    ''' </summary>
    Private Function SetDesignSearchSubSysParameter(Index As Integer, oPropSpec As HyDrawSystem.PropertySpec, dataComponents As TalvaBex.ComponentData, Optional ByVal SearchCriteriaSettings As SearchCriteria = Nothing) As Boolean
        If oPropSpec Is Nothing Then
            Exit Function
        End If
        Dim PropertyInternalName As String = oPropSpec.InternalName
        Dim PropertyName As String = oPropSpec.Name
        Dim UnitCategory As Integer = oPropSpec.UnitCategory
        Dim DataType As Integer = oPropSpec.Datatype
        Dim PropertySettings As oPropertyy = SearchCriteriaSettings.GetPropertyy(PropertyInternalName)
        Dim LinkedPropertyID As Integer = dataComponents.GetDesignPropLinkedModelPropertyID(PropertyInternalName)

        Dim UseUnitConvertor As Boolean = False
        Dim ValueType As String = ""
        ' Set the location of the new control
        Dim ctlLocation As Point = ComboBox1.Location
        Dim lblLocation As Point = LblStackParameterTest.Location
        ' Rows are placed 35 units apart, passed through CUtility.ChangeDimValueAccordingToDPI,
        ' below the template controls. Index 1 sits exactly on the templates, and Index 3 is
        ' offset by (3-1)*35 = 70 before that conversion.
        If Index > 0 Then
            ctlLocation = New Point(ctlLocation.X, ctlLocation.Y + CUtility.ChangeDimValueAccordingToDPI(((Index - 1) * 35), Me))
            lblLocation = New Point(lblLocation.X, lblLocation.Y + CUtility.ChangeDimValueAccordingToDPI(((Index - 1) * 35), Me))
        End If
        Dim ctl_Size As Size = ComboBox1.Size
        ' The input fills the panel width to its right with a margin of 15 converted units. For
        ' example, a 300-wide panel with the input at X 150 gives 300 - 150 - 15 = 135 before
        ' conversion.
        ctl_Size = New Size(PanelSubsystemSearchCriteria.Width - ctlLocation.X - CUtility.ChangeDimValueAccordingToDPI(15, Me), ctl_Size.Height)

        Dim TextStackParameter As TextBox

        ' The label is added before the input is known, so the failure path below has to take it
        ' out again.
        Dim LblStackParameter As New Label
        LblStackParameter.Name = "LblStackParameter" & Index
        LblStackParameter.AccessibleName = "LblStackParameter" & Index
        LblStackParameter.Location = lblLocation
        LblStackParameter.AutoSize = False
        LblStackParameter.Visible = True
        LblStackParameter.Size = New Size(CUtility.ChangeDimValueAccordingToDPI(175, Me), CUtility.ChangeDimValueAccordingToDPI(18, Me))
        LblStackParameter.Anchor = LblStackParameterTest.Anchor
        LblStackParameter.Font = LblStackParameterTest.Font
        LblStackParameter.BackColor = Color.White
        LblStackParameter.Text = PropertyName
        LblStackParameter.Tag = PropertyInternalName

        PanelSubsystemSearchCriteria.Controls.Add(LblStackParameter)

        ' Option properties, and any property whose settings say UseMaster, get a read-only
        ' drop-down list. Plain double, string and integer properties get a free text box.
        If DataType = PropSpecDataType.Option Or PropertySettings.UseMaster Then
            Dim TextStackParameterComb As New ComboBox
            TextStackParameterComb.Name = "TextStackParameter" & Index & "Comb"
            TextStackParameterComb.AccessibleName = "TextStackParameter" & Index & "Comb"
            TextStackParameterComb.Location = ctlLocation
            TextStackParameterComb.AutoSize = False
            TextStackParameterComb.Size = ctl_Size
            TextStackParameterComb.Anchor = ComboBox1.Anchor
            TextStackParameterComb.Visible = True
            TextStackParameterComb.DropDownStyle = ComboBoxStyle.DropDownList
            TextStackParameterComb.BackColor = Color.White

            ' If ComboControls cannot fill the combo, the label is removed and disposed and the
            ' function returns False. The caller then does not advance Index, so the next property
            ' reuses this row's position.
            If ComboControls(Index, TextStackParameterComb, DataType, PropertySettings, oPropSpec, dataComponents, CombStackCategory.SelectedItem, True) = False Then
                PanelSubsystemSearchCriteria.Controls.Remove(LblStackParameter)
                LblStackParameter.Dispose()
                Return False
            End If

            PanelSubsystemSearchCriteria.Controls.Add(TextStackParameterComb)
            ' Clamps the combo back to the row width in case it grew beyond the panel while it was
            ' being filled.
            If TextStackParameterComb.Size.Width > ctl_Size.Width Then
                TextStackParameterComb.Size = ctl_Size
            End If

        ElseIf DataType = PropSpecDataType.Double Or DataType = PropSpecDataType.String Or DataType = PropSpecDataType.Integer Then
            TextStackParameter = New TextBox
            ' The Tag packs the comparison and tolerance as "Condition@Range". For example,
            ' condition "=" with range "10" gives the Tag "=@10".
            TextStackParameter.Tag = PropertySettings.Condition & "@" & PropertySettings.Range
            TextStackParameter.Name = "TextStackParameter" & Index
            TextStackParameter.AccessibleName = "TextStackParameter" & Index
            TextStackParameter.Location = ctlLocation
            TextStackParameter.AutoSize = False
            TextStackParameter.Size = ctl_Size
            TextStackParameter.Visible = True
            TextStackParameter.Anchor = ComboBox1.Anchor
            TextStackParameter.BackColor = Color.White
            ' With "=" and a range, the label shows the tolerance: "Width" becomes "Width = (+/-
            ' 10%)". Otherwise numeric rows show just the operator, such as "Width  >", and string
            ' rows keep the bare name.
            If PropertySettings.Condition = "=" And PropertySettings.Range <> "" Then
                LblStackParameter.Text &= " = (+/- " & PropertySettings.Range & "%)"
            Else
                If DataType <> PropSpecDataType.String Then
                    LblStackParameter.Text &= "  " & PropertySettings.Condition
                End If
            End If
            PanelSubsystemSearchCriteria.Controls.Add(TextStackParameter)

            If TextStackParameter.Size.Width > ctl_Size.Width Then
                TextStackParameter.Size = ctl_Size
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' Works depth first, deleting every child folder's data before its parent's, with each node's
    ''' Tag as the folder ID. Only stored data is removed here; the tree nodes themselves are left
    ''' for the caller to remove.
    ''' </summary>
    Private Sub DeleteFolderAndContentsSubSys(ByVal Node As TreeNode)

        ' Do the sub nodes first.  
        If Node.Nodes.Count > 0 Then
            For Each SubNode As TreeNode In Node.Nodes
                DeleteFolderAndContentsSubSys(SubNode)
            Next
        End If


        Dim SymbolsDataPath As String = oUtility.SubSystemDataPath & "\Symbols"
        Dim Subsystems_Files As TalvaBex.Subsystems = New TalvaBex.Subsystems
        Subsystems_Files.DeleteSubSystemNEW(Node.Tag, SymbolsDataPath, "Subsystems")
        If Not Subsystems_Files Is Nothing Then
            Subsystems_Files.Dispose()
            Subsystems_Files = Nothing
        End If
    End Sub

#Region " TreeView Context Menu Item Click "
    ''' <summary>
    ''' One handler serves the context-menu item, the button and the toolbar entry. The dialog
    ''' receives the selected folder's ID as its parent and reports the new folder's ID in NodeID,
    ''' which becomes the new node's Tag.
    ''' </summary>
    Private Sub AddNewFolderToolStripMenuItemSubSys_Click(sender As Object, e As EventArgs) Handles AddNewFolderToolStripMenuItemSubSys.Click, Btn_AddNewFolder_SubSystem.Click,
         tsbAddNewFolderSubSys.Click
        FNewUserMenuItem.SetResourceManager(resManager)
        Dim frmNewUserMenuItem As FNewUserMenuItem = New FNewUserMenuItem
        If TreeViewSubSystem.SelectedNode IsNot Nothing Then
            frmNewUserMenuItem.ParentNodeID = TreeViewSubSystem.SelectedNode.Tag
        End If
        frmNewUserMenuItem.LibraryName = "Subsystems"
        Dim DialogResult As New DialogResult
        DialogResult = frmNewUserMenuItem.ShowDialog()

        If DialogResult = DialogResult.OK Then
            Dim newNode As TreeNode
            ' A positive parent ID adds the new folder as a child and expands the parent. For
            ' example, with folder 12 selected the new node goes under it. Without a selection the
            ' parent ID keeps the dialog's default and the node is added at the root.
            If frmNewUserMenuItem.ParentNodeID > 0 Then
                newNode = TreeViewSubSystem.SelectedNode.Nodes.Add(frmNewUserMenuItem.TextBoxNodeName.Text)
                TreeViewSubSystem.SelectedNode.Expand()
                TreeViewSubSystem.SelectedNode = newNode
            Else
                newNode = TreeViewSubSystem.Nodes.Add(frmNewUserMenuItem.TextBoxNodeName.Text)
                TreeViewSubSystem.SelectedNode = newNode
            End If
            newNode.Tag = frmNewUserMenuItem.NodeID
            tsbRenameFolderSubSys.Enabled = True
            tsbDeleteFolderButSubSys.Enabled = True
            Btn_RenameFolder_SubSystem.Enabled = True
            Btn_DeleteFolder_SubSystem.Enabled = True
            ' A new node is now selected, so the folder actions are enabled and the move buttons
            ' are recomputed with no specific node.
            SetMoveUpMoveDownButtonStateSubsys(Nothing)
        End If
    End Sub

    ''' <summary>
    ''' The dialog opens with the current name and gets the node's ID and its parent's ID, if there
    ''' is a parent. The tree text changes only when IsButtonOKClicked reports that OK was pressed.
    ''' </summary>
    Private Sub RenameToolStripMenuItemSubSys_Click(sender As Object, e As EventArgs) Handles RenameToolStripMenuItemSubSys.Click, Btn_RenameFolder_SubSystem.Click,
             tsbRenameFolderSubSys.Click
        If TreeViewSubSystem.SelectedNode IsNot Nothing Then
            FEditUserMenuItem.SetResourceManager(resManager)
            Dim frmEditUserMenuItem As FEditUserMenuItem = New FEditUserMenuItem(TreeViewSubSystem.SelectedNode.Text)
            If TreeViewSubSystem.SelectedNode IsNot Nothing Then
                frmEditUserMenuItem.NodeID = TreeViewSubSystem.SelectedNode.Tag
            End If
            If TreeViewSubSystem.SelectedNode.Parent IsNot Nothing Then
                frmEditUserMenuItem.ParentNodeID = TreeViewSubSystem.SelectedNode.Parent.Tag
            End If
            frmEditUserMenuItem.LibraryName = "Subsystems"
            frmEditUserMenuItem.ShowDialog()

            If frmEditUserMenuItem.IsButtonOKClicked Then
                TreeViewSubSystem.SelectedNode.Text = frmEditUserMenuItem.TextBoxName.Text
            End If
        End If
    End Sub

    ''' <summary>
    ''' Asks with a localized yes/no prompt that names the folder. On Yes, the stored data of the
    ''' folder and all its subfolders is deleted first, and then the node is removed. Removing a
    ''' node also drops its children from the tree.
    ''' </summary>
    Private Sub DeleteToolStripMenuItemSubSys_Click(sender As Object, e As EventArgs) Handles DeleteToolStripMenuItemSubSys.Click, Btn_DeleteFolder_SubSystem.Click,
             tsbDeleteFolderButSubSys.Click
        If TreeViewSubSystem.SelectedNode IsNot Nothing Then
            If MsgBox(resManager.GetString("AreYouSureYouWantToDeleteTheFolder") & " " & TreeViewSubSystem.SelectedNode.Text & " " & resManager.GetString("AndItsContents"), MsgBoxStyle.YesNo, resManager.GetString("LibraryExplorer")) = MsgBoxResult.Yes Then
                DeleteFolderAndContentsSubSys(TreeViewSubSystem.SelectedNode)
                TreeViewSubSystem.Nodes.Remove(TreeViewSubSystem.SelectedNode)
            End If
        End If
    End Sub

    ''' <summary>
    ''' ExpandAll opens the whole subtree under the selected node, not just its first level.
    ''' </summary>
    Private Sub ExpandToolStripMenuItemSubSys_Click(sender As Object, e As EventArgs) Handles ExpandToolStripMenuItemSubSys.Click
        If TreeViewSubSystem.SelectedNode IsNot Nothing Then
            TreeViewSubSystem.SelectedNode.ExpandAll()
        End If
    End Sub

    Private Sub CollapseToolStripMenuItemSubSys_Click(sender As Object, e As EventArgs) Handles CollapseToolStripMenuItemSubSys.Click
        If TreeViewSubSystem.SelectedNode IsNot Nothing Then
            TreeViewSubSystem.SelectedNode.Collapse()
        End If
    End Sub


    ''' <summary>
    ''' These symbol actions forward to the list view's own menu items, so that control's handlers
    ''' do the actual work. The Add button is hooked to MouseDown rather than Click.
    ''' </summary>
    Private Sub tsbAddNewSubSys_Click(sender As Object, e As EventArgs) Handles tsbAddNewSubSys.Click, Btn_AddSubSymbol_SubSystem.MouseDown
        ListViewSusSystem.AddSubSysToolStripMenuItem.PerformClick()
    End Sub

    Private Sub tsbBuildNewSubSys_Click(sender As Object, e As EventArgs) Handles tsbBuildNewSubSys.Click, Btn_BuildnewSymbol_SubSystem.Click
        ListViewSusSystem.BuildNewSubSysToolStripMenuItem.PerformClick()
    End Sub

    Private Sub tsbEditSubSys_Click(sender As Object, e As EventArgs) Handles tsbEditSubSys.Click, Btn_EditSymbol_SubSymbol.Click
        ' ToolStripItem.PerformClick does nothing while the item is disabled, so the Edit item is
        ' enabled first to make the forwarded click go through.
        If ListViewSusSystem.EditSubSysToolStripMenuItem.Enabled = False Then
            ListViewSusSystem.EditSubSysToolStripMenuItem.Enabled = True
        End If
        ListViewSusSystem.EditSubSysToolStripMenuItem.PerformClick()
    End Sub
    Private Sub tsbDeleteSubSys_Click(sender As Object, e As EventArgs) Handles tsbDeleteSubSys.Click, Btn_DeleteSymbol_SubSystem.Click
        ListViewSusSystem.DeleteSubSysToolStripMenuItem.PerformClick()
        ' After the delete, the buttons are refreshed from whatever is still selected. Passing
        ' False for the DWG flag means a remaining selection enables Add DWG and disables Edit.
        If ListViewSusSystem.ListViewExplorer.SelectedItems.Count > 0 Then
            ListViewSusSystem_ControlListViewClick(Nothing, True, False)
        Else
            ListViewSusSystem_ControlListViewClick(Nothing, False, False)
        End If
    End Sub

#End Region
    ''' <summary>
    ''' Column widths are fitted only when a data source is bound, because sizing an empty grid
    ''' would have nothing to measure.
    ''' </summary>
    Private Sub DGVSubSystem_BindingContextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles DGVSubSystem.BindingContextChanged
        ' Make sure the DataGridView has a data source
        If DGVSubSystem.DataSource Is Nothing Then Exit Sub

        ' Resize the master DataGridView columns to fit the newly loaded data. 
        DGVSubSystem.AutoResizeColumns()
    End Sub
    Private Sub DGVSubSystem_DataBindingComplete(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewBindingCompleteEventArgs) Handles DGVSubSystem.DataBindingComplete
        Dim filterStatus As String = VESTDataGridViewAutoFilter.DataGridViewAutoFilterColumnHeaderCell.GetFilterStatus(DGVSubSystem)

        If String.IsNullOrEmpty(filterStatus) Then
        Else
        End If
    End Sub


    ''' <summary>
    ''' Alt+Down or Alt+Up opens the filter drop-down of the current column. This happens only when
    ''' that column's header is an auto-filter header cell, and the key is then marked handled so
    ''' the grid does not also act on it.
    ''' </summary>
    Private Sub DGVSubSystem_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles DGVSubSystem.KeyDown
        ' Check for the ALT key + DownArrow and if it is being 
        ' held down and the DownArrow key is pressed, show the drop-down list.
        If e.Alt AndAlso (e.KeyCode = Keys.Down OrElse
            e.KeyCode = Keys.Up) AndAlso DGVSubSystem.CurrentCell IsNot Nothing Then
            Dim header As VESTDataGridViewAutoFilter.DataGridViewAutoFilterColumnHeaderCell = TryCast(DGVSubSystem.CurrentCell.OwningColumn.HeaderCell, VESTDataGridViewAutoFilter.DataGridViewAutoFilterColumnHeaderCell)
            If header IsNot Nothing Then
                header.ShowDropDownList()
                e.Handled = True
            End If
        End If
    End Sub
#End Region
End Class

Imports HyDrawCAD2024_Utility

Partial Public Class LibraryExplorer
    Inherits UserControl

#Region "Common Variable Declaration"
    ''' <summary>
    ''' Looks up a library by name in the shared oLibList and stops at the first match. Matching
    ''' ignores case, so "Pumps" and "PUMPS" are the same name, and a duplicate name resolves to the
    ''' earliest entry. It returns the database name and fills DataLibrary and DatabasePath through
    ''' ByRef. It also sets the shared symbolLibPath to the matched library's symbol folder. With no
    ''' match, all three outputs are empty strings and symbolLibPath keeps its previous value. Any
    ''' pending legacy Err state is cleared before returning.
    ''' </summary>
    Public Shared Function GetDatabaseNamebyLibraryName(ByVal LibraryName As String, ByRef DataLibrary As String, ByRef DatabasePath As String) As String
        Dim DatabaseName As String = String.Empty
        Dim i As Short
        Dim FoundDataBaseName As String = String.Empty
        Dim LibraryNamelib As String = String.Empty
        Dim FoundDataBasePath As String = String.Empty
        Dim Count As Short = oLibList.GetCount
        For i = 0 To Count
            If UCase(LibraryName) = UCase(oLibList.GetLibraryName(i)) Then
                FoundDataBaseName = oLibList.GetDataBaseName(i)
                LibraryNamelib = oLibList.GetLibraryName(i)
                FoundDataBasePath = oLibList.GetDataBasePath(i)
                ' symbolLibPath is class-wide state, so a successful lookup here changes the
                ' symbol folder that other members of the class see.
                symbolLibPath = oLibList.GetSymbolLibraryPath(i)
                Exit For
            End If
        Next
        DatabaseName = FoundDataBaseName
        DataLibrary = LibraryNamelib
        DatabasePath = FoundDataBasePath
        If Err.Number <> 0 Then
            Err.Clear()
        End If
        Return DatabaseName
    End Function

    ''' <summary>
    ''' Returns the child-library flag of the first entry whose name matches, ignoring case. If no
    ''' name matches, it falls back to False.
    ''' </summary>
    Private Shared Function isChildLibrary(ByVal LibraryName As String) As String
        Dim Count As Integer = oLibList.GetCount
        For i As Integer = 0 To Count
            If UCase(LibraryName) = UCase(oLibList.GetLibraryName(i)) Then
                Return oLibList.IsChildLibrary(i)
            End If
        Next
        Return False
    End Function
    ''' <summary>
    ''' Same lookup as GetDatabaseNamebyLibraryName, except it matches on the stored symbol library
    ''' path instead of the library name. On a match it also sets symbolLibPath. Unlike the
    ''' library-name version, it does not touch the Err object.
    ''' </summary>
    Private Function GetDatabaseNamebySymbolFolderName(ByVal SymbolFolderName As String, ByRef DataLibrary As String, ByRef DatabasePath As String) As String

        Dim DatabaseName As String = String.Empty
        Dim i As Short
        Dim FoundDataBaseName As String = String.Empty
        Dim LibraryNamelib As String = String.Empty
        Dim FoundDataBasePath As String = String.Empty

        Dim Count As Short = oLibList.GetCount
        For i = 0 To Count
            ' This is a case-insensitive comparison of whole strings, so "C:\Lib\Sym" matches
            ' "c:\lib\sym". A path that differs only by a trailing backslash does not match.
            If UCase(SymbolFolderName) = UCase(oLibList.GetSymbolLibraryPath(i)) Then
                FoundDataBaseName = oLibList.GetDataBaseName(i)
                LibraryNamelib = oLibList.GetLibraryName(i)
                FoundDataBasePath = oLibList.GetDataBasePath(i)
                symbolLibPath = oLibList.GetSymbolLibraryPath(i)
                Exit For
            End If
        Next
        DatabaseName = FoundDataBaseName
        DataLibrary = LibraryNamelib
        DatabasePath = FoundDataBasePath
        Return DatabaseName
    End Function

#End Region

#Region "Utilities"

    ''' <summary>
    ''' Queries the SymLib table of the given database for rows with this drawing name. From each
    ''' row it copies the Path into strPath. It translates ApplicationID into an application name
    ''' through HyDrawGenData, and ComponentTypeID into a component type name through ComponentData.
    ''' The result is always True and strMsg is never written, so callers must judge success from
    ''' the output strings.
    ''' </summary>
    Public Function GetSymbolDetailsByDrawingName(ByVal strDatabasePath As String, ByVal strDrawingName As String,
                                       ByRef strPath As String, ByRef strSymbolType As String,
                                       ByRef strComponentType As String, ByRef strMsg As String) As Boolean

        'Create object of SymbolLibraryData to Get drawing details fromSymbolLibrary.SymLib Table
        Dim obj As New TalvaBex.SymbolLibraryData(strDatabasePath)
        ' The SymbolLibraryData object is disposed as soon as the table comes back. The rows below
        ' are then read from the DataTable alone.
        Dim dtTable As DataTable
        dtTable = obj.GetSymbolDetailsByDrawingName(strDrawingName)
        If obj IsNot Nothing Then
            obj.Dispose()
            obj = Nothing
        End If
        If dtTable IsNot Nothing Then
            Dim ObjGendata As New TalvaBex.HyDrawGenData
            Dim oCompdata As New TalvaBex.ComponentData
            ' Every row overwrites the same three outputs, so when several rows match, the caller
            ' receives the last row's values. With no rows, the outputs keep whatever the caller
            ' passed in.
            For i As Integer = 0 To dtTable.Rows.Count - 1
                ' Each field read is guarded on its own. A missing column, or a DBNull that fails
                ' the string conversion, blanks only that output and leaves the other two as read.
                Try
                    strPath = dtTable.Rows(i).Item("Path")
                Catch ex As Exception
                    strPath = ""
                End Try

                Try
                    strSymbolType = ObjGendata.GetApplicationName(dtTable.Rows(i).Item("ApplicationID"))
                Catch ex As Exception
                    strSymbolType = ""
                End Try

                Try
                    strComponentType = oCompdata.GetCompTypeFromCompTypeID(dtTable.Rows(i).Item("ComponentTypeID"))
                Catch ex As Exception
                    strComponentType = ""
                End Try
            Next

            If oCompdata IsNot Nothing Then
                oCompdata.Dispose()
                oCompdata = Nothing
            End If
            If ObjGendata IsNot Nothing Then
                ObjGendata.Dispose()
                ObjGendata = Nothing
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' Creates the shared SearchCriteria object and fills it from the XML file only when none
    ''' exists yet. Later calls reuse the loaded object, so edits to the file are not seen until
    ''' SearchCriteriaSettings is set back to Nothing.
    ''' </summary>
    Private Sub ReadSearchCriteria()
        If SearchCriteriaSettings Is Nothing Then
            SearchCriteriaSettings = New CalvaTec.SearchCriteria
            ReadSearchCriteriaXmlFile(SearchCriteriaSettings)
        End If
    End Sub

    ''' <summary>
    ''' Performs the panel's initial load. It reads the drawing settings of the active document and
    ''' resolves the application ID from them. It then loads the saved search criteria, starts
    ''' BackgroundWorker1, builds the port grid in the drawing's units and fills the library, port,
    ''' subsystem and component lists. Finally it collapses the detail panes and shows the control.
    ''' Any exception that escapes the inner blocks is shown to the user in a message box.
    ''' </summary>
    Public Sub PopulateLibraryExplorer()
        Try
            ' Turning the check off lets code running on the background worker thread touch
            ' controls. Otherwise WinForms would raise an InvalidOperationException for
            ' cross-thread access.
            Control.CheckForIllegalCrossThreadCalls = False
            Me.ResizeRedraw = True
            SearchAndNavigatorCompType.SetWaterMark(resManager.GetString("ComponentType"))
            SearchAndNavigatorSubsystem.SetWaterMark(resManager.GetString("SubSystemType"))
            ' DrawingSettings must be read first, because the application name, the unit system
            ' and the default selection in PopulateSerachLib all come from it.
            DrawingSettings = HyDrawCAD2024_Utility.CUtility.ReadData(oActiveDocument)
            Dim ObjVestData As New TalvaBex.HyDrawGenData
            oApplication = DrawingSettings.Application
            Applicationid = ObjVestData.GetApplicationID(oApplication)

            'READ SearchCriteria settings
            If SearchCriteriaSettings Is Nothing Then ReadSearchCriteria()

            'reading Search Criteria settings
            If SearchCriteriaSettings IsNot Nothing Then
                If SearchCriteriaSettings IsNot Nothing Then
                    ' MODELCODE always selects model-code search. PARTNUMBER selects part-number
                    ' search only when online data is not checked; otherwise it falls back to
                    ' model code. Any other SearchUsing value leaves the label and
                    ' IsModelCodeSearch as they were.
                    If SearchCriteriaSettings.SearchUsing = "MODELCODE" Then
                        Me.LblModelCode.Text = resManager.GetString("ModelCode")
                        IsModelCodeSearch = True
                    ElseIf SearchCriteriaSettings.SearchUsing = "PARTNUMBER" Then
                        If Me.rbVESTOnlineData.Checked = False Then
                            LblModelCode.Text = resManager.GetString("PartNumber")
                            IsModelCodeSearch = False
                        Else
                            LblModelCode.Text = resManager.GetString("ModelCode")
                            IsModelCodeSearch = True
                        End If
                    End If
                End If
            End If

            ' The worker starts before the lists below are filled, so its work overlaps the rest
            ' of this setup. RunWorkerAsync throws if the worker is still busy, and the outer
            ' Catch reports that error.
            BackgroundWorker1.RunWorkerAsync()

            'Explode the subsystem inserted into drawing
            If My.Settings.IsExplodeSubSys Then
                ChkBxSubSysExplode.Checked = True
            End If

            'object of SymbolProperty to get the property set of symbol 
            oSymbolProperty = New ObvaRia.SymbolProperty(oActiveDocument)

            ' An English drawing takes the imperial primary units for Pressure and Flow, and any
            ' other unit type takes the metric ones. These unit names become the headers of the
            ' port grid's first two rows.
            Dim unit As New HyDrawCAD2024_Utility.HyDrawUnits(oActiveDocument, False)
            Dim PressureUnit As String
            Dim FlowUnit As String
            If DrawingSettings.DrawingUnit = HyDrawCAD2024_Utility.Settings.EnumUnitType.English Then
                PressureUnit = unit.Categories.UnitByInternalName("Pressure").PrimaryUnitImperial
                FlowUnit = unit.Categories.UnitByInternalName("Flow").PrimaryUnitImperial
            Else
                PressureUnit = unit.Categories.UnitByInternalName("Pressure").PrimaryUnitMetric
                FlowUnit = unit.Categories.UnitByInternalName("Flow").PrimaryUnitMetric
            End If
            unit = Nothing

            Dim ObjVestComponentData As New TalvaBex.ComponentData
            Dim ObjSubsystems As New TalvaBex.Subsystems

            ' Any exception from the grid setup or the fill calls, including a null reference, is
            ' shown in a message here. The lists after the failing call stay unfilled, but the
            ' panel is still shown. The Finally block disposes the three data objects in every case.
            Try
                ' The tree-view row height is raised to 24 only when the screen reports exactly
                ' 144 dots per inch horizontally. At any other DPI, the designer height stays.
                Dim g As Graphics = Me.CreateGraphics()
                If g.DpiX = 144 Then
                    Me.TreeViewComponent.ItemHeight = 24
                    Me.TreeViewSubSystem.ItemHeight = 24
                End If
                g.Dispose()
                g = Nothing
                ' The grid has two columns: captions in column 0, at a DPI-scaled width of 150,
                ' and values in column 1, which fills the rest. It has five fixed rows: pressure,
                ' flow, port type, port size and description. Column 0 is read-only in every row.
                ' Column 1 is editable only in rows 0 and 1.
                Me.DataGridPort.ColumnCount = 2
                Me.DataGridPort.Columns(1).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                Me.DataGridPort.Columns(0).Width = HyDrawCAD2024_Utility.CUtility.ChangeDimValueAccordingToDPI(150, Me)
                Me.DataGridPort.RowCount = 5

                Dim PressureunitTobeDisplayed As String = ObjVestData.GetUnitDisplayName(PressureUnit)
                Dim FlowunitTobeDisplayed As String = ObjVestData.GetUnitDisplayName(FlowUnit)
                ' With a pressure unit whose display name is "bar", row 0 reads like "Pressure
                ' {bar}". The display name comes from GetUnitDisplayName, not from the raw unit
                ' name.
                Me.DataGridPort.Rows(0).Cells(0).Value = resManager.GetString("Pressure") & " {" & PressureunitTobeDisplayed & "}"
                Me.DataGridPort.Rows(1).Cells(0).Value = resManager.GetString("Flow") & " {" & FlowunitTobeDisplayed & "}"
                Me.DataGridPort.Rows(2).Cells(0).Value = resManager.GetString("PortType")
                Me.DataGridPort.Rows(3).Cells(0).Value = resManager.GetString("PortSize")
                Me.DataGridPort.Rows(4).Cells(0).Value = resManager.GetString("Description")
                Me.DataGridPort.Height = HyDrawCAD2024_Utility.CUtility.ChangeDimValueAccordingToDPI(100, Me)
                Me.DataGridPort.Rows(0).Cells(0).ReadOnly = True
                Me.DataGridPort.Rows(1).Cells(0).ReadOnly = True
                Me.DataGridPort.Rows(2).Cells(0).ReadOnly = True
                Me.DataGridPort.Rows(3).Cells(0).ReadOnly = True
                Me.DataGridPort.Rows(4).Cells(0).ReadOnly = True
                Me.DataGridPort.Rows(2).Cells(1).ReadOnly = True
                Me.DataGridPort.Rows(3).Cells(1).ReadOnly = True
                Me.DataGridPort.Rows(4).Cells(1).ReadOnly = True


                ' The order here matters. The application combo and search libraries are filled
                ' first, then port images, port types, the insert explorer, the subsystem tree,
                ' and finally the component types.
                PopulateSerachLib(ObjVestData)
                PopulatePortImages(False, "")
                Me.PopulatePortTypeList()
                ShowInsertExplorer()
                PopulateSubSystemTreeView("Subsystems")
                PopulateComponentType(True, True)
            Catch ex As NullReferenceException
                MsgBox(ex.Message)
            Catch ex As Exception
                MsgBox(ex.Message)
            Finally
                If ObjVestComponentData IsNot Nothing Then
                    ObjVestComponentData.Dispose()
                    ObjVestComponentData = Nothing
                End If

                If ObjSubsystems IsNot Nothing Then
                    ObjSubsystems.Dispose()
                    ObjSubsystems = Nothing
                End If

                If ObjVestData IsNot Nothing Then
                    ObjVestData.Dispose()
                    ObjVestData = Nothing
                End If
            End Try

            ' Assumes at least three tab pages, in the order component library, external port
            ' library, subsystem library.
            TabControl1.TabPages(0).ToolTipText = resManager.GetString("ComponentLibrary")
            TabControl1.TabPages(1).ToolTipText = resManager.GetString("ExternalPortLibrary")
            TabControl1.TabPages(2).ToolTipText = resManager.GetString("SubSystemLibrary")

            ' A SplitContainer cannot have both panels collapsed, so collapsing Panel2 of
            ' SplitContainerLibrary leaves its Panel1 expanded. The check below therefore shows
            ' the navigation help text.
            SplitContainerInsertComponent.Panel2Collapsed = True
            SplitContainerLibrary.Panel2Collapsed = True
            SplitContainerSubSysLibrary.Panel2Collapsed = True
            SplitContainerMain.Panel1Collapsed = True
            SplitContainerMain.Panel2Collapsed = False
            If SplitContainerLibrary.Panel1Collapsed = False Then
                LblHelp.Text = resManager.GetString("NavigateThroughSymbolLibrary")
            Else
                LblHelp.Text = InsertStatusMsg
            End If

            ' Errors from Show are ignored, so the selection reset and the isLoad flag below still
            ' run.
            Try
                Me.Show()
            Catch
            End Try
            DataGridPort.ClearSelection()
            ListViewPort.Select()
            ' isLoad becomes True only after everything above has completed. An exception earlier
            ' in this method leaves the flag unchanged.
            isLoad = True
            Me.Visible = True
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' False hides the symbols toolbar and the folder menu items with their separator. True shows
    ''' the menu items again but not tbSymols, so this method alone never brings the toolbar back.
    ''' </summary>
    Private Sub DisableModification(ByVal Check As Boolean)
        If Check = False Then
            tbSymols.Visible = False
            AddNewFolderToolStripMenuItem.Visible = False
            RenameToolStripMenuItem.Visible = False
            DeleteToolStripMenuItem.Visible = False
            ToolStripSeparatorCompFolder.Visible = False
        ElseIf Check = True Then
            AddNewFolderToolStripMenuItem.Visible = True
            RenameToolStripMenuItem.Visible = True
            DeleteToolStripMenuItem.Visible = True
            ToolStripSeparatorCompFolder.Visible = True
        End If
    End Sub

    ''' <summary>
    ''' Runs SearchUsingLibrary and then fills cmbApplication from the first column of
    ''' GetApplications. It selects the entry matching the drawing's application, comparing
    ''' upper-cased text under the culture from GetEnCurrentCulture. If nothing matches,
    ''' ApplicationIndex stays 0 and the first entry is selected; if several match, the last one
    ''' wins. An empty table makes SelectedIndex = 0 throw, and the empty Catch swallows that,
    ''' leaving the combo empty.
    ''' </summary>
    Private Sub PopulateSerachLib(ByVal HydrawData As TalvaBex.HyDrawGenData)
        Dim i As Integer
        Dim DefaultLibrary As String
        Dim ApplicationIndex As Integer
        Try
            SearchUsingLibrary()
            cmbApplication.Items.Clear()
            DefaultLibrary = DrawingSettings.Application
            Dim dtAppliLib As DataTable
            dtAppliLib = HydrawData.GetApplications
            For i = 0 To dtAppliLib.Rows.Count - 1
                cmbApplication.Items.Add(dtAppliLib.Rows(i).Item(0))
                If DefaultLibrary.ToUpper(resManager.GetEnCurrentCulture) = dtAppliLib.Rows(i).Item(0).ToString.ToUpper(resManager.GetEnCurrentCulture) Then
                    ApplicationIndex = i
                End If
            Next
            cmbApplication.SelectedIndex = ApplicationIndex
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Tab 0 is the component library, tab 1 the ports and tab 2 the subsystems. Tabs 0 and 2 first
    ''' point the list views at the matching library ID. The help text then depends on which split
    ''' panels are collapsed: navigation help while the tree is shown, search help while the main
    ''' results pane is collapsed, and the insert status otherwise.
    ''' </summary>
    Private Sub TabControl1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles TabControl1.Click
        If TabControl1.SelectedIndex = 0 Then
            SetLibraryID(False)
            If SplitContainerLibrary.Panel1Collapsed = False Then
                If SplitContainerMain.Panel2Collapsed = False Then
                    LblHelp.Text = resManager.GetString("NavigateThroughSymbolLibrary")
                Else
                    LblHelp.Text = resManager.GetString("SpecifySearchCriteriaAndClickSearch")
                End If
            Else
                LblHelp.Text = InsertStatusMsg
            End If

            Dim ret As Boolean
            ' ret is True when the MC option is both checked and visible, or when the OEM option
            ' is checked and CheckLinkedSymOpen returns True. Only then are the edit panels
            ' collapsed and the edit button disabled; otherwise the edit state is left alone.
            If RbtMC.Checked = True AndAlso RbtMC.Visible = True Then
                ret = True
            ElseIf RbtOEM.Checked = True Then
                Dim Checktemp As Integer = 1
                ret = CheckLinkedSymOpen(Checktemp)
            Else
                ret = False
            End If
            If ret = True Then
                If PanelEditControls.Visible Then
                    ExpandedEditModeComponent(False, False)
                    ExpandedEditPort(False)
                    ExpandedEditModeSubsystem(False, False)
                End If
                BtnEditMode.Enabled = False
            End If

        ElseIf TabControl1.SelectedIndex = 1 Then
            LblHelp.Text = InsertStatusMsg
        ElseIf TabControl1.SelectedIndex = 2 Then
            SetLibraryID(True)
            If SplitContainerSubSysLibrary.Panel1Collapsed = False Then
                If SplitContainerSubSystemMain.Panel2Collapsed = False Then
                    LblHelp.Text = resManager.GetString("NavigateThroughSubSystemLibrary")
                Else
                    LblHelp.Text = resManager.GetString("SpecifySearchCriteriaAndClickSearch")
                End If
            Else
                LblHelp.Text = InsertStatusMsg
            End If
        End If
    End Sub
    ''' <summary>
    ''' The subsystem tab always uses the fixed library name "Subsystems", and the component tab
    ''' uses whatever is in ComLibrary. The same ID goes to all three list views, including the
    ''' subsystem list while the component tab is active.
    ''' </summary>
    Private Sub SetLibraryID(ByVal IsSubsystem As Boolean)
        Dim ObjGetLibId As New TalvaBex.HyDrawGenData
        If IsSubsystem = True Then
            oLibraryID = ObjGetLibId.GetLibraryID("Subsystems")
        Else
            oLibraryID = ObjGetLibId.GetLibraryID(ComLibrary.Text)
        End If
        ObjGetLibId.Dispose()
        ObjGetLibId = Nothing
        LsSearchedSymbol.LibraryID = oLibraryID
        LSviewMenuSymbol.LibraryID = oLibraryID
        ListViewSusSystem.LibraryID = oLibraryID
    End Sub
    ''' <summary>
    ''' The "all categories" entry is added only when there is at least one category row. Each
    ''' further item is the first column of a row. With no rows, the combo is empty, and setting
    ''' SelectedIndex to 0 throws an ArgumentOutOfRangeException to the caller.
    ''' </summary>
    Private Sub PopulateStackCategory(ByVal DataSubsystems As TalvaBex.Subsystems)
        CombStackCategory.Items.Clear()
        Dim DatastackCategory As New DataSet
        Dim tempString As String = String.Empty
        Dim StackCategory As DataTable = DataSubsystems.GetCategory()
        If StackCategory.Rows.Count > 0 Then
            CombStackCategory.Items.Add(resManager.GetString("AllCategories"))
        End If
        For i As Integer = 0 To StackCategory.Rows.Count - 1
            CombStackCategory.Items.Add(StackCategory.Rows(i).Item(0))
        Next
        CombStackCategory.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' Manufacturer names come from the second column (index 1) of each row. When rows exist, an
    ''' "All" entry is placed first and checked, and it becomes the displayed text. With no rows,
    ''' the list stays empty and the text is left unchanged.
    ''' </summary>
    Private Sub PopulateStackManufacturer(ByVal propertyTable As DataTable)
        CombStackManufacturer.Items.Clear()
        If propertyTable.Rows.Count > 0 Then
            CombStackManufacturer.Items.Add(resManager.GetString("All"))
        End If
        For i As Integer = 0 To propertyTable.Rows.Count - 1
            CombStackManufacturer.Items.Add(propertyTable.Rows(i).Item(1))
        Next

        If CombStackManufacturer.Items.Count > 0 Then
            CombStackManufacturer.SetItemChecked(0, True)
        End If
        If CombStackManufacturer.Items.Count > 1 Then
            CombStackManufacturer.Text = resManager.GetString("All")
        ElseIf CombStackManufacturer.Items.Count > 0 Then
            CombStackManufacturer.Text = CombStackManufacturer.Items(0)
        End If

    End Sub

    Private Sub PopulateStackData()

    End Sub
    Private Sub SearchCriteriaDisable()

    End Sub

    ''' <summary>
    ''' The order matters. The selected name is first translated into CombCompType.Tag, which
    ''' UpdateDesignSearchCriteria later passes on through SetDesignSearchParameter. The old fields
    ''' are then reset, the new ones are built, and the search button is re-evaluated last. Each
    ''' DoEvents pair lets queued window messages, such as repaints, run between steps; other event
    ''' handlers can also run at those points.
    ''' </summary>
    Private Sub CombCompType_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CombCompType.SelectedIndexChanged
        Application.DoEvents()
        Application.DoEvents()
        Me.LblParameterTest.Visible = False
        GetENCompNameFromIT()
        Me.PanelInsideAdvanceSearch.AutoScroll = False

        ResetComponentControls()

        Application.DoEvents()
        Application.DoEvents()

        ' The first entry in the list builds no property fields. Every other entry loads the saved
        ' criteria, once, and builds fields from them.
        If CombCompType.SelectedIndex = 0 Then
            SearchCriteriaDisable()
        Else
            ReadSearchCriteria()
            UpdateDesignSearchCriteria()
        End If

        Application.DoEvents()
        Application.DoEvents()
        ButtonSearchEnable()
    End Sub

    ''' <summary>
    ''' Stores the English component type name in CombCompType.Tag. Only in the it-IT culture with
    ''' online data checked is the Italian name looked up in FPTComponentType's ComponentType_IT
    ''' column, and that row's ComponentType stored. Single quotes are doubled for the filter
    ''' expression, so "Valvola d'arresto" becomes 'Valvola d''arresto'. If the table is Nothing or
    ''' empty, or no row matches, Tag keeps its previous value.
    ''' </summary>
    Private Sub GetENCompNameFromIT()
        Dim culture As String = resManager.GetCurrentCulture().ToString()
        If culture.Equals("it-IT") Then
            If rbVESTOnlineData.Checked = True Then
                If FPTComponentType IsNot Nothing Then
                    If FPTComponentType.Rows.Count < 1 Then Exit Sub
                    Dim foundCompType() As DataRow = FPTComponentType.Select("ComponentType_IT='" & CombCompType.SelectedItem.ToString().Replace("'", "''") & "'")
                    If foundCompType.Length > 0 Then
                        CombCompType.Tag = foundCompType(0)("ComponentType")
                    End If
                End If
            Else
                CombCompType.Tag = CombCompType.SelectedItem
            End If
        Else
            CombCompType.Tag = CombCompType.SelectedItem
        End If
    End Sub

    ''' <summary>
    ''' Gets the design properties of the selected component type in the drawing's unit system. It
    ''' skips the identity properties and builds a search field for each property listed in the
    ''' saved criteria. PopulatedPropertiesCount is reset to 0 first, so it stays 0 when there are
    ''' no properties or DisplayProperty is Nothing.
    ''' </summary>
    Private Sub UpdateDesignSearchCriteria()
        Dim ObjComponentData As New TalvaBex.ComponentData
        Dim PropList As HyDrawSystem.Properties
        If DrawingSettings.DrawingUnit = HyDrawCAD2024_Utility.Settings.EnumUnitType.English Then
            PropList = ObjComponentData.GetPropertiesInsertSymbol(CombCompType.SelectedItem.ToString.Trim, Applicationid, HyDrawSystem.Utilities.EnumUnitType.English, "")
        Else
            PropList = ObjComponentData.GetPropertiesInsertSymbol(CombCompType.SelectedItem.ToString.Trim, Applicationid, HyDrawSystem.Utilities.EnumUnitType.Metric, "")
        End If

        Me.PopulatedPropertiesCount = 0
        If PropList.Count > 0 Then
            ' PropCount is the slot number passed to SetDesignSearchParameter, and it advances
            ' only when a field was actually created. For example, if A succeeds, B fails and C
            ' succeeds, A takes slot 1, B tries slot 2 and fails, and C then takes slot 2. The
            ' final count is 3 - 1 = 2.
            Dim PropCount As Integer = 1
            Dim ControlLoc As New Point(150, 15)
            If SearchCriteriaSettings.DisplayProperty Is Nothing Then
            Else
                For i As Integer = 0 To PropList.Count - 1
                    Dim PropSpec As HyDrawSystem.PropertySpec = PropList.Item(i)
                    ' Only whole names are compared, so just the four listed names are skipped.
                    If Array.IndexOf("ModelCode,BaseModel,Manufacturer,PartNumber".Split(","c), PropSpec.InternalName) >= 0 Then
                        Continue For
                    End If
                    If SearchCriteriaSettings IsNot Nothing Then
                        If SearchCriteriaSettings.IsContains(PropSpec.InternalName) = True Then
                            Dim IsSet As Boolean = SetDesignSearchParameter(PropCount, PropSpec, ObjComponentData, SearchCriteriaSettings)
                            If IsSet = True Then
                                PropCount += 1
                            End If
                        End If
                    End If
                Next
                PopulatedPropertiesCount = PropCount - 1
            End If
        End If
        ObjComponentData.Dispose()
        ObjComponentData = Nothing
    End Sub

    ''' <summary>
    ''' Adds a caption label and an input control at slot Index in PanelInsideAdvanceSearch, using
    ''' TextParameterTest and LblParameterTest as positioning templates. List properties, or
    ''' properties whose criteria use the master list, get a drop-down combo filled by
    ''' ComboControls. Number, text and multiline properties get a text box. It returns False for a
    ''' Nothing spec or a failed combo fill; every other data type returns True with only the label
    ''' added.
    ''' </summary>
    Private Function SetDesignSearchParameter(ByVal Index As Integer, ByVal PropSpec As HyDrawSystem.PropertySpec, ByVal DataComponent As TalvaBex.ComponentData, Optional ByVal SearchCriteriaSettings As CalvaTec.SearchCriteria = Nothing) As Boolean
        If PropSpec Is Nothing Then Return False
        Dim PropertyName As String = PropSpec.InternalName
        Dim PropertyCaption As String = PropSpec.Name
        Dim proptype As Integer = PropSpec.UnitCategory
        Dim DataType As Integer = PropSpec.Datatype
        Dim oProperty As CalvaTec.oPropertyy = SearchCriteriaSettings.GetPropertyy(PropertyName)

        Dim LinkedPropertyID As Integer = DataComponent.GetDesignPropLinkedModelPropertyID(PropertyName)
        Dim SetDesignCriteriaSuccess As Boolean = False
        Dim SearchTacking As String = ""
        Dim ControlLoc As Point = Me.TextParameterTest.Location
        Dim LabelLoc As Point = Me.LblParameterTest.Location
        If Index > 0 Then
            ' Fields are stacked 35 pixels apart before DPI scaling. Index 3 gives (3 - 1) * 35 =
            ' 70 pixels below the template, while indexes 1 and 0 sit exactly on the template
            ' position.
            ControlLoc = New Drawing.Point(ControlLoc.X, ControlLoc.Y + CUtility.ChangeDimValueAccordingToDPI((Index - 1) * 35, Me))
            LabelLoc = New Drawing.Point(LabelLoc.X, LabelLoc.Y + CUtility.ChangeDimValueAccordingToDPI((Index - 1) * 35, Me))
        End If
        Dim ControlSize As Size = Me.TextParameterTest.Size
        Dim LblParameter As New Label
        LblParameter.Name = "LblParameter" & Index
        LblParameter.AccessibleName = "LblParameter" & Index
        LblParameter.Location = LabelLoc
        LblParameter.AutoSize = False
        LblParameter.AutoEllipsis = True
        ' The label has a fixed 175 by 18 size, scaled for DPI. AutoEllipsis cuts long captions
        ' with an ellipsis instead of letting them run into the input field.
        LblParameter.Size = New Size(CUtility.ChangeDimValueAccordingToDPI(175, Me), CUtility.ChangeDimValueAccordingToDPI(18, Me))
        LblParameter.Visible = True
        LblParameter.Font = Me.LblParameterTest.Font
        LblParameter.Anchor = Me.LblParameterTest.Anchor
        LblParameter.BackColor = Color.White
        ' The control names carry the slot number, for example LblParameter2 and
        ' TextParameter2Comb, and the label's Tag holds the internal property name.
        LblParameter.Tag = PropertyName
        PanelInsideAdvanceSearch.Controls.Add(LblParameter)
        If DataType = PropDataType.List Or oProperty.UseMaster = True Then

            Dim TextBoxParm As New ComboBox
            TextBoxParm.Name = "TextParameter" & Index & "Comb"
            TextBoxParm.AccessibleName = "TextParameter" & Index & "Comb"
            TextBoxParm.Location = ControlLoc
            ' The width runs from the control's X position to 8 scaled pixels short of the panel's
            ' right edge.
            TextBoxParm.Size = New Size(PanelInsideAdvanceSearch.Width - ControlLoc.X - CUtility.ChangeDimValueAccordingToDPI(8, Me), ControlSize.Height)
            TextBoxParm.Visible = True
            TextBoxParm.Anchor = Me.TextParameterTest.Anchor
            TextBoxParm.DropDownStyle = ComboBoxStyle.DropDownList
            TextBoxParm.BackColor = Color.White
            LblParameter.Text = PropertyCaption
            AddHandler TextBoxParm.KeyUp, AddressOf CriteriaKeyUp

            ' ComboControls receives the English component type from CombCompType.Tag. If filling
            ' fails, the label is removed and disposed, and the combo is never added to the panel.
            Dim combResult As Boolean = ComboControls(Index, TextBoxParm, DataType, oProperty, PropSpec, DataComponent, CombCompType.Tag, False)
            If Not combResult Then
                PanelInsideAdvanceSearch.Controls.Remove(LblParameter)
                LblParameter.Dispose()
                Return False
            End If
            PanelInsideAdvanceSearch.Controls.Add(TextBoxParm)
        ElseIf DataType = PropDataType.Number Or DataType = PropDataType.Text Or DataType = PropDataType.MultilineText Then
            Dim TextBoxParm As New TextBox
            ' The Tag packs the condition and the range, separated by "@". A condition of "=" with
            ' a range of 10 gives "=@10", and an empty range gives "=@".
            TextBoxParm.Tag = oProperty.Condition & "@" & oProperty.Range
            TextBoxParm.Name = "TextParameter" & Index
            TextBoxParm.AccessibleName = "TextParameter" & Index
            TextBoxParm.Location = ControlLoc
            TextBoxParm.Size = New Size(PanelInsideAdvanceSearch.Width - ControlLoc.X - CUtility.ChangeDimValueAccordingToDPI(8, Me), ControlSize.Height)
            TextBoxParm.Visible = True
            TextBoxParm.Anchor = Me.TextParameterTest.Anchor
            TextBoxParm.BackColor = Color.White
            LblParameter.Text = PropertyCaption

            ' An "=" condition with a range produces a caption like "Pressure = (+/- 10%)".
            ' Otherwise, non-text types append the condition after two spaces, as in "Pressure
            ' >=", and plain text properties show the caption alone.
            If oProperty.Condition = "=" And oProperty.Range <> "" Then
                LblParameter.Text += " = (+/- " & oProperty.Range & "%)"
            Else
                If DataType <> PropDataType.Text Then
                    LblParameter.Text += "  " & oProperty.Condition
                End If
            End If

            AddHandler TextBoxParm.KeyUp, AddressOf CriteriaKeyUp

            PanelInsideAdvanceSearch.Controls.Add(TextBoxParm)
        End If
        Return True
    End Function
#End Region

End Class

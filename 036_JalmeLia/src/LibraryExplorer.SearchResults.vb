Imports System.ComponentModel
Imports System.IO
Imports System.Runtime.Caching
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Windows
Imports CommandFunction
Imports TalvaBex
Imports HyDrawCAD_DBConnect
Imports HyDrawCAD_Exception
Imports HyDrawCAD2024_Utility
Imports HyDrawCAD2024_Utility.HyDrawSettings
Imports HyDrawCAD3.Connections
Imports HyDrawCADConnections
Imports HyDrawControls
Imports HyDrawLibraryManager.Utility
Imports HyDrawSystem
Imports HyDrawSystem.Utilities
Imports Microsoft.VisualBasic.ApplicationServices
Imports UserControl = System.Windows.Forms.UserControl
Imports VESTDataGridView
Imports VESTDataGridViewAutoFilter
Imports VestLocalization
Imports HyDrawCAD_PropertyManager
Partial Public Class LibraryExplorer
    Inherits UserControl

    'Symbol Library path. Built in available symbols can be found in this folder.

    ''' <summary>
    ''' Rewrites each numeric property in place for the drawing's unit system. It tags the name with
    ''' the target unit, as in "Pressure" becoming "Pressure {bar}", converts parseable values from
    ''' the stored unit to that unit, and returns the same Properties object it was given.
    ''' </summary>
    Private Function ChangePropValueToCurrentUnit(oProp As Properties, UnitType As EnumUnitType, Optional ByRef CustomCollectionForOEM As Dictionary(Of String, String) = Nothing) As Properties
        ' Counts numeric properties whose category is known to the general data but missing from
        ' the document's unit settings; any count above zero brings up a single warning after the
        ' loop.
        Dim NoUnitCategoryCount As Integer = 0
        Dim oActiveDoc As Document = oActiveDocument
        Dim oHydrawDocSetting As HyDrawUnits
        Dim objHydrawUnitCateg As HyDrawUnits.Units

        ' Unit categories are read from the active document, so the target units follow that
        ' drawing's settings.
        oHydrawDocSetting = New HyDrawUnits(oActiveDoc, False)
        objHydrawUnitCateg = oHydrawDocSetting.Categories
        Dim StrUnitTypePropVal As String
        Dim _UnitDisplayName As String
        Dim ObjGenData As New HyDrawGenData
        Dim oCompData As New ComponentData
        ' When the caller passes a dictionary, oFPTUnitCol becomes a reference to that same
        ' object, not a copy, so the Clear at the end of the method empties the caller's
        ' dictionary too.
        If CustomCollectionForOEM IsNot Nothing Then
            oFPTUnitCol = CustomCollectionForOEM
        Else
            GetFPTUnitCollection(oFPTUnitCol)
        End If

        ' A property changes only if it is numeric, has a unit category ID above zero, and that
        ' category exists both in the general data and in the document settings; every other
        ' property keeps its value and name.
        For Each oSpec As PropertySpec In oProp
            If oCompData.IsNumericProperty(oSpec.InternalName) Then
                Dim ID As Integer = oCompData.GetPropertyUnitCategoryID(oSpec.InternalName)
                If ID > 0 Then
                    If objGenData.IsUnitCategoryExist(ID) Then
                        If objHydrawUnitCateg.UnitCategoryExistByID(ID) Then
                            ' Only Imperial selects the imperial primary unit; any other
                            ' EnumUnitType value uses the metric one.
                            If UnitType = EnumUnitType.Imperial Then
                                StrUnitTypePropVal = objHydrawUnitCateg.UnitCategory(ID).PrimaryUnitImperial
                            Else
                                StrUnitTypePropVal = objHydrawUnitCateg.UnitCategory(ID).PrimaryUnitMetric
                            End If

                            ' A blank display name leaves the property name without the unit
                            ' suffix, but the value conversion below still runs.
                            _UnitDisplayName = ObjGenData.GetUnitDisplayName(StrUnitTypePropVal)
                            If _UnitDisplayName.Trim <> String.Empty Then
                                oSpec.Name = oSpec.Name & " {" & _UnitDisplayName & "}"
                            End If

                            Dim UnitCatId As Integer
                            UnitCatId = objHydrawUnitCateg.UnitCategory(ID).ID


                            ' The category's internal name is the key into oFPTUnitCol and tells
                            ' which unit the incoming value is stored in.
                            Dim StrUnitCategoryName As String = oHydrawDocSetting.Categories.UnitCategory(UnitCatId).InternalName
                            Dim ID2 As Integer = 0

                            ' If the category has no entry in oFPTUnitCol, ID2 stays 0 and the
                            ' value is kept as it is, with no conversion.
                            If oFPTUnitCol.ContainsKey(StrUnitCategoryName) Then
                                ID2 = ObjGenData.GetUnitIDByInternalName(oFPTUnitCol(StrUnitCategoryName).ToString)
                            End If
                            ' UnitTID is the target unit, so the conversion runs from ID2, the
                            ' stored unit, to UnitTID, the drawing's unit.
                            Dim UnitTID As Integer = ObjGenData.GetUnitIDByInternalName(StrUnitTypePropVal)

                            Dim SVal As Double
                            ' Only values that parse as Double are converted and marked as Double
                            ' with a unit category; text values such as an empty string keep their
                            ' original data type.
                            If Double.TryParse(oSpec.Value, SVal) Then
                                ' Example: if the stored unit maps to ID2 = 3 and the drawing unit
                                ' to UnitTID = 7, GetConvertedValue turns the value from unit 3
                                ' into unit 7; with ID2 = 0 the number is kept but still tagged as
                                ' Double.
                                If ID2 > 0 Then
                                    oSpec.Value = ObjGenData.GetConvertedValue(oSpec.Value, ID2, UnitTID)
                                    oSpec.Datatype = PropertySpec.EnumDataType.Double
                                    oSpec.UnitCategory = ID
                                Else
                                    oSpec.Value = oSpec.Value
                                    oSpec.Datatype = PropertySpec.EnumDataType.Double
                                    oSpec.UnitCategory = ID
                                End If
                            Else
                                oSpec.Value = oSpec.Value
                            End If
                        Else
                            'property exist but is not available in UnitCategory table, in that case, incomming property value remains as it is
                            oSpec.Value = oSpec.Value
                            ' This is the only branch that counts toward the warning, which asks
                            ' the user to reset units from the options.
                            NoUnitCategoryCount += 1
                        End If
                    Else
                        oSpec.Value = oSpec.Value
                    End If
                Else
                    oSpec.Value = oSpec.Value
                End If
            Else
                oSpec.Value = oSpec.Value 'not UDP property, in that case, incomming property value remains as it is
            End If
        Next

        oCompData.Dispose()
        oCompData = Nothing

        ObjGenData.Dispose()
        ObjGenData = Nothing
        If NoUnitCategoryCount > 0 Then
            MsgBox(resManager.GetString("UnitsAreNotUpdatedResetUnitsFromHydrawOptions") & ".", vbCritical, MsgCaption)
        End If
        ' Clears oFPTUnitCol only when the caller supplied a non-empty dictionary; because of the
        ' shared reference, this also clears that dictionary.
        If CustomCollectionForOEM IsNot Nothing Then
            If CustomCollectionForOEM.Count > 0 Then
                oFPTUnitCol.Clear()

            End If
        End If
        Return oProp
    End Function

    ''' <summary>
    ''' Binds the subsystem search table to DGVSubSystem, sets localized headers with auto-filter
    ''' cells, orders the key column by the search mode and then looks up the linked symbols. Any
    ''' exception is shown to the user in a message, and a failure partway, such as a missing column
    ''' name, skips the remaining steps, including the symbol lookup.
    ''' </summary>
    Private Sub PopulateListWithSubSystemSearchResults(searchby As String, dataComponent As ComponentData)

        Try
            If SubSysSearchDataTable Is Nothing Then Return

            Dim SettingsData As Settings = CUtility.ReadData(oActiveDocument)
            Dim UnitType As EnumUnitType = SettingsData.DrawingUnit
            ' The flag is False while the data source and columns are replaced and becomes True
            ' just before the linked-symbol lookup.
            IsdatagridpopulateSubSys = False


            DGVSubSystem.DataSource = New BindingSource(SubSysSearchDataTable, Nothing)
            For Each Col As DataGridViewColumn In DGVSubSystem.Columns
                ' Each header cell is wrapped in an auto-filter header cell so every column gets a
                ' filter drop-down.
                Col.HeaderCell = New DataGridViewAutoFilterColumnHeaderCell(Col.HeaderCell)
                Col.HeaderText = dataComponent.GetPropertyDisplayname(Col.Name, UnitType)
                Col.MinimumWidth = 80
            Next
            ' Column 0's Tag records which search mode produced the grid.
            DGVSubSystem.Columns(0).Tag = searchby
            DGVSubSystem.Columns("componenttypeid").Visible = False
            ' A mode starting with "Part" moves PartNumber first and freezes it, a "SubSystem"
            ' mode keeps the table's column order, and any other mode moves ModelCode first.
            If searchby.Trim.StartsWith("Part") Then
                DGVSubSystem.Columns("PartNumber").DisplayIndex = 0
                DGVSubSystem.Columns("PartNumber").Frozen = True
            ElseIf searchby.Trim.StartsWith("SubSystem") Then
            Else
                DGVSubSystem.Columns("ModelCode").DisplayIndex = 0
            End If

            ' Only the last column sizes itself to its cell contents; the others keep their width,
            ' which is at least 80.
            DGVSubSystem.Columns(DGVSubSystem.Columns.Count - 1).AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
            IsdatagridpopulateSubSys = True
            StartingRows = 1
            HyDrawSubSysListViewSearch.SearchedFrom = "SEARCHSUBSYSTEM"
            ' Runs only after the grid is bound, so the lookup can use the rows now shown for the
            ' same search mode.
            SearchLinkedSymbolForSubSys(searchby)

        Catch ex As Exception
            MsgBox(ex.Message, vbCritical, MsgCaption)
        End Try
    End Sub
    ''' <summary>
    ''' Removes every column whose cells all turn into an empty string, with DBNull counted as
    ''' empty. A table with no rows loses all its columns, because no cell marks any column as used.
    ''' </summary>
    Private Sub RemoveBlankColumn(ByRef oDatatable As DataTable)
        ' Walks from the last column to the first so that RemoveAt does not shift columns that
        ' have not been checked yet.
        For col As Integer = oDatatable.Columns.Count - 1 To 0 Step -1
            Dim IsColumnEmpty As Boolean = True
            For row As Integer = 0 To oDatatable.Rows.Count - 1
                If Not oDatatable.Rows(row)(col).ToString = "" Then
                    IsColumnEmpty = False
                    Exit For
                End If
            Next
            If IsColumnEmpty Then
                oDatatable.Columns.RemoveAt(col)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Rebuilds DGVBaseModels from BaseSearchDataTable. It drops blank columns, sets unit-aware
    ''' headers, orders and sizes the columns, and for manufacturer searches caches the symbol
    ''' images of the listed models. Errors are shown to the user in a message; a failure leaves the
    ''' grid partly built and the populate flag False.
    ''' </summary>
    Private Sub PopulateListWithBaseSearchResults(searchby As String, BaseModel As String, dataComponent As ComponentData, ShowModelFamilyCol As Boolean)
        Dim oUnitCategory As DataTable
        Try

            ' Returns before touching the grid when there are no rows, so the previous results
            ' stay on screen and RemoveBlankColumn never meets an empty table.
            If BaseSearchDataTable Is Nothing Then Return
            If BaseSearchDataTable.Rows.Count = 0 Then Return
            DGVBaseModels.DataSource = Nothing
            DGVBaseModels.Columns.Clear()

            ' Only a model-code search in family mode gets the extra BaseModel column, and only
            ' once per table; when the column is added, the existing rows take the default, so
            ' every row shows the passed family.
            If ShowModelFamilyCol Then
                If searchby.ToUpper.Equals("MODEL CODE") Then
                    If Not BaseSearchDataTable.Columns.Contains("BaseModel") Then
                        Dim column As DataColumn = New DataColumn("BaseModel")
                        column.DefaultValue = BaseModel
                        BaseSearchDataTable.Columns.Add(column)
                    End If
                End If
            End If

            Dim SettingsData As Settings = CUtility.ReadData(oActiveDocument)
            Dim UnitType As EnumUnitType = SettingsData.DrawingUnit
            Isdatagridpopulate = False


            ' Blank columns are removed before binding so the grid never creates them.
            RemoveBlankColumn(BaseSearchDataTable)
            Dim bsource As New BindingSource(BaseSearchDataTable, Nothing)
            DGVBaseModels.DataSource = bsource
            Dim oComponentData As New ComponentData
            ' The table returned here links each property internal name to its unit category and
            ' display name and supplies the headers below.
            oUnitCategory = oComponentData.GetPropertyUnitTypeAndDisplayName()

            For Each Col As DataGridViewColumn In DGVBaseModels.Columns
                Col.HeaderCell = New DataGridViewAutoFilterColumnHeaderCell(Col.HeaderCell)
                Dim Header As String = String.Empty
                ' Columns with no matching internal name, such as label columns, get an empty
                ' header.
                Dim oUnitCatDataRow() As DataRow = oUnitCategory.Select("InternalName ='" & Col.Name & "'")
                If oUnitCatDataRow.Length > 0 Then 'Handle Label column
                    Header = oComponentData.GetPropertyDisplayname(oUnitCatDataRow(0)("UnitCategory"), oUnitCatDataRow(0)("DisplayName"), Col.Name, UnitType)
                End If
                Col.HeaderText = Header
                Col.AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
                Col.MinimumWidth = 80
            Next
            ' Column 0's Tag keeps the search mode for later use.
            DGVBaseModels.Columns(0).Tag = searchby
            oComponentData.Dispose()
            DGVBaseModels.Columns("componenttypeid").Visible = False
            ' "Part" modes move PartNumber to the front if present, "Base" modes keep the order,
            ' and other modes put BaseModel second.
            If searchby.Trim.StartsWith("Part") Then
                If DGVBaseModels.Columns.Contains("PartNumber") Then
                    DGVBaseModels.Columns("PartNumber").DisplayIndex = 0
                End If
            ElseIf searchby.Trim.StartsWith("Base") Then
            Else
                If DGVBaseModels.Columns.Contains("BaseModel") Then DGVBaseModels.Columns("BaseModel").DisplayIndex = 1
            End If

            ' When the last column is BaseModel or ComponentTypeId, the column before it is set to
            ' fit its contents; otherwise the last column gets a fixed width.
            If DGVBaseModels.Columns(DGVBaseModels.Columns.Count - 1).Name = "BaseModel" Then
                DGVBaseModels.Columns(DGVBaseModels.Columns.Count - 2).AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells

            ElseIf DGVBaseModels.Columns(DGVBaseModels.Columns.Count - 1).Name = "ComponentTypeId" Then
                DGVBaseModels.Columns(DGVBaseModels.Columns.Count - 2).AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
            Else
                ' Fixed width is the header width plus 22 pixels scaled for the screen DPI; a
                ' header 100 pixels wide at 100% scaling gives 122 pixels.
                DGVBaseModels.Columns(DGVBaseModels.Columns.Count - 1).MinimumWidth = DGVBaseModels.Columns(DGVBaseModels.Columns.Count - 1).HeaderCell.Size.Width + CUtility.ChangeDimValueAccordingToDPI(22, Me)
                DGVBaseModels.Columns(DGVBaseModels.Columns.Count - 1).Width = DGVBaseModels.Columns(DGVBaseModels.Columns.Count - 1).HeaderCell.Size.Width + CUtility.ChangeDimValueAccordingToDPI(22, Me)
                DGVBaseModels.Columns(DGVBaseModels.Columns.Count - 1).AutoSizeMode = DataGridViewAutoSizeColumnMode.None
            End If

            ' Fits all columns once, then keeps fitting them to their cell contents, while the
            ' user can still drag column widths.
            DGVBaseModels.AutoResizeColumns()
            DGVBaseModels.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells ' auto fit but with size limit same as Grid
            DGVBaseModels.AllowUserToResizeColumns = True

            ' The first displayed column stays in view when the user scrolls sideways.
            DGVBaseModels.Columns(0).Frozen = True
            Isdatagridpopulate = True
            StartingRows = 1
            Dim str(0) As String

            LsSearchedSymbol.SearchedFrom = "SearchComponent"

            ' Only manufacturer (OEM) searches fetch images; it looks up by ModelCode when that
            ' column is present and otherwise by BaseModel as the family.
            If RbtOEM.Checked Then
                Dim oImageDictionary As Dictionary(Of String, BindingList(Of TalvaBex.HyDrawDataService.ImageData))
                If DGVBaseModels.Columns.Contains("ModelCode") Then
                    ' Row.Field(Of String) returns Nothing for DBNull cells, so the model list can
                    ' hold Nothing entries.
                    Dim ModelCodeList As String() = BaseSearchDataTable.AsEnumerable().Select(Function(row) row.Field(Of String)("ModelCode")).ToArray()
                    Dim CompTypeIdList As Integer() = BaseSearchDataTable.AsEnumerable().Select(Function(row)
                                                                                                    ' ComponentTypeID arrives as text; a value that does
                                                                                                    ' not parse becomes -1, so the list keeps one entry
                                                                                                    ' per row in row order.
                                                                                                    Dim value As String = row.Field(Of String)("ComponentTypeID")
                                                                                                    Dim intValue As Integer
                                                                                                    If Integer.TryParse(value, intValue) Then
                                                                                                        Return intValue
                                                                                                    End If
                                                                                                    Return -1
                                                                                                End Function).ToArray()
                    ' Model-code lookup uses the manufacturer chosen in OEMManufacturerCombobox
                    ' through index-aligned calls on OEMLibList.
                    oImageDictionary = hydrawOEMServices.FetchGIFImagesForLinlkedSymbolbyModelCodeOEM(OEMLibList.GetOEMDatabaseName(OEMManufacturerCombobox.SelectedIndex), OEMLibList.GetOEMSymbolData(OEMManufacturerCombobox.SelectedIndex), ModelCodeList, OEMLibList.GetOEMSymbolLibrary(OEMManufacturerCombobox.SelectedIndex), OEMApplicationID)
                ElseIf DGVBaseModels.Columns.Contains("BaseModel") Then
                    Dim ModelCodeList As String() = BaseSearchDataTable.AsEnumerable().Select(Function(row) row.Field(Of String)("BaseModel")).ToArray()
                    Dim CompTypeIdList As Integer() = BaseSearchDataTable.AsEnumerable().Select(Function(row)
                                                                                                    Dim value As String = row.Field(Of String)("ComponentTypeID")
                                                                                                    Dim intValue As Integer
                                                                                                    If Integer.TryParse(value, intValue) Then
                                                                                                        Return intValue
                                                                                                    End If
                                                                                                    Return -1
                                                                                                End Function).ToArray()
                    ' Family lookup also sends the manufacturer name and the component type IDs,
                    ' which line up with ModelCodeList row by row.
                    oImageDictionary = hydrawOEMServices.FetchGIFImagesForLinlkedSymbolbyModelFamilyOEM(OEMLibList.GetOEMDatabaseName(OEMManufacturerCombobox.SelectedIndex), OEMLibList.GetOEMSymbolData(OEMManufacturerCombobox.SelectedIndex), OEMLibList.GetOEMManufactureName(OEMManufacturerCombobox.SelectedIndex), CompTypeIdList, ModelCodeList, OEMLibList.GetOEMSymbolLibrary(OEMManufacturerCombobox.SelectedIndex), OEMApplicationID)
                End If
                If oImageDictionary IsNot Nothing Then
                    If oImageDictionary.Count > 0 Then

                        For Each kvp As KeyValuePair(Of String, BindingList(Of TalvaBex.HyDrawDataService.ImageData)) In oImageDictionary
                            Dim key As String = kvp.Key.ToString()
                            Dim value As BindingList(Of TalvaBex.HyDrawDataService.ImageData) = kvp.Value

                            ' Each entry lasts until it has gone unread for 5 hours; NotRemovable
                            ' keeps it from being evicted under memory pressure.
                            Dim cacheItemPolicy As New CacheItemPolicy
                            cacheItemPolicy.SlidingExpiration = TimeSpan.FromHours(5)
                            cacheItemPolicy.Priority = CacheItemPriority.NotRemovable
                            ' MemoryCache.Add never overwrites, so a key already cached keeps its
                            ' earlier image list until that entry expires.
                            AdvCache.Add(key, value, cacheItemPolicy)
                        Next

                    End If
                End If

            End If
            DGVBaseModels_MouseClick1(True)
            ' The edit panel is hidden when IsOpenINBE is true; otherwise the visibility of
            ' BtnEditMode decides.
            If IsOpenINBE() Then
                PanelEditControlsInSearch.Visible = False
            Else
                If Not BtnEditMode.Visible Then 'if BtnEditMode is visibe mean HyDraw in normal(Classic) mode
                    PanelEditControlsInSearch.Visible = True
                    'Show Hide Edit buttons regarding status of session mode variable  SearchCompEditMode
                    ShowHideEditButtonsComponent()
                Else
                    PanelEditControlsInSearch.Visible = False
                End If
            End If

        Catch ex As Exception
            MsgBox(ex.Message, vbCritical, MsgCaption)
        End Try
    End Sub

    ''' <summary>
    ''' Builds a column header from lookup tables. It returns an empty string when the category
    ''' table is missing or empty, and the internal name when no row matches. Otherwise it returns
    ''' the display name, followed by the imperial or metric unit in braces when the property has a
    ''' unit category.
    ''' </summary>
    Public Function GetPropertyDisplayname(internalName As String, UnitType As EnumUnitType, oUnitCategory As DataTable, oUnitDetails As DataTable) As String
        Dim _Displayname As String = String.Empty
        If oUnitCategory Is Nothing Then Return _Displayname
        If oUnitCategory.Rows.Count = 0 Then Return _Displayname
        ' Column 1 of the matched row holds the unit category ID and column 2 the display name.
        Dim oUnitCatDataRow() As DataRow = oUnitCategory.Select("InternalName ='" & internalName & "'")
        If oUnitCatDataRow.Length = 0 Then Return internalName
        _Displayname = oUnitCatDataRow(0)(2)
        Dim UnitCategID As Integer = oUnitCatDataRow(0)(1)


        ' Category ID 0 means the property has no unit, so the plain display name is returned.
        If UnitCategID = 0 Then Return _Displayname

        If oUnitDetails.Rows.Count > 0 Then
            ' oUnitDetails must have a row for every category ID that gets this far, because the
            ' first match is indexed without a check.
            Dim oUnitDeatilRow() As DataRow = oUnitDetails.Select("UnitCategoryID ='" & UnitCategID & "'")
            Dim StrUnitTypePropVal As String
            ' Example: display name "Flow" with metric unit "l/min" and a metric drawing returns
            ' "Flow {l/min}".
            If UnitType = EnumUnitType.Imperial Then
                StrUnitTypePropVal = oUnitDeatilRow(0)("ImperialUnit")
            Else
                StrUnitTypePropVal = oUnitDeatilRow(0)("MetricUnit")
            End If
            Return _Displayname & " {" & StrUnitTypePropVal & "}"
        Else
            Return _Displayname
        End If

    End Function


    ''' <summary>
    ''' Finds the symbol file path for each linked drawing and passes the list to LsSearchedSymbol.
    ''' Column 0 of drawingNames holds the drawing name and column 1 the library ID. Entries are
    ''' built as path@drawing@symbolLibPath.
    ''' </summary>
    Private Sub PopulateSymbols(ByRef drawingNames As DataTable, isOnlineData As Boolean, defaultSelection As Boolean)
        Dim LibraryName As String
        Dim localdbName As String
        Dim SymbolPath As String
        Dim oSymbolLibData As SymbolLibraryData = Nothing
        Dim oDataTable As DataTable
        Dim scrPath As String = String.Empty ' Assumefolder name is always the same as the library name.
        Dim objCUtility As New CUtility
        Dim databaseName As String

        localdbName = String.Empty
        databaseName = String.Empty

        Dim finalPath() As String
        ' finalPath always keeps one empty slot at the end: with two symbols found, ctr is 2, the
        ' length is 3, and only indexes 0 and 1 are filled.
        ReDim Preserve finalPath(0)
        Dim DrawingName As String
        Dim SymbolDetailsPath As String
        Dim ctr As Integer = 0

        Dim LocaldbSymbFilePath As String = objCUtility.SymbolLibraryPath & symbolLibPath
        Dim oHyDrawGenData As New HyDrawGenData
        Dim _RowsCount As Integer = drawingNames.Rows.Count
        ' Only the first 200 rows are processed; the message reports the full count.
        If _RowsCount > 200 Then 'Display Only First 200 Symbols
            Dim ex As New HyDrawException
            ex.ShowHyDrawMessage(resManager.GetString("ThereAre") & drawingNames.Rows.Count & " " & resManager.GetString("SymbolsLinkedToTheSelectedModelFirst200SymbolsAreDisplayed"))
            ex = Nothing
            _RowsCount = 200
        End If

        For Row As Integer = 0 To _RowsCount - 1
            ' A blank library name keeps the SymbolLibraryData opened for an earlier row, so that
            ' row is looked up in the previous library.
            LibraryName = oHyDrawGenData.GetLibraryName(CType(drawingNames.Rows(Row)(1), Integer))
            If LibraryName.Trim <> String.Empty Then
                GetDatabaseNamebyLibraryName(LibraryName, localdbName, databaseName)
                scrPath = objCUtility.SymbolLibraryPath & databaseName
                If oSymbolLibData IsNot Nothing Then oSymbolLibData.Dispose()
                oSymbolLibData = New SymbolLibraryData(scrPath)
            End If
            If oSymbolLibData IsNot Nothing Then
                DrawingName = drawingNames.Rows(Row)(0)
                SymbolPath = String.Empty
                oDataTable = oSymbolLibData.GetSymbolDetailsByDrawingName(DrawingName)
                SymbolDetailsPath = String.Empty

                If oDataTable IsNot Nothing Then
                    If oDataTable.Rows.Count > 0 Then
                        ' If several detail rows match, the path of the last one is used.
                        For i As Integer = 0 To oDataTable.Rows.Count - 1
                            SymbolDetailsPath = oDataTable.Rows(i)("Path")
                        Next
                        If SymbolDetailsPath <> String.Empty Then
                            ctr += 1

                            ' Grows the array by one and fills the slot before the new last one,
                            ' which keeps the empty slot at the end.
                            ReDim Preserve finalPath(ctr)
                            finalPath(ctr - 1) = SymbolDetailsPath & "@" & DrawingName & "@" & symbolLibPath
                            oDataTable = Nothing
                        End If
                    ElseIf oDataTable.Rows.Count = 0 Then
                        ' A drawing with no symbol details clears the symbols already displayed in
                        ' the list.
                        LsSearchedSymbol.ClearDisplayedItems()
                    End If
                Else

                End If
            End If
        Next
        If oSymbolLibData IsNot Nothing Then
            oSymbolLibData.Dispose()
            oSymbolLibData = Nothing
        End If

        If oHyDrawGenData IsNot Nothing Then
            oHyDrawGenData.Dispose()
            oHyDrawGenData = Nothing
        End If


        ' Length 1 means no symbol path was found.
        If finalPath.Length = 1 Then
            ' The missing-symbol message appears only for online data that was not a default
            ' selection, and the text depends on whether the library is local or corporate. Other
            ' cases continue to DisplaySymbols.
            If isOnlineData And defaultSelection = False Then
                If objCUtility.IsLocalData Then
                    MsgBox(resManager.GetString("TheSymbolDoesnotExistInYourLocalLibrary") & vbNewLine & resManager.GetString("UpdateTheSymbolLibraryUsingTheHydrawLibraryManagerIfYouDoNotHaveAccessPermissionsToUpdateTheLibraryContactYourSystemAdministrator"), vbApplicationModal, FPtMsgCaption)
                Else

                    MsgBox(resManager.GetString("TheSymbolDoesnotExistInYourCorporateLibrary") & vbNewLine & resManager.GetString("UpdateTheSymbolLibraryUsingTheHydrawLibraryManagerIfYouDoNotHaveAccessPermissionsToUpdateTheLibraryContactYourSystemAdministrator"), vbApplicationModal, FPtMsgCaption)
                End If

                Exit Sub
            End If
        End If

        Try
            LsSearchedSymbol.SearchedFrom = "SearchComponent"
            ' IsOnline follows the data-source radio buttons, not the isOnlineData argument.
            If rbLocalComponentData.Checked Then
                LsSearchedSymbol.IsOnline = False
            Else
                LsSearchedSymbol.IsOnline = True
            End If

            ' IsOEMSearch tells the list view that the symbols come from a manufacturer library.
            If RbtOEM.Checked Then
                LsSearchedSymbol.IsOEMSearch = True 'Handle Extra crawl for Condition
            Else
                LsSearchedSymbol.IsOEMSearch = False
            End If
            LsSearchedSymbol.DisplaySymbols(objCUtility.SymbolLibraryPath, finalPath, False, "", False, Nothing)
            LblHelp.Text = InsertStatusMsg

        Catch ex As Exception
        Finally
        End Try

    End Sub

    ''' <summary>
    ''' Refits columns whenever the grid's binding context changes, but only while it has a data
    ''' source.
    ''' </summary>
    Private Sub DGVBaseModels_BindingContextChanged(sender As Object, e As EventArgs) Handles DGVBaseModels.BindingContextChanged
        If DGVBaseModels.DataSource Is Nothing Then Return
        DGVBaseModels.AutoResizeColumns()
    End Sub

    ''' <summary>
    ''' Returns True when the model code has at least one linked document. A failure while fetching
    ''' the linked documents is swallowed, leaving the empty table, so the result is False.
    ''' </summary>
    Private Function IsCatalogPresent(ModelCode As String) As Boolean
        Dim oComponentData As New ComponentData
        Dim ModelCodeID As Integer = oComponentData.getModelCodeIDbyModelCode(ModelCode)
        Dim oDT As New DataTable
        Try
            oDT = oComponentData.GetLinkDocs(ModelCodeID)
        Catch ex As Exception
        End Try

        If oComponentData IsNot Nothing Then
            oComponentData.Dispose()
            oComponentData = Nothing
        End If
        If oDT.Rows.Count > 0 Then
            Return True
        End If
        Return False
    End Function
    ''' <summary>
    ''' When a symbol is selected, the show-linked-model button is enabled; the edit and delete
    ''' buttons are enabled only in edit mode, when BtnEditMode.Tag is True, and not when IsOpenINBE
    ''' is true.
    ''' </summary>
    Private Sub LsSearchedSymbol_LinkedSymbolSelected(isSelected As Boolean) Handles LsSearchedSymbol.LinkedSymbolSelected
        If isSelected Then
            BtnShowLinkedModel.Visible = True
            BtnShowLinkedModel.Enabled = True
            BtnEditSymbolFromSearch.Visible = True
            If BtnEditMode.Tag = True Then
                If IsOpenINBE() Then
                    BtnEditSymbolFromSearch.Enabled = False
                Else
                    BtnEditSymbolFromSearch.Enabled = True
                    BtnDeleteSymbolFromSearch.Enabled = True
                End If

            Else
                BtnEditSymbolFromSearch.Enabled = False
            End If

        Else
            ' When nothing is selected, the buttons stay visible but disabled.
            BtnShowLinkedModel.Visible = True
            BtnEditSymbolFromSearch.Visible = True
            BtnShowLinkedModel.Enabled = False
            BtnEditSymbolFromSearch.Enabled = False
            BtnDeleteSymbolFromSearch.Enabled = False
        End If
    End Sub
    ''' <summary>
    ''' Double-clicking a symbol prepares the insertion state and sends the FindNInsertSymbol
    ''' command; nothing happens if InsertSearchedSymbol returns False.
    ''' </summary>
    Private Sub LsSearchedSymbol_SymbolDoubleClick(SymbolFileName As String) Handles LsSearchedSymbol.SymbolDoubleClick
        If Not InsertSearchedSymbol(SymbolFileName) Then Return
        AskForSymbolInsertionPoint = True
        ' The insertion point resets to the origin and AskForSymbolInsertionPoint is set, so each
        ' insertion starts without a stored point.
        SymbolInsertionPoint = New Point3d() 'Initialize Insertion point variable
        ' The replacement text comes from GetReplaceSymbolInfo only when replace-by-model is
        ' checked; otherwise it is an empty string.
        If chkReplaceByModel.Checked = False Then
            TextSymbolReplace = String.Empty
        Else
            TextSymbolReplace = GetReplaceSymbolInfo()
        End If

        ' The Shared fields are set before focus moves to the AutoCAD main window and the command
        ' is sent, so whatever the command runs sees this double-click's values.
        SetFocus(Autodesk.AutoCAD.ApplicationServices.Core.Application.MainWindow.Handle)
        SendCommand("FindNInsertSymbol")
    End Sub

End Class

Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Runtime
Imports HyDraw.UnitConverter.UnitConverter
Imports TalvaBex
Imports System.Xml.Serialization
Imports System.ComponentModel
Imports HyDrawCAD_Exception
Imports HyDrawCAD2024_Utility
Imports HyDrawSystem

Partial Public Class LibraryExplorer
    Inherits System.Windows.Forms.UserControl

#Region "Declartion"

#Region "Members"


#End Region

#End Region

    ''' <summary>
    ''' Runs one search and shows its result. Parameters are validated, then the data source follows
    ''' the checked radio button (local library, online service or OEM server), a results table is
    ''' built, and the panels are switched. ModelCodeByBaseModel True skips the general search and
    ''' fetches the models of one base-model family directly, and a non-null oManufaturer replaces
    ''' the manufacturer list produced by validation.
    ''' </summary>
    Private Sub PopulateBaseModels(ByVal searchby As String, ByVal modelcode As String, ByVal ModelCodeByBaseModel As Boolean, ByVal CompTypeIDs() As Integer, ByVal dataComponent As ComponentData, Optional oManufaturer As String() = Nothing, Optional ByVal ShowModelFamilyCol As Boolean = False)

        Dim Mfr As String() = Nothing
        Dim basemodel As String = String.Empty
        LblHelp.Visible = False
        SerchresultMsg.Visible = False
        Dim SearchCriteria As String() = Nothing
        Dim SearchOptions As String() = Nothing
        ' A failed validation ends the call after only the help and result labels have been
        ' hidden, so no search runs and no panel changes.
        Dim ValidateStatus = ValidateSearchParameters(modelcode, Mfr, basemodel, SearchCriteria, SearchOptions, dataComponent)
        If ValidateStatus = False Then Exit Sub

        Dim totalSearchResults As Integer
        ' An explicit manufacturer list takes precedence over the one from validation, including
        ' for the OEM library name below.
        If oManufaturer IsNot Nothing Then
            Mfr = oManufaturer
        End If
        If RbtOEM.Checked = True Then
            If Mfr IsNot Nothing Then
                If Mfr.Length > 0 Then
                    If Mfr(0) <> "" Then
                        SelectedLibraryName = Mfr(0)
                    End If
                End If
            End If
        End If
        ' The settings are reread on every search so that the unit system follows the current
        ' drawing; every later call in this method and both conversion helpers use DrawingUnit.
        DrawingSettings = CUtility.ReadData(oActiveDocument)
        Dim modelListTable As DataTable = Nothing
        Dim SearchMSG As String = String.Empty
        Dim MakeFrsImp As Boolean = False
        ' Criteria are handled as triples of property name, lower bound and upper bound, which is
        ' why the loops step by 3 and touch i+1 and i+2. For local data the bounds are first
        ' converted to catalogue units, and both bounds are then passed through
        ' ConvertToDoubleFromLocalToEnglish. For example, {"Pressure","100","200"} gives one pass
        ' with i=0 that rewrites indexes 1 and 2. A length that is not a multiple of 3 would index
        ' past the end.
        If rbLocalComponentData.Checked Then 'Local Data
            GetConvertedValue(dataComponent, SearchCriteria, False)
            If SearchCriteria IsNot Nothing Then
                For i = 0 To SearchCriteria.Length - 1 Step 3
                    SearchCriteria(i + 1) = ConvertToDoubleFromLocalToEnglish(SearchCriteria(i + 1))
                    SearchCriteria(i + 2) = ConvertToDoubleFromLocalToEnglish(SearchCriteria(i + 2))
                Next
            End If
            If IsModelCodeSearch = True Then
                searchby = "Model Code"
                LblHelp.Text = resManager.GetString("PopulatingModelList")
                ' When the search mode names a base model, the general result is collapsed to one
                ' row per base model, manufacturer and component type. Exactly one remaining row
                ' means a single family, which is then expanded to its models. More rows set
                ' MakeFrsImp True, and the family list is kept as the result.
                If ModelCodeByBaseModel = False Then
                    modelListTable = dataComponent.GetSearchDataBaseModel(CompTypeIDs, Mfr, basemodel, SearchCriteria, searchby, Applicationid, DrawingSettings.DrawingUnit, SearchOptions, MakeFrsImp)
                    If searchby.Trim.Contains("Base") Then
                        LblHelp.Text = SearchMSG
                        If modelListTable IsNot Nothing Then
                            Call IsMultipleModelFamily(modelListTable)
                            If modelListTable.Rows.Count = 1 Then
                                MakeFrsImp = False

                            Else
                                MakeFrsImp = True
                            End If
                        End If
                        ' Or evaluates both sides, while OrElse stops a null table from being
                        ' read. A table with zero rows ends with MakeFrsImp True, because its
                        ' count is not 1, so neither inner branch runs and only searchby is reset,
                        ' which leaves the empty table for the no-result message. A null table is
                        ' searched again as a plain model-code search.
                        If MakeFrsImp = False Or (modelListTable Is Nothing OrElse modelListTable?.Rows.Count = 0) Then
                            If modelListTable Is Nothing Then
                                modelListTable = dataComponent.GetSearchDataBaseModel(CompTypeIDs, Mfr, basemodel, SearchCriteria, "Model Code", Applicationid, DrawingSettings.DrawingUnit, SearchOptions, MakeFrsImp)
                            ElseIf MakeFrsImp = False Then
                                ' The single remaining row supplies the base model that keys the
                                ' family lookup, so the displayed list becomes every model of that
                                ' family rather than the one summary row.
                                basemodel = modelListTable.Rows(0)("BaseModel")
                                modelListTable = dataComponent.GetModelsLinkedByModelFamily(CompTypeIDs, Mfr, basemodel, SearchCriteria, Applicationid, DrawingSettings.DrawingUnit, SearchOptions)
                            End If
                            searchby = "Model Code"

                        End If
                    End If
                Else

                    ' A direct family lookup uses the base model obtained during validation and
                    ' does not run the general search first.
                    modelListTable = dataComponent.GetModelsLinkedByModelFamily(CompTypeIDs, Mfr, basemodel, SearchCriteria, Applicationid, DrawingSettings.DrawingUnit, SearchOptions)
                End If
            Else
                ' The part-number search is the only local search that offers a fallback. When
                ' nothing is found and the user answers Yes, the method calls itself as a "Base
                ' Model" search with CompTypeIDList, no manufacturer override and no family
                ' column, and then exits so that this call's own display does not also run. A No
                ' answer falls through to the no-result message.
                If searchby.Contains("Part") Then
                    modelListTable = dataComponent.GetSearchDataBaseModel(CompTypeIDs, Mfr, basemodel, SearchCriteria, "Part Number", Applicationid, DrawingSettings.DrawingUnit, SearchOptions, MakeFrsImp)
                    If modelListTable Is Nothing OrElse modelListTable.Rows.Count = 0 Then
                        Dim msgReply As DialogResult = MessageBox.Show(resManager.GetString("ThereAreNoSearchResultsUsingPartNumber") & vbNewLine & resManager.GetString("DoYouWantToSearchUsingModelCode"), resManager.GetString("LibraryExplorer"), MessageBoxButtons.YesNo, MessageBoxIcon.Warning)
                        If msgReply = DialogResult.Yes Then
                            IsModelCodeSearch = True
                            Call PopulateBaseModels("Base Model", modelcode, False, CompTypeIDList, dataComponent)
                            Exit Sub
                        End If

                    End If
                End If
                LblHelp.Text = SearchMSG
            End If

        ElseIf rbVESTOnlineData.Checked = True Then
            ' The online service takes a single component type, so exactly one ID is passed
            ' through and any other count sends 0. For example, {5} sends 5 and {5,7} sends 0.
            Dim CompTypeID As Integer = 0
            If CompTypeIDs.Length = 1 Then
                CompTypeID = CompTypeIDs(0)

            End If

            Dim hydrawOnlineSerivce As New HyDrawComponentDataService

            Cursor.Current = Cursors.WaitCursor

            ' Online criteria are converted with isOnline True, so the target unit comes from the
            ' catalogue map rather than the property's own units, and the local
            ' ConvertToDoubleFromLocalToEnglish step is not applied here.
            GetConvertedValue(dataComponent, SearchCriteria, True)

            searchby = "Model Code"

            If ModelCodeByBaseModel = False Then
                LblHelp.Text = resManager.GetString("PopulatingModelList")
                modelListTable = hydrawOnlineSerivce.GetSearchDataBaseModelServices(HyDrawLicenceSerialNo, CompTypeID, Mfr, basemodel, SearchCriteria, searchby, Applicationid, HyDrawSystem.Utilities.EnumUnitType.English, SearchOptions, totalSearchResults, IsUserOnlineData, DiskID)
                If searchby.Trim.Contains("Base") Then
                    If modelListTable IsNot Nothing Then
                        Call IsMultipleModelFamily(modelListTable)
                        If modelListTable.Rows.Count = 1 Then
                            MakeFrsImp = False

                        Else
                            MakeFrsImp = True
                        End If
                    End If
                    If (modelListTable Is Nothing OrElse modelListTable?.Rows.Count = 0) Or MakeFrsImp = False Then
                        If modelListTable Is Nothing Then
                            modelListTable = hydrawOnlineSerivce.GetSearchDataBaseModelServices(HyDrawLicenceSerialNo, CompTypeID, Mfr, basemodel, SearchCriteria, "Model Code", Applicationid, HyDrawSystem.Utilities.EnumUnitType.English, SearchOptions, totalSearchResults, IsUserOnlineData, DiskID)

                        ElseIf MakeFrsImp = False Then
                            basemodel = modelListTable.Rows(0)("BaseModel")
                            modelListTable = hydrawOnlineSerivce.GetModelsLinkedByModelFamilyServices(HyDrawLicenceSerialNo, CompTypeID, Mfr, basemodel, SearchCriteria, Applicationid, HyDrawSystem.Utilities.EnumUnitType.English, SearchOptions, totalSearchResults, IsUserOnlineData, DiskID)
                        End If
                        searchby = "Model Code"
                        LblHelp.Text = SearchMSG
                    End If
                End If
            Else
                modelListTable = hydrawOnlineSerivce.GetModelsLinkedByModelFamilyServices(HyDrawLicenceSerialNo, CompTypeID, Mfr, basemodel, SearchCriteria, Applicationid, HyDrawSystem.Utilities.EnumUnitType.English, SearchOptions, totalSearchResults, IsUserOnlineData, DiskID)
            End If
            LblHelp.Text = SearchMSG

            ' This pass runs before the cursor is restored and before the unit conversion, and it
            ' reassigns the table that the rest of the method reads.
            modelListTable = FComponentSelect.CheckAndConvertNumericColumns(modelListTable, New String() {"ModelCodeID"})

            Cursor.Current = Cursors.Default

            If modelListTable IsNot Nothing Then
                ' Cells arrive in catalogue units and are rewritten in the primary units of the
                ' drawing's system; a null table skips this step and leads to the no-result
                ' message.
                ChangeTableValuesToCurrentUnit(dataComponent, modelListTable, DrawingSettings.DrawingUnit)
            End If
        Else
            ' The OEM branch sends the criteria without calling GetConvertedValue and passes the
            ' drawing unit and a unit map that depends on it. The same map is later handed to
            ' ChangeTableValuesToCurrentUnit so that the results are read back with the OEM
            ' server's units.
            If RbtOEM.Checked Then 'OEM Data

                Cursor.Current = Cursors.WaitCursor
                searchby = "Model Code"
                Dim CustomFPTunitCol As Dictionary(Of String, String) = GetCurrentDrawingUnitsCollectionForOEMServer(DrawingSettings.DrawingUnit)
                If ModelCodeByBaseModel = False Then
                    LblHelp.Text = resManager.GetString("PopulatingModelList")
                    ' The database name is looked up again from the combobox's current index on
                    ' every OEM call in this branch.
                    modelListTable = hydrawOEMServices.GetSearchDataBaseModelServicesOEM(OEMLibList.GetOEMDatabaseName(OEMManufacturerCombobox.SelectedIndex).ToString, HyDrawLicenceSerialNo, CompTypeIDs, Mfr, basemodel, SearchCriteria, searchby, OEMApplicationID, DrawingSettings.DrawingUnit, SearchOptions, totalSearchResults, IsUserOnlineData, CustomFPTunitCol)
                    If searchby.Trim.Contains("Base") Then
                        If modelListTable IsNot Nothing Then
                            Call IsMultipleModelFamily(modelListTable)
                            If modelListTable.Rows.Count = 1 Then
                                MakeFrsImp = False

                            Else
                                MakeFrsImp = True
                            End If
                        End If

                        If (modelListTable Is Nothing OrElse modelListTable?.Rows.Count = 0) Or MakeFrsImp = False Then
                            If modelListTable Is Nothing Then
                                modelListTable = hydrawOEMServices.GetSearchDataBaseModelServicesOEM(OEMLibList.GetOEMDatabaseName(OEMManufacturerCombobox.SelectedIndex), HyDrawLicenceSerialNo, CompTypeIDs, Mfr, basemodel, SearchCriteria, "Model Code", OEMApplicationID, DrawingSettings.DrawingUnit, SearchOptions, totalSearchResults, IsUserOnlineData, CustomFPTunitCol)
                            ElseIf MakeFrsImp = False Then
                                basemodel = modelListTable.Rows(0)("BaseModel")
                                modelListTable = hydrawOEMServices.GetModelsLinkedByModelFamilyServicesOEM(OEMLibList.GetOEMDatabaseName(OEMManufacturerCombobox.SelectedIndex), HyDrawLicenceSerialNo, CompTypeIDs, Mfr, basemodel, SearchCriteria, OEMApplicationID, DrawingSettings.DrawingUnit, SearchOptions, totalSearchResults, IsUserOnlineData, DiskID)
                            End If
                            searchby = "Model Code"
                            LblHelp.Text = SearchMSG
                        End If
                    End If
                Else

                    modelListTable = hydrawOEMServices.GetModelsLinkedByModelFamilyServicesOEM(OEMLibList.GetOEMDatabaseName(OEMManufacturerCombobox.SelectedIndex), HyDrawLicenceSerialNo, CompTypeIDs, Mfr, basemodel, SearchCriteria, OEMApplicationID, DrawingSettings.DrawingUnit, SearchOptions, totalSearchResults, IsUserOnlineData, DiskID)
                End If
                LblHelp.Text = SearchMSG
                modelListTable = FComponentSelect.CheckAndConvertNumericColumns(modelListTable, New String() {"ModelCodeID"})
                Cursor.Current = Cursors.Default
                If modelListTable IsNot Nothing Then
                    ' Passing the OEM map makes the conversion read the source units from it
                    ' instead of the default catalogue map.
                    ChangeTableValuesToCurrentUnit(dataComponent, modelListTable, DrawingSettings.DrawingUnit, CustomFPTunitCol)

                End If

            End If
        End If
        ' The cursor is reset here as well, because the local branch never sets or resets it.
        Cursor.Current = Cursors.Default
        ' Only the online and OEM calls report totalSearchResults, so a local search leaves it at
        ' 0. For example, a total of 250 shows the message with 250 in it, while only the returned
        ' rows are listed.
        If totalSearchResults > 200 Then

            Dim hydrawex As New HyDrawException()
            hydrawex.ShowHyDrawMessage(resManager.GetString("ThereAre") & CStr(totalSearchResults) & " " & resManager.GetString("ItemsMatchingToSearchCriteriaFirst200ItemsAreDisplayed"))
            hydrawex = Nothing
        End If

        ' A null table and an empty table get the same treatment: the message box, the result
        ' label docked to fill the panel, and the search panel expanded again.
        If modelListTable Is Nothing Then
            MsgBox(resManager.GetString("SearchIsCompleteNoResultToDisplay"), MsgBoxStyle.ApplicationModal, MsgCaption)
            ShowHidePanel()
            LblSearchModel.ImageIndex = 3
            ExpandedModelCodeSearch()
        Else
            If modelListTable.Rows.Count = 0 Then
                MsgBox(resManager.GetString("SearchIsCompleteNoResultToDisplay"), MsgBoxStyle.ApplicationModal, MsgCaption)
                ShowHidePanel()
                LblSearchModel.ImageIndex = 3
                ExpandedModelCodeSearch()
            Else
                ' DataTable.Copy duplicates both structure and rows, so the stored table stays
                ' valid after the working reference is cleared two lines below.
                BaseSearchDataTable = modelListTable.Copy()
                LblHelp.Text = InsertSelectedStatusMsg

                Call PopulateListWithBaseSearchResults(searchby, modelcode, dataComponent, ShowModelFamilyCol)
                modelListTable = Nothing
                SplitContainerMain.Panel1Collapsed = True
                ' The splitter position is scaled for the screen DPI rather than set in raw
                ' pixels.
                SplitContainerInsertComponent.SplitterDistance = CUtility.ChangeDimValueAccordingToDPI(106, Me)
                SplitContainerSearch.Visible = True
                SplitContainerInsertComponent.Panel1Collapsed = True
                SplitContainerInsertComponent.Panel2Collapsed = False
                SplitContainerSearch.Panel1Collapsed = False
                SplitContainerSearch.Panel2Collapsed = False
                LblAvlSymbolColapse.ImageIndex = 0
                LblSearchModel.ImageIndex = 4
                ExpandedModelCodeSearch()
            End If
        End If
    End Sub


    ''' <summary>
    ''' Removes rows in place so that each combination of BaseModel, Manufacturer and
    ''' ComponentTypeId appears once. The scan runs backward, so removing a row never shifts rows
    ''' still to be visited, and the row kept for each key is the one with the highest index. For
    ''' example, keys A,B,A at rows 0,1,2 leave rows 1 and 2.
    ''' </summary>
    Private Sub IsMultipleModelFamily(ByRef otable As DataTable)
        Dim TempBaseModelId As New List(Of String)
        Dim bmodel As String = String.Empty
        Dim Mfr As String = String.Empty
        Dim compTypeId As String = String.Empty

        For i = otable.Rows.Count - 1 To 0 Step -1
            bmodel = otable.Rows(i)("BaseModel")
            Mfr = otable.Rows(i)("Manufacturer")
            compTypeId = otable.Rows(i)("ComponentTypeId")

            ' The three values are joined with "|" into one string key, so two rows match only
            ' when all three values match.
            If TempBaseModelId.Contains($"{bmodel}|{Mfr}|{compTypeId}") Then
                otable.Rows.Remove(otable.Rows(i))
            Else
                TempBaseModelId.Add($"{bmodel}|{Mfr}|{compTypeId}")
            End If
        Next
    End Sub

    ''' <summary>
    ''' Reads column 0 as the base model and removes a row whenever more than one row still carries
    ''' that BaseModel value. Because the count is recomputed after each removal, the lowest-index
    ''' row of each group survives. For example, rows 0, 1 and 2 all "A": i=2 finds 3 rows and
    ''' removes, i=1 finds 2 and removes, and i=0 finds 1 and keeps.
    ''' </summary>
    Private Sub FilterResult(ByRef oTable As DataTable)
        Dim bModelID As String

        For i = oTable.Rows.Count - 1 To 0 Step -1
            bModelID = oTable.Rows(i)(0)

            ' Single quotes are doubled because the value sits inside a quoted DataTable.Select
            ' filter literal, where a lone quote would end the string.
            Dim filter As String = $"BaseModel= '{bModelID.Replace("'", "''")}'"
            Dim resultRows() As DataRow = oTable.Select(filter)
            If resultRows.Length > 1 Then
                oTable.Rows.RemoveAt(i)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Makes the search-result label visible and fills its container with it; both no-result cases
    ''' call this before expanding the search panel.
    ''' </summary>
    Private Sub ShowHidePanel()
        SerchresultMsg.Visible = True
        SerchresultMsg.Dock = DockStyle.Fill
    End Sub

#Region "Unit Conversion"

    ''' <summary>
    ''' Rewrites the criteria bounds in place, from the drawing's primary unit for each property's
    ''' category to the unit the data source stores. For offline data the target unit is the
    ''' property's own unit for the current data unit type; for online data it comes from
    ''' oFPTUnitCol. DataObject is typed Object, so its members are resolved at run time.
    ''' </summary>
    Private Sub GetConvertedValue(ByVal DataObject As Object, ByRef SearchCritera() As String, isOnline As Boolean)
        Dim oHyDrawGenData As New HyDrawGenData
        Dim UnitObj As New HyDrawCAD2024_Utility.HyDrawUnits(oActiveDocument, False)
        Dim CurrentType As HyDrawSystem.Utilities.EnumUnitType

        ' Fills oFPTUnitCol if it is empty, because the online branch below reads it by key.
        GetFPTUnitCollection(oFPTUnitCol)

        CurrentType = oHyDrawGenData.GetCurrentDataUnitType()
        If SearchCritera IsNot Nothing Then

            For lLoop As Integer = 0 To SearchCritera.Length - 1 Step 3

                Dim PropName As String = SearchCritera(lLoop)
                ' The localized "Any" text becomes an empty bound, which is then left out of the
                ' conversion.
                If SearchCritera(lLoop + 1) = resManager.GetString("Any") Then
                    SearchCritera(lLoop + 1) = ""
                End If
                If SearchCritera(lLoop + 2) = resManager.GetString("Any") Then
                    SearchCritera(lLoop + 2) = ""
                End If
                Dim OValue1 As String = SearchCritera(lLoop + 1)
                Dim OValue2 As String = SearchCritera(lLoop + 2)

                If PropName IsNot Nothing Then
                    ' An empty lower bound skips the whole property, its upper bound included. For
                    ' example, {"Flow","","50"} leaves 50 as typed.
                    If OValue1 <> "" And PropName.Trim <> "" Then


                        Dim oPrimaryUnitName As String = String.Empty
                        Dim PropCurrEnumUnit As Integer = DataObject.GetPropertyUnitCategoryID(PropName)
                        Dim TPopUnitId As Integer = 0
                        ' Properties without a unit category (ID 0 or less) keep the values as
                        ' typed.
                        If PropCurrEnumUnit > 0 Then
                            If DrawingSettings.DrawingUnit = Settings.EnumUnitType.Imperial Then
                                oPrimaryUnitName = UnitObj.Categories.UnitCategory(PropCurrEnumUnit).PrimaryUnitImperial
                            Else
                                oPrimaryUnitName = UnitObj.Categories.UnitCategory(PropCurrEnumUnit).PrimaryUnitMetric
                            End If
                            TPopUnitId = oHyDrawGenData.GetUnitIDByInternalName(oPrimaryUnitName)

                            Dim PropCurrUnitId As Integer
                            If isOnline Then
                                Dim InternalName As String = UnitObj.Categories.UnitCategory(PropCurrEnumUnit).InternalName
                                ' Dictionary.Item throws KeyNotFoundException when the category's
                                ' internal name is not in the map. The three-value converter below
                                ' catches that case instead.
                                PropCurrUnitId = oHyDrawGenData.GetUnitIDByInternalName(oFPTUnitCol.Item(InternalName).ToString)
                            Else
                                Dim PropCurrUnitName As String = DataObject.GetPropertyUnits(PropName, CurrentType)
                                PropCurrUnitId = oHyDrawGenData.GetUnitID(PropCurrUnitName)
                            End If

                            Dim OutValue1 As String = oHyDrawGenData.GetConvertedValue(OValue1, TPopUnitId, PropCurrUnitId)
                            SearchCritera(lLoop + 1) = OutValue1

                            ' The upper bound uses the same source and target units as the lower
                            ' one and is converted only when it is non-blank.
                            If OValue2 IsNot Nothing Then

                                If OValue2.Trim <> "" Then
                                    Dim OutValue2 As String = oHyDrawGenData.GetConvertedValue(OValue2, TPopUnitId, PropCurrUnitId)
                                    SearchCritera(lLoop + 2) = OutValue2
                                End If
                            End If

                        End If

                    End If
                End If
            Next
        End If
        ' The gen-data object is disposed on every path, including when there are no criteria.
        oHyDrawGenData.Dispose()
        oHyDrawGenData = Nothing
        UnitObj = Nothing
    End Sub

    ''' <summary>
    ''' Converts up to three independent values, each with its own property name, from the drawing's
    ''' primary unit to the catalogue unit. It builds its own default map rather than using
    ''' oFPTUnitCol, so an OEM map on the field never affects it. Empty values, properties without a
    ''' category, and categories whose lookup fails are left unchanged.
    ''' </summary>
    Private Sub GetConvertedValueFromCurrentUnitToFPTUnit(ByVal DataObject As Object, ByRef Ovalue1 As String, ByRef Ovalue2 As String, ByRef Ovalue3 As String, ByVal Prop1 As String, ByVal Prop2 As String, ByVal Prop3 As String)

        Dim oHyDrawGenData As New HyDrawGenData
        Dim UnitObj As New HyDrawCAD2024_Utility.HyDrawUnits(oActiveDocument, False)
        Dim FPTUnitCol As New Dictionary(Of String, String)
        GetFPTUnitCollection(FPTUnitCol)

        If Ovalue1 <> "" Then


            Dim oPrimaryUnitName As String = String.Empty
            Dim InernalName As String = String.Empty
            Dim PropCurrEnumUnit As Integer = DataObject.GetPropertyUnitCategoryID(Prop1)
            Dim TPopUnitId As Integer = 0
            If PropCurrEnumUnit > 0 Then
                If DrawingSettings.DrawingUnit = Settings.EnumUnitType.Imperial Then
                    oPrimaryUnitName = UnitObj.Categories.UnitCategory(PropCurrEnumUnit).PrimaryUnitImperial
                Else
                    oPrimaryUnitName = UnitObj.Categories.UnitCategory(PropCurrEnumUnit).PrimaryUnitMetric
                End If
                TPopUnitId = oHyDrawGenData.GetUnitIDByInternalName(oPrimaryUnitName)
                InernalName = UnitObj.Categories.UnitCategory(PropCurrEnumUnit).InternalName

                Dim PropCurrUnitId As Integer
                Try
                    PropCurrUnitId = oHyDrawGenData.GetUnitIDByInternalName(FPTUnitCol(InernalName))
                Catch
                    PropCurrUnitId = 0
                End Try

                If PropCurrUnitId > 0 Then
                    Dim OutValue1 As String = oHyDrawGenData.GetConvertedValue(Ovalue1, TPopUnitId, PropCurrUnitId)
                    Ovalue1 = OutValue1
                End If

            End If
        End If
        If Ovalue2 <> "" Then


            Dim oPrimaryUnitName As String = String.Empty
            Dim InternalName As String = String.Empty
            Dim PropCurrEnumUnit As Integer = DataObject.GetPropertyUnitCategoryID(Prop2)
            Dim TPopUnitId As Integer = 0
            If PropCurrEnumUnit > 0 Then
                If DrawingSettings.DrawingUnit = Settings.EnumUnitType.Imperial Then
                    oPrimaryUnitName = UnitObj.Categories.UnitCategory(PropCurrEnumUnit).PrimaryUnitImperial
                Else
                    oPrimaryUnitName = UnitObj.Categories.UnitCategory(PropCurrEnumUnit).PrimaryUnitMetric
                End If
                TPopUnitId = oHyDrawGenData.GetUnitIDByInternalName(oPrimaryUnitName)
                InternalName = UnitObj.Categories.UnitCategory(PropCurrEnumUnit).InternalName


                Dim PropCurrUnitId As Integer
                Try
                    PropCurrUnitId = oHyDrawGenData.GetUnitIDByInternalName(FPTUnitCol(InternalName))
                Catch
                    PropCurrUnitId = 0
                End Try
                If PropCurrUnitId > 0 Then
                    Dim OutValue1 As String = oHyDrawGenData.GetConvertedValue(Ovalue2, TPopUnitId, PropCurrUnitId)
                    Ovalue2 = OutValue1
                End If

            End If
        End If
        If Ovalue3 <> "" Then


            Dim oPrimaryUnitName As String = String.Empty
            Dim InternalName As String = String.Empty
            Dim PropCurrEnumUnit As Integer = DataObject.GetPropertyUnitCategoryID(Prop3)
            Dim TPopUnitId As Integer = 0
            If PropCurrEnumUnit > 0 Then
                If DrawingSettings.DrawingUnit = Settings.EnumUnitType.Imperial Then
                    oPrimaryUnitName = UnitObj.Categories.UnitCategory(PropCurrEnumUnit).PrimaryUnitImperial
                Else
                    oPrimaryUnitName = UnitObj.Categories.UnitCategory(PropCurrEnumUnit).PrimaryUnitMetric
                End If
                TPopUnitId = oHyDrawGenData.GetUnitIDByInternalName(oPrimaryUnitName)
                InternalName = UnitObj.Categories.UnitCategory(PropCurrEnumUnit).InternalName


                Dim PropCurrUnitId As Integer
                Try
                    PropCurrUnitId = oHyDrawGenData.GetUnitIDByInternalName(FPTUnitCol(InternalName))
                Catch
                    PropCurrUnitId = 0
                End Try
                If PropCurrUnitId > 0 Then
                    Dim OutValue1 As String = oHyDrawGenData.GetConvertedValue(Ovalue3, TPopUnitId, PropCurrUnitId)
                    Ovalue3 = OutValue1
                End If

            End If
        End If
        FPTUnitCol = Nothing
        oHyDrawGenData.Dispose()
        oHyDrawGenData = Nothing
        UnitObj = Nothing

    End Sub

#Region "Changing tablevalues to current unit"
    ''' <summary>
    ''' Because the parameter is ByRef, a null reference is replaced and the caller sees the new
    ''' dictionary. Defaults are added only to an empty map, so repeated calls never hit a
    ''' duplicate-key exception from Add, and a map that already has entries, such as an OEM one, is
    ''' left untouched.
    ''' </summary>
    Private Sub GetFPTUnitCollection(ByRef oFPTUnit As Dictionary(Of String, String))

        'Collects different units listed in FPT
        If oFPTUnit Is Nothing Then
            oFPTUnit = New Dictionary(Of String, String)
        End If
        If oFPTUnit.Count = 0 Then

            '**********************************************
            ''IMPORTANT :::: FPT units have changed for the category as follows
            oFPTUnit.Add("Pressure", "poundspersquareinch")
            oFPTUnit.Add("Flow", "gallonsperminute")
            oFPTUnit.Add("Torque", "poundfeet")
            oFPTUnit.Add("Length", "inches")
            oFPTUnit.Add("Power", "horsepowerelectric")
            oFPTUnit.Add("Current", "ampere")
            oFPTUnit.Add("Displacement", "cubicinchrevolution")
            oFPTUnit.Add("Time", "second")
            oFPTUnit.Add("Volume", "gallonsImp")
            oFPTUnit.Add("Frequency", "hertz")
            oFPTUnit.Add("Angle", "degrees")
            oFPTUnit.Add("Area", "squareinch")
            '**********************************************
        End If


    End Sub

    ''' <summary>
    ''' Converts values in datatable to into current unit selected in user setting
    ''' </summary>
    ''' <param name="DataObject">Component object</param>
    ''' <param name="oTempTable">Table to be modified</param>
    ''' <remarks>this function is applicable only when online data.</remarks>
    Private Sub ChangeTableValuesToCurrentUnit(ByVal DataObject As Object, ByRef oTempTable As DataTable, UnitType As HyDrawSystem.Utilities.EnumUnitType,
                                               Optional ByRef CustomCollectionForOEM As Dictionary(Of String, String) = Nothing)
        ' For each column that DataObject reports as a numeric property with a known unit
        ' category, every parsable cell is converted from the catalogue unit given by the map to
        ' the primary unit of the requested system. UnitType English selects the imperial primary
        ' unit and any other value selects the metric one.
        Dim itm As Integer
        Dim Row As Integer
        Dim UnitObj As New HyDrawCAD2024_Utility.HyDrawUnits(oActiveDocument, False)
        Dim CurrentUnit As HyDrawCAD2024_Utility.HyDrawUnits.Units = UnitObj.Categories
        Dim oGenData As New HyDrawGenData
        Dim UnitName As String = String.Empty
        ' For this call an OEM map replaces the field's reference, and the same object is emptied
        ' at the end.
        If CustomCollectionForOEM IsNot Nothing Then
            oFPTUnitCol = CustomCollectionForOEM
        Else
            GetFPTUnitCollection(oFPTUnitCol)
        End If
        Dim PropValue As Double
        For itm = 0 To oTempTable.Columns.Count - 1
            Dim PropName As String = oTempTable.Columns.Item(itm).ColumnName
            ' Columns that are not numeric properties, such as identifiers and names, pass through
            ' unchanged.
            If DataObject.IsNumericProperty(PropName) = True Then
                Dim PropCurrEnumUnit As Integer = DataObject.GetPropertyUnitCategoryID(PropName)
                If PropCurrEnumUnit > 0 Then
                    If oGenData.IsUnitCategoryExist(PropCurrEnumUnit) = True Then   'unit category exists

                        If UnitType = HyDrawSystem.Utilities.EnumUnitType.English Then
                            UnitName = CurrentUnit.UnitCategory(PropCurrEnumUnit).PrimaryUnitImperial
                        Else
                            UnitName = CurrentUnit.UnitCategory(PropCurrEnumUnit).PrimaryUnitMetric
                        End If
                        Dim PropInternalname = UnitObj.Categories.UnitCategory(PropCurrEnumUnit).InternalName
                        ' The source unit comes from the active map, and a category missing from
                        ' the map throws KeyNotFoundException here.
                        Dim PropCurrUnitId As Integer = oGenData.GetUnitIDByInternalName(oFPTUnitCol.Item(PropInternalname).ToString)
                        Dim PropPopUnitId As Integer = oGenData.GetUnitIDByInternalName(UnitName)


                        For Row = 0 To oTempTable.Rows.Count - 1  'for each row in the table specific column - itm
                            ' Empty cells and text that Double.TryParse rejects keep their
                            ' original content, and only parsed numbers are converted and written
                            ' back.
                            If oTempTable.Rows(Row).Item(itm).ToString <> String.Empty Then
                                If Double.TryParse(oTempTable.Rows(Row).Item(itm).ToString, PropValue) Then
                                    oTempTable.Rows(Row).Item(itm) = oGenData.GetConvertedValue(PropValue.ToString, PropCurrUnitId, PropPopUnitId)

                                End If
                            End If

                        Next
                    End If
                End If
            End If
        Next
        ' oFPTUnitCol and the ByRef argument refer to the same object at this point, so both are
        ' emptied. The next GetFPTUnitCollection call then refills the default entries into that
        ' same dictionary.
        If CustomCollectionForOEM IsNot Nothing AndAlso CustomCollectionForOEM.Count > 0 Then
            oFPTUnitCol.Clear()
        End If
        ' Disposed after the column loop, so one gen-data object serves every lookup and
        ' conversion in the table.
        oGenData.Dispose()
        oGenData = Nothing
    End Sub

#End Region


#End Region


End Class

Imports HyDrawSystem
Imports System.ComponentModel
Imports SearchAndNavigator
Imports System.Runtime.Caching
Imports System.Xml
Imports System.Xml.Serialization
Imports TalvaBex.HyDrawDataService
Imports HyDrawControls.VESTImageList
Imports HyDrawControls
Imports System.Text


Partial Public Class LibraryExplorer
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Fills a search combo box for one property and always returns True. A property of data type 4
    ''' gets the entries Any, Yes and No. A property flagged UseMaster gets Any followed by the
    ''' first column of every row in its master table. Any other property leaves the combo
    ''' untouched. For example, a master table with the rows "Steel" and "Brass" gives the items
    ''' Any, Steel, Brass and shows Any.
    ''' </summary>
    Private Function ComboControls(ByVal index As Integer, ByRef ComboControl As System.Windows.Forms.ComboBox, ByVal oPropDataType As Integer, ByVal propobj As CalvaTec.oPropertyy, _
                                   ByVal PropSpec As PropertySpec, ByVal dataComponent As TalvaBex.ComponentData, ByVal ComponentType As String, ByVal IsSubSys As Boolean) As Boolean
        Dim toCreateComboControl As Boolean = False
        ' Data type 4 is tested first, so a boolean property never queries a master table, even if
        ' UseMaster is set.
        If oPropDataType = 4 Then
            toCreateComboControl = True
        ElseIf propobj.UseMaster = True Then
            toCreateComboControl = True
        End If

        If toCreateComboControl = True Then
            ComboControl.Items.Add(resManager.GetString("Any"))

            If oPropDataType = 4 Then
                ComboControl.Items.Add(resManager.GetString("Yes"))
                ComboControl.Items.Add(resManager.GetString("No"))
            Else
                Dim oMasterTable As DataTable

                ' The online and OEM services are used only for non-subsystem properties.
                ' Subsystem properties, and everything under the local source, read the master
                ' table from the ComponentData passed in.
                If rbVESTOnlineData.Checked = True And IsSubSys = False Then
                    Dim HydrawCompDataServices As New TalvaBex.HyDrawComponentDataService
                    oMasterTable = HydrawCompDataServices.GetMasterTableByComponentType(ComponentType, propobj.TableName)
                    HydrawCompDataServices = Nothing

                ElseIf RbtOEM.Checked = True And IsSubSys = False Then
                    oMasterTable = hydrawOEMServices.GetMasterTableByComponentType(OEMLibList.GetOEMDatabaseName(OEMManufacturerCombobox.SelectedIndex), ComponentType, propobj.TableName)

                Else
                    oMasterTable = dataComponent.GetMasterTableByComponentType(ComponentType, propobj.TableName)
                End If

                If Not oMasterTable Is Nothing Then
                    If oMasterTable.Rows.Count > 0 Then
                        Dim i As Integer

                        For i = 0 To oMasterTable.Rows.Count - 1 Step 1
                            Dim DescptnStr As String = oMasterTable.Rows(i).Item(0).ToString
                            ComboControl.Items.Add(DescptnStr)
                        Next
                        ' The master table name is stored in Tag only when rows were loaded. A
                        ' disabled combo keeps its previous Tag.
                        ComboControl.Tag = propobj.TableName
                    Else
                        ComboControl.Enabled = False
                    End If
                Else
                    ComboControl.Enabled = False
                End If

            End If
            ' Items(0) is always the localized "Any" entry added above, so even a disabled combo
            ' starts out showing Any.
            ComboControl.Text = ComboControl.Items(0)
        End If
        Return True

    End Function

#Region "Search Criteria"


    ''' <summary>
    ''' To read the Search Criteria XML
    ''' </summary>
    ''' <param name="SearchCriteriaSettings"></param>
    ''' <remarks></remarks>
    Private Sub ReadSearchCriteriaXmlFile(ByRef SearchCriteriaSettings As CalvaTec.SearchCriteria)
        ' This local CUtility hides the oUtility field and is used only to get the settings file
        ' path.
        Dim oUtility As New HyDrawCAD2024_Utility.CUtility
        Try
            Dim serializer As New XmlSerializer(GetType(CalvaTec.SearchCriteria))
            Dim grpSettingsFile As String = oUtility.SearchCriteriaSettingsFile

            'READ FROM EXISTING FILE PATH.
            If (System.IO.File.Exists(grpSettingsFile)) Then
                Dim streamReader As System.IO.StreamReader = Nothing
                streamReader = New System.IO.StreamReader(grpSettingsFile)
                Try
                    ' Deserializes the whole file into the ByRef argument, which also hides the field
                    ' of the same name. A missing file yields Nothing, so callers must check for
                    ' Nothing. Any exception is caught silently, which leaves the argument as it was.
                    SearchCriteriaSettings = CType(serializer.Deserialize(streamReader), CalvaTec.SearchCriteria)
                Finally
                    streamReader.Close()
                End Try
            Else
                SearchCriteriaSettings = Nothing
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Like the other GotFocus handlers, this one only changes the hint shown in LblHelp.
    ''' </summary>
    Private Sub CombStackCategory_GotFocus(sender As Object, e As EventArgs) Handles CombStackCategory.GotFocus
        LblHelp.Text = resManager.GetString("SelectCategory")
    End Sub

#End Region

#Region "View and Edit"

    Private Sub TxtSubSystemModelCode_GotFocus(sender As Object, e As EventArgs) Handles TxtSubSystemModelCode.GotFocus
        LblHelp.Text = resManager.GetString("EnterModelCode")

    End Sub


    ''' <summary>
    ''' Handles both the toolbar button and the menu item, and needs a selected row. In a
    ''' code-search grid it shows the properties of the one selected model. Otherwise it loads every
    ''' model linked by model family to the selected row and shows only the properties whose values
    ''' match across all of them. Online values are fetched in Imperial units and converted to the
    ''' drawing unit before they are compared.
    ''' </summary>
    Private Sub ViewModelPropToolStripViewData_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnViewModelProp.Click, ViewModelPropToolStripViewData.Click
        If DGVBaseModels.SelectedRows.Count < 1 Then
            Exit Sub
        End If

        Dim IsSubSystem As Boolean = False
        LblHelp.Text = resManager.GetString("PopulatingModelProperties")
        ' Settings are read again from the active document, so the dialog and the unit conversions
        ' use the drawing's current unit.
        DrawingSettings = HyDrawCAD2024_Utility.CUtility.ReadData(oActiveDocument)

        If IsSubSystem Then

            Dim CompID As Integer = DGVBaseModels.SelectedRows(0).Cells("ModelCode").Value
            Dim oSelectedSubSysData As DataTable = Nothing
            Dim dsAllSubSys As New TalvaBex.Subsystems
            oSelectedSubSysData = dsAllSubSys.GetSubSystemPropertiesByID(CompID, DrawingSettings.DrawingUnit)
            dsAllSubSys.Dispose()
            dsAllSubSys = Nothing

            If Not oSelectedSubSysData Is Nothing Then
                DShowData.SetResourceManager(resManager)
                Dim StkShowData As New DShowData(DrawingSettings.DrawingUnit)
                StkShowData.PopulateData(oSelectedSubSysData)
                StkShowData.ShowDialog(Me)
            End If

        Else

            Dim dataComponent As New TalvaBex.ComponentData

            Dim dtblModelData As DataTable = Nothing
            Dim selRows As DataGridViewSelectedRowCollection = DGVBaseModels.SelectedRows
            ' The first cell of the selected row is passed to the linked-model queries as the
            ' manufacturer name.
            Dim ManufacturerName As String = DGVBaseModels.SelectedRows(0).Cells(0).Value
            Dim ComponentType As String = String.Empty
            Dim ComponentTypeID As Integer = 0

            Dim isCodeSearch As Boolean = False
            Dim CheckedMfg As String()
            Dim CheckedComp As String() = Nothing
            Dim CheckedAppIDs As String() = Nothing
            Dim IsOEMModelFamilySearch As Boolean = False

            If (selRows.Count > 0) Then
                ' Called with the filter arrays before the linked-model queries below pass them
                ' on.
                ValidateSearchParameters("", CheckedMfg, ComponentType, CheckedComp, CheckedAppIDs, dataComponent)

                ' The grid counts as a code-search grid when column 0's header matches the
                ' localized "ModelCode" or "PartNumber" text, or its name matches one of the
                ' listed forms with or without a space, ignoring case. For example, a column named
                ' "Part Number" becomes "PART NUMBER" and matches. Because VB's Or does not
                ' short-circuit, all the comparisons are evaluated.
                If (DGVBaseModels.Columns(0).HeaderText).ToUpper = resManager.GetString("ModelCode").ToUpper Or DGVBaseModels.Columns(0).Name.ToUpper = "MODELCODE" Or DGVBaseModels.Columns(0).Name.ToUpper = "MODEL CODE" Then
                    isCodeSearch = True
                ElseIf (DGVBaseModels.Columns(0).HeaderText).ToUpper = resManager.GetString("PartNumber").ToUpper Or DGVBaseModels.Columns(0).Name.ToUpper = "PARTNUMBER" Or DGVBaseModels.Columns(0).Name.ToUpper = "PART NUMBER" Then
                    isCodeSearch = True
                Else
                    isCodeSearch = False
                End If
            End If

            If isCodeSearch = False Then
                If rbLocalComponentData.Checked = True Then

                    dtblModelData = dataComponent.GetModelsLinkedByModelFamily(CompTypeIDList, CheckedMfg,
                                                                               ManufacturerName, CheckedComp, Applicationid, DrawingSettings.DrawingUnit, CheckedAppIDs)
                ElseIf RbtOEM.Checked = True Then

                    Dim ModelServerCounter As Integer
                    dtblModelData = hydrawOEMServices.GetModelsLinkedByModelFamilyServicesOEM(OEMLibList.GetOEMDatabaseName(OEMManufacturerCombobox.SelectedIndex), HyDrawLicenceSerialNo,
                                                                              CompTypeIDList, CheckedMfg, ManufacturerName, CheckedComp, Applicationid, DrawingSettings.DrawingUnit, CheckedAppIDs, ModelServerCounter, IsUserOnlineData, DiskID)


                Else
                    Dim HyDrawCompDataServices As New TalvaBex.HyDrawComponentDataService
                    ' The online branch takes its manufacturers from the XML list and passes 0,
                    ' not CheckedMfg or CompTypeIDList.
                    Dim arrMfg As String() = HyDrawCompDataServices.FetchManufacturersFromXml()
                    Dim ModelServerCounter As Integer

                    dtblModelData = HyDrawCompDataServices.GetModelsLinkedByModelFamilyServices(HyDrawLicenceSerialNo, 0, arrMfg, ManufacturerName, CheckedComp, Applicationid, HyDrawSystem.Utilities.EnumUnitType.Imperial, CheckedAppIDs, ModelServerCounter, IsUserOnlineData, DiskID)

                End If

                Dim CommonProp As HyDrawSystem.Properties = Nothing

                ' An empty result leaves CommonProp as Nothing, so no dialog opens.
                If dtblModelData.Rows.Count > 0 Then
                    For i = 0 To dtblModelData.Rows.Count - 1
                        Dim drFound As DataRow = dtblModelData.Rows(i)
                        Dim oModelCode As String = drFound.Item("ModelCode")
                        Dim oProps As HyDrawSystem.Properties = Nothing
                        Dim oPropDictionary As Dictionary(Of String, String)
                        If rbLocalComponentData.Checked = True Then

                            oProps = dataComponent.GetModelProperties(oModelCode, DrawingSettings.DrawingUnit)

                        ElseIf RbtOEM.Checked = True Then
                            oProps = hydrawOEMServices.GetModelPropertiesOEM(OEMLibList.GetOEMDatabaseName(OEMManufacturerCombobox.SelectedIndex), oModelCode, DrawingSettings.DrawingUnit, oPropDictionary)
                            ' OEM values are converted using the dictionary returned by the OEM
                            ' call. Online values are converted from Imperial without one.
                            oProps = ChangePropValueToCurrentUnit(oProps, DrawingSettings.DrawingUnit, oPropDictionary)
                        Else
                            Dim oHyDrawObjectsDataService As New TalvaBex.HyDrawComponentDataService
                            oProps = oHyDrawObjectsDataService.GetModelProperties(HyDrawLicenceSerialNo, oModelCode, HyDrawSystem.Utilities.EnumUnitType.Imperial, IsUserOnlineData)
                            oProps = ChangePropValueToCurrentUnit(oProps, DrawingSettings.DrawingUnit, Nothing)
                            oHyDrawObjectsDataService = Nothing
                        End If

                        ' The first model's properties seed the common set, and each later model
                        ' narrows it through FindCommonProp. For example, if A has Pressure=3000
                        ' and Flow=10 and B has Pressure=3000 and Flow=12, only Pressure=3000
                        ' remains.
                        If CommonProp Is Nothing Then
                            CommonProp = oProps
                        Else
                            FindCommonProp(CommonProp, oProps)
                        End If
                    Next
                End If

                If Not CommonProp Is Nothing Then
                    DShowData.SetResourceManager(resManager)
                    Dim StkShowData As New DShowData(DrawingSettings.DrawingUnit)
                    StkShowData.PopulateData(CommonProp)
                    StkShowData.ShowDialog(Me)
                End If

            Else
                ' The model code is always read from the "ModelCode" cell, even when column 0 is
                ' labelled Part Number.
                Dim ModelCode As String = DGVBaseModels.SelectedRows(0).Cells("ModelCode").Value
                Dim oProps As HyDrawSystem.Properties = Nothing
                Dim oPropDictionary As Dictionary(Of String, String)
                'THIS PART IS FOR MODELCODE SEARCH.
                If rbLocalComponentData.Checked = True Then
                    oProps = dataComponent.GetModelProperties(ModelCode, DrawingSettings.DrawingUnit)
                    ' Only the local branch disposes the ComponentData here.
                    If Not dataComponent Is Nothing Then
                        dataComponent.Dispose()
                        dataComponent = Nothing
                    End If
                ElseIf RbtOEM.Checked = True Then
                    oProps = hydrawOEMServices.GetModelPropertiesOEM(OEMLibList.GetOEMDatabaseName(OEMManufacturerCombobox.SelectedIndex), ModelCode, DrawingSettings.DrawingUnit, oPropDictionary)
                    oProps = ChangePropValueToCurrentUnit(oProps, DrawingSettings.DrawingUnit, oPropDictionary)
                Else
                    Dim oHyDrawObjectsDataService As New TalvaBex.HyDrawComponentDataService
                    oProps = oHyDrawObjectsDataService.GetModelProperties(HyDrawLicenceSerialNo, ModelCode, HyDrawSystem.Utilities.EnumUnitType.Imperial, IsUserOnlineData)
                    oProps = ChangePropValueToCurrentUnit(oProps, DrawingSettings.DrawingUnit, Nothing)
                    oHyDrawObjectsDataService = Nothing
                End If

                If Not oProps Is Nothing Then
                    DShowData.SetResourceManager(resManager)
                    Dim FPDataShow As New DShowData(DrawingSettings.DrawingUnit)
                    FPDataShow.PopulateData(oProps)
                    FPDataShow.ShowDialog(Me)
                End If
            End If

            If Not dataComponent Is Nothing Then
                dataComponent.Dispose()
                dataComponent = Nothing
            End If

        End If
        ' Puts the status message back in place of the "populating" hint.
        LblHelp.Text = InsertStatusMsg
    End Sub
    ''' <summary>
    ''' Builds a new Properties holding each entry of commonProp that has an entry in oProps with
    ''' the same InternalName and an equal Value. It adds the spec from oProps, then replaces the
    ''' caller's reference. An empty commonProp always yields an empty set, and a matching name with
    ''' a different value drops the property. This compares every pair, so the cost grows with the
    ''' product of the two counts.
    ''' </summary>
    Private Sub FindCommonProp(ByRef commonProp As HyDrawSystem.Properties, ByVal oProps As HyDrawSystem.Properties)
        Dim NewCommonProp As HyDrawSystem.Properties = New HyDrawSystem.Properties
        If commonProp.Count > 0 Then
            For j = 0 To commonProp.Count - 1 Step 1
                Dim oProp As HyDrawSystem.PropertySpec = commonProp.Item(j)
                For k = 0 To oProps.Count - 1 Step 1
                    Dim scProp As HyDrawSystem.PropertySpec = oProps.Item(k)
                    If scProp.InternalName.Equals(oProp.InternalName) Then
                        If scProp.Value = oProp.Value Then
                            NewCommonProp.AddProperty(scProp)
                        End If
                    End If
                Next

            Next
        End If
        commonProp = NewCommonProp
    End Sub


    ''' <summary>
    ''' Clears any earlier replacement info first. For HyDraw ports it disables the edit and delete
    ''' buttons. It computes replacement info only when ChkReplacePort is checked, so a plain drag
    ''' inserts and does not replace.
    ''' </summary>
    Private Sub ListViewPort_StartDrag() Handles ListViewPort.StartDrag
        TextSymbolReplace = String.Empty
        If IsHyDrawPort() = True Then
            Btn_EditPort.Enabled = False
            Btn_DeletePort.Enabled = False
        End If
        If ChkReplacePort.Checked = False Then
            TextSymbolReplace = String.Empty
        Else
            TextSymbolReplace = GetReplaceSymbolInfo()
        End If
    End Sub

    ''' <summary>
    ''' Toggles collapse or expand depending on which picture box is visible now. It passes e as the
    ''' sender and Nothing as the event arguments.
    ''' </summary>
    Private Sub Panel3_DoubleClick(sender As Object, e As EventArgs) Handles PanelConfigPort.DoubleClick
        If PictureBoxCollapse.Visible = True Then
            PictureBoxCollapse_Click(e, Nothing)
        Else
            PictureBoxExpand_Click(e, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Acts only when this button becomes checked. The matching event on the button being unchecked
    ''' does nothing, so each switch refreshes port data once.
    ''' </summary>
    Private Sub RadPressureLine_CheckedChanged(sender As Object, e As EventArgs) Handles RadPressureLine.CheckedChanged
        If isInitialize = False Then
            Exit Sub
        End If
        If RadPressureLine.Checked = True Then

            ComboPortSize.Visible = False
            ComboPortType.Visible = False
            PortDataRefresh()
        End If
    End Sub

    Private Sub RadReturnLine_CheckedChanged(sender As Object, e As EventArgs) Handles RadReturnLine.CheckedChanged
        If isInitialize = False Then
            Exit Sub
        End If
        If RadReturnLine.Checked = True Then
            ComboPortSize.Visible = False
            ComboPortType.Visible = False
            PortDataRefresh()

        End If
    End Sub

    ''' <summary>
    ''' A drag from the searched-symbol list always computes replacement info. There is no
    ''' ChkReplacePort check here.
    ''' </summary>
    Private Sub LsSearchedSymbol_StartDrag() Handles LsSearchedSymbol.StartDrag
        TextSymbolReplace = GetReplaceSymbolInfo()
    End Sub

    ''' <summary>
    ''' Checked only while no port type is chosen. Row 0 (pressure) and row 1 (flow) must be numeric
    ''' or empty. For example, "3000" and "" are kept, while "3k" shows a message and the cell is
    ''' cleared.
    ''' </summary>
    Private Sub DataGridPort_CellValidated(sender As Object, e As DataGridViewCellEventArgs) Handles DataGridPort.CellValidated
        If ComboPortType.Text <> String.Empty Then
            Exit Sub
        Else
            If DataGridPort.CurrentRow.Index = 0 Then
                If Not IsNumeric(DataGridPort.Rows(0).Cells(1).Value) And DataGridPort.Rows(0).Cells(1).Value <> String.Empty Then
                    MsgBox(resManager.GetString("PressureShouldBeNumeric"), 0, MsgCaption)
                    DataGridPort.Rows(0).Cells(1).Value = String.Empty
                    Exit Sub
                Else

                End If

            ElseIf DataGridPort.CurrentRow.Index = 1 Then
                If Not IsNumeric(DataGridPort.Rows(1).Cells(1).Value) And DataGridPort.Rows(1).Cells(1).Value <> String.Empty Then
                    MsgBox(resManager.GetString("FlowShouldBeNumeric"), 0, MsgCaption)
                    DataGridPort.Rows(1).Cells(1).Value = String.Empty
                    Exit Sub
                Else
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Any edit hides the size and type combos, but only rows 0 and 1 (pressure and flow) trigger a
    ''' refresh.
    ''' </summary>
    Private Sub DataGridPort_CellValueChanged(sender As Object, e As DataGridViewCellEventArgs) Handles DataGridPort.CellValueChanged
        ComboPortSize.Visible = False
        ComboPortType.Visible = False
        If e.RowIndex = 0 Then
            PortDataRefresh()
        ElseIf e.RowIndex = 1 Then
            PortDataRefresh()
        End If

    End Sub
    Private Sub butPortDataclear_Click(sender As Object, e As EventArgs) Handles butPortDataclear.Click
        ClearPortSelection()
        oPortSizeList = Nothing
    End Sub
    ''' <summary>
    ''' Expects the port grid to have at least five rows. Only the value column (index 1) is
    ''' cleared.
    ''' </summary>
    Private Sub ClearPortSelection()
        DataGridPort.Rows(0).Cells(1).Value = String.Empty
        DataGridPort.Rows(1).Cells(1).Value = String.Empty
        DataGridPort.Rows(2).Cells(1).Value = String.Empty
        DataGridPort.Rows(3).Cells(1).Value = String.Empty
        DataGridPort.Rows(4).Cells(1).Value = String.Empty

        'reset Size and Type
        ComboPortSize.Visible = False
        ComboPortSize.Items.Clear()
        ComboPortType.Visible = False
        ComboPortType.SelectedItem = Nothing

        ' Reset Port Data 
        DataGridPort.CurrentCell = Nothing
    End Sub

    ''' <summary>
    ''' Builds a LinkedDocument from the listed columns. The folder path is joined to the base path
    ''' with "\" for files or "/" for URLs, and the separator is added only when the folder part
    ''' does not already start with it. For example, base "C:\Docs" with folder "Pumps" gives
    ''' "C:\Docs\Pumps", while "/pumps" on a URL base is appended as it is.
    ''' </summary>
    Private Function PopulateLinkedDoc(ByVal LinkedDocDataRow As DataRow) As HyDrawSystem.LinkedDocument

        'READ LINKED DOCUMENTS
        ' 0-Reference ID, 1-File Name, 2-Description, 3-File Path, 4-Base doc path, 5-IsUrl
        Dim oLinkDoc As New HyDrawSystem.LinkedDocument
        oLinkDoc.FileName = LinkedDocDataRow.Item(1)
        oLinkDoc.Description = LinkedDocDataRow.Item(2)

        Dim FolderPathAH As String = LinkedDocDataRow.Item(3)
        Dim baseDocPathAH As String = LinkedDocDataRow.Item(4)
        Dim IsUrlAH As Boolean = LinkedDocDataRow.Item(5)

        If IsUrlAH = False Then
            If Not FolderPathAH.StartsWith("\") Then
                oLinkDoc.FolderPath = baseDocPathAH & "\" & FolderPathAH
            Else
                oLinkDoc.FolderPath = baseDocPathAH & FolderPathAH
            End If
        Else
            If Not FolderPathAH.StartsWith("/") Then
                oLinkDoc.FolderPath = baseDocPathAH & "/" & FolderPathAH
            Else
                oLinkDoc.FolderPath = baseDocPathAH & FolderPathAH
            End If
        End If
        Return oLinkDoc
    End Function

#End Region

#Region "Load Software"

    ''' <summary>
    ''' The licence check comes first. If it fails, the handler returns and the panel stays empty.
    ''' Serial and trial flags are read inside their own Try, so a failure there still lets the
    ''' explorer populate. Errors from population or scaling are caught silently.
    ''' </summary>
    Private Sub HyDrawPropManager_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            oUtility = New HyDrawCAD2024_Utility.CUtility
            Dim oLicenseCheck As New HyDrawCAD2024_LicenseCheck.CLicenseCheck
            Dim ErrMsg As String = String.Empty
            If Not oLicenseCheck.CheckLicenseOnCommandRun(ErrMsg) Then
                oLicenseCheck = Nothing
                Exit Sub
            End If

            Try
                HyDrawLicenceSerialNo = oLicenseCheck.LicenseSerialNumber.Trim
                If oLicenseCheck.IsTrialLicense = True Then
                    IsEvalVersion = True
                End If
            Catch
            End Try

            oLicenseCheck = Nothing

            PopulateLibraryExplorer()

            SearchUsingLibrary()

            HyDrawCAD2024_Utility.CUtility.SetImageScaling(Me.Controls)
            ' A width of 0 in MaximumSize means no width limit. Only the height is capped, at 300
            ' adjusted for DPI.
            PanelModelCodeSearch.MaximumSize = New Size(0, HyDrawCAD2024_Utility.CUtility.ChangeDimValueAccordingToDPI(300, PanelModelCodeSearch))


        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Multiplies both dimensions and rounds with CInt. For example, 100×40 at 1.5 gives 150×60.
    ''' Halves round to even, so 2.5 becomes 2.
    ''' </summary>
    Private Function ScaleSize(size As Size, scale As Single) As Size
        Dim newSize As New Size(CInt(size.Width * scale), CInt(size.Height * scale))
        Return newSize
    End Function

#End Region
    ''' <summary>
    ''' Runs only when the local source becomes checked. The OEM combo is swapped for the checked
    ''' manufacturer combo only if it was ever created. DoEvents lets the other radio buttons'
    ''' handlers run before edit mode and the search options are rebuilt. The choice is then saved
    ''' as "Local" in My.Settings.
    ''' </summary>
    Private Sub rbLocalComponentData_CheckedChanged(sender As Object, e As EventArgs) Handles rbLocalComponentData.CheckedChanged
        If rbLocalComponentData.Checked Then
            If OEMManufacturerCombobox IsNot Nothing Then
                OEMManufacturerCombobox.Visible = False
                CheckedComboBoxManufacturer.Visible = True
            End If
            RbtOEM.Checked = False
            Application.DoEvents()
            rbVESTOnlineData.Checked = False

            If BtnEditMode.Enabled = False And Not IsOpenINBE() Then
                BtnEditMode.Enabled = True
            End If
            Application.DoEvents()

            IsOEMAdvSearch = False

            PopulateManufacturerCombo()
            SetSearchOptions()

            If cmbApplication.Items.Count > 0 Then
                cmbApplication.SelectedIndex = 0
                cmbApplication.Enabled = True
            End If
            My.Settings.IsSearchUsing = "Local"
            My.Settings.Save()
        End If
    End Sub

    ''' <summary>
    ''' Every source rebuilds the component group. Only the local source reads the search criteria
    ''' and relabels the code field. If the criteria are Nothing or hold another value, the label
    ''' and IsModelCodeSearch keep their current state.
    ''' </summary>
    Private Sub SetSearchOptions()
        If rbLocalComponentData.Checked Then
            PopulateComponentGroup(True)
            ReadSearchCriteria()

            If SearchCriteriaSettings IsNot Nothing Then
                If SearchCriteriaSettings.SearchUsing = "MODELCODE" Then
                    LblModelCode.Text = resManager.GetString("ModelCode")
                    IsModelCodeSearch = True
                ElseIf SearchCriteriaSettings.SearchUsing = "PARTNUMBER" Then
                    LblModelCode.Text = resManager.GetString("PartNumber")
                    IsModelCodeSearch = False
                End If
            End If

        ElseIf rbVESTOnlineData.Checked Then
            IsUserOnlineData = False
            PopulateComponentGroup(True)
        ElseIf RbtOEM.Checked Then
            PopulateComponentGroup(True)
        End If

    End Sub

    ''' <summary>
    ''' Shows a message when more than 200 symbols are linked. The names are then read from the
    ''' "SymbolName" column, so the table must have that column. Images are fetched from the OEM
    ''' entry selected in the combo.
    ''' </summary>
    Private Sub PopulateSymbolsOEM(ByRef drawingNames As DataTable, ByVal isOnlineData As Boolean, ByVal defaultSelection As Boolean)
        Dim symbolCount As Integer = drawingNames.Rows.Count
        If symbolCount > 200 Then
            Dim oHyDrawException As New HyDrawCAD_Exception.HyDrawException
            oHyDrawException.ShowHyDrawMessage(resManager.GetString("ThereAre") & drawingNames.Rows.Count & " " & resManager.GetString("SymbolsLinkedToTheSelectedModelFirst200SymbolsAreDisplayed"))
            oHyDrawException = Nothing
            symbolCount = 200
        End If

        Dim NamesOfSymbols As String() = drawingNames.AsEnumerable().Select(Function(row) row.Field(Of String)("SymbolName")).Take(symbolCount).ToArray()

        Dim onlineSymbolsDict As Dictionary(Of String, BindingList(Of ImageData))

        onlineSymbolsDict = hydrawOEMServices.FetchGIFImagesForLinlkedSymbolOEM(OEMLibList.GetOEMDatabaseName(OEMManufacturerCombobox.SelectedIndex), OEMLibList.GetOEMSymbolData(OEMManufacturerCombobox.SelectedIndex),
                                       NamesOfSymbols, OEMLibList.GetOEMSymbolLibrary(OEMManufacturerCombobox.SelectedIndex), OEMApplicationID)

        If onlineSymbolsDict.Count > 0 Then
            Dim onlineSymbolList As New BindingList(Of ImageData)

            ' Only the first image of each entry is kept, and empty lists and Nothing images are
            ' skipped. For example, entries holding 2, 0 and 1 images give two symbols.
            For Each item In onlineSymbolsDict
                ' Retrieve the first ImageData item from the list of image bytes
                Dim firstImageData As BindingList(Of ImageData) = item.Value
                If firstImageData.Count > 0 Then
                    Dim symbolImage As ImageData = firstImageData.Item(0)
                    If symbolImage IsNot Nothing Then
                        onlineSymbolList.Add(symbolImage)
                    End If
                End If
            Next

            Try
                ' The list's source flags are set before DisplaySymbols so the list knows the
                ' symbols are online and came from an OEM search. Exceptions while displaying are
                ' caught silently and leave LblHelp unchanged.
                LsSearchedSymbol.SearchedFrom = "SearchComponent"
                If rbLocalComponentData.Checked Then
                    LsSearchedSymbol.IsOnline = False
                Else
                    LsSearchedSymbol.IsOnline = True
                End If

                If RbtOEM.Checked Then
                    LsSearchedSymbol.IsOEMSearch = True
                Else
                    LsSearchedSymbol.IsOEMSearch = False
                End If
                LsSearchedSymbol.DisplaySymbols(OEMLibList.GetOEMSymbolLibrary(OEMManufacturerCombobox.SelectedIndex), Nothing, False, "", True, onlineSymbolList)
                LblHelp.Text = InsertStatusMsg

            Catch ex As Exception
            Finally

            End Try
        End If
    End Sub

    ''' <summary>
    ''' Picks the symbol query from the selected source and from column 0's Tag. A "Base" tag
    ''' queries by manufacturer, component type ID and the first cell. Any other tag queries by the
    ''' model code in the first cell. With the local source no query runs, so table stays Nothing
    ''' and the method returns at the Nothing check.
    ''' </summary>
    Private Sub ViewSymbolsOfOnlineModels(ByVal DefaultSelection As Boolean)
        LblHelp.Text = resManager.GetString("DownloadingListOfSymbols")

        Dim oHydrawObjectsDataService As New TalvaBex.HyDrawComponentDataService
        ' The wait cursor covers only the service calls and is reset before any result is handled.
        Cursor.Current = Cursors.WaitCursor
        Dim table As DataTable
        If rbVESTOnlineData.Checked = True Then
            If DGVBaseModels.Columns(0).Tag.ToString.Contains("Base") Then
                Dim arrCompTypeID() As Integer = New Integer() {DGVBaseModels.SelectedRows(0).Cells("componenttypeid").Value}

                table = oHydrawObjectsDataService.GetSymbolsLinkedToBaseModelManufacturerNCompTypeID(HyDrawLicenceSerialNo, DGVBaseModels.SelectedRows(0).Cells("Manufacturer").Value, 41, arrCompTypeID, DGVBaseModels.SelectedRows(0).Cells(0).Value.ToString, IsUserOnlineData)
            Else
                table = oHydrawObjectsDataService.GetSymbolNamesFromModelCodeServices(DGVBaseModels.SelectedRows(0).Cells(0).Value.ToString, HyDrawLicenceSerialNo, IsUserOnlineData, DiskID)
            End If
        ElseIf RbtOEM.Checked Then
            If DGVBaseModels.Columns(0).Tag.ToString.Contains("Base") Then
                Dim arrCompTypeID() As Integer = New Integer() {DGVBaseModels.SelectedRows(0).Cells("componenttypeid").Value}
                table = hydrawOEMServices.GetSymbolsLinkedToBaseModelManufacturerNCompTypeIDOEM(OEMLibList.GetOEMDatabaseName(OEMManufacturerCombobox.SelectedIndex), HyDrawLicenceSerialNo, DGVBaseModels.SelectedRows(0).Cells("Manufacturer").Value, 41, arrCompTypeID, DGVBaseModels.SelectedRows(0).Cells(0).Value.ToString, IsUserOnlineData)
            Else
                table = hydrawOEMServices.GetSymbolNamesFromModelCodeServicesOEM(OEMLibList.GetOEMDatabaseName(OEMManufacturerCombobox.SelectedIndex), DGVBaseModels.SelectedRows(0).Cells(0).Value.ToString, HyDrawLicenceSerialNo, IsUserOnlineData, DiskID)
            End If
        End If

        Cursor.Current = Cursors.Default
        oHydrawObjectsDataService = Nothing

        If table Is Nothing Then Exit Sub

        ' With no linked symbols, the label always shows the message. A message box appears only
        ' when DefaultSelection is False, and the symbol list is cleared.
        If table.Rows.Count = 0 Then
            LblNoSymbol.Visible = True
            LblNoSymbol.Text = resManager.GetString("ThereIsNoSymbolLinkedToTheModel")
            If Not DefaultSelection Then
                MsgBox(resManager.GetString("ThereIsNoSymbolLinkedToTheModel"), 0, MsgCaption)
            End If
            Dim arr(0) As String
            LsSearchedSymbol.ClearDisplayedItems()
        Else

            LblNoSymbol.Visible = False
            ' Symbols are displayed here only for the online source. For OEM results the label is
            ' hidden but nothing is displayed.
            If rbVESTOnlineData.Checked Then
                PopulateSymbols(table, True, DefaultSelection)
            ElseIf RbtOEM.Checked Then

            End If

            table = Nothing
        End If
    End Sub

End Class

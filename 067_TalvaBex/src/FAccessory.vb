Imports HyDrawDataManagerForApp.HyDrawDataBase
Imports System.ComponentModel
Imports System.IO
Imports System.Runtime.InteropServices
Imports Autodesk.AutoCAD.ApplicationServices.Core
Imports Autodesk.AutoCAD.Internal
Imports Autodesk.AutoCAD.ApplicationServices

Imports HyDrawCAD2024_Utility.CUtility
Imports System.Xml.Serialization
Imports HyDrawControls.HydrawDialogs
Imports VestLocalization
Imports CalvaTec
Imports HyDrawCAD2024_Utility.HyDrawUnits
Imports HyDrawDataManagerForApp
Imports HyDrawSystem
Imports System.Data.SqlClient
Imports HyDrawSystem.Utilities
Imports HyDrawCAD2024_Utility
Imports VESTDataGridViewAutoFilter
Imports HyDrawDataManagerService

''' <summary>
''' Runs the accessory picker for one placed component: SelectComponent builds and configures a
''' second instance, shows it modally over the AutoCAD main window, and merges its results into the
''' caller's Accessories list. On load the form picks the local or manufacturer-supplied library,
''' looks up the accessories linked to the model code and builds search-criteria controls from the
''' XML search settings. Searches fill DGVAll, Add copies rows into DGVSelected with a quantity, and
''' OK turns either DGVSelected or the checked DGVLinked rows into Accessory objects in
''' accessoriesData. Shared state is resManager, which SetResourceManager must set before any
''' instance is created, and the shared OEM component-type cache.
''' </summary>
Public Class FAccessory

    ''' <summary>
    ''' Only compared with zero in FormClosed: while it stays 0, the SelectedAccessory event is
    ''' raised with Nothing instead of AccessoryHash.
    ''' </summary>
    Private IDmodelCode As Integer = 0
    Dim dataComponent As ComponentData
    ''' <summary>
    ''' Raised once from FormClosed, either with the added/removed hash built by SaveAccessoriesData
    ''' or with Nothing.
    ''' </summary>
    Public Event SelectedAccessory(ByVal AccTable As Hashtable)

    ''' <summary>
    ''' Accessories already linked to the model, as read by PopulateExistingAccessory; column 3
    ''' holds the key that SaveAccessoriesData compares against the DGVSelected row tags.
    ''' </summary>
    Private ExistingAccessory As DataTable
    ''' <summary>
    ''' Key is an accessory row tag; True marks an accessory that is new in DGVSelected, False one
    ''' that was linked before but is no longer listed.
    ''' </summary>
    Private AccessoryHash As Hashtable
    Public drawingCalled As Boolean = False


    Dim dataCom As New Properties
    Dim acceHash As Hashtable
    Dim isPage As Boolean = False
    ''' <summary>
    ''' Application ID resolved from the application name in SelectComponent; passed to every
    ''' local-library query so that types and properties are filtered to that application.
    ''' </summary>
    Private appID As Integer
    Private strApplication As String
    ''' <summary>
    ''' Result list produced by the save routines on OK; SelectComponent reads it from the dialog
    ''' instance after ShowModalDialog returns.
    ''' </summary>
    Private accessoriesData As Accessories
    ''' <summary>
    ''' Unit system of the drawing; decides whether imperial or metric primary units are used for
    ''' column headers, for converting search values and for model properties.
    ''' </summary>
    Private CurrentDwgUnitType As Utilities.EnumUnitType
    ''' <summary>
    ''' Shared across all instances and already used in the constructor, so SetResourceManager has
    ''' to run before the first New FAccessory.
    ''' </summary>
    Shared resManager As ResManager
    Private oNewAccessory As Accessories                    'New Accessory to be added
    Private propertyTable As DataTable                      'Property Table 
    ''' <summary>
    ''' Loaded lazily by ReadSearchCriteria; decides which properties get search controls and
    ''' whether the first text box searches by model code or by part number.
    ''' </summary>
    Dim SearchCriteriaSettings As CalvaTec.SearchCriteria
    Dim oModelData As Properties  'Stores the selected Model information (Model Family, Model Code and Design Properties)
    Dim oModelFamily As String = ""
    ''' <summary>
    ''' When a property internal name is a key here, its numeric search text box is pre-filled with
    ''' the stored value.
    ''' </summary>
    Dim oDesignProp As New Dictionary(Of String, String)
    ''' <summary>
    ''' Number of dynamic property controls built by UpdateDesignSearchCriteria;
    ''' UpdateSearchCriteria sizes its arrays from it, with three criteria slots and one condition
    ''' per property.
    ''' </summary>
    Dim PopulatedPropertyCount As Integer
    ''' <summary>
    ''' Keyed by model code, with the linked quantity as the item; filled when a previously included
    ''' linked accessory is unchecked, and used by SelectComponent to drop those accessories from
    ''' the caller's list.
    ''' </summary>
    Dim oDeletedAccessory As Microsoft.VisualBasic.Collection
    ''' <summary>
    ''' The caller's accessories before editing; PopulateLinkedCompList counts model codes in it to
    ''' decide which linked rows start checked.
    ''' </summary>
    Dim oldAccessories As Accessories
    Dim SymbolModelCode As String = String.Empty
    ''' <summary>
    ''' Linked-accessory rows for modelCodeSel as returned by CheckLinkedAccessories; the code reads
    ''' its ModelCode, Qty and ComponentTypeID columns.
    ''' </summary>
    Dim oAccessoryTable As DataTable

    ''' <summary>
    ''' Keys are the DGVLinked row indexes, as strings, of rows that started checked; lets the
    ''' linked save skip accessories already present and detect the ones the user unchecked.
    ''' </summary>
    Dim CheckedRowIndex As Microsoft.VisualBasic.Collection

    Private isLinkedAccessory As Boolean = False
    Private ManufToolTip As ToolTip = New ToolTip()
    ''' <summary>
    ''' True when searching by model code, False when searching by part number; changes which column
    ''' identifies a row in DGVSelected and where the model code is kept.
    ''' </summary>
    Private IsModelCodeSearch As Boolean = True
#Region "Form Variables"
    ''' <summary>
    ''' Header check box overlaid on DGVLinked column 0; declared WithEvents, so
    ''' checkboxHeader_CheckedChanged follows whichever box was assigned last.
    ''' </summary>
    Private WithEvents IncludedCheckBox As CheckBox
    Public ParentHandle As IntPtr = New IntPtr(0)
#End Region

    ' Here starts OEM  changes
    Private OEMLibList As OEMLibraryList
    ''' <summary>
    ''' Created lazily by RbtOEM_CheckedChanged at the position of CombManufacturer; its selected
    ''' index maps to an OEM database name in OEMLibList.
    ''' </summary>
    Private OEMManufacturerCombobox As ComboBox = Nothing
    ''' <summary>
    ''' Manufacturer name passed to SelectComponent; when set, Load prefers the OEM library and
    ''' PopulateManufacturer locks the OEM combo to this name.
    ''' </summary>
    Private OEMName As String = ""
    ''' <summary>
    ''' Application ID used to filter OEM component types and OEM accessory searches.
    ''' </summary>
    Private OEMApplicationID As Integer = 1
    Private hydrawOEMService As New OEMComponentDataService()
    ''' <summary>
    ''' Model code of the component whose accessories are being edited; used for every
    ''' linked-accessory lookup when the library changes.
    ''' </summary>
    Private modelCodeSel As String

    ''' <summary>
    ''' Shared cache of the OEM component-type table for the current OEM manufacturer; it is emptied
    ''' when the OEM manufacturer changes or the local library is chosen, so that
    ''' PopulateComponentTypes reloads it.
    ''' </summary>
    Private Shared OEMSelectedCompTypes As DataTable = New DataTable()

    ' Here ends OEM  changes

#Region "Form Events and Methods"

    ''' <summary>
    ''' Must be called before any FAccessory is constructed, since the constructor localises its
    ''' controls through this shared manager.
    ''' </summary>
    Public Shared Sub SetResourceManager(ByVal oResourceManager As ResManager)
        resManager = oResourceManager

    End Sub

    ''' <summary>
    ''' The All radio saves from DGVSelected and the Linked radio from the checked DGVLinked rows;
    ''' either way the result lands in accessoriesData before the dialog closes.
    ''' </summary>
    Private Sub ButSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButSave.Click

        If RBtnAll.Checked = True Then
            SaveSymbolAccessoryXML()
        Else
            SaveSymbolAccessoryXMLLinkedAcc()
        End If

        ' DialogResult OK is what SelectComponent tests after ShowModalDialog returns.
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    ''' <summary>
    ''' Loads the settings only once per form; later calls reuse the cached object.
    ''' </summary>
    Private Sub ReadSearchCriteria()
        'Find the search criteria stored in the XML file for this database

        If SearchCriteriaSettings Is Nothing Then
            SearchCriteriaSettings = New SearchCriteria
            ReadSearchCriteriaXmlFile(SearchCriteriaSettings)
            If SearchCriteriaSettings Is Nothing Then SearchCriteriaSettings = New SearchCriteria
        End If
    End Sub
    ''' <summary>
    ''' Leaves Nothing when the settings file does not exist; a failed deserialisation is swallowed
    ''' and leaves the empty SearchCriteria created by the caller in place.
    ''' </summary>
    Private Sub ReadSearchCriteriaXmlFile(ByRef SearchCriteriaSettings As SearchCriteria)
        Dim oUtility As New HyDrawCAD2024_Utility.CUtility

        'Read Search Criteria Xml file
        Try

            Dim serializer As New XmlSerializer(GetType(SearchCriteria))
            Dim xmlFile As String = oUtility.SearchCriteriaSettingsFile

            If File.Exists(xmlFile) Then
                Dim reader As StreamReader = Nothing
                reader = New StreamReader(xmlFile)
                Try
                    SearchCriteriaSettings = CType(serializer.Deserialize(reader), SearchCriteria)
                Finally
                    reader.Close()
                End Try
            Else
                SearchCriteriaSettings = Nothing
            End If

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Builds a Properties list from rows that carry InternalName, PropertyDataType and DisplayName
    ''' columns; the data type value is cast straight to PropertySpec.EnumDataType.
    ''' </summary>
    Private Function GetPropSpecFromDataTable(ByVal otemp As DataTable) As Properties
        Dim oProp As New Properties
        Dim oPropSpec As PropertySpec
        For i As Integer = 0 To otemp.Rows.Count - 1
            oPropSpec = New PropertySpec

            oPropSpec.InternalName = otemp.Rows(i)("InternalName")
            oPropSpec.Datatype = CType(otemp.Rows(i)("PropertyDataType"), PropertySpec.EnumDataType)
            oPropSpec.Name = otemp.Rows(i)("DisplayName")
            oProp.AddProperty(oPropSpec)

        Next
        Return oProp
    End Function

    ''' <summary>
    ''' Rebuilds the dynamic search controls for the selected type: fetch the properties, drop the
    ''' old controls, add one label/input pair per property listed in the search settings, then move
    ''' the Search and Reset buttons below them.
    ''' </summary>
    Private Sub UpdateDesignSearchCriteria()
        Dim otemp As New DataTable
        ' The 'all component types' entry has no property set of its own, so it yields an empty
        ' list and only the model code box remains.
        If ComboCompType.Text <> resManager.GetString("AllComponentTypes") Then
            ' Linked mode uses the properties common to the type's accessories; otherwise the
            ' symbol properties are read in the drawing's unit type.
            If RbtnLinked.Checked Then
                otemp = dataComponent.GetAccesCommonProperties(ComboCompType.Text.ToString.Trim)
                oModelData = GetPropSpecFromDataTable(otemp)
            Else
                oModelData = dataComponent.GetPropertiesInsertSymbol(ComboCompType.Text.ToString.Trim, appID, CurrentDwgUnitType, "")
            End If
        Else
            oModelData = New Properties
        End If
        ReadSearchCriteria()
        ResetComponentControls()

        If Not SearchCriteriaSettings.DisplayProperty Is Nothing Then
            'Get selected ComponentType Properties and find if any of them are to be displayed

            If Not oModelData Is Nothing AndAlso oModelData.Count > 0 Then

                ' Slots 0 and 1 belong to the model code row, so dynamic controls start at 2;
                ' names such as txtDesignProp2 depend on this offset, which UpdateSearchCriteria
                ' undoes with Index + 2.
                Dim Index As Integer = 2 'Counter for the design search parameters - 1st two is reserved

                oModelFamily = oModelData.GetPropertyByInternalName("BaseModel").Value
                For i As Integer = 0 To oModelData.Count - 1
                    Dim oPropSpec As PropertySpec = oModelData.Item(i)
                    ' Substring test against the comma list, so identifying properties such as
                    ' ModelCode or Description never get a search control.
                    If Not "ModelCode,BaseModel,Manufacturer,PartNumber,Description".Contains(oPropSpec.InternalName) Then
                        If SearchCriteriaSettings.IsContains(oPropSpec.InternalName) Then
                            ' Index advances only when a control pair was actually added, which
                            ' keeps the generated names consecutive from 2.
                            If SetDesignSearchParameter(Index, oPropSpec, SearchCriteriaSettings) Then
                                Index += 1
                            End If
                        End If
                    End If
                Next
                ' Example: three properties added raise Index from 2 to 5, giving a count of 3.
                PopulatedPropertyCount = Index - 2
            End If
        End If

        SetSearchButtonLocation()
    End Sub

    ''' <summary>
    ''' Places Search and Reset relative to the last text box or combo box in the panel, using
    ''' DPI-scaled offsets.
    ''' </summary>
    Private Sub SetSearchButtonLocation()
        'Find the location to place the search button
        '3 objects in each row. If number of objects is 3 or 6 then .. else ..
        Dim ObjectCounter As Integer = 0
        Dim MaxLocation As New System.Drawing.Point(0, 0)
        For Each ctrl As Control In PanelFirstSearchProperty.Controls
            If TypeOf (ctrl) Is ComboBox Or TypeOf (ctrl) Is TextBox Then
                ObjectCounter += 1
                ' Controls are visited in collection order, so MaxLocation ends up as the location
                ' of the last added input control.
                MaxLocation = ctrl.Location
            End If
        Next

        Dim Rowcount As Double = ObjectCounter / 3
        ' A full last row (3, 6, ... inputs) leaves no room beside it, so the buttons move one row
        ' lower, 29 units below that input.
        If ObjectCounter Mod 3 = 0 And ObjectCounter >= 3 Then
            If Math.Floor(Rowcount) = Math.Ceiling(Rowcount) Then
                For i = 0 To 3 Step 1
                    ButtSearch.Top = MaxLocation.Y + ChangeDimValueAccordingToDPI(29, Me)
                    ButtnClear.Top = MaxLocation.Y + ChangeDimValueAccordingToDPI(29, Me)
                Next

            Else
                For i = 0 To 3 Step 1

                    ButtSearch.Top = MaxLocation.Y - ChangeDimValueAccordingToDPI(4, Me)
                    ButtnClear.Top = MaxLocation.Y - ChangeDimValueAccordingToDPI(4, Me)
                Next

            End If
        Else
            ' Otherwise the last row has a free slot and the buttons sit beside the last input, 4
            ' units above it; e.g. with only txtModelCode at Y 18 and 96 DPI they land at 14. A
            ' count of 0 is the only case where Floor equals Ceiling here, and it moves them 41
            ' units down.
            If Math.Floor(Rowcount) = Math.Ceiling(Rowcount) Then
                For i = 0 To 3 Step 1

                    ButtSearch.Top = MaxLocation.Y + ChangeDimValueAccordingToDPI(41, Me)
                    ButtnClear.Top = MaxLocation.Y + ChangeDimValueAccordingToDPI(41, Me)

                Next
            Else
                For i = 0 To 3 Step 1

                    ButtSearch.Top = MaxLocation.Y - ChangeDimValueAccordingToDPI(4, Me)
                    ButtnClear.Top = MaxLocation.Y - ChangeDimValueAccordingToDPI(4, Me)
                Next
            End If
        End If

    End Sub

    Private Sub AddSearchAndClearButton(ByVal CriteriaExists As Boolean)


    End Sub

    ''' <summary>
    ''' Walks backwards because removing an item from Controls shifts the later indexes; keeps only
    ''' the four designer controls of the model code row and resets the property count.
    ''' </summary>
    Private Sub ResetComponentControls()
        'Remove any textbox or combobox which has been added to the search screen
        For cnt As Integer = PanelFirstSearchProperty.Controls.Count - 1 To 0 Step -1
            Dim oItem As Control = PanelFirstSearchProperty.Controls(cnt)

            If oItem.Name <> "txtModelCode" And oItem.Name <> "LblModelCode" And oItem.Name <> "ButtSearch" And oItem.Name <> "ButtnClear" Then
                PanelFirstSearchProperty.Controls.Remove(oItem)
            End If
        Next

        PopulatedPropertyCount = 0
    End Sub

    ''' <summary>
    ''' Adds one label and one input for a property at grid slot Index: three columns 184 units
    ''' apart and rows 44 units apart, offset from the model code box. Returns False only when the
    ''' combo list could not be built, so that the caller does not advance Index.
    ''' SearchCriteriaSettings must hold an entry for the property.
    ''' </summary>
    Private Function SetDesignSearchParameter(ByVal Index As Integer, ByVal PropSpec As PropertySpec, Optional ByVal SearchCriteriaSettings As SearchCriteria = Nothing) As Boolean
        'Add the dynamically generated controls required for the user to add search criteria for all the properties of this family
        'Add the row horizontally first until 4 controls are added (Limit to the width of the form 540)
        'For each entry add one label, one textbox for numeric search range and one combobox for lookup search.

        If PropSpec Is Nothing Then Return False

        Dim InternalName As String = PropSpec.InternalName
        Dim DisplayName As String = PropSpec.Name
        Dim DataType As Integer = PropSpec.Datatype

        Dim Prop As oPropertyy = SearchCriteriaSettings.GetPropertyy(InternalName)


        Dim UseMasterTable As Boolean = False
        Dim SelectedText As String = ""
        'Default location for a combobox
        Dim PointLoc As Point = txtModelCode.Location

        Dim PointSearchTextboxLoc As Point = LblModelCode.Location

        Dim defaultLblSize As Size

        If Index > 0 Then
            ' Example: Index 2 gives row 0, column 1, so X is 11 + 184 = 195 at 96 DPI; Index 4
            ' gives row 1, column 0, so Y is 18 + 44 = 62.
            Dim RowDivision As Integer = Math.Floor((Index - 1) / 3)
            Dim ColDiv As Integer = ((Index - 1) Mod 3)

            PointLoc = New Point(PointLoc.X + ChangeDimValueAccordingToDPI((ColDiv * (174 + 10)), Me), PointLoc.Y + ChangeDimValueAccordingToDPI(RowDivision * 44, Me))
            PointSearchTextboxLoc = New Point(PointSearchTextboxLoc.X + ChangeDimValueAccordingToDPI((ColDiv * (174 + 10)), Me), PointSearchTextboxLoc.Y + ChangeDimValueAccordingToDPI(RowDivision * 44, Me))

        End If

        defaultLblSize = txtModelCode.Size

        Dim lbl As New System.Windows.Forms.Label
        lbl.Name = "lblDesignProp" & Index
        lbl.AccessibleName = "lblDesignProp" & Index
        lbl.Location = PointSearchTextboxLoc
        lbl.AutoSize = False
        lbl.Size = New System.Drawing.Size(ChangeDimValueAccordingToDPI(174, lbl), ChangeDimValueAccordingToDPI(18, lbl))

        lbl.AutoEllipsis = True
        lbl.Visible = True
        lbl.Anchor = lblManufacturer.Anchor
        lbl.Font = lblManufacturer.Font
        lbl.BackColor = lblManufacturer.BackColor
        ' UpdateSearchCriteria reads the property internal name back from this tag.
        lbl.Tag = InternalName

        ' Data type 4 and master-table properties get a drop-down list; data types 1 to 3 get a
        ' free text box.
        If DataType = 4 Or Prop.UseMaster Then
            'Set location for the Combobox 
            Dim ComboControl As New System.Windows.Forms.ComboBox
            ComboControl.Name = "txtDesignProp" & Index & "Comb"
            ComboControl.AccessibleName = "txtDesignProp" & Index & "Comb"

            ComboControl.Location = PointLoc
            ComboControl.Size = defaultLblSize
            ComboControl.Anchor = CombManufacturer.Anchor
            ComboControl.Visible = True
            ComboControl.DropDownStyle = ComboBoxStyle.DropDownList
            ComboControl.BackColor = Color.White

            lbl.Text = DisplayName

            If ComboControls(Index, ComboControl, DataType, Prop, PropSpec) Then

                PanelFirstSearchProperty.Controls.Add(ComboControl)
            Else
                Return False
            End If

        ElseIf DataType = 2 Or DataType = 1 Or DataType = 3 Then
            Dim txtControl As New TextBox
            ' Condition and percentage range are packed as 'condition@range' for
            ' UpdateSearchCriteria to split, e.g. '=@10'.
            txtControl.Tag = Prop.Condition & "@" & Prop.Range
            txtControl.Name = "txtDesignProp" & Index
            txtControl.AccessibleName = "txtDesignProp" & Index
            txtControl.Location = PointLoc
            txtControl.Visible = True
            txtControl.Anchor = CombManufacturer.Anchor
            txtControl.BackColor = Color.White
            txtControl.Size = defaultLblSize
            If oDesignProp.ContainsKey(PropSpec.InternalName) Then
                txtControl.Text = oDesignProp.Item(PropSpec.InternalName)
            End If
            lbl.Text = DisplayName
            ' The label shows the tolerance, e.g. 'Pressure  =  +/- 10%', or just the condition
            ' when no range is set.
            If Prop.Condition = "=" And Prop.Range <> "" Then
                lbl.Text = lbl.Text & "  " & Prop.Condition & "  +/- " & Prop.Range & "%"
            ElseIf DataType <> PropertySpec.EnumDataType.Boolean Then
                lbl.Text = lbl.Text & "  " & Prop.Condition
            End If

            PanelFirstSearchProperty.Controls.Add(txtControl)

        Else

            'Rotational speed/ Velocity/ Capacity - Not yet handled

        End If
        ' The label is added even when no input control was created for the data type, and the
        ' method still reports success.
        PanelFirstSearchProperty.Controls.Add(lbl)

        Return True
    End Function

    ''' <summary>
    ''' Type 4 gets a fixed Any/Yes/No list with Any selected; master-table properties are filled
    ''' from their table by UpdateControls.
    ''' </summary>
    Private Function ComboControls(ByVal index As Integer, ByRef ComboControl As ComboBox, ByVal oPropDataType As Integer, ByVal propobj As oPropertyy, ByVal PropSpec As PropertySpec) As Boolean

        Dim UseMaster As Boolean = False
        If oPropDataType = 4 Then
            UseMaster = True
        ElseIf propobj.UseMaster Then
            UseMaster = True
        End If

        If UseMaster Then
            If oPropDataType = 4 Then
                ComboControl.Items.Add(resManager.GetString("Any"))
                ComboControl.Items.Add(resManager.GetString("Yes"))
                ComboControl.Items.Add(resManager.GetString("No"))
                ComboControl.Text = ComboControl.Items(0)
            Else
                Return UpdateControls(ComboControl, propobj.TableName)
            End If
        End If
        Return True
    End Function
    ''' <summary>
    ''' Fills a combo from the named master table of the selected type, read from the local library
    ''' or from the selected OEM database. A single value is shown alone and locked; several values
    ''' get a leading Any; no table or no rows leaves a locked Any. The table name is stored in Tag
    ''' only when rows came back.
    ''' </summary>
    Private Function UpdateControls(ByRef ComboControl As ComboBox, ByVal oTableName As String) As Boolean
        'Get Table data from table name and populate the combobox
        'List of manufacturers
        Dim oTable As DataTable
        Dim SelectedCompType As String
        SelectedCompType = ComboCompType.Text

        If (rbLocalComponentData.Checked) Then
            oTable = dataComponent.GetMasterTableByComponentType(SelectedCompType, oTableName)
        ElseIf (RbtOEM.Checked) Then
            Dim hydrawOEMService As New OEMComponentDataService()
            oTable = hydrawOEMService.GetMasterTableByComponentType(OEMLibList.GetOEMDatabaseName(OEMManufacturerCombobox.Items.IndexOf(OEMManufacturerCombobox.Text)), SelectedCompType, oTableName)
            hydrawOEMService = Nothing
        End If

        If Not oTable Is Nothing Then
            If oTable.Rows.Count > 0 Then
                ComboControl.Items.Clear()
                If oTable.Rows.Count = 1 Then

                    ComboControl.Items.Add(oTable.Rows(0).Item(0).ToString())
                    ComboControl.Text = ComboControl.Items(0)
                    ComboControl.Enabled = False
                Else
                    ComboControl.Enabled = True
                    ComboControl.Items.Add(resManager.GetString("Any"))
                    For j As Integer = 0 To oTable.Rows.Count - 1
                        Dim oManuName As String = oTable.Rows(j).Item(0).ToString
                        ComboControl.Items.Add(oManuName)
                    Next
                    ComboControl.Text = ComboControl.Items(0)
                End If
                ComboControl.Tag = oTableName
            Else
                ComboControl.Items.Clear()

                ComboControl.Items.Add(resManager.GetString("Any"))

                ComboControl.Text = ComboControl.Items(0)
                ComboControl.Enabled = False

            End If
        Else
            ComboControl.Items.Clear()

            ComboControl.Items.Add(resManager.GetString("Any"))

            ComboControl.Text = ComboControl.Items(0)
            ComboControl.Enabled = False
        End If


        Return True
    End Function
    ''' <summary>
    ''' Builds AccessoryHash as the difference between DGVSelected and ExistingAccessory, where tags
    ''' present in both cancel out: e.g. selected {A, B} with existing {B, C} gives A=True and
    ''' C=False. Hashtable.Add throws if two selected rows share a tag.
    ''' </summary>
    Private Sub SaveAccessoriesData()


        If Not AccessoryHash Is Nothing Then
            AccessoryHash = Nothing
        End If
        AccessoryHash = New Hashtable
        For Each SelectedRows As DataGridViewRow In DGVSelected.Rows
            AccessoryHash.Add(SelectedRows.Tag.ToString(), True)
        Next
        If Not ExistingAccessory Is Nothing Then
            For intIndex As Integer = 0 To ExistingAccessory.Rows.Count - 1
                If AccessoryHash.Contains(ExistingAccessory.Rows(intIndex)(3).ToString()) Then
                    AccessoryHash.Remove(ExistingAccessory.Rows(intIndex)(3).ToString())
                Else
                    AccessoryHash.Add(ExistingAccessory.Rows(intIndex)(3).ToString(), False)
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' Raises SelectedAccessory on every close, then releases the data connection, so dataComponent
    ''' is Nothing once the form has closed.
    ''' </summary>
    Private Sub FAcceessory_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        If IDmodelCode = 0 Then
            RaiseEvent SelectedAccessory(Nothing)
        Else
            RaiseEvent SelectedAccessory(AccessoryHash)
        End If
        If dataComponent IsNot Nothing Then
            dataComponent.Dispose()
            dataComponent = Nothing
        End If

    End Sub


    ''' <summary>
    ''' Fills the manufacturer control for the active library. For OEM it lists the OEM
    ''' manufacturers, forcing OEMName when given and falling back to the local library when the OEM
    ''' list is empty or lacks that name; for local it lists 'All' plus every manufacturer name and
    ''' checks 'All'.
    ''' </summary>
    Private Sub PopulateManufacturer()
        CombManufacturer.Items.Clear()
        If RbtOEM.Checked = True Then

            If OEMLibList Is Nothing OrElse OEMLibList.GetCount = 0 Then
                ' Checking the local radio triggers rbLocalComponentData_CheckedChanged, which
                ' repopulates everything from the local library.
                rbLocalComponentData.Checked = True
            Else
                OEMManufacturerCombobox.Items.Clear()

                Dim OEMSelectedMf As String = String.Empty

                For i As Integer = 0 To OEMLibList.GetCount - 1
                    OEMManufacturerCombobox.Items.Add(OEMLibList.GetOEMManufactureName(i))
                Next

                If Not OEMName Is Nothing AndAlso Not OEMName Is "" Then
                    If OEMManufacturerCombobox.Items.Contains(OEMName) Then
                        OEMManufacturerCombobox.Text = OEMName
                        OEMManufacturerCombobox.Enabled = False

                    Else
                        Dim strTemp As String

                        'No offers are available on OEM server for this manufacturer
                        strTemp = resManager.GetString("TheSymbolBelongsToThe^ManufacturernameLibraryButCurrentlyTheyAreNotOfferingAnyData")
                        MsgBox(strTemp.Replace("^ManufacturerName", OEMName), MsgBoxStyle.OkOnly, resManager.GetString("SelectFromLibrary"))
                        RbtOEM.Checked = False
                        RbtOEM.Enabled = False

                        rbLocalComponentData.Checked = True
                    End If
                Else
                    ' Selecting index 0 fires OEMManufacturerCombobox_SelectedIndexChanged, which
                    ' loads the component types for that manufacturer.
                    OEMManufacturerCombobox.SelectedIndex = 0
                End If
            End If
        Else
            Dim oManufacturerTable As DataTable = dataComponent.GetManufacturers()
            Try
                CombManufacturer.Items.Add(resManager.GetString("All"))
                For intIndex As Integer = 0 To oManufacturerTable.Rows.Count - 1
                    ' Column 1 of the manufacturer table holds the display name.
                    CombManufacturer.Items.Add(oManufacturerTable.Rows(intIndex).Item(1))
                Next

                CombManufacturer.SetItemChecked(0, True)
                CombManufacturer.Select(0, 1)
                If Me.CombManufacturer.Items.Count > 1 Then
                    CombManufacturer.SetItemChecked(0, True)
                    CombManufacturer.Text = resManager.GetString("All")
                Else
                    If Me.CombManufacturer.Items.Count > 0 Then
                        CombManufacturer.Text = CombManufacturer.Items(0)
                    End If

                End If
                CombManufacturer.Select(0, 0)

            Catch ex As Exception
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Refills DGVLinked, then hides every column from index 3 upward whose cells are empty in all
    ''' rows; the first three columns always stay visible, and with no rows every later column is
    ''' hidden.
    ''' </summary>
    Private Sub PopulateLinkedAccessories()
        DGVLinked.Rows.Clear()
        If Not oAccessoryTable Is Nothing Then
            PopulateLinkedCompList(oAccessoryTable)
        End If

        Dim isHideColumn As Boolean = True

        For ColumnIndex As Integer = DGVLinked.Columns.Count - 1 To 3 Step -1
            isHideColumn = True
            For RowIndex As Integer = 0 To DGVLinked.Rows.Count - 1
                If Not DGVLinked.Rows(RowIndex).Cells.Item(ColumnIndex).Value Is Nothing Then
                    If DGVLinked.Rows(RowIndex).Cells.Item(ColumnIndex).Value.ToString() <> String.Empty Then
                        isHideColumn = False
                        Exit For
                    End If
                End If
            Next
            If isHideColumn Then
                DGVLinked.Columns(ColumnIndex).Visible = False
            End If
        Next
    End Sub

    ''' <summary>
    ''' Order matters: the library radios are set first because their CheckedChanged handlers fill
    ''' manufacturers and types; the linked accessories then decide between Linked and All mode, and
    ''' only after that are the search controls built and the model code label chosen.
    ''' </summary>
    Private Sub FAcceessory_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        'Check if OEM Check is needed
        If OEMName = "" Then
            OEMLibList = New OEMLibraryList(False)
        Else
            OEMLibList = New OEMLibraryList(True)
        End If


        OEMLibList = New OEMLibraryList(True)
        ' Without the OEM service the library switch is hidden and the form shrinks by the switch
        ' panel's height.
        If OEMLibList.ServiceNotAvailable Then
            RbtOEM.Enabled = False
            RbtOEM.Visible = False
            rbLocalComponentData.Checked = True
            ' Decrease the height of the form
            Dim libSwitchPanelHeight As Integer = PanelLibSwitching.Height
            PanelLibSwitching.Height = 0
            PanelLibSwitching.Visible = False
            Me.Height = Me.Height - libSwitchPanelHeight
        End If
        ' The saved setting records whether accessory types are searched, which is the inverse of
        ' the 'use component as accessory' box.
        If My.Settings.SearchAccessories = True Then
            ChkCompAsAcc.Checked = False
        Else
            ChkCompAsAcc.Checked = True
        End If


        If OEMLibList.ServiceNotAvailable = False Then
            RbtOEM.Visible = True
            RbtOEM.Text = resManager.GetString("OEMCertified")
        End If

        If OEMName <> "" AndAlso OEMLibList.ServiceNotAvailable = False Then
            RbtOEM.Checked = True
            rbLocalComponentData.Checked = False 'Disable local library's accessories
        Else
            If My.Settings.OEMCertified = True Then
                RbtOEM.Checked = True
                rbLocalComponentData.Checked = False
            Else
                RbtOEM.Checked = False
                rbLocalComponentData.Checked = True
            End If
        End If
        ' Runs again once the library radios have settled, so the linked lookup uses the library
        ' now chosen.
        isLinkedAccessory = CheckLinkedAccessories(modelCodeSel, dataComponent, oAccessoryTable)

        If isLinkedAccessory = True Then
            Call PopulateLinkedAccessories()

            RbtnLinked.Checked = True
            ButSave.Enabled = True
        Else
            RbtnLinked.Enabled = False
            RBtnAll.Checked = True
            ButSave.Enabled = False
        End If
        UpdateDesignSearchCriteria()

        ' Any other SearchUsing value keeps the designer label and the model code default.
        If SearchCriteriaSettings.SearchUsing = "MODELCODE" Then
            LblModelCode.Text = resManager.GetString("ModelCode")
            IsModelCodeSearch = True
        ElseIf SearchCriteriaSettings.SearchUsing = "PARTNUMBER" Then
            LblModelCode.Text = resManager.GetString("PartNumber")
            IsModelCodeSearch = False
        End If
    End Sub

    ''' <summary>
    ''' Adds one DGVSelected row per linked accessory: cells 0, 1 and 2 take fields 0, 2 and 1, and
    ''' the row tag takes field 3, the key that SaveAccessoriesData compares.
    ''' </summary>
    Private Sub PopulateExistingAccessory(ByVal modelCodeID As Integer)

        ExistingAccessory = dataComponent.GetLinkAccessoryData(modelCodeID)
        For intIndex As Integer = 0 To ExistingAccessory.Rows.Count - 1
            Dim SelectedDataGridRow As New DataGridViewRow
            SelectedDataGridRow.Cells(0).Value = ExistingAccessory.Rows(intIndex)(0).ToString()
            SelectedDataGridRow.Tag = ExistingAccessory.Rows(intIndex)(3).ToString()
            SelectedDataGridRow.Cells(1).Value = ExistingAccessory.Rows(intIndex)(2).ToString()
            SelectedDataGridRow.Cells(2).Value = ExistingAccessory.Rows(intIndex)(1).ToString()
            DGVSelected.Rows.Add(SelectedDataGridRow)
        Next
    End Sub
    Private Sub LSCompType_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If ComboCompType.Items.Count = 0 Then
            Exit Sub
        End If

    End Sub

    ''' <summary>
    ''' Binds the search result table to DGVAll and prepares the columns: filter headers, unit-aware
    ''' header text, hidden ID columns, a minimum width of six units per header character and, when
    ''' the columns fit, a last column that fills the rest. An empty table shows a message and
    ''' leaves the grid without columns.
    ''' </summary>
    Private Sub PopulateCompList(ByVal tempTable As DataTable)

        Dim percentChange As Integer = 0

        DGVAll.Columns.Clear()
        If tempTable.Rows.Count = 0 Then
            MsgBox(resManager.GetString("SearchIsCompleteNoResultToDisplay") & Environment.NewLine & resManager.GetString("ChangeTheSearchCriteriaAndTryAgain"), MsgBoxStyle.OkOnly, Me.Text)

        Else
            Dim bs As System.Windows.Forms.BindingSource
            bs = New System.Windows.Forms.BindingSource(tempTable, Nothing)
            DGVAll.DataSource = bs

            Dim oUnitCategory As DataTable = MDataInterface.GetUnitCategory()


            ' The result table must contain ComponentTypeId; the column stays hidden, but
            ' ButAdd_Click reads it into the row tag.
            Dim ComponentTypeId As DataGridViewColumn = DGVAll.Columns("ComponentTypeId")
            ComponentTypeId.Visible = False

            Dim TotalWidth As Double = 0

            Dim SearchResultDoc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
            Dim oHyDrawUnits As New HyDrawCAD2024_Utility.HyDrawUnits(SearchResultDoc, False)

            Dim unitsDecimalSeparator As Units = oHyDrawUnits.Categories
            oHyDrawUnits = Nothing


            For Each col As DataGridViewColumn In DGVAll.Columns

                col.HeaderCell = New DataGridViewAutoFilterColumnHeaderCell(col.HeaderCell)

                col.HeaderText = GetPropertyDisplayname(col.Name, unitsDecimalSeparator, oUnitCategory)
                ' Blank display names fall back to the internal name in braces, e.g. '{Weight}'.
                If col.HeaderText.Trim = "" Then
                    col.HeaderText = "{" & col.Name & "}"
                End If

                ' Compares the header text, which equals the internal name when the lookup found
                ' no display name.
                If col.HeaderText.ToUpperInvariant().Equals("MODELCODEID") Then
                    col.Visible = False
                End If
                ' In part-number mode the model code column is hidden; ButAdd_Click still reads
                ' the model code from the hidden cell.
                If Me.IsModelCodeSearch = False Then
                    If col.Name.ToUpperInvariant().Equals("MODELCODE") Then
                        col.Visible = False
                    End If
                End If

                col.AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
                ' Example: 'Rated Flow' has 10 characters, so the column is at least 60 wide.
                If col.Width < col.HeaderText.Length * 6 Then
                    col.Width = col.HeaderText.Length * 6
                End If

                'If the column is not visible do not add to totalwidth
                If (col.Visible) Then
                    TotalWidth += col.Width
                End If

            Next

            ' Making the last visible column fill avoids empty space; ComponentTypeId is hidden,
            ' so when it is last, the column before it fills instead.
            If TotalWidth < DGVAll.Width Then
                If DGVAll.Columns(DGVAll.Columns.Count - 1).Name = "ComponentTypeId" Then
                    DGVAll.Columns(DGVAll.Columns.Count - 2).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                Else
                    DGVAll.Columns(DGVAll.Columns.Count - 1).MinimumWidth = DGVAll.Columns(DGVAll.Columns.Count - 1).HeaderCell.Size.Width + ChangeDimValueAccordingToDPI(22, Me)
                    DGVAll.Columns(DGVAll.Columns.Count - 1).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                End If
            End If
            DGVAll.ColumnHeadersDefaultCellStyle.WrapMode = DataGridViewTriState.[False]

        End If

    End Sub

    ''' <summary>
    ''' Looks up the display name and unit category of a property in the unit category table
    ''' (columns 2 and 1) and appends the drawing's primary unit in braces, e.g. 'Pressure {bar}'.
    ''' Properties missing from the table keep their internal name, category 0 gives the bare
    ''' display name, and any exception, such as a quote in the name breaking the Select filter,
    ''' yields '{name}'.
    ''' </summary>
    Public Function GetPropertyDisplayname(ByVal internalName As String, ByRef oUnits As Units, ByRef oUnitCategory As DataTable) As String
        Try
            Dim ColumnDisplayname As String
            Dim RowArray() As DataRow = oUnitCategory.Select("InternalName ='" & internalName & "'")
            If RowArray.Length = 0 Then
                Return internalName
            End If
            ColumnDisplayname = RowArray(0).Item(2)
            Dim UnitCategoryID As Integer = RowArray(0).Item(1)
            If UnitCategoryID = 0 Then
                Return ColumnDisplayname
            End If
            oHyDrawData = MDataInterface.GetHyDrawGentData()

            ' Holds the property's unit category ID as returned here; it must exist both in the
            ' data tables and in oUnits before a unit is appended.
            Dim ComponentTypeID As Integer = dataComponent.GetPropertyUnitCategoryID(internalName)
            Dim UnitTypeByInternalName As String
            Dim UnitNameDisplayed As String

            If ComponentTypeID > 0 Then
                If oHyDrawData.IsUnitCategoryExist(ComponentTypeID) Then
                    If oUnits.UnitCategoryExistByID(ComponentTypeID) Then
                        If CurrentDwgUnitType = Utilities.EnumUnitType.Imperial Then
                            UnitTypeByInternalName = oUnits.UnitCategory(ComponentTypeID).PrimaryUnitImperial
                        Else
                            UnitTypeByInternalName = oUnits.UnitCategory(ComponentTypeID).PrimaryUnitMetric
                        End If
                        UnitNameDisplayed = oHyDrawData.GetUnitDisplayName(UnitTypeByInternalName)
                        If UnitNameDisplayed.Trim <> String.Empty Then
                            Return ColumnDisplayname & " {" & UnitNameDisplayed & "}"
                        End If
                    End If
                End If
            End If

            Return ColumnDisplayname
        Catch
            Return "{" + internalName + "}"
        End Try
    End Function

    ''' <summary>
    ''' Variant that works only from the tables passed in: the display name and category come from
    ''' oUnitDetails and the unit from the ImperialUnit or MetricUnit column of oUnitCategory, so
    ''' the braces contain the unit's internal name rather than a display name.
    ''' </summary>
    Public Function GetPropertyDisplayname(ByVal internalName As String, ByVal UnitType As Utilities.EnumUnitType, ByVal oUnitCategory As DataTable, ByVal oUnitDetails As DataTable) As String
        'Get the propertydisplayname for the given property internalname 
        'First search in the oUnitDetails table for the UnitCategoryID that corresponds to the internal name 
        'Fetch the Displayname and UnitCategoryID corresponding to this INTERNAL NAME
        Dim ColumnDisplayname As String
        Dim RowArray() As DataRow = oUnitDetails.Select("InternalName ='" & internalName & "'")
        If RowArray.Length = 0 Then
            Return internalName
        End If
        ColumnDisplayname = RowArray(0).Item(2)
        Dim UnitCategoryID As Integer = RowArray(0).Item(1)


        'If the UnitCategoryID = 0 then return the ColumnDisPlayName
        If UnitCategoryID = 0 Then
            Return ColumnDisplayname
        End If

        'If the UnitCategory Exists then Find the PRIMARY UNIT corresponding to the specified UNITTYPE 
        If oUnitCategory.Rows.Count > 0 Then
            Dim RowArrayUC() As DataRow = oUnitCategory.Select("UnitCategoryID ='" & UnitCategoryID & "'")
            Dim PrimaryUnitInternalname As String
            If UnitType = Utilities.EnumUnitType.Imperial Then
                PrimaryUnitInternalname = RowArrayUC(0).Item("ImperialUnit")
            Else
                PrimaryUnitInternalname = RowArrayUC(0).Item("MetricUnit")
            End If

            Return ColumnDisplayname & " {" & PrimaryUnitInternalname & "}"

        End If

        Return ColumnDisplayname

    End Function

    ''' <summary>
    ''' Scales a 96-DPI design value by the horizontal DPI, e.g. 29 at 120 DPI gives 36.25; callers
    ''' that assign the result to integer properties get it rounded. With no control the value is
    ''' returned unchanged.
    ''' </summary>
    Public Shared Function ChangeDimValueAccordingToDPI(ByVal Value As Double, ByVal CurrentForm As Control) As Double
        Try
            If Not CurrentForm Is Nothing Then
                Dim g As Graphics = CurrentForm.CreateGraphics
                Dim xDimension As Double = g.DpiX / 96
                ChangeDimValueAccordingToDPI = Value * xDimension
                g.Dispose()
            Else
                Return Value
            End If

        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Copies the selected search result into DGVSelected, or raises its quantity by one when the
    ''' same accessory is already listed, up to a cap of 10.
    ''' </summary>
    Private Sub ButAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButAdd.Click


        If DGVAll.SelectedRows.Count > 0 Then
            Dim selectedComponentRow As DataGridViewRow
            selectedComponentRow = DGVAll.SelectedRows(0)
            ' Quantity is added before any other column, which makes it column 0;
            ' DGVSelected_CellValueChanged relies on that position.
            If DGVSelected IsNot Nothing AndAlso Not DGVSelected.Columns.Contains("Quantity") Then
                DGVSelected.Columns.Add("Quantity", "QTY")
                DGVSelected.Columns("Quantity").Frozen = True
                DGVSelected.Columns("Quantity").ReadOnly = False
            End If

            Dim componentColumn As DataGridViewColumn
            For Each componentColumn In DGVAll.Columns
                ' Columns are added only once per name, so later results from other types add just
                ' their new columns; hidden columns such as ComponentTypeId and, in part-number
                ' mode, ModelCode are not copied.
                If componentColumn.Visible And Not DGVSelected.Columns.Contains(componentColumn.Name) Then
                    Dim SelectedColumn As New DataGridViewColumn(componentColumn.CellTemplate)
                    SelectedColumn.HeaderText = componentColumn.HeaderText
                    SelectedColumn.Name = componentColumn.Name
                    DGVSelected.Columns.Add(SelectedColumn)

                End If
            Next

            'When all the rows are added, update the widths of the individual rows to fill up the width of the datagridview
            Dim TotalWidth As Double = 0
            Dim selectedColumn1 As DataGridViewColumn
            For Each selectedColumn1 In DGVSelected.Columns
                selectedColumn1.AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
                If selectedColumn1.Width < selectedColumn1.HeaderText.Length * 6 Then
                    selectedColumn1.Width = selectedColumn1.HeaderText.Length * 6
                End If


                TotalWidth += selectedColumn1.Width
            Next
            If TotalWidth < DGVSelected.Width Then
                If DGVSelected.Columns(DGVSelected.Columns.Count - 1).Name = "ComponentTypeId" Then
                    DGVSelected.Columns(DGVSelected.Columns.Count - 2).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill

                Else
                    DGVSelected.Columns(DGVSelected.Columns.Count - 1).MinimumWidth = DGVSelected.Columns(DGVSelected.Columns.Count - 1).HeaderCell.Size.Width
                    DGVSelected.Columns(DGVSelected.Columns.Count - 1).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                End If
            End If

            Dim selectdModelCode As String
            ' Read from DGVAll even when the ModelCode column is hidden.
            selectdModelCode = selectedComponentRow.Cells("ModelCode").Value

            Dim isModelCodeAddedAlready As Boolean = False
            If IsModelCodeSearch Then
                For Each dataGridRow As DataGridViewRow In DGVSelected.Rows
                    If dataGridRow.Cells("ModelCode").Value = selectdModelCode Then
                        ' A row already at 10 is refused; otherwise the quantity and its tag both
                        ' rise, the tag being the last accepted value that validation restores.
                        If dataGridRow.Cells("Quantity").Value >= 10 Then
                            MsgBox(resManager.GetString("QuantityCannotExceedTen"), MsgBoxStyle.OkOnly, Me.Text)
                            Exit Sub
                        End If

                        dataGridRow.Cells("Quantity").Value += 1
                        dataGridRow.Cells("Quantity").Tag += 1
                        isModelCodeAddedAlready = True
                        Exit For
                    End If
                Next
            Else
                For Each dataGridRow As DataGridViewRow In DGVSelected.Rows
                    ' In part-number mode the model code lives in the PartNumber cell's tag,
                    ' because the ModelCode column was not copied.
                    If dataGridRow.Cells("PartNumber").Tag Is Nothing Then
                        Continue For
                    End If
                    If dataGridRow.Cells("PartNumber").Tag = selectdModelCode Then
                        If dataGridRow.Cells("Quantity").Value >= 10 Then
                            MsgBox(resManager.GetString("QuantityCannotExceedTen"), MsgBoxStyle.OkOnly, Me.Text)
                            Exit Sub
                        End If

                        dataGridRow.Cells("Quantity").Value += 1
                        dataGridRow.Cells("Quantity").Tag += 1
                        isModelCodeAddedAlready = True
                        Exit For
                    End If
                Next
            End If


            If isModelCodeAddedAlready = False Then
                'Add the Selected row in the SelectedList if it is not already added 
                'The Data should be copied and added into the new datatable 
                Dim selectedRowIndex As Integer = DGVAll.SelectedRows(0).Index
                Dim dicSelectedRow As Dictionary(Of String, Object) = New Dictionary(Of String, Object)()
                Dim componentColumns As DataGridViewColumn
                For Each componentColumns In DGVAll.Columns
                    If componentColumns.Visible Then
                        ' Values are collected by column name because the two grids order their
                        ' columns differently.
                        dicSelectedRow.Add(componentColumns.Name, DGVAll.Rows(selectedRowIndex).Cells(componentColumns.Name).Value)
                    End If
                Next

                Dim newSelectedRowIndex As Integer = DGVSelected.Rows.Add()
                Dim selectedColumns As DataGridViewColumn
                For Each selectedColumns In DGVSelected.Columns
                    If selectedColumns.Name = "Quantity" Then
                        DGVSelected.Rows(newSelectedRowIndex).Cells("Quantity").Value = 1
                        DGVSelected.Rows(newSelectedRowIndex).Cells("Quantity").Tag = 1
                    Else
                        ' Every copied column is locked, so only Quantity stays editable.
                        selectedColumns.ReadOnly = True
                        If dicSelectedRow.ContainsKey(selectedColumns.Name) Then
                            DGVSelected.Rows(newSelectedRowIndex).Cells(selectedColumns.Name).Value = dicSelectedRow.Item(selectedColumns.Name)
                        Else
                            DGVSelected.Rows(newSelectedRowIndex).Cells(selectedColumns.Name).Value = ""
                        End If
                        If Me.IsModelCodeSearch = False Then
                            If selectedColumns.Name.ToUpperInvariant().Equals("PARTNUMBER") Then
                                DGVSelected.Rows(newSelectedRowIndex).Cells(selectedColumns.Name).Tag = selectdModelCode
                            End If
                        End If
                    End If
                Next

                ' The component type ID is kept on the row for SaveSymbolAccessoryXML, since its
                ' column is not shown.
                DGVSelected.Rows(newSelectedRowIndex).Tag = selectedComponentRow.Cells("ComponentTypeId").Value
            End If
            DGVSelected.ColumnHeadersDefaultCellStyle.WrapMode = DataGridViewTriState.[False]
        End If
        EnableControls()
    End Sub

    Private Sub LVComp_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        EnableControls()
    End Sub

    Private Sub LVSelComp_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        EnableControls()
    End Sub

    ''' <summary>
    ''' Removes only the one selected row; MultiSelect is off, so there is at most one.
    ''' </summary>
    Private Sub ButRemove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButRemove.Click
        If Not DGVSelected Is Nothing AndAlso DGVSelected.SelectedRows.Count > 0 Then

            DGVSelected.Rows.Remove(DGVSelected.SelectedRows(0))
        End If
    End Sub


    ''' <summary>
    ''' Add needs a selected result; OK needs at least one selected accessory in All mode or at
    ''' least one linked row in Linked mode; Remove needs a selected row in DGVSelected.
    ''' </summary>
    Private Sub EnableControls()
        If Not DGVAll Is Nothing AndAlso DGVAll.SelectedRows.Count = 0 Then
            ButAdd.Enabled = False
        Else
            ButAdd.Enabled = True
        End If
        If RBtnAll.Checked Then
            If Not DGVSelected Is Nothing AndAlso DGVSelected.Rows.Count = 0 Then
                ButSave.Enabled = False
            Else
                ButSave.Enabled = True
            End If
        Else
            If Not DGVSelected Is Nothing AndAlso DGVLinked.Rows.Count > 0 Then

                ButSave.Enabled = True
            Else
                ButSave.Enabled = False
            End If
        End If

        If Not DGVSelected Is Nothing AndAlso DGVSelected.SelectedRows.Count = 0 Then
            ButRemove.Enabled = False
        Else
            ButRemove.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Merges accessoriesData into DGVSelected by model code: a match raises that row's quantity by
    ''' one; otherwise a new row with quantity 1 and the component type in its tag is added.
    ''' </summary>
    Public Sub ReadSymbolAccessoryXML()

        If accessoriesData Is Nothing Then Exit Sub
        For index As Integer = 0 To accessoriesData.Count - 1
            Dim accessoryData As Accessory = accessoriesData(index)
            Dim isModelCodeAddedAlready As Boolean = False
            For count As Integer = 0 To DGVSelected.Rows.Count - 1
                If DGVSelected.Rows(count).Cells("ModelCode").Value = accessoryData.ModelData.Item("ModelCode").Value Then
                    DGVSelected.Rows(count).Cells("Quantity").Value += 1
                    isModelCodeAddedAlready = True
                    Exit For
                End If
            Next

            If isModelCodeAddedAlready = False Then
                Dim DGVRow As New DataGridViewRow
                DGVRow.Cells("ModelCode").Value = accessoryData.ModelData.Item("ModelCode").Value
                DGVRow.Cells("Manufacturer").Value = accessoryData.ModelData.Item("Manufacturer").Value
                DGVRow.Cells("Description").Value = accessoryData.ModelData.Item("Description").Value
                DGVRow.Cells("Quantity").Value = 1
                DGVRow.Tag = accessoryData.ComponentType
                DGVSelected.Rows.Add(DGVRow)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Turns DGVSelected into accessoriesData. For the local library each row becomes Quantity
    ''' separate Accessory objects built from the model's properties and linked files; for OEM the
    ''' model codes and quantities go to the service in one call. The list is sorted and replaces
    ''' accessoriesData only when it is not empty.
    ''' </summary>
    Private Sub SaveSymbolAccessoryXML()
        Dim newIndex As Integer
        Dim accModelCode As String
        Dim OldPropSpec As PropertySpec
        Dim OldModelData As ModelData
        Dim ModelProp As Properties
        Dim accessoriesData As New Accessories
        newIndex = 0
        If rbLocalComponentData.Checked Then
            For index As Integer = 0 To DGVSelected.Rows.Count - 1
                If IsModelCodeSearch Then
                    accModelCode = DGVSelected.Rows(index).Cells("ModelCode").Value
                Else
                    accModelCode = DGVSelected.Rows(index).Cells("PartNumber").Tag
                End If
                ' Row tag set by ButAdd_Click.
                Dim ComponentTypeID As Integer = DGVSelected.Rows(index).Tag
                Dim compType As String = dataComponent.GetCompTypeFromCompTypeID(ComponentTypeID)
                Dim componentCode As String = dataComponent.GetComponentCodeFromComponentType(compType)
                'Each entry in the DGVSelected datagridview represents one or more than one such accessory
                'If the number of such accessory is greater than one then repeat the entry accordingly
                ModelProp = dataComponent.GetModelProperties(accModelCode, CurrentDwgUnitType)

                OldModelData = New ModelData
                For i = 0 To ModelProp.Count - 1
                    OldPropSpec = ModelProp.Item(i)
                    If OldPropSpec.Datatype = PropertySpec.EnumDataType.SelectList Then
                        ' Lookup-numeric properties are flagged to show their value list.
                        OldPropSpec.ShowList = True
                    End If
                    OldModelData.AddProperty(OldPropSpec)
                Next
                Dim linkedata As LinkedData = GetDataLinkedToModel(OldModelData.Item("ModelCode").Value)
                ' Example: rows with quantities 2 and 1 give three accessories named AccessoryID0,
                ' AccessoryID1 and AccessoryID2, since newIndex runs across all rows; the copies
                ' made from one row share its ModelData and LinkedData objects, and each carries
                ' the row's quantity.
                For i As Integer = 0 To (DGVSelected.Rows(index).Cells("Quantity").Value - 1)
                    Dim OldAccessory As New Accessory
                    newIndex += 1
                    OldAccessory.Application = strApplication
                    OldAccessory.ComponentType = compType
                    OldAccessory.ComponentCode = componentCode
                    OldAccessory.ModelData = OldModelData
                    OldAccessory.LinkedData = linkedata
                    OldAccessory.NameID = "AccessoryID" & (newIndex - 1)
                    OldAccessory.Quantity.Value = DGVSelected.Rows(index).Cells("Quantity").Value
                    accessoriesData.Add(OldAccessory, False)
                Next

            Next
        ElseIf RbtOEM.Checked Then
            Dim OEMSelectedItems As New Dictionary(Of String, Integer)
            For index As Integer = 0 To DGVSelected.Rows.Count - 1
                If IsModelCodeSearch Then
                    accModelCode = DGVSelected.Rows(index).Cells("ModelCode").Value
                Else
                    accModelCode = DGVSelected.Rows(index).Cells("PartNumber").Tag
                End If

                ' Dictionary.Add throws on a repeated model code; ButAdd_Click keeps one row per
                ' model code, so this holds.
                OEMSelectedItems.Add(accModelCode, DGVSelected.Rows(index).Cells("Quantity").Value)
            Next

            accessoriesData = hydrawOEMService.GetCompdataAsAccessoryData(OEMLibList.GetOEMDatabaseName(OEMManufacturerCombobox.SelectedIndex), OEMManufacturerCombobox.Text, OEMSelectedItems, CurrentDwgUnitType)
        End If

        If Not accessoriesData Is Nothing AndAlso accessoriesData.Count > 0 Then
            accessoriesData.Sort(False)
            Me.accessoriesData = accessoriesData
        End If
    End Sub
    ''' <summary>
    ''' Collects the linked documents and linked geometries of a model into one LinkedData. Each
    ''' source row gives a file name (column 1), a description (column 2) and a folder path made of
    ''' location (column 4), a backslash and name (column 3); e.g. 'Docs' and 'a.pdf' give
    ''' 'Docs\a.pdf'. Returns Nothing when there is no data connection.
    ''' </summary>
    Private Function GetDataLinkedToModel(ByVal ModelCode As String) As LinkedData
        'Function which returns the linkedDocumnets and linkedGeometries of the selected modelcode 
        'as a single data structure
        Dim oLinkeddata As New LinkedData
        If dataComponent Is Nothing Then Return Nothing

        Dim modelCodeID As Integer = dataComponent.getModelCodeIDbyModelCode(ModelCode)
        'Read the linkedDocuments for the current modelcode 
        Dim tempTable As DataTable = dataComponent.GetLinkDocs(modelCodeID)
        'Populate the Datastructure from the Datatable 
        If Not tempTable Is Nothing Then
            If tempTable.Rows.Count > 0 Then
                Dim LinkedDoc As New LinkedDocuments
                Dim aLinkedDocument As LinkedDocument

                For i As Integer = 0 To tempTable.Rows.Count - 1
                    aLinkedDocument = New LinkedDocument
                    aLinkedDocument.FileName = tempTable.Rows(i).Item(1)
                    aLinkedDocument.Description = tempTable.Rows(i).Item(2)
                    Dim DocumentName As String = tempTable.Rows(i).Item(3)
                    Dim DocumentLocation As String = tempTable.Rows(i).Item(4)
                    aLinkedDocument.FolderPath = DocumentLocation & "\" & DocumentName
                    LinkedDoc.Add(aLinkedDocument)
                    ' A list is assigned only when rows exist, so a model without documents keeps
                    ' LinkedData's default for that list.
                    oLinkeddata.LinkedDocuments = LinkedDoc
                Next
            End If
        End If

        'Read the linkedGeometries for the current modelcode 
        Dim oGeomData As New GeometryData
        tempTable = oGeomData.GetLinkDataByModelCodeID(modelCodeID)
        'Populate the Datastructure from the Datatable 
        If Not tempTable Is Nothing Then
            If tempTable.Rows.Count > 0 Then
                Dim LinkedGeom As New LinkedDocuments
                Dim aLinkedGeom As LinkedDocument

                For i As Integer = 0 To tempTable.Rows.Count - 1
                    aLinkedGeom = New LinkedDocument
                    aLinkedGeom.FileName = tempTable.Rows(i).Item(1)
                    aLinkedGeom.Description = tempTable.Rows(i).Item(2)
                    Dim GeomName As String = tempTable.Rows(i).Item(3)
                    Dim GeomLocation As String = tempTable.Rows(i).Item(4)
                    aLinkedGeom.FolderPath = GeomLocation & "\" & GeomName
                    LinkedGeom.Add(aLinkedGeom)
                    oLinkeddata.LinkedGeometries = LinkedGeom
                Next
            End If
        End If
        oGeomData.Dispose()
        oGeomData = Nothing
        Return oLinkeddata

    End Function

    ''' <summary>
    ''' Clearing propertyTable makes ReadPropertyTable reload for the new type.
    ''' </summary>
    Private Sub ComboCompType_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboCompType.SelectedIndexChanged
        If ComboCompType.Items.Count = 0 Then
            Exit Sub
        End If
        UpdateDesignSearchCriteria()

        propertyTable = Nothing
    End Sub
    ''' <summary>
    ''' Called on an existing instance but runs a fresh FAccessory. It configures that instance with
    ''' the application, units, data connection and current accessories, shows it modally over the
    ''' AutoCAD window, and on OK removes the deleted accessories from Accesories and appends the
    ''' new ones. Returns False on cancel, leaving Accesories untouched.
    ''' </summary>
    Public Function SelectComponent(ByRef Accesories As Accessories, Optional ByVal oModelCode As String = "", Optional ByVal applicationType As String = "", Optional ByVal UnitType As Utilities.EnumUnitType = Nothing, Optional ByRef NewAccessories As Accessories = Nothing, Optional ByVal OEMName As String = "") As Boolean

        Using FAcc As New FAccessory
            FAcc.drawingCalled = True
            Dim oData As New HyDrawGenData
            FAcc.appID = oData.GetApplicationID(applicationType)
            FAcc.CurrentDwgUnitType = UnitType
            FAcc.dataComponent = New ComponentData
            FAcc.strApplication = applicationType
            oData.Dispose()
            FAcc.oldAccessories = Accesories
            oData = Nothing

            If OEMName IsNot "" Then
                FAcc.OEMName = OEMName
                ' Saving OEMCertified makes the new dialog's Load select the OEM library.
                My.Settings.OEMCertified = True
                My.Settings.Save()
                FAcc.rbLocalComponentData.Checked = False

            End If
            FAcc.modelCodeSel = oModelCode
            FAcc.isLinkedAccessory = CheckLinkedAccessories(oModelCode, FAcc.dataComponent, FAcc.oAccessoryTable)
            Autodesk.AutoCAD.Internal.Utils.EnableFloatingWindows(True)
            If Autodesk.AutoCAD.ApplicationServices.Application.ShowModalDialog(Autodesk.AutoCAD.ApplicationServices.Core.Application.MainWindow.Handle, FAcc) = Windows.Forms.DialogResult.OK Then
                Autodesk.AutoCAD.Internal.Utils.EnableFloatingWindows(True)
                If Not FAcc.oDeletedAccessory Is Nothing Then

                    'Remove all the accessory which have been deleted by the user from the currently displayed list. 
                    'In order to do this compare the list of Deleted Accessories with ModelCodes of Accessories in the Accessories List.
                    'netry does not matter but quantity matters
                    For i As Integer = Accesories.Count - 1 To 0 Step -1
                        ' Iterates from the end so that removing an item does not skip the next one;
                        ' every accessory whose model code is a key of the deleted collection is
                        ' removed, whatever its quantity.
                        If FAcc.oDeletedAccessory.Contains(Accesories(i).ModelData.Item("ModelCode").Value.ToString) Then
                            Accesories.RemoveItem(Accesories(i))
                        End If
                    Next
                End If
                Dim index As Integer = 0

                For Each newAccessory As Accessory In FAcc.accessoriesData

                    ' IDs continue from the current count: with three accessories left, two new ones
                    ' become AccessoryID3 and AccessoryID4.
                    newAccessory.NameID = "AccessoryID" & Accesories.Count
                    Accesories.Add(newAccessory, False)
                    index += 1
                Next
                FAcc.oNewAccessory = FAcc.accessoriesData
                NewAccessories = FAcc.accessoriesData
                ' Copied to this instance so that GetDeletedAccessories on the caller returns it.
                Me.oDeletedAccessory = FAcc.oDeletedAccessory
                Return True
            Else
                Return False
            End If
        End Using
    End Function

    Private Sub ButtSearch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtSearch.Click
        SerachResult()
    End Sub

    ''' <summary>
    ''' Collects the criteria from the dynamic controls, stopping on invalid numeric input, then
    ''' queries the active library and shows the results. The local path converts the entered values
    ''' to stored units before the query and converts the results back to drawing units afterwards;
    ''' an exception shows its message and clears the previous results.
    ''' </summary>
    Private Sub SerachResult()
        Dim searchModelCode As String = String.Empty
        Dim oConditionList() As String
        Dim oValueList() As String
        Dim AccessoryModelCode As String = txtModelCode.Text
        Dim selectedComponentType As String = ComboCompType.SelectedItem
        If Not UpdateSearchCriteria(oValueList, oConditionList) Then Return

        Dim tempTable As DataTable
        Dim listManufacturer() As String
        Try
            If rbLocalComponentData.Checked Then
                If AccessoryModelCode <> String.Empty Then
                    searchModelCode = AccessoryModelCode
                End If
                Dim selectedManufacturer As String = CombManufacturer.Text
                ' With 'All', every listed manufacturer is searched; items 1..n go to slots
                ' 0..n-1, e.g. All, A, B gives {A, B}, which relies on 'All' being item 0.
                If selectedManufacturer = resManager.GetString("All") Then
                    For index As Integer = 0 To CombManufacturer.Items.Count - 1
                        If CombManufacturer.Items(index) <> resManager.GetString("All") Then
                            ReDim Preserve listManufacturer(index - 1)
                            listManufacturer(index - 1) = CombManufacturer.Items(index).ToString()
                        End If
                    Next
                Else
                    ' Otherwise the checked names arrive joined by ';', the ValueSeparator set on
                    ' the control.
                    listManufacturer = selectedManufacturer.Split(New Char() {";"c})
                End If

                Dim compTypeId As Integer = dataComponent.GetCompTypeIDFromCompType(selectedComponentType, appID)
                GetConvertedValue(dataComponent, oValueList)
                tempTable = dataComponent.GetAccessories(compTypeId, listManufacturer, searchModelCode, oValueList, appID, CurrentDwgUnitType, oConditionList, ChkCompAsAcc.Checked, IsModelCodeSearch)

                If Not tempTable Is Nothing Then
                    Call ChangeTableValuesToCurrentUnit(tempTable, CurrentDwgUnitType, Nothing)
                End If
            ElseIf RbtOEM.Checked Then
                If AccessoryModelCode <> String.Empty Then
                    searchModelCode = AccessoryModelCode
                End If
                ' The OEM service receives the drawing's units, and the returned table is
                ' converted with the same units.
                Dim dicDrawingUnits As Dictionary(Of String, String) = GetCurrentDrawingUnitsCollectionForOEMServer(CurrentDwgUnitType)

                tempTable = hydrawOEMService.GetAccessories(OEMLibList.GetOEMDatabaseName(OEMManufacturerCombobox.SelectedIndex), ComboCompType.SelectedItem.ToString(), searchModelCode, oValueList, OEMApplicationID, oConditionList, ChkCompAsAcc.Checked, IsModelCodeSearch, dicDrawingUnits)

                If Not tempTable Is Nothing Then
                    ChangeTableValuesToCurrentUnitForFPT(tempTable, CurrentDwgUnitType, Nothing, dicDrawingUnits)
                End If

            End If

            PopulateCompList(tempTable)
        Catch ex As Exception
            DGVAll.Columns.Clear()
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, Me.Text)
        End Try
    End Sub
    ''' <summary>
    ''' Fills three criteria slots per property (internal name, value or lower bound, upper bound)
    ''' plus one condition. A text box with a range turns a value into a band, e.g. 100 with 10%
    ''' gives 90 and 110; without a range the upper slot stays Nothing. Combo boxes give their text
    ''' with '='. Returns False after a message when a numeric property has non-numeric text.
    ''' </summary>
    Private Function UpdateSearchCriteria(ByRef SearchCriteria() As String, ByRef SearchCondition() As String) As Boolean
        'Search Criteria will have 3 entries corresponding with each property that has been added in the PanelFirstSearchProperty
        '1. PropertyInternalName (stored in the Label.Tag)
        '2. Entered value of search value
        '3. Entered Max value of search value. This is populated based on the range entered by the user.
        '   There are two default properties which should not be included here, if SearchBy field is Model Code
        'SearchCondition => Entered Condition of the search parameter Corresponds to SearchCriteria (PropertyInternalName)

        ReDim SearchCriteria(PopulatedPropertyCount * 3 - 1)
        ReDim SearchCondition(PopulatedPropertyCount - 1)
        Dim Searchpercentage As Double
        Dim SearchValue As Double
        Dim SearchMaxValue As Double

        Dim SearchCriteriaIndex As Integer = 0
        With PanelFirstSearchProperty.Controls
            For Index As Integer = 0 To PopulatedPropertyCount - 1
                ' Controls were named from Index 2, hence the offset.
                Dim txt() As Control = .Find("txtDesignProp" & Index + 2, True)
                Dim Combo() As Control = .Find("txtDesignProp" & Index + 2 & "Comb", True)
                Dim lbl() As Control = .Find("lblDesignProp" & Index + 2, True)


                SearchCriteria(SearchCriteriaIndex) = lbl(0).Tag.ToString

                If txt.Length = 1 Then
                    Dim TextTag() As String = txt(0).Tag.ToString.Split("@")

                    SearchCondition(Index) = TextTag(0)
                    ' An empty or unparsable range gives 0, which disables the band.
                    Searchpercentage = DoubleFromString(TextTag(1))


                    If dataComponent.IsNumericProperty(SearchCriteria(SearchCriteriaIndex)) Then
                        If txt(0).Text.Trim <> String.Empty Then
                            If IsNumeric(txt(0).Text) = False Then
                                Dim PropertyDisplayname As String = dataComponent.GetPropertyDisplayname(SearchCriteria(SearchCriteriaIndex))
                                MsgBox(resManager.GetString("Invalid") & " " & PropertyDisplayname & " " & resManager.GetString("ValueShouldBeNumeric"), MsgBoxStyle.OkOnly, resManager.GetString("SelectFromLibrary"))

                                txt(0).Focus()
                                Return False
                            End If
                        End If
                    End If


                    SearchCriteria(SearchCriteriaIndex + 1) = txt(0).Text
                    SearchValue = DoubleFromString(SearchCriteria(SearchCriteriaIndex + 1))
                    ' Bands are built only for positive values, so 0 or a negative entry is
                    ' searched as entered.
                    If Searchpercentage > 0 And SearchValue > 0 Then
                        SearchMaxValue = Math.Round((SearchValue * Searchpercentage) / 100, 4)
                        SearchCriteria(SearchCriteriaIndex + 1) = SearchValue - SearchMaxValue
                        SearchCriteria(SearchCriteriaIndex + 2) = SearchValue + SearchMaxValue
                    End If
                ElseIf Combo.Length = 1 Then
                    SearchCriteria(SearchCriteriaIndex + 1) = Combo(0).Text
                    SearchCondition(Index) = "="
                End If
                SearchCriteriaIndex += 3
            Next
        End With
        Return True
    End Function
    ''' <summary>
    ''' Parses with the current culture; text that does not parse gives 0.
    ''' </summary>
    Private Function DoubleFromString(ByVal Value As String) As Double
        Dim oVal As Double
        Double.TryParse(Value, oVal)
        Return oVal
    End Function

    ''' <summary>
    ''' Walks the criteria three slots at a time and clears 'Any' entries. For properties with a
    ''' unit category it converts the value and the upper bound, using the unit ID of the property's
    ''' displayed unit and the unit ID of the primary unit for the drawing's unit type.
    ''' Non-dimensional and empty values pass through unchanged.
    ''' </summary>
    Private Sub GetConvertedValue(ByVal DataObject As Object, ByRef SearchCriteria() As String)
        'The user will enter information in the currently set unittype .... The DB will have the information 
        'always in METRIC units ..... 
        'So the Entered search parameters needs to be converted to Metric before the search can be made
        'Get the current UnitType 
        'Get the INTERNAL NAME of the PROPERTY for every entry 
        'Get the corresponding Data type of the Property (whether it is a numeric unit or boolean or presets)
        'For non-dimensional value the value does not change 
        'For dimensional value the value is converted to metric value using the function in HyDrawCAd_utilities
        Dim propertyname As String
        Dim propertyValue As String
        Dim propertyMaxValue As String

        Dim oHyDrawData As New HyDrawGenData
        Dim OaxaDoc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim oHyDrawUnits As New HyDrawCAD2024_Utility.HyDrawUnits(OaxaDoc, False)

        For cnt As Integer = 0 To SearchCriteria.Length - 1 Step 3

            'Assign the current PropertyName to propertyname variable 
            propertyname = SearchCriteria(cnt)
            ' 'Any' from a combo means no restriction, so it is sent as an empty string.
            If SearchCriteria(cnt + 1) = resManager.GetString("Any") Then
                SearchCriteria(cnt + 1) = ""
            End If
            If SearchCriteria(cnt + 2) = resManager.GetString("Any") Then
                SearchCriteria(cnt + 2) = ""
            End If

            propertyValue = SearchCriteria(cnt + 1)
            propertyMaxValue = SearchCriteria(cnt + 2)

            'If the property value is already Blank then don't convert the value ....the value stays at ""
            If propertyValue <> "" Then

                'Get the Unit Category ID for the current property name 
                Dim UnitCategoryID As Integer
                Dim UnitNameDisplayed As String
                Dim CurrentDwgUnitTypeLocatl As Utilities.EnumUnitType = oHyDrawData.GetCurrentDataUnitType()
                Dim currenyUnitValueMetric As String = String.Empty
                Dim UnitTypeByInternalName As String = String.Empty
                Dim propertyValueOld As String = propertyValue
                Dim propertMaxValueOld = propertyMaxValue
                ' Called late-bound; the object passed in must expose GetPropertyUnits and
                ' GetPropertyUnitCategoryID.
                UnitNameDisplayed = DataObject.GetPropertyUnits(propertyname, CurrentDwgUnitTypeLocatl)

                UnitCategoryID = DataObject.GetPropertyUnitCategoryID(propertyname)
                If UnitCategoryID > 0 Then
                    If CurrentDwgUnitType = Utilities.EnumUnitType.Imperial Then
                        UnitTypeByInternalName = oHyDrawUnits.Categories.UnitCategory(UnitCategoryID).PrimaryUnitImperial
                    Else
                        UnitTypeByInternalName = oHyDrawUnits.Categories.UnitCategory(UnitCategoryID).PrimaryUnitMetric
                    End If

                    Dim UnitValueMetric As Integer
                    UnitValueMetric = oHyDrawData.GetUnitIDByInternalName(UnitTypeByInternalName)

                    Dim currentUnit As Integer = oHyDrawData.GetUnitID(UnitNameDisplayed)
                    Dim ConvertedValue As String = oHyDrawData.GetConvertedValue(propertyValue, UnitValueMetric, currentUnit)

                    SearchCriteria(cnt + 1) = ConvertedValue
                    ' The upper slot is Nothing when no range band was built.
                    If Not propertyMaxValue Is Nothing Then
                        If propertyMaxValue <> "" Then

                            Dim ConvertedMaxValue As String = oHyDrawData.GetConvertedValue(propertyMaxValue, UnitValueMetric, currentUnit)
                            SearchCriteria(cnt + 2) = ConvertedMaxValue
                        End If
                    End If


                End If

            End If


        Next
        oHyDrawData.Dispose()
        oHyDrawData = Nothing
        oHyDrawUnits = Nothing
    End Sub

    Private Sub txtModelCode_GotFocus(sender As Object, e As EventArgs)
        txtModelCode.SelectAll()
    End Sub

    ''' <summary>
    ''' Grid header and row heights are scaled for DPI after the designer layout; resManager must
    ''' already be set.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        Me.DGVAll.ColumnHeadersHeight = ChangeDimValueAccordingToDPI(23, Me)
        Me.DGVAll.RowTemplate.Height = ChangeDimValueAccordingToDPI(22, Me)
        Me.DGVSelected.ColumnHeadersHeight = ChangeDimValueAccordingToDPI(23, Me)
        Me.DGVSelected.RowTemplate.Height = ChangeDimValueAccordingToDPI(22, Me)
        ' Add any initialization after the InitializeComponent() call.
        resManager.UpdateFromResourceFile(Me.Controls, Me.Text)
    End Sub

    ''' <summary>
    ''' Caches the property table of the selected type; the shared accessory/component property set
    ''' is used for the 'all types' entry, and nothing is loaded while the type text is empty.
    ''' </summary>
    Private Sub ReadPropertyTable()
        If propertyTable Is Nothing Then
            Dim compTypeId As Integer = 0
            If Me.ComboCompType.Text <> String.Empty Then
                If ComboCompType.Text = resManager.GetString("AllComponentTypes") Then
                    propertyTable = dataComponent.GetCompAccesCommonProperty(appID, CurrentDwgUnitType)
                Else
                    compTypeId = dataComponent.GetCompTypeIDFromCompType(Me.ComboCompType.Text, appID)
                    propertyTable = dataComponent.GetCompCustProperty(compTypeId, CurrentDwgUnitType)
                End If
            End If


        End If
    End Sub
#End Region

    Private Sub FAccessory_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        HyDrawCAD2024_Utility.CUtility.GetFormLocationAsPerScreen(Me)
    End Sub

    ''' <summary>
    ''' Shows the linked grid and hides the search panel; the two radios are exclusive, so only the
    ''' handler of the newly checked one does any work.
    ''' </summary>
    Private Sub RbtnAccessories_CheckedChanged(sender As Object, e As EventArgs) Handles RbtnLinked.CheckedChanged
        If RbtnLinked.Checked Then

            PanelAllAccessories.Visible = False
            PanelLinkedAcc.Visible = True

            GrpDescription.Caption = resManager.GetString("LinkedAccessories")
            PanelLinkedAcc.Dock = DockStyle.Fill
            EnableControls()
        End If
    End Sub

    Private Sub RBtnComponents_CheckedChanged(sender As Object, e As EventArgs) Handles RBtnAll.CheckedChanged
        If RBtnAll.Checked Then

            PanelAllAccessories.Visible = True
            PanelLinkedAcc.Visible = False
            GrpDescription.Caption = resManager.GetString("SearchCriteria")
            PanelAllAccessories.Dock = DockStyle.Fill
            EnableControls()
        End If
    End Sub

    ''' <summary>
    ''' Removes the dynamic property controls, clears the model code and selects the first type;
    ''' that selection rebuilds the property controls only when the index actually changes, because
    ''' SelectedIndexChanged does not fire otherwise.
    ''' </summary>
    Private Sub ButtnClear_Click(sender As Object, e As EventArgs) Handles ButtnClear.Click
        ResetComponentControls()
        txtModelCode.Clear()

        If rbLocalComponentData.Checked Then
            ' Item 0 is the 'All' entry added by PopulateManufacturer.
            CombManufacturer.SetItemCheckState(0, CheckState.Checked)
            CombManufacturer.Text = resManager.GetString("All")
            ComboCompType.SelectedIndex = 0
        End If
        If Not ComboCompType Is Nothing AndAlso ComboCompType.Items.Count > 0 Then
            ComboCompType.SelectedIndex = 0
        End If
    End Sub

    ' Here the changes from the OEM Plugin starts

    Private Function FilterCompListFromService(ByVal AllCompData As DataTable, ByRef FilterOnlyAccesories As Boolean) As DataTable
        Dim filterCompType As New DataTable()

        Dim lang As String = resManager.GetCurrentCulture().ToString()

        Try
            If AllCompData Is Nothing OrElse AllCompData.Rows.Count = 0 Then
                Return filterCompType
            End If

            ' Accessory types are those without a symbol (HasSymbol = 0) and component types those
            ' with one; subsystems and other applications are excluded. CopyToDataTable throws
            ' when nothing matches, and that case becomes an empty table.
            If FilterOnlyAccesories Then
                Try
                    filterCompType = AllCompData.Select("ApplicationID=" & OEMApplicationID & " And HasSymbol = 0 AND IsSubSystems=0").CopyToDataTable()
                Catch
                    Return New DataTable
                End Try
            Else
                Try
                    filterCompType = AllCompData.Select("ApplicationID=" & OEMApplicationID & " And HasSymbol <> 0 AND IsSubSystems=0").CopyToDataTable()
                Catch
                    Return New DataTable
                End Try
            End If

        Catch
        End Try

        Return filterCompType
    End Function

    ''' <summary>
    ''' Fills the type list for accessories or components from the local library or the OEM cache,
    ''' always with an 'all' entry first, and stores the choice in the settings. Selecting index 0
    ''' at the end fires ComboCompType_SelectedIndexChanged, which rebuilds the search controls.
    ''' </summary>
    Private Sub PopulateComponentTypes(ByVal IsAccessory As Boolean)
        Dim compType As DataTable = New DataTable()

        Dim lang As String = resManager.GetCurrentCulture().ToString()
        ComboCompType.Items.Clear()
        If IsAccessory Then
            If RbtOEM.Checked Then
                ' The OEM type table is fetched only when the shared cache is empty.
                If (OEMSelectedCompTypes Is Nothing) OrElse (OEMSelectedCompTypes.Rows.Count = 0) Then
                    OEMSelectedCompTypes = hydrawOEMService.GetComponentTypeTableOEM(OEMLibList.GetOEMDatabaseName(OEMManufacturerCombobox.SelectedIndex))
                End If
                If Not compType Is Nothing Then
                    compType = FilterCompListFromService(OEMSelectedCompTypes, IsAccessory)
                End If
            Else
                compType = dataComponent.GetComponentTypeAcce(appID)
            End If

            ComboCompType.Items.Add(resManager.GetString("AllAccessoryTypes"))
        Else

            If RbtOEM.Checked Then
                If (OEMSelectedCompTypes Is Nothing) OrElse (OEMSelectedCompTypes.Rows.Count = 0) Then
                    OEMSelectedCompTypes = hydrawOEMService.GetComponentTypeTableOEM(OEMLibList.GetOEMDatabaseName(OEMManufacturerCombobox.SelectedIndex))
                End If
                compType = FilterCompListFromService(OEMSelectedCompTypes, IsAccessory)
            Else
                compType = dataComponent.GetComponentTypesWithSymbol(appID, False)
            End If

            ComboCompType.Items.Add(resManager.GetString("AllComponentTypes"))
        End If

        For i As Integer = 0 To compType.Rows.Count - 1
            ' For Italian culture the ComponentType_IT column is used when the table has it.
            If lang.Equals("it-IT") Then
                If compType.Columns.Contains("ComponentType_IT") = True Then
                    ComboCompType.Items.Add(compType.Rows(i).Item("ComponentType_IT"))
                Else
                    ComboCompType.Items.Add((compType.Rows(i).Item("ComponentType")))
                End If
            Else
                ComboCompType.Items.Add((compType.Rows(i).Item("ComponentType")))
            End If

        Next

        ComboCompType.SelectedIndex = 0

        compType.Dispose()

        compType = Nothing

        My.Settings.SearchAccessories = IsAccessory
        My.Settings.Save()
    End Sub

    ''' <summary>
    ''' Switches between component and accessory types, then clears the property controls and the
    ''' result columns so that no stale results remain.
    ''' </summary>
    Private Sub ChkCompAsAcc_CheckedChanged(sender As Object, e As EventArgs) Handles ChkCompAsAcc.CheckedChanged
        If (ChkCompAsAcc.Checked = True) Then
            LblType.Text = resManager.GetString("ComponentType")
            PopulateComponentTypes(False)
            ResetComponentControls()
            DGVAll.Columns.Clear()

        Else
            LblType.Text = resManager.GetString("AccessoryType")
            PopulateComponentTypes(True)
            ResetComponentControls()
            DGVAll.Columns.Clear()
        End If
    End Sub

    Private Sub DGVAll_SelectionChanged(sender As Object, e As EventArgs) Handles DGVAll.SelectionChanged
        If DGVAll.SelectedRows.Count > 0 Then
            ButAdd.Enabled = True
        Else
            ButAdd.Enabled = False
        End If
    End Sub

    Private Sub DGVSelected_SelectionChanged(sender As Object, e As EventArgs) Handles DGVSelected.SelectionChanged
        If Not DGVSelected Is Nothing AndAlso DGVSelected.SelectedRows.Count > 0 Then
            ButRemove.Enabled = True
        Else
            ButRemove.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Builds DGVLinked: a check box column, a read-only quantity column and one read-only column
    ''' per property common to the linked accessories, then one row per linked accessory. Included,
    ''' ModelCode and Quantity are shown first and frozen. A row starts checked when the caller
    ''' already holds at least as many accessories with that model code as the linked quantity.
    ''' </summary>
    Private Sub PopulateLinkedCompList(ByVal tempTable As DataTable)

        DGVLinked.Columns.Clear()
        DGVLinked.ColumnHeadersVisible = True

        Dim InternalName As String = String.Empty


        Dim oPropertyTable As DataTable = dataComponent.GetAccesCommonProperties(tempTable)

        Dim includedColumn As New DataGridViewCheckBoxColumn

        With includedColumn
            .HeaderText = ""
            .Name = "Included"
            .AutoSizeMode = DataGridViewAutoSizeColumnMode.DisplayedCells
            .FlatStyle = FlatStyle.Standard
            .CellTemplate = New DataGridViewCheckBoxCell()
            .ReadOnly = False
        End With

        DGVLinked.Columns.Add(includedColumn)
        DGVLinked.Columns("Included").MinimumWidth = 10
        DGVLinked.Columns("Included").Width = 60

        DGVLinked.Columns("Included").DisplayIndex = 0


        Dim lindex As Integer = DGVLinked.Columns.Add("Quantity", "QTY")
        DGVLinked.Columns("Quantity").ReadOnly = True
        DGVLinked.Columns("Quantity").MinimumWidth = 2
        DGVLinked.Columns("Quantity").Width = 60
        DGVLinked.Columns("Quantity").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight

        For i As Integer = 0 To oPropertyTable.Rows.Count - 1
            If (DGVLinked.Columns.Contains(oPropertyTable.Rows(i).Item("InternalName")) = False) Then
                lindex = DGVLinked.Columns.Add(oPropertyTable.Rows(i).Item("InternalName"), oPropertyTable.Rows(i).Item("DisplayName"))

                If (dataComponent.IsNumericProperty(oPropertyTable.Rows(i).Item("InternalName")) = True) Then
                    DGVLinked.Columns(lindex).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                Else
                    DGVLinked.Columns(lindex).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
                End If


            End If
            DGVLinked.Columns(lindex).ReadOnly = True
            DGVLinked.Columns(lindex).MinimumWidth = 2


            If (oPropertyTable.Rows(i).Item("InternalName") = "ModelCode") Then
                DGVLinked.Columns(lindex).Width = 100

            ElseIf (oPropertyTable.Rows(i).Item("InternalName") = "Description") Then
                DGVLinked.Columns(lindex).Width = 100
            ElseIf (oPropertyTable.Rows(i).Item("InternalName") = "Manufacturer") Then
                ' Manufacturer moves to display position 4.
                DGVLinked.Columns(lindex).DisplayIndex = 4
                DGVLinked.Columns(lindex).Width = 100
            Else
                DGVLinked.Columns(lindex).Width = 90
            End If
        Next

        ' Display order is set once all columns exist, since earlier DisplayIndex values shift as
        ' further columns are added.
        DGVLinked.Columns("Included").DisplayIndex = 0
        DGVLinked.Columns("ModelCode").DisplayIndex = 1
        DGVLinked.Columns("Quantity").DisplayIndex = 2
        DGVLinked.Columns("Quantity").Frozen = True
        DGVLinked.Columns("Included").Frozen = True
        DGVLinked.Columns("ModelCode").Frozen = True

        CheckedRowIndex = New Microsoft.VisualBasic.Collection()
        DGVLinked.Rows.Clear()
        Dim isAllSelect As Boolean = True
        If Me.rbLocalComponentData.Checked Then
            For i As Integer = 0 To tempTable.Rows.Count - 1
                ' Model data are read for each row, and only the first returned row is used.
                Dim modeldata As DataTable = dataComponent.GetModelData(CInt(tempTable.Rows(i)("ComponentTypeID").ToString), tempTable.Rows(i)("ModelCode").ToString, CurrentDwgUnitType, False)

                Dim rowIndex As Integer = DGVLinked.Rows.Add()

                DGVLinked.Rows.Item(rowIndex).Cells("Quantity").Value = tempTable.Rows(i)("Qty").ToString
                For colIndex As Integer = 0 To DGVLinked.Columns.Count - 1
                    If ((DGVLinked.Columns.Item(colIndex).Name = "Quantity") Or (DGVLinked.Columns.Item(colIndex).Name = "Included")) Then
                        Continue For
                    End If
                    If (modeldata.Columns.Contains(DGVLinked.Columns.Item(colIndex).Name)) Then
                        DGVLinked.Rows.Item(rowIndex).Cells(DGVLinked.Columns.Item(colIndex).Name).Value = modeldata.Rows(0)(DGVLinked.Columns.Item(colIndex).Name).ToString
                    End If
                Next

                Dim accesorieIndex As Integer = 0
                For Each accessorie As Accessory In oldAccessories
                    If accessorie.ModelData.Item("ModelCode").Value = tempTable.Rows(i)("ModelCode").ToString Then
                        accesorieIndex += 1
                    End If
                Next

                ' Example: linked Qty 2 with two matching accessories in oldAccessories starts
                ' checked, while one match starts unchecked. The row index of a checked row is
                ' stored under its string key in CheckedRowIndex.
                If accesorieIndex <> 0 And accesorieIndex >= tempTable.Rows(i)("Qty").ToString Then
                    DGVLinked.Rows.Item(rowIndex).Cells("Included").Value = True
                    CheckedRowIndex.Add(tempTable.Rows(i)("ModelCode").ToString, CStr(rowIndex))
                Else
                    DGVLinked.Rows.Item(rowIndex).Cells("Included").Value = False
                    isAllSelect = False
                End If
                DGVLinked.Rows.Item(rowIndex).Selected = False
                ' The component type name is kept in the Description cell tag for
                ' SaveSymbolAccessoryXMLLinkedAcc; indexing by i equals rowIndex because the grid
                ' was cleared and one row is added per i.
                DGVLinked.Rows.Item(i).Cells("Description").Tag = dataComponent.GetCompTypeFromCompTypeID(CInt(tempTable.Rows(i)("ComponentTypeID").ToString))
            Next
        ElseIf Me.RbtOEM.Checked Then


            'Fix for #0003107

            If (OEMLibList Is Nothing OrElse OEMLibList.ServiceNotAvailable) Then

                ' Without the OEM service the dialog falls back to the local library in All mode;
                ' checking the local radio repopulates from that library.
                RbtOEM.Checked = False
                RbtOEM.Enabled = False
                RbtOEM.Visible = False
                RbtnLinked.Enabled = False
                RBtnAll.Checked = True

                rbLocalComponentData.Checked = True

                Return
            End If

            Dim modelCodeList As List(Of String) = New List(Of String)

            modelCodeList.AddRange((From _r In tempTable.AsEnumerable() Select _r.Field(Of String)("ModelCode")).ToList())

            Dim modeldata As DataTable

            Try
                ' One call returns model data for all codes; row i of the result is matched to row
                ' i of tempTable, so the service must keep the order.
                modeldata = hydrawOEMService.GetMultipleModelData(OEMLibList.GetOEMDatabaseName(OEMManufacturerCombobox.SelectedIndex), OEMManufacturerCombobox.Text, modelCodeList.ToArray(), CurrentDwgUnitType)

            Catch

                RbtOEM.Checked = False
                RbtOEM.Enabled = False
                RbtOEM.Visible = False
                RbtnLinked.Enabled = False
                RBtnAll.Checked = True

                rbLocalComponentData.Checked = True
                Return
            End Try

            For i As Integer = 0 To tempTable.Rows.Count - 1

                Dim rowIndex As Integer = DGVLinked.Rows.Add()

                DGVLinked.Rows.Item(rowIndex).Cells("Quantity").Value = tempTable.Rows(i)("Qty").ToString

                For colIndex As Integer = 0 To DGVLinked.Columns.Count - 1
                    If (DGVLinked.Columns.Item(colIndex).Name <> "Quantity" AndAlso DGVLinked.Columns.Item(colIndex).Name <> "Included") Then

                        Dim currentColumnName As String = DGVLinked.Columns.Item(colIndex).Name
                        If (modeldata.Columns.Contains(currentColumnName)) Then

                            DGVLinked.Rows.Item(rowIndex).Cells(currentColumnName).Value = modeldata.Rows(i)(currentColumnName).ToString
                        End If
                    End If
                Next

                Dim accesorieIndex As Integer = 0
                For Each accessorie As Accessory In oldAccessories
                    If accessorie.ModelData.Item("ModelCode").Value = tempTable.Rows(i)("ModelCode").ToString Then
                        accesorieIndex += 1
                    End If
                Next

                If accesorieIndex <> 0 AndAlso accesorieIndex >= tempTable.Rows(i)("Qty").ToString Then
                    DGVLinked.Rows.Item(rowIndex).Cells("Included").Value = True
                    CheckedRowIndex.Add(tempTable.Rows(i)("ModelCode").ToString, CStr(rowIndex))
                Else
                    DGVLinked.Rows.Item(rowIndex).Cells("Included").Value = False
                    isAllSelect = False
                End If
                DGVLinked.Rows.Item(rowIndex).Selected = False
                Try
                    DGVLinked.Rows.Item(i).Cells("Description").Tag = dataComponent.GetCompTypeFromCompTypeID(CInt(tempTable.Rows(i)("ComponentTypeID").ToString))
                Catch
                End Try

            Next
        End If

        ' The header box starts checked only when every row did.
        show_checkBox(isAllSelect)

    End Sub


    ''' <summary>
    ''' Turns the checked DGVLinked rows into accessoriesData and records unchecked rows that were
    ''' included before. Rows that started checked and still are produce nothing, because the caller
    ''' already holds them; each newly checked row gives Quantity accessories. For OEM the model
    ''' properties and linked files come from the service for each copy, otherwise from the local
    ''' library.
    ''' </summary>
    Private Sub SaveSymbolAccessoryXMLLinkedAcc()

        Dim newIndex As Integer
        Dim accModelCode As String
        Dim OldPropSpec As PropertySpec
        Dim OldModelData As ModelData
        Dim ModelProp As Properties
        Dim accessoriesData As New Accessories
        Dim OEMLinkedData As LinkedData
        Dim dicDrawingUnits As Dictionary(Of String, String)
        newIndex = 0

        For index As Integer = 0 To DGVLinked.Rows.Count - 1
            If DGVLinked.Rows(index).Cells("Included").Value = True Then

                'Fix for worng quantity bug
                If CheckedRowIndex.Contains(CStr(index)) Then

                    ' Already present in the caller's list, so adding it again would duplicate its
                    ' quantity.
                    Continue For


                End If

                ' Example: a newly checked row with quantity 3 gives three accessories with
                ' consecutive NameIDs.
                For accesorieIndex As Integer = 0 To DGVLinked.Rows(index).Cells("Quantity").Value - 1

                    Dim OldAccessory As New Accessory
                    newIndex += 1


                    accModelCode = DGVLinked.Rows(index).Cells("ModelCode").Value
                    OldAccessory.ComponentType = DGVLinked.Rows(index).Cells("Description").Tag
                    OldAccessory.Application = strApplication

                    If RbtOEM.Checked Then

                        Dim LinkFilesOEM As Dictionary(Of HyDrawSystem.ModelData, (HyDrawSystem.LinkedData, HyDrawSystem.Accessories))
                        LinkFilesOEM = hydrawOEMService.GetModelPropertiesAndLinkedDocOEM(OEMLibList.GetOEMDatabaseName(OEMManufacturerCombobox.SelectedIndex), OEMManufacturerCombobox.Text, accModelCode, CurrentDwgUnitType, dicDrawingUnits)

                        If Not LinkFilesOEM Is Nothing AndAlso LinkFilesOEM.Count > 0 Then
                            ModelProp = LinkFilesOEM.Keys(0)
                            OEMLinkedData = LinkFilesOEM.Values(0).Item1
                        Else
                            Continue For
                        End If
                    Else
                        ModelProp = dataComponent.GetModelProperties(accModelCode, CurrentDwgUnitType)
                    End If


                    OldModelData = New ModelData
                    For i = 0 To ModelProp.Count - 1
                        OldPropSpec = ModelProp.Item(i)
                        If OldPropSpec.Datatype = PropertySpec.EnumDataType.SelectList Then
                            OldPropSpec.ShowList = True
                        End If
                        OldModelData.AddProperty(OldPropSpec)
                    Next

                    OldAccessory.ModelData = OldModelData
                    If RbtOEM.Checked Then
                        If Not OEMLinkedData Is Nothing Then
                            OldAccessory.LinkedData = OEMLinkedData
                        End If
                    Else
                        OldAccessory.LinkedData = GetDataLinkedToModel(OldModelData.Item("ModelCode").Value)

                    End If
                    OldAccessory.NameID = "AccessoryID" & (newIndex - 1)
                    OldAccessory.Quantity.Value = DGVLinked.Rows(index).Cells("Quantity").Value
                    accessoriesData.Add(OldAccessory, False)
                Next
            Else

                ' Previously included but now unchecked: recorded under its model code with its
                ' quantity, which SelectComponent uses to remove it.
                If CheckedRowIndex.Contains(CStr(index)) Then
                    If oDeletedAccessory Is Nothing Then oDeletedAccessory = New Microsoft.VisualBasic.Collection
                    oDeletedAccessory.Add(DGVLinked.Rows(index).Cells("Quantity").Value, DGVLinked.Rows(index).Cells("ModelCode").Value.ToString)

                End If
            End If
        Next
        ' Unlike the search-mode save, this replaces accessoriesData even when the list is empty.
        accessoriesData.Sort(False)
        Me.accessoriesData = accessoriesData
    End Sub

    ''' <summary>
    ''' Looks up the linked accessories of a model in the library selected on this instance. When
    ''' rows are found, both tempTable and oAccessoryTable receive the table and True is returned;
    ''' no rows, neither radio checked, or any exception give False.
    ''' </summary>
    Public Function CheckLinkedAccessories(ByVal ModelCode As String, ByVal dataComponentTemp As ComponentData, ByRef tempTable As DataTable) As Boolean

        Try
            If rbLocalComponentData.Checked Then
                Dim modelCodeID As Integer = dataComponentTemp.getModelCodeIDbyModelCode(ModelCode)
                tempTable = dataComponentTemp.GetLinkAccessoryData(modelCodeID)
                If Not tempTable Is Nothing Then

                    If tempTable.Rows.Count > 0 Then
                        oAccessoryTable = tempTable
                        Return True
                    End If
                End If
            ElseIf RbtOEM.Checked Then
                tempTable = hydrawOEMService.GetLinkedAccessoryData(OEMLibList.GetOEMDatabaseName(OEMManufacturerCombobox.SelectedIndex), ModelCode)
                If Not tempTable Is Nothing Then

                    If tempTable.Rows.Count > 0 Then
                        oAccessoryTable = tempTable
                        Return True
                    End If
                End If
            End If
        Catch ex As Exception

        End Try

        Return False
    End Function

    Private Sub ButCancel_Click(sender As Object, e As EventArgs) Handles ButCancel.Click

        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' The accessories added by the last OK, set by SelectComponent on the dialog instance.
    ''' </summary>
    Public Function GetAddedAccessory() As Accessories
        Return (oNewAccessory)
    End Function

    ''' <summary>
    ''' Keyed by model code with the quantity as item; Nothing when nothing was removed.
    ''' </summary>
    Public Function GetDeletedAccessories() As Microsoft.VisualBasic.Collection
        Return oDeletedAccessory
    End Function

    Private Sub FLinkedAccessories_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
    End Sub
    ''' <summary>
    ''' Places a check box over the column 0 header; from rect only the fixed location 5, 12 is
    ''' used, because both coordinates are overwritten.
    ''' </summary>
    Private Sub show_checkBox(InitialValue As Boolean)
        If Me.IncludedCheckBox IsNot Nothing Then
            DGVLinked.Controls.Remove(Me.IncludedCheckBox)
            Me.IncludedCheckBox.Dispose()
        End If
        Me.IncludedCheckBox = New CheckBox
        Dim rect As Rectangle = DGVLinked.GetCellDisplayRectangle(0, -1, True)

        rect.X = 5
        rect.Y = 12

        With IncludedCheckBox
            .BackColor = Color.Transparent
        End With
        IncludedCheckBox.Name = "checkboxHeader"
        IncludedCheckBox.Size = New Size(14, 14)
        IncludedCheckBox.Location = rect.Location
        IncludedCheckBox.Checked = InitialValue
        DGVLinked.Controls.Add(IncludedCheckBox)

    End Sub

    Private Sub checkboxHeader_CheckedChanged(sender As Object, e As EventArgs) Handles IncludedCheckBox.CheckedChanged
        ' Acts only on a user click: CellEndEdit also sets Checked, and without this test
        ' unchecking one row would uncheck every row.
        If IncludedCheckBox.Focused Then
            For Each r As DataGridViewRow In DGVLinked.Rows

                r.Cells(0).Value = IncludedCheckBox.Checked
            Next
            ' Commits the edited cells so the new values can be seen and read at once.
            DGVLinked.EndEdit()
            DGVLinked.RefreshEdit()

        End If
    End Sub


    ''' <summary>
    ''' After a check-box edit, the header box is checked only when no row is unchecked.
    ''' </summary>
    Private Sub DGVLinked_CellEndEdit(sender As Object, e As DataGridViewCellEventArgs) Handles DGVLinked.CellEndEdit
        If e.ColumnIndex = 0 Then
            Dim blUnCheck As Boolean = True
            Dim dataGridrow As DataGridViewRow
            For Each dataGridrow In DGVLinked.Rows
                If dataGridrow.Cells(0).Value = False Then
                    blUnCheck = False
                    Exit For
                End If
            Next
            If Not IncludedCheckBox Is Nothing Then
                IncludedCheckBox.Checked = blUnCheck
            End If
        End If

    End Sub

    ''' <summary>
    ''' Commits a check-box click at once instead of when the cell loses focus, so CellEndEdit fires
    ''' and both the header box and the save see the new value.
    ''' </summary>
    Private Sub DGVLinked_CellMouseUp(sender As Object, e As DataGridViewCellMouseEventArgs) Handles DGVLinked.CellMouseUp
        If e.ColumnIndex = 0 Then
            DGVLinked.EndEdit()
            DGVLinked.RefreshEdit()
        End If
    End Sub

    Private Sub ComManufacturer_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        CombManufacturer.Text = sender.windowtext
    End Sub

    ''' <summary>
    ''' The tooltip shows the full list of checked manufacturers, which may not fit in the control.
    ''' </summary>
    Private Sub ComManufacturer_MouseHover(sender As Object, e As EventArgs)
        ManufToolTip.SetToolTip(CombManufacturer, CombManufacturer.Text)
        ManufToolTip.ShowAlways = True
    End Sub

    ''' <summary>
    ''' Validates a Quantity edit: a blank, non-numeric, zero-or-less or above-10 value shows a
    ''' message, restores the last accepted value from the cell tag and reopens editing, e.g. typing
    ''' 12 over 3 puts 3 back. An accepted value becomes the new tag. Restoring the value raises
    ''' this handler again, this time with a valid value.
    ''' </summary>
    Private Sub DGVSelected_CellValueChanged(sender As Object, e As DataGridViewCellEventArgs) Handles DGVSelected.CellValueChanged

        Try
            If DGVSelected Is Nothing Then Exit Sub
            If DGVSelected.CurrentCell Is Nothing Then Exit Sub

            If e.ColumnIndex = 0 Then
                ' Quantity is column 0 because ButAdd_Click adds it first.
                If DGVSelected.Columns(0).Name = "Quantity" Then

                    If (String.IsNullOrEmpty((Trim(DGVSelected.Rows(e.RowIndex).Cells(0).Value)))) Then
                        MsgBox(resManager.GetString("QuantityShouldNotBeBlank"), MsgBoxStyle.OkOnly, Me.Text)
                        DGVSelected.Rows(e.RowIndex).Cells(0).Value = DGVSelected.Rows(e.RowIndex).Cells(0).Tag
                        DGVSelected.ClearSelection()
                        DGVSelected.BeginEdit(True)
                    ElseIf Not (IsNumeric(DGVSelected.Rows(e.RowIndex).Cells(0).Value)) Then
                        MsgBox(resManager.GetString("QuantityShouldBeNumeric"), MsgBoxStyle.OkOnly, Me.Text)
                        DGVSelected.Rows(e.RowIndex).Cells(0).Value = DGVSelected.Rows(e.RowIndex).Cells(0).Tag
                        DGVSelected.ClearSelection()
                        DGVSelected.BeginEdit(True)
                        Exit Sub
                    ElseIf (DGVSelected.Rows(e.RowIndex).Cells(0).Value <= 0) Then
                        MsgBox(resManager.GetString("QuantityShouldBeGreaterThanZero"), MsgBoxStyle.OkOnly, Me.Text)
                        DGVSelected.Rows(e.RowIndex).Cells(0).Value = DGVSelected.Rows(e.RowIndex).Cells(0).Tag
                        DGVSelected.ClearSelection()
                        DGVSelected.BeginEdit(True)
                        Exit Sub
                    ElseIf (DGVSelected.Rows(e.RowIndex).Cells(0).Value > 10) Then
                        MsgBox(resManager.GetString("QuantityCannotExceedTen"), MsgBoxStyle.OkOnly, Me.Text)
                        DGVSelected.Rows(e.RowIndex).Cells(0).Value = DGVSelected.Rows(e.RowIndex).Cells(0).Tag
                        DGVSelected.ClearSelection()
                        DGVSelected.BeginEdit(True)
                        Exit Sub
                    End If

                    If DGVSelected.Rows(e.RowIndex).Cells(0).Tag <> DGVSelected.Rows(e.RowIndex).Cells(0).Value Then
                        Try
                            DGVSelected.Rows(e.RowIndex).Cells(0).Tag = DGVSelected.Rows(e.RowIndex).Cells(0).Value
                        Catch
                        End Try
                    End If
                End If
            End If
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Stores the chosen OEM manufacturer through SaveSetting under 'CAD' and empties the shared
    ''' type cache so that types reload from this manufacturer's database, then rebuilds the types
    ''' in the current component/accessory mode.
    ''' </summary>
    Private Sub OEMManufacturerCombobox_SelectedIndexChanged(sender As Object, e As EventArgs)

        If OEMManufacturerCombobox.Text <> "" Then
            SaveSetting("CAD", "Type", "Lib", OEMManufacturerCombobox.Text)
            OEMSelectedCompTypes.Rows.Clear()
            If (ChkCompAsAcc.Checked = True) Then
                LblType.Text = resManager.GetString("ComponentType")
                PopulateComponentTypes(False)
                ResetComponentControls()
                DGVAll.Columns.Clear()

            Else
                LblType.Text = resManager.GetString("AccessoryType")
                PopulateComponentTypes(True)
                ResetComponentControls()
                DGVAll.Columns.Clear()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Switches to the OEM library: clears every grid and selection from the other library, saves
    ''' the choice, swaps in the OEM manufacturer combo, then reloads manufacturers, types and
    ''' linked accessories. DoEvents lets the cleared grids and swapped controls repaint between the
    ''' service calls.
    ''' </summary>
    Private Sub RbtOEM_CheckedChanged(sender As Object, e As EventArgs) Handles RbtOEM.CheckedChanged

        If RbtOEM.Checked Then
            ' A list created while the service was down is rebuilt here to retry.
            If OEMLibList.ServiceNotAvailable Then
                OEMLibList = New OEMLibraryList(True)
            End If
            Dim dataSource As System.Windows.Forms.BindingSource
            dataSource = New System.Windows.Forms.BindingSource(New DataTable(), Nothing)
            DGVAll.DataSource = dataSource
            System.Windows.Forms.Application.DoEvents()
            Dim sizeCount As Integer
            sizeCount = DGVLinked.Rows.Count

            If Me.DGVSelected.ColumnCount > 0 Then
                DGVSelected.Columns.Clear()
            End If
            DGVLinked.Rows.Clear()
            DGVSelected.Rows.Clear()

            RbtOEM.Text = resManager.GetString("OEMCertified")
            My.Settings.OEMCertified = True
            My.Settings.Save()
            ' The OEM combo is created once and reused; it takes the place of CombManufacturer,
            ' which is hidden.
            If OEMManufacturerCombobox Is Nothing Then
                OEMManufacturerCombobox = New ComboBox()
                OEMManufacturerCombobox.Name = "cmbOEMManufacturer"
                OEMManufacturerCombobox.AccessibleName = "cmbOEMManufacturer"
                OEMManufacturerCombobox.Size = CombManufacturer.Size
                OEMManufacturerCombobox.Location = CombManufacturer.Location
                OEMManufacturerCombobox.Anchor = CombManufacturer.Anchor

                OEMManufacturerCombobox.DropDownStyle = ComboBoxStyle.DropDownList
                OEMManufacturerCombobox.FormattingEnabled = True

                OEMManufacturerCombobox.Visible = True

                AddHandler OEMManufacturerCombobox.SelectedIndexChanged, New System.EventHandler(AddressOf OEMManufacturerCombobox_SelectedIndexChanged)

                CombManufacturer.Visible = False

                PanelOptions.Controls.Add(OEMManufacturerCombobox)
                OEMManufacturerCombobox.BringToFront()
            Else
                OEMManufacturerCombobox.Visible = True
                CombManufacturer.Visible = False

            End If

            System.Windows.Forms.Application.DoEvents()

            System.Windows.Forms.Application.DoEvents()

            PopulateManufacturer()

            PopulateComponentTypes(My.Settings.SearchAccessories)
            System.Windows.Forms.Application.DoEvents()
            System.Windows.Forms.Application.DoEvents()

            isLinkedAccessory = CheckLinkedAccessories(modelCodeSel, dataComponent, oAccessoryTable)

            ' Linked accessories switch the dialog to Linked mode; when there are none, All mode
            ' is forced and the Linked radio is disabled.
            If isLinkedAccessory Then

                RbtnLinked.Checked = True
                RbtnLinked.Enabled = isLinkedAccessory

                Call PopulateLinkedAccessories()
                ButSave.Enabled = True
            Else
                If (RbtnLinked.Enabled) Then
                    ButSave.Enabled = False
                    RBtnAll.Checked = True
                    RbtnLinked.Enabled = False
                End If
            End If

            System.Windows.Forms.Application.DoEvents()
            System.Windows.Forms.Application.DoEvents()
        End If
    End Sub

    ''' <summary>
    ''' Switches to the local library: clears the grids, saves the choice, shows the checked
    ''' manufacturer list again, empties the OEM type cache, reloads manufacturers and types, opens
    ''' a new data connection and checks the linked accessories again.
    ''' </summary>
    Private Sub rbLocalComponentData_CheckedChanged(sender As Object, e As EventArgs) Handles rbLocalComponentData.CheckedChanged
        If rbLocalComponentData.Checked Then
            Dim dataSource As System.Windows.Forms.BindingSource
            dataSource = New System.Windows.Forms.BindingSource(New DataTable(), Nothing)
            DGVAll.DataSource = dataSource

            DGVSelected.Rows.Clear()
            System.Windows.Forms.Application.DoEvents()

            DGVLinked.Rows.Clear()
            If Me.DGVSelected.ColumnCount > 0 Then
                DGVSelected.Columns.Clear()
            End If

            My.Settings.OEMCertified = False
            My.Settings.Save()

            If OEMManufacturerCombobox IsNot Nothing Then
                OEMManufacturerCombobox.Visible = False

                CombManufacturer.Visible = True
            End If

            OEMSelectedCompTypes.Clear()

            System.Windows.Forms.Application.DoEvents()

            PopulateManufacturer()
            System.Windows.Forms.Application.DoEvents()
            PopulateComponentTypes(My.Settings.SearchAccessories)
            System.Windows.Forms.Application.DoEvents()

            System.Windows.Forms.Application.DoEvents()

            If dataComponent IsNot Nothing Then dataComponent.Dispose()
            dataComponent = New ComponentData()
            isLinkedAccessory = CheckLinkedAccessories(modelCodeSel, dataComponent, oAccessoryTable)

            If isLinkedAccessory Then
                RbtnLinked.Enabled = isLinkedAccessory

                RbtnLinked.Checked = True
                Call PopulateLinkedAccessories()

                ButSave.Enabled = True

            Else
                If (RbtnLinked.Enabled) Then
                    ButSave.Enabled = False
                    RBtnAll.Checked = True
                    RbtnLinked.Enabled = False
                End If
            End If

            System.Windows.Forms.Application.DoEvents()

            System.Windows.Forms.Application.DoEvents()

        End If
    End Sub

    ' Here the changes from the OEM Plugin ends

End Class

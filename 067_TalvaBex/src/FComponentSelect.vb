Option Strict Off
Option Explicit On

Imports System.Reflection
Imports System.Xml
Imports HyDrawCAD2024_Utility
Imports System.Configuration
'Get the user settings from Hydrawcad settings project
Imports Autodesk.AutoCAD.ApplicationServices
Imports VESTDataGridViewAutoFilter
Imports CalvaTec
Imports HyDrawCAD_Exception

''' <summary>
''' Search-and-pick dialog for one schematic component. SelectComponent creates and configures a
''' fresh instance, shows it modally, then reads the chosen row back out. The three source radio
''' buttons decide where every query goes: dataComponent for the local library,
''' HyDrawComponentDataService for the online service, and OEMComponentDataService for certified
''' libraries. Form_Load builds one search control per configured model property. ButtSearch_Click
''' turns those controls into criteria, fetches a DataTable, filters it and binds it to the grid.
''' ButtOK_Click copies the selected row into oCompdata. The chosen source is persisted in
''' My.Settings.IsSearchUsing.
''' </summary>
Public Class FComponentSelect
    ''' <summary>
    ''' compType, shapeName and libName are copied from the component's internal properties by
    ''' SelectComponent. compType keys the component type and master table lookups. shapeName
    ''' restricts searches to models linked to the symbol whenever "Models linked to symbol" is
    ''' checked, and is always passed to the online and certified searches.
    ''' </summary>
    Private compType As String
    Private shapeName As String
    Private libName As String
    ''' <summary>
    ''' Design data of the component being edited. GetDesignPropertiesValue reads its values to
    ''' prefill the search boxes of the model properties they are linked to.
    ''' </summary>
    Private oDesignData As HyDrawSystem.DesignData
    ''' <summary>
    ''' Model data currently on the component. It supplies the list of properties that get search
    ''' controls, the initial model family and the preferred column header names in
    ''' GetPropertyDisplayname.
    ''' </summary>
    Private oModelData As HyDrawSystem.ModelData
    ''' <summary>
    ''' Local library access object. SelectComponent creates it before the form loads, Form_Load
    ''' needs it to build the property controls, and FormClosed disposes it, so nothing may use it
    ''' after the dialog closes.
    ''' </summary>
    Private dataComponent As ComponentData
    ''' <summary>
    ''' Result of the dialog. SaveComponentData builds it from the selected grid row and
    ''' SelectComponent returns it. It stays Nothing when the dialog is cancelled or closed without
    ''' a current row.
    ''' </summary>
    Private oCompdata As HyDrawSystem.ModelData
    ''' <summary>
    ''' Set by SelectComponent from GetApplicationID. ShowSearchResults combines it with compType to
    ''' get the local component type ID.
    ''' </summary>
    Private ApplicationId As Integer
    ''' <summary>
    ''' Unit system of the drawing. It picks imperial or metric primary units when search values are
    ''' converted, and it is the target system when online and certified results are converted back
    ''' for display.
    ''' </summary>
    Private UnitType As HyDrawSystem.Utilities.EnumUnitType
    ''' <summary>
    ''' If online data user already validate with the Online server then it is set to true. So that it will not connect to the server everytime when they are searhing the model. 
    ''' </summary>
    ''' <remarks></remarks>
    Private OnlineDataUserValidated As Boolean = False
    ''' <summary>
    ''' Indicates the online data user is validated or not by the online data server
    ''' </summary>
    ''' <remarks></remarks>
    Private ValidOnlineDataUser As Boolean = False
    ''' <summary>
    ''' Updates the selected model linked data sheet
    ''' </summary>
    ''' <remarks></remarks>
    Private SelectModelDataSheet As HyDrawSystem.LinkedDocument
    ''' <summary>
    ''' Stores fpt msg caption
    ''' </summary>
    ''' <remarks></remarks>
    Private Const FPtMsgCaption As String = "CydeVik.com Data Service"

    ''' <summary>
    ''' Sibscription start date
    ''' </summary>
    ''' <remarks></remarks>
    Private SubscriptionStartDate As DateTime
    ''' <summary>
    ''' Indicates subscription expiry date
    ''' </summary>
    ''' <remarks></remarks>
    Private SubscriptionExpiryDate As DateTime
    ''' <summary>
    '''Represents the HyDrawLicence serial number
    ''' </summary>
    ''' <remarks></remarks>
    Private HyDrawLicenceSerialNo As String
    ''' <summary>
    '''Represents disk id which is used for userinstallation
    ''' </summary>
    ''' <remarks></remarks>
    Private DiskID As String
    ''' <summary>
    ''' Hydraw version number
    ''' </summary>
    ''' <remarks></remarks>
    Private HyDrawVersionNumber As String

    ''' <summary>
    ''' Holds the subsystem flag as text. SelectComponent assigns a Boolean, which is stored as
    ''' "True" or "False", and Form_Load turns it back with CBool, so it has to be assigned before
    ''' the form loads.
    ''' </summary>
    Private IsSubSystem As String
    ''' <summary>
    ''' Indicates Is subcription for online data expired
    ''' </summary>
    ''' <remarks></remarks>
    Private SubscriptionExpired As Boolean = False
    ''' <summary>
    ''' When True, ButtSearch_Click treats the online user as valid without contacting the service.
    ''' </summary>
    Private IsEvalVersion As Boolean = False

    ''' <summary>
    ''' Passed to the online search as a flag. rbVESTOnlineData_CheckedChanged resets it to False
    ''' each time the online source is chosen.
    ''' </summary>
    Private IsUserOnlineData As Boolean = False
    ''' <summary>
    ''' Shared by all instances. SetResourceManager must run before the constructor, because New
    ''' localizes the controls through it at once. Almost every user-facing string, including the
    ''' "All" and "Any" entries that other methods compare against, comes from it.
    ''' </summary>
    Private Shared resManager As VestLocalization.ResManager

    Public Shared Sub SetResourceManager(ByVal oResourceManager As VestLocalization.ResManager)
        resManager = oResourceManager
    End Sub

    ''' <summary>
    ''' Model family taken from the component's BaseModel property. Reset puts it back into the
    ''' family box, and TxtModelFamily_LostFocus replaces it after the user edits the box.
    ''' </summary>
    Private oModelFamily As String = ""

    ''' <summary>
    ''' Maps each result's ModelCode to its data sheet location, or to an empty string when the row
    ''' has none. ButtSearch_Click replaces it before every search, PopulateDataGridView fills it,
    ''' and the binding and sort handlers use it to redraw the unbound icon column.
    ''' </summary>
    Private oDict As Dictionary(Of String, String)
    ''' <summary>
    ''' Design property values keyed by the internal name of the model property each one is linked
    ''' to. SetDesignSearchParameter uses them as the initial text of the numeric search boxes.
    ''' </summary>
    Private oDesignProp As New Dictionary(Of String, String)
    Private TooTip1 As New ToolTip

    Private manufactList() As String
    ''' <summary>
    ''' Online manufacturer selection as deserialized by GetOnlineManufacturer.
    ''' PopulateManufacturerCombo lists its names.
    ''' </summary>
    Private mvarVESTOnlineDataSettings As ManufacturersSettings

    ''' <summary>
    ''' Indicates the searching model code or partnumber
    ''' </summary>
    ''' <remarks></remarks>
    Private IsModelCodeSearch As Boolean = True
    ''' <summary>
    ''' Indicates how many properties are populated in the search panel
    ''' </summary>
    ''' <remarks></remarks>
    Private PopulatedPropertyCount As Integer
    ''' <summary>
    ''' Represents SearchCriteriaSettings settings
    ''' </summary>
    ''' <remarks></remarks>
    Private SearchCriteriaSettings As New CalvaTec.SearchCriteria
    ''' <summary>
    ''' For holding the OEM libraries
    ''' </summary>
    ''' <remarks></remarks>
    Private Shared OEMLibList As OEMLibraryList
    ''' <summary>
    ''' Created lazily by RbtOEM_CheckedChanged and laid exactly over ComManufacturer. While
    ''' certified libraries are searched it replaces the multi-select list with a single
    ''' manufacturer. The position of its text in its own items also indexes OEMLibList to get the
    ''' database and symbol library names.
    ''' </summary>
    Private OEMManufacturerCombobox As ComboBox = Nothing
    ''' <summary>
    ''' Manufacturer whose certified library the symbol belongs to. When not empty, Form_Load locks
    ''' the dialog to the certified source.
    ''' </summary>
    Private OEMName As String = ""

    Public Sub New()
        InitializeComponent()
        ' Needs the shared resManager from SetResourceManager; without it this line throws and the
        ' form cannot be created.
        resManager.UpdateFromResourceFile(Me.Controls, Me.Text)
    End Sub

    ''' <summary>
    ''' Releases the local library object once the dialog is gone. SelectComponent reads only plain
    ''' fields and controls afterwards, so it does not need this object.
    ''' </summary>
    Private Sub FComponentSelect_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        If Not dataComponent Is Nothing Then
            dataComponent.Dispose()
            dataComponent = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Before this runs, SelectComponent must have set dataComponent, oDesignData, oModelData and
    ''' IsSubSystem. The data source is chosen before the property controls are built. Checking a
    ''' radio button raises its CheckedChanged handler, and UpdateControls, reached while the
    ''' controls are built, reads the radio buttons to decide where master lists come from.
    ''' </summary>
    Private Sub Form_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim olocalDetails As New HyDrawCAD2024_Utility.CUtility
        ' The library radio button is labelled as local or corporate depending on where CUtility
        ' says the component data lives.
        If olocalDetails.IsLocalData Then
            rbLocalComponentData.Text = resManager.GetString("MyLocalDatabase")
        Else
            rbLocalComponentData.Text = resManager.GetString("MyCorporateDatabase")
        End If
        olocalDetails = Nothing

        ' Matches the accessory options to the checkbox state that the designer set, before the
        ' source logic below may change it again.
        If ChkIncludeAcces.Checked Then
            panelAccessories.Enabled = True
        Else
            panelAccessories.Enabled = False
        End If

        ' Loads the criteria configuration into the field. If the file is missing or malformed,
        ' the defaults from the field initializer stay in place.
        ReadSearchCriteriaXmlFile(SearchCriteriaSettings)

        ' A non-empty OEMName shows and checks the certified source. This raises
        ' RbtOEM_CheckedChanged, which creates the certified manufacturer combobox.
        If OEMName IsNot "" Then
            RbtOEM.Visible = True
            RbtOEM.Checked = True
        Else
            RbtOEM.Enabled = False
            RbtOEM.Visible = False
        End If

        ' In certified mode the other sources, All models and accessories are switched off, and
        ' the code box always searches model codes.
        If OEMName IsNot "" Then
            LblModelCode.Text = resManager.GetString("ModelCode")
            IsModelCodeSearch = True
            rbLocalComponentData.Checked = False
            rbLocalComponentData.Enabled = False

            rbVESTOnlineData.Checked = False
            rbVESTOnlineData.Enabled = False

            ChkIncludeAcces.Checked = False

            RadReplace.Checked = False
            RadAdd.Checked = False

            rbAllModels.Checked = False
            rbAllModels.Enabled = False
            rbLinkedModels.Checked = True

        Else
            ' Restores the saved source. "local" and any unrecognised value both select the local
            ' library. There, SearchUsing decides whether the code box searches model codes or
            ' part numbers. Any other SearchUsing value leaves the label and IsModelCodeSearch as
            ' they are, and IsModelCodeSearch starts as True.
            If My.Settings.IsSearchUsing.ToLowerInvariant() = "local" Then
                rbLocalComponentData.Checked = True
                If SearchCriteriaSettings.SearchUsing = "MODELCODE" Then
                    LblModelCode.Text = resManager.GetString("ModelCode")
                    IsModelCodeSearch = True
                ElseIf SearchCriteriaSettings.SearchUsing = "PARTNUMBER" Then
                    LblModelCode.Text = resManager.GetString("PartNumber")
                    IsModelCodeSearch = False
                End If
                ChkIncludeAcces.Checked = True
            ElseIf My.Settings.IsSearchUsing.ToLowerInvariant() = "fpt" Then
                rbVESTOnlineData.Checked = True
                LblModelCode.Text = resManager.GetString("ModelCode")
                IsModelCodeSearch = True
                ChkIncludeAcces.Checked = False
            Else
                rbLocalComponentData.Checked = True
                If SearchCriteriaSettings.SearchUsing = "MODELCODE" Then
                    LblModelCode.Text = resManager.GetString("ModelCode")
                    IsModelCodeSearch = True
                ElseIf SearchCriteriaSettings.SearchUsing = "PARTNUMBER" Then
                    LblModelCode.Text = resManager.GetString("PartNumber")
                    IsModelCodeSearch = False
                End If
                ChkIncludeAcces.Checked = True
            End If
        End If

        'if subsystem logged in then hide the online button
        If CBool(IsSubSystem) Then
            ' In a subsystem session the online and certified sources are disabled and the local
            ' library is forced.
            rbVESTOnlineData.Enabled = False
            rbLocalComponentData.Checked = True
            rbVESTOnlineData.Enabled = False
            RbtOEM.Enabled = False
        End If

        ' Populate the properties from the property file
        GetDesignPropertiesValue()

        ' Assign design properties
        UpdateDesignSearchCriteria(SearchCriteriaSettings)
        ' OK stays disabled until DGVModelProperties_CellMouseClick sees a click on a result row.
        ButtOK.Enabled = False
    End Sub

    ''' <summary>
    ''' Deserializes the file named by CUtility.SearchCriteriaSettingsFile. The parameter is ByRef
    ''' and is reassigned only after deserialization succeeds. Any exception is swallowed, so a
    ''' missing or bad file leaves the caller's object untouched.
    ''' </summary>
    Private Sub ReadSearchCriteriaXmlFile(ByRef SearchCriteriaSettings As SearchCriteria)

        Dim utility = New CUtility
        Try
            Dim reader As System.Xml.Serialization.XmlSerializer =
    New System.Xml.Serialization.XmlSerializer(GetType(SearchCriteria))

            Dim file As String = utility.SearchCriteriaSettingsFile
            Dim fs As System.IO.StreamReader = Nothing
            fs = New System.IO.StreamReader(file)
            Try
                SearchCriteriaSettings = CType(reader.Deserialize(fs), SearchCriteria)
            Finally
                fs.Close()
            End Try

        Catch ex As Exception

        End Try


    End Sub
    ''' <summary>
    ''' For each design property, GetDesignProperties finds the linked model property ID and
    ''' GetPropertyDetailsByID resolves that ID to an internal name. The design value is then stored
    ''' under that name. Design properties with no link row are skipped.
    ''' </summary>
    Private Sub GetDesignPropertiesValue()
        Dim oProperty As HyDrawSystem.PropertySpec
        Dim oDtable As DataTable
        Dim oPropertyID As Integer
        Dim oPropDetails As DataTable

        For Each oProperty In oDesignData
            ' Check whether the properties available in the component property table
            oDtable = dataComponent.GetDesignProperties(oProperty.InternalName)

            If oDtable.Rows.Count > 0 Then

                Dim oName As String = oProperty.InternalName

                ' A DBNull link ID becomes 0 before the details lookup.
                oPropertyID = If(oDtable.Rows(0)("ModelPropertyID") Is DBNull.Value, 0, oDtable.Rows(0)("ModelPropertyID"))

                oPropDetails = dataComponent.GetPropertyDetailsByID(oPropertyID)

                If Not oPropDetails Is Nothing Then
                    If oPropDetails.Rows.Count > 0 Then
                        ' The first design property linked to a given model property wins. Later
                        ' ones with the same target are ignored, so Add never meets a duplicate
                        ' key.
                        If Not oDesignProp.ContainsKey(oPropDetails.Rows(0)("InternalName")) Then
                            oDesignProp.Add(oPropDetails.Rows(0)("InternalName"), oProperty.Value)
                        End If
                    End If
                End If

            End If

        Next


    End Sub
    ''' <summary>
    ''' Creates one search control set for each model property that the settings list, numbering the
    ''' sets from 1 in model data order.
    ''' </summary>
    Private Sub UpdateDesignSearchCriteria(ByVal SearchCriteriaSettings As SearchCriteria)
        Dim i As Integer
        Dim oProperty As HyDrawSystem.PropertySpec

        ' Without a DisplayProperty list nothing is built, and the panel keeps the visibility set
        ' in the designer.
        If Not SearchCriteriaSettings.DisplayProperty Is Nothing Then
            If oModelData.Count > 0 Then
                Dim AddedProperty As Integer = 1
                For i = 0 To oModelData.Count - 1
                    oProperty = oModelData.Item(i)

                    ' BaseModel seeds both the family box and oModelFamily, which Reset restores
                    ' later.
                    If oProperty.InternalName.ToLowerInvariant = "basemodel" Then
                        oModelFamily = oModelData.GetPropertyByInternalName("BaseModel").Value
                        TxtModelFamily.Text = oModelFamily
                    End If

                    ' String.Contains makes this a substring test on the comma list. Internal
                    ' names in the list get no control because the fixed boxes above cover them,
                    ' and so does any internal name that is only a fragment of the list.
                    If "ModelCode,BaseModel,Manufacturer,PartNumber".Contains(oProperty.InternalName) Then
                    Else
                        If SearchCriteriaSettings.IsContains(oProperty.InternalName) Then

                            ' The number advances only when a control set was created. The names
                            ' lblDesignProp1 to lblDesignPropN therefore have no gaps, which
                            ' UpdateSearchCriteria relies on when it looks them up by number.
                            If SetDesignSearchParameter(AddedProperty, oProperty, SearchCriteriaSettings) Then
                                AddedProperty = AddedProperty + 1
                            End If
                        End If
                    End If


                Next


                ' AddedProperty starts at 1 and is raised after each success. Three added
                ' properties leave it at 4 and the count at 3.
                PopulatedPropertyCount = AddedProperty - 1
                If PopulatedPropertyCount = 0 Then
                    PanelFirstSearchProperty.Visible = False
                Else
                    PanelFirstSearchProperty.Visible = True
                End If
                Log("Total model properties populated on the search property panel:" & PopulatedPropertyCount.ToString)
            Else
                PanelFirstSearchProperty.Visible = False
            End If
        End If
    End Sub
    Private Function LinkedModelPropertyID(ByVal DesginPropInternalName) As String
        Return dataComponent.GetDesignPropLinkedModelPropertyID(DesginPropInternalName)
    End Function

    ''' <summary>
    ''' Fills a search combobox. Data type 4 gets a fixed Any, Yes, No list with Any selected. A
    ''' property that uses a master table gets its list from UpdateControls. Comboboxes are only
    ''' created for these two cases, so the final True covers only the fixed list.
    ''' </summary>
    Private Function ComboControls(index As Integer, ByRef ComboControl As ComboBox, oPropDataType As Integer, propobj As CalvaTec.oPropertyy, PropSpec As HyDrawSystem.PropertySpec) As Boolean

        Dim needCombobox As Boolean = False
        If oPropDataType = 4 Then
            needCombobox = True
        ElseIf propobj.UseMaster = True Then
            needCombobox = True
        End If

        If needCombobox = True Then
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
    ''' Scales a pixel value given for 96 dpi by the control's horizontal DPI. For example, 185 at
    ''' 144 dpi gives 185 × 1.5 = 277.5, which VB rounds to 278 when a caller stores it in an
    ''' Integer coordinate. With no control the value comes back unchanged. If an exception occurs,
    ''' the result keeps its default of 0.
    ''' </summary>
    Shared Function ChangeDimValueAccordingToDPI(ByVal Value As Double, ByVal oControl As Control) As Double
        ChangeDimValueAccordingToDPI = Nothing
        Try
            If oControl IsNot Nothing Then
                Dim graphics = oControl.CreateGraphics()
                Dim dpi As Double = graphics.DpiX / 96
                ChangeDimValueAccordingToDPI = Value * dpi
                graphics.Dispose()
            Else
                ChangeDimValueAccordingToDPI = Value
            End If
        Catch ex As Exception

        End Try
    End Function
    ''' <summary>
    ''' Builds the header label and the input control for one property next to the hidden template
    ''' controls, and adds them to PanelFirstSearchProperty. It returns False only when PropSpec is
    ''' Nothing or ComboControls reports failure.
    ''' </summary>
    Private Function SetDesignSearchParameter(ByVal Index As Integer,
            ByVal PropSpec As HyDrawSystem.PropertySpec,
          Optional ByVal SearchCriteriaSettings As SearchCriteria = Nothing) As Boolean

        If PropSpec Is Nothing Then Return False

        Dim oName As String = PropSpec.InternalName
        Dim odisplayName As String = PropSpec.Name
        Dim oUnitCategory As Integer = PropSpec.UnitCategory
        Dim oPropDataType As Integer = PropSpec.Datatype
        Dim propobj As oPropertyy = SearchCriteriaSettings.GetPropertyy(oName)

        Dim oPropMasterTable As DataTable
        Dim uniqueValues As Boolean = False
        Dim oPropertyValue As String = ""

        Dim oLocation As Point = txtDesignPropTest.Location
        Dim olblLocation As Point = lblDesignPropTest.Location
        ' Controls sit on a grid four columns wide. Index 6 gives row Floor(5/4) = 1 and column 5
        ' Mod 4 = 1, so at 96 dpi it is placed 185 px right and 45 px below the template. The
        ' offsets are scaled here because the template locations they are added to were already
        ' scaled with the form.
        If Index > 0 Then
            Dim row As Integer = Math.Floor((Index - 1) / 4)
            Dim Col As Integer = ((Index - 1) Mod 4)
            oLocation = New Point(oLocation.X + ChangeDimValueAccordingToDPI(Col * 185, Me), oLocation.Y + ChangeDimValueAccordingToDPI(row * 45, Me))
            olblLocation = New Point(olblLocation.X + ChangeDimValueAccordingToDPI(Col * 185, Me), olblLocation.Y + ChangeDimValueAccordingToDPI(row * 45, Me))
        End If

        Dim oSize As Size = txtDesignPropTest.Size

        Dim oHeaderLabel As New Label
        ' The numbered names are the contract with UpdateSearchCriteria, UpdateMasterControls and
        ' ButtnClear_Click, which find these controls by name rather than keeping references.
        oHeaderLabel.Name = "lblDesignProp" & Index
        oHeaderLabel.AccessibleName = "lblDesignProp" & Index
        oHeaderLabel.Location = olblLocation
        oHeaderLabel.AutoSize = False
        oHeaderLabel.Size = New Size(ChangeDimValueAccordingToDPI(175, oHeaderLabel), ChangeDimValueAccordingToDPI(18, oHeaderLabel))
        oHeaderLabel.AutoEllipsis = True
        oHeaderLabel.Visible = True
        oHeaderLabel.Anchor = lblDesignPropTest.Anchor
        oHeaderLabel.Font = lblDesignPropTest.Font
        oHeaderLabel.BackColor = lblDesignPropTest.BackColor
        ' The label's Tag carries the property's internal name. UpdateSearchCriteria reads it back
        ' as the first slot of the property's criteria triple.
        oHeaderLabel.Tag = oName

        ' Data type 4, or a property set to use a master table, gets a drop-down list named
        ' "txtDesignProp{n}Comb". UpdateControls later sets its Tag to the master table name, but
        ' only when that table has rows.
        If oPropDataType = 4 Or propobj.UseMaster Then

            Dim oTextDesignPropComb As New ComboBox
            oTextDesignPropComb.Name = "txtDesignProp" & Index & "Comb"
            oTextDesignPropComb.AccessibleName = "txtDesignProp" & Index & "Comb"
            oTextDesignPropComb.Location = oLocation
            oTextDesignPropComb.Size = oSize
            oTextDesignPropComb.Anchor = txtDesignPropTest.Anchor
            oTextDesignPropComb.Visible = True
            oTextDesignPropComb.DropDownStyle = ComboBoxStyle.DropDownList

            oTextDesignPropComb.BackColor = Color.White
            oHeaderLabel.Text = odisplayName

            ' The combobox is added to the panel only after it has been filled.
            If Not ComboControls(Index, oTextDesignPropComb, oPropDataType, propobj, PropSpec) Then
                Return False
            End If
            PanelFirstSearchProperty.Controls.Add(oTextDesignPropComb)


        ElseIf oPropDataType = 2 Or oPropDataType = 1 Or oPropDataType = 3 Then

            Dim oTextDesignProp As New TextBox

            ' The Tag packs the condition and the deviation percent as "condition@range", for
            ' example "=@10". UpdateSearchCriteria splits it again on "@".
            oTextDesignProp.Tag = propobj.Condition & "@" & propobj.Range
            oTextDesignProp.Name = "txtDesignProp" & Index
            oTextDesignProp.AccessibleName = "txtDesignProp" & Index

            oTextDesignProp.Location = oLocation
            oTextDesignProp.Visible = True
            oTextDesignProp.Anchor = txtDesignPropTest.Anchor
            oTextDesignProp.BackColor = Color.White
            oTextDesignProp.Size = oSize
            ' Starts the box with the value of the design property linked to this model property,
            ' so the first search matches the current design.
            If oDesignProp.ContainsKey(PropSpec.InternalName) Then
                oTextDesignProp.Text = oDesignProp.Item(PropSpec.InternalName)
            End If
            oHeaderLabel.Text = odisplayName
            ' Condition "=" with range 10 gives the header "Name  =  +/- 10%". Any other condition
            ' is appended alone, for example "Name  >=", except for data type 1, which shows only
            ' the name.
            If propobj.Condition = "=" And propobj.Range <> "" Then
                oHeaderLabel.Text &= "  " & propobj.Condition & "  +/- " & propobj.Range & "%"
            Else
                If Not oPropDataType = 1 Then
                    oHeaderLabel.Text &= "  " & propobj.Condition
                End If
            End If

            PanelFirstSearchProperty.Controls.Add(oTextDesignProp)
        End If
        ' A property whose data type is not 1 to 4 and that uses no master table still gets its
        ' label and a True result but no input control, so its criteria slots stay empty.
        PanelFirstSearchProperty.Controls.Add(oHeaderLabel)
        Return True

    End Function

    Private Sub PopulateManufacturer()
        ComManufacturer.Items.Clear()
        Dim oManTable As DataTable
        oManTable = dataComponent.GetManufacturersWithComponentData()
        If oManTable.Rows.Count > 1 Then

            ComManufacturer.Items.Add(resManager.GetString("All"))
        End If
        For i = 0 To oManTable.Rows.Count - 1
            Me.ComManufacturer.Items.Add(oManTable.Rows(i)(1))
        Next

        If ComManufacturer.Items.Count > 0 Then
            ComManufacturer.Text = ComManufacturer.Items(0)
        End If
        ComManufacturer.Text = (resManager.GetString("All"))
    End Sub

    ''' <summary>
    ''' Refills the manufacturer choice for the active source. Certified mode fills the separate
    ''' single-select combobox, while the local and online sources fill the checked list with "All"
    ''' first.
    ''' </summary>
    Private Sub PopulateManufacturerCombo()

        ComManufacturer.Items.Clear()
        Dim tempTable As DataTable = Nothing

        If RbtOEM.Checked Then

            ' With no certified libraries the dialog falls back to local. Checking that radio
            ' button raises its handler, which calls this method again for the local source.
            If OEMLibList.GetCount() = 0 Then
                rbLocalComponentData.Checked = True
            Else
                OEMManufacturerCombobox.Items.Clear()

                Dim itm As String = String.Empty
                For i = 0 To OEMLibList.GetCount() - 1
                    OEMManufacturerCombobox.Items.Add(OEMLibList.GetOEMManufactureName(i))
                Next

                If Not OEMManufacturerCombobox Is Nothing Then

                    ' When the symbol is bound to a manufacturer, that manufacturer is selected
                    ' and locked.
                    If Not OEMName Is "" Then
                        OEMManufacturerCombobox.Text = OEMName
                        OEMManufacturerCombobox.Enabled = False
                    End If

                End If
            End If

        Else
            ' Local manufacturers come from column 1 of the table. "All" is put ahead of them and
            ' checked.
            If rbLocalComponentData.Checked Then
                ComManufacturer.Items.Add(resManager.GetString("All"))
                tempTable = dataComponent.GetManufacturersWithComponentData()

                For i = 0 To tempTable.Rows.Count - 1
                    ComManufacturer.Items.Add(tempTable.Rows(i)(1))
                Next

                ComManufacturer.SetItemChecked(0, True)
                ComManufacturer.Select(0, 1)
            ElseIf rbVESTOnlineData.Checked Then

                ' True means the saved online settings file mentions IsChecked anywhere. In that
                ' case only the manufacturers marked IsChecked are listed, and slot 0 is always
                ' shown as "All". Otherwise every name is listed and "All" is inserted at the top.
                Dim ischecked As Boolean = GetOnlineManufacturer()
                For i = 0 To mvarVESTOnlineDataSettings.Manufacturers.Count - 1

                    If ischecked Then
                        If i = 0 Then
                            ComManufacturer.Items.Add(resManager.GetString("All"))

                        Else

                            If mvarVESTOnlineDataSettings.Manufacturers.ManufacturerNames(i).IsChecked Then
                                ComManufacturer.Items.Add(mvarVESTOnlineDataSettings.Manufacturers.ManufacturerNames(i).Name)
                            End If
                        End If
                    Else
                        ComManufacturer.Items.Add(mvarVESTOnlineDataSettings.Manufacturers.ManufacturerNames(i).Name)
                    End If

                Next

                If ischecked Then
                    If Not mvarVESTOnlineDataSettings.Manufacturers.ManufacturerNames(0).IsChecked And ComManufacturer.Items.Count > 1 Then
                        ComManufacturer.Items.Insert(0, resManager.GetString("All"))
                    End If
                    ComManufacturer.SetItemChecked(0, True)
                Else
                    ComManufacturer.Items.Insert(0, resManager.GetString("All"))
                    ComManufacturer.SetItemChecked(0, True)
                End If


            End If

            ' With more than one entry, "All" is checked and shown. A single entry is shown as it
            ' is.
            If ComManufacturer.Items.Count > 1 Then
                ComManufacturer.SetItemChecked(0, True)
                ComManufacturer.Text = resManager.GetString("All")
            Else
                If ComManufacturer.Items.Count > 0 Then
                    ComManufacturer.Text = ComManufacturer.Items(0)
                End If
            End If
            ComManufacturer.Select(0, 0)

        End If
    End Sub

    ''' <summary>
    ''' Loads the online manufacturer settings from OnlineDataAccessSettings.xml in the local
    ''' settings folder. A missing file gives an empty ManufacturersSettings. A failure while
    ''' reading is swallowed and leaves the previous value in place, which may be Nothing.
    ''' </summary>
    Private Function GetOnlineManufacturer() As Boolean
        Dim utility = New CUtility
        Dim OnlineDataAccessFilePath As String = utility.LocalSettingsPath & "\OnlineDataAccessSettings.xml"
        ' The result only reports whether the text "IsChecked" appears inside the file's root
        ' element; it does not check any value.
        Dim isSelected As Boolean = IsSelectedNodeExists(OnlineDataAccessFilePath)
        Try
            If System.IO.File.Exists(OnlineDataAccessFilePath) Then
                Dim reader As System.Xml.Serialization.XmlSerializer = New System.Xml.Serialization.XmlSerializer(GetType(ManufacturersSettings))
                Dim file As String = OnlineDataAccessFilePath
                Dim fs As System.IO.StreamReader
                fs = New System.IO.StreamReader(file)
                mvarVESTOnlineDataSettings = CType(reader.Deserialize(fs), ManufacturersSettings)
                fs.Close()
            Else
                mvarVESTOnlineDataSettings = New ManufacturersSettings
            End If

        Catch ex As Exception
        End Try
        Return isSelected
    End Function

    ''' <summary>
    ''' Loads the file as XML and searches the root's InnerXml text. A missing file, a parse error
    ''' or any other exception returns False.
    ''' </summary>
    Function IsSelectedNodeExists(ByVal pathToXMLFile As String) As Boolean

        Try
            Dim xmlDoc = New XmlDocument()
            If My.Computer.FileSystem.FileExists(pathToXMLFile) Then
                xmlDoc.Load(pathToXMLFile)
                Dim root As XmlElement = xmlDoc.DocumentElement
                If root.InnerXml.Contains("IsChecked") Then
                    Return True
                Else
                    Return False
                End If
            Else
                Return False
            End If
        Catch
            Return False
        End Try
    End Function

    Private Shared Sub ReadConfigurationFile()
        ' Get the application configuration file.
        Dim config As System.Configuration.Configuration = _
            ConfigurationManager.OpenExeConfiguration(Assembly.GetExecutingAssembly().Location)
        Dim ConfigFilePath As String = ""
        ConfigFilePath = Assembly.GetExecutingAssembly().Location & ".config"

        If Not System.IO.File.Exists(ConfigFilePath) Then
            Exit Sub
        End If
        Dim oServiceModel As System.ServiceModel.Configuration.ServiceModelSectionGroup
        oServiceModel = config.GetSectionGroup("system.serviceModel")
        Dim bindingElement As System.ServiceModel.Configuration.WSHttpBindingElement

        bindingElement = oServiceModel.Bindings.WSHttpBinding.Bindings(0)


        Dim binding As New System.ServiceModel.WSHttpBinding()
        binding.CloseTimeout = bindingElement.CloseTimeout
        binding.OpenTimeout = bindingElement.OpenTimeout
        binding.ReceiveTimeout = bindingElement.ReceiveTimeout
        binding.SendTimeout = bindingElement.SendTimeout

    End Sub
    Public Shared Sub Log(ByVal str As String)

    End Sub
    ''' <summary>
    ''' Converts the dynamic controls into parallel arrays for the data layers. SearchCriteria holds
    ''' three slots per property: internal name, value or lower bound, and upper bound.
    ''' SearchCondition holds one operator per property. Returns False after telling the user when a
    ''' numeric property has non-numeric text.
    ''' </summary>
    Private Function UpdateSearchCriteria(ByRef SearchCriteria() As String, ByRef SearchCondition() As String) As Boolean
        Dim oCount As Integer
        Dim iCount As Integer
        Dim oControls() As Control
        Dim oComboControls() As Control
        Dim oHeaderControls() As Control
        Dim oTextBox As TextBox
        Dim oHeaderLabel As Label
        Dim oComboBox As ComboBox

        ' Available model properties for each component type
        ReDim SearchCriteria(PopulatedPropertyCount * 3 - 1)
        ' Two properties give six criteria slots and two conditions. With no properties, both
        ' arrays are sized -1, which makes them empty, and every later loop over them does
        ' nothing.
        ReDim SearchCondition(PopulatedPropertyCount - 1)

        Dim propval, propvaltemp As Double
        Dim propervalper As Double
        oCount = 0

        With PanelFirstSearchProperty.Controls
            For iCount = 0 To PopulatedPropertyCount - 1
                ' Find matches exact control names. The textbox name and the combobox name are
                ' both tried, and at most one of them exists for a given number.
                oControls = .Find("txtDesignProp" & iCount + 1, True)
                oComboControls = .Find("txtDesignProp" & iCount + 1 & "Comb", True)
                oHeaderControls = .Find("lblDesignProp" & iCount + 1, True)

                ' The label must exist for every number up to PopulatedPropertyCount; the gapless
                ' numbering from UpdateDesignSearchCriteria guarantees this.
                SearchCriteria(oCount) = oHeaderControls(0).Tag.ToString

                If oControls.Length = 1 Then
                    ' The range part of the Tag becomes the deviation percent. An empty or
                    ' unparsable range gives 0, which disables the band below.
                    Dim DeviationRanges() As String = oControls(0).Tag.ToString.Split("@")

                    SearchCondition(iCount) = DeviationRanges(0)
                    propval = DoubleFromString(DeviationRanges(1))

                    ' On bad input, focus moves to the offending box and the whole search is
                    ' abandoned. An empty box is accepted and leaves the value slot empty.
                    If dataComponent.IsNumericProperty(SearchCriteria(oCount)) Then
                        If oControls(0).Text.Trim <> String.Empty Then
                            If Not IsNumeric(oControls(0).Text) Then
                                Dim Pname As String = dataComponent.GetPropertyDisplayname(SearchCriteria(oCount))
                                MsgBox(resManager.GetString("Invalid") + " " + Pname + " " + resManager.GetString("ValueShouldBeNumeric"), MsgBoxStyle.OkOnly, resManager.GetString("SelectFromLibrary"))
                                oControls(0).Focus()
                                Return False
                            End If
                        End If

                    End If


                    SearchCriteria(oCount + 1) = oControls(0).Text


                    propvaltemp = DoubleFromString(SearchCriteria(oCount + 1))

                    ' A positive percent and a positive value turn the single value into a band.
                    ' For example, 100 with 10% gives a deviation of Round(100×10/100, 4) = 10, so
                    ' the lower slot is 90 and the upper slot is 110. Otherwise the typed text
                    ' stays in the value slot and the upper slot stays empty.
                    If (propval > 0) And (propvaltemp > 0) Then

                        propervalper = Math.Round((((propvaltemp * propval * 1) / 100)), 4)

                        SearchCriteria(oCount + 1) = propvaltemp - propervalper
                        SearchCriteria(oCount + 2) = propvaltemp + propervalper

                    End If

                ElseIf oComboControls.Length = 1 Then
                    ' Combobox selections always use "=", with the selected text as the value and
                    ' an empty upper slot. An "Any" selection is blanked later by the conversion
                    ' methods.
                    SearchCriteria(oCount + 1) = oComboControls(0).Text
                    SearchCondition(iCount) = "="
                End If

                oCount = oCount + 3
            Next
        End With

        Return True

    End Function

    ''' <summary>
    ''' On demand only get the data in datatable from the local database or web service and show it in the grid in the search form
    ''' </summary>
    ''' <remarks></remarks>
    Sub ShowSearchResults()
        ReadConfigurationFile()
        ' Lets pending window messages run so that the status label and the cursor repaint before
        ' the query blocks the UI thread.
        System.Windows.Forms.Application.DoEvents()
        System.Windows.Forms.Application.DoEvents()
        System.Windows.Forms.Application.DoEvents()

        Dim Manufacturers() As String
        Dim i As Integer
        ' In "All" mode every listed manufacturer except "All" is sent. With items All, A, B, the
        ' loop writes A into slot 0 and B into slot 1, which relies on "All" being item 0.
        ' Certified mode leaves this array unassigned, because it sends the certified combobox's
        ' text instead.
        If Not RbtOEM.Checked Then
            If ComManufacturer.Text = resManager.GetString("All") Then
                For i = 0 To Me.ComManufacturer.Items.Count - 1
                    If Me.ComManufacturer.Items(i) <> resManager.GetString("All") Then
                        ReDim Preserve Manufacturers(i - 1)
                        Manufacturers(i - 1) = Me.ComManufacturer.Items(i).ToString
                    End If

                Next
            Else
                ' The checked-list text joins the checked names with the ";" ValueSeparator set in
                ' the designer, so "A;B" becomes two manufacturers.
                Manufacturers = Me.ComManufacturer.Text.Split(";")
            End If
        End If

        Dim selectedModelUnitType As Integer = 41 ' Initials units are always mm (For metric) and inches(For imperial).
        Dim SearchParam() As String
        Dim SearchCondition() As String


        ' The criteria must be built before any unit conversion rewrites them. If validation
        ' fails, the search stops with the grid already cleared by ButtSearch_Click.
        If Not UpdateSearchCriteria(SearchParam, SearchCondition) Then
            Exit Sub
        End If

        ' Get the data from database in to temporary table
        Dim tempTable As New DataTable
        Dim hydraComponentData As New HyDrawComponentDataService

        If rbLocalComponentData.Checked Then
            Dim compypeID As Integer = dataComponent.GetCompTypeIDFromCompType(compType, ApplicationId)

            ' Rewrites the criteria in place from drawing units into the units the local library
            ' stores.
            GetConvertedValue(dataComponent, SearchParam)

            ' Model code or part number, linked or all models: the four calls differ only in the
            ' lookup method and in whether shapeName or an empty string is passed.
            If IsModelCodeSearch Then
                If rbLinkedModels.Checked Then
                    ' Get the entire motor properties along with the model code, model code id and model name
                    tempTable = dataComponent.GetLinkedCompData(compypeID, Manufacturers, TxtModelCode.Text.Trim, shapeName,
                                                    selectedModelUnitType, SearchParam, SearchCondition, UnitType)
                Else
                    tempTable = dataComponent.GetLinkedCompData(compypeID, Manufacturers, TxtModelCode.Text.Trim, "",
                                    selectedModelUnitType, SearchParam, SearchCondition, UnitType)
                End If
            Else
                If rbLinkedModels.Checked Then
                    tempTable = dataComponent.GetLinkedCompDataByPartNumber(compypeID, Manufacturers,
                                    TxtModelCode.Text.Trim, shapeName, selectedModelUnitType,
                                    SearchParam, SearchCondition, UnitType)
                Else

                    tempTable = dataComponent.GetLinkedCompDataByPartNumber(compypeID, Manufacturers,
                                    TxtModelCode.Text.Trim, "", selectedModelUnitType,
                                    SearchParam, SearchCondition, UnitType)
                End If
            End If

        ElseIf rbVESTOnlineData.Checked Then
            Me.Cursor = Cursors.WaitCursor
            If selectedModelUnitType = 45 Then
                selectedModelUnitType = 41
            End If
            ' The online query always runs in imperial units, so criteria are converted into the
            ' service's units first and the returned values are converted back to UnitType.
            GetConvertedValueFromCurrentUnitToFPTUnit(dataComponent, SearchParam)
            tempTable = hydraComponentData.GetLinkedSymbolData(HyDrawLicenceSerialNo, Manufacturers,
                        TxtModelCode.Text.Trim, TxtModelFamily.Text.Trim, shapeName, selectedModelUnitType,
                        SearchParam, SearchCondition, HyDrawSystem.Utilities.EnumUnitType.Imperial, Nothing, IsUserOnlineData, DiskID)

            If Not tempTable Is Nothing Then MDataInterface.ChangeTableValuesToCurrentUnitForFPT(tempTable, UnitType, Nothing)

            hydraComponentData = Nothing
            Me.Cursor = Cursors.Default
        ElseIf RbtOEM.Checked Then
            Me.Cursor = Cursors.WaitCursor
            Dim DimensionPrecisonValues As Dictionary(Of String, String) = MDataInterface.GetCurrentDrawingUnitsCollectionForOEMServer(UnitType)
            Dim OEMserver As OEMComponentDataService
            OEMserver = New OEMComponentDataService

            ' The position of the selected text in the certified combobox picks both the database
            ' and the symbol library from OEMLibList. Precision settings for the drawing's units
            ' travel with the query and with the conversion back.
            tempTable = OEMserver.GetLinkedSymbolDataOEM(OEMLibList.GetOEMDatabaseName(Me.OEMManufacturerCombobox.Items.IndexOf(Me.OEMManufacturerCombobox.Text)), OEMLibList.GetOEMSymbolLibrary(Me.OEMManufacturerCombobox.Items.IndexOf(Me.OEMManufacturerCombobox.Text)), New String() {OEMManufacturerCombobox.Text}, TxtModelCode.Text.Trim, TxtModelFamily.Text.Trim, shapeName, SearchParam, SearchCondition, DimensionPrecisonValues)

            If Not tempTable Is Nothing Then MDataInterface.ChangeTableValuesToCurrentUnitForFPT(tempTable, UnitType, Nothing, DimensionPrecisonValues)

            OEMserver = Nothing
            Me.Cursor = Cursors.Default
        End If


        ' A source that returns Nothing ends the search silently, leaving the grid empty.
        If tempTable Is Nothing Then Exit Sub

        ' The family filter runs before blank column removal, so a column that is empty only among
        ' the kept rows is removed too. The empty-result message therefore refers to the filtered
        ' set.
        ModelFamilyFilter(tempTable)
        Log("temptable OEM count after ModelFamilyFilter:" & tempTable.Rows.Count.ToString)
        RemoveBlankColumn(tempTable)
        Log("temptable OEM count after RemoveBlankColumn:" & tempTable.Rows.Count.ToString)
        If tempTable.Rows.Count = 0 Then
            MsgBox(resManager.GetString("SearchIsCompleteNoResultToDisplay") + Environment.NewLine + resManager.GetString("ChangeTheSearchCriteriaAndTryAgain"), MsgBoxStyle.OkOnly, Me.Text)
            DGVModelProperties.DataSource = Nothing
        Else
            ' ModelCodeID must be in the result and is dropped before binding, so the grid never
            ' shows it and SaveComponentData never copies it.
            tempTable.Columns.Remove("ModelCodeID")
            PopulateDataGridView(tempTable)
        End If


    End Sub


    ''' <summary>
    ''' Narrows results to the family box. The order is exact match first, then names starting with
    ''' the text, then names ending with it. If the exact match finds nothing, the table is replaced
    ''' only by a non-empty prefix or suffix selection. An empty family box keeps every row.
    ''' </summary>
    Private Sub ModelFamilyFilter(ByRef propTable As DataTable)
        If propTable.Rows.Count > 0 Then

            Try
                Dim ModelFamily As String = String.Empty

                Dim tempTable As New DataTable
                If Not TxtModelFamily.Text.Trim = "" Then
                    Dim filterExp As String = String.Empty
                    Try
                        ModelFamily = TxtModelFamily.Text.Trim
                        ' Single quotes are doubled for the filter syntax, so O'Ring becomes
                        ' 'O''Ring'.
                        filterExp = "BaseModel = '" & ModelFamily.Replace("'", "''") & "'"
                        tempTable = propTable.Select(filterExp).CopyToDataTable()
                    Catch
                    End Try

                    ' CopyToDataTable throws on an empty selection. The empty catch above then
                    ' leaves the initial empty table, which sends the search on to the prefix
                    ' form.
                    If tempTable Is Nothing Or tempTable.Rows.Count = 0 Then
                        filterExp = "BaseModel LIKE '" & ModelFamily.Replace("'", "''") & "%'"
                        Try
                            tempTable = propTable.Select(filterExp).CopyToDataTable()
                        Catch ex As Exception
                            ' The suffix form is tried only after the prefix selection has thrown.
                            ' If it throws as well, the outer catch replaces the whole result with
                            ' an empty table, so the user sees the no-results message.
                            If tempTable.Rows.Count = 0 Then
                                filterExp = "BaseModel LIKE '%" & ModelFamily.Replace("'", "''") & "'"
                                tempTable = propTable.Select(filterExp).CopyToDataTable()
                            End If
                        End Try

                        If tempTable.Rows.Count > 0 Then
                            propTable = tempTable

                        End If
                    Else
                        propTable = tempTable

                    End If

                End If

            Catch ex As Exception
                Log("ModelFamilyFilter exception:" & ex.Message.ToString)
                propTable = New DataTable

            End Try


        End If

    End Sub

    ''' <summary>
    ''' Removes every column whose cells are all empty strings after ToString, which includes
    ''' DBNull. DataSheet is exempt because PopulateDataGridView reads it for every row. The loop
    ''' runs backwards so that RemoveAt never shifts a column that has not been checked yet. With
    ''' zero rows, every other column counts as blank.
    ''' </summary>
    Private Sub RemoveBlankColumn(ByRef propTable As DataTable)
        Try
            For icol As Integer = propTable.Columns.Count - 1 To 0 Step -1
                If Not propTable.Columns(icol).ToString.Equals("DataSheet") Then
                    Dim blank As Boolean = True
                    For irow As Integer = 0 To propTable.Rows.Count - 1
                        If propTable.Rows(irow).Item(icol).ToString <> "" Then
                            blank = False
                            Exit For
                        End If

                    Next
                    If blank Then

                        propTable.Columns.RemoveAt(icol)
                    End If
                End If
            Next

        Catch ex As Exception
            Log("RemoveBlankColumn exception: " & ex.Message.ToString)
        End Try

    End Sub
    ''' <summary>
    ''' Builds "DisplayName {unit}" from table rows: column 2 is the display name and column 1 the
    ''' unit category ID. The unit comes from the category's ImperialUnit or MetricUnit. An unknown
    ''' name comes back unchanged, and category 0 or an empty category table gives the bare display
    ''' name.
    ''' </summary>
    Function GetPropertyDisplayname(ByVal internalName As String, ByVal UnitType As HyDrawSystem.Utilities.EnumUnitType, ByVal oUnitCategory As DataTable, ByVal oUnitDetails As DataTable) As String
        Dim oUnitCatID As Integer
        Dim odisplayName As String
        Dim filter As String

        filter = "InternalName ='" & internalName & "'"
        Dim foundRows() As DataRow = oUnitDetails.Select(filter)
        If foundRows.Length = 0 Then
            Return internalName
        End If
        odisplayName = foundRows(0).Item(2)
        oUnitCatID = foundRows(0).Item(1)
        If oUnitCatID = 0 Then
            Return odisplayName
        End If

        If oUnitCategory.Rows.Count > 0 Then
            filter = "UnitCategoryID ='" & oUnitCatID & "'"
            Dim categoryRowFound() As DataRow = oUnitCategory.Select(filter)
            Dim unitName As String
            If UnitType = HyDrawSystem.Utilities.EnumUnitType.Imperial Then
                unitName = categoryRowFound(0).Item("ImperialUnit")
            Else
                unitName = categoryRowFound(0).Item("MetricUnit")
            End If

            Return odisplayName & " {" & unitName & "}"
        Else
            Return odisplayName
        End If
    End Function
    ''' <summary>
    ''' Header text for a result column. The name in the component's own model data wins. Otherwise
    ''' the unit table supplies the display name, and the drawing's primary unit for the property's
    ''' category is appended as "Name {unit}" when one is defined. Any exception returns
    ''' "{internalName}".
    ''' </summary>
    Function GetPropertyDisplayname(ByVal internalName As String, ByRef oUnitCategory As DataTable, ByRef oUnits As HyDrawCAD2024_Utility.HyDrawUnits.Units) As String
        Dim oUnitCatID As Integer
        Dim odisplayName As String
        Try


            '' check if the property present or not in the current file
            Dim oProp As HyDrawSystem.PropertySpec = oModelData.GetPropertyByInternalName(internalName)
            ' A property already on the component keeps its local name and gets no unit suffix.
            If Not oProp Is Nothing Then
                Return oProp.Name
            End If

            Dim filter = "InternalName ='" & internalName & "'"
            Dim foundRows() As DataRow = oUnitCategory.Select(filter)
            If foundRows.Length = 0 Then
                Return internalName
            End If
            odisplayName = foundRows(0).Item(2)
            oUnitCatID = foundRows(0).Item(1)
            If oUnitCatID = 0 Then
                Return odisplayName
            End If

            ' Refreshes the shared MDataInterface data object before unit names are looked up
            ' through it.
            MDataInterface.oHyDrawData = MDataInterface.GetHyDrawGentData
            Dim unitname As String
            Dim propertyUnitCategoryID As Integer = dataComponent.GetPropertyUnitCategoryID(internalName)
            If propertyUnitCategoryID > 0 Then
                If MDataInterface.oHyDrawData.IsUnitCategoryExist(propertyUnitCategoryID) Then

                    Dim oPrimaryUnit As String
                    If oUnits.UnitCategoryExistByID(propertyUnitCategoryID) Then
                        If UnitType = HyDrawSystem.Utilities.EnumUnitType.Imperial Then
                            oPrimaryUnit = oUnits.UnitCategory(propertyUnitCategoryID).PrimaryUnitImperial
                        Else
                            oPrimaryUnit = oUnits.UnitCategory(propertyUnitCategoryID).PrimaryUnitMetric
                        End If
                        unitname = MDataInterface.oHyDrawData.GetUnitDisplayName(oPrimaryUnit)
                        If Not unitname.Trim.Equals(String.Empty) Then
                            Return odisplayName & " {" & unitname & "}"
                        End If
                    End If
                End If
            End If
            Return odisplayName
        Catch
            Return "{" & internalName & "}"
        End Try
    End Function


    ''' <summary>
    ''' Update the data grid view with the new search result
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub PopulateDataGridView(ByVal tempTable As DataTable)
        ' Binds the result through a BindingSource, replaces each header cell with an auto-filter
        ' header, renames headers, and then adds an unbound icon column at position 0. ModelCode
        ' must be present, because the icon bookkeeping is keyed on it.
        DGVModelProperties.Columns.Clear()

        Dim datasource As BindingSource
        datasource = New BindingSource(tempTable, Nothing)
        DGVModelProperties.DataSource = datasource

        ' DataSheet stays in the table for the icon loop below but gets no grid column.
        If DGVModelProperties.Columns.Contains("DataSheet") Then
            DGVModelProperties.Columns.Remove("DataSheet")
        End If
        Dim oUnitDetails = MDataInterface.GetUnitDetails()
        Dim oUnitCategories As DataTable = MDataInterface.GetUnitCategory()
        Dim oDoc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim oUnits As New HyDrawCAD2024_Utility.HyDrawUnits(oDoc, False)
        Dim ActiveUnits As HyDrawCAD2024_Utility.HyDrawUnits.Units = oUnits.Categories

        oUnits = Nothing
        For Each column As DataGridViewColumn In DGVModelProperties.Columns
            ' The auto-filter header wraps the existing cell, so sorting and the drop-down filter
            ' work on the bound column.
            column.HeaderCell = New DataGridViewAutoFilterColumnHeaderCell(column.HeaderCell)
            column.HeaderText = GetPropertyDisplayname(column.Name, oUnitCategories, ActiveUnits)

            If column.HeaderText.Trim = "" Then column.HeaderText = "{" & column.Name & "}"
            column.AutoSizeMode = DataGridViewAutoSizeColumnMode.None
            ' Columns are at least six pixels per header character, so a 20-character header gets
            ' at least 120 px.
            If column.Width < column.HeaderText.Length * 6 Then column.Width = column.HeaderText.Length * 6
        Next
        DGVModelProperties.ColumnHeadersVisible = True
        Dim oDataSheetIcon As New DataGridViewImageColumn

        With oDataSheetIcon
            .HeaderText = resManager.GetString("DataSheet")
            .Name = "Data Sheet"
            .Width = 40
        End With
        ' From here on, grid column i + 1 shows table column i, and the icon cell's Tag holds the
        ' data sheet location that CellMouseClick opens.
        DGVModelProperties.Columns.Insert(0, oDataSheetIcon)
        oDataSheetIcon = Nothing

        Try
            Dim iRow As Integer
            Dim oRowCount = tempTable.Rows.Count - 1
            For iRow = 0 To oRowCount
                If tempTable.Rows(iRow).Item("DataSheet").ToString <> String.Empty Then
                    DGVModelProperties.Rows(iRow).Cells(0).Value = My.Resources.Catalog_Alternate
                    DGVModelProperties.Rows(iRow).Cells(0).Tag = tempTable.Rows(iRow).Item("DataSheet").ToString

                    ' A repeated ModelCode overwrites the earlier entry, so the loops go on for
                    ' every row.
                    oDict(tempTable.Rows(iRow).Item("ModelCode").ToString) = tempTable.Rows(iRow).Item("DataSheet").ToString
                Else
                    'No data sheet link
                    DGVModelProperties.Rows(iRow).Cells(0).Value = My.Resources.Catalog
                    DGVModelProperties.Rows(iRow).Cells(0).Tag = String.Empty
                    oDict(tempTable.Rows(iRow).Item("ModelCode").ToString) = String.Empty
                End If

            Next
            ' The loop stops one column before the table's last column and maps table column iCol
            ' to grid column iCol + 1. That mapping only lines up while DataSheet is the table's
            ' last column.
            Dim oColumnCount = tempTable.Columns.Count - 2
            Dim iCol As Integer
            For iCol = 0 To oColumnCount
                If tempTable.Columns(iCol).DataType Is Type.GetType("System.Boolean") Then

                    DGVModelProperties.Columns(iCol + 1).ValueType = Type.GetType("System.String")
                    For iRow = 0 To tempTable.Rows.Count - 1
                        ' Boolean columns are shown as the text Yes or No. An empty cell is left
                        ' empty.
                        Dim cellText As String = tempTable.Rows(iRow).Item(iCol).ToString.Trim
                        If cellText = "" Then
                        ElseIf CBool(cellText) Then
                            DGVModelProperties.Rows(iRow).Cells(iCol + 1).Value = "Yes"
                        Else
                            DGVModelProperties.Rows(iRow).Cells(iCol + 1).Value = "No"
                        End If
                    Next

                End If
            Next

        Catch ex As Exception

        End Try

        DGVModelProperties.ClearSelection()
    End Sub

    ''' <summary>
    ''' Converts every non-empty lower and upper bound in the criteria triples, in place, from the
    ''' drawing's primary unit for the property's category to the unit the library gives for that
    ''' property. Properties without a unit category are left as typed.
    ''' </summary>
    Private Sub GetConvertedValue(ByVal DataObject As Object, ByRef SearchCriteria() As String)
        Dim oPropertyName As String
        Dim oMin As String
        Dim oMax As String
        Dim oHyDrawData As New HyDrawGenData
        Dim oDoc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim oUnits As New HyDrawCAD2024_Utility.HyDrawUnits(oDoc, False)
        Dim i As Integer
        For i = 0 To SearchCriteria.Length - 1 Step 3
            oPropertyName = SearchCriteria(i)
            ' "Any" selections become empty strings here, so they are sent as no restriction and
            ' are never converted.
            If SearchCriteria(i + 1) = resManager.GetString("Any") Then SearchCriteria(i + 1) = ""
            If SearchCriteria(i + 2) = resManager.GetString("Any") Then SearchCriteria(i + 2) = ""
            oMin = SearchCriteria(i + 1)
            oMax = SearchCriteria(i + 2)
            ' The upper bound is converted only when a lower bound exists, so a property is either
            ' fully converted or left alone.
            If oMin <> "" Then
                Dim oCategoryUnitID As Integer
                Dim oPrimaryUnit As String = String.Empty
                Dim oSelectedUnit As String
                Dim category As Integer
                Dim dataUnitType As HyDrawSystem.Utilities.EnumUnitType = oHyDrawData.GetCurrentDataUnitType()
                Dim unitNameforCategory As String = DataObject.GetPropertyUnits(oPropertyName, dataUnitType)
                category = CInt(DataObject.GetPropertyUnitCategoryID(oPropertyName))


                If category > 0 Then

                    oCategoryUnitID = category
                    If UnitType = HyDrawSystem.Utilities.EnumUnitType.Imperial Then
                        oPrimaryUnit = oUnits.Categories.UnitCategory(oCategoryUnitID).PrimaryUnitImperial
                    Else
                        oPrimaryUnit = oUnits.Categories.UnitCategory(oCategoryUnitID).PrimaryUnitMetric
                    End If
                    oSelectedUnit = unitNameforCategory
                    Dim uintIdPrimary As Integer = oHyDrawData.GetUnitIDByInternalName(oPrimaryUnit)
                    Dim uintIdSelected As Integer = oHyDrawData.GetUnitID(oSelectedUnit)
                    ' GetConvertedValue receives the ID of the drawing's primary unit, then the ID
                    ' of the library unit, and its results are stored as text back into the same
                    ' slots.
                    Dim MinTemp As String = oHyDrawData.GetConvertedValue(oMin, uintIdPrimary, uintIdSelected)
                    SearchCriteria(i + 1) = MinTemp
                    If Not oMax Is Nothing Then
                        If oMax <> "" Then
                            Dim MaxTemp As String = oHyDrawData.GetConvertedValue(oMax, uintIdPrimary, uintIdSelected)
                            SearchCriteria(i + 2) = MaxTemp
                        End If
                    End If
                End If
            End If
        Next i
        oHyDrawData.Dispose()
        oHyDrawData = Nothing
        oUnits = Nothing
    End Sub

    ''' <summary>
    ''' Same walk as GetConvertedValue, except that the target is the unit the online service
    ''' expects. MDataInterface.GetFPTUnitCollection supplies that unit, keyed by the internal name
    ''' of the unit category.
    ''' </summary>
    Private Sub GetConvertedValueFromCurrentUnitToFPTUnit(ByVal DataObject As Object, ByRef SearchCriteria() As String)
        Dim oPropertyName As String
        Dim oMin As String
        Dim oMax As String
        Dim oHyDrawData As New HyDrawGenData
        Dim oDoc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim oUnits As New HyDrawCAD2024_Utility.HyDrawUnits(oDoc, False)
        Dim oFPTUnits As New Collection
        MDataInterface.GetFPTUnitCollection(oFPTUnits)
        Dim i As Integer
        For i = 0 To SearchCriteria.Length - 1 Step 3
            oPropertyName = SearchCriteria(i)
            If SearchCriteria(i + 1) = resManager.GetString("Any") Then SearchCriteria(i + 1) = ""
            If SearchCriteria(i + 2) = resManager.GetString("Any") Then SearchCriteria(i + 2) = ""
            oMin = SearchCriteria(i + 1)
            oMax = SearchCriteria(i + 2)
            If oMin <> "" Then
                Dim oCategoryUnitID As Integer
                Dim oPrimaryUnit As String = String.Empty
                Dim oSelectedUnit As String = String.Empty
                Dim currentUnitInternalName As String = String.Empty
                Dim category As Integer = CInt(DataObject.GetPropertyUnitCategoryID(oPropertyName))

                If category > 0 Then

                    oCategoryUnitID = category
                    If UnitType = HyDrawSystem.Utilities.EnumUnitType.Imperial Then
                        oPrimaryUnit = oUnits.Categories.UnitCategory(oCategoryUnitID).PrimaryUnitImperial
                    Else
                        oPrimaryUnit = oUnits.Categories.UnitCategory(oCategoryUnitID).PrimaryUnitMetric
                    End If
                    currentUnitInternalName = oUnits.Categories.UnitCategory(oCategoryUnitID).InternalName
                    Dim uintIdPrimary As Integer = oHyDrawData.GetUnitIDByInternalName(oPrimaryUnit)
                    Dim FPTUnitID As Integer
                    Try
                        ' Categories missing from the service collection make the indexer throw.
                        ' The ID then becomes 0 and the values are sent unconverted.
                        FPTUnitID = oHyDrawData.GetUnitIDByInternalName(oFPTUnits(currentUnitInternalName))
                    Catch
                        FPTUnitID = 0
                    End Try

                    If FPTUnitID > 0 Then
                        Dim MinTemp As String = oHyDrawData.GetConvertedValue(oMin, uintIdPrimary, FPTUnitID)
                        oMin = MinTemp
                        SearchCriteria(i + 1) = oMin
                        If Not oMax Is Nothing Then
                            If oMax <> "" Then
                                Dim MaxTemp As String = oHyDrawData.GetConvertedValue(oMax, uintIdPrimary, FPTUnitID)
                                oMax = MaxTemp
                                SearchCriteria(i + 2) = oMax
                            End If
                        End If
                    End If
                End If
            End If
        Next i
        oFPTUnits = Nothing
        oHyDrawData.Dispose()
        oHyDrawData = Nothing
        oUnits = Nothing
    End Sub


    ''' <summary>
    ''' Save the selected component data and design properteis in oCompData model data object
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ButtOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtOK.Click
        ' Closing without a DialogResult still ends ShowModalDialog. SelectComponent then returns
        ' whatever SaveComponentData stored.
        SaveComponentData()
        Me.Close()
    End Sub

    ''' <summary>
    ''' Copies every grid column except the icon column into a new ModelData. The column Name, which
    ''' is the bound table column, becomes the internal name and the header text becomes the display
    ''' name. Empty cells leave the value unset. Without a current row, oCompdata stays Nothing.
    ''' </summary>
    Private Sub SaveComponentData()
        If DGVModelProperties.CurrentRow Is Nothing Then Exit Sub

        oCompdata = New HyDrawSystem.ModelData
        Dim odata As HyDrawSystem.PropertySpec


        For i = 1 To DGVModelProperties.Columns.Count - 1
            odata = New HyDrawSystem.PropertySpec
            odata.InternalName = DGVModelProperties.Columns(i).Name
            odata.Name = DGVModelProperties.Columns(i).HeaderText
            If DGVModelProperties.CurrentRow.Cells(i).Value IsNot Nothing Then
                odata.Value = DGVModelProperties.CurrentRow.Cells(i).Value.ToString
            End If

            oCompdata.AddProperty(odata)
            odata = Nothing
        Next

        SelectModelDataSheet = Nothing

        ' Only online and certified results carry a data sheet back to the caller. For local
        ' results SelectModelDataSheet stays Nothing.
        If rbVESTOnlineData.Checked Or RbtOEM.Checked Then
            Dim ModelCatalogFile As String = DGVModelProperties.CurrentRow.Cells(0).Tag
            If ModelCatalogFile Is Nothing Then
                Exit Sub
            End If
            Try
                If ModelCatalogFile.Trim <> String.Empty Then
                    GetDocInfo(ModelCatalogFile)
                End If
            Catch ex As Exception
                Exit Sub

            End Try
        End If

    End Sub

    ''' <summary>
    ''' Splits a data sheet location into file name and folder for a LinkedDocument. Whichever of
    ''' "\" and "/" occurs last is the separator. For "a/b\c.pdf" the "\" at index 3 is after the
    ''' "/" at index 1, so FileName is "c.pdf" and FolderPath is "a/b".
    ''' </summary>
    Private Sub GetDocInfo(ByVal DocFilePAth As String)
        Dim lastIndex, lastUnixIndex As Integer
        lastIndex = DocFilePAth.LastIndexOf("\")
        lastUnixIndex = DocFilePAth.LastIndexOf("/")
        Dim FileDelimeter As String = "\"
        If lastIndex < lastUnixIndex Then FileDelimeter = "/"

        Dim FileExtension As String() = DocFilePAth.Split(FileDelimeter)
        Dim DocFileName As String = FileExtension(FileExtension.Length - 1)
        SelectModelDataSheet = New HyDrawSystem.LinkedDocument
        SelectModelDataSheet.FileName = DocFileName
        SelectModelDataSheet.FolderPath = DocFilePAth.Replace(FileDelimeter & DocFileName, String.Empty)
        SelectModelDataSheet.Description = resManager.GetString("DataSheet")
    End Sub

    Private Sub ButtCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtCancel.Click
        Me.Close()
    End Sub
    Private Sub ButtSearch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtSearch.Click
        ' A fresh ModelCode map for every search, so that icons from an earlier result can never
        ' be applied to this one.
        oDict = New Dictionary(Of String, String)

        Try
            Me.Cursor = Cursors.WaitCursor
            DGVModelProperties.DataSource = Nothing
            DGVModelProperties.Columns.Clear()

            If rbVESTOnlineData.Checked = True Then

                ' Evaluation copies skip the service check and are treated as valid online users.
                If IsEvalVersion Then
                    ValidOnlineDataUser = True
                Else

                    StatusLbl.Visible = True
                    StatusLbl.Text = resManager.GetString("ConnectingDot")
                    System.Windows.Forms.Application.DoEvents()

                    ' Only a failed validation without a service error is cached in
                    ' OnlineDataUserValidated. A valid user is checked again on every search, and
                    ' a service error ends the search without caching anything.
                    If Not OnlineDataUserValidated Then
                        Try
                            Me.Cursor = Cursors.WaitCursor
                            Dim VestOnlineData As New HyDrawComponentDataService

                            Dim isErr As Boolean = False
                            ValidOnlineDataUser = VestOnlineData.ValidateVESTOnlineDataUser(Me.HyDrawLicenceSerialNo, isErr, SubscriptionStartDate, SubscriptionExpiryDate, SubscriptionExpired)

                            VestOnlineData = Nothing

                            If Not isErr Then
                                If Not ValidOnlineDataUser Then
                                    OnlineDataUserValidated = True


                                    Dim failedMsgBox As New SubscriptionExpired
                                    ' Cancel in the subscription dialog stops the search. Any
                                    ' other answer searches anyway, but CellMouseClick keeps OK
                                    ' disabled for an invalid online user.
                                    If (Application.ShowModalDialog(failedMsgBox) = Windows.Forms.DialogResult.Cancel) Then
                                        failedMsgBox = Nothing
                                        Exit Sub
                                    End If
                                    failedMsgBox = Nothing

                                End If
                            Else
                                Exit Sub
                            End If
                        Catch ex As Exception
                            MsgBox(resManager.GetString("FollowingErrorOccurredWhileAuthenticatingTheUser") + ex.Message, MsgBoxStyle.OkOnly, FPtMsgCaption)
                            Exit Sub

                        Finally

                            Me.Cursor = Cursors.Default
                        End Try
                    Else
                        ' Repeats the subscription prompt from the cached failed result without
                        ' contacting the service again.
                        If Not ValidOnlineDataUser Then
                            Dim failedMsgBox As New SubscriptionExpired
                            If (Application.ShowModalDialog(failedMsgBox) = Windows.Forms.DialogResult.Cancel) Then
                                failedMsgBox = Nothing
                                Exit Sub
                            End If
                            failedMsgBox = Nothing
                        End If
                    End If


                End If

            End If

            ' OK is disabled until a row of the new result is clicked, and Search is disabled so
            ' that a second search cannot start while DoEvents runs.
            ButtOK.Enabled = False
            StatusLbl.Visible = True
            StatusLbl.Text = resManager.GetString("PopulatingModels")
            ButtSearch.Enabled = False
            System.Windows.Forms.Application.DoEvents()

            ' Any exception from the search is shown to the user by the catch below. The status
            ' label, the Search button and the cursor are then restored in every case that reaches
            ' the end of the method.
            ShowSearchResults()
            System.Windows.Forms.Application.DoEvents()

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, Me.Text)
        End Try
        StatusLbl.Visible = False
        ButtSearch.Enabled = True
        Me.Cursor = Cursors.Default

    End Sub
    ''' <summary>
    ''' Displays the search component dailog and return the design data and model data object
    ''' </summary>
    ''' <param name="component"></param>
    ''' <param name="UnitType"></param>
    ''' <param name="includeAcc"></param>
    ''' <param name="AddAcc"></param>
    ''' <param name="OnLineData"></param>
    ''' <param name="DataSheet"></param>
    ''' <param name="isOEMData"></param>
    ''' <param name="OEMDatabaseName"></param>
    ''' <param name="OEMName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function SelectComponent(ByVal Component As HyDrawSystem.Component,
                                    ByVal UnitType As HyDrawSystem.Utilities.EnumUnitType,
                                    ByRef includeAcc As Boolean,
                                    ByRef AddAcc As Boolean,
                                    ByRef OnLineData As Boolean,
                                    ByRef DataSheet As HyDrawSystem.LinkedDocument,
                                    ByVal HyDrawSerialNumber As String,
                                    ByVal HyDrawVersion As String,
                                    ByVal HyDrawSubsystem As Boolean,
                                    ByVal IsEvalVersion As Boolean,
                                    Optional ByRef isOEMData As Boolean = False,
                                    Optional ByRef OEMDatabaseName As String = "", Optional OEMName As String = "") As HyDrawSystem.ModelData


        ' For a symbol bound to a certified manufacturer, the shared OEMLibList is loaded first. A
        ' service exception, an unavailable service or a manufacturer missing from the list ends
        ' the call with Nothing and opens no dialog.
        If Not OEMName Is "" Then
            OEMLibList = New OEMLibraryList(True)
            If OEMLibList.ExceptionInService Then Exit Function
            If OEMLibList.ServiceNotAvailable Then
                Dim message As String = resManager.GetString("TheSymbolBelongsToThe^ManufacturernameLibraryButCurrentlyTheyAreNotOfferingAnyData")
                MsgBox(message.Replace("^ManufacturerName", OEMName), MsgBoxStyle.OkOnly, resManager.GetString("SelectFromLibrary"))
                Exit Function
            End If

            If Not OEMLibList.GetAllManufacturers.Contains(OEMName) Then
                Dim message As String = resManager.GetString("TheSymbolBelongsToThe^ManufacturernameLibraryButCurrentlyTheyAreNotOfferingAnyData")
                MsgBox(message.Replace("^ManufacturerName", OEMName), MsgBoxStyle.OkOnly, resManager.GetString("SelectFromLibrary"))
                Exit Function
            End If
        End If

        ' Everything is configured on a new instance rather than on this one. OEMLibList is
        ' shared, so the new instance sees the list loaded above.
        Dim ocomponentselect As New FComponentSelect
        ocomponentselect.dataComponent = New ComponentData
        Dim compType As String = Component.InternalProperties.Item("ComponentType").Value
        Dim shapeName As String = Component.InternalProperties.Item("SymbolName").Value
        Dim libName As String = Component.InternalProperties.Item("LibraryName").Value

        ocomponentselect.IsEvalVersion = IsEvalVersion
        ocomponentselect.compType = compType
        ocomponentselect.shapeName = shapeName
        ocomponentselect.libName = libName

        ocomponentselect.oDesignData = Component.DesignData
        ocomponentselect.oModelData = Component.ModelData

        ocomponentselect.UnitType = UnitType
        ocomponentselect.HyDrawLicenceSerialNo = HyDrawSerialNumber
        ocomponentselect.HyDrawVersionNumber = HyDrawVersion
        ' The Boolean is stored as "True" or "False" text and read back with CBool in Form_Load.
        ocomponentselect.IsSubSystem = HyDrawSubsystem


        If Not OEMName Is "" Then
            ocomponentselect.OEMName = OEMName
        End If


        Dim ptr As New HyDrawGenData
        ' The application ID is resolved through a temporary HyDrawGenData, which is disposed
        ' straight away.
        ocomponentselect.ApplicationId = ptr.GetApplicationID(Component.Application)
        ptr.Dispose()
        ptr = Nothing

        ' Blocks until the dialog closes; everything below reads the state the user left.
        Application.ShowModalDialog(ocomponentselect)


        ' The accessory choices and the online flag are copied out whether or not a model was
        ' chosen, so callers should check the returned value first.
        If ocomponentselect.ChkIncludeAcces.Checked Then
            includeAcc = True
        Else
            includeAcc = False
        End If

        If ocomponentselect.RadAdd.Checked Then
            AddAcc = True
        Else
            AddAcc = False
        End If

        DataSheet = ocomponentselect.SelectModelDataSheet
        OnLineData = ocomponentselect.rbVESTOnlineData.Checked

        If ocomponentselect.OEMName IsNot "" Then
            isOEMData = ocomponentselect.RbtOEM.Checked
        End If

        ' The database name is looked up again from the certified combobox's selection, and only
        ' when a model was actually returned.
        If isOEMData Then
            If Not ocomponentselect.oCompdata Is Nothing Then
                OEMDatabaseName = OEMLibList.GetOEMDatabaseName(ocomponentselect.OEMManufacturerCombobox.Items.IndexOf(ocomponentselect.OEMManufacturerCombobox.Text))
            End If
        End If

        Dim selectedData As HyDrawSystem.ModelData = ocomponentselect.oCompdata
        ocomponentselect.Dispose()
        Return selectedData
    End Function

    ''' <summary>
    ''' TryParse uses the current culture and leaves 0 when parsing fails, so "abc" and "" both give
    ''' 0.
    ''' </summary>
    Private Function DoubleFromString(ByVal Value As String) As Double
        DoubleFromString = Nothing
        System.Double.TryParse(Value, DoubleFromString)
    End Function

    Private Function GetSearchDeviationValue(ByVal Value As String, ByVal DevPercent As Double) As Double
        Return DevPercent
    End Function


    Private Sub butDesignProp1_Click(ByVal sender As System.Object,
           ByVal e As System.EventArgs)


        Dim result As Boolean
        Dim oPropSpec As HyDrawSystem.PropertySpec

        oPropSpec = GetNewParamaeter()
        If oPropSpec Is Nothing Then Exit Sub

        Dim oPropMasterTable As DataTable

        oPropMasterTable = dataComponent.GetDesignProperties(oPropSpec.InternalName)

    End Sub

    Private Function GetNewParamaeter() As HyDrawSystem.PropertySpec
        Dim i As Integer
        Dim DispName() As String = Nothing
        Dim PropSpec() As HyDrawSystem.PropertySpec = Nothing
        Dim Index As Integer
        For i = 0 To oDesignData.PropertyCount - 1
            Dim designpropid As Integer = dataComponent.GetDesignPropLinkedModelPropertyID(oDesignData.Item(i).InternalName)
            Dim PropName As String = dataComponent.GetPropertyInternalName(designpropid)
            If Not IsProipertyUsed(PropName) Then
                ReDim Preserve DispName(Index), PropSpec(Index)
                DispName(Index) = dataComponent.GetPropertyDisplayname(designpropid, UnitType)
                PropSpec(Index) = oDesignData.Item(i)
                Index = Index + 1
            End If
        Next
        Dim SelForm As New SelectProperty
        Dim SelectedIndex As Integer = SelForm.ShowSelectProperty(DispName)
        SelForm = Nothing
        ' Return -1 if no parameter selected.
        If SelectedIndex >= 0 Then
            ' Return selected PropertySpecobj
            Return PropSpec(SelectedIndex)
        Else
            Return Nothing
        End If
    End Function


    Private Sub butDesignProp2_Click(ByVal sender As System.Object,
           ByVal e As System.EventArgs)

        Dim oPropSpec As HyDrawSystem.PropertySpec

        oPropSpec = GetNewParamaeter()
        If oPropSpec Is Nothing Then Exit Sub
        Dim oPropMasterTable As DataTable
        oPropMasterTable = dataComponent.GetDesignProperties(oPropSpec.InternalName)
    End Sub



    Private Sub butDesignProp3_Click(ByVal sender As System.Object,
           ByVal e As System.EventArgs)

        Dim oPropSpec As HyDrawSystem.PropertySpec

        oPropSpec = GetNewParamaeter()
        If oPropSpec Is Nothing Then Exit Sub
        Dim oPropMasterTable As DataTable
        oPropMasterTable = dataComponent.GetDesignProperties(oPropSpec.InternalName)
    End Sub

    Private Function IsProipertyUsed(ByVal PropName As String) As Boolean
        If lblDesignPropTest.Tag = PropName Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Turning accessories on for the local or certified source picks Replace when neither option
    ''' is set, because the online handler clears both.
    ''' </summary>
    Private Sub ChkIncludeAcces_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChkIncludeAcces.CheckedChanged
        If ChkIncludeAcces.Checked Then
            panelAccessories.Enabled = True
            If RbtOEM.Checked = True OrElse rbLocalComponentData.Checked = True Then
                If RadReplace.Checked = False AndAlso RadAdd.Checked = False Then
                    RadReplace.Checked = True
                End If
            End If
        Else
            panelAccessories.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Online mode allows only symbol-linked model-code searches without accessories. The
    ''' manufacturer list is rebuilt before the master comboboxes are reloaded from the service, and
    ''' the choice is saved as "fpt" for the next time the dialog opens.
    ''' </summary>
    Private Sub rbVESTOnlineData_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbVESTOnlineData.CheckedChanged
        If rbVESTOnlineData.Checked Then

            rbAllModels.Checked = False
            rbAllModels.Enabled = False
            rbLinkedModels.Checked = True
            rbLocalComponentData.Checked = False
            RbtOEM.Checked = False

            If Not OEMManufacturerCombobox Is Nothing Then
                OEMManufacturerCombobox.Visible = False
                ComManufacturer.Visible = True
            End If
            IsUserOnlineData = False

            ChkIncludeAcces.Checked = False
            ChkIncludeAcces.Enabled = False

            RadReplace.Checked = False
            RadAdd.Checked = False
            panelAccessories.Enabled = False

            LblModelCode.Text = resManager.GetString("ModelCode")
            IsModelCodeSearch = True

            ButtOK.Enabled = False
            My.Settings.IsSearchUsing = "fpt"
            My.Settings.Save()
            DGVModelProperties.Columns.Clear()
            PopulateManufacturerCombo()
            UpdateMasterControls()
        End If
    End Sub
    ''' <summary>
    ''' Switching between linked and all models makes the displayed result stale, so OK waits for a
    ''' new row click.
    ''' </summary>
    Private Sub rbAllModels_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbAllModels.CheckedChanged
        ButtOK.Enabled = False
    End Sub

    Private Function PopulateLinkedDoc(ByVal LinkedDocDataRow As DataRow) As HyDrawSystem.LinkedDocument
        ' Extract linked document information from the tabledata row
        Dim oLinkedDoc As New HyDrawSystem.LinkedDocument
        Dim FileName As String = LinkedDocDataRow(1)
        Dim Description As String = LinkedDocDataRow(2)
        Dim FilePath As String = LinkedDocDataRow(3)
        Dim CommonPath As String = LinkedDocDataRow(4)
        Dim IsExternal As Boolean = LinkedDocDataRow(5)

        oLinkedDoc.FileName = FileName
        oLinkedDoc.Description = Description

        If IsExternal = False Then
            If Not FilePath.StartsWith("\") Then
                oLinkedDoc.FolderPath = CommonPath & "\" & FilePath
            Else
                oLinkedDoc.FolderPath = CommonPath & FilePath
            End If

        Else
            If Not FilePath.StartsWith("/") Then
                oLinkedDoc.FolderPath = CommonPath & "/" & FilePath
            Else
                oLinkedDoc.FolderPath = CommonPath & FilePath
            End If

        End If

        Return oLinkedDoc
    End Function


    ''' <summary>
    ''' Returning to the local library restores accessories and All models, and reapplies the model
    ''' code or part number setting from the search criteria file. The manufacturer list and master
    ''' lists are rebuilt from the local library, and the choice is saved as "local".
    ''' </summary>
    Private Sub rbLocalComponentData_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbLocalComponentData.CheckedChanged
        If rbLocalComponentData.Checked Then
            ChkIncludeAcces.Enabled = True
            rbVESTOnlineData.Checked = False
            RbtOEM.Checked = False


            ButtOK.Enabled = False
            If Not OEMManufacturerCombobox Is Nothing Then
                OEMManufacturerCombobox.Visible = False
                ComManufacturer.Visible = True
            End If
            rbAllModels.Enabled = True
            If SearchCriteriaSettings.SearchUsing = "MODELCODE" Then
                LblModelCode.Text = resManager.GetString("ModelCode")
                IsModelCodeSearch = True
            ElseIf SearchCriteriaSettings.SearchUsing = "PARTNUMBER" Then
                LblModelCode.Text = resManager.GetString("PartNumber")
                IsModelCodeSearch = False
            End If
            DGVModelProperties.Columns.Clear()
            PopulateManufacturerCombo()
            UpdateMasterControls()

            ' Save the search option from local and online data
            My.Settings.IsSearchUsing = "local"
            My.Settings.Save()

        End If
    End Sub

    Private Sub FComponentSelect_ResizeBegin(sender As Object, e As EventArgs) Handles Me.ResizeBegin
    End Sub

    ''' <summary>
    ''' Positions the form on screen and applies the saved source once more. A radio button that is
    ''' already checked raises no CheckedChanged, so only a saved value that differs from the
    ''' current source switches anything.
    ''' </summary>
    Private Sub FComponentSelect_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        HyDrawCAD2024_Utility.CUtility.GetFormLocationAsPerScreen(Me)

        If My.Settings.IsSearchUsing.ToLowerInvariant() = "local" Then
            rbLocalComponentData.Checked = True
        ElseIf My.Settings.IsSearchUsing.ToLowerInvariant() = "fpt" Then
            rbVESTOnlineData.Checked = True
        ElseIf My.Settings.IsSearchUsing.ToLowerInvariant() = "oem" Then
            RbtOEM.Checked = True
        End If
    End Sub
    ''' <summary>
    ''' Rebinding creates the rows again and leaves the unbound icon column blank, so icons and Tags
    ''' are restored from oDict by ModelCode. During the binding in PopulateDataGridView, oDict is
    ''' still empty, which skips this loop, and PopulateDataGridView fills the icons itself
    ''' afterwards.
    ''' </summary>
    Private Sub DGVModelProperties_DataBindingComplete(sender As Object, e As DataGridViewBindingCompleteEventArgs) Handles DGVModelProperties.DataBindingComplete

        Dim headerText As String =
            DataGridViewAutoFilterColumnHeaderCell.GetFilterStatus(DGVModelProperties)

        If DGVModelProperties IsNot Nothing Then
            If DGVModelProperties.Rows.Count > 0 Then
                Dim temptablemodelcode As String = String.Empty
                For i = 0 To DGVModelProperties.Rows.Count - 1

                    temptablemodelcode = DGVModelProperties.Rows(i).Cells("ModelCode").Value

                    If oDict.Count > 0 Then
                        If oDict.ContainsKey(temptablemodelcode) Then
                            If oDict(temptablemodelcode) = String.Empty Then
                                DGVModelProperties.Rows(i).Cells(0).Value = My.Resources.Catalog
                                DGVModelProperties.Rows(i).Cells(0).Tag = ""

                            Else
                                DGVModelProperties.Rows(i).Cells(0).Value = My.Resources.Catalog_Alternate
                                DGVModelProperties.Rows(i).Cells(0).Tag = oDict.Item(temptablemodelcode)

                            End If


                        End If

                    End If

                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Alt+Down or Alt+Up opens the filter list of the current column's auto-filter header, the
    ''' keyboard route to the same list the header button opens.
    ''' </summary>
    Private Sub DGVModelProperties_KeyDown(sender As Object, e As KeyEventArgs) Handles DGVModelProperties.KeyDown
        If e.Alt AndAlso (e.KeyCode = Keys.Down OrElse e.KeyCode = Keys.Up) Then
            Dim headerCell =
                TryCast(DGVModelProperties.CurrentCell.OwningColumn.HeaderCell,
                        DataGridViewAutoFilterColumnHeaderCell)
            If headerCell IsNot Nothing Then
                headerCell.ShowDropDownList()
                e.Handled = True
            End If
        End If
    End Sub
    ''' <summary>
    ''' Any click on a data row enables OK, except for an online user who failed validation. A click
    ''' in the icon column of a row with a data sheet hands the location to the shell, and
    ''' IsOpenableDataSheet rules out what may not be opened.
    ''' </summary>
    Private Sub DGVModelProperties_CellMouseClick(sender As Object, e As DataGridViewCellMouseEventArgs) Handles DGVModelProperties.CellMouseClick

        Dim rowIndex As Integer = e.RowIndex

        If rowIndex >= 0 Then
            ButtOK.Enabled = True
            If rbVESTOnlineData.Checked And Not ValidOnlineDataUser Then
                ButtOK.Enabled = False
            End If
            If e.ColumnIndex = 0 And DGVModelProperties.Rows(rowIndex).Cells(0).Tag <> String.Empty Then
                Dim url As String = DGVModelProperties.Rows(rowIndex).Cells(0).Tag
                If IsOpenableDataSheet(url) Then
                    Try
                        System.Diagnostics.Process.Start(url)
                    Catch
                        MsgBox(resManager.GetString("CouldNotOpenFile") + " " + url + ".", MsgBoxStyle.OkOnly, Me.Text)
                    End Try
                Else
                    MsgBox(resManager.GetString("CouldNotOpenFile") + " " + url + ".", MsgBoxStyle.OkOnly, Me.Text)
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Local data sheets may be any path the shell accepts. For online and certified results, only
    ''' absolute http or https URIs qualify.
    ''' </summary>
    Private Function IsOpenableDataSheet(ByVal location As String) As Boolean
        If Not (rbVESTOnlineData.Checked Or RbtOEM.Checked) Then Return True
        Dim link As System.Uri = Nothing
        If Not System.Uri.TryCreate(location, System.UriKind.Absolute, link) Then Return False
        Return link.Scheme = System.Uri.UriSchemeHttp OrElse link.Scheme = System.Uri.UriSchemeHttps
    End Function

    Private Sub DGVModelProperties_CellMouseLeave(sender As Object, e As DataGridViewCellEventArgs) Handles DGVModelProperties.CellMouseLeave
        Cursor = Cursors.Default
    End Sub
    ''' <summary>
    ''' The hand cursor appears only over icons whose row has a data sheet, matching the rows that
    ''' CellMouseClick will open.
    ''' </summary>
    Private Sub DGVModelProperties_CellMouseMove(sender As Object, e As DataGridViewCellMouseEventArgs) Handles DGVModelProperties.CellMouseMove
        Dim rowIndex As Integer = e.RowIndex
        If rowIndex >= 0 Then
            If e.ColumnIndex = 0 And DGVModelProperties.Rows(rowIndex).Cells(0).Tag <> String.Empty Then
                Cursor = Cursors.Hand
            Else
                Cursor = Cursors.Default
            End If
        Else
            Cursor = Cursors.Default
        End If

    End Sub

    ''' <summary>
    ''' Columns are sized to their content only once a data source is bound.
    ''' </summary>
    Private Sub DGVModelProperties_BindingContextChanged(sender As Object, e As EventArgs) Handles DGVModelProperties.BindingContextChanged
        If DGVModelProperties.DataSource Is Nothing Then Exit Sub

        DGVModelProperties.AutoResizeColumns()
    End Sub

    Private Sub tsmSubscriptionInformation_Click(sender As Object, e As EventArgs)
        If Not OnlineDataUserValidated Then
            Try
                Me.Cursor = Cursors.WaitCursor
                Dim VestOnlineData As New HyDrawComponentDataService

                Dim isErr As Boolean = False


                ValidOnlineDataUser = VestOnlineData.ValidateVESTOnlineDataUser(Me.HyDrawLicenceSerialNo, isErr, SubscriptionStartDate, SubscriptionExpiryDate, SubscriptionExpired)

                VestOnlineData = Nothing

                If Not isErr Then
                    OnlineDataUserValidated = True
                Else
                    Exit Sub
                End If

            Catch ex As Exception
                MsgBox(resManager.GetString("FollowingErrorOccurredWhileAuthenticatingTheUser") + " " + ex.Message, MsgBoxStyle.OkOnly, FPtMsgCaption)
                Exit Sub

            Finally
                Me.Cursor = Cursors.Default
            End Try

        End If

        If ValidOnlineDataUser Then
            Dim oSubscriptionDetail As New SubscriptionDetails(SubscriptionStartDate, SubscriptionExpiryDate, Me.HyDrawLicenceSerialNo, Me.HyDrawVersionNumber)
            Application.ShowModalDialog(oSubscriptionDetail)
            oSubscriptionDetail = Nothing

        Else

            If Not SubscriptionExpired Then
                MsgBox(resManager.GetString("YouHaveNotSubscribedToThisService"), MsgBoxStyle.OkOnly, FPtMsgCaption)
            Else
                If SubscriptionExpired Then
                    MsgBox(resManager.GetString("YourSubscrptionHasBeenExpired"), MsgBoxStyle.OkOnly, FPtMsgCaption)
                End If
            End If
        End If

    End Sub

    Private Sub ViewDataLibraryToolStripMenuItem1_Click(sender As Object, e As EventArgs)
        Try
            System.Diagnostics.Process.Start("http://www.cydevik.com/ComponentData.htm")
        Catch ex As Exception

        End Try
    End Sub

    Private Sub ContactToolStripMenuItem1_Click(sender As Object, e As EventArgs)
        Try
            System.Diagnostics.Process.Start("http://www.cydevik.com/Contact-Us.htm")
        Catch ex As Exception

        End Try
    End Sub

    Private Sub UsageTermsAndCondtionsToolStripMenuItem_Click(sender As Object, e As EventArgs)
        Try
            System.Diagnostics.Process.Start("http://www.cydevik.com/Terms-and-Conditions-Disclaimer.htm")
        Catch ex As Exception

        End Try

    End Sub

    Private Sub rbUserOnlineData_CheckedChanged(sender As Object, e As EventArgs)
        ButtOK.Enabled = True
        DGVModelProperties.Rows.Clear()

    End Sub
    Private Sub savesettings()
        If rbLocalComponentData.Checked Then
            panelAccessories.Enabled = True
            ChkIncludeAcces.Enabled = True
            rbVESTOnlineData.Checked = False
            Return
        End If

        If RbtOEM.Checked Then
            rbVESTOnlineData.Checked = False
            rbLocalComponentData.Checked = False
            ChkIncludeAcces.Enabled = True
            panelAccessories.Enabled = True
            Return
        End If

        If rbVESTOnlineData.Checked Then
            rbAllModels.Checked = False
            rbAllModels.Enabled = False
            rbLinkedModels.Checked = True

            ComManufacturer.Enabled = False
            LblModelFamily.Enabled = False

        End If


    End Sub

    Private Sub ToolStripMenuItem1_Click(sender As Object, e As EventArgs)
        Dim hyexp As New HyDrawException

        hyexp.ShowHyDrawInformation()


        hyexp = Nothing
    End Sub

    Private Sub ToolStripMenuItem2_Click(sender As Object, e As EventArgs)

        Dim VestOnlineData As New HyDrawComponentDataService
        Dim usagelimited As Boolean = False
        If VestOnlineData.ISUserDataAvailable(HyDrawLicenceSerialNo) Then
            Dim users As String() = VestOnlineData.UserLicenseUsed(HyDrawLicenceSerialNo, usagelimited)
            Dim msg As String = String.Empty
            For i As Integer = 0 To users.Length - 1

                msg = msg & (i + 1) & "." & users(i)

                msg = msg & vbNewLine
            Next

            Dim umsgBox As New UserOnlineMsgBox(msg)
            Application.ShowModalDialog(umsgBox)
            umsgBox = Nothing
        Else

            Dim MsgBoxWindowAccess As String = resManager.GetString("YouDoNotHaveAccessToThisFacilityPleaseContactToSupport@cymero.comIfYouHaveBeenProvidedToThisFacililtyAndItIsNotWorking")
            Dim failedMsgBox As New HyDrawException

            failedMsgBox = Nothing
        End If
        VestOnlineData = Nothing

    End Sub

    Private Sub tsmDataAccessSettings_Click(sender As Object, e As EventArgs)
        Try
            Me.Cursor = Cursors.WaitCursor
            Dim oManufacturers As New ManufacturerNames(HyDrawLicenceSerialNo, IsUserOnlineData)
            oManufacturers.ShowSettingsOption()
            oManufacturers = Nothing


        Catch ex As Exception

        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub
    ''' <summary>
    ''' Sorting reorders the bound rows, but the unbound icon cells do not move with them, so icons
    ''' and Tags are rebuilt from oDict by each row's ModelCode.
    ''' </summary>
    Private Sub DGVModelProperties_Sorted(sender As Object, e As EventArgs) Handles DGVModelProperties.Sorted
        If DGVModelProperties IsNot Nothing Then
            If DGVModelProperties.Rows.Count > 0 Then
                Dim temptablemodelcode As String = String.Empty
                For i = 0 To DGVModelProperties.Rows.Count - 1

                    temptablemodelcode = DGVModelProperties.Rows(i).Cells("ModelCode").Value

                    If oDict.Count > 0 Then
                        If oDict.ContainsKey(temptablemodelcode) Then
                            If oDict(temptablemodelcode) = String.Empty Then
                                DGVModelProperties.Rows(i).Cells(0).Value = My.Resources.Catalog
                                DGVModelProperties.Rows(i).Cells(0).Tag = ""

                            Else
                                DGVModelProperties.Rows(i).Cells(0).Value = My.Resources.Catalog_Alternate
                                DGVModelProperties.Rows(i).Cells(0).Tag = oDict.Item(temptablemodelcode)

                            End If
                        End If
                    End If
                Next
            End If
        End If

    End Sub
    ''' <summary>
    ''' Restores the starting search state: the component's family, an empty code, "All"
    ''' manufacturers and every dynamic criterion cleared. Textboxes become empty and comboboxes are
    ''' set to "Any". The certified combobox keeps its locked selection.
    ''' </summary>
    Private Sub ButtnClear_Click(sender As Object, e As EventArgs) Handles ButtnClear.Click


        TxtModelFamily.Text = oModelFamily
        TxtModelCode.Text = String.Empty
        If Not RbtOEM.Checked Then
            If ComManufacturer.Items.Count > 0 Then
                ComManufacturer.SetItemCheckState(0, CheckState.Checked)
                ComManufacturer.Text = resManager.GetString("All")
            End If
        End If
        Dim oControls As Control.ControlCollection
        oControls = PanelFirstSearchProperty.Controls
        For i As Integer = oControls.Count - 1 To 0 Step -1
            Dim o As Control = oControls(i)
            If o.Name <> "TextParameterTest" And o.Name <> "LblParameterTest" Then
                If TypeOf o Is TextBox Then
                    o.Text = ""
                ElseIf TypeOf o Is ComboBox Then
                    o.Text = resManager.GetString("Any")
                End If
            End If
        Next

    End Sub
    ''' <summary>
    ''' Update the  design property combox value
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub UpdateMasterControls()
        ' Reloads the list of every master-table combobox, identified by the table name in its
        ' Tag, from the currently selected source. Comboboxes for data type 4 and those whose
        ' table was empty never received a Tag and are skipped.
        Dim oControl As Control
        Dim oComboControl As ComboBox

        Try
            Dim i As Integer

            For i = 0 To PanelFirstSearchProperty.Controls.Count - 1
                oControl = PanelFirstSearchProperty.Controls.Item(i)
                If TypeOf oControl Is ComboBox Then
                    oComboControl = DirectCast(oControl, ComboBox)
                    If Not oComboControl.Tag Is Nothing Then
                        If Not UpdateControls(oComboControl, oComboControl.Tag) Then
                            Dim oDisNumber As String = oComboControl.Name
                            oDisNumber = oDisNumber.Replace("txtDesignProp", "")
                            oDisNumber = oDisNumber.Replace("Comb", "")
                            Dim oHeaderControls() As Control
                            oHeaderControls = PanelFirstSearchProperty.Controls.Find("lblDesignProp" & oDisNumber, True)

                            If oHeaderControls.Length = 1 Then
                                oComboControl.Visible = False
                                oHeaderControls(0).Visible = False
                            End If

                        End If


                    End If

                End If

            Next
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Loads the first column of the master table from the source whose radio button is checked.
    ''' One row gives a fixed, disabled selection. Several rows give "Any" followed by the values.
    ''' No table or an empty one gives a disabled "Any". The Tag is stored only when rows exist, and
    ''' the result is always True.
    ''' </summary>
    Private Function UpdateControls(ByRef ComboControl As ComboBox, oTableName As String) As Boolean
        Dim oMasterTable As DataTable
        ' NOTE This table name property should be in the propertyvalue
        If rbVESTOnlineData.Checked Then

            Dim obj As New HyDrawComponentDataService

            oMasterTable = obj.GetMasterTableByComponentType(compType, oTableName)

            obj = Nothing

        ElseIf rbLocalComponentData.Checked Then

            oMasterTable = dataComponent.GetMasterTableByComponentType(compType, oTableName)
        ElseIf RbtOEM.Checked Then
            Dim obj As New OEMComponentDataService
            oMasterTable = obj.GetMasterTableByComponentType(OEMLibList.GetOEMDatabaseName(Me.OEMManufacturerCombobox.Items.IndexOf(Me.OEMManufacturerCombobox.Text)), compType, oTableName)
            obj = Nothing
        End If

        If Not oMasterTable Is Nothing Then
            If oMasterTable.Rows.Count > 0 Then
                ComboControl.Items.Clear()
                If oMasterTable.Rows.Count = 1 Then
                    ComboControl.Items.Add(oMasterTable.Rows(0)(0).ToString)
                    ComboControl.Text = ComboControl.Items(0)
                    ComboControl.Enabled = False
                Else
                    ComboControl.Enabled = True
                    ComboControl.Items.Add(resManager.GetString("Any"))
                    Dim i As Integer
                    For i = 0 To oMasterTable.Rows.Count - 1
                        Dim o As String = oMasterTable.Rows(i)(0).ToString
                        ComboControl.Items.Add(o)
                    Next i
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
    Private Sub ComManufacturer_KeyPress(sender As Object, e As KeyPressEventArgs) Handles ComManufacturer.KeyPress
        ComManufacturer.Text = sender.windowtext
    End Sub

    ''' <summary>
    ''' Shows the full joined selection as a tooltip, since the combobox may be too narrow to
    ''' display it.
    ''' </summary>
    Private Sub ComManufacturer_MouseHover(sender As Object, e As EventArgs) Handles ComManufacturer.MouseHover
        TooTip1.SetToolTip(ComManufacturer, ComManufacturer.Text)
        TooTip1.ShowAlways = True

    End Sub

    ''' <summary>
    ''' Puts "Any" back at the top of master comboboxes that lack it, selects it and enables the
    ''' box. This undoes the fixed single-value state that UpdateControls sets when a table has
    ''' exactly one row.
    ''' </summary>
    Private Sub InsertAnyInMasterControl()
        Dim oControl As Control
        Dim oComboControl As ComboBox

        Dim i As Integer

        For i = 0 To PanelFirstSearchProperty.Controls.Count - 1
            oControl = PanelFirstSearchProperty.Controls.Item(i)

            If TypeOf oControl Is ComboBox Then
                oComboControl = DirectCast(oControl, ComboBox)
                If Not oComboControl.Tag Is Nothing Then

                    If Not oComboControl.Items.Contains(resManager.GetString("Any")) Then
                        oComboControl.Items.Insert(0, resManager.GetString("Any"))
                        oComboControl.SelectedIndex = 0
                        oComboControl.Enabled = True
                    End If
                End If

            End If

        Next

    End Sub
    ''' <summary>
    ''' If Model family value changed then update the master table comoboxes once
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub TxtModelFamily_LostFocus(sender As Object, e As EventArgs) Handles TxtModelFamily.LostFocus
        ' Only a real change of family counts. Among the sources, only the online one then reopens
        ' the master lists.
        If TxtModelFamily.Text <> oModelFamily Then
            oModelFamily = TxtModelFamily.Text
            If rbVESTOnlineData.Checked Then
                InsertAnyInMasterControl()
            End If
        End If

    End Sub

    Private Sub OEMManufacturerCombobox_SelectedIndexChanged(sender As Object, e As EventArgs)

        If OEMManufacturerCombobox.Text <> "" Then
            ' SaveSetting writes the chosen certified manufacturer to the registry under
            ' application "CAD", section "Type", key "Lib".
            SaveSetting("CAD", "Type", "Lib", OEMManufacturerCombobox.Text)

        End If

    End Sub

    ''' <summary>
    ''' Creates the certified manufacturer combobox on first use and attaches its handler, then
    ''' swaps it with ComManufacturer. Certified searches always use model codes. Master lists are
    ''' reloaded before the manufacturer combobox is refilled, and the choice is saved as "oem".
    ''' </summary>
    Private Sub RbtOEM_CheckedChanged(sender As Object, e As EventArgs) Handles RbtOEM.CheckedChanged
        If RbtOEM.Checked Then

            ' The combobox is created only once per form, so its SelectedIndexChanged handler is
            ' attached only once.
            If OEMManufacturerCombobox Is Nothing Then
                OEMManufacturerCombobox = New ComboBox

                OEMManufacturerCombobox.Name = "cmbOEMManufacturer"
                OEMManufacturerCombobox.AccessibleName = "cmbOEMManufacturer"
                OEMManufacturerCombobox.Size = ComManufacturer.Size
                OEMManufacturerCombobox.Location = ComManufacturer.Location
                OEMManufacturerCombobox.Anchor = ComManufacturer.Anchor
                OEMManufacturerCombobox.DropDownStyle = ComboBoxStyle.DropDownList
                OEMManufacturerCombobox.FormattingEnabled = True
                OEMManufacturerCombobox.Visible = True
                AddHandler OEMManufacturerCombobox.SelectedIndexChanged, AddressOf OEMManufacturerCombobox_SelectedIndexChanged
                ComManufacturer.Visible = False
                PanelTop.Controls.Add(OEMManufacturerCombobox)
                OEMManufacturerCombobox.BringToFront()
            Else
                OEMManufacturerCombobox.Visible = True
                ComManufacturer.Visible = False
            End If


            ' The DoEvents calls let the swapped comboboxes and the new caption repaint between
            ' the slower reloads.
            System.Windows.Forms.Application.DoEvents()
            IsModelCodeSearch = True

            ButtOK.Enabled = False
            ChkIncludeAcces.Enabled = True

            rbLocalComponentData.Checked = False
            rbVESTOnlineData.Checked = False
            DGVModelProperties.Columns.Clear()

            UpdateMasterControls()
            System.Windows.Forms.Application.DoEvents()

            RbtOEM.Text = resManager.GetString("OEMCertified")
            System.Windows.Forms.Application.DoEvents()
            PopulateManufacturerCombo()
            System.Windows.Forms.Application.DoEvents()

            My.Settings.IsSearchUsing = "oem"
            My.Settings.Save()

        End If

    End Sub

End Class

Partial Public Class LibraryExplorer
    Inherits System.Windows.Forms.UserControl


#Region "OEM Declarations"
#End Region

#Region "REGION METHODS"

    ''' <summary>
    ''' Builds the component-type list for OEM data from a group table and a type table, writing the
    ''' filtered rows into oOEMComponentType and then appending their display names to CombCompType.
    ''' Items are only added here and the combo is not cleared. If CompGroup is Nothing the method
    ''' leaves both oOEMComponentType and the combo untouched.
    ''' </summary>
    Private Sub PopulateComponentTypes(CompGroup As DataTable, CompTypes As DataTable)
        Dim Language As String = resManager.GetCurrentCulture().ToString
        Dim TempCombinationString As String = String.Empty
        If CompGroup Is Nothing Then Exit Sub

        ' A concrete group is selected only when the text is neither the localized "all groups"
        ' entry nor blank; otherwise every type for the current Applicationid is listed.
        If CombCompGroup.Text <> resManager.GetString("AllComponentGroups") And CombCompGroup.Text <> "" Then
            Dim compgroudID() As DataRow
            ' With the it-IT culture the group is matched on the Italian display column when the
            ' table has one, so the text shown in CombCompGroup finds its row in either language.
            If (Language.Equals("it-IT")) Then
                If CompGroup.Columns.Contains("GroupDisplayName_IT") Then
                    compgroudID = CompGroup.Select("GroupDisplayName_IT='" + CombCompGroup.Text.Replace("'", "''") + "'")
                Else
                    compgroudID = CompGroup.Select("GroupDisplayName='" + CombCompGroup.Text.Replace("'", "''") + "'")
                End If
            Else
                compgroudID = CompGroup.Select("GroupDisplayName='" + CombCompGroup.Text.Replace("'", "''") + "'")
            End If

            ' A group whose GroupInternalName is blank takes the whole type table unfiltered. Any
            ' other group filters types by its ID.
            If compgroudID(0)("GroupInternalName").Trim = "" Then
                oOEMComponentType = New System.Data.DataTable
                If CompTypes IsNot Nothing Then oOEMComponentType = CompTypes.Copy()
            Else

                Dim componentgroupid As Integer = compgroudID(0)("ID")
                Dim SortedCompTypes() As DataRow
                ' The first Select sorts by the culture's column. If that throws, for example
                ' because ComponentType_IT is absent, it is retried sorted by ComponentType. If
                ' that also throws, SortedCompTypes stays Nothing and no type rows are added.
                Try
                    If (Language.Equals("it-IT")) Then
                        ' Keeps only types of this group and application that have a symbol and
                        ' are not subsystems. For example, group ID 4 and Applicationid 2 give
                        ' "ComponentTypeGroupID=4 And ApplicationID=2 And ...".
                        SortedCompTypes = CompTypes.Select("ComponentTypeGroupID=" + componentgroupid.ToString + " And ApplicationID=" + Applicationid.ToString + " And HasSymbol <> False AND IsSubSystems=False", "ComponentType_IT ASC")
                    Else
                        SortedCompTypes = CompTypes.Select("ComponentTypeGroupID=" + componentgroupid.ToString + " And ApplicationID=" + Applicationid.ToString + " And HasSymbol <> False AND IsSubSystems=False", "ComponentType ASC")
                    End If

                Catch
                    Try
                        SortedCompTypes = CompTypes.Select("ComponentTypeGroupID=" + componentgroupid.ToString + " And ApplicationID=" + Applicationid.ToString + " And HasSymbol <> False AND IsSubSystems=False", "ComponentType ASC")
                    Catch
                    End Try
                End Try

                ' Copying and then clearing the rows keeps the source schema, so each ItemArray
                ' added below fits the columns in the same order.
                If CompTypes IsNot Nothing Then oOEMComponentType = CompTypes.Copy()
                oOEMComponentType.Rows.Clear()
                If SortedCompTypes IsNot Nothing Then
                    For Each tipo As DataRow In SortedCompTypes
                        oOEMComponentType.Rows.Add(tipo.ItemArray)
                    Next
                End If

            End If

        Else
            oOEMComponentType = New System.Data.DataTable
            ' In the all-groups case an empty or missing type table leaves oOEMComponentType as a
            ' new, columnless table, and the loop below adds nothing.
            If CompTypes IsNot Nothing Then
                If CompTypes.Rows.Count > 0 Then
                    oOEMComponentType = CompTypes.Copy()
                    oOEMComponentType.Rows.Clear()
                    Dim SortedCompTypes() As DataRow
                    Try

                        If (Language.Equals("it-IT")) Then
                            SortedCompTypes = CompTypes.Select("ApplicationID=" + Applicationid.ToString + " And HasSymbol <> False AND IsSubSystems=False", "ComponentType_IT ASC")
                        Else
                            SortedCompTypes = CompTypes.Select("ApplicationID=" + Applicationid.ToString + " And HasSymbol <> False AND IsSubSystems=False", "ComponentType ASC")
                        End If

                    Catch
                        Try
                            SortedCompTypes = CompTypes.Select("ApplicationID=" + Applicationid.ToString + " And HasSymbol <> False AND IsSubSystems=False", "ComponentType ASC")
                        Catch
                        End Try
                    End Try
                    If SortedCompTypes IsNot Nothing Then
                        For Each tipo As DataRow In SortedCompTypes
                            oOEMComponentType.Rows.Add(tipo.ItemArray)
                        Next
                    End If
                End If
            End If
        End If

        ' Display names come from ComponentType_IT under it-IT only when that column exists, and
        ' from ComponentType otherwise.
        If oOEMComponentType IsNot Nothing Then
            For i As Integer = 0 To oOEMComponentType.Rows.Count - 1
                If (Language.Equals("it-IT")) Then
                    If oOEMComponentType.Columns.Contains("ComponentType_IT") Then
                        CombCompType.Items.Add(oOEMComponentType.Rows(i)("ComponentType_IT"))
                    Else
                        CombCompType.Items.Add(oOEMComponentType.Rows(i)("ComponentType"))
                    End If
                Else
                    CombCompType.Items.Add(oOEMComponentType.Rows(i)("ComponentType"))
                End If
            Next
        End If


    End Sub
    ''' <summary>
    ''' Fills CombCompType for whichever source is selected. Online data uses FPTComponentGroup and
    ''' FPTComponentType and writes oComponentType. OEM data uses the OEM tables and is handed to
    ''' PopulateComponentTypes. The local source adds nothing here.
    ''' </summary>
    Private Sub PopulateFPTComponentTypes()

        If rbVESTOnlineData.Checked Then
            ' The online tables are requested through GetOnlineComponents(False) when either one
            ' is missing or has no rows, before they are read below.
            If FPTComponentType Is Nothing Or FPTComponentGroup Is Nothing Then
                GetOnlineComponents(False)
            ElseIf FPTComponentGroup.Rows.Count = 0 Or FPTComponentType.Rows.Count = 0 Then
                GetOnlineComponents(False)
            End If

            Dim Language As String = resManager.GetCurrentCulture().ToString
            Dim TempCombinationString As String = String.Empty
            If CombCompGroup.Text <> resManager.GetString("AllComponentGroups") And CombCompGroup.Text <> "" Then
                Dim compgroudID() As DataRow
                If (Language.Equals("it-IT")) Then
                    If FPTComponentGroup.Columns.Contains("GroupDisplayName_IT") Then
                        compgroudID = FPTComponentGroup.Select("GroupDisplayName_IT='" + CombCompGroup.Text.Replace("'", "''") + "'")
                    Else
                        compgroudID = FPTComponentGroup.Select("GroupDisplayName='" + CombCompGroup.Text.Replace("'", "''") + "'")
                    End If
                Else
                    compgroudID = FPTComponentGroup.Select("GroupDisplayName='" + CombCompGroup.Text.Replace("'", "''") + "'")
                End If
                ' As in PopulateComponentTypes, a group with a blank GroupInternalName copies
                ' every online type without filtering or sorting.
                If compgroudID(0)("GroupInternalName").Trim = "" Then
                    oComponentType = New System.Data.DataTable
                    If FPTComponentType IsNot Nothing Then oComponentType = FPTComponentType.Copy()
                Else
                    Dim componentgroupid As Integer = compgroudID(0)("ID")
                    Dim SortedCompTypes() As DataRow
                    If (Language.Equals("it-IT")) Then
                        SortedCompTypes = FPTComponentType.Select("ComponentTypeGroupID=" + componentgroupid.ToString + " And ApplicationID=" + Applicationid.ToString + " And HasSymbol <> False AND IsSubSystems=False", "ComponentType_IT ASC")
                    Else
                        SortedCompTypes = FPTComponentType.Select("ComponentTypeGroupID=" + componentgroupid.ToString + " And ApplicationID=" + Applicationid.ToString + " And HasSymbol <> False AND IsSubSystems=False", "ComponentType ASC")
                    End If
                    If FPTComponentType IsNot Nothing Then oComponentType = FPTComponentType.Copy()
                    oComponentType.Rows.Clear()
                    ' Rows are appended in the sorted order from Select, so the combo lists types
                    ' alphabetically by the culture's name column.
                    For Each tipo As DataRow In SortedCompTypes
                        oComponentType.Rows.Add(tipo.ItemArray)
                    Next

                End If

            Else
                oComponentType = New System.Data.DataTable
                If FPTComponentType IsNot Nothing Then
                    If FPTComponentType.Rows.Count > 0 Then
                        oComponentType = FPTComponentType.Copy()
                        oComponentType.Rows.Clear()
                        Dim SortedCompTypes() As DataRow
                        If (Language.Equals("it-IT")) Then
                            ' This all-groups filter compares ApplicationID, HasSymbol and
                            ' IsSubSystems as quoted values, unlike the grouped filter above.
                            SortedCompTypes = FPTComponentType.Select("ApplicationID='" + Applicationid.ToString + "' AND HasSymbol <> '0' AND IsSubSystems = '0'", "ComponentType_IT ASC")
                        Else
                            SortedCompTypes = FPTComponentType.Select("ApplicationID='" + Applicationid.ToString + "' AND HasSymbol <> '0' AND IsSubSystems = '0'", "ComponentType ASC")
                        End If
                        For Each tipo As DataRow In SortedCompTypes
                            oComponentType.Rows.Add(tipo.ItemArray)
                        Next
                    End If

                End If
            End If

            If oComponentType IsNot Nothing Then
                For i As Integer = 0 To oComponentType.Rows.Count - 1
                    If (Language.Equals("it-IT")) Then
                        ' Under it-IT the Italian column is read directly here, without the
                        ' Columns.Contains check used for OEM data.
                        CombCompType.Items.Add(oComponentType.Rows(i)("ComponentType_IT"))
                    Else
                        CombCompType.Items.Add(oComponentType.Rows(i)("ComponentType"))
                    End If

                Next
            End If

        ElseIf RbtOEM.Checked Then
            ' OEM types are loaded only when the group combo holds more than one entry. Otherwise
            ' the method returns without touching CombCompType.
            If CombCompGroup.Items.Count > 1 Then
                ' Clearing OEMCompType first means that, whenever a group table already exists,
                ' the last branch runs and the type table is fetched again for the manufacturer
                ' currently selected in OEMManufacturerCombobox.
                OEMCompType = Nothing
                If OEMCompGroup Is Nothing And OEMCompType Is Nothing Then
                    GetOnlineComponents(False)
                ElseIf OEMCompGroup Is Nothing Then
                    If OEMManufacturerCombobox IsNot Nothing AndAlso hydrawOEMServices IsNot Nothing Then
                        ' The OEM database is chosen by the selected index of the manufacturer
                        ' combo, through OEMLibList.GetOEMDatabaseName.
                        OEMCompGroup = hydrawOEMServices.GetComponentTypeGroupOEM(OEMLibList.GetOEMDatabaseName(OEMManufacturerCombobox.SelectedIndex), OEMApplicationID, False, False)
                    End If
                ElseIf OEMCompType Is Nothing Then
                    If OEMManufacturerCombobox IsNot Nothing AndAlso hydrawOEMServices IsNot Nothing Then
                        OEMCompType = hydrawOEMServices.GetComponentTypeTableOEM(OEMLibList.GetOEMDatabaseName(OEMManufacturerCombobox.SelectedIndex))
                    End If
                End If
                PopulateComponentTypes(OEMCompGroup, OEMCompType)
                Return
            End If
            Return
        End If
    End Sub
    ''' <summary>
    ''' Rebuilds CombCompGroup from the selected source and tries to keep the previous selection.
    ''' ShowAllOption puts the localized "all groups" entry first.
    ''' </summary>
    Private Sub PopulateComponentGroup(ShowAllOption As Boolean)
        ' The text is saved before Items.Clear so it can be restored once the list is refilled.
        Dim selectedText As String = CombCompGroup.Text
        CombCompGroup.Items.Clear()
        Dim dataComponent As TalvaBex.ComponentData = New TalvaBex.ComponentData
        ' A failed connection sets the ErrorinConnection field and leaves the combo empty.
        ' PopulateManufacturerCombo checks that field and then does nothing.
        If dataComponent.ErrorInConnection = True Then
            ErrorinConnection = True
            dataComponent.Dispose()
            Exit Sub
        End If
        Dim oComponentGroup As DataTable
        Dim Language As String = resManager.GetCurrentCulture().ToString
        If rbVESTOnlineData.Checked Then
            If FPTComponentType Is Nothing Or FPTComponentGroup Is Nothing Then
                GetOnlineComponents(False)
            ElseIf FPTComponentGroup.Rows.Count = 0 Or FPTComponentType.Rows.Count = 0 Then
                GetOnlineComponents(False)
            End If
            oComponentGroup = FPTComponentGroup
        ElseIf RbtOEM.Checked Then
            ' The DoEvents calls here and below let pending window messages run while the tables
            ' load, so the panel can repaint.
            Application.DoEvents()
            Application.DoEvents()
            Application.DoEvents()
            ' The OEM group table is fetched again only when the selected OEM manufacturer's name
            ' differs from IsLastOEMmanufacturer. Otherwise the cached OEMCompGroup is reused.
            If OEMManufacturerCombobox IsNot Nothing AndAlso OEMLibList.GetOEMManufactureName(OEMManufacturerCombobox.SelectedIndex) <> IsLastOEMmanufacturer Then
                If OEMManufacturerCombobox IsNot Nothing AndAlso hydrawOEMServices IsNot Nothing Then
                    OEMCompGroup = hydrawOEMServices.GetComponentTypeGroupOEM(OEMLibList.GetOEMDatabaseName(OEMManufacturerCombobox.SelectedIndex), OEMApplicationID, False, False)
                End If
            End If
            oComponentGroup = OEMCompGroup

        Else
            ' Local data reads the groups through the ComponentData instance created above, which
            ' is then disposed.
            oComponentGroup = dataComponent.GetComponentTypeGroup(Applicationid, False, False)
        End If

        If dataComponent IsNot Nothing Then
            dataComponent.Dispose()
            dataComponent = Nothing
        End If
        If ShowAllOption Then
            CombCompGroup.Items.Add(resManager.GetString("AllComponentGroups"))
        End If
        Application.DoEvents()
        Application.DoEvents()
        Application.DoEvents()
        Application.DoEvents()
        Application.DoEvents()

        If Not oComponentGroup Is Nothing Then
            If oComponentGroup.Rows.Count > 0 Then
                If (Language.Equals("it-IT")) Then
                    If oComponentGroup.Columns.Contains("GroupDisplayName_IT") Then
                        ' Setting DefaultView.Sort and calling ToTable produces a new table sorted
                        ' by display name. The source table's row order is not changed.
                        oComponentGroup.DefaultView.Sort = "GroupDisplayName_IT ASC"
                        oComponentGroup = oComponentGroup.DefaultView.ToTable()
                    Else
                        oComponentGroup.DefaultView.Sort = "GroupDisplayName ASC"
                        oComponentGroup = oComponentGroup.DefaultView.ToTable()
                    End If
                Else
                    oComponentGroup.DefaultView.Sort = "GroupDisplayName ASC"
                    oComponentGroup = oComponentGroup.DefaultView.ToTable()
                End If

            End If
            For i As Integer = 0 To oComponentGroup.Rows.Count - 1
                If rbVESTOnlineData.Checked Or RbtOEM.Checked Then
                    If (Language.Equals("it-IT")) Then
                        If oComponentGroup.Columns.Contains("GroupDisplayName_IT") Then
                            CombCompGroup.Items.Add(oComponentGroup.Rows(i)("GroupDisplayName_IT"))
                        Else
                            CombCompGroup.Items.Add(oComponentGroup.Rows(i)("GroupDisplayName"))
                        End If
                    Else
                        CombCompGroup.Items.Add(oComponentGroup.Rows(i)("GroupDisplayName"))
                    End If
                Else
                    ' For local data the display text is taken from column index 1 of the group
                    ' table, not from a named column.
                    CombCompGroup.Items.Add(oComponentGroup.Rows(i)(1))
                End If
            Next
        End If

        Try
            If selectedText.Trim <> String.Empty Then
                ' Setting Text to a value not in the list leaves SelectedIndex at -1. The next
                ' line then falls back to the first entry, which is the "all groups" item when
                ' ShowAllOption is True.
                CombCompGroup.Text = selectedText
            Else
                CombCompGroup.SelectedIndex = 0
            End If
            If CombCompGroup.SelectedIndex < 0 Then CombCompGroup.SelectedIndex = 0
        Catch ex As Exception
            CombCompGroup.SelectedIndex = 0
        End Try

        Application.DoEvents()
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Refills the manufacturer checked list for the selected source, then passes a manufacturer
    ''' table to PopulateStackManufacturer. ManufacturersLoading is True while items change, and the
    ''' Finally block always resets it, even when an exception is swallowed.
    ''' </summary>
    Private Sub PopulateManufacturerCombo()
        If ErrorinConnection = True Then Exit Sub
        Try
            ManufacturersLoading = True
            CheckedComboBoxManufacturer.Items.Clear()
            Dim manufacturerTable As DataTable = Nothing
            Dim ManufacturerLinkedTypesTable As DataTable = Nothing
            If rbLocalComponentData.Checked Then
                Dim DataComponent As TalvaBex.ComponentData = New TalvaBex.ComponentData
                manufacturerTable = DataComponent.GetManufacturers
                ' "All" always goes in at index 0 for local data. It is checked only when at least
                ' one manufacturer row exists.
                CheckedComboBoxManufacturer.Items.Add(resManager.GetString("All"))
                Try
                    If manufacturerTable.Rows.Count > 0 Then
                        For i As Integer = 0 To manufacturerTable.Rows.Count - 1
                            CheckedComboBoxManufacturer.Items.Add(manufacturerTable.Rows(i)("Manufacturer").ToString)
                        Next
                        CheckedComboBoxManufacturer.SetItemChecked(0, True)
                    End If
                Catch ex As Exception

                End Try
                DataComponent.Dispose()
                DataComponent = Nothing
            ElseIf rbVESTOnlineData.Checked Then
                ' GetOnlineManufacturer reloads mvarVESTOnlineDataSettings from disk and reports
                ' whether the settings file contains any IsChecked entry.
                Dim IsFilter As Boolean = GetOnlineManufacturer()
                For i As Integer = 0 To mvarVESTOnlineDataSettings.Manufacturers.Count - 1
                    If IsFilter Then
                        ' In filter mode slot 0 of the settings list becomes "All", and only
                        ' entries marked IsChecked are added after it. With names X, Y, Z and only
                        ' Y checked, the list is All, Y, and the name at index 0 is never listed
                        ' in this mode.
                        If i = 0 Then
                            CheckedComboBoxManufacturer.Items.Add(resManager.GetString("All"))
                        ElseIf mvarVESTOnlineDataSettings.Manufacturers.ManufacturerNames(i).IsChecked = True Then
                            CheckedComboBoxManufacturer.Items.Add(mvarVESTOnlineDataSettings.Manufacturers.ManufacturerNames(i).Name)
                        End If
                    Else
                        CheckedComboBoxManufacturer.Items.Add(mvarVESTOnlineDataSettings.Manufacturers.ManufacturerNames(i).Name)
                    End If
                Next
                If IsFilter Then
                    CheckedComboBoxManufacturer.SetItemChecked(0, True)
                Else
                    ' Without a filter every name is added first, and "All" is then inserted in
                    ' front and checked.
                    CheckedComboBoxManufacturer.Items.Insert(0, resManager.GetString("All"))
                    CheckedComboBoxManufacturer.SetItemChecked(0, True)
                End If
            Else
                'OEM manufacturer
                If OEMManufacturerCombobox IsNot Nothing AndAlso OEMManufacturerCombobox.Items.Count <= 0 Then
                    Dim manufacturerList As List(Of String) = OEMLibList.GetAllManufacturers

                    Try
                        If manufacturerList.Count > 0 Then
                            For i As Integer = 0 To manufacturerList.Count - 1
                                OEMManufacturerCombobox.Items.Add(manufacturerList.Item(i).ToString)
                            Next
                            OEMManufacturerCombobox.SelectedIndex = 0
                        End If
                    Catch ex As Exception

                    End Try
                End If
                ' A remembered manufacturer is restored only if it is still in the list. Otherwise
                ' the earlier selection stays.
                If My.Settings.LastSelectedManufacturer IsNot Nothing AndAlso My.Settings.LastSelectedManufacturer IsNot "" Then
                    If OEMManufacturerCombobox.Items.Contains(My.Settings.LastSelectedManufacturer) Then
                        OEMManufacturerCombobox.Text = My.Settings.LastSelectedManufacturer
                    End If
                Else
                    OEMManufacturerCombobox.SelectedIndex = 0
                End If
            End If

            ' For online and OEM sources the manufacturer table is still read from local
            ' ComponentData. PopulateStackManufacturer therefore always receives the local table.
            If rbLocalComponentData.Checked = False Then
                Dim DataComponent As TalvaBex.ComponentData = New TalvaBex.ComponentData

                manufacturerTable = DataComponent.GetManufacturers

                DataComponent.Dispose()
                DataComponent = Nothing
            End If

            ' This block runs unless both radio buttons report Checked at the same time.
            If RbtOEM.Checked = False OrElse rbVESTOnlineData.Checked = False Then
                If CheckedComboBoxManufacturer.Items.Count > 1 Then
                    CheckedComboBoxManufacturer.Text = resManager.GetString("All")

                ElseIf CheckedComboBoxManufacturer.Items.Count = 1 Then
                    ' With a single item, which for local and online data is "All", that item
                    ' becomes the displayed text.
                    CheckedComboBoxManufacturer.Text = CheckedComboBoxManufacturer.Items(0)
                End If
                Application.DoEvents()
                Application.DoEvents()
                PopulateStackManufacturer(manufacturerTable)
                Application.DoEvents()
                Application.DoEvents()
            End If
        Catch ex As Exception

        Finally
            ManufacturersLoading = False
        End Try
    End Sub
    ''' <summary>
    ''' Reports whether the XML file exists and its root element's inner XML contains the text
    ''' IsChecked anywhere. This is a plain substring test, not a node lookup.
    ''' </summary>
    Function IsSelectedNodeExists(ByVal pathToXMLFile As String) As Boolean
        Dim xmldoc As New System.Xml.XmlDocument
        Try
            If My.Computer.FileSystem.FileExists(pathToXMLFile) Then
                xmldoc.Load(pathToXMLFile)
                Dim root As System.Xml.XmlElement = xmldoc.DocumentElement
                Dim value As String = root.InnerXml
                If value.Contains("IsChecked") Then
                    Return True
                Else
                    Return False
                End If
            Else
                Return False
            End If
        Catch ex As Exception

            ' On any load or parse error the function returns Nothing, which converts to False for
            ' a Boolean result.
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Loads mvarVESTOnlineDataSettings from OnlineDataAccessSettings.xml in the local settings
    ''' folder. A missing file gives a new default settings object, and a deserialization error is
    ''' swallowed, so the field keeps its earlier value. The return value comes from
    ''' IsSelectedNodeExists and does not depend on whether deserialization succeeded.
    ''' </summary>
    Private Function GetOnlineManufacturer() As Boolean
        Dim settingsPath As HyDrawCAD2024_Utility.CUtility = New HyDrawCAD2024_Utility.CUtility()
        Dim filePath As String = settingsPath.LocalSettingsPath + "\OnlineDataAccessSettings.xml"
        Dim IsFilter As Boolean = IsSelectedNodeExists(filePath)
        Try
            If System.IO.File.Exists(filePath) Then
                Dim reader As New System.Xml.Serialization.XmlSerializer(GetType(TalvaBex.ManufacturersSettings))
                Using file As New System.IO.StreamReader(filePath)
                    mvarVESTOnlineDataSettings = CType(reader.Deserialize(file), TalvaBex.ManufacturersSettings)
                    file.Close()
                End Using
            Else
                mvarVESTOnlineDataSettings = New TalvaBex.ManufacturersSettings()
            End If
        Catch

        End Try
        Return IsFilter
    End Function

    ''' <summary>
    ''' Shows the first configured search parameter's display name in LblParameterTest and stores
    ''' its property id in the label's Tag. Any exception is swallowed.
    ''' </summary>
    Private Sub PopulateParameters(DataComponent As TalvaBex.ComponentData, dataSubsystems As TalvaBex.Subsystems)
        Try


            ' The drawing unit from the active document's settings is passed to
            ' GetPropertyDisplayname, so the label text follows that unit.
            Dim objDocumentSettings As HyDrawCAD2024_Utility.Settings = HyDrawCAD2024_Utility.CUtility.ReadData(oActiveDocument)
            Dim Para1 As Integer = My.Settings.Parameter1
            Dim Para2 As Integer = My.Settings.Parameter2
            Dim Para3 As Integer = My.Settings.Parameter3
            Dim ParaText As String = String.Empty


            Dim DocUnit As HyDrawSystem.Utilities.EnumUnitType = objDocumentSettings.DrawingUnit
            ' Choosing the "all component types" entry disables the search criteria and shows no
            ' parameters.
            If CombCompType.SelectedItem = resManager.GetString("AllComponentTypes") Then
                SearchCriteriaDisable()
                Exit Sub
            End If
            ParaText = DataComponent.GetPropertyDisplayname(Para1, DocUnit)
            ' A parameter id of 0 shows the localized "None" text. A blank display name for a
            ' non-zero id leaves the label text unchanged.
            If Para1 = 0 Then
                LblParameterTest.Text = resManager.GetString("None")
            ElseIf ParaText <> String.Empty Then
                LblParameterTest.Text = ParaText
            End If
            LblParameterTest.Tag = Para1

            ParaText = DataComponent.GetPropertyDisplayname(Para2, DocUnit)

            ParaText = DataComponent.GetPropertyDisplayname(Para3, DocUnit)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Collects the selected manufacturers and the parametric entries into the ByRef arrays for a
    ''' symbol search. It returns False only when a Number property holds non-numeric text, and True
    ''' otherwise. The function has no declared return type, so callers receive the Boolean as an
    ''' Object.
    ''' </summary>
    Private Function ValidateSearchParameters(ByVal ModelCode As String,
                                              ByRef selManufacturer() As String,
                                              ByRef selModelCode As String,
                                              ByRef SearchCriteria() As String,
                                              ByRef SearchCondition() As String, dataComponent As TalvaBex.ComponentData)
        If RbtOEM.Checked = False Then
            ' A blank manufacturer text leaves selManufacturer exactly as the caller passed it.
            If CheckedComboBoxManufacturer.Text = "" Then

            ElseIf CheckedComboBoxManufacturer.Text = resManager.GetString("All") Then

                ' The array grows one slot per non-"All" item and relies on "All" being at index
                ' 0. Items All, A, B give selManufacturer = {A, B}.
                For i As Integer = 0 To CheckedComboBoxManufacturer.Items.Count - 1
                    If CheckedComboBoxManufacturer.Items(i) <> resManager.GetString("All") Then
                        ReDim Preserve selManufacturer(i - 1)
                        selManufacturer(i - 1) = CheckedComboBoxManufacturer.Items(i).ToString
                    End If
                Next
            Else
                ' A checked-combo text such as "A;B" is split on semicolons into {A, B}.
                selManufacturer = CheckedComboBoxManufacturer.Text.Split(";")
            End If
        ElseIf RbtOEM.Checked = True Then
            If OEMManufacturerCombobox.Items.Count > 0 Then
                If OEMManufacturerCombobox.SelectedItem <> "" Then
                    ReDim Preserve selManufacturer(0)
                    selManufacturer(0) = OEMManufacturerCombobox.SelectedItem.ToString
                End If
            End If
        End If

        ' The shared LinkedSymbolManufacturs field is set to the same array reference as
        ' selManufacturer, not to a copy.
        LinkedSymbolManufacturs = selManufacturer
        ' selModelCode is overwritten only when a model code is given, and otherwise keeps the
        ' caller's value.
        If ModelCode <> String.Empty Then selModelCode = ModelCode
        ' SearchCriteria holds three slots per property: internal name, value or lower bound, and
        ' upper bound. Two properties give indexes 0 to 5. SearchCondition holds one operator per
        ' property.
        ReDim SearchCriteria(PopulatedPropertiesCount * 3 - 1)
        ReDim SearchCondition(PopulatedPropertiesCount - 1)
        Dim intCount As Integer = 0
        Dim AllControls As Control.ControlCollection = PanelInsideAdvanceSearch.Controls
        Dim SearchableTypeName As DataTable = dataComponent.GetPropertyTypeAndInternalName
        For iControls As Integer = 0 To PopulatedPropertiesCount - 1
            ' Controls are found by name anywhere below the panel, because Find searches child
            ' controls. Parameter N (1-based) maps to TextParameterN, TextParameterNComb and
            ' LblParameterN.
            Dim FoundTextControl() As Control = AllControls.Find("TextParameter" & (iControls + 1).ToString, True)
            Dim FoundCombControls() As Control = AllControls.Find("TextParameter" & (iControls + 1).ToString & "Comb", True)
            Dim FoundParamLabels() As Control = AllControls.Find("LblParameter" & (iControls + 1).ToString, True)
            ' The label's Tag holds the property's internal name, which is used as the first slot
            ' of the triplet.
            SearchCriteria(intCount) = FoundParamLabels(0).Tag.ToString
            Dim Tolerance As Double
            Dim TextValue As Double
            Dim valueTolerance As Double
            If FoundTextControl.Length = 1 Then
                ' A text box's Tag is expected as "condition@tolerance". Part 0 becomes the search
                ' condition and part 1 the tolerance percentage.
                Dim AdvnacedSearchTagInfo As String() = (FoundTextControl(0).Tag.ToString.Split("@"))
                SearchCondition(iControls) = AdvnacedSearchTagInfo(0)
                Tolerance = DoubleFromString(AdvnacedSearchTagInfo(1))

                If SearchCriteria(intCount) <> String.Empty Then
                    Dim PropertyValueType As String = String.Empty
                    ' The property type comes from the searchable-property table by internal name.
                    ' Only the type Number is checked for numeric input.
                    Dim CurrentPropetyValue() As DataRow = SearchableTypeName.Select("InternalName ='" & SearchCriteria(intCount) & "'")
                    PropertyValueType = CurrentPropetyValue(0)("PropertyType")
                    If PropertyValueType = "Number" Then
                        If FoundTextControl(0).Text.Trim <> String.Empty Then
                            If Not IsNumeric(FoundTextControl(0).Text) Then
                                Dim ParameterDisplayName As String = CurrentPropetyValue(0)("DisplayName")
                                MsgBox(resManager.GetString("Invalid") + " " + ParameterDisplayName + " " + resManager.GetString("ValueShouldBeNumeric"), vbApplicationModal, MsgCaption)
                                FoundTextControl(0).Focus()
                                ' Returning early leaves SearchCriteria and SearchCondition filled
                                ' only up to the failing property, and the focus is moved to the
                                ' offending box.
                                Return False
                            End If
                        End If
                    End If
                End If

                SearchCriteria(intCount + 1) = FoundTextControl(0).Text
                TextValue = DoubleFromString(SearchCriteria(intCount + 1))
                ' A tolerance applies only when both the tolerance and the value are positive.
                ' Value 100 with 5 percent gives 5, so the bounds become 95 and 105, rounded to
                ' four decimals and stored as strings. Otherwise slot +1 keeps the raw text and
                ' slot +2 stays Nothing.
                If Tolerance > 0 And TextValue > 0 Then
                    valueTolerance = Math.Round((TextValue * Tolerance) / 100, 4)
                    SearchCriteria(intCount + 1) = TextValue - valueTolerance

                    SearchCriteria(intCount + 2) = TextValue + valueTolerance
                End If
            ElseIf FoundCombControls.Length = 1 Then
                ' A combo parameter always searches for an exact match on its text, and slot +2 is
                ' left empty.
                SearchCriteria(intCount + 1) = FoundCombControls(0).Text
                SearchCondition(iControls) = "="
            End If
            intCount += 3

        Next

        Return True

    End Function

    ''' <summary>
    ''' Parses with the current culture's number format. Text that cannot be parsed, including blank
    ''' text, yields 0, which also turns tolerance handling off above.
    ''' </summary>
    Private Function DoubleFromString(ByVal Value As String) As Double
        Dim retDouble As Double
        Double.TryParse(Value, retDouble)
        Return retDouble

    End Function

#End Region

End Class

Imports HyDrawSystem
Imports System.IO
Imports System.Xml.Serialization
Imports VestLocalization

''' <summary>
''' The dialog reads search keys from the drawing's system object, builds one grid row per distinct
''' key, adds one column per configured property, fills each row from the sheet or service, and on
''' Update writes the row's values back into every matching item's ModelData. Load drives the fill
''' in a fixed order: PopulateModelCode, then PopulatePropertyNames, then PopulateProperties,
''' because each later step addresses cells by the column names the earlier steps create.
''' </summary>
Public Class FetchFromERP
    ''' <summary>
    ''' The drawing system whose components, envelopes, ports and accessories are read to list keys
    ''' and are written to on Update; it is set once in the constructor.
    ''' </summary>
    Dim mvarHyDrawSystem As HyDrawSystem.HyDSystem
    Dim mvarSelItemProps As HyDrawSystem.Properties
    ''' <summary>
    ''' The Include flags choose which item groups are listed and updated. The constructor
    ''' overwrites them, so these defaults matter only before construction.
    ''' </summary>
    Dim IncludeComponents As Boolean = True
    Dim IncludeComponentAccessories As Boolean = False
    Dim IncludeSystemAccessories As Boolean = False

    ''' <summary>
    ''' Shared by every instance of the dialog. SetResourceManager must run before New, because the
    ''' constructor localizes the controls through this manager.
    ''' </summary>
    Private Shared resManager As ResManager
    ''' <summary>
    ''' The property used as the search key. It is also the Name of grid column 0 and the alias
    ''' given to the key column in sheet queries, so all three must agree. PopulateData switches it
    ''' to PartNumber before any column exists when the utility says not to search by model code.
    ''' </summary>
    Private SearchKeyPropName As String = "ModelCode"
    Private SearchKeyPropDisplayName As String = "Model Code"
    ''' <summary>
    ''' Loaded from the configuration XML only on the offline path in PopulateData. The sheet
    ''' queries, the property list and the picker's column filtering all read it.
    ''' </summary>
    Private PropList As ERPPropertiesList

    ' The active document
    Dim acDoc As Autodesk.AutoCAD.ApplicationServices.Document

    ''' <summary>
    ''' Created lazily by GetERPInterfaceData and disposed in FormClosed, so one data object serves
    ''' every sheet query in a dialog session.
    ''' </summary>
    Dim oERPInterface As TalvaBex.ERPInterfaceData

    ' The ERPInterface data object
    Private Function GetERPInterfaceData() As TalvaBex.ERPInterfaceData
        ' The first call creates the object from the utility's ERP path; later calls reuse it
        ' until the form closes.
        If oERPInterface Is Nothing Then
            oERPInterface = New TalvaBex.ERPInterfaceData(oUtility.ERPPath)
        End If

        Return oERPInterface
    End Function

    ''' <summary>
    ''' Must be called before the constructor, which localizes the controls through the shared
    ''' manager. The same manager is later handed to the selection dialog.
    ''' </summary>
    Public Shared Sub SetResourceManager(ByVal oResourceManager As ResManager)
        resManager = oResourceManager
    End Sub
    ' The load event handler for this form
    Private Sub FetchFromERP_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' Get the current document
        acDoc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument

        CheckForIllegalCrossThreadCalls = False
        ' The wait cursor stays until the Finally block in PopulateData restores it, whether the
        ' fill succeeds or fails.
        Cursor = Cursors.WaitCursor
        ' A False result means either that no keys were found or that an exception was already
        ' shown in a message box, so the dialog closes without showing data.
        If Not PopulateData() Then
            Me.Close()
        End If
    End Sub

    Private Sub ButtCancel_Click(sender As Object, e As EventArgs) Handles ButtCancel.Click
        ' Tag becomes True only after ButtUpdate_Click has written at least one row into the
        ' drawing data. Closing then returns OK so the caller can tell the model changed;
        ' otherwise the result is Cancel.
        If ButtCancel.Tag = True Then
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Else
            Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        End If
        Me.Close()
    End Sub

    Private Sub PopulateModelCode()
        ' Keyed by search-key value, so each key gets one grid row even when many items share it.
        ' Visual Basic Collection keys compare without regard to case, so keys that differ only in
        ' case share a row.
        Dim colItems As New Collection

        ' Column 0 is named after the search key so later code can reach it as
        ' Cells(SearchKeyPropName); its header text comes from the resource manager.
        dgvModelERPData.Columns.Add(SearchKeyPropName, resManager.GetString(SearchKeyPropName))
        ' Zero is NotSet, so the column follows the grid's default sizing.
        dgvModelERPData.Columns(0).AutoSizeMode = 0
        ' Store all component Model Code in a collection

        If mvarHyDrawSystem.Components.Count > 0 Then
            For Each mvarComponent As HyDrawSystem.Component In mvarHyDrawSystem.Components
                If IncludeComponents Then
                    ' Items that lack the property are skipped, and blank or whitespace-only
                    ' values never produce a row.
                    If mvarComponent.ModelData.PropertyExists(SearchKeyPropName) Then
                        Dim ModelCode As String = mvarComponent.ModelData.Item(SearchKeyPropName).Value
                        If ModelCode.Trim <> String.Empty Then
                            If Not colItems.Contains(ModelCode) Then
                                ' The paired DoEvents calls let the form repaint while this loop
                                ' runs on the UI thread. The same pattern recurs throughout the
                                ' fill.
                                Application.DoEvents()
                                Application.DoEvents()
                                ' Rows.Add returns the index of the new row, which addresses its
                                ' key cell.
                                Dim dgvRow As Integer = dgvModelERPData.Rows.Add()
                                dgvModelERPData.Rows(dgvRow).Cells(0).Value = ModelCode
                                ' The Tag keeps the key as read from the drawing. The Value may
                                ' later be replaced by a picked key, and UpdateProperty matches
                                ' items by this Tag while writing the Value as their new key.
                                dgvModelERPData.Rows(dgvRow).Cells(0).Tag = ModelCode

                                ' Key and item are both the code, so Contains tests the key. Rows
                                ' appear in order of first sight: components and their
                                ' accessories, then envelopes and theirs, then port accessories,
                                ' then system accessories.
                                colItems.Add(ModelCode, ModelCode)
                            End If
                        End If
                    End If
                End If

                'Accessories
                If IncludeComponentAccessories Or IncludeChildAcc Then
                    ' Component accessories are listed when either IncludeComponentAccessories or
                    ' IncludeChildAcc is set.
                    For Each mvarAccessory As HyDrawSystem.Accessory In mvarComponent.Accessories
                        If mvarAccessory.ModelData.PropertyExists(SearchKeyPropName) Then
                            Dim ModelCode As String = mvarAccessory.ModelData.Item(SearchKeyPropName).Value
                            If ModelCode.Trim <> String.Empty Then
                                If Not colItems.Contains(ModelCode) Then
                                    Application.DoEvents()
                                    Application.DoEvents()
                                    Dim dgvRow As Integer = dgvModelERPData.Rows.Add()
                                    dgvModelERPData.Rows(dgvRow).Cells(0).Value = ModelCode
                                    dgvModelERPData.Rows(dgvRow).Cells(0).Tag = ModelCode

                                    colItems.Add(ModelCode, ModelCode)
                                End If
                            End If
                        End If
                    Next
                End If
            Next
        End If

        If mvarHyDrawSystem.Envelopes.Count > 0 Then
            ' Envelopes are listed under the IncludeComponents flag and their accessories under
            ' IncludeComponentAccessories, mirroring the component branch above.
            For Each mvarEnvelopes As HyDrawSystem.Envelope In mvarHyDrawSystem.Envelopes
                If IncludeComponents Then
                    If mvarEnvelopes.ModelData.PropertyExists(SearchKeyPropName) Then
                        Dim ModelCode As String = mvarEnvelopes.ModelData.Item(SearchKeyPropName).Value
                        If ModelCode.Trim <> String.Empty Then
                            If Not colItems.Contains(ModelCode) Then
                                Application.DoEvents()
                                Application.DoEvents()
                                Dim dgvRow As Integer = dgvModelERPData.Rows.Add()
                                dgvModelERPData.Rows(dgvRow).Cells(0).Value = ModelCode
                                dgvModelERPData.Rows(dgvRow).Cells(0).Tag = ModelCode

                                colItems.Add(ModelCode, ModelCode)
                            End If
                        End If
                    End If
                End If

                'Accessories
                If IncludeComponentAccessories Then
                    For Each mvarAccessory As HyDrawSystem.Accessory In mvarEnvelopes.Accessories
                        If mvarAccessory.ModelData.PropertyExists(SearchKeyPropName) Then
                            Dim ModelCode As String = mvarAccessory.ModelData.Item(SearchKeyPropName).Value
                            If ModelCode.Trim <> String.Empty Then
                                If Not colItems.Contains(ModelCode) Then
                                    Application.DoEvents()
                                    Application.DoEvents()
                                    Dim dgvRow As Integer = dgvModelERPData.Rows.Add()
                                    dgvModelERPData.Rows(dgvRow).Cells(0).Value = ModelCode
                                    dgvModelERPData.Rows(dgvRow).Cells(0).Tag = ModelCode

                                    colItems.Add(ModelCode, ModelCode)
                                End If
                            End If
                        End If
                    Next
                End If
            Next
        End If

        'Start Port Accessories
        If IncludeComponentAccessories Then
            If mvarHyDrawSystem.Ports.Count > 0 Then
                ' Port accessories come from the system's own port list and are listed under the
                ' component-accessory flag, with the same skip of blank and duplicate codes.
                For Each mvarPort As HyDrawSystem.Port In mvarHyDrawSystem.Ports
                    If mvarPort.Accessories.Count > 0 Then
                        For Each mvarAccessory As HyDrawSystem.Accessory In mvarPort.Accessories
                            If mvarAccessory.ModelData.PropertyExists(SearchKeyPropName) Then
                                Dim ModelCode As String = mvarAccessory.ModelData.Item(SearchKeyPropName).Value
                                If ModelCode.Trim <> String.Empty Then
                                    If Not colItems.Contains(ModelCode) Then
                                        Application.DoEvents()
                                        Application.DoEvents()
                                        Dim dgvRow As Integer = dgvModelERPData.Rows.Add()
                                        dgvModelERPData.Rows(dgvRow).Cells(0).Value = ModelCode
                                        dgvModelERPData.Rows(dgvRow).Cells(0).Tag = ModelCode

                                        colItems.Add(ModelCode, ModelCode)
                                    End If
                                End If
                            End If
                        Next
                    End If
                Next
            End If
        End If


        If IncludeSystemAccessories Then
            If mvarHyDrawSystem.Accessories.Count > 0 Then
                ' System-level accessories are listed only when IncludeSystemAccessories is set.
                For Each mvarAccessory As HyDrawSystem.Accessory In mvarHyDrawSystem.Accessories
                    If mvarAccessory.ModelData.PropertyExists(SearchKeyPropName) Then
                        Dim ModelCode As String = mvarAccessory.ModelData.Item(SearchKeyPropName).Value
                        If ModelCode.Trim <> String.Empty Then
                            If Not colItems.Contains(ModelCode) Then
                                Application.DoEvents()
                                Application.DoEvents()
                                Dim dgvRow As Integer = dgvModelERPData.Rows.Add()
                                dgvModelERPData.Rows(dgvRow).Cells(0).Value = ModelCode
                                dgvModelERPData.Rows(dgvRow).Cells(0).Tag = ModelCode

                                colItems.Add(ModelCode, ModelCode)
                            End If
                        End If
                    End If
                Next
            End If
        End If
    End Sub

    ' Since the same property name/internal name can occur across
    ' components with a different column heading within the Excel
    ' file, retrieve the correct one
    Private Function GetCloumnHeading(ByVal PropSpec As PropertySpec) As String
        ' Returns the Name of the first component whose ModelData holds the property. With no
        ' components, or none that hold it, the spec's own Name is the fallback.
        If mvarHyDrawSystem.Components.Count > 0 Then
            For Each mvarComponent As HyDrawSystem.Component In mvarHyDrawSystem.Components
                If mvarComponent.ModelData.PropertyExists(PropSpec.InternalName) Then
                    Return mvarComponent.ModelData.Item(PropSpec.InternalName).Name
                End If
            Next
        End If
        Return PropSpec.Name
    End Function

    ''' <summary>
    ''' Both fields are set from the constructor. IncludeChildAcc widens the component-accessory
    ''' listing in PopulateModelCode.
    ''' </summary>
    Private IncludeChild As Boolean = False         ''IncludeComponent
    Private IncludeChildAcc As Boolean = False      ''IncludeComponentAccessories


    ''' <summary>
    ''' The flags choose which item groups are listed and updated. The grid starts empty and is
    ''' filled during Load.
    ''' </summary>
    Public Sub New(ByVal System As HyDrawSystem.HyDSystem, IncludeComp As Boolean, IncludeCompAccry As Boolean, includeSystemAccry As Boolean, IncludeSubChild As Boolean, IncludeSubChildAcc As Boolean)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        mvarHyDrawSystem = System

        IncludeComponents = IncludeComp
        IncludeComponentAccessories = IncludeCompAccry
        IncludeSystemAccessories = includeSystemAccry

        IncludeChild = IncludeSubChild
        IncludeChildAcc = IncludeSubChildAcc
        ' Localize the GUI String.
        resManager.UpdateFromResourceFile(Me.Controls, Me.Text)
    End Sub

    ''' <summary>
    ''' Supplies the ERP path, the online state and the search-key mode that every fill and lookup
    ''' branch reads. It is created with the form.
    ''' </summary>
    Dim oUtility As New HyDrawCAD2024_Utility.CUtility
    Private Function PopulateData() As Boolean
        Try
            ' Offline, the sheet is queried directly, which needs the property list from the
            ' configuration XML. The key switch must happen here, before PopulateModelCode names
            ' column 0 and reads item properties by SearchKeyPropName.
            If oUtility.ERPIsOnline = False Then
                ' The ERPInterface Service is Offline

                ' Read Properties from XML
                PropList = ReadProperties()
                If oUtility.ERPSearchUsingModelCode = False Then
                    SearchKeyPropName = "PartNumber"
                    SearchKeyPropDisplayName = "Part Number"
                End If

            Else
                ' The ERPInterface Service is Online

                Dim oProxy As New ERPInterfaceService
                ' Interact with ERPInterface Service
                oProxy = Nothing
            End If


            ' Populate all Model Codes
            PopulateModelCode()

            ' With no keys there is nothing to look up, and returning False makes Load close the
            ' form. This check also means ReadExcel always receives at least one key.
            If dgvModelERPData.RowCount = 0 Then
                ' There is no model code to fetch details
                MsgBox(resManager.GetString("NoModelDataAvailable"), MsgBoxStyle.OkOnly, Me.Text)
                Return False
            End If
            Application.DoEvents()
            Application.DoEvents()

            ' Populate all Model code property Names
            PopulatePropertyNames()
            Application.DoEvents()
            Application.DoEvents()

            ' Populate column & property value
            PopulateProperties()
            Application.DoEvents()
            Application.DoEvents()
            ' Update All is enabled only after keys, columns and values have all been filled
            ' without an exception.
            ButtUpdateAll.Enabled = True
        Catch ex As Exception
            ' Any exception in the three fill steps, including a missing or malformed
            ' configuration XML, is shown here and then closes the form through Load.
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, Me.Text)
            Return False
        Finally
            Me.Cursor = Cursors.Default
            ' Clearing the current cell leaves no row selected, so Update stays disabled until the
            ' user clicks a row.
            dgvModelERPData.CurrentCell = Nothing
        End Try
        Return True
    End Function

    Private Sub PopulateProperties()
        lblStatus.Visible = True
        lblStatus.Text = resManager.GetString("PopulatingPropertyValuesFromErpSystem")
        lblStatus.Refresh()

        ' One slot per grid row. PopulateData guarantees at least one row, so the upper bound is
        ' never -1.
        Dim arrMC(dgvModelERPData.Rows.Count - 1) As String


        For Item As Integer = 0 To dgvModelERPData.Rows.Count - 1
            ' Keys are taken from the cell Values, which at this point still equal the Tags set by
            ' PopulateModelCode.
            arrMC(Item) = dgvModelERPData.Rows(Item).Cells(SearchKeyPropName).Value
        Next

        Dim dtModelProperties As DataTable
        ' Offline, the values come from the sheet through ReadExcel; online, they come from the
        ' service. Either way the result needs a key column named SearchKeyPropName and other
        ' columns named by internal names.
        If oUtility.ERPIsOnline = False Then
            ' The ERPInterface Service is Offline

            dtModelProperties = GetPropertiesValues(arrMC)

        Else
            ' The ERPInterface Service is Online

            Dim oProxy As New ERPInterfaceService
            ' Interact with ERPInterface Service
            dtModelProperties = oProxy.GetPropertiesValues(arrMC)

        End If


        If dtModelProperties IsNot Nothing Then
            If dtModelProperties.Rows.Count > 0 Then
                For dgvRow As Integer = 0 To dgvModelERPData.Rows.Count - 1
                    Dim ModelCode As String = dgvModelERPData.Rows(dgvRow).Cells(SearchKeyPropName).Value

                    ' Single quotes are doubled for the DataTable filter syntax; for a key AB'1
                    ' the filter reads ModelCode = 'AB''1'.
                    Dim strFilter As String = SearchKeyPropName & " = '" & Replace(ModelCode, "'", "''") & "'"
                    Dim drMatches() As DataRow = dtModelProperties.Select(strFilter)
                    ' Only a unique match fills the row. Zero or several matches leave the choice
                    ' to the user through a link cell.
                    If drMatches.Length = 1 Then
                        ' Column 0 holds the key, so values start at column 1. Every grid column
                        ' name must exist in the result table, which holds when both come from the
                        ' same property list; an absent name throws, and PopulateData reports it.
                        For Column As Integer = 1 To dgvModelERPData.Columns.Count - 1
                            ' DBNull values become empty strings through ToString, so the trims in
                            ' MarkIfPropValueModified receive a string rather than Nothing.
                            Dim strColumnValue As String = drMatches(0)(dgvModelERPData.Columns(Column).Name).ToString()
                            dgvModelERPData.Rows(dgvRow).Cells(Column).Value = strColumnValue
                        Next

                        Application.DoEvents()
                        Application.DoEvents()

                        ' We will mark this row with fetched properties & Model Code
                        ' And have not changed 
                        dgvModelERPData.Rows(dgvRow).Tag = True
                        ' The row Tag must be True before this call, because
                        ' MarkIfPropValueModified and UpdateProperty both ignore rows without it.
                        MarkIfPropValueModified(dgvRow)
                        Application.DoEvents()
                        Application.DoEvents()
                    Else
                        ' There are no or multiple matches for the model code

                        ' Then there is option of - selecting the required matching model code
                        Dim objLClmStyle As New DataGridViewLinkCell
                        objLClmStyle.Value = resManager.GetString("SelectERP")
                        ' Column 1 becomes a link cell showing the localized select text. The row
                        ' Tag stays unset, so Update and Update All skip the row until a value is
                        ' picked.
                        dgvModelERPData.Rows(dgvRow).Cells(1) = objLClmStyle
                        ' The link cell's Tag carries the key into the cell-click handler, which
                        ' uses it as the pattern when searching for close matches.
                        dgvModelERPData.Rows(dgvRow).Cells(1).Tag = ModelCode


                    End If
                Next
            Else
                ' No Results found in Excel Hence Select for all model codes

                For dgvRow As Integer = 0 To dgvModelERPData.Rows.Count - 1
                    ' An empty result puts every row into the pick-by-hand state, while a Nothing
                    ' result leaves all value cells blank.
                    Dim ModelCode As String = dgvModelERPData.Rows(dgvRow).Cells(SearchKeyPropName).Value

                    ' The properties will have MULTIPLE Values Hence we will give option of selection
                    Dim objLClmStyle As New DataGridViewLinkCell
                    objLClmStyle.Value = resManager.GetString("SelectERP")
                    dgvModelERPData.Rows(dgvRow).Cells(1) = objLClmStyle
                    dgvModelERPData.Rows(dgvRow).Cells(1).Tag = ModelCode
                Next

            End If
        End If

        lblStatus.Visible = False
        lblStatus.Refresh()
        dgvModelERPData.CurrentCell = Nothing
    End Sub

    ''' <summary>
    ''' Offline entry point for fetching values. The new DataTable is simply replaced by whatever
    ''' ReadExcel returns.
    ''' </summary>
    Public Function GetPropertiesValues(ByVal strModelCodes() As String) As DataTable
        Dim dt As New DataTable("ModelCodeDetails")

        dt = ReadExcel(strModelCodes)
        Return dt

    End Function

    Private Function ReadExcel(ByVal strModelCodes() As String) As DataTable
        Dim dts As DataTable = Nothing

        Dim ModelCodeColumnKeyValue As String = String.Empty
        Dim ModelCodeColumn As String = String.Empty

        Dim FinalCloumns As String = String.Empty
        Dim OtherColumns As String = String.Empty
        Dim FinalConstraint As String = String.Empty

        ' Each configured property adds one aliased column to the select list, and the key
        ' property is also taken as the filter column.
        For Item As Integer = 0 To PropList.ERPProperties.Count - 1
            Dim InternalName As String = PropList.ERPProperties(Item).InternalName
            Dim ColumnName As String = PropList.ERPProperties(Item).ColumnName

            ' Dots in a header become '#', the same substitution the cell-click handler applies
            ' when comparing result columns with configured names; for example, Max. Pressure
            ' becomes Max# Pressure.
            If ColumnName.Contains(".") Then
                ColumnName = ColumnName.Replace(".", "#")
            End If

            ' Any character outside the listed class is also turned into '#' before the name is
            ' placed in brackets.
            ColumnName = System.Text.RegularExpressions.Regex.Replace(ColumnName, "[^ A-Za-z0-9\-/_()$~@%^*':?+-=;!]", "#")

            ' Add Empty value filter for modelCode column
            If ModelCodeColumnKeyValue = String.Empty Then
                If oUtility.ERPSearchUsingModelCode = True Then
                    If InternalName.ToUpperInvariant = "MODELCODE" Then
                        ModelCodeColumn = ColumnName
                        ModelCodeColumnKeyValue = "[" & ColumnName & "] as " & SearchKeyPropName
                    End If
                Else
                    If InternalName.ToUpperInvariant = "PARTNUMBER" Then
                        ModelCodeColumn = ColumnName
                        ModelCodeColumnKeyValue = "[" & ColumnName & "] as " & SearchKeyPropName
                    End If
                End If
            End If


            ' Add the Property Columns for selection in PropList
            If SearchKeyPropName.ToUpperInvariant <> InternalName.ToUpperInvariant Then
                If OtherColumns = String.Empty Then
                    OtherColumns = ",[" & ColumnName & "] as " & InternalName
                Else
                    OtherColumns = OtherColumns & ",[" & ColumnName & "] as " & InternalName
                End If
            End If

        Next
        ' Model Code Will be first Column

        FinalCloumns = ModelCodeColumnKeyValue & OtherColumns

        ' Filter according to Modelcode or Partnumber
        Dim InList As String = Nothing
        ' Each key is wrapped in single quotes, with inner quotes doubled, and followed by a
        ' comma. For A1 and B'2 the list becomes 'A1','B''2' once the trailing comma is removed
        ' below.
        For Item As Integer = 0 To strModelCodes.Length - 1
            InList = InList & "'" & Replace(strModelCodes(Item), "'", "''") & "',"
        Next

        If InList.EndsWith(",") Then
            InList = InList.Remove(InList.Length - 1, 1)
        End If

        Dim strQuery As String = Nothing
        ' Several keys use an IN list and a single key uses equality. The sheet is addressed as
        ' [DataSheetName$], the form Excel data providers use for a worksheet.
        If strModelCodes.Length > 1 Then
            ' populate rows for more than one model codes
            strQuery = "Select " & FinalCloumns & " from [" & PropList.DataSheetName & "$] where [" & ModelCodeColumn & "] IN (" & InList & ")"

        ElseIf strModelCodes.Length = 1 Then
            ' populate rows with just single model code

            strQuery = "Select " & FinalCloumns & " from [" & PropList.DataSheetName & "$] where [" & ModelCodeColumn & "] = " & InList & ""
        End If

        If strQuery IsNot Nothing Then
            dts = GetERPInterfaceData.ReadExcel(strQuery)
        End If

        Return dts
    End Function

    Private Sub PopulatePropertyNames()
        lblStatus.Visible = True
        lblStatus.Text = resManager.GetString("PopulatingPropertyNames")
        lblStatus.Refresh()

        ' The list comes from the configuration XML offline or from the service online. A Nothing
        ' list adds no columns beyond column 0.
        Dim MergedPropertyCollection As HyDrawSystem.PropertySpec()
        If oUtility.ERPIsOnline = False Then
            ' The ERPInterface Service is Offline

            MergedPropertyCollection = GetPropertiesList()

        Else
            ' The ERPInterface Service is Online

            Dim oProxy As New ERPInterfaceService
            ' Interact with ERPInterface Service
            MergedPropertyCollection = oProxy.GetPropertiesList()
            oProxy = Nothing
        End If

        If MergedPropertyCollection IsNot Nothing Then
            Dim InternalName As String
            Dim bOtherKey As Boolean = False
            Dim bSearchKey As Boolean = False

            For i As Integer = 0 To MergedPropertyCollection.Length - 1
                bOtherKey = False
                bSearchKey = False

                InternalName = MergedPropertyCollection(i).InternalName
                ' One of the two key properties is the search key, which already fills column 0;
                ' the other is the other key. Which is which depends on the search mode.
                If oUtility.ERPSearchUsingModelCode Then
                    If InternalName.ToUpperInvariant = "PARTNUMBER" Then
                        bOtherKey = True
                    End If
                    If InternalName.ToUpperInvariant = "MODELCODE" Then
                        bSearchKey = True
                    End If
                Else
                    If InternalName.ToUpperInvariant = "MODELCODE" Then
                        bOtherKey = True
                    End If

                    If InternalName.ToUpperInvariant = "PARTNUMBER" Then
                        bSearchKey = True
                    End If
                End If

                ' The other key is inserted at index 1, right after the search key, wherever it
                ' appears in the list. PopulateProperties and the click handler treat column 1 as
                ' the slot for the select link.
                If bOtherKey = True Then
                    ' The other key column follows the search key column
                    Dim clmModelCode As New DataGridViewTextBoxColumn()

                    clmModelCode.Name = InternalName
                    clmModelCode.HeaderText = MergedPropertyCollection(i).Name
                    clmModelCode.AutoSizeMode = 0
                    dgvModelERPData.Columns.Insert(1, clmModelCode)
                Else
                    ' The search-key property gets no column here because column 0 already holds
                    ' it. Every other property is appended with its internal name as Name and its
                    ' display name as header.
                    If bSearchKey = False Then
                        ' Generate one column for each property Name
                        Dim colIndex As Integer = dgvModelERPData.Columns.Add(InternalName, MergedPropertyCollection(i).Name)

                        dgvModelERPData.Columns(colIndex).AutoSizeMode = 0
                    End If


                End If

                Application.DoEvents()
                Application.DoEvents()
            Next
        End If
        lblStatus.Visible = False
        lblStatus.Refresh()
        dgvModelERPData.CurrentCell = Nothing

    End Sub

    ''' <summary>
    ''' Reads the configuration XML that sits beside the sheet. The reader and stream are closed
    ''' after deserialization, and any exception propagates to PopulateData.
    ''' </summary>
    Private Function ReadProperties() As ERPPropertiesList

        Dim xs As XmlSerializer = New XmlSerializer(GetType(ERPPropertiesList))
        Dim strPath As String = GetXMLPath(oUtility.ERPPath)

        Dim sr As StreamReader = New StreamReader(strPath, System.Text.Encoding.UTF8)
        Dim xr As System.Xml.XmlReader = Nothing
        Try

            Dim xmlSettings As New System.Xml.XmlReaderSettings()
            ' A DOCTYPE in the file makes the read throw, and with no resolver no external resource is
            ' loaded during parsing.
            xmlSettings.DtdProcessing = System.Xml.DtdProcessing.Prohibit
            xmlSettings.XmlResolver = Nothing
            xr = System.Xml.XmlReader.Create(sr, xmlSettings)

            Dim oList As ERPPropertiesList = DirectCast(xs.Deserialize(xr), ERPPropertiesList)

            xs = Nothing

            Return oList
        Finally
            If xr IsNot Nothing Then xr.Close()
            sr.Close()
        End Try

    End Function

    ''' <summary>
    ''' Swaps the last path segment for the configuration file name; for folder\Parts.xlsx the
    ''' result is folder\UpdateFromExcelConfiguration.xml (either slash). A path with no slash is treated as a
    ''' bare file name and replaced whole.
    ''' </summary>
    Private Function GetXMLPath(ByVal ExcelPath As String) As String
        Dim Vals() As String = ExcelPath.Split("\"c, "/"c)
        Dim ExcelName As String = Vals(Vals.Length - 1)
        Return ExcelPath.Replace(ExcelName, "UpdateFromExcelConfiguration.xml")
    End Function

    ''' <summary>
    ''' Turns each configured property into a spec carrying its internal name and display name,
    ''' growing the array by one slot per item. Any exception, such as an unloaded list, yields
    ''' Nothing, which PopulatePropertyNames treats as having no properties.
    ''' </summary>
    Private Function GetPropertiesList() As HyDrawSystem.PropertySpec()
        Try


            Dim objProperties As HyDrawSystem.PropertySpec() = Nothing


            For Item As Integer = 0 To PropList.ERPProperties.Length - 1
                Dim objProperty As New HyDrawSystem.PropertySpec
                objProperty.InternalName = PropList.ERPProperties(Item).InternalName
                objProperty.Name = PropList.ERPProperties(Item).DisplayName

                ReDim Preserve objProperties(Item)
                objProperties(Item) = objProperty
            Next

            Return objProperties
        Catch ex As Exception
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Every row goes through UpdateProperty, which skips rows whose Tag is not True, so rows still
    ''' showing a select link are left alone. The dialog then closes with OK.
    ''' </summary>
    Private Sub ButtUpdateAll_Click(sender As Object, e As EventArgs) Handles ButtUpdateAll.Click

        ' Updating Values to cells
        For Item As Integer = 0 To dgvModelERPData.Rows.Count - 1
            UpdateProperty(Item)
        Next

        'Fetching done successfully then we ll Close Form
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub ButtUpdate_Click(sender As Object, e As EventArgs) Handles ButtUpdate.Click

        ' MultiSelect is off in the designer, so this loop handles at most one row. Each written
        ' row is painted pale green.
        For Item As Integer = 0 To dgvModelERPData.SelectedRows.Count - 1
            UpdateProperty(dgvModelERPData.SelectedRows(Item).Index)
            For Column As Integer = 0 To dgvModelERPData.ColumnCount - 1
                dgvModelERPData.SelectedRows(Item).Cells(Column).Style.BackColor = Color.PaleGreen
            Next
        Next
        dgvModelERPData.CurrentCell = Nothing
        ButtUpdate.Enabled = False
        ' Records that the drawing data changed, so the Cancel button, now labeled Close, returns
        ' OK.
        ButtCancel.Tag = True
        ButtCancel.Text = resManager.GetString("Close")
    End Sub

    ''' <summary>
    ''' Finds every included item whose key equals the row's original key in the cell 0 Tag, sets
    ''' that key to the cell 0 Value, then copies each grid column into the item property with the
    ''' same internal name, skipping properties the item lacks. For a row tagged AB1 whose cell 0
    ''' now reads AB2, all AB1 items become AB2.
    ''' </summary>
    Private Sub UpdateProperty(ByVal SelRowIndex As Integer)

        Dim ModelCode As String = dgvModelERPData.Rows(SelRowIndex).Cells(SearchKeyPropName).Tag
        Dim ModelCodeUpdated As String = dgvModelERPData.Rows(SelRowIndex).Cells(SearchKeyPropName).Value
        Dim IsFetchedAndModelCodeUnchanged As Boolean = dgvModelERPData.Rows(SelRowIndex).Tag
        ' Rows without a unique fetched or picked match carry no Tag, which converts to False, so
        ' nothing is written for them.
        If IsFetchedAndModelCodeUnchanged Then
            ' Updating Components Values
            If mvarHyDrawSystem.Components.Count > 0 Then
                For Each mvarComponent As HyDrawSystem.Component In mvarHyDrawSystem.Components
                    ' These flags mirror those in PopulateModelCode, so only item groups that were
                    ' listed are written.
                    If IncludeComponents Then
                        ' Update Components
                        If mvarComponent.ModelData.PropertyExists(SearchKeyPropName) Then
                            Dim CompModelCode As String = mvarComponent.ModelData.Item(SearchKeyPropName).Value
                            If CompModelCode = ModelCode Then
                                mvarComponent.ModelData.Item(SearchKeyPropName).Value = ModelCodeUpdated
                                For Clm As Integer = 1 To dgvModelERPData.ColumnCount - 1
                                    Dim strProp As String = dgvModelERPData.Columns(Clm).Name
                                    Dim strPropValue As String = dgvModelERPData.Rows(SelRowIndex).Cells(Clm).Value
                                    If mvarComponent.ModelData.PropertyExists(strProp) Then
                                        mvarComponent.ModelData.Item(strProp).Value = strPropValue
                                    End If

                                Next
                            End If
                        End If
                    End If

                    ' Update components Accessories also
                    If IncludeComponentAccessories Or IncludeChildAcc Then
                        If mvarComponent.Accessories.Count > 0 Then
                            For Each mvarAccessory As HyDrawSystem.Accessory In mvarComponent.Accessories
                                If mvarAccessory.ModelData.PropertyExists(SearchKeyPropName) Then
                                    Dim AccModelCode As String = mvarAccessory.ModelData.Item(SearchKeyPropName).Value
                                    If AccModelCode = ModelCode Then
                                        mvarAccessory.ModelData.Item(SearchKeyPropName).Value = ModelCodeUpdated
                                        For Clm As Integer = 1 To dgvModelERPData.ColumnCount - 1
                                            Dim strProp As String = dgvModelERPData.Columns(Clm).Name
                                            Dim strPropValue As String = dgvModelERPData.Rows(SelRowIndex).Cells(Clm).Value
                                            If mvarAccessory.ModelData.PropertyExists(strProp) Then
                                                mvarAccessory.ModelData.Item(strProp).Value = strPropValue
                                            End If
                                        Next
                                    End If
                                End If
                            Next
                        End If
                    End If
                Next
            End If


            ' Updating Envelopes Values
            If mvarHyDrawSystem.Envelopes.Count > 0 Then
                For Each mvarEnvelope As HyDrawSystem.Envelope In mvarHyDrawSystem.Envelopes
                    If IncludeComponents Then
                        ' Update Components
                        If mvarEnvelope.ModelData.PropertyExists(SearchKeyPropName) Then
                            Dim CompModelCode As String = mvarEnvelope.ModelData.Item(SearchKeyPropName).Value
                            If CompModelCode = ModelCode Then
                                mvarEnvelope.ModelData.Item(SearchKeyPropName).Value = ModelCodeUpdated
                                For Clm As Integer = 1 To dgvModelERPData.ColumnCount - 1
                                    Dim strProp As String = dgvModelERPData.Columns(Clm).Name
                                    Dim strPropValue As String = dgvModelERPData.Rows(SelRowIndex).Cells(Clm).Value
                                    If mvarEnvelope.ModelData.PropertyExists(strProp) Then
                                        mvarEnvelope.ModelData.Item(strProp).Value = strPropValue
                                    End If

                                Next
                            End If
                        End If
                    End If

                    ' Update components Accessories also
                    If IncludeComponentAccessories Then
                        If mvarEnvelope.Accessories.Count > 0 Then
                            For Each mvarAccessory As HyDrawSystem.Accessory In mvarEnvelope.Accessories
                                If mvarAccessory.ModelData.PropertyExists(SearchKeyPropName) Then
                                    Dim AccModelCode As String = mvarAccessory.ModelData.Item(SearchKeyPropName).Value
                                    If AccModelCode = ModelCode Then
                                        mvarAccessory.ModelData.Item(SearchKeyPropName).Value = ModelCodeUpdated
                                        For Clm As Integer = 1 To dgvModelERPData.ColumnCount - 1
                                            Dim strProp As String = dgvModelERPData.Columns(Clm).Name
                                            Dim strPropValue As String = dgvModelERPData.Rows(SelRowIndex).Cells(Clm).Value
                                            If mvarAccessory.ModelData.PropertyExists(strProp) Then
                                                mvarAccessory.ModelData.Item(strProp).Value = strPropValue
                                            End If
                                        Next
                                    End If
                                End If
                            Next
                        End If
                    End If
                Next
            End If


            ' Update component Port Accessories
            If IncludeComponentAccessories Then

                ' Port accessories are written under the component-accessory flag, as they were
                ' listed.
                If mvarHyDrawSystem.Ports.Count > 0 Then
                    For Each mvarPort As HyDrawSystem.Port In mvarHyDrawSystem.Ports
                        If mvarPort.Accessories.Count > 0 Then
                            For Each mvarAccessory As HyDrawSystem.Accessory In mvarPort.Accessories
                                If mvarAccessory.ModelData.PropertyExists(SearchKeyPropName) Then
                                    Dim PortAcyModelCode As String = mvarAccessory.ModelData.Item(SearchKeyPropName).Value
                                    If PortAcyModelCode = ModelCode Then
                                        mvarAccessory.ModelData.Item(SearchKeyPropName).Value = ModelCodeUpdated
                                        For Clm As Integer = 1 To dgvModelERPData.ColumnCount - 1
                                            Dim strProp As String = dgvModelERPData.Columns(Clm).Name
                                            Dim strPropValue As String = dgvModelERPData.Rows(SelRowIndex).Cells(Clm).Value
                                            If mvarAccessory.ModelData.PropertyExists(strProp) Then
                                                mvarAccessory.ModelData.Item(strProp).Value = strPropValue
                                            End If
                                        Next
                                    End If
                                End If
                            Next
                        End If
                    Next
                End If

            End If

            ' Update system Accessories
            If IncludeSystemAccessories Then
                ' System accessories are written only when IncludeSystemAccessories is set.
                If mvarHyDrawSystem.Accessories.Count > 0 Then
                    For Each mvarAccessory As HyDrawSystem.Accessory In mvarHyDrawSystem.Accessories
                        If mvarAccessory.ModelData.PropertyExists(SearchKeyPropName) Then
                            Dim ModelModelCode As String = mvarAccessory.ModelData.Item(SearchKeyPropName).Value
                            If ModelModelCode = ModelCode Then
                                mvarAccessory.ModelData.Item(SearchKeyPropName).Value = ModelCodeUpdated
                                For Clm As Integer = 1 To dgvModelERPData.ColumnCount - 1
                                    Dim strProp As String = dgvModelERPData.Columns(Clm).Name
                                    Dim strPropValue As String = dgvModelERPData.Rows(SelRowIndex).Cells(Clm).Value
                                    If mvarAccessory.ModelData.PropertyExists(strProp) Then
                                        mvarAccessory.ModelData.Item(strProp).Value = strPropValue
                                    End If
                                Next
                            End If
                        End If
                    Next
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Compares a fetched row with the drawing. For each item whose key equals the row's key, any
    ''' column whose trimmed value differs from the item's trimmed property value gets Tag True and
    ''' an aqua background. Components, their accessories, port accessories and system accessories
    ''' are checked whatever the Include flags say.
    ''' </summary>
    Private Sub MarkIfPropValueModified(ByVal SelRowIndex As Integer)

        Dim ModelCode As String = dgvModelERPData.Rows(SelRowIndex).Cells(SearchKeyPropName).Tag
        Dim ModelCodeUpdated As String = dgvModelERPData.Rows(SelRowIndex).Cells(SearchKeyPropName).Value
        Dim IsFetchedAndModelCodeUnchanged As Boolean = dgvModelERPData.Rows(SelRowIndex).Tag
        If IsFetchedAndModelCodeUnchanged Then
            ' Updating Components Values
            If mvarHyDrawSystem.Components.Count > 0 Then
                For Each mvarComponent As HyDrawSystem.Component In mvarHyDrawSystem.Components
                    ' Update Components
                    If mvarComponent.ModelData.PropertyExists(SearchKeyPropName) Then
                        Dim CompModelCode As String = mvarComponent.ModelData.Item(SearchKeyPropName).Value
                        If CompModelCode = ModelCode Then
                            ' At both call sites cell 0 still holds its original Value here, so
                            ' this writes back the same key. The click handler changes cell 0 only
                            ' after this method returns.
                            mvarComponent.ModelData.Item(SearchKeyPropName).Value = ModelCodeUpdated
                            ' A cell value of Nothing makes Trim throw. The empty Catch then skips
                            ' the remaining columns for this item only.
                            Try
                                For Clm As Integer = 1 To dgvModelERPData.ColumnCount - 1
                                    Dim strProp As String = dgvModelERPData.Columns(Clm).Name
                                    Dim strPropValue As String = dgvModelERPData.Rows(SelRowIndex).Cells(Clm).Value
                                    If mvarComponent.ModelData.PropertyExists(strProp) Then
                                        ' Check if modifed value of a property is different from earlier value
                                        If mvarComponent.ModelData.Item(strProp).Value.Trim <> strPropValue.Trim Then
                                            dgvModelERPData.Rows(SelRowIndex).Cells(Clm).Tag = True
                                            dgvModelERPData.Rows(SelRowIndex).Cells(Clm).Style.BackColor = Color.Aqua
                                        End If
                                    End If
                                Next
                            Catch

                            End Try
                        End If
                    End If

                    ' Update components Accessories also
                    If mvarComponent.Accessories.Count > 0 Then
                        For Each mvarAccessory As HyDrawSystem.Accessory In mvarComponent.Accessories
                            If mvarAccessory.ModelData.PropertyExists(SearchKeyPropName) Then
                                Dim AccModelCode As String = mvarAccessory.ModelData.Item(SearchKeyPropName).Value
                                If AccModelCode = ModelCode Then
                                    mvarAccessory.ModelData.Item(SearchKeyPropName).Value = ModelCodeUpdated
                                    Try
                                        For Clm As Integer = 1 To dgvModelERPData.ColumnCount - 1
                                            Dim strProp As String = dgvModelERPData.Columns(Clm).Name
                                            Dim strPropValue As String = dgvModelERPData.Rows(SelRowIndex).Cells(Clm).Value
                                            If mvarAccessory.ModelData.PropertyExists(strProp) Then
                                                ' Check if modifed value of a property is different from earlier value
                                                If mvarAccessory.ModelData.Item(strProp).Value.Trim <> strPropValue.Trim Then
                                                    dgvModelERPData.Rows(SelRowIndex).Cells(Clm).Tag = True
                                                    dgvModelERPData.Rows(SelRowIndex).Cells(Clm).Style.BackColor = Color.Aqua
                                                End If
                                            End If
                                        Next
                                    Catch ex As Exception

                                    End Try
                                End If
                            End If
                        Next
                    End If
                Next
            End If

            ' Update component Port Accessories
            If mvarHyDrawSystem.Ports.Count > 0 Then
                For Each mvarPort As HyDrawSystem.Port In mvarHyDrawSystem.Ports
                    If mvarPort.Accessories.Count > 0 Then
                        For Each mvarAccessory As HyDrawSystem.Accessory In mvarPort.Accessories
                            If mvarAccessory.ModelData.PropertyExists(SearchKeyPropName) Then
                                Dim PortAcyModelCode As String = mvarAccessory.ModelData.Item(SearchKeyPropName).Value
                                If PortAcyModelCode = ModelCode Then
                                    mvarAccessory.ModelData.Item(SearchKeyPropName).Value = ModelCodeUpdated
                                    Try
                                        For Clm As Integer = 1 To dgvModelERPData.ColumnCount - 1
                                            Dim strProp As String = dgvModelERPData.Columns(Clm).Name
                                            Dim strPropValue As String = dgvModelERPData.Rows(SelRowIndex).Cells(Clm).Value
                                            If mvarAccessory.ModelData.PropertyExists(strProp) Then
                                                ' Check if modifed value of a property is different from earlier value
                                                If mvarAccessory.ModelData.Item(strProp).Value.Trim <> strPropValue.Trim Then
                                                    dgvModelERPData.Rows(SelRowIndex).Cells(Clm).Tag = True
                                                    dgvModelERPData.Rows(SelRowIndex).Cells(Clm).Style.BackColor = Color.Aqua
                                                End If
                                            End If
                                        Next


                                    Catch ex As Exception

                                    End Try
                                End If
                            End If
                        Next
                    End If
                Next
            End If


            ' Update system Accessories
            If mvarHyDrawSystem.Accessories.Count > 0 Then
                For Each mvarAccessory As HyDrawSystem.Accessory In mvarHyDrawSystem.Accessories
                    If mvarAccessory.ModelData.PropertyExists(SearchKeyPropName) Then
                        Dim ModelModelCode As String = mvarAccessory.ModelData.Item(SearchKeyPropName).Value
                        If ModelModelCode = ModelCode Then
                            mvarAccessory.ModelData.Item(SearchKeyPropName).Value = ModelCodeUpdated
                            Try
                                For Clm As Integer = 1 To dgvModelERPData.ColumnCount - 1
                                    Dim strProp As String = dgvModelERPData.Columns(Clm).Name
                                    Dim strPropValue As String = dgvModelERPData.Rows(SelRowIndex).Cells(Clm).Value
                                    If mvarAccessory.ModelData.PropertyExists(strProp) Then
                                        ' Check if modifed value of a property is different from earlier value
                                        If mvarAccessory.ModelData.Item(strProp).Value.Trim <> strPropValue.Trim Then
                                            dgvModelERPData.Rows(SelRowIndex).Cells(Clm).Tag = True
                                            dgvModelERPData.Rows(SelRowIndex).Cells(Clm).Style.BackColor = Color.Aqua
                                        End If
                                    End If
                                Next
                            Catch ex As Exception

                            End Try
                        End If
                    End If
                Next
            End If


        End If
    End Sub

    ''' <summary>
    ''' Keeps the Update button in step with the clicked row and runs the pick-a-match flow; KeyUp
    ''' reuses it for arrow-key moves. Header clicks arrive with row -1 and are ignored.
    ''' </summary>
    Private Sub dgvModelERPData_CellClick(sender As Object, e As DataGridViewCellEventArgs) Handles dgvModelERPData.CellClick
        Dim SelectedRowIndex As Integer
        SelectedRowIndex = e.RowIndex

        If SelectedRowIndex < 0 Then
            Exit Sub
        Else

            ' presently as we are not supporting update of manual entries, we wont allow updation if there are undefined property values that user has to fill manually

            Try
                ' The button ends up enabled only if no cell in the row is a link cell, because a
                ' row with an unresolved select link has no values to write.
                For Each oCell As DataGridViewCell In dgvModelERPData.Rows(SelectedRowIndex).Cells
                    If TypeOf oCell Is DataGridViewLinkCell Then
                        ButtUpdate.Enabled = False
                        Exit For
                    Else
                        ButtUpdate.Enabled = True
                    End If
                Next

                ' Populate model code alternatives on clicking the Select Cell
                If e.ColumnIndex = 1 Then
                    ' Column 1's Tag holds the search key when the cell is a select link, True
                    ' when MarkIfPropValueModified flagged a changed value, and Nothing otherwise.
                    ' Only the first case opens the picker.
                    If dgvModelERPData.Rows(SelectedRowIndex).Cells(1).Tag IsNot Nothing Then
                        Dim ModelCode As String = dgvModelERPData.Rows(SelectedRowIndex).Cells(1).Tag
                        If ModelCode = "True" Then
                            ' The selected model code is filled from excel
                            Return
                        End If

                        lblStatus.Visible = True
                        lblStatus.Text = resManager.GetString("FetchingModelCodes")
                        lblStatus.Refresh()

                        Dim dt As DataTable
                        Dim oProxy As ERPInterfaceService = Nothing
                        Dim ModelCodeORPartNumberColumn As String = String.Empty
                        ' Offline, close matches come from GetLocalMatchingModelCodes, which also
                        ' returns through ModelCodeORPartNumberColumn the sheet column that holds
                        ' the keys. That name is used below to read the picked row.
                        If oUtility.ERPIsOnline = False Then
                            ' The ERPInterface Service is Offline

                            dt = GetLocalMatchingModelCodes(dgvModelERPData.Rows(SelectedRowIndex).Cells(1).Tag, ModelCodeORPartNumberColumn)

                        Else
                            ' The ERPInterface Service is Online

                            oProxy = New ERPInterfaceService
                            ' Interact with ERPInterface Service
                            dt = oProxy.GetMatchingModelCodes(dgvModelERPData.Rows(SelectedRowIndex).Cells(1).Tag)

                        End If

                        If dt IsNot Nothing Then
                            If dt.Rows.Count > 0 Then
                                ' The selection dialog receives the same resource manager before
                                ' it is constructed, as this form does.
                                frmSelectModel.SetResourceManager(resManager)

                                Dim frm As New frmSelectModel

                                ' Whole-row selection lets SelectedRows(0) supply the picked
                                ' record, and with no blank new row the user cannot pick an empty
                                ' one.
                                frm.DGVExcelResults.RowHeadersVisible = False
                                frm.DGVExcelResults.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
                                frm.DGVExcelResults.AllowUserToAddRows = False

                                ' Code to remove unwanted/uncofigured clms in grid
                                For clm As Integer = dt.Columns.Count - 1 To 0 Step -1
                                    Dim IsColumnValidProperty As Boolean = False
                                    For Item As Integer = 0 To PropList.ERPProperties.Count - 1
                                        Dim ColumnName As String = PropList.ERPProperties(Item).ColumnName

                                        ColumnName = ColumnName.Replace(".", "#")

                                        If dt.Columns(clm).ColumnName.Trim = ColumnName.Trim Then
                                            IsColumnValidProperty = True
                                            Exit For
                                        End If
                                    Next

                                    If IsColumnValidProperty = False Then
                                        dt.Columns.RemoveAt(clm)
                                    End If
                                Next


                                ' Each column is typed Double when every value converts to Double
                                ' and String otherwise, so the picker grid sorts numbers by value.
                                ' A column with no rows becomes Double.
                                Dim DataTableFSType As New DataTable

                                For Each clm In dt.Columns
                                    Dim HasNumericCriteria As Boolean = False
                                    ' HasNumericCriteria will be true if any value cannot be converted to Double
                                    For Each rw In dt.Rows
                                        Try
                                            Dim inttmp As Double = CType(rw(clm.ColumnName), Double)
                                        Catch ex As Exception
                                            HasNumericCriteria = True
                                            Exit For
                                        End Try
                                    Next

                                    If HasNumericCriteria Then
                                        DataTableFSType.Columns.Add(clm.ColumnName, GetType(String))
                                    Else
                                        DataTableFSType.Columns.Add(clm.ColumnName, GetType(Double))
                                    End If
                                Next

                                For Each drw As DataRow In dt.Rows
                                    ' ImportRow copies each value into the typed table by column
                                    ' name.
                                    DataTableFSType.ImportRow(drw)
                                Next


                                frm.DGVExcelResults.DataSource = DataTableFSType
                                For Each clm As DataGridViewColumn In frm.DGVExcelResults.Columns
                                    ' Update Column with Excel Properties Display Name
                                    For Item As Integer = 0 To PropList.ERPProperties.Count - 1
                                        Dim ColumnName As String = PropList.ERPProperties(Item).ColumnName

                                        ColumnName = ColumnName.Replace(".", "#")

                                        ' Headers show the configured display names instead of the
                                        ' sheet headers. Every column is at least 65 pixels wide
                                        ' and sizes to its content.
                                        If clm.Name.Trim = ColumnName.Trim Then
                                            frm.DGVExcelResults.Columns(clm.Index).HeaderText = PropList.ERPProperties(Item).DisplayName
                                        End If
                                    Next

                                    clm.MinimumWidth = 65

                                    clm.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
                                Next

                                ' Code to set width of model code column
                                frm.DGVExcelResults.Columns(frm.DGVExcelResults.Columns.Count - 1).AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells

                                ' On OK, the full record for the picked key is fetched and written
                                ' into the clicked row; cancelling leaves the row as it was.
                                If frm.ShowDialog() = Windows.Forms.DialogResult.OK Then

                                    ' Take the selected model code to retrun properties values
                                    Dim ExcelModelCode As String = frm.DGVExcelResults.SelectedRows(0).Cells(ModelCodeORPartNumberColumn).Value


                                    ' A one-element array makes ReadExcel build an equality query
                                    ' rather than an IN list.
                                    Dim strModelCodes() As String = New String(0) {}
                                    strModelCodes(0) = ExcelModelCode
                                    lblStatus.Text = resManager.GetString("FetchingModelProperties")
                                    lblStatus.Refresh()
                                    Dim dtModelProperties As DataTable
                                    If oUtility.ERPIsOnline = False Then
                                        ' The ERPInterface Service is Offline

                                        dtModelProperties = GetLocalProperiesValues(strModelCodes)

                                    Else
                                        ' The ERPInterface Service is Online

                                        ' Interact with ERPInterface Service
                                        dtModelProperties = oProxy.GetPropertiesValues(strModelCodes)

                                    End If


                                    ' Only the first result row is used. Values are matched by
                                    ' grid column Name, which ReadExcel aliases from the internal
                                    ' names.
                                    If dtModelProperties.Rows.Count > 0 Then
                                        For Column As Integer = 1 To dgvModelERPData.Columns.Count - 1
                                            Dim strColumnValue As String = dtModelProperties.Rows(0)(dgvModelERPData.Columns(Column).Name).ToString()
                                            dgvModelERPData.Rows(SelectedRowIndex).Cells(Column).Value = strColumnValue

                                        Next
                                    End If
                                    Application.DoEvents()
                                    Application.DoEvents()


                                    ' Marking the row as fetched makes it eligible for Update and
                                    ' lets MarkIfPropValueModified compare its values with the
                                    ' drawing.
                                    dgvModelERPData.Rows(SelectedRowIndex).Tag = True
                                    MarkIfPropValueModified(SelectedRowIndex)
                                    Application.DoEvents()
                                    Application.DoEvents()

                                    ' Replace the Link Cell with Text Cell with the Fetched Model Code
                                    Dim strModelCode As String = dgvModelERPData.Rows(SelectedRowIndex).Cells(1).Value

                                    Dim dgvTxtCell As New DataGridViewTextBoxCell
                                    dgvModelERPData.Rows(SelectedRowIndex).Cells(1) = dgvTxtCell
                                    dgvModelERPData.Rows(SelectedRowIndex).Cells(1).Value = strModelCode
                                    ' Cell 0 now shows the picked key while its Tag keeps the
                                    ' drawing's key, so UpdateProperty finds items by the old key
                                    ' and renames them to the new one.
                                    dgvModelERPData.Rows(SelectedRowIndex).Cells(0).Value = ExcelModelCode


                                    ' The whole row turns aqua to show it was filled from the
                                    ' picker.
                                    dgvModelERPData.Rows(SelectedRowIndex).DefaultCellStyle.BackColor = Color.Aqua
                                    dgvModelERPData.CurrentCell = Nothing

                                End If
                            Else
                                ' No Model codes found similar to current one
                                If SearchKeyPropName = "ModelCode" Then
                                    MsgBox(resManager.GetString("NoModelCodeToDisplay"), MsgBoxStyle.OkOnly, Me.Text)
                                Else
                                    MsgBox(resManager.GetString("ThereIsNoPartNumberToDisplay"), MsgBoxStyle.OkOnly, Me.Text)

                                End If
                            End If
                        Else
                            ' No Model codes found similar to current one
                            If SearchKeyPropName = "ModelCode" Then
                                MsgBox(resManager.GetString("NoModelCodeToDisplay"), MsgBoxStyle.OkOnly, Me.Text)
                            Else
                                MsgBox(resManager.GetString("ThereIsNoPartNumberToDisplay"), MsgBoxStyle.OkOnly, Me.Text)
                            End If
                        End If
                        ' The status label is hidden on every path that reaches the end of the
                        ' lookup.
                        lblStatus.Visible = False
                    End If
                End If
            Catch ex As Exception
                ' Any failure in the lookup or fill is reported with the localized error prefix,
                ' and the row keeps whatever state it had reached.
                MsgBox(resManager.GetString("Errors") + ex.Message, MsgBoxStyle.OkOnly, Me.Text)
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Like GetPropertiesValues, a thin offline wrapper over ReadExcel, used by the picker flow.
    ''' </summary>
    Public Function GetLocalProperiesValues(ByVal strModelCodes() As String) As DataTable
        Dim dt As New DataTable("ModelCodeDetails")

        dt = ReadExcel(strModelCodes)
        Return dt

    End Function

    ''' <summary>
    ''' Builds a LIKE pattern from the key and queries the sheet for close matches, shortening the
    ''' pattern until something matches. The ByRef argument receives the raw sheet column of the key
    ''' property for the caller.
    ''' </summary>
    Public Function GetLocalMatchingModelCodes(ByVal strModelCodeOrPartNo As String, ByRef ModelCodeORPartNumberColumn As String) As DataTable
        ' A '*' typed in a key acts as a wildcard and becomes '%', and a trailing '%' is then
        ' ensured, so AB12* becomes AB12% and AB12 also becomes AB12%.
        If strModelCodeOrPartNo.Contains("*") Then
            ' Allowed in views to use as wild character
            strModelCodeOrPartNo = strModelCodeOrPartNo.Replace("*", "%")
        End If
        If strModelCodeOrPartNo.EndsWith("%") = False Then
            strModelCodeOrPartNo = strModelCodeOrPartNo & "%"
        End If
        Dim dt As DataTable = Nothing

        Dim strQuery As String
        Dim ShortenCode As String = strModelCodeOrPartNo

        Try

            ModelCodeORPartNumberColumn = String.Empty
            ' The first property whose internal name is MODELCODE or PARTNUMBER, chosen by the
            ' search mode, names the column to search. The name stays empty if no such property is
            ' configured.
            For Item As Integer = 0 To PropList.ERPProperties.Count - 1
                If oUtility.ERPSearchUsingModelCode Then
                    If PropList.ERPProperties(Item).InternalName.ToUpperInvariant = "MODELCODE" Then
                        ModelCodeORPartNumberColumn = PropList.ERPProperties(Item).ColumnName
                        ' No need to search further
                        Exit For
                    End If
                Else
                    If PropList.ERPProperties(Item).InternalName.ToUpperInvariant = "PARTNUMBER" Then
                        ModelCodeORPartNumberColumn = PropList.ERPProperties(Item).ColumnName
                        ' No need to search further
                        Exit For
                    End If
                End If
            Next

            dt = New DataTable("ModelProperties")

            ' Select * returns every sheet column; the caller then drops those that are not
            ' configured.
            strQuery = "Select * from [" & PropList.DataSheetName & "$] where [" & ModelCodeORPartNumberColumn & "] like '" & Replace(ShortenCode, "'", "''") & "'"

            If strQuery IsNot Nothing Then
                dt = GetERPInterfaceData.ReadExcel(strQuery)
            End If

            ' With no match, characters are dropped from the end one at a time and '%' is appended
            ' to each shorter prefix. For AB12% the tries are AB12%, AB1%, AB% and A%, stopping at
            ' the first that returns rows; an empty prefix is never queried.
            If dt.Rows.Count = 0 Then
                For i As Integer = strModelCodeOrPartNo.Length To 1 Step -1
                    ShortenCode = ShortenCode.Remove(i - 1, 1)

                    If ShortenCode <> "" Then
                        strQuery = "Select * from [" & PropList.DataSheetName & "$] where [" & ModelCodeORPartNumberColumn & "] like '" & Replace(ShortenCode, "'", "''") & "%'"

                        If strQuery IsNot Nothing Then
                            dt = GetERPInterfaceData.ReadExcel(strQuery)
                        End If

                        If dt.Rows.Count > 0 Then
                            ' WE did get some values
                            Exit For
                        End If
                    End If

                Next
            End If
        Catch ex As Exception

        Finally

        End Try


        ' Exceptions are swallowed, so the result is whatever dt held at that moment. The caller
        ' treats Nothing as no matches.
        Return dt

    End Function

    Private Sub FetchFromERP_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        HyDrawCAD2024_Utility.CUtility.GetFormLocationAsPerScreen(Me)
    End Sub

    ' The form closed event handler
    Private Sub FetchFromERP_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles Me.FormClosed
        ' Releases the sheet data object created by GetERPInterfaceData. Setting it to Nothing
        ' lets a later call create a fresh one.
        If oERPInterface IsNot Nothing Then
            oERPInterface.Dispose()
            oERPInterface = Nothing
        End If

    End Sub
    ''' <summary>
    ''' Arrow keys move the current cell without raising CellClick, so the handler is replayed for
    ''' the new cell to keep the Update button in step. Landing on column 1 of a row with a select
    ''' link opens the picker, just as a click would.
    ''' </summary>
    Private Sub dgvModelERPData_KeyUp(sender As Object, e As KeyEventArgs) Handles dgvModelERPData.KeyUp
        If e.KeyCode = Keys.Up OrElse e.KeyCode = Keys.Down Then

            If dgvModelERPData.CurrentCell IsNot Nothing Then
                Dim rowIndex As Integer = dgvModelERPData.CurrentCell.RowIndex
                Dim columnIndex As Integer = dgvModelERPData.CurrentCell.ColumnIndex
                Dim E1 As New DataGridViewCellEventArgs(columnIndex, rowIndex)
                dgvModelERPData_CellClick(sender, E1)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Deserialized from UpdateFromExcelConfiguration.xml. ERPProperty elements map internal
    ''' property names to sheet columns and display names, and the attributes name the worksheet and
    ''' set the search mode.
    ''' </summary>
    Public Class ERPPropertiesList

        Private PropertiesField() As ERPProperty

        Private modelCodeColumnField As String

        Private dataSheetNAmeField As String

        Private PasswordField As String
        ''' <summary>
        ''' Defaults to True when the attribute is absent from the XML.
        ''' </summary>
        Dim SerachUsingPartNumberField As Boolean = True

        ''' <summary>
        ''' Each entry is an unqualified ERPProperty element inside the ERPProperties array element;
        ''' null entries are not allowed.
        ''' </summary>
        <XmlArrayItem("ERPProperty", GetType(ERPProperty), Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable:=False)>
        Public Property ERPProperties() As ERPProperty()
            Get
                Return Me.PropertiesField
            End Get
            Set(value As ERPProperty())
                Me.PropertiesField = value
            End Set
        End Property

        ''' <summary>
        ''' Used as the worksheet name in every sheet query, suffixed with '$' inside brackets.
        ''' </summary>
        <XmlAttribute()>
        Public Property DataSheetName() As String
            Get
                Return Me.dataSheetNAmeField
            End Get
            Set(value As String)
                Me.dataSheetNAmeField = value
            End Set
        End Property

        <XmlAttribute()>
        Public Property ModelCodeOrPartNoColumn() As String
            Get
                Return Me.modelCodeColumnField
            End Get
            Set(value As String)
                Me.modelCodeColumnField = value
            End Set
        End Property


        <XmlAttribute()>
        Public Property Password() As String
            Get
                Return Me.PasswordField
            End Get
            Set(value As String)
                Me.PasswordField = value
            End Set
        End Property

        ''' <summary>
        ''' Exposed as a string for XML. The setter converts with CBool, so values such as True or
        ''' false are accepted and anything unconvertible throws during deserialization; the getter
        ''' returns the Boolean as text.
        ''' </summary>
        <XmlAttribute()>
        Public Property SearchUsingPartnumber() As String
            Get
                Return SerachUsingPartNumberField
            End Get
            Set(value As String)
                SerachUsingPartNumberField = CBool(value)
            End Set
        End Property

        ''' <summary>
        ''' Appends one property by growing the array by one slot. The array must already exist,
        ''' since its Length is read first.
        ''' </summary>
        Public Sub AddColumn(oCol As ERPProperty)
            Dim iNextIndex As Integer = PropertiesField.Length
            ReDim Preserve PropertiesField(PropertiesField.Length)
            PropertiesField(iNextIndex) = oCol
        End Sub
    End Class
    ''' <summary>
    ''' Links one drawing property to the sheet: InternalName is the ModelData key, the grid column
    ''' Name and the query alias; ColumnName is the sheet header; DisplayName is the header shown to
    ''' the user.
    ''' </summary>
    <Serializable()>
    <XmlType(AnonymousType:=True)>
    Public Class ERPProperty
        Private displayNameField As String
        Private internalNameField As String
        Private ColumnNameField As String

        <XmlAttribute()>
        Public Property DisplayName() As String
            Get
                Return displayNameField
            End Get
            Set(value As String)
                displayNameField = value
            End Set
        End Property

        <XmlAttribute()>
        Public Property InternalName() As String
            Get
                Return internalNameField
            End Get
            Set(value As String)
                internalNameField = value
            End Set
        End Property

        <XmlAttribute()>
        Public Property ColumnName() As String
            Get
                Return ColumnNameField
            End Get
            Set(value As String)
                ColumnNameField = value
            End Set
        End Property
    End Class


End Class

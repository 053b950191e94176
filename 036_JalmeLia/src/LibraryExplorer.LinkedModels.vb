Option Explicit On
Imports HyDrawCAD2024_Utility
Imports System.IO
Imports System.Windows.Forms
Imports System.Reflection
Imports HyDrawTagText.CADHelperClass
Imports HyDrawSearchManufacturerResult

Imports TalvaBex.OEMComponentDataService
Imports TalvaBex
Imports System.Data.OleDb
Imports System.ComponentModel
Imports CalvaTec
Imports System.Security.Cryptography.X509Certificates
Imports Microsoft.Win32

Imports Autodesk.AutoCAD.ApplicationServices.Core
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports JalmeLia.PublicModule
Imports Autodesk.AutoCAD.EditorInput
Imports System.Runtime.InteropServices
Imports System.Windows.Interop
Imports VestLocalization.ResManager
Imports HyDraw.XData
Imports System.Runtime.CompilerServices

Partial Public Class LibraryExplorer
    Inherits System.Windows.Forms.UserControl

    'Variables Defined To Take input of serial no

    'FindNInsert Symbol-- True when user is UnChecked "Asking for insertion point"

#Region "Help Methods"
    ''' <summary>
    ''' Settles the model code for a dropped symbol and records the data source and symbol path in
    ''' shared fields. It returns False when the OEM component type is unknown or the user cancels
    ''' the picker, and True otherwise.
    ''' </summary>
    Private Function InsertSearchedSymbol(ByVal SymbolFileName As String) As Boolean
        oUtility = New CUtility
        Dim SelectedDGV As New SafeDataGridView
        ' The grid created on the line above is replaced by one of the two form grids, so every
        ' later read comes from the grid the user last clicked.
        If LinkedSymbolTableClick Then
            SelectedDGV = DGVLinkedSymbol
        Else
            SelectedDGV = DGVBaseModels
        End If
        'Check with Component Type Name Existance from Database
        Try
            ' For OEM data, the fifth path segment (index 4) must name a component type known to
            ' the OEM application; "A\B\C\D\Pumps\X.dwg" gives "Pumps". Any exception raised
            ' during this check is ignored, and insertion continues.
            If RbtOEM.Checked Then
                Dim AccessSql = New ComponentData
                Try
                    If Not AccessSql.CheckIfCompTypeExists(SymbolFileName.Split("\"c)(4), OEMApplicationID) Then
                        MsgBox(resManager.GetString("ComponentType") & " '" & SymbolFileName.Split("\"c)(4) & "' " & resManager.GetString("OEMCompTypeNotExist"), MsgBoxStyle.Exclamation, MsgCaption)
                        ' Leaves without setting a result, so the caller gets False and the drop
                        ' handler stops before queuing any command.
                        Exit Function
                    End If
                Finally
                    AccessSql.Dispose()
                End Try
            End If
        Catch ex As Exception
        End Try

        ' With no selected row, nothing here changes SelectedModelCode, so it keeps whatever an
        ' earlier call stored.
        If SelectedDGV.SelectedRows.Count > 0 Then
            Dim BaseModel As String = "Sample"
            Dim tableLinkedSymbolInsertedAsModel As DataTable = Nothing
            Dim ModelCodeReturn As String = String.Empty
            ' A BaseModel column means the row stands for a model family, so the model codes
            ' linked to the symbol are looked up from the row's first cell.
            If SelectedDGV.Columns.Contains("BaseModel") Then
                BaseModel = SelectedDGV.SelectedRows.Item(0).Cells("BaseModel").Value
                tableLinkedSymbolInsertedAsModel = LinkedModelsWithSymbol("Model Code", SelectedDGV.SelectedRows.Item(0).Cells(0).Value, True, SymbolFileName)
                If tableLinkedSymbolInsertedAsModel IsNot Nothing Then
                    ' One linked code is taken directly, several open the picker, and zero rows
                    ' leave SelectedModelCode unchanged.
                    If tableLinkedSymbolInsertedAsModel.Rows.Count = 1 Then
                        SelectedModelCode = tableLinkedSymbolInsertedAsModel.Rows(0).Item("ModelCode").ToString
                    ElseIf tableLinkedSymbolInsertedAsModel.Rows.Count > 1 Then
                        LinkedModelCode.SetResourceManager(resManager)
                        Dim LinkedModelCodePopup = New LinkedModelCode(tableLinkedSymbolInsertedAsModel)
                        LinkedModelCodePopup.ShowDialog()
                        ModelCodeReturn = LinkedModelCodePopup.ReturnModelData()
                        ' Cancelling the picker aborts the whole drop by returning False.
                        If LinkedModelCodePopup.DialogResult = DialogResult.Cancel Then
                            LinkedModelCodePopup.Close()
                            LinkedModelCodePopup.Dispose()
                            Return False
                        Else
                            SelectedModelCode = ModelCodeReturn
                            LinkedModelCodePopup.Dispose()
                        End If
                    End If
                End If
            End If

            ' A ModelCode column on the grid overrides any value chosen above, because the
            ' selected cell is copied last.
            If SelectedDGV.Columns.Contains("ModelCode") Then
                SelectedModelCode = SelectedDGV.SelectedRows.Item(0).Cells("ModelCode").Value

            End If
        End If
        'To insert symbols directly to drawing with same Model Code which is selected in ModelCode combobox

        If SelectedDGV.SelectedRows.Count > 0 Then
            ' Repeats the same assignment, so for a grid with a ModelCode column the selected cell
            ' is always the final value.
            If SelectedDGV.Columns.Contains("ModelCode") Then
                SelectedModelCode = SelectedDGV.SelectedRows.Item(0).Cells("ModelCode").Value
            End If
        End If
        ' These flags and the symbol path are recorded only on the success path, after the model
        ' code is settled.
        IsLocalComponentData = rbLocalComponentData.Checked
        IsOEMInsertSymbol = RbtOEM.Checked
        SelectedSymbolName = SymbolFileName
        Return True
    End Function

    'Finding only symbole name not show in module model code
    Private Function LinkedModelsWithSymbol(ByVal searchby As String, ByVal modelcode As String, ByVal ModelCodeByBaseModel As Boolean, ByVal SymbolFileName As String) As DataTable
        ' Table collects the model codes linked to the symbol, and ModelData holds the candidate
        ' models for its family. At the end, only candidates whose ModelCode appears in Table are
        ' kept, or all of them when Table is empty. An empty DataTable is returned when no
        ' candidates were found.
        Dim Table As New DataTable
        Dim ProhibitedSymbolList(0) As String
        Dim ModelData As DataTable = Nothing
        Dim DataComponent As ComponentData
        Dim ModelFamily() As String
        Dim TotalRec As Integer
        DataComponent = New ComponentData

        Dim SymbolName() As String = SymbolFileName.Split("\"c)
        If Not RbtOEM.Checked Then
            Dim libraryData As New HyDrawGenData
            Dim SearchCriteriaLibrary(0) As String
            SerchresultMsg.Visible = False
            Dim LibraryID As String = String.Empty
            Dim tableSymbol As DataTable
            Dim IdLibrary As Integer
            Dim Databasename As String = String.Empty
            Dim Librarypath As String = String.Empty
            Dim CompType As String = String.Empty

            ' The library folder is taken as the fifth segment from the end of the path; for a
            ' path split into 8 parts, that is index 8 - 5 = 3.
            Dim LibraryNameIndex As Integer = symbolName.Length - 5
            Dim libraryName = symbolName(LibraryNameIndex)
            ' Fills Databasename and Librarypath by reference; Librarypath is then made absolute
            ' under oUtility.SymbolLibraryPath.
            GetDatabaseNamebyLibraryName(libraryName, Databasename, Librarypath)
            Dim SymbolFileNameOnly As String = oUtility.GetFileName(SymbolFileName)
            ' Index 0 keeps the text before the first dot, so "Valve.dwg" gives "Valve", the
            ' drawing name looked up in the library.
            Dim SymbolName1() As String = SymbolFileNameOnly.Split(".")
            Librarypath = oUtility.SymbolLibraryPath & (Librarypath)
            Dim SymbolDBpath As String = oUtility.SymbolLibraryPath & (symbolLibPath)

            Dim DBname As String = String.Empty
            Dim CompHeader As String = String.Empty

            Dim NodeData As New CNodeData
            ' Everything below depends on the library knowing this drawing; if it doesn't, Table
            ' stays empty, ModelData stays Nothing, and an empty table is returned.
            If NodeData.GetSymbolDetailsByDrawingName(Librarypath, SymbolName1(0), DBname, CompHeader, CompType, LibraryID) Then

                NodeData = Nothing

                ' The component header string decides the application ID used for every type and
                ' model query below.
                Dim ApplicationID As Integer = GetApplicationIDFromString(CompHeader)

                Dim TypeIDArray(0) As Integer
                TypeIDArray(0) = DataComponent.GetCompTypeIDFromCompType(CompType, ApplicationID)
                ' Fills ModelFamily with criteria triples; it stays Nothing when the type has no
                ' properties or no display settings apply.
                UpdateSearchCriteria(CompType, ApplicationID, ModelFamily, DataComponent)
                ' Leaving here returns Nothing instead of an empty table, which
                ' InsertSearchedSymbol treats the same as having no linked codes.
                If ModelFamily Is Nothing Then
                    DataComponent.Dispose()
                    Exit Function
                End If
                DrawingSettings = CUtility.ReadData(oActiveDocument)
                Dim Msg As String = String.Empty
                Dim ChkIfUserhasApproval As Boolean = False
                ' Only the local and online options are handled in this branch; with neither
                ' checked, no models are fetched.
                If rbLocalComponentData.Checked Then
                    'SEARCH FROM LOCAL DB
                    tableSymbol = libraryData.GetLibraryDetails(libraryName)
                    ' The ID from the first row returned for this library name keys the query for
                    ' models linked to the symbol.
                    IdLibrary = CInt(tableSymbol.Rows(0)("ID"))
                    Table = DataComponent.GetModelDataLinkedToSymbolMultModelFamily(SymbolName1(0), IdLibrary, ChkIfUserhasApproval)
                    GetConvertedValue(DataComponent, ModelFamily, False)
                    ' Model-code searches fetch models by family. Otherwise only a searchby
                    ' containing "Part" runs a query, so the "Model Code" call from
                    ' InsertSearchedSymbol leaves ModelData Nothing unless IsModelCodeSearch is
                    ' True.
                    If IsModelCodeSearch Then
                        ModelData = DataComponent.GetModelsLinkedByModelFamily(TypeIDArray, SearchCriteriaLibrary, modelcode, ModelFamily, ApplicationID, DrawingSettings.DrawingUnit,
                                                                        ProhibitedSymbolList)
                    Else
                        If searchby.Contains("Part") Then
                            ModelData = DataComponent.GetSearchDataBaseModel(TypeIDArray, SearchCriteriaLibrary, modelcode, ModelFamily, "Part Number", ApplicationID, DrawingSettings.DrawingUnit, ProhibitedSymbolList, ChkIfUserhasApproval)
                        End If
                    End If
                ElseIf rbVESTOnlineData.Checked Then
                    'SEARCH FROM SERVER DB
                    Dim Dataservice As New HyDrawComponentDataService
                    ' The online branch always resolves the library named "Hydraulic Symbols",
                    ' whatever library the dropped symbol came from.
                    tableSymbol = libraryData.GetLibraryDetails("Hydraulic Symbols")
                    IdLibrary = CInt(tableSymbol.Rows(0)("ID"))
                    Table = Dataservice.GetModelDataLinkedToSymbol(SymbolName1(0), IdLibrary)
                    Dim CompTypeId As Integer = 0
                    If TypeIDArray.Length = 1 Then CompTypeId = TypeIDArray(0)
                    Dim fnWebservice As New HyDrawComponentDataService
                    Dim ManufactureNames As String() = fnWebservice.FetchManufacturersFromXml()
                    Cursor.Current = Cursors.WaitCursor
                    GetConvertedValue(DataComponent, ModelFamily, True)
                    CompTypeId = fnWebservice.GetCompTypeIDFromCompType(CompType, ApplicationID)
                    Dim TableLinkedComponent As DataTable = fnWebservice.GetModelDataLinkedToSymbol(SymbolName1(0), 41)
                    ' Online results are requested with no unit and converted in place to the
                    ' drawing unit just after.
                    ModelData = fnWebservice.GetModelsLinkedByModelFamilyServices(HyDrawLicenceSerialNo, CompTypeId, ManufactureNames, modelcode, ModelFamily, ApplicationID, HyDrawSystem.Utilities.EnumUnitType.NoUnit, ProhibitedSymbolList, TotalRec, IsUserOnlineData, DiskID)
                    Dataservice = Nothing
                    If ModelData IsNot Nothing Then ChangeTableValuesToCurrentUnit(DataComponent, ModelData, DrawingSettings.DrawingUnit)
                End If
            End If
        ElseIf RbtOEM.Checked Then
            ' For OEM symbols, the component type is the second-to-last path segment, and the
            ' library name is the last segment without its extension.
            Dim CompType As String = SymbolName(SymbolName.Length - 2)
            Dim libraryname As String = IO.Path.GetFileNameWithoutExtension(SymbolName(SymbolName.Length - 1))

            Dim typeIDArray(0) As Integer
            ' The OEM database name comes from the combobox's current index, so results follow
            ' whichever manufacturer the combobox shows at drop time.
            typeIDArray(0) = hydrawOEMServices.GetCompTypeIDFromCompTypeOEM(OEMLibList.GetOEMDatabaseName(OEMManufacturerCombobox.SelectedIndex), CompType, OEMApplicationID)
            Table = hydrawOEMServices.GetModelDataLinkedToSymbolOEM(OEMLibList.GetOEMDatabaseName(OEMManufacturerCombobox.SelectedIndex), libraryname, 41, OEMLibList.GetOEMManufactureName(PublicModule.OemManufacturerIndex))
            Cursor.Current = Cursors.WaitCursor

            Dim fnManufecturer As String() = {OEMLibList.GetOEMManufactureName(OEMManufacturerCombobox.SelectedIndex)}
            UpdateSearchCriteria(CompType, OEMApplicationID, ModelFamily, DataComponent)
            GetConvertedValue(DataComponent, ModelFamily, True)
            ModelData = hydrawOEMServices.GetModelsLinkedByModelFamilyServicesOEM(OEMLibList.GetOEMDatabaseName(OEMManufacturerCombobox.SelectedIndex), HyDrawLicenceSerialNo, typeIDArray, fnManufecturer, modelcode, ModelFamily, Applicationid, DrawingSettings.DrawingUnit, ProhibitedSymbolList, TotalRec, IsUserOnlineData, DiskID)
        End If

        Dim FilteredData As DataTable = New DataTable
        Dim ModelsName As String = ""
        ' Builds a quoted, comma-separated list such as "'M1','M2'," from the linked codes for use
        ' in a DataTable filter expression.
        If Table IsNot Nothing Then
            If Table.Rows.Count > 0 Then
                For Each dataRow As DataRow In Table.Rows
                    ModelsName += "'" & dataRow("ModelCode") & "',"
                Next
            End If
        End If
        If ModelData IsNot Nothing Then
            If ModelData.Rows.Count > 0 Then
                If ModelsName = "" Then
                    ' With no linked codes, every candidate is returned; Copy detaches the result
                    ' from ModelData.
                    FilteredData = ModelData.Copy()

                Else
                    Dim filterExpression As String = "ModelCode In (" & ModelsName & ")"
                    ' Clone copies only the schema, and ImportRow then adds each matching row with
                    ' its values.
                    Dim resultDataTable As DataTable = ModelData.Clone()
                    Dim selectedRows As DataRow() = ModelData.Select(filterExpression)
                    For Each row As DataRow In selectedRows
                        resultDataTable.ImportRow(row)
                    Next
                    FilteredData = resultDataTable
                End If
            End If
        End If
        DataComponent.Dispose()
        Return FilteredData
    End Function

    'Finding only ModelCodes Which Are Mapped with symbol
    Private Function FindModelCodeLinkedWithModelFamily(ByVal searchby As String, ByVal modelcode As String, ByVal ModelCodeByBaseModel As Boolean, ByVal SymbolFileName As String) As DataTable

        ' Fetches the candidate models for the dropped symbol's component type from local or
        ' online data, without filtering them by linked codes. It returns Nothing when the library
        ' does not know the drawing.
        Dim fnProperties() As String
        Dim fnManufecturer(0) As String
        SerchresultMsg.Visible = False

        Dim TotalRec As Integer
        Dim ProhibitedSymbolList(0) As String
        Dim fnDataComponent As ComponentData
        Dim NodeData As CNodeData
        Dim LibraryId As String = String.Empty

        'Adding For Geting correct Symbol Name----
        Dim SymbolName() As String = SymbolFileName.Split("\"c)
        Dim NodeDB As String = String.Empty
        Dim NodeCompHdr As String = String.Empty
        Dim NodeCompType As String = String.Empty
        Dim SymbolName1 As String
        Dim SymbolDBpath As String
        Dim Databasename As String = String.Empty
        Dim Librarypath As String = String.Empty
        ' Uses the same path layout as LinkedModelsWithSymbol, with the library folder as the
        ' fifth segment from the end.
        Dim LibraryNameIndex As Integer = SymbolName.Length - 5
        Dim libraryName = SymbolName(LibraryNameIndex)
        GetDatabaseNamebyLibraryName(libraryName, Databasename, Librarypath)
        SymbolName1 = oUtility.GetFileName(SymbolFileName)
        Dim SymbolName1Test() As String = SymbolName1.Split(".")
        Librarypath = oUtility.SymbolLibraryPath & (Librarypath)
        SymbolDBpath = oUtility.SymbolLibraryPath & (symbolLibPath)

        NodeData = New CNodeData
        ' The function value is set only inside this block, so an unknown drawing yields Nothing.
        If NodeData.GetSymbolDetailsByDrawingName(Librarypath, SymbolName1Test(0), NodeDB, NodeCompHdr, NodeCompType, LibraryId) Then

            NodeData = Nothing
            fnDataComponent = New ComponentData
            'The valid symbol name is taken from the drawing name
            Dim ApplicationID As Integer = PublicModule.GetApplicationIDFromString(NodeCompHdr)

            Dim TypeIDArray(0) As Integer
            TypeIDArray(0) = fnDataComponent.GetCompTypeIDFromCompType(NodeCompType, ApplicationID)
            ' Unlike in LinkedModelsWithSymbol, an fnProperties left as Nothing does not stop the
            ' search here.
            UpdateSearchCriteria(NodeCompType, ApplicationID, fnProperties, fnDataComponent)

            ' Refreshes the settings so that the unit used by local queries and by the online
            ' conversion matches the current drawing.
            DrawingSettings = CUtility.ReadData(oActiveDocument)
            Dim fnReader As DataTable = Nothing
            Dim Msg As String = String.Empty
            If rbLocalComponentData.Checked Then
                'SERACH FROM LOCAL DB
                GetConvertedValue(fnDataComponent, fnProperties, False)
                Dim ChkIfUserhasApproval As Boolean = False
                ' When ModelCodeByBaseModel is False, the "Model Code" query runs first; if it
                ' returns no rows, the "Base" query is tried and searchby becomes "Base Model".
                ' When it is True, models linked by family are fetched instead.
                If IsModelCodeSearch Then
                    If Not ModelCodeByBaseModel Then
                        fnReader = fnDataComponent.GetSearchDataBaseModel(TypeIDArray, fnManufecturer, modelcode, fnProperties, "Model Code", ApplicationID, DrawingSettings.DrawingUnit, ProhibitedSymbolList,
                                                                          ChkIfUserhasApproval)   'Added "ChkIfUserhasApproval" argument for Approval search result.
                        If fnReader.Rows.Count = 0 Then
                            fnReader = fnDataComponent.GetSearchDataBaseModel(TypeIDArray, fnManufecturer, modelcode, fnProperties, "Base", ApplicationID, DrawingSettings.DrawingUnit, ProhibitedSymbolList,
                                                                          ChkIfUserhasApproval)   'Added "ChkIfUserhasApproval" argument for Approval search result.
                            searchby = "Base Model"
                        End If
                    Else
                        fnReader = fnDataComponent.GetModelsLinkedByModelFamily(TypeIDArray, fnManufecturer, modelcode, fnProperties, ApplicationID, DrawingSettings.DrawingUnit, ProhibitedSymbolList)
                    End If
                Else
                    ' Outside model-code search, only a searchby containing "Part" queries
                    ' anything; any other value leaves fnReader as Nothing.
                    If searchby.Contains("Part") Then
                        fnReader = fnDataComponent.GetSearchDataBaseModel(TypeIDArray, fnManufecturer, modelcode, fnProperties, "Part Number", ApplicationID, DrawingSettings.DrawingUnit, ProhibitedSymbolList,
                                                                          ChkIfUserhasApproval)   'Added "ChkIfUserhasApproval" argument for Approval search result.
                    End If
                End If
            ElseIf rbVESTOnlineData.Checked Then
                Dim CompTypeId As Integer = 0
                If TypeIDArray.Length = 1 Then CompTypeId = TypeIDArray(0)
                Dim fnWebservice As New HyDrawComponentDataService
                Dim MName As String() = fnWebservice.FetchManufacturersFromXml()
                Cursor.Current = Cursors.WaitCursor
                GetConvertedValue(fnDataComponent, fnProperties, True)
                ' A searchby containing "Base" skips the online query entirely, leaving fnReader
                ' as Nothing.
                If searchby.Trim.Contains("Base") Then
                Else
                    LblHelp.Text = resManager.GetString("PopulatingModelList")
                    If Not ModelCodeByBaseModel Then
                        ' Base-model lookups, where ModelCodeByBaseModel is True as
                        ' SearchByModelFamily passes it, use the service for models linked by
                        ' family; otherwise the model-code search service runs.
                        fnReader = fnWebservice.GetSearchDataBaseModelServices(HyDrawLicenceSerialNo, CompTypeId, MName, modelcode, fnProperties, "Model Code", ApplicationID, HyDrawSystem.Utilities.EnumUnitType.NoUnit, ProhibitedSymbolList, TotalRec, IsUserOnlineData, DiskID)
                    Else
                        fnReader = fnWebservice.GetModelsLinkedByModelFamilyServices(HyDrawLicenceSerialNo, CompTypeId, MName, modelcode, fnProperties, ApplicationID, HyDrawSystem.Utilities.EnumUnitType.NoUnit, ProhibitedSymbolList, TotalRec, IsUserOnlineData, DiskID)
                    End If
                End If
                ' Online rows arrive without units and are converted in place to the drawing unit.
                If fnReader IsNot Nothing Then
                    ChangeTableValuesToCurrentUnit(fnDataComponent, fnReader, DrawingSettings.DrawingUnit)
                End If
            End If
            ' The data component is released before returning, and fnReader is returned by
            ' assigning it to the function name.
            fnDataComponent.Dispose()
            fnDataComponent = Nothing
            FindModelCodeLinkedWithModelFamily = fnReader

        End If

    End Function
    ''' <summary>
    ''' Turns the component type's properties into a flat criteria array of triples (property name,
    ''' "", ""), one triple for each property that SearchCriteriaSettings includes, and writes it
    ''' back through SearchCriteria. If the type has no properties or DisplayProperty is Nothing,
    ''' the array passed in is left as it was.
    ''' </summary>
    Private Sub UpdateSearchCriteria(ByVal CompType As String, ByVal ApplicationID As Integer, ByRef SearchCriteria() As String, ByVal dataComponent As ComponentData)
        Dim fnproperties As HyDrawSystem.Properties
        fnproperties = dataComponent.GetPropertiesInsertSymbol(CompType, ApplicationID, HyDrawSystem.Utilities.EnumUnitType.NoUnit, "")
        Dim strsc As New List(Of String)
        If fnproperties.Count > 0 Then
            'fix(Multiple modelcode change wrong search result issue)
            If SearchCriteriaSettings.DisplayProperty IsNot Nothing Then
                Dim SearchRecord = 1
                For y = 0 To fnproperties.Count - 1
                    Dim pSpec As HyDrawSystem.PropertySpec = fnproperties.Item(y)
                    ' The test matches whole names in the joined list, so only the four listed
                    ' names are skipped.
                    If Array.IndexOf("ModelCode,BaseModel,Manufaturer,PartNumber".Split(","c), pSpec.InternalName) < 0 Then
                        If SearchCriteriaSettings.IsContains(pSpec.InternalName) Then
                            Dim SearchString = pSpec.InternalName
                            strsc.Add(SearchString)
                            strsc.Add("")
                            strsc.Add("")
                        End If
                    End If

                Next
                'Change The size of searchcriterial array size according to properties to display
                ReDim Preserve SearchCriteria(strsc.Count - 1)
                ' The array was resized just above to match strsc: two qualifying properties give
                ' six entries, indexes 0 to 5, and none gives an empty array rather than Nothing.
                strsc.CopyTo(SearchCriteria)
            End If
        End If
    End Sub
#End Region

#Region "SymbolDropEvent"
    ''' <summary>
    ''' Runs when a searched symbol is dropped on the drawing. It settles the model code, stores the
    ''' drop point and replace info in shared fields, then queues the FindNInsertSymbol command; if
    ''' InsertSearchedSymbol fails or is cancelled, nothing is queued.
    ''' </summary>
    Private Sub LsSearchedSymbol_SymbolDroped(SymbolFileName As String, Point As Point3d) Handles LsSearchedSymbol.SymbolDroped
        If InsertSearchedSymbol(SymbolFileName) = False Then Exit Sub
        SelectedSymbolName = SymbolFileName
        AskForSymbolInsertionPoint = False
        SymbolInsertionPoint = Point

        'To replace existing symbol function
        If chkReplaceByModel.Checked = False Then
            TextSymbolReplace = String.Empty
        Else
            TextSymbolReplace = GetReplaceSymbolInfo()
        End If
        ' Moves keyboard focus from the panel to the AutoCAD main window before the command is
        ' sent.
        SetFocus(Autodesk.AutoCAD.ApplicationServices.Core.Application.MainWindow.Handle)
        SendCommand("FindNInsertSymbol")
    End Sub
#End Region

    ''' <summary>
    ''' Settles SelectedModelCode from the row selected in the linked-symbol grid or the base-model
    ''' grid. It returns True once a row is selected, even if no code changed, and False when
    ''' DGVBaseModels has no selection or the picker is cancelled.
    ''' </summary>
    Private Function SearchByModelFamily() As Boolean

        ' DGVBaseModels must have a selected row even when the linked grid is the one read below.
        If DGVBaseModels.SelectedRows.Count > 0 Then
            Dim Modelnumber As String = "Sample"
            Dim tableLinkedSymbolInsertedAsModel As DataTable = Nothing
            Dim ModelCodeReturn As String = String.Empty
            Dim IsDbClickedOnModelCodeColumn As Boolean = False
            Dim seletedModelCode As String = ""
            If IsLinkedSymbolPopulate Then
                ' A model-code selection is recognised by comparing the column header with the
                ' localized "ModelCode" text, ignoring case: column 1 in the linked grid, column 0
                ' in the base grid.
                If DGVLinkedSymbol.Columns(1).HeaderText.ToUpper = resManager.GetString("ModelCode").ToUpper Then
                    IsDbClickedOnModelCodeColumn = True
                Else
                    IsDbClickedOnModelCodeColumn = False
                    Modelnumber = DGVLinkedSymbol.SelectedRows.Item(0).Cells("BaseModel").Value
                End If
                seletedModelCode = DGVLinkedSymbol.SelectedRows.Item(0).Cells(1).Value
            Else
                If DGVBaseModels.Columns(0).HeaderText.ToUpper = resManager.GetString("ModelCode").ToUpper Then
                    IsDbClickedOnModelCodeColumn = True
                Else
                    IsDbClickedOnModelCodeColumn = False
                    Modelnumber = DGVBaseModels.SelectedRows.Item(0).Cells("BaseModel").Value
                End If
                seletedModelCode = DGVBaseModels.SelectedRows.Item(0).Cells(0).Value
            End If

            'Insert Base Model if dropped Symbol is from Base model populate
            If IsDbClickedOnModelCodeColumn = False Then
                ' A base-model row is expanded to its family's model codes, using the symbol path
                ' stored by the last drop.
                tableLinkedSymbolInsertedAsModel = FindModelCodeLinkedWithModelFamily("Model Code", seletedModelCode, True, SelectedSymbolName)
                If tableLinkedSymbolInsertedAsModel IsNot Nothing Then
                    ' Same rule as on drop: one row is taken, several open the picker, and none
                    ' leaves SelectedModelCode as it was.
                    If tableLinkedSymbolInsertedAsModel.Rows.Count = 1 Then
                        SelectedModelCode = tableLinkedSymbolInsertedAsModel.Rows(0).Item("ModelCode").ToString
                    ElseIf tableLinkedSymbolInsertedAsModel.Rows.Count > 1 Then
                        LinkedModelCode.SetResourceManager(resManager)
                        Dim LinkedModelCodePopup = New LinkedModelCode(tableLinkedSymbolInsertedAsModel)
                        LinkedModelCodePopup.ShowDialog()
                        ModelCodeReturn = LinkedModelCodePopup.ReturnModelData()
                        If LinkedModelCodePopup.DialogResult = DialogResult.Cancel Then
                            LinkedModelCodePopup.Close()
                            Return False
                        Else
                            SelectedModelCode = ModelCodeReturn
                        End If
                    End If
                End If
            Else
                ' Prefers the linked grid's ModelCode cell; if reading it throws, for example
                ' because that grid has no selected row, the base grid's cell is used instead.
                Try
                    If DGVLinkedSymbol.Columns.Contains("ModelCode") Then   'If ModelCode Column is present in Linked Table
                        SelectedModelCode = DGVLinkedSymbol.SelectedRows.Item(0).Cells("ModelCode").Value
                    Else
                        DGVBaseModels.Columns.Contains("ModelCode")
                        SelectedModelCode = DGVBaseModels.SelectedRows.Item(0).Cells("ModelCode").Value
                    End If
                Catch ex As Exception
                    If DGVBaseModels.Columns.Contains("ModelCode") Then 'If ModelCode Column is present in Base model table
                        SelectedModelCode = DGVBaseModels.SelectedRows.Item(0).Cells("ModelCode").Value
                    End If
                End Try
            End If

            Return True
        Else
            ' Leaving without a value returns False.
            Exit Function
        End If

    End Function

    ''' <summary>
    ''' Copies each value from the service model data onto the symbol property with the same
    ''' InternalName. Names the symbol lacks are skipped, and an assignment that throws is ignored,
    ''' so the remaining values still get copied.
    ''' </summary>
    Private Sub SetModelData(ByRef oSymbProp As HyDrawSystem.Properties, ByRef ModelDataFromService As HyDrawSystem.ModelData)
        Dim i As Integer
        For i = 0 To ModelDataFromService.Count - 1
            If oSymbProp.PropertyExists(ModelDataFromService.Item(i).InternalName) Then
                Try
                    oSymbProp.Item(ModelDataFromService.Item(i).InternalName).Value = ModelDataFromService.Item(i).Value
                Catch
                End Try
            End If
        Next

    End Sub

    ''' <summary>
    ''' Queues a command on the document that is active right now, first sending two Chr(3) cancel
    ''' characters to end any command in progress, so Name starts at a clean command prompt.
    ''' </summary>
    Private Sub SendCommand(ByVal Name As String)
        oActiveDocument = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        oActiveDocument.SendStringToExecute(Chr(3) & Chr(3), True, False, False)
        ' The trailing vbCr submits the command, and the last argument echoes it on the command
        ' line, unlike the cancel string above.
        oActiveDocument.SendStringToExecute(Name & vbCr, True, False, True)
    End Sub

End Class

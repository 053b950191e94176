Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Windows.Input

Imports HyDrawCAD2026.LicenseCheck
Imports HyDrawCAD2026_CommonFunction
Imports HyDrawCAD2024_Utility
Imports VestLocalization
Imports VESTDataGridViewAutoFilter

Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.ApplicationServices.Core

Imports Autodesk.AutoCAD.Internal
Imports HyDrawCAD2026
Imports TalvaBex
Imports ObvaRia
Imports HyDrawSystem

Partial Public Class LibraryExplorer
    Inherits System.Windows.Forms.UserControl

    Private Sub DGVSubSystem_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles DGVSubSystem.MouseClick
        'Find all subsymbols used in the models Selected
        Dim SelectedModelCode As String
        Dim SelectedPartNumber As String
        Dim SelectedBaseModel As String
        Dim querySplit(0) As String
        Dim ComponentDataAccess As ComponentData
        Dim symbolTable As DataTable

        ' Clicks are ignored until the grid has been filled by a search, so a stray click on an
        ' empty or half-built grid triggers no lookup.
        If Not IsdatagridpopulateSubSys Then Exit Sub
        If DGVSubSystem.SelectedRows.Count = 0 Then
            Exit Sub
        End If

        'Prepare the symbol list with New search

        If DGVSubSystem.Columns(0).Tag.ToString.Contains("Sub") Then
            SelectedBaseModel = DGVSubSystem.SelectedRows(0).Cells(1).Value.ToString
            ComponentDataAccess = New ComponentData
            symbolTable = ComponentDataAccess.GetSymbolNamesFromBaseModel(SelectedBaseModel)
        ElseIf DGVSubSystem.Columns(0).Tag.ToString.Contains("Part") Then
            SelectedPartNumber = DGVSubSystem.SelectedRows(0).Cells(1).Value.ToString
            ComponentDataAccess = New ComponentData
            symbolTable = ComponentDataAccess.GetSymbolNamesFromPartNumber(SelectedPartNumber)
        Else
            SelectedModelCode = DGVSubSystem.SelectedRows(0).Cells(0).Value.ToString
            ComponentDataAccess = New ComponentData
            symbolTable = ComponentDataAccess.GetSymbolNamesFromModelCode(SelectedModelCode)
        End If
        ' The data access object is released as soon as the symbol table is fetched; only the
        ' returned DataTable is used from here on.
        ComponentDataAccess?.Dispose()
        ComponentDataAccess = Nothing
        ' The list is cleared before the empty check, so a model with no linked symbols shows an
        ' empty list together with the no-symbol label instead of the previous model's symbols.
        HyDrawSubSysListViewSearch.ClearDisplayedItems()

        If symbolTable.Rows.Count = 0 Then
            LblNoSymbol.Visible = True
            LblNoSymbol.Text = resManager.GetString("ThereIsNoSymbolLinkedToTheModel")
            LblHelp.Text = InsertStatusMsg
            Exit Sub
        End If

        LblNoSymbol.Visible = False
        PopulateSubSystems(symbolTable, False)
        symbolTable = Nothing
        LblHelp.Text = InsertStatusMsg

    End Sub

    Private Sub DGVSubSystem_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles DGVSubSystem.MouseDown
        ' Edit and delete are disabled on every press in the grid. They come back only through
        ' HyDrawSubSysListViewSearch_ControlListViewClick when a symbol in the search list is
        ' selected.
        BtnEditSubsysFromSearch.Enabled = False
        BtnDeleteSubsysFromSearch.Enabled = False
        ' The context menu is attached only on a right-click while a row is selected, and removed
        ' when nothing is selected, so View Model Properties always has a selected row to read.
        If DGVSubSystem.SelectedRows.Count = 0 Then
            DGVSubSystem.ContextMenuStrip = Nothing
        Else
            If e.Button = System.Windows.Forms.MouseButtons.Right Then
                DGVSubSystem.ContextMenuStrip = ContextMenuStripSubSysModelProp
                ContextMenuStripSubSysModelProp.Items(0).Enabled = True
            End If
        End If
    End Sub

    Private Sub HyDrawSubSysListViewSearch_ControlListViewClick(ByVal sender As Object, ByVal SymbolSelected As Boolean, ByVal DWGSymbolExist As Boolean) Handles HyDrawSubSysListViewSearch.ControlListViewClick
        If SymbolSelected Then
            BtnEditSubsysFromSearch.Enabled = True
            BtnDeleteSubsysFromSearch.Enabled = True
        Else
            BtnEditSubsysFromSearch.Enabled = False
            BtnDeleteSubsysFromSearch.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' A drop carries only the file name and point, so the exploded choice has to be captured here
    ''' at drag start. The drop handler does not read the check box.
    ''' </summary>
    Private Sub HyDrawSubSysListViewSearch_StartDrag() Handles HyDrawSubSysListViewSearch.StartDrag
        If Not ChkSubSystemSearchExploded.Checked Then
            TextSubSystemReplace = String.Empty
        Else
            TextSubSystemReplace = "Explode"
        End If
    End Sub

    Private Sub HyDrawSubSysListViewSearch_SymbolDoubleClick(ByVal SymbolFileName As String) Handles HyDrawSubSysListViewSearch.SymbolDoubleClick
        ' The model code is taken from column 0 of the selected row. If no row is selected, the
        ' previous SelectedSubSystemModelCode is kept.
        If DGVSubSystem.SelectedRows.Count > 0 Then
            SelectedSubSystemModelCode = DGVSubSystem.SelectedRows(0).Cells(0).Value
        End If
        SelectedSymbolName = SymbolFileName
        ' A double-click has no location, so the point is reset to the origin and the flag asks
        ' for the insertion point to be picked.
        AskForSymbolInsertionPoint = True
        SymbolInsertionPoint = New Point3d
        If Not ChkSubSystemSearchExploded.Checked Then
            TextSubSystemReplace = String.Empty
        Else
            TextSubSystemReplace = "Explode"
        End If
        ' The drawing window is given focus before "InsertSubSys" is sent, so the command is
        ' issued with the drawing rather than this panel active.
        SetFocus(Autodesk.AutoCAD.ApplicationServices.Core.Application.MainWindow.Handle)
        SendCommand("InsertSubSys")
    End Sub

    Private Sub HyDrawSubSysListViewSearch_SymbolDroped(ByVal SymbolFileName As String, ByVal InsPoint As Point3d) Handles HyDrawSubSysListViewSearch.SymbolDroped
        If DGVSubSystem.SelectedRows.Count > 0 Then
            SelectedSubSystemModelCode = DGVSubSystem.SelectedRows(0).Cells(0).Value
        End If
        SelectedSymbolName = SymbolFileName
        ' The drop already supplies the location, so no point is asked for. The exploded choice
        ' was stored when the drag started.
        AskForSymbolInsertionPoint = False
        SymbolInsertionPoint = InsPoint
        SetFocus(Autodesk.AutoCAD.ApplicationServices.Core.Application.MainWindow.Handle)
        SendCommand("InsertSubSys")
    End Sub

    Private Sub ViewModelPropSubSys_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ViewModelPropSubSys.Click
        Dim oModelProperty As Properties
        Dim ModelCode As String
        Dim ComponentDataAccess As ComponentData

        LblHelp.Text = resManager.GetString("PopulatingModelProperties")
        ' Settings are re-read so the properties come back in the current drawing's unit. That
        ' same unit is passed to the dialog.
        DrawingSettings = CUtility.ReadData(oActiveDocument)
        ModelCode = DGVSubSystem.SelectedRows(0).Cells(0).Value
        ComponentDataAccess = New ComponentData
        oModelProperty = ComponentDataAccess.GetModelProperties(ModelCode, DrawingSettings.DrawingUnit)
        ComponentDataAccess?.Dispose()
        ComponentDataAccess = Nothing
        ' The dialog opens only when properties were found. In either case the help label returns
        ' to the insert prompt.
        If oModelProperty IsNot Nothing Then
            DShowData.SetResourceManager(resManager)
            Dim ShowDataDialog As New DShowData(DrawingSettings.DrawingUnit, True)
            ShowDataDialog.PopulateData(oModelProperty)
            ShowDataDialog.ShowDialog(Me)
        End If
        LblHelp.Text = InsertStatusMsg
    End Sub

    Private Sub LblSubSysSearchColapse_Click(ByVal sender As Object, ByVal e As EventArgs) Handles LblSubSysSearchColapse.Click
        ExpandedLabelSearchSubSys()
    End Sub


    ''' <summary>
    ''' Turns a table of drawing rows into "path@name@\Symbols" entries for the search result list
    ''' view. An empty table clears the list instead.
    ''' </summary>
    Private Sub PopulateSubSystemSearch(ByVal menuDataTable As DataTable)
        Dim FilePath As String
        Dim LibraryName As String
        Dim DatabaseName As String
        Dim ConnectName As String
        Dim oDrawingData As CDrawingData

        oDrawingData = New CDrawingData
        LibraryName = "Subsystems"
        DatabaseName = String.Empty
        ConnectName = String.Empty
        DatabaseName = GetDatabaseNamebyLibraryNameSubSystem(LibraryName, DatabaseName, ConnectName)
        ConnectName = "\MenuData\" & DatabaseName
        FilePath = oUtility.SubSystemDataPath & ConnectName


        Dim lenDT = menuDataTable.Rows.Count
        ' At most the first 200 rows are shown; for example, a table of 350 rows yields 200
        ' entries.
        If lenDT > 200 Then
            lenDT = 200
        End If
        If menuDataTable IsNot Nothing Then
            For i As Integer = 0 To lenDT - 1
                Dim DisplyOrder As Integer
                ' A DBNull or non-numeric DisplayOrder fails the cast and is treated as order 0.
                Try
                    DisplyOrder = menuDataTable.Rows(i).Item("DisplayOrder")
                Catch ex As InvalidCastException
                    DisplyOrder = 0
                End Try
                If DisplyOrder = 0 Then
                    oDrawingData.AddDrawingData(menuDataTable.Rows(i).Item("DrawingName"), menuDataTable.Rows(i).Item("Path"), 0)
                Else
                    oDrawingData.AddDrawingData(menuDataTable.Rows(i).Item("DrawingName"), menuDataTable.Rows(i).Item("Path"), menuDataTable.Rows(i).Item("DisplayOrder"))
                End If
            Next
        End If
        menuDataTable = Nothing

        Dim mHyDrawGenData As HyDrawGenData = New HyDrawGenData
        Try
            ' CDrawingData is read with indices 1 to getCount, so its entries are numbered from 1.
            If oDrawingData.getCount <> 0 Then
                Dim talyr = 0
                ConnectName = oUtility.SubSystemDataPath & "\Symbols"

                Dim straryDrawingname() As String = Nothing
                Dim mDrawingName As String
                Dim i As Integer
                Dim iTot As Integer
                iTot = oDrawingData.getCount
                For i = 1 To iTot
                    mDrawingName = oDrawingData.getDrawingName(i)
                    ' The array grows by one slot per entry but is sized talyr + 1. After n
                    ' entries it therefore has n + 1 slots, and the last one is Nothing.
                    ReDim Preserve straryDrawingname(talyr + 1)
                    straryDrawingname(talyr) = oDrawingData.getDrawingPath(i) & "@" & mDrawingName & "@" & "\Symbols"
                    straryDrawingname(talyr) = oDrawingData.getDrawingPath(i) & "@" & mDrawingName & "@" & "\Symbols"
                    talyr += 1
                Next
                ' SearchedFrom and LibraryID are set in both branches, so the list view carries
                ' its origin even when it is only cleared.
                HyDrawSubSysListViewSearch.SearchedFrom = "SEARCHSUBSYSTEM"
                HyDrawSubSysListViewSearch.LibraryID = mHyDrawGenData.GetLibraryID("Subsystems")
                HyDrawSubSysListViewSearch.DisplaySymbols(oUtility.SubSystemDataPath, straryDrawingname, False, "", False, Nothing)
            Else
                HyDrawSubSysListViewSearch.SearchedFrom = "SEARCHSUBSYSTEM"
                HyDrawSubSysListViewSearch.LibraryID = mHyDrawGenData.GetLibraryID("Subsystems")
                HyDrawSubSysListViewSearch.ClearDisplayedItems()
            End If
        Catch ex As System.Exception
            Dim mHyDrawException As HyDrawCAD_Exception.HyDrawException = New HyDrawCAD_Exception.HyDrawException
            mHyDrawException.ShowHyDrawMessage(ex.Message)
            mHyDrawException = Nothing
        Finally
            ' Any exception in the display step is shown to the user. HyDrawGenData is still disposed
            ' here.
            mHyDrawGenData?.Dispose()
            mHyDrawGenData = Nothing
        End Try
        oDrawingData = Nothing

    End Sub

    ''' <summary>
    ''' Builds one triple per property row: the label tag, then the value or lower bound, then the
    ''' upper bound. Text boxes carry the condition and a tolerance percentage in their tag as
    ''' "condition@percent". For example, value 50 with tolerance 10 gives 5, so the criteria become
    ''' 45 and 55. selManufacturer is not changed here.
    ''' </summary>
    Private Sub ValidateSearchParametersForSubSystem(ByVal ModelCode As String, ByRef selManufacturer() As String, ByRef selModelCode As String, ByRef SearchCriteria() As String, ByRef SearchCondition() As String)

        If ModelCode <> String.Empty Then
            selModelCode = ModelCode
        End If

        ' Both arrays are re-created on every call, so values from an earlier search never carry
        ' over.
        ReDim SearchCriteria((PopulatedPropertiesCountSubSystem * 3) - 1)
        ReDim SearchCondition(PopulatedPropertiesCountSubSystem - 1)
        Dim Tolerance1, Tolerance2, Tolerance, TextValue As Double
        Dim ActualTextValue As String
        Dim arrControlTag() As String

        Dim iIndex As Integer = 0
        Dim ctrlTextBox As Control()
        Dim ctrlcomb As Control()
        Dim ctrlLabel As Control()
        With PanelSubsystemSearchCriteria.Controls
            For i As Integer = 0 To PopulatedPropertiesCountSubSystem - 1
                ' Because + binds tighter than &, i + 1 is added before concatenation. Row 0
                ' therefore looks for "TextStackParameter1".
                ctrlTextBox = .Find("TextStackParameter" & i + 1, True)
                ctrlcomb = .Find("TextStackParameter" & i + 1 & "Comb", True)
                ctrlLabel = .Find("LblStackParameter" & i + 1, True)
                ' The label's tag is the property key. A missing label makes ctrlLabel(0) throw,
                ' so each row needs its label control.
                SearchCriteria(iIndex) = ctrlLabel(0).Tag.ToString
                If ctrlTextBox.Length = 1 Then
                    arrControlTag = ctrlTextBox(0).Tag.ToString.Split("@")
                    SearchCondition(i) = arrControlTag(0)
                    Tolerance1 = DoubleFromString(arrControlTag(1))
                    SearchCriteria(iIndex + 1) = ctrlTextBox(0).Text
                    TextValue = DoubleFromString(SearchCriteria(iIndex + 1))
                    ' A range is built only when both the tolerance and the typed value are
                    ' positive. Otherwise the raw text stays in the second slot and the third slot
                    ' stays Nothing.
                    If Tolerance1 > 0 And TextValue > 0 Then
                        Tolerance2 = TextValue * Tolerance1 / 100
                        Tolerance = Math.Round(Tolerance2, 4)
                        ' These Double results are stored in a String array, so they are converted
                        ' to text using the current culture.
                        SearchCriteria(iIndex + 1) = TextValue - Tolerance
                        SearchCriteria(iIndex + 2) = TextValue + Tolerance
                    End If
                ElseIf ctrlcomb.Length = 1 Then
                    SearchCriteria(iIndex + 1) = ctrlcomb(0).Text
                    SearchCondition(i) = "="
                End If
                iIndex += 3
            Next
        End With
    End Sub

    ''' <summary>
    ''' Lists the symbols of one folder in ListViewSusSystem. Each entry is encoded as
    ''' "path@name@\Symbols@NodeID", and the row count is not capped here.
    ''' </summary>
    Private Sub PopulateImagesWithDisplayOrderInSubSys(ByVal NodeID As Short, ByVal menuDataTable As DataTable, Optional ByVal IsSelected As Boolean = False, Optional ByVal SelectedDrawingName As String = "")

        Dim FilePath As String
        Dim LibraryName As String
        Dim DatabaseName As String
        Dim ConnectName As String
        Dim oDrawingData As CDrawingData

        oDrawingData = New CDrawingData

        ' Created on demand because SubSystemDataPath is read below.
        If oUtility Is Nothing Then
            oUtility = New CUtility
        End If
        If menuDataTable IsNot Nothing Then
            For i As Integer = 0 To menuDataTable.Rows.Count - 1
                Dim DisplyOrder As Integer
                Try
                    DisplyOrder = menuDataTable.Rows(i).Item("DisplayOrder")
                Catch ex As InvalidCastException
                    DisplyOrder = 0
                End Try
                If DisplyOrder = 0 Then
                    oDrawingData.AddDrawingData(menuDataTable.Rows(i).Item("DrawingName"), menuDataTable.Rows(i).Item("Path"), 0)
                Else
                    oDrawingData.AddDrawingData(menuDataTable.Rows(i).Item("DrawingName"), menuDataTable.Rows(i).Item("Path"), menuDataTable.Rows(i).Item("DisplayOrder"))
                End If
            Next
        End If
        menuDataTable = Nothing

        Dim mHyDrawGenData As HyDrawGenData = New HyDrawGenData
        Try
            If oDrawingData.getCount <> 0 Then
                Dim talyr = 0

                ConnectName = oUtility.SubSystemDataPath & "\Symbols"
                Dim straryDrawingname() As String = Nothing
                Dim mDrawingName As String
                Dim i As Integer
                Dim iTot As Integer
                iTot = oDrawingData.getCount
                For i = 1 To iTot
                    mDrawingName = oDrawingData.getDrawingName(i)
                    ConnectName = oUtility.SubSystemDataPath & "\Symbols" & "\" & oDrawingData.getDrawingPath(i) & "\" & oDrawingData.getDrawingPath(i) & "gif\" & mDrawingName
                    ReDim Preserve straryDrawingname(talyr + 1)
                    ' Unlike the search list, each entry also carries the folder NodeID as a
                    ' fourth field.
                    straryDrawingname(talyr) = oDrawingData.getDrawingPath(i) & "@" & mDrawingName & "@" & "\Symbols" & "@" & NodeID
                    talyr += 1
                Next

                ListViewSusSystem.SearchedFrom = "SubSystemModel"
                ListViewSusSystem.FolderID = NodeID
                ListViewSusSystem.LibraryID = mHyDrawGenData.GetLibraryID("Subsystems")
                ' When a drawing is to be selected, its name is passed through so the list view
                ' can highlight it, and symbol edit and delete are enabled.
                If IsSelected Then
                    If SelectedDrawingName.Equals("") Then
                        ListViewSusSystem.DisplaySymbols(oUtility.SubSystemDataPath, straryDrawingname, True, "", False, Nothing)
                    Else
                        ListViewSusSystem.DisplaySymbols(oUtility.SubSystemDataPath, straryDrawingname, True, SelectedDrawingName, False, Nothing)
                    End If
                    Btn_EditSymbol_SubSymbol.Enabled = True
                    Btn_DeleteSymbol_SubSystem.Enabled = True
                Else
                    ListViewSusSystem.DisplaySymbols(oUtility.SubSystemDataPath, straryDrawingname, False, "", False, Nothing)
                End If
            Else
                ListViewSusSystem.SearchedFrom = "SubSystemModel"
                ListViewSusSystem.FolderID = NodeID
                ListViewSusSystem.LibraryID = mHyDrawGenData.GetLibraryID("Subsystems")
                ListViewSusSystem.ClearDisplayedItems()
            End If
            ' Recorded only after the list has been displayed or cleared without an exception.
            mvrSubsystemFolderID = NodeID
        Catch ex As System.Exception
            Dim mHyDrawException As HyDrawCAD_Exception.HyDrawException = New HyDrawCAD_Exception.HyDrawException
            mHyDrawException.ShowHyDrawMessage(ex.Message)
            mHyDrawException = Nothing
        Finally
            mHyDrawGenData?.Dispose()
            mHyDrawGenData = Nothing
        End Try
        oDrawingData = Nothing
    End Sub

    ''' <summary>
    ''' Reads a placed subsystem symbol before it is replaced. It returns the ITEM# attribute text,
    ''' or Nothing if there is none, and fills the shared fields with the assembly id, the first
    ''' port's name, position and side, the insertion point, and the flip and rotation state. The
    ''' whole read happens in one read-only transaction.
    ''' </summary>
    Private Function GetReplaceSubSystemInfo() As String
        Dim strItem As String = Nothing
        If ReplaceSubSystemObjectId.IsNull = False Then
            portsPositionDict = New Dictionary(Of Point3d, String)
            polyLineList = New Dictionary(Of ObjectId, String)
            Dim tempTransaction As Transaction = oActiveDocument.Database.TransactionManager.StartTransaction
            Try
                Dim oldBlockRef As BlockReference = tempTransaction.GetObject(ReplaceSubSystemObjectId, OpenMode.ForRead)
                Dim maxPt As Point3d = oldBlockRef.GeometryExtentsBestFit.MaxPoint
                Dim minPt As Point3d = oldBlockRef.GeometryExtentsBestFit.MinPoint
                ' The midpoint of the best-fit extents is used to tell whether a port lies left or
                ' right of, and above or below, the symbol centre. For example, min (0,0) and max
                ' (10,4) give (5,2).
                Dim midPt As Point3d = New Point3d((minPt.X + maxPt.X) / 2, (minPt.Y + maxPt.Y) / 2, 0)

                If Not oldBlockRef Is Nothing Then
                    Dim oAttribCol As AttributeCollection = oldBlockRef.AttributeCollection

                    Dim oAttrId As ObjectId
                    Dim oAttRef As AttributeReference

                    For Each oAttrId In oAttribCol
                        oAttRef = tempTransaction.GetObject(oAttrId, OpenMode.ForRead)
                        ' Tag matching ignores case through ToUpper, and the first ITEM# attribute
                        ' wins.
                        If oAttRef.Tag.ToUpper = "ITEM#" Then
                            strItem = oAttRef.TextString
                            Exit For
                        End If
                    Next
                    AcceIDSymbolReplace = oSymbolProperty.GetPropertyValueFromInternalName(oldBlockRef, "AssemblyID", "InternalProperties")

                    Dim objBtr As BlockTableRecord = tempTransaction.GetObject(oldBlockRef.BlockTableRecord, OpenMode.ForRead)
                    Dim obj1 As DBObject = Nothing
                    Dim oDBBlkRef As BlockReference = Nothing

                    ' Port markers are nested block references named "PORT" inside the symbol's
                    ' block definition.
                    For Each obj As ObjectId In objBtr
                        obj1 = tempTransaction.GetObject(obj, OpenMode.ForRead)
                        If TypeOf (obj1) Is BlockReference Then
                            Dim oBlkRef = obj1
                            oDBBlkRef = oBlkRef
                            Dim objBounds As Extents3d = oDBBlkRef.GeometryExtentsBestFit()
                            ' For example, a nested block 2 units wide in a symbol with X scale
                            ' 1.5 gives dist = 3.
                            dist = (objBounds.MaxPoint.X - objBounds.MinPoint.X) * oldBlockRef.ScaleFactors(0)
                            If oDBBlkRef.Name.ToUpper = "PORT" Then
                                ' Positions inside the definition are local to the block, so they
                                ' are moved through BlockTransform. This gives the world point
                                ' that reflects the placed symbol's position, rotation and scale.
                                Dim PortPosition As Point3d = oDBBlkRef.Position.TransformBy(oldBlockRef.BlockTransform)
                                Dim oAttributeCollection As AttributeCollection = oDBBlkRef.AttributeCollection

                                For Each oAttrRef As ObjectId In oAttributeCollection
                                    Dim oAttr As AttributeReference = tempTransaction.GetObject(oAttrRef, OpenMode.ForRead)
                                    If oAttr.Tag.ToUpper = "PORT_NAME" Then
                                        ' A second port at the identical point throws here. The
                                        ' catch then aborts the transaction, and whatever was
                                        ' captured before is still returned.
                                        portsPositionDict.Add(PortPosition, CType(oAttr, DBText).TextString.ToUpper)

                                        Dim PortPositionForDictionary As New Point3d(PortPosition.X, PortPosition.Y, PortPosition.Z)
                                        ' The connected line and the left/right and top/bottom
                                        ' side are worked out only while PortText is blank. Only
                                        ' the first named port is captured, and none at all if
                                        ' PortText already holds text on entry.
                                        If PortText.Trim = String.Empty Then
                                            PortText = CType(oAttr, DBText).TextString.ToUpper
                                            PortPosDict = New Dictionary(Of String, Point3d)
                                            PortPosDict.Add(PortText, PortPositionForDictionary)

                                            GetConnectedLine(tempTransaction, oActiveDocument, CType(oDBBlkRef, DBObject).ObjectId, oldBlockRef, PortAlignment)
                                            Pos = IsPortLeftRight(midPt, PortPosition)
                                            PosTopBottom = IsPortTopBottom(midPt, PortPosition)
                                        End If
                                    End If
                                Next
                            End If
                        End If
                    Next

                    oldPosition = oldBlockRef.Position
                    Dim res As ResultBuffer = New ResultBuffer()
                    ' Extended data is read for the "FlipAndRotate" application only. Group code
                    ' 1040 is an extended data real, and 1070 is a 16-bit extended data integer.
                    res = CType(oldBlockRef, DBObject).GetXDataForApplication("FlipAndRotate")
                    Dim i As Integer = 0
                    SymRotationCount = 0
                    If Not res Is Nothing Then
                        For Each custdata As TypedValue In res
                            ' The reals are read in order as horizontal flip, vertical flip and
                            ' rotation, and any nonzero value sets that flag. A fourth or later
                            ' real is counted but ignored.
                            If custdata.TypeCode = 1040 Then
                                If custdata.Value <> 0 Then
                                    If i = 0 Then
                                        SymFlipHorz = True
                                    ElseIf i = 1 Then
                                        SymFlipVert = True
                                    ElseIf i = 2 Then
                                        SymRot = True
                                    End If
                                End If
                                i += 1
                            ElseIf custdata.TypeCode = 1070 Then
                                ' The integer is a count of quarter turns; for example, 3 gives
                                ' SymRotAngle = 270.
                                SymRotationCount = custdata.Value
                                SymRotAngle = SymRotationCount * 90
                            End If
                        Next
                    End If
                End If
                ' Nothing was opened for write, so committing only ends the transaction.
                tempTransaction.Commit()
            Catch ex As System.Exception
                tempTransaction.Abort()
            Finally
                tempTransaction.Dispose()
            End Try

            Return strItem
        Else
            Return String.Empty
        End If
    End Function

    ''' <summary>
    ''' Runs a model search from the panel's criteria and fills the result list. The manufacturer
    ''' list comes from the combo box, the criteria triples from
    ''' ValidateSearchParametersForSubSystem, and the drawing unit from the active document's
    ''' settings. The searchby value passed to the list may change to reflect the query that
    ''' actually produced the rows.
    ''' </summary>
    Private Sub PopulateSubSystemModels(ByVal searchby As String, ByVal modelcode As String, ByVal ModelCodeByBaseModel As Boolean, ByVal CompTypeIDs() As Integer, ByVal dataComponent As ComponentData)
        Dim selCompType() As String
        Dim selManufacturer() As String
        Dim selModelCode As String
        Dim SearchCriteria() As String
        Dim SearchCondition() As String
        Dim srcDataTable As DataTable = Nothing
        Dim Searchtext As String
        Dim NoofItemsFound As Integer

        selModelCode = modelcode

        LblSubsysNodata.Visible = False
        ' The localized "All" becomes a single empty manufacturer. Any other text is split on ";"
        ' into names, and empty combo text leaves selManufacturer as Nothing.
        If CombStackManufacturer.Text <> "" Then
            If CombStackManufacturer.Text = resManager.GetString("All") Then
                ReDim selManufacturer(0)
                selManufacturer(0) = ""
            Else
                selManufacturer = CombStackManufacturer.Text.Split(";")
            End If
        End If
        ValidateSearchParametersForSubSystem(modelcode, selManufacturer, selModelCode, SearchCriteria, SearchCondition)
        DrawingSettings = CUtility.ReadData(oActiveDocument)
        Dim SearchByByBaseModel As Boolean = False
        Searchtext = String.Empty

        GetConvertedValue(dataComponent, SearchCriteria, False)
        ' For subsystem searches, SearchByByBaseModel starts False and is passed to each query.
        ' Unless it is True and a table came back, the query is repeated and the list is labelled
        ' by "Model Code".
        If searchby.Trim.Contains("SubSystem") Then
            LblHelp.Text = resManager.GetString("PopulatingModelList")
            srcDataTable = dataComponent.GetSearchDataBaseModel(CompTypeIDs, selManufacturer, selModelCode, SearchCriteria, searchby, Applicationid, DrawingSettings.DrawingUnit, SearchCondition, SearchByByBaseModel)
            ' Searchtext is empty, so the help label is cleared once each query returns.
            LblHelp.Text = Searchtext
            If Not SearchByByBaseModel Or srcDataTable Is Nothing Then
                srcDataTable = dataComponent.GetSearchDataBaseModel(CompTypeIDs, selManufacturer, selModelCode, SearchCriteria, searchby, Applicationid, DrawingSettings.DrawingUnit, SearchCondition, SearchByByBaseModel)
                searchby = "Model Code"
                LblHelp.Text = Searchtext
            End If
        Else
            LblHelp.Text = resManager.GetString("PopulatingModelList")
            ' A plain model code search is tried first and falls back to a "Base" query when it
            ' returns no rows; the list is then labelled "Base Model". When models are grouped by
            ' base model, the family-linked query is used instead.
            If Not ModelCodeByBaseModel Then
                srcDataTable = dataComponent.GetSearchDataBaseModel(CompTypeIDs, selManufacturer, selModelCode, SearchCriteria, "Model Code", Applicationid, DrawingSettings.DrawingUnit, SearchCondition, SearchByByBaseModel)
                If Not srcDataTable.Rows.Count <> 0 Then
                    srcDataTable = dataComponent.GetSearchDataBaseModel(CompTypeIDs, selManufacturer, selModelCode, SearchCriteria, "Base", Applicationid, DrawingSettings.DrawingUnit, SearchCondition, SearchByByBaseModel)
                    searchby = "Base Model"
                End If
            Else
                srcDataTable = dataComponent.GetModelsLinkedByModelFamily(CompTypeIDs, selManufacturer, selModelCode, SearchCriteria, Applicationid, DrawingSettings.DrawingUnit, SearchCondition)
            End If
            LblHelp.Text = Searchtext
        End If

        If srcDataTable IsNot Nothing Then
            NoofItemsFound = srcDataTable.Rows.Count
        End If
        If NoofItemsFound > 200 Then
            Dim mHyDrawException As HyDrawCAD_Exception.HyDrawException = New HyDrawCAD_Exception.HyDrawException
            mHyDrawException.ShowHyDrawMessage(resManager.GetString("ThereAre") & NoofItemsFound & " " & resManager.GetString("ItemsMatchingToSearchCriteriaFirst200ItemsAreDisplayed"))
            mHyDrawException = Nothing
        End If


        ' No table and an empty table get the same message and prompt, and the previous results
        ' remain in SubSysSearchDataTable.
        If srcDataTable Is Nothing Then
            MsgBox(resManager.GetString("SearchIsCompleteNoResultToDisplay"), 0 + 0, MsgCaption)
            LblHelp.Text = resManager.GetString("SpecifySearchCriteriaAndClickSearch")
        Else
            If srcDataTable.Rows.Count = 0 Then
                MsgBox(resManager.GetString("SearchIsCompleteNoResultToDisplay"), 0 + 0, MsgCaption)
                LblHelp.Text = resManager.GetString("SpecifySearchCriteriaAndClickSearch")
            Else
                ' The results are kept as an independent copy in SubSysSearchDataTable before the
                ' list is built with the final searchby.
                SubSysSearchDataTable = srcDataTable.Copy
                srcDataTable = Nothing
                PopulateListWithSubSystemSearchResults(searchby, dataComponent)
                LblHelp.Text = InsertSelectedStatusMsg
                ' The selection is cleared so no model appears chosen until the user clicks a row,
                ' which triggers the symbol lookup in DGVSubSystem_MouseClick.
                DGVSubSystem.ClearSelection()
            End If
        End If
    End Sub

End Class

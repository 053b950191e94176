Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports BelneTia.SolenoidInfo
Imports HyDrawCAD2024_Utility.CUtility.EnumDrawingLengthUnit
Imports ObvaRia.SymbolProperty
Imports HyDrawCAD_CommonFunction
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.EditorInput
Imports System.Text.RegularExpressions
Imports HyDrawCAD2024_Utility
Imports Microsoft.Office.Interop
''' <summary>
''' Single-instance dialog that turns the solenoid attributes of the selected symbols into a grid
''' and then into drawing tables or an Excel sheet. Load reads the list format and the drawing unit,
''' then ReadActuationChart walks every selected symbol, renames its solenoid tags with
''' ChangeTagString, collects IDs and functions through ReadSolenoidIDs, and builds one check-box
''' column per solenoid ID and one row per function. Move, delete and rename only change the grid
''' and FunctionsList. Insert and Export read the grid as it stands, so the grid is the only input
''' to both outputs.
''' </summary>
Public Class FActuationChart
    Public Enum SelectionType As Integer
        AllPages = &H1
        ActivePage = &H2
        ActiveSelection = &H3
    End Enum
    Private selType As FActuationChart.SelectionType
    ''' <summary>
    ''' Shared so GetInstance can hand back the open form; the Disposed handler clears it so the
    ''' next call builds a new one.
    ''' </summary>
    Private Shared myInstance As FActuationChart
    Private oSymbolProperty As ObvaRia.SymbolProperty
    ''' <summary>
    ''' Index of the next grid row still to be placed in a drawing table. ButtInsert_Click resets it
    ''' to 0 and each DrawActuationChart call advances it by the data rows it drew, which is how
    ''' several tables split one long list.
    ''' </summary>
    Private noOfRowsCreated As Short = 1
    Dim x1Coord, y1Coord, x2Coord, y2Coord As Double
    Dim XWidth, YHeight As Double
    Dim HeaderHeight, textHeight As Double
    ''' <summary>
    ''' Collection of SolenoidFunction objects keyed by InternalName (the name with spaces removed).
    ''' Each grid row's Tag holds the same key, which is how BtnUpdateFunction_Click maps edited
    ''' functions back to rows.
    ''' </summary>
    Private FunctionsList As Collection
    Private SelectedSymbolsId As ObjectIdCollection
    ''' <summary>
    ''' When True, the item ID of a symbol or subsystem becomes part of every solenoid ID key and
    ''' column, so equal solenoid IDs under different items stay apart.
    ''' </summary>
    Private UseItemIDGrouping As Boolean
    Private acDoc As Autodesk.AutoCAD.ApplicationServices.Document
    Dim oActuationListSetting As ListSettings
    ''' <summary>
    ''' Columns of the chosen list format and the format itself; both are set by
    ''' ReadActuationChartSettings and must exist before ReadActuationChart and the unit branch in
    ''' Load read them.
    ''' </summary>
    Dim selectedColumns As Columns() = Nothing
    Dim CurrentFormat As Formats = Nothing
    ''' <summary>
    ''' Maps "Key" plus a column name to the format alignment number: 0 left, 1 centre, anything
    ''' else right in the grid and centre in the table. Entries are only added, so it is rebuilt for
    ''' each read by ReadActuationChartSettings.
    ''' </summary>
    Dim AlignmentHashTable As Hashtable
    ''' <summary>
    ''' Column widths in drawing units keyed by upper-case internal column name. DrawActuationChart
    ''' reads only the "FUNCTION" and "SOLENOIDID" entries, so a format without either throws
    ''' KeyNotFoundException when a table is drawn.
    ''' </summary>
    Dim DictioanryWidth As New Dictionary(Of String, Double)
    Dim DrawingUnit As HyDrawCAD2024_Utility.CUtility.EnumDrawingLengthUnit
    ''' <summary>
    ''' Scale given to the on/off symbol blocks placed in table cells; stays 1 for metric drawings
    ''' and is set in Load for English-unit drawings.
    ''' </summary>
    Dim insScale As Double = 1
    Dim showWarningMsg As Boolean = True
    ''' <summary>
    ''' Shared localization source; SetResourceManager must run before the constructor, which calls
    ''' UpdateFromResourceFile on it.
    ''' </summary>
    Shared resManager As VestLocalization.ResManager

    Public Shared Sub SetResourceManager(ByVal oResourceManager As VestLocalization.ResManager)
        resManager = oResourceManager
    End Sub

    ''' <summary>
    ''' Returns the existing form when one is alive and ignores the new arguments. A second call
    ''' with a different selection gets the first form, still bound to the old SymbolsId, until that
    ''' form is disposed.
    ''' </summary>
    Public Shared Function GetInstance(ByVal SymbolsId As ObjectIdCollection, ByVal UseItemID As Boolean) As FActuationChart
        If (myInstance Is Nothing) Then
            myInstance = New FActuationChart(SymbolsId, UseItemID)
        End If
        Return myInstance
    End Function

    ''' <summary>
    ''' Clears the shared instance so GetInstance builds a fresh form, then forces finalizers and a
    ''' collection so COM and AutoCAD wrappers held by the old form are released promptly.
    ''' </summary>
    Private Sub FActuationChart_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        myInstance = Nothing
        System.GC.WaitForPendingFinalizers()
        System.GC.Collect()
        oSymbolProperty = Nothing
    End Sub
    ''' <summary>
    ''' Cleared by ReadActuationChart when a solenoid ID repeats; Load then closes the form without
    ''' showing the grid.
    ''' </summary>
    Dim showActuationChart As Boolean = True

    ''' <summary>
    ''' Order matters: formats and settings first (they set CurrentFormat, used for text height),
    ''' then the active document and SymbolProperty, which ReadActuationChart needs, then the read,
    ''' the custom sort and the upper-casing.
    ''' </summary>
    Private Sub FActuationChart_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim oUnitIndex As Int16 = 2
        Dim oSetting As Settings = New Settings()
        LoadActuationlistFormats()
        If (oActuationListSetting Is Nothing OrElse oActuationListSetting.Lists.Formats Is Nothing) Then
            PanelActuationChart.Enabled = True
            Me.Close()
            Exit Sub
        End If
        ReadActuationChartSettings()

        acDoc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        ' Drawing settings decide the unit. English drawings take the inch text size and the block
        ' scale; every other unit takes the millimetre text size and keeps a scale of 1.
        oSetting = CUtility.ReadData(Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument)
        If (oSetting.DrawingUnit = Settings.EnumUnitType.English) Then
            textHeight = CDbl(CurrentFormat.TextSizeInch)
            insScale = 0.03937007874015748
            DrawingUnit = CUtility.EnumDrawingLengthUnit.kInch
        Else
            textHeight = CDbl(CurrentFormat.TextSizeMM)
            DrawingUnit = CUtility.EnumDrawingLengthUnit.kMm
        End If
        oSymbolProperty = New ObvaRia.SymbolProperty(Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument)
        ReadActuationChart()
        ' A duplicate solenoid ID aborts the read; the warning was already shown, so the form just
        ' closes.
        If (showActuationChart = False) Then
            PanelActuationChart.Enabled = True
            Me.Close()
            Exit Sub
        End If
        ' No rows means none of the selected symbols carried a solenoid function, so the user is
        ' told and the form closes.
        If DataGridSolenoidList.RowCount = 0 Then
            Dim msresg As MsgBoxResult = MsgBox(resManager.GetString("SolenoidInformationDoesNotExistForTheSelectedSymbols"), MsgBoxStyle.OkOnly, Me.Text)
            PanelActuationChart.Enabled = True
            Me.Close()
            Exit Sub
        End If
        ' Runs after the grid's own sort because this order splits names into text and number
        ' parts, so "Y2" sorts before "Y10".
        If (CurrentFormat.Ascending = True) Then
            SortRowsINAscending()
        Else
            SortRowsINDescending()
        End If
        ' Upper-cases every non-empty cell. Checked solenoid cells hold True, which becomes the
        ' string "TRUE"; Insert and Export only test for Nothing, so they still read as on.
        If CurrentFormat.UpperCase = True Then
            For colIndex As Integer = 0 To DataGridSolenoidList.ColumnCount - 1
                For Rowindex As Integer = 0 To DataGridSolenoidList.Rows.Count - 1
                    If Not DataGridSolenoidList.Rows(Rowindex).Cells(colIndex).Value Is Nothing Then
                        DataGridSolenoidList.Rows(Rowindex).Cells(colIndex).Value = DataGridSolenoidList.Rows(Rowindex).Cells(colIndex).Value.ToString().ToUpperInvariant()
                    End If
                Next
            Next
        End If
        PanelActuationChart.Visible = True
        SetToolTip()
        PanelActuationChart.Enabled = True
        ' The form takes the panel's size plus a DPI-scaled margin of 30 so the panel is not
        ' clipped at high DPI settings.
        Me.Width = PanelActuationChart.Width
        Me.Height = PanelActuationChart.Height + CUtility.ChangeDimValueAccordingToDPI(30, Me)
        ' Enter places the chart and Esc closes the dialog.
        Me.AcceptButton = ButtInsert
        Me.CancelButton = BtnCancel

    End Sub

    ''' <summary>
    ''' Replaces VB's own IsNumeric inside this class: only text Int32.TryParse accepts counts. "12"
    ''' and "-3" are numeric, "1.5", "" and "99999999999" are not, which limits how
    ''' IsGreaterInPosition treats long digit runs.
    ''' </summary>
    Private Function IsNumeric(ByVal Val As String) As Boolean
        Dim outval As Integer
        Try
            If (Int32.TryParse(Val, outval)) Then
                Return True
            Else
                Return False
            End If
        Catch ex As Autodesk.AutoCAD.Runtime.Exception

        End Try
    End Function

    ''' <summary>
    ''' Exchange sort on column 0: every later row is compared with row1 and swapped when row1 ranks
    ''' greater, so row1 ends up holding the smallest remaining value. With rows Clamp, Advance,
    ''' Retract, the first pass leaves Advance on top. Cell values and row Tags are exchanged; the
    ''' row objects stay in place.
    ''' </summary>
    Public Sub SortRowsINAscending()
        Dim Col, row As Integer
        ' Holds the row count, not the column count; both loops run over rows.
        Dim ColCount As Integer = DataGridSolenoidList.RowCount
        Dim firstRowString, SecondRowString As String
        For row1 As Integer = 0 To ColCount - 1
            For row2 As Integer = row1 + 1 To ColCount - 1
                Try
                    ' A Nothing cell throws on ToString, and the catch turns it into an empty
                    ' string, which IsGreaterInPosition ranks below text.
                    firstRowString = DataGridSolenoidList.Rows(row1).Cells(0).Value.ToString
                Catch ex As System.Exception
                    firstRowString = String.Empty
                End Try
                Try
                    SecondRowString = DataGridSolenoidList.Rows(row2).Cells(0).Value.ToString
                Catch ex As System.Exception
                    SecondRowString = String.Empty
                End Try
                Dim IsGreater As Boolean = IsGreaterInPosition(firstRowString, SecondRowString)
                If IsGreater = True Then
                    Dim rowValue As Object
                    For col1 As Integer = 0 To DataGridSolenoidList.Columns.Count - 1
                        rowValue = DataGridSolenoidList.Rows(row1).Cells(col1).Value
                        DataGridSolenoidList.Rows(row1).Cells(col1).Value = DataGridSolenoidList.Rows(row2).Cells(col1).Value
                        DataGridSolenoidList.Rows(row2).Cells(col1).Value = rowValue
                    Next
                    rowValue = DataGridSolenoidList.Rows(row1).Tag
                    DataGridSolenoidList.Rows(row1).Tag = DataGridSolenoidList.Rows(row2).Tag
                    DataGridSolenoidList.Rows(row2).Tag = rowValue
                End If
            Next
        Next
    End Sub
    ''' <summary>
    ''' Same exchange sort as the ascending one, but rows swap whenever row1 does not rank greater,
    ''' equal values included, so larger values rise to the top.
    ''' </summary>
    Public Sub SortRowsINDescending()
        Dim Col, row As Integer
        Dim ColCount As Integer = DataGridSolenoidList.RowCount
        Dim firstRowString, SecondRowString As String
        For row1 As Integer = 0 To ColCount - 1
            For row2 As Integer = row1 + 1 To ColCount - 1
                Try
                    firstRowString = DataGridSolenoidList.Rows(row1).Cells(0).Value.ToString
                Catch ex As System.Exception
                    firstRowString = String.Empty
                End Try
                Try
                    SecondRowString = DataGridSolenoidList.Rows(row2).Cells(0).Value.ToString
                Catch ex As System.Exception
                    SecondRowString = String.Empty
                End Try
                Dim IsGreater As Boolean = IsGreaterInPosition(firstRowString, SecondRowString)
                If IsGreater = False Then
                    Dim rowValue As Object
                    For col1 As Integer = 0 To DataGridSolenoidList.Columns.Count - 1
                        rowValue = DataGridSolenoidList.Rows(row1).Cells(col1).Value
                        DataGridSolenoidList.Rows(row1).Cells(col1).Value = DataGridSolenoidList.Rows(row2).Cells(col1).Value
                        DataGridSolenoidList.Rows(row2).Cells(col1).Value = rowValue
                    Next
                    rowValue = DataGridSolenoidList.Rows(row1).Tag
                    DataGridSolenoidList.Rows(row1).Tag = DataGridSolenoidList.Rows(row2).Tag
                    DataGridSolenoidList.Rows(row2).Tag = rowValue
                End If
            Next
        Next
    End Sub
    ''' <summary>
    ''' Replaces the design-time English tooltips with localized text.
    ''' </summary>
    Private Sub SetToolTip()
        ToolTip1.SetToolTip(BtnUpdateFunction, resManager.GetString("EditSolenoidFunction"))
        ToolTip1.SetToolTip(ButnDelete, resManager.GetString("DeleteFunction"))
        ToolTip1.SetToolTip(ButnMoveUp, resManager.GetString("MoveUp"))
        ToolTip1.SetToolTip(ButnMoveDown, resManager.GetString("MoveDown"))
    End Sub
    ''' <summary>
    ''' Disposing rather than closing runs the Disposed handler, which clears the shared instance.
    ''' </summary>
    Private Sub buttCancelCreate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttCancelCreate.Click
        Me.Dispose()
    End Sub
    ''' <summary>
    ''' A symbol counts as a component only when it is valid and is not a connector, port or
    ''' envelope. And evaluates all four checks every time.
    ''' </summary>
    Private Function IsValidComponentSymbol(ByVal oShape As Entity) As Boolean
        If (oSymbolProperty.IsValidSymbol(oShape) And Not oSymbolProperty.IsHyDrawConnector(oShape) And Not oSymbolProperty.IsPortSymbol(oShape) And Not oSymbolProperty.IsEnvelope(oShape)) Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Earlier form of ReadActuationChart that assumes the dictionary alternates ID and function
    ''' entries: it visits Count/2 entries and steps the key index by two, taking the solenoid code
    ''' from the first element of each ID entry.
    ''' </summary>
    Private Sub ReadActuationChart_Old()
        FunctionsList = New Collection
        Dim Prefix As String = String.Empty
        DataGridSolenoidList.Columns.Clear()
        Dim FunctionColumStyle As New DataGridViewTextBoxColumn
        FunctionColumStyle.Name = "Function"
        Dim SolCode As Integer
        For colIndex As Integer = 0 To selectedColumns.Length - 1
            If (selectedColumns(colIndex).InternalName = "Function") Then
                If (CurrentFormat.UpperCase = True) Then
                    FunctionColumStyle.HeaderText = selectedColumns(colIndex).Name.ToUpperInvariant()
                Else
                    FunctionColumStyle.HeaderText = selectedColumns(colIndex).Name
                End If
                AlignmentHashTable.Add("Key" + selectedColumns(colIndex).InternalName.ToUpper(resManager.GetEnCurrentCulture()), selectedColumns(colIndex).IntColAlignment)
            ElseIf (selectedColumns(colIndex).InternalName = "SolenoidID") Then
                SolCode = colIndex
            End If
        Next
        FunctionColumStyle.MinimumWidth = CUtility.ChangeDimValueAccordingToDPI(150, Me)
        FunctionColumStyle.Width = CUtility.ChangeDimValueAccordingToDPI(150, Me)
        FunctionColumStyle.ReadOnly = True
        FunctionColumStyle.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        DataGridSolenoidList.Columns.Add(FunctionColumStyle)
        FunctionColumStyle = Nothing

        Dim rowIndexes As New Collection
        Dim Ent2Symbol As Entity
        Dim bt As BlockTable
        Dim btr As BlockTableRecord
        Dim ColumName As String = String.Empty
        Dim SolenoidProperty As BelneTia.SolenoidInfo
        SolenoidProperty = New BelneTia.SolenoidInfo()
        Using acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction()
            Try
                bt = CType(acTrans.GetObject(acDoc.Database.BlockTableId, OpenMode.ForRead), BlockTable)
                btr = CType(acTrans.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForRead), BlockTableRecord)

                For Each selectedObjId As ObjectId In SelectedSymbolsId
                    Ent2Symbol = CType(acTrans.GetObject(selectedObjId, OpenMode.ForRead), Entity)
                    Dim ItemNo As String = String.Empty
                    ItemNo = oSymbolProperty.GetItemID(selectedObjId)
                    Dim IssubSystem As Boolean = False
                    If (ItemNo = String.Empty = False And UseItemIDGrouping) Then
                        If (oSymbolProperty.IsValidSubSystem(Ent2Symbol)) Then
                            IssubSystem = True
                            Prefix = ItemNo + ":"
                        Else
                            Prefix = ItemNo + "-"
                        End If
                    End If
                    Dim oSolDict As Dictionary(Of String, Collection)
                    oSolDict = New Dictionary(Of String, Collection)
                    oSolDict = ReadSolenoidIDs(acDoc, Ent2Symbol, Prefix)
                    If (showActuationChart = False) Then
                        Exit Sub
                    End If
                    Dim SolCount As Integer = 0
                    For Index As Integer = 0 To oSolDict.Count / 2 - 1
                        Dim CodeColumnID As String = ""
                        Dim FunctionColumnName As String = ""
                        Dim FunctionColumnID As String
                        Dim solColumIndex As Integer
                        Dim SolenoidCode As String = oSolDict(oSolDict.Keys(SolCount))(1)
                        SolCount += 2
                        CodeColumnID = "Solenoid" & SolenoidCode & "ID"
                        FunctionColumnID = "Solenoid" & SolenoidCode & "Function"
                        If (Prefix <> String.Empty) Then
                            FunctionColumnID = FunctionColumnID.Replace(Prefix, "")
                        End If
                        If (oSolDict.ContainsKey(CodeColumnID)) Then
                            ColumName = oSolDict(CodeColumnID)(1)
                            Dim str As String = ColumName.Replace(" ", String.Empty)
                            If (Not DataGridSolenoidList.Columns.Contains(str)) Then
                                Dim SolenoidColumStyle As New DataGridViewCheckBoxColumn
                                SolenoidColumStyle.ReadOnly = True
                                SolenoidColumStyle.Name = str
                                If (CurrentFormat.UpperCase = True) Then
                                    SolenoidColumStyle.HeaderText = ColumName.ToUpperInvariant()
                                Else
                                    SolenoidColumStyle.HeaderText = ColumName
                                End If
                                SolenoidColumStyle.Width = 60
                                AlignmentHashTable.Add("Key" & str, selectedColumns(SolCode).IntColAlignment)
                                SolenoidColumStyle.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
                                DataGridSolenoidList.Columns.Insert(GetIndexForNewColumn(str), SolenoidColumStyle)
                                solColumIndex = DataGridSolenoidList.Columns(str).Index
                            Else
                                Dim proceed As Boolean = ShowWarning()
                                If (proceed = False) Then
                                    showActuationChart = False
                                    Exit Sub
                                Else
                                    solColumIndex = DataGridSolenoidList.Columns(str).Index
                                End If
                            End If
                        End If
                        If (selectedColumns(SolCode).IntColAlignment = 0) Then
                            DataGridSolenoidList.Columns(solColumIndex).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
                        ElseIf (selectedColumns(SolCode).IntColAlignment = 1) Then
                            DataGridSolenoidList.Columns(solColumIndex).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
                        Else
                            DataGridSolenoidList.Columns(solColumIndex).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                        End If
                        Dim solCollection As Collection = Nothing
                        Dim BR As BlockReference = CType(Ent2Symbol, BlockReference)
                        If (oSolDict.ContainsKey(FunctionColumnID)) Then
                            solCollection = oSolDict(FunctionColumnID)
                            For Each solInfo As BelneTia.SolenoidInfo.SolenoidFunction In solCollection
                                Dim CurrentRowIndex As Integer = -1
                                Dim FileName As String = String.Empty

                                If (rowIndexes.Contains(solInfo.InternalName) = False) Then
                                    CurrentRowIndex = DataGridSolenoidList.Rows.Add()
                                    rowIndexes.Add(CurrentRowIndex, solInfo.InternalName, Nothing, Nothing)
                                    DataGridSolenoidList.Rows(CurrentRowIndex).Cells(0).Value = solInfo.Name
                                    DataGridSolenoidList.Rows(CurrentRowIndex).Tag = solInfo.InternalName
                                Else
                                    CurrentRowIndex = rowIndexes(solInfo.InternalName)
                                End If
                                DataGridSolenoidList.Rows(CurrentRowIndex).Cells(solColumIndex).Value = True
                                If (Not FunctionsList.Contains(solInfo.InternalName)) Then
                                    FunctionsList.Add(solInfo, solInfo.InternalName, Nothing, Nothing)
                                End If
                                FunctionsList(solInfo.InternalName).Addsymbol(Ent2Symbol)
                            Next
                        End If
                    Next

                Next
                DataGridSolenoidList.Columns("Function").SortMode = DataGridViewColumnSortMode.NotSortable
                If (CurrentFormat.Ascending = True) Then
                    DataGridSolenoidList.Sort(DataGridSolenoidList.Columns("Function"), System.ComponentModel.ListSortDirection.Ascending)
                Else
                    DataGridSolenoidList.Sort(DataGridSolenoidList.Columns("Function"), System.ComponentModel.ListSortDirection.Descending)
                End If
                acTrans.Commit()
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                acTrans.Abort()
            End Try
        End Using
        DataGridSolenoidList.ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
    End Sub

    ''' <summary>
    ''' Builds the grid from the selected symbols. The Function text column comes first. For each
    ''' symbol, every ID entry returned by ReadSolenoidIDs gets a check-box column, named from the
    ''' ID text without spaces and placed in sorted order. Each function in the matching function
    ''' entry gets one row, keyed by InternalName, with a check in that column. Functions shared by
    ''' several solenoids share one row.
    ''' </summary>
    Private Sub ReadActuationChart()
        FunctionsList = New Collection
        ' Declared once outside the symbol loop and cleared for each symbol, so a symbol whose item
        ' ID is empty gets no prefix.
        Dim Prefix As String = String.Empty
        DataGridSolenoidList.Columns.Clear()
        Dim FunctionColumStyle As New DataGridViewTextBoxColumn
        FunctionColumStyle.Name = "Function"
        Dim SolCode As Integer
        ' Reads header text and alignment for the Function column and remembers the SolenoidID
        ' column, whose alignment is applied to every solenoid column; SolCode stays 0 when the
        ' format has no SolenoidID column.
        For colIndex As Integer = 0 To selectedColumns.Length - 1
            If (selectedColumns(colIndex).InternalName = "Function") Then
                If (CurrentFormat.UpperCase = True) Then
                    FunctionColumStyle.HeaderText = selectedColumns(colIndex).Name.ToUpperInvariant()
                Else
                    FunctionColumStyle.HeaderText = selectedColumns(colIndex).Name
                End If
                ' Stored as "KeyFUNCTION", matching the upper-cased column name that
                ' DrawActuationChart looks up.
                AlignmentHashTable.Add("Key" + selectedColumns(colIndex).InternalName.ToUpper(resManager.GetEnCurrentCulture()), selectedColumns(colIndex).IntColAlignment)
            ElseIf (selectedColumns(colIndex).InternalName = "SolenoidID") Then
                SolCode = colIndex
            End If

        Next

        ' Fill mode lets the Function column take whatever width the fixed 60-pixel solenoid
        ' columns leave; 150 is its floor.
        FunctionColumStyle.MinimumWidth = 150
        FunctionColumStyle.Width = 150
        FunctionColumStyle.ReadOnly = True
        FunctionColumStyle.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        DataGridSolenoidList.Columns.Add(FunctionColumStyle)
        FunctionColumStyle = Nothing

        ' Maps function InternalName to its grid row so a function met on a second solenoid or
        ' symbol adds a check to the existing row instead of a new row.
        Dim rowIndexes As New Collection
        Dim Ent2Symbol As Entity
        Dim bt As BlockTable
        Dim btr As BlockTableRecord
        Dim ColumName As String = String.Empty
        Dim SolenoidProperty As BelneTia.SolenoidInfo
        SolenoidProperty = New BelneTia.SolenoidInfo()
        Using acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction()
            Try
                bt = CType(acTrans.GetObject(acDoc.Database.BlockTableId, OpenMode.ForRead), BlockTable)
                btr = CType(acTrans.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForRead), BlockTableRecord)

                For Each selectedObjId As ObjectId In SelectedSymbolsId
                    Ent2Symbol = CType(acTrans.GetObject(selectedObjId, OpenMode.ForRead), Entity)
                    Dim ItemNo As String = String.Empty
                    ItemNo = oSymbolProperty.GetItemID(selectedObjId)
                    Dim IssubSystem As Boolean = False
                    Prefix = String.Empty
                    ' Reads as "ItemNo is not empty and grouping is on". Subsystems get a colon
                    ' separator and single symbols a hyphen, so item "V1" yields "V1:" or "V1-".
                    If (ItemNo = String.Empty = False And UseItemIDGrouping) Then
                        If (oSymbolProperty.IsValidSubSystem(Ent2Symbol)) Then
                            IssubSystem = True
                            Prefix = ItemNo + ":"
                        Else
                            Prefix = ItemNo + "-"
                        End If
                    End If
                    Dim oSolDict As Dictionary(Of String, Collection)
                    oSolDict = New Dictionary(Of String, Collection)
                    ' Keys are attribute tags, or rebuilt tags for subsystem children. ID entries
                    ' hold strings and function entries hold SolenoidFunction objects, which is
                    ' what the type test below relies on.
                    oSolDict = ReadSolenoidIDs(acDoc, Ent2Symbol, Prefix)
                    If (showActuationChart = False) Then
                        Exit Sub
                    End If
                    Dim SolCount As Integer = 0
                    ' Visits every entry through the key collection in the dictionary's
                    ' enumeration order; function entries are skipped here and reached through
                    ' their ID entry.
                    For Index As Integer = 0 To oSolDict.Count - 1
                        Dim CodeColumnID As String = ""
                        Dim FunctionColumnName As String = ""
                        Dim FunctionColumnID As String
                        Dim solColumIndex As Integer
                        ' Only ID entries start with a string, so each solenoid is handled once,
                        ' from its ID.
                        If (TypeOf oSolDict(oSolDict.Keys(Index))(1) Is String) Then
                            Dim key As String = oSolDict.Keys(Index).ToString
                            ' The first digit run in the key gives the solenoid number for plain
                            ' symbols: "Solenoid2ID" yields 2, rebuilding the same tag
                            ' ChangeTagString produced.
                            Dim solMatch As Match = Regex.Match(key, "\d+")
                            Dim SolenoidNumber As Integer = 0
                            If solMatch.Success Then
                                SolenoidNumber = Integer.Parse(solMatch.Value)
                            End If
                            ' Subsystem entries carry "item-code" as their second element. With
                            ' prefix "S1:", child item "V1" and tag "Solenoid2ID" it is "V1-2", so
                            ' the ID key becomes "SolenoidS1:V1-2ID" under grouping and the
                            ' function key "SolenoidV1-2Function", matching what
                            ' ReadChildSolenoidIDs and ChangeTagString stored.
                            If (oSymbolProperty.IsValidSubSystem(Ent2Symbol)) Then
                                Dim SolenoidCode As String = oSolDict(oSolDict.Keys(Index))(2)
                                If (UseItemIDGrouping) Then
                                    CodeColumnID = "Solenoid" & Prefix & SolenoidCode & "ID"
                                    FunctionColumnID = "Solenoid" & SolenoidCode & "Function"
                                Else
                                    CodeColumnID = "Solenoid" & SolenoidCode & "ID"
                                    FunctionColumnID = "Solenoid" & SolenoidCode & "Function"
                                End If
                            Else
                                Dim SolenoidCode As String = oSolDict(oSolDict.Keys(Index))(1)
                                CodeColumnID = "Solenoid" & SolenoidNumber & "ID"
                                FunctionColumnID = "Solenoid" & SolenoidNumber & "Function"
                            End If
                            SolCount += 1
                            If (Prefix <> String.Empty) Then
                                FunctionColumnID = FunctionColumnID.Replace(Prefix, "")
                            End If
                            ' The column name is the ID text without spaces, so "Y 2" and "Y2"
                            ' land in the same column and count as the same solenoid.
                            If (oSolDict.ContainsKey(CodeColumnID)) Then
                                ColumName = oSolDict(CodeColumnID)(1)
                                Dim str As String = ColumName.Replace(" ", String.Empty)
                                ' A column that already exists means a second solenoid with the
                                ' same ID text. The warning is shown and the whole read stops;
                                ' Load then closes the form.
                                If (Not DataGridSolenoidList.Columns.Contains(str)) Then
                                    Dim SolenoidColumStyle As New DataGridViewCheckBoxColumn
                                    SolenoidColumStyle.ReadOnly = True
                                    SolenoidColumStyle.Name = str
                                    If (CurrentFormat.UpperCase = True) Then
                                        SolenoidColumStyle.HeaderText = ColumName.ToUpperInvariant()
                                    Else
                                        SolenoidColumStyle.HeaderText = ColumName
                                    End If
                                    SolenoidColumStyle.Width = CUtility.ChangeDimValueAccordingToDPI(60, Me)
                                    ' Keyed without upper-casing, while the table code upper-cases
                                    ' the column name on lookup, so this alignment is found there
                                    ' only when the ID text is already upper case.
                                    AlignmentHashTable.Add("Key" & str, selectedColumns(SolCode).IntColAlignment)
                                    SolenoidColumStyle.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
                                    ' GetIndexForNewColumn keeps solenoid columns in
                                    ' IsGreaterInPosition order behind the Function column
                                    ' whatever order the symbols are read in.
                                    DataGridSolenoidList.Columns.Insert(GetIndexForNewColumn(str), SolenoidColumStyle)
                                    solColumIndex = DataGridSolenoidList.Columns(str).Index
                                Else
                                    Dim proceed As Boolean = ShowWarning()
                                    If (proceed = False) Then
                                        showActuationChart = False
                                        Exit Sub
                                    Else
                                        solColumIndex = DataGridSolenoidList.Columns(str).Index
                                    End If
                                End If
                            End If
                            ' The SolenoidID column's alignment number overrides the centring set
                            ' when the column was created: 0 left, 1 centre, any other value
                            ' right.
                            If (selectedColumns(SolCode).IntColAlignment = 0) Then
                                DataGridSolenoidList.Columns(solColumIndex).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
                            ElseIf (selectedColumns(SolCode).IntColAlignment = 1) Then
                                DataGridSolenoidList.Columns(solColumIndex).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
                            Else
                                DataGridSolenoidList.Columns(solColumIndex).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                            End If
                            Dim solCollection As Collection = Nothing
                            Dim BR As BlockReference = CType(Ent2Symbol, BlockReference)
                            If (oSolDict.ContainsKey(FunctionColumnID)) Then
                                solCollection = oSolDict(FunctionColumnID)
                                ' Each function of this solenoid checks its cell in the solenoid's
                                ' column. FunctionsList keeps the first SolenoidFunction object
                                ' seen for a name and records every symbol that uses it through
                                ' Addsymbol.
                                For Each solInfo As BelneTia.SolenoidInfo.SolenoidFunction In solCollection
                                    Dim CurrentRowIndex As Integer = -1
                                    Dim FileName As String = String.Empty

                                    If (rowIndexes.Contains(solInfo.InternalName) = False) Then
                                        CurrentRowIndex = DataGridSolenoidList.Rows.Add()
                                        rowIndexes.Add(CurrentRowIndex, solInfo.InternalName, Nothing, Nothing)
                                        DataGridSolenoidList.Rows(CurrentRowIndex).Cells(0).Value = solInfo.Name
                                        DataGridSolenoidList.Rows(CurrentRowIndex).Tag = solInfo.InternalName
                                    Else
                                        CurrentRowIndex = rowIndexes(solInfo.InternalName)
                                    End If
                                    DataGridSolenoidList.Rows(CurrentRowIndex).Cells(solColumIndex).Value = True
                                    If (Not FunctionsList.Contains(solInfo.InternalName)) Then
                                        FunctionsList.Add(solInfo, solInfo.InternalName, Nothing, Nothing)
                                    End If
                                    FunctionsList(solInfo.InternalName).Addsymbol(Ent2Symbol)
                                Next
                            End If
                        End If
                    Next

                Next
                ' Any failure of the grid sort is swallowed so the read still commits; Load
                ' reorders the rows afterwards anyway.
                Try
                    DataGridSolenoidList.Columns("Function").SortMode = DataGridViewColumnSortMode.NotSortable
                    If (CurrentFormat.Ascending = True) Then
                        DataGridSolenoidList.Sort(DataGridSolenoidList.Columns("Function"), System.ComponentModel.ListSortDirection.Ascending)
                    Else
                        DataGridSolenoidList.Sort(DataGridSolenoidList.Columns("Function"), System.ComponentModel.ListSortDirection.Descending)
                    End If
                Catch ex As System.Exception

                End Try
                acTrans.Commit()
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                acTrans.Abort()
            End Try
        End Using
        DataGridSolenoidList.ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
    End Sub

    ''' <summary>
    ''' Earlier form of ChangeTagString that renames in one pass, taking each solenoid code from the
    ''' ID attribute's text and applying it to the function attribute that follows.
    ''' </summary>
    Private Sub ChangeTagString_old(ByVal acTrans As Transaction, ByVal oAttCol As AttributeCollection, ByVal isSubsystem As Boolean)
        Dim itemNumber As String = ""
        Dim solenoidCode As String = String.Empty
        For Each attId As ObjectId In oAttCol
            Dim AttRef As AttributeReference = CType(acTrans.GetObject(attId, OpenMode.ForRead), AttributeReference)
            If AttRef.Tag.ToUpperInvariant().Equals("ITEM#") = True Then
                itemNumber = CType(AttRef, DBText).TextString
            ElseIf AttRef.Tag.ToUpperInvariant().Contains("SOLENOID") = True Then
                If (AttRef.Tag.ToUpperInvariant().Contains("FUNCTION") = True) Then
                    If isSubsystem Then
                        solenoidCode = itemNumber + "-" + solenoidCode
                    End If
                    If (AttRef.Tag.Equals("Solenoid" + solenoidCode + "Function") = False) Then
                        Dim OldResbuf As ResultBuffer
                        OldResbuf = AttRef.GetXDataForApplication(AttRef.Tag)
                        Dim OldTextString As String = String.Empty
                        If (OldResbuf Is Nothing = False) Then
                            Dim rb As ResultBufferEnumerator = OldResbuf.GetEnumerator()
                            While (rb.MoveNext())
                                Dim val As TypedValue = rb.Current
                                If (val.TypeCode = CType(DxfCode.ExtendedDataAsciiString, Int32)) Then
                                    OldTextString = CType(val.Value, String)
                                End If
                            End While
                        End If

                        Dim rsbuf As New ResultBuffer()
                        AttRef.UpgradeOpen()
                        AttRef.Tag = "Solenoid" + solenoidCode + "Function"
                        rsbuf.Add(New TypedValue(CType(DxfCode.ExtendedDataRegAppName, Integer), AttRef.Tag))
                        rsbuf.Add(New TypedValue(CType(DxfCode.ExtendedDataAsciiString, Integer), OldTextString))
                        RegisterXDataApp(acTrans, AttRef.Tag)
                        AttRef.XData = New ResultBuffer(New TypedValue(CType(DxfCode.ExtendedDataRegAppName, Integer), AttRef.Tag))
                        AttRef.XData = rsbuf
                        AttRef.DowngradeOpen()
                    End If
                Else
                    solenoidCode = CType(AttRef, DBText).TextString
                    If (AttRef.Tag.Equals("Solenoid" + solenoidCode + "ID") = False) Then
                        AttRef.UpgradeOpen()
                        AttRef.Tag = "Solenoid" + solenoidCode + "ID"
                        AttRef.DowngradeOpen()
                    End If
                End If
            End If

        Next
    End Sub
    ''' <summary>
    ''' Normalizes a symbol's solenoid tags in two passes. The first fixes ID tags to
    ''' "Solenoid&lt;n&gt;ID" and lists their codes in attribute order. The second pairs function
    ''' attributes with those codes in order, renames them to "Solenoid&lt;code&gt;Function" and
    ''' moves their stored XData under the new tag, since the XData application name is the tag
    ''' itself.
    ''' </summary>
    Private Sub ChangeTagString(ByVal acTrans As Transaction, ByVal oAttCol As AttributeCollection, ByVal isSubsystem As Boolean)
        Dim itemNumber As String = ""
        Dim solenoidCodeList As New List(Of String)
        Dim solenoidCode As String = String.Empty
        Dim count As Integer = 1
        ' Matched against the lower-cased tag, so "Solenoid5ID" and "SOLENOID5ID" both count as
        ' already normalized.
        Dim pat As String = "^solenoid" + "\d+" + "id"
        For Each attId As ObjectId In oAttCol
            Dim AttRef As AttributeReference = CType(acTrans.GetObject(attId, OpenMode.ForRead), AttributeReference)
            ' The item number is only known once ITEM# has been read, so for subsystems it must
            ' come before the solenoid attributes or codes get an empty item part, such as "-2".
            If AttRef.Tag.ToUpperInvariant().Equals("ITEM#") = True Then
                itemNumber = CType(AttRef, DBText).TextString
            ElseIf AttRef.Tag.ToUpperInvariant().Contains("SOLENOID") = True Then
                ' ID attributes are those with SOLENOID and without FUNCTION. A tag not in
                ' numbered form is renamed to its 1-based position among ID attributes, while a
                ' numbered tag keeps its own number. With tags "SOLENOID_A" and "Solenoid5ID", the
                ' codes are "1" and "5".
                If (AttRef.Tag.ToUpperInvariant().Contains("FUNCTION") = False) Then
                    solenoidCode = count.ToString()
                    If (AttRef.Tag.Equals("Solenoid" + solenoidCode + "ID") = False) AndAlso Not System.Text.RegularExpressions.Regex.IsMatch(AttRef.Tag.ToLowerInvariant(), pat) Then
                        ' The attribute was opened for read, so it is upgraded for the rename and
                        ' downgraded again for the reads that follow.
                        AttRef.UpgradeOpen()
                        AttRef.Tag = "Solenoid" + solenoidCode + "ID"
                        AttRef.DowngradeOpen()
                    ElseIf (System.Text.RegularExpressions.Regex.IsMatch(AttRef.Tag.ToLowerInvariant(), pat)) Then
                        solenoidCode = AttRef.Tag.ToLowerInvariant().Replace("solenoid", "").Replace("id", "")
                    End If
                    ' Subsystem children prefix the item number, so code "2" on item "V1" becomes
                    ' "V1-2", the form ReadActuationChart rebuilds for function keys.
                    If isSubsystem Then
                        solenoidCode = itemNumber + "-" + solenoidCode
                    End If
                    solenoidCodeList.Add(solenoidCode)
                    count += 1
                End If
            End If
        Next
        Dim patSolFunc As String = "^solenoid" + "\d+" + "function"
        ' The second pass walks the codes from the start; count advances when a function tag is
        ' renamed or already matches its code.
        count = 0
        For Each attId As ObjectId In oAttCol
            Dim AttRef As AttributeReference = CType(acTrans.GetObject(attId, OpenMode.ForRead), AttributeReference)
            If (solenoidCodeList.Count > 0 AndAlso AttRef.Tag.ToUpperInvariant().Contains("SOLENOID")) And AttRef.Tag.ToUpperInvariant().Contains("FUNCTION") Then
                ' A tag already equal to its target is left alone but still advances count. With
                ' codes "1" and "2" and tags "Solenoid1Function" and "Solenoid2Function", both
                ' tags match their codes and nothing changes.
                If (AttRef.Tag.Equals("Solenoid" + solenoidCodeList(count) + "Function") = False) Then
                    ' A numbered function tag whose number differs from the pending code, after
                    ' removing the item prefix, is skipped without being paired, so numbered tags
                    ' are never moved to another solenoid.
                    If (System.Text.RegularExpressions.Regex.IsMatch(AttRef.Tag.ToLowerInvariant(), patSolFunc)) Then
                        Dim solenoidCodeStr As String = solenoidCodeList(count)
                        solenoidCodeStr = solenoidCodeStr.Replace(itemNumber + "-", "")
                        If solenoidCodeStr <> AttRef.Tag.Replace("Solenoid", "").Replace("Function", "") Then
                            Continue For
                        End If
                    End If
                    Dim OldResbuf As ResultBuffer
                    ' The function list lives in XData registered under the old tag name; it is
                    ' read before the rename so it can be written again under the new tag.
                    OldResbuf = AttRef.GetXDataForApplication(AttRef.Tag)
                    Dim OldTextString As String = String.Empty
                    If (OldResbuf Is Nothing = False) Then
                        Dim rb As ResultBufferEnumerator = OldResbuf.GetEnumerator()
                        While (rb.MoveNext())
                            Dim val As TypedValue = rb.Current
                            If (val.TypeCode = CType(DxfCode.ExtendedDataAsciiString, Int32)) Then
                                OldTextString = CType(val.Value, String)
                            End If
                        End While
                    End If

                    Dim rsbuf As New ResultBuffer()
                    AttRef.UpgradeOpen()
                    AttRef.Tag = "Solenoid" + solenoidCodeList(count) + "Function"
                    rsbuf.Add(New TypedValue(CType(DxfCode.ExtendedDataRegAppName, Integer), AttRef.Tag))
                    rsbuf.Add(New TypedValue(CType(DxfCode.ExtendedDataAsciiString, Integer), OldTextString))
                    ' XData can only be written for a registered application name, and the new tag
                    ' is that name.
                    RegisterXDataApp(acTrans, AttRef.Tag)
                    AttRef.XData = New ResultBuffer(New TypedValue(CType(DxfCode.ExtendedDataRegAppName, Integer), AttRef.Tag))
                    AttRef.XData = rsbuf
                    AttRef.DowngradeOpen()
                    count += 1
                    ' Stops once every listed code has been paired, leaving any further function
                    ' attributes unchanged.
                    If count = solenoidCodeList.Count Then
                        Exit For
                    End If
                Else
                    count += 1
                    If count = solenoidCodeList.Count Then
                        Exit For
                    End If
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Adds the application name to the drawing's RegAppTable when it is missing. The table is
    ''' opened through the ObjectId, which uses the caller's open transaction; the new record is
    ''' added to that transaction so it commits with it.
    ''' </summary>
    Private Sub RegisterXDataApp(ByVal oTrans As Transaction, ByVal AppName As String)
        Dim RegTab As RegAppTable = CType(acDoc.Database.RegAppTableId.GetObject(OpenMode.ForWrite), RegAppTable)
        If (Not RegTab.Has(AppName)) Then
            Dim RR As RegAppTableRecord = New RegAppTableRecord()
            RR.Name = AppName
            RegTab.Add(RR)
            oTrans.AddNewlyCreatedDBObject(RR, True)
        End If

    End Sub

    ''' <summary>
    ''' Walks the block definition of a subsystem reference and reads the functions of every valid,
    ''' non-envelope nested symbol with ReadSolenoidFunctions.
    ''' </summary>
    Public Sub ReadChildSolenoidFunctions(ByVal acTrans As Transaction, ByVal BlkRef As BlockReference, ByVal SolData As Collection)
        Dim ChildEnt As BlockReference = Nothing
        Dim childbtr As BlockTableRecord = acTrans.GetObject(BlkRef.BlockTableRecord, OpenMode.ForRead)
        Dim btrEnum As BlockTableRecordEnumerator = childbtr.GetEnumerator()
        While btrEnum.MoveNext()
            Dim obj As DBObject = acTrans.GetObject(btrEnum.Current, OpenMode.ForRead)
            If (TypeOf (obj) Is BlockReference) Then
                ChildEnt = CType(obj, BlockReference)
                If (oSymbolProperty.IsValidSymbol(ChildEnt) = True And oSymbolProperty.IsEnvelope(ChildEnt) = False) Then
                    SolData = ReadSolenoidFunctions(acDoc, ChildEnt)
                Else
                    Continue While
                End If
            End If
        End While
    End Sub
    ''' <summary>
    ''' Returns the solenoid entries of one symbol. For a subsystem it walks the nested symbols in
    ''' the block definition and lets ReadChildSolenoidIDs fill one shared dictionary; otherwise it
    ''' normalizes the symbol's own tags and reads them. The first entry for a tag wins. Entities
    ''' that are not block references yield an empty dictionary.
    ''' </summary>
    Public Function ReadSolenoidIDs(ByVal acDoc As Autodesk.AutoCAD.ApplicationServices.Document, ByVal oEntity As Entity, ByVal prefix As String) As Dictionary(Of String, Collection)
        Dim CodeColumnID As ObjectId = New ObjectId()
        Dim ChildEnt As Entity = Nothing
        Dim childBr As BlockReference = Nothing
        Dim SolInfo As String = String.Empty
        Dim SolType As String = String.Empty
        Dim key As String = String.Empty
        Dim SolData As Collection = Nothing
        Dim SolDataDict As New Dictionary(Of String, Collection)
        Dim ChildCollection As Collection = Nothing
        Dim ItemNumber As String = String.Empty
        ' The document is locked because ChangeTagString may rename attributes and write XData
        ' while the dialog is open.
        Using lock As DocumentLock = acDoc.LockDocument()
            Using acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction()
                Try
                    If (TypeOf (oEntity) Is BlockReference) Then
                        Dim br As BlockReference = CType(acTrans.GetObject(oEntity.ObjectId, OpenMode.ForRead), BlockReference)
                        If (oSymbolProperty.IsValidSubSystem(br)) Then
                            Dim bt As BlockTableRecord
                            bt = CType(acTrans.GetObject(br.BlockTableRecord, OpenMode.ForRead), BlockTableRecord)
                            Dim btrEnum As BlockTableRecordEnumerator = bt.GetEnumerator()
                            While btrEnum.MoveNext()
                                Dim obj As DBObject = acTrans.GetObject(btrEnum.Current, OpenMode.ForRead)
                                If (TypeOf (obj) Is BlockReference) Then
                                    childBr = CType(obj, BlockReference)
                                    ' Only valid, non-envelope nested symbols are read, so the
                                    ' subsystem's outline and plain geometry are ignored.
                                    If (oSymbolProperty.IsValidSymbol(childBr) = True And oSymbolProperty.IsEnvelope(childBr) = False) Then
                                        ReadChildSolenoidIDs(acDoc, childBr, SolDataDict, acTrans, prefix)
                                    Else
                                        Continue While
                                    End If
                                End If
                            End While
                        Else
                            SolInfo = String.Empty
                            SolType = String.Empty
                            SolData = New Collection
                            Dim AttCol As AttributeCollection = br.AttributeCollection
                            ChangeTagString(acTrans, AttCol, False)
                            For Each attId As ObjectId In AttCol
                                Dim AttRef As AttributeReference = CType(acTrans.GetObject(attId, OpenMode.ForRead), AttributeReference)
                                If AttRef.Tag.ToUpperInvariant().Contains("SOLENOID") = True Then
                                    SolType = AttRef.Tag
                                    If (AttRef.Tag.ToUpperInvariant().Contains("FUNCTION") = False) Then
                                        SolData = New Collection
                                        ' The ID entry holds one string, the prefix plus the
                                        ' attribute text, used both as value and key. Prefix "V1-"
                                        ' and text "Y2" give "V1-Y2", which later becomes the
                                        ' column header.
                                        SolData.Add(prefix + CType(AttRef, DBText).TextString, prefix + CType(AttRef, DBText).TextString, Nothing, Nothing)
                                    Else
                                        ' Function entries come from the attribute whose tag
                                        ' equals this one, after ChangeTagString has aligned it
                                        ' with its ID.
                                        SolData = ReadSolenoidFunctionsFromEntity(acDoc, br, SolType)
                                    End If
                                    ' Empty collections are not stored, so a solenoid whose
                                    ' function attribute lists nothing gets a column but no
                                    ' checks.
                                    If (SolData.Count <> 0) Then
                                        If (SolDataDict.ContainsKey(SolType) = False) Then
                                            SolDataDict.Add(SolType, SolData)
                                        End If
                                    End If
                                    SolData = Nothing
                                End If
                            Next
                        End If
                        ' Commit sits inside the block-reference branch; for any other entity the
                        ' transaction is disposed without commit and nothing is kept.
                        acTrans.Commit()
                    End If
                Catch ex As Autodesk.AutoCAD.Runtime.Exception
                    acTrans.Abort()
                End Try
            End Using
        End Using
        Return SolDataDict
    End Function

    ' Coumn instert with prefix
    Public Function ReadChildSolenoidIDs(ByVal acDoc As Autodesk.AutoCAD.ApplicationServices.Document, ByVal blkRef As BlockReference, ByRef oDict As Dictionary(Of String, Collection), ByVal acTrans As Transaction, ByVal ParentPrefix As String) As Dictionary(Of String, Collection)
        Dim CodeColumnID As ObjectId = New ObjectId()
        Dim ChildEnt As Entity = Nothing
        Dim childBr As BlockReference = Nothing
        Dim SolInfo As String = String.Empty
        Dim SolType As String = String.Empty
        Dim key As String = String.Empty
        Dim ItemNumber As String = String.Empty
        Dim SolCode As String = ""
        Dim SolData As Collection = Nothing
        Dim ChildCollection As Collection = Nothing
        Using lock As DocumentLock = acDoc.LockDocument()
            Try
                Dim AttCol As AttributeCollection = blkRef.AttributeCollection
                ' Passing True makes ChangeTagString add the item number to function tags, such as
                ' "SolenoidV1-2Function", which is the key ReadActuationChart builds for
                ' subsystems.
                ChangeTagString(acTrans, AttCol, True)
                For Each attId As ObjectId In AttCol
                    Dim AttRef As AttributeReference = CType(acTrans.GetObject(attId, OpenMode.ForRead), AttributeReference)
                    If (AttRef.Tag.ToUpperInvariant() = "ITEM#") Then
                        ItemNumber = CType(AttRef, DBText).TextString.Trim()
                    ElseIf AttRef.Tag.ToUpperInvariant().Contains("SOLENOID") = True Then
                        SolType = AttRef.Tag
                        If (UseItemIDGrouping) Then
                            If (AttRef.Tag.ToUpperInvariant().Contains("FUNCTION") = False) Then
                                If (CType(AttRef, DBText).TextString <> String.Empty) Then
                                    Dim SolTexctString As String = CType(AttRef, DBText).TextString
                                    Dim SolCode1 As String = AttRef.Tag.ToLowerInvariant().Replace("solenoid", "")
                                    SolCode1 = SolCode1.Replace("id", "")
                                    Dim SolCode2 As String = ParentPrefix + ItemNumber + "-" + SolCode1
                                    SolType = "Solenoid" + SolCode2 + "ID"
                                End If
                            End If
                        Else
                            If (AttRef.Tag.ToUpperInvariant().Contains("FUNCTION") = False) Then
                                If (CType(AttRef, DBText).TextString <> String.Empty) Then
                                    Dim SolTexctString As String = CType(AttRef, DBText).TextString
                                    Dim SolCode1 As String = AttRef.Tag.ToLowerInvariant().Replace("solenoid", "")
                                    SolCode1 = SolCode1.Replace("id", "")
                                    Dim SolCode2 As String = ItemNumber + "-" + SolCode1
                                    SolType = "Solenoid" + SolCode2 + "ID"
                                End If
                            End If
                        End If
                        ' ID entries here hold two strings: the displayed ID with item number (and
                        ' parent prefix under grouping), such as "S1:V1-Y2", and the "item-code"
                        ' pair, such as "V1-2", which ReadActuationChart reads back to rebuild the
                        ' function key.
                        If (AttRef.Tag.ToUpperInvariant().Contains("FUNCTION") = False) Then
                            SolData = New Collection
                            Dim SolCode1 As String = AttRef.Tag.ToLowerInvariant().Replace("solenoid", "")
                            SolCode1 = SolCode1.Replace("id", "")
                            If UseItemIDGrouping Then
                                SolData.Add(ParentPrefix + ItemNumber + "-" + CType(AttRef, DBText).TextString, ParentPrefix + ItemNumber + "-" + CType(AttRef, DBText).TextString, Nothing, Nothing)
                                SolData.Add(ItemNumber + "-" + SolCode1, ItemNumber + "-" + SolCode1, Nothing, Nothing)
                            Else
                                SolData.Add(ItemNumber + "-" + CType(AttRef, DBText).TextString, ItemNumber + "-" + CType(AttRef, DBText).TextString, Nothing, Nothing)
                                SolData.Add(ItemNumber + "-" + SolCode1, ItemNumber + "-" + SolCode1, Nothing, Nothing)
                            End If
                        Else
                            SolData = ReadSolenoidFunctionsFromEntity(acDoc, blkRef, SolType)
                        End If
                        If (SolData.Count <> 0) Then
                            ' Without grouping the parent prefix is not part of the key, so two
                            ' subsystems containing the same item and solenoid code share a key
                            ' and only the first is kept.
                            If (oDict.ContainsKey(SolType) = False) Then
                                oDict.Add(SolType, SolData)
                            End If
                        End If
                        SolData = Nothing
                    End If
                Next
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
            End Try
        End Using
        Return oDict
    End Function

    ''' <summary>
    ''' Shows the not-unique message and returns False in every case, so callers abort the read.
    ''' </summary>
    Private Function ShowWarning() As Boolean
        Dim msresg As MsgBoxResult = MsgBox(resManager.GetString("OneOrMoreSolenoidIdIsNotUnique"), MsgBoxStyle.OkOnly, Me.Text)
        Return False
    End Function
    ''' <summary>
    ''' Gathers the functions of every SOLENOID…FUNCTION attribute of a symbol into one collection.
    ''' The stored list comes from XData under the tag, or from the attribute text when no XData
    ''' exists. SolInfo and SolType carry over between attributes, so an attribute with empty text
    ''' is compared against the previous attribute's text.
    ''' </summary>
    Public Function ReadSolenoidFunctions(ByVal acDoc As Autodesk.AutoCAD.ApplicationServices.Document, ByVal oEntity As Entity) As Collection
        Dim CodeColumnID As ObjectId = New ObjectId()
        Dim ChildEnt As Entity = Nothing
        Dim SolInfo As String = String.Empty
        Dim SolType As String = String.Empty
        Dim SolData As New Collection
        Using lock As DocumentLock = acDoc.LockDocument()
            Using acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction()
                Try
                    Dim br As BlockReference = CType(acTrans.GetObject(oEntity.ObjectId, OpenMode.ForRead), BlockReference)
                    Dim AttCol As AttributeCollection = br.AttributeCollection
                    For Each attId As ObjectId In AttCol
                        Dim AttRef As AttributeReference = CType(acTrans.GetObject(attId, OpenMode.ForRead), AttributeReference)
                        If (AttRef.Tag.ToUpperInvariant().StartsWith("SOLENOID") And AttRef.Tag.ToUpperInvariant().EndsWith("FUNCTION")) Then
                            Dim resBuff As ResultBuffer = AttRef.GetXDataForApplication(AttRef.Tag)
                            If (resBuff Is Nothing = False) Then
                                Dim rb As ResultBufferEnumerator = resBuff.GetEnumerator()
                                While (rb.MoveNext())
                                    Dim val As TypedValue = rb.Current
                                    If (val.TypeCode = CType(DxfCode.ExtendedDataAsciiString, Int32)) Then
                                        SolInfo = CType(val.Value, String)
                                    End If
                                End While
                            Else
                                SolInfo = (CType(AttRef, DBText).TextString)
                            End If
                            If (CType(AttRef, DBText).TextString.Trim() <> String.Empty) Then
                                SolType = CType(AttRef, DBText).TextString
                            End If
                            GetSolCollectionFromXdata(SolInfo, SolType, SolData)
                        End If
                    Next
                    acTrans.Commit()
                Catch ex As Autodesk.AutoCAD.Runtime.Exception
                    acTrans.Abort()
                End Try
            End Using
        End Using
        Return SolData
    End Function
    ''' <summary>
    ''' Reads only the attribute whose tag equals ShapeName. The XData string is the full function
    ''' list and the attribute text is the part shown in the drawing. An empty XData string falls
    ''' back to the attribute text, and no matching tag gives an empty collection.
    ''' </summary>
    Public Function ReadSolenoidFunctionsFromEntity(ByVal acDoc As Autodesk.AutoCAD.ApplicationServices.Document, ByVal oEntity As Entity, ByVal ShapeName As String) As Collection
        Dim CodeColumnID As ObjectId = New ObjectId()
        Dim ChildEnt As Entity = Nothing
        Dim SolInfo As String = String.Empty
        Dim SolType As String = String.Empty
        Using lock As DocumentLock = acDoc.LockDocument()
            Using acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction()
                Try
                    Dim br As BlockReference = CType(acTrans.GetObject(oEntity.ObjectId, OpenMode.ForRead), BlockReference)
                    Dim AttCol As AttributeCollection = br.AttributeCollection
                    For Each attId As ObjectId In AttCol
                        Dim AttRef As AttributeReference = CType(acTrans.GetObject(attId, OpenMode.ForRead), AttributeReference)
                        If (AttRef.Tag = ShapeName) Then
                            Dim resBuff As ResultBuffer = AttRef.GetXDataForApplication(ShapeName)
                            If (resBuff Is Nothing = False) Then
                                Dim rb As ResultBufferEnumerator = resBuff.GetEnumerator()
                                While (rb.MoveNext())
                                    Dim val As TypedValue = rb.Current
                                    If (val.TypeCode = CType(DxfCode.ExtendedDataAsciiString, Int32)) Then
                                        If (val.Value <> "") Then
                                            SolInfo = val.Value
                                        Else
                                            SolInfo = (CType(AttRef, DBText).TextString)
                                        End If
                                    End If
                                End While
                            Else
                                SolInfo = (CType(AttRef, DBText).TextString)
                            End If
                            If (CType(AttRef, DBText).TextString.Trim() <> String.Empty) Then
                                SolType = CType(AttRef, DBText).TextString
                            End If
                        End If
                    Next
                    acTrans.Commit()
                Catch ex As Autodesk.AutoCAD.Runtime.Exception
                    acTrans.Abort()
                End Try
            End Using
        End Using
        Return GetSolCollectionFromXdataForEntity(SolInfo, SolType)
    End Function
    ''' <summary>
    ''' Splits the stored list into SolenoidFunction objects. Split receives the first character of
    ''' NewLine, the carriage return, and Trim removes the line feed left at the start of each
    ''' piece: "Clamp\r\nUnclamp" gives "Clamp" and "Unclamp". A function is marked shown when the
    ''' drawing text contains its name.
    ''' </summary>
    Public Function GetSolCollectionFromXdataForEntity(ByVal oStoredValue As String, ByVal oDrawingValue As String) As Collection
        Dim SolColle As Collection = New Collection
        If (oStoredValue <> String.Empty) Then
            Dim SolArray() As String = oStoredValue.Split(Environment.NewLine)
            For index As Integer = 0 To SolArray.Length - 1
                Dim solFunc As BelneTia.SolenoidInfo.SolenoidFunction = New BelneTia.SolenoidInfo.SolenoidFunction("")
                solFunc.Name = SolArray(index).Trim()
                solFunc.InternalName = solFunc.Name.Replace(" ", String.Empty)
                ' A case-sensitive substring test: drawing text "Clamp Fast" marks "Clamp" as
                ' shown, while "Unclamp" would not match "Clamp".
                If (oDrawingValue.Trim().Contains(SolArray(index).Trim())) Then
                    solFunc.Show = True
                Else
                    solFunc.Show = False
                End If
                ' Names that differ only in spaces share an InternalName, so "Clamp Fast" and
                ' "ClampFast" yield one entry, the first seen.
                If (SolColle.Contains(solFunc.InternalName) = False) Then
                    SolColle.Add(solFunc, solFunc.InternalName, Nothing, Nothing)
                End If
                solFunc = Nothing
            Next
        End If
        Return SolColle
    End Function
    ''' <summary>
    ''' Same parsing as GetSolCollectionFromXdataForEntity, but it appends to the caller's
    ''' collection so several attributes merge into one list without repeating an InternalName.
    ''' </summary>
    Private Sub GetSolCollectionFromXdata(ByVal oStoredValue As String, ByVal oDrawingValue As String, ByRef SolDataCollection As Collection)
        If (oStoredValue <> String.Empty) Then
            Dim SolArray() As String = oStoredValue.Split(Environment.NewLine)
            For index As Integer = 0 To SolArray.Length - 1
                Dim solFunc As BelneTia.SolenoidInfo.SolenoidFunction = New BelneTia.SolenoidInfo.SolenoidFunction("")
                solFunc.Name = SolArray(index).Trim()
                solFunc.InternalName = solFunc.Name.Replace(" ", String.Empty)
                If (oDrawingValue.Trim().Contains(SolArray(index).Trim())) Then
                    solFunc.Show = True
                Else
                    solFunc.Show = False
                End If
                If (SolDataCollection.Contains(solFunc.InternalName) = False) Then
                    SolDataCollection.Add(solFunc, solFunc.InternalName, Nothing, Nothing)
                End If
                solFunc = Nothing
            Next
        End If
    End Sub
    ''' <summary>
    ''' Ordering test used by both sorts and column placement. When both text parts are integers,
    ''' they are compared as numbers and ties fall back to the rest as text. When neither is, the
    ''' text parts are compared and ties fall back to the number parts, numerically if both parse.
    ''' Mixed pairs compare the whole strings. "Y10" vs "Y2" gives True; "10A" vs "9B" gives True.
    ''' </summary>
    Private Function IsGreaterInPosition(ByVal StringToComapre As String, ByVal StringComapreWith As String) As Boolean
        Dim FirstText As String = String.Empty
        Dim FirstNumber As String = String.Empty
        Dim SecondText As String = String.Empty
        Dim SecondNumber As String = String.Empty
        ' Break down the string
        SplitToTextAndNumberPart(StringToComapre, FirstText, FirstNumber)
        SplitToTextAndNumberPart(StringComapreWith, SecondText, SecondNumber)
        ' Reached when both strings start with digits, such as "10A" and "9B", whose text parts
        ' "10" and "9" are compared as numbers.
        If (IsNumeric(FirstText) And IsNumeric(SecondText)) Then
            If (CDbl(FirstText) > CDbl(SecondText)) Then
                Return True
            ElseIf (CDbl(FirstText) < CDbl(SecondText)) Then
                Return False
            ElseIf (CDbl(FirstText) = CDbl(SecondText)) Then
                If (UCase(FirstNumber) > UCase(SecondNumber)) Then
                    Return True
                Else
                    Return False
                End If
            End If
        ElseIf (IsNumeric(FirstText) = False And IsNumeric(SecondText) = False) Then
            If (UCase(FirstText) > UCase(SecondText)) Then
                Return True
            ElseIf (UCase(FirstText) < UCase(SecondText)) Then
                Return False
            ElseIf (UCase(FirstText) = UCase(SecondText)) Then
                ' Number parts too long for Int32 fail IsNumeric and fall back to text order, so
                ' "Y99999999999" vs "Y2" compares "99999999999" with "2" as strings.
                If (IsNumeric(FirstNumber) = True And IsNumeric(SecondNumber) = True) Then
                    If (Math.Abs(CDbl(FirstNumber)) > Math.Abs(CDbl(SecondNumber))) Then
                        Return True
                    Else
                        Return False
                    End If
                Else
                    If (UCase(FirstNumber) > UCase(SecondNumber)) Then
                        Return True
                    Else
                        Return False
                    End If
                End If
            End If
        Else
            ' One value starts with digits and the other does not, so the whole strings are
            ' compared upper-cased: "5" vs "Clamp" is False because digits sort before letters.
            If (UCase(StringToComapre) > UCase(StringComapreWith)) Then
                Return True
            Else
                Return False
            End If
        End If
    End Function
    ''' <summary>
    ''' Splits trimmed text at a leading or trailing digit run. "12" gives ("12",""); "12AB" gives
    ''' ("12","AB"); "Y12" gives ("Y","12"); "A1B" and "Clamp" keep the whole string as FirstPart;
    ''' empty text gives two empty parts.
    ''' </summary>
    Private Sub SplitToTextAndNumberPart(ByVal TextToSplit As String, ByRef FirstPart As String, ByRef SecondPart As String)
        FirstPart = String.Empty
        SecondPart = String.Empty
        Dim StringLength As Integer
        TextToSplit = TextToSplit.Trim()
        StringLength = TextToSplit.Length
        If (IsNumeric(TextToSplit) = True) Then
            FirstPart = TextToSplit
            Exit Sub
        End If
        If (StringLength = 0) Then
            Exit Sub
        End If
        If (IsNumeric(TextToSplit.Substring(0, 1))) Then
            ' Each further leading digit extends the number. "1A2" stops at "A", giving
            ' ("1","A2").
            For index As Integer = 1 To StringLength
                If (IsNumeric(TextToSplit.Substring(index - 1, 1))) Then
                    FirstPart = TextToSplit.Substring(0, index)
                    SecondPart = TextToSplit.Substring(index)
                Else
                    Exit For
                End If
            Next
        ElseIf (IsNumeric(TextToSplit.Substring(StringLength - 1))) Then
            ' Walks back from the end while characters are digits, so "AB12" grows the trailing
            ' part "2", then "12", leaving "AB" in front.
            For index As Integer = 1 To StringLength
                If (IsNumeric(TextToSplit.Substring(StringLength - index, 1))) Then
                    SecondPart = TextToSplit.Substring(StringLength - index)
                    FirstPart = TextToSplit.Substring(0, StringLength - index)
                Else
                    Exit For
                End If
            Next
        Else
            FirstPart = TextToSplit
        End If
    End Sub
    ''' <summary>
    ''' Starts at 1 so the Function column always stays first. The new column goes before the first
    ''' column ranking greater, else at the end: with Function, Y1, Y3 and new Y2, Y3 ranks greater
    ''' and Y2 goes to index 2.
    ''' </summary>
    Public Function GetIndexForNewColumn(ByVal ColumnName As String) As Integer
        For colIndex As Integer = 1 To DataGridSolenoidList.ColumnCount - 1
            If (IsGreaterInPosition(DataGridSolenoidList.Columns(colIndex).Name, ColumnName)) Then
                Return colIndex
            End If
        Next
        Return DataGridSolenoidList.ColumnCount
    End Function
    Private Function IsColumnExits(ByVal oColumnName As String) As Boolean
        For colIndex As Integer = 0 To DataGridSolenoidList.ColumnCount - 1
            If (DataGridSolenoidList.Columns(colIndex).Name = oColumnName) Then
                Return True
            End If
        Next
        Return False
    End Function
    ''' <summary>
    ''' Compares column 0 text exactly; a row whose cell is Nothing throws on ToString.
    ''' </summary>
    Private Function IsFunctionRowExits(ByVal oFunctionName As String, ByRef oIndex As Integer) As Boolean
        For rowIndex As Integer = 0 To DataGridSolenoidList.RowCount - 1
            If (DataGridSolenoidList.Rows(rowIndex).Cells(0).Value.ToString() = oFunctionName) Then
                oIndex = rowIndex
                Return True
            End If
        Next
        Return False
    End Function

    Private Sub BtnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnCancel.Click
        Me.Close()
    End Sub
    ''' <summary>
    ''' Measures text extents of a DBText at the current text height and adds one text height of
    ''' margin on each side. For the Function column the longest entry by character count replaces
    ''' the header, so a short wide word may measure narrower than a longer one.
    ''' </summary>
    Private Function GetColWidth(ByVal ColIndex As Integer) As Double
        Dim txt As New DBText
        txt.Height = textHeight
        txt.SetDatabaseDefaults()
        txt.TextString = DataGridSolenoidList.Columns(ColIndex).HeaderText.ToUpperInvariant()
        Dim colActuationwidth As Double
        If (ColIndex = 0) Then
            For rowIndex As Integer = 0 To DataGridSolenoidList.RowCount - 1
                Dim FuncName As String = DataGridSolenoidList.Rows(rowIndex).Cells(ColIndex).Value.ToString()
                If (FuncName.Length > txt.TextString.Length) Then
                    txt.TextString = FuncName
                End If

            Next
        End If
        colActuationwidth = txt.GeometricExtents.MaxPoint.X - txt.GeometricExtents.MinPoint.X + textHeight * 2
        Return colActuationwidth
    End Function
    ''' <summary>
    ''' Hides the form so the user can pick points in the drawing. Each DrawActuationChart call
    ''' places one table with as many rows as fit the picked height and advances noOfRowsCreated.
    ''' The loop prompts again until every grid row is placed or a prompt is cancelled, so 20 rows
    ''' with room for 12 give a second table that starts at row 12.
    ''' </summary>
    Private Sub ButtInsert_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtInsert.Click
        Me.Hide()
        Dim oObjID As ObjectId
        noOfRowsCreated = 0
        Dim UserCancel As Boolean = False
        While (noOfRowsCreated < DataGridSolenoidList.RowCount And UserCancel = False)
            oObjID = DrawActuationChart(UserCancel)
        End While
        Me.Close()
    End Sub
    '' update table
    Private Sub UpdateTable(ByVal CircleObjID As ObjectId)
        Using acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction()
            Dim DocLock As DocumentLock = acDoc.LockDocument()
            Try
                Dim BlkTable As BlockTable = CType(acTrans.GetObject(acDoc.Database.BlockTableId, OpenMode.ForRead), BlockTable)
                Dim SpaceBlockTableRecord As BlockTableRecord
                For Each ObjId As ObjectId In BlkTable
                    SpaceBlockTableRecord = CType(acTrans.GetObject(ObjId, OpenMode.ForWrite), BlockTableRecord)
                    Dim objectIdCol As ObjectIdCollection = SpaceBlockTableRecord.GetBlockReferenceIds(True, True)
                    For Each ent As ObjectId In SpaceBlockTableRecord
                        If (ent.ObjectClass.DxfName.ToUpperInvariant() = "ACAD_TABLE") Then
                            Dim ActuationTable As Table = CType(ent.GetObject(OpenMode.ForWrite, True, True), Table)
                            If (ActuationTable.TableStyleName = resManager.GetString("HydrawAtuationList")) Then
                                ActuationTable.Cells(1, 1).SetBlockAttributeValue(CircleObjID, "1")
                            End If
                        End If
                    Next
                Next
                acTrans.Commit()
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                acTrans.Abort()
            End Try
        End Using
    End Sub
    ''' <summary>
    ''' Fills any of the three cell styles that has no text style with the drawing's "Standard"
    ''' style and leaves styles already set alone.
    ''' </summary>
    Private Sub SetTableTextStyle(ByVal acDoc As Document, ByVal acTrans As Transaction, ByVal acTableStyle As TableStyle)
        Dim acTextStyleTbl As TextStyleTable
        acTextStyleTbl = acTrans.GetObject(acDoc.Database.TextStyleTableId, OpenMode.ForRead)
        ' Get the Standard text style
        Dim acTextStyleId As ObjectId
        acTextStyleId = acTextStyleTbl("Standard")
        ' If the Data text style isn't set, then set it
        If acTableStyle.TextStyle("_DATA").IsNull Then
            acTableStyle.SetTextStyle(acTextStyleId, "_DATA")
        End If
        ' If the Title text style isn't set, then set it
        If acTableStyle.TextStyle("_TITLE").IsNull Then
            acTableStyle.SetTextStyle(acTextStyleId, "_TITLE")
        End If
        ' If the Header text style isn't set, then set it
        If acTableStyle.TextStyle("_HEADER").IsNull Then
            acTableStyle.SetTextStyle(acTextStyleId, "_HEADER")
        End If
    End Sub


    ''' <summary>
    ''' Draws one table. It asks for two corners and uses their vertical distance as the height
    ''' limit, builds the table at the higher corner from the grid rows starting at noOfRowsCreated,
    ''' and adds rows until the limit is reached. It then fills each solenoid cell with the filled
    ''' or empty circle block. Heading "Above", "Below" or anything else decides whether the header
    ''' row goes first, last or nowhere.
    ''' </summary>
    Private Function DrawActuationChart(ByRef UserCancelled As Boolean) As ObjectId
        Dim StartRow As Integer = noOfRowsCreated
        Dim oDoc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        ' Get the editor object
        Dim oEdt As Editor = oDoc.Editor
        ' Ask the user to select a point
        Dim optPoint As PromptPointOptions = New PromptPointOptions(vbLf + resManager.GetString("SelectAreaToCreateActuationListSpecifyFirstCorner"))
        Dim resPoint As PromptPointResult = oEdt.GetPoint(optPoint)
        ' Status compared with OK, then that result with False, so anything but OK counts as
        ' cancel and ends the insert loop.
        If (resPoint.Status = PromptStatus.OK = False) Then
            UserCancelled = True
            Exit Function
        End If
        Dim FirstCorner As Point3d = resPoint.Value
        'Ask for next point
        Dim optCorner As PromptCornerOptions = New PromptCornerOptions(vbLf + resManager.GetString("SpecifyOppositeCorner"), FirstCorner)
        resPoint = oEdt.GetCorner(optCorner)
        If (resPoint.Status = PromptStatus.OK = False) Then
            UserCancelled = True
            MiscMethods.acedPostCommandPrompt()
            Exit Function
        End If
        MiscMethods.acedPostCommandPrompt()
        ' Despite its name this is the table's height limit. Corners (10,40) and (80,100) give 60,
        ' and because the first corner is lower, the second point (80,100) becomes the table
        ' position.
        Dim SheetWidth As Double = Math.Abs(FirstCorner.Y - resPoint.Value.Y)
        If (FirstCorner.Y < resPoint.Value.Y) Then
            FirstCorner = resPoint.Value
        End If
        Dim acCurDb As Database = oDoc.Database
        Dim oSolObjId As ObjectId
        ' Start the transaction
        Using acTrans As Transaction = acCurDb.TransactionManager.StartTransaction()
            Using DocLock As DocumentLock = oDoc.LockDocument()
                Try
                    ' Open the Block table for write
                    Dim acBlkTbl As BlockTable
                    acBlkTbl = acTrans.GetObject(acCurDb.BlockTableId, OpenMode.ForWrite)
                    ' Open the Table style
                    Dim tableStyleDict As DBDictionary = CType(acTrans.GetObject(oDoc.Database.TableStyleDictionaryId, OpenMode.ForWrite), DBDictionary)
                    Dim DictActuationTable As ObjectId
                    ' GetAt throws when the drawing has no style of that name. The catch creates
                    ' it with margins, suppressed title, text heights and text styles. An existing
                    ' style only gets new text heights and text styles, keeping its margins and
                    ' description.
                    Try
                        DictActuationTable = tableStyleDict.GetAt(resManager.GetString("HyDrawActuationList"))
                        Dim BomTableStyle As TableStyle = CType(acTrans.GetObject(DictActuationTable, OpenMode.ForWrite), TableStyle)
                        UpdateTableStyleProperties(BomTableStyle)
                        SetTableTextStyle(oDoc, acTrans, BomTableStyle)
                    Catch ex As Autodesk.AutoCAD.Runtime.Exception
                        tableStyleDict.UpgradeOpen()
                        Dim BOMTableStyle As New TableStyle
                        DictActuationTable = tableStyleDict.SetAt(resManager.GetString("HyDrawActuationList"), BOMTableStyle)
                        UpdateTableStyleProperties(BOMTableStyle)
                        updatetablecellmargin(BOMTableStyle)
                        SetTableStyleProperties(BOMTableStyle)
                        SetTableTextStyle(oDoc, acTrans, BOMTableStyle)
                        acTrans.AddNewlyCreatedDBObject(BOMTableStyle, True)
                    End Try
                    ' Open the Block table record Model space for write
                    Dim acBlkTblRec As BlockTableRecord
                    acBlkTblRec = acTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
                    ' Create table object
                    Dim acTable As New Table
                    acTable.TableStyle = DictActuationTable
                    acTable.Position = FirstCorner
                    Try
                        ' Applies the header cell style to the first row; a failure is shown and
                        ' drawing continues without it.
                        acTable.Cells(0, -1).Style = "_HEADER"
                    Catch ex As Autodesk.AutoCAD.Runtime.Exception
                        MsgBox(ex.Message)
                    End Try
                    ' Set autocad properties
                    Dim headerColumnHeight As Double
                    Dim headerColumnWidth As Double
                    ' Column 0 is the table's existing column and gets the Function width; each
                    ' further grid column is inserted at its own index with the solenoid width, so
                    ' table columns mirror grid columns one to one.
                    If (CurrentFormat.Heading = "Above") Then
                        For index2 As Integer = 0 To DataGridSolenoidList.ColumnCount - 1
                            If (DataGridSolenoidList.Columns(index2).Name.ToUpperInvariant() = "FUNCTION") Then
                                headerColumnWidth = DictioanryWidth("FUNCTION")
                            Else
                                headerColumnWidth = DictioanryWidth("SOLENOIDID")
                            End If

                            If (index2 = 0) Then
                                acTable.Cells(0, index2).TextString = DataGridSolenoidList.Columns(index2).HeaderText
                                acTable.Columns(index2).Width = headerColumnWidth
                            Else
                                acTable.InsertColumns(index2, headerColumnWidth, 1)
                                acTable.Cells(0, index2).TextString = DataGridSolenoidList.Columns(index2).HeaderText
                            End If
                        Next
                        Dim Row As Integer = 1
                        ' The height test runs before each row is added and never on the first, so
                        ' at least one data row is always placed and the table may exceed the
                        ' limit by one row. With header and rows all h high and a limit of 5.5h,
                        ' rows are added until the table is 6h, then the loop stops at 7h.
                        For y As Integer = noOfRowsCreated To DataGridSolenoidList.RowCount - 1
                            acTable.GenerateLayout()
                            If (SheetWidth <= acTable.Height And y > noOfRowsCreated) Then
                                Exit For
                            End If
                            acTable.InsertRows(Row, 0.25, 1)
                            acTable.Cells(Row, 0).TextString = DataGridSolenoidList.Rows(y).Cells(0).Value.ToString
                            Row += 1
                        Next
                    ElseIf (CurrentFormat.Heading = "Below") Then
                        ' Rows are inserted below and the data written one row up, so data fills
                        ' rows 0 to n-1 and the row left at the bottom receives the headers.
                        For index2 As Integer = 0 To DataGridSolenoidList.ColumnCount - 1
                            If (DataGridSolenoidList.Columns(index2).Name.ToUpperInvariant() = "FUNCTION") Then
                                acTable.Columns(index2).Width = DictioanryWidth("FUNCTION")
                            Else
                                headerColumnWidth = DictioanryWidth("SOLENOIDID")
                                acTable.InsertColumns(index2, headerColumnWidth, 1)
                            End If
                        Next
                        Dim Row As Integer = 1
                        For y As Integer = noOfRowsCreated To DataGridSolenoidList.RowCount - 1
                            acTable.GenerateLayout()
                            If (SheetWidth <= acTable.Height And y > noOfRowsCreated) Then
                                Exit For
                            End If
                            acTable.InsertRows(Row, 0.25, 1)
                            acTable.Cells(Row - 1, 0).TextString = DataGridSolenoidList.Rows(y).Cells(0).Value.ToString
                            Row += 1
                        Next
                        For index2 As Integer = 0 To DataGridSolenoidList.ColumnCount - 1
                            acTable.Cells(acTable.Rows.Count - 1, index2).TextString = DataGridSolenoidList.Columns(index2).HeaderText
                        Next
                    Else
                        For index2 As Integer = 0 To DataGridSolenoidList.ColumnCount - 1
                            If (DataGridSolenoidList.Columns(index2).Name.ToUpperInvariant() = "FUNCTION") Then
                                acTable.Columns(index2).Width = DictioanryWidth("FUNCTION")
                            Else
                                headerColumnWidth = DictioanryWidth("SOLENOIDID")
                                acTable.InsertColumns(index2, headerColumnWidth, 1)
                            End If
                        Next
                        ' With no header, the first data row uses the table's existing row 0 and
                        ' later rows are inserted after it.
                        Dim Row As Integer = 0
                        For y As Integer = noOfRowsCreated To DataGridSolenoidList.RowCount - 1
                            acTable.GenerateLayout()
                            If (SheetWidth <= acTable.Height And y > noOfRowsCreated) Then
                                Exit For
                            End If
                            If (Row > 0) Then
                                acTable.InsertRows(Row, 0.25, 1)
                            End If
                            acTable.Cells(Row, 0).TextString = DataGridSolenoidList.Rows(y).Cells(0).Value.ToString
                            Row += 1
                        Next
                    End If
                    ' assign column alignment.
                    For index3 As Integer = 0 To DataGridSolenoidList.ColumnCount - 1
                        Dim intColAlign As Integer = 0
                        ' Missing alignment keys fall back to 0, left aligned; numbers other than
                        ' 0, 1 and 2 centre the column.
                        If (AlignmentHashTable.Contains("Key" + DataGridSolenoidList.Columns(index3).Name.ToUpper(resManager.GetEnCurrentCulture()))) = True Then
                            intColAlign = AlignmentHashTable("Key" + DataGridSolenoidList.Columns(index3).Name.ToUpper(resManager.GetEnCurrentCulture()))
                        End If
                        Select Case intColAlign
                            Case 0
                                acTable.Columns(index3).Alignment = CellAlignment.MiddleLeft
                            Case 1
                                acTable.Columns(index3).Alignment = CellAlignment.MiddleCenter
                            Case 2
                                acTable.Columns(index3).Alignment = CellAlignment.MiddleRight
                            Case Else
                                acTable.Columns(index3).Alignment = CellAlignment.MiddleCenter
                        End Select
                    Next
                    ' The header row is not a grid row, so tables with a heading advance by one
                    ' row less. A table of 7 rows with a header started at 0 makes the next table
                    ' start at grid row 6.
                    If (CurrentFormat.Heading = "Above" Or CurrentFormat.Heading = "Below") Then
                        noOfRowsCreated = CShort((noOfRowsCreated + acTable.Rows.Count - 1))
                    Else
                        noOfRowsCreated = CShort((noOfRowsCreated + acTable.Rows.Count))
                    End If
                    Dim oCellRange As CellRange = CellRange.Create(acTable, 0, 0, acTable.Rows.Count - 1, acTable.Columns.Count - 1)
                    oCellRange.TextHeight = textHeight
                    Dim stRow As Integer
                    Dim stCol As Integer
                    Dim Yaxis As Double = acTable.Rows(0).Height
                    Dim TextPostion As Double
                    ' Block definitions for the energized and de-energized symbols, reused from
                    ' the drawing or loaded from file; both are created once per table.
                    Dim oSol As ObjectId = InsertCircle(0, 0, "Fill")
                    Dim oSol1 As ObjectId = InsertCircle(0, 0, "NotFill")
                    If (CurrentFormat.Heading = "Above") Then
                        ' Table row stRow+1 shows grid row StartRow+stRow; indices past the
                        ' table's data rows are skipped, so only rows placed in this table are
                        ' filled.
                        For stRow = 0 To DataGridSolenoidList.Rows.Count - 1
                            If (stRow + 1 > acTable.Rows.Count - 1) Then
                                Continue For
                            End If
                            Yaxis = Yaxis + acTable.Rows(stRow).Height
                            TextPostion = 0
                            For stCol = 0 To DataGridSolenoidList.ColumnCount - 1
                                TextPostion = TextPostion + acTable.Columns(stCol).Width
                                If (stCol > 0) Then
                                    ' A cell counts as energized when it holds any value, True or
                                    ' its upper-cased text; unchecked cells are Nothing.
                                    If (DataGridSolenoidList.Rows(StartRow + stRow).Cells(stCol).Value Is Nothing = False) Then
                                        oSolObjId = oSol
                                    Else
                                        oSolObjId = oSol1
                                    End If
                                    acTable.Cells(stRow + 1, stCol).Contents(0).BlockTableRecordId = oSolObjId
                                    acTable.Cells(stRow + 1, stCol).Contents(0).Scale = insScale
                                    ' Auto-scale is off so the block keeps the unit scale instead
                                    ' of being fitted to the cell.
                                    acTable.Cells(stRow + 1, stCol).Contents(0).IsAutoScale = False
                                    acTable.Cells(stRow + 1, stCol).Contents(0).SetBlockAttributeValue(oSolObjId, "")
                                    acTable.Cells(stRow + 1, stCol).Alignment = CellAlignment.MiddleCenter
                                End If
                            Next
                        Next
                    ElseIf (CurrentFormat.Heading = "Below") Then
                        ' With the header at the bottom, table row stRow matches grid row
                        ' StartRow+stRow and the last table row is kept out of the fill.
                        For stRow = 0 To DataGridSolenoidList.Rows.Count - 1
                            If (stRow + 1 > acTable.Rows.Count - 1) Then
                                Continue For
                            End If
                            Yaxis = Yaxis + acTable.Rows(stRow).Height
                            TextPostion = 0
                            For stCol = 0 To DataGridSolenoidList.ColumnCount - 1
                                TextPostion = TextPostion + acTable.Columns(stCol).Width
                                If (stCol > 0) Then
                                    If (DataGridSolenoidList.Rows(StartRow + stRow).Cells(stCol).Value Is Nothing = False) Then
                                        oSolObjId = oSol
                                    Else
                                        oSolObjId = oSol1
                                    End If
                                    acTable.Cells(stRow, stCol).Contents(0).BlockTableRecordId = oSolObjId
                                    acTable.Cells(stRow, stCol).Contents(0).Scale = insScale
                                    acTable.Cells(stRow, stCol).Contents(0).IsAutoScale = False
                                    acTable.Cells(stRow, stCol).Contents(0).SetBlockAttributeValue(oSolObjId, "")
                                    acTable.Cells(stRow, stCol).Alignment = CellAlignment.MiddleCenter
                                End If
                            Next
                        Next
                    Else
                        For stRow = 0 To DataGridSolenoidList.Rows.Count - 1
                            If (stRow > acTable.Rows.Count - 1) Then
                                Continue For
                            End If
                            Yaxis = Yaxis + acTable.Rows(stRow).Height
                            TextPostion = 0
                            For stCol = 0 To DataGridSolenoidList.ColumnCount - 1
                                TextPostion = TextPostion + acTable.Columns(stCol).Width
                                If (stCol > 0) Then
                                    If (DataGridSolenoidList.Rows(StartRow + stRow).Cells(stCol).Value Is Nothing = False) Then
                                        oSolObjId = oSol
                                    Else
                                        oSolObjId = oSol1
                                    End If
                                    acTable.Cells(stRow, stCol).Contents(0).BlockTableRecordId = oSolObjId
                                    acTable.Cells(stRow, stCol).Contents(0).Scale = insScale
                                    acTable.Cells(stRow, stCol).Contents(0).IsAutoScale = False
                                    acTable.Cells(stRow, stCol).Contents(0).SetBlockAttributeValue(oSolObjId, "")
                                    acTable.Cells(stRow, stCol).Alignment = CellAlignment.MiddleCenter
                                End If
                            Next
                        Next
                    End If
                    acTable.GenerateLayout()
                    ' Add the new object to the block table record and the transaction
                    acTable.TransformBy(oEdt.CurrentUserCoordinateSystem)
                    acBlkTblRec.AppendEntity(acTable)
                    acTrans.AddNewlyCreatedDBObject(acTable, True)
                    acTrans.Commit()
                    DrawActuationChart = oSolObjId
                Catch ex As Autodesk.AutoCAD.Runtime.Exception
                    acTrans.Abort()
                    noOfRowsCreated = StartRow
                    UserCancelled = True
                    MsgBox(ex.Message, MsgBoxStyle.OkOnly, Me.Text)
                End Try
            End Using
        End Using
    End Function
    Private Sub CalculateInsertionPt(ByVal ActuationTable As Table, ByRef X As Double, ByRef Y As Double, ByVal RowIndex As Integer, ByVal ColumnIndex As Integer)
        Dim totalWidth, totalHeight As Double
        ' Sums the widths of the columns from ColumnIndex to the last and the heights of the rows
        ' from RowIndex to the last. Widths 40, 15 and 15 with ColumnIndex 1 give X = left edge +
        ' 30; Y is measured down from the top edge the same way.
        For index1 As Integer = ActuationTable.Columns.Count - 1 To ColumnIndex Step -1
            totalWidth = totalWidth + ActuationTable.Columns(index1).Width
        Next
        For rowIndex1 As Integer = ActuationTable.Rows.Count - 1 To RowIndex Step -1
            totalHeight = totalHeight + ActuationTable.Rows(rowIndex1).Height
        Next
        X = ActuationTable.GeometricExtents.MinPoint.X + totalWidth
        Y = ActuationTable.GeometricExtents.MaxPoint.Y - totalHeight
    End Sub
    ''' <summary>
    ''' Returns the block definition for a circle symbol; X and Y do not affect it. A definition
    ''' already in the drawing is reused; otherwise Fill.dwg or NotFill.dwg next to the add-in is
    ''' inserted as a block and renamed. A missing file shows a message and returns a null id.
    ''' </summary>
    Private Function InsertCircle(ByVal X As Double, ByVal Y As Double, ByVal Str As String, Optional ByVal TextStartPosion As Double = 0) As ObjectId
        Dim blockName As String = "SolEnergized"
        Dim DirPath As String = My.Application.Info.DirectoryPath()
        Dim FileName As String = String.Empty
        ' NOTFILL is tested first because it also contains FILL; in the other order every request
        ' would get the filled symbol.
        If (Str.ToUpperInvariant().Contains("NOTFILL")) Then
            FileName = "\NotFill.dwg"
            blockName = "SolDeEnergized"
        ElseIf (Str.ToUpperInvariant().Contains("FILL")) Then
            FileName = "\Fill.dwg"
        End If
        DirPath = DirPath + FileName
        If (System.IO.File.Exists(DirPath) = False) Then
            Dim msresg As MsgBoxResult = MsgBox(resManager.GetString("SolenoidOnOffSymbolDoesNotExist"), MsgBoxStyle.OkOnly, Me.Text)
            Return Nothing
        End If
        Using acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction()
            Using lock As DocumentLock = acDoc.LockDocument()
                Try
                    Dim oBlockId As ObjectId
                    Dim bt As BlockTable = CType(acTrans.GetObject(acDoc.Database.BlockTableId, OpenMode.ForRead), BlockTable)
                    Dim btr As BlockTableRecord = CType(acTrans.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForWrite), BlockTableRecord)
                    If (bt.Has(blockName)) Then
                        Dim btr1 As BlockTableRecord = CType(acTrans.GetObject(bt(blockName), OpenMode.ForRead), BlockTableRecord)
                        oBlockId = btr1.Id
                    Else
                        Dim symbolDB As Database = New Database(False, True)
                        ' The file is read into a separate database and inserted as an anonymous
                        ' block, whose record is then renamed so later calls find it by name.
                        symbolDB.ReadDwgFile(DirPath, System.IO.FileShare.Read, True, "")
                        oBlockId = acDoc.Database.Insert(String.Empty, symbolDB, True)
                        symbolDB.Dispose()
                        Dim blockTableRecord As BlockTableRecord = CType(acTrans.GetObject(oBlockId, OpenMode.ForWrite), BlockTableRecord)
                        blockTableRecord.Name = blockName
                        blockTableRecord.Dispose()
                    End If
                    acTrans.Commit()
                    ' Committed in its own transaction, then the view is regenerated so the new
                    ' definition displays.
                    acDoc.Editor.Regen()
                    Return oBlockId
                Catch ex As Autodesk.AutoCAD.Runtime.Exception
                    acTrans.Abort()
                End Try
            End Using
        End Using
    End Function
    ' This will update the table style.
    Private Sub UpdateTableStyleProperties(ByRef acTableStyle As TableStyle)
        ' Set the text height
        acTableStyle.SetTextHeight(textHeight, 1)
        ' Text height set for row types 1, 2 and 4, so an existing style follows the current
        ' unit's size.
        acTableStyle.SetTextHeight(textHeight, 2)
        acTableStyle.SetTextHeight(textHeight, 4)
    End Sub
    ''' <summary>
    ''' Margins of 1 drawing unit, or 0.04 in inch drawings, on all four sides of the data, title
    ''' and header cell styles.
    ''' </summary>
    Private Sub updatetablecellmargin(ByRef acTableStyle As TableStyle)
        Dim CellMargin As Double = 1
        If (DrawingUnit = CUtility.EnumDrawingLengthUnit.kInch) Then
            CellMargin = 0.04
        End If
        acTableStyle.SetMargin(CellMargins.Top, CellMargin, "_DATA")
        acTableStyle.SetMargin(CellMargins.Bottom, CellMargin, "_DATA")
        acTableStyle.SetMargin(CellMargins.Left, CellMargin, "_DATA")
        acTableStyle.SetMargin(CellMargins.Right, CellMargin, "_DATA")
        acTableStyle.SetMargin(CellMargins.Top, CellMargin, "_TITLE")
        acTableStyle.SetMargin(CellMargins.Bottom, CellMargin, "_TITLE")
        acTableStyle.SetMargin(CellMargins.Left, CellMargin, "_TITLE")
        acTableStyle.SetMargin(CellMargins.Right, CellMargin, "_TITLE")
        acTableStyle.SetMargin(CellMargins.Top, CellMargin, "_HEADER")
        acTableStyle.SetMargin(CellMargins.Bottom, CellMargin, "_HEADER")
        acTableStyle.SetMargin(CellMargins.Left, CellMargin, "_HEADER")
        acTableStyle.SetMargin(CellMargins.Right, CellMargin, "_HEADER")
    End Sub
    ''' <summary>
    ''' Used only for a newly created style: description, no title row, text heights for row types
    ''' 1, 2 and 4, and the same unit-based margins.
    ''' </summary>
    Private Sub SetTableStyleProperties(ByVal acTableStyle As TableStyle)
        ' Set properties of the new table style
        ' Description, use the string from Localization file
        acTableStyle.Description = resManager.GetString("StyleForHydrawActuationList")
        ' Suppress the title
        acTableStyle.IsTitleSuppressed = True
        ' Set the text height
        acTableStyle.SetTextHeight(textHeight, 1)
        acTableStyle.SetTextHeight(textHeight, 2)
        acTableStyle.SetTextHeight(textHeight, 4)
        Dim CellMargin As Double = 1
        If (DrawingUnit = CUtility.EnumDrawingLengthUnit.kInch) Then
            CellMargin = 0.04
        End If
        acTableStyle.SetMargin(CellMargins.Top, CellMargin, "_DATA")
        acTableStyle.SetMargin(CellMargins.Bottom, CellMargin, "_DATA")
        acTableStyle.SetMargin(CellMargins.Left, CellMargin, "_DATA")
        acTableStyle.SetMargin(CellMargins.Right, CellMargin, "_DATA")
        acTableStyle.SetMargin(CellMargins.Top, CellMargin, "_TITLE")
        acTableStyle.SetMargin(CellMargins.Bottom, CellMargin, "_TITLE")
        acTableStyle.SetMargin(CellMargins.Left, CellMargin, "_TITLE")
        acTableStyle.SetMargin(CellMargins.Right, CellMargin, "_TITLE")
        acTableStyle.SetMargin(CellMargins.Top, CellMargin, "_HEADER")
        acTableStyle.SetMargin(CellMargins.Bottom, CellMargin, "_HEADER")
        acTableStyle.SetMargin(CellMargins.Left, CellMargin, "_HEADER")
        acTableStyle.SetMargin(CellMargins.Right, CellMargin, "_HEADER")
    End Sub
    ' this function will return the width formula string.
    Private Function GetWidthFormula(ByRef GroupSheetwidth As Double, ByVal ControlXPosition As Double) As String
        Dim WidthScale As Double
        WidthScale = ControlXPosition / GroupSheetwidth
        GetWidthFormula = "Width *" + WidthScale.ToString(New System.Globalization.NumberFormatInfo())
    End Function
    ' this function will return the height formula string.
    Private Function GetHeightFormula(ByRef GroupSheetHeight As Double, ByVal ControlYPosition As Double) As String
        ' Measures from the top: height 200 and Y 50 give "Height *0.75". A zero height turns the
        ' ratio into NaN or infinity text.
        Dim heightScale As Double
        heightScale = (GroupSheetHeight - ControlYPosition) / GroupSheetHeight
        GetHeightFormula = "Height *" + heightScale.ToString(New System.Globalization.NumberFormatInfo())
    End Function
    ''' <summary>
    ''' Move Up is enabled except on the first row and Move Down except on the last; Delete is
    ''' enabled whenever a row is selected.
    ''' </summary>
    Private Sub DataGridSolenoidList_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DataGridSolenoidList.SelectionChanged
        If (DataGridSolenoidList.SelectedRows.Count = 0) Then
            Exit Sub
        End If
        If (DataGridSolenoidList.SelectedRows(0).Index > 0) Then
            ButnMoveUp.Enabled = True
        Else
            ButnMoveUp.Enabled = False
        End If
        If (DataGridSolenoidList.SelectedRows(0).Index < DataGridSolenoidList.RowCount - 1) Then
            ButnMoveDown.Enabled = True
        Else
            ButnMoveDown.Enabled = False
        End If
        ButnDelete.Enabled = True
    End Sub

    ''' <summary>
    ''' Selects the current row when nothing is selected and refuses to delete the last remaining
    ''' row. Only the grid row is removed; the function stays in FunctionsList, while Insert and
    ''' Export read the grid and so omit it.
    ''' </summary>
    Private Sub ButnDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButnDelete.Click
        Dim DeleteMsg As MsgBoxResult
        Dim selectedIndex As Integer
        If (DataGridSolenoidList.SelectedRows.Count = 0) Then
            DataGridSolenoidList.CurrentRow.Selected = True
        End If
        If (DataGridSolenoidList.RowCount = 1) Then
            Exit Sub
        End If
        DeleteMsg = MsgBox(resManager.GetString("AreYouSureYouWantToDeleteTheSelectedItem"), MsgBoxStyle.Exclamation + MsgBoxStyle.YesNo, Me.Text)
        If (DeleteMsg = MsgBoxResult.Yes) Then
            DataGridSolenoidList.Rows.RemoveAt(DataGridSolenoidList.SelectedRows(0).Index)
        End If
        If DataGridSolenoidList.RowCount = 0 Then
            Exit Sub
        End If
        ' After removal the grid's own selection is re-applied explicitly; any failure leaves the
        ' selection as the grid set it.
        Try
            selectedIndex = DataGridSolenoidList.SelectedRows(0).Index
            If (selectedIndex < DataGridSolenoidList.RowCount) Then
                DataGridSolenoidList.Rows(0).Selected = False
                DataGridSolenoidList.Rows(selectedIndex).Selected = True
            End If
        Catch ex As System.Exception

        End Try
        If (DataGridSolenoidList.RowCount = 1) Then
            ButnDelete.Enabled = False
        End If
    End Sub
    ' Move up row
    Private Sub ButnMoveUp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButnMoveUp.Click
        Dim IsApplied As Boolean = False
        Dim selectedIndex As Integer
        If (DataGridSolenoidList.SelectedRows.Count = 0) Then
            DataGridSolenoidList.CurrentRow.Selected = True
        End If
        selectedIndex = DataGridSolenoidList.SelectedRows(0).Index
        If (selectedIndex > 0) Then
            Dim FirstValue As Object
            For colSwapIndex As Integer = 0 To DataGridSolenoidList.Columns.Count - 1
                FirstValue = DataGridSolenoidList.Rows(selectedIndex).Cells(colSwapIndex).Value
                DataGridSolenoidList.Rows(selectedIndex).Cells(colSwapIndex).Value = DataGridSolenoidList.Rows(selectedIndex - 1).Cells(colSwapIndex).Value
                DataGridSolenoidList.Rows(selectedIndex - 1).Cells(colSwapIndex).Value = FirstValue
            Next
            FirstValue = DataGridSolenoidList.Rows(selectedIndex).Tag
            DataGridSolenoidList.Rows(selectedIndex).Tag = DataGridSolenoidList.Rows(selectedIndex - 1).Tag
            DataGridSolenoidList.Rows(selectedIndex - 1).Tag = FirstValue
            DataGridSolenoidList.Rows(0).Selected = False
            DataGridSolenoidList.Rows(selectedIndex - 1).Selected = True
        End If
    End Sub

    ''' <summary>
    ''' Mirror of Move Up: cell values swap with the row below and the selection follows.
    ''' </summary>
    Private Sub ButnMoveDown_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButnMoveDown.Click
        Dim IsApplied As Boolean = False
        Dim selectedIndex As Integer
        If (DataGridSolenoidList.SelectedRows.Count = 0) Then
            DataGridSolenoidList.CurrentRow.Selected = True
        End If
        selectedIndex = DataGridSolenoidList.SelectedRows(0).Index
        If (selectedIndex < DataGridSolenoidList.Rows.Count - 1) Then
            Dim FirstValue As Object
            For colSwapIndex As Integer = 0 To DataGridSolenoidList.Columns.Count - 1
                FirstValue = DataGridSolenoidList.Rows(selectedIndex).Cells(colSwapIndex).Value
                DataGridSolenoidList.Rows(selectedIndex).Cells(colSwapIndex).Value = DataGridSolenoidList.Rows(selectedIndex + 1).Cells(colSwapIndex).Value
                DataGridSolenoidList.Rows(selectedIndex + 1).Cells(colSwapIndex).Value = FirstValue
            Next
            FirstValue = DataGridSolenoidList.Rows(selectedIndex).Tag
            DataGridSolenoidList.Rows(selectedIndex).Tag = DataGridSolenoidList.Rows(selectedIndex + 1).Tag
            DataGridSolenoidList.Rows(selectedIndex + 1).Tag = FirstValue
            DataGridSolenoidList.Rows(0).Selected = False
            DataGridSolenoidList.Rows(selectedIndex + 1).Selected = True
        End If
    End Sub

    ''' <summary>
    ''' Does nothing on an empty grid; only AutoCAD runtime exceptions are caught here.
    ''' </summary>
    Private Sub ButtExporttoExcel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtExporttoExcel.Click
        Try
            If (DataGridSolenoidList.RowCount > 0) Then
                ExporttoExcelFile()
            End If
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, Me.Text)
        End Try
    End Sub
    ''' <summary>
    ''' Starts a hidden Excel instance with alerts off, writes the grid into the first sheet of a
    ''' new workbook and saves it where the user chooses. "Above" puts headers in row 1 and data
    ''' from row 2. "Below" puts data from row 1 and headers after the last row (row 4 for 3 rows).
    ''' "NoHeader" writes data from row 1 with no headers. Excel is always quit afterwards.
    ''' </summary>
    Public Sub ExporttoExcelFile()
        Dim activeExcelApplication As Object
        Dim booklist As Excel.Workbook
        Dim oWS As Excel.Worksheet
        Dim row, col, rowNo, SheetNumber As Integer
        Dim currentRow As Integer
        Dim fileformat As Long
        Dim advancerow As Integer
        Dim HasHeaders As Boolean = True
        Try
            activeExcelApplication = New Excel.Application

        Catch ex As System.Exception
            MsgBox(resManager.GetString("ErrorOcurredWhileExportingSolenoidActuationChartToExcel"), MsgBoxStyle.OkOnly, Me.Text)
            Exit Sub
        End Try
        activeExcelApplication.Visible = False
        activeExcelApplication.DisplayAlerts = False
        If (activeExcelApplication.ActiveWorkbook Is Nothing) Then
            activeExcelApplication.Workbooks.Add()
        End If
        If (activeExcelApplication.ActiveWorkbook.Sheets.Count = 0) Then
            activeExcelApplication.ActiveWorkbook.Sheets.Add()
        End If
        oWS = activeExcelApplication.ActiveWorkbook.Sheets(1)
        ' Clears a fixed block of A1:Z1000 before writing, so grids wider than 26 columns or
        ' longer than 1000 rows go past the cleared area.
        oWS.Range("A1:Z1000").Clear()
        Dim oCell As Excel.Range
        oCell = oWS.Cells
        Dim rowIndex, colIndex As Integer
        Dim startRowIndex As Integer = 1
        advancerow = startRowIndex
        HasHeaders = True
        If (CurrentFormat.Heading = "Above") Then
            currentRow = startRowIndex
            advancerow = startRowIndex + 1
        ElseIf (CurrentFormat.Heading = "Below") Then
            currentRow = startRowIndex + DataGridSolenoidList.Rows.Count
            advancerow = startRowIndex
        ElseIf (CurrentFormat.Heading = "NoHeader") Then
            HasHeaders = False
        End If
        For colIndex = 0 To DataGridSolenoidList.Columns.Count - 1
            If (HasHeaders) Then
                oCell(currentRow, 1 + colIndex) = DataGridSolenoidList.Columns(colIndex).HeaderText
                oCell(currentRow, 1 + colIndex).Font.FontStyle = "Bold"
                oCell(currentRow, 1 + colIndex).Font.Size = 10
            End If
        Next
        ' Text format is set before the data is written so values are stored as entered rather
        ' than converted.
        oWS.Range("A:Z").NumberFormat = "@"
        For rowIndex = 0 To DataGridSolenoidList.Rows.Count - 1
            For colIndex = 0 To DataGridSolenoidList.Columns.Count - 1
                If (colIndex = 0) Then
                    oCell(advancerow + rowIndex, 1 + colIndex) = DataGridSolenoidList.Rows(rowIndex).Cells(colIndex).Value.ToString()
                Else
                    If (DataGridSolenoidList.Rows(rowIndex).Cells(colIndex).Value Is Nothing) Then
                        ' Solenoid cells are written as the localized OFF or ON words rather than
                        ' check marks.
                        oCell(advancerow + rowIndex, 1 + colIndex) = resManager.GetString("OFF")
                    Else
                        oCell(advancerow + rowIndex, 1 + colIndex) = resManager.GetString("ON")
                    End If
                End If
            Next
        Next
        ' Auto-fits columns A to Z over rows 1 to the row count; with headers below, the header
        ' row lies outside this range.
        oWS.Range("A1:Z" + CStr(DataGridSolenoidList.Rows.Count)).Columns.AutoFit()
        SaveFileDialog1.DefaultExt = ".xls;.xlsx"
        SaveFileDialog1.FileName = resManager.GetString("ACtuationChart")
        SaveFileDialog1.Title = resManager.GetString("SaveActuationChart")
        SaveFileDialog1.AddExtension = True
        SaveFileDialog1.Filter = "Excel Workbook (.xlsx)|*.xlsx|Excel 97-2003 Workbook (.xls)|*.xls|Excel Macro Enabled Workbook (*.xlsm)|*.xlsm"
        Try
            If (SaveFileDialog1.ShowDialog(Me) = Windows.Forms.DialogResult.OK) Then
                ' The chosen extension picks the save format; any extension the switch does not
                ' know is saved in the older xls format.
                Select Case System.IO.Path.GetExtension(SaveFileDialog1.FileName).ToLowerInvariant()
                    Case ".xls"
                        fileformat = Excel.XlFileFormat.xlExcel8
                    Case ".xlsx"
                        fileformat = Excel.XlFileFormat.xlOpenXMLWorkbook
                    Case ".xlsm"
                        fileformat = Excel.XlFileFormat.xlOpenXMLWorkbookMacroEnabled
                    Case Else
                        fileformat = Excel.XlFileFormat.xlExcel8
                End Select
                oWS.SaveAs(SaveFileDialog1.FileName, fileformat)
            End If
        Catch ex As System.Exception
            ' A failed save, such as a file open elsewhere, is reported and the method still quits
            ' Excel.
            MsgBox(ex.Message + Environment.NewLine + resManager.GetString("ItMayBeOpenInAnotherApplication"), MsgBoxStyle.OkOnly, Me.Text)
        End Try
        ' Quitting without saving the workbook causes no prompt because alerts are off; the
        ' collection releases the COM references.
        activeExcelApplication.Quit()
        activeExcelApplication = Nothing
        booklist = Nothing
        oWS = Nothing
        oCell = Nothing
        System.GC.Collect()
        Exit Sub
    End Sub
    ''' <summary>
    ''' Opens the function editor on FunctionsList and on OK takes its edited collection. Each row
    ''' looks up its function by the InternalName in its Tag and shows the new name when it no
    ''' longer matches that key: "ClampFast" renamed "Clamp Slow" compares CLAMPSLOW with CLAMPFAST
    ''' and updates the cell. A rename that only changes spaces or case leaves the cell text as it
    ''' was.
    ''' </summary>
    Private Sub BtnUpdateFunction_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnUpdateFunction.Click
        Dim resource As New VestLocalization.ResManager
        UpdateFunctions.SetResourceManager(resource)
        Dim updateFunctionInstance As UpdateFunctions = New UpdateFunctions(FunctionsList)
        If (updateFunctionInstance.ShowDialog() = Windows.Forms.DialogResult.OK) Then
            FunctionsList = updateFunctionInstance.MasterFuntions
            For rowIndex As Integer = 0 To DataGridSolenoidList.RowCount - 1
                Dim solInfo As BelneTia.SolenoidInfo.SolenoidFunction = FunctionsList(DataGridSolenoidList.Rows(rowIndex).Tag)
                If (solInfo.InternalName.ToUpperInvariant() <> solInfo.Name.Replace(" ", String.Empty).ToUpperInvariant()) Then
                    DataGridSolenoidList.Rows(rowIndex).Cells(0).Value = solInfo.Name
                End If
            Next
        End If
        updateFunctionInstance = Nothing
        acDoc.Editor.UpdateScreen()
    End Sub
    ''' <summary>
    ''' resManager is shared and must already be set, since localizing the controls uses it right
    ''' after the controls are created.
    ''' </summary>
    Public Sub New(ByVal SymbolsId As ObjectIdCollection, ByVal UseItemID As Boolean)
        ' This call is required by the designer.
        InitializeComponent()
        SelectedSymbolsId = SymbolsId
        UseItemIDGrouping = UseItemID
        resManager.UpdateFromResourceFile(Me.Controls, Me.Text)
    End Sub
    ''' <summary>
    ''' Repositions the form once shown so it stays on a visible screen.
    ''' </summary>
    Private Sub FActuationChart_Shown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Shown
        CUtility.GetFormLocationAsPerScreen(Me)
    End Sub

    ''' <summary>
    ''' Deserializes the list settings XML from the path CUtility provides into
    ''' oActuationListSetting, which ReadActuationChartSettings reads next. Any exception during the
    ''' read is reported and the reader is always closed.
    ''' </summary>
    Private Sub LoadActuationlistFormats()
        Dim objCUtility As HyDrawCAD2024_Utility.CUtility = New HyDrawCAD2024_Utility.CUtility()
        Dim tempXmlSerializer As System.Xml.Serialization.XmlSerializer = New System.Xml.Serialization.XmlSerializer(GetType(ListSettings))
        Dim tempFilePath As String = objCUtility.ListsSettingsFile
        Dim tempStreamReader As System.IO.StreamReader = Nothing
        Try
            tempStreamReader = New System.IO.StreamReader(tempFilePath)
            oActuationListSetting = CType(tempXmlSerializer.Deserialize(tempStreamReader), ListSettings)
            tempStreamReader.Close()
        Catch ex As System.Exception
            MsgBox(resManager.GetString("NoActuationListFormatExistsCreateAPartsListFormatAndTryAgain"), MsgBoxStyle.OkOnly)
            Exit Sub

        Finally
            If (tempStreamReader IsNot Nothing) Then
                tempStreamReader.Close()
            End If
        End Try
        If (oActuationListSetting.Lists.Formats Is Nothing) Then
            MsgBox(resManager.GetString("NoActuationListFormatExistsCreateAPartsListFormatAndTryAgain"), MsgBoxStyle.OkOnly)
            Exit Sub
        End If
        Dim selectedformatindex As Integer = 0
        Dim defaultformat As String = oActuationListSetting.Lists.Item("ActuationList").DefaultFormat
        Dim Formats() As Formats = oActuationListSetting.Lists.Item("ActuationList").Format
        For formatindex As Integer = 0 To Formats.Length - 1
            If (Formats(formatindex).Name.Trim() = defaultformat.Trim()) Then
                selectedformatindex = formatindex
            End If
        Next
    End Sub

    ''' <summary>
    ''' Picks the format whose trimmed name matches the default, or the first format, and takes its
    ''' columns. It then rebuilds the alignment table and the width dictionary in the drawing's
    ''' unit. Widths are keyed by upper-case internal name, so two columns sharing one internal name
    ''' make Add throw.
    ''' </summary>
    Private Sub ReadActuationChartSettings()
        Dim oSetting As New Settings()
        oSetting = CUtility.ReadData(Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument)
        Dim defaultformat As String = oActuationListSetting.Lists.Item("ActuationList").DefaultFormat
        Dim Formats() As Formats = oActuationListSetting.Lists.Item("ActuationList").Format
        For formatindex As Integer = 0 To Formats.Length - 1
            If (Formats(formatindex).Name.Trim() = defaultformat.Trim()) Then
                selectedColumns = Formats(formatindex).Columns
                CurrentFormat = Formats(formatindex)
                Exit For
            End If
        Next
        ' CurrentFormat and selectedColumns are set together, so when no name matches both fall
        ' back to the first format.
        If (CurrentFormat Is Nothing) Then
            CurrentFormat = Formats(0)
        End If
        If (selectedColumns Is Nothing) Then
            selectedColumns = Formats(0).Columns
        End If

        AlignmentHashTable = New Hashtable
        DictioanryWidth = New Dictionary(Of String, Double)
        ' Columns with an empty internal name get no width entry.
        For i As Integer = selectedColumns.Length - 1 To 0 Step -1
            If (selectedColumns(i).InternalName <> String.Empty) Then
                Dim Width As Double = selectedColumns(i).GetWidthinCurrentUnit(oSetting.DrawingUnit)
                DictioanryWidth.Add(selectedColumns(i).InternalName.ToUpperInvariant(), Width)
            End If
        Next
        oSetting = Nothing
    End Sub

End Class

Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports System.Text
Imports System.IO
Imports System.Collections

Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry

Imports HyDrawCAD2024_Utility
Imports VestLocalization
Imports HyDrawCAD_CommonFunction
Imports ObvaRia

Public Class FDesignNoteList

    ' Used for localization

#Region " Localization code "

    Private Shared resManager As ResManager

    ''' <summary>
    ''' Sets the Resource Manager to use with this form
    ''' </summary>
    ''' <param name="oResourceManager">Resource Manager to be used by this form.  
    ''' Typically this is the Resource Manager from the calling form.</param>
    ''' <remarks></remarks>
    Public Shared Sub SetResourceManager(ByVal oResourceManager As ResManager)
        ' Kept in a Shared field, so every instance uses it. The constructor, the export and
        ' the drawing prompts all read strings from it, so SetResourceManager has to run
        ' before GetInstance or New.
        resManager = oResourceManager
    End Sub

    ''' <summary>
    ''' Holds the one open dialog. GetInstance fills it and FormClosed clears it, so only one
    ''' list dialog exists at a time.
    ''' </summary>
    Private Shared myInstance As FDesignNoteList

    ''' <summary>
    ''' Get the instance of this dialog
    ''' </summary>
    ''' <returns>An instance of the form if it does not already exist, Nothing otherwise.</returns>
    ''' <remarks></remarks>
    Public Shared Function GetInstance(ByVal SymbolsId As ObjectIdCollection) As FDesignNoteList
        ' A second request while a dialog is still open gets Nothing instead of a new form, so
        ' callers must check the result before showing it.
        If myInstance Is Nothing Then
            myInstance = New FDesignNoteList(SymbolsId)
            Return myInstance
        Else
            Return Nothing
        End If
    End Function

#End Region

    ''' <summary>
    ''' Constructor
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New(ByVal SymbolsId As ObjectIdCollection)

        InitializeComponent()
        ' Stored only here. FDesignNoteList_Load reads these ids later, so the grid is filled
        ' when the form loads, not when it is constructed.
        Me.SelectedSymbolsId = SymbolsId
        ' Add any initialization after the InitializeComponent() call.
        resManager.UpdateFromResourceFile(Me.Controls, Me.Text)
        resManager.UpdateToolTipFromResourseFile(Me.Controls, Me.ToolTip1)
    End Sub

    ''' <summary>
    ''' command occurs on click of export to excel button
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub cmdExport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdExport.Click
        Try
            ' Any exception that leaves the export ends up here and is shown as one localized
            ' message. This includes COM errors from Excel that the inner handlers do not
            ' catch.
            ExporttoExcelFile()
        Catch ex As Exception
            MsgBox(resManager.GetString("ErrorOccurredWhileExportingDesignNoteListToExcel"),
                   MsgBoxStyle.OkOnly, Me.Text)
        End Try
    End Sub

    ''' <summary>
    ''' procedure to export to excel
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ExporttoExcelFile()
        ' ColContadorRow walks grid rows and ColContador walks grid columns. Excel cells are
        ' addressed from 1, so both get offsets wherever they address cells.
        Dim ColContadorRow As Integer

        ' Declared as Object, so every call on oApp is late bound and resolved against the
        ' Excel COM object at run time.
        Dim oApp As Object 'Excelapplication
        Dim oWb As Microsoft.Office.Interop.Excel.Workbook
        Dim oSheet As Microsoft.Office.Interop.Excel.Worksheet
        Dim oRng As Microsoft.Office.Interop.Excel.Range

        Try
            ' Starts a new Excel instance through interop. Only AutoCAD runtime exceptions are
            ' handled here; any other failure goes up to cmdExport_Click.
            oApp = New Microsoft.Office.Interop.Excel.Application()
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, Me.Text)
            Exit Sub
        End Try

        'We use some retrocompatibility trick in VBA and we avoid AutoCAD crash at opening the call
        'This call silently fails if we attempt to access to these object while the excel application is closing
        oApp.Visible = False
        Try
            ' Turning alerts off keeps Excel from showing prompts, including the save prompt
            ' oApp.Quit would otherwise raise for the workbook. A failure while setting it is
            ' ignored.
            oApp.DisplayAlerts = False
        Catch
        End Try

        'Add a new Workbook if there are no open workbooks
        If oApp.ActiveWorkbook Is Nothing Then
            ' A freshly started Excel has no open workbook, so one is added before any sheet
            ' is touched.
            oApp.Workbooks.Add()
        End If

        'If there is no sheet then add a worksheet
        If oApp.ActiveWorkbook.Sheets.Count = 0 Then
            oApp.ActiveWorkbook.Sheets.Add()
        End If

        ' Only the first sheet of the active workbook is written.
        oSheet = DirectCast(oApp.ActiveWorkbook.Sheets(1), Microsoft.Office.Interop.Excel.Worksheet)

        'Clear the cells before we format the cells.
        oSheet.Range("A1:Z1000").Clear()

        ' oRng is the cell collection of the whole sheet, indexed as (row, column) from 1.
        oRng = oSheet.Cells

        Dim ColContador, RowHeadingCount, RowForHeading As Integer

        ' RowHeadingCount is the Excel row of the first data row and RowForHeading the row of
        ' the header line. Both start at 1 and are moved by the heading style below.
        RowHeadingCount = 1
        RowForHeading = RowHeadingCount

        ' we need to check for heading style here and write code accordingly
        Dim HasHeading As Boolean = True
        ' Heading placement, traced for three grid rows. Above puts headers on row 1 and data
        ' on rows 2 to 4. Below puts data on rows 1 to 3 and headers on row 4, one past the
        ' last data row.
        If CurrentFormat.Heading = "Above" Then
            RowForHeading = RowHeadingCount
            RowHeadingCount = RowHeadingCount + 1

        ElseIf CurrentFormat.Heading = "Below" Then
            RowForHeading = RowHeadingCount + DesinNoteDataGridView.Rows.Count
            RowHeadingCount = RowHeadingCount

        ElseIf CurrentFormat.Heading = "NoHeader" Then
            ' With NoHeader the header loop writes nothing and the data still starts at row 1.
            HasHeading = False
        End If

        For ColContador = 0 To DesinNoteDataGridView.Columns.Count - 1
            If HasHeading = True Then
                ' One header cell per grid column, in the grid's current column order; grid
                ' column 0 goes to Excel column 1.
                oRng.Item(RowForHeading, 1 + ColContador) = _
                                        DesinNoteDataGridView.Columns.Item(ColContador).HeaderText()
                ' Lets Format the heading in the bold font and ten size.
                oRng.Item(RowForHeading, 1 + ColContador).Font.FontStyle = "Bold"
                oRng.Item(RowForHeading, 1 + ColContador).Font.Size = 10
            End If
        Next

        'Set the format of the cell as the text format so that it does not conver the text into numbers.
        oSheet.Range("A:Z").NumberFormat = "@"

        ' The text number format was applied after the headers and before this loop, so every
        ' data value is stored as text and not parsed by Excel.
        For ColContadorRow = 0 To DesinNoteDataGridView.Rows.Count - 1
            For ColContador = 0 To DesinNoteDataGridView.Columns.Count - 1
                ' Grid row r lands on Excel row RowHeadingCount + r; with Above and r = 0 that
                ' is row 2. Grid column c lands on Excel column c + 1.
                oRng.Item(RowHeadingCount + ColContadorRow, ColContador + 1) = _
                    DesinNoteDataGridView.Rows.Item(ColContadorRow).Cells(ColContador).Value.ToString()
            Next
        Next
        ' Column widths are fitted over columns A to Z, using rows 1 up to the grid's row
        ' count.
        oSheet.Range("A1:Z" & DesinNoteDataGridView.Rows.Count).Columns.AutoFit()
        SaveFileDialog1.DefaultExt = ".xls;.xlsx"
        ' The suggested file name and the dialog title come from the localized resources.
        SaveFileDialog1.FileName = resManager.GetString("DesignNoteList")
        SaveFileDialog1.Title = resManager.GetString("SaveDesignNoteList")
        SaveFileDialog1.AddExtension = True
        ' The dialog opens in the machine's shared public documents folder.
        SaveFileDialog1.InitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.CommonDocuments)
        SaveFileDialog1.Filter =
            "Excel Workbook (.xlsx)|*.xlsx|Excel 97-2003 Workbook (.xls)|*.xls|Excel Macro Enabled Workbook (*.xlsm)|*.xlsm"
        Try
            ' If the user cancels the save dialog nothing is written, but Excel is still quit
            ' below.
            If (SaveFileDialog1.ShowDialog(Me) = System.Windows.Forms.DialogResult.OK) Then
                Dim file_extension As String
                file_extension = System.IO.Path.GetExtension(SaveFileDialog1.FileName).ToLowerInvariant()
                Dim targetExcelForamt As Long = 0
                Select Case file_extension
                    Case ".xls"
                        targetExcelForamt = 56  'XlFileFormat.xlExcel8
                    Case ".xlsx"
                        targetExcelForamt = 51  'XlFileFormat.xlOpenXMLWorkbook
                    Case ".xlsm"
                        targetExcelForamt = 52  'XlFileFormat.xlOpenXMLWorkbookMacroEnabled
                    ' Any extension outside the filter list falls back to the same format code
                    ' as .xls.
                    Case Else
                        targetExcelForamt = 56
                End Select
                ' A failure here, such as a target file locked by another program, is reported
                ' by the message below instead of ending the export.
                oSheet.SaveAs(SaveFileDialog1.FileName, targetExcelForamt)
            End If
        Catch ex As Exception
            MsgBox(ex.Message & Environment.NewLine & resManager.GetString("ItMayBeOpenInAnotherApplication"),
                   MsgBoxStyle.OkOnly, Me.Text)
        End Try
        ' Quit runs whether the save succeeded, failed or was cancelled.
        oApp.Quit()

        'Clean up
        'NOTE: When in release mode, this does the trick
        oApp = Nothing
        oWb = Nothing
        oSheet = Nothing
        oRng = Nothing
        GC.Collect()
    End Sub

    ''' <summary>
    ''' command occurs on click of insert button 
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub ButtInsert_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtInsert.Click
        ' The dialog is hidden, not closed, so the user can pick points in the drawing while
        ' the grid data stays available to InsertDesignNoteList.
        Me.Hide()
        ' Counts grid rows already placed in tables. Each InsertDesignNoteList call starts
        ' from this index and adds the rows it placed.
        noOfRowsCreated = 0
        Dim UserCancelled As Boolean = False
        ' Each pass builds one table: it asks for a new area and takes as many remaining rows
        ' as fit. A long list is therefore split across tables until every row is placed or a
        ' pick is cancelled. Example: 25 rows in areas that hold 10 rows each give tables with
        ' rows 0 to 9, 10 to 19 and 20 to 24.
        Do While (noOfRowsCreated < DesinNoteDataGridView.RowCount) And (Not UserCancelled)
            InsertDesignNoteList(UserCancelled)
        Loop
        ' Closing runs FormClosed, which frees the singleton slot so GetInstance can build a
        ' new dialog.
        Close()
    End Sub

    ''' <summary>
    ''' Assigns the Standard text style to the data, title and header cells of the table style where none is set.
    ''' </summary>
    ''' <param name="acTableStyle">acTableStyle as autodesk.autocad.DatabaseServices.TableStyle Object of current table Style</param>
    ''' <remarks></remarks>
    Private Sub SetTableTextStyle(ByVal acDoc As Document, ByVal acTrans As Transaction,
                                  ByVal acTableStyle As TableStyle)

        ' Only cell types that have no text style yet are changed, so a text style already
        ' chosen on an existing table style is kept.
        Dim acTextStyleTbl As TextStyleTable
        acTextStyleTbl = acTrans.GetObject(acDoc.Database.TextStyleTableId, OpenMode.ForRead)

        Dim TextStyleId As ObjectId
        ' Every AutoCAD drawing carries the Standard text style, so this lookup has a target
        ' in a normal drawing.
        TextStyleId = acTextStyleTbl.Item("Standard")

        'Assign text style to data cell type
        If acTableStyle.TextStyle("_DATA").IsNull = True Then
            acTableStyle.SetTextStyle(TextStyleId, "_DATA")
        End If

        'Assign text style to title cell type
        If acTableStyle.TextStyle("_TITLE").IsNull = True Then
            acTableStyle.SetTextStyle(TextStyleId, "_TITLE")
        End If

        'Assign text style to header cell type
        If acTableStyle.TextStyle("_HEADER").IsNull = True Then
            acTableStyle.SetTextStyle(TextStyleId, "_HEADER")
        End If
    End Sub

    ''' <summary>
    ''' Both fields are set by InsertDesignNoteList from the drawing settings before any table
    ''' style helper runs. UpdateTableStyleProperties, updatetablecellmargin and
    ''' SetTableStyleProperties read them, so those helpers depend on that assignment coming
    ''' first.
    ''' </summary>
    Private DrawingUnit As HyDrawCAD2024_Utility.Settings.EnumDrawingLengthUnit
    Private textHeight As Double

    ''' <summary>
    ''' Procedure to insert a hydrawcad design notelist from the grid view
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub InsertDesignNoteList(ByRef UserCancelled As Boolean)

        ' Works on the active document while ButtInsert_Click keeps the dialog hidden.
        Dim Doc As Document = Core.Application.DocumentManager.MdiActiveDocument
        Dim Ed As Editor = Doc.Editor

        Dim prmptSelTopRightCorner As New PromptPointOptions(vbLf & resManager.GetString("SelectAreaToCreateDesignNoteListSpecifyFirstCorner"))
        Dim PointResults As PromptPointResult

        'Initially we assume that the user is going to cancel the command while picking Top Right Point.
        PointResults = Ed.GetPoint(prmptSelTopRightCorner)

        ' Cancel or Escape at the first pick sets UserCancelled, which ends ButtInsert_Click's
        ' loop. Rows not yet placed are then left out of the drawing.
        If PointResults.Status <> PromptStatus.OK Then
            UserCancelled = True
            MiscMethods.acedPostCommandPrompt()
            Exit Sub
        End If

        Dim Point1 As Point3d = PointResults.Value

        'Lets pick the second corner with respect to the first corner used to point the top right point
        Dim prmptSelBottomLeftCorner As New PromptCornerOptions(vbLf & resManager.GetString("SpecifyOppositeCorner"), Point1)

        ' GetCorner draws a rubber-band rectangle from Point1. Only the vertical distance
        ' between the two corners is used, as the height limit of the table.
        PointResults = Ed.GetCorner(prmptSelBottomLeftCorner)

        If PointResults.Status <> PromptStatus.OK Then
            UserCancelled = True
            MiscMethods.acedPostCommandPrompt()
            Exit Sub
        End If

        ' Restores the command prompt once both picks succeeded; the cancel paths above do the
        ' same before leaving.
        MiscMethods.acedPostCommandPrompt()

        ' DiffY is the height budget for this table. Corners (0,100) and (50,20) give DiffY =
        ' 80 and Point1 stays (0,100). Corners (0,20) and (50,100) give the same 80, but
        ' Point1 becomes (50,100), so the table is placed at whichever corner is higher.
        Dim DiffY As Double = Math.Abs(Point1.Y - PointResults.Value.Y)

        If Point1.Y < PointResults.Value.Y Then
            Point1 = PointResults.Value
        End If

        Dim db As Database = Doc.Database
        Dim tr As Transaction = db.TransactionManager.StartTransaction()
        ' The lock is held for the whole transaction and released in Finally together with the
        ' transaction.
        Dim DocLock As DocumentLock = Doc.LockDocument(DocumentLockMode.ProtectedAutoWrite,
                                                            Nothing,
                                                            Nothing,
                                                            False)

        Try

            Dim oSettings As New Settings
            ' The drawing settings are read on every pass, so each table uses the drawing's
            ' current unit.
            oSettings = CUtility.ReadData(Core.Application.DocumentManager.MdiActiveDocument)

            ' The text height comes from the current format in inches or millimetres to match
            ' the drawing unit. DrawingUnit is also set here for the margin helpers called
            ' below.
            If oSettings.DrawingUnit = Settings.EnumUnitType.Inch Then
                textHeight = CurrentFormat.TextSizeInch
                DrawingUnit = Settings.EnumDrawingLengthUnit.kInch
            Else
                textHeight = CurrentFormat.TextSizeMM
                DrawingUnit = Settings.EnumDrawingLengthUnit.kMm
            End If

            Dim bt As BlockTable = DirectCast(tr.GetObject(db.BlockTableId, OpenMode.ForWrite), BlockTable)

            Dim dt As DBDictionary = DirectCast(tr.GetObject(Doc.Database.TableStyleDictionaryId, OpenMode.ForRead),
                                                DBDictionary)

            Dim tblStyleId As ObjectId
            'Checking whether table style used for design note list exists in the drawing database.
            Try
                ' GetAt throws an AutoCAD runtime exception when no table style of this
                ' localized name exists. That sends control to the Catch below, which creates
                ' the style.
                tblStyleId = dt.GetAt(resManager.GetString("HyDrawDesignNoteList"))

                ' An existing style only gets its text heights refreshed and its missing text
                ' styles filled; its margins and description stay as they are.
                Dim TblStyle As TableStyle = DirectCast(tr.GetObject(tblStyleId, OpenMode.ForWrite), TableStyle)
                UpdateTableStyleProperties(TblStyle)
                SetTableTextStyle(Doc, tr, TblStyle)
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                'Creating a new table style for design note list if the style with same name does not exists in the drawing.
                dt.UpgradeOpen()
                Dim NewTblStyle As New TableStyle()
                tblStyleId = dt.SetAt(resManager.GetString("HyDrawDesignNoteList"), NewTblStyle)
                UpdateTableStyleProperties(NewTblStyle)
                updatetablecellmargin(NewTblStyle)
                SetTableStyleProperties(NewTblStyle)
                SetTableTextStyle(Doc, tr, NewTblStyle)
                ' The new style is registered with the same transaction as the table, so it is
                ' committed or aborted together with it.
                tr.AddNewlyCreatedDBObject(NewTblStyle, True)
            End Try


            'writing to the last of the data table in the drawing
            Dim btr As BlockTableRecord =
                    DirectCast(tr.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForWrite), BlockTableRecord)

            'Create a table object
            Dim DesignNotelistTable As New Table
            ' Every table uses the design note list style found or created above.
            DesignNotelistTable.TableStyle = tblStyleId

            ' Point1 is in current UCS coordinates; TransformBy at the end moves the finished
            ' table into place.
            DesignNotelistTable.Position = Point1

            Dim NoOfColumnsCreated As Integer

            ' we need to set the heading style before write code for data insert in table.
            If CurrentFormat.Heading = "Above" Then
                ' Column index -1 addresses the whole of row 0. The code relies on a new table
                ' already having a row 0 and a column 0 that can be written before any
                ' InsertRows or InsertColumns.
                DesignNotelistTable.Cells(0, -1).Style = "_HEADER"
                For NoOfColumnsCreated = 0 To DesinNoteDataGridView.ColumnCount - 1
                    If NoOfColumnsCreated = 0 Then
                        ' Column 0 already exists, so only its width is set. Later columns are
                        ' inserted one at a time, with widths from oArrayofWidth as filled by
                        ' ReadDesignNoteSettings.
                        DesignNotelistTable.Columns(NoOfColumnsCreated).Width = oArrayofWidth(NoOfColumnsCreated)
                        DesignNotelistTable.Cells(0, NoOfColumnsCreated).TextString =
                                                DesinNoteDataGridView.Columns.Item(NoOfColumnsCreated).HeaderText
                    Else
                        DesignNotelistTable.InsertColumns(NoOfColumnsCreated, oArrayofWidth(NoOfColumnsCreated), 1)
                        DesignNotelistTable.Cells(0, NoOfColumnsCreated).TextString =
                                              DesinNoteDataGridView.Columns.Item(NoOfColumnsCreated).HeaderText
                    End If
                Next
                CellRange.Create(DesignNotelistTable, 0, 0, DesignNotelistTable.Rows.Count - 1,
                                DesignNotelistTable.Columns.Count - 1)
                'insert design note list from the grid view to this table
                Dim B As Integer = 1
                ' Rows are taken from the grid starting at noOfRowsCreated, so a second table
                ' continues where the previous one stopped.
                For C As Integer = noOfRowsCreated To DesinNoteDataGridView.RowCount - 1
                    DesignNotelistTable.GenerateLayout()
                    ' Layout is regenerated before each row so Height is current. A row is
                    ' added while the table is still shorter than DiffY, and the first row of
                    ' each table is added even if it does not fit. Example: if every row lays
                    ' out 8 units tall and DiffY is 30, the header plus three data rows reach
                    ' 32, so the fourth row goes to the next table.
                    If DiffY <= DesignNotelistTable.Height And C > noOfRowsCreated Then
                        Exit For
                    Else
                        ' Add Row
                        DesignNotelistTable.InsertRows(B, 0.25, 1)
                        For D As Integer = 0 To DesinNoteDataGridView.ColumnCount - 1
                            If DesinNoteDataGridView.Rows.Item(C).Cells(D).Value IsNot Nothing Then
                                ' Table row B takes grid row C; B starts at 1 because row 0
                                ' holds the headers. A grid cell with no value becomes an
                                ' empty table cell.
                                DesignNotelistTable.Cells(B, D).TextString =
                                    DesinNoteDataGridView.Rows.Item(C).Cells(D).Value.ToString
                            Else
                                DesignNotelistTable.Cells(B, D).TextString = String.Empty
                            End If
                        Next
                        B = B + 1
                    End If
                Next
            ElseIf CurrentFormat.Heading = "Below" Then
                'set the header style
                DesignNotelistTable.Cells(0, -1).Style = "_HEADER"
                'insert design note from the grid view to the table
                For NoOfColumnsCreated = 0 To DesinNoteDataGridView.ColumnCount - 1
                    If NoOfColumnsCreated = 0 Then
                        DesignNotelistTable.Columns(NoOfColumnsCreated).Width = oArrayofWidth(NoOfColumnsCreated)
                    Else
                        DesignNotelistTable.InsertColumns(NoOfColumnsCreated, oArrayofWidth(NoOfColumnsCreated), 1)
                    End If

                Next
                CellRange.Create(DesignNotelistTable, 0, 0, DesignNotelistTable.Rows.Count - 1,
                                DesignNotelistTable.Columns.Count - 1)

                ' B starts at 1, but data is written to row B - 1. The first grid row
                ' therefore fills the table's initial row 0, and each InsertRows(B) adds an
                ' empty row after the last one written. After k data rows the table has k + 1
                ' rows, and the last, still empty row gets the headers.
                Dim B As Integer = 1

                For C As Integer = noOfRowsCreated To DesinNoteDataGridView.RowCount - 1

                    DesignNotelistTable.GenerateLayout()
                    If DiffY <= DesignNotelistTable.Height And C > noOfRowsCreated Then
                        Exit For
                    Else
                        DesignNotelistTable.InsertRows(B, 0.25, 1)
                        For D As Integer = 0 To DesinNoteDataGridView.ColumnCount - 1
                            If DesinNoteDataGridView.Rows.Item(C).Cells(D).Value IsNot Nothing Then
                                DesignNotelistTable.Cells(B - 1, D).TextString =
                                    DesinNoteDataGridView.Rows.Item(C).Cells(D).Value.ToString
                            Else
                                DesignNotelistTable.Cells(B - 1, D).TextString = String.Empty
                            End If
                        Next
                        B = B + 1
                    End If
                Next

                ' The extra row left at the bottom becomes the header row; three data rows
                ' give rows 0 to 3, with headers on row 3.
                For D As Integer = 0 To DesinNoteDataGridView.ColumnCount - 1
                    'Heading
                    DesignNotelistTable.Cells(DesignNotelistTable.Rows.Count - 1, D).TextString =
                                                           DesinNoteDataGridView.Columns.Item(D).HeaderText
                Next

            Else
                'set row heading cells to the header cell type
                DesignNotelistTable.Cells(0, -1).Style = "_HEADER"

                For NoOfColumnsCreated = 0 To DesinNoteDataGridView.ColumnCount - 1
                    If NoOfColumnsCreated = 0 Then
                        DesignNotelistTable.Columns(NoOfColumnsCreated).Width = oArrayofWidth(NoOfColumnsCreated)
                    Else
                        DesignNotelistTable.InsertColumns(NoOfColumnsCreated, oArrayofWidth(NoOfColumnsCreated), 1)
                    End If
                Next
                CellRange.Create(DesignNotelistTable, 0, 0, DesignNotelistTable.Rows.Count - 1,
                                DesignNotelistTable.Columns.Count - 1)

                ' With no heading, B starts at 0, so the first grid row fills the existing row
                ' 0 without an insert. Rows are inserted only from the second data row on, and
                ' the table ends with exactly one row per data row.
                Dim B As Integer = 0

                'insert design note from the grid view to the table 

                For C As Integer = noOfRowsCreated To DesinNoteDataGridView.RowCount - 1
                    DesignNotelistTable.GenerateLayout()

                    ' Same height rule as in the heading branches: stop once the laid-out
                    ' table reaches DiffY, but only after this table holds at least one data
                    ' row.
                    If DiffY <= DesignNotelistTable.Height And C > noOfRowsCreated Then
                        Exit For
                    Else
                        If B > 0 Then
                            DesignNotelistTable.InsertRows(B, 0.25, 1)
                        End If
                        For D As Integer = 0 To DesinNoteDataGridView.ColumnCount - 1
                            If DesinNoteDataGridView.Rows.Item(C).Cells(D).Value IsNot Nothing Then
                                DesignNotelistTable.Cells(B, D).TextString =
                                   DesinNoteDataGridView.Rows.Item(C).Cells(D).Value.ToString
                            Else
                                DesignNotelistTable.Cells(B, D).TextString = String.Empty
                            End If
                        Next
                        B = B + 1
                    End If
                Next
            End If

            ' Each table column gets the alignment stored for its grid column in
            ' AlignmentHashTable: 0 left, 1 centre, 2 right. A column with no entry, or any
            ' other value, is left aligned.
            For D As Integer = 0 To DesinNoteDataGridView.ColumnCount - 1
                Dim intColAlignInTable = 0
                ' The key is built the same way ReadDesignNoteSettings stores it: "Key" plus
                ' the column name upper-cased with resManager's culture. Grid column names are
                ' the format's internal names.
                Dim DicKey = "Key" & DesinNoteDataGridView.Columns.Item(D).Name.ToUpper(resManager.GetEnCurrentCulture)
                If AlignmentHashTable.Contains(DicKey) Then
                    intColAlignInTable = CType(AlignmentHashTable.Item(DicKey), Integer)
                End If

                Select Case intColAlignInTable
                    Case 0
                        DesignNotelistTable.Columns(D).Alignment = CellAlignment.MiddleLeft
                    Case 1
                        DesignNotelistTable.Columns(D).Alignment = CellAlignment.MiddleCenter
                    Case 2
                        DesignNotelistTable.Columns(D).Alignment = CellAlignment.MiddleRight
                    Case Else
                        DesignNotelistTable.Columns(D).Alignment = CellAlignment.MiddleLeft
                End Select
            Next

            ' The shared counter grows by the data rows in this table, leaving out the header
            ' row when there is one. Example: a table with Above heading and 4 rows held 3
            ' grid rows, so noOfRowsCreated grows by 3.
            If CurrentFormat.Heading = "Above" Or CurrentFormat.Heading = "Below" Then
                noOfRowsCreated = noOfRowsCreated + DesignNotelistTable.Rows.Count - 1
            Else
                noOfRowsCreated = noOfRowsCreated + DesignNotelistTable.Rows.Count
            End If

            'Set text height in each Cell of table 
            SetAllignmentForCell(DesignNotelistTable, CurrentFormat.Heading)
            ' Every cell gets the format's text height, on top of what the style sets per row
            ' type.
            CellRange.Create(DesignNotelistTable, 0, 0, DesignNotelistTable.Rows.Count - 1,
                            DesignNotelistTable.Columns.Count - 1).TextHeight = textHeight
            'generate table geometry
            DesignNotelistTable.GenerateLayout()
            ' GetPoint returns UCS coordinates, so the table built around Point1 is
            ' transformed by the current UCS matrix to sit where the user picked.
            DesignNotelistTable.TransformBy(Ed.CurrentUserCoordinateSystem)

            ' The table always goes into model space, whatever layout is current.
            btr.AppendEntity(DesignNotelistTable)
            tr.AddNewlyCreatedDBObject(DesignNotelistTable, True)

            tr.Commit()
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            ' On an AutoCAD error nothing from this pass is kept, including a table style
            ' created in it.
            tr.Abort()
        Finally
            DocLock.Dispose()
            tr.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' sets the font settings for different type of cells in table and allignment of cells
    ''' </summary>
    ''' <param name="DesignNotelistlistTable"></param>
    ''' <remarks></remarks>
    Private Sub SetAllignmentForCell(ByRef DesignNotelistlistTable As Table, ByVal HeadingStyle As String)

        ' Restyles rows after the data is in place. The header row gets the _HEADER cell
        ' style, the rows next to it get _DATA, and their cells take alignments from
        ' AlignmentHashTable. With no heading nothing is changed here.
        Try
            If HeadingStyle = "Above" Then
                'set the heading row as row of header cell type
                DesignNotelistlistTable.Rows(0).Style = "_HEADER"

                'set the first data row as row of data cell type
                DesignNotelistlistTable.Rows(1).Style = "_DATA"

                Dim intAlignColInExcel = 0
                ' In the Above case both cells of table row 1 take the alignment stored for
                ' grid column 1, so this needs at least two grid columns.
                Dim DicKey = "Key" & DesinNoteDataGridView.Columns.Item(1).Name.ToUpper(resManager.GetEnCurrentCulture)
                If AlignmentHashTable.Contains(DicKey) Then
                    intAlignColInExcel = CType(AlignmentHashTable.Item(DicKey), Integer)
                End If

                Select Case intAlignColInExcel
                    Case 0 ' alignment In excel is left
                        DesignNotelistlistTable.Cells(1, 0).Alignment = CellAlignment.MiddleLeft
                        DesignNotelistlistTable.Cells(1, 1).Alignment = CellAlignment.MiddleLeft
                    Case 1 ' alignment In excel is centre
                        DesignNotelistlistTable.Cells(1, 0).Alignment = CellAlignment.MiddleCenter
                        DesignNotelistlistTable.Cells(1, 1).Alignment = CellAlignment.MiddleCenter
                    Case 2 ' alignment In excel is right
                        DesignNotelistlistTable.Cells(1, 0).Alignment = CellAlignment.MiddleRight
                        DesignNotelistlistTable.Cells(1, 1).Alignment = CellAlignment.MiddleRight
                    Case Else
                        DesignNotelistlistTable.Cells(1, 0).Alignment = CellAlignment.MiddleLeft
                        DesignNotelistlistTable.Cells(1, 1).Alignment = CellAlignment.MiddleLeft
                End Select
            ElseIf HeadingStyle = "Below" Then
                'set the heading row as row of header cell type
                DesignNotelistlistTable.Rows(DesignNotelistlistTable.Rows.Count - 1).Style = "_HEADER"

                'set the last data row as row of data cell type
                DesignNotelistlistTable.Rows(DesignNotelistlistTable.Rows.Count - 2).Style = "_DATA"

                'set the 1st row as row of data cell type
                DesignNotelistlistTable.Rows(0).Style = "_DATA"


                ' In the Below case, row 0 and the row just above the headers (Rows.Count - 2)
                ' get each column's stored alignment.
                For ColContador As Integer = 0 To (DesinNoteDataGridView.ColumnCount - 1)

                    Dim intAlignColInExcel = 0
                    Dim DicKey = "Key" & DesinNoteDataGridView.Columns.Item(ColContador).Name.ToUpper(resManager.GetEnCurrentCulture)
                    If AlignmentHashTable.Contains(DicKey) Then
                        intAlignColInExcel = CType(AlignmentHashTable.Item(DicKey), Integer)
                    End If

                    Select Case intAlignColInExcel
                        Case 0 ' alignment In excel is left
                            DesignNotelistlistTable.Cells(0, ColContador).Alignment = CellAlignment.MiddleLeft
                            DesignNotelistlistTable.Cells(DesignNotelistlistTable.Rows.Count - 2, ColContador).Alignment =
                                                                                       CellAlignment.MiddleLeft

                        Case 1 ' alignment In excel is centre
                            DesignNotelistlistTable.Cells(0, ColContador).Alignment = CellAlignment.MiddleCenter
                            DesignNotelistlistTable.Cells(DesignNotelistlistTable.Rows.Count - 2, ColContador).Alignment =
                                                                                       CellAlignment.MiddleCenter

                        Case 2 ' alignment In excel is right
                            DesignNotelistlistTable.Cells(0, ColContador).Alignment = CellAlignment.MiddleRight
                            DesignNotelistlistTable.Cells(DesignNotelistlistTable.Rows.Count - 2, ColContador).Alignment =
                                                                                      CellAlignment.MiddleRight

                        Case Else
                            DesignNotelistlistTable.Cells(0, ColContador).Alignment = CellAlignment.MiddleLeft
                            DesignNotelistlistTable.Cells(DesignNotelistlistTable.Rows.Count - 2, ColContador).Alignment =
                                                                                        CellAlignment.MiddleLeft
                    End Select
                Next
            End If
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            ' Only AutoCAD runtime errors are caught here. They are shown, and the insertion
            ' goes on with the table as it stands.
            MsgBox(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Update table style properties such as Text height.
    ''' </summary>
    ''' <param name="acTableStyle">acTableStyle as autodesk.autocad.DatabaseServices.TableStyle Object of current table Style</param>
    ''' <remarks></remarks>
    Private Sub UpdateTableStyleProperties(ByRef acTableStyle As TableStyle)

        ' Applies textHeight, set by InsertDesignNoteList, to data, title and header rows, so
        ' an existing style follows the current drawing unit.
        acTableStyle.SetTextHeight(textHeight, RowType.DataRow)
        acTableStyle.SetTextHeight(textHeight, RowType.TitleRow)
        acTableStyle.SetTextHeight(textHeight, RowType.HeaderRow)

    End Sub

    ''' <summary>
    ''' Update table style properties such as table cell margins.
    ''' </summary>
    ''' <param name="acTableStyle">acTableStyle as autodesk.autocad.DatabaseServices.TableStyle Object of current table Style</param>
    ''' <remarks></remarks>
    Private Sub updatetablecellmargin(ByRef acTableStyle As TableStyle)
        ' The margin is 1.0 drawing unit unless the drawing is in inches, where it is 0.04. A
        ' millimetre drawing thus gets 1 mm on every side of each data, title and header cell.
        Dim margin As Double = 1.0
        Select Case DrawingUnit
            Case Settings.EnumDrawingLengthUnit.kInch
                margin = 0.04
        End Select

        acTableStyle.SetMargin(CellMargins.Top, margin, "_DATA")
        acTableStyle.SetMargin(CellMargins.Bottom, margin, "_DATA")
        acTableStyle.SetMargin(CellMargins.Left, margin, "_DATA")
        acTableStyle.SetMargin(CellMargins.Right, margin, "_DATA")

        acTableStyle.SetMargin(CellMargins.Top, margin, "_TITLE")
        acTableStyle.SetMargin(CellMargins.Bottom, margin, "_TITLE")
        acTableStyle.SetMargin(CellMargins.Left, margin, "_TITLE")
        acTableStyle.SetMargin(CellMargins.Right, margin, "_TITLE")

        acTableStyle.SetMargin(CellMargins.Top, margin, "_HEADER")
        acTableStyle.SetMargin(CellMargins.Bottom, margin, "_HEADER")
        acTableStyle.SetMargin(CellMargins.Left, margin, "_HEADER")
        acTableStyle.SetMargin(CellMargins.Right, margin, "_HEADER")

    End Sub

    ''' <summary>
    ''' Update table style properties such as Description, text height and margin.
    ''' </summary>
    ''' <param name="acTableStyle">acTableStyle as autodesk.autocad.DatabaseServices.TableStyle Object of current table Style</param>
    ''' <remarks></remarks>
    Private Sub SetTableStyleProperties(ByVal acTableStyle As TableStyle)

        acTableStyle.Description = resManager.GetString("StyleForHydrawDesignNoteList")
        ' The title row is suppressed, so tables using this style have no title row.
        acTableStyle.IsTitleSuppressed = True

        'Set text height in each type of cell- dataCell, TitleCell, and header cell
        acTableStyle.SetTextHeight(textHeight, RowType.DataRow)
        acTableStyle.SetTextHeight(textHeight, RowType.TitleRow)
        acTableStyle.SetTextHeight(textHeight, RowType.HeaderRow)

        'Set cell margin left, right, top, and bottom for each type of cell.
        Dim margin As Double = 1.0
        ' Same margin rule as updatetablecellmargin: 1.0 unit, or 0.04 for an inch drawing.
        Select Case DrawingUnit
            Case Settings.EnumDrawingLengthUnit.kInch
                margin = 0.04
        End Select
        acTableStyle.SetMargin(CellMargins.Top, margin, "_DATA")
        acTableStyle.SetMargin(CellMargins.Bottom, margin, "_DATA")
        acTableStyle.SetMargin(CellMargins.Left, margin, "_DATA")
        acTableStyle.SetMargin(CellMargins.Right, margin, "_DATA")

        acTableStyle.SetMargin(CellMargins.Top, margin, "_TITLE")
        acTableStyle.SetMargin(CellMargins.Bottom, margin, "_TITLE")
        acTableStyle.SetMargin(CellMargins.Left, margin, "_TITLE")
        acTableStyle.SetMargin(CellMargins.Right, margin, "_TITLE")

        acTableStyle.SetMargin(CellMargins.Top, margin, "_HEADER")
        acTableStyle.SetMargin(CellMargins.Bottom, margin, "_HEADER")
        acTableStyle.SetMargin(CellMargins.Left, margin, "_HEADER")
        acTableStyle.SetMargin(CellMargins.Right, margin, "_HEADER")

    End Sub

    ''' <summary>
    ''' Load the design note list format from Xml file to listsettings object
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub LoadDesignNoteFormats()
        ' Deserializes the lists settings XML into oDesignNoteListSetting, which
        ' ReadDesignNoteSettings reads next. FDesignNoteList_Load calls the two in that order.
        Dim oUtility As New CUtility
        Dim oListsSettingsSerializer As New Xml.Serialization.XmlSerializer(GetType(ListSettings))
        Dim listsXMLFile As String = oUtility.ListsSettingsFile()
        Dim oListsSettingFileStreamReader As StreamReader = Nothing
        Dim intDefaultdesignnoteFormatIndex As Integer
        Dim strDesignNoteListdefualtFormat As String
        Dim oDesignNoteListFormatsArray As Formats()

        Try
            oListsSettingFileStreamReader = New StreamReader(listsXMLFile)
            ' The whole file is read as one ListSettings object, and the reader is closed
            ' after a successful read.
            oDesignNoteListSetting = DirectCast(oListsSettingsSerializer.Deserialize(oListsSettingFileStreamReader),
                                            ListSettings)
            oListsSettingFileStreamReader.Close()
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(resManager.GetString("NoDesignNoteFormatExistsCreateADesignNoteListFormatAndTryAgain"))
            Exit Sub
        End Try

        ' Without formats the dialog has no columns to build, so the user is told and the
        ' method returns.
        If oDesignNoteListSetting.Lists.Formats Is Nothing Then
            MsgBox(resManager.GetString("NoDesignNoteFormatExistsCreateADesignNoteFormat" &
                                        "AndTryAgain"))
            Exit Sub
        End If

        'Lets get the design note list format name specified as default in the lists settings
        intDefaultdesignnoteFormatIndex = 0
        ' "DesignNote" selects the design note entry among the lists held in the settings.
        strDesignNoteListdefualtFormat = oDesignNoteListSetting.Lists.Item("DesignNote").DefaultFormat
        oDesignNoteListFormatsArray = oDesignNoteListSetting.Lists.Item("DesignNote").Format

        ' The loop keeps the index of the last format whose trimmed name equals the trimmed
        ' default name; it stays 0 if none matches.
        For Index As Integer = 0 To oDesignNoteListFormatsArray.Length - 1

            If oDesignNoteListFormatsArray(Index).Name.Trim() = strDesignNoteListdefualtFormat.Trim() Then
                intDefaultdesignnoteFormatIndex = Index
            End If

        Next

    End Sub

    ''' <summary>
    ''' selectedColumns and CurrentFormat are set by ReadDesignNoteSettings. CurrentFormat
    ''' drives heading placement ("Above", "Below", otherwise none), upper-casing, sort
    ''' direction and the two text sizes.
    ''' </summary>
    Private selectedColumns As Columns() = Nothing
    Private CurrentFormat As Formats = Nothing
    Private oDesignNoteListSetting As ListSettings

    ''' <summary>
    ''' Maps "Key" plus the upper-cased internal column name to its alignment code 0, 1 or 2. It
    ''' is filled by ReadDesignNoteSettings and read when tables are built.
    ''' </summary>
    Private AlignmentHashTable As Hashtable
    ''' <summary>
    ''' Index of the next grid row to place in a table; ButtInsert_Click resets it to 0. As a
    ''' Short it holds at most 32767.
    ''' </summary>
    Private noOfRowsCreated As Short = 1
    ''' <summary>
    ''' The ids passed to the constructor; they are read once, in FDesignNoteList_Load.
    ''' </summary>
    Private SelectedSymbolsId As ObjectIdCollection
    Private oSymbolProperty As SymbolProperty

    ''' <summary>
    ''' Read design note list formats from the drawing settings in drawing database
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ReadDesignNoteSettings()

        Dim CurrentColumnIndex As Integer
        Dim oSettings As New Settings

        ' Read for the drawing unit that the column widths are converted to.
        oSettings = HyDrawCAD2024_Utility.CUtility.ReadData(Core.Application.DocumentManager.MdiActiveDocument)

        'Lets get the Design note list format name specified as default in the drawing settings in drawing database
        Dim strDesignNoteListdefualtFormat As String = oDesignNoteListSetting.Lists.Item("DesignNote").DefaultFormat
        Dim oDesignNoteListFormatsArray As Formats() = oDesignNoteListSetting.Lists.Item("DesignNote").Format
        Dim intDesignNoteformatIndex As Integer

        ' The first format whose trimmed name equals the trimmed default name wins; its
        ' columns and the format itself become current.
        For intDesignNoteformatIndex = 0 To oDesignNoteListFormatsArray.Length - 1
            If oDesignNoteListFormatsArray(intDesignNoteformatIndex).Name.Trim() = strDesignNoteListdefualtFormat.Trim() Then
                selectedColumns = oDesignNoteListFormatsArray(intDesignNoteformatIndex).Columns
                CurrentFormat = oDesignNoteListFormatsArray(intDesignNoteformatIndex)
                Exit For
            End If
        Next


        ' If no name matches, the first format is used, so the settings must hold at least one
        ' design note format.
        If CurrentFormat Is Nothing Then
            CurrentFormat = oDesignNoteListFormatsArray(0)
        End If

        If selectedColumns Is Nothing Then
            'Initially, in the case the default format or its columns are not found in the dictionary, lets make 
            'the first format as the current format and it columns to the selected Columns.
            'If you are creating columns in listview first time by developer then this code will never be reached.
            selectedColumns = oDesignNoteListFormatsArray(0).Columns
        End If

        'Lets add all the Columns names stored in the selectedColumns collection
        DesinNoteDataGridView.Columns.Clear()

        'creating hash table to store key for column names and value as alignment of respective column 
        AlignmentHashTable = New Hashtable

        ' Width slots, at most one per format column, indexed like the grid's columns. The grid columns
        ' were cleared just before, so the designer's default columns are replaced by the
        ' format's.
        ReDim oArrayofWidth(selectedColumns.Length - 1)

        For CurrentColumnIndex = 0 To selectedColumns.Length - 1
            ' Columns with an empty internal name are left out of the grid, the alignment
            ' table and the widths.
            If selectedColumns(CurrentColumnIndex).InternalName <> "" Then

                ' The internal name becomes the grid column's Name and the display name its
                ' header text. FDesignNoteList_Load uses the Name to find the ItemID and
                ' DesignNote cells.
                Dim j As Integer = DesinNoteDataGridView.Columns.Add(selectedColumns(CurrentColumnIndex).InternalName, selectedColumns(CurrentColumnIndex).Name)
                If selectedColumns(CurrentColumnIndex).InternalName = "DesignNote" Then
                    ' The note column takes up whatever grid width is left.
                    DesinNoteDataGridView.Columns(j).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                End If

                ' Alignment code 0 means left, 1 centre and anything else right, for both the
                ' cells and the header.
                If selectedColumns(CurrentColumnIndex).IntColAlignment = 0 Then
                    DesinNoteDataGridView.Columns(j).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft

                    DesinNoteDataGridView.Columns(j).HeaderCell.Style.Alignment =
                                                                              DataGridViewContentAlignment.MiddleLeft
                ElseIf selectedColumns(CurrentColumnIndex).IntColAlignment = 1 Then
                    DesinNoteDataGridView.Columns(j).DefaultCellStyle.Alignment =
                                                                      DataGridViewContentAlignment.MiddleCenter
                    DesinNoteDataGridView.Columns(j).HeaderCell.Style.Alignment =
                                                  DataGridViewContentAlignment.MiddleCenter

                Else
                    DesinNoteDataGridView.Columns(j).DefaultCellStyle.Alignment =
                                                   DataGridViewContentAlignment.MiddleRight

                    DesinNoteDataGridView.Columns(j).HeaderCell.Style.Alignment =
                                                  DataGridViewContentAlignment.MiddleRight
                End If

                ' Cells are read-only; rows change only through Delete, Up and Down.
                DesinNoteDataGridView.Columns(j).ReadOnly = True


                If CurrentFormat.UpperCase = True Then
                    DesinNoteDataGridView.Columns(j).HeaderText = DesinNoteDataGridView.Columns(j).HeaderText.ToUpperInvariant()
                End If

                ' Clicking a header does not re-sort. Row order is only what the sort routines
                ' and the Up and Down buttons produce, and Export and Insert use that order.
                DesinNoteDataGridView.Columns(j).SortMode = DataGridViewColumnSortMode.NotSortable

                'storing key for column names and value as alignment of respective column in the hash table 
                AlignmentHashTable.Add("Key" & selectedColumns(CurrentColumnIndex).InternalName.ToUpper(resManager.GetEnCurrentCulture),
                                       selectedColumns(CurrentColumnIndex).IntColAlignment)

                'Lets load the oArrayofWidth that represents the width of the columns in current units.
                oArrayofWidth(j) = selectedColumns(CurrentColumnIndex).GetWidthinCurrentUnit(
                                                              oSettings.DrawingUnit)

                If DrawingUnit = Settings.EnumDrawingLengthUnit.kMm Then
                    oArrayofWidth(j) = oArrayofWidth(j)
                End If

            End If
        Next

        oSettings = Nothing

    End Sub

    ''' <summary>
    ''' command occurs while loading the form 
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub FDesignNoteList_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim Doc As Document = Core.Application.DocumentManager.MdiActiveDocument

        ' The order matters. ReadDesignNoteSettings reads what LoadDesignNoteFormats fills,
        ' and the rows added below need the columns ReadDesignNoteSettings creates.
        LoadDesignNoteFormats() 'Load the different format specified by designNote List
        ReadDesignNoteSettings() 'Read the formats and columns names used for formatting Designnote

        oSymbolProperty = New SymbolProperty(Doc)

        ' A read-only pass over the selected entities; the commit only ends the transaction.
        Dim Tr As Transaction = Doc.Database.TransactionManager.StartTransaction()

        Try
            Dim bt As BlockTable = DirectCast(Tr.GetObject(Doc.Database.BlockTableId, OpenMode.ForRead),
                                              BlockTable)
            Dim btr As BlockTableRecord =
                    DirectCast(Tr.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForRead), BlockTableRecord)

            For Each SymbolId As ObjectId In SelectedSymbolsId
                Dim Designnote As String = String.Empty
                Dim ItemID As String = String.Empty

                Dim Ent As Entity = DirectCast(Tr.GetObject(SymbolId, OpenMode.ForRead), Entity)

                ' A symbol whose design note comes back empty or Nothing is skipped below and
                ' gives no row.
                Designnote = oSymbolProperty.ReadDesignNote(Ent)

                ' The item ID source depends on the entity. Polylines are read as envelopes or
                ' connections; anything else is read through its object id.
                If TypeOf Ent Is Polyline Then
                    If oSymbolProperty.IsEnvelope(Ent) Then
                        ItemID = oSymbolProperty.GetEnvelopeItemID(Ent, Tr)
                    Else
                        ItemID = oSymbolProperty.GetConnectionItemID(Ent, Tr)
                    End If
                Else
                    ItemID = oSymbolProperty.GetItemID(SymbolId)
                End If

                If Designnote IsNot Nothing AndAlso Designnote <> String.Empty Then
                    ' Cells are addressed by column name, so the current format must contain
                    ' columns with the internal names ItemID and DesignNote.
                    Dim insert As Integer = DesinNoteDataGridView.Rows.Add()

                    ' With UpperCase set, both the ID and the note are stored upper-cased,
                    ' matching the upper-cased header text.
                    If CurrentFormat.UpperCase = True Then
                        DesinNoteDataGridView.Rows(insert).Cells.Item("ItemID").Value =
                                                                                   ItemID.ToUpperInvariant()
                        DesinNoteDataGridView.Rows(insert).Cells.Item("DesignNote").Value =
                                                                                   Designnote.ToUpperInvariant()
                    Else
                        DesinNoteDataGridView.Rows(insert).Cells.Item("ItemID").Value =
                                                     ItemID
                        DesinNoteDataGridView.Rows(insert).Cells.Item("DesignNote").Value =
                                                    Designnote

                    End If

                End If
            Next

            Tr.Commit()

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Tr.Abort()
        Finally
            Tr.Dispose()
        End Try

        ' Rows are sorted once after loading, on the first grid column, in the direction the
        ' format gives.
        If CurrentFormat.Ascending = True Then

            SortRowsItemIDAscending()

        Else
            SortRowsItemIDDescending()
        End If

        ' Clearing the current cell leaves no row selected when the dialog opens.
        DesinNoteDataGridView.CurrentCell = Nothing
        ' If the selection has no design notes, the dialog closes itself during Load.
        If DesinNoteDataGridView.RowCount() = 0 Then
            Close()
        End If

    End Sub

    ''' <summary>
    ''' Check whether type of string to be comapred provided as input in the function 
    ''' is greater than type of string to be comapre with in terms of name regarding sht no., rail name 
    ''' and terminal no.
    ''' </summary>
    ''' <param name="StringToComapre">provide string to check whether it is greater than string to compare</param>
    ''' <param name="StringComapreWith">provide string to compare</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function IsGreaterInPosition(ByVal StringToComapre As String, ByVal StringComapreWith As String) As Boolean

        ' Each string is split by SplitToTextAndNumberPart into a leading part and a trailing
        ' part, and the parts decide the order. The result is True only when the first string
        ' sorts strictly after the second.
        Dim GreaterInPosition As Boolean

        Dim FirstPartToComapre As String = String.Empty
        Dim ThirdPartToComapre As String = String.Empty
        Dim FirstPartComapreWith As String = String.Empty
        Dim ThirdPartComapreWith As String = String.Empty

        SplitToTextAndNumberPart(StringToComapre, FirstPartToComapre, ThirdPartToComapre)
        SplitToTextAndNumberPart(StringComapreWith, FirstPartComapreWith, ThirdPartComapreWith)

        ' Both leading parts are integers: they are compared as numbers, and on a tie the
        ' trailing parts are compared as upper-cased text. Example: "10A" against "9B" splits
        ' into 10/"A" and 9/"B", and 10 > 9 gives True, although a plain text compare would
        ' put "10A" first.
        If IsNumeric(FirstPartToComapre) And IsNumeric(FirstPartComapreWith) Then
            If CType(FirstPartToComapre, Double) > CType(FirstPartComapreWith, Double) Then
                GreaterInPosition = True
            ElseIf CType(FirstPartToComapre, Double) < CType(FirstPartComapreWith, Double) Then
                GreaterInPosition = False
            ElseIf CType(FirstPartToComapre, Double) = CType(FirstPartComapreWith, Double) Then
                If UCase(ThirdPartToComapre) > UCase(ThirdPartComapreWith) Then
                    GreaterInPosition = True
                Else
                    GreaterInPosition = False
                End If
            End If
        Else
            ' Neither leading part is an integer: the leading parts are compared as
            ' upper-cased text. On a tie, the trailing parts are compared by absolute numeric
            ' value when both are integers, otherwise as text.
            If IsNumeric(FirstPartToComapre) = False And IsNumeric(FirstPartComapreWith) = False Then
                If UCase(FirstPartToComapre) > UCase(FirstPartComapreWith) Then
                    GreaterInPosition = True
                ElseIf UCase(FirstPartToComapre) < UCase(FirstPartComapreWith) Then
                    GreaterInPosition = False
                ElseIf UCase(FirstPartToComapre) = UCase(FirstPartComapreWith) Then
                    If IsNumeric(ThirdPartToComapre) And IsNumeric(ThirdPartComapreWith) Then
                        If Math.Abs(CType(ThirdPartToComapre, Double)) > Math.Abs(CType(ThirdPartComapreWith, Double)) Then
                            GreaterInPosition = True
                        Else
                            GreaterInPosition = False
                        End If
                    Else
                        If UCase(ThirdPartToComapre) > UCase(ThirdPartComapreWith) Then
                            GreaterInPosition = True
                        Else
                            GreaterInPosition = False
                        End If
                    End If
                End If
            Else
                ' Exactly one leading part is an integer: the whole strings are compared
                ' upper-cased.
                If UCase(StringToComapre) > UCase(StringComapreWith) Then
                    GreaterInPosition = True
                Else
                    GreaterInPosition = False
                End If
            End If
        End If

        ' Equal keys give False. The ascending sort therefore never swaps equal items, while
        ' the descending sort always does.
        Return GreaterInPosition

    End Function

    ''' <summary>
    ''' to split different part of input string
    ''' </summary>
    ''' <param name="TextToSplit"></param>
    ''' <param name="FirstPart"></param>
    ''' <param name="SecondPart"></param>
    ''' <remarks></remarks>
    Private Sub SplitToTextAndNumberPart(ByVal TextToSplit As String, ByRef FirstPart As String, _
                                         ByRef SecondPart As String)
        ' Both outputs start empty, so a blank or all-whitespace input returns two empty
        ' strings.
        FirstPart = String.Empty
        SecondPart = String.Empty

        TextToSplit = TextToSplit.Trim
        ' First check if the field is blank then return
        If TextToSplit = String.Empty Then
            Exit Sub
        End If

        Dim TextLength As Int64 = TextToSplit.Length

        ' IsNumeric here is the class's own integer test, not the Visual Basic function of the
        ' same name.
        If IsNumeric(TextToSplit) Then ' if the field is numeric then assign it as first or it can be second 
            ' part is indeterministic in that situation since as per usage we are not bothered about the input 
            ' being number or non number
            FirstPart = TextToSplit
        ElseIf IsNumeric(TextToSplit.Substring(0, 1)) Then ' if the field starts with numeric then extract the 
            ' first part and second parts
            Dim IntCurrentTextLength As Int64
            ' For a string that starts with a digit, every prefix that parses as an integer
            ' overwrites both parts, so the longest such prefix shorter than the whole string
            ' wins. Example: "12AB" tries "", "1", "12" and "12A", and ends with "12" and
            ' "AB".
            For IntCurrentTextLength = 0 To TextLength - 1
                If IsNumeric(TextToSplit.Substring(0, IntCurrentTextLength)) Then
                    FirstPart = TextToSplit.Substring(0, CType(IntCurrentTextLength, Int32))
                    SecondPart = TextToSplit.Substring(IntCurrentTextLength, TextToSplit.Length - IntCurrentTextLength)
                End If
            Next
        ElseIf IsNumeric(TextToSplit.Substring(TextToSplit.Length() - 1, 1)) Then
            ' if the field ends with some numeric let's extract the first part and second part like in this 
            ' example ===> AB123.123
            Dim IntCurrentTextLength As Int64
            ' Every suffix that parses as an integer overwrites both parts, so the longest such
            ' suffix shorter than the whole string wins: "V100" gives "V" and "100".
            For IntCurrentTextLength = 0 To TextLength - 1
                If IsNumeric(TextToSplit.Substring(TextToSplit.Length - IntCurrentTextLength, IntCurrentTextLength)) Then
                    SecondPart = TextToSplit.Substring(TextToSplit.Length - IntCurrentTextLength, IntCurrentTextLength)
                    FirstPart = TextToSplit.Substring(0, TextToSplit.Length - IntCurrentTextLength)
                End If
            Next
        Else ' if the field is plain alphabetical then let the first part be the whole field
            ' Text that neither is, starts with nor ends with an integer becomes entirely the
            ' leading part; "PUMP" gives "PUMP" and an empty string.
            FirstPart = TextToSplit
        End If
    End Sub

    ''' <summary>
    ''' Check form paramter is numeric or not
    ''' </summary>
    ''' <param name="Val"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function IsNumeric(ByVal Val As String) As Boolean
        ' Integer.TryParse with default settings accepts surrounding whitespace and a sign.
        ' "12" and "-3" count as numeric, but "1.5", "1,000" and values beyond the Int32 range
        ' do not.
        Try
            Dim i As Integer
            If Integer.TryParse(Val, i) Then
                Return True
            Else
                Return False
            End If
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
        End Try
    End Function

    ''' <summary>
    ''' sort all entity with corresponding to user form input means how user want to sort that we comapre the field of 
    ''' item to comapre with other item and get the sorted list accordingly
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub SortRowsItemIDAscending()
        ' An exchange sort on column 0. Each row is compared with every row below it and
        ' swapped whenever IsGreaterInPosition says it is greater, so after pass i row i holds
        ' the smallest remaining key. n rows cost n(n-1)/2 comparisons.
        Dim RowCounter, ColCounter As Integer
        Dim Row As Integer = Me.DesinNoteDataGridView.RowCount

        Dim CurrntString, CompStr As String

        For RowCounter = 0 To Row - 1
            For ColCounter = RowCounter + 1 To Row - 1
                Try
                    ' A cell with no value throws on ToString and is treated as an empty key.
                    CurrntString = Me.DesinNoteDataGridView.Rows.Item(RowCounter).Cells(0).Value.ToString
                Catch
                    CurrntString = String.Empty
                End Try

                Try
                    CompStr = Me.DesinNoteDataGridView.Rows.Item(ColCounter).Cells(0).Value.ToString
                Catch
                    CompStr = String.Empty
                End Try

                If IsGreaterInPosition(CurrntString, CompStr) = True Then
                    Dim tempStr As String = String.Empty

                    ' A swap exchanges the value of every column. Values moved out of row
                    ' RowCounter are stored back as strings.
                    For index As Integer = 0 To Me.DesinNoteDataGridView.Columns.Count - 1
                        If Not DesinNoteDataGridView.Rows.Item(RowCounter).Cells(index).Value Is Nothing Then
                            tempStr = DesinNoteDataGridView.Rows.Item(RowCounter).Cells(index).Value.ToString
                        Else
                            tempStr = String.Empty
                        End If
                        Me.DesinNoteDataGridView.Rows.Item(RowCounter).Cells(index).Value =
                            Me.DesinNoteDataGridView.Rows.Item(ColCounter).Cells(index).Value
                        Me.DesinNoteDataGridView.Rows.Item(ColCounter).Cells(index).Value = tempStr

                    Next
                End If
            Next
        Next


    End Sub

    ''' <summary>
    ''' sort all entity with corresponding to user form input means how user want to sort that we comapre the field of 
    ''' item to comapre with other item and get the sorted list accordingly
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub SortRowsItemIDDescending()

        ' The same exchange sort with the test inverted. A row is swapped with a later one
        ' whenever it is not greater, so the largest key rises to the top; equal keys are
        ' swapped too.
        Dim RowCounter, ColCounter As Integer
        Dim Row As Integer = Me.DesinNoteDataGridView.RowCount

        Dim CurrntString, CompStr As String

        For RowCounter = 0 To Row - 1
            For ColCounter = RowCounter + 1 To Row - 1
                Try
                    CurrntString = Me.DesinNoteDataGridView.Rows.Item(RowCounter).Cells(0).Value.ToString
                Catch
                    CurrntString = String.Empty
                End Try

                Try
                    CompStr = Me.DesinNoteDataGridView.Rows.Item(ColCounter).Cells(0).Value.ToString
                Catch
                    CompStr = String.Empty
                End Try

                If IsGreaterInPosition(CurrntString, CompStr) = False Then
                    Dim tempStr As String = String.Empty
                    For index As Integer = 0 To Me.DesinNoteDataGridView.Columns.Count - 1
                        If Not DesinNoteDataGridView.Rows.Item(RowCounter).Cells(index).Value Is Nothing Then
                            tempStr = DesinNoteDataGridView.Rows.Item(RowCounter).Cells(index).Value.ToString
                        Else
                            tempStr = String.Empty
                        End If
                        Me.DesinNoteDataGridView.Rows.Item(RowCounter).Cells(index).Value =
                        Me.DesinNoteDataGridView.Rows.Item(ColCounter).Cells(index).Value
                        Me.DesinNoteDataGridView.Rows.Item(ColCounter).Cells(index).Value = tempStr
                    Next
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' command occurs while closing the form
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub FDesignNoteList_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        'set all fields initialised during intial load of this form to nothing as this is singleton form 
        'hence the stage is retained between multiple invoke of this form
        oDesignNoteListSetting = Nothing

        myInstance = Nothing ' Allow the form to be recreated
    End Sub

    ''' <summary>
    ''' command occurs on clicking cancel button
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub ButCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButCancel.Click
        ' Closing runs FormClosed, which frees the singleton slot.
        Close()
    End Sub

    ''' <summary>
    ''' command occurs on click of delete button
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub ButtDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtDelete.Click

        ' Nothing happens when no row is selected.
        If DesinNoteDataGridView.SelectedRows.Count = 0 Then Exit Sub

        If MsgBox(resManager.GetString("AreYouSureYouWantToDeleteTheSelectedItem"), MsgBoxStyle.Exclamation + MsgBoxStyle.YesNo, Me.Text) = MsgBoxResult.Yes _
        Then

            'lets remove the first selected row
            Me.DesinNoteDataGridView.Rows.RemoveAt(DesinNoteDataGridView.SelectedRows(0).Index)

        End If

        ' Once the last row is gone, every action except Cancel is disabled, since export,
        ' insert and moves all need rows.
        If Me.DesinNoteDataGridView.RowCount = 0 Then
            ButtDelete.Enabled = False
            cmdExport.Enabled = False
            ButtInsert.Enabled = False
            ButtDown.Enabled = False
            ButtUp.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Column widths in the drawing unit, indexed by format column. ReadDesignNoteSettings
    ''' fills it, and InsertDesignNoteList uses it when it creates table columns.
    ''' </summary>
    Private oArrayofWidth() As Double

    ''' <summary>
    ''' command occurs on click of up button
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub ButtUp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtUp.Click
        ' With no selected row, the current row is selected first so Up acts on the row that
        ' has focus; with no current row either (as the dialog opens), Up does nothing.
        If DesinNoteDataGridView.SelectedRows.Count = 0 AndAlso DesinNoteDataGridView.CurrentRow Is Nothing Then Exit Sub
        If DesinNoteDataGridView.SelectedRows.Count = 0 Then DesinNoteDataGridView.CurrentRow.Selected = True

        Dim index As Integer = DesinNoteDataGridView.SelectedRows(0).Index
        ' The top row has nowhere to go and is left alone.
        If index > 0 Then

            Dim temp As String

            For colid As Integer = 0 To DesinNoteDataGridView.Columns.Count - 1

                ' Only the contents move: every column's value is swapped with the row above,
                ' and the rows themselves keep their places in the grid.
                temp = DesinNoteDataGridView.Rows.Item(index).Cells(colid).Value.ToString

                'lets swap the values between the rows one upwards
                DesinNoteDataGridView.Rows.Item(index).Cells(colid).Value =
                                                    DesinNoteDataGridView.Rows.Item(index - 1).Cells(colid).Value

                DesinNoteDataGridView.Rows.Item(index - 1).Cells(colid).Value = temp

            Next

            ' Selection follows the moved contents to the row above.
            DesinNoteDataGridView.Rows.Item(index).Selected = False

            'select the previous row now. Actually the previous row has a copy of the status of the deselected row
            DesinNoteDataGridView.Rows.Item(index - 1).Selected = True

        End If
    End Sub

    ''' <summary>
    ''' command occurs on click of down button
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub ButtDown_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtDown.Click

        ' Unlike Up, Down does nothing when no row is selected.
        If DesinNoteDataGridView.SelectedRows.Count = 0 Then Exit Sub

        Dim index As Integer = DesinNoteDataGridView.SelectedRows(0).Index
        ' The last row cannot move down.
        If index < (DesinNoteDataGridView.Rows.Count - 1) Then

            Dim temp As String

            For colid As Integer = 0 To DesinNoteDataGridView.Columns.Count - 1

                temp = DesinNoteDataGridView.Rows.Item(index).Cells(colid).Value.ToString

                DesinNoteDataGridView.Rows.Item(index).Cells(colid).Value =
                                                    DesinNoteDataGridView.Rows.Item(index + 1).Cells(colid).Value

                DesinNoteDataGridView.Rows.Item(index + 1).Cells(colid).Value = temp
            Next

            ' Selection follows the moved contents one row down.
            DesinNoteDataGridView.Rows.Item(index).Selected = False
            DesinNoteDataGridView.Rows.Item(index + 1).Selected = True

        End If

    End Sub


    Private Sub FDesignNoteList_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown
        ' Positions the dialog once it is first shown, through
        ' CUtility.GetFormLocationAsPerScreen.
        CUtility.GetFormLocationAsPerScreen(Me)
    End Sub
End Class

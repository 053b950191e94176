Option Strict Off
Imports Autodesk.AutoCAD.ApplicationServices.Core
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime
Imports System.Text.RegularExpressions
Imports Microsoft.Office.Interop
Imports System.Math
Imports System.IO
Imports System.Xml.Serialization
Imports TalvaBex.ComponentData
Imports ObvaRia
Imports HyDrawCAD_Connections
Imports HyDrawCAD_CommonFunction
Imports HyDrawCAD2024_Utility.Settings.EnumUnitType
Imports HyDrawCAD2024_Utility

''' <summary>
''' Loads the first worksheet of a parts-list workbook into a list view and places library symbols
''' in the active drawing, for the selected row or for every row. ReadExcelFile builds the columns
''' and rows, guesses the code column into TxtModelCode and the quantity column into QTYColumnNo.
''' Both insert handlers turn that column text into a 1-based number and call InsertSymbol once per
''' unit, colouring rows green or red. Insert All also lays the symbols out, with
''' GetSybmolInsertionData and RelocateSybmol sharing a running corner, a wrap limit and a row
''' height. SetResourceManager must run before construction, since the constructor reads resManager.
''' </summary>
Friend Class fInsertfromBOM
    Dim selectedFileName As String   'selected Excel file's name with whole path
    ''' <summary>
    ''' Count of leading filled cells, taken from the first row read after a reset, that
    ''' ConvertArraytoStringArray uses to size each row array. ReadExcelFile resets it to zero
    ''' before reading the header row, and it is not reset between rows.
    ''' </summary>
    Dim usedColumnNumber As Integer
    ''' <summary>
    ''' Caption for message boxes raised from text-box validation and from InsertSymbol, read from
    ''' the resources in the constructor.
    ''' </summary>
    Private DIALOGBOXCAPTION As String
    ''' <summary>
    ''' The single live dialog handed out by GetInstance; the Disposed handler sets it back to
    ''' Nothing.
    ''' </summary>
    Private Shared myInstance As fInsertfromBOM
    ''' <summary>
    ''' Localized strings for every label and message; it is shared so it can be set before any
    ''' instance exists.
    ''' </summary>
    Private Shared resManager As VestLocalization.ResManager
    ''' <summary>
    ''' Parts-list settings deserialized by LoadPartslistFormats; the Load handler reads its default
    ''' format to prefill the row and column boxes.
    ''' </summary>
    Private oPartsList As ListSettings
    ''' <summary>
    ''' 1-based list-view column of the quantity, or 0 when no quantity header has been matched, in
    ''' which case each row inserts one symbol.
    ''' </summary>
    Dim QTYColumnNo As Integer = 0
    ''' <summary>
    ''' Chooses between model-code and part-number lookup; it also picks the header names, messages
    ''' and log texts used. The Load handler clears it when the search-criteria file asks for part
    ''' numbers.
    ''' </summary>
    Dim IsSearchByModelCode As Boolean = True

    ''' <summary>
    ''' Log window shown by View log; it is recreated there once disposed and closed when this
    ''' dialog closes.
    ''' </summary>
    Dim oLog As Log

    Public Shared Sub SetResourceManager(ByVal oResourceManager As VestLocalization.ResManager)
        resManager = oResourceManager
    End Sub

    ''' <summary>
    ''' Creates the dialog only when none exists; while one is alive it returns Nothing, so callers
    ''' must check the result before showing it.
    ''' </summary>
    Public Shared Function GetInstance() As fInsertfromBOM
        If myInstance Is Nothing Then
            myInstance = New fInsertfromBOM()
            Return myInstance
        End If
        Return Nothing
    End Function

    Private Sub ButtCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtCancel.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Picks a workbook and loads it through ReadExcelFile.
    ''' </summary>
    Private Sub ButtBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtBrowse.Click
        ' Reading needs a header or starting row number, since ReadExcelFile converts this text
        ' into the first row it reads.
        If TxtStartingRowNo.Text <> "" Then
            FileDialog.Filter = "Excel File (*.xls;*.xlsx;*.xlsm)|*.xls;*.xlsx;*.xlsm"
            FileDialog.Title = resManager.GetString("SelectPartsListExcelFile")
            ' Clearing the name stops the designer default text from appearing in the dialog's
            ' file box.
            FileDialog.FileName = String.Empty
            If FileDialog.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                If FileDialog.FileName <> String.Empty Then
                    selectedFileName = FileDialog.FileName
                    txtFileName.Text = selectedFileName
                    ReadExcelFile()
                End If
            End If
            ' Insert All is switched on only once a read produced rows; Insert waits for a row
            ' selection.
            If LVBOM.Items.Count > 0 Then
                ButtInsertAll.Enabled = True
            End If
            ' Runs after ReadExcelFile's own width pass, so the final widths follow the header
            ' text.
            LVBOM.AutoResizeColumns(System.Windows.Forms.ColumnHeaderAutoResizeStyle.HeaderSize)

        Else
            MsgBox(resManager.GetString("HeaderRowNumberShouldNotBeEmpty"))
        End If

    End Sub

    ''' <summary>
    ''' Starts Excel by late binding and reads the used range of the first worksheet. It makes one
    ''' column per non-empty cell in the chosen row and one list item per non-empty row, then closes
    ''' the workbook and quits Excel in Finally. Any exception other than a start-up failure ends in
    ''' the single invalid-parts-list message.
    ''' </summary>
    Private Sub ReadExcelFile()
        LVBOM.View = System.Windows.Forms.View.Details
        LVBOM.Items.Clear()

        ' Declared as Object so the Excel members are bound at run time, which Option Strict Off
        ' allows.
        Dim oExcel As Object
        Dim oBook As Object
        Dim oSheet As Object
        Dim columnNumberOfModelCode As Integer = -1  'index start with zero
        Try
            Try
                'Start Excel and open the parts list file
                oExcel = CreateObject("Excel.Application")
            Catch ex As System.Exception
                MsgBox(resManager.GetString("CouldNotOpenExcel") & Environment.NewLine & ex.Message, Title:=Me.Text, Buttons:=MsgBoxStyle.Critical)
                ' Exit Sub still runs the Finally block, where the objects that were never set are
                ' skipped.
                Exit Sub
            End Try
            oBook = oExcel.Workbooks.Open(selectedFileName.Trim)

            oSheet = oBook.Worksheets.Item(1)  'this will consider first sheet only.
            Dim oRange As Excel.Range

            ' UsedRange limits the row loops below to the rows Excel counts as used.
            oRange = oSheet.UsedRange

            Dim startingRowNumber As Integer
            LVBOM.Items.Clear()
            LVBOM.Columns.Clear()
            ' Reset before the header row so the column count starts fresh for this file.
            usedColumnNumber = 0
            If TxtStartingRowNo.Text <> "" Then
                ' The text is converted implicitly; the row box's TextChanged handler already
                ' keeps it a positive whole number.
                startingRowNumber = TxtStartingRowNo.Text
            Else
                startingRowNumber = 1
            End If
            Dim oResultRange As Excel.Range = oRange.EntireRow(startingRowNumber)
            ' Cells.Value of a single row comes back as a two-dimensional array indexed as (1,
            ' column) from 1, which ConvertArraytoStringArray relies on.
            Dim arr As System.Array = oResultRange.Cells.Value
            Dim SStringArr() As String = ConvertArraytoStringArray(arr, startingRowNumber)
            If SStringArr IsNot Nothing Then
                ' Each non-empty header text becomes a column whose Name and Text are both the
                ' cell text.
                For i As Integer = 0 To SStringArr.Length - 1
                    If SStringArr(i) IsNot Nothing Then
                        If SStringArr(i) <> String.Empty Then
                            Dim ColNew As New ColumnHeader
                            ColNew.Name = SStringArr(i)
                            ColNew.Text = SStringArr(i)
                            LVBOM.Columns.Add(ColNew)

                            ' The last header that matches the active search mode wins, and its
                            ' index is still zero-based here. Matching ignores case through
                            ' ToUpperInvariant and accepts either the fixed names or the localized
                            ' resource name.
                            If IsSearchByModelCode = False Then
                                If SStringArr(i).ToUpperInvariant = "PART NUMBER" Or SStringArr(i).ToUpperInvariant = "PARTNUMBER" Or SStringArr(i).ToUpperInvariant = resManager.GetString("PartNumber").ToUpperInvariant Then
                                    columnNumberOfModelCode = i
                                Else
                                    'nothing
                                End If
                            Else
                                If SStringArr(i).ToUpperInvariant = "MODEL CODE" Or SStringArr(i).ToUpperInvariant = "MODELCODE" Or SStringArr(i).ToUpperInvariant = resManager.GetString("ModelCode").ToUpperInvariant Then
                                    columnNumberOfModelCode = i
                                Else
                                    'nothing
                                End If
                            End If

                            ' QTYColumnNo is stored 1-based, e.g. a quantity header in the third
                            ' cell gives 3. It is not reset here, so a match from an earlier file
                            ' stays until another match replaces it.
                            If SStringArr(i).ToUpperInvariant = "QTY" Or SStringArr(i).ToUpperInvariant = resManager.GetString("Quantity").ToUpperInvariant Or SStringArr(i).ToUpperInvariant = "Quantity".ToUpperInvariant Then
                                QTYColumnNo = i + 1
                            End If

                        End If
                    End If
                Next
                LVBOM.View = System.Windows.Forms.View.Details
            End If


            ' The guessed column is written in the style the box already holds. Text whose first
            ' character is a digit gets a number, anything else a letter: zero-based index 2 gives
            ' 3, or Chr(67) = "C". Only the single letters A to Z come out of this.
            If columnNumberOfModelCode <> -1 Then
                If Char.IsDigit(TxtModelCode.Text) = True Then
                    TxtModelCode.Text = columnNumberOfModelCode + 1
                Else
                    TxtModelCode.Text = Chr(columnNumberOfModelCode + 1 + 64)
                End If

            End If

            ' With headers on, the header row is left out of the items. When it is row 1 the items
            ' start at row 2; otherwise every used row except the header is listed, including rows
            ' above it.
            If ChkHeader.Checked = True Then
                If startingRowNumber = 1 Then
                    For i As Integer = startingRowNumber + 1 To oRange.Rows.Count
                        oResultRange = oRange.EntireRow(i)
                        arr = oResultRange.Cells.Value
                        SStringArr = ConvertArraytoStringArray(arr, i)
                        If SStringArr IsNot Nothing Then
                            LVBOM.Items.Add(New ListViewItem(SStringArr))
                        End If
                    Next
                Else

                    For i As Integer = 1 To oRange.Rows.Count
                        If i <> startingRowNumber Then
                            oResultRange = oRange.EntireRow(i)
                            arr = oResultRange.Cells.Value

                            SStringArr = ConvertArraytoStringArray(arr, i)
                            If SStringArr IsNot Nothing Then
                                LVBOM.Items.Add(New ListViewItem(SStringArr))
                            End If
                        End If
                    Next
                End If
                LVBOM.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Clickable
            Else

                ' Without headers the column captions still come from the starting row, which is
                ' listed as an item too, and rows above it are not shown.
                LVBOM.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None
                For i As Integer = startingRowNumber To oRange.Rows.Count

                    oResultRange = oRange.EntireRow(i)
                    arr = oResultRange.Cells.Value

                    SStringArr = ConvertArraytoStringArray(arr, i)
                    ' Rows whose cells in the counted range are all empty return Nothing and are
                    ' skipped, so list positions can differ from sheet rows.
                    If SStringArr IsNot Nothing Then
                        LVBOM.Items.Add(New ListViewItem(SStringArr))
                    End If

                Next
            End If
            ' Each column is fitted to its content but kept at least 6 pixels per header
            ' character, e.g. a 10-character header gets at least 60.
            If LVBOM.Columns.Count > 0 Then
                Dim Rowcount As Integer = 0
                Dim totalWidth As Integer = 0

                For Rowcount = 0 To LVBOM.Columns.Count - 1
                    LVBOM.Columns(Rowcount).AutoResize(System.Windows.Forms.ColumnHeaderAutoResizeStyle.ColumnContent)
                    If LVBOM.Columns(Rowcount).Width < LVBOM.Columns(Rowcount).Text.Length * 6 Then

                        LVBOM.Columns(Rowcount).Width = LVBOM.Columns(Rowcount).Text.Length * 6

                    End If
                    totalWidth = totalWidth + LVBOM.Columns(Rowcount).Width

                Next

                ' Spare width is shared equally among the columns, with 5 pixels held back. For
                ' example, a 547-pixel list with 300 pixels of columns over 3 columns gives (547 -
                ' 300 - 5) / 3 = 80.67, stored as 81 in the Integer.
                If totalWidth < LVBOM.Width Then
                    Dim w As Integer = (LVBOM.Width - totalWidth - 5) / (LVBOM.Columns.Count)
                    For Rowcount = 0 To LVBOM.Columns.Count - 1

                        LVBOM.Columns(Rowcount).Width = LVBOM.Columns(Rowcount).Width + w

                    Next
                End If

            Else
                ' No header columns were built, which happens when the chosen row holds no text.
                MsgBox(resManager.GetString("InvalidPartListFileCouldNotRetriveData"), Title:=Me.Text)
            End If

        Catch ex As System.Exception

            MsgBox(resManager.GetString("InvalidPartListFile"), Title:=Me.Text)
        Finally
            ' Runs on success, failure and early exit, so each time the workbook is closed and
            ' Excel is asked to quit.
            If oBook IsNot Nothing Then
                oBook.Close()
                oBook = Nothing
            End If

            If oSheet IsNot Nothing Then
                oSheet = Nothing
            End If

            If oExcel IsNot Nothing Then
                oExcel.Quit()
                oExcel = Nothing
            End If

        End Try
    End Sub

    ''' <summary>
    ''' Turns one Excel row array into strings for a list item. While usedColumnNumber is 0 it
    ''' counts the leading non-empty cells into it, and later calls reuse that count; it caps that
    ''' count at the array length, and copies cells 1 to usedColumnNumber into a zero-based array. Starting from
    ''' 0 with cells A to C filled, the result holds three texts plus a trailing Nothing slot, since
    ''' Dim x(n) has n + 1 elements. It returns Nothing when no cell in that range holds a value.
    ''' </summary>
    Private Function ConvertArraytoStringArray(ByRef oArr As Array, rowNo As Integer) As String()
        Try
            If usedColumnNumber = 0 Then
                For i As Integer = 1 To oArr.Length
                    If oArr(1, i) Is Nothing Then
                        Exit For
                    End If
                    usedColumnNumber = usedColumnNumber + 1
                Next
            End If

            If usedColumnNumber > oArr.Length Then
                usedColumnNumber = oArr.Length
            End If

            Dim rValue(usedColumnNumber) As String
            Dim hasData As Boolean = False

            For i As Integer = 1 To usedColumnNumber
                If oArr(1, i) IsNot Nothing Then
                    If Not Convert.ToString(oArr(1, i)) = String.Empty Then
                        rValue(i - 1) = oArr(1, i).ToString
                    Else
                        rValue(i - 1) = String.Empty
                    End If
                    hasData = True
                End If
            Next

            If hasData = True Then
                Return rValue
            Else
                Return Nothing
            End If
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            ' Only AutoCAD runtime exceptions are caught here; other errors reach ReadExcelFile's
            ' handler.
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Converts a 1-based column number into at most two letters, using DivRem by 26. For example,
    ''' 5 gives E; 26 gives quotient 1, remainder 0 and so Z; 28 gives 1, remainder 2 and so AB; 52
    ''' gives 2, remainder 0 and so AZ. Numbers below 1 give an empty string.
    ''' </summary>
    Public Function ColumnNameFromIndex(ByVal vNumber) As String
        If vNumber < 1 Then
            Return String.Empty
        End If
        Dim sAns As String = String.Empty 'Answer
        Dim remainder As Integer
        Dim number As Integer = Math.DivRem(vNumber, 26, remainder)
        If number > 0 Then
            If remainder = 0 Then
                If number > 1 Then
                    sAns = Chr(64 + number - 1) + "Z"
                Else
                    sAns = "Z"
                End If
            Else
                sAns = Chr(64 + number) + Chr(64 + remainder)
            End If
        Else
            sAns = Chr(64 + vNumber)
        End If

        Return sAns
    End Function

    ''' <summary>
    ''' Inserts the selected row's symbol as many times as its quantity, asking the user for each
    ''' insertion point. The row turns green on success or red on the first failure.
    ''' </summary>
    Private Sub ButtInsert_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtInsert.Click
        If LVBOM.Items.Count = 0 Then
            MsgBox(resManager.GetString("NoItemToInsert"), Title:=Me.Text)
            Exit Sub
        End If
        Dim oColumnNumber As Integer = 0

        ' The column text can be a number or a letter. AscW reads only the first character, so "C"
        ' gives 67 - 64 = 3, and "CD" also gives 3.
        If TxtModelCode.Text <> String.Empty Then
            ' Under Option Strict Off the text is narrowed to its first character, so "12" counts
            ' as a number and CInt gives 12.
            If Char.IsDigit(TxtModelCode.Text) = True Then
                oColumnNumber = CInt(TxtModelCode.Text)
            Else
                oColumnNumber = AscW(TxtModelCode.Text.ToUpper) - 64
            End If
        End If

        If LVBOM.SelectedItems.Count = 0 Then
            MsgBox(resManager.GetString("SelectItemToInsert"), Title:=Me.Text)
            Exit Sub
        ElseIf TxtModelCode.Text = String.Empty Then
            If IsSearchByModelCode = True Then
                MsgBox(resManager.GetString("EnterModelCodeColumnNumber"), Title:=Me.Text)
            Else
                MsgBox(resManager.GetString("EnterPartNumberColumnNumber"), Title:=Me.Text)
            End If
            Exit Sub
        ElseIf oColumnNumber <= 0 Or oColumnNumber > LVBOM.Columns.Count Then
            If IsSearchByModelCode = True Then
                MsgBox(resManager.GetString("EnterValidModelCodeColumnNumber"), Title:=Me.Text)
            Else
                MsgBox(resManager.GetString("EnterValidPartNumberColumnNumber"), Title:=Me.Text)
            End If

            Exit Sub
        End If
        Dim oModelCode As String = String.Empty
        Dim oExtension As String = String.Empty
        Dim oAsso As String = String.Empty
        Dim oQty As String = String.Empty

        ' SubItems(0) is the item's own text, so column 1 reads Text and column n reads SubItems(n
        ' - 1).
        If oColumnNumber = 1 Then
            If LVBOM.SelectedItems(0).Text = String.Empty Then
                Exit Sub
            End If
            oModelCode = LVBOM.SelectedItems(0).Text.Trim
        ElseIf TxtModelCode.Text <> String.Empty And oColumnNumber <= LVBOM.Columns.Count Then
            oModelCode = LVBOM.SelectedItems(0).SubItems(oColumnNumber - 1).Text.Trim
        Else
            If IsSearchByModelCode = True Then
                MsgBox(resManager.GetString("EnterModelCodeColumnNumber"), Title:=Me.Text)
            Else
                MsgBox(resManager.GetString("EnterPartNumberColumnNumber"), Title:=Me.Text)
            End If

            Exit Sub
        End If

        If oModelCode = String.Empty Then
            If IsSearchByModelCode = True Then
                MsgBox(resManager.GetString("ModelCodeIsEmpty"), Title:=Me.Text)
            Else
                MsgBox(resManager.GetString("PartNumberIsEmpty"), Title:=Me.Text)
            End If

            Exit Sub
        End If

        If oModelCode <> String.Empty Then
            Try
                ' The dialog is hidden so the drawing is free for the point prompts. Finally shows
                ' it again on every exit, including the early Exit Sub on a bad quantity.
                Me.Visible = False
                Dim acDoc As Document = Core.Application.DocumentManager.MdiActiveDocument
                Dim InsertSymbolId As ObjectId

                ' Without a matched quantity column, one symbol is inserted. The cell text is
                ' converted implicitly, and text that does not convert throws and marks the row
                ' red. A quantity of 0 or less makes the loop below run no times.
                Dim qty As Integer = 1
                Try
                    If QTYColumnNo = 1 Then
                        qty = LVBOM.SelectedItems(0).Text.Trim
                    ElseIf QTYColumnNo > 1 Then
                        qty = LVBOM.SelectedItems(0).SubItems(QTYColumnNo - 1).Text.Trim
                    End If
                Catch ex As System.Exception
                    LVBOM.SelectedItems(0).BackColor = Color.Red
                    Exit Sub
                End Try

                For QTYInd As Integer = 1 To qty

                    ' The row index is passed only for log messages, which show it plus 1.
                    If InsertSymbol(oModelCode, 0, 0, InsertSymbolId, True, LVBOM.SelectedItems(0).Index) = True Then
                        LVBOM.SelectedItems(0).BackColor = Color.PaleGreen
                        ' The display properties of each new block are refreshed right after its
                        ' insertion.
                        Dim symbolProp As SymbolProperty = New SymbolProperty(acDoc)
                        symbolProp.UpdateAllDisplayPropertyValue(InsertSymbolId)
                        symbolProp = Nothing
                    Else
                        LVBOM.SelectedItems(0).BackColor = Color.Red
                        Exit For
                    End If

                Next
                MiscMethods.acedPostCommandPrompt()
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                LVBOM.SelectedItems(0).BackColor = Color.Red
                MsgBox(ex.Message, Title:=DIALOGBOXCAPTION)
            Finally
                Me.Visible = True
            End Try

        End If
    End Sub

    ''' <summary>
    ''' Inserts every listed row. The first symbol goes at a point the user picks. For later symbols
    ''' the user either picks points or chooses the Automatic keyword, after which every remaining
    ''' symbol is moved by RelocateSybmol into a left-to-right layout that wraps at xMax. Failed
    ''' rows turn red and, where the reason is known, are logged; result decides in Finally whether
    ''' the dialog comes back or is disposed.
    ''' </summary>
    Private Sub ButtInsertAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtInsertAll.Click

        ' Stays True unless a row or a check fails. Finally disposes the form while it is still
        ' True.
        Dim result As Boolean = True

        Try
            If LVBOM.Items.Count = 0 Then
                MsgBox(resManager.GetString("NoItemToInsert"), Title:=Me.Text)
                result = False
                Exit Sub
            End If

            Dim oColumnNumber As Integer = 0
            If TxtModelCode.Text <> String.Empty Then
                If Char.IsDigit(TxtModelCode.Text) = True Then
                    oColumnNumber = CInt(TxtModelCode.Text)
                Else
                    oColumnNumber = AscW(TxtModelCode.Text.ToUpper) - 64
                End If
            End If
            ' An empty box or "0" gives 0 and is rejected here, and the box is cleared.
            If oColumnNumber <= 0 Then
                MsgBox(resManager.GetString("EnterValidColumnNumber"), Title:=Me.Text)
                TxtModelCode.Text = String.Empty
                result = False
                Exit Sub
            End If

            If TxtModelCode.Text = String.Empty Then
                If IsSearchByModelCode = True Then
                    MsgBox(resManager.GetString("EnterModelCodeColumnNumber"), Title:=Me.Text)
                Else
                    MsgBox(resManager.GetString("EnterPartNumberColumnNumber"), Title:=Me.Text)
                End If

                Exit Sub
            ElseIf oColumnNumber > LVBOM.Columns.Count Then

                If IsSearchByModelCode = True Then
                    MsgBox(resManager.GetString("EnterValidModelCodeColumnNumber"), Title:=Me.Text)
                Else
                    MsgBox(resManager.GetString("EnterValidPartNumberColumnNumber"), Title:=Me.Text)
                End If

                result = False
                Exit Sub
            End If

            ' The buttons are disabled while the loop runs; Finally re-enables them.
            ButtCancel.Enabled = False
            ButtInsert.Enabled = False
            ButtInsertAll.Enabled = False
            Me.Visible = False
            Dim acDoc As Document = Core.Application.DocumentManager.MdiActiveDocument
            Dim acDocEditor As Editor = acDoc.Editor
            ' Wrap limit for the automatic layout, reset from the first placed symbol.
            Dim xMax As Double = 100
            ' FirstInsertion marks that the first symbol has been placed; IsFirstInsertion marks
            ' that the user chose automatic placement.
            Dim FirstInsertion As Boolean = False

            Dim IsFirstInsertion As Boolean = False
            Dim Path As Autodesk.AutoCAD.DatabaseServices.ObjectId
            ' Holds the maximum extents point of the last laid-out symbol; RelocateSybmol places
            ' the next symbol relative to it.
            Dim InsertedItemLeftCornerMax As Point3d
            ' MaxHeight is the tallest Y span so far in the layout; PrevHeight is the Y span of
            ' the last relocated symbol.
            Dim MaxHeight As Double
            Dim PrevHeight As Double
            Dim _last_insert_x As Double
            Dim _last_insert_y As Double
            Dim oSettings As HyDrawCAD2024_Utility.Settings
            ' The drawing units decide the gap added to xMax after the first symbol.
            oSettings = CUtility.ReadData(Core.Application.DocumentManager.MdiActiveDocument)
            Dim symbolProp As SymbolProperty = New SymbolProperty(acDoc)

            ' The log reports list index i as row i + 1, which can differ from the sheet row when
            ' rows were skipped or swapped.
            For i As Integer = 0 To LVBOM.Items.Count - 1
                Dim oModelCode As String = String.Empty
                Dim oExtension As String = String.Empty
                Dim oAsso As String = String.Empty
                Dim oQty1 As String = String.Empty

                If oColumnNumber = 1 Then
                    oModelCode = LVBOM.Items(i).Text.Trim
                ElseIf TxtModelCode.Text <> String.Empty And oColumnNumber <= LVBOM.Columns.Count And oColumnNumber > 0 Then
                    oModelCode = LVBOM.Items(i).SubItems(oColumnNumber - 1).Text.Trim
                End If

                ' An empty code logs the row, colours it red and moves on to the next row.
                If oModelCode = String.Empty Then
                    If IsSearchByModelCode = True Then
                        AddLogText("Row No. " & (i + 1) & " : " & resManager.GetString("ModelCodeIsEmpty"))
                    Else
                        AddLogText("Row No. " & (i + 1) & " : " & resManager.GetString("PartNumberIsEmpty"))
                    End If

                    LVBOM.Items(i).BackColor = Color.Red
                    result = False
                    Continue For
                End If

                ' A blank or non-numeric quantity marks the row red without a log entry.
                Dim qty As Integer = 1
                Try
                    If QTYColumnNo = 1 Then
                        qty = LVBOM.Items(i).Text.Trim
                    ElseIf QTYColumnNo > 1 Then
                        qty = LVBOM.Items(i).SubItems(QTYColumnNo - 1).Text.Trim
                    End If
                Catch ex As System.Exception
                    LVBOM.Items(i).BackColor = Color.Red
                    result = False
                    Continue For
                End Try

                For QTYInd As Integer = 1 To qty

                    ' Only the first symbol of the whole run is inserted with AskInsertionPoint
                    ' set to True; every later call passes a stored or picked point.
                    If FirstInsertion = False Then
                        If InsertSymbol(oModelCode, 0, 0, Path, True, i) = True Then
                            LVBOM.Items(i).BackColor = Color.PaleGreen
                            GetSybmolInsertionData(acDoc, Path, InsertedItemLeftCornerMax, MaxHeight)

                            ' xMax sets the right edge for wrapping. When DrawingUnit is MM it
                            ' is the first symbol's maximum X plus Math.Round(10 ×
                            ' 0.03937007874015748, 6) = 0.393701; otherwise it is that X plus 10.
                            If oSettings.DrawingUnit = HyDrawCAD2024_Utility.Settings.EnumUnitType.MM Then
                                xMax = InsertedItemLeftCornerMax.X + Math.Round((10 * 0.03937007874015748), 6)
                            Else
                                xMax = InsertedItemLeftCornerMax.X + 10
                            End If
                            FirstInsertion = True
                        Else

                            LVBOM.Items(i).BackColor = Color.Red
                            result = False
                            ' Exit For leaves only the quantity loop; the outer loop goes on to
                            ' the next row.
                            Exit For
                        End If

                    Else
                        ' Until Automatic is chosen, each symbol prompts for a point, with
                        ' Automatic offered as the default keyword.
                        If IsFirstInsertion = False Then
                            'Take insertion point from User 
                            Try
                                Dim pPtOpts As PromptPointOptions = New PromptPointOptions(vbLf & resManager.GetString("SpecifyNextInsertionPointOr") & " ")
                                pPtOpts.Keywords.Add(resManager.GetString("Automatic"))
                                pPtOpts.Keywords.Default = resManager.GetString("Automatic")
                                Dim pPtRes As PromptPointResult = acDocEditor.GetPoint(pPtOpts)
                                ' Cancelling, or any other status, ends this row's quantity loop,
                                ' and the next row prompts again.
                                If Not pPtRes.Status = PromptStatus.OK And Not pPtRes.Status = PromptStatus.Keyword Then
                                    Exit For
                                End If

                                ' Choosing Automatic switches to automatic layout for the rest of
                                ' the run. The symbol is inserted at the stored corner and moved
                                ' by RelocateSybmol, with MaxHeight passed as the previous height.
                                ' Its corner and Y span then become the base for the next symbol.
                                If pPtRes.Status = PromptStatus.Keyword Then
                                    IsFirstInsertion = True
                                    _last_insert_x = InsertedItemLeftCornerMax.X
                                    _last_insert_y = InsertedItemLeftCornerMax.Y
                                    If InsertSymbol(oModelCode, _last_insert_x, _last_insert_y, Path, False, i) = True Then
                                        LVBOM.Items(i).BackColor = Color.PaleGreen
                                        RelocateSybmol(acDoc, Path, xMax, InsertedItemLeftCornerMax, MaxHeight, symbolProp, MaxHeight)
                                        symbolProp.UpdateAllDisplayPropertyValue(Path)
                                        GetSybmolInsertionData(acDoc, Path, InsertedItemLeftCornerMax, PrevHeight)
                                    Else
                                        LVBOM.Items(i).BackColor = Color.Red
                                        result = False
                                        Exit For
                                    End If
                                ElseIf pPtRes.Status = PromptStatus.OK Then
                                    ' A picked point places the symbol there without moving it.
                                    ' The stored corner is not updated, so a later automatic
                                    ' layout continues from the first or the last automatically
                                    ' placed symbol.
                                    _last_insert_x = pPtRes.Value.X
                                    _last_insert_y = pPtRes.Value.Y
                                    If InsertSymbol(oModelCode, _last_insert_x, _last_insert_y, Path, False, i) = True Then
                                        LVBOM.Items(i).BackColor = Color.PaleGreen
                                    Else
                                        LVBOM.Items(i).BackColor = Color.Red
                                        result = False
                                        Exit For
                                    End If
                                End If


                            Catch ex As System.Exception
                                AddLogText("Row No. " & (i + 1) & " : " & ex.Message)
                                LVBOM.Items(i).BackColor = Color.Red
                                result = False
                                Exit For
                            End Try

                        Else
                            ' Automatic mode: insert at the last corner, move the symbol next to
                            ' the previous one, and keep its corner and Y span for the next step.
                            _last_insert_x = InsertedItemLeftCornerMax.X
                            _last_insert_y = InsertedItemLeftCornerMax.Y
                            If InsertSymbol(oModelCode, _last_insert_x, _last_insert_y, Path, False, i) = True Then
                                LVBOM.Items(i).BackColor = Color.PaleGreen
                                RelocateSybmol(acDoc, Path, xMax, InsertedItemLeftCornerMax, MaxHeight, symbolProp, PrevHeight)
                                GetSybmolInsertionData(acDoc, Path, InsertedItemLeftCornerMax, PrevHeight)
                            Else
                                LVBOM.Items(i).BackColor = Color.Red
                                result = False
                                Exit For
                            End If
                        End If
                    End If

                Next

            Next

            symbolProp = Nothing
        Catch ex As System.Exception
            ' On an exception these restore steps run here and then again in Finally.
            MiscMethods.acedPostCommandPrompt()

            ButtCancel.Enabled = True
            ButtInsert.Enabled = True
            ButtInsertAll.Enabled = True

            If Not result = True Then
                Me.Visible = True
                ButtInsert.Enabled = True
                ButtInsertAll.Enabled = True
                ButtCancel.Enabled = True
            Else
                ' MyBase.Dispose closes the dialog, and the Disposed handler then clears
                ' myInstance.
                MyBase.Dispose()
            End If
        Finally
            MiscMethods.acedPostCommandPrompt()

            ButtCancel.Enabled = True
            ButtInsert.Enabled = True
            ButtInsertAll.Enabled = True

            ' When any row failed, the dialog stays open with its red rows for another try; a run
            ' with no failures disposes the form.
            If Not result = True Then
                Me.Visible = True
                ButtInsert.Enabled = True
                ButtInsertAll.Enabled = True
                ButtCancel.Enabled = True
            Else
                MyBase.Dispose()
            End If

        End Try

    End Sub

    ''' <summary>
    ''' Reads a block's geometric extents in its own transaction: MaxHeight gets the Y span and
    ''' LeftConrner the maximum point. For example, extents from (2, 1) to (6, 4) give a height of 3
    ''' and a corner of (6, 4). If AutoCAD throws, the transaction is aborted.
    ''' </summary>
    Private Sub GetSybmolInsertionData(ByVal acDoc As Document, ByVal SymbolID As ObjectId, ByRef LeftConrner As Point3d, ByRef MaxHeight As Double)
        Dim acTransAction As Transaction = acDoc.Database.TransactionManager.StartTransaction()
        Try
            Dim br As BlockReference = CType(acTransAction.GetObject(SymbolID, OpenMode.ForRead), BlockReference)
            Dim br_BoundBox As Extents3d = br.GeometricExtents
            MaxHeight = br_BoundBox.MaxPoint.Y - br_BoundBox.MinPoint.Y

            LeftConrner = br.GeometricExtents.MaxPoint
            acTransAction.Commit()
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            acTransAction.Abort()
        Finally
            acTransAction.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Moves a just-inserted block so that its lower-left extents point sits 0.25 right of the
    ''' previous symbol and prevHeight below the previous maximum Y. When its X span would pass
    ''' xMax, it wraps to X = 0 and moves up by MaxHeight + 0.25. Example: previous corner (12, 8),
    ''' prevHeight 3, X span 4, MaxHeight 3 and xMax 15 give (12.25, 5); since 12.25 + 4 &gt; 15,
    ''' the block goes to (0, 8.25). MaxHeight grows to the largest Y span seen.
    ''' </summary>
    Private Sub RelocateSybmol(ByVal acDoc As Document, ByVal SymbolID As ObjectId, ByVal xMax As Double, ByRef LeftConrner As Point3d, ByRef MaxHeight As Double, ByVal symbolProp As SymbolProperty, ByVal prevHeight As Double)

        Dim acTransAction As Transaction = acDoc.Database.TransactionManager.StartTransaction()
        Try
            Dim br As BlockReference = CType(acTransAction.GetObject(SymbolID, OpenMode.ForWrite), BlockReference)

            Dim br_BoundBox As Extents3d = br.GeometricExtents
            ' SymbolHeight holds the X span and SymbolWidth the Y span, and they are used that way
            ' below.
            Dim SymbolHeight As Double = (br_BoundBox.MaxPoint.X - br_BoundBox.MinPoint.X)
            Dim SymbolWidth As Double = (br_BoundBox.MaxPoint.Y - br_BoundBox.MinPoint.Y)

            Dim SymbolX As Double = LeftConrner.X
            Dim SymbolY As Double = LeftConrner.Y - prevHeight

            SymbolX = SymbolX + 0.25
            If (MaxHeight < SymbolWidth) Then
                MaxHeight = SymbolWidth
            End If
            If SymbolX + SymbolHeight > xMax Then
                SymbolX = 0
                SymbolY = SymbolY + MaxHeight + 0.25

            End If

            Dim newSymbolLeftCorner As Point3d = New Point3d(SymbolX, SymbolY, 0)

            Dim oTransMatrix As Matrix3d
            ' A displacement from the current minimum extents point to the target moves the whole
            ' block without rotating or scaling it.
            oTransMatrix = Matrix3d.Displacement(br_BoundBox.MinPoint.GetVectorTo(newSymbolLeftCorner))
            br.TransformBy(oTransMatrix)
            ' ReDrawSymbolsBalloons runs inside the same transaction, on the moved block, before
            ' the new corner is read.
            symbolProp.ReDrawSymbolsBalloons(acTransAction, br, True, True)
            acTransAction.TransactionManager.QueueForGraphicsFlush()

            LeftConrner = br.GeometricExtents.MaxPoint
            acTransAction.Commit()
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            acTransAction.Abort()
        Finally
            acTransAction.Dispose()
        End Try


        ' Refreshes the view after the commit, so each move shows before the next prompt or
        ' insertion.
        acDoc.Editor.UpdateScreen()
    End Sub

    ''' <summary>
    ''' Appends a message to Log.LogText with a blank line between entries; this dialog's FormClosed
    ''' handler empties it.
    ''' </summary>
    Private Sub AddLogText(ByVal LogText As String)
        If Log.LogText <> "" Then
            Log.LogText = Log.LogText & vbNewLine & vbNewLine & LogText
        Else
            Log.LogText = LogText
        End If
    End Sub

    ''' <summary>
    ''' Finds the symbol for one code and inserts it. The code is looked up by model code or part
    ''' number, and several matches open FSelectSymbol to choose one. The library row gives the data
    ''' and drawing folders, the symbol details give the path, application and component type, and
    ''' CInsertSymbol then inserts the symbol. It returns True with SymbolId set on success; lookup
    ''' failures log a message and return False.
    ''' </summary>
    Private Function InsertSymbol(ByVal modelCode As String, ByVal x As Double, ByVal y As Double, ByRef SymbolId As ObjectId, ByVal oAskInsertionPoint As Boolean, ByVal RowNumber As Integer) As Boolean
        Dim cData As New TalvaBex.ComponentData
        Dim dataTbl As New DataTable

        If IsSearchByModelCode = True Then
            dataTbl = cData.GetSymbolNamesFromModelCode(modelCode)
        Else
            dataTbl = cData.GetSymbolNamesFromPartNumber(modelCode)

        End If


        Dim drawingName As String = String.Empty
        Dim dData As TalvaBex.HyDrawGenData
        ' No match: the failure is logged with the row as RowNumber + 1 and the code in quotes.
        If dataTbl.Rows.Count = 0 Then
            If IsSearchByModelCode = True Then

                AddLogText("Row No. " & (RowNumber + 1) & " : " & resManager.GetString("ModelCode") & " '" & modelCode & "' " & resManager.GetString("DoesNotExistsInTheLibraryOrNoSymboIIsLinkedWithIt"))
            Else
                AddLogText("Row No. " & (RowNumber + 1) & " : " & resManager.GetString("PartNumber") & " '" & modelCode & "' " & resManager.GetString("DoesNotExistsInTheLibraryOrNoSymboIIsLinkedWithIt"))

            End If

            GoTo NoVariant
        End If

        Dim LibID As Integer

        ' Several matches: the user's choice is matched back to its row by SymbolName. An empty
        ' choice fails, and a name with no matching row leaves LibID at 0.
        If dataTbl.Rows.Count > 1 Then
            FSelectSymbol.SetResourceManager(resManager)
            Dim frmChooseVariant As New FSelectSymbol(dataTbl, modelCode, IsSearchByModelCode)
            frmChooseVariant.ShowDialog()
            drawingName = frmChooseVariant.SelectedDrawingName()

            If drawingName <> String.Empty Then
                For Each r As Integer In Enumerable.Range(0, dataTbl.Rows.Count)
                    If dataTbl.Rows(r).Item("SymbolName").ToString = drawingName Then
                        LibID = Int32.Parse(dataTbl.Rows(r).Item("LibraryID"))
                        Exit For
                    End If
                Next
            Else
                GoTo NoVariant
            End If

        Else
            drawingName = dataTbl.Rows(0).Item("SymbolName").ToString
            LibID = Int32.Parse(dataTbl.Rows(0).Item("LibraryID"))
        End If
        dataTbl = Nothing
        dData = New TalvaBex.HyDrawGenData

        ' A zero LibraryID falls back to the library named "Hydraulic Symbols"; if that lookup
        ' also gives 0, the insertion fails.
        If LibID = 0 Then
            LibID = dData.GetLibraryID("Hydraulic Symbols")
        End If

        If LibID = 0 Then
            AddLogText(resManager.GetString("TheSymbolDoesnotExistInYourLibrary"))
            GoTo NoVariant
        Else
            dataTbl = dData.GetLibraryDetail(LibID)
            If dataTbl.Rows.Count = 0 Then
                AddLogText(resManager.GetString("TheSymbolDoesnotExistInYourLibrary"))
                GoTo NoVariant
            End If
        End If

        Dim oUtility As New HyDrawCAD2024_Utility.CUtility

        Dim DatabaseName As String


        Dim DataLibraryPath As String
        Dim LibraryName As String
        ' Only the first library-detail row is used.
        DatabaseName = dataTbl.Rows(0).Item("DatabaseName")
        DataLibraryPath = dataTbl.Rows(0).Item("SymbolLibraryPath")
        LibraryName = dataTbl.Rows(0).Item("LibraryName")
        Dim SymbolLibraryDataPath As String = String.Empty
        Dim SymbolDrawingPath As String = String.Empty

        'CHECK WHETHER THIS IS SUBSYSTEM DATA

        If dataTbl.Rows(0).Item("IsSubSystem") = True Then
            ' Subsystem libraries sit under the subsystem data path; other libraries sit under the
            ' symbol library path plus this library's folder. For example, library path L and
            ' folder P give L\P\MenuData\ followed by the database name, and L\P\Symbols.
            SymbolLibraryDataPath = oUtility.SubSystemDataPath & "\MenuData\" & DatabaseName
            SymbolDrawingPath = oUtility.SubSystemDataPath & "\Symbols"

        Else
            SymbolLibraryDataPath = oUtility.SymbolLibraryPath & "\" & DataLibraryPath & "\MenuData\" & DatabaseName
            SymbolDrawingPath = oUtility.SymbolLibraryPath & "\" & DataLibraryPath & "\Symbols"

        End If

        dataTbl = Nothing
        Dim slctdata As New TalvaBex.SymbolLibraryData(SymbolLibraryDataPath)
        Dim blockTable As DataTable
        ' The symbol-library data reader is disposed right after fetching the rows for this
        ' drawing name.
        blockTable = slctdata.GetSymbolDetailsByDrawingName(drawingName)
        slctdata.Dispose()
        slctdata = Nothing

        Dim PathName As String = String.Empty
        Dim FileName As String = String.Empty
        Dim AppID As Integer
        Dim comptypeID As Integer
        Dim DwgPath As String


        If (Not (blockTable) Is Nothing) Then

            ' Every row overwrites PathName, AppID and comptypeID, so the last row's values are
            ' the ones used.
            For i As Integer = 0 To blockTable.Rows.Count - 1
                Try
                    PathName = blockTable.Rows(i).Item("Path")
                    AppID = blockTable.Rows(i).Item("ApplicationID")
                    comptypeID = oUtility.isNullThenBlank(blockTable.Rows(i).Item("ComponentTypeID"))
                Catch ex As Autodesk.AutoCAD.Runtime.Exception

                End Try
            Next

            Dim oInsertSymbol As CInsertSymbol


            oInsertSymbol = New CInsertSymbol
            ' The folder is built as the Path folder inside Symbols, then Path again followed by
            ' "dwg", e.g. Path "Valves" gives ...\Symbols\Valves\Valvesdwg.
            DwgPath = SymbolDrawingPath & "\" & PathName & "\" & PathName & "dwg"
            oInsertSymbol.DrawingFolderPath = DwgPath
            oInsertSymbol.DrawingName = drawingName & ".dwg"
            oInsertSymbol.SymbolType = dData.GetApplicationName(AppID)
            oInsertSymbol.ComponentType = cData.GetCompTypeFromCompTypeID(comptypeID)
            ' ButtInsert and the first Insert All symbol pass True with 0, 0; later symbols pass
            ' False with a stored or picked point.
            oInsertSymbol.AskInsertionPoint = oAskInsertionPoint
            oInsertSymbol.InsertPointX = x
            oInsertSymbol.InsertPointY = y
            oInsertSymbol.DataLibrary = LibraryName
            oInsertSymbol.SymbolType = dData.GetApplicationName(AppID)

            ' The looked-up value goes into ModelCode or PartNumber to match the search mode.
            If IsSearchByModelCode = True Then
                oInsertSymbol.ModelCode = modelCode
            Else
                oInsertSymbol.PartNumber = modelCode
            End If

            dData.Dispose()
            dData = Nothing

            cData.Dispose()
            cData = Nothing

            ' On failure, the FileName text filled by the call is shown under DIALOGBOXCAPTION,
            ' and nothing is logged.
            If oInsertSymbol.InsertSymbol(SymbolId, FileName, False) = False Then
                MsgBox(FileName, Title:=DIALOGBOXCAPTION)
                oInsertSymbol = Nothing
                Return False
            Else
                oInsertSymbol = Nothing

                ' update existing HyDrawSystem
                HyDrawCAD_ObjectsManager.HyDrawObjectsManager.UpdateActiveHyDrawSystem(SymbolId, Nothing, Nothing)

                oUtility = Nothing
                Return True
            End If

        Else
            oUtility = Nothing
            AddLogText(resManager.GetString("TheSymbolDoesnotExistInYourLibrary"))
            Return False
        End If


' Common failure exit for the GoTo branches above.
NoVariant:
        Return False

    End Function

    ''' <summary>
    ''' Needs resManager set beforehand through SetResourceManager, because it localizes the control
    ''' texts, reads the caption and creates the log window.
    ''' </summary>
    Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        resManager.UpdateFromResourceFile(Me.Controls, Me.Text)

        DIALOGBOXCAPTION = resManager.GetString("InsertFromPartsList")
        oLog = New Log

    End Sub

    ''' <summary>
    ''' True only for one or more ASCII letters; an empty string does not match.
    ''' </summary>
    Private Function IsAlphabetic(ByVal str As String)
        Dim ex As New Regex("^[a-zA-Z]+$")
        Return ex.IsMatch(str)

    End Function

    ''' <summary>
    ''' Keeps the column box to a number or letters. Anything else shows a message and clears the
    ''' box, which raises this event again with empty text and stops there. IsNumeric also accepts
    ''' values such as 1.5 here.
    ''' </summary>
    Private Sub TxtColName_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TxtModelCode.TextChanged
        If Me.TxtModelCode.Text.Trim <> String.Empty Then
            If IsNumeric(Me.TxtModelCode.Text) = False Then
                If IsAlphabetic(Me.TxtModelCode.Text) = False Then
                    MsgBox(resManager.GetString("EnterAValidColumnNumber"), Title:=DIALOGBOXCAPTION)
                    TxtModelCode.Text = String.Empty
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Clearing the instance lets GetInstance create a new dialog once this one is gone.
    ''' </summary>
    Private Sub fInsertfromBOM_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Disposed
        myInstance = Nothing
    End Sub

    Private Sub LVBOM_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles LVBOM.SelectedIndexChanged
        ' Insert is enabled on the first selection and stays enabled when the selection clears;
        ' ButtInsert_Click checks for a selection itself.
        If LVBOM.SelectedItems.Count > 0 Then
            ButtInsert.Enabled = True
        End If
    End Sub

    Private Sub fInsertfromBOM_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        CUtility.GetFormLocationAsPerScreen(Me)
    End Sub

    ''' <summary>
    ''' Restores the header choice, loads the parts-list formats and the search criteria, and
    ''' prefills the row and column boxes from the default format.
    ''' </summary>
    Private Sub fInsertfromBOM_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        LVBOM.AutoResizeColumns(System.Windows.Forms.ColumnHeaderAutoResizeStyle.ColumnContent)
        AddHandler LVBOM.DrawColumnHeader, AddressOf LVBOM_DrawColumnHeader
        AddHandler LVBOM.DrawItem, AddressOf LVBOM_DrawItem
        ' Setting Checked raises ChkHeader_CheckedChanged when the value changes, which sets the
        ' label text and saves the setting again.
        If My.Settings.IncludeHeader = True Then
            ChkHeader.Checked = True
        Else
            ChkHeader.Checked = False
        End If
        Dim hc As New HyDrawCAD2024_Utility.Settings
        hc = CUtility.ReadData(Core.Application.DocumentManager.MdiActiveDocument)

        ' LoadPartslistFormats must fill oPartsList before the default format is looked up.
        LoadPartslistFormats()
        Dim f As Formats = Nothing
        Dim DefaultFormatName As String = oPartsList.Lists("PartsList").DefaultFormat
        Dim AllFormats() As Formats = If(oPartsList.Lists("PartsList").Format, New Formats() {})
        ' Formats are matched against the default format name after trimming, and the first match
        ' wins.
        For Fi As Integer = 0 To AllFormats.Length - 1
            If AllFormats(Fi).Name.Trim = DefaultFormatName.Trim Then
                f = AllFormats(Fi)
                Exit For
            End If
        Next
        ' Filling TxtStartingRowNo swaps nothing, since no rows are loaded yet and
        ' LVBOM.Items.Count is 0.
        If f IsNot Nothing AndAlso Not f.TemplatePath = "" Then
            TxtStartingRowNo.Text = f.StartRow
            TxtModelCode.Text = f.StartColumn
        End If
        Dim s As SearchCriteria = ReadSearchCriteriaXmlFile()

        ' Only the exact upper-case value PARTNUMBER switches to part-number search; anything else
        ' keeps model-code search.
        If s.SearchUsing = "PARTNUMBER" Then
            IsSearchByModelCode = False
            Label2.Text = resManager.GetString("PartNumberColumn")
        End If
        hc = Nothing
    End Sub
    ''' <summary>
    ''' Deserializes the search criteria from the file path that CUtility gives. If an AutoCAD
    ''' runtime exception occurs, a new default SearchCriteria is returned; other exceptions reach
    ''' the caller.
    ''' </summary>
    Private Function ReadSearchCriteriaXmlFile() As SearchCriteria
        Dim s As New SearchCriteria
        Dim oCUtility As New CUtility

        Try
            Dim x As XmlSerializer
            Dim SearchCriteriaSettingsFile As String
            SearchCriteriaSettingsFile = oCUtility.SearchCriteriaSettingsFile

            x = New XmlSerializer(GetType(SearchCriteria))
            Dim reader As StreamReader = Nothing
            reader = New StreamReader(SearchCriteriaSettingsFile)
            Try
                s = CType(x.Deserialize(reader), SearchCriteria)
            Finally
                reader.Close()
            End Try
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
        End Try
        Return s
    End Function

    ''' <summary>
    ''' Deserializes the list settings into oPartsList and warns when none were read or when the
    ''' PartsList entry has no formats.
    ''' </summary>
    Private Sub LoadPartslistFormats()
        Dim x As XmlSerializer
        x = New XmlSerializer(GetType(ListSettings))
        Dim ListsSettingsFile As String
        With New CUtility
            ListsSettingsFile = .ListsSettingsFile
        End With
        Dim reader As StreamReader = New StreamReader(ListsSettingsFile)
        Try
            oPartsList = CType(x.Deserialize(reader), ListSettings)
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(resManager.GetString("NoPartsListFormatExistsCreateAPartsListFormatAndTryAgain"))
            Exit Sub
        Finally
            reader.Close()
        End Try
        If oPartsList.Lists("PartsList").Format Is Nothing Then
            MsgBox(resManager.GetString("NoPartsListFormatExistsCreateAPartsListFormatAndTryAgain"))
            Exit Sub
        End If
        reader.Close()
    End Sub


    ''' <summary>
    ''' Validates the row box as a positive whole number. When rows are already listed, it swaps the
    ''' listed row at that position into the column captions. Example: typing 3 over 10 items puts
    ''' item 2's texts into the captions, removes that item and appends the old captions as a new
    ''' last item. It runs when the box loses focus, so typing 12 swaps once, for 12.
    ''' </summary>
    Private Sub TxtStartingRowNo_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TxtStartingRowNo.Leave

        If TxtStartingRowNo.Text.Trim <> String.Empty Then
            Dim intValue As Integer = Nothing
            ' Non-integers, and zero or negative numbers, are cleared.
            If (Not Integer.TryParse(TxtStartingRowNo.Text, intValue)) Or TxtStartingRowNo.Text.Contains(".") = True Then
                MsgBox(resManager.GetString("EnterAValidRowNumber"), Title:=DIALOGBOXCAPTION)
                TxtStartingRowNo.Text = String.Empty
            ElseIf Integer.Parse(TxtStartingRowNo.Text) <= 0 Then
                MsgBox(resManager.GetString("RowNoShouldBeGraterThanZero"), Title:=DIALOGBOXCAPTION)
                TxtStartingRowNo.Text = String.Empty
            End If

            Dim intV As Integer = Nothing
            If (Integer.TryParse(TxtStartingRowNo.Text, intV)) Then

                Dim uColumnheaders() As String = Nothing
                ReDim uColumnheaders(LVBOM.Columns.Count - 1)
                For i As Integer = 0 To LVBOM.Columns.Count - 1
                    uColumnheaders(i) = LVBOM.Columns(i).Text
                Next

                Dim columnNumberOfModelCode As Integer = -1

                Dim nHeaderRow As Integer = Integer.Parse(TxtStartingRowNo.Text)
                ' Only a row number within the listed items causes a swap; larger values just pass
                ' validation.
                If nHeaderRow <= LVBOM.Items.Count Then

                    Dim titleLvi As ListViewItem = LVBOM.Items(0)
                    Dim newHeaderLvi As ListViewItem = LVBOM.Items(nHeaderRow - 1)
                    Dim uColumnSubHeaders() As String = Nothing
                    ReDim uColumnSubHeaders(LVBOM.Columns.Count - 1)
                    For i As Integer = 0 To LVBOM.Columns.Count - 1
                        uColumnSubHeaders(i) = newHeaderLvi.SubItems(i).Text
                    Next

                    Dim Ind As Integer = 0
                    For Each cHeader As ColumnHeader In LVBOM.Columns
                        cHeader.Text = uColumnSubHeaders(Ind)
                        If IsSearchByModelCode = False Then
                            ' The fixed and localized names are compared with the new captions.
                            ' The last match in the active mode sets the zero-based column.
                            If uColumnSubHeaders(Ind).ToUpperInvariant = "PART NUMBER" Or uColumnSubHeaders(Ind).ToUpperInvariant = "PARTNUMBER" Or uColumnSubHeaders(Ind).ToUpperInvariant = resManager.GetString("PartNumber").ToUpperInvariant Then
                                columnNumberOfModelCode = Ind
                            Else
                                'nothing
                            End If
                        Else
                            If uColumnSubHeaders(Ind).ToUpperInvariant = "MODEL CODE" Or uColumnSubHeaders(Ind).ToUpperInvariant = "MODELCODE" Or uColumnSubHeaders(Ind).ToUpperInvariant = resManager.GetString("ModelCode").ToUpperInvariant Then
                                columnNumberOfModelCode = Ind
                            Else
                                'nothing
                            End If
                        End If

                        ' QTY, the localized quantity name and "QUANTITY" are compared with the
                        ' new captions; the result is stored 1-based.
                        If uColumnSubHeaders(Ind).ToUpperInvariant = "QTY" Or uColumnSubHeaders(Ind).ToUpperInvariant = resManager.GetString("Quantity").ToUpperInvariant Or uColumnSubHeaders(Ind).ToUpperInvariant = "Quantity".ToUpperInvariant Then
                            QTYColumnNo = Ind + 1
                        End If
                        Ind = Ind + 1
                    Next
                    ' The chosen row leaves the items, and the old captions come back as the last
                    ' item.
                    LVBOM.Items.RemoveAt(nHeaderRow - 1)
                    Dim lvi As New ListViewItem(uColumnheaders)
                    LVBOM.Items.Add(lvi)
                    LVBOM.Refresh()
                End If


                ' Same number-or-letter rule as in ReadExcelFile.
                If columnNumberOfModelCode <> -1 Then
                    If Char.IsDigit(TxtModelCode.Text) = True Then
                        TxtModelCode.Text = columnNumberOfModelCode + 1
                    Else
                        TxtModelCode.Text = Chr(columnNumberOfModelCode + 1 + 64)
                    End If

                End If


            End If

        End If

    End Sub

    ''' <summary>
    ''' Relabels the row box to match the header choice and saves the choice in the user settings
    ''' for the next session.
    ''' </summary>
    Private Sub ChkHeader_CheckedChanged(sender As Object, e As EventArgs) Handles ChkHeader.CheckedChanged
        If ChkHeader.Checked = True Then
            LblStRowNo.Text = resManager.GetString("PartListHeaderRowAt")
            My.Settings.IncludeHeader = True
        Else
            LblStRowNo.Text = resManager.GetString("PartListStartingRowAt")
            My.Settings.IncludeHeader = False
        End If
        My.Settings.Save()
    End Sub

    ''' <summary>
    ''' Recreates the log window after it has been closed and shows it modeless through AutoCAD.
    ''' </summary>
    Private Sub BtnLog_Click(sender As Object, e As EventArgs) Handles BtnLog.Click
        If oLog.IsDisposed = True Or oLog Is Nothing Then
            oLog = New Log
        End If
        Autodesk.AutoCAD.ApplicationServices.Application.ShowModelessDialog(oLog)
    End Sub

    ''' <summary>
    ''' Empties the collected log text so the next dialog starts a fresh log, and closes the log
    ''' window if it is still open.
    ''' </summary>
    Private Sub fInsertfromBOM_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        Log.LogText = ""
        If oLog IsNot Nothing Then
            If oLog.IsDisposed = False Then
                oLog.Close()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Needed because the designer sets OwnerDraw. Paints each header light gray, leaving its
    ''' bottom 6 pixels unpainted, then draws the caption in black with the list's font.
    ''' </summary>
    Private Sub LVBOM_DrawColumnHeader(ByVal sender As Object, ByVal e As DrawListViewColumnHeaderEventArgs) Handles LVBOM.DrawColumnHeader

        Dim backgroundColor As Color = Color.LightGray

        ' Change background color
        Dim bounds As Rectangle = New Rectangle(e.Bounds.Location, New Size(e.Bounds.Width, e.Bounds.Height - 6))
        Using brush As SolidBrush = New SolidBrush(backgroundColor)
            e.Graphics.FillRectangle(brush, bounds)
        End Using

        ' Draw string
        Using brush As SolidBrush = New SolidBrush(Color.Black)
            e.Graphics.DrawString(e.Header.Text, LVBOM.Font, brush, e.Bounds)
        End Using
    End Sub

    ''' <summary>
    ''' Lets the system draw the items, so only the headers are custom painted.
    ''' </summary>
    Private Sub LVBOM_DrawItem(ByVal sender As Object, ByVal e As DrawListViewItemEventArgs) Handles LVBOM.DrawItem

        e.DrawDefault = True

    End Sub
End Class

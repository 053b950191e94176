Imports Microsoft.VisualBasic.ControlChars
Imports System.ComponentModel

Public Class ERPSettingsCtl
    ''' <summary>
    ''' Holds the cell texts of the first non-empty row of the sheet last read by
    ''' ReadDataFromExcelFile; CmbExcelSheet_SelectedIndexChanged turns these into the items of the
    ''' column checklist.
    ''' </summary>
    Dim strArrayColumnHeaders() As String
    ''' <summary>
    ''' Built by BtnOK_Click from the mapping grid and handed to SaveConfigFile for XML
    ''' serialization.
    ''' </summary>
    Dim oPropertiesList As ERPPropertiesList

    ''' <summary>
    ''' Recreated on every sheet read, with one row per non-empty sheet row; the header row is
    ''' included, so a sheet holding only headers gives a Rows.Count of 1.
    ''' </summary>
    Dim oExcelTable As DataTable
    ''' <summary>
    ''' Created lazily by GetComponentData and disposed in ERPSettingsCtl_ControlRemoved.
    ''' </summary>
    Dim oComponentData As TalvaBex.ComponentData
    ''' <summary>
    ''' Receives the XML path from SaveConfigFile through its ByRef parameter, so the success
    ''' message can show where the file went.
    ''' </summary>
    Dim oPath As String
    ''' <summary>
    ''' Late-bound Excel instance created in PopulateSheetsList and reused by ReadDataFromExcelFile
    ''' to reopen the workbook; Quit is called only in ERPSettingsCtl_ControlRemoved.
    ''' </summary>
    Dim oXLSApplication As Object
    ''' <summary>
    ''' Zero-based offset of the used range's first sheet column, so generated column names follow
    ''' the real sheet letters rather than starting at A.
    ''' </summary>
    Dim UsedRangeColStartIndex As Integer = 0

    'Following contains reference to the opened workbook
    Dim oXLSWorkBook As Object

    Dim resManager As VestLocalization.ResManager

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()
        resManager = New VestLocalization.ResManager
        ' Under the it-it culture the selection and map buttons are widened to 120 pixels, from
        ' the designer widths of 75 and 100.
        If resManager.GetCurrentCulture().ToString().ToLowerInvariant.Equals("it-it") Then
            Me.BtnSelection.Size = New Size(120, 25)
            Me.BtnMapProperty.Size = New Size(120, 25)
        End If
        Dim ctrCollection As Control.ControlCollection = Me.Controls
        resManager.UpdateFromResourceFile(ctrCollection, Me.Text)

        ' Add any initialization after the InitializeComponent() call.
    End Sub

    ''' <summary>
    ''' Any exception while reading the stored path is swallowed, and the text box keeps whatever it
    ''' showed before.
    ''' </summary>
    Public Sub LoadERPSettings()
        Try
            TxtLocalERPPath.Text = CommonFunc.oUtility.ERPPath

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Normalizes the text into an absolute URL and reports only whether System.Uri accepts it; the
    ''' caller's string is not changed because path is passed ByVal.
    ''' </summary>
    Public Function CheckValidURL(ByVal path As String) As Boolean
        Dim oCultureInfo As Globalization.CultureInfo = New Globalization.CultureInfo("en-US")
        If Not path.Contains("://") Then
            'To handle : instead of :// or :/ instaed of //
            If path.Contains(":/") Then
                path = path.Replace(":/", "://")
            ElseIf path.Contains(":") Then
                path = path.Replace(":", "://")
            End If
        End If
        If path.Contains("://") Then
            'To handle invalid protocol
            Dim tempUrlParts() As String = path.Split(New Char() {":"c})
            ' Upper-casing with the fixed en-US culture keeps the scheme comparison independent of
            ' the current UI culture.
            If tempUrlParts(0).ToUpper(oCultureInfo) <> "http".ToUpper(oCultureInfo) And _
               tempUrlParts(0).ToUpper(oCultureInfo) <> "https".ToUpper(oCultureInfo) Then
                path = "http" + path.Substring(tempUrlParts(0).Length)
            End If
        Else
            'To handle www instead of protocol
            path = "http://" + path
        End If

        path = path.Replace("\", "/")
        Dim tmpUri As Uri = Nothing
        Try
            tmpUri = New Uri(path)
        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Opens the workbook in a hidden Excel instance, lists its worksheets in the sheet combo and
    ''' enables the selection and Next buttons only if the checklist ended up with columns.
    ''' </summary>
    Private Sub PopulateSheetsList()
        Try
            oXLSApplication = CreateObject("Excel.Application")
            oXLSApplication.Visible = False
            Try
                'open MS Excel workbook 
                oXLSWorkBook = oXLSApplication.Workbooks.Open(TxtLocalERPPath.Text.Trim)
            Catch ex As Exception
                ' On a file that cannot be opened, the path is cleared in both the text box and
                ' the saved settings, and the sheet and column lists are emptied.
                MsgBox(resManager.GetString("FollowingErrorOccurredWhileOpeningTheFile") & Environment.NewLine & resManager.GetString("FileNotFound"), MsgBoxStyle.Critical, Me.Text)
                TxtLocalERPPath.Text = ""
                My.Settings.LocalERPPath = TxtLocalERPPath.Text
                My.Settings.Save()
                Me.Button1.Enabled = False
                ChkListBoxSelectColumn.Items.Clear()
                CmbExcelSheet.Items.Clear()
                Exit Sub
            End Try

            ' Stores the workbook's Password property in the user settings while the workbook is
            ' still open.
            My.Settings.Password = oXLSWorkBook.Password
            CmbExcelSheet.Items.Clear()
            For i As Integer = 0 To oXLSWorkBook.Worksheets.Count - 1

                CmbExcelSheet.Items.Add(oXLSWorkBook.Worksheets.Item(i + 1).name)
            Next i
            ' Setting the index raises CmbExcelSheet_SelectedIndexChanged, which reads the first
            ' sheet and fills the column checklist; the item count checked just below depends on
            ' that having run.
            CmbExcelSheet.SelectedIndex = 0
            oXLSApplication.workbooks.Close()
            'check sheet has any column or not
            If ChkListBoxSelectColumn.Items.Count = 0 Then
                BtnSelection.Enabled = False
                Button1.Enabled = False
            Else
                BtnSelection.Enabled = True
                Button1.Enabled = True
            End If

        Catch ex As Exception
            ' Any other failure, such as Excel not being creatable, resets the path, settings and
            ' lists the same way as a failed open.
            MsgBox(resManager.GetString("FollowingErrorOccurredWhileOpeningExcel") & Environment.NewLine & ex.Message, MsgBoxStyle.Critical, Me.Text)
            TxtLocalERPPath.Text = ""
            My.Settings.LocalERPPath = TxtLocalERPPath.Text
            My.Settings.Save()
            Me.Button1.Enabled = False
            ChkListBoxSelectColumn.Items.Clear()
            CmbExcelSheet.Items.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' Toggles between checking and unchecking every column; only the exact localized "SelectAll"
    ''' caption checks all, and any other caption unchecks all. Tag 0 marks the all-checked state
    ''' and Tag 1 the none-checked state.
    ''' </summary>
    Private Sub BtnSelection_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnSelection.Click
        If BtnSelection.Text.Trim = resManager.GetString("SelectAll") Then
            For i As Integer = 0 To ChkListBoxSelectColumn.Items.Count - 1
                ChkListBoxSelectColumn.SetItemChecked(i, True)
            Next
            BtnSelection.Text = resManager.GetString("None")
            BtnSelection.Tag = 0
        Else
            For i As Integer = 0 To ChkListBoxSelectColumn.Items.Count - 1
                ChkListBoxSelectColumn.SetItemChecked(i, False)
            Next
            BtnSelection.Text = resManager.GetString("SelectAll")
            BtnSelection.Tag = 1
        End If
    End Sub

    ''' <summary>
    ''' Returns the single shared ComponentData, creating it on first use.
    ''' </summary>
    Private Function GetComponentData() As TalvaBex.ComponentData
        If oComponentData Is Nothing Then
            oComponentData = New TalvaBex.ComponentData
        End If
        Return oComponentData
    End Function

    ''' <summary>
    ''' Validates the path, sheet, columns and data rows in that order, stopping at the first
    ''' failure with a message, then switches to the mapping page with one grid row per checked
    ''' column.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Text = resManager.GetString("HydrawUpdateFromExcelInterfaceManager")
        'Check if selection is blank
        If TxtLocalERPPath.Text.Trim = "" Then
            MsgBox(resManager.GetString("SelectTheExcelFileToImportModelData"), MsgBoxStyle.OkOnly, Me.Text)
            Exit Sub
        End If
        'To check if excel sheet is selected or not
        If CmbExcelSheet.Text = "" Then
            MsgBox(resManager.GetString("SelectTheSheetYouWantToImport"), MsgBoxStyle.OkOnly, Me.Text)
            Exit Sub
        End If
        'Check if no columns are selected
        If ChkListBoxSelectColumn.Items.Count = 0 Then
            MsgBox(resManager.GetString("ThereIsNoColumnInSelectedSheet"), MsgBoxStyle.OkOnly, Me.Text)
            Exit Sub
        End If
        If ChkListBoxSelectColumn.CheckedIndices.Count = 0 Then
            MsgBox(resManager.GetString("NoColumnIsSelected"), MsgBoxStyle.OkOnly, Me.Text)
            Exit Sub
        End If
        ' oExcelTable comes from the last sheet read; its count includes the header row.
        If oExcelTable.Rows.Count <= 1 Then
            MsgBox(resManager.GetString("ThereIsNoModelInTheSelectedSheet"), MsgBoxStyle.OkOnly, Me.Text)
            Exit Sub
        End If
        ' Collapsing Panel1 and expanding Panel2 swaps the column page for the mapping page inside
        ' the same split container.
        SplitContainerUp.Panel2Collapsed = False
        SplitContainerUp.Panel1Collapsed = True
        DataGridViewMapProp.Rows.Clear()
        ' Cell 0 holds the column header, cell 1 the display name from ComponentData, cell 1's Tag
        ' the internal name (the header text until remapped) and the row Tag the checklist index.
        For iRowNo As Integer = 0 To ChkListBoxSelectColumn.CheckedIndices.Count - 1
            DataGridViewMapProp.Rows.Add()
            DataGridViewMapProp.Rows(iRowNo).Cells(0).Value = ChkListBoxSelectColumn.CheckedItems(iRowNo).ToString.Trim
            DataGridViewMapProp.Rows(iRowNo).Cells(1).Value = GetComponentData.GetPropertyDisplayname(ChkListBoxSelectColumn.CheckedItems(iRowNo).ToString.Trim)
            DataGridViewMapProp.Rows(iRowNo).Cells(1).Tag = ChkListBoxSelectColumn.CheckedItems(iRowNo).ToString.Trim
            DataGridViewMapProp.Rows(iRowNo).Tag = ChkListBoxSelectColumn.CheckedIndices(iRowNo)
        Next

        ' At least one column is checked at this point, so row 0 always exists.
        DataGridViewMapProp.Rows.Item(0).Selected = False


    End Sub

    ''' <summary>
    ''' Shows the property picker and, on OK with a property chosen, writes its display name into
    ''' the current row's cell 1 Value and its internal name into that cell's Tag, which is where
    ''' BtnOK_Click reads them; Cancel leaves the row unchanged.
    ''' </summary>
    Private Sub BtnMapProperty_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnMapProperty.Click
        FProperties.SetResourceManager(resManager)
        Dim SelectedProperty As String, SelectedDisplayName As String

        Dim frm As FProperties = New FProperties
        If frm.ShowDialog() = Windows.Forms.DialogResult.OK Then
            SelectedProperty = frm.selectedProperty()
            SelectedDisplayName = frm.SelectedDisplayName()
            If Not SelectedProperty Is Nothing Then

                If Not DataGridViewMapProp.CurrentRow Is Nothing Then
                    DataGridViewMapProp.Rows(DataGridViewMapProp.CurrentRow.Index).Cells(1).Value = SelectedDisplayName
                    DataGridViewMapProp.Rows(DataGridViewMapProp.CurrentRow.Index).Cells(1).Tag = SelectedProperty

                End If

            End If
        End If
        frm = Nothing
    End Sub


    ''' <summary>
    ''' Returns to the column page, resizing the control to the DPI-scaled 475 by 363 pixel size.
    ''' </summary>
    Private Sub BtnBack_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnBack.Click
        Me.Height = ChangeDimValueAccordingToDPI(363, Me)
        Me.Width = ChangeDimValueAccordingToDPI(475, Me)
        SplitContainerUp.Panel2Collapsed = True
        SplitContainerUp.Panel1Collapsed = False
        Dim sNewSize As System.Drawing.Size
        sNewSize.Height = ChangeDimValueAccordingToDPI(363, Me)
        sNewSize.Width = ChangeDimValueAccordingToDPI(475, Me)
    End Sub

    ''' <summary>
    ''' Drops the Excel references; closing and quitting happen in ERPSettingsCtl_ControlRemoved.
    ''' </summary>
    Private Sub ERPControl_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        oXLSWorkBook = Nothing
        oXLSApplication = Nothing
    End Sub

    ''' <summary>
    ''' Builds an ERPPropertiesList from the mapping grid, serializes it next to the workbook and
    ''' reports the outcome with the status icon, label and tooltip.
    ''' </summary>
    Private Sub BtnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnOK.Click
        PbUpdateMsg.Visible = False
        Dim bIsOK = True
        LblUpdateMsg.Visible = False
        TTLabelPath.Hide(LblUpdateMsg)
        Try
            If DataGridViewMapProp.Rows.Count > 0 Then
                oPropertiesList = New ERPPropertiesList
                Dim oERPProperty As ERPProperty
                Dim oERPPropsArray(DataGridViewMapProp.Rows.Count - 1) As ERPProperty
                For iRow As Integer = 0 To DataGridViewMapProp.Rows.Count - 1
                    ' Every row needs a non-empty mapped value; the first unmapped row shows a
                    ' message and leaves without saving anything.
                    If DataGridViewMapProp.Rows(iRow).Cells(1).Value IsNot Nothing AndAlso DataGridViewMapProp.Rows(iRow).Cells(1).Value.ToString <> String.Empty Then
                        oERPProperty = New ERPProperty
                        oERPProperty.ColumnName = CStr(DataGridViewMapProp.Rows(iRow).Cells(0).Value)
                        oERPProperty.DisplayName = CStr(DataGridViewMapProp.Rows(iRow).Cells(1).Value)
                        oERPProperty.InternalName = CStr(DataGridViewMapProp.Rows(iRow).Cells(1).Tag)
                        oERPPropsArray(iRow) = oERPProperty
                        ' The same sheet name is written on every mapped row, so it ends up as the
                        ' currently selected sheet.
                        oPropertiesList.DataSheetName = CmbExcelSheet.Text
                    Else
                        bIsOK = False
                        MsgBox(resManager.GetString("AllPropertiesShouldBeMappedWithAnEquivalentHydrawProperty"), MsgBoxStyle.OkOnly, Me.Text)
                        Exit Sub
                    End If
                Next
                oPropertiesList.ERPProperties = oERPPropsArray
            End If
            oPath = String.Empty
            ' oPath is cleared first and then filled by SaveConfigFile through ByRef with the path
            ' actually written.
            SaveConfigFile(oPropertiesList, oPath, resManager)
            PbUpdateMsg.Visible = True
            ' Image 0 of ILStatus is keyed greentick.gif; image 1, used on failure, is neterr.gif.
            PbUpdateMsg.Image = ILStatus.Images(0)
            LblUpdateMsg.Visible = True
            LblUpdateMsg.Text = resManager.GetString("XMLSuccessfullySavedIn") & " " & oPath
            TTLabelPath.SetToolTip(LblUpdateMsg, LblUpdateMsg.Text)
            SplitContainerUp.Panel2Collapsed = True
        Catch ex As Exception
            PbUpdateMsg.Visible = True
            ' Any exception from building or writing the XML, such as an unwritable folder, shows
            ' the error icon and the error text in the label and its tooltip.
            PbUpdateMsg.Image = ILStatus.Images(1)
            If LblUpdateMsg.Visible = True Then

                LblUpdateMsg.Text = resManager.GetString("ErrorInCreatingXML")
                TTLabelPath.SetToolTip(LblUpdateMsg, LblUpdateMsg.Text)
            Else
                LblUpdateMsg.Visible = True
                LblUpdateMsg.Text = resManager.GetString("ErrorInCreatingXML")
                TTLabelPath.SetToolTip(LblUpdateMsg, LblUpdateMsg.Text)
            End If

        Finally
            If bIsOK = True Then
            End If
        End Try

    End Sub
    ''' <summary>
    ''' Swaps the file name for a fixed one in the same folder (either slash), e.g. "C:\Data\parts.xlsx" splits to
    ''' "parts.xlsx" and yields "C:\Data\UpdateFromExcelConfiguration.xml".
    ''' </summary>
    Private Function GetXMLPath(ByVal ExcelPath As String) As String
        Dim ExcelPathSplitArray() As String = ExcelPath.Split("\"c, "/"c)
        Dim ExcelFileName As String = ExcelPathSplitArray(ExcelPathSplitArray.Length - 1)
        Return ExcelPath.Replace(ExcelFileName, "UpdateFromExcelConfiguration.xml")
    End Function

    ''' <summary>
    ''' Scales a 96-DPI pixel value by the control's horizontal DPI, e.g. at 144 DPI the factor is
    ''' 1.5 and 410 becomes 615. A Nothing control returns the value unchanged, and an exception
    ''' makes the function return the Double default of 0.
    ''' </summary>
    Public Shared Function ChangeDimValueAccordingToDPI(ByVal Value As Double, ByVal oControl As UserControl) As Double
        Try
            If Not oControl Is Nothing Then
                Dim oGraphics As Graphics = oControl.CreateGraphics()
                Dim ScaleFactor As Double = oGraphics.DpiX / 96.0F
                Dim ReturnValue As Double = Value * ScaleFactor
                oGraphics.Dispose()
                Return ReturnValue
            Else
                Return Value
            End If
        Catch ex As Exception
        End Try
    End Function
    ''' <summary>
    ''' Deserializes the configuration from the same path SaveConfigFile writes, reading it as
    ''' UTF-8; a missing or unreadable file returns Nothing.
    ''' </summary>
    Private Function ReadProperties() As ERPPropertiesList
        Try
            Dim DeSerializer As New Xml.Serialization.XmlSerializer(GetType(ERPPropertiesList))
            Dim XmlPath = GetXMLPath(TxtLocalERPPath.Text)
            Dim PropList As ERPPropertiesList
            Using tr As New IO.StreamReader(XmlPath, System.Text.Encoding.UTF8)
                PropList = DirectCast(DeSerializer.Deserialize(tr), ERPPropertiesList)
                tr.Close()
            End Using
            DeSerializer = Nothing
            Return PropList

        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Writes PropList as XML to the path derived from the workbook path, overwriting any existing
    ''' file, and returns that path through oXMLFilepath.
    ''' </summary>
    Private Sub SaveConfigFile(ByVal PropList As ERPPropertiesList, ByRef oXMLFilepath As String, ByVal oResmanager As VestLocalization.ResManager)
        oXMLFilepath = GetXMLPath(TxtLocalERPPath.Text)
        Dim serializer As New Xml.Serialization.XmlSerializer(GetType(ERPPropertiesList))
        Dim tw As New IO.StreamWriter(oXMLFilepath)
        serializer.Serialize(tw, PropList)
        tw.Close()
        serializer = Nothing
        tw = Nothing
    End Sub


    ''' <summary>
    ''' Converts a 1-based column number to sheet letters covering one or two letters; values below
    ''' 1 give an empty string.
    ''' </summary>
    Public Function ColumnNameFromIndex(ByVal vNumber) As String
        If vNumber < 1 Then
            ColumnNameFromIndex = String.Empty
            Exit Function
        End If
        Dim multiLevel As Integer
        Dim s As String = String.Empty
        Dim reminder As Integer
        ' Examples: 5 gives level 0, so "E"; 28 gives level 1 remainder 2, so "AB".
        multiLevel = Math.DivRem(CInt(vNumber), 26, reminder)
        If multiLevel > 0 Then
            ' A zero remainder means the last letter is Z, e.g. 26 gives "Z" and 52 gives level 2,
            ' so "AZ".
            If reminder = 0 Then
                If multiLevel > 1 Then
                    s = Chr(64 + multiLevel - 1) & "Z"
                Else
                    s = "Z"
                End If
            Else
                s = Chr(64 + multiLevel) & Chr(64 + reminder)
            End If
        Else
            s = Chr(64 + vNumber)
        End If
        ColumnNameFromIndex = s
    End Function

    ''' <summary>
    ''' A row counts as empty only when every cell compares equal to an empty string.
    ''' </summary>
    Private Function IsEmptyRow(ByRef symbolData() As String) As Boolean
        Dim i As Integer
        For i = 0 To symbolData.Length - 1
            ' VB string comparison treats Nothing as "", so cells that Excel left as Nothing count
            ' as empty too.
            If symbolData(i) <> String.Empty Then Return False
        Next
        Return True
    End Function


    ''' <summary>
    ''' Reads the selected sheet's used range into oExcelTable and keeps the first non-empty row as
    ''' column headers; it depends on oXLSApplication having been created by PopulateSheetsList.
    ''' </summary>
    Private Sub ReadDataFromExcelFile()
        oExcelTable = New DataTable()
        Dim oXLSSheet As Object = Nothing
        Try
            'open MS Excel workbook 
            oXLSWorkBook = oXLSApplication.workbooks.Open(TxtLocalERPPath.Text.Trim)
            ' The sheet is looked up by the name currently shown in the combo, not by its index.
            oXLSSheet = oXLSWorkBook.Worksheets.Item(CmbExcelSheet.Text)

            Dim TotalRows As Integer
            Dim TotalColumns As Integer
            Dim UsedRange As Object
            TotalRows = oXLSSheet.UsedRange.Rows.Count
            TotalColumns = oXLSSheet.UsedRange.Columns.Count

            UsedRange = oXLSSheet.UsedRange

            ' Example: a used range starting at column C has Column = 3, so the offset is 2.
            UsedRangeColStartIndex = UsedRange.Column - 1
            ChkListBoxSelectColumn.Items.Clear()
            Dim totalColmn As Integer = UsedRange.Columns.Count
            ReDim strArrayColumnHeaders(totalColmn - 1)
            For ctr As Integer = 1 To totalColmn
                ' With offset 2 and three columns, the table columns are named "Column C", "Column
                ' D" and "Column E".
                Dim columnHeaderName As String = "Column " & ColumnNameFromIndex(ctr + UsedRangeColStartIndex)

                oExcelTable.Columns.Add(columnHeaderName)
            Next

            ' Resetting the caption to SelectAll here is what makes the sheet-change handler add
            ' the new columns unchecked.
            BtnSelection.Text = resManager.GetString("SelectAll")
            BtnSelection.Tag = 1
            BtnSelection.Enabled = True

            Dim alldata(,) As Object
            ' Value of a multi-cell range is a 1-based two-dimensional array indexed as (row,
            ' column); assigning its cells to String converts numbers to their text.
            alldata = UsedRange.Value
            Dim HeadersAdded As Boolean = False
            If Not alldata Is Nothing Then

                For r As Integer = 1 To TotalRows
                    Dim symbolData(TotalColumns - 1) As String
                    For c As Integer = 1 To TotalColumns
                        symbolData(c - 1) = alldata(r, c)
                    Next
                    ' Blank rows are skipped entirely, so they neither become headers nor table
                    ' rows.
                    If IsEmptyRow(symbolData) Then Continue For
                    Dim oRow As DataRow = oExcelTable.Rows.Add
                    ' Reassigning TotalRows does not shorten the loop, because a VB For evaluates
                    ' its upper bound only once.
                    TotalRows = oExcelTable.Rows.Count
                    For col As Integer = 0 To symbolData.Length - 1
                        oRow(col) = symbolData(col)
                        ' Only the first non-empty row fills the headers, and that row is still
                        ' added to the table as data.
                        If HeadersAdded = False Then
                            strArrayColumnHeaders(col) = symbolData(col)
                        End If
                    Next
                    HeadersAdded = True
                Next


            End If

        Catch ex As Exception
            strArrayColumnHeaders = Nothing
            ChkListBoxSelectColumn.Items.Clear()
            MsgBox(resManager.GetString("FollowingErrorOccurredWhileOpeningExcel") & Environment.NewLine & ex.Message, MsgBoxStyle.Critical, Me.Text)
        Finally
            ' The workbook is closed whether or not the read succeeded; any exception above is
            ' reported and the headers and column checklist are cleared.
            If oXLSWorkBook IsNot Nothing Then
                oXLSWorkBook.Close()
            End If
            If oXLSApplication IsNot Nothing Then
                oXLSApplication.workbooks.close()

            End If
            If oXLSSheet IsNot Nothing Then
                oXLSSheet = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Rereads the chosen sheet and rebuilds the column checklist from its headers; a header
    ''' containing a space aborts and resets the whole panel.
    ''' </summary>
    Private Sub CmbExcelSheet_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmbExcelSheet.SelectedIndexChanged
        ReadDataFromExcelFile()
        Text = resManager.GetString("HydrawUpdateFromExcelInterfaceManager")
        Try
            If Not strArrayColumnHeaders Is Nothing AndAlso strArrayColumnHeaders.Length > 0 Then
                ChkListBoxSelectColumn.Items.Clear()
                Dim bCheck As Boolean = True
                ' Because ReadDataFromExcelFile has just set the caption to SelectAll, bCheck
                ' normally ends up False and items are added unchecked.
                If BtnSelection.Text = resManager.GetString("SelectAll") Then
                    bCheck = False
                End If
                For Idx As Integer = 0 To strArrayColumnHeaders.Length - 1
                    ' Blank header cells are skipped, so checklist positions can differ from sheet
                    ' column positions.
                    If strArrayColumnHeaders(Idx) Is Nothing OrElse strArrayColumnHeaders(Idx).Trim = String.Empty Then Continue For
                    Dim strColumn As String
                    strColumn = strArrayColumnHeaders(Idx)
                    ' One header with a space is enough to clear the path, saved settings, lists,
                    ' status display and mapping page, and stop.
                    If strColumn.Contains(" ") Then
                        Try
                            ' When running on a thread other than the control's, the message is
                            ' posted to the UI thread with BeginInvoke instead of shown directly.
                            If Not Me.IsDisposed AndAlso Me.InvokeRequired Then
                                Me.BeginInvoke(Sub()
                                                   MsgBox(resManager.GetString("ColumnNamesInExcelFileShouldNotContainAnySpace"), MsgBoxStyle.OkOnly, Me.Text)
                                               End Sub)
                            Else
                                MsgBox(resManager.GetString("ColumnNamesInExcelFileShouldNotContainAnySpace"), MsgBoxStyle.OkOnly, Me.Text)
                            End If
                        Catch ex As Exception
                            MessageBox.Show(Me, resManager.GetString("ColumnNamesInExcelFileShouldNotContainAnySpace"), Me.Text, MessageBoxButtons.OK)
                        End Try

                        TxtLocalERPPath.Text = ""
                        My.Settings.LocalERPPath = TxtLocalERPPath.Text
                        My.Settings.Save()
                        ChkListBoxSelectColumn.Items.Clear()
                        CmbExcelSheet.Items.Clear()
                        BtnSelection.Enabled = False
                        LblUpdateMsg.Visible = False
                        TTLabelPath.Hide(LblUpdateMsg)
                        PbUpdateMsg.Visible = False
                        If SplitContainerUp.Panel2Collapsed = False Then
                            DataGridViewMapProp.Rows.Clear()
                            SplitContainerUp.Panel2Collapsed = True
                            SplitContainerUp.Panel1Collapsed = False

                        End If
                        Exit Sub
                    Else
                        ChkListBoxSelectColumn.Items.Add(strColumn, bCheck)
                    End If
                Next
            End If


            ' An empty checklist disables the selection button; otherwise it is reset to offer
            ' SelectAll, matching the unchecked items.
            If ChkListBoxSelectColumn.Items.Count = 0 Then
                BtnSelection.Enabled = False
            End If

            If ChkListBoxSelectColumn.Items.Count > 0 Then
                BtnSelection.Enabled = True
                BtnSelection.Text = resManager.GetString("SelectAll")
                BtnSelection.Tag = 1
            End If
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' BtnMapProperty starts disabled in the Load handler, so a property can be mapped only after a
    ''' grid cell is clicked.
    ''' </summary>
    Private Sub DataGridViewMapProp_CellClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DataGridViewMapProp.CellClick
        BtnMapProperty.Enabled = True
    End Sub

    ''' <summary>
    ''' Runs whenever a child control is removed from this control; it disposes ComponentData,
    ''' closes the workbook, quits Excel and drops the resource manager, with Excel errors
    ''' swallowed.
    ''' </summary>
    Private Sub ERPSettingsCtl_ControlRemoved(ByVal sender As Object, ByVal e As System.Windows.Forms.ControlEventArgs) Handles Me.ControlRemoved
        If oComponentData IsNot Nothing Then
            oComponentData.Dispose()
            oComponentData = Nothing
        End If
        Try
            If oXLSWorkBook IsNot Nothing Then
                oXLSWorkBook.Close()
                oXLSWorkBook = Nothing
            End If

            If oXLSApplication IsNot Nothing Then
                oXLSApplication.Quit()
                oXLSApplication = Nothing
            End If
        Catch ex As Exception

        End Try
        resManager = Nothing
    End Sub

    ''' <summary>
    ''' Lets the user pick a workbook, saves its path and a companion ERPServiceConfiguration.xml
    ''' path in the settings, returns to the column page and loads the sheet list.
    ''' </summary>
    Private Sub BtnBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnBrowse.Click
        Try
            OpenFileDialog1.Filter = "Excel File (*.xls;*.xlsx)|*.xls;*.xlsx"
            OpenFileDialog1.Title = resManager.GetString("SelectLocalExcelErpPath")
            OpenFileDialog1.FileName = String.Empty
            If OpenFileDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
                If OpenFileDialog1.FileName = String.Empty Then
                    Exit Sub
                End If
                If SplitContainerUp.Panel2Collapsed = False Then
                    If Not DataGridViewMapProp Is Nothing Then

                        If DataGridViewMapProp.Rows.Count > 0 Then
                            DataGridViewMapProp.Rows.Clear()
                        End If
                    End If
                    SplitContainerUp.Panel2Collapsed = True
                    SplitContainerUp.Panel1Collapsed = False
                End If
                TxtLocalERPPath.Text = OpenFileDialog1.FileName
                My.Settings.LocalERPPath = TxtLocalERPPath.Text
                ' This settings path uses a different file name from the one GetXMLPath produces
                ' for the mapping file.
                My.Settings.XMLPath = OpenFileDialog1.FileName.Replace(OpenFileDialog1.SafeFileName, "ERPServiceConfiguration.xml")
                My.Settings.Save()
                Dim XmlPath = GetXMLPath(TxtLocalERPPath.Text)
                LblUpdateMsg.Visible = False
                TTLabelPath.Hide(LblUpdateMsg)
                PbUpdateMsg.Visible = False
                ' The sheet list is loaded on the UI thread, and the selection button is then
                ' enabled only if columns were found.
                PopulateSheetsList()
                If ChkListBoxSelectColumn.Items.Count = 0 Then
                    BtnSelection.Enabled = False
                Else
                    BtnSelection.Enabled = True
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Sizes the control for the current DPI, shows the column page and, when a path is stored,
    ''' loads its sheets.
    ''' </summary>
    Private Sub ERPSettingsCtl_Load(sender As Object, e As EventArgs) Handles Me.Load
        Me.Height = ChangeDimValueAccordingToDPI(410, Me)
        Me.Width = ChangeDimValueAccordingToDPI(620, Me)
        Me.Text = resManager.GetString("HydrawUpdateFromExcelInterfaceManager")
        SplitContainerUp.Panel2Collapsed = True
        SplitContainerUp.Panel1Collapsed = False
        Dim newFormSize As Size
        newFormSize.Height = ChangeDimValueAccordingToDPI(410, Me)
        newFormSize.Width = ChangeDimValueAccordingToDPI(620, Me)
        ' Equal minimum and maximum sizes fix the control at the scaled 620 by 410 pixels.
        Me.MinimumSize = newFormSize
        Me.MaximumSize = newFormSize
        BtnMapProperty.Enabled = False

        ' The path comes from CommonFunc.oUtility.ERPPath; an empty path skips loading, leaving
        ' the checklist empty and the selection button disabled.
        TxtLocalERPPath.Text = CommonFunc.oUtility.ERPPath
        If TxtLocalERPPath.Text <> String.Empty Then
            PopulateSheetsList()
        End If
        If ChkListBoxSelectColumn.Items.Count = 0 Then
            BtnSelection.Enabled = False
        Else
            BtnSelection.Enabled = True
        End If
    End Sub
End Class

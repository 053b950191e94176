Imports System.Collections.Generic
Imports System
Imports System.Math
Imports System.ComponentModel
Imports System.Data
Imports System.Drawing
Imports System.Text
Imports System.Windows.Forms
Imports System.IO

Imports System.Xml.Serialization

Imports Autodesk.AutoCAD
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Colors
Imports System.Runtime.InteropServices

Imports Autodesk.AutoCAD.ApplicationServices.Core
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.EditorInput.Editor
Imports Autodesk.AutoCAD.Interop.Common

Imports VestLocalization

Imports HyDrawCAD2024_Utility
Imports HyDrawCAD_CommonFunction.MiscMethods
Imports HyDrawCAD_CommonFunction.CCommand

''' <summary>
''' Lists the connection nets of the selected symbols in a grid, lets the user rename them and enter
''' pressures, and writes the result back to the drawing, to Excel or into drawing tables.
''' PrepareNetInfo runs before the form is shown: it selects symbols, ports and lines into
''' objectIdColl and fills oNetLists, either with stored nets or with newly built ones. On Load, the
''' list format settings rebuild the grid columns, oNetLists is sorted and its NET- names
''' renumbered, and the rows are filled. Grid edits write straight into oNetLists, using the NetName
''' cell Tag as the lookup key. Moving between rows highlights the current net's connector entities
''' with a heavier lineweight, and LineWeightDict keeps the original weights so they can be
''' restored. The "NetListOpen" entry in the document's UserData ties the form to its document, so
''' switching documents shows or hides it.
''' </summary>
Public Class FShowNetList

    ''' <summary>
    ''' Declared WithEvents so that the DocumentBecameCurrent and DocumentToBeDestroyed handlers at
    ''' the end of the class receive events for every open document.
    ''' </summary>
    Private WithEvents docmanager As Autodesk.AutoCAD.ApplicationServices.DocumentCollection = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager
    ''' <summary>
    ''' The document active when the form is constructed; every transaction, lock and selection in
    ''' this class runs against it, and only DocumentToBeDestroyed reassigns it.
    ''' </summary>
    Dim acDoc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
    Dim oEditor As Editor = acDoc.Editor

    ''' <summary>
    ''' Set to True while the Clear Flags click runs; the BackgroundWorker1 loop checks it to stop
    ''' blinking the button.
    ''' </summary>
    Private Logviewd As Boolean = False
    Private RecreateClick As Boolean = False

    ''' <summary>
    ''' oCreateNets reads, builds and saves the nets; oNetLists holds the current nets and is
    ''' reached both by index and by net name.
    ''' </summary>
    Private oCreateNets As CNetList
    Private oNetLists As NetLists
    ''' <summary>
    ''' Stays True while populateDataGridNet writes cells, so that CellValueChanged ignores those
    ''' writes and does not treat them as user renames or pressure entries.
    ''' </summary>
    Private LoadingNetList As Boolean = True

    ''' <summary>
    ''' The selection made by PrepareNetInfo, kept so that Recreate rebuilds from the same entities
    ''' instead of asking again.
    ''' </summary>
    Private objectIdColl As ObjectIdCollection
    ''' <summary>
    ''' Index of the first grid row not yet placed in a drawing table; ButtInsert_Click resets it to
    ''' 0 and each InsertNetList call moves it forward by the data rows it wrote.
    ''' </summary>
    Dim noOfRowsCreated As Short = 1

    Dim DrawingUnit As HyDrawCAD2024_Utility.Settings.EnumDrawingLengthUnit

    Private textHeight As Double
    ''' <summary>
    ''' Holds the single form handed out by GetInstance.
    ''' </summary>
    Private Shared myInstance As FShowNetList
    Private Shared resManager As ResManager
    Dim oNetsListSetting As ListSettings
    ''' <summary>
    ''' selectedColumns and CurrentFormat come from the default format in the list settings file;
    ''' AlignmentHashTable maps "Key" plus the upper-cased internal column name to that column's
    ''' alignment code 0, 1 or 2.
    ''' </summary>
    Dim selectedColumns As CalvaTec.Columns() = Nothing
    Dim CurrentFormat As Formats = Nothing
    Dim AlignmentHashTable As Hashtable

    ''' <summary>
    ''' Pressures captured from the grid before Recreate, keyed by displayed net name; it is
    ''' non-Nothing only while RecreateNetList repopulates the grid.
    ''' </summary>
    Private OldNetPressure As Collection = Nothing
    ''' <summary>
    ''' Table column widths in drawing units, one slot per configured column, filled in
    ''' ReadNetsListSettings and used by InsertNetList.
    ''' </summary>
    Private oArrayofWidth As Double()
    ''' <summary>
    ''' Display name of the pressure unit for the drawing's unit system; it is added to the pressure
    ''' header and stored in the pressure cell Tags.
    ''' </summary>
    Private pressureUnit As String = String.Empty
    Private DrawingSetting As Settings
    Private ScaleFactor As Double = 1
    Private MsgCaption As String

    '-Set ResourceManager to the Global Resource Manager initiated in Main Application
    Public Shared Sub SetResourceManager(ByVal oResourceManager As ResManager)
        resManager = oResourceManager
    End Sub

    Public Sub New()
        MyBase.New()
        InitializeComponent()

        resManager.UpdateFromResourceFile(Me.Controls, Me.Text)
        MsgCaption = resManager.GetString("NetList")

    End Sub
    Private oHydUtil As Settings
    ''' <summary>
    ''' Stores each entity's original lineweight the first time its net is highlighted, so that
    ''' UnHighLightNet can put it back.
    ''' </summary>
    Private LineWeightDict As New System.Collections.Generic.Dictionary(Of ObjectId, LineWeight)

    ''' <summary>
    ''' Creates the form when none is open; while it stays open, every later call returns Nothing,
    ''' so callers must treat Nothing as meaning the form already exists. FormClosed clears
    ''' myInstance.
    ''' </summary>
    Public Shared Function GetInstance() As FShowNetList
        If myInstance Is Nothing Then
            myInstance = New FShowNetList()
            Return myInstance
        Else
            Return Nothing
        End If
    End Function

#Region " Export to Excel"
    Private Sub cmdExport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdExport.Click
        ' Any failure during export, after the Excel startup check, ends in the same generic
        ' message.
        Try
            ExporttoExcelFile()
        Catch ex As Exception
            MsgBox(resManager.GetString("ErrorOccurredWhileExportingNetListToExcel"), MsgBoxStyle.OkOnly, MsgCaption)
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Writes the grid into the first sheet of a hidden, late-bound Excel instance and saves it
    ''' under a name the user picks. The loops stop at Columns.Count - 2, which leaves out the
    ''' Status image column that ReadNetsListSettings always adds last. With NetName, NetList,
    ''' NetPressure and Status, only indices 0 to 2 are written.
    ''' </summary>
    Public Sub ExporttoExcelFile()
        Dim intRow As Integer
        Dim intColumn As Integer

        Dim oXL As Object
        Try
            ' CreateObject fails when Excel cannot be started, for example when it is not
            ' installed; the user gets a message and nothing is written.
            oXL = CreateObject("Excel.Application")
        Catch ex As Exception
            MsgBox(resManager.GetString("ErrorOccurredWhileExportingNetListToExcel"), MsgBoxStyle.OkOnly, MsgCaption)
            Exit Sub
        End Try
        oXL.Visible = False

        Dim oWB As Microsoft.Office.Interop.Excel.Workbook
        Dim oSheet As Microsoft.Office.Interop.Excel.Worksheet = Nothing
        Dim oRange As Microsoft.Office.Interop.Excel.Range = Nothing
        Try
            ' Wrapped so that a failure to turn off alerts does not stop the export.
            oXL.DisplayAlerts = False
        Catch
        End Try
        Try
            If oXL.ActiveWorkbook Is Nothing Then
                oXL.Workbooks.Add()
            End If

            If oXL.ActiveWorkbook.Sheets.Count = 0 Then
                oXL.ActiveWorkbook.Sheets.Add()
            End If
            oSheet = oXL.ActiveWorkbook.Sheets(1) ' Excel index start from 1 not zero


            ' Clears a fixed block of cells before writing, so that nothing from a reused sheet stays
            ' in that range.
            oSheet.Range("A1:Z1000").Clear()

            oRange = oSheet.Cells
            Dim startTitleRow As Integer = 1
            Dim startDataRow As Integer = startTitleRow
            Dim startDataColumn As Integer
            Dim startTitleColumn As Integer = 0
            Dim headerFlag As Boolean = True
            Dim startCol As Integer
            ' Header placement follows the format. Above puts headers on row 1 and data from row 2.
            ' Below puts data from row 1 and headers after the last row: with 5 rows, data goes on
            ' rows 1 to 5 and headers on row 6. NoHeader writes no header row.
            If CurrentFormat.Heading = "Above" Then
                startCol = startTitleRow
                startDataRow = startTitleRow + 1
            ElseIf CurrentFormat.Heading = "Below" Then
                startCol = startTitleRow + NetListDataGridView.Rows.Count
                startDataRow = startTitleRow

            ElseIf CurrentFormat.Heading = "NoHeader" Then
                headerFlag = False
            End If
            For intColumn = 0 To NetListDataGridView.Columns.Count - 2

                If (headerFlag) Then
                    oRange(startCol, startTitleColumn + intColumn + 1) = NetListDataGridView.Columns(intColumn).HeaderText
                    oRange(startCol, startTitleColumn + intColumn + 1).Font.FontStyle = "Bold"
                    oRange(startCol, startTitleColumn + intColumn + 1).Font.Size = 10
                End If
            Next

            For intRow = 0 To NetListDataGridView.Rows.Count - 1
                For intColumn = 0 To NetListDataGridView.Columns.Count - 2
                    ' Empty cells are skipped and stay blank in the sheet.
                    If NetListDataGridView.Rows(intRow).Cells(intColumn).Value IsNot Nothing Then
                        If NetListDataGridView.Rows(intRow).Cells(intColumn).Value IsNot Nothing Then
                            oRange(startDataRow + intRow, startDataColumn + intColumn + 1) = NetListDataGridView.Rows(intRow).Cells(intColumn).Value.ToString
                        End If

                    End If
                Next
            Next

            ' AutoFit measures only the first rows, as many as the grid has, across columns A to Z.
            oSheet.Range("A1:Z" & NetListDataGridView.Rows.Count).Columns.AutoFit()

            SaveFileDialog1.DefaultExt = ".xls;.xlsx"
            SaveFileDialog1.FileName = resManager.GetString("NetList")

            SaveFileDialog1.Title = resManager.GetString("SaveNetList")

            SaveFileDialog1.AddExtension = True
            SaveFileDialog1.InitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)
            SaveFileDialog1.Filter = "Excel Workbook (.xlsx)|*.xlsx|Excel 97-2003 Workbook (.xls)|*.xls|Excel Macro Enabled Workbook (*.xlsm)|*.xlsm"
            ' The file format follows the chosen extension; an unknown extension or none is saved in
            ' the older .xls format.
            Dim xlFormat As Long
            Try
                ' Cancelling the dialog saves nothing, but Excel is still shut down below.
                If SaveFileDialog1.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then

                    Select Case Path.GetExtension(SaveFileDialog1.FileName).ToLowerInvariant

                        Case ".xls"
                            xlFormat = Microsoft.Office.Interop.Excel.XlFileFormat.xlExcel8
                        Case ".xlsx"
                            xlFormat = Microsoft.Office.Interop.Excel.XlFileFormat.xlOpenXMLWorkbook
                        Case ".xlsm"
                            xlFormat = Microsoft.Office.Interop.Excel.XlFileFormat.xlOpenXMLWorkbookMacroEnabled
                        Case Else   'if the file has no or some other extension, then format it with ".xls"
                            xlFormat = Microsoft.Office.Interop.Excel.XlFileFormat.xlExcel8
                    End Select

                    oSheet.SaveAs(SaveFileDialog1.FileName, xlFormat)
                End If
            Catch eNunEuc As UnauthorizedAccessException
                'catch user cancelled exception
            Catch ex As Exception
                MsgBox(ex.Message & System.Environment.NewLine & resManager.GetString("ItMayBeOpenInAnotherApplication"), MsgBoxStyle.OkOnly, Me.Text)
            End Try

        Finally
            ' Quits Excel, drops every reference and forces a collection so that the runtime wrappers
            ' holding the Excel process are released.
            oXL.Quit()
        End Try

        oXL = Nothing
        oWB = Nothing
        oSheet = Nothing
        oRange = Nothing
        GC.Collect()

    End Sub
#End Region

    ''' <summary>
    ''' Erases every entity in the whole drawing that carries extended data registered under
    ''' "HyDrawNetListErrorDot", not only the selected ones. It returns False when any step throws.
    ''' In that case the transaction is aborted, so nothing is erased.
    ''' </summary>
    Private Function ClearErrorDots() As Boolean
        Dim oTransact As Transaction
        Dim DocLock As DocumentLock
        ClearErrorDots = True
        ' The transaction starts before the document lock; both are disposed in Finally whatever
        ' the outcome.
        oTransact = acDoc.Database.TransactionManager.StartTransaction
        DocLock = acDoc.LockDocument()

        Try

            Dim resBuf As TypedValue() = New TypedValue(0) {}
            resBuf.SetValue(New TypedValue(CType(DxfCode.ExtendedDataRegAppName, Integer), "HyDrawNetListErrorDot"), 0)
            Dim filterList As SelectionFilter = New SelectionFilter(resBuf)

            Dim pmptSelRes As PromptSelectionResult = acDoc.Editor.SelectAll(filterList)


            ' When SelectAll finds nothing, the status is not OK, so nothing is erased and the
            ' function still returns True.
            If pmptSelRes.Status = PromptStatus.OK Then
                If pmptSelRes.Value.GetObjectIds().Count > 0 Then
                    For Each objID As ObjectId In pmptSelRes.Value.GetObjectIds()
                        'need to open the text as ForWrite to actually do the erase
                        Dim acEntity As Entity = oTransact.GetObject(objID, OpenMode.ForWrite)
                        acEntity.Erase()
                    Next
                End If
            End If ' PromptSelectionResultStatus

            oEditor.UpdateScreen()
            oTransact.Commit()
        Catch ex As Exception
            oTransact.Abort()
            ClearErrorDots = False
        Finally
            DocLock.Dispose()
            oTransact.Dispose()
        End Try
        ' The regeneration runs even when the erase failed, so the screen shows the database as it
        ' really is.
        oEditor.Regen()
    End Function

    ''' <summary>
    ''' The blinking loop in BackgroundWorker1 checks Logviewd, not the cancellation request, so
    ''' setting Logviewd is what asks it to stop.
    ''' </summary>
    Private Sub cmdClearDots_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClearDots.Click
        BackgroundWorker1.CancelAsync()
        Logviewd = True
        If ClearErrorDots() Then
            ' The button stays enabled when the erase failed, so the user can try again.
            cmdClearDots.Enabled = False
        End If
        ' Resets the colours the blinking loop may have left on the button.
        cmdClearDots.BackColor = SystemColors.Control
        cmdClearDots.UseVisualStyleBackColor = True
        cmdClearDots.ForeColor = SystemColors.ControlText
        Logviewd = False
    End Sub
    ''' <summary>
    ''' Restores every listed net to its normal look. A Nothing cell value compares equal to "" in
    ''' this check, so such rows are skipped, and UnHighLightNet catches its own errors, so one net
    ''' that fails does not stop the rest.
    ''' </summary>
    Private Sub UnhighlighAllRows()
        Dim StrNetName As String
        Try
            For DataGridRowIndex As Integer = 0 To NetListDataGridView.Rows.Count - 1
                StrNetName = NetListDataGridView.Rows(DataGridRowIndex).Cells("NetName").Value
                If StrNetName <> "" Then
                    UnHighLightNet(StrNetName)
                End If
            Next
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Saves the net information into the drawing and pushes the net pressures onto the entities
    ''' before the highlighting is undone; when one of these calls throws, its message is shown and
    ''' the form closes.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Try
            oCreateNets.SaveNetInfoInDrawing(Nothing, Nothing)
            oCreateNets.AssignNetPressureToEntities()
            UnhighlighAllRows()
            oEditor.UpdateScreen()
            Me.Close()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, MsgCaption)
            Me.Close()
        End Try
    End Sub

    ''' <summary>
    ''' The NetName cell Tag holds the net's current key in oNetLists, while Value is the displayed
    ''' text, which may be upper-cased. A rename only goes ahead when the new name differs ignoring
    ''' case. With Tag "Net-3", typing "NET-3" changes nothing; typing "P1" with no net named P1
    ''' renames the net and moves Tag to "P1".
    ''' </summary>
    Private Sub NetListDataGridView_CellValueChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles NetListDataGridView.CellValueChanged
        ' Cell writes made while the grid is being filled must not be read as user edits.
        If LoadingNetList Then Exit Sub
        If e.ColumnIndex = NetListDataGridView.Columns("NetName").Index And e.RowIndex >= 0 Then
            Dim strOldNetName As String = NetListDataGridView.Rows(e.RowIndex).Cells("NetName").Tag.ToString ' Old NetName
            Dim strNewNetName As String = NetListDataGridView.Rows(e.RowIndex).Cells("NetName").Value
            ' An empty or blank name is refused and the old name put back; writing Value fires
            ' this handler again with the old name, which matches Tag and does nothing.
            If strNewNetName Is Nothing OrElse strNewNetName.Trim = String.Empty Then
                MsgBox(resManager.GetString("NetNameIsMissingEnterName"), MsgBoxStyle.OkOnly, Me.Text)
                NetListDataGridView.Rows(e.RowIndex).Cells("NetName").Value = strOldNetName
            Else
                If strNewNetName.ToUpper(resManager.GetEnCurrentCulture) <> strOldNetName.ToUpper(resManager.GetEnCurrentCulture) Then
                    ' A name that another net already uses is refused in the same way, so net
                    ' names stay unique within oNetLists.
                    If oNetLists(strNewNetName) Is Nothing Then
                        oNetLists(strOldNetName).NetName = strNewNetName
                        NetListDataGridView.Rows(e.RowIndex).Cells("NetName").Tag = strNewNetName
                        If strOldNetName.Equals(NetListDataGridView.Columns("NetName").Tag) Then
                            NetListDataGridView.Columns("NetName").Tag = strNewNetName
                        End If
                    Else
                        MsgBox(strNewNetName & " " & resManager.GetString("AlreadyExistsEnterADifferentName"), MsgBoxStyle.OkOnly, MsgCaption)
                        NetListDataGridView.Rows(e.RowIndex).Cells("NetName").Value = strOldNetName
                    End If
                End If
            End If
        ElseIf e.ColumnIndex = NetListDataGridView.Columns("NetPressure").Index And e.RowIndex >= 0 Then
            Dim strNetName As String = NetListDataGridView.Rows(e.RowIndex).Cells("NetName").Tag.ToString
            oNetLists(strNetName).NetPressure = NetListDataGridView.Rows(e.RowIndex).Cells("NetPressure").Value
            oNetLists(strNetName).NetUnit = NetListDataGridView.Rows(e.RowIndex).Cells("NetPressure").Tag
        End If
    End Sub

    ''' <summary>
    ''' Returns the first ASCII string in the polyline's "HyDrawNetInfo" extended data, or an empty
    ''' string when that data is absent or has no string entry.
    ''' </summary>
    Private Function ReadNetInfoData(ByVal oLine As Polyline) As String
        Dim resbuf As ResultBuffer = oLine.GetXDataForApplication("HyDrawNetInfo")
        If resbuf Is Nothing Then
            ReadNetInfoData = String.Empty
            Exit Function
        End If

        Dim resbufenum As ResultBufferEnumerator = resbuf.GetEnumerator

        Do While resbufenum.MoveNext
            Dim value As TypedValue = resbufenum.Current

            Try


                If value.TypeCode = DxfCode.ExtendedDataAsciiString Then
                    ReadNetInfoData = value.Value
                    Exit Function
                End If
            Catch ex As Exception

            End Try
        Loop
        ReadNetInfoData = String.Empty

    End Function

    ''' <summary>
    ''' The NetName column Tag remembers which net is highlighted at the moment, so moving to
    ''' another row first restores that net and then highlights the new one. Setting CurrentCell to
    ''' Nothing, as populateDataGridNet does, leaves CurrentRow empty, so nothing is highlighted.
    ''' </summary>
    Private Sub NetListDataGridView_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles NetListDataGridView.CurrentCellChanged
        '##Highlight All entities connected corrosondint to the Selected Net Name, 
        '1) on the current selected cell current cell 
        Try
            If NetListDataGridView.CurrentRow IsNot Nothing Then
                Dim NewStrNetName As String = NetListDataGridView.CurrentRow.Cells("NetName").Tag
                Dim oldStrNetname As String = NetListDataGridView.Columns("NetName").Tag

                If oldStrNetname <> "" Then UnHighLightNet(oldStrNetname)
                If NewStrNetName <> "" Then HighLightNet(NewStrNetName)
                NetListDataGridView.Columns("NetName").Tag = NewStrNetName
            End If
            oEditor.UpdateScreen()
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Highlights only the net's connector elements; other elements are left alone. Each one is
    ''' opened for write, highlighted and given a heavier lineweight. The change is committed to the
    ''' database and stays there until UnHighLightNet restores it. Load turns on LWDISPLAY so the
    ''' heavier weight is visible.
    ''' </summary>
    Private Sub HighLightNet(ByVal StrNetName As String)

        Dim oTransact As Transaction = acDoc.Database.TransactionManager.StartTransaction
        Dim DocLock As DocumentLock = acDoc.LockDocument()
        Try
            Dim oNet As NetList = oNetLists(StrNetName)
            For Each oNetElement As NetElement In oNet
                If oNetElement.IsConnectorElement Then
                    Dim acEntity As Entity = oTransact.GetObject(oNetElement.ObjectID, OpenMode.ForRead)
                    acEntity.UpgradeOpen()
                    acEntity.Highlight()
                    ' Only the first weight seen is stored, so highlighting the same net twice
                    ' does not replace the original weight with the highlight weight.
                    If Not LineWeightDict.ContainsKey(oNetElement.ObjectID) Then

                        LineWeightDict.Add(oNetElement.ObjectID, acEntity.LineWeight)
                    End If
                    acEntity.LineWeight = 30
                    acEntity.DowngradeOpen()
                    acEntity.Dispose()

                End If
            Next
            oEditor.UpdateScreen()
            oTransact.Commit()
        Catch ex As Exception
            oTransact.Abort()
        Finally
            DocLock.Dispose()
            oTransact.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' Reverses HighLightNet in an open-close transaction, putting back the weights from
    ''' LineWeightDict. For an entity that was never highlighted, the lookup throws, and the whole
    ''' transaction for that net is aborted, leaving it unchanged.
    ''' </summary>
    Private Sub UnHighLightNet(ByVal StrNetName As String)

        Using oTrans As Transaction = acDoc.Database.TransactionManager.StartOpenCloseTransaction
            Dim DocLock As DocumentLock = acDoc.LockDocument()
            Try
                Dim oNet As NetList = oNetLists(StrNetName)
                For Each oNetElement As NetElement In oNet
                    If oNetElement.IsConnectorElement Then
                        Dim oEntity As Entity = oTrans.GetObject(oNetElement.ObjectID, OpenMode.ForRead)
                        oEntity.UpgradeOpen()
                        oEntity.Unhighlight()
                        oEntity.LineWeight = LineWeightDict(oNetElement.ObjectID)
                        oEntity.DowngradeOpen()
                        oEntity.Dispose()
                    End If

                Next
                oEditor.UpdateScreen()
                oTrans.Commit()
            Catch ex As Exception
                oTrans.Abort()
                Exit Sub
            Finally
                DocLock.Dispose()
            End Try
        End Using
    End Sub


    ''' <summary>
    ''' Collects chains of lines and arcs that touch end to end. A candidate links when either of
    ''' its end points lies within 0.001 of either end point of acEntity; it then moves from
    ''' EntitiesID to LnkedEntitiesID, and the search continues from it. For example, a line from
    ''' (10,0.0005) to (10,5) links to one from (0,0) to (10,0). acEntity is late-bound and must
    ''' expose StartPoint and EndPoint; entity types other than Line and Arc are ignored.
    ''' </summary>
    Private Sub GetLinkedEntities(ByVal acTrans As Transaction, ByVal acEntity As Object, ByRef EntitiesID As ObjectIdCollection, ByRef LnkedEntitiesID As ObjectIdCollection)
        Dim acTol As New Tolerance(0.001, 0.001)
        For Each objId As ObjectId In EntitiesID
            Dim curEntity As Entity = acTrans.GetObject(objId, OpenMode.ForRead)
            If TypeOf (curEntity) Is Line Then
                Dim curline As Line = CType(curEntity, Line)
                If curline.StartPoint.IsEqualTo(acEntity.StartPoint, acTol) Or _
                   curline.StartPoint.IsEqualTo(acEntity.EndPoint, acTol) Or _
                   curline.EndPoint.IsEqualTo(acEntity.StartPoint, acTol) Or _
                   curline.EndPoint.IsEqualTo(acEntity.EndPoint, acTol) Then
                    LnkedEntitiesID.Add(objId)
                    EntitiesID.Remove(objId)
                    GetLinkedEntities(acTrans, curline, EntitiesID, LnkedEntitiesID)
                End If
            ElseIf TypeOf (curEntity) Is Arc Then
                Dim curline As Arc = CType(curEntity, Arc)
                If curline.StartPoint.IsEqualTo(acEntity.StartPoint, acTol) Or _
                   curline.StartPoint.IsEqualTo(acEntity.EndPoint, acTol) Or _
                   curline.EndPoint.IsEqualTo(acEntity.StartPoint, acTol) Or _
                   curline.EndPoint.IsEqualTo(acEntity.EndPoint, acTol) Then
                    LnkedEntitiesID.Add(objId)
                    EntitiesID.Remove(objId)
                    GetLinkedEntities(acTrans, curline, EntitiesID, LnkedEntitiesID)
                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' Must run before the form is shown; a False result means there is nothing to show. Nets
    ''' already stored in the drawing are read first, and new ones are built only when none are
    ''' stored. A Nothing selection ends without a message, while an empty selection reports that no
    ''' manifold was selected.
    ''' </summary>
    Public Function PrepareNetInfo() As Boolean

        oCreateNets = New CNetList()
        objectIdColl = SelectSymbolsPortConnectionLinesFromEnvelope(acDoc, True, True, True, "")

        If objectIdColl Is Nothing Then
            Return False
        End If
        If objectIdColl.Count > 0 Then
            Try
                ' Errors raised while reading or building nets come back as CreateNetException,
                ' and their text is shown to the user as it is.
                oNetLists = oCreateNets.ReadNetList(objectIdColl, Nothing, Nothing, Nothing)
            Catch ex As CreateNetException
                MsgBox(ex.Message, MsgBoxStyle.OkOnly, Me.Text)

                Return False
            End Try

            If oNetLists IsNot Nothing Then
                If oNetLists.Count > 0 Then
                    Return True
                Else
                    Try
                        oNetLists = oCreateNets.CreateNetList(objectIdColl, Nothing, Nothing, Nothing)
                    Catch ex As CreateNetException
                        MsgBox(ex.Message, MsgBoxStyle.OkOnly, Me.Text)
                        Return False
                    End Try

                    If oNetLists.Count > 0 Then
                        Return True
                    Else
                        MsgBox(resManager.GetString("NoNetToDisplaySelectedSymbolsAreNotConnected"), MsgBoxStyle.OkOnly, MsgCaption)
                        Return False
                    End If
                End If
            Else
                Return False
            End If
        Else
            'No Manifold Selected 
            MsgBox(resManager.GetString("NoManifoldSelected"), MsgBoxStyle.OkOnly, MsgCaption)
            Return False
        End If
    End Function

    ''' <summary>
    ''' Undoes what Load set up: the highlighting, LWDISPLAY and the "NetListOpen" entry, so that
    ''' DocumentBecameCurrent no longer shows this form for the document. The local acDoc is the
    ''' document active at closing time, not the field. The Finally block clears
    ''' CNetList.isinitialize and the UserData entry even when the restore step throws.
    ''' </summary>
    Private Sub FShowNetList_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed

        Dim acDoc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Try

            If acDoc IsNot Nothing Then
                If acDoc.Database IsNot Nothing Then
                    UnhighlighAllRows()

                    Autodesk.AutoCAD.ApplicationServices.Core.Application.SetSystemVariable("LWDISPLAY", 0)
                    oEditor.UpdateScreen()
                End If
            End If

        Catch ex As Exception
            Close()
        Finally
            CNetList.isinitialize = False
            If myInstance Is Me Then
                myInstance = Nothing
            End If
            If acDoc IsNot Nothing AndAlso acDoc.Database IsNot Nothing Then
                If acDoc.UserData.ContainsKey("NetListOpen") Then
                    acDoc.UserData.Remove("NetListOpen")

                End If
            End If
        End Try

    End Sub

    ''' <summary>
    ''' The order matters. The grid and its columns must exist before UnhighlighAllRows reads the
    ''' rows. LoadingNetList turns False only at the end, so cell events fired during setup are
    ''' ignored.
    ''' </summary>
    Private Sub FShowNetList_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Autodesk.AutoCAD.ApplicationServices.Core.Application.SetSystemVariable("LWDISPLAY", 1)
        populateDataGridNet()
        UnhighlighAllRows()

        ' The check searches the whole drawing for error-dot entities; the collection passed in
        ' does not narrow it.
        If IsErrorDotsExists(objectIdColl) Then
            BackgroundWorker1.CancelAsync()
            ' A new blinking run starts only when no earlier run is still busy.
            If Not BackgroundWorker1.IsBusy Then
                BackgroundWorker1.RunWorkerAsync()
            End If
        Else
            cmdClearDots.Enabled = False

        End If
        LoadingNetList = False

        If Not acDoc.UserData.ContainsKey("NetListOpen") Then
            acDoc.UserData.Add("NetListOpen", Me)
        End If
    End Sub

    ''' <summary>
    ''' Switches the Clear Flags button between the highlight colour and the form's colour every 0.8
    ''' seconds, by comparing the time of day in a busy loop. CountTimes goes up each time the
    ''' highlight colour is set, and the loop runs while it is 5 or less. After the sixth highlight
    ''' it stops and leaves the button highlighted, unless Logviewd ends it sooner.
    ''' </summary>
    Private Sub BackgroundWorker1_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorker1.DoWork
        Dim TimeToEvaluation As TimeSpan = Now.TimeOfDay
        Dim CountTimes As Integer = 0
        While Logviewd = False And CountTimes <= 5
            If Now.TimeOfDay.TotalSeconds - TimeToEvaluation.TotalSeconds > 0.8 Then

                If CBool(Me.Invoke(New Func(Of Boolean)(AddressOf ToggleClearDotsColour))) Then
                    CountTimes += 1
                End If
                TimeToEvaluation = Now.TimeOfDay

            End If


        End While

    End Sub

    Private Function ToggleClearDotsColour() As Boolean
        If cmdClearDots.BackColor = SystemColors.Highlight Then
            cmdClearDots.BackColor = Me.BackColor
            Return False
        End If
        cmdClearDots.BackColor = SystemColors.Highlight
        Return True
    End Function


    ''' <summary>
    ''' Rebuilds the grid from oNetLists with the current list format. Sorting comes before
    ''' renumbering, so the serial NET- numbers follow the sorted order. Nets whose name or net
    ''' string is blank get no row.
    ''' </summary>
    Private Sub populateDataGridNet()
        LoadingNetList = True
        Dim bErrorInNet As Boolean = False

        LoadNetslistFormats()
        ReadNetsListSettings()
        If CurrentFormat.Ascending Then
            SortRowsNetNameAscending()
            RenameNetsSeriallyAscending()
        Else
            SortRowsNetNameDescending()
            RenameNetsSeriallyDecending()
        End If

        NetListDataGridView.Rows.Clear()
        For lngNetsCount As Integer = 0 To oNetLists.Count - 1
            Dim oNewNet As NetList = oNetLists.Item(lngNetsCount)
            Dim rowIndex As Integer

            If Not oNewNet.NetName.Trim = String.Empty And Not oNewNet.NetListString.Trim = String.Empty Then
                rowIndex = NetListDataGridView.Rows.Add()
                If CurrentFormat.UpperCase Then
                    ' Tag keeps the name in its original case as the key into oNetLists, while
                    ' Value may be shown upper-cased.
                    NetListDataGridView.Rows(rowIndex).Cells("NetName").Tag = oNewNet.NetName
                    NetListDataGridView.Rows(rowIndex).Cells("NetName").Value = oNewNet.NetName.ToUpperInvariant()
                    NetListDataGridView.Rows(rowIndex).Cells("NetList").Value = oNewNet.NetListString.ToUpperInvariant()
                Else
                    NetListDataGridView.Rows(rowIndex).Cells("NetName").Tag = oNewNet.NetName
                    NetListDataGridView.Rows(rowIndex).Cells("NetName").Value = oNewNet.NetName
                    NetListDataGridView.Rows(rowIndex).Cells("NetList").Value = oNewNet.NetListString
                End If
                Try
                    ' During Recreate, pressures come back by matching each rebuilt net's OldName
                    ' against the names captured before the rebuild; a net with no match keeps its
                    ' own pressure.
                    If OldNetPressure IsNot Nothing Then
                        If OldNetPressure.Contains(oNewNet.OldName) Then
                            NetListDataGridView.Rows(rowIndex).Cells("NetPressure").Value = OldNetPressure.Item(oNewNet.OldName)
                            oNewNet.NetPressure = OldNetPressure.Item(oNewNet.OldName)
                        End If

                        ' With captured pressures, the cell Tag gets the unit of the current
                        ' drawing rather than the net's stored unit.
                        If pressureUnit.Trim <> "" Then
                            NetListDataGridView.Rows(rowIndex).Cells("NetPressure").Tag = pressureUnit
                        End If
                    Else
                        NetListDataGridView.Rows(rowIndex).Cells("NetPressure").Value = oNewNet.NetPressure
                        NetListDataGridView.Rows(rowIndex).Cells("NetPressure").Tag = oNewNet.NetUnit
                    End If
                Catch
                End Try

                ' The Status image column is reached by name, whatever the number of data columns
                ' before it.
                If oNewNet.ErrorInNet = True Then
                    NetListDataGridView.Rows(rowIndex).Cells("Status").Value = My.Resources.NetErr
                    bErrorInNet = True
                    NetListDataGridView.Rows(rowIndex).Cells("Status").ToolTipText = resManager.GetString("NetListHasChanged")
                Else
                    NetListDataGridView.Rows(rowIndex).Cells("Status").Value = My.Resources.GreenTick
                    NetListDataGridView.Rows(rowIndex).Cells("Status").ToolTipText = String.Empty
                End If

            End If
        Next
        NetListDataGridView.CurrentCell = Nothing
        ' Any net flagged as changed disables Export and Insert, so the user has to recreate the
        ' list before writing it out.
        If bErrorInNet Then
            cmdExport.Enabled = False
            ButtInsert.Enabled = False
            EnableRecreate()

        Else
            cmdExport.Enabled = True
            ButtInsert.Enabled = True
        End If
    End Sub
    ''' <summary>
    ''' Numbers the NET- names 1, 2, 3 in list order and leaves other names alone. For example, the
    ''' sorted list NET-1, NET-3, P1 becomes NET-1, NET-2, P1. The Contains test is case-sensitive
    ''' and matches "NET-" anywhere in the name.
    ''' </summary>
    Private Sub RenameNetsSeriallyAscending()
        Dim iCount As Integer = 1
        For counter As Integer = 0 To oNetLists.Count - 1
            Dim oNewNet As NetList = oNetLists(counter)
            Dim strNewNetName As String = "NET-" & iCount.ToString
            If oNewNet.NetName.Contains("NET-") Then
                If oNewNet.NetName <> strNewNetName Then
                    oNewNet.NetName = strNewNetName
                End If
                iCount += 1
            End If
        Next

    End Sub
    ''' <summary>
    ''' Counts down from the number of NET- names, so the last one is NET-1. For example, P1,
    ''' NET-3, NET-1 becomes P1, NET-2, NET-1.
    ''' </summary>
    Private Sub RenameNetsSeriallyDecending()
        Dim iCount As Integer = 0
        For counter As Integer = 0 To oNetLists.Count - 1
            If oNetLists(counter).NetName.Contains("NET-") Then
                iCount += 1
            End If
        Next
        For counter As Integer = 0 To oNetLists.Count - 1
            Dim oNewNet As NetList = oNetLists(counter)
            Dim strNewNetName As String = "NET-" & iCount.ToString
            If oNewNet.NetName.Contains("NET-") Then
                If oNewNet.NetName <> strNewNetName Then
                    oNewNet.NetName = strNewNetName
                End If
                iCount -= 1
            End If

        Next

    End Sub

    ''' <summary>
    ''' Returns True when the first name should come after the second, comparing them in natural
    ''' order. Both names are split into a text part and a number part. Two numeric leading parts
    ''' compare by value and then by the rest of the text. Two text leading parts compare by text
    ''' and then by their trailing numbers, so NET-3 comes after NET-1 and P1 after NET-3. When only
    ''' one name starts with a number, the whole upper-cased strings are compared.
    ''' </summary>
    Private Function IsGreaterInPosition(ByVal StringToComapre As String, ByVal StringComapreWith As String) As Boolean

        Dim StrFirstPart As String = String.Empty
        Dim StrSecondPart As String = String.Empty
        Dim StrFirstPartToComapreWith As String = String.Empty
        Dim StrSecondPartToComapreWith As String = String.Empty
        Dim bIsNumericVal As Boolean

        SplitToTextAndNumberPart(StringToComapre, StrFirstPart, StrSecondPart)

        SplitToTextAndNumberPart(StringComapreWith, StrFirstPartToComapreWith, StrSecondPartToComapreWith)


        If IsNumeric(StrFirstPart) And IsNumeric(StrFirstPartToComapreWith) Then
            If CType(StrFirstPart, Double) > CType(StrFirstPartToComapreWith, Double) Then
                bIsNumericVal = True
            ElseIf CType(StrFirstPart, Double) < CType(StrFirstPartToComapreWith, Double) Then
                bIsNumericVal = False
            ElseIf CType(StrFirstPart, Double) = CType(StrFirstPartToComapreWith, Double) Then
                If UCase(StrSecondPart) > UCase(StrSecondPartToComapreWith) Then
                    bIsNumericVal = True
                Else
                    bIsNumericVal = False
                End If
            End If
        ElseIf IsNumeric(StrFirstPart) = False And IsNumeric(StrFirstPartToComapreWith) = False Then
            If UCase(StrFirstPart) > UCase(StrFirstPartToComapreWith) Then
                bIsNumericVal = True
            ElseIf UCase(StrFirstPart) < UCase(StrFirstPartToComapreWith) Then
                bIsNumericVal = False
            ElseIf UCase(StrFirstPart) = UCase(StrFirstPartToComapreWith) Then
                If IsNumeric(StrSecondPart) And IsNumeric(StrSecondPartToComapreWith) Then
                    If Math.Abs(CType(StrSecondPart, Double)) > Math.Abs(CType(StrSecondPartToComapreWith, Double)) Then
                        bIsNumericVal = True
                    Else
                        bIsNumericVal = False
                    End If
                Else
                    If UCase(StrSecondPart) > UCase(StrSecondPartToComapreWith) Then
                        bIsNumericVal = True
                    Else
                        bIsNumericVal = False
                    End If
                End If
            End If
        Else
            If UCase(StringToComapre) > UCase(StringComapreWith) Then
                bIsNumericVal = True
            Else
                bIsNumericVal = False
            End If
        End If
        IsGreaterInPosition = bIsNumericVal

    End Function
    ''' <summary>
    ''' Integer-only test that takes the place of the Visual Basic IsNumeric inside this class.
    ''' "007" and " 5" pass, while "3.5" and anything beyond the Int32 range fail.
    ''' </summary>
    Private Function IsNumeric(ByVal Val As String) As Boolean
        Try
            Dim i As Integer
            If Integer.TryParse(Val, i) Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception

        End Try
    End Function
    ''' <summary>
    ''' Exchange sort: each position swaps with every later net that should come before it, so after
    ''' the pass over position i, it holds the smallest remaining net. This takes about n squared
    ''' comparisons.
    ''' </summary>
    Public Sub SortRowsNetNameAscending()
        Dim iRcnt As Integer
        Dim iCcnt As Integer
        Dim StrFirstString As String = String.Empty
        Dim StrSecondString As String = String.Empty
        Dim paramSwap As Boolean
        For iRcnt = 0 To oNetLists.Count - 1
            For iCcnt = iRcnt + 1 To oNetLists.Count - 1
                StrFirstString = oNetLists(iRcnt).NetName
                StrSecondString = oNetLists(iCcnt).NetName
                paramSwap = IsGreaterInPosition(StrFirstString, StrSecondString)
                If paramSwap Then
                    Dim oNew As NetList = oNetLists(iRcnt)
                    oNetLists(iRcnt) = oNetLists(iCcnt)
                    oNetLists(iCcnt) = oNew
                End If

            Next iCcnt
        Next iRcnt

    End Sub
    ''' <summary>
    ''' Same exchange as the ascending sort, but it swaps whenever the earlier name is not greater,
    ''' so the largest name moves to the front; equal names also swap.
    ''' </summary>
    Public Sub SortRowsNetNameDescending()
        Dim iRcnt As Integer
        Dim iCcnt As Integer
        Dim StrFirstString As String = String.Empty
        Dim StrSecondString As String = String.Empty
        Dim paramSwap As Boolean
        For iRcnt = 0 To oNetLists.Count - 1
            For iCcnt = iRcnt + 1 To oNetLists.Count - 1
                StrFirstString = oNetLists(iRcnt).NetName
                StrSecondString = oNetLists(iCcnt).NetName
                paramSwap = IsGreaterInPosition(StrFirstString, StrSecondString)
                If paramSwap = False Then
                    Dim oNew As NetList = oNetLists(iRcnt)
                    oNetLists(iRcnt) = oNetLists(iCcnt)
                    oNetLists(iCcnt) = oNew
                End If
            Next iCcnt
        Next iRcnt
    End Sub

    ''' <summary>
    ''' True when any entity in the whole drawing carries extended data registered to
    ''' "HyDrawNetListErrorDot"; the collection argument does not narrow the search.
    ''' </summary>
    Private Function IsErrorDotsExists(ByVal objectIdColl As ObjectIdCollection) As Boolean

        Dim resBuf As TypedValue() = New TypedValue(0) {}
        resBuf.SetValue(New TypedValue(CType(DxfCode.ExtendedDataRegAppName, Integer), "HyDrawNetListErrorDot"), 0)

        Dim filterList As SelectionFilter = New SelectionFilter(resBuf)

        Dim pmptSelRes As PromptSelectionResult = acDoc.Editor.SelectAll(filterList)


        If pmptSelRes.Status = PromptStatus.OK Then
            If pmptSelRes.Value.GetObjectIds().Count > 0 Then
                Return True
            End If
        End If
        Return False

    End Function

    Private Sub EnableRecreate()
        Dim TimeToEvaluation As TimeSpan = TimeSpan.MinValue

        If Now.TimeOfDay.TotalSeconds - TimeToEvaluation.TotalSeconds > 0.8 Then
            If BtnRecreate.BackColor = SystemColors.Highlight Then
                BtnRecreate.BackColor = Me.BackColor
            Else
                BtnRecreate.BackColor = SystemColors.Highlight
            End If
            TimeToEvaluation = Now.TimeOfDay
        End If
    End Sub


    ''' <summary>
    ''' PointMonitor-style handler that rescales every error-dot block so its size on screen stays
    ''' the same at any zoom. The scale is a constant divided by the pixels per drawing unit at the
    ''' block's position. For metric, 30 pixels give 15 / 30 = 0.5. For imperial, 381 / 30 = 12.7,
    ''' times the mm-to-inch factor 0.03937, is also about 0.5.
    ''' </summary>
    Private Sub ResizeErrorDot(ByVal sender As Object, ByVal e As Autodesk.AutoCAD.EditorInput.PointMonitorEventArgs)
        Dim bCancelledByUser As Boolean = False
        Dim oTransact As Transaction = acDoc.Database.TransactionManager.StartTransaction
        Dim DocLock As DocumentLock = acDoc.LockDocument()
        Try
            ' The drawing settings are read again on every call, so a change of unit system takes
            ' effect on the next pointer move.
            DrawingSetting = CUtility.ReadData(acDoc)
            Dim AdjustFactor As Double
            If DrawingSetting.DrawingUnit = Settings.EnumUnitType.Imperial Then
                AdjustFactor = Math.Round(1 / 25.4, 6)
            Else
                AdjustFactor = 1
            End If

            Dim resBuf As TypedValue() = New TypedValue(0) {}
            resBuf.SetValue(New TypedValue(CType(DxfCode.ExtendedDataRegAppName, Integer), "HyDrawNetListErrorDot"), 0)
            Dim filterList As SelectionFilter = New SelectionFilter(resBuf)
            Dim pmptSelRes As PromptSelectionResult = acDoc.Editor.SelectAll(filterList)


            If pmptSelRes.Status = PromptStatus.OK Then
                If pmptSelRes.Value.GetObjectIds().Count > 0 Then
                    For Each objID As ObjectId In pmptSelRes.Value.GetObjectIds()

                        ' Each matching entity is cast to a block reference; any other entity type
                        ' makes the cast throw, and the whole rescale is aborted.
                        Dim acBlkRef As BlockReference = oTransact.GetObject(objID, OpenMode.ForWrite)
                        Dim Point As Point3d = acBlkRef.Position
                        Dim PixelSize As Double = e.Context.DrawContext.Viewport.GetNumPixelsInUnitSquare(Point).X

                        If DrawingSetting.DrawingUnit = Settings.EnumUnitType.Imperial Then
                            PixelSize = 381 / PixelSize
                        Else
                            PixelSize = 15 / PixelSize
                        End If

                        acBlkRef.ScaleFactors = New Scale3d(AdjustFactor * PixelSize)
                    Next
                End If
            End If ' PromptSelectionResultStatus

            oTransact.Commit()
        Catch ex As Exception
            oTransact.Abort()
        Finally
            DocLock.Dispose()
            oTransact.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Restores the lineweights before the nets are rebuilt, and hides the form during the rebuild;
    ''' the form is shown again whatever the rebuild's outcome.
    ''' </summary>
    Private Sub BtnRecreate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnRecreate.Click
        RecreateClick = True
        UnhighlighAllRows()
        Me.Visible = False
        RecreateNetList()
        Me.Visible = True

    End Sub

    ''' <summary>
    ''' Rebuilds the nets from the current geometry of the same selection, keeping the pressures the
    ''' user entered. Pressures are captured by displayed net name. Any error while reading rows,
    ''' including a duplicate name, ends the capture and keeps what was gathered so far.
    ''' </summary>
    Private Sub RecreateNetList()

        Try
            OldNetPressure = New Collection
            For row As Integer = 0 To NetListDataGridView.Rows.Count
                If NetListDataGridView.Rows(row).Cells("NetPressure").Value IsNot Nothing Then
                    OldNetPressure.Add(NetListDataGridView.Rows(row).Cells("NetPressure").Value, NetListDataGridView.Rows(row).Cells("NetName").Value.ToString)
                End If
            Next
        Catch
        End Try

        Dim oNewCreateNets As New CNetList()
        Dim oNewNetLists As NetLists = Nothing
        ' The original selection is reused, and a new one is made only when none was kept.
        If objectIdColl Is Nothing Then
            objectIdColl = SelectSymbolsPortConnectionLines(acDoc, True, True, True, False, "")
        End If
        If objectIdColl Is Nothing Then
            Exit Sub
        ElseIf objectIdColl.Count > 0 Then

            Try
                ' This always builds fresh nets, never reads the stored ones, so nets flagged as
                ' changed are derived again from the drawing.
                oNewNetLists = oNewCreateNets.CreateNetList(objectIdColl, Nothing, Nothing, Nothing)
            Catch ex As CreateNetException
                MsgBox(ex.Message, MsgBoxStyle.OkOnly, Me.Text)
                Exit Sub
            Finally
                ' The form is enabled again whether the build succeeded or not.
                Me.Enabled = True
            End Try
            ' When no nets result, the message is shown and the grid keeps its previous contents.
            If oNewNetLists.Count = 0 Then

                MsgBox(resManager.GetString("NoNetToDispaySelectedSymbolsAreNotConnected"), MsgBoxStyle.OkOnly, MsgCaption)
                Exit Sub
            End If
            oCreateNets = oNewCreateNets
            oNetLists = oNewNetLists
            cmdClearDots.Enabled = True

            ' populateDataGridNet consumes OldNetPressure, and clearing it afterwards makes later
            ' fills use each net's stored pressure.
            populateDataGridNet()
            OldNetPressure = Nothing

            If IsErrorDotsExists(objectIdColl) Then
                BackgroundWorker1.CancelAsync()
                If Not BackgroundWorker1.IsBusy Then
                    BackgroundWorker1.RunWorkerAsync()
                End If
            Else
                cmdClearDots.Enabled = False
            End If
            LoadingNetList = False
        End If
    End Sub

    ''' <summary>
    ''' Closes without saving anything, after restoring the lineweights that highlighting committed
    ''' to the drawing.
    ''' </summary>
    Private Sub ButCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButCancel.Click
        Try
            UnhighlighAllRows()
            oEditor.UpdateScreen()
            Me.Close()
        Catch ex As Exception
            Me.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Gives the "Standard" text style only to the data, title and header cell styles that have no
    ''' text style yet; existing assignments are kept.
    ''' </summary>
    Private Sub SetTableTextStyle(ByVal acDoc As Document, ByVal acTrans As Transaction, ByVal acTableStyle As TableStyle)
        Dim tstbl As TextStyleTable
        tstbl = acTrans.GetObject(acDoc.Database.TextStyleTableId, OpenMode.ForRead)

        Dim textStyleId As Autodesk.AutoCAD.DatabaseServices.ObjectId = tstbl.Item("Standard")
        If acTableStyle.TextStyle("_DATA").IsNull Then
            acTableStyle.SetTextStyle(textStyleId, "_DATA")
        End If

        If acTableStyle.TextStyle("_TITLE").IsNull Then
            acTableStyle.SetTextStyle(textStyleId, "_TITLE")
        End If

        If acTableStyle.TextStyle("_HEADER").IsNull Then
            acTableStyle.SetTextStyle(textStyleId, "_HEADER")
        End If

    End Sub

    ''' <summary>
    ''' Places one table, starting at grid row noOfRowsCreated, inside a rectangle the user picks.
    ''' Rows are added until the table is at least as tall as the rectangle. Cancelling either pick
    ''' sets UserCancelled and stops the caller's loop.
    ''' </summary>
    Private Sub InsertNetList(ByRef UserCancelled As Boolean)


        Dim acDoc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim oEditor As Editor = acDoc.Editor
        Dim DocLock As DocumentLock

        Dim acPt3d As Point3d

        Dim acPtRes As PromptPointResult
        Dim acPtOpt As PromptPointOptions = New PromptPointOptions(vbLf + resManager.GetString("SelectAreaToCreateNetListSpecifyFirstCorner"))
        acPtRes = oEditor.GetPoint(acPtOpt)

        If Not acPtRes.Status = PromptStatus.OK Then
            UserCancelled = True
            acedPostCommandPrompt()
            Exit Sub
        Else

            acPt3d = acPtRes.Value
        End If
        Dim acPtCornerOpt As PromptCornerOptions = New PromptCornerOptions(vbLf + resManager.GetString("SpecifyOppositeCorner"), acPt3d)
        acPtRes = oEditor.GetCorner(acPtCornerOpt)

        If Not acPtRes.Status = PromptStatus.OK Then
            UserCancelled = True
            acedPostCommandPrompt()
            Exit Sub
        End If
        acedPostCommandPrompt()

        Dim RectHight As Double
        ' Only the rectangle's height limits the table. The table is placed at the picked corner
        ' with the higher Y, which keeps that corner's X as well.
        RectHight = Abs(acPt3d.Y - acPtRes.Value.Y)
        If acPt3d.Y < acPtRes.Value.Y Then
            acPt3d = acPtRes.Value
        End If

        Dim acCurDb As Database = acDoc.Database

        Dim acTrans As Transaction = acCurDb.TransactionManager.StartTransaction
        DocLock = acDoc.LockDocument()

        Try
            Dim oCurrentdrawingSettings As New Settings
            oCurrentdrawingSettings = CUtility.ReadData(Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument)
            ' The text height comes from the format for the drawing's unit system. The DrawingUnit
            ' field set here also decides the cell margins and the width scaling in
            ' ReadNetsListSettings.
            If oCurrentdrawingSettings.DrawingUnit = Settings.EnumUnitType.Imperial Then
                textHeight = CurrentFormat.TextSizeInch
                Me.DrawingUnit = Settings.EnumDrawingLengthUnit.kInch
            Else
                textHeight = CurrentFormat.TextSizeMM
                Me.DrawingUnit = Settings.EnumDrawingLengthUnit.kMm
            End If

            Dim acBlkTbl As BlockTable
            acBlkTbl = acTrans.GetObject(acCurDb.BlockTableId, OpenMode.ForWrite)

            Dim TableDictionary As DBDictionary = acTrans.GetObject(acDoc.Database.TableStyleDictionaryId, OpenMode.ForRead)
            Dim oNetListTableStyleId As ObjectId

            Dim acBlkTblRec As BlockTableRecord
            Dim oNetListTableStyle As TableStyle

            ' Looks up the table style by its localized name. When the lookup throws because the
            ' style is missing, the Catch block creates and registers a new style with the same
            ' settings, plus margins, a description and a suppressed title.
            Try
                oNetListTableStyleId = TableDictionary.GetAt(resManager.GetString("HyDrawNetList"))
                oNetListTableStyle = acTrans.GetObject(oNetListTableStyleId, OpenMode.ForWrite)
                UpdateTableStyleProperties(oNetListTableStyle)
                SetTableTextStyle(acDoc, acTrans, oNetListTableStyle)
            Catch ex As Exception

                TableDictionary.UpgradeOpen()
                Dim acTableStyle As New TableStyle
                oNetListTableStyleId = TableDictionary.SetAt(resManager.GetString("HyDrawNetList"), acTableStyle)
                UpdateTableStyleProperties(acTableStyle)
                updatetablecellmargin(acTableStyle)
                SetTableStyleProperties(acTableStyle)
                SetTableTextStyle(acDoc, acTrans, acTableStyle)
                acTrans.AddNewlyCreatedDBObject(acTableStyle, True)
            End Try

            acBlkTblRec = acTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
            Dim NewTable As Table
            NewTable = New Table()
            NewTable.TableStyle = oNetListTableStyleId


            NewTable.Position = acPt3d
            Dim index As Integer
            ' The first row takes the header style, the first column is resized, and the others
            ' are inserted at their format widths; the Status column is excluded.
            If CurrentFormat.Heading = "Above" Then
                Dim row As CellRange = NewTable.Cells(0, -1)
                row.Style = "_HEADER"


                For cellIndex As Integer = 0 To NetListDataGridView.ColumnCount - 2
                    If cellIndex = 0 Then
                        NewTable.Columns(cellIndex).Width = oArrayofWidth(cellIndex)
                        NewTable.Cells(0, cellIndex).TextString = NetListDataGridView.Columns(cellIndex).HeaderText
                    Else
                        NewTable.InsertColumns(cellIndex, oArrayofWidth(cellIndex), 1)

                        NewTable.Cells(0, cellIndex).TextString = NetListDataGridView.Columns(cellIndex).HeaderText
                    End If

                Next

                Dim range As CellRange = CellRange.Create(NewTable, 0, 0, NewTable.Rows.Count - 1, NewTable.Columns.Count - 1)

                index = 1
                ' The layout is regenerated before each row so that Height is current, and the
                ' first pass always adds a row. With rows 7 units tall and a rectangle 30 high,
                ' the table grows 7, 14, 21, 28; at 28 one more row is added, giving 35, and then
                ' the loop stops. The table can therefore run one row past the rectangle.
                For i As Integer = noOfRowsCreated To NetListDataGridView.RowCount - 1
                    NewTable.GenerateLayout()
                    If RectHight <= NewTable.Height And i > noOfRowsCreated Then
                        Exit For
                    End If
                    NewTable.InsertRows(index, 0.25, 1)
                    For cellIndex As Integer = 0 To NetListDataGridView.ColumnCount - 2
                        Dim CellText As String
                        If NetListDataGridView.Rows(i).Cells(cellIndex).Value IsNot Nothing Then
                            CellText = NetListDataGridView.Rows(i).Cells(cellIndex).Value.ToString
                            NewTable.Cells(index, cellIndex).TextString = CellText
                        Else
                            NewTable.Cells(index, cellIndex).TextString = String.Empty
                        End If
                    Next
                    index = index + 1


                Next
            ElseIf CurrentFormat.Heading = "Below" Then
                Dim row As CellRange = NewTable.Cells(0, -1)
                row.Style = "_HEADER"


                For cellIndex As Integer = 0 To NetListDataGridView.ColumnCount - 2
                    If cellIndex = 0 Then
                        NewTable.Columns(cellIndex).Width = oArrayofWidth(cellIndex)
                    Else
                        NewTable.InsertColumns(cellIndex, oArrayofWidth(cellIndex), 1)

                    End If

                Next
                Dim range As CellRange = CellRange.Create(NewTable, 0, 0, NewTable.Rows.Count - 1, NewTable.Columns.Count - 1)
                index = 1
                For i As Integer = noOfRowsCreated To NetListDataGridView.RowCount - 1
                    NewTable.GenerateLayout()
                    If RectHight <= NewTable.Height And i > noOfRowsCreated Then
                        Exit For
                    End If
                    NewTable.InsertRows(index, 0.25, 1)
                    For cellIndex As Integer = 0 To NetListDataGridView.ColumnCount - 2
                        Dim CellText As String
                        If NetListDataGridView.Rows(i).Cells(cellIndex).Value IsNot Nothing Then
                            CellText = NetListDataGridView.Rows(i).Cells(cellIndex).Value.ToString
                            NewTable.Cells(index - 1, cellIndex).TextString = CellText
                        Else
                            NewTable.Cells(index - 1, cellIndex).TextString = String.Empty
                        End If

                    Next
                    index = index + 1


                Next
                For cellIndex As Integer = 0 To NetListDataGridView.ColumnCount - 2
                    NewTable.Cells(NewTable.Rows.Count - 1, cellIndex).TextString = NetListDataGridView.Columns(cellIndex).HeaderText
                Next
            Else

                Dim row As CellRange = NewTable.Cells(0, -1)
                row.Style = "_HEADER"


                For cellIndex As Integer = 0 To NetListDataGridView.ColumnCount - 2
                    If cellIndex = 0 Then
                        NewTable.Columns(cellIndex).Width = oArrayofWidth(cellIndex)
                    Else
                        NewTable.InsertColumns(cellIndex, oArrayofWidth(cellIndex), 1)

                    End If

                Next
                Dim range As CellRange = CellRange.Create(NewTable, 0, 0, NewTable.Rows.Count - 1, NewTable.Columns.Count - 1)
                index = 0
                For i As Integer = noOfRowsCreated To NetListDataGridView.RowCount - 1
                    NewTable.GenerateLayout()
                    If RectHight <= NewTable.Height And i > noOfRowsCreated Then
                        Exit For
                    End If
                    If index > 0 Then
                        NewTable.InsertRows(index, 0.25, 1)
                    End If

                    For cellIndex As Integer = 0 To NetListDataGridView.ColumnCount - 2
                        Dim CellText As String
                        If NetListDataGridView.Rows(i).Cells(cellIndex).Value IsNot Nothing Then
                            CellText = NetListDataGridView.Rows(i).Cells(cellIndex).Value.ToString
                            NewTable.Cells(index, cellIndex).TextString = CellText
                        Else
                            NewTable.Cells(index, cellIndex).TextString = String.Empty
                        End If
                    Next
                    index = index + 1


                Next

            End If
            ' Column alignment comes from AlignmentHashTable through the grid column's name; a
            ' missing entry or an unknown code gives middle-left.
            For CellIndex As Integer = 0 To NetListDataGridView.ColumnCount - 2
                Dim cellAllign As Integer = 0
                If AlignmentHashTable.Contains("Key" & NetListDataGridView.Columns(CellIndex).Name.ToUpper(resManager.GetEnCurrentCulture)) Then
                    cellAllign = CInt(AlignmentHashTable.Item("Key" & NetListDataGridView.Columns(CellIndex).Name.ToUpper(resManager.GetEnCurrentCulture)))
                End If

                Select Case cellAllign
                    Case 0
                        Dim column As CellRange = NewTable.Columns(CellIndex)
                        column.Alignment = CellAlignment.MiddleLeft
                    Case 1
                        Dim column As CellRange = NewTable.Columns(CellIndex)
                        column.Alignment = CellAlignment.MiddleCenter
                    Case 2
                        Dim column As CellRange = NewTable.Columns(CellIndex)
                        column.Alignment = CellAlignment.MiddleRight
                    Case Else
                        Dim column As CellRange = NewTable.Columns(CellIndex)
                        column.Alignment = CellAlignment.MiddleLeft
                End Select

            Next

            ' With a header row, one row of the table is not data. For example, a header and 4
            ' data rows give Rows.Count 5, and the counter moves on by 4.
            If CurrentFormat.Heading = "Above" Or CurrentFormat.Heading = "Below" Then
                noOfRowsCreated = noOfRowsCreated + NewTable.Rows.Count - 1
            Else
                noOfRowsCreated = noOfRowsCreated + NewTable.Rows.Count
            End If

            ' Runs after all rows exist, so that the header and neighbouring data rows get their
            ' final styles and alignment.
            SetAllignmentForCell(NewTable, CurrentFormat.Heading)

            ' The text height is applied to every cell, and the layout is generated again to
            ' match.
            CellRange.Create(NewTable, 0, 0, NewTable.Rows.Count - 1, NewTable.Columns.Count - 1).TextHeight = textHeight
            NewTable.GenerateLayout()


            ' GetPoint and GetCorner return points in the current UCS, so the table, placed at
            ' those coordinates, is moved into world coordinates before it is added to model
            ' space.
            NewTable.TransformBy(oEditor.CurrentUserCoordinateSystem)
            acBlkTblRec.AppendEntity(NewTable)
            acTrans.AddNewlyCreatedDBObject(NewTable, True)


            ' Commit the changes
            acTrans.Commit()
        Catch ex As Exception

            ' Any error discards this table and its style changes together, is reported, and ends
            ' the insert loop.
            acTrans.Abort()
            UserCancelled = True
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, MsgCaption)
        Finally
            ' Dispose of any non-managed objects we can
            DocLock.Dispose()
            acTrans.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' Sets the header and data styles on the rows next to the header, and aligns the data row next
    ''' to the header by the column codes. Above styles row 0 as header and row 1 as data. Below
    ''' styles the last row as header, and the row before it and row 0 as data. Errors are shown in
    ''' a message box rather than passed on.
    ''' </summary>
    Private Sub SetAllignmentForCell(ByRef netlistlistTable As Table, ByVal HeadingStyle As String)
        Try
            If HeadingStyle = "Above" Then
                Dim row As CellRange = netlistlistTable.Rows(0)
                row.Style = "_HEADER"

                Dim row2 As CellRange = netlistlistTable.Rows(1)
                row2.Style = "_DATA"

                For CellIndex As Integer = 0 To NetListDataGridView.ColumnCount - 2

                    Dim cellAllign As Integer = 0
                    If AlignmentHashTable.Contains("Key" & NetListDataGridView.Columns(CellIndex).Name.ToUpper(resManager.GetEnCurrentCulture)) Then
                        cellAllign = CInt(AlignmentHashTable.Item("Key" & NetListDataGridView.Columns(CellIndex).Name.ToUpper(resManager.GetEnCurrentCulture)))
                    End If
                    Select Case cellAllign
                        Case 0
                            Dim column2 As CellRange = netlistlistTable.Cells(1, CellIndex)
                            column2.Alignment = CellAlignment.MiddleLeft
                        Case 1
                            Dim column2 As CellRange = netlistlistTable.Cells(1, CellIndex)
                            column2.Alignment = CellAlignment.MiddleCenter
                        Case 2
                            Dim column2 As CellRange = netlistlistTable.Cells(1, CellIndex)
                            column2.Alignment = CellAlignment.MiddleRight
                        Case Else
                            Dim column2 As CellRange = netlistlistTable.Cells(1, CellIndex)
                            column2.Alignment = CellAlignment.MiddleLeft
                    End Select

                Next

            ElseIf HeadingStyle = "Below" Then

                Dim row As CellRange = netlistlistTable.Rows(netlistlistTable.Rows.Count - 1)
                row.Style = "_HEADER"

                Dim row2 As CellRange = netlistlistTable.Rows(netlistlistTable.Rows.Count - 2)
                row2.Style = "_DATA"

                Dim row4 As CellRange = netlistlistTable.Rows(0)
                row4.Style = "_DATA"

                For CellIndex As Integer = 0 To NetListDataGridView.ColumnCount - 2

                    Dim cellAllign As Integer = 0
                    If AlignmentHashTable.Contains("Key" & NetListDataGridView.Columns(CellIndex).Name.ToUpper(resManager.GetEnCurrentCulture)) Then
                        cellAllign = CInt(AlignmentHashTable.Item("Key" & NetListDataGridView.Columns(CellIndex).Name.ToUpper(resManager.GetEnCurrentCulture)))
                    End If

                    Select Case cellAllign
                        Case 0
                            Dim column2 As CellRange = netlistlistTable.Cells(0, CellIndex)
                            column2.Alignment = CellAlignment.MiddleLeft
                            Dim column4 As CellRange = netlistlistTable.Cells(netlistlistTable.Rows.Count - 2, CellIndex)
                            column4.Alignment = CellAlignment.MiddleLeft
                        Case 1
                            Dim column2 As CellRange = netlistlistTable.Cells(0, CellIndex)
                            column2.Alignment = CellAlignment.MiddleCenter
                            Dim column4 As CellRange = netlistlistTable.Cells(netlistlistTable.Rows.Count - 2, CellIndex)
                            column4.Alignment = CellAlignment.MiddleCenter
                        Case 2
                            Dim column2 As CellRange = netlistlistTable.Cells(0, CellIndex)
                            column2.Alignment = CellAlignment.MiddleRight
                            Dim column4 As CellRange = netlistlistTable.Cells(netlistlistTable.Rows.Count - 2, CellIndex)
                            column4.Alignment = CellAlignment.MiddleRight
                        Case Else
                            Dim column2 As CellRange = netlistlistTable.Cells(0, CellIndex)
                            column2.Alignment = CellAlignment.MiddleLeft
                            Dim column4 As CellRange = netlistlistTable.Cells(netlistlistTable.Rows.Count - 2, CellIndex)
                            column4.Alignment = CellAlignment.MiddleLeft
                    End Select

                Next
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Sub


    ''' <summary>
    ''' Width of the longest text in the column, counted in characters, measured with a DBText at
    ''' textHeight plus a margin of one text height on each side. Extents 20 wide at height 2.5 give
    ''' 25. Every cell in the column must hold a value, because each one is converted with ToString.
    ''' </summary>
    Private Function GetColWidth(ByVal ColIndex As Integer) As Double

        Dim txt As New DBText()
        txt.Height = textHeight
        txt.TextString = NetListDataGridView.Columns(ColIndex).HeaderText
        txt.SetDatabaseDefaults()

        For rowIndex As Integer = 0 To NetListDataGridView.RowCount - 1
            Dim strTextToCompare As String = NetListDataGridView.Rows(rowIndex).Cells(ColIndex).Value.ToString
            If strTextToCompare.Length > txt.TextString.Length Then
                txt.TextString = strTextToCompare
            End If
        Next

        Return txt.GeometricExtents.MaxPoint.X - txt.GeometricExtents.MinPoint.X + (textHeight * 2)
    End Function
    ''' <summary>
    ''' Applies textHeight to the style, so InsertNetList must assign textHeight before calling it.
    ''' </summary>
    Private Sub UpdateTableStyleProperties(ByRef acTableStyle As TableStyle)

        acTableStyle.SetTextHeight(textHeight, 1)
        acTableStyle.SetTextHeight(textHeight, 2)
        acTableStyle.SetTextHeight(textHeight, 4)

    End Sub
    ''' <summary>
    ''' Sets the same margin on every side of the data, title and header cells: 1.0 by default, or
    ''' 0.04 when the drawing length unit is inches.
    ''' </summary>
    Private Sub updatetablecellmargin(ByRef acTableStyle As TableStyle)
        Dim marValue As Double
        marValue = 1.0
        If Me.DrawingUnit = Settings.EnumDrawingLengthUnit.kInch Then
            marValue = 0.04
        End If

        acTableStyle.SetMargin(CellMargins.Top, marValue, "_DATA")
        acTableStyle.SetMargin(CellMargins.Bottom, marValue, "_DATA")
        acTableStyle.SetMargin(CellMargins.Left, marValue, "_DATA")
        acTableStyle.SetMargin(CellMargins.Right, marValue, "_DATA")

        acTableStyle.SetMargin(CellMargins.Top, marValue, "_TITLE")
        acTableStyle.SetMargin(CellMargins.Bottom, marValue, "_TITLE")
        acTableStyle.SetMargin(CellMargins.Left, marValue, "_TITLE")
        acTableStyle.SetMargin(CellMargins.Right, marValue, "_TITLE")

        acTableStyle.SetMargin(CellMargins.Top, marValue, "_HEADER")
        acTableStyle.SetMargin(CellMargins.Bottom, marValue, "_HEADER")
        acTableStyle.SetMargin(CellMargins.Left, marValue, "_HEADER")
        acTableStyle.SetMargin(CellMargins.Right, marValue, "_HEADER")
    End Sub

    Private Sub SetTableStyleProperties(ByVal acTableStyle As TableStyle)

        acTableStyle.Description = resManager.GetString("StyleForHydrawNetList")
        ' With the title row suppressed, the table starts directly with the header or data rows
        ' that InsertNetList writes.
        acTableStyle.IsTitleSuppressed = True
        acTableStyle.SetTextHeight(textHeight, 1)
        acTableStyle.SetTextHeight(textHeight, 2)
        acTableStyle.SetTextHeight(textHeight, 4)
        Dim marValue As Double
        marValue = 1.0
        If Me.DrawingUnit = Settings.EnumDrawingLengthUnit.kInch Then
            marValue = 0.04
        End If

        acTableStyle.SetMargin(CellMargins.Top, marValue, "_DATA")
        acTableStyle.SetMargin(CellMargins.Bottom, marValue, "_DATA")
        acTableStyle.SetMargin(CellMargins.Left, marValue, "_DATA")
        acTableStyle.SetMargin(CellMargins.Right, marValue, "_DATA")

        acTableStyle.SetMargin(CellMargins.Top, marValue, "_TITLE")
        acTableStyle.SetMargin(CellMargins.Bottom, marValue, "_TITLE")
        acTableStyle.SetMargin(CellMargins.Left, marValue, "_TITLE")
        acTableStyle.SetMargin(CellMargins.Right, marValue, "_TITLE")

        acTableStyle.SetMargin(CellMargins.Top, marValue, "_HEADER")
        acTableStyle.SetMargin(CellMargins.Bottom, marValue, "_HEADER")
        acTableStyle.SetMargin(CellMargins.Left, marValue, "_HEADER")
        acTableStyle.SetMargin(CellMargins.Right, marValue, "_HEADER")


    End Sub

    ''' <summary>
    ''' The form hides so the user can pick in the drawing, and tables are placed until every row is
    ''' placed or the user cancels. With 10 rows and a first rectangle that holds 4, the counter
    ''' becomes 4 and the user is asked again for rows 4 to 9.
    ''' </summary>
    Private Sub ButtInsert_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtInsert.Click
        Me.Hide()
        noOfRowsCreated = 0
        Dim UserCanceled As Boolean = False
        While noOfRowsCreated < NetListDataGridView.RowCount And Not UserCanceled
            InsertNetList(UserCanceled)

        End While
        oEditor.UpdateScreen()
        Me.Show()

    End Sub

    ''' <summary>
    ''' Three-way form of the natural-order comparison, returning -1, 0 or 1, or a case-insensitive
    ''' String.Compare. For example, "NET-2" against "NET-10" gives -1, while a plain string
    ''' comparison would give 1.
    ''' </summary>
    Private Function CompareNetName(ByVal strA As String, ByVal strB As String) As Integer
        Dim strPartA As String = String.Empty
        Dim strPartB As String = String.Empty
        Dim StrPartC As String = String.Empty
        Dim StrPartD As String = String.Empty
        SplitToTextAndNumberPart(strA, strPartA, strPartB)
        SplitToTextAndNumberPart(strB, StrPartC, StrPartD)

        If IsNumeric(strPartA) And IsNumeric(StrPartC) Then
            If CType(strPartA, Double) > CType(StrPartC, Double) Then
                Return 1
            ElseIf CType(strPartA, Double) < CType(StrPartC, Double) Then
                Return -1
            ElseIf CType(strPartA, Double) = CType(StrPartC, Double) Then
                Return String.Compare(strPartB, StrPartD, True)
            End If
        ElseIf IsNumeric(strPartA) = False And IsNumeric(StrPartC) = False Then
            If UCase(strPartA) > UCase(StrPartC) Then
                Return 1
            ElseIf UCase(strPartA) < UCase(StrPartC) Then
                Return -1
            ElseIf UCase(strPartA) = UCase(StrPartC) Then
                If IsNumeric(strPartB) And IsNumeric(StrPartD) Then
                    If Math.Abs(CType(strPartB, Double)).Equals(Math.Abs(CType(StrPartD, Double))) Then
                        Return 0

                    ElseIf Math.Abs(CType(strPartB, Double)) > Math.Abs(CType(StrPartD, Double)) Then
                        Return 1
                    ElseIf Math.Abs(CType(strPartB, Double)) < Math.Abs(CType(StrPartD, Double)) Then
                        Return -1
                    End If

                Else
                    Return String.Compare(strA, strB, True)
                End If
            End If
        Else
            Return String.Compare(strA, strB, True)
        End If
    End Function
    ''' <summary>
    ''' Splits a trimmed name into a leading number and the rest, or into the text and a trailing
    ''' number. "12AB" gives "12" and "AB", "NET-3" gives "NET-" and "3", "ABC" stays whole in
    ''' FirstPart, and "42" goes entirely into FirstPart. An empty input counts as fully numeric
    ''' because the check loop never runs, so both parts come back empty.
    ''' </summary>
    Private Sub SplitToTextAndNumberPart(ByVal TextToSplit As String, ByRef FirstPart As String, ByRef SecondPart As String)
        FirstPart = ""
        SecondPart = ""
        TextToSplit = Microsoft.VisualBasic.Trim(TextToSplit)
        Dim ttslength As Integer = Len(TextToSplit)
        If IsCompleteStringNumeric(TextToSplit) Then
            FirstPart = TextToSplit
            Exit Sub
        End If
        Dim i As Integer
        If IsNumeric(SubStringFromLeft(TextToSplit, 1)) Then
            For i = 1 To ttslength
                ' The last character must also be a digit, so whitespace or signs that
                ' Integer.TryParse accepts are not absorbed. In "12 A", "12 " parses, but its last
                ' character is a space, so the number stays "12".
                If IsNumeric(SubStringFromLeft(TextToSplit, i)) And _
                    IsNumeric(SubStringFromRight(SubStringFromLeft(TextToSplit, i), 1)) Then
                    FirstPart = SubStringFromLeft(TextToSplit, i)
                    SecondPart = SubStringFromRight(TextToSplit, ttslength - i)
                Else
                    Exit For
                End If
            Next
        ElseIf IsNumeric(SubStringFromRight(TextToSplit, 1)) Then
            For i = 1 To ttslength
                If IsNumeric(SubStringFromRight(TextToSplit, i)) And _
                    IsNumeric(SubStringFromLeft(SubStringFromRight(TextToSplit, i), 1)) Then
                    SecondPart = SubStringFromRight(TextToSplit, i)
                    FirstPart = SubStringFromLeft(TextToSplit, ttslength - i)
                Else
                    Exit For
                End If
            Next
        Else
            FirstPart = TextToSplit
        End If
    End Sub
    ''' <summary>
    ''' True only when every prefix parses as an Integer. "123" passes through "1", "12" and "123",
    ''' while a run of digits longer than the Int32 range fails once the prefix overflows.
    ''' </summary>
    Private Function IsCompleteStringNumeric(ByRef StrToCheck As String) As Boolean
        Dim ttslength As Integer = Len(StrToCheck)
        Dim i As Integer
        For i = 1 To ttslength
            If Not IsNumeric(SubStringFromLeft(StrToCheck, i)) Then
                Return False
            End If
        Next
        Return True
    End Function
    ''' <summary>
    ''' Substring throws when Length is negative or longer than the text; the callers keep it
    ''' between 0 and the text length, and 0 gives an empty string.
    ''' </summary>
    Private Function SubStringFromLeft(ByVal Text As String, ByVal Length As Integer) As String
        Return Text.Substring(0, Length)
    End Function
    Private Function SubStringFromRight(ByVal Text As String, ByVal Length As Integer) As String
        Return Text.Substring(Text.Length - Length, Length)
    End Function

    Private Sub NetListDataGridView_SortCompare(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewSortCompareEventArgs) Handles NetListDataGridView.SortCompare
    End Sub


    Private Sub FShowNetList_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Disposed

    End Sub

    ''' <summary>
    ''' Positioning waits until the form is first shown, when its final size is known.
    ''' </summary>
    Private Sub FShowNetList_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        CUtility.GetFormLocationAsPerScreen(Me)
    End Sub

    ''' <summary>
    ''' Each document keeps its own form in UserData, so the form registered for the newly current
    ''' document is shown, late-bound; this one hides when that document has none or is not active.
    ''' </summary>
    Private Sub docmanager_DocumentBecameCurrent(ByVal sender As Object, ByVal e As Autodesk.AutoCAD.ApplicationServices.DocumentCollectionEventArgs) Handles docmanager.DocumentBecameCurrent
        If e.Document Is Nothing OrElse Not e.Document.IsActive Then
            Me.Hide()
            Exit Sub
        End If

        If e.Document.UserData.ContainsKey("NetListOpen") Then
            e.Document.UserData("NetListOpen").Show()
        Else
            Me.Hide()
        End If
    End Sub

    ''' <summary>
    ''' Deserializes the list settings from the file that CUtility names into oNetsListSetting. A
    ''' read failure or missing formats shows a message and leaves oNetsListSetting unchanged.
    ''' </summary>
    Private Sub LoadNetslistFormats()

        Dim ofilePath As String
        Dim ofilestream As StreamReader
        Dim oReader As XmlSerializer

        Dim oVAtUtil As New CUtility

        oReader = New XmlSerializer(GetType(ListSettings))
        ofilePath = oVAtUtil.ListsSettingsFile
        ofilestream = Nothing
        Dim lngDefNetListFormat As Integer = 0
        Dim strDefaultListName As String
        Dim oAllNetsListFormat As Formats()
        Try
            ofilestream = New StreamReader(ofilePath)
            oNetsListSetting = oReader.Deserialize(ofilestream)
            ofilestream.Close()

        Catch ex As Exception
            MsgBox(resManager.GetString("NoNetsListFormatExistsCreateAPartsListFormatAndTryAgain"))
            Exit Sub
        Finally
            If ofilestream IsNot Nothing Then
                ofilestream.Close()
            End If
        End Try

        If oNetsListSetting.Lists.Formats Is Nothing Then

            MsgBox(resManager.GetString("NoNetsListFormatExistsCreateAPartsListFormatAndTryAgain"))
            Exit Sub
        End If
        lngDefNetListFormat = 0
        strDefaultListName = oNetsListSetting.Lists("NetsList").DefaultFormat
        oAllNetsListFormat = oNetsListSetting.Lists("NetsList").Format
        For Cnt As Integer = 0 To oAllNetsListFormat.Length - 1
            If oAllNetsListFormat(Cnt).Name.Trim = strDefaultListName.Trim Then
                lngDefNetListFormat = Cnt
            End If
        Next


    End Sub

    ''' <summary>
    ''' Picks the format whose trimmed name matches the default, falling back to the first one.
    ''' CurrentFormat keeps its value between calls, so the fallback applies only when no earlier
    ''' call set it. The grid columns are then rebuilt from that format.
    ''' </summary>
    Private Sub ReadNetsListSettings()

        Dim olistSysSetting As New Settings
        olistSysSetting = CUtility.ReadData(Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument)


        Dim strDefaultListName As String = oNetsListSetting.Lists("NetsList").DefaultFormat
        Dim oAllNetsListFormat As Formats() = oNetsListSetting.Lists("NetsList").Format


        For Cnt As Integer = 0 To oAllNetsListFormat.Length - 1

            If oAllNetsListFormat(Cnt).Name.Trim = strDefaultListName.Trim Then

                selectedColumns = oAllNetsListFormat(Cnt).Columns
                CurrentFormat = oAllNetsListFormat(Cnt)
                Exit For
            End If
        Next
        If CurrentFormat Is Nothing Then
            CurrentFormat = oAllNetsListFormat(0)
            selectedColumns = oAllNetsListFormat(0).Columns
        End If


        ' The designer columns are dropped here. The rest of the class reaches columns named
        ' NetName, NetList and NetPressure by name, so the format must define those internal
        ' names.
        NetListDataGridView.Columns.Clear()
        AlignmentHashTable = New Hashtable
        ReDim oArrayofWidth(selectedColumns.Length - 1)
        For i As Integer = 0 To selectedColumns.Length - 1
            ' Columns with an empty internal name get no grid column.
            If selectedColumns(i).InternalName <> String.Empty Then
                Dim CurIndex As Integer
                CurIndex = NetListDataGridView.Columns.Add(selectedColumns(i).InternalName, selectedColumns(i).Name)
                NetListDataGridView.Columns(CurIndex).MinimumWidth = 120

                Select Case selectedColumns(i).IntColAlignment
                    Case 0 ' Left
                        NetListDataGridView.Columns(CurIndex).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
                        NetListDataGridView.Columns(CurIndex).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleLeft
                    Case 1
                        NetListDataGridView.Columns(CurIndex).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
                        NetListDataGridView.Columns(CurIndex).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    Case Else  ' 2
                        NetListDataGridView.Columns(CurIndex).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                        NetListDataGridView.Columns(CurIndex).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleRight
                End Select
                If selectedColumns(i).InternalName = "NetList" Then
                    NetListDataGridView.Columns(CurIndex).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill

                End If
                If selectedColumns(i).InternalName = "NetName" Then
                    NetListDataGridView.Columns(CurIndex).ReadOnly = False
                ElseIf selectedColumns(i).InternalName = "NetPressure" Then
                    NetListDataGridView.Columns(CurIndex).ReadOnly = False
                    NetListDataGridView.Columns(CurIndex).Width = 140
                    ' The pressure unit's display name depends on the drawing's unit system; when
                    ' it cannot be found, the header stays without a unit.
                    Dim oHydrawunit As New HyDrawCAD2024_Utility.HyDrawUnits(Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument, False)
                    Dim strUnitInternal As String
                    If olistSysSetting.DrawingUnit = Settings.EnumUnitType.Imperial Then
                        strUnitInternal = oHydrawunit.Categories.UnitByInternalName("Pressure").PrimaryUnitImperial
                    Else
                        strUnitInternal = oHydrawunit.Categories.UnitByInternalName("Pressure").PrimaryUnitMetric
                    End If
                    Try
                        pressureUnit = oHydrawunit.Categories.UnitByInternalName("Pressure").UnitByInternalName(strUnitInternal).DisplayName
                    Catch ex As Exception

                    End Try
                    If pressureUnit <> String.Empty Then
                        NetListDataGridView.Columns(CurIndex).HeaderText = NetListDataGridView.Columns(CurIndex).HeaderText & " (" & pressureUnit & ")"
                    Else
                        NetListDataGridView.Columns(CurIndex).HeaderText = NetListDataGridView.Columns(CurIndex).HeaderText
                    End If
                    oHydrawunit = Nothing
                Else
                    NetListDataGridView.Columns(CurIndex).ReadOnly = True
                End If
                If CurrentFormat.UpperCase = True Then
                    NetListDataGridView.Columns(CurIndex).HeaderText = NetListDataGridView.Columns(CurIndex).HeaderText.ToUpperInvariant
                End If
                NetListDataGridView.Columns(CurIndex).SortMode = DataGridViewColumnSortMode.NotSortable
                ' Hashtable.Add throws when two columns share an internal name.
                AlignmentHashTable.Add("Key" & selectedColumns(i).InternalName.ToUpper(resManager.GetEnCurrentCulture), selectedColumns(i).IntColAlignment)
                ' DrawingUnit is assigned only in InsertNetList, so this scaling depends on
                ' whether a table was inserted earlier during the form's life. A width of 100
                ' scales to 17.05, which CInt rounds to 17.
                If CInt(selectedColumns(i).GetWidthinCurrentUnit(olistSysSetting.DrawingUnit)) > 0 Then
                    oArrayofWidth(i) = selectedColumns(i).GetWidthinCurrentUnit(olistSysSetting.DrawingUnit)
                    If DrawingUnit = HyDrawCAD2024_Utility.Settings.EnumDrawingLengthUnit.kMm Then
                        oArrayofWidth(i) = CInt(oArrayofWidth(i) * 0.1705)
                    End If
                End If
            End If

        Next
        ' The Status image column is always added last, which is why the export and table code
        ' stop at ColumnCount - 2.
        Dim imageColumn As New DataGridViewImageColumn
        imageColumn.Name = "Status"
        If CurrentFormat.UpperCase Then
            imageColumn.HeaderText = "STATUS"
        Else
            imageColumn.HeaderText = "Status"
        End If
        NetListDataGridView.Columns.Add(imageColumn)

        olistSysSetting = Nothing

    End Sub


    ''' <summary>
    ''' Runs for whichever document is closing, not only this form's document; only the closing of
    ''' this form's own document closes a visible form.
    ''' </summary>
    Private Sub docmanager_DocumentToBeDestroyed(ByVal sender As Object, ByVal e As Autodesk.AutoCAD.ApplicationServices.DocumentCollectionEventArgs) Handles docmanager.DocumentToBeDestroyed
        If e.Document Is Nothing Then
            Exit Sub
        End If

        If e.Document IsNot acDoc Then
            Exit Sub
        End If

        acDoc = e.Document

        If Me IsNot Nothing Then
            If Me.Visible Then
                Me.Close()
            End If
        End If
    End Sub

End Class

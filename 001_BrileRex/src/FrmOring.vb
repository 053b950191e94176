' Lets the user pick an O-ring from a grid filled from a cavity library, and hands the choice back
' through public properties. The constructor stores the library path, unit, counterbore flag,
' parsed step-0 diameter and the current O-ring values. Load reads all distinct O-ring grooves
' into a DataTable, filters them into the grid, and reselects rows matching the stored dash
' number. OK copies the selected row into the properties and fetches machining data through the
' library object opened at load, while Cancel sets a flag instead. Closing the form closes that
' library connection.
Imports IxmeMex
Imports VestLocalization
Imports VESTReadCavityData985.Extensions.classes

Public Class FrmOring
    Private dtCavityOringGrooves As DataTable
    Private strunit As String
    Private strLibPath As String
    Private IsCBore As Boolean
    Private dStep0Dia As Double
    Private vardashNumber As String
    Private varID As String
    Private varOD As String
    Private varWidth As String
    Private KeyPressKeyCode As Keys
    Private IsShiftKeyPressed As Boolean
    Private resManager As ResManager
    ''' <summary>
    ''' Created in GetOringsInfoFromDatabase, reused by cmdOK_Click for the machining query, and
    ''' closed in FormClosing. It stays Nothing if the CavityAddOns constructor throws, and OK then
    ''' skips the machining query.
    ''' </summary>
    Private oCavityLibrary As CavityAddOns = Nothing
    ''' <summary>
    ''' Set only by the Cancel button, so closing the window any other way leaves this False.
    ''' </summary>
    Private mvarCancelClicked As Boolean = False

    Property DashNumber() As String
        Get
            Return vardashNumber
        End Get
        Set(ByVal myDashNumber As String)
            vardashNumber = myDashNumber
        End Set
    End Property

    Property ID() As String
        Get
            Return varID
        End Get
        Set(ByVal value As String)
            varID = value
        End Set
    End Property

    Property OD() As String
        Get
            Return varOD
        End Get
        Set(ByVal value As String)
            varOD = value
        End Set
    End Property

    Property ORingWidth() As String
        Get
            Return varWidth
        End Get
        Set(ByVal value As String)
            varWidth = value
        End Set
    End Property

    ReadOnly Property isCancelClicked() As Boolean
        Get
            Return mvarCancelClicked
        End Get
    End Property

    ''' <summary>
    ''' Assigned only by OK when exactly one row is selected; otherwise it keeps its previous value,
    ''' which starts as Nothing.
    ''' </summary>
    Public Property OringInfoObject() As OringInfo

    Public Sub New(ByVal Libpath As String, ByVal DatabaseUnit As String, ByVal isCounterBore As Boolean, ByVal Step0Dia As String, ByVal OringDashNumber As String, ByVal ORingID As String, ByVal OringOD As String, ByVal ORWidth As String)
        InitializeComponent()

        If resManager Is Nothing Then
            resManager = New ResManager
        End If

        strLibPath = Libpath
        strunit = DatabaseUnit
        IsCBore = isCounterBore
        ' The step-0 diameter is parsed once here and is the reference every grid filter in
        ' FillOringGrooveInDataGrid compares against.
        dStep0Dia = MOrificePlug.evaluateCircleDia(Step0Dia)
        Me.DashNumber = OringDashNumber
        Me.ID = ORingID
        Me.OD = OringOD
        Me.ORingWidth = ORWidth
    End Sub

    Private Sub FrmOring_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        AdjustDataGridViewForHighDPI()

        GetOringsInfoFromDatabase()
        FillOringGrooveInDataGrid(False)

        ' Selection is restored only when all four incoming values are non-empty. Selection is
        ' cleared first so that only matching rows end up selected. Matching compares only the
        ' first cell, so every row sharing the dash number is selected.
        If DashNumber <> "" And ID <> "" And OD <> "" And ORingWidth <> "" Then
            DgvOringsData.ClearSelection()
            For Each drvRow As DataGridViewRow In DgvOringsData.Rows
                If drvRow.Cells(0).Value = DashNumber Then
                    drvRow.Selected = True
                End If
            Next

        Else
            DgvOringsData.ClearSelection()
        End If
    End Sub

    Private Sub AdjustDataGridViewForHighDPI()
        ' Base sizes are 60 for the dash-number column and 50 for the three dimension columns,
        ' scaled for the form's DPI before use.
        Dim clm1Width As Integer = CInt(ChangeValueAccordingToDPI(60.0))
        Dim clm2And3And4Width As Integer = CInt(ChangeValueAccordingToDPI(50.0))

        With DgvOringsData
            .Columns(0).Width = clm1Width
            .Columns(1).Width = clm2And3And4Width
            .Columns(2).Width = clm2And3And4Width
            .Columns(3).Width = clm2And3And4Width

            .Columns(0).MinimumWidth = clm1Width
            .Columns(1).MinimumWidth = clm2And3And4Width
            .Columns(2).MinimumWidth = clm2And3And4Width
            .Columns(3).MinimumWidth = clm2And3And4Width

            For Each col As DataGridViewColumn In .Columns
                col.Resizable = DataGridViewTriState.True
            Next

            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.None
            .ColumnHeadersHeight = CInt(ChangeValueAccordingToDPI(30.0))
            .RowTemplate.Height = CInt(ChangeValueAccordingToDPI(25.0))
            Dim cellPadding As Object = ChangeValueAccordingToDPI(3)
            .DefaultCellStyle.Padding = New Padding(cellPadding)
            .ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        End With
    End Sub

    Private Function ChangeValueAccordingToDPI(Value As Double) As Double
        Return CavityData.ChangeDimValueAccordingToDPI(Value, Me)
    End Function


    ''' <summary>
    ''' KeyPressEventArgs carries no key code, so this relies on the code and Shift state recorded
    ''' by FrmOring_KeyDown. Enter clicks OK, Escape clicks Cancel, and Tab moves focus, going
    ''' backwards when Shift is held.
    ''' </summary>
    Private Sub FrmOring_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        If KeyPressKeyCode = Keys.Enter Then
            e.Handled = True
            cmdOK.PerformClick()
        ElseIf KeyPressKeyCode = Keys.Tab Then
            e.Handled = True
            ProcessTabKey(Not IsShiftKeyPressed)
        ElseIf KeyPressKeyCode = Keys.Escape Then
            e.Handled = True
            cmdCancel.PerformClick()
        End If
    End Sub

    Private Sub ChkShowAll_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChkShowAll.CheckedChanged
        Try
            Dim i As Short
            ' Rows are removed from the front once per starting row count. The grid is then
            ' rebuilt with or without the size limit, and any error here is swallowed.
            For i = 0 To DgvOringsData.RowCount - 1
                DgvOringsData.Rows.RemoveAt(0)
            Next
            FillOringGrooveInDataGrid(ChkShowAll.Checked)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Recorded for FrmOring_KeyPress, which cannot read the key code itself.
    ''' </summary>
    Private Sub FrmOring_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        KeyPressKeyCode = e.KeyCode
        IsShiftKeyPressed = e.Shift
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        mvarCancelClicked = True
        Me.Close()
    End Sub

    Private Sub btnClearSelection_Click(sender As Object, e As EventArgs) Handles btnClearSelection.Click
        DgvOringsData.ClearSelection()
    End Sub

    Private Sub FrmOring_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Try
            ' Errors while closing are ignored so they cannot stop the form from closing.
            If Not oCavityLibrary Is Nothing Then
                oCavityLibrary.CloseConn()
            End If
            oCavityLibrary = Nothing
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' The existing table is reused and cleared on reload. On failure, a migration message is shown
    ''' and the function falls through to return False.
    ''' </summary>
    Private Function GetOringsInfoFromDatabase() As Boolean
        If dtCavityOringGrooves Is Nothing Then
            dtCavityOringGrooves = New DataTable
        Else
            dtCavityOringGrooves.Clear()
        End If

        Try
            oCavityLibrary = New CavityAddOns(strLibPath, strunit)
            oCavityLibrary.GetAllDistinctOringGrooves(dtCavityOringGrooves)
            Return True
        Catch ex As Exception
            MsgBox(resManager.GetString("MigrateYourMdtoolsLibraryToCurrentVersion"), MsgBoxStyle.Information, "MDTools")
        Finally

        End Try
    End Function


    Private Sub FillOringGrooveInDataGrid(ByVal bShowAll As Boolean)
        Try
            If dtCavityOringGrooves Is Nothing Then
                Exit Sub
            End If
            DgvOringsData.Rows.Clear()

            Dim Delta As Double
            ' Delta is the same half-inch tolerance in either unit, since 12.7 mm equals 0.5 inch.
            ' In limited mode, an O-ring is listed only if its outer diameter is at most step-0
            ' diameter plus Delta.
            If strunit = "INCH" Then
                Delta = 0.5
            Else
                Delta = 12.7
            End If
            Dim Item(3) As Object
            Dim carItem As Integer = 0
            For i As Integer = 0 To dtCavityOringGrooves.Rows.Count - 1
                ' A row qualifies only with a non-zero O-ring outer diameter and an inner diameter
                ' at least the step-0 diameter. Example: step0 1.0 inch, ID 1.1, OD 1.4 qualifies,
                ' and stays in limited mode because 1.4 <= 1.5. An OD of 1.6 would be skipped
                ' unless Show All is checked.
                If MOrificePlug.evaluateCircleDia(dtCavityOringGrooves.Rows(i)("OringOuterDia")) <> 0 And MOrificePlug.evaluateCircleDia(dtCavityOringGrooves.Rows(i)("OringInnerDia")) >= dStep0Dia Then
                    Dim bCurCBore As Boolean = CBool(dtCavityOringGrooves.Rows(i)("IsCounterBore"))
                    ' Only grooves of the same counterbore kind as the caller's cavity are listed.
                    If IsCBore = bCurCBore Then
                        If bShowAll = False Then
                            If MOrificePlug.evaluateCircleDia(dtCavityOringGrooves.Rows(i)("OringOuterDia")) > dStep0Dia + Delta Then
                                Continue For
                            End If
                        End If
                        Dim strGrooveOuterDia As String = dtCavityOringGrooves.Rows(i)("GrooveOuterDia")
                        Dim strGroove As String = ""
                        ' For counterbores, the groove must have an outer diameter larger than the
                        ' step-0 diameter. For other grooves, the inner groove diameter is outer
                        ' diameter minus twice the width, rounded to 3 places, and it must exceed
                        ' step0. Example: groove OD 1.5 and width 0.2 give 1.1, so step0 1.0 is
                        ' kept and step0 1.1 is skipped.
                        If IsCBore = True Then
                            strGroove = (MOrificePlug.evaluateCircleDia(dtCavityOringGrooves.Rows(i)("GrooveOuterDia")) - dStep0Dia)
                            If dStep0Dia >= MOrificePlug.evaluateCircleDia(strGrooveOuterDia) Then
                                Continue For
                            End If
                        Else
                            strGroove = dtCavityOringGrooves.Rows(i)("GrooveWidth")
                            If dStep0Dia >= Math.Round(((MOrificePlug.evaluateCircleDia(strGrooveOuterDia) - (MOrificePlug.evaluateCircleDia(strGroove)) * 2)), 3) Then
                                Continue For
                            End If
                        End If
                        Dim OringIndex As Long = dtCavityOringGrooves.Rows(i)("OringIndex")
                        Item(0) = dtCavityOringGrooves.Rows(i)("DashNumber")
                        Item(1) = dtCavityOringGrooves.Rows(i)("OringInnerDia")
                        Item(2) = dtCavityOringGrooves.Rows(i)("OringOuterDia")
                        Item(3) = dtCavityOringGrooves.Rows(i)("OringWidth")
                        ' carItem equals the number of rows added so far, so inserting there keeps
                        ' grid rows in DataTable order and keeps Rows(carItem) pointing at the new
                        ' row.
                        DgvOringsData.Rows.Insert(carItem, Item)
                        Dim newOringInfo As New OringInfo
                        newOringInfo.OringIndex = CInt(OringIndex)
                        newOringInfo.oOringGrooveProperty = GetOringGrooveInfo(dtCavityOringGrooves.Rows(i))
                        ' The Tag carries the database index and groove properties; cmdOK_Click
                        ' reads it back to build the result.
                        DgvOringsData.Rows(carItem).Tag = newOringInfo
                        carItem = carItem + 1

                    End If
                End If
            Next
        Catch ex As Exception
            MsgBox(resManager.GetString("Exception") & ex.Message, MsgBoxStyle.OkOnly, "MDTools")
        End Try
    End Sub

    Private Function GetOringGrooveInfo(ByVal oORingGroovesDataRow As DataRow) As OringGrooveProperty
        Dim oORingGrooves As New OringGrooveProperty
        With oORingGrooves
            ' A DBNull dash number becomes an empty string, while IsCounterBore is copied as is.
            ' The remaining fields go through GetFieldValue.
            .DashNumber = If(IsDBNull(oORingGroovesDataRow("DashNumber")), "", oORingGroovesDataRow("DashNumber"))
            .IsCounterBore = oORingGroovesDataRow("IsCounterBore")
            .OringInnerDia = GetFieldValue(oORingGroovesDataRow("OringInnerDia"))
            .OringOuterDia = GetFieldValue(oORingGroovesDataRow("OringOuterDia"))
            .OringWidth = GetFieldValue(oORingGroovesDataRow("OringWidth"))
            .GrooveWidth = GetFieldValue(oORingGroovesDataRow("GrooveWidth"))
            .GrooveLength = GetFieldValue(oORingGroovesDataRow("GrooveLength"))
            .GrooveRadius = GetFieldValue(oORingGroovesDataRow("GrooveRadius"))
            .GrooveOuterDia = GetFieldValue(oORingGroovesDataRow("GrooveOuterDia"))
        End With
        Return oORingGrooves
    End Function

    ''' <summary>
    ''' DBNull yields the default, a single apostrophe unless overridden. Other values are passed to
    ''' CommonFunctions.ConvertToCurrentDecimalSeperator and its result returned.
    ''' </summary>
    Private Function GetFieldValue(ByVal fieldValue As Object, Optional ByVal defaultValue As String = "'") As String
        If IsDBNull(fieldValue) = True Then
            Return defaultValue
        End If
        Return CommonFunctions.ConvertToCurrentDecimalSeperator(fieldValue)
    End Function

    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        ' Exactly one selected row is required. Otherwise the four string properties are cleared
        ' but OringInfoObject is left unchanged. The form closes either way with isCancelClicked
        ' still False.
        If DgvOringsData.SelectedRows.Count = 1 Then
            Dim row As DataGridViewRow
            row = DgvOringsData.SelectedRows(0)
            Dim oOringInfo As OringInfo = CType(row.Tag, OringInfo)
            ' If the library object is Nothing, MachiningInfo gets an empty table. If the query
            ' throws, the error is swallowed and MachiningInfo is left unassigned.
            Try
                Dim oOringMachiningInfo As New DataTable
                If Not oCavityLibrary Is Nothing Then
                    Call oCavityLibrary.GetOringMachiningInfo(oOringMachiningInfo, oOringInfo.OringIndex)
                End If
                oOringInfo.MachiningInfo = oOringMachiningInfo
            Catch
            End Try
            ' The returned strings come from the grid cells, which hold the raw database values,
            ' not the converted values stored in the groove properties.
            DashNumber = row.Cells(0).Value.ToString
            ID = row.Cells(1).Value.ToString
            OD = row.Cells(2).Value.ToString
            ORingWidth = row.Cells(3).Value.ToString
            OringInfoObject = oOringInfo
        Else
            DashNumber = ""
            ID = ""
            OD = ""
            ORingWidth = ""
        End If
        Me.Close()
    End Sub
End Class

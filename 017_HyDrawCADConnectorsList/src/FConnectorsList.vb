Imports System.Windows.Forms
Imports System.ComponentModel
Imports System.Collections.Generic
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports System.IO
Imports System.Data
Imports Utility = HyDrawCAD2024_Utility
Imports HyDrawCAD_Connections
Imports HyDrawCAD_ObjectsManager
Imports Application = Autodesk.AutoCAD.ApplicationServices.Core.Application

''' <summary>
''' Two-stage dialog that turns the connectors among the picked symbols into an editable list. The
''' first stage (PanelTop) picks pipe/tube or hose and a format. Next builds ConnectorListTable,
''' copies it into the grid and switches to PanelMain. From then on the grid is the working copy:
''' Insert draws it as drawing tables, Export writes it to a workbook, and Update pushes edited
''' cells back to the connectors. Every grid row has a hidden last column holding "Key" plus the
''' connector's handle, which is how rows are mapped back to drawing entities.
''' </summary>
Public Class FConnectorsList
    ''' <summary>
    ''' Holds one row per listed connector. Its columns are the chosen format's internal names
    ''' upper-cased, plus a trailing "Name" column. ReadConnectorListSettings rebuilds it,
    ''' ReadConnectors fills it, and CheckJumpngRef replaces it with a sorted copy, so no reference
    ''' to an old row object should be kept across those calls.
    ''' </summary>
    Dim ConnectorListTable As System.Data.DataTable
    ''' <summary>
    ''' Columns of the chosen format. ReadConnectorListSettings assigns it only on a name match, and
    ''' falls back to the first format only while it is still Nothing.
    ''' </summary>
    Dim selectedColumns As Columns() = Nothing
    Dim oUtility As Utility.CUtility = New Utility.CUtility
    ''' <summary>
    ''' Maps "Key" plus an upper-cased column name to that column's IntColAlignment.
    ''' DrawConnectorList and SetAllignmentForCell read the value as 0 left, 1 centre, 2 right, and
    ''' anything else as left.
    ''' </summary>
    Dim AlignmentHashTable As Hashtable
    Dim oConProperty As HyDrawCAD_Connections.ConnectionProperties
    ''' <summary>
    ''' Count of grid rows already written into drawing tables during one Insert. ButtInsert resets
    ''' it to 0, and each DrawConnectorList call advances it by the data rows it drew.
    ''' </summary>
    Dim noOfRowsCreated As Short = 1
    Dim numberingOptions As Utility.Settings.EnumNamingStyle
    ''' <summary>
    ''' Set by GetInstance and cleared when the form is disposed, so at most one form from
    ''' GetInstance exists at a time.
    ''' </summary>
    Private Shared myInstance As FConnectorsList
    Dim textHeight As Double
    ''' <summary>
    ''' Column widths in drawing units, indexed like selectedColumns; DrawConnectorList uses entry i
    ''' as the width of table column i.
    ''' </summary>
    Dim oArrayofWidth As Double()
    ''' <summary>
    ''' Deserialized list settings file. LoadFormats sets it, and ReadConnectorListSettings reads
    ''' the current list's format array from it.
    ''' </summary>
    Private oConnectorList As ListSettings
    Dim DrawingUnit As Utility.Settings.EnumDrawingLengthUnit
    Dim HeaderHeight As Double
    ''' <summary>
    ''' Entities passed in by the caller; ReadConnectors only looks at these.
    ''' </summary>
    Dim SelectedSymbolsId As ObjectIdCollection
    Private Shared resManager As VestLocalization.ResManager
    ''' <summary>
    ''' Format that drives the grid and every output: heading position, upper case, units in the
    ''' header or in the cells, sort direction and text sizes.
    ''' </summary>
    Dim CurrentFormat As Formats = Nothing
    Dim AssemblyIDSeparator As String = "."
    ''' <summary>
    ''' Counters reset by each ReadConnectors run; ButtNext compares them to pick the message shown
    ''' when no row was produced.
    ''' </summary>
    Dim WithoutLabelConCount As Integer = 0
    Dim TotalPipeTubeConCount As Integer = 0
    Dim TotalHoseConCount As Integer = 0
    Dim oCaption As String = "HyDrawCAD Connectors List"
    Dim oConnectorListName As String
    ''' <summary>The XData application that marks the drawn tables as lists of their kind.</summary>
    Private XDataAppName As String = "VESTHyDrawConnectorList"
    ''' <summary>
    ''' Must be called before the constructor or GetInstance, because the constructor and most
    ''' handlers read the shared resManager directly.
    ''' </summary>
    Public Shared Sub SetResourceManager(ByVal oResourceManager As VestLocalization.ResManager)
        resManager = oResourceManager
    End Sub
    ''' <summary>
    ''' Stores the ids for ReadConnectors; no drawing data is read until Next is pressed. The
    ''' localization call relies on SetResourceManager having already run.
    ''' </summary>
    Public Sub New(ByVal SymbolsId As ObjectIdCollection)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        SelectedSymbolsId = SymbolsId
        'update display text according to localization
        resManager.UpdateFromResourceFile(Me.Controls, Me.Text)

        ToolTip1.SetToolTip(BtnUpdate, resManager.GetString("UpdateThePropertiesValuesInToTheSymbol"))
        oCaption = resManager.GetString("ConnectorsList")
        RbtnPipeTube.Text = resManager.GetString("PipeANDTubeNodeText")
        RbtnHose.Text = resManager.GetString("HoseNodeText")
    End Sub

    ''' <summary>
    ''' Clearing myInstance here lets GetInstance create a new form after this one is closed, or
    ''' disposed by Cancel.
    ''' </summary>
    Private Sub FConnectorList_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed
        myInstance = Nothing
        ConnectorListTable = Nothing
        selectedColumns = Nothing
        oUtility = Nothing
        oConProperty = Nothing
    End Sub
    ''' <summary>
    ''' Starts in the first stage: only PanelTop shows, the form is a fixed dialog sized to that
    ''' panel, and the format list is loaded for the checked radio button (pipe and tube by
    ''' default).
    ''' </summary>
    Private Sub FConnectorList_Load(sender As Object, e As EventArgs) Handles Me.Load
        oConProperty = New HyDrawCAD_Connections.ConnectionProperties(Application.DocumentManager.MdiActiveDocument)
        PanelTop.Visible = True
        PanelMain.Visible = False
        PanelMain.Dock = DockStyle.None

        ' Sizes are scaled for DPI. At 120 DPI the factor is 1.25, so 30 becomes 37.5 before it is
        ' rounded into the Size.
        Me.MinimumSize = New Size(PanelTop.Width + ChangeDimValueAccordingToDPI(5, Me), PanelTop.Height + ChangeDimValueAccordingToDPI(30, Me))
        Me.FormBorderStyle = Windows.Forms.FormBorderStyle.FixedDialog

        Dim oGraphics As Graphics = Me.CreateGraphics()

        ' At exactly 120 DPI the form gets 40 scaled units of extra height (50 px) rather than 30;
        ' every other DPI uses 30.
        If oGraphics.DpiX = 120.0 Then
            Me.Width = PanelTop.Width + ChangeDimValueAccordingToDPI(5, Me)
            Me.Height = PanelTop.Height + ChangeDimValueAccordingToDPI(40, Me)
        Else
            Me.Width = PanelTop.Width + ChangeDimValueAccordingToDPI(5, Me)
            Me.Height = PanelTop.Height + ChangeDimValueAccordingToDPI(30, Me)
        End If
        PanelTop.Dock = DockStyle.Top
        Dim oSettings As Utility.Settings = New Utility.Settings
        oSettings = Utility.CUtility.ReadData(Application.DocumentManager.MdiActiveDocument)

        ' Picks the list text size and length unit from the drawing's unit system;
        ' DrawConnectorList later overrides textHeight from the format.
        If oSettings.DrawingUnit = Utility.Settings.EnumUnitType.English Then
            textHeight = oSettings.ListTextSizeIN
            DrawingUnit = Utility.Settings.EnumDrawingLengthUnit.kInch
        Else
            textHeight = oSettings.ListTextSizeMM
            DrawingUnit = Utility.Settings.EnumDrawingLengthUnit.kMm
        End If
        'populate format list
        LoadFormats()

        ToolTip1.SetToolTip(ButtDelete, resManager.GetString("Delete"))
        ToolTip1.SetToolTip(ButtUp, resManager.GetString("MoveUp"))
        ToolTip1.SetToolTip(ButtDown, resManager.GetString("MoveDown"))


    End Sub

    ''' <summary>
    ''' Order matters: ReadConnectorListSettings creates ConnectorListTable and its columns, and
    ''' ReadConnectors then adds rows to it.
    ''' </summary>
    Private Sub CreateConnectorList()
        Dim oSettings As Utility.Settings = New Utility.Settings
        oSettings = Utility.CUtility.ReadData(Application.DocumentManager.MdiActiveDocument)
        'read the List settings
        ReadConnectorListSettings(oSettings)

        'read the connectors from selected area
        ReadConnectors()

        lblStatus.Visible = True
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' Gets the to/from connection info for all picked ids in one call, then reads each id that has
    ''' an entry. The counters are reset first, so repeated Next presses start from zero. Only
    ''' AutoCAD runtime exceptions are caught, and they abort the transaction; other exceptions
    ''' leave through the Using block, which disposes it.
    ''' </summary>
    Private Sub ReadConnectors()

        Dim AcDoc As Autodesk.AutoCAD.ApplicationServices.Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim AcDb As Database = AcDoc.Database

        Using oTr As Autodesk.AutoCAD.DatabaseServices.Transaction = AcDb.TransactionManager.StartTransaction()
            ' Each Collection holds at least the "To", "From" and "IsConnectedToHoseAssembly"
            ' items read by ReadConnectorProperties.
            Dim ConnectionInfoColl As Dictionary(Of ObjectId, Collection) = HyDrawCAD_Connections.ConnectionsManager.GetConnectionInfoForList(AcDoc, SelectedSymbolsId)
            WithoutLabelConCount = 0
            TotalHoseConCount = 0
            TotalPipeTubeConCount = 0
            Try
                For Each Id In SelectedSymbolsId
                    ' Ids with no connection info are skipped without being counted.
                    If ConnectionInfoColl.ContainsKey(Id) Then
                        ReadConnectorProperties(oTr.GetObject(Id, OpenMode.ForRead), ConnectionInfoColl(Id))
                    End If
                Next
                oTr.Commit()
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                oTr.Abort()
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' Builds an empty ConnectorListTable shaped by the format named in the combo box, and fills
    ''' AlignmentHashTable and oArrayofWidth from the same columns.
    ''' </summary>
    Private Sub ReadConnectorListSettings(oSettings As Utility.Settings)

        Dim FormatName As String
        ' oConnectorListName is also stored on each drawn table as its TableType, so the list
        ' chosen here travels into the drawing.
        oConnectorListName = "PipeAndTubeList"
        If RbtnHose.Checked = True Then
            oConnectorListName = "HoseConnectorList"
        End If

        FormatName = cmbFormats.Text
        Dim Formats() As Formats = oConnectorList.Lists(oConnectorListName).Format
        Dim icounter As Integer
        For icounter = 0 To Formats.Length - 1
            ' Names are compared after trimming. The first matching format wins and also becomes
            ' CurrentFormat.
            If Formats(icounter).Name.Trim = FormatName.Trim Then
                selectedColumns = Formats(icounter).Columns
                CurrentFormat = Formats(icounter)
                Exit For
            End If
        Next

        If selectedColumns Is Nothing Then
            selectedColumns = Formats(0).Columns
        End If

        ' A new table is created on each call, so rows from a previous Next are discarded.
        ConnectorListTable = New System.Data.DataTable
        Dim DColumn As System.Data.DataColumn = Nothing
        AlignmentHashTable = New Hashtable
        ReDim oArrayofWidth(selectedColumns.Length - 1)
        For i = 0 To selectedColumns.Length - 1
            ' A column with an empty internal name gets no table column and no alignment entry,
            ' and its oArrayofWidth slot stays 0.
            If Not selectedColumns(i).InternalName = String.Empty Then
                ' Upper-casing is what lets later code test for "LINEID", "TO" and "FROM". Two
                ' format columns whose internal names differ only in case would collide here and
                ' in the hashtable Add below, and both of those reject duplicates.
                DColumn = ConnectorListTable.Columns.Add(selectedColumns(i).InternalName.ToUpperInvariant)
                DColumn.Caption = selectedColumns(i).Name
                AlignmentHashTable.Add("Key" + DColumn.ColumnName.ToUpperInvariant, selectedColumns(i).IntColAlignment)
                oArrayofWidth(i) = selectedColumns(i).GetWidthinCurrentUnit(oSettings.DrawingUnit)

                If DrawingUnit = Utility.Settings.EnumDrawingLengthUnit.kMm Then
                    oArrayofWidth(i) = oArrayofWidth(i)
                End If
            End If
            DColumn = Nothing
        Next

        'Add a columns for Name 
        DColumn = Nothing
        ' Always the last column; it holds "Key" plus the handle. The grid hides its last column,
        ' and the drawing and export loops stop at Count - 2 to leave it out.
        DColumn = ConnectorListTable.Columns.Add("Name")
        DColumn.Caption = resManager.GetString("Name")
        oSettings = Nothing

    End Sub

    ''' <summary>
    ''' Re-reads the list settings file and refills the combo with the formats of the pipe/tube or
    ''' hose list, then selects that list's default format. If the file cannot be read or the list
    ''' is missing, it shows a message and leaves the combo empty, which ButtNext then refuses.
    ''' </summary>
    Private Sub LoadFormats()
        cmbFormats.Items.Clear()
        Dim oListName As String = "PipeAndTubeList"
        If RbtnHose.Checked = True Then
            oListName = "HoseConnectorList"
        End If

        'convert the list settings file in to object
        Dim serializer As New System.Xml.Serialization.XmlSerializer(GetType(ListSettings))
        Dim DocFileName As String = oUtility.ListsSettingsFile
        Dim reader As New StreamReader(DocFileName)
        Dim CurrentFormatName As String
        Dim CurrentFormatIndex As Integer
        Dim Formats() As Formats

        Try
            ' The file is expected to deserialize into ListSettings; any exception here is treated
            ' as no format existing.
            oConnectorList = serializer.Deserialize(reader)
        Catch ex As Exception
            MsgBox(resManager.GetString("NoConnectorListFormatExistsCreateAFormatBeforeRunningThisCommand"), MsgBoxStyle.OkOnly, oCaption)
            Exit Sub
        End Try
        If oConnectorList.Lists(oListName) Is Nothing Then
            MsgBox(resManager.GetString("NoConnectorListFormatExistsCreateAFormatBeforeRunningThisCommand"), MsgBoxStyle.OkOnly, oCaption)
            Exit Sub
        End If
        CurrentFormatName = oConnectorList.Lists(oListName).DefaultFormat
        Formats = oConnectorList.Lists(oListName).Format
        ' CurrentFormatIndex starts at 0, so the first entry is selected when no format name
        ' equals the default name.
        For i = 0 To Formats.Length - 1
            'Add format to the list
            cmbFormats.Items.Add(Formats(i).Name)
            If Formats(i).Name.Trim = CurrentFormatName.Trim Then
                CurrentFormatIndex = i
                CurrentFormat = Formats(i)
            End If
        Next
        If CurrentFormat Is Nothing Then
            CurrentFormat = Formats(0)
        End If
        'select default format from the list
        cmbFormats.SelectedIndex = CurrentFormatIndex
    End Sub

    ''' <summary>
    ''' Adds one row for a connector of the checked kind, or nothing. Pipe/tube needs connector type
    ''' pipe or tube; hose needs type hose and no hose assembly link. Each kept type is counted
    ''' before the line ID check, so the counts include unlabeled connectors. Any exception drops
    ''' the row silently.
    ''' </summary>
    Private Sub ReadConnectorProperties(ByVal Symbol As Entity, InfoCol As Collection)

        Try

            Dim oConnection As HyDrawSystem.Connection = New HyDrawSystem.Connection
            ' The model object is looked up by the handle value as a decimal string, the same form
            ' later stored in the Name column.
            oConnection = HyDrawObjectsManager.ActiveHydrawSystem.GetItembyID(Symbol.Handle.Value.ToString)

            Dim ConnectionType As String = oConnection.InternalProperties.Item("ConnectionType").Value
            Dim ConnectorType As String = oConnection.InternalProperties.Item("ConnectorTypeInternalName").Value
            If RbtnPipeTube.Checked Then
                If Not ConnectorType.ToLowerInvariant.Equals("pipe") AndAlso Not ConnectorType.ToLowerInvariant.Equals("tube") Then Exit Sub
                TotalPipeTubeConCount += 1
            ElseIf RbtnHose.Checked Then
                If Not ConnectorType.ToLowerInvariant.Equals("hose") Then Exit Sub
                ' Hose connectors attached to a hose assembly are neither listed nor counted.
                If InfoCol.Item("IsConnectedToHoseAssembly") = True Then Exit Sub
                TotalHoseConCount += 1
            End If

            If Not ConnectorListTable Is Nothing Then
                Dim newRow As System.Data.DataRow
                newRow = ConnectorListTable.NewRow

                For k = 0 To ConnectorListTable.Columns.Count - 1
                    ' A connector without a line ID is counted in WithoutLabelConCount and its row
                    ' is abandoned. So when the format has a LINEID column, every listed row has a
                    ' line ID.
                    If ConnectorListTable.Columns(k).ColumnName.ToUpperInvariant = "LINEID" Then
                        If (oConnection.Symbol.ItemID.Value Is Nothing OrElse oConnection.Symbol.ItemID.Value = "") Then
                            WithoutLabelConCount += 1
                            Exit Sub
                        Else
                            newRow(k) = oConnection.Symbol.ItemID.Value
                        End If
                    ElseIf ConnectorListTable.Columns(k).ColumnName.ToUpperInvariant = "TO" Then
                        newRow(k) = InfoCol.Item("To")
                    ElseIf ConnectorListTable.Columns(k).ColumnName.ToUpperInvariant = "FROM" Then
                        newRow(k) = InfoCol.Item("From")
                    Else
                        ' ModelData is checked before DesignData. A column found in neither leaves
                        ' the cell DBNull, which later shows as an empty, editable grid cell.
                        If oConnection.ModelData.PropertyExists(ConnectorListTable.Columns(k).ColumnName) = True Then
                            Try
                                newRow(k) = oConnection.ModelData.Item(ConnectorListTable.Columns(k).ColumnName).Value
                            Catch ex As NullReferenceException
                                newRow(k) = String.Empty
                            End Try
                        ElseIf oConnection.DesignData.PropertyExists(ConnectorListTable.Columns(k).ColumnName) = True Then
                            Try
                                newRow(k) = oConnection.DesignData.Item(ConnectorListTable.Columns(k).ColumnName).Value
                            Catch ex As NullReferenceException
                                newRow(k) = String.Empty
                            End Try
                        End If
                    End If
                Next

                ' For example, handle value 1234 gives "Key1234". The reverse, update and merge
                ' code upper-cases it and strips "KEY" to get 1234 back.
                newRow("Name") = "Key" + Symbol.ObjectId.Handle.Value.ToString
                ConnectorListTable.Rows.Add(newRow)
            End If
        Catch ex As Exception
        End Try
    End Sub

#Region " Public methods "

    Private Function FindPosition(value As String, lessthan As Boolean, position As Integer) As Integer
        For i As Integer = position + 1 To ConnectorListTable.Rows.Count - 1
            If lessthan Then
                If ConnectorListTable.Rows(i)(0).ToString() < value Then
                    Return i + 1
                End If
            Else
                If ConnectorListTable.Rows(i)(0).ToString() > value Then
                    Return i - 1
                End If
            End If
        Next
        Return 1
    End Function

    ''' <summary>
    ''' Moves from the first stage to the second. It reads the connectors, validates them, builds
    ''' grid columns with units and alignment, copies and sorts the rows, then resizes the form
    ''' around PanelMain. Every early exit re-enables Next and Cancel and hides the status label.
    ''' </summary>
    Private Sub ButtNext_Click(sender As Object, e As EventArgs) Handles ButtNext.Click
        If Application.DocumentManager.MdiActiveDocument Is Nothing Then Exit Sub
        If Application.DocumentManager.Count = 0 Then Exit Sub

        If cmbFormats.Text = String.Empty Then
            MsgBox(resManager.GetString("SelectConnectorListFormat"), MsgBoxStyle.OkOnly, oCaption)
            Exit Sub
        End If
        ButtNext.Enabled = False
        ButtTopCancel.Enabled = False
        ' Each DoEvents call processes pending window messages, so the disabled buttons repaint
        ' before the blocking read that follows.
        System.Windows.Forms.Application.DoEvents()
        System.Windows.Forms.Application.DoEvents()
        System.Windows.Forms.Application.DoEvents()
        System.Windows.Forms.Application.DoEvents()
        System.Windows.Forms.Application.DoEvents()
        System.Windows.Forms.Application.DoEvents()
        System.Windows.Forms.Application.DoEvents()
        System.Windows.Forms.Application.DoEvents()

        CreateConnectorList()

        If ConnectorListTable Is Nothing Then
            ButtNext.Enabled = True
            lblStatus.Visible = False
            ButtTopCancel.Enabled = True
            Exit Sub
        End If

        ' Chooses the message for an empty list. Three pipe connectors all without a line ID give
        ' Total 3 = Without 3, so the line-ID message is shown; zero matching connectors give the
        ' no-connector message.
        If ConnectorListTable.Rows.Count = 0 Then
            If RbtnPipeTube.Checked Then
                If TotalPipeTubeConCount = 0 Then
                    MsgBox(resManager.GetString("ThereIsNoPipeOrTubeConnectorInTheSpecifiedSelection"), MsgBoxStyle.OkOnly, oCaption)
                ElseIf TotalPipeTubeConCount = WithoutLabelConCount Then
                    MsgBox(resManager.GetString("LineIdIsNotSpecifiedForTheSelectedConnectors"), MsgBoxStyle.OkOnly, oCaption)
                End If
            Else
                If TotalHoseConCount = 0 Then
                    MsgBox(resManager.GetString("ThereIsNoHoseConnectorInTheSpecifiedSelection"), MsgBoxStyle.OkOnly, oCaption)
                ElseIf TotalHoseConCount = WithoutLabelConCount Then
                    MsgBox(resManager.GetString("LineIdIsNotSpecifiedForTheSelectedConnectors"), MsgBoxStyle.OkOnly, oCaption)
                End If
            End If

            ButtNext.Enabled = True
            lblStatus.Visible = False
            ButtTopCancel.Enabled = True
            Exit Sub
        Else
            ' CheckDuplicateLineID first merges rows linked by a hose or a jumping reference. It
            ' then refuses the list if line IDs still repeat, and restores the top controls
            ' itself.
            If CheckDuplicateLineID() = False Then Exit Sub
        End If

        ' Used only to look up each column's unit category; it is disposed after the column loop.
        Dim oDataInterFace As New TalvaBex.ConnectionLineData
        DataGridConnectorList.Columns.Clear()

        'Populate connectors list here:
        Dim oSettings As Utility.Settings = New Utility.Settings: oSettings = Utility.CUtility.ReadData(Application.DocumentManager.MdiActiveDocument)
        Dim Categoryid As Integer
        Dim oUnit As Utility.HyDrawUnits = New Utility.HyDrawUnits(Application.DocumentManager.MdiActiveDocument, False)
        Dim Units As Utility.HyDrawUnits.Units = oUnit.Categories()

        For o = 0 To ConnectorListTable.Columns.Count - 1
            Dim UnitDisplayName As String = String.Empty
            Dim PrimeryUnit As String = String.Empty

            ' Design and model properties keep their unit categories in separate lookups.
            If Not oDataInterFace.isDesignProperty(ConnectorListTable.Columns(o).ColumnName) Then
                Categoryid = oDataInterFace.GetPropertyUnitCategoryID(ConnectorListTable.Columns(o).ColumnName)
            Else
                Categoryid = oDataInterFace.GetDesignPropertyUnitCategoryID(ConnectorListTable.Columns(o).ColumnName)
            End If
            ' A positive category that exists yields the primary unit for the drawing's unit
            ' system; otherwise the column carries no unit.
            If (Categoryid > 0) Then
                If oUnit.Categories.UnitCategoryExistByID(Categoryid) Then
                    If oSettings.DrawingUnit = Utility.Settings.EnumUnitType.English Then
                        PrimeryUnit = Units.UnitCategory((Categoryid)).PrimaryUnitImperial
                    Else
                        PrimeryUnit = Units.UnitCategory((Categoryid)).PrimaryUnitMetric
                    End If
                End If
            End If
            If PrimeryUnit <> String.Empty Then
                Try
                    ' If looking up the unit's display name fails, UnitDisplayName stays empty and
                    ' the column is shown without a unit.
                    UnitDisplayName = Units.UnitCategory(Categoryid).UnitByInternalName((PrimeryUnit)).DisplayName
                Catch
                End Try
            End If

            ' After the Clear above, each table column is added here in order, so grid column o
            ' always matches table column o.
            If DataGridConnectorList.Columns.Count < o + 1 Then
                DataGridConnectorList.Columns.Add(ConnectorListTable.Columns(o).ColumnName, ConnectorListTable.Columns(o).Caption)
            Else
                DataGridConnectorList.Columns(o).HeaderText = ConnectorListTable.Columns(o).Caption
            End If

            ' To and From columns are fixed at 60 px, scaled for DPI; all other columns get a
            ' scaled 100 px minimum.
            If DataGridConnectorList.Columns(o).Name.ToUpperInvariant = "TO" Or DataGridConnectorList.Columns(o).Name.ToUpperInvariant = "FROM" Then
                DataGridConnectorList.Columns(o).MinimumWidth = ChangeDimValueAccordingToDPI(60, Me)
                DataGridConnectorList.Columns(o).Width = ChangeDimValueAccordingToDPI(60, Me)
            Else
                DataGridConnectorList.Columns(o).MinimumWidth = ChangeDimValueAccordingToDPI(100, Me)
            End If

            Dim Colms() As Columns
            Colms = CurrentFormat.Columns
            For j = 0 To Colms.Length - 1
                ' Alignment comes from the format column with the same internal name; if none
                ' matches, the grid default is kept.
                If Colms(j).InternalName = DataGridConnectorList.Columns(o).Name Then
                    If Colms(j).IntColAlignment = 0 Then
                        DataGridConnectorList.Columns(o).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
                        DataGridConnectorList.Columns(o).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleLeft
                    ElseIf Colms(j).IntColAlignment = 1 Then
                        DataGridConnectorList.Columns(o).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
                        DataGridConnectorList.Columns(o).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    Else
                        DataGridConnectorList.Columns(o).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                        DataGridConnectorList.Columns(o).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleRight
                    End If
                End If
            Next

            ' With HeaderUnit, the unit is appended to the header and Tag is set to "1". Otherwise
            ' Tag holds the unit text and each cell gets it appended, so value 210 with unit mm
            ' shows as "210 (mm)".
            If UnitDisplayName <> String.Empty Then
                If CurrentFormat.HeaderUnit Then
                    DataGridConnectorList.Columns(o).HeaderText = DataGridConnectorList.Columns(o).HeaderText & "(" & UnitDisplayName.Trim & ")"
                    DataGridConnectorList.Columns(o).Tag = "1"
                Else
                    DataGridConnectorList.Columns(o).Tag = UnitDisplayName.Trim
                End If
            End If

            If CurrentFormat.UpperCase Then
                DataGridConnectorList.Columns(o).HeaderText = DataGridConnectorList.Columns(o).HeaderText.ToUpperInvariant()
            End If
            ' Clicking a header does nothing; row order comes only from the sort methods below and
            ' the up/down buttons.
            DataGridConnectorList.Columns(o).SortMode = DataGridViewColumnSortMode.NotSortable
        Next
        oDataInterFace.Dispose()
        oDataInterFace = Nothing
        oUnit = Nothing
        Units = Nothing

        ' Empty table values are not copied, so those grid cells stay Nothing and
        ' CheckReadOnlyProperty makes them editable.
        DataGridConnectorList.Rows.Clear()
        'if all items need to display then 
        For j = 0 To ConnectorListTable.Rows.Count - 1
            DataGridConnectorList.Rows.Add()
            For i = 0 To ConnectorListTable.Columns.Count - 1
                If ConnectorListTable.Rows(j)(i).ToString() <> String.Empty Then
                    If CurrentFormat.UpperCase Then
                        ' UpperCase upper-cases both the value and the unit, so "a12" with unit mm
                        ' becomes "A12 (MM)".
                        If Not CurrentFormat.HeaderUnit And (DataGridConnectorList.Columns(i).Tag <> Nothing Or DataGridConnectorList.Columns(i).Tag <> String.Empty) Then
                            DataGridConnectorList.Rows(j).Cells(i).Value = ConnectorListTable.Rows(j)(i).ToString().ToUpperInvariant() & " (" & DataGridConnectorList.Columns(i).Tag.ToString().ToUpperInvariant() & ")"
                        Else
                            DataGridConnectorList.Rows(j).Cells(i).Value = ConnectorListTable.Rows(j)(i).ToString().ToUpperInvariant()
                        End If

                    Else
                        If Not CurrentFormat.HeaderUnit And (DataGridConnectorList.Columns(i).Tag <> Nothing Or DataGridConnectorList.Columns(i).Tag <> String.Empty) Then
                            DataGridConnectorList.Rows(j).Cells(i).Value = ConnectorListTable.Rows(j)(i).ToString() & " (" & DataGridConnectorList.Columns(i).Tag & ")"
                        Else
                            DataGridConnectorList.Rows(j).Cells(i).Value = ConnectorListTable.Rows(j)(i).ToString()
                        End If
                    End If
                End If
            Next
        Next

        ' The second-to-last column absorbs spare width; the last one is the hidden Name column.
        DataGridConnectorList.Columns(DataGridConnectorList.Columns.Count - 2).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        DataGridConnectorList.Columns(DataGridConnectorList.Columns.Count - 1).Visible = False
        If DataGridConnectorList.RowCount > 0 Then
            ButtInsert.Enabled = True
            ButtExporttoExcel.Enabled = True
        End If
        Try
            DataGridConnectorList.Rows(0).Selected = False
        Catch ex As Exception
        End Try

        ' Both sorts compare the first grid column with IsGreaterInPosition and move whole rows by
        ' swapping cell values.
        If CurrentFormat.Ascending = True Then
            SortRowsConnectorIDAscending()
        Else
            SortRowsConnectorIDDescending()
        End If

        ' Selecting the first row raises SelectionChanged, which enables the row buttons.
        CheckReadOnlyProperty()
        DataGridConnectorList.Rows(0).Selected = True

        ' Second stage: PanelMain fills a sizable form, Enter means Insert and Escape means
        ' Cancel.
        PanelTop.Visible = False
        PanelMain.Visible = True
        PanelTop.Dock = DockStyle.None

        Me.MinimumSize = New Size(ChangeDimValueAccordingToDPI(580, Me), PanelMain.Height + ChangeDimValueAccordingToDPI(30, Me))
        Me.FormBorderStyle = Windows.Forms.FormBorderStyle.Sizable
        Me.Width = ChangeDimValueAccordingToDPI(530, Me)
        Me.Height = PanelMain.Height + ChangeDimValueAccordingToDPI(30, Me)
        PanelMain.Dock = DockStyle.Fill
        Me.AcceptButton = ButtInsert
        Me.CancelButton = ButtCancel
        lblStatus.Visible = False
    End Sub

    ''' <summary>
    ''' Returns True when no two rows share a line ID after CheckJumpngRef has merged linked pairs.
    ''' This method and CheckJumpngRef both read the LINEID column by name, so the format needs a
    ''' column whose internal name is LineID in any case, or the indexer throws.
    ''' </summary>
    Private Function CheckDuplicateLineID() As Boolean
        CheckJumpngRef()
        Dim AllKeyLineIDDict = New Dictionary(Of Integer, String)
        Dim Duplicates() As IGrouping(Of String, KeyValuePair(Of Integer, String))
        Dim MsgStr As String

        For j = 0 To ConnectorListTable.Rows.Count - 1
            ' Keys are row indices and values are upper-cased line IDs, so "l1" and "L1" count as
            ' the same ID.
            AllKeyLineIDDict.Add(j, ConnectorListTable.Rows(j)("LINEID").ToString().ToUpperInvariant())
        Next

        Duplicates = AllKeyLineIDDict.GroupBy(Function(x) x.Value).Where(Function(x) x.Count > 1).ToArray()

        If Duplicates.Count > 0 Then
            If Duplicates.Count > 0 Then
                Dim MsgStr1 As String = String.Empty
                ' Builds text like "A,B And C": the first ID, a comma before each middle ID, and
                ' the localized "And" before the last. A single duplicated ID appears alone.
                For k = 0 To Duplicates.Count - 1
                    Dim oIGrouping As IGrouping(Of String, KeyValuePair(Of Integer, String)) = Duplicates(k)
                    If k = 0 Then
                        MsgStr1 = oIGrouping.Key
                    Else
                        If k = Duplicates.Count - 1 Then
                            MsgStr1 = MsgStr1 + " " + resManager.GetString("And") + " " + oIGrouping.Key
                        Else
                            MsgStr1 = MsgStr1 + "," + oIGrouping.Key
                        End If
                    End If
                Next

                MsgStr = resManager.GetString("TwoOrMoreConnectorsHaveSameLineID") & vbNewLine & MsgStr1 & "."
                MsgBox(MsgStr, MsgBoxStyle.OkOnly, oCaption)
                ButtNext.Enabled = True
                lblStatus.Visible = False
                ButtTopCancel.Enabled = True
                Return False
            Else
                MsgStr = resManager.GetString("TwoOrMoreConnectorsHaveSameLineID") & vbNewLine & AllKeyLineIDDict.Item(1) & "."
                MsgBox(MsgStr, MsgBoxStyle.OkOnly, oCaption)
                ButtNext.Enabled = True
                lblStatus.Visible = False
                ButtTopCancel.Enabled = True
                Return False
            End If
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Scales a 96-DPI pixel value by the control's horizontal DPI, so at 144 DPI 60 becomes 90. A
    ''' Nothing control returns the value unchanged. Callers assign the Double to integer
    ''' properties, where VB rounds it.
    ''' </summary>
    Public Shared Function ChangeDimValueAccordingToDPI(Value As Double, ByVal oControl As Control) As Double
        Try
            If Not oControl Is Nothing Then
                Dim dotValue As Double
                Dim g As Graphics = oControl.CreateGraphics()
                dotValue = g.DpiX / 96.0F
                ChangeDimValueAccordingToDPI = Value * dotValue
                g.Dispose()
            Else
                ChangeDimValueAccordingToDPI = Value
            End If
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
        End Try
    End Function


    ''' <summary>
    ''' Makes To and From cells read-only, and also any cell that holds a value. Empty cells stay
    ''' editable and show the double-click hint. So only values missing from the drawing can be
    ''' typed in, and Update writes just those cells.
    ''' </summary>
    Private Sub CheckReadOnlyProperty()
        Dim ColumnName As String = String.Empty
        Dim RowValue As String
        For i = 0 To DataGridConnectorList.Rows.Count - 1

            For j = 0 To DataGridConnectorList.Columns.Count - 1
                ColumnName = DataGridConnectorList.Rows(i).Cells(j).OwningColumn.Name
                If ColumnName.Trim().ToUpperInvariant().Equals("TO") Or ColumnName.Trim().ToUpperInvariant().Equals("FROM") Then
                    DataGridConnectorList.Rows(i).Cells(j).ReadOnly = True
                Else
                    If Not DataGridConnectorList.Rows(i).Cells(j).Value Is Nothing Then
                        RowValue = DataGridConnectorList.Rows(i).Cells(j).Value.ToString
                        If Not RowValue = String.Empty Then
                            DataGridConnectorList.Rows(i).Cells(j).ReadOnly = True
                        Else
                            LblMsg.Visible = True
                            DataGridConnectorList.Rows(i).Cells(j).ReadOnly = False
                        End If
                    Else
                        LblMsg.Visible = True
                        DataGridConnectorList.Rows(i).Cells(j).ReadOnly = False
                    End If
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Shadows the VB IsNumeric inside this class. Double.TryParse uses the current culture, so
    ''' group separators are accepted. The parsed value comes back through rslt, and an empty or
    ''' Nothing string gives False.
    ''' </summary>
    Private Function IsNumeric(ByVal Val As String, Optional ByRef rslt As Double = 0) As Boolean
        Try
            If Double.TryParse(Val, rslt) Then
                IsNumeric = True
            Else
                IsNumeric = False
            End If
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Exchange sort: for each position j, every later row K is compared and swapped in when row j
    ''' is greater, so after the inner loop row j holds the smallest remaining value. Only cell
    ''' values move, so row and cell Tags and ReadOnly flags stay with the position; ButtNext calls
    ''' CheckReadOnlyProperty after sorting. For example, "L10" followed by "L2" are swapped because
    ''' 10 &gt; 2 in their number parts.
    ''' </summary>
    Public Sub SortRowsConnectorIDAscending()

        Dim NumberOfRow As Integer
        Dim ValueToCompare As String
        Dim ValueToCompareWith As String

        NumberOfRow = DataGridConnectorList.RowCount
        For j = 0 To NumberOfRow - 1
            For K = j + 1 To NumberOfRow - 1

                Try
                    ' Calling ToString on a Nothing first cell throws; the exception is caught
                    ' here and the value treated as an empty string.
                    ValueToCompare = DataGridConnectorList.Rows(j).Cells(0).Value.ToString
                Catch ex As NullReferenceException
                    ValueToCompare = String.Empty
                End Try
                Try
                    ValueToCompareWith = DataGridConnectorList.Rows(K).Cells(0).Value.ToString
                Catch ex As NullReferenceException
                    ValueToCompareWith = String.Empty
                End Try

                If IsGreaterInPosition(ValueToCompare, ValueToCompareWith) = True Then
                    Dim value As String = String.Empty
                    For i = 0 To DataGridConnectorList.Columns.Count - 1
                        If Not DataGridConnectorList.Rows(j).Cells(i).Value Is Nothing Then
                            value = DataGridConnectorList.Rows(j).Cells(i).Value.ToString
                        Else
                            value = String.Empty
                        End If
                        ' The value swapped out is kept as a string, so row K always receives text
                        ' even if row j held another type.
                        DataGridConnectorList.Rows(j).Cells(i).Value = DataGridConnectorList.Rows(K).Cells(i).Value
                        DataGridConnectorList.Rows(K).Cells(i).Value = value
                    Next

                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Mirror of the ascending sort, but it swaps whenever row j is not greater, equal values
    ''' included, so ties can change order.
    ''' </summary>
    Public Sub SortRowsConnectorIDDescending()
        Dim NumberOfRow As Integer
        Dim ValueToCompare As String
        Dim ValueToCompareWith As String

        NumberOfRow = DataGridConnectorList.RowCount
        For j = 0 To NumberOfRow - 1
            For K = j + 1 To NumberOfRow - 1

                Try
                    ValueToCompare = DataGridConnectorList.Rows(j).Cells(0).Value.ToString
                Catch ex As NullReferenceException
                    ValueToCompare = String.Empty
                End Try
                Try
                    ValueToCompareWith = DataGridConnectorList.Rows(K).Cells(0).Value.ToString
                Catch ex As NullReferenceException
                    ValueToCompareWith = String.Empty
                End Try

                If IsGreaterInPosition(ValueToCompare, ValueToCompareWith) = False Then
                    Dim value As String = String.Empty
                    For i = 0 To DataGridConnectorList.Columns.Count - 1
                        If Not DataGridConnectorList.Rows(j).Cells(i).Value Is Nothing Then
                            value = DataGridConnectorList.Rows(j).Cells(i).Value.ToString
                        Else
                            value = String.Empty
                        End If

                        DataGridConnectorList.Rows(j).Cells(i).Value = DataGridConnectorList.Rows(K).Cells(i).Value
                        DataGridConnectorList.Rows(K).Cells(i).Value = value
                    Next

                End If
            Next

        Next
    End Sub
    Private Sub RemoveBlankRow()
        Dim allblank As Boolean = False

        For row As Integer = DataGridConnectorList.RowCount - 1 To 0 Step -1
            For column As Integer = 0 To DataGridConnectorList.Columns.Count - 1
                allblank = False
                If DataGridConnectorList.Rows(row).Cells(column).Value Is Nothing OrElse DataGridConnectorList.Rows(row).Cells(column).Value = "" Then
                    allblank = True
                Else
                    Exit For
                End If
            Next
            If allblank Then
                DataGridConnectorList.Rows.RemoveAt(row)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Returns to the first stage without clearing the grid. Next then rebuilds the grid from the
    ''' drawing, dropping unsaved edits.
    ''' </summary>
    Private Sub ButtBack_Click(sender As Object, e As EventArgs) Handles ButtBack.Click
        PanelMain.Visible = False
        PanelMain.Dock = DockStyle.None
        PanelTop.Visible = True
        LblMsg.Visible = False
        Me.MinimumSize = New Size(PanelTop.Width + Utility.CUtility.ChangeDimValueAccordingToDPI(5, Me), PanelTop.Height + Utility.CUtility.ChangeDimValueAccordingToDPI(30, Me))
        Me.FormBorderStyle = Windows.Forms.FormBorderStyle.FixedDialog

        Me.Width = PanelTop.Width + Utility.CUtility.ChangeDimValueAccordingToDPI(15, Me)
        Me.Height = PanelTop.Height + Utility.CUtility.ChangeDimValueAccordingToDPI(30, Me)

        PanelTop.Dock = DockStyle.Top
        ButtNext.Enabled = True
        ButtTopCancel.Enabled = True
        Me.AcceptButton = ButtNext
        Me.CancelButton = ButtTopCancel
        lblStatus.Visible = False
    End Sub

    ''' <summary>
    ''' Also handles the insert panel's Cancel button. Disposing runs FConnectorList_Disposed, which
    ''' clears the single-instance reference.
    ''' </summary>
    Private Sub ButtCancel_Click(sender As Object, e As EventArgs) Handles ButtCancel.Click, buttCancelCreate.Click
        MyBase.Dispose()
    End Sub

    ''' <summary>
    ''' Hides the form and draws tables until all grid rows are placed or a prompt is cancelled.
    ''' Each DrawConnectorList call asks for an area and places as many rows as fit, so 25 rows in
    ''' areas that hold about 10 give tables of 10, 10 and 5.
    ''' </summary>
    Private Sub ButtInsert_Click(sender As Object, e As EventArgs) Handles ButtInsert.Click
        If Application.DocumentManager.Count = 0 Then Exit Sub

        PanelMain.Visible = False
        Me.Hide()

        'Create the connector list table(s) in the selected area(s)
        noOfRowsCreated = 0
        Dim UserCancelled As Boolean = False

        While (noOfRowsCreated < DataGridConnectorList.RowCount And UserCancelled = False)
            DrawConnectorList(UserCancelled)
        End While
        Me.Close()

    End Sub
#End Region

    ''' <summary>
    ''' Returns Nothing while a form from an earlier call is still alive, so callers must check for
    ''' Nothing before showing it.
    ''' </summary>
    Public Shared Function GetInstance(SymbolsId As ObjectIdCollection) As FConnectorsList
        If myInstance Is Nothing Then
            myInstance = New FConnectorsList(SymbolsId)
            Return myInstance
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Draws a list of another kind (the hose list) as Insert draws this one: its rows, in its columns
    ''' up to "Name", which holds each row's keys, with the format's column widths and alignments, as
    ''' tables in the areas the user picks, tagged with that list's XData application and name.
    ''' </summary>
    Public Shared Sub InsertListTables(ByVal oList As System.Data.DataTable, ByVal oFormat As Formats, ByVal strXDataAppName As String, ByVal strListName As String)
        Dim oForm As New FConnectorsList(New ObjectIdCollection) With {.CurrentFormat = oFormat, .XDataAppName = strXDataAppName, .oConnectorListName = strListName, .AlignmentHashTable = New Hashtable}
        Dim oUnit As Utility.Settings.EnumUnitType = Utility.CUtility.ReadData(Application.DocumentManager.MdiActiveDocument).DrawingUnit
        ReDim oForm.oArrayofWidth(oList.Columns.Count - 1)
        For Each oColumn As System.Data.DataColumn In oList.Columns
            If oColumn.Ordinal > oList.Columns("Name").Ordinal Then Exit For
            oForm.DataGridConnectorList.Columns.Add(oColumn.ColumnName, If(oFormat.UpperCase, oColumn.Caption.ToUpperInvariant, oColumn.Caption))
            Dim oFormatColumn As Columns = oFormat.Columns.FirstOrDefault(Function(c) c.InternalName = oColumn.ColumnName)
            If oFormatColumn Is Nothing Then Continue For
            oForm.oArrayofWidth(oColumn.Ordinal) = oFormatColumn.GetWidthinCurrentUnit(oUnit)
            oForm.AlignmentHashTable("Key" & oColumn.ColumnName.ToUpperInvariant) = oFormatColumn.IntColAlignment
        Next
        For Each oRow As System.Data.DataRow In oList.Rows
            oForm.DataGridConnectorList.Rows.Add(oRow.ItemArray.Take(oForm.DataGridConnectorList.ColumnCount).Select(Function(v) If(oFormat.UpperCase, v.ToString.ToUpperInvariant, v.ToString)).ToArray)
        Next
        oForm.ButtInsert_Click(Nothing, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Deletes only the grid row; the connector in the drawing is untouched. When no rows are left,
    ''' the actions that need rows are disabled.
    ''' </summary>
    Private Sub ButtDelete_Click(sender As Object, e As EventArgs) Handles ButtDelete.Click
        If DataGridConnectorList.SelectedRows.Count = 0 Then
            Exit Sub
        End If
        If MsgBox(resManager.GetString("AreYouSureYouWantToDeleteTheSelectedItem"), MsgBoxStyle.Question + MsgBoxStyle.YesNo + MsgBoxStyle.Critical, oCaption) = MsgBoxResult.Yes Then
            DataGridConnectorList.Rows.RemoveAt(DataGridConnectorList.SelectedRows(0).Index)
        End If
        If DataGridConnectorList.RowCount = 0 Then
            ButtInsert.Enabled = False
            ButtDelete.Enabled = False
            ButtExporttoExcel.Enabled = False
            ButtReverse.Enabled = False
        End If

    End Sub

    ''' <summary>
    ''' Moves the selected row up by swapping its cell values with the row above. It relies on
    ''' SelectionChanged disabling the button on the first row. With nothing selected, it selects
    ''' the current row first.
    ''' </summary>
    Private Sub ButtUp_Click(sender As Object, e As EventArgs) Handles ButtUp.Click
        If (DataGridConnectorList.SelectedRows.Count = 0) Then
            DataGridConnectorList.CurrentRow.Selected = True
        End If
        Dim index As Integer = DataGridConnectorList.SelectedRows(0).Index
        Dim value As String
        ' The edit marks (row and cell Tags, the cell colour) and the ReadOnly flags move with the
        ' values, so Update still writes an edited row to its own connector.
        Dim mark As Object = DataGridConnectorList.Rows(index).Tag
        DataGridConnectorList.Rows(index).Tag = DataGridConnectorList.Rows(index - 1).Tag
        DataGridConnectorList.Rows(index - 1).Tag = mark
        For col As Integer = 0 To DataGridConnectorList.Columns.Count - 1
            value = DataGridConnectorList.Rows(index).Cells(col).Value
            DataGridConnectorList.Rows(index).Cells(col).Value = DataGridConnectorList.Rows(index - 1).Cells(col).Value
            DataGridConnectorList.Rows(index - 1).Cells(col).Value = value
            mark = DataGridConnectorList.Rows(index).Cells(col).Tag
            DataGridConnectorList.Rows(index).Cells(col).Tag = DataGridConnectorList.Rows(index - 1).Cells(col).Tag
            DataGridConnectorList.Rows(index - 1).Cells(col).Tag = mark
            mark = DataGridConnectorList.Rows(index).Cells(col).Style
            DataGridConnectorList.Rows(index).Cells(col).Style = DataGridConnectorList.Rows(index - 1).Cells(col).Style
            DataGridConnectorList.Rows(index - 1).Cells(col).Style = mark
            mark = DataGridConnectorList.Rows(index).Cells(col).ReadOnly
            DataGridConnectorList.Rows(index).Cells(col).ReadOnly = DataGridConnectorList.Rows(index - 1).Cells(col).ReadOnly
            DataGridConnectorList.Rows(index - 1).Cells(col).ReadOnly = mark
        Next
        DataGridConnectorList.Rows(index).Selected = False
        DataGridConnectorList.Rows(index - 1).Selected = True

    End Sub

    Private Sub ButtDown_Click(sender As Object, e As EventArgs) Handles ButtDown.Click
        If (DataGridConnectorList.SelectedRows.Count = 0) Then
            DataGridConnectorList.CurrentRow.Selected = True
        End If

        Dim index As Integer = DataGridConnectorList.SelectedRows(0).Index
        ' Stops on the last row, where there is no row below to swap with.
        If index >= DataGridConnectorList.Rows.Count - 1 Then Exit Sub
        Dim value As String
        ' The edit marks (row and cell Tags, the cell colour) and the ReadOnly flags move with the
        ' values, so Update still writes an edited row to its own connector.
        Dim mark As Object = DataGridConnectorList.Rows(index).Tag
        DataGridConnectorList.Rows(index).Tag = DataGridConnectorList.Rows(index + 1).Tag
        DataGridConnectorList.Rows(index + 1).Tag = mark
        For col As Integer = 0 To DataGridConnectorList.Columns.Count - 1
            value = DataGridConnectorList.Rows(index).Cells(col).Value
            DataGridConnectorList.Rows(index).Cells(col).Value = DataGridConnectorList.Rows(index + 1).Cells(col).Value
            DataGridConnectorList.Rows(index + 1).Cells(col).Value = value
            mark = DataGridConnectorList.Rows(index).Cells(col).Tag
            DataGridConnectorList.Rows(index).Cells(col).Tag = DataGridConnectorList.Rows(index + 1).Cells(col).Tag
            DataGridConnectorList.Rows(index + 1).Cells(col).Tag = mark
            mark = DataGridConnectorList.Rows(index).Cells(col).Style
            DataGridConnectorList.Rows(index).Cells(col).Style = DataGridConnectorList.Rows(index + 1).Cells(col).Style
            DataGridConnectorList.Rows(index + 1).Cells(col).Style = mark
            mark = DataGridConnectorList.Rows(index).Cells(col).ReadOnly
            DataGridConnectorList.Rows(index).Cells(col).ReadOnly = DataGridConnectorList.Rows(index + 1).Cells(col).ReadOnly
            DataGridConnectorList.Rows(index + 1).Cells(col).ReadOnly = mark
        Next
        DataGridConnectorList.Rows(index).Selected = False
        DataGridConnectorList.Rows(index + 1).Selected = True

    End Sub

    Private Sub buttCancelTop_Click(sender As Object, e As EventArgs) Handles ButtTopCancel.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Enables Up only below the first row and Down only above the last row; Delete and Reverse are
    ''' enabled whenever a row is selected.
    ''' </summary>
    Private Sub DataGridHoseList_SelectionChanged(sender As Object, e As EventArgs) Handles DataGridConnectorList.SelectionChanged
        If DataGridConnectorList.SelectedRows.Count = 0 Then
            Exit Sub
        End If

        If DataGridConnectorList.SelectedRows.Count = 1 Then
            If DataGridConnectorList.SelectedRows(0).Index > 0 Then
                ButtUp.Enabled = True
            Else
                ButtUp.Enabled = False
            End If
            If DataGridConnectorList.SelectedRows(0).Index < DataGridConnectorList.RowCount - 1 Then

                ButtDown.Enabled = True
            Else
                ButtDown.Enabled = False
            End If

            ButtDelete.Enabled = True
            ButtReverse.Enabled = True
        Else
            ButtUp.Enabled = False
            ButtDown.Enabled = False
            ButtDelete.Enabled = False
            ButtReverse.Enabled = True
        End If
    End Sub


    ''' <summary>
    ''' Gives the data, title and header cell styles the drawing's Standard text style where they
    ''' have none, and leaves styles that are already set alone.
    ''' </summary>
    Private Sub SetTableTextStyle(ByVal acDoc As Document, ByVal acTrans As Transaction, ByVal acTableStyle As TableStyle)

        Dim acTextStyleTbl As TextStyleTable
        acTextStyleTbl = acTrans.GetObject(acDoc.Database.TextStyleTableId, OpenMode.ForRead)

        Dim acTextStyle As ObjectId
        acTextStyle = acTextStyleTbl("Standard")

        ' Check if the cell style exists
        ' If not, it is created
        If (acTableStyle.TextStyle("_DATA")).IsNull Then
            acTableStyle.SetTextStyle(acTextStyle, "_DATA")
        End If

        If (acTableStyle.TextStyle("_TITLE")).IsNull Then
            acTableStyle.SetTextStyle(acTextStyle, "_TITLE")
        End If

        If (acTableStyle.TextStyle("_HEADER")).IsNull Then
            acTableStyle.SetTextStyle(acTextStyle, "_HEADER")
        End If

    End Sub

    ''' <summary>
    ''' Draws one table from the rows starting at noOfRowsCreated, in a rectangle the user picks,
    ''' and advances noOfRowsCreated by the data rows drawn. A cancelled prompt sets UserCancelled,
    ''' which ends ButtInsert's loop. The table style named by the localized key is reused or
    ''' created, and the table is tagged with xdata and custom data so its rows can be matched to
    ''' connectors later.
    ''' </summary>
    Private Sub DrawConnectorList(ByRef UserCancelled As Boolean)
        Dim oSettings As Utility.Settings = New Utility.Settings: oSettings = Utility.CUtility.ReadData(Application.DocumentManager.MdiActiveDocument)

        ' Text height here comes from the format, replacing the value set at load from the general
        ' settings.
        If oSettings.DrawingUnit = Utility.Settings.EnumUnitType.English Then
            textHeight = CurrentFormat.TextSizeInch
            DrawingUnit = Utility.Settings.EnumDrawingLengthUnit.kInch
        Else
            textHeight = CurrentFormat.TextSizeMM
            DrawingUnit = Utility.Settings.EnumDrawingLengthUnit.kMm
        End If

        Dim dwg As Document = Application.DocumentManager.MdiActiveDocument
        Dim ed As Editor = dwg.Editor
        Dim ppr As PromptPointResult
        Dim ppo As New PromptPointOptions(vbLf + "" + resManager.GetString("SelectAreaToCreateConnectorListSpecifyFirstCorner"))

        ppr = ed.GetPoint(ppo)
        If Not ppr.Status = PromptStatus.OK Then
            UserCancelled = True
            dwg.Editor.PostCommandPrompt()
            Exit Sub
        End If
        Dim FirstPoint As Autodesk.AutoCAD.Geometry.Point3d = ppr.Value

        Dim pco As New PromptCornerOptions(vbLf + "" + resManager.GetString("SpecifyOppositeCorner"), FirstPoint)
        ppr = ed.GetCorner(pco)
        If Not ppr.Status = PromptStatus.OK Then
            UserCancelled = True
            dwg.Editor.PostCommandPrompt()
            Exit Sub
        End If
        Dim SecondPoint As Autodesk.AutoCAD.Geometry.Point3d = ppr.Value
        dwg.Editor.PostCommandPrompt()

        ' Only the picked height limits the table. The corners are swapped so FirstPoint is the
        ' upper one, which becomes the table position.
        Dim SelectedAreaHeight As Double = Math.Abs(FirstPoint.Y - SecondPoint.Y)
        If FirstPoint.Y < SecondPoint.Y Then
            Dim point1 As Autodesk.AutoCAD.Geometry.Point3d
            point1 = SecondPoint
            SecondPoint = FirstPoint
            FirstPoint = point1
        End If

        'Insert connector list
        Dim db As Database = dwg.Database
        Dim trans As Transaction = db.TransactionManager.StartTransaction()
        ' The document is locked for writing for the whole insert and released in Finally.
        Dim docloc As DocumentLock = dwg.LockDocument(DocumentLockMode.AutoWrite, Nothing, Nothing, False)

        Try
            Dim bt As BlockTable = CType(trans.GetObject(db.BlockTableId, OpenMode.ForWrite), Autodesk.AutoCAD.DatabaseServices.BlockTable)
            'Read table style from table style name and assigned style to table
            Dim AcTableStyle As TableStyle
            Dim AcTableDictionary As DBDictionary = trans.GetObject(dwg.Database.TableStyleDictionaryId, OpenMode.ForRead)
            Dim AcTableStyle_Id As ObjectId
            ' GetAt throws when the style is missing, and the catch then creates it. An existing
            ' style only gets its text heights and text styles updated; a new one also gets
            ' margins, a description and a suppressed title.
            Try
                AcTableStyle_Id = AcTableDictionary.GetAt(resManager.GetString("HyDrawConnectorList"))
                AcTableStyle = trans.GetObject(AcTableStyle_Id, OpenMode.ForWrite)
                UpdateTableStyleProperties(AcTableStyle)
                SetTableTextStyle(dwg, trans, AcTableStyle)
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                AcTableDictionary.UpgradeOpen()
                Dim TableStyleObj As TableStyle
                TableStyleObj = New TableStyle
                AcTableStyle_Id = AcTableDictionary.SetAt(resManager.GetString("HyDrawConnectorList"), TableStyleObj)
                UpdateTableStyleProperties(TableStyleObj)
                updatetablecellmargin(TableStyleObj)
                SetTableStyleProperties(TableStyleObj)
                SetTableTextStyle(dwg, trans, TableStyleObj)
                trans.AddNewlyCreatedDBObject(TableStyleObj, True)
            End Try

            'Open ModelSpace Block 
            Dim modelSpace As BlockTableRecord = trans.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForWrite)

            Dim AcTable As Table = New Table
            AcTable.TableStyle = AcTableStyle_Id
            AcTable.Position = FirstPoint
            AcTable.Cells(0, -1).Style = "_HEADER"


            ' Three layouts: "Above" puts headers in row 0 and data from row 1; "Below" fills data
            ' from row 0 and puts headers in the last row; any other value draws no header row.
            If CurrentFormat.Heading = "Above" Then
                ' Stopping at ColumnCount - 2 leaves out the hidden Name column. Column 0 already
                ' exists in a new table, so only its width is set; the other columns are inserted.
                ' Each column stores its grid name as custom data "ColumnName".
                For iColumn = 0 To DataGridConnectorList.ColumnCount - 2
                    If iColumn = 0 Then
                        AcTable.Columns(iColumn).Width = oArrayofWidth(iColumn)
                        AcTable.Cells(0, iColumn).TextString = DataGridConnectorList.Columns(iColumn).HeaderText
                    Else
                        AcTable.InsertColumns(iColumn, oArrayofWidth(iColumn), 1)
                        AcTable.Cells(0, iColumn).TextString = DataGridConnectorList.Columns(iColumn).HeaderText
                    End If
                    DirectCast(AcTable.Columns(iColumn), CellRange).SetCustomData("ColumnName", DataGridConnectorList.Columns(iColumn).Name)
                Next

                CellRange.Create(AcTable, 0, 0, AcTable.Rows.Count - 1, AcTable.Columns.Count - 1)
                'create a connector row for the stored columns
                Dim RowsIndex As Integer = 1
                ' Starts at the first row not yet drawn, so each table continues where the
                ' previous one stopped.
                For iRow As Integer = noOfRowsCreated To DataGridConnectorList.RowCount - 1
                    AcTable.GenerateLayout()
                    ' The check runs before each row after the first, so every table gets at least
                    ' one data row. Rows stop being added once the laid-out height reaches the
                    ' picked height, and the row that crossed it stays.
                    If SelectedAreaHeight <= AcTable.Height And iRow > noOfRowsCreated Then
                        Exit For
                    End If
                    'Add one row to connector list table
                    AcTable.InsertRows(RowsIndex, 0.25, 1)

                    For iColumn = 0 To DataGridConnectorList.ColumnCount - 2
                        If Not DataGridConnectorList.Rows(iRow).Cells(iColumn).Value Is Nothing Then
                            AcTable.Cells(RowsIndex, iColumn).TextString = DataGridConnectorList.Rows(iRow).Cells(iColumn).Value.ToString
                        End If
                    Next
                    ' Each row stores "Key" plus the handle as "Handle", and "False" as
                    ' "IsChanged", so a drawn table row can be traced back to its connector.
                    DirectCast(AcTable.Rows(RowsIndex), CellRange).SetCustomData("Handle", DataGridConnectorList.Rows(iRow).Cells("Name").Value.ToString())
                    DirectCast(AcTable.Rows(RowsIndex), CellRange).SetCustomData("IsChanged", "False")
                    RowsIndex += 1
                Next

            ElseIf CurrentFormat.Heading = "Below" Then
                For iColumn = 0 To DataGridConnectorList.ColumnCount - 2

                    If iColumn = 0 Then
                        AcTable.Columns(iColumn).Width = oArrayofWidth(iColumn)
                    Else
                        AcTable.InsertColumns(iColumn, oArrayofWidth(iColumn), 1)
                    End If
                    DirectCast(AcTable.Columns(iColumn), CellRange).SetCustomData("ColumnName", DataGridConnectorList.Columns(iColumn).Name)
                Next
                CellRange.Create(AcTable, 0, 0, AcTable.Rows.Count - 1, AcTable.Columns.Count - 1)
                'create a connector row for the stored columns
                Dim RowsIndex As Integer = 1
                For iRow As Integer = noOfRowsCreated To DataGridConnectorList.RowCount - 1
                    AcTable.GenerateLayout()
                    If SelectedAreaHeight <= AcTable.Height And iRow > noOfRowsCreated Then
                        Exit For
                    End If
                    'Add one row to connector list table
                    AcTable.InsertRows(RowsIndex, 0.25, 1)

                    For iColumn = 0 To DataGridConnectorList.ColumnCount - 2
                        If Not DataGridConnectorList.Rows(iRow).Cells(iColumn).Value Is Nothing Then
                            ' Rows are inserted ahead of a trailing row, so data lands one index
                            ' earlier. With 3 data rows, rows 0–2 hold data and row 3 receives the
                            ' headers below.
                            AcTable.Cells(RowsIndex - 1, iColumn).TextString = DataGridConnectorList.Rows(iRow).Cells(iColumn).Value.ToString
                        End If
                    Next
                    DirectCast(AcTable.Rows(RowsIndex - 1), CellRange).SetCustomData("Handle", DataGridConnectorList.Rows(iRow).Cells("Name").Value.ToString())
                    DirectCast(AcTable.Rows(RowsIndex - 1), CellRange).SetCustomData("IsChanged", "False")
                    RowsIndex += 1
                Next

                For iColumn = 0 To DataGridConnectorList.ColumnCount - 2
                    AcTable.Cells(AcTable.Rows.Count - 1, iColumn).TextString = DataGridConnectorList.Columns(iColumn).HeaderText
                Next
            Else
                For iColumn = 0 To DataGridConnectorList.ColumnCount - 2
                    If iColumn = 0 Then
                        AcTable.Columns(iColumn).Width = oArrayofWidth(iColumn)
                    Else
                        AcTable.InsertColumns(iColumn, oArrayofWidth(iColumn), 1)
                    End If
                    DirectCast(AcTable.Columns(iColumn), CellRange).SetCustomData("ColumnName", DataGridConnectorList.Columns(iColumn).Name)
                Next

                ' With no header, row 0 of the new table takes the first data row and later rows
                ' are inserted after it.
                CellRange.Create(AcTable, 0, 0, AcTable.Rows.Count - 1, AcTable.Columns.Count - 1)
                'create a connector row for the stored columns
                Dim RowsIndex As Integer = 0
                For iRow As Integer = noOfRowsCreated To DataGridConnectorList.RowCount - 1
                    AcTable.GenerateLayout()
                    If SelectedAreaHeight <= AcTable.Height And iRow > noOfRowsCreated Then
                        Exit For
                    End If
                    'Add one row to connector list table
                    If RowsIndex > 0 Then
                        AcTable.InsertRows(RowsIndex, 0.25, 1)
                    End If
                    For iColumn = 0 To DataGridConnectorList.ColumnCount - 2
                        If Not DataGridConnectorList.Rows(iRow).Cells(iColumn).Value Is Nothing Then
                            AcTable.Cells(RowsIndex, iColumn).TextString = DataGridConnectorList.Rows(iRow).Cells(iColumn).Value.ToString
                        End If
                    Next
                    DirectCast(AcTable.Rows(RowsIndex), CellRange).SetCustomData("Handle", DataGridConnectorList.Rows(iRow).Cells("Name").Value.ToString())
                    DirectCast(AcTable.Rows(RowsIndex), CellRange).SetCustomData("IsChanged", "False")
                    RowsIndex += 1
                Next
            End If


            For iColumn = 0 To DataGridConnectorList.ColumnCount - 2
                Dim align As Integer = 0
                ' Grid column names are already upper-case invariant (apart from Name), so this
                ' lookup hits the keys built in ReadConnectorListSettings.
                If AlignmentHashTable.Contains("Key" + DataGridConnectorList.Columns(iColumn).Name.ToUpper(resManager.GetEnCurrentCulture)) = True Then
                    align = AlignmentHashTable.Item("Key" + DataGridConnectorList.Columns(iColumn).Name.ToUpper(resManager.GetEnCurrentCulture))
                End If
                Select Case align
                    Case 0
                        DirectCast(AcTable.Columns(iColumn), CellRange).Alignment = CellAlignment.MiddleLeft
                    Case 1
                        DirectCast(AcTable.Columns(iColumn), CellRange).Alignment = CellAlignment.MiddleCenter
                    Case 2
                        DirectCast(AcTable.Columns(iColumn), CellRange).Alignment = CellAlignment.MiddleRight
                    Case Else
                        DirectCast(AcTable.Columns(iColumn), CellRange).Alignment = CellAlignment.MiddleLeft
                End Select
            Next

            ' With a header, one row is not data, so "Above" with 11 table rows adds 10; without a
            ' header, every row counts.
            If CurrentFormat.Heading = "Above" Or CurrentFormat.Heading = "Below" Then
                noOfRowsCreated = noOfRowsCreated + AcTable.Rows.Count - 1
            Else
                noOfRowsCreated = noOfRowsCreated + AcTable.Rows.Count
            End If
            SetAllignmentForCell(AcTable, CurrentFormat.Heading)

            ' Sets one text height over the whole table, overriding the style's heights.
            CellRange.Create(AcTable, 0, 0, AcTable.Rows.Count - 1, AcTable.Columns.Count - 1).TextHeight = textHeight
            ' Row 0 stores the list name, "PipeAndTubeList" or "HoseConnectorList", as TableType.
            DirectCast(AcTable.Rows(0), CellRange).SetCustomData("TableType", oConnectorListName)

            AcTable.GenerateLayout()

            ' The picked points are in the current UCS, so the table is transformed into world
            ' coordinates before it is added.
            AcTable.TransformBy(ed.CurrentUserCoordinateSystem)
            modelSpace.AppendEntity(AcTable)
            trans.AddNewlyCreatedDBObject(AcTable, True)
            ' The application name must be registered before xdata naming it is attached; the
            ' xdata marks the table as a connector list.
            RegisterXDataApp(dwg, trans, XDataAppName)
            Dim rb As New ResultBuffer(New TypedValue(1001, XDataAppName), _
                     New TypedValue(1040, True))
            AcTable.XData = rb

            trans.Commit()
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            trans.Abort()
        Finally
            docloc.Dispose()
            trans.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Adds the application name to the registered-application table if it is absent, so repeated
    ''' calls are harmless. The table is opened through ObjectId.GetObject, which uses the top
    ''' transaction, so oTrans must be the active transaction.
    ''' </summary>
    Friend Shared Sub RegisterXDataApp(acDocument As Document, oTrans As Transaction, AppName As String)

        Dim regAppTbl As RegAppTable = _
            DirectCast( _
                acDocument.Database.RegAppTableId.GetObject( _
                    OpenMode.ForWrite), RegAppTable)

        If Not regAppTbl.Has(AppName) Then
            Dim ragAppTblRcd As New RegAppTableRecord
            ragAppTblRcd.Name = AppName

            regAppTbl.Add(ragAppTblRcd)
            oTrans.AddNewlyCreatedDBObject(ragAppTblRcd, True)
        End If
    End Sub
    ''' <summary>
    ''' Applies the header and data cell styles to the rows that hold them, and re-applies column
    ''' alignment to the data rows next to the header: row 1 for "Above", and row 0 plus the row
    ''' before the header for "Below". Any other heading value changes nothing. AutoCAD errors are
    ''' shown in a message box, not rethrown.
    ''' </summary>
    Private Sub SetAllignmentForCell(ByRef ConnectorTable As Table, ByVal HeadingStyle As String)
        Try
            If HeadingStyle = "Above" Then
                DirectCast(ConnectorTable.Rows(0), CellRange).Style = "_HEADER"
                DirectCast(ConnectorTable.Rows(1), CellRange).Style = "_DATA"
                For iColumn = 0 To DataGridConnectorList.ColumnCount - 2
                    Dim oAlignment As Integer = 0
                    If AlignmentHashTable.Contains("Key" + DataGridConnectorList.Columns(iColumn).Name.ToUpper(resManager.GetEnCurrentCulture)) = True Then
                        oAlignment = AlignmentHashTable.Item("Key" + DataGridConnectorList.Columns(iColumn).Name.ToUpper(resManager.GetEnCurrentCulture))
                    End If
                    Select Case oAlignment
                        Case 0
                            DirectCast(ConnectorTable.Cells(1, iColumn), CellRange).Alignment = CellAlignment.MiddleLeft
                        Case 1
                            DirectCast(ConnectorTable.Cells(1, iColumn), CellRange).Alignment = CellAlignment.MiddleCenter
                        Case 2
                            DirectCast(ConnectorTable.Cells(1, iColumn), CellRange).Alignment = CellAlignment.MiddleRight
                        Case Else
                            DirectCast(ConnectorTable.Cells(1, iColumn), CellRange).Alignment = CellAlignment.MiddleLeft
                    End Select
                Next
                Exit Sub
            End If

            If HeadingStyle = "Below" Then
                DirectCast(ConnectorTable.Rows(ConnectorTable.Rows.Count - 1), CellRange).Style = "_HEADER"
                DirectCast(ConnectorTable.Rows(ConnectorTable.Rows.Count - 2), CellRange).Style = "_DATA"
                DirectCast(ConnectorTable.Rows(0), CellRange).Style = "_DATA"
                For iColumn = 0 To DataGridConnectorList.ColumnCount - 2
                    Dim oAlignment As Integer = 0
                    If AlignmentHashTable.Contains("Key" + DataGridConnectorList.Columns(iColumn).Name.ToUpper(resManager.GetEnCurrentCulture)) = True Then
                        oAlignment = AlignmentHashTable.Item("Key" + DataGridConnectorList.Columns(iColumn).Name.ToUpper(resManager.GetEnCurrentCulture))
                    End If
                    Select Case oAlignment
                        Case 0
                            DirectCast(ConnectorTable.Cells(0, iColumn), CellRange).Alignment = CellAlignment.MiddleLeft
                            DirectCast(ConnectorTable.Cells(ConnectorTable.Rows.Count - 2, iColumn), CellRange).Alignment = CellAlignment.MiddleLeft
                        Case 1
                            DirectCast(ConnectorTable.Cells(0, iColumn), CellRange).Alignment = CellAlignment.MiddleCenter
                            DirectCast(ConnectorTable.Cells(ConnectorTable.Rows.Count - 2, iColumn), CellRange).Alignment = CellAlignment.MiddleCenter
                        Case 2
                            DirectCast(ConnectorTable.Cells(0, iColumn), CellRange).Alignment = CellAlignment.MiddleRight
                            DirectCast(ConnectorTable.Cells(ConnectorTable.Rows.Count - 2, iColumn), CellRange).Alignment = CellAlignment.MiddleRight
                        Case Else
                            DirectCast(ConnectorTable.Cells(0, iColumn), CellRange).Alignment = CellAlignment.MiddleLeft
                            DirectCast(ConnectorTable.Cells(ConnectorTable.Rows.Count - 2, iColumn), CellRange).Alignment = CellAlignment.MiddleLeft
                    End Select
                Next
            End If

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, oCaption)
        End Try
    End Sub

    ''' <summary>
    ''' Sets the style's text heights from textHeight, so DrawConnectorList must set textHeight from
    ''' the format before calling this.
    ''' </summary>
    Private Sub UpdateTableStyleProperties(ByRef acTableStyle As TableStyle)
        'Set Text height for Header and Data rows
        acTableStyle.SetTextHeight(textHeight, 1)
        acTableStyle.SetTextHeight(textHeight, 2)
        acTableStyle.SetTextHeight(textHeight, 4)
    End Sub

    ''' <summary>
    ''' Margins are in drawing units: 1 for millimetre drawings and 0.04 for inch drawings, applied
    ''' alike to the data, title and header styles.
    ''' </summary>
    Private Sub updatetablecellmargin(ByRef acTableStyle As TableStyle)

        Dim TableMargin As Double = 1
        If DrawingUnit = Utility.Settings.EnumDrawingLengthUnit.kInch Then TableMargin = 0.04

        acTableStyle.SetMargin(CellMargins.Top, TableMargin, "_DATA")
        acTableStyle.SetMargin(CellMargins.Bottom, TableMargin, "_DATA")
        acTableStyle.SetMargin(CellMargins.Left, TableMargin, "_DATA")
        acTableStyle.SetMargin(CellMargins.Right, TableMargin, "_DATA")

        '
        acTableStyle.SetMargin(CellMargins.Top, TableMargin, "_TITLE")
        acTableStyle.SetMargin(CellMargins.Bottom, TableMargin, "_TITLE")
        acTableStyle.SetMargin(CellMargins.Left, TableMargin, "_TITLE")
        acTableStyle.SetMargin(CellMargins.Right, TableMargin, "_TITLE")

        '
        acTableStyle.SetMargin(CellMargins.Top, TableMargin, "_HEADER")
        acTableStyle.SetMargin(CellMargins.Bottom, TableMargin, "_HEADER")
        acTableStyle.SetMargin(CellMargins.Left, TableMargin, "_HEADER")
        acTableStyle.SetMargin(CellMargins.Right, TableMargin, "_HEADER")
    End Sub

    ''' <summary>
    ''' Used only for a newly created style. It repeats the heights and margins above and suppresses
    ''' the title row, so tables show only headers and data.
    ''' </summary>
    Private Sub SetTableStyleProperties(ByVal acTableStyle As TableStyle)


        acTableStyle.Description = resManager.GetString("StyleForHydrawConnectorList")
        acTableStyle.IsTitleSuppressed = True

        'Set Text height for Header and Data rows
        acTableStyle.SetTextHeight(textHeight, 1)
        acTableStyle.SetTextHeight(textHeight, 2)
        acTableStyle.SetTextHeight(textHeight, 4)

        Dim TableMargin As Double = 1
        If DrawingUnit = Utility.Settings.EnumDrawingLengthUnit.kInch Then TableMargin = 0.04

        '
        acTableStyle.SetMargin(CellMargins.Top, TableMargin, "_DATA")
        acTableStyle.SetMargin(CellMargins.Bottom, TableMargin, "_DATA")
        acTableStyle.SetMargin(CellMargins.Left, TableMargin, "_DATA")
        acTableStyle.SetMargin(CellMargins.Right, TableMargin, "_DATA")

        '
        acTableStyle.SetMargin(CellMargins.Top, TableMargin, "_TITLE")
        acTableStyle.SetMargin(CellMargins.Bottom, TableMargin, "_TITLE")
        acTableStyle.SetMargin(CellMargins.Left, TableMargin, "_TITLE")
        acTableStyle.SetMargin(CellMargins.Right, TableMargin, "_TITLE")

        '
        acTableStyle.SetMargin(CellMargins.Top, TableMargin, "_HEADER")
        acTableStyle.SetMargin(CellMargins.Bottom, TableMargin, "_HEADER")
        acTableStyle.SetMargin(CellMargins.Left, TableMargin, "_HEADER")
        acTableStyle.SetMargin(CellMargins.Right, TableMargin, "_HEADER")
    End Sub

    ''' <summary>
    ''' Any failure during export ends in one generic message; the save step has its own message for
    ''' save errors.
    ''' </summary>
    Private Sub ButtExporttoExcel_Click(sender As Object, e As EventArgs) Handles ButtExporttoExcel.Click
        Try
            ExporttoExcelFile()
        Catch ex As Exception
            MsgBox(resManager.GetString("ErrorOccurredWhileExportingConnectorListToExcel"), MsgBoxStyle.OkOnly, oCaption)
        End Try


    End Sub

    ''' <summary>
    ''' Fills the first sheet of a hidden Excel instance from the grid, without the hidden Name
    ''' column. It then asks for a file name and saves in the format that matches the extension.
    ''' XLApp is late bound, so setting DisplayAlerts can fail on its own without stopping the
    ''' export.
    ''' </summary>
    Public Sub ExporttoExcelFile()
        Dim XLApp As Object

        Dim XLBook As Microsoft.Office.Interop.Excel.Workbook
        Dim XLSheet As Microsoft.Office.Interop.Excel.Worksheet
        Dim Cell As Microsoft.Office.Interop.Excel.Range
        Try
            XLApp = New Microsoft.Office.Interop.Excel.Application
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, Me.Text)
            Exit Sub
        End Try

        XLApp.Visible = False

        Try
            'MS office version less than 14.0 does not support 'DisplayAlerts'. Hence ignored
            XLApp.DisplayAlerts = False
        Catch ex As Exception
            'Do Nothing
        End Try
        If XLApp.ActiveWorkbook Is Nothing Then XLApp.Workbooks.Add()

        If XLApp.ActiveWorkbook.Sheets.Count = 0 Then XLApp.ActiveWorkbook.Sheets.Add()

        XLSheet = XLApp.ActiveWorkbook.Sheets(1)

        ' Clears a fixed block of 26 columns by 1000 rows before writing.
        XLSheet.Range("A1:Z1000").Clear()
        Cell = XLSheet.Cells

        Dim row = 1
        Dim startRow As Integer
        Dim dataStartRow As Integer = row
        Dim isHeader As Boolean = True

        ' "Above" writes headers in row 1 and data from row 2. "Below" writes data from row 1 and
        ' headers just under it, so 5 rows put the headers in row 6. "NoHeader" writes only data,
        ' from row 1.
        If CurrentFormat.Heading = "Above" Then
            startRow = row
            dataStartRow = row + 1
        ElseIf CurrentFormat.Heading = "Below" Then
            startRow = row + DataGridConnectorList.Rows.Count
            dataStartRow = row
        ElseIf CurrentFormat.Heading = "NoHeader" Then
            isHeader = False
        End If
        '######Adding Table Heading######

        'Applying cell style

        For c1 = 0 To DataGridConnectorList.Columns.Count - 2

            If isHeader Then
                Cell(startRow, 1 + c1) = DataGridConnectorList.Columns(c1).HeaderText
                Cell(startRow, 1 + c1).Font.FontStyle = "Bold"
                Cell(startRow, 1 + c1).Font.Size = 10
            End If
        Next

        ' Columns A to Z get text format before the data is written, so values such as "1-2" or
        ' "007" stay text in the sheet.
        XLSheet.Range("A:Z").NumberFormat = "@"

        '######Insering data into Excelsheet######
        For r1 = 0 To DataGridConnectorList.Rows.Count - 1
            For c1 = 0 To DataGridConnectorList.Columns.Count - 2
                If Not DataGridConnectorList.Rows(r1).Cells(c1).Value Is Nothing Then
                    Cell(dataStartRow + r1, 1 + c1) = DataGridConnectorList.Rows(r1).Cells(c1).Value.ToString()
                End If
            Next

        Next

        XLSheet.Range("A1:Z" & DataGridConnectorList.Rows.Count).Columns.AutoFit()

        SaveFileDialog1.DefaultExt = ".xls;.xlsx"
        SaveFileDialog1.FileName = resManager.GetString("ConnectorList")
        SaveFileDialog1.Title = resManager.GetString("SaveConnectorList")
        SaveFileDialog1.InitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)
        SaveFileDialog1.AddExtension = True
        SaveFileDialog1.Filter = "Excel Workbook (.xlsx)|*.xlsx|Excel 97-2003 Workbook (.xls)|*.xls|Excel Macro Enabled Workbook (*.xlsm)|*.xlsm"
        Try
            ' The extension picks the file format, and an unknown extension saves in the 97-2003
            ' format. Save errors, such as the file being open elsewhere, are shown, and the
            ' export still closes Excel.
            If SaveFileDialog1.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                Dim oSelectedfiletype = Path.GetExtension(SaveFileDialog1.FileName).ToLowerInvariant()
                Dim FileFormat As Long
                Select Case oSelectedfiletype
                    Case ".xls"
                        FileFormat = Microsoft.Office.Interop.Excel.XlFileFormat.xlExcel8        'Excel 97 - 2003
                    Case ".xlsx"
                        FileFormat = Microsoft.Office.Interop.Excel.XlFileFormat.xlOpenXMLWorkbook       'Excel 2010 and above
                    Case ".xlsm"
                        FileFormat = Microsoft.Office.Interop.Excel.XlFileFormat.xlOpenXMLWorkbookMacroEnabled       'Excel 2010 and above
                    Case Else
                        FileFormat = Microsoft.Office.Interop.Excel.XlFileFormat.xlExcel8
                End Select
                XLSheet.SaveAs(SaveFileDialog1.FileName, FileFormat)
            End If
        Catch exp As Exception
            MsgBox(exp.Message + Environment.NewLine + resManager.GetString("ItMayBeOpenInAnotherApplication"), MsgBoxStyle.OkOnly, oCaption)
        End Try

        ' Quitting, dropping the references and then forcing a collection lets the runtime
        ' callable wrappers be released, so the hidden Excel process can end.
        XLApp.Quit()
        XLApp = Nothing
        XLBook = Nothing
        XLSheet = Nothing
        Cell = Nothing
        System.GC.Collect()

    End Sub


    ''' <summary>
    ''' Placement is left to the utility after the form is first shown.
    ''' </summary>
    Private Sub FHoseList_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        Utility.CUtility.GetFormLocationAsPerScreen(Me)
    End Sub

    Private Sub DataGridHoseList_Sorted(sender As Object, e As System.Windows.Forms.DataGridViewSortCompareEventArgs) Handles DataGridConnectorList.Sorted
        If e.Column.Index = 0 Then

            If IsGreaterInPosition(e.CellValue1.ToString, e.CellValue2.ToString) = True Then
                e.SortResult = 1
            ElseIf IsGreaterInPosition(e.CellValue2.ToString, e.CellValue1.ToString) = True Then
                e.SortResult = -1
            Else
                e.SortResult = 0
            End If
            e.Handled = True
        End If

    End Sub

    ''' <summary>
    ''' Natural-order test that returns True when the first string sorts after the second. Each
    ''' string is split into a text part and a number part, and a leading dot is removed from the
    ''' second part. Two numeric first parts compare as numbers; two text first parts compare
    ''' upper-cased. On a tie, the second parts compare by absolute value if both are numeric, and
    ''' upper-cased otherwise. Mixed first parts fall back to comparing the whole strings. For
    ''' example, "L10" vs "L2" tie on "L", then 10 &gt; 2 gives True.
    ''' </summary>
    Private Function IsGreaterInPosition(StringToComapre As String, StringComapreWith As String) As Boolean
        Dim FirstTextToCompare As String = String.Empty
        Dim SecondTextToCompare As String = String.Empty
        Dim FirstTextToComapreWith As String = String.Empty
        Dim SecondTextToComapreWith As String = String.Empty

        SplitToTextAndNumberPart(StringToComapre, FirstTextToCompare, SecondTextToCompare)
        SplitToTextAndNumberPart(StringComapreWith, FirstTextToComapreWith, SecondTextToComapreWith)

        If SecondTextToCompare <> "" Then
            ' For example, "A.12" splits into "A" and ".12", because ".12" parses as a number;
            ' removing the dot makes the comparison use 12 rather than 0.12.
            If SecondTextToCompare.Trim()(0) = "." Then
                SecondTextToCompare = SecondTextToCompare.Substring(1)
            End If
        End If

        If SecondTextToComapreWith <> "" Then
            If SecondTextToComapreWith.Trim()(0) = "." Then
                SecondTextToComapreWith = SecondTextToComapreWith.Substring(1)
            End If
        End If

        If IsNumeric(FirstTextToCompare) And IsNumeric(FirstTextToComapreWith) Then
            If CDbl(FirstTextToCompare) > CDbl(FirstTextToComapreWith) Then
                Return True
            ElseIf CDbl(FirstTextToCompare) < CDbl(FirstTextToComapreWith) Then
                Return False
            ElseIf CDbl(FirstTextToCompare) = CDbl(FirstTextToComapreWith) Then
                If IsNumeric(SecondTextToCompare) And IsNumeric(SecondTextToComapreWith) Then
                    ' Absolute values are compared, so "L-5" sorts after "L3" because 5 > 3.
                    If Math.Abs(CDbl(SecondTextToCompare)) > Math.Abs(CDbl(SecondTextToComapreWith)) Then
                        Return True
                    Else
                        Return False
                    End If
                Else
                    If UCase(SecondTextToCompare) > UCase(SecondTextToComapreWith) Then
                        Return True
                    Else
                        Return False
                    End If
                End If
            End If
        ElseIf Not IsNumeric(FirstTextToCompare) And Not IsNumeric(FirstTextToComapreWith) Then
            If UCase(FirstTextToCompare) > UCase(FirstTextToComapreWith) Then
                Return True
            ElseIf UCase(FirstTextToCompare) < UCase(FirstTextToComapreWith) Then
                Return False
            ElseIf UCase(FirstTextToCompare) = UCase(FirstTextToComapreWith) Then
                If IsNumeric(SecondTextToCompare) And IsNumeric(SecondTextToComapreWith) Then
                    If Math.Abs(CDbl(SecondTextToCompare)) > Math.Abs(CDbl(SecondTextToComapreWith)) Then
                        Return True
                    Else
                        Return False
                    End If
                Else
                    If UCase(SecondTextToCompare) > UCase(SecondTextToComapreWith) Then
                        Return True
                    Else
                        Return False
                    End If

                End If
            End If
        Else
            If UCase(StringToComapre) > UCase(StringComapreWith) Then
                Return True
            Else
                Return False
            End If
        End If
    End Function


    ''' <summary>
    ''' Splits a trimmed ID into a text part and a number part. A fully numeric ID goes whole into
    ''' FirstPart. An ID starting with a digit gets its longest numeric prefix as FirstPart and the
    ''' rest as SecondPart. An ID ending with a digit gets its longest numeric suffix as SecondPart
    ''' and the rest as FirstPart. Anything else goes whole into FirstPart. For example, "12a3"
    ''' gives "12" and "a3".
    ''' </summary>
    Public Sub SplitToTextAndNumberPart(ByVal TextToSplit As String, ByRef FirstPart As String, ByRef SecondPart As String)
        FirstPart = ""
        SecondPart = ""
        TextToSplit = Trim(TextToSplit)
        Dim J As Integer
        J = Len(TextToSplit)
        If IsNumeric(TextToSplit) Then
            FirstPart = TextToSplit
        Else
            Dim Char1 As String = Strings.Left(TextToSplit, 1)
            If IsNumeric(Char1) Then

                ' Every numeric length overwrites the parts, so the longest numeric prefix wins; a
                ' later, longer prefix that is not numeric does not undo it.
                For I As Integer = 1 To J
                    If IsNumeric(Strings.Left(TextToSplit, I)) Then
                        FirstPart = Strings.Left(TextToSplit, I)
                        SecondPart = Strings.Right(TextToSplit, J - I)
                    End If
                Next
            Else
                Dim Char2 As String = Strings.Right(TextToSplit, 1)
                If IsNumeric(Char2) Then
                    For I As Integer = 1 To J
                        If IsNumeric(Strings.Right(TextToSplit, I)) Then
                            SecondPart = Strings.Right(TextToSplit, I)
                            FirstPart = Strings.Left(TextToSplit, J - I)
                        End If
                    Next
                Else
                    FirstPart = TextToSplit
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Reverses the vertex order of the selected connector's polyline and of the line
    ''' FindMatchingHandle returns for it, then swaps the row's To and From cells. It uses an
    ''' open-close transaction, and any exception aborts it.
    ''' </summary>
    Private Sub ButtReverse_Click(sender As Object, e As EventArgs) Handles ButtReverse.Click
        If DataGridConnectorList.SelectedRows.Count = 0 Then Exit Sub

        Dim AcDoc As Autodesk.AutoCAD.ApplicationServices.Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Using oTr As Autodesk.AutoCAD.DatabaseServices.Transaction = _
               AcDoc.TransactionManager.StartOpenCloseTransaction()
            Dim docloc As DocumentLock = AcDoc.LockDocument(DocumentLockMode.AutoWrite, Nothing, Nothing, False)
            Try
                For j As Integer = 0 To DataGridConnectorList.SelectedRows.Count - 1
                    Dim HandleKey As String = DataGridConnectorList.SelectedRows(j).Cells("Name").Value
                    ' For example, "Key1234" becomes "KEY1234" and then "1234", the decimal handle
                    ' that GetObjectIDFromHandle expects.
                    HandleKey = HandleKey.ToUpperInvariant.Replace("KEY", "")
                    Dim ConID As ObjectId = Me.GetObjectIDFromHandle(HandleKey)
                    Dim ConLine As Polyline = oTr.GetObject(ConID, OpenMode.ForWrite)
                    Me.ReverseConnectionLine(ConLine)

                    Dim Conline2 As Polyline = ConnectionProperties.FindMatchingHandle(ConLine.ObjectId)
                    If Not Conline2.ObjectId.IsNull Then
                        Dim SelectedConnection As Polyline = oTr.GetObject(Conline2.ObjectId, OpenMode.ForWrite)
                        Me.ReverseConnectionLine(SelectedConnection)
                    End If
                    Dim obj As String
                    ' Only the grid changes here; ConnectorListTable keeps the old To and From.
                    obj = DataGridConnectorList.SelectedRows(j).Cells("To").Value
                    DataGridConnectorList.SelectedRows(j).Cells("To").Value = DataGridConnectorList.SelectedRows(j).Cells("From").Value
                    DataGridConnectorList.SelectedRows(j).Cells("From").Value = obj


                Next
                oTr.Commit()
            Catch
                oTr.Abort()
            Finally
                docloc.Dispose()
            End Try


        End Using


    End Sub

    ''' <summary>
    ''' Turns a decimal handle string into an ObjectId in the active drawing. An empty string
    ''' returns the null ObjectId. A string that CType cannot convert to Long raises an
    ''' InvalidCastException, which is not caught here.
    ''' </summary>
    Private Function GetObjectIDFromHandle(ByVal ObjectHandle As String) As ObjectId
        If ObjectHandle.Trim() = String.Empty Then
            Return Nothing
        End If
        Dim ReturnVal As Integer
        Try
            Return Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Database.GetObjectId(False, New Handle(CType(ObjectHandle, Long)), ReturnVal)
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Return Nothing
        End Try
    End Function


    ''' <summary>
    ''' Reverses the vertex order in place, with two indices moving toward each other: with 5
    ''' vertices, 0 swaps with 4 and 1 with 3, and vertex 2 stays. The polyline must be open for
    ''' write.
    ''' </summary>
    Private Sub ReverseConnectionLine(ByVal ConLine As Polyline)
        Dim EndPntIndex As Integer = ConLine.NumberOfVertices - 1
        Dim obj As Autodesk.AutoCAD.Geometry.Point2d = New Autodesk.AutoCAD.Geometry.Point2d
        obj = Nothing
        For i As Integer = 0 To EndPntIndex
            If (i < EndPntIndex) Then
                obj = ConLine.GetPoint2dAt(i)
                ConLine.SetPointAt(i, ConLine.GetPoint2dAt(EndPntIndex))
                ConLine.SetPointAt(EndPntIndex, obj)
                EndPntIndex = EndPntIndex - 1
            End If
        Next
    End Sub
    ''' <summary>
    ''' Switching radio buttons raises CheckedChanged on both of them, so LoadFormats runs twice;
    ''' the combo ends up with the formats of the newly checked list.
    ''' </summary>
    Private Sub RbtnHose_CheckedChanged(sender As Object, e As EventArgs) Handles RbtnHose.CheckedChanged
        If RbtnHose.Checked Then
            RbtnPipeTube.Checked = False
        End If
        LoadFormats()
    End Sub
    Private Sub RbtnPipeTube_CheckedChanged(sender As Object, e As EventArgs) Handles RbtnPipeTube.CheckedChanged
        If RbtnPipeTube.Checked Then
            RbtnHose.Checked = False
        End If
        LoadFormats()
    End Sub

    ''' <summary>
    ''' After confirmation, writes every edited row to the drawing. BtnUpdate then stays disabled
    ''' until another edit begins.
    ''' </summary>
    Private Sub BtnUpdate_Click(sender As Object, e As EventArgs) Handles BtnUpdate.Click
        If MsgBox(resManager.GetString("AreYouSureYouWantToUpdateTheChangesInTheDrawing"), MsgBoxStyle.Critical + MsgBoxStyle.YesNo + MsgBoxStyle.Question, oCaption) = MsgBoxResult.Yes Then
            UpdateDrawing()
            BtnUpdate.Enabled = False
        End If

    End Sub
    ''' <summary>
    ''' Marks the row and the cell with Tag 1 for UpdateDrawing and colours the cell. For a type-2
    ''' column whose units are shown in the cells, the unit is stripped so the user edits the bare
    ''' number: "210 (mm)" becomes "210".
    ''' </summary>
    Private Sub DataGridPartsList_CellBeginEdit(sender As Object, e As DataGridViewCellCancelEventArgs) Handles DataGridConnectorList.CellBeginEdit
        BtnUpdate.Enabled = True
        DataGridConnectorList.Rows(e.RowIndex).Tag = 1 'indicate row was changed
        DataGridConnectorList.Rows(e.RowIndex).Cells(e.ColumnIndex).Tag = 1 'indicate cell was changed
        DataGridConnectorList.Rows(e.RowIndex).Cells(e.ColumnIndex).Style.ForeColor = Color.BlueViolet
        If DataGridConnectorList.Rows(e.RowIndex).Cells(e.ColumnIndex).Value <> Nothing Then
            If PropDataType(DataGridConnectorList.Columns(e.ColumnIndex).Name) = 2 Then
                If Not CurrentFormat.HeaderUnit Then
                    Dim strArry() = DataGridConnectorList.Rows(e.RowIndex).Cells(e.ColumnIndex).Value.ToString.Split(" ")
                    DataGridConnectorList.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = strArry(0)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' For each row with Tag 1, reads the connector, writes each of its cells that has Tag 1 and a
    ''' non-blank value, and collects the connector's id. The line ID goes to the internal ItemID
    ''' property and its label display; design properties go to DesignData and the rest to
    ''' ModelData, each also refreshing its display text. The model system is refreshed for the
    ''' collected ids before the commit.
    ''' </summary>
    Private Sub UpdateDrawing()

        Dim AcDoc As Autodesk.AutoCAD.ApplicationServices.Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Using docloc As DocumentLock = AcDoc.LockDocument(DocumentLockMode.AutoWrite, Nothing, Nothing, False)
            Dim oTr As Transaction = AcDoc.Database.TransactionManager.StartTransaction()
            Dim Col As Integer
            Dim oConID As ObjectId
            Dim ChangedEnts As ObjectIdCollection
            ChangedEnts = New ObjectIdCollection
            Dim oInsertProperty As ObvaRia.SymbolProperty = New ObvaRia.SymbolProperty(AcDoc)
            Dim oConnectionProperty As ConnectionProperties = New ConnectionProperties(AcDoc)

            Try
                For i As Integer = 0 To DataGridConnectorList.Rows.Count - 1
                    If DataGridConnectorList.Rows(i).Tag = 1 Then
                        Dim oKeySymbolID As String = DataGridConnectorList.Rows(i).Cells("Name").Value
                        oKeySymbolID = oKeySymbolID.ToUpperInvariant.Replace("KEY", "")
                        oConID = Me.GetObjectIDFromHandle(oKeySymbolID)
                        Dim oConnection As Entity = oTr.GetObject(oConID, OpenMode.ForRead)
                        Dim oCon As HyDrawSystem.Connection = New HyDrawSystem.Connection
                        oConProperty.ReadData(oConnection, oCon)

                        ' Count - 2 leaves out the hidden Name column; the ITEMID column is also
                        ' skipped here.
                        For j As Integer = 0 To DataGridConnectorList.Columns.Count - 2
                            If Not DataGridConnectorList.Columns(j).Name.ToUpperInvariant = "ITEMID" Then
                                If DataGridConnectorList.Rows(i).Cells(j).Tag = 1 Then
                                    Col = j
                                    If Not DataGridConnectorList.Rows(i).Cells(j).Value Is Nothing Then
                                        Dim StrValue As String
                                        If Not CurrentFormat.HeaderUnit Then
                                            If PropDataType(DataGridConnectorList.Columns(j).Name) = 2 Then
                                                ' Without header units a cell reads like "210 (mm)",
                                                ' and splitting on the space keeps "210".
                                                StrValue = DataGridConnectorList.Rows(i).Cells(j).Value.ToString.Split(" ")(0)
                                            Else
                                                StrValue = CType(DataGridConnectorList.Rows(i).Cells(j).Value, String)
                                            End If
                                        Else
                                            StrValue = CType(DataGridConnectorList.Rows(i).Cells(j).Value, String)
                                        End If

                                        ' Blank values are skipped, so clearing a cell never
                                        ' erases a value in the drawing.
                                        If StrValue.Trim <> "" Then
                                            Dim oSpec As HyDrawSystem.PropertySpec = New HyDrawSystem.PropertySpec
                                            ' The LINEID column is written as ItemID with the
                                            ' display name "Label"; the ItemID branch below also
                                            ' shows its display text.
                                            If DataGridConnectorList.Columns(j).Name.ToUpperInvariant.Equals("LINEID") Then
                                                oSpec.InternalName = "ItemID"
                                                oSpec.Name = "Label"
                                            Else
                                                oSpec.InternalName = DataGridConnectorList.Columns(j).Name
                                                oSpec.Name = DataGridConnectorList.Columns(j).HeaderText
                                            End If
                                            oSpec.Value = StrValue
                                            If oCon.DesignData.PropertyExists(oSpec.InternalName) Then
                                                oSpec.DesignProperty = True
                                            End If
                                            If oSpec.DesignProperty Then
                                                oInsertProperty.UpadatePropertyValueByInternalName(oConnection, oSpec, "DesignData")
                                                oConnectionProperty.UpdateDisplayText(oConnection, oSpec.InternalName, oSpec.Value)
                                            Else
                                                If oSpec.InternalName.ToUpperInvariant.Equals("ITEMID") Then
                                                    oInsertProperty.UpadateInternalPropertyValue(oConnection, oSpec)
                                                    oConnectionProperty.ShowHideDisplayText(oConnection, oSpec, True)
                                                Else
                                                    oInsertProperty.UpadatePropertyValueByInternalName(oConnection, oSpec, "ModelData")
                                                    oConnectionProperty.UpdateDisplayText(oConnection, oSpec.InternalName, oSpec.Value)
                                                End If

                                            End If
                                        End If
                                    End If 'End checking if cell value is empty
                                End If 'End checking if cell has been modified
                            End If 'skip the item id column
                        Next 'Loop through each cell of rows

                        If Not oConID.IsNull Then
                            If Not ChangedEnts.Contains(oConID) Then ChangedEnts.Add(oConID)
                        End If

                        ' Clearing the row Tag makes a later Update skip this row until one of its
                        ' cells is edited again. Col holds the last edited column of the row.
                        DataGridConnectorList.Rows(i).Cells(Col).Tag = 0
                        DataGridConnectorList.Rows(i).Tag = 0
                    End If 'End checking if row has been modified
                Next
                HyDrawObjectsManager.UpdateActiveHyDrawSystem(ChangedEnts, True)
                oTr.Commit()
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                oTr.Abort()
            Finally
                oTr.Dispose()
            End Try
        End Using
    End Sub
    ''' <summary>
    ''' Looks up a property's data type ID by name, in design data or model data. Callers in this
    ''' class validate type 2 as a number and type 4 as yes/no. A new data interface object is
    ''' created on every call.
    ''' </summary>
    Private Function PropDataType(ByVal oHeaderText As String) As Integer
        Dim obj As TalvaBex.ConnectionLineData
        obj = New TalvaBex.ConnectionLineData

        Dim DataTypeID As Integer = 0
        'Check the datatype of the Property
        If Not obj.isDesignProperty(oHeaderText) Then
            DataTypeID = obj.GetPropertyDataTypeID(oHeaderText)
        Else
            DataTypeID = obj.GetDesignPropertyDataTypeID(oHeaderText)
        End If
        obj.Dispose()
        obj = Nothing

        Return DataTypeID
    End Function
    ''' <summary>
    ''' When units are not in the header, appends the column's unit in parentheses to the trimmed
    ''' cell value, upper-cased if the format asks; otherwise it only trims. The cell must hold a
    ''' value.
    ''' </summary>
    Public Sub AppendUnit(ByVal columnIndex As Integer, ByVal rowIndex As Integer)
        If Not CurrentFormat.HeaderUnit And (DataGridConnectorList.Columns(columnIndex).Tag <> Nothing Or DataGridConnectorList.Columns(columnIndex).Tag <> String.Empty) Then
            If CurrentFormat.UpperCase Then
                DataGridConnectorList.Rows(rowIndex).Cells(columnIndex).Value = DataGridConnectorList.Rows(rowIndex).Cells(columnIndex).Value.ToString.Trim & " (" & DataGridConnectorList.Columns(columnIndex).Tag.ToString().ToUpperInvariant & ")"
            Else
                DataGridConnectorList.Rows(rowIndex).Cells(columnIndex).Value = DataGridConnectorList.Rows(rowIndex).Cells(columnIndex).Value.ToString.Trim + " (" & DataGridConnectorList.Columns(columnIndex).Tag & ")"
            End If
        Else
            DataGridConnectorList.Rows(rowIndex).Cells(columnIndex).Value = DataGridConnectorList.Rows(rowIndex).Cells(columnIndex).Value.ToString.Trim
        End If
    End Sub

    ''' <summary>
    ''' Validates a finished edit by data type. Type 2 must parse as a number greater than zero,
    ''' except in columns whose name contains "temperature"; type 4 must be yes or no. Invalid input
    ''' is cleared to an empty string after a message.
    ''' </summary>
    Private Sub DataGridConnectorList_CellEndEdit(sender As Object, e As DataGridViewCellEventArgs) Handles DataGridConnectorList.CellEndEdit
        Dim ColName As String = DataGridConnectorList.Columns(e.ColumnIndex).Name
        If DataGridConnectorList.Rows(e.RowIndex).Cells(e.ColumnIndex).Value IsNot Nothing Then
            If DataGridConnectorList.Rows(e.RowIndex).Cells(e.ColumnIndex).Value.ToString.Trim <> String.Empty Then
                If PropDataType(ColName) = 2 Then
                    Dim rslt As Double
                    If Not IsNumeric(DataGridConnectorList.Rows(e.RowIndex).Cells(e.ColumnIndex).Value, rslt) Then
                        MsgBox(resManager.GetString("EnterNumericValue"), MsgBoxStyle.OkOnly, oCaption)
                        DataGridConnectorList.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = ""
                    Else
                        ' Only positive numbers get the unit appended, so an accepted temperature
                        ' of -20 or 0 stays without a unit suffix.
                        If rslt > 0 Then
                            AppendUnit(e.ColumnIndex, e.RowIndex)
                        Else
                            'for temp property it can be less than 0
                            If Not ColName.ToLower.Contains("temperature") Then
                                MsgBox(resManager.GetString("ValueShouldBeGreaterThanZero"), MsgBoxStyle.OkOnly, oCaption)
                                DataGridConnectorList.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = ""
                            End If
                        End If
                    End If
                ElseIf PropDataType(ColName) = 4 Then
                    If Not Me.IsBoolean(DataGridConnectorList.Rows(e.RowIndex).Cells(e.ColumnIndex).Value) Then
                        MsgBox(resManager.GetString("EnterBooleanValue"), MsgBoxStyle.OkOnly, oCaption)
                        DataGridConnectorList.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = ""
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Accepts "yes" or "no" in any case, with surrounding spaces; words like "true" are rejected.
    ''' </summary>
    Private Function IsBoolean(ByVal value As String) As Boolean
        If value = Nothing Then
            Return False
        ElseIf value.Trim().ToUpperInvariant().Equals("YES") Or value.Trim().ToUpperInvariant().Equals("NO") Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Sorts ConnectorListTable by line ID and replaces it with the sorted copy, so the row indices
    ''' used below refer to the sorted order. Keys are the upper-cased Name, then "&amp;", then the
    ''' row index, such as "KEY1234&amp;3". Rows sharing a line ID are passed as a group to
    ''' SetStartEndPntsANDFromTo, which may merge two of them into one and mark the other for
    ''' deletion.
    ''' </summary>
    Private Sub CheckJumpngRef()
        Me.ConnectorListTable.DefaultView.Sort = "LINEID ASC"
        Me.ConnectorListTable = Me.ConnectorListTable.DefaultView.ToTable
        Dim AllKeyLineIDDict = New Dictionary(Of String, String)
        Dim Duplicates() As IGrouping(Of String, KeyValuePair(Of String, String))

        For j = 0 To ConnectorListTable.Rows.Count - 1
            AllKeyLineIDDict.Add(ConnectorListTable.Rows(j)("Name").ToString.ToUpperInvariant() + "&" + j.ToString, ConnectorListTable.Rows(j)("LINEID").ToString().ToUpperInvariant())
        Next

        Duplicates = AllKeyLineIDDict.GroupBy(Function(x) x.Value).Where(Function(x) x.Count > 1).ToArray()
        Dim KeyRowIndexList As System.Collections.ArrayList = New ArrayList
        Dim RowToDelete As System.Collections.ArrayList = New ArrayList
        For k = 0 To Duplicates.Count - 1
            Dim oStr As IGrouping(Of String, KeyValuePair(Of String, String)) = Duplicates(k)
            For i = 0 To oStr.ToList.Count - 1
                KeyRowIndexList.Add(oStr.ToList()(i).Key)
            Next
            SetStartEndPntsANDFromTo(KeyRowIndexList, RowToDelete)
            KeyRowIndexList.Clear()
        Next

        ' Removals happen in ascending order, and each removal shifts later rows up by one, hence
        ' the offset: indices 3 and 7 remove row 3 and then row 6.
        RowToDelete.Sort()
        Dim startIndex As Integer = 0
        For i = 0 To RowToDelete.Count - 1
            Me.ConnectorListTable.Rows.RemoveAt(CInt(RowToDelete(i) - startIndex))
            startIndex = startIndex + 1
        Next
    End Sub

    ''' <summary>
    ''' Merges two rows sharing a line ID when their lines meet at a hose symbol or through a
    ''' jumping reference. The row of the longer line is kept, its From and To are rewritten from
    ''' the other row, and the other row's index is added to RowToDelete. Only the first two keys of
    ''' the group are used. The polylines are opened for write because one branch reverses them.
    ''' </summary>
    Private Function SetStartEndPntsANDFromTo(KeyRowIndexList As ArrayList, ByRef RowToDelete As ArrayList) As String

        Dim ConName As String = ""
        Dim AcDoc As Autodesk.AutoCAD.ApplicationServices.Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim AcTrans As Transaction = AcDoc.TransactionManager.StartTransaction()
        Dim docloc As DocumentLock = AcDoc.LockDocument(DocumentLockMode.AutoWrite, Nothing, Nothing, False)
        Try
            Dim ConID1 As ObjectId = Application.DocumentManager.MdiActiveDocument.Database.GetObjectId(False, New Handle(CType(KeyRowIndexList(0).ToString.Split("&")(0).Replace("KEY", ""), Long)), 0)
            Dim ConID2 As ObjectId = Application.DocumentManager.MdiActiveDocument.Database.GetObjectId(False, New Handle(CType(KeyRowIndexList(1).ToString.Split("&")(0).Replace("KEY", ""), Long)), 0)
            Dim ConInfo1 As HyDrawCAD_Connections.Connection = HyDrawCAD_Connections.ConnectionsManager.GetConnection(AcDoc, ConID1)
            Dim ConInfo2 As HyDrawCAD_Connections.Connection = HyDrawCAD_Connections.ConnectionsManager.GetConnection(AcDoc, ConID2)
            '************* check if they connected through hose ***************
            Dim isConnectedByHose As Boolean = False
            ' The lines count as hose-linked only when they share an end symbol and connection 1's
            ' start or end symbol is a hose.
            If (ConInfo1.StartConnectedToSymbolID = ConInfo2.EndConnectedToSymbolID Or ConInfo1.EndConnectedToSymbolID = ConInfo2.StartConnectedToSymbolID Or _
                    ConInfo1.StartConnectedToSymbolID = ConInfo2.StartConnectedToSymbolID Or ConInfo1.EndConnectedToSymbolID = ConInfo2.EndConnectedToSymbolID) Then
                Dim oSymbolPropertyObj As ObvaRia.SymbolProperty = New ObvaRia.SymbolProperty(AcDoc)
                If (ConInfo1.StartConnectedToSymbolID.ToString <> String.Empty) Then
                    isConnectedByHose = oSymbolPropertyObj.IsHose(ConInfo1.StartConnectedToSymbolID)
                End If
                If (isConnectedByHose = False) Then
                    isConnectedByHose = oSymbolPropertyObj.IsHose(ConInfo1.EndConnectedToSymbolID)
                End If
            End If
            '****************************************************************
            Dim ConLine1 As Polyline = AcTrans.GetObject(ConID1, OpenMode.ForWrite)
            Dim ConLine2 As Polyline = AcTrans.GetObject(ConID2, OpenMode.ForWrite)

            If (isConnectedByHose) Then
                If (ConLine1.Length > ConLine2.Length) Then
                    ' For example, a kept row From A To B and another row From C To D give the
                    ' kept row From B To C. An empty From leaves the kept row unchanged.
                    If Not ConnectorListTable.Rows(KeyRowIndexList(0).ToString.Split("&")(1))("FROM") = "" Then
                        ConnectorListTable.Rows(KeyRowIndexList(0).ToString.Split("&")(1))("FROM") = ConnectorListTable.Rows(KeyRowIndexList(0).ToString.Split("&")(1))("TO")
                        ConnectorListTable.Rows(KeyRowIndexList(0).ToString.Split("&")(1))("TO") = ConnectorListTable.Rows(KeyRowIndexList(1).ToString.Split("&")(1))("FROM")
                    End If
                    RowToDelete.Add(CInt(KeyRowIndexList(1).ToString.Split("&")(1)))
                Else
                    If Not ConnectorListTable.Rows(KeyRowIndexList(1).ToString.Split("&")(1))("FROM") = "" Then
                        ConnectorListTable.Rows(KeyRowIndexList(1).ToString.Split("&")(1))("FROM") = ConnectorListTable.Rows(KeyRowIndexList(1).ToString.Split("&")(1))("TO")
                        ConnectorListTable.Rows(KeyRowIndexList(1).ToString.Split("&")(1))("TO") = ConnectorListTable.Rows(KeyRowIndexList(0).ToString.Split("&")(1))("FROM")
                    End If
                    RowToDelete.Add(CInt(KeyRowIndexList(0).ToString.Split("&")(1)))
                End If
            End If

            ' If the reference lookup or the open raises an AutoCAD exception, the catch aborts
            ' the transaction. Edits already made to ConnectorListTable and RowToDelete remain,
            ' because they are not part of the transaction.
            Dim oConID As ObjectId = ConnectionsManager.GetConnectionJumpingReference(AcDoc, AcTrans, ConLine1)
            Dim JumpingReference As BlockReference = AcTrans.GetObject(oConID, OpenMode.ForRead)
            ' The name is the first value with type code 1000 in the reference's
            ' "JumpingReference" xdata. With no such xdata, ConName stays empty and no jumping
            ' merge happens.
            Dim JumpingRefId As ResultBuffer = JumpingReference.GetXDataForApplication("JumpingReference")
            If Not JumpingRefId Is Nothing Then
                Dim Cnt As Integer = 0
                For Each itp As TypedValue In JumpingRefId
                    Cnt += 1
                    If itp.TypeCode = 1000 Then
                        ConName = itp.Value.ToString
                        Exit For
                    End If
                Next
            End If

            If Not ConName = "" Then
                ' The end equal to ConName is replaced with the other row's same end. When the
                ' shorter line's row is kept and its From matches, the row is turned around
                ' instead and both polylines are reversed.
                If (ConLine1.Length > ConLine2.Length) Then
                    If ConnectorListTable.Rows(KeyRowIndexList(0).ToString.Split("&")(1))("FROM") = ConName Then
                        ConnectorListTable.Rows(KeyRowIndexList(0).ToString.Split("&")(1))("FROM") = ConnectorListTable.Rows(KeyRowIndexList(1).ToString.Split("&")(1))("FROM")
                    Else
                        ConnectorListTable.Rows(KeyRowIndexList(0).ToString.Split("&")(1))("TO") = ConnectorListTable.Rows(KeyRowIndexList(1).ToString.Split("&")(1))("TO")
                    End If
                    RowToDelete.Add(CInt(KeyRowIndexList(1).ToString.Split("&")(1)))
                Else
                    If ConnectorListTable.Rows(KeyRowIndexList(1).ToString.Split("&")(1))("FROM") = ConName Then
                        ConnectorListTable.Rows(KeyRowIndexList(1).ToString.Split("&")(1))("FROM") = ConnectorListTable.Rows(KeyRowIndexList(1).ToString.Split("&")(1))("TO")
                        ConnectorListTable.Rows(KeyRowIndexList(1).ToString.Split("&")(1))("TO") = ConnectorListTable.Rows(KeyRowIndexList(0).ToString.Split("&")(1))("FROM")
                        ReverseConnectionLine(ConLine2)
                        ReverseConnectionLine(ConLine1)
                    Else
                        ConnectorListTable.Rows(KeyRowIndexList(1).ToString.Split("&")(1))("TO") = ConnectorListTable.Rows(KeyRowIndexList(0).ToString.Split("&")(1))("TO")
                    End If
                    RowToDelete.Add(CInt(KeyRowIndexList(0).ToString.Split("&")(1)))
                End If

            End If

            AcTrans.Commit()
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            AcTrans.Abort()
        Finally
            docloc.Dispose()
            AcTrans.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Builds and returns the connector table without the dialog stages, for the list named by
    ''' Table_type; any name other than "PipeAndTubeList" selects hose. Setting the radio buttons
    ''' triggers LoadFormats, which selects the list's default format; ReadConnectorListSettings
    ''' then reads that format's name from the combo.
    ''' </summary>
    Public Function CreateConnectorListForSelectedItems(Table_type As String) As System.Data.DataTable

        If (Table_type = "PipeAndTubeList") Then
            RbtnPipeTube.Checked = True
            RbtnHose.Checked = False
        Else
            RbtnHose.Checked = True
            RbtnPipeTube.Checked = False
        End If

        Dim oSettings As Utility.Settings = New Utility.Settings

        If (oSettings Is Nothing) Then
            oSettings = Utility.CUtility.ReadData(Application.DocumentManager.MdiActiveDocument)
        End If


        If oSettings.DrawingUnit = Utility.Settings.EnumUnitType.English Then
            textHeight = oSettings.ListTextSizeIN
            DrawingUnit = Utility.Settings.EnumDrawingLengthUnit.kInch
        Else
            textHeight = oSettings.ListTextSizeMM
            DrawingUnit = Utility.Settings.EnumDrawingLengthUnit.kMm
        End If
        LoadFormats()
        ReadConnectorListSettings(oSettings)

        ReadConnectors()

        Return ConnectorListTable
    End Function
End Class

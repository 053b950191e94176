Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Data
Imports System.Drawing
Imports System.Text
Imports System.Windows.Forms
Imports System.IO
Imports System.Xml.Serialization
Imports VestLocalization
Imports HyDrawCAD2024_Utility
Imports HyDrawCAD.DataInterface
Imports HyDrawCAD2024_LicenseCheck

Partial Public Class ListsCtl
    Inherits System.Windows.Forms.UserControl

    'Load list alignment data sources 
    Private Sub LoadListAlignMentData()
        ' Each grid gets its own new combo column because a DataGridViewColumn can belong to only
        ' one DataGridView at a time. The block is repeated for every grid, with only the target
        ' grid changing.
        Dim oAlignCol As New DataGridViewComboBoxColumn
        oAlignCol.HeaderText = resManager.GetString("Alignment")
        ' DisplayStyle Nothing draws the cell without a drop-down button until it is edited, so
        ' outside editing the column reads like plain text.
        oAlignCol.DisplayStyle = DataGridViewComboBoxDisplayStyle.Nothing
        ' The items are the localized strings for the resource keys Left, Right and Center. The
        ' factory defaults fill ColAlignment from the same three keys, so a default value such as
        ' resManager.GetString("Center") is always one of these items.
        oAlignCol.Items.Add(resManager.GetString("Left"))
        oAlignCol.Items.Add(resManager.GetString("Right"))
        oAlignCol.Items.Add(resManager.GetString("Center"))
        ' Removing and then inserting at index 2 keeps the alignment column in third place. The
        ' grid must already have at least three columns, or RemoveAt throws
        ' ArgumentOutOfRangeException. Whatever column stood at index 2 before is discarded along
        ' with its settings.
        PartListDataGridColumnView.Columns.RemoveAt(2)
        PartListDataGridColumnView.Columns.Insert(2, oAlignCol)

        oAlignCol = New DataGridViewComboBoxColumn
        oAlignCol.HeaderText = resManager.GetString("Alignment")
        oAlignCol.DisplayStyle = DataGridViewComboBoxDisplayStyle.Nothing
        oAlignCol.Items.Add(resManager.GetString("Left"))
        oAlignCol.Items.Add(resManager.GetString("Right"))
        oAlignCol.Items.Add(resManager.GetString("Center"))
        PortListDataGridView.Columns.RemoveAt(2)
        PortListDataGridView.Columns.Insert(2, oAlignCol)

        oAlignCol = New DataGridViewComboBoxColumn
        oAlignCol.HeaderText = resManager.GetString("Alignment")
        oAlignCol.DisplayStyle = DataGridViewComboBoxDisplayStyle.Nothing
        oAlignCol.Items.Add(resManager.GetString("Left"))
        oAlignCol.Items.Add(resManager.GetString("Right"))
        oAlignCol.Items.Add(resManager.GetString("Center"))
        HoseAssemblyListDataGridView.Columns.RemoveAt(2)
        HoseAssemblyListDataGridView.Columns.Insert(2, oAlignCol)

        oAlignCol = New DataGridViewComboBoxColumn
        oAlignCol.HeaderText = resManager.GetString("Alignment")
        oAlignCol.DisplayStyle = DataGridViewComboBoxDisplayStyle.Nothing
        oAlignCol.Items.Add(resManager.GetString("Left"))
        oAlignCol.Items.Add(resManager.GetString("Right"))
        oAlignCol.Items.Add(resManager.GetString("Center"))
        NetListDataGridView.Columns.RemoveAt(2)
        NetListDataGridView.Columns.Insert(2, oAlignCol)

        oAlignCol = New DataGridViewComboBoxColumn
        oAlignCol.HeaderText = resManager.GetString("Alignment")
        oAlignCol.DisplayStyle = DataGridViewComboBoxDisplayStyle.Nothing
        oAlignCol.Items.Add(resManager.GetString("Left"))
        oAlignCol.Items.Add(resManager.GetString("Right"))
        oAlignCol.Items.Add(resManager.GetString("Center"))
        ActuationDataGridView.Columns.RemoveAt(2)
        ActuationDataGridView.Columns.Insert(2, oAlignCol)

        oAlignCol = New DataGridViewComboBoxColumn
        oAlignCol.HeaderText = resManager.GetString("Alignment")
        oAlignCol.DisplayStyle = DataGridViewComboBoxDisplayStyle.Nothing
        oAlignCol.Items.Add(resManager.GetString("Left"))
        oAlignCol.Items.Add(resManager.GetString("Right"))
        oAlignCol.Items.Add(resManager.GetString("Center"))
        DesignListDataGridView.Columns.RemoveAt(2)
        DesignListDataGridView.Columns.Insert(2, oAlignCol)

        oAlignCol = New DataGridViewComboBoxColumn
        oAlignCol.HeaderText = resManager.GetString("Alignment")
        oAlignCol.DisplayStyle = DataGridViewComboBoxDisplayStyle.Nothing
        oAlignCol.Items.Add(resManager.GetString("Left"))
        oAlignCol.Items.Add(resManager.GetString("Right"))
        oAlignCol.Items.Add(resManager.GetString("Center"))
        Pipe_TubeDataGridColumnView.Columns.RemoveAt(2)
        Pipe_TubeDataGridColumnView.Columns.Insert(2, oAlignCol)

        ' The hose-connector grid gets the same replacement as the others. A new list grid added
        ' to this panel needs its own block here to get the alignment drop-down.
        oAlignCol = New DataGridViewComboBoxColumn
        oAlignCol.HeaderText = resManager.GetString("Alignment")
        oAlignCol.DisplayStyle = DataGridViewComboBoxDisplayStyle.Nothing
        oAlignCol.Items.Add(resManager.GetString("Left"))
        oAlignCol.Items.Add(resManager.GetString("Right"))
        oAlignCol.Items.Add(resManager.GetString("Center"))
        HoseConnectorDataGridColumnView.Columns.RemoveAt(2)
        HoseConnectorDataGridColumnView.Columns.Insert(2, oAlignCol)
    End Sub

    'Read list settings file that store all lists settings
    Private Sub ReadListSettingsFile()
        ' Two nested Try blocks split the work. The inner one decides where the settings come
        ' from, the file or the factory defaults. The outer one covers the tree population that
        ' follows, so an exception while populating one list ends the method, and the lists after
        ' it are not populated.
        Try
            ' The serializer is created before the inner Try, so an exception while constructing
            ' it goes to the outer Catch and does not trigger the default rebuild.
            Dim DeserialObject As XmlSerializer = New XmlSerializer(GetType(ListSettings))
            Dim ListSettingsPath As String = oUtility.ListsSettingsFile
            Dim ReadText As StreamReader = Nothing

            'Load the list settings 
            Try
                ' A missing file makes the StreamReader constructor throw FileNotFoundException or
                ' DirectoryNotFoundException. Malformed XML makes Deserialize throw
                ' InvalidOperationException. Both end in the Catch below, which replaces whatever
                ' was read with factory defaults.
                ReadText = New StreamReader(ListSettingsPath)
                ListSettings = CType(DeserialObject.Deserialize(ReadText), ListSettings)
                ' If a file has no "HoseAssemblyList" entry but does have "HosesList", that
                ' entry's ListName becomes "HoseAssemblyList", the key every later lookup uses. If
                ' neither entry exists, the HoseAssemblyList lookup further down finds nothing,
                ' and the exception from its Format check goes to the outer Catch.
                If ListSettings.Lists("HoseAssemblyList") Is Nothing Then
                    If Not ListSettings.Lists("HosesList") Is Nothing Then
                        ListSettings.Lists("HosesList").ListName = "HoseAssemblyList"
                    End If
                End If
                ' On the success path the reader is closed here, before any tree population
                ' starts.
                ReadText.Close()
            Catch ex As Exception
                ' A brand-new ListSettings must be assigned first. If Deserialize threw, the field
                ' still holds its previous value, possibly Nothing, and
                ' CreateHyDrawDefaultListSettings adds every list through
                ' ListSettings.Lists.AddFormats.
                ListSettings = New ListSettings
                If ReadText IsNot Nothing Then
                    ReadText.Close()
                End If
                ' After this call all eight lists exist, each with one "HyDraw default" format. On
                ' this path, therefore, the two Is Nothing branches for pipe-and-tube and hose
                ' connectors below are never taken.
                CreateHyDrawDefaultListSettings()
            End Try

            'Load TreeView settings of the list
            If ListSettings.Lists("PartsList").Format IsNot Nothing Then
                ' A list's tree nodes are populated only when the list has a Format array. A list
                ' whose Format is Nothing is skipped.
                PopulatePartListTreeNodes()
            End If

            If ListSettings.Lists("PortsList").Format IsNot Nothing Then
                ' Ports, hose assemblies, nets, actuation and design notes follow the same Format
                ' guard. These lists are never created here, so they must come from the file or
                ' from the default rebuild.
                PopulatePortListTreeNodes()
            End If

            If ListSettings.Lists("HoseAssemblyList").Format IsNot Nothing Then
                PopulateHoseAssemblyListTreeNodes()
            End If

            If ListSettings.Lists("NetsList").Format IsNot Nothing Then
                PopulateNetListTreeNodes()
            End If

            If ListSettings.Lists("ActuationList").Format IsNot Nothing Then
                PopulateActuationListTreeNodes()
            End If

            If ListSettings.Lists("DesignNote").Format IsNot Nothing Then
                PopulateDesignNoteTreeNodes()
            End If

            ' A file that otherwise reads correctly may lack the pipe-and-tube list. In that case
            ' only its default is appended to the loaded settings, the user's other lists stay as
            ' read, and the tree is populated from the new entry.
            If ListSettings.Lists("PipeAndTubeList") Is Nothing Then
                CreatePipe_TubeHyDrawDefault()
                PopulatePipe_TubeListTreeNodes()
            Else
                ' When the list exists, its nodes are filled only if it has formats, the same rule
                ' as for the lists above.
                If ListSettings.Lists("PipeAndTubeList").Format IsNot Nothing Then
                    PopulatePipe_TubeListTreeNodes()
                End If
            End If

            ' The hose-connector list gets the same repair: its default is created when the key is
            ' missing, and its nodes are then populated.
            If ListSettings.Lists("HoseConnectorList") Is Nothing Then
                CreateHoseConnectorHyDrawDefault()
                PopulateHoseConnectorListTreeNodes()
            Else
                If ListSettings.Lists("HoseConnectorList").Format IsNot Nothing Then
                    PopulateHoseConnectorListTreeNodes()
                End If
            End If

        Catch ex As Exception
        End Try
    End Sub

    'Create the default list formats
    Private Sub CreatePipe_TubeHyDrawDefault()
        ' Appends the factory pipe-and-tube list to ListSettings.Lists, so ListSettings must
        ' already exist. The list has one format, "HyDraw default", with four columns. The method
        ' is called both by the full default rebuild and when a loaded file lacks this list.
        Dim ListFormat As New ListFormats
        Dim ListFormats As New Formats
        ' This initial Columns object is never used, because every column below starts with its
        ' own New Columns. As a result no two array slots share one object.
        Dim ListColumn As New Columns
        ' VB array declarations give the upper bound, so ListCol(3) has four slots, 0 to 3, one
        ' for each column assigned below.
        Dim ListCol(3) As Columns

        'Add Line ID column
        ListColumn = New Columns
        ' InternalName is a literal string, while Name and ColAlignment come from resManager. Only
        ' the last two therefore change with the resource language.
        ListColumn.InternalName = "LineID"
        ListColumn.Name = resManager.GetString("LineID")
        ListColumn.ColAlignment = resManager.GetString("Center")
        ListColumn.IsDesignProperty = False
        ' Each column carries parallel inch and millimetre widths. Across this list they total 1.0
        ' + 1.25 × 3 = 4.75 in and 25 + 30 × 3 = 115 mm.
        ListColumn.ColWidthIN = 1.0
        ListColumn.ColWidthMM = 25
        ListCol(0) = ListColumn
        ListColumn = Nothing

        'Add nominal size column
        ListColumn = New Columns
        ListColumn.InternalName = "NominalSize"
        ListColumn.Name = resManager.GetString("NominalSize")
        ListColumn.ColAlignment = resManager.GetString("Left")
        ListColumn.IsDesignProperty = False
        ListColumn.ColWidthIN = 1.25
        ListColumn.ColWidthMM = 30
        ListCol(1) = ListColumn
        ListColumn = Nothing

        'Add from column
        ListColumn = New Columns
        ListColumn.InternalName = "From"
        ListColumn.Name = resManager.GetString("From")
        ListColumn.ColAlignment = resManager.GetString("Left")
        ListColumn.IsDesignProperty = False
        ListColumn.ColWidthIN = 1.25
        ListColumn.ColWidthMM = 30
        ListCol(2) = ListColumn
        ListColumn = Nothing

        'Add to column
        ListColumn = New Columns
        ListColumn.InternalName = "To"
        ListColumn.Name = resManager.GetString("To")
        ListColumn.ColAlignment = resManager.GetString("Left")
        ListColumn.IsDesignProperty = False
        ListColumn.ColWidthIN = 1.25
        ListColumn.ColWidthMM = 30
        ListCol(3) = ListColumn
        ListColumn = Nothing

        'Add to HyDraw default
        ListFormats.Name = "HyDraw default"
        ' ListFormats, of type Formats, is one named format. ListFormat, of type ListFormats, is
        ' the per-list container that receives it through AddFormat. DefaultFormat has to equal
        ' the Name given to the format.
        ListFormats.Columns = ListCol
        ListFormat.AddFormat(ListFormats)
        ' Because this is the list's only format, it starts as the default. The check handler
        ' later overwrites DefaultFormat with the name of whichever format node the user checks.
        ListFormat.DefaultFormat = "HyDraw default"

        'Add default format setting
        ListFormats.HeaderUnit = True
        ListFormats.UpperCase = True
        ' Text size is given in both units, 0.1 in and 2.5 mm. StartRow and StartColumn are
        ' strings, here "1".
        ListFormats.TextSizeInch = 0.1
        ListFormats.TextSizeMM = 2.5
        ListFormats.Heading = "Above"
        ListFormats.Ascending = True
        ListFormats.TemplatePath = ""
        ListFormats.StartRow = "1"
        ListFormats.StartColumn = "1"
        ' ListName carries the key that ReadListSettingsFile and the check handler pass to
        ' Lists(...). AddFormats then appends the finished list to the settings.
        ListFormat.ListName = "PipeAndTubeList"
        ListSettings.Lists.AddFormats(ListFormat)
        ListCol = Nothing
    End Sub

    'Create the default list formats
    Private Sub CreateHoseConnectorHyDrawDefault()
        ' Builds the factory hose-connector list in the same shape as the pipe-and-tube default.
        ' The only differences are the second column, CutLength in place of NominalSize, and the
        ' list key. It is called by the full rebuild and when a loaded file lacks
        ' "HoseConnectorList".
        Dim ListFormat As New ListFormats
        Dim ListFormats As New Formats
        Dim ListColumn As New Columns
        ' The four slots, 0 to 3, hold LineID, CutLength, From and To.
        Dim ListCol(3) As Columns

        'Add Line ID column
        ListColumn = New Columns
        ListColumn.InternalName = "LineID"
        ListColumn.Name = resManager.GetString("LineID")
        ' LineID is centred and the other three columns are left-aligned, matching the
        ' pipe-and-tube default. The widths again total 4.75 in and 115 mm.
        ListColumn.ColAlignment = resManager.GetString("Center")
        ListColumn.IsDesignProperty = False
        ListColumn.ColWidthIN = 1.0
        ListColumn.ColWidthMM = 25
        ListCol(0) = ListColumn
        ListColumn = Nothing

        'Add cut length column
        ListColumn = New Columns
        ListColumn.InternalName = "CutLength"
        ListColumn.Name = resManager.GetString("CutLength")
        ListColumn.ColAlignment = resManager.GetString("Left")
        ListColumn.IsDesignProperty = False
        ListColumn.ColWidthIN = 1.25
        ListColumn.ColWidthMM = 30
        ListCol(1) = ListColumn
        ListColumn = Nothing

        'Add from column
        ListColumn = New Columns
        ListColumn.InternalName = "From"
        ListColumn.Name = resManager.GetString("From")
        ListColumn.ColAlignment = resManager.GetString("Left")
        ListColumn.IsDesignProperty = False
        ListColumn.ColWidthIN = 1.25
        ListColumn.ColWidthMM = 30
        ListCol(2) = ListColumn
        ListColumn = Nothing

        'Add to column
        ListColumn = New Columns
        ListColumn.InternalName = "To"
        ListColumn.Name = resManager.GetString("To")
        ListColumn.ColAlignment = resManager.GetString("Left")
        ListColumn.IsDesignProperty = False
        ListColumn.ColWidthIN = 1.25
        ListColumn.ColWidthMM = 30
        ListCol(3) = ListColumn
        ListColumn = Nothing

        'Add to HyDraw default
        ListFormats.Name = "HyDraw default"
        ListFormats.Columns = ListCol
        ListFormat.AddFormat(ListFormats)
        ListFormat.DefaultFormat = "HyDraw default"

        'Add default format setting
        ListFormats.HeaderUnit = True
        ListFormats.UpperCase = True
        ListFormats.TextSizeInch = 0.1
        ListFormats.TextSizeMM = 2.5
        ListFormats.Heading = "Above"
        ListFormats.Ascending = True
        ListFormats.TemplatePath = ""
        ListFormats.StartRow = "1"
        ListFormats.StartColumn = "1"
        ' The key must be exactly "HoseConnectorList", the name used by the missing-list check in
        ' ReadListSettingsFile and by the tree handler.
        ListFormat.ListName = "HoseConnectorList"
        ListSettings.Lists.AddFormats(ListFormat)
        ListCol = Nothing
    End Sub

    'Create the default list formats
    Private Sub CreateHyDrawDefaultListSettings()
        ' Builds every list from scratch into ListSettings, which the caller must have just
        ' created. Six lists are assembled inline, and then the pipe-and-tube and hose-connector
        ' builders append the last two. Each list gets its own new container, its own Formats
        ' object and its own column array.
        Dim ListFormat As New ListFormats
        Dim ListFormats As New Formats
        ' This variable is reused for every column of every list. It is cleared after each slot is
        ' filled and created anew before the next column.
        Dim ListColumn As Columns

        '<---PartsList Start--->
        'Add item ID column
        Dim PartsListCol(4) As Columns
        ' PartsListCol(4) has five slots, 0 to 4, for ItemID, Quantity, ModelCode, Description and
        ' Manufacturer.
        ListColumn = New Columns
        ListColumn.InternalName = "ItemID"
        ListColumn.Name = resManager.GetString("ItemID")
        ListColumn.ColAlignment = resManager.GetString("Left")
        ListColumn.IsDesignProperty = False
        ' The parts widths sum to 1.0 + 0.75 + 1.5 + 2 + 2 = 7.25 in and 25 + 20 + 40 + 50 + 45 =
        ' 180 mm.
        ListColumn.ColWidthIN = 1.0
        ListColumn.ColWidthMM = 25
        PartsListCol(0) = ListColumn
        ListColumn = Nothing

        'Add quantity column
        ListColumn = New Columns
        ListColumn.InternalName = "Quantity"
        ListColumn.Name = resManager.GetString("Quantity")
        ListColumn.ColAlignment = resManager.GetString("Left")
        ListColumn.IsDesignProperty = False
        ListColumn.ColWidthIN = 0.75
        ListColumn.ColWidthMM = 20
        PartsListCol(1) = ListColumn
        ListColumn = Nothing

        'Add model code column
        ListColumn = New Columns
        ListColumn.InternalName = "ModelCode"
        ListColumn.Name = resManager.GetString("ModelCode")
        ListColumn.ColAlignment = resManager.GetString("Left")
        ListColumn.IsDesignProperty = False
        ListColumn.ColWidthIN = 1.5
        ListColumn.ColWidthMM = 40
        PartsListCol(2) = ListColumn
        ListColumn = Nothing

        'Add description column
        ListColumn = New Columns
        ListColumn.InternalName = "Description"
        ListColumn.Name = resManager.GetString("Description")
        ListColumn.ColAlignment = resManager.GetString("Left")
        ListColumn.IsDesignProperty = False
        ListColumn.ColWidthIN = 2
        ListColumn.ColWidthMM = 50
        PartsListCol(3) = ListColumn
        ListColumn = Nothing

        'Add manufacturer column
        ListColumn = New Columns
        ListColumn.InternalName = "Manufacturer"
        ListColumn.Name = resManager.GetString("Manufacturer")
        ' Manufacturer is the only centred column in the parts default.
        ListColumn.ColAlignment = resManager.GetString("Center")
        ListColumn.IsDesignProperty = False
        ListColumn.ColWidthIN = 2
        ListColumn.ColWidthMM = 45
        PartsListCol(4) = ListColumn
        ListColumn = Nothing

        'Add to HyDraw default
        ListFormats.Name = "HyDraw default"
        ' These format-level defaults repeat for every list: header with units, upper-case text,
        ' 0.1 in or 2.5 mm text, heading above, ascending order, no template, and start row and
        ' column "1".
        ListFormats.HeaderUnit = True
        ListFormats.UpperCase = True
        ListFormats.TextSizeInch = 0.1
        ListFormats.TextSizeMM = 2.5
        ListFormats.Heading = "Above"
        ListFormats.Ascending = True
        ListFormats.TemplatePath = ""
        ListFormats.StartRow = "1"
        ListFormats.StartColumn = "1"
        ListFormats.Columns = PartsListCol
        ListFormat.AddFormat(ListFormats)
        ListFormat.DefaultFormat = "HyDraw default"
        ' "PartsList" must match the key used by the Format checks in ReadListSettingsFile and the
        ' name of the "PartsList" tree node.
        ListFormat.ListName = "PartsList"
        ListSettings.Lists.AddFormats(ListFormat)
        PartsListCol = Nothing

        '<---PortsList Start--->
        'Add item ID column
        Dim PortsListCol(3) As Columns
        ' New container and format objects are created so that the ports list is built separately
        ' from the parts-list objects already passed to AddFormats.
        ListFormat = New ListFormats
        ListFormats = New Formats

        ' PortsListCol(3) holds four columns. Their widths total 1.0 + 1.25 + 2.0 + 1.25 = 5.5 in
        ' and 25 + 30 + 50 + 30 = 135 mm.
        ListColumn = New Columns
        ListColumn.InternalName = "ItemID"
        ListColumn.Name = resManager.GetString("ItemID")
        ListColumn.ColAlignment = resManager.GetString("Center")
        ListColumn.IsDesignProperty = False
        ListColumn.ColWidthIN = 1.0
        ListColumn.ColWidthMM = 25
        PortsListCol(0) = ListColumn
        ListColumn = Nothing

        'Add port type column
        ListColumn = New Columns
        ListColumn.InternalName = "PortType"
        ListColumn.Name = resManager.GetString("PortType")
        ListColumn.ColAlignment = resManager.GetString("Left")
        ListColumn.IsDesignProperty = False
        ListColumn.ColWidthIN = 1.25
        ListColumn.ColWidthMM = 30
        PortsListCol(1) = ListColumn
        ListColumn = Nothing

        'Add description column
        ListColumn = New Columns
        ListColumn.InternalName = "Description"
        ListColumn.Name = resManager.GetString("Description")
        ListColumn.ColAlignment = resManager.GetString("Left")
        ListColumn.IsDesignProperty = False
        ListColumn.ColWidthIN = 2.0
        ListColumn.ColWidthMM = 50
        PortsListCol(2) = ListColumn
        ListColumn = Nothing

        'Add port size column
        ListColumn = New Columns
        ListColumn.InternalName = "PortSize"
        ListColumn.Name = resManager.GetString("PortSize")
        ListColumn.ColAlignment = resManager.GetString("Left")
        ListColumn.IsDesignProperty = False
        ListColumn.ColWidthIN = 1.25
        ListColumn.ColWidthMM = 30
        PortsListCol(3) = ListColumn
        ListColumn = Nothing

        'Add to HyDraw default
        ListFormats.Name = "HyDraw default"
        ListFormats.HeaderUnit = True
        ListFormats.UpperCase = True
        ListFormats.TextSizeInch = 0.1
        ListFormats.TextSizeMM = 2.5
        ListFormats.Heading = "Above"
        ListFormats.Ascending = True
        ListFormats.TemplatePath = ""
        ListFormats.StartRow = "1"
        ListFormats.StartColumn = "1"
        ListFormats.Columns = PortsListCol
        ListFormat.AddFormat(ListFormats)
        ListFormat.DefaultFormat = "HyDraw default"
        ListFormat.ListName = "PortsList"
        ListSettings.Lists.AddFormats(ListFormat)
        PortsListCol = Nothing

        '<---HosesList Start--->
        'Add hose ID column
        Dim HoseListCol(2) As Columns
        ListFormat = New ListFormats
        ListFormats = New Formats

        ' The hose-assembly list has three columns in HoseListCol(2): HoseID, Quantity and
        ' Description. Their widths total 1.0 + 0.75 + 2.0 = 3.75 in and 25 + 20 + 50 = 95 mm.
        ListColumn = New Columns
        ListColumn.InternalName = "HoseID"
        ListColumn.Name = resManager.GetString("HoseID")
        ListColumn.ColAlignment = resManager.GetString("Center")
        ListColumn.IsDesignProperty = False
        ListColumn.ColWidthIN = 1.0
        ListColumn.ColWidthMM = 25
        HoseListCol(0) = ListColumn
        ListColumn = Nothing

        'Add quantity column
        ListColumn = New Columns
        ListColumn.InternalName = "Quantity"
        ListColumn.Name = resManager.GetString("Quantity")
        ListColumn.ColAlignment = resManager.GetString("Left")
        ListColumn.IsDesignProperty = False
        ListColumn.ColWidthIN = 0.75
        ListColumn.ColWidthMM = 20
        HoseListCol(1) = ListColumn
        ListColumn = Nothing

        'Add description column
        ListColumn = New Columns
        ListColumn.InternalName = "Description"
        ListColumn.Name = resManager.GetString("Description")
        ListColumn.ColAlignment = resManager.GetString("Left")
        ListColumn.IsDesignProperty = False
        ListColumn.ColWidthIN = 2.0
        ListColumn.ColWidthMM = 50
        HoseListCol(2) = ListColumn
        ListColumn = Nothing

        'Add to HyDraw default
        ListFormats.Name = "HyDraw default"
        ListFormats.HeaderUnit = True
        ListFormats.UpperCase = True
        ListFormats.TextSizeInch = 0.1
        ListFormats.TextSizeMM = 2.5
        ListFormats.Heading = "Above"
        ListFormats.Ascending = True
        ListFormats.TemplatePath = ""
        ' Unlike the other defaults, the hose-assembly format leaves StartRow and StartColumn as
        ' empty strings instead of "1".
        ListFormats.StartRow = ""
        ListFormats.StartColumn = ""
        ListFormats.Columns = HoseListCol
        ListFormat.AddFormat(ListFormats)
        ListFormat.DefaultFormat = "HyDraw default"
        ' The list is stored directly under "HoseAssemblyList", so rebuilt settings never need the
        ' HosesList rename that ReadListSettingsFile applies to loaded files.
        ListFormat.ListName = "HoseAssemblyList"
        ListSettings.Lists.AddFormats(ListFormat)
        HoseListCol = Nothing


        '<---NetList Start--->
        'Add net name column
        Dim NetListCol(2) As Columns
        ListFormat = New ListFormats
        ListFormats = New Formats

        ' The net list holds NetName, NetList and NetPressure in NetListCol(2). Their widths total
        ' 1.0 + 2.0 + 1.6 = 4.6 in and 25 + 50 + 40 = 115 mm.
        ListColumn = New Columns
        ListColumn.InternalName = "NetName"
        ListColumn.Name = resManager.GetString("NetName")
        ListColumn.ColAlignment = resManager.GetString("Left")
        ListColumn.IsDesignProperty = False
        ListColumn.ColWidthIN = 1.0
        ListColumn.ColWidthMM = 25
        NetListCol(0) = ListColumn
        ListColumn = Nothing

        'Add net list column
        ListColumn = New Columns
        ListColumn.InternalName = "NetList"
        ListColumn.Name = resManager.GetString("NetList")
        ListColumn.ColAlignment = resManager.GetString("Left")
        ListColumn.IsDesignProperty = False
        ListColumn.ColWidthIN = 2.0
        ListColumn.ColWidthMM = 50
        NetListCol(1) = ListColumn
        ListColumn = Nothing

        'Add net pressure column
        ListColumn = New Columns
        ListColumn.InternalName = "NetPressure"
        ListColumn.Name = resManager.GetString("NetPressure")
        ListColumn.ColAlignment = resManager.GetString("Left")
        ListColumn.IsDesignProperty = False
        ListColumn.ColWidthIN = 1.6
        ListColumn.ColWidthMM = 40
        NetListCol(2) = ListColumn
        ListColumn = Nothing

        'Add to HyDraw default
        ListFormats.Name = "HyDraw default"
        ListFormats.HeaderUnit = True
        ListFormats.UpperCase = True
        ListFormats.TextSizeInch = 0.1
        ListFormats.TextSizeMM = 2.5
        ListFormats.Heading = "Above"
        ListFormats.Ascending = True
        ListFormats.TemplatePath = ""
        ListFormats.StartRow = "1"
        ListFormats.StartColumn = "1"
        ListFormats.Columns = NetListCol
        ListFormat.AddFormat(ListFormats)
        ListFormat.DefaultFormat = "HyDraw default"
        ListFormat.ListName = "NetsList"
        ListSettings.Lists.AddFormats(ListFormat)
        NetListCol = Nothing

        '<---ActuationList Start--->
        'Add solenoid ID column
        Dim ActuationListCol(1) As Columns
        ListFormat = New ListFormats
        ListFormats = New Formats

        ' The actuation list has two columns, SolenoidID and Function, in ActuationListCol(1),
        ' totalling 2.25 in and 55 mm.
        ListColumn = New Columns
        ListColumn.InternalName = "SolenoidID"
        ListColumn.Name = resManager.GetString("SolenoidID")
        ListColumn.ColAlignment = resManager.GetString("Left")
        ListColumn.IsDesignProperty = False
        ListColumn.ColWidthIN = 1.0
        ListColumn.ColWidthMM = 25
        ActuationListCol(0) = ListColumn
        ListColumn = Nothing

        'Add function column
        ListColumn = New Columns
        ListColumn.InternalName = "Function"
        ListColumn.Name = resManager.GetString("Function")
        ListColumn.ColAlignment = resManager.GetString("Left")
        ListColumn.IsDesignProperty = False
        ListColumn.ColWidthIN = 1.25
        ListColumn.ColWidthMM = 30
        ActuationListCol(1) = ListColumn
        ListColumn = Nothing

        'Add to HyDraw default
        ListFormats.Name = "HyDraw default"
        ListFormats.HeaderUnit = True
        ListFormats.UpperCase = True
        ListFormats.TextSizeInch = 0.1
        ListFormats.TextSizeMM = 2.5
        ListFormats.Heading = "Above"
        ListFormats.Ascending = True
        ListFormats.TemplatePath = ""
        ListFormats.StartRow = "1"
        ListFormats.StartColumn = "1"
        ListFormats.Columns = ActuationListCol
        ListFormat.AddFormat(ListFormats)
        ListFormat.DefaultFormat = "HyDraw default"
        ListFormat.ListName = "ActuationList"
        ListSettings.Lists.AddFormats(ListFormat)
        ActuationListCol = Nothing

        '<---DesignNoteList Start--->
        'Add item ID column
        Dim DesignListCol(1) As Columns
        ListFormat = New ListFormats
        ListFormats = New Formats

        ' The design-note list holds ItemID and DesignNote in DesignListCol(1). Its key is
        ' "DesignNote", without a "List" suffix, and the tree node and all lookups use that same
        ' spelling.
        ListColumn = New Columns
        ListColumn.InternalName = "ItemID"
        ListColumn.Name = resManager.GetString("ItemID")
        ListColumn.ColAlignment = resManager.GetString("Left")
        ListColumn.IsDesignProperty = False
        ListColumn.ColWidthIN = 1.0
        ListColumn.ColWidthMM = 25
        DesignListCol(0) = ListColumn
        ListColumn = Nothing

        'Add design note column
        ListColumn = New Columns
        ListColumn.InternalName = "DesignNote"
        ListColumn.Name = resManager.GetString("DesignNote")
        ListColumn.ColAlignment = resManager.GetString("Left")
        ListColumn.IsDesignProperty = False
        ListColumn.ColWidthIN = 1.25
        ListColumn.ColWidthMM = 30
        DesignListCol(1) = ListColumn
        ListColumn = Nothing

        'Add to HyDraw default
        ListFormats.Name = "HyDraw default"
        ListFormats.Columns = DesignListCol
        ListFormat.AddFormat(ListFormats)
        ListFormat.DefaultFormat = "HyDraw default"
        ListFormats.HeaderUnit = True
        ListFormats.UpperCase = True
        ListFormats.TextSizeInch = 0.1
        ListFormats.TextSizeMM = 2.5
        ListFormats.Heading = "Above"
        ListFormats.Ascending = True
        ListFormats.TemplatePath = ""
        ListFormats.StartRow = "1"
        ListFormats.StartColumn = "1"
        ListFormat.ListName = "DesignNote"
        ListSettings.Lists.AddFormats(ListFormat)
        DesignListCol = Nothing

        '<---Pipe and Tube List Start--->
        CreatePipe_TubeHyDrawDefault()

        '<---Hose Connector List Start--->
        CreateHoseConnectorHyDrawDefault()
    End Sub

    ''' <summary>
    ''' Reacts when a child node under one of the eight list nodes is checked. It makes that list's
    ''' children behave like radio buttons and shows the chosen format through the list's own
    ''' Populate...SettingsValues method. It then records the chosen format's name as that list's
    ''' DefaultFormat.
    ''' </summary>
    Private Sub TreeView1_AfterCheck(sender As Object, e As System.Windows.Forms.TreeViewEventArgs) Handles TreeViewListsNode.AfterCheck
        ' Unchecking the siblings below raises AfterCheck again for each of them. Those nested
        ' calls see Checked = False and fall straight through, which keeps the handler from
        ' recursing without end.
        If e.Node.Checked AndAlso e.Node.Parent IsNot Nothing Then
            If e.Node.Parent.Name = "PartsList" Then
                ' Every sibling except the checked node is cleared, comparing by node Name. If two
                ' siblings shared a Name, both would stay checked and the loop at the end would
                ' use the later one's index.
                For i = 0 To TreeViewListsNode.Nodes("PartsList").Nodes.Count - 1
                    If e.Node.Checked Then
                        If Not TreeViewListsNode.Nodes("PartsList").Nodes(i).Name = e.Node.Name Then
                            TreeViewListsNode.Nodes("PartsList").Nodes(i).Checked = False
                        End If
                    End If
                Next
                ' e.Node.Index is the node's position among its siblings, and it serves directly
                ' as the format index.
                PopulatePartsListSettingsValues(e.Node.Index)

                ' After the clearing loop only the clicked node is checked, so this finds its
                ' index i and copies Format(i).Name into DefaultFormat. For example, with three
                ' formats and the second node checked, i = 1 and DefaultFormat becomes
                ' Format(1).Name.
                For i = 0 To TreeViewListsNode.Nodes("PartsList").Nodes.Count - 1
                    If TreeViewListsNode.Nodes("PartsList").Nodes(i).Checked Then
                        ListSettings.Lists("PartsList").DefaultFormat = ListSettings.Lists("PartsList").Format(i).Name
                    End If
                Next
            ElseIf e.Node.Parent.Name = "PortsList" Then
                ' The ports list is handled exactly like the parts list, through its own Populate
                ' method and the "PortsList" key. The next four branches repeat the pattern for
                ' their own lists.
                For i = 0 To TreeViewListsNode.Nodes("PortsList").Nodes.Count - 1
                    If e.Node.Checked Then
                        If Not TreeViewListsNode.Nodes("PortsList").Nodes(i).Name = e.Node.Name Then
                            TreeViewListsNode.Nodes("PortsList").Nodes(i).Checked = False
                        End If
                    End If
                Next
                PopulatePortsListSettingsValues(e.Node.Index)

                For i = 0 To TreeViewListsNode.Nodes("PortsList").Nodes.Count - 1
                    If TreeViewListsNode.Nodes("PortsList").Nodes(i).Checked Then
                        ListSettings.Lists("PortsList").DefaultFormat = ListSettings.Lists("PortsList").Format(i).Name
                    End If
                Next
            ElseIf e.Node.Parent.Name = "HoseAssemblyList" Then
                For i = 0 To TreeViewListsNode.Nodes("HoseAssemblyList").Nodes.Count - 1
                    If e.Node.Checked Then
                        If Not TreeViewListsNode.Nodes("HoseAssemblyList").Nodes(i).Name = e.Node.Name Then
                            TreeViewListsNode.Nodes("HoseAssemblyList").Nodes(i).Checked = False
                        End If
                    End If
                Next
                PopulateHoseAssemblyListSettingsValues(e.Node.Index)

                For i = 0 To TreeViewListsNode.Nodes("HoseAssemblyList").Nodes.Count - 1
                    If TreeViewListsNode.Nodes("HoseAssemblyList").Nodes(i).Checked Then
                        ListSettings.Lists("HoseAssemblyList").DefaultFormat = ListSettings.Lists("HoseAssemblyList").Format(i).Name
                    End If
                Next
            ElseIf e.Node.Parent.Name = "NetsList" Then
                For i = 0 To TreeViewListsNode.Nodes("NetsList").Nodes.Count - 1
                    If e.Node.Checked Then
                        If Not TreeViewListsNode.Nodes("NetsList").Nodes(i).Name = e.Node.Name Then
                            TreeViewListsNode.Nodes("NetsList").Nodes(i).Checked = False
                        End If
                    End If
                Next
                PopulateNetsListSettingsValues(e.Node.Index)

                For i = 0 To TreeViewListsNode.Nodes("NetsList").Nodes.Count - 1
                    If TreeViewListsNode.Nodes("NetsList").Nodes(i).Checked Then
                        ListSettings.Lists("NetsList").DefaultFormat = ListSettings.Lists("NetsList").Format(i).Name
                    End If
                Next
            ElseIf e.Node.Parent.Name = "ActuationList" Then
                For i = 0 To TreeViewListsNode.Nodes("ActuationList").Nodes.Count - 1
                    If e.Node.Checked Then
                        If Not TreeViewListsNode.Nodes("ActuationList").Nodes(i).Name = e.Node.Name Then
                            TreeViewListsNode.Nodes("ActuationList").Nodes(i).Checked = False
                        End If
                    End If
                Next
                PopulateActuationListSettingsValues(e.Node.Index)

                For i = 0 To TreeViewListsNode.Nodes("ActuationList").Nodes.Count - 1
                    If TreeViewListsNode.Nodes("ActuationList").Nodes(i).Checked Then
                        ListSettings.Lists("ActuationList").DefaultFormat = ListSettings.Lists("ActuationList").Format(i).Name
                    End If
                Next
            ElseIf e.Node.Parent.Name = "DesignNote" Then
                For i = 0 To TreeViewListsNode.Nodes("DesignNote").Nodes.Count - 1
                    If e.Node.Checked Then
                        If Not TreeViewListsNode.Nodes("DesignNote").Nodes(i).Name = e.Node.Name Then
                            TreeViewListsNode.Nodes("DesignNote").Nodes(i).Checked = False
                        End If
                    End If
                Next
                PopulateDesignsListSettingsValues(e.Node.Index)

                For i = 0 To TreeViewListsNode.Nodes("DesignNote").Nodes.Count - 1
                    If TreeViewListsNode.Nodes("DesignNote").Nodes(i).Checked Then
                        ListSettings.Lists("DesignNote").DefaultFormat = ListSettings.Lists("DesignNote").Format(i).Name
                    End If
                Next
            ElseIf e.Node.Parent.Name = "PipeAndTubeList" Then
                ' Pipe-and-tube nodes are reached through the "ConnectorList" node, because that
                ' node, not the tree root, holds their parent. The branch test still compares the
                ' immediate parent's Name, "PipeAndTubeList".
                For i = 0 To TreeViewListsNode.Nodes("ConnectorList").Nodes("PipeAndTubeList").Nodes.Count - 1
                    If e.Node.Checked Then
                        If Not TreeViewListsNode.Nodes("ConnectorList").Nodes("PipeAndTubeList").Nodes(i).Name = e.Node.Name Then
                            TreeViewListsNode.Nodes("ConnectorList").Nodes("PipeAndTubeList").Nodes(i).Checked = False
                        End If
                    End If
                Next
                PopulatePipe_TubeListSettingsValues(e.Node.Index)

                For i = 0 To TreeViewListsNode.Nodes("ConnectorList").Nodes("PipeAndTubeList").Nodes.Count - 1
                    If TreeViewListsNode.Nodes("ConnectorList").Nodes("PipeAndTubeList").Nodes(i).Checked Then
                        ' This writes DefaultFormat on the "PipeAndTubeList" entry, which exists
                        ' once ReadListSettingsFile has run, because that method creates the entry
                        ' when the file lacks it.
                        ListSettings.Lists("PipeAndTubeList").DefaultFormat = ListSettings.Lists("PipeAndTubeList").Format(i).Name
                    End If
                Next
            ElseIf e.Node.Parent.Name = "HoseConnectorList" Then
                ' Hose-connector nodes also sit under "ConnectorList" and get the same sibling
                ' clearing, value display and DefaultFormat update.
                For i = 0 To TreeViewListsNode.Nodes("ConnectorList").Nodes("HoseConnectorList").Nodes.Count - 1
                    If e.Node.Checked Then
                        If Not TreeViewListsNode.Nodes("ConnectorList").Nodes("HoseConnectorList").Nodes(i).Name = e.Node.Name Then
                            TreeViewListsNode.Nodes("ConnectorList").Nodes("HoseConnectorList").Nodes(i).Checked = False
                        End If
                    End If
                Next
                PopulateHoseConnectorListSettingsValues(e.Node.Index)

                For i = 0 To TreeViewListsNode.Nodes("ConnectorList").Nodes("HoseConnectorList").Nodes.Count - 1
                    If TreeViewListsNode.Nodes("ConnectorList").Nodes("HoseConnectorList").Nodes(i).Checked Then
                        ' Only the settings object in memory changes here, and nothing in this
                        ' handler writes the XML file.
                        ListSettings.Lists("HoseConnectorList").DefaultFormat = ListSettings.Lists("HoseConnectorList").Format(i).Name
                    End If
                Next
            End If
        End If
    End Sub

End Class

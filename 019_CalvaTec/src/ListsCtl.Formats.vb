Imports HyDrawCAD2024_Utility
Imports VestLocalization

Partial Public Class ListsCtl
    Inherits System.Windows.Forms.UserControl

    'Add a new format
    Private Sub AddNewFormat(ByVal oParentName As String, ByVal FormatName As String)
        ' Rejects a name already used in the same list. The comparison ignores case and trims the
        ' existing node text, so with "Std" present, typing "STD" shows the message and returns
        ' before anything is built. The two connector lists are looked up one level down, under
        ' "ConnectorList".
        If oParentName = "PipeAndTubeList" Or oParentName = "HoseConnectorList" Then
            For i As Integer = 0 To TreeViewListsNode.Nodes("ConnectorList").Nodes(oParentName).Nodes.Count - 1
                If TreeViewListsNode.Nodes("ConnectorList").Nodes(oParentName).Nodes(i).Text.ToUpperInvariant.Trim = FormatName.ToUpperInvariant Then
                    MsgBox(resManager.GetString("FormatNameAlreadyExistsEnterADifferentName"), MsgBoxStyle.OkOnly, msgCaption)
                    Return
                End If
            Next
        Else
            ' Other lists are direct children of the tree root and are found by their list name.
            For i As Integer = 0 To TreeViewListsNode.Nodes(oParentName).Nodes.Count - 1
                If TreeViewListsNode.Nodes(oParentName).Nodes(i).Text.ToUpperInvariant.Trim = FormatName.ToUpperInvariant Then
                    MsgBox(resManager.GetString("FormatNameAlreadyExistsEnterADifferentName"), MsgBoxStyle.OkOnly, msgCaption)
                    Return
                End If
            Next
        End If

        ' The unit chosen here sets the default width of every column below: 1 for inch, 25 for
        ' millimetres.
        Dim oCurrentListMode As Settings.EnumUnitType
        If oMetric = False Then
            oCurrentListMode = Settings.EnumUnitType.Inch
        Else
            oCurrentListMode = Settings.EnumUnitType.MM
        End If

        ' A new Formats and its first Columns are created up front; each branch fills that first
        ' column, then creates a new Columns for each further one.
        Dim oFormat As Formats
        oFormat = New Formats
        Dim oColumn As Columns
        oColumn = New Columns
        'Add new Formats on basis of their Parent Node selection
        If oParentName = "PartsList" Then
            ' An upper bound of 1 gives two slots: ItemID at index 0 and Quantity at index 1.
            ' Headings come from the resource manager under the column's key, while InternalName
            ' stays a fixed key.
            Dim oColumnArray(1) As Columns
            oColumn.InternalName = "ItemID"
            oColumn.Name = resManager.GetString("ItemID")
            ' Alignment comes from the localized "Left" resource rather than a literal, as it does
            ' for every column here.
            oColumn.ColAlignment = resManager.GetString("Left")
            If oCurrentListMode = Settings.EnumUnitType.Inch Then
                ' SetWidthInCurrentUnit receives the unit along with the value, so 1 is taken as
                ' inches and 25 as millimetres.
                oColumn.SetWidthInCurrentUnit(oCurrentListMode, 1)
            Else
                oColumn.SetWidthInCurrentUnit(oCurrentListMode, 25)
            End If
            ' No default column is flagged as a design property.
            oColumn.IsDesignProperty = False
            oColumnArray.SetValue(oColumn, 0)

            oColumn = New Columns
            oColumn.InternalName = "Quantity"
            oColumn.Name = resManager.GetString("Quantity")
            oColumn.ColAlignment = resManager.GetString("Left")
            If oCurrentListMode = Settings.EnumUnitType.Inch Then
                oColumn.SetWidthInCurrentUnit(oCurrentListMode, 1)
            Else
                oColumn.SetWidthInCurrentUnit(oCurrentListMode, 25)
            End If
            oColumn.IsDesignProperty = False
            oColumnArray.SetValue(oColumn, 1)
            oFormat.Columns = oColumnArray
            oColumn = Nothing
        ElseIf oParentName = "PortsList" Then
            ' Ports list: two columns, ItemID and PortType.
            Dim oColumnArray(1) As Columns
            oColumn.InternalName = "ItemID"
            oColumn.Name = resManager.GetString("ItemID")
            oColumn.ColAlignment = resManager.GetString("Left")

            If oCurrentListMode = Settings.EnumUnitType.Inch Then
                oColumn.SetWidthInCurrentUnit(oCurrentListMode, 1)
            Else
                oColumn.SetWidthInCurrentUnit(oCurrentListMode, 25)
            End If
            oColumn.IsDesignProperty = False
            oColumnArray.SetValue(oColumn, 0)

            oColumn = New Columns
            oColumn.InternalName = "PortType"
            oColumn.Name = resManager.GetString("PortType")
            oColumn.ColAlignment = resManager.GetString("Left")
            If oCurrentListMode = Settings.EnumUnitType.Inch Then
                oColumn.SetWidthInCurrentUnit(oCurrentListMode, 1)
            Else
                oColumn.SetWidthInCurrentUnit(oCurrentListMode, 25)
            End If
            oColumn.IsDesignProperty = False
            oColumnArray.SetValue(oColumn, 1)
            oFormat.Columns = oColumnArray
            oColumn = Nothing
        ElseIf oParentName = "HoseAssemblyList" Then
            ' Hose assembly list: two columns, HoseID and Quantity.
            Dim oColumnArray(1) As Columns
            oColumn.InternalName = "HoseID"
            oColumn.Name = resManager.GetString("HoseID")
            oColumn.ColAlignment = resManager.GetString("Left")
            If oCurrentListMode = Settings.EnumUnitType.Inch Then
                oColumn.SetWidthInCurrentUnit(oCurrentListMode, 1)
            Else
                oColumn.SetWidthInCurrentUnit(oCurrentListMode, 25)
            End If
            oColumn.IsDesignProperty = False
            oColumnArray.SetValue(oColumn, 0)

            oColumn = New Columns
            oColumn.InternalName = "Quantity"
            oColumn.Name = resManager.GetString("Quantity")
            oColumn.ColAlignment = resManager.GetString("Left")
            If oCurrentListMode = Settings.EnumUnitType.Inch Then
                oColumn.SetWidthInCurrentUnit(oCurrentListMode, 1)
            Else
                oColumn.SetWidthInCurrentUnit(oCurrentListMode, 25)
            End If
            oColumn.IsDesignProperty = False
            oColumnArray.SetValue(oColumn, 1)
            oFormat.Columns = oColumnArray
            oColumn = Nothing
        ElseIf oParentName = "NetsList" Then
            ' An upper bound of 2 gives the nets list three columns, NetName, NetList and
            ' NetPressure, at indexes 0 to 2.
            Dim oColumnArray(2) As Columns
            oColumn.InternalName = "NetName"
            oColumn.Name = resManager.GetString("NetName")
            oColumn.ColAlignment = resManager.GetString("Left")
            If oCurrentListMode = Settings.EnumUnitType.Inch Then
                oColumn.SetWidthInCurrentUnit(oCurrentListMode, 1)
            Else
                oColumn.SetWidthInCurrentUnit(oCurrentListMode, 25)
            End If
            oColumn.IsDesignProperty = False
            oColumnArray.SetValue(oColumn, 0)

            oColumn = New Columns
            oColumn.InternalName = "NetList"
            oColumn.Name = resManager.GetString("NetList")
            oColumn.ColAlignment = resManager.GetString("Left")
            If oCurrentListMode = Settings.EnumUnitType.Inch Then
                oColumn.SetWidthInCurrentUnit(oCurrentListMode, 1)
            Else
                oColumn.SetWidthInCurrentUnit(oCurrentListMode, 25)
            End If
            oColumn.IsDesignProperty = False
            oColumnArray.SetValue(oColumn, 1)

            oColumn = New Columns
            oColumn.InternalName = "NetPressure"
            oColumn.Name = resManager.GetString("NetPressure")
            oColumn.ColAlignment = resManager.GetString("Left")
            If oCurrentListMode = Settings.EnumUnitType.Inch Then
                oColumn.SetWidthInCurrentUnit(oCurrentListMode, 1)
            Else
                oColumn.SetWidthInCurrentUnit(oCurrentListMode, 25)
            End If
            oColumn.IsDesignProperty = False
            oColumnArray.SetValue(oColumn, 2)
            oFormat.Columns = oColumnArray
            oColumn = Nothing
        ElseIf oParentName = "DesignNote" Then
            ' Design note list: two columns, ItemID and DesignNote.
            Dim oColumnArray(1) As Columns
            oColumn.InternalName = "ItemID"
            oColumn.Name = resManager.GetString("ItemID")
            oColumn.ColAlignment = resManager.GetString("Left")
            If oCurrentListMode = Settings.EnumUnitType.Inch Then
                oColumn.SetWidthInCurrentUnit(oCurrentListMode, 1)
            Else
                oColumn.SetWidthInCurrentUnit(oCurrentListMode, 25)
            End If
            oColumn.IsDesignProperty = False
            oColumnArray.SetValue(oColumn, 0)

            oColumn = New Columns
            oColumn.InternalName = "DesignNote"
            oColumn.Name = resManager.GetString("DesignNote")
            oColumn.ColAlignment = resManager.GetString("Left")
            If oCurrentListMode = Settings.EnumUnitType.Inch Then
                oColumn.SetWidthInCurrentUnit(oCurrentListMode, 1)
            Else
                oColumn.SetWidthInCurrentUnit(oCurrentListMode, 25)
            End If
            oColumn.IsDesignProperty = False
            oColumnArray.SetValue(oColumn, 1)
            oFormat.Columns = oColumnArray
        ElseIf oParentName = "ActuationList" Then
            ' Actuation list: two columns, SolenoidID and Function.
            Dim oColumnArray(1) As Columns
            oColumn.InternalName = "SolenoidID"
            oColumn.Name = resManager.GetString("SolenoidID")
            oColumn.ColAlignment = resManager.GetString("Left")
            If oCurrentListMode = Settings.EnumUnitType.Inch Then
                oColumn.SetWidthInCurrentUnit(oCurrentListMode, 1)
            Else
                oColumn.SetWidthInCurrentUnit(oCurrentListMode, 25)
            End If
            oColumn.IsDesignProperty = False
            oColumnArray.SetValue(oColumn, 0)

            oColumn = New Columns
            oColumn.InternalName = "Function"
            oColumn.Name = resManager.GetString("Function")
            oColumn.ColAlignment = resManager.GetString("Left")
            If oCurrentListMode = Settings.EnumUnitType.Inch Then
                oColumn.SetWidthInCurrentUnit(oCurrentListMode, 1)
            Else
                oColumn.SetWidthInCurrentUnit(oCurrentListMode, 25)
            End If
            oColumn.IsDesignProperty = False
            oColumnArray.SetValue(oColumn, 1)
            oFormat.Columns = oColumnArray
            oColumn = Nothing
        ElseIf oParentName = "PipeAndTubeList" Then
            ' An upper bound of 3 gives four columns: LineID, NominalSize, From and To. The From
            ' and To headings come from the "FromInOptions" and "ToInOptions" resources, not from
            ' keys matching their internal names.
            Dim oColumnArray(3) As Columns
            oColumn.InternalName = "LineID"
            oColumn.Name = resManager.GetString("Lineid")
            oColumn.ColAlignment = resManager.GetString("Left")
            If oCurrentListMode = Settings.EnumUnitType.Inch Then
                oColumn.SetWidthInCurrentUnit(oCurrentListMode, 1)
            Else
                oColumn.SetWidthInCurrentUnit(oCurrentListMode, 25)
            End If
            oColumn.IsDesignProperty = False
            oColumnArray.SetValue(oColumn, 0)

            oColumn = New Columns
            oColumn.InternalName = "NominalSize"
            oColumn.Name = resManager.GetString("NominalSize")
            oColumn.ColAlignment = resManager.GetString("Left")
            If oCurrentListMode = Settings.EnumUnitType.Inch Then
                oColumn.SetWidthInCurrentUnit(oCurrentListMode, 1)
            Else
                oColumn.SetWidthInCurrentUnit(oCurrentListMode, 25)
            End If
            oColumn.IsDesignProperty = False
            oColumnArray.SetValue(oColumn, 1)

            oColumn = New Columns
            oColumn.InternalName = "From"
            oColumn.Name = resManager.GetString("FromInOptions")
            oColumn.ColAlignment = resManager.GetString("Left")
            If oCurrentListMode = Settings.EnumUnitType.Inch Then
                oColumn.SetWidthInCurrentUnit(oCurrentListMode, 1)
            Else
                oColumn.SetWidthInCurrentUnit(oCurrentListMode, 25)
            End If
            oColumn.IsDesignProperty = False
            oColumnArray.SetValue(oColumn, 2)

            oColumn = New Columns
            oColumn.InternalName = "To"
            oColumn.Name = resManager.GetString("ToInOptions")
            oColumn.ColAlignment = resManager.GetString("Left")
            If oCurrentListMode = Settings.EnumUnitType.Inch Then
                oColumn.SetWidthInCurrentUnit(oCurrentListMode, 1)
            Else
                oColumn.SetWidthInCurrentUnit(oCurrentListMode, 25)
            End If
            oColumn.IsDesignProperty = False
            oColumnArray.SetValue(oColumn, 3)
            oFormat.Columns = oColumnArray
            oColumn = Nothing
        ElseIf oParentName = "HoseConnectorList" Then
            ' Same four-column shape as pipe and tube, with CutLength in place of NominalSize.
            Dim oColumnArray(3) As Columns
            oColumn.InternalName = "LineID"
            oColumn.Name = resManager.GetString("Lineid")
            oColumn.ColAlignment = resManager.GetString("Left")
            If oCurrentListMode = Settings.EnumUnitType.Inch Then
                oColumn.SetWidthInCurrentUnit(oCurrentListMode, 1)
            Else
                oColumn.SetWidthInCurrentUnit(oCurrentListMode, 25)
            End If
            oColumn.IsDesignProperty = False
            oColumnArray.SetValue(oColumn, 0)

            oColumn = New Columns
            oColumn.InternalName = "CutLength"
            oColumn.Name = resManager.GetString("CutLength")
            oColumn.ColAlignment = resManager.GetString("Left")
            If oCurrentListMode = Settings.EnumUnitType.Inch Then
                oColumn.SetWidthInCurrentUnit(oCurrentListMode, 1)
            Else
                oColumn.SetWidthInCurrentUnit(oCurrentListMode, 25)
            End If
            oColumn.IsDesignProperty = False
            oColumnArray.SetValue(oColumn, 1)

            oColumn = New Columns
            oColumn.InternalName = "From"
            oColumn.Name = resManager.GetString("FromInOptions")
            oColumn.ColAlignment = resManager.GetString("Left")
            If oCurrentListMode = Settings.EnumUnitType.Inch Then
                oColumn.SetWidthInCurrentUnit(oCurrentListMode, 1)
            Else
                oColumn.SetWidthInCurrentUnit(oCurrentListMode, 25)
            End If
            oColumn.IsDesignProperty = False
            oColumnArray.SetValue(oColumn, 2)

            oColumn = New Columns
            oColumn.InternalName = "To"
            oColumn.Name = resManager.GetString("ToInOptions")
            oColumn.ColAlignment = resManager.GetString("Left")
            If oCurrentListMode = Settings.EnumUnitType.Inch Then
                oColumn.SetWidthInCurrentUnit(oCurrentListMode, 1)
            Else
                oColumn.SetWidthInCurrentUnit(oCurrentListMode, 25)
            End If
            oColumn.IsDesignProperty = False
            oColumnArray.SetValue(oColumn, 3)
            oFormat.Columns = oColumnArray
            oColumn = Nothing
        End If
        ' These values apply to every new format whatever its list: HeaderUnit and UpperCase on,
        ' heading "Above", ascending order, text size 0.1 for inch and 2.5 for millimetres, and an
        ' empty template path, start row and start column. If the list name matched no branch
        ' above, the format still gets these values, but no columns are set.
        oFormat.Name = FormatName
        oFormat.HeaderUnit = True
        oFormat.UpperCase = True
        oFormat.TextSizeInch = 0.1
        oFormat.TextSizeMM = 2.5
        oFormat.Heading = "Above"
        oFormat.Ascending = True
        oFormat.TemplatePath = ""
        oFormat.StartRow = ""
        oFormat.StartColumn = ""

        ' Appends by growing the array one slot: ReDim Preserve to upper bound Length turns 2
        ' formats (indexes 0 and 1) into 3, and the new format goes in the last slot, index 2.
        ' ReDim Preserve makes a new array, so it must be assigned back to the list, or the list
        ' keeps the old one.
        Dim oFormatArray() As Formats
        oFormatArray = ListSettings.Lists(oParentName).Format
        ReDim Preserve oFormatArray(oFormatArray.Length)
        oFormatArray.SetValue(oFormat, oFormatArray.Length - 1)
        ListSettings.Lists(oParentName).Format = oFormatArray
        ' The tree for this list is rebuilt from the settings so the new node appears; then the
        ' list is expanded to show it and the textbox is cleared for the next entry.
        PopulateFormatsSettingsValue(oParentName)
        If oParentName = "PipeAndTubeList" Or oParentName = "HoseConnectorList" Then
            TreeViewListsNode.Nodes("ConnectorList").Nodes(oParentName).Expand()
        Else
            TreeViewListsNode.Nodes(oParentName).Expand()
        End If
        TxtFormat.Text = String.Empty
    End Sub


    ''' <summary>
    ''' Add is enabled for any non-empty text that differs from the label text and disabled when the
    ''' box is empty; when the text equals the label text, the button keeps its current state.
    ''' </summary>
    Private Sub TxtFormat_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TxtFormat.TextChanged
        If TxtFormat.Text <> String.Empty Then
            If TxtFormat.Text <> lblFormattext.Text Then
                ButtAddFormat.Enabled = True
            End If
        Else
            ButtAddFormat.Enabled = False
        End If
    End Sub
    'Modify Format
    Private Sub ButtModifyFormat_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtModifyFormat.Click
        ' Blank text does nothing. Text equal to the label text skips the rename and only clears
        ' the box.
        If TxtFormat.Text.Trim = String.Empty Then Return
        Dim rtnValue As String
        If TxtFormat.Text <> lblFormattext.Text Then
            Dim oParentName As String
            ' A Tag of Nothing means no list is selected, so the user is asked to pick one and
            ' nothing changes.
            oParentName = TxtFormat.Tag

            If oParentName Is Nothing Then
                MsgBox(resManager.GetString("SelectAList"), MsgBoxStyle.OkOnly, msgCaption)
                Return
            End If
            Dim oChildParentName As String = String.Empty
            ' A Tag such as "Std;PartsList" splits into the format node name "Std" at index 0 and
            ' the list name "PartsList" at index 1. With no semicolon, the whole Tag is taken as
            ' the list name and the child name stays empty, so no node matches and nothing is
            ' renamed.
            If oParentName.Contains(";") Then
                Dim strArray(2) As String
                strArray = oParentName.Split(";")
                oParentName = strArray(1)
                oChildParentName = strArray(0)
            End If
            ' rtnValue is a string used as both a found flag and an index: empty means no node
            ' matched; otherwise it holds the matching node's position as text.
            rtnValue = String.Empty
            If oParentName = "PipeAndTubeList" Or oParentName = "HoseConnectorList" Then
                ' One pass does two jobs: any format whose text equals the new name, ignoring
                ' case, aborts with a message, and the node whose Name equals the old format name
                ' supplies the index. The duplicate test covers every node, including the one
                ' being renamed.
                For i As Integer = 0 To TreeViewListsNode.Nodes("ConnectorList").Nodes(oParentName).Nodes.Count - 1
                    If TreeViewListsNode.Nodes("ConnectorList").Nodes(oParentName).Nodes(i).Text.ToUpperInvariant = TxtFormat.Text.ToUpperInvariant Then
                        MsgBox(resManager.GetString("FormatNameAlreadyExistsEnterADifferentName"), MsgBoxStyle.OkOnly, msgCaption)
                        Return
                    Else
                        If TreeViewListsNode.Nodes("ConnectorList").Nodes(oParentName).Nodes(i).Name.ToUpperInvariant = oChildParentName.ToUpperInvariant Then
                            rtnValue = i
                        End If
                    End If
                Next
                If rtnValue <> String.Empty Then
                    ' The string index is converted back to an Integer to select the Format entry,
                    ' so the tree position stands for the array position. If the list's default
                    ' format had the old name, the default is renamed too, so it still points to
                    ' this format.
                    ListSettings.Lists(oParentName).Format(rtnValue).Name = TxtFormat.Text.Trim
                    If ListSettings.Lists(oParentName).DefaultFormat.ToUpperInvariant = oChildParentName.ToUpperInvariant Then ListSettings.Lists(oParentName).DefaultFormat = TxtFormat.Text.Trim
                    PopulateFormatsSettingsValue(oParentName)
                    ' After the rebuild, a list left with a single format has that node checked,
                    ' and the list is expanded.
                    If TreeViewListsNode.Nodes("ConnectorList").Nodes(oParentName).Nodes.Count = 1 Then
                        TreeViewListsNode.Nodes("ConnectorList").Nodes(oParentName).Nodes(0).Checked = True
                    End If
                    TreeViewListsNode.Nodes("ConnectorList").Nodes(oParentName).Expand()
                End If
            Else
                ' Same pass as above, for lists that are direct children of the tree root.
                For i As Integer = 0 To TreeViewListsNode.Nodes(oParentName).Nodes.Count - 1
                    If TreeViewListsNode.Nodes(oParentName).Nodes(i).Text.ToUpperInvariant = TxtFormat.Text.ToUpperInvariant Then
                        MsgBox(resManager.GetString("FormatNameAlreadyExistsEnterADifferentName"), MsgBoxStyle.OkOnly, msgCaption)
                        Return
                    Else
                        If TreeViewListsNode.Nodes(oParentName).Nodes(i).Name.ToUpperInvariant = oChildParentName.ToUpperInvariant Then
                            rtnValue = i
                        End If
                    End If
                Next
                If rtnValue <> String.Empty Then
                    ListSettings.Lists(oParentName).Format(rtnValue).Name = TxtFormat.Text.Trim
                    If ListSettings.Lists(oParentName).DefaultFormat.ToUpperInvariant = oChildParentName.ToUpperInvariant Then ListSettings.Lists(oParentName).DefaultFormat = TxtFormat.Text.Trim
                    PopulateFormatsSettingsValue(oParentName)
                    If TreeViewListsNode.Nodes(oParentName).Nodes.Count = 1 Then
                        TreeViewListsNode.Nodes(oParentName).Nodes(0).Checked = True
                    End If
                    TreeViewListsNode.Nodes(oParentName).Expand()
                End If
            End If
        End If
        ' Every path that gets past the early returns clears the box, including when no node
        ' matched.
        TxtFormat.Text = String.Empty
    End Sub

    Private Sub BtnDeleteFormat_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnDeleteFormat.Click
        If TxtFormat.Text.Trim = String.Empty Then Return
        ' The user must confirm; answering No leaves the settings and the tree untouched.
        If MsgBox(resManager.GetString("AreYouSureYouWantToDeleteTheSelectedFormat"), MsgBoxStyle.Question Or MsgBoxStyle.YesNo, msgCaption) = MsgBoxResult.No Then Return
        ' The Tag is split as in rename: part 0 is the format node name and part 1 is the list
        ' name.
        Dim ParentName As String = TxtFormat.Tag
        If ParentName Is Nothing Then
            MsgBox(resManager.GetString("SelectAList"), MsgBoxStyle.OkOnly, msgCaption)
            Return
        End If
        Dim ChildParentName As String = String.Empty
        If ParentName.Contains(";") Then
            Dim strArray(2) As String
            strArray = ParentName.Split(";")
            ParentName = strArray(1)
            ChildParentName = strArray(0)
        End If

        Dim oFormatArray() As Formats
        oFormatArray = ListSettings.Lists(ParentName).Format
        ' The node's position under its list is used as the index into the Format array.
        Dim toDeleteFormatIndex As Integer
        If ParentName = "PipeAndTubeList" Or ParentName = "HoseConnectorList" Then
            toDeleteFormatIndex = TreeViewListsNode.Nodes("ConnectorList").Nodes(ParentName).Nodes(ChildParentName).Index
        Else
            toDeleteFormatIndex = TreeViewListsNode.Nodes(ParentName).Nodes(ChildParentName).Index
        End If
        'Check if row is not last then Shift Rows above by one
        If toDeleteFormatIndex < oFormatArray.Length - 1 Then
            For i As Integer = toDeleteFormatIndex To oFormatArray.Length - 2
                oFormatArray(i) = oFormatArray(i + 1)
            Next
        ElseIf toDeleteFormatIndex = oFormatArray.Length - 1 Then
            'Delete last row
            oFormatArray(toDeleteFormatIndex) = Nothing
        End If
        'ReDim the array to accomodate the delete row
        ReDim Preserve oFormatArray(oFormatArray.Length - 2)

        ' After ReDim Preserve to upper bound Length - 2 the array holds one entry fewer, and a
        ' one-entry list becomes an empty array; this new array replaces the list's Format array.
        ListSettings.Lists(ParentName).Format = oFormatArray
        ' The box is cleared before the tree rebuild and again at the end.
        TxtFormat.Text = String.Empty
        PopulateFormatsSettingsValue(ParentName)
        ' After the rebuild, a list left with one format has that node checked, and the list is
        ' expanded to show what remains.
        If ParentName = "PipeAndTubeList" Or ParentName = "HoseConnectorList" Then
            If TreeViewListsNode.Nodes("ConnectorList").Nodes(ParentName).Nodes.Count = 1 Then
                TreeViewListsNode.Nodes("ConnectorList").Nodes(ParentName).Nodes(0).Checked = True
            End If
            TreeViewListsNode.Nodes("ConnectorList").Nodes(ParentName).Expand()
        Else
            If TreeViewListsNode.Nodes(ParentName).Nodes.Count = 1 Then
                TreeViewListsNode.Nodes(ParentName).Nodes(0).Checked = True
            End If
            TreeViewListsNode.Nodes(ParentName).Expand()
        End If
        TxtFormat.Text = String.Empty
    End Sub

    ''' <summary>
    ''' Given a list name, it rebuilds only that list's tree nodes, and an unrecognised name
    ''' rebuilds nothing. Given no name, it rebuilds every list, but only once ListSettings is
    ''' assigned, so an early call does nothing. The names tested here must match those used by add,
    ''' rename and delete, or those edits won't refresh the tree.
    ''' </summary>
    Public Sub PopulateFormatsSettingsValue(Optional ByVal oParentNode As String = "")
        If oParentNode <> "" Then
            If oParentNode = "PartsList" Then
                PopulatePartListTreeNodes()
            ElseIf oParentNode = "PortsList" Then
                PopulatePortListTreeNodes()
            ElseIf oParentNode = "HoseAssemblyList" Then
                PopulateHoseAssemblyListTreeNodes()
            ElseIf oParentNode = "NetsList" Then
                PopulateNetListTreeNodes()
            ElseIf oParentNode = "ActuationList" Then
                PopulateActuationListTreeNodes()
            ElseIf oParentNode = "DesignNote" Then
                PopulateDesignNoteTreeNodes()
            ElseIf oParentNode = "PipeAndTubeList" Then
                PopulatePipe_TubeListTreeNodes()
            ElseIf oParentNode = "HoseConnectorList" Then
                PopulateHoseConnectorListTreeNodes()
            End If
        Else
            If Not ListSettings Is Nothing Then
                PopulatePartListTreeNodes()
                PopulatePortListTreeNodes()
                PopulateHoseAssemblyListTreeNodes()
                PopulateNetListTreeNodes()
                PopulateActuationListTreeNodes()
                PopulateDesignNoteTreeNodes()
                PopulatePipe_TubeListTreeNodes()
                PopulateHoseConnectorListTreeNodes()
            End If
        End If
    End Sub

#Region " Set ToolTip "
    ''' <summary>
    ''' Assigns localized tooltips: the format add, rename and delete buttons get "AddNew", "Rename"
    ''' and "Delete", and each list's column buttons get "Add", "Delete", "MoveUp" or "MoveDown".
    ''' </summary>
    Private Sub SetToolTip()
        ToolTipSettings.SetToolTip(ButtAddFormat, resManager.GetString("AddNew"))
        ToolTipSettings.SetToolTip(ButtModifyFormat, resManager.GetString("Rename"))
        ToolTipSettings.SetToolTip(BtnDeleteFormat, resManager.GetString("Delete"))

        ToolTipSettings.SetToolTip(PartListAddNewBtn, resManager.GetString("Add"))
        ToolTipSettings.SetToolTip(PartListDeleteColumnBtn, resManager.GetString("Delete"))
        ToolTipSettings.SetToolTip(PartListMoveUpBtn, resManager.GetString("MoveUp"))
        ToolTipSettings.SetToolTip(PartListMoveDownBtn, resManager.GetString("MoveDown"))

        ToolTipSettings.SetToolTip(PortListAddNewBtn, resManager.GetString("Add"))
        ToolTipSettings.SetToolTip(PortListDeleteColumnBtn, resManager.GetString("Delete"))
        ToolTipSettings.SetToolTip(PortListMoveUpBtn, resManager.GetString("MoveUp"))
        ToolTipSettings.SetToolTip(PortListMoveDownBtn, resManager.GetString("MoveDown"))

        ToolTipSettings.SetToolTip(HoseAssemblyListAddNewBtn, resManager.GetString("Add"))
        ToolTipSettings.SetToolTip(HoseAssemblyListDeleteColumnBtn, resManager.GetString("Delete"))
        ToolTipSettings.SetToolTip(HoseAssemblyListMoveUpBtn, resManager.GetString("MoveUp"))
        ToolTipSettings.SetToolTip(HoseAssemblyListMoveDownBtn, resManager.GetString("MoveDown"))

        ' The nets, actuation and design note lists have only move buttons here, so only those
        ' buttons receive tooltips.
        ToolTipSettings.SetToolTip(NetListMoveUpBtn, resManager.GetString("MoveUp"))
        ToolTipSettings.SetToolTip(NetListMoveDownBtn, resManager.GetString("MoveDown"))

        ToolTipSettings.SetToolTip(ActuationListMoveUpBtn, resManager.GetString("MoveUp"))
        ToolTipSettings.SetToolTip(ActuationListMoveDownBtn, resManager.GetString("MoveDown"))


        ToolTipSettings.SetToolTip(DesignNoteMoveUpBtn, resManager.GetString("MoveUp"))
        ToolTipSettings.SetToolTip(DesignNoteMoveDownBtn, resManager.GetString("MoveDown"))

        ToolTipSettings.SetToolTip(Pipe_TubeAddNewBtn, resManager.GetString("Add"))
        ToolTipSettings.SetToolTip(Pipe_TubeDeleteColumnBtn, resManager.GetString("Delete"))
        ToolTipSettings.SetToolTip(Pipe_TubeMoveUpBtn, resManager.GetString("MoveUp"))
        ToolTipSettings.SetToolTip(Pipe_TubeMoveDownBtn, resManager.GetString("MoveDown"))

        ToolTipSettings.SetToolTip(HoseConnectorAddNewBtn, resManager.GetString("Add"))
        ToolTipSettings.SetToolTip(HoseConnectorDeleteColumnBtn, resManager.GetString("Delete"))
        ToolTipSettings.SetToolTip(HoseConnectorMoveUpBtn, resManager.GetString("MoveUp"))
        ToolTipSettings.SetToolTip(HoseConnectorMoveDownBtn, resManager.GetString("MoveDown"))

    End Sub
#End Region
End Class

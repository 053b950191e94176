Imports System.Xml.Serialization
Imports System.IO
Imports HyDrawCAD2024_Utility.Settings

Partial Public Class ListsCtl
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Copies each list's checked format node into that list's DefaultFormat, then writes all list
    ''' settings to the XML file. Each loop uses the checked node's position as the index into the
    ''' list's Format array, so the tree's child order has to match the array order. If no child is
    ''' checked, DefaultFormat keeps its old value. Any exception passes up to the caller. Defaults
    ''' already assigned before the exception stay in memory, and the file is not written.
    ''' </summary>
    Public Sub SaveListsSettings()
        Try
            Dim strDefFormat As String = ""

            Dim intparts As Integer
            ' Only the first checked child counts. For example, if the child at index 1 is
            ' checked, DefaultFormat becomes Format(1).Name and the loop exits.
            For intparts = 0 To TreeViewListsNode.Nodes("PartsList").Nodes.Count - 1
                If TreeViewListsNode.Nodes("PartsList").Nodes(intparts).Checked = True Then
                    ListSettings.Lists("PartsList").DefaultFormat = ListSettings.Lists("PartsList").Format(intparts).Name
                    Exit For
                End If
            Next

            Dim intports As Integer
            For intports = 0 To TreeViewListsNode.Nodes("PortsList").Nodes.Count - 1
                If TreeViewListsNode.Nodes("PortsList").Nodes(intports).Checked = True Then
                    ListSettings.Lists("PortsList").DefaultFormat = ListSettings.Lists("PortsList").Format(intports).Name
                    Exit For
                End If
            Next

            Dim intHoseAssembly As Integer
            For intHoseAssembly = 0 To TreeViewListsNode.Nodes("HoseAssemblyList").Nodes.Count - 1
                If TreeViewListsNode.Nodes("HoseAssemblyList").Nodes(intHoseAssembly).Checked = True Then
                    ListSettings.Lists("HoseAssemblyList").DefaultFormat = ListSettings.Lists("HoseAssemblyList").Format(intHoseAssembly).Name
                    Exit For
                End If
            Next

            Dim intNets As Integer
            For intNets = 0 To TreeViewListsNode.Nodes("NetsList").Nodes.Count - 1
                If TreeViewListsNode.Nodes("NetsList").Nodes(intNets).Checked = True Then
                    ListSettings.Lists("NetsList").DefaultFormat = ListSettings.Lists("NetsList").Format(intNets).Name
                    Exit For
                End If
            Next

            Dim intActuation As Integer
            For intActuation = 0 To TreeViewListsNode.Nodes("ActuationList").Nodes.Count - 1
                If TreeViewListsNode.Nodes("ActuationList").Nodes(intActuation).Checked = True Then
                    ListSettings.Lists("ActuationList").DefaultFormat = ListSettings.Lists("ActuationList").Format(intActuation).Name
                    Exit For
                End If
            Next

            Dim intDesign As Integer
            For intDesign = 0 To TreeViewListsNode.Nodes("DesignNote").Nodes.Count - 1
                If TreeViewListsNode.Nodes("DesignNote").Nodes(intDesign).Checked = True Then
                    ListSettings.Lists("DesignNote").DefaultFormat = ListSettings.Lists("DesignNote").Format(intDesign).Name
                    Exit For
                End If
            Next

            Dim intPipe_Tube As Integer
            ' In the tree, the pipe/tube and hose connector lists sit under the "ConnectorList"
            ' node. In ListSettings.Lists they are top-level keys, so the tree path and the
            ' settings key differ here.
            For intPipe_Tube = 0 To TreeViewListsNode.Nodes("ConnectorList").Nodes("PipeAndTubeList").Nodes.Count - 1
                If TreeViewListsNode.Nodes("ConnectorList").Nodes("PipeAndTubeList").Nodes(intPipe_Tube).Checked = True Then
                    ListSettings.Lists("PipeAndTubeList").DefaultFormat = ListSettings.Lists("PipeAndTubeList").Format(intPipe_Tube).Name
                    Exit For
                End If
            Next

            Dim intHoseConnector As Integer
            For intHoseConnector = 0 To TreeViewListsNode.Nodes("ConnectorList").Nodes("HoseConnectorList").Nodes.Count - 1
                If TreeViewListsNode.Nodes("ConnectorList").Nodes("HoseConnectorList").Nodes(intHoseConnector).Checked = True Then
                    ListSettings.Lists("HoseConnectorList").DefaultFormat = ListSettings.Lists("HoseConnectorList").Format(intHoseConnector).Name
                    Exit For
                End If
            Next

            ' Runs only after all eight defaults have been assigned, so the saved file reflects
            ' every list's current checked node.
            WriteListsSetttings()

        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Serializes the whole ListSettings object to the lists settings file path, using the
    ''' XmlSerializer for that type. The StreamWriter(path) constructor replaces any existing file
    ''' content. Exceptions from opening or serializing pass up to the caller.
    ''' </summary>
    Private Sub WriteListsSetttings()
        Dim serializer As New XmlSerializer(GetType(ListSettings))

        'Create an instance of the StreamWriter to write to a file.
        Dim writer As New StreamWriter(oUtility.ListsSettingsFile)

        'Serialize the object, and close the TextWriter
        serializer.Serialize(writer, ListSettings)

        ' Closing the writer flushes the serialized XML to disk. Without it the file may be left
        ' incomplete.
        writer.Close()
    End Sub

    'Opening a context menu for treeview explorer
    Private Sub TreeViewHyDwExplorer_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles TreeViewListsNode.MouseUp

        ' Only a right-click opens the context menu. Other buttons fall through with no effect.
        If e.Button = Windows.Forms.MouseButtons.Right Then
            ' Point where the mouse is clicked.
            Dim p As New Point(e.X, e.Y)

            ' Get the node that the user has clicked.
            Dim node As TreeNode = TreeViewListsNode.GetNodeAt(p)
            ' The clicked node is made the selected node because the add and rename handlers read
            ' TreeViewListsNode.SelectedNode to know which list or format to act on.
            TreeViewListsNode.SelectedNode = node

            ' A click on empty space returns no node, so no menu is shown.
            If Not node Is Nothing Then
                ' The connector node only groups the pipe/tube and hose connector lists. It has no
                ' formats of its own, so it gets no menu.
                If node.Name.Equals("ConnectorList") Then
                    'Do nothing here
                Else
                    ' A list node can only receive new formats. The list itself can never be
                    ' renamed or deleted from this menu.
                    If node.Name = "PartsList" Or node.Name = "PortsList" Or node.Name = "HoseAssemblyList" Or node.Name = "NetsList" Or node.Name = "ActuationList" Or node.Name = "DesignNote" Or node.Name = "PipeAndTubeList" Or node.Name = "HoseConnectorList" Then
                        tsmDeleteFolder.Enabled = False
                        tsmRenameFolder.Enabled = False
                        tsmAddNewFolder.Enabled = True
                    Else
                        ' Any other node is a format. When it is the only format under its list,
                        ' delete is disabled, so this menu always leaves at least one format per
                        ' list.
                        If node.Parent.Nodes.Count = 1 Then
                            tsmDeleteFolder.Enabled = False
                            tsmRenameFolder.Enabled = True
                            tsmAddNewFolder.Enabled = False
                        Else
                            tsmDeleteFolder.Enabled = True
                            tsmRenameFolder.Enabled = True
                            tsmAddNewFolder.Enabled = False
                        End If
                    End If
                    ' The menu opens at the mouse position, using coordinates relative to the tree
                    ' view.
                    ContextMenuFolder.Show(TreeViewListsNode, New Point(e.X, e.Y))
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Adds a format to the list named by the selected node. Add is enabled only on list nodes, so
    ''' the selected node here is a list.
    ''' </summary>
    Private Sub tsmAddNewFolder_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsmAddNewFolder.Click

        ' The selected node's Name is captured before the modal dialog opens. That Name is the
        ' list key passed to AddNewFormat.
        Dim strParentName As String = TreeViewListsNode.SelectedNode.Name
        ' The resource manager is set on the dialog type before an instance is created, so the new
        ' dialog can use it.
        FAddNewListFormat.SetResourceManager(resManager)
        Dim fAddFormat As New FAddNewListFormat
        Dim dlgResult As DialogResult = fAddFormat.ShowDialog()
        If dlgResult = Windows.Forms.DialogResult.OK Then
            ' A cancelled dialog or an empty name adds nothing. The name is trimmed only after
            ' this check.
            If fAddFormat.FormatName <> String.Empty Then
                AddNewFormat(strParentName, fAddFormat.FormatName.Trim())
            End If
        End If
        fAddFormat = Nothing
        ' Clearing TxtFormat drops the current format selection. The delete handler checks
        ' TxtFormat to see whether anything is selected.
        TxtFormat.Text = String.Empty

    End Sub

    ''' <summary>
    ''' Renames the selected format node's entry in ListSettings. If that format was the list's
    ''' default, DefaultFormat follows the new name. The panel is then repopulated. Any exception
    ''' ends the method silently.
    ''' </summary>
    Private Sub tsmRenameFolder_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsmRenameFolder.Click

        Try
            ' A format node's parent is its list node, and the parent's Name is the key into
            ' ListSettings.Lists.
            Dim strParentName As String = TreeViewListsNode.SelectedNode.Parent.Name
            Dim strChildName As String = TreeViewListsNode.SelectedNode.Name
            Dim iNode As Integer = 0
            FEditListFormatName.SetResourceManager(resManager)
            ' The dialog is opened with the node's current Text as the starting name.
            Dim fEditFormatName As New FEditListFormatName(TreeViewListsNode.SelectedNode.Text)
            Dim dlgResult As DialogResult = fEditFormatName.ShowDialog()
            If dlgResult = Windows.Forms.DialogResult.OK Then

                If fEditFormatName.FormatName <> String.Empty Then

                    Dim strTemp As String = String.Empty

                    ' Connector lists are reached through the "ConnectorList" node. Other lists
                    ' sit at the top of the tree. Both branches otherwise do the same work.
                    If strParentName = "PipeAndTubeList" Or strParentName = "HoseConnectorList" Then
                        For iNode = 0 To (TreeViewListsNode.Nodes("ConnectorList").Nodes(strParentName).Nodes.Count - 1)
                            ' A match is case-insensitive against every sibling's Text, including
                            ' the node being renamed. So renaming a format to its own name, or to
                            ' a case variant of it, is also rejected.
                            If TreeViewListsNode.Nodes("ConnectorList").Nodes(strParentName).Nodes(iNode).Text.ToUpperInvariant = fEditFormatName.FormatName.ToUpperInvariant Then
                                MsgBox(resManager.GetString("FormatNameAlreadyExistsEnterADifferentName"), vbOKOnly, msgCaption)
                                Exit Sub
                            End If
                            ' Finds the renamed node's position by matching its Name,
                            ' case-insensitively. That position is the format's index in the
                            ' Format array.
                            If TreeViewListsNode.Nodes("ConnectorList").Nodes(strParentName).Nodes(iNode).Name.ToUpperInvariant = strChildName.ToUpperInvariant Then
                                ' The index is stored as a string, so an empty strTemp means no
                                ' matching node was found. For example, a match at index 2 stores
                                ' "2".
                                strTemp = iNode
                            End If
                        Next
                        If strTemp <> String.Empty Then
                            ' The string index is converted back to an integer here. "2" updates
                            ' Format(2).
                            ListSettings.Lists(strParentName).Format(strTemp).Name = fEditFormatName.FormatName

                            ' DefaultFormat is compared with the node's Name, not its Text. A
                            ' match carries the default over to the new name.
                            If ListSettings.Lists(strParentName).DefaultFormat.ToUpperInvariant = strChildName.ToUpperInvariant Then
                                ListSettings.Lists(strParentName).DefaultFormat = fEditFormatName.FormatName
                            End If
                            'Update the foprmat name on the form
                            PopulateFormatsSettingsValue(strParentName)
                        End If

                        ' When the list has a single format, that format is checked so it stays
                        ' the default.
                        If TreeViewListsNode.Nodes("ConnectorList").Nodes(strParentName).Nodes.Count = 1 Then
                            TreeViewListsNode.Nodes("ConnectorList").Nodes(strParentName).Nodes(0).Checked = True
                        End If
                        ' Expanding the list keeps the renamed format visible after the tree is
                        ' rebuilt.
                        TreeViewListsNode.Nodes("ConnectorList").Nodes(strParentName).Expand()
                    Else

                        ' Same duplicate check, index lookup and default handling as the connector
                        ' branch, for a top-level list node.
                        For iNode = 0 To (TreeViewListsNode.Nodes(strParentName).Nodes.Count - 1)
                            If TreeViewListsNode.Nodes(strParentName).Nodes(iNode).Text.ToUpperInvariant = fEditFormatName.FormatName.ToUpperInvariant Then
                                MsgBox(resManager.GetString("FormatNameAlreadyExistsEnterADifferentName"), vbOKOnly, msgCaption)
                                Exit Sub
                            End If
                            If TreeViewListsNode.Nodes(strParentName).Nodes(iNode).Name.ToUpperInvariant = strChildName.ToUpperInvariant Then
                                strTemp = iNode
                            End If
                        Next
                        If strTemp <> String.Empty Then
                            ListSettings.Lists(strParentName).Format(strTemp).Name = fEditFormatName.FormatName

                            If ListSettings.Lists(strParentName).DefaultFormat.ToUpperInvariant = strChildName.ToUpperInvariant Then
                                ListSettings.Lists(strParentName).DefaultFormat = fEditFormatName.FormatName
                            End If
                            PopulateFormatsSettingsValue(strParentName)
                        End If

                        ' A lone remaining format is checked so it becomes the default.
                        If TreeViewListsNode.Nodes(strParentName).Nodes.Count = 1 Then
                            TreeViewListsNode.Nodes(strParentName).Nodes(0).Checked = True
                        End If
                        TreeViewListsNode.Nodes(strParentName).Expand()
                    End If

                End If
            End If
            ' Clears the current format selection after the rename.
            TxtFormat.Text = String.Empty
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Removes the currently displayed format from its list's Format array and rebuilds that list's
    ''' nodes. The format to delete comes from TxtFormat.Tag, not from the tree's selected node.
    ''' </summary>
    Private Sub tsmDeleteFolder_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsmDeleteFolder.Click

        ' An empty TxtFormat means no format is shown, so there is nothing to delete. The user
        ' must then confirm before anything changes.
        If TxtFormat.Text.Trim = String.Empty Then
            Exit Sub
        Else
            Dim result As MsgBoxResult = MsgBox(resManager.GetString("AreYouSureYouWantToDeleteTheSelectedFormat"), MsgBoxStyle.YesNo Or MsgBoxStyle.Question, msgCaption)
            If result = MsgBoxResult.No Then
                Exit Sub
            End If
        End If

        ' The Tag holds "format;list". For example, "Format2;PartsList" gives list "PartsList" and
        ' format node "Format2". Without a ";" the whole Tag is taken as the list key and the
        ' child name stays empty.
        Dim strParentName As String = TxtFormat.Tag
        Dim strChildName As String = String.Empty
        Dim k As Integer
        Dim oFormats() As Formats
        Dim indexcurrentnode As Integer

        If strParentName.Contains(";") Then
            Dim temp(2) As String
            temp = strParentName.Split(";")
            strParentName = temp(1)
            strChildName = temp(0)
        End If

        ' oFormats refers to the same array held by the list, so the shifting below changes the
        ' stored formats in place.
        oFormats = ListSettings.Lists(strParentName).Format

        If strParentName = "PipeAndTubeList" Or strParentName = "HoseConnectorList" Then
            ' The node's position under its list gives the format's array index. This depends on
            ' the tree order matching the Format array order.
            indexcurrentnode = TreeViewListsNode.Nodes("ConnectorList").Nodes(strParentName).Nodes(strChildName).Index
        Else
            indexcurrentnode = TreeViewListsNode.Nodes(strParentName).Nodes(strChildName).Index
        End If

        ' Deleting from the middle shifts later formats left by one. With 4 formats and index 1:
        ' Format(1) takes Format(2), Format(2) takes Format(3), and the resize then drops the
        ' duplicate last slot.
        If indexcurrentnode < (oFormats.Length - 1) Then
            For k = indexcurrentnode To oFormats.Length - 2
                oFormats(k) = oFormats(k + 1)
            Next
        ElseIf indexcurrentnode = (oFormats.Length - 1) Then
            ' Deleting the last format only clears its slot, which the resize then removes.
            oFormats(indexcurrentnode) = Nothing
        End If

        ' ReDim Preserve with upper bound Length-2 builds a new array one element shorter. It
        ' keeps the leading elements in order.
        ReDim Preserve oFormats(oFormats.Length - 2)
        ' The resized array is a new object, so it has to be assigned back to the list to take
        ' effect.
        ListSettings.Lists(strParentName).Format = oFormats
        TxtFormat.Text = String.Empty

        'REbuildNodes
        PopulateFormatsSettingsValue(strParentName)

        ' After the rebuild, a single remaining format is checked so it is the default, and the
        ' list is expanded.
        If strParentName = "PipeAndTubeList" Or strParentName = "HoseConnectorList" Then
            If TreeViewListsNode.Nodes("ConnectorList").Nodes(strParentName).Nodes.Count = 1 Then
                TreeViewListsNode.Nodes("ConnectorList").Nodes(strParentName).Nodes(0).Checked = True
            End If
            TreeViewListsNode.Nodes("ConnectorList").Nodes(strParentName).Expand()
        Else
            If TreeViewListsNode.Nodes(strParentName).Nodes.Count = 1 Then
                TreeViewListsNode.Nodes(strParentName).Nodes(0).Checked = True
            End If
            TreeViewListsNode.Nodes(strParentName).Expand()
        End If
        TxtFormat.Text = String.Empty
    End Sub

#Region "Heading Control"
    ''' <summary>
    ''' Runs when the heading control loses focus (its Leave event). It copies the heading choice
    ''' held in BtnHeading.Tag ("Above", "Below" or "NoHeader") into the format shown in the hose
    ''' assembly panel.
    ''' </summary>
    Private Sub HeadingCtlHose_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles HeadingCtlHose.Leave

        ' The grid's Tag holds the index of the format currently displayed. The populate methods
        ' set it, as PopulatePipe_TubeListSettingsValues does.
        Dim index As Integer = HoseAssemblyListDataGridView.Tag
        ListSettings.Lists("HoseAssemblyList").Format(index).Heading = HeadingCtlHose.BtnHeading.Tag

    End Sub

    ''' <summary>
    ''' Stores the parts list heading choice on the displayed parts format, found through the grid's
    ''' Tag index.
    ''' </summary>
    Private Sub HeadingCtlPart_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles HeadingCtlPart.Leave
        Dim index As Integer = PartListDataGridColumnView.Tag
        ListSettings.Lists("PartsList").Format(index).Heading = HeadingCtlPart.BtnHeading.Tag
    End Sub

    ''' <summary>
    ''' Stores the ports list heading choice on the displayed ports format, found through the grid's
    ''' Tag index.
    ''' </summary>
    Private Sub HeadingCtlPort_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles HeadingCtlPort.Leave
        Dim index As Integer = PortListDataGridView.Tag
        ListSettings.Lists("PortsList").Format(index).Heading = HeadingCtlPort.BtnHeading.Tag
    End Sub

    ''' <summary>
    ''' Stores the actuation list heading choice on the displayed actuation format, found through
    ''' the grid's Tag index.
    ''' </summary>
    Private Sub HeadingCtlActuation_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles HeadingCtlActuation.Leave
        Dim index As Integer = ActuationDataGridView.Tag
        ListSettings.Lists("ActuationList").Format(index).Heading = HeadingCtlActuation.BtnHeading.Tag
    End Sub

    ''' <summary>
    ''' Stores the nets list heading choice on the displayed nets format, found through the grid's
    ''' Tag index.
    ''' </summary>
    Private Sub HeadingCtlNet_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles HeadingCtlNet.Leave
        Dim index As Integer = NetListDataGridView.Tag
        ListSettings.Lists("NetsList").Format(index).Heading = HeadingCtlNet.BtnHeading.Tag
    End Sub

    ''' <summary>
    ''' Stores the design note heading choice on the displayed design note format, found through the
    ''' grid's Tag index.
    ''' </summary>
    Private Sub HeadingCtlDesign_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles HeadingCtlDesign.Leave
        Dim index As Integer = DesignListDataGridView.Tag
        ListSettings.Lists("DesignNote").Format(index).Heading = HeadingCtlDesign.BtnHeading.Tag
    End Sub

    ''' <summary>
    ''' Stores the pipe/tube heading choice on the displayed format. That index is written into the
    ''' grid's Tag by PopulatePipe_TubeListSettingsValues.
    ''' </summary>
    Private Sub HeadingCtlPipe_Tube_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles HeadingCtlPipe_Tube.Leave
        Dim index As Integer = Pipe_TubeDataGridColumnView.Tag
        ListSettings.Lists("PipeAndTubeList").Format(index).Heading = HeadingCtlPipe_Tube.BtnHeading.Tag
    End Sub

    ''' <summary>
    ''' Stores the hose connector heading choice on the displayed hose connector format, found
    ''' through the grid's Tag index.
    ''' </summary>
    Private Sub HeadingCtlHoseConnector_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles HeadingCtlHoseConnector.Leave
        Dim index As Integer = HoseConnectorDataGridColumnView.Tag
        ListSettings.Lists("HoseConnectorList").Format(index).Heading = HeadingCtlHoseConnector.BtnHeading.Tag
    End Sub
#End Region

    ''' <summary>
    ''' Returns the text size of the format currently shown for a list. It loads ListSettings from
    ''' the XML file first if they are not yet in memory. listname is matched case-insensitively
    ''' against names such as "PARTLIST" that differ from the Lists keys. A unit of "INCH", in any
    ''' case, returns the inch size, and any other unit returns the mm size. An unmatched listname
    ''' reaches the end without a Return, so the Double default 0 is returned.
    ''' </summary>
    Public Function GetTextSize(ByVal listname As String, ByVal unit As String) As Double

        ' Loading happens only on the first call. Later calls reuse the settings already in
        ' memory.
        If ListSettings Is Nothing Then
            ' Construct an instance of the XmlSerializer with the type of object that is being deserialized.
            Dim mySerializer As XmlSerializer = New XmlSerializer(GetType(CalvaTec.ListSettings))
            ' To read the file, create a StreamReader.
            Dim strFilePath As String = oUtility.ListsSettingsFile
            ' The reader is declared outside the Try so the Catch can close it when it was opened
            ' before the failure.
            Dim myStreamReader As IO.StreamReader = Nothing

            Try
                myStreamReader = New StreamReader(strFilePath)
                ' Call the Deserialize method and cast to the object type.
                ListSettings = CType(mySerializer.Deserialize(myStreamReader), ListSettings)
                ' Closed only on success. The Catch closes it on the failure path.
                myStreamReader.Close()
            Catch ex As Exception
                ' Any read or deserialize failure, such as a missing file or bad XML, replaces the
                ' settings with a new object filled with defaults.
                ListSettings = New CalvaTec.ListSettings
                CreateHyDrawDefaultListSettings()
                If myStreamReader IsNot Nothing Then
                    myStreamReader.Close()
                End If
            End Try

        End If

        ' The format index comes from the matching grid's Tag, so the size returned is for the
        ' format currently displayed in that panel.
        If listname.ToUpperInvariant = "PARTLIST" Then
            Dim index As Integer = PartListDataGridColumnView.Tag
            If unit.ToUpperInvariant = "INCH" Then
                Return ListSettings.Lists("PartsList").Format(index).TextSizeInch
            Else
                Return ListSettings.Lists("PartsList").Format(index).TextSizeMM
            End If
        ElseIf listname.ToUpperInvariant = "PORTLIST" Then
            Dim index As Integer = PortListDataGridView.Tag
            If unit.ToUpperInvariant = "INCH" Then
                Return ListSettings.Lists("PortsList").Format(index).TextSizeInch
            Else
                Return ListSettings.Lists("PortsList").Format(index).TextSizeMM
            End If
        ElseIf listname.ToUpperInvariant = "HOSEASSEMBLYLIST" Then
            Dim index As Integer = HoseAssemblyListDataGridView.Tag
            If unit.ToUpperInvariant = "INCH" Then
                Return ListSettings.Lists("HoseAssemblyList").Format(index).TextSizeInch
            Else
                Return ListSettings.Lists("HoseAssemblyList").Format(index).TextSizeMM
            End If
        ElseIf listname.ToUpperInvariant = "NETLIST" Then
            Dim index As Integer = NetListDataGridView.Tag
            If unit.ToUpperInvariant = "INCH" Then
                Return ListSettings.Lists("NetsList").Format(index).TextSizeInch
            Else
                Return ListSettings.Lists("NetsList").Format(index).TextSizeMM
            End If
        ElseIf listname.ToUpperInvariant = "ACTUATIONLIST" Then
            Dim index As Integer = ActuationDataGridView.Tag
            If unit.ToUpperInvariant = "INCH" Then
                Return ListSettings.Lists("ActuationList").Format(index).TextSizeInch
            Else
                Return ListSettings.Lists("ActuationList").Format(index).TextSizeMM
            End If
        ElseIf listname.ToUpperInvariant = "DESIGNLIST" Then
            Dim index As Integer = DesignListDataGridView.Tag
            If unit.ToUpperInvariant = "INCH" Then
                Return ListSettings.Lists("DesignNote").Format(index).TextSizeInch
            Else
                Return ListSettings.Lists("DesignNote").Format(index).TextSizeMM
            End If
        ElseIf listname.ToUpperInvariant = "PIPEANDTUBELIST" Then
            Dim index As Integer = Pipe_TubeDataGridColumnView.Tag
            If unit.ToUpperInvariant = "INCH" Then
                Return ListSettings.Lists("PipeAndTubeList").Format(index).TextSizeInch
            Else
                Return ListSettings.Lists("PipeAndTubeList").Format(index).TextSizeMM
            End If
        ElseIf listname.ToUpperInvariant = "HOSECONNECTORLIST" Then
            Dim index As Integer = HoseConnectorDataGridColumnView.Tag
            If unit.ToUpperInvariant = "INCH" Then
                Return ListSettings.Lists("HoseConnectorList").Format(index).TextSizeInch
            Else
                Return ListSettings.Lists("HoseConnectorList").Format(index).TextSizeMM
            End If
        End If

    End Function

#Region "Clear Path Event"
    ''' <summary>
    ''' Clears the Excel path for the parts list and disables the clear button. The text was just
    ''' emptied, so the check below always holds.
    ''' </summary>
    Private Sub BtnDeletePath_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BtnDeletePath.Click
        PartListExcelPathTxt.Text = String.Empty
        If PartListExcelPathTxt.Text.Trim = "" Then
            BtnDeletePath.Enabled = False
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Fills the pipe/tube panel from the format at oNodeIndex: column rows, header unit, upper
    ''' case, text size, heading position and sort order. It records the index in the grid's Tag,
    ''' which the heading Leave handler and GetTextSize use later.
    ''' </summary>
    Private Sub PopulatePipe_TubeListSettingsValues(ByVal oNodeIndex As Integer)
        Dim oDisplayUnit As HyDrawCAD2024_Utility.Settings.EnumUnitType
        ' oMetric False selects inch display. Widths and text size below are shown in this unit.
        If oMetric = False Then
            oDisplayUnit = HyDrawCAD2024_Utility.Settings.EnumUnitType.Inch
        Else
            oDisplayUnit = HyDrawCAD2024_Utility.Settings.EnumUnitType.mm
        End If

        ' A Nothing entry at this index leaves the panel unchanged.
        Dim oFormats As Formats = ListSettings.Lists("PipeAndTubeList").Format(oNodeIndex)
        If oFormats IsNot Nothing Then
            Pipe_TubeDataGridColumnView.Tag = oNodeIndex
            Pipe_TubeListGroup.Text = resManager.GetString("PipeAndTube") & " : " & oFormats.Name

            Dim oColumns() As Columns = oFormats.Columns
            ' Only the rows are cleared. Existing grid columns are kept.
            Pipe_TubeDataGridColumnView.Rows.Clear()
            ' Column rows are built only when NewfSettings.oprop is set. Without it the grid stays
            ' empty.
            If NewfSettings.oprop Is Nothing = False Then
                Dim strTempColAttDisplayName As String
                For iCol = 0 To oColumns.Length - 1
                    strTempColAttDisplayName = String.Empty
                    ' A column with a blank InternalName gets no row.
                    If oColumns(iCol).InternalName <> String.Empty Then
                        ' A grid column is added only when the grid has no columns at all. Once
                        ' columns exist, this never adds more.
                        If Pipe_TubeDataGridColumnView.Columns.Count = 0 Then
                            Pipe_TubeDataGridColumnView.Columns.Add(oColumns(iCol).InternalName.ToString, oColumns(iCol).Name)
                        End If
                        Dim iNewRow As Integer = Pipe_TubeDataGridColumnView.Rows.Add()
                        ' For non-design properties, the display name from the component data is
                        ' replaced by the DisplayName from the matching oprop row. No row, a null
                        ' value or a failed Select all leave it empty.
                        If oColumns(iCol).IsDesignProperty = False Then
                            strTempColAttDisplayName = CommonFunc.GetComponentDataObject().GetPropertyDisplayname(oColumns(iCol).InternalName)

                            Try
                                Dim oRows() As DataRow = NewfSettings.oprop.Select("InternalName ='" & oColumns(iCol).InternalName & "'")
                                If oRows.Length > 0 Then
                                    If Not IsDBNull(oRows(0).Item("DisplayName")) Then
                                        strTempColAttDisplayName = CStr(oRows(0).Item("DisplayName"))
                                    Else
                                        strTempColAttDisplayName = String.Empty
                                    End If
                                Else
                                    strTempColAttDisplayName = String.Empty
                                End If
                            Catch ex As Exception
                                strTempColAttDisplayName = String.Empty
                            End Try
                        Else
                            ' Design properties take their display name only from the component
                            ' data object.
                            strTempColAttDisplayName = CommonFunc.GetComponentDataObject().GetDesignPropertyDisplayName(oColumns(iCol).InternalName)
                        End If
                        ' Cell 0 falls back to the InternalName when no display name was found.
                        ' Its Tag always keeps the InternalName.
                        If strTempColAttDisplayName = String.Empty Then
                            Pipe_TubeDataGridColumnView.Rows(iNewRow).Cells(0).Tag = oColumns(iCol).InternalName
                            Pipe_TubeDataGridColumnView.Rows(iNewRow).Cells(0).Value = oColumns(iCol).InternalName
                        Else
                            Pipe_TubeDataGridColumnView.Rows(iNewRow).Cells(0).Tag = oColumns(iCol).InternalName
                            Pipe_TubeDataGridColumnView.Rows(iNewRow).Cells(0).Value = strTempColAttDisplayName
                        End If
                        ' Cell 1 shows the column's Name, with the same value kept in its Tag.
                        If strTempColAttDisplayName = String.Empty Then
                            Pipe_TubeDataGridColumnView.Rows(iNewRow).Cells(1).Tag = oColumns(iCol).Name
                            Pipe_TubeDataGridColumnView.Rows(iNewRow).Cells(1).Value = oColumns(iCol).Name
                        Else
                            Pipe_TubeDataGridColumnView.Rows(iNewRow).Cells(1).Tag = oColumns(iCol).Name
                            Pipe_TubeDataGridColumnView.Rows(iNewRow).Cells(1).Value = oColumns(iCol).Name
                        End If

                        ' Alignment is shown through the resource string for its key when one
                        ' exists. Otherwise the raw stored value is shown.
                        If resManager.GetString(oColumns(iCol).ColAlignment) <> String.Empty Then
                            Pipe_TubeDataGridColumnView.Rows(iNewRow).Cells(2).Value = resManager.GetString(oColumns(iCol).ColAlignment)
                        Else
                            Pipe_TubeDataGridColumnView.Rows(iNewRow).Cells(2).Value = oColumns(iCol).ColAlignment
                        End If

                        ' The width is shown in the display unit chosen above. Tag keeps the value
                        ' as first shown.
                        Pipe_TubeDataGridColumnView.Rows(iNewRow).Cells(3).Value = oColumns(iCol).GetWidthinCurrentUnit(oDisplayUnit)
                        Pipe_TubeDataGridColumnView.Rows(iNewRow).Cells(3).Tag = Pipe_TubeDataGridColumnView.Rows(iNewRow).Cells(3).Value
                    End If
                Next
            End If

            Pipe_TubeAddNewBtn.Enabled = True

            'Also invince the selection change event so that data gets populated
            Pipe_TubeDataGridColumnView_SelectionChanged(Nothing, Nothing)

            ' Exactly one of the two unit radio buttons is checked, set by HeaderUnit.
            If oFormats.HeaderUnit = True Then
                rBtnPipe_TubeHeaderUnit.Checked = True
            Else
                rBtnPipe_TubePropertyUnit.Checked = True
            End If

            If oFormats.UpperCase = True Then
                Pipe_TubeChkUpperCase.Checked = True
            Else
                Pipe_TubeChkUpperCase.Checked = False
            End If

            ' The text size shown matches the display unit. Inch mode shows TextSizeInch and mm
            ' mode shows TextSizeMM.
            If oDisplayUnit = HyDrawCAD2024_Utility.Settings.EnumUnitType.Inch Then
                Pipe_TubeTextSize.Value = oFormats.TextSizeInch
            Else
                Pipe_TubeTextSize.Value = oFormats.TextSizeMM
            End If

            ' Each recognised heading value checks one radio button and mirrors the value into
            ' BtnHeading.Tag. The Leave handler later copies that Tag back to the format. Any
            ' other value leaves the radios and Tag as they were.
            If oFormats.Heading = "Above" Then
                Pipe_RbtnHeaderUp.Checked = True
                HeadingCtlPipe_Tube.BtnHeading.Tag = "Above"
                Pipe_RbtnHeaderDown.Checked = False
                Pipe_RbtnNoHeader.Checked = False
            ElseIf oFormats.Heading = "Below" Then
                Pipe_RbtnHeaderDown.Checked = True
                HeadingCtlPipe_Tube.BtnHeading.Tag = "Below"
                Pipe_RbtnHeaderUp.Checked = False
                Pipe_RbtnNoHeader.Checked = False
            ElseIf oFormats.Heading = "NoHeader" Then
                Pipe_RbtnNoHeader.Checked = True
                HeadingCtlPipe_Tube.BtnHeading.Tag = "NoHeader"
                Pipe_RbtnHeaderUp.Checked = False
                Pipe_RbtnHeaderDown.Checked = False
            End If

            'Set Appearance
            CommonFunc.ChangeAppearanceOfCheckBoxForWin11(Pipe_RbtnHeaderDown)
            ' All three heading radio buttons get the same appearance change.
            CommonFunc.ChangeAppearanceOfCheckBoxForWin11(Pipe_RbtnHeaderUp)
            CommonFunc.ChangeAppearanceOfCheckBoxForWin11(Pipe_RbtnNoHeader)

            'Ascending / Descending 
            If oFormats.Ascending = True Then
                ' Ascending True checks the ascending button. Anything else checks descending.
                rBtnPipe_TubeAscending.Checked = True
            Else
                rbtnPipe_TubeDescending.Checked = True
            End If
        End If

    End Sub

End Class

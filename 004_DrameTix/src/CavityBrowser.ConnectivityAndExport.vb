Imports System.Math
Imports System.IO
Imports System.Xml
Imports System.Xml.XPath
Imports System.Text
Imports System
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Runtime
Imports Exception = System.Exception
Imports Autodesk.AutoCAD.DatabaseServices

Partial Public Class CavityBrowser
    Inherits System.Windows.Forms.UserControl

#Region "Class Member Variabes"

#End Region

#Region "Controls"
#End Region

#Region "Common Function"
    ''' <summary>
    ''' Rebuilds the tree from objManifoldHI in three passes. First every declared net gets a root
    ''' node. Then every cavity is walked: a footprint's own record pulls in every cavity whose
    ''' FootPrintID points to it, and a plain cavity is attached on its own. For each of the six
    ''' ports with a non-blank net name, the net node is found or created and the cavity is hung
    ''' under it. Last, nets left without children are removed and the roots are sorted. Every error
    ''' is swallowed, so a partial tree can remain.
    ''' </summary>
    Private Sub PopulateConnectivityBrowserHI()
        ' Disabling the control and suspending drawing keeps the user from clicking nodes that are
        ' about to be cleared; the Finally block undoes both.
        Me.Enabled = False
        ManifoldBrowserHI.BeginUpdate()
        Try
            ManifoldBrowserHI.Nodes.Clear() : ManifoldBrowserHI.ShowRootLines = True
            Dim ComponentNode4HW As TreeNode, PortNodeHW As TreeNode, PortNodeBHW As TreeNode, BHComponentNodeHW As TreeNode

            ClearCavityInfoGroupHI()

            ' Nets are numbered from 1, so a model with zero nets skips this loop, and net nodes
            ' are then created only from port net names.
            Dim iNetCount As Integer = objManifoldHI.NumberOfNets
            For iNetIndex As Integer = 1 To iNetCount
                Dim cNet As PrideLia.Net = objManifoldHI.GetNet(iNetIndex)
                ComponentNode4HW = ManifoldBrowserHI.Nodes.Add(cNet.NetName)
                Dim strNetImageKey As String = AddNetIconHI(cNet.NetName)
                With ComponentNode4HW
                    .Text = cNet.NetName
                    ' This Name is the key that the later Nodes.Item lookups use; for example, net
                    ' P1 gets the key NetName=P1. WinForms compares these keys without regard to
                    ' case, so a declared net p1 is still matched by the uppercased port net name.
                    .Name = "NetName=" & .Text
                    .EnsureVisible()
                    .ImageKey = strNetImageKey
                    .SelectedImageKey = strNetImageKey
                End With
            Next

            ' The Int16 counter limits the walk to 32767 cavities. Each node's Tag stores this
            ' same 1-based index, the one GetCavity takes.
            For index As Int16 = 1 To objManifoldHI.NumberOfCavities

                ManifoldBrowserHI.Update()
                Dim cCavity As PrideLia.Cavity = objManifoldHI.GetCavity(index)

                ' At this level only the footprint record whose CavityID equals its own
                ' FootPrintID adds nodes; footprint records with differing IDs add nothing here.
                If cCavity.IsFootPrint = True Then
                    ' IDs are trimmed and uppercased on both sides, so " fp1" and "FP1" count as
                    ' the same footprint.
                    If UCaseN(cCavity.CavityID.Trim) = UCaseN(cCavity.FootPrintID.Trim) Then

                        ' Scans every cavity again, so this pass costs n squared GetCavity calls.
                        ' The footprint record itself also matches here, because its FootPrintID
                        ' equals its CavityID.
                        For Index2 As Int16 = 1 To objManifoldHI.NumberOfCavities
                            Dim cCavity2 As PrideLia.Cavity = objManifoldHI.GetCavity(Index2)

                            If UCaseN(cCavity2.FootPrintID.Trim) = UCaseN(cCavity.CavityID.Trim) Then

                                ' Each cavity has up to six ports; a port with a blank net name is
                                ' skipped and adds no node.
                                For PrtIndex As Integer = 1 To 6
                                    Dim NetNameHI As String = UCaseN(cCavity2.GetPortNetName(PrtIndex))
                                    If Trim(NetNameHI) <> "" Then
                                        NetNameHI = "NetName=" & NetNameHI
                                        Try
                                            Try
                                                ' Nodes.Item with a string returns Nothing when no
                                                ' root carries that key, so the If below creates the
                                                ' net node; the Catch repeats the same creation if
                                                ' the lookup throws instead.
                                                ComponentNode4HW = ManifoldBrowserHI.Nodes.Item(NetNameHI)
                                                If ComponentNode4HW Is Nothing Then
                                                    ComponentNode4HW = ManifoldBrowserHI.Nodes.Add(NetNameHI)
                                                    With ComponentNode4HW
                                                        ' The text that Add set is replaced with the bare
                                                        ' uppercased net name, and Name is rebuilt from it,
                                                        ' so the node carries the key just looked up.
                                                        .Text = UCaseN(cCavity2.GetPortNetName(PrtIndex))
                                                        .Name = "NetName=" & .Text
                                                        .EnsureVisible()
                                                        Dim strNetImageKey As String = AddNetIconHI(.Text)
                                                        .ImageKey = strNetImageKey
                                                        .SelectedImageKey = strNetImageKey
                                                    End With
                                                End If
                                            Catch ex As Exception
                                                ComponentNode4HW = ManifoldBrowserHI.Nodes.Add(NetNameHI)
                                                With ComponentNode4HW
                                                    .Text = UCaseN(cCavity2.GetPortNetName(PrtIndex))
                                                    .Name = "NetName=" & .Text
                                                    .EnsureVisible()
                                                    Dim strNetImageKey As String = AddNetIconHI(.Text)
                                                    .ImageKey = strNetImageKey
                                                    .SelectedImageKey = strNetImageKey
                                                End With
                                            End Try

                                            Try

                                                PortNodeHW = Nothing
                                                ' Find with False searches only the direct children
                                                ' of the net node. When nothing matches it returns
                                                ' an empty array, indexing that array throws, and
                                                ' the Catch adds the component node, so each net it
                                                ' touches gets one footprint node per ComponentID.
                                                PortNodeHW = ComponentNode4HW.Nodes.Find(cCavity.ComponentID, False)(0)
                                                If PortNodeHW Is Nothing Then
                                                    PortNodeHW = ComponentNode4HW.Nodes.Add(cCavity.ComponentID)
                                                End If
                                            Catch ex As Exception
                                                PortNodeHW = ComponentNode4HW.Nodes.Add(cCavity.ComponentID)
                                            End Try

                                            With PortNodeHW
                                                .ImageKey = "Footprint"
                                                .SelectedImageKey = "Footprint"
                                                .Text = cCavity.ComponentID
                                                .Name = cCavity.ComponentID
                                                ' Tag holds the index of the footprint record from
                                                ' the outer loop, not the index of the cavity being
                                                ' attached.
                                                .Tag = index
                                            End With

                                            ' The cavity node label defaults to the first port's
                                            ' display name; only CV cavities replace it with
                                            ' PortApplicationName.
                                            Dim KeyName As String = cCavity2.Port1DisplayName

                                            ' The cavity type decides what is added below the
                                            ' footprint node. CV adds a cavity node plus one port
                                            ' leaf per connected port. PORT, DH and any other type
                                            ' add a cavity node only. BH adds nothing further.
                                            Select Case UCaseN(cCavity2.CavityType.Trim)

                                                Case "CV"
                                                    Try
                                                        KeyName = cCavity2.PortApplicationName
                                                        BHComponentNodeHW = Nothing
                                                        ' Find with True searches every level below the
                                                        ' footprint node by Name key, which new cavity nodes
                                                        ' set to CavityID. An empty result
                                                        ' throws, and the Catch creates the node.
                                                        BHComponentNodeHW = PortNodeHW.Nodes.Find(cCavity2.CavityID, True)(0)
                                                        If BHComponentNodeHW Is Nothing Then
                                                            BHComponentNodeHW = PortNodeHW.Nodes.Add(KeyName)
                                                            With BHComponentNodeHW
                                                                .ImageKey = "Cavity"
                                                                .SelectedImageKey = "Cavity"
                                                                .Text = KeyName
                                                                .Name = cCavity2.CavityID
                                                                .Tag = Index2
                                                            End With
                                                        End If
                                                    Catch ex As Exception
                                                        BHComponentNodeHW = PortNodeHW.Nodes.Add(KeyName)
                                                        With BHComponentNodeHW
                                                            .ImageKey = "Cavity"
                                                            .SelectedImageKey = "Cavity"
                                                            .Text = KeyName
                                                            .Name = cCavity2.CavityID
                                                            .Tag = Index2
                                                        End With
                                                    End Try

                                                    ' One leaf per connected port, labelled with that
                                                    ' port's display name; a CV cavity with ports on two
                                                    ' nets gets a leaf under each net's branch.
                                                    PortNodeBHW = BHComponentNodeHW.Nodes.Add(cCavity2.GetPortDisplayName(PrtIndex))
                                                    PortNodeBHW.Text = cCavity2.GetPortDisplayName(PrtIndex)
                                                    PortNodeBHW.ImageKey = "Port"

                                                Case "PORT"
                                                    Try
                                                        BHComponentNodeHW = Nothing
                                                        BHComponentNodeHW = PortNodeHW.Nodes.Find(cCavity2.CavityID, True)(0)
                                                        If BHComponentNodeHW Is Nothing Then
                                                            BHComponentNodeHW = PortNodeHW.Nodes.Add(KeyName)
                                                            With BHComponentNodeHW
                                                                .ImageKey = "Cavity"
                                                                .SelectedImageKey = "Cavity"
                                                                .Text = KeyName
                                                                .Name = cCavity2.CavityID
                                                                .Tag = Index2
                                                            End With
                                                        End If
                                                    Catch ex As Exception
                                                        BHComponentNodeHW = PortNodeHW.Nodes.Add(KeyName)
                                                        With BHComponentNodeHW
                                                            .ImageKey = "Cavity"
                                                            .SelectedImageKey = "Cavity"
                                                            .Text = KeyName
                                                            .Name = cCavity2.CavityID
                                                            .Tag = Index2
                                                        End With
                                                    End Try

                                                ' BH cavities add no cavity node, so under their net
                                                ' only the footprint node appears.
                                                Case "BH"

                                                Case "DH"
                                                    Try
                                                        BHComponentNodeHW = Nothing
                                                        BHComponentNodeHW = PortNodeHW.Nodes.Find(cCavity2.CavityID, True)(0)
                                                        If BHComponentNodeHW Is Nothing Then
                                                            BHComponentNodeHW = PortNodeHW.Nodes.Add(KeyName)
                                                            With BHComponentNodeHW
                                                                .ImageKey = "Cavity"
                                                                .SelectedImageKey = "Cavity"
                                                                .Text = KeyName
                                                                .Name = cCavity2.CavityID
                                                                .Tag = Index2
                                                            End With
                                                        End If
                                                    Catch ex As Exception
                                                        BHComponentNodeHW = PortNodeHW.Nodes.Add(KeyName)
                                                        With BHComponentNodeHW
                                                            .ImageKey = "Cavity"
                                                            .SelectedImageKey = "Cavity"
                                                            .Text = KeyName
                                                            .Name = cCavity2.CavityID
                                                            .Tag = Index2
                                                        End With
                                                    End Try

                                                Case Else
                                                    Try
                                                        BHComponentNodeHW = Nothing
                                                        BHComponentNodeHW = PortNodeHW.Nodes.Find(cCavity2.CavityID, True)(0)
                                                        If BHComponentNodeHW Is Nothing Then
                                                            BHComponentNodeHW = PortNodeHW.Nodes.Add(KeyName)
                                                            With BHComponentNodeHW
                                                                .ImageKey = "Cavity"
                                                                .SelectedImageKey = "Cavity"
                                                                .Text = KeyName
                                                                .Name = cCavity2.CavityID
                                                                .Tag = Index2
                                                            End With
                                                        End If
                                                    Catch ex As Exception
                                                        BHComponentNodeHW = PortNodeHW.Nodes.Add(KeyName)
                                                        With BHComponentNodeHW
                                                            .ImageKey = "Cavity"
                                                            .SelectedImageKey = "Cavity"
                                                            .Text = KeyName
                                                            .Name = cCavity2.CavityID
                                                            .Tag = Index2
                                                        End With
                                                    End Try

                                            End Select
                                        Catch ex As Exception
                                        End Try

                                    End If
                                Next

                            End If
                        Next
                    End If

                Else
                    ' The same cavity as cCavity, fetched again. Non-footprint cavities hang
                    ' directly under the net node, labelled by ComponentID.
                    Dim cCavity3 As PrideLia.Cavity = objManifoldHI.GetCavity(index)
                    ' Works per port, so a cavity connected to three nets appears under three net
                    ' nodes.
                    For PortIndex As Integer = 1 To 6
                        ' Update repaints any invalidated area of the tree, while drawing of the
                        ' new nodes stays suspended by BeginUpdate.
                        ManifoldBrowserHI.Update()
                        Dim NetNameHI As String = UCaseN(cCavity3.GetPortNetName(PortIndex))

                        If Trim(NetNameHI) <> "" Then
                            NetNameHI = "NetName=" & NetNameHI
                            Try
                                ComponentNode4HW = Nothing
                                Try
                                    ComponentNode4HW = ManifoldBrowserHI.Nodes.Item(NetNameHI)
                                    If ComponentNode4HW Is Nothing Then
                                        ComponentNode4HW = ManifoldBrowserHI.Nodes.Add(NetNameHI)
                                        With ComponentNode4HW
                                            .Text = UCaseN(cCavity3.GetPortNetName(PortIndex))
                                            .Name = "NetName=" & .Text
                                            .EnsureVisible()
                                            Dim strNetImageKey As String = AddNetIconHI(.Text)
                                            .ImageKey = strNetImageKey
                                            .SelectedImageKey = strNetImageKey
                                        End With
                                    End If
                                Catch ex As Exception
                                    ComponentNode4HW = ManifoldBrowserHI.Nodes.Add(NetNameHI)
                                    With ComponentNode4HW
                                        .Text = UCaseN(cCavity3.GetPortNetName(PortIndex))
                                        .Name = "NetName=" & .Text
                                        .EnsureVisible()
                                        Dim strNetImageKey As String = AddNetIconHI(.Text)
                                        .ImageKey = strNetImageKey
                                        .SelectedImageKey = strNetImageKey
                                    End With
                                End Try

                                ' Component ID is the visible label of the cavity node, while its
                                ' Name holds CavityID.
                                Dim NodeKey As String = cCavity3.ComponentID
                                Select Case UCaseN(cCavity3.CavityType.Trim)

                                    Case "CV"
                                        Try
                                            BHComponentNodeHW = Nothing
                                            ' For CV the lookup uses CavityID, which is what new
                                            ' nodes store in Name, and it searches all levels
                                            ' below the net node. A cavity whose several ports
                                            ' share one net therefore keeps one node and collects
                                            ' one port leaf per port.
                                            BHComponentNodeHW = ComponentNode4HW.Nodes.Find(cCavity3.CavityID, True)(0)
                                            If BHComponentNodeHW Is Nothing Then
                                                BHComponentNodeHW = ComponentNode4HW.Nodes.Add(NodeKey)
                                                With BHComponentNodeHW
                                                    .ImageKey = "Cavity"
                                                    .SelectedImageKey = "Cavity"
                                                    .Text = NodeKey
                                                    .Name = cCavity3.CavityID
                                                    .Tag = index
                                                End With
                                            End If
                                        Catch ex As Exception
                                            BHComponentNodeHW = ComponentNode4HW.Nodes.Add(NodeKey)
                                            With BHComponentNodeHW
                                                .ImageKey = "Cavity"
                                                .SelectedImageKey = "Cavity"
                                                .Text = NodeKey
                                                .Name = cCavity3.CavityID
                                                .Tag = index
                                            End With
                                        End Try

                                        PortNodeBHW = BHComponentNodeHW.Nodes.Add(cCavity3.GetPortDisplayName(PortIndex))
                                        PortNodeBHW.Text = cCavity3.GetPortDisplayName(PortIndex)
                                        PortNodeBHW.ImageKey = "Port"
                                        ' Port leaves here also set SelectedImageKey, so the icon
                                        ' stays the same when the leaf is selected.
                                        PortNodeBHW.SelectedImageKey = "Port"

                                    Case "PORT"
                                        Try
                                            BHComponentNodeHW = Nothing
                                            ' PORT and DH look up by CavityID, as CV does;
                                            ' when the search comes back empty, the
                                            ' Catch adds a new node.
                                            BHComponentNodeHW = ComponentNode4HW.Nodes.Find(cCavity3.CavityID, True)(0)
                                            If BHComponentNodeHW Is Nothing Then
                                                BHComponentNodeHW = ComponentNode4HW.Nodes.Add(NodeKey)
                                                With BHComponentNodeHW
                                                    .ImageKey = "Cavity"
                                                    .SelectedImageKey = "Cavity"
                                                    .Text = NodeKey
                                                    .Name = cCavity3.CavityID
                                                    .Tag = index
                                                End With
                                            End If
                                        Catch ex As Exception
                                            BHComponentNodeHW = ComponentNode4HW.Nodes.Add(NodeKey)
                                            With BHComponentNodeHW
                                                .ImageKey = "Cavity"
                                                .SelectedImageKey = "Cavity"
                                                .Text = NodeKey
                                                .Name = cCavity3.CavityID
                                                .Tag = index
                                            End With
                                        End Try

                                    ' As in the footprint pass, BH cavities add nothing under the
                                    ' net.
                                    Case "BH"

                                    Case "DH"
                                        Try
                                            BHComponentNodeHW = Nothing
                                            BHComponentNodeHW = ComponentNode4HW.Nodes.Find(cCavity3.CavityID, True)(0)
                                            If BHComponentNodeHW Is Nothing Then
                                                BHComponentNodeHW = ComponentNode4HW.Nodes.Add(NodeKey)
                                                With BHComponentNodeHW
                                                    .ImageKey = "Cavity"
                                                    .SelectedImageKey = "Cavity"
                                                    .Text = NodeKey
                                                    .Name = cCavity3.CavityID
                                                    .Tag = index
                                                End With
                                            End If
                                        Catch ex As Exception
                                            BHComponentNodeHW = ComponentNode4HW.Nodes.Add(NodeKey)
                                            With BHComponentNodeHW
                                                .ImageKey = "Cavity"
                                                .SelectedImageKey = "Cavity"
                                                .Text = NodeKey
                                                .Name = cCavity3.CavityID
                                                .Tag = index
                                            End With
                                        End Try

                                    Case Else
                                        Try
                                            BHComponentNodeHW = Nothing
                                            ' Same CavityID lookup as CV, but no port leaves are
                                            ' added for these types.
                                            BHComponentNodeHW = ComponentNode4HW.Nodes.Find(cCavity3.CavityID, True)(0)
                                            If BHComponentNodeHW Is Nothing Then
                                                BHComponentNodeHW = ComponentNode4HW.Nodes.Add(NodeKey)
                                                With BHComponentNodeHW
                                                    .ImageKey = "Cavity"
                                                    .SelectedImageKey = "Cavity"
                                                    .Text = NodeKey
                                                    .Name = cCavity3.CavityID
                                                    .Tag = index
                                                End With
                                            End If
                                        Catch ex As Exception
                                            BHComponentNodeHW = ComponentNode4HW.Nodes.Add(NodeKey)
                                            With BHComponentNodeHW
                                                .ImageKey = "Cavity"
                                                .SelectedImageKey = "Cavity"
                                                .Text = NodeKey
                                                .Name = cCavity3.CavityID
                                                .Tag = index
                                            End With
                                        End Try

                                End Select
                            Catch ex As Exception
                            End Try

                        End If
                    Next
                End If

            Next

            ' Removal runs from the last root to the first, because Remove shifts later indexes
            ' down and a forward loop would skip the node after each removed one.
            Dim itemColl As TreeNode
            For nodeIndex As Integer = ManifoldBrowserHI.Nodes.Count - 1 To 0 Step -1
                itemColl = ManifoldBrowserHI.Nodes(nodeIndex)
                If itemColl IsNot Nothing Then
                    ' A net declared in the model but used by no port has no children here and is
                    ' dropped from the tree.
                    If itemColl.Nodes.Count = 0 Then
                        itemColl.Remove()
                    End If
                End If
            Next

            ' Sorting happens after the empty nets are gone, so only populated nets are ordered.
            RenameNetsSeriallyAscending()

        Catch ex As Exception
        Finally
            ' Runs even after a swallowed exception, so drawing always resumes and the control is
            ' always re-enabled.
            ManifoldBrowserHI.EndUpdate()
            ManifoldBrowserHI.Refresh()
            IsCavityBrowserHI = False
            Me.Enabled = True
        End Try
    End Sub

    ''' <summary>
    ''' Installs NodeSorter as the tree's comparer and sorts the tree; no node text is changed here.
    ''' </summary>
    Private Sub RenameNetsSeriallyAscending()
        ManifoldBrowserHI.TreeViewNodeSorter = New NodeSorter
        ManifoldBrowserHI.Sort()
    End Sub

    ''' <summary>
    ''' Draws the net icon resource onto a new 16 by 16 bitmap, stores it in BrowserImageList under
    ''' ConnectionHI plus the net name, and returns that key; for net P1 the key is ConnectionHIP1.
    ''' Any failure returns the key Connection instead.
    ''' </summary>
    Private Function AddNetIconHI(ByVal strNet As String) As String
        Try

            ' An undefined net is mapped to the empty name, so it uses the single key
            ' ConnectionHI; the check ignores case.
            If UCaseN(strNet) = UCaseN("Net Not Defined") Then strNet = ""
            Dim newColor As Color = Color.Red
            Dim bmp As Bitmap
            Dim g As Graphics
            bmp = New Bitmap(16, 16)
            g = Graphics.FromImage(bmp)   'create the new image

            Using netIcon As Icon = My.Resources.net, netBmp As Bitmap = netIcon.ToBitmap
                g.DrawImage(netBmp, 0, 0)
            End Using

            newColor = New Color
            Try
                ' Removing an existing image first means each call replaces that net's icon rather
                ' than adding a second image under the same key; a failed removal is ignored.
                If BrowserImageList.Images.ContainsKey("ConnectionHI" & strNet) Then
                    BrowserImageList.Images.RemoveByKey("ConnectionHI" & strNet)
                End If
            Catch ex As Exception
            End Try

            BrowserImageList.Images.Add("ConnectionHI" & strNet, bmp)

            g.Dispose()
            g = Nothing
            bmp = Nothing

            ' The same key is used for both ImageKey and SelectedImageKey of the net node.
            AddNetIconHI = "ConnectionHI" & strNet
        Catch ex As Exception
            AddNetIconHI = "Connection"
        End Try
    End Function

    ''' <summary>
    ''' Shows the net panel and hides the cavity tabs; showCavityInfoControlHI does the reverse, so
    ''' one of the two is visible at a time.
    ''' </summary>
    Private Sub ShowNetInfoControlHI()
        TabControl3.Visible = False
        CollBoxNetInfoHW.Visible = True
    End Sub

    Private Sub showCavityInfoControlHI()
        TabControl3.Visible = True
        CollBoxNetInfoHW.Visible = False
    End Sub

    ''' <summary>
    ''' Resets the browser to an empty state: clears the cavity info group, rebuilds the parent
    ''' nodes, then empties the children of the components and external ports nodes. Any failure
    ''' silently skips the remaining steps.
    ''' </summary>
    Public Sub InitilizeStoredDataHI()

        Try

            ClearCavityInfoGroupHI()
            PopulateParentNodesHI()
            ComponentsNodeHI.Nodes.Clear()
            ExternalPortsNodeHI.Nodes.Clear()

        Catch ex As Exception
        End Try

        Try

        Catch ex As Exception
            MsgBox(ex.Message)
        Finally
        End Try

    End Sub

    ''' <summary>
    ''' Uppercases with a fixed culture object rather than the thread's culture, so a comparison
    ''' gives the same result whatever culture the thread runs under. Callers apply it to both sides
    ''' of each comparison. A Nothing input raises NullReferenceException, which the callers' Try
    ''' blocks absorb.
    ''' </summary>
    Public Function UCaseN(ByVal Input As String) As String
        Return Input.ToUpper(New System.Globalization.CultureInfo(1))
    End Function

    ''' <summary>
    ''' Filling when expanded lets the group take the remaining space; when collapsed, docking to
    ''' the top returns it to the top edge.
    ''' </summary>
    Private Sub cGroupCompPortHI_ExpandedOrCollapsed(ByVal sender As Object, ByVal Expanded As Boolean) Handles cGroupCompPortHI.ExpandedOrCollapsed
        If Expanded Then
            cGroupCompPortHI.Dock = DockStyle.Fill
        Else
            cGroupCompPortHI.Dock = DockStyle.Top
        End If
    End Sub

    ''' <summary>
    ''' Turns the five predefined XML entities back into their characters; for example, "A &amp;lt;
    ''' B &amp;amp; C" becomes "A &lt; B &amp; C".
    ''' </summary>
    Private Function RestoreSpecialCharatersInXmlString(ByVal s As String) As String
        ' first restore xml file special characaters

        s = s.Replace("&lt;", "<")
        s = s.Replace("&gt;", ">")
        s = s.Replace("&quot;", Chr(34))
        s = s.Replace("&apos;", "'")
        s = s.Replace("&amp;", "&")

        Return s
    End Function
    ''' <summary>
    ''' Doubles every ampersand so Windows Forms labels show it literally rather than as a mnemonic
    ''' marker: "R&amp;D" becomes "R&amp;&amp;D" and displays as R&amp;D.
    ''' </summary>
    Private Function ShowAmpersAndinString(ByVal s As String) As String
        s = s.Replace("&", "&&")
        Return s
    End Function
#End Region

#Region "Events"

    ''' <summary>
    ''' Tab switches refresh the browser through UpdateCavityBrowser.
    ''' </summary>
    Private Sub TabControlCavityNetHS_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TabControlCavityNetHS.SelectedIndexChanged
        UpdateCavityBrowser()
    End Sub

    ''' <summary>
    ''' Validates the model, writes form values and fixed settings into it, then asks for a file
    ''' name and saves the model as XML. Before anything else it reads the de-DE decimal separator,
    ''' a comma, and writes it into the model.
    ''' </summary>
    Private Sub Export_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Export.Click
        Dim culture As New System.Globalization.CultureInfo("de-DE")
        Dim appCulture As Globalization.CultureInfo = Nothing
        Dim appUICulture As Globalization.CultureInfo = Nothing

        ' The current cultures are saved so they can be put back right after the separator has
        ' been read.
        appCulture = Threading.Thread.CurrentThread.CurrentCulture
        appUICulture = Threading.Thread.CurrentThread.CurrentUICulture
        ' Change Culture so Decimal Separator better selected for target market
        System.Threading.Thread.CurrentThread.CurrentCulture = culture
        System.Threading.Thread.CurrentThread.CurrentUICulture = culture

        ' Only the separator string is kept; the thread culture is restored on the next lines, so
        ' the rest of AutoCAD keeps its own number format.
        objManifoldHI.DecimalSeparatorForOutPut = System.Threading.Thread.CurrentThread.CurrentCulture.NumberFormat.NumberDecimalSeparator

        ' Re-Change to current Application Culture
        System.Threading.Thread.CurrentThread.CurrentCulture = appCulture
        System.Threading.Thread.CurrentThread.CurrentUICulture = appUICulture

        Dim bModelValidHF As Boolean = True
        Dim enableBul As Boolean = False

        Me.Enabled = False

        ' The status message stays visible through validation and export, and it is hidden on both
        ' the error exit and the normal end.
        Dim Cmd As New HyDrawCAD_CommonFunction.CCommand
        Cmd.ShowStatusMessage(resManager.GetString("ValidatingInput"))

        ' Both checks return an empty string when they find nothing; any text they return is an
        ' error description.
        Dim strNwVallInfo As String = ChkForSameItemID()
        Dim strNetList As String = ChkNetList()

        ' Merges the two reports. When both are non-empty, the result is the item-ID errors, a
        ' line break, then the net-list errors; when only one is non-empty, it is used alone.
        If strNwVallInfo <> String.Empty Then
            If strNetList <> String.Empty Then
                strNwVallInfo = strNwVallInfo & Environment.NewLine & strNetList
            End If
        Else
            If strNetList <> String.Empty Then
                strNwVallInfo = strNetList
            End If
        End If

        ' On any validation error the export stops here, before any model values or settings are
        ' changed.
        If strNwVallInfo <> String.Empty Then
            MsgBox(resManager.GetString("FixTheFollowingErrorAndResubmit") & Environment.NewLine _
                   + Environment.NewLine + strNwVallInfo, , PublicFunctions.msgboxCaption)
            Me.Enabled = True
            Me.Cursor = Cursors.Default
            Cmd.HideStausMessage()
            Exit Sub
        End If

        ' From here the model is written in a fixed order: block material, page data, component
        ' and orifice data, then the design defaults read back from the model.
        objManifoldHI.BlockMaterial = BlankSizeComb.Text
        ' Populate document property
        PopulatePageSheet()
        SaveQMDataToComponentPortAndOrificesymbol()
        ' Reads its values from objManifoldHI after the preceding steps have run, so it stores
        ' what those steps left in the model.
        SaveDesignDefaultSettings()

        addcavityToMountingHole()
        ' All emboss texts are cleared before AddStampingText, so repeated exports rebuild the set
        ' instead of adding to it.
        objManifoldHI.RemoveAllEmbossTexts()
        AddStampingText()

        objManifoldHI.MaterialXSectionListName = BlankSizeComb.Text
        ' These cost factors and the axis count are set to the same constants on every export,
        ' overwriting whatever the model held.
        objManifoldHI.CostFactorBlockSize = 100
        objManifoldHI.CostFactorDrillLength = 10
        objManifoldHI.NumberOfAxis = 3

        Cmd.UpdateStausMessage(resManager.GetString("ExportingInputAsAFile"))
        ' Cancelling the save dialog writes no file, but the model changes above stay in place.
        ExportFileAsXML()
        Cmd.HideStausMessage()
        Me.Enabled = True
        Me.Cursor = Cursors.Default
    End Sub
    ''' <summary>
    ''' Copies design defaults from the model into My.Settings. They reach disk only when
    ''' ExportFileAsXML calls My.Settings.Save after the user confirms the dialog. A failure
    ''' part-way keeps the settings copied before it.
    ''' </summary>
    Private Sub SaveDesignDefaultSettings()
        Try
            My.Settings.TitleCheckedBy = objManifoldHI.TitleCheckedBy
            My.Settings.TitleApprovedBy = objManifoldHI.TitleApprovedBy
            My.Settings.TitleDrawnBy = objManifoldHI.TitleDrawnBy
            My.Settings.MountingFace = objManifoldHI.MountingFace
            ' The comparison is exact, so any other projection text leaves IsFirstAngle as it was.
            If objManifoldHI.ProjectionType = "Third Angle" Then
                My.Settings.IsFirstAngle = 0
            ElseIf objManifoldHI.ProjectionType = "First Angle" Then
                My.Settings.IsFirstAngle = 1
            End If
            My.Settings.XDrillLibraryName = objManifoldHI.XDrillLibraryName
            My.Settings.MaterialXSectionListName = objManifoldHI.MaterialXSectionListName
            ' Inch models store into the inch pair and all others into the metric pair, so each
            ' unit system keeps its own wall thickness and clearance.
            If objManifoldHI.LengthUnit = "Inch" Then
                My.Settings.WallThicknessInch = objManifoldHI.MCAllwInnerBlockThick
                My.Settings.ComponentClearanceInch = objManifoldHI.MCAllwSurfaceThick
            Else
                My.Settings.WallThicknessMetric = objManifoldHI.MCAllwInnerBlockThick
                My.Settings.ComponentClearanceMetric = objManifoldHI.MCAllwSurfaceThick
            End If
            My.Settings.SlendernessRatio = objManifoldHI.SlendernessRatio
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Suggests the drawing's file name with an xml extension in the folder used last time, then
    ''' writes the model if the user confirms.
    ''' </summary>
    Private Sub ExportFileAsXML()
        Dim strFilePath As String = System.Environment.GetFolderPath(System.Environment.SpecialFolder.ApplicationData) & "\" & objManifoldHI.DWGNumber & "_Rev1.xml"
        Dim saveFileDialog1 As New SaveFileDialog()
        saveFileDialog1.Filter = " (.xml)|*.xml"
        saveFileDialog1.Title = resManager.GetString("SaveInputFile")
        saveFileDialog1.RestoreDirectory = True
        saveFileDialog1.CheckPathExists = True
        saveFileDialog1.OverwritePrompt = True
        ' Splitting on backslash and taking the last part gives the bare name: C:\Work\Block1.dwg
        ' becomes Block1.dwg, then Block1.xml. acDoc must be set, or its Name cannot be read.
        Dim strArrPath() As String = acDoc.Name.Split(New Char() {"\"c})
        Dim strFileName As String = strArrPath(strArrPath.Length - 1)
        strFileName = IO.Path.ChangeExtension(strFileName, ".xml")
        saveFileDialog1.FileName = strFileName
        ' The first export starts on the desktop and records it; later exports start where the
        ' last file was saved.
        If My.Settings.InitialDirectoryPath = String.Empty Then
            saveFileDialog1.InitialDirectory = System.Environment.GetFolderPath(System.Environment.SpecialFolder.Desktop)
            My.Settings.InitialDirectoryPath = saveFileDialog1.InitialDirectory
        Else
            saveFileDialog1.InitialDirectory = My.Settings.InitialDirectoryPath
        End If

        If saveFileDialog1.ShowDialog() = DialogResult.OK Then
            ' The folder is recorded and the settings saved before writing, so the folder is kept
            ' even if WriteToXML fails.
            My.Settings.InitialDirectoryPath = System.IO.Path.GetDirectoryName(saveFileDialog1.FileName)
            My.Settings.Save()
            Try
                ' A write error is reported in a message box and does not propagate out of this
                ' method.
                objManifoldHI.WriteToXML(saveFileDialog1.FileName)
            Catch ex As Exception
                MsgBox(resManager.GetString("FollowingErrorOccurredWhileSavingTheFile") & Environment.NewLine & ex.Message, , PublicFunctions.msgboxCaption)
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Sets the resource manager on the dialog class before building the dialog, then shows the
    ''' dialog modally with the model, the net lists and the emboss texts.
    ''' </summary>
    Private Sub BtnReport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnReport.Click
        frmCheckDesign4Schematic.SetResourceManager(resManager)
        Dim frmExceptionsHI As New frmCheckDesign4Schematic(objManifoldHI, NetLists, EmbossTextCollHI)
        frmExceptionsHI.ShowDialog()
        frmExceptionsHI = Nothing
    End Sub

    ''' <summary>
    ''' The three mounting options map to hole settings: none gives 0 holes, threaded gives 2 holes
    ''' that are not through, and through gives 2 through holes. These handlers do not test Checked,
    ''' so they also run when their button is unchecked.
    ''' </summary>
    Private Sub NoneRdioBtn_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NoneRdioBtn.CheckedChanged
        MountingHole.IsThrough = False
        MountingHole.NoOfHoles = 0
    End Sub

    Private Sub ThrdedRdBtn_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ThrdedRdBtn.CheckedChanged
        MountingHole.IsThrough = False
        MountingHole.NoOfHoles = 2
    End Sub

    Private Sub thruRdBtn_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles thruRdBtn.CheckedChanged
        MountingHole.IsThrough = True
        MountingHole.NoOfHoles = 2
    End Sub

#End Region

#Region " Private Variables "

#End Region

End Class ' CavityBrowser

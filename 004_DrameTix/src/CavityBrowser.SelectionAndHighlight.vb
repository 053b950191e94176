#Region "References"
Imports System.Xml
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices.Core
Imports HyDrawCAD_Exception.CustomException
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports VestUtility
Imports VelviNex
Imports HyDrawCAD.CommonFunction
Imports HyDrawCAD_NetList
Imports System.Drawing
#End Region

Partial Public Class CavityBrowser
    Inherits System.Windows.Forms.UserControl


#Region "Variables"

#End Region

#Region "Functions"
    ''' <summary>
    ''' Searches components, then ports, then orifices and returns the first match's StampingText. A
    ''' footprint matches a component by its ComponentID against the symbol ItemID; other cavities
    ''' match by CavityID against CavityGUID. The port and orifice loops always match by CavityID.
    ''' With no match the ComponentID is returned.
    ''' </summary>
    Private Function GetStampingText(ByVal oCav As Cavity) As String
        For Index As Integer = 0 To hydSysComp.Count - 1 Step 1
            ' IsFootPrint only selects the match key for components; it does not stop the port and
            ' orifice searches below.
            If oCav.IsFootPrint Then
                If oCav.ComponentID = hydSysComp.Item(Index).Symbol.ItemID.Value Then
                    Return hydSysComp.Item(Index).InternalProperties.Item("StampingText").Value
                End If
            Else
                If oCav.CavityID = hydSysComp.Item(Index).ModelData.Item("CavityGUID").Value Then
                    Return hydSysComp.Item(Index).InternalProperties.Item("StampingText").Value
                End If
            End If
        Next
        For Index As Integer = 0 To hydSysPort.Count - 1 Step 1
            If oCav.CavityID = hydSysPort.Item(Index).ModelData.Item("CavityGUID").Value Then
                Return hydSysPort.Item(Index).InternalProperties.Item("StampingText").Value
            End If
        Next
        For Index As Integer = 0 To hydSysOrifice.Count - 1 Step 1
            If oCav.CavityID = hydSysOrifice.Item(Index).ModelData.Item("CavityGUID").Value Then
                Return hydSysOrifice.Item(Index).InternalProperties.Item("StampingText").Value
            End If
        Next
        Return oCav.ComponentID
    End Function
    ''' <summary>
    ''' Returns the first non-blank FaceConstraints value across components, ports and orifices,
    ''' matched by CavityGUID, converted to Integer on return. A match whose value is blank is
    ''' skipped and the search goes on, so a later port or orifice can still supply the value; with
    ''' none found the cavity's own FacePreference is used.
    ''' </summary>
    Private Function GetFacePreferancefromQM(ByVal oCav As Cavity) As Integer
        For Index As Integer = 0 To hydSysComp.Count - 1 Step 1
            If oCav.CavityID = hydSysComp.Item(Index).ModelData.Item("CavityGUID").Value Then
                If hydSysComp.Item(Index).InternalProperties.Item("FaceConstraints").Value.Trim <> "" Then _
                    Return hydSysComp.Item(Index).InternalProperties.Item("FaceConstraints").Value
            End If
        Next
        For Index As Integer = 0 To hydSysPort.Count - 1 Step 1
            If oCav.CavityID = hydSysPort.Item(Index).ModelData.Item("CavityGUID").Value Then
                If hydSysPort.Item(Index).InternalProperties.Item("FaceConstraints").Value.Trim <> "" Then _
                    Return hydSysPort.Item(Index).InternalProperties.Item("FaceConstraints").Value
            End If
        Next
        For Index As Integer = 0 To hydSysOrifice.Count - 1 Step 1
            If oCav.CavityID = hydSysOrifice.Item(Index).ModelData.Item("CavityGUID").Value Then
                If hydSysOrifice.Item(Index).InternalProperties.Item("FaceConstraints").Value.Trim <> "" Then _
                    Return hydSysOrifice.Item(Index).InternalProperties.Item("FaceConstraints").Value
            End If
        Next
        Return oCav.FacePreference
    End Function
    ''' <summary>
    ''' Walks the tree to three levels and shades Cavity and Footprint nodes whose text is in
    ''' cavityCollHI, resetting the rest to the components node's colour. Below the top level,
    ''' Cavity nodes under a Footprint node are left as they are; nodes deeper than the third level
    ''' are never visited.
    ''' </summary>
    Private Sub UpdateBrowserforInsertedCavityHI()
        Dim m_Node As TreeNode
        For Each m_Node In ManifoldBrowserHI.Nodes
            If m_Node.ImageKey = "Cavity" Or m_Node.ImageKey = "Footprint" Then
                If IsCavityExistsHI(m_Node.Text, cavityCollHI) Then
                    m_Node.BackColor = Color.LightGray
                Else
                    m_Node.BackColor = ComponentsNodeHI.BackColor
                End If
            End If
            If m_Node.Nodes.Count > 0 Then
                Dim LvlOne_Node As TreeNode
                For Each LvlOne_Node In m_Node.Nodes
                    ' Example: a Cavity node whose parent is a Footprint node fails the first test
                    ' and is not a Footprint, so its colour is left unchanged.
                    If (LvlOne_Node.ImageKey = "Cavity" And LvlOne_Node.Parent.ImageKey <> "Footprint") Or LvlOne_Node.ImageKey = "Footprint" Then
                        If IsCavityExistsHI(LvlOne_Node.Text, cavityCollHI) Then
                            LvlOne_Node.BackColor = Color.LightGray
                        Else
                            LvlOne_Node.BackColor = ComponentsNodeHI.BackColor
                        End If
                    End If
                    If LvlOne_Node.Nodes.Count > 0 Then
                        Dim LvlTwo_Node As TreeNode
                        For Each LvlTwo_Node In LvlOne_Node.Nodes
                            If (LvlTwo_Node.ImageKey = "Cavity" And LvlTwo_Node.Parent.ImageKey <> "Footprint") Or LvlTwo_Node.ImageKey = "Footprint" Then
                                If IsCavityExistsHI(LvlTwo_Node.Text, cavityCollHI) Then
                                    LvlTwo_Node.BackColor = Color.LightGray
                                Else
                                    LvlTwo_Node.BackColor = ComponentsNodeHI.BackColor
                                End If
                            End If
                        Next
                    End If
                Next
            End If
        Next
        ManifoldBrowserHI.Refresh()
    End Sub
    ''' <summary>
    ''' Trims both names and passes them through UCaseN before comparing, stopping at the first
    ''' match. A Nothing array, an empty array (LBound 0, UBound -1, so no passes) and Nothing
    ''' entries all give False.
    ''' </summary>
    Private Function IsCavityExistsHI(ByVal cavName As String, ByVal coll As String()) As Boolean
        Dim flag As Boolean = False
        If Not coll Is Nothing Then
            For i As Integer = LBound(coll) To UBound(coll)
                If Not coll(i) Is Nothing Then
                    If UCaseN(cavName.Trim) = UCaseN(coll(i).Trim) Then
                        flag = True
                        Exit For
                    End If
                End If
            Next
        End If
        Return flag
    End Function
    Private Sub ClearCavityInfoGroupHI()
        Me.DGVCavityInfo.Rows.Clear()
        Me.GroupCavInfoHI.Text = ""
        Me.dataGridNetInfoHI.Rows.Clear()
    End Sub
    ''' <summary>
    ''' Fills the info panel from the node's image key. Footprint and Cavity nodes load the cavity
    ''' whose index is held in the node's Tag. Connection nodes treat the node text as a net name
    ''' and fill the net grid, the connector type and the highlight. Any other node disables the
    ''' group and stops. Errors are shown in a message box.
    ''' </summary>
    Private Sub ManifoldBrowserHI_AfterSelect(ByVal sender As Object, ByVal e As TreeViewEventArgs) Handles ManifoldBrowserHI.AfterSelect
        Try
            acDoc = Core.Application.DocumentManager.MdiActiveDocument
            Dim m_Node As TreeNode = e.Node
            If m_Node Is Nothing Then
                Exit Sub
            End If
            If Me.UpdateReuiredforNewCavityHI Then
                Me.UpdateReuiredforNewCavityHI = False
            End If
            ' Cleared before any branch, so stale rows from the previous node never stay visible.
            ClearCavityInfoGroupHI()
            Dim m_CurNodeCavity As Cavity = Nothing
            Dim m_RepresentActualCavity As Cavity = Nothing
            If m_Node.ImageKey.ToLowerInvariant = "Footprint".ToLowerInvariant Then
                Me.GroupCavInfoHI.Enabled = True
                showCavityInfoControlHI()
                ' The Tag holds a cavity index that must fit in a Short; a Tag that cannot be
                ' converted raises an error and ends in the message box.
                m_CurNodeCavity = objManifoldHI.GetCavity(CShort(m_Node.Tag))
                m_RepresentActualCavity = objManifoldHI.GetCavityByCavityID(m_CurNodeCavity.FootPrintID)
            ElseIf m_Node.ImageKey.ToLowerInvariant = "Cavity".ToLowerInvariant Then
                Me.GroupCavInfoHI.Enabled = True
                showCavityInfoControlHI()
                m_CurNodeCavity = objManifoldHI.GetCavity(CShort(m_Node.Tag))
                If m_CurNodeCavity.IsFootPrint Then
                    m_RepresentActualCavity = objManifoldHI.GetCavityByCavityID(m_CurNodeCavity.FootPrintID)
                Else
                    m_RepresentActualCavity = m_CurNodeCavity
                End If
            ElseIf m_Node.ImageKey.StartsWith("Connection") Then
                ShowNetInfoControlHI()
                PopulateNetInfoFromHS(m_Node.Text.Trim)
                PopulateConnectionType(m_Node.Text.Trim)
                HighLightUnhighlightNet(m_Node.Text.Trim)
            Else
                GroupCavInfoHI.Enabled = False
                m_CurNodeCavity = Nothing
                m_RepresentActualCavity = Nothing
                Exit Sub
            End If
            If Not m_CurNodeCavity Is Nothing Then
                Dim sStr As String = ""
                ' CV cavities label with PortApplicationName, others with Port1DisplayName. Only a
                ' footprint cavity reached through a Cavity node shows "ComponentID-label" in the
                ' header; every other case shows the ComponentID alone.
                If m_CurNodeCavity.CavityType = "CV" Then
                    sStr = m_CurNodeCavity.PortApplicationName
                Else
                    sStr = m_CurNodeCavity.Port1DisplayName
                End If
                If m_Node.ImageKey.ToLowerInvariant = "Cavity".ToLowerInvariant And m_CurNodeCavity.IsFootPrint Then
                    GroupCavInfoHI.Text = ShowAmpersAndinString(m_CurNodeCavity.ComponentID & "-" & sStr)
                Else
                    GroupCavInfoHI.Text = ShowAmpersAndinString(m_CurNodeCavity.ComponentID)
                End If
                PopulateCavityInfo(m_CurNodeCavity, CStr(m_Node.Tag))
                If m_Node.ImageKey.ToLowerInvariant = "Footprint".ToLowerInvariant Then
                    PopulateNetInfoHI(m_CurNodeCavity, True)
                ElseIf m_Node.ImageKey.ToLowerInvariant = "Cavity".ToLowerInvariant Then
                    PopulateNetInfoHI(m_CurNodeCavity, False)
                End If
                PopulateLinkedCADFiles(m_CurNodeCavity)
            End If
            m_CurNodeCavity = Nothing
            m_Node = Nothing
            ' Reset after every selection.
            NetTypeCollectionHI = New Collection
        Catch ex As System.Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "HyDraw")
        End Try
    End Sub
    ''' <summary>
    ''' Unhighlights every net first, so only the chosen net stays heavy and earlier weights are
    ''' restored before new ones are recorded.
    ''' </summary>
    Private Sub HighLightUnhighlightNet(StrNetName As String)
        UnHighLightAllNet()
        HighLightNet(StrNetName)
        acDoc.Editor.UpdateScreen()
    End Sub
    ''' <summary>
    ''' Highlight the connector entities of the given net
    ''' </summary>
    Private Sub HighLightNet(StrNetName As String)
        acDoc = Core.Application.DocumentManager.MdiActiveDocument
        If acDoc Is Nothing Then Exit Sub
        If acDoc.Database Is Nothing Then Exit Sub
        Dim oTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction()
        ' A modeless panel must lock the document before writing to the database.
        Dim acDocLck As DocumentLock = acDoc.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
        Try
            For Each _NetList As NetList In NetLists
                If _NetList.NetName = StrNetName Then
                    For Each _NetElement As NetElement In _NetList
                        If _NetElement.IsConnectorElement Then
                            Dim oEntity As Entity = DirectCast(oTrans.GetObject(_NetElement.ObjectID, OpenMode.ForRead), Entity)
                            oEntity.UpgradeOpen()
                            oEntity.Highlight()
                            ' Saved only when the entity has no entry yet, so a second highlight
                            ' of the same net cannot overwrite the original weight with
                            ' LineWeight030.
                            If LineWeightDict.ContainsKey(_NetElement.ObjectID) = False Then LineWeightDict.Add(_NetElement.ObjectID, oEntity.LineWeight)
                            oEntity.LineWeight = LineWeight.LineWeight030
                            oEntity.DowngradeOpen()
                            oEntity.Dispose()
                        End If

                    Next
                End If
            Next
            oTrans.Commit()
        Catch ex As System.Exception
            oTrans.Abort()
        Finally
            acDocLck.Dispose()
            oTrans.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Same restore as UnHighLightAllNet but through an OpenCloseTransaction, for use when the
    ''' palette closes. Every connector in every net is unhighlighted, and its saved weight is put
    ''' back when one exists.
    ''' </summary>
    Public Sub UnHighLightAllNetForPalletClose()
        acDoc = Core.Application.DocumentManager.MdiActiveDocument
        If acDoc Is Nothing Then Exit Sub
        If acDoc.Database Is Nothing Then Exit Sub
        Using oTrans As OpenCloseTransaction = acDoc.Database.TransactionManager.StartOpenCloseTransaction()
            Dim acDocLck As DocumentLock = acDoc.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
            Try
                For Each _NetList As NetList In NetLists
                    For Each _NetElement As NetElement In _NetList
                        If _NetElement.IsConnectorElement Then
                            Dim oEntity As Entity = DirectCast(oTrans.GetObject(_NetElement.ObjectID, OpenMode.ForRead), Entity)
                            oEntity.UpgradeOpen()
                            oEntity.Unhighlight()
                            ' Connectors never highlighted have no entry and keep their current
                            ' line weight.
                            If LineWeightDict.ContainsKey(_NetElement.ObjectID) Then oEntity.LineWeight = LineWeightDict.Item(_NetElement.ObjectID)
                            oEntity.DowngradeOpen()
                            oEntity.Dispose()
                        End If
                    Next
                Next
                Dim ed2 As Editor = Core.Application.DocumentManager.MdiActiveDocument.Editor
                ed2.UpdateScreen()
                oTrans.Commit()
            Catch ex As System.Exception
                oTrans.Abort()
            Finally
                acDocLck.Dispose()
            End Try
        End Using
    End Sub
    ''' <summary>
    ''' Clears the highlight from connectors in all nets and restores any saved line weights. It
    ''' redraws before committing, and an error aborts every restore made in this pass.
    ''' </summary>
    Public Sub UnHighLightAllNet()
        acDoc = Core.Application.DocumentManager.MdiActiveDocument
        If acDoc Is Nothing Then Exit Sub
        If acDoc.Database Is Nothing Then Exit Sub
        Dim oTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction()
        Dim acDocLck As DocumentLock = acDoc.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
        Try
            For Each _NetList As NetList In NetLists
                For Each _NetElement As NetElement In _NetList
                    If _NetElement.IsConnectorElement Then
                        Dim oEntity As Entity = DirectCast(oTrans.GetObject(_NetElement.ObjectID, OpenMode.ForRead), Entity)
                        oEntity.UpgradeOpen()
                        oEntity.Unhighlight()
                        If LineWeightDict.ContainsKey(_NetElement.ObjectID) Then oEntity.LineWeight = LineWeightDict.Item(_NetElement.ObjectID)
                        oEntity.DowngradeOpen()
                        oEntity.Dispose()
                    End If
                Next
            Next
            Dim ed2 As Editor = Core.Application.DocumentManager.MdiActiveDocument.Editor
            ed2.UpdateScreen()

            oTrans.Commit()
        Catch ex As System.Exception
            oTrans.Abort()
        Finally
            acDocLck.Dispose()
            oTrans.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' Merges the connector types of the named net into one value for the combo box. A blank
    ''' running value takes the next type. A type equal to it, ignoring case, replaces it, and the
    ''' first different type gives "Varies" and stops that net list. For example, "", "A", "a" gives
    ''' "a", while "A", "" gives "Varies". A name with no match leaves the box empty.
    ''' </summary>
    Private Sub PopulateConnectionType(NetName As String)
        Dim strConnType As String = String.Empty
        ' Relies on acDoc having been set by the selection handler before this runs.
        Dim oTrans As Transaction = acDoc.TransactionManager.StartTransaction()
        Try
            For Each _NetList As NetList In NetLists
                Dim StrConnType2 As String = String.Empty
                If _NetList.NetName = NetName Then
                    For Each _NetElement As NetElement In _NetList
                        If _NetElement.IsConnectorElement Then
                            StrConnType2 = If(GetConnTypeFromConnection(oTrans, _NetElement.ObjectID), String.Empty)
                            If strConnType.Trim = "" Then strConnType = StrConnType2
                            If StrConnType2.ToUpperInvariant = strConnType.ToUpperInvariant Then
                                strConnType = StrConnType2
                            Else
                                strConnType = "Varies"
                                Exit For
                            End If
                        End If
                    Next
                End If
            Next
            CmbNetInfoType.Text = strConnType
            oTrans.Commit()
        Catch ex As System.Exception
            oTrans.Abort()
        Finally
            oTrans.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Reads the connector's XRecord, converts it to text and parses it as XML. Under the
    ''' document's first child it finds the InternalProperties element and returns the Value
    ''' attribute of the child whose InternalName is "ConnectorType". Text that fails to parse, or
    ''' no such child, returns Nothing.
    ''' </summary>
    Private Function GetConnTypeFromConnection(ByVal oTrans As Transaction, ByVal ObjID As ObjectId) As String

        ' The cast requires connector elements to be Polylines; any other entity type raises an
        ' error here.
        Dim oPline As Polyline = DirectCast(oTrans.GetObject(ObjID, OpenMode.ForRead), Polyline)
        Dim rBuffer As ResultBuffer = GetXRecordData(oPline)

        Dim strBufferContent As String = GetStrFromBuffer(rBuffer)

        Dim LocalDoc As XmlDocument = New XmlDocument()

        Try
            LocalDoc.LoadXml(strBufferContent)
        Catch ex As System.Exception
            Exit Function
        End Try

        If LocalDoc.ChildNodes.Item(0).ChildNodes.Count > 0 Then
            For i As Integer = 0 To LocalDoc.ChildNodes.Item(0).ChildNodes.Count - 1 Step 1
                If LocalDoc.ChildNodes.Item(0).ChildNodes(i).Name = "InternalProperties" Then
                    For Each LocalNode As XmlNode In LocalDoc.ChildNodes.Item(0).ChildNodes(i).ChildNodes
                        If LocalNode.Attributes.GetNamedItem("InternalName").InnerText = "ConnectorType" Then
                            Return LocalNode.Attributes.GetNamedItem("Value").InnerText
                        End If
                    Next
                End If
            Next
        End If
    End Function
    ''' <summary>
    ''' Runs the two-argument overload inside its own transaction, so any failure returns Nothing.
    ''' </summary>
    Friend Function GetXRecordData(ByVal oEntity As Polyline) As ResultBuffer
        Dim oTrans As Transaction = acDoc.TransactionManager.StartTransaction()
        Dim rBuffer As ResultBuffer = Nothing
        Try
            rBuffer = GetXRecordData(oTrans, DirectCast(oEntity, Entity))
            oTrans.Commit()
        Catch ex As System.Exception
            oTrans.Abort()
        Finally
            oTrans.Dispose()
        End Try
        Return rBuffer
    End Function

    ''' <summary>
    ''' Returns the data of the Xrecord stored under "VESTHyDraw" in the entity's extension
    ''' dictionary. No extension dictionary gives Nothing, and so does a missing key, because GetAt
    ''' throws and the inner Catch handles it.
    ''' </summary>
    Friend Function GetXRecordData(ByVal Trans As Transaction, ByVal oEntity As Entity) As ResultBuffer
        Try
            Dim strKey As String = "VESTHyDraw"

            If oEntity.ExtensionDictionary.IsNull Then
                Return Nothing
            End If

            Dim extDict As DBDictionary = DirectCast(Trans.GetObject(oEntity.ExtensionDictionary, OpenMode.ForRead), DBDictionary)

            Try
                Dim xrecObjId As ObjectId = extDict.GetAt(strKey)
                Dim xRec As Xrecord = DirectCast(Trans.GetObject(xrecObjId, OpenMode.ForRead), Xrecord)
                Return xRec.Data
            Catch
                Return Nothing
            End Try
        Catch
            Return Nothing
        End Try
    End Function

#End Region


End Class

Imports System.Xml
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput

Imports TalvaBex
Imports HyDrawCAD_CommonFunction
Imports HyDrawCAD_ObjectsManager
Imports VEST.HyDraw.System.Utility.Connections
Imports ObvaRia.SharedWizardPanes
Imports System.Windows.Forms
Imports System.Drawing
Imports ObvaRia.General
Imports ObvaRia.ObjectDetect
Imports HyDrawCAD_Windows
Imports HyDrawCAD_DesignNote
Imports VEST.HyDraw.System.Utility.Model
Partial Public Class SymbolProperty

#Region "Variable local"

#End Region

#Region "Update drawing" 'HyDrawCAD-1074-[R700] Refresh component's data to select of mscase, msunitcate

    ''' <summary>
    ''' Reads the property XML from one entity, adds or refreshes the unit attributes on each
    ''' qualifying property node, and writes the whole document back onto the entity within the
    ''' caller's transaction. ObjectData does not take part in this work. Only IsHyDrawConnection
    ''' picks a branch, and both branches run the same steps, so a call with all four flags False
    ''' changes no node but still writes the XML back.
    ''' </summary>
    Private Sub GetStringXMLForUpdateDrawing(ByVal acTrans As Autodesk.AutoCAD.DatabaseServices.Transaction,
                                             ByVal oEntity As Autodesk.AutoCAD.DatabaseServices.Entity,
                                             ByVal ObjectData As Object,
                                             ByVal IsHyDrawConnection As Boolean,
                                             ByVal IsPort As Boolean,
                                             ByVal IsComponent As Boolean,
                                             ByVal IsEnvelope As Boolean)
        ' An entity with no stored property string is skipped entirely, and nothing is written to
        ' it.
        Dim strPropertiesXMLStringFromEntity As String = GetPropertiesXMLStringFromEntity(oEntity)
        If strPropertiesXMLStringFromEntity <> String.Empty Then
            Dim docXray As New XmlDocument
            Try
                ' A string that fails to parse ends the method here, so the entity's stored
                ' property string is left as it is.
                docXray.LoadXml(strPropertiesXMLStringFromEntity)
            Catch ex As Exception
                Return
            End Try

            Dim strPrimaryUnitInternalName As String = String.Empty, strAlternateUnitInternalName As String = String.Empty

            If IsHyDrawConnection = True Then
                Try
                    ' The document's first child node is treated as the root whose children are
                    ' the ModelData, DesignData and Accessories sections; sections with any other
                    ' name are passed over.
                    If docXray.ChildNodes.Item(0).ChildNodes.Count > 0 Then
                        For i = 0 To docXray.ChildNodes.Item(0).ChildNodes.Count - 1
                            If docXray.ChildNodes.Item(0).ChildNodes.Item(i).Name.ToUpperInvariant() = strModelData.ToUpperInvariant() Then
                                For Each node As XmlNode In docXray.ChildNodes.Item(0).ChildNodes(i).ChildNodes
                                    Try
                                        ' A node with no DataType attribute throws
                                        ' NullReferenceException, and a non-numeric value throws
                                        ' InvalidCastException; either is caught by this per-node
                                        ' Try, so only that node is skipped and the loop goes on
                                        ' with its siblings.
                                        If CDbl(node.Attributes.GetNamedItem(strDataType).Value) = 2 Then
                                            ' All five attributes are appended together, but only
                                            ' when UnitCategory is absent. A node that already has
                                            ' UnitCategory but lacks, say, PrimaryUnit will throw
                                            ' on the later GetNamedItem("PrimaryUnit").Value,
                                            ' after UnitCategory has already been overwritten.
                                            If node.Attributes.GetNamedItem(strUnitCategory) Is Nothing Then
                                                node.Attributes.Append(docXray.CreateAttribute(strUnitCategory))
                                                node.Attributes.Append(docXray.CreateAttribute("PrimaryUnit"))
                                                node.Attributes.Append(docXray.CreateAttribute("PmUnitInternalName"))
                                                node.Attributes.Append(docXray.CreateAttribute("AlternateUnit"))
                                                node.Attributes.Append(docXray.CreateAttribute("AltUnitInternalName"))
                                            End If
                                            Dim strDisplayNameOld As String = node.Attributes.GetNamedItem(strDisplayName).Value
                                            ' Both braces must be present somewhere, but their
                                            ' order is not checked; "a}b{c" gives a negative
                                            ' Substring length, and the resulting
                                            ' ArgumentOutOfRangeException skips this node through
                                            ' the per-node Catch.
                                            If strDisplayNameOld.Contains("{") And strDisplayNameOld.Contains("}") Then
                                                ' Takes the text between the first "{" and the first
                                                ' "}". For "Pressure {bar}", "{" is at index 9 and
                                                ' "}" at 13, so the substring starts at 10 with
                                                ' length 13 - 9 - 1 = 3, which gives "bar".
                                                Dim strNameTemp As String = strDisplayNameOld.Substring(strDisplayNameOld.IndexOf("{") + 1, strDisplayNameOld.IndexOf("}") - strDisplayNameOld.IndexOf("{") - 1)
                                                ' Only the category lookup gets the trimmed text.
                                                ' For "Flow { l/min }", the category is looked up
                                                ' with "l/min", while PrimaryUnit stores " l/min "
                                                ' and the internal-name lookup also receives the
                                                ' spaces.
                                                node.Attributes.GetNamedItem(strUnitCategory).Value = GetHyDrawDataObject.GetUnitCatIDByUnitDisplayname(strNameTemp.Trim())
                                                node.Attributes.GetNamedItem("PrimaryUnit").Value = strNameTemp
                                                node.Attributes.GetNamedItem("PmUnitInternalName").Value = GetHyDrawDataObject.GetUnitInternalName(strNameTemp)

                                                ' Alternate unit fields are always reset to empty
                                                ' here, even when they held values before, so only
                                                ' the primary unit survives the upgrade.
                                                node.Attributes.GetNamedItem("AlternateUnit").Value = String.Empty
                                                node.Attributes.GetNamedItem("AltUnitInternalName").Value = String.Empty

                                            Else
                                                ' Without a braced unit, UnitCategory becomes "0".
                                                ' The other four attributes keep whatever they held,
                                                ' which is empty if they were just appended.
                                                node.Attributes.GetNamedItem(strUnitCategory).Value = CStr(0)
                                            End If
                                        End If
                                    Catch ex As Exception

                                    End Try

                                Next
                            ElseIf docXray.ChildNodes.Item(0).ChildNodes.Item(i).Name.ToUpperInvariant() = strDesignData.ToUpperInvariant() Then
                                ' DesignData property nodes get exactly the same treatment as
                                ' ModelData nodes, each inside its own Try.
                                For Each node As XmlNode In docXray.ChildNodes.Item(0).ChildNodes(i).ChildNodes
                                    Try
                                        If CDbl(node.Attributes.GetNamedItem(strDataType).Value) = 2 Then
                                            If node.Attributes.GetNamedItem(strUnitCategory) Is Nothing Then
                                                node.Attributes.Append(docXray.CreateAttribute(strUnitCategory))
                                                node.Attributes.Append(docXray.CreateAttribute("PrimaryUnit"))
                                                node.Attributes.Append(docXray.CreateAttribute("PmUnitInternalName"))
                                                node.Attributes.Append(docXray.CreateAttribute("AlternateUnit"))
                                                node.Attributes.Append(docXray.CreateAttribute("AltUnitInternalName"))
                                            End If
                                            Dim strDisplayNameOld As String = node.Attributes.GetNamedItem(strDisplayName).Value
                                            If strDisplayNameOld.Contains("{") And strDisplayNameOld.Contains("}") Then
                                                Dim strNameTemp As String = strDisplayNameOld.Substring(strDisplayNameOld.IndexOf("{") + 1, strDisplayNameOld.IndexOf("}") - strDisplayNameOld.IndexOf("{") - 1)
                                                node.Attributes.GetNamedItem(strUnitCategory).Value = GetHyDrawDataObject.GetUnitCatIDByUnitDisplayname(strNameTemp.Trim())
                                                node.Attributes.GetNamedItem("PrimaryUnit").Value = strNameTemp
                                                node.Attributes.GetNamedItem("PmUnitInternalName").Value = GetHyDrawDataObject.GetUnitInternalName(strNameTemp)

                                                node.Attributes.GetNamedItem("AlternateUnit").Value = String.Empty
                                                node.Attributes.GetNamedItem("AltUnitInternalName").Value = String.Empty

                                            Else
                                                node.Attributes.GetNamedItem(strUnitCategory).Value = CStr(0)
                                            End If
                                        End If
                                    Catch ex As Exception

                                    End Try

                                Next
                            ElseIf docXray.ChildNodes.Item(0).ChildNodes.Item(i).Name.ToUpperInvariant() = strAccessories.ToUpperInvariant() Then
                                ' Each child of Accessories is a container, not a property node,
                                ' and it is inspected through its first child only.
                                For Each node As XmlNode In docXray.ChildNodes.Item(0).ChildNodes(i).ChildNodes
                                    ' An accessory container with no children is passed over,
                                    ' and processing goes on with its siblings.
                                    If node.ChildNodes.Count > 0 AndAlso node.ChildNodes(0).Name.ToUpperInvariant() = strModelData.ToUpperInvariant() Then
                                        ' Only the accessory's ModelData block is upgraded; a
                                        ' DesignData block in an accessory, or one placed after
                                        ' its first child, is never visited.
                                        For Each node1 As XmlNode In node.ChildNodes(0).ChildNodes
                                            Try
                                                ' Same DataType filter, attribute creation and brace
                                                ' parsing as for top-level ModelData, applied here
                                                ' to each property of the accessory.
                                                If CDbl(node1.Attributes.GetNamedItem(strDataType).Value) = 2 Then
                                                    If node1.Attributes.GetNamedItem(strUnitCategory) Is Nothing Then
                                                        node1.Attributes.Append(docXray.CreateAttribute(strUnitCategory))
                                                        node1.Attributes.Append(docXray.CreateAttribute("PrimaryUnit"))
                                                        node1.Attributes.Append(docXray.CreateAttribute("PmUnitInternalName"))
                                                        node1.Attributes.Append(docXray.CreateAttribute("AlternateUnit"))
                                                        node1.Attributes.Append(docXray.CreateAttribute("AltUnitInternalName"))
                                                    End If
                                                    Dim strDisplayNameOld As String = node1.Attributes.GetNamedItem(strDisplayName).Value
                                                    If strDisplayNameOld.Contains("{") And strDisplayNameOld.Contains("}") Then
                                                        Dim strNameTemp As String = strDisplayNameOld.Substring(strDisplayNameOld.IndexOf("{") + 1, strDisplayNameOld.IndexOf("}") - strDisplayNameOld.IndexOf("{") - 1)
                                                        node1.Attributes.GetNamedItem(strUnitCategory).Value = GetHyDrawDataObject.GetUnitCatIDByUnitDisplayname(strNameTemp.Trim())
                                                        node1.Attributes.GetNamedItem("PrimaryUnit").Value = strNameTemp
                                                        node1.Attributes.GetNamedItem("PmUnitInternalName").Value = GetHyDrawDataObject.GetUnitInternalName(strNameTemp)

                                                        node1.Attributes.GetNamedItem("AlternateUnit").Value = String.Empty
                                                        node1.Attributes.GetNamedItem("AltUnitInternalName").Value = String.Empty

                                                    Else
                                                        node1.Attributes.GetNamedItem(strUnitCategory).Value = CStr(0)
                                                    End If
                                                End If
                                            Catch ex As Exception

                                            End Try
                                        Next
                                    End If
                                Next
                            End If
                        Next
                    End If

                Catch
                    Return
                Finally

                End Try
            ElseIf IsEnvelope = True Or IsPort = True Or IsComponent = True Then
                ' This branch covers envelopes, ports and components, and it walks ModelData,
                ' DesignData and Accessories in the same way as the connector branch above.
                Try
                    If docXray.ChildNodes.Item(0).ChildNodes.Count > 0 Then
                        For i = 0 To docXray.ChildNodes.Item(0).ChildNodes.Count - 1
                            If docXray.ChildNodes.Item(0).ChildNodes.Item(i).Name.ToUpperInvariant() = strModelData.ToUpperInvariant() Then
                                For Each node As XmlNode In docXray.ChildNodes.Item(0).ChildNodes(i).ChildNodes
                                    Try
                                        If CDbl(node.Attributes.GetNamedItem(strDataType).Value) = 2 Then
                                            If node.Attributes.GetNamedItem(strUnitCategory) Is Nothing Then
                                                node.Attributes.Append(docXray.CreateAttribute(strUnitCategory))
                                                node.Attributes.Append(docXray.CreateAttribute("PrimaryUnit"))
                                                node.Attributes.Append(docXray.CreateAttribute("PmUnitInternalName"))
                                                node.Attributes.Append(docXray.CreateAttribute("AlternateUnit"))
                                                node.Attributes.Append(docXray.CreateAttribute("AltUnitInternalName"))
                                            End If
                                            Dim strDisplayNameOld As String = node.Attributes.GetNamedItem(strDisplayName).Value
                                            If strDisplayNameOld.Contains("{") And strDisplayNameOld.Contains("}") Then
                                                Dim strNameTemp As String = strDisplayNameOld.Substring(strDisplayNameOld.IndexOf("{") + 1, strDisplayNameOld.IndexOf("}") - strDisplayNameOld.IndexOf("{") - 1)
                                                node.Attributes.GetNamedItem(strUnitCategory).Value = GetHyDrawDataObject.GetUnitCatIDByUnitDisplayname(strNameTemp.Trim())
                                                node.Attributes.GetNamedItem("PrimaryUnit").Value = strNameTemp
                                                node.Attributes.GetNamedItem("PmUnitInternalName").Value = GetHyDrawDataObject.GetUnitInternalName(strNameTemp)

                                                node.Attributes.GetNamedItem("AlternateUnit").Value = String.Empty
                                                node.Attributes.GetNamedItem("AltUnitInternalName").Value = String.Empty

                                            Else
                                                node.Attributes.GetNamedItem(strUnitCategory).Value = CStr(0)
                                            End If
                                        End If
                                    Catch ex As Exception

                                    End Try
                                Next
                            ElseIf docXray.ChildNodes.Item(0).ChildNodes.Item(i).Name.ToUpperInvariant() = strDesignData.ToUpperInvariant() Then
                                ' DesignData nodes of symbols, ports and envelopes are upgraded
                                ' node by node, so one bad node does not stop the rest.
                                For Each node As XmlNode In docXray.ChildNodes.Item(0).ChildNodes(i).ChildNodes
                                    Try
                                        If CDbl(node.Attributes.GetNamedItem(strDataType).Value) = 2 Then
                                            If node.Attributes.GetNamedItem(strUnitCategory) Is Nothing Then
                                                node.Attributes.Append(docXray.CreateAttribute(strUnitCategory))
                                                node.Attributes.Append(docXray.CreateAttribute("PrimaryUnit"))
                                                node.Attributes.Append(docXray.CreateAttribute("PmUnitInternalName"))
                                                node.Attributes.Append(docXray.CreateAttribute("AlternateUnit"))
                                                node.Attributes.Append(docXray.CreateAttribute("AltUnitInternalName"))
                                            End If
                                            Dim strDisplayNameOld As String = node.Attributes.GetNamedItem(strDisplayName).Value
                                            If strDisplayNameOld.Contains("{") And strDisplayNameOld.Contains("}") Then
                                                Dim strNameTemp As String = strDisplayNameOld.Substring(strDisplayNameOld.IndexOf("{") + 1, strDisplayNameOld.IndexOf("}") - strDisplayNameOld.IndexOf("{") - 1)
                                                node.Attributes.GetNamedItem(strUnitCategory).Value = GetHyDrawDataObject.GetUnitCatIDByUnitDisplayname(strNameTemp.Trim())
                                                node.Attributes.GetNamedItem("PrimaryUnit").Value = strNameTemp
                                                node.Attributes.GetNamedItem("PmUnitInternalName").Value = GetHyDrawDataObject.GetUnitInternalName(strNameTemp)

                                                node.Attributes.GetNamedItem("AlternateUnit").Value = String.Empty
                                                node.Attributes.GetNamedItem("AltUnitInternalName").Value = String.Empty

                                            Else
                                                node.Attributes.GetNamedItem(strUnitCategory).Value = CStr(0)
                                            End If
                                        End If
                                    Catch ex As Exception

                                    End Try
                                Next
                            ElseIf docXray.ChildNodes.Item(0).ChildNodes.Item(i).Name.ToUpperInvariant() = strAccessories.ToUpperInvariant() Then
                                ' As in the connector branch, only the first child of each
                                ' accessory container is examined, and an empty container is
                                ' passed over.
                                For Each node As XmlNode In docXray.ChildNodes.Item(0).ChildNodes(i).ChildNodes
                                    If node.ChildNodes.Count > 0 AndAlso node.ChildNodes(0).Name.ToUpperInvariant() = strModelData.ToUpperInvariant() Then
                                        For Each node1 As XmlNode In node.ChildNodes(0).ChildNodes
                                            Try
                                                If CDbl(node1.Attributes.GetNamedItem(strDataType).Value) = 2 Then
                                                    If node1.Attributes.GetNamedItem(strUnitCategory) Is Nothing Then
                                                        node1.Attributes.Append(docXray.CreateAttribute(strUnitCategory))
                                                        node1.Attributes.Append(docXray.CreateAttribute("PrimaryUnit"))
                                                        node1.Attributes.Append(docXray.CreateAttribute("PmUnitInternalName"))
                                                        node1.Attributes.Append(docXray.CreateAttribute("AlternateUnit"))
                                                        node1.Attributes.Append(docXray.CreateAttribute("AltUnitInternalName"))
                                                    End If
                                                    Dim strDisplayNameOld As String = node1.Attributes.GetNamedItem(strDisplayName).Value
                                                    If strDisplayNameOld.Contains("{") And strDisplayNameOld.Contains("}") Then
                                                        Dim strNameTemp As String = strDisplayNameOld.Substring(strDisplayNameOld.IndexOf("{") + 1, strDisplayNameOld.IndexOf("}") - strDisplayNameOld.IndexOf("{") - 1)
                                                        node1.Attributes.GetNamedItem(strUnitCategory).Value = GetHyDrawDataObject.GetUnitCatIDByUnitDisplayname(strNameTemp.Trim())
                                                        node1.Attributes.GetNamedItem("PrimaryUnit").Value = strNameTemp
                                                        node1.Attributes.GetNamedItem("PmUnitInternalName").Value = GetHyDrawDataObject.GetUnitInternalName(strNameTemp)

                                                        node1.Attributes.GetNamedItem("AlternateUnit").Value = String.Empty
                                                        node1.Attributes.GetNamedItem("AltUnitInternalName").Value = String.Empty

                                                    Else
                                                        node1.Attributes.GetNamedItem(strUnitCategory).Value = CStr(0)
                                                    End If
                                                End If
                                            Catch ex As Exception

                                            End Try
                                        Next
                                    End If
                                Next
                            End If
                        Next
                    End If

                Catch
                    Return
                Finally

                End Try
            End If
            ' The whole document, whether changed or not, is serialized from InnerXml into a
            ' result buffer under the fixed key and handed to AddXRecordData with the caller's
            ' transaction. The write is therefore committed or rolled back together with the rest
            ' of UpdateDrawing.
            Dim resbuf As Autodesk.AutoCAD.DatabaseServices.ResultBuffer = GetBufferFromString(docXray.InnerXml.ToString, "VESTHyDraw")
            AddXRecordData(acTrans, oEntity, resbuf)
        End If
    End Sub

    ''' <summary>
    ''' Drives the upgrade over every object in model space. It runs only while
    ''' IsNotUpgradedToHyDraw700 returns True and the component data reports migration done.
    ''' Everything happens in one locked transaction, which is aborted on any exception with no
    ''' error passed to the caller.
    ''' </summary>
    Public Sub UpdateDrawing()
        If IsNotUpgradedToHyDraw700() Then ' HyDrawCAD-1074
            Dim oComponentData As New TalvaBex.ComponentData
            ' The ComponentData instance is created first because it supplies this migration check
            ' and later serves as the data object for both symbols and envelopes.
            Dim bIsData_Migrated As Boolean = oComponentData.isDataAlreadyMigratedFor700()


            ' When the data is not yet migrated, the method returns at once, before any lock or
            ' transaction is taken.
            If bIsData_Migrated = False Then
                Return
            End If


            ' Port and connection-line data objects start as Nothing and are created the first
            ' time a matching entity appears, so a drawing without ports or connectors never
            ' creates them.
            Dim oConnectionLineData As TalvaBex.ConnectionLineData = Nothing
            Dim oExternalPortData As TalvaBex.ExternalPortData = Nothing

            ' The document lock has to be held before the transaction starts, and both are
            ' released by the nested Using blocks in reverse order.
            Using currDocLock As DocumentLock = acDocument.LockDocument(DocumentLockMode.ProtectedAutoWrite, "UpdateDrawing", "UpdateDrawing", False) ' HyDrawCAD-1074
                Using acTrans As Transaction = acDocument.Database.TransactionManager.StartTransaction

                    Try


                        Dim acBlkTbl As BlockTable = acTrans.GetObject(acDocument.Database.BlockTableId, OpenMode.ForRead)
                        ' Only entities owned directly by model space are visited; paper space
                        ' layouts and the contents of block definitions are not scanned.
                        Dim acBlkTblRec As BlockTableRecord = acTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForRead)

                        For Each oId As ObjectId In acBlkTblRec

                            ' Entities are opened only for read here; what is written goes through
                            ' the helper calls using this same transaction.
                            Dim oEnt As Entity = acTrans.GetObject(oId, OpenMode.ForRead)


                            If TypeOf oEnt Is BlockReference Then

                                ' Port symbols are tested before the general symbol check, so a
                                ' block reference that passes both is handled only as a port.
                                If IsPortSymbol(oEnt) = True Then
                                    If oExternalPortData Is Nothing Then
                                        oExternalPortData = New TalvaBex.ExternalPortData
                                    End If
                                    UpdateDrawingDisplayProp(acTrans, oEnt, oExternalPortData)
                                    ' For each entity the display update runs before the XML
                                    ' rewrite, and both receive the same data object and
                                    ' transaction.
                                    GetStringXMLForUpdateDrawing(acTrans, oEnt, oExternalPortData, False, True, False, False)
                                Else

                                    ' Block references that are neither ports nor valid symbols
                                    ' are left untouched.
                                    If IsValidSymbol(oEnt) Then
                                        UpdateDrawingDisplayProp(acTrans, oEnt, oComponentData)
                                        GetStringXMLForUpdateDrawing(acTrans, oEnt, oComponentData, False, False, True, False)
                                    End If
                                End If

                            ElseIf TypeOf oEnt Is Polyline Then

                                ' A polyline that passes the connector test is never tested as an
                                ' envelope, and polylines that pass neither test are skipped.
                                If IsHyDrawConnector(oEnt) Then

                                    If oConnectionLineData Is Nothing Then
                                        oConnectionLineData = New TalvaBex.ConnectionLineData
                                    End If
                                    UpdateDrawingDisplayProp(acTrans, oEnt, oConnectionLineData)
                                    GetStringXMLForUpdateDrawing(acTrans, oEnt, oConnectionLineData, True, False, False, False)

                                ElseIf IsEnvelope(oEnt) = True Then
                                    UpdateDrawingDisplayProp(acTrans, oEnt, oComponentData)
                                    ' Envelopes share the ComponentData instance with symbols but
                                    ' select the envelope flag, which sends them through the same
                                    ' non-connector branch as symbols and ports.
                                    GetStringXMLForUpdateDrawing(acTrans, oEnt, oComponentData, False, False, False, True)
                                End If

                            End If

                        Next

                        ' Accessory updates run after the entity loop but before the commit, so
                        ' they are saved or discarded together with all entity changes.
                        UpdateSystemAccessory(acTrans)
                        acTrans.Commit()


                    Catch ex As Exception
                        ' Any exception thrown during the loop or the accessory update rolls back
                        ' every change made so far, including XRecords already written for earlier
                        ' entities.
                        acTrans.Abort()
                    End Try
                End Using
            End Using


            ' Data objects are disposed only after the transaction and lock are released, since
            ' the helpers use them while the loop runs.
            If oComponentData IsNot Nothing Then
                oComponentData.Dispose()
                oComponentData = Nothing
            End If

            If oConnectionLineData IsNot Nothing Then
                oConnectionLineData.Dispose()
                oComponentData = Nothing
            End If

            ' The port data object exists only if at least one port symbol was found, so the
            ' Nothing check skips disposal when none was created.
            If oExternalPortData IsNot Nothing Then
                oExternalPortData.Dispose()
                oExternalPortData = Nothing
            End If
        End If
    End Sub


#End Region

End Class

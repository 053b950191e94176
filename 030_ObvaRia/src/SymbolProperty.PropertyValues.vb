Imports Autodesk.AutoCAD.ApplicationServices
Imports System.Xml
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.EditorInput
Imports Microsoft.VisualBasic
Imports Autodesk.AutoCAD.Windows.Data
Imports Autodesk.AutoCAD.Colors
Imports HyDrawSystem
Imports ObvaRia.MInsertSymbol
Imports OpenMode = Autodesk.AutoCAD.DatabaseServices.OpenMode

Partial Public Class SymbolProperty

#Region "EditProperty"

#Region "UpdateTheDatabase"
    ''' <summary>
    ''' Upadtes one property value on envelope
    ''' </summary>
    Private Sub UpadateEnvelopePropertyValue(ByVal oEntiy As Entity, ByVal PropSpec As PropertySpec, ByVal SectionName As String)
        Dim strResultStr As String
        Dim xmlDoc As XmlDocument
        Dim loadEx As Exception
        Dim i As Integer
        Dim k As Integer
        Dim oNode As XmlNode

        'Get the XMLString from the Envelope
        strResultStr = GetPropertiesXMLStringFromEntity(oEntiy)
        ' The outer Try swallows every exception. If the XML has an unexpected shape, or a
        ' property node has no DisplayName or Value attribute, the method returns without changing
        ' anything and the caller is not told.
        Try
            'CREATE XML DOCUMENT TO EDIT
            xmlDoc = New XmlDocument
            Try
                ' If the stored text is not well-formed XML, LoadXml throws and the method exits
                ' with nothing written.
                xmlDoc.LoadXml(strResultStr)
            Catch loadEx
                Exit Sub
            End Try

            ' check if any child nodes exists and update the value for the particular property
            If xmlDoc.ChildNodes.Item(0).ChildNodes.Count > 0 Then
                ' The expected layout is root, then sections, then property nodes.
                ' ChildNodes.Item(0) is taken as the root, so the stored text must begin with the
                ' root element; a leading XML declaration would be Item(0), and it has no children
                ' to search.
                For k = 0 To xmlDoc.ChildNodes.Item(0).ChildNodes.Count - 1
                    ' The section name must match exactly, including case.
                    If xmlDoc.ChildNodes.Item(0).ChildNodes(k).Name = SectionName Then
                        For Each oNode In xmlDoc.ChildNodes.Item(0).ChildNodes(k).ChildNodes
                            ' The display name is compared case-insensitively, so a PropSpec.Name
                            ' of "flow rate" matches a node whose DisplayName is "Flow Rate". The
                            ' first match wins.
                            If oNode.Attributes.GetNamedItem(strDisplayName).InnerText.ToUpperInvariant = PropSpec.Name.ToUpperInvariant Then
                                ' The new value goes into the in-memory document first, so the
                                ' InnerXml serialized on the next line already contains it.
                                oNode.Attributes.GetNamedItem(strValue).InnerText = PropSpec.Value
                                ' The whole document, not just the changed node, is packed under
                                ' the "VESTHyDrawEnv" key. This is the envelope record, as opposed
                                ' to the "VESTHyDraw" key used by the non-envelope update methods.
                                Dim resBuf As ResultBuffer = GetBufferFromString(xmlDoc.InnerXml, "VESTHyDrawEnv")
                                ' This transaction comes from acDocument rather than
                                ' oTransactionManager, so this method depends on a different field
                                ' from the other update methods.
                                Using tr As Transaction = acDocument.TransactionManager.StartTransaction()
                                    Try
                                        ' The displayed value and the stored record are written in
                                        ' one transaction. An exception from either call aborts
                                        ' it, so neither change is kept.
                                        ChangeDisplayPropertyValue(oEntiy.Id, PropSpec)
                                        AddXRecordToEnvelope(tr, oEntiy, resBuf)
                                        tr.Commit()
                                    Catch ex As Exception
                                        tr.Abort()
                                    End Try
                                End Using
                                ' Only the first matching property in the first matching section
                                ' is updated. Later nodes with the same display name are left as
                                ' they were.
                                Exit Sub
                            End If
                        Next
                    End If
                Next
            End If
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Update one property value for given section
    ''' </summary>
    Private Sub UpadatePropertyValue(ByVal oEntiy As Entity, ByVal PropSpec As PropertySpec, ByVal SectionName As String)
        Dim strResultStr As String
        Dim xmlDoc As XmlDocument
        Dim loadEx As Exception
        Dim i As Integer
        Dim k As Integer
        Dim oNode As XmlNode
        'Get the XMLString from the Envelope
        strResultStr = GetPropertiesXMLStringFromEntity(oEntiy)
        Try
            'CREATE XML DOCUMENT TO EDIT
            xmlDoc = New XmlDocument
            Try
                xmlDoc.LoadXml(strResultStr)
            Catch loadEx
                Exit Sub
            End Try
            ' check if any child nodes exists and update the value for the particular property
            If xmlDoc.ChildNodes.Item(0).ChildNodes.Count > 0 Then
                For k = 0 To xmlDoc.ChildNodes.Item(0).ChildNodes.Count - 1
                    If xmlDoc.ChildNodes.Item(0).ChildNodes(k).Name = SectionName Then
                        ' Same search as the envelope version: exact section name, then a
                        ' case-insensitive display-name match.
                        For Each oNode In xmlDoc.ChildNodes.Item(0).ChildNodes(k).ChildNodes
                            If oNode.Attributes.GetNamedItem(strDisplayName).InnerText.ToUpperInvariant.Equals(PropSpec.Name.ToUpperInvariant) Then
                                oNode.Attributes.GetNamedItem(strValue).InnerText = PropSpec.Value
                                ' The document is packed under the "VESTHyDraw" key and saved with
                                ' AddXRecordData rather than the envelope writer, so this updates
                                ' the symbol's own property record.
                                Dim resBuf As ResultBuffer = GetBufferFromString(xmlDoc.InnerXml, "VESTHyDraw")
                                Dim strBuf = GetStrFromBuffer(resBuf)
                                ' The transaction comes from oTransactionManager, which must
                                ' already be set.
                                Using tr As Transaction = oTransactionManager.StartTransaction()
                                    Try
                                        ' Display update and record write share this transaction,
                                        ' so a failure in either rolls both back through Abort.
                                        ChangeDisplayPropertyValue(oEntiy.Id, PropSpec)
                                        AddXRecordData(tr, oEntiy, resBuf)
                                        tr.Commit()
                                    Catch ex As Exception
                                        tr.Abort()
                                        Throw
                                    End Try
                                End Using
                                Exit Sub
                            End If
                        Next
                    End If
                Next
            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Update one property value from given internal for provided SectionName
    ''' </summary>
    Public Sub UpadatePropertyValueByInternalName(ByVal oEntiy As Entity, ByVal PropSpec As PropertySpec, ByVal SectionName As String)
        Dim strResultStr As String
        Dim xmlDoc As XmlDocument
        Dim loadEx As Exception
        Dim i As Integer
        Dim k As Integer
        Dim oNode As XmlNode
        'Get the XMLString from the Envelope
        strResultStr = GetPropertiesXMLStringFromEntity(oEntiy)
        Try
            'CREATE XML DOCUMENT TO EDIT
            xmlDoc = New XmlDocument
            Try
                xmlDoc.LoadXml(strResultStr)
            Catch loadEx
                Exit Sub
            End Try
            ' check if any child nodes exists and update the value for the particular property
            If xmlDoc.ChildNodes.Item(0).ChildNodes.Count > 0 Then
                For k = 0 To xmlDoc.ChildNodes.Item(0).ChildNodes.Count - 1
                    If xmlDoc.ChildNodes.Item(0).ChildNodes(k).Name = SectionName Then
                        For Each oNode In xmlDoc.ChildNodes.Item(0).ChildNodes(k).ChildNodes
                            ' Matching is on the InternalName attribute against
                            ' PropSpec.InternalName, case-insensitively, so "itemid" finds
                            ' "ItemID". PropSpec.Name plays no part in the search.
                            If oNode.Attributes.GetNamedItem(strInternalName).InnerText.ToUpperInvariant.Equals(PropSpec.InternalName.ToUpperInvariant) Then
                                oNode.Attributes.GetNamedItem(strValue).InnerText = PropSpec.Value
                                Dim resBuf As ResultBuffer = GetBufferFromString(xmlDoc.InnerXml, "VESTHyDraw")
                                Dim strBuf = GetStrFromBuffer(resBuf)
                                Using tr As Transaction = oTransactionManager.StartTransaction()
                                    Try
                                        ' PropSpec is still passed whole to the display update, as
                                        ' in the display-name variants.
                                        ChangeDisplayPropertyValue(oEntiy.Id, PropSpec)
                                        AddXRecordData(tr, oEntiy, resBuf)
                                        tr.Commit()
                                    Catch ex As Exception
                                        tr.Abort()
                                        Throw
                                    End Try
                                End Using
                                ' The method stops after the first node whose internal name
                                ' matches.
                                Exit Sub
                            End If
                        Next
                    End If
                Next
            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub
#End Region
#Region "GetInformationFromTheDataBase"
    ''' <summary>
    ''' Checks if a particular internal name exists or not
    ''' </summary>
    Public Function IsPropertyExistFromInternalName(ByVal oEntity As Entity, ByVal InternalName As String, ByVal SectionName As String) As Boolean
        Dim xmlDoc As XmlDocument
        Dim strResultStr As String
        Dim loadEx As Exception

        Try
            ' Reading the XML inside the Try means any failure while fetching it also yields
            ' False.
            strResultStr = GetPropertiesXMLStringFromEntity(oEntity)

            xmlDoc = New XmlDocument
            Try
                xmlDoc.LoadXml(strResultStr)
            Catch loadEx
                Return False
            End Try

            If xmlDoc.ChildNodes.Item(0).ChildNodes.Count > 0 Then
                For k = 0 To xmlDoc.ChildNodes.Item(0).ChildNodes.Count - 1
                    ' The section name comparison is exact and case-sensitive.
                    If xmlDoc.ChildNodes.Item(0).ChildNodes(k).Name = SectionName Then
                        Dim oNode As XmlNode
                        For Each oNode In xmlDoc.ChildNodes.Item(0).ChildNodes(k).ChildNodes
                            ' Unlike UpadatePropertyValueByInternalName, this match is
                            ' case-sensitive, so "itemid" does not find "ItemID".
                            If oNode.Attributes.GetNamedItem(strInternalName).InnerText = InternalName Then
                                Return True
                            End If
                        Next
                    End If

                Next
            End If
            ' Reached when no section has the given name or no node in it matches.
            Return False
        Catch ex As Exception
            ' Any exception, such as a node without an InternalName attribute, also yields False.
            ' This cannot be told apart from a property that is absent.
            Return False
        End Try
    End Function
    Public Function GetModelCodeFromEntity(ByVal oEntity As Entity) As String
        ' ReadData fills a fresh Component from the entity, and the model code is read from its
        ' ModelData under the "ModelCode" key. There is no Try here, so exceptions reach the
        ' caller.
        Dim oComponent As New Component
        ReadData(oEntity, oComponent)
        Return oComponent.ModelData("ModelCode").Value
    End Function
    Public Function GetModelCodeFromEntity(ByVal SymbolId As ObjectId) As String
        ' Opens its own transaction on the active document rather than using oTransactionManager,
        ' so it works without the class fields being set.
        Dim tr As Transaction = Core.Application.DocumentManager.MdiActiveDocument.TransactionManager.StartTransaction()
        Dim oModelCode As String = String.Empty
        Using tr
            Try
                ' The symbol is opened read-only because only its data is read.
                Dim oentity As Entity = tr.GetObject(SymbolId, OpenMode.ForRead)
                Dim oComponent As New Component
                ReadData(oentity, oComponent)
                oModelCode = oComponent.ModelData("ModelCode").Value
                tr.Commit()
            Catch ex As Exception
                ' Any failure aborts the transaction and the method returns String.Empty.
                tr.Abort()
            End Try
        End Using
        Return oModelCode
    End Function
    ''' <summary>
    ''' Returns the property value for given internal name
    ''' </summary>
    Public Function GetPropertyValueFromInternalName(ByVal oEntity As Entity, ByVal InternalName As String, ByVal SectionName As String) As String
        Dim xmlDoc As XmlDocument
        Dim strResultStr As String
        Dim loadEx As Exception

        Try
            ' The stored XML is read from the entity on every call; nothing is cached between
            ' lookups.
            strResultStr = GetPropertiesXMLStringFromEntity(oEntity)

            xmlDoc = New XmlDocument
            Try
                xmlDoc.LoadXml(strResultStr)
            Catch loadEx
                Return String.Empty
            End Try

            If xmlDoc.ChildNodes.Item(0).ChildNodes.Count > 0 Then
                For k = 0 To xmlDoc.ChildNodes.Item(0).ChildNodes.Count - 1
                    If xmlDoc.ChildNodes.Item(0).ChildNodes(k).Name = SectionName Then
                        Dim oNode As XmlNode
                        For Each oNode In xmlDoc.ChildNodes.Item(0).ChildNodes(k).ChildNodes
                            ' Both the section and the internal-name comparisons are exact and
                            ' case-sensitive.
                            If oNode.Attributes.GetNamedItem(strInternalName).InnerText = InternalName Then
                                ' The Value attribute text is returned as stored, with no
                                ' conversion by DataType.
                                Return oNode.Attributes.GetNamedItem(strValue).InnerText
                            End If
                        Next
                    End If

                Next
            End If

            ' String.Empty is returned both when nothing matches and when the stored value is
            ' empty. Use IsPropertyExistFromInternalName to tell the two apart.
            Return String.Empty
        Catch ex As Exception
            Return String.Empty
        End Try
    End Function
    ''' <summary>
    ''' Get property value for given internal name for given Property Section Value
    ''' </summary>
    Public Function GetPropertyValueFromInternalName(ByVal ResultStr As String, ByVal InternalName As String, ByVal SectionName As String) As String
        Dim xmlDoc As XmlDocument
        Dim loadEx As Exception

        Try
            xmlDoc = New XmlDocument
            Try
                ' Parses XML text the caller already holds, for example from
                ' GetPropertiesXMLStringFromEntity, so the entity is not opened. Each call still
                ' parses the full text again.
                xmlDoc.LoadXml(ResultStr)
            Catch loadEx
                Return String.Empty
            End Try

            If xmlDoc.ChildNodes.Item(0).ChildNodes.Count > 0 Then
                For k = 0 To xmlDoc.ChildNodes.Item(0).ChildNodes.Count - 1
                    If xmlDoc.ChildNodes.Item(0).ChildNodes(k).Name = SectionName Then
                        Dim oNode As XmlNode
                        For Each oNode In xmlDoc.ChildNodes.Item(0).ChildNodes(k).ChildNodes
                            ' Matching rules are the same as the entity overload: exact section
                            ' name and exact internal name.
                            If oNode.Attributes.GetNamedItem(strInternalName).InnerText = InternalName Then
                                Return oNode.Attributes.GetNamedItem(strValue).InnerText
                            End If
                        Next
                    End If

                Next
            End If

            Return String.Empty
        Catch ex As Exception
            Return String.Empty
        End Try
    End Function
    ''' <summary>
    ''' Get property value for given display name
    ''' </summary>
    Public Function GetPropertyValueFromDisplayName(ByVal oEntity As Entity, ByVal DisplayName As String, ByVal SectionName As String) As String
        Dim xmlDoc As XmlDocument
        Dim strResultStr As String
        Dim loadEx As Exception

        Try
            strResultStr = GetPropertiesXMLStringFromEntity(oEntity)

            xmlDoc = New XmlDocument
            Try
                xmlDoc.LoadXml(strResultStr)
            Catch loadEx
                Return String.Empty
            End Try

            If xmlDoc.ChildNodes.Item(0).ChildNodes.Count > 0 Then
                For k = 0 To xmlDoc.ChildNodes.Item(0).ChildNodes.Count - 1
                    If xmlDoc.ChildNodes.Item(0).ChildNodes(k).Name = SectionName Then
                        Dim oNode As XmlNode
                        For Each oNode In xmlDoc.ChildNodes.Item(0).ChildNodes(k).ChildNodes
                            ' The display name is compared case-insensitively while the section
                            ' name stays case-sensitive. The first match in the first matching
                            ' section is returned.
                            If oNode.Attributes.GetNamedItem(strDisplayName).InnerText.ToUpperInvariant = DisplayName.ToUpperInvariant Then
                                Return oNode.Attributes.GetNamedItem(strValue).InnerText
                            End If
                        Next
                    End If

                Next
            End If

            Return String.Empty
        Catch ex As Exception
            Return String.Empty
        End Try
    End Function
    ''' <summary>
    ''' Get the property datatype for given internal name
    ''' </summary>
    Public Function GetPropertyDataTypeFromInternalName(ByVal ResultStr As String, ByVal InternalName As String, ByVal SectionName As String) As String
        Dim xmlDoc As XmlDocument
        Dim loadEx As Exception

        Try
            xmlDoc = New XmlDocument
            Try
                xmlDoc.LoadXml(ResultStr)
            Catch loadEx
                Return String.Empty
            End Try

            If xmlDoc.ChildNodes.Item(0).ChildNodes.Count > 0 Then
                For k = 0 To xmlDoc.ChildNodes.Item(0).ChildNodes.Count - 1
                    ' Unlike the value lookups, both the section name and the internal name are
                    ' compared case-insensitively here.
                    If xmlDoc.ChildNodes.Item(0).ChildNodes(k).Name.ToUpperInvariant = SectionName.ToUpperInvariant Then
                        Dim oNode As XmlNode
                        For Each oNode In xmlDoc.ChildNodes.Item(0).ChildNodes(k).ChildNodes
                            If oNode.Attributes.GetNamedItem(strInternalName).InnerText.ToUpperInvariant = InternalName.ToUpperInvariant Then
                                ' Returns the DataType attribute text as stored; a node without
                                ' that attribute throws and ends in String.Empty.
                                Return oNode.Attributes.GetNamedItem(strDataType).InnerText
                            End If
                        Next
                    End If

                Next
            End If

            Return String.Empty
        Catch ex As Exception
            Return String.Empty
        End Try
    End Function
#End Region
#Region "AssemblyID"
    Public Sub UpadateEnvelopeAssemblyID(ByRef oEntity As Entity, ByVal AssyID As String, ByVal PropSpec As PropertySpec)
        ' The XML is read before the transaction starts. The entity is the one the caller passed
        ' in, so it is not reopened here.
        Dim resultStr As String = GetPropertiesXMLStringFromEntity(oEntity)
        Using tr As Transaction = oTransactionManager.StartTransaction()
            Try
                Dim xmlDoc As New XmlDocument
                Try
                    xmlDoc.LoadXml(resultStr)
                Catch ex As Exception
                    ' Malformed XML aborts the transaction and returns without a write.
                    tr.Abort()
                    Exit Sub
                End Try

                If xmlDoc.ChildNodes.Item(0).ChildNodes.Count > 0 Then
                    For k = 0 To xmlDoc.ChildNodes.Item(0).ChildNodes.Count - 1
                        ' Every section is searched, not one named section, and the first node in
                        ' any section whose DisplayName matches PropSpec.Name exactly, case
                        ' included, is updated.
                        For Each oNode As XmlNode In xmlDoc.ChildNodes.Item(0).ChildNodes(k).ChildNodes
                            If oNode.Attributes.GetNamedItem(strDisplayName).InnerText = PropSpec.Name Then
                                ' The value written is PropSpec.Value.
                                oNode.Attributes.GetNamedItem(strValue).InnerText = PropSpec.Value
                                Dim resBuf As ResultBuffer = GetBufferFromString(xmlDoc.InnerXml, "VESTHyDrawEnv")
                                AddXRecordToEnvelope(tr, oEntity, resBuf)
                                ' Commit happens right after the envelope record is written, and
                                ' the method stops at the first match.
                                tr.Commit()
                                Exit Sub
                            End If
                        Next

                    Next
                End If
                ' When no node matches, the transaction is committed with nothing written.
                tr.Commit()
            Catch ex As Exception
                tr.Abort()
            End Try
        End Using
    End Sub
    Public Sub UpdateEnvelopeItemID(ByRef SymbolID As ObjectId, ByVal ItemID As String)
        Dim tr As Transaction = oTransactionManager.StartTransaction()
        Using tr
            ' The symbol is opened read-only in this method's own transaction, and the same
            ' transaction is handed to AddXRecordToEnvelope.
            Dim Envelope As Entity = tr.GetObject(SymbolID, OpenMode.ForRead)
            Dim resultStr As String = GetPropertiesXMLStringFromEntity(Envelope)
            Try
                Dim xmlDoc As New XmlDocument
                Try
                    xmlDoc.LoadXml(resultStr)
                Catch ex As Exception
                    tr.Abort()
                    Exit Sub
                End Try

                If xmlDoc.ChildNodes.Item(0).ChildNodes.Count > 0 Then
                    For k = 0 To xmlDoc.ChildNodes.Item(0).ChildNodes.Count - 1
                        For Each oNode As XmlNode In xmlDoc.ChildNodes.Item(0).ChildNodes(k).ChildNodes
                            ' Across all sections, the node whose InternalName is exactly "ItemID"
                            ' is the one updated.
                            If oNode.Attributes.GetNamedItem(strInternalName).InnerText = strItemIDIntName Then
                                oNode.Attributes.GetNamedItem(strValue).InnerText = ItemID
                                Dim resBuf As ResultBuffer = GetBufferFromString(xmlDoc.InnerXml, "VESTHyDrawEnv")
                                ' The full document is stored back under the envelope key
                                ' "VESTHyDrawEnv".
                                AddXRecordToEnvelope(tr, Envelope, resBuf)
                                tr.Commit()
                                Exit Sub
                            End If
                        Next

                    Next
                End If
                ' If no ItemID node exists, the transaction commits with no change, and the caller
                ' gets no signal.
                tr.Commit()
            Catch ex As Exception
                tr.Abort()
            End Try
        End Using
    End Sub
    Public Sub UpadateEnvelopeAssemblyID(ByRef SymbolID As ObjectId, ByVal AssyID As String)
        Dim tr As Transaction = oTransactionManager.StartTransaction()
        Using tr
            ' Same flow as UpdateEnvelopeItemID: open read-only, read the XML, then search all
            ' sections.
            Dim Envelope As Entity = tr.GetObject(SymbolID, OpenMode.ForRead)
            Dim resultStr As String = GetPropertiesXMLStringFromEntity(Envelope)
            Try
                Dim xmlDoc As New XmlDocument
                Try
                    xmlDoc.LoadXml(resultStr)
                Catch ex As Exception
                    tr.Abort()
                    Exit Sub
                End Try

                If xmlDoc.ChildNodes.Item(0).ChildNodes.Count > 0 Then
                    For k = 0 To xmlDoc.ChildNodes.Item(0).ChildNodes.Count - 1
                        For Each oNode As XmlNode In xmlDoc.ChildNodes.Item(0).ChildNodes(k).ChildNodes
                            ' Targets the node whose InternalName is exactly "AssemblyID",
                            ' case-sensitively, and writes AssyID into its Value attribute.
                            If oNode.Attributes.GetNamedItem(strInternalName).InnerText = strAssyIDIntName Then
                                oNode.Attributes.GetNamedItem(strValue).InnerText = AssyID
                                Dim resBuf As ResultBuffer = GetBufferFromString(xmlDoc.InnerXml, "VESTHyDrawEnv")
                                AddXRecordToEnvelope(tr, Envelope, resBuf)
                                ' Only the first AssemblyID node found is changed before commit.
                                tr.Commit()
                                Exit Sub
                            End If
                        Next

                    Next
                End If
                ' When no AssemblyID node exists, the transaction commits with nothing written.
                tr.Commit()
            Catch ex As Exception
                tr.Abort()
            End Try
        End Using
    End Sub
#End Region

#End Region


End Class

Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.ApplicationServices.Core
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.EditorInput
Imports System
Imports TalvaBex.DataModuleClass
Imports HyDrawCAD_CommonFunction.HACGlobal
Imports Autodesk.AutoCAD.Colors
Imports HyDrawSystem
Imports HyDrawCAD_ObjectsManager
Imports System.Runtime.InteropServices
Imports System.Drawing
Imports System.XML

Partial Public Class SymbolProperty

#Region "Variables"

#End Region

#Region "Linked Data Methods"

    ''' <summary>
    ''' Builds the XML by string concatenation: a LinkedData root holding LinkedDocuments and then
    ''' LinkedGeometries, each entry a LinkedDocument element with FolderPath, FileName and
    ''' Description escaped by ReplaceSpecialCharatersInXmlString. The wrapper elements are written
    ''' even when a list is Nothing, so GetLinkedDataFromXMLNode, which reads by position, always
    ''' finds documents at child 0 and geometries at child 1. For example, one document gives
    ''' &lt;LinkedData&gt;&lt;LinkedDocuments&gt;&lt;LinkedDocument
    ''' .../&gt;&lt;/LinkedDocuments&gt;&lt;LinkedGeometries&gt;&lt;/LinkedGeometries&gt;&lt;/LinkedData&gt;.
    ''' </summary>
    Private Function GetLinkedDataXML(ByVal DocsLinkedToModel As LinkedData) As String
        Dim strLinkedData As String

        strLinkedData = "<LinkedData>"

        strLinkedData += "<LinkedDocuments>"

        If DocsLinkedToModel.LinkedDocuments IsNot Nothing Then
            For Each oDocToLink As LinkedDocument In DocsLinkedToModel.LinkedDocuments
                strLinkedData += "<LinkedDocument FolderPath = """ & ReplaceSpecialCharatersInXmlString(oDocToLink.FolderPath) & """"
                strLinkedData += " FileName = """ & ReplaceSpecialCharatersInXmlString(oDocToLink.FileName) & """"
                strLinkedData += " Description = """ & ReplaceSpecialCharatersInXmlString(oDocToLink.Description) & """"
                strLinkedData += "></LinkedDocument>"
            Next

        End If

        strLinkedData += "</LinkedDocuments>"

        strLinkedData += "<LinkedGeometries>"

        If DocsLinkedToModel.LinkedGeometries IsNot Nothing Then
            ' Geometries use the same LinkedDocument element and attributes, so one parsing
            ' routine reads both sections back.
            For Each oDocToLink As LinkedDocument In DocsLinkedToModel.LinkedGeometries
                strLinkedData += "<LinkedDocument FolderPath = """ & ReplaceSpecialCharatersInXmlString(oDocToLink.FolderPath) & """"
                strLinkedData += " FileName = """ & ReplaceSpecialCharatersInXmlString(oDocToLink.FileName) & """"
                strLinkedData += " Description = """ & ReplaceSpecialCharatersInXmlString(oDocToLink.Description) & """"
                strLinkedData += "></LinkedDocument>"
            Next
        End If

        strLinkedData += "</LinkedGeometries>"

        strLinkedData += "</LinkedData>"

        Return strLinkedData

    End Function


    ''' <summary>
    ''' Same layout as GetLinkedDataXML, except that a False flag leaves its section empty. Both
    ''' wrappers are still written to keep their positions. For example, IsDocument False and
    ''' IsCADFiles True gives an empty &lt;LinkedDocuments&gt;&lt;/LinkedDocuments&gt; followed by
    ''' the filled geometries section.
    ''' </summary>
    Private Function GetSeparateLinkedDataXML(ByVal DocsLinkedToModel As LinkedData, ByVal IsDocument As Boolean, ByVal IsCADFiles As Boolean) As String
        Dim strLinkedData As String

        strLinkedData = "<LinkedData>"

        strLinkedData += "<LinkedDocuments>"

        If IsDocument = True Then
            If DocsLinkedToModel.LinkedDocuments IsNot Nothing Then
                For Each oDocToLink As LinkedDocument In DocsLinkedToModel.LinkedDocuments
                    strLinkedData += "<LinkedDocument FolderPath = """ & ReplaceSpecialCharatersInXmlString(oDocToLink.FolderPath) & """"
                    strLinkedData += " FileName = """ & ReplaceSpecialCharatersInXmlString(oDocToLink.FileName) & """"
                    strLinkedData += " Description = """ & ReplaceSpecialCharatersInXmlString(oDocToLink.Description) & """"
                    strLinkedData += "></LinkedDocument>"
                Next

            End If
        End If
        strLinkedData += "</LinkedDocuments>"

        strLinkedData += "<LinkedGeometries>"
        If IsCADFiles = True Then
            If DocsLinkedToModel.LinkedGeometries IsNot Nothing Then
                For Each oDocToLink As LinkedDocument In DocsLinkedToModel.LinkedGeometries
                    strLinkedData += "<LinkedDocument FolderPath = """ & ReplaceSpecialCharatersInXmlString(oDocToLink.FolderPath) & """"
                    strLinkedData += " FileName = """ & ReplaceSpecialCharatersInXmlString(oDocToLink.FileName) & """"
                    strLinkedData += " Description = """ & ReplaceSpecialCharatersInXmlString(oDocToLink.Description) & """"
                    strLinkedData += "></LinkedDocument>"
                Next
            End If
        End If
        strLinkedData += "</LinkedGeometries>"

        strLinkedData += "</LinkedData>"

        Return strLinkedData

    End Function

    ''' <summary>
    ''' Gets the properties XML stored on the entity and scans the root element's children for a
    ''' LinkedData element, which it converts. If the entity has no properties XML, a fresh
    ''' LinkedData with no lists assigned is returned.
    ''' </summary>
    Public Function ReadLinkedData(ByVal oEntity As Entity) As LinkedData
        Dim oLinkedData As New LinkedData
        Dim strSymbolPropertiesDataXML As String = GetPropertiesXMLStringFromEntity(oEntity)
        If strSymbolPropertiesDataXML <> String.Empty Then
            Dim XMLDoc As New System.Xml.XmlDocument
            Try
                XMLDoc.LoadXml(strSymbolPropertiesDataXML)
            Catch ex As System.Exception

            End Try

            ' ChildNodes.Item(0) is the document's first node, so the properties root must come
            ' first, with no XML declaration or comment before it.
            If XMLDoc.ChildNodes.Item(0).ChildNodes.Count > 0 Then
                For i As Integer = 0 To XMLDoc.ChildNodes.Item(0).ChildNodes.Count - 1
                    If XMLDoc.ChildNodes.Item(0).ChildNodes.Item(i).Name = strLinkedData Then
                        ' If the root holds more than one LinkedData element, the last one
                        ' overwrites the earlier results.
                        oLinkedData = GetLinkedDataFromXMLNode(XMLDoc.ChildNodes.Item(0).ChildNodes.Item(i))
                    End If
                Next

            End If
        End If
        Return oLinkedData
    End Function


    ''' <summary>
    ''' Reads by position, not by name: the first child is taken as documents and the second as
    ''' geometries, matching the order GetLinkedDataXML writes. Every LinkedDocument element must
    ''' carry all three attributes. A Nothing node returns Nothing. A section with no entries leaves
    ''' its property unassigned rather than setting an empty collection.
    ''' </summary>
    Private Function GetLinkedDataFromXMLNode(ByVal LinkedDataXMLNode As XmlNode) As LinkedData

        If LinkedDataXMLNode Is Nothing Then Return Nothing

        Dim oLinkedData As New LinkedData
        Dim oLinkedDocuments As New LinkedDocuments
        Dim oLinkedGeometries As New LinkedDocuments
        Dim oLinkedDocumentNode As XmlNode

        If LinkedDataXMLNode.ChildNodes.Item(0) IsNot Nothing Then

            For Docloop As Integer = 0 To LinkedDataXMLNode.ChildNodes.Item(0).ChildNodes.Count - 1
                oLinkedDocumentNode = LinkedDataXMLNode.ChildNodes.Item(0).ChildNodes.Item(Docloop)
                Dim oLinkedDoc As New LinkedDocument
                oLinkedDoc.FolderPath = oLinkedDocumentNode.Attributes.GetNamedItem("FolderPath").InnerText
                oLinkedDoc.FileName = oLinkedDocumentNode.Attributes.GetNamedItem("FileName").InnerText
                oLinkedDoc.Description = oLinkedDocumentNode.Attributes.GetNamedItem("Description").InnerText
                oLinkedDocuments.Add(oLinkedDoc)
            Next
            If oLinkedDocuments.Count > 0 Then
                oLinkedData.LinkedDocuments = oLinkedDocuments
            End If
        End If

        ' The geometries use their own collection, created above, so the two lists never share one
        ' object.
        oLinkedDocuments = Nothing

        ' Item(1) is Nothing when the node has only one child, so a node with only a documents
        ' section yields no geometries.
        If LinkedDataXMLNode.ChildNodes.Item(1) IsNot Nothing Then
            For GeomLoop As Integer = 0 To LinkedDataXMLNode.ChildNodes.Item(1).ChildNodes.Count - 1
                oLinkedDocumentNode = LinkedDataXMLNode.ChildNodes.Item(1).ChildNodes.Item(GeomLoop)
                Dim oLinkedDoc As New LinkedDocument
                oLinkedDoc.FolderPath = oLinkedDocumentNode.Attributes.GetNamedItem("FolderPath").InnerText
                oLinkedDoc.FileName = oLinkedDocumentNode.Attributes.GetNamedItem("FileName").InnerText
                oLinkedDoc.Description = oLinkedDocumentNode.Attributes.GetNamedItem("Description").InnerText
                oLinkedGeometries.Add(oLinkedDoc)
            Next
            If oLinkedGeometries.Count > 0 Then
                oLinkedData.LinkedGeometries = oLinkedGeometries
            End If
        End If

        oLinkedGeometries = Nothing

        Return oLinkedData

    End Function

#End Region

#Region "Design Note Methods"

    ''' <summary>
    ''' Stores the note as XData under HyDrawDesignNotes, then draws or removes the note icon,
    ''' commits, and only then copies the note onto the in-memory item. Any exception, including a
    ''' Nothing note reaching Trim, aborts the transaction, so neither the XData nor the icon change
    ''' is kept and the item is not updated.
    ''' </summary>
    Public Sub SaveDesignNote(ByVal SymbolID As ObjectId, ByVal Note As String)
        Using oTransaction As Transaction = oTransactionManager.StartTransaction
            Try
                Dim oentity As Entity = oTransaction.GetObject(SymbolID, OpenMode.ForRead)
                ' The symbol is opened for read and then upgraded, because AddXDataToEntity and
                ' the icon helpers write to it.
                oentity.UpgradeOpen()
                'Calling Generic function To add / update Design Note
                Dim oResultBuffer As ResultBuffer = GetBufferFromString(Note, "HyDrawDesignNotes")
                AddXDataToEntity(acDocument, oTransaction, oentity, oResultBuffer, "HyDrawDesignNotes")

                'If Note is empty we need to erase the icon and not to create it.
                If Note.Trim <> "" Then
                    HyDrawCAD_DesignNote.HelperClass.DrawDesignNote(oTransaction, oentity)
                Else
                    'Erase the icon
                    HyDrawCAD_DesignNote.HelperClass.RemoveDesignNote(oTransaction, oentity)
                End If
                ' The entity is put back to read before commit, so it is no longer open for write
                ' when the transaction ends.
                oentity.DowngradeOpen()
                oTransaction.Commit()

                ' Handle.Value.ToString gives the handle in decimal, for example handle 2A becomes
                ' "42", so the objects manager must key its items in that form. DesignData is
                ' reached through late binding on Object.
                Dim oItem As Object = HyDrawObjectsManager.ActiveHyDrawSystem.GetItembyID(SymbolID.Handle.Value.ToString)
                If oItem IsNot Nothing Then
                    oItem.DesignData.DesignNote = Note
                End If

            Catch ex As System.Exception
                oTransaction.Abort()
            End Try
        End Using

    End Sub

    ''' <summary>
    ''' Acts only when the symbol's block definition has an ITEM# attribute definition. It then
    ''' registers the HyDrawDesignNotesIcons application name if missing and stores the reference's
    ''' handle on that definition as XData. The name must be registered before XData under it can be
    ''' assigned, which is why registration comes first. The registry comes from the active
    ''' document, not from trans's database.
    ''' </summary>
    Private Sub AddDesignNoteIconDetailsWithItemID(ByRef blkRef As BlockReference, ByRef trans As Transaction)
        Dim resbuf As ResultBuffer = New ResultBuffer()
        Dim acBlkTbl As BlockTableRecord
        acBlkTbl = trans.GetObject(blkRef.BlockTableRecord, OpenMode.ForWrite)
        Dim AttDef As AttributeDefinition = Nothing
        If AtrbDefinitionExist(AttDef, strItemIDTag, acBlkTbl, trans) = True Then
            Dim oRegAppTable As RegAppTable = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Database.RegAppTableId.GetObject(OpenMode.ForWrite)
            If oRegAppTable.Has("HyDrawDesignNotesIcons") = False Then
                Dim regAppTableNewRecord As RegAppTableRecord = New RegAppTableRecord
                regAppTableNewRecord.Name = "HyDrawDesignNotesIcons"
                oRegAppTable.Add(regAppTableNewRecord)
                trans.AddNewlyCreatedDBObject(regAppTableNewRecord, True)
            End If

            ' Group code 1001 opens the application's XData section, and 1000 holds a string
            ' value.
            resbuf.Add(New TypedValue(1001, "HyDrawDesignNotesIcons"))
            resbuf.Add(New TypedValue(1000, blkRef.Handle.Value.ToString))
            AttDef.UpgradeOpen()
            ' The XData sits on the attribute definition inside the block table record, which
            ' every reference of the block shares. Each call therefore replaces the handle stored
            ' by the previous one.
            AttDef.XData = resbuf
        End If
    End Sub

    ''' <summary>
    ''' Returns the text SaveDesignNote wrote under the same application name.
    ''' </summary>
    Public Function ReadDesignNote(ByVal oEntity As Entity) As String
        Return ReadEntityXDataAsString(oEntity, "HyDrawDesignNotes")
    End Function

    ''' <summary>
    ''' Returns the inverse: any text containing TRUE, in any case, gives False, and everything
    ''' else, including an empty string, gives True. For example, "True" gives False and "no" gives
    ''' True. A Nothing argument throws at ToUpperInvariant.
    ''' </summary>
    Private Function ReadBoolValues(ByVal oStr As String) As Boolean
        'Return the Invert boolean value
        If oStr.ToUpperInvariant.Contains("TRUE") = True Then
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Opens its own transaction and returns Not Invisible for the first attribute whose tag
    ''' matches PropertyInternalName, ignoring case. False is returned when no tag matches, or when
    ''' the symbol is not a block reference, since the cast then throws and is caught.
    ''' </summary>
    Public Function IsPropertyVisible(ByVal PropertyInternalName As String, ByVal SymbolId As ObjectId) As Boolean
        Dim IsVisible As Boolean = False
        Using oTransaction As Transaction = acDocument.Database.TransactionManager.StartTransaction
            Try
                Dim oRefBlock As BlockReference = oTransaction.GetObject(SymbolId, OpenMode.ForRead)
                Dim acAttColl As AttributeCollection = oRefBlock.AttributeCollection

                For Each objID As ObjectId In acAttColl
                    Dim AcAttRef As AttributeReference = TryCast(oTransaction.GetObject(objID, OpenMode.ForRead), AttributeReference)
                    If AcAttRef.Tag.ToUpperInvariant = PropertyInternalName.ToUpperInvariant Then
                        IsVisible = Not AcAttRef.Invisible
                        Exit For
                    End If
                Next

                oTransaction.Commit()
            Catch ex As System.Exception
                oTransaction.Abort()
            End Try
        End Using

        Return IsVisible

    End Function


    ''' <summary>
    ''' Overload for callers that already hold the block reference and an open transaction. It
    ''' neither starts nor commits a transaction and uses the same case-insensitive tag match.
    ''' </summary>
    Public Function IsPropertyVisible(ByVal PropertyInternalName As String, ByVal blkRef As BlockReference, ByVal acTrans As Transaction) As Boolean
        Dim IsVisible As Boolean = False

        Dim acAttColl As AttributeCollection = blkRef.AttributeCollection

        For Each objID As ObjectId In acAttColl
            Dim AcAttRef As AttributeReference = TryCast(acTrans.GetObject(objID, OpenMode.ForRead), AttributeReference)
            If AcAttRef.Tag.ToUpperInvariant = PropertyInternalName.ToUpperInvariant Then
                IsVisible = Not AcAttRef.Invisible
                Exit For
            End If
        Next

        Return IsVisible

    End Function

    ''' <summary>
    ''' Same check against the fixed tag AccessoryID0. A symbol that is not a block reference
    ''' returns False without raising an error.
    ''' </summary>
    Public Function IsAccessoryIDVisible(ByVal SymbolId As ObjectId) As Boolean
        Dim IsVisible As Boolean = False
        Using oTransaction As Transaction = acDocument.Database.TransactionManager.StartTransaction
            Try
                Dim oEntity As Entity = oTransaction.GetObject(SymbolId, OpenMode.ForRead)
                If TypeOf oEntity Is BlockReference Then
                    Dim oRefBlock As BlockReference = oEntity

                    Dim acAttColl As AttributeCollection = oRefBlock.AttributeCollection

                    For Each objID As ObjectId In acAttColl
                        Dim AcAttRef As AttributeReference = TryCast(oTransaction.GetObject(objID, OpenMode.ForRead), AttributeReference)
                        If AcAttRef.Tag.ToUpperInvariant = "AccessoryID0".ToUpperInvariant Then
                            IsVisible = Not AcAttRef.Invisible
                            Exit For
                        End If
                    Next
                End If

                oTransaction.Commit()
            Catch ex As System.Exception
                oTransaction.Abort()
            End Try
        End Using

        Return IsVisible

    End Function

    ''' <summary>
    ''' Two links must agree: the envelope's stored display text handle for InternalName, and the
    ''' text's own XData naming the envelope. Only when the text's back-reference equals this
    ''' envelope's decimal handle, for example both "42", is the text's Visible returned. Otherwise
    ''' the result stays False.
    ''' </summary>
    Public Function IsEnvelopeAccessoryVisible(ByVal objid As ObjectId, ByVal InternalName As String) As Boolean
        Dim IsVisible As Boolean
        Dim EnvTextHandle As String = String.Empty
        Using oTransaction As Transaction = acDocument.Database.TransactionManager.StartTransaction
            Try
                Dim oEntity As DBObject
                oEntity = oTransaction.GetObject(objid, OpenMode.ForWrite)
                EnvTextHandle = GetEnvDisplayTextHandle(oEntity, InternalName)
                Dim oID As ObjectId = GetObjectIDFromHandle(EnvTextHandle)
                ' A null or erased id leaves the result False.
                If Not oID.IsNull And Not oID.IsErased Then
                    Dim oDispText As DBText = oTransaction.GetObject(oID, OpenMode.ForRead)
                    Dim strHandle As String = GetEnvHandleOfDisplayText(oDispText)
                    If strHandle = oEntity.Handle.Value.ToString Then
                        oTransaction.Commit()
                        IsVisible = oDispText.Visible
                        Return IsVisible
                    Else
                        oDispText.Dispose()
                    End If
                End If
                oTransaction.Commit()

            Catch
                oTransaction.Abort()
            End Try
        End Using

        Return IsVisible

    End Function

    ''' <summary>
    '''  Ensure that is the Envelope is having Valid Display Text
    ''' </summary>
    ''' <param name="oEntity">Envelope</param>
    Public Function IsValidEnvelopeDisplayText(ByVal oEntity As Entity) As Boolean

        ' A display text counts as valid only when it is a DBText carrying XData under
        ' DisplayTextAppName. Any exception during the lookup is treated as invalid.
        If TypeOf oEntity Is DBText Then

            Try
                Dim oResult As ResultBuffer = oEntity.GetXDataForApplication(DisplayTextAppName)

                If oResult Is Nothing Then Return False
            Catch ex As System.Exception
                Return False
            End Try

            Return True
        Else

            Return False

        End If

    End Function

    ''' <summary>
    ''' Re-links envelopes to texts after both have been given new objects. EnvelopeIDMapping maps
    ''' an old envelope handle to its new id, and EnvTextIDMapping maps an old text handle to its
    ''' new id. For each stored text handle, the text is used if it is already a mapped target, or
    ''' the mapped text is used if the handle is an old key. In both cases the text's back-reference
    ''' is moved to the envelope's current handle, but only if it still names the old envelope
    ''' handle. The envelope entry for the text's internal name then gets the text's handle.
    ''' Example: envelope "100"→200, text "101"→201 with XData "100": the text becomes "200" and the
    ''' envelope stores "201".
    ''' </summary>
    Public Sub ChangeDisplayTextHandleOfEnvelopes(ByVal EnvelopeIDMapping As Dictionary(Of String, ObjectId),
                            ByVal EnvTextIDMapping As Dictionary(Of String, ObjectId))

        Using oTransaction As Transaction = acDocument.Database.TransactionManager.StartTransaction

            For i As Integer = 0 To EnvelopeIDMapping.Count - 1
                Dim oEntityID As ObjectId
                ' Values(i) and Keys(i) index the same dictionary in enumeration order, so the
                ' pair at position i belongs to one envelope. Each mapped id must be a Polyline
                ' for the assignment below.
                oEntityID = EnvelopeIDMapping.Values(i)
                Dim oEntity As Polyline
                oEntity = oTransaction.GetObject(oEntityID, OpenMode.ForWrite)
                Dim DisplayTextHandle As Collection = GetEnvDisplayTextHandles(oEntity)
                If DisplayTextHandle.Count > 0 Then
                    Dim Historylist As New Dictionary(Of String, String)
                    For Each OldTexthandle As String In DisplayTextHandle
                        Dim ObjID As ObjectId = GetObjectIDFromHandle(OldTexthandle)
                        If EnvTextIDMapping.ContainsValue(ObjID) Then
                            Dim strDBText As String
                            ' Reverse lookup from new id to old text handle. If several keys map
                            ' to the same id, the last one wins.
                            For Each kvp As KeyValuePair(Of String, ObjectId) In EnvTextIDMapping
                                If kvp.Value = ObjID Then
                                    strDBText = kvp.Key
                                End If
                            Next
                            Dim oDBTextText As DBText
                            oDBTextText = oTransaction.GetObject(ObjID, OpenMode.ForWrite)
                            Historylist.Add(OldTexthandle, strDBText)

                            Dim EnvHandleOfText As String = GetEnvHandleOfDisplayText(oDBTextText)

                            ' The back-reference is rewritten only when the text still points at
                            ' the old envelope, so texts owned by another envelope keep their
                            ' link.
                            If EnvHandleOfText = EnvelopeIDMapping.Keys(i) Then
                                Dim oEnvHanddle As String = oEntity.Handle.Value.ToString
                                AddEnvXdataToDisplayText(acDocument, oTransaction, oDBTextText, oEnvHanddle)
                            End If

                            Dim InternalName As String = GetInternalNameofDBText(oDBTextText)
                            UpdateEnvelopeDisplayTextHandleByInternalName(oEntity, InternalName, oDBTextText.Handle.Value.ToString)

                        End If
                        If EnvTextIDMapping.ContainsKey(OldTexthandle) Then
                            Dim NewDispTextID As ObjectId = EnvTextIDMapping.Item(OldTexthandle)
                            Dim oDBTextText As DBText
                            oDBTextText = oTransaction.GetObject(NewDispTextID, OpenMode.ForWrite)
                            Historylist.Add(OldTexthandle, oDBTextText.Handle.Value.ToString)

                            Dim EnvHandleOfText As String = GetEnvHandleOfDisplayText(oDBTextText)

                            If EnvHandleOfText = EnvelopeIDMapping.Keys(i) Then
                                Dim oEnvHanddle As String = oEntity.Handle.Value.ToString
                                AddEnvXdataToDisplayText(acDocument, oTransaction, oDBTextText, oEnvHanddle)
                            End If

                            Dim InternalName As String = GetInternalNameofDBText(oDBTextText)
                            UpdateEnvelopeDisplayTextHandleByInternalName(oEntity, InternalName, oDBTextText.Handle.Value.ToString)

                        End If


                    Next

                End If

            Next
            ' Everything is committed in one transaction. An exception leaves the Using block
            ' without a commit, and disposing the transaction discards all changes.
            oTransaction.Commit()
        End Using

    End Sub

    ''' <summary>
    ''' Parses the envelope's XData XML and replaces every attribute value of the first DisplayText
    ''' element that appears as a key in OldAndNewTextHandles. Attributes are matched on their
    ''' value, not their name. The envelope must already be open for write. With no XData nothing
    ''' happens, and any exception, such as unparsable XML, leaves the XData unchanged.
    ''' </summary>
    Friend Sub ReplaceOldTextHandlesInEnvelope(ByVal Envelope As Polyline,
                                            ByVal OldAndNewTextHandles As Dictionary(Of String, String))
        Try
            'Check whether it has XData
            Dim oResultBuffer As ResultBuffer = Envelope.GetXDataForApplication(DisplayTextAppName)

            If oResultBuffer Is Nothing Then
                Exit Sub
            End If

            'Read the string in XData
            Dim oData As String = GetStrFromBuffer(oResultBuffer)

            Dim ParsedxData As XDocument = XDocument.Parse(oData)

            ' Indexing the first element throws when no DisplayText element exists. The outer
            ' Catch then ends the method without writing.
            Dim DisplayTextnode As XElement = ParsedxData.Descendants(strDisplayText)(0)

            If DisplayTextnode IsNot Nothing Then

                For Each oAttribute As XAttribute In DisplayTextnode.Attributes
                    If OldAndNewTextHandles.ContainsKey(oAttribute.Value) Then
                        oAttribute.Value = OldAndNewTextHandles.Item(oAttribute.Value)
                    End If
                Next

                ' XDocument.ToString writes the XML indented and without a declaration, and that
                ' text becomes the new XData.
                oData = ParsedxData.ToString

                'Update in XData

                Dim NewResultBuffer As ResultBuffer = GetBufferFromString(oData, DisplayTextAppName)

                If Envelope.IsWriteEnabled Then
                    Envelope.XData = NewResultBuffer
                Else
                    Envelope.XData = NewResultBuffer
                End If

            End If

        Catch ex As System.Exception

        End Try
    End Sub

    ''' <summary>
    ''' Applies the same matrix to every text listed on the envelope, so the texts move together
    ''' with it. Texts are opened for write in the caller's transaction. An exception stops the
    ''' loop, but texts already moved stay transformed within that transaction.
    ''' </summary>
    Public Sub RelocateEnvelopeText(ByVal oEntity As Entity, ByVal DisplacementMatrix As Matrix3d, ByVal acTrans As Transaction)
        Try
            Dim ColCADText As New Collection
            Dim EnvDisplayAllTextHandle As ObjectIdCollection = GetEnvDisplayAllTextHandle(oEntity)
            For Each oID As ObjectId In EnvDisplayAllTextHandle
                Dim oText As Entity = acTrans.GetObject(oID, OpenMode.ForWrite)
                oText.TransformBy(DisplacementMatrix)
            Next
        Catch ex As System.Exception

        End Try
    End Sub


#End Region

End Class

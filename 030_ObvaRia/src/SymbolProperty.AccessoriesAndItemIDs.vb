Imports Autodesk.AutoCAD
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Acet = Autodesk.AutoCAD.EditorInput

Imports System.Xml
Imports HyDrawSystem
Imports HyDrawSystem.Properties
Imports Acad = Autodesk.AutoCAD
Imports acApp = Autodesk.AutoCAD.ApplicationServices
Imports acDb = Autodesk.AutoCAD.DatabaseServices
Imports acGe = Autodesk.AutoCAD.Geometry
Imports acRx = Autodesk.AutoCAD.Runtime
Imports acWin = Autodesk.AutoCAD.Windows


Partial Public Class SymbolProperty

    ''' <summary>
    ''' Builds a tag-to-value map of the block reference's attributes inside a short
    ''' OpenCloseTransaction. Tags containing "solenoid" in any case keep their original case, and
    ''' the exact tag "ITEM#" is kept as is; every other tag is lower-cased. For example,
    ''' "Solenoid_A" stays "Solenoid_A", "Item#" becomes "item#" and "PRESSURE" becomes "pressure".
    ''' If two tags give the same key (for example "Flow" and "FLOW"), Add throws and the exception
    ''' leaves the method. An id that is not a block reference makes DirectCast throw.
    ''' </summary>
    Public Function GetDisplaypropertiesItems(ByVal oEntityId As ObjectId, ByVal activedoc As Document) As Dictionary(Of String, String)
        Dim strItemID As String = String.Empty
        Dim oAttribsData As New Dictionary(Of String, String)
        Using oEntityTrans As OpenCloseTransaction = activedoc.Database.TransactionManager.StartOpenCloseTransaction
            Dim oBlkRef As BlockReference = DirectCast(oEntityTrans.GetObject(oEntityId, OpenMode.ForRead), BlockReference)
            Dim AttColl As AttributeCollection = oBlkRef.AttributeCollection
            Dim attRef As AttributeReference
            For Each oId As ObjectId In AttColl
                attRef = DirectCast(oEntityTrans.GetObject(oId, OpenMode.ForRead), AttributeReference)

                If attRef.Tag.ToLowerInvariant.Contains("solenoid") Then
                    oAttribsData.Add(attRef.Tag, attRef.TextString)
                ElseIf attRef.Tag.Equals(strItemIDTag) Then
                    oAttribsData.Add(attRef.Tag, attRef.TextString)
                Else
                    oAttribsData.Add(attRef.Tag.ToLowerInvariant, attRef.TextString)
                End If
            Next
            oEntityTrans.Commit()
            Return oAttribsData
        End Using
    End Function

    ''' <summary>
    ''' Returns the text of the first attribute whose tag upper-cases to "ITEM#", or an empty string
    ''' if there is none. The caller owns the transaction, which must still be active; this method
    ''' never commits or ends it.
    ''' </summary>
    Public Function GetItemID(ByVal blkRef As BlockReference, ByVal myTrans As Transaction) As String
        Dim strItemID As String = String.Empty
        Dim attColl As AttributeCollection = blkRef.AttributeCollection
        Dim attRef As AttributeReference
        For Each attId As ObjectId In attColl
            attRef = DirectCast(myTrans.GetObject(attId, OpenMode.ForRead), AttributeReference)
            If attRef.Tag.ToUpperInvariant = strItemIDTag Then
                strItemID = attRef.TextString
                attRef.Dispose()
                Exit For
            End If
        Next
        Return strItemID
    End Function

    ''' <summary>
    ''' Finds the item ID by scanning every entity in the block table record that owns the envelope,
    ''' such as the space it was drawn in. The cost grows with the size of that space.
    ''' </summary>
    Public Function GetEnvelopeItemIDNew(ByVal Envelope As Polyline, ByVal acTrans As Transaction) As String
        Dim strItemID As String = String.Empty

        'Open the owner Block table record for read
        Dim acBlkId As ObjectId = Envelope.BlockId
        Dim acBlkTblRec As BlockTableRecord =
                    DirectCast(acTrans.GetObject(acBlkId,
                                                    OpenMode.ForRead),
                                  BlockTableRecord)

        'Loop through each object in the block and check 
        'if the object is DBText as well as it has display text
        'Xdata attached to it.
        Dim EnvBlkRecEnum As BlockTableRecordEnumerator = acBlkTblRec.GetEnumerator
        ' The envelope's handle is computed once and then compared as a string with the envelope
        ' handle that each tagged display text points back to.
        Dim strEnvelopeHandle As String = oEntOriginalHandle(Envelope)
        Do Until EnvBlkRecEnum.MoveNext = False
            '' Get the entity
            Dim oEnt As Autodesk.AutoCAD.DatabaseServices.Entity =
                        DirectCast(acTrans.GetObject(EnvBlkRecEnum.Current,
                                                         OpenMode.ForRead),
                                       Autodesk.AutoCAD.DatabaseServices.Entity)
            ' Any failure while examining one entity is swallowed, so an unreadable text only
            ' skips that entity and the scan goes on. If no text matches, the result is an empty
            ' string.
            Try
                If TypeOf oEnt Is DBText Then

                    '' Check if the entity has Xdata attached to it
                    Dim ResultBuf As ResultBuffer =
                    oEnt.GetXDataForApplication(DisplayTextAppName)

                    If ResultBuf IsNot Nothing Then

                        Dim oText As Autodesk.AutoCAD.DatabaseServices.DBText = DirectCast(oEnt, Autodesk.AutoCAD.DatabaseServices.DBText)
                        Dim strEnvHandle As String = GetEnvHandleOfDisplayText(oText)
                        ' The first display text linked to this envelope wins, and the loop stops
                        ' there.
                        If strEnvelopeHandle = strEnvHandle Then
                            strItemID = oText.TextString
                            oText.Dispose()
                            Exit Do
                        End If
                    End If
                End If
            Catch
            End Try
        Loop
        Return strItemID
    End Function

    ''' <summary>
    ''' Resolves the item ID by following the handle stored for the envelope's ITEMID display text,
    ''' using the caller's transaction. Any failure, such as an unknown handle or a non-text object,
    ''' is swallowed and gives an empty string.
    ''' </summary>
    Public Function GetEnvelopeItemID(ByVal Envelope As Polyline, acTrans As Transaction) As String
        Dim strItemID As String = String.Empty
        Dim strProp As String = "ITEMID"

        Try
            Dim strEnvelopeHandle As String = GetEnvDisplayTextHandle(Envelope, strProp)
            Dim objId As ObjectId = GetObjectIDFromHandle(strEnvelopeHandle)
            If Not objId.IsNull And Not objId.IsErased Then
                Dim oText As DBText = DirectCast(acTrans.GetObject(objId, OpenMode.ForRead), DBText)
                strItemID = oText.TextString
                oText.Dispose()

            End If
        Catch
        End Try

        Return strItemID
    End Function

    ''' <summary>
    ''' Same lookup as the transaction-taking overload, but it opens the envelope from its id in its
    ''' own transaction on acDocument. On any failure it aborts and returns an empty string.
    ''' </summary>
    Public Function GetEnvelopeItemID(ByVal EnvelopeID As ObjectId) As String
        Dim strItemID As String = String.Empty
        Dim strProp As String = "ITEMID"

        Using EnvTrans As Transaction = acDocument.Database.TransactionManager.StartTransaction
            Try
                Dim oEnv As Polyline = DirectCast(EnvTrans.GetObject(EnvelopeID, OpenMode.ForRead), Polyline)
                Dim strEnvelopeHandle As String = GetEnvDisplayTextHandle(oEnv, strProp)
                Dim objId As ObjectId = GetObjectIDFromHandle(strEnvelopeHandle)
                If Not objId.IsNull And Not objId.IsErased Then
                    Dim oText As DBText = DirectCast(EnvTrans.GetObject(objId, OpenMode.ForRead), DBText)
                    strItemID = oText.TextString
                    oText.Dispose()

                End If
                EnvTrans.Commit()
            Catch
                EnvTrans.Abort()
            End Try
        End Using
        Return strItemID
    End Function

    ''' <summary>
    ''' Resolves a connection's ITEMID display text through its stored handle. The text is read in a
    ''' new transaction started on acDocument, so acDocument must be set. Failures abort that
    ''' transaction and return an empty string.
    ''' </summary>
    Public Function GetConnectionItemID(ByVal oConn As Polyline, myTrans As Transaction) As String
        Dim strItemID As String = String.Empty
        Dim strProp As String = "ITEMID"

        Using EnvTrans As Transaction = acDocument.Database.TransactionManager.StartTransaction
            Try
                Dim strConnHandle As String = GetConnDisplayTextHandle(oConn, strProp)
                Dim objId As ObjectId = GetObjectIDFromHandle(strConnHandle)
                If Not objId.IsNull And Not objId.IsErased Then
                    Dim oText As DBText = DirectCast(EnvTrans.GetObject(objId, OpenMode.ForRead), DBText)
                    strItemID = oText.TextString
                    oText.Dispose()

                End If
                EnvTrans.Commit()
            Catch
                EnvTrans.Abort()
            End Try
        End Using
        Return strItemID
    End Function

#Region "Saving Accessories of Symbols"
    ''' <summary>
    ''' Turns an accessories XML node into an Accessories collection with one Accessory per child
    ''' node, in document order. A Nothing node gives Nothing, and a node without children gives an
    ''' empty collection.
    ''' </summary>
    Private Function GetAccessoriesFromXMLNode(ByVal AccessoriesXMLNode As XmlNode) As Accessories
        If AccessoriesXMLNode Is Nothing Then Return Nothing
        Dim oAccessories As Accessories = New Accessories
        For intAcc As Integer = 0 To AccessoriesXMLNode.ChildNodes.Count - 1
            Dim oXmlNode As XmlNode = AccessoriesXMLNode.ChildNodes.Item(intAcc)
            Dim oAccessory As Accessory = GetAccessoryFromXMLNode(oXmlNode)
            oAccessories.Add(oAccessory, False)
        Next
        Return oAccessories
    End Function

    ''' <summary>
    ''' Fills an Accessory from child elements named ModelData and LinkedData. An InternalProperties
    ''' element is matched but left unread, and any other element name is ignored. If an element
    ''' name repeats, the last one wins.
    ''' </summary>
    Private Function GetAccessoryFromXMLNode(ByVal AccessoryXMLNode As XmlNode) As Accessory
        If AccessoryXMLNode Is Nothing Then Return Nothing
        Dim oAccess As Accessory = New Accessory
        For intAssemblies As Integer = 0 To AccessoryXMLNode.ChildNodes.Count - 1
            Dim oXmlNode As XmlNode = AccessoryXMLNode.ChildNodes.Item(intAssemblies)
            If oXmlNode.Name = strModelData Then
                oAccess.ModelData = GetModelDataFromXMLNode(oXmlNode)
            ElseIf oXmlNode.Name = strLinkedData Then
                oAccess.LinkedData = GetLinkedDataFromXMLNode(oXmlNode)
            ElseIf oXmlNode.Name = strInternalProperties Then

            End If
        Next
        Return oAccess
    End Function

    ''' <summary>
    ''' Parses MainStr and returns an empty string if it is not valid XML. Item 0 of the document is
    ''' taken as the root element, so the string must not begin with a declaration or comment.
    ''' Errors while appending are swallowed, and the XML is returned as it stands at that point.
    ''' </summary>
    Private Function AppendProperty(ByVal MainStr As String, ByVal SubStr As String, ByVal AppendNode As String) As String
        Dim retStr As String
        Dim xDoc As New XmlDocument
        Dim xSubDoc As New XmlDocument
        Dim xDocFrag As XmlDocumentFragment
        Try
            xDoc.LoadXml(MainStr)
        Catch ex As Exception
            Return String.Empty
        End Try
        xDocFrag = xDoc.CreateDocumentFragment
        xDocFrag.InnerXml = SubStr
        Dim bolAppended As Boolean = False
        Try
            ' Searches the root's direct children for one named AppendNode. A match for any
            ' section other than Accessories appends the whole fragment to the root. For
            ' Accessories, the fragment's child nodes are appended to the root one at a time.
            For I As Integer = 0 To xDoc.ChildNodes.Item(0).ChildNodes.Count - 1
                If xDoc.ChildNodes.Item(0).ChildNodes.Item(I).Name = AppendNode Then
                    Dim xMainNode As XmlNode
                    If AppendNode <> strAccessories Then
                        xMainNode = xDoc.ChildNodes.Item(0)
                        xMainNode.AppendChild(xDocFrag)
                    Else
                        xMainNode = xDoc.ChildNodes.Item(0)
                        Do While xDocFrag.HasChildNodes
                            xMainNode.AppendChild(xDocFrag.FirstChild)
                        Loop
                    End If
                    bolAppended = True
                    Exit For
                End If
            Next
            ' If no section of that name exists, the whole fragment goes under the root. Example:
            ' "<R><A/></R>" with SubStr "<Accessories><X/></Accessories>" becomes
            ' "<R><A/><Accessories><X/></Accessories></R>".
            If bolAppended = False Then
                xDoc.ChildNodes.Item(0).AppendChild(xDocFrag)
            End If
        Catch ex As Exception
        End Try
        retStr = xDoc.InnerXml
        Return retStr
    End Function

    ''' <summary>
    ''' Deletes the first root child named SectionName, clearing its children first when it has
    ''' any. Invalid XML returns an empty string.
    ''' </summary>
    Private Function RemovePropertiesSection(ByVal Str As String, ByVal SectionName As String) As String
        Dim retStr As String
        Dim xDoc As New XmlDocument

        Try
            xDoc.LoadXml(Str)
        Catch ex As Exception
            Return String.Empty
        End Try

        For I As Integer = 0 To xDoc.ChildNodes.Item(0).ChildNodes.Count - 1
            If xDoc.ChildNodes.Item(0).ChildNodes.Item(I).Name = SectionName Then
                If xDoc.ChildNodes.Item(0).ChildNodes.Item(I).HasChildNodes Then
                    xDoc.ChildNodes.Item(0).ChildNodes.Item(I).RemoveAll()
                End If
                xDoc.ChildNodes.Item(0).RemoveChild(xDoc.ChildNodes.Item(0).ChildNodes.Item(I))

                retStr = xDoc.InnerXml
                Return retStr
            End If
        Next
        retStr = xDoc.InnerXml
        Return retStr
    End Function

    ''' <summary>
    ''' For each section name in the dictionary, finds the first root child of that name that has
    ''' children. Each child node's Value attribute is then set from the Properties entry keyed by
    ''' that node's InternalName attribute. Only the parsing step is guarded, so a node missing
    ''' either attribute throws out of the method.
    ''' </summary>
    Private Function UpdatePropertiesSection(ByVal Str As String, ByVal SectionNameList As Dictionary(Of String, Properties)) As String
        Dim retStr As String
        Dim xDoc As New XmlDocument

        Try
            xDoc.LoadXml(Str)
        Catch ex As Exception
            Return String.Empty
        End Try
        Dim strfound As String = ""
        Dim oProp As New Properties
        For Each keyValPair As KeyValuePair(Of String, Properties) In SectionNameList
            For I As Integer = 0 To xDoc.ChildNodes.Item(0).ChildNodes.Count - 1
                If xDoc.ChildNodes.Item(0).ChildNodes.Item(I).Name = keyValPair.Key Then
                    If xDoc.ChildNodes.Item(0).ChildNodes.Item(I).HasChildNodes Then
                        oProp = keyValPair.Value
                        For Each xNode As Xml.XmlNode In xDoc.ChildNodes.Item(0).ChildNodes.Item(I).ChildNodes()
                            xNode.Attributes(strValue).Value = oProp(xNode.Attributes(strInternalName).Value).Value
                        Next
                        Exit For
                    End If
                End If
            Next
        Next
        retStr = xDoc.InnerXml
        Return retStr
    End Function

    ''' <summary>
    ''' Rewrites the Accessories section inside the entity's Xrecord text: the old section is
    ''' removed, the new serialized one is appended, and the result is stored under the
    ''' "VESTHyDrawEnv" name. The accessories are serialized before the transaction starts, and any
    ''' failure later aborts every write.
    ''' </summary>
    Public Sub SaveEnvelopeAccessories(ByVal oEntity As DatabaseServices.Entity, ByVal oAccess As Accessories)
        Dim strAcces As String = GetAccessoriesString(oAccess, Nothing)
        Dim oTrans As Transaction = oTransactionManager.StartTransaction
        Try
            Dim EnvData As ResultBuffer = GetXRecordData(oTrans, oEntity)
            Dim Str As String = GetStrFromBuffer(EnvData)
            Str = RemovePropertiesSection(Str, strAccessories)
            Dim Str1 As String = AppendProperty(Str, strAcces, strAccessories)


            Dim NewXRecData As ResultBuffer = GetBufferFromString(Str1, "VESTHyDrawEnv")


            AddXRecordToEnvelope(oTrans, oEntity, NewXRecData)
            oTrans.Commit()
        Catch ex As Exception
            oTrans.Abort()
        Finally
            oTrans.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Same remove-then-append sequence as SaveEnvelopeAccessories, but the text is stored under
    ''' "VESTHyDraw" through AddXRecordData. Running the removal first keeps repeated saves from
    ''' piling up Accessories sections.
    ''' </summary>
    Public Sub SaveAccessories(ByVal oEntity As DatabaseServices.Entity, ByVal oAccess As Accessories)
        Dim strAcces As String = GetAccessoriesString(oAccess, Nothing)
        Dim oTrans As Transaction = oTransactionManager.StartTransaction
        Try
            Dim EnvData As ResultBuffer = GetXRecordData(oTrans, oEntity)
            Dim Str As String = GetStrFromBuffer(EnvData)
            Str = RemovePropertiesSection(Str, strAccessories)
            Dim Str1 As String = AppendProperty(Str, strAcces, strAccessories)
            Dim NewXRecData As ResultBuffer = GetBufferFromString(Str1, "VESTHyDraw")

            AddXRecordData(oTrans, oEntity, NewXRecData)
            oTrans.Commit()
        Catch ex As Exception
            oTrans.Abort()
        Finally
            oTrans.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Updates one property of one drawing-wide accessory inside the "SystemAccesory" Xrecord. The
    ''' key is spelled the same way on every read and write, so changing it in one place orphans the
    ''' stored data. If the stored text does not parse, the method aborts and returns without
    ''' writing.
    ''' </summary>
    Public Sub SaveSystemAccessory(ByVal AcceryID As String, ByVal PropSpec As PropertySpec)
        Dim oTrans As Transaction = oTransactionManager.StartTransaction
        Dim SysAcc As String
        Dim AccRecData As ResultBuffer
        Try
            AccRecData = ReadSystemAccessory(acDocument, "SystemAccesory")
            SysAcc = GetStrFromBuffer(AccRecData)
            Dim xDoc As New XmlDocument
            Try
                xDoc.LoadXml(SysAcc)
            Catch ex As Exception
                oTrans.Abort()
                Return
            End Try
            Dim oXmlNode As XmlNode
            If xDoc.ChildNodes.Item(0).ChildNodes.Count > 0 Then
                For I As Integer = 0 To xDoc.ChildNodes.Item(0).ChildNodes.Count - 1
                    If AcceryID = (strAccessoryID & I) Or AcceryID.ToUpperInvariant = (strAccessoryID.ToUpperInvariant & I) Then
                        ' An ITEMID property in any case is written to the accessory node's ItemID
                        ' attribute. Any other property is looked up among the children of the
                        ' accessory's first child node. That lookup compares InternalName
                        ' case-sensitively, and a Nothing value leaves the stored value unchanged.
                        If PropSpec.InternalName.ToUpperInvariant = "ITEMID" Then
                            xDoc.ChildNodes(0).ChildNodes(I).Attributes(strItemIDIntName).Value = PropSpec.Value
                        Else
                            For Each oXmlNode In xDoc.ChildNodes.Item(0).ChildNodes(I).ChildNodes.Item(0).ChildNodes
                                Dim oPropEnvName As String = oXmlNode.Attributes.GetNamedItem(strInternalName).InnerText
                                If oPropEnvName = PropSpec.InternalName Then
                                    If PropSpec.Value IsNot Nothing Then
                                        oXmlNode.Attributes.GetNamedItem(strValue).InnerText = PropSpec.Value
                                    End If
                                    Exit For
                                End If
                            Next
                        End If
                    End If
                Next
            End If
            SysAcc = xDoc.InnerXml
            AccRecData = GetBufferFromString(SysAcc, "VESTHyDraw")
            xDoc = Nothing
            ' The document is locked around the dictionary write and the commit.
            Using acLckDocSS As DocumentLock = acDocument.LockDocument(acApp.DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
                AddSystemAccessoriesToExtDictionary(oTrans, acDocument.Database.NamedObjectsDictionaryId, "SystemAccesory", AccRecData)
                oTrans.Commit()
            End Using
        Catch ex As Exception
            oTrans.Abort()
        Finally
            oTrans.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Replaces the whole "SystemAccesory" record with the serialized collection, so accessories
    ''' missing from oAccess are dropped from the drawing.
    ''' </summary>
    Public Sub SaveSystemAccessory(ByVal oAccess As Accessories)
        Dim strAcces As String = GetAccessoriesString(oAccess, Nothing)
        Dim oTrans As Transaction = oTransactionManager.StartTransaction
        Try
            Dim AccRecData As ResultBuffer = ReadSystemAccessory(acDocument, "SystemAccesory")

            Dim NewXRecData As ResultBuffer = GetBufferFromString(strAcces, "VESTHyDraw")
            Using acLckDocSS As DocumentLock = acDocument.LockDocument(acApp.DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
                AddSystemAccessoriesToExtDictionary(oTrans, acDocument.Database.NamedObjectsDictionaryId, "SystemAccesory", NewXRecData)
                oTrans.Commit()
            End Using
        Catch ex As Exception
            oTrans.Abort()
        Finally
            oTrans.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Stores DataToStore in an Xrecord named AppXDataName in the named objects dictionary's
    ''' extension dictionary, creating that extension dictionary first if it is missing. Objects are
    ''' opened for read and upgraded only while they are written.
    ''' </summary>
    Private Sub AddSystemAccessoriesToExtDictionary(ByVal acTrans As Transaction,
                                     ByVal NamedObjDictId As ObjectId,
                                    ByVal AppXDataName As String, ByVal DataToStore As ResultBuffer)
        Try
            ' Get the named objects dictionary
            Dim acBlkTblRec As acDb.DBObject =
                acTrans.GetObject(NamedObjDictId,
                                  OpenMode.ForRead)
            If acBlkTblRec.ExtensionDictionary.IsNull Then
                ' Upgrade the object to write
                acBlkTblRec.UpgradeOpen()

                acBlkTblRec.CreateExtensionDictionary()
                acBlkTblRec.DowngradeOpen()
            End If
            ' Open the extension dictionary
            Dim acBlkTblRecDB As DBDictionary = acTrans.GetObject(acBlkTblRec.ExtensionDictionary,
                                                   OpenMode.ForRead)
            Dim oRecord As Xrecord
            ' GetAt throws when the name is absent, and any failure in finding or updating the
            ' existing record lands in the Catch. The Catch builds a new Xrecord, adds it with
            ' SetAt under the same name, and registers it with the transaction.
            Try
                Dim m_RecId As ObjectId
                m_RecId = acBlkTblRecDB.GetAt(AppXDataName)

                oRecord = acTrans.GetObject(m_RecId, OpenMode.ForRead)
                oRecord.UpgradeOpen()
                oRecord.Data = DataToStore
                oRecord.DowngradeOpen()
            Catch
                oRecord = New Xrecord
                oRecord.Data = DataToStore
                acBlkTblRecDB.UpgradeOpen()
                acBlkTblRecDB.SetAt(AppXDataName, oRecord)
                acBlkTblRecDB.DowngradeOpen()
                acTrans.AddNewlyCreatedDBObject(oRecord, True)
            End Try
        Catch
            ' Any other failure goes back to the caller, which aborts its transaction.
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Reads the named Xrecord from the extension dictionary of the named objects dictionary.
    ''' ObjectId.GetObject opens through the transaction started here, since it is then the top
    ''' transaction. The result is Nothing when no extension dictionary exists or when anything
    ''' throws.
    ''' </summary>
    Private Function ReadSystemAccessory(ByVal Doc As Document, ByVal XRecordName As String) As ResultBuffer
        Dim ResBuf As ResultBuffer = Nothing
        Dim acDocTrans As Transaction = Doc.TransactionManager.StartTransaction
        Try
            Dim acDictObj As DatabaseServices.DBDictionary = Doc.Database.NamedObjectsDictionaryId.GetObject(OpenMode.ForRead)
            Dim dictId As ObjectId = acDictObj.ExtensionDictionary
            If Not dictId.IsNull Then
                Dim acExtDict As Autodesk.AutoCAD.DatabaseServices.DBDictionary = dictId.GetObject(OpenMode.ForRead)
                ResBuf = ReadDictionary(acDocTrans, acExtDict, XRecordName)
            End If

            acDocTrans.Commit()
        Catch ex As System.Exception
            acDocTrans.Abort()
            Return Nothing
        Finally
            acDocTrans.Dispose()
        End Try
        Return ResBuf
    End Function
#End Region

End Class

Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Runtime
Imports VIntegratedCAD.Utility
Imports System.Text
Imports System.Xml
Imports HyDrawCAD.Tools
Imports System.Linq
Imports ObvaRia.MInsertSymbol
Imports HyDrawCAD.Network
Partial Public Class SymbolProperty

    ''' <summary>
    ''' Sets the height of the label text that belongs to an envelope polyline. The text is
    ''' found through a handle stored on the polyline under InternalName, and it is changed only
    ''' if it points back to the same polyline. All work runs in one transaction, and any
    ''' exception aborts it, so nothing is written on failure.
    ''' </summary>
    Public Sub UpdateEnvelopeDisplayTextHeightForChild(ByVal SymbolId As ObjectId, ByVal InternalName As String, ByVal oTextHeight As Double)
        Using tran As Transaction = acDocument.Database.TransactionManager.StartTransaction
            Try
                ' The cast to Polyline throws if SymbolId is some other entity type. The Catch
                ' then aborts the transaction.
                Dim PolyLineLoop As Polyline = tran.GetObject(SymbolId, OpenMode.ForWrite)
                Dim DisplayTextHandle As String = GetEnvDisplayTextHandle(PolyLineLoop, InternalName)
                Dim DBTextId As ObjectId = GetObjectIDFromHandle(DisplayTextHandle)
                ' A stale or missing handle yields a null or erased id. In that case the text
                ' is left alone, but the transaction still commits.
                If ((DBTextId.IsNull = False) And (DBTextId.IsErased = False)) Then
                    Dim acDBText As DBText = tran.GetObject(DBTextId, OpenMode.ForRead)
                    Dim EnvHandleofDisplayText As String = GetEnvHandleOfDisplayText(acDBText)
                    ' This is a two-way link check. The text must name this polyline's handle
                    ' value as its owner, otherwise a text claimed by another envelope could
                    ' be resized.
                    If EnvHandleofDisplayText = PolyLineLoop.Handle.Value.ToString Then
                        ' The text is opened for read first and upgraded only once ownership
                        ' is confirmed. It is downgraded again after the height is set.
                        acDBText.UpgradeOpen()
                        acDBText.Height = oTextHeight
                        acDBText.DowngradeOpen()
                        ' The comparison ignores case, so "ItemId" also triggers this. Only
                        ' the item-id label is followed by a redraw of the balloon, so that
                        ' the balloon matches the new text size.
                        If InternalName.ToUpperInvariant = "ITEMID" Then
                            DrawEnvelopeBalloonForChild(SymbolId)
                        End If
                    End If
                    acDBText.Dispose()
                End If
                tran.Commit()
            Catch ex As System.Exception
                tran.Abort()
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' Packs a string into an extended-data buffer. The buffer starts with the registered
    ''' application name, followed by the UTF-8 bytes of the string split into binary-chunk
    ''' entries (group code 1004) of at most 127 bytes each. For example, 300 bytes give 3 loop
    ''' passes, (299/127 = 2.35, converted to 2), and produce chunks of 127, 127 and 46 bytes.
    ''' An empty string gives only the application-name entry.
    ''' </summary>
    Friend Shared Function GetBufferFromString(ByVal Str As String, ByVal AppName As String) As ResultBuffer
        Dim xrecBuff As New ResultBuffer()

        xrecBuff.Add(New TypedValue(CInt(DxfCode.ExtendedDataRegAppName), AppName))

        Dim Buffr1 As Byte()
        Dim Buff As System.Text.UTF8Encoding = New System.Text.UTF8Encoding()
        Dim code As Integer = 1004
        Dim endOfsctring As Integer = 0

        Buffr1 = Buff.GetBytes(Str)

        Dim myBuff(126) As Byte

        ' The upper bound is a floating-point division that Visual Basic converts to an
        ' Integer. This gives one pass per 127-byte chunk, including a final partial chunk.
        For counter As Integer = 0 To (Buffr1.Length - 1) / 127

            ' Full chunks are taken while at least 127 bytes remain beyond the current offset.
            ' The else branch handles the remainder, which may itself be exactly 127 bytes,
            ' for example when the string is 127 bytes long.
            If endOfsctring < Buffr1.Length - 127 Then
                Array.Copy(Buffr1, endOfsctring, myBuff, 0, 127)
                Dim tyypedVal As New TypedValue(code, myBuff)
                xrecBuff.Add(tyypedVal)
                endOfsctring = endOfsctring + 127
            Else
                If endOfsctring < Buffr1.Length Then
                    Dim numOfBytes As Integer = Buffr1.Length - endOfsctring
                    ' The buffer is resized so that the last chunk carries only the remaining
                    ' bytes, with no trailing zero padding.
                    ReDim myBuff(numOfBytes - 1)
                    Array.Copy(Buffr1, endOfsctring, myBuff, 0, numOfBytes)
                    Dim tyypedVal As New TypedValue(code, myBuff)
                    xrecBuff.Add(tyypedVal)
                    endOfsctring = endOfsctring + 127
                End If
            End If
        Next

        Return xrecBuff
    End Function

    ''' <summary>
    ''' Opens the entity by id in a transaction on the active document (not acDocument), then
    ''' searches its XRecord XML for a property. The first node under the root's ModelData or
    ''' InternalProperties sections whose InternalName matches wins, in document order.
    ''' Unparsable XML, no match, or any exception, such as a node without the InternalName
    ''' attribute, gives an empty string.
    ''' </summary>
    Public Function GetPropertyStoredInXRecord(ByVal objId As ObjectId, ByVal InternalName As String) As String
        Dim transaction As Transaction = Core.Application.DocumentManager.MdiActiveDocument.TransactionManager.StartTransaction()
        Using transaction
            Try
                Dim curEntity As Entity = transaction.GetObject(objId, OpenMode.ForRead)
                Dim buffer As ResultBuffer = GetXRecordData(curEntity)
                Dim Buffstr As String = GetStrFromBuffer(buffer)
                Dim aXmlDoc As New XmlDocument
                Try
                    aXmlDoc.LoadXml(Buffstr)
                Catch ex As System.Exception
                    ' Returning here, or from inside the loops, leaves the Using block without
                    ' a commit. Disposing the uncommitted read-only transaction ends it.
                    Return String.Empty
                End Try
                If aXmlDoc.ChildNodes.Item(0).ChildNodes.Count > 0 Then
                    For count As Integer = 0 To aXmlDoc.ChildNodes.Item(0).ChildNodes.Count - 1
                        If (aXmlDoc.ChildNodes.Item(0).ChildNodes.Item(count).Name = strModelData) Then
                            For Each aXmlNode As XmlNode In aXmlDoc.ChildNodes.Item(0).ChildNodes(count).ChildNodes
                                If aXmlNode.Attributes.GetNamedItem(strInternalName).InnerText = InternalName Then
                                    Return aXmlNode.Attributes.GetNamedItem(strValue).InnerText
                                End If
                            Next
                        ElseIf (aXmlDoc.ChildNodes.Item(0).ChildNodes.Item(count).Name = strInternalProperties) Then
                            For Each aXmlNode As XmlNode In aXmlDoc.ChildNodes.Item(0).ChildNodes(count).ChildNodes
                                If aXmlNode.Attributes.GetNamedItem(strInternalName).InnerText = InternalName Then
                                    Return aXmlNode.Attributes.GetNamedItem(strValue).InnerText
                                End If
                            Next
                        End If
                    Next
                End If
                transaction.Commit()
            Catch ex As System.Exception
                transaction.Abort()
            End Try

        End Using
        Return String.Empty
    End Function
    ''' <summary>
    ''' Performs the same section search as the ObjectId overload, but on an entity that the
    ''' caller has already opened. There is no outer Catch, so exceptions after parsing, such as
    ''' a node without the InternalName attribute, reach the caller.
    ''' </summary>
    Public Function GetPropertyStoredInXRecord(ByVal selEnt As Entity, ByVal InternalName As String) As String
        Dim buffer As ResultBuffer = GetXRecordData(selEnt)
        Dim Buffstr As String = GetStrFromBuffer(buffer)
        Dim aXmlDoc As New XmlDocument
        Try
            aXmlDoc.LoadXml(Buffstr)
        Catch ex As System.Exception
            Return String.Empty
        End Try
        If aXmlDoc.ChildNodes.Item(0).ChildNodes.Count > 0 Then
            For count As Integer = 0 To aXmlDoc.ChildNodes.Item(0).ChildNodes.Count - 1
                If (aXmlDoc.ChildNodes.Item(0).ChildNodes.Item(count).Name = strModelData) Then
                    For Each aXmlNode As XmlNode In aXmlDoc.ChildNodes.Item(0).ChildNodes(count).ChildNodes
                        If aXmlNode.Attributes.GetNamedItem(strInternalName).InnerText = InternalName Then
                            Return aXmlNode.Attributes.GetNamedItem(strValue).InnerText
                        End If
                    Next
                ElseIf (aXmlDoc.ChildNodes.Item(0).ChildNodes.Item(count).Name = strInternalProperties) Then
                    For Each aXmlNode As XmlNode In aXmlDoc.ChildNodes.Item(0).ChildNodes(count).ChildNodes
                        If aXmlNode.Attributes.GetNamedItem(strInternalName).InnerText = InternalName Then
                            Return aXmlNode.Attributes.GetNamedItem(strValue).InnerText
                        End If
                    Next
                End If
            Next
        End If

        Return String.Empty
    End Function
    ''' <summary>
    ''' Looks up a property on either an envelope or a symbol. An envelope is read from its
    ''' XRecord, and only the first section under the root is searched. Any other entity is read
    ''' from its "VESTHyDraw" extended data, and the root's direct children are searched. When
    ''' fromValidSym is True, the method acts as a validity probe: envelopes return "true",
    ''' non-block-references return "", and block references fall through to a normal lookup.
    ''' </summary>
    Public Function GetPropertyStoredInXData(ByVal selEnt As Entity, ByVal InternalName As String, Optional ByRef fromValidSym As Boolean = False) As String
        Dim isEnv As Boolean = False
        If IsEnvelope(selEnt) Then
            isEnv = True
            If fromValidSym Then Return "true"
        End If
        If fromValidSym AndAlso TypeOf selEnt IsNot BlockReference Then Return ""


        Dim buffer As ResultBuffer
        If isEnv Then
            buffer = GetXRecordData(selEnt)
        Else
            buffer = selEnt.GetXDataForApplication("VESTHyDraw")
        End If
        ' Entities with no extended data for the application return "" before any parsing.
        If buffer Is Nothing Then Return ""
        Dim Buffstr As String = GetStrFromBuffer(buffer)
        Dim aXmlDoc As New XmlDocument
        Try
            aXmlDoc.LoadXml(Buffstr)
        Catch ex As System.Exception
            Return String.Empty
        End Try
        If aXmlDoc.ChildNodes.Item(0).ChildNodes.Count > 0 Then
            If isEnv Then
                For Each aXmlNode As XmlNode In aXmlDoc.ChildNodes.Item(0).ChildNodes.Item(0)
                    If aXmlNode.Attributes.GetNamedItem(strInternalName).InnerText = InternalName Then
                        Return aXmlNode.Attributes.GetNamedItem(strValue).InnerText
                    End If
                Next
            Else
                For Each aXmlNode As XmlNode In aXmlDoc.ChildNodes.Item(0).ChildNodes
                    ' Nodes without an InternalName attribute are skipped here, so mixed child
                    ' nodes do not throw.
                    If Not aXmlNode.Attributes.GetNamedItem(strInternalName) Is Nothing Then
                        If aXmlNode.Attributes.GetNamedItem(strInternalName).InnerText = InternalName Then
                            Return aXmlNode.Attributes.GetNamedItem(strValue).InnerText
                        End If
                    End If
                Next
            End If
        End If

        Return String.Empty
    End Function
    ''' <summary>
    ''' Reads a Boolean property from a block reference's "VESTHyDraw" extended data. The value
    ''' text goes through CBool, so "True"/"False" or numeric text converts, while other text
    ''' throws. Non-block-references, unparsable XML and a missing property all give False, the
    ''' last one through the function's default return value.
    ''' </summary>
    Public Function GetSubSysPropertyStoredInXData(ByVal selEnt As Entity, ByVal InternalName As String) As Boolean
        Dim isEnv As Boolean = False
        If TypeOf selEnt IsNot BlockReference Then Return False
        Dim buffer As ResultBuffer
        buffer = selEnt.GetXDataForApplication("VESTHyDraw")
        Dim Buffstr As String = GetStrFromBuffer(buffer)
        Dim aXmlDoc As New XmlDocument
        Try
            aXmlDoc.LoadXml(Buffstr)
        Catch ex As System.Exception
            Return False
        End Try
        If aXmlDoc.ChildNodes.Item(0).ChildNodes.Count > 0 Then
            For Each aXmlNode As XmlNode In aXmlDoc.ChildNodes.Item(0).ChildNodes
                If aXmlNode.Attributes.GetNamedItem(strInternalName).InnerText = InternalName Then
                    Return CBool(aXmlNode.Attributes.GetNamedItem(strValue).InnerText)
                End If
            Next
        End If
    End Function
    ''' <summary>
    ''' Reference editing of a block in place runs inside a long transaction, so a non-null
    ''' current long transaction for the document means such an edit is active.
    ''' </summary>
    Public Function IsRefEditMode(acDoc As Document) As Boolean
        Dim acLongTransMger As LongTransactionManager = Core.Application.LongTransactionManager
        Dim acLongTran As ObjectId = acLongTransMger.CurrentLongTransactionFor(acDoc)
        If acLongTran <> ObjectId.Null Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Opens the entity by id and delegates to the Entity overload. An exception in either step
    ''' gives Nothing.
    ''' </summary>
    Public Function ReadChildDataUsingParentOrigin(EntityObjectID As ObjectId, acDoc As Document) As Entity
        Dim oEntity As Entity = Nothing
        Using tr As Transaction = acDoc.Database.TransactionManager.StartTransaction
            Try
                Dim tmpEnt As Entity = tr.GetObject(EntityObjectID, OpenMode.ForRead)
                oEntity = ReadChildDataUsingParentOrigin(tmpEnt, acDoc)
                tr.Commit()
            Catch ex As System.Exception
                tr.Abort()
            End Try
        End Using
        Return oEntity
    End Function
    ''' <summary>
    ''' While a block is edited in place, finds the entity in the origin block definition whose
    ''' stored original handle equals that of the selected working copy. The first symbol or
    ''' connector that matches is returned. The method returns Nothing if the selection has no
    ''' stored handle, if no in-place edit is active, or if nothing matches.
    ''' </summary>
    Public Function ReadChildDataUsingParentOrigin(SelectedEntity As Entity, acDoc As Document) As Entity
        Dim TempLinkStartHandle As String = oEntOriginalHandle(SelectedEntity)
        Dim oChildEntity As Entity = Nothing
        If TempLinkStartHandle <> String.Empty Then
            Dim acLongTransMger As LongTransactionManager = Core.Application.LongTransactionManager
            Dim acLongTran As ObjectId = acLongTransMger.CurrentLongTransactionFor(acDoc)
            ' The document is locked so that the long transaction object can be opened for
            ' write from outside a command context.
            Using acLocDoc As DocumentLock = acDoc.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
                Using tr As Transaction = acDoc.Database.TransactionManager.StartTransaction
                    Try
                        If acLongTran <> ObjectId.Null Then
                            ' ObjectId.GetObject opens through the top transaction, which is
                            ' tr here. OriginBlock is the block table record whose contents
                            ' were taken into the edit.
                            Using acLongTrans As LongTransaction = acLongTran.GetObject(OpenMode.ForWrite, False)
                                Dim acTempBlkRef As ObjectId = acLongTrans.OriginBlock
                                Dim acRefBlkTbl As BlockTableRecord = acTempBlkRef.GetObject(OpenMode.ForRead, False)
                                Dim eachEntInAcRefBlkTbl As BlockTableRecordEnumerator = acRefBlkTbl.GetEnumerator()
                                While eachEntInAcRefBlkTbl.MoveNext
                                    Dim acEnt As Entity = tr.GetObject(eachEntInAcRefBlkTbl.Current, OpenMode.ForRead)
                                    ' Only symbols and connectors carry the stored original
                                    ' handle, so other entities in the definition are skipped.
                                    ' Because Or does not short-circuit, both checks always
                                    ' run.
                                    If IsValidSymbol(acEnt) Or IsHyDrawConnector(acEnt) Then

                                        Dim TempHandle As String = oEntOriginalHandle(acEnt)
                                        If TempHandle = TempLinkStartHandle Then
                                            oChildEntity = acEnt
                                            Exit While
                                        End If
                                    End If

                                End While
                                acRefBlkTbl.Dispose()
                                eachEntInAcRefBlkTbl.Dispose()
                            End Using
                        End If
                        tr.Commit()
                    Catch ex As System.Exception
                        tr.Abort()
                    End Try
                End Using
            End Using
        End If
        Return oChildEntity
    End Function
    ''' <summary>
    ''' Opens the symbol in a transaction on acDocument and passes it to the Entity overload of
    ''' ReadData. HydrwObject is passed ByRef, so that overload can fill it in or replace it. An
    ''' exception aborts the transaction and leaves HydrwObject as that overload left it.
    ''' </summary>
    Public Sub ReadData(SymbolId As ObjectId, ByRef HydrwObject As Object)
        Dim oDatabase As Database
        Dim acDB As Document
        acDB = acDocument
        oDatabase = acDB.Database

        Using tran As Transaction = oDatabase.TransactionManager.StartTransaction
            Try
                Dim acEnt As Entity = tran.GetObject(SymbolId, OpenMode.ForRead)
                ReadData(acEnt, HydrwObject)
                tran.Commit()
            Catch ex As System.Exception
                tran.Abort()
            End Try
        End Using
    End Sub
    ''' <summary>
    ''' Reads a symbol, port, envelope or connection line into its system object: its handle (as
    ''' ShapeID), item and assembly IDs, component type, application, model, design and internal
    ''' properties, display properties, linked data and accessories. HydrwObject is filled when it
    ''' is a Component, Port, Envelope or Connection; otherwise one of the entity's kind replaces it.
    ''' </summary>
    Public Sub ReadData(ByVal oEntity As Entity, ByRef HydrwObject As Object)
        Dim oItem As HyDrawSystem.ComponentBase = TryCast(HydrwObject, HyDrawSystem.ComponentBase)
        If oItem Is Nothing Then
            If IsHyDrawConnector(oEntity) Then
                oItem = New HyDrawSystem.Connection
            ElseIf IsEnvelope(oEntity) Then
                oItem = New HyDrawSystem.Envelope
            ElseIf IsPortSymbol(oEntity) Then
                oItem = New HyDrawSystem.Port
            Else
                oItem = New HyDrawSystem.Component
            End If
            HydrwObject = oItem
        End If
        oItem.Symbol.ShapeID = oEntity.Handle.Value.ToString()
        oItem.Symbol.ItemID.Value = GetItemID(oEntity.ObjectId)
        oItem.Symbol.AssemblyID.Value = GetAssemblyID(oEntity)
        oItem.ComponentType = GetComponentType(oEntity)
        oItem.Application = GetApplicationType(acDocument, oEntity.ObjectId)
        For Each oSpec As HyDrawSystem.PropertySpec In ReadModelProperties(oEntity)
            oItem.ModelData.AddProperty(oSpec)
        Next
        For Each oSpec As HyDrawSystem.PropertySpec In ReadDesignProperties(oEntity)
            oItem.DesignData.AddProperty(oSpec)
        Next
        Dim oXml As New Xml.XmlDocument
        Try
            oXml.LoadXml(GetPropertiesXMLStringFromEntity(oEntity))
            If oXml.DocumentElement(strInternalProperties) IsNot Nothing Then oItem.InternalProperties = GetInternalPropertyDataFromXMLNode(oXml.DocumentElement(strInternalProperties))
        Catch ex As System.Exception
        End Try
        ReadDisplayProp(oEntity, oItem)
        oItem.LinkedData = ReadLinkedData(oEntity)
        oItem.Accessories = ReadAccessory(oEntity)
    End Sub

    ''' <summary>Whether the balloon's XData names the symbol; its tag (the balloon type) comes back in balloonType.</summary>
    Public Function isBalloonBelongsToSymbolforReplaceSymbol(ByVal SymbolID As Handle, ByVal xDataResBuffer As ResultBuffer, ByRef balloonType As String) As Boolean
        Return isBalloonBelongsToSymbol(SymbolID, xDataResBuffer, balloonType)
    End Function
End Class

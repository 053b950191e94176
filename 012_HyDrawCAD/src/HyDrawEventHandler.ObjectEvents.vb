Imports System
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Reflection
Imports System.Collections.ObjectModel
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.EditorInput
Imports ObvaRia.ExtensionFunctions
Imports HyDrawCAD.VariablesNFunctions
Imports HyDrawCAD.ExtensionFunctions
Imports System.Text.RegularExpressions
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.Windows
Imports HyDrawCAD.PublicModule
Imports HyDrawCAD.HyDrawCADCommands
Imports Autodesk.AutoCAD.Interop.Common
Imports Autodesk.AutoCAD
Imports System.Windows.Forms
Imports HyDrawCAD_PropertyManager.HyDrawPropertyManager
Imports HyDrawCAD_CopyCutProperties
Imports ObvaRia
Imports ZalbeVan
Imports HyDrawCAD_EditSymbolPortName.EditSymbolPort
Imports System.Text.Encoding
Imports HyDraw
Imports Autodesk.AutoCAD.Internal
Imports JalmeLia
Imports HyDrawCAD_SymbolEditor
Imports HyDrawCAD_RemovePrice
Imports Autodesk.AutoCAD.EditorInput.Editor

Partial Public Class HyDrawEventHandler

    ''' <summary>
    ''' Rebuilds the labels of a newly created envelope polyline. It runs in two passes. First it
    ''' walks the display texts queued in oNewSymbolsAttr: each Item ID or Accessory ID text has its
    ''' text and position captured and is then erased, and every other text is bound back to this
    ''' envelope. It then creates a fresh Item ID text, balloon, accessory labels and design note
    ''' for the envelope. The caller's transaction must be open, because every text is opened
    ''' ForWrite in it.
    ''' </summary>
    Private Sub NewSymbolEnvelopeHandle(ByVal acTrans As Transaction, ByVal oEntity As Polyline)
        Dim ItemID As String = ""
        ' Starts at the origin (0,0,0) and changes only when a matching ID text is found, because
        ' the new Item ID text is later moved to this point.
        Dim ID3DPnt As New Autodesk.AutoCAD.Geometry.Point3d
        If oNewSymbolsAttr IsNot Nothing Then
            If oNewSymbolsAttr.Count > 0 Then
                For intCount As Integer = 0 To oNewSymbolsAttr.Count - 1
                    ' Each queued id is handled in its own Try, so a text that fails to open or
                    ' update is skipped and the loop goes on with the next one.
                    Try
                        Dim oTextEnt As DBText = acTrans.GetObject(oNewSymbolsAttr(intCount), OpenMode.ForWrite)

                        If Not oTextEnt.IsErased Then
                            Dim intName As String
                            intName = symbProp.GetInternalNameofDBText(oTextEnt)

                            ' The match ignores case, so both "itemid" and "AccessoryID2" qualify.
                            ' If several texts match, each one overwrites ItemID and ID3DPnt, so
                            ' the last one wins. Every matched text is erased because a new one is
                            ' generated below.
                            If intName.ToUpperInvariant() = "ITEMID" Or intName.ToUpperInvariant().StartsWith("ACCESSORYID") Then
                                ItemID = oTextEnt.TextString
                                ID3DPnt = oTextEnt.Position
                                'Delete this 
                                oTextEnt.Erase()

                            Else
                                ' Other texts are kept and linked both ways. The text's xdata gets
                                ' this envelope's handle value as a string, and the envelope
                                ' records the text's handle under the text's internal name.
                                symbProp.AddEnvXdataToDisplayText(oDocument, acTrans, oTextEnt, oEntity.Handle.Value.ToString, intName)
                                symbProp.UpdateEnvelopeDisplayTextHandleByInternalName(oEntity, intName, oTextEnt.Handle.Value.ToString)

                            End If

                        End If
                    Catch ex As System.Exception

                    End Try
                Next
            End If
        End If

        Dim oUtility As HyDrawCAD2024_Utility.Settings = objsettingsutility
        Dim strAppName As String = oUtility.Application
        Dim ItemIDTextSize As Double = oUtility.ItemIDTextSize
        Dim ItemIDNew As HyDrawSystem.PropertySpec
        Dim strDisplayTextHandle As String = ""
        Dim ObjID As ObjectId
        Dim oixTextEnt As DBText
        ' Only envelopes in the part list get an item ID.
        If symbProp.IsIncludedinPartList(oEntity) Then
            ItemIDNew = New HyDrawSystem.PropertySpec("ItemID", "Item ID")
            ' In the block editor the captured ID is reused, which is an empty string if no ID
            ' text was queued. Elsewhere a new ID is generated from the document.
            If AcAeUtilities.IsInBlockEditor() Then
                ItemIDNew.Value = ItemID
            Else
                ItemIDNew.Value = HyDrawCAD2024_Utility.CUtility.GetNewItemID(oDocument)

            End If

            ItemIDNew.Visible = True

            ' The helper returns the new text's handle string. That handle is resolved back to an
            ' ObjectId so the text can be reopened for write and placed at the captured position.
            strDisplayTextHandle = symbProp.AddEnvelopeOtherDisplayText(acTrans, oEntity, ItemIDNew, ItemIDTextSize)
            ObjID = GetObjectIDFromHandle(strDisplayTextHandle)
            oixTextEnt = acTrans.GetObject(ObjID, OpenMode.ForWrite)
            oixTextEnt.Position = ID3DPnt
            oixTextEnt.DowngradeOpen()
            ' The handle is stored under the ItemID internal name before the balloon is drawn with
            ' the configured BalloonType. The value is then handed to SaveLastItemIDUsed for this
            ' document.
            symbProp.AddEnvelopeDisplayTextHandle(oEntity, ItemIDNew.InternalName, strDisplayTextHandle)
            symbProp.DrawEnvelopeBalloon(acTrans, oEntity, oUtility.BalloonType)
            HyDrawCAD2024_Utility.CUtility.SaveLastItemIDUsed(ItemIDNew.Value, oDocument)
        End If
        'Accessories
        Dim Accessories As HyDrawSystem.Accessories = symbProp.ReadAccessory(oEntity)
        ' An empty accessory list skips the loop. For each accessory the balloon under its NameID
        ' is deleted first. Then a label is built for index intAccCount, its handle is stored
        ' under NameID, and a new balloon of AccessoryBalloonType is drawn.
        For intAccCount As Integer = 0 To Accessories.Count - 1
            Dim TempAccessory As HyDrawSystem.Accessory = Accessories(intAccCount)
            symbProp.DeleteAccssryBalloon(oEntity.ObjectId, TempAccessory.NameID)
            strDisplayTextHandle = symbProp.AddEnvelopeAccessoryItemIDText(acTrans, oEntity, intAccCount, TempAccessory.ItemID.Value, ItemIDTextSize, True)
            symbProp.AddEnvelopeDisplayTextHandle(oEntity, TempAccessory.NameID, strDisplayTextHandle)
            symbProp.DrawEnvelopeAccssryBalloon(acTrans, oEntity, TempAccessory.NameID, oUtility.AccessoryBalloonType)
        Next
        'Some times design note is missing
        Dim DesignNote As String = symbProp.ReadDesignNote(oEntity)
        ' An empty note skips the save. A non-empty note is written back through the envelope's
        ' ObjectId.
        If DesignNote <> "" Then
            symbProp.SaveDesignNote(oEntity.ObjectId, DesignNote)
        End If

    End Sub

    ''' <summary>
    ''' Sorts every entity of a block definition into three ByRef collections in one pass, using the
    ''' handle value as both item and key. The order of the tests decides the bucket: a DBText
    ''' always lands in DbTextColl and a port symbol in EnvPortColl, even if either carries
    ''' HyDrawBalloon xdata. The enumerator is forward-only and is fully consumed here, so callers
    ''' must pass one they will not reuse.
    ''' </summary>
    Private Sub GetBalloonTextCollectionInsideSubSystem(ByVal acTrans As Transaction, ByVal BalloonEnumerator As BlockTableRecordEnumerator, ByRef DbTextColl As Collection, ByRef BalloonColl As Collection, ByRef EnvPortColl As Collection)
        While BalloonEnumerator.MoveNext()
            Dim newEnt As Entity = acTrans.GetObject(BalloonEnumerator.Current, OpenMode.ForRead)
            If TypeOf (newEnt) Is DBText Then
                DbTextColl.Add(newEnt.Handle.Value, newEnt.Handle.Value)

            ElseIf symbProp.IsPortSymbol(newEnt) Then
                EnvPortColl.Add(newEnt.Handle.Value, newEnt.Handle.Value)

            Else
                Dim oRes As ResultBuffer = newEnt.GetXDataForApplication("HyDrawBalloon")
                If oRes IsNot Nothing Then
                    BalloonColl.Add(newEnt.Handle.Value, newEnt.Handle.Value)
                End If
            End If
        End While
    End Sub

    ''' <summary>
    ''' Stamps the entity with ComponentHandleStr xdata that records the handle it has right now. It
    ''' runs in its own transaction on the document's transaction manager, so when it is called
    ''' inside another transaction it nests in it. The entity must already be open for write.
    ''' </summary>
    Sub AddXDataToChildComponent(oEnt As Entity)

        Dim oTid As Autodesk.AutoCAD.DatabaseServices.TransactionManager
        oTid = oDocument.Database.TransactionManager
        Dim oTrans As Transaction = oTid.StartTransaction

        Try

            ' Open the registered application table
            Dim appTable As RegAppTable =
        CType(oTrans.GetObject(oDocument.Database.RegAppTableId, OpenMode.ForWrite), RegAppTable)
            ' Check the registered applications for appname
            If (Not appTable.Has("ComponentHandleStr")) Then
                ' Create the new (not yet registered) application record
                Dim appRec As RegAppTableRecord =
                New RegAppTableRecord With {
                    .Name = "ComponentHandleStr"
                }
                ' Add the new application to the registered applications
                appTable.Add(appRec)
                oTrans.AddNewlyCreatedDBObject(appRec, True)
            End If

            'This is the Xml used to create the buffer using the input parameters.

            Dim ComponentHandleToSave As New XDocument

            ' The XML holds the text ITEM# and a SymbolID child with the entity's handle value.
            ' For a handle value of 655, SymbolID holds 655.
            Dim ComponentHandle As New XElement("CompHandle", "ITEM#")
            ComponentHandleToSave.Add(ComponentHandle)

            Dim SymbolID As New XElement("SymbolID", oEnt.Handle.Value)
            ComponentHandle.Add(SymbolID)

            'Define buffer
            Dim strXml As String = ComponentHandleToSave.ToString
            Dim oResbuf As New ResultBuffer()
            ' The buffer must start with the 1001 group naming the registered application. The
            ' 1004 group then carries the XML as UTF-8 bytes, and UpdateOriginalHandleofEachChild
            ' reads it back from that code.
            oResbuf.Add(New TypedValue(1001, "ComponentHandleStr"))
            Dim utf8 As New UTF8Encoding()
            oResbuf.Add(New TypedValue(1004, utf8.GetBytes(strXml)))

            'Set the buffer in the entity
            oEnt.XData = oResbuf
            oTrans.Commit()

        Catch ex As System.Exception
            ' Any failure rolls back both the registration and the xdata, and the exception goes
            ' no further than this method.
            oTrans.Abort()
        Finally
            oTrans.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' Refreshes the links inside a subsystem block definition. For every valid symbol or connector
    ''' it reads the handle stored earlier in ComponentHandleStr and passes it, together with the
    ''' collected texts, balloons and ports, to UpdateXdataforEachChildEntity. It then re-stamps the
    ''' entity with its current handle. The read must come before the re-stamp, because the re-stamp
    ''' overwrites the stored value.
    ''' </summary>
    Private Sub UpdateOriginalHandleofEachChild(ByVal oParent As BlockReference)
        ' The lock covers the whole outer transaction and also the nested transaction that
        ' AddXDataToChildComponent starts for each child.
        Using oDocument.LockDocument
            Dim oTransaction As Transaction = oDocument.Database.TransactionManager.StartTransaction
            Try

                Dim oBlkRef As BlockReference = oParent
                Dim oBlkTableRec As BlockTableRecord = oTransaction.GetObject(oBlkRef.BlockTableRecord, OpenMode.ForRead)
                ' Get the enumerators, The enumerator will give access to the blocks within the current space, in first pass enumerator is used for connections,port and Envelope On the 2nd pass it will be used to update Xdata
                Dim CTableEnumerator As BlockTableRecordEnumerator = oBlkTableRec.GetEnumerator
                ' Two enumerators are needed because the second one is used up while the
                ' collections are built, before the first one walks the definition again.
                Dim CTableEnumerator2 As BlockTableRecordEnumerator = oBlkTableRec.GetEnumerator
                ' Get the children displaytext,ports,connections,envelope, recorders,group names in the current subsystem block-definition for assigning in xdata
                Dim DbTextColl As Collection = New Collection
                Dim BalloonColl As Collection = New Collection
                Dim EnvPortColl As Collection = New Collection
                ' The collections are complete before any child is updated, so every update sees
                ' all texts, balloons and ports of the definition.
                GetBalloonTextCollectionInsideSubSystem(oTransaction, CTableEnumerator2, DbTextColl, BalloonColl, EnvPortColl)
                'To Update children port,connections with the parent envelope as it is being copied to old Drawing
                While CTableEnumerator.MoveNext()
                    Dim oTempEnt As Entity = oTransaction.GetObject(CTableEnumerator.Current, OpenMode.ForRead)
                    If symbProp.IsValidSymbol(oTempEnt) Or symbProp.IsHyDrawConnector(oTempEnt) Then
                        ' Get Orig ent handle
                        Dim oResBuf As ResultBuffer = oTempEnt.GetXDataForApplication("ComponentHandleStr")
                        Dim OrigEntHandleStr As String
                        If oResBuf IsNot Nothing Then
                            Dim resbufEnum As ResultBufferEnumerator = oResBuf.GetEnumerator()
                            While resbufEnum.MoveNext()
                                Dim tempTypedValue As TypedValue = resbufEnum.Current()
                                Try
                                    ' Only the first 1004 value is parsed, because the loop exits
                                    ' once a handle is read. If the XML fails to parse or has no
                                    ' SymbolID element, the exception is caught and the next typed
                                    ' value is tried.
                                    If tempTypedValue.TypeCode = 1004 Then
                                        Dim StrCompHandle As String = PublicModule.ByteArrayToStr(tempTypedValue.Value)
                                        Dim CompHandle As XDocument = XDocument.Parse(StrCompHandle)
                                        OrigEntHandleStr = CompHandle.Descendants("SymbolID").ElementAtOrDefault(0).Value
                                        Exit While
                                    End If
                                Catch ex As System.Exception

                                End Try
                            End While
                        End If

                        symbProp.UpdateXdataforEachChildEntity(oTransaction, oTempEnt, OrigEntHandleStr, DbTextColl, BalloonColl, EnvPortColl)

                        ' The entity was opened for read, so it is upgraded to write for the xdata
                        ' change and then downgraded again.
                        oTempEnt.UpgradeOpen()
                        AddXDataToChildComponent(oTempEnt)
                        oTempEnt.DowngradeOpen()

                    End If
                End While

                ' Committing the outer transaction makes the nested xdata commits permanent. Any
                ' exception aborts the whole pass, including those nested changes.
                oTransaction.Commit()
            Catch ex As System.Exception
                oTransaction.Abort()

            Finally
                oTransaction.Dispose()
            End Try
        End Using

    End Sub


    ''' <summary>
    ''' Queues objects changed by a handled command and sorts them by type. Block references and
    ''' attribute or text owners go to ModifiedSymbols, polylines to ModifiedConnection, MText to
    ''' ModifiedConText, and qualifying lines to ConnectionDotsAdded. Each queue is checked with
    ''' Contains before adding, so an object is listed at most once. Objects already in NewSymbols
    ''' are left to the new-object path.
    ''' </summary>
    Private Sub OnObjectModified(ByVal sender As Object, ByVal e As ObjectEventArgs)
        'collect the changed objects and put into a collection. we will work on the object once everything is complete
        If Not IsCommandActive Then Exit Sub
        writelog("OnObjectModified " & e.DBObject.ToString)
        If oDocument Is Nothing Then Exit Sub
        If Not oDocument.IsActive Then Exit Sub
        Try
            ' When no command is running, CommandInProgress is empty and nothing is queued. Only
            ' commands found in one of the three command lists are handled.
            If oDocument.CommandInProgress.ToUpperInvariant() <> String.Empty Then
                If CommandstoHandle.Contains(oDocument.CommandInProgress.ToUpperInvariant) Or AlignCommandstoHandle.Contains(oDocument.CommandInProgress.ToUpperInvariant) Or ConnectionCommands.Contains(oDocument.CommandInProgress.ToUpperInvariant) Then
                    ' The type tests run in this order, so a Polyline never reaches the later
                    ' Line/Arc/Polyline test.
                    If TypeOf (e.DBObject) Is BlockReference Then
                        If Not e.DBObject.IsErased And Not ModifiedSymbols.Contains(e.DBObject.ObjectId) And Not NewSymbols.Contains(e.DBObject.ObjectId) Then
                            ModifiedSymbols.Add(e.DBObject.ObjectId)
                        End If

                    ElseIf (TypeOf (e.DBObject) Is Polyline) Then
                        If Not e.DBObject.IsErased And Not ModifiedConnection.Contains(e.DBObject.ObjectId) And Not NewSymbols.Contains(e.DBObject.ObjectId) Then
                            ModifiedConnection.Add(e.DBObject.ObjectId)
                        End If

                    ElseIf TypeOf (e.DBObject) Is AttributeReference Then
                        If Not e.DBObject.IsErased And Not ModifiedSymbols.Contains(e.DBObject.OwnerId) Then
                            ' During GRIP_STRETCH an attribute tagged exactly "ITEM#"
                            ' (case-sensitive) does not mark its symbol as modified. Under every
                            ' other handled command, any attribute tag marks the owner.
                            If oDocument.CommandInProgress.ToUpperInvariant.Equals("GRIP_STRETCH") Then
                                Dim AttRef As AttributeReference = e.DBObject
                                If Not AttRef.Tag.Equals("ITEM#") Then
                                    If Not ModifiedSymbols.Contains(e.DBObject.OwnerId) Then
                                        ModifiedSymbols.Add(e.DBObject.OwnerId)
                                    End If
                                End If
                            Else
                                If Not ModifiedSymbols.Contains(e.DBObject.OwnerId) Then
                                    ModifiedSymbols.Add(e.DBObject.OwnerId)
                                End If
                            End If
                        End If
                    ElseIf TypeOf (e.DBObject) Is DBText Then
                        If Not e.DBObject.IsErased And Not ModifiedSymbols.Contains(e.DBObject.OwnerId) Then
                            ' A display text is traced to its envelope through the handle stored
                            ' on the text, and the envelope's ObjectId is queued instead of the
                            ' text's.
                            Dim Str As String = symbProp.GetEnvHandleOfDisplayText(e.DBObject)
                            Dim Id As ObjectId = GetObjectIDFromHandle(Str)
                            If Not ModifiedSymbols.Contains(Id) Then
                                ModifiedSymbols.Add(Id)
                            End If
                        End If
                    ElseIf TypeOf (e.DBObject) Is MText Then
                        If Not e.DBObject.IsErased Then
                            If Not ModifiedConText.Contains(e.DBObject.ObjectId) Then
                                ModifiedConText.Add(e.DBObject.ObjectId)
                            End If
                        End If

                    Else

                        ' Entities of any other type are considered only during entity-creation
                        ' commands.
                        If EntityCreationCommands.Contains(oDocument.CommandInProgress.ToUpperInvariant) Then
                            If TypeOf (e.DBObject) Is Line Or TypeOf (e.DBObject) Is Arc Or TypeOf (e.DBObject) Is Polyline Then
                                If symbProp.IsEnvelope(e.DBObject) Then
                                    If Not e.DBObject.IsErased And Not ModifiedSymbols.Contains(e.DBObject.ObjectId) Then
                                        ModifiedSymbols.Add(e.DBObject.ObjectId)
                                    End If
                                End If
                                Dim ConID As String = GetConnectionID(e.DBObject)
                                ' Trim makes a connection ID made only of spaces count as no ID.
                                If ConID.Trim <> String.Empty Then
                                    If TypeOf (e.DBObject) Is Polyline Then
                                        If Not ConnectionDotsAdded.Contains(e.DBObject.ObjectId) Then
                                            ConnectionDotsAdded.Add(e.DBObject.ObjectId)
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If
            log("OnObjectModified finished")

        Catch

            ' Any exception is only logged, and the queues keep whatever was added before it.
            log("OnObjectModified exception")
        End Try

    End Sub

    ''' <summary>
    ''' Tracks erasures in two independent parts. In the block editor, solenoid attribute
    ''' definitions that are cut or erased are added to RemovedAttributesInSolenoid, and pasting
    ''' removes them again. During handled commands, erased symbols are recorded, erased ports queue
    ''' their envelope for regeneration, restored symbols become modified, and erased envelopes are
    ''' removed from the system tab.
    ''' </summary>
    Private Sub OnObjectErased(ByVal sender As Object, ByVal e As ObjectErasedEventArgs)
        Try
            If Not IsCommandActive Then Exit Sub
            writelog("OnObjectErased " & e.DBObject.ToString)
            If oDocument Is Nothing Then Exit Sub
            If Not oDocument.IsActive Then Exit Sub

            If oDocument.CommandInProgress.ToUpperInvariant() <> String.Empty Then
                If IsOpenINBE() Then
                    If TypeOf (e.DBObject) Is AttributeDefinition Then
                        Dim oAttRef As AttributeDefinition = CType(e.DBObject, AttributeDefinition)
                        ' The tag test ignores case and looks for "solenoid" anywhere in the tag.
                        ' The e.Erased flag is not checked in this part, so only the running
                        ' command decides whether a tag is added or removed.
                        If oAttRef.Tag.ToString.ToLowerInvariant.Contains("solenoid") Then
                            If oDocument.CommandInProgress.ToUpperInvariant = "PASTECLIP" Then
                                If RemovedAttributesInSolenoid.Contains(oAttRef.Tag.ToString) Then
                                    RemovedAttributesInSolenoid.Remove(oAttRef.Tag.ToString)
                                End If
                            ElseIf oDocument.CommandInProgress.ToUpperInvariant = "CUTCLIP" Then
                                RemovedAttributesInSolenoid.Add(oAttRef.Tag.ToString)
                            ElseIf oDocument.CommandInProgress.ToUpperInvariant() = "ERASE" Then
                                RemovedAttributesInSolenoid.Add(oAttRef.Tag.ToString)
                            End If
                        End If
                    End If
                End If

                If CommandstoHandle.Contains(oDocument.CommandInProgress.ToUpperInvariant) Then
                    Try
                        If TypeOf (e.DBObject) Is BlockReference Then
                            ' The event also fires when an erase is reversed, with e.Erased False.
                            ' That case falls to the Else branch and marks the symbol as modified
                            ' instead.
                            If e.Erased Then
                                If symbProp.IsValidSymbol(e.DBObject) Then
                                    ' Erased symbols are kept both by handle value and by
                                    ' ObjectId.
                                    ErasedSymbols.Add(e.DBObject.Handle.Value)
                                    ErasedSymbolsCollection.Add(e.DBObject.ObjectId)
                                    If symbProp.IsPortSymbol(e.DBObject) Then
                                        ' During EXPLODE no envelope is queued. Otherwise the
                                        ' port's envelope is queued once, keyed by its handle.
                                        If oDocument.CommandInProgress.ToUpperInvariant <> "EXPLODE" Then
                                            Dim Envid As ObjectId = symbProp.GetEnvelopeFromPort(e.DBObject)
                                            If Not RegenEnvelope.ContainsKey(Envid.Handle) Then
                                                RegenEnvelope.Add(Envid.Handle, Envid)
                                            End If
                                        End If

                                    End If

                                End If
                            Else
                                If Not ModifiedSymbols.Contains(e.DBObject.ObjectId) Then
                                    If symbProp.IsValidSymbol(e.DBObject) Then
                                        ModifiedSymbols.Add(e.DBObject.ObjectId)
                                    End If
                                End If
                            End If
                        Else
                            ' For objects that are not block references, an envelope erasure
                            ' removes its handle value from the system tab, and an erased
                            ' connection line is noted as erased symbols are, so the list tables
                            ' are flagged when the command ends. Restoring changes nothing here.
                            If symbProp.IsEnvelope(e.DBObject) Then
                                If e.Erased Then
                                    DeleteFromHyDrawSystemTab("Envelope", e.DBObject.Handle.Value)
                                End If
                            ElseIf e.Erased AndAlso symbProp.IsHyDrawConnector(e.DBObject) Then
                                ErasedSymbols.Add(e.DBObject.Handle.Value)
                            End If
                        End If
                        log("OnObjectErased finished")
                    Catch ex As System.Exception
                        log("OnObjectErased exception")
                    End Try
                End If
            End If
        Catch ex As System.Exception
            log("OnObjectErased exception")
        End Try

    End Sub

    ''' <summary>
    ''' During entity-creation commands, sorts each new object into the queues the later handlers
    ''' read. Block references, polylines and any other entity carrying HyDrawBalloon xdata go to
    ''' NewSymbols. A DBText bound to an envelope goes to oNewSymbolsAttr, which
    ''' NewSymbolEnvelopeHandle walks. Every new DBText or MText also goes to
    ''' oNewSymbolsAttrConLine.
    ''' </summary>
    Private Sub OnObjectAppended(ByVal sender As Object, ByVal e As ObjectEventArgs)
        Try
            If Not IsCommandActive Then Exit Sub
            writelog("OnObjectAppended " & e.DBObject.ToString)
            If oDocument Is Nothing Then Exit Sub
            If Not oDocument.IsActive Then Exit Sub
            Dim Envhandle As String = String.Empty

            If oDocument.CommandInProgress.ToUpperInvariant() <> String.Empty Then

                If EntityCreationCommands.Contains(oDocument.CommandInProgress.ToUpperInvariant) Then

                    ' The balloon xdata is read before the type tests, but BlockReference and
                    ' Polyline are tested first. So only entities of other types are queued
                    ' because of that xdata.
                    Dim oRes As ResultBuffer = e.DBObject.GetXDataForApplication("HyDrawBalloon")
                    If TypeOf (e.DBObject) Is BlockReference Then
                        If Not e.DBObject.IsErased And Not NewSymbols.Contains(e.DBObject.ObjectId) Then
                            If Not NewSymbols.Contains(e.DBObject.ObjectId) Then
                                NewSymbols.Add(e.DBObject.ObjectId)
                            End If
                        End If
                    ElseIf (TypeOf (e.DBObject) Is Polyline) Then
                        If Not e.DBObject.IsErased And Not NewSymbols.Contains(e.DBObject.ObjectId) Then
                            If Not NewSymbols.Contains(e.DBObject.ObjectId) Then
                                NewSymbols.Add(e.DBObject.ObjectId)
                            End If
                        End If
                    ElseIf oRes IsNot Nothing Then
                        If Not e.DBObject.IsErased And Not NewSymbols.Contains(e.DBObject.ObjectId) Then
                            If Not NewSymbols.Contains(e.DBObject.ObjectId) Then
                                NewSymbols.Add(e.DBObject.ObjectId)
                            End If
                        End If

                    ElseIf TypeOf (e.DBObject) Is DBText Then
                        If Not e.DBObject.IsErased And Not oNewSymbolsAttr.Contains(e.DBObject.ObjectId) Then
                            If Not oNewSymbolsAttr.Contains(e.DBObject.ObjectId) Then
                                ' Only a text carrying a non-empty envelope handle is queued as an
                                ' envelope display text.
                                Envhandle = symbProp.GetEnvHandleOfDisplayText(e.DBObject)
                                If Envhandle <> String.Empty Then
                                    oNewSymbolsAttr.Add(e.DBObject.ObjectId)
                                End If
                            End If
                        End If

                        ' This happens whether or not the text belongs to an envelope.
                        If Not e.DBObject.IsErased Then
                            If Not oNewSymbolsAttrConLine.Contains(e.DBObject.ObjectId) Then
                                oNewSymbolsAttrConLine.Add(e.DBObject.ObjectId)
                            End If
                        End If

                    ElseIf TypeOf (e.DBObject) Is MText Then
                        If Not e.DBObject.IsErased Then
                            If Not oNewSymbolsAttrConLine.Contains(e.DBObject.ObjectId) Then
                                oNewSymbolsAttrConLine.Add(e.DBObject.ObjectId)
                            End If
                        End If
                    End If
                End If
            End If
            log("OnObjectAppended finished")

        Catch ex As System.Exception
            log("OnObjectAppended exception")

        Finally

        End Try

    End Sub

    Sub writelog(ByVal str As String)
    End Sub

    ''' <summary>
    ''' Points oDocument at the activated drawing before anything else, so the settings, button
    ''' states and property manager are refreshed for that drawing.
    ''' </summary>
    Private Sub OnDocumentBecameCurrent(ByVal sender As Object, ByVal e As DocumentCollectionEventArgs)
        Try

            If e.Document IsNot Nothing Then
                oDocument = e.Document
                'Force the updation of settings for the document as both document is in same process
                updatesettings(oDocument)
                VESTCommands.UpdateButtonState()
                ShowHidePropManagerAndIsoAfterEdit(oDocument, False, objsettingsutility.ISOElementLoadAtStartup)
                Dim BlockEditor As Integer = Autodesk.AutoCAD.ApplicationServices.Core.Application.GetSystemVariable("BLOCKEDITOR")
                ' While the block editor is active, the handler returns here and skips the ISO
                ' layer load and the ribbon refresh. The early return comes before PushDbmod, so
                ' no push is left without a matching pop.
                If BlockEditor = "1" Then
                    Exit Sub
                End If
                ' DBMOD is pushed before and popped after the layer load and ribbon refresh, so
                ' the drawing's modified flag is restored to its earlier value.
                oDocument.PushDbmod()
                LoadISOLayers()
                log("OnDocumentBecameCurrent after LoadISOLayers")

                Dim str As String = ""
                ' The ribbon menu is rebuilt only when IsOpenForEditing returns False.
                If Not IsOpenForEditing(str) Then
                    Dim clsMenu As New clsRibbonMenu
                    clsMenu.RefreshRibbonMenu()
                    clsMenu = Nothing
                End If
                oDocument.PopDbmod()


            End If
            log("OnDocumentBecameCurrent ended")
        Catch ex As System.Exception
            log("OnDocumentBecameCurrent exception")
        End Try
    End Sub

    ''' <summary>
    ''' Acts only when the drawing being deactivated is the tracked oDocument and its database is
    ''' present. In that case it clears the implied (pickfirst) selection by passing Nothing, so
    ''' that selection is not left in place when the drawing is deactivated.
    ''' </summary>
    Private Sub OnDocumentToBeDeactivated(ByVal sender As Object, ByVal e As DocumentCollectionEventArgs)
        Try

            log("OnDocumentToBeDeactivated")
            If e.Document IsNot Nothing Then
                If oDocument Is Nothing Then Exit Sub
                If oDocument.Database Is Nothing Then Exit Sub
                If e.Document IsNot oDocument Then
                    Exit Sub
                End If
                Dim sset As SelectionSet = Nothing
                oDocument.Editor.SetImpliedSelection(sset)
            End If
            log("OnDocumentToBeDeactivated ended")
        Catch ex As System.Exception

            log("OnDocumentToBeDeactivated exception")

        End Try
    End Sub


    Private Sub UpdateLibraryExplorer()
        'If form is open refresh the data and show the treeview and listview
        If VESTCommands.LibraryExplorerPaletteSet IsNot Nothing Then
            VESTCommands.UpdateLibraryExplorer(False)
        End If
    End Sub

    ''' <summary>
    ''' Runs when the block editor closes. If UpdateNestedBlockListXData returns a block name, the
    ''' editor is reopened on that block with -BEDIT. The stored edit mode then picks the editor
    ''' type: library editor for a master, symbol editor otherwise. With no name, it does the final
    ''' clean-up instead: it rescales units if needed, deletes the extension data, clears the
    ''' internal-BEDIT flag and restores the property manager. Any exception is swallowed.
    ''' </summary>
    Private Sub CommandEndedBCloseOnDestroy(ByVal oDocument As Document)
        Try

            Dim oblkname As String = PublicModule.UpdateNestedBlockListXData(oDocument, False)

            If oblkname <> "" Then

                SendCommand("_-bedit " & oblkname)

                SetEditUserDataInDoc(oDocument, True)

                Dim str As String = ""
                Dim str2 As String = ""
                Dim EditMode As EditMode = ReadEditModeFromXData(str, str2)

                If EditMode = EditMode.IsEditMaster Then

                    UpdateEditTypeInXData(oDocument, EditorType.IsLibraryEditor)

                Else

                    UpdateEditTypeInXData(oDocument, EditorType.IsSymbolEditor)

                End If

            Else

                Try
                    ' A failure to set BLOCKEDITOR is ignored, so the clean-up below still runs.
                    Autodesk.AutoCAD.ApplicationServices.Core.Application.SetSystemVariable("BLOCKEDITOR", "0")

                Catch ex As System.Exception

                End Try
                ' Scaling happens only when DrawingUnit is 1 and a symbol was edited outside the
                ' block editor, or a master was edited in the symbol editor. The factor 25.4 turns
                ' a length of 2 into 50.8.
                If objsettingsutility.DrawingUnit = HyDrawCAD2024_Utility.Settings.EnumUnitType.kImperial Then
                    Dim EditType As EditorType = EditorType.None
                    Dim DefBlkName As String = ""
                    Dim EdMode As EditMode = ReadEditModeAndTypeFromXData(EditType, DefBlkName)
                    If EdMode <> EditMode.None Then
                        If (EdMode = EditMode.IsEditSymbol And EditType <> EditorType.IsBlockEditor) Or (EdMode = EditMode.IsEditMaster And EditType = EditorType.IsSymbolEditor) Then
                            Dim scale As Double = 25.4
                            PublicModule.ScaleAllEntites(oDocument, scale, True, objsettingsutility)
                        End If
                    End If
                End If

                'On Save and exit the block editor

                DeleteExtensionData(oDocument)
                ' The flag is removed only when present, so a later block-editor exit that was not
                ' started internally does not find it.
                If oDocument.UserData.Contains("BEDITCommandSentInternally") Then
                    oDocument.UserData.Remove("BEDITCommandSentInternally")
                End If

                ShowHidePropManagerAndIsoAfterEdit(oDocument, True, objsettingsutility.ISOElementLoadAtStartup)

            End If

        Catch

        End Try
    End Sub

End Class

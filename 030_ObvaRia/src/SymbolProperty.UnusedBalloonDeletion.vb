Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Colors
Imports System.Windows.Forms
Imports System.Collections.Generic
Imports System.Array
Imports System.Math
Imports Autodesk.AutoCAD.Internal
Imports HydrawCADConvert
Imports System.Xml.Linq
Imports System.Xml.XPath
Imports System.Linq
Imports HydrawCADConnect
Imports HyDrawcad.CommonFunction
Imports HyDrawcad.DataInterface
Imports CalvaTec
Imports HyDrawSystem
Imports Autodesk.AutoCAD

Partial Public Class SymbolProperty

    ''' <summary>
    ''' Erases every entity that GetBalloonObjectIDs returns for this symbol handle and item
    ''' name inside one transaction, so an exception aborts the transaction and keeps all of
    ''' them rather than erasing only some. The document lock is taken first because writing to
    ''' the database requires it.
    ''' </summary>
    Private Sub deleteOldBalloon(ByVal SymboHandle As Handle, ByVal ItemName As String)
        Using lock1 As DocumentLock = acDocument.LockDocument()
            Using acTrans As Transaction = acDocument.Database.TransactionManager.StartTransaction()
                Try
                    Dim acObjIdColl = GetBalloonObjectIDs(SymboHandle, ItemName, False)
                    For Each ObjId As ObjectId In acObjIdColl
                        Dim acEnt As Entity = acTrans.GetObject(ObjId, OpenMode.ForWrite)
                        acEnt.Erase()
                    Next
                    acTrans.Commit()
                Catch ex As System.Exception
                    acTrans.Abort()
                End Try
            End Using
        End Using
    End Sub
    ''' <summary>
    ''' Opens the block reference from its id, then scans its block definition for
    ''' balloon-tagged entities whose linked symbol handle no longer resolves to a live object
    ''' and erases them. After the scan the reference is flagged as graphics-modified so that
    ''' the change inside the definition is redrawn.
    ''' </summary>
    Public Sub DeleteAllUnUsedBalloonsforSubSystem(ByVal oSubSysObjID As ObjectId)
        ' The transaction is started before the lock. Finally disposes both, and any exception
        ' aborts first, so no partial set of erases is ever committed.
        Dim acTrans As Transaction = acDocument.Database.TransactionManager.StartTransaction()
        Dim lock1 As DocumentLock = acDocument.LockDocument()
        Try
            Dim oSubSys As BlockReference = CType(acTrans.GetObject(oSubSysObjID, OpenMode.ForRead), BlockReference)
            Dim objBTR As BlockTableRecord = CType(acTrans.GetObject(oSubSys.BlockTableRecord, OpenMode.ForRead), BlockTableRecord)
            ' The scan edits the block definition, not this one insert, so every reference to
            ' the same definition loses the orphaned balloons.
            Dim btrenum As BlockTableRecordEnumerator = objBTR.GetEnumerator()
            While btrenum.MoveNext
                Dim objBTRObj As Entity = CType(acTrans.GetObject(btrenum.Current, OpenMode.ForRead), Entity)
                Dim Buffer As ResultBuffer = objBTRObj.GetXDataForApplication(BalloonXdataAppName)
                If Buffer IsNot Nothing Then
                    ' An empty string means the xdata carries no symbol handle, and such
                    ' balloons are always kept.
                    Dim SymbolHandle As String = GetBalloonSymbolID(Buffer)
                    If SymbolHandle <> String.Empty Then
                        Dim ididz As ObjectId = Nothing
                        Try
                            ' CLng parses the stored text as a decimal number, so "255"
                            ' becomes handle 255. Text that CLng rejects, or a lookup that
                            ' throws, is swallowed and leaves ididz as Null, so that balloon
                            ' is treated as orphaned and erased.
                            ididz = acDocument.Database.GetObjectId(False, New Handle(CLng(SymbolHandle)), 0)
                        Catch
                        End Try
                        ' A handle with no object and a handle whose object has been erased
                        ' both count as orphaned.
                        If ididz.IsNull Or ididz.IsErased Then
                            ' Entities are opened for read while enumerating and upgraded only
                            ' when they are about to be erased, so write access is requested
                            ' only for the entities that change.
                            objBTRObj.UpgradeOpen()
                            objBTRObj.Erase()
                        End If
                    End If
                End If
            End While
            ' The reference is upgraded only long enough to set the flag and is back in read
            ' mode before the commit.
            oSubSys.UpgradeOpen()
            oSubSys.RecordGraphicsModified(True)
            oSubSys.DowngradeOpen()
            acTrans.Commit()
        Catch ex As System.Exception
            acTrans.Abort()
        Finally
            lock1.Dispose()
            acTrans.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' Runs the same orphan rule over DBText entries in the block definition. Here the link
    ''' comes from GetEnvHandleOfDisplayText rather than from balloon xdata, and all other
    ''' entity types are skipped.
    ''' </summary>
    Public Sub DeleteAllUnUsedTextforSubSystem(ByVal oSubSys As BlockReference)
        Dim acTrans As Transaction = acDocument.Database.TransactionManager.StartTransaction()
        Dim lock1 As DocumentLock = acDocument.LockDocument()
        Try
            ' oSubSys arrives already open from the caller; only its BlockTableRecord id is
            ' read here, and the reference itself is never flagged as graphics-modified.
            Dim objBTR As BlockTableRecord = CType(acTrans.GetObject(oSubSys.BlockTableRecord, OpenMode.ForRead), BlockTableRecord)
            Dim btrenum As BlockTableRecordEnumerator = objBTR.GetEnumerator()
            While btrenum.MoveNext
                Dim objBTRObj As Entity = CType(acTrans.GetObject(btrenum.Current, OpenMode.ForRead), Entity)
                If TypeOf (objBTRObj) Is DBText Then
                    Dim oDBText As DBText = CType(objBTRObj, DBText)
                    Dim SymbolHandle As String = GetEnvHandleOfDisplayText(oDBText)
                    If SymbolHandle <> String.Empty Then
                        Dim ididz As ObjectId = Nothing
                        Try
                            ididz = acDocument.Database.GetObjectId(False, New Handle(CLng(SymbolHandle)), 0)
                        Catch
                        End Try
                        ' A text whose stored handle CLng cannot parse is treated the same way
                        ' as one whose target is missing: it is erased.
                        If ididz.IsNull Or ididz.IsErased Then
                            objBTRObj.UpgradeOpen()
                            objBTRObj.Erase()
                        End If
                    End If
                End If

            End While
            acTrans.Commit()
        Catch ex As System.Exception
            acTrans.Abort()
        Finally
            lock1.Dispose()
            acTrans.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' Overload for a reference the caller already holds. It applies the same erase rule as the
    ''' ObjectId version but sets no graphics-modified flag on the reference.
    ''' </summary>
    Public Sub DeleteAllUnUsedBalloonsforSubSystem(ByVal oSubSys As BlockReference)
        Dim acTrans As Transaction = acDocument.Database.TransactionManager.StartTransaction()
        Dim lock1 As DocumentLock = acDocument.LockDocument()
        Try
            Dim objBTR As BlockTableRecord = CType(acTrans.GetObject(oSubSys.BlockTableRecord, OpenMode.ForRead), BlockTableRecord)
            Dim btrenum As BlockTableRecordEnumerator = objBTR.GetEnumerator()
            While btrenum.MoveNext
                Dim objBTRObj As Entity = CType(acTrans.GetObject(btrenum.Current, OpenMode.ForRead), Entity)
                Dim Buffer As ResultBuffer = objBTRObj.GetXDataForApplication(BalloonXdataAppName)
                If Buffer IsNot Nothing Then
                    Dim SymbolHandle As String = GetBalloonSymbolID(Buffer)
                    If SymbolHandle <> String.Empty Then
                        Dim ididz As ObjectId = Nothing
                        Try
                            ididz = acDocument.Database.GetObjectId(False, New Handle(CLng(SymbolHandle)), 0)
                        Catch
                        End Try
                        If ididz.IsNull Or ididz.IsErased Then
                            objBTRObj.UpgradeOpen()
                            objBTRObj.Erase()
                        End If
                    End If
                End If
            End While
            acTrans.Commit()
        Catch ex As System.Exception
            acTrans.Abort()
        Finally
            lock1.Dispose()
            acTrans.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Wraps the transaction-taking overload in its own lock and transaction. The inner method
    ''' swallows its own exceptions, so this commit runs even after a scan cut short, keeping
    ''' whatever was erased before the failure.
    ''' </summary>
    Public Sub DeleteAllUnUsedBalloons()
        Dim acTrans As Transaction = acDocument.Database.TransactionManager.StartTransaction()
        Dim lock1 As DocumentLock = acDocument.LockDocument()
        Try
            DeleteAllUnUsedBalloons(acTrans)
            acTrans.Commit()
        Catch ex As System.Exception
            acTrans.Abort()
        Finally
            lock1.Dispose()
            acTrans.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' Same wrapper pattern for the exploded-subsystem duplicate pass; because the inner pass
    ''' catches everything, the commit is always reached.
    ''' </summary>
    Public Sub DeletemultipleItemIDBallonOfEnvelopeForExplodedSubsystem()
        Dim acTrans As Transaction = acDocument.Database.TransactionManager.StartTransaction()
        Dim lock1 As DocumentLock = acDocument.LockDocument()
        Try
            DeletemultipleItemIDBalloonsForExplodedSubsystem(acTrans)
            acTrans.Commit()
        Catch ex As System.Exception
            acTrans.Abort()
        Finally
            lock1.Dispose()
            acTrans.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' Same wrapper pattern for the model-space duplicate pass that ignores the balloon's text
    ''' name.
    ''' </summary>
    Public Sub DeletemultipleItemIDBallonOfEnvelope()
        Dim acTrans As Transaction = acDocument.Database.TransactionManager.StartTransaction()
        Dim lock1 As DocumentLock = acDocument.LockDocument()
        Try
            DeletemultipleItemIDBalloons(acTrans)
            acTrans.Commit()
        Catch ex As System.Exception
            acTrans.Abort()
        Finally
            lock1.Dispose()
            acTrans.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the envelope's VESTHyDrawEnv XML by copying the first DisplayText element's
    ''' attributes, replacing the value with oHandle wherever the attribute name contains
    ''' InternalName, ignoring case. For example, InternalName "tag" matches both "TAG1" and
    ''' "SUBTAG", so both receive oHandle. The rebuilt document holds only AppVersion and
    ''' DisplayText, so any other elements in the stored XML are not carried over. No lock is
    ''' taken here, and every exception is swallowed.
    ''' </summary>
    Public Sub UpdateEnvelopeDisplayTextHandleByInternalName(ByVal oEnvelope As Polyline, InternalName As String, oHandle As String)
        Dim Buffer As ResultBuffer
        Try
            Buffer = oEnvelope.GetXDataForApplication("VESTHyDrawEnv")
            If Buffer IsNot Nothing Then
                Dim strXML As String = GetStrFromBuffer(Buffer)
                Dim doc As New XDocument
                Dim xElement As New XElement(strRootElement)
                ' AppVersion is written as "R1" whatever value the stored XML held.
                Dim xSubElement As New XElement("AppVersion", "R1")
                xElement.Add(xSubElement)
                xSubElement = Nothing
                xSubElement = New XElement(strDisplayText)
                ' Descendants searches the whole parsed tree. Indexing the query in Visual
                ' Basic goes through ElementAtOrDefault, so when there is no DisplayText
                ' element oElmentx is Nothing and an empty DisplayText element is written
                ' back.
                Dim queryBalloons = From i In XDocument.Parse(strXML).Descendants(strDisplayText)
                Dim oElmentx As XElement = queryBalloons(0)
                If oElmentx IsNot Nothing Then
                    For Each attribute As XAttribute In oElmentx.Attributes()
                        If attribute.Name.LocalName.ToUpperInvariant.Contains(InternalName.ToUpperInvariant) Then
                            xSubElement.Add(New XAttribute(Name:=attribute.Name.LocalName, value:=oHandle))
                        Else
                            xSubElement.Add(New XAttribute(Name:=attribute.Name.LocalName, value:=attribute.Value))
                        End If
                    Next
                End If
                xElement.Add(xSubElement)
                xSubElement = Nothing
                doc.Add(xElement)
                strXML = doc.ToString()
                ' Assigning XData replaces the entries for the application named in the
                ' buffer; xdata belonging to other applications on the polyline is left alone.
                Dim sBuffer As ResultBuffer = GetBufferFromString(strXML, "VESTHyDrawEnv")
                ' An envelope the caller opened for write keeps that mode; one opened for read
                ' is upgraded for the assignment and then returned to read mode.
                If oEnvelope.IsWriteEnabled Then
                    oEnvelope.XData = sBuffer
                Else
                    oEnvelope.UpgradeOpen()
                    oEnvelope.XData = sBuffer
                    oEnvelope.DowngradeOpen()
                End If
            End If
        Catch
        End Try
    End Sub
    ''' <summary>
    ''' Rebuilds DisplayText so that its accessory entries match oAccess. Attributes whose names
    ''' start with "ACCESSORYID", ignoring case, are dropped, the rest are copied, and then each
    ''' accessory adds an attribute named by its NameID with the handle that
    ''' GetEnvDisplayTextHandle returns. For example, stored AccessoryID1 and AccessoryID2 with
    ''' only AccessoryID2 in oAccess leaves just AccessoryID2. A NameID that repeats, or that
    ''' equals a kept attribute name, makes Add throw, and the swallowed exception leaves the
    ''' xdata unchanged.
    ''' </summary>
    Public Sub UpdateEnvelopeDisplayTextHandle(ByVal oEnvelope As Polyline, ByVal oAccess As Accessories)
        ' Unlike the InternalName variant, this method takes its own document lock around the
        ' read and the write.
        Using lock1 As DocumentLock = acDocument.LockDocument()
            Dim Buffer As ResultBuffer
            Try
                Buffer = oEnvelope.GetXDataForApplication("VESTHyDrawEnv")
                If Buffer IsNot Nothing Then
                    Dim strXML As String = GetStrFromBuffer(Buffer)

                    Dim doc As New XDocument
                    Dim xElement As New XElement(strRootElement)
                    Dim xSubElement As New XElement("AppVersion", "R1")
                    xElement.Add(xSubElement)
                    xSubElement = Nothing
                    xSubElement = New XElement(strDisplayText)
                    Dim queryBalloons = From i In XDocument.Parse(strXML).Descendants(strDisplayText)
                    Dim oElmentx As XElement = queryBalloons(0)
                    If oElmentx IsNot Nothing Then
                        For Each attribute As XAttribute In oElmentx.Attributes()
                            If attribute.Name.LocalName.ToUpperInvariant.StartsWith("ACCESSORYID") Then
                            Else
                                xSubElement.Add(New XAttribute(Name:=attribute.Name.LocalName, value:=attribute.Value))
                            End If
                        Next
                    End If
                    For Each oAccessory As Accessory In oAccess
                        ' Each handle is looked up while the envelope still carries the old
                        ' XML, because the new buffer is assigned only after this loop ends.
                        Dim strHandle As String = GetEnvDisplayTextHandle(oEnvelope, oAccessory.NameID)
                        xSubElement.Add(New XAttribute(Name:=oAccessory.NameID, value:=strHandle))
                    Next



                    xElement.Add(xSubElement)
                    xSubElement = Nothing
                    doc.Add(xElement)
                    strXML = doc.ToString()
                    Dim sBuffer As ResultBuffer = GetBufferFromString(strXML, "VESTHyDrawEnv")
                    If oEnvelope.IsWriteEnabled Then
                        oEnvelope.XData = sBuffer
                    Else
                        oEnvelope.UpgradeOpen()
                        oEnvelope.XData = sBuffer

                    End If
                    ' Runs on both the read-mode path and the write-mode path, so the envelope
                    ' is in read mode when the method returns.
                    oEnvelope.DowngradeOpen()

                End If
            Catch ex As System.Exception
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' Selects balloons across the drawing through a SelectAll filter on the balloon xdata
    ''' application name (group code 1001), then erases each one whose linked symbol handle no
    ''' longer resolves to a live object. It works inside the caller's transaction and neither
    ''' commits nor aborts. Any exception ends the scan silently, leaving the erases already
    ''' made pending in that transaction.
    ''' </summary>
    Public Sub DeleteAllUnUsedBalloons(ByVal acTrans As Transaction)
        Try
            Dim filList(0) As Autodesk.AutoCAD.DatabaseServices.TypedValue
            filList.SetValue(New TypedValue(1001, BalloonXdataAppName), 0)
            Dim filter As New SelectionFilter(filList)
            Dim res As Autodesk.AutoCAD.EditorInput.PromptSelectionResult
            ' SelectAll reaches entities in model and paper space only; balloons inside block
            ' definitions are handled by the subsystem scans.
            res = acDocument.Editor.SelectAll(filter)
            ' When nothing matches the filter the status is not OK, which here simply means
            ' there are no balloons to check.
            If res.Status <> PromptStatus.OK Then Exit Sub
            Dim SelBalloonSet As SelectionSet = res.Value
            If SelBalloonSet Is Nothing Then Exit Sub
            Dim acObjIdColl As ObjectId() = SelBalloonSet.GetObjectIds()
            For Each ObjId As ObjectId In acObjIdColl
                Dim acEnt As Entity = CType(acTrans.GetObject(ObjId, OpenMode.ForRead), Entity)
                Dim Buffer As ResultBuffer = acEnt.GetXDataForApplication(BalloonXdataAppName)
                If Buffer IsNot Nothing Then
                    Dim SymbolHandle As String = GetBalloonSymbolID(Buffer)
                    If SymbolHandle <> String.Empty Then
                        Dim ididz As ObjectId = Nothing
                        Try
                            ididz = acDocument.Database.GetObjectId(False, New Handle(CLng(SymbolHandle)), 0)
                        Catch
                        End Try
                        If ididz.IsNull Or ididz.IsErased Then
                            acEnt.UpgradeOpen()
                            acEnt.Erase()
                        End If
                    End If
                End If
            Next
        Catch ex As System.Exception
        End Try
    End Sub

    ''' <summary>
    ''' Walks model space once and keeps the first item-number balloon seen for each symbol
    ''' handle in ItemIdDic, erasing every later balloon with the same handle. Which copy
    ''' survives therefore depends on the model-space enumeration order. For example, three
    ''' ITEM# balloons linked to handle "512" leave the first and erase the second and third.
    ''' Balloons whose handle no longer resolves are erased as well.
    ''' </summary>
    Public Sub DeletemultipleItemIDBalloonsForExplodedSubsystem(ByVal acTrans As Transaction)
        ' Keyed by the handle string exactly as stored, so "0512" and "512" are counted as
        ' different symbols.
        Dim ItemIdDic As New Dictionary(Of String, String)
        Try
            Dim acBlkTbl As BlockTable = acTrans.GetObject(acDocument.Database.BlockTableId, OpenMode.ForRead)
            Dim acBlkTblRec As BlockTableRecord = acTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForRead)
            Dim btrenum As BlockTableRecordEnumerator = acBlkTblRec.GetEnumerator()
            While btrenum.MoveNext
                Dim objBTRObj As Entity = acTrans.GetObject(btrenum.Current, OpenMode.ForRead)
                Dim Buffer As ResultBuffer = objBTRObj.GetXDataForApplication(BalloonXdataAppName)
                Dim SymbolHandle As String = GetBalloonSymbolID(Buffer)
                Dim sDisplayText As String = GetBalloonTextName(Buffer)
                ' Both the handle and the text name must be present; balloons showing any text
                ' other than the item-number tag are never touched by this pass.
                If SymbolHandle <> String.Empty And sDisplayText.ToUpperInvariant = strItemIDTag.ToUpperInvariant Then
                    Dim ididz As ObjectId = Nothing
                    Try
                        ididz = acDocument.Database.GetObjectId(False, New Handle(CLng(SymbolHandle)), 0)
                    Catch
                    End Try
                    If ididz.IsNull Or ididz.IsErased Then
                        objBTRObj.UpgradeOpen()
                        objBTRObj.Erase()
                    End If
                    If ItemIdDic.ContainsKey(SymbolHandle) Then
                        If Not objBTRObj.IsErased Then objBTRObj.UpgradeOpen() : objBTRObj.Erase()
                    Else
                        ItemIdDic.Add(SymbolHandle, sDisplayText)
                    End If
                End If
            End While
        Catch ex As System.Exception
        End Try
    End Sub
    ''' <summary>
    ''' Same first-wins pass over model space but without the item-number filter, so every
    ''' balloon that carries a symbol handle takes part and one balloon per symbol survives
    ''' whatever text it shows.
    ''' </summary>
    Public Sub DeletemultipleItemIDBalloons(ByVal acTrans As Transaction)
        Dim ItemIdDic As New Dictionary(Of String, String)
        Try
            Dim acBlkTbl As BlockTable = acTrans.GetObject(acDocument.Database.BlockTableId, OpenMode.ForRead)
            Dim acBlkTblRec As BlockTableRecord = acTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForRead)
            Dim btrenum As BlockTableRecordEnumerator = acBlkTblRec.GetEnumerator()
            While btrenum.MoveNext
                Dim objBTRObj As Entity = acTrans.GetObject(btrenum.Current, OpenMode.ForRead)
                Dim Buffer As ResultBuffer = objBTRObj.GetXDataForApplication(BalloonXdataAppName)
                Dim SymbolHandle As String = GetBalloonSymbolID(Buffer)
                Dim sDisplayText As String = GetBalloonSymbolID(Buffer)
                If SymbolHandle <> String.Empty Then
                    Dim ididz As ObjectId = Nothing
                    Try
                        ididz = acDocument.Database.GetObjectId(False, New Handle(CLng(SymbolHandle)), 0)
                    Catch
                    End Try
                    If ididz.IsNull Or ididz.IsErased Then
                        objBTRObj.UpgradeOpen()
                        objBTRObj.Erase()
                    End If
                    ' The first balloon seen for a handle is recorded and kept; every later
                    ' balloon with the same handle is erased.
                    If ItemIdDic.ContainsKey(SymbolHandle) Then
                        If Not objBTRObj.IsErased Then objBTRObj.UpgradeOpen() : objBTRObj.Erase()
                    Else
                        ItemIdDic.Add(SymbolHandle, sDisplayText)
                    End If
                End If
            End While
        Catch ex As System.Exception
        End Try
    End Sub
End Class

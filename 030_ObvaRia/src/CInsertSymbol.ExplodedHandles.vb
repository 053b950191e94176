Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports System.Runtime.InteropServices

Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.PlottingServices
Imports Autodesk.AutoCAD.Colors

Imports System.Xml.Linq

Imports HyDrawCAD2024_Utility
Imports HyDrawCAD_CommonFunction
Imports HyDrawCAD_ObjectsManager
Imports HyDrawCAD_Connections
Imports HyDrawCAD_DesignNote
Imports CalvaTec
Imports TalvaBex
Imports System.Data
Imports HyDrawSystem
Imports Vest.Localization
Imports Autodesk.AutoCAD.Windows.Data
Imports Autodesk.AutoCAD.BoundaryRepresentation

Partial Public Class CInsertSymbol

    ''' <summary>
    ''' Relinks exploded annotations to their symbols' current handles inside one transaction that
    ''' is committed only if every step succeeds. It walks model space, and for each BlockReference
    ''' or Polyline in NewEntitiesIDColl that is a valid symbol or a connector, it reads the
    ''' SymbolID stored in that entity's ComponentHandleStr xdata. A second walk over model space
    ''' then finds balloons, envelope display texts, port symbols or connector MText whose stored
    ''' reference equals that SymbolID. Each match has that application's xdata cleared and
    ''' rewritten through SymbolProperty or ConnectionProperties, so it points at the outer entity's
    ''' handle.
    ''' </summary>
    Public Sub UpdateExplodedChildEntitiesNewHAndle(ByVal NewEntitiesIDColl As ObjectIdCollection)
        Using oDocTransaction As Transaction = oDocument.Database.TransactionManager.StartTransaction()
            Try
                Dim oBlockTable As BlockTable = oDocTransaction.GetObject(oDocument.Database.BlockTableId, OpenMode.ForRead) 'as BlockTable
                ' Model space is only read; each entity is opened for read and upgraded just
                ' before its xdata is rewritten, then downgraded again.
                Dim oBlockTableRecord As BlockTableRecord = oDocTransaction.GetObject(oBlockTable(BlockTableRecord.ModelSpace), OpenMode.ForRead) 'as BlockTableRecord
                Dim oBlockTableEnumerator As BlockTableRecordEnumerator = oBlockTableRecord.GetEnumerator
                Dim oNewEntityBlockTableEnumerator As BlockTableRecordEnumerator = oBlockTableRecord.GetEnumerator
                ' Both helpers are created once and reused for every entity in both passes.
                Dim oSymbolProperty As New SymbolProperty(oDocument)
                Dim oConnectionProperty As New HyDrawCAD_Connections.ConnectionProperties(oDocument)

                ' These values are declared outside the outer loop. The SymbolID is cleared for
                ' each symbol; the envelope handles keep their last assignment until a later
                ' envelope overwrites them.
                Dim strSymbolIDOfEnvelopeDispText As String
                Dim strEnvelopeHandle As String
                ' Holds the envelope's handle as a Handle, so the envelope can be reopened by
                ' handle in the display-text branch.
                Dim intTarget As Handle
                While oBlockTableEnumerator.MoveNext
                    Dim oEntity As Entity = oDocTransaction.GetObject(oBlockTableEnumerator.Current, OpenMode.ForRead)
                    If TypeOf oEntity Is BlockReference Or TypeOf oEntity Is Polyline Then
                        ' Only entities produced by the explode are treated as symbols or
                        ' connectors; everything else in model space is passed over.
                        If NewEntitiesIDColl.Contains(oEntity.ObjectId) Then
                            If oSymbolProperty.IsValidSymbol(oEntity) Then
                                ' The SymbolID lives in a binary chunk of the ComponentHandleStr
                                ' xdata, which ByteArrayToStr turns into text that is then parsed
                                ' as XML.
                                strSymbolIDOfEnvelopeDispText = String.Empty
                                Dim oResultBuffer As ResultBuffer = oEntity.GetXDataForApplication("ComponentHandleStr")
                                If oResultBuffer IsNot Nothing Then
                                    Dim oResultBufferEnumerator As ResultBufferEnumerator = oResultBuffer.GetEnumerator()
                                    While oResultBufferEnumerator.MoveNext()
                                        Dim oTypedValue As TypedValue = oResultBufferEnumerator.Current
                                        ' A failed parse or a missing SymbolID element
                                        ' (ElementAtOrDefault returns Nothing and reading Value
                                        ' throws) is swallowed here, so the loop moves on to the
                                        ' next typed value.
                                        Try
                                            If oTypedValue.TypeCode = CInt(DxfCode.ExtendedDataBinaryChunk) Then
                                                Dim binaryArray As Byte() = oTypedValue.Value
                                                Dim strReturns As String = ByteArrayToStr(binaryArray)

                                                Dim xDoc As XDocument = XDocument.Parse(strReturns)
                                                strSymbolIDOfEnvelopeDispText = xDoc.Descendants("SymbolID").ElementAtOrDefault(0).Value
                                                ' Only the first binary chunk that yields a SymbolID
                                                ' is used.
                                                Exit While
                                            End If
                                        Catch ex As System.Exception

                                        End Try
                                    End While

                                    ' For envelopes the current handle is kept, so display texts
                                    ' and ports found below can be tied back to it.
                                    If oSymbolProperty.IsEnvelope(oEntity) Then
                                        intTarget = oEntity.Handle
                                        strEnvelopeHandle = oEntity.Handle.Value
                                    End If

                                    ' A fresh enumerator restarts the model-space walk for every
                                    ' matching symbol, so this inner pass runs once per symbol.
                                    oNewEntityBlockTableEnumerator = oBlockTableRecord.GetEnumerator()
                                    While oNewEntityBlockTableEnumerator.MoveNext()
                                        ' Only exploded entities are candidates for relinking.
                                        If NewEntitiesIDColl.Contains(oNewEntityBlockTableEnumerator.Current) Then
                                            Dim oNewEntity As Entity = oDocTransaction.GetObject(oNewEntityBlockTableEnumerator.Current, OpenMode.ForRead)
                                            Dim oNewResultBuffer As ResultBuffer = oNewEntity.GetXDataForApplication("HyDrawBalloon")
                                            If oNewResultBuffer IsNot Nothing Then
                                                ' A balloon belongs to this symbol when the handle
                                                ' it stores equals the symbol's SymbolID; a balloon
                                                ' storing "2A3" is relinked only while the outer
                                                ' symbol's SymbolID is "2A3".
                                                Dim strDBHandle As String = oSymbolProperty.GetEntityHandleFromBalloon(oNewEntity)
                                                If strSymbolIDOfEnvelopeDispText = strDBHandle Then
                                                    Dim strBalloonData As String = GetStrFromBuffer(oNewResultBuffer)
                                                    ' Tag and BalloonType are read before the xdata is
                                                    ' cleared; if either element is missing, the
                                                    ' exception reaches the outer Catch and the whole
                                                    ' transaction is aborted.
                                                    Dim xDoc As XDocument = XDocument.Parse(strBalloonData)
                                                    Dim strEnvTag As String = xDoc.Descendants("Tag").ElementAtOrDefault(0).Value
                                                    Dim xElemBallonType As XElement = xDoc.Descendants("BalloonType").ElementAtOrDefault(0)
                                                    ' BalloonType is stored as an integer string and
                                                    ' converted with CInt, so "1" maps to the enum
                                                    ' member whose value is 1.
                                                    Dim ballonType As Settings.EnumBalloonType = CInt(xElemBallonType.Value)

                                                    oNewEntity.UpgradeOpen()
                                                    ' Assigning a buffer holding only the registered
                                                    ' application name removes all of that application's
                                                    ' xdata, so the old data is gone before
                                                    ' UpdateHandleForBalloon writes the new handle.
                                                    oNewEntity.XData = New ResultBuffer(New TypedValue(CInt(DxfCode.ExtendedDataRegAppName), "HyDrawBalloon"))
                                                    oNewResultBuffer.Dispose()

                                                    ' The balloon is rewritten with the outer symbol's
                                                    ' current handle, carrying over the tag and type
                                                    ' read above.
                                                    oSymbolProperty.UpdateHandleForBalloon(oNewEntity, oEntity.Handle, ballonType, strEnvTag)
                                                    oNewEntity.DowngradeOpen()

                                                End If
                                            Else
                                                ' Entities without balloon xdata are examined only
                                                ' when the outer symbol is an envelope; for other
                                                ' symbols they are skipped.
                                                If oSymbolProperty.IsEnvelope(oEntity) Then
                                                    If TypeOf oNewEntity Is DBText Then
                                                        Dim oDBText As DBText = CType(oNewEntity, DBText)
                                                        ' The envelope is reopened from intTarget; passing
                                                        ' False means no new id is created for an unknown
                                                        ' handle.
                                                        Dim oEnvelopeObjId As ObjectId = oDocument.Database.GetObjectId(False, intTarget, 0)
                                                        Dim oEnvelopeEntity As Entity = oDocTransaction.GetObject(oEnvelopeObjId, OpenMode.ForRead)
                                                        Dim oEnvelopeEntityRbuff As ResultBuffer = oEnvelopeEntity.GetXDataForApplication("VESTHyDrawEnv")

                                                        ' Stays empty when the envelope has no VESTHyDrawEnv
                                                        ' xdata, the stored handle does not match, or
                                                        ' DisplayText has no attributes, and that empty
                                                        ' value is then passed to AddEnvXdataToDisplayText.
                                                        Dim strDbTxtInterName As String = String.Empty
                                                        If oEnvelopeEntityRbuff IsNot Nothing Then
                                                            Dim strEnvHdlOfDispTxt As String = oSymbolProperty.GetEnvHandleOfDisplayText(oDBText)

                                                            ' The text belongs to this envelope when the
                                                            ' envelope handle it stores equals the SymbolID.
                                                            If strSymbolIDOfEnvelopeDispText = strEnvHdlOfDispTxt Then
                                                                Dim strEnvelopeData As String = GetStrFromBuffer(oEnvelopeEntityRbuff)
                                                                Dim xDoc As XDocument = XDocument.Parse(strEnvelopeData)
                                                                Dim xElements As XElement = xDoc.Descendants("DisplayText").ElementAtOrDefault(0)
                                                                ' Each attribute name of the DisplayText element is
                                                                ' an internal text name, and the one equal to this
                                                                ' DBText's internal name gets the text's new handle
                                                                ' recorded on the envelope. A missing DisplayText
                                                                ' element throws and aborts the transaction.
                                                                For Each xAttr As XAttribute In xElements.Attributes
                                                                    Dim strEnvTxtInternalName As String = xAttr.Name.ToString
                                                                    ' Recomputed on every attribute, so after the loop
                                                                    ' it holds the text's internal name even when no
                                                                    ' attribute matched.
                                                                    strDbTxtInterName = oSymbolProperty.ReturnDbTextInternalName(oDBText)
                                                                    If strDbTxtInterName = strEnvTxtInternalName Then
                                                                        oSymbolProperty.AddEnvelopeDisplayTextHandle(oEnvelopeEntity, strEnvTxtInternalName, oDBText.Handle.Value)
                                                                        Exit For
                                                                    End If
                                                                Next
                                                            End If
                                                        End If

                                                        ' Separately from the envelope side, the text's own
                                                        ' HyDrawEnvText xdata is cleared and rewritten to
                                                        ' point back at the envelope.
                                                        oNewResultBuffer = oNewEntity.GetXDataForApplication("HyDrawEnvText")
                                                        If oNewResultBuffer IsNot Nothing Then
                                                            Dim strEnvHdlOfDispTxt As String = oSymbolProperty.GetEnvHandleOfDisplayText(oDBText)
                                                            If strSymbolIDOfEnvelopeDispText = strEnvHdlOfDispTxt Then
                                                                oNewEntity.UpgradeOpen()
                                                                oNewEntity.XData = New ResultBuffer(New TypedValue(CInt(DxfCode.ExtendedDataRegAppName), "HyDrawEnvText"))
                                                                oNewResultBuffer.Dispose()
                                                                ' The envelope handle is passed as a decimal string
                                                                ' because Handle.Value is a Long; hex handle 2A3
                                                                ' gives "675".
                                                                oSymbolProperty.AddEnvXdataToDisplayText(oDocument, oDocTransaction, oDBText, intTarget.Value.ToString(), strDbTxtInterName)
                                                                oNewEntity.DowngradeOpen()
                                                            End If
                                                        End If

                                                    ElseIf TypeOf oNewEntity Is BlockReference Then
                                                        ' Port symbols carry an EnvelopeData buffer whose
                                                        ' values are told apart only by type code.
                                                        If oSymbolProperty.IsPortSymbol(oNewEntity) Then
                                                            Dim oOldEnvXdata As ResultBuffer = oNewEntity.GetXDataForApplication("EnvelopeData")
                                                            If oOldEnvXdata IsNot Nothing Then
                                                                Dim sPortSymbolID As String
                                                                Dim nLayerNo As Integer
                                                                Dim bIsOnLayer As Boolean
                                                                Dim ReBufEnumerator As ResultBufferEnumerator = oOldEnvXdata.GetEnumerator()
                                                                ' Later values of the same type overwrite earlier
                                                                ' ones. A buffer with the string "P1", the real 2.0
                                                                ' and the distance 1.0 yields sPortSymbolID "P1",
                                                                ' nLayerNo 2 and bIsOnLayer True; CBool makes any
                                                                ' nonzero distance True.
                                                                While ReBufEnumerator.MoveNext()
                                                                    Dim oValue As TypedValue = ReBufEnumerator.Current
                                                                    If oValue.TypeCode = CInt(DxfCode.ExtendedDataAsciiString) Then
                                                                        sPortSymbolID = oValue.Value.ToString()
                                                                    ElseIf oValue.TypeCode = CInt(DxfCode.ExtendedDataReal) Then
                                                                        ' CInt rounds to the nearest integer with ties to
                                                                        ' even, so 2.5 becomes 2 and 2.6 becomes 3.
                                                                        nLayerNo = CInt(oValue.Value)
                                                                    ElseIf oValue.TypeCode = CInt(DxfCode.ExtendedDataDist) Then
                                                                        bIsOnLayer = CBool(oValue.Value)
                                                                    End If
                                                                End While
                                                                If strSymbolIDOfEnvelopeDispText = sPortSymbolID Then
                                                                    oNewEntity.UpgradeOpen()
                                                                    oNewEntity.XData = New ResultBuffer(New TypedValue(CInt(DxfCode.ExtendedDataRegAppName), "EnvelopeData"))
                                                                    oOldEnvXdata.Dispose()
                                                                    ' Layer number and flag are written back as read;
                                                                    ' only the envelope handle changes to the outer
                                                                    ' symbol's.
                                                                    oSymbolProperty.UpdatePortXDatawithEnvHandle(oNewEntity, oEntity.Handle, nLayerNo, bIsOnLayer)
                                                                    oNewEntity.DowngradeOpen()
                                                                End If
                                                            End If
                                                        End If

                                                    End If
                                                End If

                                            End If

                                        End If
                                    End While
                                End If

                            ElseIf oSymbolProperty.IsHyDrawConnector(oEntity) Then
                                ' Connectors take their SymbolID the same way, from the first
                                ' ComponentHandleStr binary chunk that parses, kept here in a
                                ' local that starts empty.
                                Dim SymbolID As String = String.Empty
                                Dim oResultBuffer As ResultBuffer = oEntity.GetXDataForApplication("ComponentHandleStr")
                                If oResultBuffer IsNot Nothing Then
                                    Dim ListOfDispText As New ObjectIdCollection
                                    Dim oResultBufferEnumerator As ResultBufferEnumerator = oResultBuffer.GetEnumerator()
                                    While oResultBufferEnumerator.MoveNext()
                                        Dim oTypedValue As TypedValue = oResultBufferEnumerator.Current
                                        Try
                                            If oTypedValue.TypeCode = CInt(DxfCode.ExtendedDataBinaryChunk) Then
                                                Dim binaryArray As Byte() = oTypedValue.Value
                                                Dim strReturns As String = ByteArrayToStr(binaryArray)

                                                Dim xDoc As XDocument = XDocument.Parse(strReturns)
                                                SymbolID = xDoc.Descendants("SymbolID").ElementAtOrDefault(0).Value
                                                Exit While
                                            End If
                                        Catch ex As System.Exception

                                        End Try
                                    End While

                                    ' This pass gathers every MText in model space, not only those
                                    ' in NewEntitiesIDColl.
                                    oNewEntityBlockTableEnumerator = oBlockTableRecord.GetEnumerator()
                                    While oNewEntityBlockTableEnumerator.MoveNext()
                                        Dim oNewEntity As Entity = oDocTransaction.GetObject(oNewEntityBlockTableEnumerator.Current, OpenMode.ForRead)
                                        If TypeOf oNewEntity Is MText Then
                                            ListOfDispText.Add(oNewEntity.ObjectId)
                                        End If

                                    End While
                                    If ListOfDispText.Count > 0 Then
                                        ' ProcessOtherSideDisplayText brackets the relink loop: it
                                        ' is called with True on the same list before the loop and
                                        ' with False after it.
                                        ProcessOtherSideDisplayText(ListOfDispText, oDocTransaction, True)
                                        For Each item As ObjectId In ListOfDispText
                                            Dim oMText As MText = oDocTransaction.GetObject(item, OpenMode.ForRead)
                                            ' Texts that IsOtherSideDispText reports are skipped;
                                            ' the rest are matched to this connector by the line
                                            ' handle they store.
                                            If IsOtherSideDispText(oMText) = False Then
                                                ' Resolving the connector's own handle yields the
                                                ' same object as oEntity, reopened here to read its
                                                ' VESTHyDraw xdata.
                                                Dim oEntityObjId As ObjectId = oDocument.Database.GetObjectId(False, oEntity.Handle, 0)
                                                Dim oEntityObject As Entity = oDocTransaction.GetObject(oEntityObjId, OpenMode.ForRead)
                                                Dim oResultBuff As ResultBuffer = oEntityObject.GetXDataForApplication("VESTHyDraw")
                                                Dim strConnectionHandle As String = String.Empty
                                                If oResultBuff IsNot Nothing Then
                                                    Dim strSymbolID As String = oConnectionProperty.GetLineHandleOfDispText(oMText)
                                                    If SymbolID = strSymbolID Then
                                                        ' Records the text's new handle on the connector
                                                        ' line as decimal text taken from Handle.Value.
                                                        oConnectionProperty.AddDisplayTextHandleinConLine(oEntity, oMText.Handle.Value.ToString)
                                                    End If
                                                End If

                                                Dim mRbuff As ResultBuffer
                                                mRbuff = oMText.GetXDataForApplication("HyDrawConText")
                                                If mRbuff IsNot Nothing Then
                                                    Dim strSymbolID As String = oConnectionProperty.GetLineHandleOfDispText(oMText)
                                                    If SymbolID = strSymbolID Then
                                                        oMText.UpgradeOpen()
                                                        ' Clears the text's HyDrawConText xdata so
                                                        ' AddConXdataToDisplayText can write it afresh from
                                                        ' the connector.
                                                        oMText.XData = New ResultBuffer(New TypedValue(CInt(DxfCode.ExtendedDataRegAppName), "HyDrawConText"))
                                                        mRbuff.Dispose()
                                                        oConnectionProperty.AddConXdataToDisplayText(oDocTransaction, oMText, oEntityObject)
                                                        oMText.DowngradeOpen()
                                                    End If

                                                End If

                                            End If

                                        Next
                                        ProcessOtherSideDisplayText(ListOfDispText, oDocTransaction, False)

                                    End If

                                End If

                            End If

                        End If
                    End If

                End While
                ' Committed only after every entity has been processed, so all relinks land
                ' together.
                oDocTransaction.Commit()
                oSymbolProperty = Nothing

            Catch ex As System.Exception
                ' Any exception not swallowed per typed value, such as a missing Tag, BalloonType
                ' or DisplayText element, rolls back every change made in this call.
                oDocTransaction.Abort()
                oDocument.Editor.WriteMessage(vbLf & ex.Message)
            End Try
        End Using
    End Sub


End Class

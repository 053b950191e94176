Imports Autodesk.Windows
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.EditorInput
Imports System.Windows.Forms
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports HyDrawCAD2024_Utility
Imports HyDrawCAD2024_Utility.Settings
Imports System.Xml.Linq
Imports System
Imports System.Linq
Imports HydrawConst
Imports Autodesk.AutoCAD
Imports HyDrawCAD
Imports HyDrawCAD.VeCommon
Imports HyDrawCAD.CommonFunction
Imports HyDrawCAD.PidLib
Imports HyDrawCAD.Security
Imports HyDrawCAD.Settings
Imports HyDrawCAD.Utility
Imports HyDrawCAD.HmbConnections
Imports HyDrawCAD_Connections
Imports System.Runtime.CompilerServices
Imports HyDrawCAD.AllPidLib

Partial Public Class CInsertSymbol

    ''' <summary>
    ''' Re-links the pieces of exploded symbols to one another's new handles, all inside one
    ''' transaction that is committed only at the end. Each BlockReference or Polyline in the set is
    ''' treated as an owner. A valid symbol updates balloons, and when it is an envelope also
    ''' display texts and port symbols. A HyDraw connector instead re-links and pairs its MText
    ''' labels. Every owner rescans the whole collection, so the work grows with the square of the
    ''' set size.
    ''' </summary>
    Sub UpdateExplodedChildEntitiesNewHAndleUpdated(ByVal NewEntitiesIDColl As ObjectIdCollection)
        ' Every change below shares this one transaction; any exception that reaches the outer
        ' Catch rolls back all of them, including owners that were already processed.
        Using acTrans As Transaction = oDocument.Database.TransactionManager.StartTransaction
            Try
                Dim oSymProp As New SymbolProperty(oDocument)
                Dim oConProp As New ConnectionProperties(oDocument)
                For Each oObjId In NewEntitiesIDColl
                    Dim oEnt As Entity = CType(acTrans.GetObject(oObjId, OpenMode.ForRead), Entity)
                    ' Other entity types are never owners, but they are still examined as children
                    ' in the inner scans.
                    If TypeOf oEnt Is BlockReference = True Or TypeOf oEnt Is Polyline = True Then
                        If oSymProp.IsValidSymbol(oEnt) = True Then
                            Dim EnvHandle As String
                            Dim envhandleInternal As Handle
                            ' The ComponentHandleStr data on the exploded piece still carries the
                            ' SymbolID from before the explode, and children still refer to that
                            ' ID, so it is the key for finding them.
                            Dim resBufferOldEnv As ResultBuffer = oEnt.GetXDataForApplication("ComponentHandleStr")
                            Dim olds As String
                            If resBufferOldEnv IsNot Nothing Then
                                Dim setElement As ResultBufferEnumerator = resBufferOldEnv.GetEnumerator()
                                While setElement.MoveNext()
                                    Dim element As TypedValue = setElement.Current

                                    Try
                                        ' Type code 1004 is an xdata binary chunk; its bytes are
                                        ' turned back into XML text before parsing.
                                        If element.TypeCode = 1004 Then
                                            Dim str As String = ByteArrayToStr(element.Value)
                                            Dim doc As XDocument = XDocument.Parse(str)
                                            ' The first chunk that parses and has a SymbolID wins;
                                            ' a chunk that fails to parse or lacks SymbolID throws
                                            ' into the empty Catch, and the scan moves on to the
                                            ' next element.
                                            olds = doc.Descendants("SymbolID").ElementAtOrDefault(0).Value
                                            Exit While
                                        End If
                                    Catch ex As System.Exception

                                    End Try

                                End While

                                'if Envelope then update Balloon Env Handle
                                If oSymProp.IsEnvelope(oEnt) = True Then
                                    ' envhandleInternal is set only for envelopes, and the DBText
                                    ' branch that reads it also runs only for envelopes.
                                    envhandleInternal = oEnt.Handle
                                    EnvHandle = oEnt.Handle.Value
                                End If
                                ' The scan covers the whole collection, including the owner
                                ' itself.
                                For Each oTempObjId In NewEntitiesIDColl
                                    Dim oTemEnt As Entity = CType(acTrans.GetObject(oTempObjId, OpenMode.ForRead), Entity)
                                    Dim resBufferBalloon As ResultBuffer = oTemEnt.GetXDataForApplication("HyDrawBalloon")
                                    If resBufferBalloon IsNot Nothing Then
                                        Dim strEnvHandle As String = oSymProp.GetEntityHandleFromBalloon(oTemEnt)
                                        ' Only balloons whose stored entity handle equals the old
                                        ' SymbolID belong to this owner.
                                        If olds = strEnvHandle Then
                                            ' Tag and BalloonType must be read before the xdata is
                                            ' cleared below; after that they cannot be recovered.
                                            ' A missing BalloonType element throws and aborts the
                                            ' whole transaction.
                                            Dim oldStr As String = GetStrFromBuffer(resBufferBalloon)
                                            Dim oldinfoDoc As XDocument = XDocument.Parse(oldStr)
                                            Dim newStringTagNo As String = oldinfoDoc.Descendants("Tag").ElementAtOrDefault(0).Value
                                            Dim sTagBalloonType As XElement = oldinfoDoc.Descendants("BalloonType").ElementAtOrDefault(0)
                                            Dim tagBalloonType As EnumBalloonType = sTagBalloonType.Value
                                            oTemEnt.UpgradeOpen()
                                            ' Assigning a buffer that holds only the application
                                            ' name removes that application's existing xdata, so
                                            ' UpdateHandleForBalloon writes a fresh record holding
                                            ' the new owner handle plus the saved type and tag.
                                            oTemEnt.XData = New ResultBuffer(New TypedValue(1001, "HyDrawBalloon"))
                                            resBufferBalloon.Dispose()
                                            oSymProp.UpdateHandleForBalloon(oTemEnt, oEnt.Handle, tagBalloonType, newStringTagNo)
                                            oTemEnt.DowngradeOpen()
                                        End If
                                    Else
                                        ' Non-balloon children are re-linked only when the owner
                                        ' is an envelope; for other valid symbols only balloons
                                        ' are updated.
                                        If oSymProp.IsEnvelope(oEnt) = True Then
                                            If TypeOf oTemEnt Is DBText Then
                                                Dim olddisTxt As DBText = oTemEnt
                                                ' This resolves the envelope again from its handle,
                                                ' which gives the same object as oEnt.
                                                Dim envId As ObjectId = oDocument.Database.GetObjectId(0, envhandleInternal, 0)
                                                Dim acEnv As Entity = CType(acTrans.GetObject(envId, OpenMode.ForRead), Entity)
                                                ' The envelope's VESTHyDrawEnv XML has a DisplayText
                                                ' element whose attribute names are the internal
                                                ' names of its display texts.
                                                Dim envbuff As ResultBuffer = acEnv.GetXDataForApplication("VESTHyDrawEnv")
                                                Dim strDispTextInternalName As String = String.Empty
                                                If envbuff IsNot Nothing Then
                                                    Dim stroldEnvHandle As String = oSymProp.GetEnvHandleOfDisplayText(olddisTxt)
                                                    ' The text still stores the old envelope ID, so a
                                                    ' match means it belongs to this envelope.
                                                    If olds = stroldEnvHandle Then
                                                        Dim oldEnvStr As String = GetStrFromBuffer(envbuff)
                                                        Dim oldEnvinfoDoc As XDocument = XDocument.Parse(oldEnvStr)
                                                        Dim eleDisText As XElement = oldEnvinfoDoc.Descendants("DisplayText").ElementAtOrDefault(0)
                                                        ' A missing DisplayText element gives Nothing here,
                                                        ' which throws and rolls back the whole transaction.
                                                        For Each attrib In eleDisText.Attributes
                                                            Dim disTextName As String = attrib.Name.ToString()
                                                            ' The internal name is kept outside the loop because
                                                            ' it is reused when the text's own xdata is
                                                            ' rewritten further down.
                                                            strDispTextInternalName = oSymProp.ReturnDbTextInternalName(olddisTxt)

                                                            If strDispTextInternalName = disTextName Then
                                                                ' The envelope is handled as a Polyline here; an
                                                                ' envelope of any other type would throw and abort
                                                                ' everything.
                                                                Dim enviewverldwg As Polyline = acEnv
                                                                ' Records the text's new handle under its
                                                                ' internal-name attribute, so the envelope points at
                                                                ' the exploded copy.
                                                                oSymProp.AddEnvelopeDisplayTextHandle(enviewverldwg, disTextName, olddisTxt.Handle.Value)
                                                                Exit For
                                                            End If
                                                        Next
                                                    End If
                                                End If

                                                Dim envTextBuff As ResultBuffer = oTemEnt.GetXDataForApplication("HyDrawEnvText")

                                                If envTextBuff IsNot Nothing Then
                                                    ' This reads the same old envelope ID as above, and
                                                    ' it must happen before the xdata is cleared on the
                                                    ' next lines.
                                                    Dim strEleDispTxtHandle As String = oSymProp.GetEnvHandleOfDisplayText(olddisTxt)
                                                    If olds = strEleDispTxtHandle Then
                                                        oTemEnt.UpgradeOpen()
                                                        oTemEnt.XData = New ResultBuffer(New TypedValue(1001, "HyDrawEnvText"))
                                                        envTextBuff.Dispose()
                                                        ' The envelope handle is written as the decimal
                                                        ' string of Handle.Value; for example, a value of
                                                        ' 1234 is stored as "1234". The internal name passed
                                                        ' here is filled only when the envelope-side match
                                                        ' above succeeded.
                                                        oSymProp.AddEnvXdataToDisplayText(oDocument, acTrans, olddisTxt, envhandleInternal.Value.ToString(), strDispTextInternalName)
                                                        oTemEnt.DowngradeOpen()
                                                    End If
                                                End If
                                            ElseIf TypeOf oTemEnt Is BlockReference Then
                                                If oSymProp.IsPortSymbol(oTemEnt) Then
                                                    ' EnvelopeData on a port holds the owning envelope
                                                    ' ID as a string (1000), a reset-port number as a
                                                    ' real (1040) and a scupper flag as a distance
                                                    ' (1041).
                                                    Dim resBuff As ResultBuffer = oTemEnt.GetXDataForApplication("EnvelopeData")
                                                    If resBuff IsNot Nothing Then
                                                        Dim ChildEID As String
                                                        Dim ResetPort As Integer
                                                        Dim ScupperChecked As Boolean
                                                        Dim setPortElement As ResultBufferEnumerator = resBuff.GetEnumerator()
                                                        While setPortElement.MoveNext()
                                                            Dim element As TypedValue = setPortElement.Current
                                                            If element.TypeCode = CInt(1000) Then
                                                                ChildEID = element.Value.ToString
                                                            ElseIf element.TypeCode = CInt(1040) Then
                                                                ' CInt rounds the stored real, so 1.0 becomes 1.
                                                                ResetPort = CInt(element.Value)
                                                            ElseIf element.TypeCode = CInt(1041) Then
                                                                ' CBool turns any non-zero value into True.
                                                                ScupperChecked = CBool(element.Value)
                                                            End If
                                                        End While
                                                        ' Only ports tied to the old envelope ID are
                                                        ' rewritten; their reset and scupper values are
                                                        ' carried over unchanged, with the new envelope
                                                        ' handle.
                                                        If olds = ChildEID Then
                                                            oTemEnt.UpgradeOpen()
                                                            oTemEnt.XData = New ResultBuffer(New TypedValue(1001, "EnvelopeData"))
                                                            resBuff.Dispose()
                                                            oSymProp.UpdatePortXDatawithEnvHandle(oTemEnt, oEnt.Handle, ResetPort, ScupperChecked)
                                                            oTemEnt.DowngradeOpen()
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                Next
                            End If
                        Else
                            ' Owners that are not valid symbols but are connectors take this path,
                            ' which re-links the connector's text labels.
                            If oSymProp.IsHyDrawConnector(oEnt) Then
                                Dim strOldCompID As String = String.Empty
                                ' The same SymbolID extraction as above yields the connector's
                                ' pre-explode ID.
                                Dim resBufferOldEnv As ResultBuffer = oEnt.GetXDataForApplication("ComponentHandleStr")
                                If resBufferOldEnv IsNot Nothing Then
                                    Dim oldTextColl As New ObjectIdCollection
                                    Dim setElement As ResultBufferEnumerator = resBufferOldEnv.GetEnumerator()
                                    While setElement.MoveNext()
                                        Dim element As TypedValue = setElement.Current
                                        Try
                                            If element.TypeCode = CInt(1004) Then
                                                Dim str As String = ByteArrayToStr(element.Value)
                                                Dim doc As XDocument = XDocument.Parse(str)
                                                strOldCompID = doc.Descendants("SymbolID").ElementAtOrDefault(0).Value
                                                Exit While
                                            End If
                                        Catch ex As System.Exception

                                        End Try
                                    End While

                                    ' Every MText in the exploded set is gathered, not only this
                                    ' connector's; the per-text handle comparison below selects
                                    ' the right ones.
                                    For Each oTempObjId In NewEntitiesIDColl
                                        Dim oTempEnt As Entity = CType(acTrans.GetObject(oTempObjId, OpenMode.ForRead), Entity)
                                        If TypeOf oTempEnt Is MText = True Then
                                            oldTextColl.Add(oTempEnt.ObjectId)
                                        End If
                                    Next
                                    If oldTextColl.Count > 0 Then
                                        ' The first pass pairs labels while their HyDrawConText
                                        ' data is still untouched, because pairing compares that
                                        ' data.
                                        ProcessOtherSideDisplayText(oldTextColl, acTrans, True)
                                        For Each oDispObjId In oldTextColl
                                            Dim oDispText As MText = CType(acTrans.GetObject(oDispObjId, OpenMode.ForRead), MText)

                                            ' Only primary labels, those carrying
                                            ' HyDrawConTextVisible, are re-linked here; their
                                            ' partners receive the result in the second pass.
                                            If IsOtherSideDispText(oDispText) = False Then
                                                ' This resolves the connector again from its own
                                                ' handle, which gives the same object as oEnt.
                                                Dim hyndId As ObjectId = oDocument.Database.GetObjectId(0, oEnt.Handle, 0)
                                                Dim acEnts As Entity = CType(acTrans.GetObject(hyndId, OpenMode.ForRead), Entity)
                                                Dim verBuff As ResultBuffer = acEnts.GetXDataForApplication("VESTHyDraw")
                                                Dim NewText As String = String.Empty
                                                If verBuff IsNot Nothing Then
                                                    Dim strSymID As String = oConProp.GetLineHandleOfDispText(oDispText)
                                                    If strOldCompID = strSymID Then
                                                        ' The connector is handled as a Polyline so that its
                                                        ' label handle list can be updated.
                                                        Dim env As Polyline = oEnt

                                                        ' The label's new handle is stored on the connector
                                                        ' as a decimal string of Handle.Value.
                                                        oConProp.AddDisplayTextHandleinConLine(env, oDispText.Handle.Value.ToString)
                                                    End If
                                                End If

                                                Dim TextBuff As ResultBuffer = oDispText.GetXDataForApplication("HyDrawConText")
                                                If TextBuff IsNot Nothing Then
                                                    ' The old line ID must be read from the label before
                                                    ' its HyDrawConText data is cleared on the following
                                                    ' lines.
                                                    Dim strSymID As String = oConProp.GetLineHandleOfDispText(oDispText)
                                                    If strOldCompID = strSymID Then
                                                        If Not oDispText.IsWriteEnabled Then oDispText.UpgradeOpen()
                                                        oDispText.XData = New ResultBuffer(New TypedValue(1001, "HyDrawConText"))

                                                        TextBuff.Dispose()
                                                        ' Writes new HyDrawConText data linking the label to
                                                        ' the connector entity.
                                                        oConProp.AddConXdataToDisplayText(acTrans, oDispText, acEnts)
                                                        oDispText.DowngradeOpen()
                                                    End If
                                                End If
                                            End If

                                        Next
                                        ' The second pass copies the rewritten data from each
                                        ' primary label to its partner and brings the labels to
                                        ' the top of the draw order.
                                        ProcessOtherSideDisplayText(oldTextColl, acTrans, False)
                                    End If
                                End If
                            End If
                        End If
                    End If
                Next
                ' This single commit makes every change visible at once.
                acTrans.Commit()
                oSymProp = Nothing
            Catch ex As System.Exception
                ' Any failure discards every change made in this call.
                acTrans.Abort()
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' Pairs connector labels in two phases around the re-linking done by the caller. Both phases
    ''' compare every unordered pair (i, j) with j greater than i. Any exception ends the remaining
    ''' pairs and is passed on to the caller.
    ''' </summary>
    Private Sub ProcessOtherSideDisplayText(ByVal TempObjIDCol As ObjectIdCollection, ByVal acTrans As Transaction, ByVal BeforeProcessing As Boolean)
        Try
            If BeforeProcessing = True Then
                For i As Integer = 0 To TempObjIDCol.Count - 1
                    For j As Integer = i + 1 To TempObjIDCol.Count - 1
                        Dim oText As MText = CType(acTrans.GetObject(TempObjIDCol.Item(i), OpenMode.ForRead), MText)
                        Dim ctxText As MText = CType(acTrans.GetObject(TempObjIDCol.Item(j), OpenMode.ForRead), MText)

                        ' Two labels with equal HyDrawConText data are treated as the two sides of
                        ' one connector. Each is given the other's handle under OtherDisplayText,
                        ' so the pairing survives once HyDrawConText on one of them is rewritten.
                        If oText.GetXDataForApplication("HyDrawConText") IsNot Nothing AndAlso oText.GetXDataForApplication("HyDrawConText") = ctxText.GetXDataForApplication("HyDrawConText") Then

                            ' After this call the text is left open for write.
                            UpdateXdataForOtherDisplayText(oDocument, acTrans, oText, ctxText.Handle.Value.ToString)
                            UpdateXdataForOtherDisplayText(oDocument, acTrans, ctxText, oText.Handle.Value.ToString)
                        End If
                    Next
                Next
            Else

                For i As Integer = 0 To TempObjIDCol.Count - 1
                    For j As Integer = i + 1 To TempObjIDCol.Count - 1
                        Dim oText As MText = CType(acTrans.GetObject(TempObjIDCol.Item(i), OpenMode.ForRead), MText)
                        Dim ctxText As MText = CType(acTrans.GetObject(TempObjIDCol.Item(j), OpenMode.ForRead), MText)

                        ' Only the i-to-j direction is checked; the first pass wrote the link both
                        ' ways, so this is enough to find each pair.
                        If GetOtherDisplayTextHandle(oText).Equals(ctxText.Handle.Value.ToString) Then
                            ' The label without HyDrawConTextVisible is the other side; it
                            ' receives the already rewritten data from its partner.
                            If IsOtherSideDispText(oText) = True Then
                                If Not oText.IsWriteEnabled Then oText.UpgradeOpen()
                                ' The copied buffer starts with the application name, so assigning
                                ' it replaces only that application's xdata on the other-side
                                ' label.
                                oText.XData = ctxText.GetXDataForApplication("HyDrawConText")
                                oText.DowngradeOpen()
                            Else
                                If Not ctxText.IsWriteEnabled Then ctxText.UpgradeOpen()
                                ctxText.XData = oText.GetXDataForApplication("HyDrawConText")
                                ctxText.DowngradeOpen()
                            End If
                        End If
                        ' This runs for every pair, so each label is moved several times. With
                        ' labels A, B and C the moves go A, B, A, C, B, C, which leaves C on top,
                        ' then B, then A. With a single label the inner loop never runs and
                        ' nothing moves.
                        ChangeDrawOrderForMasking(acTrans, oText)
                        ChangeDrawOrderForMasking(acTrans, ctxText)
                    Next
                Next
            End If
        Catch ex As System.Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Returns the partner label's handle string stored by UpdateXdataForOtherDisplayText, or
    ''' String.Empty when the text has no OtherDisplayText data or reading it fails.
    ''' </summary>
    Public Function GetOtherDisplayTextHandle(ByVal DisplayText As MText) As String
        Try
            Dim resBufferOther As ResultBuffer = DisplayText.GetXDataForApplication("OtherDisplayText")
            If resBufferOther IsNot Nothing Then
                ' Index 0 is the application-name record, so index 1 is the handle string.
                Return resBufferOther.AsArray(1).Value

            End If
        Catch ex As System.Exception
        End Try
        Return String.Empty
    End Function

    ''' <summary>
    ''' Stores one partner handle on a text under the OtherDisplayText application, registering that
    ''' application name first if the drawing lacks it. Errors are swallowed, so a failed write
    ''' leaves the text unpaired without notice.
    ''' </summary>
    Public Sub UpdateXdataForOtherDisplayText(ByVal acDocument As Document, ByVal acTrans As Transaction, ByVal TextEnt As MText, ByVal DisplayTextHandleValue As String)
        Try
            Dim acRegAppTbl As RegAppTable
            ' The application table is opened for write only to add the name if needed, and it is
            ' downgraded right after.
            acRegAppTbl = acTrans.GetObject(acDocument.Database.RegAppTableId, OpenMode.ForWrite)
            If acRegAppTbl.Has("OtherDisplayText") = False Then
                Dim acRegAppTblRec As New RegAppTableRecord
                acRegAppTblRec.Name = "OtherDisplayText"
                acRegAppTbl.Add(acRegAppTblRec)
                ' The new record must be handed to the transaction, or it would not be committed
                ' together with the rest.
                acTrans.AddNewlyCreatedDBObject(acRegAppTblRec, True)
            End If
            acRegAppTbl.DowngradeOpen()

            ' Define the Xdata to be added
            Dim resbuff As ResultBuffer
            resbuff = New ResultBuffer
            resbuff.Add(New TypedValue(CInt(DxfCode.ExtendedDataRegAppName), "OtherDisplayText"))
            resbuff.Add(New TypedValue(CInt(DxfCode.ExtendedDataAsciiString), DisplayTextHandleValue))
            ' The text is upgraded only when needed, because upgrading an object that is already
            ' open for write would throw.
            If Not TextEnt.IsWriteEnabled Then
                TextEnt.UpgradeOpen()
            End If
            TextEnt.XData = resbuff

        Catch ex As System.Exception

        End Try
    End Sub

    ''' <summary>
    ''' Returns True when the HyDrawConTextVisible data is absent; that is how the hidden,
    ''' other-side label of a pair is recognised.
    ''' </summary>
    Private Function IsOtherSideDispText(ByVal oText As MText) As Boolean
        Dim tokenBuff As ResultBuffer = oText.GetXDataForApplication("HyDrawConTextVisible")
        If tokenBuff Is Nothing Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Moves the text to the top of the draw order of the block that owns it, so a masked label is
    ''' drawn over the connector line. Any failure, such as a cast that returns Nothing, is
    ''' swallowed and leaves the order unchanged.
    ''' </summary>
    Private Sub ChangeDrawOrderForMasking(ByVal tr As Transaction, ByVal oText As MText)
        Try
            Dim oBtr As BlockTableRecord = TryCast(tr.GetObject(oText.BlockId, OpenMode.ForRead), BlockTableRecord)
            Dim oDot As DrawOrderTable = TryCast(tr.GetObject(oBtr.DrawOrderTableId, OpenMode.ForWrite), DrawOrderTable)
            Dim myIds As New ObjectIdCollection
            myIds.Add(oText.ObjectId)
            oDot.MoveToTop(myIds)
        Catch ex As System.Exception

        End Try
    End Sub
End Class

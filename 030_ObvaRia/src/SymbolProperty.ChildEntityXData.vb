Imports System.IO.IsolatedStorage
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime
Imports HyDrawCAD2024_Utility.Settings
Imports HyDrawCAD_CommonFunction
Imports HyDrawCAD_Connections
Imports HyDrawCAD_DesignNote
Imports ObvaRia.PostInsertMessage
Imports ObvaRia.SymbolProperty
Imports HyDrawCAD_ObjectsManager
Imports HyDrawSystem
Imports HyDrawSystem.SystemClass
Imports VestLocalization.ResourcesList
Imports CalvaTec.EnterpriseSetting

Partial Public Class SymbolProperty

    ''' <summary>
    ''' Sorts the entities yielded by the enumerator into three caller-owned collections: texts
    ''' (MText or DBText), port-symbol block references, and balloon polylines. Each entry's key
    ''' and value are both the handle value, so an entity met twice would make Collection.Add
    ''' throw on the duplicate key. The collections are later passed unchanged to
    ''' UpdateXdataforEachChildEntity.
    ''' </summary>
    Private Sub GetBalloonTextCollectionInsideSubSystem(ByVal acTrans As Transaction, ByVal BalloonEnumerator As BlockTableRecordEnumerator, ByRef TextColl As Collection, ByRef BalloonColl As Collection, ByRef EnvPortColl As Collection)
        While BalloonEnumerator.MoveNext()
            Dim oTemp As Entity = acTrans.GetObject(BalloonEnumerator.Current, OpenMode.ForRead)
            If TypeOf oTemp Is MText Or TypeOf oTemp Is DBText Then
                ' The Long handle value is stored as item and key; consumers read the items
                ' back as String and convert them with CLng to rebuild a Handle.
                TextColl.Add(oTemp.Handle.Value, oTemp.Handle.Value)
            ElseIf TypeOf oTemp Is BlockReference AndAlso IsPortSymbol(oTemp) Then
                EnvPortColl.Add(oTemp.Handle.Value, oTemp.Handle.Value)
            ElseIf TypeOf oTemp Is Polyline2d Then
                ' A Polyline2d without balloon extended data is ignored, so ordinary polylines
                ' never reach the balloon collection.
                Dim BalloonXdataBuffer As ResultBuffer = oTemp.GetXDataForApplication(BalloonXdataAppName)
                If BalloonXdataBuffer IsNot Nothing Then
                    BalloonColl.Add(oTemp.Handle.Value, oTemp.Handle.Value)
                End If
            End If
        End While
    End Sub

    ''' <summary>
    ''' Relinks the collected children of a copied symbol from the original parent
    ''' (oEntOrigHandle) to acEntity, the new parent. Balloons are always processed; then either
    ''' envelope texts and ports or connector display texts are handled, depending on what
    ''' acEntity is. Only children whose stored parent handle equals oEntOrigHandle are
    ''' rewritten, so children that belong to other objects in the same collections stay
    ''' untouched.
    ''' </summary>
    Public Sub UpdateXdataforEachChildEntity(ByVal acTrans As Transaction, ByVal acEntity As Entity, ByVal oEntOrigHandle As String, ByVal TextColl As Collection, ByVal BalloonColl As Collection, ByVal EnvPortColl As Collection, Optional ByRef oConProp As ConnectionProperties = Nothing)
        ' Each item is a handle value stored by GetBalloonTextCollectionInsideSubSystem,
        ' turned back into an ObjectId through the database before opening.
        For Each strHandle As String In BalloonColl
            Dim oHandle As New Handle(CLng(strHandle))
            Dim oObjId As ObjectId = oDocument.Database.GetObjectId(False, oHandle, 0)
            Dim objEnt As Entity = acTrans.GetObject(oObjId, OpenMode.ForRead)
            Dim xdataBuffer As ResultBuffer = objEnt.GetXDataForApplication(BalloonXdataAppName)
            If xdataBuffer IsNot Nothing Then
                Dim oOrigHandle As String = GetEntityHandleFromBalloon(objEnt)
                ' Example: with oEntOrigHandle "2A3", a balloon whose data reports "2A3" is
                ' repointed at acEntity's handle, while one reporting "2B0" is skipped.
                If oEntOrigHandle = oOrigHandle Then
                    Dim strData As String = GetStrFromBuffer(xdataBuffer)
                    Dim xmlDoc As XDocument = XDocument.Parse(strData)
                    Dim strTag As String = xmlDoc.Descendants("Tag").ElementAtOrDefault(0).Value
                    Dim xBalloonTypeElement As XElement = xmlDoc.Descendants("BalloonType").ElementAtOrDefault(0)
                    ' The Tag and BalloonType values are read before the old data is cleared,
                    ' because UpdateHandleForBalloon needs them to rebuild the balloon's data.
                    Dim EnumBalloonType As HyDrawCAD2024_Utility.Settings.EnumBalloonType = CInt(xBalloonTypeElement.Value)
                    objEnt.UpgradeOpen()
                    ' Assigning a buffer that holds only the application name removes the
                    ' existing extended data of that application and leaves other
                    ' applications' data in place.
                    objEnt.XData = New ResultBuffer(New TypedValue(1001, BalloonXdataAppName))
                    xdataBuffer.Dispose()
                    UpdateHandleForBalloon(objEnt, acEntity.Handle, EnumBalloonType, strTag)
                    objEnt.DowngradeOpen()
                End If
            End If
        Next

        ' Envelope branch: display texts and envelope ports are both relinked to the new
        ' envelope handle.
        If IsEnvelope(acEntity) Then
            For Each strHandle As String In TextColl
                Dim oHandle As New Handle(CLng(strHandle))
                Dim oObjId As ObjectId = oDocument.Database.GetObjectId(False, oHandle, 0)
                Dim objEnt As Entity = acTrans.GetObject(oObjId, OpenMode.ForRead)

                If TypeOf objEnt Is DBText Then
                    Dim oDBText As DBText = objEnt

                    ' Read per text from the new envelope; when the envelope has no
                    ' VESTHyDrawEnv data, the internal name stays empty and is passed empty at
                    ' the later rewrite.
                    Dim EnvXdataBuffer As ResultBuffer = acEntity.GetXDataForApplication("VESTHyDrawEnv")
                    Dim strInternalTextName As String = String.Empty
                    If EnvXdataBuffer IsNot Nothing Then
                        Dim oOrigHandle As String = GetEnvHandleOfDisplayText(oDBText)
                        If oEntOrigHandle = oOrigHandle Then
                            Dim strEnvData As String = GetStrFromBuffer(EnvXdataBuffer)
                            Dim xmlEnvDoc As XDocument = XDocument.Parse(strEnvData)
                            ' Every attribute of the first DisplayText element is compared by
                            ' name with the text's internal name; on the first match the new
                            ' envelope records this text's handle under that name.
                            Dim xEnvElement As XElement = xmlEnvDoc.Descendants(strDisplayText).ElementAtOrDefault(0)

                            For Each xAttr As XAttribute In xEnvElement.Attributes()
                                Dim strName As String = xAttr.Name.ToString
                                strInternalTextName = ReturnDbTextInternalName(oDBText)
                                If strInternalTextName = strName Then
                                    AddEnvelopeDisplayTextHandle(acEntity, strName, oDBText.Handle.Value)
                                    Exit For
                                End If
                            Next
                        End If
                    End If


                    ' Second step for the same text: its own link data is replaced so that it
                    ' points back at the new envelope, using the internal name found above.
                    Dim oEnvEntXdataBuffer As ResultBuffer = oDBText.GetXDataForApplication(DisplayTextAppName)
                    If oEnvEntXdataBuffer IsNot Nothing Then
                        Dim oEnvHandle As String = GetEnvHandleOfDisplayText(oDBText)
                        If oEntOrigHandle = oEnvHandle Then
                            oDBText.UpgradeOpen()
                            oDBText.XData = New ResultBuffer(New TypedValue(1001, DisplayTextAppName))
                            oEnvEntXdataBuffer.Dispose()
                            ' The new envelope handle is passed as its string form of the
                            ' handle value, together with the internal name used as the text's
                            ' key.
                            AddEnvXdataToDisplayText(acDocument, acTrans, oDBText, acEntity.Handle.Value.ToString, strInternalTextName)
                            oDBText.DowngradeOpen()
                        End If
                    End If
                End If
            Next

            ' Port symbols carry an envelope handle, port number and moving flag; only ports
            ' whose handle matches the original envelope are moved to the new one.
            For Each strHandle As String In EnvPortColl
                Dim oHandle As New Handle(CLng(strHandle))
                Dim oObjId As ObjectId = oDocument.Database.GetObjectId(False, oHandle, 0)
                Dim objEnt As BlockReference = acTrans.GetObject(oObjId, OpenMode.ForRead)
                Dim oEnvpXdataBuffer As ResultBuffer = objEnt.GetXDataForApplication("EnvelopeData")
                If oEnvpXdataBuffer IsNot Nothing Then
                    Dim TempEnvHandle As String
                    Dim TempPortNumber As Integer
                    Dim TempAllowMoving As Boolean
                    ' The fields are picked by extended data type code: 1000 (ASCII string)
                    ' holds the envelope handle, 1040 (real) the port number, 1041 (distance)
                    ' the moving flag. If a code repeats, the last value wins.
                    For Each oTempTypedValue As TypedValue In oEnvpXdataBuffer
                        If oTempTypedValue.TypeCode = 1000 Then
                            TempEnvHandle = oTempTypedValue.Value.ToString
                        ElseIf oTempTypedValue.TypeCode = 1040 Then
                            TempPortNumber = CInt(oTempTypedValue.Value)
                        ElseIf oTempTypedValue.TypeCode = 1041 Then
                            TempAllowMoving = CBool(oTempTypedValue.Value)
                        End If
                    Next


                    ' The port number and flag read above are written back unchanged; only the
                    ' envelope handle changes.
                    If oEntOrigHandle = TempEnvHandle Then
                        objEnt.UpgradeOpen()
                        objEnt.XData = New ResultBuffer(New TypedValue(1001, "EnvelopeData"))
                        oEnvpXdataBuffer.Dispose()
                        UpdatePortXDatawithEnvHandle(objEnt, acEntity.Handle, TempPortNumber, TempAllowMoving)
                        objEnt.DowngradeOpen()
                    End If
                End If
            Next

        ElseIf IsHyDrawConnector(acEntity) Then

            ' Connector branch: the symbol ID is taken from the connector's ComponentHandleStr
            ' data and compared with the line handle stored on each display text.
            Dim strConSymId As String = String.Empty
            Dim oConLineXdataBuffer As ResultBuffer = acEntity.GetXDataForApplication("ComponentHandleStr")
            If oConLineXdataBuffer IsNot Nothing Then
                ' oConProp is ByRef, so an instance created here is handed back to the caller
                ' for reuse on later calls.
                If oConProp Is Nothing Then
                    oConProp = New ConnectionProperties(oDocument)
                End If

                Dim oObjIdCol As New ObjectIdCollection
                Dim oMastingObjIdCol As New ObjectIdCollection

                Dim xTypedValue As TypedValue
                ' The first 1004 (binary chunk) value is decoded to an XML string and its
                ' SymbolID read; a value that fails to parse is skipped and the search
                ' continues with the next value.
                Dim oEnum As ResultBufferEnumerator = oConLineXdataBuffer.GetEnumerator()
                While oEnum.MoveNext()
                    xTypedValue = oEnum.Current
                    Try
                        If xTypedValue.TypeCode = 1004 Then
                            Dim oXmlString As String = ByteArrayToStr(xTypedValue.Value)
                            Dim xmlDoc As XDocument = XDocument.Parse(oXmlString)
                            strConSymId = xmlDoc.Descendants("SymbolID").ElementAtOrDefault(0).Value
                            Exit While
                        End If
                    Catch ex As Exception
                    End Try
                End While

                ' Only MText items are used for connection labels; DBText items in TextColl
                ' are ignored in this branch.
                For Each strHandle As String In TextColl
                    Dim oHandle As New Handle(CLng(strHandle))
                    Dim oObjId As ObjectId = oDocument.Database.GetObjectId(False, oHandle, 0)
                    Dim objEnt As Entity = acTrans.GetObject(oObjId, OpenMode.ForRead)
                    If TypeOf objEnt Is MText Then
                        oObjIdCol.Add(objEnt.ObjectId)
                    End If
                Next
                If oObjIdCol.Count > 0 Then
                    ' Pairing must run before relinking: it links every two texts whose
                    ' HyDrawConText data compare equal through OtherDisplayText data, which is
                    ' still possible only while both ends hold the old, identical data.
                    ProcessOtherSideDisplayText(oObjIdCol, acTrans, True)

                    For Each oTempObjectId As ObjectId In oObjIdCol
                        Dim oTempText As MText = acTrans.GetObject(oTempObjectId, OpenMode.ForRead)
                        ' IsOtherSideDispText returns False when the text has
                        ' HyDrawConTextVisible data, so only those texts are relinked here;
                        ' their partners receive a copy in the after-processing pass.
                        Dim blnTextVisible As Boolean = IsOtherSideDispText(oTempText)
                        If blnTextVisible = False Then
                            ' This reopens acEntity itself through its own handle, so the
                            ' VESTHyDraw check and the later AddConXdataToDisplayText use the
                            ' connector line.
                            Dim oTextId As ObjectId = oDocument.Database.GetObjectId(False, acEntity.Handle, 0)
                            Dim oTempEntity As Entity = acTrans.GetObject(oTextId, OpenMode.ForRead)
                            Dim xdataBuffer As ResultBuffer = oTempEntity.GetXDataForApplication("VESTHyDraw")
                            Dim strOtherDisplayText As String = String.Empty
                            If xdataBuffer IsNot Nothing Then
                                Dim oLineHandle As String = oConProp.GetLineHandleOfDispText(oTempText)
                                ' The connector records the display text's handle only when
                                ' the text's stored line handle equals the symbol ID read from
                                ' the connector.
                                If strConSymId = oLineHandle Then
                                    oConProp.AddDisplayTextHandleinConLine(acEntity, oTempText.Handle.Value.ToString)
                                End If
                            End If


                            Dim oEnvEntXdataBuffer As ResultBuffer = oTempText.GetXDataForApplication("HyDrawConText")
                            If oEnvEntXdataBuffer IsNot Nothing Then
                                Dim oLineHandle As String = oConProp.GetLineHandleOfDispText(oTempText)
                                If strConSymId = oLineHandle Then
                                    If oTempText.IsWriteEnabled = False Then
                                        oTempText.UpgradeOpen()
                                    End If
                                    ' Clears the old HyDrawConText data before the connection
                                    ' data of the new line is written onto the text.
                                    oTempText.XData = New ResultBuffer(New TypedValue(1001, "HyDrawConText"))
                                    oEnvEntXdataBuffer.Dispose()
                                    oConProp.AddConXdataToDisplayText(acTrans, oTempText, oTempEntity)
                                    oTempText.DowngradeOpen()
                                End If
                            End If
                        End If
                    Next

                    ' Second pass: copies the refreshed HyDrawConText data to each partner
                    ' text and raises the texts in draw order.
                    ProcessOtherSideDisplayText(oObjIdCol, acTrans, False)
                End If

            End If

        End If

    End Sub


    ''' <summary>
    ''' Runs in two modes over every unordered pair of texts (i before j). With BeforeProcessing
    ''' True it cross-links pairs by writing each one's handle into the other; otherwise it
    ''' spreads the relinked data along those links. With fewer than two texts the inner loop
    ''' never runs, so nothing is linked or reordered. Any exception ends the pass silently.
    ''' </summary>
    Private Sub ProcessOtherSideDisplayText(ByVal TempObjIDCol As ObjectIdCollection, ByVal acTrans As Transaction, ByVal BeforeProcessing As Boolean)
        Try
            If BeforeProcessing = True Then
                'Before Processing
                For i As Integer = 0 To TempObjIDCol.Count - 1
                    For j As Integer = i + 1 To TempObjIDCol.Count - 1
                        Dim oText1 As MText = CType(acTrans.GetObject(TempObjIDCol.Item(i), OpenMode.ForRead), MText)
                        Dim oText2 As MText = CType(acTrans.GetObject(TempObjIDCol.Item(j), OpenMode.ForRead), MText)
                        ' Two texts are treated as the two ends of one connection when their
                        ' HyDrawConText buffers compare equal.
                        If oText1.GetXDataForApplication("HyDrawConText") IsNot Nothing AndAlso oText1.GetXDataForApplication("HyDrawConText") = oText2.GetXDataForApplication("HyDrawConText") Then
                            ' Written in both directions, so either text of a pair can find
                            ' its partner through GetOtherDisplayTextHandle.
                            UpdateXdataForOtherDisplayText(oDocument, acTrans, oText1, oText2.Handle.Value.ToString)
                            UpdateXdataForOtherDisplayText(oDocument, acTrans, oText2, oText1.Handle.Value.ToString)
                        End If
                    Next
                Next
            Else
                'AfterProcessing

                For i As Integer = 0 To TempObjIDCol.Count - 1
                    For j As Integer = i + 1 To TempObjIDCol.Count - 1

                        Dim oText1 As MText = CType(acTrans.GetObject(TempObjIDCol.Item(i), OpenMode.ForRead), MText)
                        Dim oText2 As MText = CType(acTrans.GetObject(TempObjIDCol.Item(j), OpenMode.ForRead), MText)
                        ' The copy runs from whichever text of the pair has
                        ' HyDrawConTextVisible data, the one relinked in the main loop, to the
                        ' one without it.
                        If GetOtherDisplayTextHandle(oText1).Equals(oText2.Handle.Value.ToString) Then
                            'Copy ConXdata between Display Text 1 and 2
                            If IsOtherSideDispText(oText1) Then
                                oText1.UpgradeOpen()
                                oText1.XData = oText2.GetXDataForApplication("HyDrawConText")
                                oText1.DowngradeOpen()
                            Else
                                oText2.UpgradeOpen()
                                oText2.XData = oText1.GetXDataForApplication("HyDrawConText")
                                oText2.DowngradeOpen()
                            End If
                        End If

                        ' Called for both texts of every pair, linked or not, so each text is
                        ' moved to the top of its owner's draw order and ends up above the
                        ' lines it labels.
                        ChangeDrawOrderForMasking(acTrans, oText1)
                        ChangeDrawOrderForMasking(acTrans, oText2)

                    Next
                Next
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Returns the partner handle stored by UpdateXdataForOtherDisplayText, or an empty string
    ''' when the text has no such data or reading fails.
    ''' </summary>
    Public Function GetOtherDisplayTextHandle(ByVal DisplayText As MText) As String
        Try
            Dim xdataBuffer As ResultBuffer = DisplayText.GetXDataForApplication("OtherDisplayText")
            If Not xdataBuffer Is Nothing Then
                Dim xdataArray() As TypedValue
                xdataArray = xdataBuffer.AsArray
                ' Index 0 is the application name entry; index 1 is the handle string written
                ' after it.
                Return (xdataArray(1).Value)
            End If
        Catch
        End Try
        Return String.Empty
    End Function

    ''' <summary>
    ''' Stores the handle of a text's partner under the OtherDisplayText application,
    ''' registering that name first if the drawing lacks it. Failures are swallowed, leaving the
    ''' text without the link.
    ''' </summary>
    Public Sub UpdateXdataForOtherDisplayText(ByVal acDocument As Document, ByVal acTrans As Transaction, ByVal TextEnt As MText, ByVal DisplayTextHandleValue As String)
        Try
            ' Extended data can only be attached under a registered application name, so the
            ' name is added to the table when it is missing.
            Dim oRegAppTable As RegAppTable = acTrans.GetObject(acDocument.Database.RegAppTableId, OpenMode.ForWrite)
            If Not oRegAppTable.Has("OtherDisplayText") Then
                Dim oRegAppTabRec As New RegAppTableRecord
                oRegAppTabRec.Name = "OtherDisplayText"
                oRegAppTable.Add(oRegAppTabRec)
                acTrans.AddNewlyCreatedDBObject(oRegAppTabRec, True)
            End If
            oRegAppTable.DowngradeOpen()

            Dim xdataBuffer As New ResultBuffer

            ' Type codes 1001 (application name) followed by 1000 (ASCII string) holding the
            ' partner's handle value.
            xdataBuffer.Add(New TypedValue(DxfCode.ExtendedDataRegAppName, "OtherDisplayText"))
            xdataBuffer.Add(New TypedValue(DxfCode.ExtendedDataAsciiString, DisplayTextHandleValue))

            ' The text may already be open for write from an earlier call in the same pass, so
            ' it is upgraded only when needed; it is left open for write afterwards.
            If TextEnt.IsWriteEnabled = False Then
                TextEnt.UpgradeOpen()
            End If
            TextEnt.XData = xdataBuffer
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Returns True when the text has no HyDrawConTextVisible data and False when it does.
    ''' </summary>
    Private Function IsOtherSideDispText(ByVal oText As MText) As Boolean
        Dim xdataBuffer As ResultBuffer = oText.GetXDataForApplication("HyDrawConTextVisible")
        If xdataBuffer Is Nothing Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Moves the text to the top of the draw order table of the block that owns it; any failure
    ''' leaves the order unchanged.
    ''' </summary>
    Private Sub ChangeDrawOrderForMasking(tr As Transaction, oText As MText)
        Try
            Dim ospace As BlockTableRecord = TryCast(tr.GetObject(oText.BlockId, OpenMode.ForRead), BlockTableRecord)
            ' The owner block's draw order table is opened for write through the transaction,
            ' so the change commits or rolls back with it.
            Dim drawOrdTab As DrawOrderTable = TryCast(tr.GetObject(ospace.DrawOrderTableId, OpenMode.ForWrite), DrawOrderTable)
            Dim idsAbove As New ObjectIdCollection()
            idsAbove.Add(oText.ObjectId)
            drawOrdTab.MoveToTop(idsAbove)

        Catch ex As Exception

        End Try
    End Sub


End Class

Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports TalvaBex
Imports HyDrawCAD_CommonFunction
Imports HyDraw_Settings


Partial Public Class HyDrawEventHandler
#Region "variable declaration"

#End Region

    ''' <summary>
    ''' Each entity gets its own Try block, so one failing object does not stop the rest. An
    ''' exception still skips every remaining step for that entity silently.
    ''' </summary>
    Private Sub CommandEndedNewSymbols(ByVal acTrans As Transaction, ByVal oCommandName As String)

#Region "Declaring Variables"

        ' Maps the connection handle found through a copied line's end-point jumping reference to
        ' the copied line's own handle.
        Dim Conhandle As New Dictionary(Of String, String) 'to store entityhandle and value
        ' Maps each copied jumping reference's handle to the connection handle read from its own
        ' xdata.
        Dim JumpingRefHandles As New Dictionary(Of String, String) 'to store entityhandle and value
        Dim CopiedConHandles As New Dictionary(Of String, String)
        Dim oHyDrawData As TalvaBex.HyDrawGenData = Nothing
        Dim oHyDrwDataIntrfc As ConnectionLineData = Nothing
        Dim objCommonFun As New CCommand
        Dim objJumpidManager As HyDrawCAD_JumpingReferance.ClsJumpingReferance

#End Region

        ' NewSymbols must be filled before this runs. Erased ids are skipped, because opening them
        ' would fail.
        For Each newAddedSymbol As ObjectId In NewSymbols
            If Not newAddedSymbol.IsErased Then
                Dim oEntity As Entity = acTrans.GetObject(newAddedSymbol, OpenMode.ForRead)
                Try
                    symbProp.CommandInProgress = oCommandName
                    ' Balloons are not kept on copy, paste or mirror; they are redrawn later for
                    ' each symbol by ReDrawSymbolsBalloons. The erased entity still goes through
                    ' the type checks below.
                    If (oCommandName.ToUpper.Equals("PASTECLIP") Or oCommandName.ToUpper.Equals("MIRROR") Or oCommandName.Equals("COPY")) Then
                        Dim xdataBalloon As ResultBuffer = oEntity.GetXDataForApplication("HyDrawBalloon")
                        If xdataBalloon IsNot Nothing Then
                            oEntity.UpgradeOpen()
                            oEntity.Erase()
                        End If
                    End If

                    ' Orifice handles are updated for every block reference before any symbol
                    ' check.
                    If TypeOf oEntity Is BlockReference Then
                        UpdateHandleofOrificeAndSymbolInCopy(acTrans, CType(oEntity, BlockReference))
                        Dim BlkRef As BlockReference = CType(oEntity, BlockReference)
                        Dim blockname As String = BlkRef.BlockName
                        If symbProp.IsHyDrawTerminator(BlkRef) Then
                            UpdateHandleofTerminatorAndSymbolInCopy(acTrans, CType(oEntity, BlockReference), objCommonFun)
                        End If
                        ' Terminators only get the handle update above. Every other valid symbol
                        ' is either a subsystem, which only has its balloon redrawn with the extra
                        ' flag, or an ordinary symbol, which first has its ports checked against
                        ' nearby lines.
                        If Not symbProp.IsHyDrawTerminator(BlkRef) And symbProp.IsValidSymbol(BlkRef) Then
                            'update connection near the symbol and move update points
                            If symbProp.IsValidSubSystem(BlkRef) Then
                                ' BlockName here is the name of the owning block, so only entities
                                ' in model space are redrawn; copies nested in block definitions
                                ' are left alone.
                                If oEntity.BlockName.ToLowerInvariant().Equals("*Model_Space".ToLowerInvariant()) Then
                                    symbProp.ReDrawSymbolsBalloons(acTrans, BlkRef, False, True)
                                End If
                            Else
                                CCommand.IsSymbolPortConnected(BlkRef.ObjectId, ConnectionLines, FreeCollinearPorts)
                                If FreeCollinearPorts.Count > 0 Then
                                    ' Only symbols that report free collinear ports have the lines
                                    ' next to them rebuilt.
                                    CCommand.UpdateConnectionNearSymbol(oDocument, BlkRef.ObjectId, ConnectionLines, FreeCollinearPorts, objsettingsutility)
                                End If
                                'redraw symbol balloon
                                If Not symbProp.IsHyDrawJumpingReference(oEntity) Then
                                    If oEntity.BlockName.ToLowerInvariant().Equals("*Model_Space".ToLowerInvariant()) Then
                                        symbProp.ReDrawSymbolsBalloons(acTrans, BlkRef, False, False)
                                    End If
                                End If
                            End If
                        End If
                        ' Envelope port data is recorded only when the command added more than
                        ' three objects and this one is a port symbol.
                        If NewSymbols.Count > 3 Then
                            If symbProp.IsPortSymbol(oEntity) Then
                                UpdateCopiedPortData(BlkRef, oDocument, acTrans)

                            End If
                        End If
                        CCommand.DeleteStackXData(oEntity)
                        ' A block with HyDrawDesignNotes xdata but no DesignNoteIconToEntity xdata
                        ' counts as a design note entity and is dropped from the copy. Any other
                        ' block has its note text saved again under its new ObjectId.
                        If IsDesignNoteEntity(BlkRef) Then
                            oEntity.UpgradeOpen()
                            oEntity.Erase()
                        Else
                            Dim strDesignNote As String = symbProp.ReadDesignNote(oEntity)
                            If Not strDesignNote = "" Then
                                symbProp.SaveDesignNote(oEntity.ObjectId, strDesignNote)
                            End If
                        End If
                        If oEntity.BlockName.ToLowerInvariant.Equals("*Model_Space".ToLowerInvariant) Then
                            If symbProp.IsHyDrawJumpingReference(oEntity) Then
                                ' Reads the seventh xdata item. Adding a handle that is already in
                                ' the map throws, and the Catch below swallows it.
                                Dim strConnhandle = GetConnectionHandleFromJumpingReference(oEntity)
                                JumpingRefHandles.Add(oEntity.Handle.Value, strConnhandle)
                                Dim br = CType(acTrans.GetObject(oEntity.ObjectId, OpenMode.ForRead), BlockReference)
                                Dim btr = CType(acTrans.GetObject(br.BlockTableRecord, OpenMode.ForRead), BlockTableRecord)
                                ' When the definition has references, it is cloned through Wblock
                                ' and Insert into a fresh definition with a unique GUID name. The
                                ' copy is then repointed to it, so it no longer shares a block
                                ' definition with the source jumping reference.
                                If btr.GetBlockReferenceIds(True, False).Count > 0 Then
                                    Dim MyDB = oDocument.Database.Wblock(btr.ObjectId)
                                    Dim id = oDocument.Database.Insert(String.Empty, MyDB, True)
                                    br.UpgradeOpen()
                                    br.BlockTableRecord = id
                                    br.DowngradeOpen()
                                    btr = CType(acTrans.GetObject(id, OpenMode.ForWrite), BlockTableRecord)
                                    btr.Name = Guid.NewGuid().ToString()
                                    ' The temporary database from Wblock is disposed once its
                                    ' contents have been inserted.
                                    MyDB.Dispose()
                                End If
                            End If
                        End If
                    ElseIf TypeOf oEntity Is Polyline Then
                        If symbProp.IsHyDrawConnector(oEntity) Then
                            Dim strDesignNote As String = symbProp.ReadDesignNote(oEntity)
                            If Not strDesignNote = "" Then
                                symbProp.SaveDesignNote(oEntity.ObjectId, strDesignNote)
                            End If
                            ' Unlike the check for balloons, this comparison is case sensitive.
                            ' The two data objects are created lazily, once per command, and
                            ' shared by every copied line.
                            If oCommandName.Equals("PASTECLIP") Or oCommandName.Equals("COPY") Then
                                If oHyDrawData Is Nothing Then
                                    oHyDrawData = New HyDrawGenData
                                End If
                                If oHyDrwDataIntrfc Is Nothing Then
                                    oHyDrwDataIntrfc = New ConnectionLineData
                                End If
                                CopyConDisplayText(oEntity, acTrans, oHyDrawData, oHyDrwDataIntrfc)
                            End If

                            If oEntity.BlockName.ToLowerInvariant().Equals("*Model_Space".ToLowerInvariant()) Then
                                Dim sCopiedConandDisPlaytext As String = GetOldConnectionfromNewConnection(acTrans, CType(oEntity, Polyline))
                                ' With a String, <> Nothing is also False for an empty string, so
                                ' lines without a resolved handle are left out of the map.
                                If sCopiedConandDisPlaytext <> Nothing Then
                                    Conhandle.Add(sCopiedConandDisPlaytext, oEntity.Handle.Value)
                                End If
                            End If

                        ElseIf symbProp.IsEnvelope(oEntity) Then
                            Dim blockname As String = oEntity.BlockName
                            If oEntity.BlockName.ToLowerInvariant().Equals("*Model_Space".ToLowerInvariant()) Then
                                ' Only envelopes in model space have their handle recorded.
                                NewSymbolEnvelopeHandle(acTrans, CType(oEntity, Polyline))
                            End If
                        End If
                    End If
                Catch ex As Exception

                End Try
            End If
        Next
        oHyDrawData = Nothing
        oHyDrwDataIntrfc = Nothing
        objCommonFun = Nothing
        objJumpidManager = New HyDrawCAD_JumpingReferance.ClsJumpingReferance
        ' Example: a copied jumping reference 2A0 names connection 1F4. If a copied line was
        ' recorded under key 1F4 with new handle 3B8, the reference is copied against 3B8.
        ' Otherwise it keeps 1F4.
        For index As Integer = 0 To JumpingRefHandles.Count - 1
            If Conhandle.ContainsKey(JumpingRefHandles.Values(index)) Then
                objJumpidManager.CopyJumpingReference(JumpingRefHandles.Keys(index), Conhandle.Item(JumpingRefHandles.Values(index)))
            Else
                objJumpidManager.CopyJumpingReference(JumpingRefHandles.Keys(index), JumpingRefHandles.Values(index))
            End If
        Next

        ' Runs after every copied line has claimed its display text, so only the unclaimed copied
        ' texts are erased.
        If oCommandName.Equals("PASTECLIP") Or oCommandName.Equals("COPY") Then
            DeleteCopiedDisplayTextConLine(acTrans)
        End If
    End Sub

#Region "to Get Old connection handle when =command copy or paste clip"

    ''' <summary>
    ''' Parses the line's JumpingReference xdata as XML and takes the last EndPointHandle. If that
    ''' handle opens a block reference, it returns the seventh item of that block's JumpingReference
    ''' xdata, counting the application name as the first item. Any other case, and any exception,
    ''' returns Nothing.
    ''' </summary>
    Private Function GetOldConnectionfromNewConnection(ByVal acTrans As Transaction, ByVal NewConnection As Polyline) As String
        Dim StartSymbolHandle As String = ""
        Try
            Dim crntLineData As ResultBuffer = NewConnection.GetXDataForApplication("JumpingReference")
            Dim sOutput As String = GetStrFromBuffer(crntLineData)
            If sOutput <> "" Then
                Dim xDoc As System.Xml.Linq.XDocument = System.Xml.Linq.XDocument.Parse(sOutput)
                Dim sFromEntityHandle As String = xDoc.Descendants("EndPointHandle")(xDoc.Descendants("EndPointHandle").Count - 1).Value
                Dim acEntity As Entity = acTrans.GetObject(GetObjectIDFromHandle(sFromEntityHandle), OpenMode.ForRead)
                If TypeOf acEntity Is BlockReference Then
                    Dim xBuffer As ResultBuffer = acEntity.GetXDataForApplication("JumpingReference")
                    If xBuffer IsNot Nothing Then
                        Dim iCntr As Integer = 0
                        For Each oTyped As TypedValue In xBuffer
                            iCntr += 1
                            If iCntr = 7 Then
                                StartSymbolHandle = oTyped.Value

                                Return StartSymbolHandle
                            End If
                        Next
                    End If
                End If
            End If
            Return Nothing
        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' Returns the seventh item of the JumpingReference xdata as text, the same item that
    ''' GetOldConnectionfromNewConnection reads. Returns Nothing when the xdata is missing or has
    ''' fewer items.
    ''' </summary>
    Private Function GetConnectionHandleFromJumpingReference(ByVal acEntity As Entity) As String
        Dim xBuffer As ResultBuffer = acEntity.GetXDataForApplication("JumpingReference")
        If xBuffer IsNot Nothing Then
            Dim iCntr As Integer = 0
            For Each oTyped As TypedValue In xBuffer
                iCntr += 1
                Try
                    If iCntr = 7 Then
                        Return oTyped.Value.ToString()
                    End If
                Catch
                End Try
            Next
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' True only for blocks that have HyDrawDesignNotes xdata and no DesignNoteIconToEntity xdata.
    ''' </summary>
    Private Function IsDesignNoteEntity(ByVal BlkRef As BlockReference) As Boolean

        Dim xdata1 As ResultBuffer = BlkRef.GetXDataForApplication("HyDrawDesignNotes")
        If xdata1 IsNot Nothing Then
            xdata1 = BlkRef.GetXDataForApplication("DesignNoteIconToEntity")
            If xdata1 Is Nothing Then
                Return True
            End If
        End If
        Return False

    End Function

    ''' <summary>
    ''' Relinks a copied model-space connection to display text in one of three ways. If the line
    ''' stores no display-text handle in the current format, the older format is tried. If it does,
    ''' the source line that owns that text is found and copied from. If that lookup or copy throws,
    ''' copied texts are matched to the line by geometry instead, and that path always counts as
    ''' success. Only a success updates the active system.
    ''' </summary>
    Private Sub CopyConDisplayText(ByVal oEntity As Entity, ByVal acTrans As Transaction, Optional ByVal HyDrawData As HyDrawGenData = Nothing, Optional ByVal oHyDrwDataIntrfc As ConnectionLineData = Nothing)
        Try
            Dim oDistance As Double = 0.5
            If oEntity.BlockName.ToLowerInvariant().Equals("*Model_Space".ToLowerInvariant()) Then

                Dim blnSuccess As Boolean = False
                ' A handle that cannot be resolved gives a null ObjectId, which sends the line to
                ' the older format.
                Dim ioldDisTextHandle As ObjectId = GetObjectIDFromHandle(objConProp.GetHandleOfDisplayText(CType(oEntity, Polyline)))
                If ioldDisTextHandle.IsNull Then
                    blnSuccess = CopyOldConnectionDisplayText(CType(oEntity, Polyline), acTrans, objConProp, HyDrawData, oHyDrwDataIntrfc)
                Else
                    Try
                        Dim iOldLineHandle As ObjectId = GetObjectIDFromHandle(objConProp.GetLineHandleOfDispText(ioldDisTextHandle, acTrans))
                        Dim oldPoly As Polyline = acTrans.GetObject(iOldLineHandle, OpenMode.ForRead)
                        blnSuccess = CopyDispText(oldPoly, CType(oEntity, Polyline), acTrans, objConProp)
                    Catch ex As Exception
                        CopyConDispTextOtherDrawing(acTrans, CType(oEntity, Polyline), objConProp)
                        blnSuccess = True
                    End Try
                End If
                If blnSuccess Then
                    HyDrawCAD_ObjectsManager.HyDrawObjectsManager.UpdateActiveHyDrawSystem(oEntity.ObjectId, Nothing, Nothing)
                End If
            End If
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Walks the pending list from the end, so Remove does not shift entries that have not been
    ''' visited yet. Any copied MText with HyDrawConText xdata that crosses the line is linked to it
    ''' in both directions, and more than one text can match. If none match, the line's text handles
    ''' are cleared and a fresh label is built from its ItemID.
    ''' </summary>
    Private Function CopyConDispTextOtherDrawing(ByVal acTrans As Transaction, ByVal oEntity As Polyline, ByVal oconProp As HyDrawCAD_Connections.ConnectionProperties) As Boolean
        Dim VertexLoc1 As IntPtr
        Dim VertexLoc2 As IntPtr

        Dim blnFound As Boolean = False
        For dispTextAddedIndx As Integer = oNewSymbolsAttrConLine.Count - 1 To 0 Step -1

            Dim dispTextAdded As ObjectId = oNewSymbolsAttrConLine(dispTextAddedIndx)

            If Not dispTextAdded.IsErased Then
                Dim oTextEntity As Entity = acTrans.GetObject(dispTextAdded, OpenMode.ForRead)
                If TypeOf oTextEntity Is MText Then
                    Dim MtxtDisptext As MText = CType(oTextEntity, MText)
                    Dim xdata As ResultBuffer = MtxtDisptext.GetXDataForApplication("HyDrawConText")
                    If Not xdata Is Nothing Then
                        Dim IntersectPntColl As New Point3dCollection()
                        'Get Point of Intersaction
                        oEntity.IntersectWith(MtxtDisptext, Intersect.OnBothOperands, IntersectPntColl, VertexLoc1, VertexLoc2)
                        If IntersectPntColl.Count > 0 Then
                            oconProp.AddConXdataToDisplayText(acTrans, MtxtDisptext, oEntity)
                            oconProp.AddDisplayTextHandleinConLine(oEntity, MtxtDisptext.Handle.Value.ToString)
                            ' A removed text is no longer erased by
                            ' DeleteCopiedDisplayTextConLine.
                            oNewSymbolsAttrConLine.Remove(dispTextAdded)
                            blnFound = True

                        End If
                    End If

                End If
            End If
        Next
        If Not blnFound Then
            oconProp.RemoveAllDisplayTextHandlesFromLine(oEntity)
            Dim InstrumentIDvalue As String = oconProp.GetPropValue(acTrans, oEntity, "ItemID", "InternalProperties")
            oconProp.ShowLabelValue(oEntity.ObjectId, InstrumentIDvalue)
        End If
    End Function

    ''' <summary>
    ''' Succeeds only when the line stores display-text handles in the older format. In that case it
    ''' refreshes the copied line's text and also the text of the line that owns the first stored
    ''' text. An empty result or any exception returns False.
    ''' </summary>
    Private Function CopyOldConnectionDisplayText(ByVal Conline As Polyline, ByVal acTrans As Transaction, ByVal oconProp As HyDrawCAD_Connections.ConnectionProperties, Optional ByVal HyDrawData As HyDrawGenData = Nothing, Optional ByVal oHyDrwDataIntrfc As ConnectionLineData = Nothing) As Boolean
        Try
            Dim sDisplayTextHandles As Collection = oconProp.GetDisplayTextHandlesOld(CType(Conline, Polyline))
            If (sDisplayTextHandles.Count > 0) Then
                oconProp.RefreshDisplayText(Conline.ObjectId, HyDrawData, oHyDrwDataIntrfc)
                ' Collection is one-based, so index 1 is the first stored handle.
                Dim olddisptext As DBText = acTrans.GetObject(GetObjectIDFromHandle(sDisplayTextHandles(1)), OpenMode.ForRead)
                Dim StrOldLineHnadle As ObjectId = GetObjectIDFromHandle(oconProp.GetLineHandleOfDispTextOLD(olddisptext))
                oconProp.RefreshDisplayText(StrOldLineHnadle, HyDrawData, oHyDrwDataIntrfc)
                Return True
            End If
        Catch ex As Exception
        End Try
        Return False
    End Function

    ''' <summary>
    ''' The order matters. The new line's old handles are cleared and a label is shown from the
    ''' source line's ItemID before the new line's display-text handle is read. Only then is the
    ''' source text's HyDrawConTextVisible xdata applied to the new text and its position refreshed.
    ''' Any exception returns False.
    ''' </summary>
    Private Function CopyDispText(ByVal CopiedLine As Polyline, ByVal NewLine As Polyline, ByVal acTrans As Transaction, ByVal oConnection As HyDrawCAD_Connections.ConnectionProperties) As Boolean
        Try
            oConnection.RemoveAllDisplayTextHandlesFromLine(NewLine)
            Dim instrumentid As String = oConnection.GetPropValue(acTrans, CopiedLine, "ItemID", "InternalProperties")
            oConnection.ShowLabelValue(NewLine.ObjectId, instrumentid)
            Dim strhandle As String = oConnection.GetHandleOfDisplayText(CopiedLine)
            Dim CopiedMText As MText = acTrans.GetObject(GetObjectIDFromHandle(strhandle), OpenMode.ForRead)
            Dim xdataCopiedText As ResultBuffer = CopiedMText.GetXDataForApplication("HyDrawConTextVisible")
            strhandle = oConnection.GetHandleOfDisplayText(NewLine)
            Dim NewMText As MText = acTrans.GetObject(GetObjectIDFromHandle(strhandle), OpenMode.ForWrite)
            NewMText.XData = xdataCopiedText
            'update coordinates
            oConnection.RefreshDisplayText(NewLine.ObjectId)
            Return True
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Skips erased ids and any entity without HyDrawConText xdata.
    ''' </summary>
    Private Sub DeleteCopiedDisplayTextConLine(ByVal acTrans As Transaction)

        For Each dispTextAdded As ObjectId In oNewSymbolsAttrConLine
            If Not dispTextAdded.IsErased Then
                Dim oTextEntity As Entity = acTrans.GetObject(dispTextAdded, OpenMode.ForRead)
                Dim xdata As ResultBuffer = oTextEntity.GetXDataForApplication("HyDrawConText")
                If Not xdata Is Nothing Then
                    oTextEntity.UpgradeOpen()
                    oTextEntity.Erase()
                End If
            End If
        Next

    End Sub

#End Region

    ''' <summary>
    ''' Builds a displacement from the block's current position back to its stored previous
    ''' position. It deep-clones the block into the current space and moves the clone there. Ports
    ''' are tested on the clone at the old spot, but the lines are rebuilt around the real block.
    ''' </summary>
    Private Sub ConnectionSplitonMove(ByVal acTrans As Transaction, ByVal blkRef As BlockReference)
        Dim mvBy As Matrix3d = Matrix3d.Displacement(blkRef.Position.GetVectorTo(PreviousBlkRefPosition(blkRef.Id)))
        Dim acObjIdColl As New ObjectIdCollection
        acObjIdColl.Add(blkRef.ObjectId)
        Dim acIdMap As IdMapping = New IdMapping
        oDocument.Database.DeepCloneObjects(acObjIdColl, oDocument.Database.CurrentSpaceId, acIdMap, False)
        Dim blkRef_Clone As BlockReference = acTrans.GetObject(acIdMap(blkRef.ObjectId).Value, OpenMode.ForRead)
        blkRef_Clone.UpgradeOpen()
        blkRef_Clone.TransformBy(mvBy)
        blkRef_Clone.DowngradeOpen()
        CCommand.IsSymbolPortConnected(blkRef_Clone.ObjectId, ConnectionLines, FreeCollinearPorts)
        If FreeCollinearPorts.Count > 0 Then
            CCommand.UpdateConnectionNearSymbol(oDocument, blkRef.ObjectId, ConnectionLines, FreeCollinearPorts, objsettingsutility)
        End If
        ' A new empty collection keeps this move's free ports from carrying over into the next
        ' check.
        FreeCollinearPorts = New ObjectIdCollection
        blkRef_Clone.UpgradeOpen()
        blkRef_Clone.Erase()

    End Sub

    ''' <summary>
    ''' Tests each edge of every envelope against the port block, including the closing edge from
    ''' the last vertex back to vertex 0. The first edge that intersects the port sets EnvelopeData
    ''' xdata on it, holding the envelope handle as text and the port's position on that envelope.
    ''' The search then stops. A port that touches no envelope is left unchanged.
    ''' </summary>
    Function UpdateCopiedPortData(ByRef Portref As BlockReference, ByVal oDocument As Document, ByVal acTrans As Transaction)

        Dim olEnvelopeRefCollection() As ObjectId = CCommand.SelectAllHyDrawEnvelope(oDocument)
        Dim plEnvelope As New Polyline
        Dim edgeLine As Line
        Dim VertexLoc1 As IntPtr
        Dim VertexLoc2 As IntPtr
        Dim IntersectPntColl As New Point3dCollection()
        Dim isSuccess As Boolean = False

        For Each olEnvelope As ObjectId In olEnvelopeRefCollection
            If isSuccess Then
                Exit For
            End If
            plEnvelope = acTrans.GetObject(olEnvelope, OpenMode.ForRead)

            For Symindex As Integer = 0 To plEnvelope.NumberOfVertices - 1

                ' For a four-vertex envelope, indices 0 to 2 pair with the next vertex, and index
                ' 3 pairs with vertex 0.
                If plEnvelope.NumberOfVertices > Symindex + 1 Then
                    edgeLine = New Line(plEnvelope.GetPoint3dAt(Symindex), plEnvelope.GetPoint3dAt(Symindex + 1))
                Else
                    edgeLine = New Line(plEnvelope.GetPoint3dAt(Symindex), plEnvelope.GetPoint3dAt(0))
                End If
                'Get Point of Intersaction
                Portref.IntersectWith(edgeLine, Intersect.OnBothOperands, IntersectPntColl, VertexLoc1, VertexLoc2)
                edgeLine.Dispose()

                If IntersectPntColl.Count > 0 Then
                    Dim PortLocation As Integer = CCommand.PortPositionOnEnvelope(olEnvelope, Portref)
                    Portref.UpgradeOpen()
                    Dim buffer = New ResultBuffer()
                    buffer.Add(New TypedValue(DxfCode.ExtendedDataRegAppName, "EnvelopeData"))
                    buffer.Add(New TypedValue(DxfCode.ExtendedDataAsciiString, olEnvelope.Handle.Value.ToString()))
                    buffer.Add(New TypedValue(DxfCode.ExtendedDataReal, PortLocation))
                    buffer.Add(New TypedValue(DxfCode.ExtendedDataDist, 1.0))
                    ' Assigning XData with the EnvelopeData application name replaces that
                    ' application's earlier data on the port.
                    Portref.XData = buffer
                    isSuccess = True
                    Exit For
                End If
            Next
        Next


    End Function
End Class

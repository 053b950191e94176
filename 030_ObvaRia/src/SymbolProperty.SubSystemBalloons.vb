Imports System.Text
Imports System.Xml
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports HyDrawCAD2024_Utility
Imports HyDrawCAD_Connections
Imports HyDrawCAD_DesignNote
Imports HyDrawCAD_ObjectsManager
Imports HyDrawSystem

Partial Public Class SymbolProperty

    ''' <summary>
    ''' Add link handle to display texts inside the sub system
    ''' </summary>    
    Public Sub UpdateChildBalloonsWithNewHandle(ByVal acTrans As Transaction, oEntity As Entity)
        ' Lock the document so entities can be upgraded to write below; the lock is released when
        ' the Using block ends, even if an exception is swallowed.
        Using acDocument.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
            Try
                ' Implicit cast: an entity that is not a block reference throws here, and the
                ' outer Catch silently ends the method.
                Dim acBlkRef As BlockReference = oEntity
                Dim acBlkTblRec As BlockTableRecord = acTrans.GetObject(acBlkRef.BlockTableRecord, OpenMode.ForRead)

                ' Walks the child entities of the sub-system's block definition, not the entities
                ' in model space.
                Dim oChildEnumerator As BlockTableRecordEnumerator = acBlkTblRec.GetEnumerator
                ' A second enumerator is handed to the collector below, so this first one still
                ' starts at the first child for the main loop.
                Dim oChildEnumerator2 As BlockTableRecordEnumerator = acBlkTblRec.GetEnumerator

                ' These three collections are filled by GetBalloonTextCollectionInsideSubSystem
                ' and are then passed unchanged to UpdateXdataforEachChildEntity for every child.
                Dim oColBalloonTexts As New Collection
                Dim oColBalloonHandles As New Collection
                Dim oColDisplayTextHandles As New Collection

                ' Passed as Nothing to every child update; any connection found is not read back
                ' here.
                Dim oConnection As ConnectionProperties = Nothing

                'TEXT INSIDE SUBSYSTEM ALSO MOVING WITH LINE
                'GET ALL BALLOON TEXT AND DISPLAY TEXT INSIDE THE SUBSYSYTEM
                GetBalloonTextCollectionInsideSubSystem(acTrans, oChildEnumerator2, oColBalloonTexts, oColBalloonHandles, oColDisplayTextHandles)

                ' Reset for each child, so a child without a SymbolID in its XML is passed
                ' Nothing.
                Dim strsymbolID As String
                While oChildEnumerator.MoveNext
                    strsymbolID = Nothing
                    Dim oChildEnt As Entity = acTrans.GetObject(oChildEnumerator.Current, OpenMode.ForRead)
                    ' Only symbols and connectors inside the sub-system get their link data
                    ' updated; other child entities are skipped.
                    If IsValidSymbol(oChildEnt) = True Or IsHyDrawConnector(oChildEnt) Then

                        ' Component data is stored as XML in binary-chunk xdata under this
                        ' application name.
                        Dim rbXdata = oChildEnt.GetXDataForApplication("ComponentHandleStr")
                        If rbXdata IsNot Nothing Then
                            Dim rbItem As ResultBufferEnumerator = rbXdata.GetEnumerator()

                            While rbItem.MoveNext()
                                Dim typedValue As TypedValue = rbItem.Current
                                Try
                                    ' 1004 is the DXF group code for an xdata binary chunk; the
                                    ' first such chunk that parses and contains a SymbolID ends
                                    ' the scan.
                                    If (typedValue.TypeCode = 1004) Then
                                        Dim strValue As String = MInsertSymbol.ByteArrayToStr(typedValue.Value)

                                        ' A chunk that is not valid XML, or has no SymbolID
                                        ' element, throws inside the inner Try, and the scan moves
                                        ' on to the next chunk.
                                        Dim xmlDocument As XDocument = XDocument.Parse(strValue)
                                        ' In VB, indexing an IEnumerable with (0) returns Nothing
                                        ' when it is empty, so .Value on a missing element throws
                                        ' and lands in the inner Catch.
                                        strsymbolID = xmlDocument.Descendants("SymbolID")(0).Value
                                        Exit While
                                    End If
                                Catch ex As Exception

                                End Try
                            End While
                        End If

                        UpdateXdataforEachChildEntity(acTrans, oChildEnt, strsymbolID, oColBalloonTexts, oColBalloonHandles, oColDisplayTextHandles, oConnection)


                        ' The child was opened ForRead, so it must be upgraded before its xdata
                        ' can be written, then downgraded to restore the read state.
                        oChildEnt.UpgradeOpen()
                        AddXDataToChildComponent(oChildEnt)

                        oChildEnt.DowngradeOpen()
                    End If
                End While

            Catch ex As Exception

            End Try

        End Using

    End Sub

    ''' <summary>
    ''' Records a display text's handle inside the polyline's VESTHyDraw XML; polylines without
    ''' VESTHyDraw xdata, or without a DisplayText element, are left untouched.
    ''' </summary>
    Public Sub AddXdataToConnection(ByVal acDocument As Document, ByVal acTrans As Transaction, ByVal acPLine As Polyline, ByVal oTextHandle As Handle, ByVal oIntName As String)
        Try

            Dim rbVESTHyDraw As ResultBuffer = acPLine.GetXDataForApplication("VESTHyDraw")
            If rbVESTHyDraw IsNot Nothing Then

                ' The binary chunks of the buffer are joined back into the XML string that was
                ' stored there.
                Dim strValue As String = MInsertSymbol.GetStrFromBuffer(rbVESTHyDraw)

                Dim xmlDocument As XDocument = XDocument.Parse(strValue)
                Dim xEleDisplayText As XElement = xmlDocument.Descendants(strDisplayText)(0)
                If Not xEleDisplayText Is Nothing Then
                    ' The existing attribute is looked up by the oIntName argument; if it is
                    ' absent, a new attribute with that name is added, otherwise the found
                    ' attribute's value is overwritten with the handle value.
                    Dim xattrIDName As XAttribute = xEleDisplayText.Attributes(oIntName)(0)
                    If xattrIDName Is Nothing Then
                        xEleDisplayText.Add(New XAttribute(oIntName, oTextHandle.Value))
                    Else
                        xattrIDName.Value = oTextHandle.Value
                    End If
                End If

                ' The whole XML is reserialized and rewrapped under VESTHyDraw; assigning XData
                ' replaces only the data of the applications named in the buffer.
                Dim strTemp As String = xmlDocument.ToString
                Dim rb As ResultBuffer = GetBufferFromString(strTemp, "VESTHyDraw")
                acPLine.XData = rb

            End If

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Tags an MText with the handle of the connection line it labels, so
    ''' GetLineHandleOfDisplayText can recover the line later; any failure is swallowed and the text
    ''' is left without the tag.
    ''' </summary>
    Public Sub AddXdataToDisplayText(ByVal acDocument As Document, ByVal acTrans As Transaction, ByVal TextEnt As MText, ByVal LineHandleValue As String)

        Try
            Dim acRegAppTbl As RegAppTable
            ' The RegApp table is opened for write only long enough to add the application record,
            ' and then downgraded.
            acRegAppTbl = acTrans.GetObject(acDocument.Database.RegAppTableId, OpenMode.ForWrite)

            If acRegAppTbl.Has(DisplayTextAppName) = False Then
                Dim acRegAppTblRec As New RegAppTableRecord
                acRegAppTblRec.Name = DisplayTextAppName
                acRegAppTbl.Add(acRegAppTblRec)
                ' The new record must be added to the transaction, or it is not committed or
                ' disposed with the other objects.
                acTrans.AddNewlyCreatedDBObject(acRegAppTblRec, True)
            End If

            ''Add Xdata to Text
            acRegAppTbl.DowngradeOpen()


            ' Builds a single-element document such as <DisplayText LineHandle="2F1" />, with the
            ' handle string passed in.
            Dim xmlDocument As New XDocument
            Dim xEleDisplayText As New XElement(strDisplayText)
            xEleDisplayText.Add(New XAttribute("LineHandle", LineHandleValue))
            xmlDocument.Add(xEleDisplayText)

            Dim strTemp As String = xmlDocument.ToString
            Dim rb As New ResultBuffer
            ' The buffer starts with the application name and then holds the XML as one UTF-8
            ' binary chunk; GetLineHandleOfDisplayText reads it back under the same name.
            rb.Add(New Autodesk.AutoCAD.DatabaseServices.TypedValue(DxfCode.ExtendedDataRegAppName, "HyDrawConText"))
            Dim encoding As New System.Text.UTF8Encoding()
            rb.Add(New Autodesk.AutoCAD.DatabaseServices.TypedValue(DxfCode.ExtendedDataBinaryChunk, encoding.GetBytes(strTemp)))

            ' Assigning XData here replaces any earlier data this text held under the same
            ' application name.
            TextEnt.XData = rb

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Returns the LineHandle attribute written by AddXdataToDisplayText, or an empty string when
    ''' the text has no such xdata, element or attribute, or its XML does not parse.
    ''' </summary>
    Public Function GetLineHandleOfDisplayText(acEnt As MText) As String
        Try
            Dim rbVESTHyDraw As ResultBuffer = acEnt.GetXDataForApplication("HyDrawConText")
            If rbVESTHyDraw IsNot Nothing Then

                Dim strValue As String = MInsertSymbol.GetStrFromBuffer(rbVESTHyDraw)

                Dim xmlDocument As XDocument = XDocument.Parse(strValue)
                ' (0) on an empty Descendants sequence yields Nothing rather than throwing, so the
                ' Is Nothing checks below handle missing nodes.
                Dim xEleDisplayText As XElement = xmlDocument.Descendants(strDisplayText)(0)
                If Not xEleDisplayText Is Nothing Then
                    Dim xAttrhandle As XAttribute = xEleDisplayText.Attributes("LineHandle")(0)
                    If Not xAttrhandle Is Nothing Then
                        Return xAttrhandle.Value
                    End If
                End If

            End If

        Catch ex As Exception

        End Try
        Return String.Empty
    End Function

    ''' <summary>
    ''' Replaces a symbol's item-number balloon: it finds the symbol's balloons, erases the old
    ''' item-ID balloon, draws a new one of the given type, tags it, and realigns the other balloons
    ''' that were stacked on the old one.
    ''' </summary>
    Public Sub DrawBalloon(acTrans As Transaction, oEntity As Entity, BalloonType As Settings.EnumBalloonType)
        ' Passed to GetSymbolBalloonIDs and then to DrawItemIDBalloon, so its value after the
        ' lookup controls the new balloon's line.
        Dim bHasLine As Boolean = False
        Dim iReturnAlignBalloonId As Integer = -1
        Dim colBalloonText As Collection = Nothing

        Dim BlockReference As Entity
        Dim oBalloonIDs As ObjectIdCollection
        ' In reference-edit mode the balloons belong to the child symbol resolved from the
        ' parent's origin; if none is resolved, the edited entity's own handle is used instead.
        If IsRefEditMode(acDocument) Then
            BlockReference = ReadChildDataUsingParentOrigin(oEntity, acDocument)
            If Not BlockReference Is Nothing Then
                oBalloonIDs = GetSymbolBalloonIDs(acTrans, BlockReference.Handle, colBalloonText, bHasLine)
            Else
                oBalloonIDs = GetSymbolBalloonIDs(acTrans, oEntity.Handle, colBalloonText, bHasLine)
            End If
        Else
            'GET ITEM ID BALLOON
            oBalloonIDs = GetSymbolBalloonIDs(acTrans, oEntity.Handle, colBalloonText, bHasLine)
        End If

        Dim oCompBalloonIds As New ObjectIdCollection
        Dim oCompIDballoonIDs As New ObjectIdCollection

        'Get ITEMID balloon and component balloon 
        For Each oTextId As ObjectId In oBalloonIDs
            ' The tag lookup uses keys made of "k" plus the ObjectId text, so it depends on
            ' GetSymbolBalloonIDs filling colBalloonText with those same keys; a missing key
            ' throws out of this method.
            Dim oColKey As String = colBalloonText("k" & oTextId.ToString)
            If oColKey.ToUpperInvariant = strItemIDTag.ToUpperInvariant Then
                oCompIDballoonIDs.Add(oTextId)
            Else
                oCompBalloonIds.Add(oTextId)
            End If
        Next

        ' Stays empty when the symbol has no item-ID balloon, which skips the realignment at the
        ' end.
        Dim LeftBalloonIds As New Dictionary(Of ObjectId, String)
        'Align Balloons
        If oCompIDballoonIDs.Count > 0 Then

            'Get balloons to be aligned
            LeftBalloonIds = GetAlignedBalloonIds(acTrans, oCompBalloonIds, oCompIDballoonIDs(0))

            'erase the component Id balloon 
            For Each oItemIDBalloonId As ObjectId In oCompIDballoonIDs
                ' Every item-ID balloon found is erased, so duplicates are removed too and only
                ' the new balloon remains.
                Dim acItemIDTextEnt As Entity = acTrans.GetObject(oItemIDBalloonId, OpenMode.ForWrite)
                acItemIDTextEnt.Erase()
                acItemIDTextEnt.DowngradeOpen()
            Next
        End If

        Dim DrawItemIDFlag As Boolean = True
        Dim objSetting As Settings
        ' Port symbols get an item balloon only when the Portballoon setting is on; the settings
        ' are loaded once and cached in ObjSettingsutility.
        If IsPortSymbol(oEntity) Then
            If ObjSettingsutility Is Nothing Then
                ObjSettingsutility = CUtility.ReadData(acDocument)
            End If
            objSetting = ObjSettingsutility
            If objSetting.Portballoon = False Then
                DrawItemIDFlag = False
            End If
        End If

        'item id geometry data
        Dim oTextWidth As Double
        Dim oTextHeight As Double
        Dim BalloonPoint As Point3d
        Dim itemIdBalloonId As ObjectId
        If DrawItemIDFlag Then

            ' Fills the position, size and existing balloon id for an ITEM# balloon of this
            ' symbol; those values feed the drawing call that follows.
            GetBalloonGeometryData(itemIdBalloonId, BalloonPoint, oTextWidth, oTextHeight, strItemIDTag, oEntity, acTrans)

            'create new balloon text
            Dim BalloonID As ObjectId = DrawItemIDBalloon(BalloonPoint, oTextWidth, oTextHeight, BalloonType, oEntity, bHasLine)
            ' In reference-edit mode the balloon is tagged with the child symbol's handle, and
            ' that child also receives its component xdata.
            If IsRefEditMode(acDocument) Then
                If BlockReference IsNot Nothing Then
                    'add Xdata to balloons
                    AddXdataToBalloon(BalloonID, BlockReference.Handle, BalloonType, strItemIDTag)
                    'add Xdata to CHILD symbol
                    AddXDataToChildComponent(BlockReference)
                Else
                    'add Xdata to balloons
                    AddXdataToBalloon(BalloonID, oEntity.Handle, BalloonType, strItemIDTag)
                    'add Xdata to CHILD symbol
                    AddXDataToChildComponent(oEntity)
                End If
            Else
                'add Xdata to balloons
                AddXdataToBalloon(BalloonID, oEntity.Handle, BalloonType, strItemIDTag)
            End If


            ' A sub-system's inner display texts and symbols are relinked after its own balloon is
            ' redrawn.
            If IsValidSubSystem(oEntity) Then
                UpdateChildBalloonsWithNewHandle(acTrans, oEntity)
            End If

            'update the aligned balloons
            If LeftBalloonIds.Count > 0 Then
                ' A zero handle means no balloon was drawn, so alignment falls back to the id
                ' returned by GetBalloonGeometryData.
                If BalloonID.Handle.Value = 0 Then BalloonID = itemIdBalloonId
                AlignBalloons(acTrans, LeftBalloonIds, BalloonID, colBalloonText, oCompBalloonIds, oEntity)
            End If

        End If
    End Sub

    ''' <summary>
    ''' Draw Accessories Balloon for symbol inside a sub system
    ''' </summary>
    ''' <param name="SymbolID"></param>
    ''' <param name="AccessryID"></param>
    ''' <param name="BalloonType"></param>
    Public Sub DrawAccssryBalloonForSubsystemChild(SymbolID As ObjectId, AccessryID As String, BalloonType As Settings.EnumBalloonType)
        ' One transaction covers the accessory balloon; any exception aborts it, so a partial
        ' drawing is never committed.
        Dim acTrans As Transaction = acDocument.Database.TransactionManager.StartTransaction()
        Try
            Dim oEntity As Entity = acTrans.GetObject(SymbolID, OpenMode.ForRead)
            ' Envelopes have their own accessory balloon routine; any other symbol goes to the
            ' generic transaction-taking overload.
            If IsEnvelope(oEntity) Then
                DrawEnvelopeAccssryBalloon(acTrans, oEntity, AccessryID, BalloonType)
            Else
                ''draw balloon for generic symbol
                DrawAccssryBalloonForSubsystemChild(acTrans, oEntity, AccessryID, BalloonType)
            End If

            acTrans.Commit()
        Catch ex As Exception
            acTrans.Abort()
        Finally
            acTrans.Dispose()
        End Try
    End Sub

    Public Sub DrawBalloonForSubsystemChild(SymbolID As ObjectId)
        ' Reads the symbol's current balloon type; the rotated variant below does the same through
        ' GetRotatedBalloonType.
        Dim BalloonType As Settings.EnumBalloonType = GetBalloonType(SymbolID, True, False)

        DrawBalloonForSubsystemChild(SymbolID, BalloonType)
    End Sub

    Public Sub DrawRotatedBalloonForSubsystemChild(SymbolID As ObjectId)
        Dim BalloonType As Settings.EnumBalloonType = GetRotatedBalloonType(SymbolID, True, False)

        DrawBalloonForSubsystemChild(SymbolID, BalloonType)
    End Sub

    ''' <summary>
    ''' Locks the document and runs the whole redraw of one child's balloon in a single transaction
    ''' that is committed only if nothing throws.
    ''' </summary>
    Public Sub DrawBalloonForSubsystemChild(SymbolID As ObjectId, BalloonType As Settings.EnumBalloonType)

        Using acDocument.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)

            Dim acTrans As Transaction = acDocument.Database.TransactionManager.StartTransaction()
            Try
                Dim oEntity As Entity = acTrans.GetObject(SymbolID, OpenMode.ForRead)
                If IsEnvelope(oEntity) Then
                    DrawEnvelopeBalloonForChild(acTrans, oEntity, BalloonType)
                Else
                    ''draw balloon for generic symbol 
                    DrawBalloonForSubsystemChild(acTrans, oEntity, BalloonType)
                End If

                ' Flags the symbol's graphics as modified so it is redrawn with its new balloon
                ' once the transaction is committed.
                oEntity.UpgradeOpen()
                oEntity.RecordGraphicsModified(True)
                oEntity.DowngradeOpen()
                acTrans.Commit()
            Catch ex As Exception
                acTrans.Abort()
            Finally
                acTrans.Dispose()
            End Try

        End Using

    End Sub
    ''' <summary>
    ''' Generic-symbol version of DrawBalloon, used for sub-system children: there is no
    ''' reference-edit handling and no sub-system relinking, and symbols that are excluded from the
    ''' part list get no item balloon.
    ''' </summary>
    Public Sub DrawBalloonForSubsystemChild(acTrans As Transaction, oEntity As Entity, BalloonType As Settings.EnumBalloonType)
        ' Starts True here, unlike in DrawBalloon; it is passed through GetSymbolBalloonIDs to
        ' DrawItemIDBalloon.
        Dim bHasLine As Boolean = True
        Dim iReturnAlignBalloonId As Integer = -1
        Dim colBalloonText As Collection = Nothing

        'GET ITEM ID BALLOON
        Dim oBalloonIDs As ObjectIdCollection = GetSymbolBalloonIDs(acTrans, oEntity.Handle, colBalloonText, bHasLine)

        Dim oCompBalloonIds As New ObjectIdCollection
        Dim oCompIDballoonIDs As New ObjectIdCollection

        'Get ITEMID balloon and component balloon 
        For Each oTextId As ObjectId In oBalloonIDs
            Dim oColKey As String = colBalloonText("k" & oTextId.ToString)
            If oColKey.ToUpperInvariant = strItemIDTag.ToUpperInvariant Then
                oCompIDballoonIDs.Add(oTextId)
            Else
                oCompBalloonIds.Add(oTextId)
            End If
        Next

        Dim LeftBalloonIds As New Dictionary(Of ObjectId, String)
        'Align Balloons
        If oCompIDballoonIDs.Count > 0 Then

            'Get balloons to be aligned
            LeftBalloonIds = GetAlignedBalloonIds(acTrans, oCompBalloonIds, oCompIDballoonIDs(0))

            'erase the component Id balloon 
            For Each ItemIDBalloonId As ObjectId In oCompIDballoonIDs
                Dim acItemIDTextEnt As Entity = acTrans.GetObject(ItemIDBalloonId, OpenMode.ForWrite)
                acItemIDTextEnt.Erase()
                acItemIDTextEnt.DowngradeOpen()
            Next
        End If
        Dim DrawItemIDFlag As Boolean = True
        Dim objSetting As Settings
        If IsPortSymbol(oEntity) Then
            If ObjSettingsutility Is Nothing Then
                ObjSettingsutility = CUtility.ReadData(acDocument)
            End If
            objSetting = ObjSettingsutility
            If objSetting.Portballoon = False Then
                DrawItemIDFlag = False
            End If
        End If

        'Don't draw balloon if not included in the part list
        If IsIncludedinPartList(oEntity) = False Then
            DrawItemIDFlag = False
        End If

        'item id geometry data
        Dim oTextWidth As Double
        Dim oTextHeight As Double
        Dim BalloonPoint As Point3d
        Dim oBalloonhandle As ObjectId
        If DrawItemIDFlag Then

            GetBalloonGeometryData(oBalloonhandle, BalloonPoint, oTextWidth, oTextHeight, strItemIDTag, oEntity, acTrans)

            'create new balloon text
            Dim BalloonID As ObjectId = DrawItemIDBalloon(BalloonPoint, oTextWidth, oTextHeight, BalloonType, oEntity, bHasLine)

            'add Xdata to balloons
            AddXdataToBalloon(BalloonID, oEntity.Handle, BalloonType, strItemIDTag)

            'update the aligned balloons
            If LeftBalloonIds.Count > 0 Then
                ' Moves the component balloons that were stacked against the erased item balloon
                ' so they line up with the new one.
                AlignBalloons(acTrans, LeftBalloonIds, BalloonID, colBalloonText, oCompBalloonIds, oEntity)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Draw Balloons For Child Symbols Of A Sub System
    ''' </summary>
    ''' <param name="oSubSystem"></param>
    ''' <param name="BalloonType"></param>
    Public Sub DrawBalloonForSubSystemAccessories(oSubSystem As BlockReference, BalloonType As Settings.EnumBalloonType)

        Using acDocument.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)


            Dim acTrans As Transaction = acDocument.Database.TransactionManager.StartTransaction()
            Try

                Dim acBlkTblRec As BlockTableRecord = acTrans.GetObject(oSubSystem.BlockTableRecord, OpenMode.ForRead)
                Dim oChildEnumerator As BlockTableRecordEnumerator = acBlkTblRec.GetEnumerator

                While oChildEnumerator.MoveNext
                    Dim oChildEnt As Entity = acTrans.GetObject(oChildEnumerator.Current, OpenMode.ForRead)
                    ' Only valid symbols that are also envelopes are processed here; other
                    ' children are skipped.
                    If IsValidSymbol(oChildEnt) Then
                        If IsEnvelope(oChildEnt) Then
                            ' One accessory balloon is drawn per accessory, keyed by its NameID;
                            ' an envelope without accessories gets none.
                            Dim iEnvelopeAccessories As Accessories = ReadAccessory(oChildEnt)

                            For i As Integer = 0 To iEnvelopeAccessories.Count - 1
                                DrawEnvelopeAccssryBalloonForChild(acTrans, oChildEnt, iEnvelopeAccessories.Item(i).NameID, BalloonType)
                            Next
                        End If


                    End If
                End While

                acTrans.Commit()
            Catch ex As Exception
                acTrans.Abort()
            Finally
                acTrans.Dispose()
            End Try
        End Using

    End Sub

    ''' <summary>
    ''' Draw Balloons For Child Symbols Of A Sub System
    ''' </summary>
    ''' <param name="oSubSystem"></param>
    ''' <param name="BalloonType"></param>
    Public Sub DrawBalloonForSubSystem(oSubSystem As BlockReference, BalloonType As Settings.EnumBalloonType)

        Using acDocument.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)


            Dim acTrans As Transaction = acDocument.Database.TransactionManager.StartTransaction()
            Try

                Dim acBlkTblRec As BlockTableRecord = acTrans.GetObject(oSubSystem.BlockTableRecord, OpenMode.ForRead)
                Dim oChildEnumerator As BlockTableRecordEnumerator = acBlkTblRec.GetEnumerator

                While oChildEnumerator.MoveNext
                    Dim oChildEnt As Entity = acTrans.GetObject(oChildEnumerator.Current, OpenMode.ForRead)
                    ' The balloon type for each valid child comes from the settings, the hose type
                    ' for hoses and the general type otherwise, so the value passed in is replaced
                    ' for every valid symbol.
                    If IsValidSymbol(oChildEnt) Then
                        If ObjSettingsutility Is Nothing Then
                            ObjSettingsutility = CUtility.ReadData(acDocument)
                        End If
                        If IsHose(oChildEnt) Then
                            BalloonType = ObjSettingsutility.HoseBalloonType
                        Else
                            BalloonType = ObjSettingsutility.BalloonType
                        End If
                        ' Envelopes and generic symbols take different drawing routines, but all
                        ' of them share this single transaction.
                        If IsEnvelope(oChildEnt) Then
                            DrawEnvelopeBalloonForChild(acTrans, oChildEnt, BalloonType)
                        Else
                            DrawBalloonForSubsystemChild(acTrans, oChildEnt, BalloonType)
                        End If


                    End If
                End While

                ' All children are committed together; an exception on any child aborts the
                ' balloons of every child.
                acTrans.Commit()
            Catch ex As Exception
                acTrans.Abort()
            Finally
                acTrans.Dispose()
            End Try
        End Using

    End Sub
    ''' <summary>
    ''' Redraws the balloons of every valid child in one transaction; with UseCurrentTypeBalloon
    ''' set, each child keeps its present balloon type instead of the type from the settings.
    ''' </summary>
    Public Sub ReDrawBalloonForSubSystem(oSubSystem As BlockReference, UseCurrentTypeBalloon As Boolean)

        Using acDocument.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)


            Dim acTrans As Transaction = acDocument.Database.TransactionManager.StartTransaction()
            Try

                Dim acBlkTblRec As BlockTableRecord = acTrans.GetObject(oSubSystem.BlockTableRecord, OpenMode.ForRead)
                Dim oChildEnumerator As BlockTableRecordEnumerator = acBlkTblRec.GetEnumerator
                ' Starting value only; every valid child overwrites it from the settings before
                ' use.
                Dim BalloonType As Settings.EnumBalloonType = Settings.EnumBalloonType.SquareUnderline
                While oChildEnumerator.MoveNext
                    Dim oChildEnt As Entity = acTrans.GetObject(oChildEnumerator.Current, OpenMode.ForRead)
                    If IsValidSymbol(oChildEnt) Then
                        If ObjSettingsutility Is Nothing Then
                            ObjSettingsutility = CUtility.ReadData(acDocument)
                        End If
                        If IsHose(oChildEnt) Then
                            BalloonType = ObjSettingsutility.HoseBalloonType
                        Else
                            BalloonType = ObjSettingsutility.BalloonType
                        End If
                        ' Overrides the settings choice with the type the child's balloon already
                        ' has.
                        If UseCurrentTypeBalloon Then
                            BalloonType = GetBalloonType(oChildEnt.ObjectId, True, False)
                        End If
                        If IsEnvelope(oChildEnt) Then
                            DrawEnvelopeBalloonForChild(acTrans, oChildEnt, BalloonType)
                        Else
                            ' Generic children are redrawn from their ObjectId and the flag alone;
                            ' the type computed above is used only for envelopes.
                            ReDrawSymbolsBalloonsForChild(acTrans, oChildEnt.ObjectId, UseCurrentTypeBalloon)
                        End If


                    End If
                End While

                acTrans.Commit()
            Catch ex As Exception
                acTrans.Abort()
            Finally
                acTrans.Dispose()
            End Try
        End Using

    End Sub

End Class

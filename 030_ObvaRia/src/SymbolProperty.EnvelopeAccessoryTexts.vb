Imports Acap = Autodesk.AutoCAD.ApplicationServices
Imports AcGeom = Autodesk.AutoCAD.Geometry
Imports Adsk = Autodesk
Imports Asd = Autodesk.AutoCAD.DatabaseServices
Imports Asr = Autodesk.AutoCAD.Runtime
Imports HyDrawCAD2024_Utility
Imports CalvaTec
Imports HyDrawSystem

Partial Public Class SymbolProperty

    ''' <summary>
    ''' Puts the item-number label inside the block definition that owns the envelope rather than in
    ''' model space. Returns the new text's handle, or an empty string if any step throws.
    ''' </summary>
    Public Function AddEnvelopeAccessoryItemIDTextForChild(ByVal acTrans As Asd.Transaction, ByVal oEnvelope As Asd.Polyline, ByVal AccessoryIndex As Integer, ByVal ItemID As String, ByVal TextHeight As Double, ByVal show As Boolean) As String
        Dim AccessoryNewKey As String = strAccessoryID & AccessoryIndex 'Need to change the tag to prevent from DVB correction.
        Dim AccessoryKey As String = strItemIDTag                       'Need to change the tag to prevent from DVB correction.
        If AccessoryIndex > 0 Then AccessoryKey = strAccessoryID & AccessoryIndex - 1   'Need to change the tag to prevent from DVB correction.

        Dim width As Double = 0.0R
        Dim Position As New AcGeom.Point3d

        Try
            Dim acBlkTblRec As Asd.BlockTableRecord
            ' The envelope's owner is a block definition. Its first direct reference is fetched,
            ' and if the block has no references, indexing ids(0) throws and the method returns an
            ' empty string.
            acBlkTblRec = acTrans.GetObject(oEnvelope.OwnerId, Asd.OpenMode.ForRead)
            Dim ids As Asd.ObjectIdCollection
            ids = acBlkTblRec.GetBlockReferenceIds(True, False)
            Dim acBlkRef As Asd.BlockReference = CType(acTrans.GetObject(ids(0), Asd.OpenMode.ForRead), Asd.BlockReference)

            ' The reference points back at the definition that owns the envelope, so the label
            ' ends up beside the envelope in the same block.
            Dim tblRec As Asd.BlockTableRecord = CType(acTrans.GetObject(acBlkRef.BlockTableRecord, Asd.OpenMode.ForRead), Asd.BlockTableRecord)

            'Create a new text object
            Dim newText As New Asd.DBText()
            newText.SetDatabaseDefaults()
            newText.Height = TextHeight
            newText.TextString = ItemID
            Dim acTexSty As Asd.TextStyleTable
            acTexSty = acTrans.GetObject(acDocument.Database.TextStyleTableId, Asd.OpenMode.ForRead)
            ' The style lookup has no local guard here: if "EnvLineType" is missing, the whole
            ' method returns an empty string.
            newText.TextStyleId = acTexSty("EnvLineType")
            newText.Rotation = 0
            ' width and Position start at zero and the origin, and this call supplies the anchor
            ' and width used to place the label below.
            GetEnvelopeIdPosition(acTrans, oEnvelope, width, Position)
            Try
                ' Half the measured width is passed on for centring, e.g. extents running from X
                ' 10 to X 16 give 3. If the extents or placement call throws, the text keeps its
                ' default position and creation carries on.
                Dim HalfTextWidth As Double = (newText.GeometricExtents.MaxPoint.X - newText.GeometricExtents.MinPoint.X) / 2
                newText.Position = GetAlignmentPointForEnvelopeAccessoryItemID(acTrans, oEnvelope.ObjectId, Position, width, HalfTextWidth)
            Catch ex As Exception
            End Try
            ' Hidden labels are still created and linked, only not drawn.
            newText.Visible = show

            ' With BaseLeft justification the Position set above is the insertion point, so no
            ' AlignmentPoint is needed.
            newText.Justify = Asd.AttachmentPoint.BaseLeft
            newText.LayerId = GetLayer(acDocument, acTrans, "ISO_TEX_POS")

            ' Links the label to its envelope through the envelope handle written as a decimal
            ' number, e.g. handle 2A becomes "42".
            AddEnvXdataToDisplayText(acDocument, acTrans, newText, oEnvelope.Handle.Value.ToString)

            ' The definition was opened for read, so it is upgraded only for the append and
            ' returned to read afterwards. AddNewlyCreatedDBObject makes the transaction commit or
            ' abort the text with everything else.
            tblRec.UpgradeOpen()
            tblRec.AppendEntity(newText)
            acTrans.AddNewlyCreatedDBObject(newText, True)
            tblRec.DowngradeOpen()
            ' A handle exists only once the text is in the database, so it is read after the
            ' append.
            Return newText.Handle.Value.ToString
        Catch ex As Exception

        End Try
        Return String.Empty
    End Function

    ''' <summary>
    ''' Model-space version of the item-number label. It handles reference editing and switches to
    ''' centred text when the envelope already has a marked label.
    ''' </summary>
    Public Function AddEnvelopeAccessoryItemIDText(ByVal acTrans As Asd.Transaction, ByVal oEnvelope As Asd.Polyline, ByVal AccessoryIndex As Integer, ByVal ItemID As String, ByVal TextHeight As Double, ByVal show As Boolean) As String
        Dim AccessoryNewKey As String = strAccessoryID & AccessoryIndex 'Need to change the tag to prevent from DVB correction.
        Dim AccessoryKey As String = strItemIDTag                       'Need to change the tag to prevent from DVB correction.
        If AccessoryIndex > 0 Then AccessoryKey = strAccessoryID & AccessoryIndex - 1   'Need to change the tag to prevent from DVB correction.

        Dim envWidth As Double = 0.0R
        Dim envPosition As New AcGeom.Point3d

        Try
            Dim acBlkTbl As Asd.BlockTable
            acBlkTbl = acTrans.GetObject(acDocument.Database.BlockTableId, Asd.OpenMode.ForWrite)
            Dim acBlkTblRec As Asd.BlockTableRecord
            acBlkTblRec = acTrans.GetObject(acBlkTbl(Asd.BlockTableRecord.ModelSpace), Asd.OpenMode.ForWrite)

            'Create a new text object
            Dim newText As New Asd.DBText()
            newText.SetDatabaseDefaults()
            newText.Height = TextHeight
            newText.TextString = ItemID
            Dim acTexSty As Asd.TextStyleTable
            acTexSty = acTrans.GetObject(acDocument.Database.TextStyleTableId, Asd.OpenMode.ForRead)
            newText.TextStyleId = acTexSty("EnvLineType")
            newText.Rotation = 0
            ' Aligning first makes the extents measured below reflect the height and string just
            ' set.
            newText.AdjustAlignment(acDocument.Database)
            GetEnvelopeIdPosition(acTrans, oEnvelope, envWidth, envPosition)
            Try
                Dim HalfTextWidth As Double = (newText.GeometricExtents.MaxPoint.X - newText.GeometricExtents.MinPoint.X) / 2    'Text Length/2

                Dim pZeroPosition As New AcGeom.Point3d(0, 0, 0)
                ' Zero width together with the origin means no anchor was found. The width of one
                ' "W" at the same height is then used, and a position is derived from the envelope
                ' itself.
                If envWidth = 0.0 And envPosition = pZeroPosition Then 'Text has No Position

                    'Verify Text Node Position (test default text width)
                    Dim tempText As New Asd.DBText()
                    tempText.SetDatabaseDefaults()
                    tempText.Height = TextHeight
                    tempText.TextString = "W"
                    tempText.AdjustAlignment(acDocument.Database)
                    envWidth = tempText.GeometricExtents.MaxPoint.X - tempText.GeometricExtents.MinPoint.X  'Character Length
                    envPosition = GetEnvItemIDTextPosition(oEnvelope, TextHeight, envWidth)
                    ' The measuring text is never added to the database, so disposing it here is
                    ' all that is needed.
                    tempText.Dispose()
                End If
                newText.Position = GetAlignmentPointForEnvelopeAccessoryItemID(acTrans, oEnvelope.ObjectId, envPosition, envWidth, HalfTextWidth)
            Catch ex As Exception
            End Try
            newText.Visible = show


            ' Finds an existing label linked to this envelope that carries the HyDrawEnvelopeItem
            ' mark. The Object result converts implicitly to DBText.
            Dim oNewDBText As Asd.DBText = CheckNewEnvelope(acTrans, oEnvelope)


            ' A marked label means the computed point becomes the text centre; otherwise the point
            ' is the baseline start.
            If oNewDBText IsNot Nothing Then
                newText.Justify = Asd.AttachmentPoint.MiddleCenter
                newText.AlignmentPoint = newText.Position
            Else
                newText.Justify = Asd.AttachmentPoint.BaseLeft
            End If

            newText.LayerId = GetLayer(acDocument, acTrans, "ISO_TEX_POS")


            ' While a reference is being edited in place, the link goes to the envelope found
            ' through the parent origin when there is one, else to the given envelope. In every
            ' case the key is this accessory's new key.
            If IsRefEditMode(acDocument) Then
                Dim oNewEnvelope As Asd.Polyline = ReadChildDataUsingParentOrigin(oEnvelope, acDocument)
                If oNewEnvelope IsNot Nothing Then
                    AddEnvXdataToDisplayText(acDocument, acTrans, newText, oNewEnvelope.Handle.Value.ToString, AccessoryNewKey)
                Else
                    AddEnvXdataToDisplayText(acDocument, acTrans, newText, oEnvelope.Handle.Value.ToString, AccessoryNewKey)
                End If
            Else
                AddEnvXdataToDisplayText(acDocument, acTrans, newText, oEnvelope.Handle.Value.ToString, AccessoryNewKey)
            End If

            'Add XDATA to the EnvelopeItem
            If oNewDBText IsNot Nothing Then
                'Add XDATA to the new entity
                Dim gTb As Asd.RegAppTable
                gTb = acTrans.GetObject(Asd.HostApplicationServices.WorkingDatabase.RegAppTableId, Asd.OpenMode.ForRead)
                If gTb.Has("HyDrawEnvelopeItem") = False Then
                    Dim gTbRcd As New Asd.RegAppTableRecord
                    gTbRcd.Name = "HyDrawEnvelopeItem"
                    gTb.UpgradeOpen()
                    gTb.Add(gTbRcd)
                    acTrans.AddNewlyCreatedDBObject(gTbRcd, True)
                    gTb.DowngradeOpen()
                End If
                gTb.Dispose()
                Dim ACD_XData As New Asd.ResultBuffer
                ACD_XData.Add(New Asd.TypedValue(1001, "HyDrawEnvelopeItem"))
                ACD_XData.Add(New Asd.TypedValue(1000, "Envelope"))
                ' This mark is what CheckNewEnvelope looks for. Here it is only copied forward
                ' when the envelope already has a marked label.
                newText.XData = ACD_XData
            End If

            ' Both tables were opened for write, so both are downgraded after the append.
            acBlkTblRec.AppendEntity(newText)
            acTrans.AddNewlyCreatedDBObject(newText, True)
            acBlkTblRec.DowngradeOpen()
            acBlkTbl.DowngradeOpen()
            Return newText.Handle.Value.ToString
        Catch ex As Exception

        End Try
        Return String.Empty
    End Function

    ''' <summary>
    ''' Collects the envelope's label handles, using the child envelope while a reference is edited
    ''' in place if one is found. It returns the first live label that points at the same envelope
    ''' handle and has HyDrawEnvelopeItem xdata, or Nothing.
    ''' </summary>
    Private Function CheckNewEnvelope(ByVal acTrans As Asd.Transaction, ByVal oEnvelope As Asd.Polyline) As Object
        Dim colDispHandle As Collection
        Dim oChildEnvelope As Asd.Polyline
        Dim CurrentEnvHandle As String
        If IsRefEditMode(acDocument) Then
            oChildEnvelope = ReadChildDataUsingParentOrigin(oEnvelope, acDocument)
            If oChildEnvelope IsNot Nothing Then
                colDispHandle = GetEnvDisplayTextHandlesInRefEditMode(oChildEnvelope)
                CurrentEnvHandle = oChildEnvelope.Handle.Value.ToString
            Else
                colDispHandle = GetEnvDisplayTextHandles(oEnvelope)
                CurrentEnvHandle = oEnvelope.Handle.Value.ToString
            End If
        Else
            colDispHandle = GetEnvDisplayTextHandles(oEnvelope)
            CurrentEnvHandle = oEnvelope.Handle.Value.ToString
        End If
        Dim DbTextAddHandle As String
        For Each DbTextAddHandle In colDispHandle
            Dim DbTextAddID As Asd.ObjectId = GetObjectIDFromHandle(DbTextAddHandle)
            ' Handles of deleted or unresolved labels give null or erased ids and are skipped
            ' rather than opened.
            If DbTextAddID.IsNull = False And DbTextAddID.IsErased = False Then
                Dim DBTextAdd As Asd.DBText = acTrans.GetObject(DbTextAddID, Asd.OpenMode.ForRead)
                Dim TextAddEnvHandle As String = GetEnvHandleOfDisplayText(DBTextAdd)
                If TextAddEnvHandle = CurrentEnvHandle Then
                    Dim oResultBuffer As Asd.ResultBuffer = DBTextAdd.GetXDataForApplication("HyDrawEnvelopeItem")
                    If oResultBuffer IsNot Nothing Then
                        oResultBuffer.Dispose()
                        Return DBTextAdd
                    End If
                End If
            End If
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' Adds a property label inside the block that owns the envelope, as
    ''' AddEnvelopeAccessoryItemIDTextForChild does. Item IDs go to the item layer, and other
    ''' properties go to the description layer at their own position.
    ''' </summary>
    Public Function AddEnvelopeOtherDisplayTextForChild(ByVal acTrans As Asd.Transaction, ByVal oEnvelope As Asd.Polyline, ByVal PropSpec As PropertySpec, ByVal size As Double) As String

        Try
            Dim oBlockTableRecord As Asd.BlockTableRecord
            oBlockTableRecord = acTrans.GetObject(oEnvelope.OwnerId, Asd.OpenMode.ForRead)
            Dim oIds As Asd.ObjectIdCollection
            oIds = oBlockTableRecord.GetBlockReferenceIds(True, False)
            Dim acBlkRef As Asd.BlockReference = acTrans.GetObject(oIds(0), Asd.OpenMode.ForRead)
            Dim oBTrecord As Asd.BlockTableRecord = acTrans.GetObject(acBlkRef.BlockTableRecord, Asd.OpenMode.ForRead)

            'Create a new text object
            Dim oDBText As New Asd.DBText()
            oDBText.SetDatabaseDefaults()
            oDBText.Height = size
            oDBText.TextString = PropSpec.Value.Trim
            oDBText.Rotation = 0

            ' The name check ignores case, so "ItemID" and "ITEMID" both take the item-number
            ' placement.
            If PropSpec.InternalName.ToUpperInvariant = "ITEMID" Then
                ' Width is measured before the EnvLineType style is applied below, so it reflects
                ' the database default style.
                If oDBText.TextString <> String.Empty Then
                    Dim TxtExt As Asd.Extents3d = oDBText.GeometricExtents()
                    oDBText.Position = GetEnvItemIDTextPosition(oEnvelope, size, TxtExt.MaxPoint.X - TxtExt.MinPoint.X)
                Else
                    oDBText.Position = GetEnvItemIDTextPosition(oEnvelope, size, size)
                    oDBText.TextString = " "
                End If
                oDBText.LayerId = GetLayer(acDocument, acTrans, "ISO_TEX_POS")
            Else
                If oDBText.TextString <> String.Empty Then
                    Dim TxtExt As Asd.Extents3d = oDBText.GeometricExtents()
                    oDBText.Position = GetTextPosition(acTrans, oEnvelope, size, TxtExt.MaxPoint.X - TxtExt.MinPoint.X)
                Else
                    oDBText.Position = GetTextPosition(acTrans, oEnvelope, size, size)
                    oDBText.TextString = " "
                End If
                oDBText.LayerId = GetLayer(acDocument, acTrans, "ISO_TEX_DES")
            End If

            Dim acTexSty As Asd.TextStyleTable
            acTexSty = acTrans.GetObject(acDocument.Database.TextStyleTableId, Asd.OpenMode.ForRead)
            ' A missing EnvLineType style leaves the default style in place instead of abandoning
            ' the label.
            Try
                oDBText.TextStyleId = acTexSty("EnvLineType")
            Catch ex As Exception
            End Try
            oDBText.Visible = PropSpec.Visible

            oDBText.Justify = Asd.AttachmentPoint.BaseLeft
            AddEnvXdataToDisplayText(acDocument, acTrans, oDBText, oEnvelope.Handle.Value.ToString)

            oBTrecord.UpgradeOpen()
            oBTrecord.AppendEntity(oDBText)
            acTrans.AddNewlyCreatedDBObject(oDBText, True)
            ' The colour is taken from the drawing's current entity colour once the text belongs
            ' to the database.
            oDBText.Color = oDBText.Database.Cecolor
            oBTrecord.DowngradeOpen()
            Return oDBText.Handle.Value.ToString
        Catch ex As Exception

        End Try
        Return String.Empty
    End Function

    ''' <summary>
    ''' Model-space version of the property label. It always centres the text on its computed point
    ''' and always carries the HyDrawEnvelopeItem mark, which is where CheckNewEnvelope first finds
    ''' one.
    ''' </summary>
    Public Function AddEnvelopeOtherDisplayText(ByVal acTrans As Asd.Transaction, ByVal oEnvelope As Asd.Polyline, ByVal PropSpec As PropertySpec, ByVal size As Double) As String

        Try
            Dim acBlkTbl As Asd.BlockTable
            acBlkTbl = acTrans.GetObject(acDocument.Database.BlockTableId, Asd.OpenMode.ForWrite)
            Dim acBlkTblRec As Asd.BlockTableRecord
            acBlkTblRec = acTrans.GetObject(acBlkTbl(Asd.BlockTableRecord.ModelSpace), Asd.OpenMode.ForWrite)

            'Create a new text object
            Dim oDBText As New Asd.DBText()
            oDBText.SetDatabaseDefaults()
            oDBText.Height = size
            oDBText.TextString = PropSpec.Value.Trim
            oDBText.Rotation = 0

            If PropSpec.InternalName.ToUpperInvariant = "ITEMID" Then
                If oDBText.TextString <> String.Empty Then
                    Dim TxtExt As Asd.Extents3d = oDBText.GeometricExtents()
                    oDBText.Position = GetEnvItemIDTextPosition(oEnvelope, size, TxtExt.MaxPoint.X - TxtExt.MinPoint.X)
                Else
                    oDBText.Position = GetEnvItemIDTextPosition(oEnvelope, size, size)
                    oDBText.TextString = " "
                End If
                oDBText.LayerId = GetLayer(acDocument, acTrans, "ISO_TEX_POS")
            Else
                If oDBText.TextString <> String.Empty Then
                    Dim TxtExt As Asd.Extents3d = oDBText.GeometricExtents()
                    oDBText.Position = GetTextPosition(acTrans, oEnvelope, size, TxtExt.MaxPoint.X - TxtExt.MinPoint.X)
                Else
                    oDBText.Position = GetTextPosition(acTrans, oEnvelope, size, size)
                    oDBText.TextString = " "
                End If
                oDBText.LayerId = GetLayer(acDocument, acTrans, "ISO_TEX_DES")
            End If

            Dim acTexSty As Asd.TextStyleTable
            acTexSty = acTrans.GetObject(acDocument.Database.TextStyleTableId, Asd.OpenMode.ForRead)
            Try
                oDBText.TextStyleId = acTexSty("EnvLineType")
            Catch ex As Exception
            End Try
            oDBText.Visible = PropSpec.Visible

            oDBText.Justify = Asd.AttachmentPoint.MiddleCenter
            oDBText.AlignmentPoint = oDBText.Position
            ' While a reference is edited in place, the link uses the child envelope's handle. If
            ' none is found, the given envelope's handle is used.
            If IsRefEditMode(acDocument) Then
                Dim oNewEnvelope As Asd.Polyline = ReadChildDataUsingParentOrigin(oEnvelope, acDocument)
                If oNewEnvelope Is Nothing Then oNewEnvelope = oEnvelope

                AddEnvXdataToDisplayText(acDocument, acTrans, oDBText, oNewEnvelope.Handle.Value.ToString, PropSpec.InternalName)
            Else
                AddEnvXdataToDisplayText(acDocument, acTrans, oDBText, oEnvelope.Handle.Value.ToString, PropSpec.InternalName)
            End If

            ' The text is appended before its xdata is set, which works because the transaction
            ' still holds it open for write.
            acBlkTblRec.AppendEntity(oDBText)
            acTrans.AddNewlyCreatedDBObject(oDBText, True)

            'Add XDATA to the new entity
            Dim gTb As Asd.RegAppTable
            gTb = acTrans.GetObject(Asd.HostApplicationServices.WorkingDatabase.RegAppTableId, Asd.OpenMode.ForRead)
            If gTb.Has("HyDrawEnvelopeItem") = False Then
                Dim gTbRcd As New Asd.RegAppTableRecord
                gTbRcd.Name = "HyDrawEnvelopeItem"
                gTb.UpgradeOpen()
                gTb.Add(gTbRcd)
                acTrans.AddNewlyCreatedDBObject(gTbRcd, True)
                gTb.DowngradeOpen()
            End If
            gTb.Dispose()
            Dim ACD_XData As New Asd.ResultBuffer
            ACD_XData.Add(New Asd.TypedValue(1001, "HyDrawEnvelopeItem"))
            ACD_XData.Add(New Asd.TypedValue(1000, "Envelope"))
            oDBText.XData = ACD_XData
            oDBText.Color = oDBText.Database.Cecolor
            acBlkTblRec.DowngradeOpen()
            acBlkTbl.DowngradeOpen()
            Return oDBText.Handle.Value.ToString
        Catch ex As Exception

        End Try
        Return String.Empty
    End Function

    ''' <summary>
    ''' Reads the saved display settings from disk on every call. It returns the check status of the
    ''' entry in the third property group whose internal name matches. It returns False when the
    ''' file is missing or unreadable, the group is absent, or no name matches.
    ''' </summary>
    Public Function CheckConnectionDisplayPropertyVisiblity(ByVal intrnlName As String) As Boolean

        Dim setting As DisplaySettings = New DisplaySettings()
        If ObjCutility Is Nothing Then ObjCutility = New CUtility
        With ObjCutility
            Try
                Dim xs As Xml.Serialization.XmlSerializer = New Xml.Serialization.XmlSerializer(GetType(DisplaySettings))
                Dim file As String = .DispSettingsFile
                Dim sr As System.IO.StreamReader = Nothing

                ' Opens a file and uses it to read in the previously saved settings.
                sr = New System.IO.StreamReader(file)
                Try
                    setting = CType(xs.Deserialize(sr), DisplaySettings)
                Finally
                    sr.Close()
                End Try

                If (setting.Properties IsNot Nothing) Then

                    Dim ConnectionProp() As oProperty = Nothing
                    Try
                        ' The third group holds the connection properties. Too few groups throws
                        ' here and leaves ConnectionProp as Nothing.
                        ConnectionProp = setting.Properties(2).DisplayProperty
                    Catch ex As Exception
                    End Try

                    If Not IsNothing(ConnectionProp) Then
                        For m As Integer = 0 To ConnectionProp.Length - 1
                            If ConnectionProp(m).InternalName = intrnlName Then
                                ' The first matching entry decides the result, so later entries
                                ' with the same name are ignored.
                                Return ConnectionProp(m).CheckStatus
                            End If
                        Next
                    End If
                End If
            Catch ex As Exception
            End Try
        End With
        Return False

    End Function

    'Get Position of Envelopeitem Text
    Private Function GetEnvItemIDTextPosition(ByVal oEnvelope As Asd.Polyline, ByVal TextHeight As Double, ByVal TextWidth As Double) As AcGeom.Point3d
        ' Anchors on the envelope's third vertex, so the polyline needs at least three vertices.
        ' Example: vertex (100,50), height 2.5 and width 10 give X = 100 - 0.5 - 20 = 79.5 and Y =
        ' 50 + 3 = 53, with Z always 0.
        Dim oPosition As AcGeom.Point3d = oEnvelope.GetPoint3dAt(2)
        Dim OffsetX As Double = TextHeight * 0.2
        Return New AcGeom.Point3d(oPosition.X - OffsetX - (2 * TextWidth), oPosition.Y + (TextHeight * 1.2), 0)

    End Function


End Class

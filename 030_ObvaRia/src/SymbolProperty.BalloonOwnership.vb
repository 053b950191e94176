Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports HyDrawCAD2024_Utility
Imports HyDrawCAD_CommonFunction.Common
Imports HyDrawCAD_ObjectManager.ObjectsManager
Imports HyDrawCAD_ObjectManager.ShapeFileManage
Imports HyDrawCAD_Connection.HYDConnector
Imports HyDrawCAD_SymbolProperties

Partial Public Class SymbolProperty
    ''' <summary>
    ''' Finds the text entity for a tag through the envelope's "VESTHyDrawEnv" xdata and returns
    ''' the centre of that text's extents. The ByRef CurrentTextHandle reports the handle that
    ''' was used. If the xdata is missing or holds no matching attribute, a handle the caller
    ''' passed in is still tried. The function returns the default Point3d, the origin, when no
    ''' live text is found or anything throws.
    ''' </summary>
    Public Function GetEnvelopeAttributePosion(oEnvelope As Polyline, acTrans As Transaction, TagName As String, Optional ByRef CurrentTextHandle As String = "") As Point3d

        Try
            Dim SymbolxDataResBuffer As ResultBuffer
            Dim BalooncurrentSymbolValue As String
            Dim BalloonxDSymbolDoc As XDocument
            Dim BalloonDisplaytext As XElement
            Dim SymbolIDObjectDBItem As XAttribute

            Dim strPropertyTag As String = String.Empty
            Dim oProperty As Collection = New Collection
            Dim propertyName As String = String.Empty

            ' "Item#" is compared without regard to case, so "ITEM#" or "item#" also redirect
            ' the lookup to the ItemID attribute; any other tag is used as the attribute name
            ' unchanged.
            If (TagName.ToUpperInvariant() = "Item#".ToUpperInvariant()) Then
                propertyName = strItemIDIntName
            Else
                propertyName = TagName
            End If

            ' This inner Try keeps a parse failure from skipping the lookup below. Malformed
            ' XML, a missing buffer or a missing DisplayText element leaves CurrentTextHandle
            ' as the caller supplied it.
            Try
                SymbolxDataResBuffer = oEnvelope.GetXDataForApplication("VESTHyDrawEnv")

                If Not (SymbolxDataResBuffer Is Nothing) Then

                    BalooncurrentSymbolValue = GetStrFromBuffer(SymbolxDataResBuffer)
                    BalloonxDSymbolDoc = XDocument.Parse(BalooncurrentSymbolValue)
                    ' Indexing (0) throws when the XML has no DisplayText element; the inner
                    ' Catch absorbs that and the handle stays unchanged.
                    BalloonDisplaytext = BalloonxDSymbolDoc.Descendants(strDisplayText)(0)

                    ' The first attribute whose local name equals the property name, ignoring
                    ' case, wins; its value is taken as the handle string of the text entity.
                    For Each SymbolIDObjectDBItem In BalloonDisplaytext.Attributes
                        If (SymbolIDObjectDBItem.Name.LocalName.ToUpperInvariant() = propertyName.ToUpperInvariant()) Then
                            CurrentTextHandle = SymbolIDObjectDBItem.Value
                            Exit For
                        End If
                    Next

                End If
            Catch ex As Exception

            End Try

            Dim oObjectId As ObjectId
            ' The handle string is turned into an ObjectId here. The null and erased checks
            ' below decide whether a position is produced at all.
            oObjectId = GetObjectIDFromHandle(CurrentTextHandle)

            ' Both checks are needed before opening: a null id cannot be opened, and an erased
            ' text has no valid extents to centre on.
            If (Not oObjectId.IsNull And Not oObjectId.IsErased) Then
                Dim oTextEnttBG As DBText
                oTextEnttBG = acTrans.GetObject(oObjectId, OpenMode.ForRead)
                ' The midpoint of the text's geometric extents is used, and Z is forced to 0.
                ' Example: min (10,20) and max (30,26) give (20,23,0).
                Dim oMaxPt As Point3d = oTextEnttBG.GeometricExtents.MaxPoint
                Dim oMinPt As Point3d = oTextEnttBG.GeometricExtents.MinPoint
                Dim dDynWidth As Double = oMaxPt.X - oMinPt.X
                Dim dDynHeight As Double = oMaxPt.Y - oMinPt.Y
                GetEnvelopeAttributePosion = New Point3d(oMinPt.X + CDbl((oMaxPt.X - oMinPt.X) / 2), oMinPt.Y + CDbl(oMaxPt.Y - oMinPt.Y) / 2, 0)
                ' The text was opened only for reading inside the caller's transaction;
                ' nothing is modified.
                oTextEnttBG.Dispose()
                Exit Function
            End If
        Catch ex As Exception
        End Try
    End Function


    ''' <summary>
    ''' Reports whether balloon xdata points at a given symbol and tag. Only entries with the
    ''' tSymbolAttributes type code are decoded from bytes and parsed as XML. A match needs the
    ''' first SymbolID element to equal SymbolID exactly, with case counting, and the first Tag
    ''' element to equal TagName without regard to case. Entries that fail to parse or lack
    ''' those elements are skipped by the Catch, so the result is False unless some entry fully
    ''' matches.
    ''' </summary>
    Private Function isBalloonBelongsToSymbolNew(SymbolID As String, TagName As String, xDataResBuffer As ResultBuffer) As Boolean
        If xDataResBuffer Is Nothing Then
            Return False
        End If

        Dim SymbolxDataResBufferTypedVal As TypedValue
        Dim xdataEnumerator As ResultBufferEnumerator
        Dim xmlBalloonAttributes As String
        Dim balloonDocument As XDocument
        Dim SymbolIDBalloon As String
        Dim BalloonTagName As String
        xdataEnumerator = xDataResBuffer.GetEnumerator()
        While (xdataEnumerator.MoveNext())
            SymbolxDataResBufferTypedVal = xdataEnumerator.Current
            Try
                ' Entries with any other type code, such as the application-name entry, are
                ' passed over without parsing.
                If (SymbolxDataResBufferTypedVal.TypeCode = AttributeDetails.AttributeDataType.tSymbolAttributes) Then

                    ' The entry's Value is treated as a byte array holding the XML text.
                    xmlBalloonAttributes = ByteArrayToStr(SymbolxDataResBufferTypedVal.Value)
                    balloonDocument = XDocument.Parse(xmlBalloonAttributes)
                    SymbolIDBalloon = balloonDocument.Descendants("SymbolID")(0).Value

                    ' SymbolID uses plain string equality, so case and whitespace must match;
                    ' only the tag comparison below ignores case.
                    If (SymbolIDBalloon = SymbolID) Then
                        BalloonTagName = balloonDocument.Descendants("Tag")(0).Value
                        If (BalloonTagName.ToLowerInvariant() = TagName.ToLowerInvariant()) Then
                            Return True

                        End If

                    End If

                End If
            Catch ex As Exception
            End Try
        End While
        Return False
    End Function


    ''' <summary>
    ''' Same matching rules as the string overload above: a tSymbolAttributes entry must match
    ''' SymbolIDHandle exactly and TagName without regard to case. A null buffer or no full
    ''' match gives False.
    ''' </summary>
    Private Function isBalloonBelongsToRotatedSymbol(SymbolIDHandle As String, TagName As String, xDataResBuffer As ResultBuffer) As Boolean

        If xDataResBuffer Is Nothing Then

            Return False
        End If

        Dim SymbolxDataResBufferTypedVal As TypedValue
        Dim xdataEnumerator As ResultBufferEnumerator
        Dim xmlBalloonAttributes As String
        Dim balloonDocument As XDocument
        Dim SymbolIDBalloon As String
        Dim BalloonTagName As String
        xdataEnumerator = xDataResBuffer.GetEnumerator()
        While (xdataEnumerator.MoveNext())
            SymbolxDataResBufferTypedVal = xdataEnumerator.Current
            Try
                If (SymbolxDataResBufferTypedVal.TypeCode = AttributeDetails.AttributeDataType.tSymbolAttributes) Then

                    xmlBalloonAttributes = ByteArrayToStr(SymbolxDataResBufferTypedVal.Value)
                    balloonDocument = XDocument.Parse(xmlBalloonAttributes)
                    SymbolIDBalloon = balloonDocument.Descendants("SymbolID")(0).Value

                    ' The incoming string is compared exactly as given, so it must be in the
                    ' same form as the text stored in the SymbolID element.
                    If (SymbolIDBalloon = SymbolIDHandle) Then
                        BalloonTagName = balloonDocument.Descendants("Tag")(0).Value
                        If (BalloonTagName.ToLowerInvariant() = TagName.ToLowerInvariant()) Then
                            Return True
                        End If


                    End If

                End If
            Catch ex As Exception
            End Try
        End While
        Return False
    End Function

    ''' <summary>
    ''' Overload taking an AutoCAD Handle. Its numeric Value is formatted with Long.ToString,
    ''' which is decimal: a handle whose value is 42 is compared against the text "42". The
    ''' stored SymbolID must therefore be in decimal form for a match. The tag test ignores
    ''' case, and failing entries are skipped.
    ''' </summary>
    Private Function isBalloonBelongsToSymbol(SymbolID As Handle, TagName As String, xDataResBuffer As ResultBuffer) As Boolean

        If xDataResBuffer Is Nothing Then

            Return False
        End If

        Dim SymbolxDataResBufferTypedVal As TypedValue
        Dim xdataEnumerator As ResultBufferEnumerator
        Dim xmlBalloonAttributes As String
        Dim balloonDocument As XDocument
        Dim SymbolIDBalloon As String
        Dim BalloonTagName As String
        xdataEnumerator = xDataResBuffer.GetEnumerator()
        While (xdataEnumerator.MoveNext())
            SymbolxDataResBufferTypedVal = xdataEnumerator.Current
            Try
                If (SymbolxDataResBufferTypedVal.TypeCode = AttributeDetails.AttributeDataType.tSymbolAttributes) Then

                    xmlBalloonAttributes = ByteArrayToStr(SymbolxDataResBufferTypedVal.Value)
                    balloonDocument = XDocument.Parse(xmlBalloonAttributes)
                    SymbolIDBalloon = balloonDocument.Descendants("SymbolID")(0).Value

                    ' Handle.Value is a Long, so this compares against its decimal digits, not
                    ' the hexadecimal handle text.
                    If (SymbolIDBalloon = SymbolID.Value.ToString) Then
                        BalloonTagName = balloonDocument.Descendants("Tag")(0).Value
                        If (BalloonTagName.ToLowerInvariant() = TagName.ToLowerInvariant()) Then
                            Return True

                        End If

                    End If

                End If
            Catch ex As Exception
            End Try
        End While
        Return False

    End Function


    ''' <summary>
    ''' Finds the first tSymbolAttributes entry whose SymbolID equals SymbolID exactly and
    ''' copies that entry's Tag text into TagName. TagName is written only on a True result; on
    ''' False it keeps the caller's value.
    ''' </summary>
    Private Function isBalloonBelongsToSymbolNew(SymbolID As String, xDataResBuffer As ResultBuffer, ByRef TagName As String) As Boolean
        If xDataResBuffer Is Nothing Then
            Return False
        End If

        Dim SymbolxDataResBufferTypedVal As TypedValue
        Dim xdataEnumerator As ResultBufferEnumerator
        Dim xmlBalloonAttributes As String
        Dim balloonDocument As XDocument
        Dim SymbolIDBalloon As String
        Dim BalloonTagName As String
        xdataEnumerator = xDataResBuffer.GetEnumerator()
        While (xdataEnumerator.MoveNext())
            SymbolxDataResBufferTypedVal = xdataEnumerator.Current
            Try
                If (SymbolxDataResBufferTypedVal.TypeCode = AttributeDetails.AttributeDataType.tSymbolAttributes) Then

                    xmlBalloonAttributes = ByteArrayToStr(SymbolxDataResBufferTypedVal.Value)
                    balloonDocument = XDocument.Parse(xmlBalloonAttributes)
                    SymbolIDBalloon = balloonDocument.Descendants("SymbolID")(0).Value

                    If (SymbolIDBalloon = SymbolID) Then
                        ' If the matching entry has no Tag element, indexing throws here
                        ' before TagName is written; the Catch then moves on to the next
                        ' entry.
                        BalloonTagName = balloonDocument.Descendants("Tag")(0).Value
                        TagName = BalloonTagName

                        Return True
                    End If

                End If
            Catch ex As Exception
            End Try
        End While
        Return False
    End Function

    ''' <summary>
    ''' Handle-based form of the tag-returning lookup. The handle's Value is compared in decimal
    ''' form, and the first matching entry's Tag text is returned through TagName.
    ''' </summary>
    Private Function isBalloonBelongsToSymbol(SymbolID As Handle, xDataResBuffer As ResultBuffer, ByRef TagName As String) As Boolean
        If xDataResBuffer Is Nothing Then
            Return False
        End If

        Dim SymbolxDataResBufferTypedVal As TypedValue
        Dim xdataEnumerator As ResultBufferEnumerator
        Dim xmlBalloonAttributes As String
        Dim balloonDocument As XDocument
        Dim SymbolIDBalloon As String
        Dim BalloonTagName As String
        xdataEnumerator = xDataResBuffer.GetEnumerator()
        While (xdataEnumerator.MoveNext())
            SymbolxDataResBufferTypedVal = xdataEnumerator.Current
            Try
                If (SymbolxDataResBufferTypedVal.TypeCode = AttributeDetails.AttributeDataType.tSymbolAttributes) Then

                    xmlBalloonAttributes = ByteArrayToStr(SymbolxDataResBufferTypedVal.Value)
                    balloonDocument = XDocument.Parse(xmlBalloonAttributes)
                    SymbolIDBalloon = balloonDocument.Descendants("SymbolID")(0).Value

                    If (SymbolIDBalloon = SymbolID.Value.ToString) Then
                        BalloonTagName = balloonDocument.Descendants("Tag")(0).Value
                        TagName = BalloonTagName
                        Return True
                    End If

                End If
            Catch ex As Exception
            End Try
        End While
        Return False
    End Function

    ''' <summary>
    ''' Matches on symbol identity alone: True as soon as any tSymbolAttributes entry's SymbolID
    ''' equals the handle's decimal value, whatever its tag.
    ''' </summary>
    Private Function isBalloonBelongsToSymbol(SymbolID As Handle, xDataResBuffer As ResultBuffer) As Boolean
        If xDataResBuffer Is Nothing Then
            Return False
        End If

        Dim SymbolxDataResBufferTypedVal As TypedValue
        Dim xdataEnumerator As ResultBufferEnumerator
        Dim xmlBalloonAttributes As String
        Dim balloonDocument As XDocument
        Dim SymbolIDBalloon As String
        xdataEnumerator = xDataResBuffer.GetEnumerator()
        While (xdataEnumerator.MoveNext())
            SymbolxDataResBufferTypedVal = xdataEnumerator.Current
            Try
                If (SymbolxDataResBufferTypedVal.TypeCode = AttributeDetails.AttributeDataType.tSymbolAttributes) Then

                    xmlBalloonAttributes = ByteArrayToStr(SymbolxDataResBufferTypedVal.Value)
                    balloonDocument = XDocument.Parse(xmlBalloonAttributes)
                    SymbolIDBalloon = balloonDocument.Descendants("SymbolID")(0).Value

                    If (SymbolIDBalloon = SymbolID.Value.ToString) Then
                        Return True
                    End If

                End If
            Catch ex As Exception
            End Try
        End While
        Return False
    End Function

    ''' <summary>
    ''' Opens the entity by id in its own open-close transaction and returns the BalloonType
    ''' text from the first tSymbolAttributes entry under the balloon application name that
    ''' parses and has a BalloonType element. An entity without that xdata gives an empty
    ''' string.
    ''' </summary>
    Private Function GetEnvelopeBalloonType(SymbolID As ObjectId, AccessoryBalloon As Boolean) As String
        Dim objectEnumerator As ResultBufferEnumerator
        Dim xDataResBuffer As ResultBuffer
        Dim SymbolxDataResBufferTypedVal As TypedValue
        Dim xmlSymbolAttributes As String
        Dim SymbolDocument As XDocument
        Dim BalloonType As String
        Dim acEntity As Entity
        Dim BalloonTyperet As String = String.Empty
        ' The Using block disposes the transaction on every exit path, including the early
        ' Returns inside the loop that skip Commit; the entity was opened read-only, so
        ' nothing is lost.
        Using acOpenCloneTrans As OpenCloseTransaction = acDocument.Database.TransactionManager.StartOpenCloseTransaction()
            Try
                acEntity = acOpenCloneTrans.GetObject(SymbolID, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead)
                xDataResBuffer = acEntity.GetXDataForApplication(BalloonXdataAppName)
                If xDataResBuffer Is Nothing Then
                    Return String.Empty
                End If

                objectEnumerator = xDataResBuffer.GetEnumerator()
                While (objectEnumerator.MoveNext())
                    SymbolxDataResBufferTypedVal = objectEnumerator.Current
                    Try
                        If (SymbolxDataResBufferTypedVal.TypeCode = AttributeDetails.AttributeDataType.tSymbolAttributes) Then
                            xmlSymbolAttributes = ByteArrayToStr(SymbolxDataResBufferTypedVal.Value)
                            SymbolDocument = XDocument.Parse(xmlSymbolAttributes)
                            ' Only the first entry that yields a BalloonType is used. An entry
                            ' that fails to parse or lacks the element throws here and is
                            ' skipped by the inner Catch.
                            Return SymbolDocument.Descendants("BalloonType")(0).Value
                        End If
                    Catch ex As Exception
                    End Try
                End While
                acOpenCloneTrans.Commit()
            Catch
                ' This is reached when opening the id fails, for example for an invalid id, or
                ' when reading the xdata throws.
                acOpenCloneTrans.Abort()
            End Try
        End Using
        Return BalloonTyperet

    End Function

    ''' <summary>
    ''' Same lookup for an entity the caller already has open, so no transaction is started
    ''' here. A missing buffer or no usable tSymbolAttributes entry gives an empty string.
    ''' </summary>
    Private Function GetEnvelopeBalloonType(acEntity As Entity, AccessoryBalloon As Boolean) As String
        Dim xDataResBuffer As ResultBuffer
        Dim SymbolxDataResBufferTypedVal As TypedValue
        Dim xmlSymbolAttributes As String
        Dim SymbolDocument As XDocument
        Dim BalloonTyperet As String = String.Empty
        ' The entity must be open in the caller's transaction for its xdata to be readable.
        xDataResBuffer = acEntity.GetXDataForApplication(BalloonXdataAppName)
        If xDataResBuffer Is Nothing Then
            Return String.Empty
        End If

        Dim objectEnumerator As ResultBufferEnumerator
        objectEnumerator = xDataResBuffer.GetEnumerator()
        While (objectEnumerator.MoveNext())
            SymbolxDataResBufferTypedVal = objectEnumerator.Current
            Try
                If (SymbolxDataResBufferTypedVal.TypeCode = AttributeDetails.AttributeDataType.tSymbolAttributes) Then
                    xmlSymbolAttributes = ByteArrayToStr(SymbolxDataResBufferTypedVal.Value)
                    SymbolDocument = XDocument.Parse(xmlSymbolAttributes)
                    Return SymbolDocument.Descendants("BalloonType")(0).Value
                End If
            Catch ex As Exception
            End Try
        End While
        Return String.Empty
    End Function

    ''' <summary>
    ''' Same BalloonType extraction for a buffer the caller has already fetched. It returns an
    ''' empty string when the buffer is Nothing or no tSymbolAttributes entry parses with a
    ''' BalloonType element.
    ''' </summary>
    Private Function GetBalloonTypeFromXdata(xDataResBuffer As ResultBuffer) As String
        If xDataResBuffer Is Nothing Then
            Return String.Empty
        End If
        Dim SymbolxDataResBufferTypedVal As TypedValue
        Dim xdataEnumerator As ResultBufferEnumerator
        Dim xmlBalloonAttributes As String
        Dim balloonDocument As XDocument

        Dim BalloonTagName As String
        xdataEnumerator = xDataResBuffer.GetEnumerator()
        While (xdataEnumerator.MoveNext())
            SymbolxDataResBufferTypedVal = xdataEnumerator.Current
            Try
                If (SymbolxDataResBufferTypedVal.TypeCode = AttributeDetails.AttributeDataType.tSymbolAttributes) Then
                    xmlBalloonAttributes = ByteArrayToStr(SymbolxDataResBufferTypedVal.Value)
                    balloonDocument = XDocument.Parse(xmlBalloonAttributes)
                    BalloonTagName = balloonDocument.Descendants("BalloonType")(0).Value
                    Return BalloonTagName
                End If
            Catch ex As Exception
            End Try
        End While
        Return String.Empty
    End Function


    ''' <summary>
    ''' Draws one balloon outline of the requested shape around centre, sized from the text's
    ''' Width and Height plus a margin that depends on the drawing unit. The document is locked
    ''' and the outline is added in a single transaction. It goes into model space or, for a
    ''' sub-system child, into the block that owns oEntity. The new entity's id is returned.
    ''' </summary>
    Private Function DrawItemIDBalloon(center As Point3d, Width As Double, Height As Double, BalloonType As Settings.EnumBalloonType, oEntity As Entity, IsSubSystemChild As Boolean) As ObjectId

        ' A new ObjectId is the null id. It is what callers receive when BalloonType matches
        ' no case below or the work fails before an entity is appended.
        Dim ObjID As ObjectId = New ObjectId()

        If ObjSettingsutility Is Nothing Then
            ObjSettingsutility = CUtility.ReadData(acDocument)
        End If

        Dim dblExtendlen As Double
        ' The margin added around the text depends only on whether DrawingUnit is 1: then
        ' 0.05, otherwise 1.0. Each shape applies it a different number of times.
        If (ObjSettingsutility.DrawingUnit = Settings.EnumUnitType.kImperial) Then
            dblExtendlen = 0.05
        Else
            dblExtendlen = 1.0
        End If

        '' Get the current document and database
        Using acLckDoc As DocumentLock = acDocument.LockDocument()
            ' The transaction is started inside the document lock so that all writes happen
            ' while the lock is held; the Using block disposes it after Commit or Abort.
            Dim acTrans As Transaction = acDocument.Database.TransactionManager.StartTransaction()
            Using (acTrans)
                Try
                    ' Open the Block table for write
                    Dim acBlkTbl As BlockTable
                    acBlkTbl = acTrans.GetObject(acDocument.Database.BlockTableId, OpenMode.ForWrite)

                    ' Open the Block table record Model space for write
                    Dim acBlkTblRec As BlockTableRecord
                    ' Model space is the default owner. It is opened for write even when the
                    ' shape ends up in a sub-system block.
                    acBlkTblRec = acTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite)


                    ' Every balloon shape is placed on the layer id returned for
                    ' "ISO_TEX_POS".
                    Dim LayerIDEnv As ObjectId = MInsertSymbol.GetLayer(acDocument, acTrans, "ISO_TEX_POS")


                    Dim BalloonCircle As Circle
                    Dim BalloonEllipse As Ellipse
                    Dim pentagon As Polyline2d
                    Dim hexagon As Polyline2d
                    Dim triangle As Polyline2d
                    Select Case BalloonType
                        Case Settings.EnumBalloonType.kCircle

                            Dim radius As Double

                            ' The circle's radius is half the larger of Width and Height plus
                            ' one margin. Example: width 8, height 3 and DrawingUnit 1 give 4
                            ' + 0.05 = 4.05; any other unit gives 5.
                            If Height > Width Then
                                radius = Height / 2
                            Else
                                radius = Width / 2
                            End If

                            radius += dblExtendlen * 1
                            BalloonCircle = New Circle(center, Vector3d.ZAxis, radius)
                            BalloonCircle.LayerId = LayerIDEnv

                            ' For a sub-system child, the balloon goes into the block record
                            ' that owns oEntity, so it sits beside that symbol rather than in
                            ' model space. oEntity is only used on this path. The record is
                            ' opened for read and then upgraded to write before appending.
                            If (IsSubSystemChild) Then
                                Dim SubSystemBlock As BlockTableRecord = acTrans.GetObject(oEntity.OwnerId, OpenMode.ForRead)
                                SubSystemBlock.UpgradeOpen()
                                ObjID = SubSystemBlock.AppendEntity(BalloonCircle)
                                SubSystemBlock.Dispose()

                            Else
                                ObjID = acBlkTblRec.AppendEntity(BalloonCircle)
                            End If

                            ' Registering the new entity with the transaction is what makes
                            ' Commit keep it and Abort discard it.
                            acTrans.AddNewlyCreatedDBObject(BalloonCircle, True)
                        Case Settings.EnumBalloonType.kOval

                            ' The ratio passed to the Ellipse constructor comes from the
                            ' unpadded Height/Width, raised to at least 0.5 and capped at 1. The
                            ' major half-axis is half the larger padded dimension. Example: width 10, height 3,
                            ' unit not 1: 0.3 becomes 0.5, and the padded width 12 gives a
                            ' major radius of 6, so the minor radius is 3.
                            Dim YRadius As Double = Height / Width
                            If YRadius < 0.5 Then
                                YRadius = 0.5
                            ElseIf YRadius > 1 Then
                                YRadius = 1
                            End If

                            ' Width receives the margin twice, once for each side, before the
                            ' major axis vector is built from it.
                            Width = Width + dblExtendlen * 2
                            Height = Height + dblExtendlen * 2

                            BalloonEllipse = New Ellipse(center, Vector3d.ZAxis, New Vector3d(Math.Max(Width, Height) / 2, 0, 0), YRadius, 0, 0)
                            BalloonEllipse.LayerId = LayerIDEnv
                            If (IsSubSystemChild) Then
                                Dim SubSystemBlock As BlockTableRecord = acTrans.GetObject(oEntity.OwnerId, OpenMode.ForRead)
                                SubSystemBlock.UpgradeOpen()
                                ObjID = SubSystemBlock.AppendEntity(BalloonEllipse)
                                SubSystemBlock.Dispose()

                            Else
                                ObjID = acBlkTblRec.AppendEntity(BalloonEllipse)
                            End If
                            acTrans.AddNewlyCreatedDBObject(BalloonEllipse, True)
                        Case Settings.EnumBalloonType.kRectangle

                            ' The rectangle adds a single margin to each dimension and centres
                            ' it on centre. Example: 6 by 2 with unit not 1 becomes 7 by 3,
                            ' with corners from (-3.5,-1.5) to (3.5,1.5) relative to centre.
                            Width = Width + dblExtendlen * 1
                            Height = Height + dblExtendlen * 1

                            ' The corners run counter-clockwise from bottom-left; the closed
                            ' polyline supplies the fourth side back to the start.
                            Dim points As Point3dCollection = New Point3dCollection()
                            points.Add(New Point3d(center.X - Width / 2, center.Y - Height / 2, 0))
                            points.Add(New Point3d(center.X + Width / 2, center.Y - Height / 2, 0))
                            points.Add(New Point3d(center.X + Width / 2, center.Y + Height / 2, 0))
                            points.Add(New Point3d(center.X - Width / 2, center.Y + Height / 2, 0))
                            ' There is one zero bulge per vertex, so every side is straight.
                            Dim bulges As DoubleCollection = New DoubleCollection()
                            bulges.Add(0)
                            bulges.Add(0)
                            bulges.Add(0)
                            bulges.Add(0)

                            ' The arguments are: simple polyline, vertices, elevation 0,
                            ' closed, start and end widths 0, and one bulge per vertex.
                            Dim pline As Polyline2d = New Polyline2d(Poly2dType.SimplePoly, points, 0, True, 0, 0, bulges)
                            pline.LayerId = LayerIDEnv

                            If (IsSubSystemChild) Then
                                Dim SubSystemBlock As BlockTableRecord = acTrans.GetObject(oEntity.OwnerId, OpenMode.ForRead)
                                SubSystemBlock.UpgradeOpen()
                                ObjID = SubSystemBlock.AppendEntity(pline)
                                SubSystemBlock.Dispose()

                            Else
                                ObjID = acBlkTblRec.AppendEntity(pline)
                            End If

                            acTrans.AddNewlyCreatedDBObject(pline, True)

                        Case Settings.EnumBalloonType.kHexagon

                            ' Only Height receives the margin. The straight edges span
                            ' Width/2.25 each side of centre.
                            Width = Width
                            Height = Height + dblExtendlen * 1

                            Dim widthratio As Double = 2.25

                            Dim pointsEnvelope As Point3dCollection = New Point3dCollection()
                            pointsEnvelope.Add(New Point3d(center.X - Width / widthratio, center.Y - Height / 2, 0))
                            pointsEnvelope.Add(New Point3d(center.X + Width / widthratio, center.Y - Height / 2, 0))
                            pointsEnvelope.Add(New Point3d(center.X + Width / widthratio, center.Y + Height / 2, 0))
                            pointsEnvelope.Add(New Point3d(center.X - Width / widthratio, center.Y + Height / 2, 0))
                            ' A bulge of 1 makes a semicircle on the segment starting at that
                            ' vertex: the right side (bottom-right to top-right) and the
                            ' closing left side (top-left to bottom-left). The ends bow
                            ' outward by Height/2. Example: width 9, height 2, unit not 1:
                            ' straight edges from -4 to 4, arcs of radius 1.5, overall width
                            ' 11.
                            Dim bulgesEnvelope As DoubleCollection = New DoubleCollection()
                            bulgesEnvelope.Add(0)
                            bulgesEnvelope.Add(1)
                            bulgesEnvelope.Add(0)
                            bulgesEnvelope.Add(1)
                            hexagon = New Polyline2d(Poly2dType.SimplePoly, pointsEnvelope, 0, True, 0, 0, bulgesEnvelope)
                            hexagon.LayerId = LayerIDEnv


                            If (IsSubSystemChild) Then
                                Dim SubSystemBlock As BlockTableRecord = acTrans.GetObject(oEntity.OwnerId, OpenMode.ForRead)
                                SubSystemBlock.UpgradeOpen()
                                ObjID = SubSystemBlock.AppendEntity(hexagon)
                                SubSystemBlock.Dispose()

                            Else
                                ObjID = acBlkTblRec.AppendEntity(hexagon)
                            End If

                            acTrans.AddNewlyCreatedDBObject(hexagon, True)

                        ' Half the padded width gives radius. h = radius/0.866 is the vertical
                        ' side length, and b = sqrt(h² - radius²) is the rise from each side's
                        ' end to the top or bottom point. b is real because h exceeds radius
                        ' whenever radius is positive. Example: width 9, unit not 1 gives
                        ' radius 5, h about 5.774 and b about 2.887, so the points sit about
                        ' 5.774 above and below centre.
                        Case Settings.EnumBalloonType.Pentagon

                            Width = Width + dblExtendlen * 1
                            Dim radius As Double = Width / 2
                            Dim h As Double = radius / 0.866

                            Dim b As Double = Math.Sqrt(h * h - radius * radius)

                            Dim ymin As Double = center.Y - (h / 2 + b)
                            Dim ymax As Double = center.Y + (h / 2 + b)
                            Height = Height + dblExtendlen * 1

                            ' There are six vertices: bottom point, lower-left, upper-left,
                            ' top point, upper-right, lower-right. Because ymax - b equals
                            ' centre.Y + h/2, the right side mirrors the left.
                            Dim pointsEnvelope As Point3dCollection = New Point3dCollection()
                            pointsEnvelope.Add(New Point3d(center.X, ymin, 0))
                            pointsEnvelope.Add(New Point3d(center.X - radius, center.Y - h / 2, 0))
                            pointsEnvelope.Add(New Point3d(center.X - radius, center.Y - h / 2 + h, 0))
                            pointsEnvelope.Add(New Point3d(center.X, ymax, 0))
                            pointsEnvelope.Add(New Point3d(center.X + radius, ymax - b, 0))
                            pointsEnvelope.Add(New Point3d(center.X + radius, ymax - b - h, 0))
                            ' There is one zero bulge for each of the six vertices, so every
                            ' edge is straight.
                            Dim bulgesEnvelope As DoubleCollection = New DoubleCollection()
                            bulgesEnvelope.Add(0)
                            bulgesEnvelope.Add(0)
                            bulgesEnvelope.Add(0)
                            bulgesEnvelope.Add(0)
                            bulgesEnvelope.Add(0)
                            bulgesEnvelope.Add(0)
                            pentagon = New Polyline2d(Poly2dType.SimplePoly, pointsEnvelope, 0, True, 0, 0, bulgesEnvelope)
                            pentagon.LayerId = LayerIDEnv

                            If (IsSubSystemChild) Then
                                Dim SubSystemBlock As BlockTableRecord = acTrans.GetObject(oEntity.OwnerId, OpenMode.ForRead)
                                SubSystemBlock.UpgradeOpen()
                                ObjID = SubSystemBlock.AppendEntity(pentagon)
                                SubSystemBlock.Dispose()

                            Else
                                ObjID = acBlkTblRec.AppendEntity(pentagon)
                            End If

                            acTrans.AddNewlyCreatedDBObject(pentagon, True)
                    End Select

                    ' Commit runs only after the chosen shape has been appended and
                    ' registered. When BalloonType matches no case, the commit adds nothing.
                    acTrans.Commit()
                Catch ex As Exception
                    ' Any exception while opening tables, getting the layer or building the
                    ' shape rolls back the whole transaction, so no partial balloon stays in
                    ' the drawing.
                    acTrans.Abort()

                End Try
            End Using
        End Using

        ' The caller gets the id assigned by AppendEntity, or the null id when no shape was
        ' appended.
        Return ObjID
    End Function
End Class

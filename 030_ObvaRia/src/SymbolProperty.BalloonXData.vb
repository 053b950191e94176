Imports System.Xml.XPath
Imports System.Xml.Serialization
Imports System.Text
Imports CalvaTec.Settings
Imports HyDrawCAD2024_Utility.Settings
Imports HyDrawCAD_Connections.Connection
Imports HyDrawCAD_CommonFunction.CommonFunction
Imports HyDrawCAD_ObjectsManager.ObjectsManager
Imports HyDraw.UnitConverter.UnitConvert
Imports HyDrawCAD2024_Utility.Utility
Imports TalvaBex.DataInterface

Imports acApp = Autodesk.AutoCAD.ApplicationServices.Core.Application
Imports Autodesk.AutoCAD.ApplicationServices

Imports Autodesk.AutoCAD.Runtime

Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Colors

Imports HyDrawCAD_DesignNote.DesignNote
Imports OpenMode = Autodesk.AutoCAD.DatabaseServices.OpenMode
Imports ObjectId = Autodesk.AutoCAD.DatabaseServices.ObjectId

Partial Public Class SymbolProperty

    ''' <summary>
    ''' Re-points the display texts of an envelope to the envelope's current handle. It opens the
    ''' envelope's owner block record for write, scans all its entities, and rewrites the
    ''' HyDrawEnvText XData of every DBText whose stored envelope handle equals
    ''' oEntOriginalHandle(oEnvelope). It does not stop at the first match, and an error on one
    ''' entity only skips that entity.
    ''' </summary>
    Private Sub UpdateEnvDbTextXData(ByVal acTrans As Transaction, ByVal oEnvelope As Polyline)
        Dim blkId As ObjectId = oEnvelope.BlockId
        Dim acBlkTblRec As BlockTableRecord
        acBlkTblRec = acTrans.GetObject(blkId, OpenMode.ForWrite)
        Dim acBlkTblRecEnum As BlockTableRecordEnumerator
        acBlkTblRecEnum = acBlkTblRec.GetEnumerator()
        ' Computed once before the loop because the comparison value is the same for every entity
        ' scanned.
        Dim strOrigHandle As String = oEntOriginalHandle(oEnvelope)
        Do While acBlkTblRecEnum.MoveNext() = True
            Dim acEnt As Entity = acTrans.GetObject(acBlkTblRecEnum.Current, OpenMode.ForRead)
            Try
                If TypeOf acEnt Is DBText Then
                    Dim resBuf As ResultBuffer = acEnt.GetXDataForApplication(DisplayTextAppName)
                    If resBuf IsNot Nothing Then
                        Dim acDBText As DBText = acEnt
                        Dim EnvHandleOfDisplayText As String = GetEnvHandleOfDisplayText(acDBText)
                        ' Only labels tied to this envelope's original handle are rewritten; texts
                        ' of other envelopes in the same block keep their XData.
                        If strOrigHandle = EnvHandleOfDisplayText Then
                            Dim acRegAppTbl As RegAppTable
                            acRegAppTbl = acTrans.GetObject(acDocument.Database.RegAppTableId, OpenMode.ForWrite)

                            ' The application name must be registered in the RegApp table before
                            ' XData carrying it can be assigned to an entity.
                            If acRegAppTbl.Has(DisplayTextAppName) = False Then
                                Dim acRegAppTblRec As New RegAppTableRecord
                                acRegAppTblRec.Name = DisplayTextAppName

                                acRegAppTbl.Add(acRegAppTblRec)

                                acTrans.AddNewlyCreatedDBObject(acRegAppTblRec, True)
                            End If
                            acRegAppTbl.DowngradeOpen()

                            Dim oDoc As New XDocument

                            Dim LastElement As New XElement(strDisplayText)
                            ' Handle.Value is a Long, so the attribute holds the decimal form; a
                            ' handle shown as 2A in hex is written as EnvelopeHandle="42".
                            LastElement.Add(New XAttribute(strEnvelopeHandle, oEnvelope.Handle.Value.ToString))

                            oDoc.Add(LastElement)
                            Dim xDocString As String = oDoc.ToString

                            Dim resbuff As New ResultBuffer
                            resbuff.Add(New TypedValue(1001, DisplayTextAppName))
                            Dim utf8 As New System.Text.UTF8Encoding()

                            ' The whole XML string goes into a single 1004 binary chunk after the
                            ' 1001 application name, which is the layout the readers in this class
                            ' expect.
                            resbuff.Add(New TypedValue(1004, utf8.GetBytes(xDocString)))

                            ' The text was opened for read in the loop, so it is upgraded only for
                            ' the XData write and downgraded again straight after.
                            acDBText.UpgradeOpen()
                            acDBText.XData = resbuff
                            acDBText.DowngradeOpen()
                        End If
                    End If
                End If
            Catch

            End Try
        Loop
    End Sub

    ''' <summary>
    ''' Finds the label text tied to an envelope and returns, through ByRef arguments, the text's
    ''' ObjectId, the balloon centre, and the balloon width and height. The link comes from the
    ''' envelope's VESTHyDrawEnv XML, where each attribute of the first DisplayText element maps a
    ''' tag name to a text handle. If no attribute leads to a readable DBText, all outputs keep the
    ''' values the caller passed in.
    ''' </summary>
    Private Sub GetEnvBalloonGeometryData(ByRef AttriButeObjId As ObjectId, ByRef ballooncenter As Point3d, ByRef Width As Double, ByRef Height As Double, TagName As String, oEnvelope As Polyline, acTrans As Transaction)
        Dim resBuf As ResultBuffer = oEnvelope.GetXDataForApplication("VESTHyDrawEnv")
        If resBuf IsNot Nothing Then
            Dim xmlstring As String = MInsertSymbol.GetStrFromBuffer(resBuf)
            Dim doc As XDocument = XDocument.Parse(xmlstring)

            ' In Visual Basic, indexing a sequence returns Nothing when it is empty, so an
            ' envelope without a DisplayText element skips the whole search.
            Dim MySymbolElement As XElement = doc.Descendants(strDisplayText)(0)
            If MySymbolElement IsNot Nothing Then
                For Each att As XAttribute In MySymbolElement.Attributes
                    ' Tag matching ignores case, so an attribute named item# matches the tag
                    ' ITEM#.
                    If att.Name.LocalName.ToUpperInvariant = TagName.ToUpperInvariant Then
                        Dim DisplayTextHandle As String = att.Value
                        'If a block is in refedit mode when title block is inserted the handle
                        'values of displaytext retrieved from envelope is incorrect because
                        'under refedit the ids are changed
                        'if reference block is in refedit mode the use the below code to get
                        'the handle values
                        If IsRefEditMode(acDocument) Then
                            ' During in-place block editing the handle from the XML is replaced by
                            ' one looked up by tag name in the collection built for the refedit
                            ' copy of the envelope; when the collection has no such key, its
                            ' indexer throws and the handle becomes empty.
                            Dim oEnvInRefEdit As Polyline = ReadChildDataUsingParentOrigin(oEnvelope, acDocument)
                            Dim [Handles] As Collection = GetEnvDisplayTextHandlesInRefEditMode(oEnvInRefEdit)
                            Try
                                DisplayTextHandle = [Handles](TagName)
                            Catch
                                DisplayTextHandle = ""
                            End Try

                        End If
                        'till this point
                        Dim DisplayTextObjid As ObjectId = GetObjectIDFromHandle(DisplayTextHandle)
                        ' A handle that resolves to a null or erased id is skipped and the loop
                        ' moves on to the next attribute.
                        If (Not DisplayTextObjid.IsNull) And (Not DisplayTextObjid.IsErased) Then
                            Try
                                Dim textobj As DBObject = acTrans.GetObject(DisplayTextObjid, OpenMode.ForRead)
                                If TypeOf textobj Is DBText Then
                                    Dim atr As DBText = textobj
                                    ' The clone is never added to the database; it is only
                                    ' measured, so the real text is left unchanged.
                                    Dim attrcl As DBText = atr.Clone()

                                    ' The trimmed text is replaced by the same number of "6"
                                    ' characters, so the size depends only on the character count;
                                    ' " 12A " trims to 3 characters and is measured as "666".
                                    Dim numbr As Integer = atr.TextString.Trim.Length
                                    Dim newtxt As String = String.Empty
                                    For mm As Integer = 1 To numbr
                                        newtxt += "6"
                                    Next
                                    attrcl.TextString = newtxt
                                    ' Realigning the clone makes its geometric extents reflect the
                                    ' substituted string when the text is not left-justified.
                                    attrcl.AdjustAlignment(atr.Database)

                                    Dim attrext As Autodesk.AutoCAD.DatabaseServices.Extents3d = attrcl.GeometricExtents
                                    Dim maxpoint As Autodesk.AutoCAD.Geometry.Point3d = attrext.MaxPoint
                                    Dim minpoint As Autodesk.AutoCAD.Geometry.Point3d = attrext.MinPoint
                                    attrcl.Dispose()

                                    ' Text that lives directly in model space already has world
                                    ' extents, so the refedit transform below applies only to text
                                    ' owned by a block.
                                    If Not atr.BlockName.ToLowerInvariant.Equals("*Model_Space".ToLowerInvariant) Then

                                        ' In refedit mode the extents are mapped through the
                                        ' transform of a reference to the long transaction's
                                        ' origin block, so the balloon is placed where the edited
                                        ' text appears in the drawing.
                                        If IsRefEditMode(acDocument) Then

                                            'Start a Transaction

                                            Dim curlngtrans As ObjectId = acApp.LongTransactionManager.CurrentLongTransactionFor(acDocument)
                                            'Lock the Current Document
                                            Using docLock As DocumentLock = acDocument.LockDocument()
                                                'Access the locked database
                                                'Wrap this code into a Try/Catch so that
                                                'it does not exit on error.
                                                Try
                                                    'Check if the instance is Database or a LongTransaction
                                                    If (curlngtrans = ObjectId.Null) Then
                                                        'Code to handle if instance is Database. Not needed
                                                    Else
                                                        'Code to handle if instance is a LongTransaction
                                                        Dim curlng As LongTransaction = curlngtrans.GetObject(OpenMode.ForWrite)

                                                        'Code to get original blockreference
                                                        Dim blkorgbtrid As ObjectId = curlng.OriginBlock ' Original Block Table Record

                                                        ' Get BlockTableRecord and all references
                                                        Dim blkorgbtr As BlockTableRecord = blkorgbtrid.GetObject(OpenMode.ForRead)

                                                        ' Get BlockTableReference of OriginBlock.
                                                        ' From this get the original Block Refernce
                                                        Dim blkorgrefid As ObjectIdCollection = blkorgbtr.GetBlockReferenceIds(True, False)
                                                        ' Only the first reference of the origin block is
                                                        ' used; if there is none, Item(0) throws, the catch
                                                        ' leaves the extents untransformed, and the lock is
                                                        ' still released by the Using block.
                                                        Dim blkorgref As BlockReference = acTrans.GetObject(blkorgrefid.Item(0), OpenMode.ForRead)
                                                        ' Transforms the extents of the attribute to Original extents of the BlockReference
                                                        minpoint = minpoint.TransformBy(blkorgref.BlockTransform)
                                                        maxpoint = maxpoint.TransformBy(blkorgref.BlockTransform)

                                                    End If

                                                Catch ex As System.Exception
                                                    ' We will catch any exception, so that we will be out docLock block

                                                End Try
                                            End Using
                                        End If
                                    End If
                                    ' Width and height are the extent box sizes, and the centre is
                                    ' the box midpoint with Z forced to 0.
                                    Width = maxpoint.X - minpoint.X
                                    Height = maxpoint.Y - minpoint.Y
                                    ballooncenter = New Point3d(minpoint.X + Width / 2, minpoint.Y + Height / 2, 0)
                                    ' The width is raised to at least 1.666 times the height; for
                                    ' example, a height of 3 and a width of 2 give a width of
                                    ' 4.998, while a width of 6 stays 6.
                                    If Width < (Height * 1.666) Then
                                        Width = (Height * 1.666)
                                    End If

                                    AttriButeObjId = atr.ObjectId

                                    ' The search ends at the first DBText that is measured
                                    ' successfully; any later attributes with the same tag are
                                    ' ignored.
                                    Exit Sub
                                End If
                            Catch ex As System.Exception

                            End Try
                        End If
                    End If
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same sizing as GetEnvBalloonGeometryData, but the label is an attribute of a block reference
    ''' found by tag name. It needs no refedit transform. If no attribute matches the tag, the ByRef
    ''' outputs are left untouched.
    ''' </summary>
    Private Sub GetBalloonGeometryData(ByRef AttriButeObjId As ObjectId, ByRef ballooncenter As Point3d, ByRef Width As Double, ByRef Height As Double, TagName As String, blkRef As BlockReference, acTrans As Transaction)
        Dim AttFound As Boolean = False
        Dim attcoll As AttributeCollection = blkRef.AttributeCollection

        For Each attid As ObjectId In attcoll
            Dim atr As AttributeReference = acTrans.GetObject(attid, OpenMode.ForRead)
            ' The comparison ignores case, and only the first attribute whose tag matches is
            ' measured.
            If atr.Tag.ToUpperInvariant = TagName.ToUpperInvariant Then
                Dim attrcl As AttributeReference = atr.Clone()

                Dim numbr As Integer = atr.TextString.Trim.Length
                Dim newtxt As String = String.Empty
                For mm As Integer = 1 To numbr
                    newtxt += "6"
                Next
                ' The clone gets the same count of "6" characters as the trimmed attribute text,
                ' so two labels with the same length produce the same balloon size.
                attrcl.TextString = newtxt
                attrcl.AdjustAlignment(blkRef.Database)

                Dim attrext As Autodesk.AutoCAD.DatabaseServices.Extents3d = attrcl.GeometricExtents
                Dim maxpoint As Autodesk.AutoCAD.Geometry.Point3d = attrext.MaxPoint
                Dim minpoint As Autodesk.AutoCAD.Geometry.Point3d = attrext.MinPoint
                attrcl.Dispose()
                Width = maxpoint.X - minpoint.X
                Height = maxpoint.Y - minpoint.Y
                ballooncenter = New Point3d(minpoint.X + Width / 2, minpoint.Y + Height / 2, 0)
                ' This is the same minimum width rule of 1.666 times the height used for envelope
                ' labels, so both kinds of balloon keep the same proportion.
                If Width < (Height * 1.666) Then
                    Width = (Height * 1.666)
                End If

                AttriButeObjId = atr.ObjectId

                Exit Sub
            End If
        Next
    End Sub

    ''' <summary>
    ''' Re-links an existing balloon to another symbol by overwriting the SymbolID value in its
    ''' HyDrawBalloon XML with the new handle's decimal value. The first 1004 chunk that parses
    ''' supplies the document that is written back. If no chunk parses, xDocString stays Nothing,
    ''' the ToString call throws, and the transaction is aborted with nothing changed.
    ''' </summary>
    Public Sub ChangeXdataToBalloon(BalloonID As ObjectId, SymbolHandle As Handle)
        Dim acTrans As Transaction = acDocument.Database.TransactionManager.StartTransaction
        Try
            Dim acRegAppTbl As RegAppTable
            acRegAppTbl = acTrans.GetObject(acDocument.Database.RegAppTableId, OpenMode.ForWrite)

            If acRegAppTbl.Has(BalloonXdataAppName) = False Then
                Dim acRegAppTblRec As New RegAppTableRecord
                acRegAppTblRec.Name = BalloonXdataAppName

                acRegAppTbl.Add(acRegAppTblRec)

                acTrans.AddNewlyCreatedDBObject(acRegAppTblRec, True)
            End If


            Dim resbuff As New ResultBuffer

            Dim ent As Entity = acTrans.GetObject(BalloonID, OpenMode.ForWrite)
            ' This replaces the empty buffer created above; the result is Nothing when the balloon
            ' has no XData for this application.
            resbuff = ent.GetXDataForApplication(BalloonXdataAppName)

            Dim xDocString As XDocument = Nothing
            If resbuff IsNot Nothing Then
                Dim rb As ResultBufferEnumerator
                rb = resbuff.GetEnumerator()
                Do While rb.MoveNext()
                    Dim typVal As TypedValue = rb.Current
                    Try
                        If typVal.TypeCode = 1004 Then
                            Dim xdoc As String = MInsertSymbol.ByteArrayToStr(typVal.Value)
                            ' A chunk that fails to parse or lacks a SymbolID element is caught,
                            ' and the loop tries the next value; a parse that succeeds before the
                            ' SymbolID step fails is still kept and written back unchanged.
                            xDocString = XDocument.Parse(xdoc)
                            xDocString.Descendants("SymbolID")(0).Value = SymbolHandle.Value
                            Exit Do
                        End If
                    Catch ex As System.Exception

                    End Try
                Loop
            End If

            ' A fresh buffer holds only the application name and the single updated chunk, so any
            ' other chunks under this application are dropped.
            resbuff = New ResultBuffer
            resbuff.Add(New TypedValue(1001, BalloonXdataAppName))
            Dim utf8 As New System.Text.UTF8Encoding()

            resbuff.Add(New TypedValue(1004, utf8.GetBytes(xDocString.ToString)))
            ent.XData = resbuff

            acTrans.Commit()
        Catch ex As System.Exception
            acTrans.Abort()
        Finally
            acTrans.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Tags an entity as a child component with ComponentHandleStr XData holding the entity's own
    ''' handle, for example
    ''' &lt;CompHandle&gt;ITEM#&lt;SymbolID&gt;500&lt;/SymbolID&gt;&lt;/CompHandle&gt;. The entity
    ''' object comes from the caller and is not opened through this method's transaction.
    ''' </summary>
    Public Sub AddXDataToChildComponent(oEnt As Entity)
        Dim acTrans As Transaction = acDocument.Database.TransactionManager.StartTransaction
        Try
            Dim acRegAppTbl As RegAppTable
            acRegAppTbl = acTrans.GetObject(acDocument.Database.RegAppTableId, OpenMode.ForWrite)

            If acRegAppTbl.Has("ComponentHandleStr") = False Then
                Dim acRegAppTblRec As New RegAppTableRecord
                acRegAppTblRec.Name = "ComponentHandleStr"

                acRegAppTbl.Add(acRegAppTblRec)

                acTrans.AddNewlyCreatedDBObject(acRegAppTblRec, True)
            End If

            Dim oDoc As New XDocument

            ' The CompHandle element carries ITEM# as its text, followed by the SymbolID child.
            Dim OldHandleElement As New XElement("CompHandle", strItemIDTag)
            Dim HandleElement As New XElement("SymbolID", oEnt.Handle.Value)
            OldHandleElement.Add(HandleElement)
            oDoc.Add(OldHandleElement)

            Dim xDocString As String = oDoc.ToString

            Dim resbuff As New ResultBuffer
            resbuff.Add(New TypedValue(1001, "ComponentHandleStr"))
            Dim utf8 As New System.Text.UTF8Encoding()

            resbuff.Add(New TypedValue(1004, utf8.GetBytes(xDocString)))
            ' The caller may pass the entity open for read, so it is upgraded only when needed
            ' before the XData is assigned.
            If oEnt.IsWriteEnabled = False Then
                oEnt.UpgradeOpen()
            End If

            oEnt.XData = resbuff

            acTrans.Commit()
        Catch ex As System.Exception
            acTrans.Abort()
        Finally
            acTrans.Dispose()
        End Try

    End Sub
    ''' <summary>
    ''' Writes the balloon link XML, with BalloonInfo text and Tag both set to ItemTag, the symbol
    ''' reference, and the balloon type as an integer. It differs from AddXdataToBalloon only in
    ''' taking the symbol reference as a ready-made string that is stored exactly as given.
    ''' </summary>
    Private Sub AddXdataToBalloonNew(BalloonID As ObjectId, OldHandle As String, balloontype As EnumBalloonType, ItemTag As String)
        Dim acTrans As Transaction = acDocument.Database.TransactionManager.StartTransaction
        Try
            Dim acRegAppTbl As RegAppTable
            acRegAppTbl = acTrans.GetObject(acDocument.Database.RegAppTableId, OpenMode.ForWrite)

            If acRegAppTbl.Has(BalloonXdataAppName) = False Then
                Dim acRegAppTblRec As New RegAppTableRecord
                acRegAppTblRec.Name = BalloonXdataAppName

                acRegAppTbl.Add(acRegAppTblRec)

                acTrans.AddNewlyCreatedDBObject(acRegAppTblRec, True)
            End If

            Dim oDoc As New XDocument

            ' The item tag is stored twice, as the BalloonInfo text and in the Tag child, for
            ' example <BalloonInfo>ITEM#<Tag>ITEM#</Tag>….
            Dim OldBalloonInfo As New XElement("BalloonInfo", ItemTag)
            Dim TagHandleElement As New XElement("Tag", ItemTag)
            OldBalloonInfo.Add(TagHandleElement)

            Dim HandleElement As New XElement("SymbolID", OldHandle)
            OldBalloonInfo.Add(HandleElement)

            ' The enum is stored as its integer value, so reading it back needs a conversion to
            ' EnumBalloonType.
            Dim BalloonTypeElement As New XElement("BalloonType", CInt(balloontype))
            OldBalloonInfo.Add(BalloonTypeElement)

            oDoc.Add(OldBalloonInfo)

            Dim xDocString As String = oDoc.ToString

            Dim resbuff As New ResultBuffer
            resbuff.Add(New TypedValue(1001, BalloonXdataAppName))
            Dim utf8 As New System.Text.UTF8Encoding()

            resbuff.Add(New TypedValue(1004, utf8.GetBytes(xDocString)))

            ' The balloon is opened for write only after the buffer is built, and this assignment
            ' replaces only the HyDrawBalloon group of its XData.
            Dim ent As Entity = acTrans.GetObject(BalloonID, OpenMode.ForWrite)

            ent.XData = resbuff

            acTrans.Commit()
        Catch ex As System.Exception
            acTrans.Abort()
        Finally
            acTrans.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' Erases the balloon of a symbol: it scans model space only, and erases the first entity whose
    ''' HyDrawBalloon XData isBalloonBelongsToSymbol accepts for the symbol's handle and the ITEM#
    ''' tag. The document is locked for the whole scan so the method can also run from outside a
    ''' command context.
    ''' </summary>
    Public Sub DeleteItemIdBalloon(oEntity As Entity)
        Using docLock As DocumentLock = acDocument.LockDocument()
            Dim acTrans As Transaction = acDocument.Database.TransactionManager.StartTransaction()
            Try
                Dim acBlkTbl As BlockTable
                acBlkTbl = acTrans.GetObject(acDocument.Database.BlockTableId, OpenMode.ForRead)

                ' Open Model space block table record for read
                Dim acBlkTblRec As BlockTableRecord
                ' Balloons inside blocks or on paper space layouts are not checked because only
                ' the model space record is enumerated.
                acBlkTblRec = acTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForRead)

                Dim acBlkTblRecEnum As BlockTableRecordEnumerator
                acBlkTblRecEnum = acBlkTblRec.GetEnumerator()

                Do While acBlkTblRecEnum.MoveNext() = True
                    Dim acEnt As Entity = acTrans.GetObject(acBlkTblRecEnum.Current, OpenMode.ForRead)

                    Dim resBuf As ResultBuffer
                    resBuf = acEnt.GetXDataForApplication(BalloonXdataAppName)
                    ' The result buffer is passed even when it is Nothing, for entities that carry
                    ' no balloon XData.
                    If isBalloonBelongsToSymbol(oEntity.ObjectId.Handle, strItemIDTag, resBuf) = True Then
                        acEnt.UpgradeOpen()
                        acEnt.Erase()
                        ' At most one balloon is erased per call; further balloons linked to the
                        ' same symbol remain.
                        Exit Do
                    End If
                Loop

                ' If any entity fails to open or check, the catch aborts the transaction and
                ' nothing is erased.
                acTrans.Commit()
            Catch
                acTrans.Abort()
            Finally
                acTrans.Dispose()
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' Writes the balloon link XML in the same layout as AddXdataToBalloonNew, but takes the symbol
    ''' as a Handle and stores its decimal value, for example a handle shown as 1F4 in hex becomes
    ''' &lt;SymbolID&gt;500&lt;/SymbolID&gt;. This is the form that ChangeXdataToBalloon later
    ''' overwrites.
    ''' </summary>
    Private Sub AddXdataToBalloon(BalloonID As ObjectId, SymbolHandle As Handle, balloontype As EnumBalloonType, ItemTag As String)

        Dim acTrans As Transaction = acDocument.Database.TransactionManager.StartTransaction
        Try
            Dim acRegAppTbl As RegAppTable
            acRegAppTbl = acTrans.GetObject(acDocument.Database.RegAppTableId, OpenMode.ForWrite)

            If acRegAppTbl.Has(BalloonXdataAppName) = False Then
                Dim acRegAppTblRec As New RegAppTableRecord
                acRegAppTblRec.Name = BalloonXdataAppName

                acRegAppTbl.Add(acRegAppTblRec)

                acTrans.AddNewlyCreatedDBObject(acRegAppTblRec, True)
            End If

            Dim oDoc As New XDocument

            Dim OldBalloonInfo As New XElement("BalloonInfo", ItemTag)
            Dim OldTaghandleelement As New XElement("Tag", ItemTag)
            OldBalloonInfo.Add(OldTaghandleelement)

            ' Handle.Value is the Long behind the handle, so the element holds the decimal number
            ' rather than the hex string AutoCAD displays.
            Dim oldHandleElement As New XElement("SymbolID", SymbolHandle.Value)
            OldBalloonInfo.Add(oldHandleElement)

            Dim BalloonTypeElement As New XElement("BalloonType", CInt(balloontype))
            OldBalloonInfo.Add(BalloonTypeElement)

            oDoc.Add(OldBalloonInfo)

            Dim xDocString As String = oDoc.ToString

            Dim resbuff As New ResultBuffer
            resbuff.Add(New TypedValue(1001, BalloonXdataAppName))
            Dim utf8 As New System.Text.UTF8Encoding()

            resbuff.Add(New TypedValue(1004, utf8.GetBytes(xDocString)))

            Dim ent As Entity = acTrans.GetObject(BalloonID, OpenMode.ForWrite)

            ' Assigning the buffer replaces the balloon's existing HyDrawBalloon data, and the
            ' commit below makes the change permanent; an error at any step aborts everything.
            ent.XData = resbuff

            acTrans.Commit()
        Catch ex As System.Exception
            acTrans.Abort()
        Finally
            acTrans.Dispose()
        End Try

    End Sub

End Class

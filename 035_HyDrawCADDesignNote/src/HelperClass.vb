Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.ApplicationServices.Core
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime
Imports ObvaRia
Imports HyDrawCAD2024_Utility
Imports Application = Autodesk.AutoCAD.ApplicationServices.Application
Namespace Global.HyDrawCAD_DesignNote


''' <summary>
''' All members are Shared, and the protected constructor keeps outside code from creating
''' instances. A marker and its symbol point to each other through two extended-data applications.
''' The marker holds XML under HyDrawDesignNotes that names its symbol's handle. The symbol holds
''' the marker's handle as a string under DesignNoteIconToEntity.
''' </summary>
Public Class HelperClass

    Public Shared attributeDef As AttributeDefinition
    Protected Sub New()
    End Sub
    Private Shared mMe As HelperClass

    ''' <summary>
    ''' Finds the symbol's marker by scanning marker xdata, not through the symbol's own link, and
    ''' erases it within the caller's transaction. AutoCAD runtime errors are swallowed. The
    ''' symbol's DesignNoteIconToEntity xdata stays as it is; GetDesignNote later sees the erased id
    ''' and reports no marker.
    ''' </summary>
    Public Shared Sub RemoveDesignNote(acTrans As Transaction, oEntity As Entity)

        Try
            Dim oDesignNoteicon As Entity = GetSymbolDesignNoteIcon(acTrans, oEntity)
            If Not (oDesignNoteicon Is Nothing) Then
                ' GetSymbolDesignNoteIcon returns the entity opened for read, so write access must
                ' be requested before Erase.
                oDesignNoteicon.UpgradeOpen()
                If Not oDesignNoteicon.IsErased Then
                    oDesignNoteicon.Erase()
                End If
            End If

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
        End Try

    End Sub

    ''' <summary>
    ''' Creates a marker only when the symbol has none yet. If a marker is found, it is passed to
    ''' DrawItemIDDesignNote, which then creates nothing and returns a null id. The caller's
    ''' transaction must have the symbol open for write, because its xdata and visibility are
    ''' changed here.
    ''' </summary>
    Public Shared Sub DrawDesignNote(acTrans As Transaction, oEntity As Entity)
        Dim acDoc As Document = Application.DocumentManager.MdiActiveDocument
        Dim iDesigNoteObjectId As Integer = -1
        Dim oCollection As Collection = Nothing
        Dim oDesignNote As Entity = GetSymbolDesignNoteIcon(acTrans, oEntity)
        Dim DesignNoteIdCollectionDeleted As New ObjectIdCollection
        Dim DesignNoteIdCollection As New ObjectIdCollection
        Dim CenterPoint As Point3d

        ' Measures the ITEM# label and yields the label's center; DrawItemIDDesignNote places the
        ' marker above that point.
        GetDesignNoteGeometryData(CenterPoint, "ITEM#", oEntity, acTrans)

        ' The point stays at the origin when no ITEM# attribute or matching envelope text was
        ' found, so the origin means there is no label. A label centered exactly at the origin is
        ' skipped as well.
        If CenterPoint = New Point3d(0, 0, 0) Then
            Return
        End If

        Dim oDesignNoteID As ObjectId = DrawItemIDDesignNote(oEntity, CenterPoint, oDesignNote)

        ' Links are written only for a newly created marker, so an existing marker keeps its
        ' original xdata. If creation failed, the null id makes AddXdataToDesignNote throw inside
        ' its transaction, which is then aborted.
        If oDesignNote Is Nothing Then
            AddXdataToDesignNote(oDesignNoteID, oEntity, "ITEM#")
        End If

        oEntity.Visible = True

    End Sub

    ''' <summary>
    ''' Selects every entity that carries HyDrawDesignNotes xdata and returns the first whose stored
    ''' SymbolID equals the symbol's handle, so the cost grows with the number of markers. Any
    ''' exception, including a failed selection, yields Nothing.
    ''' </summary>
    Private Shared Function GetSymbolDesignNoteIcon(acTrans As Transaction, oEntity As Entity) As Entity
        Dim acDoc As Document = Application.DocumentManager.MdiActiveDocument
        Dim aryObjectId() As ObjectId
        Try

            Dim aryFlt(0) As TypedValue
            aryFlt.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "HyDrawDesignNotes"), 0)
            Dim ssFltr As New SelectionFilter(aryFlt)
            ' Filtering on the registered application name alone limits the selection to entities
            ' that have xdata for that application.
            Dim PromptResult As PromptSelectionResult = acDoc.Editor.SelectAll(ssFltr)
            Dim SelectionSet As SelectionSet = PromptResult.Value
            'get the objectIDCollection from SelectionSet for DesignNoteIcon

            If PromptResult.Status <> PromptStatus.OK Then
                Return Nothing
            End If

            SelectionSet = PromptResult.Value
            If (SelectionSet Is Nothing) Then
                Return Nothing
            End If

            aryObjectId = SelectionSet.GetObjectIds()

            For Each DesignNoteId As ObjectId In aryObjectId
                ' Entities are opened for read in the caller's transaction; RemoveDesignNote
                ' upgrades the returned one before erasing it.
                Dim oEnt As Entity = acTrans.GetObject(DesignNoteId, OpenMode.ForRead)
                Dim oResbuf As ResultBuffer = oEnt.GetXDataForApplication("HyDrawDesignNotes")
                Dim TagNameBelongsToSymbol As String = String.Empty
                If Not isDesignNoteBelongsToSymbol(oEntity.Handle, oResbuf, TagNameBelongsToSymbol) Then
                    Continue For
                End If

                Return oEnt
            Next
        Catch ex As System.Exception

        End Try

        Return Nothing
    End Function

    ''' <summary>
    ''' Reverses the UTF-8 encoding done in AddXdataToDesignNote, turning the binary xdata chunk
    ''' back into XML text.
    ''' </summary>
    Public Shared Function ByteArrayToStr(ByVal dBytes() As Byte) As String

        Dim strText As String
        Dim UTF8 As New System.Text.UTF8Encoding()
        strText = UTF8.GetString(dBytes)
        Return strText

    End Function

    ''' <summary>
    ''' Returns True for the first binary chunk (group code 1004) whose XML SymbolID equals the
    ''' handle's numeric value, and copies that chunk's Tag into TagName; otherwise TagName is
    ''' untouched. A chunk that fails to parse or lacks either element is skipped, and the scan goes
    ''' on. Example: a chunk holding &lt;SymbolID&gt;1234&lt;/SymbolID&gt; matches a symbol whose
    ''' Handle.Value is 1234.
    ''' </summary>
    Private Shared Function isDesignNoteBelongsToSymbol(SymbolID As Handle, xDataResBuffer As ResultBuffer, ByRef TagName As String) As Boolean
        Dim rb As ResultBufferEnumerator
        If xDataResBuffer Is Nothing Then Return False

        rb = xDataResBuffer.GetEnumerator
        While rb.MoveNext
            Dim typeVal As TypedValue = rb.Current
            Try
                'Assign data type to variable
                If typeVal.TypeCode = 1004 Then
                    Dim strText As String = ByteArrayToStr(typeVal.Value)
                    Dim doc As XDocument = XDocument.Parse(strText)
                    Dim sBelongsToSymbol As String = doc.Descendants("SymbolID")(0).Value
                    ' SymbolID was written as the handle's Long value in decimal, so converting it
                    ' with CDbl and comparing numerically matches the handle.
                    If CDbl(sBelongsToSymbol) = SymbolID.Value Then
                        TagName = doc.Descendants("Tag")(0).Value
                        Return True
                    End If
                End If
            Catch ex As System.Exception
            End Try

        End While

        Return False

    End Function

    ''' <summary>
    ''' Follows the symbol's own link. It takes the first ASCII string (group code 1000) under
    ''' DesignNoteIconToEntity, resolves it as a handle in the active database and opens the marker
    ''' for read in the caller's transaction. It returns True only when the id resolves and the
    ''' marker is not erased. A symbol without the link, a handle that cannot be resolved, or a
    ''' runtime error gives False.
    ''' </summary>
    Public Shared Function GetDesignNote(acTrans As Transaction, blkEntity As Entity, ByRef oDesignNote As BlockReference) As Boolean
        Dim stUTF8Str As String
        'get the trigger XDATA for the designnote
        Dim oResbuf As ResultBuffer
        Dim oType As TypedValue
        Dim acDoc As Document

        Try

            acDoc = Application.DocumentManager.MdiActiveDocument
            oResbuf = blkEntity.GetXDataForApplication("DesignNoteIconToEntity")
            If Not (oResbuf Is Nothing) Then
                For Each oType In oResbuf
                    Try
                        'Assign data type to variable
                        If oType.TypeCode = 1000 Then
                            stUTF8Str = CStr(oType.Value)
                            Exit For
                        End If
                    Catch ex As Autodesk.AutoCAD.Runtime.Exception
                    End Try
                Next
            End If

            Dim nStatus As Integer
            Dim newID As ObjectId

            Try
                ' Any failure to build or look up the handle is swallowed, leaving newID null so
                ' the check below returns False.
                newID = acDoc.Database.GetObjectId(False, New Handle(stUTF8Str), nStatus)
            Catch
            End Try
            If Not newID.IsNull And Not newID.IsErased Then
                oDesignNote = acTrans.GetObject(newID, OpenMode.ForRead)
                Return True
            End If

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
        Finally

        End Try
        Return False

    End Function

    ''' <summary>
    ''' Moves the symbol's marker by the translation part of the given matrix, so callers pass the
    ''' displacement they applied to the symbol. For a port symbol, the passed matrix is replaced by
    ''' the vector from the marker to the point above the symbol's current label, which puts the
    ''' marker back in its standard place. Settings are read from the document when the caller gives
    ''' none.
    ''' </summary>
    Public Shared Sub RelocateDesignNoteIcon(acTrans As Transaction,
                                       oEntity As Entity,
                                       displacement As Matrix3d,
                                       Optional isPortSymbol As Boolean = False,
                                       Optional oUtility As Settings = Nothing)

        Dim acDoc As Document = Application.DocumentManager.MdiActiveDocument
        Dim acCurDb As Database = acDoc.Database

        Try

            If oUtility Is Nothing Then
                oUtility = CUtility.ReadData(acDoc)
            End If

            Dim oDesignNote As BlockReference = Nothing

            If GetDesignNote(acTrans, oEntity, oDesignNote) Then

                Dim oSymbolIDPnt As Point3d
                GetDesignNoteGeometryData(oSymbolIDPnt, "ITEM#", oEntity, acTrans)
                Dim PortBalloonCenterPoint As Point3d
                ' Uses the same offsets as DrawItemIDDesignNote: 0.152 above the label center for
                ' inch drawings and 3.4 otherwise.
                If oUtility.DrawingUnit = Settings.EnumUnitType.kImperial Then
                    PortBalloonCenterPoint = New Point3d(oSymbolIDPnt.X, oSymbolIDPnt.Y + 0.152, oSymbolIDPnt.Z)
                Else
                    PortBalloonCenterPoint = New Point3d(oSymbolIDPnt.X, oSymbolIDPnt.Y + 3.4, oSymbolIDPnt.Z)
                End If

                If isPortSymbol Then
                    ' Imperial example: marker at (10, 20) and label center (15, 5) give target
                    ' (15, 8.4) and vector (5, -11.6), so the marker ends at (15, 8.4).
                    displacement = Matrix3d.Displacement(oDesignNote.Position.GetVectorTo(PortBalloonCenterPoint))
                End If

                ' The origin of the matrix's coordinate system is the image of (0,0,0), that is,
                ' its translation. Any rotation or scale in the matrix is ignored, and Z is forced
                ' to 0.
                Dim origin As Point3d = displacement.CoordinateSystem3d.Origin
                Dim oToPoint = New Point3d(oDesignNote.Position.X + origin.X, oDesignNote.Position.Y + origin.Y, 0)
                ' GetDesignNote returned the marker opened for read.
                oDesignNote.UpgradeOpen()
                oDesignNote.Position = oToPoint

            End If
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
        End Try

    End Sub
    ''' <summary>
    ''' Creates a marker block reference above the given label center and returns its id. It returns
    ''' a null id when designNote is already set, when DesignNote.dwg is missing beside the
    ''' assembly, or when anything fails in the transaction. It takes an exclusive document lock and
    ''' works in a transaction of its own.
    ''' </summary>
    Private Shared Function DrawItemIDDesignNote(ByRef oEntity As Entity, center As Point3d, Optional ByRef designNote As Entity = Nothing) As ObjectId

        Dim acDoc As Document = Application.DocumentManager.MdiActiveDocument
        Dim BltRefObjId As ObjectId = New ObjectId()
        Dim utility As Settings = CUtility.ReadData(acDoc)
        Dim balloonCenterPoint As Point3d
        Dim scaleFct As Double
        Dim cntlnPoints As New Point3dCollection

        If utility.DrawingUnit = Settings.EnumUnitType.kImperial Then
            ' Inch drawings scale the block by 0.1 / 2.54 = 0.0393700787..., rounded to 0.03937;
            ' other drawings use it at full size. The label offset follows the unit the same way:
            ' 0.152 or 3.4.
            scaleFct = Math.Round(0.1 / 2.54, 6)
            balloonCenterPoint = New Point3d(center.X, center.Y + 0.152, center.Z)
        Else
            scaleFct = 1
            balloonCenterPoint = New Point3d(center.X, center.Y + 3.4, center.Z)
        End If

        If designNote Is Nothing Then

            Using acDoc.LockDocument(DocumentLockMode.ExclusiveWrite, Nothing, Nothing, False)

                Dim objTransaction As Autodesk.AutoCAD.DatabaseServices.Transaction = acDoc.Database.TransactionManager.StartTransaction()
                Try
                    ' The template drawing is read from the running assembly's directory; when it
                    ' is absent, a message is written and a null id is returned.
                    Dim strPath As String = ObvaRia.My.Application.Info.DirectoryPath + "\DesignNote.dwg"
                    If Not System.IO.File.Exists(strPath) Then
                        acDoc.Editor.WriteMessage("DesignNoteDrawingNotExist" + vbLf)
                        Exit Function
                    End If
                    'Load the Symbol block into the drawing
                    'verify if there is a block defined for the symbol
                    'copy the block definition from the symbol collection drawing to the current drawing
                    'check if the block is already present in the current drawing
                    Dim extObjId As ObjectId
                    Dim dwgDatabase As Database = New Database(False, True)

                    ' The file is read into a separate database with no document attached and
                    ' inserted into the active drawing as a block definition. The separate
                    ' database is then disposed, since only the copied definition is kept.
                    Try
                        dwgDatabase.ReadDwgFile(strPath, IO.FileShare.Read, True, "")
                        extObjId = acDoc.Database.Insert(String.Empty, dwgDatabase, True)
                    Finally
                        dwgDatabase.Dispose()
                    End Try
                    ' Every call imports a fresh copy, and appending the object id text to the new
                    ' name keeps each imported definition's name distinct.
                    Dim oImportedBtr As BlockTableRecord = objTransaction.GetObject(extObjId, OpenMode.ForWrite)

                    'Rename the imported block to HyDrawDesignNotes so that not to confuse the user
                    oImportedBtr.Name = "HyDrawDesignNotes " + oImportedBtr.ObjectId.ToString

                    ' Both branches build the same marker. A symbol that is neither a Polyline nor
                    ' a BlockReference fails the cast in the Else branch, so the transaction is
                    ' aborted and a null id is returned.
                    If TypeOf oEntity Is Polyline Then
                        Dim oPolyCircle As Polyline = CType(oEntity, Polyline)

                        'add the DesignNote block reference to the current drawing/layout
                        Dim BlkRef As BlockReference = New BlockReference(balloonCenterPoint, extObjId)
                        ' Visibility follows the ShowDesignNote setting at creation time only;
                        ' existing markers are not changed here.
                        If utility.ShowDesignNote = True Then
                            BlkRef.Visible = True
                        Else
                            BlkRef.Visible = False
                        End If
                        ' Markers go on the non-plottable DesignNote layer, which is created on
                        ' first use.
                        BlkRef.LayerId = GetDesignNoteLayerID(acDoc, objTransaction, "DesignNote")
                        Dim acBlkTbl As BlockTable = objTransaction.GetObject(acDoc.Database.BlockTableId, OpenMode.ForWrite)
                        Dim acBlkTblRec As BlockTableRecord = objTransaction.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
                        ' The marker is always appended to model space.
                        BltRefObjId = acBlkTblRec.AppendEntity(BlkRef)

                        objTransaction.AddNewlyCreatedDBObject(BlkRef, True)
                        ' The scale is applied after the entity is added to the database: 0.03937
                        ' for SI and 1 otherwise.
                        BlkRef.ScaleFactors = New Scale3d(scaleFct)
                        acBlkTblRec.DowngradeOpen()
                        acBlkTbl.DowngradeOpen()
                    Else
                        Dim oCircle As BlockReference = CType(oEntity, BlockReference)

                        'add the DesignNote block reference to the current drawing/layout
                        Dim BlkRef As BlockReference = New BlockReference(balloonCenterPoint, extObjId)
                        If utility.ShowDesignNote = True Then
                            BlkRef.Visible = True
                        Else
                            BlkRef.Visible = False
                        End If
                        BlkRef.LayerId = GetDesignNoteLayerID(acDoc, objTransaction, "DesignNote")
                        Dim acBlkTbl As BlockTable = objTransaction.GetObject(acDoc.Database.BlockTableId, OpenMode.ForWrite)
                        Dim acBlkTblRec As BlockTableRecord = objTransaction.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
                        BltRefObjId = acBlkTblRec.AppendEntity(BlkRef)

                        objTransaction.AddNewlyCreatedDBObject(BlkRef, True)
                        BlkRef.ScaleFactors = New Scale3d(scaleFct)
                        acBlkTblRec.DowngradeOpen()
                        acBlkTbl.DowngradeOpen()
                    End If
                    ' One commit covers either branch, and any exception aborts, so no partly
                    ' built marker or new layer is left.
                    objTransaction.Commit()
                Catch ex As System.Exception
                    objTransaction.Abort()
                Finally
                    objTransaction.Dispose()
                End Try
            End Using
        End If

        acDoc.Editor.UpdateScreen()
        Return BltRefObjId
    End Function

    ''' <summary>
    ''' Returns the named layer's id, creating a non-plottable layer in the given transaction when
    ''' it is missing. The layer table is upgraded to write only when a record must be added, and
    ''' the new layer persists only if that transaction commits.
    ''' </summary>
    Private Shared Function GetDesignNoteLayerID(acDocument As Document, acTrans As Transaction, _
                                                 LayerName As String) As ObjectId

        Dim objLayerTable As LayerTable = acTrans.GetObject(acDocument.Database.LayerTableId, OpenMode.ForRead)
        Dim objLayerTableRec As LayerTableRecord
        If Not objLayerTable.Has(LayerName) Then

            objLayerTableRec = New LayerTableRecord()
            objLayerTableRec.Name = LayerName
            objLayerTableRec.IsPlottable = False
            objLayerTable.UpgradeOpen()
            Dim objLayerId As ObjectId = objLayerTable.Add(objLayerTableRec)
            acTrans.AddNewlyCreatedDBObject(objLayerTableRec, True)
            Return objLayerId

        Else

            Return objLayerTable.Item(LayerName)

        End If

    End Function

    ''' <summary>
    ''' Finds the center of a polyline symbol's label. For an envelope, it resolves the ITEMID text
    ''' by handle, accepts it only when the text links back to this polyline, and measures it.
    ''' Otherwise it treats the polyline as a line symbol and derives the point from its first
    ''' segment. An unresolved text or one without the back-link leaves the origin, which
    ''' DrawDesignNote treats as no label.
    ''' </summary>
    Private Shared Function GetTextObjectCenterPoint(oPolyLine As Polyline,
                                                     acTrans As Transaction) As Point3d
        Dim ErrorStatus As Integer
        Dim ballooncenter As Point3d
        Dim acDoc As Document = Application.DocumentManager.MdiActiveDocument
        Dim oSymbolProperty As SymbolProperty = New SymbolProperty(acDoc)

        If oSymbolProperty.IsEnvelope(oPolyLine) Then
            'Get the handle of DBText
            Dim stHandle As String = oSymbolProperty.GetEnvDisplayTextHandle(oPolyLine, "ITEMID")
            'Convert handle to object ID

            Dim ID As ObjectId = Application.DocumentManager.MdiActiveDocument.Database.GetObjectId(False, New Handle(stHandle), ErrorStatus)
            If Not ID.IsNull And Not ID.IsErased Then
                Dim oText As DBText = CType(acTrans.GetObject(ID, OpenMode.ForRead), DBText)
                Dim stSymbolHandle As String = oSymbolProperty.GetEnvHandleOfDisplayText(oText)
                ' The back-link is compared with the polyline handle's numeric value as decimal
                ' text, so text belonging to another symbol is not measured.
                If stSymbolHandle = oPolyLine.Handle.Value.ToString Then

                    If Not oText Is Nothing Then
                        ' A clone is measured so the drawing's text stays unchanged. Each
                        ' character is replaced by the digit 6, so the extents depend on character
                        ' count and text style, not on the actual glyphs: "P-12" becomes "6666".
                        Dim acDBText As DBText = oText.Clone
                        Dim tagLength As Integer = oText.TextString.Trim.Length

                        Dim txt As String = String.Empty
                        For i As Integer = 1 To tagLength
                            txt = txt + "6"
                        Next

                        acDBText.TextString = txt
                        ' Recomputes the clone's geometry for its new string before
                        ' GeometricExtents is read.
                        acDBText.AdjustAlignment(oPolyLine.Database)
                        Dim extent As Extents3d = acDBText.GeometricExtents
                        Dim width As Double = extent.MaxPoint.X - extent.MinPoint.X()
                        Dim height As Double = extent.MaxPoint.Y - extent.MinPoint.Y()
                        ' The center is the middle of the extents box, with Z forced to 0.
                        ballooncenter = New Point3d(extent.MinPoint.X + width / 2, extent.MinPoint.Y + height / 2, 0)
                        If width < height * 1.666 Then
                            width = height * 1.666
                        End If

                        acDBText.Dispose()

                    End If
                End If
            End If
        Else
            Dim offSet As Double = 0
            Dim utility As Settings = CUtility.ReadData(acDoc)
            If utility.DrawingUnit = Settings.EnumUnitType.kImperial Then
                offSet = 0.152
            Else
                offSet = 3.4
            End If
            utility = Nothing
            'Balloon is CLine symbol and Exploded so only two points
            Dim cline As Line
            ' A first vertex repeated at index 1 is skipped so the segment has length. That case
            ' needs at least three vertices; otherwise two are needed.
            If oPolyLine.GetPoint3dAt(0).IsEqualTo(oPolyLine.GetPoint3dAt(1)) Then
                cline = New Line(oPolyLine.GetPoint3dAt(1), oPolyLine.GetPoint3dAt(2))
            Else
                cline = New Line(oPolyLine.GetPoint3dAt(0), oPolyLine.GetPoint3dAt(1))
            End If

            Dim vec As Vector3d = cline.StartPoint.GetVectorTo(cline.EndPoint).GetNormal

            ' IsParallelTo also accepts a right-to-left segment. Imperial example: segment
            ' (0,10)-(20,10) gives (10, 6.6); DrawItemIDDesignNote then adds 3.4, so the marker
            ' sits at (10, 10), the segment's midpoint.
            If vec.IsParallelTo(Vector3d.XAxis()) Then
                ballooncenter = New Point3d((cline.StartPoint.X + cline.EndPoint.X) / 2, cline.StartPoint.Y - offSet, 0)
            Else
                ' Any segment that is not horizontal is treated as vertical: the start point's X
                ' and the middle Y, lowered by the offset.
                ballooncenter = New Point3d(cline.StartPoint.X, (cline.StartPoint.Y + cline.EndPoint.Y) / 2 - offSet, 0)
            End If
        End If
        oSymbolProperty = Nothing

        Return ballooncenter
    End Function

    ''' <summary>
    ''' Writes the label center into ballooncenter. A Polyline goes through
    ''' GetTextObjectCenterPoint. Anything else is cast to BlockReference, and its first attribute
    ''' whose tag equals TagName, ignoring case, is measured. With no match, ballooncenter keeps the
    ''' caller's value.
    ''' </summary>
    Private Shared Sub GetDesignNoteGeometryData(ByRef ballooncenter As Point3d, TagName As String, oEntity As Entity, acTrans As Transaction)

        If TypeOf oEntity Is Polyline Then
            ballooncenter = GetTextObjectCenterPoint(CType(oEntity, Polyline), acTrans)
        Else
            Dim oBlkRefSymbolToAnnotate As BlockReference = CType(oEntity, BlockReference)
            Dim bDistributeAttributeAlignedFound As Boolean = False
            Dim oAttributeObjIDCollection As AttributeCollection = oBlkRefSymbolToAnnotate.AttributeCollection
            For Each attID As ObjectId In oAttributeObjIDCollection

                Dim acAttRef As AttributeReference = acTrans.GetObject(attID, OpenMode.ForRead)
                If acAttRef.Tag.ToUpperInvariant = TagName.ToUpperInvariant Then
                    ' AdjustAlignment refreshes the attribute's alignment from its justification
                    ' and needs write access. The attribute then goes back to read, so the clone
                    ' starts from current geometry.
                    acAttRef.UpgradeOpen()
                    acAttRef.AdjustAlignment(oBlkRefSymbolToAnnotate.Database)
                    acAttRef.DowngradeOpen()
                    Dim acAttRefClone As AttributeReference = acAttRef.Clone
                    Dim tagLength As Integer = acAttRef.TextString.Trim.Length

                    Dim txt As String = String.Empty
                    For i As Integer = 1 To tagLength
                        txt = txt + "6"
                    Next

                    ' Measures the same way as GetTextObjectCenterPoint: one 6 per trimmed
                    ' character, so " A1 " measures as "66".
                    acAttRefClone.TextString = txt
                    acAttRefClone.AdjustAlignment(oBlkRefSymbolToAnnotate.Database)
                    Dim extent As Extents3d = acAttRefClone.GeometricExtents
                    Dim width As Double = extent.MaxPoint.X - extent.MinPoint.X()
                    Dim height As Double = extent.MaxPoint.Y - extent.MinPoint.Y()
                    ballooncenter = New Point3d(extent.MinPoint.X + width / 2, extent.MinPoint.Y + height / 2, 0)
                    If width < height * 1.666 Then
                        width = height * 1.666
                    End If

                    Return
                End If

            Next
        End If
    End Sub
    ''' <summary>
    ''' Writes the two-way link in a new transaction. The marker gets UTF-8 XML with the tag and the
    ''' symbol's handle value, and the symbol gets the marker's handle value as a string. Both
    ''' application names are registered first, because xdata cannot be attached under an
    ''' unregistered name. Any failure aborts this transaction.
    ''' </summary>
    Private Shared Sub AddXdataToDesignNote(DesignNoteObjectID As ObjectId, Symbol As Entity, ItemTag As String)

        Dim acDoc As Document = Application.DocumentManager.MdiActiveDocument

        Dim objTransaction As Autodesk.AutoCAD.DatabaseServices.Transaction = acDoc.Database.TransactionManager.StartTransaction()
        Try

            'check if "HyDrawDesignNotes" is registered app name if not add it 
            Dim objRegAppTbl As RegAppTable = objTransaction.GetObject(acDoc.Database.RegAppTableId, OpenMode.ForWrite)
            If Not objRegAppTbl.Has("HyDrawDesignNotes") Then

                Dim newAppRecord As New RegAppTableRecord
                newAppRecord.Name = "HyDrawDesignNotes"
                objRegAppTbl.Add(newAppRecord)
                objTransaction.AddNewlyCreatedDBObject(newAppRecord, True)

            End If

            'DesignNote has Handle of Symbol object so add it
            Dim SymbolParameters As XDocument = New XDocument
            ' For ItemTag "ITEM#" and handle value 1234 this gives
            ' <DesignNoteInfo>ITEM#<Tag>ITEM#</Tag><SymbolID>1234</SymbolID></DesignNoteInfo>,
            ' which isDesignNoteBelongsToSymbol reads back through Descendants.
            Dim elt As XElement = New XElement("DesignNoteInfo", ItemTag)
            Dim sub_elt As XElement = New XElement("Tag", ItemTag)
            elt.Add(sub_elt)
            sub_elt = New XElement("SymbolID", Symbol.Handle.Value)
            elt.Add(sub_elt)
            SymbolParameters.Add(elt)
            Dim Str As String = SymbolParameters.ToString

            Dim DesignNoteIcon As ResultBuffer = New ResultBuffer
            DesignNoteIcon.Add(New TypedValue(1001, "HyDrawDesignNotes"))
            Dim utf8 As New System.Text.UTF8Encoding()
            ' The XML is stored as UTF-8 bytes under group code 1004; ByteArrayToStr decodes it.
            DesignNoteIcon.Add(New TypedValue(CInt(DxfCode.ExtendedDataBinaryChunk), utf8.GetBytes(Str)))

            Dim ent As Entity = objTransaction.GetObject(DesignNoteObjectID, OpenMode.ForWrite)
            ent.XData = DesignNoteIcon


            'Symbol has handle to DesignNote so add it
            If Not objRegAppTbl.Has("DesignNoteIconToEntity") Then
                Dim newAppRecord As New RegAppTableRecord
                newAppRecord.Name = "DesignNoteIconToEntity"
                objRegAppTbl.Add(newAppRecord)
                objTransaction.AddNewlyCreatedDBObject(newAppRecord, True)
            End If

            DesignNoteIcon = New ResultBuffer
            DesignNoteIcon.Add(New TypedValue(1001, "DesignNoteIconToEntity"))
            ' The symbol's link holds the marker handle's Long value as decimal text, which
            ' GetDesignNote reads back.
            DesignNoteIcon.Add(New TypedValue(DxfCode.ExtendedDataAsciiString, ent.Handle.Value.ToString))

            ' The symbol must already be open for write in the caller's transaction.
            Symbol.XData = DesignNoteIcon

            ' Commit the changes and dispose of the transaction
            objTransaction.Commit()
        Catch ex As System.Exception
            objTransaction.Abort()
        Finally
            objTransaction.Dispose()
        End Try

    End Sub

End Class
End Namespace

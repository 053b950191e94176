Imports System.Linq

Imports System.Text
Imports System.Runtime.InteropServices
Imports System.Math
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports HyDrawCAD_Connections
Imports ObvaRia
Imports TalvaBex
Imports VestLocalization
Imports HyDraw_UnitConverter
Imports HyDrawCAD_DesignNote
Imports HyDrawSystem
Imports Autodesk.AutoCAD.EditorInput
Imports HyDrawCAD_Utility
Imports System.Xml.Linq
Imports HyDrawCAD_PropertyManager
Imports HyDrawCAD_ObjectsManager
Namespace Global.HyDrawCAD_CommonFunction

Partial Public Class CCommand

    'Envelope XML file root elemet

#Region "Private variables"
#End Region

    ''' <summary>
    ''' Works on the active document, not the acDoc field. It selects every entity carrying
    ''' VESTHyDraw xdata. Envelope entities are flagged so their graphics regenerate. A
    ''' subsystem block reference is flagged once for each envelope found inside its block
    ''' definition. Any exception aborts the transaction and is swallowed, so the caller gets no
    ''' signal of failure.
    ''' </summary>
    Public Shared Sub RegenerateEnvelopes()
        Dim acDoc As Autodesk.AutoCAD.ApplicationServices.Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim acTransEnv As Transaction = acDoc.Database.TransactionManager.StartTransaction()
        Try
            Dim SymbolsObjIDs() As ObjectId
            Dim typedvalueAdd(0) As TypedValue
            ' The filter holds only a registered application name, so it matches any entity
            ' that has xdata for that application, whatever its content.
            typedvalueAdd.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "VESTHyDraw"), 0)
            Dim Filter As SelectionFilter = New SelectionFilter(typedvalueAdd)

            Dim dSymbolProp As SymbolProperty = New SymbolProperty(acDoc)

            Dim oPSRes As PromptSelectionResult = acDoc.Editor.SelectAll(Filter)
            Dim SSet As SelectionSet = oPSRes.Value
            ' When nothing matches, the status is not OK and the transaction commits without
            ' changes.
            If oPSRes.Status = PromptStatus.OK Then
                SSet = oPSRes.Value
                If Not SSet Is Nothing Then
                    SymbolsObjIDs = SSet.GetObjectIds
                    For Each SymbolObjID As ObjectId In SymbolsObjIDs
                        Dim acEnt As Entity = acTransEnv.GetObject(SymbolObjID, OpenMode.ForRead)
                        If dSymbolProp.IsEnvelope(acEnt) Then

                            'THis is a command to refresh envelope line, envelope line update automatically 
                            acEnt.UpgradeOpen()
                            ' RecordGraphicsModified needs the entity open for write, hence
                            ' the upgrade; the downgrade returns it to read so the loop leaves
                            ' every entity as it opened it.
                            acEnt.RecordGraphicsModified(True)
                            acEnt.DowngradeOpen()

                        Else
                            If dSymbolProp.IsValidSubSystem(acEnt) Then
                                Dim acSubSystemRef As BlockReference = acEnt
                                Dim acSubSystemDef As BlockTableRecord = acTransEnv.GetObject(acSubSystemRef.BlockTableRecord, OpenMode.ForRead)
                                Dim blockEenum As BlockTableRecordEnumerator = acSubSystemDef.GetEnumerator()

                                ' Every entity in the subsystem's block definition is opened
                                ' only to test whether it is an envelope.
                                While blockEenum.MoveNext()
                                    Dim acEntSub As Entity = acTransEnv.GetObject(blockEenum.Current, OpenMode.ForRead)
                                    If dSymbolProp.IsEnvelope(acEntSub) Then
                                        ' The outer block reference is flagged, not the nested
                                        ' envelope, so the whole subsystem insert is redrawn,
                                        ' once per envelope it contains.
                                        acEnt.UpgradeOpen()
                                        acEnt.RecordGraphicsModified(True)
                                        acEnt.DowngradeOpen()
                                    End If
                                End While
                            End If
                        End If
                    Next
                End If

            End If

            acTransEnv.Commit()
        Catch ex As Exception
            acTransEnv.Abort()
        Finally
            acTransEnv.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' Keeps envelope lines consistent after a port symbol moves or changes size. An envelope
    ''' that runs through the port's new extents is remembered for splitting, but only if
    ''' exactly one does. Two collinear envelopes through the old extents are merged into the
    ''' first and the second is erased. The remembered line is then cut so a gap the size of the
    ''' new extents opens around their centre, and the far half goes in as a clone. The caller
    ''' owns the transaction.
    ''' </summary>
    Public Shared Sub UpdateEnvelopeAtPort(ByVal acDocumnet As Document, ByVal acTrans As Transaction, ByVal BeforeGextents As Extents3d,
                                           ByVal AfterGextents As Extents3d)

        Dim objEnvelopeToErase As ObjectId
        Dim objEnvelopeID As ObjectIdCollection = GetEnvelopeLinePassingThrough(acDocumnet, acTrans, AfterGextents)

        ' Zero or several lines through the new extents leave the id null, so no split
        ' happens.
        If objEnvelopeID.Count = 1 Then
            objEnvelopeToErase = objEnvelopeID(0)
        End If

        objEnvelopeID = GetEnvelopeLinePassingThrough(acDocumnet, acTrans, BeforeGextents)

        ' Merging needs exactly two lines through the old extents; any other count skips it.
        If objEnvelopeID.Count = 2 Then
            Dim acLine1 As Line = acTrans.GetObject(objEnvelopeID(0), OpenMode.ForWrite)
            Dim acLine2 As Line = acTrans.GetObject(objEnvelopeID(1), OpenMode.ForWrite)

            Dim pt1 As Point3d = acLine1.StartPoint
            Dim pt2 As Vector3d = pt1.GetVectorTo(acLine1.EndPoint)

            'Check Envelope line are join or not
            If pt2.IsParallelTo((acLine2.StartPoint.GetVectorTo(acLine2.EndPoint))) AndAlso
                acLine1.GetClosestPointTo(acLine2.StartPoint, True).IsEqualTo(acLine2.StartPoint) Then
                ' When line2's start is nearer line1's end than line1's start, line2 lies past
                ' line1's end and the end is extended. Example: line1 (0,0)-(4,0) and line2
                ' (6,0)-(10,0) give 6 > 2, then 6 < 10, so line1 becomes (0,0)-(10,0).
                If acLine1.StartPoint.DistanceTo(acLine2.StartPoint) > acLine1.EndPoint.DistanceTo(acLine2.StartPoint) Then
                    ' Line1 is extended to whichever end of line2 is farther from line1's
                    ' start.
                    If acLine1.StartPoint.DistanceTo(acLine2.StartPoint) < acLine1.StartPoint.DistanceTo(acLine2.EndPoint) Then
                        acLine1.EndPoint = acLine2.EndPoint
                    Else
                        acLine1.EndPoint = acLine2.StartPoint
                    End If
                Else
                    ' Line2 lies before line1's start. Example: line1 (6,0)-(10,0) and line2
                    ' (0,0)-(4,0) give 6 < 2 as false, so line1's start becomes (0,0).
                    If acLine1.StartPoint.DistanceTo(acLine2.StartPoint) < acLine1.StartPoint.DistanceTo(acLine2.EndPoint) Then
                        acLine1.StartPoint = acLine2.EndPoint
                    Else
                        acLine1.StartPoint = acLine2.StartPoint
                    End If
                End If

                ' If the line chosen for splitting has just been merged away, the merged
                ' survivor is split instead, because it now covers that span.
                If Not objEnvelopeToErase.IsNull Then
                    If objEnvelopeToErase = acLine2.ObjectId Then
                        objEnvelopeToErase = acLine1.ObjectId
                    End If
                End If

                ' Only line2 is erased; line1 survives, carrying the combined span.
                acLine2.Erase()
            End If
        End If

        If Not objEnvelopeToErase.IsNull Then
            Dim SplitEnvelopeDone As Boolean = False
            Dim Ptmax = AfterGextents.MaxPoint
            Dim Ptmin = AfterGextents.MinPoint
            Dim acLine As Line = acTrans.GetObject(objEnvelopeToErase, OpenMode.ForWrite)
            Dim acLineClone As Line = acLine.Clone()
            ' Lines within 0.01 of level in Y are treated as horizontal; every other line is
            ' handled as vertical.
            If Abs(acLine.StartPoint.Y - acLine.EndPoint.Y) <= 0.01 Then
                ' The new ends lie on the horizontal centre line of the new extents, at their
                ' right and left edges, with Z set to 0.
                Dim StartPointNew As Point3d =
                    New Point3d(Ptmax.X, Ptmin.Y + ((Ptmax.Y - Ptmin.Y) / 2), 0)
                Dim EndPointNew As Point3d =
                    New Point3d(Ptmin.X, Ptmin.Y + ((Ptmax.Y - Ptmin.Y) / 2), 0)
                ' A split happens only if the line lies on that centre line within 0.001.
                ' Example: line (0,5)-(10,5) with extents (4,4)-(6,6) keeps (0,5)-(4,5), and
                ' the clone becomes (6,5)-(10,5).
                If Abs(acLine.StartPoint.Y - EndPointNew.Y) < 0.001 Then
                    SplitEnvelopeDone = True
                    If acLine.StartPoint.X < acLine.EndPoint.X Then
                        acLine.EndPoint = EndPointNew
                        acLineClone.StartPoint = StartPointNew
                    Else
                        acLineClone.EndPoint = StartPointNew
                        acLine.StartPoint = EndPointNew
                    End If
                End If
            Else
                ' The new ends lie on the vertical centre line of the new extents, at their
                ' bottom and top, with Z set to 0.
                Dim StartPointNew As Point3d =
            New Point3d(Ptmin.X + ((Ptmax.X - Ptmin.X) / 2), Ptmin.Y, 0)
                Dim EndPointNew As Point3d =
                    New Point3d(Ptmin.X + ((Ptmax.X - Ptmin.X) / 2), Ptmax.Y, 0)
                ' A vertical line is split only if its start X is within 0.001 of the centre X
                ' of the extents.
                If Abs(acLine.StartPoint.X - EndPointNew.X) < 0.001 Then
                    SplitEnvelopeDone = True
                    ' For an upward line, the original runs up to the bottom of the extents
                    ' and the clone starts at their top; a downward line has the halves
                    ' swapped.
                    If acLine.StartPoint.Y < acLine.EndPoint.Y Then
                        acLine.EndPoint = StartPointNew
                        acLineClone.StartPoint = EndPointNew
                    Else
                        acLineClone.EndPoint = EndPointNew
                        acLine.StartPoint = StartPointNew
                    End If
                End If
            End If


            ' The clone exists only in memory until it is appended and registered with the
            ' transaction. Without a split it is never added to the drawing.
            If SplitEnvelopeDone Then
                Dim acBlkTbl As BlockTable = acTrans.GetObject(acDocumnet.Database.BlockTableId, OpenMode.ForWrite)
                ' The second half always goes into model space, whichever space held the
                ' original line.
                Dim acBlkTblRec As BlockTableRecord = acTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
                acBlkTblRec.AppendEntity(acLineClone)
                acTrans.AddNewlyCreatedDBObject(acLineClone, True)
            Else
                acLineClone.Dispose()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Runs the same merge as UpdateEnvelopeAtPort on the two collinear envelopes through the
    ''' given extents, without any split. It uses the acDoc field, and the caller's transaction
    ''' must be committed for the change to persist.
    ''' </summary>
    Private Sub JoinEnvelopeAtPort(ByVal acTrans As Transaction, ByVal BeforeGextents As Extents3d)

        Dim objEnvelopeID As ObjectIdCollection = GetEnvelopeLinePassingThrough(acDoc, acTrans, BeforeGextents)

        If objEnvelopeID.Count = 2 Then
            Dim acLine1 As Line = acTrans.GetObject(objEnvelopeID(0), OpenMode.ForWrite)
            Dim acLine2 As Line = acTrans.GetObject(objEnvelopeID(1), OpenMode.ForWrite)

            Dim pt1 As Point3d = acLine1.StartPoint
            Dim pt2 As Vector3d = pt1.GetVectorTo(acLine1.EndPoint)

            'Check Envelope line are join or not
            If pt2.IsParallelTo((acLine2.StartPoint.GetVectorTo(acLine2.EndPoint))) AndAlso
                acLine1.GetClosestPointTo(acLine2.StartPoint, True).IsEqualTo(acLine2.StartPoint) Then
                If acLine1.StartPoint.DistanceTo(acLine2.StartPoint) > acLine1.EndPoint.DistanceTo(acLine2.StartPoint) Then
                    If acLine1.StartPoint.DistanceTo(acLine2.StartPoint) < acLine1.StartPoint.DistanceTo(acLine2.EndPoint) Then
                        acLine1.EndPoint = acLine2.EndPoint
                    Else
                        acLine1.EndPoint = acLine2.StartPoint
                    End If
                Else
                    If acLine1.StartPoint.DistanceTo(acLine2.StartPoint) < acLine1.StartPoint.DistanceTo(acLine2.EndPoint) Then
                        acLine1.StartPoint = acLine2.EndPoint
                    Else
                        acLine1.StartPoint = acLine2.StartPoint
                    End If
                End If
                acLine2.Erase()
            End If
        End If

    End Sub


    ''' <summary>
    ''' When no collection is given, deletion runs only after the selection helper returns True;
    ''' a given collection is deleted without prompting.
    ''' </summary>
    Public Sub DeleteSymbol(ByVal SymbolsObjIDs As ObjectIdCollection)
        If SymbolsObjIDs Is Nothing Then
            If SelectSymbols(acDoc, SymbolsObjIDs, True) Then
                Dim dSymbolProp As New SymbolProperty(acDoc)
                DeleteSelectedSymbols(SymbolsObjIDs, dSymbolProp)
                dSymbolProp = Nothing
            End If
        Else
            Dim dSymbolProp As New SymbolProperty(acDoc)
            DeleteSelectedSymbols(SymbolsObjIDs, dSymbolProp)
            dSymbolProp = Nothing
        End If
    End Sub
    ''' <summary>
    ''' Command entry point; it behaves the same as calling DeleteSymbol with Nothing.
    ''' </summary>
    <CommandMethod("DeleteSymbol")>
    Public Sub DeleteSymbol()

        Dim SymbolsObjIDs As ObjectIdCollection = Nothing
        If SelectSymbols(acDoc, SymbolsObjIDs, True) Then
            Dim dSymbolProp As New SymbolProperty(acDoc)
            DeleteSelectedSymbols(SymbolsObjIDs, dSymbolProp)
            dSymbolProp = Nothing
        End If

    End Sub
    ''' <summary>
    ''' Deletes every symbol in one transaction under one document lock, so any exception aborts
    ''' the whole batch and none of the deletions take effect. For each symbol, its related
    ''' objects are removed first. Port information is captured before the reference is erased,
    ''' and afterwards the envelope is regenerated and the gap filled.
    ''' </summary>
    Private Sub DeleteSelectedSymbols(ByVal SymbolsObjIDs As ObjectIdCollection, ByVal SymProperty As SymbolProperty)

        Dim acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction()
        ' The lock is taken before the Try, and the Finally releases it together with the
        ' transaction.
        Dim lock As DocumentLock = acDoc.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
        Try
            ' A Nothing collection throws here, inside the Try, and ends in an abort.
            If SymbolsObjIDs.Count > 0 Then
                For Each symbolobjectId As ObjectId In SymbolsObjIDs
                    ' Every id must be a block reference; any other entity fails the cast and
                    ' aborts the batch.
                    Dim acBlkRef As BlockReference = acTrans.GetObject(symbolobjectId, OpenMode.ForRead)

                    ' Connections are deleted for the whole collection, not just this symbol,
                    ' and this repeats on every iteration for a symbol that is not a jumping
                    ' reference.
                    If Not SymProperty.IsHyDrawJumpingReference(acBlkRef) Then
                        'Delete all this symbol connections
                        ConnectionsManager.DeleteConnectionsToSymbols(acDoc, acTrans, SymbolsObjIDs)
                    End If

                    'Delete all balloons
                    SymProperty.DeleteAllBalloons(acTrans, acBlkRef)

                    'Delete all End symbol
                    DeleteSymbolTerminators(acDoc, acTrans, acBlkRef.ObjectId.Handle)

                    'Remove design note
                    HelperClass.RemoveDesignNote(acTrans, acBlkRef)

                    'Declare regenerate stack when follows condition is true
                    Dim blnRegenerateStack As Boolean = SymProperty.IsPortSymbol(acBlkRef)

                    ' Port status and envelope id are read before Erase, while the reference
                    ' is still live.
                    Dim ObjectIDtoRegenerateStack As ObjectId = SymProperty.GetEnvelopeFromPort(acBlkRef)

                    ' The reference was opened for read, so it must be upgraded before it can
                    ' be erased.
                    acBlkRef.UpgradeOpen()
                    acBlkRef.Erase()

                    'Regenerate stack whose envelopes merged only if port deleted port symbol type only
                    If blnRegenerateStack Then
                        ' Regeneration runs only for port symbols whose envelope id is not
                        ' null.
                        If Not ObjectIDtoRegenerateStack.IsNull Then
                            RegenerateEnvelope(ObjectIDtoRegenerateStack)
                        End If
                    End If

                    ' Runs for every symbol, ports or not, and receives the id of the symbol
                    ' already erased.
                    GapFillingAfterDeleteFromStack(symbolobjectId, acTrans)

                Next
            End If
            acTrans.Commit()
        Catch ex As Exception
            acTrans.Abort()
        Finally
            lock.Dispose()
            acTrans.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Scans model space for entities with terminator xdata whose stored owner id equals the
    ''' decimal text of the symbol's handle value. For example, handle value 0x2A must match
    ''' "42". Matches are erased in the caller's transaction. Any exception stops the scan
    ''' silently, and erasures already made stay in that transaction.
    ''' </summary>
    Public Shared Sub DeleteSymbolDesignNotes(ByVal acDocument As Document, ByVal acTrans As Transaction,
                                                     ByVal SymbolHandle As Handle)
        Try
            Dim acBlkTbl As BlockTable
            acBlkTbl = acTrans.GetObject(acDocument.Database.BlockTableId, OpenMode.ForRead)

            Dim acBlkTblRec As BlockTableRecord
            acBlkTblRec = acTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForRead)

            Dim blkenum As BlockTableRecordEnumerator
            blkenum = acBlkTblRec.GetEnumerator()

            While blkenum.MoveNext()
                Dim oEnt As Entity = acTrans.GetObject(blkenum.Current, OpenMode.ForRead)
                Dim xdata As ResultBuffer = oEnt.GetXDataForApplication(TerminatorXdataAppName)
                If Not xdata Is Nothing Then

                    If GetTerminatorSymbolID(xdata) = SymbolHandle.Value.ToString Then
                        'This Designnote belonged to the symbol (Attribute OwnerHandle = Symbol ID Handle)
                        oEnt.UpgradeOpen()
                        oEnt.Erase()
                    End If
                End If
            End While
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Registers the application name if needed, then stores an XML element with the given
    ''' Position as one ASCII binary chunk. This replaces the line's xdata for that application.
    ''' Characters outside ASCII in Position are stored as '?'. The line must be open for write.
    ''' </summary>
    Private Sub AddXdataToEnvelope(ByVal acTrans As Transaction, ByVal acLine As Line, ByVal Position As String)

        Try
            Dim regAppTbl As RegAppTable = acTrans.GetObject(acDoc.Database.RegAppTableId, OpenMode.ForWrite)
            If Not regAppTbl.Has(EnvelopeXdataAppName) Then
                ' Xdata under an application name needs a matching RegAppTable record, so the
                ' record is created before the xdata is set.
                Dim regAppTblRec As RegAppTableRecord = New RegAppTableRecord()
                regAppTblRec.Name = EnvelopeXdataAppName
                regAppTbl.Add(regAppTblRec)
                acTrans.AddNewlyCreatedDBObject(regAppTblRec, True)
            End If

            Dim xDoc As XDocument = New XDocument()

            'Position
            Dim Root As XElement = New XElement("EnvelopeIineInfo")
            Dim child As XElement = New XElement("Position", Position)
            Root.Add(child)
            xDoc.Add(Root)
            Dim xresbuff As ResultBuffer = New ResultBuffer
            xresbuff.Add(New TypedValue(DxfCode.ExtendedDataRegAppName, EnvelopeXdataAppName))
            Dim strXML As String = xDoc.ToString
            Dim asciiEnc As New System.Text.ASCIIEncoding
            xresbuff.Add(New TypedValue(DxfCode.ExtendedDataBinaryChunk, asciiEnc.GetBytes(strXML)))
            acLine.XData = xresbuff
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Tags a polyline as an envelope with XML holding AppVersion R1 and an empty DisplayText
    ''' element, encoded as UTF-8. The XML has no Position element, so GetEnvelopeLinePosition
    ''' returns an empty string for such a polyline. Errors are swallowed.
    ''' </summary>
    Friend Sub AddXdataToEnvelope(ByVal acDocument As Document, ByVal acTrans As Transaction, ByVal acPLine As Polyline)

        Try
            Dim regAppTbl As RegAppTable = acTrans.GetObject(acDocument.Database.RegAppTableId, OpenMode.ForWrite)
            If Not regAppTbl.Has(EnvelopeXdataAppName) Then
                Dim regAppTblRec As RegAppTableRecord = New RegAppTableRecord()
                regAppTblRec.Name = EnvelopeXdataAppName
                regAppTbl.Add(regAppTblRec)
                acTrans.AddNewlyCreatedDBObject(regAppTblRec, True)
            End If

            Dim xDoc As XDocument = New XDocument()

            'Position
            Dim Root As XElement = New XElement(strRootElement)
            Dim child As XElement = New XElement("AppVersion", "R1")
            Root.Add(child)
            child = Nothing

            child = New XElement(strDisplayText)
            Root.Add(child)
            child = Nothing

            xDoc.Add(Root)
            Dim xresbuff As ResultBuffer = New ResultBuffer
            xresbuff.Add(New TypedValue(DxfCode.ExtendedDataRegAppName, EnvelopeXdataAppName))
            Dim strXML As String = xDoc.ToString
            Dim asciiEnc As New System.Text.UTF8Encoding
            xresbuff.Add(New TypedValue(DxfCode.ExtendedDataBinaryChunk, asciiEnc.GetBytes(strXML)))
            acPLine.XData = xresbuff
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Any xdata under the envelope application name counts, whatever it contains.
    ''' </summary>
    Private Shared Function isEnvelopeLine(ByVal acTrans As Transaction, ByVal acEntity As Entity) As Boolean
        Try
            Dim xDataResBuffer As ResultBuffer = acEntity.GetXDataForApplication(EnvelopeXdataAppName)
            If Not xDataResBuffer Is Nothing Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' An entity without envelope xdata gets an empty string from the helper, not TOP; TOP is
    ''' returned only when reading the xdata throws.
    ''' </summary>
    Public Function GetEnvelopeLinePosition(ByVal acTrans As Transaction, ByVal acEntity As Entity) As String
        Dim Position As String = "TOP"
        Try
            Dim xDataResBuffer As ResultBuffer = acEntity.GetXDataForApplication(EnvelopeXdataAppName)
            Position = GetEnvelopeLinePositionFromXdata(xDataResBuffer)
        Catch ex As Exception
        End Try
        Return Position
    End Function

    ''' <summary>
    ''' Returns the text of the first Position element found in a binary chunk. A chunk that
    ''' fails to decode or parse is skipped, and the result is empty when no chunk yields a
    ''' value.
    ''' </summary>
    Private Function GetEnvelopeLinePositionFromXdata(ByVal xDataResBuffer As ResultBuffer) As String

        If xDataResBuffer Is Nothing Then Return String.Empty

        For Each tv As TypedValue In xDataResBuffer
            Try
                ' 1004 is the binary chunk type code that AddXdataToEnvelope uses to store the
                ' XML.
                If tv.TypeCode = 1004 Then
                    Dim strxdata As String = ByteArrayToStr(tv.Value)
                    Dim xXmlDoc = XDocument.Parse(strxdata)
                    Return xXmlDoc.Descendants("Position")(0).Value
                End If
            Catch ex As Exception
            End Try
        Next
        Return String.Empty
    End Function

    ''' <summary>
    ''' Decodes as ASCII, so any byte above 127 becomes '?'.
    ''' </summary>
    Public Shared Function ByteArrayToStr(ByVal dBytes() As Byte) As String

        Dim strText As String
        Dim UE As New System.Text.ASCIIEncoding
        strText = UE.GetString(dBytes)
        Return strText

    End Function

    ''' <summary>
    ''' Returns the id of the named layer, creating it with default properties if it does not
    ''' exist. Errors are not caught, so a name the layer table rejects throws to the caller.
    ''' </summary>
    Private Function GetLayer(ByVal acDoc As Document, ByVal acTrans As Transaction, ByVal LayerName As String) As ObjectId

        Dim acLyrTbl As LayerTable
        acLyrTbl = acTrans.GetObject(acDoc.Database.LayerTableId, OpenMode.ForRead)
        ' This parses as (Has(...) = False) = True, which is True exactly when the layer is
        ' missing.
        If acLyrTbl.Has(LayerName) = False = True Then
            Dim acLyrTblRec As New LayerTableRecord
            acLyrTblRec.Name = LayerName
            ' The table was opened for read, so it is upgraded before a record is added.
            acLyrTbl.UpgradeOpen()
            GetLayer = acLyrTbl.Add(acLyrTblRec)
            acTrans.AddNewlyCreatedDBObject(acLyrTblRec, True)
        Else
            GetLayer = acLyrTbl(LayerName)
        End If

    End Function

#Region "Add Port command"
    ''' <summary>
    ''' Inserts a port on the given symbol without prompting.
    ''' </summary>
    Public Sub InsertPort(ByVal SymbolObjID As ObjectId)
        InsertPortToSymbol(SymbolObjID)
    End Sub

    ''' <summary>
    ''' The command prompts for one symbol with a localized message; if the selection helper
    ''' returns False, nothing is inserted.
    ''' </summary>
    <CommandMethod("SymbolPort")>
    Public Sub InsertPort()
        Dim SymbolObjID As ObjectId
        If SelectASymbol(acDoc, SymbolObjID, GetResManagerObject.GetString("SelectSymbolToInsertPort"), True, False) Then
            InsertPortToSymbol(SymbolObjID)
        End If
    End Sub
#End Region

#Region "Private methods"

    ''' <summary>
    ''' Reads the entity's data into a new component and adds that component to the system. Both
    ''' oSymbolProperty and oHydrwSystem must be set first.
    ''' </summary>
    Private Function AddComponent(ByVal oEntity As Entity) As Component
        mvarComponent = New Component

        oSymbolProperty.ReadData(oEntity, mvarComponent)
        oHydrwSystem.Components.Add(mvarComponent)
        Return mvarComponent
    End Function

    ''' <summary>
    ''' Returns the SymbolType internal property of the symbol, read in its own transaction. As
    ''' a side effect it adds a component to the system. On any exception the transaction aborts
    ''' and the function returns Nothing.
    ''' </summary>
    Private Function GetApplication(ByVal SymObjId As ObjectId) As String

        Dim acDb As Database = acDoc.Database

        Dim acTrans As Transaction = acDb.TransactionManager.StartTransaction

        Try
            'BlockReference from where value is required
            Dim DesSymEntity As Entity = acTrans.GetObject(SymObjId, OpenMode.ForRead)
            Dim oCurrentSymbol As Component = AddComponent(DesSymEntity)
            ' A component without a SymbolType entry throws here, so the function returns
            ' Nothing.
            Dim strSymbolType As String = oCurrentSymbol.InternalProperties("SymbolType").Value
            acTrans.Commit()
            Return strSymbolType
        Catch ex As Exception
            acTrans.Abort()
        Finally
            acTrans.Dispose()
        End Try

    End Function
#End Region

End Class
End Namespace

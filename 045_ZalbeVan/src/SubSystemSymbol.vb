Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.IO
Imports System.Data.OleDb
Imports System.Text
Imports System.DateTime
Imports Autodesk.AutoCAD.Interop
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Interop.Common
Imports Autodesk.AutoCAD.Geometry
Imports ZalbeVan.MModifySymbol
Imports ZalbeVan.MSymbol
Imports ObvaRia
Imports HyDrawCAD_Connections
Imports HyDrawCAD2024_Utility
Imports VestLocalization
''' <summary>
''' Builds a subsystem symbol from a selection in two passes: the selection is split into linked
''' entities (symbols, connection lines, connection display texts) and plain geometry. Both groups
''' are then cloned into a temporary drawing, and the links are re-pointed to the clones. The result
''' is saved as a DWG and a GIF under the subsystem symbol folders. The two helper fields are
''' rebound to whichever document the current step reads.
''' </summary>
Public Class SubSystemSymbol
    Private mvarFolderID As Int32
    Private mvarLibraryID As Int32
    Private msgcaption As String

    ''' <summary>
    ''' Captured when the object is constructed, so every read of the source selection goes to the
    ''' document that was active at that moment, even if another document becomes active later.
    ''' </summary>
    Dim acDoc As Document = Application.DocumentManager.MdiActiveDocument
    ''' <summary>
    ''' Rebound by SplitSelection to the source document and by WriteSubSystemSymbol to the temporary
    ''' document, so a helper call made after WriteSubSystemSymbol runs against the temporary drawing.
    ''' </summary>
    Dim oSymbolProperty As SymbolProperty
    Dim oConnProperty As ConnectionProperties
    Dim oUtility As New CUtility
    Dim acSSPrompt As PromptSelectionResult
    Dim oResManager As New ResManager
    ''' <summary>
    ''' Loads the localized caption once; every message box shown by this class uses it as its
    ''' title.
    ''' </summary>
    Sub New()
        msgcaption = oResManager.GetString("AddNewSubSystem")
    End Sub
    ''' <summary>
    ''' Single-pass variant of the build. An empty selection shows a message and exits without a
    ''' return value, which yields False. A failure during the build aborts the transaction and
    ''' returns False; every other path reaches the final Return True.
    ''' </summary>
    Public Function CreateSubSystemSymbol1(ByVal SymbolName As String, _
                                  ByVal SeletedEntities() As ObjectId, _
                                  ByVal basepoint As Point3d) As Boolean

        If SeletedEntities.Count = 0 Then
            MsgBox(oResManager.GetString("SelectSubSystemToAddToLibrary"), MsgBoxStyle.OkOnly, msgcaption)
            Exit Function
        End If

        ' Files land at <SubSystemDataPath>\Symbols\gif\<name>.gif and \Symbols\dwg\<name>.dwg;
        ' for SymbolName "Pump1" these end in gif\Pump1.gif and dwg\Pump1.dwg, and an existing
        ' file of that name is replaced by the SaveAs below.
        Dim DataIniPath As String = (New CUtility).SubSystemDataPath
        Dim sDataPath As String = DataIniPath & "\Symbols"

        oSymbolProperty = New SymbolProperty(acDoc)
        oConnProperty = New ConnectionProperties(acDoc)

        Dim path, gifile, dwgfile As String
        path = sDataPath
        If Not Directory.Exists(path) Then
            Directory.CreateDirectory(path)
        End If
        gifile = path & "\gif\"
        dwgfile = path & "\dwg\"
        If Not Directory.Exists(gifile) Then
            Directory.CreateDirectory(gifile)
        End If
        If Not Directory.Exists(dwgfile) Then
            Directory.CreateDirectory(dwgfile)
        End If

        gifile = gifile & SymbolName & ".gif"
        dwgfile = dwgfile & SymbolName & ".dwg"

        Dim acConnObjIds As New ObjectIdCollection
        Dim acEnvObjIds As New ObjectIdCollection

        ' Bounding box accumulators; they keep their zero start values only until the first entity
        ' with valid extents overwrites all four at once.
        Dim extMin() As Double = {0, 0}
        Dim extMax() As Double = {0, 0}
        ' Stays 1 unless the source drawing is metric, in which case every copied entity is later
        ' scaled by 25.4 about the base point.
        Dim ScleFactor As Double = 1
        Dim oheight, owidth As UInt32

        Dim acTempDoc As Document = Nothing
        Dim db As Database = acDoc.Database

        Dim trans1 As Transaction = acDoc.Database.TransactionManager.StartTransaction()
        Try
            acTempDoc = Document.Create("")
            acTempDoc = acDocMgr.Add("Temp")

            Dim acTempDb As Database
            Dim oTrans As Transaction
            Dim acDocLock As DocumentLock

            Dim lwPolySourceId As ObjectId
            ' Erased ids are skipped. Symbols, connection lines and connection display texts go to
            ' acConnObjIds, which is deep-cloned with an id map so their cross references can be
            ' rewritten. Everything else goes to acEnvObjIds, which is copied by a plain Wblock.
            For Each lwPolySourceId In SeletedEntities
                If Not lwPolySourceId.IsErased Then
                    Dim ent As Entity = CType(trans1.GetObject(lwPolySourceId, OpenMode.ForRead),  _
                        Entity)

                    If oSymbolProperty.IsValidSymbol(ent) Or _
                    oConnProperty.IsValidConnectionLine(ent) Or _
                    oConnProperty.IsValidConnectionDisplayText(ent) Then
                        acConnObjIds.Add(ent.ObjectId)
                    Else
                        acEnvObjIds.Add(lwPolySourceId)
                    End If
                    ent.Dispose()
                End If
            Next

            Dim Settings As Settings
            ' The unit setting is read from the source before being forced to imperial for the
            ' temporary drawing; the scale factor above depends on reading it first.
            Settings = CUtility.ReadData(acDoc)
            If (Settings.DrawingUnit = Settings.EnumUnitType.Metric) Then
                ScleFactor = 25.4
            End If

            Settings.DrawingUnit = Settings.EnumUnitType.Imperial
            CUtility.SaveData(Settings, acTempDoc)

            acTempDb = acTempDoc.Database
            oTrans = acTempDoc.Database.TransactionManager.StartTransaction()
            ' A document that is not active must be locked before its database can be written; the
            ' lock is released in the inner Finally.
            acDocLock = acTempDoc.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)

            Try
                ' Writes the plain geometry into the temporary database relative to the picked
                ' base point.
                db.Wblock(acTempDb, acEnvObjIds, basepoint, DuplicateRecordCloning.Ignore)

                Dim obt As BlockTable = CType(oTrans.GetObject(acTempDb.BlockTableId, OpenMode.ForRead), _
                                                BlockTable)

                Dim acBlkTblRec As BlockTableRecord = _
                    CType(oTrans.GetObject(obt(BlockTableRecord.ModelSpace), _
                    OpenMode.ForWrite), Autodesk.AutoCAD.DatabaseServices.BlockTableRecord)
                Dim btrEnum As BlockTableRecordEnumerator = acBlkTblRec.GetEnumerator()

                Dim acIdMap As New IdMapping()
                ' The id map records each source id (Key) against its clone (Value); the
                ' classification loop and balloon rewrite below depend on these pairs.
                acTempDb.WblockCloneObjects(acConnObjIds, acBlkTblRec.ObjectId, acIdMap, _
                DuplicateRecordCloning.Ignore, False)

                Dim acSymbolIDs As New IdMapping
                Dim acLineConnIDs As New IdMapping
                Dim acDisplayTextConnIDs As New IdMapping
                ' Classification is repeated on the clones because only the clones' ids are needed
                ' for relinking; each clone lands in at most one map, checked in symbol, line,
                ' text order.
                For Each objId As ObjectId In acConnObjIds
                    Dim acEnt As Entity = CType(oTrans.GetObject(acIdMap.Item(objId).Value, _
                                                    OpenMode.ForRead), _
                                                    Entity)
                    If oSymbolProperty.IsValidSymbol(acEnt) Then
                        acSymbolIDs.Add(acIdMap.Item(objId))
                    ElseIf oConnProperty.IsValidConnectionLine(acEnt) Then
                        acLineConnIDs.Add(acIdMap.Item(objId))
                    ElseIf oConnProperty.IsValidConnectionDisplayText(acEnt) Then
                        acDisplayTextConnIDs.Add(acIdMap.Item(objId))
                    End If
                    acEnt.Dispose()
                Next

                'Change balloons in symbol to notations
                For Each objPair As IdPair In acSymbolIDs
                    ' Balloons are looked up by the source symbol handle (Key) and rewritten to
                    ' point at the cloned symbol handle (Value), so they stay attached inside the
                    ' new drawing.
                    Dim acBalloonIDs As ObjectIdCollection = oSymbolProperty.GetSymbolBalloonIDs(oTrans, _
                                                                                                 objPair.Key.Handle)
                    For Each balloonId As ObjectId In acBalloonIDs
                        oSymbolProperty.ChangeXdataToBalloon(balloonId, objPair.Value.Handle)
                    Next

                Next

                'Change Connection name in Line Connection
                oConnProperty.ChangeDisplayTextHandleOfConnectionLines(acLineConnIDs, acDisplayTextConnIDs)

                Dim objColl1 As New DBObjectCollection
                ' Scaling about the base point keeps that point fixed, so the saved symbol still
                ' inserts at the same reference location.
                Dim MScleFactor As Matrix3d = Matrix3d.Scaling(ScleFactor, basepoint)
                Dim Isfirsts As Boolean = True
                ' Step through the objects in the Model space
                While btrEnum.MoveNext()
                    ' Get the entity
                    Dim acEnt As Entity
                    ' Opened for write because the scale transform below modifies the entity in
                    ' place.
                    acEnt = CType(oTrans.GetObject(btrEnum.Current, OpenMode.ForWrite), Entity)

                    If Not ScleFactor.Equals(1) Then
                        acEnt.TransformBy(MScleFactor)
                    End If

                    Dim oext As Extents3d
                    Try
                        ' Entities without geometric extents throw here; the empty Catch leaves
                        ' oext at its default, and the comparison below then skips that entity.
                        oext = acEnt.GeometricExtents
                    Catch ex As Exception

                    End Try

                    If oext <> New Extents3d Then
                        ' Running union of all extents: boxes (0,0)-(10,5) and (-2,3)-(8,12) give
                        ' min (-2,0) and max (10,12).
                        If Isfirsts Then
                            extMin(0) = oext.MinPoint.X
                            extMin(1) = oext.MinPoint.Y
                            extMax(0) = oext.MaxPoint.X
                            extMax(1) = oext.MaxPoint.Y
                            Isfirsts = False
                        Else
                            If oext.MinPoint.X <= extMin(0) Then
                                extMin(0) = oext.MinPoint.X
                            End If
                            If oext.MinPoint.Y <= extMin(1) Then
                                extMin(1) = oext.MinPoint.Y
                            End If
                            If oext.MaxPoint.X >= extMax(0) Then
                                extMax(0) = oext.MaxPoint.X
                            End If
                            If oext.MaxPoint.Y >= extMax(1) Then
                                extMax(1) = oext.MaxPoint.Y
                            End If
                        End If
                    End If
                    acEnt.Dispose()
                End While

                ' Saved before ChangeSymbolToNonColor runs, so the DWG holds the drawing as it was
                ' before that call.
                acTempDoc.Database.SaveAs(dwgfile, DwgVersion.Current)
                MModifySymbol.ChangeSymbolToNonColor(acTempDoc)

                Dim ptc1 As New Point2d(extMin(0), extMin(1))
                Dim ptc2 As New Point2d(extMax(0), extMax(1))

                owidth = Math.Abs(extMax(0) - extMin(0))
                oheight = Math.Abs(extMax(1) - extMin(1))

                ' Preview size is 3.6 units per drawing unit, clamped to 256..768: a width of 50
                ' becomes 180 and is raised to 256, 100 gives 360, and 300 gives 1080 and is cut
                ' to 768.
                owidth = owidth * 3.6
                If owidth < 256 Then
                    owidth = 256
                Else
                    If owidth > 768 Then
                        owidth = 768
                    End If
                End If

                oheight = oheight * 3.6
                If oheight < 256 Then
                    oheight = 256
                Else
                    If oheight > 768 Then
                        oheight = 768
                    End If
                End If
                oTrans.Commit()
            Catch ex As Exception
                oTrans.Abort()
                Throw
            Finally
                oTrans.Dispose()
                acDocLock.Dispose()
            End Try

            Dim pre As UInt32
            Try
                ' The model background is switched to white and the old value kept; if reading the
                ' preference fails, pre stays 0 and that value is written back below.
                pre = Application.Preferences.Display.GraphicsWinModelBackgrndColor
                Application.Preferences.Display.GraphicsWinModelBackgrndColor = _
                                    Convert.ToUInt32(ColorTranslator.ToOle(Color.White))
            Catch ex As Exception

            End Try

            CreateImage(acTempDoc, gifile, owidth, oheight)

            Try
                Application.Preferences.Display.GraphicsWinModelBackgrndColor = pre
            Catch

            End Try

            trans1.Commit()

        Catch ex As Exception
            trans1.Abort()
            Return False
        Finally
            trans1.Dispose()

            ' The temporary document is discarded without saving again; only the files written
            ' earlier remain.
            acTempDoc.CloseAndDiscard()
        End Try

        Return True

    End Function
    ''' <summary>
    ''' Two-stage build: SplitSelection splits the selection and WriteSubSystemSymbol writes the files. Any
    ''' exception from either stage returns False. An empty selection shows a message and exits
    ''' without a value, which also yields False.
    ''' </summary>
    Public Function CreateSubSystemSymbol(ByVal SymbolName As String, _
                                  ByVal SeletedEntities() As ObjectId, _
                                  ByVal basepoint As Point3d) As Boolean


        Try
            If SeletedEntities.Count = 0 Then
                MsgBox(oResManager.GetString("SelectSubSystemToAddToLibrary"), MsgBoxStyle.OkOnly, msgcaption)
                Exit Function
            End If
            
            Dim objIdColl As New ObjectIdCollection
            Dim SymbolAndConnID As New ObjectIdCollection
            SplitSelection(SeletedEntities, objIdColl, SymbolAndConnID)

            WriteSubSystemSymbol(SymbolName, basepoint, objIdColl, SymbolAndConnID)

            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Replaces both ByRef collections with new ones, so anything the caller passed in is dropped.
    ''' Erased ids are skipped, and linked entity types are separated from plain geometry just as in
    ''' the single-pass version.
    ''' </summary>
    Private Sub SplitSelection(ByVal SeletedEntities() As ObjectId, _
                             ByRef objIdColl As ObjectIdCollection, _
                             ByRef SymbolAndConnID As ObjectIdCollection)

        oSymbolProperty = New SymbolProperty(acDoc)
        oConnProperty = New ConnectionProperties(acDoc)

        objIdColl = New ObjectIdCollection
        SymbolAndConnID = New ObjectIdCollection

        Using tran As Transaction = acDoc.Database.TransactionManager.StartTransaction()
            Dim ent As Entity
            For Each objID As ObjectId In SeletedEntities
                If Not objID.IsErased Then
                    ent = CType(tran.GetObject(objID, OpenMode.ForRead), Entity)
                    If oSymbolProperty.IsValidSymbol(ent) Or _
                    oConnProperty.IsValidConnectionLine(ent) Or _
                    oConnProperty.IsValidConnectionDisplayText(ent) Then
                        SymbolAndConnID.Add(ent.ObjectId)
                    Else
                        objIdColl.Add(objID)
                    End If
                End If
            Next
            tran.Commit()
        End Using

    End Sub
    ''' <summary>
    ''' Opens a new document from a template, copies the source settings into it with the unit
    ''' forced to imperial, and clones both groups into model space. It then relinks the clones,
    ''' measures the drawing, saves the DWG, captures the GIF and discards the document.
    ''' </summary>
    Public Function WriteSubSystemSymbol(ByVal SymbolName As String, _
                      ByVal basepoint As Point3d, _
                      ByVal objIdColl As ObjectIdCollection, _
                      ByVal SymbolAndConnID As ObjectIdCollection) As Boolean

        Dim oHeight, oWidth As Double
        '1. create folders and initilize 
        Dim GifFilepath As String = String.Empty
        Dim DwgFilepath As String = String.Empty

        GetSymbolANDImagePath(SymbolName, GifFilepath, DwgFilepath)

        ' The template is named without a path, so it is resolved through the application's
        ' template search.
        Dim actempDoc As Document = Application.DocumentManager.Add("HyDraw Metric.dwt")
        Try

            Dim ScaleFactor As Double = 1
            Dim Settings As Settings
            ' Metric source drawings get a 25.4 scale factor, which GetHeightWidth applies to every
            ' entity in model space.
            Settings = CUtility.ReadData(acDoc)
            If (Settings.DrawingUnit = Settings.EnumUnitType.Metric) Then
                ScaleFactor = 25.4
            End If
            'set the data where to store a environment 
            Settings.DrawingUnit = Settings.EnumUnitType.Imperial
            CUtility.SaveData(Settings, actempDoc)

            ' Rebound to the temporary document because the relinking below reads and writes the
            ' clones there.
            oSymbolProperty = New SymbolProperty(actempDoc)
            oConnProperty = New ConnectionProperties(actempDoc)
            Using docLock As DocumentLock = actempDoc.LockDocument(DocumentLockMode.ProtectedAutoWrite, _
                                                            Nothing, Nothing, False)
                Using tran As Transaction = actempDoc.Database.TransactionManager.StartTransaction()

                    Dim acbow As Database = actempDoc.Database
                    ' The clones keep their source coordinates; setting the insertion base to the
                    ' picked point makes the saved drawing insert relative to it.
                    acbow.Insbase = basepoint
                    Dim acBlkTbl As BlockTable = tran.GetObject(acbow.BlockTableId, OpenMode.ForRead)

                    Dim acBlkTblRec As BlockTableRecord = tran.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), _
                                OpenMode.ForWrite)
                    Dim acIdMap1 As New IdMapping()
                    ' The two groups are cloned in separate calls with separate maps, so
                    ' UpdatefromMaping can tell which group each clone came from. Envelope display
                    ' texts are looked up in the plain geometry map, connection display texts in both.
                    acbow.WblockCloneObjects(objIdColl, acBlkTblRec.ObjectId, acIdMap1, _
                                             DuplicateRecordCloning.Ignore, False)
                    Dim acIdMap2 As New IdMapping()

                    'This code below is to set symbol go to model space instead of another space
                    acbow.WblockCloneObjects(SymbolAndConnID, acBlkTblRec.ObjectId, acIdMap2, _
                                             DuplicateRecordCloning.Ignore, False)

                    ' Must run before GetHeightWidth and SaveAs so that the saved file contains
                    ' the rewritten handles and port data.
                    UpdatefromMaping(tran, SymbolAndConnID, acIdMap2, objIdColl, acIdMap1, actempDoc)

                    ' Scales every model space entity and returns the clamped preview height
                    ' through the ByRef argument.
                    GetHeightWidth(tran, acBlkTblRec, basepoint, ScaleFactor, oHeight, oWidth)

                    'save drawing to file and assign data to library
                    actempDoc.Database.SaveAs(DwgFilepath, DwgVersion.Current)
                    MModifySymbol.ChangeSymbolToNonColor(actempDoc)
                    tran.Commit()
                End Using
            End Using

            'capture image of the symbol and save it to file
            CreateImage(actempDoc, GifFilepath, oWidth, oHeight)
        Catch
            actempDoc.CloseAndDiscard()
            Throw
        End Try
        ' Closing discards the temporary document; the DWG and GIF already on disk stay.
        actempDoc.CloseAndDiscard()

        Return True
    End Function

    ''' <summary>
    ''' Paints the background white, refreshes connection settings, zooms to extents and captures a
    ''' fixed 519 by 319 preview saved as GIF, then restores the background colour.
    ''' </summary>
    Sub CreateImage(ByVal acTempDoc As Document, ByVal GifFilepath As String, ByVal owidth As Double, ByVal oheight As Double)
        Dim pre As UInt32
        Try
            pre = Application.Preferences.Display.GraphicsWinModelBackgrndColor
            Application.Preferences.Display.GraphicsWinModelBackgrndColor = _
                                Convert.ToUInt32(ColorTranslator.ToOle(Color.White))
        Catch

        End Try

        Call (New ConnectionsManager).UpdateSetting()

        ' Zooms to the extents of the whole drawing so it fills the view before the preview is
        ' taken.
        CType(Application.AcadApplication, AcadApplication).ZoomExtents()

        Dim bmp As System.Drawing.Bitmap
        ' The bitmap is disposed right after saving so the GIF file is not left locked.
        bmp = acTempDoc.CapturePreviewImage(519, 319)
        bmp.Save(GifFilepath, ImageFormat.Gif)
        bmp.Dispose()

        Try
            ' Restores the colour saved above; a failure here is ignored and leaves the background
            ' white.
            Application.Preferences.Display.GraphicsWinModelBackgrndColor = pre
        Catch

        End Try

    End Sub
    ''' <summary>
    ''' Creates the Symbols, gif and dwg folders when missing and returns full file paths built from
    ''' the symbol name, with no check on the characters in the name.
    ''' </summary>
    Private Sub GetSymbolANDImagePath(ByVal SymbolName As String, _
                                      ByRef GifFilepath As String, _
                                      ByRef DwgFilepath As String)
        Dim DataIniPath As String = (New CUtility).SubSystemDataPath
        Dim sDataPath As String = DataIniPath & "\Symbols"
        If Not Directory.Exists(sDataPath) Then
            Directory.CreateDirectory(sDataPath)
        End If
        GifFilepath = sDataPath & "\gif\"
        DwgFilepath = sDataPath & "\dwg\"
        If Not Directory.Exists(GifFilepath) Then
            Directory.CreateDirectory(GifFilepath)
        End If
        If Not Directory.Exists(DwgFilepath) Then
            Directory.CreateDirectory(DwgFilepath)
        End If

        GifFilepath = GifFilepath & SymbolName & ".gif"
        DwgFilepath = DwgFilepath & SymbolName & ".dwg"

    End Sub

    ''' <summary>
    ''' Indexes the clones by the decimal text of their source handle, then re-points balloons,
    ''' ports, connection texts and envelope texts at the clones. Dictionary.Add throws on a
    ''' repeated key, and the outer Catch passes any failure on to the caller.
    ''' </summary>
    Private Sub UpdatefromMaping(ByVal oTrans As Transaction, _
                                 ByVal SymbolAndConnID As ObjectIdCollection, _
                                 ByVal acIdMap As IdMapping, _
                                 ByVal OtherEntity As ObjectIdCollection, _
                                 ByVal OtherEntityacIdMap As IdMapping, _
                                 ByVal actempDoc As Document)
        Try
            Dim acSymbolIDs As New Dictionary(Of String, ObjectId)
            Dim acPortSymbolIDs As New Dictionary(Of String, ObjectId)
            Dim acLineConnIDs As New Dictionary(Of String, ObjectId)
            Dim acDisplayTextConnIDs As New Dictionary(Of String, ObjectId)

            Dim acEnvelopeLayerIDs As New Dictionary(Of String, ObjectId)
            Dim acEnvelopeDisplaysIDs As New Dictionary(Of String, ObjectId)

            ' The tests run in envelope, port, symbol, line, text order, so an entity that passes
            ' several tests is filed only under the first one that matches.
            For Each objId As ObjectId In SymbolAndConnID
                Dim acObjIdPair As IdPair = acIdMap.Item(objId)
                Dim acEnt As Entity = CType(oTrans.GetObject(acObjIdPair.Value, _
                                                OpenMode.ForRead), _
                                                Entity)
                If oSymbolProperty.IsEnvelope(acEnt) Then
                    acEnvelopeLayerIDs.Add(acObjIdPair.Key.Handle.Value.ToString, acObjIdPair.Value)
                ElseIf oSymbolProperty.IsPortSymbol(acEnt) Then
                    acPortSymbolIDs.Add(acObjIdPair.Key.Handle.Value.ToString, acObjIdPair.Value)
                ElseIf oSymbolProperty.IsValidSymbol(acEnt) Then
                    acSymbolIDs.Add(acObjIdPair.Key.Handle.Value.ToString, acObjIdPair.Value)
                ElseIf oConnProperty.IsValidConnectionLine(acEnt) Then
                    acLineConnIDs.Add(acObjIdPair.Key.Handle.Value.ToString, acObjIdPair.Value)
                ElseIf oConnProperty.IsValidConnectionDisplayText(acEnt) Then
                    acDisplayTextConnIDs.Add(acObjIdPair.Key.Handle.Value.ToString, acObjIdPair.Value)
                End If
            Next
            ' Envelope display texts, and any connection display texts outside the linked group,
            ' are taken from the plain geometry clones.
            For Each objId As ObjectId In OtherEntity
                Dim acObjIdPair As IdPair = OtherEntityacIdMap.Item(objId)
                Dim acEnt As Entity = CType(oTrans.GetObject(acObjIdPair.Value, _
                                                OpenMode.ForRead), _
                                                Entity)
                If oSymbolProperty.IsValidEnvelopeDisplayText(acEnt) Then
                    acEnvelopeDisplaysIDs.Add(acObjIdPair.Key.Handle.Value.ToString, acObjIdPair.Value)
                ElseIf oConnProperty.IsValidConnectionDisplayText(acEnt) Then
                    acDisplayTextConnIDs.Add(acObjIdPair.Key.Handle.Value.ToString, acObjIdPair.Value)
                End If
            Next

            ' Here the clone's own handle is used both to find the balloons and as their new
            ' target, unlike the single-pass version, which looks them up by source handle.
            For i As Integer = 0 To acSymbolIDs.Count - 1
                Dim ObjId As ObjectId
                'get Symbol Id
                ObjId = acSymbolIDs.Values(i)
                Dim acBalloonIDs As ObjectIdCollection = oSymbolProperty.GetSymbolBalloonIDs(oTrans, _
                                                                                             ObjId.Handle)
                'change ballons to nonexisted notes
                If acBalloonIDs.Count > 0 Then
                    For Each balloonId As ObjectId In acBalloonIDs
                        oSymbolProperty.ChangeXdataToBalloon(balloonId, ObjId.Handle)
                    Next
                End If
            Next

            ' Envelopes get the same balloon rewrite as symbols, using the cloned envelope handle.
            For i As Integer = 0 To acEnvelopeLayerIDs.Count - 1
                'get Symbol Id
                Dim ObjId As ObjectId = acEnvelopeLayerIDs.Values(i)
                Dim acBalloonIDs As ObjectIdCollection = oSymbolProperty.GetSymbolBalloonIDs(oTrans, _
                                                                                             ObjId.Handle)
                'change ballons to nonexisted notes
                If acBalloonIDs.Count > 0 Then
                    For Each balloonId As ObjectId In acBalloonIDs
                        oSymbolProperty.ChangeXdataToBalloon(balloonId, ObjId.Handle)
                    Next
                End If
            Next

            ' Ports are reattached before the display text links are rewritten; the ordering of
            ' the last two calls does not depend on this one.
            UpdatePortInformation(oTrans, acEnvelopeLayerIDs, acPortSymbolIDs, actempDoc)
            'Change the connection Hand of the DisplayText connection to the new line connections
            oConnProperty.ChangeDisplayTextHandleOfConnectionLines_New(acLineConnIDs, acDisplayTextConnIDs)
            oSymbolProperty.ChangeDisplayTextHandleOfEnvelopes(acEnvelopeLayerIDs, acEnvelopeDisplaysIDs)

        Catch ex As Exception
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Reads each port's EnvelopeData xdata: the string (1000) into strEnvHandle, the real (1040)
    ''' into Position and the 1041 value into PortAlignment. It then rewrites the port's xdata
    ''' against the first envelope in EnvelopeIDMapping. With no envelope, Values(0) throws and the
    ''' caller's Catch ends the relinking.
    ''' </summary>
    Private Sub UpdatePortInformation( _
                               ByVal oTrans As Transaction, _
                               ByVal EnvelopeIDMapping As Dictionary(Of String, ObjectId), _
                               ByVal PortIdMapping As Dictionary(Of String, ObjectId), _
                               ByVal acTempDoc As Document)
        Dim strEnvHandle As String = String.Empty
        Dim Position As Double = 0
        ' Position is reset for each port, so a port without xdata is written with position 0.
        For i As Integer = 0 To PortIdMapping.Count - 1
            strEnvHandle = String.Empty
            Position = 0
            Dim oPortSymbolOID As ObjectId = PortIdMapping.Values(i)
            Dim oPortSymbol As BlockReference = CType(oTrans.GetObject(oPortSymbolOID, OpenMode.ForWrite), _
                                                          BlockReference)
            Dim PortAlignment As Boolean = False
            Dim rb As ResultBuffer = oPortSymbol.GetXDataForApplication("EnvelopeData")
            If Not rb Is Nothing Then
                Dim rbe As ResultBufferEnumerator = rb.GetEnumerator()
                While rbe.MoveNext()
                    Dim RbSelected As TypedValue = rbe.Current
                    If (RbSelected.TypeCode = 1000) Then
                        strEnvHandle = RbSelected.Value.ToString
                    End If
                    If (RbSelected.TypeCode = 1040) Then
                        Position = RbSelected.Value
                    End If

                    If (RbSelected.TypeCode = 1041) Then
                        PortAlignment = RbSelected.Value
                    End If

                End While
            End If

            ' Every port is attached to the envelope at index 0, the first one added to the
            ' dictionary in iteration order.
            UpdateEnvInfoInPort(acTempDoc, oPortSymbol, EnvelopeIDMapping.Values(0), Position, PortAlignment)
        Next
    End Sub

    ''' <summary>
    ''' Replaces the port's EnvelopeData xdata with the envelope handle, position and alignment. The
    ''' application name must be in the RegAppTable before xdata can use it, so it is registered
    ''' first when missing.
    ''' </summary>
    Private Sub UpdateEnvInfoInPort(ByVal acTempDoc As Document, _
                                    ByVal SymbolBlockRef As BlockReference, _
                                    ByVal oEnvelopeID As ObjectId, _
                                    ByVal Positon As String, ByVal PortAlignment As Boolean)

        Dim oTrans As Transaction = acTempDoc.Database.TransactionManager.StartTransaction()
        Try
            Dim rb As New ResultBuffer
            ' The 1001 application name must come first in the buffer; rb.AsArray(0) below reads
            ' it back as the name to register.
            rb.Add(New TypedValue(1001, "EnvelopeData"))
            'Envelope Handle
            rb.Add(New TypedValue(1000, oEnvelopeID.Handle.Value.ToString()))
            'port position id
            rb.Add(New TypedValue(1040, Convert.ToDouble(Positon)))
            'port position alignment
            rb.Add(New TypedValue(1041, If(PortAlignment, 1.0, 0.0)))

            ' Open the Registered Applications table for write 
            Dim acRegAppTbl As RegAppTable
            acRegAppTbl = CType(acTempDoc.Database.RegAppTableId.GetObject _
              (OpenMode.ForWrite), RegAppTable)

            ' Check to see if the registered 
            If acRegAppTbl.Has(rb.AsArray(0).Value) = False Then
                Dim acRegAppTblRec As RegAppTableRecord
                acRegAppTblRec = New RegAppTableRecord
                acRegAppTblRec.Name = rb.AsArray(0).Value

                acRegAppTbl.Add(acRegAppTblRec)
                oTrans.AddNewlyCreatedDBObject(acRegAppTblRec, True)
            End If
            ' Assigning XData replaces only the EnvelopeData entries on the block reference; xdata
            ' under other application names is left as it is.
            If Not SymbolBlockRef.IsWriteEnabled Then
                SymbolBlockRef.UpgradeOpen()
            End If
            SymbolBlockRef.XData = rb
            oTrans.Commit()
        Catch ex As Exception
            oTrans.Abort()
        Finally
            oTrans.Dispose()
            ' Runs whether the commit succeeds or not, so the temporary drawing's display is
            ' refreshed either way.
            acTempDoc.Editor.UpdateScreen()
        End Try

    End Sub

    ''' <summary>
    ''' Applies the scale matrix to every model space entity, builds the running union of their
    ''' extents, and turns the size into preview pixels at 3.6 per unit clamped to 256..768.
    ''' </summary>
    Private Sub GetHeightWidth(ByVal oTrans As Transaction, _
      ByVal btr As BlockTableRecord, _
                               ByVal basepoint As Point3d, _
                               ByVal ScaleFactor As Double, _
                               ByRef oheight As Double, _
                               ByVal owidth As Double)

        Dim extMin() As Double = {0, 0}
        Dim extMax() As Double = {0, 0}
        Dim MScleFactor As Matrix3d = Matrix3d.Scaling(ScaleFactor, basepoint)
        Dim Isfirsts As Boolean = True
        Dim btrEnum As Autodesk.AutoCAD.DatabaseServices.BlockTableRecordEnumerator = btr.GetEnumerator()
        While btrEnum.MoveNext()
            Dim acEnt As Entity
            ' Opened for write because the scale transform changes each entity in place.
            acEnt = CType(oTrans.GetObject(btrEnum.Current, OpenMode.ForWrite), Entity)
            If Not ScaleFactor.Equals(1) Then
                acEnt.TransformBy(MScleFactor)
            End If
            Dim oext As Extents3d
            Try
                ' Entities without extents throw and keep the default oext, which the comparison
                ' below skips.
                oext = acEnt.GeometricExtents
            Catch ex As Exception
            End Try

            If oext <> New Extents3d Then
                ' Example: boxes (0,0)-(40,20) and (10,-5)-(60,15) merge into (0,-5)-(60,20).
                If Isfirsts Then
                    extMin(0) = oext.MinPoint.X
                    extMin(1) = oext.MinPoint.Y
                    extMax(0) = oext.MaxPoint.X
                    extMax(1) = oext.MaxPoint.Y
                    Isfirsts = False
                Else
                    If oext.MinPoint.X <= extMin(0) Then
                        extMin(0) = oext.MinPoint.X
                    End If
                    If oext.MinPoint.Y <= extMin(1) Then
                        extMin(1) = oext.MinPoint.Y
                    End If
                    If oext.MaxPoint.X >= extMax(0) Then
                        extMax(0) = oext.MaxPoint.X
                    End If
                    If oext.MaxPoint.Y >= extMax(1) Then
                        extMax(1) = oext.MaxPoint.Y
                    End If
                End If
            End If
        End While


        Dim ptc1 As New Point2d(extMin(0), extMin(1))
        Dim ptc2 As New Point2d(extMax(0), extMax(1))

        owidth = Math.Abs(extMax(0) - extMin(0))
        oheight = Math.Abs(extMax(1) - extMin(1))

        owidth = owidth * 3.6
        If owidth < 256 Then
            owidth = 256
        Else
            If owidth > 768 Then
                owidth = 768
            End If
        End If

        ' A height of 100 units becomes 360; 50 becomes 180 and is raised to 256; 250 becomes 900
        ' and is cut to 768.
        oheight = oheight * 3.6
        If oheight < 256 Then
            oheight = 256
            Exit Sub
        Else
            If oheight > 768 Then
                oheight = 768
                Exit Sub
            End If
        End If

    End Sub

    Private Function GetCenterPoint(ByVal db As Database) As Point3d
        Dim extents As New Extents3d(db.Extmin, db.Extmax)
        'Use Extents to find the actual coordinate positions and create two custom variables
        'that are initialized as Doubles to hold those results for us 
        Dim Ymax As Double = extents.MaxPoint.X
        Dim Xmax As Double = extents.MinPoint.X
        Dim Ymin As Double = extents.MaxPoint.Y
        Dim Xmin As Double = extents.MinPoint.Y
        Dim Y As Double = (Ymax + Xmax) * 0.5
        Dim X As Double = (Ymin + Xmin) * 0.5
        ' Use the midpoint values to create the center point of the model
        Dim ExtentsCenter As New Point3d(Y, X, 0.0)
        Return ExtentsCenter
    End Function

End Class

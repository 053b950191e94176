Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports HyDrawCAD2024_Utility
Imports HyDrawCAD_CommonFunction
Imports VestLocalization
Imports ObvaRia
Imports System.IO
Imports System.Drawing
Imports HyDrawCAD2024_LicenseCheck
''' <summary>
''' Turns a user's selection in the active drawing into a custom port symbol file with a GIF
''' preview, and opens the editor for existing port symbols. All drawing work for new symbols
''' happens in a throw-away document, so the user's drawing is only read.
''' </summary>
Public Class ExternalPort

    ''' <summary>
    ''' Caption for every message box this class shows, read once from the "AddPort" resource in the
    ''' constructor.
    ''' </summary>
    Private msgcaption As String
    ''' <summary>
    ''' Document that was active when this instance was built; every later read, lock and selection
    ''' prompt targets it, even if the user has switched drawings since.
    ''' </summary>
    Private acDoc As Document
    ''' <summary>
    ''' Created on first use in CheckConnectionPoint for acDoc, then replaced in CreatExternalPort
    ''' by one bound to the temporary document.
    ''' </summary>
    Private oSymbolProperty As SymbolProperty
    Private oUtility As CUtility
    ''' <summary>
    ''' Holds the result of the last selection prompt so the chosen object ids outlive the prompt
    ''' call.
    ''' </summary>
    Private acSSPrompt As PromptSelectionResult
    Private oResManager As ResManager

    Public Sub New()
        acDoc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        oUtility = New CUtility()
        oResManager = New ResManager
        msgcaption = oResManager.GetString("AddPort")
    End Sub

    ''' <summary>
    ''' Stores the GIF and DWG paths in shared MModifySymbol state, derives the symbol name from the
    ''' DWG file name, and opens FModifyPort to edit that symbol; nothing happens when the licence
    ''' check fails.
    ''' </summary>
    Public Sub EditPortSymbol(strGIFPath As String, strDWGPath As String)
        Dim strMsg As String = String.Empty
        Dim oLicenseCheck As New CLicenseCheck()
        If Not oLicenseCheck.CheckLicenseOnCommandRun(strMsg) Then
            Return
        End If
        Dim oDwgFileInfo As System.IO.FileInfo
        ' FModifyPort is built with no arguments, so these shared fields must be set before the
        ' form is created below.
        MModifySymbol.mvrrGIFPath = strGIFPath
        MModifySymbol.mvrDwgPath = strDWGPath
        oDwgFileInfo = New FileInfo(MModifySymbol.mvrDwgPath)
        ' Drops the last four characters, the extension: "Pump.dwg" becomes "Pump". A name shorter
        ' than four characters would make Substring throw.
        MModifySymbol.strSymbolName = oDwgFileInfo.Name.Substring(0, oDwgFileInfo.Name.Length - 4)
        oDwgFileInfo = Nothing
        ' The dialog is only shown when a drawing is open, since editing needs an active document.
        If Not Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument Is Nothing Then
            oResManager = New ResManager
            ' The form reads its resource manager from shared state, so it is handed over before
            ' the constructor runs.
            FModifyPort.SetResourceManager(oResManager)
            Dim FM As FModifyPort = New FModifyPort
            If FM IsNot Nothing Then
                ' Modeless, so this call returns at once and the user can keep working in the
                ' drawing while the dialog is open.
                Autodesk.AutoCAD.ApplicationServices.Application.ShowModelessDialog(FM)
                FM = Nothing
            End If
        End If

    End Sub

    ''' <summary>
    ''' Looks inside the block definition of the given reference for nested references named PORT
    ''' (any letter case) and blanks the text of their PORT_NAME attribute. Non-block entities are
    ''' passed over; any exception aborts the transaction.
    ''' </summary>
    Public Sub HidePortText(oSymObjectID As ObjectId)
        Dim oTrans As Transaction
        oTrans = acDoc.Database.TransactionManager.StartTransaction()
        Dim oDocumentLock As DocumentLock
        ' The lock is needed because this may run outside a command context; it is released in
        ' Finally before the transaction is disposed.
        oDocumentLock = acDoc.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
        Try
            Dim oSym As Entity

            oSym = oTrans.GetObject(oSymObjectID, OpenMode.ForRead)
            If TypeOf oSym Is BlockReference Then
                Dim oBlkRef As BlockReference
                oBlkRef = oSym
                Dim oBtr As BlockTableRecord
                oBtr = oTrans.GetObject(oBlkRef.BlockTableRecord, OpenMode.ForRead)
                Dim iter As BlockTableRecordEnumerator
                iter = oBtr.GetEnumerator
                While iter.MoveNext
                    Dim oEnt As DBObject
                    oEnt = oTrans.GetObject(iter.Current, OpenMode.ForRead)
                    If TypeOf oEnt Is BlockReference Then
                        Dim oSubBlkRef As BlockReference
                        oSubBlkRef = oEnt
                        ' Only the first nesting level is searched; PORT blocks nested deeper are
                        ' not reached.
                        If oSubBlkRef.Name.ToUpper = "PORT" Then
                            Dim oAttColl As AttributeCollection
                            Dim oAttCol As New Collection
                            oAttColl = oSubBlkRef.AttributeCollection
                            Dim oAttObjID As ObjectId
                            For Each oAttObjID In oAttColl
                                Dim oAttDef As AttributeReference
                                oAttDef = oTrans.GetObject(oAttObjID, OpenMode.ForWrite)
                                If oAttDef.Tag.ToUpper = "PORT_NAME" Then
                                    oAttDef.TextString = ""
                                End If
                            Next
                        End If
                    End If
                End While
            End If
            oTrans.Commit()
        Catch ex As Exception
            oTrans.Abort()
        Finally
            oDocumentLock.Dispose()
            oTrans.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Returns True as soon as one selected block carries a connection point: either a PORT
    ''' reference that SymbolProperty does not accept as a symbol and has a PORT_NAME attribute, or
    ''' any other block whose definition contains such a PORT reference. An empty collection or an
    ''' exception gives False.
    ''' </summary>
    Public Function CheckConnectionPoint(SymbolsObjID As ObjectIdCollection) As Boolean
        Dim oTrans As Transaction
        oTrans = acDoc.Database.TransactionManager.StartTransaction()
        Dim oDocumentLock As DocumentLock
        oDocumentLock = acDoc.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
        Try
            ' Built lazily for this document and kept for later calls.
            If oSymbolProperty Is Nothing Then
                oSymbolProperty = New SymbolProperty(acDoc)
            End If
            Dim SymObjectID As ObjectId
            ' Entities that are not block references, such as loose lines, are skipped and can
            ' never satisfy the check.
            For Each SymObjectID In SymbolsObjID
                Dim oSymEntity As Entity
                oSymEntity = oTrans.GetObject(SymObjectID, OpenMode.ForRead)
                If TypeOf oSymEntity Is BlockReference Then
                    Dim oSymBlkRef As BlockReference
                    oSymBlkRef = oSymEntity
                    ' VB's And does not short-circuit, so IsValidSymbol is evaluated even for
                    ' blocks not named PORT.
                    If oSymBlkRef.Name.ToUpper = "PORT" And Not oSymbolProperty.IsValidSymbol(oSymEntity) Then
                        Dim oSymAttColl As AttributeCollection
                        Dim oSymAttCol As New Collection
                        oSymAttColl = oSymBlkRef.AttributeCollection
                        Dim oSymAttObjID As ObjectId
                        For Each oSymAttObjID In oSymAttColl
                            Dim oSymAttDef As AttributeReference
                            oSymAttDef = oTrans.GetObject(oSymAttObjID, OpenMode.ForRead)
                            If oSymAttDef.Tag.ToUpper = "PORT_NAME" Then
                                ' Returning from inside Try still runs Finally, so the lock is
                                ' released and the uncommitted transaction is disposed; the work
                                ' was read-only, so nothing is lost.
                                Return True
                            End If
                        Next
                    Else
                        ' Symbols accepted by SymbolProperty, including ones named PORT, are
                        ' checked by looking one level into their definition instead.
                        Dim oBtr As BlockTableRecord
                        oBtr = oTrans.GetObject(oSymBlkRef.BlockTableRecord, OpenMode.ForRead)
                        Dim iter As BlockTableRecordEnumerator
                        iter = oBtr.GetEnumerator
                        While iter.MoveNext
                            Dim oEnt As DBObject
                            oEnt = oTrans.GetObject(iter.Current, OpenMode.ForRead)
                            If TypeOf oEnt Is BlockReference Then
                                Dim oSubBlkRef As BlockReference
                                oSubBlkRef = oEnt
                                If oSubBlkRef.Name.ToUpper = "PORT" Then
                                    Dim oAttColl As AttributeCollection
                                    Dim oAttCol As New Collection
                                    oAttColl = oSubBlkRef.AttributeCollection
                                    Dim oAttObjID As ObjectId
                                    For Each oAttObjID In oAttColl
                                        Dim oAttDef As AttributeReference
                                        oAttDef = oTrans.GetObject(oAttObjID, OpenMode.ForRead)
                                        If oAttDef.Tag.ToUpper = "PORT_NAME" Then
                                            Return True
                                        End If
                                    Next
                                End If
                            End If
                        End While
                    End If
                End If
            Next
            oTrans.Commit()
        Catch ex As Exception
            oTrans.Abort()
        Finally
            oDocumentLock.Dispose()
            oTrans.Dispose()
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Prompts for entities and a base point, checks for a connection point, copies the selection
    ''' into a temporary document, removes display text, normalises scale, makes sure an ITEM# tag
    ''' exists, saves the DWG under a GUID name, then captures a GIF preview. Returns True only when
    ''' the temporary transaction commits with the DWG and GIF saved; a cancelled prompt or failed check returns False.
    ''' </summary>
    Public Function CreatExternalPort() As Boolean
        Dim ArrId() As ObjectId = Nothing
        ' Clears any pickfirst selection so GetSelection always shows a fresh prompt instead of
        ' reusing objects already highlighted.
        acDoc.Editor.SetImpliedSelection(ArrId)
        Dim bolSuccess As Boolean = False

        Dim objPSO As New PromptSelectionOptions
        objPSO.MessageForAdding = oResManager.GetString("SelectExternalPortToAdd")
        objPSO.AllowDuplicates = False
        objPSO.SingleOnly = False
        acSSPrompt = acDoc.Editor.GetSelection(objPSO)
        If acSSPrompt.Status = PromptStatus.OK Then
            Dim SSObjIDs() As ObjectId
            SSObjIDs = acSSPrompt.Value.GetObjectIds()
            ' A successful prompt normally carries at least one id; this guard reports the empty
            ' case anyway instead of continuing with nothing.
            If SSObjIDs.Count = 0 Then
                MsgBox(oResManager.GetString("SelectPortToAddIntoLibrary"), , msgcaption)
                Exit Function
            End If
            Dim acEditor As Editor = acDoc.Editor
            Dim PPtOpts As New PromptPointOptions(vbLf & oResManager.GetString("SpecifyInsertionPoint"))
            Dim PPtRes As PromptPointResult = acEditor.GetPoint(PPtOpts)
            ' MiscMethods.acedPostCommandPrompt puts the command line back into a normal prompt
            ' state once the point has been picked.
            If PPtRes.Status = PromptStatus.OK Or PPtRes.Status = PromptStatus.Keyword Then
                MiscMethods.acedPostCommandPrompt()
                Dim Point As New Point3d
                Point = PPtRes.Value
                PPtOpts.BasePoint = Point
                PPtOpts.UseBasePoint = True
                Dim ExtMin(1) As Double, ExtMax(1) As Double
                ' Wblock and CheckConnectionPoint take an ObjectIdCollection, so the selection
                ' array is copied into one.
                Dim SymbolsObjID As New ObjectIdCollection
                Dim id As ObjectId
                For Each id In SSObjIDs
                    SymbolsObjID.Add(id)
                Next
                If CheckConnectionPoint(SymbolsObjID) = False Then
                    MsgBox(oResManager.GetString("SymbolsDoNotHaveAConnectionPointAddAConnectionPoint"), , msgcaption)
                    Exit Function
                End If
                ' New symbols are stored under the library's Miscellaneous Symbols\custom folder,
                ' with gif and dwg subfolders created on demand.
                Dim strMiscellaneousSymbolFolder As String = oUtility.SymbolLibraryPath & "\Miscellaneous Symbols\custom"
                oUtility = Nothing
                If Not Directory.Exists(strMiscellaneousSymbolFolder) Then
                    Directory.CreateDirectory(strMiscellaneousSymbolFolder)
                End If
                Dim GIFFolder, DWGFolder As String
                GIFFolder = strMiscellaneousSymbolFolder + "\gif\"
                DWGFolder = strMiscellaneousSymbolFolder + "\dwg\"

                If Not Directory.Exists(GIFFolder) Then
                    Directory.CreateDirectory(GIFFolder)
                End If
                If Not Directory.Exists(DWGFolder) Then
                    Directory.CreateDirectory(DWGFolder)
                End If
                Dim strPortName As String
                ' A GUID makes the name unique, so a new symbol can never overwrite an existing
                ' file; the invariant culture-style casing from GetEnCurrentCulture keeps the name
                ' the same on every locale.
                strPortName = "Custom_" + Guid.NewGuid.ToString.ToUpper(oResManager.GetEnCurrentCulture)
                ' Nothing changes this flag, so it stays False and the preview branch runs
                ' whenever an ITEM# definition is present.
                Dim blnPortNameIsExist As Boolean = False
                GIFFolder = GIFFolder + strPortName + ".gif"
                DWGFolder = DWGFolder + strPortName + ".dwg"
                Dim oSymbolScale As Double = 1.0
                Try
                    ' Everything after this edits only the temporary document; it is closed with
                    ' CloseAndDiscard at the end, so the user's drawing never sees these changes.
                    Dim acTempDoc As Document = MModifySymbol.acDocMgr.Add("Temp")
                    oSymbolProperty = New SymbolProperty(acTempDoc)
                    Dim db As Database = acTempDoc.Database
                    Dim SymTrans As Transaction
                    SymTrans = acTempDoc.Database.TransactionManager.StartTransaction()
                    Dim oDocumentLock As DocumentLock
                    oDocumentLock = acTempDoc.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
                    Try

                        ' Copies the selected entities into the temporary database with the picked
                        ' point as its base point; duplicate records are ignored rather than
                        ' renamed.
                        acDoc.Database.Wblock(db, SymbolsObjID, Point, DuplicateRecordCloning.Ignore)
                        Dim acBlkTbl As BlockTable
                        acBlkTbl = SymTrans.GetObject(db.BlockTableId, OpenMode.ForRead)

                        Dim acBlkTblRec As BlockTableRecord
                        acBlkTblRec = SymTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), _
                                                        OpenMode.ForWrite)
                        Dim entB As Entity
                        ' The loop always ends after the first model-space entity; if that entity
                        ' is a recognised symbol it is exploded at scale 1 without its attribute
                        ' definitions, so only the loose geometry remains.
                        For Each idB As ObjectId In acBlkTblRec
                            entB = SymTrans.GetObject(idB, OpenMode.ForWrite)

                            If TypeOf entB Is BlockReference Then
                                Dim BlkRef As BlockReference = entB
                                If oSymbolProperty.IsValidSymbol(BlkRef) Then
                                    ' Attribute definitions are removed from the block definition
                                    ' before exploding, so no display text ends up as loose
                                    ' geometry.
                                    DeleteDisplayText(SymTrans, BlkRef)
                                    BlkRef.ScaleFactors = New Scale3d(oSymbolScale)
                                    BlkRef.ExplodeToOwnerSpace()
                                    BlkRef.Erase()

                                End If

                            End If
                            HidePortText(entB.ObjectId)
                            entB.DowngradeOpen()
                            Exit For
                        Next

                        ' The X scale of the first PORT reference is taken as the scale of the
                        ' whole selection; if none is found the scale stays at 1.0 and nothing is
                        ' rescaled.
                        For Each idB As ObjectId In acBlkTblRec
                            entB = SymTrans.GetObject(idB, OpenMode.ForRead)

                            If TypeOf entB Is BlockReference Then
                                Dim BlkRef As BlockReference = entB
                                If BlkRef.Name.ToUpper = "PORT" Then
                                    oSymbolScale = BlkRef.ScaleFactors.X
                                    Exit For
                                End If
                            End If
                        Next
                        If Not oSymbolScale.Equals(1.0) Then
                            ' Scales every entity about the picked point by the inverse scale,
                            ' rounded to one decimal below unit scale: a port at scale 0.5 gives
                            ' 2.0, one at 0.03937 gives 25.4, and a scale of 3 gives 1/3.
                            Dim oTransMatrix As Matrix3d = Matrix3d.Scaling(If(oSymbolScale > 1.0, 1.0 / oSymbolScale, Math.Round(1.0 / oSymbolScale, 1)), Point)
                            For Each idB As ObjectId In acBlkTblRec
                                entB = SymTrans.GetObject(idB, OpenMode.ForWrite)
                                entB.TransformBy(oTransMatrix)
                                entB.DowngradeOpen()
                            Next
                        End If
                        Dim ItemID As ObjectId
                        Dim bFirst As Boolean = True
                        Dim bCaptureFailed As Boolean = False
                        ' Builds the XY bounding box of every visible entity except attribute
                        ' definitions, and remembers the ITEM# definition if the selection already
                        ' has one. The box feeds both the tag position and the preview size.
                        For Each idB As ObjectId In acBlkTblRec
                            entB = SymTrans.GetObject(idB, OpenMode.ForRead)
                            If TypeOf entB Is AttributeDefinition Then
                                Dim attdef As AttributeDefinition
                                attdef = entB
                                If attdef.Tag = "ITEM#" Then
                                    ItemID = attdef.ObjectId
                                End If
                            Else
                                If entB.Visible Then
                                    Dim ExtRange As Extents3d
                                    ExtRange = entB.GeometricExtents
                                    ' The first visible entity sets the box; later ones only widen
                                    ' it.
                                    If bFirst = True Then
                                        ExtMin(0) = ExtRange.MinPoint.X
                                        ExtMin(1) = ExtRange.MinPoint.Y
                                        ExtMax(0) = ExtRange.MaxPoint.X
                                        ExtMax(1) = ExtRange.MaxPoint.Y
                                        bFirst = False
                                    Else
                                        If ExtRange.MinPoint.X <= ExtMin(0) Then
                                            ExtMin(0) = ExtRange.MinPoint.X
                                        End If
                                        If ExtRange.MinPoint.Y <= ExtMin(1) Then
                                            ExtMin(1) = ExtRange.MinPoint.Y
                                        End If
                                        If ExtRange.MaxPoint.X >= ExtMax(0) Then
                                            ExtMax(0) = ExtRange.MaxPoint.X
                                        End If
                                        If ExtRange.MaxPoint.Y >= ExtMax(1) Then
                                            ExtMax(1) = ExtRange.MaxPoint.Y
                                        End If
                                    End If
                                End If
                            End If
                        Next
                        ' ItemID is still ObjectId.Null when no ITEM# definition was found, so the
                        ' tag from the library is inserted at the lower-right corner of the box.
                        If ItemID.IsNull Then
                            Dim posPoint As New Point3d(ExtMax(0), ExtMin(1), 0)
                            If InsertItemID(SymTrans, acTempDoc, posPoint) = True Then
                                For Each idB As ObjectId In acBlkTblRec
                                    entB = SymTrans.GetObject(idB, OpenMode.ForRead)
                                    If TypeOf entB Is AttributeDefinition Then
                                        Dim attdef As AttributeDefinition
                                        attdef = entB
                                        If attdef.Tag = "ITEM#" Then
                                            ItemID = attdef.ObjectId
                                            attdef.UpgradeOpen()
                                            ' Moves the tag so its lower-left extents corner sits
                                            ' one text height right of and above that corner: with
                                            ' box max X 10, min Y 0 and height 2.5 it lands at
                                            ' (12.5, 2.5).
                                            attdef.TransformBy(Matrix3d.Displacement(attdef.GeometricExtents.MinPoint.GetVectorTo( _
                                                                                     New Point3d(ExtMax(0) + attdef.Height, ExtMin(1) + attdef.Height, 0))))
                                            attdef.DowngradeOpen()

                                            Exit For
                                        End If
                                    End If
                                Next
                            End If
                        End If
                        ' Without an ITEM# definition, for example when ItemID.dwg is missing,
                        ' nothing is saved; the transaction still commits but the method
                        ' reports failure.
                        If Not ItemID.IsNull Then
                            ' Saved before the tag is erased below, so the library DWG keeps the
                            ' ITEM# tag while the preview image does not show it.
                            acTempDoc.Database.SaveAs(DWGFolder, DwgVersion.Current)
                            If blnPortNameIsExist = False Then

                                Dim AttRef As Entity
                                AttRef = SymTrans.GetObject(ItemID, OpenMode.ForWrite)
                                ' This erase only affects the preview; the document is discarded
                                ' afterwards, so the saved file keeps the tag.
                                AttRef.Erase()
                                Dim lBackgorund As UInt32
                                Try
                                    ' Keeps the user's model-space background colour so it can be
                                    ' restored after the capture; any failure here is ignored and
                                    ' the capture goes ahead.
                                    lBackgorund = Autodesk.AutoCAD.ApplicationServices.Application.Preferences.Display.GraphicsWinModelBackgrndColor
                                    Autodesk.AutoCAD.ApplicationServices.Application.Preferences.Display.GraphicsWinModelBackgrndColor = Convert.ToUInt32(ColorTranslator.ToOle(Color.White))
                                Catch ex As Exception
                                End Try
                                Try
                                    ' Symbol colours are neutralised and the drawing regenerated
                                    ' so the preview is drawn on the white background with no
                                    ' layer colours.
                                    MModifySymbol.ChangeSymbolToNonColor(acTempDoc)
                                    acTempDoc.Editor.Regen()
                                    Dim iwidth, iheight As UInteger
                                    ' Assigning to UInteger rounds each Double to a whole pixel
                                    ' count, for example a width of 49.6 units gives 50.
                                    iwidth = Math.Abs(ExtMax(0) - ExtMin(0))
                                    iheight = Math.Abs(ExtMax(1) - ExtMin(1))

                                    ' Image size is 3.9 pixels per drawing unit. A width of 100
                                    ' gives 390, above 256, so the height is multiplied by 256 and
                                    ' divided by 390 before the width is clamped to 256; a 30-unit
                                    ' height (117 pixels) becomes 77. Widths under 116 pixels are
                                    ' raised to 116 and heights under 40 to 40.
                                    iwidth = iwidth * 3.9
                                    iheight = iheight * 3.9
                                    If iwidth > 256 Then
                                        iheight = iheight * 256 / iwidth
                                        iwidth = 256
                                    ElseIf iwidth < 116 Then
                                        iwidth = 116
                                    End If
                                    If iheight < 40 Then
                                        iheight = 40
                                    End If
                                    ' HQGEOM and LINESMOOTHING are turned off only for the capture
                                    ' and set back to their earlier values right after it, even
                                    ' when the capture throws.
                                    Dim bHQGEOM As Object = Autodesk.AutoCAD.ApplicationServices.Core.Application.GetSystemVariable("HQGEOM")
                                    If bHQGEOM = 1 Then

                                        Autodesk.AutoCAD.ApplicationServices.Core.Application.SetSystemVariable("HQGEOM", 0)
                                    End If
                                    Dim iLINESMOOTHING As Object = Autodesk.AutoCAD.ApplicationServices.Core.Application.GetSystemVariable("LINESMOOTHING")
                                    Autodesk.AutoCAD.ApplicationServices.Core.Application.SetSystemVariable("LINESMOOTHING", 0)
                                    Try
                                        MModifySymbol.CaptureImage(acTempDoc, GIFFolder, iwidth, iheight)
                                    Finally
                                        Autodesk.AutoCAD.ApplicationServices.Core.Application.SetSystemVariable("LINESMOOTHING", iLINESMOOTHING)
                                        Autodesk.AutoCAD.ApplicationServices.Core.Application.SetSystemVariable("HQGEOM", bHQGEOM)
                                    End Try

                                Catch ex As Exception
                                    bCaptureFailed = True
                                End Try

                                Try
                                    ' Minimises the original window and makes it the current
                                    ' document again so the user returns to their drawing while
                                    ' the temporary one is closed.
                                    acDoc.Window.WindowState = Autodesk.AutoCAD.Windows.Window.State.Minimized

                                    Autodesk.AutoCAD.ApplicationServices.Application.Preferences.Display.GraphicsWinModelBackgrndColor = lBackgorund
                                    MModifySymbol.acDocMgr.CurrentDocument = acDoc
                                Catch ex As Exception
                                End Try
                            End If
                        End If
                        ' bolSuccess is set only after the commit, so any exception in the steps
                        ' above aborts the transaction and leaves the result False.
                        SymTrans.Commit()
                        bolSuccess = Not ItemID.IsNull AndAlso Not bCaptureFailed
                    Catch ex As Exception
                        SymTrans.Abort()
                    Finally
                        oDocumentLock.Dispose()
                        SymTrans.Dispose()
                    End Try
                    ' Runs after the inner Try either way, so the temporary document is always
                    ' closed without saving whatever happened inside.
                    acTempDoc.CloseAndDiscard()
                Catch ex As Exception
                End Try

                ' Failures while creating the temporary document are swallowed by the outer Try
                ' and end here with False.
                Return bolSuccess
            End If
        End If
    End Function

    ''' <summary>
    ''' Loads ItemID.dwg from the symbol library, inserts it as a block definition named ItemID,
    ''' places a reference at the given point and explodes it, so the ITEM# attribute definition
    ''' becomes a loose model-space entity. Returns False when the file is missing, after a message,
    ''' or on any exception.
    ''' </summary>
    Private Function InsertItemID(acTrans As Transaction, acDoc As Document, Point As Point3d) As Boolean
        Dim oUtility As New CUtility()
        Dim strItemIDFilePath As String = oUtility.SymbolLibraryPath + "\Miscellaneous Symbols\dwg\ItemID.dwg"
        If Not File.Exists(strItemIDFilePath) Then
            MsgBox(oResManager.GetString("ItemIDNotExistInLibrary"), , msgcaption)
            Return False
        End If
        Try
            Dim acBlkTbl As BlockTable
            acBlkTbl = acTrans.GetObject(acDoc.Database.BlockTableId, _
                                            OpenMode.ForRead)

            Dim acBlkTblRec As BlockTableRecord
            acBlkTblRec = acTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), _
                                            OpenMode.ForWrite)
            Dim BlkID As New ObjectId
            BlkID = Nothing
            ' A side database that is not tied to a document, used only to read the tag drawing;
            ' Using disposes it once its contents have been inserted.
            Using acBlkRefDB As New Database(False, True)
                acBlkRefDB.ReadDwgFile(strItemIDFilePath, FileShare.Read, True, "")
                ' Insert the reference database into
                ' the current drawing

                BlkID = acDoc.Database.Insert(String.Empty, acBlkRefDB, True)
                Dim acBlkTblRecTemplate As BlockTableRecord
                acBlkTblRecTemplate = acTrans.GetObject(BlkID, OpenMode.ForWrite)
                acBlkTblRecTemplate.Name = "ItemID"
                acBlkTblRecTemplate.Dispose()
            End Using
            'Add the block reference to the block table record
            Dim BlkRef As New BlockReference(Point, BlkID)
            acBlkTblRec.AppendEntity(BlkRef)
            acTrans.AddNewlyCreatedDBObject(BlkRef, True)
            ' Exploding leaves the tag's entities in model space, and erasing the reference keeps
            ' only those copies, which CreatExternalPort then searches for ITEM#.
            BlkRef.ExplodeToOwnerSpace()
            BlkRef.Erase()
            acBlkTblRec.DowngradeOpen()
            Return True
        Catch ex As Exception
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Captures a fixed 519 by 319 preview of the given document as a GIF on a white background,
    ''' zooming to extents first, and restores the user's background colour afterwards; the
    ''' requested width and height are not used for the image size.
    ''' </summary>
    Public Sub CreateImage(acTempDoc As Document, GifFilepath As String, owidth As Double, oheight As Double)
        Dim lBackgorund As UInt32
        Try
            lBackgorund = Autodesk.AutoCAD.ApplicationServices.Application.Preferences.Display.GraphicsWinModelBackgrndColor
            Autodesk.AutoCAD.ApplicationServices.Application.Preferences.Display.GraphicsWinModelBackgrndColor = Convert.ToUInt32(ColorTranslator.ToOle(Color.White))
        Catch ex As Exception
        End Try

        Dim acAcadApp As Autodesk.AutoCAD.Interop.AcadApplication
        acAcadApp = Autodesk.AutoCAD.ApplicationServices.Application.AcadApplication
        ' ZoomExtents goes through the COM application and acts on the active view, so the
        ' document to capture needs to be active when this is called.
        acAcadApp.ZoomExtents()
        Dim bm As Bitmap
        bm = acTempDoc.CapturePreviewImage(519, 319)
        Try
            bm.Save(GifFilepath, System.Drawing.Imaging.ImageFormat.Gif)
        Finally
            bm.Dispose()
            Try
                Autodesk.AutoCAD.ApplicationServices.Application.Preferences.Display.GraphicsWinModelBackgrndColor = lBackgorund
            Catch ex As Exception
            End Try
        End Try

    End Sub

    ''' <summary>
    ''' Builds the GIF and DWG paths for a symbol under the sub-system data folder's Symbols
    ''' directory, creating the directory and its gif and dwg subfolders when missing: the name
    ''' "Valve" gives ...\Symbols\gif\Valve.gif and ...\Symbols\dwg\Valve.dwg.
    ''' </summary>
    Private Sub GetSymbolANDImagePath(SymbolName As String, ByRef GifFilepath As String, ByRef DwgFilepath As String)
        Dim oUtility As New CUtility
        Dim AddSymbolFilePath As String
        AddSymbolFilePath = oUtility.SubSystemDataPath & "\Symbols"
        If Not Directory.Exists(AddSymbolFilePath) Then
            Directory.CreateDirectory(AddSymbolFilePath)
        End If
        GifFilepath = AddSymbolFilePath & "\gif\"
        DwgFilepath = AddSymbolFilePath & "\dwg\"
        If Not Directory.Exists(GifFilepath) Then
            Directory.CreateDirectory(GifFilepath)
        End If
        If Not Directory.Exists(DwgFilepath) Then
            Directory.CreateDirectory(DwgFilepath)
        End If
        GifFilepath = GifFilepath + SymbolName + ".gif"
        DwgFilepath = DwgFilepath + SymbolName + ".dwg"
    End Sub

    ''' <summary>
    ''' Opens every entity of the block definition for write, rescales it about the base point when
    ''' the factor is not 1, and sizes a preview from the combined extents at 3.6 pixels per unit,
    ''' each side clamped to 256..768. A 100-unit side gives 360; a 50-unit side gives 180, raised
    ''' to 256.
    ''' </summary>
    Private Sub GetHeightWidth(oTrans As Transaction, btr As BlockTableRecord, basepoint As Point3d, ScaleFactor As Double, ByRef oheight As Double, owidth As Double)
        Dim ExtMin(1) As Double, ExtMax(1) As Double
        Dim oScaleMatrix As Matrix3d = Matrix3d.Scaling(ScaleFactor, basepoint)
        Dim bFirst As Boolean = True
        Dim iter As BlockTableRecordEnumerator
        iter = btr.GetEnumerator()

        While iter.MoveNext()
            Dim oBlkEntity As Entity = oTrans.GetObject(iter.Current, OpenMode.ForWrite)
            If Not ScaleFactor.Equals(1.0) Then
                oBlkEntity.TransformBy(oScaleMatrix)
            End If
            Dim ExtRange As Extents3d
            ' Entities with no geometric extents throw here; the exception is ignored and the
            ' entity is treated as having no extents.
            Try
                ExtRange = oBlkEntity.GeometricExtents
            Catch ex As Exception
            End Try

            ' Comparing with Nothing checks against the default, all-zero Extents3d.
            If Not ExtRange = Nothing Then
                If bFirst = True Then
                    ExtMin(0) = ExtRange.MinPoint.X
                    ExtMin(1) = ExtRange.MinPoint.Y
                    ExtMax(0) = ExtRange.MaxPoint.X
                    ExtMax(1) = ExtRange.MaxPoint.Y
                    bFirst = False
                Else
                    If ExtRange.MinPoint.X <= ExtMin(0) Then
                        ExtMin(0) = ExtRange.MinPoint.X
                    End If
                    If ExtRange.MinPoint.Y <= ExtMin(1) Then
                        ExtMin(1) = ExtRange.MinPoint.Y
                    End If
                    If ExtRange.MaxPoint.X >= ExtMax(0) Then
                        ExtMax(0) = ExtRange.MaxPoint.X
                    End If
                    If ExtRange.MaxPoint.Y >= ExtMax(1) Then
                        ExtMax(1) = ExtRange.MaxPoint.Y
                    End If
                End If
            End If
        End While
        Dim ptMin As New Point2d(ExtMin(0), ExtMin(1))
        Dim ptMax As New Point2d(ExtMax(0), ExtMax(1))


        ' owidth is passed ByVal, so only oheight reaches the caller.
        owidth = Math.Abs(ExtMax(0) - ExtMin(0))
        oheight = Math.Abs(ExtMax(1) - ExtMin(1))

        owidth = owidth * 3.6
        If owidth < 256 Then
            owidth = 256
        ElseIf owidth > 768 Then
            owidth = 768
        End If

        oheight = oheight * 3.6
        If oheight < 256 Then
            oheight = 256
        ElseIf oheight > 768 Then
            oheight = 768
        End If
    End Sub

    ''' <summary>
    ''' Returns the midpoint of the database's stored extents in the XY plane with Z set to 0:
    ''' extents from (0,0) to (10,4) give (5,2,0).
    ''' </summary>
    Private Function GetCenterPoint(db As Database) As Point3d
        Dim MaxX, MaxY, MinX, MinY As Double
        Dim oExtent As New Extents3d(db.Extmin, db.Extmax)
        MaxX = oExtent.MaxPoint.X
        MinX = oExtent.MinPoint.X
        MaxY = oExtent.MaxPoint.Y
        MinY = oExtent.MinPoint.Y
        Return New Point3d((oExtent.MaxPoint.X + oExtent.MinPoint.X) * 0.5, (oExtent.MaxPoint.Y + oExtent.MinPoint.Y) * 0.5, 0)
    End Function
    ''' <summary>
    ''' Erases every attribute definition in the block definition behind the reference. This changes
    ''' the definition itself, so every reference to that block loses those definitions, not only
    ''' the one passed in.
    ''' </summary>
    Private Sub DeleteDisplayText(acTrans As Transaction, ByRef BlkRef As BlockReference)

        Dim iter As BlockTableRecordEnumerator
        iter = CType(acTrans.GetObject(BlkRef.BlockTableRecord, OpenMode.ForWrite), BlockTableRecord).GetEnumerator

        While iter.MoveNext
            Dim oEnt As DBObject
            oEnt = acTrans.GetObject(iter.Current, OpenMode.ForWrite)
            If TypeOf oEnt Is AttributeDefinition Then
                oEnt.Erase()
            End If
        End While

    End Sub
End Class

Imports System
Imports System.Collections.Generic
Imports System.Collections.ObjectModel
Imports System.Collections.Concurrent
Imports System.Linq
Imports System.Math
Imports System.Runtime.InteropServices

Imports Autodesk.AutoCAD.ApplicationServices.Core
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.EditorInput
Imports Microsoft.VisualBasic.Strings

Imports Autodesk.AutoCAD.ApplicationServices.Core.Application
Imports Autodesk.AutoCAD.Geometry
Imports Microsoft.Office.Interop.Excel
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.Windows
Imports Autodesk.AutoCAD.PlottingServices
Imports System.Windows.Forms
Imports HyDrawCAD_CommonFunction
Imports ObvaRia
Imports HyDrawCAD_Connections
Imports System.ComponentModel
Imports System.Security.Cryptography
Imports HyDrawCAD_ObjectsManager.HyDrawObjectsManager
Imports ZalbeVan
Imports HyDrawCAD_Interface
Imports HyDrawCAD_ISOBuildingBlocks
Imports GarreNix
Imports HyDrawCAD_SymbolEditor
Imports HyDrawCAD_PropertyManager
Imports ExcelDataReader
Imports HyDrawCAD_ReAssignHoseID
Imports GallaNo
Imports HyDrawCAD_EditSymbolPortName
Imports HyDrawCAD_Collate
Imports HyDrawCAD_TitleBlock
Imports System.IO.Path
Imports HyDrawCAD2024_Utility
Partial Public Class HyDrawEventHandler

    'static vars
    Const CommandExceptions As String = "QUIT, CLOSE"
    ''' <summary>
    ''' Holds the property key under which connection identity is stored or read; the value is used
    ''' as written.
    ''' </summary>
    Const strConnIdentity As String = "ConnIdentity"
    ' note on each line is a command to inhibit when that modal command is active
    Const EntityCreationCommands As String = "-BEDIT, EXPLODE, PASTECLIP, COPY, OFFSET, MIRROR, GRIP_STRETCH, OFFSET"
    Const OptionCommands As String = "HYDRAWOPTIONS|CONFIGCON|INTERNETSETTINGS|BCLOSE"

    ''' <summary>
    ''' These collections gather object ids from the database and command events of the active
    ''' document; they are created empty in the constructor.
    ''' </summary>
    Private ModifiedSymbols As ObjectIdCollection
    Private ModifiedConText As ObjectIdCollection
    Private ModifiedConnection As ObjectIdCollection
    Private NewSymbols As ObjectIdCollection
    Private oNewSymbolsAttr As ObjectIdCollection
    Private ConnectionDotsAdded As ObjectIdCollection
    ''' <summary>
    ''' A Visual Basic Collection rather than an ObjectIdCollection, so its entries are untyped and
    ''' it is indexed from one.
    ''' </summary>
    Private ErasedSymbols As Collection
    ''' <summary>
    ''' Keyed by Handle, which stays the same across sessions, where an ObjectId is valid only for
    ''' the current session.
    ''' </summary>
    Private RegenEnvelope As Dictionary(Of Handle, ObjectId)
    ''' <summary>
    ''' Declared WithEvents, but events are attached with AddHandler in the constructor; it refers
    ''' to the document that was active when the handler was built.
    ''' </summary>
    Private WithEvents oDocument As Document
    Private symbProp As SymbolProperty
    Private HyDrawCoFunction As CCommand
    Dim oContx As New HyDrawContextMenu
    ''' <summary>
    ''' Filled by Db_ObjectOpenedForModify with the insertion point each block reference had before
    ''' a move, stretch or drop, keyed by ObjectId.
    ''' </summary>
    Private PreviousBlkRefPosition As New Dictionary(Of ObjectId, Point3d)
    ''' <summary>
    ''' Holds the best-fit geometric extents of each block reference before it is modified, in step
    ''' with PreviousBlkRefPosition.
    ''' </summary>
    Private previousgeometricExtents As New Dictionary(Of ObjectId, Extents3d)
    ''' <summary>
    ''' Holds the start point of each polyline before it is modified; only the first open of a
    ''' polyline is recorded.
    ''' </summary>
    Private PreviousPolyLinePosDict As New Dictionary(Of ObjectId, Point3d)
    Private ConnectionLines As ObjectId()
    Private FreeCollinearPorts As New ObjectIdCollection
    Private AlreadyMovedSymbols As New ObjectIdCollection
    Private StackDropGeomeAlreadyMoved As Boolean = False
    Private BasePoint As New Point3d
    Private minBoundryExt(1) As Double
    Private maxBoundryExt(1) As Double
    ''' <summary>
    ''' Set during ERASE to the result of IsStacked for an erased block reference that IsStack
    ''' accepts.
    ''' </summary>
    Private StackedObjectIDs As New ObjectIdCollection
    Private StackedOption As Integer = 0
    Private ErasedSymbolsCollection As New ObjectIdCollection
    Private EditedSymbolObjID As New ObjectId
    Private Objutility As CUtility = Nothing
    Private objsettingsutility As Settings = Nothing
    Private objlayersetting As LayerSettings = Nothing
    Private objConProp As ConnectionProperties
    Private oNewSymbolsAttrConLine As New ObjectIdCollection
    ''' <summary>
    ''' Holds the MIRRTEXT value read when EXPLODE starts, before the variable is forced to 1.
    ''' </summary>
    Private MirrTextVal As Integer = 0
    Private PropertyManagerVisible As Boolean = False
    Private HighlightedConnectionsAndText As New ObjectIdCollection
    ''' <summary>
    ''' Attribute tags that RemoveDeletedAttributes erases from a block reference; matching is exact
    ''' and case-sensitive.
    ''' </summary>
    Private RemovedAttributesInSolenoid As New List(Of String)

    ''' <summary>
    ''' Shared, so subscribers receive it from every instance of this handler rather than from one
    ''' document.
    ''' </summary>
    Public Shared Event BlockEditingCommandEnded As BlockEditingCommandEndedEventHandler

    ''' <summary>
    ''' Document manager events are attached here for all documents, but database and document
    ''' events go only to the document active at construction; with no active document, none of
    ''' those handlers or helper objects is created.
    ''' </summary>
    Sub New()
        ErasedSymbols = New Collection
        RegenEnvelope = New Dictionary(Of Handle, ObjectId)
        ModifiedSymbols = New ObjectIdCollection
        ModifiedConnection = New ObjectIdCollection
        ModifiedConText = New ObjectIdCollection
        NewSymbols = New ObjectIdCollection
        oNewSymbolsAttr = New ObjectIdCollection
        ConnectionDotsAdded = New ObjectIdCollection
        With Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager
            AddHandler .DocumentBecameCurrent, AddressOf OnDocumentBecameCurrent
            AddHandler .DocumentToBeDeactivated, AddressOf OnDocumentToBeDeactivated
            AddHandler .DocumentToBeDestroyed, AddressOf OnDocumentToBeDestroyed
            AddHandler .DocumentCreated, AddressOf OnDocumentCreated
            AddHandler .DocumentLockModeChanged, AddressOf vetoLineCommand
        End With

        If Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument IsNot Nothing Then
            oDocument = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
            AddHandler oDocument.Database.ObjectModified, AddressOf OnObjectModified
            AddHandler oDocument.Database.ObjectErased, AddressOf OnObjectErased
            AddHandler oDocument.Database.ObjectAppended, AddressOf OnObjectAppended
            ' Reappended objects, such as those brought back by undo or redo, pass through the
            ' same handler as newly appended objects.
            AddHandler oDocument.Database.ObjectReappended, AddressOf OnObjectAppended
            AddHandler oDocument.CommandEnded, AddressOf OnCommandEnded
            AddHandler oDocument.CommandWillStart, AddressOf OnCommandWillStart
            AddHandler oDocument.CommandCancelled, AddressOf CommandFailedOrCanceledHandler
            ' The helper objects are built after the handlers are attached and are tied to this
            ' document; objsettingsutility holds the stored settings that later palette decisions
            ' read.
            symbProp = New SymbolProperty(oDocument)
            HyDrawCoFunction = New CCommand(oDocument)
            objlayersetting = New LayerSettings
            objsettingsutility = CUtility.ReadData(oDocument)
            Objutility = New CUtility
        End If

    End Sub


    ''' <summary>
    ''' Runs when a command locks the document; vetoing cancels the command before it runs.
    ''' </summary>
    <DebuggerStepThrough()>
    Private Sub vetoLineCommand(ByVal sender As Object, ByVal e As Autodesk.AutoCAD.ApplicationServices.DocumentLockModeChangedEventArgs)
        Dim acDoc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        If Not acDoc Is Nothing Then
            If acDoc.IsActive Then
                Try
                    ' Block editor entry commands return at once so they are never vetoed.
                    If e.GlobalCommandName.ToUpperInvariant() = "BEDIT" Or e.GlobalCommandName.ToUpperInvariant() = "-BEDIT" Then
                        Return

                    ElseIf e.GlobalCommandName.ToUpperInvariant() = "BSAVE" Or e.GlobalCommandName.ToUpperInvariant() = "-BSAVE" Then
                        ' Saving a block is refused only when the drawing is open in the block
                        ' editor and IsOpenForEditing reports the value "1" through its ByRef
                        ' argument; every other case lets the save go ahead.
                        If (PublicModule.IsOpenINBE()) Then
                            Dim ProjectName As String = ""
                            If (PublicModule.IsOpenForEditing(ProjectName)) Then
                                If (ProjectName = "1") Then
                                    e.Veto()
                                    acDoc.Editor.WriteMessage("Command not allowed in Edit Mode.")
                                End If
                            End If
                        End If

                    End If

                Catch ex As System.Exception

                End Try
            End If
        End If
    End Sub
    ''' <summary>
    ''' A cancelled or failed COPY or GRIP_STRETCH is sent through OnCommandEnded, so the state
    ''' gathered for it is processed as it is when the command ends normally.
    ''' </summary>
    Private Sub CommandFailedOrCanceledHandler(ByVal sender As Object, ByVal e As Autodesk.AutoCAD.ApplicationServices.CommandEventArgs)
        If e.GlobalCommandName.ToUpperInvariant() = "COPY" Or e.GlobalCommandName.ToUpperInvariant() = "_COPY" Or e.GlobalCommandName.ToUpperInvariant() = "GRIP_STRETCH" Then
            Me.OnCommandEnded(sender, e)
        End If
    End Sub
    ''' <summary>
    ''' Prepares per-command state before a command runs: it records scales, undoes scaling, saves
    ''' system variables and attaches or detaches database handlers, then checks the licence.
    ''' </summary>
    Private Sub OnCommandWillStart(ByVal sender As Object, ByVal e As Autodesk.AutoCAD.ApplicationServices.CommandEventArgs)
        If Not oDocument Is Nothing Then
            ' The list is split on commas and each name compared whole, so only the exempt names
            ' QUIT and CLOSE skip all of the preparation below.
            If Not CommandExceptions.Split(","c).Select(Function(s) s.Trim()).Contains(e.GlobalCommandName.ToUpperInvariant()) Then
                Try

                    Dim strMessage As String = String.Empty
                    '******************** Get Symbol Ref Scale For Edit ********************
                    If e.GlobalCommandName.ToUpperInvariant().Equals("-BEDIT") Then
                        ' The scale is saved only when exactly one object is preselected; with
                        ' none or several, the stored scale stays as it was.
                        If VariablesNFunctions.ImpliedSelectedObjIDs.Count = 1 Then
                            CCommand.SetSymbolRefScaleForEdit(oDocument, PublicModule.GetSymbolScale(oDocument, VariablesNFunctions.ImpliedSelectedObjIDs(0)))
                        End If
                    End If
                    If e.GlobalCommandName.ToUpperInvariant().Equals("BCLOSE") Then
                        Dim imEditorType As PublicModule.EditorType = PublicModule.EditorType.None
                        Dim mvarItemCode As String = ""
                        Dim oEditMode As PublicModule.EditMode = PublicModule.EditMode.None
                        oEditMode = PublicModule.ReadEditModeAndTypeFromXData(imEditorType, mvarItemCode)
                        ' The entities are rescaled only when editing a symbol outside the block
                        ' editor, or editing a master in the symbol editor.
                        If (oEditMode = PublicModule.EditMode.IsEditSymbol And imEditorType <> PublicModule.EditorType.IsBlockEditor) Or (oEditMode = PublicModule.EditMode.IsEditMaster And imEditorType = PublicModule.EditorType.IsSymbolEditor) Then '24062019
                            ' Scaling by the reciprocal reverses the scale applied for editing; a
                            ' stored reference scale of 2 gives a factor of 0.5.
                            Dim RefScale As Double = CCommand.GetSybmolRefScaleForEdit(oDocument, True)
                            PublicModule.ScaleAllEntites(oDocument, 1 / RefScale, False, objsettingsutility)
                        End If
                    End If
                    '***********************************************************************

                    '***********Remove Insertion point from l=not selected block (if present)*************'
                    If e.GlobalCommandName.ToUpperInvariant().Equals("BSAVE") Then
                        ' The insertion point is removed only when the drawing holds nested
                        ' blocks.
                        If (PublicModule.GetNestedBlockListCount(oDocument) <> 0) Then
                            PublicModule.RemoveInsertionPoint(oDocument)
                        End If
                    End If

                    '********************************************************************************************


                    If e.GlobalCommandName.ToUpperInvariant().Equals("COPYCLIP") Or e.GlobalCommandName.ToUpperInvariant().Equals("COPY") Then
                        ' A fresh collection for each copy, so attributes of connection lines from
                        ' an earlier copy are not carried over.
                        oNewSymbolsAttrConLine = New ObjectIdCollection
                    End If
                    '***************9.6.18************
                    If e.GlobalCommandName.ToUpperInvariant().Equals("EXPLODE") Then
                        ' The current value is saved before MIRRTEXT is set to 1, so it can be
                        ' restored later.
                        MirrTextVal = Autodesk.AutoCAD.ApplicationServices.Core.Application.GetSystemVariable("MIRRTEXT")
                        Autodesk.AutoCAD.ApplicationServices.Core.Application.SetSystemVariable("MIRRTEXT", 1)
                    End If
                    '******************************'
                    If e.GlobalCommandName.ToUpperInvariant().Equals("STRETCH") Or e.GlobalCommandName.ToUpperInvariant().Equals("GRIP_STRETCH") Or e.GlobalCommandName.ToUpperInvariant().Equals("MOVE") Or e.GlobalCommandName.ToUpperInvariant().Equals("DROPGEOM") Or e.GlobalCommandName.ToUpperInvariant().Equals("ERASE") Then
                        ' Attached before the command changes anything, so
                        ' Db_ObjectOpenedForModify can record positions and extents before a move,
                        ' stretch, drop or erase.
                        AddHandler oDocument.Database.ObjectOpenedForModify, AddressOf Db_ObjectOpenedForModify
                    End If

                    If CommandsToExcludeForSlowness.Contains(e.GlobalCommandName.ToUpperInvariant()) Then
                        RemoveHandler oDocument.Database.ObjectAppended, AddressOf OnObjectAppended
                        RemoveHandler oDocument.Database.ObjectModified, AddressOf OnObjectModified
                        RemoveHandler oDocument.Database.ObjectErased, AddressOf OnObjectErased
                    End If

                    'CHECK LICENCE 
                    PublicModule.log("LicenseCheck")
                    ' On a failed licence check, two Ctrl+C characters are queued to cancel the
                    ' command that is starting.
                    If clsRibbonMenu.LicenseCheck() = False Then
                        oDocument.SendStringToExecute(ChrW(3) & ChrW(3), True, False, False)
                        If strMessage.Trim() <> (String.Empty) Then
                            oDocument.Editor.WriteMessage(strMessage)
                        End If

                    End If
                    '------------------------------------------------'

                Catch ex As System.Exception
                    PublicModule.log("will start " + ex.Message)
                    ' Any exception in the preparation also cancels the command.
                    oDocument.SendStringToExecute(ChrW(3) & ChrW(3), True, False, False)

                End Try
            End If
        End If
        ' Set for every command, including the exempt ones and when no document is held.
        VariablesNFunctions.mvarIsCommandActive = True
    End Sub
    ''' <summary>
    ''' The settings are read from acdoc, which defaults to the active document, while the property,
    ''' command and connection helpers are built from the oDocument field.
    ''' </summary>
    Private Sub updatesettings(Optional ByVal acdoc As Document = Nothing)
        If (acdoc Is Nothing) Then acdoc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        symbProp = New SymbolProperty(oDocument)
        HyDrawCoFunction = New CCommand(oDocument)
        objConProp = New ConnectionProperties(oDocument)
        objlayersetting = New LayerSettings
        objsettingsutility = CUtility.ReadData(acdoc)
        Objutility = New CUtility
    End Sub

    ''' <summary>
    ''' Records the state of objects as they are opened for writing, before the running command
    ''' changes them.
    ''' </summary>
    Private Sub Db_ObjectOpenedForModify(ByVal sender As Object, ByVal e As Autodesk.AutoCAD.DatabaseServices.ObjectEventArgs)
        PublicModule.log("Db_ObjectOpenedForModify")
        If oDocument Is Nothing Then Return
        If Not oDocument.IsActive Then Return
        Try
            If TypeOf e.DBObject Is Autodesk.AutoCAD.DatabaseServices.BlockReference Then
                'Get Position of object before it is modified.
                Dim objBref As BlockReference = e.DBObject
                Dim CmdInProg As String = oDocument.CommandInProgress.ToUpperInvariant()
                ' During ERASE the stacked objects linked to the reference are recorded, and no
                ' position is stored.
                If CmdInProg.Equals("ERASE") Then
                    If IsStack(objBref) Then
                        StackedObjectIDs = IsStacked(objBref)
                    End If
                End If
                ' The dictionaries are created again if something has set them to Nothing.
                If PreviousBlkRefPosition Is Nothing Then
                    PreviousBlkRefPosition = New Dictionary(Of ObjectId, Point3d)
                End If
                If previousgeometricExtents Is Nothing Then
                    previousgeometricExtents = New Dictionary(Of ObjectId, Extents3d)
                End If
                If Not CmdInProg.Equals("ERASE") Then
                    ' Dictionary.Add throws on a second open of the same reference; the empty
                    ' catch swallows it, so the first position and extents recorded are the ones
                    ' kept.
                    PreviousBlkRefPosition.Add(objBref.Id, objBref.Position)
                    previousgeometricExtents.Add(objBref.Id, objBref.GeometryExtentsBestFit())
                End If

            ElseIf TypeOf e.DBObject Is Autodesk.AutoCAD.DatabaseServices.Polyline Then
                Dim objPoly As Autodesk.AutoCAD.DatabaseServices.Polyline = e.DBObject
                ' Only the first start point is kept; later opens in the same command do not
                ' overwrite it.
                If Not PreviousPolyLinePosDict.ContainsKey(objPoly.ObjectId) Then
                    PreviousPolyLinePosDict.Add(objPoly.ObjectId, objPoly.StartPoint)
                End If
            End If
        Catch ex As System.Exception

        End Try
        PublicModule.log("Db_ObjectOpenedForModify finished")
    End Sub

    ''' <summary>
    ''' Two Ctrl+C characters cancel any active command, the string then runs with echo and a
    ''' carriage return, and two more Ctrl+C characters end any prompt still open.
    ''' </summary>
    Private Sub SendCommand(ByVal Name As String)
        oDocument.SendStringToExecute(ChrW(3) & ChrW(3), True, False, False)
        oDocument.SendStringToExecute(Name & vbCr.ToString(), True, False, True)
        oDocument.SendStringToExecute(ChrW(3) & ChrW(3), True, False, False)
    End Sub
    ''' <summary>
    ''' SUBSYSTEM libraries, compared without regard to case, show the property manager and record
    ''' that in document user data under PropManagerVisible, then hide the ISO palette; other
    ''' library types load the ISO palette if the settings ask for it at startup and hide the
    ''' property manager.
    ''' </summary>
    Private Sub ShowHidePropManagerAndIsoOnEdit(ByVal LibraryType As String, ByVal EditMode As Boolean)

        '*******Version '3.0.1.56

        If oDocument Is Nothing Then Return
        ' When the document is not active, the palettes are left as they are.
        If Not oDocument.IsActive Then Return 'Return if document is inactive when this event fires. Throws error.


        If LibraryType.ToUpperInvariant() = "SUBSYSTEM" Then
            If Not (HyDrawPropertyManager.PropManagerPaletteSet Is Nothing) Then
                HyDrawPropertyManager.PropManagerPaletteSet.Visible = True
                ' The flag stored here is what ShowHidePropManagerAndIsoAfterEdit reads back when
                ' the document carries no AddEditType data.
                AddUserDataInDoc(oDocument, "PropManagerVisible", True)
            End If

            VESTCommands.HideISOBuildingBlocks()
        Else
            If (objsettingsutility.ISOElementLoadAtStartup) Then VESTCommands.LoadISOBuildingBlocks() '28082019
            If Not (HyDrawPropertyManager.PropManagerPaletteSet Is Nothing) Then HyDrawPropertyManager.PropManagerPaletteSet.Visible = False
        End If

    End Sub
    ''' <summary>
    ''' The oDocument parameter hides the field of the same name, so every check in this method uses
    ''' the document passed in.
    ''' </summary>
    Private Sub ShowHidePropManagerAndIsoAfterEdit(ByVal oDocument As Document, ByVal AfterEdit As Boolean, ByVal isIsoelementload As Boolean)
        Try
            '*******Version '3.0.1.61
            If oDocument Is Nothing Then Return
            If Not oDocument.IsActive Then Return 'Return if document is inactive when this event fires. Throws error.
            ' The library type is the fourth value in the AddEditType data; if there are fewer
            ' values, the index throws and the catch returns with the palettes unchanged.
            Dim rb As ResultBuffer = ReadDocumentXData("AddEditType") '1.08.2018'
            If rb IsNot Nothing Then
                Dim LibraryType As String = rb.AsArray()(3).Value
                If LibraryType.ToUpperInvariant() = "SUBSYSTEM" Then
                    If (HyDrawCAD_PropertyManager.HyDrawPropertyManager.PropManagerPaletteSet IsNot Nothing) Then ' 30.01.2019
                        HyDrawCAD_PropertyManager.HyDrawPropertyManager.PropManagerPaletteSet.Visible = True
                        HyDrawCAD_PropertyManager.HyDrawPropertyManager.PropManagerPaletteSet.DisplayPalette = True
                    End If
                Else
                    ' Outside the SUBSYSTEM case, isIsoelementload alone decides whether the ISO
                    ' palette is loaded or hidden.
                    If (isIsoelementload = True) Then
                        VESTCommands.LoadISOBuildingBlocks()
                    Else
                        VESTCommands.HideISOBuildingBlocks()
                    End If

                    If (HyDrawCAD_PropertyManager.HyDrawPropertyManager.PropManagerPaletteSet IsNot Nothing) Then
                        HyDrawCAD_PropertyManager.HyDrawPropertyManager.PropManagerPaletteSet.Visible = False
                        HyDrawCAD_PropertyManager.HyDrawPropertyManager.PropManagerPaletteSet.DisplayPalette = False
                    End If
                End If
            Else
                ' Without AddEditType data, the property manager goes back to the visibility
                ' stored in user data, and stays as it is if no value was stored.
                Dim mvarPropManagerVisible As Boolean = False
                If oDocument.UserData.ContainsKey("PropManagerVisible") Then
                    mvarPropManagerVisible = oDocument.UserData.Item("PropManagerVisible")
                    ' After an edit the key is removed, so a later call finds no stored value and
                    ' does not change the palette.
                    If AfterEdit Then
                        oDocument.UserData.Remove("PropManagerVisible")
                    End If
                    If (HyDrawCAD_PropertyManager.HyDrawPropertyManager.PropManagerPaletteSet IsNot Nothing) Then
                        HyDrawCAD_PropertyManager.HyDrawPropertyManager.PropManagerPaletteSet.Visible = mvarPropManagerVisible
                        HyDrawCAD_PropertyManager.HyDrawPropertyManager.PropManagerPaletteSet.DisplayPalette = mvarPropManagerVisible
                    End If
                End If
                ' In this case the ISO palette is always hidden when its palette set exists.
                If Not (HyDrawCAD_ISOBuildingBlocks.VESTCommands.ISOBuilingBlocksPaletteSet Is Nothing) Then
                    VESTCommands.HideISOBuildingBlocks()
                End If
            End If
        Catch ex As System.Exception
            Return
        End Try
    End Sub
    ''' <summary>
    ''' Zooms only when adding a master or building a symbol; both windows are centred on the origin
    ''' with a 2:1 shape, 60 by 30 drawing units for inches and 2.4 by 1.2 otherwise.
    ''' </summary>
    Private Sub SendZoomCommandForEditor(ByVal oEditModeType As PublicModule.EditMode, ByVal oUnit As HyDrawCAD2024_Utility.Settings.EnumUnitType)

        If (oEditModeType = PublicModule.EditMode.IsAddMaster Or oEditModeType = PublicModule.EditMode.IsBuildSymbol) Then
            If (oUnit = Settings.EnumUnitType.Inches) Then
                SendCommand("_ZOOM" & vbCr & "_W" & vbCr & "-30,15" & vbCr & "30,-15" & vbCr)
            Else
                SendCommand("_ZOOM" & vbCr & "_W" & vbCr & "-1.2,0.6" & vbCr & "1.2,-0.6" & vbCr)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns the first block reference in model space whose name matches, ignoring case, or
    ''' Nothing if the block is not defined or has no reference there. The reference was opened in a
    ''' transaction that ends on return, so a caller opens it again by its ObjectId before use.
    ''' </summary>
    Public Function GetBlockReferenceByName(ByVal blockName As String) As BlockReference
        Dim acDoc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim acCurDb As Database = acDoc.Database
        Dim acEd As Editor = acDoc.Editor

        Using acTrans As Transaction = acCurDb.TransactionManager.StartTransaction()
            Dim acBlkTbl As BlockTable

            acBlkTbl = acTrans.GetObject(acCurDb.BlockTableId, OpenMode.ForRead)

            If acBlkTbl.Has(blockName) Then

                Dim acBlkTblRec As BlockTableRecord

                acBlkTblRec = acTrans.GetObject(acBlkTbl(blockName), OpenMode.ForRead)

                ' A layout's own block record cannot be searched as an ordinary block, so only a
                ' message is written and Nothing is returned.
                If acBlkTblRec.IsLayout Then
                    acEd.WriteMessage("Block reference is in a layout," &
                    " not model space.")
                Else

                    Dim acCurSpaceBlkTblRec As BlockTableRecord

                    acCurSpaceBlkTblRec = acTrans.GetObject(acBlkTbl(
                                    BlockTableRecord.ModelSpace), OpenMode.ForRead)

                    For Each objId As ObjectId In acCurSpaceBlkTblRec
                        ' Checking the DXF class name of the ObjectId skips every entity that is
                        ' not an insert without opening it.
                        If objId.ObjectClass.DxfName = "INSERT" Then
                            Dim objblkRef As BlockReference = acTrans.GetObject(objId, OpenMode.ForRead)
                            If objblkRef.Name.Equals(blockName, StringComparison.OrdinalIgnoreCase) Then
                                Return objblkRef
                            End If
                        End If
                    Next

                End If
            End If

        End Using
        Return Nothing
    End Function

    ''' <summary>
    ''' Erases every attribute of the reference whose tag is in RemovedAttributesInSolenoid, except
    ''' ITEM#; with tags ITEM#, COIL and VOLT and a list holding only COIL, only COIL is erased.
    ''' </summary>
    Private Sub RemoveDeletedAttributes(ByVal blockReference As BlockReference)

        Dim acDoc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim acTr As Transaction = acDoc.Database.TransactionManager.StartTransaction()
        ' Opened again in this transaction, as GetBlockReferenceByName hands it back closed;
        ' RecordGraphicsModified below needs it open for write.
        blockReference = acTr.GetObject(blockReference.ObjectId, OpenMode.ForWrite)
        Dim objbtr As BlockTableRecord = acTr.GetObject(blockReference.BlockTableRecord, OpenMode.ForRead)
        Dim AttributeCollection As Autodesk.AutoCAD.DatabaseServices.AttributeCollection = blockReference.AttributeCollection

        Using acLckDoc As DocumentLock = acDoc.LockDocument()
            For Each itmID As ObjectId In AttributeCollection
                Dim objattr As AttributeReference = TryCast(acTr.GetObject(itmID, OpenMode.ForWrite), AttributeReference)
                ' ITEM# is kept whatever its case and whatever the list holds.
                If objattr.Tag.ToString().ToUpperInvariant().Equals("ITEM#") = False Then
                    If RemovedAttributesInSolenoid.Count > 0 Then '1.04.2020 changed this because item# had a deleted attribute name - bug
                        ' List.Contains compares exactly, so a tag that differs only in case is
                        ' kept.
                        If RemovedAttributesInSolenoid.Contains(objattr.Tag.ToString()) Then
                            objattr.Erase()
                        End If
                    End If
                End If
            Next
        End Using
        ' Marks the reference's graphics as changed so it is redrawn without the erased attributes
        ' once the transaction commits.
        blockReference.RecordGraphicsModified(True)
        acTr.Commit()

    End Sub


End Class

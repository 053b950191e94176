Imports System.Runtime
Imports Autodesk
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Runtime
Imports HyDrawCAD2024_Utility.CUtility
Imports VestLocalization

Public Class EditSymbol
    ''' <summary>
    ''' Shared across all instances, so the component type found by one edit stays visible to later
    ''' edits and commands until it is set again.
    ''' </summary>
    Public Shared ComponentType As String = ""
    Dim dwgFilePath As String
    Private WithEvents oDocs As Document
    Public LibraryType As String = ""
    ''' <summary>
    ''' Passed through to AddExtensionData, which stores it on the opened drawing.
    ''' </summary>
    Private IsSearchedSymbol As Boolean = False
    Dim oResmanager As ResManager
    Public Sub New()
        oResmanager = New ResManager()
    End Sub
    ''' <summary>
    ''' EditMasterSymbol needs this constructor, because it opens dwgFilePath; LibraryType must also
    ''' be set before that call.
    ''' </summary>
    Public Sub New(filepath As String, oSearchedSym As Boolean)
        dwgFilePath = filepath
        oDocs = Application.DocumentManager.MdiActiveDocument
        IsSearchedSymbol = oSearchedSym
        oResmanager = New ResManager()
    End Sub
    ''' <summary>
    ''' UsePickSet lets objects picked before the command starts reach the selection call below as
    ''' the active selection.
    ''' </summary>
    <CommandMethod("EditSymbol", CommandFlags.UsePickSet)>
    Public Sub EditSymbolInDrawing()
        oDocs = Application.DocumentManager.MdiActiveDocument
        ' VB's And does not short-circuit, so both checks always run; the command is refused in
        ' the block editor unless IsOpenForEditing reports true, and also during in-place
        ' reference editing.
        If IsOpenINBE() And Not IsOpenForEditing() Then
            oDocs.Editor.WriteMessage("EditSymbol command not allowed when opened in Block editor" & vbCr)
        ElseIf IsRefEditMode(oDocs) Then
            oDocs.Editor.WriteMessage("EditSymbol command not allowed when opened in Edit Block In Place" & vbCr)
        Else
            If HyDrawCAD_PropertyManager.HyDrawPropertyManager.PropManagerPaletteSet IsNot Nothing Then
                ' The palette visibility is recorded only once per document, so running the
                ' command again keeps the first recorded value.
                If Not oDocs.UserData.ContainsKey("PropManagerVisible") Then
                    oDocs.UserData.Add("PropManagerVisible", HyDrawCAD_PropertyManager.HyDrawPropertyManager.PropManagerPaletteSet.Visible)
                End If
            End If
            Dim oSymProp As New ObvaRia.SymbolProperty(oDocs)
            Dim str_LibType As String = "COMPONENT"
            Dim oCommand As New HyDrawCAD_CommonFunction.CCommand(oDocs)

            ' This local hides the class field of the same name; everything in this method uses
            ' the local one.
            Dim oResmanager = New ResManager  'Resource manager
            Dim strAppType As String = ""
            Dim dScale As Double = 0.0
            Dim oSelectedSymbolIDs As ObjectIdCollection = oCommand.SelectSymbolsPortConnectionLinesWithActiveSelection(oDocs, False, True, True, False, False, oResmanager.GetString("SelectSymbolToEdit"))
            If oSelectedSymbolIDs IsNot Nothing Then
                ' The block editor opens only for exactly one selected symbol; with any other
                ' count, the palette updates below still run, with the library type still
                ' "COMPONENT" and an empty application type.
                If oSelectedSymbolIDs.Count = 1 Then
                    Dim oSymbolIDs(oSelectedSymbolIDs.Count - 1) As ObjectId
                    oSelectedSymbolIDs.CopyTo(oSymbolIDs, 0)
                    ' The subsystem check comes first, so a symbol that is both a subsystem and a
                    ' port is edited as a subsystem.
                    If oSymProp.IsValidSubSystem(oSymbolIDs(0)) Then 'check if subsystem is selected
                        str_LibType = "SUBSYSTEM"
                        AddUserDataInDoc(oDocs, "EditMode", "EDITSUBSYSTEM")
                    ElseIf oSymProp.IsPortSymbol(oSymbolIDs(0)) Then
                        str_LibType = "PORT"
                    End If
                    ' The edited object id is recorded only when GetNestedBlockListCount returns
                    ' zero.
                    If (GetNestedBlockListCount(oDocs) = 0) Then
                        AddUserDataInDoc(oDocs, "EditedSymbolObjectID", oSymbolIDs(0))
                    End If
                    ComponentType = oSymProp.GetComponentType(oSelectedSymbolIDs(0))
                    strAppType = oSymProp.GetApplicationType(oDocs, oSelectedSymbolIDs(0))
                    OpenSymbolInBlockEditor(oDocs, EditMode.IsEditSymbol, str_LibType, Nothing, GetBlockTableRecord(oSymbolIDs, oDocs))
                End If

                ' Port symbols have no component or application type, so those fields are hidden
                ' instead of filled in.
                If str_LibType.ToUpperInvariant.Equals("PORT") Then
                    HideComponentAndApplicationType(oResmanager)
                Else
                    SetApplicationAndComponentTypeForEditInDrawing(str_LibType, ComponentType, strAppType, oResmanager)
                End If
                SetDisplayFormatAndSolenoidButtonVisibility(False, "", oResmanager)
                oResmanager = Nothing
            End If
        End If
    End Sub
    ''' <summary>
    ''' Only DrawingUnit is taken from the opened drawing; every other setting comes from the
    ''' previous drawing, and the merged result is saved into the opened drawing. PrevDrgSettings is
    ''' changed in place, so the caller's object now holds the opened drawing's unit.
    ''' </summary>
    Private Sub CopyDrawingSettingsToEditedDrawing(PrevDrgSettings As HyDrawCAD2024_Utility.Settings, EditedDrawing As Document)
        Dim EditedDrgSettings As HyDrawCAD2024_Utility.Settings = HyDrawCAD2024_Utility.CUtility.ReadData(EditedDrawing)

        PrevDrgSettings.DrawingUnit = EditedDrgSettings.DrawingUnit

        HyDrawCAD2024_Utility.CUtility.SaveData(PrevDrgSettings, EditedDrawing)
    End Sub
    ''' <summary>
    ''' Takes a library drawing, puts its entities into a new block and opens that block in the
    ''' block editor. The steps run in order: flag the previous document and record palette
    ''' visibility, read its unit, open the file, tag the opened drawing, scale and collect its
    ''' entities, store folder and library ids, adjust solenoid text, build the block, open the
    ''' editor, then update the palette.
    ''' </summary>
    Public Sub EditMasterSymbol()
        Try
            Dim scale As Double = 0.5
            Dim bIsDrgUnitMetric As Boolean = False
            Dim oAcDocs As DocumentCollection = Application.DocumentManager

            AddUserDataInDoc(oAcDocs.CurrentDocument, "PrevDoc", True)
            If HyDrawCAD_PropertyManager.HyDrawPropertyManager.PropManagerPaletteSet IsNot Nothing Then
                AddUserDataInDoc(oAcDocs.CurrentDocument, "PropManagerVisible", HyDrawCAD_PropertyManager.HyDrawPropertyManager.PropManagerPaletteSet.Visible)
            Else
                AddUserDataInDoc(oAcDocs.CurrentDocument, "PropManagerVisible", False)
            End If

            Dim DocSettings As HyDrawCAD2024_Utility.Settings = HyDrawCAD2024_Utility.CUtility.ReadData(oAcDocs.CurrentDocument)
            ' A DrawingUnit of 1 (inches) has the symbol scaled down by 1/25.4 for the edit; this is
            ' read before CopyDrawingSettingsToEditedDrawing changes DocSettings, so it reflects the
            ' previous drawing.
            If DocSettings.DrawingUnit = HyDrawCAD2024_Utility.Settings.EnumUnitType.kImperial Then
                bIsDrgUnitMetric = True
            End If

            ' Opened for writing, since the entities are scaled and turned into a block.
            oDocs = oAcDocs.Open(dwgFilePath, False)
            If LibraryType.ToUpperInvariant = "SUBSYSTEM" Then
                'set user data to identify that subbsystem is not getting inserted but it is open for edit
                AddUserDataInDoc(oAcDocs.CurrentDocument, "EditMode", "EDITSUBSYSTEM")
            Else
                'This settings in Subsys drawing are only used for Drawing unit conversion to the symbol drawing in library
                CopyDrawingSettingsToEditedDrawing(DocSettings, oDocs)
            End If
            AddExtensionData(oDocs, dwgFilePath, EditMode.IsEditMaster, LibraryType, IsSearchedSymbol)
            'Get all Entities 
            Dim oIdCol As ObjectIdCollection = New ObjectIdCollection()
            ' Subsystems and other symbols differ in how entities are scaled and in which library
            ' folder id is stored on the drawing.
            If LibraryType.ToUpperInvariant.Equals("SUBSYSTEM") Then
                oIdCol = GetAllEntitesAndScaleOldSubsys(oDocs)

                AddUserDataInDoc(oDocs, "FolderID", LibraryExplorer.mvrSubsystemFolderID)
            Else
                oIdCol = GetAllEntitesAndScaleSymbols(oDocs, bIsDrgUnitMetric)

                AddUserDataInDoc(oDocs, "FolderID", LibraryExplorer.mvrComponentFolderID)
            End If
            AddUserDataInDoc(oDocs, "LibraryID", LibraryExplorer.oLibraryID)

            'if Nested component opened for edit get list of solenoind text and change its name and function for all occurance
            Using oDocs.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
                ChangeSolenoidNameAndFunction(oIdCol, oDocs)
            End Using

            ' The block is built at the origin from every collected entity; a null id means no
            ' block was made, and then the editor is not opened.
            Dim oBlkId As ObjectId = CreateBlk(oIdCol, oDocs, New Autodesk.AutoCAD.Geometry.Point3d(), False, "")

            If Not oBlkId.IsNull Then
                ' EditMasterSymbol is not a registered command, so no document lock is held
                ' automatically; the block editor needs write access to the opened drawing.
                Using oDocs.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
                    OpenSymbolInBlockEditor(oDocs, EditMode.IsEditMaster, LibraryType, oBlkId, Nothing)
                End Using
                If LibraryType.ToUpperInvariant.Equals("PORT") Then
                    HideComponentAndApplicationType(oResmanager)
                Else
                    SetApplicationAndComponentType(dwgFilePath, LibraryType, oResmanager)
                End If
            End If
        Catch ex As Exception
            Application.ShowAlertDialog(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Works in two passes: the first reads every entity, rewrites qualifying solenoid texts and
    ''' collects solenoid attribute definitions; the second opens those definitions for write and
    ''' makes them visible.
    ''' </summary>
    Private Sub ChangeSolenoidNameAndFunction(ByVal ObjidCol As ObjectIdCollection, ByVal oDoc As Document)
        'set solenoid text as Function Text
        Dim MtextobjidCol As New ObjectIdCollection()
        Dim DBtextobjidCol As New ObjectIdCollection()
        Dim AttdefobjidCol As New ObjectIdCollection()
        Using Trans As Transaction = oDoc.TransactionManager.StartTransaction
            Try
                For Each obj In ObjidCol
                    Dim objid As ObjectId = DirectCast(obj, ObjectId)
                    Dim DbEnt As Entity = DirectCast(Trans.GetObject(objid, OpenMode.ForRead), Entity)
                    If TypeOf DbEnt Is DBText Then
                        Dim dbtext As DBText = DirectCast(DbEnt, DBText)
                        Try
                            ' Text qualifies by its wording (case-insensitive) and must also carry
                            ' XData whose first value, the registered application name in AutoCAD
                            ' XData, contains both SOLENOID and FUNCTION.
                            If dbtext.TextString.ToLowerInvariant.StartsWith("<solenoid") OrElse dbtext.TextString.ToLowerInvariant.StartsWith("solenoid") OrElse dbtext.TextString.ToLowerInvariant.EndsWith("function>") OrElse dbtext.TextString.ToLowerInvariant.EndsWith("function") Then
                                Dim xdata As ResultBuffer = dbtext.XData
                                If xdata IsNot Nothing Then
                                    If xdata.AsArray(0).Value.ToString.ToUpperInvariant.Contains("SOLENOID") Then
                                        If xdata.AsArray(0).Value.ToString.ToUpperInvariant.Contains("FUNCTION") Then
                                            dbtext.UpgradeOpen()
                                            'remove < and > and Solenoid from text
                                            dbtext.TextString = dbtext.TextString.Replace("<", "")
                                            dbtext.TextString = dbtext.TextString.Replace(">", "")
                                            dbtext.TextString = System.Text.RegularExpressions.Regex.Replace(dbtext.TextString, "Solenoid", "", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                                            ' If the replacements leave the text empty, Chars(0)
                                            ' throws; the inner Catch skips only this entity, and
                                            ' the replacements already made stay in the
                                            ' transaction.
                                            Dim c As Char = dbtext.TextString.Chars(0)
                                            If Char.IsDigit(c) Then
                                                dbtext.TextString = "S" & dbtext.TextString
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        Catch ex As Exception

                        End Try
                    ElseIf TypeOf DbEnt Is AttributeDefinition Then
                        Dim oAttdef As AttributeDefinition = DirectCast(DbEnt, AttributeDefinition)
                        ' The tag is only collected here; the change happens in the second
                        ' transaction, after this read pass is committed.
                        If oAttdef.Tag.ToString.ToUpperInvariant.Contains("SOLENOID") Then
                            AttdefobjidCol.Add(oAttdef.ObjectId)
                        End If
                    End If
                Next
                Trans.Commit()
            Catch ex As Exception
                ' A failure outside the inner per-text Catch aborts the whole pass, undoing every
                ' text change made in it.
                Trans.Abort()
            End Try
        End Using
        'Set all Attdefs visibility property true
        Using Trans As Transaction = oDoc.TransactionManager.StartTransaction
            Try
                For Each obj In AttdefobjidCol
                    Dim objid As ObjectId = DirectCast(obj, ObjectId)
                    Dim oAttdef As AttributeDefinition = DirectCast(Trans.GetObject(objid, OpenMode.ForWrite), AttributeDefinition)
                    If oAttdef.Visible = False Then
                        oAttdef.Visible = True
                    End If
                Next
                Trans.Commit()
            Catch ex As Exception
                Trans.Abort()
            End Try
        End Using
    End Sub
    ''' <summary>
    ''' Returns the X scale factor on the assumption that all three axes match; if the id is not a
    ''' block reference or cannot be read, the exception is caught and 1.0 is returned.
    ''' </summary>
    Private Function GetSymbolScale(ByVal oDoc As Document, ByVal blkrefid As ObjectId) As Double
        Dim dScale As Double = 1.0
        Using oTrans As Transaction = oDoc.TransactionManager.StartTransaction
            Try
                Dim blkref As BlockReference = DirectCast(oTrans.GetObject(blkrefid, OpenMode.ForRead), BlockReference)
                dScale = blkref.ScaleFactors.X 'x scale will be same as all sclaes are same
                oTrans.Commit()
            Catch ex As Exception
                oTrans.Abort()
            End Try
        End Using
        Return dScale
    End Function
End Class

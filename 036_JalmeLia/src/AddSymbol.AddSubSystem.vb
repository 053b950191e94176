Imports System.ComponentModel
Imports System.IO
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports HyDrawCAD_CommonFunction
Imports HyDrawCAD_CommonFunction.Constants
Imports HyDrawCAD_CommonFunction.MiscMethods
Imports HyDrawCAD_ObjectsManager
Imports HyDrawCAD_ObjectsManager.HyDrawObjectsManager
Imports ObvaRia
Imports HyDrawCAD2024_Utility
Imports TalvaBex
Imports HyDrawSystem
Imports HyDrawControls
Imports InputBoxLib
Imports VestLocalization
Imports UnitConverterLib
Imports System.Runtime.InteropServices
Imports System.Text
Imports LibraryManager_Utility

Partial Public Class AddSymbol
    Inherits System.Windows.Forms.Form

#Region "Class Level Variables Declaration"
    Public Delegate Sub UpdateImageinLEEventHandler(SelectinLV As Boolean, SelectedDrawing As String, LibraryType As String, IsSearched As Boolean)

#End Region

#Region "Subsystem Methods"

    ''' <summary>
    ''' Copies the selection into a new drawing based on a unit template, keeps or strips solenoid
    ''' labels, makes sure an ITEM# attribute exists, saves the drawing and its preview, records it
    ''' in the library and can swap the selection for the new symbol. Build mode takes the folder
    ''' and insertion point from the drawing itself and closes the source drawing at the end.
    ''' </summary>
    Public Sub AddSubSystem(IsBuildMode As Boolean, IsValidSymbol As Boolean, ApplicationType As String, Optional ValidSymbolObjID As ObjectId = Nothing)
        LibraryType = "SUBSYSTEM"
        ' Only the interactive path reads the combo box and stores the form settings; build mode
        ' and valid-symbol calls keep the ApplicationType they were given.
        If IsValidSymbol = False And IsBuildMode = False Then
            ApplicationType = ComboSymbolType.Text.Trim
            SavePreviousSettings(True)
        End If
        writeLog("AddSubsystem begins")
        oActiveDocument = Application.DocumentManager.MdiActiveDocument
        ' Keeps the source drawing so it can be made current again after the temporary drawing is
        ' discarded.
        Dim CurrentDocument As Document = oActiveDocument
        Dim objIDCol As New ObjectIdCollection
        Dim blnSolPresent As Boolean = False
        writeLog("AddSubsystem oActiveDocument activated")
        If IsBuildMode = True Then
            FolderID = GetUserDataFromDoc(oActiveDocument, "FolderID")
        Else
            FolderID = LibraryExplorer.mvrSubsystemFolderID
        End If


        Dim ptinsertionPoint As Point3d

        ' Wblock and InsertSymbolInDrawing both take an ObjectIdCollection, so the array is copied
        ' into one.
        For Each oID In SelectedEntities
            objIDCol.Add(oID)
        Next
        writeLog("AddSubsystem ObjIDCol added")
        'Modifing Solenoid xdata to the handle of respective valve
        UpdateHandlesInSelfXdata(oActiveDocument, SelectedEntities, objIDCol)
        ' When the "all types" entry is chosen, nothing is copied; only a warning appears,
        ' although the selection is still cleared and the event still raised below.
        If ComponentType.Equals(resManager.GetString("AllComponentTypes")) = False Then
            If IsBuildMode Then
                writeLog("AddSubsystem IsBuildMode")
                ptinsertionPoint = GetInsertionPointFromDBPoint(oActiveDocument, ValidSymbolCount, SelectedEntities)
            Else
                If IsValidSymbol = False Then
                    writeLog("AddSubsystem IsNot Valid Symbol")
                    If ChkInsertionPoint.CheckState = CheckState.Checked Then
                        'Prompt for point
                        Dim Ed As Editor = oActiveDocument.Editor
                        Dim ptOpts As New PromptPointOptions(vbLf & resManager.GetString("SpecifyInsertionPoint"))
                        Dim ptRes As PromptPointResult = Ed.GetPoint(ptOpts)
                        ' On Esc or an invalid pick the form is shown again and the method returns
                        ' early, so SelectedEntities is kept and no event is raised.
                        If ptRes.Status <> PromptStatus.OK And ptRes.Status <> PromptStatus.Keyword Then
                            'user cancelled the command through ESC
                            writeLog("AddSubSystem: User cancelled the command or invalid points")
                            Me.Visible = True
                            Return
                        Else
                            MiscMethods.acedPostCommandPrompt()
                            ' The picked point becomes the Wblock base point, so it lands at the
                            ' origin of the new drawing.
                            ptinsertionPoint = ptRes.Value
                            ptOpts.BasePoint = ptinsertionPoint
                            ptOpts.UseBasePoint = True
                        End If
                    Else
                        ptinsertionPoint = GetSubSystemInsertionPoint(ValidSymbolCount, SelectedEntities)
                    End If
                Else
                    writeLog("AddSubsystem Is Valid Symbol")
                    ' A selection that is already a valid symbol keeps its own block base point.
                    ptinsertionPoint = GetBasePointFromBlockRef(ValidSymbolObjID)
                End If
            End If
            ' Must run before the next line, because it sets strDwgName and DwgFilepath.
            GetSubsystemFileName()
            Dim strSubsystemFullPath As String = DwgFilepath & strDwgName & ".dwg"
            Dim bImperialUnit As Boolean = False
            Dim dblDrawingSF As Double = 1

            Dim drawingsettings = CUtility.ReadData(oActiveDocument)
            Dim strTemplateFile As String = "HyDraw Metric.dwt"

            ' The new drawing uses the template for the source drawing's unit; bImperialUnit is
            ' passed on to the item-ID insertion and to SaveImage.
            If drawingsettings.DrawingUnit = Settings.EnumUnitType.Imperial Then
                strTemplateFile = "HyDraw Imperial.dwt"
                bImperialUnit = True
            End If
            Dim acTempDoc As Document = Nothing
            writeLog("AddSubsystem: base point is " & ptinsertionPoint.ToString)
            Try
                Try
                    writeLog("AddSubsystem: before opening new document")
                    oDocsManager = Application.DocumentManager
                    If oDocsManager Is Nothing Then writeLog("AddSubsystem: oDocsManager is nothing")
                    If Not Control.CheckForIllegalCrossThreadCalls Then writeLog("AddSubsystem: CheckForIllegalCrossThreadCalls=false")
                    writeLog("AddSubsystem: Before disabling grip bcoz on adding it shouldnt be required")
                    ' Grips are switched off only while the new document is created, and the
                    ' Finally block restores the saved value even if Add throws.
                    Dim iGrips As Short = Convert.ToInt16(Application.GetSystemVariable("GRIPS"))
                    Application.SetSystemVariable("GRIPS", 0I)
                    writeLog("AddSubsystem: After disabling grip bcoz on adding it shouldnt be required")
                    writeLog("AddSubsystem: before acTempDoc assign")
                    Try
                        acTempDoc = oDocsManager.Add(strTemplateFile)
                    Finally
                        Application.SetSystemVariable("GRIPS", iGrips)
                    End Try

                    writeLog("AddSubsystem: after acTempDoc assign")
                Catch ex As System.Exception
                    writeLog("AddSubSystem: Exception in opening new document: ")
                    Dim CUtil As New CUtility
                    Dim strFileName As String = CUtil.LocalSettingsPath & "\" & strTemplateFile
                    CUtil = Nothing
                    If File.Exists(strFileName) = True Then
                        acTempDoc = oDocsManager.Add(strFileName)
                    Else
                        MsgBox(ex.Message, MsgBoxStyle.Exclamation, resManager.GetString("ManageSubsystems"))
                        Throw
                    End If
                End Try
                Dim oDestinationSymProp As New SymbolProperty(acTempDoc)
                writeLog("AddSubsystem: oSymbolProperty")
                Dim oDestDB As Database = acTempDoc.Database
                Dim oTrans As Transaction = acTempDoc.Database.TransactionManager.StartTransaction()
                writeLog("AddSubsystem: oTrans started")
                Dim acLckDoc As Autodesk.AutoCAD.ApplicationServices.DocumentLock

                ' The temporary drawing is locked for writing before its database is changed from
                ' this form's code.
                acLckDoc = acTempDoc.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
                writeLog("AddSubsystem: acLckDoc started")
                Try
                    ' Copies the selected entities into the new database with ptinsertionPoint
                    ' mapped to the origin; Replace lets same-named records coming from the source
                    ' overwrite those from the template.
                    oActiveDocument.Database.Wblock(oDestDB, objIDCol, ptinsertionPoint, DuplicateRecordCloning.Replace)
                    writeLog("AddSubsystem: oActiveDocument.Database.Wblock")
                    writeLog("AddSubsystem: Regen")
                    AddDrawingUnitXData(acTempDoc, drawingsettings.DrawingUnit)
                    ' Settings are re-read after the unit xdata is written, and then seven display
                    ' settings are copied from the source drawing, so the new drawing keeps its
                    ' own unit but uses the source's jumper, connector and balloon styles.
                    Dim NewSettings As Settings = CUtility.ReadData(acTempDoc)
                    NewSettings.JumperOnIntersection = drawingsettings.JumperOnIntersection
                    NewSettings.JumperRadius = drawingsettings.JumperRadius
                    NewSettings.ConnectorSize = drawingsettings.ConnectorSize
                    NewSettings.BalloonType = drawingsettings.BalloonType
                    NewSettings.AccessoryBalloonType = drawingsettings.AccessoryBalloonType
                    NewSettings.HoseBalloonType = drawingsettings.HoseBalloonType
                    NewSettings.SubSystemBalloonType = drawingsettings.SubSystemBalloonType
                    CUtility.SaveData(NewSettings, acTempDoc)

                    Dim blkTbl As BlockTable = CType(oTrans.GetObject(oDestDB.BlockTableId, OpenMode.ForRead), BlockTable)
                    Dim oAllMsBtr As BlockTableRecord = CType(oTrans.GetObject(blkTbl.Item(BlockTableRecord.ModelSpace), OpenMode.ForRead), BlockTableRecord)
                    Dim BtrEnum As BlockTableRecordEnumerator = oAllMsBtr.GetEnumerator()
                    ' A single picked symbol is opened up: its solenoids are recorded, its display
                    ' text is deleted, and it is exploded into parts and erased, so the subsystem
                    ' holds the parts rather than one nested symbol. Only the first model-space
                    ' entity is examined, because of Exit While.
                    If objIDCol.Count = 1 Then
                        While BtrEnum.MoveNext
                            Dim oEntity As Entity = CType(oTrans.GetObject(BtrEnum.Current, OpenMode.ForWrite), Entity)
                            If TypeOf (oEntity) Is BlockReference Then
                                Dim oBlockRef As BlockReference = CType(oEntity, BlockReference)
                                If oDestinationSymProp.IsValidSymbol(CType(oBlockRef, Entity)) = True Then
                                    'List the valves and add solenoid ID accordingly
                                    ReadSolenoidIDForComponent(oTrans, oBlockRef, True, Nothing, False)
                                    'Remove exisiting Displaytext
                                    DeleteDisplayText(oTrans, oBlockRef)
                                    oBlockRef.ExplodeToOwnerSpace()
                                    oBlockRef.Erase()
                                End If
                            End If
                            oEntity.DowngradeOpen()
                            oEntity.Dispose()
                            Exit While
                        End While
                    End If

                    ' Fills minBoundryExt and maxBoundryExt from the new model space for the
                    ' item-ID placement and the zoom before saving.
                    GetBoundingBox(oAllMsBtr, oTrans)
                    'Check if Solenoid is present in subsystem.
                    blnSolPresent = CType(IsSolExistsInSubsystem(oAllMsBtr, oTrans), Boolean)
                    writeLog("AddSubSys: SolenoidDBtextPresent: " + blnSolPresent.ToString())

                    If blnSolPresent = False Then
                        Dim ItemIDobjectID As ObjectId
                        writeLog("AddSubSys: before CheckAndInsertItemID")
                        CheckAndInsertItemID(acTempDoc, oTrans, oAllMsBtr, bImperialUnit, ItemIDobjectID)

                        Dim blnExploded As Boolean = False
                        ' blnExploded is always False here, so AddSolenoid adds the labels in
                        ' dictionary order.
                        AddSolenoid(acTempDoc, blnExploded)
                        writeLog("AddSubSys: SolenoidDBtextPresent: AddSolenoid " + blnSolPresent.ToString())

                        ' Without an ITEM# attribute the drawing is neither saved nor recorded,
                        ' although the preview image is still written below.
                        If ItemIDobjectID.IsNull = False Then
                            Dim oSymDB As SymbolLibraryData = New SymbolLibraryData(strDataPath)
                            ' Zooming before SaveAs makes the saved view frame the symbol's
                            ' extents.
                            ZoomToExtents(acTempDoc, minBoundryExt, maxBoundryExt)
                            acTempDoc.Database.SaveAs(strSubsystemFullPath, DwgVersion.Current)
                            oSymDB.AddNewSymbolData(strDwgName, FolderID, Date.Now.Year.ToString, ComponentType, ApplicationType, False)
                            oSymDB.Dispose()
                            SelectedDrawing = strDwgName
                        End If
                    End If
                    oAllMsBtr.Dispose()
                    oTrans.Commit()
                Catch ex As System.Exception
                    writeLog("AddSubSystem copy exception: " & ex.ToString)
                    oTrans.Abort()
                    Throw
                Finally
                    ' The lock is released here, before the temporary document is closed further
                    ' down.
                    acLckDoc.Dispose()
                    oTrans.Dispose()
                End Try

                If blnSolPresent = False Then
                    ' The preview is taken while the temporary drawing is still open; only then is
                    ' it closed without saving, and the file already written by SaveAs stays on
                    ' disk.
                    SaveImage(acTempDoc, bImperialUnit)
                    MakePreviousDocumentCurrent()
                    acTempDoc.CloseAndDiscard()
                    acTempDoc = Nothing
                    oActiveDocument = CurrentDocument
                    oActiveDocument.Window.WindowState = Autodesk.AutoCAD.Windows.Window.State.Maximized
                    oDocsManager.CurrentDocument = oActiveDocument
                    Dim oSymDB As SymbolLibraryData = New SymbolLibraryData(strDataPath)
                    ' When the record was added above, the row count includes it, so the new
                    ' symbol goes last; for example, 4 existing rows plus the new one give display
                    ' order 5.
                    Dim oItemDT As DataTable = oSymDB.GetPageData(FolderID)
                    Dim rowcount As Integer = oItemDT.Rows.Count
                    oSymDB.UpdateDisplayOrder(rowcount, strDwgName)
                    oSymDB.Dispose()
                    oSymDB = Nothing
                    If ChkConvert.Checked Then
                        Dim oHyDSystem As HyDSystem
                        ' If no HyDSystem is registered for the source window, oHyDSystem stays
                        ' Nothing and is passed on as Nothing.
                        If HyDSystemCol.ContainsKey(oActiveDocument.Window.Handle) Then
                            oHyDSystem = HyDSystemCol(oActiveDocument.Window.Handle)
                        End If
                        InsertSymbolInDrawing(objIDCol, ValidSymbolCount, oHyDSystem)
                    End If
                Else
                    MakePreviousDocumentCurrent()
                    acTempDoc.CloseAndDiscard()
                    acTempDoc = Nothing
                    ' On the cancel path the source is taken as whatever drawing is MDI-active
                    ' after the close, not the saved CurrentDocument.
                    oActiveDocument = oDocsManager.MdiActiveDocument
                    oActiveDocument.Window.WindowState = Autodesk.AutoCAD.Windows.Window.State.Maximized
                    oDocsManager.CurrentDocument = oActiveDocument
                End If
                ' In build mode the source drawing is also closed without saving once the
                ' subsystem has been built.
                If IsBuildMode = True Then
                    oActiveDocument.CloseAndDiscard()
                End If
            Catch ex As System.Exception
                writeLog("AddSubSystem exception: " & ex.ToString)
                If acTempDoc IsNot Nothing Then
                    Try
                        MakePreviousDocumentCurrent()
                        acTempDoc.CloseAndDiscard()
                    Catch exClose As System.Exception
                        writeLog("AddSubSystem close exception: " & exClose.ToString)
                    End Try
                End If
                SelectedEntities = Nothing
                Return
            End Try
        Else
            MsgBox(resManager.GetString("SelectAComponentTypeForTheSubsystemAndTryAgain"), MsgBoxStyle.Exclamation, resManager.GetString("ManageSubsystems"))
        End If
        SelectedEntities = Nothing
        ' Tells the library explorer to refresh and select SelectedDrawing in the subsystem
        ' library, not as a search result.
        RaiseEvent UpdateImageinLE(True, SelectedDrawing, LibraryType, False)
    End Sub
    ''' <summary>
    ''' Returns the first AttributeDefinition in the record whose tag is exactly "ITEM#" (the match
    ''' is case-sensitive), or a null ObjectId when there is none; nothing is opened for write.
    ''' </summary>
    Private Function GetItemID(btr As BlockTableRecord, oTrans As Transaction) As ObjectId
        GetItemID = New ObjectId
        Dim oPanelBtrEnum As BlockTableRecordEnumerator = btr.GetEnumerator()
        While oPanelBtrEnum.MoveNext()
            Dim ent As Entity = CType(oTrans.GetObject(oPanelBtrEnum.Current, OpenMode.ForRead), Entity)
            If TypeOf (ent) Is AttributeDefinition Then
                Dim oAD As AttributeDefinition = CType(ent, AttributeDefinition)
                If oAD.Tag = "ITEM#" Then
                    GetItemID = oAD.ObjectId
                    Exit While
                End If
            End If
        End While
    End Function
    ''' <summary>
    ''' When no ITEM# exists, one is inserted at the bottom-right corner of the extents and then
    ''' moved so its lower-left corner sits one text height to the right of and above that corner.
    ''' For example, with maxX 100, minY 20 and height 2.5 it lands at (102.5, 22.5). Failures are
    ''' logged, and ItemIDobjectID may stay null.
    ''' </summary>
    Private Sub CheckAndInsertItemID(acTempDoc As Document, oTrans As Transaction, btr As BlockTableRecord, isImperial As Boolean, ByRef ItemIDobjectID As ObjectId)
        Try
            ItemIDobjectID = GetItemID(btr, oTrans)
            If ItemIDobjectID.IsNull = True Then
                ' Recomputes the extents here, so the corner reflects the model space as it is
                ' now.
                GetBoundingBox(btr, oTrans)
                Dim BasePoint As New Point3d(maxBoundryExt(0), minBoundryExt(1), 0)
                If InsertItemID(oTrans, acTempDoc, BasePoint, "AddSubsystem", isImperial) Then
                    Dim oPanelBtrEnum As BlockTableRecordEnumerator = btr.GetEnumerator()
                    While oPanelBtrEnum.MoveNext()
                        Dim ent As Entity = CType(oTrans.GetObject(oPanelBtrEnum.Current, OpenMode.ForRead), Entity)
                        If TypeOf (ent) Is AttributeDefinition Then
                            Dim oAD As AttributeDefinition = CType(ent, AttributeDefinition)
                            If oAD.Tag = "ITEM#" Then
                                ItemIDobjectID = oAD.ObjectId
                                oAD.UpgradeOpen()
                                oAD.TransformBy(Matrix3d.Displacement(oAD.GeometricExtents.MinPoint.GetVectorTo(New Point3d(maxBoundryExt(0) + oAD.Height, minBoundryExt(1) + oAD.Height, 0))))
                                oAD.DowngradeOpen()
                                Exit While
                            End If
                        End If
                    End While
                End If
            End If
        Catch ex As System.Exception
            writeLog("CheckAndInsertItemID exception: " & ex.Message.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Takes the absolute X scale of the first block reference named "PORT" (the match is
    ''' case-insensitive); when there is no such block it returns False and leaves Scalefactor as it
    ''' was.
    ''' </summary>
    Private Function GetScaleFactor(btr As BlockTableRecord, oTrans As Transaction, ByRef Scalefactor As Double) As Boolean
        '1. Check for port blocks
        GetScaleFactor = False
        Dim ent As Entity
        Dim oPanelBtrEnum As BlockTableRecordEnumerator = btr.GetEnumerator()
        While oPanelBtrEnum.MoveNext()
            ent = CType(oTrans.GetObject(oPanelBtrEnum.Current, OpenMode.ForRead), Entity)
            If TypeOf (ent) Is BlockReference Then
                Dim oBlockRef As BlockReference = CType(ent, BlockReference)
                If oBlockRef.Name.ToUpperInvariant = "PORT" Then
                    Scalefactor = Math.Abs(oBlockRef.ScaleFactors().X)
                    GetScaleFactor = True
                    Exit While
                End If
            End If
        End While
    End Function
    ''' <summary>
    ''' ScaleFactor is passed ByVal, so any change made here stays local. A PORT block's scale
    ''' overrides the value passed in; for an imperial drawing with no PORT, extents of at most 10
    ''' by 10 give 1/25.4 rounded to 6 places, and anything larger gives 1.0.
    ''' </summary>
    Private Sub ScaleAllEntites(ScaleFactor As Double, BasePoint As Point3d, btr As BlockTableRecord, oTrans As Transaction, DrawingSetting As Settings)
        Dim PortScale As Boolean = False
        PortScale = GetScaleFactor(btr, oTrans, ScaleFactor)
        If DrawingSetting.DrawingUnit = Settings.EnumUnitType.Imperial Then
            If PortScale = False Then
                If (maxBoundryExt(0) - minBoundryExt(0)) <= 10.0 And (maxBoundryExt(1) - minBoundryExt(1)) <= 10 Then
                    'convert it to feet
                    ScaleFactor = Math.Round(CDbl(1 / 25.4), 6)
                Else
                    ScaleFactor = 1.0
                End If
            End If
        End If
        ' Factors from 0.1 to 1.0 inclusive leave every entity unchanged.
        If ScaleFactor <= 1.0 And ScaleFactor >= 0.1 Then
            Exit Sub
        End If
        Dim ent As Entity
        Dim oPanelBtrEnum As BlockTableRecordEnumerator

        Dim ScalingMatrix As Matrix3d
        ' Scales about BasePoint by the reciprocal, rounded to one decimal for factors below 0.1;
        ' for example, 0.039370 gives 25.4 and 2 gives 0.5.
        ScalingMatrix = Matrix3d.Scaling(If(ScaleFactor > 1.0, 1.0 / ScaleFactor, Math.Round(1.0 / ScaleFactor, 1)), BasePoint)
        oPanelBtrEnum = btr.GetEnumerator()
        While oPanelBtrEnum.MoveNext()
            ent = CType(oTrans.GetObject(oPanelBtrEnum.Current, OpenMode.ForWrite), Entity)
            ent.TransformBy(ScalingMatrix)
            ent.DowngradeOpen()
        End While
    End Sub
    ''' <summary>
    ''' Scans DBText entities whose xdata mentions SOLENOID or FUNCTION and asks once, at the first
    ''' match. OK (DialogResult 1) erases that label and every later one, and the function returns
    ''' False; Cancel erases nothing and returns True. Only the first matching xdata value of each
    ''' text is checked.
    ''' </summary>
    Private Function IsSolExistsInSubsystem(btr As BlockTableRecord, oTrans As Transaction)
        Dim blnSolPresent As Boolean = False
        Dim iSolenoid As Integer = 0
        Dim iresult As Integer
        Dim blnNoAdd As Boolean = False
        Dim ent As Entity
        Dim oPanelBtrEnum As BlockTableRecordEnumerator = btr.GetEnumerator()
        While oPanelBtrEnum.MoveNext()
            ent = CType(oTrans.GetObject(oPanelBtrEnum.Current, OpenMode.ForRead), Entity)
            If TypeOf (ent) Is DBText Then
                Dim oDBTxt As DBText = CType(ent, DBText)
                Dim xdataRB As ResultBuffer = oDBTxt.XData()
                If xdataRB Is Nothing = False Then
                    Dim enumerator As ResultBufferEnumerator = xdataRB.GetEnumerator
                    While enumerator.MoveNext()
                        Dim val As TypedValue = CType(enumerator.Current, TypedValue)
                        If val.Value.ToString.ToUpperInvariant().Contains("SOLENOID") = True Or val.Value.ToString.ToUpperInvariant().Contains("FUNCTION") = True Then
                            If iSolenoid = 0 Then
                                iresult = MessageBox.Show(resManager.GetString("SolenoidCanOnlyBeAddedToAComponent") & vbNewLine & resManager.GetString("ClickOKToContinueTheCommandSolenoidIDWillNotBeAdded") & vbNewLine & resManager.GetString("ClickCancelToCancelTheCommand"), resManager.GetString("AddSymbol"), MessageBoxButtons.OKCancel, MessageBoxIcon.Warning)
                                iSolenoid = 1
                            End If
                            If iresult = 1 Or blnNoAdd Then
                                blnNoAdd = True
                                oDBTxt.UpgradeOpen()
                                oDBTxt.Erase()
                            Else
                                blnSolPresent = True
                            End If
                            Exit While
                        End If
                    End While
                End If
            End If
        End While
        Return blnSolPresent
    End Function

    ''' <summary>
    ''' Re-adds the recorded solenoid IDs and solenoid function labels to the new drawing at their
    ''' stored positions, using the new drawing's settings. The keys and values of one dictionary
    ''' enumerate in matching order, so index i pairs a key with its value; Exploded reverses the
    ''' order in which the labels are added.
    ''' </summary>
    Private Overloads Sub AddSolenoid(acTempDoc As Document, Optional ByRef Exploded As Boolean = False)
        GetBoundingBox(acTempDoc, False)
        Dim drawingSetting As Settings = CUtility.ReadData(acTempDoc)
        If SolDictionary.Count > 0 Then
            Dim PtList As List(Of Point3d) = New List(Of Point3d)(SolPositionDictionary.Values)
            Dim SoleniodKey As List(Of String) = New List(Of String)(SolDictionary.Keys)
            Dim SolVal As List(Of String) = New List(Of String)(SolDictionary.Values)
            If Exploded Then
                For i As Integer = SolDictionary.Count - 1 To 0 Step -1
                    AddNewSolenoidID(acTempDoc, SoleniodKey(i), True, SolPositionDictionary(SoleniodKey(i)), resManager, drawingSetting, False, True, SolVal(i))
                Next
            Else
                For i As Integer = 0 To SolDictionary.Count - 1
                    AddNewSolenoidID(acTempDoc, SoleniodKey(i), True, SolPositionDictionary(SoleniodKey(i)), resManager, drawingSetting, False, False, SolVal(i))
                Next
            End If
        End If
        If SolFuncDictionary.Count > 0 Then
            Dim ListPosition As List(Of Point3d) = New List(Of Point3d)(SolFuncPositionDictionary.Values)
            Dim SoleniodFuncKey As List(Of String) = New List(Of String)(SolFuncDictionary.Keys)
            If Exploded Then
                For i As Integer = SolFuncDictionary.Count - 1 To 0 Step -1
                    AddNewSolenoidFunction(acTempDoc, SoleniodFuncKey(i), True, SolFuncPositionDictionary(SoleniodFuncKey(i)), resManager, drawingSetting, True)
                Next
            Else
                For i As Integer = 0 To SolFuncDictionary.Count - 1
                    AddNewSolenoidFunction(acTempDoc, SoleniodFuncKey(i), True, SolFuncPositionDictionary(SoleniodFuncKey(i)), resManager, drawingSetting, False)
                Next
            End If
        End If
    End Sub

#End Region

End Class

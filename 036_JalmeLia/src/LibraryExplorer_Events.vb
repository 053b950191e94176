Imports Autodesk.AutoCAD.LayerManager
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports System.Windows.Forms
Imports System.Text
Imports Autodesk.AutoCAD.Geometry '9.0.5
Imports ObvaRia
Imports HyDrawCAD2024_Utility
Imports HyDrawCAD_CommonFunction
Imports CalvaTec
Imports HyDrawSystem
Imports TalvaBex
Imports HyDrawCAD_ObjectsManager

Partial Public Class LibraryExplorer
    Inherits UserControl

    ''' <summary>
    ''' Runs as the FindNInsertSymbol command. It inserts the symbol picked in the panel into the
    ''' active drawing from either the OEM temp library or the local HyDraw library. The insert can
    ''' be new or can replace the symbol held in ReplaceSymbolObjectId. It then loads model
    ''' properties, and finally updates the parts and hose lists once the transaction is closed.
    ''' </summary>
    <CommandMethod("FindNInsertSymbol")>
    Public Sub InsertSymbolSearch()

        ' Set whenever the insert is a replacement (an item ID to carry over, or
        ' IsReplaceIncludedInPartList = "False"), not only for hoses. Later it selects the old
        ' position, old-handle numbering, stack adjustment and the part-list update at the end.
        Dim HasReplacedWithHose = False
        Dim OldSymbolObjID As ObjectId = New ObjectId()
        ' Kept in the shared oSymbolProperty field, which UpdatePartListForReplace reuses after
        ' this method returns.
        oSymbolProperty = New SymbolProperty(oActiveDocument)
        ' Queried with a null ObjectId here; both library branches overwrite it from
        ' ReplaceSymbolObjectId after inserting.
        Dim IsOldSymbol_Hose As Boolean = oSymbolProperty.IsHose(OldSymbolObjID)
        Dim ExceptionMsg As String = String.Empty

        ' With no symbol chosen the command returns before the license check and before any
        ' transaction is started.
        If SelectedSymbolName = String.Empty Then Exit Sub
        '8.11.1.13 start 
        Dim CLicCheck As New HyDrawCAD2024_LicenseCheck.CLicenseCheck
        Dim bRet As Boolean = False
        Dim CmdName As String = ""
        ' A failed license check ends the command here, before a transaction is started, so
        ' nothing in the drawing changes.
        bRet = CLicCheck.CheckLicenseOnCommandRun(CmdName)
        If (bRet = False) Then
            CLicCheck = Nothing
            Return
        End If
        CLicCheck = Nothing
        '8.11.1.13 end
        Dim EplodeProcess As Boolean = False

        Dim oInsertSymbol As CInsertSymbol = New CInsertSymbol()

        ' A single transaction covers the insert, the erase of a replaced symbol, the property
        ' writes and the selection. Nothing is kept unless it reaches Commit. An Exit Sub inside
        ' the Try still runs Finally, which disposes the transaction without committing it.
        Dim ActiveDWGTrans As Transaction = oActiveDocument.Database.TransactionManager.StartTransaction()
        Dim SymbolObjId As ObjectId = New ObjectId()
        Try
            ' OEM symbols are first downloaded into TempLibraryPath; HyDraw symbols come from the
            ' local symbol library folders.
            If IsOEMInsertSymbol Then
                SymbolObjId = New ObjectId()
                Dim IsDWGUploaded As Boolean = False
                IsDWGUploaded = SaveDWGinTempLib(SelectedSymbolName)
                ' Both the download result and NoExceptionCheckForDWGDownload must be true to
                ' insert. If the download fails but the flag is still true, the missing-file
                ' message at the ElseIf is shown instead.
                If IsDWGUploaded And NoExceptionCheckForDWGDownload Then
                    ' SelectedSymbolName is split on backslashes: segment 0 is the data library, 3
                    ' the drawing name and 4 the component type. For example, "A\B\C\D\E" gives
                    ' "A", "D" and "E". A name with fewer than five segments throws here, and the
                    ' outer Catch aborts the transaction.
                    Dim ComponentType As String = SelectedSymbolName.Split("\"c)(4)
                    If ComponentType = "" Then
                        MsgBox(resManager.GetString("ComponentTypeIsNotSpecifiedForTheSelectedSymbol"), MsgBoxStyle.Exclamation, MsgCaption)
                        Exit Sub
                    End If
                    oInsertSymbol.DrawingFolderPath = TempLibraryPath
                    oInsertSymbol.DrawingName = SelectedSymbolName.Split("\"c)(3)
                    ' A non-empty TextSymbolReplace means the old symbol's item and assembly IDs
                    ' pass to the new one. Otherwise, a "False" include-in-part-list flag alone
                    ' also switches to replace mode, with a blank item ID.
                    If TextSymbolReplace <> String.Empty Then
                        oInsertSymbol.ItemID = TextSymbolReplace
                        oInsertSymbol.AssemblyID = AcceIDSymbolReplace
                        HasReplacedWithHose = True
                    Else
                        If IsReplaceIncludedInPartList = "False" Then
                            oInsertSymbol.ItemID = ""
                            HasReplacedWithHose = True
                        End If
                    End If
                    oInsertSymbol.DataLibrary = SelectedSymbolName.Split("\"c)(0)
                    oInsertSymbol.ComponentType = ComponentType
                    oInsertSymbol.SymbolType = OEMstrSymbolType
                    oInsertSymbol.AskInsertionPoint = AskForSymbolInsertionPoint
                    ' In replace mode the new symbol goes at the old symbol's stored position
                    ' rather than at SymbolInsertionPoint.
                    If HasReplacedWithHose Then
                        oInsertSymbol.InsertPointX = oldPosition.X
                        oInsertSymbol.InsertPointY = oldPosition.Y
                        oInsertSymbol.InsertPointZ = oldPosition.Z
                    Else
                        oInsertSymbol.InsertPointX = SymbolInsertionPoint.X
                        oInsertSymbol.InsertPointY = SymbolInsertionPoint.Y
                        oInsertSymbol.InsertPointZ = SymbolInsertionPoint.Z
                    End If
                    If HasReplacedWithHose Then
                        ' This overload receives the id of the symbol being replaced. On failure
                        ' the replace flag is cleared, so numbering, stack adjustment and the
                        ' part-list update at the end are skipped.
                        Dim IsInserted As Boolean = oInsertSymbol.InsertSymbol(SymbolObjId, ExceptionMsg, HasReplacedWithHose, ReplaceSymbolObjectId)
                        If IsInserted = False Then
                            HasReplacedWithHose = False
                        Else
                            oSymbolProperty.SetOEMName(SymbolObjId, SelectedLibraryName, True)
                        End If
                    Else
                        Dim LibraryMode = PublicModule.GetLibraryModeInEdit
                        ' An empty library mode or "SUBSYSTEM" inserts a normal block. Any other
                        ' mode inserts the symbol exploded and sets EplodeProcess, which skips all
                        ' of the property loading below.
                        If LibraryMode = "" Or LibraryMode.ToUpper.Equals("SUBSYSTEM") Then
                            If oInsertSymbol.InsertSymbol(SymbolObjId, ExceptionMsg, Settings.ESymbolSource.HydrawLibrary,
                                                       SelectedLibraryName) = False Then

                                MsgBox(ExceptionMsg, vbApplicationModal, Me.MsgCaption)
                            End If
                        Else
                            If oInsertSymbol.InsertExplodedSymbol(SymbolObjId, ExceptionMsg, True) = False Then
                                MsgBox(ExceptionMsg, vbApplicationModal, Me.MsgCaption)
                            End If
                            EplodeProcess = True
                            SetSymbolColorPerSetting()
                        End If
                    End If
                    ' Captured after the insert so UpdatePartListForReplace can map the old handle
                    ' onto the new one.
                    OldSymbolObjID = ReplaceSymbolObjectId
                    IsOldSymbol_Hose = oSymbolProperty.IsHose(OldSymbolObjID)
                ElseIf NoExceptionCheckForDWGDownload Then
                    MsgBox(resManager.GetString("DrawingFileNotExistOrUsingEvalVersion"), vbApplicationModal, MsgCaption)
                End If
            Else
                oUtility = New CUtility
                SymbolObjId = New ObjectId()
                ' Re-read so the command acts on whichever document is active when it runs.
                oActiveDocument = Core.Application.DocumentManager.MdiActiveDocument
                ' For a subsystem nothing is inserted in this branch, so SymbolObjId stays null.
                If IsSubSystem = False Then
                    Dim strFullSymPath As String = oUtility.GetFileName(SelectedSymbolName)
                    Dim ComponetGroup As String = String.Empty
                    Dim SymbolType As String = String.Empty
                    Dim LibraryName As String = String.Empty
                    Dim DatabaseName As String = String.Empty
                    Dim ComponentType As String = String.Empty
                    Dim SymbolPath = SelectedSymbolName.Split("\")
                    ' The manufacturer is counted from the end of the path: it is the fifth
                    ' segment from the right. For example, "R\L\M\x\y\z\V.dwg" has 7 segments and
                    ' gives index 2, "M".
                    Dim Manufacturer As String = SymbolPath(SymbolPath.Length - 5)
                    ' Fills LibraryName and DatabaseName, which are passed ByRef. DatabaseName is
                    ' then prefixed with SymbolLibraryPath by plain concatenation.
                    GetDatabaseNamebyLibraryName(Manufacturer, LibraryName, DatabaseName)
                    Dim SymbolFileName As String = oUtility.GetFileName(SelectedSymbolName)
                    ' sText(0) is the file name up to its first dot, so "Valve.dwg" looks up
                    ' details for "Valve".
                    Dim sText = SymbolFileName.Split(".")
                    DatabaseName = oUtility.SymbolLibraryPath + DatabaseName

                    Dim DrawingFolderPath As String = oUtility.SymbolLibraryPath + symbolLibPath
                    Dim objNodeData As CNodeData = New CNodeData

                    ' Fills the component group, symbol type and component type from the library
                    ' database. On failure the Exit Sub runs Finally, which disposes the
                    ' uncommitted transaction.
                    If objNodeData.GetSymbolDetailsByDrawingName(DatabaseName, sText(0), ComponetGroup, SymbolType, ComponentType, ExceptionMsg) = False Then
                        Exit Sub
                    End If
                    objNodeData = Nothing
                    ' Unlike the OEM branch, this branch only warns about an empty component type
                    ' and then goes on to insert.
                    If ComponentType = "" Then
                        MsgBox(resManager.GetString("ComponentTypeIsNotSpecifiedForTheSelectedSymbol"), MsgBoxStyle.Exclamation, MsgCaption)
                    End If
                    ' The folder path is built from the component group twice, for example
                    ' "<lib>\Valves\Valvesdwg" for the group "Valves".
                    Dim drawingpath As String = DrawingFolderPath + "\" + ComponetGroup + "\" + ComponetGroup + "dwg"
                    oInsertSymbol.DrawingFolderPath = drawingpath
                    oInsertSymbol.DrawingName = SymbolFileName
                    oInsertSymbol.ComponentType = ComponentType
                    oInsertSymbol.AskInsertionPoint = AskForSymbolInsertionPoint
                    oInsertSymbol.DataLibrary = LibraryName
                    oInsertSymbol.SymbolType = SymbolType


                    If TextSymbolReplace <> String.Empty Then
                        oInsertSymbol.ItemID = TextSymbolReplace
                        oInsertSymbol.AssemblyID = AcceIDSymbolReplace
                        HasReplacedWithHose = True
                    Else
                        If IsReplaceIncludedInPartList = "False" Then
                            oInsertSymbol.ItemID = ""
                            HasReplacedWithHose = True
                        End If
                    End If

                    If HasReplacedWithHose Then
                        oInsertSymbol.InsertPointX = oldPosition.X
                        oInsertSymbol.InsertPointY = oldPosition.Y
                        oInsertSymbol.InsertPointZ = oldPosition.Z
                    Else
                        oInsertSymbol.InsertPointX = SymbolInsertionPoint.X
                        oInsertSymbol.InsertPointY = SymbolInsertionPoint.Y
                        oInsertSymbol.InsertPointZ = SymbolInsertionPoint.Z
                    End If

                    ' A model code is passed only for local component data; online data leaves it
                    ' empty.
                    If IsLocalComponentData Then
                        oInsertSymbol.ModelCode = SelectedModelCode
                    Else
                        oInsertSymbol.ModelCode = String.Empty
                    End If
                    '9.0.5 start
                    DrawingSettings = HyDrawCAD2024_Utility.CUtility.ReadData(oActiveDocument)
                    '9.0.5 end
                    If HasReplacedWithHose Then
                        ' If the replacing insert fails, Exit Sub leaves before the old symbol is
                        ' erased, and the undisposed changes are dropped through Finally.
                        If oInsertSymbol.InsertSymbol(SymbolObjId, ExceptionMsg, HasReplacedWithHose,
                                                       ReplaceSymbolObjectId) = False Then
                            Exit Sub
                        End If
                        ' The old symbol and its balloons are erased by GetDWGOrientationForReplace
                        ' below, as in the OEM branch.
                        ' An empty or whitespace-only assembly ID leaves whatever the insert
                        ' assigned.
                        If AcceIDSymbolReplace.Trim <> "" Then
                            oSymbolProperty.UpadateAssemblyID(SymbolObjId, AcceIDSymbolReplace)
                        End If

                        '9.0.5 Start

                        If polyLineList.Count > 0 Then
                            ' The flag is set before ConnectionReCreation, which redraws the
                            ' connections stored in polyLineList to the new symbol.
                            oReplacedSymbol = True
                            ConnectionReCreation(ActiveDWGTrans, SymbolObjId)
                        End If

                        ' Unchecking replace-by-model means the next insert is a plain one unless
                        ' the user checks it again.
                        chkReplaceByModel.Checked = False
                        '9.0.5 End
                    Else
                        Dim LibraryMode = PublicModule.GetLibraryModeInEdit
                        If LibraryMode = "" Or LibraryMode.ToUpper.Equals("SUBSYSTEM") Then
                            ' Local component data and online data call the same overload,
                            ' differing only in the third argument.
                            If IsLocalComponentData Then
                                If oInsertSymbol.InsertSymbol(SymbolObjId, ExceptionMsg, False) = False Then
                                    If ExceptionMsg <> String.Empty Then
                                        MsgBox(ExceptionMsg, vbApplicationModal, Me.MsgCaption)
                                    End If
                                End If
                            Else
                                If oInsertSymbol.InsertSymbol(SymbolObjId, ExceptionMsg, True) = False Then
                                    If ExceptionMsg <> String.Empty Then
                                        MsgBox(ExceptionMsg, vbApplicationModal, Me.MsgCaption)
                                    End If
                                End If
                            End If


                        Else
                            ' The exploded insert sets EplodeProcess even when it fails, so the
                            ' property, selection and colour steps below are skipped in both
                            ' cases.
                            If oInsertSymbol.InsertExplodedSymbol(SymbolObjId, ExceptionMsg, True) = False Then
                                MsgBox(ExceptionMsg, vbApplicationModal, Me.MsgCaption)

                            End If
                            EplodeProcess = True
                            SetSymbolColorPerSetting()
                        End If
                    End If
                    OldSymbolObjID = ReplaceSymbolObjectId
                    IsOldSymbol_Hose = oSymbolProperty.IsHose(OldSymbolObjID)
                End If
            End If
            ' Only block inserts get properties, numbering, selection and colour; exploded inserts
            ' go straight to Commit.
            If EplodeProcess = False Then
                Dim SearchCriteria1 = New SearchCriteria()
                ' The search criteria are re-read from the XML file each time. If they differ from
                ' the cached SearchCriteriaSettings, the cache is replaced and the search controls
                ' are rebuilt.
                ReadSearchCriteriaXmlFile(SearchCriteria1)
                If CompareSearchCriteria(SearchCriteria1, SearchCriteriaSettings) = False Then
                    SearchCriteriaSettings = SearchCriteria1
                    ResetComponentControls()
                    UpdateDesignSearchCriteria()
                End If
                ' If the insert produced no object, SymbolObjId is null, this open throws, and the
                ' outer Catch aborts the whole transaction.
                Dim objectiddgv As Entity = CType(ActiveDWGTrans.GetObject(SymbolObjId, OpenMode.ForRead), Entity)
                Dim ocommand As CCommand = Nothing
                Try
                    ' Online data is downloaded with a status message shown. Local data only
                    ' checks that display properties are configured.
                    If IsLocalComponentData = False Then
                        ocommand = New CCommand()
                        ocommand.ShowStatusMessage(resManager.GetString("DownloadingModelProperties"))
                        Dim modelData As ModelData
                        Dim linkedData As LinkedData
                        Dim accessories As Accessories
                        Dim PropertyUnits As Dictionary(Of String, String) = Nothing
                        If IsOEMInsertSymbol Then
                            ' The OEM service returns a dictionary keyed by ModelData. Only its
                            ' first entry is used: Item1 is the linked documents and Item2 the
                            ' accessories. PropertyUnits comes back filled, for the unit
                            ' conversion below.
                            Dim modelInfo = hydrawOEMServices.GetModelPropertiesAndLinkedDocOEM(OEMLibList.GetOEMDatabaseName(OemManufacturerIndex), SelectedLibraryName, SelectedModelCode, DrawingSettings.DrawingUnit, PropertyUnits)
                            If modelInfo IsNot Nothing AndAlso modelInfo.Count > 0 Then
                                modelData = modelInfo.Keys(0)
                                linkedData = modelInfo.Values(0).Item1
                                accessories = modelInfo.Values(0).Item2
                            End If
                        Else
                            Dim oComponentData As HyDrawComponentDataService = New HyDrawComponentDataService()

                            ' HyDraw online properties are requested in decimal inches and
                            ' converted to the drawing unit below.
                            modelData = oComponentData.GetModelProperties(HyDrawLicenceSerialNo, SelectedModelCode, HyDrawSystem.Utilities.EnumUnitType.Imperial, IsUserOnlineData)
                            linkedData = oComponentData.GetLnkedDocs(HyDrawLicenceSerialNo, SelectedModelCode, IsUserOnlineData)
                            oComponentData = Nothing
                        End If
                        ' Without model data the symbol still gets its flip and rotation, and item
                        ' numbering runs only when display properties are missing.
                        If modelData IsNot Nothing Then
                            If IsOEMInsertSymbol Then
                                ' The OEM conversion also receives the per-property source units
                                ' returned by the service.
                                ChangePropValueToCurrentUnit(modelData, DrawingSettings.DrawingUnit, PropertyUnits)
                            ElseIf IsLocalComponentData = False Then
                                ChangePropValueToCurrentUnit(modelData, DrawingSettings.DrawingUnit)
                            End If
                            oSymbolProperty = New SymbolProperty(oActiveDocument)
                            ' The ModelData property set is read, filled from the downloaded
                            ' values, and then saved back under the same name, together with
                            ' accessories and linked documents.
                            Dim ModelDatap As HyDrawSystem.Properties = oSymbolProperty.ReadSymbolProperties(objectiddgv, "ModelData")
                            SetModelData(ModelDatap, modelData)
                            If accessories IsNot Nothing AndAlso accessories.Count > 0 Then
                                oSymbolProperty.SaveAccessories(objectiddgv, accessories)
                            End If
                            oSymbolProperty.SaveSymbolProperties(objectiddgv, ModelDatap, "ModelData")
                            oSymbolProperty.SavelinkedData(objectiddgv, linkedData)
                            Dim dataObject As Component = New Component()

                            ' The saved data is read back into a Component so that the symbol's
                            ' displayed attribute values reflect the new properties.
                            oSymbolProperty.ReadData(objectiddgv, dataObject)
                            oSymbolProperty.UpdateAllDisplayPropertyValue(dataObject, SymbolObjId)
                            ' The flip and rotation recorded by the insert are applied only after
                            ' the properties are written.
                            oInsertSymbol.CAD2021FlipRotate(oInsertSymbol.flipHorz, oInsertSymbol.flipVert, oInsertSymbol.angleR, ActiveDWGTrans, CType(objectiddgv, BlockReference), objectiddgv.ObjectId)
                            If HasReplacedWithHose = True Then
                                If DrawingSettings.AutomaticNumbering Then

                                    ' The replaced symbol's handle, as a decimal string, together
                                    ' with its item ID lets the new symbol take over the old
                                    ' numbering.
                                    HyDrawObjectsManager.AssignItemID(objectiddgv.ObjectId, TextSymbolReplace, ReplaceSymbolObjectId.Handle.Value.ToString)
                                End If
                            Else
                                If DrawingSettings.AutomaticNumbering Then
                                    HyDrawObjectsManager.AssignItemID(objectiddgv.ObjectId, "", "")
                                End If
                            End If
                            dataObject = Nothing
                        Else
                            oInsertSymbol.CAD2021FlipRotate(oInsertSymbol.flipHorz, oInsertSymbol.flipVert, oInsertSymbol.angleR, ActiveDWGTrans, CType(objectiddgv, BlockReference), objectiddgv.ObjectId)
                            If SearchCriteriaSettings Is Nothing Then
                                MsgBox(resManager.GetString("SearchCriteriaInHydrawOptionsIsBlank"), MsgBoxStyle.Exclamation, MsgCaption)
                                ' With no search criteria configured, the symbol still gets an
                                ' item number after the warning.
                                HyDrawObjectsManager.AssignItemID(objectiddgv.ObjectId, "", "")
                            Else
                                If SearchCriteriaSettings.DisplayProperty Is Nothing Then
                                    MsgBox(resManager.GetString("SearchCriteriaInHydrawOptionsIsBlank"), MsgBoxStyle.Exclamation, MsgCaption)
                                    HyDrawObjectsManager.AssignItemID(objectiddgv.ObjectId, "", "")
                                End If
                            End If
                        End If
                        ' Only reached on success; the Catch below hides the message on failure.
                        ocommand.HideStausMessage()
                        ocommand = Nothing
                    Else
                        If SearchCriteriaSettings Is Nothing Then
                            MsgBox(resManager.GetString("SearchCriteriaInHydrawOptionsIsBlank"), MsgBoxStyle.Exclamation, MsgCaption)
                            HyDrawObjectsManager.AssignItemID(objectiddgv.ObjectId, "", "")
                        Else
                            If SearchCriteriaSettings.DisplayProperty Is Nothing Then
                                MsgBox(resManager.GetString("SearchCriteriaInHydrawOptionsIsBlank"), MsgBoxStyle.Exclamation, MsgCaption)
                                HyDrawObjectsManager.AssignItemID(objectiddgv.ObjectId, "", "")
                            End If
                        End If
                    End If
                Catch
                    ' Any error while loading properties is swallowed after hiding the status
                    ' message. The inserted symbol is still committed, without its properties.
                    If ocommand IsNot Nothing Then
                        ocommand.HideStausMessage()
                        ocommand = Nothing
                    End If
                End Try
                ' Replace-only finishing steps run on the new symbol inside the same transaction.
                If HasReplacedWithHose Then
                    AdjustStackAfterRelaceSymbol(SymbolObjId, ActiveDWGTrans)
                    GetDWGOrientationForReplace(ActiveDWGTrans, SymbolObjId)
                    ' The "False" flag is copied onto the new symbol, then reset to "True" so the
                    ' next insert is not treated as a replacement.
                    If IsReplaceIncludedInPartList = "False" Then
                        oSymbolProperty.SetIncludeInPartList(SymbolObjId, IsReplaceIncludedInPartList)
                        IsReplaceIncludedInPartList = "True"
                    End If
                End If
                SelectSymbol(SymbolObjId, ActiveDWGTrans)
                SetSymbolColorPerSetting(SymbolObjId)
            End If
            ' The screen is updated only after a successful commit. The Catch aborts without
            ' showing any message.
            ActiveDWGTrans.Commit()
            oActiveDocument.Editor.UpdateScreen()
        Catch ex As System.Exception
            ActiveDWGTrans.Abort()
            HasReplacedWithHose = False
        Finally
            ActiveDWGTrans.Dispose()
            oInsertSymbol = Nothing
        End Try

        ' Runs after the transaction is disposed. It regenerates every entity crossing the new
        ' symbol's area so that nearby graphics redraw.
        Dim commandObj = New CCommand(oActiveDocument)
        Dim objSelset As ObjectIdCollection = commandObj.SelectPolygonCrossing(SymbolObjId)
        RegenEntity(objSelset)
        commandObj = Nothing
        ' Part-list tables are updated only for a successful replace, using the handles of the old
        ' and new symbols.
        If (HasReplacedWithHose) Then
            UpdatePartListForReplace(OldSymbolObjID, SymbolObjId, IsOldSymbol_Hose)
        End If

    End Sub
    Private Sub TxtPortName_MouseClick(sender As Object, e As MouseEventArgs) Handles TxtPortName.MouseClick
        ' Selects the whole port name on click, so typing replaces it.
        TxtPortName.SelectAll()
    End Sub

    ''' <summary>
    ''' Moves part-list rows from the old symbol's handle to the new one and refreshes the new
    ''' symbol's entry. The hose list changes only if the old symbol was a hose. It is remapped if
    ''' the new symbol is also a hose; otherwise rows for erased objects are cleared from it. It
    ''' relies on oSymbolProperty having been set by InsertSymbolSearch.
    ''' </summary>
    Private Sub UpdatePartListForReplace(OldSymbolObjID As ObjectId, SymbolObjId As ObjectId, IsOldSymbol_Hose As Boolean)

        ' "VESTHyDrawPartsList" names the parts-list table being remapped; the hose-list call
        ' below uses "VESTHyDrawHoseList".
        HyDrawObjectsManager.UpdatePartListTableForReplace(OldSymbolObjID.Handle.Value, SymbolObjId.Handle.Value, "VESTHyDrawPartsList")
        Dim objectIdCollection As New ObjectIdCollection()
        objectIdCollection.Add(SymbolObjId)
        HyDrawObjectsManager.UpdatePartListTableforActiveSystem(objectIdCollection, False)
        'if old symbol was hose then update hose list table
        If IsOldSymbol_Hose Then
            'check if new symbol is hose then update in hose list 
            If oSymbolProperty.IsHose(SymbolObjId) Then
                HyDrawObjectsManager.UpdatePartListTableForReplace(OldSymbolObjID.Handle.Value, SymbolObjId.Handle.Value, "VESTHyDrawHoseList")
                HyDrawObjectsManager.UpdateHoseListTableforActiveSystem(objectIdCollection, False)
            Else
                HyDrawObjectsManager.UpdateHoseListTableForErased()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Family and model-code search are exclusive: this clears the model-code check and re-runs the
    ''' search.
    ''' </summary>
    Private Sub toolStripMenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ModelFamilyToolStripMenu.Click

        ModelCodeToolStripMenu.Checked = False
        BtnSearch_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' The mirror of the family menu handler: it clears the family check and re-runs the search.
    ''' </summary>
    Private Sub toolStripMenuItem2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ModelCodeToolStripMenu.Click
        ModelFamilyToolStripMenu.Checked = False
        BtnSearch_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Drills into the selected base model, listing its model codes. Without a selected row it does
    ''' nothing.
    ''' </summary>
    Private Sub ToolStripMenuItem3_Click(sender As Object, e As EventArgs) Handles SearchCompModelCodeToolStripMenu.Click, BtnSearchModelCode.Click
        If DGVBaseModels.SelectedRows.Count < 1 Then Exit Sub
        LblHelp.Text = resManager.GetString("PopulatingModelList")

        ' A copy of the current results is kept in ModelFamilyTable before PopulateBaseModels
        ' replaces the list. The Back button, tagged "Model", is shown afterwards.
        ModelFamilyTable = BaseSearchDataTable.Copy()

        Dim objComponentData As New TalvaBex.ComponentData()
        ' PopulateBaseModels takes arrays, so the selected row's component type and manufacturer
        ' are wrapped in single-element arrays.
        Dim intComptype() = New Integer() {DGVBaseModels.SelectedRows(0).Cells("componenttypeid").Value}
        Dim strManufacturer() = New String() {DGVBaseModels.SelectedRows(0).Cells("Manufacturer").Value}
        Dim index = DGVBaseModels.SelectedRows(0).Index
        ' The first column of the selected row is taken as the model code.
        Dim modelcode As String = DGVBaseModels.SelectedRows(0).Cells(0).Value

        PopulateBaseModels("Model Code", modelcode, True, intComptype, objComponentData, strManufacturer, True)
        ' The row index is stored only if PopulateBaseModels left the help label showing
        ' InsertStatusMsg.
        If LblHelp.Text = InsertStatusMsg Then
            PanelSearchResult.Tag = index
        End If
        If objComponentData IsNot Nothing Then
            objComponentData.Dispose()
            objComponentData = Nothing
        End If
        BtnBack.Visible = True
        BtnBack.Tag = "Model"


    End Sub
    ''' <summary>
    ''' Tells the user that a property accepts a single value or a hyphen-separated range.
    ''' </summary>
    Private Sub TextParameter1_GotFocus(sender As Object, e As EventArgs) Handles TextParameterTest.GotFocus
        LblHelp.Text = resManager.GetString("EnterPropertyValueOrRangeSeperatedByHyphenEG101015")

    End Sub
    Private Sub TextParameter2_GotFocus(sender As Object, e As EventArgs)

        LblHelp.Text = resManager.GetString("EnterPropertyValueOrRangeSeperatedByHyphenEG101015")
    End Sub

    Private Sub TextParameter3_GotFocus(sender As Object, e As EventArgs)

        LblHelp.Text = resManager.GetString("EnterPropertyValueOrRangeSeperatedByHyphenEG101015")
    End Sub

    Private Sub TextParameter4_GotFocus(sender As Object, e As EventArgs)
        LblHelp.Text = resManager.GetString("EnterPropertyValueOrRangeSeperatedByHyphenEG101015")

    End Sub
    Private Sub TextParameter5_GotFocus(sender As Object, e As EventArgs)
        LblHelp.Text = resManager.GetString("EnterPropertyValueOrRangeSeperatedByHyphenEG101015")

    End Sub
    Private Sub TextModelCode_GotFocus(sender As Object, e As EventArgs) Handles TextModelCode.GotFocus
        ' Shows the model-code prompt in model-code mode, and a fixed English part-number prompt
        ' otherwise.
        If IsModelCodeSearch Then
            LblHelp.Text = resManager.GetString("EnterModelCode")
        Else
            LblHelp.Text = "Enter part Number."
        End If

    End Sub
    Private Sub TextModelCode_LostFocus(sender As Object, e As EventArgs) Handles TextModelCode.LostFocus
        ' Leaving any search field restores the general search prompt.
        LblHelp.Text = resManager.GetString("SpecifySearchCriteriaAndClickSearch")
    End Sub
    Private Sub CombCompType_GotFocus(sender As Object, e As EventArgs) Handles CombCompType.GotFocus
        LblHelp.Text = resManager.GetString("SelectComponentType")
    End Sub
    Private Sub CombCompType_LostFocus(sender As Object, e As EventArgs) Handles CombCompType.LostFocus
        LblHelp.Text = resManager.GetString("SpecifySearchCriteriaAndClickSearch")
    End Sub


    Private Sub CombManufacturer_GotFocus(sender As Object, e As EventArgs)
        LblHelp.Text = resManager.GetString("SelectManufacturer")

    End Sub
    Private Sub CombManufacturer_LostFocus(sender As Object, e As EventArgs)
        LblHelp.Text = resManager.GetString("SpecifySearchCriteriaAndClickSearch")
    End Sub

    Private Sub CombCompGroup_GotFocus(sender As Object, e As EventArgs) Handles CombCompGroup.GotFocus
        LblHelp.Text = resManager.GetString("SelectComponentGroup")
    End Sub
    Private Sub CombCompGroup_LostFocus(sender As Object, e As EventArgs) Handles CombCompGroup.LostFocus
        LblHelp.Text = resManager.GetString("SpecifySearchCriteriaAndClickSearch")
    End Sub

    Private Sub PictureBoxExpand_Click(sender As Object, e As EventArgs) Handles PictureBoxExpand.Click
        ChkClearData.Visible = True
        PanelConfigurePort.Visible = True
        butPortDataclear.Visible = True
        LblHelp.Text = InsertStatusMsg
        PictureBoxExpand.Visible = False
        PictureBoxCollapse.Visible = True
        SplitContainerPort.Panel2Collapsed = False
        SplitContainerPort.IsSplitterFixed = True
        ' The panel height taken for port settings depends on the display scaling: 160 when the
        ' scaling factor is above 1, 167 at exactly 1, and each value is DPI-adjusted. Below 1 the
        ' splitter distance is not changed.
        If GetScalingFactor() > 1 Then
            SplitContainerPort.SplitterDistance = SplitContainerPort.Height - CUtility.ChangeDimValueAccordingToDPI(160, Me)

        ElseIf GetScalingFactor() = 1 Then
            SplitContainerPort.SplitterDistance = SplitContainerPort.Height - CUtility.ChangeDimValueAccordingToDPI(167, Me)

        End If

    End Sub

    Private Sub PictureBoxCollapse_Click(sender As Object, e As EventArgs) Handles PictureBoxCollapse.Click
        ' Collapsing restores the splitter distance saved in splitContainerPortHeight and hides
        ' the port controls.
        SplitContainerPort.Panel2Collapsed = True
        SplitContainerPort.SplitterDistance = splitContainerPortHeight
        SplitContainerPort.IsSplitterFixed = True
        PanelConfigurePort.Visible = False
        butPortDataclear.Visible = False
        ChkClearData.Visible = False
        LblHelp.Text = InsertStatusMsg
        PictureBoxCollapse.Visible = False
        PictureBoxExpand.Visible = True
    End Sub

    Private Sub HyDrawPropManager_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' The key code is stored on KeyDown because KeyPress only receives the character; KeyPress
        ' then acts on KeyPressed.
        KeyPressed = e.KeyCode
    End Sub

    Private Sub HyDrawPropManager_KeyPress(sender As Object, e As KeyPressEventArgs) Handles Me.KeyPress
        If KeyPressed = Keys.Tab Then
            ' Tab moves focus to the next control, and is marked handled so it is not processed
            ' again.
            ProcessTabKey(True)
            e.Handled = True
        ElseIf KeyPressed = Keys.Enter Then
            If TabControl1.SelectedIndex = 2 Then
            End If

        End If
    End Sub

    Private Sub HyDrawPropManager_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        ' Ignored until the control is initialised. After that, a resize hides both port combo
        ' boxes and repaints.
        If Not isInitialize Then Exit Sub
        ComboPortSize.Visible = False
        ComboPortType.Visible = False
        Refresh()


    End Sub

    Private Sub LblParameter1_TextChanged(sender As Object, e As EventArgs) Handles LblParameterTest.TextChanged
        If Not isInitialize Then Exit Sub
        ' When the parameter label shows the localised "None", the value box is cleared and
        ' disabled; any other label enables and focuses an empty box.
        If LblParameterTest.Text = resManager.GetString("None") Then
            TextParameterTest.Text = String.Empty
            TextParameterTest.Enabled = False
            TextParameterTest.Text = String.Empty
        Else
            TextParameterTest.Enabled = True
            TextParameterTest.Focus()
            TextParameterTest.Text = String.Empty
        End If


    End Sub

    ''' <summary>
    ''' Finds the library with a case-insensitive name match, returns its database name and fills
    ''' the library name and database path ByRef. As a side effect it stores the library's symbol
    ''' path in the shared SubSystemLibPath. The first match wins. With no match, empty strings are
    ''' returned and SubSystemLibPath keeps its previous value.
    ''' </summary>
    Private Shared Function GetDatabaseNamebyLibraryNameSubSystem(ByVal LibraryName As String,
                                                      ByRef DataLibrary As String,
                     ByRef DatabasePath As String) As String
        Dim iLibCount As Short
        Dim nCount As Short

        Dim strDatabasename As String = String.Empty
        Dim strLibraryname As String = String.Empty
        Dim strDatabasepath As String = String.Empty

        nCount = oLibList.GetCount

        For iLibCount = 0 To nCount
            If UCase(LibraryName) = UCase(oLibList.GetLibraryName(iLibCount)) Then
                strDatabasename = oLibList.GetDataBaseName(iLibCount)
                strLibraryname = oLibList.GetLibraryName(iLibCount)
                strDatabasepath = oLibList.GetDataBasePath(iLibCount)
                SubSystemLibPath = oLibList.GetSymbolLibraryPath(iLibCount)
                Exit For
            End If
        Next

        GetDatabaseNamebyLibraryNameSubSystem = strDatabasename


        DataLibrary = strLibraryname
        DatabasePath = strDatabasepath

        ' Clears any error left on the legacy Err object so that later Err.Number checks do not
        ' see it.
        If Err.Number <> 0 Then
            Err.Clear()
        End If
    End Function


End Class

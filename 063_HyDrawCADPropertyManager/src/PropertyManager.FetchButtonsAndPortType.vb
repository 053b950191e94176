Imports System.IO
Imports HyDrawCAD_CommonFunctions.CommonFunctions
Imports HyDrawCAD_ObjectsManager
Imports HyDrawCAD_ObjectsManager.HyDrawObjectsManager
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports HyDrawControls.HyDrawSystemControls
Imports ObvaRia
Imports HyDrawCAD_Connections
Imports HyDrawSystem
Imports HyDrawSystem.SystemSettings
Imports HyDrawSystem.HydraulicCalculations
Imports TalvaBex
Imports HyDrawCAD2024_Utility
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Windows
Namespace Global.HyDrawCAD_PropertyManager

Partial Public Class PropertyManager
    Inherits System.Windows.Forms.UserControl

#Region "Form Events"

    ''' <summary>
    ''' Lets the user pick library accessories for the object shown in the system grid, gives each
    ''' new accessory an item ID within the existing collection, saves the collection and refreshes
    ''' the grid.
    ''' </summary>
    Private Sub HyDrawPropertyGridSystem_SystemAccessoryFetchButtonClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _
    HyDrawPropertyGridSystem.SystemAccessoryFetchButtonClick
        Dim SelectedSystemAccessory As Object = HyDrawPropertyGridSystem.SelectedObject
        Dim SelectAccessoryStatus As Boolean
        If SelectedSystemAccessory IsNot Nothing Then
            ' Both branches end in a fresh read, so drawing unit and application settings always
            ' come from the current document at the moment of the click.
            If objsettingsutilty Is Nothing Then
                objsettingsutilty = CUtility.ReadData(oDocument)
            Else
                objsettingsutilty = Nothing
                objsettingsutilty = CUtility.ReadData(oDocument)
            End If
            FAccessory.SetResourceManager(resManager)
            Dim fAccessoryForm As New FAccessory
            Dim OutAddedAccessories As Accessories
            OutAddedAccessories = New Accessories
            ' Only a drawing entity can carry an OEM name; for an OEM symbol that name is passed
            ' to the dialog as the last argument, while every other object leaves the fifth
            ' argument at its default.
            If TypeOf SelectedSystemAccessory Is Entity Then
                If oSymbolProperty.IsOEMSymbol(SelectedSystemAccessory) Then
                    Dim OEMName As String = oSymbolProperty.GetOEMName(SelectedSystemAccessory)
                    SelectAccessoryStatus = fAccessoryForm.SelectComponent(SelectedSystemAccessory.Accessories, "", objsettingsutilty.Application, objsettingsutilty.DrawingUnit, OutAddedAccessories, OEMName)
                Else
                    SelectAccessoryStatus = fAccessoryForm.SelectComponent(SelectedSystemAccessory.Accessories, , objsettingsutilty.Application, objsettingsutilty.DrawingUnit, OutAddedAccessories)
                End If

            Else
                SelectAccessoryStatus = fAccessoryForm.SelectComponent(SelectedSystemAccessory.Accessories, , objsettingsutilty.Application, objsettingsutilty.DrawingUnit, OutAddedAccessories)
            End If
            ' New accessories arrive in OutAddedAccessories; each is given an ID against
            ' SelectedSystemAccessory.Accessories before the whole collection is saved.
            If SelectAccessoryStatus Then
                Dim oaccessory As Accessory
                For Each oaccessory In OutAddedAccessories
                    AssignItemIDToSystemAccessory(oaccessory, SelectedSystemAccessory.Accessories)
                Next
                oSymbolProperty.SaveSystemAccessory(SelectedSystemAccessory.Accessories)
                ' Assigning the same object again makes the grid redraw and show the added rows.
                HyDrawPropertyGridSystem.SelectedObject = SelectedSystemAccessory
            End If
            fAccessoryForm = Nothing
        End If
    End Sub
    ''' <summary>
    ''' Adds one newly defined accessory, which is not taken from the library, to the selected
    ''' object's accessories.
    ''' </summary>
    Private Sub HyDrawPropertyGridSystem_SystemAccessoryNewFetchButtonClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _
    HyDrawPropertyGridSystem.SystemAccessoryNewFetchButtonClick
        Dim SelectedSystemAccessory As Object = HyDrawPropertyGridSystem.SelectedObject

        Dim SelectAccessoryStatus As Boolean
        If SelectedSystemAccessory IsNot Nothing Then
            ' Settings are read only when none are loaded yet, so a value cached by an earlier
            ' handler is reused here.
            If objsettingsutilty Is Nothing Then
                objsettingsutilty = CUtility.ReadData(oDocument)
            End If
            SelectNewAccessory.SetResourceManager(resManager)
            Dim fSelectAccessory As New SelectNewAccessory

            SelectAccessoryStatus = fSelectAccessory.SelectAccessory(SelectedSystemAccessory.Accessories, objsettingsutilty.Application)

            If SelectAccessoryStatus Then
                Dim Accessory As HyDrawSystem.Accessory = fSelectAccessory.GetAddedAccessory
                ' IDs are assigned across the whole collection here, not to the single added
                ' accessory, and the description is then set to the component type before the
                ' save.
                AssignSystemAccessoryID(SelectedSystemAccessory.Accessories)
                Accessory.ModelData("Description").Value = Accessory.ComponentType
                oSymbolProperty.SaveSystemAccessory(SelectedSystemAccessory.Accessories)
                HyDrawPropertyGridSystem.SelectedObject = SelectedSystemAccessory
            End If
        End If
    End Sub

    ''' <summary>
    ''' Copies the accessory chosen in the system grid into the shared component library once the
    ''' user confirms.
    ''' </summary>
    Private Sub HyDrawPropertyGridSystem_SystemAccessorySaveButtonClick(ByVal sender As System.Object, ByVal e As System.EventArgs, ByVal SelectedItem As Object) Handles _
    HyDrawPropertyGridSystem.SystemAccessorySaveButtonClick
        If objcutility Is Nothing Then
            objcutility = New CUtility
        End If
        If objsettingsutilty Is Nothing Then
            objsettingsutilty = CUtility.ReadData(oDocument)
        End If
        ' The permission check runs before the confirmation prompt, so a user without write access
        ' is never asked and nothing is written.
        If objcutility.CheckDataWritePermission() = False Then
            Exit Sub
        End If
        ' Only an Accessory can be saved; any other selected item makes the handler do nothing.
        If TypeOf SelectedItem Is Accessory Then
            If MsgBox(resManager.GetString("DataWillBeSavedToTheHyDrawLibraryClickOKToContinue"), MsgBoxStyle.OkCancel, Caption) = MsgBoxResult.Ok Then
                ocomponentdata = New ComponentData
                ocomponentdata.SaveAccessory(SelectedItem, SelectedItem.Application, objsettingsutilty.DrawingUnit)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Tab 0 holds the symbol grid and is refilled from the current drawing selection; every other
    ''' tab index shows the system object.
    ''' </summary>
    Private Sub TabControl1_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _
    TabControl1.SelectedIndexChanged
        If TabControl1.SelectedIndex = 0 Then
            PopulateSelectionList(True)
        Else
            HyDrawPropertyGridSystem.SelectedObject = oHydrwSystem
        End If
    End Sub

    ''' <summary>
    ''' Links a chosen CAD file to the symbol in the grid, writes the link data to its entity and
    ''' rebuilds that symbol's entry in the system.
    ''' </summary>
    Private Sub HyDrawPropertyGrid_CADFilesFetchButtonClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _
    HyDrawPropertyGrid.CADFilesFetchButtonClick
        Dim SelectedSymbol As Object = HyDrawPropertyGrid.SelectedObject
        If SelectedSymbol IsNot Nothing Then
            ' The lock covers the whole update, because SavelinkedData writes to the entity and
            ' the system item is rebuilt from it.
            Using Docloc As DocumentLock = oDocument.LockDocument(DocumentLockMode.ProtectedAutoWrite, "FetchLinkedData", "FetchLinkedData", False)
                ' ShapeID holds the entity handle as text; the entity found from it is the target
                ' of the save and the key for the system item.
                Dim sID As String = SelectedSymbol.Symbol.ShapeID
                Dim oEntity As Entity = GetEntityFromHandle(sID)
                fLinkCADFile.SetResourceManager(resManager)
                Dim fLinkFile As New fLinkCADFile()
                If fLinkFile.ShowDialog() = Windows.Forms.DialogResult.OK Then
                    Dim selectedItem As LinkedDocument = fLinkFile.SelectedCADFile
                    Dim existingLinkedData As LinkedDocuments = SelectedSymbol.LinkedData.LinkedGeometries
                    If existingLinkedData Is Nothing Then
                        existingLinkedData = New LinkedDocuments
                    End If
                    ' A dialog that returns OK with no file adds nothing, but the existing links
                    ' are still saved below.
                    If selectedItem IsNot Nothing Then
                        existingLinkedData.Add(selectedItem)
                        SelectedSymbol.LinkedData.LinkedGeometries = existingLinkedData
                    End If
                End If
                ' This runs even when the dialog was cancelled, and then writes back the link data
                ' the symbol already had.
                oSymbolProperty.SavelinkedData(oEntity, SelectedSymbol.LinkedData)
                HyDrawPropertyGrid.SelectedObject = SelectedSymbol
                ' The cached system item is removed by the entity handle and read again from the
                ' entity, so the system holds the newly saved links.
                oHydrwSystem.RemoveItembyID(oEntity.Handle.Value)
                ReadSymbolProperties(oEntity)
            End Using
        End If
    End Sub

    ''' <summary>
    ''' Links a library document to the symbol in the grid by name and then updates the active
    ''' system from the entity.
    ''' </summary>
    Private Sub HyDrawPropertyGrid_DocumentFetchButtonClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _
    HyDrawPropertyGrid.DocumentFetchButtonClick
        Dim SelectedSymbol As Object = HyDrawPropertyGrid.SelectedObject
        If SelectedSymbol IsNot Nothing Then
            Using Docloc As DocumentLock = oDocument.LockDocument(DocumentLockMode.ProtectedAutoWrite, "FetchLinkedData", "FetchLinkedData", False)
                Dim sID As String = SelectedSymbol.Symbol.ShapeID
                Dim oEntity As Entity = GetEntityFromHandle(sID)
                FLinkDocument.SetResourceManager(resManager)
                Dim fLinkFile As New FLinkDocument()
                If fLinkFile.ShowDialog() = Windows.Forms.DialogResult.OK Then
                    Dim DocumentName As String = fLinkFile.SelectedFileName
                    ' A blank name leaves the link list unchanged, yet the save and the system
                    ' update below still run.
                    If DocumentName.Trim <> String.Empty Then
                        Dim existingLinkedData As LinkedDocuments = SelectedSymbol.LinkedData.LinkedDocuments
                        If existingLinkedData Is Nothing Then
                            existingLinkedData = New LinkedDocuments
                        End If

                        ocomponentdata = New ComponentData
                        ' The name is looked up in the component library and only the first
                        ' matching row becomes a linked document; no rows means nothing is added.
                        Dim dtTable As DataTable = ocomponentdata.GetDocuments(String.Empty, DocumentName)
                        If dtTable IsNot Nothing Then
                            If dtTable.Rows.Count > 0 Then
                                existingLinkedData.Add(PopulateLinkedDoc(dtTable.Rows(0)))
                            End If
                        End If
                        SelectedSymbol.LinkedData.LinkedDocuments = existingLinkedData
                    End If
                End If
                oSymbolProperty.SavelinkedData(oEntity, SelectedSymbol.LinkedData)
                HyDrawPropertyGrid.SelectedObject = SelectedSymbol
                ' Unlike the CAD file handler, which removes and re-reads the item, this refreshes
                ' the active system through UpdateActiveHyDrawSystem using the entity's ObjectId.
                UpdateActiveHyDrawSystem(oEntity.ObjectId, oSymbolProperty, oConnectionProperty)
            End Using

        End If
    End Sub
    ''' <summary>
    ''' Opens the picker that matches the property's internal name and writes the choice back into
    ''' the PropertySpec that was passed by reference.
    ''' </summary>
    Private Sub SelectFromList(ByRef PropertyChanged As HyDrawSystem.PropertySpec)
        ' Declared as Object so ShowDialog and SelectedItem are bound late, whichever of the three
        ' dialogs is created.
        Dim fComponent As Object
        If PropertyChanged.InternalName = "CavityName" Then
            SelectCavity.SetResourceManager(resManager)
            fComponent = New SelectCavity
        ElseIf PropertyChanged.InternalName = "Manufacturer" Then
            SelectManufacturer.SetResourceManager(resManager)
            fComponent = New SelectManufacturer
        Else
            SelectFromMasterList.SetResourceManager(resManager)
            ' Any property other than cavity or manufacturer uses the generic master list,
            ' filtered by the internal name.
            fComponent = New SelectFromMasterList(PropertyChanged.InternalName)
        End If

        If fComponent.ShowDialog = Windows.Forms.DialogResult.OK Then
            Dim selectedItem As String = PropertyChanged.Value
            ' If SelectedItem cannot be converted to a string the exception is swallowed and the
            ' property keeps its old value.
            Try
                selectedItem = CStr(fComponent.SelectedItem)

            Catch ex As System.Exception

            End Try

            PropertyChanged.Value = selectedItem
        End If
    End Sub

    ''' <summary>
    ''' Keeps the system grid in step when the active system changes, but only while the system tab
    ''' (index 1) is showing.
    ''' </summary>
    Private Sub ActiveHyDrawSystemUpdated(ByVal sender As Object, ByVal eDocument As Document)
        If TabControl1.SelectedIndex = 1 Then
            ' Systems are kept per document window, so the window handle picks this drawing's
            ' system.
            oHydrwSystem = HyDrawObjectsManager.HyDSystemCol.Item(oDocument.Window.Handle)
            HyDrawPropertyGridSystem.SelectedObject = oHydrwSystem
        End If
    End Sub

    ''' <summary>
    ''' After a block-edit command or EDITSYMBOL, the panel uses the active system (the edited
    ''' subsystem), falling back to the document's system only when there is none and no reference
    ''' edit is open; after a command ending in CLOSE the document's system comes back unless
    ''' reference editing is still on.
    ''' </summary>
    Private Sub BlockEditingCommandEnded(ByVal sender As Object, ByVal e As CommandEventArgs)

        If e.GlobalCommandName.EndsWith("EDIT") Or e.GlobalCommandName.ToUpperInvariant = "EDITSYMBOL" Then
            oHydrwSystem = ActiveHydrawSystem
            If oHydrwSystem Is Nothing Then
                If oSymbolProperty.IsRefEditMode(oDocument) = False Then
                    oHydrwSystem = HyDSystemCol.Item(oDocument.Window.Handle)
                End If
            End If

        ElseIf e.GlobalCommandName.EndsWith("CLOSE") Then
            If oSymbolProperty.IsRefEditMode(oDocument) = False Then
                oHydrwSystem = HyDSystemCol.Item(oDocument.Window.Handle)
            End If
        End If
        ' The grid is reassigned after every command that reaches here, even when oHydrwSystem did
        ' not change.
        HyDrawPropertyGridSystem.SelectedObject = oHydrwSystem
    End Sub
    ''' <summary>
    ''' Finds the block reference whose block is being edited in place, through the document's
    ''' current long transaction.
    ''' </summary>
    Private Function GetSubSystemObjId() As ObjectId
        Dim SubSystemId As ObjectId = Application.LongTransactionManager.CurrentLongTransactionFor(oDocument)
        Dim BlockID As ObjectId
        Using Docloc As DocumentLock = oDocument.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
            Using oTransaction As Transaction = oDocument.Database.TransactionManager.StartTransaction
                Try
                    ' Without a long transaction, or if any step throws, BlockID stays at its
                    ' default and that value is returned.
                    If SubSystemId <> ObjectId.Null Then
                        Dim oLongtransaction As LongTransaction = SubSystemId.GetObject(OpenMode.ForWrite)
                        Dim OriginBlockID As ObjectId = oLongtransaction.OriginBlock
                        Dim orignBlock As BlockTableRecord = OriginBlockID.GetObject(OpenMode.ForRead)
                        Dim IDs As ObjectIdCollection = orignBlock.GetBlockReferenceIds(True, False)
                        ' The first reference returned for the origin block is taken, so when one
                        ' block has several references the choice depends on the order
                        ' GetBlockReferenceIds returns them in.
                        BlockID = IDs.Item(0)
                    End If
                    oTransaction.Commit()
                Catch es As System.Exception
                    oTransaction.Abort()
                End Try
            End Using
        End Using
        Return BlockID
    End Function
    ''' <summary>
    ''' Toggles every selected port between its open and plugged symbol, then reselects the
    ''' replacement symbols in the drawing and in the grid.
    ''' </summary>
    Private Sub HyDrawPropertyGrid_PluggedPort(ByVal checkedstatus As Boolean) Handles HyDrawPropertyGrid.PluggedPortClick
        Dim NewPortId As ObjectId = Nothing
        ' Starts with two slots and is resized to the selection count when more than one object is
        ' selected.
        Dim newobjects(1) As Object
        Dim NewPortIDcollection As New ObjectIdCollection
        Dim SelectedComp As Object = HyDrawPropertyGrid.SelectedObject
        If SelectedComp IsNot Nothing Then
            Using oDocLock As DocumentLock = oDocument.LockDocument(DocumentLockMode.ProtectedAutoWrite, "EditProperty", "EditProperty", False)
                Dim OldSymbolID As ObjectId = Nothing
                If HyDrawPropertyGrid.SelectedObjects IsNot Nothing Then
                    If objsettingsutilty Is Nothing Then
                        objsettingsutilty = CUtility.ReadData(oDocument)
                    End If

                    If HyDrawPropertyGrid.SelectedObjects IsNot Nothing Then
                        If HyDrawPropertyGrid.SelectedObjects.Count > 1 Then
                            ' Multiple selection: each port is replaced in turn and its grid item
                            ' is taken from the system by the new entity's handle, because the old
                            ' entity no longer stands for the port.
                            ReDim Preserve newobjects(HyDrawPropertyGrid.SelectedObjects.Count - 1)
                            Dim i As Integer
                            For i = 0 To HyDrawPropertyGrid.SelectedObjects.Count - 1
                                NewPortId = Nothing
                                SelectedComp = HyDrawPropertyGrid.SelectedObjects(i)
                                ChangePortType(SelectedComp, checkedstatus, NewPortId)
                                If NewPortId.IsNull = False Then
                                    NewPortIDcollection.Add(NewPortId)
                                    newobjects(i) = oHydrwSystem.GetItembyID(NewPortId.Handle.Value)
                                Else
                                    newobjects(i) = SelectedComp
                                End If
                            Next
                            ' The drawing selection is set to all new port IDs together so the
                            ' editor and the grid show the same objects.
                            SelectSymbols(NewPortIDcollection)
                            HyDrawPropertyGrid.SelectedObjects = newobjects
                        Else
                            SelectedComp = HyDrawPropertyGrid.SelectedObject
                            ChangePortType(SelectedComp, checkedstatus, NewPortId)
                            HyDrawPropertyGrid.SelectedObject = SelectedComp
                            ' For a single port, SelectSymbol selects the new entity and
                            ' repopulates the grid from it, replacing the object assigned just
                            ' before.
                            SelectSymbol(NewPortId)
                        End If
                    Else
                        SelectedComp = HyDrawPropertyGrid.SelectedObject
                        ChangePortType(SelectedComp, checkedstatus, NewPortId)
                        SelectSymbol(NewPortId)
                    End If
                Else
                    SelectedComp = HyDrawPropertyGrid.SelectedObject
                    ChangePortType(SelectedComp, checkedstatus, NewPortId)
                    SelectSymbol(NewPortId)
                End If

            End Using
            ' Called after the lock is released, once every replacement has been made.
            oDocument.Editor.UpdateScreen()
        End If
    End Sub
    ''' <summary>
    ''' A null ID, which is what a port that was not replaced leaves behind, is skipped, so nothing
    ''' is selected and the grid keeps its current object.
    ''' </summary>
    Private Sub SelectSymbol(ByVal SymbolID As ObjectId)
        If SymbolID.IsNull = False Then
            Dim id(0) As ObjectId
            id(0) = SymbolID
            oDocument.Editor.SetImpliedSelection(id)
            oDocument.Editor.UpdateScreen()
            PopulateSymbolProperty(SymbolID, True)
        End If
    End Sub
    Private Sub SelectSymbols(ByVal SymbolIDs As ObjectIdCollection)
        Dim id() As ObjectId
        If SymbolIDs IsNot Nothing Then
            ' An empty collection gives a zero-length array, so the implied selection is cleared.
            ReDim Preserve id(SymbolIDs.Count - 1)
            SymbolIDs.CopyTo(id, 0)
            oDocument.Editor.SetImpliedSelection(id)
            oDocument.Editor.UpdateScreen()
        End If
    End Sub
    ''' <summary>
    ''' Works out which library drawing holds the opposite state of a port symbol and hands that
    ''' path to RelacePort, which returns the new entity's ID through NewPortID; objects that are
    ''' not ports are left alone.
    ''' </summary>
    Private Sub ChangePortType(ByVal SelectedComp As Object, ByVal checkedstatus As String, ByRef NewPortID As ObjectId)
        If SelectedComp IsNot Nothing Then
            If TypeOf SelectedComp Is HyDrawSystem.Port Then
                Dim SymbolName As String = String.Empty
                Dim NewSymbolPath As String = String.Empty
                If objcutility Is Nothing Then
                    objcutility = New CUtility
                End If
                Dim RelativeLibraryPath As String = "\Miscellaneous Symbols\dwg\"
                Dim customSymbollibraryPath As String = "\Miscellaneous Symbols\custom\dwg\"
                Dim oldSymbolID As ObjectId
                Dim OEMAttached As Boolean = False
                ' The name is upper-cased, so all the comparisons below ignore case.
                SymbolName = SelectedComp.internalproperties.item("SymbolName").value.ToUpperInvariant
                Dim SymbolLibraryPath As String = objcutility.SymbolLibraryPath
                ' checkedstatus comes in as a String, so CBool turns "True" or "False" into the
                ' direction: true moves to the plugged symbol, false moves back to the open one.
                If CBool(checkedstatus) Then
                    ' The five built-in shapes keep plugged variants with a trailing "1", for
                    ' example 00148CIRCLE becomes SymbolLibraryPath plus \Miscellaneous
                    ' Symbols\dwg\00148CIRCLE1.dwg.
                    If SymbolName.Equals("00148CIRCLE") Or SymbolName.Equals("00148D LINE") Or SymbolName.Equals("00148ELIPSE") Or SymbolName.Equals("00148RECTANGLE") Or SymbolName.Equals("00148SQUARE") Then
                        NewSymbolPath = SymbolLibraryPath & RelativeLibraryPath & SymbolName & "1" & ".dwg"
                    ElseIf SymbolName.ToUpperInvariant.Contains("OPEN") Then
                        ' Only the text from the last underscore onward is changed, for example a
                        ' name ending in _OPEN gives _PLUGGED; the custom folder is then searched
                        ' for the first file whose upper-cased path contains that suffix.
                        Dim LastIndex As Integer = SymbolName.LastIndexOf("_")
                        Dim suffix As String = ""
                        suffix = SymbolName.Substring(LastIndex)
                        suffix = suffix.Replace("OPEN", "PLUGGED")
                        ' Directory.GetFiles does not promise any order, so when several files
                        ' share the suffix, the one found first wins.
                        Dim Files As String() = Directory.GetFiles(SymbolLibraryPath & customSymbollibraryPath)
                        For Each fileName As String In Files
                            If fileName.ToUpperInvariant.Contains(suffix) Then
                                NewSymbolPath = fileName
                                Exit For
                            End If
                        Next
                    End If
                Else
                    If SymbolName.Equals("00148CIRCLE1") Or SymbolName.Equals("00148D LINE1") Or SymbolName.Equals("00148ELIPSE1") Or SymbolName.Equals("00148RECTANGLE1") Or SymbolName.Equals("00148SQUARE1") Then
                        ' Removing the final character reverses the plugged naming, for example
                        ' 00148SQUARE1 becomes 00148SQUARE and then \Miscellaneous
                        ' Symbols\dwg\00148SQUARE.dwg.
                        SymbolName = SymbolName.Remove(SymbolName.Length - 1)
                        NewSymbolPath = SymbolLibraryPath & RelativeLibraryPath & SymbolName & ".dwg"
                    ElseIf SymbolName.ToUpperInvariant.Contains("PLUGGED") Then
                        Dim LastIndex As Integer = SymbolName.LastIndexOf("_")
                        Dim suffix As String = ""
                        suffix = SymbolName.Substring(LastIndex)
                        suffix = suffix.Replace("PLUGGED", "OPEN")
                        Dim Files As String() = Directory.GetFiles(SymbolLibraryPath & customSymbollibraryPath)
                        For Each fileName As String In Files
                            If fileName.ToUpperInvariant.Contains(suffix) Then
                                NewSymbolPath = fileName
                                Exit For
                            End If
                        Next
                    End If
                End If
                ' When no rule or no file matches, NewSymbolPath is still empty and is passed on
                ' in that state.
                RelacePort(SelectedComp, NewSymbolPath, objcutility, NewPortID)

            End If
        End If
    End Sub

#End Region

End Class
End Namespace

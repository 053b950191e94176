Imports System.Text
Imports Autodesk.AutoCAD.BoundaryRepresentation
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.Windows
Imports ObvaRia
Imports HyDrawCAD2024_Utility
Imports HyDrawSystem
Imports HyDrawCAD_Connections
Imports TalvaBex
Imports HyDrawCAD_CommonFunction
Imports VestLocalization
Imports System.Collections.ObjectModel
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Geometry
Imports HyDrawSystem.Accessory
Imports System.Linq
Namespace Global.HyDrawCAD_PropertyManager

Partial Public Class PropertyManager
    Inherits UserControl

#Region "Declaration"

#End Region


#Region "PropertyGrid"

    ''' <summary>
    ''' Deletes the accessory chosen in the grid, but only after a Yes answer and only when the
    ''' selected item is an Accessory. The list is saved first and then read back from the entity,
    ''' so the grid and the ID labels show what was stored.
    ''' </summary>
    Private Sub HyDrawPropertyGrid_AccessoryDeleteButtonClick(ByVal sender As Object, ByVal e As EventArgs, ByVal SelectedItem As Object) Handles HyDrawPropertyGrid.AccessoryDeleteButtonClick

        If MsgBox(resManager.GetString("AreYouSureYouWantToDeleteTheAccessory"), MsgBoxStyle.YesNo, Caption) <> MsgBoxResult.Yes Then Exit Sub

        ' The ProtectedAutoWrite lock covers every drawing write below and is released when the
        ' Using block ends.
        Using oDocument.LockDocument(DocumentLockMode.ProtectedAutoWrite, "DeleteAccessory", "DeleteAccessory", False)
            If TypeOf (SelectedItem) Is HyDrawSystem.Accessory Then
                Dim SelectedComponent As Object
                ' The component is held as a late-bound Object, so Accessories, Symbol and the
                ' other members are resolved at run time.
                SelectedComponent = HyDrawPropertyGrid.SelectedObject
                Dim lAccessoriesCount As Integer = SelectedComponent.Accessories.count
                SelectedComponent.Accessories.RemoveItem(SelectedItem) '//remove from accessories collection
                Dim shapeid As String = SelectedComponent.Symbol.ShapeID
                Dim oEntity As Entity = GetEntityFromHandle(shapeid)
                ' The NameID is kept for the parts-list update after the list has been rebuilt.
                Dim AccNameID As String = SelectedItem.NameID


                'write accessories to symbol's xdata
                If oSymbolProperty.IsEnvelope(oEntity) Then

                    oSymbolProperty.SaveEnvelopeAccessories(oEntity, SelectedComponent.Accessories)

                    ' Envelope cleanup also receives the removed accessory's NameID, while the
                    ' plain branch receives only the remaining count.
                    oSymbolProperty.DeleteUnusedEnvelopeAccessoryIDAndBalloon(oEntity.Id, SelectedComponent.Accessories.count, SelectedItem.NameID)
                Else
                    oSymbolProperty.SaveAccessories(oEntity, SelectedComponent.Accessories)

                    oSymbolProperty.DeleteUnusedAccessoryIDAndBalloon(oEntity.Id, SelectedComponent.Accessories.count)

                End If


                '//update accessories in propertygrid

                '//populate to propertygrid
                '//create separate coll to avoid appending
                SelectedComponent.Accessories.removeall()
                ' The list is read back from the entity instead of reusing the in-memory one, so
                ' the grid gets what was saved.
                Dim oAccessories As Accessories
                oAccessories = oSymbolProperty.ReadAccessory(oEntity)

                ' Settings are loaded only if they are not loaded yet, and are kept for later
                ' calls.
                If objsettingsutilty Is Nothing Then
                    objsettingsutilty = HyDrawCAD2024_Utility.CUtility.ReadData(oDocument)
                End If

                Dim AssemblyID As String = ""
                Dim cMarkLabel As String = "."
                ' Example: with DisplayAssemblyID on, assembly ID "A3", the Dash separator and
                ' item ID "2", the label is "A3-2"; with any other separator it is "A3.2"; if
                ' either ID is empty, only the item ID is written.
                If objsettingsutilty.DisplayAssemblyID Then
                    AssemblyID = oSymbolProperty.GetAssemblyID(oEntity)
                    If objsettingsutilty.ItemIDSeparator = Settings.EnumItemIDSeparator.Dash Then
                        cMarkLabel = "-"
                    End If
                End If

                For i = 0 To oAccessories.Count - 1
                    SelectedComponent.Accessories.add(oAccessories(i))

                    If oSymbolProperty.IsEnvelope(oEntity) Then
                        If AssemblyID <> "" And oAccessories(i).ItemID.Value <> "" Then
                            ' Envelope labels also take the display text size and the accessory's
                            ' position i in the rebuilt list.
                            oSymbolProperty.UpdateEnvelopeAccessoryID(oEntity.ObjectId, oAccessories(i).NameID, AssemblyID & cMarkLabel & oAccessories(i).ItemID.Value, objsettingsutilty.DisplayTextSize, True, i)
                        Else
                            oSymbolProperty.UpdateEnvelopeAccessoryID(oEntity.ObjectId, oAccessories(i).NameID, oAccessories(i).ItemID.Value, objsettingsutilty.DisplayTextSize, True, i)
                        End If
                    Else
                        If AssemblyID <> "" And oAccessories(i).ItemID.Value <> "" Then
                            oSymbolProperty.UpdateAccessoryItemID(oEntity.Id, oAccessories(i).NameID, AssemblyID & cMarkLabel & oAccessories(i).ItemID.Value)
                        Else
                            oSymbolProperty.UpdateAccessoryItemID(oEntity.Id, oAccessories(i).NameID, oAccessories(i).ItemID.Value)
                        End If
                    End If
                Next
                HyDrawPropertyGrid.SelectedObject = SelectedComponent

                ' The parts-list row is found by the entity handle's numeric value as a string,
                ' together with the removed accessory's NameID.
                Call HyDrawCAD_ObjectsManager.HyDrawObjectsManager.UpdatePartListTableForErased(CStr(oEntity.ObjectId.Handle.Value), AccNameID)

                ' When no accessories remain and DisplayItemIDAsNo1 is set, the sub-item ID is
                ' removed from the component's ID.
                If oAccessories.Count = 0 And objsettingsutilty.DisplayItemIDAsNo1 Then
                    HyDrawCAD_ObjectsManager.HyDrawObjectsManager.RemoveSubItemIdFromCompId(oEntity, SelectedComponent, objsettingsutilty, oSymbolProperty)
                End If

                HyDrawCAD_ObjectsManager.HyDrawObjectsManager.UpdateActiveHyDrawSystem(oEntity.ObjectId, oSymbolProperty, oConnectionProperty)
            End If

        End Using 'lock document
    End Sub

    ''' <summary>
    ''' Opens the accessory picker for the selected component. Only when the picker returns True
    ''' does it assign item IDs, save the list, handle deletions, sort, refresh the grid and update
    ''' the system. Any exception ends the handler through the Catch, and the lock is still
    ''' released.
    ''' </summary>
    Private Sub HyDrawPropertyGrid_AccessoryFetchButtonClick(ByVal sender As Object, ByVal e As EventArgs) Handles HyDrawPropertyGrid.AccessoryFetchButtonClick

        Using oDocument.LockDocument(DocumentLockMode.ProtectedAutoWrite, "ModifyAccessory", "ModifyAccessory", False)
            Try

                Dim SelectedComponent As Object = HyDrawPropertyGrid.SelectedObject

                ' Leaving here still releases the document lock through the Using block.
                If SelectedComponent Is Nothing Then Exit Sub

                oInitialAccessories = New Collection
                oAccessoriesItem = New Collection

                Dim shapeid As String = SelectedComponent.Symbol.ShapeID
                Dim oEntity As Entity = GetEntityFromHandle(shapeid)

                ' Collection.Add throws on a duplicate NameID key, which ends the handler through
                ' the Catch before the picker opens.
                For Each oAccessory As Accessory In SelectedComponent.Accessories 'assume no duplicate accessory are allowed in collection
                    oInitialAccessories.Add(oAccessory, oAccessory.NameID)
                Next

                ' Both branches read the settings again, so the picker always gets the drawing
                ' unit and balloon settings stored in the document.
                If objsettingsutilty Is Nothing Then
                    objsettingsutilty = HyDrawCAD2024_Utility.CUtility.ReadData(oDocument)
                Else
                    objsettingsutilty = Nothing
                    objsettingsutilty = HyDrawCAD2024_Utility.CUtility.ReadData(oDocument)
                End If

                ' Stays 0 when Accessories is Nothing; a count of 0 marks a first insertion in the
                ' steps below.
                Dim nAccessoryCount As Integer

                If SelectedComponent.Accessories IsNot Nothing Then
                    nAccessoryCount = SelectedComponent.Accessories.count
                End If

                TalvaBex.FAccessory.SetResourceManager(resManager)

                Dim oFAccessory = New TalvaBex.FAccessory
                Dim formaccessory As Boolean = False
                Dim oAccessories As HyDrawSystem.Accessories

                Dim ComponentManufacturer As String = ""
                ' No model code is read for ports, so they pass an empty manufacturer to the
                ' picker.
                If SelectedComponent.componenttype <> "Port" Then
                    ComponentManufacturer = SelectedComponent.ModelData.Item("ModelCode").Value
                End If

                ' OEM symbols pass their OEM name to the picker; other symbols pass an empty
                ' string.
                If oSymbolProperty.IsOEMSymbol(oEntity) Then
                    Dim oemname As String = oSymbolProperty.GetOEMName(oEntity)
                    formaccessory = oFAccessory.SelectComponent(SelectedComponent.Accessories, ComponentManufacturer, SelectedComponent.Application, objsettingsutilty.DrawingUnit, oAccessories, oemname)
                Else
                    formaccessory = oFAccessory.SelectComponent(SelectedComponent.Accessories, ComponentManufacturer, SelectedComponent.Application, objsettingsutilty.DrawingUnit, oAccessories, "")

                End If

                Dim lBalloonType As Settings.EnumBalloonType
                lBalloonType = objsettingsutilty.AccessoryBalloonType

                Dim FDeletedAccessories = New Collection

                ' Read even when the picker is cancelled, but used only when the pick is applied.
                FDeletedAccessories = oFAccessory.GetDeletedAccessories

                If formaccessory = True Then
                    If SelectedComponent.componenttype = "Port" And nAccessoryCount = 0 Then

                        ' A port getting its first accessories whose balloon type is the localized
                        ' "None" gets the accessory balloon type from the settings.
                        If SelectedComponent.Symbol.BalloonType.Value = resManager.GetString("None") Then
                            'set to default.
                            SelectedComponent.Symbol.BalloonType.Value = GetBallonTypeString(lBalloonType)
                        End If
                    End If

                    'reflect during first insertion in PME

                    If nAccessoryCount = 0 Then
                        ' On first insertion, the AccessoryID display is hidden when the settings
                        ' turn off accessory item IDs.
                        If objsettingsutilty.DisplayAccessoryItemID = False Then
                            SelectedComponent.Symbol.DisplayProperties("AccessoryID").Visible = False
                        End If
                    End If

                    ' Item IDs are assigned before the save, so the stored list carries them.
                    HyDrawCAD_ObjectsManager.HyDrawObjectsManager.AssignItemIDToCompAccessory(oEntity.ObjectId, SelectedComponent, True, True, False) 'assign Leader id and cleanup unused ids of deleted leaders

                    If oSymbolProperty.IsEnvelope(oEntity) Then
                        oSymbolProperty.SaveEnvelopeAccessories(oEntity, SelectedComponent.Accessories)
                    Else
                        oSymbolProperty.SaveAccessories(oEntity, SelectedComponent.Accessories)
                    End If

                    'update deleted Accessories and ItemID
                    If Not FDeletedAccessories Is Nothing Then
                        If FDeletedAccessories.Count > 0 Then
                            ' Runs only when the picker reports at least one deleted accessory.
                            UpdateDeletedAccessories(oEntity, SelectedComponent) 'update deleted Accessories and ItemID
                        End If
                    End If

                    ' Sorting comes after saving and ID rewriting, so it reorders the list shown
                    ' in the grid.
                    SelectedComponent.Accessories.sort() 'sort accessories
                    HyDrawPropertyGrid.SelectedObject = SelectedComponent

                    If nAccessoryCount = 0 And objsettingsutilty.DisplayItemIDAsNo1 Then
                        ' The sub-item ID is added when the component is in the parts list, or
                        ' when it is not but accessories are not excluded; VB's And and Or
                        ' evaluate both sides.
                        If SelectedComponent.InternalProperties.Item("IncludedinPartsList").Value = True Or (SelectedComponent.InternalProperties.Item("IncludedinPartsList").Value = False And objsettingsutilty.ExcludeAccessories = False) Then
                            HyDrawCAD_ObjectsManager.HyDrawObjectsManager.AddSubItemIDToCompID(oEntity, SelectedComponent, objsettingsutilty, oSymbolProperty)
                        End If
                    End If

                    ' Always uses the non-envelope cleanup here, with the final accessory count.
                    oSymbolProperty.DeleteUnusedAccessoryIDAndBalloon(oEntity.Id, SelectedComponent.Accessories.count)

                    HyDrawCAD_ObjectsManager.HyDrawObjectsManager.UpdateActiveHyDrawSystem(oEntity.ObjectId, oSymbolProperty, oConnectionProperty)

                    ' Cleared only when a pick is applied; a cancelled picker leaves them set.
                    oInitialAccessories = Nothing
                    oAccessoriesItem = Nothing
                End If

            Catch ex As Exception
                MsgBox(ex.Message, MsgBoxStyle.Critical, Caption)
            End Try

        End Using

    End Sub

    ''' <summary>
    ''' Rebuilds the component's accessory list in its current order and writes each accessory's
    ''' displayed item ID back to the entity. Envelope and other symbols get the assembly-ID prefix
    ''' under the same rules as the delete handler.
    ''' </summary>
    Private Sub UpdateDeletedAccessories(ByVal oEntity As Entity, ByRef SelectedComponent As Object)

        'update deleted Accessories and ItemID
        Dim oAccessories As Accessories = New Accessories
        For Each oAccessory As Accessory In SelectedComponent.Accessories
            ' Copied into a new Accessories so the component's own list can be cleared and
            ' refilled in the same order.
            oAccessories.Add(oAccessory, False)
        Next

        SelectedComponent.Accessories.RemoveAll()

        Dim Assemblyid As String = ""
        Dim cMarkLabel As String = "."

        ' Settings are loaded only if they are not loaded yet.
        If objsettingsutilty Is Nothing Then
            objsettingsutilty = HyDrawCAD2024_Utility.CUtility.ReadData(oDocument)
        End If

        If objsettingsutilty.DisplayAssemblyID Then
            Assemblyid = oSymbolProperty.GetAssemblyID(oEntity)
            If objsettingsutilty.ItemIDSeparator = Settings.EnumItemIDSeparator.Dash Then
                cMarkLabel = "-"
            End If
        End If

        For i = 0 To oAccessories.Count - 1
            SelectedComponent.Accessories.Add(oAccessories(i))

            If oSymbolProperty.IsEnvelope(oEntity) Then
                If Assemblyid <> "" And oAccessories(i).ItemID.Value <> "" Then
                    oSymbolProperty.UpdateEnvelopeAccessoryID(oEntity.ObjectId, oAccessories(i).NameID, Assemblyid & cMarkLabel & oAccessories(i).ItemID.Value, objsettingsutilty.DisplayTextSize, True, i)
                Else
                    oSymbolProperty.UpdateEnvelopeAccessoryID(oEntity.ObjectId, oAccessories(i).NameID, oAccessories(i).ItemID.Value, objsettingsutilty.DisplayTextSize, True, i)
                End If
            Else
                If Assemblyid <> "" And oAccessories(i).ItemID.Value <> "" Then
                    oSymbolProperty.UpdateAccessoryItemID(oEntity.Id, oAccessories(i).NameID, Assemblyid & cMarkLabel & oAccessories(i).ItemID.Value)
                Else
                    oSymbolProperty.UpdateAccessoryItemID(oEntity.Id, oAccessories(i).NameID, oAccessories(i).ItemID.Value)
                End If
            End If
        Next
    End Sub

#End Region


End Class
End Namespace

Imports System.ComponentModel

Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Colors

Imports System.Runtime.InteropServices
Imports System.Runtime.InteropServices.Marshal

Imports HyDrawSystem
Imports HyDrawConnections
Imports HyDrawAccessory
Imports HyDrawCAD_ObjectsManager.HyDrawObjectsManager
Imports TalvaBex
Imports HyDrawCAD_CommonFunction

Imports HyDrawCAD_PropertyManager.PublicModule
Imports System.Resources
Imports System.Windows.Forms.VisualStyles.VisualStyleElement.ToolBar

Imports System.Collections.ObjectModel
Imports HyDrawCAD_PropertyManager.Interfaces
Imports Microsoft.VisualBasic.Compatibility
Imports System.Globalization
Imports System.Reflection.Emit
Imports Component = HyDrawSystem.Component
Namespace Global.HyDrawCAD_PropertyManager


Partial Public Class PropertyManager
    Inherits System.Windows.Forms.UserControl


    ''' <summary>
    ''' Handles a catalogue model pick for the selected drawing object, branching on its runtime
    ''' type: components go through either the motor-pump adapter path or the component
    ''' selection dialog, ports open the port library dialog, and connections open the line size
    ''' form. SelectedComp has no declared type, so every member access on it is late-bound and
    ''' resolved at run time, which is also why mixed casings such as modeldata and ModelData
    ''' reach the same member.
    ''' </summary>
    Public Sub ModelDataFetch(ByVal SelectedComp)

        ' A Nothing selection does nothing at all: no settings are read and no document lock
        ' is taken.
        If SelectedComp IsNot Nothing Then

            ' Both branches end in a fresh ReadData, so the settings (drawing unit,
            ' application) are re-read from the current document on every call rather than
            ' reused from an earlier one.
            If objsettingsutilty Is Nothing Then

                objsettingsutilty = HyDrawCAD2024_Utility.CUtility.ReadData(oDocument)
            Else
                objsettingsutilty = Nothing
                objsettingsutilty = HyDrawCAD2024_Utility.CUtility.ReadData(oDocument)
            End If

            'Perform Model Data Fetch if the selected Component type is Device

            Dim oALock As DocumentLock
            ' The document is locked for writing because every branch below changes entities
            ' or document UserData. The Finally block disposes the lock on every exit path,
            ' including the early Exit Sub.
            oALock = oDocument.LockDocument(DocumentLockMode.ProtectedAutoWrite, "EditProperty", "EditProperty", Nothing)

            Try
                ' Created once and kept in the field for later calls. Below it turns a model
                ' code into a model code ID and fetches the linked accessory table.
                If ocomponentdata Is Nothing Then
                    ocomponentdata = New ComponentData
                End If

                If TypeOf SelectedComp Is Component Then
                    ' The symbol's ShapeID is a handle string, and the entity resolved from it
                    ' is the object that all saves and reads below work on.
                    Dim shapeid As String = SelectedComp.Symbol.ShapeID
                    Dim ent As Entity = GetEntityFromHandle(shapeid)

                    ' The trimmed, upper-cased type group decides the path. Only the
                    ' motor-pump adapter group gets its data from getpumpmotordata; every
                    ' other component goes through the FComponentSelect dialog.
                    If oSymbolProperty.GetComponentTypeGroup(ent).Trim.ToUpperInvariant = "MOTORPUMPADAPTER" Then

                        Dim strPumpCode As String = String.Empty
                        Dim strMotorCode As String = String.Empty
                        Dim dblPumpValue As Double
                        Dim dblMotorValue As Double
                        Dim IsCLModel As Boolean = False
                        Dim catitem As LinkedDocument = Nothing

                        ' The pump and motor codes and values are collected first because
                        ' getpumpmotordata takes all four alongside the model data.
                        CheckPumpANDMotor(ent, strPumpCode, strMotorCode, dblPumpValue, dblMotorValue)

                        ' The resource manager is set on the type before the instance is
                        ' constructed. The same order is kept for FComponentSelect and
                        ' FetchPortFromLibrary below.
                        PumpMotorAdaptor.SetResourceManager(resManager)
                        Dim objpumpmotoradaptor As New TalvaBex.PumpMotorAdaptor

                        Dim Modeldata As HyDrawSystem.ModelData = SelectedComp.ModelData
                        Dim strComponenttype As String = SelectedComp.InternalProperties.Item("ComponentType").Value
                        ' IsCLModel and catitem are passed in here and read afterwards to
                        ' choose how linked data is saved.
                        Dim result As Boolean = objpumpmotoradaptor.getpumpmotordata(strComponenttype, HyDrawLicenceSerialNo, Modeldata,
                                                                                     objsettingsutilty.DrawingUnit, objsettingsutilty.Application, strPumpCode,
                                                                                     strMotorCode, dblPumpValue,
                                                                                     dblMotorValue, IsEvalVersion, IsCLModel, catitem)
                        ' On failure nothing on the component or entity has been changed yet;
                        ' the Finally block still releases the lock.
                        If result = False Then
                            Exit Sub
                        End If

                        ' Records every property name that received a value from the chosen
                        ' model, so the pass after the merge can blank the rest.
                        Dim dicModelPropName As New List(Of String)

                        ' The inner loop makes at most one useful pass, since both working
                        ' branches leave it with Exit For. Its upper bound is never below zero,
                        ' so the body still runs once when the component's model data is
                        ' empty.
                        For Each objpropSpec As HyDrawSystem.PropertySpec In Modeldata
                            For idx As Integer = 0 To Math.Max(SelectedComp.modeldata.count - 1, 0)
                                If SelectedComp.modeldata.PropertyExists(objpropSpec.InternalName) = False Then


                                    ' A new property is appended with SortKey equal to the
                                    ' current count. For example, with 5 existing properties
                                    ' it gets SortKey 5 and the count becomes 6. ModelCodeID
                                    ' is never added this way.
                                    If objpropSpec.InternalName.ToUpperInvariant <> "MODELCODEID" Then
                                        objpropSpec.SortKey = SelectedComp.modeldata.count
                                        SelectedComp.modeldata.AddProperty(objpropSpec)
                                        dicModelPropName.Add(objpropSpec.InternalName)
                                        Exit For
                                    End If
                                Else

                                    SelectedComp.modeldata.Item(objpropSpec.InternalName).Value = objpropSpec.Value
                                    dicModelPropName.Add(objpropSpec.InternalName)
                                    Exit For
                                End If

                            Next
                        Next

                        ' Any property the new model did not supply is emptied, so values from
                        ' a previously chosen model do not linger. Only values that are not
                        ' already empty are written.
                        For idx As Integer = 0 To SelectedComp.modeldata.count - 1
                            If Not dicModelPropName.Contains(SelectedComp.modeldata.Item(idx).InternalName) Then
                                If SelectedComp.modeldata.Item(idx).Value <> "" Then
                                    SelectedComp.modeldata.Item(idx).Value = ""

                                End If
                            End If
                        Next


                        ' Leaves no UserData entry keyed by this shape after the edit.
                        If oDocument.UserData.ContainsKey(SelectedComp.symbol.shapeid) Then
                            oDocument.UserData.Remove(SelectedComp.symbol.shapeid)
                        End If

                        ' Only a non-CL model has its accessories looked up from the
                        ' catalogue. For a CL model the returned catalogue item becomes the
                        ' sole linked document, and no accessories are touched.
                        If IsCLModel = False Then

                            Dim bHasAcc As Boolean = False
                            ' Looks up by model code, then by ID. When no table comes back,
                            ' accs stays an empty collection, so the dialog and the add loop
                            ' are skipped.
                            Dim dt As DataTable = ocomponentdata.GetLinkAccessoryData(ocomponentdata.getModelCodeIDbyModelCode(Modeldata.Item("ModelCode").Value))
                            Dim accs As New Accessories
                            If Not dt Is Nothing Then
                                accs = AddAccessory(dt)
                            End If

                            If accs.Count > 0 Then
                                Dim objaccessory As New FLinkedAccessories
                                objaccessory.SelectLinkedAccessories(accs, Modeldata.Item("ModelCode").Value, SelectedComp.Application, objsettingsutilty.DrawingUnit, False)
                                objaccessory = Nothing
                            End If
                            ' Snapshot of the accessories that exist before any are added,
                            ' keyed by NameID. A Visual Basic Collection raises an error on a
                            ' duplicate key, so NameIDs must be unique on the component.
                            oInitialAccessories = New Collection
                            oAccessoriesItem = New Collection
                            For Each acc As Accessory In SelectedComp.Accessories
                                oInitialAccessories.Add(acc, acc.NameID)
                            Next
                            Dim totalaccessories As Integer = SelectedComp.Accessories.count
                            ' Numbering continues after the existing accessories. Because &
                            ' binds more loosely than +, the suffix is the sum: with 3
                            ' existing accessories, the new ones get AccessoryID3,
                            ' AccessoryID4 and so on.
                            For i As Integer = 0 To accs.Count - 1
                                accs(i).NameID = "AccessoryID" & totalaccessories + i

                                SelectedComp.Accessories.add(accs(i))
                            Next

                            ' The full accessory list is stored on the entity before item IDs
                            ' are assigned.
                            oSymbolProperty.SaveAccessories(ent, SelectedComp.Accessories)

                            ' accessdict and UseAccessDict are switched on only for the
                            ' duration of the item ID assignment and reset straight after.
                            ' bHasAcc stays False on this append path.
                            accessdict = New Dictionary(Of ObjectId, String)
                            UseAccessDict = True

                            HyDrawCAD_ObjectsManager.HyDrawObjectsManager.AssignItemIDToCompAccessory(ent.ObjectId, SelectedComp, True, True, bHasAcc)
                            accessdict = Nothing
                            UseAccessDict = False

                            oAccessoriesItem = Nothing
                            oInitialAccessories = Nothing


                            ' For a catalogue model, the linked data is saved from the model
                            ' code string alone.
                            oSymbolProperty.SavelinkedData(ent, Modeldata.Item("ModelCode").Value)
                        Else
                            'Its CLdata
                            If Not catitem Is Nothing Then
                                Dim lnkdata As New HyDrawSystem.LinkedData
                                Dim lnkdocs As New HyDrawSystem.LinkedDocuments
                                lnkdocs.Add(catitem)
                                lnkdata.LinkedDocuments = lnkdocs
                                oSymbolProperty.SavelinkedData(ent, lnkdata)
                            End If
                        End If
                        ' Linked data is read back from the entity so the component shows
                        ' exactly what was stored. Reassigning SelectedObject refreshes the
                        ' grid, and the accessory count is then used to clear accessory IDs
                        ' and balloons beyond it.
                        SelectedComp.LinkedData = oSymbolProperty.ReadLinkedData(ent)

                        HyDrawPropertyGrid.SelectedObject = SelectedComp
                        oSymbolProperty.DeleteUnusedAccessoryIDAndBalloon(ent.Id, SelectedComp.Accessories.count)

                    Else

                        FComponentSelect.SetResourceManager(resManager)
                        Dim fcompselect As New FComponentSelect

                        ' These flags and catalogdoc are given to SelectComponent, and their
                        ' values afterwards decide the accessory handling and the linked data
                        ' source below.
                        Dim isOverridenModel As Boolean = False

                        Dim catalogdoc As LinkedDocument = Nothing

                        Dim doacctogetkitcode As Boolean
                        Dim addaccessories As Boolean

                        Dim IsSubSystem As Boolean = False

                        If (oSymbolProperty.IsValidSubSystem(ent)) Then IsSubSystem = True

                        Dim IsOEMPump As Boolean = False
                        Dim OEMvendorCode As String = String.Empty
                        Dim strOEMFolder As String = ""
                        Dim objoemdata As TalvaBex.OEMComponentDataService

                        ' The OEM name is used as the folder for OEM lookups. objoemdata is
                        ' created only here, so every later use of it sits behind IsOEMPump.
                        If oSymbolProperty.IsOEMSymbol(ent) Then
                            Dim retval = oSymbolProperty.GetOEMName(ent)
                            strOEMFolder = retval
                            IsOEMPump = True

                            objoemdata = New TalvaBex.OEMComponentDataService
                        End If

                        ' A Nothing result skips all model, accessory and linked data changes.
                        ' The code still goes on to UpdateActiveHyDrawSystem below.
                        Dim Modeldata As HyDrawSystem.ModelData = fcompselect.SelectComponent(SelectedComp, objsettingsutilty.DrawingUnit,
                                                                    doacctogetkitcode, addaccessories,
                                                                    isOverridenModel, catalogdoc, HyDrawLicenceSerialNo, HyDrawVersionNo,
                                                                    IsSubSystem, IsEvalVersion, IsOEMPump, OEMvendorCode, strOEMFolder)

                        If Modeldata IsNot Nothing Then

                            Dim dicModelPropName As New List(Of String)
                            ' A -1 entry is added under the shape ID only if none exists, and
                            ' it is removed again right after the merge.
                            If oDocument.UserData.Item(SelectedComp.symbol.shapeid) Is Nothing Then
                                oDocument.UserData.Add(SelectedComp.symbol.shapeid, -1)
                            End If

                            ' Unlike the adapter path, names the component lacks are never
                            ' added here; only existing properties are overwritten. A failed
                            ' assignment is swallowed and its name is not recorded, so the
                            ' clearing pass then tries to empty that property.
                            For Each objpropSpec As HyDrawSystem.PropertySpec In Modeldata
                                For idx As Integer = 0 To SelectedComp.modeldata.count - 1
                                    If SelectedComp.modeldata.PropertyExists(objpropSpec.InternalName) = False Then


                                        If objpropSpec.InternalName.ToUpperInvariant <> "MODELCODEID" Then
                                            Exit For
                                        End If
                                    Else
                                        Try
                                            SelectedComp.modeldata.Item(objpropSpec.InternalName).Value = objpropSpec.Value
                                            dicModelPropName.Add(objpropSpec.InternalName)
                                        Catch

                                        End Try

                                        Exit For
                                    End If

                                Next
                            Next

                            For idx As Integer = 0 To SelectedComp.modeldata.count - 1
                                If Not dicModelPropName.Contains(SelectedComp.modeldata.Item(idx).InternalName) Then
                                    If SelectedComp.modeldata.Item(idx).Value <> "" Then
                                        SelectedComp.modeldata.Item(idx).Value = ""

                                    End If
                                End If
                            Next

                            If oDocument.UserData.ContainsKey(SelectedComp.symbol.shapeid) Then
                                oDocument.UserData.Remove(SelectedComp.symbol.shapeid)
                            End If

                            ' Accessories are only touched when the dialog asked for kit code
                            ' accessories. Non-OEM models read the catalogue table by model
                            ' code ID, while OEM models ask the OEM service using the vendor
                            ' code and folder.
                            If doacctogetkitcode = True Then
                                Dim bHasAcc As Boolean = False
                                Dim accs As New Accessories
                                Dim dt As DataTable
                                If Not IsOEMPump Then
                                    dt = ocomponentdata.GetLinkAccessoryData(ocomponentdata.getModelCodeIDbyModelCode(Modeldata.Item("ModelCode").Value))
                                End If
                                If Not dt Is Nothing AndAlso Not IsOEMPump Then
                                    accs = AddAccessory(dt)
                                ElseIf IsOEMPump Then
                                    accs = objoemdata.GetLinkedAccessoryFromModelCode(OEMvendorCode, strOEMFolder, Modeldata.Item("ModelCode").Value, objsettingsutilty.DrawingUnit)
                                End If

                                If accs.Count > 0 Then
                                    Dim objaccessory As New FLinkedAccessories
                                    objaccessory.SelectLinkedAccessories(accs, Modeldata.Item("ModelCode").Value, SelectedComp.Application, objsettingsutilty.DrawingUnit, False)
                                    objaccessory = Nothing
                                End If
                                oInitialAccessories = New Collection
                                oAccessoriesItem = New Collection
                                For Each acc As Accessory In SelectedComp.Accessories
                                    oInitialAccessories.Add(acc, acc.NameID)
                                Next
                                ' With addaccessories, the new accessories are appended and
                                ' numbered after the existing ones, as in the adapter path.
                                If doacctogetkitcode = True And addaccessories = True Then
                                    Dim totalaccessories As Integer = SelectedComp.Accessories.count
                                    For i As Integer = 0 To accs.Count - 1
                                        accs(i).NameID = "AccessoryID" & totalaccessories + i

                                        SelectedComp.Accessories.add(accs(i))
                                    Next
                                ElseIf doacctogetkitcode = True And addaccessories = False Then
                                    bHasAcc = True
                                    For Each acc As Accessory In SelectedComp.Accessories
                                        HyDrawCAD_ObjectsManager.HyDrawObjectsManager.UpdatePartListTableForErased(ent.ObjectId.Handle.Value, acc.NameID)
                                    Next
                                    SelectedComp.Accessories.RemoveAll()
                                    For i As Integer = 0 To accs.Count - 1
                                        accs(i).NameID = "AccessoryID" & i
                                        SelectedComp.Accessories.add(accs(i))
                                    Next
                                    oInitialAccessories = New Collection
                                End If


                                oSymbolProperty.SaveAccessories(ent, SelectedComp.Accessories)

                                accessdict = New Dictionary(Of ObjectId, String)
                                UseAccessDict = True

                                HyDrawCAD_ObjectsManager.HyDrawObjectsManager.AssignItemIDToCompAccessory(ent.ObjectId, SelectedComp, True, True, bHasAcc)
                                accessdict = Nothing
                                UseAccessDict = False

                                oAccessoriesItem = Nothing
                                oInitialAccessories = Nothing
                            End If

                            ' For export linkeddata
                            If isOverridenModel = False And IsOEMPump = False Then
                                oSymbolProperty.SavelinkedData(ent, Modeldata.Item("ModelCode").Value)
                            Else
                                If isOverridenModel = True Then
                                    If Not catalogdoc Is Nothing Then
                                        Dim lnkdata As New HyDrawSystem.LinkedData
                                        Dim lnkdocs As New HyDrawSystem.LinkedDocuments
                                        lnkdocs.Add(catalogdoc)
                                        lnkdata.LinkedDocuments = lnkdocs
                                        oSymbolProperty.SavelinkedData(ent, lnkdata)
                                    End If
                                ElseIf IsOEMPump = True Then
                                    Dim dicOEMInfo As Dictionary(Of String, String) = Nothing
                                    ' The OEM service returns a dictionary. Only Item1 of its
                                    ' first value is used as the linked data to save.
                                    Dim lnkdata = objoemdata.GetModelPropertiesAndLinkedDocOEM(OEMvendorCode, strOEMFolder, Modeldata.Item("ModelCode").Value,
                                                              objsettingsutilty.DrawingUnit, dicOEMInfo)

                                    If Not lnkdata Is Nothing Then
                                        If (Not lnkdata.Values(0).Item1 Is Nothing) Then
                                            Dim LinkedData As HyDrawSystem.LinkedData = lnkdata.Values(0).Item1
                                            oSymbolProperty.SavelinkedData(ent, LinkedData)
                                            objoemdata = Nothing
                                            lnkdata = Nothing
                                        End If
                                    End If


                                End If
                            End If


                            ' Same read-back, grid refresh and accessory ID and balloon
                            ' clean-up as the adapter path.
                            SelectedComp.LinkedData = oSymbolProperty.ReadLinkedData(ent)

                            HyDrawPropertyGrid.SelectedObject = SelectedComp
                            oSymbolProperty.DeleteUnusedAccessoryIDAndBalloon(ent.Id, SelectedComp.Accessories.count)

                        End If

                    End If


                    ' Runs for every component that gets this far, on both paths. It is
                    ' skipped only when getpumpmotordata fails.
                    HyDrawCAD_ObjectsManager.HyDrawObjectsManager.UpdateActiveHyDrawSystem(ent.ObjectId, oSymbolProperty,
                                                                                           oConnectionProperty)
                ElseIf TypeOf SelectedComp Is Port Then

                    FetchPortFromLibrary.SetResourceManager(resManager)
                    ' The dialog receives the port, the property grid and the drawing unit. It
                    ' is shown modally through AutoCAD, so this method waits for it to close
                    ' before the lock is released.
                    Dim PortLibrary As New FetchPortFromLibrary(SelectedComp, HyDrawPropertyGrid, objsettingsutilty.DrawingUnit)
                    Autodesk.AutoCAD.ApplicationServices.Application.ShowModalDialog(PortLibrary)
                    PortLibrary.Dispose()
                    PortLibrary = Nothing

                ElseIf TypeOf SelectedComp Is Connection Then


                    ' The shape ID is marked in UserData with -1 while the line size form
                    ' runs, then the entry is removed once the form returns.
                    If oDocument.UserData.Item(SelectedComp.symbol.shapeid) Is Nothing Then
                        oDocument.UserData.Add(SelectedComp.symbol.shapeid, -1)
                    End If

                    ConnectionLineSizeForm(SelectedComp)

                    oDocument.UserData.Remove(SelectedComp.symbol.shapeid)


                End If

            Finally
                ' The lock is disposed on every exit, including the early Exit Sub in the
                ' adapter path.
                If oALock IsNot Nothing Then
                    oALock.Dispose()
                End If
            End Try
        End If

    End Sub


End Class
End Namespace

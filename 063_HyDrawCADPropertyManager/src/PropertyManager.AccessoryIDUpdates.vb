#Region "Imports"

Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Diagnostics
Imports Autodesk.AutoCAD.PlottingServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.EditorInput
Imports HyDrawSystem
Imports ObvaRia

#End Region
Namespace Global.HyDrawCAD_PropertyManager

Partial Public Class PropertyManager
    Inherits System.Windows.Forms.UserControl

#Region "Global Variables"
#End Region

#Region "Update ItemID of Components based on Accessory"
    ''' <summary>
    ''' Runs only when the DisplayAccessoryItemIDAsPerComponent setting is on. It strips any
    ''' trailing group count from both the old and new component IDs, then rewrites each accessory
    ''' ItemID so that the accessory carries the new component prefix. The collection is then saved
    ''' back onto the entity with SaveAccessories.
    ''' </summary>
    Private Sub UpdateAccessoryIDOnItemIDUpdate(ByVal oEntity As Entity, ByRef oComp As Object, ByVal OldValue As String, ByVal NewItemID As String)
        Try
            ' Settings are read once from the drawing's global variables and reused on later
            ' calls.
            If objsettingsutilty Is Nothing Then
                'read data from Autocad Global varables
                objsettingsutilty = HyDrawCAD2024_Utility.CUtility.ReadData(oDocument)
            End If
            If objsettingsutilty.DisplayAccessoryItemIDAsPerComponent Then
                Dim oBRef As ObjectId = oEntity.ObjectId
                Dim AccIDVisible As Boolean = oSymbolProperty.IsAccessoryIDVisible(oBRef)
                Dim NewAccItemID As String = ""
                Dim OldAccItemIDCount As Integer = 0

                If (oSymbolProperty.IsIncludedinPartList(oEntity)) = False Then
                    AccIDVisible = False
                End If

                If objsettingsutilty Is Nothing Then
                    'read data from Autocad Global varables
                    objsettingsutilty = HyDrawCAD2024_Utility.CUtility.ReadData(oDocument)
                End If
                ' By default accessories are joined to the component ID with "-". When
                ' ItemIDSeparator is Dot, the pair swaps and AccValue1 becomes ".".
                Dim CompValue1 = "."
                Dim AccValue1 = "-"
                If objsettingsutilty.ItemIDSeparator = HyDrawCAD2024_Utility.Settings.EnumItemIDSeparator.kDot Then
                    CompValue1 = "-"
                    AccValue1 = "."
                End If

                ' Only the base ID matters for accessories. If grouping with a "." separator turns
                ' "P1.2" into "P1", a change from "P1.2" to "P1.3" leaves the accessories as they
                ' are.
                NewItemID = RemoveCountFromCompItemID(NewItemID, objsettingsutilty)
                OldValue = RemoveCountFromCompItemID(OldValue, objsettingsutilty)

                If (NewItemID = OldValue) Then
                    Exit Sub
                End If

                ' Each accessory is rewritten in place on oComp, so the caller's component object
                ' reflects the new IDs.
                For accList As Object = 0 To oComp.Accessories.Count - 1
                    NewAccItemID = oComp.Accessories.Item(accList).ItemID.Value
                    OldAccItemIDCount = OldValue.Length

                    'Old vaue is empty then Assign New Component ItemID With Default Separator
                    If (OldValue = String.Empty) Then
                        ' The component had no ID before, so the new ID is prepended with the
                        ' separator. For example, new "P3", accessory "1" and separator "-" give
                        ' "P3-1".
                        NewAccItemID = NewItemID + AccValue1 + NewAccItemID
                    ElseIf ((OldValue <> NewAccItemID) = True And NewAccItemID.StartsWith(OldValue) = True) Then
                        NewAccItemID = NewAccItemID.Remove(0, OldAccItemIDCount)
                        NewAccItemID = NewItemID + NewAccItemID
                        ' This happens when the new component ID is empty: "" + "-2" leaves a
                        ' leading separator, which is dropped to give "2".
                        If NewAccItemID.StartsWith(".") Or NewAccItemID.StartsWith("-") Then
                            NewAccItemID = NewAccItemID.Remove(0, 1)
                        End If
                    Else
                        ' The accessory does not contain the old ID, or equals it. If the new ID
                        ' is blank, the accessory ID is left unchanged. Otherwise the new ID is
                        ' prefixed, so "2" becomes "P3-2".
                        If (NewItemID <> "") Then
                            NewAccItemID = NewItemID + AccValue1 + NewAccItemID
                        End If
                    End If
                    oComp.Accessories.Item(accList).ItemID.Value = NewAccItemID
                Next

                ' The change is persisted to the drawing entity. Until this call only the
                ' in-memory accessory list holds the new IDs.
                oSymbolProperty.SaveAccessories(oEntity, oComp.Accessories)
            End If

        Catch ex As Exception

        End Try

    End Sub

#End Region

#Region "Component/Accessory ItemID Count or Separator based on Grouping"
    ''' <summary>
    ''' Returns the ID without its trailing count. When identical items are grouped, the component
    ''' separator and count settings are used. Otherwise, when DisplayItemIDAsNo1 is set,
    ''' ItemIDSeparator and AccessoryItemIDCount are used. In every other case the ID is returned
    ''' unchanged.
    ''' </summary>
    Private Shared Function RemoveCountFromCompItemID(ByVal ItemID As String, ByVal DrgSetting As HyDrawCAD2024_Utility.Settings) As String
        If DrgSetting.CompGroupIdenticalItems Then
            Dim CompSeparator As String = String.Empty
            If DrgSetting.ComponentItemIDSeparator = HyDrawCAD2024_Utility.Settings.EnumItemIDSeparator.kDash Then
                CompSeparator = "-"
            ElseIf DrgSetting.ComponentItemIDSeparator = HyDrawCAD2024_Utility.Settings.EnumItemIDSeparator.kDot Then
                CompSeparator = "."
            End If

            ' An empty separator means the setting is neither Hyphen nor Dot, so the alphanumeric
            ' rule is tried instead.
            If Not CompSeparator = String.Empty Then
                Dim intLastIndex = ItemID.LastIndexOf(CompSeparator)
                ' The ID is cut at the last separator only if it sits after position 0. "V2-3"
                ' becomes "V2", while "-3" or an ID with no separator is returned as is.
                If intLastIndex > 0 Then
                    Return ItemID.Substring(0, intLastIndex)
                Else
                    Return ItemID

                End If
            ElseIf DrgSetting.ComponentItemIDCount = HyDrawCAD2024_Utility.Settings.EnumItemIDCount.Alphanumeric Then
                Dim intItemIDlength As Integer = ItemID.Length
                ' Scans from the end for the last digit and keeps everything up to it, which drops
                ' trailing letters: "V12b" becomes "V12". An ID with no digits, or an empty one,
                ' comes back unchanged.
                For i = intItemIDlength To 1 Step -1
                    If (IsNumeric(ItemID.Substring(i - 1, 1))) Then
                        Return ItemID.Substring(0, i)
                    End If
                Next
                Return ItemID
            Else
                Return ItemID
            End If
        ElseIf DrgSetting.DisplayItemIDAsNo1 Then
            Dim AccSeparator As String = String.Empty

            If DrgSetting.ItemIDSeparator = HyDrawCAD2024_Utility.Settings.EnumItemIDSeparator.kDash Then
                AccSeparator = "-"
            ElseIf DrgSetting.ItemIDSeparator = HyDrawCAD2024_Utility.Settings.EnumItemIDSeparator.kDot Then
                AccSeparator = "."
            End If
            If Not AccSeparator = String.Empty Then
                Dim intAccLastIndex = ItemID.LastIndexOf(AccSeparator)
                If intAccLastIndex > 0 Then
                    Return ItemID.Substring(0, intAccLastIndex)
                Else
                    Return ItemID

                End If
            ElseIf DrgSetting.AccessoryItemIDCount = HyDrawCAD2024_Utility.Settings.EnumItemIDCount.Alphanumeric Then
                Dim intAccItemIDlength As Integer = ItemID.Length
                For i = intAccItemIDlength To 1 Step -1
                    If (IsNumeric(ItemID.Substring(i - 1, 1))) Then
                        Return ItemID.Substring(0, i)
                    End If
                Next
                Return ItemID
            Else
                Return ItemID
            End If
        Else
            Return ItemID
        End If
    End Function
#End Region

#Region "Add or Removes ballon"

    ''' <summary>
    ''' Skipped while the ASSIGNITEMID or ASSIGNHOSEID commands run. Otherwise it redraws the
    ''' component's balloon with the new type, then redraws the balloon of each accessory whose
    ''' ItemID is not blank.
    ''' </summary>
    Private Sub oHydrwSystem_ObjectBalloonTypeChanged(sender As Object, e As ObjectPropertyChangedEventArgs) Handles oHydrwSystem.ObjectBalloonTypeChanged
        If oDocument.CommandInProgress.ToUpper.Equals("ASSIGNITEMID") Then Exit Sub
        If oDocument.CommandInProgress.ToUpper.Equals("ASSIGNHOSEID") Then Exit Sub

        ' The panel writes to the drawing from outside a command, so the document is locked for
        ' the whole redraw and released when the Using block ends.
        Using oDocument.LockDocument(DocumentLockMode.ProtectedAutoWrite, "EditProperty", "EditProperty", False)
            Dim shandle1 As String
            ' The symbol's ShapeID is the entity handle used to find the drawing object to redraw.
            shandle1 = e.ObjectChanged.Symbol.ShapeID
            Dim oResEntity As Entity
            oResEntity = GetEntityFromHandle(shandle1)
            oSymbolProperty.DrawBalloon(oResEntity.Id, GetBalloonTypeIndex(e.PropertyChanged.Value), False)

            If e.ObjectChanged.Accessories.count > 0 Then
                For accindex As Integer = 0 To e.ObjectChanged.Accessories.count - 1
                    If (e.ObjectChanged.Accessories(accindex).ItemID.Value.Trim) <> String.Empty Then
                        oSymbolProperty.DrawAccssryBalloon(oResEntity.ObjectId, e.ObjectChanged.Accessories(accindex).NameID, GetBalloonTypeIndex(e.PropertyChanged.Value), False)
                    End If
                Next
            End If

            ' The screen is refreshed and the active system is resynced from the entity, so the
            ' panel matches the redrawn balloons.
            oDocument.Editor.UpdateScreen()
            HyDrawCAD_ObjectsManager.HyDrawObjectsManager.UpdateActiveHyDrawSystem(oResEntity.ObjectId, oSymbolProperty, oConnectionProperty)
        End Using
    End Sub

#End Region

#Region "Edit Property"
    ''' <summary>
    ''' Skipped during the PURGEPROPS and PURGEPRICE commands. It first stores the new design value
    ''' on the entity and then refreshes what the drawing shows.
    ''' </summary>
    Private Sub oHydrwSystem_ObjectDesignDataValeChanged(ByVal sender As Object, ByVal e As HyDrawSystem.ObjectPropertyChangedEventArgs) Handles oHydrwSystem.ObjectDesignDataValeChanged
        If (oDocument.CommandInProgress.ToUpper.Equals("PURGEPROPS")) Then Exit Sub
        If (oDocument.CommandInProgress.ToUpper.Equals("PURGEPRICE")) Then Exit Sub
        Using oDocument.LockDocument(DocumentLockMode.ProtectedAutoWrite, "EditProperty", "EditProperty", False)
            Dim shandle1 As String
            shandle1 = e.ObjectChanged.Symbol.ShapeID

            Try
                Dim oResEntity As Entity
                oResEntity = GetEntityFromHandle(shandle1)

                ' The value is written to the entity before any display update, because the
                ' display methods read from the entity.
                oSymbolProperty.UpadateDesignPropertyValue(oResEntity, e.PropertyChanged)

                ' Connectors update a single text item by the property's internal name. Envelopes
                ' update only the changed property. Other symbols refresh all displayed values.
                If oSymbolProperty.IsHyDrawConnector(oResEntity) = False Then
                    If oSymbolProperty.IsEnvelope(oResEntity) = True Then
                        oSymbolProperty.UpdateEnvelopeDisplayPropertyValue(e.ObjectChanged, oResEntity.ObjectId, e.PropertyChanged)
                    Else
                        oSymbolProperty.UpdateAllDisplayPropertyValue(e.ObjectChanged, oResEntity.ObjectId)
                    End If
                Else
                    oConnectionProperty.UpdateDisplayText(oResEntity, e.PropertyChanged.InternalName, e.PropertyChanged.Value)
                End If

                ' If any step throws, the rest is skipped and the exception is reported on the
                ' command line, and the Using block still releases the document lock.
                oDocument.Editor.UpdateScreen()
                HyDrawCAD_ObjectsManager.HyDrawObjectsManager.UpdateActiveHyDrawSystem(oResEntity.ObjectId, oSymbolProperty, oConnectionProperty)
            Catch ex As Exception
                oDocument.Editor.WriteMessage(vbLf & ex.Message)
            End Try

        End Using
    End Sub
#End Region

End Class
End Namespace

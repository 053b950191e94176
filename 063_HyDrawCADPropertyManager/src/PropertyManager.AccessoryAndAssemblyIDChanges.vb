Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports TalvaBex
Imports HyDrawSystem
Imports HyDrawCAD_Connections
Imports ObvaRia
Imports HyDrawCAD2024_Utility
Imports HyDrawCAD_ObjectsManager
Namespace Global.HyDrawCAD_PropertyManager

Partial Public Class PropertyManager
    Inherits UserControl

    ''' <summary>
    ''' Shared by every panel instance; while this form exists but its Tag is Nothing, both
    ''' accessory change handlers return before touching the drawing.
    ''' </summary>
    Private Shared oacc As FManageAccessories

    ''' <summary>
    ''' Rebuilds the on-drawing text and balloon for one accessory item ID. Envelopes and ordinary
    ''' symbols take separate paths, and in reference edit mode envelope edits go to the child
    ''' entity. The value is then saved, the last used item ID may be recorded, and the active
    ''' system is refreshed.
    ''' </summary>
    Private Sub oHydrwSystem_ObjectAccesryItemIDChanged(sender As Object, e As ObjectAccesryChangedEventArgs) Handles oHydrwSystem.ObjectAccesryItemIDChanged

        ' The Tag test only applies when the shared accessories form exists; with oacc Nothing the
        ' handler carries on.
        If oacc IsNot Nothing Then
            If oacc.Tag Is Nothing Then
                Exit Sub
            End If
        End If

        ' Item ID changes raised while ASSIGNITEMID or ASSIGNHOSEID is running are not handled
        ' here. ToUpper makes the match case-insensitive.
        If oDocument.CommandInProgress.ToUpper.Equals("ASSIGNITEMID") Then
            Exit Sub
        End If
        If oDocument.CommandInProgress.ToUpper.Equals("ASSIGNHOSEID") Then
            Exit Sub
        End If
        ' The drawing is changed from the panel's event rather than from a command, so the
        ' document is locked for writing around every database change below.
        Using doclock As DocumentLock = oDocument.LockDocument(DocumentLockMode.ProtectedAutoWrite, "EditProperty", "EditProperty", False)
            ' The settings are read from the document only once and then reused by this handler
            ' and by UpdateDrawingItemIDAsperAssemblyID.
            If objsettingsutilty Is Nothing Then
                objsettingsutilty = CUtility.ReadData(oDocument)
            End If
            oSymbolProperty.CommandInProgress = PropertyManager.CommandInProgress
            Dim ObjectHandle As String = e.ObjectChanged.Symbol.ShapeID
            Dim oEntity As Entity = GetEntityFromHandle(ObjectHandle)
            ' The accessory number is whatever follows the first 11 characters of NameID,
            ' converted implicitly to Integer. For example, "AccessoryID3" gives "3" and then 3,
            ' which is later used to rebuild the "AccessoryID3" balloon and property names.
            Dim accessoryID As Integer = e.AccessryChanged.NameID.Substring(11)
            Dim accessoryVisible As Boolean = e.ObjectChanged.Symbol.DisplayProperties.PropertyVisible("AccessoryID")
            Dim ItemIDTextSize As String = objsettingsutilty.ItemIDTextSize
            Dim BalloonType As Settings.EnumBalloonType = objsettingsutilty.AccessoryBalloonType
            Dim tEntity As Entity
            ' AssemblyID stays empty unless assembly IDs are displayed. An empty value makes every
            ' branch below write the bare item ID with no prefix.
            Dim AssemblyID As String = String.Empty
            Dim AsseblyIDSeparator As String = "."

            ' tEntity is set only in reference edit mode. Every use of it below sits behind the
            ' same IsRefEditMode test.
            If oSymbolProperty.IsRefEditMode(oDocument) Then
                tEntity = oSymbolProperty.ReadChildDataUsingParentOrigin(oEntity, oDocument)
            End If

            If objsettingsutilty.DisplayAssemblyID Then
                AssemblyID = oSymbolProperty.GetAssemblyID(oEntity)
                ' The default joint between the assembly ID and the item ID is "."; the hyphen
                ' setting switches it. For example, assembly "A2" with item "5" shows "A2-5".
                If objsettingsutilty.ItemIDSeparator = Settings.EnumItemIDSeparator.kDash Then
                    AsseblyIDSeparator = "-"
                End If
            End If

            ' Envelopes keep accessory texts and balloons through the Envelope-specific calls; all
            ' other symbols use the general calls in the Else branch.
            If oSymbolProperty.IsEnvelope(oEntity) Then
                If accessoryVisible Then
                    ' An existing text is shown and rewritten in place. A missing one is created,
                    ' and creation is prefixed whenever AssemblyID is set, even if the item ID is
                    ' empty.
                    If oSymbolProperty.EnvelopeDisplayTextExist(oEntity.Id, e.AccessryChanged.NameID) Then
                        'its already added
                        If oSymbolProperty.IsRefEditMode(oDocument) Then
                            oSymbolProperty.ShowHideEnvelopeDisplayText(tEntity.Id, e.AccessryChanged.NameID, True)
                            ' When updating, the prefix is dropped if the new item ID is empty, so
                            ' a cleared ID shows blank instead of just "A2.".
                            If AssemblyID <> "" And e.PropertyChanged.Value <> "" Then
                                oSymbolProperty.UpdateEnvelopeDisplayTextNew(tEntity.Id, e.AccessryChanged.NameID, AssemblyID + AsseblyIDSeparator + e.PropertyChanged.Value)
                            Else
                                oSymbolProperty.UpdateEnvelopeDisplayTextNew(tEntity.Id, e.AccessryChanged.NameID, e.PropertyChanged.Value)
                            End If
                        Else
                            oSymbolProperty.ShowHideEnvelopeDisplayText(oEntity.Id, e.AccessryChanged.NameID, True)
                            If AssemblyID <> "" And e.PropertyChanged.Value <> "" Then
                                oSymbolProperty.UpdateEnvelopeDisplayText(oEntity.Id, e.AccessryChanged.NameID, AssemblyID + AsseblyIDSeparator + e.PropertyChanged.Value)
                            Else
                                oSymbolProperty.UpdateEnvelopeDisplayText(oEntity.Id, e.AccessryChanged.NameID, e.PropertyChanged.Value)
                            End If
                        End If
                    Else
                        If oSymbolProperty.IsRefEditMode(oDocument) Then
                            If AssemblyID <> "" Then
                                oSymbolProperty.AddEnvelopeAcessoryItemID(tEntity.Id, accessoryID, AssemblyID + AsseblyIDSeparator + e.PropertyChanged.Value, ItemIDTextSize, True)
                            Else
                                oSymbolProperty.AddEnvelopeAcessoryItemID(tEntity.Id, accessoryID, e.PropertyChanged.Value, ItemIDTextSize, True)
                            End If
                        Else
                            If AssemblyID <> "" Then
                                oSymbolProperty.AddEnvelopeAcessoryItemID(oEntity.Id, accessoryID, AssemblyID + AsseblyIDSeparator + e.PropertyChanged.Value, ItemIDTextSize, True)
                            Else
                                oSymbolProperty.AddEnvelopeAcessoryItemID(oEntity.Id, accessoryID, e.PropertyChanged.Value, ItemIDTextSize, True)
                            End If
                        End If
                    End If
                    ' Only the balloon drawing runs in its own transaction. Any exception aborts
                    ' just that transaction and is swallowed, so the save step below still runs.
                    Using tr As Transaction = oDocument.Database.TransactionManager.StartTransaction
                        Try
                            If oSymbolProperty.IsRefEditMode(oDocument) Then
                                oSymbolProperty.DrawEnvelopeAccssryBalloon(tr, CType(tEntity, Polyline), "AccessoryID" & accessoryID.ToString, BalloonType)
                            Else
                                oSymbolProperty.DrawEnvelopeAccssryBalloon(tr, CType(oEntity, Polyline), "AccessoryID" & accessoryID.ToString, BalloonType)
                            End If
                            tr.Commit()
                        Catch ex As System.Exception
                            tr.Abort()
                        End Try
                    End Using

                Else
                    ' Hiding an accessory keeps its text object but makes it invisible, and
                    ' removes its balloon.
                    If oSymbolProperty.IsRefEditMode(oDocument) Then
                        oSymbolProperty.ShowHideEnvelopeDisplayText(tEntity.Id, e.AccessryChanged.NameID, False)
                        oSymbolProperty.DeleteAccssryBalloon(tEntity.Id, e.AccessryChanged.NameID)
                    Else
                        oSymbolProperty.ShowHideEnvelopeDisplayText(oEntity.Id, e.AccessryChanged.NameID, False)
                        oSymbolProperty.DeleteAccssryBalloon(oEntity.Id, e.AccessryChanged.NameID)
                    End If
                End If
                ' The item ID is saved whether the accessory is shown or hidden, and the raw value
                ' is stored without the assembly prefix.
                If oSymbolProperty.IsRefEditMode(oDocument) Then
                    oSymbolProperty.SaveEnvelopeAccessoryItemID(tEntity, e.AccessryChanged.NameID, e.PropertyChanged.Value)
                Else
                    oSymbolProperty.SaveEnvelopeAccessoryItemID(oEntity, e.AccessryChanged.NameID, e.PropertyChanged.Value)
                End If
            Else
                ' For ordinary symbols the text is created or updated even when it is hidden, so
                ' it already holds the right value when it is later made visible.
                If oSymbolProperty.DisplayTextExist(oEntity.Id, e.AccessryChanged.NameID) Then
                    'its already added
                    If AssemblyID <> "" And e.PropertyChanged.Value <> "" Then
                        oSymbolProperty.UpdateAccessoryItemID(oEntity.Id, e.AccessryChanged.NameID, AssemblyID + AsseblyIDSeparator + e.PropertyChanged.Value)
                    Else
                        oSymbolProperty.UpdateAccessoryItemID(oEntity.Id, e.AccessryChanged.NameID, e.PropertyChanged.Value)
                    End If
                Else
                    If AssemblyID <> "" Then
                        oSymbolProperty.AddAccessoryItemIDText(oEntity.Id, accessoryID, AssemblyID + AsseblyIDSeparator + e.PropertyChanged.Value, ItemIDTextSize, True)
                    Else
                        oSymbolProperty.AddAccessoryItemIDText(oEntity.Id, accessoryID, e.PropertyChanged.Value, ItemIDTextSize, True)
                    End If
                End If
                ' The balloon follows the text: drawn when the accessory is visible, deleted when
                ' it is hidden.
                If accessoryVisible Then
                    'display text and make it visible
                    oSymbolProperty.ShowHideDisplayText(oEntity.Id, e.AccessryChanged.NameID, True)
                    oSymbolProperty.DrawAccssryBalloon(oEntity.Id, False, "AccessoryID" & accessoryID.ToString, False)
                Else
                    'hide the text
                    oSymbolProperty.ShowHideDisplayText(oEntity.Id, e.AccessryChanged.NameID, False)
                    'Delete balloon
                    oSymbolProperty.DeleteAccssryBalloon(oEntity.Id, e.AccessryChanged.NameID)
                End If
                If UseAccessDict Then
                    oSymbolProperty.SaveAccessoryItemID(oEntity, e.AccessryChanged.NameID, e.PropertyChanged.Value, ocomponentdata, accessdict, UseAccessDict)
                Else
                    oSymbolProperty.SaveAccessoryItemID(oEntity, e.AccessryChanged.NameID, e.PropertyChanged.Value, ocomponentdata)
                End If
            End If
            ' The last used item ID is recorded only for non-port symbols whose accessory item ID
            ' is not blank, and only when accessory IDs are not numbered per component. It reads
            ' AccessryChanged.ItemID, not PropertyChanged.Value.
            If Not oSymbolProperty.IsPortSymbol(oEntity) And e.AccessryChanged.ItemID.Value.Trim <> String.Empty Then
                If Not objsettingsutilty.DisplayAccessoryItemIDAsPerComponent Then
                    CUtility.SaveLastItemIDUsed(e.AccessryChanged.ItemID.Value, oDocument)
                End If
            End If
            ' The screen is redrawn before the active system is updated from the entity's
            ' ObjectId, so both views reflect the saved value.
            oDocument.Editor.UpdateScreen()
            Dim oPID As ObjectId = oEntity.ObjectId
            HyDrawObjectsManager.UpdateActiveHyDrawSystem(oPID, oSymbolProperty, oConnectionProperty)
        End Using
    End Sub
    ''' <summary>
    ''' Stores a changed accessory data property on the symbol or envelope without changing any text
    ''' or balloon.
    ''' </summary>
    Private Sub oHydrwSystem_ObjectAccesryModelDataChanged(sender As Object, e As ObjectAccesryChangedEventArgs) Handles oHydrwSystem.ObjectAccesryModelDataChanged
        If oacc IsNot Nothing Then
            If oacc.Tag Is Nothing Then
                Exit Sub
            End If
        End If
        ' Changes raised during PURGEPROPS or PURGEPRICE are ignored.
        If oDocument.CommandInProgress.ToUpper.Equals("PURGEPROPS") Then
            Exit Sub
        End If
        If oDocument.CommandInProgress.ToUpper.Equals("PURGEPRICE") Then
            Exit Sub
        End If

        Using doclock As DocumentLock = oDocument.LockDocument(DocumentLockMode.ProtectedAutoWrite, "EditProperty", "EditProperty", False)
            Dim ObjectHandle As String = e.ObjectChanged.Symbol.ShapeID
            Dim oEntity As Entity = GetEntityFromHandle(ObjectHandle)
            If oSymbolProperty.IsEnvelope(oEntity) Then
                oSymbolProperty.SaveEnvelopeAccessoryProperty(oEntity, e.AccessryChanged.NameID, e.PropertyChanged)
            Else
                oSymbolProperty.SaveAccessoryProperty(oEntity, e.AccessryChanged.NameID, e.PropertyChanged)
            End If
            oDocument.Editor.UpdateScreen()
            Dim oPID As ObjectId = oEntity.ObjectId
            HyDrawObjectsManager.UpdateActiveHyDrawSystem(oPID, oSymbolProperty, oConnectionProperty)
        End Using
    End Sub

    ''' <summary>
    ''' Reacts to a symbol's assembly ID edit by storing the new ID and rewriting the item ID and
    ''' accessory texts built from it. Nothing is done when the new value equals the stored one.
    ''' </summary>
    Private Sub oHydrwSystem_ObjectAssemblyIDChanged(sender As Object, e As ObjectPropertyChangedEventArgs) Handles oHydrwSystem.ObjectAssemblyIDChanged
        If oDocument.CommandInProgress.ToUpper.Equals("ASSIGNITEMID") Then
            Exit Sub
        End If
        If oDocument.CommandInProgress.ToUpper.Equals("ASSIGNHOSEID") Then
            Exit Sub
        End If
        Using doclock As DocumentLock = oDocument.LockDocument(DocumentLockMode.ProtectedAutoWrite, "EditProperty", "EditProperty", False)
            Dim ObjectHandle As String = e.ObjectChanged.Symbol.ShapeID
            Dim oEntity As Entity = GetEntityFromHandle(ObjectHandle)
            ' The old assembly ID is read from the entity before the update call overwrites it,
            ' because UpdateDrawingItemIDAsperAssemblyID needs it to strip the old prefix.
            Dim oldAssemblyID As String = oSymbolProperty.GetAssemblyID(oEntity.ObjectId)
            If oldAssemblyID <> e.PropertyChanged.Value Then
                ' The item ID is taken from the event's symbol before the update, so the rewrite
                ' starts from the pre-change text.
                Dim olditeID As String = e.ObjectChanged.Symbol.ItemID.value
                If oSymbolProperty.IsEnvelope(oEntity) Then
                    oSymbolProperty.UpadateEnvelopeAssemblyID(oEntity, e.PropertyChanged.Value, e.PropertyChanged)
                Else
                    oSymbolProperty.UpadateAssemblyID(oEntity, e.PropertyChanged.Value, e.PropertyChanged)
                End If
                UpdateDrawingItemIDAsperAssemblyID(oEntity, oldAssemblyID, e.PropertyChanged.Value, olditeID)
                oDocument.Editor.UpdateScreen()
                Dim oPID As ObjectId = oEntity.ObjectId
                HyDrawObjectsManager.UpdateActiveHyDrawSystem(oPID, oSymbolProperty, oConnectionProperty)
            End If
            ' The entity is disposed on both paths, changed or not, while the document is still
            ' locked.
            oEntity.Dispose()
        End Using
    End Sub

    ''' <summary>
    ''' Rewrites the displayed item ID and accessory IDs so they carry the new assembly prefix, then
    ''' redraws balloons. mvrItemID, when given, replaces the item ID read from the entity. Balloons
    ''' are redrawn even when assembly IDs are not displayed.
    ''' </summary>
    Private Sub UpdateDrawingItemIDAsperAssemblyID(ByVal oEntity As Entity, ByVal oldAsseyID As String, ByVal NewValue As String, Optional ByVal mvrItemID As String = "")

        ' The two separators swap together. By default the item ID is written as assembly "."
        ' item. With the hyphen setting AssemblyIDSeparator becomes "." and the item ID is written
        ' with "-", and ItemIDAsseblyIDSeparator, also "-", goes on to the accessories.
        Dim AssemblyIDSeparator As String = "-"
        Dim ItemIDAsseblyIDSeparator As String = "."
        If objsettingsutilty Is Nothing Then
            objsettingsutilty = CUtility.ReadData(oDocument)
        End If
        If objsettingsutilty.DisplayAssemblyID Then
            If objsettingsutilty.ItemIDSeparator = Settings.EnumItemIDSeparator.kDash Then
                AssemblyIDSeparator = "."
                ItemIDAsseblyIDSeparator = "-"
            End If
            Dim NewItemID As String = String.Empty
            Dim oItemID As String = String.Empty
            If mvrItemID.Trim = "" Then
                oItemID = oSymbolProperty.GetItemID(oEntity.ObjectId)
            Else
                oItemID = mvrItemID
            End If

            ' A non-empty new value replaces the old prefix or adds one. For example, with the
            ' hyphen setting, old "A1", new "B2" and item "A1-07" gives "07", then "B2-07"; item
            ' "07" without the prefix gives "B2-07".
            If NewValue.Trim <> "" Then
                If AssemblyIDSeparator = "." Then
                    If oItemID.StartsWith(oldAsseyID.ToString + "-") Then
                        Dim id As String = oItemID.Replace(oldAsseyID + "-", "")
                        NewItemID = NewValue.Trim + "-" + id
                    Else
                        NewItemID = NewValue.Trim + "-" + oItemID
                    End If

                Else
                    If oItemID.StartsWith(oldAsseyID.ToString + ".") Then
                        Dim id As String = oItemID.Replace(oldAsseyID + ".", "")
                        NewItemID = NewValue.Trim + "." + id
                    Else
                        NewItemID = NewValue.Trim + "." + oItemID
                    End If

                End If
                ' DisplayAssemblyID is already known to be True here, and NewItemID always
                ' contains at least NewValue and the separator, so this test always passes.
                If objsettingsutilty.DisplayAssemblyID And NewItemID <> String.Empty Then
                    ChangeItemIdDispType(oEntity.ObjectId, NewItemID)
                End If
            Else
                ' A blank new value only strips the old prefix. For example, "A1.07" becomes "07",
                ' and an ID without the prefix is written back unchanged.
                If AssemblyIDSeparator = "." Then
                    If oItemID.StartsWith(oldAsseyID.ToString + "-") Then
                        Dim id As String = oItemID.Replace(oldAsseyID + "-", "")
                        NewItemID = id
                    Else
                        NewItemID = oItemID
                    End If

                Else
                    If oItemID.StartsWith(oldAsseyID.ToString + ".") Then
                        Dim id As String = oItemID.Replace(oldAsseyID + ".", "")
                        NewItemID = id
                    Else
                        NewItemID = oItemID
                    End If

                End If
                ChangeItemIdDispType(oEntity.ObjectId, NewItemID)
            End If
            ' The comparison is untrimmed, so a new value differing from the old one only by
            ' spaces still rewrites the accessories.
            If NewValue <> oldAsseyID Then
                UpdateAccessoryItemIDAsperAssemblyID(oEntity, ItemIDAsseblyIDSeparator, NewValue)
            End If
        End If

        oSymbolProperty.ReDrawSymbolsBalloons(oEntity.ObjectId, True, False)
    End Sub


    ''' <summary>
    ''' Rewrites every accessory text of the entity with the new assembly prefix, applies one shared
    ''' visibility to all of them, and redraws their balloons when visible. Balloon names are built
    ''' from the loop index, so accessory N is drawn as "AccessoryIDN".
    ''' </summary>
    Private Sub UpdateAccessoryItemIDAsperAssemblyID(ByVal oEntity As Entity, ByVal AssemblyIDSeparator As String, ByVal NewValue As String)

        Dim accessories As Accessories
        accessories = oSymbolProperty.ReadAccessory(oEntity)
        Dim OId As ObjectId = oEntity.ObjectId
        Dim isVisible As Boolean = False

        If oSymbolProperty.IsEnvelope(oEntity) Then
            ' For envelopes the visibility of "AccessoryID0" is used for every accessory. Entities
            ' not included in the part list always have their accessory texts hidden.
            isVisible = oSymbolProperty.IsEnvelopePropertyVisible(CType(oEntity, Polyline), "AccessoryID0")
            If Not oSymbolProperty.IsIncludedinPartList(oEntity) Then
                isVisible = False
            End If
            For accessoryID As Integer = 0 To accessories.Count - 1
                ' Envelope texts get the prefix even when the accessory's own item ID is empty,
                ' giving for example "B2-". Ordinary symbols below skip the prefix for empty
                ' accessory IDs.
                If NewValue <> String.Empty Then
                    oSymbolProperty.UpdateEnvelopeDisplayText(OId, accessories.Item(accessoryID).NameID, NewValue + AssemblyIDSeparator + accessories.Item(accessoryID).ItemID.Value)
                Else
                    oSymbolProperty.UpdateEnvelopeDisplayText(OId, accessories.Item(accessoryID).NameID, accessories.Item(accessoryID).ItemID.Value)
                End If
                oSymbolProperty.ShowHideEnvelopeDisplayText(OId, accessories.Item(accessoryID).NameID, isVisible)
                If isVisible Then
                    oSymbolProperty.DrawEnvelopeAccssryBalloon(OId, "AccessoryID" + accessoryID.ToString, oSymbolProperty.GetBalloonType(OId, False, False))
                End If
            Next
        Else
            isVisible = oSymbolProperty.IsAccessoryIDVisible(OId)
            If Not oSymbolProperty.IsIncludedinPartList(oEntity) Then
                isVisible = False
            End If
            For accessoryID As Integer = 0 To accessories.Count - 1
                If NewValue <> String.Empty And accessories.Item(accessoryID).ItemID.Value <> "" Then
                    oSymbolProperty.UpdateAccessoryItemID(OId, accessories.Item(accessoryID).NameID, NewValue + AssemblyIDSeparator + accessories.Item(accessoryID).ItemID.Value)
                Else
                    oSymbolProperty.UpdateAccessoryItemID(OId, accessories.Item(accessoryID).NameID, accessories.Item(accessoryID).ItemID.Value)
                End If
                oSymbolProperty.ShowHideDisplayText(OId, accessories.Item(accessoryID).NameID, isVisible)
                If isVisible Then
                    ' Children of a valid subsystem have their accessory balloons drawn through
                    ' the subsystem-specific call; all other symbols use the general one.
                    If oSymbolProperty.IsValidSubSystem(oEntity) Then
                        oSymbolProperty.DrawAccssryBalloonForSubsystemChild(OId, "AccessoryID" + accessoryID.ToString)
                    Else
                        oSymbolProperty.DrawAccssryBalloon(OId, True, "AccessoryID" + accessoryID.ToString, False)
                    End If
                End If
            Next
        End If
    End Sub


End Class
End Namespace

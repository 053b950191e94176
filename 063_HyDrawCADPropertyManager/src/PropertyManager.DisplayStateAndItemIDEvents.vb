Imports HyDrawSystem
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.DatabaseServices
Imports HyDrawCAD2024_Utility
Imports CalvaTec
Imports HyDrawUnitConverter
Imports System.Math
Imports HyDrawCAD_CommonFunction
Imports HyDrawControls
Imports ObvaRia
Imports HyDrawCAD_ObjectsManager
Imports HyDrawCAD_Connections
Namespace Global.HyDrawCAD_PropertyManager

Partial Public Class PropertyManager
    Inherits System.Windows.Forms.UserControl


#Region "Variables"
#End Region


    ''' <summary>
    ''' Event handler for changing hydrw property on user command with in HyDrawSystem Property Grid
    ''' </summary>
    Private Sub oHydrwSystem_ObjectDisplayStateChanged(ByVal sender As Object, ByVal e As ObjectDiaplayStateChangedEventArgs) Handles oHydrwSystem.ObjectDisplayStateChanged
        ' The command name is upper-cased before comparing, so the match ignores case. While
        ' SHOWHIDEPROPS is running, the handler returns before locking or editing anything.
        If (oDocument.CommandInProgress.ToUpper.Equals("SHOWHIDEPROPS")) Then
            Exit Sub
        End If
        ' Every drawing edit below happens inside a protected auto-write lock. The Using block
        ' releases the lock when the handler leaves, including on an exception.
        Using oDocument.LockDocument(Autodesk.AutoCAD.ApplicationServices.DocumentLockMode.ProtectedAutoWrite, "EditProperty", "EditProperty", False)
            Dim shapeid As String = e.ObjectChanged.Symbol.ShapeID
            ' The symbol's shape ID is a handle string, resolved back to the drawing entity
            ' whose labels and balloons are changed.
            Dim oEnt As Entity = GetEntityFromHandle(shapeid)
            ' Settings are read from the document only while the cached objsettingsutilty is
            ' Nothing; later events reuse the cached copy.
            If (objsettingsutilty Is Nothing) Then
                objsettingsutilty = CUtility.ReadData(oDocument)
            End If
            Dim textHeight As Double = objsettingsutilty.DisplayTextSize
            ' Gap passed to AddDisplayProperties when a new label is created: 5 in millimetre
            ' drawings, and 5 / 25.4 ≈ 0.197 when the drawing unit is inches.
            Dim ungap As Double = 5
            If objsettingsutilty.DrawingUnit = Settings.EnumUnitType.Inch Then
                ungap = 5 / 25.4
            End If
            Dim result As Integer

            ' Each accessory gets its own label, keyed by the internal name plus the
            ' accessory's index. Two accessories give Count 2, result 1, and keys
            ' "AccessoryID0" and "AccessoryID1". With no accessories, result is -1 and the
            ' loop body never runs.
            If (e.PropertyChanged.InternalName = "AccessoryID") Then
                result = e.ObjectChanged.Accessories.count - 1
                For i As Integer = 0 To result
                    ' Connectors act only when the property becomes visible: an existing label
                    ' is shown again, or a missing one is created from the accessory's ItemID
                    ' value with 0.25 as the last argument. Hiding leaves connector labels
                    ' alone in this branch.
                    If (oSymbolProperty.IsHyDrawConnector(oEnt) = True) Then
                        If (e.PropertyChanged.Visible = DisplayState.Visible) Then
                            If (oSymbolProperty.DisplayTextExist(oEnt.Id, e.PropertyChanged.InternalName & CStr(i))) Then
                                oSymbolProperty.ShowHideDisplayText(oEnt.Id, e.PropertyChanged.InternalName & CStr(i), CUInt(e.PropertyChanged.Visible))
                            Else
                                oSymbolProperty.AddOtherDisplayPropertyText(oEnt.Id, e.PropertyChanged.DispalyName & CStr(i), e.PropertyChanged.InternalName & CStr(i),
                                                 e.ObjectChanged.Accessories.Item(i).ItemID.Value, textHeight, True, 0.25)
                            End If
                        Else
                        End If
                    ElseIf (oSymbolProperty.IsEnvelope(oEnt) = True) Then
                        ' Envelopes use their own existence check and show/hide calls. A
                        ' missing label is created only when showing, and hiding a missing
                        ' label does nothing.
                        If (e.PropertyChanged.Visible = DisplayState.Visible) Then
                            If (oSymbolProperty.EnvelopeDisplayTextExist(oEnt.Id, e.PropertyChanged.InternalName & CStr(i))) Then
                                oSymbolProperty.ShowHideEnvelopeDisplayText(oEnt.Id, e.PropertyChanged.InternalName & CStr(i), True)
                            Else
                                oSymbolProperty.AddEnvelopeAcessoryItemID(oEnt.Id, i, e.ObjectChanged.Accessories.Item(i).ItemID.Value,
                                                textHeight, True)
                            End If
                        Else
                            If (oSymbolProperty.EnvelopeDisplayTextExist(oEnt.Id, e.PropertyChanged.InternalName & CStr(i))) Then
                                oSymbolProperty.ShowHideEnvelopeDisplayText(oEnt.Id, e.PropertyChanged.InternalName & CStr(i), False)
                            Else
                            End If
                        End If
                    Else
                        ' For other symbols the same existence check serves both states. An
                        ' existing label takes the new visibility, while a missing one is
                        ' created through AddAccessoryItemIDText with the accessory's ItemID
                        ' value.
                        If (oSymbolProperty.DisplayTextExist(oEnt.Id, e.PropertyChanged.InternalName & CStr(i))) Then
                            oSymbolProperty.ShowHideDisplayText(oEnt.Id, e.PropertyChanged.InternalName & CStr(i), CUInt(e.PropertyChanged.Visible))
                        Else
                            oSymbolProperty.AddAccessoryItemIDText(oEnt.Id, i, e.ObjectChanged.Accessories.Item(i).ItemID.Value, textHeight, True)
                        End If
                    End If
                    ' The accessory balloon follows the new visibility for every entity kind,
                    ' keyed like the label. It is drawn with the accessory balloon type from
                    ' settings when shown and deleted when hidden.
                    If (e.PropertyChanged.Visible = DisplayState.Visible) Then
                        oSymbolProperty.DrawAccssryBalloon(oEnt.Id, "AccessoryID" & CStr(i), objsettingsutilty.AccessoryBalloonType)
                    Else
                        oSymbolProperty.DeleteAccssryBalloon(oEnt.Id, "AccessoryID" & CStr(i))

                    End If
                Next
            ElseIf e.PropertyChanged.InternalName = "ItemID" Then
            ElseIf e.PropertyChanged.InternalName = "FerruleNumber" Then
                ' The ferrule number has a single unindexed label. An existing label takes the
                ' new visibility. A missing one is created from the symbol's FerruleID value
                ' with 0.2 as the last argument.
                If (oSymbolProperty.DisplayTextExist(oEnt.Id, e.PropertyChanged.InternalName) = True) Then
                    oSymbolProperty.ShowHideDisplayText(oEnt.Id, e.PropertyChanged.InternalName, CUInt(e.PropertyChanged.Visible))
                Else
                    Dim FerruleID As String = String.Empty
                    FerruleID = e.ObjectChanged.Symbol.FerruleID.Value
                    oSymbolProperty.AddOtherDisplayPropertyText(oEnt.Id, e.PropertyChanged.DispalyName, e.PropertyChanged.InternalName,
                                                   FerruleID, textHeight, True, 0.2)
                End If
            Else
                ' strGroup stays empty and is passed as the group argument when
                ' AddDisplayProperties creates a label.
                Dim strGroup As String = String.Empty
                ' For connectors, the property is looked up in ModelData first and DesignData
                ' second, and the first match has its displayed value refreshed. If neither
                ' holds the name, no value is refreshed, but the label visibility is still
                ' applied.
                If (oSymbolProperty.IsHyDrawConnector(oEnt) = True) Then
                    Dim oPropertySpec As PropertySpec
                    Dim conObj As Connection = e.ObjectChanged
                    If (conObj.ModelData.PropertyExists(e.PropertyChanged.InternalName)) Then
                        oPropertySpec = conObj.ModelData.Item(e.PropertyChanged.InternalName)
                        oConnectionProperty.UpdateDisplayPropertyValue(conObj, oEnt.ObjectId, oPropertySpec)
                    ElseIf (conObj.DesignData.PropertyExists(e.PropertyChanged.InternalName)) Then
                        oPropertySpec = conObj.DesignData.Item(e.PropertyChanged.InternalName)
                        oConnectionProperty.UpdateDisplayPropertyValue(conObj, oEnt.ObjectId, oPropertySpec)
                    End If
                    oConnectionProperty.ShowHideDisplayText(oEnt, e.PropertyChanged, CUInt(e.PropertyChanged.Visible))

                ElseIf (oSymbolProperty.IsEnvelope(oEnt)) Then
                    Dim oNewData As Entity = Nothing
                    ' The child data is read relative to the parent origin only in
                    ' reference-edit mode. When that yields an entity, the "New" show/hide
                    ' variant works on it; otherwise oNewData stays Nothing and oEnt is used.
                    If (oSymbolProperty.IsRefEditMode(oDocument)) Then
                        oNewData = oSymbolProperty.ReadChildDataUsingParentOrigin(oEnt, oDocument)
                    End If
                    If (e.PropertyChanged.Visible = DisplayState.Visible) Then
                        If (oNewData IsNot Nothing) Then
                            oSymbolProperty.ShowHideEnvelopeDisplayTextNew(oNewData, e.PropertyChanged, True, e.PropertyChanged.InternalName)

                        Else
                            oSymbolProperty.ShowHideEnvelopeDisplayText(oEnt, e.PropertyChanged, True)
                        End If

                    Else
                        If (oNewData IsNot Nothing) Then
                            oSymbolProperty.ShowHideEnvelopeDisplayTextNew(oNewData, e.PropertyChanged, False, e.PropertyChanged.InternalName)

                        Else
                            oSymbolProperty.ShowHideEnvelopeDisplayText(oEnt, e.PropertyChanged, False)
                        End If

                    End If
                Else

                    ' For plain symbols, an existing label has its value refreshed before its
                    ' visibility is set, so a re-shown label carries the current value. A
                    ' missing label is built by AddDisplayProperties from the entity's
                    ' component type, its application type ID and the cached settings.
                    If (oSymbolProperty.DisplayTextExist(oEnt.Id, e.PropertyChanged.InternalName)) Then
                        oSymbolProperty.UpdateDisplayPropertyValue((e.ObjectChanged), oEnt.ObjectId, e.PropertyChanged.InternalName)
                        oSymbolProperty.ShowHideDisplayText(oEnt.Id, e.PropertyChanged.InternalName, CUInt(e.PropertyChanged.Visible))
                    Else
                        Dim componentname As String = oSymbolProperty.GetComponentType(oEnt)
                        Dim AppTypeID As Integer = oSymbolProperty.GetApplicationTypeID(oEnt)
                        oSymbolProperty.AddDisplayProperties(oEnt.Id, e.PropertyChanged.InternalName, AppTypeID, componentname,
                                                       textHeight, ungap, True, strGroup, False, False, False, objsettingsutilty)

                    End If
                End If
            End If
            ' Whichever branch ran, the screen is redrawn and UpdateActiveHyDrawSystem
            ' receives the entity's ObjectId together with both property helpers.
            oDocument.Editor.UpdateScreen()
            HyDrawObjectsManager.UpdateActiveHyDrawSystem(oEnt.ObjectId, oSymbolProperty, oConnectionProperty)
        End Using
    End Sub


    ''' <summary>
    ''' Handles a new item ID entered for an object. The handler returns at once while
    ''' ASSIGNITEMID or ASSIGNHOSEID is running, compared case-insensitively, or while the
    ''' objects manager reports an update in progress.
    ''' </summary>
    Private Sub oHydrwSystem_ObjectItemIDChanged(ByVal sender As Object, ByVal e As ObjectPropertyChangedEventArgs) Handles oHydrwSystem.ObjectItemIDChanged
        If (oDocument.CommandInProgress.ToUpper.Equals("ASSIGNITEMID")) Then
            Exit Sub
        ElseIf (oDocument.CommandInProgress.ToUpper.Equals("ASSIGNHOSEID")) Then
            Exit Sub
        ElseIf (HyDrawCAD_ObjectsManager.HyDrawObjectsManager.UpdateInProgress = True) Then
            Exit Sub
        End If
        Using oDocument.LockDocument(Autodesk.AutoCAD.ApplicationServices.DocumentLockMode.ProtectedAutoWrite, "EditProperty", "EditProperty", False)
            oSymbolProperty = New SymbolProperty(oDocument)
            oSymbolProperty.CommandInProgress = CommandInProgress
            Dim shapeid As String = e.ObjectChanged.Symbol.ShapeID
            Dim oEnt As Entity = GetEntityFromHandle(shapeid)
            If (objsettingsutilty Is Nothing) Then
                objsettingsutilty = CUtility.ReadData(oDocument)
            End If

            ' The new ID comes from the changed property's value, while e.OldValue still holds
            ' the previous ID. Accessory IDs need both values to be renumbered.
            Dim newItemID As String = e.PropertyChanged.Value
            Dim eObject = e.ObjectChanged

            ' Block references are treated as symbols and polylines as envelopes or
            ' connectors. Any other entity type skips straight to the screen refresh and grid
            ' update at the end.
            If TypeOf (oEnt) Is BlockReference Then
                Dim assmblyID As String = oSymbolProperty.GetAssemblyID(oEnt.ObjectId)
                ' When the symbol has a non-blank assembly ID and settings display assembly
                ' IDs, the drawing item ID is rebuilt through
                ' UpdateDrawingItemIDAsperAssemblyID, with the assembly ID passed twice.
                ' Otherwise the ID is written directly. Both paths then move accessory IDs
                ' from the old value to the new one.
                If assmblyID.Trim <> "" And objsettingsutilty.DisplayAssemblyID = True Then
                    UpdateDrawingItemIDAsperAssemblyID(oEnt, assmblyID, assmblyID, newItemID)
                    UpdateAccessoryIDOnItemIDUpdate(oEnt, eObject, e.OldValue, newItemID)
                Else
                    oSymbolProperty.UpadateItemID(oEnt, newItemID)
                    UpdateAccessoryIDOnItemIDUpdate(oEnt, eObject, e.OldValue, newItemID)
                End If
                ' Clearing the item ID on a valid subsystem deletes its item ID balloon.
                If newItemID = "" And oSymbolProperty.IsValidSubSystem(oEnt) Then
                    Dim balltype As Settings.EnumBalloonType = objsettingsutilty.SubSystemBalloonType
                    oSymbolProperty.DeleteItemIdBalloon(oEnt)
                End If

                ' The last-used ID is saved only for non-port symbols with a non-blank new ID.
                ' In the assembly case it is saved without the entity; otherwise it is saved
                ' with the entity's Id.
                If oSymbolProperty.IsPortSymbol(oEnt) = False And newItemID.Trim <> String.Empty Then
                    If assmblyID.Trim <> "" And objsettingsutilty.DisplayAssemblyID = True Then
                        CUtility.SaveLastItemIDUsed(newItemID, oDocument)
                    Else
                        CUtility.SaveLastItemIDUsed(oEnt.Id, newItemID, oDocument)
                    End If


                    If (objsettingsutilty Is Nothing) Then
                        objsettingsutilty = CUtility.ReadData(oDocument)
                    End If
                    ' With ISO naming, the prefix is everything before the last dot. "2.3.15"
                    ' gives index 3 and prefix "2.3". "15" (index -1) and ".15" (index 0) both
                    ' give an empty prefix, which is still saved.
                    If (objsettingsutilty.NamingStyle = Settings.EnumNamingStyle.kISOStyle) Then
                        Dim assemblyPrefix As String = String.Empty
                        Dim index As Integer
                        index = newItemID.LastIndexOf(".")
                        If (index > 0) Then
                            assemblyPrefix = newItemID.Substring(0, index)
                        End If
                        CUtility.SaveISOPrefix(assemblyPrefix, oDocument)
                    End If
                End If


                ' In reference-edit mode, the balloon type is read from the child entity and
                ' passed explicitly to DrawBalloon, and the child entity is disposed
                ' afterwards. Outside that mode, or when no child entity is read, the overload
                ' without a type is used.
                If (oSymbolProperty.IsRefEditMode(oDocument) = True) Then
                    Dim Etnt As Entity = oSymbolProperty.ReadChildDataUsingParentOrigin(oEnt, oDocument)
                    If (Etnt IsNot Nothing) Then
                        Dim balloonType As Settings.EnumBalloonType = oSymbolProperty.GetBalloonType(Etnt.Id, False, False)
                        oSymbolProperty.DrawBalloon(oEnt.Id, balloonType, False)
                        Etnt.Dispose()
                    Else
                        oSymbolProperty.DrawBalloon(oEnt.Id, False)
                    End If
                Else
                    oSymbolProperty.DrawBalloon(oEnt.Id, False)
                End If

                ' A subsystem passes its assembly ID down to its children, then the drawing is
                ' regenerated. The entity is then marked as graphics-modified, upgraded to
                ' write if needed and downgraded afterwards. Any exception in that last step
                ' is ignored.
                If (oSymbolProperty.IsValidSubSystem(oEnt)) Then
                    oSymbolProperty.UpadateSubSystemChildAssemblyID(oEnt.Id)
                    oDocument.Editor.Regen()
                    Try
                        If Not oEnt.IsWriteEnabled Then
                            oEnt.UpgradeOpen()
                        End If
                        oEnt.RecordGraphicsModified(True)
                        oEnt.DowngradeOpen()
                    Catch
                    End Try
                End If

            ElseIf (TypeOf (oEnt) Is Polyline) Then
                ' The property is marked visible before any polyline update, so the label
                ' calls below see it as shown.
                e.PropertyChanged.Visible = True
                ' Envelope text and the internal value are updated either on the
                ' reference-edit child (disposed afterwards) or on oEnt itself. The label is
                ' shown only for a non-empty value. The last-used ID is saved for every
                ' envelope, even when the new value is empty.
                If (oSymbolProperty.IsEnvelope(oEnt)) Then
                    Dim Etnt As Entity = Nothing
                    If (oSymbolProperty.IsRefEditMode(oDocument) = True) Then
                        Etnt = oSymbolProperty.ReadChildDataUsingParentOrigin(oEnt, oDocument)
                    End If
                    If (Etnt IsNot Nothing) Then
                        oSymbolProperty.UpdateEnvelopeDisplayTextNew(Etnt.ObjectId, e.PropertyChanged.InternalName, e.PropertyChanged.Value)
                        If (e.PropertyChanged.Value <> String.Empty) Then
                            oSymbolProperty.ShowHideEnvelopeDisplayText(Etnt, e.PropertyChanged, True)
                        End If
                        oSymbolProperty.UpadateInternalPropertyValue(Etnt, e.PropertyChanged)
                        UpdateAccessoryIDOnItemIDUpdate(Etnt, eObject, e.OldValue, newItemID)
                        Etnt.Dispose()
                    Else
                        oSymbolProperty.UpdateEnvelopeDisplayText(oEnt.ObjectId, e.PropertyChanged.InternalName, e.PropertyChanged.Value)
                        If (e.PropertyChanged.Value <> String.Empty) Then
                            oSymbolProperty.ShowHideEnvelopeDisplayText(oEnt, e.PropertyChanged, True)
                        End If
                        oSymbolProperty.UpadateInternalPropertyValue(oEnt, e.PropertyChanged)
                        UpdateAccessoryIDOnItemIDUpdate(oEnt, eObject, e.OldValue, newItemID)
                    End If
                    CUtility.SaveLastItemIDUsed(newItemID, oDocument)
                Else
                    ' Other polylines are handled as connections. The internal value is
                    ' stored, then the label is shown for a non-empty value and hidden for an
                    ' empty one.
                    oConnectionProperty.UpadateInternalPropertyValue(oEnt, e.PropertyChanged)
                    If (e.PropertyChanged.Value <> String.Empty) Then
                        oConnectionProperty.ShowHideDisplayText(oEnt, e.PropertyChanged, True)
                    Else
                        oConnectionProperty.ShowHideDisplayText(oEnt, e.PropertyChanged, False)
                    End If
                End If
            End If
            ' Resets the shared command name for both handlers once the edits are applied.
            CommandInProgress = ""
            oDocument.Editor.UpdateScreen()

            HyDrawObjectsManager.UpdateActiveHyDrawSystem(oEnt.ObjectId, oSymbolProperty, oConnectionProperty)
            ' The applied value becomes the old value on the event arguments.
            e.OldValue = e.PropertyChanged.Value

            Try
                ' If nothing is selected in the grid and the changed object is not a
                ' Connection, it becomes the grid's selected object. Any exception here is
                ' ignored.
                If Not TypeOf e.ObjectChanged Is Connection Then
                    If HyDrawPropertyGrid.SelectedObjects Is Nothing Then
                        HyDrawPropertyGrid.SelectedObject = e.ObjectChanged
                    End If
                End If
            Catch

            End Try
        End Using
    End Sub

    ''' <summary>
    ''' Processes pending Windows Forms messages three times in a row.
    ''' </summary>
    Private Sub CallDoEvents()
        Application.DoEvents()
        Application.DoEvents()
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Joins every binary-chunk value in the buffer, in order, into one byte array and converts
    ''' it with ByteArrayToStr; values of other types are skipped. A Nothing buffer, or one with
    ''' no binary chunks, returns an empty string.
    ''' </summary>
    Function GetStrFromBuffer(ByVal myResBuffer As ResultBuffer) As String
        If IsNothing(myResBuffer) Then
            Return String.Empty
        End If
        Dim s_Str As Byte()
        Dim b_Str() As Byte
        Dim sc_Step2 As Integer = 1
        Dim Start As Integer
        Dim Finish As Integer
        Dim bstring As String = String.Empty
        For Each tv As TypedValue In myResBuffer
            ' An exception on one value is swallowed, so that value is skipped and later
            ' chunks are still appended.
            Try
                If tv.TypeCode = CInt(LispDataType.BinaryChunk) Then
                    s_Str = tv.Value
                    ' sc_Step2 equals 1 only before the first chunk, which starts at 0; later
                    ' chunks start at the current array length. For chunks of 127 and 50
                    ' bytes: the first gives Finish 126 and a 127-byte array, and the second
                    ' gives Start 127, Finish 176 and a 177-byte array.
                    If sc_Step2 = 1 Then
                        Start = 0
                        sc_Step2 = 2
                    Else
                        Start = b_Str.Length
                        sc_Step2 = sc_Step2 + 1
                    End If
                    Finish = Start + s_Str.Length - 1
                    ' ReDim Preserve grows the array to Finish + 1 elements and keeps the
                    ' earlier bytes, so CopyTo can write the new chunk after them.
                    ReDim Preserve b_Str(Finish)
                    s_Str.CopyTo(b_Str, Start)
                End If
            Catch ex As System.Exception
            End Try
        Next
        If (Not IsNothing(b_Str)) Then
            bstring = ByteArrayToStr(b_Str)
        End If

        Return bstring
    End Function
End Class
End Namespace

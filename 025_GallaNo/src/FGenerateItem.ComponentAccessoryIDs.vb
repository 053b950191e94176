Imports System.Windows.Forms
Imports HyDrawCAD2024_Utility
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.EditorInput
Imports VestLocalization
Imports ObvaRia


Partial Public Class FGenerateItem
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Renumbers the accessories in two phases. First it fills, per slot, a prefix (SpecCode), a
    ''' running number (AccsCount) and a sub-index for repeated model codes (NumCount). Then it
    ''' visits each distinct symbol once, writes the new IDs into its accessory list and model
    ''' object, and rewrites or adds the ID labels and balloons. Any exception ends the method,
    ''' shows its message and leaves the updates already made in place.
    ''' </summary>
    Private Sub AssignComponentAccessoryID()
        ' AccsCount holds the number, NumCount the sub-index (0 means none) and SpecCode the
        ' optional prefix; all three share the slot index of ArrComponentAccessories.
        Dim AccsCount() As Integer, NumCount() As Integer
        Dim SpecCode() As String
        Dim oModelObject As Object
        Dim oItem As HyDrawSystem.Accessories
        Try
            ' Sized to CompAccryCount, so the highest index equals the last filled slot, which the
            ' pair loop writes as I + 1.
            ReDim Preserve AccsCount(CompAccryCount), NumCount(CompAccryCount), SpecCode(CompAccryCount)
            ' Declared outside the loop because the single-entry branch still sees it at 0, so
            ' there I + 1 addresses slot 1.
            Dim I As Int16 = 0
            If CompAccryCount > 1 Then
                For I = 1 To CompAccryCount - 1
                    If I = 1 Then
                        ' An explicit starting ID becomes slot 1's whole prefix with zero
                        ' counters. The later NumCount = 0 path then writes that prefix alone as
                        ' the ID.
                        If ItemIdStartAt <> String.Empty Then
                            SpecCode(I) = ItemIdStartAt
                            AccsCount(I) = 0
                            NumCount(I) = 0
                        Else
                            ' Otherwise the prefix is the component code only when grouping is on,
                            ' and numbering starts at NumberStartAt.
                            If oHyDwSetting.GroupByComponentCode Then
                                SpecCode(I) = ArrComponentAccessories(I).ComponentCode
                            End If
                            AccsCount(I) = NumberStartAt
                            NumCount(I) = 0
                        End If

                        If OnamingStyle = 0 Then 'component code
                            If ItemIdStartAt <> String.Empty Then
                                ' The field is advanced, so the next slot and the next call
                                ' continue from this value.
                                ItemIdStartAt = HyDrawCAD2024_Utility.CUtility.GetNewItemID(ItemIdStartAt)
                                SpecCode(I + 1) = ItemIdStartAt
                                AccsCount(I + 1) = 0
                                NumCount(I + 1) = 0
                            Else
                                If oHyDwSetting.GroupByComponentCode Then
                                    ' The codes compared are those stored in each symbol's
                                    ' XRecord, while a new prefix comes from the entry's
                                    ' ComponentCode. With NumberStartAt 1 and codes V, V, P, the
                                    ' slots get V1, V2, then P1, because a new code restarts at
                                    ' NumberStartAt, which grouping never advances.
                                    If oSymbolProperty.GetPropertyStoredInXRecord(ArrComponentAccessories(I).SymbolObjID, "ComponentCode") = oSymbolProperty.GetPropertyStoredInXRecord(ArrComponentAccessories(I + 1).SymbolObjID, "ComponentCode") Then
                                        SpecCode(I + 1) = SpecCode(I)
                                        AccsCount(I + 1) = AccsCount(I) + 1
                                        NumCount(I + 1) = 0
                                    Else
                                        SpecCode(I + 1) = ArrComponentAccessories(I + 1).ComponentCode
                                        AccsCount(I + 1) = NumberStartAt
                                        NumCount(I + 1) = 0
                                    End If
                                Else
                                    ' Without grouping the field itself is the counter: starting
                                    ' at 1, slots 1, 2 and 3 get 1, 2 and 3.
                                    NumberStartAt = NumberStartAt + 1
                                    AccsCount(I + 1) = NumberStartAt
                                    NumCount(I + 1) = 0
                                End If
                            End If
                        ElseIf OnamingStyle = 1 Then
                            ' Rewritten because an explicit starting ID left slot 1 at 0. Style 1
                            ' ignores prefixes and explicit IDs, so every slot gets the next
                            ' consecutive number.
                            AccsCount(I) = NumberStartAt
                            NumberStartAt = NumberStartAt + 1
                            AccsCount(I + 1) = NumberStartAt
                            NumCount(I + 1) = 0
                        Else
                            ' Styles 2 to 5: consecutive entries with the same non-empty model
                            ' code, ignoring case, share one number and get rising sub-indexes.
                            If UCase(ArrComponentAccessories(I).ModelCode) = UCase(ArrComponentAccessories(I + 1).ModelCode) And ArrComponentAccessories(I).ModelCode <> "" And ArrComponentAccessories(I + 1).ModelCode <> "" Then
                                If oHyDwSetting.GroupByComponentCode Then
                                    ' The prefix is shared only when the component types also
                                    ' match; the number is shared either way.
                                    If UCase(ArrComponentAccessories(I).ComponentType) = UCase(ArrComponentAccessories(I + 1).ComponentType) And ArrComponentAccessories(I).ComponentType.Trim <> "" And ArrComponentAccessories(I + 1).ComponentType.Trim <> "" Then
                                        SpecCode(I + 1) = SpecCode(I)
                                    Else
                                        SpecCode(I + 1) = ArrComponentAccessories(I + 1).ComponentCode
                                    End If
                                End If
                                ' In the first pass slot 1 opens the run at sub-index 1. Two equal
                                ' models numbered 5 become 5/1 and 5/2, written 5.1 and 5.2 in
                                ' style 4 or 5-1 and 5-2 in style 5.
                                NumCount(I) = NumCount(I) + 1
                                AccsCount(I + 1) = AccsCount(I)
                                NumCount(I + 1) = NumCount(I) + 1
                            Else
                                ' Different model codes fall back to the same rules as style 0
                                ' without an explicit ID.
                                If oHyDwSetting.GroupByComponentCode Then
                                    If oSymbolProperty.GetPropertyStoredInXRecord(ArrComponentAccessories(I).SymbolObjID, "ComponentCode") = oSymbolProperty.GetPropertyStoredInXRecord(ArrComponentAccessories(I + 1).SymbolObjID, "ComponentCode") Then
                                        SpecCode(I + 1) = SpecCode(I)
                                        AccsCount(I + 1) = AccsCount(I) + 1
                                        NumCount(I + 1) = 0
                                    Else
                                        SpecCode(I + 1) = ArrComponentAccessories(I + 1).ComponentCode
                                        AccsCount(I + 1) = NumberStartAt
                                        NumCount(I + 1) = 0
                                    End If
                                Else
                                    NumberStartAt = NumberStartAt + 1
                                    AccsCount(I + 1) = NumberStartAt
                                    NumCount(I + 1) = 0
                                End If
                            End If
                        End If
                    Else
                        ' Later passes repeat the first-pass rules without reseeding.
                        If OnamingStyle = 0 Then 'component code
                            If ItemIdStartAt <> String.Empty Then
                                ItemIdStartAt = HyDrawCAD2024_Utility.CUtility.GetNewItemID(ItemIdStartAt)
                                SpecCode(I + 1) = ItemIdStartAt
                                AccsCount(I + 1) = 0
                                NumCount(I + 1) = 0
                            Else
                                If oHyDwSetting.GroupByComponentCode Then
                                    If oSymbolProperty.GetPropertyStoredInXRecord(ArrComponentAccessories(I).SymbolObjID, "ComponentCode") = oSymbolProperty.GetPropertyStoredInXRecord(ArrComponentAccessories(I + 1).SymbolObjID, "ComponentCode") Then
                                        SpecCode(I + 1) = SpecCode(I)
                                        AccsCount(I + 1) = AccsCount(I) + 1
                                        NumCount(I + 1) = 0
                                    Else
                                        SpecCode(I + 1) = ArrComponentAccessories(I + 1).ComponentCode
                                        AccsCount(I + 1) = NumberStartAt
                                        NumCount(I + 1) = 0
                                    End If
                                Else
                                    NumberStartAt = NumberStartAt + 1
                                    AccsCount(I + 1) = NumberStartAt
                                    NumCount(I + 1) = 0
                                End If
                            End If
                        ElseIf OnamingStyle = 1 Then
                            ' Each further slot takes the next consecutive number.
                            NumberStartAt = NumberStartAt + 1
                            AccsCount(I + 1) = NumberStartAt
                            NumCount(I + 1) = 0
                        Else
                            If UCase(ArrComponentAccessories(I).ModelCode) = UCase(ArrComponentAccessories(I + 1).ModelCode) And ArrComponentAccessories(I).ModelCode <> "" And ArrComponentAccessories(I + 1).ModelCode <> "" Then
                                If oHyDwSetting.GroupByComponentCode Then
                                    If UCase(ArrComponentAccessories(I).ComponentType) = UCase(ArrComponentAccessories(I + 1).ComponentType) And ArrComponentAccessories(I).ComponentType.Trim <> "" And ArrComponentAccessories(I + 1).ComponentType.Trim <> "" Then
                                        SpecCode(I + 1) = SpecCode(I)
                                    Else
                                        SpecCode(I + 1) = ArrComponentAccessories(I + 1).ComponentCode
                                    End If
                                End If
                                If UCase(ArrComponentAccessories(I - 1).ModelCode) <> UCase(ArrComponentAccessories(I).ModelCode) Then
                                    NumCount(I) = NumCount(I) + 1
                                End If
                                AccsCount(I + 1) = AccsCount(I)
                                NumCount(I + 1) = NumCount(I) + 1
                            Else
                                If oHyDwSetting.GroupByComponentCode Then
                                    If oSymbolProperty.GetPropertyStoredInXRecord(ArrComponentAccessories(I).SymbolObjID, "ComponentCode") = oSymbolProperty.GetPropertyStoredInXRecord(ArrComponentAccessories(I + 1).SymbolObjID, "ComponentCode") Then
                                        SpecCode(I + 1) = SpecCode(I)
                                        AccsCount(I + 1) = AccsCount(I) + 1
                                        NumCount(I + 1) = 0
                                    Else
                                        SpecCode(I + 1) = ArrComponentAccessories(I + 1).ComponentCode
                                        AccsCount(I + 1) = NumberStartAt
                                        NumCount(I + 1) = 0
                                    End If
                                Else
                                    NumberStartAt = NumberStartAt + 1
                                    AccsCount(I + 1) = NumberStartAt
                                    NumCount(I + 1) = 0
                                End If
                            End If
                        End If
                    End If
                Next
            ElseIf CompAccryCount = 1 Then
                ' A single entry is seeded directly, since there is nothing to compare it with.
                If Not ItemIdStartAt Is String.Empty Then
                    SpecCode(1) = ItemIdStartAt
                    AccsCount(1) = 0
                    NumCount(1) = 0
                Else
                    If oHyDwSetting.GroupByComponentCode Then
                        SpecCode(I + 1) = ArrComponentAccessories(I + 1).ComponentCode
                    End If
                    AccsCount(1) = NumberStartAt
                    NumCount(1) = 0
                End If
            Else : Exit Sub
            End If
            ' Keyed by the symbol's ObjectId string, so each symbol is processed once even when
            ' several slots belong to it; all of its slots are handled through the inner J loop.
            Dim SystemNameGroup As New Collection
            For rCount = 1 To CompAccryCount
                If Not SystemNameGroup.Contains(ArrComponentAccessories(rCount).SymbolObjID.ToString) Then
                    Dim acObjBlkRef As ObjectId = ArrComponentAccessories(rCount).SymbolObjID
                    ' The accessory list comes from the model object, or from
                    ' ReadSymbolAccessories when the model object has none.
                    oModelObject = GetCompObject(acObjBlkRef)
                    oItem = New HyDrawSystem.Accessories
                    If oModelObject IsNot Nothing Then oItem = oModelObject.Accessories Else oItem = Nothing
                    If oItem Is Nothing Then
                        oItem = ReadSymbolAccessories(oSymbolProperty, acObjBlkRef, acDoc)
                    End If
                    Dim bAccessoryIDVisible As Boolean
                    ' Each accessory on the symbol is paired with the first still-unmarked slot of
                    ' the same symbol and model code.
                    For I = 0 To oItem.Count - 1
                        Dim NewId As String = String.Empty
                        For J = 1 To CompAccryCount
                            If ArrComponentAccessories(J).SymbolObjID = ArrComponentAccessories(rCount).SymbolObjID Then
                                ' Compared exactly here, unlike the case-insensitive comparison in
                                ' the first phase.
                                If CType(oItem(I).ModelData, HyDrawSystem.Properties)("ModelCode").Value = ArrComponentAccessories(J).ModelCode Then
                                    NewId = String.Empty
                                    ' Style 1 example: installation "A", medium "W", circuit "3"
                                    ' and number 5 give "A-W3.5"; an empty installation number
                                    ' drops the "A-".
                                    If OnamingStyle = 1 Then
                                        If installationNumber <> "" Then NewId = NewId & installationNumber & "-"
                                        If MediumCode.Trim <> "" Then NewId = NewId & MediumCode.Trim
                                        NewId = NewId & circuitNumber & "." & AccsCount(J)
                                    Else
                                        ' A non-zero sub-index occurs only for repeated model
                                        ' codes in styles 2 to 5. With grouping the prefix goes
                                        ' first: SpecCode "V", number 5 and sub-index 2 give
                                        ' "V5.2" in style 4.
                                        If NumCount(J) <> 0 Then
                                            If OnamingStyle = 3 Then '5A..A
                                                If oHyDwSetting.GroupByComponentCode Then NewId = SpecCode(J)
                                                NewId = NewId & AccsCount(J) & GetSuffixChar(NumCount(J))
                                            ElseIf OnamingStyle = 4 Then
                                                If oHyDwSetting.GroupByComponentCode Then NewId = SpecCode(J)
                                                NewId = NewId & AccsCount(J) & "." & NumCount(J)
                                            ElseIf OnamingStyle = 5 Then
                                                If oHyDwSetting.GroupByComponentCode Then NewId = SpecCode(J)
                                                NewId = NewId & AccsCount(J) & "-" & NumCount(J)
                                            ElseIf OnamingStyle = 2 Then
                                                If oHyDwSetting.GroupByComponentCode Then NewId = SpecCode(J)
                                                NewId = NewId & AccsCount(J)
                                            End If
                                        Else
                                            ' With an explicit starting ID, SpecCode already holds
                                            ' the whole ID, so no number is appended.
                                            If ItemIdStartAt IsNot String.Empty Then
                                                NewId = SpecCode(J)
                                            Else
                                                If oHyDwSetting.GroupByComponentCode Then NewId = SpecCode(J)
                                                NewId = NewId & AccsCount(J)
                                            End If
                                        End If
                                    End If

                                    ' The check box only guards this list; the model object's
                                    ' entry below is updated whenever a model object exists.
                                    If Me.ChkAssmblyID.Checked = False Then
                                        oItem(I).ItemID.Value = NewId.Trim
                                    End If

                                    If oModelObject IsNot Nothing AndAlso oModelObject.Accessories IsNot Nothing Then
                                        oModelObject.Accessories(oItem(I).NameID).ItemID.Value = NewId.Trim
                                    End If
                                    ' Marks the slot as used, so a second accessory with the same
                                    ' model code on this symbol matches the next slot instead.
                                    ArrComponentAccessories(J).ModelCode = "HyDraw"
                                    Exit For
                                End If
                            End If
                        Next

                    Next

                    'get item id textstyle, textsize, separator, assmblyid text, whether show or hide
                    Dim txtSize As Double = oHyDwSetting.ItemIDTextSize

                    'get id separator
                    Dim sIdSeparator As String = "."
                    ' Joins an assembly or parent ID to the item ID; a dot unless the settings
                    ' choose a dash.
                    If oHyDwSetting.ComponentItemIDSeparator = Settings.EnumItemIDSeparator.eDash Then
                        sIdSeparator = "-"
                    End If

                    'retrieve assembly ID
                    Dim strAssmblyID As String = txtAssemblyID.Text
                    ' For a symbol inside a subsystem, labels can carry the parent subsystem's
                    ' item ID instead of the assembly ID.
                    Dim oParentSubsystemItemId As String = String.Empty
                    If oSymbolProperty.IsChildEntity(acObjBlkRef) = True Then
                        oParentSubsystemItemId = oSymbolProperty.GetParentSubsystemItemID(acObjBlkRef)
                    End If
                    ' Envelopes are polylines edited inside one transaction under a document lock.
                    ' Blocks go through SaveSymbolAccessoriesData and the SymbolProperty helpers
                    ' without a transaction here.
                    If ArrComponentAccessories(rCount).IsEnvelope Then 'envelope
                        Using envTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction()
                            Using DLock As DocumentLock = acDoc.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
                                Try
                                    Dim poly As Polyline = CType(envTrans.GetObject(acObjBlkRef, OpenMode.ForWrite), Polyline)
                                    ' The list is saved before labels are drawn, so the labels
                                    ' read the IDs just assigned.
                                    oSymbolProperty.SaveEnvelopeAccessories(poly, oItem)
                                    ' Visibility is read once from the first accessory's property
                                    ' and applied to every label and balloon of this envelope.
                                    bAccessoryIDVisible = oSymbolProperty.IsEnvelopePropertyVisible(poly, "AccessoryID0")
                                    For I = 0 To oItem.Count - 1
                                        ' An existing label only has its text rewritten. A missing
                                        ' label is created, and its handle is recorded.
                                        If oSymbolProperty.EnvelopeDisplayTextExist(acObjBlkRef, oItem(I).NameID) Then
                                            ' With a shown, non-empty assembly ID "P1" and item
                                            ' "5", the text is "P1.5". Child entities use the
                                            ' parent ID instead, or are skipped when the box is
                                            ' checked. Without a model object nothing is rewritten
                                            ' in this case.
                                            If oHyDwSetting.DisplayAssemblyID And strAssmblyID <> String.Empty Then
                                                If ChkAssmblyID.Checked Then
                                                    If oModelObject IsNot Nothing Then
                                                        If Not oSymbolProperty.IsChildEntity(acObjBlkRef) Then
                                                            oSymbolProperty.UpdateEnvelopeDisplayText(acObjBlkRef, oItem(I).NameID, strAssmblyID & sIdSeparator & oItem(I).ItemID.Value)
                                                        End If
                                                    End If
                                                Else
                                                    If oModelObject IsNot Nothing Then
                                                        If Not oSymbolProperty.IsChildEntity(acObjBlkRef) Then
                                                            oSymbolProperty.UpdateEnvelopeDisplayText(acObjBlkRef, oItem(I).NameID, strAssmblyID & sIdSeparator & oItem(I).ItemID.Value)
                                                        Else
                                                            oSymbolProperty.UpdateEnvelopeDisplayText(acObjBlkRef, oItem(I).NameID, oParentSubsystemItemId & sIdSeparator & oItem(I).ItemID.Value)
                                                        End If
                                                    End If
                                                End If
                                            Else
                                                If oSymbolProperty.IsChildEntity(acObjBlkRef) Then
                                                    oSymbolProperty.UpdateEnvelopeDisplayText(acObjBlkRef, oItem(I).NameID, oParentSubsystemItemId & sIdSeparator & oItem(I).ItemID.Value)
                                                Else
                                                    oSymbolProperty.UpdateEnvelopeDisplayText(acObjBlkRef, oItem(I).NameID, oItem(I).ItemID.Value)
                                                End If
                                            End If
                                            oSymbolProperty.ShowHideEnvelopeDisplayText(acObjBlkRef, oItem(I).ItemID, bAccessoryIDVisible)
                                        Else
                                            Dim sHandle As String = String.Empty
                                            ' Subsystem envelopes use the ForChild variant. When
                                            ' no text is added, the handle stays empty and is
                                            ' still recorded.
                                            If ArrComponentAccessories(rCount).IsSubSystem = True Then
                                                'add and display accessories's item ID
                                                If oHyDwSetting.DisplayAssemblyID And strAssmblyID <> String.Empty Then
                                                    If ChkAssmblyID.Checked Then
                                                        If oModelObject IsNot Nothing Then
                                                            If Not oSymbolProperty.IsChildEntity(acObjBlkRef) Then
                                                                sHandle = oSymbolProperty.AddEnvelopeAccessoryItemIDTextForChild(envTrans, poly, I, strAssmblyID & sIdSeparator & oItem(I).ItemID.Value, txtSize, bAccessoryIDVisible)
                                                            End If
                                                        End If
                                                    Else
                                                        If oModelObject IsNot Nothing Then
                                                            If Not oSymbolProperty.IsChildEntity(acObjBlkRef) Then
                                                                sHandle = oSymbolProperty.AddEnvelopeAccessoryItemIDTextForChild(envTrans, poly, I, strAssmblyID & sIdSeparator & oItem(I).ItemID.Value, txtSize, bAccessoryIDVisible)
                                                            Else
                                                                sHandle = oSymbolProperty.AddEnvelopeAccessoryItemIDTextForChild(envTrans, poly, I, oParentSubsystemItemId & sIdSeparator & oItem(I).ItemID.Value, txtSize, bAccessoryIDVisible)
                                                            End If
                                                        End If
                                                    End If
                                                Else
                                                    sHandle = oSymbolProperty.AddEnvelopeAccessoryItemIDTextForChild(envTrans, poly, I, oItem(I).ItemID.Value, txtSize, bAccessoryIDVisible)
                                                End If
                                            Else
                                                If oHyDwSetting.DisplayAssemblyID And strAssmblyID <> String.Empty Then
                                                    sHandle = oSymbolProperty.AddEnvelopeAccessoryItemIDText(envTrans, poly, I, strAssmblyID & sIdSeparator & oItem(I).ItemID.Value, txtSize, bAccessoryIDVisible)
                                                Else
                                                    sHandle = oSymbolProperty.AddEnvelopeAccessoryItemIDText(envTrans, poly, I, oItem(I).ItemID.Value, txtSize, bAccessoryIDVisible)
                                                End If
                                            End If
                                            ' Stored under "AccessoryID" plus the index, the same
                                            ' key the balloon calls below pass.
                                            oSymbolProperty.AddEnvelopeDisplayTextHandle(poly, "AccessoryID" & I, sHandle)
                                        End If

                                        ' Balloons are drawn only for visible IDs, with either the
                                        ' symbol's current balloon type or the style chosen in the
                                        ' form.
                                        If bAccessoryIDVisible Then
                                            If ArrComponentAccessories(rCount).IsSubSystem Then
                                                If ChkUseCurntBalloonType.Checked Then
                                                    oSymbolProperty.DrawEnvelopeAccssryBalloonForChild(envTrans, poly, "AccessoryID" & I, oSymbolProperty.GetBalloonType(acObjBlkRef, True, False))
                                                Else
                                                    oSymbolProperty.DrawEnvelopeAccssryBalloonForChild(envTrans, poly, "AccessoryID" & I, AccessoryBalloonStyle)
                                                End If
                                            Else
                                                If ChkUseCurntBalloonType.Checked Then
                                                    oSymbolProperty.DrawEnvelopeAccssryBalloon(envTrans, poly, "AccessoryID" & I, oSymbolProperty.GetBalloonType(acObjBlkRef, False, False))
                                                Else
                                                    oSymbolProperty.DrawEnvelopeAccssryBalloon(envTrans, poly, "AccessoryID" & I, AccessoryBalloonStyle)
                                                End If
                                            End If
                                        End If
                                    Next
                                    ' Commits only after every accessory succeeded. Any failure
                                    ' aborts all of this envelope's changes, drops the error, and
                                    ' the loop moves on to the next slot.
                                    envTrans.Commit()
                                Catch ex As Exception
                                    envTrans.Abort()
                                End Try
                            End Using
                        End Using
                    Else
                        'save accessories information in xData line
                        SaveSymbolAccessoriesData(acObjBlkRef, oItem)
                        ' Visibility is read once from the block and applied to all of its
                        ' accessory labels.
                        bAccessoryIDVisible = oSymbolProperty.IsAccessoryIDVisible(acObjBlkRef)
                        For I = 0 To oItem.Count - 1
                            ' Same text rules as for envelopes, applied through the
                            ' block-reference helpers.
                            If oSymbolProperty.DisplayTextExist(acObjBlkRef, oItem(I).NameID) Then
                                If oHyDwSetting.DisplayAssemblyID And strAssmblyID <> String.Empty Then
                                    If ChkAssmblyID.Checked Then
                                        If oModelObject IsNot Nothing Then
                                            If Not oSymbolProperty.IsChildEntity(acObjBlkRef) Then
                                                oSymbolProperty.UpdateAccessoryItemID(acObjBlkRef, oItem(I).NameID, strAssmblyID & sIdSeparator & oItem(I).ItemID.Value)
                                            End If
                                        End If
                                    Else
                                        If oModelObject IsNot Nothing Then
                                            If Not oSymbolProperty.IsChildEntity(acObjBlkRef) Then
                                                oSymbolProperty.UpdateAccessoryItemID(acObjBlkRef, oItem(I).NameID, strAssmblyID & sIdSeparator & oItem(I).ItemID.Value)
                                            Else
                                                oSymbolProperty.UpdateAccessoryItemID(acObjBlkRef, oItem(I).NameID, oParentSubsystemItemId & sIdSeparator & oItem(I).ItemID.Value)
                                            End If
                                        End If
                                    End If
                                Else
                                    If oSymbolProperty.IsChildEntity(acObjBlkRef) Then
                                        oSymbolProperty.UpdateAccessoryItemID(acObjBlkRef, oItem(I).NameID, oParentSubsystemItemId & sIdSeparator & oItem(I).ItemID.Value)
                                    Else
                                        oSymbolProperty.UpdateAccessoryItemID(acObjBlkRef, oItem(I).NameID, oItem(I).ItemID.Value)
                                    End If
                                End If
                                oSymbolProperty.ShowHideDisplayText(acObjBlkRef, oItem(I).NameID, bAccessoryIDVisible)
                            Else
                                ' New labels ignore the parent prefix and the check box: they get
                                ' the assembly ID when it is shown and not empty, otherwise the
                                ' bare item ID.
                                If oHyDwSetting.DisplayAssemblyID And strAssmblyID <> String.Empty Then
                                    oSymbolProperty.AddAccessoryItemIDText(acObjBlkRef, I, strAssmblyID & sIdSeparator & oItem(I).ItemID.Value, txtSize, bAccessoryIDVisible)
                                Else
                                    oSymbolProperty.AddAccessoryItemIDText(acObjBlkRef, I, oItem(I).ItemID.Value, txtSize, bAccessoryIDVisible)
                                End If
                            End If

                            If bAccessoryIDVisible Then
                                If ArrComponentAccessories(rCount).IsSubSystem Then
                                    If ChkUseCurntBalloonType.Checked Then 'draw balloon for accessory
                                        oSymbolProperty.DrawAccssryBalloonForSubsystemChild(acObjBlkRef, "AccessoryID" & I)
                                    Else
                                        oSymbolProperty.DrawAccssryBalloonForSubsystemChild(acObjBlkRef, "AccessoryID" & I, AccessoryBalloonStyle)
                                    End If
                                Else
                                    If ChkUseCurntBalloonType.Checked Then 'draw balloon for accessory
                                        oSymbolProperty.DrawAccssryBalloon(acObjBlkRef, True, "AccessoryID" & I, False)
                                    Else
                                        oSymbolProperty.DrawAccssryBalloon(acObjBlkRef, "AccessoryID" & I, AccessoryBalloonStyle, False)
                                    End If
                                End If
                            End If
                        Next
                    End If
                End If

                ' Added after every slot, processed or not. A second slot of the same symbol makes
                ' Add throw, which the empty Catch absorbs.
                Try
                    SystemNameGroup.Add(1, ArrComponentAccessories(rCount).SymbolObjID.ToString)
                Catch ex As Exception

                End Try

                ' Progress is shown per slot, and DoEvents lets the label repaint during the long
                ' loop.
                Me.lblStatus.Text = resManager.GetString("UpdatingComponentAccessories") & rCount & resManager.GetString("Of") & CompAccryCount
                Windows.Forms.Application.DoEvents()
            Next
            ' Advanced after the full pass so a later call starts one past the last number, and
            ' the explicit ID moves on to its next value.
            NumberStartAt = NumberStartAt + 1
            If ItemIdStartAt <> String.Empty Then
                ItemIdStartAt = HyDrawCAD2024_Utility.CUtility.GetNewItemID(ItemIdStartAt)
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try

    End Sub
    ''' <summary>
    ''' Forces each entity in SubSystemObjIDs to redraw: it is opened for write, has its graphics
    ''' marked as modified, then is downgraded to read.
    ''' </summary>
    Private Sub RegenSubSystems()
        Using transes As Transaction = acDoc.TransactionManager.StartTransaction
            Try
                For Each CID As ObjectId In SubSystemObjIDs
                    Dim acEnt As Entity = transes.GetObject(CID, OpenMode.ForWrite)
                    ' Records the graphics as modified, so the display refreshes the entity when
                    ' the transaction commits.
                    acEnt.RecordGraphicsModified(True)
                    acEnt.DowngradeOpen()
                Next
                ' Any failure aborts the transaction, so either all entities are flagged or none.
                transes.Commit()
            Catch ex As Exception
                transes.Abort()
            End Try
        End Using
    End Sub
End Class

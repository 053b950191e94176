Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports ObvaRia
Imports HyDrawCAD2024_Utility
Imports HyDrawSystem

Partial Public Class FGenerateItem
    Inherits System.Windows.Forms.Form

    ' For HyDraw Setting

    ''' <summary>
    ''' Renumbers one group of accessories in two passes. First it numbers the group in list order,
    ''' so that a run of consecutive entries with the same model code shares one number and receives
    ''' suffixes 1, 2, 3. Then it visits each distinct symbol or envelope once, writes the new IDs
    ''' into its accessories, rewrites or adds the label texts and redraws the balloons. Every
    ''' exception ends at the outer Catch, which shows it; symbols already written stay changed when
    ''' a later one fails.
    ''' </summary>
    Private Sub AssignAccessoryID(ByVal ItemIDSeparator As String, ByVal IsAccerySubIDNumeric As Boolean, ByVal InputPrifix As String)
        ' Number of matched entries, which is also the next free index for ReDim Preserve; it
        ' starts at zero by default.
        Dim VarComponentcounter As Short
        Try
            ' Position within the current run of identical model codes; it feeds the suffix, so 1
            ' gives "a", ".1" or "-1".
            Dim ICurrentID As Short = 0
            Dim StrIDSuffix As String = String.Empty
            ' Base number shared by a whole run of identical models; it goes up once for each new
            ' run or single item, so a run of three uses one number.
            Dim ModelCodePrevIDCounter As Integer = 0
            ' Stays Nothing when no accessory matches InputPrifix; the Length call below then
            ' throws, the outer Catch ends the method, and nothing is renumbered.
            Dim m_Prefix() As ModelInfo = Nothing
            Dim IsSubSystem As Boolean = False
            ' ComponentID and SubsystemID styles group by the component ID; all other styles group
            ' by the item prefix.
            If OnamingStyle = Settings.EnumNamingStyle.ComponentID Or OnamingStyle = Settings.EnumNamingStyle.SubsystemID Then
                For i As Integer = 0 To ArrComponentAccessories.Length - 1
                    If Not ArrComponentAccessories(i).CompID Is Nothing Then
                        If ArrComponentAccessories(i).CompID = InputPrifix Then
                            ' Grows the array by one for each match and keeps the accessories in
                            ' the order they appear in ArrComponentAccessories; that order decides
                            ' which items count as neighbours below.
                            ReDim Preserve m_Prefix(VarComponentcounter)
                            m_Prefix(VarComponentcounter) = ArrComponentAccessories(i)
                            VarComponentcounter += 1S
                        End If
                    End If
                Next
            Else
                For i As Integer = 0 To ArrComponentAccessories.Length - 1
                    If Not ArrComponentAccessories(i).Prefix Is Nothing Then
                        If ArrComponentAccessories(i).Prefix = InputPrifix Then
                            ReDim Preserve m_Prefix(VarComponentcounter)
                            m_Prefix(VarComponentcounter) = ArrComponentAccessories(i)
                            VarComponentcounter += 1S
                        End If
                    End If
                Next
            End If

            ' Built in parallel with m_Prefix, so m_ItemID(k) is the ID of m_Prefix(k); later
            ' lookups depend on that pairing by index.
            Dim m_ItemID(m_Prefix.Length) As String
            ' Model codes are compared without regard to case, and an empty code never matches, so
            ' accessories with no code always get a number of their own. For example, codes A, A,
            ' B under the Numeric style give run number 1 with suffix ".1", then 1 with ".2", then
            ' 2 with no suffix.
            For i As Integer = 0 To m_Prefix.Length - 1
                If i = 0 Then
                    ' A single accessory in the group gets number 1 and no suffix at all.
                    If m_Prefix.Length = 1 Then
                        StrIDSuffix = String.Empty
                        ModelCodePrevIDCounter += 1
                    Else
                        ModelCodePrevIDCounter += 1
                        ' The first item opens a run, so its position is 1; it gets a suffix only
                        ' if the next item has the same model code.
                        ICurrentID = 1
                        ' If the style matches none of the branches below, StrIDSuffix stays
                        ' empty, and the first two identical items then share the same bare
                        ' number.
                        If UCase(m_Prefix(i).ModelCode) = UCase(m_Prefix(i + 1).ModelCode) And m_Prefix(i).ModelCode <> "" And m_Prefix(i + 1).ModelCode <> "" Then
                            If OnamingStyle = Settings.EnumNamingStyle.Alphabet Then
                                StrIDSuffix = GetSuffixChar(ICurrentID)
                            ElseIf OnamingStyle = Settings.EnumNamingStyle.Numeric Then
                                StrIDSuffix = "." & ICurrentID
                            ElseIf OnamingStyle = Settings.EnumNamingStyle.SubFix Then
                                StrIDSuffix = "-" & ICurrentID
                            ElseIf OnamingStyle = Settings.EnumNamingStyle.None And oHyDwSetting.CompGroupIdenticalItems = True Then
                                If oHyDwSetting.ComponentItemIDCount = Settings.EnumItemIDCount.Alphabetic Then
                                    StrIDSuffix = GetSuffixChar(ICurrentID)
                                ElseIf oHyDwSetting.ComponentItemIDSeparator = Settings.EnumItemIDSeparator.Dot Then
                                    StrIDSuffix = "." & ICurrentID
                                ElseIf oHyDwSetting.ComponentItemIDSeparator = Settings.EnumItemIDSeparator.Dash Then
                                    StrIDSuffix = "-" & ICurrentID
                                ElseIf oHyDwSetting.ComponentItemIDSeparator = Settings.EnumItemIDSeparator.None And oHyDwSetting.ComponentItemIDCount = Settings.EnumItemIDCount.Numeric Then
                                    StrIDSuffix = String.Empty
                                End If
                            End If
                        End If
                    End If
                Else
                    ' Middle items look at both neighbours; the last item can only look back,
                    ' because there is no next entry.
                    If i <> m_Prefix.Length - 1 Then
                        If UCase(m_Prefix(i).ModelCode) = UCase(m_Prefix(i + 1).ModelCode) And m_Prefix(i).ModelCode <> "" And m_Prefix(i + 1).ModelCode <> "" Then
                            ' Both neighbours share the code, so the item continues the current
                            ' run and takes the next suffix.
                            If UCase(m_Prefix(i).ModelCode) = UCase(m_Prefix(i - 1).ModelCode) And m_Prefix(i).ModelCode <> "" And m_Prefix(i - 1).ModelCode <> "" Then
                                ICurrentID += 1S
                                If OnamingStyle = Settings.EnumNamingStyle.Alphabet Then
                                    StrIDSuffix = GetSuffixChar(ICurrentID)
                                ElseIf OnamingStyle = Settings.EnumNamingStyle.Numeric Then
                                    StrIDSuffix = "." & ICurrentID
                                ElseIf OnamingStyle = Settings.EnumNamingStyle.SubFix Then
                                    StrIDSuffix = "-" & ICurrentID
                                ElseIf OnamingStyle = Settings.EnumNamingStyle.None And oHyDwSetting.CompGroupIdenticalItems = True Then
                                    If oHyDwSetting.ComponentItemIDCount = Settings.EnumItemIDCount.Alphabetic Then
                                        StrIDSuffix = GetSuffixChar(ICurrentID)
                                    ElseIf oHyDwSetting.ComponentItemIDSeparator = Settings.EnumItemIDSeparator.Dot Then
                                        StrIDSuffix = "." & ICurrentID
                                    ElseIf oHyDwSetting.ComponentItemIDSeparator = Settings.EnumItemIDSeparator.Dash Then
                                        StrIDSuffix = "-" & ICurrentID
                                    ElseIf oHyDwSetting.ComponentItemIDSeparator = Settings.EnumItemIDSeparator.None And oHyDwSetting.ComponentItemIDCount = Settings.EnumItemIDCount.Numeric Then
                                        StrIDSuffix = String.Empty
                                    End If
                                Else
                                    ' No grouping style applies, so the item takes a new base
                                    ' number; StrIDSuffix keeps whatever value it had before.
                                    ModelCodePrevIDCounter += 1
                                End If
                            Else
                                ' The previous code differs but the next one matches, so a new run
                                ' starts here: a new base number and suffix position 1.
                                ICurrentID = 1
                                ModelCodePrevIDCounter += 1
                                If OnamingStyle = Settings.EnumNamingStyle.Alphabet Then
                                    StrIDSuffix = GetSuffixChar(ICurrentID)
                                ElseIf OnamingStyle = Settings.EnumNamingStyle.Numeric Then
                                    StrIDSuffix = "." & ICurrentID
                                ElseIf OnamingStyle = Settings.EnumNamingStyle.SubFix Then
                                    StrIDSuffix = "-" & ICurrentID
                                ElseIf OnamingStyle = Settings.EnumNamingStyle.None And oHyDwSetting.CompGroupIdenticalItems = True Then
                                    If oHyDwSetting.ComponentItemIDCount = Settings.EnumItemIDCount.Alphabetic Then
                                        StrIDSuffix = GetSuffixChar(ICurrentID)
                                    ElseIf oHyDwSetting.ComponentItemIDSeparator = Settings.EnumItemIDSeparator.Dot Then
                                        StrIDSuffix = "." & ICurrentID
                                    ElseIf oHyDwSetting.ComponentItemIDSeparator = Settings.EnumItemIDSeparator.Dash Then
                                        StrIDSuffix = "-" & ICurrentID
                                    ElseIf oHyDwSetting.ComponentItemIDSeparator = Settings.EnumItemIDSeparator.None And oHyDwSetting.ComponentItemIDCount = Settings.EnumItemIDCount.Numeric Then
                                        StrIDSuffix = String.Empty
                                    End If
                                End If
                            End If
                        Else
                            ' The next code differs, so this item either closes the current run
                            ' (same code as the previous item) or stands alone.
                            If UCase(m_Prefix(i).ModelCode) = UCase(m_Prefix(i - 1).ModelCode) And m_Prefix(i).ModelCode <> "" And m_Prefix(i - 1).ModelCode <> "" Then
                                ICurrentID += 1S
                                If OnamingStyle = Settings.EnumNamingStyle.Alphabet Then
                                    StrIDSuffix = GetSuffixChar(ICurrentID)
                                ElseIf OnamingStyle = Settings.EnumNamingStyle.Numeric Then
                                    StrIDSuffix = "." & ICurrentID
                                ElseIf OnamingStyle = Settings.EnumNamingStyle.SubFix Then
                                    StrIDSuffix = "-" & ICurrentID
                                ElseIf OnamingStyle = Settings.EnumNamingStyle.None And oHyDwSetting.CompGroupIdenticalItems = True Then
                                    If oHyDwSetting.ComponentItemIDCount = Settings.EnumItemIDCount.Alphabetic Then
                                        StrIDSuffix = GetSuffixChar(ICurrentID)
                                    ElseIf oHyDwSetting.ComponentItemIDSeparator = Settings.EnumItemIDSeparator.Dot Then
                                        StrIDSuffix = "." & ICurrentID
                                    ElseIf oHyDwSetting.ComponentItemIDSeparator = Settings.EnumItemIDSeparator.Dash Then
                                        StrIDSuffix = "-" & ICurrentID
                                    ElseIf oHyDwSetting.ComponentItemIDSeparator = Settings.EnumItemIDSeparator.None And oHyDwSetting.ComponentItemIDCount = Settings.EnumItemIDCount.Numeric Then
                                        StrIDSuffix = String.Empty
                                    End If
                                Else
                                    ModelCodePrevIDCounter += 1
                                End If
                            Else
                                ' Stand-alone item: a new base number, and the suffix left over
                                ' from an earlier run is cleared.
                                StrIDSuffix = String.Empty
                                ModelCodePrevIDCounter += 1
                            End If
                        End If
                    Else
                        ' The last item either closes the run it belongs to or gets a number of
                        ' its own.
                        If UCase(m_Prefix(i).ModelCode) = UCase(m_Prefix(i - 1).ModelCode) And m_Prefix(i).ModelCode <> "" And m_Prefix(i - 1).ModelCode <> "" Then
                            ICurrentID += 1S
                            If OnamingStyle = Settings.EnumNamingStyle.Alphabet Then
                                StrIDSuffix = GetSuffixChar(ICurrentID)
                            ElseIf OnamingStyle = Settings.EnumNamingStyle.Numeric Then
                                StrIDSuffix = "." & ICurrentID
                            ElseIf OnamingStyle = Settings.EnumNamingStyle.SubFix Then
                                StrIDSuffix = "-" & ICurrentID
                            ElseIf OnamingStyle = Settings.EnumNamingStyle.None And oHyDwSetting.CompGroupIdenticalItems = True Then
                                If oHyDwSetting.ComponentItemIDCount = Settings.EnumItemIDCount.Alphabetic Then
                                    StrIDSuffix = GetSuffixChar(ICurrentID)
                                ElseIf oHyDwSetting.ComponentItemIDSeparator = Settings.EnumItemIDSeparator.Dot Then
                                    StrIDSuffix = "." & ICurrentID
                                ElseIf oHyDwSetting.ComponentItemIDSeparator = Settings.EnumItemIDSeparator.Dash Then
                                    StrIDSuffix = "-" & ICurrentID
                                ElseIf oHyDwSetting.ComponentItemIDSeparator = Settings.EnumItemIDSeparator.None And oHyDwSetting.ComponentItemIDCount = Settings.EnumItemIDCount.Numeric Then
                                    StrIDSuffix = String.Empty
                                End If
                            Else
                                ModelCodePrevIDCounter += 1
                            End If
                        Else
                            StrIDSuffix = String.Empty
                            ModelCodePrevIDCounter += 1
                        End If
                    End If
                End If

                ' Formats the final ID. With DisplayItemIDAsNo1 the last character of the prefix
                ' is replaced by the run number plus one; otherwise the number is appended after
                ' the separator. For example, with prefix "P", separator "-", run 2 and suffix
                ' ".1", the result is "P-2.1".
                If IsAccerySubIDNumeric = False Then
                    If oHyDwSetting.DisplayItemIDAsNo1 Then
                        ' Letter form: GetSuffixChar turns the run number into the character used
                        ' in place of a digit.
                        m_ItemID(i) = IncrementItemIDLastDegit(InputPrifix, GetSuffixChar(ModelCodePrevIDCounter + 1)) & StrIDSuffix
                    Else
                        m_ItemID(i) = InputPrifix & ItemIDSeparator & GetSuffixChar(ModelCodePrevIDCounter) & StrIDSuffix
                    End If
                Else
                    If oHyDwSetting.DisplayItemIDAsNo1 Then
                        ' For example, prefix "V1" with run 1 becomes "V" followed by 2, giving
                        ' "V2" plus any suffix.
                        m_ItemID(i) = IncrementItemIDLastDegit(InputPrifix, ModelCodePrevIDCounter + 1) & StrIDSuffix
                    Else
                        m_ItemID(i) = InputPrifix & ItemIDSeparator & ModelCodePrevIDCounter & StrIDSuffix
                    End If
                End If
            Next

            Dim arrTempAccessories(1) As ModelInfo
            For cnt As Integer = 0 To m_Prefix.Length - 1
                For icnt As Integer = cnt + 1 To m_Prefix.Length - 1
                    Dim PrevAccID As Integer = 0
                    Dim NextAccID As Integer = 0
                    ' SplitAcc drops the first 11 characters of each AccessoryID and reads the
                    ' rest as a number; a shorter or non-numeric ID throws here and ends the
                    ' method through the outer Catch.
                    SplitAcc(PrevAccID, NextAccID, m_Prefix(cnt).AccessoryID, m_Prefix(icnt).AccessoryID)
                    If PrevAccID > PrevAccID Then
                        arrTempAccessories(1) = m_Prefix(cnt)
                        m_Prefix(cnt) = m_Prefix(icnt)
                        m_Prefix(icnt) = arrTempAccessories(1)
                    End If
                Next
            Next
            ' Text joined between the assembly or parent ID and the item ID: a dash only for the
            ' Dash separator and a dot in every other case, including None.
            Dim ItemIDId As String = "."
            If oHyDwSetting.ComponentItemIDSeparator = Settings.EnumItemIDSeparator.Dash Then ItemIDId = "-"

            ' Read once, so every label in this group gets the same assembly prefix.
            Dim AssemblyID As String = txtAssemblyID.Text
            ' Several entries can belong to the same symbol. The symbol is handled at its first
            ' entry, which covers all of its accessories in this group, and its later entries are
            ' skipped.
            For m As Integer = 0 To m_Prefix.Length - 1
                Dim IsUsedSymbol As Boolean = False
                If m > 0 Then
                    For s As Integer = 0 To m - 1
                        If m_Prefix(m).SymbolObjID = m_Prefix(s).SymbolObjID Then
                            IsUsedSymbol = True
                            Exit For
                        End If
                    Next
                End If

                If IsUsedSymbol = False Then
                    Dim ObjID As ObjectId = m_Prefix(m).SymbolObjID
                    IsSubSystem = m_Prefix(m).IsSubSystem
                    Dim StrCombinedItemID As String = String.Empty
                    ' Labels on a child of a subsystem are prefixed with the parent subsystem's
                    ' item ID instead of the assembly ID.
                    If oSymbolProperty.IsChildEntity(ObjID) Then
                        StrCombinedItemID = oSymbolProperty.GetParentSubsystemItemID(ObjID)
                    End If
                    ' Prefers the accessories held on the component object and reads them back
                    ' from the symbol's stored data only when that object holds none.
                    Dim OSym As Object = GetCompObject(ObjID)
                    Dim Accessories As New Accessories
                    If OSym Is Nothing Then Accessories = Nothing Else Accessories = OSym.Accessories
                    If Accessories Is Nothing = True Then Accessories = ReadSymbolAccessories(oSymbolProperty, ObjID, acDoc) 'Get the symbol Accessories
                    ' Holds one visibility value for the whole symbol, which then applies to every
                    ' label and balloon drawn for it.
                    Dim IsAccessoryIDVisible As Boolean
                    Dim dblItemIDTextSize As Double = oHyDwSetting.ItemIDTextSize
                    For i As Integer = 0 To Accessories.Count - 1
                        For AccIndex = 0 To m_Prefix.Length - 1
                            ' Matches the symbol's accessories to group entries by symbol and by
                            ' NameID against AccessoryID. m_ItemID is indexed by the entry's
                            ' position, so the entry order and m_ItemID must stay aligned.
                            If m_Prefix(m).SymbolObjID = m_Prefix(AccIndex).SymbolObjID And Accessories.Item(i).NameID = m_Prefix(AccIndex).AccessoryID Then
                                ' With the assembly-ID box checked the stored item IDs are kept,
                                ' and the label pass below only changes their prefix.
                                If ChkAssmblyID.Checked = False Then
                                    Accessories.Item(i).ItemID.Value = m_ItemID(AccIndex)
                                    If Not OSym Is Nothing AndAlso OSym.Accessories IsNot Nothing Then
                                        ' Also writes into the component object's collection,
                                        ' keyed by NameID, so that object reports the new ID as
                                        ' well.
                                        OSym.Accessories(Accessories.Item(i).NameID).ItemID.Value = m_ItemID(AccIndex)
                                    End If
                                End If
                                ' Each accessory takes the first matching entry and then stops
                                ' searching.
                                Exit For
                            End If
                        Next
                    Next
                    ' Envelopes are polylines and are edited inside an explicit transaction; other
                    ' symbols go through the SymbolProperty calls that take only the ObjectId.
                    If m_Prefix(m).IsEnvelope = True Then
                        Dim acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction()
                        ' The document lock lets the form write to the drawing database; it is
                        ' released together with the transaction in Finally.
                        Dim acDocLock As DocumentLock = acDoc.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
                        Try
                            ' The cast throws if the envelope entity is not a Polyline; Catch then
                            ' aborts, and none of this envelope's changes are committed.
                            Dim acPoly As Polyline = CType(acTrans.GetObject(ObjID, OpenMode.ForWrite), Polyline)
                            'Save Accessories
                            oSymbolProperty.SaveEnvelopeAccessories(acPoly, Accessories)

                            'Get Accessory ID visibility value
                            IsAccessoryIDVisible = oSymbolProperty.IsEnvelopePropertyVisible(acPoly, "AccessoryID0")
                            'Add Accessory ID
                            For AccIndex As Integer = 0 To Accessories.Count - 1
                                ' An existing label is rewritten in place; otherwise a new label
                                ' is created for that accessory index.
                                If oSymbolProperty.EnvelopeDisplayTextExist(ObjID, Accessories.Item(AccIndex).NameID) Then
                                    ' Rules for the label text: with an assembly ID shown and
                                    ' given, a top-level label reads assembly + joiner + item ID,
                                    ' for example "A1" and "P-1.1" give "A1.P-1.1".
                                    If oHyDwSetting.DisplayAssemblyID = True And AssemblyID <> String.Empty Then
                                        ' When checked, child labels are left untouched and only
                                        ' top-level labels get the assembly prefix.
                                        If ChkAssmblyID.Checked = True Then
                                            If Not OSym Is Nothing Then
                                                If oSymbolProperty.IsChildEntity(ObjID) = False Then
                                                    oSymbolProperty.UpdateEnvelopeDisplayText(ObjID, Accessories.Item(AccIndex).NameID, AssemblyID & ItemIDId & Accessories.Item(AccIndex).ItemID.Value)
                                                End If
                                            End If
                                        Else
                                            ' When unchecked, child labels use the parent
                                            ' subsystem ID instead, for example "S2.P-1.1".
                                            If Not OSym Is Nothing Then
                                                If oSymbolProperty.IsChildEntity(ObjID) = False Then
                                                    oSymbolProperty.UpdateEnvelopeDisplayText(ObjID, Accessories.Item(AccIndex).NameID, AssemblyID & ItemIDId & Accessories.Item(AccIndex).ItemID.Value)
                                                Else
                                                    oSymbolProperty.UpdateEnvelopeDisplayText(ObjID, Accessories.Item(AccIndex).NameID, StrCombinedItemID & ItemIDId & Accessories.Item(AccIndex).ItemID.Value)
                                                End If
                                            End If
                                        End If
                                    Else
                                        ' No assembly prefix applies: top-level labels show the
                                        ' bare item ID.
                                        If oSymbolProperty.IsChildEntity(ObjID) = False Then
                                            oSymbolProperty.UpdateEnvelopeDisplayText(ObjID, Accessories.Item(AccIndex).NameID, Accessories.Item(AccIndex).ItemID.Value)
                                        Else
                                            ' Reached with an empty AssemblyID but the setting on,
                                            ' so a child still shows its parent subsystem prefix.
                                            If oHyDwSetting.DisplayAssemblyID = True Then
                                                oSymbolProperty.UpdateEnvelopeDisplayText(ObjID, Accessories.Item(AccIndex).NameID, StrCombinedItemID & ItemIDId & Accessories.Item(AccIndex).ItemID.Value)
                                            Else
                                                oSymbolProperty.UpdateEnvelopeDisplayText(ObjID, Accessories.Item(AccIndex).NameID, Accessories.Item(AccIndex).ItemID.Value)
                                            End If
                                        End If
                                    End If
                                    ' Reapplies the symbol-wide visibility to the label that was
                                    ' just rewritten.
                                    oSymbolProperty.ShowHideEnvelopeDisplayText(ObjID, Accessories.Item(AccIndex), IsAccessoryIDVisible)
                                Else
                                    Dim IDText As String = String.Empty
                                    ' New labels on subsystem members go through the child
                                    ' variant; the prefix is the assembly ID only, never the
                                    ' parent ID.
                                    If m_Prefix(m).IsSubSystem = True Then
                                        If oHyDwSetting.DisplayAssemblyID = True And AssemblyID <> String.Empty Then
                                            IDText = oSymbolProperty.AddEnvelopeAccessoryItemIDTextForChild(acTrans, acPoly, AccIndex, AssemblyID & ItemIDId & Accessories.Item(AccIndex).ItemID.Value, dblItemIDTextSize, IsAccessoryIDVisible)
                                        Else
                                            IDText = oSymbolProperty.AddEnvelopeAccessoryItemIDTextForChild(acTrans, acPoly, AccIndex, Accessories.Item(AccIndex).ItemID.Value, dblItemIDTextSize, IsAccessoryIDVisible)
                                        End If
                                    Else
                                        If oHyDwSetting.DisplayAssemblyID = True And AssemblyID <> String.Empty Then
                                            IDText = oSymbolProperty.AddEnvelopeAccessoryItemIDText(acTrans, acPoly, AccIndex, AssemblyID & ItemIDId & Accessories.Item(AccIndex).ItemID.Value, dblItemIDTextSize, IsAccessoryIDVisible)
                                        Else
                                            IDText = oSymbolProperty.AddEnvelopeAccessoryItemIDText(acTrans, acPoly, AccIndex, Accessories.Item(AccIndex).ItemID.Value, dblItemIDTextSize, IsAccessoryIDVisible)
                                        End If
                                    End If
                                End If
                                'Draw Balloon
                                If IsAccessoryIDVisible = True Then
                                    ' Balloon property names follow the "AccessoryID" plus index
                                    ' pattern, the same pattern as the "AccessoryID0" visibility
                                    ' lookup above.
                                    If ChkUseCurntBalloonType.Checked = True Then
                                        If IsSubSystem = True Then
                                            ' The child overload without a style keeps the current
                                            ' balloon type; for top-level envelopes that type is
                                            ' read through GetBalloonType.
                                            oSymbolProperty.DrawEnvelopeAccssryBalloonForChild(ObjID, "AccessoryID" & AccIndex)
                                        Else
                                            oSymbolProperty.DrawEnvelopeAccssryBalloon(acTrans, acPoly, "AccessoryID" & AccIndex, oSymbolProperty.GetBalloonType(ObjID, True, False))
                                        End If
                                    Else
                                        If IsSubSystem = True Then
                                            ' An explicit style replaces the current balloon type
                                            ' with AccessoryBalloonStyle.
                                            oSymbolProperty.DrawEnvelopeAccssryBalloonForChild(ObjID, "AccessoryID" & AccIndex, AccessoryBalloonStyle)
                                        Else
                                            oSymbolProperty.DrawEnvelopeAccssryBalloon(acTrans, acPoly, "AccessoryID" & AccIndex, AccessoryBalloonStyle)
                                        End If
                                    End If
                                End If
                            Next
                            ' Commits accessory data, labels and balloons together, so the
                            ' envelope is never left half-updated by a failure inside this block.
                            acTrans.Commit()
                        Catch ex As Exception
                            ' Any failure discards this envelope's changes; the exception is not
                            ' rethrown, so the loop goes on to the next symbol.
                            acTrans.Abort()
                        Finally
                            ' Lock and transaction are released on every path, success or failure.
                            acDocLock.Dispose() : acTrans.Dispose()
                        End Try
                    Else
                        ' Stores the renumbered accessories before the labels are rewritten,
                        ' because the label and balloon calls below work from the stored symbol
                        ' data.
                        SaveSymbolAccessoriesData(ObjID, Accessories)
                        'Get Accessory ID visibility value
                        IsAccessoryIDVisible = oSymbolProperty.IsAccessoryIDVisible(ObjID)
                        'Add Accessory ID
                        For AccIndex As Integer = 0 To Accessories.Count - 1
                            ' Same text rules as for envelopes, applied through the symbol calls
                            ' keyed by ObjectId and NameID.
                            If oSymbolProperty.DisplayTextExist(ObjID, Accessories.Item(AccIndex).NameID) Then
                                ' Prefix only when assembly display is on and an assembly ID was
                                ' typed.
                                If oHyDwSetting.DisplayAssemblyID = True And AssemblyID <> String.Empty Then
                                    ' Checked: only top-level symbols are relabelled, and children
                                    ' keep their old text.
                                    If ChkAssmblyID.Checked = True Then
                                        If Not OSym Is Nothing Then
                                            If oSymbolProperty.IsChildEntity(ObjID) = False Then
                                                oSymbolProperty.UpdateAccessoryItemID(ObjID, Accessories.Item(AccIndex).NameID, AssemblyID & ItemIDId & Accessories.Item(AccIndex).ItemID.Value)
                                            End If
                                        End If
                                    Else
                                        If Not OSym Is Nothing Then
                                            If oSymbolProperty.IsChildEntity(ObjID) = False Then
                                                oSymbolProperty.UpdateAccessoryItemID(ObjID, Accessories.Item(AccIndex).NameID, AssemblyID & ItemIDId & Accessories.Item(AccIndex).ItemID.Value)
                                            Else
                                                ' Unchecked: child symbols take the parent subsystem
                                                ' ID as their prefix.
                                                oSymbolProperty.UpdateAccessoryItemID(ObjID, Accessories.Item(AccIndex).NameID, StrCombinedItemID & ItemIDId & Accessories.Item(AccIndex).ItemID.Value)
                                            End If
                                        End If
                                    End If
                                Else
                                    ' No assembly prefix: top-level symbols show the bare ID.
                                    If oSymbolProperty.IsChildEntity(ObjID) = False Then
                                        oSymbolProperty.UpdateAccessoryItemID(ObjID, Accessories.Item(AccIndex).NameID, Accessories.Item(AccIndex).ItemID.Value)
                                    Else
                                        ' Children still show the parent prefix when assembly
                                        ' display is on but the assembly box is empty.
                                        If oHyDwSetting.DisplayAssemblyID = True Then
                                            oSymbolProperty.UpdateAccessoryItemID(ObjID, Accessories.Item(AccIndex).NameID, StrCombinedItemID & ItemIDId & Accessories.Item(AccIndex).ItemID.Value)
                                        Else
                                            oSymbolProperty.UpdateAccessoryItemID(ObjID, Accessories.Item(AccIndex).NameID, Accessories.Item(AccIndex).ItemID.Value)
                                        End If
                                    End If
                                End If
                                ' Visibility comes from the symbol as a whole, so every accessory
                                ' label follows it.
                                oSymbolProperty.ShowHideDisplayText(ObjID, Accessories.Item(AccIndex).NameID, IsAccessoryIDVisible)
                            Else
                                ' Adds a missing label at the accessory's index, with the assembly
                                ' prefix when one applies.
                                If oHyDwSetting.DisplayAssemblyID = True And AssemblyID <> String.Empty Then
                                    oSymbolProperty.AddAccessoryItemIDText(ObjID, AccIndex, AssemblyID & ItemIDId & Accessories.Item(AccIndex).ItemID.Value, dblItemIDTextSize, IsAccessoryIDVisible)
                                Else
                                    oSymbolProperty.AddAccessoryItemIDText(ObjID, AccIndex, Accessories.Item(AccIndex).ItemID.Value, dblItemIDTextSize, IsAccessoryIDVisible)
                                End If
                            End If
                            'Draw Balloon

                            If IsAccessoryIDVisible = True Then
                                ' Balloons are drawn only when the IDs are visible; the checkbox
                                ' picks between the current type and AccessoryBalloonStyle.
                                If ChkUseCurntBalloonType.Checked = True Then
                                    If IsSubSystem = True Then
                                        oSymbolProperty.DrawAccssryBalloonForSubsystemChild(ObjID, "AccessoryID" & AccIndex)
                                    Else
                                        ' Top-level symbol with the current balloon type, through
                                        ' the overload that takes the True flag.
                                        oSymbolProperty.DrawAccssryBalloon(ObjID, True, "AccessoryID" & AccIndex, IsSubSystem)
                                    End If
                                Else
                                    If IsSubSystem = True Then
                                        ' Subsystem child redrawn in the chosen style rather than
                                        ' its current one.
                                        oSymbolProperty.DrawAccssryBalloonForSubsystemChild(ObjID, "AccessoryID" & AccIndex, AccessoryBalloonStyle)
                                    Else
                                        oSymbolProperty.DrawAccssryBalloon(ObjID, "AccessoryID" & AccIndex, AccessoryBalloonStyle, IsSubSystem)
                                    End If
                                End If
                            End If
                        Next
                    End If
                End If
            Next
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Reads the numeric part of two accessory IDs: it removes the first 11 characters of each and
    ''' converts what remains. A string of 11 characters or fewer throws
    ''' ArgumentOutOfRangeException, a non-numeric remainder throws FormatException, and a value
    ''' outside the Integer range throws when it is assigned to the ByRef parameters.
    ''' </summary>
    Private Sub SplitAcc(ByRef prevID As Integer, ByRef NextID As Integer, ByVal PrevAccID As String, ByVal NextAccID As String)
        ' The strings are passed ByVal, so removing characters here leaves the caller's accessory
        ' IDs unchanged.
        PrevAccID = PrevAccID.Remove(0, 11)
        NextAccID = NextAccID.Remove(0, 11)

        prevID = Convert.ToInt64(PrevAccID)
        NextID = Convert.ToInt64(NextAccID)

    End Sub

    ''' <summary>
    ''' Despite its name, the function does no arithmetic: it drops the last character of StrItemID
    ''' and appends ReplaceStr, so "V3" with "5" gives "V5". An empty StrItemID makes Remove throw
    ''' ArgumentOutOfRangeException.
    ''' </summary>
    Private Function IncrementItemIDLastDegit(ByVal StrItemID As String, ByVal ReplaceStr As String) As String
        Dim NewStrItemID As String
        NewStrItemID = StrItemID.Remove(StrItemID.Length - 1, 1)
        NewStrItemID = NewStrItemID & ReplaceStr

        Return NewStrItemID
    End Function

End Class

Imports System.Windows.Forms
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.EditorInput
Imports HyDrawCAD2024_Utility.CUtility
Imports HyDrawCAD2024_Utility.Settings
Imports ObvaRia.SymbolProperty
Imports System.Runtime.InteropServices.Marshal
Imports System.ComponentModel
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.GraphicsInterface
Imports VestLocalization
Imports HyDrawCAD2024_Utility

Partial Public Class FGenerateItem
  Inherits System.Windows.Forms.Form

#Region "Re-assign Item Id"

  Public Sub AssignComponentID()


    ' Parallel per-component arrays. CountItem holds the main number, CountAccItem the accessory
    ' sub-count (0 means the component is not in an accessory group) and CompType the group prefix
    ' or generated ID. ReDim sizes them 0..totalSymbol so that index i matches ArrComponents(i).
    Dim CountItem(), CountAccItem() As Integer
    Dim CompType() As String
    ReDim Preserve CountItem(totalSymbol)
    ReDim Preserve CountAccItem(totalSymbol)
    ReDim Preserve CompType(totalSymbol)
    Dim i As Short
    Dim prevComponentCode As String = ""

    If totalSymbol > 1 Then
      ' Each pass compares component i with i+1 and fills slot i+1, so slot 1 is seeded on the
      ' first pass only. The last component is reached as i+1 when i = totalSymbol - 1.
      For i = 1 To totalSymbol - 1
        If i = 1 Then
          ' Seeds slot 1. With a start ID, the component takes that ID itself and count 0.
          ' Otherwise its count starts at NumberStartAt and, when grouping, its own component code
          ' becomes its prefix.
          If ItemIdStartAt <> String.Empty Then
            CompType(i) = ItemIdStartAt
            CountItem(i) = 0
            CountAccItem(i) = 0
          Else
            If oHyDwSetting.GroupByComponentCode = True Then
              CompType(i) = oSymbolProperty.GetPropertyStoredInXRecord(ArrComponents(i).SymbolObjID, "ComponentCode")
            End If
            CountItem(i) = NumberStartAt
            CountAccItem(i) = 0
          End If
          ' In this style every component gets a fresh number or ID, and there is no accessory
          ' grouping by model code.
          If OnamingStyle = EnumNamingStyle.InstallationNumber_CircuitNumber_CountItem Then
            If ItemIdStartAt <> String.Empty Then
              ' Each following component receives the next ID in sequence. The count is zeroed
              ' because the ID itself becomes the item ID in the second pass.
              ItemIdStartAt = GetNewItemID(ItemIdStartAt)
              CompType(i + 1) = ItemIdStartAt
              CountItem(i + 1) = 0
              CountAccItem(i + 1) = 0
            Else
              If oHyDwSetting.GroupByComponentCode = True Then
                ' Grouped numbering restarts per component code. A neighbour with the same code
                ' takes the previous count plus one, and a different code starts again at
                ' NumberStartAt, so codes V, V, P with start 1 give V1, V2, P1.
                If oSymbolProperty.GetPropertyStoredInXRecord(ArrComponents(i).SymbolObjID, "ComponentCode") = oSymbolProperty.GetPropertyStoredInXRecord(ArrComponents(i + 1).SymbolObjID, "ComponentCode") Then
                  CompType(i + 1) = CompType(i)
                  CountItem(i + 1) = CountItem(i) + 1
                  CountAccItem(i + 1) = 0
                Else
                  CompType(i + 1) = oSymbolProperty.GetPropertyStoredInXRecord(ArrComponents(i + 1).SymbolObjID, "ComponentCode")
                  CountItem(i + 1) = NumberStartAt
                  CountAccItem(i + 1) = 0
                End If
              Else
                ' Without grouping, every component takes the next number, so NumberStartAt tracks
                ' the last number used.
                NumberStartAt = NumberStartAt + 1
                CountItem(i + 1) = NumberStartAt
                CountAccItem(i + 1) = 0
              End If
            End If
          ElseIf OnamingStyle = EnumNamingStyle.InstallationNumber = True Then
            ' This style restarts at 1 here whatever NumberStartAt held, so the first two
            ' components get 1 and 2.
            NumberStartAt = 1
            CountItem(i) = NumberStartAt
            NumberStartAt = NumberStartAt + 1
            CountItem(i + 1) = NumberStartAt
            CountAccItem(i + 1) = 0
          ElseIf UCase(ArrComponents(i).ModelCode) = UCase(ArrComponents(i + 1).ModelCode) And ArrComponents(i).ModelCode.Trim() <> "" And ArrComponents(i + 1).ModelCode.Trim() <> "" And ArrComponents(i).IsSubSystem = ArrComponents(i + 1).IsSubSystem Then
            If oHyDwSetting.GroupByComponentCode = True Then
              ' Within such a group, the prefix is copied only when both component types match and
              ' are not blank; otherwise the next component's own component code is read.
              If UCase(ArrComponents(i).ComponentType) = UCase(ArrComponents(i + 1).ComponentType) And ArrComponents(i).ComponentType.Trim() <> "" And ArrComponents(i + 1).ComponentType.Trim() <> "" Then
                CompType(i + 1) = CompType(i)
              Else
                CompType(i + 1) = oSymbolProperty.GetPropertyStoredInXRecord(ArrComponents(i + 1).SymbolObjID, "ComponentCode")
              End If
            End If
            ' Example: two equal model codes after count 4 give component i count 4 sub 1 and
            ' component i+1 count 4 sub 2. NumberStartAt is not advanced for group members.
            CountAccItem(i) = CountAccItem(i) + 1
            CountItem(i + 1) = CountItem(i)
            CountAccItem(i + 1) = CountAccItem(i) + 1
          Else
            ' Components that do not form an accessory group follow the same grouped or sequential
            ' numbering as in the first style.
            If oHyDwSetting.GroupByComponentCode = True Then
              If oSymbolProperty.GetPropertyStoredInXRecord(ArrComponents(i).SymbolObjID, "ComponentCode") = oSymbolProperty.GetPropertyStoredInXRecord(ArrComponents(i + 1).SymbolObjID, "ComponentCode") Then
                CompType(i + 1) = CompType(i)
                CountItem(i + 1) = CountItem(i) + 1
                CountAccItem(i + 1) = 0
              Else
                CompType(i + 1) = oSymbolProperty.GetPropertyStoredInXRecord(ArrComponents(i + 1).SymbolObjID, "ComponentCode")
                CountItem(i + 1) = NumberStartAt
                CountAccItem(i + 1) = 0
              End If
            Else
              NumberStartAt = NumberStartAt + 1
              CountItem(i + 1) = NumberStartAt
              CountAccItem(i + 1) = 0
            End If
          End If
        Else
          ' From the second pass of the loop on, slot i already holds its values from the previous
          ' pass, so only slot i+1 is filled.
          If OnamingStyle = EnumNamingStyle.InstallationNumber_CircuitNumber_CountItem Then
            If ItemIdStartAt <> String.Empty Then
              ItemIdStartAt = GetNewItemID(ItemIdStartAt)
              CompType(i + 1) = ItemIdStartAt
              CountItem(i + 1) = 0
              CountAccItem(i + 1) = 0
            Else
              If oHyDwSetting.GroupByComponentCode = True Then
                If oSymbolProperty.GetPropertyStoredInXRecord(ArrComponents(i).SymbolObjID, "ComponentCode") = oSymbolProperty.GetPropertyStoredInXRecord(ArrComponents(i + 1).SymbolObjID, "ComponentCode") Then
                  CompType(i + 1) = CompType(i)
                  CountItem(i + 1) = CountItem(i) + 1
                  CountAccItem(i + 1) = 0
                Else
                  CompType(i + 1) = oSymbolProperty.GetPropertyStoredInXRecord(ArrComponents(i + 1).SymbolObjID, "ComponentCode")
                  CountItem(i + 1) = NumberStartAt
                  CountAccItem(i + 1) = 0
                End If
              Else
                NumberStartAt = NumberStartAt + 1
                CountItem(i + 1) = NumberStartAt
                CountAccItem(i + 1) = 0
              End If
            End If
          ElseIf OnamingStyle = EnumNamingStyle.InstallationNumber = True Then
            ' Later components in this style continue the count that began at 1.
            NumberStartAt = NumberStartAt + 1
            CountItem(i + 1) = NumberStartAt
            CountAccItem(i + 1) = 0
          ElseIf UCase(ArrComponents(i).ModelCode) = UCase(ArrComponents(i + 1).ModelCode) And ArrComponents(i).ModelCode.Trim() <> "" And ArrComponents(i + 1).ModelCode.Trim() <> "" And ArrComponents(i).IsSubSystem = ArrComponents(i + 1).IsSubSystem Then
            If oHyDwSetting.GroupByComponentCode = True Then
              If UCase(ArrComponents(i).ComponentType) = UCase(ArrComponents(i + 1).ComponentType) And ArrComponents(i).ComponentType.Trim() <> "" And ArrComponents(i + 1).ComponentType.Trim() <> "" Then
                CompType(i + 1) = CompType(i)
              Else
                CompType(i + 1) = oSymbolProperty.GetPropertyStoredInXRecord(ArrComponents(i + 1).SymbolObjID, "ComponentCode")
              End If
            End If
            ' Component i may already be inside a group. Its sub-count is bumped only when it
            ' starts a group (the previous model code differs) or when its subsystem flag differs
            ' from the previous component's, so a run A, A, A gets sub-counts 1, 2, 3 rather than
            ' restarting.
            If UCase(ArrComponents(i - 1).ModelCode) = UCase(ArrComponents(i).ModelCode) Then
              If UCase(ArrComponents(i).ModelCode) = UCase(ArrComponents(i + 1).ModelCode) And ArrComponents(i).ModelCode.Trim() <> "" And ArrComponents(i + 1).ModelCode.Trim() <> "" And ArrComponents(i).IsSubSystem <> ArrComponents(i - 1).IsSubSystem Then
                CountAccItem(i) = CountAccItem(i) + 1
              End If
            Else
              CountAccItem(i) = CountAccItem(i) + 1
            End If
            CountItem(i + 1) = CountItem(i)
            CountAccItem(i + 1) = CountAccItem(i) + 1
          Else
            If oHyDwSetting.GroupByComponentCode = True Then
              If oSymbolProperty.GetPropertyStoredInXRecord(ArrComponents(i).SymbolObjID, "ComponentCode") = oSymbolProperty.GetPropertyStoredInXRecord(ArrComponents(i + 1).SymbolObjID, "ComponentCode") Then
                CompType(i + 1) = CompType(i)
                CountItem(i + 1) = CountItem(i) + 1
                CountAccItem(i + 1) = 0
              Else
                CompType(i + 1) = oSymbolProperty.GetPropertyStoredInXRecord(ArrComponents(i + 1).SymbolObjID, "ComponentCode")
                CountItem(i + 1) = NumberStartAt
                CountAccItem(i + 1) = 0
              End If
            Else
              NumberStartAt = NumberStartAt + 1
              CountItem(i + 1) = NumberStartAt
              CountAccItem(i + 1) = 0
            End If
          End If
        End If

      Next i
    ElseIf totalSymbol = 1 Then

      ' With a single symbol, the loop variable i is still 0, so every i + 1 below addresses slot
      ' 1. In the InstallationNumber style the lone component gets NumberStartAt + 1, and
      ' NumberStartAt moves to that value.
      If OnamingStyle = EnumNamingStyle.InstallationNumber = True Then
        CountItem(i + 1) = NumberStartAt + 1
        NumberStartAt = NumberStartAt + 1
        CountAccItem(i + 1) = 0
      Else
        If ItemIdStartAt <> String.Empty Then
          CompType(i + 1) = ItemIdStartAt
          CountItem(i + 1) = 0
          CountAccItem(i + 1) = 0
        Else
          If oHyDwSetting.GroupByComponentCode = True Then
            CompType(i + 1) = oSymbolProperty.GetPropertyStoredInXRecord(ArrComponents(i + 1).SymbolObjID, "ComponentCode")
          End If
          CountItem(i + 1) = NumberStartAt
          CountAccItem(i + 1) = 0
        End If
      End If
    Else
      ' With totalSymbol 0 or negative, nothing is renumbered, and NumberStartAt and ItemIdStartAt
      ' stay unchanged.
      Exit Sub
    End If


    ' Any exception in the second pass is caught and its message shown. Symbols after the failing
    ' one keep their old IDs, but the next-number step after the Try still runs.
    Try
      Dim objID As ObjectId
      Dim ItemID As String = String.Empty
      For i = 1 To totalSymbol
        objID = ArrComponents(i).SymbolObjID
        ' The late-bound object may be Nothing; its Symbol properties are updated only when it is
        ' present.
        Dim obj As Object = GetCompObject(objID)
        ItemID = String.Empty
        Dim AssemblyID As String
        ' Example: installation "10", medium "P", circuit "3" and count 4 give "10-P3.4". When
        ' DisplayItemIDAsNo1 is set and the symbol has an accessory, ItemIdSeparator and "1" are
        ' appended.
        If OnamingStyle = EnumNamingStyle.InstallationNumber Then
          If installationNumber <> "" Then
            ItemID = ItemID & installationNumber & "-"
          End If

          'Issue No. 08395 09.07.09
          If MediumCode.Trim() <> "" Then
            ItemID = ItemID & MediumCode.Trim()
          End If

          If oHyDwSetting.DisplayItemIDAsNo1 = True And IsAccessoryPresent(objID) Then
            Dim strSubId As String = "1"
            ItemID = ItemID & circuitNumber & "." & CountItem(i) & ItemIdSeparator & strSubId
          Else
            ItemID = ItemID & circuitNumber & "." & CountItem(i)
          End If

          'Issue No. 08395 09.07.09
          Dim strAssemblyName As String = String.Empty
          ' Everything before the dot ahead of the count, "10-P3" in the example, is taken as the assembly name
          ' and saved to the drawing only when it differs from the stored ISO prefix. A dot at
          ' position 0 leaves the name empty.
          Dim strDWGAssemblyName As String = GetISOPrefix(acDoc)
          Dim iLastPos As Integer = ItemID.LastIndexOf(".")
          If oHyDwSetting.DisplayItemIDAsNo1 = True And IsAccessoryPresent(objID) Then
            iLastPos = ItemID.LastIndexOf(".", ItemID.LastIndexOf(ItemIdSeparator) - 1)
          End If
          If iLastPos > 0 Then
            strAssemblyName = ItemID.Substring(0, iLastPos)
          End If
          If strAssemblyName <> strDWGAssemblyName Then
            SaveISOPrefix(strAssemblyName, acDoc)
          End If

        ElseIf CountAccItem(i) <> 0 Then
          ' For accessory-group members, the sub-count is appended according to the style. Count 4
          ' sub 2 gives "4" plus GetSuffixChar(2) here, "4.2" for DotCount_CountItem and "4-2" for
          ' CountItem_DashCount, each after the CompType prefix when grouping.
          If OnamingStyle = EnumNamingStyle.CountItem_DotCount Then
            If oHyDwSetting.GroupByComponentCode = True Then
              ItemID = CompType(i)
            End If
            If oHyDwSetting.DisplayItemIDAsNo1 = True And IsAccessoryPresent(objID) Then
              Dim StrSub As String = "1"
              If IsAccerySubIDNumeric = False Then
                StrSub = GetSuffixChar("1")
              End If

              'Issue No. 08320 : (05.06.09) : to display accessories Subheading in ItemID as per Assembly IDs setting
              ItemID = ItemID & CountItem(i) & GetSuffixChar(CountAccItem(i)) & ItemIdSeparator & StrSub
            Else

              'Issue No. 08320 : (05.06.09) : to display accessories Subheading in ItemID as per Assembly IDs setting
              ItemID = ItemID & CountItem(i) & GetSuffixChar(CountAccItem(i))
            End If
          ElseIf OnamingStyle = EnumNamingStyle.DotCount_CountItem = True Then
            If oHyDwSetting.GroupByComponentCode = True Then
              ItemID = CompType(i)
            End If
            If oHyDwSetting.DisplayItemIDAsNo1 = True And IsAccessoryPresent(objID) Then
              Dim StrSub As String = "1"
              If IsAccerySubIDNumeric = False Then
                StrSub = GetSuffixChar("1")
              End If
              ItemID = ItemID & CountItem(i) & "." & CountAccItem(i) & ItemIdSeparator & StrSub
            Else
              ItemID = ItemID & CountItem(i) & "." & CountAccItem(i)
            End If
          ElseIf OnamingStyle = EnumNamingStyle.CountItem_DashCount = True Then
            If oHyDwSetting.GroupByComponentCode = True Then
              ItemID = CompType(i)
            End If
            If oHyDwSetting.DisplayItemIDAsNo1 = True And IsAccessoryPresent(objID) Then
              Dim StrSub As String = "1"
              If IsAccerySubIDNumeric = False Then
                StrSub = GetSuffixChar("1")
              End If

              'Issue No. 08320 : (05.06.09) : to display accessories Subheading in ItemID as per Assembly IDs setting
              ItemID = ItemID & CountItem(i) & "-" & CountAccItem(i) & ItemIdSeparator & StrSub
            Else

              'Issue No. 08320 : (05.06.09) : to display accessories Subheading in ItemID as per Assembly IDs setting
              ItemID = ItemID & CountItem(i) & "-" & CountAccItem(i)
            End If
          ElseIf OnamingStyle = EnumNamingStyle.CircuitNumber_CountItem = True Then
            ' CircuitNumber_CountItem builds an ID for group members only when identical items are
            ' grouped and counted per assembly. Otherwise, as with any style not listed here,
            ' ItemID stays as the prefix or empty.
            If oHyDwSetting.GroupByComponentCode = True Then
              ItemID = CompType(i)
            End If

            'Issue No :08565
            If oHyDwSetting.CompGroupIdenticalItems = True And oHyDwSetting.ComponentItemIDCount = EnumItemIDCount.CountComponentPerAssembly Then
              If oHyDwSetting.DisplayItemIDAsNo1 = True And IsAccessoryPresent(objID) Then
                Dim StrSub As String = "1"
                If IsAccerySubIDNumeric = False Then
                  StrSub = GetSuffixChar("1")
                End If
                ItemID = ItemID & CountItem(i) & ItemIdSeparator & StrSub
              Else
                ItemID = ItemID & CountItem(i)
              End If
            End If
          End If
        Else
          ' For components outside a group, a generated start ID in CompType becomes the whole
          ' item ID. Otherwise the ID is the prefix plus the count, so "V" and 2 give "V2".
          If ItemIdStartAt <> String.Empty Then
            ItemID = CompType(i)
          Else

            If oHyDwSetting.GroupByComponentCode = True Then
              ItemID = CompType(i)
            End If

            If oHyDwSetting.DisplayItemIDAsNo1 = True And IsAccessoryPresent(objID) Then
              Dim StrSub As String = "1"
              If IsAccerySubIDNumeric = False Then
                StrSub = GetSuffixChar("1")
              End If
              ItemID = ItemID & CountItem(i) & ItemIdSeparator & StrSub
            Else
              ItemID = ItemID & CountItem(i)
            End If
          End If
        End If
        Dim SeparatorStr As String = "."
        If oHyDwSetting.ComponentItemIDSeparator = EnumItemIDSeparator.Dash Then
          SeparatorStr = "-"
        End If
        ' AssemblyID is read from the symbol after this call and is used below to strip an old
        ' assembly prefix from the stored item ID.
        AddPrefix(objID, ItemID, CountItem(i), ItemIdSeparator, oHyDwSetting.DisplayItemIDAsNo1, CompType(i))
        AssemblyID = oSymbolProperty.GetAssemblyID(objID)
        Dim SubsystemItemID As String = String.Empty
        ' Children of a subsystem take their parent's subsystem item ID as their assembly ID when
        ' the assembly checkbox is clear.
        If oSymbolProperty.IsChildEntity(objID) = True Then
          SubsystemItemID = oSymbolProperty.GetParentSubsystemItemID(objID)
        End If
        ' Top-level symbols always get the text box value as their assembly ID, checked or not.
        ' Children are left alone when the box is checked and get the parent subsystem ID when it
        ' is clear. The same rule is applied again to the late-bound object below.
        If ArrComponents(i).IsEnvelope = True Then
          If ChkAssmblyID.Checked = True Then
            If oSymbolProperty.IsChildEntity(objID) = False Then
              oSymbolProperty.UpadateEnvelopeAssemblyID(objID, txtAssemblyID.Text.Trim())
            End If
          Else
            If oSymbolProperty.IsChildEntity(objID) = False Then
              oSymbolProperty.UpadateEnvelopeAssemblyID(objID, txtAssemblyID.Text.Trim())
            Else
              oSymbolProperty.UpadateEnvelopeAssemblyID(objID, SubsystemItemID.Trim())
            End If
          End If
        Else
          If ChkAssmblyID.Checked = True Then
            If oSymbolProperty.IsChildEntity(objID) = False Then
              oSymbolProperty.UpadateAssemblyID(objID, txtAssemblyID.Text.Trim())
            End If
          Else
            If oSymbolProperty.IsChildEntity(objID) = False Then
              oSymbolProperty.UpadateAssemblyID(objID, txtAssemblyID.Text.Trim())
            Else
              oSymbolProperty.UpadateAssemblyID(objID, SubsystemItemID.Trim())
            End If
          End If
        End If
        If ChkAssmblyID.Checked = True Then
          If obj IsNot Nothing Then
            If oSymbolProperty.IsChildEntity(objID) = False Then
              obj.Symbol.AssemblyID.Value = txtAssemblyID.Text.Trim()
            End If
          End If
        Else
          If obj IsNot Nothing Then
            If oSymbolProperty.IsChildEntity(objID) = False Then
              obj.Symbol.AssemblyID.Value = txtAssemblyID.Text.Trim()
            Else
              obj.Symbol.AssemblyID.Value = SubsystemItemID.Trim()
            End If
          End If
        End If
        Dim str1 As String = String.Empty
        ' With the checkbox set, the ID stored on the symbol replaces the one built above, and an
        ' existing assembly prefix is swapped. Assembly "A1", stored "A0-12" and separator "."
        ' give "A1-12"; a stored ID without the old prefix just gets "A1-" in front.
        If ChkAssmblyID.Checked = True Then
          If ArrComponents(i).IsEnvelope = True Then
            ItemID = oSymbolProperty.GetEnvelopeItemID(objID)
          Else
            ItemID = oSymbolProperty.GetItemID(objID)
          End If
          If txtAssemblyID.Text.Trim() <> "" Then
            If oSymbolProperty.IsChildEntity(objID) = False Then
              If ItemIdSeparator = "." Then
                If ItemID.StartsWith(AssemblyID.ToString() & "-") Then
                  str1 = txtAssemblyID.Text.Trim() & "-" & ItemID.Replace(AssemblyID & "-", "")
                Else

                  str1 = txtAssemblyID.Text.Trim() & "-" & ItemID
                End If
              Else
                If ItemID.StartsWith(AssemblyID.ToString() & ".") Then
                  str1 = txtAssemblyID.Text.Trim() & "." & ItemID.Replace(AssemblyID & ".", "")
                Else
                  str1 = txtAssemblyID.Text.Trim() & "." & ItemID
                End If
              End If
            End If
          End If
        Else
          ' With the checkbox clear, the display text puts the assembly text in front of the new
          ' ID, or the parent subsystem ID for children. With an empty text box, only children of
          ' a subsystem with a non-empty ID get a prefix, and only when DisplayAssemblyID is on.
          If txtAssemblyID.Text.Trim() <> "" Then
            If oSymbolProperty.IsChildEntity(objID) = False Then
              If ItemIdSeparator = "." Then
                str1 = txtAssemblyID.Text.Trim() & "-" & ItemID
              Else
                str1 = txtAssemblyID.Text.Trim() & "." & ItemID
              End If
            Else
              If ItemIdSeparator = "." Then
                str1 = SubsystemItemID.Trim() & "-" & ItemID
              Else
                str1 = SubsystemItemID.Trim() & "." & ItemID
              End If
            End If
          Else
            If oHyDwSetting.DisplayAssemblyID = True And SubsystemItemID <> "" Then
              If oSymbolProperty.IsChildEntity(objID) = True Then
                If ItemIdSeparator = "." Then
                  str1 = SubsystemItemID.Trim() & "-" & ItemID
                Else
                  str1 = SubsystemItemID.Trim() & "." & ItemID
                End If
              End If
            End If

          End If
          ' The newly built ID is stored on the symbol only in this unchecked branch; envelopes
          ' use their own update method.
          If ArrComponents(i).IsEnvelope = True Then
            oSymbolProperty.UpdateEnvelopeItemID(objID, Trim(ItemID))
          Else
            ObvaRia.SymbolProperty.UpadateItemID(objID, Trim(ItemID), acDoc, False)

          End If
          If obj IsNot Nothing Then
            obj.Symbol.ItemID.Value = Trim(ItemID)
          End If
        End If
        ' str1 is shown only when DisplayAssemblyID is on and a prefixed text was built; otherwise
        ' the bare item ID is displayed.
        If oHyDwSetting.DisplayAssemblyID = True And str1 <> String.Empty Then
          If ArrComponents(i).IsEnvelope = True Then
            If ArrComponents(i).IsSubSystem = True Then
              oSymbolProperty.UpdateEnvelopeDisplayTextForSubSystemChild(objID, "ItemID", Trim(str1))
            Else
              oSymbolProperty.UpdateEnvelopeDisplayText(objID, "ItemID", Trim(str1))
            End If
          Else
            ChangeItemIdDispType(objID, str1)
          End If
        Else
          If ArrComponents(i).IsEnvelope = True Then
            If ArrComponents(i).IsSubSystem = True Then
              oSymbolProperty.UpdateEnvelopeDisplayTextForSubSystemChild(objID, "ItemID", Trim(ItemID))
            Else
              oSymbolProperty.UpdateEnvelopeDisplayText(objID, "ItemID", Trim(ItemID))
            End If
          Else
            ChangeItemIdDispType(objID, ItemID)
          End If
        End If
        ''------------------------Create Balloons While generating Item ID ----------------------''
        If ArrComponents(i).IsSubSystem = True Then
          ' Subsystem members are redrawn with the child balloon methods. The overloads without a
          ' style keep the balloon each symbol already has, while an explicit style is also
          ' recorded with UpdateBalloonTypeInActiveSystem.
          If ArrComponents(i).IsEnvelope = True Then
            If ChkUseCurntBalloonType.Checked = False Then
              oSymbolProperty.DrawEnvelopeBalloonForChild(objID, BalloonStyle)
              UpdateBalloonTypeInActiveSystem(obj, BalloonStyle)
            Else
              oSymbolProperty.DrawEnvelopeBalloonForChild(objID)
            End If
          Else    'Issue No. 08503 29.10.09
            If ChkUseCurntBalloonType.Checked = False Then
              oSymbolProperty.DrawBalloonForSubsystemChild(objID, BalloonStyle)
              UpdateBalloonTypeInActiveSystem(obj, BalloonStyle)
            Else
              oSymbolProperty.DrawBalloonForSubsystemChild(objID)
            End If
          End If
        Else
          If ChkUseCurntBalloonType.Checked = False Then
            ' Top-level symbols pick the style by kind. A valid subsystem first has its unused
            ' balloons deleted and then uses SubsystemBalloonStyle, a hose uses HoseBalloonStyle,
            ' and anything else uses BalloonStyle.
            If oSymbolProperty.IsValidSubSystem(objID) Then
              oSymbolProperty.DeleteAllUnUsedBalloonsforSubSystem(objID)
              oSymbolProperty.DrawBalloon(objID, SubsystemBalloonStyle, False)
              UpdateBalloonTypeInActiveSystem(obj, SubsystemBalloonStyle)
            Else
              If oSymbolProperty.IsHose(objID) Then
                oSymbolProperty.DrawBalloon(objID, HoseBalloonStyle, False)
                UpdateBalloonTypeInActiveSystem(obj, HoseBalloonStyle)
              Else
                oSymbolProperty.DrawBalloon(objID, BalloonStyle, False)
                UpdateBalloonTypeInActiveSystem(obj, BalloonStyle)
              End If
            End If
          Else
            oSymbolProperty.DrawBalloon(objID)
          End If
        End If
        ' The count used for this component code is saved to the drawing together with the
        ' component type and prefix.
        If oHyDwSetting.GroupByComponentCode = True Then
          SaveLastComponentCodeItemIDUsed(acDoc, ArrComponents(i).ComponentType, CompType(i), CountItem(i))
        End If
        ' DoEvents lets the form repaint the progress label while the loop runs on the UI thread.
        lblStatus.Text = resManager.GetString("UpdatingComponents") & i & " " & resManager.GetString("Of") & " " & totalSymbol
        System.Windows.Forms.Application.DoEvents()
      Next i
      'set NumberStartAt to next available Item ID
    Catch ex As System.Exception ' error while updating ItemID
      MessageBox.Show(ex.Message)
    End Try
    ' Prepares the next start value. Without grouping, the start ID or NumberStartAt is advanced
    ' one past the last one used, so start 5 with three ungrouped, different components uses 5, 6,
    ' 7 and leaves 8.
    If oHyDwSetting.GroupByComponentCode = False Then
      If ItemIdStartAt <> String.Empty Then
        ItemIdStartAt = GetNewItemID(ItemIdStartAt)
      Else
        NumberStartAt = NumberStartAt + 1
      End If
    Else
      If oHyDwSetting.GroupByComponentCode = True Then
        ' With grouping, the next start is the last component's count plus one, so a last count of
        ' 3 gives 4 whatever counts other codes reached.
        NumberStartAt = CountItem(UBound(CountItem)) + 1
      End If
    End If
    ' Refreshes the screen so the rewritten text and balloons appear once the whole run has
    ' finished.
    acDoc.Editor.UpdateScreen()
  End Sub

#End Region

End Class

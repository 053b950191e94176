Imports VestLocalization
Imports HyDrawCAD_CommonFunction.CCommonFunction
Imports HyDrawCAD2024_Utility
Imports HyDrawSystem
Namespace Global.HyDrawCAD_PropertyManager
Partial Public Class PropertyManager
    Inherits System.Windows.Forms.UserControl


    ''' <summary>Assign accessory Item ID</summary>
    ''' <param name="oAccessories"></param>    
    ''' <remarks></remarks>
    Private Sub AssignAccessoryItemID(oAccessories As Accessories)
        ' Any error in numbering is swallowed, so accessories that were not reached keep whatever
        ' ID they had, possibly blank.
        Try
            Dim objComp = HyDrawPropertyGrid.SelectedObject
            Try
                ' If the component's accessories are kept out of the parts list, their IDs become
                ' editable, blanks get "?" and no numbering happens; if this property lookup
                ' fails, the error is ignored and normal numbering goes on.
                If objComp.internalproperties.item("IncludedAccessoriesinPartsList").value = False Then
                    For i = 0 To oAccessories.Count - 1
                        oAccessories(i).ItemID.IsReadonly = False
                        If oAccessories(i).ItemID.Value = String.Empty Then oAccessories(i).ItemID.Value = "?"
                    Next
                    Exit Sub
                End If
            Catch
            End Try
            ' The cached settings object is filled only once, while oSettingsUtility is read fresh
            ' on every call, so naming style and component-code grouping follow the current
            ' drawing while separator, count mode and the No1 option come from the cached copy.
            If objsettingsutilty Is Nothing Then objsettingsutilty = CUtility.ReadData(oDocument)
            Dim oSettingsUtility As Settings = CUtility.ReadData(oDocument)
            If ocomponentdata Is Nothing Then ocomponentdata = New TalvaBex.ComponentData
            Dim oCompData = ocomponentdata
            If oAccessories.Count > 0 Then
                'Do not assign same process for AM101 and FD and FM422, AM401 component named appear as component itemid for accessory itemid.
                ' in new version like FD component itemid will be same as accessory item id as per user selection as below impact on save drawing issue
                If objsettingsutilty.DisplayAccessoryItemIDAsPerComponent = False Then
                    ' Independent numbering: every accessory with a blank ID draws a new number
                    ' from the drawing counter that matches the naming style, and accessories that
                    ' already have an ID keep it.
                    For i = 0 To oAccessories.Count - 1
                        If oAccessories(i).ItemID.Value = String.Empty Then
                            ' Branch-based style: the ID is the medium code of the accessory's
                            ' type group followed by the next number for that medium, and saving
                            ' it right away makes the next accessory get the following number.
                            If oSettingsUtility.NamingStyle = Settings.EnumNamingStyle.BranchBased Then
                                Dim sType As String = oCompData.GetComponentTypeGroupInternalName(oAccessories(i).ComponentType)
                                Dim sModelMedium As String = CStr(oCompData.GetMediumCode(sType))
                                Dim sid = CUtility.GetNewItemIDMediumCode(oDocument, sModelMedium)
                                oAccessories(i).ItemID.Value = sModelMedium & sid
                                CUtility.SaveLastItemIDUsedWithMediumCode(sid, oDocument, sModelMedium)
                            Else
                                ' Grouping by component code keeps a separate counter for each
                                ' accessory type and code pair, and the ID is that code followed
                                ' by its next number.
                                If oSettingsUtility.GroupByComponentCode Then
                                    Dim oComponentCode As String = oAccessories(i).ComponentCode
                                    Dim sID As String = CUtility.GetNewItemIDComponentCode(oDocument, oAccessories(i).ComponentType, oComponentCode)
                                    oAccessories(i).ItemID.Value = oComponentCode & sID
                                    CUtility.SaveLastComponentCodeItemIDUsed(oDocument, oAccessories(i).ComponentType, oComponentCode, sID)
                                Else
                                    ' Otherwise a single document-wide running number is used and
                                    ' saved back, so the next blank accessory or component
                                    ' continues from it.
                                    Dim sID As String = CUtility.GetNewItemID(oDocument)
                                    oAccessories(i).ItemID.Value = sID
                                    CUtility.SaveLastItemIDUsed(sID, oDocument)
                                End If
                            End If
                        End If
                    Next
                Else
                    ' Derived numbering: each accessory ID is built from the selected component's
                    ' own item ID plus a separator and a number or letter suffix.
                    Dim oHandlevalue As String = Nothing
                    Dim oComponentEntity As Autodesk.AutoCAD.DatabaseServices.Entity = Nothing
                    If objComp IsNot Nothing Then
                        oHandlevalue = objComp.Symbol.ShapeID
                        oComponentEntity = GetEntityFromHandle(oHandlevalue)
                    End If
                    Dim sComponentID As String
                    Dim isNo1Exist As Boolean = False
                    ' Falls back to a fresh document running number when no component is selected.
                    If objComp IsNot Nothing Then
                        sComponentID = objComp.Symbol.ItemID.value.ToString
                    Else
                        sComponentID = CUtility.GetNewItemID(oDocument)
                    End If
                    Dim oSeparatorString As String = ""
                    ' Any separator setting other than Dash or Point leaves the separator empty,
                    ' so suffixes are appended straight onto the component ID.
                    If objsettingsutilty.ItemIDSeparator = Settings.EnumItemIDSeparator.Dash Then
                        oSeparatorString = "-"
                    ElseIf objsettingsutilty.ItemIDSeparator = Settings.EnumItemIDSeparator.kDot Then
                        oSeparatorString = "."
                    End If
                    Dim oStringToBeRemove As String
                    ' With the No1 option, a component ID such as "P12-1" loses its last two
                    ' characters and becomes "P12", and numbering starts at 2 or B because the
                    ' component itself holds number 1 or A.
                    If objsettingsutilty.DisplayItemIDAsNo1 Then
                        If sComponentID.EndsWith(oSeparatorString & "1") Then
                            ' An ID that is only the separator and "1" is not cut down; it gets
                            ' "A" appended instead, and isNo1Exist stays False.
                            If sComponentID.Length > (oSeparatorString & "1").Length Then
                                oStringToBeRemove = sComponentID.Remove(sComponentID.Length - (oSeparatorString & "1").Length)
                                sComponentID = oStringToBeRemove
                                isNo1Exist = True
                            Else
                                sComponentID = sComponentID & oSeparatorString & "A"
                            End If

                        End If

                    End If
                    For i = 0 To oAccessories.Count - 1
                        Dim oPreviousID As String = String.Empty
                        ' The previous accessory's ID, which may have been assigned earlier in
                        ' this same loop, is the base for the next increment.
                        If i <> 0 Then oPreviousID = oAccessories(i - 1).ItemID.Value
                        If oAccessories(i).ItemID.Value = String.Empty Then
                            Dim NewItemID As String = String.Empty
                            Dim AccesorySuffix As Integer
                            ' With no previous ID the suffix starts from the accessory's position:
                            ' for i = 0, component "P12" and separator "-", Number mode gives
                            ' "P12-1", or "P12-2" after a No1 cut, and Character mode gives
                            ' "P12-A" or "P12-B".
                            If oPreviousID = "" Then
                                Dim UcaseBase As Integer = 64 'A
                                If isNo1Exist Then
                                    If objsettingsutilty.AccessoryItemIDCount = Settings.EnumItemIDCount.kNumeric Then
                                        NewItemID = sComponentID & oSeparatorString & i + 2
                                    ElseIf objsettingsutilty.AccessoryItemIDCount = Settings.EnumItemIDCount.kAlphabetic Then
                                        NewItemID = sComponentID & oSeparatorString & Chr(UcaseBase + 2)
                                    End If
                                Else
                                    If objsettingsutilty.AccessoryItemIDCount = Settings.EnumItemIDCount.kNumeric Then
                                        NewItemID = sComponentID & oSeparatorString & i + 1
                                    ElseIf objsettingsutilty.AccessoryItemIDCount = Settings.EnumItemIDCount.kAlphabetic Then
                                        NewItemID = sComponentID & oSeparatorString & Chr(UcaseBase + 1)
                                    End If
                                End If

                            Else
                                Dim Suffix As String = String.Empty
                                Dim Prefix As String = String.Empty
                                ' The code first tries to read a two-character numeric suffix so
                                ' that numbers such as 10 to 99 are caught whole; if the ID is too
                                ' short, the Substring error is caught and Suffix stays empty.
                                If oPreviousID.Length > 1 Then
                                    Try
                                        If oSeparatorString = String.Empty Then
                                            ' With no separator, the suffix is read at the
                                            ' component ID's length: "P121" with component "P12"
                                            ' asks for two characters at position 3, which throws
                                            ' and leaves Suffix empty.
                                            Suffix = oPreviousID.Substring(sComponentID.Length, 2)
                                        Else
                                            If oPreviousID.Contains(oSeparatorString) Then
                                                If oSettingsUtility.NamingStyle = Settings.EnumNamingStyle.BranchBased Then
                                                    ' Branch-based IDs split at the last separator, and
                                                    ' all text after it is taken;
                                                    ' other styles take the two characters after the
                                                    ' first separator.
                                                    Suffix = oPreviousID.Substring(oPreviousID.LastIndexOf(oSeparatorString) + 1)
                                                Else
                                                    Suffix = oPreviousID.Substring(oPreviousID.IndexOf(oSeparatorString) + 1, 2)
                                                End If
                                            Else
                                                Suffix = oPreviousID.Substring(oPreviousID.Length - 2, 2)
                                            End If
                                        End If
                                    Catch
                                    End Try
                                    ' An empty, non-numeric, or separator-holding suffix (".2" or
                                    ' "-2" pass IsNumeric but hold a separator) falls back to the
                                    ' single character right after the split point, and everything
                                    ' up to that point becomes the prefix.
                                    If Not IsNumeric(Suffix) Or Suffix.Contains(".") Or Suffix.Contains("-") Then
                                        If oSeparatorString = String.Empty Then
                                            ' Example: previous "P12-2" with the two-character
                                            ' read failing gives Suffix "2" and Prefix "P12-";
                                            ' with no separator, "P121" gives Suffix "1" and
                                            ' Prefix "P12".
                                            Suffix = oPreviousID(sComponentID.Length)
                                            Prefix = oPreviousID.Remove(sComponentID.Length)
                                        Else
                                            If oPreviousID.Contains(oSeparatorString) Then
                                                If oSettingsUtility.NamingStyle = Settings.EnumNamingStyle.BranchBased Then
                                                    Suffix = oPreviousID(oPreviousID.LastIndexOf(oSeparatorString) + 1)
                                                    Prefix = oPreviousID.Remove(oPreviousID.LastIndexOf(oSeparatorString) + 1)
                                                Else
                                                    Suffix = oPreviousID(oPreviousID.IndexOf(oSeparatorString) + 1)
                                                    Prefix = oPreviousID.Remove(oPreviousID.IndexOf(oSeparatorString) + 1)
                                                End If
                                            Else
                                                Suffix = oPreviousID.Substring(oPreviousID.Length - 1)
                                                Prefix = oPreviousID.Remove(oPreviousID.Length - 1)
                                            End If
                                        End If
                                    Else
                                        ' A two-character numeric suffix is already in Suffix
                                        ' here, so only the prefix before it is cut: "P12-10"
                                        ' gives Prefix "P12-" and Suffix "10".
                                        If oSeparatorString = String.Empty Then
                                            Prefix = oPreviousID.Remove(sComponentID.Length)
                                        Else
                                            If oPreviousID.Contains(oSeparatorString) Then
                                                If oSettingsUtility.NamingStyle = Settings.EnumNamingStyle.BranchBased Then
                                                    Prefix = oPreviousID.Remove(oPreviousID.LastIndexOf(oSeparatorString) + 1)
                                                Else
                                                    Prefix = oPreviousID.Remove(oPreviousID.IndexOf(oSeparatorString) + 1)
                                                End If
                                            Else
                                                Prefix = oPreviousID.Remove(oPreviousID.Length - 1)
                                            End If

                                        End If
                                    End If

                                Else
                                    ' A one-character previous ID is all suffix, with an empty
                                    ' prefix.
                                    Suffix = oPreviousID(oPreviousID.Length - 1)
                                    Prefix = oPreviousID.Remove(oPreviousID.Length - 1, 1)
                                End If

                                ' Numeric suffixes go up by one through CDbl, so "P12-10" becomes
                                ' "P12-11" and a leading zero is dropped ("09" gives "10"); a
                                ' letter moves to the next character code, so "P12-B" becomes
                                ' "P12-C".
                                If IsNumeric(Suffix) Then
                                    NewItemID = Prefix & CDbl(Suffix) + 1
                                Else
                                    ' Convert.ToChar needs Suffix to be exactly one character
                                    ' here.
                                    Dim AscUcase As Integer = Convert.ToInt32(Convert.ToChar(Suffix))
                                    NewItemID = Prefix & Chr(AscUcase + 1)
                                End If
                            End If
                            ' When the component ID is empty, the result would start with the
                            ' separator, so that first character is removed.
                            If oSeparatorString <> String.Empty AndAlso NewItemID.StartsWith(oSeparatorString) Then
                                NewItemID = NewItemID.Remove(0, 1)
                            End If
                            oAccessories(i).ItemID.Value = NewItemID.Trim
                            ' Only an ID that parses wholly as a positive integer, which can
                            ' happen only when the prefix and separator are empty or numeric, is
                            ' written back as the document's last running number.
                            Integer.TryParse(NewItemID, AccesorySuffix)
                            If AccesorySuffix > 0 Then CUtility.SaveLastItemIDUsed(AccesorySuffix, oDocument)
                        End If
                    Next
                End If
            End If
        Catch
        End Try
    End Sub
    ''' <summary>
    ''' Walks the 1-based Collection from its end and returns the first non-blank ID, which is the
    ''' most recently added one; if all are blank the function returns Nothing.
    ''' </summary>
    Private Function GetLastUsedAccessoryIDofSameModel(oAccColl As Collection) As String
        Dim Count As Integer = oAccColl.Count
        For i = Count To 1 Step -1
            Dim sAccessory As Accessory = oAccColl(i)
            If sAccessory.ItemID.Value.Trim <> "" Then
                Return sAccessory.ItemID.Value
            End If
        Next
    End Function

    ''' <summary>Gets the last used accessory ID.</summary>
    ''' <param name="oAccessories">The o accessories.</param>
    ''' <returns></returns>
    Private Function GetLastUsedAccessoryID(oAccessories As HyDrawSystem.Accessories) As String

        ' oID holds the ID whose suffix ranks highest so far; it stays empty if no accessory has a
        ' non-blank ID.
        Dim oID As String = String.Empty
        Dim oHighestIDSuffix As String = String.Empty
        Dim oLastAccID As String = String.Empty
        Try
            Dim CurrentIDSuffix As String = String.Empty
            For Each oAccessory As Accessory In oAccessories
                If oAccessory.ItemID.Value.Trim <> "" Then
                    CurrentIDSuffix = String.Empty
                    oLastAccID = oAccessory.ItemID.Value
                    If oLastAccID.Length > 1 Then
                        ' The suffix is the last two characters when they are numeric and hold no
                        ' point, otherwise the last character; "A9" gives "9" and "A12" gives
                        ' "12".
                        CurrentIDSuffix = oLastAccID.Substring(oLastAccID.Length - 2, 2)
                        If Not IsNumeric(CurrentIDSuffix) Or CurrentIDSuffix.Contains(".") Then
                            CurrentIDSuffix = oLastAccID(oLastAccID.Length - 1)
                        End If
                    Else
                        CurrentIDSuffix = oLastAccID(oLastAccID.Length - 1)
                    End If

                    ' Suffixes compare as integers only when both are numeric; the first non-blank
                    ' ID is always compared as a string against the empty starting value and wins,
                    ' so with "A9" then "A12", "9" is taken first and then 12 > 9 picks "A12".
                    If IsNumeric(CurrentIDSuffix) And IsNumeric(oHighestIDSuffix) Then
                        If CInt(CurrentIDSuffix) > CInt(oHighestIDSuffix) Then
                            oHighestIDSuffix = CurrentIDSuffix
                            oID = oLastAccID
                        End If
                    Else
                        If CurrentIDSuffix > oHighestIDSuffix Then
                            oHighestIDSuffix = CurrentIDSuffix
                            oID = oLastAccID
                        End If
                    End If
                End If
            Next
        Catch ex As Exception

        End Try
        Return oID
    End Function
    ''' <summary>
    ''' Checks if same Accessory Model coe exists for this accessory 
    ''' </summary>
    ''' <param name="oAccessories"></param>
    ''' <param name="oAccessory"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function IsSameModelCodeExit(oAccessories As Accessories, oAccessory As Accessory, ByRef oAccColl As Collection) As Boolean
        ' Collects every accessory, including the one being checked if it is in the list, whose
        ' trimmed model code matches case-insensitively; blank model codes never match. Keys are
        ' NameIDs, so two accessories with the same NameID make Collection.Add raise an error.
        Dim oModelCodeColl As Collection = New Collection
        'Multiple Accesories of same model code can be added
        For Each oAcc As Accessory In oAccessories
            If CType(oAcc.ModelData, Properties).Item("ModelCode").Value.Trim <> "" Then
                If UCase(CType(oAcc.ModelData, Properties).Item("ModelCode").Value.Trim) = UCase(CType(oAccessory.ModelData, Properties).Item("ModelCode").Value.Trim) Then
                    oModelCodeColl.Add(oAcc, oAcc.NameID)
                End If
            End If
        Next
        ' Returns True, and hands back the group through oAccColl, only when at least two
        ' accessories share the model code and one of them was present initially. When the group
        ' is large enough but none was initial, oAccColl is left as the caller passed it.
        If oModelCodeColl.Count > 1 Then
            For Each oAccTemp As Accessory In oModelCodeColl
                If oInitialAccessories.Contains(oAccTemp.NameID) Then '*** If its its exist modelcode then exit
                    oAccColl = oModelCodeColl
                    Return True
                End If
            Next
            Return False
        Else
            oAccColl = Nothing
            Return False
        End If
    End Function
    Private Function GetLastUsedAccessoryIndex(oAccessories As HyDrawSystem.Accessories) As String

        Dim oID As String = String.Empty
        Try
            ' Gives the last non-empty ID in list order, and only when the component started with
            ' accessories; otherwise, or on any error, it gives an empty string.
            If oInitialAccessories.Count > 0 Then
                For Each oAccessory As Accessory In oAccessories
                    If oAccessory.ItemID.Value <> String.Empty Then
                        oID = oAccessory.ItemID.Value
                    End If
                Next
            End If
        Catch ex As Exception

        End Try
        Return oID
    End Function
    ''' <summary>
    ''' Each blank accessory gets the next document running ID; if that ID already appears among
    ''' these accessories (compared case-insensitively), CUtility.GetNewItemID is called with the
    ''' previous candidate until a free one is found.
    ''' </summary>
    Private Sub AssignSystemAccessoryID(ByRef oAccessries As Accessories)
        If Not oAccessries Is Nothing Then
            If oAccessries.Count > 0 Then
                Dim oTempAccID As String = String.Empty
                Dim oAccID As String = String.Empty
                For Each oAccessory As Accessory In oAccessries
                    If oAccessory.ItemID.Value = String.Empty Then
                        Dim ID As Boolean = True
                        oTempAccID = CUtility.GetNewItemID(oDocument)
                        While ID = True
                            oAccID = oTempAccID
                            ID = IsAccessoryIDExists(oAccID, oAccessries)
                            If ID = True Then
                                oTempAccID = CUtility.GetNewItemID(oTempAccID)
                            End If
                        End While

                        oAccessory.ItemID.Value = oAccID
                    End If
                Next
                ' The counter is saved once, after the loop, with the last ID that was assigned;
                ' if no accessory was blank, oAccID is still empty at this point.
                CUtility.SaveLastItemIDUsed(oAccID, oDocument)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Maps 1 to "A" through 26 to "Z"; larger values add a leading "A" per 26, so 27 gives "AA"
    ''' and 53 gives "AAA".
    ''' </summary>
    Private Function GetSuffixChar(Index As Integer) As String
        If Index <= 26 Then
            Return Chr(64 + Index).ToString
        Else
            Return "A" & GetSuffixChar(Index - 26)
        End If
    End Function
    ''' <summary>
    ''' Matches case-insensitively using the resource manager's culture, and returns at the first
    ''' accessory whose ID matches.
    ''' </summary>
    Private Function IsAccessoryIDExists(ID As String, oAccess As Accessories) As String
        For Each oAccessory As Accessory In oAccess
            If oAccessory.ItemID.Value.ToUpper(resManager.GetEnCurrentCulture) = ID.ToUpper(resManager.GetEnCurrentCulture) Then
                Return True
            End If
        Next
        Return False
    End Function
    Private Function GetEntityFromHandle(EntityHandleValue As String) As Autodesk.AutoCAD.DatabaseServices.Entity
        ' The handle text is read as a decimal number through CLng, and GetObjectId is asked not
        ' to create an ID for a handle it cannot find.
        Dim oObjID As Autodesk.AutoCAD.DatabaseServices.ObjectId = oDocument.Database.GetObjectId(False, New Autodesk.AutoCAD.DatabaseServices.Handle(CLng(EntityHandleValue)), 0)
        Using oTransaction As Autodesk.AutoCAD.DatabaseServices.Transaction = oTransactionManager.StartTransaction
            Try
                ' The entity is opened read-only, and the transaction is committed before the
                ' entity is returned; if opening fails, the transaction is aborted and the
                ' function returns Nothing.
                Dim oEntity As Autodesk.AutoCAD.DatabaseServices.Entity = oTransaction.GetObject(oObjID, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead)
                oTransaction.Commit()
                Return oEntity
            Catch Ex As Exception
                oTransaction.Abort()
            End Try
        End Using
        Return Nothing
    End Function
    Private Function GetObjectIDFromHandle(EntityHandleValue As String) As Autodesk.AutoCAD.DatabaseServices.ObjectId
        ' Same handle lookup as GetEntityFromHandle, but it returns only the ObjectId and opens no
        ' transaction.
        Return oDocument.Database.GetObjectId(False, New Autodesk.AutoCAD.DatabaseServices.Handle(CLng(EntityHandleValue)), 0)
    End Function

    Public Function GetBallonTypeString(BalloonType As Settings.EnumBalloonType) As String
        ' Each balloon shape maps to its localized display name, and any value not listed falls
        ' back to the "None" text.
        Select Case BalloonType
            Case Settings.EnumBalloonType.kNone
                Return resManager.GetString("None")
            Case Settings.EnumBalloonType.kCircle
                Return resManager.GetString("Circle")
            Case Settings.EnumBalloonType.kOval
                Return resManager.GetString("Oval")
            Case Settings.EnumBalloonType.kRectangle
                Return resManager.GetString("Rectangle")
            Case Settings.EnumBalloonType.kRoundedRectangle
                Return resManager.GetString("RoundedRectangle")
            Case Settings.EnumBalloonType.kHexagon
                Return resManager.GetString("Hexagon")
            Case Else
                Return resManager.GetString("None")
        End Select
    End Function

End Class
End Namespace

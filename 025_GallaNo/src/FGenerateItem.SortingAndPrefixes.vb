Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports System.Runtime.InteropServices

Partial Public Class FGenerateItem
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Writes the localized name of the chosen balloon shape into the component's symbol
    ''' BalloonType value.
    ''' </summary>
    Private Sub UpdateBalloonTypeInActiveSystem(ByVal comp As Object, ByVal balloontype As HyDrawCAD2024_Utility.Settings.EnumBalloonType)
        ' Starting from the localized "None" means an enum value not listed below still writes
        ' that text.
        Dim btype As String = resManager.GetString("None")
        Select Case balloontype
            Case HyDrawCAD2024_Utility.Settings.EnumBalloonType.None
                btype = resManager.GetString("None")
            Case HyDrawCAD2024_Utility.Settings.EnumBalloonType.Circle
                btype = resManager.GetString("Circle")
            Case HyDrawCAD2024_Utility.Settings.EnumBalloonType.Oval
                btype = resManager.GetString("Oval")
            Case HyDrawCAD2024_Utility.Settings.EnumBalloonType.Rectangle
                btype = resManager.GetString("Rectangle")
            Case HyDrawCAD2024_Utility.Settings.EnumBalloonType.RoundedRectangle
                btype = resManager.GetString("RoundedRectangle")
            Case HyDrawCAD2024_Utility.Settings.EnumBalloonType.Hexagon
                btype = resManager.GetString("Hexagon")
        End Select
        ' comp is typed Object, so this property chain is resolved late, at run time. The stored
        ' value is the localized text, not the enum.
        comp.Symbol.BalloonType.Value = btype
    End Sub
    ''' <summary>
    ''' Returns the item ID of the first block reference that inserts the block definition owning
    ''' the given symbol, read through oSymbolProperty.GetItemID, or an empty string when there is
    ''' none.
    ''' </summary>
    Private Function GetParentID(symbolObjID As ObjectId) As String


        Using trans As Transaction = acDoc.Database.TransactionManager.StartTransaction
            Dim ent As Entity = trans.GetObject(symbolObjID, OpenMode.ForRead)
            ' The record that owns the symbol entity is the block definition the symbol sits in.
            Dim mspacerec As BlockTableRecord = trans.GetObject(ent.OwnerId, OpenMode.ForRead)
            ' The first argument True limits the result to references that insert this definition
            ' directly.
            Dim parentIds As ObjectIdCollection = mspacerec.GetBlockReferenceIds(True, False)
            If parentIds.Count > 0 Then
                Dim blref As BlockReference = trans.GetObject(parentIds(0), OpenMode.ForRead)

                ' Only the first reference counts. Returning here skips Commit, so the Using block
                ' disposes the transaction uncommitted; only reads were made.
                Return oSymbolProperty.GetItemID(parentIds(0))
            End If
            trans.Commit()
        End Using
        ' Reached when nothing inserts the owning record.
        Return String.Empty

    End Function

    ''' <summary>
    ''' Replaces the text of the symbol's ITEM# attribute with strng inside a locked-document
    ''' transaction. A symbol with no attributes or no ITEM# tag is committed unchanged.
    ''' </summary>
    Private Sub ChangeItemIdDispType(ByVal symbolObjID As ObjectId, ByVal strng As String)
        ' The document stays locked for the whole write and is released in Finally, whether the
        ' write succeeds or fails.
        Dim oDoclock = acDoc.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
        Dim trans As Transaction = acDoc.Database.TransactionManager.StartTransaction
        Try
            Dim blref As BlockReference = trans.GetObject(symbolObjID, OpenMode.ForRead)
            Dim attColln As AttributeCollection
            attColln = blref.AttributeCollection
            If attColln.Count > 0 Then

                Dim attRef As AttributeReference = Nothing
                For Each attObjID As ObjectId In attColln
                    ' Each attribute is opened for write before its tag is checked. The upper-case
                    ' comparison lets "item#" or "Item#" match too.
                    attRef = trans.GetObject(attObjID, OpenMode.ForWrite)
                    If attRef.Tag.ToUpperInvariant = "ITEM#" Then
                        attRef.TextString = strng
                        attRef.Dispose()
                        ' Only the first attribute tagged ITEM# is changed; any later ones keep
                        ' their text.
                        Exit For
                    End If
                Next
            End If


            trans.Commit()
        Catch ex As Exception
            ' Any failure rolls back the whole change and is passed on to the caller.
            trans.Abort()
            Throw
        Finally
            oDoclock.Dispose()
            trans.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Returns the part of the medium-code combo box text before its first hyphen.
    ''' </summary>
    Private Function GetMediumCode() As String

        Dim medCode As String = CmbMediumCode.Text
        Dim arrstr() As String
        arrstr = medCode.Split("-")
        ' Text such as "W-Water" yields "W". Empty text, or text starting with a hyphen, leaves
        ' the first part empty, so an empty string is returned.
        If arrstr(0) <> "" Then
            Return arrstr(0)
        End If
        Return String.Empty
    End Function

    ''' <summary>
    ''' Reads the "MediumCode" value kept in the symbol entity's XRecord. With no declared return
    ''' type the result is an Object holding that string, and any exception leaves the empty string
    ''' as the result.
    ''' </summary>
    Private Function GetMediumCodeFromXRecord(ByVal oSymID As ObjectId)

        Dim mediumcode As String = String.Empty
        Dim trans As Transaction = acDoc.Database.TransactionManager.StartTransaction
        Try
            Dim ent As Entity = trans.GetObject(oSymID, OpenMode.ForRead)
            mediumcode = oSymbolProperty.GetPropertyStoredInXRecord(ent, "MediumCode")
            trans.Commit()
        Catch ex As Exception
            trans.Abort()
        Finally
            trans.Dispose()
        End Try
        Return mediumcode
    End Function

    ''' <summary>
    ''' To sort the component accessories in ascending order
    ''' </summary>
    Public Sub SortComponentAccessory()
        ' Swap buffer for the exchanges below; only element 1 is used.
        Dim TempAccryItemInfo(1) As ModelInfo

        ' A Nothing array means no accessories were collected, so there is nothing to order.
        If ArrComponentAccessories Is Nothing Then Exit Sub
        ' Each branch runs exchange-sort passes over indices 1 onward. A first pass orders by a
        ' main key, and later passes swap only pairs whose grouping keys match, so the positions
        ' each group holds are kept.
        If oHyDwSetting.GroupByComponentCode = True Then
            For i As Integer = 1 To ArrComponentAccessories.Length - 1
                For j As Integer = i + 1 To ArrComponentAccessories.Length - 1
                    ' First pass: ascending ComponentCode, so accessories with the same component
                    ' code become adjacent.
                    If ArrComponentAccessories(i).ComponentCode > ArrComponentAccessories(j).ComponentCode Then
                        TempAccryItemInfo(1) = ArrComponentAccessories(i)
                        ArrComponentAccessories(i) = ArrComponentAccessories(j)
                        ArrComponentAccessories(j) = TempAccryItemInfo(1)
                    End If
                Next
            Next
            If oHyDwSetting.CompGroupIdenticalItems = True Then
                For i As Integer = 1 To ArrComponentAccessories.Length - 1
                    For j As Integer = i + 1 To ArrComponentAccessories.Length - 1
                        ' Within equal component and model codes, entries are put in CompID order.
                        If ArrComponentAccessories(i).ComponentCode = ArrComponentAccessories(j).ComponentCode And ArrComponentAccessories(i).ModelCode = ArrComponentAccessories(j).ModelCode And ArrComponentAccessories(i).CompID > ArrComponentAccessories(j).CompID Then
                            TempAccryItemInfo(1) = ArrComponentAccessories(i)
                            ArrComponentAccessories(i) = ArrComponentAccessories(j)
                            ArrComponentAccessories(j) = TempAccryItemInfo(1)
                        End If
                    Next
                Next
                For i As Integer = 1 To ArrComponentAccessories.Length - 1
                    For j As Integer = i + 1 To ArrComponentAccessories.Length - 1
                        If ArrComponentAccessories(i).ComponentCode = ArrComponentAccessories(j).ComponentCode AndAlso ArrComponentAccessories(i).ModelCode = ArrComponentAccessories(j).ModelCode AndAlso ArrComponentAccessories(i).CompID = ArrComponentAccessories(j).CompID Then
                            ' The text after the literal "AccessoryID" is compared as an integer,
                            ' so "AccessoryID2" sorts before "AccessoryID10". An ID shorter than
                            ' that literal makes Substring throw, and a non-numeric tail leaves
                            ' the pair as it is.
                            Dim accry1 As String = ArrComponentAccessories(i).AccessoryID.Substring("AccessoryID".Length)
                            Dim accry2 As String = ArrComponentAccessories(j).AccessoryID.Substring("AccessoryID".Length)
                            Dim val1 As Integer
                            Dim val2 As Integer
                            If Integer.TryParse(accry1, val1) AndAlso Integer.TryParse(accry2, val2) Then
                                If val1 > val2 Then
                                    TempAccryItemInfo(1) = ArrComponentAccessories(i)
                                    ArrComponentAccessories(i) = ArrComponentAccessories(j)
                                    ArrComponentAccessories(j) = TempAccryItemInfo(1)
                                End If
                            End If
                        End If
                    Next
                Next
            Else
                ' Without identical-item grouping, the first pass orders all accessories by CompID
                ' alone.
                For i As Integer = 1 To ArrComponentAccessories.Length - 1
                    For j As Integer = i + 1 To ArrComponentAccessories.Length - 1
                        If ArrComponentAccessories(i).CompID > ArrComponentAccessories(j).CompID Then
                            TempAccryItemInfo(1) = ArrComponentAccessories(i)
                            ArrComponentAccessories(i) = ArrComponentAccessories(j)
                            ArrComponentAccessories(j) = TempAccryItemInfo(1)
                        End If
                    Next
                Next
                For i As Integer = 1 To ArrComponentAccessories.Length - 1
                    For j As Integer = i + 1 To ArrComponentAccessories.Length - 1
                        ' Accessory number decides the order only among entries sharing both
                        ' component code and CompID.
                        If ArrComponentAccessories(i).ComponentCode = ArrComponentAccessories(j).ComponentCode AndAlso ArrComponentAccessories(i).CompID = ArrComponentAccessories(j).CompID Then
                            Dim accry1 As String = ArrComponentAccessories(i).AccessoryID.Substring("AccessoryID".Length)
                            Dim accry2 As String = ArrComponentAccessories(j).AccessoryID.Substring("AccessoryID".Length)
                            Dim val1 As Integer
                            Dim val2 As Integer
                            If Integer.TryParse(accry1, val1) AndAlso Integer.TryParse(accry2, val2) Then
                                If val1 > val2 Then
                                    TempAccryItemInfo(1) = ArrComponentAccessories(i)
                                    ArrComponentAccessories(i) = ArrComponentAccessories(j)
                                    ArrComponentAccessories(j) = TempAccryItemInfo(1)
                                End If
                            End If
                        End If
                    Next
                Next
            End If
        Else
            ' Without component-code grouping, ModelCode replaces ComponentCode as the grouping
            ' key for identical items.
            If oHyDwSetting.CompGroupIdenticalItems = True Then
                For i As Integer = 1 To ArrComponentAccessories.Length - 1
                    For j As Integer = i + 1 To ArrComponentAccessories.Length - 1
                        If ArrComponentAccessories(i).ModelCode = ArrComponentAccessories(j).ModelCode And ArrComponentAccessories(i).CompID > ArrComponentAccessories(j).CompID Then
                            TempAccryItemInfo(1) = ArrComponentAccessories(i)
                            ArrComponentAccessories(i) = ArrComponentAccessories(j)
                            ArrComponentAccessories(j) = TempAccryItemInfo(1)
                        End If
                    Next
                Next
                For i As Integer = 1 To ArrComponentAccessories.Length - 1
                    For j As Integer = i + 1 To ArrComponentAccessories.Length - 1
                        ' Accessory number orders entries that share ModelCode and CompID.
                        If ArrComponentAccessories(i).ModelCode = ArrComponentAccessories(j).ModelCode AndAlso ArrComponentAccessories(i).CompID = ArrComponentAccessories(j).CompID Then
                            Dim accry1 As String = ArrComponentAccessories(i).AccessoryID.Substring("AccessoryID".Length)
                            Dim accry2 As String = ArrComponentAccessories(j).AccessoryID.Substring("AccessoryID".Length)
                            Dim val1 As Integer
                            Dim val2 As Integer
                            If Integer.TryParse(accry1, val1) AndAlso Integer.TryParse(accry2, val2) Then
                                If val1 > val2 Then
                                    TempAccryItemInfo(1) = ArrComponentAccessories(i)
                                    ArrComponentAccessories(i) = ArrComponentAccessories(j)
                                    ArrComponentAccessories(j) = TempAccryItemInfo(1)
                                End If
                            End If
                        End If
                    Next
                Next
            Else
                ' Plain case: CompID first, then accessory number within each CompID.
                For i As Integer = 1 To ArrComponentAccessories.Length - 1
                    For j As Integer = i + 1 To ArrComponentAccessories.Length - 1
                        If ArrComponentAccessories(i).CompID > ArrComponentAccessories(j).CompID Then
                            TempAccryItemInfo(1) = ArrComponentAccessories(i)
                            ArrComponentAccessories(i) = ArrComponentAccessories(j)
                            ArrComponentAccessories(j) = TempAccryItemInfo(1)
                        End If
                    Next
                Next
                For i As Integer = 1 To ArrComponentAccessories.Length - 1
                    For j As Integer = i + 1 To ArrComponentAccessories.Length - 1
                        If ArrComponentAccessories(i).CompID = ArrComponentAccessories(j).CompID Then
                            Dim accry1 As String = ArrComponentAccessories(i).AccessoryID.Substring("AccessoryID".Length)
                            Dim accry2 As String = ArrComponentAccessories(j).AccessoryID.Substring("AccessoryID".Length)
                            Dim val1 As Integer
                            Dim val2 As Integer
                            If Integer.TryParse(accry1, val1) AndAlso Integer.TryParse(accry2, val2) Then
                                If val1 > val2 Then
                                    TempAccryItemInfo(1) = ArrComponentAccessories(i)
                                    ArrComponentAccessories(i) = ArrComponentAccessories(j)
                                    ArrComponentAccessories(j) = TempAccryItemInfo(1)
                                End If
                            End If
                        End If
                    Next
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' This function checks whether the component is already pressent or not
    ''' </summary>
    Private Function IsAccessoryPresent(ByVal SymbolId As ObjectId) As Boolean
        ' Linear search by symbol ObjectId starting at index 0. A Nothing array counts as not
        ' present.
        If ArrComponentAccessories IsNot Nothing Then
            For i As Integer = 0 To ArrComponentAccessories.Length - 1
                If ArrComponentAccessories(i).SymbolObjID = SymbolId Then
                    Return True
                End If
            Next
        End If
        Return False
    End Function
    ''' <summary>
    ''' Every entry for the symbol gets the CompID and a prefix. Under Item_CompId_Number, "P1" with
    ''' separator "-" gives "P1-1" when DisplayItemIDAsNo1 is set and "P1" otherwise; other styles
    ''' use the integer Prefix, so 3 gives "3-1" or "3". The ItemIdSeparator parameter hides the
    ''' field of that name.
    ''' </summary>
    Private Sub AddPrefix(ByVal SymbolId As ObjectId, ByVal CompID As String, ByVal Prefix As Integer, ByVal ItemIdSeparator As String, ByVal DisplayItemIDAsNo1 As Boolean)
        If ArrComponentAccessories IsNot Nothing Then
            For i As Integer = 0 To ArrComponentAccessories.Length - 1
                If ArrComponentAccessories(i).SymbolObjID = SymbolId Then
                    ArrComponentAccessories(i).CompID = CompID
                    If OnamingStyle = HyDrawCAD2024_Utility.Settings.EnumNamingStyle.Item_CompId_Number Then
                        If DisplayItemIDAsNo1 = True Then
                            ArrComponentAccessories(i).Prefix = CompID & ItemIdSeparator & "1"
                        Else
                            ArrComponentAccessories(i).Prefix = CompID
                        End If
                    Else
                        If DisplayItemIDAsNo1 = True Then
                            ArrComponentAccessories(i).Prefix = Prefix & ItemIdSeparator & "1"
                        Else
                            ArrComponentAccessories(i).Prefix = Prefix
                        End If
                    End If
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' Same as the overload above, except that with GroupByComponentCode on and a style other than
    ''' Item_CompId_Number, PrefixCode goes before the number: "V" and 3 give "V3-1" or "V3".
    ''' </summary>
    Private Sub AddPrefix(ByVal SymbolId As ObjectId, ByVal CompID As String, ByVal Prefix As Integer, ByVal ItemIdSeparator As String, ByVal DisplayItemIDAsNo1 As Boolean, ByVal PrefixCode As String)
        If ArrComponentAccessories IsNot Nothing Then
            For i As Integer = 0 To ArrComponentAccessories.Length - 1
                If ArrComponentAccessories(i).SymbolObjID = SymbolId Then
                    ArrComponentAccessories(i).CompID = CompID
                    If OnamingStyle = HyDrawCAD2024_Utility.Settings.EnumNamingStyle.Item_CompId_Number Then
                        If DisplayItemIDAsNo1 = True Then
                            ArrComponentAccessories(i).Prefix = CompID & ItemIdSeparator & "1"
                        Else
                            ArrComponentAccessories(i).Prefix = CompID
                        End If
                    Else
                        If oHyDwSetting.GroupByComponentCode Then
                            If DisplayItemIDAsNo1 = True Then
                                ArrComponentAccessories(i).Prefix = PrefixCode & Prefix & ItemIdSeparator & "1"
                            Else
                                ArrComponentAccessories(i).Prefix = PrefixCode & Prefix
                            End If
                        Else
                            If DisplayItemIDAsNo1 = True Then
                                ArrComponentAccessories(i).Prefix = Prefix & ItemIdSeparator & "1"
                            Else
                                ArrComponentAccessories(i).Prefix = Prefix
                            End If
                        End If
                    End If
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' Turns a 1-based sequence number into column-style capital letters: 1 to 26 give "A" to "Z",
    ''' and 27 gives "AA".
    ''' </summary>
    Private Function GetSuffixChar(ByVal SeqNumber As Integer) As String
        If SeqNumber > 26 Then
            Dim actualNumber As Integer = SeqNumber
            ' Reduces the number into 1..26 for the last letter. A multiple of 26 stops at 26, so
            ' 52 ends in "Z".
            Do While actualNumber > 26
                actualNumber = actualNumber - 26
            Loop
            Dim Suffix1 As String = Chr(actualNumber + 64)
            ' What remains counts the earlier letters in steps of 26. For 53 this leaves 52, and
            ' 52/26 = 2 gives "B", so 53 becomes "BA".
            SeqNumber = SeqNumber - actualNumber
            ' Past 676 (26×26) a third letter is needed. The remainder within 676 gives the middle
            ' letter and the count of 676s gives the first, so 703 becomes "AAA".
            If SeqNumber > 676 Then
                actualNumber = SeqNumber
                Do While actualNumber > 676
                    actualNumber = actualNumber - 676
                Loop
                Dim Suffix2 As String = Chr(CInt((actualNumber / 26) + 64))
                Suffix1 = Suffix2 & Suffix1
                SeqNumber = SeqNumber - actualNumber
                Suffix2 = Chr(CInt((SeqNumber / 676) + 64))
                Return Suffix2 & Suffix1
            Else
                Dim Suffix2 As String = Chr(CInt((SeqNumber / 26) + 64))
                Return Suffix2 & Suffix1
            End If
        Else
            ' 64 is one below the character code of "A", so 1 maps to "A".
            Return Chr(64 + SeqNumber).ToString
        End If
    End Function

    ''' <summary>
    ''' Keeps the first character and advances the last one by one code point, so "AB" gives "AC".
    ''' For a one-character input both come from the same character, so "A" gives "AB"; any middle
    ''' characters are dropped.
    ''' </summary>
    Private Function GetNextString(ByVal Index As String) As String
        Dim ChrArr() As Char
        ChrArr = Index.ToCharArray
        Dim val As Integer = AscW(ChrArr(ChrArr.Length - 1))
        Return ChrArr(0) & Chr(val + 1).ToString
    End Function


    ''' <summary>
    ''' To remove component accessories if it is not used
    ''' </summary>
    Public Sub RemoveComponentAccessories()
        ' Nothing to remove when no accessories were collected.
        If ArrComponentAccessories Is Nothing Then Exit Sub
        Dim tmpItemInfo() As ModelInfo
        Dim IndexTmp As Integer = 0
        ' Starts at 1, so slot 0 of the old array is dropped, and the new array also leaves slot 0
        ' unused.
        For i As Integer = 1 To ArrComponentAccessories.Length - 1
            Dim Present As Boolean = False
            If ArrComponents IsNot Nothing Then
                For j As Integer = 0 To ArrComponents.Length - 1
                    ' An accessory whose symbol also appears among the components is left out of
                    ' the result. The scan does not stop at the first match.
                    If ArrComponentAccessories(i).SymbolObjID = ArrComponents(j).SymbolObjID Then
                        Present = True
                    End If
                Next
            End If
            ' Kept entries fill slots 1, 2, 3 and so on, the array growing by one each time.
            If Present = False Then
                IndexTmp += 1
                ReDim Preserve tmpItemInfo(IndexTmp)
                tmpItemInfo(IndexTmp) = ArrComponentAccessories(i)
            End If
        Next
        ' If nothing was kept, tmpItemInfo was never dimensioned, so the field becomes Nothing.
        ArrComponentAccessories = tmpItemInfo
        If ArrComponentAccessories Is Nothing Then
            CompAccryCount = 0
        Else
            ' The length minus the unused slot 0: three kept entries give length 4 and a count of
            ' 3.
            CompAccryCount = ArrComponentAccessories.Length - 1
        End If
    End Sub

End Class

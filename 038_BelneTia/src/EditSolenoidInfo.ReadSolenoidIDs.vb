Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports System.Text.RegularExpressions

Partial Class EditSolenoidInfo
    Inherits System.Windows.Forms.Form

    Private Shared resManager As VestLocalization.ResManager

    ''' <summary>
    ''' Works in two passes over the same attributes. The first pass gives every solenoid id
    ''' attribute a "Solenoid&lt;n&gt;ID" tag and collects the ids in order. The second pass pairs
    ''' each function attribute, in order, with the next collected id, then renames it and rewrites
    ''' its xdata. The pairing depends entirely on the order of attributes in the collection.
    ''' </summary>
    Private Sub ChangeTagStringInTwoPasses(acTrans As Transaction, oAttCol As AttributeCollection)
        Dim strItemID As String = String.Empty
        Dim solenoidIds As New List(Of String)
        Dim strSolenoidId As String = String.Empty
        Dim solenoidIndex As Integer = 1
        ' This pattern is matched against the lower-cased tag, so "SOLENOID2ID" and "Solenoid2Id"
        ' both count as well formed. A tag such as "SolenoidA" fails the match and is renamed.
        Dim idPattern As String = "^solenoid\d+id"
        Dim functionPattern As String

        ' strItemID is captured as the loop runs. A solenoid met before the ITEM# attribute
        ' therefore gets an id with an empty item prefix.
        For Each attId As ObjectId In oAttCol
            Dim attRef As AttributeReference = CType(acTrans.GetObject(attId, OpenMode.ForRead), AttributeReference)
            If attRef.Tag.ToUpperInvariant().Equals(strItemIDTag) Then
                strItemID = attRef.TextString
            ElseIf attRef.Tag.ToUpperInvariant().Contains("SOLENOID") Then
                If Not attRef.Tag.ToUpperInvariant().Contains("FUNCTION") Then
                    ' The default id is the solenoid's 1-based position among the id attributes.
                    ' For example, with "SolenoidX" first and "Solenoid5ID" second, the first is
                    ' renamed "Solenoid1ID" with id "1", and the second keeps its tag and takes id
                    ' "5" from the branch below.
                    strSolenoidId = solenoidIndex.ToString()
                    If Not attRef.Tag.Equals("Solenoid" & strSolenoidId & "ID") AndAlso Not Regex.IsMatch(attRef.Tag.ToLowerInvariant(), idPattern) Then
                        attRef.UpgradeOpen()
                        attRef.Tag = "Solenoid" & strSolenoidId & "ID"
                        attRef.DowngradeOpen()
                    ElseIf Regex.IsMatch(attRef.Tag.ToLowerInvariant(), idPattern) Then
                        ' Strips the words from the lower-cased tag to leave the number, so
                        ' "solenoid12id" gives "12".
                        strSolenoidId = attRef.Tag.ToLowerInvariant().Replace("solenoid", "").Replace("id", "")
                    End If
                    ' In subsystem mode the id becomes "item-n". For item "V3" and solenoid 2 that
                    ' is "V3-2", and the function tag built later becomes "SolenoidV3-2Function".
                    If IsSubSystem Then strSolenoidId = strItemID & "-" & strSolenoidId
                    solenoidIds.Add(strSolenoidId)
                    solenoidIndex += 1
                End If
            End If
        Next

        functionPattern = "^solenoid\d+function"
        ' solenoidIndex is reused here as a 0-based index into solenoidIds.
        solenoidIndex = 0
        If solenoidIds IsNot Nothing AndAlso solenoidIds.Count > 0 Then
            For Each attId As ObjectId In oAttCol
                Dim attRef As AttributeReference = CType(acTrans.GetObject(attId, OpenMode.ForRead), AttributeReference)
                If attRef.Tag.ToUpperInvariant().Contains("SOLENOID") And attRef.Tag.ToUpperInvariant().Contains("FUNCTION") Then
                    ' A tag that already has its expected name needs no rewrite, but it still uses
                    ' up an id at the increment below.
                    If Not attRef.Tag.Equals("Solenoid" & solenoidIds(solenoidIndex) & "Function") Then
                        Dim xData As ResultBuffer
                        Dim strFunction As String
                        Dim newXData As ResultBuffer
                        ' A function tag already in "Solenoid<n>Function" form whose number
                        ' differs from the paired id is skipped by Continue For. The skip jumps
                        ' past the increment, so the next function attribute is tried against the
                        ' same id.
                        If Regex.IsMatch(attRef.Tag.ToLowerInvariant(), functionPattern) Then
                            ' Removes the "item-" prefix so that a bare number is compared with
                            ' the tag's digits.
                            Dim strNumber As String = solenoidIds(solenoidIndex).Replace(strItemID & "-", "")
                            If strNumber <> attRef.Tag.ToLowerInvariant().Replace("solenoid", "").Replace("function", "") Then
                                Continue For
                            End If
                        End If
                        ' The function text is kept in xdata under an application named after the
                        ' current tag. The last 1000 string found wins, and it is carried over to
                        ' the new buffer.
                        xData = attRef.GetXDataForApplication(attRef.Tag)
                        strFunction = String.Empty
                        If xData IsNot Nothing Then
                            For Each tv As TypedValue In xData
                                If tv.TypeCode = 1000 Then strFunction = CStr(tv.Value)
                            Next
                        End If
                        newXData = New ResultBuffer()
                        attRef.UpgradeOpen()
                        ' Subsystem mode always writes the item-prefixed name. Component mode
                        ' renames only tags that are not already in pattern form.
                        If IsSubSystem Then
                            attRef.Tag = "Solenoid" & solenoidIds(solenoidIndex) & "Function"
                        ElseIf Not Regex.IsMatch(attRef.Tag.ToLowerInvariant(), functionPattern) Then
                            attRef.Tag = "Solenoid" & solenoidIds(solenoidIndex) & "Function"
                        End If
                        ' The new buffer holds the application name, which is the possibly renamed
                        ' tag, followed by the preserved function text.
                        newXData.Add(New TypedValue(1001, attRef.Tag))
                        newXData.Add(New TypedValue(1000, strFunction))
                        ' AutoCAD rejects xdata whose application name is not registered, so the
                        ' name is registered before XData is assigned.
                        RegisterXDataApp(attRef.Tag)
                        ' Assigning a buffer that holds only the application name clears that
                        ' application's existing data before the full buffer is written on the
                        ' next line.
                        attRef.XData = New ResultBuffer(New TypedValue(1001, attRef.Tag))
                        attRef.XData = newXData
                        attRef.DowngradeOpen()
                    End If
                    solenoidIndex += 1
                    ' The loop stops once every id has a function partner. Any further function
                    ' attributes are left untouched.
                    If solenoidIndex = solenoidIds.Count Then
                        Exit For
                    End If
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Normalizes the tags first, then turns each solenoid id attribute into one DGVSolenoidName
    ''' row and one SolDictionary entry keyed by its tag. Functions are looked up under several
    ''' possible tag spellings. Any values read from xdata are kept in cell Tags so they are
    ''' available to other code.
    ''' </summary>
    Private Sub ReadSolenoidIDForComponent(ByRef oEntityObjectID As ObjectId, acTrans As Transaction, oEntity As Entity)
        Dim strSolenoidName As String = String.Empty
        Dim strFirstValue As String = String.Empty
        Dim strSecondValue As String = String.Empty
        Dim bVisible As Boolean = False
        Dim oBlockRef As BlockReference
        Dim oAttCol As AttributeCollection

        If TypeOf oEntity Is BlockReference Then
            oBlockRef = CType(acTrans.GetObject(oEntity.ObjectId, OpenMode.ForRead), BlockReference)
            oAttCol = oBlockRef.AttributeCollection
            ChangeTagStringInTwoPasses(acTrans, oAttCol)
            For Each attId As ObjectId In oAttCol
                Dim attRef As AttributeReference = CType(acTrans.GetObject(attId, OpenMode.ForRead), AttributeReference)
                If attRef.Tag.ToUpperInvariant().Contains("SOLENOID") And Not attRef.Tag.ToUpperInvariant().Contains("FUNCTION") Then
                    strSolenoidName = attRef.TextString
                    ' The running count is only a fallback. When the tag matches "Solenoid<n>ID",
                    ' its first digit run replaces the count. For example, "Solenoid12ID" sets
                    ' both SolenoidNumber and internalNumber to 12.
                    SolenoidNumber += 1
                    Dim oRegex As New Regex("\d+")
                    Dim oMatch As Match = oRegex.Match(attRef.Tag)
                    Dim idPattern As String = "^solenoid\d+id"
                    If oMatch.Success And Regex.IsMatch(attRef.Tag.ToLowerInvariant(), idPattern) Then
                        Integer.TryParse(oMatch.Value, internalNumber)
                        SolenoidNumber = internalNumber
                    End If
                    ' Four spellings are tried in order until one returns functions. For number 2
                    ' and text "Y1" they are Solenoid2Function, SolenoidS2Function,
                    ' SolenoidY1Function and SolenoidSY1Function. The last result is kept even if
                    ' it is empty, and Count is read directly, so ReadSolenoidFunctions must
                    ' return a collection.
                    Dim strFunctionTag As String = "Solenoid" & SolenoidNumber & "Function"
                    Dim colFunctions As Collection = PublicMethods.ReadSolenoidFunctions(acDoc, oEntity, strFunctionTag)
                    If colFunctions.Count = 0 Then
                        strFunctionTag = "SolenoidS" & SolenoidNumber & "Function"
                        colFunctions = PublicMethods.ReadSolenoidFunctions(acDoc, oEntity, strFunctionTag)
                        If colFunctions.Count = 0 Then
                            strFunctionTag = "Solenoid" & strSolenoidName & "Function"
                            colFunctions = PublicMethods.ReadSolenoidFunctions(acDoc, oEntity, strFunctionTag)
                            If colFunctions.Count = 0 Then
                                strFunctionTag = "SolenoidS" & strSolenoidName & "Function"
                                colFunctions = PublicMethods.ReadSolenoidFunctions(acDoc, oEntity, strFunctionTag)
                            End If
                        End If
                    End If
                    ' The key is the attribute tag, which is also stored as the row Tag below.
                    ' Dictionary.Add throws if the same tag is added twice.
                    SolDictionary.Add(attRef.Tag, colFunctions)
                    oEntityObjectID = attId

                    Dim valueIndex As Integer = 0
                    ' The application name is rebuilt from the number, not taken from the tag
                    ' itself. The first two 1000 strings fill strFirstValue and strSecondValue,
                    ' and any later strings are ignored. Both variables live outside the loop, so
                    ' a solenoid with no xdata keeps the previous solenoid's values.
                    Dim xData As ResultBuffer = attRef.GetXDataForApplication("Solenoid" & SolenoidNumber.ToString() & "ID")
                    If xData IsNot Nothing Then
                        For Each tv As TypedValue In xData
                            If tv.TypeCode = 1071 Then bVisible = CBool(tv.Value)
                            If tv.TypeCode = 1000 Then
                                If valueIndex = 0 Then
                                    strFirstValue = CStr(tv.Value)
                                    valueIndex += 1
                                ElseIf valueIndex = 1 Then
                                    strSecondValue = CStr(tv.Value)
                                    valueIndex += 1
                                End If
                            End If
                        Next
                    End If

                    ' Visibility comes from the attribute itself and overrides the xdata flag.
                    ' Blank text is always shown unchecked, and otherwise the box is checked
                    ' unless the attribute is Invisible.
                    If attRef.TextString.Trim() <> String.Empty Then
                        bVisible = Not attRef.Invisible
                    Else
                        bVisible = False
                    End If

                    ' Each row stores the first xdata value on the hidden column 0, the text and
                    ' the second value on column 1, and the checkbox on column 2. Column 2's Tag
                    ' holds the attribute handle as a Long.
                    Dim rowIndex As Integer = DGVSolenoidName.Rows.Add()
                    DGVSolenoidName.Columns(0).Visible = False
                    DGVSolenoidName.Rows(rowIndex).Cells(0).Tag = strFirstValue
                    DGVSolenoidName.Rows(rowIndex).Cells(1).Value = strSolenoidName
                    DGVSolenoidName.Rows(rowIndex).Cells(1).Tag = strSecondValue
                    DGVSolenoidName.Rows(rowIndex).Cells(2).Value = bVisible
                    DGVSolenoidName.Rows(rowIndex).Cells(2).Tag = attRef.ObjectId.Handle.Value

                    Dim strHorizontal As String = "LEFT"
                    Dim strVertical As String = "BOTTOM"
                    GetTextAlignmentPosition(acTrans, attRef, strVertical, strHorizontal)
                    ' The row Tag holds the attribute tag, which PopulateSolenoidFunctions uses as
                    ' its first lookup key.
                    DGVSolenoidName.Rows(rowIndex).Tag = attRef.Tag
                End If
            Next
            ' Resets the counter so the next symbol starts counting at 1.
            SolenoidNumber = 0
        End If
    End Sub

    ''' <summary>
    ''' Locks the document for writing because ChangeTagStringInTwoPasses renames tags and rewrites xdata.
    ''' Renaming and reading share one transaction, which commits on success. An AutoCAD runtime
    ''' exception aborts the transaction and undoes the renames. Other exceptions propagate, and
    ''' disposing the transaction then discards the uncommitted changes.
    ''' </summary>
    Public Function ReadSolenoidID(acDoc As Document, oEntity As Entity) As ObjectId
        Dim oSolenoidId As ObjectId
        oSolenoidId = Nothing
        Using acDoc.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
            Using acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction()
                Try
                    If IsSubSystem Then
                        ' In subsystem mode the entity must be a BlockReference, otherwise CType
                        ' throws an InvalidCastException, which the Catch does not handle.
                        ReadSolenoidIDForSubSystem(oSolenoidId, acTrans, CType(oEntity, BlockReference))
                    Else
                        ReadSolenoidIDForComponent(oSolenoidId, acTrans, oEntity)
                    End If
                    acTrans.Commit()
                Catch ex As Autodesk.AutoCAD.Runtime.Exception
                    acTrans.Abort()
                End Try
            End Using
        End Using
        Return oSolenoidId
    End Function

    ''' <summary>
    ''' Numbers solenoids by their position, 1 to n, and reads functions under
    ''' "Solenoid&lt;item&gt;-&lt;n&gt;Function", which is the name ChangeTagStringInTwoPasses gives in
    ''' subsystem mode. The dictionary key and Cells(3).Tag share one label. The label is the count
    ''' when the xdata names are blank; otherwise it is the second value under the Alphabetic style,
    ''' or the first value under any other style.
    ''' </summary>
    Private Sub ReadSolenoidIDForSubSystem(ByRef chObjId As ObjectId, acTrans As Transaction, chEntity As BlockReference)
        Dim strSolenoidNumber As String = String.Empty
        Dim strFirstValue As String = String.Empty
        Dim strSecondValue As String = String.Empty
        Dim bVisible As Boolean = False
        Dim strItemID As String = String.Empty
        Dim solenoidCount As Integer = 0
        Dim oAttCol As AttributeCollection = chEntity.AttributeCollection

        For Each attId As ObjectId In oAttCol
            ChangeTagStringInTwoPasses(acTrans, oAttCol)
            Dim attRef As AttributeReference = CType(acTrans.GetObject(attId, OpenMode.ForRead), AttributeReference)
            ' The ITEM# attribute must come before the solenoid attributes, or their keys and
            ' function tags are built with an empty item id.
            If attRef.Tag.ToUpperInvariant() = strItemIDTag Then
                strItemID = attRef.TextString
            ElseIf attRef.Tag.ToUpperInvariant().Contains("SOLENOID") And Not attRef.Tag.ToUpperInvariant().Contains("FUNCTION") Then
                strSolenoidNumber = (solenoidCount + 1).ToString()
                solenoidCount += 1
                Dim strFunctionTag As String = "Solenoid" & strItemID & "-" & strSolenoidNumber & "Function"
                Dim colFunctions As Collection = PublicMethods.ReadSolenoidFunctions(acDoc, chEntity, strFunctionTag)
                chObjId = attId
                strFirstValue = String.Empty
                strSecondValue = String.Empty

                Dim xData As ResultBuffer
                Dim valueIndex As Integer = 0
                ' Unlike component mode, the xdata here is read from one fixed application name.
                xData = attRef.GetXDataForApplication("SOLENOID")
                Dim rowIndex As Integer
                Dim strHorizontal, strVertical As String
                If xData IsNot Nothing Then
                    For Each tv As TypedValue In xData
                        If tv.TypeCode = 1071 Then bVisible = CBool(tv.Value)
                        If tv.TypeCode = 1000 Then
                            If valueIndex = 0 Then
                                strFirstValue = CStr(tv.Value)
                                valueIndex += 1
                            ElseIf valueIndex = 1 Then
                                strSecondValue = CStr(tv.Value)
                                valueIndex += 1
                            End If
                        End If
                    Next
                End If

                If attRef.TextString.Trim() <> String.Empty Then
                    bVisible = Not attRef.Invisible
                Else
                    bVisible = False
                End If

                rowIndex = DGVSolenoidName.Rows.Add()
                ' Examples: item "V3" with no names gives the key "V3:Solenoid 2" for the second
                ' solenoid. Under the Alphabetic style with second value "b", the key is
                ' "V3:Solenoid b".
                If strSecondValue.Trim() = "" And strFirstValue.Trim() = "" Then
                    SolDictionary.Add(strItemID & ":" & resManager.GetString("Solenoid") & " " & solenoidCount, colFunctions)
                    DGVSolenoidName.Rows(rowIndex).Cells(0).Value = strItemID
                    DGVSolenoidName.Rows(rowIndex).Cells(3).Tag = strItemID & ":" & resManager.GetString("Solenoid") & " " & solenoidCount
                Else
                    If oHydSettings.SolinoidNamingStyle = HyDrawCAD2024_Utility.Settings.EnumSolenoidNamingStyle.Alphabetic Then
                        SolDictionary.Add(strItemID & ":" & resManager.GetString("Solenoid") & " " & strSecondValue, colFunctions)
                        DGVSolenoidName.Rows(rowIndex).Cells(0).Value = strItemID
                        DGVSolenoidName.Rows(rowIndex).Cells(3).Tag = strItemID & ":" & resManager.GetString("Solenoid") & " " & strSecondValue
                    Else
                        SolDictionary.Add(strItemID & ":" & resManager.GetString("Solenoid") & " " & strFirstValue, colFunctions)
                        DGVSolenoidName.Rows(rowIndex).Cells(0).Value = strItemID
                        DGVSolenoidName.Rows(rowIndex).Cells(3).Tag = strItemID & ":" & resManager.GetString("Solenoid") & " " & strFirstValue
                    End If
                End If
                ' Column 0 is shown in subsystem mode to display the item id.
                DGVSolenoidName.Columns(0).Visible = True
                DGVSolenoidName.Rows(rowIndex).Cells(0).Tag = strFirstValue
                DGVSolenoidName.Rows(rowIndex).Cells(1).Value = attRef.TextString
                DGVSolenoidName.Rows(rowIndex).Cells(1).Tag = strSecondValue
                DGVSolenoidName.Rows(rowIndex).Cells(2).Value = bVisible
                ' Stores "attributeHandle:blockHandle" as decimal strings, so both the attribute
                ' and the block that owns it can be found again.
                DGVSolenoidName.Rows(rowIndex).Cells(2).Tag = CStr(attRef.ObjectId.Handle.Value) & ":" & CStr(chEntity.ObjectId.Handle.Value)

                strHorizontal = "LEFT"
                strVertical = "BOTTOM"
                GetTextAlignmentPosition(acTrans, attRef, strVertical, strHorizontal)
                ' Stores the label side as "RIGHT|TOP", for example.
                DGVSolenoidName.Rows(rowIndex).Tag = strHorizontal & "|" & strVertical
            End If
        Next
    End Sub

    ''' <summary>
    ''' Reads only, with no renaming and no grid rows. For each solenoid attribute that has xdata
    ''' under an application named after its own tag, every 1071 entry counts as one solenoid. Its
    ''' functions are read from "Solenoid&lt;n&gt;Function" and registered into MasterFunctions. The
    ''' transaction is disposed in Finally whether it commits or aborts.
    ''' </summary>
    Public Function ReadSolenoidIDNum(acDoc As Document, oEntity As Entity) As ObjectId
        Dim oSolenoidId As ObjectId
        oSolenoidId = Nothing
        Dim strSolenoidName As String = String.Empty
        Dim strFirstValue As String = String.Empty
        Dim strSecondValue As String = String.Empty
        Dim bVisible As Boolean = False
        Dim acTrans As Transaction
        Dim oBlockRef As BlockReference
        Dim oAttCol As AttributeCollection
        Dim attRef As AttributeReference
        Dim xData As ResultBuffer
        Dim valueIndex As Integer
        Dim strFunctionTag As String
        Dim colFunctions As Collection

        Using acDoc.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
            acTrans = acDoc.Database.TransactionManager.StartTransaction()
            Try
                Try
                    If TypeOf oEntity Is BlockReference Then
                        oBlockRef = CType(acTrans.GetObject(oEntity.ObjectId, OpenMode.ForRead), BlockReference)
                        oAttCol = oBlockRef.AttributeCollection
                        For Each attId As ObjectId In oAttCol
                            attRef = CType(acTrans.GetObject(attId, OpenMode.ForRead), AttributeReference)
                            If attRef.Tag.ToUpperInvariant().Contains("SOLENOID") And Not attRef.Tag.ToUpperInvariant().Contains("FUNCTION") Then
                                strSolenoidName = attRef.TextString
                                oSolenoidId = attId
                                valueIndex = 0
                                xData = attRef.GetXDataForApplication(attRef.Tag)
                                If xData IsNot Nothing Then
                                    For Each tv As TypedValue In xData
                                        If tv.TypeCode = 1071 Then
                                            bVisible = CBool(tv.Value)
                                            ' The number here is the running count of 1071 entries
                                            ' across attributes, not the digits in the tag. Two
                                            ' attributes with one entry each give
                                            ' Solenoid1Function and Solenoid2Function.
                                            SolenoidNumber += 1
                                            strFunctionTag = "Solenoid" & SolenoidNumber & "Function"
                                            SolNum += 1
                                            colFunctions = PublicMethods.ReadSolenoidFunctions(acDoc, oEntity, strFunctionTag)
                                            For Each oFunction As SolenoidInfo.SolenoidFunction In colFunctions
                                                ' The first function seen for an InternalName is the
                                                ' one stored. Later functions with the same
                                                ' InternalName add their symbol to that stored
                                                ' instance.
                                                If Not MasterFunctions.Contains(oFunction.InternalName) Then MasterFunctions.Add(oFunction, oFunction.InternalName)
                                                MasterFunctions(oFunction.InternalName).addSymbol(oEntity)
                                            Next
                                            colFunctions = Nothing
                                        End If
                                        If tv.TypeCode = 1000 Then
                                            If valueIndex = 0 Then
                                                strFirstValue = CStr(tv.Value)
                                                valueIndex += 1
                                            ElseIf valueIndex = 1 Then
                                                strSecondValue = CStr(tv.Value)
                                                valueIndex += 1
                                            End If
                                        End If
                                    Next
                                End If
                            End If
                        Next
                        ' Resets the counter so the next call starts counting again at 1.
                        SolenoidNumber = 0
                    End If
                    acTrans.Commit()
                Catch ex As Autodesk.AutoCAD.Runtime.Exception
                    acTrans.Abort()
                End Try
            Finally
                acTrans.Dispose()
            End Try
        End Using
        Return oSolenoidId
    End Function

    ''' <summary>
    ''' Fills DGVFunctionalDesc from the functions of the selected solenoid row. The Collection is
    ''' 1-based while grid rows are 0-based, hence i - 1. The status label appears when the selected
    ''' solenoid has no linked functions.
    ''' </summary>
    Private Sub PopulateSolenoidFunctions()
        DGVFunctionalDesc.Rows.Clear()
        If DGVSolenoidName.CurrentRow IsNot Nothing Then
            If SolDictionary.Count > 0 Then
                If IsSubSystem Then
                    ' The key comes from Cells(3).Tag, written by ReadSolenoidIDForSubSystem. A
                    ' missing key throws KeyNotFoundException, which is not caught here.
                    Dim colFunctions As Collection = SolDictionary(CStr(DGVSolenoidName.CurrentRow.Cells(3).Tag))
                    If colFunctions.Count > 0 Then
                        For i As Integer = 1 To colFunctions.Count
                            DGVFunctionalDesc.Rows.Add()
                            DGVFunctionalDesc.Rows(i - 1).Cells(0).Value = colFunctions(i).Name
                            DGVFunctionalDesc.Rows(i - 1).Cells(0).Tag = colFunctions(i).InternalName
                            DGVFunctionalDesc.Rows(i - 1).Cells(1).Value = colFunctions(i).Show
                        Next
                    End If
                Else
                    Dim colFunctions As Collection
                    Try
                        ' Tries three keys in order: the row Tag, then "Solenoid" plus the 1-based
                        ' row number, then "Solenoid" plus internalNumber. If the last key is also
                        ' missing, its exception propagates.
                        colFunctions = SolDictionary(CStr(DGVSolenoidName.CurrentRow.Tag))
                    Catch ex As Exception
                        Try
                            colFunctions = SolDictionary("Solenoid" & (DGVSolenoidName.CurrentRow.Index + 1))
                        Catch ex2 As Exception
                            colFunctions = SolDictionary("Solenoid" & internalNumber)
                        End Try
                    End Try
                    If colFunctions.Count > 0 Then
                        For i As Integer = 1 To colFunctions.Count
                            DGVFunctionalDesc.Rows.Add()
                            DGVFunctionalDesc.Rows(i - 1).Cells(0).Value = colFunctions(i).Name
                            DGVFunctionalDesc.Rows(i - 1).Cells(0).Tag = colFunctions(i).InternalName
                            DGVFunctionalDesc.Rows(i - 1).Cells(1).Value = colFunctions(i).Show
                        Next
                    End If
                End If
            End If
            If DGVFunctionalDesc.RowCount = 0 Then
                lblLinkedSolenoidStatus.Visible = True
            Else
                DGVFunctionalDesc.Rows(0).Selected = False
                lblLinkedSolenoidStatus.Visible = False
                DGVFunctionalDesc.Rows(0).Selected = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Places a label relative to visSymbolShape's insertion point, not the block passed to the
    ''' caller. The values passed in are always overwritten. A label at or to the right of the block
    ''' is RIGHT, and one at or below it is BOTTOM, so ties go to RIGHT and BOTTOM. For a block at
    ''' (10,5), a label at (12,5) gives RIGHT and BOTTOM, and a label at (8,7) gives LEFT and TOP.
    ''' </summary>
    Private Sub GetTextAlignmentPosition(acTrans As Transaction, SolShape As DBText, ByRef Vertical As String, ByRef Horizontal As String)
        ' Throws an InvalidCastException if visSymbolShape is not a block reference.
        Dim oBlockRef As BlockReference = CType(visSymbolShape, BlockReference)
        Dim dBlockX As Double = oBlockRef.Position.X
        Dim dBlockY As Double = oBlockRef.Position.Y
        Dim dTextX As Double = SolShape.Position.X
        Dim dTextY As Double = SolShape.Position.Y
        If dBlockX <= dTextX Then
            Horizontal = "RIGHT"
        Else
            Horizontal = "LEFT"
        End If
        If dBlockY >= dTextY Then
            Vertical = "BOTTOM"
        Else
            Vertical = "TOP"
        End If
    End Sub
End Class

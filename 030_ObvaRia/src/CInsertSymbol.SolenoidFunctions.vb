Option Strict Off
Option Explicit On

Imports System.Text.RegularExpressions
Imports System.Windows.Forms
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry

Imports EventManagers = Autodesk.AutoCAD.ApplicationServices
Imports acadApp = Autodesk.AutoCAD.ApplicationServices.Application
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Runtime
Imports System.Collections.Generic
Imports System.Linq
Imports HyDrawCAD2024_Utility
Imports NOTIFYICONDATA = HyDrawCAD2024_Utility.Utils.NOTIFYICONDATA
Imports System.Security.AccessControl
Imports ObvaRia.CInsertSymbol

Partial Public Class CInsertSymbol

    ''' <summary>
    ''' Looks for an existing attribute reference that belongs to the given solenoid function and
    ''' renumbers it to Index. It renames the matching definitions in btrBlockDef and updates the
    ''' reference through UpdateAttributeReference, and returns True only when one of its four tag
    ''' patterns matched. The first match ends the search.
    ''' </summary>
    Private Function CheckForAllPossibeSolFunctionsAndRename(ByRef attColl As AttributeCollection, ByVal SolFuncTagToCheck As String, ByRef Index As Integer, ByRef UpdateValue As String, ByRef TextAlignment As String,
                                                         ByRef ValueToStoreInXData As String, ByRef btrBlockDef As BlockTableRecord, Optional ByVal DbTextString As String = "") As Boolean
        ' Stays False unless a branch below renames something, so the caller then creates a new
        ' attribute instead.
        CheckForAllPossibeSolFunctionsAndRename = False

        ' Tag is reduced in two steps to the bare solenoid key: "Solenoid3Function" becomes
        ' "solenoid3" here and then "3" as SolID below; a tag without those words passes through
        ' unchanged apart from case.
        SolFuncTagToCheck = SolFuncTagToCheck.ToLowerInvariant.Replace("function", "")
        Dim attDef As AttributeDefinition = Nothing
        Dim TextSize As Double = ObjSettingsutility.DisplaySolenoidTextSize
        Dim SolID As String = SolFuncTagToCheck.ToLowerInvariant.Replace("solenoid", "")
        Dim DbTextStringToCheck As String = ""
        If DbTextString IsNot "" Then
            If DbTextString.ToLowerInvariant.Contains("function") Then
                Dim ReplaceValue As String = DbTextString.ToLowerInvariant.Replace("function", "")
                DbTextStringToCheck = "Solenoid" & ReplaceValue & "Function"
            End If
        End If
        ' Runs as a nested transaction inside the caller's open transaction (attColl and
        ' btrBlockDef were opened there), so these renames persist only if the outer transaction
        ' also commits.
        Using MInsertSymbol.oDocument.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
            Using Trans As Transaction = MInsertSymbol.oDocument.Database.TransactionManager.StartTransaction()
                Try

                    ' Tag patterns are tried in a fixed order on each reference: singular tag by
                    ' SolID, plural tag by SolID, plural tag by Index, then an ID attribute whose
                    ' text equals SolID; the first hit wins.
                    For Each attObjId As ObjectId In attColl
                        Dim attref As AttributeReference = DirectCast(Trans.GetObject(attObjId, OpenMode.ForRead), AttributeReference)
                        ' Case-insensitive exact match, e.g. SolID "3" matches "Solenoid3Function"
                        ' or "SOLENOID3FUNCTION".
                        If attref.Tag.ToUpperInvariant().Equals("SOLENOID" & SolID.ToUpperInvariant() & "FUNCTION") Then
                            attref.UpgradeOpen()
                            ' Definitions are renamed only when MInsertSymbol.AtrbDefinitionExist
                            ' reports the tag in btrBlockDef; otherwise only the reference is
                            ' updated.
                            If MInsertSymbol.AtrbDefinitionExist(attDef, attref.Tag, btrBlockDef, Trans) Then
                                For Each attDbObj As ObjectId In btrBlockDef
                                    Dim attRefentity As DBObject = Trans.GetObject(attDbObj, OpenMode.ForWrite)
                                    If TypeOf attRefentity Is AttributeDefinition Then
                                        attDef = CType(attRefentity, AttributeDefinition)
                                        If attDef.Tag.ToUpperInvariant() = attref.Tag.ToUpperInvariant() Then
                                            ' Renaming the definition keeps it in step with the
                                            ' reference, e.g. Index 2 turns definition
                                            ' "Solenoid3Function" into "Solenoid2Function", so
                                            ' later insertions carry the new number.
                                            attDef.Tag = "Solenoid" & Index.ToString() & "Function"
                                        End If
                                    End If
                                Next
                            End If
                            ' The reference gets the same numbered tag as its definition, along
                            ' with the value, XData value, alignment and configured text size
                            ' passed in by the caller.
                            UpdateAttributeReference(attref, True, "Solenoid" & Index.ToString() & "Function", UpdateValue, ValueToStoreInXData, TextAlignment, TextSize)
                            CheckForAllPossibeSolFunctionsAndRename = True
                            ' Returned to read mode before leaving the loop, so the object is not
                            ' left open for write in the transaction.
                            attref.DowngradeOpen()
                            Exit For
                        ElseIf attref.Tag.ToUpperInvariant().Equals("SOLENOIDS" & SolID.ToUpperInvariant() & "FUNCTION") Then
                            attref.UpgradeOpen()
                            If MInsertSymbol.AtrbDefinitionExist(attDef, attref.Tag, btrBlockDef, Trans) Then
                                For Each attDbObj As ObjectId In btrBlockDef
                                    Dim attRefentity As DBObject = Trans.GetObject(attDbObj, OpenMode.ForWrite)
                                    If TypeOf attRefentity Is AttributeDefinition Then
                                        attDef = CType(attRefentity, AttributeDefinition)
                                        If attDef.Tag.ToUpperInvariant() = attref.Tag.ToUpperInvariant() Then
                                            attDef.Tag = "Solenoid" & Index.ToString() & "Function"
                                        End If
                                    End If
                                Next
                            End If
                            UpdateAttributeReference(attref, True, "Solenoid" & Index.ToString() & "Function", UpdateValue, ValueToStoreInXData, TextAlignment, TextSize)
                            CheckForAllPossibeSolFunctionsAndRename = True
                            attref.DowngradeOpen()
                            Exit For

                        ElseIf attref.Tag.ToUpperInvariant().Equals("SOLENOIDS" & Index.ToString().ToUpperInvariant() & "FUNCTION") Then
                            '2 Solenoids1Function
                            attref.UpgradeOpen()
                            ' This plural form is matched by Index rather than SolID (Index 1
                            ' matches "Solenoids1Function"), and unlike the branches above the
                            ' block definition is not renamed.
                            UpdateAttributeReference(attref, True, "Solenoid" & Index.ToString() & "Function", UpdateValue, ValueToStoreInXData, TextAlignment, TextSize)
                            CheckForAllPossibeSolFunctionsAndRename = True
                            attref.DowngradeOpen()
                            Exit For
                        ElseIf attref.TextString.ToUpperInvariant() = SolID.ToUpperInvariant And attref.Tag.ToUpperInvariant.Contains("SOLENOID") And Not attref.Tag.ToUpperInvariant.Contains("FUNCTION") Then

                            'get SolenoidID then check sol func if exist rename.
                            Dim strIdWithSolenoid As String = attref.Tag.ToUpperInvariant()
                            ' Recovers the solenoid number from an ID tag: "SOLENOID4ID" loses
                            ' both "ID"s to give "SOLENO4", then "SOLENO" to give "4"; "ID" must
                            ' go first, or "SOLENO" would not be a contiguous substring.
                            strIdWithSolenoid = strIdWithSolenoid.Replace("ID", "")
                            strIdWithSolenoid = strIdWithSolenoid.Replace("SOLENO", "")
                            ' Partner function tag for that number, e.g. "Solenoid4Function",
                            ' looked up in the same collection below.
                            Dim strFunc As String = "Solenoid" & strIdWithSolenoid & "Function"
                            For Each attSolFuncObjId As ObjectId In attColl
                                Dim attrSolFuncRef As AttributeReference = DirectCast(Trans.GetObject(attSolFuncObjId, OpenMode.ForRead), AttributeReference)
                                If attrSolFuncRef.Tag.ToUpperInvariant = strFunc.ToUpperInvariant Then
                                    ' One pass over the definition renames both partners: the
                                    ' definition matching the ID tag becomes "Solenoid<Index>ID"
                                    ' and the one matching the function tag becomes
                                    ' "Solenoid<Index>Function".
                                    For Each attDbObj As ObjectId In btrBlockDef
                                        Dim attRefentity As DBObject = Trans.GetObject(attDbObj, OpenMode.ForWrite)
                                        If TypeOf attRefentity Is AttributeDefinition Then
                                            attDef = CType(attRefentity, AttributeDefinition)
                                            If attDef.Tag.ToUpperInvariant() = attref.Tag.ToUpperInvariant() Then
                                                attDef.Tag = "Solenoid" & Index.ToString() & "ID"
                                            ElseIf attrSolFuncRef.Tag.ToUpperInvariant = attDef.Tag.ToUpperInvariant Then
                                                attDef.Tag = "Solenoid" & Index.ToString() & "Function"
                                            End If
                                        End If
                                    Next
                                    attref.UpgradeOpen()
                                    ' The ID reference is only retagged: False and empty value,
                                    ' XData, alignment and zero size are passed, while the
                                    ' function reference below receives the caller's values.
                                    UpdateAttributeReference(attref, False, "Solenoid" & Index.ToString() & "ID", "", "", "", 0)
                                    attref.DowngradeOpen()
                                    attrSolFuncRef.UpgradeOpen()
                                    UpdateAttributeReference(attrSolFuncRef, True, "Solenoid" & Index.ToString() & "Function", UpdateValue, ValueToStoreInXData, TextAlignment, TextSize)
                                    CheckForAllPossibeSolFunctionsAndRename = True
                                    attrSolFuncRef.DowngradeOpen()
                                    Exit For
                                End If
                            Next
                            ' Carries the inner loop's success out of the outer loop, which would
                            ' otherwise keep testing the remaining references after a rename.
                            If CheckForAllPossibeSolFunctionsAndRename Then
                                Exit For
                            End If

                        End If

                    Next
                    Trans.Commit()
                Catch ex As System.Exception
                    ' Any exception rolls back every rename from this call and is not rethrown;
                    ' the caller only sees the Boolean.
                    Trans.Abort()
                End Try
            End Using
        End Using

    End Function
    ''' <summary>
    ''' Writes one function text back onto the inserted block as a numbered attribute. It first
    ''' settles on a "Solenoid&lt;n&gt;Function" tag and tries to renumber an existing attribute.
    ''' When none is found, it adds a definition if the block lacks one, then an attribute reference
    ''' carrying the tag as XData.
    ''' </summary>
    Private Sub AddOrUpdateSolenoidFunction(ByVal oInsertedBlkRef As BlockReference, ByVal oTagFromXData As String, ByVal SolIndex As Integer, ByVal TextAlignmentPosition As String,
                                            ByVal oPosition As Point3d, Optional ByVal IsFlipUsed As Boolean = False,
                                            Optional ByVal fliphorizontal As Boolean = False, Optional ByVal isRotated As Boolean = False,
                                            Optional ByVal RotAngle As Double = 0, Optional ByVal dbTextString As String = "")

        ' Normalises Nothing to an empty string before the alignment is passed on.
        If TextAlignmentPosition Is Nothing Then TextAlignmentPosition = String.Empty

        Dim objSettings As HyDrawCAD2024_Utility.Settings = ObjSettingsutility
        Dim TextSize As Double = objSettings.DisplaySolenoidTextSize
        Dim rwspace As Double = TextSize * 1.5 * SolIndex

        Dim TagToWriteInDwg As String = oTagFromXData
        Dim Tagy As Double = TextSize + rwspace
        ' First candidate tag is built from the function text, e.g. "2Function" gives
        ' "Solenoid2Function".
        TagToWriteInDwg = "Solenoid" & dbTextString
        Dim valuePosx As Double, valuePosy As Double

        GetTextLocationForSol(oInsertedBlkRef, SolIndex, TextAlignmentPosition, valuePosx, valuePosy)
        valuePosy = valuePosy - Tagy

        Dim Column As Int32 = 1
        Dim Insertvalue As Boolean = False
        Dim ValueToWriteInDwg As String = String.Empty
        Using MInsertSymbol.oDocument.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
            Using Trans As Transaction = MInsertSymbol.oDocument.Database.TransactionManager.StartTransaction()
                Try
                    ' Block reference and definition are reopened for write in this transaction
                    ' because the caller's object may come from another transaction.
                    Dim oInsertedBlkRefInCurrentTrans As BlockReference = Trans.GetObject(oInsertedBlkRef.ObjectId, OpenMode.ForWrite)
                    Dim oBtrInCurrentTrans As BlockTableRecord = Trans.GetObject(oInsertedBlkRefInCurrentTrans.BlockTableRecord, OpenMode.ForWrite)

                    'Solenoid1Function	Free-Spinning
                    'Solenoid1Functions 	Free-Spinning 

                    Dim objPoint3d As New Point3d()
                    Dim attDef As AttributeDefinition = Nothing
                    Dim AttCollection As AttributeCollection = oInsertedBlkRefInCurrentTrans.AttributeCollection
                    ' Lowercased before matching, so the check is case-insensitive; $ rejects
                    ' trailing text, so "Solenoid1Functions" fails.
                    Dim basecriteria As String = "^solenoid\d+function$"
                    ' Fallback chain: text-based tag, then the tag from XData, then
                    ' "Solenoid<SolIndex>Function"; e.g. text "Free-Spinning" with XData tag
                    ' "Solenoid1Functions" and SolIndex 1 ends as "Solenoid1Function".
                    If Not Regex.IsMatch(TagToWriteInDwg.ToLowerInvariant(), basecriteria) Then
                        TagToWriteInDwg = oTagFromXData
                        If Not Regex.IsMatch(TagToWriteInDwg.ToLowerInvariant(), basecriteria) Then
                            TagToWriteInDwg = "Solenoid" & SolIndex.ToString() & "Function"
                        End If
                    End If


                    ' SolIndex is passed ByRef as the new number, and the same empty
                    ' ValueToWriteInDwg serves as both display value and XData value; the call
                    ' runs its own nested transaction inside this one.
                    Dim AttribExistApproved As Boolean = CheckForAllPossibeSolFunctionsAndRename(AttCollection, TagToWriteInDwg, SolIndex, ValueToWriteInDwg, TextAlignmentPosition, ValueToWriteInDwg, oBtrInCurrentTrans, dbTextString)
                    If AttribExistApproved = False Then

                        'add new A sol func
                        If Not MInsertSymbol.AtrbDefinitionExist(attDef, TagToWriteInDwg, oBtrInCurrentTrans, Trans) Then

                            ' A new definition is made only when none with this tag exists;
                            ' otherwise attDef is used as AtrbDefinitionExist left it, and both
                            ' paths feed the reference created below.
                            attDef = New AttributeDefinition()
                            attDef.Tag = TagToWriteInDwg 'Tag 
                            attDef.Visible = True
                            attDef.TextString = ValueToWriteInDwg 'Value
                            Dim pointAfterTransform As Point3d = oPosition.TransformBy(oInsertedBlkRef.BlockTransform)
                            ' Position stays in block-definition coordinates, which is where the
                            ' source DBText sat inside the block.
                            attDef.Position = oPosition
                            attDef.Invisible = False
                            ' Height is divided by the X scale so the inserted text shows at
                            ' TextSize, e.g. size 2.5 at scale 2 is stored as 1.25.
                            attDef.Height = TextSize / oInsertedBlkRefInCurrentTrans.ScaleFactors.X
                            attDef.Prompt = TagToWriteInDwg

                            ' Preset attributes take their default value without prompting when
                            ' the block is inserted.
                            attDef.Preset = True
                            Dim layerid As ObjectId = MInsertSymbol.GetLayer(MInsertSymbol.oDocument, Trans, "ISO_TEX_DES")
                            attDef.LayerId = layerid
                            attDef.LockPositionInBlock = False
                            attDef.Justify = AttachmentPoint.BaseLeft
                            ' Appended to the definition and then registered with the transaction,
                            ' so it is committed or rolled back with the rest.
                            oBtrInCurrentTrans.AppendEntity(attDef)
                            Trans.AddNewlyCreatedDBObject(attDef, True)


                        End If
                        '_________________________________________
                        Dim objAttributeReference As New AttributeReference()
                        ' Copies the definition's properties and places them through the block
                        ' transform, so the reference lands where the definition text sits in the
                        ' drawing.
                        objAttributeReference.SetAttributeFromBlock(attDef, oInsertedBlkRefInCurrentTrans.BlockTransform)
                        oInsertedBlkRefInCurrentTrans.AttributeCollection.AppendAttribute(objAttributeReference)

                        Dim resultBuffer As New ResultBuffer()
                        ' Tag becomes the 1001 application-name entry and the value the 1000
                        ' string; AddSolenoidInformation later recognises such entries by finding
                        ' "Function" in the 1001 value.
                        resultBuffer.Add(New TypedValue(1001, TagToWriteInDwg))
                        resultBuffer.Add(New TypedValue(1000, ValueToWriteInDwg))

                        SymbolProperty.AddXDataToEntity(MInsertSymbol.oDocument, Trans, objAttributeReference, resultBuffer, TagToWriteInDwg)
                        ' Registered only after it has been appended to the reference's collection
                        ' and given its XData.
                        Trans.AddNewlyCreatedDBObject(objAttributeReference, True)
                    End If

                    Trans.Commit()
                Catch ex As System.Exception
                    ' Failure discards the new definition, reference and XData, and the exception
                    ' is not passed to the caller.
                    Trans.Abort()
                End Try
            End Using
        End Using
    End Sub
    ''' <summary>
    ''' Rebuilds a symbol's solenoid text. It collects the block definition's DBText tagged by XData
    ''' as IDs or functions and erases them. It pairs each ID with a function and rewrites each pair
    ''' as numbered attributes through AddOrUpdateSolenoidID and AddOrUpdateSolenoidFunction,
    ''' numbering pairs from 1 in sorted ID order.
    ''' </summary>
    Private Sub AddSolenoidInformation(ByVal oBlockReferance As BlockReference, Optional ByVal IsFlipUsed As Boolean = False,
                                       Optional ByVal fliphorizontal As Boolean = False, Optional ByVal IsRotated As Boolean = False,
                                        Optional ByVal RotAngle As Double = 0, Optional ByVal alldbText As Boolean = False)
        ' Opened without a document lock and kept open while the two add methods start nested
        ' transactions; it is disposed in Finally whether or not it commits.
        Dim curTrans As Transaction = MInsertSymbol.oDocument.Database.TransactionManager.StartTransaction()
        Dim btr As BlockTableRecord = CType(curTrans.GetObject(oBlockReferance.BlockTableRecord, OpenMode.ForWrite), BlockTableRecord)
        Dim iterator As BlockTableRecordEnumerator = btr.GetEnumerator()
        Dim oDbText As DBText
        Try
            Dim DbText_ As Boolean = True
            Dim xDataBlankFlag As Boolean = False
            Dim SolNo As Integer = 0
            Dim SolFuncNo As Integer = 0
            Dim Insertvalue As Boolean = False

            'Retrieve dbText of type text
            Dim idText As New List(Of DBText)

            Dim funcList As New List(Of DBText)
            While (iterator.MoveNext())
                Dim dbobj As Entity = curTrans.GetObject(iterator.Current(), OpenMode.ForRead)

                If TypeOf dbobj Is DBText Then
                    ' Reset for each text so a previous text's classification does not cause this
                    ' one to be erased.
                    xDataBlankFlag = False
                    oDbText = CType(dbobj, DBText)
                    If dbobj.XData IsNot Nothing Then
                        Dim resbuff As ResultBuffer = dbobj.XData
                        Dim typevalueList As ResultBufferEnumerator = resbuff.GetEnumerator()
                        While typevalueList.MoveNext()
                            Dim typval As TypedValue = typevalueList.Current
                            ' Only 1001 application names are checked, case-sensitively, and "ID"
                            ' before "Function", so a name containing both goes to the ID list.
                            If typval.TypeCode = 1001 Then
                                Dim strvalue As String = CType(typval.Value, String)
                                If strvalue.Contains("ID") = True Then
                                    idText.Add(dbobj)
                                    xDataBlankFlag = True
                                ElseIf strvalue.Contains("Function") = True Then
                                    funcList.Add(dbobj)
                                    xDataBlankFlag = True
                                End If
                            End If
                        End While

                        ' Texts without a matching 1001 name are kept; erasure belongs to curTrans
                        ' and is undone if it does not commit.
                        If xDataBlankFlag Then
                            dbobj.UpgradeOpen()
                            dbobj.Erase()
                        End If

                    End If

                End If
            End While
            ' Without IDs nothing is rewritten; the transaction is disposed uncommitted, which
            ' rolls back the erasures, so lone function texts survive.
            If idText.Count = 0 Then
                Exit Sub
            End If
            'Sort all dbText by X
            idText.Sort(New DBTextComparer())
            ' Pairs are processed in sorted ID order, so this ordering decides which pair gets
            ' solenoid number 1, 2 and so on.
            funcList.Sort(New DBTextComparer())
            Dim iMaxSize As Integer = Math.Max(idText.Count, funcList.Count)
            ' Placeholder used as the partner of an unmatched ID; it is never added to the
            ' database, and its text marks pairs whose function is skipped.
            Dim missingIdDbText As New DBText With {.TextString = "MissingID"}
            Dim missingFuncDbText As New DBText With {.TextString = "MissingFunction"}
            Dim pairedItems As New Dictionary(Of DBText, DBText)

            Dim lstOfPairedItems As New List(Of KeyValuePair(Of DBText, DBText))


            ' Each ID tries a cascade of case-sensitive text matches against the remaining
            ' functions and stops at the first hit.
            For idIndex As Integer = 0 To idText.Count - 1
                Dim currentIdText As DBText = idText(idIndex)
                Dim SolIndex As Integer
                Dim matchedFunction As DBText = funcList.Find(Function(x) x.TextString = currentIdText.TextString)
                If matchedFunction Is Nothing Then
                    'match sol func
                    Dim strSolfunc As String = "solenoid" & currentIdText.TextString & "function"
                    ' Second try matches lowercase wording, e.g. ID "3" finds a function whose
                    ' text is "solenoid3function".
                    matchedFunction = funcList.Find(Function(x) x.TextString = strSolfunc)
                    If matchedFunction Is Nothing Then
                        'mismatch sol func
                        'if not exist , trim all alphabate then add in number to ID
                        '2S1F => Solenoid 1 in solenoid 2 
                        '3S1F => Solenoid 1 in solenoid 3 
                        Try
                            Dim myString As String = currentIdText.TextString
                            ' Keeps only digits, e.g. "2S1F" gives "21", so SolIndex is 21; text
                            ' without digits gives "", Parse throws and SolIndex becomes 0.
                            Dim onlyIntegers As String = New String(myString.Where(Function(c) Char.IsDigit(c)).ToArray())
                            SolIndex = Integer.Parse(onlyIntegers)
                            strSolfunc = "solenoid" & SolIndex.ToString() & "function"
                            matchedFunction = funcList.Find(Function(x) x.TextString = strSolfunc)
                        Catch
                            SolIndex = 0
                        End Try
                        If matchedFunction Is Nothing Then
                            If matchedFunction Is Nothing Then
                                Try
                                    ' Bracketed form using the parsed number, e.g.
                                    ' "<solenoid21function>", or "<solenoid0function>" after a
                                    ' failed parse.
                                    strSolfunc = "<solenoid" & SolIndex.ToString() & "function>"
                                Catch
                                End Try
                                matchedFunction = funcList.Find(Function(x) x.TextString = strSolfunc)
                            End If

                            If matchedFunction Is Nothing Then
                                ' Last two tries use the raw ID text, e.g. "<solenoid3function>"
                                ' and then "s3function".
                                strSolfunc = "<solenoid" & currentIdText.TextString & "function>"
                                matchedFunction = funcList.Find(Function(x) x.TextString = strSolfunc)
                                If matchedFunction Is Nothing Then
                                    strSolfunc = "s" & currentIdText.TextString & "function"
                                    matchedFunction = funcList.Find(Function(x) x.TextString = strSolfunc)
                                End If
                            End If

                        End If
                    End If
                End If
                ' Every ID yields exactly one pair; function texts never matched stay in funcList
                ' and are not rewritten, so their erasure is undone after this loop.
                lstOfPairedItems.Add(New KeyValuePair(Of DBText, DBText)(currentIdText, If(matchedFunction IsNot Nothing, matchedFunction, missingFuncDbText)))
                If matchedFunction IsNot Nothing Then
                    ' Removing the match stops one function from being paired with a second ID.
                    funcList.Remove(matchedFunction)
                End If
            Next
            For Each unmatchedFunc As DBText In funcList
                unmatchedFunc.Erase(False)
            Next

            For Each item In lstOfPairedItems
                ' First 1001 name of each text serves as its stored tag; for the placeholder,
                ' XData is Nothing and the whole chain yields Nothing.
                Dim strIDXdata As String = item.Key.XData?.OfType(Of TypedValue)().FirstOrDefault(Function(tv) tv.TypeCode = 1001).Value
                Dim strFuncXdata As String = item.Value.XData?.OfType(Of TypedValue)().FirstOrDefault(Function(tv) tv.TypeCode = 1001).Value
                ' 1071 value converts to Boolean under Option Strict Off: nonzero is True, and an
                ' absent entry yields the default TypedValue, giving False.
                Dim flipped As Boolean = item.Key.XData?.OfType(Of TypedValue)().FirstOrDefault(Function(tv) tv.TypeCode = 1071).Value
                ' When no 1000 entry exists, FirstOrDefault returns a default TypedValue with type
                ' code 0, so the check below fails and the value stays empty.
                Dim currentTypedValueXdata As TypedValue? = item.Key.XData?.OfType(Of TypedValue)() _
    .FirstOrDefault(Function(tv) tv.TypeCode = 1000)
                Dim currentTypedValue As TypedValue = currentTypedValueXdata.Value
                Dim solValue1 As String = String.Empty
                Dim solValue2 As String = String.Empty
                Dim SolValueCount As Integer = 0
                ' SolValueCount is reset to 0 for each pair, so only solValue1 is ever filled and
                ' solValue2 stays empty.
                If currentTypedValue.TypeCode = 1000 Then
                    If SolValueCount = 0 Then
                        solValue1 = currentTypedValue.Value
                        SolValueCount += 1
                    ElseIf SolValueCount = 1 Then
                        solValue2 = currentTypedValue.Value
                        SolValueCount += 1
                    End If
                End If

                ' Numbering follows pair order and starts at 1 whether or not the pair has a
                ' function.
                SolNo = SolNo + 1
                If item.Key.TextString <> "MissingID" Then
                    AddOrUpdateSolenoidID(oBlockReferance, strIDXdata, SolNo, item.Key.TextString, flipped, "", solValue1, solValue2, item.Key.Position, IsFlipUsed, fliphorizontal, IsRotated, RotAngle)
                End If
                ' Function attributes are written only for real matches; each call locks the
                ' document and nests its own transaction in curTrans.
                If item.Value.TextString <> "MissingFunction" Then
                    AddOrUpdateSolenoidFunction(oBlockReferance, strFuncXdata, SolNo, "", item.Value.Position, IsFlipUsed, fliphorizontal, IsRotated, RotAngle, item.Value.TextString)
                End If
            Next
            missingIdDbText.Dispose()
            missingFuncDbText.Dispose()
            ' Commit makes both the erasures and the changes the nested transactions made
            ' permanent.
            curTrans.Commit()
        Catch ex As System.Exception
            ' Any failure rolls back the erasures and all attribute changes together, and the
            ' exception is not rethrown.
            curTrans.Abort()
        Finally
            curTrans.Dispose()
        End Try
    End Sub
End Class

Imports System.Xml

Imports Autodesk.AutoCAD.GraphicsInterface
Imports Autodesk.AutoCAD.LayerManager

Imports HyDrawSystem.PropertySpec

Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Runtime

Imports AcadDb = Autodesk.AutoCAD.DatabaseServices

Partial Public Class SymbolProperty

#Region "Declarations"


#End Region

#Region "Public Methods"

    Public Sub UpdateAllDisplayPropertyValueforEttaEdit(ByRef OldCompData As Object,
                                           ByVal SymbolId As ObjectId,
                                           ByVal newvalues As Dictionary(Of String, String))
        Dim dp As New HyDrawSystem.DisplayProperties
        Dim oxrdbuffer As ResultBuffer = Nothing
        Dim oxrdstring As String = String.Empty
        Dim ModelPropList As New List(Of String)

        ' A protected auto-write lock keeps the document writable for the whole transaction, so
        ' the symbol and its display texts can be opened for write. It assumes acDocument and
        ' oTransactionManager already belong to the drawing that owns SymbolId.
        Using acDocument.LockDocument(Autodesk.AutoCAD.ApplicationServices.DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
            Using tr As Transaction = oTransactionManager.StartTransaction()
                Try
                    Dim AcBR As BlockReference = tr.GetObject(SymbolId, OpenMode.ForWrite)
                    If AcBR.ExtensionDictionary.IsNull Then
                        oxrdbuffer = Nothing
                    End If
                    Dim objDictionary As DBDictionary = tr.GetObject(AcBR.ExtensionDictionary, OpenMode.ForRead)
                    Dim AcXrec As Xrecord
                    Dim DispDataId As ObjectId
                    Try
                        ' The display-property Xrecord is looked up by key in the symbol's
                        ' extension dictionary. A missing key throws, and the empty catch then
                        ' leaves the buffer Nothing, so the XML step below is skipped and the
                        ' transaction still commits.
                        DispDataId = objDictionary.GetAt(strDispProp)
                        AcXrec = CType(tr.GetObject(DispDataId, OpenMode.ForRead), Xrecord)
                        oxrdbuffer = AcXrec.Data
                        DispDataId = Nothing
                    Catch
                        oxrdbuffer = Nothing
                    End Try
                    Dim finalstr As String = String.Empty
                    ' The Xrecord text is expected to be XML: a root element whose children are
                    ' display entries, each holding child elements for the properties linked to
                    ' that entry. If the XML will not load, xmlDoc stays empty and nothing is
                    ' changed.
                    oxrdstring = GetStrFromBuffer(oxrdbuffer)
                    If oxrdstring <> String.Empty Then
                        Dim xmlDoc As New Xml.XmlDocument
                        Try
                            xmlDoc.LoadXml(oxrdstring)
                        Catch ex As System.Exception
                        End Try
                        If xmlDoc.ChildNodes.Count > 0 Then
                            Dim ChNode As XmlNode = Nothing
                            ' Each display entry is matched against newvalues by its lowercase
                            ' internal name, so callers must key newvalues in lowercase. Entries
                            ' with no new value are skipped.
                            For kk As Integer = 0 To xmlDoc.ChildNodes.Item(0).ChildNodes.Count - 1
                                Dim strIntName As String = xmlDoc.ChildNodes.Item(0).ChildNodes.Item(kk).Attributes(strInternalName).Value
                                Dim strDispName As String = xmlDoc.ChildNodes.Item(0).ChildNodes.Item(kk).Attributes(strDisplayName).Value
                                If xmlDoc.ChildNodes.Item(0).ChildNodes.Item(kk).Attributes(0).HasChildNodes Then
                                    If newvalues.Keys.Contains(strIntName.ToLowerInvariant) Then
                                        ' An entry linked to more than one property is not edited.
                                        ' Its internal name is collected for the warning shown
                                        ' after the loop, and its display text is set to an empty
                                        ' string.
                                        If xmlDoc.ChildNodes.Item(0).ChildNodes.Item(kk).ChildNodes.Count > 1 Then
                                            ModelPropList.Add(xmlDoc.ChildNodes.Item(0).ChildNodes.Item(kk).Attributes(strInternalName).Value)
                                            UpdateEntityDisplayText(tr, AcBR, strDispName, strIntName, "")
                                            Continue For
                                        End If
                                    Else
                                        Continue For
                                    End If
                                    For z As Integer = 0 To xmlDoc.ChildNodes.Item(0).ChildNodes.Item(kk).ChildNodes.Count - 1
                                        finalstr = String.Empty
                                        Dim newstrvalue As String = String.Empty
                                        Dim isdesignProp As Boolean = False
                                        Dim ismodelProp As Boolean = False
                                        ' Each child element is one linked property. Its
                                        ' IsDesignProperty attribute decides whether its data type
                                        ' comes from OldCompData.DesignData or
                                        ' OldCompData.ModelData. The new value is always read
                                        ' under the entry's name, not under the child's PropName.
                                        ChNode = xmlDoc.ChildNodes.Item(0).ChildNodes.Item(kk).ChildNodes.Item(z)
                                        Dim PropName As String = ChNode.Attributes(strInternalName).Value
                                        Dim ispropdatatype As enumDataType
                                        If CBool(ChNode.Attributes("IsDesignProperty").Value) Then
                                            If newvalues.Keys.Contains(strIntName.ToLowerInvariant) Then
                                                newstrvalue = newvalues(strIntName.ToLowerInvariant)
                                                ispropdatatype = CInt(OldCompData.DesignData.Item(PropName).Datatype)
                                                isdesignProp = True
                                            End If
                                        Else
                                            If newvalues.Keys.Contains(strIntName.ToLowerInvariant) Then
                                                newstrvalue = newvalues(strIntName.ToLowerInvariant)
                                                ispropdatatype = CInt(OldCompData.ModelData.Item(PropName).Datatype)
                                                ismodelProp = True
                                            End If
                                        End If
                                        If newstrvalue <> "" Then

                                            ' Any text from the first "(" onward is dropped, then
                                            ' the prefix, suffix and primary unit are stripped.
                                            ' Example: "10 mm (0.39 in)" with primary unit "mm"
                                            ' becomes "10 mm " and then "10". Each strip is
                                            ' guarded by a non-empty check, because String.Replace
                                            ' throws on an empty search string.
                                            If newstrvalue.Contains("(") Then
                                                newstrvalue = newstrvalue.Remove(newstrvalue.IndexOf("("))
                                            End If
                                            Dim prefix As String = String.Empty
                                            ' The prefix is put at the start of finalstr and
                                            ' removed from the value itself. Example: prefix "P="
                                            ' with input "P=5" gives finalstr "P=" and value "5".
                                            If ChNode.Attributes("Prefix").Value <> String.Empty Then
                                                finalstr = finalstr & ChNode.Attributes("Prefix").Value
                                                newstrvalue = newstrvalue.Replace(ChNode.Attributes("Prefix").Value, "").Trim
                                                prefix = ChNode.Attributes("Prefix").Value
                                            End If
                                            If ChNode.Attributes("Suffix").Value <> String.Empty Then
                                                newstrvalue = newstrvalue.Replace(ChNode.Attributes("Suffix").Value, "").Trim
                                            End If
                                            Dim showunit As Boolean = CBool(ChNode.Attributes("ShowUnit").Value)
                                            Dim primaryUnit As String = ChNode.Attributes("PrimaryUnit").Value
                                            Dim AlternateUnit As String = ChNode.Attributes("AlternateUnit").Value
                                            primaryUnit = ChNode.Attributes("PrimaryUnit").Value
                                            If ChNode.Attributes("PrimaryUnit").Value <> String.Empty Then
                                                newstrvalue = newstrvalue.Replace(primaryUnit, "").Trim
                                            End If
                                            AlternateUnit = ChNode.Attributes("AlternateUnit").Value
                                            Dim updateDualDisplayValue As String = ""
                                            ' A double value must parse and be zero or more.
                                            ' Otherwise the user is warned and the value is
                                            ' replaced by the property's stored value before
                                            ' DisplayDualUnit builds the displayed text. If
                                            ' DisplayDualUnit returns an empty string, only the
                                            ' prefix and suffix remain.
                                            If ispropdatatype = enumDataType.Double Then
                                                Dim val As Double
                                                If Double.TryParse(newstrvalue, val) Then
                                                    If val >= 0 Then
                                                    Else
                                                        MsgBox(GetResmanagerObject.GetString("InvalidValueEnterANumericValueGreaterThanZeroFor") & " " & GetResmanagerObject.GetString("Attribute") & " '" & strIntName & "'.")
                                                        newstrvalue = CType(If(isdesignProp, OldCompData.DesignData.Item(PropName), OldCompData.ModelData.Item(PropName)), Object).Value
                                                    End If
                                                Else
                                                    MsgBox(GetResmanagerObject.GetString("InvalidValueEnterANumericValueGreaterThanZeroFor") & " " & GetResmanagerObject.GetString("Attribute") & " '" & strIntName & "'.")
                                                    newstrvalue = CType(If(isdesignProp, OldCompData.DesignData.Item(PropName), OldCompData.ModelData.Item(PropName)), Object).Value
                                                End If
                                                updateDualDisplayValue = DisplayDualUnit(newstrvalue, primaryUnit, AlternateUnit, ChNode.Attributes("PmUnitInternalName").Value, ChNode.Attributes("AltUnitInternalName").Value, showunit)
                                                If updateDualDisplayValue <> "" Then
                                                    finalstr = finalstr & updateDualDisplayValue
                                                End If
                                            ElseIf ispropdatatype = enumDataType.Number Then
                                                ' FormatCurrency serves only as a check here. Its
                                                ' result is discarded, and a non-numeric string
                                                ' makes it throw. On failure the warning is shown,
                                                ' the stored value is restored, and nothing is added
                                                ' to finalstr.
                                                Try
                                                    FormatCurrency(newstrvalue)
                                                    finalstr = finalstr & newstrvalue
                                                Catch ex As System.Exception
                                                    MsgBox(GetResmanagerObject.GetString("InvalidValueEnterANumericValueFor") & " " & GetResmanagerObject.GetString("Attribute") & " '" & strIntName & "'.")
                                                    newstrvalue = CType(If(isdesignProp, OldCompData.DesignData.Item(PropName), OldCompData.ModelData.Item(PropName)), Object).Value
                                                End Try
                                            Else
                                                finalstr = finalstr & newstrvalue
                                            End If
                                            ' The prefix is added again only if the branch above
                                            ' did not already leave finalstr starting with it. The
                                            ' suffix is always added last. Example: "P=" + "5" +
                                            ' "V" gives "P=5V".
                                            If prefix <> String.Empty And Not finalstr.StartsWith(prefix) Then
                                                finalstr = prefix & finalstr
                                            End If
                                            finalstr = finalstr + ChNode.Attributes("Suffix").Value
                                        End If
                                        ' When the symbol has no display text for this entry yet,
                                        ' a new one is created from finalstr, and the property
                                        ' spec in OldCompData is left as it was. When the text
                                        ' exists, the spec is updated as well.
                                        If Not DisplayTextExist(AcBR.ObjectId, strIntName) Then
                                            If finalstr <> "" Then
                                                AddDisplayProperty(AcBR, finalstr, strIntName)
                                            End If
                                        Else
                                            If isdesignProp Then
                                                If OldCompData.DesignData.PropertyExists(PropName) = True Then
                                                    ' The property spec receives the stripped value, or
                                                    ' the restored old value if validation failed. The
                                                    ' display text receives the full formatted string,
                                                    ' including prefix, units and suffix.
                                                    CType(CType(OldCompData.DesignData.Item(PropName), Object), HyDrawSystem.PropertySpec).Value = newstrvalue
                                                End If
                                                UpdateEntityDisplayText(tr, AcBR, strDispName, strIntName, finalstr)
                                            End If
                                            If ismodelProp Then
                                                If OldCompData.ModelData.PropertyExists(PropName) = True Then
                                                    CType(CType(OldCompData.ModelData.Item(PropName), Object), HyDrawSystem.PropertySpec).Value = newstrvalue
                                                End If
                                                UpdateEntityDisplayText(tr, AcBR, strDispName, strIntName, finalstr)
                                            End If
                                        End If

                                    Next
                                End If
                            Next
                            ' The skipped multi-property entries are joined into a quoted,
                            ' comma-separated list for one warning. Example: ["A", "B"] gives
                            ' "'A', 'B'".
                            If Not ModelPropList.Count < 1 Then
                                Dim propdisptext As String = String.Empty
                                If ModelPropList.Count > 1 Then
                                    For Each item As String In ModelPropList
                                        If item = ModelPropList(0) Then
                                            propdisptext = "'" & item & "'"
                                        Else
                                            propdisptext = propdisptext & ", '" & item & "'"
                                        End If
                                    Next
                                ElseIf ModelPropList.Count = 1 Then
                                    propdisptext = "'" & ModelPropList(0) & "'"
                                End If
                                MsgBox(GetResmanagerObject.GetString("ThereAreMoreThanOnePropertiesLinkedToFollowingAttributeTag") & " " & propdisptext & "." &
                                       Environment.NewLine & Environment.NewLine &
                                       GetResmanagerObject.GetString("HydrawDoesntSupportDirectlyModifyingDisplayAttributesThatAreAssociatedWithMultipleProperties"))
                            End If
                        End If
                    End If
                    ' All display-text changes made in this call are committed together. Any
                    ' exception aborts them all. Changes already written to OldCompData are
                    ' in-memory objects and are not undone by the abort.
                    tr.Commit()
                Catch ex As System.Exception
                    tr.Abort()
                    Throw
                End Try
            End Using
        End Using

    End Sub
    ''' <summary>
    ''' Rewrites every solenoid-function attribute of the symbol as a multi-line MText attribute.
    ''' Its text is also stored as extended data under an application named after the attribute tag.
    ''' The whole change runs in one transaction on activedoc's database.
    ''' </summary>
    Public Sub UpdateAllSolenoidValueforEttaEdit(ByVal oEntityId As ObjectId, ByVal activedoc As Document)
        Dim st As String = String.Empty
        Dim strFunctionText As String = String.Empty
        Using oTransaction As Transaction = activedoc.Database.TransactionManager.StartTransaction
            Try
                Dim SymbolBlockRef As BlockReference = oTransaction.GetObject(oEntityId, OpenMode.ForRead)
                Dim SymbolAttRefIds As AttributeCollection = SymbolBlockRef.AttributeCollection
                For Each idnew In SymbolAttRefIds
                    Dim SymbolAttRefId As ObjectId = CType(idnew, ObjectId)
                    Dim TCUAttribRef As AttributeReference = oTransaction.GetObject(SymbolAttRefId, OpenMode.ForRead)
                    ' The tag test ignores case and needs both words anywhere in the tag, for
                    ' example "SOLENOID_A_FUNCTION".
                    If TCUAttribRef.Tag.ToUpperInvariant.Contains("SOLENOID") And TCUAttribRef.Tag.ToUpperInvariant.Contains("FUNCTION") Then
                        Dim solenoidFuncValue As String = String.Empty
                        If TCUAttribRef.IsMTextAttribute Then
                            ' MText contents are split on CRLF, LF and the MText paragraph code
                            ' "\P", and empty pieces are dropped. The remaining lines are rejoined
                            ' with Environment.NewLine. Example: "A\P\PB" gives "A", "", "B" and
                            ' then "A" + NewLine + "B".
                            Dim mlist As String() = TCUAttribRef.MTextAttribute.Contents.Trim.Split(New String() {vbCrLf, vbLf, "\P"}, StringSplitOptions.None)
                            Dim newlist As String() = mlist.Where(Function(item) item IsNot Nothing AndAlso item <> "").ToArray
                            For i As Integer = 0 To newlist.Count - 1
                                If solenoidFuncValue = String.Empty Then
                                    solenoidFuncValue = newlist(i)
                                Else
                                    solenoidFuncValue = solenoidFuncValue & Environment.NewLine & newlist(i)
                                End If
                            Next
                            mlist = Nothing
                            newlist = Nothing
                        Else
                            solenoidFuncValue = TCUAttribRef.TextString.Trim
                        End If
                        ' The attribute was opened for read, so it must be upgraded before its
                        ' text, MText flag, justification and extended data can be changed.
                        TCUAttribRef.UpgradeOpen()
                        TCUAttribRef.TextString = solenoidFuncValue
                        TCUAttribRef.IsMTextAttribute = True
                        ' SetDatabaseDefaults resets properties such as layer and color to the
                        ' database's current defaults. Justification is then forced to
                        ' middle-left.
                        TCUAttribRef.SetDatabaseDefaults(activedoc.Database)
                        TCUAttribRef.Justify = AttachmentPoint.MiddleLeft
                        ' The extended data holds group 1001, the application name (here the tag),
                        ' followed by group 1000, the reformatted text. The application must be
                        ' registered before XData is assigned, which is why RegisterXDataApp is
                        ' called first.
                        Dim attribData As New ResultBuffer
                        attribData.Add(New TypedValue(1001, TCUAttribRef.Tag))
                        attribData.Add(New TypedValue(1000, solenoidFuncValue))
                        RegisterXDataApp(TCUAttribRef.Tag, activedoc)
                        TCUAttribRef.XData = attribData
                        TCUAttribRef.DowngradeOpen()
                    End If
                Next
                ' All rewritten attributes are committed together. Any failure, including one in a
                ' single attribute, aborts every change made in this call.
                oTransaction.Commit()
            Catch ex As System.Exception
                oTransaction.Abort()
            End Try
        End Using
    End Sub
    ''' <summary>
    ''' Adds a RegAppTableRecord named AppName if the table lacks one. The work runs in a
    ''' transaction started while the caller's transaction is still open, so the record becomes
    ''' final only when the outer transaction commits.
    ''' </summary>
    Private Sub RegisterXDataApp(ByVal AppName As String, ByVal activedoc As Document)
        Using oTransaction As Transaction = activedoc.TransactionManager.StartTransaction
            Try
                ' The table is opened for write through the current top transaction. Checking Has
                ' first means a name that is already registered is left alone rather than added
                ' twice.
                Dim RegAppTbl As RegAppTable = activedoc.Database.RegAppTableId.GetObject(OpenMode.ForWrite)
                If Not RegAppTbl.Has(AppName) Then
                    Dim RegAppTblRec As New RegAppTableRecord
                    RegAppTblRec.Name = AppName
                    RegAppTbl.Add(RegAppTblRec)
                    ' Handing the new record to the transaction makes it part of the transaction,
                    ' so an abort removes it again.
                    oTransaction.AddNewlyCreatedDBObject(RegAppTblRec, True)
                End If
                oTransaction.Commit()
            Catch ex As System.Exception
                oTransaction.Abort()
            End Try
        End Using
    End Sub
#End Region

End Class

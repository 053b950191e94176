Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports System.Text.RegularExpressions
Imports Autodesk.AutoCAD.ApplicationServices


Partial Public Class EditSolenoidInfo
    Inherits Form

#Region "atributes"

#End Region

    ''' <summary>
    ''' Writes text, height, tag, alignment and XData onto one attribute; the caller must have it
    ''' open for write. When updateTextString is False only the tag and display settings change, and
    ''' no XData is written.
    ''' </summary>
    Private Sub UpdateAttributeReference(ByRef attRef As AttributeReference, ByRef updateTextString As Boolean, Optional ByVal Tag As String = "", Optional ByVal TextString As String = "", Optional ByVal SolXDataToStore As String = "", Optional ByVal textAlignment As String = "", Optional ByVal textheight As Double = 0.0)

        If updateTextString Then
            attRef.TextString = TextString
        End If
        ' A Double used as a condition is True only when non-zero, so the default 0.0 leaves the
        ' current height as it is.
        If textheight Then
            attRef.Height = textheight
        End If
        attRef.Invisible = False
        If Tag <> "" Then
            attRef.Tag = Tag
        End If
        ' Any tag containing "function" becomes a multiline attribute, so newline-joined function
        ' names show on separate lines and MTextAttribute can be aligned below.
        If attRef.Tag.ToLowerInvariant.Contains("function") Then
            attRef.IsMTextAttribute = True
        End If
        ' Alignment text containing "top" picks a top attachment, else a bottom one; "left" picks
        ' the left side.
        attRef.Justify = AttachmentPoint.BaseLeft
        If textAlignment <> "" Then
            Dim lclMText As MText = attRef.MTextAttribute
            If textAlignment.ToLowerInvariant.Contains("top") Then
                If textAlignment.ToLowerInvariant.Contains("left") Then
                    lclMText.Attachment = AttachmentPoint.TopLeft
                Else
                    lclMText.Attachment = AttachmentPoint.TopRight
                End If
            Else
                If textAlignment.ToLowerInvariant.Contains("left") Then
                    lclMText.Attachment = AttachmentPoint.BottomLeft
                Else
                    lclMText.Attachment = AttachmentPoint.BottomRight
                End If
            End If
            attRef.MTextAttribute = lclMText

        End If
        ' These modes are set after Justify, so they are the values left on the attribute.
        attRef.HorizontalMode = TextHorizontalMode.TextMid
        attRef.VerticalMode = TextVerticalMode.TextVerticalMid

        '' update final, to be safe
        If attRef.IsMTextAttribute Then
            ' Refreshes the embedded MText from the attribute's current settings.
            attRef.UpdateMTextAttribute()
        End If
        '' update XData
        If updateTextString Then
            ' The XData application name is the tag as it stands after any rename, so a label
            ' renamed to "Solenoid2Function" carries its full text under that application name.
            ' The name is registered through AddXDataApp before the buffer is assigned, because
            ' XData can only use a registered application name.
            Dim xdataForItemID As New ResultBuffer
            xdataForItemID.Add(New TypedValue(DxfCode.ExtendedDataRegAppName, attRef.Tag))
            xdataForItemID.Add(New TypedValue(DxfCode.ExtendedDataAsciiString, SolXDataToStore))
            PublicMethods.AddXDataApp(Me.acDoc, attRef.Tag)
            attRef.XData = xdataForItemID
        End If
    End Sub

    ''' <summary>
    ''' Looks for an existing function label of one solenoid and, when found, renames older tags on
    ''' both the reference and the block definition to the "SolenoidNFunction" / "SolenoidNID"
    ''' scheme and writes the new text. It returns True when a label was updated, which tells
    ''' AddOrUpdateSolenoidFunction not to create one. It is called while that method's transaction
    ''' is open, so the transaction started here is nested inside it.
    ''' </summary>
    Private Function CheckForAllPossibeSolFunctionsAndRename(ByRef attColl As AttributeCollection, ByRef SolFuncTagToCheck As String, ByRef Index As Integer, ByRef UpdateValue As String, ByRef TextAlignment As String, ByRef ValueToStoreInXData As String, ByRef btrBlockDef As BlockTableRecord) As Boolean

        CheckForAllPossibeSolFunctionsAndRename = False

        ' Strips "function" so only the solenoid part of the tag remains; lower-casing first makes
        ' the strip work for any case of the incoming tag.
        SolFuncTagToCheck = SolFuncTagToCheck.ToLowerInvariant.Replace("function", "")

        Dim attDef As AttributeDefinition = Nothing
        Dim lcltextheight As Double = oHydSettings.DisplaySolenoidTextSize

        ' Worked example: "Solenoid2Function" becomes "solenoid2" above and "2" here; that number
        ' is matched against tags and against ID attribute text below.
        Dim SolNewID As String = SolFuncTagToCheck.ToLowerInvariant.Replace("solenoid", "")
        Dim solenoidFunctionRegExPattern As String = "^solenoid\d+function"
        Dim solenoidIDRegExPattern As String = "^solenoid\d+id"

        Using acDocLock As DocumentLock = acDoc.LockDocument()
            Using acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction()
                Try

                    For Each attrRefID In attColl
                        Dim attRef As AttributeReference = acTrans.GetObject(attrRefID, OpenMode.ForRead)

                        ' First case: a tag such as "SOLENOID2FUNCTION". Its definition is renamed
                        ' to the index-based tag only when the tag does not already fit
                        ' "solenoid<digits>function".
                        If attRef.Tag.ToUpperInvariant.Equals("SOLENOID" & SolNewID.ToUpperInvariant & "FUNCTION") Then
                            attRef.UpgradeOpen()
                            For Each attDefId As ObjectId In btrBlockDef
                                Dim dbobj As DBObject = acTrans.GetObject(attDefId, OpenMode.ForWrite)
                                If TypeOf dbobj Is AttributeDefinition Then
                                    attDef = dbobj
                                    If attDef.Tag.ToUpperInvariant = attRef.Tag.ToUpperInvariant And Not Regex.IsMatch(attRef.Tag.ToLowerInvariant, solenoidFunctionRegExPattern) Then
                                        attDef.Tag = "Solenoid" & Index.ToString & "Function"
                                        attDef.Prompt = "Solenoid" & Index.ToString & "Function"
                                    End If
                                End If
                            Next
                            '' if tag is SolenoidxFunction, update it to solenoid1Function or solenoid2Function
                            '' if tag is Solenoid1Function or Solenoid2Function or any other ending with number, update just the value
                            '' update value should be updated in DGV
                            If Not Regex.IsMatch(attRef.Tag.ToLowerInvariant, solenoidFunctionRegExPattern) Then
                                UpdateAttributeReference(attRef, True, "Solenoid" & Index.ToString & "Function", UpdateValue, ValueToStoreInXData, TextAlignment, lcltextheight)
                            Else
                                UpdateAttributeReference(attRef, True, "", UpdateValue, ValueToStoreInXData, TextAlignment, lcltextheight)
                            End If
                            CheckForAllPossibeSolFunctionsAndRename = True
                            attRef.DowngradeOpen()
                            Exit For
                        ElseIf attRef.Tag.ToUpperInvariant.Equals("SOLENOIDS" & SolNewID.ToUpperInvariant & "FUNCTION") Then
                            attRef.UpgradeOpen()
                            For Each attDefId As ObjectId In btrBlockDef
                                Dim dbobj As DBObject = acTrans.GetObject(attDefId, OpenMode.ForWrite)
                                If TypeOf dbobj Is AttributeDefinition Then
                                    attDef = dbobj
                                    If attDef.Tag.ToUpperInvariant = attRef.Tag.ToUpperInvariant And Not Regex.IsMatch(attRef.Tag.ToLowerInvariant, solenoidFunctionRegExPattern) Then
                                        attDef.Tag = "Solenoid" & Index.ToString & "Function"
                                        attDef.Prompt = "Solenoid" & Index.ToString & "Function"
                                    End If
                                End If
                            Next
                            '' if tag is SolenoidxFunction, update it to solenoid1Function or solenoid2Function
                            '' if tag is Solenoid1Function or Solenoid2Function or any other ending with number, update just the value
                            '' update value should be updated in DGV
                            If Not Regex.IsMatch(attRef.Tag.ToLowerInvariant, solenoidFunctionRegExPattern) Then
                                UpdateAttributeReference(attRef, True, "Solenoid" & Index.ToString & "Function", UpdateValue, ValueToStoreInXData, TextAlignment, lcltextheight)
                            Else
                                UpdateAttributeReference(attRef, True, "", UpdateValue, ValueToStoreInXData, TextAlignment, lcltextheight)
                            End If
                            CheckForAllPossibeSolFunctionsAndRename = True
                            attRef.DowngradeOpen()
                            Exit For
                        ElseIf attRef.Tag.ToUpperInvariant.Equals("SOLENOIDS" & Index.ToString.ToUpperInvariant & "FUNCTION") Then
                            attRef.UpgradeOpen()
                            '' depricated, cause by older bug
                            '' if tag is SolenoidxFunction, update it to solenoid1Function or solenoid2Function
                            '' if tag is Solenoid1Function or Solenoid2Function or any other ending with number, update just the value
                            '' update value should be updated in DGV
                            UpdateAttributeReference(attRef, True, "Solenoid" & Index.ToString & "Function", UpdateValue, ValueToStoreInXData, TextAlignment, lcltextheight)
                            CheckForAllPossibeSolFunctionsAndRename = True
                            attRef.DowngradeOpen()
                            Exit For
                        ElseIf attRef.TextString.ToUpperInvariant = SolNewID.ToUpperInvariant And attRef.Tag.ToUpperInvariant.Contains("SOLENOID") And Not attRef.Tag.ToUpperInvariant.Contains("FUNCTION") Then
                            ' Removing "ID" also removes the "ID" inside "SOLENOID", which is why
                            ' "SOLENO" is stripped next: "SOLENOID1ID" becomes "SOLENO1" and then
                            ' "1".
                            Dim atrNum As String = attRef.Tag.ToUpperInvariant
                            atrNum = atrNum.Replace("ID", "")
                            atrNum = atrNum.Replace("SOLENO", "")

                            Dim SolenoidFunctionAttrTagToCheck As String = "Solenoid" & atrNum & "Function"

                            ''check for all possible solenoid function and ID and rename
                            For Each attrRefID2 In attColl
                                ' Opened for write here because its tag and text may be changed
                                ' directly below.
                                Dim attRef2 As AttributeReference = acTrans.GetObject(attrRefID2, OpenMode.ForWrite)
                                If attRef2.Tag.ToUpperInvariant.Equals(SolenoidFunctionAttrTagToCheck.ToUpperInvariant) Then
                                    For Each attDefId As ObjectId In btrBlockDef
                                        Dim dbobj As DBObject = acTrans.GetObject(attDefId, OpenMode.ForWrite)
                                        If TypeOf dbobj Is AttributeDefinition Then
                                            attDef = dbobj
                                            ' One pass over the definitions renames both the ID
                                            ' definition and the function definition, each only
                                            ' when its reference tag does not yet fit the numbered
                                            ' pattern.
                                            If attDef.Tag.ToUpperInvariant = attRef.Tag.ToUpperInvariant And Not Regex.IsMatch(attRef.Tag.ToLowerInvariant, solenoidIDRegExPattern) Then
                                                attDef.Tag = "Solenoid" & Index.ToString & "ID"
                                                attDef.Prompt = "Solenoid" & Index.ToString & "ID"
                                            ElseIf attRef2.Tag.ToUpperInvariant = attDef.Tag.ToUpperInvariant And Not Regex.IsMatch(attRef2.Tag.ToLowerInvariant, solenoidFunctionRegExPattern) Then
                                                attDef.Tag = "Solenoid" & Index.ToString & "Function"
                                                attDef.Prompt = "Solenoid" & Index.ToString & "Function"
                                            End If
                                        End If
                                    Next

                                    ''rename SolenoidID (12A/12B will be replaced with soleniodxx--- DGV will be updated with update from attDef.Tag)
                                    If Not Regex.IsMatch(attRef.Tag.ToLowerInvariant, solenoidIDRegExPattern) Then
                                        ' The ID reference was opened for read in the outer loop,
                                        ' so it is upgraded for the rename and downgraded
                                        ' afterwards; False means its displayed text is kept.
                                        attRef.UpgradeOpen()
                                        UpdateAttributeReference(attRef, False, "Solenoid" & Index.ToString & "ID")
                                        attRef.DowngradeOpen()
                                    End If

                                    ''update function value 
                                    If Not Regex.IsMatch(attRef2.Tag.ToLowerInvariant, solenoidFunctionRegExPattern) Then
                                        '' if tag is SolenoidxFunction, update it to solenoid1Function or solenoid2Function
                                        '' if tag is Solenoid1Function or Solenoid2Function or any other ending with number, update just the value
                                        '' update value should be updated in DGV
                                        UpdateAttributeReference(attRef2, True, "Solenoid" & Index.ToString & "Function", UpdateValue, ValueToStoreInXData, TextAlignment, lcltextheight)
                                    Else
                                        ' The tag is omitted, so the empty default keeps the
                                        ' current tag and only text, alignment, height and XData
                                        ' change.
                                        UpdateAttributeReference(attRef2, True, , UpdateValue, ValueToStoreInXData, TextAlignment, lcltextheight)
                                    End If

                                    CheckForAllPossibeSolFunctionsAndRename = True
                                    ' Stops the inner search at the first function attribute
                                    ' matched; the check below then stops the outer loop too.
                                    Exit For
                                End If
                            Next

                            If CheckForAllPossibeSolFunctionsAndRename Then
                                Exit For
                            End If
                        End If

                    Next

                    ' Commits all renames and text changes; an AutoCAD runtime exception skips the
                    ' commit and aborts instead.
                    acTrans.Commit()

                Catch ex As Autodesk.AutoCAD.Runtime.Exception
                    acTrans.Abort()
                End Try
            End Using
        End Using

        Return CheckForAllPossibeSolFunctionsAndRename
    End Function

    ''' <summary>
    ''' Writes one solenoid's function text onto its valve symbol: it builds the text from
    ''' SolDictionary, updates an existing label through CheckForAllPossibeSolFunctionsAndRename,
    ''' and otherwise adds a new attribute definition and reference near the solenoid's ID label.
    ''' SolIndex is zero-based; tags use SolIndex + 1.
    ''' </summary>
    Private Sub AddOrUpdateSolenoidFunction(ByVal SolIndex As Integer, ByVal TextFromDGVTag As String, ByVal SolID As String)
        If TextFromDGVTag Is Nothing Then TextFromDGVTag = String.Empty
        Dim SolNewFunction As String = ""
        Dim lcltextheight As Double = Me.oHydSettings.DisplaySolenoidTextSize
        ' The drop below the symbol is 2.5 text heights; with a height of 2.5 it is 3.75 + 2.5 =
        ' 6.25.
        Dim offsetDistance As Double = ((lcltextheight * (1.5)) + lcltextheight)

        Dim solenoidIDRegExPattern As String = "^solenoid\d+id"

        SolNewFunction = "Solenoid" & (SolIndex + 1).ToString & "Function"
        Dim SolNewID As String = "Solenoid" & (SolIndex + 1).ToString & "ID"

        Dim OrgKey As String
        ' When the grid tag already fits "solenoid<digits>id", its number is used; for
        ' "Solenoid3ID" that gives "Solenoid3Function" and "Solenoid3ID". Otherwise the one-based
        ' index is used. OrgKey always follows SolID, for example "12A" gives "Solenoid12AID".
        If Not Regex.IsMatch(TextFromDGVTag.ToLowerInvariant, solenoidIDRegExPattern) Then
            SolNewFunction = "Solenoid" & (SolIndex + 1).ToString & "Function"
            SolNewID = "Solenoid" & (SolIndex + 1).ToString & "ID"
            OrgKey = "Solenoid" & SolID & "ID"
        Else
            Dim SolenoidValueFromTagName As String = TextFromDGVTag.ToLowerInvariant.Replace("solenoid", "")
            SolenoidValueFromTagName = SolenoidValueFromTagName.Replace("id", "")
            SolNewFunction = "Solenoid" & SolenoidValueFromTagName & "Function"
            SolNewID = "Solenoid" & SolenoidValueFromTagName & "ID"
            OrgKey = "Solenoid" & SolID & "ID"
        End If

        ''get location (bottom right) of attribute and Replace X and Y for text location for new solenoid attribues

        Dim lclCollection As New Collection

        ' A missing key makes the dictionary indexer throw, so each Catch tries the next key:
        ' first the ID key, then "Solenoid" plus the row number, then internalNumber with and
        ' without "ID". If no key is tried successfully, the collection stays empty and both texts
        ' below stay empty.
        Try
            '' if some user have delete the id, then try to find value from the name key
            lclCollection = SolDictionary(SolNewID)
        Catch
            Try
                ''else try with name
                lclCollection = SolDictionary("Solenoid" & (DGVSolenoidName.Rows(SolIndex).Index + 1).ToString)
            Catch
                ''try NOT optimal without input

                If internalNumber <> 0 Then
                    Try
                        lclCollection = SolDictionary("Solenoid" & internalNumber.ToString)
                    Catch
                        Try
                            lclCollection = SolDictionary("Solenoid" & internalNumber.ToString & "ID")
                        Catch
                        End Try
                    End Try

                End If

            End Try

        End Try

        Dim SolCoordX As Double, SolCoordY As Double
        ' TextFromDGVTag is read as an alignment; the check there is case-sensitive and matches
        ' only upper-case words, and a coordinate keeps zero when no word matches.
        GetTextLocationForSol(TextFromDGVTag, SolCoordX, SolCoordY)
        SolCoordY -= offsetDistance

        Dim counter As Integer = 1
        Dim FoundShowValue As Boolean = False

        Dim solTextValue As String = String.Empty
        Dim solTextUpdatedValue As String = String.Empty

        ' Builds two texts from the one-based collection: every name joined by newlines, kept in
        ' XData, and only names with show = True, shown on the label. With names "Open" (shown)
        ' and "Close" (hidden) they are "Open" + newline + "Close" and "Open".
        For i As Integer = 1 To lclCollection.Count
            '' this value should be used in the attribute reference locaiton

            If solTextValue = String.Empty Then
                solTextValue = lclCollection(i).name
            Else
                solTextValue &= System.Environment.NewLine & lclCollection(i).name
            End If

            If lclCollection(i).show = True Then
                If solTextUpdatedValue = String.Empty Then
                    solTextUpdatedValue = lclCollection(i).name
                Else
                    solTextUpdatedValue &= System.Environment.NewLine & lclCollection(i).name
                End If
            End If
        Next

        Using acDocLock As DocumentLock = acDoc.LockDocument()
            Using acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction()
                Try

                    ' Opened for write because a new attribute may be appended to it; the
                    ' definition is opened for write because a new attribute definition may be
                    ' added.
                    Dim blkRef As BlockReference = acTrans.GetObject(visSymbolShape.ObjectId, OpenMode.ForWrite)

                    Dim btrBlockDef As BlockTableRecord = acTrans.GetObject(blkRef.BlockTableRecord, OpenMode.ForWrite)
                    Dim BlkLocation As New Point3d
                    Dim attDef As AttributeDefinition = Nothing

                    Dim AttRefColl As AttributeCollection = blkRef.AttributeCollection

                    ' The grid tag is passed as the alignment text; the shown text is written to
                    ' the label and the full text to XData.
                    FoundShowValue = CheckForAllPossibeSolFunctionsAndRename(AttRefColl, SolNewFunction, SolIndex + 1, solTextUpdatedValue, TextFromDGVTag, solTextValue, btrBlockDef)

                    ' A new label is created only when no existing one was updated and at least
                    ' one of the texts is not blank, so an empty selection adds nothing.
                    If FoundShowValue = False And (solTextUpdatedValue.Trim() <> String.Empty Or solTextValue.Trim <> String.Empty) Then

                        '' add new solenoid function
                        For Each attRefID In AttRefColl

                            ' Finds the solenoid's ID label to place the new text from; the first
                            ' matching tag wins, and without a match the extent-based point from
                            ' above is kept.
                            Dim attRef As AttributeReference = acTrans.GetObject(attRefID, OpenMode.ForWrite)

                            '' Solenoid1A, Solenoid1B, Solenoid 
                            If attRef.Tag.ToUpperInvariant.Equals(strItemIDTag.ToUpperInvariant) Then
                            ElseIf attRef.Tag.ToUpperInvariant = "SOLENOID" & (SolIndex + 1).ToString & "ID" Then
                                GetSolenoidFunctionLocation(attRef, SolCoordX, SolCoordY)
                                Exit For
                            ElseIf attRef.Tag.ToUpperInvariant = "SOLENOIDS" & (SolIndex + 1).ToString & "ID" Then
                                GetSolenoidFunctionLocation(attRef, SolCoordX, SolCoordY)
                                Exit For
                            ElseIf attRef.Tag.ToUpperInvariant = OrgKey.ToUpperInvariant Then
                                GetSolenoidFunctionLocation(attRef, SolCoordX, SolCoordY)
                                Exit For
                            ElseIf SolIndex = 0 And attRef.Tag.ToUpperInvariant = "Solenoid a".ToUpperInvariant Then
                                GetSolenoidFunctionLocation(attRef, SolCoordX, SolCoordY)
                                Exit For
                            ElseIf SolIndex = 1 And attRef.Tag.ToUpperInvariant = "Solenoid b".ToUpperInvariant Then
                                GetSolenoidFunctionLocation(attRef, SolCoordX, SolCoordY)
                                Exit For
                            End If
                        Next

                        ' The label position is in drawing coordinates; the definition position is
                        ' that point minus the block insertion point.
                        Dim SolenoidFuncTextLocation As New Point3d(SolCoordX, SolCoordY, 0)
                        Dim SolenoidFunctionAttDefLocation As New Point3d(SolenoidFuncTextLocation.X - blkRef.Position.X, SolenoidFuncTextLocation.Y - blkRef.Position.Y, 0)

                        ''Create a new Attribute Definition for the first Attribute textSolenoidFunction  ------------------

                        If Not Me.AtrbDefinitionExist(attDef, "Solenoid" & (SolIndex + 1).ToString, btrBlockDef, acTrans) Then


                            attDef = New AttributeDefinition()
                            attDef.Tag = "Solenoid" & (SolIndex + 1).ToString & "Function"
                            attDef.Prompt = "Solenoid" & (SolIndex + 1).ToString & "Function"
                            attDef.Visible = True

                            attDef.Position = SolenoidFunctionAttDefLocation
                            ' Divided by the block's X scale so that, after the block transform,
                            ' the text appears at the set height: 2.5 on a block scaled 0.5 gives
                            ' 5.0 in block units.
                            attDef.Height = lcltextheight / blkRef.ScaleFactors.X
                            ' Preset definitions take their default value without prompting when
                            ' the block is inserted.
                            attDef.Preset = True
                            attDef.LockPositionInBlock = False
                            attDef.Justify = AttachmentPoint.BaseLeft

                            Dim LayerID_Att_Def As ObjectId = GetLayer(acDoc, acTrans, "ISO_TEX_DES")
                            attDef.LayerId = LayerID_Att_Def

                            btrBlockDef.AppendEntity(attDef)
                            acTrans.AddNewlyCreatedDBObject(attDef, True)

                        End If

                        ''Create a new Attribute Reference for the first Attribute ----------------------------
                        Dim attRef1 As New AttributeReference

                        ' Copies the definition's properties through the block transform; text,
                        ' height, position and tag are then overwritten with the values for this
                        ' label.
                        attRef1.SetAttributeFromBlock(attDef, blkRef.BlockTransform)
                        attRef1.TextString = solTextUpdatedValue
                        attRef1.Height = lcltextheight

                        attRef1.Visible = True
                        attRef1.LockPositionInBlock = False
                        attRef1.Position = SolenoidFuncTextLocation

                        attRef1.Tag = "Solenoid" & (SolIndex + 1).ToString & "Function"
                        attRef1.Justify = AttachmentPoint.BaseLeft

                        attRef1.SetDatabaseDefaults(Me.acDoc.Database)
                        Dim LayerID_Att_Ref As ObjectId = GetLayer(acDoc, acTrans, "ISO_TEX_DES")
                        attRef1.LayerId = LayerID_Att_Ref

                        ' Matches the block's rotation so the label turns with the symbol.
                        attRef1.Rotation = blkRef.Rotation
                        '' update final
                        ' Multiline, so the newline-joined names display on separate lines.
                        attRef1.IsMTextAttribute = True
                        attRef1.UpdateMTextAttribute()

                        ' Same XData layout as in UpdateAttributeReference: the tag as application
                        ' name and the full text; the name is registered before the buffer is
                        ' assigned.
                        Dim xdataForItemID As New ResultBuffer
                        xdataForItemID.Add(New TypedValue(CInt(DxfCode.ExtendedDataRegAppName), attRef1.Tag))
                        xdataForItemID.Add(New TypedValue(CInt(DxfCode.ExtendedDataAsciiString), solTextValue))
                        PublicMethods.AddXDataApp(Me.acDoc, xdataForItemID.AsArray()(0).Value)
                        attRef1.XData = xdataForItemID

                        ' The reference is appended to the block reference before it is added to
                        ' the transaction, which then owns it until commit or abort.
                        blkRef.AttributeCollection.AppendAttribute(attRef1)

                        acTrans.AddNewlyCreatedDBObject(attRef1, True)
                    End If

                    ' Commits the new or updated label; an AutoCAD runtime exception skips the
                    ' commit and aborts every change made in this method.
                    acTrans.Commit()

                Catch ex As Autodesk.AutoCAD.Runtime.Exception
                    acTrans.Abort()
                End Try
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Picks a corner of the symbol's extents from words in the alignment text: LEFT/RIGHT set X to
    ''' the minimum or maximum, TOP/BOTTOM set Y. Any coordinate with no matching word keeps the
    ''' value the caller passed in.
    ''' </summary>
    Private Sub GetTextLocationForSol(ByVal TextAlignmentPosition As String, ByRef xpt As Double, ByRef ypt As Double)
        Dim blkRef As BlockReference = CType(Me.visSymbolShape, BlockReference)
        '' update according to text alignment position
        Dim MaxPointX As Double, MinPointX As Double, MaxPointY As Double, MinPointY As Double
        ' Best-fit extents are tried first; when AutoCAD throws, the plain geometric extents of
        ' the symbol are used instead.
        Try
            MaxPointX = blkRef.GeometryExtentsBestFit().MaxPoint.X
            MinPointX = blkRef.GeometryExtentsBestFit().MinPoint.X
            MaxPointY = blkRef.GeometryExtentsBestFit().MaxPoint.Y
            MinPointY = blkRef.GeometryExtentsBestFit().MinPoint.Y

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            MaxPointX = Me.visSymbolShape.GeometricExtents.MaxPoint.X
            MinPointX = Me.visSymbolShape.GeometricExtents.MinPoint.X
            MaxPointY = Me.visSymbolShape.GeometricExtents.MaxPoint.Y
            MinPointY = Me.visSymbolShape.GeometricExtents.MinPoint.Y
        End Try
        ''check
        If TextAlignmentPosition.Contains("LEFT") Then
            xpt = MinPointX
        ElseIf TextAlignmentPosition.Contains("RIGHT") Then
            xpt = MaxPointX
        End If

        If TextAlignmentPosition.Contains("TOP") Then
            ypt = MaxPointY
        ElseIf TextAlignmentPosition.Contains("BOTTOM") Then
            ypt = MinPointY
        End If
    End Sub

    ''' <summary>
    ''' Places a new function label directly above the solenoid's ID label, raised by the symbol's
    ''' full height. With the ID at Y 100 and extents from 90 to 110, Y becomes 120 and X stays at
    ''' the ID's X.
    ''' </summary>
    Private Sub GetSolenoidFunctionLocation(ByVal SolenoidIDAttRef As AttributeReference, ByRef xpt As Double, ByRef ypt As Double)

        Dim blkRef As BlockReference = CType(Me.visSymbolShape, BlockReference)
        Dim MaxPointX As Double = blkRef.GeometryExtentsBestFit().MaxPoint.X
        Dim MinPointX As Double = blkRef.GeometryExtentsBestFit().MinPoint.X
        Dim MaxPointY As Double = blkRef.GeometryExtentsBestFit().MaxPoint.Y
        Dim MinPointY As Double = blkRef.GeometryExtentsBestFit().MinPoint.Y

        ypt = SolenoidIDAttRef.Position.Y + (MaxPointY - MinPointY)
        xpt = SolenoidIDAttRef.Position.X

    End Sub

End Class

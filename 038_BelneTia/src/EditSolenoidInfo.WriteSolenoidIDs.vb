Imports Autodesk.AutoCAD.GraphicsInterface
Imports System.Runtime.InteropServices

Imports AcApp = Autodesk.AutoCAD.ApplicationServices.Core.Application
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.EditorInput

Imports System.Text.RegularExpressions
Imports BelneTia.PublicMethods
Imports HyDrawCAD2024_Utility

Partial Public Class EditSolenoidInfo
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Writes one solenoid ID attribute on a symbol nested in a sub-system. If the attribute handle
    ''' matches oHandle, it updates that attribute in place. Otherwise it appends a new attribute
    ''' named Solenoid{solIndex+1}ID, with SOLENOID XData holding both solenoid names and the show
    ''' flag. Solenoidtext is not read.
    ''' </summary>
    Private Function AddOrUpdateSolenoidIDForSubSystem(Solenoidtext As String, oHandle As String, Propvalue As String, show As Boolean, TextAlignmentPosition As String, SolUSName As String, SolEUName As String, chEntity As Entity, solIndex As Integer)

        Dim LeaderEntity As Entity = Nothing

        If TextAlignmentPosition Is Nothing Then TextAlignmentPosition = String.Empty
        ' The base height is rescaled by the X scale of the enclosing sub-system reference. A
        ' scale below 1 divides and any other value multiplies, so 2.5 gives 5 at scale 0.5 and
        ' also 5 at scale 2.
        Dim newtextsize As Double = oHydSettings.DisplaySolenoidTextSize
        Using actrans As Transaction = acDoc.Database.TransactionManager.StartTransaction
            Try
                ' chEntity's owner is the block definition of the sub-system that contains the
                ' symbol. Its references are the inserts of that sub-system.
                Dim blkRecord As BlockTableRecord = DirectCast(actrans.GetObject(chEntity.OwnerId, OpenMode.ForRead), BlockTableRecord)
                Dim blkIDs As ObjectIdCollection = blkRecord.GetBlockReferenceIds(True, False)
                ' Only the first direct reference is used for scaling, so the owning definition
                ' must have at least one reference. With several inserts at different scales, the
                ' result depends on which one comes first.
                Dim bref As BlockReference = DirectCast(actrans.GetObject(blkIDs(0), OpenMode.ForRead), BlockReference)
                Dim XCumulativeScale As Double = bref.ScaleFactors.X
                If XCumulativeScale < 1 Then
                    newtextsize = newtextsize / XCumulativeScale
                Else
                    newtextsize = newtextsize * XCumulativeScale
                End If

                ' One line space is 2.5 text heights. With a height of 2.5, that gives 6.25.
                Dim atrbLineSpace As Double = ((newtextsize * 1.5) + newtextsize)

                ' An AutoCAD exception raised in here is swallowed, and the outer transaction
                ' still commits below. Any changes already made before the failure are therefore
                ' kept.
                Try

                    Dim xInsertText As Double
                    Dim yInsertText As Double

                    ' Half a line space is taken off the y coordinate returned here. For a height
                    ' of 2.5, the new attribute sits 3.125 lower than the alignment point.
                    GetTextLocationForSol(TextAlignmentPosition, xInsertText, yInsertText)
                    yInsertText = yInsertText - (atrbLineSpace / 2)

                    Dim bExistingSolenoidFound As Boolean = False
                    ' The document stays locked for the whole time the block reference, its
                    ' definition and its attributes are open for write.
                    Using acDoc.LockDocument(DocumentLockMode.ExclusiveWrite, Nothing, Nothing, False)

                        Dim currentBlkRef As BlockReference = DirectCast(actrans.GetObject(chEntity.ObjectId, OpenMode.ForWrite), BlockReference)
                        Dim currentBlkRecord As BlockTableRecord = DirectCast(actrans.GetObject(currentBlkRef.BlockTableRecord, OpenMode.ForWrite), BlockTableRecord)

                        Dim ptItemIDAtrb As Point3d = Nothing
                        Dim itemidAttributeDefinitionObject As AttributeDefinition = Nothing
                        Dim attrctn As AttributeCollection = currentBlkRef.AttributeCollection
                        Dim bIdFound As Boolean = False
                        ' The scan stops at the first attribute whose handle matches oHandle.
                        ' ITEM# positions met before that point are recorded, but nothing later
                        ' reads them.
                        For Each objID As ObjectId In attrctn
                            Dim attRef = DirectCast(actrans.GetObject(objID, OpenMode.ForWrite), AttributeReference)

                            ' A handle match means the ID attribute already exists. Its text,
                            ' height and visibility are overwritten, and the existing tag is kept.
                            If attRef.ObjectId.Handle.Value = oHandle Then
                                attRef.TextString = Propvalue
                                attRef.Height = newtextsize

                                attRef.Invisible = Not show
                                bIdFound = True
                                Exit For
                            End If

                            ' The ITEM# tag is compared case-insensitively, so tags in any letter
                            ' case match.
                            If attRef.Tag.ToUpperInvariant = strItemIDTag.ToUpperInvariant Then
                                ptItemIDAtrb = attRef.Position
                            End If
                        Next

                        ' No attribute matched oHandle, so a new ID attribute is created. Each
                        ' call with an unknown handle adds another one.
                        If bIdFound = False Then
                            ' The block definition is searched for the ITEM# definition. A new
                            ' Solenoid{n}ID definition is added only when none exists. When ITEM#
                            ' does exist, that found definition is the template for the new
                            ' reference.
                            If AtrbDefinitionExist(itemidAttributeDefinitionObject, strItemIDTag, currentBlkRecord, actrans) = False Then
                                itemidAttributeDefinitionObject = New AttributeDefinition
                                ' solIndex is zero-based, so index 0 produces the tag Solenoid1ID.
                                itemidAttributeDefinitionObject.Tag = "Solenoid" & solIndex + 1 & "ID"
                                itemidAttributeDefinitionObject.Visible = True
                                itemidAttributeDefinitionObject.TextString = Propvalue
                                itemidAttributeDefinitionObject.Position = New Point3d(1, 1, 0)
                                ' The definition height is stored in block units. At a block X
                                ' scale of 2, a world height of 5 is stored as 2.5.
                                itemidAttributeDefinitionObject.Height = newtextsize / currentBlkRef.ScaleFactors.X
                                itemidAttributeDefinitionObject.Preset = True
                                itemidAttributeDefinitionObject.Justify = AttachmentPoint.BaseLeft
                                currentBlkRecord.AppendEntity(itemidAttributeDefinitionObject)
                                actrans.AddNewlyCreatedDBObject(itemidAttributeDefinitionObject, True)
                            End If

                            '2. Create a reference
                            Dim newattr As New AttributeReference
                            ' The reference copies the definition's properties through the block
                            ' transform. The lines that follow then override text, height,
                            ' position, tag, layer and rotation.
                            newattr.SetAttributeFromBlock(itemidAttributeDefinitionObject, currentBlkRef.BlockTransform)

                            '3. Add the reference to the block
                            currentBlkRef.AttributeCollection.AppendAttribute(newattr)
                            ' These properties are set after the attribute is appended to the
                            ' block reference's attribute collection.
                            newattr.TextString = Propvalue
                            newattr.Height = newtextsize
                            newattr.Invisible = Not show
                            newattr.Justify = AttachmentPoint.BaseLeft
                            newattr.Position = New Point3d(xInsertText, yInsertText, 0)
                            newattr.Tag = "Solenoid" & solIndex + 1 & "ID"
                            Dim layerId As ObjectId = GetLayer(acDoc, actrans, "ISO_TEX_DES")

                            newattr.LayerId = layerId
                            newattr.Rotation = 0

                            ' In the XData, 1001 names the registered application SOLENOID, the
                            ' two 1000 entries hold the US and EU solenoid names, and 1071 stores
                            ' the show flag as an integer.
                            Dim rb As New ResultBuffer
                            rb.Add(New TypedValue(1001, "SOLENOID"))
                            rb.Add(New TypedValue(1000, SolUSName))
                            rb.Add(New TypedValue(1000, SolEUName))
                            rb.Add(New TypedValue(1071, Convert.ToInt32(show)))
                            AddXData(acDoc, newattr.ObjectId, rb)

                            ' The new reference is handed to the transaction only after the XData
                            ' call. It is committed together with the rest of the changes.
                            actrans.AddNewlyCreatedDBObject(newattr, True)
                        End If
                    End Using

                Catch ex As Autodesk.AutoCAD.Runtime.Exception
                End Try

                ' Commits everything written under this transaction, including the case where the
                ' inner block swallowed an exception.
                actrans.Commit()

            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                actrans.Abort()
            End Try
        End Using

        ' Always returns Nothing. LeaderEntity is never assigned.
        Return LeaderEntity

    End Function

    ''' <summary>
    ''' Top-level counterpart of AddOrUpdateSolenoidIDForSubSystem. It works on visSymbolShape, and
    ''' its text height is not scaled. An existing attribute whose tag does not fit the
    ''' Solenoid{n}ID form is also renamed. Here the lock is taken before the transaction starts,
    ''' and a failure inside the transaction aborts all of its changes.
    ''' </summary>
    Private Function AddOrUpdateSolenoidID(Solenoidtext As String, oHandle As String, Propvalue As String, show As Boolean, TextAlignmentPosition As String, SolUSName As String, SolEUName As String, solIndex As Integer)

        Dim LeaderEntity As Entity = Nothing

        If TextAlignmentPosition Is Nothing Then TextAlignmentPosition = String.Empty
        ' The unscaled display height is used directly. Only the attribute definition is later
        ' divided by the block's own X scale.
        Dim newtextsize As Double = oHydSettings.DisplaySolenoidTextSize
        Dim atrbLineSpace As Double = ((newtextsize * 1.5) + newtextsize)
        Try

            Dim xInsertText As Double
            Dim yInsertText As Double

            ' The new attribute goes half a line space, 1.25 text heights, below the alignment
            ' point.
            GetTextLocationForSol(TextAlignmentPosition, xInsertText, yInsertText)
            yInsertText = yInsertText - (atrbLineSpace / 2)
            Dim bExistingSolenoidFound As Boolean = False

            ' The outer Try swallows AutoCAD exceptions raised outside the inner one, such as a
            ' failure to lock, so the caller never sees them.
            Using acDoc.LockDocument(DocumentLockMode.ExclusiveWrite, Nothing, Nothing, False)
                Using actrans As Transaction = acDoc.Database.TransactionManager.StartTransaction


                    Try
                        ' visSymbolShape is opened for write, so it must already refer to a block
                        ' reference in acDoc's database.
                        Dim currentBlkRef As BlockReference = DirectCast(actrans.GetObject(visSymbolShape.ObjectId, OpenMode.ForWrite), BlockReference)
                        Dim currentBlkRecord As BlockTableRecord = DirectCast(actrans.GetObject(currentBlkRef.BlockTableRecord, OpenMode.ForWrite), BlockTableRecord)

                        Dim ptItemIDAtrb As Point3d = Nothing
                        Dim itemidAttributeDefinitionObject As AttributeDefinition = Nothing
                        Dim attrctn As AttributeCollection = currentBlkRef.AttributeCollection
                        Dim bIdFound As Boolean = False
                        ' Attributes before the handle match are scanned for ITEM#. The loop stops
                        ' as soon as the matching ID attribute is updated.
                        For Each objID As ObjectId In attrctn
                            Dim attRef = DirectCast(actrans.GetObject(objID, OpenMode.ForWrite), AttributeReference)
                            If attRef.ObjectId.Handle.Value = oHandle Then
                                attRef.TextString = Propvalue
                                attRef.Height = newtextsize
                                ' A tag that matches solenoid followed by digits and id, checked
                                ' in lowercase, such as Solenoid3ID, is left alone. Any other tag
                                ' becomes Solenoid{solIndex+1}ID.
                                Dim pattern As String = "^solenoid\d+id"
                                Dim result As Boolean = Regex.IsMatch(attRef.Tag.ToLowerInvariant(), pattern)
                                If result = False Then attRef.Tag = "Solenoid" & (solIndex + 1).ToString & "ID"
                                attRef.Invisible = Not show
                                bIdFound = True
                                Exit For
                            End If

                            If attRef.Tag.ToUpperInvariant = strItemIDTag.ToUpperInvariant Then
                                ptItemIDAtrb = attRef.Position
                            End If
                        Next

                        ' A new ID attribute is added when no handle matched. Unlike the
                        ' sub-system variant, this one looks for a definition carrying the
                        ' solenoid tag itself.
                        If bIdFound = False Then
                            Dim newattr As AttributeReference
                            ' When a Solenoid{n}ID definition already exists in the block, it is
                            ' reused. Otherwise a preset, visible definition with the same tag and
                            ' prompt is appended on layer ISO_TEX_DES.
                            If AtrbDefinitionExist(itemidAttributeDefinitionObject, "Solenoid" & (solIndex + 1).ToString & "ID", currentBlkRecord, actrans) = False Then
                                itemidAttributeDefinitionObject = New AttributeDefinition
                                itemidAttributeDefinitionObject.Tag = "Solenoid" & (solIndex + 1).ToString & "ID"
                                itemidAttributeDefinitionObject.Visible = True
                                itemidAttributeDefinitionObject.Prompt = "Solenoid" & (solIndex + 1).ToString & "ID"
                                itemidAttributeDefinitionObject.TextString = Propvalue
                                itemidAttributeDefinitionObject.Position = New Point3d(1, 1, 0)
                                ' The height is divided by the block's X scale, so the definition
                                ' matches the world-size reference height at the block's scale.
                                itemidAttributeDefinitionObject.Height = newtextsize / currentBlkRef.ScaleFactors.X
                                itemidAttributeDefinitionObject.Preset = True
                                itemidAttributeDefinitionObject.Justify = AttachmentPoint.BaseLeft
                                Dim layerId As ObjectId = GetLayer(acDoc, actrans, "ISO_TEX_DES")
                                itemidAttributeDefinitionObject.LayerId = layerId
                                currentBlkRecord.AppendEntity(itemidAttributeDefinitionObject)
                                actrans.AddNewlyCreatedDBObject(itemidAttributeDefinitionObject, True)

                            End If

                            '2. Create a reference
                            newattr = New AttributeReference
                            ' Properties come from the definition through the block transform.
                            ' Text, height, position, tag and layer are then set explicitly, and
                            ' rotation is fixed at 0.
                            newattr.SetAttributeFromBlock(itemidAttributeDefinitionObject, currentBlkRef.BlockTransform)
                            newattr.TextString = Propvalue
                            newattr.Height = newtextsize
                            newattr.Invisible = Not show
                            newattr.Justify = AttachmentPoint.BaseLeft
                            newattr.Position = New Point3d(xInsertText, yInsertText, 0)
                            newattr.Tag = "Solenoid" & (solIndex + 1).ToString & "ID"
                            Dim layerId1 As ObjectId = GetLayer(acDoc, actrans, "ISO_TEX_DES")
                            newattr.LayerId = layerId1
                            newattr.Rotation = 0

                            '3. Add the reference to the block
                            currentBlkRef.AttributeCollection.AppendAttribute(newattr)
                            ' The commit that follows covers both the possible new definition and
                            ' the new reference.
                            actrans.AddNewlyCreatedDBObject(newattr, True)

                            ' The XData is the same SOLENOID record as in the sub-system variant,
                            ' and here it is attached after the attribute is appended to the
                            ' block reference.
                            Dim rb As New ResultBuffer
                            rb.Add(New TypedValue(1001, "SOLENOID"))
                            rb.Add(New TypedValue(1000, SolUSName))
                            rb.Add(New TypedValue(1000, SolEUName))
                            rb.Add(New TypedValue(1071, Convert.ToInt32(show)))
                            AddXData(acDoc, newattr.ObjectId, rb)
                        End If
                        actrans.Commit()

                    Catch ex As Autodesk.AutoCAD.Runtime.Exception
                        actrans.Abort()
                    End Try

                End Using
            End Using

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
        End Try

        ' Always returns Nothing, just as the sub-system variant does.
        Return LeaderEntity

    End Function

    ''' <summary>
    ''' Scans every entity in the block definition and returns True on the first attribute
    ''' definition whose tag equals TagName, ignoring case. That definition is handed back through
    ''' atrbDef.
    ''' </summary>
    Private Function AtrbDefinitionExist(ByRef atrbDef As AttributeDefinition, TagName As String, blkDef As BlockTableRecord, acTrans As Transaction) As Boolean

        For Each blkRec As ObjectId In blkDef
            Dim dbObj As DBObject = acTrans.GetObject(blkRec, OpenMode.ForRead)
            If TypeOf dbObj Is AttributeDefinition Then
                ' atrbDef is overwritten for every attribute definition seen, not only a matching
                ' one. The reset below is what makes a miss always return Nothing.
                atrbDef = dbObj

                If atrbDef.Tag.ToUpperInvariant = TagName.ToUpperInvariant Then
                    Return True

                End If

            End If
        Next
        ' On a miss, callers always receive Nothing and must create the definition themselves.
        atrbDef = Nothing
        Return False

    End Function



    ''' <summary>
    ''' Builds the solenoid function text for one grid row and writes it as a hidden multiline
    ''' attribute on a symbol nested in a sub-system. It finds the ID attribute whose text equals
    ''' SolID and derives the function tag from ITEM# and that solenoid's number. It then updates a
    ''' matching attribute or appends a new one, with XData holding every function name.
    ''' </summary>
    Private Sub AddOrUpdateSolenoidFunctionForSubSystem(SolIndex As Integer, TextAlignmentPosition As String, chEntity As Entity, SolID As String)

        If TextAlignmentPosition Is Nothing Then TextAlignmentPosition = String.Empty
        ' The function text uses the general DisplayTextSize, not the solenoid size, and is scaled
        ' the same way as in AddOrUpdateSolenoidIDForSubSystem.
        Dim newtextsize As Double = oHydSettings.DisplayTextSize
        Using actrans As Transaction = acDoc.Database.TransactionManager.StartTransaction
            Try
                ' The first reference of the sub-system's definition supplies the X scale. A
                ' definition with no references cannot be indexed.
                Dim blkRecord As BlockTableRecord = DirectCast(actrans.GetObject(chEntity.OwnerId, OpenMode.ForRead), BlockTableRecord)
                Dim blkIDs As ObjectIdCollection = blkRecord.GetBlockReferenceIds(True, False)
                Dim bref As BlockReference = DirectCast(actrans.GetObject(blkIDs(0), OpenMode.ForRead), BlockReference)
                Dim XCumulativeScale As Double = bref.ScaleFactors.X


                ' Dividing below 1 and multiplying otherwise both enlarge the text: 2.5 at scale
                ' 0.25 becomes 10, and at scale 4 it also becomes 10.
                If XCumulativeScale < 1 Then
                    newtextsize = newtextsize / XCumulativeScale
                Else
                    newtextsize = newtextsize * XCumulativeScale
                End If
                Dim atrbLineSpace As Double = ((newtextsize * 1.5) + newtextsize)


                Dim functionName As String = String.Empty

                ' The row's column 3 Tag is the dictionary key. A key missing from SolDictionary
                ' raises an exception that the AutoCAD-only Catch below does not handle.
                Dim col As Collection = SolDictionary(DGVSolenoidName.Rows(SolIndex).Cells(3).Tag)

                Dim xInsertText As Double
                Dim yInsertText As Double

                ' The insertion point comes from the alignment position, and the new attribute
                ' lands one line space below it. At height 2.5 and scale 1, that is 6.25 lower.
                GetTextLocationForSol(TextAlignmentPosition, xInsertText, yInsertText)
                yInsertText = yInsertText - atrbLineSpace
                Dim solenoidIndex = 1
                Dim bExistingSolenoidFound As Boolean = False
                ' Loop through Solenoids 
                Dim SolenoidFunctionTextLeft As String = String.Empty
                Dim SolenoidFunctionTextRight As String = String.Empty
                ' The Collection is 1-based. An empty collection leaves both texts empty.
                For i As Integer = 1 To col.Count

                    ' The left text joins every function name with line breaks. It is stored only
                    ' in XData.
                    If SolenoidFunctionTextLeft = String.Empty Then
                        SolenoidFunctionTextLeft = col(i).name
                    Else
                        SolenoidFunctionTextLeft &= Environment.NewLine & col(i).name
                    End If

                    ' The right text keeps only the items with show set. For items Extend (shown)
                    ' and Retract (hidden), the left text is "Extend" and "Retract" on two lines,
                    ' and the right text is "Extend" alone.
                    If col(i).show = True Then
                        If SolenoidFunctionTextRight = String.Empty Then
                            SolenoidFunctionTextRight = col(i).name
                        Else
                            SolenoidFunctionTextRight &= Environment.NewLine & col(i).name
                        End If
                    End If
                Next
                ' The transaction was started before this lock, so reads of the sub-system
                ' reference happen unlocked and writes happen locked.
                Using acDoc.LockDocument(DocumentLockMode.ExclusiveWrite, Nothing, Nothing, False)

                    Dim strItemID As String = String.Empty
                    Dim currentBlkRef As BlockReference = DirectCast(actrans.GetObject(chEntity.ObjectId, OpenMode.ForWrite), BlockReference)
                    Dim currentBlkRecord As BlockTableRecord = DirectCast(actrans.GetObject(currentBlkRef.BlockTableRecord, OpenMode.ForWrite), BlockTableRecord)


                    Dim ptItemIDAtrb As Point3d = Nothing
                    Dim itemidAttributeDefinitionObject As AttributeDefinition = Nothing
                    Dim attrctn As AttributeCollection = currentBlkRef.AttributeCollection
                    Dim bAtrrFound As Boolean = False
                    ' strItemID is set only when ITEM# appears before the matching ID attribute in
                    ' the collection. Otherwise the function tag is built with an empty item
                    ' number.
                    For Each objID As ObjectId In attrctn
                        Dim attRef = DirectCast(actrans.GetObject(objID, OpenMode.ForWrite), AttributeReference)
                        If attRef.Tag.ToUpperInvariant = strItemIDTag.ToUpperInvariant Then
                            ptItemIDAtrb = attRef.Position
                            strItemID = attRef.TextString
                        ElseIf attRef.Tag.Contains("ID") Then
                            If attRef.TextString = SolID Then
                                ' The tag is lowercased and "solenoid" and "id" are removed. Tag
                                ' Solenoid2ID with item V1 gives the tag SolenoidV1-2Function. If
                                ' no attribute text equals SolID, functionName stays empty.
                                Dim solNumber As String = attRef.Tag.ToLowerInvariant.Replace("solenoid", "")
                                solNumber = solNumber.Replace("id", "")
                                functionName = "Solenoid" & strItemID & "-" & solNumber & "Function"
                                Exit For
                            End If
                        End If
                    Next

                    ' A second pass looks for an existing function attribute under the derived tag
                    ' and updates it instead of adding another.
                    For Each objID As ObjectId In attrctn
                        Dim attRef = DirectCast(actrans.GetObject(objID, OpenMode.ForWrite), AttributeReference)
                        If attRef.Tag.ToUpperInvariant = functionName.ToUpperInvariant Then
                            attRef.TextString = SolenoidFunctionTextRight
                            attRef.IsMTextAttribute = True
                            ' The multiline text is rebuilt from TextString, which holds only the
                            ' shown function names.
                            attRef.UpdateMTextAttribute()
                            attRef.Height = newtextsize
                            ' Not False is True, so the function attribute is always stored
                            ' hidden, whatever the show flags are.
                            attRef.Invisible = Not False
                            Dim rb As New ResultBuffer
                            rb.Add(New TypedValue(1001, functionName))
                            rb.Add(New TypedValue(1000, SolenoidFunctionTextLeft))
                            AddXData(acDoc, attRef.ObjectId, rb)
                            bExistingSolenoidFound = True
                            Exit For
                        End If
                    Next
                    ' A new function attribute is created when none carries the derived tag.
                    If bExistingSolenoidFound = False Then

                        ' A definition tagged with the function name is added only when the block
                        ' has no ITEM# definition. When ITEM# exists, that definition is the
                        ' template and its tag is replaced on the new reference.
                        If AtrbDefinitionExist(itemidAttributeDefinitionObject, strItemIDTag, currentBlkRecord, actrans) = False Then

                            itemidAttributeDefinitionObject = New AttributeDefinition
                            itemidAttributeDefinitionObject.Tag = functionName
                            itemidAttributeDefinitionObject.Visible = True
                            itemidAttributeDefinitionObject.Prompt = functionName
                            itemidAttributeDefinitionObject.TextString = SolenoidFunctionTextRight
                            itemidAttributeDefinitionObject.Position = New Point3d()
                            itemidAttributeDefinitionObject.Height = newtextsize / currentBlkRef.ScaleFactors.X
                            itemidAttributeDefinitionObject.Preset = True

                            '1. Create an attributeDefinition
                            currentBlkRecord.AppendEntity(itemidAttributeDefinitionObject)
                            actrans.AddNewlyCreatedDBObject(itemidAttributeDefinitionObject, True)
                        End If

                        ''2. Create a reference
                        Dim newattr As New AttributeReference
                        ' The definition's properties are copied first. Every property that
                        ' matters is then overridden, including the tag and the multiline flag.
                        newattr.SetAttributeFromBlock(itemidAttributeDefinitionObject, currentBlkRef.BlockTransform)
                        currentBlkRef.AttributeCollection.AppendAttribute(newattr)
                        newattr.TextString = SolenoidFunctionTextRight
                        newattr.Height = newtextsize
                        newattr.Invisible = Not False
                        newattr.LockPositionInBlock = False
                        newattr.Justify = AttachmentPoint.BaseLeft
                        newattr.Position = New Point3d(xInsertText, yInsertText, 0)
                        newattr.Tag = functionName
                        newattr.IsMTextAttribute = True
                        Dim layerId As ObjectId = GetLayer(acDoc, actrans, "ISO_TEX_DES")
                        newattr.LayerId = layerId
                        ' Unlike the ID attributes, which are fixed at 0, the function text
                        ' follows the rotation of the symbol's block reference.
                        newattr.Rotation = currentBlkRef.Rotation()
                        newattr.UpdateMTextAttribute()
                        '3. Add the reference to the block
                        Dim rb As New ResultBuffer
                        rb.Add(New TypedValue(1001, functionName))
                        rb.Add(New TypedValue(1000, SolenoidFunctionTextLeft))
                        AddXData(acDoc, newattr.ObjectId, rb)
                        actrans.AddNewlyCreatedDBObject(newattr, True)
                    End If
                End Using
                ' The commit covers both the update path and the creation path. An AutoCAD
                ' exception anywhere above aborts the whole transaction instead.
                actrans.Commit()

            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                actrans.Abort()
            End Try

        End Using
    End Sub
End Class

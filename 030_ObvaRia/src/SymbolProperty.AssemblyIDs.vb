Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports System.Xml

Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.ApplicationServices.Application
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports HyDrawSystem.SymbolUserInterface
Imports System.Reflection
Imports System.Xml.Serialization
Imports AcadApp = Autodesk.AutoCAD.ApplicationServices.Core.Application
Imports HyDrawCAD2024_Utility

Partial Public Class SymbolProperty

#Region " Methods(Drawing Annotations : ITEM Tag text And BOM Symbols) "

    ''' <summary>
    ''' To Get ParentSubsystemItemID
    ''' </summary>
    ''' <param name="SymbolID">ObjectId of the Symbol</param>
    ''' <returns>returns string.</returns>
    Public Function GetParentSubsystemItemID(ByVal SymbolID As ObjectId) As String
        ' Stays empty when the symbol can't be read as an entity, its owner isn't a block
        ' definition, no model-space reference uses that definition, or any step throws.
        Dim ParentSubsystemTagValue = String.Empty

        Dim trans As Transaction = oTransactionManager.StartTransaction()
        Try
            Dim db As Database = HostApplicationServices.WorkingDatabase
            ' TryCast turns a non-entity into Nothing, so the method returns an empty string
            ' instead of throwing.
            Dim ent As Entity = TryCast(trans.GetObject(SymbolID, OpenMode.ForRead), Entity)
            If ent Is Nothing Then
                trans.Abort()
                Return String.Empty
            End If

            ' Get the owner ID of the selected object
            Dim ownerId As ObjectId = ent.OwnerId

            ' Get the owner object
            Dim ownerObject As BlockTableRecord = TryCast(trans.GetObject(ownerId, OpenMode.ForRead), BlockTableRecord)
            If ownerObject Is Nothing Then
                trans.Abort()
                Return String.Empty
            End If

            ' Get the model space record of the working database
            Dim ownerBlockTableRecord As BlockTable = CType(trans.GetObject(db.BlockTableId, OpenMode.ForRead), BlockTable)
            Dim spaceUnitsRecord As BlockTableRecord = CType(trans.GetObject(ownerBlockTableRecord(BlockTableRecord.ModelSpace), OpenMode.ForRead), BlockTableRecord)

            ' Scans only the top level of model space for a reference to the symbol's owning
            ' definition. A definition that is inserted only inside another block is therefore
            ' never found.
            For Each objId As ObjectId In spaceUnitsRecord
                Dim ent1 As Entity = TryCast(trans.GetObject(objId, OpenMode.ForRead), Entity)
                If TypeOf ent1 Is BlockReference Then
                    Dim blockRef As BlockReference = CType(ent1, BlockReference)
                    ' The first matching reference wins. If the definition is inserted several
                    ' times, the item number comes from whichever insert model space yields first.
                    If blockRef.BlockTableRecord = ownerId Then
                        ' The parent's number comes back without its own assembly prefix. For
                        ' example, the label "A1-3" in assembly "A1" gives "3".
                        ParentSubsystemTagValue = GetItemIDOnly(blockRef, trans)
                        Exit For
                    End If
                End If
            Next

            trans.Commit()
        Catch ex As System.Exception
            ' Any error ends in the empty result instead of an exception for the caller.
            trans.Abort()
        Finally
            trans.Dispose()
        End Try
        Return ParentSubsystemTagValue
    End Function

    ''' <summary>
    ''' Sets the Value of the first property node whose DisplayName equals PropSpec.Name to
    ''' PropSpec.Value, then writes the whole XML back to the entity as XRecord data.
    ''' </summary>
    Public Sub UpadateAssemblyID(ByRef oEntity As Entity, ByVal AssyID As String, ByVal PropSpec As HyDrawSystem.PropertySpec)
        ' The property XML is read from the passed entity before the transaction starts.
        Dim PropXMLString As String = GetPropertiesXMLStringFromEntity(oEntity)
        Dim trans As Transaction = oTransactionManager.StartTransaction()
        Try
            Dim soNode As XmlNode
            Dim SOXmlDoc As New XmlDocument
            ' Text that is not well-formed XML leaves the entity unchanged. Exit Sub still runs
            ' the Finally below, so the transaction is disposed.
            Try
                SOXmlDoc.LoadXml(PropXMLString)
            Catch ex As System.Exception
                trans.Abort()
                Exit Sub
            End Try
            ' Expects a root element whose children are groups, each holding property nodes with
            ' DisplayName and Value attributes.
            If SOXmlDoc.ChildNodes.Item(0).ChildNodes.Count > 0 Then
                For rootnodes As Integer = 0 To SOXmlDoc.ChildNodes.Item(0).ChildNodes.Count - 1
                    'find out child nodes which conatin Properties
                    For Each soNode In SOXmlDoc.ChildNodes.Item(0).ChildNodes(rootnodes).ChildNodes
                        'Property display name
                        If soNode.Attributes.GetNamedItem(strDisplayName).InnerText = PropSpec.Name Then
                            'Update prprty Value.
                            soNode.Attributes.GetNamedItem(strValue).InnerText = PropSpec.Value

                            'Call function to put the modified properties back as XRecord in the xData
                            Dim XmlRBuff As ResultBuffer = GetBufferFromString(SOXmlDoc.InnerXml, "VESTHyDraw")

                            ' Only the first matching node is changed. The commit and Exit Sub end
                            ' the search, and Finally still disposes the transaction.
                            AddXRecordData(trans, oEntity, XmlRBuff)
                            trans.Commit()

                            Exit Sub
                        End If
                    Next
                Next

            End If
            ' Reached when no property matched, so nothing was written.
            trans.Commit()
        Catch ex As System.Exception
            trans.Abort()
        Finally
            trans.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' To Update AssemblyID And Item ID
    ''' </summary>
    ''' <param name="SymbolID">ObjectId of the Symbol</param>
    Public Sub UpadateSubSystemChildAssemblyID(ByVal SymbolID As ObjectId)

        ' Uses the document's own transaction manager. The helpers called in the loop start their
        ' own transactions, which nest inside this one while it is open.
        Dim trans As Transaction = acDocument.Database.TransactionManager.StartTransaction

        Try
            Dim acblkRef As BlockReference = CType(trans.GetObject(SymbolID, OpenMode.ForRead), BlockReference)

            ' The parent's item number, with its assembly prefix removed, becomes the new assembly
            ' ID of every child. For example, a parent labelled "A1-3" in assembly "A1" gives the
            ' children assembly "3".
            Dim ParentItemID = GetItemIDOnly(acblkRef, trans)

            Dim acBlkTblRec As BlockTableRecord
            acBlkTblRec = CType(trans.GetObject(acblkRef.BlockTableRecord, OpenMode.ForRead), BlockTableRecord)

            'Changes for newsubsystem should not be bidirectional 
            Dim objId As ObjectId

            ' Walks the subsystem's block definition, so every insert of that definition shows the
            ' change.
            Dim blkTecEnum As BlockTableRecordEnumerator = acBlkTblRec.GetEnumerator()
            While blkTecEnum.MoveNext()
                objId = blkTecEnum.Current

                ' Only the ObjectId is passed on. A cast failure here aborts the whole update
                ' through the outer Catch.
                Dim ent As Entity = CType(trans.GetObject(objId, OpenMode.ForWrite), Entity)

                ' Port symbols keep their numbers; only valid, non-port symbols are renumbered.
                If (IsValidSymbol(ent.ObjectId)) And Not (IsPortSymbol(ent.ObjectId)) Then
                    ' The old assembly ID must be read before it is overwritten, because both
                    ' rewrite helpers need it to strip the old prefix from the item ID.
                    Dim oldAssID As String = GetAssemblyID(ent.ObjectId)
                    If IsEnvelope(ent.ObjectId) Then
                        ' Envelope errors are swallowed, so one failing envelope does not stop the
                        ' remaining children.
                        Try
                            ' Order matters: the stored assembly ID is updated first, then the
                            ' ITEMID text is built from the old and new IDs, and the balloon is
                            ' redrawn last.
                            Call UpadateEnvelopeAssemblyID(ent.ObjectId, ParentItemID)
                            Call UpdateEnvelopeDrawingItemIDAsperAssemblyID(ent.ObjectId, oldAssID, ParentItemID)
                            Call DrawEnvelopeBalloonForChild(ent.ObjectId)
                        Catch ex As System.Exception

                        End Try
                    Else
                        ' Ordinary children follow the same order: stored assembly ID, then the
                        ' ITEM# and accessory labels, then the balloons, redrawn in the outer
                        ' transaction.
                        Call UpadateAssemblyID(ent.ObjectId, ParentItemID)
                        Call UpdateSubsystemComponentsIDAsPerAssemblyID(ent.ObjectId, oldAssID, ParentItemID)
                        Call ReDrawSymbolsBalloonsForChild(trans, ent.ObjectId, True, True)
                    End If

                End If
            End While

            acBlkTblRec.Dispose()
            trans.Commit()
            ' Repaints so the rewritten labels show at once.
            acDocument.Editor.UpdateScreen()
        Catch ex As System.Exception
            ' A failure outside the envelope branch rolls back this transaction, and with it the
            ' work committed by transactions nested inside it.
            trans.Abort()
        Finally
            trans.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the ITEM# label and every accessory label of one child block. It replaces the old
    ''' assembly prefix in the stored item ID with the new assembly ID.
    ''' </summary>
    Private Sub UpdateSubsystemComponentsIDAsPerAssemblyID(ByVal compEntityID As ObjectId, ByVal OldAssebmblyID As String, ByVal NewAssemblyID As String)
        Dim ItemIDTextSeperator As String
        If IsNothing(ObjSettingsutility) Then
            ObjSettingsutility = HyDrawCAD2024_Utility.CUtility.ReadData(acDocument)
        End If
        With ObjSettingsutility
            Dim DrawAssID As Boolean = .DisplayAssemblyID
            ' Reads ComponentItemIDSeparator. Any value other than Dash gives a period.
            If .ComponentItemIDSeparator = HyDrawCAD2024_Utility.Settings.EnumItemIDSeparator.Dash Then
                ItemIDTextSeperator = "-"
            Else
                ItemIDTextSeperator = "."
            End If


            Dim strNewItemID As String = String.Empty
            ' The stored item ID is read before any label is rewritten, and it is the source for
            ' the new text.
            Dim OldItemID As String = GetItemID(compEntityID)
            ' The document is locked before the transaction starts, and the lock is released in
            ' Finally.
            Dim acLckDoc As DocumentLock = MInsertSymbol.oDocument.LockDocument(DocumentLockMode.ProtectedAutoWrite, "SubsystemAssemblyIDUpdate", "SubsystemAssemblyIDUpdate", False)
            Dim acTrans As Transaction = MInsertSymbol.oDocument.Database.TransactionManager.StartTransaction

            Try
                Dim compblkRef As BlockReference
                Dim SymAccessry As HyDrawSystem.Accessories
                compblkRef = CType(acTrans.GetObject(compEntityID, OpenMode.ForRead), BlockReference)
                ' Accessory data is read from the block. It is indexed below by each accessory
                ' attribute's tag.
                SymAccessry = ReadAccessory(compblkRef)

                Dim acAttCol As AttributeCollection = compblkRef.AttributeCollection
                Dim nVarText As String = OldItemID
                If acAttCol.Count > 0 Then
                    For Each obj As Object In acAttCol
                        Dim acAttId As ObjectId = DirectCast(obj, ObjectId)
                        Dim oAttribRef As AttributeReference = CType(acTrans.GetObject(acAttId, OpenMode.ForWrite), AttributeReference)
                        ' Upper-casing the tag lets "item#" written in any case match.
                        If oAttribRef.Tag.ToUpperInvariant = strItemIDTag Then

                            Dim strFinalItemID As String = String.Empty
                            If ItemIDTextSeperator = "-" Then
                                ' Worked example: old item "A1-5", old assembly "A1" and new
                                ' assembly "B2" give nVarText "5" and final text "B2-5". With an
                                ' empty new assembly the final text is "5".
                                If OldItemID.StartsWith(OldAssebmblyID.ToString & "-") Then
                                    nVarText = OldItemID.Substring((OldAssebmblyID & "-").Length)
                                    If String.IsNullOrEmpty(NewAssemblyID) Then
                                        strFinalItemID = nVarText
                                    Else
                                        strFinalItemID = NewAssemblyID.Trim & "-" & nVarText
                                    End If
                                    OldAssebmblyID = OldItemID
                                Else
                                    ' The item does not start with the old prefix, so the new
                                    ' assembly is put in front of the whole ID. For example, "5"
                                    ' with new assembly "B2" gives "B2-5". With an empty new
                                    ' assembly the text stays "5".
                                    If String.IsNullOrEmpty(NewAssemblyID) Then
                                        strFinalItemID = OldItemID
                                    Else
                                        strFinalItemID = NewAssemblyID.Trim & "-" & OldItemID
                                        nVarText = OldItemID
                                    End If
                                End If
                            Else
                                ' Same rule with a period. For example, "A1.5" becomes "B2.5", or
                                ' "5" when the new assembly is empty.
                                If OldItemID.StartsWith(OldAssebmblyID.ToString & ".") Then
                                    nVarText = OldItemID.Substring((OldAssebmblyID & ".").Length)
                                    If String.IsNullOrEmpty(NewAssemblyID) Then
                                        strFinalItemID = nVarText
                                    Else
                                        strFinalItemID = NewAssemblyID.Trim & "." & nVarText
                                    End If
                                    OldAssebmblyID = OldItemID
                                Else
                                    If String.IsNullOrEmpty(NewAssemblyID) Then
                                        strFinalItemID = OldItemID
                                    Else
                                        strFinalItemID = NewAssemblyID.Trim & "." & OldItemID
                                        nVarText = OldItemID
                                    End If
                                End If
                            End If

                            ' DisplayAssemblyID chooses between the full prefixed text and the
                            ' bare number.
                            If DrawAssID Then
                                oAttribRef.TextString = strFinalItemID
                            Else
                                oAttribRef.TextString = nVarText
                            End If
                            oAttribRef.Dispose()
                        ElseIf oAttribRef.Tag.ToLowerInvariant.Contains("accessoryid") Then
                            Dim strAccessryItemID As String = SymAccessry(oAttribRef.Tag).ItemID.Value
                            ' The prefix is added only when assembly IDs are displayed and the new
                            ' ID is non-empty. For example, "B2" with a dash and accessory "4"
                            ' gives "B2-4".
                            If DrawAssID AndAlso NewAssemblyID <> String.Empty Then
                                oAttribRef.TextString = NewAssemblyID & ItemIDTextSeperator & strAccessryItemID
                            Else
                                oAttribRef.TextString = strAccessryItemID
                            End If
                            oAttribRef.Dispose()
                        End If
                    Next
                End If
                acTrans.Commit()
            Catch ex As System.Exception
                ' Any failure leaves all labels of this child unchanged.
                acTrans.Abort()
            Finally
                acLckDoc.Dispose()
                acTrans.Dispose()
            End Try
        End With
    End Sub

    ''' <summary>
    ''' be used to return the Item number even if the assembly ID is not being displayed
    ''' </summary>
    ''' <param name="blkRef">entity to be checked</param>
    ''' <param name="myTrans">transaction to be used</param>
    ''' <returns></returns>
    Public Function GetItemIDOnly(ByVal blkRef As BlockReference, ByVal myTrans As Transaction) As String
        ' Stays empty when the block has no ITEM# attribute.
        Dim blkRefItemID As String = String.Empty
        '========================== Get ITEM or ITEMID Attribute
        Dim acAttCol As AttributeCollection = blkRef.AttributeCollection
        Dim oAttribRef As AttributeReference
        ' Only the first attribute with the ITEM# tag is read.
        For Each obj As Object In acAttCol
            Dim acAttId As ObjectId = DirectCast(obj, ObjectId)
            oAttribRef = CType(myTrans.GetObject(acAttId, OpenMode.ForRead), AttributeReference)
            If oAttribRef.Tag.ToUpperInvariant = strItemIDTag Then
                blkRefItemID = oAttribRef.TextString
                oAttribRef.Dispose()
                Exit For
            End If
        Next
        '================================================================================================================

        '===================== Strip out the Assembly ID if ment to =======================================================
        Dim sAssemblyID As String
        sAssemblyID = GetAssemblyID(blkRef)
        ' The prefix is stripped only when the label begins with the assembly ID followed by a
        ' dash or a period. For example, assembly "A12" with label "A12.7" or "A12-7" gives "7".
        If sAssemblyID.Length > 0 AndAlso blkRefItemID.Length > sAssemblyID.Length AndAlso blkRefItemID.StartsWith(sAssemblyID) AndAlso (blkRefItemID(sAssemblyID.Length) = "-"c OrElse blkRefItemID(sAssemblyID.Length) = "."c) Then
            Dim iNdx As Integer = sAssemblyID.Length
            blkRefItemID = blkRefItemID.Substring(iNdx + 1, (blkRefItemID.Length - (iNdx + 1)))

        End If
        Return blkRefItemID
    End Function

    ''' <summary>
    ''' To Update AssemblyID And Item ID
    ''' </summary>
    ''' <param name="SymbolID">ObjectId of the Symbol</param>
    Public Sub UpadateAssemblyID(ByRef SymbolID As ObjectId, ByVal AssyID As String)
        ' The entity is opened and its XML read inside this transaction, unlike the PropertySpec
        ' overload, which reads the XML first.
        Dim trans As Transaction = oTransactionManager.StartTransaction()
        Try
            Dim oEntity As Entity = CType(trans.GetObject(SymbolID, OpenMode.ForRead), Entity)
            Dim PropXMLString As String = GetPropertiesXMLStringFromEntity(oEntity)
            Dim soNode As XmlNode
            Dim SOXmlDoc As New XmlDocument
            Try
                SOXmlDoc.LoadXml(PropXMLString)
            Catch ex As System.Exception
                trans.Abort()
                Exit Sub
            End Try
            If SOXmlDoc.ChildNodes.Item(0).ChildNodes.Count > 0 Then
                For rootnodes As Integer = 0 To SOXmlDoc.ChildNodes.Item(0).ChildNodes.Count - 1
                    'find out child nodes which conatin Properties
                    For Each soNode In SOXmlDoc.ChildNodes.Item(0).ChildNodes(rootnodes).ChildNodes
                        'Property internal name
                        If soNode.Attributes.GetNamedItem(strInternalName).InnerText = strAssyIDIntName Then
                            'Update prprty Value.
                            soNode.Attributes.GetNamedItem(strValue).InnerText = AssyID

                            'Call function to put the modified properties back as XRecord in the xData
                            Dim XmlRBuff As ResultBuffer = GetBufferFromString(SOXmlDoc.InnerXml, "VESTHyDraw")

                            ' Written back under the same "VESTHyDraw" name as the other overload.
                            ' Only the first AssemblyID node is updated before the method exits.
                            AddXRecordData(trans, oEntity, XmlRBuff)
                            trans.Commit()

                            Exit Sub
                        End If
                    Next
                Next

            End If
            ' With no AssemblyID property, the entity is left as it was.
            trans.Commit()
        Catch ex As System.Exception
            trans.Abort()
        Finally
            trans.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds an envelope's ITEMID display text from its stored item ID, the old assembly ID and
    ''' the new one.
    ''' </summary>
    Private Sub UpdateEnvelopeDrawingItemIDAsperAssemblyID(ByVal oEntityID As ObjectId, ByVal oldAsseyID As String, ByVal NewValue As String)
        Dim ItemIDTextSeperator As String
        If IsNothing(ObjSettingsutility) Then
            ObjSettingsutility = HyDrawCAD2024_Utility.CUtility.ReadData(acDocument)
        End If
        With ObjSettingsutility
            ' Reads ItemIDSeparator, not the component setting. An unrecognised value gives an
            ' empty separator, which takes the branches below that use a period.
            Select Case .ItemIDSeparator
                Case HyDrawCAD2024_Utility.Settings.EnumItemIDSeparator.Dash
                    ItemIDTextSeperator = "-"
                Case HyDrawCAD2024_Utility.Settings.EnumItemIDSeparator.kDot
                    ItemIDTextSeperator = "."
                Case Else
                    ItemIDTextSeperator = String.Empty
            End Select


            Dim strAccessryDisplayText As String = String.Empty
            ' The stored envelope item ID is the source text, not the label currently shown.
            Dim strAccessryItemID As String = GetEnvelopeItemID(oEntityID)
            Dim strAccessryItemIDonly As String = strAccessryItemID
            ' With a non-empty new assembly, the old prefix is swapped for the new one. Under the
            ' Dash setting, old "A1", item "A1-4" and new "B2" give "B2-4". Otherwise the period
            ' form applies, so "A1.4" gives "B2.4".
            If Not NewValue.Trim = "" Then
                If ItemIDTextSeperator = "-" Then
                    If strAccessryItemID.StartsWith(oldAsseyID.ToString & "-") Then
                        ' Replace removes the old prefix wherever it appears in the ID, not only
                        ' at the start.
                        strAccessryItemIDonly = strAccessryItemID.Replace(oldAsseyID & "-", "")
                        strAccessryDisplayText = NewValue.Trim & "-" & strAccessryItemIDonly
                    Else
                        strAccessryDisplayText = NewValue.Trim & "-" & strAccessryItemID
                    End If
                Else
                    If strAccessryItemID.StartsWith(oldAsseyID.ToString & ".") Then
                        strAccessryItemIDonly = strAccessryItemID.Replace(oldAsseyID & ".", "")
                        strAccessryDisplayText = NewValue.Trim & "." & strAccessryItemIDonly
                    Else
                        strAccessryDisplayText = NewValue.Trim & "." & strAccessryItemID
                    End If
                End If

                ' When assembly IDs are displayed, the prefixed text is shown; otherwise the
                ' stripped number is shown.
                If .DisplayAssemblyID And strAccessryDisplayText <> String.Empty Then
                    UpdateEnvelopeDisplayText(oEntityID, "ITEMID", strAccessryDisplayText)
                Else
                    UpdateEnvelopeDisplayText(oEntityID, "ITEMID", strAccessryItemIDonly)
                End If
            Else
                ' With an empty new assembly, the old prefix is stripped if present; otherwise the
                ' stored ID is shown unchanged. DisplayAssemblyID is not consulted in this branch.
                If ItemIDTextSeperator = "-" Then
                    If strAccessryItemID.StartsWith(oldAsseyID.ToString & "-") Then
                        strAccessryItemIDonly = strAccessryItemID.Replace(oldAsseyID & "-", "")
                        strAccessryDisplayText = strAccessryItemIDonly
                    Else
                        strAccessryDisplayText = strAccessryItemID
                    End If
                Else
                    If strAccessryItemID.StartsWith(oldAsseyID.ToString & ".") Then
                        strAccessryItemIDonly = strAccessryItemID.Replace(oldAsseyID & ".", "")
                        strAccessryDisplayText = strAccessryItemIDonly
                    Else
                        strAccessryDisplayText = strAccessryItemID
                    End If
                End If
                UpdateEnvelopeDisplayText(oEntityID, "ITEMID", strAccessryDisplayText)
            End If
        End With
    End Sub

    ''' <summary>
    ''' Works in the caller's transaction and changes only the first ITEM# attribute; the caller
    ''' commits.
    ''' </summary>
    Public Sub ChangeItemIDTextHeight(ByVal acTrans As Transaction, ByVal blkRef As BlockReference, ByVal TextHeight As Double)
        Dim acAttCol As AttributeCollection = blkRef.AttributeCollection

        For Each obj As Object In acAttCol
            Dim acAttId As ObjectId = DirectCast(obj, ObjectId)
            Dim oAttribRef As AttributeReference = CType(acTrans.GetObject(acAttId, OpenMode.ForWrite), AttributeReference)
            If oAttribRef.Tag.ToUpperInvariant = strItemIDTag.ToUpperInvariant Then
                oAttribRef.Height = TextHeight
                ' Recomputes the attribute's alignment after the height change, so justified text
                ' keeps its anchor.
                oAttribRef.AdjustAlignment(HostApplicationServices.WorkingDatabase)
                Exit Sub
            End If
        Next
    End Sub

    ''' <summary>
    ''' Applies one height to the ITEM# labels of every block reference, and to the envelopes,
    ''' inside a subsystem's block definition. All inserts of that definition are affected.
    ''' </summary>
    Public Sub ChangeItemIDTextHeightChild(ByVal acTrans As Transaction, ByVal SubsysblkRef As BlockReference, ByVal TextHeight As Double)
        Dim silentBlockerRef As BlockTableRecord
        silentBlockerRef = CType(acTrans.GetObject(SubsysblkRef.BlockTableRecord, OpenMode.ForRead), BlockTableRecord)
        Dim objId As ObjectId
        Dim blkTecEnum As BlockTableRecordEnumerator = silentBlockerRef.GetEnumerator()
        While blkTecEnum.MoveNext()
            objId = blkTecEnum.Current
            Dim ent As Entity = CType(acTrans.GetObject(objId, OpenMode.ForRead), Entity)
            If TypeOf ent Is BlockReference Then
                Dim blkRef As BlockReference = CType(ent, BlockReference)
                Dim acAttCol As AttributeCollection = blkRef.AttributeCollection
                For Each obj As Object In acAttCol
                    Dim acAttId As ObjectId = DirectCast(obj, ObjectId)
                    Dim oAttribRef As AttributeReference = CType(acTrans.GetObject(acAttId, OpenMode.ForWrite), AttributeReference)
                    If oAttribRef.Tag.ToUpperInvariant = strItemIDTag.ToUpperInvariant Then
                        ' The height is divided by the subsystem's X scale, so the label appears
                        ' at TextHeight in the drawing. For example, 2.5 in a subsystem scaled 0.5
                        ' gives an attribute height of 5.
                        oAttribRef.Height = TextHeight / SubsysblkRef.ScaleFactors.X
                        oAttribRef.AdjustAlignment(HostApplicationServices.WorkingDatabase)
                        ' The balloon is redrawn after each ITEM# match. Unlike the single-symbol
                        ' method, every ITEM# attribute of the child is changed, not just the
                        ' first.
                        Call DrawBalloonForSubsystemChild(blkRef.ObjectId)
                    End If
                Next
            ElseIf IsEnvelope(ent) Then
                ' Envelopes get the same scaled height through their display text, keyed by the
                ' "ItemID" internal name.
                Call UpdateEnvelopeDisplayTextHeight(ent.ObjectId, strItemIDIntName, TextHeight / SubsysblkRef.ScaleFactors.X)
            End If
        End While
    End Sub

    Public Sub ChangeItemIDTextHeight(ByVal SymbolId As ObjectId, ByVal TextHeight As Double)

        ' Wraps the transaction overload in its own transaction on the insert-symbol document; any
        ' error rolls the height change back.
        Dim acTrans As Transaction = MInsertSymbol.oDocument.TransactionManager.StartTransaction
        Try
            Dim SubsysblkRef As BlockReference = CType(acTrans.GetObject(SymbolId, OpenMode.ForWrite), BlockReference)
            Call ChangeItemIDTextHeight(acTrans, SubsysblkRef, TextHeight)
            acTrans.Commit()
        Catch ex As System.Exception
            acTrans.Abort()
        Finally
            acTrans.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' To Update ITEM ID TextString small changes
    ''' </summary>
    ''' <param name="EntityId">Entity ID</param>
    ''' <param name="ItemID">Item ID</param>
    Public Sub UpadateItemID(ByVal EntityId As ObjectId, ByVal ItemID As String)
        Dim acbkTrans As Autodesk.AutoCAD.DatabaseServices.Transaction
        acbkTrans = acDocument.Database.TransactionManager.StartTransaction

        Try
            Dim acblkRef As BlockReference = CType(acbkTrans.GetObject(EntityId, OpenMode.ForRead), BlockReference)
            ' The overload called here starts its own transaction, nested inside this one, and
            ' this commit completes both.
            UpadateItemID(acblkRef, ItemID)
            acbkTrans.Commit()
        Catch ex As System.Exception
            acbkTrans.Abort()
        Finally
            acbkTrans.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' To Update ITEM ID TextString small changes
    ''' </summary>
    ''' <param name="acBlockRef">Block Reference</param>
    ''' <param name="Text">Text</param>
    Public Sub UpadateItemID(ByVal acBlockRef As BlockReference, ByVal Text As String)

        Dim acbkTrans As Autodesk.AutoCAD.DatabaseServices.Transaction
        acbkTrans = acDocument.Database.TransactionManager.StartTransaction

        Try
            Dim acAttRef As AttributeReference
            Dim acAttCol As AttributeCollection = acBlockRef.AttributeCollection

            For Each obj As Object In acAttCol
                Dim acAttId As ObjectId = DirectCast(obj, ObjectId)
                acAttRef = CType(acbkTrans.GetObject(acAttId, OpenMode.ForWrite), AttributeReference)
                ' A case-sensitive comparison, so only a tag written exactly as "ITEM#" is
                ' updated.
                If acAttRef.Tag = strItemIDTag Then
                    ' The text is written as given, with no separator or assembly prefix added.
                    acAttRef.TextString = Text
                    acAttRef.Dispose()
                    Exit For
                End If
            Next
            acbkTrans.Commit()
        Catch ex As System.Exception
            acbkTrans.Abort()
        Finally
            acbkTrans.Dispose()
        End Try
    End Sub

#End Region

End Class

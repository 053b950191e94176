Imports System.Collections.Generic
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports HyDrawCAD_CommonFunction.FileDirectoryPath
Imports HyDrawCAD_Connections
Imports ObvaRia.CommonFunctions
Imports ObvaRia.HyDrawStringLibrary
Imports ObvaRia.MInsertSymbol
Imports ObvaRia.ModifyXRecord
Imports HyDrawCAD_ObjectsManager
Imports CalvaTec.Settings
Imports HyDrawCAD_Utility.UnitConverter
Imports HyDrawSystem
Imports System.Linq
Imports System.Windows.Forms
Imports System.Xml
Imports Application = Autodesk.AutoCAD.ApplicationServices.Application

Partial Public Class SymbolProperty

    ''' <summary>
    ''' Moves every balloon tied to a symbol by the same matrix the symbol was moved with. It
    ''' works inside the caller's transaction, so nothing is committed here and the caller
    ''' decides whether the moves stay. Any failure ends the loop silently, and balloons already
    ''' moved in that transaction stay moved.
    ''' </summary>
    Public Sub RelocateBalloons(oEntity As Entity, DisplacementMatrix As Matrix3d, acTrans As Transaction, Optional IsSubsystem As Boolean = False)
        'IsSubsystem this variable determined based on layer of the original component not the current component.
        Dim oBalloonht As New Collection
        Try
            ' The given entity's handle identifies its balloons; this method never reads the
            ' key collection filled here.
            Dim BalloonIDs As ObjectIdCollection = GetSymbolBalloonIDs(acTrans, oEntity.Handle, oBalloonht, IsSubsystem)
            For Each Id As ObjectId In BalloonIDs
                Dim oBalloonEntity As Entity = acTrans.GetObject(Id, OpenMode.ForWrite)
                oBalloonEntity.TransformBy(DisplacementMatrix)
            Next
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Erases the accessory attributes and balloons whose index is at or past the new accessory
    ''' count. With 2 accessories left, AccessoryID2 and AccessoryID3 go while AccessoryID0 and
    ''' AccessoryID1 stay. All erasures happen in one transaction under a document lock, so any
    ''' failure aborts the whole set.
    ''' </summary>
    Public Sub DeleteUnusedAccessoryIDAndBalloon(SymbolId As ObjectId, NumberOfAccessories As Integer)


        Dim locked As Boolean = False
        Using oTransaction As Transaction = acDocument.Database.TransactionManager.StartTransaction(), acDocLock As DocumentLock = acDocument.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, locked)
            Try
                Dim oBlockReference As BlockReference = oTransaction.GetObject(SymbolId, OpenMode.ForRead)
                Dim oAttributeCollection As AttributeCollection = oBlockReference.AttributeCollection
                For Each oObjectID As ObjectId In oAttributeCollection
                    Dim oAttrRef As AttributeReference = oTransaction.GetObject(oObjectID, OpenMode.ForWrite)
                    If oAttrRef.Tag.ToUpperInvariant.StartsWith(strAccessoryID.ToUpperInvariant) = True Then
                        ' The tag text left after removing the prefix is converted implicitly
                        ' to Integer. A suffix that is not a number throws, which aborts the
                        ' transaction and erases nothing.
                        Dim AccID As Integer = oAttrRef.Tag.ToUpperInvariant.Replace(strAccessoryID.ToUpperInvariant, String.Empty)
                        If AccID >= NumberOfAccessories Then
                            oAttrRef.Erase()
                        End If
                    End If
                Next

                ' Filled by GetSymbolBalloonIDs; the loop below looks up each balloon's value
                ' under the key "k" followed by the balloon's object id text.
                Dim oBalloonht As New Collection
                Dim IDCol As ObjectIdCollection = GetSymbolBalloonIDs(oTransaction, oBlockReference.Handle, oBalloonht, False)
                ' In refedit mode the balloons belong to the entity found by
                ' ReadChildDataUsingParentOrigin, so its list replaces the one just read.
                ' Attributes are still taken from the block reference passed in.
                If IsRefEditMode(acDocument) = True Then
                    Dim oEntity1 As Entity = ReadChildDataUsingParentOrigin(oBlockReference, acDocument)
                    IDCol = GetSymbolBalloonIDs(oTransaction, oEntity1.Handle, oBalloonht, False)
                End If
                For Each oObjectID As ObjectId In IDCol
                    Dim KeyName As String = "k" + oObjectID.ToString
                    ' A balloon whose key is missing makes the Collection lookup throw, which
                    ' aborts every erasure in this call.
                    Dim Value As String = oBalloonht(KeyName)
                    If Value.ToUpperInvariant.StartsWith(strAccessoryID.ToUpperInvariant) = True Then
                        Dim AccID As Integer = Value.ToUpperInvariant.Replace(strAccessoryID.ToUpperInvariant, String.Empty)
                        If AccID >= NumberOfAccessories Then
                            Dim oEnitiy As Entity = oTransaction.GetObject(oObjectID, OpenMode.ForWrite)
                            oEnitiy.Erase()
                        End If
                    End If
                Next
                ' Commits only after both loops finish, so attributes and balloons are removed
                ' together or not at all.
                oTransaction.Commit()
            Catch ex As Exception
                oTransaction.Abort()
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' Same as the count-based overload, but erases only the accessories whose tag text is in
    ''' ErasedAccList. The list match is exact and case-sensitive while the prefix test is not,
    ''' so "ACCESSORYID2" is kept when the list holds "AccessoryID2".
    ''' </summary>
    Public Sub DeleteUnusedAccessoryIDAndBalloon(SymbolId As ObjectId, NumberOfAccessories As Integer, ErasedAccList As List(Of String))

        Dim locked As Boolean = False
        Using oTransaction As Transaction = acDocument.Database.TransactionManager.StartTransaction(), acDocLock As DocumentLock = acDocument.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, locked)
            Try
                Dim oBlockReference As BlockReference = oTransaction.GetObject(SymbolId, OpenMode.ForRead)
                Dim oAttributeCollection As AttributeCollection = oBlockReference.AttributeCollection
                For Each oObjectID As ObjectId In oAttributeCollection
                    Dim oAttrRef As AttributeReference = oTransaction.GetObject(oObjectID, OpenMode.ForWrite)
                    If oAttrRef.Tag.ToUpperInvariant.StartsWith(strAccessoryID.ToUpperInvariant) = True Then
                        ' Tags are compared as stored, without changing case.
                        If ErasedAccList.Contains(oAttrRef.Tag) Then
                            oAttrRef.Erase()
                        End If
                    End If
                Next

                Dim oBalloonht As New Collection
                Dim IDCol As ObjectIdCollection = GetSymbolBalloonIDs(oTransaction, oBlockReference.Handle, oBalloonht, False)
                If IsRefEditMode(acDocument) = True Then
                    'Because this function is called from the ModifyName within refedit mode 
                    'we need to access to the parent entity not the copy entity
                    'we check the origin to find the parent entity whose origin matches the copy entity.
                    Dim oEntity1 As Entity = ReadChildDataUsingParentOrigin(oBlockReference, acDocument)
                    IDCol = GetSymbolBalloonIDs(oTransaction, oEntity1.Handle, oBalloonht, False)
                End If

                For Each oObjectID As ObjectId In IDCol
                    Dim KeyName As String = "k" + oObjectID.ToString
                    Dim Value As String = oBalloonht(KeyName)
                    If Value.ToUpperInvariant.StartsWith(strAccessoryID.ToUpperInvariant) = True Then
                        ' Balloon values are matched against the list in the same exact way as
                        ' the attribute tags above.
                        If ErasedAccList.Contains(Value) Then
                            Dim oEnitiy As Entity = oTransaction.GetObject(oObjectID, OpenMode.ForWrite)
                            oEnitiy.Erase()
                        End If
                    End If
                Next

                oTransaction.Commit()
            Catch ex As Exception
                oTransaction.Abort()
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' Envelope version of the count-based cleanup. It erases the accessory texts recorded in
    ''' the polyline's "VESTHyDrawEnv" xdata and the accessory balloons whose index is at or
    ''' past NumberOfAccessories. The text erasure sits in its own Try, so a failure there is
    ''' swallowed and the balloon erasure still runs and commits.
    ''' </summary>
    Public Sub DeleteUnusedEnvelopeAccessoryIDAndBalloon(SymbolId As ObjectId, NumberOfAccessories As Integer, NameID As String)


        Dim locked As Boolean = False
        Using oTransaction As Transaction = acDocument.Database.TransactionManager.StartTransaction(), acDocLock As DocumentLock = acDocument.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, locked)
            Try
                'Erase DataText stored on xrecord
                Dim oEntity As Polyline = oTransaction.GetObject(SymbolId, OpenMode.ForWrite)
                Dim oEnitiyOrigin As Polyline = Nothing 'in refedit mode
                Dim KeyRef As New Collection
                ' In refedit mode the text handles come from the entity found by
                ' ReadChildDataUsingParentOrigin, keyed by accessory attribute name, rather
                ' than from the xdata values.
                If IsRefEditMode(acDocument) = True Then
                    oEnitiyOrigin = ReadChildDataUsingParentOrigin(oEntity, acDocument)
                    KeyRef = GetEnvDisplayTextHandlesInRefEditMode(oEnitiyOrigin)
                End If

                Try
                    Dim strDaText As String
                    Dim oResBufDataText As ResultBuffer
                    oResBufDataText = oEntity.GetXDataForApplication("VESTHyDrawEnv")
                    If oResBufDataText Is Nothing = False Then
                        strDaText = GetStrFromBuffer(oResBufDataText)
                        Dim hxDocDataText As XDocument = XDocument.Parse(strDaText)
                        ' Only the first DisplayText element is read; each of its attributes
                        ' is named with the accessory prefix plus index and holds a text
                        ' handle.
                        Dim oDisplayTextElement As XElement = hxDocDataText.Descendants(strDisplayText).ElementAtOrDefault(0)
                        If oDisplayTextElement Is Nothing = False Then
                            Dim TempDisplayText As XElement = oDisplayTextElement
                            ' Attribute names follow the prefix-plus-index form, so
                            ' "AccessoryID2" with NumberOfAccessories 2 selects its text for
                            ' erasure.
                            For II = 0 To oDisplayTextElement.Attributes.Count - 1
                                Dim item As XAttribute = oDisplayTextElement.Attributes.ElementAt(II)
                                If item.Name.LocalName.ToUpperInvariant.StartsWith(strAccessoryID.ToUpperInvariant) = True Then
                                    ' A non-numeric suffix throws here and ends the whole text
                                    ' pass, since the surrounding catch is empty.
                                    Dim AccID As Integer = item.Name.LocalName.ToUpperInvariant.Replace(strAccessoryID.ToUpperInvariant, String.Empty)
                                    If AccID >= NumberOfAccessories Then
                                        Dim TextToErase As String = item.Value.ToString
                                        ' When refedit mode is active and the origin entity
                                        ' was found, the handle is taken from KeyRef instead
                                        ' of the xdata value.
                                        If IsRefEditMode(acDocument) And oEnitiyOrigin Is Nothing = False Then
                                            Try
                                                'Value doesn't exist when undo the Accessory insertion within refedit mode
                                                TextToErase = KeyRef.Item(item.Name.LocalName)
                                            Catch
                                                TextToErase = ""
                                            End Try
                                        End If
                                        Dim ObjID As ObjectId = GetObjectIDFromHandle(TextToErase)
                                        ' A text is erased only when its handle resolves to a
                                        ' live object, so a text that is already gone is
                                        ' skipped rather than failing.
                                        If ObjID.IsNull = False And ObjID.IsErased = False Then
                                            Dim oDBText As DBText = oTransaction.GetObject(ObjID, OpenMode.ForWrite)
                                            oDBText.Erase()
                                        End If
                                    End If
                                End If
                            Next
                        End If
                    End If
                Catch ex As Exception
                End Try

                'Erase BText
                Dim oBalloonht As New Collection
                Dim IDCol As ObjectIdCollection
                ' In refedit mode, balloons are looked up on the origin entity as a
                ' non-subsystem. Otherwise IsChildEntity decides whether the envelope is
                ' treated as a child.
                If IsRefEditMode(acDocument) = True And oEnitiyOrigin Is Nothing = False Then
                    IDCol = GetSymbolBalloonIDs(oTransaction, oEnitiyOrigin.Handle, oBalloonht, False)
                Else
                    Dim blnIsChild As Boolean = IsChildEntity(oEntity.ObjectId)
                    IDCol = GetSymbolBalloonIDs(oTransaction, oEntity.Handle, oBalloonht, blnIsChild)
                End If
                For Each oObjectID As ObjectId In IDCol
                    Dim KeyName As String = "k" + oObjectID.ToString
                    Dim Value As String = oBalloonht(KeyName)
                    If Value.ToUpperInvariant.StartsWith(strAccessoryID.ToUpperInvariant) = True Then
                        ' Same prefix-and-index rule as above: with 2 accessories, balloons
                        ' valued AccessoryID2 or higher are erased.
                        Dim AccID As Integer = Value.ToUpperInvariant.Replace(strAccessoryID.ToUpperInvariant, String.Empty)
                        If AccID >= NumberOfAccessories Then
                            Dim oEnitiy As Entity = oTransaction.GetObject(oObjectID, OpenMode.ForWrite)
                            oEnitiy.Erase()
                        End If
                    End If
                Next

                ' The xdata itself is not changed here, only the texts and balloons it points
                ' to.
                oTransaction.Commit()
            Catch ex As Exception
                oTransaction.Abort()
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' Writes Text into every attribute whose tag equals AccessoryID, ignoring case. If none
    ''' matches, nothing changes and the transaction still commits.
    ''' </summary>
    Public Sub UpdateAccessoryItemID(SymbolId As ObjectId, AccessoryID As String, Text As String)


        Dim locked As Boolean = False
        Using oTransaction As Transaction = acDocument.Database.TransactionManager.StartTransaction(), acDocLock As DocumentLock = acDocument.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, locked)
            Try
                Dim oBlockReference As BlockReference = oTransaction.GetObject(SymbolId, OpenMode.ForWrite)
                Dim oAttributeCollection As AttributeCollection = oBlockReference.AttributeCollection
                For Each oObjectID As ObjectId In oAttributeCollection
                    Dim oAttrRef As AttributeReference = oTransaction.GetObject(oObjectID, OpenMode.ForWrite)
                    If oAttrRef.Tag.ToUpperInvariant = AccessoryID.ToUpperInvariant Then
                        oAttrRef.TextString = Text
                    End If
                Next
                oTransaction.Commit()
            Catch ex As Exception
                oTransaction.Abort()
            End Try
        End Using
    End Sub
    ''' <summary>
    ''' Rewrites the ItemID of one accessory in an envelope's stored data. It serializes the
    ''' accessories read from the entity and edits that XML. It then replaces the Accessories
    ''' section of the entity's xrecord text and stores it back under "VESTHyDrawEnv".
    ''' </summary>
    Public Sub UpdateEnvelopeAccessoryID(oEntity As Entity, AccessoryID As String, Text As String)
        Dim oAccessories As Accessories = ReadAccessory(oEntity)
        Dim oAccString As String = GetAccessoriesString(oAccessories, Nothing)

        Using oTransaction As Transaction = oTransactionManager.StartTransaction()
            Try
                Dim fXmlDoc As XmlDocument = New XmlDocument()
                Try
                    fXmlDoc.LoadXml(oAccString)
                Catch ex As Exception
                    ' XML that won't parse ends the method before the xrecord is touched.
                    oTransaction.Abort()
                    Exit Sub
                End Try

                ' Accessory nodes are the children of the first top-level node, matched by
                ' position, so "AccessoryID2" selects the third child. The comparison is
                ' case-sensitive. An ID with no matching position leaves the XML unchanged,
                ' but the section is still rewritten.
                If fXmlDoc.ChildNodes.Item(0).ChildNodes.Count > 0 Then
                    For II = 0 To fXmlDoc.ChildNodes.Item(0).ChildNodes.Count - 1
                        If AccessoryID = strAccessoryID & II Then
                            Dim xmlNode1 As XmlNode = fXmlDoc.ChildNodes.Item(0).ChildNodes.Item(II)
                            ' If a node lacks the ItemID attribute, GetNamedItem returns
                            ' Nothing, and the resulting exception aborts the whole update.
                            xmlNode1.Attributes.GetNamedItem(strItemIDIntName).InnerText = Text
                            Exit For
                        End If
                    Next
                End If

                Dim strXMLData As String = fXmlDoc.InnerXml
                Dim oResultBuffer As ResultBuffer = GetXRecordData(oTransaction, oEntity)
                Dim strNewData As String = MInsertSymbol.GetStrFromBuffer(oResultBuffer)
                ' The old Accessories section is removed before the edited one is appended, so
                ' the stored text holds a single copy.
                strNewData = RemovePropertiesSection(strNewData, strAccessories)
                strNewData = AppendProperty(strNewData, strXMLData, strAccessories)
                Dim oResBuf As ResultBuffer = GetBufferFromString(strNewData, "VESTHyDrawEnv")

                AddXRecordToEnvelope(oTransaction, oEntity, oResBuf)
                fXmlDoc = Nothing
                oTransaction.Commit()
            Catch ex As Exception
                oTransaction.Abort()
            End Try
        End Using

    End Sub
    ''' <summary>
    ''' Like the shorter overload, but when no attribute carries the tag it creates the item
    ''' text through AddAccessoryItemIDText, using the given index, height and visibility.
    ''' </summary>
    Public Sub UpdateAccessoryItemID(SymbolId As ObjectId, AccessoryID As String, Text As String, TextHeight As Double, Show As Boolean, AccessoryIndex As Integer)

        Dim locked As Boolean = False
        Dim ExistID As Boolean = False
        Using oTransaction As Transaction = acDocument.Database.TransactionManager.StartTransaction(), acDocLock As DocumentLock = acDocument.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, locked)
            Try
                Dim oBlockReference As BlockReference = oTransaction.GetObject(SymbolId, OpenMode.ForWrite)
                Dim oAttributeCollection As AttributeCollection = oBlockReference.AttributeCollection
                For Each oObjectID As ObjectId In oAttributeCollection
                    Dim oAttrRef As AttributeReference = oTransaction.GetObject(oObjectID, OpenMode.ForWrite)
                    If oAttrRef.Tag.ToUpperInvariant = AccessoryID.ToUpperInvariant Then
                        ' Set before the assignment, so a match whose write then fails still
                        ' counts as existing, and no text is added.
                        ExistID = True
                        oAttrRef.TextString = Text
                    End If
                Next
                oTransaction.Commit()
            Catch ex As Exception
                oTransaction.Abort()
            End Try
        End Using
        ' Checked after the Using block, so the add runs once this transaction has ended and
        ' the lock is released. A failure before any match also reaches here and adds a text.
        If ExistID = False Then
            AddAccessoryItemIDText(SymbolId, AccessoryIndex, Text, TextHeight, Show)
        End If

    End Sub
    Public Function IsValidOldSydmbol(SymbolID As ObjectId) As Boolean

    End Function
    ''' <summary>
    ''' Envelopes take the model value through their own writer, and other entities are written
    ''' directly. A polyline also passes the value to the matching polyline that
    ''' ConnectionProperties finds, after which that polyline's HyDrawSystem is refreshed.
    ''' </summary>
    Public Sub UpadateModelPropertyValue(oEntiy As Entity, PropSpec As PropertySpec)

        If IsEnvelope(oEntiy) = True Then
            UpadateEnvelopePropertyValue(oEntiy, PropSpec, strModelData)
        Else
            UpadatePropertyValue(oEntiy, PropSpec, strModelData)

            If TypeOf (oEntiy) Is Polyline Then
                Dim pLine As Polyline = ConnectionProperties.FindMatchingHandle(oEntiy.ObjectId)
                ' A null id means there is no matching polyline, so only the entity itself is
                ' updated.
                If pLine.ObjectId.IsNull = False Then
                    UpadatePropertyValue(pLine, PropSpec, strModelData)
                    'The symbol co-exist with HyDrawSystem
                    HyDrawObjectsManager.UpdateActiveHyDrawSystem(pLine.ObjectId, Nothing, Nothing)
                End If
            End If
        End If

    End Sub
    ''' <summary>
    ''' Same routing as the model writer, applied to the DesignData section.
    ''' </summary>
    Public Sub UpadateDesignPropertyValue(oEntiy As Entity, PropSpec As PropertySpec)

        If IsEnvelope(oEntiy) = True Then
            UpadateEnvelopePropertyValue(oEntiy, PropSpec, strDesignData)
        Else
            UpadatePropertyValue(oEntiy, PropSpec, strDesignData)
            If TypeOf (oEntiy) Is Polyline Then
                Dim pLine As Polyline = ConnectionProperties.FindMatchingHandle(oEntiy.ObjectId)
                If pLine.ObjectId.IsNull = False Then
                    UpadatePropertyValue(pLine, PropSpec, strDesignData)
                    'The symbol co-exist with HyDrawSystem
                    HyDrawObjectsManager.UpdateActiveHyDrawSystem(pLine.ObjectId, Nothing, Nothing)
                End If
            End If
        End If

    End Sub
    ''' <summary>
    ''' Internal properties go only to the entity itself or through its envelope writer; no
    ''' matching polyline is updated.
    ''' </summary>
    Public Sub UpadateInternalPropertyValue(oEntiy As Entity, PropSpec As PropertySpec)

        If IsEnvelope(oEntiy) = True Then
            UpadateEnvelopePropertyValue(oEntiy, PropSpec, strInternalProperties)
        Else
            UpadatePropertyValue(oEntiy, PropSpec, strInternalProperties)
        End If

    End Sub
End Class

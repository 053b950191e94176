Imports System.Xml
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports HyDrawSystem
Imports HyDrawSystem.Utilities
Imports HyDrawCAD2024_Utility
Imports ZalviNex_CommonFunction
Imports TalvaBex

Partial Public Class SymbolProperty

    ''' <summary>
    ''' Runs in one transaction under a protected auto-write lock, and any exception in the body
    ''' aborts it, so neither the Xrecord nor label changes made through TR are kept. addNew creates
    ''' labels for library rows the entity has never stored, UpdateDefinition rewrites the text of
    ''' labels already stored, and deleteUnused drops stored entries the library no longer lists.
    ''' </summary>
    Public Function RefreshDisplayProperty(ByVal SymbolId As ObjectId, ByVal CompType As String, ByVal DispPropsFromLibrary As DataTable, ByVal addNew As Boolean, ByVal UpdateDefinition As Boolean, ByVal deleteUnused As Boolean, Optional ByVal oDataInterfaceObject As Object = Nothing, Optional ByVal oDataInterfaceObjecthydrawgendata As Object = Nothing) As Boolean
        Dim oDisplayProperties As New DisplayProperties
        Dim oResultBuffer As ResultBuffer = Nothing
        Dim OldPropString As String = String.Empty

        If ObjSettingsutility Is Nothing Then ObjSettingsutility = CUtility.ReadData(acDocument)

        With ObjSettingsutility
            Dim acUnit As EnumUnitType = .DrawingUnit
            Dim ByeTextHeight As Double = .DisplayTextSize

            Dim FontHeight As Double = .DisplayTextSize

            ' Line spacing for new labels is 2.5 times the text size; with DisplayTextSize 2.5 the
            ' gap is 2.5 × 1.5 + 2.5 = 6.25 drawing units.
            Dim Gap As Double = FontHeight * 1.5 + FontHeight

            Dim RetHandle As String = String.Empty

            Using acDocumentLock As DocumentLock = acDocument.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
                Using TR As Transaction = oTransactionManager.StartTransaction
                    Try
                        Dim ent As Entity = TR.GetObject(SymbolId, OpenMode.ForWrite)

                        Dim acExtensionDictionary As DBDictionary = Nothing
                        If ent.ExtensionDictionary.IsNull Then
                            oResultBuffer = Nothing
                        Else
                            acExtensionDictionary = TR.GetObject(ent.ExtensionDictionary, OpenMode.ForRead)
                        End If
                        Dim oDispPropIdfromObject As ObjectId
                        Dim oDispPropfromObject As Xrecord
                        ' A missing DisplayProperty entry makes GetAt throw; that case is treated
                        ' as having no stored XML rather than as an error.
                        Try
                            oDispPropIdfromObject = acExtensionDictionary.GetAt(strDispProp)
                            oDispPropfromObject = TR.GetObject(oDispPropIdfromObject, OpenMode.ForRead)
                            oResultBuffer = oDispPropfromObject.Data
                        Catch ex As System.Exception
                            oResultBuffer = Nothing
                        End Try
                        Dim strXML As String = GetPropertiesXMLStringFromEntity(ent)

                        Dim oxmlNode As XmlNode = Nothing
                        OldPropString = GetStrFromBuffer(oResultBuffer)
                        Dim HiddenPropString As Collection
                        HiddenPropString = New Collection
                        Dim VisiblePropString As Collection
                        VisiblePropString = New Collection
                        ' The output XML is built as plain text: library entries first in table
                        ' order, then leftover stored entries, then the closing tag.
                        Dim DispPropString As String = "<DisplayProperties>"

                        Dim isEnvelopeSymbol As Boolean = False
                        If IsEnvelope(ent) = True Then isEnvelopeSymbol = True
                        If OldPropString <> String.Empty Then

                            Dim oDocumentold As XmlDocument = New XmlDocument
                            ' If the stored text is not well-formed, the parse failure is
                            ' swallowed and the document stays empty, so every stored entry is
                            ' ignored and each library property counts as new.
                            Try
                                oDocumentold.LoadXml(OldPropString)
                            Catch exMsg As System.Exception

                            End Try
                            If oDocumentold.ChildNodes.Count > 0 Then
                                ' Each child of the root is rebuilt with only its InternalName and
                                ' DisplayName attributes plus its inner XML; a child lacking
                                ' either attribute throws and aborts the whole refresh.
                                For Pcount As Integer = 0 To oDocumentold.ChildNodes.Item(0).ChildNodes.Count - 1 Step 1
                                    Dim PropInternalName As String = oDocumentold.ChildNodes.Item(0).ChildNodes.Item(Pcount).Attributes(strInternalName).Value
                                    Dim PropDispName As String = oDocumentold.ChildNodes.Item(0).ChildNodes.Item(Pcount).Attributes(strDisplayName).Value
                                    Dim PropString As String = "<DisplayProperty"
                                    PropString = PropString & " InternalName = " & ChrW(34) & PropInternalName & ChrW(34)
                                    PropString = PropString & " DisplayName = " & ChrW(34) & ReplaceSpecialCharatersInXmlString(PropDispName) & ChrW(34)
                                    PropString = PropString & ">"
                                    oxmlNode = oDocumentold.ChildNodes.Item(0).ChildNodes.Item(Pcount)
                                    PropString = PropString & oxmlNode.InnerXml
                                    PropString = PropString & "</DisplayProperty>"
                                    ' Entries for which the visibility check returns True go into
                                    ' HiddenPropString and the rest into VisiblePropString, both
                                    ' keyed by internal name; a repeated internal name makes
                                    ' Collection.Add throw and aborts the refresh.
                                    If isEnvelopeSymbol Then
                                        If IsEnvelopePropertyVisible(ent, PropInternalName) Then
                                            HiddenPropString.Add(PropString, PropInternalName)
                                        Else
                                            VisiblePropString.Add(PropString, PropInternalName)
                                        End If
                                    Else
                                        If IsPropertyVisible(PropInternalName, ent, TR) Then
                                            HiddenPropString.Add(PropString, PropInternalName)
                                        Else
                                            VisiblePropString.Add(PropString, PropInternalName)
                                        End If
                                    End If

                                Next
                            End If
                            oDocumentold = Nothing
                        End If
                        ' New labels are stacked below the existing ones: the nth new label is
                        ' offset by Gap × (existing count + n). With Gap 6.25 and three existing
                        ' labels, the first new one lands at 6.25 × 4 = 25 and the second at
                        ' 31.25.
                        Dim TotalPropCount As Integer = ReadDisplayProperties(ent).Count
                        Dim PropCount As Integer = 1
                        Dim oInternalNamesStringFromlibrary As Collection = New Collection

                        Dim oAllDispProperties As DataTable
                        ' Port components read display-property metadata from a port data source
                        ' and all others from a component source; a caller-supplied data object is
                        ' reused both for this lookup and for value formatting below.
                        If CompType.ToUpperInvariant = "PORT" Then
                            If oDataInterfaceObject Is Nothing Then
                                oDataInterfaceObject = New ExternalPortData
                            End If
                            oAllDispProperties = oDataInterfaceObject.GetPortDisplayPropertyWithUnitCategory
                        Else
                            If oDataInterfaceObject Is Nothing Then
                                oDataInterfaceObject = New ComponentData
                            End If
                            oAllDispProperties = oDataInterfaceObject.GetDisplayPropertyWithUnitCategory()
                        End If

                        For PropsFromLibrary As Integer = 0 To DispPropsFromLibrary.Rows.Count - 1
                            ' Column 1 of the library table holds the internal name and column 2
                            ' the display name; a repeated internal name in the table makes the
                            ' keyed Add below throw.
                            Dim InternalName As String = DispPropsFromLibrary.Rows(PropsFromLibrary).Item(1)
                            Dim PropDisplayName As String = DispPropsFromLibrary.Rows(PropsFromLibrary).Item(2)

                            oInternalNamesStringFromlibrary.Add(InternalName, InternalName)
                            Dim PropValuefromLibrary As String = String.Empty
                            Dim drSelected() As DataRow
                            ' Single quotes are doubled so a name such as O'Ring does not break
                            ' the filter, and matches are ordered by PropIndex. With metadata the
                            ' value is formatted by the newer routine, otherwise by the older one;
                            ' RetHandle becomes the label text and PropValuefromLibrary the
                            ' element's inner XML.
                            drSelected = oAllDispProperties.Select("InternalName='" & InternalName.Replace("'", "''") & "'", "PropIndex ASC")
                            If drSelected.Length > 0 Then
                                RetHandle = GetDispPropValueNew(PropValuefromLibrary, InternalName, CompType, acUnit, strXML, drSelected, oDataInterfaceObject, ObjSettingsutility, oDataInterfaceObjecthydrawgendata)
                            Else
                                RetHandle = GetDispPropValue(PropValuefromLibrary, InternalName, CompType, acUnit, strXML, ObjSettingsutility, oDataInterfaceObjecthydrawgendata)
                            End If
                            Dim PropString As String = "<DisplayProperty"
                            PropString = PropString & " InternalName = " & ChrW(34) & InternalName & ChrW(34)
                            PropString = PropString & " DisplayName = " & ChrW(34) & ReplaceSpecialCharatersInXmlString(PropDisplayName) & ChrW(34)
                            PropString = PropString & ">"
                            PropString = PropString & PropValuefromLibrary & "</DisplayProperty>"
                            ' A library property the entity has never stored is written to the XML
                            ' only when addNew is set, so with addNew False it stays absent and is
                            ' treated as new again on the next run.
                            If (HiddenPropString.Contains(InternalName) = False And VisiblePropString.Contains(InternalName) = False) Then
                                If (addNew = True) Then
                                    ' Envelope labels are created inside this transaction and
                                    ' their handle is recorded on the polyline. Other symbols get
                                    ' a label placed at the stacked offset, and only those advance
                                    ' PropCount.
                                    If isEnvelopeSymbol Then
                                        Dim Spc = New PropertySpec(InternalName, PropDisplayName)
                                        Spc.Value = RetHandle
                                        Spc.Visible = True
                                        Dim strhandle As String = AddEnvelopeOtherDisplayText(TR, ent, Spc, ByeTextHeight)
                                        AddEnvelopeDisplayTextHandle(ent, InternalName, strhandle)
                                    Else
                                        AddDisplayPropertyTextEntity(ent.ObjectId, InternalName, RetHandle, ByeTextHeight, Gap * (TotalPropCount + PropCount), True, False, False)
                                        PropCount += 1
                                    End If
                                    DispPropString = DispPropString & PropString
                                End If
                            Else
                                ' Stored entries the library still lists are replaced by the
                                ' library's version of the XML. Only entries in HiddenPropString
                                ' also have their drawn text refreshed, and removing each key
                                ' leaves just the leftovers in the two collections.
                                If HiddenPropString.Contains(InternalName) Then
                                    DispPropString = DispPropString & PropString
                                    If UpdateDefinition Then
                                        If isEnvelopeSymbol Then
                                            UpdateEnvelopeDisplayText(ent.ObjectId, InternalName, RetHandle)
                                        Else
                                            UpdateDisplayText(ent.ObjectId, PropDisplayName, InternalName, RetHandle)
                                        End If
                                    End If
                                    HiddenPropString.Remove(InternalName)
                                Else
                                    DispPropString = DispPropString & PropString
                                    VisiblePropString.Remove(InternalName)
                                End If
                            End If

                        Next
                        ' Leftover HiddenPropString entries are always carried into the XML,
                        ' whatever deleteUnused says.
                        For HideProp As Integer = 1 To HiddenPropString.Count
                            DispPropString = DispPropString & HiddenPropString.Item(HideProp)
                        Next
                        ' Leftover VisiblePropString entries are either handed to the delete
                        ' routines and left out of the XML, or appended unchanged.
                        If deleteUnused = True Then
                            For UnusedProp As Integer = 1 To VisiblePropString.Count
                                If isEnvelopeSymbol Then
                                    DeleteEnvelopeDisplayText(ent.ObjectId, VisiblePropString.Item(UnusedProp))
                                Else
                                    DeleteDisplayPropertyText(VisiblePropString.Item(UnusedProp), ent.ObjectId)
                                End If
                            Next
                        Else
                            For VisibleProp As Integer = 1 To VisiblePropString.Count
                                DispPropString = DispPropString & VisiblePropString.Item(VisibleProp)
                            Next
                        End If
                        DispPropString = DispPropString & "</DisplayProperties>"
                        Dim acBuffer As ResultBuffer = GetBufferFromString(DispPropString, strDispProp)


                        ' The dictionary is created here if absent. The existing Xrecord is then
                        ' overwritten, or, when GetAt throws, a new one is created, registered
                        ' under DisplayProperty and added to the transaction.
                        If ent.ExtensionDictionary.IsNull Then
                            ent.UpgradeOpen()
                            ent.CreateExtensionDictionary()
                            ent.DowngradeOpen()
                        End If


                        acExtensionDictionary = TR.GetObject(ent.ExtensionDictionary, OpenMode.ForRead)
                        Try
                            oDispPropIdfromObject = acExtensionDictionary.GetAt(strDispProp)
                            oDispPropfromObject = TR.GetObject(oDispPropIdfromObject, OpenMode.ForRead)
                            oDispPropfromObject.UpgradeOpen()
                            oDispPropfromObject.Data = acBuffer
                            oDispPropfromObject.DowngradeOpen()
                        Catch ex As System.Exception
                            oDispPropfromObject = New Xrecord
                            oDispPropfromObject.Data = acBuffer

                            acExtensionDictionary.UpgradeOpen()
                            acExtensionDictionary.SetAt(strDispProp, oDispPropfromObject)
                            acExtensionDictionary.DowngradeOpen()

                            TR.AddNewlyCreatedDBObject(oDispPropfromObject, True)
                        End Try
                        ' The commit covers the Xrecord and any envelope labels created through
                        ' TR.
                        TR.Commit()
                        Return True
                    Catch ex As System.Exception
                        TR.Abort()
                    End Try
                End Using
            End Using
        End With

    End Function
    ''' <summary>
    ''' Erases only the first attribute whose tag matches the given name, ignoring case. If the id
    ''' is not a block reference or any step fails, the transaction is aborted and nothing is
    ''' erased.
    ''' </summary>
    Public Sub DeleteDisplayPropertyText(ByVal PropertyInternalName As String, ByVal SymbolId As ObjectId)
        Using Trans As Transaction = acDocument.Database.TransactionManager.StartTransaction
            Try
                Dim oSymbol As BlockReference = Trans.GetObject(SymbolId, OpenMode.ForRead)
                Dim oACollection As AttributeCollection = oSymbol.AttributeCollection

                For Each attributeId As ObjectId In oACollection
                    Dim AttRef As AttributeReference = Trans.GetObject(attributeId, OpenMode.ForRead)
                    If AttRef.Tag.ToUpperInvariant = PropertyInternalName.ToUpperInvariant Then
                        AttRef.UpgradeOpen()
                        AttRef.Erase()
                        AttRef.Dispose()
                        Exit For
                    End If
                Next
                Trans.Commit()
            Catch ex As System.Exception
                Trans.Abort()
            End Try
        End Using
    End Sub
    ''' <summary>
    ''' Looks up the text handle stored on the polyline for the internal name. It erases that DBText
    ''' only when the text's own back-reference equals the polyline's handle value as a decimal
    ''' string, so a text linked to a different envelope is left alone.
    ''' </summary>
    Public Function DeleteEnvelopeDisplayText(ByVal SymbolID As ObjectId, ByVal InternalName As String) As Boolean
        Dim deleted As Boolean = False
        Using trans As Transaction = acDocument.Database.TransactionManager.StartTransaction

            Try
                Dim ent As Polyline = trans.GetObject(SymbolID, OpenMode.ForRead)
                Dim DispTexthandle As String = GetEnvDisplayTextHandle(ent, InternalName)

                Dim DispTextId As ObjectId = GetObjectIDFromHandle(DispTexthandle)
                ' A handle that resolves to a null or erased id is skipped without error, and the
                ' transaction still commits.
                If Not DispTextId.IsNull And Not DispTextId.IsErased Then
                    Dim oDbText As DBText = trans.GetObject(DispTextId, OpenMode.ForWrite)
                    Dim envprophandle As String = GetEnvHandleOfDisplayText(oDbText)
                    If envprophandle = ent.Handle.Value().ToString Then
                        oDbText.Erase()
                        deleted = True
                    End If
                    oDbText.Dispose()
                End If
                trans.Commit()
            Catch ex As System.Exception
                trans.Abort()
            End Try
        End Using
        Return deleted
    End Function
    ''' <summary>
    ''' Expects the opening tag and its entries without the closing tag, which is appended here; a
    ''' string that still fails to parse yields False. The InternalName match is case-sensitive,
    ''' unlike the tag match in DeleteDisplayPropertyText.
    ''' </summary>
    Private Function IsPropertyExistinXML(ByVal InternalName As String, ByVal oXMLStr As String) As Boolean
        If Not oXMLStr = String.Empty Then
            oXMLStr = oXMLStr & "</DisplayProperties>"
            Dim oDocumentold As XmlDocument = New XmlDocument
            Dim oXMLDocument As XmlDocument = New XmlDocument
            Try
                oXMLDocument.LoadXml(oXMLStr)
            Catch exMsg As System.Exception

            End Try
            If oXMLDocument.ChildNodes.Count > 0 Then
                For Pcount As Integer = 0 To oXMLDocument.ChildNodes.Item(0).ChildNodes.Count - 1 Step 1
                    If InternalName = oXMLDocument.ChildNodes.Item(0).ChildNodes.Item(Pcount).Attributes(strInternalName).Value Then
                        Return True
                    End If
                Next
            End If
        End If
        Return False
    End Function
End Class

' Each public member either opens its own transaction on the document's database or works inside
' the caller's. Property data moves as XML packed into ResultBuffers (XmlFromBuffer and
' BufferFromXml) between the extension-dictionary Xrecords and the HyDrawSystem Properties
' collections. Display texts are linked both ways: the line's ConXdataAppName XData holds a
' DisplayText element mapping internal names to text handles, and each text's DisplayTextAppName
' XData names its line. GetOrCreateText is the hub for values: UpdateDisplayText,
' ShowHideDisplayText and RefreshDisplayText reach it to find or make a text and to record both
' links. After copying, RelinkDisplayTexts rewrites both links and resets each line's original
' handle.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry

Namespace Global.HyDrawCAD_Connections

    ''' <summary>
    ''' Reads and writes the properties of connection lines (the "VESTHyDraw" Xrecord, sections
    ''' InternalProperties, ModelData and DesignData of Property elements, as for symbols, and the
    ''' "DisplayProperty" Xrecord) and keeps their display texts: MText labels whose
    ''' "HyDrawConText" XData names the line (LineHandle) and the property shown (InternalName),
    ''' and whose handles the line's DisplayText element lists by internal name.
    ''' </summary>
    Public Class ConnectionProperties

        ''' <summary>
        ''' Key of the display-definition Xrecord in the line's extension dictionary, distinct from
        ''' the ConXdataAppName key that holds the property sections.
        ''' </summary>
        Private Const strDispProp As String = "DisplayProperty"
        ''' <summary>
        ''' ItemID is the fallback internal name. Texts without an InternalName attribute and an
        ''' empty name in ShowHideDisplayText map to it, and GetHandleOfDisplayText prefers its
        ''' text.
        ''' </summary>
        Private Const strItemID As String = "ItemID"
        ''' <summary>
        ''' Instance members reach the database only through this document; FindMatchingHandle,
        ''' being Shared, takes the database from the ID instead.
        ''' </summary>
        Private ReadOnly acDocument As Document

        Public Sub New(ByVal oDocument As Document)
            acDocument = oDocument
        End Sub

#Region "Validity"
        Public Function IsValidConnectionLine(ByVal oEntity As Entity) As Boolean
            Return ConnectionsManager.IsConnectionLine(oEntity)
        End Function

        Public Function IsValidConnectionDisplayText(ByVal oEntity As Entity) As Boolean
            ' Only the presence of the XData is checked, not its content.
            Return TypeOf oEntity Is MText AndAlso oEntity.GetXDataForApplication(DisplayTextAppName) IsNot Nothing
        End Function

        ''' <summary>
        ''' The other connection line drawn from the same original line (same ComponentHandleStr
        ''' SymbolID), or a polyline outside the database (Null ObjectId) when there is none.
        ''' </summary>
        Public Shared Function FindMatchingHandle(ByVal oLineID As ObjectId) As Polyline
            ' Shared, so the database comes from the ID rather than from acDocument.
            Dim db As Database = oLineID.Database
            Using acTrans As Transaction = db.TransactionManager.StartOpenCloseTransaction()
                Dim oLine As Entity = acTrans.GetObject(oLineID, OpenMode.ForRead)
                Dim strOriginal As String = GetOriginalHandle(oLine)
                Dim oOwner As BlockTableRecord = acTrans.GetObject(oLine.OwnerId, OpenMode.ForRead)
                ' Only the space that owns the line is searched, so a twin in another block or
                ' layout is not found.
                For Each oId As ObjectId In oOwner
                    If oId = oLineID OrElse oId.IsErased Then Continue For
                    Dim oOther As Polyline = TryCast(acTrans.GetObject(oId, OpenMode.ForRead), Polyline)
                    ' The first match in the owner's order is returned; other candidates are not
                    ' examined.
                    If oOther IsNot Nothing AndAlso ConnectionsManager.IsConnectionLine(oOther) AndAlso GetOriginalHandle(oOther) = strOriginal Then Return oOther
                Next
            End Using
            ' Callers tell no-match by this polyline's ObjectId being Null, since it is never
            ' added to a database.
            Return New Polyline()
        End Function

        ''' <summary>The handle the line was drawn with, from its ComponentHandleStr XData.</summary>
        Private Shared Function GetOriginalHandle(ByVal oLine As Entity) As String
            Dim oDoc As XDocument = XmlFromBuffer(oLine.GetXDataForApplication(ComponentHandleAppName))
            ' A line without ComponentHandle XData counts as drawn with its own current handle, as
            ' decimal text of Handle.Value: handle 2A1 gives "673".
            If oDoc Is Nothing Then Return oLine.Handle.Value.ToString()
            ' Only the first SymbolID element anywhere in the document counts.
            Return oDoc.Descendants("SymbolID").First().Value
        End Function
#End Region

#Region "Properties"
        ''' <summary>
        ''' Returns Nothing when the entity has no extension dictionary or no entry under the key,
        ''' so callers supply an empty document (ReadDisplayXml, SavePropertyValue) or pass Nothing
        ''' on, which ReadSection treats as no data.
        ''' </summary>
        Private Function ReadPropertiesXml(ByVal acTrans As Transaction, ByVal oEntity As Entity, ByVal strKey As String) As XDocument
            If oEntity.ExtensionDictionary.IsNull Then Return Nothing
            Dim oDict As DBDictionary = acTrans.GetObject(oEntity.ExtensionDictionary, OpenMode.ForRead)
            If Not oDict.Contains(strKey) Then Return Nothing
            Dim oXrec As Xrecord = acTrans.GetObject(oDict.GetAt(strKey), OpenMode.ForRead)
            Return XmlFromBuffer(oXrec.Data)
        End Function

        Private Sub WriteXrecord(ByVal acTrans As Transaction, ByVal oEntity As Entity, ByVal strKey As String, ByVal oData As ResultBuffer)
            ' The dictionary is created on demand; creating it needs the entity open for write,
            ' hence the upgrade first.
            If oEntity.ExtensionDictionary.IsNull Then
                If Not oEntity.IsWriteEnabled Then oEntity.UpgradeOpen()
                oEntity.CreateExtensionDictionary()
            End If
            Dim oDict As DBDictionary = acTrans.GetObject(oEntity.ExtensionDictionary, OpenMode.ForWrite)
            ' An existing Xrecord's data is replaced whole, so callers pass the complete document,
            ' not a fragment.
            If oDict.Contains(strKey) Then
                Dim oXrec As Xrecord = acTrans.GetObject(oDict.GetAt(strKey), OpenMode.ForWrite)
                oXrec.Data = oData
            Else
                Dim oXrec As New Xrecord With {.Data = oData}
                oDict.SetAt(strKey, oXrec)
                ' The new Xrecord must be added to the transaction to be committed with the
                ' dictionary entry.
                acTrans.AddNewlyCreatedDBObject(oXrec, True)
            End If
        End Sub

        ''' <summary>
        ''' Adds the section's Property elements into the given collection and returns that
        ''' collection, so a caller can pass a fresh Properties and look up one item. The section
        ''' name matches case-insensitively here; SavePropertyValue finds it by exact name.
        ''' </summary>
        Private Shared Function ReadSection(ByVal oDoc As XDocument, ByVal strSection As String, ByVal oProperties As HyDrawSystem.Properties) As HyDrawSystem.Properties
            If oDoc Is Nothing Then Return oProperties
            Dim oSection As XElement = oDoc.Root.Elements().FirstOrDefault(Function(x) String.Equals(x.Name.LocalName, strSection, StringComparison.OrdinalIgnoreCase))
            If oSection Is Nothing Then Return oProperties
            For Each oNode As XElement In oSection.Elements()
                Dim oSpec As New HyDrawSystem.PropertySpec(CStr(oNode.Attribute("InternalName")), CStr(oNode.Attribute("DisplayName")), CStr(oNode.Attribute("Value")))
                ' A missing or unparsable attribute leaves TryParse's failure result, 0 or False,
                ' in the spec: SortKey="x" gives SortKey 0.
                Integer.TryParse(CStr(oNode.Attribute("SortKey")), oSpec.SortKey)
                Integer.TryParse(CStr(oNode.Attribute("DataType")), oSpec.Datatype)
                Integer.TryParse(CStr(oNode.Attribute("UnitCategory")), oSpec.UnitCategory)
                Boolean.TryParse(CStr(oNode.Attribute("DisplayInDrawing")), oSpec.Displayable)
                oProperties.AddProperty(oSpec)
            Next
            Return oProperties
        End Function

        ''' <summary>Adds or replaces one Property element of a section of the line's Xrecord.</summary>
        Private Sub SavePropertyValue(ByVal acTrans As Transaction, ByVal oEntity As Entity, ByVal strSection As String, ByVal oSpec As HyDrawSystem.PropertySpec)
            ' A line with no Xrecord yet starts from an empty root, so the first save creates the
            ' whole document.
            Dim oDoc As XDocument = If(ReadPropertiesXml(acTrans, oEntity, ConXdataAppName), New XDocument(New XElement(strRootElement)))
            Dim oSection As XElement = oDoc.Root.Element(strSection)
            If oSection Is Nothing Then
                oSection = New XElement(strSection)
                oDoc.Root.Add(oSection)
            End If
            ' Internal names match case-sensitively here, unlike the display-text lookups, which
            ' ignore case.
            Dim oNode As XElement = oSection.Elements().FirstOrDefault(Function(x) CStr(x.Attribute("InternalName")) = oSpec.InternalName)
            ' Display name, sort key, data type, unit category and display flag are written only
            ' when the element is created; later saves change only Value.
            If oNode Is Nothing Then
                oNode = New XElement("Property", New XAttribute("InternalName", oSpec.InternalName), New XAttribute("DisplayName", oSpec.Name),
                                     New XAttribute("SortKey", oSpec.SortKey), New XAttribute("DataType", oSpec.Datatype),
                                     New XAttribute("UnitCategory", oSpec.UnitCategory), New XAttribute("DisplayInDrawing", oSpec.Displayable))
                oSection.Add(oNode)
            End If
            ' A Nothing value is stored as an empty string.
            oNode.SetAttributeValue("Value", If(oSpec.Value, String.Empty).ToString())
            WriteXrecord(acTrans, oEntity, ConXdataAppName, BufferFromXml(oDoc, ConXdataAppName))
        End Sub

        Friend Sub SaveInternalProperty(ByVal acTrans As Transaction, ByVal oEntity As Entity, ByVal oSpec As HyDrawSystem.PropertySpec)
            SavePropertyValue(acTrans, oEntity, "InternalProperties", oSpec)
        End Sub

        Public Function GetPropValue(ByVal acTrans As Transaction, ByVal oEntity As Entity, ByVal InternalName As String, ByVal SectionName As String) As String
            ' The fresh Properties is filled from one section only, so the name is sought in that
            ' section alone.
            Dim oSpec As HyDrawSystem.PropertySpec = ReadSection(ReadPropertiesXml(acTrans, oEntity, ConXdataAppName), SectionName, New HyDrawSystem.Properties).Item(InternalName)
            If oSpec Is Nothing Then Return String.Empty
            Return oSpec.Value
        End Function

        Public Sub UpadateInternalPropertyValue(ByVal oEntity As Entity, ByVal oSpec As HyDrawSystem.PropertySpec)
            ' The entity is reopened for write by its ObjectId in this method's own transaction,
            ' so the caller's copy need not be open for write.
            Using acTrans As Transaction = acDocument.Database.TransactionManager.StartTransaction()
                SavePropertyValue(acTrans, acTrans.GetObject(oEntity.ObjectId, OpenMode.ForWrite), "InternalProperties", oSpec)
                acTrans.Commit()
            End Using
        End Sub

        ''' <summary>Sets the line's ConnectionType, in its Xrecord and in its XData.</summary>
        Public Sub UpadateConnectionType(ByVal oLineID As ObjectId, ByVal strConnType As String)
            Using acTrans As Transaction = acDocument.Database.TransactionManager.StartTransaction()
                Dim oLine As Entity = acTrans.GetObject(oLineID, OpenMode.ForWrite)
                ' ConnectionType is kept twice, in the Xrecord's InternalProperties and as a
                ' Property element directly under the root of the line's ConXdataAppName XData;
                ' both are written in this one transaction and commit together.
                SavePropertyValue(acTrans, oLine, "InternalProperties", New HyDrawSystem.PropertySpec("ConnectionType", "Connection Type", strConnType))
                Dim oDoc As XDocument = XmlFromBuffer(oLine.GetXDataForApplication(ConXdataAppName))
                ' Only Property elements that are direct children of the XData root are searched.
                Dim oNode As XElement = oDoc.Root.Elements("Property").FirstOrDefault(Function(x) CStr(x.Attribute("InternalName")) = "ConnectionType")
                If oNode Is Nothing Then
                    oNode = New XElement("Property", New XAttribute("InternalName", "ConnectionType"), New XAttribute("DisplayName", "Connection Type"))
                    oDoc.Root.Add(oNode)
                End If
                oNode.SetAttributeValue("Value", strConnType)
                SetXData(oLine, BufferFromXml(oDoc, ConXdataAppName))
                acTrans.Commit()
            End Using
        End Sub

        ''' <summary>
        ''' Only the spec's Value is used; its names come from UpadateConnectionType's fixed ones.
        ''' </summary>
        Public Sub ChangeConnectionType(ByVal oLineID As ObjectId, ByVal oSpec As HyDrawSystem.PropertySpec)
            UpadateConnectionType(oLineID, oSpec.Value)
        End Sub

        ''' <summary>Stores the line's symbol type, physical connection and application.</summary>
        Public Sub ChangePhysicalConnectionProperties(ByVal acTrans As Transaction, ByVal oEntity As Entity, ByVal oSettings As Object, ByVal strSymbolType As String, ByVal strPhysicalConnection As String, ByVal strApplication As String)
            ' Each SavePropertyValue call reads and rewrites the whole Xrecord, so the three
            ' values are stored in three successive rewrites within the caller's transaction.
            SavePropertyValue(acTrans, oEntity, "InternalProperties", New HyDrawSystem.PropertySpec("SymbolType", "Symbol Type", strSymbolType))
            SavePropertyValue(acTrans, oEntity, "InternalProperties", New HyDrawSystem.PropertySpec("PhysicalConnection", "Physical Connection", strPhysicalConnection))
            SavePropertyValue(acTrans, oEntity, "InternalProperties", New HyDrawSystem.PropertySpec("Application", "Application", strApplication))
        End Sub

        ''' <summary>Fills the model connection from the line's Xrecords and display texts.</summary>
        Public Sub ReadData(ByVal oLine As Polyline, ByVal oConnection As HyDrawSystem.Connection)
            ' Only reads happen here, so the OpenClose transaction is never committed.
            Using acTrans As Transaction = acDocument.Database.TransactionManager.StartOpenCloseTransaction()
                Dim oDoc As XDocument = ReadPropertiesXml(acTrans, oLine, ConXdataAppName)
                ReadSection(oDoc, "InternalProperties", oConnection.InternalProperties)
                ReadSection(oDoc, "ModelData", oConnection.ModelData)
                ReadSection(oDoc, "DesignData", oConnection.DesignData)
                With oConnection
                    .ComponentType = "Connection"
                    ' ShapeID is the line's current handle as decimal text, not the original
                    ' handle kept in ComponentHandle.
                    .Symbol.ShapeID = oLine.Handle.Value.ToString()
                    If .InternalProperties.PropertyExists(strItemID) Then .Symbol.ItemID = .InternalProperties.Item(strItemID)
                    If .InternalProperties.PropertyExists("SymbolType") Then .Symbol.SymbolType = .InternalProperties.Item("SymbolType")
                    If .InternalProperties.PropertyExists("PhysicalConnection") Then .Symbol.PhysicalConnection = .InternalProperties.Item("PhysicalConnection")
                    ' Application takes the stored value as a string, where the other three fields
                    ' take the stored entry itself.
                    If .InternalProperties.PropertyExists("Application") Then .Application = CStr(.InternalProperties.Item("Application").Value)
                    .Symbol.ConnectionNet = ReadNetInfoData(oLine)
                    ' Visibility comes from the texts themselves: a defined display property with
                    ' no live text reads as hidden.
                    Dim oTexts As Dictionary(Of String, String) = GetDisplayTextHandles(oLine)
                    Dim oDisp As XDocument = ReadPropertiesXml(acTrans, oLine, strDispProp)
                    If oDisp IsNot Nothing Then
                        For Each oNode As XElement In oDisp.Root.Elements()
                            ' Attributes are read by position: the first is taken as the internal
                            ' name and the second as the display name, whatever they are called.
                            Dim strName As String = CStr(oNode.Attributes().First())
                            .Symbol.DisplayProperties.Add(strName, CStr(oNode.Attributes().ElementAt(1)), IsTextVisible(acTrans, oTexts, strName))
                        Next
                    End If
                End With
            End Using
        End Sub

        ''' <summary>
        ''' False when the name is not listed, its handle does not resolve or the text is erased;
        ''' otherwise the text entity's own Visible flag.
        ''' </summary>
        Private Function IsTextVisible(ByVal acTrans As Transaction, ByVal oTexts As Dictionary(Of String, String), ByVal strName As String) As Boolean
            If Not oTexts.ContainsKey(strName) Then Return False
            Dim oId As ObjectId = ConvertHandleToObjectID(oTexts(strName))
            Return Not oId.IsNull AndAlso Not oId.IsErased AndAlso CType(acTrans.GetObject(oId, OpenMode.ForRead), Entity).Visible
        End Function

        ''' <summary>The net name stored on the line (first string of its HyDrawNetInfo XData).</summary>
        Public Function ReadNetInfoData(ByVal oEntity As Entity) As String
            Dim oBuffer As ResultBuffer = oEntity.GetXDataForApplication("HyDrawNetInfo")
            If oBuffer Is Nothing Then Return String.Empty
            ' Only the first string value (code 1000) counts; the leading application-name entry
            ' has code 1001 and is passed over.
            For Each tv As TypedValue In oBuffer
                If tv.TypeCode = 1000 Then Return CStr(tv.Value)
            Next
            Return String.Empty
        End Function

        ''' <summary>
        ''' The display Xrecord is re-packed under ConXdataAppName; SaveDisplayProperties writes
        ''' such a buffer back, so the pair can carry display definitions from one line to another.
        ''' </summary>
        Public Function ReadDisplayPropertiesAsResultBuffer(ByVal oLine As Polyline) As ResultBuffer
            Using acTrans As Transaction = acDocument.Database.TransactionManager.StartOpenCloseTransaction()
                Dim oDoc As XDocument = ReadPropertiesXml(acTrans, oLine, strDispProp)
                If oDoc Is Nothing Then Return Nothing
                Return BufferFromXml(oDoc, ConXdataAppName)
            End Using
        End Function

        Public Sub SaveDisplayProperties(ByVal oLine As Polyline, ByVal oBuffer As ResultBuffer)
            ' Nothing means there is nothing to store, and the line is left as it is.
            If oBuffer Is Nothing Then Return
            Using acTrans As Transaction = acDocument.Database.TransactionManager.StartTransaction()
                WriteXrecord(acTrans, acTrans.GetObject(oLine.ObjectId, OpenMode.ForWrite), strDispProp, oBuffer)
                acTrans.Commit()
            End Using
        End Sub
#End Region

#Region "Display texts"
        Public Function ConvertHandleToObjectID(ByVal strHandle As String) As ObjectId
            Return HandleToObjectId(acDocument.Database, strHandle)
        End Function

        ''' <summary>Internal name to text handle, from the line's DisplayText element.</summary>
        Private Function GetDisplayTextHandles(ByVal oLine As Entity) As Dictionary(Of String, String)
            ' Keys ignore case, so a later attribute whose name differs from an earlier one only
            ' in case overwrites that entry.
            Dim oTexts As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
            Dim oDoc As XDocument = XmlFromBuffer(oLine.GetXDataForApplication(ConXdataAppName))
            ' Only the first DisplayText element anywhere in the XData is read.
            Dim oElement As XElement = If(oDoc Is Nothing, Nothing, oDoc.Descendants(strDisplayText).FirstOrDefault())
            If oElement IsNot Nothing Then
                For Each oAtt As XAttribute In oElement.Attributes()
                    oTexts(oAtt.Name.LocalName) = oAtt.Value
                Next
            End If
            Return oTexts
        End Function

        ''' <summary>Rewrites the line's DisplayText element through the given change.</summary>
        Private Sub ChangeDisplayTextHandles(ByVal oLine As Entity, ByVal oChange As Action(Of XElement))
            Dim oDoc As XDocument = XmlFromBuffer(oLine.GetXDataForApplication(ConXdataAppName))
            ' A line without ConXdataAppName XData is left untouched, so no link is recorded on
            ' it.
            If oDoc Is Nothing Then Return
            Dim oElement As XElement = oDoc.Descendants(strDisplayText).FirstOrDefault()
            If oElement Is Nothing Then
                oElement = New XElement(strDisplayText)
                oDoc.Root.Add(oElement)
            End If
            oChange(oElement)
            ' The whole XData is rewritten, carrying along its other elements such as the
            ' ConnectionType Property.
            SetXData(oLine, BufferFromXml(oDoc, ConXdataAppName))
        End Sub

        ''' <summary>The handle of the line's ItemID label, else of its first display text.</summary>
        Public Function GetHandleOfDisplayText(ByVal oLine As Polyline) As String
            Dim oTexts As Dictionary(Of String, String) = GetDisplayTextHandles(oLine)
            If oTexts.ContainsKey(strItemID) Then Return oTexts(strItemID)
            ' Without an ItemID entry, the first listed handle is taken in attribute order; an
            ' empty string when none is listed.
            Return If(oTexts.Values.FirstOrDefault(), String.Empty)
        End Function

        Public Function GetDisplayTextHandlesOld(ByVal oLine As Polyline) As Collection
            Dim oColl As New Collection
            For Each strHandle As String In GetDisplayTextHandles(oLine).Values
                oColl.Add(strHandle)
            Next
            Return oColl
        End Function

        Public Sub RemoveAllDisplayTextHandlesFromLine(ByVal oLine As Polyline)
            ' Clears the links on the line only; the texts and their own XData stay.
            ChangeDisplayTextHandles(oLine, Sub(x) x.RemoveAttributes())
        End Sub

        Private Function ReadTextXml(ByVal oText As Entity) As XElement
            Dim oDoc As XDocument = XmlFromBuffer(oText.GetXDataForApplication(DisplayTextAppName))
            ' A text with no XData gives an empty element, so attribute lookups yield Nothing
            ' rather than failing.
            If oDoc Is Nothing Then Return New XElement(strDisplayText)
            Return oDoc.Root
        End Function

        Public Function GetLineHandleOfDispText(ByVal oText As Entity) As String
            ' A text naming no line gives an empty string.
            Return If(CStr(ReadTextXml(oText).Attribute("LineHandle")), String.Empty)
        End Function

        Public Function GetLineHandleOfDispText(ByVal oTextID As ObjectId, ByVal acTrans As Transaction) As String
            Return GetLineHandleOfDispText(CType(acTrans.GetObject(oTextID, OpenMode.ForRead), Entity))
        End Function

        ''' <summary>Lists the text on the line under the internal name the text shows.</summary>
        Public Sub AddDisplayTextHandleinConLine(ByVal oLine As Entity, ByVal strTextHandle As String)
            Dim oTextID As ObjectId = ConvertHandleToObjectID(strTextHandle)
            If oTextID.IsNull Then Return
            Using acTrans As Transaction = acDocument.Database.TransactionManager.StartOpenCloseTransaction()
                ' A text without an InternalName is listed as the ItemID label.
                Dim strName As String = If(CStr(ReadTextXml(acTrans.GetObject(oTextID, OpenMode.ForRead)).Attribute("InternalName")), strItemID)
                ChangeDisplayTextHandles(oLine, Sub(x) x.SetAttributeValue(strName, strTextHandle))
            End Using
        End Sub

        ''' <summary>Names the line (by the handle it was drawn with) in the text's XData.</summary>
        Public Sub AddConXdataToDisplayText(ByVal acTrans As Transaction, ByVal oText As MText, ByVal oLine As Entity)
            Dim strName As String = If(CStr(ReadTextXml(oText).Attribute("InternalName")), strItemID)
            ' The line is named by its original handle, the key RelinkDisplayTexts matches on
            ' after copying.
            WriteTextXData(acTrans, oText, GetOriginalHandle(oLine), strName)
        End Sub

        Private Sub WriteTextXData(ByVal acTrans As Transaction, ByVal oText As Entity, ByVal strLineHandle As String, ByVal strName As String)
            ' XData can only be written under a registered application name, so registration comes
            ' before SetXData.
            RegisterApp(acTrans, acDocument.Database, DisplayTextAppName)
            ' The text's XData is replaced whole, so a Location attribute written by
            ' InsertTextModifiedXData does not survive this call.
            Dim oDoc As New XDocument(New XElement(strDisplayText, New XAttribute("LineHandle", strLineHandle), New XAttribute("InternalName", strName)))
            SetXData(oText, BufferFromXml(oDoc, DisplayTextAppName))
        End Sub

        ''' <summary>
        ''' After lines and their texts were copied, joins each copied text to the copied line it
        ''' names: the line lists the new text, the text names the new line, and the line now counts
        ''' its own handle as the one it was drawn with.
        ''' </summary>
        Public Sub ChangeDisplayTextHandleOfConnectionLines(ByVal oLineIDs As IdMapping, ByVal oTextIDs As IdMapping)
            ' IdPair.Value is the copy's ID, so only the copies are relinked; the source objects
            ' are not touched.
            RelinkDisplayTexts(oLineIDs.Cast(Of IdPair)().Select(Function(p) p.Value), oTextIDs.Cast(Of IdPair)().Select(Function(p) p.Value))
        End Sub

        ''' <summary>The same, with the copies keyed by the handles of what they were copied from.</summary>
        Public Sub ChangeDisplayTextHandleOfConnectionLines_New(ByVal oLineIDs As Dictionary(Of String, ObjectId), ByVal oTextIDs As Dictionary(Of String, ObjectId))
            RelinkDisplayTexts(oLineIDs.Values, oTextIDs.Values)
        End Sub

        ''' <summary>
        ''' Matching works because a copied line still carries its source's original handle and
        ''' copied texts still name that handle. For a source drawn as 673 and copied to 900, the
        ''' texts naming 673 are listed on 900 and renamed to 900; then SetOriginalHandle makes 900
        ''' the copy's own original.
        ''' </summary>
        Private Sub RelinkDisplayTexts(ByVal oLineIDs As IEnumerable(Of ObjectId), ByVal oTextIDs As IEnumerable(Of ObjectId))
            Using acTrans As Transaction = acDocument.Database.TransactionManager.StartTransaction()
                RegisterApp(acTrans, acDocument.Database, ComponentHandleAppName)
                For Each oLineID As ObjectId In oLineIDs
                    Dim oLine As Entity = acTrans.GetObject(oLineID, OpenMode.ForWrite)
                    ' Read before the text loop and reset only after it, so every text is matched
                    ' against the value inherited from the source.
                    Dim strOriginal As String = GetOriginalHandle(oLine)
                    ' Each line scans all texts. A relinked text then names the new handle, so if
                    ' two copied lines share one original, the first line processed takes the
                    ' texts.
                    For Each oTextID As ObjectId In oTextIDs
                        Dim oText As Entity = acTrans.GetObject(oTextID, OpenMode.ForWrite)
                        If GetLineHandleOfDispText(oText) <> strOriginal Then Continue For
                        Dim strName As String = If(CStr(ReadTextXml(oText).Attribute("InternalName")), strItemID)
                        ChangeDisplayTextHandles(oLine, Sub(x) x.SetAttributeValue(strName, oText.Handle.Value.ToString()))
                        WriteTextXData(acTrans, oText, oLine.Handle.Value.ToString(), strName)
                    Next
                    SetOriginalHandle(acTrans, oLine)
                Next
                acTrans.Commit()
            End Using
        End Sub


        Friend Sub SetOriginalHandle(ByVal acTrans As Transaction, ByVal oLine As Entity)
            RegisterApp(acTrans, acDocument.Database, ComponentHandleAppName)
            ' Replaces the whole ComponentHandle XData with the line's current handle, making the
            ' line its own original.
            Dim oDoc As New XDocument(New XElement("ComponentHandle", New XElement("SymbolID", oLine.Handle.Value.ToString())))
            SetXData(oLine, BufferFromXml(oDoc, ComponentHandleAppName))
        End Sub

        ''' <summary>The text showing the property on the line, made at its middle when missing.</summary>
        Private Function GetOrCreateText(ByVal acTrans As Transaction, ByVal oLine As Polyline, ByVal strName As String) As MText
            Dim oTexts As Dictionary(Of String, String) = GetDisplayTextHandles(oLine)
            If oTexts.ContainsKey(strName) Then
                Dim oId As ObjectId = ConvertHandleToObjectID(oTexts(strName))
                ' A listed text whose handle does not resolve or that is erased is replaced by a
                ' new one, and the new handle overwrites the link.
                If Not oId.IsNull AndAlso Not oId.IsErased Then Return acTrans.GetObject(oId, OpenMode.ForWrite)
            End If
            ' A new text starts at the midpoint of the line; its other MText settings are left at
            ' their defaults.
            Dim oText As New MText With {.Location = GetLabelPoint(oLine)}
            Dim oOwner As BlockTableRecord = acTrans.GetObject(oLine.OwnerId, OpenMode.ForWrite)
            ' The text goes into the same space as the line, so the owner is opened for write to
            ' append it.
            oOwner.AppendEntity(oText)
            acTrans.AddNewlyCreatedDBObject(oText, True)
            ' Both links are set at once: the text names the line by its original handle and the
            ' line lists the text under the property's name.
            WriteTextXData(acTrans, oText, GetOriginalHandle(oLine), strName)
            ChangeDisplayTextHandles(oLine, Sub(x) x.SetAttributeValue(strName, oText.Handle.Value.ToString()))
            Return oText
        End Function

        Private Shared Function GetLabelPoint(ByVal oLine As Polyline) As Point3d
            ' Half the length is measured along the path, not between the ends: segments of 30 and
            ' 10 give the point 20 along the first segment.
            Return oLine.GetPointAtDist(oLine.Length / 2)
        End Function

        ''' <summary>Shows the value as the line's ItemID label.</summary>
        Public Sub ShowLabelValue(ByVal oLineID As ObjectId, ByVal strValue As String)
            UpdateDisplayText(oLineID, strItemID, strValue)
        End Sub

        Public Sub UpdateDisplayText(ByVal oEntity As Object, ByVal InternalName As String, ByVal oValue As Object)
            ' Accepts an ObjectId or an Entity; any other object fails the cast.
            Dim oLineID As ObjectId = If(TypeOf oEntity Is ObjectId, CType(oEntity, ObjectId), CType(oEntity, Entity).ObjectId)
            Using acTrans As Transaction = acDocument.Database.TransactionManager.StartTransaction()
                Dim oLine As Polyline = acTrans.GetObject(oLineID, OpenMode.ForWrite)
                ' Only Contents is set, so an existing text keeps its visibility, height and
                ' place.
                GetOrCreateText(acTrans, oLine, InternalName).Contents = If(oValue, String.Empty).ToString()
                acTrans.Commit()
            End Using
        End Sub

        Public Sub UpdateDisplayPropertyValue(ByVal oConnection As HyDrawSystem.Connection, ByVal oLineID As ObjectId, ByVal oSpec As HyDrawSystem.PropertySpec)
            ' Values of properties whose display is hidden are not written to the drawing.
            If oConnection.Symbol.DisplayProperties.PropertyVisible(oSpec.InternalName) Then UpdateDisplayText(oLineID, oSpec.InternalName, oSpec.Value)
        End Sub

        ''' <summary>Shows or hides the text of a property (a spec or its internal name; "" is the ItemID label).</summary>
        Public Sub ShowHideDisplayText(ByVal oEntity As Entity, ByVal oProperty As Object, ByVal bVisible As Boolean)
            ' A non-string argument is read late-bound through its InternalName member.
            Dim strName As String = If(TypeOf oProperty Is String, CStr(oProperty), CStr(oProperty.InternalName))
            If strName = String.Empty Then strName = strItemID
            ' An unlisted name yields a default pair whose Value is Nothing, and that Nothing is
            ' what gets converted.
            Dim oId As ObjectId = ConvertHandleToObjectID(GetDisplayTextHandles(oEntity).FirstOrDefault(Function(p) String.Equals(p.Key, strName, StringComparison.OrdinalIgnoreCase)).Value)
            ' Showing a property that has no text creates one holding its stored value. Sections
            ' are searched in order and the last one holding the name wins: a name in both
            ' ModelData and DesignData shows the DesignData value.
            If bVisible AndAlso oId.IsNull Then
                Dim strValue As String = String.Empty
                Using acTrans As Transaction = acDocument.Database.TransactionManager.StartOpenCloseTransaction()
                    Dim oDoc As XDocument = ReadPropertiesXml(acTrans, oEntity, ConXdataAppName)
                    For Each strSection As String In {"InternalProperties", "ModelData", "DesignData"}
                        Dim oSpec As HyDrawSystem.PropertySpec = ReadSection(oDoc, strSection, New HyDrawSystem.Properties).Item(strName)
                        If oSpec IsNot Nothing Then strValue = oSpec.Value
                    Next
                End Using
                UpdateDisplayText(oEntity.ObjectId, strName, strValue)
                Return
            End If
            ' Hiding a property that has no live text does nothing.
            If oId.IsNull OrElse oId.IsErased Then Return
            Using acTrans As Transaction = acDocument.Database.TransactionManager.StartTransaction()
                CType(acTrans.GetObject(oId, OpenMode.ForWrite), Entity).Visible = bVisible
                acTrans.Commit()
            End Using
        End Sub

        ''' <summary>Shows each listed property's current value in its text.</summary>
        Public Sub RefreshDisplayText(ByVal oLineID As ObjectId, Optional ByVal oHyDrawData As Object = Nothing, Optional ByVal oConnectionLineData As Object = Nothing)
            ' A fresh Connection ensures only this line's stored data feeds the texts.
            Dim oConnection As New HyDrawSystem.Connection
            Dim oTexts As Dictionary(Of String, String)
            Using acTrans As Transaction = acDocument.Database.TransactionManager.StartOpenCloseTransaction()
                Dim oLine As Polyline = acTrans.GetObject(oLineID, OpenMode.ForRead)
                ReadData(oLine, oConnection)
                oTexts = GetDisplayTextHandles(oLine)
            End Using
            ' Only properties that already have a text are refreshed. A name found in several
            ' sections is written once per section, each write in its own transaction, leaving the
            ' last, DesignData, value.
            For Each strName As String In oTexts.Keys
                For Each oProps As HyDrawSystem.Properties In {oConnection.InternalProperties, oConnection.ModelData, oConnection.DesignData}
                    If oProps.PropertyExists(strName) Then UpdateDisplayText(oLineID, strName, oProps.Item(strName).Value)
                Next
            Next
        End Sub

        Public Sub UpdateDisplayTextHeight(ByVal oLine As Polyline, ByVal InternalName As String, ByVal dHeight As Double)
            Dim oId As ObjectId = ConvertHandleToObjectID(GetDisplayTextHandles(oLine).FirstOrDefault(Function(p) String.Equals(p.Key, InternalName, StringComparison.OrdinalIgnoreCase)).Value)
            ' A property without a live text is skipped rather than created.
            If oId.IsNull OrElse oId.IsErased Then Return
            Using acTrans As Transaction = acDocument.Database.TransactionManager.StartTransaction()
                CType(acTrans.GetObject(oId, OpenMode.ForWrite), MText).TextHeight = dHeight
                acTrans.Commit()
            End Using
        End Sub

        ''' <summary>Moves the line's ItemID label back to the middle of the line.</summary>
        Public Sub UpdateLocationDisplayText(ByVal oEntity As Entity, ByVal acTrans As Transaction, Optional ByVal oMatrix As Object = Nothing, Optional ByVal b1 As Boolean = True, Optional ByVal b2 As Boolean = True, Optional ByVal oOther As Object = Nothing)
            Dim oLine As Polyline = TryCast(oEntity, Polyline)
            ' Entities that are not connection polylines are passed over.
            If oLine Is Nothing OrElse Not IsValidConnectionLine(oLine) Then Return
            Dim oId As ObjectId = ConvertHandleToObjectID(GetHandleOfDisplayText(oLine))
            If oId.IsNull OrElse oId.IsErased Then Return
            ' Only the ItemID label, or the first listed text when there is none, is moved; other
            ' texts stay in place.
            CType(acTrans.GetObject(oId, OpenMode.ForWrite), MText).Location = GetLabelPoint(oLine)
        End Sub

        ''' <summary>Moves every text of a trimmed line to its nearest point on the line.</summary>
        Public Sub UpdateLocationOfOtherDisplayTextAfterTrim(ByVal oLine As Polyline, ByVal acTrans As Transaction)
            For Each strHandle As String In GetDisplayTextHandles(oLine).Values
                Dim oId As ObjectId = ConvertHandleToObjectID(strHandle)
                If oId.IsNull OrElse oId.IsErased Then Continue For
                Dim oText As MText = acTrans.GetObject(oId, OpenMode.ForWrite)
                ' Extend is False, so the new point lies on the line as trimmed, not on its
                ' prolongation.
                oText.Location = oLine.GetClosestPointTo(oText.Location, False)
            Next
        End Sub

        Public Function GetOtherSideDisplayTextHandle(ByVal oTextID As ObjectId) As String
            Using acTrans As Transaction = acDocument.Database.TransactionManager.StartOpenCloseTransaction()
                Dim oBuffer As ResultBuffer = CType(acTrans.GetObject(oTextID, OpenMode.ForRead), Entity).GetXDataForApplication("OtherDisplayText")
                If oBuffer Is Nothing Then Return String.Empty
                Dim oValues() As TypedValue = oBuffer.AsArray()
                ' The first entry is the application name, so index 1 is the first stored value;
                ' an empty string when it is missing.
                Return If(oValues.Length > 1, CStr(oValues(1).Value), String.Empty)
            End Using
        End Function

        ''' <summary>True when the line's ItemID label lies nearer its start than its end.</summary>
        Public Sub GetDistanceFromDispProp(ByVal acTrans As Transaction, ByRef IsDistanceFromValid As Boolean, ByVal oLine As Polyline)
            ' IsDistanceFromValid is left untouched when there is no label, so the caller's
            ' initial value stands.
            Dim oId As ObjectId = ConvertHandleToObjectID(GetHandleOfDisplayText(oLine))
            If oId.IsNull OrElse oId.IsErased Then Return
            Dim pt As Point3d = CType(acTrans.GetObject(oId, OpenMode.ForRead), MText).Location
            ' Equal distances count as nearer the start.
            IsDistanceFromValid = oLine.StartPoint.DistanceTo(pt) <= oLine.EndPoint.DistanceTo(pt)
        End Sub
#End Region

    End Class

End Namespace

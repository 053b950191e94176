Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports System.Text
Imports System.IO
Imports Autodesk.AutoCAD.EditorInput
Imports System.Xml
Imports HyDrawCAD2024_Utility
Imports System.Xml.Serialization
Imports System.Windows.Forms
Imports HyDrawControls
Imports VestLocalization

''' <summary>
''' Keeps a title block's attribute tags, prompts and values as XML, a TitleProperties root with one
''' Property element per attribute carrying InternalName, DisplayName and Value, stored as UTF-8
''' binary-chunk XData under the application name in StrTitleBlock. SetXData and UpdateProperty
''' build the XML, register the application and write it through GetBufferFromString;
''' GetStrFromBuffer and PopulateAttributes reverse that path into parallel name and value arrays.
''' LoadDisplayFormatXML fills CompPropList, which IsVisible consults, so it must run first for
''' hiding to apply. Export and import move those arrays through two-line pipe-separated text files,
''' and UpdateProperty applies the imported dictionary to one block.
''' </summary>
Module PublicModule
    ''' <summary>
    ''' Settings from the last successful LoadDisplayFormatXML; stays Nothing if no settings file
    ''' was ever found.
    ''' </summary>
    Private dispSettings As DisplaySettings
    ''' <summary>
    ''' Registered application name for the XML XData; reads and writes both use it, so XData stored
    ''' under any other name is not found.
    ''' </summary>
    Private StrTitleBlock As String = "HyDrawTitleBlock"

    ''' <summary>
    ''' Display rules taken from the first Properties entry of the settings; while Nothing,
    ''' IsVisible treats every name as visible.
    ''' </summary>
    Private CompPropList() As oProperty
    ''' <summary>
    ''' Last XML string decoded from XData, shared by the export helper and UpdateProperty; each
    ''' overwrites it before using it.
    ''' </summary>
    Private xmlxData As String

    ''' <summary>
    ''' Loads the display settings that IsVisible filters by. The bare file name is tried first,
    ''' which File.Exists resolves against the process's current directory, then the same name under
    ''' CUtility.LocalSettingsPath. When neither exists nothing changes, so any earlier settings
    ''' stay in place.
    ''' </summary>
    Sub LoadDisplayFormatXML()

        Try

            'Load the attributes from the XML file
            Dim StrXMLFile As String

            ' step 1: Check to see if file exists in drawing file folder
            StrXMLFile = "HyDrawTitleBlockAttribute.xml"

            If Not File.Exists(StrXMLFile) Then
                Dim oUtils As CUtility = New CUtility
                StrXMLFile = oUtils.LocalSettingsPath & "\" & "HyDrawTitleBlockAttribute.xml"
                oUtils = Nothing
            End If
            If File.Exists(StrXMLFile) Then

                Dim SerializerDisp As XmlSerializer
                ' A file whose elements don't fit DisplaySettings makes Deserialize throw
                ' InvalidOperationException, which the outer Catch (AutoCAD exceptions only) does
                ' not handle, so it reaches the caller.
                SerializerDisp = New XmlSerializer(GetType(DisplaySettings))
                ' A FileStream is needed to read the XML document.
                ' Create a filestream that will read an XML file
                Dim fs As StreamReader
                fs = Nothing

                'Initialize the file stream with the XML document file path
                fs = New StreamReader(StrXMLFile)

                ' Call the Deserialize method and cast to the object type.
                Try
                    dispSettings = CType(SerializerDisp.Deserialize(fs), DisplaySettings)
                Finally
                    fs.Close()
                End Try

                ' Only the first Properties entry is used; an empty list makes the index throw,
                ' which the inner Catch swallows, leaving CompPropList as it was.
                If Not dispSettings.Properties Is Nothing Then
                    Try
                        CompPropList = dispSettings.Properties(0).DisplayProperty
                    Catch ex As System.Exception

                    End Try

                End If
            End If
        Catch ex As Autodesk.AutoCAD.Runtime.Exception

        End Try

    End Sub

    ''' <summary>
    ''' Parses the stored XML and fills AttName and AttValue in parallel with each Property's
    ''' InternalName and Value. Both arrays are resized to child count + 1 and filled from index 1,
    ''' so index 0 is never written. A hidden property leaves its slot unset instead of shifting
    ''' later ones: with three properties and the second hidden, entries sit at 1 and 3 and index 2
    ''' stays Nothing.
    ''' </summary>
    Public Sub PopulateAttributes(ByVal StrProperty As String, ByRef AttName() As String, ByRef AttValue() As String)

        ' Read extension property string from XML property string
        Dim StrPropValue As New XmlDocument

        Try
            ' Malformed XML or an empty string makes LoadXml throw; the method then returns with
            ' the caller's arrays untouched.
            StrPropValue.LoadXml(StrProperty)
        Catch ex As System.Exception
            Exit Sub
        End Try

        ' The document's first child is taken as the TitleProperties root, and each of its
        ' children must carry InternalName and Value attributes.
        If StrPropValue.ChildNodes.Item(0).ChildNodes.Count > 0 Then

            ' Preserve keeps whatever the caller's arrays already held at indexes that still fit.
            ReDim Preserve AttName(StrPropValue.ChildNodes.Item(0).ChildNodes.Count)
            ReDim Preserve AttValue(StrPropValue.ChildNodes.Item(0).ChildNodes.Count)

            Dim node As XmlNode
            Dim idx As Integer

            For idx = 0 To StrPropValue.ChildNodes.Item(0).ChildNodes.Count - 1
                node = StrPropValue.ChildNodes.Item(0).ChildNodes.Item(idx)

                If IsVisible(node.Attributes.GetNamedItem("InternalName").InnerText) Then
                    AttName(idx + 1) = node.Attributes.GetNamedItem("InternalName").InnerText
                    AttValue(idx + 1) = node.Attributes.GetNamedItem("Value").InnerText

                End If
            Next

        End If

    End Sub

    ''' <summary>
    ''' Gets the parallel name and value arrays for one block reference. A reference carrying this
    ''' application's XData is read from the stored XML, so values are those last written there; any
    ''' other reference is read live from its attribute references. Either way index 0 is left
    ''' unused and names hidden by IsVisible are skipped. Sets xmlxData as a side effect.
    ''' </summary>
    Public Sub GetAttributesOfTitleBlockForCommandMethodExportAttributes(ByVal acTrans As Transaction, ByVal blkRef As BlockReference, ByRef AttName() As String, ByRef AttValue() As String)
        Dim myResBuffer As ResultBuffer = blkRef.GetXDataForApplication(StrTitleBlock)

        Dim i As Integer

        'If there has Xdata(is title block), then execute code below
        If Not myResBuffer Is Nothing Then

            'Get the string from Xdata
            xmlxData = GetStrFromBuffer(myResBuffer)

            'Extract attribute name and value of the title block
            PopulateAttributes(xmlxData, AttName, AttValue)

        Else
            'Create Blocktable reference
            Dim acBTR As BlockTableRecord = acTrans.GetObject(blkRef.BlockTableRecord, OpenMode.ForRead)
            'Declare an AttributeCollection
            Dim attCol As AttributeCollection = blkRef.AttributeCollection
            'Declare an object of Attribute Reference
            'by looping through the Collection
            '#########################################################
            '####To extract attribute name and value of the title block
            '#########################################################
            Dim attRef As AttributeReference

            ' The arrays get attCol.Count + 1 slots; i starts at 1 and advances only for visible
            ' attributes, so visible ones are packed together and slots after the last stay
            ' Nothing.
            ReDim Preserve AttName(attCol.Count)
            ReDim Preserve AttValue(attCol.Count)

            i = 1
            For Each id As ObjectId In attCol
                attRef = acTrans.GetObject(id, OpenMode.ForRead)
                If IsVisible(attRef.Tag) Then
                    AttName(i) = attRef.Tag
                    AttValue(i) = attRef.TextString
                    i = i + 1
                End If
            Next
            acBTR.Dispose()
        End If

    End Sub

    ''' <summary>
    ''' Compares the name, ignoring case, with each entry's DisplayName and returns that entry's
    ''' IsVisible; the first match wins. Unmatched names, and every name when no settings are
    ''' loaded, count as visible. Callers pass attribute tags or InternalName values, so a rule
    ''' applies only where its DisplayName equals the tag, e.g. DisplayName "title" matches tag
    ''' "TITLE".
    ''' </summary>
    Public Function IsVisible(ByVal AttName As String) As Boolean
        'Check if XML file exists
        If Not IsNothing(CompPropList) Then
            For i As Integer = 0 To CompPropList.Length - 1
                If AttName.ToUpperInvariant = CompPropList(i).DisplayName.ToUpperInvariant Then
                    Return CompPropList(i).CheckStatus
                End If
            Next
        End If
        Return True

    End Function

    'Purpose: Convert String into ResultBuffer
    Public Function GetBufferFromString(ByVal Str As String, ByVal AppName As String) As ResultBuffer
        Dim byteLength As Integer
        Dim bytesDone As Integer
        Dim bytes() As Byte
        Dim byteArray() As Byte

        ' Builds XData as one regapp-name entry followed by the UTF-8 bytes of Str in order, split
        ' into binary chunks of at most 127 bytes that GetStrFromBuffer concatenates back. For 300
        ' bytes that gives chunks of 127, 127 and 46; an empty string yields only the regapp
        ' entry.
        Dim acResBuf As New ResultBuffer
        'create result buffer to add stuffs to
        'add appname the xdata belongs to
        acResBuf.Add(New TypedValue(DxfCode.ExtendedDataRegAppName, AppName))

        Dim enc As System.Text.UTF8Encoding
        enc = New System.Text.UTF8Encoding

        ReDim byteArray(126)
        bytesDone = 0

        'get the bytes
        bytes = enc.GetBytes(Str)

        ' the binary chunk xdata can only hold 127 bytes at once
        ' Loop through all the bytes and create 127-byte sections
        For i As Integer = 0 To (bytes.Length - 1) / 127
            ' The loop limit is a Double from "/" rounded to Integer, so the loop can run one pass
            ' more than needed; for 254 bytes it runs three times, but the third pass finds
            ' bytesDone = 254 and the guard below adds nothing. Full chunks are cut only while
            ' more than 127 bytes remain, so a tail of exactly 127 goes through the else branch.
            If bytesDone < bytes.Length - 127 Then
                Array.Copy(bytes, bytesDone, byteArray, 0, 127)
                acResBuf.Add(New TypedValue(DxfCode.ExtendedDataBinaryChunk, byteArray))
                bytesDone = bytesDone + 127

            Else
                ' data remaining is less than one full chunk -- copy the bytes we 
                ' still have
                If bytesDone < bytes.Length Then
                    byteLength = bytes.Length - bytesDone
                    ' The tail array is sized to exactly the remaining bytes, so the last chunk
                    ' carries no leftover zero bytes that would otherwise come back as NUL
                    ' characters in the decoded string.
                    ReDim byteArray(byteLength - 1)
                    Array.Copy(bytes, bytesDone, byteArray, 0, byteLength)
                    acResBuf.Add(New TypedValue(DxfCode.ExtendedDataBinaryChunk, byteArray))
                    bytesDone = bytesDone + 127
                End If

            End If
        Next
        Return acResBuf
    End Function

    ''' <summary>
    ''' Returns, as Object, the Prompt of the attribute definition in btr whose tag matches attRef's
    ''' tag ignoring case, or the tag itself when btr has no matching definition. Entities of the
    ''' block definition are opened through acTrans one by one until a match is found. An empty
    ''' prompt is returned as is, not replaced by the tag.
    ''' </summary>
    Public Function GetPromptString(ByVal acTrans As Transaction, ByVal btr As BlockTableRecord, ByVal attRef As AttributeReference)
        Dim attDef As AttributeDefinition

        ' If there is any attribute definition
        If btr.HasAttributeDefinitions = True Then

            ' Loop through all the block definition entries
            For Each id As ObjectId In btr
                Dim ent As Entity = acTrans.GetObject(id, OpenMode.ForRead)

                ' If it is an attribute definition
                If TypeOf ent Is AttributeDefinition Then
                    attDef = ent

                    ' If the attribute definition tag match with the attribute reference tag
                    If attDef.Tag.ToUpperInvariant = attRef.Tag.ToUpperInvariant Then

                        ' Get its prompt string
                        Return attDef.Prompt

                    End If
                End If
            Next
        End If

        ' Return its tag if the attribute is not found on the block table
        Return attRef.Tag
    End Function

    'Purpose: Convert ResultBuffer to String
    Public Function GetStrFromBuffer(ByVal myResBuffer As ResultBuffer) As String
        ' Reassembles the string written by GetBufferFromString: binary chunks are appended in
        ' buffer order and all other entries, such as the regapp name, are ignored. A buffer of
        ' Nothing, or one without chunks, gives String.Empty.
        Dim myTv As TypedValue
        Dim bytesDone As Integer
        Dim bytes() As Byte
        Dim byteArray() As Byte = Nothing

        If myResBuffer Is Nothing Then

            Return String.Empty

        End If

        '0 is the name of the application
        Dim cntr As Integer = 1

        Dim newLength As Integer
        Dim strValue As String = String.Empty

        Dim xdataEnum As ResultBufferEnumerator
        xdataEnum = myResBuffer.GetEnumerator
        While (xdataEnum.MoveNext)
            myTv = xdataEnum.Current
            ' Only concerned with binary chunks
            Try
                If (myTv.TypeCode = DxfCode.ExtendedDataBinaryChunk) Then
                    bytes = myTv.Value

                    ' cntr only tells the first chunk from later ones; after the first, the write
                    ' offset is the current array length, so chunks of 127 and 46 bytes land at
                    ' offsets 0 and 127 in a final array of 173 bytes.
                    If cntr = 1 Then
                        bytesDone = 0
                        cntr = 2
                    Else
                        bytesDone = byteArray.Length
                        cntr = cntr + 1
                    End If

                    ' Resize the array to hold the new bytes
                    newLength = bytesDone + bytes.Length - 1
                    ' newLength is an upper bound, hence the -1; Preserve keeps the bytes already
                    ' gathered.
                    ReDim Preserve byteArray(newLength)

                    ' Copy the new bytes to the end of the previous ones
                    bytes.CopyTo(byteArray, bytesDone)
                End If
            Catch ex As Autodesk.AutoCAD.Runtime.Exception

            End Try
        End While

        ' Convert the bytes to string
        If IsNothing(byteArray) = False Then
            strValue = ByteArrayToStr(byteArray)

        End If

        Return strValue

    End Function

    ''' <summary>
    ''' A default UTF8Encoding replaces invalid byte sequences with U+FFFD rather than throwing.
    ''' </summary>
    Public Function ByteArrayToStr(ByVal dBytes() As Byte) As String
        Dim enc As New System.Text.UTF8Encoding
        Return enc.GetString(dBytes)
    End Function


    ''' <summary>
    ''' Adds AppName to the drawing's registered application table if it is missing, inside oTrans.
    ''' AutoCAD rejects XData naming an unregistered application, so every writer here calls this
    ''' before assigning XData. GetObject on the table id opens it through the database's top
    ''' transaction, so one must be active.
    ''' </summary>
    Public Sub RegisterXDataApp(ByVal acDocument As Document, ByVal oTrans As Transaction, ByVal AppName As String)

        Dim acDocDb As Database = acDocument.Database
        Dim oRegAppTable As RegAppTable = acDocDb.RegAppTableId.GetObject(OpenMode.ForWrite)
        If oRegAppTable.Has(AppName) = False Then
            Dim oRegAppTableRecord As RegAppTableRecord = New RegAppTableRecord
            oRegAppTableRecord.Name = AppName
            oRegAppTable.Add(oRegAppTableRecord)
            oTrans.AddNewlyCreatedDBObject(oRegAppTableRecord, True)
        End If

    End Sub

    ''' <summary>
    ''' Returns the ids of all block references in the active drawing whose block name equals
    ''' TitleBlock, or Nothing when none match or the selection fails, since the function then falls
    ''' through to its default return. The document stays locked while selecting.
    ''' </summary>
    Public Function IsTitleBlockAvailable(ByVal TitleBlock As String) As ObjectId()
        '################################################################
        '#######This function is to find out whether TitleBlock -
        '#######is already in drawing file
        '################################################################
        'Create selection array
        Dim acDoc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Using acDoc.LockDocument(Autodesk.AutoCAD.ApplicationServices.DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)

            Dim typedValues(0) As TypedValue
            ' The single filter entry on DxfCode.BlockName matches references by the name of the
            ' block they insert.
            typedValues.SetValue(New TypedValue(DxfCode.BlockName, TitleBlock), 0)

            'Create a selection filter
            Dim selFilter As New SelectionFilter(typedValues)

            'Select objects with the selection filter
            Dim promptResult As PromptSelectionResult = acDoc.Editor().SelectAll(selFilter)

            'Create a selection set array
            Dim SSet As SelectionSet = promptResult.Value

            ' When nothing matches, SelectAll reports a status other than OK, which leads to the
            ' Nothing return.
            If promptResult.Status = PromptStatus.OK Then
                SSet = promptResult.Value()

                If Not SSet Is Nothing Then

                    Return SSet.GetObjectIds

                End If
            End If
        End Using

    End Function

    ''' <summary>
    ''' Writes two lines to a file the user picks: names joined with "|", then values joined with
    ''' "|", with no line break after the values. Index 0, which the arrays built above leave unset,
    ''' is written too, so each line starts with an empty field: names {Nothing, "TITLE", "DATE"}
    ''' become "|TITLE|DATE". Cancelling the dialog writes nothing.
    ''' </summary>
    Public Sub ExportAttributesToTextFile(ByVal AttName() As String, ByVal AttVal() As String)

        Dim SaveFileDialog As New SaveFileDialog

        Dim oRes As New ResManager
        SaveFileDialog.Title = oRes.GetString("SaveAs")
        SaveFileDialog.Filter = "text files (*.txt)|*.txt|All files (*.*)|*.*"
        SaveFileDialog.FileName = "HyDrawTitleBlockAttributes"

        If SaveFileDialog.ShowDialog = Windows.Forms.DialogResult.OK Then
            Dim SavePath As String = SaveFileDialog.FileName
            ' False overwrites an existing file instead of appending to it.
            Dim oSW As StreamWriter = New StreamWriter(SavePath, False)

            Dim StrAll As String = String.Empty

            For i As Integer = 0 To AttName.Length - 1

                If i = 0 Then
                    StrAll = StrAll & Convert.ToString(AttName(i))
                Else
                    StrAll = StrAll & "|" & Convert.ToString(AttName(i))
                End If

            Next

            StrAll = StrAll & Environment.NewLine

            For i As Integer = 0 To AttVal.Length - 1

                If i = 0 Then
                    StrAll = StrAll & Convert.ToString(AttVal(i))
                Else
                    StrAll = StrAll & "|" & Convert.ToString(AttVal(i))
                End If

            Next

            oRes = Nothing
            oSW.Write(StrAll)
            oSW.Close()

        End If

    End Sub

    ''' <summary>
    ''' Reads the first non-empty line containing "BLOCKNAME" (case-sensitive, anywhere in the line)
    ''' as names and the next line as values. Each name goes into ImportDict with the value at the
    ''' same position; a name already present keeps its first value. When a name equals BLOCKNAME in
    ''' any case, idArray receives the references of the block named by its value. Returns True
    ''' whenever the dialog is confirmed, even if no such line exists, and False on cancel.
    ''' </summary>
    Public Function ImportAttributesFromTextFile(ByRef idArray() As ObjectId, ByRef ImportDict As Dictionary(Of String, String)) As Boolean
        Dim OpenFileDialog As New OpenFileDialog

        OpenFileDialog.Title = "Select File"
        OpenFileDialog.Filter = "text files (*.txt)|*.txt|All files (*.*)|*.*"
        OpenFileDialog.FileName = "HyDrawTitleBlockAttributes"

        If OpenFileDialog.ShowDialog = Windows.Forms.DialogResult.OK Then

            Dim sList() As String = IO.File.ReadAllLines(OpenFileDialog.FileName)

            Dim sStr As String = String.Empty

            For i As Integer = 0 To sList.Length - 1


                sStr = sList(i)
                If Not sStr = String.Empty Then

                    If sStr.Contains("BLOCKNAME") Then
                        ' Split keeps empty fields, so the leading "|" written by the export gives
                        ' an empty first name, which becomes an empty-string key.
                        Dim sPropNameArray() As String = sStr.Split("|")

                        If i + 1 < sList.Length Then sStr = sList(i + 1) Else sStr = String.Empty
                        Dim sPropValueArray() As String = sStr.Split("|")

                        For j As Integer = 0 To sPropNameArray.Length - 1
                            If Not ImportDict.ContainsKey(sPropNameArray(j)) Then
                                Dim sPropValue As String = If(j < sPropValueArray.Length, sPropValueArray(j), String.Empty)
                                ImportDict.Add(sPropNameArray(j), sPropValue)

                                If sPropNameArray(j).ToUpperInvariant = "BLOCKNAME" Then
                                    Dim StrTBName As String = sPropValue

                                    idArray = IsTitleBlockAvailable(StrTBName)

                                End If

                            End If

                        Next
                        ' Only the first header line found is used; any later lines are ignored.
                        Exit For

                    End If

                End If

            Next

            Return True

        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Applies the imported dictionary to one title block reference in its own transaction under a
    ''' document lock. A reference with XData is updated through its stored XML: the matching
    ''' Property value is replaced, the matching attribute text set, and the XML written back. A
    ''' reference without XData gets its attribute texts set, then new XData built from all its
    ''' attributes. Only AutoCAD runtime exceptions abort; other exceptions propagate after Finally
    ''' disposes the transaction.
    ''' </summary>
    Public Sub UpdateProperty(ByVal TitleBlockObjId As ObjectId, ByVal ImportDict As Dictionary(Of String, String))


        Dim acDoc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument

        Using acDoc.LockDocument(Autodesk.AutoCAD.ApplicationServices.DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
            Dim trans As Transaction = acDoc.Database.TransactionManager.StartTransaction

            Try
                Dim blkRef As BlockReference = trans.GetObject(TitleBlockObjId, OpenMode.ForRead)
                Dim acBTR As BlockTableRecord = trans.GetObject(blkRef.BlockTableRecord, OpenMode.ForRead)
                Dim myResBuffer As ResultBuffer = blkRef.GetXDataForApplication(StrTitleBlock)

                '################################################################
                '#######This Part handles the title block######################
                '######which stores all the Properties in its XData############
                '################################################################

                If Not myResBuffer Is Nothing Then
                    xmlxData = GetStrFromBuffer(myResBuffer)
                Else
                    xmlxData = Nothing
                End If

                If Not xmlxData Is Nothing Then

                    Dim StrProperty As New XmlDocument

                    Try
                        StrProperty.LoadXml(xmlxData)
                    Catch ex As System.Exception
                        ' Leaving here passes through Finally, which disposes the transaction
                        ' without committing, so the drawing is not changed.
                        Exit Sub
                    End Try

                    'Check Every property/value in the dictionary file
                    For dictIndex As Integer = 0 To ImportDict.Count - 1

                        'xml node
                        Dim node As XmlNode

                        'Name of the property key from the Dictionary
                        Dim keyName As String = Nothing

                        ' The key at this position pairs with the value read through the indexer
                        ' further down.
                        Dim strTagPrompt As String = ImportDict.Keys.ElementAtOrDefault(dictIndex)


                        ' Case-sensitive, so only a key spelled exactly "BLOCKNAME" is skipped; it
                        ' names the block rather than an attribute.
                        If Not strTagPrompt = "BLOCKNAME" Then

                            'If the current property has value(Number>0)
                            If StrProperty.ChildNodes.Item(0).ChildNodes.Count > 0 Then

                                'Check each property which in the XML file
                                For idx As Integer = 0 To StrProperty.ChildNodes.Item(0).ChildNodes.Count - 1

                                    'Get the current Property
                                    node = StrProperty.ChildNodes.Item(0).ChildNodes.Item(idx)

                                    ' Check to see if Dictionary's Key is equal to current attribute internal name from XML
                                    If strTagPrompt = node.Attributes.GetNamedItem("InternalName").InnerText Then

                                        '########## so YES, it is match, then save the Key name of the Tag
                                        keyName = node.Attributes.GetNamedItem("InternalName").InnerText

                                        'Then Replace the current Prop Value from the XML file with the Prop value of the Dictionary
                                        StrProperty.ChildNodes.Item(0).ChildNodes.Item(idx).Attributes.GetNamedItem("Value").InnerText = ImportDict.Item(strTagPrompt)
                                        ' Only the first Property whose InternalName equals the
                                        ' key exactly, case included, is updated; a key matching
                                        ' none leaves keyName Nothing, and no attribute changes
                                        ' for it.
                                        Exit For

                                    End If

                                Next

                                ' If the XML file property include the dictionary key
                                If Not String.IsNullOrEmpty(keyName) Then
                                    'Using the Transaction to open the property block
                                    If Not blkRef.IsWriteEnabled Then blkRef.UpgradeOpen()

                                    For Each id As ObjectId In blkRef.AttributeCollection
                                        Dim attChild As AttributeReference = trans.GetObject(id, OpenMode.ForWrite)

                                        ' Unlike the InternalName match above, this tag comparison
                                        ' ignores case; only the first attribute reference with
                                        ' that tag is changed.
                                        If attChild.Tag.ToUpperInvariant = keyName.ToUpperInvariant Then

                                            If Not IsNothing(ImportDict.Item(strTagPrompt)) Then
                                                attChild.TextString = ImportDict.Item(strTagPrompt)
                                            Else
                                                attChild.TextString = String.Empty
                                            End If

                                            Exit For
                                        End If

                                    Next

                                End If

                            End If
                        End If

                    Next

                    'Update the Extension Data
                    RegisterXDataApp(acDoc, trans, StrTitleBlock)

                    'Create the result buffer for the XData
                    Dim rbSetData As ResultBuffer
                    ' InnerXml of the whole document is the updated TitleProperties XML, which
                    ' replaces the block's XData; IsWriteEnabled decides whether the block must be
                    ' upgraded and then downgraded around the write.
                    rbSetData = GetBufferFromString(StrProperty.InnerXml, StrTitleBlock)

                    If blkRef.IsWriteEnabled Then
                        blkRef.XData = rbSetData
                    Else
                        blkRef.UpgradeOpen()
                        blkRef.XData = rbSetData
                        blkRef.DowngradeOpen()
                    End If

                Else
                    '##################################################################
                    '########This is the title block without XData#####################
                    '########To store the Property in the XData of the Block###########
                    '##################################################################

                    For i As Integer = 0 To ImportDict.Count - 1

                        ' Empty values are skipped, so a blank field in the file leaves that
                        ' attribute's text unchanged; a Nothing value compares equal to "" and is
                        ' skipped as well.
                        If Not ImportDict.Values.ElementAt(i) = "" Then

                            'Update the TitleBlock's TextString
                            'Using the Transaction to open the property block

                            For Each id As ObjectId In blkRef.AttributeCollection
                                Dim attChild As AttributeReference = trans.GetObject(id, OpenMode.ForWrite)

                                ' The tag is upper-cased but the key is not, so only keys written
                                ' in upper case in the file match: key "TITLE" matches tag
                                ' "Title", key "Title" matches nothing.
                                If attChild.Tag.ToUpperInvariant = ImportDict.Keys.ElementAtOrDefault(i) Then

                                    If Not IsNothing(ImportDict.Values.ElementAt(i)) Then
                                        attChild.TextString = ImportDict.Values.ElementAt(i)
                                    Else
                                        attChild.TextString = String.Empty
                                    End If

                                    Exit For
                                End If

                            Next

                        End If

                    Next

                    'Update XData
                    Dim Str As String

                    'Start of the Property String
                    Str = "<TitleProperties>"

                    Try

                        ' Unlike SetXData, every attribute is written here, visible or not, with
                        ' its definition prompt as DisplayName; texts are read after the updates
                        ' above, so the new XML carries the imported values.
                        For Each id As ObjectId In blkRef.AttributeCollection
                            Dim attRef As AttributeReference = trans.GetObject(id, OpenMode.ForRead)
                            Dim strTagPrompt As String = GetPromptString(trans, acBTR, attRef)
                            Dim strTagValue As String = attRef.Tag

                            Str = Str & "<Property"
                            Str = Str & " InternalName = " & """" & System.Security.SecurityElement.Escape(strTagValue) & """"
                            Str = Str & " DisplayName = " & """" & System.Security.SecurityElement.Escape(strTagPrompt) & """"
                            Str = Str & " Value = " & """" & System.Security.SecurityElement.Escape(attRef.TextString) & """"
                            Str = Str & ">"
                            Str = Str & "</Property>"

                        Next
                        Str = Str & "</TitleProperties>"

                    Catch ex As Autodesk.AutoCAD.Runtime.Exception

                    End Try

                    'Update the Extension Data
                    RegisterXDataApp(acDoc, trans, StrTitleBlock)

                    'Create the result buffer for the XData
                    Dim rbSetData As ResultBuffer
                    rbSetData = GetBufferFromString(Str, StrTitleBlock)

                    If blkRef.IsWriteEnabled Then
                        blkRef.XData = rbSetData
                    Else
                        blkRef.UpgradeOpen()
                        blkRef.XData = rbSetData
                        blkRef.DowngradeOpen()
                    End If

                End If

                ' Commit makes the attribute and XData changes permanent; UpdateScreen then
                ' redraws the changed text.
                trans.Commit()

                acDoc.Editor.UpdateScreen()

            Catch ex As Autodesk.AutoCAD.Runtime.Exception

                trans.Abort()


            Finally
                trans.Dispose()
            End Try
        End Using

    End Sub

    'Set Xdata for Title block
    Public Function SetXData(ByRef blk As BlockReference, ByRef acTrans As Transaction, ByVal oDocument As Document)

        'Get all attributes of this block reference
        Dim attCol As AttributeCollection = blk.AttributeCollection
        ' Builds the TitleProperties XML from the visible attributes of blk, registers the
        ' application and replaces blk's XData, all inside the caller's transaction, which the
        ' caller must commit. The return value is never set, so callers get Nothing. A block with
        ' no visible attributes still gets XData holding an empty TitleProperties element.
        Dim acBTR As BlockTableRecord = acTrans.GetObject(blk.BlockTableRecord, OpenMode.ForRead)

        Dim attRef As AttributeReference
        Dim Str As String

        'Start of the Property String
        Str = "<TitleProperties>"

        Try

            For Each id As ObjectId In attCol
                attRef = acTrans.GetObject(id, OpenMode.ForRead)

                If IsVisible(attRef.Tag) Then
                    Dim strTagPrompt As String = GetPromptString(acTrans, acBTR, attRef)

                    Dim strTagValue As String = attRef.Tag


                    Str = Str & "<Property"
                    Str = Str & " InternalName = " & """" & System.Security.SecurityElement.Escape(strTagValue) & """"
                    Str = Str & " DisplayName = " & """" & System.Security.SecurityElement.Escape(strTagPrompt) & """"
                    Str = Str & " Value = " & """" & System.Security.SecurityElement.Escape(attRef.TextString) & """"
                    Str = Str & ">"
                    Str = Str & "</Property>"
                End If
            Next
            Str = Str & "</TitleProperties>"

        Catch ex As Autodesk.AutoCAD.Runtime.Exception

        End Try

        'Update the Extension Data
        RegisterXDataApp(oDocument, acTrans, StrTitleBlock)

        'Create the result buffer for the XData
        Dim rbSetData As ResultBuffer
        rbSetData = GetBufferFromString(Str, StrTitleBlock)

        ' The block's open mode is restored after writing, so a caller that opened it for read
        ' still holds it for read.
        If blk.IsWriteEnabled Then
            blk.XData = rbSetData
        Else
            blk.UpgradeOpen()
            blk.XData = rbSetData
            blk.DowngradeOpen()
        End If

    End Function

End Module

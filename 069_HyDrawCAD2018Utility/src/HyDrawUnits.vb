Imports System.IO
Imports System.Xml
Imports System.Xml.Serialization
Imports System.Text
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports HyDrawCAD2018_Utility.CUtility

''' <summary>
''' Keeps a drawing's unit categories in step with a local HyDrawUnits.xml settings file. The
''' constructor loads that file through XmlSerializer. It then prefers a copy stored as an Xrecord
''' named HyDrawUnitSettings, held in the extension dictionary of the drawing's named objects
''' dictionary, and seeds that copy from the file when it is absent. Saving runs the other way: the
''' Categories setter writes the file, then stores the same tree's XML text in the drawing as UTF-8
''' chunks of at most 127 bytes between "{" and "}" control strings, which the reader joins and
''' decodes as UTF-8. The nested Units, UnitCategory and Unit classes form the serialized tree, with
''' linear lookups and symbol repair for display.
''' </summary>
<ComClass(HyDrawUnits.ClassId, HyDrawUnits.InterfaceId, HyDrawUnits.EventsId)>
Public Class HyDrawUnits

    ''' <summary>
    ''' Fixed COM identities for the class, its interface and its events; COM clients locate the
    ''' type by these, so they must not change once registered.
    ''' </summary>
    Public Const ClassId = "B6A3B7C5-9CA7-4AE8-BB94-53F990A5676D"
    Public Const InterfaceId = "B8CC8040-5384-4959-9206-93844ADC7973"
    Public Const EventsId = "F2CF3625-09B5-4BFA-927C-6EB5B24D8625"

    ''' <summary>
    ''' The tree returned by Categories. ReadCategoryProperty replaces it wholesale, and it holds
    ''' no categories when the settings file could not be read and the drawing stores none.
    ''' </summary>
    Dim mvarUnitCategoriesProp As Units
    ''' <summary>
    ''' Full path of HyDrawUnits.xml in the local settings folder. ReadCategoryProperty and
    ''' ResetDocSettings read it, and SaveCategoryProperty overwrites it.
    ''' </summary>
    Dim mvarUnitCategoriesFile As String
    ''' <summary>
    ''' The document active at construction time. The Categories setter and a reset write to it,
    ''' while loading uses the document passed in.
    ''' </summary>
    Dim oDoc As Document
    ''' <summary>
    ''' Order matters: the file path must be set before a reset copies the file into the drawing.
    ''' The reset must also run before ReadCategoryProperty, so that when both refer to the same
    ''' drawing the load finds the freshly copied settings.
    ''' </summary>
    Sub New(ByVal acDoc As Document, Optional ByVal ResetUnit As Boolean = False)
        Dim util As New CUtility
        oDoc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        mvarUnitCategoriesFile = util.LocalSettingsPath & "\HyDrawUnits.xml"
        If ResetUnit Then ResetDocSettings(oDoc)
        ReadCategoryProperty(acDoc)
        util = Nothing
    End Sub
    ''' <summary>
    ''' Setting the value persists it at once. The whole tree is written to the settings file and
    ''' then copied into the active drawing, and file errors reach the caller.
    ''' </summary>
    Public Property Categories As Units
        Get
            Return mvarUnitCategoriesProp
        End Get
        Set(ByVal value As Units)
            mvarUnitCategoriesProp = value
            SaveCategoryProperty(mvarUnitCategoriesProp, oDoc)
        End Set
    End Property

    ''' <summary>
    ''' Category display names in array order; this assumes a tree with a category array is loaded,
    ''' since Nothing at either level raises an exception.
    ''' </summary>
    ReadOnly Property CateroryList() As String()
        Get
            Dim sList(mvarUnitCategoriesProp.UnitCategories.Length - 1) As String
            For i As Integer = 0 To mvarUnitCategoriesProp.UnitCategories.Length - 1
                sList(i) = mvarUnitCategoriesProp.UnitCategories(i).Name
            Next
            Return sList
        End Get
    End Property
    ''' <summary>
    ''' Returns the text stored under XRecordName, or an empty string when the named objects
    ''' dictionary has no extension dictionary or any step fails. A transaction is opened because
    ''' ObjectId.GetObject needs an active top transaction, and exceptions abort it instead of
    ''' propagating.
    ''' </summary>
    Private Shared Function ReadUnitSettings(ByVal Doc As Document, ByVal XRecordName As String) As String
        Dim strResult As String = String.Empty
        Using myTrans As Transaction = Doc.TransactionManager.StartTransaction
            Try
                Dim extDict As ObjectId = _
                    CType(Doc.Database.NamedObjectsDictionaryId.GetObject(OpenMode.ForRead), DBDictionary).ExtensionDictionary
                ' A drawing that never stored settings has no extension dictionary on its named
                ' objects dictionary.
                If extDict.IsNull = False Then
                    strResult = HyDrawUnits.ReadUnitDictionary(extDict.GetObject(OpenMode.ForRead), XRecordName)
                End If
                myTrans.Commit()
            Catch ex As Exception
                myTrans.Abort()
            End Try
        End Using
        Return strResult
    End Function
    ''' <summary>
    ''' Reads an Xrecord from any dictionary inside its own transaction, which is nested when called
    ''' from ReadUnitSettings. A missing entry makes GetAt throw, which is caught, so the result is
    ''' then an empty string.
    ''' </summary>
    Public Shared Function ReadUnitDictionary(ByVal DictionaryIn As DBDictionary, ByVal XRecordName As String) As String
        Dim strResult As String = String.Empty
        Using myTrans As Transaction = DictionaryIn.Database.TransactionManager.StartTransaction
            Try
                Dim myResBuffer As ResultBuffer = _
                        CType(DictionaryIn.GetAt(XRecordName).GetObject(OpenMode.ForRead), Xrecord).Data
                strResult = GetUnitStrFromBuffer(myResBuffer, XRecordName)
                myTrans.Commit()
            Catch ex As Exception
                myTrans.Abort()
            End Try
        End Using
        Return strResult
    End Function
    ''' <summary>
    ''' Rebuilds the stored text: items before the "{" control string are skipped, binary chunks
    ''' after it are appended in order, and collection stops at "}". Only the HyDrawUnitSettings
    ''' record is decoded; any other name yields an empty string.
    ''' </summary>
    Private Shared Function GetUnitStrFromBuffer(ByVal myResBuffer As ResultBuffer, ByVal XRecordName As String) As String
        Dim arrByte() As Byte
        Dim tmpByte() As Byte
        Dim intCopy As Integer
        Dim intStartIndex As Integer = 1
        Dim intStopIndex As Integer
        Dim strResult As String = String.Empty
        Dim Flag As Boolean
        For Each tmpTypeValue As TypedValue In myResBuffer
            If XRecordName = "HyDrawUnitSettings" Then
                ' Type code 102 is a control string, which carries the braces written by
                ' SaveDocUnitSetting.
                If tmpTypeValue.TypeCode = 102 Then
                    Select Case tmpTypeValue.Value
                        Case "{"
                            Flag = True
                        Case "}"
                            Exit For
                    End Select
                End If
                ' Both binary chunk code 310 and extended data chunk code 1004 are accepted;
                ' SaveDocUnitSetting writes 1004.
                If Flag = True And (tmpTypeValue.TypeCode = 310 Or tmpTypeValue.TypeCode = 1004) Then
                    tmpByte = CType(tmpTypeValue.Value, Byte())
                    ' intStartIndex only tells the first chunk from later ones: the first goes at
                    ' offset 0, each later one at the current length. With chunks of 127 and 50
                    ' bytes, the second is copied at 127 and the array grows to 177 bytes.
                    If intStartIndex = 1 Then
                        intCopy = 0
                        intStartIndex = 2
                    Else
                        intCopy = arrByte.Length
                        intStartIndex += 1
                    End If
                    intStopIndex = intCopy + tmpByte.Length - 1
                    ReDim Preserve arrByte(intStopIndex)
                    tmpByte.CopyTo(arrByte, intCopy)
                End If
            End If
        Next
        ' UTF-8 decoding matches the stored chunks, so characters such as ° or μ come back as
        ' written.
        If IsNothing(arrByte) = False Then strResult = ByteArrayToStr(arrByte)
        Try
            If XRecordName = "HyDrawUnitSettings" Then
                ' When the text does not open with an XML declaration, a leading "???" is dropped
                ' so the serializer sees XML from the first character.
                If strResult.StartsWith("<?") = False Then
                    If strResult.StartsWith("???") Then strResult = strResult.Remove(0, 3)
                End If
            End If
        Catch ex As Exception
        End Try
        Return strResult
    End Function
    ''' <summary>
    ''' Decodes as UTF-8, the encoding the stored chunks are written in.
    ''' </summary>
    Public Shared Function ByteArrayToStr(ByVal dBytes() As Byte) As String
        Dim utf As Encoding = New System.Text.UTF8Encoding
        Return utf.GetString(dBytes)
    End Function
    ''' <summary>
    ''' Deserializes the drawing's stored settings by writing the text to DocSettings.xml in the
    ''' local settings folder and reading it back with XmlSerializer, overwriting that file on each
    ''' call. Returns Nothing when nothing is stored or the XML does not deserialize; any other
    ''' failure is passed to the caller.
    ''' </summary>
    Private Shared Function GetDocUnitSetting(ByVal Doc As Document) As Units
        Try
            Dim DocUnitSetting As Units = Nothing
            Dim strDocUnitSetting As String = String.Empty
            Dim util As New CUtility
            Dim DocSettingFile As String = util.LocalSettingsPath & "\DocSettings.xml"
            strDocUnitSetting = ReadUnitSettings(Doc, "HyDrawUnitSettings")
            If strDocUnitSetting.Trim IsNot String.Empty Then
                Dim Writer As New StreamWriter(DocSettingFile)
                Writer.Write(strDocUnitSetting)
                Writer.Close()
                Dim reader As New StreamReader(DocSettingFile)
                Dim causes As XmlSerializer
                causes = New XmlSerializer(GetType(Units))
                ' A deserialization failure is swallowed and leaves DocUnitSetting as Nothing,
                ' which ReadCategoryProperty treats as no stored settings.
                Try
                    DocUnitSetting = CType(causes.Deserialize(reader), Units)
                Catch ex As Exception
                End Try
                reader.Close()
                causes = Nothing
                reader = Nothing
            End If
            Return DocUnitSetting
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Overwrites the drawing's stored copy with the settings file. The parse result is not
    ''' checked, so a parse failure here does not stop the copy.
    ''' </summary>
    Private Sub ResetDocSettings(ByVal acDoc As Document)
        Dim AppUnitSetting As Units = Nothing
        Dim serializer As XmlSerializer = New XmlSerializer(GetType(Units))
        Dim reader As StreamReader = Nothing
        Try
            reader = New StreamReader(mvarUnitCategoriesFile)
            AppUnitSetting = New Units()
            AppUnitSetting = CType(serializer.Deserialize(reader), Units)
            reader.Close()
            serializer = Nothing
            reader = Nothing
        Catch ex As Exception
        Finally
            If reader IsNot Nothing Then reader.Close()
        End Try
        SaveDocUnitSetting(AppUnitSetting, acDoc)
    End Sub
    ''' <summary>
    ''' Chooses the tree to expose: the settings file alone when acDoc is Nothing; otherwise the
    ''' drawing's stored copy, falling back to the file and seeding the drawing from it when none is
    ''' stored. A file error is shown in a message box and loading continues with an AppUnitSetting
    ''' of no categories.
    ''' </summary>
    Public Sub ReadCategoryProperty(ByVal acDoc As Document)
        Dim DocUnitSetting As Units = Nothing
        Dim AppUnitSetting As Units = Nothing
        Dim serializer As XmlSerializer = New XmlSerializer(GetType(Units))
        Dim fileName As String = mvarUnitCategoriesFile
        Dim reader As StreamReader = Nothing
        Try
            reader = New StreamReader(fileName)
            AppUnitSetting = New Units()
            AppUnitSetting = CType(serializer.Deserialize(reader), Units)
            reader.Close()
            serializer = Nothing
            reader = Nothing
        Catch ex As Exception
            MsgBox(ex.Message)
            AppUnitSetting = New Units With {.UnitCategories = New UnitCategory() {}}
        Finally
            If reader IsNot Nothing Then reader.Close()
        End Try

        If acDoc Is Nothing Then
            mvarUnitCategoriesProp = New Units()
            mvarUnitCategoriesProp = AppUnitSetting
            Exit Sub
        End If
        Try
            DocUnitSetting = GetDocUnitSetting(acDoc)
        Catch
            mvarUnitCategoriesProp = AppUnitSetting
            Exit Sub
        End Try
        ' No stored copy: the drawing is seeded from the settings file, and a failure there is
        ' ignored so the file's tree is still used.
        If DocUnitSetting Is Nothing Then
            Try
                SaveDocUnitSetting(AppUnitSetting, acDoc)
            Catch ex As Exception
            End Try
            mvarUnitCategoriesProp = New Units()
            mvarUnitCategoriesProp = AppUnitSetting
        Else
            ' A stored copy whose category at index 1 has no Units array gets its units from the
            ' file's categories and is written back. A copy with fewer than two stored categories
            ' is used as it is.
            If DocUnitSetting.UnitCategories IsNot Nothing AndAlso DocUnitSetting.UnitCategories.Length > 1 AndAlso DocUnitSetting.UnitCategories(1).Units Is Nothing Then
                UpdateDocUnits(DocUnitSetting, AppUnitSetting)
                SaveDocUnitSetting(DocUnitSetting, acDoc)
            End If
            mvarUnitCategoriesProp = New Units()
            mvarUnitCategoriesProp = DocUnitSetting
            Exit Sub
        End If
    End Sub
    ''' <summary>
    ''' Copies each category's Units array from the file's tree into the drawing's tree, matching
    ''' categories by InternalName and taking the first match. The array reference itself is
    ''' assigned, so both trees then share the same Unit objects, and unmatched categories keep
    ''' their Units. Errors, such as a Nothing tree, are shown and stop the merge.
    ''' </summary>
    Private Sub UpdateDocUnits(ByRef DocUnitSetting As Units, ByRef AppUnitSetting As Units)
        Try
            For i As Integer = 0 To DocUnitSetting.UnitCategories.Length - 1
                For j As Integer = 0 To AppUnitSetting.UnitCategories.Length - 1
                    If DocUnitSetting.UnitCategories(i).InternalName = AppUnitSetting.UnitCategories(j).InternalName Then
                        DocUnitSetting.UnitCategories(i).Units = AppUnitSetting.UnitCategories(j).Units
                        Exit For
                    End If
                Next
            Next
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Writes obj over the settings file and only then stores obj in the drawing, so the
    ''' drawing receives exactly what was just serialized. Serializer and file errors are not caught
    ''' here.
    ''' </summary>
    Public Sub SaveCategoryProperty(ByVal obj As Units, ByVal acDoc As Document)
        Dim fileName As String = mvarUnitCategoriesFile
        Dim writer As StreamWriter
        Dim serializer As XmlSerializer = New XmlSerializer(GetType(Units))
        writer = New StreamWriter(fileName)
        serializer.Serialize(writer, obj)
        writer.Close()
        writer = Nothing
        If acDoc IsNot Nothing Then SaveDocUnitSetting(obj, acDoc)
    End Sub
    ''' <summary>
    ''' Stores obj as XML text in the drawing as a Text item with the file name, a "{"
    ''' control string, UTF-8 chunks of at most 127 bytes, and "}". PushDbmod and PopDbmod bracket
    ''' the write so the DBMOD state is restored afterwards.
    ''' </summary>
    Private Sub SaveDocUnitSetting(ByVal obj As Units, ByVal Doc As Document)
        Dim util As New CUtility
        Dim fileName As String = util.LocalSettingsPath & "\HyDrawUnits.xml"

        Dim fi As New IO.FileInfo(fileName)
        ' The file name item comes before "{", so GetUnitStrFromBuffer skips it.
        Dim resbuff As New ResultBuffer(New TypedValue(CInt(DxfCode.Text), fi.Name))
        resbuff.Add(New TypedValue(CInt(DxfCode.ControlString), "{"))
        Dim doc2 As New XmlDocument
        ' XmlDocument.Load parses the file, so a missing or malformed file throws to the caller
        ' before anything is written to the drawing. The text stored is then obj serialized.
        doc2.Load(fileName)
        Using ms As New MemoryStream
            Dim serializer As New XmlSerializer(GetType(Units))
            serializer.Serialize(ms, obj)
            ms.Position = 0
            doc2.Load(ms)
        End Using
        Dim sXmlString As String = doc2.InnerXml
        Dim myEncoding As New UTF8Encoding
        Dim byteSource() As Byte
        Dim TmpByte(126) As Byte
        Dim S As Integer = 0
        byteSource = myEncoding.GetBytes(sXmlString)
        ' The bound is a Double rounded to an Integer, never below the floor of (length-1)/127, so
        ' there is always a pass per chunk and extra passes add nothing. For 300 bytes the bound
        ' 2.35 rounds to 2, and the three passes add 127, 127 and 46 bytes. Empty text adds no
        ' chunks.
        For i As Integer = 0 To (byteSource.Length - 1) / 127
            ' Full chunks are taken while more than 127 bytes remain; the remainder goes into a
            ' right-sized array, so no padding bytes are stored.
            If S < byteSource.Length - 127 Then
                Array.Copy(byteSource, S, TmpByte, 0, 127)
                resbuff.Add(New TypedValue(CInt(DxfCode.ExtendedDataBinaryChunk), TmpByte))
                S += 127
            ElseIf S < byteSource.Length Then
                Dim length As Integer = byteSource.Length - S
                ReDim TmpByte(length - 1)
                Array.Copy(byteSource, S, TmpByte, 0, length)
                resbuff.Add(New TypedValue(CInt(DxfCode.ExtendedDataBinaryChunk), TmpByte))
                S += 127
            End If
        Next
        resbuff.Add(New TypedValue(CInt(DxfCode.ControlString), "}"))
        ' Writing to the drawing's database needs a document lock when the caller does not already
        ' hold one.
        Doc.PushDbmod()
        Dim docLock As DocumentLock = Nothing
        docLock = Doc.LockDocument()
        AddToExtDictionary(Doc.Database.NamedObjectsDictionaryId, "HyDrawUnitSettings", resbuff)
        docLock.Dispose()
        Doc.PopDbmod()
    End Sub

    ''' <summary>
    ''' Packs a string as extended data: a registered application name item followed by UTF-8
    ''' chunks, split at 127 bytes as in SaveDocUnitSetting, with no brace control strings.
    ''' </summary>
    Friend Shared Function GetBufferFromString(ByVal Str As String, ByVal AppName As String) As ResultBuffer
        Dim resbuff As New ResultBuffer
        resbuff.Add(New TypedValue(CInt(DxfCode.ExtendedDataRegAppName), AppName))
        Dim myEncoding As New UTF8Encoding
        Dim byteSource() As Byte
        Dim TmpByte(126) As Byte
        Dim S As Integer = 0
        byteSource = myEncoding.GetBytes(Str)
        For i As Integer = 0 To (byteSource.Length - 1) / 127
            If S < byteSource.Length - 127 Then
                Array.Copy(byteSource, S, TmpByte, 0, 127)
                resbuff.Add(New TypedValue(CInt(DxfCode.ExtendedDataBinaryChunk), TmpByte))
                S += 127
            ElseIf S < byteSource.Length Then
                Dim length As Integer = byteSource.Length - S
                ReDim TmpByte(length - 1)
                Array.Copy(byteSource, S, TmpByte, 0, length)
                resbuff.Add(New TypedValue(CInt(DxfCode.ExtendedDataBinaryChunk), TmpByte))
                S += 127
            End If
        Next
        Return resbuff
    End Function
    ''' <summary>
    ''' Stores EntryData as an Xrecord under EntryName in the extension dictionary of EntityID's
    ''' object. Everything runs in one transaction that is aborted on any error, so a failed save
    ''' leaves the previous entry in place.
    ''' </summary>
    Private Sub AddToExtDictionary(ByVal EntityID As ObjectId, _
        ByVal EntryName As String, ByVal EntryData As ResultBuffer)
        Using myTrans As Transaction = EntityID.Database.TransactionManager.StartTransaction
            Try
                Dim tmpObj As DBObject = EntityID.GetObject(OpenMode.ForWrite)
                Dim tmpXrecord As New Xrecord
                tmpXrecord.Data = EntryData
                ' Create the ExtensionDictionary if it does not exist.
                Try
                    ' Any error from this call is ignored, so a drawing that already has the
                    ' dictionary keeps using it.
                    tmpObj.CreateExtensionDictionary()
                Catch
                End Try
                ' SetAt stores the record under EntryName, so each save supersedes the entry
                ' already held under that name.
                CType(tmpObj.ExtensionDictionary.GetObject(OpenMode.ForWrite), DBDictionary).SetAt(EntryName, tmpXrecord)
                ' The Xrecord is registered with the transaction after SetAt adds it to the
                ' database, so the commit keeps it and an abort discards it.
                myTrans.AddNewlyCreatedDBObject(tmpXrecord, True)
                myTrans.Commit()
            Catch ex As Exception
                myTrans.Abort()
            End Try
        End Using
    End Sub


    ''' <summary>
    ''' Root of the serialized tree. Each lookup is a linear scan returning the first match, or
    ''' Nothing or False, and assumes the category array is not Nothing.
    ''' </summary>
    <ComClass(Units.ClassId, Units.InterfaceId, Units.EventsId)>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"),
     System.SerializableAttribute(), System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)>
    Public Class Units

        Public Const ClassId = "D100A1AB-F8CD-40FE-B969-ADFBF613E250"
        Public Const InterfaceId = "7FF6F701-C811-4DD7-9B85-4EE6BFFF59D9"
        Public Const EventsId = "DD780804-6952-47B0-A3A9-855BB1C83C17"

        ''' <summary>
        ''' Stays Nothing until the tree is deserialized or a category is added.
        ''' </summary>
        Dim mvrUnitCategory() As UnitCategory

        <System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=False)>
        <System.Xml.Serialization.XmlArrayAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>
        Public Property UnitCategories As UnitCategory()
            Get
                Return mvrUnitCategory
            End Get
            Set
                mvrUnitCategory = Value
            End Set
        End Property
        ''' <summary>
        ''' Returns the first category with a matching ID; IDs are not checked for uniqueness, so
        ''' later duplicates are unreachable here.
        ''' </summary>
        ReadOnly Property UnitCategory(ByVal CategoryID As Integer) As UnitCategory
            Get
                For i As Integer = 0 To mvrUnitCategory.Length - 1
                    If mvrUnitCategory(i).ID = CategoryID Then
                        Return mvrUnitCategory(i)
                    End If
                Next
                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' Matches the category's Name exactly and case-sensitively, and returns the whole
        ''' category.
        ''' </summary>
        ReadOnly Property UnitByDisplayName(ByVal CategoryName As String) As UnitCategory
            Get
                For i As Integer = 0 To mvrUnitCategory.Length - 1
                    If mvrUnitCategory(i).Name = CategoryName Then
                        Return mvrUnitCategory(i)
                    End If
                Next
                Return Nothing
            End Get
        End Property

        ReadOnly Property UnitByInternalName(ByVal CatInternalName As String) As UnitCategory
            Get
                For i As Integer = 0 To mvrUnitCategory.Length - 1
                    If mvrUnitCategory(i).InternalName = CatInternalName Then
                        Return mvrUnitCategory(i)
                    End If
                Next
                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' Same scan as UnitByInternalName, reporting only whether a match exists.
        ''' </summary>
        ReadOnly Property UnitCategoryExist(ByVal CategoryInternalName As String) As Boolean
            Get
                For i As Integer = 0 To mvrUnitCategory.Length - 1
                    If mvrUnitCategory(i).InternalName = CategoryInternalName Then
                        Return True
                    End If
                Next
                Return False
            End Get
        End Property

        ReadOnly Property UnitCategoryExistByID(ByVal CategoryID As Integer) As Boolean
            Get
                For i As Integer = 0 To mvrUnitCategory.Length - 1
                    If mvrUnitCategory(i).ID = CategoryID Then
                        Return True
                    End If
                Next
                Return False
            End Get
        End Property

        ''' <summary>
        ''' Grows the array by one slot per call; on a Nothing array ReDim Preserve creates a
        ''' one-element array. Each call copies the array, so adding n categories costs O(n²) copies
        ''' overall.
        ''' </summary>
        Sub AddCaterory(ByVal Category As UnitCategory)
            If mvrUnitCategory Is Nothing Then
                ReDim Preserve mvrUnitCategory(0)
                mvrUnitCategory(0) = Category
            Else
                ReDim Preserve mvrUnitCategory(mvrUnitCategory.Length)
                mvrUnitCategory(mvrUnitCategory.Length - 1) = Category
            End If
        End Sub

        ''' <summary>
        ''' Shifts later entries left over quantityIndex and drops the last slot: for [A, B, C] and
        ''' index 0 the array becomes [B, C, C] and then [B, C]. Removing the only category leaves
        ''' an empty array rather than Nothing.
        ''' </summary>
        Sub RemoveCaterory(ByVal quantityIndex As Integer)
            Dim quantityCount = mvrUnitCategory.Length

            For counter = quantityIndex To mvrUnitCategory.Length - 2
                mvrUnitCategory(counter) = mvrUnitCategory(counter + 1)
            Next

            ReDim Preserve mvrUnitCategory(mvrUnitCategory.Length - 2)
        End Sub
    End Class

    ''' <summary>
    ''' One category with its display name, internal key, preferred metric and imperial units, and
    ''' its Unit array; the unit lookups assume that array is not Nothing.
    ''' </summary>
    <ComClass(UnitCategory.ClassId, UnitCategory.InterfaceId, UnitCategory.EventsId)>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"),
     System.SerializableAttribute(), System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)>
    Public Class UnitCategory

        Public Const ClassId = "0723516B-AD6A-4947-A6CF-4AAA78D4C641"
        Public Const InterfaceId = "E07991D3-4CBC-4445-8275-D1F6B2C411E9"
        Public Const EventsId = "B20513A5-E051-4469-8257-62942F85E845"

        Dim mvarUnitCatID As Integer = 0
        Property ID As Integer
            Get
                Return mvarUnitCatID
            End Get
            Set(ByVal value As Integer)
                mvarUnitCatID = value
            End Set
        End Property

        Dim mvrCatName As String = String.Empty
        Property Name As String
            Get
                Return mvrCatName
            End Get
            Set(ByVal value As String)
                mvrCatName = value
            End Set
        End Property

        Dim mvrCatInternalName As String = String.Empty
        Property InternalName As String
            Get
                Return mvrCatInternalName
            End Get
            Set(ByVal value As String)
                mvrCatInternalName = value
            End Set
        End Property

        ''' <summary>
        ''' The primary and alternate unit fields are plain strings; nothing here checks them
        ''' against the Units array.
        ''' </summary>
        Dim mvrPrimaryUnitMetric As String = String.Empty
        Property PrimaryUnitMetric As String
            Get
                Return mvrPrimaryUnitMetric
            End Get
            Set
                mvrPrimaryUnitMetric = Value
            End Set
        End Property

        Dim mvarAlternateUnitMetric As String = String.Empty
        Property AlternateUnitMetric As String
            Get
                Return mvarAlternateUnitMetric
            End Get
            Set(ByVal value As String)
                mvarAlternateUnitMetric = value
            End Set
        End Property

        Dim mvrPrimaryUnitImperial As String = String.Empty
        Property PrimaryUnitImperial As String
            Get
                Return mvrPrimaryUnitImperial
            End Get
            Set(ByVal value As String)
                mvrPrimaryUnitImperial = value
            End Set
        End Property

        Dim mvrAlternateUnitImperial As String = String.Empty
        Public Property AlternateUnitImperial As String
            Get
                Return mvrAlternateUnitImperial
            End Get
            Set(ByVal value As String)
                mvrAlternateUnitImperial = value
            End Set
        End Property

        ''' <summary>
        ''' UpdateDocUnits can replace this with an array shared by another tree.
        ''' </summary>
        Dim mvrUnits() As Unit
        Property Units As Unit()
            Get
                Return mvrUnits
            End Get
            Set
                mvrUnits = Value
            End Set
        End Property

        ReadOnly Property UnitByInternalName(ByVal UnitInternalName As String) As Unit
            Get
                For i As Integer = 0 To mvrUnits.Length - 1
                    If mvrUnits(i).InternalName = UnitInternalName Then
                        Return mvrUnits(i)
                    End If
                Next
                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' Compares each unit's repaired DisplayName with the argument after XML entities are
        ''' decoded, so "&amp;deg;C" finds a unit stored as "°C" or "??C".
        ''' </summary>
        ReadOnly Property UnitByDisplayName(ByVal UnitName As String) As Unit
            Get
                For i As Integer = 0 To mvrUnits.Length - 1
                    If mvrUnits(i).DisplayName = ReplaceCharatersFromXmlString(UnitName) Then
                        Return mvrUnits(i)
                    End If
                Next
                Return Nothing
            End Get
        End Property

        ReadOnly Property UnitExist(ByVal UnitInternalName As String) As Boolean
            Get
                For i As Integer = 0 To mvrUnits.Length - 1
                    If mvrUnits(i).InternalName = UnitInternalName Then
                        Return True
                    End If
                Next
                Return False
            End Get
        End Property

        ''' <summary>
        ''' Grows the array by one slot per call, as AddCaterory does.
        ''' </summary>
        Sub AddUnit(ByVal Unit As Unit)
            If mvrUnits Is Nothing Then
                ReDim Preserve mvrUnits(0)
                mvrUnits(0) = Unit
            Else
                ReDim Preserve mvrUnits(mvrUnits.Length)
                mvrUnits(mvrUnits.Length - 1) = Unit
            End If
        End Sub

        ''' <summary>
        ''' The same shift-and-shrink removal as RemoveCaterory; Index must lie within the array.
        ''' </summary>
        Sub RemoveUnit(ByVal Index As Integer)
            Dim quantityCount = mvrUnits.Length

            For counter = Index To mvrUnits.Length - 2
                mvrUnits(counter) = mvrUnits(counter + 1)
            Next
            ReDim Preserve mvrUnits(mvrUnits.Length - 2)
        End Sub
        ''' <summary>
        ''' Decodes the five standard XML entities plus &amp;deg; and &amp;mu;. &amp;amp; is decoded
        ''' first, so "&amp;amp;lt;" ends as "&lt;" rather than "&amp;lt;".
        ''' </summary>
        Private Function ReplaceCharatersFromXmlString(ByVal s As String) As String
            s = s.Replace("&amp;", "&")
            s = s.Replace("&lt;", "<")
            s = s.Replace("&gt;", ">")
            s = s.Replace("&quot;", """")
            s = s.Replace("&apos;", "'")
            s = s.Replace("&deg;", "°")
            s = s.Replace("&mu;", "μ")

            Return s
        End Function

    End Class

    ''' <summary>
    ''' One unit: a display name kept as given, plus an internal key used for lookups and symbol
    ''' repair.
    ''' </summary>
    <ComClass(Unit.ClassId, Unit.InterfaceId, Unit.EventsId)>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"),
     System.SerializableAttribute(), System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)>
    Public Class Unit

        Public Const ClassId = "71723347-5B3E-4E51-B65E-E6EEE5EF3865"
        Public Const InterfaceId = "3139FC7F-5F5D-4397-85B6-EAC7927E3D2A"
        Public Const EventsId = "56EE12B3-6C1F-4993-8386-B0B97B882996"

        Dim mvrUnitName As String = String.Empty
        ''' <summary>
        ''' The getter repairs symbols without changing the stored value. "microns" with "°" or "??"
        ''' shows "μ"; "ohm" with "°", "??" or O in either case shows "Ω"; "milliohm" likewise shows
        ''' "mΩ". XmlSerializer writes the getter's result, so a save stores the repaired text.
        ''' </summary>
        Property DisplayName As String
            Get
                If (mvrUnitInternalName = "microns") And ((mvrUnitName = "°") Or (mvrUnitName = "??")) Then
                    Return "μ"
                ElseIf (mvrUnitInternalName = "ohm") And ((mvrUnitName = "°") Or (mvrUnitName = "??") Or mvrUnitName.ToUpper = "O") Then
                    Return "Ω"
                ElseIf (mvrUnitInternalName = "milliohm") And ((mvrUnitName = "m°") Or (mvrUnitName = "m??") Or mvrUnitName.ToUpper = "MO") Then
                    Return "mΩ"
                Else
                    If mvrUnitName.Contains("&deg;") Then
                        Return mvrUnitName.Replace("&deg;", "°")
                    ElseIf mvrUnitName.Contains("??") Then
                        Return mvrUnitName.Replace("??", "°")
                    ElseIf mvrUnitName.Contains("&mu;") Then
                        Return mvrUnitName.Replace("&mu;", "μ")
                    Else
                        Return mvrUnitName
                    End If
                End If
            End Get
            Set(ByVal value As String)
                mvrUnitName = value
            End Set
        End Property

        ''' <summary>
        ''' Matched exactly and case-sensitively by the special cases in DisplayName and by the unit
        ''' lookups.
        ''' </summary>
        Dim mvrUnitInternalName As String = String.Empty
        Public Property InternalName As String
            Get
                Return mvrUnitInternalName
            End Get
            Set(ByVal value As String)
                mvrUnitInternalName = value
            End Set
        End Property
    End Class

End Class

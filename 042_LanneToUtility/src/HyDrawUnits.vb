Imports System.Text
Imports System.IO
Imports System.Xml.Serialization
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.ApplicationServices.Core
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.DatabaseServices.TypedValue
Imports Autodesk.AutoCAD.EditorInput
Imports System.Windows.Forms

''' <summary>
''' Exposed to COM through ComClass, so the three identifier constants below must stay fixed.
''' Otherwise, existing COM registrations would no longer match the class.
''' </summary>
<ComClass(HyDrawUnits.ClassId, HyDrawUnits.InterfaceId, HyDrawUnits.EventsId)>
Public Class HyDrawUnits

    Public Const ClassId As String = "B6A3B7C5-9CA7-4AE8-BB94-53F990A5676D"
    Public Const InterfaceId As String = "B8CC8040-5384-4959-9206-93844ADC7973"
    Public Const EventsId As String = "F2CF3625-09B5-4BFA-927C-6EB5B24D8625"

#Region "Classes"
    ''' <summary>
    ''' Root object that XmlSerializer reads from and writes to the HyDrawUnits.xml settings file.
    ''' The same XML text is what gets copied into each drawing.
    ''' </summary>
    <Serializable(),
     System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42")>
    <System.Xml.Serialization.XmlType(AnonymousType:=True)>
    <ComClass(Units.ClassId, Units.InterfaceId, Units.EventsId)>
    Public Class Units
        Inherits Object

        Public Const ClassId As String = "D100A1AB-F8CD-40FE-B969-ADFBF613E250"
        Public Const InterfaceId As String = "7FF6F701-C811-4DD7-9B85-4EE6BFFF59D9"
        Public Const EventsId As String = "DD780804-6952-47B0-A3A9-855BB1C83C17"

        ''' <summary>
        ''' Backing array for the categories, kept at exactly the number of items. The add and
        ''' remove methods resize it by one element each call. The lookups below expect it to be
        ''' set.
        ''' </summary>
        Private mvrUnitCategory() As UnitCategory
        <System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=False)>
        <System.Xml.Serialization.XmlArrayAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>
        Public Property UnitCategories() As UnitCategory()
            Get
                Return Me.mvrUnitCategory
            End Get
            Set(ByVal value As UnitCategory())
                Me.mvrUnitCategory = value
            End Set
        End Property

        ''' <summary>
        ''' Linear search by the numeric ID. The first category with a matching ID wins, and Nothing
        ''' is returned when none matches, so duplicate IDs hide every later entry.
        ''' </summary>
        Public ReadOnly Property UnitCategory(ByVal CategoryID As Integer) As UnitCategory
            Get
                For i As Integer = 0 To mvrUnitCategory.Length - 1
                    If mvrUnitCategory(i).ID = CategoryID Then Return mvrUnitCategory(i)
                Next
                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' Despite the name, this finds a category by its Name value, compared case-sensitively. It
        ''' returns the first match or Nothing.
        ''' </summary>
        Public ReadOnly Property UnitByDisplayName(CategoryName As String) As UnitCategory
            Get
                For i As Integer = 0 To mvrUnitCategory.Length - 1
                    If mvrUnitCategory(i).Name = CategoryName Then Return mvrUnitCategory(i)
                Next
                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' Returns the first category whose InternalName matches exactly, or Nothing.
        ''' ReadCategoryProperty relies on InternalName as the key that ties document categories to
        ''' local ones.
        ''' </summary>
        Public ReadOnly Property UnitByInternalName(CatInternalName As String) As UnitCategory
            Get
                For i As Integer = 0 To mvrUnitCategory.Length - 1
                    If mvrUnitCategory(i).InternalName = CatInternalName Then Return mvrUnitCategory(i)
                Next
                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' Same search as UnitByInternalName, but it only reports whether a match exists.
        ''' </summary>
        Public ReadOnly Property UnitCategoryExist(CategoryInternalName As String) As Boolean
            Get
                For i As Integer = 0 To mvrUnitCategory.Length - 1
                    If mvrUnitCategory(i).InternalName = CategoryInternalName Then Return True
                Next
                Return False
            End Get
        End Property
        Public ReadOnly Property UnitCategoryExistByID(CategoryID As Integer) As Boolean
            Get
                For i As Integer = 0 To mvrUnitCategory.Length - 1
                    If mvrUnitCategory(i).ID = CategoryID Then Return True
                Next
                Return False
            End Get
        End Property

        ''' <summary>
        ''' Appends by growing the array one slot with ReDim Preserve. For example, a length of 3
        ''' becomes 4 and the new item lands at index 3. A Nothing array becomes a one-element
        ''' array. Duplicates are not checked.
        ''' </summary>
        Public Sub AddCaterory(Category As UnitCategory)
            If mvrUnitCategory Is Nothing Then
                ReDim Preserve mvrUnitCategory(0)
                mvrUnitCategory(0) = Category
            Else
                ReDim Preserve mvrUnitCategory(mvrUnitCategory.Length)
                mvrUnitCategory(mvrUnitCategory.Length - 1) = Category
            End If
        End Sub

        ''' <summary>
        ''' Shifts every element after quantityIndex down one place, then drops the last slot. For
        ''' example, removing index 1 from [A,B,C] gives [A,C]. Removing the only element leaves an
        ''' empty, non-Nothing array.
        ''' </summary>
        Public Sub RemoveCaterory(quantityIndex As Integer)
            Dim quantityLenght As Integer = mvrUnitCategory.Length
            For i As Integer = quantityIndex To mvrUnitCategory.Length - 2
                mvrUnitCategory(i) = mvrUnitCategory(i + 1)
            Next
            ReDim Preserve mvrUnitCategory(mvrUnitCategory.Length - 2)
        End Sub


    End Class

    ''' <summary>
    ''' One measurement category: its identifiers, the primary and alternate unit names for metric
    ''' and imperial, and the list of units that may be chosen.
    ''' </summary>
    <Serializable(),
     System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42")>
    <System.Xml.Serialization.XmlType(AnonymousType:=True)>
    <ComClass(UnitCategory.ClassId, UnitCategory.InterfaceId, UnitCategory.EventsId)>
    Public Class UnitCategory

        Public Const ClassId As String = "0723516B-AD6A-4947-A6CF-4AAA78D4C641"
        Public Const InterfaceId As String = "E07991D3-4CBC-4445-8275-D1F6B2C411E9"
        Public Const EventsId As String = "B20513A5-E051-4469-8257-62942F85E845"

        ''' <summary>
        ''' Fields start as 0 or empty strings, so a category deserialized without these elements
        ''' still returns non-null text. The Units array stays Nothing until it is set or added to.
        ''' </summary>
        Dim mvarUnitCatID As Integer = 0
        Dim mvrCatName As String = ""
        Dim mvrCatInternalName As String = ""
        Dim mvrPrimaryUnitMetric As String = ""
        Dim mvarAlternateUnitMetric As String = ""
        Dim mvrPrimaryUnitImperial As String = ""
        Dim mvrAlternateUnitImperial As String = ""
        Dim mvrUnits() As Unit

        Public Property ID As Integer
            Get
                Return Me.mvarUnitCatID
            End Get
            Set(ByVal value As Integer)
                Me.mvarUnitCatID = value
            End Set
        End Property

        Public Property Name As String
            Get
                Return Me.mvrCatName
            End Get
            Set(ByVal value As String)
                Me.mvrCatName = value
            End Set
        End Property

        Public Property InternalName As String
            Get
                Return Me.mvrCatInternalName
            End Get
            Set(ByVal value As String)
                Me.mvrCatInternalName = value
            End Set
        End Property

        Public Property PrimaryUnitMetric As String
            Get
                Return Me.mvrPrimaryUnitMetric
            End Get
            Set(ByVal value As String)
                Me.mvrPrimaryUnitMetric = value
            End Set
        End Property

        Public Property AlternateUnitMetric As String
            Get
                Return Me.mvarAlternateUnitMetric
            End Get
            Set(ByVal value As String)
                Me.mvarAlternateUnitMetric = value
            End Set
        End Property

        Public Property PrimaryUnitImperial As String
            Get
                Return Me.mvrPrimaryUnitImperial
            End Get
            Set(ByVal value As String)
                Me.mvrPrimaryUnitImperial = value
            End Set
        End Property

        Public Property AlternateUnitImperial As String
            Get
                Return Me.mvrAlternateUnitImperial
            End Get
            Set(ByVal value As String)
                Me.mvrAlternateUnitImperial = value
            End Set
        End Property

        ''' <summary>
        ''' Only the array reference is stored, so UpdateDocUnits can make two categories share the
        ''' same Unit array.
        ''' </summary>
        Public Property Units() As Unit()
            Get
                Return Me.mvrUnits
            End Get
            Set(ByVal value As Unit())
                Me.mvrUnits = value
            End Set
        End Property

        ''' <summary>
        ''' Exact, case-sensitive match on InternalName that returns the first hit or Nothing. It
        ''' expects the Units array to be set.
        ''' </summary>
        Public ReadOnly Property UnitByInternalName(UnitInternalName As String) As Unit
            Get
                For i As Integer = 0 To mvrUnits.Length - 1
                    If mvrUnits(i).InternalName = UnitInternalName Then Return mvrUnits(i)
                Next
                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' Decodes XML entities in the search text before comparing it with each unit's
        ''' DisplayName, which applies its own substitutions. For example, "&amp;deg;F" becomes "°F"
        ''' and matches a unit stored as "&amp;deg;F" or "°F".
        ''' </summary>
        Public ReadOnly Property UnitByDisplayName(UnitName As String) As Unit
            Get
                For i As Integer = 0 To mvrUnits.Length - 1
                    If mvrUnits(i).DisplayName = ReplaceCharatersFromXmlString(UnitName) Then Return mvrUnits(i)
                Next
                Return Nothing
            End Get
        End Property

        Public ReadOnly Property UnitExist(UnitInternalName As String) As Boolean
            Get
                For i As Integer = 0 To mvrUnits.Length - 1
                    If mvrUnits(i).InternalName = UnitInternalName Then Return True
                Next
                Return False
            End Get
        End Property

        ''' <summary>
        ''' Grows the unit array by one slot per call, the same way Units.AddCaterory does. Nothing
        ''' becomes a one-element array.
        ''' </summary>
        Public Sub AddUnit(Unit As Unit)
            If mvrUnits Is Nothing Then
                ReDim Preserve mvrUnits(0)
                mvrUnits(0) = Unit
            Else
                ReDim Preserve mvrUnits(mvrUnits.Length)
                mvrUnits(mvrUnits.Length - 1) = Unit
            End If
        End Sub

        ''' <summary>
        ''' Shifts the later units left over Index and then trims the final slot. For example,
        ''' [a,b,c] with Index 0 becomes [b,c].
        ''' </summary>
        Public Sub RemoveUnit(Index As Integer)
            Dim quantityLenght As Integer = mvrUnits.Length
            For i As Integer = Index To mvrUnits.Length - 2
                mvrUnits(i) = mvrUnits(i + 1)
            Next
            ReDim Preserve mvrUnits(mvrUnits.Length - 2)
        End Sub

        ''' <summary>
        ''' Replaces a fixed set of named entities, one pass each in this order, and leaves all
        ''' other text unchanged.
        ''' </summary>
        Private Function ReplaceCharatersFromXmlString(s As String) As String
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
    ''' A single selectable unit: a display name, which may hold entity text as stored, and the
    ''' InternalName used as its key.
    ''' </summary>
    <Serializable(),
     System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42")>
    <System.Xml.Serialization.XmlType(AnonymousType:=True)>
    <ComClass(Unit.ClassId, Unit.InterfaceId, Unit.EventsId)>
    Public Class Unit

        Public Const ClassId As String = "71723347-5B3E-4E51-B65E-E6EEE5EF3865"
        Public Const InterfaceId As String = "3139FC7F-5F5D-4397-85B6-EAC7927E3D2A"
        Public Const EventsId As String = "56EE12B3-6C1F-4993-8386-B0B97B882996"

        Dim mvrUnitName As String = ""
        Dim mvrUnitInternalName As String = ""

        ''' <summary>
        ''' The getter normalizes the stored name, and the setter keeps the raw text. The special
        ''' cases for microns, ohm and milliohm are checked before any general substitution. Only
        ''' the first matching general rule is applied, so a name holding both "&amp;deg;" and
        ''' "&amp;mu;" gets only the degree replacement.
        ''' </summary>
        Public Property DisplayName As String
            Get
                If mvrUnitInternalName = "microns" And (mvrUnitName = "°" Or mvrUnitName = "??") Then Return "μ"
                If mvrUnitInternalName = "ohm" And (mvrUnitName = "°" Or mvrUnitName = "??" Or mvrUnitName.ToUpper = "O") Then Return "Ω"
                If mvrUnitInternalName = "milliohm" And (mvrUnitName = "m°" Or mvrUnitName = "m??" Or mvrUnitName.ToUpper = "MO") Then Return "mΩ"
                ' For example, "&deg;C" is returned as "°C". The stored value itself is not
                ' changed.
                If mvrUnitName.Contains("&deg;") Then Return mvrUnitName.Replace("&deg;", "°")
                If mvrUnitName.Contains("??") Then Return mvrUnitName.Replace("??", "°")
                If mvrUnitName.Contains("&mu;") Then Return mvrUnitName.Replace("&mu;", "μ")

                Return mvrUnitName
            End Get
            Set(ByVal value As String)
                Me.mvrUnitName = value
            End Set
        End Property

        Public Property InternalName As String
            Get
                Return mvrUnitInternalName
            End Get
            Set(ByVal value As String)
                Me.mvrUnitInternalName = value
            End Set
        End Property
    End Class
#End Region

#Region "Variables"
    ''' <summary>
    ''' Categories currently in effect. They come from the drawing when it holds settings, otherwise
    ''' from the local file, and are returned by Categories.
    ''' </summary>
    Private mvarUnitCategoriesProp As Units
    ''' <summary>
    ''' Full path of HyDrawUnits.xml under CUtility.LocalSettingsPath. It is set once in the
    ''' constructor and read by every load and save of the local settings.
    ''' </summary>
    Private mvarUnitCategoriesFile As String
#End Region

    ''' <summary>
    ''' The active document captured at construction. The Categories setter and the reset path write
    ''' to this document rather than to the one passed to the constructor.
    ''' </summary>
    Dim oDoc As Document

#Region "Constructor"
    ''' <summary>
    ''' Builds the file path first because both ResetDocSettings and ReadCategoryProperty depend on
    ''' it. The reset runs before the read, so the read then finds the drawing already holding the
    ''' local settings.
    ''' </summary>
    Sub New(acDoc As Document, Optional ResetUnit As Boolean = False)
        Dim mCUtility As New CUtility
        oDoc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        mvarUnitCategoriesFile = mCUtility.LocalSettingsPath() + "\HyDrawUnits.xml"
        If ResetUnit Then
            ResetDocSettings(oDoc)
        End If
        ReadCategoryProperty(acDoc)
        mCUtility = Nothing
    End Sub
#End Region

#Region "Properties"
    ''' <summary>
    ''' Setting this writes the value to the local XML file and then to the active document captured
    ''' in oDoc. Every assignment therefore touches the disk and the drawing.
    ''' </summary>
    Public Property Categories() As Units
        Get
            Return mvarUnitCategoriesProp
        End Get
        Set(ByVal value As Units)
            mvarUnitCategoriesProp = value

            'actualizamos en disco
            SaveCategoryProperty(mvarUnitCategoriesProp, oDoc)
        End Set
    End Property


    ''' <summary>
    ''' Returns category names in array order, one per category. It expects the current categories
    ''' to be loaded and non-empty.
    ''' </summary>
    Public ReadOnly Property CateroryList() As String()
        Get
            Dim catOut(mvarUnitCategoriesProp.UnitCategories.Length - 1) As String
            For i As Integer = 0 To mvarUnitCategoriesProp.UnitCategories.Length - 1
                catOut(i) = mvarUnitCategoriesProp.UnitCategories(i).Name
            Next
            Return catOut
        End Get
    End Property

#End Region


#Region "FuncionesDeUnidades"

    ''' <summary>
    ''' Opens the drawing's named objects dictionary and looks in its extension dictionary for the
    ''' named Xrecord. It returns an empty string when there is no extension dictionary or when
    ''' anything fails inside the transaction.
    ''' </summary>
    Private Shared Function ReadUnitSettings(Doc As Document, XRecordName As String) As String
        Dim sOut As String = String.Empty
        Using myT As Transaction = Doc.TransactionManager.StartTransaction()
            Try
                'Obtenemos el diccionario de objetos con nombre del plano
                Dim namedObjDic As DBDictionary = DirectCast(Doc.Database.NamedObjectsDictionaryId.GetObject(OpenMode.ForRead), DBDictionary)

                'Obtenemos el diccionario extendido de dicho elemento
                Dim uid As ObjectId = namedObjDic.ExtensionDictionary
                If uid.IsNull = False Then
                    Dim myExtDict As DBDictionary = DirectCast(uid.GetObject(OpenMode.ForRead), DBDictionary)

                    sOut = ReadUnitDictionary(myExtDict, XRecordName)
                End If

                myT.Commit()
            Catch ex As System.Exception
                myT.Abort()
            End Try
        End Using
        Return sOut
    End Function

    ''' <summary>
    ''' Runs its own transaction on the dictionary's database, nested inside the caller's
    ''' transaction when one is open. GetAt throws for a missing entry, and that is caught here, so
    ''' a drawing without settings returns an empty string.
    ''' </summary>
    Public Shared Function ReadUnitDictionary(DictionaryIn As DBDictionary, XRecordName As String) As String
        Dim sOut As String = String.Empty
        Using myT As Transaction = DictionaryIn.Database.TransactionManager.StartTransaction()
            Try
                Dim myXrec As Xrecord = DirectCast(DictionaryIn.GetAt(XRecordName).GetObject(OpenMode.ForRead), Xrecord)
                Dim resBuff As ResultBuffer = myXrec.Data
                sOut = GetUnitStrFromBuffer(resBuff, XRecordName)
                myT.Commit()
            Catch ex As System.Exception
                myT.Abort()
            End Try
        End Using
        Return sOut
    End Function

    ''' <summary>
    ''' Rebuilds the stored byte stream. Recording starts at a 102 "{" value and stops at a 102 "}"
    ''' value. Every 310 or 1004 binary chunk seen while recording is appended in order. Other record names
    ''' always yield an empty string.
    ''' </summary>
    Private Shared Function GetUnitStrFromBuffer(myResBuffer As ResultBuffer, XRecordName As String) As String
        Dim count As Integer
        Dim auxCount As Integer = 1
        Dim index As Integer
        Dim data() As Byte
        Dim str() As Byte
        Dim Record As Boolean
        Dim Result As String = String.Empty


        For Each TVal As TypedValue In myResBuffer
            If XRecordName = "HyDrawUnitSettings" Then
                If TVal.TypeCode = 102 Then
                    Select Case TVal.Value
                        Case "{"
                            Record = True
                        Case "}"
                            Exit For
                    End Select
                End If

                If Record And (TVal.TypeCode = 310 Or TVal.TypeCode = 1004) Then
                    str = TVal.Value
                    ' The first chunk starts at 0, and each later chunk starts at the current data
                    ' length. For example, chunks of 127 and 46 bytes fill indexes 0..126 and then
                    ' 127..172.
                    If auxCount = 1 Then
                        index = 0
                        auxCount = 2
                    Else
                        index = data.Length
                        auxCount += 1
                    End If
                    count = index + str.Length - 1
                    ReDim Preserve data(0 To count)
                    str.CopyTo(data, index)
                End If
            End If
        Next

        ' When no chunk was recorded, data stays Nothing and the result is an empty string.
        If Not IsNothing(data) Then
            Result = ByteArrayToStr(data)
        End If

        Try
            If XRecordName = "HyDrawUnitSettings" Then
                ' Text that does not begin with an XML declaration has a three-character prefix
                ' removed when present, so the serializer sees the declaration first.
                If Not Result.StartsWith("<?") Then

                    If Result.StartsWith("???") Then
                        Result = Result.Remove(0, 3)
                    End If
                End If

            End If

        Catch ex As System.Exception
        End Try

        Return Result

    End Function

    ''' <summary>
    ''' Decodes with ASCIIEncoding. Each byte above 127 becomes a question mark, so any non-ASCII
    ''' text stored in the drawing does not round-trip unchanged.
    ''' </summary>
    Public Shared Function ByteArrayToStr(dBytes() As Byte) As String
        'Codificacion de caractres
        Dim enc As New ASCIIEncoding()
        ByteArrayToStr = enc.GetString(dBytes)
    End Function

    ''' <summary>
    ''' Copies the drawing's stored XML to DocSettings.xml in the local settings folder and
    ''' deserializes that file. It returns Nothing when the drawing holds no text or the XML does
    ''' not parse, and ReadCategoryProperty takes Nothing to mean the drawing needs seeding.
    ''' </summary>
    Private Shared Function GetDocUnitSetting(Doc As Document) As Units

        Try
            Dim unitsSettings As Units = Nothing

            Dim unitString As String = String.Empty
            Dim mCUtility As New CUtility

            Dim unitsPath As String = mCUtility.LocalSettingsPath() + "\DocSettings.xml"
            mCUtility = Nothing
            unitString = ReadUnitSettings(Doc, "HyDrawUnitSettings")

            ' Only a non-empty string is written and parsed. An empty read leaves unitsSettings as
            ' Nothing.
            If unitString.Trim IsNot String.Empty Then
                'Escribimos a Disco
                Dim sw As StreamWriter = New StreamWriter(unitsPath)
                sw.Write(unitString)
                sw.Close()
                sw = Nothing

                Dim sr As New StreamReader(unitsPath)
                Dim x As New XmlSerializer(GetType(Units))

                Try
                    unitsSettings = CType(x.Deserialize(sr), Units)
                Catch ex As System.Exception

                End Try


                sr.Close()
                x = Nothing
                sr = Nothing
            End If

            mCUtility = Nothing
            Return unitsSettings
        Catch ex As System.Exception

        End Try
    End Function

    ''' <summary>
    ''' Loads HyDrawUnits.xml and pushes it into the given document, replacing whatever unit
    ''' settings the drawing held. A read or parse failure is ignored, and the store still runs.
    ''' </summary>
    Private Sub ResetDocSettings(acDoc As Document)
        Dim x As New XmlSerializer(GetType(Units))
        Dim unitsSettings As Units = Nothing
        Try

            Dim sr As New StreamReader(mvarUnitCategoriesFile)
            unitsSettings = New Units
            unitsSettings = CType(x.Deserialize(sr), Units)
            sr.Close()
            x = Nothing
            sr = Nothing

        Catch ex As System.Exception

        End Try
        SaveDocUnitSetting(unitsSettings, acDoc)
    End Sub

    ''' <summary>
    ''' Decides which settings are used. The local file is always read first. With no document, the
    ''' local copy is used. A drawing without stored settings is seeded from the local file and uses
    ''' the local copy. Otherwise the drawing's own copy wins.
    ''' </summary>
    Public Sub ReadCategoryProperty(acDoc As Document)

        Dim tempUnits As Units
        Dim DocUnits As Units = Nothing

        tempUnits = Nothing
        Dim x As New XmlSerializer(GetType(Units))
        Dim d As String = mvarUnitCategoriesFile
        Try

            Dim sr As New StreamReader(d)
            tempUnits = New Units
            tempUnits = CType(x.Deserialize(sr), Units)
            sr.Close()
            x = Nothing
            sr = Nothing

        Catch ex As System.Exception
            ' A missing or unreadable local file is reported to the user instead of stopping
            ' construction, and an empty set of categories is used in its place.
            MsgBox(ex.Message)
            tempUnits = New Units With {.UnitCategories = New UnitCategory() {}}
        End Try

        If acDoc Is Nothing Then

            mvarUnitCategoriesProp = New Units
            mvarUnitCategoriesProp = tempUnits
            Return
        End If

        Try

            DocUnits = GetDocUnitSetting(acDoc)
        Catch
        End Try

        If DocUnits Is Nothing Then
            Try
                SaveDocUnitSetting(tempUnits, acDoc)
            Catch ex As System.Exception

            End Try
            mvarUnitCategoriesProp = New Units

            mvarUnitCategoriesProp = tempUnits
        Else

            ' Checks only the second category. When it has no unit list, the unit lists are copied
            ' from the local settings by InternalName and written back to the drawing. A stored
            ' copy with fewer than two categories (as a drawing seeded while the local file did
            ' not read holds) is used as it is.
            If DocUnits.UnitCategories IsNot Nothing AndAlso DocUnits.UnitCategories.Length > 1 AndAlso DocUnits.UnitCategories(1).Units Is Nothing Then
                UpdateDocUnits(DocUnits, tempUnits)
                SaveDocUnitSetting(DocUnits, acDoc)
            End If

            mvarUnitCategoriesProp = New Units
            mvarUnitCategoriesProp = DocUnits

        End If

    End Sub

    ''' <summary>
    ''' Matches categories by InternalName. Each document category takes the Units array of the
    ''' first local category with the same InternalName, and unmatched categories keep their current
    ''' lists.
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
        Catch ex As System.Exception
            MsgBox(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Writes the local file before updating the drawing, so both hold obj. With no document, only
    ''' the file is written.
    ''' </summary>
    Public Sub SaveCategoryProperty(obj As Units, acDoc As Document)

        Dim x As New XmlSerializer(GetType(Units))

        Dim d As String = mvarUnitCategoriesFile
        'Escribimos a Disco
        Dim sw As StreamWriter
        sw = New StreamWriter(d)
        x.Serialize(sw, obj)
        sw.Close()

        x = Nothing
        sw = Nothing

        If acDoc Is Nothing Then
            Exit Sub
        End If

        SaveDocUnitSetting(obj, acDoc)
    End Sub

    ''' <summary>
    ''' Stores obj as XML text in the drawing as the HyDrawUnitSettings Xrecord; the local
    ''' HyDrawUnits.xml must load first. A closing 102 "}" marker is appended after the chunks.
    ''' </summary>
    Private Sub SaveDocUnitSetting(obj As Units, Doc As Document)
        ' PushDbmod and PopDbmod save and restore the drawing's modified state around the write,
        ' so storing settings alone does not mark the drawing as changed.
        Doc.PushDbmod()    ' anular la entrada al historial de comandos
        Dim mLock As Autodesk.AutoCAD.ApplicationServices.DocumentLock
        Dim mCUtility As New CUtility
        Dim unitsPath As String = mCUtility.LocalSettingsPath() + "\HyDrawUnits.xml"
        mCUtility = Nothing
        Dim fi As New System.IO.FileInfo(unitsPath)

        Dim docxml As New Xml.XmlDocument
        ' Clearing the resolver stops the XmlDocument from fetching external resources while it
        ' loads the file.
        docxml.XmlResolver = Nothing
        docxml.Load(unitsPath)
        Using ms As New MemoryStream
            Dim x As New XmlSerializer(GetType(Units))
            x.Serialize(ms, obj)
            ms.Position = 0
            docxml.Load(ms)
        End Using
        Dim myXmlStr As String = docxml.InnerXml

        Dim myUnitSettingsBuffer As ResultBuffer = GetBufferFromString(myXmlStr, "HyDrawUnitSettings")
        myUnitSettingsBuffer.Add(New Autodesk.AutoCAD.DatabaseServices.TypedValue(102, "}"))

        ' The document lock is held only around the dictionary write, which needs it when called
        ' outside a command context.
        mLock = Doc.LockDocument
        AddToExtDictionary(Doc.Database.NamedObjectsDictionaryId, "HyDrawUnitSettings", myUnitSettingsBuffer)
        mLock.Dispose()

        Doc.PopDbmod()    ' see PushDbMod();
    End Sub

    ''' <summary>
    ''' Encodes the string as UTF-8 and splits it into 127-byte chunks, each added as a 1004 value
    ''' after a 1001 value that holds AppName and an opening 102 "{" marker. For example, 300 bytes run three passes, giving
    ''' chunks of 127, 127 and 46 bytes. An empty string adds no chunk.
    ''' </summary>
    Friend Shared Function GetBufferFromString(Str As String, AppName As String) As ResultBuffer
        Dim count As Integer
        Dim myBuff As New ResultBuffer()
        myBuff.Add(New TypedValue(1001, AppName))
        myBuff.Add(New TypedValue(102, "{"))
        'Creamos prrimero la clase de codificación 
        Dim enc = New System.Text.UTF8Encoding
        Dim order(126) As Byte
        'Luego realizamos la codificación
        count = 0
        Dim data() As Byte = enc.GetBytes(Str)
        ' CInt rounds the quotient, so the loop can run one pass more than the number of chunks.
        ' The count checks make any extra pass add nothing.
        For i As Integer = 0 To CInt((data.Length - 1) / 127)
            If count < data.Length - 127 Then
                System.Array.Copy(data, count, order, 0, 127)
                myBuff.Add(New TypedValue(1004, order))
                count += 127
            Else
                If count < data.Length Then
                    Dim c As Integer = data.Length - count
                    ReDim order(0 To c - 1)
                    System.Array.Copy(data, count, order, 0, c)
                    myBuff.Add(New TypedValue(1004, order))
                    count += 127
                End If
            End If
        Next
        Return myBuff
    End Function

    ''' <summary>
    ''' Adds or replaces the named Xrecord in the object's extension dictionary inside one
    ''' transaction. Any failure aborts the transaction, so the dictionary is left as it was.
    ''' </summary>
    Private Sub AddToExtDictionary(EntityID As ObjectId, EntryName As String, EntryData As ResultBuffer)
        Using myT As Transaction = EntityID.Database.TransactionManager.StartTransaction()
            Try
                Dim newObjExtDict As DBDictionary

                ' Obtenemos el objeto de para abrirlo con permisos de escritura
                Dim entObj As DBObject = EntityID.GetObject(OpenMode.ForWrite)

                ' Creamos el nuevo objeto Xrecord en memoria
                Dim newObj As New Xrecord

                ' Agregamos los datos en formato Buffer Resultado al nuevo objeto Xrecord
                newObj.Data = EntryData

                ' Creating the extension dictionary is attempted on every call, and any exception
                ' from it is ignored, so an existing dictionary is simply reused.
                Try
                    ' Creamos el diccionario extendido en el elemento si este no existe
                    entObj.CreateExtensionDictionary()
                Catch
                End Try

                ' Abrimos el diccionario con permisos de escritura
                newObjExtDict = DirectCast(entObj.ExtensionDictionary.GetObject(OpenMode.ForWrite), DBDictionary)

                ' Actializamos los datos de nuestro objeto Xrecord en el diccionario
                newObjExtDict.SetAt(EntryName, newObj)

                ' Agregamos nuestro nuevo objeto Xrecord al gestor de transacciones cerrándolo
                myT.AddNewlyCreatedDBObject(newObj, True)


                myT.Commit()
            Catch ex As System.Exception
                myT.Abort()
            End Try
        End Using
    End Sub

#End Region
End Class

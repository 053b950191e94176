Imports System.Xml.Serialization
Imports System.IO
Imports System.Text
Imports System.Xml
Imports System.Runtime.InteropServices

''' <summary>
''' Loads unit categories from an XML file when constructed, keeps them in memory for lookups and
''' edits, and writes them back whenever Categories is assigned or SaveCategoryProperty is called;
''' ComClass exposes this class and its nested types to COM.
''' </summary>
<ComClass(HyDrawUnits.ClassId, HyDrawUnits.InterfaceId, HyDrawUnits.EventsId)> _
Public Class HyDrawUnits
    ''' <summary>
    ''' Fixed GUIDs give the COM class, its interface and its events a stable identity, so
    ''' registered COM clients keep binding to it; the nested classes follow the same pattern.
    ''' </summary>
    Public Const ClassId As String = "94CBB1E2-5E92-4664-8F02-599443D96E60"
    Public Const InterfaceId As String = "AB0D3A68-21AE-4AAF-ADFD-38BACC3FC902"
    Public Const EventsId As String = "9C3480EF-2462-46B8-B675-42AA9C1DF11B"

    ''' <summary>
    ''' The path must be stored before reading, because ReadCategoryProperty takes the file name
    ''' from this field.
    ''' </summary>
    Public Sub New(ByVal Path As String)
        'set default path
        mvarUnitCategoriesFile = Path
        ReadCategoryProperty()
    End Sub
    Private mvarUnitCategoriesProp As Units
    Private mvarUnitCategoriesFile As String
    ''' <summary>
    ''' Assigning a new Units object replaces the in-memory categories and immediately overwrites
    ''' the XML file; edits made in place through the getter are not written until the setter or
    ''' SaveCategoryProperty runs.
    ''' </summary>
    Public Property Categories() As Units
        Get
            Categories = mvarUnitCategoriesProp
        End Get
        Set(ByVal vNewValue As Units)
            mvarUnitCategoriesProp = vNewValue
            'save property
            SaveCategoryProperty(mvarUnitCategoriesProp)
        End Set
    End Property

    ''' <summary>
    ''' Returns the display names in the same order as UnitCategories, so index i here matches index
    ''' i there, for example as the quantityIndex for RemoveCaterory.
    ''' </summary>
    Public ReadOnly Property CateroryList() As String()
        Get
            Dim caterories(mvarUnitCategoriesProp.UnitCategories.Length - 1) As String
            For index As Integer = 0 To mvarUnitCategoriesProp.UnitCategories.Length - 1
                caterories(index) = mvarUnitCategoriesProp.UnitCategories(index).Name
            Next
            CateroryList = caterories
        End Get
    End Property

    ''' <summary>
    ''' ASCII decoding maps each byte to one character; bytes above 127 come out as question marks.
    ''' </summary>
    Public Shared Function ByteArrayToStr(ByVal dBytes As Byte()) As String
        Dim strtext As String
        Dim enc As New System.Text.ASCIIEncoding()
        strtext = enc.GetString(dBytes)
        ByteArrayToStr = strtext
    End Function
#Region "Serialize JalnoVikCAD property"
    ''' <summary>
    ''' Deserializes the whole Units tree from the stored path and replaces the in-memory categories
    ''' with the result.
    ''' </summary>
    Public Sub ReadCategoryProperty()
        Dim mvCategories As Units = Nothing
        Dim newCategories As Units = Nothing
        ' XmlSerializer reflects over Units and the types it contains to map their public
        ' read-write properties to XML elements.
        Dim xmlSerializer As New XmlSerializer(GetType(Units))
        Dim strFileName As String = mvarUnitCategoriesFile
        Dim myReader As StreamReader = Nothing
        Try
            myReader = New StreamReader(strFileName)
            newCategories = New Units()
            newCategories = CType(xmlSerializer.Deserialize(myReader), Units)
            myReader.Close()
            xmlSerializer = Nothing
            myReader = Nothing
        Catch ex As Exception
            newCategories = New Units()
        Finally
            If myReader IsNot Nothing Then myReader.Close()
        End Try
        mvarUnitCategoriesProp = New Units()
        mvarUnitCategoriesProp = newCategories
    End Sub
    ''' <summary>
    ''' Overwrites the file at the stored path with the serialized obj; StreamWriter writes UTF-8,
    ''' and nothing here catches a failure to open or write the file.
    ''' </summary>
    Public Sub SaveCategoryProperty(ByVal obj As Units)
        Dim strFileName As String = mvarUnitCategoriesFile
        Dim xmlSerializer As XmlSerializer = New XmlSerializer(GetType(Units))
        Dim myWriter As New StreamWriter(strFileName)
        xmlSerializer.Serialize(myWriter, obj)
        myWriter.Close()
        xmlSerializer = Nothing
        myWriter = Nothing
    End Sub
#End Region
    ''' <summary>
    ''' Root of the XML document; the serializer uses its parameterless constructor and public
    ''' read-write properties, and skips the parameterized read-only lookups below.
    ''' </summary>
    <Serializable()> _
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42")> _
    <System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
    <ComClass(Units.ClassId, Units.InterfaceId, Units.EventsId)> _
    Public Class Units
        Public Const ClassId As String = "E03BE770-11AA-47C5-845A-87FCC8448B57"
        Public Const InterfaceId As String = "C91B6D4C-B556-4A3E-BAB2-49F70256B6FD"
        Public Const EventsId As String = "F02081E0-9A2B-4EC8-84D4-A61B0AB3EFE8"
#Region "Add new Property"
        ''' <summary>
        ''' Stays Nothing until a file supplies categories or AddCaterory runs; every lookup below
        ''' reads Length, so calling one while this is Nothing throws NullReferenceException.
        ''' </summary>
        Private mvrUnitCategory As UnitCategory()

        ''' <summary>
        ''' Serialized as an UnitCategories element wrapping one child element per category, with
        ''' unqualified element names.
        ''' </summary>
        <System.Xml.Serialization.XmlArrayAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified), _
           System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=False)> _
        Public Property UnitCategories() As UnitCategory()
            Get
                Return Me.mvrUnitCategory
            End Get
            Set(ByVal value As UnitCategory())
                Me.mvrUnitCategory = value
            End Set
        End Property
        ''' <summary>
        ''' Linear scan that returns the first category whose ID matches, so later entries with a
        ''' duplicate ID are never found; returns Nothing when nothing matches.
        ''' </summary>
        Public ReadOnly Property UnitCategory(ByVal CategoryID As Integer) As UnitCategory
            Get
                For index As Integer = 0 To mvrUnitCategory.Length - 1
                    If mvrUnitCategory(index).ID = CategoryID Then
                        Return mvrUnitCategory(index)
                    End If
                Next
                Return Nothing
            End Get
        End Property
        ''' <summary>
        ''' Same first-match scan as the ID lookup, keyed on the display Name instead.
        ''' </summary>
        Public ReadOnly Property UnitByDisplayName(ByVal CategoryName As String) As UnitCategory
            Get
                For index As Integer = 0 To mvrUnitCategory.Length - 1
                    If mvrUnitCategory(index).Name = CategoryName Then
                        Return mvrUnitCategory(index)
                    End If
                Next
                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' First-match scan on InternalName; UnitCategoryExist applies the same test, so a name it
        ''' accepts always yields a non-Nothing result here.
        ''' </summary>
        Public ReadOnly Property UnitByInternalName(ByVal CatInternalName As String) As UnitCategory
            Get
                For index As Integer = 0 To mvrUnitCategory.Length - 1
                    If mvrUnitCategory(index).InternalName = CatInternalName Then
                        Return mvrUnitCategory(index)
                    End If
                Next
                Return Nothing
            End Get
        End Property

        Public ReadOnly Property UnitCategoryExist(ByVal CategoryInternalName As String) As Boolean
            Get
                For index As Integer = 0 To mvrUnitCategory.Length - 1
                    If mvrUnitCategory(index).InternalName = CategoryInternalName Then
                        Return True
                    End If
                Next
                Return False
            End Get
        End Property
        ''' <summary>
        ''' ID-based counterpart of UnitCategoryExist; it agrees with the UnitCategory lookup the
        ''' same way.
        ''' </summary>
        Public ReadOnly Property UnitCategoryExistByID(ByVal CategoryID As Integer) As Boolean
            Get
                For index As Integer = 0 To mvrUnitCategory.Length - 1
                    If mvrUnitCategory(index).ID = CategoryID Then
                        Return True
                    End If
                Next
                Return False
            End Get
        End Property
        ''' <summary>
        ''' Appends by growing the array one slot: from Nothing, ReDim Preserve to upper bound 0
        ''' makes a one-element array; otherwise the new upper bound equals the old length, so
        ''' length 3 becomes 4 and the category lands at index 3. Duplicates are not checked.
        ''' </summary>
        Public Sub AddCaterory(ByVal Category As UnitCategory)
            If mvrUnitCategory Is Nothing Then
                ReDim Preserve mvrUnitCategory(0)
                mvrUnitCategory(0) = Category
            Else
                ReDim Preserve mvrUnitCategory(mvrUnitCategory.Length)
                mvrUnitCategory(mvrUnitCategory.Length - 1) = Category
            End If
        End Sub
        ''' <summary>
        ''' Shifts every later entry one slot left over quantityIndex, then trims the last slot;
        ''' with four entries and quantityIndex 1, entries 2 and 3 move to 1 and 2 and the array
        ''' shrinks to three. Removing the only entry leaves an empty array, not Nothing.
        ''' </summary>
        Public Sub RemoveCaterory(ByVal quantityIndex As Integer)
            Dim count As Integer = mvrUnitCategory.Length
            For i As Integer = quantityIndex To mvrUnitCategory.Length - 2
                mvrUnitCategory(i) = mvrUnitCategory(i + 1)
            Next
            ReDim Preserve mvrUnitCategory(mvrUnitCategory.Length - 2)
        End Sub
#End Region
    End Class

    ''' <summary>
    ''' One category as stored in the XML: its ID, display and internal names, the metric and
    ''' imperial primary and alternate unit names, and its list of units.
    ''' </summary>
    <Serializable()> _
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42")> _
    <System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
    <ComClass(UnitCategory.ClassId, UnitCategory.InterfaceId, UnitCategory.EventsId)> _
    Public Class UnitCategory
        Public Const ClassId As String = "FB19BFBD-96E4-4E63-8512-25DBFFDCE122"
        Public Const InterfaceId As String = "3C82E342-C442-44E9-B636-4BB7519C0161"
        Public Const EventsId As String = "28266C49-D6DF-4941-82FD-BEF91DB74262"
#Region "Add new Property"
        ''' <summary>
        ''' Starting every string at empty means elements missing from the XML, which the serializer
        ''' leaves untouched after this constructor, read back as empty rather than Nothing; Units
        ''' is not initialized and stays Nothing.
        ''' </summary>
        Public Sub New()
            mvarUnitCatID = 0
            mvrCatName = String.Empty
            mvrCatInternalName = String.Empty
            mvrPrimaryUnitMetric = String.Empty
            mvarAlternateUnitMetric = String.Empty
            mvrPrimaryUnitImperial = String.Empty
            mvrAlternateUnitImperial = String.Empty
        End Sub

        Private mvarUnitCatID As Integer
        Private mvrCatName As String
        Private mvrCatInternalName As String
        Private mvrPrimaryUnitMetric As String
        Private mvarAlternateUnitMetric As String
        Private mvrPrimaryUnitImperial As String
        Private mvrAlternateUnitImperial As String
        Public Property ID() As Integer
            Get
                ID = mvarUnitCatID
            End Get
            Set(ByVal Value As Integer)
                mvarUnitCatID = Value
            End Set
        End Property
        Public Property Name() As String
            Get
                Name = mvrCatName
            End Get
            Set(ByVal Value As String)
                mvrCatName = Value
            End Set
        End Property
        Public Property InternalName() As String
            Get
                InternalName = mvrCatInternalName
            End Get
            Set(ByVal Value As String)
                mvrCatInternalName = Value
            End Set
        End Property
        Public Property PrimaryUnitMetric() As String
            Get
                PrimaryUnitMetric = mvrPrimaryUnitMetric
            End Get
            Set(ByVal Value As String)
                mvrPrimaryUnitMetric = Value
            End Set
        End Property
        Public Property AlternateUnitMetric() As String
            Get
                AlternateUnitMetric = mvarAlternateUnitMetric
            End Get
            Set(ByVal Value As String)
                mvarAlternateUnitMetric = Value
            End Set
        End Property
        Public Property PrimaryUnitImperial() As String
            Get
                PrimaryUnitImperial = mvrPrimaryUnitImperial
            End Get
            Set(ByVal Value As String)
                mvrPrimaryUnitImperial = Value
            End Set
        End Property
        Public Property AlternateUnitImperial() As String
            Get
                AlternateUnitImperial = mvrAlternateUnitImperial
            End Get
            Set(ByVal Value As String)
                mvrAlternateUnitImperial = Value
            End Set
        End Property
        ''' <summary>
        ''' Like UnitCategories in Units, this stays Nothing until it is set or AddUnit runs, and
        ''' the lookups below throw while it is.
        ''' </summary>
        Private mvrUnits As Unit()
        Public Property Units() As Unit()
            Get
                Return Me.mvrUnits
            End Get
            Set(ByVal value As Unit())
                Me.mvrUnits = value
            End Set
        End Property
        ''' <summary>
        ''' Returns the first unit whose InternalName matches, or Nothing; UnitExist applies the
        ''' same test.
        ''' </summary>
        Public ReadOnly Property UnitByInternalName(ByVal UnitInternalName As String) As Unit
            Get
                For index As Integer = 0 To mvrUnits.Length - 1
                    If mvrUnits(index).InternalName = UnitInternalName Then
                        Return mvrUnits(index)
                    End If
                Next
                Return Nothing
            End Get
        End Property
        ''' <summary>
        ''' Same scan keyed on DisplayName, so when two units share a display name the earlier one
        ''' is returned.
        ''' </summary>
        Public ReadOnly Property UnitByDisplayName(ByVal UnitName As String) As Unit
            Get
                For index As Integer = 0 To mvrUnits.Length - 1
                    If mvrUnits(index).DisplayName = UnitName Then
                        Return mvrUnits(index)
                    End If
                Next
                Return Nothing
            End Get
        End Property
        Public ReadOnly Property UnitExist(ByVal UnitInternalName As String) As Boolean
            Get
                For i As Integer = 0 To mvrUnits.Length - 1
                    If mvrUnits(i).InternalName = UnitInternalName Then Return True
                Next
                Return False
            End Get
        End Property
        ''' <summary>
        ''' Grows the unit array by one exactly as AddCaterory does, appending at the end without
        ''' checking for an existing InternalName.
        ''' </summary>
        Public Sub AddUnit(ByVal Unit As Unit)
            If mvrUnits Is Nothing Then
                ReDim Preserve mvrUnits(0)
                mvrUnits(0) = Unit
            Else
                ReDim Preserve mvrUnits(mvrUnits.Length)
                mvrUnits(mvrUnits.Length - 1) = Unit
            End If
        End Sub
        ''' <summary>
        ''' Same left shift and trim as RemoveCaterory; Index is a position in Units, not an ID or a
        ''' name.
        ''' </summary>
        Public Sub RemoveUnit(ByVal Index As Integer)
            Dim count As Integer = mvrUnits.Length
            For i As Integer = Index To mvrUnits.Length - 2
                mvrUnits(i) = mvrUnits(i + 1)
            Next
            ReDim Preserve mvrUnits(mvrUnits.Length - 2)
        End Sub
#End Region
    End Class

    ''' <summary>
    ''' A single unit: the name shown to users and the internal name that the lookups key on, both
    ''' starting empty.
    ''' </summary>
    <ComClass(Unit.ClassId, Unit.InterfaceId, Unit.EventsId)> _
    Public Class Unit
        Public Const ClassId As String = "2F882910-76DC-40B1-89AF-7D73FB4E65E5"
        Public Const InterfaceId As String = "D1689DD8-D0EC-43E9-9BAF-965251C316AB"
        Public Const EventsId As String = "C5E9714F-E84A-439D-94DF-ADEC1EDB0D5F"
        Public Sub New()
            mvrUnitName = String.Empty
            mvrUnitInternalName = String.Empty
        End Sub
        Private mvrUnitName As String
        Private mvrUnitInternalName As String
        Public Property DisplayName() As String
            Get
                DisplayName = mvrUnitName
            End Get
            Set(ByVal Value As String)
                mvrUnitName = Value
            End Set
        End Property
        Public Property InternalName() As String
            Get
                InternalName = mvrUnitInternalName
            End Get
            Set(ByVal Value As String)
                mvrUnitInternalName = Value
            End Set
        End Property
    End Class

End Class

' Maps a product catalog XML document onto nested objects that XmlSerializer reads and writes. A
' Products root holds repeated Product elements, and each Product holds repeated ProductVersion
' elements. Each version holds one Updates element that wraps repeated Update elements. Scalar
' values travel as XML attributes and nested types as child elements, so the attribute and element
' names in the serializer attributes, not the property names, define the file format. Every array
' and string field starts as Nothing, so callers walking the tree should check each level before
' iterating.
Imports System.Xml.Serialization
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
Partial Public Class Products
    Inherits Object

    ''' <summary>
    ''' Holds the Product children in document order; the property exposes this same array
    ''' reference, so changes made to its items through the getter change the serialized output.
    ''' </summary>
    Private itemsLists() As Product

    ''' <summary>
    ''' Because XmlElement sits on an array, each item is written as a sibling Product element
    ''' directly under the root with no extra wrapper element, and Unqualified writes those children
    ''' without a namespace prefix.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("Product", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property Product() As Product()
        Get
            Return Me.itemsLists
        End Get
        Set(value As Product())
            Me.itemsLists = value
        End Set
    End Property


End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
Partial Public Class Product
    Inherits Object

    ''' <summary>
    ''' Holds the version list for this product; it stays Nothing until the serializer or a caller
    ''' assigns it.
    ''' </summary>
    Private itemsProductVersion() As ProductVersion

    Private mvarProductName As String

    Private mvarProductID As String

    Private mvarinclude As String

    Private mvarFullName As String

    ''' <summary>
    ''' Each item is written as an unwrapped ProductVersion child element, the same flattening used
    ''' by Products.Product.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("ProductVersion", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property ProductVersion() As ProductVersion()
        Get
            Return Me.itemsProductVersion
        End Get
        Set(value As ProductVersion())
            Me.itemsProductVersion = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute("ProductName")> _
    Public Property ProductName() As String
        Get
            Return Me.mvarProductName
        End Get
        Set(value As String)
            Me.mvarProductName = value
        End Set
    End Property

    ''' <summary>
    ''' XML names are case-sensitive, so this "FullName" attribute differs from the lowercase
    ''' "fullName" attribute on ProductVersion; renaming either breaks existing files.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute("FullName")> _
    Public Property FullName() As String
        Get
            Return Me.mvarFullName
        End Get
        Set(value As String)
            Me.mvarFullName = value
        End Set
    End Property

    ''' <summary>
    ''' Maps the lowercase "include" attribute; its value is carried as plain text, and nothing here
    ''' interprets it.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute("include")> _
    Public Property Include() As String
        Get
            Return Me.mvarinclude
        End Get
        Set(value As String)
            Me.mvarinclude = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute("ProductID")> _
    Public Property ProductID() As String
        Get
            Return Me.mvarProductID
        End Get
        Set(value As String)
            Me.mvarProductID = value
        End Set
    End Property

End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"), _
 System.SerializableAttribute(), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
Partial Public Class ProductVersion
    Inherits Object

    ''' <summary>
    ''' Holds a single Updates wrapper rather than an array, so a version carries at most one
    ''' Updates child element, which in turn holds the repeated Update items.
    ''' </summary>
    Private itemupdates1 As Updates

    Private mvarversion As String

    Private mvarfullName As String

    Private mvarVersionName As String

    Private mvarRegistryPath As String

    <System.Xml.Serialization.XmlAttributeAttribute("Version")> _
    Public Property Version() As String
        Get
            Return Me.mvarversion
        End Get
        Set(value As String)
            Me.mvarversion = value
        End Set
    End Property

    ''' <summary>
    ''' Uses a lowercase attribute name, unlike Product.FullName, so the two attributes are matched
    ''' separately when reading.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute("fullName")> _
    Public Property fullName() As String
        Get
            Return Me.mvarfullName
        End Get
        Set(value As String)
            Me.mvarfullName = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute("VersionName")> _
 Public Property VersionName() As String
        Get
            Return Me.mvarVersionName
        End Get
        Set(value As String)
            Me.mvarVersionName = value
        End Set
    End Property

    ''' <summary>
    ''' Unlike the arrays above, this adds a level of nesting: ProductVersion &gt; Updates &gt;
    ''' Update.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("Updates", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property Updates() As Updates
        Get
            Return Me.itemupdates1
        End Get
        Set(value As Updates)
            Me.itemupdates1 = value
        End Set
    End Property

    ''' <summary>
    ''' Independent of Update.RegistryPath; the two attributes sit on different elements and are not
    ''' linked by this code.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute("RegistryPath")> _
    Public Property RegistryPath() As String
        Get
            Return Me.mvarRegistryPath
        End Get
        Set(value As String)
            Me.mvarRegistryPath = value
        End Set
    End Property

End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"), _
 System.SerializableAttribute(), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
Partial Public Class Updates
    Inherits Object

    ''' <summary>
    ''' Holds the Update items inside the Updates wrapper element; it stays Nothing until assigned.
    ''' </summary>
    Private itemupdates() As Update

    ''' <summary>
    ''' XmlSerializer needs a public parameterless constructor to create instances while reading;
    ''' the other classes get an implicit one from the compiler.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

''' <summary>
''' Each item is written as an unwrapped Update child of the Updates element.
''' </summary>
<System.Xml.Serialization.XmlElementAttribute("Update", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
Public Property Update() As Update()
        Get
            Return Me.itemupdates
        End Get
        Set(value As Update())
            Me.itemupdates = value
        End Set
    End Property

End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
Partial Public Class Update
    Inherits Object

    ''' <summary>
    ''' Typed as DateTime, so the attribute text must parse as an XML dateTime when read, and the
    ''' value is written back in that format; a missing attribute leaves the default DateTime value.
    ''' </summary>
    Private mvarReleaseDate As DateTime

    Private mvarUpdateName As String

    Private mvarBuildnumber As String

    Private mvarLanguage As String

    Private mvarApplicability As String

    Private mvarSize As String

    Private mvarComment As String

    Private mvarDate As DateTime

    Private mvarDetail As String

    Private mvarUpdateID As String

    Private mvarUpdateInstallInfo As String

    Private mvarRegistryPath As String

    <System.Xml.Serialization.XmlAttributeAttribute("UpdateName")> _
    Public Property UpdateName() As String
        Get
            Return Me.mvarUpdateName
        End Get
        Set(value As String)
            Me.mvarUpdateName = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute("UpdateInstallInfo")> _
    Public Property UpdateInstallInfo() As String
        Get
            Return Me.mvarUpdateInstallInfo
        End Get
        Set(value As String)
            Me.mvarUpdateInstallInfo = value
        End Set
    End Property

    ''' <summary>
    ''' The attribute name uses a capital N ("BuildNumber") while the property is spelled
    ''' Buildnumber, so the XML spelling must be kept when editing either.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute("BuildNumber")> _
    Public Property Buildnumber() As String
        Get
            Return Me.mvarBuildnumber
        End Get
        Set(value As String)
            Me.mvarBuildnumber = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute("Language")> _
    Public Property Language() As String
        Get
            Return Me.mvarLanguage
        End Get
        Set(value As String)
            Me.mvarLanguage = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute("Applicability")> _
    Public Property Applicability() As String
        Get
            Return Me.mvarApplicability
        End Get
        Set(value As String)
            Me.mvarApplicability = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute("Size")> _
    Public Property Size() As String
        Get
            Return Me.mvarSize
        End Get
        Set(value As String)
            Me.mvarSize = value
        End Set
    End Property

    ''' <summary>
    ''' Maps to the plural "Comments" attribute even though the property is singular; XML input
    ''' using "Comment" would not fill this property.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute("Comments")> _
    Public Property Comment() As String
        Get
            Return Me.mvarComment
        End Get
        Set(value As String)
            Me.mvarComment = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute("Detail")> _
    Public Property Detail() As String
        Get
            Return Me.mvarDetail
        End Get
        Set(value As String)
            Me.mvarDetail = value
        End Set
    End Property

    ''' <summary>
    ''' Because the property is a value type, it is always written on output, even when never set,
    ''' unlike the string attributes, which are left out while Nothing.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute("ReleaseDate")> _
    Public Property ReleaseDate() As Date
        Get
            Return Me.mvarReleaseDate
        End Get
        Set(value As Date)
            Me.mvarReleaseDate = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute("UpdateID")> _
    Public Property UpdateID() As String
        Get
            Return Me.mvarUpdateID
        End Get
        Set(value As String)
            Me.mvarUpdateID = value
        End Set
    End Property


    ''' <summary>
    ''' Shares its attribute name with ProductVersion.RegistryPath, but it is read only from Update
    ''' elements.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute("RegistryPath")> _
    Public Property RegistryPath() As String
        Get
            Return Me.mvarRegistryPath
        End Get
        Set(value As String)
            Me.mvarRegistryPath = value
        End Set
    End Property

End Class

Imports System.Xml.Serialization
''' <summary>
''' Holds XML-serializable ERP lookup settings. A list of ERPProperty entries is serialized as child
''' elements, and the data sheet name, search flag, lookup column and password are written as
''' attributes. When XmlSerializer loads the list, it fills the array through the ERPProperties
''' setter. AddColumn later grows that same backing array.
''' </summary>
Public Class ERPPropertiesList
    Private PropertiesField() As ERPProperty
    ''' <summary>
    ''' Each entry is written as an unqualified &lt;ERPProperty&gt; element, and Nothing entries are
    ''' not allowed in the array.
    ''' </summary>
    <XmlArrayItemAttribute("ERPProperty", GetType(ERPProperty), Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable:=False)> _
    Public Property ERPProperties() As ERPProperty()
        Get
            Return Me.PropertiesField
        End Get
        Set(ByVal value As ERPProperty())
            Me.PropertiesField = Value
        End Set
    End Property
    Private dataSheetNAmeField As String

    <XmlAttributeAttribute()> _
    Public Property DataSheetName() As String
        Get
            Return dataSheetNAmeField
        End Get
        Set(ByVal value As String)
            dataSheetNAmeField = value
        End Set
    End Property
    ''' <summary>
    ''' Starts True, so a document without this attribute keeps searching by part number after
    ''' deserialization.
    ''' </summary>
    Private SerachUsingPartNumberField As Boolean = True
    <XmlAttributeAttribute()> _
    Public Property SearchUsingPartnumber() As String
        Get
            Return SerachUsingPartNumberField
        End Get
        Set(ByVal value As String)
            SerachUsingPartNumberField = value
        End Set
    End Property
    Private modelCodeColumnField As String

    <XmlAttributeAttribute()> _
    Public Property ModelCodeOrPartNoColumn() As String
        Get
            Return modelCodeColumnField
        End Get
        Set(ByVal value As String)
            modelCodeColumnField = value
        End Set
    End Property
    Private PasswordField As String

    <XmlAttributeAttribute()> _
    Public Property Password() As String
        Get
            Return PasswordField
        End Get
        Set(ByVal value As String)
            PasswordField = value
        End Set
    End Property
    ''' <summary>
    ''' Grows the array by one and stores the new entry last, e.g. length 3 becomes indices 0 to 3
    ''' with the new entry at 3. Existing entries keep their order.
    ''' </summary>
    Public Sub AddColumn(ByVal oCol As ERPProperty)
        Dim l As Integer = If(PropertiesField Is Nothing, 0, PropertiesField.Length)
        ReDim Preserve PropertiesField(l)
        PropertiesField(l) = oCol
    End Sub
End Class
''' <summary>
''' One mapping of an ERP property to a data sheet column, serialized entirely as attributes of its
''' element.
''' </summary>
<Serializable()>
<XmlType(AnonymousType:=True)>
Public Class ERPProperty
    Private displayNameField As String

    <XmlAttributeAttribute()> _
    Public Property DisplayName() As String
        Get
            Return displayNameField
        End Get
        Set(ByVal value As String)
            displayNameField = value
        End Set
    End Property

    Private internalNameField As String

    <XmlAttributeAttribute()> _
    Public Property InternalName() As String
        Get
            Return internalNameField
        End Get
        Set(ByVal value As String)
            internalNameField = value
        End Set
    End Property

    ''' <summary>
    ''' Name of the data sheet column this property is read from.
    ''' </summary>
    Private ColumnNameField As String

    <XmlAttributeAttribute()> _
    Public Property ColumnName() As String
        Get
            Return Me.ColumnNameField
        End Get
        Set(ByVal value As String)
            Me.ColumnNameField = value
        End Set
    End Property
End Class

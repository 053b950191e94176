Option Explicit On
Imports System.Xml.Serialization
Imports System.Xml.Schema
Imports System.ComponentModel
Imports System.Xml
Imports System.Globalization
Imports HyDrawCAD2024_Utility.Settings

''This class represents the XML config file self it contains all the formats 
<Serializable(),  _
    System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"),  _
    System.Diagnostics.DebuggerStepThrough(),  _
    System.ComponentModel.DesignerCategoryAttribute("code"),  _
    System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True), XmlRoot([Namespace]:="", IsNullable:=False)> _
    Public Class ListSettings

    '''<remarks/>
    <XmlElement("Lists", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property Lists() As Lists
        Get
            Return Me.itemsField
        End Get
        Set(ByVal value As Lists)
            Me.itemsField = value
        End Set
    End Property

    Private itemsField As Lists

    Sub New()
        itemsField = New Lists()
    End Sub
End Class

'''<remarks/>
<Serializable(),  _
    System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"),  _
    System.Diagnostics.DebuggerStepThrough(),  _
    System.ComponentModel.DesignerCategoryAttribute("code"),  _
    System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
    Public Class Lists

    ''' <summary>
    ''' Formats are kept in a plain array that grows by one slot on every add, and stays Nothing
    ''' until the first format is added or the serializer fills it.
    ''' </summary>
    Private itemsLists() As ListFormats

    '''<remarks/>
    <XmlElement("List", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property Formats() As ListFormats()
        Get
            Return Me.itemsLists
        End Get
        Set(ByVal value As ListFormats())
            Me.itemsLists = value
        End Set
    End Property

    ''' <summary>
    ''' Looks a format up by list name, ignoring case through invariant upper-casing. The getter
    ''' returns the first match, or Nothing when no name matches. The setter replaces every entry
    ''' whose name matches, not just the first.
    ''' </summary>
    <XmlAttribute()> _
    Public Property Formats(ByVal oListName As String) As ListFormats
        Get
            Dim varReturn As ListFormats
            Dim iCtr As Integer
            If Me.itemsLists Is Nothing Then Return Nothing
            For iCtr = 0 To Me.itemsLists.Length - 1
                If Me.itemsLists(iCtr).ListName.ToUpperInvariant = oListName.ToUpperInvariant Then
                    varReturn = Me.itemsLists(iCtr)
                    Exit For
                End If
            Next
            Return varReturn
        End Get
        Set(ByVal value As ListFormats)
            Dim iCtr As Integer
            For iCtr = 0 To Me.itemsLists.Length - 1
                If Me.itemsLists(iCtr).ListName.ToUpperInvariant = oListName.ToUpperInvariant Then
                    Me.itemsLists(iCtr) = value
                End If
            Next
        End Set
    End Property

    ''' <summary>
    ''' In VB, ReDim takes the upper bound, so ReDim to the current Length adds exactly one slot.
    ''' For example, three formats (indices 0 to 2) become four, and the new one goes to index 3.
    ''' </summary>
    Friend Sub AddFormats(ByVal Format As ListFormats)
        If Me.itemsLists Is Nothing Then
            ReDim Preserve Me.itemsLists(0)
            Me.itemsLists(0) = Format
        Else
            ReDim Preserve Me.itemsLists(Me.itemsLists.Length)
            Me.itemsLists(Me.itemsLists.Length - 1) = Format
        End If
    End Sub

End Class

'''<remarks/>
<Serializable(),  _
    System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"),  _
    System.Diagnostics.DebuggerStepThrough(),  _
    System.ComponentModel.DesignerCategoryAttribute("code"),  _
    System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
    Public Class ListFormats

    ''' <summary>
    ''' Holds the formats of one list. The first format ever added also decides DefaultFormat.
    ''' </summary>
    Private formatField() As Formats

    ''' <summary>
    ''' Names the format used when none is chosen; it is set automatically only by the first
    ''' AddFormat call.
    ''' </summary>
    Private mvarDefaultFormat As String
    Private mvarLists As String

    '''<remarks/>
    <XmlElement("Format", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property Format() As Formats()
        Get
            Return Me.formatField
        End Get
        Set(ByVal value As Formats())
            Me.formatField = value
        End Set
    End Property

    '''<remarks/>
    <XmlAttribute("ListName")> _
    Public Property ListName() As String
        Get
            Return mvarLists
        End Get
        Set(ByVal value As String)
            mvarLists = value
        End Set
    End Property
    <XmlAttribute("DefaultFormat")> _
    Public Property DefaultFormat() As String
        Get
            Return mvarDefaultFormat
        End Get
        Set(ByVal value As String)
            mvarDefaultFormat = value
        End Set
    End Property

    ''' <summary>
    ''' Only the very first format added becomes DefaultFormat. Later adds leave it alone, so the
    ''' default changes only through the property or the XML attribute.
    ''' </summary>
    Friend Sub AddFormat(ByVal Format As Formats)
        If Me.formatField Is Nothing Then
            ReDim Preserve Me.formatField(0)
            Me.formatField(0) = Format
            mvarDefaultFormat = Format.Name
        Else
            ReDim Preserve Me.formatField(Me.formatField.Length)
            Me.formatField(Me.formatField.Length - 1) = Format
        End If
    End Sub
End Class

'''<remarks/>
<Serializable(),  _
    System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"),  _
    System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
    Public Class Formats

    '''<remarks/>
    <XmlArray(Form:=XmlSchemaForm.Unqualified),  _
        XmlArrayItem("Column", GetType(Columns), Form:=XmlSchemaForm.Unqualified, IsNullable:=False)> _
    Public Property Columns() As Columns()
        Get
            Return Me.columnsField
        End Get
        Set(ByVal value As Columns())
            Me.columnsField = value
        End Set
    End Property

    ''' <summary>
    ''' Column definitions in display order. They are serialized as a wrapped array of Column
    ''' elements.
    ''' </summary>
    Private columnsField() As Columns

    Private nameField As String

    ''' <summary>
    ''' Layout options read from XML attributes. Text sizes, start row and start column are kept as
    ''' raw strings, so callers must parse them.
    ''' </summary>
    Private mvrHeaderunit As Boolean
    Private mvrUpperCase As Boolean
    Private mvrTextSizeInch As String
    Private mvrTextSizeMM As String
    Private mvrHeading As String
    Private mvrAscending As Boolean
    Private mvrTemplatepath As String
    Private mvrStartRow As String
    Private mvrStartColumn As String

    '''<remarks/>
    <XmlAttribute("Name")> _
    Public Property Name() As String
        Get
            Return Me.nameField
        End Get
        Set(ByVal value As String)
            Me.nameField = value
        End Set
    End Property

    <XmlAttribute("HeaderUnit")> _
    Public Property HeaderUnit() As Boolean
        Get
            Return mvrHeaderunit
        End Get
        Set(ByVal value As Boolean)
            mvrHeaderunit = value
        End Set
    End Property
    <XmlAttribute("UpperCase")> _
    Public Property UpperCase() As Boolean
        Get
            Return mvrUpperCase
        End Get
        Set(ByVal value As Boolean)
            mvrUpperCase = value
        End Set
    End Property
    <XmlAttribute("TextSizeInch")> _
    Public Property TextSizeInch() As String
        Get
            Return mvrTextSizeInch
        End Get
        Set(ByVal value As String)
            mvrTextSizeInch = value
        End Set
    End Property
    <XmlAttribute("TextSizeMM")> _
    Public Property TextSizeMM() As String
        Get
            Return mvrTextSizeMM
        End Get
        Set(ByVal value As String)
            mvrTextSizeMM = value
        End Set
    End Property

    <XmlAttribute("Heading")> _
    Public Property Heading() As String
        Get
            Return mvrHeading
        End Get
        Set(ByVal value As String)
            mvrHeading = value
        End Set
    End Property

    <XmlAttribute("Ascending")> _
    Public Property Ascending() As Boolean
        Get
            Return mvrAscending
        End Get
        Set(ByVal value As Boolean)
            mvrAscending = value
        End Set
    End Property

    <XmlAttribute("TemplatePath")> _
    Public Property TemplatePath() As String
        Get
            Return mvrTemplatepath
        End Get
        Set(ByVal value As String)
            mvrTemplatepath = value
        End Set
    End Property

    <XmlAttribute("StartRow")> _
    Public Property StartRow() As String
        Get
            Return mvrStartRow
        End Get
        Set(ByVal value As String)
            mvrStartRow = value
        End Set
    End Property

    <XmlAttribute("StartColumn")> _
    Public Property StartColumn() As String
        Get
            Return mvrStartColumn
        End Get
        Set(ByVal value As String)
            mvrStartColumn = value
        End Set
    End Property

    ''' <summary>
    ''' Appends one column by growing the array by a single slot. The array must already exist,
    ''' because Length is read before resizing.
    ''' </summary>
    Public Sub AddColumn(ByVal oCol As Columns)
        Dim iLen As Integer = Me.columnsField.Length
        ReDim Preserve Me.columnsField(Me.columnsField.Length)
        Me.columnsField(iLen) = oCol
    End Sub
    ''' <summary>
    ''' Removes the column at quantityIndex by shifting later columns left, then dropping the last
    ''' slot. For example, [A,B,C,D] with index 1 becomes [A,C,D,D] after the shift and [A,C,D]
    ''' after the ReDim.
    ''' </summary>
    Public Sub RemoveColumn(ByVal quantityIndex As Integer)
        Dim len As Integer = columnsField.Length
        Dim i As Integer

        For i = quantityIndex To columnsField.Length - 2
            columnsField(i) = columnsField(i + 1)
        Next

        ReDim Preserve Me.columnsField(0 To Me.columnsField.Length - 2)


    End Sub


End Class

'''<remarks/>
<Serializable(),  _
    System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"),  _
    System.Diagnostics.DebuggerStepThroughAttribute(),  _
    System.ComponentModel.DesignerCategoryAttribute("code"),  _
    System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
    Public Class Columns

    ''' <summary>
    ''' Serialized column settings. Name is the visible header, and InternalName is the key used to
    ''' fill the column.
    ''' </summary>
    Private mvrItemID As String
    Private mvrQuan As String
    Private mvrname As String
    Private mvrInternalName As String

    Private mvrcolAlignment As String

    ''' <summary>
    ''' False unless the XML carries IsDesignProperty="true".
    ''' </summary>
    Private mvarIsDesignProperty As Boolean = False

    <XmlAttributeAttribute()> _
    Public Property IsDesignProperty() As Boolean
        Get
            Return mvarIsDesignProperty
        End Get
        Set(ByVal value As Boolean)
            mvarIsDesignProperty = value
        End Set
    End Property

    '''<remarks/>
    <XmlAttributeAttribute()> _
    Public Property Name() As String
        Get
            Return mvrname
        End Get
        Set(ByVal value As String)
            mvrname = value
        End Set
    End Property

    <XmlAttributeAttribute()> _
    Public Property InternalName() As String
        Get
            Return mvrInternalName
        End Get
        Set(ByVal value As String)
            mvrInternalName = value
        End Set
    End Property

    <XmlAttributeAttribute()> _
    Public Property ColAlignment() As String
        Get
            Return mvrcolAlignment
        End Get
        Set(ByVal value As String)
            mvrcolAlignment = value
        End Set
    End Property
    ''' <summary>
    ''' Maps the alignment text, ignoring case, to a code: LEFT gives 0, CENTER gives 1, RIGHT gives
    ''' 2, and anything else falls back to 0. Because the property is typed String, the codes come
    ''' back as "0", "1" or "2".
    ''' </summary>
    Public ReadOnly Property IntColAlignment() As String
        Get
            Dim myUSCultureInfo As New System.Globalization.CultureInfo("en-US")
            If mvrcolAlignment Is Nothing OrElse mvrcolAlignment.ToUpper(myUSCultureInfo) = "LEFT" Then
                Return 0
            ElseIf mvrcolAlignment.ToUpper(myUSCultureInfo) = "CENTER" Then
                Return 1
            ElseIf mvrcolAlignment.ToUpper(myUSCultureInfo) = "RIGHT" Then
                Return 2
            Else
                Return 0
            End If
        End Get

    End Property

    ''' <summary>
    ''' A column may store a width in inches, millimetres or both. A value of 0 or less means "not
    ''' set", and GetWidthinCurrentUnit then falls back to the other unit.
    ''' </summary>
    Private mvrcolWidthIN As Double
    Private mvrcolWidthMM As Double

    '''<remarks/>
    <XmlAttributeAttribute()> _
    Public Property ColWidthIN() As Double
        Get
            Return mvrcolWidthIN
        End Get
        Set(ByVal value As Double)
            mvrcolWidthIN = value
        End Set
    End Property
    <XmlAttributeAttribute()> _
    Public Property ColWidthMM() As Double
        Get
            Return mvrcolWidthMM
        End Get
        Set(ByVal value As Double)
            mvrcolWidthMM = value
        End Set
    End Property
    ''' <summary>
    ''' Prefers the width stored in the requested unit and converts from the other unit only when
    ''' the requested one is not positive. For example, inch mode with 0 in and 50 mm gives Round(50
    ''' / 25.4, 2) = 1.97. Millimetre mode with 2 in and 0 mm gives Round(50.8, 1) = 50.8. When
    ''' neither width is set, the defaults are 1.5 in or 40 mm.
    ''' </summary>
    Public Function GetWidthinCurrentUnit(ByVal CurrentUnit As EnumUnitType) As Double

        If CurrentUnit = EnumUnitType.Inch Then
            If mvrcolWidthIN > 0 Then
                Return mvrcolWidthIN
            Else
                If mvrcolWidthMM > 0 Then
                    Return Math.Round((mvrcolWidthMM / 25.4), 2)
                Else
                    Return 1.5
                End If
            End If
        Else
            If mvrcolWidthMM > 0 Then
                Return mvrcolWidthMM
            Else
                If mvrcolWidthIN > 0 Then
                    Return Math.Round((mvrcolWidthIN * 25.4), 1)
                Else
                    Return 40
                End If
            End If
        End If
    End Function
    ''' <summary>
    ''' Writes only the field for the given unit and leaves the other unit's width untouched. An
    ''' earlier positive width in the other unit is therefore still returned when the list is shown
    ''' in that unit.
    ''' </summary>
    Public Function SetWidthInCurrentUnit(ByVal CurrentUnit As EnumUnitType, ByVal Value As Double) As Double
        If CurrentUnit = EnumUnitType.Inch Then
            Me.mvrcolWidthIN = Value
        Else
            Try
                If Value.ToString = "" Then
                    Me.mvrcolWidthMM = 25.4
                Else

                    Me.mvrcolWidthMM = Value
                End If
            Catch ex As Exception

            End Try

        End If
    End Function

End Class

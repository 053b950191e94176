' XML-serialization type generated by xsd for a ProductSetting root element with no namespace,
' which holds a single unqualified Products child.
Imports System.Xml.Serialization
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True), _
 System.Xml.Serialization.XmlRootAttribute([Namespace]:="", IsNullable:=False)> _
Partial Public Class ProductSetting
    Inherits Object

    ''' <summary>
    ''' When deserialized XML has no Products element, this field stays Nothing.
    ''' </summary>
    Private itemProducts As Products

    ''' <summary>
    ''' The catalogue document: &lt;ProductSetting&gt; holds one &lt;Products&gt; element.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("Products", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property Products() As Products
        Get
            Return Me.itemProducts
        End Get
        Set(value As Products)
            ' The serializer sets the Products element through this property when reading and
            ' reads it back when writing.
            Me.itemProducts = value
        End Set
    End Property

End Class

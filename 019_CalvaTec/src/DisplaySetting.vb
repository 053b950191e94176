Option Strict Off
Option Explicit On
Imports HyDrawCAD2024_Utility.Utility

Imports System.Xml.Serialization

Imports System.Data.OleDb
Imports System.Runtime.InteropServices

#Region "Display Setting"
''' <summary>
''' Root of the display-property XML, written with no namespace; it holds one Properties group
''' per entry, and each group holds its Property entries.
''' </summary>
<System.SerializableAttribute(), _
System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"), _
System.Diagnostics.DebuggerStepThroughAttribute(), _
System.ComponentModel.DesignerCategoryAttribute("code"), _
System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True), _
System.Xml.Serialization.XmlRootAttribute([Namespace]:="", IsNullable:=False)> _
Public Class DisplaySettings

	Private itemsField() As Properties

	''' <summary>
	''' XmlElement on an array writes each item as a repeated &lt;Properties&gt; element
	''' directly under the root, with no wrapping list element.
	''' </summary>
	<System.Xml.Serialization.XmlElementAttribute("Properties", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
	Public Property Properties() As Properties()
		Get
			Return Me.itemsField
		End Get
		Set(value As Properties())
			Me.itemsField = value
		End Set
	End Property

	''' <summary>
	''' Appends one group by growing the array one slot at a time. ReDim Preserve copies the
	''' whole array, so each call costs time in proportion to the current count.
	''' </summary>
	Friend Sub AddSettings(ByVal Oprop As Properties)

		If itemsField Is Nothing Then
			ReDim Preserve itemsField(0)
			itemsField(0) = Oprop
		Else
			' ReDim takes the upper bound, so passing the old Length adds exactly one slot.
			' With 3 items the bounds become 0 to 3 and the new group lands at index 3.
			ReDim Preserve itemsField(itemsField.Length)
			itemsField(itemsField.Length - 1) = Oprop
		End If
	End Sub

End Class

<System.SerializableAttribute(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
Public Class Properties

	Private formatField() As oProperty

	Private mvarDefaultFormat As String

	<System.Xml.Serialization.XmlElementAttribute("Property", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
	Public Property DisplayProperty() As oProperty()
		Get
			Return Me.formatField
		End Get
		Set(value As oProperty())
			Me.formatField = value
		End Set
	End Property

	''' <summary>
	''' Written as a Name attribute on the Properties element; the value is kept in
	''' mvarDefaultFormat.
	''' </summary>
	<System.Xml.Serialization.XmlAttributeAttribute()> _
	Public Property Name() As String
		Get
			Return mvarDefaultFormat
		End Get
		Set(ByVal value As String)
			mvarDefaultFormat = value
		End Set
	End Property

	''' <summary>
	''' Same one-slot append as DisplaySettings.AddSettings, used for the Property entries of
	''' this group.
	''' </summary>
	Friend Sub AddProperty(ByVal Oprop As oProperty)

		If formatField Is Nothing Then
			ReDim Preserve formatField(0)
			formatField(0) = Oprop
		Else
			ReDim Preserve formatField(formatField.Length)
			formatField(formatField.Length - 1) = Oprop
		End If
	End Sub
End Class

<System.SerializableAttribute(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
Public Class oProperty

	Private mvrInternalName As String

	''' <summary>
	''' The Boolean is set from 1, so a new entry starts checked (True) unless the XML or a
	''' caller sets it otherwise.
	''' </summary>
	Private mvrCheckStatus As Boolean = 1

	Private mvarDispName As String = String.Empty

	''' <summary>
	''' All three values are XML attributes, so each entry is stored as a single Property
	''' element with no child content.
	''' </summary>
	<System.Xml.Serialization.XmlAttributeAttribute()> _
	Public Property DisplayName() As String
		Get
			Return mvarDispName
		End Get
		Set(ByVal value As String)
			mvarDispName = value
		End Set
	End Property


	<System.Xml.Serialization.XmlAttributeAttribute()> _
	Public Property CheckStatus() As Boolean
		Get
			Return mvrCheckStatus
		End Get
		Set(ByVal value As Boolean)
			mvrCheckStatus = value
		End Set
	End Property

	<System.Xml.Serialization.XmlAttributeAttribute()> _
	Public Property InternalName() As String
		Get
			Return mvrInternalName
		End Get
		Set(ByVal value As String)
			mvrInternalName = value
		End Set
	End Property

End Class
#End Region

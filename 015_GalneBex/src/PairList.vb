Imports System.Xml.Serialization
''' <summary>
''' XML root that always holds one Lists object, created in the constructor so it is never Nothing
''' on a new instance.
''' </summary>
<Serializable(), System.CodeDom.Compiler.GeneratedCode("xsd", "2.0.50727.42"), System.Diagnostics.DebuggerStepThrough(), System.ComponentModel.DesignerCategory("code"), XmlType(AnonymousType:=True), XmlRoot([Namespace]:="", IsNullable:=False)> Public Class ListSettings
    Private itemsField As Lists

    Public Sub New()
        itemsField = New Lists
    End Sub
    <XmlElement("Lists", Form:=Xml.Schema.XmlSchemaForm.Unqualified)>
    Public Property Lists() As Lists
        Get
            Return Me.itemsField
        End Get
        Set(ByVal value As Lists)
            Me.itemsField = value
        End Set
    End Property
End Class

#Region "Pair List"
<Serializable(), System.CodeDom.Compiler.GeneratedCode("xsd", "2.0.50727.42"), System.Diagnostics.DebuggerStepThrough(), System.ComponentModel.DesignerCategory("code"), XmlType(AnonymousType:=True)>
Public Class Lists
    ''' <summary>
    ''' Lookup by ListName ignores case and returns the first match, or Nothing when none matches.
    ''' </summary>
    <XmlAttribute()>
    Default Public Property Formats(ByVal oListName As String) As ListFormats
        Get
            Dim oResult As ListFormats
            If itemsLists Is Nothing Then Return Nothing
            For I As Integer = 0 To itemsLists.Length - 1
                If itemsLists(I).ListName.ToUpper = oListName.ToUpper Then
                    oResult = itemsLists(I)
                    Exit For
                End If
            Next
            Return oResult
        End Get
        Set
            ' Replaces every entry whose name matches, not just the first; if none matches,
            ' nothing is added.
            If itemsLists Is Nothing Then Exit Property
            For I As Integer = 0 To itemsLists.Length - 1
                If itemsLists(I).ListName.ToUpper = oListName.ToUpper Then
                    itemsLists(I) = Value
                End If
            Next
        End Set
    End Property
    Private itemsLists() As ListFormats
    Public Sub New()

    End Sub
    ''' <summary>
    ''' Grows the array by one each call: with 2 items, ReDim Preserve to upper bound 2 gives 3
    ''' items and Format goes into index 2.
    ''' </summary>
    Friend Sub AddFormats(ByVal Format As ListFormats)
        If itemsLists Is Nothing Then
            ReDim Preserve itemsLists(0)
            itemsLists(0) = Format
        Else
            ReDim Preserve itemsLists(itemsLists.Length)
            itemsLists(itemsLists.Length - 1) = Format
        End If
    End Sub
    ''' <summary>
    ''' Each entry is written as a repeated unqualified List element.
    ''' </summary>
    <XmlElement("List", Form:=Xml.Schema.XmlSchemaForm.Unqualified)>
    Public Property Formats() As ListFormats()
        Get
            Return Me.itemsLists
        End Get
        Set(ByVal value As ListFormats())
            Me.itemsLists = value
        End Set
    End Property
End Class

#End Region

''' <summary>A set of PropertySpec keyed by internal name, kept in the order they were added.</summary>
Public Class Properties
    Implements IEnumerable

    Private ReadOnly oSpecs As New List(Of PropertySpec)
    Private oOwner As ComponentBase

    ''' <summary>The item whose model or design data this is; its properties report their new values to the item's system.</summary>
    Friend Property Owner As ComponentBase
        Get
            Return oOwner
        End Get
        Set(value As ComponentBase)
            oOwner = value
            oSpecs.ForEach(Sub(s) s.Owner = value)
        End Set
    End Property

    Default Public ReadOnly Property Item(ByVal internalName As String) As PropertySpec
        Get
            Return oSpecs.Find(Function(s) String.Equals(s.InternalName, internalName, StringComparison.OrdinalIgnoreCase))
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal index As Integer) As PropertySpec
        Get
            Return oSpecs(index)
        End Get
    End Property

    Public ReadOnly Property PropertyCount As Integer
        Get
            Return oSpecs.Count
        End Get
    End Property

    Public ReadOnly Property Count As Integer
        Get
            Return oSpecs.Count
        End Get
    End Property

    ''' <summary>Adds the spec, or replaces the one of the same internal name.</summary>
    Public Sub AddProperty(ByVal oSpec As PropertySpec)
        RemoveProperty(oSpec.InternalName)
        oSpecs.Add(oSpec)
        oSpec.Owner = oOwner
    End Sub

    Public Sub RemoveProperty(ByVal internalName As String)
        oSpecs.RemoveAll(Function(s) String.Equals(s.InternalName, internalName, StringComparison.OrdinalIgnoreCase))
    End Sub

    Public Function PropertyExists(ByVal internalName As String) As Boolean
        Return Item(internalName) IsNot Nothing
    End Function

    Public Sub Clear()
        oSpecs.Clear()
    End Sub

    Public Sub Dispose()
        oSpecs.Clear()
    End Sub

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return oSpecs.GetEnumerator()
    End Function

End Class

''' <summary>The library (model) properties of an item.</summary>
Public Class ModelData
    Inherits Properties
End Class

''' <summary>The design properties of an item.</summary>
Public Class DesignData
    Inherits Properties
    ''' <summary>The item's design note, as the property manager edits it (the symbol keeps it in its XData).</summary>
    Public Property DesignNote As String
End Class

''' <summary>The properties the program keeps for itself on an item (IDs, handles, types).</summary>
Public Class InternalProps
    Inherits Properties
End Class

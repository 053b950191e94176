' Members of the property model that 067 TalvaBex uses.
Partial Public Class Properties
    ''' <summary>The property of that internal name, or Nothing.</summary>
    Public Function GetPropertyByInternalName(ByVal internalName As String) As PropertySpec
        Return Item(internalName)
    End Function
End Class

Partial Public Class PropertySpec
    Public Property IsReadonly As Boolean
    ''' <summary>The values the property may take, shown as its drop-down list.</summary>
    Public Property SelectionList As String()
    ''' <summary>The value is picked from a master table of the library.</summary>
    Public Property ValueFromMasterList As Boolean
End Class

Partial Public Class Accessory
    Public Property Quantity As New PropertySpec("Quantity", "Quantity", 1)
End Class

Partial Public Class Accessories
    ''' <summary>Orders the accessories by NameID, descending when Descending is set.</summary>
    Public Overloads Sub Sort(ByVal Descending As Boolean)
        Sort(Function(a, b) If(Descending, -1, 1) * String.CompareOrdinal(a.NameID, b.NameID))
    End Sub
End Class

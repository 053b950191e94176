' Members of the property model that the core cycle (030, 002, 035, 063) uses.
Partial Public Class Properties
    ''' <summary>The property at that position.</summary>
    Public Function GetItem(ByVal index As Integer) As PropertySpec
        Return Item(index)
    End Function
End Class

Partial Public Class Accessory
    ''' <summary>Whether the accessory's item ID is shown beside its symbol.</summary>
    Public Property ShowItemID As Boolean = True
End Class

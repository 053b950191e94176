''' <summary>
''' The list settings read their lists by name as ListSettings.Lists("PartsList") (ListsCtl, and the
''' list commands that use these classes); Formats(name) of the joined Lists class does the lookup.
''' </summary>
Partial Public Class Lists
    Default Public Property Item(ByVal oListName As String) As ListFormats
        Get
            Return Formats(oListName)
        End Get
        Set(ByVal value As ListFormats)
            Formats(oListName) = value
        End Set
    End Property
End Class

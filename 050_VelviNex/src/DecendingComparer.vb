Option Explicit
Friend Class DecendingComparer(Of T As IComparable(Of T))
    Inherits Comparer(Of T)

    ''' <summary>
    ''' For example, 1, 3, 2 sort as 3, 2, 1.
    ''' </summary>
    Public Overrides Function Compare(ByVal x As T, ByVal y As T) As Integer
        ' Return the opposite value that the Default Comparer would return by reversing x and y.
        Return y.CompareTo(x)
    End Function

End Class

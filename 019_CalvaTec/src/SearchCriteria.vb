Namespace Global.CalvaTec
''' <summary>
''' The search settings of the component search (saved as XML by SearchCriteriaCtl): search by
''' model code or part number, and the properties shown as search fields.
''' </summary>
Public Class SearchCriteria
    ''' <summary>"MODELCODE" or "PARTNUMBER".</summary>
    Public SearchUsing As String = "MODELCODE"
    Public DisplayProperty() As oPropertyy = New oPropertyy() {}

    Public Sub AddProperty(ByVal oProperty As oPropertyy)
        ReDim Preserve DisplayProperty(DisplayProperty.Length)
        DisplayProperty(DisplayProperty.Length - 1) = oProperty
    End Sub

    ''' <summary>The search property of that internal name, or Nothing.</summary>
    Public Function GetPropertyy(ByVal InternalName As String) As oPropertyy
        Return DisplayProperty.FirstOrDefault(Function(p) String.Equals(p.InternalName, InternalName, StringComparison.OrdinalIgnoreCase))
    End Function

    Public Function IsContains(ByVal InternalName As String) As Boolean
        Return GetPropertyy(InternalName) IsNot Nothing
    End Function
End Class

''' <summary>A search field: the property, its comparison (Condition) with a deviation in percent (Range), and whether its values come from a master table.</summary>
Public Class oPropertyy
    Public DisplayName As String = String.Empty
    Public InternalName As String = String.Empty
    Public Condition As String = "="
    Public Range As String = String.Empty
    Public UseMaster As Boolean
    Public TableName As String = String.Empty
    Public DataType As Integer
End Class
End Namespace

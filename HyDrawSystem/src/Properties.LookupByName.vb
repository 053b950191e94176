''' <summary>058's copy-properties dialog lists the properties by display name and looks them up by it.</summary>
Partial Public Class Properties
    Public Function GetPropertyByName(ByVal name As String) As PropertySpec
        Return oSpecs.Find(Function(s) s.Name = name)
    End Function
End Class

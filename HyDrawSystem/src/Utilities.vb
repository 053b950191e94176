''' <summary>Shared enumerations of the system model.</summary>
Public Class Utilities

    Public Enum EnumUnitType As Integer
        NoUnit = 0
        Imperial = 1
        Metric = 2
        English = Imperial
    End Enum

End Class

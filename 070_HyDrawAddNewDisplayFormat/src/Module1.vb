Public Module Module1
    ''' <summary>
    ''' Values run from 0 to 3, with None last at 3.
    ''' </summary>
    Public Enum ItemCheckedEnum
        Component = 0
        ExternalPorts = 1
        SubSystems = 2
        None = 3
    End Enum

End Module

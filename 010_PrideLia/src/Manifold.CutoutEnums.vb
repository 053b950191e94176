' Two enumerations listing chamfer kinds and cutout kinds, numbered from zero.
Partial Public Class Manifold

    Public Enum vmChamferType
        EqualDistance = 0
        AngleDistance = 1
        DistanceDistance = 2
    End Enum
    Public Enum vmCutoutType
        Rectangular = 0
        Chamfer = 1
    End Enum
End Class

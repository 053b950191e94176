''' <summary>
''' Holds two lengths, Side1 and Side2, for a material cross-section. Both start at zero, and
''' the setters store any value, including negative ones, without checking it.
''' </summary>
Public Class MaterialXSection
    Private _side1 As Double
    Private _side2 As Double

    Public Property Side1() As Double
        Get
            Return _side1
        End Get
        Set(ByVal value As Double)
            _side1 = value
        End Set
    End Property

    Public Property Side2() As Double
        Get
            Return _side2
        End Get
        Set(ByVal value As Double)
            _side2 = value
        End Set
    End Property
End Class

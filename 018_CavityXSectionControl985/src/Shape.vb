' Abstract base for the drawable shapes: it keeps the stroke and fill brushes, a location and a
' nonzero scale factor, and leaves drawing and bounds to subclasses. Subclasses call
' ApplyLocalTransform on their copy of the parent matrix before mapping their points. Each point
' is therefore scaled, then moved by Location, then mapped by the parent.
Imports System.Windows.Media

Public MustInherit Class Shape
    Private _stroke As Brush
    Friend isPlugProfile As Boolean
    Private _fill As Brush
    Private _location As Windows.Point
    Private _scaleFactor As Double

    Public MustOverride Sub Draw(ByVal drawingSurface As Windows.Controls.Canvas, ByVal parentTransform As Windows.Media.Matrix)

    Public MustOverride Function GetAxisAlignedBoundingBox() As AxisAlignedBoundingBox

    Public Overridable Property Stroke() As Brush
        Get
            Return _stroke
        End Get
        Set(ByVal value As Brush)
            _stroke = value
        End Set
    End Property

    Public Overridable Property Fill() As Brush
        Get
            Return _fill
        End Get
        Set(ByVal value As Brush)
            _fill = value
        End Set
    End Property


    Public Property Location() As Windows.Point
        Get
            Return _location
        End Get
        Set(ByVal value As Windows.Point)
            _location = value
        End Set
    End Property

    Public Property ScaleFactor() As Double
        Get
            Return _scaleFactor
        End Get
        Set(ByVal value As Double)
            ' Zero is rejected here and in the constructor; negative values are accepted and
            ' mirror the shape.
            If value = 0 Then
                Throw New ArgumentException("scaleFactor value is zero, this will reduce the size of the shape to zero")
            Else
                _scaleFactor = value
            End If
        End Set
    End Property

    Public Sub New(Optional ByVal xLocation As Double = 0,
                   Optional ByVal yLocation As Double = 0,
                   Optional scaleFactor As Double = 1)

        If scaleFactor = 0 Then
            Throw New ArgumentException("scaleFactor value is zero, this will reduce the size of the shape to zero")
        Else
            _location = New Windows.Point(xLocation, yLocation)
            _scaleFactor = scaleFactor
        End If
    End Sub

    ''' <summary>
    ''' ByRef, so the caller's matrix itself is changed. Prepending gives scale, then translate,
    ''' then parent; e.g. scale 2, Location (10,0) and an identity parent map (5,5) to (20,10).
    ''' </summary>
    Protected Sub ApplyLocalTransform(ByRef parentTransform As Windows.Media.Matrix)

        Dim scaleMatrix As New Windows.Media.Matrix(Me._scaleFactor, 0, 0, Me._scaleFactor, 0, 0)
        Dim translateMatrix As New Windows.Media.Matrix(1, 0, 0, 1, Me._location.X, Me._location.Y)
        Dim localMatrix As New Windows.Media.Matrix(1, 0, 0, 1, 0, 0)

        localMatrix.Prepend(translateMatrix)
        localMatrix.Prepend(scaleMatrix)

        parentTransform.Prepend(localMatrix)

    End Sub

End Class

Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Shapes

Partial Public Class Ellipse
    Inherits Shape
    Dim internalEllipse As New System.Windows.Shapes.Ellipse
    Protected _startPoint As Point
    Protected _Radius As Double
    ''' <summary>
    ''' Draw shape within a drawing surface
    ''' </summary>
    Public Overrides Sub Draw(ByVal drawingSurface As Canvas, ByVal parentTransform As Matrix)
        'throw if incorrect argument is passed
        If drawingSurface Is Nothing Then Throw New ArgumentNullException("drawingSurface")

        ApplyLocalTransform(parentTransform)

        'internal drawing code goes here

        Dim Left = _startPoint.X - _radius / 2.0
        Dim Top = _startPoint.Y - _radius / 2.0

        internalEllipse.Margin = New System.Windows.Thickness(Left, Top, 0, 0)
        ' Width and height both take _Radius, so the value acts as the diameter; Left and Top step
        ' back half of it to centre the circle on _startPoint. Centre (100, 50) with size 20 gives
        ' left 90, top 40 and a 20 by 20 circle.
        internalEllipse.Width = _Radius
        internalEllipse.Height = _Radius
        internalEllipse.Stroke = Stroke
        internalEllipse.Fill = Fill

        drawingSurface.Children.Add(internalEllipse)

    End Sub
    ''' <summary>
    ''' Initializes a new ellipse
    ''' </summary>
    ''' <param name="CPPoint">Centre point</param>
    ''' <param name="Radius">Size of the ellipse</param>
    Public Sub New(ByVal CPPoint As Point, ByVal Radius As Double)
        MyBase.New(0.0, 0.0, 1.0)
        _startPoint = CPPoint
        _radius = Radius
    End Sub

    ''' <summary>
    ''' Gets the axis aligned bounding box for this Ellipse
    ''' </summary>
    Public Overrides Function GetAxisAlignedBoundingBox() As AxisAlignedBoundingBox
        ' No box is computed; the type's default value is returned.
        Dim baseReturnValue As AxisAlignedBoundingBox

        Return baseReturnValue
    End Function

    Protected Overridable Sub AfterTransformation()

    End Sub
End Class

' Draws a straight segment as a single WPF Line owned by this object. Draw maps both stored points
' through the parent matrix combined with this shape's scale and Location, and stores the results
' back. Subclasses can then adjust the points through AfterTransformation before they and the
' stroke settings are copied into the owned Line, which is added to the canvas. The same WPF Line
' instance is added on every Draw, and WPF allows it only one parent at a time.
Imports System.Windows
Imports System.Windows.Media

Public Class Line
    Inherits Shape


    ''' <summary>
    ''' Protected so subclasses can move them in AfterTransformation; after Draw they hold canvas
    ''' coordinates.
    ''' </summary>
    Protected _startPoint As Point
    Protected _endPoint As Point
    Private internalLine As New Windows.Shapes.Line

    Private _snapToDevicePixels As Boolean

    ''' <summary>
    ''' Runs after the points are in canvas coordinates and before they reach the WPF Line, so
    ''' offsets added here are plain pixels, unaffected by scale.
    ''' </summary>
    Protected Overridable Sub AfterTransformation()

    End Sub




    Public Overrides Sub Draw(ByVal drawingSurface As Windows.Controls.Canvas, ByVal parentTransform As Windows.Media.Matrix)

        If drawingSurface Is Nothing Then
            Throw New ArgumentNullException("drawingSurface")
        End If

        Call ApplyLocalTransform(parentTransform)

        _startPoint = parentTransform.Transform(Me._startPoint)
        _endPoint = parentTransform.Transform(Me._endPoint)

        Call AfterTransformation()

        internalLine.X1 = Me._startPoint.X
        internalLine.Y1 = Me._startPoint.Y
        internalLine.X2 = Me._endPoint.X
        internalLine.Y2 = Me._endPoint.Y

        ' Stroke and snapping are copied at draw time, so later changes show only after the next
        ' Draw; StrokeDashArray goes straight to the WPF Line instead.
        internalLine.Stroke = MyBase.Stroke
        internalLine.SnapsToDevicePixels = Me.SnapToDevicePixels

        drawingSurface.Children.Add(internalLine)

    End Sub

    Public Overrides Function GetAxisAlignedBoundingBox() As AxisAlignedBoundingBox

        Dim aabb As AxisAlignedBoundingBox
        Dim point As Windows.Point

        aabb.MinX = Double.MaxValue
        aabb.MaxX = Double.MinValue
        aabb.MinY = Double.MaxValue
        aabb.MaxY = Double.MinValue

        For Each point In {Me._startPoint, Me._endPoint}

            point.X += MyBase.Location.X
            point.Y += MyBase.Location.Y

            If point.X < aabb.MinX Then
                aabb.MinX = point.X
            End If

            If point.X > aabb.MaxX Then
                aabb.MaxX = point.X
            End If

            If point.Y < aabb.MinY Then
                aabb.MinY = point.Y
            End If

            If point.Y > aabb.MaxY Then
                aabb.MaxY = point.Y
            End If

        Next

        Return aabb

    End Function

    ''' <summary>
    ''' Exact equality with no tolerance: a Y difference of 0.0000001 counts as not horizontal.
    ''' </summary>
    Protected Function IsHorizontal() As Boolean
        If Me._startPoint.Y = Me._endPoint.Y Then
            Return True
        Else
            Return False
        End If
    End Function

    Protected Function IsVertical() As Boolean
        If Me._startPoint.X = Me._endPoint.X Then
            Return True
        Else
            Return False
        End If
    End Function

    Public Property SnapToDevicePixels() As Boolean
        Get
            Return _snapToDevicePixels
        End Get
        Set(ByVal value As Boolean)
            _snapToDevicePixels = value
        End Set
    End Property

    Public Property StrokeDashArray() As DoubleCollection
        Get
            Return Me.internalLine.StrokeDashArray
        End Get
        Set(ByVal value As DoubleCollection)
            Me.internalLine.StrokeDashArray = value
        End Set
    End Property

    Public Sub New(ByVal startPoint As Point, ByVal endPoint As Point)
        MyBase.New()

        _startPoint = startPoint
        _endPoint = endPoint

    End Sub


End Class

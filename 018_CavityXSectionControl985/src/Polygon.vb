' Wraps one WPF Polygon whose point collection is exposed directly through Points, so callers fill
' it before drawing. Draw maps every point in place through the parent matrix combined with this
' shape's scale and Location, copies Stroke and Fill, and adds the same WPF Polygon to the canvas.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media

Public Class Polygon
    Inherits Shape

    Private internalPolygon As New Windows.Shapes.Polygon

    Public Sub New()
        MyBase.New()
    End Sub
    Public Overrides Sub Draw(ByVal drawingSurface As Windows.Controls.Canvas, ByVal parentTransform As Windows.Media.Matrix)

        If drawingSurface Is Nothing Then
            Throw New ArgumentNullException("drawingSurface")
        End If

        Call ApplyLocalTransform(parentTransform)

        Dim index As Integer
        ' Writes back into the collection, so after Draw, Points returns canvas coordinates.
        For index = 0 To Me.internalPolygon.Points.Count - 1
            Me.internalPolygon.Points(index) = parentTransform.Transform(internalPolygon.Points(index))
        Next
        internalPolygon.Stroke = MyBase.Stroke
        internalPolygon.Fill = MyBase.Fill

        drawingSurface.Children.Add(Me.internalPolygon)

    End Sub

    Public Overrides Function GetAxisAlignedBoundingBox() As AxisAlignedBoundingBox

        Dim aabb As AxisAlignedBoundingBox

        aabb.MinX = Double.MaxValue
        aabb.MaxX = Double.MinValue
        aabb.MinY = Double.MaxValue
        aabb.MaxY = Double.MinValue

        Dim point As Point
        ' With no points the loop never runs and the seeds come back unchanged: MinX
        ' Double.MaxValue, MaxX Double.MinValue.
        For Each point In Me.internalPolygon.Points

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

    Public Property Points() As PointCollection
        Get
            Return Me.internalPolygon.Points
        End Get
        Set(ByVal value As PointCollection)
            ' Replacing the collection also replaces what Draw and the bounds read.
            Me.internalPolygon.Points = value
        End Set
    End Property

End Class

' Groups child shapes so they are drawn, measured and styled as one shape. Draw visits the
' children in the order they were added. Before each child it saves the incoming transform on the
' shared Utility.matrixStack, applies this shape's local transform and draws the child, then pops
' the saved value back. GetAxisAlignedBoundingBox merges the children's boxes, each moved by this
' shape's Location. Setting Stroke or Fill passes the brush on to the children already present,
' and AddChild gives each new child the current Stroke and Fill.
Imports System.Windows.Controls
Imports System.Windows.Media

''' <summary>
''' Represents a group of 2D shapes.
''' </summary>
Public Class CompositeShape
    Inherits Shape
    ''' <summary>
    ''' Sets the draw order and is the only source of the bounding box.
    ''' </summary>
    Private children As List(Of Shape)

    Public Sub New()
        MyBase.New(0, 0, 1)
        Me.children = New List(Of Shape)
    End Sub

    ''' <summary>
    ''' Draws this composite shape on the drawing surface.
    ''' </summary>
    ''' <param name="drawingSurface">The Canvas element on which to draw the shape.</param>
    ''' <param name="parentTransform">Composite transform of all ancestor shapes.</param>
    Public Overrides Sub Draw(ByVal drawingSurface As Canvas, ByVal parentTransform As System.Windows.Media.Matrix)
        If drawingSurface Is Nothing Then Throw New ArgumentNullException("drawingSurface")

        For Each child As Shape In Me.children
            ' Pushing here and popping after the child has drawn resets parentTransform for the
            ' next child, so a transform applied for one child is not carried into its siblings.
            Utility.matrixStack.Push(parentTransform)
            Me.ApplyLocalTransform(parentTransform)

            ' Plug-profile children are always drawn gray, whatever stroke they were given before.
            If child.isPlugProfile Then
                child.Stroke = Brushes.Gray
            End If

            child.Draw(drawingSurface, parentTransform)
            parentTransform = Utility.matrixStack.Pop()
        Next
    End Sub

    ''' <summary>
    ''' Gets an axis-aligned bounding box for this composite shape.
    ''' </summary>
    ''' <returns>Axis-aligned bounding box.</returns>
    Public Overrides Function GetAxisAlignedBoundingBox() As AxisAlignedBoundingBox
        ' The box starts inverted so the first child replaces every edge; with no children it is
        ' returned still inverted, with MinX equal to Double.MaxValue.
        Dim bbox As AxisAlignedBoundingBox

        bbox.MinX = Double.MaxValue
        bbox.MaxX = Double.MinValue
        bbox.MinY = Double.MaxValue
        bbox.MaxY = Double.MinValue

        For Each child As Shape In Me.children
            Dim childBox As AxisAlignedBoundingBox = child.GetAxisAlignedBoundingBox()
            ' For example, with Location (10, 5), a child box spanning X 0 to 4 becomes 10 to 14
            ' and its Y range moves down by 5.
            childBox.MinX += Me.Location.X
            childBox.MaxX += Me.Location.X
            childBox.MinY += Me.Location.Y
            childBox.MaxY += Me.Location.Y

            If childBox.MinX < bbox.MinX Then
                bbox.MinX = childBox.MinX
            End If

            If childBox.MaxX > bbox.MaxX Then
                bbox.MaxX = childBox.MaxX
            End If

            If childBox.MinY < bbox.MinY Then
                bbox.MinY = childBox.MinY
            End If

            If childBox.MaxY > bbox.MaxY Then
                bbox.MaxY = childBox.MaxY
            End If
        Next

        Return bbox
    End Function

    Public Overrides Property Stroke() As Brush
        Get
            Return MyBase.Stroke
        End Get
        Set(ByVal value As Brush)
            ' Only the children are written here; the getter still reads the base value.
            For Each child As Shape In children
                child.Stroke = value
            Next
        End Set
    End Property
    Public Overrides Property Fill() As Brush
        Get
            Return MyBase.Fill
        End Get
        Set(ByVal value As Brush)
            For Each child As Shape In children
                child.Fill = value
            Next
        End Set
    End Property

    ''' <summary>
    ''' Stroke and Fill are copied when the child is added, so later changes reach it only through
    ''' the Stroke and Fill setters.
    ''' </summary>
    Public Sub AddChild(ByVal child As Shape, Optional ByVal IsPlugProfile As Boolean = False)
        child.isPlugProfile = IsPlugProfile
        child.Stroke = Me.Stroke
        child.Fill = Me.Fill
        Me.children.Add(child)
    End Sub


End Class

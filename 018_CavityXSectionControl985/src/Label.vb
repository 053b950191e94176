' Each Draw builds a new TextBox from the current Text and ShowRightAligned values. It maps the
' stored point through the parent matrix combined with this shape's scale and Location, then adds
' the box to the canvas.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media

''' <summary>
''' A fixed, disabled, borderless text box placed at a transformed point. Draw keeps the stored
''' position, so each draw places the label from it.
''' </summary>
Public Class Label
    Inherits Shape
    Private position As Point
    Private _text As String
    Private _ShowRightAligned As Boolean = False

    Public Overrides Sub Draw(ByVal drawingSurface As Windows.Controls.Canvas, ByVal parentTransform As Windows.Media.Matrix)

        Dim labeltextBox As New TextBox
        labeltextBox.Text = _text
        labeltextBox.BorderThickness = New Thickness(0)
        labeltextBox.IsEnabled = False
        labeltextBox.Foreground = Brushes.Black

        Call ApplyLocalTransform(parentTransform)
        ' e.g. scale 1, Location (0,30) and a parent that shifts by (100,0) place a stored (5,5)
        ' at (105,35).
        Dim drawnPosition As Point = parentTransform.Transform(Me.position)

        If _ShowRightAligned Then
            ' A fixed 23 canvas pixels, not scaled and not based on the width of the text.
            drawnPosition.X -= 23
        End If

        labeltextBox.RenderTransform = New TranslateTransform(drawnPosition.X, drawnPosition.Y)
        drawingSurface.Children.Add(labeltextBox)


    End Sub

    Public Overrides Function GetAxisAlignedBoundingBox() As AxisAlignedBoundingBox

        ' Returns the structure's default value without reading position or text.
        Dim aabb As AxisAlignedBoundingBox
        Return aabb

    End Function

    Public Sub New(ByVal position As Point, ByVal text As String)
        MyBase.New()
        _text = text
        Me.position = position
    End Sub


    Public Property Text() As String
        Get
            Return _text
        End Get
        Set(ByVal value As String)
            _text = value
        End Set
    End Property

    Public Property ShowRightAligned() As Boolean
        Get
            Return _ShowRightAligned
        End Get
        Set(ByVal value As Boolean)
            _ShowRightAligned = value
        End Set
    End Property
End Class

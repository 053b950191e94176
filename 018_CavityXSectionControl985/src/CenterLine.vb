Imports System.Windows
Imports System.Windows.Media

''' <summary>
''' Represents a visual for center line in half-section cavity cross section drawing viewer.
''' Center line is represented by a line whose halves are on both (left and right) sides of a component.
''' The two line halves each have 5 or 10 mm more than half of the component's height or width (depending upon component orientation relative to revolution of stream blended profile). 
''' </summary>
Public Class CenterLine
    Inherits CompositeShape

    ''' <summary>
    ''' Each half runs from the shared center out to one of the given points, so a half's end point
    ''' is the outer end where its Draw adds the tick.
    ''' </summary>
    Sub New(ByVal startPoint As Point, ByVal endPoint As Point, Optional ByVal centerLineExtension As Double = 5)
        Dim centerPoint As Point = New Point()

        ' Code determines which one of point is start point of CenterLine.
        If startPoint.X < endPoint.X Then
            centerPoint.X = startPoint.X + ((endPoint.X - startPoint.X) / 2)
        Else
            centerPoint.X = endPoint.X + ((startPoint.X - endPoint.X) / 2)
        End If

        If startPoint.Y < endPoint.Y Then
            centerPoint.Y = startPoint.Y + ((endPoint.Y - startPoint.Y) / 2)
        Else
            centerPoint.Y = endPoint.Y + ((startPoint.Y - endPoint.Y) / 2)
        End If

        Dim leftHalfCenterLine As HalfCenterLine = New HalfCenterLine(centerPoint, startPoint, centerLineExtension)

        ' Code determines which one of point is end point of CenterLine.
        Dim rightHalfCenterLine As HalfCenterLine = New HalfCenterLine(centerPoint, endPoint, centerLineExtension)

        Me.AddChild(leftHalfCenterLine)
        Me.AddChild(rightHalfCenterLine)
    End Sub

    ''' <summary>
    ''' Represents a visual for half of a center line.
    ''' Refer to CenterLine class remarks.
    ''' </summary>
    Private Class HalfCenterLine
        Inherits Line

        Private centerLineExtension As Double = 5

        Sub New(ByVal startPoint As Point, ByVal endPoint As Point, ByVal centerLineExtension As Double)
            MyBase.New(startPoint, endPoint)
            Me.centerLineExtension = centerLineExtension

        End Sub

        Public Overrides Sub Draw(ByVal drawingSurface As System.Windows.Controls.Canvas, ByVal parentTransform As System.Windows.Media.Matrix)

            'set dash array for the line
            Me.StrokeDashArray.Add(7)
            Me.StrokeDashArray.Add(7)
            Me.StrokeDashArray.Add(20)
            Me.StrokeDashArray.Add(7)
            SnapToDevicePixels = True

            ''dash array need black color for the line
            If MyBase.Stroke Is Nothing Then
                MyBase.Stroke = Brushes.Black
            End If

            MyBase.Draw(drawingSurface, parentTransform)

            'arrows in center line
            Dim arrangeArrows As System.Windows.Shapes.Line = New System.Windows.Shapes.Line()

            ' The tick continues past the outer end by centerLineExtension, away from the center.
            ' Example: center X 50, end X 100 and extension 5 give a tick from 100 to 105. A half
            ' that is neither horizontal nor vertical leaves the tick at its default zero
            ' coordinates.
            If Me.IsHorizontal() Then

                arrangeArrows.X1 = _endPoint.X
                arrangeArrows.Y1 = _endPoint.Y

                If _startPoint.X < _endPoint.X Then
                    arrangeArrows.X2 = arrangeArrows.X1 + centerLineExtension
                Else
                    arrangeArrows.X2 = arrangeArrows.X1 - centerLineExtension
                End If

                arrangeArrows.Y2 = arrangeArrows.Y1

            ElseIf Me.IsVertical() Then

                arrangeArrows.X1 = _endPoint.X
                arrangeArrows.Y1 = _endPoint.Y

                If _startPoint.Y < _endPoint.Y Then
                    arrangeArrows.Y2 = arrangeArrows.Y1 + centerLineExtension
                Else
                    arrangeArrows.Y2 = arrangeArrows.Y1 - centerLineExtension
                End If

                arrangeArrows.X2 = arrangeArrows.X1

            End If

            ' The tick is always solid black, whatever stroke the dashed half uses.
            arrangeArrows.Stroke = Brushes.Black
            arrangeArrows.SnapsToDevicePixels = True
            drawingSurface.Children.Add(arrangeArrows)

        End Sub
    End Class
End Class

' Builds a cavity cross-section as a composite shape from a CavityGeometry. The constructor walks
' steps 0 to 12 and adds a CavityStep child for each existing step, placed at the top of that
' step's cylinder and pushed down by any plug shift. It can then add a plug rectangle and an "LS"
' label. Draw renders the children through the base class, then can overlay a break symbol across
' the middle of step 12's cylinder in canvas coordinates, reading the kept geometry again at draw
' time.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Shapes


Public Class XSectionControlCavity
    Inherits CompositeShape


    ''' <summary>
    ''' Created in every case but only added as a child when drawPlug is set, so PlugFill shows
    ''' nothing otherwise.
    ''' </summary>
    Private plug As New Polygon
    Private actualGeometry As CavityGeometry

    Dim drawPlug As Boolean

    ''' <summary>
    ''' Break symbol sizes are added after the transform, so they stay constant in canvas units at
    ''' any scale; the angle is in degrees.
    ''' </summary>
    Dim breakSymbolHeight As Double = 7
    Dim overextension As Double = 5
    Dim breakSymbolAngle As Double = 15
    Dim drawBreakSymbol As Boolean

    ''' <summary>
    ''' An lsCircleNumber of -1 means no label; any other value must be a step number whose diameter
    ''' parses.
    ''' </summary>
    Sub New(ByVal geometry As CavityGeometry, ByVal drawPlug As Boolean, Optional ByVal lsCircleNumber As Integer = -1, Optional ByVal drawBreakSymbol As Boolean = False)

        If geometry Is Nothing Then
            Throw New ArgumentNullException("geometry")
        End If
        actualGeometry = geometry
        Me.drawBreakSymbol = drawBreakSymbol
        Me.drawPlug = drawPlug

        Dim plugShift As Double = 0
        Dim curveJoinY As Double = 0
        ' ShiftDueToPlug() is how far the plug head extends past step 0's depth, or 0. Example:
        ' head 12 and step 0 depth 10 give a shift of 2 for every step.
        If drawPlug Then
            plugShift = geometry.ShiftDueToPlug()
        Else
            plugShift = 0
        End If

        Dim stepNumber As Int16 = 0
        Do

            If geometry.StepExists(stepNumber) Then
                ' A step whose geometry calls throw is left out of the drawing.
                Try
                    Dim cylHt, coneHt, cavAng, diameter As Double
                    cylHt = geometry.GetCylinderHeight(stepNumber)
                    coneHt = geometry.GetConeHeight(stepNumber)
                    cavAng = Utility.Parse(geometry.StepAngle(stepNumber))
                    diameter = Utility.Parse(geometry.StepDiameter(stepNumber))
                    Dim step1 As New CavityStep(cylHt, coneHt, cavAng, diameter)

                    ' This is the top of the step's cylinder. Example: depth from top 30, cylinder
                    ' 8 and shift 2 give y = 24.
                    curveJoinY = geometry.GetStepDepthFromTop(stepNumber) - geometry.GetCylinderHeight(stepNumber) + plugShift

                    step1.Location = New Point(0, curveJoinY)
                    AddChild(step1, False)
                Catch ex As Exception
                End Try
            End If
            stepNumber += 1
        Loop While stepNumber <= 12

        If drawPlug Then   'If should draw the plug.
            Dim actualHeight, plugWidth As Double
            ' ShiftDueToPlug(True) is step 0 depth minus head height. Depth 10 and head 6 give 4,
            ' so the plug spans 4 to 10. Otherwise it spans 0 to the head height, matching the
            ' shifted cavity.
            If geometry.ShiftDueToPlug(True) > 0 Then
                actualHeight = geometry.ShiftDueToPlug(True)
            Else
                actualHeight = 0
            End If

            Dim d1 As Double = Utility.Parse(geometry.StepDiameter(0))
            ' Each half-width is 95% of step 0's radius, keeping the plug inside that bore;
            ' diameter 20 gives ±9.5.
            plugWidth = 0.95 * (d1 / 2)

            plug.Points.Add(New System.Windows.Point(-plugWidth, actualHeight))
            plug.Points.Add(New System.Windows.Point(plugWidth, actualHeight))
            plug.Points.Add(New System.Windows.Point(plugWidth, geometry.PlugHeadHeight + actualHeight))
            plug.Points.Add(New System.Windows.Point(-plugWidth, geometry.PlugHeadHeight + actualHeight))
            AddChild(plug, True)
        End If

        If lsCircleNumber <> -1 Then
            ' Anchored at the step's left wall, at its depth from the top plus the same plug shift
            ' as the steps.
            Dim m As New Label(New Point(-Utility.Parse(geometry.StepDiameter(lsCircleNumber)) / 2, geometry.GetStepDepthFromTop(CType(lsCircleNumber, Int16)) + plugShift), "LS")
            m.ShowRightAligned = True
            AddChild(m, False)

        End If

    End Sub

    Public Overrides Sub Draw(ByVal drawingSurface As System.Windows.Controls.Canvas, ByVal parentTransform As System.Windows.Media.Matrix)

        MyBase.Draw(drawingSurface, parentTransform)

        If drawBreakSymbol Then
            ApplyLocalTransform(parentTransform)

            ' Step 12 must exist here, or the geometry calls throw.
            Dim depthFromTopOfOutermostStep As Double = actualGeometry.GetStepDepthFromTop(12)
            Dim breakSymbolPoly As New System.Windows.Shapes.Polygon
            Dim i As Double = actualGeometry.GetCylinderHeight(12)

            ' The symbol is centred on the middle of step 12's cylinder, mapped through the
            ' transform. Example: depth 40, cylinder 20, shift 0, scale 2 and no other transform
            ' put the centre at 60, so y1 = 56.5 and y2 = 63.5.
            Dim y1 As Double = parentTransform.Transform(New Point(0, depthFromTopOfOutermostStep + If(drawPlug, actualGeometry.ShiftDueToPlug, 0) - i / 2)).Y - breakSymbolHeight / 2
            Dim y2 As Double = y1 + breakSymbolHeight

            ' Step 12's walls are mapped into canvas coordinates, so the shapes below are added
            ' without further transform.
            Dim x1 As Double = parentTransform.Transform(New Point(-Utility.Parse(actualGeometry.StepDiameter(12)) / 2, 0)).X
            Dim x2 As Double = parentTransform.Transform(New Point(Utility.Parse(actualGeometry.StepDiameter(12)) / 2, 0)).X

            ' The band is split into thirds. A width of 60 gives j = 20 and k ≈ 5.36 at 15
            ' degrees.
            Dim j As Double = (x2 - x1) / 3

            Dim k As Double = j * System.Math.Tan(System.Math.PI * breakSymbolAngle / 180)

            breakSymbolPoly.Points.Add(New Point(x1, y1))
            breakSymbolPoly.Points.Add(New Point(x1 + j, y1 - k))
            breakSymbolPoly.Points.Add(New Point(x2 - j, y1 + k))
            breakSymbolPoly.Points.Add(New Point(x2, y1))
            breakSymbolPoly.Points.Add(New Point(x2, y2))
            breakSymbolPoly.Points.Add(New Point(x2 - j, y2 + k))
            breakSymbolPoly.Points.Add(New Point(x1 + j, y2 - k))
            breakSymbolPoly.Points.Add(New Point(x1, y2))

            ' Background fill blanks out the cavity lines inside the band. The two edges are
            ' stroked separately so the vertical sides stay undrawn.
            breakSymbolPoly.Fill = New SolidColorBrush(Utility.BackgroundColor)
            drawingSurface.Children.Add(breakSymbolPoly)

            Dim polyLine1 As New System.Windows.Shapes.Polyline
            polyLine1.Points.Add(New Point(x1, y1))
            polyLine1.Points.Add(New Point(x1 + j, y1 - k))
            polyLine1.Points.Add(New Point(x2 - j, y1 + k))
            polyLine1.Points.Add(New Point(x2, y1))


            polyLine1.Stroke = Brushes.Black
            drawingSurface.Children.Add(polyLine1)

            ' Bottom zig-zag, offset by breakSymbolHeight and mirroring the top edge.
            Dim polyLine2 As New System.Windows.Shapes.Polyline
            polyLine2.Points.Add(New Point(x2, y2))
            polyLine2.Points.Add(New Point(x2 - j, y2 + k))
            polyLine2.Points.Add(New Point(x1 + j, y2 - k))
            polyLine2.Points.Add(New Point(x1, y2))

            polyLine2.Stroke = Brushes.Black
            drawingSurface.Children.Add(polyLine2)
        End If
    End Sub

    ''' <summary>
    ''' Forwards to the plug polygon's brush.
    ''' </summary>
    Public Property PlugFill As Brush
        Get
            Return plug.Fill
        End Get
        Set(ByVal value As System.Windows.Media.Brush)
            plug.Fill = value
        End Set
    End Property

    Public ReadOnly Property Geometry As CavityGeometry
        Get
            Return Me.actualGeometry
        End Get
    End Property
End Class

' Builds one cavity step from up to two polygons centred on x = 0: a rectangle for the cylinder
' from y = 0, with a frustum below it narrowing toward its base. CavityPort places each step with
' Location.
Imports System.Windows
Imports VelviNex.Headers

Public Class CavityStep
    Inherits CompositeShape

    ''' <summary>
    ''' CavityPort records with this whether a depth falls in a step's cylinder or its cone.
    ''' </summary>
    Public Enum CavityStepConstituent         'represents the two sections of a tapered cavity step
        Cylinder = 0
        ConeFrustum = 1
    End Enum

    ''' <summary>
    ''' All inputs are checked before any polygon is built; a zero height leaves that polygon out.
    ''' </summary>
    Sub New(ByVal cylinderHeight As Double, ByVal coneHeight As Double, ByVal coneAngle As Double, ByVal cylinderDiameter As Double)
        If cylinderHeight < 0 Then Throw New ArgumentException("Cylinder height cannot be negative")
        If coneHeight < 0 Then Throw New ArgumentException("Cone height cannot be negative")
        If (coneAngle <= 0) Or (coneAngle > 90) Then Throw New ArgumentException("Cone angle should be between 1 and 90 degrees")
        If cylinderDiameter < 0 Then Throw New ArgumentException("CylinderDiameter cannot be negative")

        Dim cylinderRadius As Double = cylinderDiameter / 2

        'create cylinder
        If cylinderHeight <> 0 Then
            Dim cylinder As New Polygon()
            cylinder.Location = New Point(0, 0)

            cylinder.Points.Add(New Point(-cylinderRadius, 0))
            cylinder.Points.Add(New Point(cylinderRadius, 0))
            cylinder.Points.Add(New Point(cylinderRadius, cylinderHeight))
            cylinder.Points.Add(New Point(-cylinderRadius, cylinderHeight))

            Me.AddChild(cylinder, False)
        End If

        'create cone frustrum
        If coneHeight <> 0 Then
            Dim coneFrustrum As New Polygon()
            coneFrustrum.Location = New Point(0, cylinderHeight)

            ' Each side moves in by coneHeight × tan(angle), with the angle turned from degrees to
            ' radians. Diameter 10, height 2 and angle 45 give a base radius of 3.
            Dim coneBaseRadius As Double = cylinderRadius - coneHeight * Math.Tan(coneAngle * 0.017453292519943295)

            coneFrustrum.Points.Add(New Point(-cylinderRadius, 0))
            coneFrustrum.Points.Add(New Point(cylinderRadius, 0))
            coneFrustrum.Points.Add(New Point(coneBaseRadius, coneHeight))
            coneFrustrum.Points.Add(New Point(-coneBaseRadius, coneHeight))

            Me.AddChild(coneFrustrum, False)
        End If
    End Sub

End Class

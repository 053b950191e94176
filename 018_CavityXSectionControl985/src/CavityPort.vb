' Builds the cross-section of a port through a cavity as a composite of CavityStep shapes covering
' only the depth band the port spans, with an optional number label and centre line at the port's
' centre depth. The constructor turns the port's start and end depths into a step index and a part
' of that step (cylinder or cone) through geometryForRendering. It then walks the steps, trimming
' the first and last steps in the band to the exact depths. Draw renders those children and, on
' request, adds a "Net:" label and an editable TextBox beside the port on the canvas.
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Media
Imports VelviNex.Headers
Imports Canvas = System.Windows.Controls.Canvas
Imports TextBox = System.Windows.Controls.TextBox

Public Class CavityPort
    Inherits CompositeShape

    ''' <summary>
    ''' Every depth, step and diameter lookup goes through this geometry; it is the only constructor
    ''' argument checked for Nothing.
    ''' </summary>
    Private geometryForRendering As CavityGeometry
    Private actualGeometry As CavityGeometry
    Private portDiameter As Double
    Private portDepthFromTop As Double
    Private isBottomPort As Boolean
    ''' <summary>
    ''' Index and part of the step where the port begins; -1 means it begins above the cavity and
    ''' Int16.MaxValue means it begins below it.
    ''' </summary>
    Private portStartStep As Int16
    Private portStartsIn As CavityStep.CavityStepConstituent
    ''' <summary>
    ''' Index and part of the step where the port ends; Int16.MaxValue means it runs past the cavity
    ''' bottom.
    ''' </summary>
    Private portEndStep As Int16
    Private portEndsIn As CavityStep.CavityStepConstituent
    Private portNumber As Integer
    Private netName As String
    Private showNetName As Boolean
    Private drawPlug As Boolean
    ''' <summary>
    ''' Attached to each net-name TextBox that Draw creates, when one is supplied.
    ''' </summary>
    Private focusLostHandler As KeyboardFocusChangedEventHandler
    Private drawBreakSymbol As Boolean

    Public Sub New(ByVal actualGeometry As CavityGeometry, ByVal geometryForRendering As CavityGeometry, ByVal portDiameter As Double, _
                   ByVal portDepthFromTop As Double, ByVal isBottomPort As Boolean, ByVal drawPlug As Boolean, ByVal netName As String, _
                   ByVal portNumber As Integer, ByVal drawBreakSymbol As Boolean, _
                   Optional ByVal showNetName As Boolean = False, _
                   Optional ByVal showPortName As Boolean = False, Optional ByVal drawCenterLine As Boolean = True, Optional ByVal focusLostHandler As [Delegate] = Nothing)
        If geometryForRendering Is Nothing Then
            Throw New ArgumentNullException("geometry")
        Else
            Me.geometryForRendering = geometryForRendering
        End If
        Me.actualGeometry = actualGeometry
        Me.portDiameter = portDiameter
        Me.portDepthFromTop = portDepthFromTop
        Me.isBottomPort = isBottomPort
        Me.portNumber = portNumber
        Me.netName = netName
        Me.showNetName = showNetName
        Me.drawPlug = drawPlug
        Me.focusLostHandler = focusLostHandler
        Me.drawBreakSymbol = drawBreakSymbol

        ' If the depth lies above the cavity top, portStartStep is set to -1 so drawing begins at
        ' step 0 without trimming; below the cavity bottom, past the last step so none is drawn.
        Try
            portStartStep = geometryForRendering.GetStepNumberAtDepth(GetPortStartDepthFromTop())
            portStartsIn = geometryForRendering.GetStepConstituentAtDepth(GetPortStartDepthFromTop())
        Catch argEx As ArgumentException
            ' A start depth that cannot be located counts as above the cavity when negative and
            ' below it otherwise.
            If GetPortStartDepthFromTop() < 0 Then
                portStartStep = -1
            Else
                portStartStep = Int16.MaxValue
            End If
        End Try

        ' If the depth lies below the cavity bottom, portEndStep is set past the last step so all
        ' remaining steps are drawn without trimming.
        Try
            portEndStep = geometryForRendering.GetStepNumberAtDepth(GetPortEndDepthFromTop())
            portEndsIn = geometryForRendering.GetStepConstituentAtDepth(GetPortEndDepthFromTop())
        Catch argEx As ArgumentException
            If GetPortEndDepthFromTop() > geometryForRendering.GetCavityHeight1() Then
                portEndStep = Int16.MaxValue
            End If
        End Try

        Dim cumulativeStepHeight As Double = 0

        Dim startLoc As Double = 0

        ' With a plug drawn, every step, the label and the centre line move down by the same plug
        ' shift so they stay aligned.
        If (drawPlug = True) Then
            startLoc = geometryForRendering.ShiftDueToPlug(False)
        Else
            startLoc = 0
        End If

        ' Steps 0 to 12 are tried and only existing ones are drawn; any exception inside an
        ' iteration, such as CavityStep rejecting a negative trimmed height, drops just that step.
        For stepNumber As Int16 = 0 To 12 Step 1
            Try
                If geometryForRendering.StepExists(stepNumber) Then
                    Dim cylinderHeight As Double
                    Dim coneHeight As Double
                    Dim coneAngle As Double
                    Dim stepDia As Double

                    'draw main cavity, do it step by step
                    cylinderHeight = geometryForRendering.GetCylinderHeight(stepNumber)
                    coneHeight = geometryForRendering.GetConeHeight(stepNumber)
                    ' GetStepDepthFromTop gives the depth of the cylinder's bottom edge, which is
                    ' where the cone begins, so subtracting the cylinder height gives the step's
                    ' top; for example, depth 15 with cylinder 5 and no plug puts the step at y =
                    ' 10.
                    cumulativeStepHeight = geometryForRendering.GetStepDepthFromTop(stepNumber) - geometryForRendering.GetCylinderHeight(stepNumber) + startLoc

                    'draw steps one by one
                    If stepNumber >= portStartStep And stepNumber <= portEndStep Then
                        coneAngle = Utility.Parse(geometryForRendering.StepAngle(stepNumber))
                        stepDia = Utility.Parse(geometryForRendering(stepNumber)) 'indexer

                        'Modify the step if the step is partially overlapped by the port
                        If stepNumber = portStartStep Then
                            AdjustPortStartDepth(cylinderHeight, stepDia, coneHeight, coneAngle, cumulativeStepHeight)
                        End If
                        If stepNumber = portEndStep Then
                            AdjustPortEndDepth(cylinderHeight, stepDia, coneHeight, coneAngle, cumulativeStepHeight)
                        End If

                        'draw the step, coneAngle is converted to Radians
                        Dim cavityStep As New CavityStep(cylinderHeight, coneHeight, coneAngle, stepDia)
                        'move the port step to it location in the cavity
                        cavityStep.Location = New Point(0, cumulativeStepHeight)

                        'add the step to the Port star
                        Me.AddChild(cavityStep, False)
                    End If
                End If

            Catch ex As Exception

            End Try
        Next

        ' Holds the step number at the port's centre depth, not a depth; its diameter sizes the
        ' label position and the centre line.
        Dim portEndDepthFromTop As Int16 = geometryForRendering.GetStepNumberAtDepth(portDepthFromTop)

        'draw port name
        If (showPortName = True) Then
            ' The location given here is replaced below, so the label ends up at x = 0 on the
            ' centre depth.
            Dim portLabel As New Label(New Point(Utility.Parse(geometryForRendering(portEndDepthFromTop)) / 2.0, 0), portNumber.ToString())

            If (drawPlug = True) Then
                portLabel.Location = New Point(0, portDepthFromTop + Me.geometryForRendering.ShiftDueToPlug(False))
            Else
                portLabel.Location = New Point(0, portDepthFromTop)
            End If

            Me.AddChild(portLabel, False)
        End If

        If (drawCenterLine = True) Then
            Dim ptStart As New Point
            Dim ptEnd As New Point

            ' The line spans the full diameter of the step at the centre depth; for a diameter of
            ' 8 it runs from x = -4 to x = 4.
            ptStart.X = -Utility.Parse(geometryForRendering(portEndDepthFromTop)) / 2.0
            ptEnd.X = Utility.Parse(geometryForRendering(portEndDepthFromTop)) / 2.0

            If (drawPlug = True) Then
                ptStart.Y = portDepthFromTop + Me.geometryForRendering.ShiftDueToPlug(False)
                ptEnd.Y = portDepthFromTop + Me.geometryForRendering.ShiftDueToPlug(False)
            Else
                ptStart.Y = portDepthFromTop
                ptEnd.Y = portDepthFromTop
            End If

            Dim centerLine As New CenterLine(ptStart, ptEnd, 5)

            Me.AddChild(centerLine, False)

            centerLine.Stroke = Brushes.Black
        End If

    End Sub

    ''' <summary>
    ''' The base class draws the step shapes; the net-name part is placed directly on the canvas in
    ''' canvas coordinates.
    ''' </summary>
    Public Overrides Sub Draw(ByVal drawingSurface As Canvas, ByVal parentTransform As Matrix)
        MyBase.Draw(drawingSurface, parentTransform)

        'draw the net name
        If (showNetName = True) Then
            'Workout the best possible location for the label
            Dim portEnd As Int16 = geometryForRendering.GetStepNumberAtDepth(Me.portDepthFromTop)
            Dim labelLocation As New Point

            ' The label point is mapped through parentTransform below, so the "Net:" label is then
            ' drawn with an identity matrix to avoid transforming it twice.
            ApplyLocalTransform(parentTransform)

            labelLocation = New Point()
            labelLocation.X = Utility.Parse(geometryForRendering(portEnd)) / 2.0

            If (drawPlug = True) Then
                labelLocation.Y = portDepthFromTop + Me.geometryForRendering.ShiftDueToPlug(False)
            Else
                labelLocation.Y = portDepthFromTop
            End If

            'Transform the port end
            labelLocation = parentTransform.Transform(labelLocation)

            ' The title sits 20 units right of the port edge, and the TextBox a further 30 units
            ' right.
            labelLocation.X = labelLocation.X + 20

            'draw net string in black
            Dim matrix As New Matrix(1, 0, 0, 1, 0, 0)
            Dim netLabelTitle As New Label(labelLocation, "Net: ")

            netLabelTitle.Draw(drawingSurface, matrix)

            'Draw net name in blue
            Dim txtBox As New TextBox()
            txtBox.Text = netName
            labelLocation.X = labelLocation.X + 30
            txtBox.Width = 60
            txtBox.RenderTransform = New TranslateTransform(labelLocation.X, labelLocation.Y)
            ' The port number makes each box's name distinct, for example NetNameOfPortNumber3.
            txtBox.Name = "NetNameOfPortNumber" & portNumber
            If Not focusLostHandler Is Nothing Then
                AddHandler txtBox.LostKeyboardFocus, focusLostHandler
            End If

            ' The box goes straight into the canvas rather than into this shape's children, so
            ' each Draw with showNetName adds another one.
            drawingSurface.Children.Add(txtBox)

        End If

    End Sub

    ''' <summary>
    ''' Trims the step where the port starts, by ByRef. If the start is in the cylinder, the part
    ''' above it is hidden and the step moves down by that amount. Example: step top 10, cylinder 5,
    ''' cylinder bottom 15, start 12 gives hide 2, cylinder 3, y 12.
    ''' </summary>
    Private Sub AdjustPortStartDepth(ByRef cylinderHeight As Double, ByRef cylinderDiameter As Double, ByRef coneHeight As Double, ByVal coneAngle As Double, _
                              ByRef stepYLocation As Double)
        If portStartsIn = CavityStep.CavityStepConstituent.Cylinder Then
            Dim stepStartDepth = geometryForRendering.GetStepDepthFromTop(portStartStep)
            Dim portStartDepthFromTop = GetPortStartDepthFromTop()
            'this depth intersects the cylinder and hence we need to chop up the step
            Dim cylinderHeightToHide As Double = cylinderHeight - (geometryForRendering.GetStepDepthFromTop(portStartStep) - GetPortStartDepthFromTop())

            'hide the cylinder	
            If cylinderHeight <> 0 Then
                cylinderHeight = cylinderHeight - cylinderHeightToHide
            End If

            'Shift the step						
            stepYLocation = stepYLocation + cylinderHeightToHide

        ElseIf portStartsIn = CavityStep.CavityStepConstituent.ConeFrustum Then
            ' Start inside the cone: the cylinder is dropped, the step moves down past it and the
            ' hidden cone part, and the diameter narrows by twice hide × tan(angle). For angle 45,
            ' hide 1 and diameter 10, the new diameter is 8.
            Dim coneHeightToHide As Double = GetPortStartDepthFromTop() - geometryForRendering.GetStepDepthFromTop(portStartStep)

            'hide the cone
            If coneHeight <> 0 Then
                coneHeight = coneHeight - coneHeightToHide
            End If
            'Shift the step
            'Shift the step	in the arrayStep(portStartStep)					
            stepYLocation = stepYLocation + coneHeightToHide + cylinderHeight
            cylinderHeight = 0  'hide the cylinder
            If coneHeightToHide <> 0 Then
                'repoint
                Dim dblHypotenuse As Double = coneHeightToHide * Math.Tan(coneAngle * 0.017453292519943295)
                cylinderDiameter = cylinderDiameter - 2 * dblHypotenuse
            End If
        End If
    End Sub

    ''' <summary>
    ''' Trims the step where the port ends. In the cylinder, the part below the end is cut and the
    ''' cone dropped; in the cone, the part below the end is cut from the cone.
    ''' </summary>
    Private Sub AdjustPortEndDepth(ByRef cylinderHeight As Double, ByRef cylinderDiameter As Double, ByRef coneHeight As Double, ByVal coneAngle As Double, _
                              ByRef stepYLocation As Double)
        If portEndsIn = CavityStep.CavityStepConstituent.Cylinder Then
            'this depth intersects the cylinder and hence we need to chop up the step
            Dim cylinderHeightToHide As Double = geometryForRendering.GetStepDepthFromTop(portEndStep) - GetPortEndDepthFromTop()
            cylinderHeight = cylinderHeight - cylinderHeightToHide
            'hide the cone
            coneHeight = 0
        ElseIf portEndsIn = CavityStep.CavityStepConstituent.ConeFrustum Then
            'get the portion of the step that is above port end depth in the geom
            Dim coneHeightToHide As Double = geometryForRendering.GetStepDepthFromTop(portEndStep) + geometryForRendering.GetConeHeight(portEndStep) - GetPortEndDepthFromTop()
            'hide part of the cone
            coneHeight = coneHeight - coneHeightToHide
        End If
    End Sub

    ''' <summary>
    ''' A bottom port begins at its depth; any other port begins half its diameter above its centre
    ''' depth.
    ''' </summary>
    Private Function GetPortStartDepthFromTop() As Double
        If (Me.isBottomPort = True) Then
            GetPortStartDepthFromTop = Me.portDepthFromTop
        Else
            GetPortStartDepthFromTop = Me.portDepthFromTop - (Me.portDiameter / 2)
        End If

    End Function

    ''' <summary>
    ''' A bottom port runs to Utility.tolerance above the cavity height; any other port ends half
    ''' its diameter below its centre depth.
    ''' </summary>
    Private Function GetPortEndDepthFromTop() As Double
        If (Me.isBottomPort = True) Then
            GetPortEndDepthFromTop = geometryForRendering.GetCavityHeight1() - Utility.tolerance
        Else
            GetPortEndDepthFromTop = Me.portDepthFromTop + (Me.portDiameter / 2)
        End If

    End Function
End Class

Imports VelviNex

Public Class CavityGeometry

    ''' <summary>
    ''' There are 13 slots for steps 0-12. An empty string in all three arrays means the step is
    ''' absent (see StepExists).
    ''' </summary>
    Private stepDiameters() As String = New String() {"", "", "", "", "", "", "", "", "", "", "", "", ""}
    Private stepDepths() As String = New String() {"", "", "", "", "", "", "", "", "", "", "", "", ""}
    Private stepAngles() As String = New String() {"", "", "", "", "", "", "", "", "", "", "", "", ""}


    Dim internalCavity As Cavity

#Region "Properties"
    '''<summary>Gets or sets step diameters by passing a step number. It should be numeric. It also ensures that 
    ''' the step diameters adhere to the cavity geomtery constraints. </summary>
    Default Public Property StepDiameter(ByVal stepNumber As Integer) As String
        Get
            ' The getter has no range check, so an index outside 0-12 fails at the array.
            Return stepDiameters(stepNumber)
        End Get
        Set(ByVal value As String)
            ValidateStepNumber(stepNumber)

            If value Is Nothing Then
                Throw New ArgumentNullException("stepDiameter")
            End If

            If Not IsNumeric(value) Then
                Throw New ArgumentOutOfRangeException("", "Step" & stepNumber.ToString & " diameter should be numeric.")
            End If

            'Diameter should be positive.
            Dim diameterVal As Double = Utility.Parse(value)
            ' Diameters must strictly decrease with rising step number across existing steps. The
            ' current value of this step plays no part in the check.
            If diameterVal <= 0 Then
                Throw New ArgumentOutOfRangeException("", "Step" & stepNumber.ToString & " diameter cannot be negative or zero.")
            End If

            'Get the previous existing step for the given stepNumber.
            Dim prevExistStep As Short = Me.GetPreviousExistingStep(stepNumber)
            ' With no earlier step, MaxValue makes any positive diameter pass the upper bound.
            Dim diameterAtPrevStep As Double = Double.MaxValue
            If prevExistStep <> -1 Then
                diameterAtPrevStep = Utility.Parse(Me.StepDiameter(prevExistStep))
            End If
            If diameterVal >= diameterAtPrevStep Then
                Throw New ArgumentOutOfRangeException("", "Step" & stepNumber.ToString & " diameter cannot be greater than or equal to " & _
                                                      diameterAtPrevStep.ToString("F3") & " (step" & prevExistStep.ToString & " diameter).")
            End If

            ' Now test the constraint that the current step diameter should be greater than the dimaeter at the 
            ' next lower step number for which the step exists.
            Dim nextExistStep As Short = Me.GetNextExistingStep(stepNumber)
            ' With no later step the lower bound is 0, which the positivity check already covers.
            Dim diameterAtNextStep As Double = 0
            If nextExistStep <> -1 Then
                diameterAtNextStep = Utility.Parse(Me.StepDiameter(nextExistStep))
            End If
            If diameterVal <= diameterAtNextStep Then
                Throw New ArgumentOutOfRangeException("", "Step" & stepNumber.ToString & " diameter cannot be less than or equal to " & _
                                                      diameterAtNextStep.ToString("F3") & " (step" & nextExistStep.ToString & " diameter).")
            End If
            stepDiameters(stepNumber) = value
        End Set
    End Property

    '''<summary>Gets or sets step depth by passing a step number. It should be numeric. It also ensures that 
    ''' the depths adhere to the cavity geomtery constraints. </summary>
    Public Property StepDepth(ByVal stepNumber As Integer) As String
        Get
            Return stepDepths(stepNumber)
        End Get
        Set(ByVal value As String)

            ValidateStepNumber(stepNumber)

            If value Is Nothing Then
                Throw New ArgumentNullException("stepDepth")
            End If

            If Not IsNumeric(value) Then
                Throw New ArgumentOutOfRangeException("", "Step" & stepNumber.ToString & " depth should be numeric.")
            End If

            'Depth should be positive.
            'Convert a user-inputted depth to absolute depth.
            Dim depthVal As Double
            ' Steps 0 and 12 are entered as absolute depths; steps 1-11 as offsets from step 0.
            ' Example: step 0 = 10 and step 3 = 5 give an absolute depth of 15.
            If stepNumber = 0 Or stepNumber = 12 Then 'Step-0's depth (if step exists) is total cavity depth.
                depthVal = Utility.Parse(value)
            Else 'For all other steps, stepDepth is relative to the depth at Step-0.
                depthVal = Utility.Parse(value) + Utility.Parse(Me.stepDepths(0))
            End If
            ' The sign check is on the entered value, not on the absolute depth.
            If Utility.Parse(value) < 0 Then
                Throw New ArgumentOutOfRangeException("", "Step" & stepNumber.ToString & " depth cannot be negative.")
            End If

            'Get the previous existing step for the given stepNumber.
            Dim prevExistStep As Short = Me.GetPreviousExistingStep(stepNumber)
            ' With no earlier step both stay 0, so the lower bound below is 0.
            Dim depthAtPrevStep, coneHeightAtPrevStep As Double
            If prevExistStep <> -1 Then
                coneHeightAtPrevStep = Me.GetConeHeight(prevExistStep)
                ' Step-0's depth (if step exists) is total cavity depth.
                If prevExistStep = 0 Then
                    depthAtPrevStep = Utility.Parse(Me.StepDepth(prevExistStep))
                    'For all other steps, stepDepth is relative to the depth at Step-0
                Else
                    depthAtPrevStep = Utility.Parse(Me.StepDepth(prevExistStep)) + Utility.Parse(Me.stepDepths(0))
                End If
            End If
            ' This step's cylinder may not start before the previous step's cone ends. Example:
            ' previous step at absolute depth 10 with cone height 2 requires an absolute depth of
            ' at least 12.
            If depthVal < depthAtPrevStep + coneHeightAtPrevStep Then
                Dim depthRangeUpperBound As Double
                'Step12's depth is absolute.
                If stepNumber = 12 Then
                    ' The limit in the message uses the same terms the user enters: absolute for
                    ' step 12, relative to step 0 otherwise.
                    depthRangeUpperBound = depthAtPrevStep + coneHeightAtPrevStep
                Else
                    depthRangeUpperBound = depthAtPrevStep + coneHeightAtPrevStep - Utility.Parse(Me.StepDepth(0))
                End If
                Throw New ArgumentOutOfRangeException("", "Step" & stepNumber.ToString & " depth should be greater than " & _
                                                      depthRangeUpperBound.ToString("F3"))
            End If

            ' Now, test the constraint that the current step depth should be greater than the depth at the 
            ' next greater step number for which the step exists while talking into account the cone height
            ' at the current step.
            Dim nextExistStep As Short = Me.GetNextExistingStep(stepNumber)
            Dim depthAtNextStep, coneHeightAtCurrentStep As Double
            ' GetConeHeight throws if this step has no diameter, depth or angle yet. Its result
            ' depends on the stored diameter and angle, so set those before the depth.
            coneHeightAtCurrentStep = Me.GetConeHeight(stepNumber)
            If nextExistStep <> -1 Then

                'Special situatuation for step=0 when step12 exists.
                'Depth at step0 depends on the presence of step 2-11.

                If stepNumber = 0 And Me.StepExists(12) Then
                    Dim prevStep As Integer = Me.GetPreviousExistingStep(12)
                    Dim depthAtPrevStepExists, coneHeightAtPreStep, totalDepth As Double
                    totalDepth = Me.GetStepDepthFromTop(12) 'Step 12's depth is always total depth.
                    If prevStep <> 0 Then
                        depthAtPrevStepExists = Utility.Parse(Me.StepDepth(prevStep))
                        coneHeightAtPreStep = Me.GetConeHeight(prevStep)
                        ' Example: step 12 at 30 and step 11 at relative 15 with cone 3 allow step
                        ' 0 up to 12.
                        If depthAtPrevStepExists + coneHeightAtPreStep + Utility.Parse(value) > totalDepth Then
                            Throw New ArgumentOutOfRangeException("", "Step0 depth cannot be greater than " & _
                                                                        (totalDepth - coneHeightAtPreStep - depthAtPrevStepExists).ToString("F3"))
                        End If
                    Else
                        ' Here the previous step is step 0 itself, so the new value is its
                        ' absolute depth.
                        depthAtPrevStepExists = Utility.Parse(value) 'When stepNumber 1-11 do not exist.
                        coneHeightAtPreStep = Me.GetConeHeight(prevStep)
                        If depthAtPrevStepExists + coneHeightAtPreStep > totalDepth Then
                            Throw New ArgumentOutOfRangeException("", "Step0 depth cannot be greater than " & _
                                                                        (totalDepth - coneHeightAtPreStep).ToString("F3"))
                        End If
                    End If

                Else
                    Dim stepZeroDepth As Double = Utility.Parse(If(stepNumber = 0, value, Me.stepDepths(0)))
                    If nextExistStep = 12 Then  ' Step12's depth is always the total depth.
                        depthAtNextStep = Utility.Parse(Me.StepDepth(nextExistStep))
                    Else         ' Step1 to Step11's depths include stepDepth(0)
                        depthAtNextStep = Utility.Parse(Me.StepDepth(nextExistStep)) + stepZeroDepth
                    End If

                    If depthVal + coneHeightAtCurrentStep > depthAtNextStep Then
                        Dim stepDepth_highlimit As Double = depthAtNextStep - coneHeightAtCurrentStep - stepZeroDepth
                        Throw New ArgumentOutOfRangeException("", "Step" & stepNumber.ToString & " depth should be less than or equal to " & _
                                                      stepDepth_highlimit.ToString("F3"))
                    End If
                End If
            End If
            ' The value is stored as entered, and only once every check has passed. A thrown check
            ' leaves the old value in place.
            stepDepths(stepNumber) = value
        End Set
    End Property

    ''' <summary>
    ''' The angle must lie in (0, 90]. 90 means a flat shoulder with zero cone height.
    ''' </summary>
    Public Property StepAngle(ByVal stepNumber As Integer) As String
        Get
            Return stepAngles(stepNumber)
        End Get
        Set(ByVal value As String)
            ValidateStepNumber(stepNumber)

            If value Is Nothing Then
                Throw New ArgumentNullException("stepAngle")
            End If

            If Not IsNumeric(value) Then
                Throw New ArgumentOutOfRangeException("", "Step" & stepNumber.ToString & " angle should be numeric.")
            End If

            'Angle should be between 0 and 90. Non-inclusive of 0.
            If Utility.Parse(value) <= 0 Or Utility.Parse(value) > 90 Then
                Throw New ArgumentOutOfRangeException("", "Step" & stepNumber.ToString & " angle should be between 1 and 90.")
            End If
            stepAngles(stepNumber) = value
        End Set
    End Property
#End Region

    ''' <summary>
    ''' Each step's three fields are read in order. An exception stops that step at the failing
    ''' field, leaving it and the later fields empty; the loop then moves to the next step.
    ''' </summary>
    Sub New(ByRef internalCavity As Cavity)
        If internalCavity Is Nothing Then
            Throw New ArgumentNullException("internalCavity")
        End If
        Me.internalCavity = internalCavity

        Dim c As Short = 0
        Do  ' Populate the data
            Try
                stepDiameters(c) = internalCavity.GetCircleDia(c)
                stepDepths(c) = internalCavity.GetCircleDepth(c)
                stepAngles(c) = internalCavity.GetCircleAngle(c)
            Catch ex As Exception

            End Try
            c += 1
        Loop Until c = 13
    End Sub

    ''' <summary>
    ''' A step exists if any one of its three fields is non-blank.
    ''' </summary>
    Public Function StepExists(ByVal stepNumber As Short) As Boolean
        If Trim(stepAngles(stepNumber)) <> "" Or _
        Trim(stepDepths(stepNumber)) <> "" Or _
            Trim(stepDiameters(stepNumber)) <> "" Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Every slot is written, including empty ones for absent steps. The stored strings are not
    ''' checked again here.
    ''' </summary>
    Public Sub CommitDimensions()
        Dim i As Short = 0
        Do
            internalCavity.SetCircleDia(i, StepDiameter(i))
            internalCavity.SetCircleDepth(i, StepDepth(i))
            internalCavity.SetCircleAngle(i, StepAngle(i))
            i += 1
        Loop Until i = 13
    End Sub

    ''' <summary>
    ''' The cylinder height at a certain step is calculated with respect to the 
    ''' previous existing step's depth.
    ''' </summary>
    ''' <param name="stepNumber"></param>
    ''' <returns></returns>
    ''' <remarks>This method assumes value types -- double.</remarks>
    Public Function GetCylinderHeight(ByVal stepNumber As Short) As Double
        ' Step 0's cylinder is its whole depth. Any other step's cylinder runs from the end of the
        ' previous existing step's cone to this step's absolute depth. Example: previous step at
        ' 10 with cone 2, this step at 15, gives 3. A negative result is clamped to 0.
        If Not Me.StepExists(stepNumber) Then
            Throw New ArgumentOutOfRangeException("stepNumber", "Step number " & stepNumber & " does not exist.")
        End If
        Dim cylinderHeight As Double
        If stepNumber = 0 Then
            cylinderHeight = Utility.Parse(stepDepths(stepNumber))
        Else
            ' This throws ArgumentException when no step exists below stepNumber.
            Dim prevStepNumber As Short = GetPreviousExistingStep(stepNumber)
            cylinderHeight = GetStepDepthFromTop(stepNumber) - GetStepDepthFromTop(prevStepNumber) - GetConeHeight(prevStepNumber)
        End If
        If cylinderHeight < 0 Then cylinderHeight = 0
        Return cylinderHeight
    End Function

    ''' <summary>
    ''' The depth of a step from the top.
    ''' </summary>
    ''' <param name="stepNumber"></param>
    ''' <returns></returns>
    ''' <remarks>This method assumes value types -- double.</remarks>
    Public Function GetStepDepthFromTop(ByVal stepNumber As Short) As Double
        If Not Me.StepExists(stepNumber) Then
            Throw New ArgumentOutOfRangeException("stepNumber", "Step number " & stepNumber & " does not exist.")
        End If
        Dim stepDepthFromTop As Double
        If stepNumber = 0 Or stepNumber = 12 Then
            stepDepthFromTop = Utility.Parse(stepDepths(stepNumber))
        Else
            stepDepthFromTop = Utility.Parse(stepDepths(stepNumber)) + Utility.Parse(stepDepths(0))
        End If
        Return stepDepthFromTop
    End Function

    ''' <summary>
    ''' Use this to get the cone height at a certain step. The function checks for the angle
    ''' to see if it is 90. If so, the function returns 0.
    ''' </summary>
    ''' <param name="stepNumber"></param>
    ''' <returns></returns>
    Public Function GetConeHeight(ByVal stepNumber As Short) As Double
        If Not Me.StepExists(stepNumber) Then
            Throw New ArgumentOutOfRangeException("stepNumber", "Step number " & stepNumber & " does not exist.")
        End If

        ' Returning early at 90 avoids dividing by tan(90°).
        If Utility.Parse(Me.stepAngles(stepNumber)) = 90 Then   ' If step angle is 90...
            Return 0
        End If
        Dim stepRadius As Double

        ' The cone narrows over the shoulder down to the next existing step's diameter. Step 12,
        ' or a step with nothing after it, narrows to a point.
        If stepNumber = 0 Then
            Dim nextExistingStep As Short = Me.GetNextExistingStep(0)
            If nextExistingStep = -1 Then
                stepRadius = Utility.Parse(stepDiameters(0)) / 2
            Else
                stepRadius = (Utility.Parse(stepDiameters(stepNumber)) - Utility.Parse(stepDiameters(nextExistingStep))) / 2
            End If
        ElseIf stepNumber = 12 Then
            stepRadius = Utility.Parse(stepDiameters(12)) / 2
        Else
            Dim nextExistingStep As Short = Me.GetNextExistingStep(stepNumber)
            If nextExistingStep = -1 Then
                stepRadius = Utility.Parse(stepDiameters(stepNumber)) / 2
            Else
                stepRadius = (Utility.Parse(stepDiameters(stepNumber)) - Utility.Parse(stepDiameters(nextExistingStep))) / 2
            End If
        End If

        ' Values loaded in the constructor bypass the StepAngle setter, so zero can still reach
        ' here.
        If Utility.Parse(stepAngles(stepNumber)) = 0 Then
            Throw New ArgumentException("Step-" & stepNumber & "angle cannot be zero. ", "StepAngle")
        End If
        ' Height = radius / tan(angle). Example: diameters 20 and 12 at 45° give radius 4 and
        ' height 4; radius 4 at 30° gives about 6.93.
        Return stepRadius / Math.Tan(Math.PI / 180 * Utility.Parse(stepAngles(stepNumber)))
    End Function

    ''' <summary>
    ''' Returns -1 when no later step exists.
    ''' </summary>
    Public Function GetNextExistingStep(ByVal stepNumber As Short) As Short
        ValidateStepNumber(stepNumber)
        If stepNumber = 12 Then
            Return -1
        End If
        Dim j As Short = stepNumber + 1
        Do
            If Me.StepExists(j) Then
                Return j
            End If
            j = CShort(j + 1)
        Loop Until j > 12
        Return -1
    End Function

    Private Sub ValidateStepNumber(ByVal stepNumber As Short)
        If stepNumber < 0 Or stepNumber > 12 Then
            Throw New ArgumentOutOfRangeException("stepNumber")
        End If
    End Sub

    ''' <summary>
    ''' This returns -1 only for step 0. For any other step with nothing existing below it, it
    ''' throws instead.
    ''' </summary>
    Public Function GetPreviousExistingStep(ByVal stepNumber As Short) As Short
        ValidateStepNumber(stepNumber)
        If stepNumber = 0 Then
            Return -1
        End If
        Dim j As Short = CShort(stepNumber - 1)
        Do
            If Me.StepExists(j) Then
                Return j
            End If
            j = CShort(j - 1)
        Loop Until j < 0
        Throw New ArgumentException("Invalid cavity geometry.")
    End Function

    ''' <summary>
    ''' Without step 12 this uses only step 0 and ignores steps 1-11; GetCavityHeight1 instead takes
    ''' the deepest of steps 11 down to 1.
    ''' </summary>
    Public Function GetCavityHeight() As Double
        Dim cavityHeight1 As Double
        If Me.StepExists(12) Then
            cavityHeight1 = Utility.Parse(Me.stepDepths(12)) + Me.GetConeHeight(12)
        Else
            cavityHeight1 = Utility.Parse(Me.stepDepths(0)) + Me.GetConeHeight(0)
        End If
        Return cavityHeight1
    End Function

    Public Function GetCavityHeight1() As Double
        Dim cavityHeight1 As Double
        If Me.StepExists(12) Then
            cavityHeight1 = Utility.Parse(Me.stepDepths(12)) + Me.GetConeHeight(12)
        Else
            Dim j As Short = 11US
            Do
                If Me.StepExists(j) Then
                    cavityHeight1 = Utility.Parse(Me.stepDepths(0)) + Utility.Parse(Me.stepDepths(j)) + Me.GetConeHeight(j)
                    Return cavityHeight1
                End If
                j -= 1US
            Loop Until j < 1
            cavityHeight1 = Utility.Parse(Me.stepDepths(0)) + Me.GetConeHeight(0)
        End If
        Return cavityHeight1
    End Function

    ''' <summary>
    ''' Each step covers the range from its cylinder top to its cone end. A depth on a shared
    ''' boundary resolves to the lower step number, because the scan starts at 0. Depths beyond
    ''' GetCavityHeight1 return -1.
    ''' </summary>
    Public Function GetStepNumberAtDepth(ByVal depth As Double) As Short
        If depth < 0 Then
            Throw New ArgumentException("Depth cannot be negative.")
        End If
        If depth > Me.GetCavityHeight1() Then
            Return -1
        End If
        Dim j As Short = 0US
        Do
            If Me.StepExists(j) Then
                Dim lDepth As Double = Me.GetStepDepthFromTop(j) - Me.GetCylinderHeight(j)
                Dim rDepth As Double = Me.GetStepDepthFromTop(j) + Me.GetConeHeight(j)
                If depth >= lDepth And depth <= rDepth Then
                    Return j
                End If
            End If
            j += 1US
        Loop Until j > 12
        Return -1
    End Function

    ''' <summary>Returns whether the depth passed in the argument lies in the constituent type of the step: cylinder or cone.
    ''' This constituent type is determined with respect to another geometric variable -- plug depth.</summary>
    Public Function GetStepConstituentAtDepth(ByVal depth As Double) As CavityStep.CavityStepConstituent
        Dim stepNumber As Short = Me.GetStepNumberAtDepth(depth)
        If stepNumber = -1 Then Throw New ArgumentException("Depth lies outside the cavity.")
        Dim lDepth As Double = Me.GetStepDepthFromTop(stepNumber) - Me.GetCylinderHeight(stepNumber)
        Dim midDepth As Double = Me.GetStepDepthFromTop(stepNumber)
        Dim rDepth As Double = Me.GetStepDepthFromTop(stepNumber) + Me.GetConeHeight(stepNumber)

        ' A depth exactly at the step's absolute depth counts as cylinder, since that case is
        ' tested first.
        If depth >= lDepth And depth <= midDepth Then
            Return CavityStep.CavityStepConstituent.Cylinder
        ElseIf depth >= midDepth And depth <= rDepth Then
            Return CavityStep.CavityStepConstituent.ConeFrustum
        End If
    End Function

    Public ReadOnly Property PlugHeadHeight As Double
        Get
            Return Utility.Parse(internalCavity.PlugHeadHeight)
        End Get
    End Property

    Public ReadOnly Property PlugInsertionDepth As Double
        Get
            Return Utility.Parse(internalCavity.InsertionDepth)
        End Get
    End Property

    ''' <summary>
    ''' By default this returns how far the plug head extends past step 0's depth, or 0 if it
    ''' doesn't. With getActualVal it returns step 0 depth minus head height, which can be negative,
    ''' or 0 when the head height is negative. Example: step 0 depth 10 and head 12 give 2 by
    ''' default and -2 actual; head 8 gives 0 and 2.
    ''' </summary>
    Public ReadOnly Property ShiftDueToPlug(Optional ByVal getActualVal As Boolean = False) As Double
        Get
            Dim plugShift As Double = 0
            If getActualVal Then
                If Not (PlugHeadHeight < 0) Then
                    plugShift = Me.GetStepDepthFromTop(0) - PlugHeadHeight
                End If
            Else
                If PlugHeadHeight >= Me.GetStepDepthFromTop(0) Then
                    plugShift = PlugHeadHeight - Me.GetStepDepthFromTop(0)
                End If
            End If
            Return plugShift
        End Get
    End Property
End Class

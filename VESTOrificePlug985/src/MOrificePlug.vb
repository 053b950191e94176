Imports SolidWorks.Interop.sldworks
Imports VESTReadCavityData985.Extensions.classes

''' <summary>
''' State shared by the orifice-plug commands (the cavity the orifice goes on, and the face and
''' point handed in by the schematic interface) and their number helpers.
''' </summary>
Public Module MOrificePlug
    Private Const TendsToZero As Double = 0.0000001

    ''' <summary>The cavity the orifice or offset hole is placed on, and its feature.</summary>
    Public selectedCavityData As CavityData
    Public selectedFeature As Feature
    ''' <summary>The angle-hole feature of the last angular connection.</summary>
    Public AngleHoleFeature As Feature
    Public SelectedFaceSch As Face2
    Public SelectedPointSch As MathPoint

    ''' <summary>A diameter or depth typed as a number or a fraction ("1/4"); 0 when empty.</summary>
    Public Function evaluateCircleDia(ByVal strValue As Object) As Double
        Return New Utility().EvaluateCircleDia(If(strValue Is Nothing, "", CStr(strValue)))
    End Function

    Public Function IsTendsToZero(ByVal dValue As Double) As Boolean
        Return Math.Abs(dValue) < TendsToZero
    End Function

    ''' <summary>Sets the depth of the cavity's last step (the highest circle with a diameter).</summary>
    Public Sub UpdateLastStepDepth(ByRef oCavity As VelviNex.Cavity, ByVal dDepth As Double)
        For nIndex As Short = 12 To 0 Step -1
            If evaluateCircleDia(oCavity.GetCircleDia(nIndex)) > 0 Then
                oCavity.SetCircleDepth(nIndex, CStr(dDepth))
                Exit Sub
            End If
        Next
    End Sub
End Module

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

    ''' <summary>The diameters of circles 0 to 12 that hold one, as numbers.</summary>
    Private Function CircleDias(ByVal GetDia As Func(Of Short, String)) As List(Of Double)
        Dim dDias As New List(Of Double)
        For nIndex As Short = 0 To 12
            Dim dDia As Double = evaluateCircleDia(GetDia(nIndex))
            If dDia > 0 Then dDias.Add(dDia)
        Next
        Return dDias
    End Function

    Public Function GetMinDiaExistingCavity(ByVal oCavity As CavityData) As Double
        Return CircleDias(Function(n) oCavity.GetCircleDia(n)).DefaultIfEmpty(0).Min()
    End Function

    Public Function GetMaxDiaExistingCavity(ByVal oCavity As CavityData) As Double
        Return CircleDias(Function(n) oCavity.GetCircleDia(n)).DefaultIfEmpty(0).Max()
    End Function

    Public Function GetMaxDiaOrificePlug(ByVal oCavity As VelviNex.Cavity) As Double
        Return CircleDias(Function(n) oCavity.GetCircleDia(n)).DefaultIfEmpty(0).Max()
    End Function

    Public Function GetMinDiaOffsetHole(ByVal oCavity As VelviNex.Cavity) As Double
        Return CircleDias(Function(n) oCavity.GetCircleDia(n)).DefaultIfEmpty(0).Min()
    End Function

    ''' <summary>Of the 13 circles of the cavity the plug merges into, those without a diameter.</summary>
    Public Function NumberOfFreeStepsInParent(ByVal oCavity As CavityData) As Integer
        Return 13 - Enumerable.Range(0, 13).Count(Function(n) Trim(oCavity.GetCircleDia(n)) <> "")
    End Function

    Public Function NumberOfFilledStepsInCavity(ByVal oCavity As VelviNex.Cavity) As Integer
        Return Enumerable.Range(0, 13).Count(Function(n) Trim(oCavity.GetCircleDia(CShort(n))) <> "")
    End Function

    ''' <summary>
    ''' Depth at which a circle of diameter dDia meets the bottom of the cavity: the depth of its
    ''' last circle, and on a cone the further (lastDia - dDia) / (2 tan(angle)), rounded to 5 places.
    ''' </summary>
    Public Function GetCavityHeightForOrifice(ByVal swApp As SldWorks, ByVal oDoc As ModelDoc2, ByVal nLengthUnit As Integer, ByVal dDia As Double, ByVal oCavity As CavityData) As Double
        For nIndex As Short = 12 To 0 Step -1
            Dim dLastDia As Double = evaluateCircleDia(oCavity.GetCircleDia(nIndex))
            If dLastDia > 0 Then
                Dim dDepth As Double = evaluateCircleDia(oCavity.GetCircleDepth(nIndex))
                Dim dAngle As Double = evaluateCircleDia(oCavity.GetCircleAngle(nIndex))
                If IsTendsToZero(dAngle) OrElse IsTendsToZero(dAngle - 90) Then Return dDepth
                Return Math.Round(dDepth + (dLastDia - dDia) / (2 * Math.Tan(dAngle * Math.PI / 180)), 5)
            End If
        Next
        Return 0
    End Function

    ''' <summary>Depth of the flat bottom of the cavity an offset hole is drilled from (its last circle's depth).</summary>
    Public Function GetCavityHeightForOffsetHole(ByVal swApp As SldWorks, ByVal oDoc As ModelDoc2, ByVal nLengthUnit As Integer, ByVal oCavity As CavityData) As Double
        If oCavity Is Nothing Then Return 0
        For nIndex As Short = 12 To 0 Step -1
            If evaluateCircleDia(oCavity.GetCircleDia(nIndex)) > 0 Then Return evaluateCircleDia(oCavity.GetCircleDepth(nIndex))
        Next
        Return 0
    End Function

    ''' <summary>The offset hole starts at the bottom of its cavity: its last step is deepened by dHeight.</summary>
    Public Sub UpdateLastStepDepthOffsetHole(ByRef oCavity As VelviNex.Cavity, ByVal dHeight As Double)
        For nIndex As Short = 12 To 0 Step -1
            If evaluateCircleDia(oCavity.GetCircleDia(nIndex)) > 0 Then
                oCavity.SetCircleDepth(nIndex, CStr(evaluateCircleDia(oCavity.GetCircleDepth(nIndex)) + dHeight))
                Exit Sub
            End If
        Next
    End Sub

    ''' <summary>
    ''' The plug takes the merged profile (rows 0 to 12 of diameter, depth and angle, the host's
    ''' rows first) as its circles; its machining steps, below the host's, move down by the depth
    ''' where the plug starts.
    ''' </summary>
    Public Sub UpdateMergeOrificeCavityData(ByRef oCavity As VelviNex.Cavity, ByVal arrRows(,) As String, ByVal dStartDepth As Double, ByVal dPlugDepth As Double, ByVal nHostRows As Integer)
        For nIndex As Short = 0 To 12
            Dim bFilled As Boolean = evaluateCircleDia(arrRows(nIndex, 0)) > 0
            oCavity.SetCircleDia(nIndex, If(bFilled, CStr(arrRows(nIndex, 0)), ""))
            oCavity.SetCircleDepth(nIndex, If(bFilled, CStr(arrRows(nIndex, 1)), ""))
            oCavity.SetCircleAngle(nIndex, If(bFilled, CStr(arrRows(nIndex, 2)), ""))
        Next
        For nIndex As Short = 1 To 7
            If Trim(oCavity.GetMachineDepth(nIndex)) <> "" Then oCavity.SetMachineDepth(nIndex, CStr(evaluateCircleDia(oCavity.GetMachineDepth(nIndex)) + dStartDepth))
        Next
    End Sub

    Public Sub UpdateMergeOrificeCavityDataV1(ByRef oCavity As VelviNex.Cavity, ByVal asDimensions(,) As String, ByVal dStepDepth As Double, ByVal dHeight As Double, ByVal nParentRows As Integer)
        UpdateMergeOrificeCavityData(oCavity, asDimensions, dStepDepth, dHeight, nParentRows)
    End Sub
End Module

Imports System.Runtime.InteropServices
Imports SldWorks = SolidWorks.Interop.sldworks
Imports swconst = SolidWorks.Interop.swconst
Imports VelviNex
Imports VESTEnumAndConstants985
Imports VESTCavityStructure985
Imports VESTDatabase985
Imports VESTReadCavityData985
Imports VESTGTolSym985
Imports VESTVirtualFeature985
Imports VESTDimlib
Imports VESTORingGroove985
Imports FenleVio
Imports VESTOrificePlug985
Imports VESTSketchFunctions985

Module mdlFunctions

    Public Const MDToolsMsgCaption As String = "MDTools "
    Public nDecimalLocation As Integer = 3
    Public nDecimalDepth As Integer = 3
    Public nDecimalAngle As Integer = 1
    Public oFPS As VESTCavityStructure985.CCavityStructs
    Public oSelFace As SldWorks.Face2
    Public oSelPt As SldWorks.MathPoint
    Public showOptionForFP As Boolean
    Public showTextBox As Boolean
    Public NumberOfPorts As Short
    Public LastPortNumber As Short
    Public commandIndex As Short
    Public CheckBoxChecked As Boolean
    Public IsMultipleSelectionAllowed As Boolean
    Public strRotationAngle As String
    Public MDToolslengthUnit As swconst.swLengthUnit_e

    Public BoxMinX As Double
    Public BoxMaxX As Double
    Public BoxMinY As Double
    Public BoxMaxY As Double
    Public BoxMinZ As Double
    Public BoxMaxZ As Double

    ' CAAA04106397 - 28 July 2015 - resource manager is declared
    Private resManager As VestLocalization.ResManager = New VestLocalization.ResManager
    ''' <summary>
    ''' Built once when the module loads, from the localized string.
    ''' </summary>
    Private CavityLimitMsgTitle As String = "MDTools " & resManager.GetString("EvalVersion")


    Public Sub SelectText(ByRef oCtrl As TextBox)
        oCtrl.Select(0, oCtrl.Text.Length)
    End Sub

    Public Sub ValidateNumericData(ByVal textBoxFeild As System.Windows.Forms.TextBox, Optional ByVal AcceptNegative As Boolean = False)

        If IsNumeric(textBoxFeild.Text) = True Then
            ' Only the colour changes, and the text is left as entered. Negative numbers turn red
            ' unless AcceptNegative is set.
            If (CType(textBoxFeild.Text, Double) >= 0) Or (AcceptNegative = True) Then
                textBoxFeild.ForeColor = Color.Black
            Else
                If AcceptNegative = False Then

                    textBoxFeild.ForeColor = Color.Red
                End If
            End If
        Else
            textBoxFeild.ForeColor = Color.Red
        End If
    End Sub

    Public Sub ValidateDiaNumericData(ByVal textBoxFeild As System.Windows.Forms.TextBox)

        ' Zero counts as invalid here, unlike in ValidateNumericData.
        If VESTOrificePlug985.MOrificePlug.evaluateCircleDia(textBoxFeild.Text) > 0 Then
            textBoxFeild.ForeColor = Color.Black
        Else
            textBoxFeild.ForeColor = Color.Red
        End If
    End Sub
    ''' <summary>
    ''' SetLastError lets the Win32 error be read after a zero return.
    ''' </summary>
    <DllImport("user32", EntryPoint:="SetWindowPos", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> _
    Public Function SetWindowPos(ByVal hwnd As Integer, ByVal hwndInsertAfter As Integer, ByVal x As Integer, ByVal y As Integer, ByVal cx As Integer, ByVal cy As Integer, ByVal wFlags As Integer) As Integer
    End Function

    Public Function CopyVESTCavityInStructure(ByVal cavity As VelviNex.Cavity, ByRef cavityStruct As VESTCavityStructure985.CCavityStructure, Optional ByRef bFpData As Boolean = False) As Boolean


        Dim idx As Short = 0
        ' A structure that is Nothing is created here and handed back through ByRef.
        If cavityStruct Is Nothing Then
            cavityStruct = New VESTCavityStructure985.CCavityStructure
        End If
        ' Every copy gets a new GUID of its own.
        cavityStruct.CavityID = System.Guid.NewGuid.ToString()
        cavityStruct.CavityName = cavity.CavityName
        cavityStruct.CavityType = cavity.CavityType
        cavityStruct.CavityIDMachining = cavity.CavityIDMachining
        cavityStruct.LibraryName = cavity.LibraryName

        ' Circle slots 0 to 12. Nothing values are skipped, so a reused structure keeps its
        ' earlier entry for that slot.
        For idx = 0 To 12
            If Not cavity.GetCircleAngle(idx) Is Nothing Then
                cavityStruct.SetCircleAngle(idx, cavity.GetCircleAngle(idx))
            End If
            If Not cavity.GetCircleDepth(idx) Is Nothing Then
                cavityStruct.SetCircleDepth(idx, cavity.GetCircleDepth(idx))
            End If
            If Not cavity.GetCircleDia(idx) Is Nothing Then
                cavityStruct.SetCircleDia(idx, cavity.GetCircleDia(idx))
            End If
        Next

        cavityStruct.ThreadSize = cavity.ThreadSize1
        cavityStruct.ThreadPitch = cavity.ThreadPitch1
        cavityStruct.ThreadCircle = cavity.ThreadCircle1
        cavityStruct.ThreadClass = cavity.ThreadClass1

        ' Machining steps 1 to 7 are copied without any check.
        For idx = 1 To 7
            cavityStruct.SetMachineDepth(idx, cavity.GetMachineDepth(idx))
            cavityStruct.SetMachineDia(idx, cavity.GetMachineDia(idx))
            cavityStruct.SetMachineOperation(idx, cavity.GetMachineOperation(idx))
            cavityStruct.SetMachineTool(idx, cavity.GetMachineTool(idx))
        Next

        ' Footprint copies skip the sun, step 0, LS, second thread and port data.
        If bFpData = False Then

            cavityStruct.IsSunCavity = cavity.IsSunCavity
            cavityStruct.Step0Dia = cavity.Step0Dia
            cavityStruct.Step0Depth = cavity.Step0Depth
            cavityStruct.Step0Angle = cavity.Step0Angle
            cavityStruct.LSDepth = cavity.MinLSDepth
            cavityStruct.MaxLSDepth = cavity.MaxLSDepth
            cavityStruct.LSCircleNumber = Val(cavity.LSCircleNumber)
            ' The cavity's second thread set goes into the structure's numbered fields. The first
            ' set went into the unnumbered ones above.
            cavityStruct.ThreadSize1 = cavity.ThreadSize2
            cavityStruct.ThreadPitch1 = cavity.ThreadPitch2
            cavityStruct.ThreadCircle1 = cavity.ThreadCircle2
            cavityStruct.ThreadClass1 = cavity.ThreadClass2
            cavityStruct.NumberofPorts = cavity.NumberOfPorts
            ' Ports 1 to 6 are copied whatever NumberOfPorts holds.
            For idx = 1 To 6
                cavityStruct.SetPortConnectingCavity(idx, cavity.GetPortConnectingCavity(idx))
                cavityStruct.SetPortDepth(idx, cavity.GetPortDepth(idx))
                cavityStruct.SetPortDiameter(idx, cavity.GetPortDia(idx))
            Next
            cavityStruct.PlugHeadHeight = cavity.PlugHeadHeight
            cavityStruct.InsertionDepth = cavity.InsertionDepth
            cavityStruct.MaxPressure = cavity.MaxPressure
            cavityStruct.FootPrintOEMName = cavity.FootPrintOEMName
            cavityStruct.IsFootPrint = cavity.IsFootPrint
            cavityStruct.PlugPort = cavity.PlugPort

        Else
            'for FP

            cavityStruct.IsFootPrint = True 'set it to true else IsFP property in Cavityutility.ReadDatafromProperties will set the Port value
            cavityStruct.FootPrintOEMName = cavity.FootPrintOEMName
            cavityStruct.CavityXDim = cavity.CavityXDim
            cavityStruct.CavityYDim = cavity.CavityYDim
            cavityStruct.EnvelopDimensions = cavity.EnvelopDimensions
        End If
        cavityStruct.PortApplicationName = cavity.PortApplicationName
        cavityStruct.MaxCircle12Dia = cavity.MaxCircle12Dia
        cavityStruct.IsDimensionedFromThisCav = cavity.IsDimensionedFromThisCav
        cavityStruct.Free7 = cavity.Comments
        cavityStruct.PreferredFaces = cavity.FacePreference
        ' Always True, since no path here returns False.
        Return True
    End Function

    Public Sub TransformPoint(ByRef swMathUtil As SldWorks.MathUtility, ByRef oPoint As SldWorks.MathPoint, ByRef nUnit As Integer)

        Dim ptdblval(2) As Double
        Dim Factor As Double

        ' SolidWorks gives coordinates in metres. The factor turns them into inches, or into
        ' millimetres for any other unit. Example: 0.0254 m becomes 1 inch or 25.4 mm.
        If nUnit = swconst.swLengthUnit_e.swINCHES Then
            Factor = 1000 / 25.4
        Else
            Factor = 1000
        End If

        ptdblval(0) = Factor * oPoint.ArrayData(0)
        ptdblval(1) = Factor * oPoint.ArrayData(1)
        ptdblval(2) = Factor * oPoint.ArrayData(2)

        ' oPoint is replaced by a new point, so the caller's reference changes.
        oPoint = swMathUtil.CreatePoint(ptdblval)
    End Sub

    Public Function GetRGB(ByRef RGBval As Integer, ByRef Num As Short) As Short
        'Extracts red,green and blue values from longhand rgb color value
        If Num > 0 And Num < 4 And RGBval > -1 And RGBval < 16777216 Then
            ' Num 1 returns the lowest byte, 2 the middle one, 3 the highest. Example: RGBval
            ' 1193046 (hex 123456) with Num 2 gives 1193046 \ 256 = 4660, And 255 = 52 (hex 34). A
            ' Num outside 1 to 3 or a value outside 24 bits returns -1.
            GetRGB = (RGBval \ (256 ^ (Num - 1))) And 255
        Else
            GetRGB = -1
        End If
    End Function

    Public Sub EnableDisableControl(ByRef textField As Control, Optional ByRef bEnabled As Boolean = False)
        ' The default disables the control.
        If bEnabled = False Then
            textField.BackColor = VESTEnumAndConstants985.EnumAndConst.DISABLEDCOLOR
        Else
            textField.BackColor = VESTEnumAndConstants985.EnumAndConst.ENABLEDCOLOR
        End If
        textField.Enabled = bEnabled
    End Sub
    Public Function LSSunMaxVal(ByRef oCavData As VESTReadCavityData985.Extensions.classes.CavityData) As Double

        Dim nLsNumber As Short
        ' The circle number passes through Double into Short, so a fractional value is rounded.
        ' Example: LS circle 2 with circle 0 depth 5 and circle 2 depth 3 gives 8.
        nLsNumber = CDbl(oCavData.LSCircleNumber)
        LSSunMaxVal = CDbl(oCavData.Circle0Depth) + CDbl(oCavData.GetCircleDepth(nLsNumber))
    End Function

    Public Function LSOffset(ByRef oCavData As VESTReadCavityData985.Extensions.classes.CavityData, ByRef swApp As SldWorks.SldWorks, ByRef partDoc As SldWorks.ModelDoc2, ByVal LengthUnit As swconst.swLengthUnit_e) As Double
        Dim refPlane As SldWorks.RefPlane

        ' Returns 0 when the cavity has no offset plane, or when the plane lacks the dimension
        ' named by Free5.
        If oCavData.GetCavityOffsetPlane(refPlane) Then
            Dim swParameter1 As SldWorks.Parameter
            Dim swDimension As SldWorks.Dimension
            Dim swFeature As SldWorks.Feature = refPlane

            swDimension = swFeature.Parameter(oCavData.Free5)
            If Not swDimension Is Nothing Then
                Dim depth As Double
                Dim varVal As Object
                Dim cUtility As New VESTReadCavityData985.Extensions.classes.Utility
                varVal = swDimension.GetSystemValue3(swconst.swInConfigurationOpts_e.swThisConfiguration, "")
                ' The value comes in system units (metres) and is converted to LengthUnit. Index 0
                ' is this configuration's value.
                depth = cUtility.GetValueFromInternalUnit(CDbl(varVal(0)), LengthUnit)
                LSOffset = depth
                cUtility = Nothing
            End If
            swFeature = Nothing
            swParameter1 = Nothing
            swDimension = Nothing
        End If
        refPlane = Nothing
    End Function
    Public Function IsOperationAllowed(ByRef swApp As SldWorks.SldWorks, ByVal AccessCode As String) As Boolean
        IsOperationAllowed = False
        ' Access code 1000 allows the operation without a lock check.
        If UCaseN(AccessCode) = UCaseN("1000") Then
            IsOperationAllowed = True
        Else
            Dim LockCheck As New RalvoDor.CLockCheck
            If LockCheck.CheckAccess(3, CavityLimitMsgTitle, swApp) Then
                IsOperationAllowed = True
            Else
                IsOperationAllowed = False
            End If
            LockCheck = Nothing
        End If
    End Function

    ''' <summary>
    ''' Same as the overload above, but it can ask the lock check for level 4. A call with two
    ''' arguments binds to the first overload.
    ''' </summary>
    Public Function IsOperationAllowed(ByRef swApp As SldWorks.SldWorks, ByVal AccessCode As String, Optional ByVal CheckLessThanAllowedCavitiesCount As Boolean = False) As Boolean
        IsOperationAllowed = False
        If UCaseN(AccessCode) = UCaseN("1000") Then
            IsOperationAllowed = True
        Else
            Dim LockCheck As New RalvoDor.CLockCheck
            If LockCheck.CheckAccess(IIf(CheckLessThanAllowedCavitiesCount, 4, 3), CavityLimitMsgTitle, swApp) Then
                IsOperationAllowed = True
            Else
                IsOperationAllowed = False
            End If
            LockCheck = Nothing
        End If
    End Function
    ' 5.4 Replacing usage of Solidworks Hole Wizard with Custom Hole Wizard
    ' in port drilling operations.

    ' CAAA04872733 - 08 March 2016 - if the drill dia at Top of cavity <drill dia at inner most circle then UcDia is considered for calculating minDrillDepth
    Public Function GetMinDrillDepth(ByVal cavity As Object) As Double
        Dim Extend As Double
        Dim Depth As Double
        Dim UcDia As Double
        Dim i As Short
        Dim uChk As Double
        Dim bottomPortDep As Double = BottomPortDepth(cavity)
        ' Extend is a small margin past the cone: 0.01 in millimetres, 0.001 otherwise. It follows
        ' the module-level unit, not the cavity.
        If MDToolslengthUnit = swconst.swLengthUnit_e.swMM Then
            Extend = 0.01
        Else
            Extend = 0.001
        End If

        ' The drill index is also the circle whose diameter is used as the drill diameter below.
        ' Zero or less gives depth 0.
        Dim NumberofCircles As Short = cavity.GetDrillIndex()
        If NumberofCircles > 0 Then
            ' Depth is overwritten for every circle that has a diameter, so the last such circle
            ' before the drill circle decides the result.
            For i = 0 To NumberofCircles - 1
                If cavity.GetCircleDia(i) <> "" And cavity.GetCircleDia(i) <> "0" Then
                    If i = 0 Then
                        ' When the port bottom lies deeper than this circle, the port depth
                        ' replaces the circle depth as the start of the cone.
                        If bottomPortDep > Math.Round(MOrificePlug.evaluateCircleDia(cavity.GetCircleDepth(i)), 3) Then
                            Depth = bottomPortDep + Math.Round(GetConeDepth(cavity.GetCircleDia(NumberofCircles), cavity.GetCircleDia(i), cavity.GetCircleAngle(i)) + Extend, 5)
                        Else
                            Depth = CDbl(cavity.GetCircleDepth(i)) + Math.Round(GetConeDepth(cavity.GetCircleDia(NumberofCircles), cavity.GetCircleDia(i), cavity.GetCircleAngle(i)) + Extend, 5)
                        End If
                    Else
                        If bottomPortDep > Math.Round(MOrificePlug.evaluateCircleDia(cavity.GetCircleDepth(i)), 3) Then
                            uChk = bottomPortDep + CDbl(cavity.GetCircleDepth(0))
                            Depth = uChk + Math.Round(GetConeDepth(cavity.GetCircleDia(NumberofCircles), cavity.GetCircleDia(i), cavity.GetCircleAngle(i)) + Extend, 5)
                        Else
                            ' Depths of circles after 0 are relative to circle 0, so circle 0
                            ' depth is added back. Example in mm: circle 0 depth 5, circle 1 depth
                            ' 3 and dia 20, drill dia 10 at 45 degrees gives 3 + 5 + round(5 +
                            ' 0.01, 5) = 13.01.
                            Depth = CDbl(cavity.GetCircleDepth(i)) + CDbl(cavity.GetCircleDepth(0)) + Math.Round(GetConeDepth(cavity.GetCircleDia(NumberofCircles), cavity.GetCircleDia(i), cavity.GetCircleAngle(i)) + Extend, 5)
                        End If
                    End If
                End If
            Next
        Else
            Depth = 0
        End If
        Depth = Math.Round(Depth, 4)
        Return Depth
    End Function

    ' 5.4 Replacing usage of Solidworks Hole Wizard with Custom Hole Wizard
    ' in port drilling operations.
    ' This function will return the depth of the port when used
    'drilling operation in Cavity.
    Private Function BottomPortDepth(ByVal cavity As Object) As Double
        Dim cavType As String
        Dim uCavPortDep As Double
        Dim cvPdia As Double
        Dim CvPortsCount As Integer
        Dim i As Integer
        cavType = UCaseN(cavity.CavityType)
        ' Only PORT and CV types give a depth. Any other type returns 0, leaving GetMinDrillDepth
        ' on circle depths alone.
        If cavType = "PORT" Then
            'If BLIND
            uCavPortDep = Math.Round(MOrificePlug.evaluateCircleDia(cavity.InsertionDepth), 3)
        ElseIf cavType = "CV" Then
            Dim portDia As Double = 0
            Dim portMaxDia As Double = 0
            ' In case of cross valve find the max port depth.
            CvPortsCount = cavity.NumberOfPorts
            ' The deepest port wins, and ports are numbered from 1. With no ports the result stays
            ' 0.
            For i = 1 To CvPortsCount
                portDia = Math.Round(MOrificePlug.evaluateCircleDia(cavity.GetPortDepth(i)), 3)
                If portDia > uCavPortDep Then
                    uCavPortDep = portDia
                End If
            Next i
            uCavPortDep = uCavPortDep
        End If
        Return uCavPortDep
    End Function

    ' 5.4 Replacing usage of Solidworks Hole Wizard with Custom Hole Wizard
    ' in port drilling operations.
    ' This function will return the conical depth of cavity.
    Private Function GetConeDepth(ByVal CDrillDia As String, ByVal CDiaAboveDrill As String, ByVal AngleAboveDrill As Double) As Double

        Dim DhalfDrilldia As Double = MOrificePlug.evaluateCircleDia(CDrillDia) / 2
        Dim hAlfDiAboveDrill As Double = MOrificePlug.evaluateCircleDia(CDiaAboveDrill) / 2

        ' Degrees to radians, so the angle is taken in degrees.
        Dim rAngleAboveDrill As Double = 0.017453292519943278 * AngleAboveDrill

        ' Cone depth along the axis is the radius step divided by the tangent of the angle.
        ' Example: diameter 20 above a drill of 10 at 45 degrees gives (10 - 5) / tan 45 = 5.
        Dim ConeDepth As Double = (hAlfDiAboveDrill - DhalfDrilldia) / System.Math.Sin(rAngleAboveDrill) * System.Math.Cos(rAngleAboveDrill)

        Return ConeDepth

    End Function
    ' CAAA04689783 - 23 Dec 2015 - Check the dia at plane and if it is greater than dia of inner most circle then return value
    ' also if dia at plane is 4 inch it will be the value of Circle 0 so return value
    ' this is to make known cav diamter anywhere 
    ' A known diameter is one found after the 40 step slope.
    ' the next step may have a lower diameter than the able prior to slope but after slope it meets or exceeds the slop entry
    ' distance.. the is not the correct methodology. In this case the slope value will be returned. However it should not.. It should
    ' draw a know diameter at this distance. there fore when the distance into the slope exceeds the next know diameter then
    ' the next known step should be returned.
    Public Function GetCavDiaAtDistance(ByRef oCavData As Object, ByRef Distance As Double, ByRef Extened As Boolean) As Double
        GetCavDiaAtDistance = 0
        Dim CircdiaAtDistance As Double
        Dim InnerMostCircleDia As Double = 0
        Dim i As Integer = 0
        ' Circles are scanned in index order, and the first one with a positive diameter that
        ' reaches Distance wins. Circles 1 to 11 hold depth relative to circle 0, while circles 0
        ' and 12 are absolute. Example: circle 0 at depth 5, circle 1 at depth 3 with dia 10.
        ' Distance 6 skips circle 0 (5) and returns 10 from circle 1 (8).
        While (i <= 12)
            If MOrificePlug.evaluateCircleDia(oCavData.GetCircleDia(i)) > 0 Then
                CircdiaAtDistance = MOrificePlug.evaluateCircleDia(oCavData.GetCircleDepth(i))
                If i <> 0 And i <> 12 Then
                    CircdiaAtDistance = CircdiaAtDistance + MOrificePlug.evaluateCircleDia(oCavData.GetCircleDepth(0))
                End If
                If CircdiaAtDistance >= Distance Then
                    InnerMostCircleDia = MOrificePlug.evaluateCircleDia(oCavData.GetCircleDia(i))
                    Exit While
                End If
            End If
            i = i + 1
        End While
        ' Past the last circle, Extened falls back to circle 12 when it has a depth, else to
        ' circle 0. Without Extened the result is 0 unless an undercut applies.
        If Extened = True And InnerMostCircleDia = 0 Then
            If oCavData.GetCircleDepth(12) <> "" Then
                InnerMostCircleDia = MOrificePlug.evaluateCircleDia(oCavData.Circle12Dia)
            Else
                InnerMostCircleDia = MOrificePlug.evaluateCircleDia(oCavData.Circle0Dia)
            End If
        End If
        Try
            Dim LocalDistance As Double = Distance
            ' The sun-cavity offset is applied only to the undercut check. The circle scan above
            ' used the full Distance.
            If oCavData.IsSunCavity Then
                LocalDistance = LocalDistance - oCavData.OffsetDistance
            End If
            GetCavDiaAtDistance = GetDiaIncludingMandatoryUCDia(oCavData, LocalDistance, InnerMostCircleDia)
        Catch ex As Exception
            GetCavDiaAtDistance = InnerMostCircleDia
        End Try
        Return GetCavDiaAtDistance
    End Function

    Public Function IntersectionofPlaneandLine(ByVal PlanePoint As SldWorks.MathPoint, ByVal PlaneNormal As SldWorks.MathVector, ByVal LinePoint As SldWorks.MathPoint, ByVal LineVector As SldWorks.MathVector) As SldWorks.MathPoint

        ' variable to get parameter for finding intersection point

        Dim u As Double
        ' this calculates the normal unit  vector n to a plane given by vectors a,b,c
        'Function does the following
        '                              n = 1 / |b  -  a|  * ((b  -  a) x (c  -  a))
        'b - a and c - a are line vectors of the plane
        'the function multiplies the vector product with denomenator which is length of vector |b - a|
        'where
        '      |X| = Square Root(X.X)
        '      u = [(point) - (lineorigin)].n / V.n      <- scaler
        '
        '                The intersection is then located by writing it
        '                as the sum of two vectors     R = o + uv
        u = PlanePoint.Subtract(LinePoint).Dot(PlaneNormal)
        ' u is computed with the normalised LineVector, the same form it is applied to. A
        ' LineVector parallel to the plane makes the divisor zero.
        u = u / LineVector.Normalise().Dot(PlaneNormal)
        Return LinePoint.AddVector(LineVector.Normalise().Scale(u))

    End Function

    Public Function ChangeNegativeValueToZero(ByVal Value As Double) As Double
        If Value < 0 Then
            Return 0.0
        Else
            Return Value
        End If
    End Function
    'CAAA04381877
    'This fucntion will give you a diameter at given depth when there are different combinations 
    'of mandatory Undercuts and diameters.
    'Example:if a mandatory Undercut of Dia 2.66 starts at 4.734 till 5.234
    'When the disance<4.734 ,return given circle diameter 
    'When the disance>4.734,return Undercut Diameter
    'whrn the disance >5.234,retrun given circle dia.
    Public Function GetDiaIncludingMandatoryUCDia(ByVal oCavity As VESTReadCavityData985.Extensions.classes.CavityData, ByVal Depth As Double, ByVal Diameter As Double) As Double
        Dim cavCollection As Collection
        Dim ex As Exception
        ' A failed lookup leaves the collection Nothing, which is handled as no undercuts.
        Try
            cavCollection = oCavity.GetUndercutsAttachedWithThisCavity
        Catch ex

        End Try

        If (cavCollection Is Nothing) Then
            Return Diameter
        End If
        If cavCollection.Count > 0 Then
            For Each mUCavdata As VESTReadCavityData985.mUndercutData In cavCollection
                ' Only built-in undercuts count, and the first match returns. A smaller undercut
                ' diameter never replaces the circle diameter.
                If mUCavdata.IsBuiltInCavity Then
                    ' The undercut covers depths above its start and up to start plus height. With
                    ' start 4.734 and height 0.5, depth 4.734 itself keeps the circle diameter and
                    ' 5.234 takes the undercut.
                    If MOrificePlug.evaluateCircleDia(mUCavdata.Depth) < Depth And MOrificePlug.evaluateCircleDia(mUCavdata.Depth) + MOrificePlug.evaluateCircleDia(mUCavdata.Height) >= Depth Then
                        If Diameter < MOrificePlug.evaluateCircleDia(mUCavdata.Diameter) Then
                            Return mUCavdata.Diameter
                        End If
                    End If
                End If
            Next
        End If
        Return Diameter
    End Function

    'CAAA04656835 - 20 Nov 2015 - MBD changes - drawing first level cavity as a construction circle.
    Public Sub SupressCavityAndDrawSuppressedCircle(ByRef swApp As SldWorks.SldWorks, ByRef partDoc As SldWorks.ModelDoc2, ByVal CavityID As String)
        Try
            Dim layoutVar As New VESTReadCavityData985.Extensions.classes.LayoutVariables(swApp, partDoc)
            Dim cavdata As VESTReadCavityData985.Extensions.classes.CavityData = layoutVar.GetCavityDataWithGUID(swApp, partDoc, CavityID)
            ' Any exception, including a cavity that is not found, ends the method without a
            ' message. The False passed below suppresses the feature.
            If Not cavdata Is Nothing And cavdata.PrepareCavityForRead Then
                layoutVar.SuppressUnSuppressCavityOrFP(swApp, cavdata.swFeature, False)
            End If
            layoutVar = Nothing
            cavdata = Nothing

        Catch ex As Exception

        End Try

    End Sub

    'CAAA04656835 - 23 Nov 2015 - MBD changes - drawing first level cavity as a construction circle
    Public Sub DrawSuppressedCircle(ByRef swApp As SldWorks.SldWorks, ByRef partDoc As SldWorks.ModelDoc2, ByVal CavityID As String, ByVal LengthUnit As swconst.swLengthUnit_e)
        Try
            ' Errors are swallowed, and nothing is reported to the caller.
            Dim clrcav As New VESTColorCavity985.Coloring(swApp, partDoc, LengthUnit)
            clrcav.DisplaySupressesFPCavAsCircleV2(CavityID, False, True)
            clrcav = Nothing
        Catch ex As Exception

        End Try
    End Sub
   
End Module

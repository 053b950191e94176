Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports VESTCavityStructure985
Imports VESTReadCavityData985
Imports VESTReadCavityData985.Extensions.classes

''' <summary>
''' An O-ring groove of a cavity: a rectangle in the cavity's face, the groove's width inward from its
''' outer diameter and its depth (length) along the axis, revolved as a cut about the axis (in virtual mode only a sketch of
''' it), with the cavity attribute (CavityType "ORing", Free1 the cavity's ID, CircleDia0 the groove's outer
''' diameter, CircleDepth0 the groove depth, CircleAngle0 its width, CavityName the dash number,
''' Free2 the groove's corner radius, Free3 1 for a counterbore, Free4 to Free6 the O-ring's inner and outer
''' diameter and width).
''' </summary>
Public Class OringGroove

    Private ReadOnly oApp As SldWorks
    Private ReadOnly oPartDoc As ModelDoc2
    Private ReadOnly LengthUnit As swLengthUnit_e

    ''' <summary>The groove is built into the cavity rather than added to it.</summary>
    Public bIsBuiltInOR As Boolean
    Public OringInnerDia As Double
    Public OringOuterDia As Double
    Public OringWidth As Double

    Public Sub New(ByVal swApp As SldWorks, ByVal oDoc As ModelDoc2, ByVal nLengthUnit As swLengthUnit_e)
        oApp = swApp
        oPartDoc = oDoc
        LengthUnit = nLengthUnit
    End Sub

    Public Function CreateOringGroove(ByVal oCavity As CavityData, ByVal dGrooveRadius As Double, ByVal strDia As String, ByVal dWidth As Double, ByVal dDepth As Double, ByVal strDashNumber As String,
                                      ByVal bCounterbore As Boolean, ByVal dStep0Dia As Double, ByVal strComponentID As String, ByRef oCavityFeature As Feature, ByVal bSeparateID As Boolean,
                                      ByVal strMachiningID As String, Optional ByVal oLocation As Object = Nothing, Optional ByVal bColor As Boolean = True) As Boolean
        Return Create(oCavity, dGrooveRadius, strDia, dWidth, dDepth, strDashNumber, bCounterbore, strComponentID, bSeparateID, strMachiningID, False, oCavityFeature)
    End Function

    Public Function CreateOringVirtualGroove(ByVal oCavity As CavityData, ByVal dGrooveRadius As Double, ByVal strDia As String, ByVal dWidth As Double, ByVal dDepth As Double, ByVal strDashNumber As String,
                                             ByVal bCounterbore As Boolean, ByVal dStep0Dia As Double, ByVal strComponentID As String, ByRef oCavityFeature As Feature, ByVal oMachineData As Object,
                                             ByVal bSeparateID As Boolean, ByVal strMachiningID As String, Optional ByVal oLocation As Object = Nothing, Optional ByVal bColor As Boolean = True) As Boolean
        Return Create(oCavity, dGrooveRadius, strDia, dWidth, dDepth, strDashNumber, bCounterbore, strComponentID, bSeparateID, strMachiningID, True, oCavityFeature)
    End Function

    ''' <summary>Makes the groove and hands back its feature (the cut, or in virtual mode its sketch) in oFeature.</summary>
    Private Function Create(ByVal oCavity As CavityData, ByVal dGrooveRadius As Double, ByVal strDia As String, ByVal dWidth As Double, ByVal dDepth As Double, ByVal strDashNumber As String, ByVal bCounterbore As Boolean, ByVal strComponentID As String,
                            ByVal bSeparateID As Boolean, ByVal strMachiningID As String, ByVal bVirtual As Boolean, ByRef oFeature As Feature) As Boolean
        Dim oCenter As MathPoint = Nothing, oAxis As MathVector = Nothing
        If oCavity Is Nothing OrElse Not oCavity.CavityCenterModelCord(oCenter) OrElse Not oCavity.CavityAxis(oAxis) Then Return False
        Dim oUtility As New Utility
        Dim c() As Double = oCenter.ArrayData, a() As Double = oAxis.ArrayData
        Dim dOuter As Double = oUtility.ChangeValueInInternalUnit(Val(strDia), LengthUnit) / 2
        Dim dW As Double = oUtility.ChangeValueInInternalUnit(dWidth, LengthUnit), dD As Double = oUtility.ChangeValueInInternalUnit(dDepth, LengthUnit)
        ' The profile lies in the plane through the axis; the radial direction is any one square to the axis.
        Dim r() As Double = If(Math.Abs(a(0)) < 0.9, New Double() {1, 0, 0}, New Double() {0, 1, 0})
        Dim dDot As Double = r(0) * a(0) + r(1) * a(1) + r(2) * a(2)
        r = {r(0) - dDot * a(0), r(1) - dDot * a(1), r(2) - dDot * a(2)}
        Dim dLen As Double = Math.Sqrt(r(0) ^ 2 + r(1) ^ 2 + r(2) ^ 2)
        r = {r(0) / dLen, r(1) / dLen, r(2) / dLen}
        Dim P = Function(dAlong As Double, dOut As Double) New Double() {c(0) + a(0) * dAlong + r(0) * dOut, c(1) + a(1) * dAlong + r(1) * dOut, c(2) + a(2) * dAlong + r(2) * dOut}
        oPartDoc.ClearSelection2(True)
        oPartDoc.InsertSketch2(True)
        Dim oAxisLine As SketchSegment = oPartDoc.CreateLine2(c(0), c(1), c(2), c(0) + a(0) * 0.01, c(1) + a(1) * 0.01, c(2) + a(2) * 0.01)
        oAxisLine.ConstructionGeometry = True
        Dim corners()() As Double = {P(0, dOuter - dW), P(dD, dOuter - dW), P(dD, dOuter), P(0, dOuter)}
        For i As Integer = 0 To 3
            Dim p1() As Double = corners(i), p2() As Double = corners((i + 1) Mod 4)
            oPartDoc.CreateLine2(p1(0), p1(1), p1(2), p2(0), p2(1), p2(2))
        Next
        oFeature = oPartDoc.Extension.GetLastFeatureAdded()
        oPartDoc.InsertSketch2(True)
        If Not bVirtual Then
            oFeature = oPartDoc.FeatureManager.FeatureRevolveCut(2 * Math.PI, False, 0, 0, 0, True, True)
            If oFeature Is Nothing Then Return False
        End If
        Dim oStructure As New CCavityStructure With {.CavityID = If(bSeparateID, EnumAndConst.GetGUID(), oCavity.CavityID & "-OR"), .CavityType = "ORing", .Free1 = oCavity.CavityID,
                                                     .CavityIDMachining = strMachiningID, .ComponentID = strComponentID, .FaceLocation = oCavity.FaceLocation, .CavityName = strDashNumber,
                                                     .Free2 = CStr(dGrooveRadius), .Free3 = If(bCounterbore, "1", "0"), .Free4 = CStr(OringInnerDia), .Free5 = CStr(OringOuterDia), .Free6 = CStr(OringWidth)}
        oStructure.SetCircleDia(0, strDia)
        oStructure.SetCircleDepth(0, CStr(dDepth))
        oStructure.SetCircleAngle(0, CStr(dWidth))
        oStructure.CavityCenter = c.Clone()
        oStructure.CavityAxis = a.Clone()
        oFeature.Name = oCavity.swFeature.Name & "-ORing"
        Dim oDefinition As AttributeDef = oApp.DefineAttribute("MDToolsS / WCCavityAttributes6_1")
        EnumAndConst.CreateAttributeFromCavityStructNew(oStructure, oDefinition)
        Dim oAttribute As SolidWorks.Interop.sldworks.Attribute = oDefinition.CreateInstance5(oPartDoc, oFeature, "ORing" & oFeature.Name, 0, swInConfigurationOpts_e.swAllConfiguration)
        If Not EnumAndConst.AddAttributeFromCavityStruct(oStructure, Nothing, oAttribute, "", "", "", "", "", Nothing, False) Then Return False
        If bIsBuiltInOR Then CType(oAttribute.GetParameter("IsBuiltInOR"), Parameter)?.SetStringValue2("1", swInConfigurationOpts_e.swAllConfiguration, "")
        Return True
    End Function

End Class

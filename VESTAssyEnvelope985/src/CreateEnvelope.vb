Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports VESTReadCavityData985.Extensions.classes

''' <summary>
''' The envelope of a cavity: a sketch on the cavity's face (square to its axis), around its
''' centre, of the arcs and lines of its envelope data ("A;x1;y1;x2;y2;xc;yc" arcs from point 2 to
''' point 1 about the centre, "L;x1;y1;x2;y2" lines, offsets in the part's unit), turned by the
''' footprint angle and named "cavity feature name-Envelope", with the reference "ENVELOPESKETCHID-..." to the cavity's ID.
''' </summary>
Public Class CreateEnvelope

    Private ReadOnly oApp As SldWorks
    Private ReadOnly oPartDoc As ModelDoc2
    Private ReadOnly LengthUnit As swLengthUnit_e

    Public Sub New(ByVal swApp As SldWorks, ByVal oDoc As ModelDoc2, ByVal nLengthUnit As swLengthUnit_e)
        oApp = swApp
        oPartDoc = oDoc
        LengthUnit = nLengthUnit
    End Sub

    ''' <summary>Draws the envelope (replacing an earlier one when bReplace); False when there is no data, no cavity centre or axis.</summary>
    Public Function CreateEnvelope(ByVal oCavity As Feature, ByVal strEnvelopeData As String, ByVal bReplace As Boolean, ByVal bShow As Boolean) As Boolean
        If oCavity Is Nothing OrElse String.IsNullOrWhiteSpace(strEnvelopeData) Then Return False
        Dim oData As New CavityData(oApp, oCavity, oPartDoc, LengthUnit)
        Dim oCenter As MathPoint = Nothing, oAxis As MathVector = Nothing
        If Not oData.PrepareCavityForRead() OrElse Not oData.CavityCenterModelCord(oCenter) OrElse Not oData.CavityAxis(oAxis) Then Return False
        Dim strName As String = oCavity.Name & "-Envelope"
        Dim oOld As Feature = oPartDoc.FeatureByName(strName)
        If oOld IsNot Nothing Then
            If Not bReplace Then Return False
            oPartDoc.ClearSelection2(True)
            oOld.Select2(False, 0)
            oPartDoc.Extension.DeleteSelection2(0)
        End If
        Dim oUtility As New Utility
        Dim c() As Double = oCenter.ArrayData
        Dim dAngle As Double = Val(oData.FPEnvelopeAngle) * Math.PI / 180
        ' The face square to the axis: its x along the model X axis (Y for a cavity along X) laid on
        ' the face, its y = x cross axis (for a cavity along -Z, the model X and Y).
        oAxis = oAxis.Normalise()
        Dim oX As MathVector = CType(oApp.GetMathUtility(), MathUtility).CreateVector(If(Math.Abs(oAxis.ArrayData(0)) < 0.9, New Double() {1, 0, 0}, New Double() {0, 1, 0}))
        oX = CType(oX.Subtract(oAxis.Scale(oX.Dot(oAxis))), MathVector).Normalise()
        Dim u() As Double = oX.ArrayData, v() As Double = CType(oX.Cross(oAxis), MathVector).ArrayData
        Dim ToModel = Function(dX As String, dY As String) As Double()
                          Dim x As Double = oUtility.ChangeValueInInternalUnit(Val(dX), LengthUnit), y As Double = oUtility.ChangeValueInInternalUnit(Val(dY), LengthUnit)
                          Dim dU As Double = x * Math.Cos(dAngle) - y * Math.Sin(dAngle), dV As Double = x * Math.Sin(dAngle) + y * Math.Cos(dAngle)
                          Return {c(0) + u(0) * dU + v(0) * dV, c(1) + u(1) * dU + v(1) * dV, c(2) + u(2) * dU + v(2) * dV}
                      End Function
        oPartDoc.ClearSelection2(True)
        oPartDoc.InsertSketch2(True)
        Dim strParts() As String = strEnvelopeData.Split(";"c)
        For i As Integer = 0 To strParts.Length - 1
            If strParts(i) = "A" AndAlso i + 6 < strParts.Length Then
                Dim p1() As Double = ToModel(strParts(i + 1), strParts(i + 2)), p2() As Double = ToModel(strParts(i + 3), strParts(i + 4)), pc() As Double = ToModel(strParts(i + 5), strParts(i + 6))
                oPartDoc.CreateArc2(pc(0), pc(1), pc(2), p2(0), p2(1), p2(2), p1(0), p1(1), p1(2), -1)
            ElseIf strParts(i) = "L" AndAlso i + 4 < strParts.Length Then
                Dim p1() As Double = ToModel(strParts(i + 1), strParts(i + 2)), p2() As Double = ToModel(strParts(i + 3), strParts(i + 4))
                oPartDoc.CreateLine2(p1(0), p1(1), p1(2), p2(0), p2(1), p2(2))
            End If
        Next
        Dim oSketch As Feature = oPartDoc.Extension.GetLastFeatureAdded()
        oPartDoc.InsertSketch2(True)
        oSketch.Name = strName
        ' The reference by which the cavity commands (Show/Hide Envelope, EditCavity's GetEnvelopeSketch) find the cavity's envelope.
        Dim oDefinition As AttributeDef = oApp.DefineAttribute("VestMDTools")
        oDefinition.AddParameter("REFFEATUREID", swParamType_e.swParamTypeString, 0, 0)
        oDefinition.Register()
        oDefinition.CreateInstance5(oPartDoc, oSketch, "ENVELOPESKETCHID-" & strName, 1, swInConfigurationOpts_e.swThisConfiguration).GetParameter("REFFEATUREID").SetStringValue2(oData.CavityID, swInConfigurationOpts_e.swThisConfiguration, "")
        If Not bShow Then
            oSketch.Select2(False, 0)
            oPartDoc.BlankSketch()
            oPartDoc.ClearSelection2(True)
        End If
        Return True
    End Function

End Class

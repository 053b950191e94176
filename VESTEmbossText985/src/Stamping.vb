Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports VESTCavityStructure985
Imports VESTReadCavityData985
Imports VESTReadCavityData985.Extensions.classes

''' <summary>
''' An engraving (stamping) of a text: a sketch text at the point of the face, in the font set on
''' the object, cut into the face to the depth, with the cavity attribute (CavityType "Stamping",
''' Free1 the ID of the cavity it belongs to, CavityName the text).
''' </summary>
Public Class Stamping

    Private ReadOnly oApp As SldWorks
    Private ReadOnly oPartDoc As ModelDoc2
    Private ReadOnly LengthUnit As swLengthUnit_e

    Public StampingTextFontName As String = "Arial"
    ''' <summary>Text height in the part's unit.</summary>
    Public StampingTextSize As Double = 3
    Public txtFontBold As Boolean
    Public txtFontItalic As Boolean
    Public txtFontUnderLine As Boolean
    Public txtFontStrikeThru As Boolean
    Public TxtHAlignment As Integer = swTextJustification_e.swTextJustificationLeft
    Public TxtVAlignment As Integer = swTextAlignmentVertical_e.swTextAlignmentMiddle
    ''' <summary>Rotation of the text in degrees.</summary>
    Public TxtRotation As Double
    ''' <summary>Colour of the text (red + 256 green + 65536 blue).</summary>
    Public StampingTextColor As Integer

    Public Sub New(ByVal swApp As SldWorks, ByVal oDoc As ModelDoc2, ByVal oPart As Object, ByVal nLengthUnit As swLengthUnit_e)
        oApp = swApp
        oPartDoc = oDoc
        LengthUnit = nLengthUnit
    End Sub

    ''' <summary>Cuts the text into the face at the point (a MathPoint in model coordinates); the stamping feature, Nothing when it could not be made.</summary>
    Public Function CreateStampingText(ByVal oPoint As MathPoint, ByVal oFace As Object, ByVal strText As String, ByVal oOwner As Object, ByVal dRotation As Double, ByVal bFlip As Boolean,
                                       ByVal oPlane As Object, ByVal bOnSketchPlane As Boolean, ByVal oSketch As Object, ByVal dDepth As Double) As Feature
        If oPoint Is Nothing OrElse String.IsNullOrEmpty(strText) Then Return Nothing
        TxtRotation = dRotation
        oPartDoc.ClearSelection2(True)
        If oFace IsNot Nothing Then CType(oFace, Entity).Select2(False, 0)
        oPartDoc.InsertSketch2(True)
        Dim oSketch2 As Sketch = oPartDoc.GetActiveSketch2()
        Dim dLocal() As Double = CType(oPoint.MultiplyTransform(oSketch2.ModelToSketchTransform), MathPoint).ArrayData
        Dim oText As SketchText = oPartDoc.InsertSketchText(dLocal(0), dLocal(1), 0, strText, TxtHAlignment, 0, 0, 100, 0)
        Dim oFormat As TextFormat = oText.GetTextFormat()
        oFormat.TypeFaceName = StampingTextFontName
        oFormat.CharHeight = New Utility().ChangeValueInInternalUnit(StampingTextSize, LengthUnit)
        oFormat.Bold = txtFontBold
        oFormat.Italic = txtFontItalic
        oFormat.Underline = txtFontUnderLine
        oFormat.Strikeout = txtFontStrikeThru
        oText.Color = StampingTextColor
        Dim oCut As Feature = oPartDoc.FeatureManager.FeatureCut(True, False, bFlip, swEndConditions_e.swEndCondBlind, 0, Math.Max(dDepth, 0.00001), 0, False, False, False, False, 0, 0, False, False, False, False, False, True, True)
        If oCut Is Nothing Then Return Nothing
        Dim oStructure As New CCavityStructure With {.CavityID = EnumAndConst.GetGUID(), .CavityType = "Stamping", .CavityName = strText, .FPEnvelopeAngle = CStr(dRotation)}
        oStructure.CavityCenter = CType(oPoint.ArrayData, Double()).Clone()
        If TypeOf oOwner Is Feature Then
            Dim oCavity As New CavityData(oApp, oOwner, oPartDoc, LengthUnit)
            If oCavity.PrepareCavityForRead() Then oStructure.Free1 = oCavity.CavityID : oStructure.FaceLocation = oCavity.FaceLocation
        End If
        Dim oDefinition As AttributeDef = oApp.DefineAttribute("MDToolsS / WCCavityAttributes6_1")
        EnumAndConst.CreateAttributeFromCavityStructNew(oStructure, oDefinition)
        EnumAndConst.AddAttributeFromCavityStruct(oStructure, Nothing, oDefinition.CreateInstance5(oPartDoc, oCut, "Stamp" & oCut.Name, 0, swInConfigurationOpts_e.swAllConfiguration), strText, "", "", "", "", Nothing, False)
        oCut.Name = "Stamping-" & strText
        Return oCut
    End Function

    ''' <summary>As CreateStampingText; the further settings of the newer dialog keep their defaults.</summary>
    Public Function CreateStampingText_New(ByVal oPoint As MathPoint, ByVal oFace As Object, ByVal strText As String, ByVal oOwner As Object, ByVal dRotation As Double, ByVal bFlip As Boolean,
                                           ByVal oPlane As Object, ByVal bOnSketchPlane As Boolean, ByVal oSketch As Object, ByVal dDepth As Double, ByVal oOffset1 As Object, ByVal oOffset2 As Object,
                                           ByVal strFaceName As String, ByVal oRefEntity1 As Object, ByVal oRefEntity2 As Object, ByVal nOption As Integer, ByVal bMirror As Boolean) As Feature
        Return CreateStampingText(oPoint, oFace, strText, oOwner, dRotation, bFlip, oPlane, bOnSketchPlane, oSketch, dDepth)
    End Function

End Class

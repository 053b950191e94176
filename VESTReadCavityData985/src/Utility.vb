Imports SolidWorks.Interop.swconst

Namespace Extensions.classes

    ''' <summary>Unit conversions between the part's internal units (metre, radian) and the user's, and angle helpers.</summary>
    Public Class Utility

        ''' <summary>Per document, whether the add-in's document events are attached (1) or detached (0).</summary>
        Private Shared ReadOnly oSWEventsState As New Dictionary(Of Object, Integer)

        Public Sub AttachSWEvents(ByVal oDoc As Object, ByVal nState As Integer)
            If oDoc IsNot Nothing Then oSWEventsState(oDoc) = nState
        End Sub

        ''' <summary>A length in the given unit as metres.</summary>
        Public Function ChangeValueInInternalUnit(ByVal dValue As Double, ByVal nLengthUnit As swLengthUnit_e) As Double
            Select Case nLengthUnit
                Case swLengthUnit_e.swINCHES
                    Return dValue * 0.0254
                Case swLengthUnit_e.swCM
                    Return dValue / 100
                Case swLengthUnit_e.swMETER
                    Return dValue
                Case Else
                    Return dValue / 1000
            End Select
        End Function

        ''' <summary>An angle in the given unit as radians.</summary>
        Public Function ChangeValueInInternalUnitAngle(ByVal dValue As Double, ByVal nAngleUnit As swAngleUnit_e) As Double
            Return If(nAngleUnit = swAngleUnit_e.swDEGREES, dValue * Math.PI / 180, dValue)
        End Function

        ''' <summary>A length in metres in the given unit.</summary>
        Public Function GetValueFromInternalUnit(ByVal dValue As Double, ByVal nLengthUnit As swLengthUnit_e) As Double
            Return dValue / ChangeValueInInternalUnit(1, nLengthUnit)
        End Function

        ''' <summary>An angle in radians in the given unit.</summary>
        Public Function GetValueFromInternalUnitAngle(ByVal dValue As Double, ByVal nAngleUnit As swAngleUnit_e) As Double
            Return If(nAngleUnit = swAngleUnit_e.swDEGREES, dValue * 180 / Math.PI, dValue)
        End Function

        ''' <summary>A diameter written as a number, a fraction ("3/4") or a whole number and fraction ("1-1/2"); 0 when it is none.</summary>
        Public Function EvaluateCircleDia(ByVal strDia As String) As Double
            Dim dValue As Double
            If Double.TryParse(strDia, dValue) Then Return dValue
            Dim strParts() As String = strDia.Split("-"c)
            Dim strFraction() As String = strParts(strParts.Length - 1).Split("/"c)
            If strParts.Length > 2 OrElse strFraction.Length <> 2 Then Return 0
            Return If(strParts.Length = 2, Val(strParts(0)), 0) + Val(strFraction(0)) / Val(strFraction(1))
        End Function

        ''' <summary>The cosine, sine and arc cosine of angles in radians.</summary>
        Public Function CosAngle(ByVal dRadians As Double) As Double
            Return Math.Cos(dRadians)
        End Function

        Public Function SinAngle(ByVal dRadians As Double) As Double
            Return Math.Sin(dRadians)
        End Function

        ''' <summary>The angle (0 to pi) whose cosine is the value, kept within -1 to 1.</summary>
        Public Function ArcCos(ByVal dValue As Double) As Double
            Return Math.Acos(Math.Max(-1, Math.Min(1, dValue)))
        End Function

        ''' <summary>True when the value is zero within 1e-8.</summary>
        Public Function IsTendsToZero(ByVal dValue As Double) As Boolean
            Return Math.Abs(dValue) < 0.00000001
        End Function

        ''' <summary>A point of the math utility as a point of the cavity model.</summary>
        Public Function MathPointToUnitPoint(ByVal oPoint As SolidWorks.Interop.sldworks.MathPoint) As VelviNex.Cavity.CenterPoint
            Dim d() As Double = oPoint.ArrayData
            Return New VelviNex.Cavity.CenterPoint With {.X = d(0), .Y = d(1), .Z = d(2)}
        End Function

        Public Function ConvertToCurrentDecimalSeperator(ByVal strValue As String) As String
            Dim strSeparator As String = Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator
            Return strValue.Replace(".", strSeparator).Replace(",", strSeparator)
        End Function

    End Class

End Namespace

Imports System.Windows
Imports System.Windows.Media

''' <summary>
''' Shared helpers and shared drawing state used by every shape. The statics are common to all
''' callers, so values set by one drawing remain for the next.
''' </summary>
Public Class Utility

    ''' <summary>
    ''' Counter stamped into the Tag of each dimension value box, then incremented. Each box gets
    ''' the next number, across all dimension lines.
    ''' </summary>
    Public Shared dimensionValueID As Integer

    Public Shared focusToSetToID As Integer

    Public Shared BackgroundColor As Color

    Public Shared matrixStack As New Stack(Of Matrix)

    ''' <summary>
    ''' use for checking if a double number is equal to zero or less
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared tolerance As Double = 0.000001

    'Enumeration for the color components
    Public Enum ColorComponentEnum
        Red = 1
        Green = 2
        Blue = 3
    End Enum

    ''' <summary>
    ''' Shared list. Nothing here adds to it or clears it.
    ''' </summary>
    Public Shared dimensions As List(Of Dimension) = New List(Of Dimension)

    ''' <summary>
    ''' Gets the depth of shrunk shape to draw, this is used to draw
    ''' the shrunk shaped able to display values which are less than two
    ''' </summary>
    ''' <param name="step0Dia"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetShrunkDepthOfStep12Cylinder(ByVal step0Dia As String) As Double

        Dim maxValueOfShrunkStep0CylinderDepth As Double
        If units.ToLower = "inch" Then
            maxValueOfShrunkStep0CylinderDepth = 2.0
        Else
            maxValueOfShrunkStep0CylinderDepth = 50.8
        End If

        If Utility.Parse(step0Dia) > maxValueOfShrunkStep0CylinderDepth Then
            maxValueOfShrunkStep0CylinderDepth = Utility.Parse(step0Dia)
        End If

        Return maxValueOfShrunkStep0CylinderDepth

    End Function

    Public Shared Function DistanceBetween(ByVal firstPoint As Point, ByVal secondPoint As Point) As Double
        Return Math.Sqrt((firstPoint.X - secondPoint.X) ^ 2 + (firstPoint.Y - secondPoint.Y) ^ 2)
    End Function

    ''' <summary>
    ''' Provide color values and the required color component to get
    ''' </summary>
    ''' <param name="color"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetColorComponent(ByVal color As Long, ByVal component As Utility.ColorComponentEnum) As Byte
        ' Colours are packed with red in the low byte, green in the next byte and blue in the
        ' third, the same layout GetColor builds. For example, 197121 with Blue gives 197121 \
        ' 65536 = 3. For valid components, values at or above 16777216 have 16777216 taken off
        ' until they fit, which drops the higher bits.
        If component > 0 And component < 4 And color > -1 And color < 16777216 Then
            Return (color \ (256 ^ (CInt(component) - 1))) And 255
        Else
            Return Utility.GetColorComponent(color - 16777216, component)
        End If
    End Function


    ''' <summary>
    ''' Red goes in the low byte and blue in the third byte. For example, GetColor(1, 2, 3) =
    ''' 3*65536 + 2*256 + 1 = 197121.
    ''' </summary>
    Public Shared Function GetColor(ByVal red As Byte, ByVal green As Byte, ByVal blue As Byte) As Long
        Dim long1 As Long = CLng(blue) * 256 * 256
        Dim int1 As Integer = CInt(green) * 256
        Return long1 Or int1 Or CInt(red)
    End Function

    ''' <summary>
    ''' Compared case-insensitively. Any value other than "inch" is treated as metric.
    ''' </summary>
    Public Shared units As String = "inch"
    ''' <summary>
    ''' Parses a string of measurement to a double e.g. 3-1/4 . First it substitutes all
    ''' spaces with a dash i.e "-"; the next step for the string expressions is to break the string
    ''' into three parts(strings), first part is whole number, second part is numerator
    ''' and third part being denominator. Its then set up is as follows whole number
    ''' followed by a dash then numerator followed by a divide sign then the denominator.
    ''' For example 3-1/4
    ''' </summary>
    ''' <param name="value"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function Parse(ByVal value As String) As Double

        Dim parsedValue As Double

        Dim strTrimmedValue As String = Trim(value)

        Dim arrInputParts() As String

        If strTrimmedValue = "" Then

            parsedValue = 0

        ElseIf IsNumeric(strTrimmedValue) = True Then

            parsedValue = CDbl(strTrimmedValue)

        Else


            arrInputParts = Split(strTrimmedValue, "-")

            Dim strWholeNumber As String
            Dim strNumerator As String
            Dim strDenominator As String




            ' Exactly one dash. Input with two or more dashes goes to the plain-fraction branch
            ' below.
            If UBound(arrInputParts) = 1 Then

                ' the fraction is a mixed number
                If IsNumeric(arrInputParts(0)) = False And IsNumeric(arrInputParts(1)) = False Then

                    Throw New ArgumentException("Cannnot convert to double value")

                ElseIf IsNumeric(arrInputParts(0)) = True And IsNumeric(arrInputParts(1)) = False Then

                    strWholeNumber = Trim(arrInputParts(0))

                    arrInputParts = Split(arrInputParts(1), "/")
                    If UBound(arrInputParts) = 1 Then

                        If IsNumeric(arrInputParts(0)) = True And IsNumeric(arrInputParts(1)) = True Then

                            strNumerator = Trim(arrInputParts(0))
                            strDenominator = Trim(arrInputParts(1))

                            ' For example, "3-1/4": (3*4 + 1) / 4 = 3.25.
                            parsedValue = ((CDbl(strWholeNumber) * CDbl(strDenominator)) + CDbl(strNumerator)) / CDbl(strDenominator)
                        Else

                            parsedValue = 0

                        End If
                    Else

                        parsedValue = 0

                    End If

                ElseIf IsNumeric(arrInputParts(0)) = False And IsNumeric(arrInputParts(1)) = True Then

                    parsedValue = 0

                ElseIf IsNumeric(arrInputParts(0)) = True And IsNumeric(arrInputParts(1)) = True Then
                    ' not a fraction but a date
                    parsedValue = 0

                End If


            Else

                ' Reached with no dash or more than one dash. Anything other than exactly one "/"
                ' between two numeric parts gives 0.
                arrInputParts = Split(strTrimmedValue, "/")

                If UBound(arrInputParts) = 1 Then
                    If IsNumeric(arrInputParts(0)) = True And IsNumeric(arrInputParts(1)) = True Then

                        strNumerator = Trim(arrInputParts(0))
                        strDenominator = Trim(arrInputParts(1))

                        parsedValue = CDbl(strNumerator) / CDbl(strDenominator)
                    Else

                        parsedValue = 0

                    End If
                Else

                    parsedValue = 0

                End If

            End If

        End If

        Return parsedValue

    End Function

End Class

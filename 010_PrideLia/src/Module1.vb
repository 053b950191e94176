' Shared helpers for manifold blocks: EvaluateToDouble reads whole, fractional and mixed-number
' text into a Double, and DiameterAtDepth with NextStepIndex uses it on a Cavity's step diameters,
' depths and angles to find the bore diameter at a depth. ReadCustomDimension passes each
' semicolon-separated item through ReadDoubleValueFromXML, which parses with the separators in
' NumberGroupAndDecimalSeparator, or with XmlConvert when that is blank. GetTranslationValues maps
' an origin index to a corner offset, which GetReverseTranslationValues negates, and
' AddCopyRightInXML puts a comment before an XmlDocument's root.
Imports System.Globalization
Imports System.Xml
Module Module1
    Public StrErrorMessage As String
    ''' <summary>
    ''' Split on "|": index 0 is the group separator and index 1 the decimal separator.
    ''' </summary>
    Public NumberGroupAndDecimalSeparator As String = String.Empty
    Public Const VESTFIELDSEPERATORVEST As String = "VESTFIELDSEPERATORVEST"
    Public Const CUTTINGDEPTHSEPERATOR As String = "|CUTTINGDEPTH|"

    ''' <summary>
    ''' Blank or unreadable text gives 0; one hyphen marks a mixed number, so "3-1/2" gives
    ''' (3*2+1)/2 = 3.5, and a plain "3/4" gives 0.75.
    ''' </summary>
    Public Function EvaluateToDouble(ByVal vData As String) As Double


        ' ignore strings containing
        ' alphabets [A-Z, a-z]
        ' any special characters [ + - / etc. ]
        Dim str As String = Trim(vData)
        Dim strNumerator As String
        Dim strDeNuminator As String
        Dim strInteger As String

        If str = "" Then
            EvaluateToDouble = 0

        ElseIf IsNumeric(str) Then

            EvaluateToDouble = CDbl(str)

        Else

            ' Only exactly one hyphen takes the mixed-number branch; none or several fall to the
            ' fraction branch.
            Dim arr() As String = Split(str, "-")

            If UBound(arr) = 1 Then
                If (Not IsNumeric(arr(0))) And (Not IsNumeric(arr(1))) Then
                    ' both sides have alphabets, special characters
                    Exit Function
                ElseIf (IsNumeric(arr(0))) And (Not IsNumeric(arr(1))) Then
                    strInteger = Trim(arr(0))

                    arr = Split(arr(1), "/")
                    If UBound(arr) = 1 Then
                        If (IsNumeric(arr(0))) And (IsNumeric(arr(1))) Then
                            strNumerator = Trim(arr(0))
                            strDeNuminator = Trim(arr(1))

                            ' For "2-3/4": (2*4 + 3)/4 = 2.75.
                            EvaluateToDouble = ((CDbl(strInteger) * CDbl(strDeNuminator)) + CDbl(strNumerator)) / CDbl(strDeNuminator)
                        Else
                            '  str is of the form such as  "5-6/"
                            EvaluateToDouble = 0
                        End If

                    Else

                        EvaluateToDouble = 0

                    End If
                ElseIf (Not IsNumeric(arr(0))) And (IsNumeric(arr(1))) Then

                    EvaluateToDouble = 0

                ElseIf (IsNumeric(arr(0))) And (IsNumeric(arr(1))) Then
                    ' Two plain numbers such as "5-6" are not subtracted; they give 0.
                    EvaluateToDouble = 0
                End If


            Else

                ' "1/2/3" splits into three parts and so gives 0.
                arr = Split(str, "/")

                If UBound(arr) = 1 Then
                    If (IsNumeric(arr(0))) And (IsNumeric(arr(1))) Then
                        strNumerator = Trim(arr(0))
                        strDeNuminator = Trim(arr(1))

                        EvaluateToDouble = CDbl(strNumerator) / CDbl(strDeNuminator)
                    Else
                        EvaluateToDouble = 0
                    End If

                Else

                    EvaluateToDouble = 0

                End If

            End If

        End If

    End Function
    ''' <summary>
    ''' Blank items are dropped, so "1.5;;2" yields two items joined by one semicolon, and empty
    ''' input returns an empty string.
    ''' </summary>
    Public Function ReadCustomDimension(ByVal str As String) As String
        Dim StrVals() As String
        Dim I As Integer
        Dim strReturn As String = ""
        StrVals = str.Split(";")

        Dim intArraySize As Integer = 0
        For I = 0 To StrVals.Length - 1
            If (Not StrVals(I).Trim() = String.Empty) Then
                If strReturn = String.Empty Then
                    strReturn = ReadDoubleValueFromXML(StrVals(I))
                Else
                    strReturn = strReturn + ";" & ReadDoubleValueFromXML(StrVals(I))
                End If
            End If
        Next
        Return strReturn
    End Function
    ''' <summary>
    ''' Fractions and non-numeric text come back trimmed but unchanged; numeric text is parsed and
    ''' turned back into a string through the implicit Double-to-String conversion, or returned as
    ''' typed if parsing throws.
    ''' </summary>
    Public Function ReadDoubleValueFromXML(ByVal StringValue As String) As String
        StringValue = StringValue.Trim()
        If (StringValue = String.Empty) Then Return StringValue
        If StringValue.Contains("/") Then Return StringValue
        If (IsNumeric(StringValue)) Then
            Dim DoubleFromString As String = String.Empty
            If (Not (NumberGroupAndDecimalSeparator.Trim() = String.Empty)) Then
                Dim StrArray() As String
                ' With ".|,", "1.234,5" reads as 1234.5.
                StrArray = NumberGroupAndDecimalSeparator.Split("|")
                Dim provider As NumberFormatInfo
                provider = New NumberFormatInfo()
                provider.NumberDecimalSeparator = StrArray(1)
                provider.NumberGroupSeparator = StrArray(0)
                Try
                    DoubleFromString = Convert.ToDouble(StringValue, provider)
                    Return DoubleFromString
                Catch ex As Exception
                    Return StringValue
                End Try
            Else
                Try
                    ' XmlConvert ignores culture and takes "." as the decimal point, so "1,5"
                    ' throws and is returned as typed.
                    DoubleFromString = XmlConvert.ToDouble(StringValue)
                    Return DoubleFromString
                Catch ex As Exception
                    Return StringValue
                End Try
            End If
        Else
            Return StringValue
        End If
    End Function

    ''' <summary>
    ''' Walks steps 0 to 12, skipping steps whose diameter evaluates to 0, and returns either the
    ''' step's diameter or a value on the cone tapering toward the next non-zero step; if Depth lies
    ''' below every step the function returns 0 and leaves the ByRef outputs unchanged.
    ''' </summary>
    Public Function DiameterAtDepth(ByVal oCavity As Cavity, ByVal Depth As Double, Optional ByRef stepInd As Integer = 0, Optional ByRef ConeIntersects As Boolean = False) As Double

        Dim DiaAtStep As Double
        Dim DiaAtNextStep As Double
        Dim DepthAtStep As Double
        Dim ConeEndDepth As Double
        Dim i As Integer

        For i = 0 To 12 ' 0 to 12 as we have total 13 steps in 270 degree application
            If (EvaluateToDouble(oCavity.GetCircleDia(CShort(i)))) Then
                If (Not ((i = 0) Or (i = 12))) Then
                    ' Steps 1 to 11 add step 0's depth: step 0 at 10 and step 3 at 5 give 15.
                    DepthAtStep = EvaluateToDouble(oCavity.GetCircleDepth(0)) + EvaluateToDouble(oCavity.GetCircleDepth(CShort(i)))
                Else
                    DepthAtStep = EvaluateToDouble(oCavity.GetCircleDepth(CShort(i)))
                End If

                If (Depth <= DepthAtStep) Then
                    stepInd = i
                    ConeIntersects = False
                    Return EvaluateToDouble(oCavity.GetCircleDia(CShort(i)))
                End If

                ' An angle rounding to 90 is a flat shoulder, so no cone follows.
                If (Math.Round(EvaluateToDouble(oCavity.GetCircleAngle(CShort(i))), 1) = 90) Then
                    ConeEndDepth = DepthAtStep
                Else
                    Dim nextStepInd As Integer = NextStepIndex(oCavity, i)

                    If nextStepInd = -1 Then
                        DiaAtNextStep = 0
                    Else
                        DiaAtNextStep = EvaluateToDouble(oCavity.GetCircleDia(CShort(nextStepInd)))
                    End If

                    ' Cone height is the diameter drop over 2*tan(angle): diameters 10 and 6 at 45
                    ' degrees give 4/2 = 2.
                    ConeEndDepth = DepthAtStep + (EvaluateToDouble(oCavity.GetCircleDia(CShort(i))) - DiaAtNextStep) / (2 * Math.Tan((EvaluateToDouble(oCavity.GetCircleAngle(CShort(i))) * Math.PI) / 180))
                End If

                If (Depth <= ConeEndDepth) Then

                    ' Matching the cone end to three decimals counts as the next step.
                    If (Math.Round(Depth, 3) = Math.Round(ConeEndDepth, 3)) Then
                        stepInd = NextStepIndex(oCavity, i)
                        ConeIntersects = False
                        Return DiaAtNextStep
                    End If

                    stepInd = i
                    ConeIntersects = True
                    ' Linear taper: with a cone from 15 to 17, Depth 16 gives 6 + 4*0.5*(1/2)*2 =
                    ' 8.
                    Return DiaAtNextStep + ((EvaluateToDouble(oCavity.GetCircleDia(CShort(i))) - DiaAtNextStep) * 0.5 * (ConeEndDepth - Depth) / (ConeEndDepth - DepthAtStep)) * 2
                End If
            End If
        Next

    End Function
    ''' <summary>
    ''' Returns -1 when index is 12 or all later diameters are 0.
    ''' </summary>
    Private Function NextStepIndex(ByVal oCavity As Cavity, ByVal index As Integer) As Integer
        If index = 12 Then Return -1
        For i As Integer = index + 1 To 12
            If (EvaluateToDouble(oCavity.GetCircleDia(CShort(i)))) Then
                Return i
            End If
        Next
        Return -1
    End Function


    ''' <summary>
    ''' X is 0 or -oLength, Y is 0 or oHeight, Z is 0 or oWidth; index 8 with 100, 50, 30 gives
    ''' (-100, 30, 50), and unknown indices give zero.
    ''' </summary>
    Public Sub GetTranslationValues(ByVal oLength As Double, ByVal oWidth As Double, ByVal oHeight As Double, ByVal BlockOriginIndex As Integer, ByRef oTranslationPt As Cavity.CavityUnitVector)
        Select Case BlockOriginIndex
            Case 1
                oTranslationPt.X = 0
                oTranslationPt.Y = 0
                oTranslationPt.Z = 0
                Exit Select
            Case 2
                oTranslationPt.X = -oLength
                oTranslationPt.Y = 0
                oTranslationPt.Z = 0
                Exit Select
            Case 3
                oTranslationPt.X = -oLength
                oTranslationPt.Y = oHeight
                oTranslationPt.Z = 0
                Exit Select
            Case 4
                oTranslationPt.X = 0
                oTranslationPt.Y = oHeight
                oTranslationPt.Z = 0
                Exit Select
            Case 5
                oTranslationPt.X = 0
                oTranslationPt.Y = oHeight
                oTranslationPt.Z = oWidth
                Exit Select
            Case 6
                oTranslationPt.X = 0
                oTranslationPt.Y = 0
                oTranslationPt.Z = oWidth
                Exit Select
            Case 7
                oTranslationPt.X = -oLength
                oTranslationPt.Y = 0
                oTranslationPt.Z = oWidth
                Exit Select
            Case 8
                oTranslationPt.X = -oLength
                oTranslationPt.Y = oHeight
                oTranslationPt.Z = oWidth
                Exit Select
            Case Else
                oTranslationPt.X = 0
                oTranslationPt.Y = 0
                oTranslationPt.Z = 0
                Exit Select
        End Select
    End Sub

    ''' <summary>
    ''' Index 2 with length 100 gives (100, 0, 0).
    ''' </summary>
    Public Sub GetReverseTranslationValues(ByVal oLength As Double, ByVal oWidth As Double, ByVal oHeight As Double, ByVal BlockOriginIndex As Integer, ByRef oTranslationPt As Cavity.CavityUnitVector)
        GetTranslationValues(oLength, oWidth, oHeight, BlockOriginIndex, oTranslationPt)
        oTranslationPt.X = -oTranslationPt.X
        oTranslationPt.Y = -oTranslationPt.Y
        oTranslationPt.Z = -oTranslationPt.Z
    End Sub
    ''' <summary>
    ''' The year range ends at today's year, and any exception is swallowed.
    ''' </summary>
    Public Sub AddCopyRightInXML(ByRef xmlDoc As XmlDocument)
        Try
            Dim xmlComment As XmlComment
            Dim xmlElement As XmlElement

            Dim Currentyear As String = DateTime.Today.Year.ToString()
            Dim CopyRightStringPart As String = "Copyright © Example Hydraulics Corp.  2004 – " & Currentyear & "."
            Dim CopyrightString = CopyRightStringPart _
              & vbCrLf & "This Manifold Block XML (mbxml) data structure is developed and owned by Example Hydraulics Corp."

            xmlComment = xmlDoc.CreateComment(CopyrightString)

            ' Insert the Comment before the root Element
            xmlElement = xmlDoc.DocumentElement
            xmlDoc.InsertBefore(xmlComment, xmlElement)
            xmlElement = Nothing
            xmlComment = Nothing
        Catch ex As Exception
            ' Ignore any error as this line does not have any impact to XML data
        End Try
    End Sub
End Module

' Collects shared manifold-data helpers. These are cutout and chamfer enumerations, a COM-exposed
' net record, a revision record that round-trips through XML text, and a module of parsing and
' geometry routines. Numeric text from cavity data or XML passes through EvaluateToDouble, which
' handles fractions and mixed numbers, or through ReadDoubleValueFromXML, which normalises text
' using configurable separators. DiameterAtDepth combines EvaluateToDouble with NextStepIndex to
' walk a cavity's thirteen circle steps. ReadDoubleValueFromXML reads the module-level
' NumberGroupAndDecimalSeparator, so that value must be set before parsing when a non-invariant
' number format is expected.
Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Xml
Imports System.Xml.Serialization
Imports PrideLia

Partial Public Class Manifold
    ''' <summary>
    ''' Each member's number is set explicitly, so reordering or adding members does not change the
    ''' stored numeric values.
    ''' </summary>
    Public Enum vmCutoutType
        Rectangular = 0
        Chamfer = 1
    End Enum
    Public Enum vmChamferType
        EqualDistance = 0
        AngleDistance = 1
        DistanceDistance = 2
    End Enum
End Class
''' <summary>
''' ComClass exposes Net to COM using the three GUID constants below as its class, interface and
''' events identifiers, so changing any of them alters the COM identity clients bind to.
''' </summary>
<ComClass(Net.ClassId, Net.InterfaceId, Net.EventsId)>
Public Class Net
#Region "COM GUIDs"
    Public Const ClassId As String = "488e8949-c482-4098-921c-bd9f82b766be"
    Public Const InterfaceId As String = "f11e1762-12df-4b52-9cb1-e758d3eade5a"
    Public Const EventsId As String = "c1aab248-ba7e-4ae3-90a2-3827a8034f17"
#End Region

    Dim mvarNetName As String 'local copy

    Dim mvarApplication As String 'local copy

    Dim mvarComments As String 'local copy
    Dim mvarConnectionPriority As String 'local copy
    Dim mvarFlow As Double  'local copy
    Dim mvarNetColor As Integer 'local copy
    Dim mvarPressure As String 'local copy
    Dim mvarText As String 'local copy
    Dim mvarKeyValue As String

    Public Sub New()
        MyBase.New()
    End Sub

    'local copy
    Public Structure NetTreeNode
        Dim Text As String
        Dim KeyValue As String
        Dim ParentKey As String
    End Structure

    ''' <summary>
    ''' Each property below is a plain pass-through to its mvar field, with no validation or change
    ''' notification.
    ''' </summary>
    Property Flow() As Double
        Get
            Flow = mvarFlow
        End Get
        Set(ByVal Value As Double)
            mvarFlow = Value
        End Set
    End Property
    'local copy
    Property Pressure() As String
        Get
            Pressure = mvarPressure
        End Get
        Set(ByVal Value As String)
            mvarPressure = Value
        End Set
    End Property
    'local copy
    Property Comments() As String
        Get
            Comments = mvarComments
        End Get
        Set(ByVal Value As String)
            mvarComments = Value
        End Set
    End Property
    'local copy
    Property Netcolor() As Integer
        Get
            Netcolor = mvarNetColor
        End Get
        Set(ByVal Value As Integer)
            mvarNetColor = Value
        End Set
    End Property
    'local copy
    Property ConnectionPriority() As String
        Get
            ConnectionPriority = mvarConnectionPriority
        End Get
        Set(ByVal Value As String)
            mvarConnectionPriority = Value
        End Set
    End Property
    'local copy
    Property Application() As String
        Get
            Application = mvarApplication
        End Get
        Set(ByVal Value As String)
            mvarApplication = Value
        End Set
    End Property

    'local copy
    Property NetName() As String
        Get
            NetName = mvarNetName
        End Get
        Set(ByVal Value As String)
            mvarNetName = Value
        End Set
    End Property
End Class
''' <summary>
''' Public fields let XmlSerializer write every value. Each kind of field comes in numbered slots 1
''' to 3.
''' </summary>
<Serializable()>
Public Class RevisionDetails
    Public AdditionalInfo1 As String 'TFS FIX - 426 : Change the declaration from System.String() to String
    Public AdditionalInfo2 As String
    Public AdditionalInfo3 As String
    Public Number1 As String
    Public Number2 As String
    Public Number3 As String
    Public Description1 As String
    Public Description2 As String
    Public Description3 As String
    Public Date1 As String
    Public Date2 As String
    Public Date3 As String
    Public DrawnBy1 As String
    Public DrawnBy2 As String
    Public DrawnBy3 As String
    Public CheckedBy1 As String
    Public CheckedBy2 As String
    Public CheckedBy3 As String
    Public ApprovedBy1 As String
    Public ApprovedBy2 As String
    Public ApprovedBy3 As String
    Public CountryUnit1 As String
    Public CountryUnit2 As String
    Public CountryUnit3 As String
    Public ResponsibleDept1 As String
    Public ResponsibleDept2 As String
    Public ResponsibleDept3 As String

    ''' <summary>
    ''' Serializes the argument, not the instance it is called on, so any instance can act as the
    ''' serializer. Any exception is caught and yields an empty string.
    ''' </summary>
    Public Function SetSerializeStringofRevisionDetails(ByVal objRevisionDetails As RevisionDetails) As [String]
        Try
            Dim xmlserializer As New XmlSerializer(GetType(RevisionDetails))
            Dim writer As New StringWriter()
            xmlserializer.Serialize(writer, objRevisionDetails)
            Return writer.ToString()
        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' This is the inverse of SetSerializeStringofRevisionDetails. Malformed, empty or Nothing
    ''' input is caught and gives a fresh RevisionDetails whose fields are all Nothing instead of an
    ''' exception.
    ''' </summary>
    Public Function GetDesializeStringofRevisionDetails(ByVal Data As String) As RevisionDetails
        Try
            Dim xmlserializer As New XmlSerializer(GetType(RevisionDetails))
            Return DirectCast(xmlserializer.Deserialize(New StringReader(Data)), RevisionDetails)
        Catch ex As Exception
            Return New RevisionDetails()
        End Try
    End Function

End Class
Module Module1
    Public StrErrorMessage As String
    Public Const VESTFIELDSEPERATORVEST As String = "VESTFIELDSEPERATORVEST"
    Public Const CUTTINGDEPTHSEPERATOR As String = "|CUTTINGDEPTH|"
    ''' <summary>
    ''' Expected in the form "group|decimal", for example ".|," for a dot grouping and a comma
    ''' decimal. While it is blank, ReadDoubleValueFromXML parses with invariant XML rules.
    ''' </summary>
    Public NumberGroupAndDecimalSeparator As String = String.Empty

    ''' <summary>
    ''' Turns dimension text into a Double. Plain numbers, "a/b" fractions and "whole-num/den" mixed
    ''' numbers are accepted, and every other shape evaluates to 0.
    ''' </summary>
    Public Function EvaluateToDouble(ByVal vData As String) As Double
        Dim TmpData As String
        TmpData = Trim(vData)
        ' Blank or all-space input counts as 0.
        If TmpData = "" Then
            EvaluateToDouble = 0
            Exit Function
        End If
        ' Signed plain numbers such as "-5" are handled here, so the '-' split below only sees
        ' text that is not numeric as a whole.
        If IsNumeric(TmpData) Then
            EvaluateToDouble = CDbl(TmpData)
            Exit Function
        End If

        Dim vnumbits() As String
        vnumbits = Split(TmpData, "-")
        Dim vWholeNo, vNumerator, vDenominator As String
        ' With exactly one '-', only the "whole-fraction" shape produces a value. Other two-part
        ' shapes give 0, and when neither part is numeric the function keeps its default of 0.
        If UBound(vnumbits) = 1 Then
            If (Not IsNumeric(vnumbits(0)) And Not IsNumeric(vnumbits(1))) Then
            ElseIf IsNumeric(vnumbits(0)) And Not IsNumeric(vnumbits(1)) Then
                vWholeNo = Trim(vnumbits(0))
                vnumbits = Split(vnumbits(1), "/")
                If UBound(vnumbits) = 1 Then
                    If IsNumeric(vnumbits(0)) And IsNumeric(vnumbits(1)) Then
                        vNumerator = Trim(vnumbits(0))
                        vDenominator = Trim(vnumbits(1))
                        ' For "2-3/4" this gives (2*4+3)/4 = 2.75.
                        EvaluateToDouble = (CDbl(vWholeNo) * CDbl(vDenominator) + CDbl(vNumerator)) / CDbl(vDenominator)
                    Else
                        EvaluateToDouble = 0
                    End If
                Else
                    EvaluateToDouble = 0
                End If
            ElseIf Not IsNumeric(vnumbits(0)) And IsNumeric(vnumbits(1)) Then
                EvaluateToDouble = 0
            ElseIf IsNumeric(vnumbits(0)) And IsNumeric(vnumbits(1)) Then
                EvaluateToDouble = 0
            End If
        Else
            ' Text with no '-' or with more than one is tried as a simple fraction, so "3/8" gives
            ' 0.375. A zero denominator gives Infinity or NaN through floating-point division
            ' rather than an error.
            vnumbits = Split(TmpData, "/")
            If UBound(vnumbits) = 1 Then
                If IsNumeric(vnumbits(0)) And IsNumeric(vnumbits(1)) Then
                    vNumerator = Trim(vnumbits(0))
                    vDenominator = Trim(vnumbits(1))
                    EvaluateToDouble = CDbl(vNumerator) / CDbl(vDenominator)
                Else
                    EvaluateToDouble = 0
                End If
            Else
                EvaluateToDouble = 0
            End If
        End If
    End Function
    Public Function ReadCustomDimension(ByVal str As String) As String
        Dim k As Integer

        ReadCustomDimension = ""
        ' Splits on ';', normalises each non-blank entry and rejoins the results with ';'. Blank
        ' entries are dropped, so "1.5;;2" yields two values.
        Dim strArr As String() = str.Split(CChar(";"))
        For k = 0 To strArr.Length - 1
            If Not strArr(k).Trim = String.Empty Then
                If ReadCustomDimension = String.Empty Then
                    ReadCustomDimension = ReadDoubleValueFromXML(strArr(k))
                Else
                    ReadCustomDimension = ReadCustomDimension & ";" & ReadDoubleValueFromXML(strArr(k))
                End If
            End If
        Next

    End Function

    ''' <summary>
    ''' Returns text, not a Double. Blank input and text containing '/' pass through unchanged, so
    ''' fractions stay for EvaluateToDouble. Numeric text is parsed and then converted back to a
    ''' string implicitly under Option Strict Off using the current culture. A failed parse returns
    ''' the trimmed input.
    ''' </summary>
    Public Function ReadDoubleValueFromXML(ByVal StringValue As String) As String

        Dim dfinal As Double
        Dim firstTwoChars As String
        StringValue = StringValue.Trim

        If StringValue = String.Empty Then
            ReadDoubleValueFromXML = StringValue
        ElseIf StringValue.Contains("/") Then
            ReadDoubleValueFromXML = StringValue
        ElseIf IsNumeric(StringValue) Then
            firstTwoChars = String.Empty
            If Not NumberGroupAndDecimalSeparator.Trim() = String.Empty Then
                ' After the split on '|', index 0 is the group separator and index 1 is the
                ' decimal separator.
                Dim strArr As String() = NumberGroupAndDecimalSeparator.Split(CChar("|"))
                Dim mNumberFormat As New System.Globalization.NumberFormatInfo
                mNumberFormat.NumberDecimalSeparator = strArr(1)
                mNumberFormat.NumberGroupSeparator = strArr(0)
                Try
                    dfinal = Convert.ToDouble(StringValue, mNumberFormat)
                    ReadDoubleValueFromXML = dfinal
                Catch ex As Exception
                    ReadDoubleValueFromXML = StringValue
                End Try
            Else
                Try
                    ' XmlConvert uses the invariant form, with '.' as the decimal mark and no
                    ' group separators.
                    dfinal = XmlConvert.ToDouble(StringValue)
                    ReadDoubleValueFromXML = dfinal
                Catch ex As Exception
                    ReadDoubleValueFromXML = StringValue

                End Try
            End If

        Else

            ReadDoubleValueFromXML = StringValue

        End If

    End Function


    ''' <summary>
    ''' This Function returns the diameter of cavity at a given depth
    ''' </summary>
    ''' <param name="oCavity">  Cavity object whose diameter to be calculated</param>
    ''' <param name="Depth">  Depth to get diameter of</param>
    ''' <param name="stepInd">out parameter returns the step index at which Depth lies</param>
    ''' <param name="ConeIntersects">out parameter that returns Boolean, to tell if the cone intersects or not </param>
    ''' <returns>Double</returns>
    ''' <remarks>Returns the diameter of cavity at a given depth</remarks>   
    Function DiameterAtDepth(ByVal oCavity As Cavity, ByVal Depth As Double, Optional ByRef stepInd As Integer = 0,
                             Optional ByRef ConeIntersects As Boolean = False) As Double
        ' Walks the steps from top to bottom. A step whose bottom depth reaches Depth returns its
        ' own diameter. Otherwise the step's wall is either vertical or a cone narrowing toward
        ' the next step's diameter, and a Depth inside that cone is interpolated.
        Dim d As Double, CircleDepth As Double, LastIntersectDepth As Double, ReferencedDia As Double
        Dim ii As Integer
        ' Steps run from 0 to 12, and steps whose diameter evaluates to 0 are skipped.
        For ii = 0 To 12

            If EvaluateToDouble(oCavity.GetCircleDia(ii)) <> 0 Then
                ' Depths for steps 0 and 12 are absolute. Steps 1 to 11 store an offset that is
                ' added to the depth of step 0.
                If ii = 0 Or ii = 12 Then
                    CircleDepth = EvaluateToDouble(oCavity.GetCircleDepth(ii))
                Else
                    CircleDepth = EvaluateToDouble(oCavity.GetCircleDepth(0)) + EvaluateToDouble(oCavity.GetCircleDepth(ii))
                End If
                If Depth <= CircleDepth Then
                    stepInd = ii
                    ConeIntersects = False
                    d = EvaluateToDouble(oCavity.GetCircleDia(ii))
                    Exit For
                Else
                    ' An angle that rounds to 90 degrees is a flat floor, so the transition ends
                    ' at the step depth and the search moves on to later steps.
                    If Math.Round(EvaluateToDouble(oCavity.GetCircleAngle(ii)), 1) = 90 Then
                        LastIntersectDepth = CircleDepth
                    Else
                        ' The cone meets the next diameter at CircleDepth + (dia - nextDia) /
                        ' (2·tan(angle)). If there is no later step, it narrows to diameter 0. For
                        ' example, dia 10, next 6, angle 45 and CircleDepth 5 give 5 + 4/2 = 7.
                        Dim nextInd As Integer = NextStepIndex(oCavity, ii)
                        If nextInd = -1 Then
                            ReferencedDia = 0
                        Else
                            ReferencedDia = EvaluateToDouble(oCavity.GetCircleDia(nextInd))
                        End If
                        LastIntersectDepth = CircleDepth +
                                             (EvaluateToDouble(oCavity.GetCircleDia(CShort(ii))) - ReferencedDia) /
                                             (2.0# * Math.Tan(EvaluateToDouble(oCavity.GetCircleAngle(CShort(ii))) * Math.PI / 180.0#))
                    End If
                    If Not (Depth > LastIntersectDepth) Then
                        ' A Depth equal to the cone end when both are rounded to 3 decimals counts
                        ' as the start of the next step. In that case stepInd can become -1 when
                        ' no next step exists.
                        If Math.Round(Depth, 3) = Math.Round(LastIntersectDepth, 3) Then
                            stepInd = NextStepIndex(oCavity, ii)
                            ConeIntersects = False
                            d = ReferencedDia
                        Else
                            stepInd = ii
                            ConeIntersects = True
                            ' This is linear interpolation between the step diameter at
                            ' CircleDepth and ReferencedDia at LastIntersectDepth. With the
                            ' numbers above, Depth 6 gives 6 + 4*0.5*(1/2)*2 = 8.
                            d = ReferencedDia +
                                (EvaluateToDouble(oCavity.GetCircleDia(CShort(ii))) - ReferencedDia) * 0.5# *
                                (LastIntersectDepth - Depth) / (LastIntersectDepth - CircleDepth) * 2.0#
                        End If
                        Exit For
                    End If
                End If
            End If
        Next ii
        ' If no step covers Depth, the result is 0, and stepInd and ConeIntersects keep the values
        ' passed in.
        DiameterAtDepth = d
    End Function

    ''' <summary>
    ''' Returns the first index after index whose diameter evaluates to non-zero, or -1 when index
    ''' is 12 or no later step has a diameter.
    ''' </summary>
    Private Function NextStepIndex(ByVal oCavity As Cavity, ByVal index As Integer) As Integer
        Dim ii As Integer
        Dim cirDia As String
        If index = 12 Then
            NextStepIndex = -1
        Else
            For ii = index + 1 To 12
                cirDia = oCavity.GetCircleDia(ii)
                If EvaluateToDouble(cirDia) <> 0 Then
                    NextStepIndex = ii
                    Exit Function
                End If
            Next
            NextStepIndex = -1
        End If
    End Function

    ''' <summary>
    ''' Maps origin corner index 1 to 8 to an offset built from -length on X, height on Y and width
    ''' on Z. Any other index gives zero. For example, index 3 with length 100 and height 40 yields
    ''' (-100, 40, 0).
    ''' </summary>
    Public Sub GetTranslationValues(ByVal oLength As Double, ByVal oWidth As Double, ByVal oHeight As Double, ByVal BlockOriginIndex As Integer, ByRef oTranslationPt As PrideLia.Cavity.CavityUnitVector)
        Select Case BlockOriginIndex
            Case 1
                oTranslationPt.X = 0
                oTranslationPt.Y = 0
                oTranslationPt.Z = 0
            Case 2
                oTranslationPt.X = -oLength
                oTranslationPt.Y = 0
                oTranslationPt.Z = 0
            Case 3
                oTranslationPt.X = -oLength
                oTranslationPt.Y = oHeight
                oTranslationPt.Z = 0
            Case 4
                oTranslationPt.X = 0
                oTranslationPt.Y = oHeight
                oTranslationPt.Z = 0
            Case 5
                oTranslationPt.X = 0
                oTranslationPt.Y = oHeight
                oTranslationPt.Z = oWidth
            Case 6
                oTranslationPt.X = 0
                oTranslationPt.Y = 0
                oTranslationPt.Z = oWidth
            Case 7
                oTranslationPt.X = -oLength
                oTranslationPt.Y = 0
                oTranslationPt.Z = oWidth
            Case 8
                oTranslationPt.X = -oLength
                oTranslationPt.Y = oHeight
                oTranslationPt.Z = oWidth
            Case Else
                oTranslationPt.X = 0
                oTranslationPt.Y = 0
                oTranslationPt.Z = 0
        End Select
    End Sub
    ''' <summary>
    ''' Negates the forward offset, so index 3 with the same sizes yields (100, -40, 0).
    ''' </summary>
    Public Sub GetReverseTranslationValues(ByVal oLength As Double, ByVal oWidth As Double, ByVal oHeight As Double, ByVal BlockOriginIndex As Integer, ByRef oTranslationPt As PrideLia.Cavity.CavityUnitVector)
        GetTranslationValues(oLength, oWidth, oHeight, BlockOriginIndex, oTranslationPt)
        oTranslationPt.X = -oTranslationPt.X
        oTranslationPt.Y = -oTranslationPt.Y
        oTranslationPt.Z = -oTranslationPt.Z
    End Sub



    ''' <summary>
    ''' Inserts a comment carrying the current year ahead of the root element. Any exception is
    ''' swallowed, so the document may be left without the comment.
    ''' </summary>
    Public Sub AddCopyRightInXML(ByRef xmlDoc As Xml.XmlDocument)
        Try
            Dim objXComment As Xml.XmlComment
            Dim objXElement As Xml.XmlElement
            Dim yr As String = Date.Today.Year.ToString()
            Dim cpRight As String = "Copyright © Fabrikam Corp.  2004 – " & yr & "." & vbCrLf & "This Manifold Block XML (mbxml) data structure is developed and owned by Fabrikam Corp."
            objXComment = xmlDoc.CreateComment(cpRight)
            objXElement = xmlDoc.DocumentElement
            xmlDoc.InsertBefore(objXComment, objXElement)
            objXElement = Nothing
            objXComment = Nothing
        Catch ex As Exception
        End Try

    End Sub

End Module

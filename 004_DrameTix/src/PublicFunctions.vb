Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports VestLocalization
Module PublicFunctions
    ''' <summary>
    ''' Shared status object for every status routine below. CloseStatusDialogs sets it to Nothing,
    ''' and then creates it again.
    ''' </summary>
    Public mStatus As New HyDrawCAD_CommonFunction.CCommand
    Private oResManager As New ResManager
    Public msgboxCaption As String = oResManager.GetString("ExportToMdtools")
    Public FPEnvelope As String = oResManager.GetString("FpEnvelope")
    Public ComponentEnvelope As String = "ComponentEnvelope"
    ''' <summary>
    ''' Holds the last status text shown, so UnHideStatusDialogs can show it again after
    ''' HideStatusDialogs.
    ''' </summary>
    Dim mvarStatus As String = oResManager.GetString("ConnectingToQuickmanifolds")
    ''' <summary>
    ''' Credentials cached by the envelope and spot-face readers. The manufacturer and model-family
    ''' routines fall back to them.
    ''' </summary>
    Dim oUserName As String
    Dim oPwd As String
    ''' <summary>
    ''' Remembers the message before showing it, which keeps mvarStatus in step with what is on
    ''' screen.
    ''' </summary>
    Public Sub ShowStatudsDialog(ByVal Status As String, Optional ByVal StatusBoxTitle As String = "Submitting Circuit")
        mvarStatus = Status
        mStatus.ShowStatusMessage(mvarStatus)
    End Sub

    ''' <summary>
    ''' Hides the message and replaces the shared status object with a new one, so later status
    ''' routines still have an object to call.
    ''' </summary>
    Public Sub CloseStatusDialogs()

        mStatus.HideStausMessage()
        mStatus = Nothing
        mStatus = New HyDrawCAD_CommonFunction.CCommand
    End Sub
    Public Sub HideStatusDialogs()

        mStatus.HideStausMessage()

    End Sub
    Public Sub UnHideStatusDialogs()
        mStatus.ShowStatusMessage(mvarStatus)
    End Sub
    ''' <summary>
    ''' Escapes the five XML special characters. The &amp; must be replaced first: "a&lt;b" becomes
    ''' "a&amp;lt;b", while replacing &amp; last would turn that into "a&amp;amp;lt;b".
    ''' </summary>
    Public Function ReplaceSpecialCharatersInXmlString(s As String) As String
        s = s.Replace("&", "&amp;")
        s = s.Replace("<", "&lt;")
        s = s.Replace(">", "&gt;")
        s = s.Replace(Chr(34), "&quot;")
        s = s.Replace("'", "&apos;")
        Return s
    End Function
    Public Sub UpdateStatuss(ByVal status As String, Optional ByVal StatusTitleText As String = "Submitting Circuit")
        mvarStatus = status
        mStatus.ShowStatusMessage(mvarStatus)

    End Sub

    Public Sub UpdateStatusShowOKs(ByVal status As String)
        mvarStatus = status
        mStatus.ShowStatusMessage(mvarStatus)
    End Sub
    Public Function GetFootPrintCavitiesFromServer(ByVal userName As String, ByVal password As String, ByVal CavityNames() As String, ByRef SICVCavityNames As System.ComponentModel.BindingList(Of String)) As Boolean

        Return Nothing
    End Function

    Public Function GetOtlineDataFromServer(ByVal userName As String, ByVal password As String, ByVal ModelFamily As String, ByVal Manufacturer As String,
                                            ByRef OutlineCategory() As String, ByRef OutlineValue() As String, ByRef Description() As String) As Boolean

        Return Nothing
    End Function
    ''' <summary>
    ''' Reads a cavity outline from the local cavity library only when MDToolsMode is True, and
    ''' otherwise returns an empty string. Any failure to open or read the library shows one
    ''' localized message box and returns an empty string.
    ''' </summary>
    Public Function GetFootPrintEnvelopeFromServer(ByVal userName As String, ByVal password As String, ByVal CavityName As String, ByVal LengthUnit As String, Optional ByVal MDToolsMode As Boolean = False) As String

        Dim retString As String = String.Empty
        ' Caches the credentials for later calls to GetManufacturersFromServer and
        ' GetModelFamilyForManufacturerFromServer.
        oUserName = userName
        oPwd = password
        If Not MDToolsMode Then

        Else
            Dim DBLibrary As GarsaVan.CavityLibrary = Nothing
            Dim utility As New HyDrawCAD2024_Utility.CUtility
            Dim CavityLibraryFile As String = utility.MDToolLibraryPath
            utility = Nothing
            Try
                DBLibrary = New GarsaVan.CavityLibrary(CavityLibraryFile, LengthUnit)
                retString = DBLibrary.GetFootPrintEnvelope(CavityName)
                ' Rewrites numeric tokens in the current culture's number format and drops empty
                ' tokens. See ConvertEnvelopeDimensionFromEnglishToLocal.
                retString = ConvertEnvelopeDimensionFromEnglishToLocal(retString)

            Catch ex As System.IO.FileNotFoundException
                MsgBox(oResManager.GetString("MdtoolsCavityLibraryCouldNotBeOpenedPleaseCheckTheLibraryExistsAtSpecifiedLibraryPath"), , msgboxCaption)
                Return String.Empty
            Catch ex As Exception
                MsgBox(oResManager.GetString("MdtoolsCavityLibraryCouldNotBeOpenedPleaseCheckTheLibraryExistsAtSpecifiedLibraryPath"), , msgboxCaption)
                Return String.Empty
            Finally
                ' Runs even after the Return in a Catch, so the library connection is closed on
                ' every path once it has been opened.
                If DBLibrary IsNot Nothing Then
                    DBLibrary.CloseConn()
                    DBLibrary = Nothing
                End If
            End Try


        End If


        Return retString
    End Function

    ''' <summary>
    ''' Same flow as GetFootPrintEnvelopeFromServer, but it reads the cavity's GetStep0Dia value,
    ''' with LengthUnit defaulting to "Inch". The result is returned as the library gives it, with
    ''' no conversion to the local number format.
    ''' </summary>
    Public Function GetSpotFaceDiameterFromServer(ByVal userName As String, ByVal password As String, ByVal CavityName As String, Optional ByVal MDToolsMode As Boolean = False, Optional ByVal LengthUnit As String = "Inch") As String
        Dim retString As String = String.Empty
        oUserName = userName
        oPwd = password
        If Not MDToolsMode Then

        Else
            Dim DBLibrary As GarsaVan.CavityLibrary
            Dim utility As New HyDrawCAD2024_Utility.CUtility
            Dim CavityLibraryFile As String = utility.MDToolLibraryPath
            utility = Nothing
            Try
                DBLibrary = New GarsaVan.CavityLibrary(CavityLibraryFile, LengthUnit)
                retString = DBLibrary.GetStep0Dia(CavityName)

            Catch ex As System.IO.FileNotFoundException
                MsgBox(oResManager.GetString("MdtoolsCavityLibraryCouldNotBeOpenedPleaseCheckTheLibraryExistsAtSpecifiedLibraryPath"), , msgboxCaption)
                Return String.Empty
            Catch ex As Exception
                MsgBox(oResManager.GetString("MdtoolsCavityLibraryCouldNotBeOpenedPleaseCheckTheLibraryExistsAtSpecifiedLibraryPath"), , msgboxCaption)
                Return String.Empty
            Finally
                If DBLibrary IsNot Nothing Then
                    DBLibrary.CloseConn()
                    DBLibrary = Nothing
                End If
            End Try


        End If


        Return retString
    End Function
    ''' <summary>
    ''' Builds four line segments, each "L;x1;y1;x2;y2;", around an L by H rectangle with its
    ''' lower-left corner at (-xDist, -yDist). Example: L=4, H=2, xDist=1, yDist=0.5 gives the
    ''' corners (-1,-0.5), (3,-0.5), (3,1.5) and (-1,1.5). The string ends with a separator.
    ''' </summary>
    Public Function valEnvelopeDimForRectangle(ByVal L As String, ByVal H As String, ByVal xDist As String, ByVal yDist As String) As String
        Dim str As String = "L" + ";" + CStr(-1 * CDbl(xDist)) + ";" + CStr(-1 * CDbl(yDist)) + ";" + CStr(CDbl(L) - CDbl(xDist)) + ";" + CStr(-1 * CDbl(yDist)) + ";"
        str = str + "L" + ";" + CStr(CDbl(L) - CDbl(xDist)) + ";" + CStr(-1 * CDbl(yDist)) + ";" + CStr(CDbl(L) - CDbl(xDist)) + ";" + CStr(CDbl(H) - CDbl(yDist)) + ";"
        str = str + "L" + ";" + CStr(CDbl(L) - CDbl(xDist)) + ";" + CStr(CDbl(H) - CDbl(yDist)) + ";" + CStr(-1 * CDbl(xDist)) + ";" + CStr(CDbl(H) - CDbl(yDist)) + ";"
        str = str + "L" + ";" + CStr(-1 * CDbl(xDist)) + ";" + CStr(CDbl(H) - CDbl(yDist)) + ";" + CStr(-1 * CDbl(xDist)) + ";" + CStr(-1 * CDbl(yDist)) + ";"

        Return str
    End Function
    ''' <summary>
    ''' Builds a circle as four "A" records joined quarter by quarter. The radius is diameter/2
    ''' rounded to 3 places. Example: diameter 1 gives the first record "A;0;-0.5;0.5;0;0;0". The
    ''' last record has no trailing separator.
    ''' </summary>
    Public Function ValEnvelopeDimension(ByVal diameter As Double) As String
        Dim outstr As String

        Dim mR As Double = Math.Round(diameter / 2, 3)
        outstr = "A" + ";" + "0" + ";" + CStr(-1 * mR) + ";" + CStr(mR) + ";" + "0" + ";" + "0" + ";" + "0" + ";"
        outstr = outstr + "A" + ";" + CStr(mR) + ";" + "0" + ";" + "0" + ";" + CStr(mR) + ";" + "0" + ";" + "0" + ";"
        outstr = outstr + "A" + ";" + "0" + ";" + CStr(mR) + ";" + CStr(-1 * mR) + ";" + "0" + ";" + "0" + ";" + "0" + ";"
        outstr = outstr + "A" + ";" + CStr(-1 * mR) + ";" + "0" + ";" + "0" + ";" + CStr(-1 * mR) + ";" + "0" + ";" + "0"

        Return outstr
    End Function
    ''' <summary>
    ''' Multiplies every token that contains neither "A" nor "L" by 25.4 and rounds it to 2 places.
    ''' Example: "A;0;-0.5" becomes "A;0;-12.7". Every other token must parse as a number; an empty
    ''' token, such as the one after a trailing ";", makes CDbl throw.
    ''' </summary>
    Public Function ConvertEnvelopeToMetric(ByVal Envelope As String) As String
        Dim strData() As String
        strData = Envelope.Split(";")
        Dim newDimention As String = String.Empty
        For i = 0 To strData.Length - 1
            If ((strData(i).Contains("A") = False) And strData(i).Contains("L") = False) Then
                strData(i) = Math.Round(CDbl(strData(i)) * 25.4, 2)
            End If
            If i = 0 Then
                newDimention = newDimention + strData(i)
            Else
                newDimention = newDimention + ";" + strData(i)
            End If

        Next
        Return newDimention
    End Function
    ''' <summary>
    ''' Expects "L;H;X;Y" in inches. Example: "4;2;1;0.5" becomes "101.6;50.8;25.4;12.7", with CStr
    ''' writing each value in the current culture's format.
    ''' </summary>
    Public Function ConvertRectangularEnvelopeToMetric(ByVal Envelope As String) As String
        Dim strData() As String
        strData = Envelope.Split(";")
        Dim newL As Double = Math.Round(CDbl(strData(0)) * 25.4, 2)
        Dim newH As Double = Math.Round(CDbl(strData(1)) * 25.4, 2)
        Dim newX As Double = Math.Round(CDbl(strData(2)) * 25.4, 2)
        Dim newY As Double = Math.Round(CDbl(strData(3)) * 25.4, 2)

        Return CStr(newL) + ";" + CStr(newH) + ";" + CStr(newX) + ";" + CStr(newY)


    End Function
    ''' <summary>
    ''' Turns the four-number "L;H;X;Y" form into the full outline string. The Doubles are passed to
    ''' String parameters and are converted back to text on the way.
    ''' </summary>
    Public Function GetRectangularEnvelopeDetail(ByVal Envelope As String) As String
        Dim strData() As String
        strData = Envelope.Split(";")
        Dim L As Double = CDbl(strData(0))
        Dim H As Double = CDbl(strData(1))
        Dim X As Double = CDbl(strData(2))
        Dim Y As Double = CDbl(strData(3))
        Return valEnvelopeDimForRectangle(L, H, X, Y)
    End Function
    ''' <summary>
    ''' Reads a decimal, "a/b" or "w-a/b" string. Examples: "0.5" gives 0.5, "3/4" gives 0.75,
    ''' "1-1/2" gives 1.5. Blank input gives 0.
    ''' </summary>
    Public Function EvaluateToDouble(ByVal CDia As String) As Double

        Dim str As String = CDia.Trim
        If str = "" Then
            Return 0
        End If

        If str = "0" Then
            Return 0
        End If

        If (IsNumeric(str)) Then
            If (str.Contains(",")) Then
                ' A comma is treated as the decimal mark, and the text is parsed with "." as the mark.
                str = str.Replace(",", ".")
                Return Double.Parse(str, System.Globalization.CultureInfo.InvariantCulture)
            End If
            Return CDbl(str)
        ElseIf (Not IsNumeric(str)) Then
            Dim sA0 As String
            Dim sA1 As String
            Dim sA2 As String

            Dim sWords() As String = Split(str, "-")

            ' Exactly one hyphen means a whole part followed by a fraction. The fraction part must
            ' contain a "/", or sWords(1) is out of range.
            If UBound(sWords) = 1 Then
                sA0 = sWords(0)
                sWords = Split(sWords(1), "/")
                sA1 = sWords(0)
                sA2 = sWords(1)

                EvaluateToDouble = CDbl(sA0) + CDbl(sA1) / CDbl(sA2)
            Else
                ' With no hyphen, the text is read as a plain fraction. A non-numeric numerator
                ' such as "abc" gives 0, and a zero denominator gives infinity through Double
                ' division.
                sWords = Split(str, "/")
                sA1 = sWords(0)

                If Not IsNumeric(sA1) Then
                    Return 0
                End If

                sA2 = sWords(1)
                EvaluateToDouble = CDbl(sA1) / CDbl(sA2)
            End If 'Multiple words 1-2/3

        End If
        Return EvaluateToDouble
    End Function
    ''' <summary>
    ''' True only when both segment kinds appear. The test is case-sensitive.
    ''' </summary>
    Public Function IsFPEnvelopeDimension(ByVal dimension As String) As Boolean
        If dimension.Contains("A") And dimension.Contains("L") Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Classifies by the segment letters: both "A" and "L" is the footprint kind, "A" only is
    ''' circular, "L" only is rectangular, and neither returns an empty string.
    ''' </summary>
    Public Function GetTypeOfEnvelopeDimension(ByVal envelopDimension As String) As String
        If envelopDimension.Contains("A") And envelopDimension.Contains("L") Then
            Return oResManager.GetString("FpEnvelope")
        ElseIf envelopDimension.Contains("A") And Not envelopDimension.Contains("L") Then
            Return oResManager.GetString("Circular")
        ElseIf Not envelopDimension.Contains("A") And envelopDimension.Contains("L") Then
            Return oResManager.GetString("Rectangular")
        End If

        Return String.Empty
    End Function
    ''' <summary>
    ''' Recovers L, H, X and Y from a four-segment rectangle outline through the ByRef arguments,
    ''' which are left untouched unless the outline has exactly four "L" segments. Splitting on "L"
    ''' gives an empty leading piece plus four pieces of the form ";x1;y1;x2;y2;", so vals(1) to
    ''' vals(4) hold the coordinates.
    ''' </summary>
    Public Function GetRectangularDimension(ByRef l As String, ByRef h As String, ByRef x As String, ByRef y As String, ByVal EnvelopeData As String) As Boolean

        Dim EnvelopData() As String = EnvelopeData.ToUpper.Split("L")
        If EnvelopData.Length = 5 Then
            Dim xvals(7) As Double
            Dim yvals(7) As Double
            Dim vals() As String
            vals = EnvelopData(1).Split(";")
            xvals(0) = CDbl(vals(1))
            yvals(0) = CDbl(vals(2))
            xvals(1) = CDbl(vals(3))
            yvals(1) = CDbl(vals(4))

            vals = EnvelopData(2).Split(";")
            xvals(2) = CDbl(vals(1))
            yvals(2) = CDbl(vals(2))
            xvals(3) = CDbl(vals(3))
            yvals(3) = CDbl(vals(4))

            vals = EnvelopData(3).Split(";")

            xvals(4) = CDbl(vals(1))
            yvals(4) = CDbl(vals(2))
            xvals(5) = CDbl(vals(3))
            yvals(5) = CDbl(vals(4))

            vals = EnvelopData(4).Split(";")
            xvals(6) = CDbl(vals(1))
            yvals(6) = CDbl(vals(2))
            xvals(7) = CDbl(vals(3))
            yvals(7) = CDbl(vals(4))
            Dim minx As Double = xvals(0)
            Dim miny As Double = yvals(0)
            Dim maxx As Double = xvals(0)
            Dim maxy As Double = yvals(0)
            For i = 1 To 7
                If xvals(i) < minx Then minx = xvals(i)
                If xvals(i) > maxx Then maxx = xvals(i)
                If yvals(i) < miny Then miny = yvals(i)
                If yvals(i) > maxy Then maxy = yvals(i)
            Next
            ' X and Y are the minimum corner, not the offsets given to valEnvelopeDimForRectangle.
            ' With the earlier example, L=4 and H=2 come back, but X=-1 and Y=-0.5.
            l = CStr(maxx - minx)
            h = CStr(maxy - miny)
            x = CStr(minx)
            y = CStr(miny)
            Return True

        End If
    End Function
    ''' <summary>
    ''' Case-insensitive substring match on either phrase.
    ''' </summary>
    Public Function isSolenoidValve(ByVal ComponentType As String) As Boolean
        If ComponentType.ToLowerInvariant().Contains("Sol. Operated".ToLowerInvariant()) Then
            Return True
        ElseIf ComponentType.ToLowerInvariant.Contains("Proportional".ToLowerInvariant()) Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Splits on ";" and skips blank tokens, so "A;0;-0.5;" becomes three tokens with no trailing
    ''' separator. Each remaining token goes through ConvertToDoubleFromEnglishToLocal.
    ''' </summary>
    Public Function ConvertEnvelopeDimensionFromEnglishToLocal(ByVal str As String) As String
        Dim outstr As String = ""
        Dim strArray() As String
        strArray = str.Split(";")
        Dim index As Integer = 0
        For encounter = 0 To strArray.Length - 1
            If (Not (strArray(encounter).Trim = String.Empty)) Then
                If (outstr = String.Empty) Then
                    outstr = ConvertToDoubleFromEnglishToLocal(strArray(encounter))
                Else
                    outstr = outstr + ";" + ConvertToDoubleFromEnglishToLocal(strArray(encounter))
                End If
            End If
        Next
        Return outstr
    End Function
    ''' <summary>
    ''' Parses numeric text with "." as the decimal mark and "," as the group mark. Assigning the
    ''' Double to a String then writes it in the current culture, so "0.5" becomes "0,5" where the
    ''' comma is the decimal mark. Non-numeric text such as "A" is returned trimmed, and blank text
    ''' returns "0".
    ''' </summary>
    Public Function ConvertToDoubleFromEnglishToLocal(ByVal StringValue As String) As String
        StringValue = StringValue.Trim
        If StringValue = "" Then
            Return CStr(0)
        End If

        If (IsNumeric(StringValue)) Then
            Dim outstr As String = String.Empty
            Dim numInfo As New System.Globalization.NumberFormatInfo()
            numInfo.NumberDecimalSeparator = "."
            numInfo.NumberGroupSeparator = ","
            Try
                outstr = Convert.ToDouble(StringValue, numInfo)
                Return outstr
            Catch ex As Exception
                ' If parsing fails, the trimmed original text is kept.
                Return StringValue
            End Try

        Else
            Return StringValue
        End If
    End Function
    ''' <summary>
    ''' Creates a new handler for each call, passes True as its second argument and always reports
    ''' True.
    ''' </summary>
    Public Function ProcessServiceException(ByVal Ex As Exception) As Boolean
        Dim oHyDrawException As New HyDrawCAD_Exception.HyDrawException
        oHyDrawException.ProcessServiceException(Ex, True)
        oHyDrawException = Nothing
        Return True
    End Function
    Public Function ProcessServiceExceptioneFAST(ByVal Ex As Exception) As Boolean
        Dim oHyDrawException As New HyDrawCAD_Exception.HyDrawException
        oHyDrawException.ProcessServiceExceptioneFAST(Ex, True)
        oHyDrawException = Nothing
        Return True
    End Function
    ''' <summary>
    ''' Credentials are resolved in order: the arguments, then the values held by CUtility. If
    ''' either is still empty, the pair cached by the last envelope or spot-face read replaces both,
    ''' provided either cached value is non-empty.
    ''' </summary>
    Public Function GetManufacturersFromServer(ByVal userName As String, ByVal password As String, ByVal isFootPrint As Boolean, ByRef Manufacturer() As String) As Boolean
        If userName = String.Empty Or password = String.Empty Then
            Dim oUtility As New HyDrawCAD2024_Utility.CUtility
            userName = oUtility.QMUserName
            password = oUtility.QMPassword
            oUtility = Nothing
        End If
        If userName = String.Empty Or password = String.Empty Then
            If (oUserName <> String.Empty Or oPwd <> String.Empty) Then
                userName = oUserName
                password = oPwd
            End If
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Resolves credentials in the same order as GetManufacturersFromServer.
    ''' </summary>
    Public Function GetModelFamilyForManufacturerFromServer(ByVal userName As String, ByVal password As String, ByVal Manufacturer As String, ByVal isFootPrint As Boolean, ByRef ModelFamilyArr() As String) As Boolean
        If userName = String.Empty Or password = String.Empty Then
            Dim oUtility As New HyDrawCAD2024_Utility.CUtility
            userName = oUtility.QMUserName
            password = oUtility.QMPassword
            oUtility = Nothing
        End If

        If userName = String.Empty Or password = String.Empty Then
            If (oUserName <> String.Empty Or oPwd <> String.Empty) Then
                userName = oUserName
                password = oPwd
            End If
        End If
        Return Nothing
    End Function

End Module

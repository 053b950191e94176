Module Common_Data

    Friend Const DBProvider As String = "Provider=Microsoft.ACE.OLEDB.16.0;OLE DB Services = -4;"
    Friend Const DBMessageHeader As String = "VEST Database Utility"
    ''' <summary>
    ''' This can change at run time. Once the EnvelopeLibrary constructor switches it to ".mdb",
    ''' every later use in the process sees ".mdb".
    ''' </summary>
    Friend DBExtension As String = ".accdb"
    ''' <summary>
    ''' This flag selects the connection string form, the ALTER TABLE syntax and the boolean
    ''' encoding.
    ''' </summary>
    Friend UseSqlConnection As Boolean = False

    ''' <summary>
    ''' Reads diameter text as a number. Blank text gives 0 and plain numbers are parsed. "1-1/2"
    ''' gives 1.5 and "3/4" gives 0.75. Any other shape returns 0 instead of throwing.
    ''' </summary>
    Public Function evaluateCircleDia(ByVal val_Renamed As Object) As Double


        'We need to evaluate the circle dia and assign it to the variable myCircle1Dia
        Dim outputval As Double
        Dim locval As String

        locval = LTrim(val_Renamed)

        ' Check to see if the cell is a Blank cell

        If locval = "" Then
            ' Cell is a Blank cell
            outputval = 0
            Return outputval
        End If

        If IsNumeric(locval) Then
            outputval = Double.Parse(locval.ToString)
            Return outputval
        End If

        Dim tmp_strArray() As String
        Dim stringlocval As String
        Dim stringtmpval As String


        ' Only text with exactly one hyphen is read as a mixed fraction. Text with no hyphen or
        ' several hyphens falls through to the plain fraction branch. A leading minus such as
        ' "-1/2" splits into an empty whole part and returns 0.
        tmp_strArray = Split(locval, "-")
        ' Branches that assign nothing return the default 0. Two plain numbers such as "1-2" also
        ' give 0, so a dash range is never read as a value.
        If UBound(tmp_strArray) = 1 Then
            'Value is like 1-1/2 or Char1- Char2, return 0 ; Both Char1 and Char2 should be numbers
            If Not IsNumeric(tmp_strArray(0)) And Not IsNumeric(tmp_strArray(1)) Then
                'Both the Values 1-1/2  as two fractions or Char1- Char2 do not have numbers
                'Set the circle dia as 0
            ElseIf IsNumeric(tmp_strArray(0)) And Not IsNumeric(tmp_strArray(1)) Then
                'Value may have numeric digits separated by / in the Characters
                stringlocval = Trim(tmp_strArray(0))
                'Value may be like 1/1/2
                tmp_strArray = Split(tmp_strArray(1), "/")
                If UBound(tmp_strArray) = 1 Then
                    If Not IsNumeric(tmp_strArray(0)) And Not IsNumeric(tmp_strArray(1)) Then
                        'Both the Values 1-1/2  as two fractions or Char1- Char2 do not have numbers
                        'Set the circle dia as 0
                        outputval = 0
                    ElseIf IsNumeric(tmp_strArray(0)) And Not IsNumeric(tmp_strArray(1)) Then
                        'Both the values 1-1/2 as two fractions or Char1- Char2 do not have numbers
                        'Set the circle dia as 0
                        outputval = 0

                    ElseIf Not IsNumeric(tmp_strArray(0)) And IsNumeric(tmp_strArray(1)) Then
                        'One of the values 1-1/2 as two fractions or Char1- Char2 does not have numbers
                        'Set the circle dia as 0
                        outputval = 0

                    ElseIf IsNumeric(tmp_strArray(0)) And IsNumeric(tmp_strArray(1)) Then
                        'Both the values 1-1/2 as two fractions or Char1- Char2 have numbers
                        'Compute the mixed fraction value from the whole number, numerator and denominator
                        stringtmpval = Trim(tmp_strArray(0))
                        Dim stringdenval As String = Trim(tmp_strArray(1))
                        ' For "2-3/4" this is (2*4 + 3)/4 = 2.75.
                        outputval = (CDbl(stringlocval) * CDbl(stringdenval) + CDbl(stringtmpval)) / CDbl(stringdenval)
                    End If
                Else
                    'Value like 1-1/a/2 or 1-a/b/2 or an invalid string
                    outputval = 0
                End If

            ElseIf Not IsNumeric(tmp_strArray(0)) And IsNumeric(tmp_strArray(1)) Then
                'One of the values 1-1/2 as two fractions or Char1- Char2 does not have numbers
                'Set the circle dia as 0
                outputval = 0

            ElseIf IsNumeric(tmp_strArray(0)) And IsNumeric(tmp_strArray(1)) Then
                'Both the values 1-1/2 as two fractions or Char1- Char2 have numbers
                'Set the circle dia as 0
                outputval = 0

            End If

        Else
            ' More than one slash, as in "1/2/3", returns 0.
            tmp_strArray = Split(locval, "/")
            If UBound(tmp_strArray) = 1 Then
                'Both the Values 1-1/2 as two fractions or  Char1- Char2 do not have numbers
                If Not IsNumeric(tmp_strArray(0)) And Not IsNumeric(tmp_strArray(1)) Then
                    'Both the Values 1-1/2  as two fractions or Char1- Char2 do not have numbers
                    'Set the circle dia as 0
                    outputval = 0
                ElseIf IsNumeric(tmp_strArray(0)) And Not IsNumeric(tmp_strArray(1)) Then
                    'Both the Values 1-1/2  as two fractions or Char1- Char2 do not have numbers
                    'Set the circle dia as 0
                    outputval = 0

                ElseIf Not IsNumeric(tmp_strArray(0)) And IsNumeric(tmp_strArray(1)) Then
                    'One of the values 1-1/2 as two fractions or Char1- Char2 does not have numbers
                    'Set the circle dia as 0
                    outputval = 0

                ElseIf IsNumeric(tmp_strArray(0)) And IsNumeric(tmp_strArray(1)) Then
                    'Both the values 1-1/2 as two fractions or Char1- Char2 have numbers
                    'Compute the Fraction value
                    stringlocval = Trim(tmp_strArray(0))
                    stringtmpval = Trim(tmp_strArray(1))
                    ' This is Double division, so a zero denominator gives Infinity, or NaN for
                    ' "0/0", rather than an exception.
                    outputval = CDbl(stringlocval) / CDbl(stringtmpval)
                End If
            Else
                outputval = 0
            End If
        End If


        Return outputval

    End Function

    ''' <summary>
    ''' Doubles each single quote and wraps the text in quotes, so O'Ring becomes 'O''Ring'. The
    ''' caller's variable is not changed even though it is passed ByRef.
    ''' </summary>
    Public Function addquotes(ByRef inputStr As String) As String

        Dim myOutput_Str As String

        myOutput_Str = Replace(inputStr, "'", "''")
        myOutput_Str = "'" & myOutput_Str & "'"
        addquotes = myOutput_Str

    End Function

    Public Function GetBooleanIntegerValue(boolValue As Boolean) As Integer
        ''RETURN VALUES
        ''FALSE --> 0
        ''TRUE --> -1 FOR ACCESS DB
        ''FOR SQL DB RETURN 1
        If boolValue = False Then
            Return 0
        Else
            ' The value depends on UseSqlConnection at the moment of the call, not when the
            ' connection was made.
            If UseSqlConnection = True Then Return 1 Else Return -1
        End If
    End Function
    Public Function ConvertToCurrentDecimalSeperator(ByVal InputStr As String) As String
        'The Problem is with the CDbl Function. It considers both . and , as decimals. If this conversion is made in the UI
        'there is no problem as in the UI, it is based on culture of the system. But when the data from DB is retrieved using 
        'DataTables, all the Numeric columns are converted to String. But if they are of type Numeric then during insertion of 
        'this value into DB, they throw exception.
        If InputStr IsNot Nothing Then
            ' Text is rewritten only when exactly one of '.' and ',' is present. Text with both,
            ' such as "1,234.5", or with neither is returned unchanged. Every occurrence is
            ' replaced. With a "," culture, "2.5" becomes "2,5".
            If (InputStr.Contains(".") Xor InputStr.Contains(",")) Then

                If InputStr.Contains(".") = True Then
                    If System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator <> "." Then
                        InputStr = InputStr.Replace(".", System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator)
                    End If
                End If

                If InputStr.Contains(",") = True Then
                    If System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator <> "," Then
                        InputStr = InputStr.Replace(",", System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator)
                    End If
                End If

                Return InputStr
            Else
                Return InputStr
            End If
        Else
            ' Nothing becomes an empty string, so callers never receive Nothing.
            Return String.Empty
        End If
    End Function
End Module

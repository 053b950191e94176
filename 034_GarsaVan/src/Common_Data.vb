''' <summary>
''' Shared settings and helpers for the namespace: the ACE provider string, the UseSqlConnection
''' switch that picks SQL and boolean dialects, and small value conversions.
''' </summary>
Module Common_Data

    'constants added for Oracle implementation
    Friend Const DBProvider As String = "Provider=Microsoft.ACE.OLEDB.12.0;OLE DB Services = -4;"
    Friend DBExtension As String = ".accdb"
    Friend Const DBMessageHeader As String = "VEST Database Utility"
    ''' <summary>
    ''' When True, GetBooleanIntegerValue returns 1 for True and AddNewColumnIfNotExist uses its NOT
    ''' NULL column form; when False, the ACE-style values apply.
    ''' </summary>
    Friend UseSqlConnection As Boolean = False

    ''' <summary>
    ''' Converts diameter text to a Double. Blank text gives 0 and a plain number is parsed
    ''' directly. A mixed fraction such as "1-1/2" gives (1*2+1)/2 = 1.5, and a simple fraction such
    ''' as "3/4" gives 0.75. Every other shape returns 0, including "1-2" and text with more than
    ''' one hyphen or slash.
    ''' </summary>
    Public Function evaluateCircleDia(ByVal val_Renamed As Object) As Double

        Dim strDesc As String = Microsoft.VisualBasic.LTrim(CStr(val_Renamed))
        If strDesc = "" Then
            evaluateCircleDia = 0
        ElseIf IsNumeric(strDesc) = True Then
            evaluateCircleDia = Double.Parse(strDesc.ToString)
        Else
            Dim StrArr() As String
            StrArr = Microsoft.VisualBasic.Split(strDesc, "-")
            ' Exactly one hyphen means a whole part followed by a fraction.
            If UBound(StrArr) = 1 Then
                If IsNumeric(StrArr(0)) = False And IsNumeric(StrArr(1)) = False Then
                    'Some Junk Data
                ElseIf IsNumeric(StrArr(0)) = True And IsNumeric(StrArr(1)) = False Then
                    Dim firstpart, secondpart, thirdpart As String
                    firstpart = Microsoft.VisualBasic.Trim(StrArr(0))
                    StrArr = Microsoft.VisualBasic.Split(StrArr(1), "/")
                    If UBound(StrArr) = 1 Then
                        If IsNumeric(StrArr(0)) = False And IsNumeric(StrArr(1)) = False Then
                            evaluateCircleDia = 0
                        ElseIf IsNumeric(StrArr(0)) = True And IsNumeric(StrArr(1)) = False Then
                            evaluateCircleDia = 0
                        ElseIf IsNumeric(StrArr(0)) = False And IsNumeric(StrArr(1)) = True Then
                            evaluateCircleDia = 0
                        ElseIf IsNumeric(StrArr(0)) = True And IsNumeric(StrArr(1)) = True Then
                            secondpart = Microsoft.VisualBasic.Trim(StrArr(0))
                            thirdpart = Microsoft.VisualBasic.Trim(StrArr(1))
                            ' The whole part times the denominator, plus the numerator, over the
                            ' denominator: "2-3/4" gives (2*4+3)/4 = 2.75.
                            evaluateCircleDia = ((CDbl(firstpart)) * (CDbl(thirdpart)) + (CDbl(secondpart))) / (CDbl(thirdpart))
                        End If
                    Else
                        evaluateCircleDia = 0
                    End If
                ElseIf IsNumeric(StrArr(0)) = False And IsNumeric(StrArr(1)) = True Then
                    evaluateCircleDia = 0
                ElseIf IsNumeric(StrArr(0)) = True And IsNumeric(StrArr(1)) = True Then
                    evaluateCircleDia = 0
                End If
            Else
                ' Without exactly one hyphen, the whole text is tried as a single
                ' numerator/denominator pair.
                StrArr = Microsoft.VisualBasic.Split(strDesc, "/")
                If UBound(StrArr) = 1 Then
                    If IsNumeric(StrArr(0)) = False And IsNumeric(StrArr(1)) = False Then
                        evaluateCircleDia = 0
                    ElseIf IsNumeric(StrArr(0)) = True And IsNumeric(StrArr(1)) = False Then
                        evaluateCircleDia = 0
                    ElseIf IsNumeric(StrArr(0)) = False And IsNumeric(StrArr(1)) = True Then
                        evaluateCircleDia = 0
                    ElseIf IsNumeric(StrArr(0)) = True And IsNumeric(StrArr(1)) = True Then
                        Dim firstpart, secondpart As String
                        firstpart = Microsoft.VisualBasic.Trim(StrArr(0))
                        secondpart = Microsoft.VisualBasic.Trim(StrArr(1))
                        evaluateCircleDia = (CDbl(firstpart)) / (CDbl(secondpart))
                    End If
                Else
                    evaluateCircleDia = 0

                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Doubles single quotes and wraps the text in single quotes for use as a SQL literal; for
    ''' example, O'Ring becomes 'O''Ring'. The argument is ByRef but is not changed.
    ''' </summary>
    Public Function addquotes(ByRef inputStr As String) As String
        Dim tempinputstr As String = Replace(inputStr, "'", "''")
        tempinputstr = "'" & tempinputstr & "'"
        addquotes = tempinputstr
    End Function

    ''' <summary>
    ''' Maps True to the integer stored for a true boolean: -1 by default and 1 when
    ''' UseSqlConnection is set. False always maps to 0.
    ''' </summary>
    Public Function GetBooleanIntegerValue(ByVal boolValue As Boolean) As Integer
        'added for Sql Connection 
        If boolValue = False Then
            Return 0
        ElseIf boolValue = True Then
            If Common_Data.UseSqlConnection Then
                Return 1
            Else
                Return -1
            End If
        End If
    End Function

End Module

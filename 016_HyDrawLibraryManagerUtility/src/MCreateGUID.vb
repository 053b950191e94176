Module MCreateGUID

    ' <summary>
    ' Create a Guid
    ' </summary>

    Private Declare Function CoCreateGuid Lib "ole32.dll" (ByRef pGuid As Guid) As Integer

    ''' <summary>
    ''' Returns a new random GUID as 32 upper-case hexadecimal characters: NewGuid's 36-character
    ''' hyphenated form, upper-cased, with its four hyphens removed.
    ''' </summary>
    Public Function GetGUID() As String
        Dim guidString As String = System.Guid.NewGuid().ToString()
        Return guidString.ToUpper.Replace("-", String.Empty)


    End Function

End Module

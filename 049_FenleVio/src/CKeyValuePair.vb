''' <summary>
''' A list item with a key and the text shown for it.
''' </summary>
Public Class CKeyValuePair
    Public Key As Object
    Public Value As Object

    Public Overrides Function ToString() As String
        Return CStr(Value)
    End Function
End Class

Namespace FlexNet
    ''' <summary>
    ''' Plain exception type offering a parameterless constructor and a message-only constructor.
    ''' </summary>
    Public Class LicenseSpecDeleteException
        Inherits Exception
        Sub New()
            MyBase.New()
        End Sub
        Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub
    End Class
End Namespace

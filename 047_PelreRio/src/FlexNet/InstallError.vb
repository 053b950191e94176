Namespace FlexNet
''' <summary>
''' UnInstall raises this exception when the native uninstall call fails.
''' </summary>
Public Class InstallError
    Inherits Exception

    Public Sub New()
    End Sub

    Public Sub New(message As String)
        MyBase.New(message)
    End Sub

End Class
End Namespace

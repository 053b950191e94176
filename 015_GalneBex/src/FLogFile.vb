Public Class FLogFile
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Shared by every instance; the constructor reads it, so SetResourceManager must be called
    ''' before each New.
    ''' </summary>
    Shared resManager As VestLocalization.ResManager
    Public Shared Sub SetResourceManager(ByVal oResourceManager As VestLocalization.ResManager)
        resManager = oResourceManager
    End Sub
    Private Sub BtnClose_Click(sender As Object, e As EventArgs) Handles BtnClose.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Localizes the designer-built controls and the caption through the shared resource manager.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        resManager.UpdateFromResourceFile(Me.Controls, Me.Text)
    End Sub

    Private Sub FLogFile_FormClosed(sender As Object, e As FormClosedEventArgs) Handles MyBase.FormClosed
        ' The shared manager is cleared on close, so opening the dialog again requires
        ' SetResourceManager to be called first.
        resManager = Nothing
    End Sub
End Class

''' <summary>
''' Shows a modal, localized error dialog for an unreachable parts-data service, with one link that
''' opens the internet-settings dialog and one that starts a new support e-mail. The shared resource
''' manager must be set through SetResourceManager before construction, because the constructor
''' localizes every control from it. The mail link builds a mailto URI and hands it to the shell,
''' and the settings link opens FInternetSetting owned by this form.
''' </summary>
Public Class OEMserviceError
    Private mException As Exception
    ''' <summary>
    ''' Shared by all instances, so the manager set last applies to every dialog built afterwards.
    ''' </summary>
    Private Shared resManager As VestLocalization.ResManager

    Public Shared Sub SetResourceManager(ByVal oResourceManager As VestLocalization.ResManager)
        resManager = oResourceManager
    End Sub

    Public Sub New(ByVal Ex As Exception)
        InitializeComponent()
        Me.mException = Ex
        ' Runs after InitializeComponent so the controls exist to be localized; the next line then
        ' overrides the settings link text.
        resManager.UpdateFromResourceFile(Me.Controls, Me.Text)
        LinkLabel4.Text = resManager.GetString("HyDrawInternetConnectionSettings")

    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub openNewMailclient()
        Dim sBuilder As System.Text.StringBuilder = New System.Text.StringBuilder
        sBuilder.Append("mailto:FPTSupport@CymeRo.com")
        sBuilder.Append("?subject=PartsPortal.example Service Error")
        sBuilder.Append("&body=")
        ExecuteNewMail(sBuilder.ToString)
    End Sub

    Private Sub ExecuteNewMail(ByVal FileName As String)
        Dim oProc As System.Diagnostics.Process
        Try
            oProc = New System.Diagnostics.Process
            oProc.StartInfo.FileName = FileName
            ' Shell execution passes the mailto URI to whatever handler Windows has registered,
            ' instead of starting it as a program file.
            oProc.StartInfo.UseShellExecute = True
            oProc.StartInfo.RedirectStandardOutput = False
            oProc.Start()
            oProc.Dispose()
        Catch ex As Exception
            ' Any start failure, such as no registered mail handler, ends here with a localized
            ' notice captioned by the form title.
            MsgBox(resManager.GetString("UnableToOpenMailClient"), , Me.Text)
        End Try
    End Sub

    Private Sub WebServiceConnectionErrorMsgBox_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        HyDrawCAD2024_Utility.CUtility.GetFormLocationAsPerScreen(Me)
    End Sub

    Private Sub LinkLabel2_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs)

    End Sub

    Private Sub LinkLabel3_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel3.LinkClicked
        Try
            openNewMailclient()
        Catch ex As Exception
        End Try
    End Sub

    Private Sub LinkLabel4_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel4.LinkClicked
        Using Dialog As New FInternetSetting
            Dialog.ShowDialog(Me)
        End Using
    End Sub

End Class

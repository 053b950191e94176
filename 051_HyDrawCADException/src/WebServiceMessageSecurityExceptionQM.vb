Imports VestLocalization
Imports HyDrawCAD2024_Utility
Imports System.Text

Public Class WebServiceMessageSecurityExceptionQM
    ''' <summary>
    ''' Shared across all instances of this dialog, so SetResourceManager must run before the first
    ''' New reads it.
    ''' </summary>
    Private Shared resManager As ResManager

    Public Shared Sub SetResourceManager(ByVal oResourceManager As ResManager)
        resManager = oResourceManager
    End Sub


    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        resManager.UpdateFromResourceFile(Me.Controls, Me.Text)
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Builds a mailto URI to the address shown in LinkLabel1, with a service-error subject and an
    ''' empty body.
    ''' </summary>
    Private Sub openNewMailclient()

        Dim mailtext As New StringBuilder

        mailtext.Append("mailto:QMSupport@mfr.example")
        mailtext.Append("?subject=valveblocks.example Service Error")
        mailtext.Append("&body=")

        ExecuteNewMail(mailtext.ToString)
    End Sub

    ''' <summary>
    ''' Starts the URI through the shell so the default mail handler opens it, and disposes the
    ''' Process right away without waiting. Any exception shows the localized UnableToOpenMailClient
    ''' message under the form's caption.
    ''' </summary>
    Private Sub ExecuteNewMail(ByVal FileName As String)
        Try
            Dim Proc As New Process
            Proc.StartInfo.FileName = FileName
            Proc.StartInfo.UseShellExecute = True
            Proc.StartInfo.RedirectStandardOutput = False
            Proc.Start()
            Proc.Dispose()
        Catch ex As Exception
            MsgBox(resManager.GetString("UnableToOpenMailClient"), MsgBoxStyle.OkOnly, Me.Text)
        End Try
    End Sub

    Private Sub WebServiceMessageSecurityExceptionQM_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        CUtility.GetFormLocationAsPerScreen(Me)
    End Sub

    ''' <summary>
    ''' Only LinkLabel1 has a handler, so clicking supportLink does nothing. The empty Catch hides
    ''' errors from building the URI, because ExecuteNewMail handles its own.
    ''' </summary>
    Private Sub LinkLabel1_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
        Try

            openNewMailclient()
        Catch ex As Exception

        End Try
    End Sub
End Class

Imports VestLocalization
Imports HyDrawCAD2024_Utility
Imports System.Text

Public Class WebserviceMessageSecurityException
    ''' <summary>
    ''' Shared, so one ResManager serves every instance of this dialog; each of the other dialogs
    ''' keeps its own separate field of the same name.
    ''' </summary>
    Private Shared resManager As ResManager

    Public Shared Sub SetResourceManager(ByVal oResourceManager As ResManager)
        resManager = oResourceManager
    End Sub


    ''' <summary>
    ''' SetResourceManager must run before this, because resManager is read here; the resource
    ''' update follows InitializeComponent so the controls and caption it updates already exist.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        resManager.UpdateFromResourceFile(Me.Controls, Me.Text)
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Builds a mailto URI to the sales address with a subscription subject and an empty body.
    ''' </summary>
    Private Sub openNewMailclient()

        Dim mailtext As New StringBuilder

        mailtext.Append("mailto:sales@mfr.example ")
        mailtext.Append("?subject=partsportal.example Subscription")
        mailtext.Append("&body=")

        ExecuteNewMail(mailtext.ToString)
    End Sub

    ''' <summary>
    ''' Builds the same URI shape and subject as openNewMailclient, sent to the support address
    ''' instead.
    ''' </summary>
    Private Sub openNewMailclient1()

        Dim mailtext As New StringBuilder

        mailtext.Append("mailto:appsupport@mfr.example ")
        mailtext.Append("?subject=partsportal.example Subscription")
        mailtext.Append("&body=")

        ExecuteNewMail(mailtext.ToString)
    End Sub

    ''' <summary>
    ''' UseShellExecute lets the shell hand the mailto URI to the default mail handler, and
    ''' redirection must stay off with it. The Process is disposed at once without waiting. Any
    ''' failure shows the localized UnableToOpenMailClient text.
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

    Private Sub WebserviceMessageSecurityException_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        CUtility.GetFormLocationAsPerScreen(Me)
    End Sub

    ''' <summary>
    ''' ExecuteNewMail traps its own errors, so this empty Catch only silences failures that happen
    ''' while the URI is built.
    ''' </summary>
    Private Sub LinkLabel1_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
        Try
            openNewMailclient()
        Catch ex As Exception

        End Try
    End Sub

    Private Sub LinkLabel2_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel2.LinkClicked
        Try
            openNewMailclient1()
        Catch ex As Exception

        End Try
    End Sub

    Private Sub WebserviceMessageSecurityException_Load(sender As Object, e As EventArgs) Handles MyBase.Load

    End Sub
End Class

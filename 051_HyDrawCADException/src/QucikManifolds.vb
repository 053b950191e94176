Imports System.Text
Imports VestLocalization
Imports HyDrawCAD2024_Utility

''' <summary>
''' Modal error dialog for one exception, built with New(Ex) and shown by the caller; every instance
''' depends on the shared resManager being set first.
''' </summary>
Public Class QucikManifolds
    Dim mException As Exception

    ''' <summary>
    ''' Shared by all instances and set once through SetResourceManager; used both to localize
    ''' controls and for the mail-failure message.
    ''' </summary>
    Private Shared resManager As ResManager

    ''' <summary>
    ''' Must be called before the first New, since the constructor calls resManager without a null
    ''' check.
    ''' </summary>
    Public Shared Sub SetResourceManager(ByVal oResourceManager As ResManager)
        resManager = oResourceManager
    End Sub

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    ''' <summary>
    ''' ShowDialog then returns Cancel; Esc gives the same result because the designer makes this
    ''' button the form's CancelButton.
    ''' </summary>
    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    '======================================================================================
    ' '        METHOD : openNewMailClinet
    '-    DESCRIPTION: Open new mail with the support address
    '======================================================================================
    Private Sub openNewMailclient()
        ' Builds a mailto URI with a fixed recipient, a subject and an empty body; "?" starts the
        ' query and "&" joins the second parameter.
        Dim mailtext As New StringBuilder
        mailtext.Append("mailto:helpdesk@designhub.example") '; you can add several addresses
        mailtext.Append("?subject=designhub.example Service Error")
        mailtext.Append("&body=")
        Dim toWhere As String = mailtext.ToString()
        ExecuteNewMail(toWhere)
    End Sub
    ''' <summary>
    ''' Passes the URI to the shell, which opens the registered mail program; any start failure
    ''' shows a localized message instead of propagating.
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

    ''' <summary>
    ''' Localization runs after InitializeComponent, so the designer texts exist to be replaced.
    ''' </summary>
    Public Sub New(ByVal Ex As Exception)

        ' This call is required by the designer.
        InitializeComponent()

        mException = Ex

        ' Add any initialization after the InitializeComponent() call.
        resManager.UpdateFromResourceFile(Me.Controls, Me.Text)
    End Sub

    Private Sub HyDrawDataServiceExceptionMsgBox_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Runs after the constructor, so it overwrites any localized text; e.g. a TimeoutException
        ' with message "Timed out" shows "TimeoutException: Timed out".
        lblErrorMsg.Text = mException.GetType().Name & ": " & mException.Message
    End Sub

    Private Sub QucikManifolds_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        ' Placement is handed to the utility once the form is visible, after the CenterParent
        ' start position has applied.
        HyDrawCAD2024_Utility.CUtility.GetFormLocationAsPerScreen(Me)
    End Sub

    Private Sub LinkLabel1_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
        ' Any error from building the URI is swallowed; launch failures are already reported
        ' inside ExecuteNewMail.
        Try
            openNewMailclient()
        Catch ex As Exception

        End Try
    End Sub
End Class

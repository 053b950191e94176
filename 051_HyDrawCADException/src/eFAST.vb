Imports System.Text
Imports VestLocalization
Imports HyDrawCAD2024_Utility

''' <summary>
''' Error dialog for a single exception; like its sibling form it reads the shared resManager in its
''' constructor, so SetResourceManager must come first.
''' </summary>
Public Class eFAST
    Dim mException As Exception

    ''' <summary>
    ''' One value for all eFAST instances; without it the constructor and the mail-failure branch
    ''' would both dereference Nothing.
    ''' </summary>
    Private Shared resManager As ResManager

    Public Shared Sub SetResourceManager(ByVal oResourceManager As ResManager)
        resManager = oResourceManager
    End Sub

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    ''' <summary>
    ''' Sets Cancel explicitly before closing, matching the DialogResult the designer already gives
    ''' the button.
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
        ' The subject goes in a query string after "?", and the body parameter is left empty so
        ' the user writes it.
        Dim mailtext As New StringBuilder
        mailtext.Append("mailto:helpdesk@configportal.example") '; you can add several addresses
        mailtext.Append("?subject=configportal.example Service Error")
        mailtext.Append("&body=")
        Dim toWhere As String = mailtext.ToString()
        ExecuteNewMail(toWhere)
    End Sub
    Private Sub ExecuteNewMail(ByVal FileName As String)
        Try
            Dim Proc As New Process
            Proc.StartInfo.FileName = FileName
            ' Shell execution is what lets a mailto URI, not an executable path, be started.
            Proc.StartInfo.UseShellExecute = True
            Proc.StartInfo.RedirectStandardOutput = False
            Proc.Start()
            ' Only the Process object is released; the launched mail program keeps running.
            Proc.Dispose()
        Catch ex As Exception
            MsgBox(resManager.GetString("UnableToOpenMailClient"), MsgBoxStyle.OkOnly, Me.Text)
        End Try
    End Sub

    Public Sub New(ByVal Ex As Exception)

        ' This call is required by the designer.
        InitializeComponent()

        ' Kept for Load, which reads its type name and message, so Ex must not be Nothing.
        mException = Ex

        ' Add any initialization after the InitializeComponent() call.
        resManager.UpdateFromResourceFile(Me.Controls, Me.Text)
    End Sub

    Private Sub HyDrawDataServiceExceptionMsgBox_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Replaces both the designer placeholder and any localized text with "TypeName: Message".
        lblErrorMsg.Text = mException.GetType().Name & ": " & mException.Message
    End Sub

    Private Sub QucikManifolds_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        ' Runs on Shown rather than Load, so the form is already displayed when the utility
        ' receives it.
        HyDrawCAD2024_Utility.CUtility.GetFormLocationAsPerScreen(Me)
    End Sub

    Private Sub LinkLabel1_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
        ' Exceptions here are ignored; ExecuteNewMail handles and reports its own start failures.
        Try
            openNewMailclient()
        Catch ex As Exception

        End Try
    End Sub
End Class

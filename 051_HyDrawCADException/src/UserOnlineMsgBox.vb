Imports VestLocalization
Imports System.Text
Imports System.Windows.Forms
Imports HyDrawCAD2024_Utility
Imports HyDrawControls
Imports System.Diagnostics

''' <summary>
''' Shows a fixed introduction with a support link and, below it, the description passed to the
''' constructor, such as a licence list. SetResourceManager must run before the first instance is
''' built, because the constructor translates the controls through the shared resManager. The text
''' passed in is written to TxtMsg only on Load, after translation, so it replaces any translated
''' text for that box. Clicking the link builds a mailto address and hands it to the shell. Any
''' error there is caught and never leaves the dialog.
''' </summary>
Public Class UserOnlineMsgBox
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Holds the constructor argument until Load copies it into TxtMsg.
    ''' </summary>
    Private mDesc As String
    ''' <summary>
    ''' Shared by every instance of this dialog, so one call to SetResourceManager serves them all.
    ''' </summary>
    Private Shared resManager As ResManager

    Public Shared Sub SetResourceManager(ByVal oResourceManager As ResManager)
        resManager = oResourceManager
    End Sub

    Sub New(ByVal Desc As String)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        mDesc = Desc

        resManager.UpdateFromResourceFile(Me.Controls, Me.Text)
    End Sub
    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    ''' <summary>
    ''' The designer also sets DialogResult.Cancel and CancelButton on this button, so Esc gives the
    ''' same result.
    ''' </summary>
    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub supportLink_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles supportLink.LinkClicked
        Try
            openNewMailclient()
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' The subject and body fragments are joined straight onto the address with no separator, so
    ''' the resource strings must carry their own query syntax.
    ''' </summary>
    Private Sub openNewMailclient()
        Dim strMailto As StringBuilder = New StringBuilder

        strMailto.Append("mailto:help@vendor.example")
        strMailto.Append(resManager.GetString("SubjectCydevikComQuoteServiceError"))
        strMailto.Append(resManager.GetString("AndBodyEqual"))

        ExecuteNewMail(strMailto.ToString)
    End Sub

    ''' <summary>
    ''' UseShellExecute lets Windows open the mailto address in the default mail program. Disposing
    ''' the Process object afterwards does not end that program.
    ''' </summary>
    Private Sub ExecuteNewMail(ByVal FileName As String)
        Dim prcs As Process

        Try
            prcs = New Process
            With prcs
                .StartInfo.FileName = FileName
                .StartInfo.UseShellExecute = True
                .StartInfo.RedirectStandardOutput = False
                .Start()
                .Dispose()
            End With
        Catch oExp As Exception
            MsgBox(resManager.GetString("UnableToOpenMailClient"), , Me.Text)
        End Try
    End Sub

    ''' <summary>
    ''' Runs after the constructor's translation, so mDesc overrides it.
    ''' </summary>
    Private Sub UserOnlineMsgBox_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        TxtMsg.Text = mDesc
    End Sub

    Private Sub UserOnlineMsgBox_Shown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        CUtility.GetFormLocationAsPerScreen(Me)
    End Sub
End Class

Imports System.Windows.Forms
Imports System.Text

''' <summary>
''' Dialog that reports a failed connection to the cydevik server, showing the exception's
''' type and message plus a link that starts an e-mail to support with a preset subject.
''' SetResourceManager must run before construction, since the constructor localizes through the
''' shared manager, and the exception passed in must not be Nothing because Load reads it. The Close
''' button is both accept and cancel button, so Enter and Esc also close the dialog with Cancel.
''' </summary>
Public Class CydeVik
#Region " Fields "
    Private Shared resManager As VestLocalization.ResManager
    Private mException As Exception 'Throwed Exception

#End Region


#Region "Used Methods"

    ''' <summary>
    ''' Set the resource manager 
    ''' </summary>
    ''' <param name="oResourceManager">The resource manager</param>

    Public Shared Sub SetResourceManager(ByVal oResourceManager As VestLocalization.ResManager)
        resManager = oResourceManager
    End Sub
#End Region

#Region " Methods "


    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()

    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub
    Private Sub openNewMailclient()
        Dim sb As New StringBuilder    ' used for building the string 
        sb.Append("mailto:FPTsupport@support.example")
        ' The first parameter follows the question mark and later ones join with an ampersand; the
        ' body is left empty.
        sb.Append("?subject=CydeVik.com Service Error")
        sb.Append("&body=")

        ExecuteNewMail(sb.ToString)

    End Sub


    Private Sub ExecuteNewMail(ByVal FileName As String)
        Try
            Dim myProcess As New Process()
            myProcess.StartInfo.FileName = FileName
            myProcess.StartInfo.UseShellExecute = True
            myProcess.StartInfo.RedirectStandardOutput = False
            myProcess.Start()
            myProcess.Dispose()
        Catch ex As Exception
            ' If the shell cannot start a mail handler, the user gets a localized notice under the
            ' form caption and the dialog stays open.
            MsgBox(resManager.GetString("UnableToOpenMailClient"), MsgBoxStyle.OkOnly, Me.Text)
        End Try
    End Sub

    Public Sub New(Ex As Exception)
        MyBase.new()

        'This call is required by the designer.
        InitializeComponent()

        'here we should they the caption of the form, the errormode is always in English,
        'the caption can be changed already at this moment since the Ex.ToString does not call any
        'internal functions.
        mException = Ex
        ' Comes after InitializeComponent, because the controls it is handed must already exist.
        resManager.UpdateFromResourceFile(Me.Controls, Me.Text)

    End Sub

    Private Sub HyDrawDataServiceExceptionMsgBox_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load
        ' Load runs after the constructor has stored mException; a WebException with message
        ' "Unable to connect to the remote server" shows as "WebException: Unable to connect to
        ' the remote server".
        lblErrorMsg.Text = mException.GetType.Name & ": " & mException.Message
    End Sub

    Private Sub CydeVik_Shown(sender As Object, e As System.EventArgs) Handles MyBase.Shown
        ' form shown event occurs everytime control is shown it will also occur if a form is minimize maxmize  restored or resized
        HyDrawCAD2024_Utility.CUtility.GetFormLocationAsPerScreen(Me)
    End Sub

    Private Sub LinkLabel1_LinkClicked(sender As System.Object, e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
        Try
            ' Exceptions that escape the mail start are discarded, leaving the dialog open.
            openNewMailclient()
        Catch ex As Exception
        End Try
    End Sub

#End Region
End Class

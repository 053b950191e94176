Imports System.Text

''' <summary>
''' Dialog that reports that the manifold web service cannot be reached, with one link that opens
''' the internet connection settings dialog modally and one that starts a new e-mail to support
''' through the shell's mailto handler. SetResourceManager must run before any instance is built,
''' because the constructor localizes the controls and caption through that shared manager. The
''' Close button returns Cancel.
''' </summary>
Public Class WebServiceConnectionErrorMsgBoxQMeFAST

#Region " Fields "

    ''' <summary>
    ''' Shared by every instance and Nothing until SetResourceManager runs; both the constructor and
    ''' the mail-failure notice read it.
    ''' </summary>
    Private Shared resManager As VestLocalization.ResManager
    Private mException As Exception 'Throwed Exception

#End Region

#Region " Properties "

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
        ' The query holds only an empty body parameter, so the new message opens addressed to
        ' support with nothing filled in.
        sb.Append("mailto:eFASTSupport@support.example")
        sb.Append("?body=")

        ExecuteNewMail(sb.ToString)

    End Sub

    Private Sub ExecuteNewMail(ByVal FileName As String)
        Try
            Dim myProcess As New Process()
            myProcess.StartInfo.FileName = FileName
            ' Shell execution is what lets a mailto URI reach the default mail handler; Dispose
            ' afterwards only releases this Process object.
            myProcess.StartInfo.UseShellExecute = True
            myProcess.StartInfo.RedirectStandardOutput = False
            myProcess.Start()
            myProcess.Dispose()
        Catch ex As Exception
            ' A failed start, such as no registered mailto handler, shows a localized notice
            ' titled with the form caption instead of propagating.
            MsgBox(resManager.GetString("UnableToOpenMailClient"), MsgBoxStyle.OkOnly, Me.Text)
        End Try
    End Sub


    Private Sub LinkLabel1_LinkClicked(sender As System.Object, e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
        Dim FInternetSettings As FInternetSetting
        FInternetSettings = New FInternetSetting
        ' Modal with this form as owner, so this dialog stays blocked until the settings dialog
        ' closes.
        FInternetSettings.ShowDialog(Me)
        FInternetSettings = Nothing
    End Sub

    ''' <summary>
    ''' The Shown event fires only on the first display, so the form is placed once, after its
    ''' layout is final.
    ''' </summary>
    Private Sub WebServiceConnectionErrorMsgBoxQM_Shown(sender As Object, e As System.EventArgs) Handles MyBase.Shown
        ' form shown event occurs everytime control is shown it will also occur if a form is minimize maxmize  restored or resized
        HyDrawCAD2024_Utility.CUtility.GetFormLocationAsPerScreen(Me)
    End Sub

    Private Sub LinkLabel2_LinkClicked(sender As System.Object, e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel2.LinkClicked
        Try
            ' Any exception that still escapes, including one from the fallback notice, is
            ' discarded so the dialog stays open.
            openNewMailclient()
        Catch ex As Exception
        End Try
    End Sub

#End Region
End Class

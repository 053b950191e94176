''' <summary>
''' Shows a small status window whose load handler hides the lower panel, which holds the
''' submitted-job message and OK button, and shows the upper status label instead, reversing the
''' designer's collapsed states. Button1 closes the form, though this class never re-expands the
''' panel holding it. SetResourceManager must run before construction, since the constructor
''' localises the controls through the shared resManager.
''' </summary>
Public Class LoadingForm
    Private Shared resManager As VestLocalization.ResManager

    Public Shared Sub SetResourceManager(ByVal oResourceManager As VestLocalization.ResManager)
        resManager = oResourceManager
    End Sub


    Private Sub LoadingForm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

    End Sub


    Private Sub LoadingForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Me.SplitContainer1.Panel2Collapsed = True
        Me.SplitContainer1.Panel1Collapsed = False

        ' Pumps pending window messages so the newly shown status label can paint before the
        ' caller continues.
        System.Windows.Forms.Application.DoEvents()
        System.Windows.Forms.Application.DoEvents()

    End Sub

    Protected Overrides ReadOnly Property CreateParams() As System.Windows.Forms.CreateParams
        Get
            Dim cp As System.Windows.Forms.CreateParams = MyBase.CreateParams

            ' The bit is ORed in so the class styles already built by the base form are kept.
            cp.ClassStyle = cp.ClassStyle Or &H200
            Return cp
        End Get
    End Property


    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Me.Close()
    End Sub

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.ShowInTaskbar = False

        resManager.UpdateFromResourceFile(Me.Controls, Me.Text)
    End Sub

    Private Sub LoadingForm_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        Call HyDrawCAD2024_Utility.CUtility.GetFormLocationAsPerScreen(Me)
    End Sub
End Class

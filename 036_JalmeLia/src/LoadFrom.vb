Imports HyDrawCAD2024_Utility
Public Class LoadFrom
    Private Shared resManager As VestLocalization.ResManager
    Protected Overrides ReadOnly Property CreateParams() As System.Windows.Forms.CreateParams
        Get
            Dim cp As System.Windows.Forms.CreateParams = MyBase.CreateParams
            ' Adds an extra bit to the window class style; this has to happen in CreateParams
            ' because the style is fixed when the window handle is created.
            cp.ClassStyle = cp.ClassStyle Or &H200
            Return cp
        End Get
    End Property
    Public Shared Sub SetResourceManager(ByVal oResourceManager As VestLocalization.ResManager)
        resManager = oResourceManager
    End Sub

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()
        ' resManager is shared and must already be set through SetResourceManager, or this line
        ' fails.
        resManager.UpdateFromResourceFile(Me.Controls, Me.Text)

    End Sub

    Private Sub Form1_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        CUtility.GetFormLocationAsPerScreen(Me)
        ' Forces an immediate repaint after repositioning rather than waiting for a queued paint
        ' message.
        Refresh()
    End Sub

    Private Sub LoadFrom_Load(sender As Object, e As EventArgs) Handles MyBase.Load

    End Sub
End Class

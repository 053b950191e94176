Imports VestLocalization
Imports HyDrawCAD2024_Utility
Public Class SelectProperty
    ''' <summary>
    ''' Shared by every instance; SetResourceManager must run before the first SelectProperty is
    ''' constructed, because the constructor calls UpdateFromResourceFile on this field.
    ''' </summary>
    Private Shared resManager As ResManager
    Public Shared Sub SetResourceManager(ByVal oResourceManager As ResManager)
        resManager = oResourceManager
    End Sub
    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' Builds and shows a separate modal instance, so the instance this is called on is never
    ''' displayed itself. For example, with {"Width","Height","Depth"}, choosing "Height" and
    ''' pressing OK returns 1. Cancel, Escape or closing the window returns -1. An empty array
    ''' leaves OK disabled, so only -1 is possible.
    ''' </summary>
    Public Function ShowSelectProperty(ByVal Properties() As String) As Integer
        Using propertyForm As New SelectProperty()
            propertyForm.ListBox1.Items.AddRange(Properties)
            Dim res As DialogResult = propertyForm.ShowDialog()
            If (res = Windows.Forms.DialogResult.OK) Then
                Return propertyForm.ListBox1.SelectedIndex
            End If
        End Using
        Return -1
    End Function

    Private Sub ListBox1_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListBox1.SelectedIndexChanged
        ' OK starts disabled and is enabled once an item with non-empty text is selected; nothing
        ' here disables it again.
        If (ListBox1.Text <> String.Empty) Then
            OK_Button.Enabled = True
        End If
    End Sub

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        resManager.UpdateFromResourceFile(Me.Controls, Me.Text)

    End Sub

    Private Sub SelectProperty_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        CUtility.GetFormLocationAsPerScreen(Me)
    End Sub

    Private Sub SelectProperty_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub
End Class

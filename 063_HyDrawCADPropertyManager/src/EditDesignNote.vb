Imports System.Windows.Forms
Imports VestLocalization
Namespace Global.HyDrawCAD_PropertyManager

Public Class EditDesignNote

    ''' <summary>
    ''' Stores the shared ResManager that every new dialog uses in its constructor, so it must be
    ''' called before the first EditDesignNote is created.
    ''' </summary>
    Public Shared Sub SetResourceManager(ByVal oResourceManager As ResManager)
        resManager = oResourceManager
    End Sub

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' Opens a separate modal dialog seeded with DesignNote and writes the edited text back through
    ''' the ByRef argument only on OK; Cancel, Escape or closing the window returns False and leaves
    ''' DesignNote unchanged.
    ''' </summary>
    Public Function EditNote(ByRef DesignNote As String) As Boolean

        Dim DesignForm As New EditDesignNote()
        DesignForm.TextBox1.Text = DesignNote
        Dim result As DialogResult = DesignForm.ShowDialog()
        If result = Windows.Forms.DialogResult.OK Then
            DesignNote = DesignForm.TextBox1.Text
            Return True
        Else

            Return False
        End If
    End Function
    ''' <summary>The same edit, with the dialog opened at the screen point (the mouse position).</summary>
    Public Function EditNote(ByRef DesignNote As String, ByVal oDocument As Autodesk.AutoCAD.ApplicationServices.Document, ByVal Position As System.Drawing.Point) As Boolean
        Dim DesignForm As New EditDesignNote()
        DesignForm.StartPosition = FormStartPosition.Manual
        DesignForm.Location = Position
        DesignForm.TextBox1.Text = DesignNote
        If Autodesk.AutoCAD.ApplicationServices.Application.ShowModalDialog(DesignForm) <> Windows.Forms.DialogResult.OK Then Return False
        DesignNote = DesignForm.TextBox1.Text
        Return True
    End Function
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Localizes the controls and caption after InitializeComponent, because Me.Controls is
        ' empty until the designer code has run.
        resManager.UpdateFromResourceFile(Me.Controls, Me.Text)

        ' Add any initialization after the InitializeComponent() call.
    End Sub

    Private Sub EditDesignNote_Shown(sender As Object, e As System.EventArgs) Handles MyBase.Shown
        HyDrawCAD2024_Utility.CUtility.GetFormLocationAsPerScreen(Me)
    End Sub
End Class
End Namespace

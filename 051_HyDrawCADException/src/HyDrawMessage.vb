Imports HyDrawCAD2024_Utility
Imports VestLocalization
Imports System.Windows.Forms

''' <summary>
''' Shows a read-only confirmation text with one OK button and translates its texts when built.
''' SetResourceManager must be called before the first instance is created, because the constructor
''' uses the shared resManager. Only ButtonOK has a handler attached, and it just closes the form.
''' </summary>
Public Class HyDrawMessage
    Inherits System.Windows.Forms.Form

    Private Shared resManager As ResManager

    Public Shared Sub SetResourceManager(ByVal oResourceManager As ResManager)
        resManager = oResourceManager
    End Sub

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' No DialogResult is set here, so a modal caller of ShowDialog gets Cancel after Close.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonOK.Click
        Me.Close()
    End Sub

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        resManager.UpdateFromResourceFile(Me.Controls, Me.Text)
    End Sub

    ''' <summary>
    ''' Positioning runs on Shown, once the form exists on a screen.
    ''' </summary>
    Private Sub HyDrawMessage_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        CUtility.GetFormLocationAsPerScreen(Me)
    End Sub
End Class

Imports VestLocalization
Imports System.Diagnostics
Imports HyDrawCAD2024_Utility

''' <summary>
''' Explains the online component database and opens its web page when the link is clicked. As with
''' the other dialogs, SetResourceManager must be called before construction, because the
''' constructor reads the shared resManager. Any failure to start the browser is swallowed, so the
''' dialog stays open and nothing is shown.
''' </summary>
Public Class HyDrawInformation
    Inherits System.Windows.Forms.Form

    Private Shared resManager As ResManager

    Public Shared Sub SetResourceManager(ByVal oResourceManager As ResManager)
        resManager = oResourceManager
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Me.Close()
    End Sub

    Private Sub supportLink_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles supportLink.LinkClicked
        Try
            ' Process.Start on an http address uses the shell, which opens the default browser.
            Process.Start("http://www.components.example/ComponentData.asp")
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Translates the designer texts right after InitializeComponent creates the controls.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()


        ' Add any initialization after the InitializeComponent() call.
        resManager.UpdateFromResourceFile(Me.Controls, Me.Text)
    End Sub

    Private Sub HyDrawInformation_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        CUtility.GetFormLocationAsPerScreen(Me)
    End Sub
End Class

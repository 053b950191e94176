Imports HyDrawCAD2024_Utility
''' <summary>
''' Grid dialog whose OK and Cancel buttons set DialogResult through their designer settings.
''' </summary>
Public Class frmSelectModel

    ''' <summary>
    ''' Adjusts the position after CenterParent placement.
    ''' </summary>
    Private Sub frmSelectModel_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        CUtility.GetFormLocationAsPerScreen(Me)
    End Sub
    'localizer declaration
    Private Shared resManager As VestLocalization.ResManager

    'set resource manager object created in VB application
    Public Shared Sub SetResourceManager(ByVal oResourceManager As VestLocalization.ResManager)
        resManager = oResourceManager
    End Sub
    ''' <summary>
    ''' SetResourceManager must be called before this, and control texts can only be translated
    ''' after InitializeComponent has created the controls.
    ''' </summary>
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        Me.InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        resManager.UpdateFromResourceFile(Me.Controls, Me.Text)
    End Sub

End Class

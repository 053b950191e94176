Imports VestLocalization
Public Class FMigrateSetting
    ''' <summary>
    ''' Shared, so SetResourceManager must be called before any form is constructed; the constructor
    ''' and Load both use it.
    ''' </summary>
    Private Shared resourceManager As ResManager
    Public Shared Sub SetResourceManager(ByVal oResourceManager As ResManager)
        resourceManager = oResourceManager
    End Sub
    ''' <summary>
    ''' Setting DialogResult lets a ShowDialog caller read Yes or No after Close.
    ''' </summary>
    Private Sub BtnYes_Click(ByVal sender As System.Object, e As System.EventArgs) Handles ButtonYes.Click
        Me.DialogResult = Windows.Forms.DialogResult.Yes
        Me.Close()
    End Sub
    Private Sub BtnNo_Click(ByVal sender As System.Object, e As System.EventArgs) Handles ButtonNo.Click
        Me.DialogResult = Windows.Forms.DialogResult.No
        Me.Close()
    End Sub
    ''' <summary>
    ''' Backed by application settings, shared by all instances.
    ''' </summary>
    Public Shared Property NewInstallation() As String
        Get
            Return My.Settings.NewInstallation
        End Get
        Set(ByVal value As String)
            My.Settings.NewInstallation = value
        End Set
    End Property
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        resourceManager.UpdateFromResourceFile(Me.Controls, Me.Text)
    End Sub

    Private Sub FMigrateSetting_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Replaces Label2 with its localized text after the constructor's general localization
        ' pass has already run.
        Me.Label2.Text = resourceManager.GetString("ToMigrateTheSettingsFromThePreviousReleaseToHydrawCADThisWillOverwriteTheHydrawCAD2020DefaultInstallationSettings")
    End Sub
End Class

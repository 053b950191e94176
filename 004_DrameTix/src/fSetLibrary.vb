''' <summary>
''' Lets the user type or browse for the library folder, prefilled on load from the path stored by
''' CUtility when that folder still exists. OK runs ValidateData, then writes the trimmed path back
''' to CUtility and keeps it in MDToolsPath for GetMDToolsPath, closing with DialogResult OK. The
''' shared resManager supplies every message and control text, so SetResourceManager must be called
''' before any instance is constructed.
''' </summary>
Public Class fSetLibrary

    Private Shared resManager As VestLocalization.ResManager
    Private MDToolsPath As String

    Public Shared Sub SetResourceManager(ByVal oResourceManager As VestLocalization.ResManager)
        resManager = oResourceManager
    End Sub

    ''' <summary>
    ''' Returns the path kept by a validated OK; MDToolsPath is assigned nowhere else in this class.
    ''' </summary>
    Public Function GetMDToolsPath() As String
        If MDToolsPath IsNot Nothing AndAlso MDToolsPath.Trim <> "" Then
            Return MDToolsPath
        Else

        End If

    End Function


    ''' <summary>
    ''' Tests for a blank entry before testing existence, so a blank box gets its own message rather
    ''' than the missing-folder one; on either failure focus returns to the text box for correction.
    ''' </summary>
    Private Function ValidateData() As Boolean

        If TextCompDataPath.Text.Trim = String.Empty Then

            MsgBox(resManager.GetString("MdtoolsLibraryPathIsBlank"), MsgBoxStyle.OkOnly, Me.Text)

            TextCompDataPath.Focus()

            Return False
        End If

        If System.IO.Directory.Exists(TextCompDataPath.Text.Trim) = False Then ' Check Comp Path Exists

            MsgBox(resManager.GetString("MdtoolsLibraryPathDoesNotExist"), MsgBoxStyle.OkOnly, Me.Text)

            TextCompDataPath.Focus()

            Return False
        End If

        Return True
    End Function

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click


        If ValidateData() = False Then
            Exit Sub
        End If


        Dim ol As HyDrawCAD2024_Utility.CUtility
        ol = New HyDrawCAD2024_Utility.CUtility

        ' The path reaches CUtility only after validation, so an invalid entry never replaces the
        ' stored one.
        ol.MDToolLibraryPath = Trim(TextCompDataPath.Text)
        MDToolsPath = Trim(TextCompDataPath.Text)

        ol = Nothing

        Me.DialogResult = System.Windows.Forms.DialogResult.OK

        Me.Close()

    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub CommandCompDataPathBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CommandCompDataPathBrowse.Click

        FolderBrowserDialog1.Description = resManager.GetString("SelectMdtoolsLibraryPath")

        Dim ol As DialogResult

        ol = FolderBrowserDialog1.ShowDialog(Me)

        ' Only Cancel is tested, so any other result copies SelectedPath into the box.
        If ol = System.Windows.Forms.DialogResult.Cancel Then
            Exit Sub
        End If

        TextCompDataPath.Text = FolderBrowserDialog1.SelectedPath

    End Sub

    Private Sub fOptions_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load


        Dim ol As HyDrawCAD2024_Utility.CUtility
        ol = New HyDrawCAD2024_Utility.CUtility

        ' A stored path whose folder no longer exists is not shown, leaving the box blank.
        If System.IO.Directory.Exists(ol.MDToolLibraryPath) = True Then
            TextCompDataPath.Text = ol.MDToolLibraryPath
        End If

        ol = Nothing

    End Sub

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        resManager.UpdateFromResourceFile(Me.Controls, Me.Text)
    End Sub

    Private Sub fSetLibrary_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        Call HyDrawCAD2024_Utility.CUtility.GetFormLocationAsPerScreen(Me)
    End Sub
End Class

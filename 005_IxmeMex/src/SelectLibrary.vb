' Dialog for editing the SQL library settings. On load it asks SqlSettings.GetSettings for the
' stored settings and fills the text boxes and checkbox, closing at once if nothing is returned.
' OK checks that four required fields are filled in, then builds a new VESTMDToolsSqlSetting with
' encrypted login and password and passes it to SqlSettings.SaveSettings. DialogResult is set to
' OK only after a successful save. The checkbox enables or disables all the connection inputs
' together.
Imports IxmeMex.VESTMDToolsSqlSetting
Imports System.Xml.XPath
Imports System.Xml
Public Class SelectLibrary
    Private Const DIALOGBOXCAPTION As String = "Select Library"

    Private Sub Cmdok_Click(sender As Object, e As EventArgs) Handles Cmdok.Click
        ' Login and password are not required; blank ones encrypt to empty strings.
        If TxtServerName.Text.Trim() = "" Then
            MsgBox("Server Name cannot be blank", MsgBoxStyle.OkOnly, DIALOGBOXCAPTION)
            TxtServerName.Focus()
            Return
        End If
        If TxtInchDB.Text.Trim() = "" Then
            MsgBox("Cavity Library (Inch) name cannot be blank", MsgBoxStyle.OkOnly, DIALOGBOXCAPTION)
            TxtInchDB.Focus()
            Return
        End If
        If TxtMMDB.Text.Trim() = "" Then
            MsgBox("Cavity Library (Metric) name cannot be blank", MsgBoxStyle.OkOnly, DIALOGBOXCAPTION)
            TxtMMDB.Focus()
            Return
        End If
        If TxtCommonDB.Text.Trim() = "" Then
            MsgBox("Miscellaneous Library name cannot be blank", MsgBoxStyle.OkOnly, DIALOGBOXCAPTION)
            TxtCommonDB.Focus()
            Return
        End If


        Dim SqlSetting As New VESTMDToolsSqlSetting
        SqlSetting.DataSource = Trim(TxtServerName.Text)
        ' Encrypt before assigning, because the property stores its value as given and its getter
        ' later decrypts it.
        SqlSetting.UserName = SqlSetting.EncryptText(Trim(TxtLogin.Text))
        SqlSetting.Password = SqlSetting.EncryptText(Trim(TxtPassword.Text))
        SqlSetting.InchDatabase = Trim(TxtInchDB.Text)
        SqlSetting.MMDatabase = Trim(TxtMMDB.Text)
        SqlSetting.CommonDatabase = Trim(TxtCommonDB.Text)
        ' The LibraryMode setter updates Common_Data.UseSqlConnection immediately, before the save
        ' is attempted.
        If (ChkUseSqlLibrary.Checked = True) Then
            SqlSetting.LibraryMode = 1
        Else
            SqlSetting.LibraryMode = 0
        End If

        Dim settingsStore As SqlSettings
        settingsStore = New SqlSettings
        Try
            settingsStore.SaveSettings(SqlSetting)
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, DIALOGBOXCAPTION)
            Exit Sub
        End Try
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()


    End Sub

    Private Sub ChkUseSqlLibrary_CheckedChanged(sender As Object, e As EventArgs) Handles ChkUseSqlLibrary.CheckedChanged
        If ChkUseSqlLibrary.Checked Then
            EnableInputs(True)

        Else
            EnableInputs(False)

        End If
    End Sub

    Private Sub ConfigComponentNPort_Load(sender As Object, e As EventArgs) Handles Me.Load
        Dim SqlSetting As New VESTMDToolsSqlSetting
        Dim settingsStore As SqlSettings
        settingsStore = New SqlSettings
        ' The instance created above is replaced by whatever GetSettings returns; Nothing means no
        ' settings could be loaded.
        SqlSetting = settingsStore.GetSettings()
        If (SqlSetting Is Nothing) Then
            MsgBox("MDToolsSqlDBSettings.xml not found in the desired location." & vbNewLine & "Cannot not apply MDTools Sql Server Library Settings", MsgBoxStyle.OkOnly, DIALOGBOXCAPTION)
            Me.Close()
            Return
        End If
        TxtServerName.Text = SqlSetting.DataSource
        TxtLogin.Text = SqlSetting.UserName
        TxtPassword.Text = SqlSetting.Password
        TxtInchDB.Text = SqlSetting.InchDatabase
        TxtMMDB.Text = SqlSetting.MMDatabase
        TxtCommonDB.Text = SqlSetting.CommonDatabase
        ' The Integer is converted to Boolean implicitly, so any nonzero mode ticks the box.
        If SqlSetting.LibraryMode Then
            ChkUseSqlLibrary.Checked = True
        Else
            ChkUseSqlLibrary.Checked = False
        End If
    End Sub


    Private Sub CmdCancel_Click(sender As Object, e As EventArgs) Handles CmdCancel.Click
        ' For a modally shown form, setting a DialogResult other than None closes it.
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub
    ''' <summary>
    ''' Toggles all six connection inputs together; the checkbox itself stays enabled.
    ''' </summary>
    Private Sub EnableInputs(flag As Boolean)
        TxtServerName.Enabled = flag
        TxtLogin.Enabled = flag
        TxtPassword.Enabled = flag
        TxtInchDB.Enabled = flag
        TxtMMDB.Enabled = flag
        TxtCommonDB.Enabled = flag
    End Sub

End Class

''' <summary>
''' A dialog for choosing between a local library and a SQL Server library, and for editing the
''' server, login, password and three database names. On load it fills the controls from
''' GarsaVan.SqlSettings.GetSettings, and it closes at once if nothing is returned. The checkbox's
''' CheckedChanged handler turns the six text boxes on or off through EnableInputs. On OK it
''' validates the fields, builds a VESTMDToolsSqlSetting with the login and password encrypted, and
''' saves it. It then closes with DialogResult.OK.
''' </summary>
Public Class SelectLibrary

#Region " Declaration "

    Private Const DIALOGBOXCAPTION As String = "Select Library"

#End Region

#Region " Event "

    Private Sub Cmdok_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cmdok.Click

        ' The four blank checks run only in SQL mode, and Trim makes a whitespace-only entry count
        ' as blank; the first blank field gets focus and the dialog stays open.
        If ChkUseSqlLibrary.Checked AndAlso TxtServerName.Text.Trim() = "" Then
            MsgBox("Server Name cannot be blank", MsgBoxStyle.OkOnly, DIALOGBOXCAPTION)
            TxtServerName.Focus()
            Exit Sub
        End If

        If ChkUseSqlLibrary.Checked AndAlso TxtInchDB.Text.Trim() = "" Then
            MsgBox("Cavity Library (Inch) name cannot be blank", MsgBoxStyle.OkOnly, DIALOGBOXCAPTION)
            TxtInchDB.Focus()
            Exit Sub
        End If

        If ChkUseSqlLibrary.Checked AndAlso TxtMMDB.Text.Trim() = "" Then
            MsgBox("Cavity Library (Metric) name cannot be blank", MsgBoxStyle.OkOnly, DIALOGBOXCAPTION)
            TxtMMDB.Focus()
            Exit Sub
        End If

        If ChkUseSqlLibrary.Checked AndAlso TxtCommonDB.Text.Trim() = "" Then
            MsgBox("Miscellaneous Library name cannot be blank", MsgBoxStyle.OkOnly, DIALOGBOXCAPTION)
            TxtCommonDB.Focus()
            Exit Sub
        End If

        ' Every field is copied even when the SQL box is unchecked, so local mode keeps the server
        ' details; login and password pass through EncryptText, which turns blank input into an
        ' empty string rather than ciphertext.
        Dim sqlsetting As New VESTMDToolsSqlSetting()
        sqlsetting.DataSource = Trim(Me.TxtServerName.Text)
        sqlsetting.UserName = sqlsetting.EncryptText(Trim(Me.TxtLogin.Text))
        sqlsetting.Password = sqlsetting.EncryptText(Trim(Me.TxtPassword.Text))
        sqlsetting.InchDatabase = Trim(Me.TxtInchDB.Text)
        sqlsetting.MMDatabase = Trim(Me.TxtMMDB.Text)
        sqlsetting.CommonDatabase = Trim(Me.TxtCommonDB.Text)
        ' Assigning LibraryMode also sets Common_Data.UseSqlConnection through the property
        ' setter, so the shared flag changes here, before SaveSettings runs.
        If Me.ChkUseSqlLibrary.Checked = True Then
            sqlsetting.LibraryMode = CInt(VESTMDToolsSqlSetting.LIBRARY_MODE.USING_SQL_LIBRARY)
        Else
            sqlsetting.LibraryMode = CInt(VESTMDToolsSqlSetting.LIBRARY_MODE.LOCAL_LIBRARY)
        End If
        Dim settings As New GarsaVan.SqlSettings
        ' A failed save shows the exception message and returns without setting DialogResult,
        ' leaving the dialog open for another try.
        Try
            settings.SaveSettings(sqlsetting)
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, DIALOGBOXCAPTION)
            Exit Sub
        End Try

        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()

    End Sub

    Private Sub ChkUseSqlLibrary_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChkUseSqlLibrary.CheckedChanged
        If ChkUseSqlLibrary.Checked = True Then
            EnableInputs(True)
        Else
            EnableInputs(False)
        End If
    End Sub

    Private Sub ConfigComponentNPort_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim sqlsetting As New VESTMDToolsSqlSetting()
        Dim settings As New GarsaVan.SqlSettings
        ' The object created above is replaced by whatever GetSettings returns.
        sqlsetting = settings.GetSettings()

        If sqlsetting Is Nothing Then
            MsgBox("MDToolsSqlDBSettings.xml not found in the desired location." & vbCrLf & _
                "Cannot not apply MDTools Sql Server Library Settings", MsgBoxStyle.OkOnly, DIALOGBOXCAPTION)
            Me.Close()
            Exit Sub
        End If
        TxtServerName.Text = sqlsetting.DataSource
        TxtLogin.Text = sqlsetting.UserName
        TxtPassword.Text = sqlsetting.Password
        TxtInchDB.Text = sqlsetting.InchDatabase
        TxtMMDB.Text = sqlsetting.MMDatabase
        TxtCommonDB.Text = sqlsetting.CommonDatabase
        ' Any stored mode other than LOCAL_LIBRARY (0) counts as SQL mode, so a value such as 2
        ' still ticks the box; changing Checked raises CheckedChanged, which enables or disables
        ' the inputs.
        If sqlsetting.LibraryMode <> CInt(VESTMDToolsSqlSetting.LIBRARY_MODE.LOCAL_LIBRARY) Then
            ChkUseSqlLibrary.Checked = True
        Else
            ChkUseSqlLibrary.Checked = False
        End If
    End Sub

    Private Sub CmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdCancel.Click
        ' Setting DialogResult on a modal form closes it, so no explicit Close is needed; nothing
        ' is saved.
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

#End Region

#Region " Common Function "

    ''' <summary>
    ''' Toggles all six text boxes together; the checkbox and buttons stay enabled so the mode can
    ''' always be switched back.
    ''' </summary>
    Private Sub EnableInputs(ByVal flag As Boolean)
        TxtServerName.Enabled = flag
        TxtLogin.Enabled = flag
        TxtPassword.Enabled = flag
        TxtInchDB.Enabled = flag
        TxtMMDB.Enabled = flag
        TxtCommonDB.Enabled = flag
    End Sub

#End Region

End Class

' Lets the user pick where the MD tool library comes from: a folder path for the Access option or
' a SQL server with credentials and database names. LoadMDToolPath builds the cipher transforms
' and fills the form from the shared CommonFunc.oUtility settings, choosing a panel through the
' radio buttons. The radio button handler swaps panels and reloads the fields for the chosen
' source. SaveMDToolPath writes the fields back, encrypting user name and password, and saves the
' configuration. DecryptText and EncryptText rely on the transforms made in LoadMDToolPath, so it
' must run first; before that, both return an empty string.
Imports System.Windows.Forms.Design
Public Class MDToolsLibraryCtl
    ''' <summary>
    ''' Shared UTF-8 encoding used to turn text into bytes and back on both the encrypt and decrypt
    ''' paths.
    ''' </summary>
    Dim enc As New System.Text.UTF8Encoding
    ''' <summary>
    ''' Created once in LoadMDToolPath from the same key and IV, so text produced by EncryptText can
    ''' be read back by DecryptText.
    ''' </summary>
    Dim decryptor, encryptor As System.Security.Cryptography.ICryptoTransform

    Public Sub LoadMDToolPath()
        ' Replaces the shared utility instance; every setting read below comes from this new
        ' instance.
        CommonFunc.oUtility = New HyDrawCAD2024_Utility.CUtility
        ' Encryption key (placeholder, 32 bytes).
        Dim Key As Byte() = New Byte(31) {}
        ' Create an array of bytes for Initialization Vector (IV) (placeholder, 16 bytes). 
        ' This is the minimum required length: 
        ' if the IV is too short, an exception is raised. 
        Dim IV As Byte() = New Byte(15) {}
        ' A 32-byte key with a 16-byte IV matches Rijndael's default 128-bit block in CBC mode.
        Dim encryptDecrypt As New System.Security.Cryptography.RijndaelManaged
        encryptDecrypt.Mode = System.Security.Cryptography.CipherMode.CBC
        enc = New System.Text.UTF8Encoding
        encryptor = encryptDecrypt.CreateEncryptor(Key, IV)
        decryptor = encryptDecrypt.CreateDecryptor(Key, IV)
        ' Setting Checked raises CheckedChanged only when the value changes; the direct load call
        ' after it fills the fields even when the button was already checked.
        If CommonFunc.oUtility.UseMDToolsSQLLibrary Then
            rdbbtnMSSQL.Checked = True
            loadsqlmdtools()
        Else
            rdbbtnMSAcess.Checked = True
            loadaccessmdtools()
        End If
    End Sub
    Private Sub loadsqlmdtools()
        TextMDInch.Text = CommonFunc.oUtility.SQLInchMDToolDatabase
        TextMDMM.Text = CommonFunc.oUtility.SQLMMMDToolDatabase
        TextMDCommon.Text = CommonFunc.oUtility.SQLCommonMDToolDatabase
        ' Prefers the dedicated MD tools credentials. If any of the three is empty, it falls back
        ' to the general SQL credentials, which also need a component catalog. If neither set is
        ' complete, the text boxes keep whatever they held.
        If Not String.IsNullOrEmpty(CommonFunc.oUtility.MDToolsSQLPassword) And Not String.IsNullOrEmpty(CommonFunc.oUtility.MDToolsSQLServerName) And Not String.IsNullOrEmpty(CommonFunc.oUtility.MDToolsSQLUserName) Then
            ' User name and password are stored as Base64 ciphertext and decrypted here; the
            ' server name is stored as plain text. No catalog is named.
            Dim sConnectionString = "Provider=" & CommonFunc.oUtility.SQLProvider & ";Data Source=" & CommonFunc.oUtility.MDToolsSQLServerName & ";User ID=" & DecryptText(CommonFunc.oUtility.MDToolsSQLUserName) & ";Password=" & DecryptText(CommonFunc.oUtility.MDToolsSQLPassword) & ";"
            Dim connection As New System.Data.OleDb.OleDbConnection(sConnectionString)
            Try
                ' The connection is disposed in Finally whether or not Open succeeds. The outcome
                ' does not change what the boxes show.
                connection.Open()
            Catch ex As Exception

            Finally
                connection.Dispose()
                connection = Nothing
            End Try
            ' The boxes hold plain text, which SaveMDToolPath encrypts again on save.
            TxtMDToolsPwdSQL.Text = DecryptText(CommonFunc.oUtility.MDToolsSQLPassword)
            TxtMDToolsServerNameSQL.Text = CommonFunc.oUtility.MDToolsSQLServerName
            TxtMDToolsUserNameSQL.Text = DecryptText(CommonFunc.oUtility.MDToolsSQLUserName)
        ElseIf Not String.IsNullOrEmpty(CommonFunc.oUtility.SQLPassword) And Not String.IsNullOrEmpty(CommonFunc.oUtility.SQLServerName) And Not String.IsNullOrEmpty(CommonFunc.oUtility.SQLUserName) And Not String.IsNullOrEmpty(CommonFunc.oUtility.SQLComponentData) Then
            ' This fallback string adds Initial Catalog from the component data setting.
            Dim sConnectionString = "Provider=" & CommonFunc.oUtility.SQLProvider & ";Data Source=" & CommonFunc.oUtility.SQLServerName & ";Initial Catalog=" & CommonFunc.oUtility.SQLComponentData & ";User ID=" & DecryptText(CommonFunc.oUtility.SQLUserName) & ";Password=" & DecryptText(CommonFunc.oUtility.SQLPassword) & ";"
            Dim connection As New System.Data.OleDb.OleDbConnection(sConnectionString)
            Try
                connection.Open()
            Catch ex As Exception
            Finally
                connection.Dispose()
                connection = Nothing
            End Try
            ' General credentials shown here are written into the MD tools settings on the next
            ' save.
            TxtMDToolsPwdSQL.Text = DecryptText(CommonFunc.oUtility.SQLPassword)
            TxtMDToolsServerNameSQL.Text = CommonFunc.oUtility.SQLServerName
            TxtMDToolsUserNameSQL.Text = DecryptText(CommonFunc.oUtility.SQLUserName)
        End If
    End Sub
    Private Sub loadaccessmdtools()
        LblMDLib.Text = CommonFunc.resManager.GetString("LibraryPath")
        TextMDToolPath.Text = CommonFunc.oUtility.MDToolLibraryPath
        TextMDToolPath.Enabled = True
        MDToolPathBrowse.Visible = True
    End Sub
    Private Sub MDToolPathBrowse_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MDToolPathBrowse.Click
        '' Use fbdDialog to display location choices to user.
        FolderBrowserDialog1.Description = CommonFunc.resManager.GetString("SelectMdtoolsLibraryPath")
        ' The dialog starts at the typed path when there is one.
        If TextMDToolPath.Text <> String.Empty Then
            FolderBrowserDialog1.SelectedPath = TextMDToolPath.Text
        End If
        FolderBrowserDialog1.ShowNewFolderButton = False
        'Cancel button was clicked, or the window was closed.
        If FolderBrowserDialog1.ShowDialog(Me) = Windows.Forms.DialogResult.Cancel Then
            Exit Sub
        End If
        '' Display selected path to user.
        TextMDToolPath.Text = String.Empty
        TextMDToolPath.Text = FolderBrowserDialog1.SelectedPath
    End Sub
    Private Sub rdbbtnMSAcess_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdbbtnMSAcess.CheckedChanged
        ' With two radio buttons, the Else branch means SQL is selected. Its fields load before
        ' that panel becomes visible.
        If rdbbtnMSAcess.Checked Then
            PanelAccessMDTools.Visible = True
            PanelSQLMDTools.Visible = False
            PanelAccessMDTools.Dock = DockStyle.Fill
            loadaccessmdtools()
        Else
            loadsqlmdtools()
            PanelAccessMDTools.Visible = False
            PanelSQLMDTools.Visible = True
            PanelSQLMDTools.Dock = DockStyle.Fill
        End If
    End Sub
    ''' <summary>
    ''' Decodes the Base64 input, then reads the plaintext through a CryptoStream over the
    ''' decryptor. Invalid Base64, null input or a decryption error gives an empty string.
    ''' </summary>
    Public Function DecryptText(ByVal CpherText As String) As String
        Dim plainText As String
        Try
            ' Convert the ciphertext string into a byte array.
            Dim cipherText As Byte() = Convert.FromBase64String(CpherText)
            ' Create the stream. 
            Dim ms As New IO.MemoryStream(cipherText)
            ' Create the decoder to read from the stream. 
            Dim decStream As New System.Security.Cryptography.CryptoStream(ms, decryptor, System.Security.Cryptography.CryptoStreamMode.Read)
            ' The buffer is one byte longer than the ciphertext. Padded CBC plaintext is shorter
            ' than its ciphertext: 2 bytes of text fill one 16-byte block, so a 17-byte buffer is
            ' ample.
            Dim plaintextLong As Byte() = New Byte(cipherText.Length) {}
            ' i is the number of bytes Read reports, and only those bytes are decoded.
            Dim i As Integer = decStream.Read(plaintextLong, 0, plaintextLong.Length)
            ' Close both streams. 
            ms.Close()
            decStream.Close()
            ' Convert the byte array into a string and return.
            plainText = Me.enc.GetString(plaintextLong, 0, i)
        Catch ex As Exception
            plainText = ""
        End Try
        Return plainText
    End Function

    ''' <summary>
    ''' Turns the text into UTF-8 bytes, writes them through the encryptor into memory and returns
    ''' the ciphertext as Base64 so it can be stored as text. Any failure returns an empty string.
    ''' </summary>
    Private Function EncryptText(ByVal sPlainText As String) As String
        Dim cText As String
        Try
            'create the stream.
            Dim ms As New IO.MemoryStream
            'create the encoder to write to the steam
            Dim decStream As New System.Security.Cryptography.CryptoStream(ms, encryptor, System.Security.Cryptography.CryptoStreamMode.Write)
            'use the crypto stream to write the byte array to the stream.
            Dim plainBytes As Byte() = enc.GetBytes(sPlainText)
            decStream.Write(plainBytes, 0, plainBytes.Length)
            ' FlushFinalBlock pads and writes the last block; without it ms.ToArray would lack the
            ' final block and decryption would fail.
            decStream.FlushFinalBlock()
            'Convert the memory stream to a string...
            Dim strCipherText As String = Convert.ToBase64String(ms.ToArray)
            '...And close the streams
            ms.Close()
            decStream.Close()
            cText = strCipherText
        Catch ex As Exception
            cText = ""
        End Try
        Return cText
    End Function
    Public Sub SaveMDToolPath()
        Try
            CommonFunc.oUtility = New HyDrawCAD2024_Utility.CUtility
            ' For Access, only the path and flag change and the SQL settings stay as loaded. For
            ' SQL, user name and password are encrypted while the server and database names are
            ' stored as plain text.
            If rdbbtnMSAcess.Checked Then
                CommonFunc.oUtility.MDToolLibraryPath = TextMDToolPath.Text.Trim()
                CommonFunc.oUtility.UseMDToolsSQLLibrary = False
            Else
                CommonFunc.oUtility.MDToolsSQLPassword = EncryptText(TxtMDToolsPwdSQL.Text.Trim())
                CommonFunc.oUtility.MDToolsSQLServerName = TxtMDToolsServerNameSQL.Text.Trim()
                CommonFunc.oUtility.MDToolsSQLUserName = EncryptText(TxtMDToolsUserNameSQL.Text.Trim())
                CommonFunc.oUtility.SQLMMMDToolDatabase = TextMDMM.Text.Trim()
                CommonFunc.oUtility.SQLInchMDToolDatabase = TextMDInch.Text.Trim()
                CommonFunc.oUtility.SQLCommonMDToolDatabase = TextMDCommon.Text.Trim()
                CommonFunc.oUtility.UseMDToolsSQLLibrary = True
            End If
            ' Exceptions from any step above are caught below and go no further than this method.
            CommonFunc.oUtility.SaveConfigFile("")
        Catch ex As Exception
        End Try
    End Sub
End Class

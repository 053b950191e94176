Imports VestLocalization
''' <summary>
''' Lets the user choose between a library kept in Access files and one kept on SQL Server, and
''' collects the folders and login each needs. On load, stored values are read from a new CUtility
''' and shown only where the folder still exists on disk. The radio buttons switch which panel is
''' visible and resize the form for the screen DPI. The browse buttons fill a path and guess sibling
''' folders from its parent. OK runs the matching validator, for SQL also opens a test connection,
''' and only then writes the values through CUtility setters, with the user name and password passed
''' through EncryptText. The shared resManager must be set through SetResourceManager before the
''' form is constructed, because the constructor and every message use it.
''' </summary>
Public Class fSetLibrary
    ''' <summary>
    ''' Shared by every instance of the form and never assigned anywhere but SetResourceManager, so
    ''' it stays Nothing until that call.
    ''' </summary>
    Private Shared resManager As ResManager
    ''' <summary>
    ''' Must run before New; the constructor calls resManager.UpdateFromResourceFile, which throws
    ''' NullReferenceException while the field is Nothing.
    ''' </summary>
    Public Shared Sub SetResourceManager(ByVal oResourceManager As ResManager)

        resManager = oResourceManager

    End Sub
    ''' <summary>
    ''' Checks the Access paths in three passes: all three boxes non-blank, then all three folders
    ''' exist, then each holds its expected content. The data folder needs the .mdb file, the symbol
    ''' folder a "Miscellaneous Symbols" subfolder, and the sub-system folder
    ''' MenuData\SubsystemData.mdb. The first failure shows its message, focuses the offending box
    ''' and returns False, so later checks never run. Text is trimmed each time, so " C:\Lib\Data "
    ''' is tested as "C:\Lib\Data".
    ''' </summary>
    Private Function ValidateData() As Boolean
        If TextCompDataPath.Text.Trim = String.Empty Then
            MsgBox(resManager.GetString("ComponentDataPathIsBlank"), MsgBoxStyle.OkOnly, Me.Text)
            TextCompDataPath.Focus()
            Return False
        ElseIf TextLibraryDataPath.Text.Trim = String.Empty Then
            MsgBox(resManager.GetString("SymbolLibraryPathIsEmpty"), MsgBoxStyle.OkOnly, Me.Text)
            TextLibraryDataPath.Focus()
            Return False
        ElseIf TextStackDataPath.Text.Trim = String.Empty Then
            MsgBox(resManager.GetString("SubSystemsPathIsEmpty"), MsgBoxStyle.OkOnly, Me.Text)
            TextStackDataPath.Focus()
            Return False
        ElseIf IO.Directory.Exists(TextCompDataPath.Text.Trim) = False Then
            MsgBox(resManager.GetString("DataFolderDoesNotExist"), MsgBoxStyle.OkOnly, Me.Text)
            TextCompDataPath.Focus()
            Return False
        ElseIf IO.Directory.Exists(TextLibraryDataPath.Text.Trim) = False Then
            MsgBox(resManager.GetString("LibraryDataFolderDoesNotExist"), MsgBoxStyle.OkOnly, Me.Text)
            TextLibraryDataPath.Focus()
            Return False
        ElseIf IO.Directory.Exists(TextStackDataPath.Text.Trim) = False Then
            MsgBox(resManager.GetString("SubSystemsFolderDoesNotExist"), MsgBoxStyle.OkOnly, Me.Text)
            TextStackDataPath.Focus()
            Return False
        ElseIf IO.File.Exists(String.Concat(TextCompDataPath.Text.Trim, "\", "HyDrawData.mdb")) = False Then
            MsgBox(resManager.GetString("InvalidDataLibraryFolderDataFileDoesNotExist"), MsgBoxStyle.OkOnly, Me.Text)
            TextCompDataPath.Focus()
            Return False
        ElseIf IO.Directory.Exists(String.Concat(TextLibraryDataPath.Text.Trim, "\", "Miscellaneous Symbols")) = False Then
            MsgBox(resManager.GetString("InvalidSymbolLibraryFolderHyDrawSymbolsFolderDoesNotExist"), MsgBoxStyle.OkOnly, Me.Text)
            TextLibraryDataPath.Focus()
            Return False
        ElseIf IO.File.Exists(String.Concat(TextStackDataPath.Text.Trim, "\", "MenuData", "\", "SubsystemData.mdb")) = False Then
            MsgBox(resManager.GetString("InvalidSubSystemsFolderSubSystemDataDoesNotExist"), MsgBoxStyle.OkOnly, Me.Text)
            TextStackDataPath.Focus()
            Return False
        End If
        Return True
    End Function
    ''' <summary>
    ''' Checks the four SQL fields for blanks in the order server, user, password, database, then
    ''' checks each folder in turn for blank, existence and expected subfolder. Unlike ValidateData,
    ''' the symbol folder is fully checked before the sub-system folder is looked at. The password
    ''' is trimmed for the test, so a password made only of spaces counts as empty.
    ''' </summary>
    Private Function ValidateSQLData() As Boolean
        If TxtLocalServerNameSQL.Text.Trim() = String.Empty Then
            MsgBox(resManager.GetString("ServerNameIsEmpty"), MsgBoxStyle.OkOnly, Me.Text)
            TxtLocalServerNameSQL.Focus()
            Return False
        ElseIf TxtLocalUserNameSQL.Text.Trim() = String.Empty Then
            MsgBox(resManager.GetString("UserNameIsEmpty"), MsgBoxStyle.OkOnly, Me.Text)
            TxtLocalUserNameSQL.Focus()
            Return False
        ElseIf TxtLocalPwdSQL.Text.Trim() = String.Empty Then
            MsgBox(resManager.GetString("PasswordIsEmpty"), MsgBoxStyle.OkOnly, Me.Text)
            TxtLocalPwdSQL.Focus()
            Return False
        ElseIf TxtLocalDatabasenameSQL.Text.Trim() = String.Empty Then
            MsgBox(resManager.GetString("DatabaseNameIsEmpty"), MsgBoxStyle.OkOnly, Me.Text)
            TxtLocalDatabasenameSQL.Focus()
            Return False
        ElseIf TextLibraryDataPathSQL.Text.Trim = String.Empty Then
            MsgBox(resManager.GetString("SymbolLibraryPathIsEmpty"), MsgBoxStyle.OkOnly, Me.Text)
            TextLibraryDataPathSQL.Focus()
            Return False
        ElseIf IO.Directory.Exists(TextLibraryDataPathSQL.Text.Trim) = False Then
            MsgBox(resManager.GetString("SymbolLibraryFolderDoesNotExist"), MsgBoxStyle.OkOnly, Me.Text)
            TextLibraryDataPathSQL.Focus()
            Return False
        ElseIf IO.Directory.Exists(String.Concat(TextLibraryDataPathSQL.Text.Trim, "\", "Miscellaneous Symbols")) = False Then
            MsgBox(resManager.GetString("InvalidSymbolLibraryFolderHyDrawSymbolsFolderDoesNotExist"), MsgBoxStyle.OkOnly, Me.Text)
            TextLibraryDataPathSQL.Focus()
            Return False
        ElseIf TextStackDataPathSQL.Text.Trim = String.Empty Then
            MsgBox(resManager.GetString("SubSystemsPathIsEmpty"), MsgBoxStyle.OkOnly, Me.Text)
            TextStackDataPathSQL.Focus()
            Return False
        ElseIf IO.Directory.Exists(TextStackDataPathSQL.Text.Trim) = False Then
            MsgBox(resManager.GetString("SubSystemsFolderDoesNotExist"), MsgBoxStyle.OkOnly, Me.Text)
            TextStackDataPathSQL.Focus()
            Return False
        ElseIf IO.Directory.Exists(String.Concat(TextStackDataPathSQL.Text.Trim, "\", "Symbols")) = False Then
            ' This message is captioned with CommonFunc.msgCaption instead of the form's own
            ' title.
            MsgBox(resManager.GetString("InvalidSubSystemsFolderSubSystemDataDoesNotExist"), MsgBoxStyle.OkOnly, CommonFunc.msgCaption)
            TextStackDataPathSQL.Focus()
            Return False
        Else
            Return True
        End If
    End Function
    ''' <summary>
    ''' Writes nothing until validation, and for SQL the test connection, have passed; on any
    ''' failure the handler exits and the dialog stays open with the focus already moved by the
    ''' validator. Each branch sets both the active and the Local* properties on a fresh CUtility,
    ''' so the form itself keeps no copy of what was saved.
    ''' </summary>
    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        If rdbbtnMSAcessSetLib.Checked Then
            ' Every value is trimmed again when assigned, matching what ValidateData tested.
            If ValidateData() = False Then Exit Sub
            With New HyDrawCAD2024_Utility.CUtility()
                .DataPath = Trim(TextCompDataPath.Text)
                .SymbolLibraryPath = Trim(TextLibraryDataPath.Text)
                .SubSystemDataPath = Trim(TextStackDataPath.Text)

                .LocalDataPath = Trim(TextCompDataPath.Text)
                .LocalSymbolLibraryPath = Trim(TextLibraryDataPath.Text)
                .LocalSubSystemDataPath = Trim(TextStackDataPath.Text)

                ' BLank the SQL Connection
                .UseSQLLibrary = False
                ' Only the Access-branch flags are set here; the SQL properties are left
                ' untouched.
                .IsLocalData = True

            End With
        Else
            If ValidateSQLData() = False Then Exit Sub
            ' The connection is tested with the plain, trimmed credentials; encryption is applied
            ' only to what is stored.
            If Checkconnection(Trim(TxtLocalServerNameSQL.Text), Trim(TxtLocalDatabasenameSQL.Text), Trim(TxtLocalUserNameSQL.Text), Trim(TxtLocalPwdSQL.Text)) = False Then Exit Sub
            With New HyDrawCAD2024_Utility.CUtility()
                .SQLServerName = Trim(TxtLocalServerNameSQL.Text)
                ' If EncryptText throws internally it returns an empty string, and that empty
                ' string is what gets assigned.
                .SQLUserName = EncryptText(Trim(TxtLocalUserNameSQL.Text))
                .SQLPassword = EncryptText(Trim(TxtLocalPwdSQL.Text))

                .SQLSymbolLibrary = Trim(TextLibraryDataPathSQL.Text)
                .SQLSubSystemLibrary = Trim(TextStackDataPathSQL.Text)

                ' One database name feeds all three data properties, so component, geometry and
                ' main data are all taken from the same catalog.
                .SQLComponentData = Trim(TxtLocalDatabasenameSQL.Text)
                .SQLGeometryData = Trim(TxtLocalDatabasenameSQL.Text)
                .SQLHyDrawData = Trim(TxtLocalDatabasenameSQL.Text)

                .LocalSQLServerName = Trim(TxtLocalServerNameSQL.Text)
                .LocalSQLUserName = EncryptText(Trim(TxtLocalUserNameSQL.Text))
                .LocalSQLDatabase = Trim(TxtLocalDatabasenameSQL.Text)
                .LocalSQLPassword = EncryptText(Trim(TxtLocalPwdSQL.Text))

                .LocalSQLSymbolLibrary = Trim(TextLibraryDataPathSQL.Text)
                .LocalSQLSubSystemLibrary = Trim(TextStackDataPathSQL.Text)

                .UseSQLLibrary = True
                .IsSQLLocalData = True
            End With
        End If
        ' Reached only after the chosen branch has stored its values, so a caller that sees OK can
        ' rely on them having been set.
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()

    End Sub
    ''' <summary>
    ''' Builds an OLE DB connection string from CommonFunc.oUtility.SQLProvider and the four values,
    ''' opens it once as a test and disposes it without running any command. Any exception from Open
    ''' shows its message and returns False. The Finally block runs even after Return False, so the
    ''' connection is always disposed.
    ''' </summary>
    Private Shared Function Checkconnection(ByVal SQLServerName As String, ByVal SQlDatabase As String, ByVal SQLUserName As String, ByVal SQLPwds As String) As Boolean
        Dim oBuilder As New System.Data.OleDb.OleDbConnectionStringBuilder()
        oBuilder.Provider = CommonFunc.oUtility.SQLProvider
        oBuilder("Data Source") = SQLServerName
        oBuilder("Initial Catalog") = SQlDatabase
        oBuilder("User ID") = SQLUserName
        oBuilder("Password") = SQLPwds
        Dim sConnectionString As String = oBuilder.ConnectionString

        Dim oleConn As System.Data.OleDb.OleDbConnection = New System.Data.OleDb.OleDbConnection(sConnectionString)
        Try
            Try
                oleConn.Open()

            Catch rdEx As Exception
                ' Compares the whole server message exactly; for user "sa" only "Login failed for
                ' user 'sa'." gets the extra hint, and any other wording falls back to the plain
                ' message.
                If rdEx.Message.Equals("Login failed for user '" & SQLUserName & "'.") Then
                    MsgBox("Error : " & rdEx.Message & vbNewLine & "Either user name or password is incorrect. ")
                Else
                    MsgBox("Error : " & rdEx.Message)
                End If
                Return False
            End Try
        Finally
            oleConn.Dispose()
            oleConn = Nothing
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Also reachable by Esc, since the designer sets this button as the form's CancelButton.
    ''' </summary>
    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub
    ''' <summary>
    ''' Unlike the other two browse handlers, this one does not preload SelectedPath, and it
    ''' overwrites the symbol and sub-system boxes whenever the sibling folders exist, even if they
    ''' already hold text.
    ''' </summary>
    Private Sub CommandCompDataPathBrowse_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CommandCompDataPathBrowse.Click

        FolderBrowserDialog1.Description = resManager.GetString("SelectDataLibraryPath")
        If FolderBrowserDialog1.ShowDialog(Me) = Windows.Forms.DialogResult.Cancel Then Exit Sub
        TextCompDataPath.Text = FolderBrowserDialog1.SelectedPath
        Dim sLibraryPath As String = FolderBrowserDialog1.SelectedPath
        ' Keeps the parent folder with its trailing backslash: "C:\Lib\Data" has its last "\" at
        ' index 6, giving "C:\Lib\", so the siblings looked for are "C:\Lib\Symbol Library" and
        ' "C:\Lib\SubSystems".
        sLibraryPath = sLibraryPath.Substring(0, sLibraryPath.LastIndexOf("\") + 1)
        If IO.Directory.Exists(sLibraryPath & "Symbol Library") Then
            TextLibraryDataPath.Text = sLibraryPath & "Symbol Library"
        End If
        If IO.Directory.Exists(sLibraryPath & "SubSystems") Then
            TextStackDataPath.Text = sLibraryPath & "SubSystems"
        End If
    End Sub

    ''' <summary>
    ''' Starts the dialog at the current symbol path, then fills the data and sub-system boxes from
    ''' siblings of the chosen folder only if those boxes are blank, so paths the user typed are
    ''' never replaced.
    ''' </summary>
    Private Sub CommandLibraryDataPathBrowse_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CommandLibraryDataPathBrowse.Click

        FolderBrowserDialog1.Description = resManager.GetString("SelectSymbolLibraryPath")
        If TextLibraryDataPath.Text <> String.Empty Then
            FolderBrowserDialog1.SelectedPath = TextLibraryDataPath.Text
        End If
        If FolderBrowserDialog1.ShowDialog(Me) = Windows.Forms.DialogResult.Cancel Then Exit Sub
        Dim sLibraryPath As String = FolderBrowserDialog1.SelectedPath
        sLibraryPath = sLibraryPath.Substring(0, sLibraryPath.LastIndexOf("\") + 1)
        If TextStackDataPath.Text.Trim = String.Empty Then
            If IO.Directory.Exists(sLibraryPath & "SubSystems") Then
                TextStackDataPath.Text = sLibraryPath & "SubSystems"
            End If
        End If
        If TextCompDataPath.Text.Trim = String.Empty Then
            If IO.Directory.Exists(sLibraryPath & "Data") Then
                TextCompDataPath.Text = sLibraryPath & "Data"
            End If
        End If
        ' Set last, after the siblings have been derived from the same SelectedPath.
        TextLibraryDataPath.Text = FolderBrowserDialog1.SelectedPath
    End Sub


    ''' <summary>
    ''' Same pattern as the symbol browser: preload the current sub-system path, fill only blank
    ''' sibling boxes, then store the chosen folder.
    ''' </summary>
    Private Sub CommandStackDataPathBrowse_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CommandStackDataPathBrowse.Click

        FolderBrowserDialog1.Description = resManager.GetString("SelectSubSystemsPath")


        If TextStackDataPath.Text <> String.Empty Then
            FolderBrowserDialog1.SelectedPath = TextStackDataPath.Text
        End If
        If FolderBrowserDialog1.ShowDialog(Me) = Windows.Forms.DialogResult.Cancel Then Exit Sub
        Dim sLibraryPath As String = FolderBrowserDialog1.SelectedPath
        sLibraryPath = sLibraryPath.Substring(0, sLibraryPath.LastIndexOf("\") + 1)
        If TextLibraryDataPath.Text.Trim = String.Empty Then
            If IO.Directory.Exists(sLibraryPath & "Symbol Library") Then
                TextLibraryDataPath.Text = sLibraryPath & "Symbol Library"
            End If
        End If
        If TextCompDataPath.Text.Trim = String.Empty Then
            If IO.Directory.Exists(sLibraryPath & "Data") Then
                TextCompDataPath.Text = sLibraryPath & "Data"
            End If
        End If
        TextStackDataPath.Text = FolderBrowserDialog1.SelectedPath
    End Sub


    ''' <summary>
    ''' Encrypts with Rijndael in CBC mode using the same fixed key and IV as DataPathCtl,
    ''' MDToolsLibraryCtl and CryptoHelper, which read these values back, then returns the cipher bytes
    ''' as Base64. Because key and IV are fixed, the same input always gives the same output.
    ''' </summary>
    Private Function EncryptText(ByVal sPlainText As String) As String

        Try
            Dim sEncryptionKey() As Byte = New Byte(31) {}
            ' The IV must match the block size and the key must be a valid Rijndael key length;
            ' otherwise CreateEncryptor throws and the Catch returns an empty string.
            Dim sIV() As Byte = New Byte(15) {}
            Dim objRijndaelManaged As New System.Security.Cryptography.RijndaelManaged()
            objRijndaelManaged.Mode = System.Security.Cryptography.CipherMode.CBC
            ' Open the encripting engine
            Dim objUTF8Encoding As New System.Text.UTF8Encoding()
            Dim objICryptoTransform As System.Security.Cryptography.ICryptoTransform = objRijndaelManaged.CreateEncryptor(sEncryptionKey, sIV)
            Dim objMemoryStream As New System.IO.MemoryStream()
            Dim objCryptoStream As New System.Security.Cryptography.CryptoStream(objMemoryStream, objICryptoTransform, System.Security.Cryptography.CryptoStreamMode.Write)
            ' Plain text is UTF-8 encoded; with the default padding, "sa" becomes 2 bytes padded
            ' to one 16-byte block, which is 24 Base64 characters.
            Dim aryPlainBytes() As Byte = objUTF8Encoding.GetBytes(sPlainText)
            objCryptoStream.Write(aryPlainBytes, 0, aryPlainBytes.Length)
            ' Writes the padded final block into the memory stream; reading the stream before this
            ' would lose the last block.
            objCryptoStream.FlushFinalBlock()
            Dim sResult As String = System.Convert.ToBase64String(objMemoryStream.ToArray())

            objMemoryStream.Close()
            objCryptoStream.Close()

            Return sResult
        Catch ex As Exception
            Return String.Empty
        End Try

    End Function

    ''' <summary>
    ''' Fills the Access and SQL folder boxes only when the stored folder still exists, so a moved
    ''' library leaves its box blank. The SQL server, user and database boxes are not filled, so
    ''' they start empty each time the dialog opens. Setting the SQL radio raises CheckedChanged,
    ''' which runs VisiblePanle before the height is set again here.
    ''' </summary>
    Private Sub fOptions_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Scales the designer width for the screen DPI, e.g. 645 at 144 DPI becomes 967.5.
        Me.Width = ChangeDimValueAccordingToDPI(645, Me)
        Dim sUtility As New HyDrawCAD2024_Utility.CUtility()

        If IO.Directory.Exists(sUtility.DataPath) = True Then
            TextCompDataPath.Text = sUtility.DataPath
        End If
        If IO.Directory.Exists(sUtility.SubSystemDataPath) = True Then
            TextStackDataPath.Text = sUtility.SubSystemDataPath
        End If
        If IO.Directory.Exists(sUtility.SymbolLibraryPath) = True Then
            TextLibraryDataPath.Text = sUtility.SymbolLibraryPath
        End If
        If IO.Directory.Exists(sUtility.SQLSymbolLibrary) = True Then
            TextLibraryDataPathSQL.Text = sUtility.SQLSymbolLibrary
        End If
        If IO.Directory.Exists(sUtility.SQLSubSystemLibrary) = True Then
            TextStackDataPathSQL.Text = sUtility.SQLSubSystemLibrary
        End If
        If sUtility.UseSQLLibrary = True Then
            rdbbtnMSSQLSetLib.Checked = True
            Me.Height = ChangeDimValueAccordingToDPI(343, Me)
        Else
            rdbbtnMSAcessSetLib.Checked = True
            Me.Height = ChangeDimValueAccordingToDPI(299, Me)
        End If

        sUtility = Nothing

    End Sub
    ''' <summary>
    ''' InitializeComponent has to come first, because UpdateFromResourceFile works on Me.Controls,
    ''' which it creates.
    ''' </summary>
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        resManager.UpdateFromResourceFile(Me.Controls, Me.Text)
    End Sub
    Private Sub fSetLibrary_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown
        ' Runs on Shown, once the form has its final size, so the placement sees the DPI-scaled
        ' dimensions.
        HyDrawCAD2024_Utility.CUtility.GetFormLocationAsPerScreen(Me)
    End Sub

    ''' <summary>
    ''' Both radio handlers call VisiblePanle, so a switch runs it once for each button.
    ''' </summary>
    Private Sub rdbbtnMSAcessSetLib_CheckedChanged(sender As Object, e As EventArgs) Handles rdbbtnMSAcessSetLib.CheckedChanged
        VisiblePanle()

    End Sub

    Private Sub rdbbtnMSSQLSetLib_CheckedChanged(sender As Object, e As EventArgs) Handles rdbbtnMSSQLSetLib.CheckedChanged
        VisiblePanle()
    End Sub
    ''' <summary>
    ''' Decides only from rdbbtnMSSQLSetLib.Checked, so whichever call runs last sets the layout.
    ''' The visible panel is docked left inside Panel2, replacing its designer location, and the
    ''' height is scaled for DPI; at 120 DPI, 343 becomes 428.75 before it is converted to the
    ''' Integer Height.
    ''' </summary>
    Private Sub VisiblePanle()
        If rdbbtnMSSQLSetLib.Checked = True Then
            PnlMSSQL.Visible = True
            PnlMSAccess.Visible = False
            PnlMSSQL.Dock = DockStyle.Left
            Me.Height = ChangeDimValueAccordingToDPI(343, Me)
        Else
            PnlMSSQL.Visible = False
            PnlMSAccess.Visible = True
            PnlMSAccess.Dock = DockStyle.Left
            Me.Height = ChangeDimValueAccordingToDPI(299, Me)
        End If
    End Sub

    ''' <summary>
    ''' Starts at the current SQL symbol path, stores the chosen folder and, only if the sub-system
    ''' box is blank, fills it with a "SubSystems" sibling of the chosen folder.
    ''' </summary>
    Private Sub CommandLibraryDataPathBrowseSQL_Click(sender As Object, e As EventArgs) Handles CommandLibraryDataPathBrowseSQL.Click
        FolderBrowserDialog1.Description = resManager.GetString("SelectSymbolLibraryPath")
        FolderBrowserDialog1.ShowNewFolderButton = False
        If TextLibraryDataPathSQL.Text <> String.Empty Then
            FolderBrowserDialog1.SelectedPath = TextLibraryDataPathSQL.Text
        End If
        If FolderBrowserDialog1.ShowDialog(Me) = Windows.Forms.DialogResult.Cancel Then Exit Sub
        TextLibraryDataPathSQL.Text = String.Empty
        TextLibraryDataPathSQL.Text = FolderBrowserDialog1.SelectedPath
        Dim sLibraryPath As String = FolderBrowserDialog1.SelectedPath
        sLibraryPath = sLibraryPath.Substring(0, sLibraryPath.LastIndexOf("\") + 1)
        If TextStackDataPathSQL.Text.Trim = String.Empty Then
            If IO.Directory.Exists(sLibraryPath & "SubSystems") Then
                TextStackDataPathSQL.Text = sLibraryPath & "SubSystems"
            End If
        End If

    End Sub

    ''' <summary>
    ''' Mirror of the SQL symbol browser: stores the chosen sub-system folder and fills a blank
    ''' symbol box from a "Symbol Library" sibling.
    ''' </summary>
    Private Sub CommandStackDataPathBrowseSQL_Click(sender As Object, e As EventArgs) Handles CommandStackDataPathBrowseSQL.Click
        FolderBrowserDialog1.Description = resManager.GetString("SelectSubSystemsPath")
        FolderBrowserDialog1.ShowNewFolderButton = False
        If TextStackDataPathSQL.Text <> String.Empty Then
            FolderBrowserDialog1.SelectedPath = TextStackDataPathSQL.Text
        End If
        If FolderBrowserDialog1.ShowDialog(Me) = Windows.Forms.DialogResult.Cancel Then Exit Sub
        TextStackDataPathSQL.Text = String.Empty
        TextStackDataPathSQL.Text = FolderBrowserDialog1.SelectedPath
        Dim sLibraryPath As String = FolderBrowserDialog1.SelectedPath
        sLibraryPath = sLibraryPath.Substring(0, sLibraryPath.LastIndexOf("\") + 1)
        If TextLibraryDataPathSQL.Text.Trim = String.Empty Then
            If IO.Directory.Exists(sLibraryPath & "Symbol Library") Then
                TextLibraryDataPathSQL.Text = sLibraryPath & "Symbol Library"
            End If
        End If

    End Sub
    ''' <summary>
    ''' Scales a 96-DPI design value by the control's horizontal DPI: at 96 DPI the value is
    ''' unchanged, at 120 DPI 299 becomes 373.75. A Nothing control returns the value as given.
    ''' </summary>
    Public Shared Function ChangeDimValueAccordingToDPI(Value As Double, ByVal oControl As Control) As Double
        Try
            If Not oControl Is Nothing Then
                Dim g As Graphics = oControl.CreateGraphics()
                Dim screenScalingFactor As Double = g.DpiX / 96
                ChangeDimValueAccordingToDPI = Value * screenScalingFactor
                g.Dispose()
            Else
                ChangeDimValueAccordingToDPI = Value
            End If
        Catch ex As Exception

        End Try

    End Function
End Class

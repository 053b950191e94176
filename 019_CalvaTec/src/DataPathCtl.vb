' Lets the user choose where library data lives: either an Access-style set of three folders, or
' an SQL server connection. Each comes in a local or a corporate variant, and the choice is
' written back through CUtility objects. LoadDataPath fills the controls: it selects the radio
' buttons, copies the active SQL settings into the stored local or corporate slot when they
' differ, and then calls loadSQLLibraryPath and loadAccessLibraryPath. loadSQLLibraryPath also
' builds the encryptor and decryptor fields, so it must have run before SaveDataPath can encrypt
' SQL user names and passwords. ShowPanel shows the one of four panels that matches the two radio
' pairs, and the browse handlers fill related boxes by looking for Data, Symbol Library and
' SubSystems folders next to the chosen folder.
Imports System.IO


Public Class DataPathCtl

    ''' <summary>
    ''' Supplies localized strings. It is created in New, and every browse handler reads the dialog
    ''' description from it, so the handlers depend on the constructor having run.
    ''' </summary>
    Dim resManager As VestLocalization.ResManager
    ''' <summary>
    ''' Title for the error message boxes, read from resources in New; loadSQLLibraryPath uses its
    ''' own fixed title, In Load, instead.
    ''' </summary>
    Private msgCaption As String
    ''' <summary>
    ''' Converts between strings and UTF-8 bytes for EncryptText and DecryptText; loadSQLLibraryPath
    ''' replaces it with a fresh instance before building the transforms.
    ''' </summary>
    Private enc As New System.Text.UTF8Encoding()
    ''' <summary>
    ''' Built in loadSQLLibraryPath from the same key and IV as decryptor, so text written by
    ''' EncryptText can be read back by DecryptText; both are Nothing until that method runs.
    ''' </summary>
    Private encryptor As System.Security.Cryptography.ICryptoTransform
    Private decryptor As System.Security.Cryptography.ICryptoTransform
    ''' <summary>
    ''' Set by TextChanged on the corporate data path; cleared at the end of loadAccessLibraryPath
    ''' and after SaveDataPath runs its one-time update in the Access branch.
    ''' </summary>
    Public DataChanged As Boolean = False

    ''' <summary>
    ''' Each of the four radio buttons re-runs ShowPanel. A radio button raises CheckedChanged both
    ''' when it gains and when it loses its check, so ShowPanel can run twice per click; that does
    ''' no harm because it reads only the current state.
    ''' </summary>
    Private Sub RBtnLocal_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RBtnLocal.CheckedChanged
        ShowPanel()
    End Sub


    Private Sub RBtnCorporate_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RBtnCorporate.CheckedChanged

        ShowPanel()
    End Sub

    ''' <summary>
    ''' The Access and SQL buttons choose between the two pairs of panels that ShowPanel can show.
    ''' </summary>
    Private Sub rdbbtnMSAcess_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdbbtnMSAcess.CheckedChanged

        ShowPanel()
    End Sub

    Private Sub rdbbtnMSSQL_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdbbtnMSSQL.CheckedChanged
        ShowPanel()
    End Sub

    ''' <summary>
    ''' Maps the two radio pairs to one of four panels: the matching panel is made visible and
    ''' docked to fill the control, and the other three are hidden. For example, SQL with Corporate
    ''' shows PanelMSSQLCorporate. If either pair has no checked button, no branch matches and the
    ''' panels keep their previous visibility.
    ''' </summary>
    Private Function ShowPanel()
        If (rdbbtnMSAcess.Checked = True And RBtnCorporate.Checked = True) Then

            PanelMSAccessCorporate.Visible = True
            PanelMSAccessLocal.Visible = False
            PanelMSSQLCorporate.Visible = False
            PanelMSSQLLocal.Visible = False
            PanelMSAccessCorporate.Dock = DockStyle.Fill
        ElseIf (rdbbtnMSAcess.Checked = True And RBtnLocal.Checked = True) Then
            PanelMSAccessCorporate.Visible = False
            PanelMSAccessLocal.Visible = True
            PanelMSSQLCorporate.Visible = False
            PanelMSSQLLocal.Visible = False
            PanelMSAccessLocal.Dock = DockStyle.Fill
        ElseIf (rdbbtnMSSQL.Checked = True And RBtnCorporate.Checked = True) Then

            PanelMSAccessCorporate.Visible = False
            PanelMSAccessLocal.Visible = False
            PanelMSSQLCorporate.Visible = True
            PanelMSSQLLocal.Visible = False
            PanelMSSQLCorporate.Dock = DockStyle.Fill
        ElseIf (rdbbtnMSSQL.Checked = True And RBtnLocal.Checked = True) Then

            PanelMSAccessCorporate.Visible = False
            PanelMSAccessLocal.Visible = False
            PanelMSSQLCorporate.Visible = False
            PanelMSSQLLocal.Visible = True
            PanelMSSQLLocal.Dock = DockStyle.Fill
        End If
    End Function

    ''' <summary>
    ''' Browses for the corporate data folder, starting from the current value. It then fills both
    ''' related boxes from the chosen folder's parent. Unlike the symbol library and subsystem
    ''' buttons, it always overwrites them, and clears a box when the expected sibling folder does
    ''' not exist.
    ''' </summary>
    Private Sub BtnCorporateData_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnCorporateData.Click
        FolderBrowserDialog1.Description = resManager.GetString("SelectComponentDataPath") ' "Select Component Data path"
        If TextCorporateDataPath.Text <> String.Empty Then
            FolderBrowserDialog1.SelectedPath = TextCorporateDataPath.Text
        End If
        FolderBrowserDialog1.ShowNewFolderButton = False
        ' Only Cancel aborts; any other dialog result is treated as a confirmed selection.
        If FolderBrowserDialog1.ShowDialog(Me) = DialogResult.Cancel Then
            Return
        End If
        ' Passing through an empty value forces a text change, so TextChanged, and with it
        ' DataChanged, fires even when the same folder is picked again.
        TextCorporateDataPath.Text = String.Empty
        TextCorporateDataPath.Text = FolderBrowserDialog1.SelectedPath
        Dim sDirPath As String
        sDirPath = FolderBrowserDialog1.SelectedPath
        ' Keeps everything up to and including the last backslash, which is the parent folder with
        ' a trailing separator. For C:\Lib\Data the index is 6, giving C:\Lib\, so the siblings
        ' checked are C:\Lib\Symbol Library and C:\Lib\SubSystems. With no backslash, LastIndexOf
        ' returns -1 and the prefix is empty, so the bare relative names are checked.
        sDirPath = sDirPath.Substring(0, sDirPath.LastIndexOf("\") + 1)
        If System.IO.Directory.Exists(sDirPath & "Symbol Library") = True Then
            TextCorporateSymLibPath.Text = sDirPath & "Symbol Library"
        Else
            TextCorporateSymLibPath.Text = String.Empty
        End If
        If System.IO.Directory.Exists(sDirPath & "SubSystems") = True Then
            TextCorporateSubSysPath.Text = sDirPath & "SubSystems"
        Else
            TextCorporateSubSysPath.Text = String.Empty
        End If
    End Sub

    ''' <summary>
    ''' Browses for the corporate symbol library, starting from its current value or else from the
    ''' data path. Afterwards it fills only the SubSystems and Data boxes that are still blank,
    ''' using siblings of the chosen folder, so paths the user has already set are kept.
    ''' </summary>
    Private Sub BtnCorporateSymbolLibrary_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnCorporateSymbolLibrary.Click
        FolderBrowserDialog1.Description = resManager.GetString("SelectSymbolLibraryPath") '"Select Symbol Library path"
        FolderBrowserDialog1.ShowNewFolderButton = False

        If TextCorporateSymLibPath.Text <> String.Empty Then
            FolderBrowserDialog1.SelectedPath = TextCorporateSymLibPath.Text
        ElseIf TextCorporateDataPath.Text <> String.Empty Then
            FolderBrowserDialog1.SelectedPath = TextCorporateDataPath.Text
        End If

        If FolderBrowserDialog1.ShowDialog(Me) = DialogResult.Cancel Then
            Return
        End If
        TextCorporateSymLibPath.Text = String.Empty
        TextCorporateSymLibPath.Text = FolderBrowserDialog1.SelectedPath
        Dim sDirPath As String
        sDirPath = FolderBrowserDialog1.SelectedPath
        sDirPath = sDirPath.Substring(0, sDirPath.LastIndexOf("\") + 1)
        ' Trim makes a box that holds only spaces count as empty, so it gets filled.
        If TextCorporateSubSysPath.Text.Trim = String.Empty Then
            If System.IO.Directory.Exists(sDirPath & "SubSystems") = True Then
                TextCorporateSubSysPath.Text = sDirPath & "SubSystems"
            End If
        End If
        If TextCorporateDataPath.Text.Trim = String.Empty Then
            If System.IO.Directory.Exists(sDirPath & "Data") = True Then
                TextCorporateDataPath.Text = sDirPath & "Data"
            End If
        End If

    End Sub

    ''' <summary>
    ''' Same pattern as the symbol library button, but for SubSystems: Data and Symbol Library are
    ''' filled only when their boxes are blank and the sibling folder exists.
    ''' </summary>
    Private Sub BtnCorporateSubSystem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnCorporateSubSystem.Click
        FolderBrowserDialog1.Description = resManager.GetString("SelectSubSystemsPath") '"Select SubSystems path"
        FolderBrowserDialog1.ShowNewFolderButton = False
        If TextCorporateSubSysPath.Text <> String.Empty Then
            FolderBrowserDialog1.SelectedPath = TextCorporateSubSysPath.Text
        ElseIf TextCorporateDataPath.Text <> String.Empty Then
            FolderBrowserDialog1.SelectedPath = TextCorporateDataPath.Text
        End If

        If FolderBrowserDialog1.ShowDialog(Me) = DialogResult.Cancel Then
            Return
        End If
        TextCorporateSubSysPath.Text = String.Empty
        TextCorporateSubSysPath.Text = FolderBrowserDialog1.SelectedPath
        Dim sDirPath As String
        sDirPath = FolderBrowserDialog1.SelectedPath
        sDirPath = sDirPath.Substring(0, sDirPath.LastIndexOf("\") + 1)
        If TextCorporateDataPath.Text.Trim = String.Empty Then
            If System.IO.Directory.Exists(sDirPath & "Data") = True Then
                TextCorporateDataPath.Text = sDirPath & "Data"
            End If
        End If
        If TextCorporateSymLibPath.Text.Trim = String.Empty Then
            If System.IO.Directory.Exists(sDirPath & "Symbol Library") = True Then
                TextCorporateSymLibPath.Text = sDirPath & "Symbol Library"
            End If
        End If


    End Sub

    ''' <summary>
    ''' Local SQL symbol library browse. The dialog starts only from the box's own value, with no
    ''' fallback to another path, and afterwards only a blank SubSystems box is filled; there is no
    ''' Data lookup here.
    ''' </summary>
    Private Sub CommandLibraryDataPathBrowseSQL_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CommandLibraryDataPathBrowseSQL.Click
        FolderBrowserDialog1.Description = resManager.GetString("SelectSymbolLibraryPath") '"Select Symbol Library path"
        FolderBrowserDialog1.ShowNewFolderButton = False
        If TextLibraryDataPathSQL.Text <> String.Empty Then
            FolderBrowserDialog1.SelectedPath = TextLibraryDataPathSQL.Text
        End If
        If FolderBrowserDialog1.ShowDialog(Me) = DialogResult.Cancel Then
            Return
        End If
        TextLibraryDataPathSQL.Text = String.Empty
        TextLibraryDataPathSQL.Text = FolderBrowserDialog1.SelectedPath
        Dim sDirPath As String
        sDirPath = FolderBrowserDialog1.SelectedPath
        sDirPath = sDirPath.Substring(0, sDirPath.LastIndexOf("\") + 1)
        If TextStackDataPathSQL.Text.Trim = String.Empty Then
            If System.IO.Directory.Exists(sDirPath & "SubSystems") = True Then
                TextStackDataPathSQL.Text = sDirPath & "SubSystems"
            End If
        End If
    End Sub

    ''' <summary>
    ''' Local SQL subsystem browse: after a selection, only a blank symbol library box is filled
    ''' from a sibling Symbol Library folder.
    ''' </summary>
    Private Sub CommandStackDataPathBrowseSQL_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CommandStackDataPathBrowseSQL.Click
        FolderBrowserDialog1.Description = resManager.GetString("SelectSubSystemsPath") '"Select Subsystem path"
        FolderBrowserDialog1.ShowNewFolderButton = False
        If TextStackDataPathSQL.Text <> String.Empty Then
            FolderBrowserDialog1.SelectedPath = TextStackDataPathSQL.Text
        End If

        If FolderBrowserDialog1.ShowDialog(Me) = DialogResult.Cancel Then
            Return
        End If
        TextStackDataPathSQL.Text = String.Empty
        TextStackDataPathSQL.Text = FolderBrowserDialog1.SelectedPath
        Dim sDirPath As String
        sDirPath = FolderBrowserDialog1.SelectedPath
        sDirPath = sDirPath.Substring(0, sDirPath.LastIndexOf("\") + 1)
        If TextLibraryDataPathSQL.Text.Trim = String.Empty Then
            If System.IO.Directory.Exists(sDirPath & "Symbol Library") = True Then
                TextLibraryDataPathSQL.Text = sDirPath & "Symbol Library"
            End If
        End If
    End Sub

    ''' <summary>
    ''' Corporate SQL counterpart of the local SQL symbol library browse. It fills only a blank
    ''' corporate SubSystems box.
    ''' </summary>
    Private Sub BtnCorporateSymbolLibrarySQL_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnCorporateSymbolLibrarySQL.Click
        FolderBrowserDialog1.Description = resManager.GetString("SelectSymbolLibraryPath") '"Select Symbol Library path"
        FolderBrowserDialog1.ShowNewFolderButton = False
        If TextCorporateSymLibPathSQL.Text <> String.Empty Then
            FolderBrowserDialog1.SelectedPath = TextCorporateSymLibPathSQL.Text
        End If
        If FolderBrowserDialog1.ShowDialog(Me) = DialogResult.Cancel Then
            Return
        End If
        TextCorporateSymLibPathSQL.Text = String.Empty
        TextCorporateSymLibPathSQL.Text = FolderBrowserDialog1.SelectedPath
        Dim sDirPath As String
        sDirPath = FolderBrowserDialog1.SelectedPath
        sDirPath = sDirPath.Substring(0, sDirPath.LastIndexOf("\") + 1)
        If TextCorporateSubSysPathSQL.Text.Trim = String.Empty Then
            If System.IO.Directory.Exists(sDirPath & "SubSystems") = True Then
                TextCorporateSubSysPathSQL.Text = sDirPath & "SubSystems"
            End If
        End If

    End Sub

    ''' <summary>
    ''' Corporate SQL subsystem browse. It fills only a blank corporate symbol library box from a
    ''' sibling folder.
    ''' </summary>
    Private Sub BtnCorporateSubSystemSQL_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnCorporateSubSystemSQL.Click
        FolderBrowserDialog1.Description = resManager.GetString("SelectSubSystemsPath") '"Select SubSystems path"
        FolderBrowserDialog1.ShowNewFolderButton = False
        If TextCorporateSubSysPathSQL.Text <> String.Empty Then
            FolderBrowserDialog1.SelectedPath = TextCorporateSubSysPathSQL.Text
        End If

        If FolderBrowserDialog1.ShowDialog(Me) = DialogResult.Cancel Then
            Return
        End If
        TextCorporateSubSysPathSQL.Text = String.Empty
        TextCorporateSubSysPathSQL.Text = FolderBrowserDialog1.SelectedPath
        Dim sDirPath As String
        sDirPath = FolderBrowserDialog1.SelectedPath
        sDirPath = sDirPath.Substring(0, sDirPath.LastIndexOf("\") + 1)
        If TextCorporateSymLibPathSQL.Text.Trim = String.Empty Then
            If System.IO.Directory.Exists(sDirPath & "Symbol Library") = True Then
                TextCorporateSymLibPathSQL.Text = sDirPath & "Symbol Library"
            End If
        End If


    End Sub


    ''' <summary>
    ''' The designer controls must exist first, because the resource manager then walks Me.Controls
    ''' to replace their text and tooltips; msgCaption is read only after that.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        resManager = New VestLocalization.ResManager
        resManager.UpdateFromResourceFile(Me.Controls, Me.Text)
        resManager.UpdateToolTipFromResourseFile(Me.Controls, Me.ToolTipSettings)
        msgCaption = resManager.GetString("HyDrawOption") '"HyDraw - Options"

    End Sub

    Private Sub TextCompDataPath_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

        DataChanged = True

    End Sub

    ''' <summary>
    ''' Any change to the corporate data path marks the form dirty, including changes made by the
    ''' browse handlers and by loadAccessLibraryPath.
    ''' </summary>
    Private Sub TextCorporateDataPath_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextCorporateDataPath.TextChanged

        DataChanged = True

    End Sub
    ''' <summary>
    ''' Copies the six Access-mode folder paths and two permission flags from a fresh CUtility into
    ''' the controls. The Local/Corporate pair is set only when UseSQLLibrary is False, so this does
    ''' not undo what loadSQLLibraryPath chose in SQL mode.
    ''' </summary>
    Private Sub loadAccessLibraryPath()
        Dim opUtility As HyDrawCAD2024_Utility.CUtility = New HyDrawCAD2024_Utility.CUtility()
        'When the LocalDataPath is true the RadioButtonLocal is Check
        'When the LocalDataPath is false the RadioButtonCorporate is Check
        If opUtility.IsLocalData = True And opUtility.UseSQLLibrary = False Then
            Me.RBtnLocal.Checked = True
            Me.RBtnCorporate.Checked = False
        ElseIf opUtility.IsLocalData = False And opUtility.UseSQLLibrary = False Then
            Me.RBtnLocal.Checked = False
            Me.RBtnCorporate.Checked = True
        End If

        Me.TextCompDataPath.Text = opUtility.LocalDataPath
        Me.TextLibraryDataPath.Text = opUtility.LocalSymbolLibraryPath
        Me.TextStackDataPath.Text = opUtility.LocalSubSystemDataPath

        Me.TextCorporateDataPath.Text = opUtility.CorporateDataPath
        Me.TextCorporateSymLibPath.Text = opUtility.CorporateSymbolLibraryPath
        Me.TextCorporateSubSysPath.Text = opUtility.CorporateSubSystemDataPath

        ' The two permission checkboxes are loaded whichever variant is active, so switching
        ' variants on the form shows both stored flags.
        ChkIsLocalDataAccess.Checked = opUtility.IsLocalDataPermission
        ChkIsCorporateDataAccess.Checked = opUtility.IsCorporateDataPermission

        ' Filling TextCorporateDataPath above raised TextChanged and set DataChanged; resetting it
        ' here keeps loading from counting as a user edit.
        DataChanged = False
    End Sub
    ''' <summary>
    ''' Fills the SQL panels from a fresh CUtility and decrypts the stored user names and passwords.
    ''' As a side effect it creates the encryptor and decryptor that EncryptText and DecryptText use
    ''' later. Any exception is shown under the In Load title, and the controls after the failing
    ''' step stay unfilled.
    ''' </summary>
    Private Sub loadSQLLibraryPath()
        Try
            Dim opUtility As HyDrawCAD2024_Utility.CUtility = New HyDrawCAD2024_Utility.CUtility()

            'this is the key. It is exactly 32 bytes
            Dim keyIV() As Byte = New Byte(31) {}

            'this is the initialization vector of 16 bytes
            Dim shortVector() As Byte = New Byte(15) {}

            ' RijndaelManaged defaults to a 128-bit block and PKCS7 padding. In CBC mode the
            ' ciphertext therefore grows to the next multiple of 16 bytes above the plaintext
            ' length: 5 bytes become 16, and 16 bytes become 32.
            Dim myAlg As System.Security.Cryptography.RijndaelManaged = New System.Security.Cryptography.RijndaelManaged()
            myAlg.Mode = System.Security.Cryptography.CipherMode.CBC

            'create a UTF8encoding object to make a byte array from the data to encrypt

            enc = New System.Text.UTF8Encoding()

            'create an ICryptoTransform that can be used to encrypt or decrypt

            encryptor = myAlg.CreateEncryptor(keyIV, shortVector)
            ' Both transforms come from the same 32-byte key array and 16-byte IV array. That is
            ' what lets a value saved through EncryptText be read back through DecryptText by this
            ' same form.
            decryptor = myAlg.CreateDecryptor(keyIV, shortVector)
            ' Sets the Local/Corporate pair only in SQL mode; in Access mode loadAccessLibraryPath
            ' sets it instead.
            If opUtility.IsSQLLocalData = True And opUtility.UseSQLLibrary = True Then
                Me.RBtnLocal.Checked = True
                Me.RBtnCorporate.Checked = False
            ElseIf opUtility.IsSQLLocalData = False And opUtility.UseSQLLibrary = True Then
                Me.RBtnLocal.Checked = False
                Me.RBtnCorporate.Checked = True
            End If

            Me.ChkIsLocalDataSQL.Checked = opUtility.LocalSQLEnableLibraryModification
            Me.TxtLocalServerNameSQL.Text = opUtility.LocalSQLServerName
            Me.TxtLocalDatabasenameSQL.Text = opUtility.LocalSQLDatabase
            ' Blank stored values skip decryption and leave the box as it is. A non-blank value
            ' that cannot be decrypted comes back from DecryptText as an empty string.
            If opUtility.LocalSQLUserName.Trim <> "" Then
                Me.TxtLocalUserNameSQL.Text = DecryptText(opUtility.LocalSQLUserName)
            End If
            If opUtility.LocalSQLPassword.Trim <> "" Then
                Me.TxtLocalPwdSQL.Text = DecryptText(opUtility.LocalSQLPassword)
            End If

            ' The SQL library paths are stored as plain text; only user names and passwords go
            ' through the cipher.
            Me.TextLibraryDataPathSQL.Text = opUtility.LocalSQLSymbolLibrary
            Me.TextStackDataPathSQL.Text = opUtility.LocalSQLSubSystemLibrary


            Me.ChkIsCorporateDataSQL.Checked = opUtility.CorporateSQLEnableLibraryModification
            Me.TxtCorporateServerNameSQL.Text = opUtility.CorporateSQLServerName
            Me.TxtCorporateDatabasenameSQL.Text = opUtility.CorporateSQLDatabase

            ' Same rule as for the local slot: only non-blank stored credentials are decrypted
            ' into the corporate boxes.
            If opUtility.CorporateSQLUserName.Trim <> "" Then
                Me.TxtCorporateUserNameSQL.Text = DecryptText(opUtility.CorporateSQLUserName)
            End If
            If opUtility.CorporateSQLPassword.Trim <> "" Then
                Me.TxtCorporatePwdSQL.Text = DecryptText(opUtility.CorporateSQLPassword)
            End If

            Me.TextCorporateSymLibPathSQL.Text = opUtility.CorporateSQLSymbolLibrary
            Me.TextCorporateSubSysPathSQL.Text = opUtility.CorporateSQLSubSystemLibrary

        Catch Excep As Exception
            MsgBox(Excep.Message, , "In Load")
        End Try
    End Sub
    ''' <summary>
    ''' Returns True only when all seven active SQL settings (server, user, password, database, both
    ''' library paths and the modification flag) equal the stored local slot, or the corporate slot
    ''' when IsSQLLocaldata is False. The first mismatch returns False. User name and password are
    ''' compared in their stored form, without decrypting.
    ''' </summary>
    Private Function CheckMigrate(ByVal IsSQLLocaldata As Boolean, ByVal oUtil As HyDrawCAD2024_Utility.CUtility) As Boolean
        If IsSQLLocaldata = True Then
            If oUtil.SQLServerName <> oUtil.LocalSQLServerName Then Return False
            If oUtil.SQLUserName <> oUtil.LocalSQLUserName Then Return False
            If oUtil.SQLPassword <> oUtil.LocalSQLPassword Then Return False
            If oUtil.SQLComponentData <> oUtil.LocalSQLDatabase Then Return False
            If oUtil.SubSystemDataPath <> oUtil.LocalSQLSubSystemLibrary Then Return False
            If oUtil.SQLSymbolLibrary <> oUtil.LocalSQLSymbolLibrary Then Return False
            If oUtil.SQLEnableLibraryModification <> oUtil.LocalSQLEnableLibraryModification Then Return False
        Else
            If oUtil.SQLServerName <> oUtil.CorporateSQLServerName Then Return False
            If oUtil.SQLUserName <> oUtil.CorporateSQLUserName Then Return False
            If oUtil.SQLPassword <> oUtil.CorporateSQLPassword Then Return False
            If oUtil.SQLComponentData <> oUtil.CorporateSQLDatabase Then Return False
            If oUtil.SubSystemDataPath <> oUtil.CorporateSQLSubSystemLibrary Then Return False
            If oUtil.SQLSymbolLibrary <> oUtil.CorporateSQLSymbolLibrary Then Return False
            If oUtil.SQLEnableLibraryModification <> oUtil.CorporateSQLEnableLibraryModification Then Return False
        End If
        Return True
    End Function
    ''' <summary>
    ''' Copies the seven active SQL settings into the local slot, or the corporate slot when the
    ''' flag is False, on a fresh CUtility. It also records which slot is active and writes the
    ''' config file. Errors are reported with msgCaption.
    ''' </summary>
    Private Sub CopyFromSQLtoLocal(ByVal IsSQLlocaldata As Boolean)
        Try
            Dim opUtility As HyDrawCAD2024_Utility.CUtility = New HyDrawCAD2024_Utility.CUtility()
            If IsSQLlocaldata Then
                opUtility.LocalSQLServerName = opUtility.SQLServerName
                opUtility.LocalSQLUserName = opUtility.SQLUserName
                opUtility.LocalSQLPassword = opUtility.SQLPassword
                opUtility.LocalSQLDatabase = opUtility.SQLComponentData
                opUtility.LocalSQLSubSystemLibrary = opUtility.SubSystemDataPath
                opUtility.LocalSQLSymbolLibrary = opUtility.SQLSymbolLibrary
                opUtility.LocalSQLEnableLibraryModification = opUtility.SQLEnableLibraryModification
                opUtility.IsSQLLocalData = True
            Else
                opUtility.CorporateSQLServerName = opUtility.SQLServerName
                opUtility.CorporateSQLUserName = opUtility.SQLUserName
                opUtility.CorporateSQLPassword = opUtility.SQLPassword
                opUtility.CorporateSQLDatabase = opUtility.SQLComponentData
                opUtility.CorporateSQLSubSystemLibrary = opUtility.SubSystemDataPath
                opUtility.CorporateSQLSymbolLibrary = opUtility.SQLSymbolLibrary
                opUtility.CorporateSQLEnableLibraryModification = opUtility.SQLEnableLibraryModification
                opUtility.IsSQLLocalData = False
            End If
            opUtility.SaveConfigFile("")
            opUtility = Nothing
        Catch Ex As Exception
            MsgBox(Ex.Message, , msgCaption)
        End Try
    End Sub

    ''' <summary>
    ''' Entry point for filling the control. It checks the radio buttons from UseSQLLibrary and the
    ''' local flag. In SQL mode, when CheckMigrate finds a difference, it first copies the active
    ''' SQL settings into the matching slot and saves them. Both loaders then run, which also
    ''' prepares the encryption that SaveDataPath needs later.
    ''' </summary>
    Public Sub LoadDataPath()
        Try
            Dim opUtility As HyDrawCAD2024_Utility.CUtility = New HyDrawCAD2024_Utility.CUtility()
            If opUtility.UseSQLLibrary = True Then
                ' Checking these radio buttons raises CheckedChanged, so ShowPanel has already
                ' shown the right panel before any text is loaded.
                Me.rdbbtnMSSQL.Checked = True
                If opUtility.IsSQLLocalData = True Then
                    Me.RBtnLocal.Checked = True
                Else
                    Me.RBtnCorporate.Checked = True
                End If
                ' For example, with IsSQLLocalData True and SQLServerName different from
                ' LocalSQLServerName, CheckMigrate returns False and the local slot is overwritten
                ' with the active values.
                If CheckMigrate(opUtility.IsSQLLocalData, opUtility) = False Then 'Copy from SQL to Local.
                    CopyFromSQLtoLocal(opUtility.IsSQLLocalData)
                End If
            Else
                Me.rdbbtnMSAcess.Checked = True
                If opUtility.IsLocalData = True Then
                    Me.RBtnLocal.Checked = True
                Else
                    Me.RBtnCorporate.Checked = True
                End If
            End If

            ' loadSQLLibraryPath runs first and creates the crypto transforms. Each loader sets
            ' the radio pair only for its own mode, so the second loader does not override the
            ' first.
            Call loadSQLLibraryPath()
            Call loadAccessLibraryPath()

            opUtility = Nothing

        Catch Ex As Exception
            MsgBox(Ex.Message, , msgCaption)
        End Try
    End Sub


    ''' <summary>
    ''' Runs before SaveDataPath overwrites oUtility and decides whether the Access-mode data source
    ''' is about to change. A switch between local and corporate counts as a change. Otherwise the
    ''' three folder paths of the current variant are compared with the trimmed box text. On a
    ''' change the two dispose calls run. Exceptions are swallowed so that saving carries on.
    ''' </summary>
    Private Sub DisposeDataObjectOnLibraryChange()
        Try
            Dim bIsChanged As Boolean = False

            ' True when the variant selected on the form matches the stored one, so only the paths
            ' need comparing.
            If oUtility.IsLocalData = RBtnLocal.Checked Then
                If oUtility.IsLocalData = True Then
                    ' Example: a stored LocalDataPath of C:\A\Data and a box holding " C:\A\Data "
                    ' compare equal after Trim, so nothing is disposed.
                    If oUtility.LocalDataPath <> TextCompDataPath.Text.Trim Then
                        bIsChanged = True
                    ElseIf oUtility.LocalSymbolLibraryPath <> TextLibraryDataPath.Text.Trim Then
                        bIsChanged = True
                    ElseIf oUtility.LocalSubSystemDataPath <> TextStackDataPath.Text.Trim Then
                        bIsChanged = True
                    End If
                Else
                    If oUtility.CorporateDataPath <> TextCorporateDataPath.Text.Trim Then
                        bIsChanged = True
                    ElseIf oUtility.CorporateSymbolLibraryPath <> TextCorporateSymLibPath.Text.Trim Then
                        bIsChanged = True
                    ElseIf oUtility.CorporateSubSystemDataPath <> TextCorporateSubSysPath.Text.Trim Then
                        bIsChanged = True
                    End If
                End If
            Else
                bIsChanged = True
            End If

            If bIsChanged Then
                Call DisposeComponentDataObject()
                Call DisposeHyDrawGenData()
            End If

        Catch Ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Writes the form's choices into oUtility. DisposeDataObjectOnLibraryChange must run first
    ''' because it compares against the values about to be replaced. UseSQLLibrary is reset to False
    ''' and set back to True only in the SQL branch. Encrypting credentials needs LoadDataPath to
    ''' have run; any exception is shown with msgCaption.
    ''' </summary>
    Public Sub SaveDataPath()
        Try
            Call DisposeDataObjectOnLibraryChange()
            oUtility.UseSQLLibrary = False
            If rdbbtnMSAcess.Checked = True Then 'if it is MS Access type
                If RBtnLocal.Checked = True Then

                    oUtility.LocalDataPath = TextCompDataPath.Text.Trim
                    oUtility.LocalSymbolLibraryPath = TextLibraryDataPath.Text.Trim
                    oUtility.LocalSubSystemDataPath = TextStackDataPath.Text.Trim

                Else

                    oUtility.CorporateDataPath = Me.TextCorporateDataPath.Text.Trim
                    oUtility.CorporateSymbolLibraryPath = Me.TextCorporateSymLibPath.Text.Trim
                    oUtility.CorporateSubSystemDataPath = Me.TextCorporateSubSysPath.Text.Trim

                End If
                ' The update runs once per edit of the corporate data path and then clears the
                ' flag. It is passed oUtility's local data and subsystem paths whichever variant
                ' is selected.
                If DataChanged = True Then
                    UpdatesForCAD2018(oUtility.LocalDataPath, oUtility.LocalSubSystemDataPath)
                    DataChanged = False
                End If


                ' Records the active variant only after both path sets are stored, so the two
                ' assignments above do not depend on it.
                If RBtnLocal.Checked = True Then
                    oUtility.IsLocalData = True
                Else
                    oUtility.IsLocalData = False
                End If

                oUtility.IsLocalDataPermission = ChkIsLocalDataAccess.Checked
                oUtility.IsCorporateDataPermission = ChkIsCorporateDataAccess.Checked

            ElseIf rdbbtnMSSQL.Checked = True Then 'if it is MS SQL type

                oUtility.UseSQLLibrary = True

                If RBtnLocal.Checked = True Then
                    oUtility.LocalSQLEnableLibraryModification = ChkIsLocalDataSQL.Checked
                    oUtility.LocalSQLSymbolLibrary = TextLibraryDataPathSQL.Text.Trim()
                    oUtility.LocalSQLSubSystemLibrary = TextStackDataPathSQL.Text.Trim()
                    oUtility.LocalSQLDatabase = TxtLocalDatabasenameSQL.Text.Trim()
                    oUtility.LocalSQLServerName = TxtLocalServerNameSQL.Text.Trim()
                    ' Whitespace-only entries are stored as empty. Otherwise the untrimmed text is
                    ' encrypted, so leading and trailing spaces survive the round trip. For
                    ' example, the 5-byte user1 encrypts to one 16-byte block and is stored as a
                    ' 24-character Base64 string.
                    If TxtLocalUserNameSQL.Text.Trim <> String.Empty Then
                        oUtility.LocalSQLUserName = EncryptText(TxtLocalUserNameSQL.Text)
                    Else
                        oUtility.LocalSQLUserName = String.Empty
                    End If
                    If TxtLocalPwdSQL.Text.Trim <> String.Empty Then
                        oUtility.LocalSQLPassword = EncryptText(TxtLocalPwdSQL.Text)
                    Else
                        oUtility.LocalSQLPassword = String.Empty
                    End If
                    oUtility.IsSQLLocalData = True
                Else
                    ' The corporate branch mirrors the local one field for field, and marks the
                    ' corporate slot as active.
                    oUtility.CorporateSQLEnableLibraryModification = ChkIsCorporateDataSQL.Checked
                    oUtility.CorporateSQLSymbolLibrary = TextCorporateSymLibPathSQL.Text.Trim()
                    oUtility.CorporateSQLSubSystemLibrary = TextCorporateSubSysPathSQL.Text.Trim()
                    oUtility.CorporateSQLDatabase = TxtCorporateDatabasenameSQL.Text.Trim()
                    oUtility.CorporateSQLServerName = TxtCorporateServerNameSQL.Text.Trim()
                    If TxtCorporateUserNameSQL.Text.Trim <> String.Empty Then
                        oUtility.CorporateSQLUserName = EncryptText(TxtCorporateUserNameSQL.Text)
                    Else
                        oUtility.CorporateSQLUserName = String.Empty
                    End If
                    If TxtCorporatePwdSQL.Text.Trim <> String.Empty Then
                        oUtility.CorporateSQLPassword = EncryptText(TxtCorporatePwdSQL.Text)
                    Else
                        oUtility.CorporateSQLPassword = String.Empty
                    End If
                    oUtility.IsSQLLocalData = False
                End If

                oUtility.SaveConfigFile("") 'Save to the config file

            End If
        Catch Ex As Exception
            MsgBox(Ex.Message, , msgCaption)
        End Try
    End Sub

    ''' <summary>
    ''' UTF-8 encodes the text and pushes it through the shared encryptor, using a CryptoStream over
    ''' a memory stream. The result is returned as Base64 so it can be kept in a text setting.
    ''' </summary>
    Private Function EncryptText(ByVal sPlainText As String) As String
        Dim plainText() As Byte = enc.GetBytes(sPlainText)

        'this is the encrypted data
        Dim encdata() As Byte

        'create a memory stream to receive the encrypted data
        Dim msEncrypt As System.IO.MemoryStream = New System.IO.MemoryStream()
        'create a CryptoStream ti receive the encrypted data

        Dim csEncrypt As System.Security.Cryptography.CryptoStream = New System.Security.Cryptography.CryptoStream(msEncrypt, encryptor, System.Security.Cryptography.CryptoStreamMode.Write)

        'encrypt the data by writing the data into the CryptoStream
        csEncrypt.Write(plainText, 0, plainText.Length)

        'need to indicate through FlushFinalBlock when the data is done being encrypted
        csEncrypt.FlushFinalBlock()

        '"pull out" the encrypted data from the memory stream
        encdata = msEncrypt.ToArray()
        'the encrypted data is stored in encdata. The encrypted data can be used in many file formats
        'and be manipulated by many different encodings, but bytes is the lowest common denominator

        'to display the encrypted data, store it in a string using the "To64BaseString" method of the "Convert" class.
        'this method converts an array of bytes to a base 64 string that can be used as a string to pass to other
        'encodings, save in databases, or send over a wire
        Dim scipherText As String = System.Convert.ToBase64String(encdata)

        ' The streams are closed only after ToArray has copied out the bytes, which include the
        ' padded final block written by FlushFinalBlock.
        msEncrypt.Close()
        csEncrypt.Close()

        Return scipherText

    End Function
    ''' <summary>
    ''' Reverses EncryptText: it Base64-decodes the text, reads it through the shared decryptor, and
    ''' UTF-8 decodes only the bytes actually read. Any failure, such as input that is not Base64 or
    ''' does not decrypt with the current transform, returns an empty string instead of throwing.
    ''' </summary>
    Public Function DecryptText(ByVal CpherText As String) As String

        'decryption is pretty easy now that we have done the encryption. All we have to do is decode the base 64 string
        'to an array of bytes to pass to the decryption function. The rest is much like the encryption function

        Try


            Dim plainData() As Byte = System.Convert.FromBase64String(CpherText)
            Dim msDecrypt As System.IO.MemoryStream = New System.IO.MemoryStream(plainData)
            Dim csDecrypt As System.Security.Cryptography.CryptoStream = New System.Security.Cryptography.CryptoStream(msDecrypt, decryptor, System.Security.Cryptography.CryptoStreamMode.Read)

            ' VB array bounds make this buffer plainData.Length + 1 bytes. That is enough because
            ' padding always makes the ciphertext longer than the plaintext. For example, 16
            ' cipher bytes give a 17-byte buffer and a read count of 5 for user1.
            Dim plainText(plainData.Length) As Byte
            Dim plainCount As Integer = csDecrypt.Read(plainText, 0, plainText.Length)
            msDecrypt.Close()
            csDecrypt.Close()
            ' Only the first plainCount bytes are decoded, so the unused tail of the buffer adds
            ' no characters.
            Return enc.GetString(plainText, 0, plainCount)

        Catch
            Return String.Empty
        End Try

    End Function

    ''' <summary>
    ''' Local Access counterpart of the corporate data browse. After a data folder is picked, both
    ''' the symbol library and SubSystems boxes are overwritten from its parent, or cleared when the
    ''' sibling is missing.
    ''' </summary>
    Private Sub CommandCompDataPathBrowse_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CommandCompDataPathBrowse.Click
        FolderBrowserDialog1.Description = resManager.GetString("SelectComponentDataPath") ' "Select Component Data path"
        If TextCompDataPath.Text <> String.Empty Then
            FolderBrowserDialog1.SelectedPath = TextCompDataPath.Text
        End If
        FolderBrowserDialog1.ShowNewFolderButton = False
        If FolderBrowserDialog1.ShowDialog(Me) = DialogResult.Cancel Then
            Return
        End If
        TextCompDataPath.Text = String.Empty
        TextCompDataPath.Text = FolderBrowserDialog1.SelectedPath
        Dim sDirPath As String
        sDirPath = FolderBrowserDialog1.SelectedPath
        sDirPath = sDirPath.Substring(0, sDirPath.LastIndexOf("\") + 1)
        If System.IO.Directory.Exists(sDirPath & "Symbol Library") = True Then
            TextLibraryDataPath.Text = sDirPath & "Symbol Library"
        Else
            TextLibraryDataPath.Text = String.Empty
        End If
        If System.IO.Directory.Exists(sDirPath & "SubSystems") = True Then
            TextStackDataPath.Text = sDirPath & "SubSystems"
        Else
            TextStackDataPath.Text = String.Empty
        End If
    End Sub

    ''' <summary>
    ''' Local Access symbol library browse. It starts from the library path or else from the data
    ''' path, and afterwards fills only a blank SubSystems box and a blank data box from siblings.
    ''' </summary>
    Private Sub CommandLibraryDataPathBrowse_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CommandLibraryDataPathBrowse.Click
        FolderBrowserDialog1.Description = resManager.GetString("SelectSymbolLibraryPath") '"Select Symbol Library path"
        FolderBrowserDialog1.ShowNewFolderButton = False
        If TextLibraryDataPath.Text <> String.Empty Then
            FolderBrowserDialog1.SelectedPath = TextLibraryDataPath.Text
        ElseIf TextCompDataPath.Text <> String.Empty Then
            FolderBrowserDialog1.SelectedPath = TextCompDataPath.Text
        End If
        If FolderBrowserDialog1.ShowDialog(Me) = DialogResult.Cancel Then
            Return
        End If
        TextLibraryDataPath.Text = String.Empty
        TextLibraryDataPath.Text = FolderBrowserDialog1.SelectedPath
        Dim sDirPath As String
        sDirPath = FolderBrowserDialog1.SelectedPath
        sDirPath = sDirPath.Substring(0, sDirPath.LastIndexOf("\") + 1)
        If TextStackDataPath.Text.Trim = String.Empty Then
            If System.IO.Directory.Exists(sDirPath & "SubSystems") = True Then
                TextStackDataPath.Text = sDirPath & "SubSystems"
            End If
        End If
        If TextCompDataPath.Text.Trim = String.Empty Then
            If System.IO.Directory.Exists(sDirPath & "Data") = True Then
                TextCompDataPath.Text = sDirPath & "Data"
            End If
        End If

    End Sub

    ''' <summary>
    ''' Local Access subsystem browse. Only a blank symbol library box and a blank data box are
    ''' filled from siblings of the chosen folder's parent.
    ''' </summary>
    Private Sub CommandStackDataPathBrowse_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CommandStackDataPathBrowse.Click
        FolderBrowserDialog1.Description = resManager.GetString("SelectSubSystemsPath") '"Select Subsystem path"
        FolderBrowserDialog1.ShowNewFolderButton = False
        If TextStackDataPath.Text <> String.Empty Then
            FolderBrowserDialog1.SelectedPath = TextStackDataPath.Text
        ElseIf TextCompDataPath.Text <> String.Empty Then
            FolderBrowserDialog1.SelectedPath = TextCompDataPath.Text
        End If

        If FolderBrowserDialog1.ShowDialog(Me) = DialogResult.Cancel Then
            Return
        End If
        TextStackDataPath.Text = String.Empty
        TextStackDataPath.Text = FolderBrowserDialog1.SelectedPath
        Dim sDirPath As String
        sDirPath = FolderBrowserDialog1.SelectedPath
        ' Same parent derivation as the other handlers: for D:\Lib\SubSystems the prefix is
        ' D:\Lib\, so D:\Lib\Symbol Library and D:\Lib\Data are the folders checked.
        sDirPath = sDirPath.Substring(0, sDirPath.LastIndexOf("\") + 1)
        If TextLibraryDataPath.Text.Trim = String.Empty Then
            If System.IO.Directory.Exists(sDirPath & "Symbol Library") = True Then
                TextLibraryDataPath.Text = sDirPath & "Symbol Library"
            End If
        End If
        If TextCompDataPath.Text.Trim = String.Empty Then
            If System.IO.Directory.Exists(sDirPath & "Data") = True Then
                TextCompDataPath.Text = sDirPath & "Data"
            End If
        End If


    End Sub
End Class

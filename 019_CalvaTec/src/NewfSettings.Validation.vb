Imports System.IO
Imports System.Data
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Colors
Imports System.Drawing
Imports HyDrawCAD.Data.Interface
Imports HyDrawCAD.CommonData
Imports HyDrawCAD.Tools
Imports HyDrawCAD
Imports HyDrawCAD.Forms.DataReport
Imports HyDrawCAD.Common

Partial Public Class NewfSettings
    Inherits System.Windows.Forms.Form

#Region "Validate Data"


    ''' <summary>
    ''' Checks the data source settings in a fixed order and stops at the first failure. It shows a
    ''' localized message, moves focus to the field at fault and returns False. The branch is chosen
    ''' first by SQL versus Access, then by local versus corporate. If neither the SQL nor the
    ''' Access radio button is checked, no field is examined and the result is True.
    ''' </summary>
    Private Function ValidateData() As Boolean
        ' SQL branch: server, user, password and database must be non-blank, then the symbol
        ' library and subsystem folders must exist and have their expected subfolders.
        If DataPathCtl1.rdbbtnMSSQL.Checked Then
            If DataPathCtl1.RBtnLocal.Checked Then
                ' Every value is trimmed before it is compared, so a field holding only spaces
                ' counts as empty.
                If DataPathCtl1.TxtLocalServerNameSQL.Text.Trim() = String.Empty Then
                    MsgBox(resManager.GetString("ServerNameIsEmpty"), MsgBoxStyle.OkOnly, Me.Text)
                    DataPathCtl1.TxtLocalServerNameSQL.Focus()
                    Return False
                ElseIf DataPathCtl1.TxtLocalUserNameSQL.Text.Trim() = String.Empty Then
                    MsgBox(resManager.GetString("UserNameIsEmpty"), MsgBoxStyle.OkOnly, Me.Text)
                    DataPathCtl1.TxtLocalUserNameSQL.Focus()
                    Return False
                ElseIf DataPathCtl1.TxtLocalPwdSQL.Text.Trim() = String.Empty Then
                    MsgBox(resManager.GetString("PasswordIsEmpty"), MsgBoxStyle.OkOnly, Me.Text)
                    DataPathCtl1.TxtLocalPwdSQL.Focus()
                    Return False
                ElseIf DataPathCtl1.TxtLocalDatabasenameSQL.Text.Trim() = String.Empty Then
                    MsgBox(resManager.GetString("DatabaseNameIsEmpty"), MsgBoxStyle.OkOnly, Me.Text)
                    DataPathCtl1.TxtLocalDatabasenameSQL.Focus()
                    Return False
                ElseIf DataPathCtl1.TextLibraryDataPathSQL.Text.Trim() = String.Empty Then
                    MsgBox(resManager.GetString("SymbolLibraryPathIsEmpty"), MsgBoxStyle.OkOnly, Me.Text)
                    DataPathCtl1.TextLibraryDataPathSQL.Focus()
                    Return False
                ElseIf Not Directory.Exists(DataPathCtl1.TextLibraryDataPathSQL.Text.Trim()) Then
                    MsgBox(resManager.GetString("SymbolLibraryFolderDoesNotExist"), MsgBoxStyle.OkOnly, Me.Text)
                    DataPathCtl1.TextLibraryDataPathSQL.Focus()
                    Return False
                ElseIf Not Directory.Exists(DataPathCtl1.TextLibraryDataPathSQL.Text.Trim() & "\Miscellaneous Symbols") Then
                    MsgBox(resManager.GetString("InvalidSymbolLibraryFolderHyDrawSymbolsFolderDoesNotExist"), MsgBoxStyle.OkOnly, Me.Text)
                    DataPathCtl1.TextLibraryDataPathSQL.Focus()
                    Return False
                ElseIf DataPathCtl1.TextStackDataPathSQL.Text.Trim() = String.Empty Then
                    MsgBox(resManager.GetString("SubSystemsPathIsEmpty"), MsgBoxStyle.OkOnly, Me.Text)
                    DataPathCtl1.TextStackDataPathSQL.Focus()
                    Return False
                ElseIf Not Directory.Exists(DataPathCtl1.TextStackDataPathSQL.Text.Trim()) Then
                    MsgBox(resManager.GetString("SubSystemsFolderDoesNotExist"), MsgBoxStyle.OkOnly, Me.Text)
                    DataPathCtl1.TextStackDataPathSQL.Focus()
                    Return False
                ElseIf Not Directory.Exists(DataPathCtl1.TextStackDataPathSQL.Text.Trim() & "\Symbols") Then
                    MsgBox(resManager.GetString("InvalidSubSystemsFolderSubSystemDataDoesNotExist"), MsgBoxStyle.OkOnly, msgCaption)
                    DataPathCtl1.TextStackDataPathSQL.Focus()
                    Return False
                End If
            Else
                ' RBtnLocal unchecked means corporate. This block repeats the local SQL checks in
                ' the same order, reading the corporate text boxes instead.
                If DataPathCtl1.TxtCorporateServerNameSQL.Text.Trim() = String.Empty Then
                    MsgBox(resManager.GetString("ServerNameIsEmpty"), MsgBoxStyle.OkOnly, Me.Text)
                    DataPathCtl1.TxtCorporateServerNameSQL.Focus()
                    Return False
                ElseIf DataPathCtl1.TxtCorporateUserNameSQL.Text.Trim() = String.Empty Then
                    MsgBox(resManager.GetString("UserNameIsEmpty"), MsgBoxStyle.OkOnly, Me.Text)
                    DataPathCtl1.TxtCorporateUserNameSQL.Focus()
                    Return False
                ElseIf DataPathCtl1.TxtCorporatePwdSQL.Text.Trim() = String.Empty Then
                    MsgBox(resManager.GetString("PasswordIsEmpty"), MsgBoxStyle.OkOnly, Me.Text)
                    DataPathCtl1.TxtCorporatePwdSQL.Focus()
                    Return False
                ElseIf DataPathCtl1.TxtCorporateDatabasenameSQL.Text.Trim() = String.Empty Then
                    MsgBox(resManager.GetString("DatabaseNameIsEmpty"), MsgBoxStyle.OkOnly, Me.Text)
                    DataPathCtl1.TxtCorporateDatabasenameSQL.Focus()
                    Return False
                ElseIf DataPathCtl1.TextCorporateSymLibPathSQL.Text.Trim() = String.Empty Then
                    MsgBox(resManager.GetString("SymbolLibraryPathIsEmpty"), MsgBoxStyle.OkOnly, Me.Text)
                    DataPathCtl1.TextCorporateSymLibPathSQL.Focus()
                    Return False
                ElseIf Not Directory.Exists(DataPathCtl1.TextCorporateSymLibPathSQL.Text.Trim()) Then
                    MsgBox(resManager.GetString("SymbolLibraryFolderDoesNotExist"), MsgBoxStyle.OkOnly, Me.Text)
                    DataPathCtl1.TextCorporateSymLibPathSQL.Focus()
                    Return False
                ElseIf Not Directory.Exists(DataPathCtl1.TextCorporateSymLibPathSQL.Text.Trim() & "\Miscellaneous Symbols") Then
                    MsgBox(resManager.GetString("InvalidSymbolLibraryFolderHyDrawSymbolsFolderDoesNotExist"), MsgBoxStyle.OkOnly, Me.Text)
                    DataPathCtl1.TextCorporateSymLibPathSQL.Focus()
                    Return False
                ElseIf DataPathCtl1.TextCorporateSubSysPathSQL.Text.Trim() = String.Empty Then
                    MsgBox(resManager.GetString("SubSystemsPathIsEmpty"), MsgBoxStyle.OkOnly, Me.Text)
                    DataPathCtl1.TextCorporateSubSysPathSQL.Focus()
                    Return False
                ElseIf Not Directory.Exists(DataPathCtl1.TextCorporateSubSysPathSQL.Text.Trim()) Then
                    MsgBox(resManager.GetString("SubSystemsFolderDoesNotExist"), MsgBoxStyle.OkOnly, Me.Text)
                    DataPathCtl1.TextCorporateSubSysPathSQL.Focus()
                    Return False
                ElseIf Not Directory.Exists(DataPathCtl1.TextCorporateSubSysPathSQL.Text.Trim() & "\Symbols") Then
                    MsgBox(resManager.GetString("InvalidSubSystemsFolderSubSystemDataDoesNotExist"), MsgBoxStyle.OkOnly, msgCaption)
                    DataPathCtl1.TextCorporateSubSysPathSQL.Focus()
                    Return False
                End If
            End If
        Else
            ' Access branch. Unlike the SQL branch, it runs all three emptiness checks first, then
            ' all three folder checks, then the three content checks. With a blank component path
            ' and a missing library folder, only the blank-path message appears.
            If DataPathCtl1.rdbbtnMSAcess.Checked Then
                If DataPathCtl1.RBtnLocal.Checked Then
                    If DataPathCtl1.TextCompDataPath.Text.Trim() = String.Empty Then
                        MsgBox(resManager.GetString("ComponentDataPathIsBlank"), MsgBoxStyle.OkOnly, msgCaption)
                        ' Before focusing, the dialog switches to tab 0 and selects the
                        ' "LibraryPath" tree node so the field is visible. TreeNodeCollection's
                        ' string indexer looks up by key and yields Nothing when no node has that
                        ' key.
                        TabHyDrawOption.SelectedIndex = 0
                        TreeAppSetting.SelectedNode = TreeAppSetting.Nodes("LibraryPath")
                        DataPathCtl1.TextCompDataPath.Focus()
                        Return False
                    ElseIf DataPathCtl1.TextLibraryDataPath.Text.Trim() = String.Empty Then
                        MsgBox(resManager.GetString("SymbolLibraryPathIsEmpty"), MsgBoxStyle.OkOnly, msgCaption)
                        TabHyDrawOption.SelectedIndex = 0
                        TreeAppSetting.SelectedNode = TreeAppSetting.Nodes("LibraryPath")
                        DataPathCtl1.TextLibraryDataPath.Focus()
                        Return False
                    ElseIf DataPathCtl1.TextStackDataPath.Text.Trim() = String.Empty Then
                        MsgBox(resManager.GetString("SubSystemsPathIsEmpty"), MsgBoxStyle.OkOnly, msgCaption)
                        TabHyDrawOption.SelectedIndex = 0
                        TreeAppSetting.SelectedNode = TreeAppSetting.Nodes("LibraryPath")
                        DataPathCtl1.TextStackDataPath.Focus()
                        Return False
                    ElseIf Not (Directory.Exists(DataPathCtl1.TextCompDataPath.Text.Trim())) Then
                        MsgBox(resManager.GetString("DataFolderDoesNotExist"), MsgBoxStyle.OkOnly, msgCaption)
                        TabHyDrawOption.SelectedIndex = 0
                        TreeAppSetting.SelectedNode = TreeAppSetting.Nodes("LibraryPath")
                        DataPathCtl1.TextCompDataPath.Focus()
                        Return False
                    ElseIf Not (Directory.Exists(DataPathCtl1.TextLibraryDataPath.Text.Trim())) Then
                        MsgBox(resManager.GetString("LibraryDataFolderDoesNotExist"), MsgBoxStyle.OkOnly, msgCaption)
                        TabHyDrawOption.SelectedIndex = 0
                        TreeAppSetting.SelectedNode = TreeAppSetting.Nodes("LibraryPath")
                        DataPathCtl1.TextLibraryDataPath.Focus()
                        Return False
                    ElseIf Not (Directory.Exists(DataPathCtl1.TextStackDataPath.Text.Trim())) Then
                        MsgBox(resManager.GetString("SubSystemsFolderDoesNotExist"), MsgBoxStyle.OkOnly, msgCaption)
                        TabHyDrawOption.SelectedIndex = 0
                        TreeAppSetting.SelectedNode = TreeAppSetting.Nodes("LibraryPath")
                        DataPathCtl1.TextStackDataPath.Focus()
                        Return False
                    ElseIf Not (File.Exists(DataPathCtl1.TextCompDataPath.Text.Trim & "\HyDrawData.mdb")) Then
                        MsgBox(resManager.GetString("InvalidDataLibraryFolderDataFileDoesNotExist"), MsgBoxStyle.OkOnly, msgCaption)
                        DataPathCtl1.TextCompDataPath.Focus()
                        Return False
                    ElseIf Not (Directory.Exists(DataPathCtl1.TextLibraryDataPath.Text.Trim & "\Miscellaneous Symbols")) Then
                        MsgBox(resManager.GetString("InvalidSymbolLibraryFolderHyDrawSymbolsFolderDoesNotExist"), MsgBoxStyle.OkOnly, msgCaption)
                        DataPathCtl1.TextLibraryDataPath.Focus()
                        Return False
                    ElseIf Not (File.Exists(DataPathCtl1.TextStackDataPath.Text.Trim & "\MenuData\SubsystemData.mdb")) Then
                        MsgBox(resManager.GetString("InvalidSubSystemsFolderSubSystemDataDoesNotExist"), MsgBoxStyle.OkOnly, msgCaption)
                        DataPathCtl1.TextStackDataPath.Focus()
                        Return False
                    End If
                Else
                    ' Corporate Access settings use the same three-stage order and the same file
                    ' names as the local Access block, but read the corporate path boxes.
                    If DataPathCtl1.TextCorporateDataPath.Text.Trim() = String.Empty Then
                        MsgBox(resManager.GetString("ComponentDataPathIsBlank"), MsgBoxStyle.OkOnly, msgCaption)
                        TabHyDrawOption.SelectedIndex = 0
                        TreeAppSetting.SelectedNode = TreeAppSetting.Nodes("LibraryPath")
                        DataPathCtl1.TextCorporateDataPath.Focus()
                        Return False
                    ElseIf DataPathCtl1.TextCorporateSymLibPath.Text.Trim() = String.Empty Then
                        MsgBox(resManager.GetString("SymbolLibraryPathIsEmpty"), MsgBoxStyle.OkOnly, msgCaption)
                        TabHyDrawOption.SelectedIndex = 0
                        TreeAppSetting.SelectedNode = TreeAppSetting.Nodes("LibraryPath")
                        DataPathCtl1.TextCorporateSymLibPath.Focus()
                        Return False
                    ElseIf DataPathCtl1.TextCorporateSubSysPath.Text.Trim() = String.Empty Then
                        MsgBox(resManager.GetString("SubSystemsPathIsEmpty"), MsgBoxStyle.OkOnly, msgCaption)
                        TabHyDrawOption.SelectedIndex = 0
                        TreeAppSetting.SelectedNode = TreeAppSetting.Nodes("LibraryPath")
                        DataPathCtl1.TextCorporateSubSysPath.Focus()
                        Return False
                    ElseIf Not (Directory.Exists(DataPathCtl1.TextCorporateDataPath.Text.Trim())) Then
                        MsgBox(resManager.GetString("DataFolderDoesNotExist"), MsgBoxStyle.OkOnly, msgCaption)
                        TabHyDrawOption.SelectedIndex = 0
                        TreeAppSetting.SelectedNode = TreeAppSetting.Nodes("LibraryPath")
                        DataPathCtl1.TextCorporateDataPath.Focus()
                        Return False
                    ElseIf Not (Directory.Exists(DataPathCtl1.TextCorporateSymLibPath.Text.Trim())) Then
                        MsgBox(resManager.GetString("LibraryDataFolderDoesNotExist"), MsgBoxStyle.OkOnly, msgCaption)
                        TabHyDrawOption.SelectedIndex = 0
                        TreeAppSetting.SelectedNode = TreeAppSetting.Nodes("LibraryPath")
                        DataPathCtl1.TextCorporateSymLibPath.Focus()
                        Return False
                    ElseIf Not (Directory.Exists(DataPathCtl1.TextCorporateSubSysPath.Text.Trim())) Then
                        MsgBox(resManager.GetString("SubSystemsFolderDoesNotExist"), MsgBoxStyle.OkOnly, msgCaption)
                        TabHyDrawOption.SelectedIndex = 0
                        TreeAppSetting.SelectedNode = TreeAppSetting.Nodes("LibraryPath")
                        DataPathCtl1.TextCorporateSubSysPath.Focus()
                        Return False
                    ElseIf Not (File.Exists(DataPathCtl1.TextCorporateDataPath.Text.Trim & "\HyDrawData.mdb")) Then
                        MsgBox(resManager.GetString("InvalidDataLibraryFolderDataFileDoesNotExist"), MsgBoxStyle.OkOnly, msgCaption)
                        DataPathCtl1.TextCorporateDataPath.Focus()
                        Return False
                    ElseIf Not (Directory.Exists(DataPathCtl1.TextCorporateSymLibPath.Text.Trim & "\Miscellaneous Symbols")) Then
                        MsgBox(resManager.GetString("InvalidSymbolLibraryFolderHyDrawSymbolsFolderDoesNotExist"), MsgBoxStyle.OkOnly, msgCaption)
                        DataPathCtl1.TextCorporateSymLibPath.Focus()
                        Return False
                    ElseIf Not (File.Exists(DataPathCtl1.TextCorporateSubSysPath.Text.Trim & "\MenuData\SubsystemData.mdb")) Then
                        MsgBox(resManager.GetString("InvalidSubSystemsFolderSubSystemDataDoesNotExist"), MsgBoxStyle.OkOnly, msgCaption)
                        DataPathCtl1.TextCorporateSubSysPath.Focus()
                        Return False
                    End If
                End If
            End If
        End If
        ' Reached when every check in the chosen branch passed, or when no data source radio
        ' button was checked.
        Return True
    End Function

    ''' <summary>
    ''' Checks the MDTools library settings and returns False at the first problem after showing a
    ''' message. When Access is not checked, the SQL rules apply.
    ''' </summary>
    Private Function ValidateMDToolsData() As Boolean
        If MdToolsLibraryCtl1.rdbbtnMSAcess.Checked = True Then
            ' A blank Access path matches this empty arm and passes through to True. Only a
            ' non-blank path naming a missing folder is rejected.
            If MdToolsLibraryCtl1.TextMDToolPath.Text.Trim() = String.Empty Then
            ElseIf Not (Directory.Exists(MdToolsLibraryCtl1.TextMDToolPath.Text.Trim())) Then
                MsgBox(resManager.GetString("MdtoolsLibraryPathDoesNotExist"), MsgBoxStyle.OkOnly, Me.Text)
                MdToolsLibraryCtl1.TextMDToolPath.Focus()
                Return False
            End If
        Else
            ' Any state other than Access checked is treated as SQL: the server, user and password
            ' must be non-blank after trimming.
            If MdToolsLibraryCtl1.TxtMDToolsServerNameSQL.Text.Trim() = String.Empty Then
                MsgBox(resManager.GetString("ServerNameIsEmpty"), MsgBoxStyle.OkOnly, Me.Text)
                MdToolsLibraryCtl1.TxtMDToolsServerNameSQL.Focus()
                Return False
            ElseIf MdToolsLibraryCtl1.TxtMDToolsUserNameSQL.Text.Trim() = String.Empty Then
                MsgBox(resManager.GetString("UserNameIsEmpty"), MsgBoxStyle.OkOnly, Me.Text)
                MdToolsLibraryCtl1.TxtMDToolsUserNameSQL.Focus()
                Return False
            ElseIf MdToolsLibraryCtl1.TxtMDToolsPwdSQL.Text.Trim() = String.Empty Then
                MsgBox(resManager.GetString("PasswordIsEmpty"), MsgBoxStyle.OkOnly, Me.Text)
                MdToolsLibraryCtl1.TxtMDToolsPwdSQL.Focus()
                Return False
            ElseIf MdToolsLibraryCtl1.TextMDInch.Text.Trim() = String.Empty And MdToolsLibraryCtl1.TextMDMM.Text.Trim() = String.Empty Then
                MsgBox(resManager.GetString("PleaseSpecifyEitherCavityLibraryInchOrCavityLibraryMetric"), MsgBoxStyle.OkOnly, Me.Text)
                ' Focus is placed on the server name box for this message.
                MdToolsLibraryCtl1.TxtMDToolsServerNameSQL.Focus()
                Return False
            ElseIf MdToolsLibraryCtl1.TextMDCommon.Text.Trim() = String.Empty Then
                MsgBox(resManager.GetString("MiscellaneousLibraryIsEmpty"), MsgBoxStyle.OkOnly, Me.Text)
                MdToolsLibraryCtl1.TextMDCommon.Focus()
                Return False
            End If
        End If
        Return True
    End Function

    'Drawing Template
    Private Function ValidateDrawingTemplate() As Boolean
        ' The comparison is case-insensitive through ToLowerInvariant but untrimmed. "Border" and
        ' "BORDER" both become "border" and are rejected, while "Border " with a trailing space
        ' passes. Two empty names are equal and also fail. No field receives focus on failure.
        If DrawingTemplateCtl1.TxtTitleName.Text.ToLowerInvariant() = DrawingTemplateCtl1.TxtBoderName.Text.ToLowerInvariant() Then
            MsgBox(resManager.GetString("TitleBlockNameAndBorderNameCannotBeSame"), MsgBoxStyle.OkOnly, msgCaption)
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Checks the connection drawing sizes in two passes and returns False at the first failure.
    ''' All three fields must parse as numbers before any sign check runs, and the sign checks go in
    ''' the order minimum length, jumper size, dot size.
    ''' </summary>
    Private Function ValidateConnData() As Boolean
        ' IsNumeric runs on the trimmed text; values such as "1.5" or "-2" pass this stage, and
        ' negatives are caught later by the sign checks.
        If Not (IsNumeric(ConnectionDocCtl1.TxtJumperSize.Text.Trim())) Then
            MsgBox(resManager.GetString("JumperSizeShouldBeNumeric"), MsgBoxStyle.OkOnly, msgCaption)
            ConnectionDocCtl1.TxtJumperSize.Focus()
            Return False
        ElseIf Not (IsNumeric(ConnectionDocCtl1.TxtDotSize.Text.Trim())) Then
            MsgBox(resManager.GetString("DotSizeShouldBeNumeric"), MsgBoxStyle.OkOnly, msgCaption)
            ConnectionDocCtl1.TxtDotSize.Focus()
            Return False
        ElseIf Not (IsNumeric(ConnectionDocCtl1.TxtMinLength.Text.Trim())) Then
            MsgBox(resManager.GetString("MinimumConnectionLenghtToInsertDualDisplayTextShouldBeNumeric"), MsgBoxStyle.OkOnly, msgCaption)
            ConnectionDocCtl1.TxtMinLength.Focus()
            Return False
        ElseIf ConnectionDocCtl1.TxtMinLength.Text.Trim() <= 0 Then
            MsgBox(resManager.GetString("MinimumConnectionLenghtToInsertDualDisplayTextShouldBeGreaterThanZero"), MsgBoxStyle.OkOnly, msgCaption)
            ConnectionDocCtl1.TxtMinLength.Focus()
            Return False
        ElseIf ConnectionDocCtl1.TxtJumperSize.Text.Trim() <= 0 Then
            MsgBox(resManager.GetString("JumperSizeShouldNotBeZero"), MsgBoxStyle.OkOnly, msgCaption)
            ConnectionDocCtl1.TxtJumperSize.Focus()
            Return False
        ElseIf ConnectionDocCtl1.TxtDotSize.Text.Trim() <= 0 Then
            ' The dot size follows the same rule, so the method returns True only when all three
            ' sizes are numeric and strictly positive.
            MsgBox(resManager.GetString("DotSizeShouldNotBeZero"), MsgBoxStyle.OkOnly, msgCaption)
            ConnectionDocCtl1.TxtDotSize.Focus()
            Return False
        Else
            Return True
        End If
    End Function
#End Region


End Class

' Imports and exports application settings through a two-page wizard form. Export merges the
' chosen sections' XML files from a version folder under a single root element, and wraps the
' older chart text file in an element of its own. Import loads such a file, takes each ticked
' section by tag name and writes it into the matching settings file, either copying it whole into
' a new file or merging it leaf by leaf into an existing one. The leaf merge shares state:
' SetValueofChildNode pushes element names onto ParentNameList, while the Modify methods and
' getChildNode shorten or empty it and reload and save the target file for every value. Chart
' formats are merged by name through the form-level Formats list, and ImportSettings must load
' XmlSettingDoc before the chart parsers run.
Imports VESTDrawingGenerator985
Imports System.IO
Imports VESTBoreChart985
Imports System.Xml
Imports System.Environment
Imports VestLocalization
''' <summary>
''' The form switches between two pages in place: UserControl11 picks export or import, and
''' UCimportExport1 picks the sections and either a source version or a file. Only visibility
''' changes, so both pages keep their state while the form is open.
''' </summary>
Public Class FrmSelectImportExport
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Subfolder appended directly to a special-folder path during import; it starts with a
    ''' backslash because GetFolderPath returns a path without a trailing one.
    ''' </summary>
    Public Const MDToolsFolderPath64 As String = "\VEST\MDTools 985"
    ''' <summary>
    ''' Path of element names from a settings section down to the node being imported.
    ''' SetValueofChildNode pushes onto it, and ModifyValueUsingElement, ModifyValueUsingAttribute
    ''' and getChildNode shorten it through their ByRef arguments. ProcessForNode resets it to
    ''' Nothing after every top-level child.
    ''' </summary>
    Private ParentNameList() As String
    ''' <summary>
    ''' Set True as soon as SetValueofChildNode records an element, and not cleared in this class,
    ''' so it only keeps text nodes from being handled before any element name is on the path.
    ''' </summary>
    Private HasParent As Boolean
    Public Const MSG_CAPTION As String = "MDTools Import and Export Settings"
    Public chkImport As Boolean
    ''' <summary>
    ''' Chosen when Next is pressed; True sends the OK button down the export path, False down the
    ''' import path.
    ''' </summary>
    Private chkExport As Boolean
    ''' <summary>
    ''' Version root built by fillComboBoxVersion from the common application data folder.
    ''' ExportSettings reads it, so an export depends on that method having run when the export page
    ''' was opened.
    ''' </summary>
    Public Folderpath As String
    Private LocalAppDataPath As String
    ''' <summary>
    ''' Imported document kept at form level because GetBoreChartFormatSettings and
    ''' PopulateMachiningChartFormatInXML read it after ImportSettings has loaded it.
    ''' </summary>
    Private XmlSettingDoc As XmlDocument
    ' Set True by ExportSettings and ImportSettings only when they run to the end.
    Private IsSettingsTransferred As Boolean
    ''' <summary>
    ''' Chart formats gathered during import from the existing target file and from the imported
    ''' data, matched by trimmed, case-insensitive name. Nothing in this class clears it, so a
    ''' second import on the same form still holds the first one's entries.
    ''' </summary>
    Dim Formats As New List(Of MachiningChartFormat)
    ''' <summary>
    ''' KeyDown stores the key and the Shift state here because the KeyPress that follows only
    ''' carries the typed character.
    ''' </summary>
    Dim KeyPressKeyCode As System.Windows.Forms.Keys
    Dim IsShiftKeyPressed As System.Windows.Forms.Keys
    Private ConfigFilePath As String
    Private BORECHARTCFGSEPERATOR As String = "ëëëë"
    Dim resManager As New VestLocalization.ResManager
    ''' <summary>
    ''' Both flags are set by ProcessForNode when it meets an EnergyEfficiencyOptions element, and
    ''' SetValueOfChildNodeForEnergyEfficiency reads them to choose where drill-cavity data goes.
    ''' </summary>
    Dim isDatabaseUnitMMinExportedFile As Boolean = False
    Dim isOlderVersionSettings As Boolean = False
    Sub New()

        ' This call is required by the designer.
        InitializeComponent()

    End Sub
    Private Sub FrmSelectImportExport_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        KeyPressKeyCode = e.KeyCode
        ' e.Shift is a Boolean kept in a Keys-typed field; CBool in the KeyPress handler turns it
        ' back into the Shift state.
        IsShiftKeyPressed = e.Shift
    End Sub

    ''' <summary>
    ''' Enter, Tab and Escape are turned into OK, a focus move and Cancel; setting Handled keeps the
    ''' character from reaching the focused control.
    ''' </summary>
    Private Sub FrmSelectImportExport_KeyPress(sender As Object, e As KeyPressEventArgs) Handles Me.KeyPress

        ' We are handling the Enter and Tab key because by default all the
        '  key will be passed to control with the KEyPressed Event
        If KeyPressKeyCode = System.Windows.Forms.Keys.Enter Then
            e.Handled = True
            CmdOk.PerformClick()

        ElseIf KeyPressKeyCode = System.Windows.Forms.Keys.Tab Then
            e.Handled = True
            ' Focus moves forward unless Shift was held, so Shift+Tab goes backwards.
            ProcessTabKey(Not CBool(IsShiftKeyPressed))
        ElseIf KeyPressKeyCode = System.Windows.Forms.Keys.Escape Then
            e.Handled = True
            CmdCancel.PerformClick()
        End If
    End Sub


    Private Sub FrmSelectImportExport_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' At 96 DPI the panel stays put; at any other DPI ChangeDimValueAccordingToDPI moves it up
        ' four pixels, so a Y of 300 becomes 296.
        PnlCommand.Location = New System.Drawing.Point(PnlCommand.Location.X, ChangeDimValueAccordingToDPI(PnlCommand.Location.Y, Me))
        UserControl11.Visible = True
        UCimportExport1.Visible = False
        BtnBack.Enabled = False
        ' Export is preselected on the first page, so pressing Next without making a choice opens
        ' the export page.
        UserControl11.RbExport.Checked = True
        ' Turns off the WinForms check that raises an error when controls are touched from another
        ' thread.
        CheckForIllegalCrossThreadCalls = False
        ' Section boxes start unticked and disabled; EnableCheckBox is what makes them usable.
        DisableCheckBox()
    End Sub

    ''' <summary>
    ''' The OK button serves three roles, told apart by its caption: "Next" on the first page,
    ''' "Export" or "Import" on the second. The captions compared here are the literal English texts
    ''' this class writes, while the window title comes from localized resources.
    ''' </summary>
    Private Sub BtnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdOk.Click
        Dim MdToolsVersion As Short
        If CmdOk.Text = "Import" Or CmdOk.Text = "Export" Then
            ' Import hides the combo, so this text may be empty. GetMDToolsVersion turns any
            ' unmatched text into 985, and only the export path uses the number.
            MdToolsVersion = GetMDToolsVersion(UCimportExport1.CmbSelectVer.Text)
            If chkExport Then
                ' On cancel GetFileName returns Nothing, and VB compares Nothing as equal to
                ' String.Empty. A cancelled save dialog therefore skips the export and leaves the
                ' page open.
                Dim ExportedSettingFilePath As String = GetFileName(resManager.GetString("SaveXmlFile"), True, UCimportExport1.CmbSelectVer.SelectedItem)
                If ExportedSettingFilePath <> String.Empty Then
                    ExportSettings(UCimportExport1.ChkCommnApp.Checked, UCimportExport1.ChkMachiningDrawing.Checked, UCimportExport1.ChkMachiningChart.Checked, UCimportExport1.ChkMachiningCallout.Checked, ExportedSettingFilePath, MdToolsVersion)
                    ' The message box has only an OK button, so the form closes whenever the
                    ' export reached its final save. Otherwise the form stays on the export page
                    ' with the choices intact.
                    If IsSettingsTransferred AndAlso (MsgBox(resManager.GetString("MdtoolsSettingsHaveBeenSuccessfullyExported"), vbOKOnly, MSG_CAPTION) = vbOK) Then
                        Me.Close()
                        Exit Sub
                    End If
                End If


            Else 'import
                ' The path comes from TbxFilePath; an empty path makes ImportSettings return
                ' without a message, and the page stays open.
                ImportSettings(UCimportExport1.ChkCommnApp.Checked, UCimportExport1.ChkMachiningDrawing.Checked, UCimportExport1.ChkMachiningChart.Checked, UCimportExport1.ChkMachiningCallout.Checked)
                If IsSettingsTransferred AndAlso (MsgBox(resManager.GetString("MdtoolsSettingsHaveBeenSuccessfullyUpdated"), vbOKOnly, MSG_CAPTION) = vbOK) Then
                    Me.Close()
                    Exit Sub
                End If
            End If


        End If
        ' After an export or import attempt the caption is still "Export" or "Import", so this
        ' block does not run in the same click.
        If CmdOk.Text = "Next" Then
            ' OK starts disabled on the second page; BtnBack_Click re-enables it when returning to
            ' the first page.
            CmdOk.Enabled = False
            UserControl11.Visible = False
            UCimportExport1.Visible = True
            BtnBack.Enabled = True
            ' Clearing the path and unticking the sections stops choices from a previous visit to
            ' this page from carrying over.
            UCimportExport1.TbxFilePath.Text = String.Empty
            DisableCheckBox()
            ' The export layout shows the version combo and hides the file picker; the import
            ' layout shows the file picker and hides the combo.
            If UserControl11.RbExport.Checked Then
                chkExport = True
                Me.Text = resManager.GetString("Mdtools985ExportSettings")
                CmdOk.Text = "Export"

                UCimportExport1.LblSelectFile.Visible = False
                UCimportExport1.LblVersion.Visible = True
                UCimportExport1.RbExport.Checked = True
                UCimportExport1.LblSave.Text = "Export Settings for :"
                UCimportExport1.Btnbrowse.Visible = False
                UCimportExport1.TbxFilePath.Visible = False
                UCimportExport1.CmbSelectVer.Visible = True
                ' Fills the combo and sets Folderpath, which ExportSettings needs later.
                fillComboBoxVersion()
            Else

                chkExport = False
                Me.Text = resManager.GetString("Mdtools985ImportSettings")
                CmdOk.Text = "Import"

                UCimportExport1.LblSelectFile.Visible = True
                UCimportExport1.LblVersion.Visible = False
                UCimportExport1.RbExport.Checked = False
                UCimportExport1.LblSave.Text = "Import Settings for :"
                UCimportExport1.CmbSelectVer.Visible = False
                UCimportExport1.Btnbrowse.Visible = True
                UCimportExport1.TbxFilePath.Visible = True
            End If
            UCimportExport1.Btnbrowse.Focus()

        End If
    End Sub
    ''' <summary>
    ''' Six fixed version folders are checked in ascending order. Each one that exists and holds at
    ''' least one known settings file is added and made the selection, so the last qualifying folder
    ''' ends up selected. For example, if only the 970 and 980 folders qualify, the list holds those
    ''' two with 980 selected; if none qualify, the list is empty and nothing is selected.
    ''' </summary>
    Sub fillComboBoxVersion()
        UCimportExport1.CmbSelectVer.Items.Clear()
        Dim FSO As Scripting.IFileSystem3 = New Scripting.FileSystemObject
        Dim FileLocation As String = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData)
        ' Sets the form-level Folderpath that ExportSettings uses to build its source path.
        Folderpath = FileLocation + "\VEST"
        If FSO.FolderExists(Folderpath & "\MDTools 960") Then
            Dim FolderPath1 As String = CStr(Folderpath & "\MDTools 960")
            If CheckFileExistInFolder(FolderPath1) Then
                UCimportExport1.CmbSelectVer.Items.Add("MDTools 960")
                UCimportExport1.CmbSelectVer.SelectedItem = "MDTools 960"
            End If
        End If
        If FSO.FolderExists(Folderpath & "\MDTools 965") Then
            Dim FolderPath1 As String = CStr(Folderpath & "\MDTools 965")
            If CheckFileExistInFolder(FolderPath1) Then
                UCimportExport1.CmbSelectVer.Items.Add("MDTools 965")
                UCimportExport1.CmbSelectVer.SelectedItem = "MDTools 965"
            End If
        End If
        If FSO.FolderExists(Folderpath & "\MDTools 970") Then
            Dim FolderPath1 As String = CStr(Folderpath & "\MDTools 970")
            If CheckFileExistInFolder(FolderPath1) Then
                UCimportExport1.CmbSelectVer.Items.Add("MDTools 970")
                UCimportExport1.CmbSelectVer.SelectedItem = "MDTools 970"
            End If
        End If
        If FSO.FolderExists(Folderpath & "\MDTools 975") Then
            Dim FolderPath1 As String = CStr(Folderpath & "\MDTools 975")
            If CheckFileExistInFolder(FolderPath1) Then
                UCimportExport1.CmbSelectVer.Items.Add("MDTools 975")
                UCimportExport1.CmbSelectVer.SelectedItem = "MDTools 975"
            End If
        End If
        If FSO.FolderExists(Folderpath & "\MDTools 980") Then
            Dim FolderPath1 As String = CStr(Folderpath & "\MDTools 980")
            If CheckFileExistInFolder(FolderPath1) Then
                UCimportExport1.CmbSelectVer.Items.Add("MDTools 980")
                UCimportExport1.CmbSelectVer.SelectedItem = "MDTools 980"
            End If
        End If
        If FSO.FolderExists(Folderpath & "\MDTools 985") Then
            Dim FolderPath1 As String = CStr(Folderpath & "\MDTools 985")
            If CheckFileExistInFolder(FolderPath1) Then
                UCimportExport1.CmbSelectVer.Items.Add("MDTools 985")
                UCimportExport1.CmbSelectVer.SelectedItem = "MDTools 985"
            End If
        End If
    End Sub
    ''' <summary>
    ''' Returns True when the folder holds any one of seven known settings files. A missing folder
    ''' shows a message but does not stop the checks; File.Exists then returns False for each name,
    ''' so the result is False.
    ''' </summary>
    Function CheckFileExistInFolder(ByRef FolderPath As String) As Boolean
        If Not Directory.Exists(FolderPath) Then
            MsgBox(resManager.GetString("SettingsFolderDoesNotExists"), vbOKOnly, MSG_CAPTION)
        End If
        If File.Exists(FolderPath & "\Settings.xml") Then
            Return True
        ElseIf File.Exists(FolderPath & "\MDToolsSqlDBSettings.xml") Then
            Return True
        ElseIf File.Exists(FolderPath & "\MachiningSequence.xml") Then
            Return True
        ElseIf File.Exists(FolderPath & "\DrawingSettings.xml") Then
            Return True
        ElseIf File.Exists(FolderPath & "\BoreChartCfg.txt") Then
            Return True
        ElseIf File.Exists(FolderPath & "\BoreChart.xml") Then
            Return True
        ElseIf File.Exists(FolderPath & "\MeetListSettings.xml") Then
            Return True
        Else : Return False
        End If
    End Function
    ''' <summary>
    ''' Unticks and disables all four section boxes together, so no section stays selected while it
    ''' is disabled.
    ''' </summary>
    Sub DisableCheckBox()
        UCimportExport1.ChkCommnApp.Checked = False
        UCimportExport1.ChkMachiningCallout.Checked = False
        UCimportExport1.ChkMachiningDrawing.Checked = False
        UCimportExport1.ChkMachiningChart.Checked = False
        UCimportExport1.ChkCommnApp.Enabled = False
        UCimportExport1.ChkMachiningCallout.Enabled = False
        UCimportExport1.ChkMachiningDrawing.Enabled = False
        UCimportExport1.ChkMachiningChart.Enabled = False
    End Sub
    ''' <summary>
    ''' Enables the four boxes without changing whether they are ticked.
    ''' </summary>
    Sub EnableCheckBox()
        UCimportExport1.ChkCommnApp.Enabled = True
        UCimportExport1.ChkMachiningCallout.Enabled = True
        UCimportExport1.ChkMachiningDrawing.Enabled = True
        UCimportExport1.ChkMachiningChart.Enabled = True
    End Sub

    Private Sub BtnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdCancel.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Going back shows the first page again. The caption and title are reset only when coming from
    ''' the second page, and chkExport keeps its value until the next click on Next.
    ''' </summary>
    Private Sub BtnBack_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnBack.Click
        UCimportExport1.Visible = False
        UserControl11.Visible = True
        BtnBack.Enabled = False
        If CmdOk.Text = "Export" Or CmdOk.Text = "Import" Then
            CmdOk.Enabled = True
            CmdOk.Text = "Next"
            CmdOk.Focus()
            Me.Text = resManager.GetString("Mdtools985ImportAndExportSettings")
        End If
    End Sub
    ''' <summary>
    ''' Builds one export file from the chosen version's settings files in a fixed order:
    ''' application settings with database settings, then callout sequence, drawing settings and
    ''' chart data. Each section is loaded on its own and merged by
    ''' AddXmlDocumentToExitingXmlDocument, so a missing file only shows a message and skips that
    ''' section. IsSettingsTransferred is cleared first and set only after the final save.
    ''' </summary>
    Sub ExportSettings(ByVal ChkcomnApp As Boolean, ByVal chkMachiningDrawing As Boolean, ByVal chkMachiningChart As Boolean, ByVal chkMachiningcallout As Boolean, ByVal ExportedSettingFilePath As String, ByVal MDToolsVersion As Short)
        Dim FSO As Scripting.IFileSystem3 = New Scripting.FileSystemObject
        ' The source folder is Folderpath plus the selected version name, both set by
        ' fillComboBoxVersion.
        Dim FileReadPath As String = Folderpath & "\" & UCimportExport1.CmbSelectVer.SelectedItem
        IsSettingsTransferred = False
        ' Opening Settings.xml for append tests whether the common folder can be written; on
        ' failure, the roaming application data copy of the same version is read instead. Opening
        ' for append also creates an empty Settings.xml when none exists, and loading that empty
        ' file later fails into the not-found message.
        Try
            Dim file As StreamWriter
            file = New StreamWriter(FileReadPath & "\" & "Settings.xml", True)
            file.Close()
            file.Dispose()
        Catch ex As Exception
            FileReadPath = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\VEST\" & UCimportExport1.CmbSelectVer.SelectedItem
        End Try
        Try
            ' The file is first written with an empty root and loaded back, so each section can be
            ' appended into one document. Only the final Save writes the sections. Any exception
            ' in this block is caught and shown, leaving the file as last written.
            Dim writer As XmlWriter = XmlWriter.Create(ExportedSettingFilePath)
            writer.WriteStartDocument()
            writer.WriteStartElement("MDToolsSettings")
            ' WriteEndDocument closes the still-open root, which leaves an empty root element for
            ' the sections to be appended to.
            writer.WriteEndDocument()
            writer.Close()
            Dim xmlNewReadDoc As New XmlDocument
            ' One document is reused for every section; each Load replaces its previous contents
            ' before the merge copies them.
            Dim XmlReadDoc As New XmlDocument
            xmlNewReadDoc.Load(ExportedSettingFilePath)
            If ChkcomnApp Then
                Try
                    XmlReadDoc.Load(FileReadPath & "\Settings.xml")
                    AddXmlDocumentToExitingXmlDocument(xmlNewReadDoc, XmlReadDoc)
                Catch ex As Exception

                    MsgBox("Application Setting file not found.", vbOKOnly, MSG_CAPTION)

                End Try
                Try
                    ' For versions up to 975, the database settings are read from the common
                    ' folder even when FileReadPath has switched to roaming data; later versions
                    ' read them from FileReadPath. Exceptions in this block are ignored, so a
                    ' missing database file gives no message.
                    If MDToolsVersion <= 975 Then
                        Dim MDSqlReadPath As String
                        MDSqlReadPath = Folderpath & "\" & UCimportExport1.CmbSelectVer.SelectedItem
                        Try
                            ' Opening the file for read-write and, failing that, read-only only
                            ' checks that it can be opened. If both fail, the second exception
                            ' goes to the silent catch below and the section is skipped.
                            Dim fStream As New FileStream(MDSqlReadPath & "\MDToolsSqlDBSettings.xml", FileMode.Open, FileAccess.ReadWrite)

                            fStream.Close()
                            fStream.Dispose()
                        Catch ex As Exception
                            Dim fStream As New FileStream(MDSqlReadPath & "\MDToolsSqlDBSettings.xml", FileMode.Open, FileAccess.Read)

                            fStream.Close()
                            fStream.Dispose()
                        End Try

                        XmlReadDoc.Load(MDSqlReadPath & "\MDToolsSqlDBSettings.xml")
                        AddXmlDocumentToExitingXmlDocument(xmlNewReadDoc, XmlReadDoc)
                    Else
                        XmlReadDoc.Load(FileReadPath & "\MDToolsSqlDBSettings.xml")
                        AddXmlDocumentToExitingXmlDocument(xmlNewReadDoc, XmlReadDoc)
                    End If

                Catch ex As Exception

                End Try

            End If
            If chkMachiningcallout Then
                Try
                    XmlReadDoc.Load(FileReadPath & "\MachiningSequence.xml")
                    AddXmlDocumentToExitingXmlDocument(xmlNewReadDoc, XmlReadDoc)
                Catch ex As Exception

                    MsgBox(resManager.GetString("ApplicationSettingFileNotFound"), vbOKOnly, MSG_CAPTION)

                End Try
            End If
            If chkMachiningDrawing Then
                Try
                    XmlReadDoc.Load(FileReadPath & "\DrawingSettings.xml")
                    AddXmlDocumentToExitingXmlDocument(xmlNewReadDoc, XmlReadDoc)
                Catch ex As Exception

                    MsgBox(resManager.GetString("DrawingSettingFileNotFound"), vbOKOnly, MSG_CAPTION)

                End Try
            End If
            If chkMachiningChart Then
                ' The oldest listed version keeps its chart formats in a text file and its
                ' meet-list settings separately, while every other version has BoreChart.xml. The
                ' comparison is trimmed and case-insensitive.
                If Trim(UCimportExport1.CmbSelectVer.SelectedItem).ToUpperInvariant = "MDTools 960".ToUpperInvariant Then
                    Try

                        XmlReadDoc.Load(FileReadPath & "\MeetListSettings.xml")
                        AddXmlDocumentToExitingXmlDocument(xmlNewReadDoc, XmlReadDoc)
                    Catch ex As Exception

                        MsgBox(resManager.GetString("DrawingSettingFileNotFound"), vbOKOnly, MSG_CAPTION)

                    End Try
                    Try
                        Dim BoreChartStr As String
                        Try
                            ' One trailing CRLF is removed because the import writes the text back
                            ' with WriteLine, which adds a line ending again.
                            BoreChartStr = My.Computer.FileSystem.ReadAllText(FileReadPath & "\BoreChartCfg.txt")
                            If BoreChartStr.EndsWith(vbCrLf) Then
                                BoreChartStr = BoreChartStr.Remove(BoreChartStr.Length - 2, 2)
                            End If
                        Catch ex As Exception
                            MsgBox(ex.Message, vbOKOnly, MSG_CAPTION)
                            ' Exit Sub here skips the final save, so the export file keeps only
                            ' the empty root written above and IsSettingsTransferred stays False.
                            Exit Sub
                        End Try

                        ' The whole text goes into one MDToolsBoreChartcfg element, the tag
                        ' ImportSettings looks for first when importing chart settings.
                        AddTextDocumentToXmlFile(BoreChartStr, xmlNewReadDoc)
                    Catch ex As Exception

                        MsgBox(resManager.GetString("MachiningChartSettingFileNotFound"), vbOKOnly, MSG_CAPTION)
                    End Try
                Else
                    Try
                        XmlReadDoc.Load(FileReadPath & "\BoreChart.xml")
                        AddXmlDocumentToExitingXmlDocument(xmlNewReadDoc, XmlReadDoc)
                    Catch ex As Exception

                        MsgBox(resManager.GetString("DrawingSettingFileNotFound"), vbOKOnly, MSG_CAPTION)

                    End Try

                End If

            End If
            ' The merged document is saved once. IsSettingsTransferred becomes True even if some
            ' sections showed a not-found message and were left out.
            xmlNewReadDoc.Save(ExportedSettingFilePath)
            IsSettingsTransferred = True

        Catch ex As Exception
            MsgBox(ex.Message, vbOKOnly, MSG_CAPTION)
        End Try
    End Sub
    ''' <summary>
    ''' Matches the trimmed text exactly and case-sensitively against five version names; anything
    ''' else, including empty text, gives 985.
    ''' </summary>
    Private Function GetMDToolsVersion(ByVal strVersion As String) As Integer
        If strVersion.Trim = "MDTools 965" Then
            GetMDToolsVersion = 965
        ElseIf strVersion.Trim = "MDTools 960" Then
            GetMDToolsVersion = 960
        ElseIf strVersion.Trim = "MDTools 970" Then
            GetMDToolsVersion = 970
        ElseIf strVersion.Trim = "MDTools 975" Then
            GetMDToolsVersion = 975
        ElseIf strVersion.Trim = "MDTools 980" Then
            GetMDToolsVersion = 980
        Else
            GetMDToolsVersion = 985
        End If
    End Function
    ''' <summary>
    ''' Loads the chosen export file, checks its root element, then writes each ticked section into
    ''' the matching settings file. The target is the common application data folder when it can be
    ''' written, and the roaming one otherwise. Chart data is taken from the text form first, and
    ''' from the XML form only when no text form is present. After a write to the common folder, the
    ''' files are mirrored to the roaming folder.
    ''' </summary>
    Sub ImportSettings(ByVal ChkcomnApp As Boolean, ByVal chkMachiningDrawing As Boolean, ByVal chkMachiningChart As Boolean, ByVal chkMachiningcallout As Boolean)
        Dim FSO As Scripting.IFileSystem3 = New Scripting.FileSystemObject
        Dim ImportedSettingFilePath As String = UCimportExport1.TbxFilePath.Text
        IsSettingsTransferred = False
        ' This local Folderpath hides the form-level field of the same name for the rest of the
        ' method.
        Dim Folderpath As String
        If ImportedSettingFilePath <> String.Empty Then
            Folderpath = GetFolderPath(Environment.SpecialFolder.CommonApplicationData)
            Folderpath = Folderpath & MDToolsFolderPath64
            Dim IsAppdataFolderUsed As Boolean
            ' Opening BoreChart.xml for append tests write access to the common folder and creates
            ' an empty file if none exists. On failure the roaming folder is used, and it is
            ' created when missing.
            Try
                Dim file As StreamWriter
                file = New StreamWriter(Folderpath & "\BoreChart.xml", True)
                file.Close()
                file.Dispose()
            Catch ex As Exception
                IsAppdataFolderUsed = True
                Dim strLocalAppData As String = GetFolderPath(Environment.SpecialFolder.ApplicationData)
                If Not Directory.Exists(strLocalAppData & MDToolsFolderPath64) Then
                    Directory.CreateDirectory(strLocalAppData & MDToolsFolderPath64)
                End If
                Folderpath = strLocalAppData & MDToolsFolderPath64

            End Try
            XmlSettingDoc = New XmlDocument
            ' With no resolver, DTDs and external entities referenced by the chosen file are not
            ' fetched during Load.
            XmlSettingDoc.XmlResolver = Nothing
            Try
                XmlSettingDoc.Load(ImportedSettingFilePath)
            Catch ex As Exception
                MsgBox(resManager.GetString("UnrecognizableFileFormat") + " " + ImportedSettingFilePath, vbOKOnly, MSG_CAPTION)
                Exit Sub
            End Try
            Dim RootNode As XmlElement = XmlSettingDoc.DocumentElement
            LocalAppDataPath = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)
            LocalAppDataPath = LocalAppDataPath & MDToolsFolderPath64

            ' ExportSettings writes this root name; any other root is rejected with the format
            ' message, and IsSettingsTransferred stays False.
            If RootNode.Name = "MDToolsSettings" Then
                Dim newxmlNodeList As XmlNodeList

                If chkMachiningDrawing Then
                    ' GetElementsByTagName searches the whole document at any depth, and
                    ' ProcessforNodeList works on the first match.
                    newxmlNodeList = XmlSettingDoc.GetElementsByTagName("SettingFields")
                    ProcessforNodeList(newxmlNodeList, Folderpath & "\DrawingSettings.xml", 2)
                End If
                If chkMachiningcallout Then
                    newxmlNodeList = XmlSettingDoc.GetElementsByTagName("MachiningCalloutSetting")
                    ProcessforNodeList(newxmlNodeList, Folderpath & "\MachiningSequence.xml", 3)
                End If
                If ChkcomnApp Then
                    newxmlNodeList = XmlSettingDoc.GetElementsByTagName("UtilityParam")
                    ProcessforNodeList(newxmlNodeList, Folderpath & "\Settings.xml", 4)
                    ' The database section is imported through code 7, which passes over a file
                    ' that lacks it without a message.
                    newxmlNodeList = XmlSettingDoc.GetElementsByTagName("VESTMDToolsSqlSetting")
                    ProcessforNodeList(newxmlNodeList, Folderpath & "\MDToolsSqlDBSettings.xml", 7)
                End If

                ' The text-form chart element is tried first with code 5. If it was absent or the
                ' attempt threw, the XML formats are imported with code 6. Exceptions from either
                ' attempt are swallowed.
                Dim isMachiningChartSelected As Boolean = False
                If chkMachiningChart Then
                    Try
                        newxmlNodeList = XmlSettingDoc.GetElementsByTagName("MDToolsBoreChartcfg")
                        ProcessforNodeList(newxmlNodeList, Folderpath & "\BoreChart.xml", 5, Folderpath)
                        If newxmlNodeList.Count > 0 Then
                            isMachiningChartSelected = True
                        End If

                    Catch ex As Exception

                    End Try
                    Try
                        If Not isMachiningChartSelected Then
                            newxmlNodeList = XmlSettingDoc.GetElementsByTagName("MachiningChartFormats")
                            ProcessforNodeList(newxmlNodeList, Folderpath & "\BoreChart.xml", 6)
                        End If

                    Catch ex As Exception

                    End Try
                End If


                ' When the common folder was written, the five settings files found there are
                ' copied to the roaming folder, whether or not their sections were part of this
                ' import.
                If Not IsAppdataFolderUsed Then
                    MakeADuplicateCopyOfSettingFile(Folderpath, LocalAppDataPath)
                End If
                ' Set even when a section was reported as missing from the imported file, so the
                ' success message still appears.
                IsSettingsTransferred = True

            Else
                MsgBox(resManager.GetString("UnrecognizableFileFormat") + " " + ImportedSettingFilePath, vbOKOnly, MSG_CAPTION)
                Exit Sub

            End If
        End If

    End Sub

    ''' <summary>
    ''' Dispatches one section by code: 1 meet list, 2 drawing, 3 callout sequence, 4 application
    ''' settings, 5 chart text, 6 chart XML formats, 7 database settings. Codes 1 to 4 and 6 report
    ''' an empty match list and return, while codes 5 and 7 skip it silently. Codes 1 to 4 and 7
    ''' create the target if it is missing and copy or merge the first matched element through
    ''' ProcessForNode.
    ''' </summary>
    Sub ProcessforNodeList(ByVal newXmlNodeList As XmlNodeList, ByVal GlobalPath As String, ByVal SCase As Integer, Optional ByVal CurrentFolderPath As String = Nothing)
        Dim ReadAppStr As String
        Dim IsNewFile As Boolean
        Dim XmlAppeDoc As New XmlDocument
        Dim RootAppeNode As XmlNode
        Dim AttributeCount As Integer
        Select Case SCase
            Case 1 'For Meetlist file
                If newxmlNodeList.Count = 0 Then
                    MsgBox(resManager.GetString("ImportedSettingFileNotContainMeetlistSettings"), vbOKOnly, MSG_CAPTION)
                    Exit Sub
                End If
                ' GetExistingFileName creates an empty file when it is missing and sets IsNewFile,
                ' which makes ProcessForNode write the whole imported element instead of merging.
                ReadAppStr = GetExistingFileName(GlobalPath, IsNewFile)
                ProcessForNode(newXmlNodeList, ReadAppStr, IsNewFile)
            Case 2 ' For Drawing files
                If newxmlNodeList.Count = 0 Then
                    MsgBox(resManager.GetString("ImportedSettingFileNotContainMachiningDrawingSettings"), vbOKOnly, MSG_CAPTION)
                    Exit Sub
                End If
                ReadAppStr = GetExistingFileName(GlobalPath, IsNewFile)
                ProcessForNode(newxmlNodeList, ReadAppStr, IsNewFile)
            Case 3 'For Machining callout settings
                If newxmlNodeList.Count = 0 Then
                    MsgBox(resManager.GetString("ImportedSettingFileNotContainMachiningCalloutSettings"), vbOKOnly, MSG_CAPTION)
                    Exit Sub
                End If
                ReadAppStr = GetExistingFileName(GlobalPath, IsNewFile)
                ProcessForNode(newxmlNodeList, ReadAppStr, IsNewFile)
            Case 4 'for App settings
                If newxmlNodeList.Count = 0 Then
                    MsgBox(resManager.GetString("ImportedSettingFileNotContainCommanApplicationSettings"), vbOKOnly, MSG_CAPTION)
                    Exit Sub
                End If
                ReadAppStr = GetExistingFileName(GlobalPath, IsNewFile)
                ProcessForNode(newxmlNodeList, ReadAppStr, IsNewFile)
                ' After the merge the file is read back so that NumberOfNets matches the number of
                ' child nodes under MDToolsNetName. For example, three net entries set the text of
                ' NumberOfNets' first child to "3"; with no MDToolsNetName the count stays 0 and
                ' "0" is written.
                XmlAppeDoc = populateXmlData(ReadAppStr)
                RootAppeNode = XmlAppeDoc.DocumentElement
                If Not RootAppeNode Is Nothing Then
                    Dim v As XmlNode
                    For Each v In RootAppeNode.ChildNodes
                        If Trim(v.Name).ToUpperInvariant = Trim("MDToolsNetName").ToUpperInvariant Then
                            AttributeCount = v.ChildNodes.Count
                            Exit For
                        End If
                    Next
                    Dim x As XmlNode
                    x = RootAppeNode.SelectSingleNode("NumberOfNets")
                    If (x IsNot Nothing) Then x.ChildNodes(0).InnerText = CStr(AttributeCount)
                    XmlAppeDoc.Save(ReadAppStr)
                End If
            Case 5 'Getting the list of formats form bore chart txt file in local appdata folder
                Dim ReadAppStr1 As String
                If newxmlNodeList.Count <> 0 Then
                    ' Existing formats in BoreChart.xml are read into Formats and the file is
                    ' recreated empty. The imported text is then written to a temporary file in
                    ' the target folder and parsed line by line into formats that replace
                    ' same-named ones.
                    ReadAppStr1 = GetNewFileNameAndExistingFormats(GlobalPath, IsNewFile)
                    CreateTextFileInAppDataFolder(newxmlNodeList, CurrentFolderPath + "\TempBoreChartCfg.txt")
                    ProcessForNodeforOlderversion(newxmlNodeList, ReadAppStr1, IsNewFile, CurrentFolderPath + "\TempBoreChartCfg.txt")
                End If
            Case 6 'Getting the content of formats form  bore chart in xml file to save in local appadata folder
                If newxmlNodeList.Count = 0 Then
                    MsgBox(resManager.GetString("ImportedSettingFileNotContainMachiningChartSettings"), vbOKOnly, MSG_CAPTION)
                    Exit Sub
                End If
                ' Existing formats are read into Formats while the file is left in place;
                ' PopulateMachiningChartFormatInXML then merges the imported formats and rewrites
                ' the file.
                ReadAppStr = GetExistingFormats(GlobalPath, IsNewFile)
                PopulateMachiningChartFormatInXML(newxmlNodeList, GlobalPath, ReadAppStr)

            Case 7
                If newxmlNodeList.Count <> 0 Then
                    ReadAppStr = GetExistingFileName(GlobalPath, IsNewFile)
                    ProcessForNode(newxmlNodeList, ReadAppStr, IsNewFile)
                End If
        End Select

    End Sub
    ''' <summary>
    ''' Stores the text through InnerText, so characters that need escaping are escaped on save and
    ''' come back unchanged when the import reads InnerText.
    ''' </summary>
    Public Sub AddTextDocumentToXmlFile(ByVal TextDocumenttext As String, ByRef RefXmlDocument As XmlDocument)
        Dim RootAppeNode As XmlElement = RefXmlDocument.DocumentElement
        Dim newNode As XmlElement = RefXmlDocument.CreateElement("MDToolsBoreChartcfg")
        newNode.InnerText = TextDocumenttext
        RootAppeNode.AppendChild(newNode)
    End Sub
    ''' <summary>
    ''' Overwrites each of the five files in LocalPath that exists in GlobalPath. One Try covers all
    ''' the copies, so the first failure, such as a missing destination folder, ends the remaining
    ''' copies without a message.
    ''' </summary>
    Sub MakeADuplicateCopyOfSettingFile(ByVal GlobalPath As String, ByVal LocalPath As String)
        Try
            If File.Exists(GlobalPath & "\MachiningSequence.xml") Then
                File.Copy(GlobalPath & "\MachiningSequence.xml", LocalPath & "\MachiningSequence.xml", True)
            End If
            If File.Exists(GlobalPath & "\DrawingSettings.xml") Then
                File.Copy(GlobalPath & "\DrawingSettings.xml", LocalPath & "\DrawingSettings.xml", True)
            End If
            If File.Exists(GlobalPath & "\BoreChart.xml") Then
                File.Copy(GlobalPath & "\BoreChart.xml", LocalPath & "\BoreChart.xml", True)
            End If

            If File.Exists(GlobalPath & "\Settings.xml") Then
                File.Copy(GlobalPath & "\Settings.xml", LocalPath & "\Settings.xml", True)
            End If
            If File.Exists(GlobalPath & "\MDToolsSqlDBSettings.xml") Then
                File.Copy(GlobalPath & "\MDToolsSqlDBSettings.xml", LocalPath & "\MDToolsSqlDBSettings.xml", True)
            End If

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Finds the last top-level node of the target that is not the XML declaration, normally its
    ''' root element. It then appends a deep copy of each top-level node of the source that is not a
    ''' declaration. For example, merging a file whose root is UtilityParam gives the export root a
    ''' UtilityParam child holding that whole tree, which the import later finds by tag name. Any
    ''' exception is swallowed and the section is left out.
    ''' </summary>
    Sub AddXmlDocumentToExitingXmlDocument(ByRef ParentXmlDocument As XmlDocument, ByVal MergedXmlDocument As XmlDocument)
        Dim parentNode As XmlNode

        Try
            Dim childNodes As XmlNodeList
            childNodes = ParentXmlDocument.ChildNodes
            Dim child As XmlNode
            For Each child In childNodes
                If child.NodeType <> XmlNodeType.XmlDeclaration Then parentNode = child
            Next
            '' to import the child nodes from another XML document

            childNodes = Nothing
            childNodes = MergedXmlDocument.ChildNodes
            Dim newChild As XmlNode
            For Each newChild In childNodes
                ' ImportNode makes a copy owned by the target document, so the edits below leave
                ' the source document unchanged.
                Dim childNode As XmlNode = ParentXmlDocument.ImportNode(newChild, True)
                '--------------------------
                'code added in v5.5 to empty the password on export
                '--------------------------
                If childNode.NodeType <> XmlNodeType.XmlDeclaration Then
                    If childNode.Name = "VESTMDToolsSqlSetting" Then
                        Dim VESTMDToolsSqlSetting As XmlNodeList = childNode.ChildNodes
                        For Each VESTMDToolsSqlSettingChild As XmlNode In VESTMDToolsSqlSetting
                            ' A non-empty Password under the database settings is cleared in the
                            ' copy, so the export file carries an empty password while the source
                            ' file keeps its value.
                            If VESTMDToolsSqlSettingChild.Name = "Password" And VESTMDToolsSqlSettingChild.InnerText <> "" Then
                                Dim oldChild As XmlNode = VESTMDToolsSqlSettingChild
                                VESTMDToolsSqlSettingChild.InnerText = ""
                                childNode.ReplaceChild(VESTMDToolsSqlSettingChild, oldChild)
                                Exit For
                            End If
                        Next
                    End If
                    parentNode.InsertAfter(childNode, parentNode.LastChild)
                End If
            Next
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Creates an empty file when FullFileName is missing and reports that through IsNewFile. When
    ''' the file exists, IsNewFile is left as the caller passed it, and the callers pass an unset
    ''' local, which is False.
    ''' </summary>
    Public Function GetExistingFileName(ByVal FullFileName As String, ByRef IsNewFile As Boolean) As String
        If Not File.Exists(FullFileName) Then
            File.Create(FullFileName).Close()
            IsNewFile = True
        End If
        GetExistingFileName = FullFileName
    End Function
    ''' <summary>
    ''' Reads any formats in the existing file into Formats, then deletes the file and recreates it
    ''' empty, trying the delete once more if the first attempt throws. IsNewFile is set True in
    ''' both branches, so code 5 always rebuilds the file from Formats.
    ''' </summary>
    Public Function GetNewFileNameAndExistingFormats(ByVal FullFileName As String, ByRef IsNewFile As Boolean) As String
        If File.Exists(FullFileName) Then
            Try
                If My.Computer.FileSystem.FileExists(FullFileName) Then
                    Dim OldFormats As MachiningChartFormats = MachiningChartFormats.ReadFromXML(FullFileName)
                    If OldFormats.Formats.Count > 0 Then
                        For Each OldFormat As MachiningChartFormat In OldFormats.Formats
                            Formats.Add(OldFormat)
                        Next
                    End If
                    OldFormats = Nothing
                End If

            Catch ex As Exception

            End Try
            Try
                File.Delete(FullFileName)
            Catch ex As Exception
                File.Delete(FullFileName)
            End Try

            File.Create(FullFileName).Close()
            IsNewFile = True
        Else
            File.Create(FullFileName).Close()
            IsNewFile = True
        End If
        GetNewFileNameAndExistingFormats = FullFileName
    End Function
    ''' <summary>
    ''' Uses only the first matched element. For a new file, it writes an empty root of the same
    ''' name, reloads it and deep-copies every child, so the file equals the imported section. For
    ''' an existing file, each child is merged on its own: net names together with the sibling that
    ''' follows them, energy-efficiency options through their own routine, and everything else leaf
    ''' by leaf through SetValueofChildNode.
    ''' </summary>
    Public Sub ProcessForNode(ByVal newXmlNodeList As XmlNodeList, ByVal FullFileName As String, ByVal IsNewFile As Boolean)

        Dim newNode As XmlNode = newxmlNodeList.Item(0)
        If IsNewFile Then


            ' Writing the root through XmlWriter first gives the new file a declaration and a root
            ' element, so it can be loaded and filled as a document.
            Dim writer As XmlWriter = XmlWriter.Create(FullFileName)
            writer.WriteStartDocument()
            writer.WriteStartElement(newNode.Name)
            writer.WriteEndDocument()
            writer.Close()
            Dim xmlReadDoc As New XmlDocument
            xmlReadDoc.Load(FullFileName)
            Dim RootNode As XmlNode = xmlReadDoc.SelectSingleNode(newNode.Name)
            Dim newChildNode As XmlNode
            For Each newChildNode In newNode.ChildNodes
                AppendChild(RootNode, newChildNode, xmlReadDoc)
            Next
            xmlReadDoc.Save(FullFileName)
        Else


            Dim newChildnodes As XmlNodeList = newNode.ChildNodes
            For Each childnode As XmlNode In newChildnodes
                If Trim(childnode.Name).ToUpperInvariant = Trim("MDToolsNetName").ToUpperInvariant Then
                    SetValueofChildNodeForNetNameAndColor(childnode, FullFileName)
                ElseIf Not Trim(childnode.Name).ToUpperInvariant = Trim("MDToolsNetColor").ToUpperInvariant Then
                    If Trim(childnode.Name).ToUpperInvariant = Trim("EnergyEfficiencyOptions").ToUpperInvariant Then
                        ' An options element without an XDrillCavitiesMM child marks the imported
                        ' file as the older layout. Only then is the database unit read from the
                        ' same section to decide where drill-cavity data goes.
                        If (From item As XmlNode In childnode.ChildNodes Where String.Equals(item.Name, "XDrillCavitiesMM", StringComparison.OrdinalIgnoreCase) Select item).Count > 0 Then
                            isOlderVersionSettings = False
                        Else
                            isOlderVersionSettings = True
                        End If
                        If isOlderVersionSettings Then
                            isDatabaseUnitMMinExportedFile = GetDatabaseUnitSetInImportedFile(newXmlNodeList)
                        End If
                        SetValueOfChildNodeForEnergyEfficiency(childnode, FullFileName)
                    Else
                        SetValueofChildNode(childnode, FullFileName)
                    End If
                End If
                ' Emptying the path after every top-level child makes the next child start again
                ' from the section root.
                ParentNameList = Nothing
            Next
        End If

    End Sub

    ''' <summary>
    ''' Works like ProcessForNode without the net, color and energy-efficiency special cases; every
    ''' child of an existing file is merged leaf by leaf.
    ''' </summary>
    Public Sub ProcessForNodeforOlderVersionMeetlist(ByVal newXmlNodeList As XmlNodeList, ByVal FullFileName As String, ByVal IsNewFile As Boolean)

        Dim newNode As XmlNode = newxmlNodeList.Item(0)
        If IsNewFile Then
            Dim writer As XmlWriter = XmlWriter.Create(FullFileName)
            writer.WriteStartDocument()
            writer.WriteStartElement(newNode.Name)
            writer.WriteEndDocument()
            writer.Close()
            Dim xmlReadDoc As New XmlDocument
            xmlReadDoc.Load(FullFileName)
            Dim RootNode As XmlNode = xmlReadDoc.SelectSingleNode(newNode.Name)
            Dim newChildNode As XmlNode
            For Each newChildNode In newNode.ChildNodes
                AppendChild(RootNode, newChildNode, xmlReadDoc)
            Next
            xmlReadDoc.Save(FullFileName)
        Else

            Dim newChildnodes As XmlNodeList = newNode.ChildNodes
            For Each childnode As XmlNode In newChildnodes
                SetValueofChildNode(childnode, FullFileName)

                ParentNameList = Nothing
            Next
        End If

    End Sub
    ''' <summary>
    ''' ImportNode is needed because a node from another document cannot be appended directly.
    ''' Failures show a message, and the caller carries on.
    ''' </summary>
    Sub AppendChild(ByRef ParentNode As XmlNode, ByVal childNode As XmlNode, ByRef XMLDoc As XmlDocument)
        Try

            Dim childNode1 As XmlNode = XMLDoc.ImportNode(childNode, True)
            ParentNode.AppendChild(childNode1)
        Catch ex As Exception
            MsgBox(resManager.GetString("ErrorOccurredWhileWritingTheSettingsFile"), vbOKOnly, MSG_CAPTION)
        End Try
    End Sub
    ''' <summary>
    ''' Copies the children of childNodes, not the node itself, into ParentNode. The first failure
    ''' shows a message and stops the remaining copies.
    ''' </summary>
    Sub AppendChildV2(ByRef ParentNode As XmlNode, ByVal childNodes As XmlNode, ByRef XMLDoc As XmlDocument)
        Try
            Dim childNode1 As XmlNode
            For Each ChildNoe1 In childNodes.ChildNodes
                childNode1 = XMLDoc.ImportNode(CType(ChildNoe1, XmlNode), True)
                ParentNode.AppendChild(childNode1)
            Next

        Catch ex As Exception
            MsgBox(resManager.GetString("ErrorOccurredWhileWritingTheSettingsFile"), vbOKOnly, MSG_CAPTION)
        End Try
    End Sub
    ''' <summary>
    ''' Walks an imported subtree depth first, pushing each element's name onto ParentNameList. A
    ''' leaf element with attributes has each attribute written through ModifyValueUsingAttribute
    ''' until one call returns False. A text node is written through ModifyValueUsingElement when
    ''' its parent is the last name on the path. For example, an imported Units holding the text MM
    ''' pushes "Units", and its text node then writes MM into Units in the file. Empty elements with
    ''' no attributes change nothing.
    ''' </summary>
    Sub SetValueofChildNode(ByVal Node As XmlNode, ByVal FullFileName As String)
        If Node.NodeType = XmlNodeType.Element Then
            Dim index As Integer
            If ParentNameList Is Nothing Then
                index = 0
            Else
                index = ParentNameList.Length
            End If
            ' Grows the array by one and puts the name at the new end, so a path of length 2
            ' becomes length 3.
            ReDim Preserve ParentNameList(index)
            ParentNameList(index) = Node.Name
            HasParent = True


            If Node.ChildNodes.Count > 0 Then
                Dim xmlNode As XmlNode
                For Each xmlNode In Node.ChildNodes()
                    SetValueofChildNode(xmlNode, FullFileName)


                Next

            ElseIf Node.Attributes.Count > 0 Then
                Dim xmlAttributeColl As XmlAttributeCollection
                Dim xmlAttrib As XmlAttribute
                Dim atrributeCount As Integer = Node.Attributes.Count
                Dim LastAttribute As Boolean
                xmlAttributeColl = Node.Attributes
                If Not xmlAttributeColl Is Nothing Then
                    Dim i As Integer = 0
                    For Each xmlAttrib In xmlAttributeColl
                        i += 1
                        If i = atrributeCount Then
                            LastAttribute = True
                        End If
                        If Not ModifyValueUsingAttribute(xmlAttrib.Name, xmlAttrib.Value, ParentNameList, FullFileName, LastAttribute) Then Exit For
                    Next
                End If

            End If
        End If
        ' The parent-name check ties the text to the element that was last pushed, since the
        ' Modify methods may already have shortened the path.
        If HasParent And Node.NodeType = XmlNodeType.Text Then
            Dim NodeName As String = Node.ParentNode.Name
            If ParentNameList(ParentNameList.Length - 1) = NodeName Then
                ModifyValueUsingElement(ParentNameList, Node.InnerText, FullFileName, Node)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Replaces the children of the existing MDToolsNetName and MDToolsNetColor with those of the
    ''' imported MDToolsNetName and of the node right after it, which is taken as the imported color
    ''' list. The existing pair is found by scanning the root's children until the color element is
    ''' reached; if either one is missing, nothing changes. For example, two existing nets and four
    ''' imported ones leave four entries in both lists.
    ''' </summary>
    Sub SetValueofChildNodeForNetNameAndColor(ByVal Node As XmlNode, ByVal FullFileName As String)
        Dim XmlDoc As New XmlDocument
        If Not File.Exists(FullFileName) Then
            MsgBox(resManager.GetString("SettingsFileDoesNotExist") + Environment.NewLine + FullFileName, vbOKOnly, MSG_CAPTION)
            Exit Sub
        End If
        XmlDoc = populateXmlData(FullFileName)
        Dim rootnode As XmlNode
        rootnode = XmlDoc.DocumentElement
        Dim NetNameOld, NetColorOld As XmlNode
        Dim x As XmlNode
        For Each x In rootnode.ChildNodes
            If Trim(x.Name).ToUpperInvariant = Trim("MDToolsNetName").ToUpperInvariant Then
                NetNameOld = x
            ElseIf Trim(x.Name).ToUpperInvariant = Trim("MDToolsNetColor").ToUpperInvariant Then
                NetColorOld = x
                Exit For
            End If
        Next
        Dim NetNameNew As XmlNode = Node.NextSibling
        If NetNameOld Is Nothing OrElse NetColorOld Is Nothing Then Exit Sub
        ' RemoveAll also drops attributes, so the existing elements keep only their names and the
        ' imported children.
        NetNameOld.RemoveAll()
        NetColorOld.RemoveAll()

        For Each v1 As XmlNode In Node.ChildNodes
            AppendChild(NetNameOld, v1, XmlDoc)
        Next
        For Each v2 As XmlNode In NetNameNew.ChildNodes
            AppendChild(NetColorOld, v2, XmlDoc)
        Next
        XmlDoc.Save(FullFileName)
    End Sub
    ''' <summary>
    ''' Merges one energy-efficiency element into the section with the same name under the existing
    ''' root. The existing children are indexed by name first, and the last one wins for duplicates.
    ''' Scalar options overwrite existing text only where the existing node is present, and net
    ''' options have their children replaced. Drill-cavity data depends on the layout: a current
    ''' file copies both lists, an older file with millimetre units rebuilds XDrillCavityMM from the
    ''' XDrillCavity data, and any other file copies XDrillCavity.
    ''' </summary>
    Sub SetValueOfChildNodeForEnergyEfficiency(ByVal Node As XmlNode, ByVal FullFileName As String)
        Dim XmlDoc As New XmlDocument
        Dim EEDrillCavityOptionsNodeOld, EEDrillCavityOptionsMMNodeOld, EEPressureNetOptionsNodeOld, EETankNetOptionsNodeOld, EEDiaOptimizedNodeOld, EEDepthOptimizedNodeOld, EEImperialUnitNodeOld, EECheckXportRatingAtInsertionNodeOld, EEpressureUnitNodeOld As XmlNode
        If Not File.Exists(FullFileName) Then
            MsgBox(resManager.GetString("SettingsFileDoesNotExist") + Environment.NewLine + FullFileName, vbOKOnly, MSG_CAPTION)
            Exit Sub
        End If
        XmlDoc = populateXmlData(FullFileName)
        Dim rootnode As XmlNode
        rootnode = XmlDoc.DocumentElement.SelectSingleNode(Node.Name)
        If Not rootnode Is Nothing Then
            Dim x As XmlNode
            For Each x In rootnode.ChildNodes
                If Trim(x.Name).ToUpperInvariant = Trim("XDrillCavity").ToUpperInvariant Then
                    EEDrillCavityOptionsNodeOld = x
                ElseIf Trim(x.Name).ToUpperInvariant = Trim("XDrillCavityMM").ToUpperInvariant Then
                    EEDrillCavityOptionsMMNodeOld = x
                ElseIf Trim(x.Name).ToUpperInvariant = Trim("PressureNetOptions").ToUpperInvariant Then
                    EEPressureNetOptionsNodeOld = x
                ElseIf Trim(x.Name).ToUpperInvariant = Trim("TankNetOptions").ToUpperInvariant Then
                    EETankNetOptionsNodeOld = x
                ElseIf Trim(x.Name).ToUpperInvariant = Trim("EEDiaOptimized").ToUpperInvariant Then
                    EEDiaOptimizedNodeOld = x
                ElseIf Trim(x.Name).ToUpperInvariant = Trim("EEDepthOptimized").ToUpperInvariant Then
                    EEDepthOptimizedNodeOld = x
                ElseIf Trim(x.Name).ToUpperInvariant = Trim("ImperialUnit").ToUpperInvariant Then
                    EEImperialUnitNodeOld = x
                ElseIf Trim(x.Name).ToUpperInvariant = Trim("CheckXPortRatingAtInsertion").ToUpperInvariant Then
                    EECheckXportRatingAtInsertionNodeOld = x
                ElseIf Trim(x.Name).ToUpperInvariant = Trim("PressureUnit").ToUpperInvariant Then
                    EEpressureUnitNodeOld = x
                End If
            Next
        End If
        For Each v As XmlNode In Node.ChildNodes
            If Not isOlderVersionSettings Then
                If Trim(v.Name).ToUpperInvariant = Trim("XDrillCavity").ToUpperInvariant Then
                    AppendNode(rootnode, v, XmlDoc, EEDrillCavityOptionsNodeOld)
                ElseIf Trim(v.Name).ToUpperInvariant = Trim("XDrillCavityMM").ToUpperInvariant Then
                    AppendNode(rootnode, v, XmlDoc, EEDrillCavityOptionsMMNodeOld)
                End If
            Else
                If Trim(v.Name).ToUpperInvariant = Trim("XDrillCavity").ToUpperInvariant Then
                    ' For example, an older file with unit MM whose XDrillCavity has two entries
                    ' of three values each leaves the existing XDrillCavityMM with two new
                    ' XDrillCavityMM entries holding copies of those three values. Without an
                    ' existing XDrillCavityMM, nothing is written.
                    If isDatabaseUnitMMinExportedFile Then
                        If EEDrillCavityOptionsMMNodeOld IsNot Nothing Then
                            EEDrillCavityOptionsMMNodeOld.RemoveAll()
                            AddXDrillCavityMMNodes(v, EEDrillCavityOptionsMMNodeOld, XmlDoc)
                        End If
                    Else
                        AppendNode(rootnode, v, XmlDoc, EEDrillCavityOptionsNodeOld)
                    End If
                End If
            End If
            If Trim(v.Name).ToUpperInvariant = Trim("EEDiaOptimized").ToUpperInvariant Then
                If EEDiaOptimizedNodeOld IsNot Nothing Then
                    EEDiaOptimizedNodeOld.InnerText = v.InnerText
                End If
            ElseIf Trim(v.Name).ToUpperInvariant = Trim("EEDepthOptimized").ToUpperInvariant Then
                If EEDepthOptimizedNodeOld IsNot Nothing Then
                    EEDepthOptimizedNodeOld.InnerText = v.InnerText
                End If
            ElseIf Trim(v.Name).ToUpperInvariant = Trim("ImperialUnit").ToUpperInvariant Then
                If EEImperialUnitNodeOld IsNot Nothing Then
                    EEImperialUnitNodeOld.InnerText = v.InnerText
                End If
            ElseIf Trim(v.Name).ToUpperInvariant = Trim("CheckXPortRatingAtInsertion").ToUpperInvariant Then
                If EECheckXportRatingAtInsertionNodeOld IsNot Nothing Then
                    EECheckXportRatingAtInsertionNodeOld.InnerText = v.InnerText
                End If
            ElseIf Trim(v.Name).ToUpperInvariant = Trim("PressureUnit").ToUpperInvariant Then
                If EEpressureUnitNodeOld IsNot Nothing Then
                    EEpressureUnitNodeOld.InnerText = v.InnerText
                End If
            ElseIf Trim(v.Name).ToUpperInvariant = Trim("PressureNetOptions").ToUpperInvariant Then
                If EEPressureNetOptionsNodeOld IsNot Nothing Then
                    EEPressureNetOptionsNodeOld.RemoveAll()
                    AppendChildV2(EEPressureNetOptionsNodeOld, v, XmlDoc)
                End If
            ElseIf Trim(v.Name).ToUpperInvariant = Trim("TankNetOptions").ToUpperInvariant Then
                If EETankNetOptionsNodeOld IsNot Nothing Then
                    EETankNetOptionsNodeOld.RemoveAll()
                    AppendChildV2(EETankNetOptionsNodeOld, v, XmlDoc)
                End If

            End If
        Next

        ' The whole file is saved once, after all children have been merged.
        XmlDoc.Save(FullFileName)
    End Sub
    ''' <summary>
    ''' Returns the position of the first child whose trimmed text matches case-insensitively, or -1
    ''' if none does. For example, children with the texts "A", " b " and "C" and a target of "B"
    ''' give 1.
    ''' </summary>
    Private Function GetIndexFromNode(ByVal CurrentNodeInXml As XmlNode, ByVal TobeImportedChildNode As XmlNode) As Integer
        Dim index As Integer = 0
        Dim bandFound As Boolean = False
        For Each vs As XmlNode In CurrentNodeInXml
            If Trim(vs.InnerText).ToUpperInvariant = Trim(TobeImportedChildNode.InnerText).ToUpperInvariant Then
                bandFound = True
                Exit For
            End If
            index += 1

        Next
        If Not bandFound Then index = -1
        Return index
    End Function
    ''' <summary>
    ''' Writes the first matched element's text to FullFileName as ASCII, creating or overwriting
    ''' the file; WriteLine adds back the line ending that the export stripped.
    ''' </summary>
    Public Sub CreateTextFileInAppDataFolder(ByVal newXmlNodeList As XmlNodeList, ByVal FullFileName As String)
        Dim FSO As Scripting.IFileSystem3 = New Scripting.FileSystemObject
        Dim file As Scripting.ITextStream
        file = FSO.OpenTextFile(FullFileName, Scripting.IOMode.ForWriting, True, Scripting.Tristate.TristateFalse)
        Dim strTextDocument As String = newxmlNodeList.Item(0).InnerText
        file.WriteLine(strTextDocument)
        file.Close()
    End Sub
    ''' <summary>
    ''' Code 5 always passes True here, so the temporary text file is always parsed and merged into
    ''' the XML file.
    ''' </summary>
    Public Sub ProcessForNodeforOlderversion(ByVal newXmlNodeList As XmlNodeList, ByVal FullFileName As String, ByVal IsNewFile As Boolean, ByVal TempFileName As String)
        If IsNewFile Then
            PopulateTextFileFormatInXML(TempFileName, FullFileName)

        End If

    End Sub

    ''' <summary>
    ''' Reloads the file through getChildNode for every attribute and saves it afterwards, so each
    ''' attribute costs one load and one save. Starting from the root child named by the first path
    ''' entry, it descends by the following names and moves to the next sibling when a name is not
    ''' found. The attribute is written only when the element reached carries it and that element's
    ''' name equals the last path entry. The result is False when the path could not be followed,
    ''' which makes SetValueofChildNode stop the remaining attributes; after an exception it is
    ''' still True.
    ''' </summary>
    Public Function ModifyValueUsingAttribute(ByVal AttributeName As String, ByVal NewAttributeValue As String, ByRef ParentNodeNameList() As String, ByVal ConfigFileName As String, ByVal lastAttribute As Boolean) As Boolean
        Dim oParentNode As XmlNode
        Dim count As Integer
        Dim y As Integer
        Try
            Dim i As Integer = 1
            Dim oXmlDomObj As New XmlDocument

            If ParentNameList.Length > 0 Then
                If Not getChildNode(oParentNode, ConfigFileName, ParentNodeNameList, oXmlDomObj) Then
                    Return False
                End If
                Dim oTempParentNode As XmlNode
                ' After the loop y equals the path length, so ParentNodeNameList(y - 1) below is
                ' the last name. With a one-name path the loop does not run and y is 1.
                For y = 1 To ParentNameList.Length - 1
                    oTempParentNode = oParentNode.SelectSingleNode(ParentNodeNameList(y))
                    If oTempParentNode Is Nothing Then
                        i = i + 1
                        oTempParentNode = oParentNode.NextSibling
                        count = oParentNode.ParentNode.ChildNodes.Count

                    End If
                    oParentNode = oTempParentNode
                    If oParentNode Is Nothing Then
                        ' Keeps entries 0 to y-2, that is y-1 names; failing at y = 3 leaves the
                        ' first two names.
                        ReDim Preserve ParentNodeNameList(y - 2)
                        Return False
                    End If
                Next
                If Not oParentNode Is Nothing Then
                    Dim oEleAttribute As XmlAttribute
                    oEleAttribute = oParentNode.Attributes.GetNamedItem(AttributeName)
                    If Not oEleAttribute Is Nothing Then
                        If oEleAttribute.OwnerElement.Name = ParentNodeNameList(y - 1) Then
                            oEleAttribute.Value = NewAttributeValue
                        End If
                    End If
                End If
            End If
            ' The path is cut by count + 1 names when four things hold: the sibling steps counted
            ' in i equal the sibling count recorded at the last fallback, the node reached has no
            ' next sibling, more than one step occurred, and this is the last attribute. It is cut
            ' by one more name if the parent also has no next sibling. For example, a path of
            ' length 5 with count 2 is cut to length 2.
            If (count = i And oParentNode.NextSibling Is Nothing And i > 1) And lastAttribute Then
                ReDim Preserve ParentNodeNameList(ParentNodeNameList.Length - count - 2)
                If oParentNode.ParentNode.NextSibling Is Nothing And ParentNodeNameList.Length > 0 Then
                    ReDim Preserve ParentNodeNameList(ParentNodeNameList.Length - 2)
                End If
            End If

            oXmlDomObj.Save(ConfigFileName)

        Catch ex As Exception
            MsgBox(resManager.GetString("FollowingErrorOccurredWhileSavingDataInto") & " " & Environment.NewLine & ConfigFileName & " " & resManager.GetString("File") & Environment.NewLine & ex.Message, vbOKOnly, MSG_CAPTION)
        End Try

        Return True
    End Function

    ''' <summary>
    ''' Follows the same descent as ModifyValueUsingAttribute and sets the text of the element
    ''' reached, then pops the path. A broken walk does not return early; it skips the write but
    ''' still trims the path and saves. The result is True unless getChildNode fails.
    ''' </summary>
    Public Function ModifyValueUsingElement(ByRef ParentNodeNameList() As String, ByVal UpdateStr As String, ByVal ConfigFileName As String, Optional ByVal CurrentNode As XmlNode = Nothing) As Boolean
        Dim oParentNode As XmlNode
        Dim oXmlDomObj As XmlDocument
        Dim count As Integer
        Dim y As Integer
        Try
            Dim oTempParentNode As XmlNode
            Dim i As Integer = 1
            If ParentNameList.Length > 0 Then
                If Not getChildNode(oParentNode, ConfigFileName, ParentNodeNameList, oXmlDomObj, CurrentNode) Then
                    Return False
                End If

                For y = 1 To ParentNameList.Length - 1
                    oTempParentNode = oParentNode.SelectSingleNode(ParentNodeNameList(y))
                    If oTempParentNode Is Nothing Then
                        i = i + 1
                        oTempParentNode = oParentNode.NextSibling
                        count = oParentNode.ParentNode.ChildNodes.Count

                    End If
                    oParentNode = oTempParentNode
                    If oParentNode Is Nothing Then
                        ReDim Preserve ParentNodeNameList(y - 2)
                        Exit For
                    End If
                Next
                ' The five listed elements keep their current text when the node reached is the
                ' last name on the path, compared on the upper-cased name.
                Dim InVaildNameFromUpdate() As String = {"INSTALLPATH", "RELEASEDATE", "USERMANUALPATH", "LOCALRELATIVEUMPATH", "DOWNLOADLOCALHELPPATH"}
                If Not oParentNode Is Nothing Then

                    If Not (oParentNode.Name.ToUpperInvariant = ParentNodeNameList(y - 1).ToUpperInvariant And InVaildNameFromUpdate.Contains(oParentNode.Name.ToUpperInvariant)) Then
                        oParentNode.InnerText = UpdateStr
                    End If

                End If
            End If

            If ParentNodeNameList.Length > 0 Then
                ' The leaf name is always popped, so [A, B, C] becomes [A, B] and the next sibling
                ' leaf pushes its own name at the same depth.
                ReDim Preserve ParentNodeNameList(ParentNodeNameList.Length - 2)
                ' Because i starts at 1, the i > 0 test always holds; the cut is count + 1 names,
                ' as in ModifyValueUsingAttribute.
                If count = i AndAlso oParentNode IsNot Nothing AndAlso oParentNode.NextSibling Is Nothing AndAlso i > 0 Then
                    ReDim Preserve ParentNodeNameList(ParentNodeNameList.Length - count - 2)
                    If oParentNode.ParentNode.NextSibling Is Nothing And ParentNodeNameList.Length > 0 Then
                        ReDim Preserve ParentNodeNameList(ParentNodeNameList.Length - 2)
                    End If
                End If
            End If

            oXmlDomObj.Save(ConfigFileName)

        Catch ex As Exception
            MsgBox(resManager.GetString("FollowingErrorOccurredWhileSavingDataInto") + " " + Environment.NewLine + ConfigFileName + " " + resManager.GetString("File") + Environment.NewLine + ex.Message, vbOKOnly, MSG_CAPTION)

        End Try

        Return True
    End Function

    ''' <summary>
    ''' Loads the config afresh and returns in oChildNode the root's child named by the first path
    ''' entry. When that child is missing and the text node's parent element has a name starting
    ''' with "Net", the element is copied to the end of the root, so new net entries get added. The
    ''' path is then emptied and the file saved, and the result is False so the caller stops.
    ''' </summary>
    Public Function getChildNode(ByRef oChildNode As XmlNode, ByVal ConfigFileName As String, ByRef ParentNodeNameList() As String, ByRef oXmlDomObj As XmlDocument, Optional ByVal CurNode As XmlNode = Nothing) As Boolean

        'first read the config file
        If Not (File.Exists(ConfigFileName)) Then
            MsgBox(resManager.GetString("SettingsFileDoesNotExist") + Environment.NewLine + ConfigFileName, vbOKOnly, MSG_CAPTION)
            getChildNode = False
            Exit Function
        End If


        oXmlDomObj = populateXmlData(ConfigFileName)
        Dim rootnode As XmlNode
        rootnode = oXmlDomObj.DocumentElement
        oChildNode = rootnode.SelectSingleNode(ParentNodeNameList(0))
        If oChildNode Is Nothing Then
            If CurNode IsNot Nothing AndAlso CurNode.ParentNode.Name.StartsWith("Net") Then
                Dim newchildNode As XmlNode
                newchildNode = oXmlDomObj.ImportNode(CurNode.ParentNode, True)
                rootnode.InsertAfter(newchildNode, rootnode.LastChild)
            End If
            ' ReDim to -1 gives a zero-length array, so the next element pushed by
            ' SetValueofChildNode goes to index 0.
            ReDim Preserve ParentNodeNameList(-1)
            oXmlDomObj.Save(ConfigFileName)
            getChildNode = False
            Exit Function

        End If

        getChildNode = True
    End Function


    ''' <summary>
    ''' Returns the loaded document, or Nothing after a message when the file cannot be read or
    ''' parsed. Callers that use DocumentElement right away need the file to be valid XML.
    ''' </summary>
    Public Function populateXmlData(ByRef FileName As String) As XmlDocument
        Dim XmlDoc As New XmlDocument
        Try
            XmlDoc.Load(FileName)
        Catch ex As Exception
            MsgBox(resManager.GetString("ErrorOccurredWhileReadingTheSettingsFile"), vbOKOnly, MSG_CAPTION)
            XmlDoc = Nothing
            populateXmlData = Nothing
            Exit Function
        End Try

        populateXmlData = XmlDoc
        XmlDoc = Nothing

        Exit Function
    End Function
    ''' <summary>
    ''' Shows a save dialog for export, with the file name preset to the version plus
    ''' "_SettingsFile", or an open dialog otherwise. Both dialogs list XML files and open in My
    ''' Documents. When the dialog is cancelled, nothing is assigned and the result is Nothing.
    ''' </summary>
    Function GetFileName(ByRef strDialogTitle As String, Optional ByRef IsForSave As Boolean = True, Optional ByVal MDToolsVerion As String = Nothing) As String
        ' Any runtime error in this function is skipped, and execution resumes at the next
        ' statement.
        On Error Resume Next
        Dim MyDialog As System.Windows.Forms.FileDialog
        If IsForSave Then
            MyDialog = New System.Windows.Forms.SaveFileDialog
            MyDialog.FileName = String.Concat(MDToolsVerion, "_SettingsFile")
        Else
            MyDialog = New System.Windows.Forms.OpenFileDialog
        End If

        MyDialog.Filter = "XML Files (*.xml) |*.xml"
        MyDialog.FilterIndex = 1
        MyDialog.Title = strDialogTitle
        MyDialog.InitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)
        If MyDialog.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            If MyDialog.FileName <> "" Then
                GetFileName = MyDialog.FileName
            Else

                GetFileName = Nothing
            End If

        End If
    End Function

    ''' <summary>
    ''' Parses one line of the chart text file, whose fields are split on a four-character
    ''' separator. Field 0 is the name, fields 1 to 11 are column specs written as type&amp;display
    ''' name, and fields 12 to 22 hold alignments. Fields 23 to 34 hold, in order, the naming
    ''' option, meet-list option, depth option, depth precision, location precision, row gap, text
    ''' height, the left, right, top and bottom margins, and the diameter precision. A blank line
    ''' leaves ClsFormat untouched.
    ''' </summary>
    Public Sub GetBoreChartFormatSettings(ByVal line As String, ByRef ClsFormat As VESTDrawingGenerator985.MachiningChartFormat)

        Dim StrArr, StrBase As Object
        Dim index, i As Short
        Dim separator As String
        Dim ColumnsList As List(Of VESTDrawingGenerator985.ChartColumn)
        Dim strWidth As String

        Dim iColumn As VESTDrawingGenerator985.ChartColumn
        If Trim(line) <> "" Then
            separator = Chr(235) & Chr(235) & Chr(235) & Chr(235)
            StrArr = Split(line, separator)

            index = -1
            index += 1
            ClsFormat.Name = StrArr(index)
            ColumnsList = New List(Of VESTDrawingGenerator985.ChartColumn)
            ' Field 29 is the text height; below 1 the width string is "1.5", otherwise "25".
            If StrArr(index + 29).Trim < 1 Then
                strWidth = "1.5"
            Else
                strWidth = "25"
            End If
            For i = 1 To 11
                index += 1
                StrBase = Split(StrArr(index), "&")
                ' A column's alignment is read from field (position + 11). For example, a column
                ' in position 2 takes its alignment from field 13. SelectColumnName adds the type
                ' number, so it is taken off here. A type code outside "1" to "11" yields no column.
                SelectColumnName(StrBase(0), StrBase(1), iColumn, StrArr, index + 11 - Val(StrBase(0)), i, strWidth)
                If Not iColumn Is Nothing Then
                    ColumnsList.Add(iColumn)
                    iColumn = Nothing
                End If
            Next
            ' index is 11 after the column loop, and skipping the eleven alignment fields leaves
            ' it at 22, so the naming option is read from field 23.
            index += 11
            ' Leading and trailing zeros are set True regardless of what the file holds.
            ClsFormat.LeadingZeros = True
            ClsFormat.TrailingZeros = True
            index += 1
            ClsFormat.NamingOption = StrArr(index)
            index += 1
            ClsFormat.MeetListOption = StrArr(index)

            ' With meet-list option 3, extra columns come from the first ColumConfiguration
            ' element of the imported document, so ImportSettings must have loaded XmlSettingDoc.
            ' The first child of each entry supplies the property name, display name and alignment
            ' as its first three attributes. Entries with a blank display name are left out.
            If ClsFormat.MeetListOption = 3 Then
                Dim entries As XmlNodeList = XmlSettingDoc.GetElementsByTagName("ColumConfiguration").Item(0).ChildNodes
                For Each childNode As XmlNode In entries

                    If childNode.FirstChild.Attributes.Item(1).Value.Trim <> "" Then
                        Dim newColumn As New ChartColumn
                        newColumn.PropertyType = ConvertStringToProperty(childNode.FirstChild.Attributes.Item(0).Value)
                        newColumn.DisplayName = childNode.FirstChild.Attributes.Item(1).Value
                        newColumn.Alignment = ConvertAlignment(childNode.FirstChild.Attributes.Item(2).Value)
                        ColumnsList.Add(newColumn)
                    End If
                Next
            End If
            ClsFormat.Columns = ColumnsList
            index += 1
            ClsFormat.DepthOption = StrArr(index)
            index += 1
            ClsFormat.DepthPrecision = StrArr(index)
            index += 1
            ' Location precision is stored as its list index, so "2.12" becomes "1".
            ClsFormat.LocationPrecision = ConvertToIndexForLocationPrecision(StrArr(index))
            index += 1
            ClsFormat.RowGap = StrArr(index)

            index += 1
            ClsFormat.TextHeight = StrArr(index)
            index += 1
            ClsFormat.LeftMargin = StrArr(index)
            index += 1
            ClsFormat.RightMargin = StrArr(index)
            index += 1
            ClsFormat.TopMargin = StrArr(index)
            index += 1
            ClsFormat.BottomMargin = StrArr(index)
            index += 1
            ClsFormat.DiameterPrecision = StrArr(index)
        End If

    End Sub
    ''' <summary>
    ''' Maps a column title to its property type, ignoring case, and a name that matches nothing
    ''' leaves the result at the enum's default value. With MeetListSelected, both "Meet List :
    ''' Cavity" and "Meet List " with its trailing space map to meet-list depth; without it, only
    ''' the first does.
    ''' </summary>
    Public Shared Function ConvertStringToProperty(ByVal PropertyName As String, Optional ByVal MeetListSelected As Boolean = False) As ePropertyType
        Select Case PropertyName.ToLowerInvariant

            Case "Cavity ID".ToLowerInvariant
                ConvertStringToProperty = VESTDrawingGenerator985.ePropertyType.t_Cavity
            Case "Face".ToLowerInvariant
                ConvertStringToProperty = VESTDrawingGenerator985.ePropertyType.t_Face
            Case "Location".ToLowerInvariant
                ConvertStringToProperty = VESTDrawingGenerator985.ePropertyType.t_Location
            Case "Operation".ToLowerInvariant
                ConvertStringToProperty = VESTDrawingGenerator985.ePropertyType.t_Operation
            Case "Remarks".ToLowerInvariant
                ConvertStringToProperty = VESTDrawingGenerator985.ePropertyType.t_Remarks
            Case "Diameter".ToLowerInvariant
                ConvertStringToProperty = VESTDrawingGenerator985.ePropertyType.t_Diameter
            Case "Depth".ToLowerInvariant
                ConvertStringToProperty = VESTDrawingGenerator985.ePropertyType.t_Depth
            Case "Angle Alpha".ToLowerInvariant
                ConvertStringToProperty = VESTDrawingGenerator985.ePropertyType.t_AngleAlpha
            Case "Angle Beta".ToLowerInvariant
                ConvertStringToProperty = VESTDrawingGenerator985.ePropertyType.t_AngleBeta
            Case "Quantity".ToLowerInvariant
                ConvertStringToProperty = VESTDrawingGenerator985.ePropertyType.t_Quantity
            Case "Start Dia".ToLowerInvariant
                ConvertStringToProperty = VESTDrawingGenerator985.ePropertyType.t_StartDia
            Case "End Dia".ToLowerInvariant
                ConvertStringToProperty = VESTDrawingGenerator985.ePropertyType.t_EndDia
            Case "Start Depth".ToLowerInvariant
                ConvertStringToProperty = VESTDrawingGenerator985.ePropertyType.t_StartDepth
            Case "End Depth".ToLowerInvariant
                ConvertStringToProperty = VESTDrawingGenerator985.ePropertyType.t_EndDepth
            Case "Edge Offset".ToLowerInvariant
                ConvertStringToProperty = VESTDrawingGenerator985.ePropertyType.t_EdgeOffset
            Case "Center Offset".ToLowerInvariant
                ConvertStringToProperty = VESTDrawingGenerator985.ePropertyType.t_CenterOffset
            Case Else
                If MeetListSelected Then
                    Select Case PropertyName.ToLowerInvariant
                        Case "Meet List : Cavity".ToLowerInvariant
                            ConvertStringToProperty = VESTDrawingGenerator985.ePropertyType.t_Meetlistdepth
                        Case "Meet List ".ToLowerInvariant
                            ConvertStringToProperty = VESTDrawingGenerator985.ePropertyType.t_Meetlistdepth
                    End Select
                Else

                    If PropertyName.ToLowerInvariant = "Meet List : Cavity".ToLowerInvariant Then
                        ConvertStringToProperty = VESTDrawingGenerator985.ePropertyType.t_Meetlistdepth
                    End If
                End If
        End Select

    End Function
    ''' <summary>
    ''' Type codes "1" to "11" map in order to cavity, face, location, operation, remarks, diameter,
    ''' depth, alpha angle, beta angle, quantity and meet-list depth. Any other code leaves
    ''' ChartCloumn as the caller passed it, which is Nothing.
    ''' </summary>
    Public Sub SelectColumnName(ByVal Part1 As String, ByVal Part2 As String, ByRef ChartCloumn As VESTDrawingGenerator985.ChartColumn, ByVal StrArr() As Object, ByVal index As Short, ByVal ColumnIndex As Short, ByVal Columnwidth As String)
        Select Case Part1
            Case "1"
                ChartCloumn = New VESTDrawingGenerator985.ChartColumn
                ChartCloumn.PropertyType = VESTDrawingGenerator985.ePropertyType.t_Cavity
                ChartCloumn.DisplayName = Part2
                ChartCloumn.Alignment = ConvertAlignment(StrArr(index + 1))
            Case "2"
                ChartCloumn = New VESTDrawingGenerator985.ChartColumn
                ChartCloumn.PropertyType = VESTDrawingGenerator985.ePropertyType.t_Face
                ChartCloumn.DisplayName = Part2
                ChartCloumn.Alignment = ConvertAlignment(StrArr(index + 2))
            Case "3"
                ChartCloumn = New VESTDrawingGenerator985.ChartColumn
                ChartCloumn.PropertyType = VESTDrawingGenerator985.ePropertyType.t_Location
                ChartCloumn.DisplayName = Part2
                ChartCloumn.Alignment = ConvertAlignment(StrArr(index + 3))
            Case "4"
                ChartCloumn = New VESTDrawingGenerator985.ChartColumn
                ChartCloumn.PropertyType = VESTDrawingGenerator985.ePropertyType.t_Operation
                ChartCloumn.DisplayName = Part2
                ChartCloumn.Alignment = ConvertAlignment(StrArr(index + 4))
            Case "5"
                ChartCloumn = New VESTDrawingGenerator985.ChartColumn
                ChartCloumn.PropertyType = VESTDrawingGenerator985.ePropertyType.t_Remarks
                ChartCloumn.DisplayName = Part2
                ChartCloumn.Alignment = ConvertAlignment(StrArr(index + 5))
            Case "6"
                ChartCloumn = New VESTDrawingGenerator985.ChartColumn
                ChartCloumn.PropertyType = VESTDrawingGenerator985.ePropertyType.t_Diameter
                ChartCloumn.DisplayName = Part2
                ChartCloumn.Alignment = ConvertAlignment(StrArr(index + 6))
            Case "7"
                ChartCloumn = New VESTDrawingGenerator985.ChartColumn
                ChartCloumn.PropertyType = VESTDrawingGenerator985.ePropertyType.t_Depth
                ChartCloumn.DisplayName = Part2
                ChartCloumn.Alignment = ConvertAlignment(StrArr(index + 7))
            Case "8"
                ChartCloumn = New VESTDrawingGenerator985.ChartColumn
                ChartCloumn.PropertyType = VESTDrawingGenerator985.ePropertyType.t_AngleAlpha
                ChartCloumn.DisplayName = Part2
                ChartCloumn.Alignment = ConvertAlignment(StrArr(index + 8))
            Case "9"
                ChartCloumn = New VESTDrawingGenerator985.ChartColumn
                ChartCloumn.PropertyType = VESTDrawingGenerator985.ePropertyType.t_AngleBeta
                ChartCloumn.DisplayName = Part2
                ChartCloumn.Alignment = ConvertAlignment(StrArr(index + 9))
            Case "10"
                ChartCloumn = New VESTDrawingGenerator985.ChartColumn
                ChartCloumn.PropertyType = VESTDrawingGenerator985.ePropertyType.t_Quantity
                ChartCloumn.DisplayName = Part2
                ChartCloumn.Alignment = ConvertAlignment(StrArr(index + 10))
            Case "11"
                ChartCloumn = New VESTDrawingGenerator985.ChartColumn
                ChartCloumn.PropertyType = VESTDrawingGenerator985.ePropertyType.t_Meetlistdepth
                ChartCloumn.DisplayName = Part2
                ChartCloumn.Alignment = ConvertAlignment(StrArr(index + 11))
        End Select

    End Sub
    ''' <summary>
    ''' The match is case-sensitive: "Center" gives 3, "Right" gives 2, and any other text,
    ''' including "Left", "center" or empty text, gives 1.
    ''' </summary>
    Public Shared Function ConvertAlignment(ByVal Value As String) As Integer
        'alignmant
        Select Case Value
            Case "Center"
                ConvertAlignment = 3
            Case "Right"
                ConvertAlignment = 2
            Case Else
                ConvertAlignment = 1
        End Select


    End Function
    ''' <summary>
    ''' The text is compared with the numbers 0 and 1: "0" gives 3, "1" gives 2 and any other number
    ''' gives 1.
    ''' </summary>
    Public Shared Function ConvertAlignmentInt(ByVal Value As String) As Integer
        'alignmant
        Select Case Value
            Case 0
                ConvertAlignmentInt = 3
            Case 1
                ConvertAlignmentInt = 2
            Case Else
                ConvertAlignmentInt = 1
        End Select


    End Function
    ''' <summary>
    ''' Reads the temporary text file line by line and parses each line into a format, which
    ''' replaces any format in Formats with the same trimmed, case-insensitive name. Formats is then
    ''' saved to XMlpath and the text file deleted. For example, existing formats A and B plus the
    ''' lines B and C give A, the new B and C, in that order. If an exception occurs, the formats
    ''' gathered so far are still saved.
    ''' </summary>
    Private Function PopulateTextFileFormatInXML(ByVal fileReadPath As String, ByRef XMlpath As String) As XmlNode
        Dim StrItem As String
        Dim MachiningChartFormats As VESTDrawingGenerator985.MachiningChartFormats
        Dim MachiningChartFormat As VESTDrawingGenerator985.MachiningChartFormat
        Dim FSO As Scripting.IFileSystem3
        Dim file As Scripting.TextStream
        Try
            FSO = New Scripting.FileSystemObject
            FSO.FileExists(fileReadPath)
            MachiningChartFormats = New MachiningChartFormats
            If FSO.FileExists(fileReadPath) Then
                file = FSO.OpenTextFile(fileReadPath, Scripting.IOMode.ForReading, False, Scripting.Tristate.TristateFalse)
                While Not file.AtEndOfStream
                    MachiningChartFormat = New MachiningChartFormat
                    StrItem = file.ReadLine()
                    GetBoreChartFormatSettings(StrItem, MachiningChartFormat)
                    Try
                        For Each oldFormat As MachiningChartFormat In Formats
                            If oldFormat.Name.ToUpperInvariant.Trim = MachiningChartFormat.Name.ToUpperInvariant.Trim Then
                                ' Removing inside the For Each is followed at once by Exit For, so
                                ' the loop never advances over the changed list.
                                Formats.Remove(oldFormat)
                                Exit For
                            End If

                        Next

                    Catch ex As Exception

                    End Try
                    Formats.Add(MachiningChartFormat)
                End While
                MachiningChartFormats.Formats = Formats

                file.Close()
                file = Nothing
                My.Computer.FileSystem.DeleteFile(fileReadPath) 'remove the file
            End If
            FSO = Nothing
            MachiningChartFormats.SaveInXML(XMlpath)

        Catch ex As Exception
            If Not file Is Nothing Then
                file.Close()
                file = Nothing
            End If
            If Not MachiningChartFormats Is Nothing Then
                MachiningChartFormats.Formats = Formats
                MachiningChartFormats.SaveInXML(XMlpath)
            End If

        End Try
    End Function
    ''' <summary>
    ''' Reads only the horizontal DPI. At exactly 96 the value is returned unchanged; at any other
    ''' DPI, higher or lower, it is reduced by a fixed 4, so 300 becomes 296 at both 120 and 144
    ''' DPI. A Nothing form returns the value unchanged.
    ''' </summary>
    Public Shared Function ChangeDimValueAccordingToDPI(ByVal Value As Double, ByVal CurrentForm As System.Windows.Forms.Form) As Double
        If Not CurrentForm Is Nothing Then
            Dim g As System.Drawing.Graphics = CurrentForm.CreateGraphics
            Dim ScalePercent As Double = g.DpiX / 96
            If g.DpiX = 96 Then
                ChangeDimValueAccordingToDPI = Value
            Else
                Dim NewScale As Double = Value - (32.75 - 28.75)
                ChangeDimValueAccordingToDPI = NewScale
            End If
            g.Dispose()
        Else
            ChangeDimValueAccordingToDPI = Value
        End If
    End Function
    ''' <summary>
    ''' Deserializes a chart object from XML text. Empty text, which includes Nothing in VB's string
    ''' comparison, and any deserialization failure both give Nothing.
    ''' </summary>
    Public Function ReadFromXMLString(ByVal strXML As String) As VESTBoreChart985.FBoreChart
        If strXML = String.Empty Then
            Return Nothing
        Else
            Try
                Dim xmlSerial As New Xml.Serialization.XmlSerializer(GetType(VESTBoreChart985.FBoreChart))
                Dim xmlTextReader As System.IO.StringReader = New System.IO.StringReader(strXML)
                Return DirectCast(xmlSerial.Deserialize(xmlTextReader), VESTBoreChart985.FBoreChart)
            Catch ex As Exception
                Return Nothing
            End Try
        End If

    End Function

    ''' <summary>
    ''' Adds any formats from the existing file to Formats and leaves the file and IsNewFile as they
    ''' are. A file that cannot be read, such as the empty one created by the write-access test, is
    ''' ignored.
    ''' </summary>
    Public Function GetExistingFormats(ByVal FullFileName As String, ByRef IsNewFile As Boolean) As String


        If File.Exists(FullFileName) Then
            Try
                If My.Computer.FileSystem.FileExists(FullFileName) Then
                    Dim OldFormats As MachiningChartFormats = MachiningChartFormats.ReadFromXML(FullFileName)
                    If OldFormats.Formats.Count > 0 Then
                        For Each OldFormat As MachiningChartFormat In OldFormats.Formats
                            Formats.Add(OldFormat)
                        Next
                    End If
                    OldFormats = Nothing

                End If

            Catch ex As Exception

            End Try

        End If

        GetExistingFormats = FullFileName
    End Function
    ''' <summary>
    ''' Finds the imported section by the first match's name directly under the imported root and
    ''' deserializes its formats. Each one replaces a same-named entry in Formats, but only when the
    ''' target file already exists. Formats is then written back only if it holds entries. For
    ''' example, existing A and B with imported B and C give A, the new B and C. Exceptions in both
    ''' steps are swallowed.
    ''' </summary>
    Private Function PopulateMachiningChartFormatInXML(ByVal newXmlNodeList As XmlNodeList, ByRef XMlpath As String, ByVal FullFileName As String) As XmlNode
        Dim RootNode As XmlNode = XmlSettingDoc.DocumentElement.SelectSingleNode(newxmlNodeList.Item(0).Name)
        Dim MachiningChartFormats As VESTDrawingGenerator985.MachiningChartFormats
        Dim MachiningChartFormat As VESTDrawingGenerator985.MachiningChartFormat

        Try

            If Formats Is Nothing Then
                Formats = New List(Of VESTDrawingGenerator985.MachiningChartFormat)
            End If
            If Not RootNode Is Nothing Then
                If My.Computer.FileSystem.FileExists(XMlpath) Then
                    MachiningChartFormats = MachiningChartFormats.ReadFromXMLString(RootNode.OuterXml())
                    If MachiningChartFormats.Formats.Count > 0 Then
                        For Each MachiningChartFormat In MachiningChartFormats.Formats
                            For Each oldFormat As MachiningChartFormat In Formats
                                If oldFormat.Name.ToUpperInvariant.Trim = MachiningChartFormat.Name.ToUpperInvariant.Trim Then
                                    Formats.Remove(oldFormat)
                                    Exit For
                                End If

                            Next
                            Formats.Add(MachiningChartFormat)
                        Next
                    End If
                    MachiningChartFormats = Nothing
                End If
                RootNode = Nothing

            End If
        Catch ex As Exception

        End Try

        Try
            If Formats.Count > 0 Then

                Dim OldFormats As New MachiningChartFormats
                OldFormats.Formats = Formats
                OldFormats.SaveInXML(XMlpath)
            End If
        Catch ex As Exception

        End Try
    End Function
    ''' <summary>
    ''' Maps the sample texts "1.1", "2.12" and "3.123" to "0", "1" and "2", and any other text to
    ''' "3"; the integer returns are converted to strings.
    ''' </summary>
    Private Function ConvertToIndexForLocationPrecision(ByVal value As String) As String
        Select Case value
            Case "1.1"
                Return 0
            Case "2.12"
                Return 1
            Case "3.123"
                Return 2
            Case Else
                Return "3"
        End Select
    End Function

#Region "ForOLderVersion i.e 5.4"
    ''' <summary>
    ''' Looks among the direct children of the first matched element for DATABASEUNIT, ignoring case
    ''' and surrounding spaces in the name. The first such child decides: only text that is exactly
    ''' MM, in any case, gives True. A missing element or an exception gives False.
    ''' </summary>
    Private Function GetDatabaseUnitSetInImportedFile(ByVal newXmlNodeList As XmlNodeList) As Boolean
        Try
            Dim newNode As XmlNode = newxmlNodeList.Item(0)
            Dim newChildnodes As XmlNodeList = newNode.ChildNodes
            For Each childNode As XmlNode In newChildnodes
                If Trim(childNode.Name).ToUpperInvariant = Trim("DATABASEUNIT").ToUpperInvariant Then
                    If childNode.InnerText.ToUpperInvariant = "MM".ToUpperInvariant Then
                        Return True
                    Else
                        Return False
                    End If
                End If
            Next
        Catch ex As Exception
            Return False
        End Try

        Return False
    End Function
    ''' <summary>
    ''' When the existing file lacks the matching element, the whole imported element is appended
    ''' under the section. Otherwise the existing element is cleared, attributes included, and the
    ''' imported children are copied into it.
    ''' </summary>
    Private Sub AppendNode(ByVal CurrentEnergyEffciencyNode As XmlNode, ByVal ToImportEnergyEfficiencyChildNode As XmlNode, ByVal oXmlDomObj As XmlDocument, ByVal NodeToAppend As XmlNode)
        If NodeToAppend Is Nothing Then
            AppendChild(CurrentEnergyEffciencyNode, ToImportEnergyEfficiencyChildNode, oXmlDomObj)
        Else
            NodeToAppend.RemoveAll()
            For Each ImportedChildNode As XmlNode In ToImportEnergyEfficiencyChildNode.ChildNodes
                AppendChild(NodeToAppend, ImportedChildNode, oXmlDomObj)
            Next
        End If
    End Sub
    ''' <summary>
    ''' Turns each child of node1 into a new XDrillCavityMM element holding copies of that child's
    ''' children, and appends it to node2. The child's own name and attributes are not kept.
    ''' </summary>
    Private Sub AddXDrillCavityMMNodes(ByVal node1 As XmlNode, ByRef node2 As XmlNode, ByRef XmlDoc As XmlDocument)
        If node1.ChildNodes.Count > 0 Then
            For i As Integer = 0 To node1.ChildNodes.Count - 1
                Dim NodeToCreate As XmlNode = XmlDoc.CreateElement("XDrillCavityMM")
                If node1.ChildNodes(i).ChildNodes.Count > 0 Then
                    For j As Integer = 0 To node1.ChildNodes(i).ChildNodes.Count - 1
                        AppendChild(NodeToCreate, node1.ChildNodes(i).ChildNodes(j), XmlDoc)
                    Next
                End If
                AppendChild(node2, NodeToCreate, XmlDoc)
            Next

        End If
    End Sub
#End Region

End Class

Imports System.Drawing.Drawing2D
Imports System.Environment
Imports System.IO
Imports Microsoft.Win32
Imports System.Xml
Imports System.Xml.Linq
Imports VestLocalization
Imports System.Runtime.InteropServices
Imports TalvaBex
Imports Microsoft.VisualBasic.ApplicationServices
Imports System.ComponentModel

''' <summary>
''' Runs a one-shot settings migration from the previous release's settings folder into the current
''' release's folder. MigrateSettings drives it: SettingsAlreadyMigrated finds the old folder and
''' checks the registry flag, MigratingSettingFiles backs up the new folder and hands each known
''' file to a merge routine, and DeleteBackUpFolder then restores or discards the backup. The fields
''' carry state between these steps, so they must run in that order on the same instance.
''' </summary>
Public Class ClsMigration
    ''' <summary>
    ''' Source of every localized message and caption; DeleteBackUpFolder sets it to Nothing, so
    ''' resource lookups on this instance stop working after a run.
    ''' </summary>
    Private resManager As New ResManager
    ''' <summary>
    ''' Folder holding the previous release's settings, set by SettingsAlreadyMigrated or
    ''' IsPreviousCADVersionAvailable and later read by MigratingSettingFiles and
    ''' GetPartListTemplateInfo; it stays empty until one of those has run.
    ''' </summary>
    Private oSettingPath As String = String.Empty
    ''' <summary>
    ''' Caption for every message box, read from resources once in the constructor.
    ''' </summary>
    Private oMsgCaption As String
    ''' <summary>
    ''' Folder holding the current release's settings, set in MigratingSettingFiles; the BackUp
    ''' subfolder that DeleteBackUpFolder restores from lives inside it.
    ''' </summary>
    Private oCurrentSettingPath As String = String.Empty
    ''' <summary>
    ''' Log text built up during a run: each merge routine appends one localized line and a line
    ''' break when it succeeds, and the whole text is shown in the log window afterwards.
    ''' </summary>
    Private oWritelogFile As String = String.Empty
    ''' <summary>
    ''' Overall outcome of the run. MigratingSettingFiles resets it to True, and any merge routine
    ''' that catches an error sets it to False. A False value stops the file loop and makes
    ''' DeleteBackUpFolder copy the backup back.
    ''' </summary>
    Private oMigratedSuccessfully As Boolean = True
    ''' <summary>
    ''' Registry key under which the IsMigrated flag is read and written. SettingsAlreadyMigrated
    ''' and the write fallback may switch it to the alternate key, and that switch lasts for the
    ''' rest of this instance's life.
    ''' </summary>
    Private oHyDrawVariablePath As String = "HKEY_LOCAL_MACHINE\Software\VEST\HyDraw\R2020\HyDraw-3001:409"

    Public Const HKEY_CLASSES_ROOT As Int32 = &H80000000
    ''' <summary>
    ''' RibbonMenuCall only controls whether the "previous version not installed" message is shown;
    ''' every other prompt appears either way. Nothing happens unless SettingsAlreadyMigrated
    ''' returns True, and in that case the backup cleanup at the end always runs.
    ''' </summary>
    Public Sub MigrateSettings(ByVal RibbonMenuCall As Boolean)
        If SettingsAlreadyMigrated(RibbonMenuCall) Then

            FMigrateSetting.SetResourceManager(resManager)
            Dim oFrmMigrateSettings As New FMigrateSetting
            ' Only a Yes answer runs the migration; any other dialog result goes to the Else
            ' branch.
            If (oFrmMigrateSettings.ShowDialog() = Windows.Forms.DialogResult.Yes) Then
                ' The LoadFrom form is shown modeless as a busy indicator while
                ' MigratingSettingFiles runs synchronously on the same thread; it is closed as
                ' soon as that call returns.
                LoadFrom.SetResourceManager(resManager)
                Dim oFrmLoadFrom As New LoadFrom
                oFrmLoadFrom.Show()
                MigratingSettingFiles()
                oFrmLoadFrom.Close()
                oFrmLoadFrom = Nothing

                ' The flag is False here if any single file failed, even when the other files
                ' merged; in that case no success prompt appears and the backup is restored below.
                If oMigratedSuccessfully Then
                    If MsgBox(resManager.GetString("CalvaTecMigratedSuccessfullyWouldYouLikeToViewLogFileNow"), MsgBoxStyle.Information + MsgBoxStyle.YesNo, oMsgCaption) = MsgBoxResult.Yes Then
                        FLogFile.SetResourceManager(resManager)
                        Dim oFrmLogFile As New FLogFile
                        oFrmLogFile.RichTextBoxLogView.Text = oWritelogFile
                        oFrmLogFile.ShowDialog()
                        oFrmLogFile = Nothing
                    End If
                    ' The primary key is tried first. On any exception the registry path field
                    ' switches to the alternate key and the write is repeated there; an
                    ' exception from that second write is caught so that DeleteBackUpFolder
                    ' still runs.
                    Try
                        My.Computer.Registry.SetValue(oHyDrawVariablePath & "\HyDrawVariable", "IsMigrated", "True")
                    Catch
                        oHyDrawVariablePath = "HKEY_LOCAL_MACHINE\Software\VEST\HyDraw\R2020\HyDraw-3001:410"
                        Try
                            My.Computer.Registry.SetValue(oHyDrawVariablePath & "\HyDrawVariable", "IsMigrated", "True")
                        Catch
                        End Try
                        MsgBox("Exception while setvalue", vbOKOnly, oMsgCaption)
                    End Try

                End If
            Else
                ' Marking the run as unsuccessful sends DeleteBackUpFolder down its restore
                ' branch.
                oMigratedSuccessfully = False
            End If
            ' Reached both after a completed migration and after the user declined, so the backup
            ' folder never outlives a call that got past SettingsAlreadyMigrated, unless an
            ' exception escaped first.
            DeleteBackUpFolder()
        End If
    End Sub
    ''' <summary>
    ''' Returns the Location value of the previous release's install key, trying a second key when
    ''' the first yields nothing. The result is an empty string when neither key has the value or
    ''' when any registry error occurs, because the catch swallows everything.
    ''' </summary>
    Public Function InstallPath() As String
        'to get install path of hydraw
        Dim strInstallPath As String = String.Empty

        Try
            Dim baseKey As Microsoft.Win32.RegistryKey
            ' Opening the 64-bit view reads the 64-bit registry even when the process itself runs
            ' as 32-bit.
            baseKey = Microsoft.Win32.RegistryKey.OpenBaseKey(Microsoft.Win32.RegistryHive.LocalMachine, Microsoft.Win32.RegistryView.Registry64)

            Dim subKey As Microsoft.Win32.RegistryKey
            'Open a subKey as read-only
            subKey = baseKey.OpenSubKey("SOFTWARE\VEST\HyDraw\R2019\HyDraw-1001:409")
            If Not (subKey Is Nothing) Then

                ' GetValue returns Object, and a missing value comes back as Nothing, which is
                ' stored into the string.
                strInstallPath = subKey.GetValue("Location")

            End If

            ' In VB a Nothing string compares equal to String.Empty, so a missing value also falls
            ' through to the second key.
            If strInstallPath = String.Empty Then

                subKey = baseKey.OpenSubKey("SOFTWARE\VEST\HyDraw\R2019\HyDraw-1001:410")
                If Not (subKey Is Nothing) Then

                    strInstallPath = subKey.GetValue("Location")

                End If

            End If
        Catch
        End Try

        ' A non-empty result is the only sign used elsewhere that a previous release is installed.
        Return strInstallPath
    End Function
    ''' <summary>
    ''' Returns True when the migration should go ahead and False to stop. It needs a previous
    ''' install, a usable old settings folder (machine-wide first, then per-user roaming), and, if
    ''' the registry flag says a migration already happened, the user's confirmation. Every False
    ''' path also clears oMigratedSuccessfully.
    ''' </summary>
    Private Function SettingsAlreadyMigrated(ByVal RibbonMenuCall As Boolean) As Boolean

        Try

            ' With VB's non-short-circuit Or, both calls run, so the registry is read twice.
            If InstallPath() Is Nothing Or (InstallPath() = String.Empty) Then

                If RibbonMenuCall = False Then
                    MsgBox(resManager.GetString("PreviousVersionOfHydrawCadIsNotInstalledOnYourSystem"), MsgBoxStyle.Critical, oMsgCaption)
                End If

                oMigratedSuccessfully = False
                Return False
            End If
            ' The machine-wide application data folder is tried first.
            oSettingPath = GetFolderPath(SpecialFolder.CommonApplicationData) + "\VEST" & "\HyDraw CAD 2019"
            ' Opening a StreamWriter in append mode creates DocSettings.xml if missing, keeps its
            ' content, and throws if the folder is missing or not writable; that exception is the
            ' signal to try the per-user folder.
            ' The file loop in MigratingSettingFiles skips DocSettings.xml.
            Dim oWriter As New StreamWriter(oSettingPath & "\DocSettings.xml", True)
            oWriter.Close()
            oWriter.Dispose()
            oWriter = Nothing
        Catch ex As Exception
            Try
                ' Fallback to the per-user roaming application data folder with the same probe.
                oSettingPath = GetFolderPath(SpecialFolder.ApplicationData) + "\VEST" & "\HyDraw CAD 2019"
                Dim oWriter As New StreamWriter(oSettingPath & "\DocSettings.xml", True)
                oWriter.Close()
                oWriter.Dispose()
                oWriter = Nothing
            Catch exp As Exception
                ' Neither folder could be written, so the error text is shown and migration is
                ' refused.
                MsgBox(exp.Message, MsgBoxStyle.Critical, oMsgCaption)
                oMigratedSuccessfully = False
                Return False
            End Try

        End Try
        Dim sdi As New System.IO.DirectoryInfo(oSettingPath)

        If sdi.GetFiles.Count = 0 Then

            MsgBox(oSettingPath + " " + resManager.GetString("HaveNoSettingsFiles"), MsgBoxStyle.Critical, oMsgCaption)
            oMigratedSuccessfully = False
            Return False
        Else
            Dim oSettingAlreadyMigrated As String
            Try

                ' Registry.GetValue returns Nothing both when the key is absent and when the value
                ' is absent, and that becomes a Nothing string.
                oSettingAlreadyMigrated = My.Computer.Registry.GetValue(oHyDrawVariablePath & "\HyDrawVariable", "IsMigrated", Nothing)
                ' An empty or missing flag under the primary key makes the code re-read under the
                ' alternate key, and the switched path is kept for the later write in
                ' MigrateSettings.
                If oSettingAlreadyMigrated = String.Empty Then
                    oHyDrawVariablePath = "HKEY_LOCAL_MACHINE\Software\VEST\HyDraw\R2020\HyDraw-3001:410"
                    oSettingAlreadyMigrated = My.Computer.Registry.GetValue(oHyDrawVariablePath & "\HyDrawVariable", "IsMigrated", Nothing)
                End If
                ' Only the exact text "True" counts as already migrated; any other value,
                ' including "true" in lower case, lets migration go ahead without asking.
                If oSettingAlreadyMigrated = "True" Then
                    Dim oMsg As String = resManager.GetString("YouHavePreviouslyMigratedSettingsToThisHydrawCad2020") & " "
                    oMsg &= resManager.GetString("MigratingSettingsWillOverwriteYourPreviousMigration")
                    oMsg &= NewLine & NewLine
                    oMsg &= resManager.GetString("AreYouSureYouWantToMigrateSettings")
                    If MsgBox(oMsg, MsgBoxStyle.Question + MsgBoxStyle.YesNo, oMsgCaption) = MsgBoxResult.Yes Then
                        Return True
                    Else
                        oMigratedSuccessfully = False
                        Return False
                    End If
                End If

            Catch ex As Security.SecurityException
            End Try
            ' Reached when the flag is not "True" or when reading the registry raised a
            ' SecurityException, which is swallowed; any other registry exception propagates to
            ' the caller.
            Return True

        End If
    End Function
    ''' <summary>
    ''' Finds the current settings folder with the same writable-folder probe, copies its files into
    ''' a BackUp subfolder, then walks the old folder and sends each recognized file name to its
    ''' merge routine. Each routine reads the old file and the same-named new file and writes the
    ''' merged result over the new one.
    ''' </summary>
    Private Sub MigratingSettingFiles()
        oMigratedSuccessfully = True

        Try
            ' Same probe as for the old folder: machine-wide first, and on any failure the
            ' per-user roaming folder.
            oCurrentSettingPath = GetFolderPath(SpecialFolder.CommonApplicationData) + "\VEST" & "\HyDraw CAD 2020"
            Dim oWriter As New StreamWriter(oCurrentSettingPath & "\DocSettings.xml", True)
            oWriter.Close()
            oWriter.Dispose()
            oWriter = Nothing
        Catch ex As Exception
            Try
                oCurrentSettingPath = GetFolderPath(SpecialFolder.ApplicationData) + "\VEST" & "\HyDraw CAD 2020"
                Dim oWriter As New StreamWriter(oCurrentSettingPath & "\DocSettings.xml", True)
                oWriter.Close()
                oWriter.Dispose()
                oWriter = Nothing
            Catch exp As Exception
                ' After this failure oCurrentSettingPath still holds the per-user path, and
                ' execution goes on to the backup step with the flag already False.
                MsgBox("Path " + oCurrentSettingPath + " is not found", vbOKOnly, oMsgCaption)
                oMigratedSuccessfully = False
            End Try

        End Try
        ' The backup lives inside the current settings folder so DeleteBackUpFolder can find it
        ' later through oCurrentSettingPath.
        If Directory.Exists(oCurrentSettingPath + "\BackUp") = False Then
            Directory.CreateDirectory(oCurrentSettingPath + "\BackUp")
        End If

        Dim sdi As New DirectoryInfo(oCurrentSettingPath)
        ' Only top-level files are copied, subfolders are not, and existing backup copies are
        ' overwritten. DocSettings.xml is included as well.
        For Each file As FileInfo In sdi.GetFiles
            Try

                file.CopyTo(oCurrentSettingPath + "\BackUp\" + file.Name, True)
            Catch ex As Exception
                Dim oMsg As String = resManager.GetString("FollowingErrorOccurredWhileCopying") & " " & file.Name & "."
                oMsg &= NewLine & ex.Message
                oMsg &= NewLine & NewLine
                oMsg &= resManager.GetString("ClickOkToContinue")

                ' Cancel deletes the whole backup folder and stops the run, while OK keeps
                ' whatever was copied so far and the loop goes on to the next file.
                If MsgBox(oMsg, vbOKCancel, oMsgCaption) = MsgBoxResult.Cancel Then

                    Directory.Delete(oCurrentSettingPath + "\BackUp", True)
                    oMigratedSuccessfully = False
                    Exit For
                End If
            End Try
        Next

        Try
            ' Only files in the old folder with one of the names below are migrated; any other
            ' file is ignored and never copied. Each target path is the current folder plus the
            ' same file name.
            Dim cdi As New DirectoryInfo(oSettingPath)
            For Each file As FileInfo In cdi.GetFiles
                ' Checked before each file, so the first failing merge stops all files that would
                ' have come after it.
                If Not oMigratedSuccessfully Then

                    Exit For
                End If
                ' DocSettings.xml is deliberately left out.
                If (file.Name = "DocSettings.xml") Then

                ElseIf (file.Name) = "ListsSettings.xml" Then
                    MigrateAllLists(file.FullName, oCurrentSettingPath + "\" + "ListsSettings.xml")
                ElseIf (file.Name = "ProxySettings.dat") Then
                    MigrateProxySettings(file.FullName, oCurrentSettingPath + "\" + file.Name)
                ElseIf (file.Name = "HyDrawUnits.xml") Then
                    MigrateHyDrawUnits(file.FullName, oCurrentSettingPath + "\" + file.Name)
                ElseIf (file.Name = "ConnectionLineProperty.xml") Then
                    MigrateConnectionLineProperties(file.FullName, oCurrentSettingPath + "\" + file.Name)
                ElseIf (file.Name = "UnitCategories.xml") Then
                    MigrateUnitCategoriesSettingFile(file.FullName, oCurrentSettingPath + "\" + file.Name)
                ElseIf (file.Name = "Units.xml") Then
                    MigrateUnitsSettingFile(file.FullName, oCurrentSettingPath + "\" + file.Name)
                ElseIf (file.Name = "UnitConversion.xml") Then
                    MigrateUnitConversionSettingFile(file.FullName, oCurrentSettingPath + "\" + file.Name)
                ElseIf (file.Name = "OnlineDataAccessSettings.xml") Or
                    (file.Name = "Config.xml") Or
                     (file.Name = "Settings.xml") Then

                    MigrateSettingsAndCofigAndOnlineAccessFile(file.FullName, oCurrentSettingPath + "\" + file.Name)

                End If

            Next

        Catch ex As Exception
            ' Catches only errors from enumerating the old folder or ones that escape a merge
            ' routine; the routines catch their own errors and report through the flag.
            MsgBox(ex.Message, vbOKOnly, oMsgCaption)
            oMigratedSuccessfully = False
        End Try

    End Sub
    ''' <summary>
    ''' Merges unit-category rows: both files are loaded as DataSets, and the second table (index 1)
    ''' of each holds the rows. For every old row, all new rows with the same ID string get
    ''' UnitCategory, SelectedIUnit and SelectedOUnit copied. Rows that exist only in the old file
    ''' are not added, and rows only in the new file stay as they are. For example, an old row with
    ''' ID "3" and SelectedIUnit "mm" sets SelectedIUnit "mm" on the new row with ID "3".
    ''' </summary>
    Private Sub MigrateUnitCategoriesSettingFile(ByVal oPreviousFile As String, ByVal NewFile As String)

        Dim oPreviousDataset As New DataSet
        Dim oNewDataset As New DataSet

        Try
            oPreviousDataset.ReadXml(oPreviousFile)
            oNewDataset.ReadXml(NewFile)
            ' A file whose inferred schema has fewer than two tables throws here, and the catch
            ' below marks the run failed.
            For j As Integer = 0 To oPreviousDataset.Tables(1).Rows.Count - 1
                For k As Integer = 0 To oNewDataset.Tables(1).Rows.Count - 1
                    If oPreviousDataset.Tables(1).Rows(j).Item("ID").ToString = oNewDataset.Tables(1).Rows(k).Item("ID").ToString Then
                        oNewDataset.Tables(1).Rows(k).Item("UnitCategory") = oPreviousDataset.Tables(1).Rows(j).Item("UnitCategory").ToString
                        oNewDataset.Tables(1).Rows(k).Item("SelectedIUnit") = oPreviousDataset.Tables(1).Rows(j).Item("SelectedIUnit").ToString
                        oNewDataset.Tables(1).Rows(k).Item("SelectedOUnit") = oPreviousDataset.Tables(1).Rows(j).Item("SelectedOUnit").ToString

                    End If
                Next
            Next
            ' WriteXml rewrites the new file from the DataSet, so its layout follows the DataSet's
            ' XML form rather than the original file's text.
            oNewDataset.WriteXml(NewFile)
            oWritelogFile = oWritelogFile & resManager.GetString("HydrawCadUnitconverterUnitCategorySettingFileIsSuccessfullyMigrated") & Environment.NewLine
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, oMsgCaption)
            oMigratedSuccessfully = False
        Finally
            oPreviousDataset = Nothing
            oNewDataset = Nothing
        End Try


    End Sub
    ''' <summary>
    ''' Merges unit rows keyed on InternalName rather than ID: for each match it copies UnitID,
    ''' Description, DisplayName, UnitCategoryID and Precision from the old row. Rows that exist
    ''' only in the old file are not added.
    ''' </summary>
    Private Sub MigrateUnitsSettingFile(ByVal oPreviousFile As String, ByVal NewFile As String)

        Dim oPreviousDataset As New DataSet
        Dim oNewDataset As New DataSet

        Try
            ' Read errors are swallowed here; a DataSet that ends up without a second table then
            ' fails on the Tables(1) access below, which the outer catch reports as a failure.
            Try
                oPreviousDataset.ReadXml(oPreviousFile)
                oNewDataset.ReadXml(NewFile)
            Catch ex As Exception

            End Try

            For j As Integer = 0 To oPreviousDataset.Tables(1).Rows.Count - 1
                For k As Integer = 0 To oNewDataset.Tables(1).Rows.Count - 1
                    If oPreviousDataset.Tables(1).Rows(j).Item("InternalName").ToString = oNewDataset.Tables(1).Rows(k).Item("InternalName").ToString Then
                        oNewDataset.Tables(1).Rows(k).Item("UnitID") = oPreviousDataset.Tables(1).Rows(j).Item("UnitID").ToString
                        oNewDataset.Tables(1).Rows(k).Item("Description") = oPreviousDataset.Tables(1).Rows(j).Item("Description").ToString
                        oNewDataset.Tables(1).Rows(k).Item("DisplayName") = oPreviousDataset.Tables(1).Rows(j).Item("DisplayName").ToString
                        oNewDataset.Tables(1).Rows(k).Item("UnitCategoryID") = oPreviousDataset.Tables(1).Rows(j).Item("UnitCategoryID").ToString
                        oNewDataset.Tables(1).Rows(k).Item("Precision") = oPreviousDataset.Tables(1).Rows(j).Item("Precision").ToString

                    End If
                Next
            Next
            ' Only reached when every matching row was copied; the rewritten file takes the
            ' DataSet's XML form.
            oNewDataset.WriteXml(NewFile)
            oWritelogFile = oWritelogFile & resManager.GetString("HydrawCadUnitconverterUnitsSettingFileIsSuccessfullyMigrated") & Environment.NewLine
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, oMsgCaption)
            oMigratedSuccessfully = False
        Finally
            oPreviousDataset = Nothing
            oNewDataset = Nothing
        End Try


    End Sub
    ''' <summary>
    ''' Merges unit-conversion rows keyed on the ID string: each match gets FromUnitID, ToUnitId and
    ''' MultiplicationFactor from the old row. The pattern and failure handling are the same as for
    ''' unit categories.
    ''' </summary>
    Private Sub MigrateUnitConversionSettingFile(ByVal oPreviousFile As String, ByVal NewFile As String)

        Dim oPreviousDataset As New DataSet
        Dim oNewDataset As New DataSet

        Try
            oPreviousDataset.ReadXml(oPreviousFile)
            oNewDataset.ReadXml(NewFile)
            For j As Integer = 0 To oPreviousDataset.Tables(1).Rows.Count - 1
                For k As Integer = 0 To oNewDataset.Tables(1).Rows.Count - 1
                    If oPreviousDataset.Tables(1).Rows(j).Item("ID").ToString = oNewDataset.Tables(1).Rows(k).Item("ID").ToString Then
                        oNewDataset.Tables(1).Rows(k).Item("FromUnitID") = oPreviousDataset.Tables(1).Rows(j).Item("FromUnitID").ToString
                        oNewDataset.Tables(1).Rows(k).Item("ToUnitId") = oPreviousDataset.Tables(1).Rows(j).Item("ToUnitId").ToString
                        oNewDataset.Tables(1).Rows(k).Item("MultiplicationFactor") = oPreviousDataset.Tables(1).Rows(j).Item("MultiplicationFactor").ToString

                    End If
                Next
            Next
            oNewDataset.WriteXml(NewFile)
            oWritelogFile = oWritelogFile & resManager.GetString("HydrawCadUnitconverterUnitConversionSettingFileIsSuccessfullyMigrated") & Environment.NewLine
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, oMsgCaption)
            oMigratedSuccessfully = False
        Finally
            oPreviousDataset = Nothing
            oNewDataset = Nothing
        End Try


    End Sub
    ''' <summary>
    ''' Merges unit categories through the units loader instead of raw XML. For each old category it
    ''' fetches a table of units by category ID from the general-data object. A category missing
    ''' from the new file is added with the old category's fields and the fetched units. A category
    ''' that exists has its name, ID, four primary/alternate unit fields and units overwritten,
    ''' matched by InternalName without regard to case. The result goes back through the loader's
    ''' Categories setter.
    ''' </summary>
    Private Sub MigrateHyDrawUnits(ByVal oPreviousFile As String, ByVal NewFile As String)

        Dim oPreviousUnitLoader As New HyDrawUnits(oPreviousFile)
        Dim ooldcategories As HyDrawUnits.Units
        Dim oHyDrawGenDat As New HyDrawGenData
        Dim oNewUnitLoader As New HyDrawUnits(NewFile)
        Dim ncategories As HyDrawUnits.Units
        ' Reused for every category; each ReDim below resizes it to the current table's row count
        ' before it is filled.
        Dim newitems() As HyDrawUnits.Unit
        Try
            ooldcategories = oPreviousUnitLoader.Categories
            ncategories = oNewUnitLoader.Categories
            Dim otbl As DataTable
            For old As Int32 = 0 To ooldcategories.UnitCategories.Length - 1
                otbl = New DataTable
                ' Replaces the empty table created on the line above with the units fetched for
                ' this old category's ID.
                otbl = oHyDrawGenDat.GetUnitsByCategoryID(ooldcategories.UnitCategories(old).ID)
                If Not ncategories.UnitCategoryExist(ooldcategories.UnitCategories(old).InternalName) Then
                    Dim newcatrgory As New HyDrawUnits.UnitCategory
                    newcatrgory.Name = ooldcategories.UnitCategories(old).Name
                    newcatrgory.InternalName = ooldcategories.UnitCategories(old).InternalName
                    newcatrgory.ID = ooldcategories.UnitCategories(old).ID
                    newcatrgory.PrimaryUnitImperial = ooldcategories.UnitCategories(old).PrimaryUnitImperial
                    newcatrgory.AlternateUnitImperial = ooldcategories.UnitCategories(old).AlternateUnitImperial
                    newcatrgory.PrimaryUnitMetric = ooldcategories.UnitCategories(old).PrimaryUnitMetric
                    newcatrgory.AlternateUnitMetric = ooldcategories.UnitCategories(old).AlternateUnitMetric
                    ' Sizes the array to exactly the row count, so every slot is filled by the
                    ' loop; a table with zero rows gives an empty array.
                    ReDim Preserve newitems(otbl.Rows.Count - 1)
                    For itmindex As Int32 = 0 To otbl.Rows.Count - 1
                        Dim newunit As New HyDrawUnits.Unit()
                        ' Display names and internal names are trimmed of surrounding whitespace
                        ' before they are stored.
                        newunit.DisplayName = otbl.Rows(itmindex).Item("Unit").ToString.Trim
                        newunit.InternalName = otbl.Rows(itmindex).Item("InternalName").ToString.Trim
                        newitems(itmindex) = newunit
                    Next
                    newcatrgory.Units = newitems
                    ncategories.AddCaterory(newcatrgory)
                Else
                    For nc As Int32 = 0 To ncategories.UnitCategories.Length - 1
                        ' Every new category whose InternalName matches without regard to case is
                        ' overwritten, so duplicates in the new file all receive the old values.
                        If ooldcategories.UnitCategories(old).InternalName.ToUpper = ncategories.UnitCategories(nc).InternalName.ToUpper Then

                            ncategories.UnitCategories(nc).Name = ooldcategories.UnitCategories(old).Name
                            ncategories.UnitCategories(nc).ID = ooldcategories.UnitCategories(old).ID
                            ncategories.UnitCategories(nc).PrimaryUnitImperial = ooldcategories.UnitCategories(old).PrimaryUnitImperial
                            ncategories.UnitCategories(nc).AlternateUnitImperial = ooldcategories.UnitCategories(old).AlternateUnitImperial
                            ncategories.UnitCategories(nc).PrimaryUnitMetric = ooldcategories.UnitCategories(old).PrimaryUnitMetric
                            ncategories.UnitCategories(nc).AlternateUnitMetric = ooldcategories.UnitCategories(old).AlternateUnitMetric
                            ' When no unit table was fetched, the category's fields are still
                            ' updated but its existing units are kept.
                            If Not otbl Is Nothing Then
                                ReDim Preserve newitems(otbl.Rows.Count - 1)
                                For itmindex As Int32 = 0 To otbl.Rows.Count - 1
                                    Dim newunit As New HyDrawUnits.Unit()
                                    newunit.DisplayName = otbl.Rows(itmindex).Item("Unit").ToString.Trim
                                    newunit.InternalName = otbl.Rows(itmindex).Item("InternalName").ToString.Trim
                                    newitems(itmindex) = newunit
                                Next
                                ncategories.UnitCategories(nc).Units = newitems
                            End If
                        End If
                    Next
                End If

            Next

            ' Assigning the merged categories back through the setter is the only step that hands
            ' the result to the loader; without it the changes above stay in memory.
            oNewUnitLoader.Categories = ncategories
            oWritelogFile = oWritelogFile & resManager.GetString("HydrawCadUnitsAdvanceUnitsSettingAreSuccessfullyMigrated") & Environment.NewLine
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, oMsgCaption)
            oMigratedSuccessfully = False
        Finally
            oNewUnitLoader = Nothing
            oPreviousUnitLoader = Nothing
            ' The general-data object is disposed whether the merge succeeded or failed.
            If Not oHyDrawGenDat Is Nothing Then
                oHyDrawGenDat.Dispose()
                oHyDrawGenDat = Nothing
            End If
        End Try

    End Sub
    ''' <summary>
    ''' Merges connection-line styles. Connection types are matched by InternalName without regard
    ''' to case, and seven display properties are copied from the old type to each matching new
    ''' type. Old types with no match are not added, and new-only types keep their defaults.
    ''' </summary>
    Private Sub MigrateConnectionLineProperties(ByVal oPreviousFile As String, ByVal NewFile As String)
        Dim oPrevioushydraw As New ConnectionConfig(oPreviousFile)
        Dim oPreviousconnection As ConnectionConfig.Connections
        Dim onewhydraw As New ConnectionConfig(NewFile)
        Dim oNewconnection As ConnectionConfig.Connections
        Try
            oPreviousconnection = oPrevioushydraw.ConnectionLines
            oNewconnection = onewhydraw.ConnectionLines
            For old As Int32 = 0 To oPreviousconnection.ConnectionTypes.Length - 1
                For nc As Int32 = 0 To oNewconnection.ConnectionTypes.Length - 1
                    If oPreviousconnection.ConnectionTypes(old).InternalName.ToUpper = oNewconnection.ConnectionTypes(nc).InternalName.ToUpper Then
                        oNewconnection.ConnectionTypes(nc).ApplicationID = oPreviousconnection.ConnectionTypes(old).ApplicationID
                        oNewconnection.ConnectionTypes(nc).ConnectionLineColor = oPreviousconnection.ConnectionTypes(old).ConnectionLineColor
                        oNewconnection.ConnectionTypes(nc).ConnectionTypeName = oPreviousconnection.ConnectionTypes(old).ConnectionTypeName
                        oNewconnection.ConnectionTypes(nc).Layer = oPreviousconnection.ConnectionTypes(old).Layer
                        oNewconnection.ConnectionTypes(nc).LinePattern = oPreviousconnection.ConnectionTypes(old).LinePattern
                        oNewconnection.ConnectionTypes(nc).LineTypeScale = oPreviousconnection.ConnectionTypes(old).LineTypeScale
                        oNewconnection.ConnectionTypes(nc).LineWeight = oPreviousconnection.ConnectionTypes(old).LineWeight
                        ' Every matched type ends with IsISOChecked False, whatever the old or new
                        ' value was.
                        oNewconnection.ConnectionTypes(nc).IsISOChecked = False
                    End If

                Next

            Next
            ' Assigning the modified connections back through the setter hands the merged result
            ' to the configuration object.
            onewhydraw.ConnectionLines = oNewconnection
            oWritelogFile = oWritelogFile & resManager.GetString("HydrawCadConnectionLinesSettingsAreSuccessfullyMigrated") & Environment.NewLine
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, oMsgCaption)
            oMigratedSuccessfully = False
        Finally
            oPrevioushydraw = Nothing
            oPreviousconnection = Nothing
            onewhydraw = Nothing
            oNewconnection = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Copies the proxy settings file as text: the whole old file is read and written over the new
    ''' one. WriteLine adds a line terminator, so old content "abc" becomes "abc" plus a newline.
    ''' </summary>
    Private Sub MigrateProxySettings(ByVal oPreviousFile As String, ByVal NewFile As String)
        Dim oLine As String

        Dim oReader As StreamReader
        Dim oWriter As StreamWriter
        Try
            oReader = New StreamReader(oPreviousFile)
            oLine = oReader.ReadToEnd()
            ' The reader is closed before the writer opens the target file.
            oReader.Close()
            oWriter = New StreamWriter(NewFile)
            oWriter.WriteLine((oLine))
            oWriter.Close()

            oWritelogFile = oWritelogFile & resManager.GetString("HydrawCadProxyServerSettingsAreSuccessfullyMigrated") & Environment.NewLine
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, oMsgCaption)
            oMigratedSuccessfully = False
        Finally
            If oReader IsNot Nothing Then oReader.Close()
            If oWriter IsNot Nothing Then oWriter.Close()
            oReader = Nothing
            oWriter = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Merges an XML settings file node by node. Each element child of the old root is paired with
    ''' every element child of the new root that has the same name without regard to case, and
    ''' MigrateXmlNodes copies values and imports missing children. The new document is saved only
    ''' if the whole merge succeeds.
    ''' </summary>
    Private Sub MigrateSettingsAndCofigAndOnlineAccessFile(ByVal oPreviousFile As String, ByVal NewFile As String)
        Dim xmlSettingsDoc As New XmlDocument
        Dim xmlNewSettingDoc As New XmlDocument
        Try
            xmlSettingsDoc.Load(oPreviousFile)
            xmlNewSettingDoc.Load(NewFile)
            ' SelectNodes("*") returns element children only, so text and comments directly under
            ' the root are not compared.
            For Each nodeOld As XmlNode In xmlSettingsDoc.DocumentElement.SelectNodes("*")
                For Each nodeNew As XmlNode In xmlNewSettingDoc.DocumentElement.SelectNodes("*")
                    If (nodeOld.Name.ToUpper = nodeNew.Name.ToUpper) Then
                        MigrateXmlNodes(nodeOld, nodeNew, xmlNewSettingDoc)
                    End If
                Next

            Next


            ' Save overwrites the new file with the merged document.
            xmlNewSettingDoc.Save(NewFile)
            ' The tests run in order against the full path. "OnlineDataAccessSettings.xml"
            ' contains "Settings.xml" but not "\Settings.xml", so the backslash keeps that file on
            ' its own branch.
            If NewFile.Contains("Config") Then
                oWritelogFile = oWritelogFile & resManager.GetString("HydrawCadConfigurationFileIsSuccessfullyMigrated") & Environment.NewLine

            ElseIf NewFile.Contains("\Settings.xml") Then
                oWritelogFile = oWritelogFile & resManager.GetString("CalvaTecAreSuccessfullyMigrated") & Environment.NewLine

            ElseIf NewFile.Contains("OnlineDataAccessSettings.xml") Then
                oWritelogFile = oWritelogFile & resManager.GetString("HydrawCadOnlineDataAccessSettingsAreSuccessfullyMigrated") & Environment.NewLine
            End If

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, oMsgCaption)
            oMigratedSuccessfully = False
        Finally
            xmlSettingsDoc = Nothing
            xmlNewSettingDoc = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Recursively copies values from an old node into its counterpart in the new document. Two
    ''' childless nodes count as leaves: InnerText is copied, and attributes whose names match
    ''' without regard to case get the old values. Attributes that exist only in the old node are
    ''' not added, and new-only attributes keep their values. Otherwise children are paired by name,
    ''' and old children with no partner are deep-imported and appended.
    ''' </summary>
    Private Sub MigrateXmlNodes(ByRef nodePrev As XmlNode, ByRef nodeNew As XmlNode, ByRef xmlNewSettingDoc As XmlDocument)

        ' An element with text content has a text child node, so only empty elements and text
        ' nodes themselves reach this leaf branch.
        If (nodePrev.ChildNodes.Count = 0) And (nodeNew.ChildNodes.Count = 0) Then

            If nodePrev.Attributes IsNot Nothing Then

                If nodePrev.Attributes("Name") IsNot Nothing Then
                    ' Both sides are looked up by the key "Name", so the names compared are equal
                    ' whenever the new node has that attribute, and the copy below then runs.
                    If nodePrev.Attributes("Name").Name = nodeNew.Attributes("Name").Name Then
                        nodeNew.InnerText = nodePrev.InnerText
                        If nodePrev.Attributes IsNot Nothing Then
                            For i As Integer = 0 To nodePrev.Attributes.Count - 1 Step 1
                                For j As Integer = 0 To nodeNew.Attributes.Count - 1 Step 1
                                    If (nodeNew.Attributes(j).Name.ToUpper = nodePrev.Attributes(i).Name.ToUpper()) Then
                                        nodeNew.Attributes(j).Value = nodePrev.Attributes(i).Value
                                    End If
                                Next
                            Next
                        End If
                    End If

                Else

                    nodeNew.InnerText = nodePrev.InnerText
                    If nodePrev.Attributes IsNot Nothing Then
                        For i As Integer = 0 To nodePrev.Attributes.Count - 1 Step 1
                            For j As Integer = 0 To nodeNew.Attributes.Count - 1 Step 1
                                If (nodeNew.Attributes(j).Name.ToUpper = nodePrev.Attributes(i).Name.ToUpper()) Then
                                    nodeNew.Attributes(j).Value = nodePrev.Attributes(i).Value
                                End If
                            Next
                        Next
                    End If

                End If
            Else
                ' Text nodes have no attributes and arrive here. For example, old <Unit>mm</Unit>
                ' and new <Unit>in</Unit> are paired through their "#text" children, and this line
                ' sets the new text to "mm".
                nodeNew.InnerText = nodePrev.InnerText
                If nodePrev.Attributes IsNot Nothing Then
                    For i As Integer = 0 To nodePrev.Attributes.Count - 1 Step 1
                        For j As Integer = 0 To nodeNew.Attributes.Count - 1 Step 1
                            If (nodeNew.Attributes(j).Name.ToUpper = nodePrev.Attributes(i).Name.ToUpper()) Then
                                nodeNew.Attributes(j).Value = nodePrev.Attributes(i).Value
                            End If
                        Next
                    Next
                End If
            End If
        Else
            ' The initial True is overwritten at the start of each old child; it only records
            ' whether that child found at least one partner.
            Dim oTraceNode As Boolean = True
            ' When the old node has children but the new node has none, the inner loop never runs
            ' and every old child is imported. When only the new node has children, this loop does
            ' nothing and the new node stays unchanged.
            For i As Integer = 0 To nodePrev.ChildNodes.Count - 1 Step 1
                oTraceNode = False
                For j As Integer = 0 To nodeNew.ChildNodes.Count - 1 Step 1
                    If (nodePrev.ChildNodes(i).Name.ToUpper = nodeNew.ChildNodes(j).Name.ToUpper) Then
                        If nodePrev.ChildNodes(i).Attributes IsNot Nothing Then
                            ' An old child that carries a Name attribute is paired only with
                            ' same-named new children whose Name value is equal, so repeated
                            ' elements are told apart by that value rather than by position.
                            If nodePrev.ChildNodes(i).Attributes("Name") IsNot Nothing Then
                                If nodeNew.ChildNodes(j).Attributes("Name") IsNot Nothing AndAlso (nodePrev.ChildNodes(i).Attributes("Name").Value = nodeNew.ChildNodes(j).Attributes("Name").Value) Then
                                    oTraceNode = True
                                    MigrateXmlNodes(nodePrev.ChildNodes(i), nodeNew.ChildNodes(j), xmlNewSettingDoc)
                                End If
                            Else

                                ' Without a Name attribute, the old child is merged into every new
                                ' child with the same element name.
                                oTraceNode = True
                                MigrateXmlNodes(nodePrev.ChildNodes(i), nodeNew.ChildNodes(j), xmlNewSettingDoc)
                            End If
                        Else
                            oTraceNode = True
                            MigrateXmlNodes(nodePrev.ChildNodes(i), nodeNew.ChildNodes(j), xmlNewSettingDoc)
                        End If
                    End If

                Next
                If oTraceNode = False Then
                    ' ImportNode makes a deep copy owned by the new document, which AppendChild
                    ' requires. For example, an old <Item Name="B"/> with no match among the new
                    ' items is appended after the existing ones.
                    Dim oNewNode As XmlNode = xmlNewSettingDoc.ImportNode(nodePrev.ChildNodes(i), True)
                    nodeNew.AppendChild(oNewNode)
                End If
            Next
        End If

    End Sub
    ''' <summary>
    ''' Reads the part-list template path from the old folder's Config.xml and the start row and
    ''' column from its Settings.xml, returning them through the ByRef arguments. The two files are
    ''' read independently; a missing file or element makes that file's outputs empty strings. Note
    ''' the argument order: column before row.
    ''' </summary>
    Private Sub GetPartListTemplateInfo(ByRef oTemplatepath As String, ByRef oStartColumn As String, ByRef oStartRow As String)
        Dim xmlSettingsDoc As New XmlDocument
        Dim oNode As XmlNode

        Try
            xmlSettingsDoc.Load(oSettingPath + "\Config.xml")
            oNode = xmlSettingsDoc.DocumentElement.SelectSingleNode("PartListExcelTemplatePath")
            oTemplatepath = oNode.InnerText
        Catch ex As Exception
            oTemplatepath = String.Empty
        End Try
        xmlSettingsDoc = Nothing

        ' A failure in Config.xml above does not stop this second read.
        Try
            xmlSettingsDoc = New XmlDocument
            xmlSettingsDoc.Load(oSettingPath + "\Settings.xml")
            oNode = xmlSettingsDoc.DocumentElement.SelectSingleNode("PartListStartignRowsNo")
            oStartRow = oNode.InnerText
            oNode = xmlSettingsDoc.DocumentElement.SelectSingleNode("PartListStartignColsNo")
            oStartColumn = oNode.InnerText
        Catch ex As Exception
            oStartRow = String.Empty
            oStartColumn = String.Empty
        End Try
        oNode = Nothing
        xmlSettingsDoc = Nothing
    End Sub

    ''' <summary>
    ''' Returns True when any child element's first "Name" attribute equals strName without regard
    ''' to case. Elements.Count and ElementAt enumerate the children again on every pass, and a
    ''' child without a Name attribute makes the (0) index throw.
    ''' </summary>
    Private Function CheckExist(oNode As XElement, strName As String) As Boolean
        For i As Integer = 0 To oNode.Elements.Count - 1 Step 1
            If oNode.Elements.ElementAt(i).Attributes("Name")(0).Value.ToUpper = strName.ToUpper Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Linear, case-insensitive search for a format name; an empty array gives False.
    ''' </summary>
    Private Function CheckFormatNameExist(NewFormats As Formats(), strName As String) As Boolean
        For Each nformat As Formats In NewFormats
            If nformat.Name.ToUpper = strName.ToUpper() Then
                Return True
            End If
        Next
        Return False
    End Function
    ''' <summary>
    ''' Linear, case-insensitive search of a format's columns by InternalName.
    ''' </summary>
    Private Function CheckColumnNameExist(NewFormat As Formats, str As String) As Boolean
        For i As Integer = 0 To NewFormat.Columns.Length - 1 Step 1
            If NewFormat.Columns(i).InternalName.ToUpper() = str.ToUpper() Then
                Return True
            End If
        Next
        Return False
    End Function
    ''' <summary>
    ''' Overwrites every new format whose name matches Old's without regard to case: nine layout and
    ''' text properties are copied. Then each old column is either appended to that format or merged
    ''' into the existing column with the same InternalName.
    ''' </summary>
    Private Sub UpdateFormat(Old As Formats, ByRef NewFormatList As Formats())

        For i As Integer = 0 To NewFormatList.Length - 1 Step 1
            If Old.Name.ToUpper = NewFormatList(i).Name.ToUpper Then

                NewFormatList(i).StartColumn = Old.StartColumn
                NewFormatList(i).StartRow = Old.StartRow
                NewFormatList(i).TemplatePath = Old.TemplatePath
                NewFormatList(i).TextSizeInch = Old.TextSizeInch
                NewFormatList(i).TextSizeMM = Old.TextSizeMM
                NewFormatList(i).UpperCase = Old.UpperCase
                NewFormatList(i).Heading = Old.Heading
                NewFormatList(i).HeaderUnit = Old.HeaderUnit
                NewFormatList(i).Ascending = Old.Ascending
                For j As Integer = 0 To Old.Columns.Length - 1 Step 1
                    Dim ncol As Columns
                    ncol = Old.Columns(j)
                    ' Columns that are not in the new format are added through AddColumn; the old
                    ' column object itself is passed.
                    If Not CheckColumnNameExist(NewFormatList(i), ncol.InternalName) Then
                        NewFormatList(i).AddColumn(ncol)
                    Else

                        UpdateColumn(ncol, NewFormatList(i))
                    End If

                Next

            End If

        Next

    End Sub
    ''' <summary>
    ''' Copies name, alignment, both widths and IsDesignProperty into every column whose
    ''' InternalName matches without regard to case.
    ''' </summary>
    Private Sub UpdateColumn(ocolumn As Columns, ByRef NewFormat As Formats)
        For i As Integer = 0 To NewFormat.Columns.Length - 1 Step 1
            If NewFormat.Columns(i).InternalName.ToUpper() = ocolumn.InternalName.ToUpper() Then

                NewFormat.Columns(i).Name = ocolumn.Name
                NewFormat.Columns(i).ColAlignment = ocolumn.ColAlignment
                NewFormat.Columns(i).ColWidthIN = ocolumn.ColWidthIN
                NewFormat.Columns(i).ColWidthMM = ocolumn.ColWidthMM
                NewFormat.Columns(i).IsDesignProperty = ocolumn.IsDesignProperty
            End If
        Next

    End Sub
    ''' <summary>
    ''' Deserializes a ListSettings object from the file with XmlSerializer. Any error while opening
    ''' or reading the file is swallowed by the inner catch, and a new default ListSettings is
    ''' returned, so callers never see an exception from a bad file.
    ''' </summary>
    Private Function ReadListSettingsFile(ByVal filePath As String) As ListSettings

        Try

            Dim x As System.Xml.Serialization.XmlSerializer = New System.Xml.Serialization.XmlSerializer(GetType(ListSettings))
            'Create a TextReader to get settings file for deserializing
            Dim reader As System.IO.StreamReader = Nothing
            Try

                reader = New System.IO.StreamReader(filePath)
                'Read the object from the XMl file
                Dim newlist As ListSettings = CType(x.Deserialize(reader), ListSettings)
                reader.Close()
                Return newlist
            Catch ex As Exception

            End Try

        Catch ex As Exception
            ' Only errors outside the inner Try, such as building the serializer, reach this
            ' message box, and it shows no caption.
            MsgBox(ex.Message, vbOKOnly, "")
        Finally

        End Try
        Return New ListSettings

    End Function
    ''' <summary>
    ''' Serializes the settings with XmlSerializer over the whole target file, replacing its
    ''' previous content.
    ''' </summary>
    Private Sub WriteListsSetttings(ByVal FilePath As String, ByVal ListSettings As ListSettings)

        'Serialize object to a text file.
        Dim x As New System.Xml.Serialization.XmlSerializer(GetType(ListSettings))
        Dim objStreamWriter As New StreamWriter(FilePath)
        x.Serialize(objStreamWriter, ListSettings)
        objStreamWriter.Close()

    End Sub
    ''' <summary>
    ''' Merges the list formats of six named lists (parts, ports, hoses, nets, actuation, design
    ''' note) with the same pattern for each. An old format whose name is new is appended, one whose
    ''' name exists is merged by UpdateFormat, and the old default format name replaces the new one.
    ''' Everything is written back in one step at the end.
    ''' </summary>
    Private Sub MigrateAllLists(ByVal oPreviousFile As String, ByVal NewFile As String)
        'to get the template path,start row and start column.

        Dim oTemplate, oStartColumn, oStartRow As String
        oTemplate = String.Empty
        oStartRow = String.Empty
        oStartColumn = String.Empty

        Try
            GetPartListTemplateInfo(oTemplate, oStartColumn, oStartRow)
        Catch ex As Exception
        End Try


        Try
            ' The new file is read first; an unreadable file yields a default ListSettings instead
            ' of an exception, and the Lists lookups below then work against that object.
            Dim NewListsettings As ListSettings = ReadListSettingsFile(NewFile)

            Dim OldListSettings As ListSettings = ReadListSettingsFile(oPreviousFile)


            Dim oDefformat As String
            Dim oldformats As Formats()
            Dim newformats As Formats()

            'Parts

            oDefformat = OldListSettings.Lists("PartsList").DefaultFormat
            ' Pairs the old and new format arrays of the parts list.
            oldformats = OldListSettings.Lists("PartsList").Format
            newformats = NewListsettings.Lists("PartsList").Format


            ' For example, if the new list has "Standard" and "Compact" and the old one has
            ' "standard" and "Custom", then "Standard" takes the old layout and "Custom" is
            ' appended, giving three formats.
            For ofom As Int32 = 0 To oldformats.Length - 1 Step 1
                Dim obj As Formats = oldformats(ofom)
                If Not CheckFormatNameExist(newformats, obj.Name) Then
                    ' Grows the array by one: with Length 2 the new upper bound is 2, and the old
                    ' format goes into the new last slot at index 2.
                    ReDim Preserve newformats(newformats.Length)
                    newformats(newformats.Length - 1) = obj
                Else

                    UpdateFormat(obj, newformats)

                End If

            Next

            ' The old default format name is taken even when it names a format that was only just
            ' appended.
            NewListsettings.Lists("PartsList").DefaultFormat = oDefformat
            ' The grown array is a different object from the one held by the settings, so it has
            ' to be assigned back or the appended formats would be lost.
            NewListsettings.Lists("PartsList").Format = newformats

            'Ports
            oDefformat = OldListSettings.Lists("PortsList").DefaultFormat
            ' Ports list, handled the same way as the parts list.
            oldformats = OldListSettings.Lists("PortsList").Format
            newformats = NewListsettings.Lists("PortsList").Format


            ' Appends old port formats whose names are new and merges the rest into matching
            ' formats.
            For ofom As Int32 = 0 To oldformats.Length - 1 Step 1
                Dim obj As Formats = oldformats(ofom)
                If Not CheckFormatNameExist(newformats, obj.Name) Then
                    ReDim Preserve newformats(newformats.Length)
                    newformats(newformats.Length - 1) = obj
                Else

                    UpdateFormat(obj, newformats)

                End If

            Next

            ' Writes back the ports default format and the possibly enlarged array.
            NewListsettings.Lists("PortsList").DefaultFormat = oDefformat
            NewListsettings.Lists("PortsList").Format = newformats


            ''Hoses
            oDefformat = OldListSettings.Lists("HosesList").DefaultFormat
            ' Hoses list, same pattern.
            oldformats = OldListSettings.Lists("HosesList").Format
            newformats = NewListsettings.Lists("HosesList").Format


            ' Appends old hose formats whose names are new and merges the rest.
            For ofom As Int32 = 0 To oldformats.Length - 1 Step 1
                Dim obj As Formats = oldformats(ofom)
                If Not CheckFormatNameExist(newformats, obj.Name) Then
                    ReDim Preserve newformats(newformats.Length)
                    newformats(newformats.Length - 1) = obj
                Else

                    UpdateFormat(obj, newformats)

                End If

            Next

            ' Writes back the hoses default format and format array.
            NewListsettings.Lists("HosesList").DefaultFormat = oDefformat
            NewListsettings.Lists("HosesList").Format = newformats

            ''Nets
            oDefformat = OldListSettings.Lists("NetsList").DefaultFormat
            ' Nets list, same pattern.
            oldformats = OldListSettings.Lists("NetsList").Format
            newformats = NewListsettings.Lists("NetsList").Format


            ' Appends old net formats whose names are new and merges the rest.
            For ofom As Int32 = 0 To oldformats.Length - 1 Step 1
                Dim obj As Formats = oldformats(ofom)
                If Not CheckFormatNameExist(newformats, obj.Name) Then
                    ReDim Preserve newformats(newformats.Length)
                    newformats(newformats.Length - 1) = obj
                Else

                    UpdateFormat(obj, newformats)

                End If

            Next

            ' Writes back the nets default format and format array.
            NewListsettings.Lists("NetsList").DefaultFormat = oDefformat
            NewListsettings.Lists("NetsList").Format = newformats

            ''Actuation
            oDefformat = OldListSettings.Lists("ActuationList").DefaultFormat
            ' Actuation list, same pattern.
            oldformats = OldListSettings.Lists("ActuationList").Format
            newformats = NewListsettings.Lists("ActuationList").Format


            ' Appends old actuation formats whose names are new and merges the rest.
            For ofom As Int32 = 0 To oldformats.Length - 1 Step 1
                Dim obj As Formats = oldformats(ofom)
                If Not CheckFormatNameExist(newformats, obj.Name) Then
                    ReDim Preserve newformats(newformats.Length)
                    newformats(newformats.Length - 1) = obj
                Else

                    UpdateFormat(obj, newformats)

                End If

            Next

            ' Writes back the actuation default format and format array.
            NewListsettings.Lists("ActuationList").DefaultFormat = oDefformat
            NewListsettings.Lists("ActuationList").Format = newformats

            ''DesignNote
            oDefformat = OldListSettings.Lists("DesignNote").DefaultFormat
            ' Design note list, same pattern.
            oldformats = OldListSettings.Lists("DesignNote").Format
            newformats = NewListsettings.Lists("DesignNote").Format


            ' Appends old design note formats whose names are new and merges the rest.
            For ofom As Int32 = 0 To oldformats.Length - 1 Step 1
                Dim obj As Formats = oldformats(ofom)
                If Not CheckFormatNameExist(newformats, obj.Name) Then
                    ReDim Preserve newformats(newformats.Length)
                    newformats(newformats.Length - 1) = obj
                Else

                    UpdateFormat(obj, newformats)

                End If

            Next

            ' Writes back the design note default format and format array.
            NewListsettings.Lists("DesignNote").DefaultFormat = oDefformat
            NewListsettings.Lists("DesignNote").Format = newformats

            ' The file is written only after all six lists have merged, so an exception in any
            ' section leaves the new file as it was.
            WriteListsSetttings(NewFile, NewListsettings)

        Catch ex As Exception
            MsgBox(ex.Message, vbOKOnly, oMsgCaption)
            oMigratedSuccessfully = False
        End Try

    End Sub
    ''' <summary>
    ''' Merges parts-list formats by position with LINQ to XML. Format i in the new list takes the
    ''' Name of old format i, the template info and old format i's child elements. Old formats
    ''' beyond the new count are appended with default attributes, and new formats beyond the old
    ''' count are removed.
    ''' </summary>
    Private Sub MigratePartsList(ByVal oPreviousFile As String, ByVal NewFile As String)

        'to get the template path,start row and start column.
        Dim oTemplate, oStartColumn, oStartRow As String
        oTemplate = String.Empty
        oStartRow = String.Empty
        oStartColumn = String.Empty

        Try
            GetPartListTemplateInfo(oTemplate, oStartColumn, oStartRow)
        Catch ex As Exception

        End Try


        Try
            Dim xmlNewSettingDoc As XElement = XElement.Load(NewFile)
            ' Takes the first Lists element whose first List child has ListName "PartsList", and
            ' uses that List element.
            Dim xPartsListnew As XElement = (From ls As XElement In xmlNewSettingDoc.Elements("Lists") Where CStr(ls.Element("List").Attribute("ListName")).Equals("PartsList") Select ls.Element("List")).FirstOrDefault()


            Dim xmlPrevoiusSettingDoc As XElement = XElement.Load(oPreviousFile)
            ' The previous file is expected to have a Formats element under its root, carrying the
            ' DefaultFormat attribute and one child element per format.
            Dim xePartListPrev As XElement = xmlPrevoiusSettingDoc.Element("Formats")


            xPartsListnew.Attribute("DefaultFormat").Value = xePartListPrev.Attribute("DefaultFormat").Value
            If xPartsListnew.Elements IsNot Nothing Then
                If xePartListPrev.Elements.Count = xPartsListnew.Elements.Count Then
                    For i = 0 To xePartListPrev.Elements.Count - 1 Step 1

                        xPartsListnew.Elements.ElementAt(i).Attribute("Name").Value = xmlPrevoiusSettingDoc.Elements("Formats").Elements.ElementAt(i).Attribute("Name").Value
                        xPartsListnew.Elements.ElementAt(i).Attribute("TemplatePath").Value = oTemplate
                        xPartsListnew.Elements.ElementAt(i).Attribute("StartColumn").Value = oStartColumn
                        xPartsListnew.Elements.ElementAt(i).Attribute("StartRow").Value = oStartRow

                        ' RemoveNodes clears the format's child elements but keeps its attributes.
                        ' The Add below then copies the old format's children, because LINQ to XML
                        ' clones elements that already have a parent.
                        xPartsListnew.Elements.ElementAt(i).RemoveNodes()
                        xPartsListnew.Elements.ElementAt(i).Add(xmlPrevoiusSettingDoc.Elements("Formats").Elements.ElementAt(i).Elements)


                    Next

                Else
                    ' Old list is longer: indices present in both are overwritten, and the rest
                    ' are appended.
                    If xePartListPrev.Elements.Count > xPartsListnew.Elements.Count Then
                        For i = 0 To xePartListPrev.Elements.Count - 1 Step 1

                            If (i < xPartsListnew.Elements.Count) Then

                                xPartsListnew.Elements.ElementAt(i).Attribute("Name").Value = xmlPrevoiusSettingDoc.Elements("Formats").Elements.ElementAt(i).Attribute("Name").Value
                                xPartsListnew.Elements.ElementAt(i).Attribute("TemplatePath").Value = oTemplate
                                xPartsListnew.Elements.ElementAt(i).Attribute("StartColumn").Value = oStartColumn
                                xPartsListnew.Elements.ElementAt(i).Attribute("StartRow").Value = oStartRow
                                xPartsListnew.Elements.ElementAt(i).RemoveNodes()
                                xPartsListnew.Elements.ElementAt(i).Add(xmlPrevoiusSettingDoc.Elements("Formats").Elements.ElementAt(i).Elements)
                            Else
                                ' Every earlier index already exists, so the appended copy lands
                                ' at index i and the attribute settings below apply to it.
                                xPartsListnew.Add(xmlPrevoiusSettingDoc.Elements("Formats").Elements.ElementAt(i))
                                ' SetAttributeValue stores Boolean True as "true" and the sizes as
                                ' "0.1" and "2.5".
                                xPartsListnew.Elements.ElementAt(i).SetAttributeValue("HeaderUnit", True)
                                xPartsListnew.Elements.ElementAt(i).SetAttributeValue("UpperCase", True)
                                xPartsListnew.Elements.ElementAt(i).SetAttributeValue("TextSizeInch", 0.1)
                                xPartsListnew.Elements.ElementAt(i).SetAttributeValue("TextSizeMM", 2.5)
                                xPartsListnew.Elements.ElementAt(i).SetAttributeValue("Heading", "Above")
                                xPartsListnew.Elements.ElementAt(i).SetAttributeValue("Ascending", True)
                                xPartsListnew.Elements.ElementAt(i).SetAttributeValue("TemplatePath", oTemplate)
                                xPartsListnew.Elements.ElementAt(i).SetAttributeValue("StartRow", oStartRow)
                                xPartsListnew.Elements.ElementAt(i).SetAttributeValue("StartColumn", oStartColumn)
                            End If

                        Next
                    Else
                        ' New list is longer: indices present in both are overwritten and the
                        ' surplus is removed.
                        If xePartListPrev.Elements.Count < xPartsListnew.Elements.Count Then
                            ' Walking from the end means each removal only shifts elements that
                            ' have already been visited. For example, with 2 old and 4 new
                            ' formats, indices 3 and 2 are removed first and then 1 and 0 are
                            ' overwritten.
                            For i = xPartsListnew.Elements.Count - 1 To 0 Step -1
                                If (i < xePartListPrev.Elements.Count) Then
                                    xPartsListnew.Elements.ElementAt(i).Attribute("Name").Value = xmlPrevoiusSettingDoc.Elements("Formats").Elements.ElementAt(i).Attribute("Name").Value
                                    xPartsListnew.Elements.ElementAt(i).Attribute("TemplatePath").Value = oTemplate
                                    xPartsListnew.Elements.ElementAt(i).Attribute("StartColumn").Value = oStartColumn
                                    xPartsListnew.Elements.ElementAt(i).Attribute("StartRow").Value = oStartRow
                                    xPartsListnew.Elements.ElementAt(i).RemoveNodes()
                                    xPartsListnew.Elements.ElementAt(i).Add(xmlPrevoiusSettingDoc.Elements("Formats").Elements.ElementAt(i).Elements)
                                Else
                                    xPartsListnew.Elements.ElementAt(i).Remove()
                                End If

                            Next

                        End If
                    End If

                End If
            End If
            ' Save overwrites the new file; it is reached only when every step above succeeded.
            xmlNewSettingDoc.Save(NewFile)
            xmlNewSettingDoc = Nothing
        Catch ex As Exception
            MsgBox(ex.Message, vbOKOnly, oMsgCaption)
            oMigratedSuccessfully = False
        End Try
    End Sub
    ''' <summary>
    ''' Positional merge for the ports list, like MigratePartsList. It takes no template info,
    ''' leaves existing template attributes untouched, and gives appended formats empty template and
    ''' start values.
    ''' </summary>
    Private Sub MigratePortsList(ByVal oPreviousFile As String, ByVal NewFile As String)


        Try

            Dim xmlNewSettingDoc As XElement = XElement.Load(NewFile)
            ' The ports list is taken as the second List element under Lists by position, with no
            ' check of its ListName; fewer than two List elements makes ElementAt throw into the
            ' catch.
            Dim xPortsListnew As XElement = xmlNewSettingDoc.Elements("Lists").Elements("List").ElementAt(1)
            Dim xmlPrevoiusSettingDoc As XElement = XElement.Load(oPreviousFile)
            Dim xePortListPrev As XElement = xmlPrevoiusSettingDoc.Element("Formats")
            xPortsListnew.Attribute("DefaultFormat").Value = xePortListPrev.Attribute("DefaultFormat").Value
            ' Equal counts: each new format takes the old Name and child elements at the same
            ' index.
            If xePortListPrev.Elements.Count = xPortsListnew.Elements.Count Then
                For i = 0 To xePortListPrev.Elements.Count - 1 Step 1

                    xPortsListnew.Elements.ElementAt(i).Attribute("Name").Value = xmlPrevoiusSettingDoc.Elements("Formats").Elements.ElementAt(i).Attribute("Name").Value

                    xPortsListnew.Elements.ElementAt(i).RemoveNodes()
                    xPortsListnew.Elements.ElementAt(i).Add(xmlPrevoiusSettingDoc.Elements("Formats").Elements.ElementAt(i).Elements)

                Next
            Else
                ' Old list is longer: indices present in both are overwritten, and the rest are
                ' appended with defaults.
                If xePortListPrev.Elements.Count > xPortsListnew.Elements.Count Then
                    For i = 0 To xePortListPrev.Elements.Count - 1 Step 1

                        If (i < xPortsListnew.Elements.Count) Then
                            xPortsListnew.Elements.ElementAt(i).Attribute("Name").Value = xmlPrevoiusSettingDoc.Elements("Formats").Elements.ElementAt(i).Attribute("Name").Value

                            xPortsListnew.Elements.ElementAt(i).RemoveNodes()
                            xPortsListnew.Elements.ElementAt(i).Add(xmlPrevoiusSettingDoc.Elements("Formats").Elements.ElementAt(i).Elements)

                        Else
                            ' The added copy lands at index i because all earlier indices already
                            ' exist.
                            xPortsListnew.Add(xmlPrevoiusSettingDoc.Elements("Formats").Elements.ElementAt(i))
                            xPortsListnew.Elements.ElementAt(i).SetAttributeValue("HeaderUnit", True)
                            xPortsListnew.Elements.ElementAt(i).SetAttributeValue("UpperCase", True)
                            xPortsListnew.Elements.ElementAt(i).SetAttributeValue("TextSizeInch", 0.1)
                            xPortsListnew.Elements.ElementAt(i).SetAttributeValue("TextSizeMM", 2.5)
                            xPortsListnew.Elements.ElementAt(i).SetAttributeValue("Heading", "Above")
                            xPortsListnew.Elements.ElementAt(i).SetAttributeValue("Ascending", True)
                            xPortsListnew.Elements.ElementAt(i).SetAttributeValue("TemplatePath", "")
                            xPortsListnew.Elements.ElementAt(i).SetAttributeValue("StartRow", "")
                            xPortsListnew.Elements.ElementAt(i).SetAttributeValue("StartColumn", "")
                        End If

                    Next
                Else
                    ' New list is longer: indices present in both are overwritten, and the surplus
                    ' is removed from the end backwards.
                    If xePortListPrev.Elements.Count < xPortsListnew.Elements.Count Then
                        For i = xPortsListnew.Elements.Count - 1 To 0 Step -1
                            If (i < xePortListPrev.Elements.Count) Then
                                xPortsListnew.Elements.ElementAt(i).Attribute("Name").Value = xmlPrevoiusSettingDoc.Elements("Formats").Elements.ElementAt(i).Attribute("Name").Value

                                xPortsListnew.Elements.ElementAt(i).RemoveNodes()
                                xPortsListnew.Elements.ElementAt(i).Add(xmlPrevoiusSettingDoc.Elements("Formats").Elements.ElementAt(i).Elements)
                            Else
                                xPortsListnew.Elements.ElementAt(i).Remove()
                            End If

                        Next

                    End If
                End If

            End If
            ' The new file is rewritten only when no exception occurred above.
            xmlNewSettingDoc.Save(NewFile)
        Catch ex As Exception
            MsgBox(ex.Message, vbOKOnly, oMsgCaption)
            oMigratedSuccessfully = False
        End Try

    End Sub



    ''' <summary>
    ''' Ends a run. On failure, each file in BackUp is copied back over the current folder and the
    ''' backup is deleted if every copy succeeded; on success, the backup is simply deleted.
    ''' </summary>
    Private Sub DeleteBackUpFolder()
        ' The resource manager is released first, which ends resource lookups on this instance.
        resManager = Nothing
        If oMigratedSuccessfully = False Then
            ' When the backup was deleted earlier after a Cancel during copying, nothing is
            ' restored.
            If oCurrentSettingPath <> String.Empty AndAlso (Directory.Exists(oCurrentSettingPath + "\BackUp")) Then

                Dim oRestored As Boolean = True
                Dim sdi As New DirectoryInfo(oCurrentSettingPath + "\BackUp")
                For Each file As FileInfo In sdi.GetFiles
                    Try

                        ' Per-file copy errors are ignored so the remaining files are still
                        ' restored. Files written during migration that had no backup copy, such
                        ' as a newly created proxy file, are left in place.
                        file.CopyTo(oCurrentSettingPath + "\" + file.Name, True)
                    Catch ex As Exception
                        oRestored = False
                    End Try
                Next
                ' Recursive delete removes the backup folder together with its contents once
                ' every file has been restored.
                If oRestored Then
                    Directory.Delete(oCurrentSettingPath + "\BackUp", True)
                End If
            End If
        Else

            If (Directory.Exists(oCurrentSettingPath + "\BackUp")) Then

                Directory.Delete(oCurrentSettingPath + "\BackUp", True)
            End If
        End If

    End Sub
    ''' <summary>
    ''' Returns True when the machine-wide or per-user old settings folder accepts the same
    ''' DocSettings.xml probe. As a side effect it sets oSettingPath and creates that file if
    ''' missing; it does not consult the registry.
    ''' </summary>
    Public Function IsPreviousCADVersionAvailable() As Boolean
        Try
            oSettingPath = GetFolderPath(SpecialFolder.CommonApplicationData) + "\VEST" & "\HyDraw CAD 2019"
            ' The writer is used only as a writability test; opening it in append mode creates
            ' the file if missing and keeps its content.
            Dim oWriter As New StreamWriter(oSettingPath & "\DocSettings.xml", True)
            oWriter.Close()
            oWriter.Dispose()
            oWriter = Nothing
        Catch ex As Exception
            Try
                oSettingPath = GetFolderPath(SpecialFolder.ApplicationData) + "\VEST" & "\HyDraw CAD 2019"
                Dim oWriter As New StreamWriter(oSettingPath & "\DocSettings.xml", True)
                oWriter.Close()
                oWriter.Dispose()
                oWriter = Nothing
            Catch exp As Exception
                ' Neither folder could be written, so no previous settings are considered
                ' available.
                Return False
            End Try

        End Try
        Return True
    End Function

    ''' <summary>
    ''' resManager is set by its field initializer before this body runs, so the caption can be read
    ''' here.
    ''' </summary>
    Public Sub New()
        oMsgCaption = resManager.GetString("MigrateHydrawSettings")
    End Sub
End Class

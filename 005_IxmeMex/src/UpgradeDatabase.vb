' Migrates a library folder in a dialog form and reports through its DialogResult whether the
' migration finished. The library path comes from the caller through libraryPath or from the
' Browse button, and the form first asks CavityAddOns whether the inch database is already
' upgraded. Upgrade validates both paths, copies the folder's files into a new backup folder, and
' upgrades the inch database and then the MM database. It then loads O-ring groove rows from two
' text files into each unit's database and deletes those files once both units load.
' DatabaseUpgraded is shared state: load, browse and upgrade set it, edits to the library path
' clear it, and FormClosing turns it into the dialog result.
Imports System.IO
Public Class UpgradeDatabase

    ''' <summary>
    ''' Read in FormClosing to choose OK or No; set True only when both unit databases are found or
    ''' made upgraded, or when browse or load finds the inch database upgraded.
    ''' </summary>
    Public DatabaseUpgraded As Boolean = False
    ''' <summary>
    ''' Public so a caller can fill it before the form loads, and the Load handler then shows it and
    ''' checks its status.
    ''' </summary>
    Public libraryPath As String
    Dim DIALOGBOXCAPTION As String = "Migrate MDTools Library"
    ''' <summary>
    ''' Setting txtLibraryPath.Text raises TextChanged, which clears DatabaseUpgraded, so the status
    ''' check below runs after that reset and its result is the one that stays.
    ''' </summary>
    Private Sub cmdBrowse_Click(sender As System.Object, e As System.EventArgs) Handles cmdBrowse.Click
        If FolderBrowserDialog.ShowDialog() = DialogResult.OK Then
            txtLibraryPath.Text = UnqualifyPath(FolderBrowserDialog.SelectedPath)
            libraryPath = Trim(txtLibraryPath.Text)
            ' HH is the 24-hour hour, so 02:05 gives "0205" and 14:05 gives "1405".
            TxtBackupPath.Text = libraryPath & "\BackUp_" & DateTime.Now.ToString("ddMMyyyy") & "_" & DateTime.Now.ToString("HHmm")
            Dim CavAddOn As CavityAddOns = Nothing
            Try
                ' Only the inch database is opened here, so "already migrated" means the inch
                ' database reports upgraded; the MM database is checked again in cmdUpgrade_Click.
                CavAddOn = New CavityAddOns(libraryPath, "INCH")
                If CavAddOn.IsDatabaseUpgraded Then
                    MsgBox("Selected MDTools Library already migrated.", , DIALOGBOXCAPTION)
                    DatabaseUpgraded = True
                Else
                    DatabaseUpgraded = False
                End If
            Catch ex As Exception

            Finally
                ' The connection is closed whether or not the check threw; an exception leaves
                ' DatabaseUpgraded at the False that the text change set.
                If CavAddOn IsNot Nothing Then
                    CavAddOn.CloseConn()
                End If
                CavAddOn = Nothing
            End Try
        End If

    End Sub

    Private Sub UpgradeDatabase_FormClosing(sender As System.Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' A caller that shows this form as a dialog gets OK only after a confirmed migration;
        ' cancelling, or editing the path after migrating, gives No.
        If Not DatabaseUpgraded Then
            Me.DialogResult = Windows.Forms.DialogResult.No
        Else
            Me.DialogResult = Windows.Forms.DialogResult.OK
        End If
    End Sub

    Private Sub UpgradeDatabase_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim CavAddOn As CavityAddOns
        ' With no preset path, nothing is filled in and DatabaseUpgraded stays False until the
        ' user browses or upgrades.
        If libraryPath <> "" Then
            libraryPath = UnqualifyPath(libraryPath)
            txtLibraryPath.Text = libraryPath
            TxtBackupPath.Text = libraryPath & "\BackUp_" & DateTime.Now.ToString("ddMMyyyy") & "_" & DateTime.Now.ToString("HHmm")
            Try
                CavAddOn = New CavityAddOns(libraryPath, "INCH")
                If CavAddOn.IsDatabaseUpgraded Then
                    DatabaseUpgraded = True
                End If
            Catch ex As Exception

            Finally
                If CavAddOn Is Nothing Then
                Else
                    CavAddOn.CloseConn()
                End If
                CavAddOn = Nothing
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Returns True only when a fresh backup folder was created and every top-level file of the
    ''' library was copied into it; subfolders are not copied, because GetFiles lists only the files
    ''' directly in the folder.
    ''' </summary>
    Private Function BackupFiles(choosenlibraryPath As String) As Boolean
        Dim BackupLibPath As String
        Dim FilesInFolder As String() = Directory.GetFiles(choosenlibraryPath)
        Dim iloop As Int16
        Dim oCreated As Boolean = False
        ' An empty folder is treated as a wrong library choice, so no backup or migration follows.
        If FilesInFolder.Length = 0 Then
            MsgBox("Please select a valid MDTools Library path.", , DIALOGBOXCAPTION)
            BackupFiles = False
            Exit Function
        End If
        ' The backup target is whatever the backup box holds, which browse and load prefill as a
        ' time-stamped folder inside the library.
        BackupLibPath = Trim(TxtBackupPath.Text)
        Try
            iloop = 0
            ' Suffixes build up on each failure or existing folder. After two failed attempts
            ' "BackUp_x" has become "BackUp_x_1_2". Setting iloop to 60 ends the loop on success.
            While iloop < 60       ' In case of error in directory creation appened _1 _2 etc.
                Try
                    iloop = iloop + 1
                    ' An existing folder is thrown as an error so that it takes the same suffix
                    ' path as a failed create and is never reused.
                    If My.Computer.FileSystem.DirectoryExists(BackupLibPath) Then Throw New IOException(BackupLibPath)
                    My.Computer.FileSystem.CreateDirectory(BackupLibPath)
                    oCreated = True
                    iloop = 60
                Catch ex As Exception
                    BackupLibPath = BackupLibPath & "_" & iloop.ToString
                End Try
            End While
            ' iloop is reused here as the copy index once the creation loop has ended.
            If oCreated = True Then
                BackupLibPath = BackupLibPath & "\"
                For iloop = 0 To FilesInFolder.Length - 1
                    ' The backup folder is new, so no earlier backup is overwritten.
                    My.Computer.FileSystem.CopyFile(FilesInFolder(iloop), BackupLibPath & My.Computer.FileSystem.GetName(FilesInFolder(iloop)), True)
                Next
            End If

            ' If 60 attempts all failed, oCreated is still False and the migration is refused.
            If Not oCreated Then
                MsgBox("Error in creating backup. Could not migrate MDTools Library.", , DIALOGBOXCAPTION)
                BackupFiles = False
                Exit Function
            End If
        Catch ex As Exception
            MsgBox("Error in creating backup. Could not migrate MDTools Library.", , DIALOGBOXCAPTION)
            BackupFiles = False
            Exit Function
        End Try
        BackupFiles = True
    End Function

    ''' <summary>
    ''' Steps run in a fixed order: normalise the paths, check characters, back up, then migrate
    ''' inch, then MM, then load O-ring data. A failed backup stops everything before any database
    ''' is touched.
    ''' </summary>
    Private Sub cmdUpgrade_Click(sender As System.Object, e As System.EventArgs) Handles cmdUpgrade.Click
        Dim CavAddOn As CavityAddOns
        ' UnqualifyPath drops one trailing backslash, so later concatenations such as libraryPath
        ' & "\ORingDataInch.txt" do not produce a doubled separator.
        libraryPath = UnqualifyPath(txtLibraryPath.Text)
        txtLibraryPath.Text = libraryPath
        TxtBackupPath.Text = UnqualifyPath(TxtBackupPath.Text)
        If FilePathHasInvalidChars(txtLibraryPath.Text) Then
            MsgBox("Please select a valid library path. ", , DIALOGBOXCAPTION)
            Exit Sub
        End If
        If FilePathHasInvalidChars(TxtBackupPath.Text) Then
            MsgBox("Invalid characters in backup path. ", , DIALOGBOXCAPTION)
            Exit Sub
        End If
        If BackupFiles(libraryPath) = False Then
            Exit Sub
        End If
        ' The browse and load checks look at the inch database only, so both units are checked
        ' again here.
        DatabaseUpgraded = False
        If Not DatabaseUpgraded Then
            Dim ufDone As Boolean = False
            Dim mmDone As Boolean = False
            Dim mmMessage As String = ""
            Dim ufMessage As String = ""
            Try
                ' Branch for an inch database that still needs upgrading; the MM database is then
                ' opened on a new connection, and an MM database that is already upgraded counts
                ' as done with no message.
                CavAddOn = New CavityAddOns(libraryPath, "INCH")
                If Not CavAddOn.IsDatabaseUpgraded Then
                    If CavAddOn.UpgradeDatabaseTo745 Then
                        ufDone = True
                        ufMessage = "Inch library migrated. "
                    Else
                        ufMessage = "Inch library could not be migrated."
                    End If
                    ' The inch connection is closed before the MM one is opened, because CavAddOn
                    ' is reused and only the last object reaches the Finally block.
                    If CavAddOn Is Nothing Then
                    Else
                        CavAddOn.CloseConn()
                    End If
                    CavAddOn = Nothing
                    CavAddOn = New CavityAddOns(libraryPath, "MM")
                    If CavAddOn.IsDatabaseUpgraded Then
                        mmDone = True
                    Else
                        If CavAddOn.UpgradeDatabaseTo745 Then
                            mmDone = True
                            mmMessage = "MM library migrated. "
                        Else
                            mmMessage = "MM library could not be migrated."
                        End If
                    End If
                Else
                    ' Branch for an already upgraded inch database; a second backup is taken just
                    ' before the MM upgrade.
                    ufDone = True
                    If CavAddOn Is Nothing Then
                    Else
                        CavAddOn.CloseConn()
                    End If
                    CavAddOn = Nothing
                    CavAddOn = New CavityAddOns(libraryPath, "MM")
                    If Not CavAddOn.IsDatabaseUpgraded Then
                        If BackupFiles(libraryPath) = False Then
                            Exit Sub
                        End If
                        ufMessage = "Inch library migrated. "
                        If CavAddOn.UpgradeDatabaseTo745 Then
                            mmDone = True
                            mmMessage = "MM library migrated."
                        Else
                            mmMessage = "MM library could not be migrated."
                        End If
                    Else
                        mmDone = True
                        ufMessage = "Selected MDTools library already migrated."
                        mmMessage = ""
                    End If
                End If
                ' Both flags are needed, so for example an inch success with an MM failure shows
                ' "Inch library migrated.  MM library could not be migrated." and leaves the
                ' dialog result as No.
                If mmDone And ufDone Then
                    DatabaseUpgraded = True
                End If
                ' The O-ring import runs even when only one unit migrated, but the two data files
                ' are deleted only when the import succeeds for both units.
                If (mmDone Or ufDone) Then
                    If PopulateORingSizesFromFile() Then
                        System.IO.File.Delete(libraryPath & "\ORingDataInch.txt")
                        System.IO.File.Delete(libraryPath & "\ORingDataMM.txt")
                    End If
                End If
                MsgBox(ufMessage & " " & mmMessage, vbInformation, DIALOGBOXCAPTION)
                ' Exit Sub still runs the Finally block, which closes the connection that is open
                ' last, normally the MM one.
                Exit Sub
            Catch oFNFException As FileNotFoundException
                ' Messages built before the failure are kept, so the user sees which unit had
                ' finished when the error occurred.
                MsgBox("Error in migrating library." & vbCrLf & ufMessage & vbCrLf & mmMessage & oFNFException.Message, _
                   vbCritical, DIALOGBOXCAPTION)
            Catch ex As Exception
                MsgBox("Error in migrating library." & vbCrLf & ufMessage & vbCrLf & mmMessage & vbCrLf & ex.Message, _
                   vbCritical, DIALOGBOXCAPTION)
            Finally
                If CavAddOn Is Nothing Then
                Else
                    CavAddOn.CloseConn()
                End If
                CavAddOn = Nothing
            End Try

        Else
            DatabaseUpgraded = True
            MsgBox("Selected MDTools library already migrated.", , DIALOGBOXCAPTION)

        End If
    End Sub

    Private Sub cmdExit_Click(sender As System.Object, e As System.EventArgs) Handles cmdExit.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' When the library is already known to be upgraded, it backs up and imports O-ring data
    ''' without checking either result; otherwise the inch database must report upgraded first.
    ''' </summary>
    Private Sub cmdMigrateORing_Click(sender As System.Object, e As System.EventArgs)
        Dim CavAddOn As CavityAddOns
        libraryPath = UnqualifyPath(Trim(txtLibraryPath.Text))
        If DatabaseUpgraded = True Then
            BackupFiles(libraryPath)
            PopulateORingSizesFromFile()
            Exit Sub
        End If
        Try
            CavAddOn = New CavityAddOns(libraryPath, "INCH")
            If CavAddOn.IsDatabaseUpgraded Then
                DatabaseUpgraded = True
                PopulateORingSizesFromFile()
            Else
                MsgBox("Please first migrate the selected library.", , DIALOGBOXCAPTION)
            End If
        Catch oFNFException As FileNotFoundException
            MsgBox("Error in migrating O-ring Groove library." & vbCrLf & oFNFException.Message, _
                   vbCritical, DIALOGBOXCAPTION)
        Catch ex As Exception
            MsgBox("Error in migrating O-ring Groove library." & vbCrLf & ex.Message, , DIALOGBOXCAPTION)
        End Try
    End Sub

    'updates ORing Sizes based on data in ORingData text file
    Function PopulateORingSizesFromFile() As Boolean
        ' retval holds one unit's result, and IsSuccess holds the combined result of both units.
        Dim retval, IsSuccess As Boolean
        Dim oLnUnit As String = ""
        Dim failedUnits As String = ""

        ' Each unit is imported independently, so an inch failure does not stop MM. An exception
        ' names its unit as a False result does. If both fail, the message ends "INCH and MM".
        IsSuccess = True
        oLnUnit = "INCH"
        Try
            retval = PopulateApplicableOrings(oLnUnit)
            If retval = False Then
                IsSuccess = False
                failedUnits = oLnUnit
            End If
        Catch ex As Exception
            IsSuccess = False
            failedUnits = oLnUnit
        End Try

        oLnUnit = "MM"
        Try
            retval = PopulateApplicableOrings(oLnUnit)
            If retval = False Then
                IsSuccess = False
                failedUnits = If(failedUnits = "", oLnUnit, failedUnits & " and " & oLnUnit)
            End If
        Catch ex As Exception
            IsSuccess = False
            failedUnits = If(failedUnits = "", oLnUnit, failedUnits & " and " & oLnUnit)
        End Try
        If IsSuccess = False Then
            MsgBox("Error in migrating O-ring Groove library for " & failedUnits, , DIALOGBOXCAPTION)
            Return False
        Else
            ' Reached only when both units returned True, so the result is True.
            Return IsSuccess
        End If

    End Function

    ''' <summary>
    ''' Reads one unit's data file, then pairs every groove row with every O-ring whose width text
    ''' matches, and inserts the pairs into that unit's database.
    ''' </summary>
    Function PopulateApplicableOrings(oLnUnit As String) As Boolean
        Dim CavitiesDB As CavityAddOns = Nothing
        Dim strLibPath As String
        Dim orGroove As OringGrooveProperty
        Dim dashList() As String
        Dim Wlist() As String
        Dim Glist() As String
        Dim Llist() As String
        Dim Rlist() As String
        Dim ORingODlist() As String
        Dim ORingIDlist() As String
        Dim ORingWidthlist() As String
        Dim iloop, jloop As Int16


        ' Each list starts with one empty element, so index 0 exists even when the reader accepts
        ' no rows and leaves the arrays as they are.
        ReDim dashList(0)
        ReDim Wlist(0)
        ReDim Glist(0)
        ReDim Llist(0)
        ReDim Rlist(0)
        ReDim ORingODlist(0)
        ReDim ORingIDlist(0)
        ReDim ORingWidthlist(0)

        ' A missing data file gives False here without opening the database.
        If ReadORingSizesFromFile(oLnUnit, dashList, ORingIDlist, ORingODlist, ORingWidthlist, Wlist, Glist, Llist, Rlist) = False Then
            Return False
        End If
        orGroove = New OringGrooveProperty()


        Try
            strLibPath = UnqualifyPath(Trim(txtLibraryPath.Text))
            CavitiesDB = New CavityAddOns(strLibPath, oLnUnit)
            ' Wlist(0) is only set when the reader accepted at least one groove row; otherwise it
            ' is the unset element from the ReDim above.
            If Common_Data.evaluateCircleDia(Wlist(0)) <> 0 Then    ' otherwise Wlist collection is not populated 
                For iloop = 0 To UBound(Wlist)
                    For jloop = 0 To UBound(ORingIDlist)
                        ' Associate O-ring width with Groove width here.
                        If Wlist(iloop) = ORingWidthlist(jloop) Then
                            orGroove.DashNumber = dashList(jloop)
                            orGroove.OringWidth = ORingWidthlist(jloop)
                            orGroove.OringOuterDia = ORingODlist(jloop)
                            orGroove.OringInnerDia = ORingIDlist(jloop)

                            orGroove.GrooveWidth = Glist(iloop)
                            orGroove.GrooveLength = Llist(iloop)
                            orGroove.GrooveRadius = Rlist(iloop)
                            ' The groove's outer diameter is taken from the O-ring's outer
                            ' diameter, not from the groove table.
                            orGroove.GrooveOuterDia = ORingODlist(jloop)
                            orGroove.IsCounterBore = False

                            ' Each match inserts two records from the same object: a normal groove
                            ' with the groove width, then a counterbore with the groove width
                            ' blanked. For example, 2 groove rows each matching 3 O-rings give 12
                            ' inserts.
                            CavitiesDB.InsertOringGrooves(orGroove)

                            orGroove.IsCounterBore = True
                            orGroove.GrooveWidth = ""
                            CavitiesDB.InsertOringGrooves(orGroove)
                        End If
                    Next
                Next
            End If
            Return True
        Catch ex As Exception
            ' An insert or connection failure makes the whole unit count as failed, even if some
            ' rows were already inserted.
            Return False
        Finally
            If CavitiesDB Is Nothing Then
            Else
                CavitiesDB.CloseConn()
            End If
            CavitiesDB = Nothing
        End Try
    End Function

    'Retuns ORing Sizes based on data in ORingData text file
    Function ReadORingSizesFromFile(oLnUnit As String, ByRef DashList() As String, _
      ByRef ORingIDList() As String, ByRef ORingODList() As String, ByRef oRingWidthList() As String, _
      ByRef W() As String, ByRef G() As String, ByRef L() As String, ByRef R() As String) As Boolean
        ' The data file is split into sections on "*****": section 1 is the groove table and
        ' section 2 is the O-ring table, with tab-separated columns and LF or CRLF line ends.
        Dim oRingSizeInfo, libPath, strOfORingSizes As String
        Dim garray() As Object
        Dim tempv(), DetailsTab As Object
        Dim NoOfRows As Int16
        Dim iloop As Int16
        Dim jloop As Int16
        libPath = UnqualifyPath(Trim(txtLibraryPath.Text))
        If oLnUnit = "INCH" Then
            oRingSizeInfo = libPath & "\ORingDataInch.txt"
        Else
            oRingSizeInfo = libPath & "\ORingDataMM.txt"
        End If
        If System.IO.File.Exists(oRingSizeInfo) = False Then
            Return False
        End If

        strOfORingSizes = System.IO.File.ReadAllText(oRingSizeInfo)
        ReDim garray(0)
        ReDim tempv(0)
        DetailsTab = Split(strOfORingSizes, "*****")
        NoOfRows = UBound(Split(strOfORingSizes, "*****"))
        ' With no "*****" in the file, nothing is read and the function still returns True with
        ' the caller's arrays unchanged.
        If NoOfRows > 0 Then
            Dim NoOfColumns As Int16
            ' The count is the number of LFs, and the loop stops one short of it, so the text
            ' after the last LF is dropped. For example, "x\r\nHdr\r\nrow\r\n" splits into four
            ' parts and rows 0 to 2 are kept.
            NoOfColumns = UBound(Split(DetailsTab(1), vbLf))
            If NoOfColumns >= 0 Then
                For iloop = 0 To NoOfColumns - 1
                    If DetailsTab(1) <> "" Then
                        ReDim Preserve garray(iloop)
                        garray(iloop) = Split(Split(DetailsTab(1), vbLf)(iloop).TrimEnd(ControlChars.Cr), vbTab)
                    End If
                Next
            End If
            jloop = 0
            ' Starting at 2 skips part 0, the rest of the "*****" line, and part 1, taken as the
            ' column header; groove columns are width, groove width, length and radius.
            For iloop = 2 To UBound(garray)
                ' Rows whose first column gives 0 are skipped, and the output arrays grow only for
                ' accepted rows, so their length equals the accepted count.
                If Common_Data.evaluateCircleDia(garray(iloop)(0)) <> 0 Then
                    ReDim Preserve W(jloop)
                    ReDim Preserve G(jloop)
                    ReDim Preserve L(jloop)
                    ReDim Preserve R(jloop)
                    W(jloop) = garray(iloop)(0)
                    G(jloop) = garray(iloop)(1)
                    L(jloop) = garray(iloop)(2)
                    R(jloop) = garray(iloop)(3)
                    jloop = jloop + 1
                End If
            Next
            'Get ORing Sizes
            NoOfColumns = UBound(Split(DetailsTab(2), vbLf))
            If NoOfColumns >= 0 Then
                For iloop = 0 To NoOfColumns - 1
                    If DetailsTab(2) <> "" Then
                        ReDim Preserve tempv(iloop)
                        ' Rows are split on LF, as for the count above, and a trailing CR is
                        ' removed.
                        tempv(iloop) = Split(Split(DetailsTab(2), vbLf)(iloop).TrimEnd(ControlChars.Cr), vbTab)
                    End If
                Next
            End If
            jloop = 0
            ' From here a runtime error moves on to the next statement instead of leaving the
            ' function, and Err is cleared below before True is returned.
            On Error Resume Next
            ' The O-ring table starts at part 1, so only the remainder of the separator line is
            ' skipped; columns are dash number, inner diameter, outer diameter and width.
            For iloop = 1 To UBound(tempv)
                If Common_Data.evaluateCircleDia(tempv(iloop)(0)) <> 0 Then
                    ReDim Preserve DashList(jloop)
                    ReDim Preserve ORingIDList(jloop)
                    ReDim Preserve ORingODList(jloop)
                    ReDim Preserve oRingWidthList(jloop)
                    DashList(jloop) = Trim(tempv(iloop)(0))
                    ORingIDList(jloop) = Trim(tempv(iloop)(1))
                    ORingODList(jloop) = Trim(tempv(iloop)(2))
                    ' Only the text before the first "|" in the width column is kept, so for
                    ' example "0.070|x" gives "0.070".
                    oRingWidthList(jloop) = Split(tempv(iloop)(3), "|")(0)
                    jloop = jloop + 1
                End If
            Next
        End If
        If Err.Number <> 0 Then Err.Clear()
        Return True
    End Function

    ''' <summary>
    ''' Removes at most one trailing backslash, so "C:\Lib\" gives "C:\Lib" and "C:\" gives "C:";
    ''' empty text is returned unchanged.
    ''' </summary>
    Function UnqualifyPath(ByRef spath As String) As String
        If Len(spath) > 0 AndAlso Strings.Right(spath, 1) = "\" Then
            UnqualifyPath = Strings.Left(spath, Len(spath) - 1)
        Else
            UnqualifyPath = spath
        End If
    End Function

    Private Sub txtLibraryPath_TextChanged(sender As Object, e As EventArgs) Handles txtLibraryPath.TextChanged
        If FilePathHasInvalidChars(txtLibraryPath.Text) Then
            txtLibraryPath.ForeColor = Color.Red
        Else
            txtLibraryPath.ForeColor = Color.Black
        End If
        ' Any edit, including one made by browse or load code, clears the upgraded state, so the
        ' path shown must be checked or upgraded again before closing returns OK.
        DatabaseUpgraded = False
    End Sub
    Private Function FilePathHasInvalidChars(ByRef oText As String) As Boolean
        Try
            ' And does not short-circuit, so for Nothing the IndexOfAny call throws and the catch
            ' returns False; empty text also returns False.
            Return (Not String.IsNullOrEmpty(oText) And oText.IndexOfAny(System.IO.Path.GetInvalidPathChars) >= 0)
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Cancelling the folder dialog puts back the text that was in the box before.
    ''' </summary>
    Private Sub cmdBackupBrowse_Click(sender As Object, e As EventArgs) Handles cmdBackupBrowse.Click
        Dim libPath As String = Trim(TxtBackupPath.Text)
        If FolderBrowserDialog.ShowDialog() = DialogResult.OK Then
            TxtBackupPath.Text = UnqualifyPath(FolderBrowserDialog.SelectedPath)
            ' The comparison ignores case and only warns; the chosen backup folder is kept even
            ' when it equals the library path.
            If TxtBackupPath.Text.ToUpper.Equals(Trim(txtLibraryPath.Text).ToUpper) Then
                MsgBox("Backup folder should differ from library path.", , DIALOGBOXCAPTION)
            End If
        Else
            TxtBackupPath.Text = libPath
        End If
    End Sub

    ''' <summary>
    ''' Only colours the text red when it has invalid characters; the real check before migrating is
    ''' in cmdUpgrade_Click.
    ''' </summary>
    Private Sub TxtBackupPath_TextChanged(sender As Object, e As EventArgs) Handles TxtBackupPath.TextChanged
        If FilePathHasInvalidChars(TxtBackupPath.Text) Then
            TxtBackupPath.ForeColor = Color.Red
        Else
            TxtBackupPath.ForeColor = Color.Black
        End If
    End Sub

End Class

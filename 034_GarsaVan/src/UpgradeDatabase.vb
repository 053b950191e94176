Imports System.IO

''' <summary>
''' Backs up a library folder, migrates its INCH and then its MM database through CavityAddOns, and
''' fills the O-ring groove table for both units from two tab-separated text files in the library.
''' The DatabaseUpgraded field is the shared state: browsing and loading set it from the INCH
''' database check, editing the library path clears it, migration sets it once both units succeed,
''' and FormClosing turns it into the dialog result. Each CavityAddOns instance serves one unit and
''' is closed with CloseConn before the next one is opened. Groove data flows from
''' PopulateORingSizesFromFile through PopulateApplicableOrings for each unit to
''' ReadORingSizesFromFile, which fills parallel arrays that are then matched by O-ring width.
''' </summary>
Public Class UpgradeDatabase
    ''' <summary>
    ''' True once the INCH database reports it is upgraded, or once a migration run upgrades both
    ''' units; FormClosing reads it to choose OK or No.
    ''' </summary>
    Public DatabaseUpgraded As Boolean = False
    ''' <summary>
    ''' A caller may set this before the form is shown; Load fills the text boxes only when it is
    ''' not empty.
    ''' </summary>
    Public libraryPath As String
    Dim DIALOGBOXCAPTION As String = "Migrate MDTools Library"
    Private Sub cmdBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdBrowse.Click
        If FolderBrowserDialog.ShowDialog = Windows.Forms.DialogResult.OK Then
            ' Assigning the text fires txtLibraryPath_TextChanged, which clears DatabaseUpgraded
            ' before the check below sets it again.
            txtLibraryPath.Text = UnqualifyPath(FolderBrowserDialog.SelectedPath)

            libraryPath = Trim(txtLibraryPath.Text)
            ' The default backup folder is the library path plus the current day-month-year and
            ' hour-minute, so two runs in the same minute get the same name.
            TxtBackupPath.Text = libraryPath & "\BackUp_" & System.DateTime.Now.ToString("ddMMyyyy") & "_" & System.DateTime.Now.ToString("HHmm")

            Dim oVCavity As CavityAddOns = Nothing
            ' Any failure to open or query the INCH database is swallowed, so DatabaseUpgraded
            ' keeps the False value that the text change gave it.
            Try
                oVCavity = New CavityAddOns(libraryPath, "INCH")

                ' Only the INCH database is checked here; the MM state is examined during
                ' migration.
                If oVCavity.IsDatabaseUpgraded() = True Then
                    MsgBox("Selected MDTools Library already migrated.", , DIALOGBOXCAPTION)
                    DatabaseUpgraded = True
                    Exit Sub
                Else
                    DatabaseUpgraded = False
                End If
            Catch ex As Exception

            Finally
                If Not oVCavity Is Nothing Then
                    oVCavity.CloseConn()
                End If
                oVCavity = Nothing
            End Try

        End If

    End Sub
    ''' <summary>
    ''' Runs for the Exit button and the window's close box alike, so the dialog result depends only
    ''' on DatabaseUpgraded.
    ''' </summary>
    Private Sub UpgradeDatabase_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If DatabaseUpgraded = False Then
            Me.DialogResult = Windows.Forms.DialogResult.No
        Else
            Me.DialogResult = Windows.Forms.DialogResult.OK
        End If
    End Sub
    Private Sub UpgradeDatabase_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim oVCavity As CavityAddOns
        If libraryPath <> "" Then

            ' Drops a trailing backslash so the "\BackUp_" suffix never produces a double
            ' separator.
            libraryPath = UnqualifyPath(libraryPath)
            txtLibraryPath.Text = libraryPath
            TxtBackupPath.Text = libraryPath & "\BackUp_" & System.DateTime.Now.ToString("ddMMyyyy") & "_" & System.DateTime.Now.ToString("HHmm")


            'Check if the INCH database is upgraded to v7.4.5
            Try
                ' Errors from this check are ignored, leaving the form usable with
                ' DatabaseUpgraded False.
                oVCavity = New CavityAddOns(libraryPath, "INCH")

                If oVCavity.IsDatabaseUpgraded() = True Then

                    DatabaseUpgraded = True
                End If

            Catch ex As Exception
            Finally
                ' Runs whether the check succeeded or threw, so the INCH connection is closed
                ' before the user acts.
                If Not oVCavity Is Nothing Then
                    oVCavity.CloseConn()
                End If
                oVCavity = Nothing
            End Try

        End If
    End Sub
    ''' <summary>
    ''' Copies the top-level files of the library, not subfolders, into the backup folder and
    ''' returns False after showing a message when the folder has no files or creation fails.
    ''' </summary>
    Private Function BackupFiles(ByVal choosenlibraryPath As String) As Boolean
        Dim i As Short
        Dim str As String() = IO.Directory.GetFiles(choosenlibraryPath)
        ' A folder with no files counts as an invalid library, and nothing is created.
        If (str.Length = 0) Then
            MsgBox("Please select a valid MDTools Library path.", , DIALOGBOXCAPTION)
            Return False
        End If
        Dim BackUpPath As String = Trim(TxtBackupPath.Text)
        Try
            i = 0
            Dim blnCreated As Boolean = False
            ' Up to 60 attempts: each existing folder or failed CreateDirectory appends the counter,
            ' so a base X that fails twice becomes X_1 and then X_1_2; setting i to 60 ends the loop
            ' after the first success.
            While i < 60
                Try
                    i = i + 1
                    If Not My.Computer.FileSystem.DirectoryExists(BackUpPath) Then
                        My.Computer.FileSystem.CreateDirectory(BackUpPath)
                        blnCreated = True
                        i = 60
                    Else
                        BackUpPath = BackUpPath & "_" & i.ToString()
                    End If
                Catch ex As Exception
                    BackUpPath = BackUpPath & "_" & i.ToString()
                End Try
            End While

            If blnCreated = True Then
                BackUpPath = BackUpPath & "\"
                For i = 0 To str.Length - 1
                    ' The backup folder is new, so Overwrite True replaces no earlier backup.
                    My.Computer.FileSystem.CopyFile(str(i), BackUpPath & My.Computer.FileSystem.GetName(str(i)), True)
                Next
            End If

            If blnCreated = False Then
                MsgBox("Error in creating backup. Could not migrate MDTools Library.", , DIALOGBOXCAPTION)
                Return False
            End If
        Catch ex As Exception
            MsgBox("Error in creating backup. Could not migrate MDTools Library.", , DIALOGBOXCAPTION)
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Normalises both paths, rejects invalid characters, backs up the library, then migrates INCH
    ''' and MM and fills the groove table.
    ''' </summary>
    Private Sub cmdUpgrade_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdUpgrade.Click
        Dim DatabaseUpgradedInch As Boolean = False
        Dim DatabaseUpgradedMM As Boolean = False
        Dim oVCavity As CavityAddOns
        libraryPath = UnqualifyPath(txtLibraryPath.Text)
        txtLibraryPath.Text = libraryPath
        TxtBackupPath.Text = UnqualifyPath(TxtBackupPath.Text)

        'Check for Invalid characters in path
        If FilePathHasInvalidChars(txtLibraryPath.Text) Then
            MsgBox("Please select a valid library path. ", , DIALOGBOXCAPTION)
            Exit Sub
        End If

        If FilePathHasInvalidChars(TxtBackupPath.Text) Then
            MsgBox("Invalid characters in backup path. ", , DIALOGBOXCAPTION)
            Exit Sub
        End If

        ' The backup runs before any database is opened, and a failed backup aborts the whole
        ' migration.
        If BackupFiles(libraryPath) = False Then
            Exit Sub
        End If

        'Upgrade database to v7.4.5 for both INCH and MM.
        DatabaseUpgraded = False
        If DatabaseUpgraded = False Then
            Dim DatabaseUpgradedInchOK As Boolean = False
            Dim DatabaseUpgradedMMOK As Boolean = False

            Dim strResultMsgInch As String = ""
            Dim strResultMsgMM As String = ""
            Dim strFinalMsg As String

            Try
                oVCavity = New CavityAddOns(libraryPath, "INCH")

                ' INCH needs migrating: migrate it, close it, then open MM and migrate MM only if
                ' it is not already upgraded; an already upgraded MM leaves strResultMsgMM empty.
                If oVCavity.IsDatabaseUpgraded() = False Then
                    If oVCavity.UpgradeDatabaseTo745 Then
                        DatabaseUpgradedInchOK = True
                        strResultMsgInch = "Inch library migrated. "
                    Else
                        strResultMsgInch = "Inch library could not be migrated."
                    End If

                    ' Closing INCH before creating the MM instance keeps only one connection open
                    ' at a time.
                    If Not oVCavity Is Nothing Then
                        oVCavity.CloseConn()
                    End If
                    oVCavity = Nothing
                    oVCavity = New CavityAddOns(libraryPath, "MM")

                    If oVCavity.IsDatabaseUpgraded() = True Then
                        DatabaseUpgradedMMOK = True
                    Else
                        If oVCavity.UpgradeDatabaseTo745 = True Then
                            DatabaseUpgradedMMOK = True
                            strResultMsgMM = "MM library migrated. "
                        Else
                            strResultMsgMM = "MM library could not be migrated."
                        End If
                    End If
                Else
                    ' INCH is already upgraded, so only MM may still need work.
                    DatabaseUpgradedInchOK = True

                    If Not oVCavity Is Nothing Then
                        oVCavity.CloseConn()
                    End If
                    oVCavity = Nothing

                    oVCavity = New CavityAddOns(libraryPath, "MM")
                    If oVCavity.IsDatabaseUpgraded() = False Then
                        ' This branch makes a second backup before touching MM; a failure exits,
                        ' and the Finally block still closes the MM connection.
                        If Not BackupFiles(libraryPath) Then
                            Exit Sub
                        End If

                        strResultMsgInch = "Inch library migrated. "
                        If oVCavity.UpgradeDatabaseTo745 = True Then
                            DatabaseUpgradedMMOK = True
                            strResultMsgMM = "MM library migrated."
                        Else
                            strResultMsgMM = "MM library could not be migrated."
                        End If
                    Else
                        DatabaseUpgradedMMOK = True
                        strResultMsgInch = "Selected MDTools library already migrated."
                        strResultMsgMM = ""
                    End If
                End If

                'Both INCH and MM databases upgraded to v7.4.5.
                If DatabaseUpgradedMMOK And DatabaseUpgradedInchOK Then
                    ' Set only when both units are upgraded, so a half-finished migration still
                    ' closes the form with No.
                    DatabaseUpgraded = True
                End If

                'At least one database upgraded: populate O-ring grooves.
                If (DatabaseUpgradedMMOK = True Or DatabaseUpgradedInchOK = True) Then
                    ' PopulateORingSizesFromFile returns True only when both units load, so the
                    ' text files are deleted only after both INCH and MM grooves are inserted.
                    If PopulateORingSizesFromFile() = True Then
                        ' Delete .txt files
                        File.Delete(libraryPath & "\ORingDataInch.txt")
                        File.Delete(libraryPath & "\ORingDataMM.txt")
                    End If
                End If

                strFinalMsg = strResultMsgInch & " " & strResultMsgMM

                MsgBox(strFinalMsg, MsgBoxStyle.Information, DIALOGBOXCAPTION)
            Catch exDir As FileNotFoundException
                ' The error messages include whatever result text was gathered before the failure,
                ' showing which unit had already migrated.
                MsgBox("Error in migrating library." & vbNewLine & strResultMsgInch & vbNewLine & strResultMsgMM & exDir.Message, MsgBoxStyle.Critical, DIALOGBOXCAPTION)
            Catch ex As Exception
                MsgBox("Error in migrating library." & vbNewLine & strResultMsgInch & vbNewLine & strResultMsgMM & vbNewLine & ex.Message, MsgBoxStyle.Critical, DIALOGBOXCAPTION)
            Finally
                ' Closes whichever instance is current, the MM one if the code got that far.
                If Not oVCavity Is Nothing Then
                    oVCavity.CloseConn()
                End If
                oVCavity = Nothing
            End Try

        Else
            ' Not reached, since the flag is cleared above and both databases are checked in the
            ' first branch.
            DatabaseUpgraded = True
            MsgBox("Selected MDTools library already migrated.", , DIALOGBOXCAPTION)
        End If
    End Sub
    Private Sub cmdExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdExit.Click

        Me.Close()

    End Sub

    Private Sub cmdMigrateORing_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        ' When DatabaseUpgraded is True, makes a backup and fills the grooves; otherwise it checks
        ' the INCH database first and fills the grooves only if that database is upgraded.
        libraryPath = UnqualifyPath(Trim(txtLibraryPath.Text))

        If DatabaseUpgraded = True Then
            'Backup files before migration
            BackupFiles(libraryPath)

            PopulateORingSizesFromFile()
        Else

            Dim oVCavity As CavityAddOns
            Try
                oVCavity = New CavityAddOns(libraryPath, "INCH")

                If oVCavity.IsDatabaseUpgraded() = True Then
                    DatabaseUpgraded = True
                    PopulateORingSizesFromFile()
                    Exit Sub
                Else
                    MsgBox("Please first migrate the selected library.", , DIALOGBOXCAPTION)
                End If

            Catch exDir As FileNotFoundException
                MsgBox("Error in migrating O-ring Groove library." & vbNewLine & exDir.Message, MsgBoxStyle.Critical, DIALOGBOXCAPTION)
            Catch ex As Exception
                MsgBox("Error in migrating O-ring Groove library." & vbNewLine & ex.Message, , DIALOGBOXCAPTION)
            End Try

        End If
    End Sub

    'Populates ORingGrooves table for both INCH and MM, from txt file.
    Function PopulateORingSizesFromFile() As Boolean
        ' Runs INCH and then MM independently, so an MM attempt still happens after an INCH
        ' failure; orgOLnUnit gathers the failing units, giving "INCH and MM" when both fail.
        Dim blnResult As Boolean = True
        Dim strIsOK As Boolean
        Dim oLnUnit As String
        Dim orgOLnUnit As String

        oLnUnit = "INCH"
        orgOLnUnit = ""
        Try
            'Get all the O Ring
            strIsOK = PopulateApplicableOrings(oLnUnit)
            If strIsOK = False Then
                blnResult = False
                orgOLnUnit = oLnUnit
            End If
        Catch ex As Exception
            blnResult = False
            orgOLnUnit = oLnUnit
        End Try

        oLnUnit = "MM"
        Try
            'Get all the O Ring
            strIsOK = PopulateApplicableOrings(oLnUnit)
            If strIsOK = False Then
                blnResult = False
                If orgOLnUnit <> "" Then orgOLnUnit = orgOLnUnit & " and "
                orgOLnUnit = orgOLnUnit & oLnUnit
            End If
        Catch ex As Exception
            blnResult = False
            If orgOLnUnit <> "" Then orgOLnUnit = orgOLnUnit & " and "
            orgOLnUnit = orgOLnUnit & oLnUnit
        End Try

        If blnResult = False Then
            MsgBox("Error in migrating O-ring Groove library for " & orgOLnUnit, , DIALOGBOXCAPTION)
            Return False
        End If
        Return blnResult
    End Function
    'Function to read data from txt file and populate ORingGrooves table for the given unit.
    Function PopulateApplicableOrings(ByVal oLnUnit As String) As Boolean
        ' One-element arrays that ReadORingSizesFromFile resizes through its ByRef parameters.
        Dim DashList(0) As String, ORingIDList(0) As String, ORingODList(0) As String, oRingWidthList(0) As String
        Dim W(0) As String
        Dim G(0) As String
        Dim L(0) As String
        Dim R(0) As String
        Dim co As New OringGrooveProperty
        ' A missing text file returns False before any database connection is opened.
        If ReadORingSizesFromFile(oLnUnit, DashList, ORingIDList, ORingODList, oRingWidthList, W, G, L, R) = False Then
            Return False
        End If

        Dim oVCavity As CavityAddOns
        Try
            ' The path comes from the text box rather than the libraryPath field, so both must
            ' agree.
            oVCavity = New CavityAddOns(UnqualifyPath(Trim(txtLibraryPath.Text)), oLnUnit)
            Dim i, j As Short
            ' When evaluateCircleDia of the first groove width is 0, no rows are inserted, yet the
            ' function still returns True.
            If Not evaluateCircleDia(W(0)) = 0 Then
                ' Every groove row is paired with every O-ring whose width text is equal as a
                ' string; e.g. one groove width "1.78" and two O-rings of width "1.78" insert four
                ' rows.
                For i = 0 To UBound(W)
                    For j = 0 To UBound(ORingIDList)
                        If W(i) = oRingWidthList(j) Then
                            co.DashNumber = DashList(j)
                            co.OringWidth = oRingWidthList(j)
                            co.OringOuterDia = ORingODList(j)
                            co.OringInnerDia = ORingIDList(j)
                            co.GrooveWidth = G(i)
                            co.GrooveLength = L(i)
                            co.GrooveRadius = R(i)
                            co.GrooveOuterDia = ORingODList(j)
                            co.IsCounterBore = False
                            oVCavity.InsertOringGrooves(co)
                            ' The same object is inserted a second time as a counterbore row, with
                            ' GrooveWidth blanked and all other fields unchanged.
                            co.IsCounterBore = True
                            co.GrooveWidth = "" ' set GrooveWidth to "" for countebore
                            oVCavity.InsertOringGrooves(co)
                        End If
                    Next
                Next
            End If
            Return True

        Catch ex As Exception
            Return False
        Finally
            If Not oVCavity Is Nothing Then
                oVCavity.CloseConn()
            End If
            oVCavity = Nothing
        End Try

    End Function
    'Returns True/False reading from external file
    Function ReadORingSizesFromFile(ByVal oLnUnit As String, ByRef DashList() As String, ByRef ORingIDList() As String, _
     ByRef ORingODList() As String, ByRef oRingWidthList() As String, ByRef W() As String, ByRef G() As String, _
     ByRef L() As String, ByRef R() As String) As Boolean
        ' The file is split on "*****": section 1 holds groove rows (width, groove width, length,
        ' radius) and section 2 holds O-ring rows (dash, ID, OD, width), with tab-separated
        ' columns.
        Dim intCounter, x, y As Short

        Dim oLib As String
        oLib = UnqualifyPath(Trim(txtLibraryPath.Text))
        Dim path As String

        ' Any unit other than "INCH" reads the MM file.
        If oLnUnit = "INCH" Then
            path = oLib & "\ORingDataInch.txt"
        Else
            path = oLib & "\ORingDataMM.txt"
        End If

        If Not IO.File.Exists(path) Then
            ReadORingSizesFromFile = False
            Exit Function
        End If

        Dim line As String

        Dim a(0) As Object, ORingData(0) As Object
        line = IO.File.ReadAllText(path)
        ReDim a(0)
        ReDim ORingData(0)

        'TO READ EACH LINE                                                       
        Dim StrArr
        StrArr = Split(line, "*****") ''* Array of Records
        x = UBound(Split(line, "*****"))

        ' With no "*****" in the file, x is 0, the arrays stay untouched and True is returned.
        If x > 0 Then
            x = UBound(Split(StrArr(1), vbLf))
            If x >= 0 Then
                For intCounter = 0 To x - 1
                    If Not StrArr(1) = "" Then
                        ReDim Preserve a(intCounter)
                        a(intCounter) = Split(Split(StrArr(1), vbLf)(intCounter).TrimEnd(ControlChars.Cr), vbTab)
                    End If
                Next
            End If

            ' Groove data starts at index 2, so the first two lines of section 1 are never read as
            ' data; rows whose first column evaluates to 0 are skipped.
            intCounter = 0
            For y = 2 To UBound(a)
                'each line
                If Not evaluateCircleDia(a(y)(0)) = 0 Then
                    ReDim Preserve W(intCounter)
                    ReDim Preserve G(intCounter)
                    ReDim Preserve L(intCounter)
                    ReDim Preserve R(intCounter)

                    W(intCounter) = a(y)(0)
                    G(intCounter) = a(y)(1)
                    L(intCounter) = a(y)(2)
                    R(intCounter) = a(y)(3)

                    intCounter = intCounter + 1
                End If
            Next

            x = UBound(Split(StrArr(2), vbLf))
            If x >= 0 Then
                For intCounter = 0 To x - 1
                    If Not StrArr(2) = "" Then
                        ReDim Preserve ORingData(intCounter)
                        ORingData(intCounter) = Split(Split(StrArr(2), vbLf)(intCounter).TrimEnd(ControlChars.Cr), vbTab)
                    End If
                Next
            End If

            intCounter = 0
            ' From here on, a failing statement, such as one on a row with fewer than four
            ' columns, is skipped and execution continues with the next statement.
            On Error Resume Next
            For y = 1 To UBound(ORingData)
                'each line
                If Not evaluateCircleDia(ORingData(y)(0)) = 0 Then

                    ReDim Preserve DashList(intCounter)
                    ReDim Preserve ORingIDList(intCounter)
                    ReDim Preserve ORingODList(intCounter)
                    ReDim Preserve oRingWidthList(intCounter)

                    DashList(intCounter) = Trim(ORingData(y)(0))
                    ORingIDList(intCounter) = Trim(ORingData(y)(1))
                    ORingODList(intCounter) = Trim(ORingData(y)(2))
                    ' Only the text before the first "|" is kept, so "1.78|2" stores "1.78".
                    oRingWidthList(intCounter) = Split(ORingData(y)(3), "|")(0)

                    intCounter = intCounter + 1
                End If
            Next
        End If
        ' Any error left by Resume Next is cleared, and the function returns True whatever
        ' happened while parsing.
        If Err.Number <> 0 Then
            Err.Clear()
        End If
        Return True
    End Function
    ''' <summary>
    ''' Removes exactly one trailing backslash: "C:\Lib\" gives "C:\Lib" and "C:\" gives "C:"; an
    ''' empty string is returned unchanged.
    ''' </summary>
    Public Function UnqualifyPath(ByRef spath As String) As String
        If Len(spath) > 0 AndAlso Strings.Right(spath, 1) = "\" Then
            UnqualifyPath = Strings.Left(spath, Len(spath) - 1)
        Else
            UnqualifyPath = spath
        End If
    End Function
    ''' <summary>
    ''' Red text only warns; cmdUpgrade_Click checks the path again before using it.
    ''' </summary>
    Private Sub txtLibraryPath_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtLibraryPath.TextChanged
        If FilePathHasInvalidChars(txtLibraryPath.Text) Then
            Me.txtLibraryPath.ForeColor = Color.Red
        Else
            Me.txtLibraryPath.ForeColor = Color.Black
        End If
        ' Any edit, including an assignment made in code, forces the next migration to check both
        ' databases again.
        DatabaseUpgraded = False
    End Sub

    Private Function FilePathHasInvalidChars(ByRef oText As String) As Boolean
        Try
            ' Uses And rather than AndAlso, so a Nothing value still reaches IndexOfAny; the
            ' resulting exception is caught and reported as False, and an empty string also gives
            ' False.
            Return (Not String.IsNullOrEmpty(oText)) And (oText.IndexOfAny(IO.Path.GetInvalidPathChars) >= 0)
        Catch ex As Exception
            Return False
        End Try
    End Function

    Private Sub cmdBackupBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdBackupBrowse.Click
        ' Saved so that a cancelled dialog restores the previous text.
        Dim str As String = Trim(TxtBackupPath.Text)
        If FolderBrowserDialog.ShowDialog = Windows.Forms.DialogResult.OK Then
            TxtBackupPath.Text = UnqualifyPath(FolderBrowserDialog.SelectedPath)
            ' The case-insensitive match only warns, and the chosen folder is kept.
            If TxtBackupPath.Text.ToUpper().Equals(Trim(txtLibraryPath.Text).ToUpper()) Then
                MsgBox("Backup folder should differ from library path.", , DIALOGBOXCAPTION)
            End If
        Else
            TxtBackupPath.Text = str
        End If
    End Sub
    Private Sub TxtBackupPath_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TxtBackupPath.TextChanged
        ' Only the colour changes here; cmdUpgrade_Click rejects an invalid backup path.
        If FilePathHasInvalidChars(TxtBackupPath.Text) Then
            Me.TxtBackupPath.ForeColor = Color.Red
        Else
            Me.TxtBackupPath.ForeColor = Color.Black
        End If
    End Sub
End Class

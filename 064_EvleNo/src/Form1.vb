' Launcher screen that starts one of three setup programs or opens documentation, all located
' relative to the application's own folder. Install and local-document actions build a path under
' My.Application.Info.DirectoryPath and pass it to the Win32 ShellExecute with the "open" verb, so
' Windows picks the program from the file type. Three of the documentation links first check
' My.Settings.IsUserManualOnline and, if it is set, start a URL from settings through
' Process.Start instead. Hover feedback works by painting the entered item translucent grey and
' resetting its neighbours to Transparent; the form's own MouseEnter resets them all. Importing
' System.Drawing.Color lets Transparent and FromArgb be written unqualified.
Imports System.Drawing.Color

Friend Class Form1
    Dim Dummy As String
    ''' <summary>
    ''' Binds the ANSI entry point ShellExecuteA. Callers pass hwnd 0 so no owner window is given,
    ''' empty parameters and directory, and show command 1 (SW_SHOWNORMAL).
    ''' </summary>
    Private Declare Function ShellExecute Lib "shell32.dll" Alias "ShellExecuteA" (ByVal hwnd As Integer, ByVal lpOperation As String, ByVal lpFile As String, ByVal lpParameters As String, ByVal lpDirectory As String, ByVal nShowCmd As Integer) As Integer
    Private Sub Form1_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
    End Sub

    Private Sub LblExit_Click(sender As Object, e As EventArgs) Handles LblExit.Click
        Close()

    End Sub

    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' Raises the exit label to the top of the z-order so overlapping controls placed later
        ' cannot cover it.
        LblExit.BringToFront()

        Me.BackgroundImage = New Bitmap(My.Resources.MDTools_Installation_Image_985)

        Me.BackgroundImageLayout = ImageLayout.Stretch

    End Sub

    ''' <summary>
    ''' One handler serves both the caption and the text label, so clicking either starts the
    ''' library manager setup.
    ''' </summary>
    Private Sub lblLibraryInstall_Click(sender As Object, e As EventArgs) Handles lblLibraryInstall.Click, lblLibrary.Click
        InstallMLM()
    End Sub

    Private Sub lblLibraryInstall_MouseHover(sender As Object, e As EventArgs)
        ' FromArgb(100, 145, 145, 145) uses alpha 100 of 255, about 39% opaque, so the stretched
        ' background image still shows through the highlight.
        lblLibrary.BackColor = FromArgb(100, 145, 145, 145)
        lblMDToolsInstall.BackColor = FromArgb(100, 145, 145, 145)
        lblLibrary.BackColor = FromArgb(100, 145, 145, 145)

        lblLibrary.BackColor = Transparent
        LinklblVESTDesktopHelp.BackColor = Transparent
        lblDesktopAppInstall.BackColor = Transparent

    End Sub

    ''' <summary>
    ''' The three-argument FromArgb gives alpha 255, so the exit label turns solid light grey on
    ''' enter and goes back to solid dark grey (75, 75, 75) on leave.
    ''' </summary>
    Private Sub LblExit_MouseHover(sender As Object, e As EventArgs) Handles LblExit.MouseEnter
        LblExit.BackColor = FromArgb(145, 145, 145)
    End Sub

    Private Sub LblExit_MouseLeave(sender As Object, e As EventArgs) Handles LblExit.MouseLeave
        LblExit.BackColor = FromArgb(75, 75, 75)
    End Sub


    ''' <summary>
    ''' Me.MouseEnter fires when the pointer reaches the form's own surface, which happens after it
    ''' leaves a child label, so this clears every hover highlight. LblExit is not touched here
    ''' because its own MouseLeave restores it.
    ''' </summary>
    Private Sub ControlsMouseHover_MouseHover(ByVal sender As Object, ByVal e As EventArgs) Handles Me.MouseEnter
        lblLibrary.BackColor = Transparent
        LinklblVESTDesktopHelp.BackColor = Transparent
        lblDesktopAppInstall.BackColor = Transparent

        LblBackMDToolslnstall.BackColor = Transparent
        LblBackDalriRioInstall.BackColor = Transparent
        lblLibraryInstall.BackColor = Transparent
        lblMDToolsInstall.BackColor = Transparent


        LinklblLIbraryUserManual.BackColor = Transparent
        LinklblDocumentation.BackColor = Transparent
        LinklblWhatsNew.BackColor = Transparent
        LinklblReadMe.BackColor = Transparent

    End Sub

    ''' <summary>
    ''' Closes the form the same way the exit label does.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Close()
    End Sub


    ''' <summary>
    ''' Highlights only the library manual link and resets the other ten hoverable labels, so
    ''' exactly one item looks selected.
    ''' </summary>
    Private Sub LinklblLIbraryUserManual_MouseEnter(sender As Object, e As EventArgs) Handles LinklblLIbraryUserManual.MouseEnter
        LblBackMDToolslnstall.BackColor = Transparent
        LblBackDalriRioInstall.BackColor = Transparent
        lblLibraryInstall.BackColor = Transparent
        lblLibrary.BackColor = Transparent
        lblMDToolsInstall.BackColor = Transparent
        lblDesktopAppInstall.BackColor = Transparent

        LinklblReadMe.BackColor = Transparent
        LinklblWhatsNew.BackColor = Transparent
        LinklblDocumentation.BackColor = Transparent

        LinklblLIbraryUserManual.BackColor = FromArgb(100, 145, 145, 145)

        LinklblVESTDesktopHelp.BackColor = Transparent

    End Sub

    ''' <summary>
    ''' Bound to both the back label and the text label of the MDTools pair, so entering either one
    ''' greys both together.
    ''' </summary>
    Private Sub LblBackMDToolslnstall_MouseHover(sender As Object, e As EventArgs) Handles LblBackMDToolslnstall.MouseEnter, lblMDToolsInstall.MouseEnter
        LblBackMDToolslnstall.BackColor = FromArgb(100, 145, 145, 145)
        LblBackDalriRioInstall.BackColor = Transparent
        lblLibraryInstall.BackColor = Transparent
        lblLibrary.BackColor = Transparent
        lblMDToolsInstall.BackColor = FromArgb(100, 145, 145, 145)
        lblDesktopAppInstall.BackColor = Transparent

        LinklblReadMe.BackColor = Transparent
        LinklblWhatsNew.BackColor = Transparent
        LinklblDocumentation.BackColor = Transparent
        LinklblLIbraryUserManual.BackColor = Transparent

        LinklblVESTDesktopHelp.BackColor = Transparent

    End Sub


    ''' <summary>
    ''' These three handlers reset only the four document links. Install-label highlights and the
    ''' desktop-help link keep whatever colour they had until the form's MouseEnter clears them.
    ''' </summary>
    Private Sub LinklblDocumentation_MouseEnter(sender As Object, e As EventArgs) Handles LinklblDocumentation.MouseEnter
        LinklblLIbraryUserManual.BackColor = Transparent
        LinklblDocumentation.BackColor = FromArgb(100, 145, 145, 145)
        LinklblWhatsNew.BackColor = Transparent
        LinklblReadMe.BackColor = Transparent

    End Sub

    Private Sub LinklblWhatsNew_MouseEnter(sender As Object, e As EventArgs) Handles LinklblWhatsNew.MouseEnter
        LinklblLIbraryUserManual.BackColor = Transparent
        LinklblDocumentation.BackColor = Transparent
        LinklblWhatsNew.BackColor = FromArgb(100, 145, 145, 145)
        LinklblReadMe.BackColor = Transparent

    End Sub

    Private Sub LinklblReadMe_MouseEnter(sender As Object, e As EventArgs) Handles LinklblReadMe.MouseEnter
        LinklblLIbraryUserManual.BackColor = Transparent
        LinklblDocumentation.BackColor = Transparent
        LinklblWhatsNew.BackColor = Transparent
        LinklblReadMe.BackColor = FromArgb(100, 145, 145, 145)

    End Sub

    Private Sub InstallDalriRio()
        ' The setup is expected in a subfolder next to the executable. If the file is missing,
        ' ShellExecute returns an error code and the user sees nothing.
        Dim sPathtoVESTDeskApp As String = My.Application.Info.DirectoryPath() + "\VEST-Desktop-App-Update-Manager\Setup.exe"
        Dim Result As Integer
        Result = ShellExecute(0, "open", sPathtoVESTDeskApp, "", "", 1)

    End Sub
    Private Sub LblBackDalriRioInstall_MouseHover(sender As Object, e As EventArgs) Handles LblBackDalriRioInstall.MouseEnter, lblDesktopAppInstall.MouseEnter
        LblBackMDToolslnstall.BackColor = Transparent
        LblBackDalriRioInstall.BackColor = FromArgb(100, 145, 145, 145)
        lblLibraryInstall.BackColor = Transparent
        lblLibrary.BackColor = Transparent
        lblMDToolsInstall.BackColor = Transparent
        lblDesktopAppInstall.BackColor = FromArgb(100, 145, 145, 145)

        LinklblReadMe.BackColor = Transparent
        LinklblWhatsNew.BackColor = Transparent
        LinklblDocumentation.BackColor = Transparent
        LinklblLIbraryUserManual.BackColor = Transparent
        LinklblVESTDesktopHelp.BackColor = Transparent

    End Sub
    Private Sub InstallMLM()

        Dim sPathToMLM As String
        Dim Result As Integer

        ' Both branches build the same path and make the same call, so the culture's decimal
        ' separator does not change which setup is started.
        If System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator = "," Then
            sPathToMLM = My.Application.Info.DirectoryPath() + "\MDTools Library Manager\Setup.exe"
            Result = ShellExecute(0, "open", sPathToMLM, "", "", 1)

        Else ' Culture info for setting decimal seperator is not "," > so it must be "." (The assumtion is that there are only combinations of "," or "." as decimal seperator in Culture infospred.
            sPathToMLM = My.Application.Info.DirectoryPath() + "\MDTools Library Manager\Setup.exe"
            Result = ShellExecute(0, "open", sPathToMLM, "", "", 1)
        End If


    End Sub

    ''' <summary>
    ''' No Handles clause is attached. Clicks on LblBackMDToolslnstall reach InstallMDTools through
    ''' LblMDToolslnstall_Click instead.
    ''' </summary>
    Private Sub LblBackMDToolslnstall_Click(sender As Object, e As EventArgs)

        InstallMDTools()

    End Sub
    Private Sub InstallMDTools()

        ' ShellExecute with "open" runs Setup.exe directly; a missing folder gives no visible
        ' error.
        Dim sPathToMDToolsMSI As String = My.Application.Info.DirectoryPath() + "\MDTools 985 X64\Setup.exe"
        Dim Result As Integer
        Result = ShellExecute(0, "open", sPathToMDToolsMSI, "", "", 1)

    End Sub
    ''' <summary>
    ''' The text label and the back label of each install pair have separate click handlers that end
    ''' in the same install routine.
    ''' </summary>
    Private Sub lblMDToolsInstall_Click(sender As Object, e As EventArgs) Handles lblMDToolsInstall.Click
        InstallMDTools()
    End Sub

    Private Sub lblDesktopAppInstall_Click(sender As Object, e As EventArgs) Handles lblDesktopAppInstall.Click
        InstallDalriRio()
    End Sub

    ''' <summary>
    ''' Highlights the desktop-help link and clears everything else, matching the install-label
    ''' handlers rather than the three document-only ones.
    ''' </summary>
    Private Sub LinklblVESTDesktopHelp_MouseEnter(sender As Object, e As EventArgs) Handles LinklblVESTDesktopHelp.MouseEnter
        LblBackMDToolslnstall.BackColor = Transparent
        LblBackDalriRioInstall.BackColor = Transparent
        lblLibraryInstall.BackColor = Transparent
        lblLibrary.BackColor = Transparent

        lblMDToolsInstall.BackColor = Transparent
        lblDesktopAppInstall.BackColor = Transparent

        LblBackDalriRioInstall.BackColor = Transparent

        LinklblReadMe.BackColor = Transparent
        LinklblWhatsNew.BackColor = Transparent
        LinklblDocumentation.BackColor = Transparent
        LinklblLIbraryUserManual.BackColor = Transparent

        LinklblVESTDesktopHelp.BackColor = FromArgb(100, 145, 145, 145)

    End Sub

    ''' <summary>
    ''' Lets the grey backing area of the desktop-app pair start the same setup as its text label.
    ''' </summary>
    Private Sub LblDalriRioInstall_Click(ByVal sender As Object, ByVal e As EventArgs) Handles LblBackDalriRioInstall.Click
        InstallDalriRio()
    End Sub


    Private Sub LblMDToolslnstall_Click(sender As Object, e As EventArgs) Handles LblBackMDToolslnstall.Click


        InstallMDTools()
    End Sub

    Private Sub lblLibraryInstall_MouseEnter(sender As Object, e As EventArgs) Handles lblLibraryInstall.MouseEnter, lblLibrary.MouseEnter
        LblBackMDToolslnstall.BackColor = Transparent
        LblBackDalriRioInstall.BackColor = Transparent
        lblLibraryInstall.BackColor = FromArgb(100, 145, 145, 145)
        lblLibrary.BackColor = FromArgb(100, 145, 145, 145)
        lblMDToolsInstall.BackColor = Transparent
        lblDesktopAppInstall.BackColor = Transparent

        LinklblReadMe.BackColor = Transparent
        LinklblWhatsNew.BackColor = Transparent
        LinklblDocumentation.BackColor = Transparent
        LinklblLIbraryUserManual.BackColor = Transparent
        LinklblVESTDesktopHelp.BackColor = Transparent

    End Sub

    ''' <summary>
    ''' The ReadMe has no online branch and always opens the local PDF through the default viewer.
    ''' </summary>
    Private Sub LinklblReadMe_MouseClick(sender As Object, e As MouseEventArgs) Handles LinklblReadMe.MouseClick
        Dim sPathToPdfFile As String = My.Application.Info.DirectoryPath() + "\ReadMe.pdf"
        Dim Result As Integer
        Result = ShellExecute(0, "open", sPathToPdfFile, "", "", 1)

    End Sub

    Private Sub LinklblWhatsNew_MouseClick(sender As Object, e As MouseEventArgs) Handles LinklblWhatsNew.MouseClick
        Dim sPathToPdfFile As String

        Dim Result As Integer

        ' When online help is enabled, an empty WhatsNew setting makes the click do nothing. Any
        ' exception from Process.Start is caught and dropped, so a failed launch is also silent.
        If My.Settings.IsUserManualOnline = True Then
            Dim sPathtoOnlineDoco As String = My.Settings.OnlineWhatsNewPath
            If sPathtoOnlineDoco <> "" Then
                Try
                    System.Diagnostics.Process.Start(sPathtoOnlineDoco)
                Catch ex As Exception
                End Try
            End If
        Else
            ' The .pps slideshow opens in whatever application Windows associates with that
            ' extension.
            sPathToPdfFile = My.Application.Info.DirectoryPath() + "\MDTools 985 X64\Help\MDTools 985 WhatsNew.pps"
            Result = ShellExecute(0, "open", sPathToPdfFile, "", "", 1)
        End If

    End Sub


    ''' <summary>
    ''' Same online-or-local choice as WhatsNew, using OnlineUserManualPath or the local MDTools
    ''' user manual PDF.
    ''' </summary>
    Private Sub LinklblDocumentation_MouseClick(sender As Object, e As MouseEventArgs) Handles LinklblDocumentation.MouseClick
        Dim sPathToPdfFile As String
        Dim Result As Integer
        If My.Settings.IsUserManualOnline = True Then
            Dim sPathtoOnlineDoco As String = My.Settings.OnlineUserManualPath
            If sPathtoOnlineDoco <> "" Then
                Try
                    System.Diagnostics.Process.Start(sPathtoOnlineDoco)
                Catch ex As Exception
                End Try
            End If
        Else
            sPathToPdfFile = My.Application.Info.DirectoryPath() + "\MDTools 985 X64\Help\MDTools 985 User Manual.pdf"

            Result = ShellExecute(0, "open", sPathToPdfFile, "", "", 1)
        End If


    End Sub


    ''' <summary>
    ''' Follows the same pattern for the library manager, using OnlineLibraryManagerUserManualPath
    ''' or the PDF under the library manager's Help folder.
    ''' </summary>
    Private Sub LinklblLIbraryUserManual_MouseClick(sender As Object, e As MouseEventArgs) Handles LinklblLIbraryUserManual.MouseClick
        Dim sPathToPdfFile As String
        Dim Result As Integer
        If My.Settings.IsUserManualOnline = True Then
            Dim sPathtoOnlineDoco As String = My.Settings.OnlineLibraryManagerUserManualPath
            If sPathtoOnlineDoco <> "" Then
                Try
                    System.Diagnostics.Process.Start(sPathtoOnlineDoco)
                Catch ex As Exception
                End Try
            End If
        Else
            sPathToPdfFile = My.Application.Info.DirectoryPath() + "\MDTools Library Manager\Help\MDTools Library Manager 2020 User Manual.pdf"
            Result = ShellExecute(0, "open", sPathToPdfFile, "", "", 1)
        End If

    End Sub
    ''' <summary>
    ''' This help has no local copy. It opens only when OnlineDalriRioHelp is set.
    ''' </summary>
    Private Sub LinklblVESTDesktopHelp_MouseClick(sender As Object, e As MouseEventArgs) Handles LinklblVESTDesktopHelp.MouseClick
        Dim sPathtoOnlineDoco As String = My.Settings.OnlineDalriRioHelp
        If sPathtoOnlineDoco <> "" Then
            ' A failed Process.Start is swallowed here too, so the click gives no feedback.
            Try
                System.Diagnostics.Process.Start(sPathtoOnlineDoco)
            Catch ex As Exception
            End Try
        End If

    End Sub
End Class

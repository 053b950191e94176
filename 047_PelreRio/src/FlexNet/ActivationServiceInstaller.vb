Imports System.Runtime.InteropServices

Namespace FlexNet
''' <summary>
''' Wraps the native installer library's uninstall call and turns its status code into either an
''' exception or an event-log entry.
''' </summary>
Class ActivationServiceInstaller

    ''' <summary>
    ''' UnInstall compares the native uninstall result against this value, and any other returned
    ''' byte counts as failure.
    ''' </summary>
    Private Const Success As UInteger = 1
    Private Const Failure As UInteger = 2


    Friend Shared Sub Install()
    End Sub


    ''' <summary>
    ''' Removes the activation service for the publisher and product names from CommonLibrary,
    ''' throws InstallError on failure and logs any extra status code on success.
    ''' </summary>
    Friend Shared Sub UnInstall()
        Dim isUpgraded As Boolean
        Dim installationCode As InstallationCodes

        Dim pub As String = CommonLibrary.CompanyName()
        Dim prod As String = CommonLibrary.ProductName()
        ' The Byte result widens for the comparison, so only a return of exactly 1 counts as
        ' success.
        isUpgraded = fnpActSvcUninstallWin(pub, prod) = Success
        ' The last-error query runs right after the uninstall call so that it reports that call's
        ' status.
        installationCode = fnpActSvcGetLastErrorWin()
        ' For example, a return of 0 with code 1007 throws InstallError with the accessDenied
        ' description, while a return of 1 with code 2004 logs "Activation Service UnInstallation:
        ' " plus the uninstalled description.
        If isUpgraded = False Then
            Throw New InstallError(CommonLibrary.GetDescriptionForEnum(installationCode))
        ElseIf installationCode <> InstallationCodes.noExtendedInfo Then
            CommonLibrary.WriteToEventLog("Activation Service UnInstallation: " & CommonLibrary.GetDescriptionForEnum(installationCode))
        End If

    End Sub


    Private Declare Ansi Function fnpActSvcInstallWin Lib "FNP_Act_Installer" (ByVal publisher As String, ByVal product As String) As Byte

    Private Declare Ansi Function fnpActSvcUninstallWin Lib "FNP_Act_Installer" (ByVal publisher As String, ByVal product As String) As Byte

    Private Declare Ansi Function fnpActSvcGetLastErrorWin Lib "FNP_Act_Installer" () As UInteger

    ''' <summary>
    ''' Status codes read back from fnpActSvcGetLastErrorWin, where 0 means there is no extra
    ''' information to report.
    ''' </summary>
    Enum InstallationCodes
        noExtendedInfo = 0
        upgraded = 2001
        noUpgradeRequired = 2002
        installed = 2003
        uninstalled = 2004
        acceptableVersionInstalled = 2006
        licenseUninstalled = 2007
        ''' <summary>
        ''' Windows requires a reboot to complete the installation/upgrade.
        ''' </summary>
        rebootRequired = 1001
        ''' <summary>
        ''' The driver is in use - stop the service before reattempting install/upgrade/uninstall.
        ''' </summary>
        driverInUse = 1002
        ''' <summary>
        ''' Setup of the driver failed.
        ''' </summary>
        cannotCopyDriver = 1003
        ''' <summary>
        ''' Setup of the driver failed.
        ''' </summary>
        cannotDeleteDriver = 1004
        ''' <summary>
        ''' The service cannot be started.
        ''' </summary>
        cannotStart = 1005
        ''' <summary>
        ''' The service cannot be stopped.
        ''' </summary>
        cannotStop = 1006
        ''' <summary>
        ''' A lack of privileges prevented the operation. Re-run with administrator/root privileges or correct the permissions on files and folders
        ''' </summary>
        accessDenied = 1007
        ''' <summary>
        ''' The specified path is not a valid directory.
        ''' </summary>
        invalidPath = 1008
        ''' <summary>
        ''' The service is in the Disabled state; it cannot be started.
        ''' </summary>
        serviceDisabled = 1009
        ''' <summary>
        ''' The service is in an unrecoverable state. A reboot may be required.
        ''' </summary>
        unrecoverableState = 1010
        ''' <summary>
        ''' Exit code 1100 is reserved for returning strings for unsupported operating systems. If the installation is not possible for other reasons, a more specific code from the above range is used.
        ''' </summary>
        unsupportedOS = 1100
    End Enum

End Class
End Namespace

Imports System.Drawing
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.Windows
Imports HyDrawCAD_CommonFunction
Imports TalvaBex
Imports VestLocalization
Imports HyDrawCAD2024_Utility
''' <summary>
''' Builds the subsystem palette once per session and holds the shared handlers that show, hide and
''' refresh it. The palette set and its control live in shared fields, so every call and event
''' reuses the same instances.
''' </summary>
Public Class VESTCommands
    'Object of the PaletteSet window.
    Public Shared ManageSubSystemPaletteSet As HyDrawPaletteSet
    'User control shown in the PaletteSet.
    Public Shared mypalete As ManageSubSystem

    '/// Adds new Palette and initializes command.
    <CommandMethod("JalnoVikManageSubSystems")> _
    Public Sub LoadManageSubSystems()

        ' A new ResManager is made on each call and feeds the update check, the status text and,
        ' on the first build, ManageSubSystem.
        Dim oResManager As ResManager
        oResManager = New ResManager

        ' The palette set is built only on the first run, and later runs only make the existing
        ' one visible again.
        If ManageSubSystemPaletteSet Is Nothing Then
            'ZalviNex Updates
            Dim bUpdate As Boolean = CADUpdates(oResManager)
            ' The migration check runs only when CADUpdates returns True, and a failed check ends
            ' the command before anything is created.
            If bUpdate = True Then
                Dim bMigration As Boolean = CheckForMigratedLibrary(oResManager)
                If bMigration = False Then
                    Return
                End If
            End If

            'Show Command Status 
            Dim oCommand As CCommand
            oCommand = New CCommand
            ' The status message is hidden again on both the failure exit and the normal path
            ' below.
            oCommand.ShowStatusMessage(oResManager.GetString("LoadingJalnoVikLibraryExplorer"))
            'Creating new object of PaletteSet window.
            ManageSubSystemPaletteSet = New HyDrawPaletteSet(oResManager.GetString("ManageSubsystems"), New Guid("463F1CF4-8DD2-48AF-86A2-9EBAE8CEAB52"))

            'Creating new object of Userinterface
            ManageSubSystem.SetResourceManager(oResManager)
            mypalete = New ManageSubSystem()

            ' When the shared isInitialize flag is False after construction, the control is never
            ' added to the palette set and the command exits.
            If ManageSubSystem.isInitialize = False Then
                oCommand.HideStausMessage()
                oCommand = Nothing
                ManageSubSystemPaletteSet = Nothing
                Exit Sub
            End If

            'Adding User Control to PaletteSet.
            ManageSubSystemPaletteSet.Add(oResManager.GetString("JalnoVikLibraryExplorer"), mypalete)

            ' The icon comes from resources and the size from the PalleteSize setting.
            ManageSubSystemPaletteSet.Icon = My.Resources.HyDrawCAD2017
            'Setting the Palette Size
            ManageSubSystemPaletteSet.Size = New Size(My.Settings.PalleteSize)
            'Show the PalleteSet
            ManageSubSystemPaletteSet.Visible = True
            oCommand.HideStausMessage()
            oCommand = Nothing
            'Making the Palette visible
            ManageSubSystemPaletteSet.Visible = True
            ' Docks to the left only when the palette is floating, keeping any side it is already
            ' docked to.
            If ManageSubSystemPaletteSet.Dock = DockSides.None Then
                ManageSubSystemPaletteSet.Dock = DockSides.Left
            End If

        Else
            'Else show the Palette
            ManageSubSystemPaletteSet.Visible = True
            ' DisplayPalette is the flag oDocsManager_BecameCurrent reads when the current
            ' document changes.
            ManageSubSystemPaletteSet.DisplayPalette = True
        End If

        ' Applied after either branch, so both a new and a reused palette get the properties menu,
        ' auto-hide and close buttons.
        ManageSubSystemPaletteSet.Style = PaletteSetStyles.ShowPropertiesMenu Or PaletteSetStyles.ShowAutoHideButton Or PaletteSetStyles.ShowCloseButton
        'Event to close the palleteset after the Autocad session is closed
        RemoveHandler Core.Application.DocumentManager.DocumentDestroyed, AddressOf CloseManageSubSystems
        AddHandler Core.Application.DocumentManager.DocumentDestroyed, AddressOf CloseManageSubSystems

        'Event to be fired when the second Autocad session occurs.
        RemoveHandler Core.Application.DocumentManager.DocumentBecameCurrent, AddressOf oDocsManager_BecameCurrent
        AddHandler Core.Application.DocumentManager.DocumentBecameCurrent, AddressOf oDocsManager_BecameCurrent

    End Sub

    ''' <summary>
    ''' Fills blank library paths from the library manager's utility. It fills the local or
    ''' corporate set first, as IsLocalData chooses, then the general set. Last, it asks the user
    ''' through fSetLibrary when the paths still fail validation.
    ''' </summary>
    Private Shared Function CADUpdates(oResManager As ResManager) As Boolean
        Dim oUtility As New HyDrawCAD2024_Utility.CUtility()
        If oUtility.IsLocalData Then
            If oUtility.LocalDataPath.Trim() = vbNullString Then
                Dim oCUtility As HyDrawLibraryManager_Utility.CUtility = New HyDrawLibraryManager_Utility.CUtility
                Dim strLocalDataPath As String = oCUtility.DataPath
                ' Paths are copied only when the candidate folder exists, so a missing folder
                ' leaves the setting blank for the validation below.
                If System.IO.Directory.Exists(strLocalDataPath) Then
                    oUtility.LocalDataPath = oCUtility.DataPath.Trim
                    oUtility.LocalSymbolLibraryPath = oCUtility.SymbolLibraryPath.Trim
                    oUtility.LocalSubSystemDataPath = oCUtility.SubSystemDataPath.Trim
                End If
            End If
        Else
            If oUtility.CorporateDataPath.Trim() = vbNullString Then
                Dim oCUtility As HyDrawLibraryManager_Utility.CUtility = New HyDrawLibraryManager_Utility.CUtility
                Dim strCorporateDataPath As String = oCUtility.DataPath
                If System.IO.Directory.Exists(strCorporateDataPath) Then
                    oUtility.CorporateDataPath = oCUtility.DataPath.Trim
                    oUtility.CorporateSymbolLibraryPath = oCUtility.SymbolLibraryPath.Trim
                    oUtility.CorporateSubSystemDataPath = oCUtility.SubSystemDataPath.Trim
                End If
            End If
        End If

        ' The general path set is filled the same way whichever branch ran above.
        If oUtility.DataPath.Trim() = vbNullString Then
            Dim oCUtility As HyDrawLibraryManager_Utility.CUtility = New HyDrawLibraryManager_Utility.CUtility
            Dim strDataPath As String = oCUtility.DataPath
            If System.IO.Directory.Exists(strDataPath) Then
                oUtility.DataPath = oCUtility.DataPath.Trim
                oUtility.SymbolLibraryPath = oCUtility.SymbolLibraryPath.Trim
                oUtility.SubSystemDataPath = oCUtility.SubSystemDataPath.Trim
            End If
        End If

        If Not oUtility.IsValidLibraryPaths() Then
            CalvaTec.fSetLibrary.SetResourceManager(oResManager)
            Dim oLibraryForm As New CalvaTec.fSetLibrary
            ' Any result other than OK exits with the function's default value of False.
            If Application.ShowModalDialog(oLibraryForm) <> DialogResult.OK Then
                Exit Function
            End If
        End If

        Return True
    End Function

    ''' <summary>
    ''' Checks for migrating the JalnoVikCOmponentData.mdf file for catalog,Subsystem and FileManagement
    ''' </summary>
    ''' <returns>Returns true if the data is  migrated or the migration is successful. </returns>
    ''' <remarks></remarks>
    Private Shared Function CheckForMigratedLibrary(oResManager As ResManager) As Boolean
        ' Returns False only when UpdatetoCAD2018 fails. The not-migrated message does not stop
        ' the steps that follow.
        Dim oCUtility As New HyDrawCAD2024_Utility.CUtility()
        Dim oCompData As New ComponentData
        If oCompData.isDataAlreadyMigratedFor700() = False Then
            MsgBox(oResManager.GetString("DataBaseIsNotMigratedMigrateYourDataBaseFromJalnovikLibraryManager"),
                   MsgBoxStyle.Critical)
        End If
        'Increase the FrameSize Table Text feild to 100
        oCompData.UpdateTableSize("ComponentFrameSize", "FrameSize", "Text", 100)
        If oCompData.UpdatetoCAD2018(oCUtility.DataPath) = False Then
            oCompData.Dispose()
            oCompData = Nothing
            Return False
        End If

        If oCompData IsNot Nothing Then
            oCompData.Dispose()
            oCompData = Nothing
        End If
        oCUtility = Nothing
        Return True
    End Function

    ''' <summary>
    ''' Event to listen the presence of documentwindow.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Shared Sub oDocsManager_BecameCurrent(ByVal sender As Object, ByVal e As DocumentCollectionEventArgs)
        ' Only AutoCAD runtime exceptions are caught and ignored, so such a failure while changing
        ' visibility does not escape the event.
        Try
            'Event to show the PalleteSet only when there is an active drawing window.
            If e.Document Is Nothing Then
                ' With no current document the palette is hidden whatever DisplayPalette holds,
                ' and it is restored on the next switch to a document.
                ManageSubSystemPaletteSet.Visible = False
            Else
                ' Visibility is taken from DisplayPalette, which the command sets to True when it
                ' re-shows the palette.
                ManageSubSystemPaletteSet.Visible = CBool(ManageSubSystemPaletteSet.DisplayPalette)
            End If

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
        End Try
    End Sub

    ''' <summary>
    ''' Event to close the PalleteSet after the Last drawing window is closed.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Shared Sub CloseManageSubSystems(ByVal sender As Object, ByVal e As DocumentDestroyedEventArgs)

        'Checks for the count of Documents when it's closed and hides the PalleteSet as well. 
        If (Core.Application.DocumentManager.Count = 1) Then
            ' Hidden rather than disposed, so the next command call can show the same shared
            ' palette set again.
            ManageSubSystemPaletteSet.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' It Hides the  ManageSubSystem Palleteset
    ''' </summary>
    Public Shared Sub PalleteHide()
        ' The Nothing check lets callers use this before the palette set has been created.
        If Not ManageSubSystemPaletteSet Is Nothing Then
            If ManageSubSystemPaletteSet.Visible = True Then
                ManageSubSystemPaletteSet.Visible = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Updates the ManageSubSystem palette
    ''' </summary>
    Public Shared Sub UpdateManageSubSystem()
        ' mypalete is set only by the command's first run, so LoadManageSubSystems must have
        ' created it before this is called.
        mypalete.UpdateManageSubsystems()
    End Sub
End Class

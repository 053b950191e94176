Imports HyDrawCAD2024_Utility
Imports HyDrawCAD_CommonFunction
Imports TalvaBex
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.Windows
Imports VestLocalization
Imports CalvaTec
Public Class VESTCommands

    ''' <summary>
    ''' Shared palette set; it stays Nothing until the command first runs, and whether it is set
    ''' decides if LoadManagePorts builds the palette or only shows it again.
    ''' </summary>
    Public Shared managePortsPaletteSet As HyDrawPaletteSet
    ''' <summary>
    ''' Hosted ManagePort control; UpdateManagePorts forwards to it, so it must be created by
    ''' LoadManagePorts first.
    ''' </summary>
    Public Shared mypalete As ManagePort

    <CommandMethod("HyDrawManagePorts")> _
    Public Sub LoadManagePorts()
        Dim oResManager As New ResManager
        ' First run: check the library paths and database, then build the palette set and its
        ' control.
        If managePortsPaletteSet Is Nothing Then
            If CADUpdates(oResManager) = True Then
                If CheckForMigratedLibrary(oResManager) = False Then
                    Exit Sub
                End If
            End If
            Dim oCommand As New HyDrawCAD_CommonFunction.CCommand
            oCommand.ShowStatusMessage(oResManager.GetString("LoadingHyDrawManagePorts"))
            ' The fixed GUID gives the palette set a stable identity, which AutoCAD uses to keep
            ' its layout between sessions.
            managePortsPaletteSet = New HyDrawPaletteSet(oResManager.GetString("ManagePorts"), New Guid("A9C8580A-BCFB-41AE-B78B-DD114B9F33E7"))
            ' The resource manager is passed in before the control is constructed, so the control
            ' has it from the start.
            ManagePort.SetResourceManager(oResManager)
            mypalete = New ManagePort
            ' If the control did not initialize, the status message is cleared before leaving, so
            ' it does not stay on screen.
            If ManagePort.isInitialize = False Then
                oCommand.HideStausMessage()
                oCommand = Nothing
                managePortsPaletteSet = Nothing
                Exit Sub
            End If
            managePortsPaletteSet.Add(oResManager.GetString("ManagePorts"), mypalete)
            managePortsPaletteSet.Icon = My.Resources.HyDrawCAD2017
            ' Restores the size saved by ManagePortPaletteSetSizeChanged.
            managePortsPaletteSet.Size = My.Settings.PalleteSize
            AddHandler managePortsPaletteSet.SizeChanged, AddressOf ManagePortPaletteSetSizeChanged
            managePortsPaletteSet.Visible = True
            oCommand.HideStausMessage()
            oCommand = Nothing
            managePortsPaletteSet.Visible = True
            ' A floating palette is docked to the top; an existing dock side is kept.
            If managePortsPaletteSet.Dock = DockSides.None Then
                managePortsPaletteSet.Dock = DockSides.Top
            End If
        Else
            ' Later runs only show the palette again; DisplayPalette is then read by
            ' oDocsManager_BecameCurrent when the user switches drawings.
            managePortsPaletteSet.Visible = True
            managePortsPaletteSet.DisplayPalette = True
        End If
        ' Sets PICKAUTO on every run, not only the first.
        Autodesk.AutoCAD.ApplicationServices.Core.Application.SetSystemVariable("PICKAUTO", 2)
        managePortsPaletteSet.Style = PaletteSetStyles.ShowCloseButton _
       Or PaletteSetStyles.ShowAutoHideButton Or PaletteSetStyles.ShowPropertiesMenu
        ' Hides the palette when a drawing closes and the document count is one, and restores or
        ' hides it when the current document changes.
        RemoveHandler Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.DocumentDestroyed, AddressOf CloseManageSymboPalette
        RemoveHandler Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.DocumentBecameCurrent, AddressOf oDocsManager_BecameCurrent
        AddHandler Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.DocumentDestroyed, AddressOf CloseManageSymboPalette
        AddHandler Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.DocumentBecameCurrent, AddressOf oDocsManager_BecameCurrent
    End Sub
    ''' <summary>
    ''' Fills empty library paths from the library manager's paths. Local or corporate paths are
    ''' chosen by IsLocalData, then the general paths are filled. Paths are copied only when the
    ''' manager's DataPath directory exists. If the paths are still invalid, the library settings
    ''' dialog opens, and cancelling leaves the function early.
    ''' </summary>
    Private Shared Function CADUpdates(ByVal oResManager As ResManager) As Boolean
        Dim oUtility As New HyDrawCAD2024_Utility.CUtility
        If (oUtility.IsLocalData) Then
            ' Trim makes a path of only spaces count as empty.
            If (oUtility.LocalDataPath.Trim = "") Then
                Dim osysUty As New HyDrawLibraryManager_Utility.CUtility
                If (IO.Directory.Exists(osysUty.DataPath)) Then
                    oUtility.LocalDataPath = osysUty.DataPath.Trim
                    oUtility.LocalSymbolLibraryPath = osysUty.SymbolLibraryPath.Trim
                    oUtility.LocalSubSystemDataPath = osysUty.SubSystemDataPath.Trim
                End If
            End If
        Else
            If (oUtility.CorporateDataPath.Trim = "") Then
                Dim osysUty As New HyDrawLibraryManager_Utility.CUtility
                If (IO.Directory.Exists(osysUty.DataPath)) Then
                    oUtility.CorporateDataPath = osysUty.DataPath.Trim
                    oUtility.CorporateSymbolLibraryPath = osysUty.SymbolLibraryPath.Trim
                    oUtility.CorporateSubSystemDataPath = osysUty.SubSystemDataPath.Trim
                End If
            End If
        End If
        If (oUtility.DataPath.Trim = "") Then
            Dim osysUty As New HyDrawLibraryManager_Utility.CUtility
            If (IO.Directory.Exists(osysUty.DataPath)) Then
                oUtility.DataPath = osysUty.DataPath.Trim
                oUtility.SymbolLibraryPath = osysUty.SymbolLibraryPath.Trim
                oUtility.SubSystemDataPath = osysUty.SubSystemDataPath.Trim
            End If
        End If
        ' A dialog result other than OK takes the Exit Function branch.
        If oUtility.IsValidLibraryPaths = False Then
            CalvaTec.fSetLibrary.SetResourceManager(oResManager)
            Dim oFrm As New CalvaTec.fSetLibrary
            If (Autodesk.AutoCAD.ApplicationServices.Application.ShowModalDialog(oFrm) = Windows.Forms.DialogResult.OK) Then
            Else
                Exit Function
            End If
        End If
        Return True
    End Function
    ''' <summary>
    ''' A database that is not migrated gives only a warning and the run continues. Only a failed
    ''' UpdatetoCAD2018 on the current DataPath returns False, and that stops LoadManagePorts.
    ''' </summary>
    Private Shared Function CheckForMigratedLibrary(ByVal oResManager As ResManager) As Boolean
        Dim oUtility As New HyDrawCAD2024_Utility.CUtility
        Dim oCompData As New TalvaBex.ComponentData
        If (oCompData.isDataAlreadyMigratedFor700() = False) Then
            MsgBox(oResManager.GetString("DataBaseIsNotMigratedMigrateYourDataBaseFromHydrawLibraryManager"), vbCritical)
        End If
        oCompData.UpdateTableSize("ComponentFrameSize", "FrameSize", "Text", 100.0)
        ' On this early return, oCompData is disposed first.
        If (oCompData.UpdatetoCAD2018(oUtility.DataPath) = False) Then
            oCompData.Dispose()
            oCompData = Nothing
            Return False
        End If
        If (oCompData IsNot Nothing) Then
            oCompData.Dispose()
            oCompData = Nothing
        End If
        If (oUtility IsNot Nothing) Then
            oUtility = Nothing
        End If
        Return True
    End Function
    ''' <summary>
    ''' With no current document the palette is hidden; otherwise it follows DisplayPalette, so a
    ''' palette the user closed stays closed. AutoCAD runtime exceptions are swallowed.
    ''' </summary>
    Private Shared Sub oDocsManager_BecameCurrent(ByVal sender As Object, ByVal e As Autodesk.AutoCAD.ApplicationServices.DocumentCollectionEventArgs)
        Try
            If e.Document Is Nothing Then
                managePortsPaletteSet.Visible = False
            Else
                managePortsPaletteSet.Visible = managePortsPaletteSet.DisplayPalette
            End If
        Catch ex As Autodesk.AutoCAD.Runtime.Exception

        End Try
    End Sub
    Private Shared Sub CloseManageSymboPalette(ByVal sender As Object, ByVal e As Autodesk.AutoCAD.ApplicationServices.DocumentDestroyedEventArgs)
        If Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.Count = 1 Then
            managePortsPaletteSet.Visible = False
        End If
    End Sub
    ''' <summary>
    ''' Saves the current size to user settings, so the next first run of LoadManagePorts opens the
    ''' palette at that size.
    ''' </summary>
    Private Shared Sub ManagePortPaletteSetSizeChanged(ByVal sender As Object, ByVal e As Autodesk.AutoCAD.Windows.PaletteSetSizeEventArgs)
        My.Settings.PalleteSize = managePortsPaletteSet.Size
        My.Settings.Save()
    End Sub
    ''' <summary>
    ''' Does nothing if the palette was never created, so it can be called before the command runs.
    ''' </summary>
    Public Shared Sub PalleteHide()
        If managePortsPaletteSet Is Nothing Then
            Exit Sub
        End If
        If managePortsPaletteSet.Visible = True Then
            managePortsPaletteSet.Visible = False
        End If
    End Sub
    ''' <summary>
    ''' mypalete is Nothing until LoadManagePorts has built the palette.
    ''' </summary>
    Public Shared Sub UpdateManagePorts()
        mypalete.UpdateManagePorts()
    End Sub
End Class

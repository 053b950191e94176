Imports System.Drawing
Imports System.IO
Imports accoremgd = Autodesk.AutoCAD.Colors
Imports AcWnd = Autodesk.AutoCAD.Windows
Imports ProductInfo = HyDrawSystem.ProductInformation
Imports ResManager = VestLocalization.ResManager
Imports UTILITY2020 = HyDrawCAD2024_Utility.CUtility
Imports UTILITY = HyDrawLibraryManager_Utility.CUtility
Imports CalvaTec
Imports TalvaBex


''' <summary>
''' Implements the ManageSymbol command, which builds the component palette set once and only
''' reshows it on later runs. On the first run it fills empty library paths, may run the migration
''' check, shows a status message while the ManageSymbol control is built, and docks the set on the
''' left if it is floating. The two shared fields hold the set and its control for the whole
''' session. The document event handlers that the command adds read those fields to hide the set
''' when no document is current. Other code reaches the loaded control through UpdateManageComponent
''' and can hide the set with PalleteHide.
''' </summary>
Public Class VESTCommands


    ''' <summary>
    ''' Shared across the session and Nothing until the command first runs; that Nothing test is
    ''' what separates building the set from reshowing it.
    ''' </summary>
    Public Shared manageSymbolsPaletteSet As HyDrawPaletteSet
    Public Shared mypalete As ManageSymbol

    'Load Palettes
    <Autodesk.AutoCAD.Runtime.CommandMethod("ManageSymbol")>
    Public Sub LoadManageSymbols()

        Dim oResManager As New ResManager

        If manageSymbolsPaletteSet Is Nothing Then
            ' When this check passes and the migration step then fails, the command stops before
            ' any palette is created.
            If CADUpdates(oResManager) = True Then
                If Not CheckForMigratedLibrary(oResManager) Then
                    Exit Sub
                End If
            End If

            Dim oCommon As New HyDrawCAD_CommonFunction.CCommand
            oCommon.ShowStatusMessage(oResManager.GetString("LoadingHyDrawManageSymbols"))

            ' The fixed GUID gives the palette set the same identity on every load.
            manageSymbolsPaletteSet = New HyDrawPaletteSet(oResManager.GetString("ManageComponents"), New Guid("1892B3A4-D5F0-4026-9FA8-70D9354A2EE9"))

            ' The resource manager is set through a shared setter, so it has to be assigned before
            ' the control is constructed.
            ManageSymbol.SetResourceManager(oResManager)
            mypalete = New ManageSymbol()

            If ManageSymbol.isInitialize = False Then
                manageSymbolsPaletteSet = Nothing
                oCommon.HideStausMessage()
                oCommon = Nothing
                Exit Sub
            End If
            manageSymbolsPaletteSet.Add(oResManager.GetString("Components"), mypalete)
            manageSymbolsPaletteSet.Icon = My.Resources.HyDrawCAD2017
            ' The saved setting is cast to Point, and New Size takes X as width and Y as height,
            ' so a stored 300 by 600 value gives a palette 300 wide and 600 high.
            manageSymbolsPaletteSet.Size = New Size(CType(My.Settings.PalleteSize, Point))
            AddHandler manageSymbolsPaletteSet.SizeChanged, AddressOf ManageSymbolPaletteSetSizeChanged
            manageSymbolsPaletteSet.Visible = True

            oCommon.HideStausMessage()
            oCommon = Nothing

            manageSymbolsPaletteSet.Visible = True
            ' Only a floating set is docked left, so a set that is already docked on some side
            ' keeps that side.
            If manageSymbolsPaletteSet.Dock = AcWnd.DockSides.None Then
                manageSymbolsPaletteSet.Dock = AcWnd.DockSides.Left
            End If


        Else
            ' DisplayPalette is set again here because the document-change handler uses it to
            ' decide whether to reshow the set.
            manageSymbolsPaletteSet.Visible = True
            manageSymbolsPaletteSet.DisplayPalette = True
        End If
        ' Runs on every use of the command, whether the set was just built or only reshown.
        Autodesk.AutoCAD.ApplicationServices.Core.Application.SetSystemVariable("PICKAUTO", 2)
        manageSymbolsPaletteSet.Style = AcWnd.PaletteSetStyles.ShowPropertiesMenu Or AcWnd.PaletteSetStyles.ShowAutoHideButton Or AcWnd.PaletteSetStyles.ShowCloseButton
        RemoveHandler Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.DocumentDestroyed, AddressOf CloseManageSymboPalette
        AddHandler Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.DocumentDestroyed, AddressOf CloseManageSymboPalette
        'Document Event handlers
        RemoveHandler Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.DocumentBecameCurrent, AddressOf oDocsManager_BecameCurrent
        AddHandler Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.DocumentBecameCurrent, AddressOf oDocsManager_BecameCurrent
    End Sub

    ''' <summary>
    ''' Chooses the local or corporate path group by IsLocalData, then the general group. An empty
    ''' group is filled from the library manager's paths only if that manager's DataPath folder
    ''' exists, and paths that are already set are never overwritten. If the resulting paths still
    ''' fail validation, the library setup dialog is shown modally.
    ''' </summary>
    Private Shared Function CADUpdates(oResManager As ResManager) As Boolean

        Dim oCUtility As New UTILITY2020
        If oCUtility.IsLocalData = True Then
            If oCUtility.LocalDataPath.Trim = "" Then
                Dim ocommonUtility As New UTILITY
                If Directory.Exists(ocommonUtility.DataPath) Then
                    oCUtility.LocalDataPath = ocommonUtility.DataPath.Trim
                    oCUtility.LocalSymbolLibraryPath = ocommonUtility.SymbolLibraryPath.Trim
                    oCUtility.LocalSubSystemDataPath = ocommonUtility.SubSystemDataPath.Trim
                End If
            End If
        Else
            If oCUtility.CorporateDataPath.Trim = "" Then
                Dim ocommonUtility As New UTILITY
                If Directory.Exists(ocommonUtility.DataPath) Then
                    oCUtility.CorporateDataPath = ocommonUtility.DataPath.Trim
                    oCUtility.CorporateSymbolLibraryPath = ocommonUtility.SymbolLibraryPath.Trim
                    oCUtility.CorporateSubSystemDataPath = ocommonUtility.SubSystemDataPath.Trim
                End If
            End If
        End If

        If oCUtility.DataPath.Trim = "" Then
            Dim ocommonUtility As New UTILITY
            If Directory.Exists(ocommonUtility.DataPath) Then
                oCUtility.DataPath = ocommonUtility.DataPath.Trim
                oCUtility.SymbolLibraryPath = ocommonUtility.SymbolLibraryPath.Trim
                oCUtility.SubSystemDataPath = ocommonUtility.SubSystemDataPath.Trim
            End If
        End If
        If oCUtility.IsValidLibraryPaths() = False Then
            fSetLibrary.SetResourceManager(oResManager)
            Autodesk.AutoCAD.ApplicationServices.Application.ShowModalDialog(New fSetLibrary)
        End If
        Return True
    End Function

    ''' <summary>
    ''' A database that is not migrated only triggers a warning. The table update and
    ''' UpdatetoCAD2018 still run, and the result of UpdatetoCAD2018 on the current DataPath decides
    ''' whether loading continues.
    ''' </summary>
    Private Shared Function CheckForMigratedLibrary(ByVal oResManager As ResManager) As Boolean
        Dim oCUtility As New UTILITY2020
        Dim oComponent As New ComponentData

        If Not oComponent.isDataAlreadyMigratedFor700() Then
            MsgBox(oResManager.GetString("DataBaseIsNotMigratedMigrateYourDataBaseFromHydrawLibraryManager"), MsgBoxStyle.Critical)

        End If
        oComponent.UpdateTableSize("ComponentFrameSize", "FrameSize", "Text", 100)
        If oComponent.UpdatetoCAD2018(oCUtility.DataPath) = False Then
            oComponent.Dispose()
            Return False
        Else
            If oComponent IsNot Nothing Then
                oComponent.Dispose()
                oComponent = Nothing
            End If
            oCUtility = Nothing
            Return True
        End If
    End Function
    Private Shared Sub oDocsManager_BecameCurrent(ByVal sender As Object, ByVal e As Autodesk.AutoCAD.ApplicationServices.DocumentCollectionEventArgs)

        Try
            ' With no current document the set is hidden. Otherwise it is restored to its
            ' DisplayPalette state, so a palette that was hidden with a document open stays
            ' hidden.
            If e.Document Is Nothing Then
                manageSymbolsPaletteSet.Visible = False
            Else
                manageSymbolsPaletteSet.Visible = manageSymbolsPaletteSet.DisplayPalette
            End If
        Catch ex As Autodesk.AutoCAD.Runtime.Exception

        End Try
    End Sub

    Private Shared Sub CloseManageSymboPalette(sender As Object, e As Autodesk.AutoCAD.ApplicationServices.DocumentDestroyedEventArgs)
        ' Hides the set when the document count is one at the time the destroy event arrives.
        If Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.Count = 1 Then
            manageSymbolsPaletteSet.Visible = False
        End If
    End Sub

    Private Shared Sub ManageSymbolPaletteSetSizeChanged(sender As Object, e As AcWnd.PaletteSetSizeEventArgs)
        ' Writes to the same PalleteSize setting that the first load reads, and saves it so the
        ' size survives a restart.
        My.Settings.PalleteSize = manageSymbolsPaletteSet.Size
        My.Settings.Save()
    End Sub

    Public Shared Sub PalleteHide()

        ' Can be called before the command has ever run, because a set that was never built is
        ' skipped.
        If Not manageSymbolsPaletteSet Is Nothing Then
            If manageSymbolsPaletteSet.Visible = True Then
                manageSymbolsPaletteSet.Visible = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Requires the command to have loaded first, since mypalete is assigned only during that first
    ''' load.
    ''' </summary>
    Public Shared Sub UpdateManageComponent()
        mypalete.UpdateManageSymbol()
    End Sub
End Class

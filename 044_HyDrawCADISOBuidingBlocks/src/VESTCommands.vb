Imports System.Runtime.InteropServices

Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Windows
Imports System.Text
Imports System.Linq
Imports System.Drawing
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.DatabaseServices

Imports HyDrawCAD2024_LicenseCheck

Public Class VESTCommands
    ''' <summary>
    ''' Shared so every run of the command reuses one palette set; it stays Nothing until the first
    ''' licensed run creates it.
    ''' </summary>
    Public Shared ISOBuilingBlocksPaletteSet As HyDrawPaletteSet
    Private Shared mypalete As ISOBuilingBlocks

    <CommandMethod("HyDrawISOBuildingBlocks")> _
    Public Shared Sub LoadISOBuildingBlocks()
        Dim _ResManager As New VestLocalization.ResManager
        Dim lCheck As New CLicenseCheck
        Dim sError As String = String.Empty
        ' When the licence check fails, the command returns before any palette is created or
        ' shown.
        If lCheck.CheckLicenseOnCommandRun(sError) = False Then
            lCheck = Nothing
            Exit Sub
        End If
        lCheck = Nothing

        ' Only the first run builds the palette set; later runs just make the existing one visible
        ' again.
        If ISOBuilingBlocksPaletteSet Is Nothing Then
            ISOBuilingBlocksPaletteSet = New HyDrawPaletteSet( _
                _ResManager.GetString("ISOBuildingBlocks"), New Guid("8D3BD1B5-509A-4D33-BA75-DDB183D6B6C2"))

            ' The resource manager is handed to the ISOBuilingBlocks type before the instance is
            ' constructed and added as the palette's single page.
            ISOBuilingBlocks.SetResourceManager(_ResManager)
            mypalete = New ISOBuilingBlocks
            ISOBuilingBlocksPaletteSet.Add(_ResManager.GetString("ISOBuildingBlocks"), mypalete)
            ISOBuilingBlocksPaletteSet.Icon = My.Resources.HyDrawCAD2017
            ISOBuilingBlocksPaletteSet.Size = New Size(My.Settings.PalleteSize)
            ISOBuilingBlocksPaletteSet.Visible = True
            ' Docking to the right happens only when no dock side is set, so an existing dock side
            ' is kept.
            If ISOBuilingBlocksPaletteSet.Dock = DockSides.None Then
                ISOBuilingBlocksPaletteSet.Dock = DockSides.Right
            End If
        Else
            ISOBuilingBlocksPaletteSet.Visible = True
            ISOBuilingBlocksPaletteSet.DisplayPalette = True
        End If
        ISOBuilingBlocksPaletteSet.Style = PaletteSetStyles.ShowCloseButton + PaletteSetStyles.ShowPropertiesMenu + PaletteSetStyles.ShowAutoHideButton
        ' These handlers are attached on every run of the command, whether or not the palette set
        ' was just created.
        RemoveHandler Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.DocumentBecameCurrent, AddressOf oDocsManager_BecameCurrent
        RemoveHandler Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.DocumentDestroyed, AddressOf CloseISOBuilingBlocksPalette
        AddHandler Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.DocumentBecameCurrent, AddressOf oDocsManager_BecameCurrent
        AddHandler Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.DocumentDestroyed, AddressOf CloseISOBuilingBlocksPalette
    End Sub
    Private Shared Sub oDocsManager_BecameCurrent(ByVal sender As Object, ByVal e As DocumentCollectionEventArgs)
        Try
            ' Hides the palette when the event carries no document; AutoCAD runtime exceptions
            ' raised here are caught and ignored.
            If e.Document Is Nothing Then
                ISOBuilingBlocksPaletteSet.Visible = False
            Else
            End If
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
        End Try
    End Sub

    Private Shared Sub CloseISOBuilingBlocksPalette(ByVal sender As Object, ByVal e As DocumentDestroyedEventArgs)
        ' Hides the palette when the document count is exactly one at the time a document is
        ' destroyed.
        If Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.Count = 1 Then
            ISOBuilingBlocksPaletteSet.Visible = False
        End If
    End Sub

    Public Shared Sub HideISOBuildingBlocks()
        ' Guards against being called before the command has ever created the palette set.
        If Not (ISOBuilingBlocksPaletteSet Is Nothing) Then
            If ISOBuilingBlocksPaletteSet.Visible = True Then
                ISOBuilingBlocksPaletteSet.Visible = False
            End If
        End If
    End Sub

End Class

Imports System
Imports System.Collections.Generic
Imports System.Text
Imports System.Windows.Forms
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.EditorInput
Imports VestLocalization
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports HyDrawCAD_CommonFunction
Imports HyDrawCAD2024_Utility
Imports Autodesk.AutoCAD.Windows
Imports HyDrawSystem
Imports ObvaRia
Imports HyDrawCAD_Connections
Imports HyDrawCAD_ObjectsManager
Imports Application = Autodesk.AutoCAD.ApplicationServices.Core.Application
Namespace Global.HyDrawCAD_PropertyManager

''' <summary>
''' Shared entry points that other modules call to show, refresh or hide the single property
''' palette; every member works on the shared fields below.
''' </summary>
Public Class HyDrawPropertyManager

    Public Shared PropManagerPaletteSet As HyDrawPaletteSet
    ''' <summary>
    ''' Set True by LoadPropertyManager after it reads the settings, so that the next document
    ''' activation skips rereading them once and clears the flag.
    ''' </summary>
    Private Shared ObjectIntialized As Boolean = False


    ' Creates Palette set and Pane.
    Private Shared PropertyManagerpalette As PropertyManager = Nothing

    Public Shared Sub Log(ByVal str As String)
    End Sub
    ''' <summary>
    ''' The first run builds the palette set and its pane, and later runs only make the existing
    ''' palette visible again; both paths then record visibility, read the active document's
    ''' settings and attach the document handlers.
    ''' </summary>
    <CommandMethod("PropertyManager")>
    Public Shared Sub LoadPropertyManager()
        Try
            If PropManagerPaletteSet Is Nothing Then
                Dim objResManager As New ResManager()
                Dim objCommand As New CCommand
                objCommand.ShowStatusMessage(objResManager.GetString("LoadingHyDrawPropertyManager"))

                PropManagerPaletteSet = New HyDrawPaletteSet(objResManager.GetString("HyDrawPropertyManager"), "PropertyManager", New Guid("{497D4C2F-7C6F-4280-80BD-958F15574E00}"))

                PropertyManager.SetResourceManager(objResManager)
                PropertyManagerpalette = New PropertyManager

                PropManagerPaletteSet.Add(objResManager.GetString("HyDrawPropertyManager"), PropertyManagerpalette)

                PropertyManagerpalette.ShowPropertyMngr()

                PropManagerPaletteSet.Icon = ObvaRia.My.Resources.HyDrawCAD2017
                objCommand.HideStausMessage()
                objCommand = Nothing
                PropManagerPaletteSet.Visible = True
                ' A Dock value of 0 is DockSides.None, so the palette is docked right only when it
                ' has no docking side yet, and any side it already has is kept.
                If PropManagerPaletteSet.Dock = 0 Then
                    PropManagerPaletteSet.Dock = DockSides.Right
                End If
                PropManagerPaletteSet.Visible = True
            Else
                PropManagerPaletteSet.Visible = True
                ' DisplayPalette is the value oDocsManager_BecameCurrent copies into Visible, so
                ' setting it here keeps the palette shown after a switch to another drawing.
                PropManagerPaletteSet.DisplayPalette = True
            End If
            UpdateVisibilityUserData(True)


            ' Settings, units and the utility object are reread from the active drawing here, on
            ' document activation and after the options command, always in this order.
            Dim objDoc As Document = Application.DocumentManager.MdiActiveDocument
            If objDoc IsNot Nothing Then
                objsettingsutilty = HyDrawCAD2024_Utility.CUtility.ReadData(objDoc)
                ' ''Added for passing settings unit
                objHydrawunits = New HyDrawCAD2024_Utility.HyDrawUnits(objDoc, False)
                objcutility = New CUtility
            End If
            ObjectIntialized = True


            RemoveHandler Application.DocumentManager.DocumentDestroyed, AddressOf CloseLibraryExplorerPalette
            RemoveHandler Application.DocumentManager.DocumentBecameCurrent, AddressOf oDocsManager_BecameCurrent
            AddHandler Application.DocumentManager.DocumentDestroyed, AddressOf CloseLibraryExplorerPalette
            AddHandler Application.DocumentManager.DocumentBecameCurrent, AddressOf oDocsManager_BecameCurrent
        Catch ex As System.Exception

        End Try
    End Sub
    ''' <summary>
    ''' Hides the palette when no document is current. Otherwise it hooks CommandEnded on the new
    ''' active document and reloads settings, unless the load command has just done so. For example,
    ''' the first activation after PropertyManager runs only resets the flag, and later activations
    ''' reread. Only AutoCAD runtime exceptions are caught here.
    ''' </summary>
    Private Shared Sub oDocsManager_BecameCurrent(ByVal sender As Object, ByVal e As Autodesk.AutoCAD.ApplicationServices.DocumentCollectionEventArgs)
        Try
            If e.Document Is Nothing Then
                PropManagerPaletteSet.Visible = False
                Exit Sub
            End If

            If Application.DocumentManager.MdiActiveDocument Is Nothing = False Then
                RemoveHandler Application.DocumentManager.MdiActiveDocument.CommandEnded, AddressOf CommandEndedHandler
                AddHandler Application.DocumentManager.MdiActiveDocument.CommandEnded, AddressOf CommandEndedHandler
                If ObjectIntialized = False Then
                    Dim objDoc As Document = Application.DocumentManager.MdiActiveDocument
                    If objDoc IsNot Nothing Then
                        objsettingsutilty = HyDrawCAD2024_Utility.CUtility.ReadData(objDoc)
                        ' ''Added for passing settings unit
                        objHydrawunits = New HyDrawCAD2024_Utility.HyDrawUnits(objDoc, False)
                        objcutility = New CUtility
                    End If
                Else
                    ObjectIntialized = False
                End If
            End If

            ' Visibility follows DisplayPalette rather than the previous Visible value, and the
            ' result is also stored in the new document's UserData.
            PropManagerPaletteSet.Visible = PropManagerPaletteSet.DisplayPalette
            UpdateVisibilityUserData(PropManagerPaletteSet.DisplayPalette)

        Catch ex As Autodesk.AutoCAD.Runtime.Exception

        End Try
    End Sub
    Private Shared Sub CommandEndedHandler(ByVal sender As Object, ByVal e As CommandEventArgs)
        ' The command name is upper-cased before the comparison, so any casing of the options
        ' command triggers the reload of settings and units.
        If e.GlobalCommandName.ToUpperInvariant().Equals("HYDRAWOPTIONS") Then
            Dim objDoc As Document = Application.DocumentManager.MdiActiveDocument
            If objDoc IsNot Nothing Then
                objsettingsutilty = HyDrawCAD2024_Utility.CUtility.ReadData(objDoc)
                ' ''Added for passing settings unit
                objHydrawunits = New HyDrawCAD2024_Utility.HyDrawUnits(objDoc, False)
                objcutility = New CUtility
            End If
        End If
    End Sub
    Private Shared Sub CloseLibraryExplorerPalette(ByVal sender As Object, ByVal e As DocumentDestroyedEventArgs)
        ' The palette is hidden only when DocumentManager.Count is 1 while the destroy event is
        ' raised; with more documents open it is left as it is.
        If Application.DocumentManager.Count = 1 Then
            PropManagerPaletteSet.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Replaces rather than adds the PropManagerVisible entry, because Hashtable.Add throws on an
    ''' existing key; any failure, such as having no active document, is swallowed.
    ''' </summary>
    Public Shared Sub UpdateVisibilityUserData(ByVal IsVisible As Boolean)
        Try
            If Application.DocumentManager.MdiActiveDocument.UserData.ContainsKey("PropManagerVisible") Then
                Application.DocumentManager.MdiActiveDocument.UserData.Remove("PropManagerVisible")
            End If
            Application.DocumentManager.MdiActiveDocument.UserData.Add("PropManagerVisible", IsVisible)
        Catch ex As System.Exception

        End Try
    End Sub
    ''' <summary>
    ''' Refreshes the symbol in place with False as the flag, whereas ShowSymbolProperty passes True
    ''' after making the symbol's system active; nothing happens before the palette exists.
    ''' </summary>
    Public Shared Sub UpdateSymbolProperty(ByVal SymbolID As ObjectId)
        Try
            If PropertyManagerpalette IsNot Nothing Then
                PropertyManagerpalette.PopulateSymbolProperty(SymbolID, False)
            End If
        Catch ex As System.Exception

        End Try

    End Sub
    Public Shared Sub UpdateSymbolProperty(ByVal SymbolIDs As ObjectIdCollection)
        Try
            If PropertyManagerpalette IsNot Nothing Then
                ' An exception from one id ends the loop, so the remaining ids in the collection
                ' are not refreshed.
                For Each id As ObjectId In SymbolIDs
                    PropertyManagerpalette.PopulateSymbolProperty(id, False)
                Next
            End If
        Catch ex As System.Exception

        End Try

    End Sub

    ''' <summary>
    ''' The active system is updated even when the palette has not been loaded, so callers get that
    ''' effect either way.
    ''' </summary>
    Public Shared Sub ShowSymbolProperty(ByVal SymbolID As ObjectId)
        Try
            If PropertyManagerpalette IsNot Nothing Then
                HyDrawObjectsManager.UpdateActiveHyDrawSystem(SymbolID, Nothing, Nothing)
                PropertyManagerpalette.PopulateSymbolProperty(SymbolID, True)
            Else
                HyDrawObjectsManager.UpdateActiveHyDrawSystem(SymbolID, Nothing, Nothing)
            End If
        Catch ex As System.Exception

        End Try

    End Sub
    ''' <summary>
    ''' This method and the two below only forward to the pane, do nothing until LoadPropertyManager
    ''' has created it, and swallow any exception it raises.
    ''' </summary>
    Public Shared Sub UpdateSystemAccessories()
        Try
            If PropertyManagerpalette IsNot Nothing Then
                PropertyManagerpalette.PopulateSystemAccessories()
            End If
        Catch ex As System.Exception

        End Try

    End Sub
    Public Shared Sub RefreshHyDrawSystemTab()
        Try

            If PropertyManagerpalette IsNot Nothing Then

                PropertyManagerpalette.RefreshPropertyMngr()
            End If

        Catch ex As System.Exception

        End Try
    End Sub

    Public Shared Sub DeleteFromHyDrawSystemTab(ByVal Section As String, ByVal SymbolNameID As String)
        Try

            If PropertyManagerpalette IsNot Nothing Then

                PropertyManagerpalette.DeleteFromHyDrawSystemTab(Section, SymbolNameID)
            End If

        Catch ex As System.Exception

        End Try
    End Sub

    ''' <summary>
    ''' Only Visible is changed here, so DisplayPalette and the PropManagerVisible entry keep their
    ''' previous values.
    ''' </summary>
    Public Shared Sub PalleteHide()

        Try

            If PropManagerPaletteSet IsNot Nothing Then
                If PropManagerPaletteSet.Visible = True Then
                    PropManagerPaletteSet.Visible = False
                End If
            End If
        Catch ex As System.Exception

        End Try

    End Sub
End Class
End Namespace

Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports HyDrawCAD_CommonFunction
Imports Application = Autodesk.AutoCAD.ApplicationServices.Core.Application

''' <summary>
''' The starts of the part's three dialogs. After the licence check each command takes the selected
''' symbols, ports and connection lines (or asks for them) and shows its dialog on them; the dialog's
''' first page asks which kinds of items to include.
''' </summary>
Public Class RefreshPropertiesCommands
    Dim oResManager As New VestLocalization.ResManager

    <CommandMethod("HyDrawRefreshProperties")>
    Public Sub RefreshProperties()
        If New HyDrawCAD2024_LicenseCheck.CLicenseCheck().CheckLicenseOnCommandRun(String.Empty) Then ShowRefreshProperties()
    End Sub

    Private Sub ShowRefreshProperties()
        Dim SymbolIDs As ObjectIdCollection = SelectedItems()
        If SymbolIDs Is Nothing Then Exit Sub
        frmRereshProperties.SetResourceManager(oResManager)
        Autodesk.AutoCAD.ApplicationServices.Application.ShowModalDialog(New frmRereshProperties(False, SymbolIDs))
    End Sub

    <CommandMethod("HyDrawPurgeProperties")>
    Public Sub PurgeProperties()
        If New HyDrawCAD2024_LicenseCheck.CLicenseCheck().CheckLicenseOnCommandRun(String.Empty) Then ShowPurgeProperties()
    End Sub

    Private Sub ShowPurgeProperties()
        Dim SymbolIDs As ObjectIdCollection = SelectedItems()
        If SymbolIDs Is Nothing Then Exit Sub
        frmPurgeProperties.SetResourceManager(oResManager)
        Autodesk.AutoCAD.ApplicationServices.Application.ShowModalDialog(New frmPurgeProperties(SymbolIDs))
    End Sub

    <CommandMethod("HyDrawUpdateProperties")>
    Public Sub UpdateProperties()
        If New HyDrawCAD2024_LicenseCheck.CLicenseCheck().CheckLicenseOnCommandRun(String.Empty) Then ShowUpdateProperties()
    End Sub

    Private Sub ShowUpdateProperties()
        Dim SymbolIDs As ObjectIdCollection = SelectedItems()
        If SymbolIDs Is Nothing Then Exit Sub
        frmUpdateProperties.SetResourceManager(oResManager)
        Autodesk.AutoCAD.ApplicationServices.Application.ShowModalDialog(New frmUpdateProperties(SymbolIDs))
    End Sub

    ''' <summary>The selection, or the items picked; Nothing when none is valid.</summary>
    Private Function SelectedItems() As ObjectIdCollection
        Dim SymbolIDs As ObjectIdCollection = CCommand.SelectSymbolsPortConnectionLinesWithActiveSelection(Application.DocumentManager.MdiActiveDocument, True)
        Return If(SymbolIDs Is Nothing OrElse SymbolIDs.Count = 0, Nothing, SymbolIDs)
    End Function
End Class

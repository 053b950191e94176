Imports Autodesk.AutoCAD.Runtime
Imports VestLocalization

''' <summary>
''' Starts the manifold export in a palette: HyDrawCavityBrowser shows the cavity browser (the picked
''' envelope read through 040, its Export button writing the manifold XML), HyDrawExportToMDTools
''' the export to the MDTools library. Both end at the licence check when it fails.
''' </summary>
Public Class DrameTixCommands

    ''' <summary>A run hides the palette of the run before (a disposed MDTools export recurses under Mono).</summary>
    Private Shared CavityBrowserPaletteSet, ExportToMDToolsPaletteSet As HyDrawPaletteSet

    Private Shared Function IsLicensed() As Boolean
        Dim sPr As String = String.Empty
        Return New HyDrawCAD2024_LicenseCheck.CLicenseCheck().CheckLicenseOnCommandRun(sPr)
    End Function

    ''' <summary>A new palette of the part's palette set holding the control, shown.</summary>
    Private Shared Function ShowInPalette(ByVal oOld As HyDrawPaletteSet, ByVal oControl As Windows.Forms.Control, ByVal strCommand As String, ByVal oGuid As Guid) As HyDrawPaletteSet
        If oOld IsNot Nothing Then oOld.Visible = False
        Dim oPaletteSet As New HyDrawPaletteSet(New ResManager().GetString("ExportToMdtools"), strCommand, oGuid)
        oControl.Dock = Windows.Forms.DockStyle.Fill
        oPaletteSet.Add(oControl.Name, oControl)
        oPaletteSet.Visible = True
        Return oPaletteSet
    End Function

    <CommandMethod("HyDrawCavityBrowser")>
    Public Sub ShowCavityBrowser()
        If Not IsLicensed() Then Exit Sub
        CavityBrowser.SetResourceManager(New ResManager)
        Dim oBrowser As New CavityBrowser
        CavityBrowserPaletteSet = ShowInPalette(CavityBrowserPaletteSet, oBrowser, "HyDrawCavityBrowser", New Guid("93B0CFA6-F833-4E6B-AE4C-0C91F6C539E4"))
        oBrowser.ShowExportToMDTools()
    End Sub

    <CommandMethod("HyDrawExportToMDTools")>
    Public Sub ShowExportToMDTools()
        If Not IsLicensed() Then Exit Sub
        ExportToMDTools.SetResourceManager(New ResManager)
        Dim oExport As New ExportToMDTools
        ' Filled before it is shown: a shown grid raises RowEnter while its rows are still empty.
        oExport.ShowExportToMDTools()
        ExportToMDToolsPaletteSet = ShowInPalette(ExportToMDToolsPaletteSet, oExport, "HyDrawExportToMDTools", New Guid("0FAE097F-04A7-405A-AB59-E074C5B14DF6"))
    End Sub

End Class

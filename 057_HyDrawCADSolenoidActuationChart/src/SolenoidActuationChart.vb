Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Runtime

''' <summary>Hosts the HyDrawSolenoidActuationChart command.</summary>
Public Class SolenoidActuationChart

    ''' <summary>
    ''' After the licence check (a failed check ends the command silently), the symbols the user
    ''' selects, and whether their item IDs are used, go to the actuation chart dialog, shown modeless.
    ''' </summary>
    <CommandMethod("HyDrawSolenoidActuationChart")>
    Public Sub ShowActuationChart()
        Dim sPr As String = String.Empty
        If New HyDrawCAD2024_LicenseCheck.CLicenseCheck().CheckLicenseOnCommandRun(sPr) = False Then Exit Sub
        Dim oSymbols As ObjectIdCollection = Nothing
        Dim UseItemID As Boolean = True
        If Not HyDrawCAD_CommonFunction.CCommand.SelectSymbolsAndUseItemID(Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument, oSymbols, UseItemID) Then Exit Sub
        FActuationChart.SetResourceManager(New VestLocalization.ResManager)
        Dim oForm As FActuationChart = FActuationChart.GetInstance(oSymbols, UseItemID)
        If oForm IsNot Nothing Then Autodesk.AutoCAD.ApplicationServices.Application.ShowModelessDialog(oForm)
    End Sub

End Class

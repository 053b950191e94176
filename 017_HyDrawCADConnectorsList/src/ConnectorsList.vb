Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Runtime

''' <summary>Hosts the HyDrawConnectorsList command.</summary>
Public Class ConnectorsList

    ''' <summary>
    ''' After the licence check (a failed check ends the command silently), the connection lines the
    ''' user selects go to the connectors list dialog, shown modeless.
    ''' </summary>
    <CommandMethod("HyDrawConnectorsList")>
    Public Sub ShowConnectorsList()
        Dim sPr As String = String.Empty
        If New HyDrawCAD2024_LicenseCheck.CLicenseCheck().CheckLicenseOnCommandRun(sPr) = False Then Exit Sub
        Dim oLines As ObjectIdCollection = Nothing
        If Not HyDrawCAD_CommonFunction.CCommand.SelectConnectionLines(Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument, oLines) Then Exit Sub
        FConnectorsList.SetResourceManager(New VestLocalization.ResManager)
        Dim oForm As FConnectorsList = FConnectorsList.GetInstance(oLines)
        If oForm IsNot Nothing Then Autodesk.AutoCAD.ApplicationServices.Application.ShowModelessDialog(oForm)
    End Sub

End Class

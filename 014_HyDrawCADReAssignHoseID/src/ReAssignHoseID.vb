Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Runtime

''' <summary>Hosts the HyDrawReAssignHoseID command.</summary>
Public Class ReAssignHoseID

    ''' <summary>
    ''' After the licence check (a failed check ends the command silently), the hoses the user
    ''' selects go to the hose ID dialog with the drawing's settings, shown modal.
    ''' </summary>
    <CommandMethod("HyDrawReAssignHoseID")>
    Public Sub ShowHoseID()
        Dim sPr As String = String.Empty
        If New HyDrawCAD2024_LicenseCheck.CLicenseCheck().CheckLicenseOnCommandRun(sPr) = False Then Exit Sub
        Dim acDoc As Document = Core.Application.DocumentManager.MdiActiveDocument
        Dim oHoses As ObjectIdCollection = Nothing
        If Not HyDrawCAD_CommonFunction.CCommand.SelectHoses(acDoc, oHoses) Then Exit Sub
        FHoseID.SetResourceManager(New VestLocalization.ResManager)
        Dim oForm As FHoseID = FHoseID.GetInstance(oHoses, HyDrawCAD2024_Utility.CUtility.ReadData(acDoc))
        If oForm IsNot Nothing Then Application.ShowModalDialog(oForm)
    End Sub

End Class

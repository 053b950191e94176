Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.DatabaseServices
Imports Application = Autodesk.AutoCAD.ApplicationServices.Core.Application

''' <summary>
''' The start of the rotate dialog: after the licence check it selects the symbols and shows the
''' dialog modeless on them.
''' </summary>
Public Class RotateDisplayTextCommand
    <CommandMethod("HyDrawRotateDisplayText")>
    Public Sub RotateDisplayText()
        If New HyDrawCAD2024_LicenseCheck.CLicenseCheck().CheckLicenseOnCommandRun(String.Empty) Then ShowRotateDisplayText()
    End Sub

    Private Sub ShowRotateDisplayText()
        Dim SymbolIDs As New ObjectIdCollection
        If Not HyDrawCAD_CommonFunction.CCommand.SelectSymbols(Application.DocumentManager.MdiActiveDocument, SymbolIDs) Then Exit Sub
        frmRotateDisplayText.SetResourceManager(New VestLocalization.ResManager)
        Dim oDialog As frmRotateDisplayText = frmRotateDisplayText.GetInstance(SymbolIDs)
        If oDialog IsNot Nothing Then Autodesk.AutoCAD.ApplicationServices.Application.ShowModelessDialog(oDialog)
    End Sub
End Class

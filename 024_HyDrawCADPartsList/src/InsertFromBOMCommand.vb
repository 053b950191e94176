Imports Autodesk.AutoCAD.Runtime

''' <summary>
''' The start of the insert-from-BOM dialog: after the licence check it is shown on the active
''' drawing, where it places the library symbols of a parts-list workbook's rows.
''' </summary>
Public Class InsertFromBOMCommand
    <CommandMethod("HyDrawInsertFromBOM")>
    Public Sub InsertFromBOM()
        If New HyDrawCAD2024_LicenseCheck.CLicenseCheck().CheckLicenseOnCommandRun(String.Empty) Then ShowInsertFromBOM()
    End Sub

    Private Sub ShowInsertFromBOM()
        fInsertfromBOM.SetResourceManager(New VestLocalization.ResManager)
        Dim oDialog As fInsertfromBOM = fInsertfromBOM.GetInstance()
        If oDialog IsNot Nothing Then Autodesk.AutoCAD.ApplicationServices.Application.ShowModalDialog(oDialog)
    End Sub
End Class

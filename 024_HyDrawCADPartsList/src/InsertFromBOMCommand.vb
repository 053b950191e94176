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
        If oDialog Is Nothing Then Exit Sub
        Autodesk.AutoCAD.ApplicationServices.Application.ShowModalDialog(oDialog)
        ' A closed dialog is let go, so that the next start makes a new one.
        oDialog.Dispose()
    End Sub
End Class

Imports Autodesk.AutoCAD.Runtime

''' <summary>
''' The start of the convert dialog: after the licence check it is shown modeless; its own buttons
''' select the entities to convert.
''' </summary>
Public Class ConvertToHydrawCommand
    <CommandMethod("HyDrawConvertToHydraw")>
    Public Sub ConvertToHydraw()
        If New HyDrawCAD2024_LicenseCheck.CLicenseCheck().CheckLicenseOnCommandRun(String.Empty) Then ShowConvertToHydraw()
    End Sub

    Private Sub ShowConvertToHydraw()
        FConvertToHydraw.SetResourceManager(New VestLocalization.ResManager)
        Autodesk.AutoCAD.ApplicationServices.Application.ShowModelessDialog(New FConvertToHydraw())
    End Sub
End Class

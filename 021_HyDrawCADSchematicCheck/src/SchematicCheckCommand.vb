Imports Autodesk.AutoCAD.Runtime

''' <summary>
''' The start of the schematic check: after the licence check its dialog is shown modeless on the
''' active drawing.
''' </summary>
Public Class SchematicCheckCommand
    <CommandMethod("HyDrawSchematicCheck")>
    Public Sub SchematicCheck()
        If New HyDrawCAD2024_LicenseCheck.CLicenseCheck().CheckLicenseOnCommandRun(String.Empty) Then ShowSchematicCheck()
    End Sub

    Private Sub ShowSchematicCheck()
        HyDrawCAD_SchematicCheck.SchematicCheck.FillResourceManger(New VestLocalization.ResManager)
        Dim oDialog As HyDrawCAD_SchematicCheck.SchematicCheck = HyDrawCAD_SchematicCheck.SchematicCheck.GetInstance()
        If oDialog IsNot Nothing Then Autodesk.AutoCAD.ApplicationServices.Application.ShowModelessDialog(oDialog)
    End Sub
End Class

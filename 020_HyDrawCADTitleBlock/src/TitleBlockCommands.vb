Imports Autodesk.AutoCAD.Runtime

''' <summary>
''' The starts of the title-block dialogs: after the licence check each is shown on the active
''' drawing; the edit dialog only when the drawing holds a title block to edit.
''' </summary>
Public Class TitleBlockCommands
    <CommandMethod("HyDrawInsertTitleBlock")>
    Public Sub InsertTitleBlock()
        If New HyDrawCAD2024_LicenseCheck.CLicenseCheck().CheckLicenseOnCommandRun(String.Empty) Then ShowInsertTitleBlock()
    End Sub

    Private Sub ShowInsertTitleBlock()
        FInsertTitleBlock.SetResourceManager(New VestLocalization.ResManager)
        Autodesk.AutoCAD.ApplicationServices.Application.ShowModalDialog(New FInsertTitleBlock())
    End Sub

    <CommandMethod("HyDrawEditTitleBlock")>
    Public Sub EditTitleBlock()
        If New HyDrawCAD2024_LicenseCheck.CLicenseCheck().CheckLicenseOnCommandRun(String.Empty) Then ShowEditTitleBlock()
    End Sub

    Private Sub ShowEditTitleBlock()
        Dim Loaded As Boolean
        HyDrawCAD_TitleBlock.EditTitleBlock.SetResourceManager(New VestLocalization.ResManager)
        Dim oDialog As New HyDrawCAD_TitleBlock.EditTitleBlock(Loaded)
        If Loaded Then Autodesk.AutoCAD.ApplicationServices.Application.ShowModalDialog(oDialog)
    End Sub
End Class

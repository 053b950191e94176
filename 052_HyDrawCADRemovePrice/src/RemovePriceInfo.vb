Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Runtime
Imports HyDrawCAD2024_LicenseCheck

Public Class RemovePriceInfo
   Dim oResManager As VestLocalization.ResManager

   ''' <summary>
   ''' The checks run in order: license, then the evaluation symbol limit, then the active document.
   ''' Any failed check exits without showing the dialog.
   ''' </summary>
   <CommandMethod("HyDrawPurgePrice")> _
   Public Sub RemovePriceDataFromDrawing()

      Dim oLicCheck As HyDrawCAD2024_LicenseCheck.CLicenseCheck
      Dim stremail As String = String.Empty
      oLicCheck = New HyDrawCAD2024_LicenseCheck.CLicenseCheck

      If oLicCheck.CheckLicenseOnCommandRun(stremail) = False Then
        oLicCheck = Nothing
        Exit Sub
      End If
      oLicCheck = Nothing

      Dim oHyDrawUtility As HyDrawCAD2024_Utility.CUtility = New HyDrawCAD2024_Utility.CUtility
        If oHyDrawUtility.HyDrawEvalVersionSymbolsLimitExceeded(Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument) Then
            oHyDrawUtility = Nothing
            Exit Sub
        End If
      oHyDrawUtility = Nothing

      If Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument Is Nothing Then Exit Sub

      ' A new manager is created on each run and passed to the dialog's shared field before
      ' construction, because the constructor reads it.
      oResManager = New VestLocalization.ResManager

      FStatus.SetResourceManager(oResManager)

      Dim oFStatus As FStatus = New FStatus
      ' Blocks until the dialog closes, and all drawing changes happen inside the dialog's OK
      ' handler.
      Autodesk.AutoCAD.ApplicationServices.Application.ShowModalDialog(oFStatus)
      oFStatus = Nothing
   End Sub

End Class

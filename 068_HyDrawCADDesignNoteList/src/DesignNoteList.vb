Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Runtime

''' <summary>Hosts the HyDrawDesignNoteList command.</summary>
Public Class DesignNoteList

    ''' <summary>
    ''' After the licence check (a failed check ends the command silently), the symbols the user
    ''' selects go to the design note list dialog, shown modeless.
    ''' </summary>
    <CommandMethod("HyDrawDesignNoteList")>
    Public Sub ShowDesignNoteList()
        Dim sPr As String = String.Empty
        If New HyDrawCAD2024_LicenseCheck.CLicenseCheck().CheckLicenseOnCommandRun(sPr) = False Then Exit Sub
        Dim oSymbols As ObjectIdCollection = Nothing
        If Not HyDrawCAD_CommonFunction.CCommand.SelectSymbols(Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument, oSymbols) Then Exit Sub
        FDesignNoteList.SetResourceManager(New VestLocalization.ResManager)
        Dim oForm As FDesignNoteList = FDesignNoteList.GetInstance(oSymbols)
        If oForm IsNot Nothing Then Autodesk.AutoCAD.ApplicationServices.Application.ShowModelessDialog(oForm)
    End Sub

End Class

Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports HyDrawCAD_CommonFunction
Imports Application = Autodesk.AutoCAD.ApplicationServices.Core.Application

''' <summary>
''' The starts of the part's two dialogs. After the licence check each command selects what its
''' dialog takes and shows it modeless: the copy dialog a source symbol and the symbols to copy to,
''' the match dialog a source connection line and the type its ConnIdentity data names.
''' </summary>
Public Class CopyPropertiesCommands
    Dim oResManager As New VestLocalization.ResManager

    <CommandMethod("HyDrawCopyProperties")>
    Public Sub CopyProperties()
        If New HyDrawCAD2024_LicenseCheck.CLicenseCheck().CheckLicenseOnCommandRun(String.Empty) Then ShowCopyProperties()
    End Sub

    Private Sub ShowCopyProperties()
        Dim acDoc As Document = Application.DocumentManager.MdiActiveDocument
        Dim SourceID As ObjectId, TargetIDs As New ObjectIdCollection
        If CCommand.SelectASymbol(acDoc, SourceID, oResManager.GetString("SelectSymbol"), True, True) AndAlso CCommand.SelectSymbols(acDoc, TargetIDs) Then
            FCopyCompProperty.SetResourceManager(oResManager)
            Dim oDialog As FCopyCompProperty = FCopyCompProperty.GetInstance(SourceID, TargetIDs)
            If oDialog IsNot Nothing Then Autodesk.AutoCAD.ApplicationServices.Application.ShowModelessDialog(oDialog)
        End If
    End Sub

    <CommandMethod("HyDrawMatchConnectionProperties")>
    Public Sub MatchConnectionProperties()
        If New HyDrawCAD2024_LicenseCheck.CLicenseCheck().CheckLicenseOnCommandRun(String.Empty) Then ShowMatchConnectionProperties()
    End Sub

    Private Sub ShowMatchConnectionProperties()
        Dim acDoc As Document = Application.DocumentManager.MdiActiveDocument
        Dim oOptions As New PromptEntityOptions(vbLf & oResManager.GetString("SelectConnectors"))
        oOptions.SetRejectMessage(oResManager.GetString("InvalidSelection"))
        oOptions.AddAllowedClass(GetType(Line), True)
        Dim oPick As PromptEntityResult = acDoc.Editor.GetEntity(oOptions)
        If oPick.Status <> PromptStatus.OK Then Exit Sub
        Dim oIdentity As ResultBuffer
        Using acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction()
            oIdentity = CType(acTrans.GetObject(oPick.ObjectId, OpenMode.ForRead), Entity).GetXDataForApplication("ConnIdentity")
        End Using
        If oIdentity Is Nothing Then
            acDoc.Editor.WriteMessage(oResManager.GetString("InvalidSelection") & vbLf)
            Exit Sub
        End If
        ' The group handle, then the connection type.
        Dim ConnType As String = oIdentity.AsArray().Where(Function(v) v.TypeCode = 1000).Select(Function(v) CStr(v.Value)).ElementAtOrDefault(1)
        Dim oDialog As FMatchConnectionProp = FMatchConnectionProp.GetInstance(oPick.ObjectId, If(ConnType, ""))
        If oDialog IsNot Nothing Then Autodesk.AutoCAD.ApplicationServices.Application.ShowModelessDialog(oDialog)
    End Sub
End Class

Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices

''' <summary>
''' Jumping references: block references whose "JumpingReference" XData names, in its seventh
''' item, the handle of the connection line they stand for.
''' </summary>
Public Class ClsJumpingReferance
    Private Const AppName As String = "JumpingReference"
    Private Const ConnectionItem As Integer = 6

    ''' <summary>
    ''' Points a copied jumping reference (by its handle's value) at a connection line (by the
    ''' handle value of the copied line, or of the original one when the line was not copied).
    ''' </summary>
    Public Sub CopyJumpingReference(ByVal JumpingReferenceHandle As String, ByVal ConnectionHandle As String)
        Dim acDoc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim oId As ObjectId = acDoc.Database.GetObjectId(False, New Handle(CLng(JumpingReferenceHandle)), 0)
        Using acTrans As Transaction = acDoc.TransactionManager.StartTransaction()
            Dim oRef As Entity = acTrans.GetObject(oId, OpenMode.ForWrite)
            Dim rb As ResultBuffer = oRef.GetXDataForApplication(AppName)
            If rb Is Nothing Then Return
            Dim values() As TypedValue = rb.AsArray()
            If values.Length <= ConnectionItem Then Return
            values(ConnectionItem) = New TypedValue(values(ConnectionItem).TypeCode, ConnectionHandle)
            oRef.XData = New ResultBuffer(values)
            acTrans.Commit()
        End Using
    End Sub
End Class

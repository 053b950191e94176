Imports System.IO
Imports Autodesk.AutoCAD.ApplicationServices
Imports Xunit

''' <summary>SelectDocuments typed in the host on the drawing of CommandTests, its file dialog answered under Xvfb.</summary>
Public Class DocumentTests
    Private ReadOnly Drawing As New CommandTests

    <Fact>
    Public Sub SelectDocumentsLinksTheLibraryDocumentOfThePickedFile()
        Dim Picked As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString("N"), "P-100.pdf")
        Directory.CreateDirectory(Path.GetDirectoryName(Picked))
        File.WriteAllText(Picked, "")
        Dim oSystem As HyDrawSystem.HyDSystem = Nothing
        Dim Answerer As EventHandler =
            Sub(s, e)
                Dim oForm = Windows.Forms.Application.OpenForms.OfType(Of HyDrawCAD_PropertyManager.FLinkDocument)().FirstOrDefault()
                If oForm Is Nothing OrElse Not oForm.Visible Then Return
                oSystem = HyDrawCAD_ObjectsManager.HyDrawObjectsManager.HyDSystemCol(Application.DocumentManager.MdiActiveDocument.Window.Handle)
                oForm.Controls(0).Controls.OfType(Of TextBox)().Single().Text = Picked
                oForm.DialogResult = DialogResult.OK
            End Sub
        AddHandler Windows.Forms.Application.Idle, Answerer
        Try
            Drawing.Run("SelectDocuments" & vbLf & Drawing.Valve1 & vbLf & vbLf)
        Finally
            RemoveHandler Windows.Forms.Application.Idle, Answerer
        End Try
        Dim oLinked = oSystem.GetItembyID(Convert.ToInt64(Drawing.Valve1, 16).ToString()).LinkedData.LinkedDocuments.Cast(Of HyDrawSystem.LinkedDocument)().Single()
        Assert.Equal({"P-100.pdf", "Data sheet", "Library\Documents"}, {oLinked.FileName, oLinked.Description, oLinked.FolderPath})
    End Sub
End Class

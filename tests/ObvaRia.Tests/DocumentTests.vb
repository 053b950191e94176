' Checks that SelectDocuments links a picked file to a valve as a library document. The test
' creates an empty P-100.pdf in a fresh temporary folder and answers the link dialog from an Idle
' handler with that path. It then runs the command on the first valve and reads the valve's data
' back through SymbolProperty.ReadData.
Imports System.IO
Imports Autodesk.AutoCAD.ApplicationServices
Imports Xunit

''' <summary>SelectDocuments typed in the host on the drawing of CommandTests, its file dialog answered under Xvfb; the link is read from the drawing saved and opened again.</summary>
Public Class DocumentTests
    Private ReadOnly Drawing As New CommandTests

    <Fact>
    Public Sub SelectDocumentsLinksTheLibraryDocumentOfThePickedFile()
        ' A GUID-named folder keeps runs apart while the file name stays exactly P-100.pdf.
        Dim Picked As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString("N"), "P-100.pdf")
        Directory.CreateDirectory(Path.GetDirectoryName(Picked))
        File.WriteAllText(Picked, "")
        Dim Answerer As EventHandler =
            Sub(s, e)
                Dim oForm = Windows.Forms.Application.OpenForms.OfType(Of HyDrawCAD_PropertyManager.FLinkDocument)().FirstOrDefault()
                If oForm Is Nothing OrElse Not oForm.Visible Then Return
                oForm.Controls(0).Controls.OfType(Of TextBox)().Single().Text = Picked
                oForm.DialogResult = DialogResult.OK
            End Sub
        AddHandler Windows.Forms.Application.Idle, Answerer
        Dim oDoc As Document
        Try
            oDoc = Drawing.Run("SelectDocuments" & vbLf & Drawing.Valve1 & vbLf & vbLf)
        Finally
            RemoveHandler Windows.Forms.Application.Idle, Answerer
        End Try
        Dim oValve As Object = Nothing
        ' The handle string is parsed as hexadecimal to find the valve; ReadData fills oValve by
        ' reference, and because oValve is an Object, LinkedData is reached late-bound.
        Call New ObvaRia.SymbolProperty(oDoc).ReadData(oDoc.Database.GetObjectId(False, New Autodesk.AutoCAD.DatabaseServices.Handle(Convert.ToInt64(Drawing.Valve1, 16)), 0), oValve)
        Dim oLinked = CType(oValve.LinkedData.LinkedDocuments, HyDrawSystem.LinkedDocuments).Cast(Of HyDrawSystem.LinkedDocument)().Single()
        ' The link holds the description "Data sheet" and the folder Library\Documents, not the
        ' temporary folder the file was picked from.
        Assert.Equal({"P-100.pdf", "Data sheet", "Library\Documents"}, {oLinked.FileName, oLinked.Description, oLinked.FolderPath})
    End Sub
End Class

Imports System.IO
Imports System.Windows.Forms
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>The CreateImage command in the AutoCAD host, on a folder holding one symbol drawing.</summary>
Public Class CreateImageTests
    ''' <summary>OK on the folder writes the drawing's image beside it as a .gif and leaves the drawing
    ''' as it was.</summary>
    <Fact>
    Public Sub CreateImageWritesAGifBesideEachDrawing()
        Dim Folder As String = Path.Combine(Path.GetTempPath(), "create-image-" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(Folder)
        Dim Drawing As String = Path.Combine(Folder, "CHECK_VALVE.dwg")
        Using oDb As New Database(True, False)
            Using oTrans As Transaction = oDb.TransactionManager.StartTransaction()
                Dim oSpace As BlockTableRecord = oTrans.GetObject(oDb.CurrentSpaceId, OpenMode.ForWrite)
                oSpace.AppendEntity(New Line(New Point3d(0, 0, 0), New Point3d(25, 10, 0)))
                oTrans.Commit()
            End Using
            oDb.SaveAs(Drawing, DwgVersion.Current)
        End Using
        Dim Before As String = File.ReadAllText(Drawing)
        Dim oHost As New AcadHost.Host(New StringReader("CreateImage" & vbLf), New StringWriter())
        oHost.Start({GetType(ZalbeVan.FRmCreateImage).Assembly.Location}, Nothing)
        oHost.Run()
        Dim oForm As ZalbeVan.FRmCreateImage = Application.OpenForms.OfType(Of ZalbeVan.FRmCreateImage).Last()
        oForm.Controls.Find("TextBox1", True)(0).Text = Folder
        CType(oForm.Controls.Find("OK", True)(0), Button).PerformClick()
        oHost.Stop()
        Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument.CloseAndDiscard()
        Assert.True(File.Exists(Path.Combine(Folder, "CHECK_VALVE.gif")))
        Assert.Equal(Before, File.ReadAllText(Drawing))
    End Sub
End Class

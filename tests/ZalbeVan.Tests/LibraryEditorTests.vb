Imports System.IO
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Xunit

''' <summary>The library editor (045) on a symbol drawing (a plain symbol without ports).</summary>
Public Class LibraryEditorTests
    Private ReadOnly oHost As New AcadHost.Host(New StringReader(""), New StringWriter())

    ''' <summary>The editor's module takes the active document when first used, so the host starts first.</summary>
    Public Sub New()
        oHost.Start({}, Nothing)
    End Sub

    ''' <summary>Save in the master-symbol editor writes the edited drawing back over the library
    ''' drawing and makes its preview.</summary>
    <Fact>
    Public Sub SaveWritesTheMasterDrawingAndItsPreview()
        Dim Folder As String = Path.Combine(Path.GetTempPath(), "zalbevan-" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(Folder)
        Dim Drawing As String = Path.Combine(Folder, "RELIEF_VALVE.dwg")
        Using oDb As New Database(True, False)
            Using oTrans As Transaction = oDb.TransactionManager.StartTransaction()
                Dim oSpace As BlockTableRecord = oTrans.GetObject(oDb.CurrentSpaceId, OpenMode.ForWrite)
                oSpace.AppendEntity(New Line(New Point3d(0, 0, 0), New Point3d(10, 5, 0)))
                oTrans.Commit()
            End Using
            oDb.SaveAs(Drawing, DwgVersion.Current)
        End Using
        File.SetLastWriteTimeUtc(Drawing, New DateTime(2000, 1, 1))
        EditAndSave(Drawing, Path.Combine(Folder, "RELIEF_VALVE.gif"))
        oHost.Stop()
        Assert.True(File.GetLastWriteTimeUtc(Drawing).Year > 2000)
        Assert.True(File.Exists(Path.Combine(Folder, "RELIEF_VALVE.gif")))
        Assert.Equal(1, Application.DocumentManager.Count)
    End Sub

    Private Shared Sub EditAndSave(ByVal Drawing As String, ByVal Preview As String)
        ZalbeVan.MModifySymbol.mvrDwgPath = Drawing
        ZalbeVan.MModifySymbol.mvrrGIFPath = Preview
        ZalbeVan.FModifyMaster.SetResourceManager(New VestLocalization.ResManager)
        Dim oForm As New ZalbeVan.FModifyMaster
        oForm.Show()
        Assert.Equal(2, Application.DocumentManager.Count)
        oForm.cmdSave.PerformClick()
    End Sub
End Class

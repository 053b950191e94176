Imports System.IO
Imports System.Windows.Forms
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Xunit
Imports Application = Autodesk.AutoCAD.ApplicationServices.Core.Application

''' <summary>037's convert dialog, opened by HyDrawConvertToHydraw behind its licence check, on a plain polyline.</summary>
Public Class ConvertToHydrawTests
    <Fact>
    Public Sub ConvertConnection_TurnsTheSelectedPolylineIntoAConnectionLine()
        Dim Drawing As String = Path.Combine(Path.GetTempPath(), "convert-" & Guid.NewGuid.ToString("N") & ".dwg")
        Dim oLine As New Polyline()
        Using db As New Database(True, True)
            oLine.AddVertexAt(0, New Point2d(0, 0), 0, 0, 0)
            oLine.AddVertexAt(1, New Point2d(10, 0), 0, 0, 0)
            Using tr As Transaction = db.TransactionManager.StartTransaction()
                CType(tr.GetObject(db.CurrentSpaceId, OpenMode.ForWrite), BlockTableRecord).AppendEntity(oLine)
                tr.AddNewlyCreatedDBObject(oLine, True)
                tr.Commit()
            End Using
            db.SaveAs(Drawing, DwgVersion.Current)
        End Using
        Dim oHost As New AcadHost.Host(New StringReader(oLine.Handle.ToString() & vbLf & vbLf), New StringWriter())
        oHost.Start({GetType(HyDrawCAD_ConvertToHydraw.FConvertToHydraw).Assembly.Location}, Drawing)
        BehindTheCheck(GetType(HyDrawCAD_ConvertToHydraw.ConvertToHydrawCommand), "ShowConvertToHydraw")
        Dim oForm As Form = System.Windows.Forms.Application.OpenForms.OfType(Of HyDrawCAD_ConvertToHydraw.FConvertToHydraw).Single()
        CType(oForm.Controls.Find("Btn_SelCon", True)(0), Button).PerformClick()
        CType(oForm.Controls.Find("Btn_ConvertCon", True)(0), Button).PerformClick()
        Dim oDoc As Document = Application.DocumentManager.MdiActiveDocument
        Assert.Equal(1, HyDrawCAD_Connections.ConnectionsManager.GetAllConnections(oDoc).Count)
        oForm.Close()
        oHost.Stop()
    End Sub
End Class

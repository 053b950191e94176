' Tests the convert dialog on plain geometry. Each test saves a drawing under a unique temporary
' name, starts the host on that file, and queues typed handles as the answers to the dialog's
' selection prompts. BehindTheCheck opens the form from the command type and the member name. The
' test then finds the form among the open WinForms forms and presses its buttons by control name.
' The typed script needs one handle list, ended by an empty line, for each Btn_SelCon press, in
' the same order as the presses.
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
        ' The "N" format gives 32 hex digits without hyphens, so each run writes its own file.
        Dim Drawing As String = Path.Combine(Path.GetTempPath(), "convert-" & Guid.NewGuid.ToString("N") & ".dwg")
        Dim oLine As New Polyline()
        ' True builds a default drawing, so CurrentSpaceId refers to model space, where the entity
        ' is appended.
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
        ' The polyline's handle and then an empty line make up the single selection that
        ' Btn_SelCon reads.
        Dim oHost As New AcadHost.Host(New StringReader(oLine.Handle.ToString() & vbLf & vbLf), New StringWriter())
        oHost.Start({GetType(HyDrawCAD_ConvertToHydraw.FConvertToHydraw).Assembly.Location}, Drawing)
        BehindTheCheck(GetType(HyDrawCAD_ConvertToHydraw.ConvertToHydrawCommand), "ShowConvertToHydraw")
        ' Single fails unless exactly one convert dialog is open, so a dialog left open by another
        ' test would break this one.
        Dim oForm As Form = System.Windows.Forms.Application.OpenForms.OfType(Of HyDrawCAD_ConvertToHydraw.FConvertToHydraw).Single()
        ' Passing True to Find also searches nested containers, so the button is found wherever it
        ' sits on the form.
        CType(oForm.Controls.Find("Btn_SelCon", True)(0), Button).PerformClick()
        CType(oForm.Controls.Find("Btn_ConvertCon", True)(0), Button).PerformClick()
        Dim oDoc As Document = Application.DocumentManager.MdiActiveDocument
        ' Exactly one connection must exist once the plain polyline has been converted.
        Assert.Equal(1, HyDrawCAD_Connections.ConnectionsManager.GetAllConnections(oDoc).Count)
        oForm.Close()
        oHost.Stop()
    End Sub
    <Fact>
    Public Sub ConvertConnection_AConnectionLineBeforeALineAndAJumper_TakesTheJumperArc()
        Dim Drawing As String = Path.Combine(Path.GetTempPath(), "convert-" & Guid.NewGuid.ToString("N") & ".dwg")
        Dim oPline As New Polyline()
        Dim oLine As New Line(New Point3d(10, 0, 0), New Point3d(20, 0, 0))
        ' Centre (21,0), radius 1, angles 0 to π: the arc runs from (22,0) to (20,0), so it meets
        ' the line's end at x = 20.
        Dim oArc As New Arc(New Point3d(21, 0, 0), 1, 0, Math.PI)
        Using db As New Database(True, True)
            oPline.AddVertexAt(0, New Point2d(0, 5), 0, 0, 0)
            oPline.AddVertexAt(1, New Point2d(10, 5), 0, 0, 0)
            Using tr As Transaction = db.TransactionManager.StartTransaction()
                For Each oEnt As Entity In {oPline, oLine, oArc}
                    CType(tr.GetObject(db.CurrentSpaceId, OpenMode.ForWrite), BlockTableRecord).AppendEntity(oEnt)
                    tr.AddNewlyCreatedDBObject(oEnt, True)
                Next
                tr.Commit()
            End Using
            db.SaveAs(Drawing, DwgVersion.Current)
        End Using
        ' The polyline is converted first; the second selection holds that connection line, the line and the arc.
        Dim Typed As String = oPline.Handle.ToString() & vbLf & vbLf & oPline.Handle.ToString() & vbLf & oLine.Handle.ToString() & vbLf & oArc.Handle.ToString() & vbLf & vbLf
        Dim oHost As New AcadHost.Host(New StringReader(Typed), New StringWriter())
        oHost.Start({GetType(HyDrawCAD_ConvertToHydraw.FConvertToHydraw).Assembly.Location}, Drawing)
        BehindTheCheck(GetType(HyDrawCAD_ConvertToHydraw.ConvertToHydrawCommand), "ShowConvertToHydraw")
        Dim oForm As Form = System.Windows.Forms.Application.OpenForms.OfType(Of HyDrawCAD_ConvertToHydraw.FConvertToHydraw).Single()
        ' The first round converts the polyline. The second selects that connection, the line and
        ' the arc, matching the typed script.
        For i As Integer = 1 To 2
            CType(oForm.Controls.Find("Btn_SelCon", True)(0), Button).PerformClick()
            CType(oForm.Controls.Find("Btn_ConvertCon", True)(0), Button).PerformClick()
        Next
        Dim oDb As Database = Application.DocumentManager.MdiActiveDocument.Database
        Using tr As Transaction = oDb.TransactionManager.StartTransaction()
            Dim oSpace As BlockTableRecord = tr.GetObject(oDb.CurrentSpaceId, OpenMode.ForRead)
            ' The test passes only if no Arc is left in the current space after the second
            ' conversion.
            Assert.DoesNotContain(oSpace.Cast(Of ObjectId), Function(id) TypeOf tr.GetObject(id, OpenMode.ForRead) Is Arc)
        End Using
        oForm.Close()
        oHost.Stop()
    End Sub
End Class

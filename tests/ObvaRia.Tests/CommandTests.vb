Imports System.IO
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Xunit

''' <summary>The core's commands typed in the AutoCAD stand-in's host on a drawing of two valve symbols.</summary>
Public Class CommandTests
    Private Shared ReadOnly PlugIn As String = Path.Combine(Path.GetDirectoryName(GetType(CommandTests).Assembly.Location), "ObvaRia.dll")

    ''' <summary>Saves a drawing with two valve symbols at 0,0 and 20,0 and returns their handles.</summary>
    Private Shared Function TwoValves(ByVal DrawingPath As String) As String()
        Dim ValveHandles As New List(Of String)
        Using db As New Database(True, True)
            Using tr As Transaction = db.TransactionManager.StartTransaction()
                Dim oRegApps As RegAppTable = CType(tr.GetObject(db.RegAppTableId, OpenMode.ForWrite), RegAppTable)
                Dim oRegApp As New RegAppTableRecord With {.Name = "VESTHyDraw"}
                oRegApps.Add(oRegApp)
                tr.AddNewlyCreatedDBObject(oRegApp, True)
                Dim bt As BlockTable = CType(tr.GetObject(db.BlockTableId, OpenMode.ForWrite), BlockTable)
                Dim oValve As New BlockTableRecord With {.Name = "Valve"}
                bt.Add(oValve)
                tr.AddNewlyCreatedDBObject(oValve, True)
                oValve.AppendEntity(New Line(New Point3d(-5, 0, 0), New Point3d(5, 0, 0)))
                Dim ms As BlockTableRecord = CType(tr.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForWrite), BlockTableRecord)
                For Each X As Double In {0, 20}
                    Dim oRef As New BlockReference(New Point3d(X, 0, 0), oValve.ObjectId)
                    ms.AppendEntity(oRef)
                    tr.AddNewlyCreatedDBObject(oRef, True)
                    oRef.XData = SymbolPropertyTests.HyDrawXData("Valve")
                    ValveHandles.Add(oRef.Handle.ToString())
                Next
                tr.Commit()
            End Using
            db.SaveAs(DrawingPath, DwgVersion.Current)
        End Using
        Return ValveHandles.ToArray()
    End Function

    ''' <summary>Runs the host on the drawing with the typed lines, saves it and returns the handles of the
    ''' block references left in model space.</summary>
    Private Shared Function RunAndReadBack(ByVal DrawingPath As String, ByVal Typed As String) As String()
        Dim Saved As String = DrawingPath & ".saved.dwg"
        Dim oHost As New AcadHost.Host(New StringReader(Typed & vbLf & "SAVE " & Saved & vbLf), New StringWriter())
        oHost.Start({PlugIn}, DrawingPath)
        oHost.Run()
        oHost.Stop()
        Using db As New Database(False, True)
            db.ReadDwgFile(Saved, FileShare.Read, True, "")
            Using tr As Transaction = db.TransactionManager.StartTransaction()
                Dim bt As BlockTable = CType(tr.GetObject(db.BlockTableId, OpenMode.ForRead), BlockTable)
                Dim ms As BlockTableRecord = CType(tr.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForRead), BlockTableRecord)
                Return ms.Cast(Of ObjectId)().Select(Function(id) tr.GetObject(id, OpenMode.ForRead)).OfType(Of BlockReference)().Select(Function(r) r.Handle.ToString()).ToArray()
            End Using
        End Using
    End Function

    <Fact>
    Public Sub DeleteSymbolErasesTheSelectedSymbolOnly()
        Dim DrawingPath As String = Path.Combine(Path.GetTempPath(), "obvaria-delete.dwg")
        Dim Valves As String() = TwoValves(DrawingPath)
        Dim Left As String() = RunAndReadBack(DrawingPath, "DeleteSymbol" & vbLf & Valves(0) & vbLf)
        Assert.Equal({Valves(1)}, Left)
    End Sub
End Class

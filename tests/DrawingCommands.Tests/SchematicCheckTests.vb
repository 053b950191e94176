' Runs the schematic check form against three unconnected valves plus connections built by hand,
' then inspects the report grids and the error-dot block references left in the drawing. Each test
' first commits its extra geometry in one transaction, turning a polyline into a connection, then
' opens the form through BehindTheCheck and finds it as the single open SchematicCheck form.
' Controls.Find searches nested user controls, so the component grid and the connection grid are
' told apart only by the name of their parent control. Every test closes the form at its end,
' since the next one looks it up with Single.
Imports System.Windows.Forms
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Xunit

''' <summary>021's schematic check, opened by HyDrawSchematicCheck behind its licence check, on three valves with no model whose ports are not connected.</summary>
Public Class SchematicCheckTests
    ''' <summary>A loose connection beside them gets error dots at its ends, at the size of the ports' dots (the
    ''' millimetre dot scaled as the valves are, 0.03937 in a new, inch drawing).</summary>
    <Fact>
    Public Sub Run_ReportsTheUnconnectedPorts()
        Dim oIds As ObjectIdCollection = ItemIDTests.ThreeValves()
        Dim oDoc As Autodesk.AutoCAD.ApplicationServices.Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Using tr As Transaction = oDoc.Database.TransactionManager.StartTransaction()
            Dim oLine As New Polyline
            ' The polyline runs from (0,5) to (2,5) and touches no port, so both ends are loose;
            ' the end at (2,5) is the one the dot assertion looks for.
            oLine.AddVertexAt(0, New Point2d(0, 5), 0, 0, 0)
            oLine.AddVertexAt(1, New Point2d(2, 5), 0, 0, 0)
            CType(tr.GetObject(oDoc.Database.CurrentSpaceId, OpenMode.ForWrite), BlockTableRecord).AppendEntity(oLine)
            tr.AddNewlyCreatedDBObject(oLine, True)
            ' The conversion happens inside the same transaction before Commit, so the check sees
            ' a Hose connection of the Hydraulic type rather than a bare polyline.
            Call New HyDrawCAD_Connections.CreateConnection().ChangePolylineToConnector(oDoc, tr, oLine, "Hose", "Hydraulic")
            tr.Commit()
        End Using
        BehindTheCheck(GetType(HyDrawCAD_SchematicCheck.SchematicCheckCommand), "ShowSchematicCheck")
        Dim oForm As Form = System.Windows.Forms.Application.OpenForms.OfType(Of HyDrawCAD_SchematicCheck.SchematicCheck).Single()
        Dim ErrorDot As String = IO.Path.Combine(My.Application.Info.DirectoryPath, "ErrorDot.dwg") ' beside the started program
        ' The file is copied over any existing one, and the copy is removed in Finally so that a
        ' failing Run leaves nothing behind.
        IO.File.Copy(IO.Path.Combine(IO.Path.GetDirectoryName(GetType(SchematicCheckTests).Assembly.Location), "ErrorDot.dwg"), ErrorDot, True)
        Try
            CType(oForm.Controls.Find("BtnRun", True)(0), Button).PerformClick()
        Finally
            IO.File.Delete(ErrorDot)
        End Try
        Dim oReport As DataGridView = oForm.Controls.Find("ComponentsUC", True)(0).Controls.Find("ShowReportDatagrid", True)(0)
        ' The second column of the first row holds every finding for one symbol, joined by commas:
        ' the missing model code, then ports P and T.
        Assert.Equal("Model code missing,P Is not connected,T Is not connected", oReport.Rows(0).Cells(1).Value)
        oForm.Close()
        Using tr As Transaction = oDoc.Database.TransactionManager.StartTransaction()
            ' Error dots are found by block name among every entity of the current space, read in
            ' a fresh transaction after the form has closed.
            Dim Dots As BlockReference() = CType(tr.GetObject(oDoc.Database.CurrentSpaceId, OpenMode.ForRead), BlockTableRecord).Cast(Of ObjectId)().
                Select(Function(id) tr.GetObject(id, OpenMode.ForRead)).OfType(Of BlockReference)().Where(Function(r) r.Name = "SchematicCheckErrorDot").ToArray()
            Assert.Contains(Dots, Function(d) d.Position = New Point3d(2, 5, 0))
            ' Each dot's X scale is compared with the first valve's to six decimal places, so a
            ' rounding difference in the scaled factor does not fail the test.
            Assert.All(Dots, Sub(d) Assert.Equal(CType(tr.GetObject(oIds(0), OpenMode.ForRead), BlockReference).ScaleFactors.X, d.ScaleFactors.X, 6))
        End Using
    End Sub

    ''' <summary>A loose connection whose last segment, carried on as a line, would meet the first one's line at the
    ''' mirror of its end vertex (2 against -2) is reported hanging, and not as crossing itself.</summary>
    <Fact>
    Public Sub Run_ConnectionThatDoesNotCrossItselfIsOnlyHanging()
        ItemIDTests.ThreeValves()
        Dim oDoc As Autodesk.AutoCAD.ApplicationServices.Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Using tr As Transaction = oDoc.Database.TransactionManager.StartTransaction()
            Dim oLine As New Polyline
            ' The first segment lies on y=100. The last runs from (-3,99) to (7,101) and rises 2
            ' over 10, so carried back it reaches y=100 at x = -3 + 1/0.2 = 2. The first segment
            ' ends at x=-2, so the two segments never actually meet.
            For Each oPoint As Point2d In {New Point2d(-6, 100), New Point2d(-2, 100), New Point2d(-3, 99), New Point2d(7, 101)}
                ' Appending at NumberOfVertices keeps the vertices in the order they are listed.
                oLine.AddVertexAt(oLine.NumberOfVertices, oPoint, 0, 0, 0)
            Next
            CType(tr.GetObject(oDoc.Database.CurrentSpaceId, OpenMode.ForWrite), BlockTableRecord).AppendEntity(oLine)
            tr.AddNewlyCreatedDBObject(oLine, True)
            Call New HyDrawCAD_Connections.CreateConnection().ChangePolylineToConnector(oDoc, tr, oLine, "Hose", "Hydraulic")
            tr.Commit()
        End Using
        BehindTheCheck(GetType(HyDrawCAD_SchematicCheck.SchematicCheckCommand), "ShowSchematicCheck")
        Dim oForm As Form = System.Windows.Forms.Application.OpenForms.OfType(Of HyDrawCAD_SchematicCheck.SchematicCheck).Single()
        CType(oForm.Controls.Find("BtnRun", True)(0), Button).PerformClick()
        ' This test reads the connection grid rather than the component grid, and expects its
        ' first row to report only the hanging connection.
        Dim oReport As DataGridView = oForm.Controls.Find("ConUC", True)(0).Controls.Find("ShowReportDatagrid", True)(0)
        Assert.Equal("Hanging connection", oReport.Rows(0).Cells(1).Value)
        oForm.Close()
    End Sub

    ''' <summary>With Zoom on, choosing a loose connection on a locked layer zooms to it; thickening it fails on the layer,
    ''' and the drawing's lock is still released.</summary>
    <Fact>
    Public Sub ChoosingAConnectionOnALockedLayerReleasesTheDrawing()
        ItemIDTests.ThreeValves()
        Dim oDoc As Autodesk.AutoCAD.ApplicationServices.Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Using tr As Transaction = oDoc.Database.TransactionManager.StartTransaction()
            Dim oLayer As New LayerTableRecord With {.Name = "Locked", .IsLocked = True}
            CType(tr.GetObject(oDoc.Database.LayerTableId, OpenMode.ForWrite), LayerTable).Add(oLayer)
            tr.AddNewlyCreatedDBObject(oLayer, True)
            Dim oLine As New Polyline
            oLine.AddVertexAt(0, New Point2d(0, 5), 0, 0, 0)
            oLine.AddVertexAt(1, New Point2d(2, 5), 0, 0, 0)
            CType(tr.GetObject(oDoc.Database.CurrentSpaceId, OpenMode.ForWrite), BlockTableRecord).AppendEntity(oLine)
            tr.AddNewlyCreatedDBObject(oLine, True)
            Call New HyDrawCAD_Connections.CreateConnection().ChangePolylineToConnector(oDoc, tr, oLine, "Hose", "Hydraulic")
            ' The connection moves onto the locked layer only after ChangePolylineToConnector, so
            ' the conversion itself runs on the current layer.
            oLine.Layer = "Locked"
            tr.Commit()
        End Using
        BehindTheCheck(GetType(HyDrawCAD_SchematicCheck.SchematicCheckCommand), "ShowSchematicCheck")
        Dim oForm As Form = System.Windows.Forms.Application.OpenForms.OfType(Of HyDrawCAD_SchematicCheck.SchematicCheck).Single()
        Dim oZoom As CheckBox = oForm.Controls.Find("chkZoom", True)(0)
        oZoom.Checked = True
        Try
            CType(oForm.Controls.Find("BtnRun", True)(0), Button).PerformClick()
            Dim oReport As DataGridView = oForm.Controls.Find("ConUC", True)(0).Controls.Find("ShowReportDatagrid", True)(0)
            ' Setting CurrentCell selects the row the way a user would, and the form's selection
            ' handling runs before the next line.
            oReport.CurrentCell = oReport.Rows(0).Cells(1)
            ' LockCount is a private field of Document, read by reflection. Zero means every
            ' document lock taken during the selection was released even though thickening failed.
            Assert.Equal(0, CInt(GetType(Autodesk.AutoCAD.ApplicationServices.Document).GetField("LockCount", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(oDoc)))
        Finally
            ' Zoom is unticked and the form closed in Finally, so a failed assertion does not
            ' leave either state for the next test's Single lookup.
            oZoom.Checked = False
            oForm.Close()
        End Try
    End Sub

    ''' <summary>A valve left alone in its stack (its partner restacked elsewhere) fails its own port check; the two
    ''' valves after it are still checked and reported.</summary>
    <Fact>
    Public Sub Run_ChecksTheSymbolsAfterOneThatFails()
        Dim oIds As ObjectIdCollection = ItemIDTests.ThreeValves()
        Dim oDoc As Autodesk.AutoCAD.ApplicationServices.Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Using tr As Transaction = oDoc.Database.TransactionManager.StartTransaction()
            Dim oRegApps As RegAppTable = tr.GetObject(oDoc.Database.RegAppTableId, OpenMode.ForWrite)
            ' The StackData application has to be registered in the RegApp table before XData
            ' naming it can be attached to an entity.
            If Not oRegApps.Has("StackData") Then oRegApps.Add(New RegAppTableRecord With {.Name = "StackData"})
            ' The first valve gets a 1070 integer of 1 and a 1000 string holding its own handle,
            ' written as the decimal Handle.Value.
            tr.GetObject(oIds(0), OpenMode.ForWrite).XData = New ResultBuffer(New TypedValue(1001, "StackData"), New TypedValue(1070, 1), New TypedValue(1000, oIds(0).Handle.Value.ToString()))
            tr.Commit()
        End Using
        BehindTheCheck(GetType(HyDrawCAD_SchematicCheck.SchematicCheckCommand), "ShowSchematicCheck")
        Dim oForm As Form = System.Windows.Forms.Application.OpenForms.OfType(Of HyDrawCAD_SchematicCheck.SchematicCheck).Single()
        CType(oForm.Controls.Find("BtnRun", True)(0), Button).PerformClick()
        Dim oReport As DataGridView = oForm.Controls.Find("ComponentsUC", True)(0).Controls.Find("ShowReportDatagrid", True)(0)
        ' The count is two rather than three. Appending an empty string turns a Nothing cell into
        ' an empty string, so StartsWith does not throw on rows without a value.
        Assert.Equal(2, oReport.Rows.Cast(Of DataGridViewRow)().Count(Function(r) CStr(r.Cells(1).Value & "").StartsWith("Model code missing")))
        oForm.Close()
    End Sub
End Class

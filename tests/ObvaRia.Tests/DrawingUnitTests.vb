' Checks that RELIEF_VALVE.dwg comes in at the same width whether it is inserted as a block or
' exploded, once for each drawing unit. For metric and then imperial, the test writes the unit
' into the settings file and starts a host with no drawing. It then inserts the symbol both ways
' and measures the polyline widths in the current space. The settings read before the loop are
' saved back in Finally, so the earlier unit is restored even after a failure.
Imports System.IO
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports HyDrawCAD2024_Utility
Imports Xunit

''' <summary>
''' The drawing-unit rule of the inserts: a library symbol comes in at one size in a drawing, whichever palette
''' places it (the Library Explorer's block insert, the manage palettes' exploded one): at the library's size in a
''' metric drawing, at Round(1/25.4, 6) of it in an inch drawing.
''' </summary>
Public Class DrawingUnitTests
    Private Shared ReadOnly PlugIn As String = Path.Combine(Path.GetDirectoryName(GetType(DrawingUnitTests).Assembly.Location), "ObvaRia.dll")
    Private Shared ReadOnly Library As String = Path.Combine(Path.GetDirectoryName(PlugIn), "HyDrawLibrary")
    Private Shared ReadOnly Valves As String = Path.Combine(Library, "Symbols", "Hydraulic Symbols", "Symbols", "Valves", "Valvesdwg")

    <Fact>
    Public Sub ALibrarySymbolComesInAtOneSizePerDrawingWhicheverPalettePlacesIt()
        Dim oPaths As New CUtility With {.DataPath = Path.Combine(Library, "Data"), .SymbolLibraryPath = Path.Combine(Library, "Symbols"), .SubSystemDataPath = Path.Combine(Library, "SubSystems")}
        Dim Before As Settings = CUtility.ReadData(Nothing)
        Try
            For Each Unit As Settings.EnumUnitType In {Settings.EnumUnitType.kMetric, Settings.EnumUnitType.kImperial}
                Dim oSettings As Settings = CUtility.ReadData(Nothing) ' the unit of new drawings, in the settings file
                oSettings.DrawingUnit = Unit
                CUtility.SaveData(oSettings, Nothing)
                Dim oHost As New AcadHost.Host(New StringReader(""), New StringWriter())
                ' A host is started for each unit so that its new drawing takes the unit just
                ' saved.
                oHost.Start({PlugIn}, Nothing)
                Dim Widths As New List(Of Double)
                For Each Exploded As Boolean In {False, True}
                    Dim oInsert As New ObvaRia.CInsertSymbol With {.AskInsertionPoint = False, .DataLibrary = "Hydraulic Symbols", .SymbolType = "Hydraulic",
                        .ComponentType = "Valve", .DrawingName = "RELIEF_VALVE.dwg", .DrawingFolderPath = Valves}
                    Dim Id As ObjectId, Message As String = ""
                    ' Each placement must succeed; on failure the assertion shows the Message the
                    ' insert returned.
                    Assert.True(If(Exploded, oInsert.InsertExplodedSymbol(Id, Message, True), oInsert.InsertSymbol(Id, Message, CType(4, Settings.ESymbolSource), "Hydraulic Symbols")), Message)
                Next
                Dim db As Database = Core.Application.DocumentManager.MdiActiveDocument.Database
                Using tr As Transaction = db.TransactionManager.StartTransaction()
                    For Each oEntity As Entity In CType(tr.GetObject(db.CurrentSpaceId, OpenMode.ForRead), BlockTableRecord).Cast(Of ObjectId)().Select(Function(i) tr.GetObject(i, OpenMode.ForRead))
                        Dim oReference As BlockReference = TryCast(oEntity, BlockReference)
                        ' An exploded insert leaves its polyline directly in the space, so its
                        ' width is measured as it stands.
                        If TypeOf oEntity Is Polyline Then Widths.Add(oEntity.GeometricExtents.MaxPoint.X - oEntity.GeometricExtents.MinPoint.X)
                        If oReference IsNot Nothing AndAlso oReference.Name.Length > 30 Then ' the valve's block (GUID name), not a port
                            ' For the block insert, the single polyline in the definition is
                            ' measured and multiplied by the reference's X scale to give its width
                            ' in the drawing.
                            Dim oBody As Entity = CType(tr.GetObject(oReference.BlockTableRecord, OpenMode.ForRead), BlockTableRecord).Cast(Of ObjectId)().Select(Function(i) CType(tr.GetObject(i, OpenMode.ForRead), Entity)).OfType(Of Polyline)().Single()
                            Widths.Add((oBody.GeometricExtents.MaxPoint.X - oBody.GeometricExtents.MinPoint.X) * oReference.ScaleFactors.X)
                        End If
                    Next
                End Using
                oHost.Stop()
                ' Metric expects 10; imperial expects 10 × Round(1/25.4, 6) = 10 × 0.03937 =
                ' 0.3937.
                Dim Expected As Double = If(Unit = Settings.EnumUnitType.kImperial, 10 * Math.Round(1 / 25.4, 6), 10)
                ' One width per placement; any extra polyline or GUID-named block in the space
                ' would make this fail.
                Assert.Equal(2, Widths.Count)
                ' Widths are compared to 6 decimal places.
                Assert.All(Widths, Sub(w) Assert.Equal(Expected, w, 6))
            Next
        Finally
            CUtility.SaveData(Before, Nothing)
        End Try
    End Sub
End Class

' Checks the stack commands on block references whose stack records are written by hand. One test
' saves a stacked pair to a temporary drawing, opens it in a host loaded with the GarreNix
' assembly, and types UnStack. The other builds a column of symbols in the host's active drawing
' and calls StackSymAfterErase directly. Both then read the result from every member's XData,
' reaching each member through handles taken before the command ran.
Imports System.IO
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Xunit

''' <summary>The stack commands typed in the AutoCAD stand-in's host on a drawing made here.</summary>
Public Class StackTests
    ''' <summary>Two symbols stacked on top of each other: each holds the StackData record (both
    ''' symbolHandles as decimal text, the side as 1070) and its FlipAndRotate stack position.</summary>
    Private Shared Function StackedPair(ByVal db As Database) As ObjectId()
        ' Builds a VALVE block holding one 10-by-10 line and two references to it, at Y 0 and Y
        ' 20, and returns their ids in insertion order; every later step indexes into this order.
        Dim ids As New List(Of ObjectId)
        Using tr As Transaction = db.TransactionManager.StartTransaction()
            Dim bt As BlockTable = tr.GetObject(db.BlockTableId, OpenMode.ForWrite)
            Dim block As New BlockTableRecord With {.Name = "VALVE"}
            bt.Add(block)
            block.AppendEntity(New Line(New Point3d(0, 0, 0), New Point3d(10, 10, 0)))
            Dim ms As BlockTableRecord = tr.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
            ' Both application names are registered before any XData names them, because AutoCAD
            ' rejects XData whose application is missing from the RegApp table.
            Dim rat As RegAppTable = tr.GetObject(db.RegAppTableId, OpenMode.ForWrite)
            For Each app As String In {"StackData", "FlipAndRotate"}
                rat.Add(New RegAppTableRecord With {.Name = app})
            Next
            For i As Integer = 0 To 1
                ids.Add(ms.AppendEntity(New BlockReference(New Point3d(0, 20 * i, 0), block.ObjectId)))
            Next
            For i As Integer = 0 To 1
                Dim blk As BlockReference = tr.GetObject(ids(i), OpenMode.ForWrite)
                ' Each member's StackData lists both handles in insertion order, so either member
                ' leads to the whole pair; the closing 1070 value is the side.
                blk.XData = New ResultBuffer(New TypedValue(DxfCode.ExtendedDataRegAppName, "StackData"),
                    New TypedValue(DxfCode.ExtendedDataAsciiString, ids(0).Handle.Value.ToString),
                    New TypedValue(DxfCode.ExtendedDataAsciiString, ids(1).Handle.Value.ToString),
                    New TypedValue(DxfCode.ExtendedDataInteger16, CShort(1)))
                ' Setting XData for FlipAndRotate leaves the StackData section just written in
                ' place; its last short is the stack position, 1 for the first reference and 2 for
                ' the second.
                blk.XData = New ResultBuffer(New TypedValue(DxfCode.ExtendedDataRegAppName, "FlipAndRotate"),
                    New TypedValue(DxfCode.ExtendedDataReal, 0.0), New TypedValue(DxfCode.ExtendedDataReal, 0.0),
                    New TypedValue(DxfCode.ExtendedDataReal, 0.0), New TypedValue(DxfCode.ExtendedDataInteger16, CShort(i + 1)))
            Next
            tr.Commit()
        End Using
        Return ids.ToArray()
    End Function

    <Fact>
    Public Sub UnStack_PickedMemberClearsTheStackRecordOfEveryMemberAndResetsItsPosition()
        Dim drawing As String = Path.Combine(Path.GetTempPath(), "garrenix-stacked.dwg")
        Dim symbolHandles As Handle()
        Using made As New Database(True, True)
            ' Handles are kept rather than ObjectIds, because the ids belong to this in-memory
            ' database and must be looked up again in the drawing the host opens.
            symbolHandles = StackedPair(made).Select(Function(i) i.Handle).ToArray()
            made.SaveAs(drawing, DwgVersion.Current)
        End Using
        ' The pick is typed as Handle.ToString, the hex form, while the stack record holds
        ' Handle.Value in decimal; only the second symbol is picked, yet both must lose their
        ' record.
        Dim host As New AcadHost.Host(New StringReader("UnStack" & vbLf & symbolHandles(1).ToString & vbLf), New StringWriter())
        host.Start({GetType(GarreNix.AutoStack).Assembly.Location}, drawing)
        host.Run()
        Dim db As Database = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Database
        ' Maps each saved handle to the id it has in the drawing the host opened; False asks for
        ' an existing id, not a new one.
        Dim ids As ObjectId() = symbolHandles.Select(Function(h) db.GetObjectId(False, h, 0)).ToArray()
        Using tr As Transaction = db.TransactionManager.StartTransaction()
            For Each id As ObjectId In ids
                Dim blk As BlockReference = tr.GetObject(id, OpenMode.ForRead)
                Assert.Null(blk.GetXDataForApplication("StackData"))
                ' The position sits in the last value of the FlipAndRotate record, where
                ' StackedPair wrote 1 or 2, and must now read 0 on both members.
                Assert.Equal(CShort(0), blk.GetXDataForApplication("FlipAndRotate").AsArray().Last().Value)
            Next
        End Using
    End Sub

    <Fact>
    Public Sub StackSymAfterErase_RestacksTheSymbolsInOrderAndRecordsTheStackOnEach()
        ' With empty input and no assembly or drawing, the host only supplies an active database,
        ' and the stacking method is called directly below.
        Dim host As New AcadHost.Host(New StringReader(""), New StringWriter())
        host.Start({}, Nothing)
        Dim db As Database = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Database
        Dim ids As New ObjectIdCollection
        Using tr As Transaction = db.TransactionManager.StartTransaction()
            Dim rat As RegAppTable = tr.GetObject(db.RegAppTableId, OpenMode.ForWrite)
            ' The VESTHyDraw record carries each symbol's properties as XML in one binary chunk
            ' (code 1004), here only a ComponentType of Valve.
            rat.Add(New RegAppTableRecord With {.Name = "VESTHyDraw"})
            Dim bt As BlockTable = tr.GetObject(db.BlockTableId, OpenMode.ForWrite)
            Dim block As New BlockTableRecord With {.Name = "VALVE"}
            bt.Add(block)
            block.AppendEntity(New Line(New Point3d(0, 0, 0), New Point3d(10, 10, 0)))
            Dim ms As BlockTableRecord = tr.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
            Dim Xml As String = "<Properties><Property InternalName=""ComponentType"" Value=""Valve"" /></Properties>"
            ' Out of order and apart: the column at x = 0 holds them at y = 60, 0 and 30.
            For Each y As Double In {60, 0, 30}
                Dim blk As New BlockReference(New Point3d(0, y, 0), block.ObjectId)
                ids.Add(ms.AppendEntity(blk))
                blk.XData = New ResultBuffer(New TypedValue(DxfCode.ExtendedDataRegAppName, "VESTHyDraw"), New TypedValue(1004, Text.Encoding.UTF8.GetBytes(Xml)))
            Next
            tr.Commit()
        End Using
        GarreNix.AutoStack.StackSymAfterErase(ids, GarreNix.AutoStack.EnumStackSide.kTop)
        ' The top symbol stays; each one below is moved up against the one above it, in Y order.
        Dim expectedY As Double() = {60, 40, 50}
        Using tr As Transaction = db.TransactionManager.StartTransaction()
            For i As Integer = 0 To 2
                Dim blk As BlockReference = tr.GetObject(ids(i), OpenMode.ForRead)
                Assert.Equal(New Point3d(0, expectedY(i), 0), blk.Position)
                ' Code 1000 picks out the ASCII-string values; every symbol must list all three
                ' handles in insertion order, not in Y order.
                Dim members = blk.GetXDataForApplication("StackData").AsArray().Where(Function(v) v.TypeCode = 1000).Select(Function(v) CStr(v.Value)).ToArray()
                Assert.Equal(ids.Cast(Of ObjectId).Select(Function(id) id.Handle.Value.ToString).ToArray(), members)
            Next
        End Using
    End Sub
End Class

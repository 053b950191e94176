' Tests the ISO building-block palette in a hosted AutoCAD session. For each test, the constructor
' builds a separate library folder holding one block drawing and a picture beside it, then points
' the symbol library path at that folder. RunHost loads the plug-in and runs a callback before the
' typed lines are processed. The test uses that callback to build the palette by hand and to drop
' the block's list item on the drawing. The typed SAVE then writes the drawing, which is reopened
' to check the copied entities.
Imports System.Drawing
Imports System.IO
Imports System.Windows.Forms
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports HyDrawCAD_ISOBuildingBlocks
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The ISO building blocks in the AutoCAD host, on a library of one building block (a drawing of a line
''' and a circle with its picture) in "HyDraw Building Blocks\Valves" under the symbol library path.
''' </summary>
Public Class ISOBuildingBlocksTests
    ''' <summary>
    ''' Unique for each test instance, so tests never share block files.
    ''' </summary>
    Private ReadOnly Dir As String = Path.Combine(Path.GetTempPath(), "iso-blocks-" & Guid.NewGuid.ToString("N"))
    Private ReadOnly Block As String = Path.Combine(Dir, "HyDraw Building Blocks", "Valves", "CHECK.dwg")

    Public Sub New()
        Directory.CreateDirectory(Path.GetDirectoryName(Block))
        Using db As New Database(True, True)
            Using tr As Transaction = db.TransactionManager.StartTransaction()
                Dim bt As BlockTable = tr.GetObject(db.BlockTableId, OpenMode.ForRead)
                Dim ms As BlockTableRecord = tr.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
                For Each oEnt As Entity In {New Line(New Point3d(0, 0, 0), New Point3d(25.4, 0, 0)), New Circle(New Point3d(12.7, 0, 0), Vector3d.ZAxis, 5)}
                    ms.AppendEntity(oEnt)
                    tr.AddNewlyCreatedDBObject(oEnt, True)
                Next
                tr.Commit()
            End Using
            ' Database(True, True) builds a default drawing with no document, which is saved
            ' straight to the block path.
            db.SaveAs(Block, DwgVersion.Current)
        End Using
        Using bmp As New Bitmap(40, 20)
            Graphics.FromImage(bmp).Clear(Color.Black)
            ' The picture uses the drawing's name with .bmp.
            bmp.Save(Path.ChangeExtension(Block, ".bmp"))
        End Using
        Dim oUtility As New HyDrawCAD2024_Utility.CUtility
        oUtility.SymbolLibraryPath = Dir
    End Sub

    Private Function RunHost(ByVal Typed As String, ByVal BeforeRun As Action) As String
        Dim output As New StringWriter()
        Dim host As New AcadHost.Host(New StringReader(Typed), output)
        host.Start({GetType(VESTCommands).Assembly.Location}, Nothing)
        ' Runs after the plug-in is loaded and before any typed line is read.
        BeforeRun()
        host.Run()
        host.Stop()
        Return output.ToString()
    End Function

    ''' <summary>The palette the command builds after its licence check lists the block; a drop on the
    ''' drawing runs InsertISO, which copies the block's entities to the drop point.</summary>
    <Fact>
    Public Sub PaletteDropInsertsTheBuildingBlockAtTheDropPoint()
        Dim Saved As String = Path.Combine(Dir, "out.dwg")
        ' The command is typed first, then SAVE writes the drawing to Saved.
        Dim Output As String = RunHost("HyDrawISOBuildingBlocks" & vbLf & "SAVE " & Saved & vbLf,
            Sub()
                ISOBuilingBlocks.SetResourceManager(New VestLocalization.ResManager)
                Dim oPalette As New ISOBuilingBlocks
                Dim oSet As New HyDrawPaletteSet("ISO", Guid.NewGuid)
                oSet.Add("ISO", oPalette)
                oSet.Visible = True
                Dim oList As ListView = ISOBuilingBlocks.ObjISOUC.Controls.Find("ListViewISOBuildingBlocks", True)(0)
                Assert.EndsWith("Valves", ISOBuilingBlocks.ObjISOUC.Controls.Find("LblISOBuildingBlock", True)(0).Text)
                Assert.Equal({Block}, oList.Items.Cast(Of ListViewItem).Select(Function(i) CStr(i.Tag)).ToArray())
                Dim oData As New DataObject(GetType(ListViewItem).FullName, oList.Items(0))
                ' The drop is at screen position (100,-50); the test expects the block's origin to
                ' land at drawing point (100,50,0).
                ISOBuilingBlocks.ObjISOUC.OnDropSymbol(New DragEventArgs(oData, 0, 100, -50, DragDropEffects.All, DragDropEffects.Copy))
            End Sub)
        ' Nothing here shows that the typed command built no palette set of its own; the set in
        ' use is the one made in the callback.
        Assert.Null(VESTCommands.ISOBuilingBlocksPaletteSet)
        Assert.DoesNotContain("Error", Output)
        Using db As New Database(False, True)
            ' Database(False, True) starts empty and is filled from the saved drawing.
            db.ReadDwgFile(Saved, FileShare.Read, True, "")
            Using tr As Transaction = db.TransactionManager.StartTransaction()
                Dim bt As BlockTable = tr.GetObject(db.BlockTableId, OpenMode.ForRead)
                Dim ms As BlockTableRecord = tr.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForRead)
                Dim oEnts = ms.Cast(Of ObjectId).Select(Function(id) CType(tr.GetObject(id, OpenMode.ForRead), Entity)).ToList()
                ' Single requires exactly one line, so the block was copied once.
                Dim oLine As Line = oEnts.OfType(Of Line).Single()
                ' The line started at (0,0) in the block, so its start point shows where the copy
                ' was placed.
                Assert.Equal(New Point3d(100, 50, 0), oLine.StartPoint)
                Assert.Equal(1, oEnts.OfType(Of Circle).Count())
            End Using
        End Using
    End Sub
End Class

Imports System.IO
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Xunit

''' <summary>
''' The handler's repairs after MOVE, COPY and ERASE of library symbols. The stand-in has no such
''' commands, so each test raises the command's events on the document as the host does around a
''' command, and makes the command's change in between. The licence gate at the command's start
''' refuses here, so each test begins behind it: the cancel it queues is taken off.
''' </summary>
Public Class HandlerJobTests
    Private Shared ReadOnly Folder As String = Path.GetDirectoryName(GetType(HandlerJobTests).Assembly.Location)
    Private Shared ReadOnly Library As String = Path.Combine(Folder, "HyDrawLibrary")
    Private ReadOnly oDoc As Document
    Private ReadOnly Valve1, Valve2 As ObjectId

    ''' <summary>Two relief valves of the shipped library at 1,1 and 1,3, stacked.</summary>
    Public Sub New()
        Dim oUtility As New HyDrawCAD2024_Utility.CUtility
        oUtility.DataPath = Path.Combine(Library, "Data")
        oUtility.SymbolLibraryPath = Path.Combine(Library, "Symbols")
        EventHandlerTests.NewDrawing("", New StringWriter())
        oDoc = Application.DocumentManager.MdiActiveDocument
        Valve1 = InsertValve(1, 1)
        Valve2 = InsertValve(1, 3)
        Using tr As Transaction = oDoc.TransactionManager.StartTransaction()
            For Each oId As ObjectId In {Valve1, Valve2}
                CType(tr.GetObject(oId, OpenMode.ForWrite), Entity).XData = New ResultBuffer(New TypedValue(1001, "StackData"),
                    New TypedValue(1000, Valve1.Handle.Value.ToString()), New TypedValue(1000, Valve2.Handle.Value.ToString()))
            Next
            tr.Commit()
        End Using
    End Sub

    Private Shared Function InsertValve(ByVal X As Double, ByVal Y As Double) As ObjectId
        Dim oInsert As New ObvaRia.CInsertSymbol With {.AskInsertionPoint = False, .InsertPointX = X, .InsertPointY = Y,
            .DataLibrary = "Generic", .SymbolType = "Hydraulic", .ComponentType = "Valve", .DrawingName = "RELIEF_VALVE.dwg",
            .DrawingFolderPath = Path.Combine(Library, "Symbols", "Hydraulic Symbols", "Symbols", "Valves", "Valvesdwg")}
        Dim SymbolId As ObjectId, Message As String = ""
        Assert.True(oInsert.InsertSymbol(SymbolId, Message), Message)
        Return SymbolId
    End Function

    ''' <summary>Raises the command's start, takes off the licence gate's cancel, runs the change and ends the command.</summary>
    Private Sub RunCommand(ByVal Name As String, ByVal Change As Action(Of Transaction))
        oDoc.CommandInProgress = Name
        oDoc.RaiseCommand("WillStart", Name)
        While CommandLine.HasQueued
            CommandLine.ReadLine()
        End While
        Using tr As Transaction = oDoc.TransactionManager.StartTransaction()
            Change(tr)
            tr.Commit()
        End Using
        oDoc.CommandInProgress = ""
        oDoc.RaiseCommand("Ended", Name)
    End Sub

    Private Function Position(ByVal oId As ObjectId) As Point3d
        Using tr As Transaction = oDoc.TransactionManager.StartTransaction()
            Return CType(tr.GetObject(oId, OpenMode.ForRead), BlockReference).Position
        End Using
    End Function

    Private Function StackMembers(ByVal oId As ObjectId) As String()
        Using tr As Transaction = oDoc.TransactionManager.StartTransaction()
            Dim rb As ResultBuffer = tr.GetObject(oId, OpenMode.ForRead).GetXDataForApplication("StackData")
            If rb Is Nothing Then Return Nothing
            Return rb.AsArray().Where(Function(v) v.TypeCode = 1000).Select(Function(v) CStr(v.Value)).ToArray()
        End Using
    End Function

    <Fact>
    Public Sub MovingAStackedSymbolMovesTheRestOfItsStack()
        RunCommand("MOVE", Sub(tr) CType(tr.GetObject(Valve1, OpenMode.ForWrite), Entity).TransformBy(Matrix3d.Displacement(New Vector3d(5, 0, 0))))
        Assert.Equal(New Point3d(6, 1, 0), Position(Valve1))
        Assert.Equal(New Point3d(6, 3, 0), Position(Valve2))
    End Sub
    ''' <summary>A third valve on top of the stack (restacked from the top after an erase); the middle one is erased.</summary>
    <Fact>
    Public Sub ErasingAStackedSymbolRestacksTheRest()
        Dim Valve3 As ObjectId = InsertValve(1, 9)
        Using tr As Transaction = oDoc.TransactionManager.StartTransaction()
            For Each oId As ObjectId In {Valve1, Valve2, Valve3}
                CType(tr.GetObject(oId, OpenMode.ForWrite), Entity).XData = New ResultBuffer(New TypedValue(1001, "StackData"),
                    New TypedValue(1000, Valve1.Handle.Value.ToString()), New TypedValue(1000, Valve2.Handle.Value.ToString()),
                    New TypedValue(1000, Valve3.Handle.Value.ToString()), New TypedValue(1070, CShort(1)))
            Next
            tr.Commit()
        End Using
        RunCommand("ERASE", Sub(tr) tr.GetObject(Valve2, OpenMode.ForWrite).Erase())
        Assert.Equal(New Point3d(1, 9, 0), Position(Valve3))
        Assert.True(Position(Valve1).Y > 1)
        Assert.Equal({Valve1.Handle.Value.ToString(), Valve3.Handle.Value.ToString()}, StackMembers(Valve1))
    End Sub

    <Fact>
    Public Sub ACopyOfAStackedSymbolLeavesTheStack()
        Dim Copies As New IdMapping
        RunCommand("COPY", Sub(tr)
                               oDoc.Database.DeepCloneObjects(New ObjectIdCollection({Valve1}), oDoc.Database.CurrentSpaceId, Copies, False)
                               For Each oPair As IdPair In Copies
                                   If oPair.Key = Valve1 Then CType(tr.GetObject(oPair.Value, OpenMode.ForWrite), Entity).TransformBy(Matrix3d.Displacement(New Vector3d(5, 0, 0)))
                               Next
                           End Sub)
        Dim Copy As ObjectId = Copies(Valve1).Value
        Assert.Equal(New Point3d(6, 1, 0), Position(Copy))
        Assert.Null(StackMembers(Copy))
        Assert.Equal(2, StackMembers(Valve1).Length)
    End Sub
End Class


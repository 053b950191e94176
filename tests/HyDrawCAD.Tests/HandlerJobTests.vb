' Drives MOVE, COPY and ERASE through the shared host on relief valves inserted from the
' HyDrawLibrary folder beside the test assembly, then checks how stacked symbols are kept
' together. Each test gets a new drawing from EventHandlerTests.NewDrawing, plus two valves that
' share a StackData record. Typed lines go through Type, and positions and stack members are read
' back in transactions of their own once the session has ended.
Imports System.IO
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Xunit

''' <summary>
''' The handler's repairs after MOVE, COPY and ERASE of library symbols, typed in the host. The
''' licence gate at the command's start refuses here, so each test begins behind it: the cancel it
''' queues is taken off before the command's first prompt.
''' </summary>
Public Class HandlerJobTests
    ''' <summary>
    ''' The library is found beside the test assembly, so the symbol paths follow wherever the tests
    ''' are built.
    ''' </summary>
    Private Shared ReadOnly Folder As String = Path.GetDirectoryName(GetType(HandlerJobTests).Assembly.Location)
    Private Shared ReadOnly Library As String = Path.Combine(Folder, "HyDrawLibrary")
    Private ReadOnly oDoc As Document
    Private ReadOnly Valve1, Valve2 As ObjectId

    ''' <summary>Two relief valves of the shipped library at 1,1 and 1,3, stacked.</summary>
    Public Sub New()
        ' The data and symbol paths are set before the first insert, which reads from under
        ' Library.
        Dim oUtility As New HyDrawCAD2024_Utility.CUtility
        oUtility.DataPath = Path.Combine(Library, "Data")
        oUtility.SymbolLibraryPath = Path.Combine(Library, "Symbols")
        ' The session is empty: the drawing is only needed as the active document for the inserts.
        EventHandlerTests.NewDrawing("", New StringWriter())
        oDoc = Application.DocumentManager.MdiActiveDocument
        Valve1 = InsertValve(1, 1)
        Valve2 = InsertValve(1, 3)
        Using tr As Transaction = oDoc.TransactionManager.StartTransaction()
            For Each oId As ObjectId In {Valve1, Valve2}
                ' Both valves carry the same record, listing Valve1 then Valve2 as decimal handle
                ' text, with no side value.
                CType(tr.GetObject(oId, OpenMode.ForWrite), Entity).XData = New ResultBuffer(New TypedValue(1001, "StackData"),
                    New TypedValue(1000, Valve1.Handle.Value.ToString()), New TypedValue(1000, Valve2.Handle.Value.ToString()))
            Next
            tr.Commit()
        End Using
    End Sub

    ''' <summary>
    ''' Places RELIEF_VALVE.dwg at X,Y without a prompt; on failure InsertSymbol returns False and
    ''' its Message becomes the assertion text, and on success it fills SymbolId.
    ''' </summary>
    Private Shared Function InsertValve(ByVal X As Double, ByVal Y As Double) As ObjectId
        Dim oInsert As New ObvaRia.CInsertSymbol With {.AskInsertionPoint = False, .InsertPointX = X, .InsertPointY = Y,
            .DataLibrary = "Generic", .SymbolType = "Hydraulic", .ComponentType = "Valve", .DrawingName = "RELIEF_VALVE.dwg",
            .DrawingFolderPath = Path.Combine(Library, "Symbols", "Hydraulic Symbols", "Symbols", "Valves", "Valvesdwg")}
        Dim SymbolId As ObjectId, Message As String = ""
        Assert.True(oInsert.InsertSymbol(SymbolId, Message), Message)
        Return SymbolId
    End Function

    ''' <summary>Types the lines in the host, the licence gate's cancel taken off as each command starts.</summary>
    Private Sub Type(ByVal ParamArray Lines As String())
        AddHandler oDoc.CommandWillStart, AddressOf TakeOffCancel
        ' Lines are joined with line feeds and end with one, so the last line is answered too; an
        ' empty string answers a prompt with Enter.
        CommandLine.In = New StringReader(String.Join(vbLf, Lines) & vbLf)
        EventHandlerTests.Host.Run()
        ' The handler is removed once Run returns, so draining applies only to this session's
        ' commands.
        RemoveHandler oDoc.CommandWillStart, AddressOf TakeOffCancel
    End Sub

    Private Shared Sub TakeOffCancel(ByVal sender As Object, ByVal e As CommandEventArgs)
        While CommandLine.HasQueued
            CommandLine.ReadLine()
        End While
    End Sub

    Private Shared Function H(ByVal oId As ObjectId) As String
        ' Gives the hex handle, the form typed at a selection prompt, unlike the decimal
        ' Handle.Value text kept in stack records.
        Return oId.Handle.ToString()
    End Function

    Private Function Position(ByVal oId As ObjectId) As Point3d
        Using tr As Transaction = oDoc.TransactionManager.StartTransaction()
            ' Returning inside Using still disposes the transaction; nothing was written, so
            ' nothing is lost.
            Return CType(tr.GetObject(oId, OpenMode.ForRead), BlockReference).Position
        End Using
    End Function

    Private Function StackMembers(ByVal oId As ObjectId) As String()
        Using tr As Transaction = oDoc.TransactionManager.StartTransaction()
            Dim rb As ResultBuffer = tr.GetObject(oId, OpenMode.ForRead).GetXDataForApplication("StackData")
            ' Nothing means the symbol carries no StackData at all, as the copy test expects for
            ' the copy.
            If rb Is Nothing Then Return Nothing
            ' Only the 1000 values are handles; a 1070 side value is left out of the list.
            Return rb.AsArray().Where(Function(v) v.TypeCode = 1000).Select(Function(v) CStr(v.Value)).ToArray()
        End Using
    End Function

    <Fact>
    Public Sub MovingAStackedSymbolMovesTheRestOfItsStack()
        ' Selects Valve1 by handle, ends the selection with Enter, and moves from base 0,0 to 5,0,
        ' a shift of 5 in X.
        Type("MOVE", H(Valve1), "", "0,0", "5,0")
        Assert.Equal(New Point3d(6, 1, 0), Position(Valve1))
        ' Valve2 was never selected, yet it moves the same 5, from 1,3 to 6,3, because it shares
        ' Valve1's stack.
        Assert.Equal(New Point3d(6, 3, 0), Position(Valve2))
    End Sub
    ''' <summary>A third valve on top of the stack (restacked from the top after an erase); the middle one is erased.</summary>
    <Fact>
    Public Sub ErasingAStackedSymbolRestacksTheRest()
        ' At Y 9 the new valve is the topmost of the three, the one that stays in place when the
        ' stack is rebuilt from the top.
        Dim Valve3 As ObjectId = InsertValve(1, 9)
        Using tr As Transaction = oDoc.TransactionManager.StartTransaction()
            For Each oId As ObjectId In {Valve1, Valve2, Valve3}
                ' All three valves get one record with all three handles and side 1, replacing the
                ' two-member record from the constructor.
                CType(tr.GetObject(oId, OpenMode.ForWrite), Entity).XData = New ResultBuffer(New TypedValue(1001, "StackData"),
                    New TypedValue(1000, Valve1.Handle.Value.ToString()), New TypedValue(1000, Valve2.Handle.Value.ToString()),
                    New TypedValue(1000, Valve3.Handle.Value.ToString()), New TypedValue(1070, CShort(1)))
            Next
            tr.Commit()
        End Using
        Type("ERASE", H(Valve2), "")
        ' The topmost valve stays put and Valve1 below it is moved up, so its Y only has to exceed
        ' its starting 1.
        Assert.Equal(New Point3d(1, 9, 0), Position(Valve3))
        Assert.True(Position(Valve1).Y > 1)
        ' The erased handle is dropped from the survivors' record, and the remaining order is
        ' kept.
        Assert.Equal({Valve1.Handle.Value.ToString(), Valve3.Handle.Value.ToString()}, StackMembers(Valve1))
    End Sub

    <Fact>
    Public Sub ACopyOfAStackedSymbolLeavesTheStack()
        ' The final empty line ends COPY's repeated second-point prompt.
        Type("COPY", H(Valve1), "", "0,0", "5,0", "")
        Dim Copy As ObjectId
        Using tr As Transaction = oDoc.TransactionManager.StartTransaction()
            ' The copy is taken as the last BlockReference in the current space.
            Copy = CType(tr.GetObject(oDoc.Database.CurrentSpaceId, OpenMode.ForRead), BlockTableRecord).Cast(Of ObjectId)().Last(Function(id) TypeOf tr.GetObject(id, OpenMode.ForRead) Is BlockReference)
        End Using
        Assert.Equal(New Point3d(6, 1, 0), Position(Copy))
        Assert.Null(StackMembers(Copy))
        ' The original still lists both members after being copied.
        Assert.Equal(2, StackMembers(Valve1).Length)
    End Sub

    ''' <summary>A valve and its copy share one block definition; the valve is turned as a stack: the copy's port names stay upright.</summary>
    <Fact>
    Public Sub RotatingAStackedSymbolLeavesTheTextsOfACopyAlone()
        Type("COPY", H(Valve1), "", "0,0", "5,0", "")
        Using tr As Transaction = oDoc.TransactionManager.StartTransaction()
            Dim Copy As BlockReference = CType(tr.GetObject(oDoc.Database.CurrentSpaceId, OpenMode.ForRead), BlockTableRecord).Cast(Of ObjectId)().Select(Function(id) tr.GetObject(id, OpenMode.ForRead)).OfType(Of BlockReference)().Last()
            ' The rotation runs on Valve1 in this same uncommitted transaction, and the check
            ' below reads that state.
            Call New HyDrawCAD_CommonFunction.CCommand(oDoc).RotateStackedSymbols(tr, tr.GetObject(Valve1, OpenMode.ForWrite), 90)
            Dim Other As BlockTableRecord = tr.GetObject(Copy.BlockTableRecord, OpenMode.ForRead)
            ' Collects the rotation of every attribute on the block references nested in the
            ' copy's definition; two values of 0 show the turn left the shared definition alone.
            Dim Rotations As Double() = Other.Cast(Of ObjectId)().Select(Function(id) tr.GetObject(id, OpenMode.ForRead)).OfType(Of BlockReference)().
                SelectMany(Function(r) r.AttributeCollection.Cast(Of ObjectId)()).Select(Function(id) CType(tr.GetObject(id, OpenMode.ForRead), AttributeReference).Rotation).ToArray()
            Assert.Equal({0.0, 0.0}, Rotations)
        End Using
    End Sub

    ''' <summary>A connection line listed in a connector list (its row's Handle the line's key) is erased: the row is flagged for UpdateConnectorList.</summary>
    <Fact>
    Public Sub ErasingAConnectionLineFlagsItsConnectorListRow()
        Dim oLine As New Polyline, oTable As New Table
        Using tr As Transaction = oDoc.TransactionManager.StartTransaction()
            Dim ms As BlockTableRecord = CType(tr.GetObject(oDoc.Database.CurrentSpaceId, OpenMode.ForWrite), BlockTableRecord)
            oLine.AddVertexAt(0, New Point2d(0, 5), 0, 0, 0)
            oLine.AddVertexAt(1, New Point2d(20, 5), 0, 0, 0)
            ms.AppendEntity(oLine)
            tr.AddNewlyCreatedDBObject(oLine, True)
            Call New HyDrawCAD_Connections.CreateConnection().ChangePolylineToConnector(oDoc, tr, oLine, "Hose", "Hydraulic")
            ' Inserts one row at index 1 with height 5, so Rows(1) exists to carry the custom
            ' data.
            oTable.InsertRows(1, 5, 1)
            ms.AppendEntity(oTable)
            tr.AddNewlyCreatedDBObject(oTable, True)
            oTable.XData = New ResultBuffer(New TypedValue(1001, "VESTHyDrawConnectorList"), New TypedValue(1070, 1))
            ' The row key is "Key" followed by the line's decimal handle value.
            oTable.Rows(1).SetCustomData("Handle", "Key" & oLine.Handle.Value)
            tr.Commit()
        End Using
        Type("ERASE", H(oLine.ObjectId), "")
        Using tr As Transaction = oDoc.TransactionManager.StartTransaction()
            ' After the erase, the row's IsErased custom data must read "True".
            Assert.Equal("True", CType(tr.GetObject(oTable.ObjectId, OpenMode.ForRead), Table).Rows(1).GetCustomData("IsErased"))
        End Using
    End Sub
End Class


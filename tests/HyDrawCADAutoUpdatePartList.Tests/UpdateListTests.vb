Imports System.IO
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Xunit

''' <summary>
''' The Update*List commands typed in the AutoCAD host on a drawing of symbols and a list table whose
''' rows are flagged as the drawing's event handler flags them: IsErased when a symbol of the row was
''' erased, IsChanged with the new values kept in each cell's custom data when a symbol was changed.
''' </summary>
Public Class UpdateListTests
    Private Shared ReadOnly Dir As String = Path.Combine(Path.GetTempPath(), "autoupdatelist-tests")
    Private Shared ReadOnly PlugIn As String = GetType(HyDrawCAD_AutoUpdatePartList.ClsCreatePartListTable).Assembly.Location

    Shared Sub New()
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", Path.Combine(Dir, "config"))
    End Sub

    ''' <summary>A symbol: a block reference whose XData names its type, whose ITEM# attribute holds its item ID, and whose record holds its model data.</summary>
    Private Shared Function AddSymbol(ByVal tr As Transaction, ByVal ms As BlockTableRecord, ByVal X As Double, ByVal ComponentType As String, ByVal ItemID As String, ByVal Description As String) As BlockReference
        Dim oRef As New BlockReference(New Point3d(X, 0, 0), ms.Database.BlockTableId)
        ms.AppendEntity(oRef)
        tr.AddNewlyCreatedDBObject(oRef, True)
        Dim oItemID As New AttributeReference With {.Tag = "ITEM#", .TextString = ItemID}
        oRef.AttributeCollection.AppendAttribute(oItemID)
        tr.AddNewlyCreatedDBObject(oItemID, True)
        Dim Xml As String = "<Properties><Property InternalName=""ComponentType"" Value=""" & ComponentType & """ /></Properties>"
        oRef.XData = New ResultBuffer(New TypedValue(1001, "VESTHyDraw"), New TypedValue(1004, Text.Encoding.UTF8.GetBytes(Xml)))
        oRef.CreateExtensionDictionary()
        Dim Record As String = "<Component><InternalProperties><Property InternalName=""IncludedinPartsList"" Value=""True"" /></InternalProperties>" &
            "<ModelData><Property InternalName=""Description"" DisplayName=""Description"" SortKey=""1"" DataType=""0"" Value=""" & Description & """ /></ModelData></Component>"
        Dim oRecord As New Xrecord With {.Data = New ResultBuffer(New TypedValue(1001, "VESTHyDraw"), New TypedValue(1004, Text.Encoding.UTF8.GetBytes(Record)))}
        CType(tr.GetObject(oRef.ExtensionDictionary, OpenMode.ForWrite), DBDictionary).SetAt("VESTHyDraw", oRecord)
        Return oRef
    End Function

    ''' <summary>A list table: a header row naming the columns, then one row per entry of Rows (the row's
    ''' Handle custom data, then its cell values).</summary>
    Private Shared Function AddTable(ByVal tr As Transaction, ByVal ms As BlockTableRecord, ByVal AppName As String, ByVal Columns As String(), ByVal Rows As String()()) As Table
        Dim oTable As New Table With {.Position = New Point3d(0, 50, 0)}
        oTable.InsertColumns(1, 20, Columns.Length - 1)
        oTable.InsertRows(1, 5, Rows.Length)
        ms.AppendEntity(oTable)
        tr.AddNewlyCreatedDBObject(oTable, True)
        oTable.Rows(0).Style = "_HEADER"
        For j As Integer = 0 To Columns.Length - 1
            oTable.Columns(j).SetCustomData("ColumnName", Columns(j))
            oTable.Cells(0, j).Value = Columns(j)
        Next
        For i As Integer = 0 To Rows.Length - 1
            oTable.Rows(i + 1).SetCustomData("Handle", Rows(i)(0))
            For j As Integer = 0 To Columns.Length - 1
                oTable.Cells(i + 1, j).Value = Rows(i)(j + 1)
            Next
        Next
        oTable.XData = New ResultBuffer(New TypedValue(1001, AppName), New TypedValue(1070, 1))
        Return oTable
    End Function

    Private Shared Function ModelSpace(ByVal tr As Transaction, ByVal db As Database) As BlockTableRecord
        Dim bt As BlockTable = CType(tr.GetObject(db.BlockTableId, OpenMode.ForRead), BlockTable)
        Return CType(tr.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForWrite), BlockTableRecord)
    End Function

    Private Shared Sub RegApps(ByVal tr As Transaction, ByVal db As Database, ByVal ParamArray Names As String())
        Dim oRegApps As RegAppTable = CType(tr.GetObject(db.RegAppTableId, OpenMode.ForWrite), RegAppTable)
        For Each Name As String In Names
            Dim oRegApp As New RegAppTableRecord With {.Name = Name}
            oRegApps.Add(oRegApp)
            tr.AddNewlyCreatedDBObject(oRegApp, True)
        Next
    End Sub

    ''' <summary>The row's custom data under the key; Nothing when the row has none.</summary>
    Private Shared Function Data(ByVal oRow As Row, ByVal Key As String) As String
        Try
            Return CStr(oRow.GetCustomData(Key))
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>Runs the host on the drawing with the typed lines, saves it and returns the rows of the table (by its handle) read back.</summary>
    Private Shared Function RunAndReadRows(ByVal DrawingPath As String, ByVal TableHandle As String, ByVal Typed As String, ByRef Output As String) As List(Of String())
        Dim Saved As String = DrawingPath & ".saved.dwg"
        Dim Writer As New StringWriter()
        Dim oHost As New AcadHost.Host(New StringReader(Typed & vbLf & "SAVE " & Saved & vbLf), Writer)
        oHost.Start({PlugIn}, DrawingPath)
        oHost.Run()
        oHost.Stop()
        Output = Writer.ToString()
        Dim Result As New List(Of String())
        Using db As New Database(False, True)
            db.ReadDwgFile(Saved, FileShare.Read, True, "")
            Using tr As Transaction = db.TransactionManager.StartTransaction()
                Dim oTable As Table = CType(tr.GetObject(db.GetObjectId(False, New Handle(Convert.ToInt64(TableHandle, 16)), 0), OpenMode.ForRead), Table)
                For i As Integer = 1 To oTable.Rows.Count - 1
                    Dim Row As New List(Of String)
                    For Each Key As String In {"Handle", "IsErased", "IsChanged"}
                        Row.Add(Data(oTable.Rows(i), Key))
                    Next
                    For j As Integer = 0 To oTable.Columns.Count - 1
                        Row.Add(CStr(oTable.Cells(i, j).Value))
                    Next
                    Result.Add(Row.ToArray())
                Next
            End Using
        End Using
        Return Result
    End Function

    <Fact>
    Public Sub UpdatePartList_RegeneratesTheErasedRowAndRewritesTheChangedOne()
        Directory.CreateDirectory(Dir)
        Dim DrawingPath As String = Path.Combine(Dir, "partlist.dwg")
        Dim TableHandle As String, Kept As String
        Using db As New Database(True, True)
            Using tr As Transaction = db.TransactionManager.StartTransaction()
                RegApps(tr, db, "VESTHyDraw", "VESTHyDrawPartsList")
                Dim ms As BlockTableRecord = ModelSpace(tr, db)
                Dim Erased As BlockReference = AddSymbol(tr, ms, 0, "Valve", "1", "Check valve")
                Dim Other As BlockReference = AddSymbol(tr, ms, 20, "Valve", "1", "Check valve")
                Dim Pump As BlockReference = AddSymbol(tr, ms, 40, "Pump", "2", "Gear pump")
                Kept = "key" & Other.Handle.Value & "_comp"
                Dim oTable As Table = AddTable(tr, ms, "VESTHyDrawPartsList", {"ItemID", "Quantity", "Description"}, {
                    New String() {"key" & Erased.Handle.Value & "_comp;" & Kept, "1", "2", "CHECK VALVE"},
                    New String() {"key" & Pump.Handle.Value & "_comp", "2", "1", "GEAR PUMP"}})
                oTable.Rows(1).SetCustomData("IsErased", "True")
                oTable.Rows(2).SetCustomData("IsChanged", "True")
                oTable.Cells(2, 2).SetCustomData("DESCRIPTION", "Vane pump")
                oTable.Cells(2, 2).SetCustomData("DATATYPE", 0)
                TableHandle = oTable.Handle.ToString()
                Erased.Erase()
                tr.Commit()
            End Using
            db.SaveAs(DrawingPath, DwgVersion.Current)
        End Using
        Dim Output As String = Nothing
        Dim Rows As List(Of String()) = RunAndReadRows(DrawingPath, TableHandle, "UpdatePartList" & vbLf & TableHandle & vbLf, Output)
        Assert.DoesNotContain("Error in command", Output)
        Assert.Equal(2, Rows.Count)
        Assert.Equal({Kept, Nothing, "False", "1", "1"}, Rows(0).Take(5))
        Assert.Equal("False", Rows(1)(2))
        Assert.Equal("VANE PUMP", Rows(1)(5))
    End Sub
    ''' <summary>Each list's command deletes a flagged row whose items are all erased and keeps the others.</summary>
    <Theory>
    <InlineData("UpdateHoseList", "VESTHyDrawHoseList", "Hose", "_comp")>
    <InlineData("UpdatePortList", "VESTHyDrawPortsList", "Port", "_comp")>
    <InlineData("UpdateConnectorList", "VESTHyDrawConnectorList", "Hose", "")>
    Public Sub UpdateList_DeletesTheRowOfErasedItems(ByVal Command As String, ByVal AppName As String, ByVal ComponentType As String, ByVal KeySuffix As String)
        Directory.CreateDirectory(Dir)
        Dim DrawingPath As String = Path.Combine(Dir, Command & ".dwg")
        Dim TableHandle As String, Kept As String
        Using db As New Database(True, True)
            Using tr As Transaction = db.TransactionManager.StartTransaction()
                RegApps(tr, db, "VESTHyDraw", AppName)
                Dim ms As BlockTableRecord = ModelSpace(tr, db)
                Dim Erased As BlockReference = AddSymbol(tr, ms, 0, ComponentType, "1", "First")
                Dim Other As BlockReference = AddSymbol(tr, ms, 20, ComponentType, "2", "Second")
                Kept = "key" & Other.Handle.Value & KeySuffix
                Dim oTable As Table = AddTable(tr, ms, AppName, {"ItemID", "Quantity", "Description"}, {
                    New String() {"key" & Erased.Handle.Value & KeySuffix, "1", "1", "FIRST"},
                    New String() {Kept, "2", "1", "SECOND"}})
                oTable.Rows(0).SetCustomData("TableType", "Connector")
                oTable.Rows(1).SetCustomData("IsChanged", "False")
                oTable.Rows(1).SetCustomData("IsErased", "True")
                TableHandle = oTable.Handle.ToString()
                Erased.Erase()
                tr.Commit()
            End Using
            db.SaveAs(DrawingPath, DwgVersion.Current)
        End Using
        Dim Output As String = Nothing
        Dim Rows As List(Of String()) = RunAndReadRows(DrawingPath, TableHandle, Command & vbLf & TableHandle & vbLf, Output)
        Assert.DoesNotContain("Error in command", Output)
        Assert.Equal({Kept}, Rows.Select(Function(r) r(0)))
    End Sub
End Class

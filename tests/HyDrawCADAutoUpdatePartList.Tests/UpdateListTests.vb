' Tests the list-update commands end to end. Each test builds a small drawing with the AutoCAD
' database API, saves it under a temp folder, starts a scripted AcadHost.Host with the plug-in
' assemblies, applies a change to the open document, types commands, saves, and reads the list
' table back for xUnit assertions. AddSymbol, AddTable and RegApps build the fixtures, and
' RunAndReadRows is the shared run-and-read path. Each fixture database is saved and disposed
' before the host opens the file. Every read-back row starts with its Handle, IsErased and
' IsChanged custom data, followed by its cell values.
Imports System.IO
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports HyDrawCAD_ObjectsManager
Imports Xunit
Imports Application = Autodesk.AutoCAD.ApplicationServices.Core.Application

''' <summary>
''' The Update*List commands typed in the AutoCAD host on a drawing of symbols and a list table,
''' after an item of the list was erased and another changed: the objects manager flags the rows,
''' as the event handler (012) calls it after an ERASE and the property manager after an edit.
''' </summary>
Public Class UpdateListTests
    ''' <summary>
    ''' All drawings, saved copies and the config folder live under this one temp folder. Each test
    ''' uses its own drawing name, so tests do not read each other's files.
    ''' </summary>
    Private Shared ReadOnly Dir As String = Path.Combine(Path.GetTempPath(), "autoupdatelist-tests")
    ''' <summary>
    ''' The assembly holding ClsCreatePartListTable is the main plug-in. Its folder is also where
    ''' the core, the extra list DLLs and HyDrawLibrary are looked up.
    ''' </summary>
    Private Shared ReadOnly PlugIn As String = GetType(HyDrawCAD_AutoUpdatePartList.ClsCreatePartListTable).Assembly.Location
    ''' <summary>
    ''' The core assembly is expected in the same folder as the plug-in and is loaded ahead of it in
    ''' every host run.
    ''' </summary>
    Private Shared ReadOnly Core As String = Path.Combine(Path.GetDirectoryName(PlugIn), "ObvaRia.dll")

    ''' <summary>
    ''' A shared constructor runs before the class is first used, so XDG_CONFIG_HOME already points
    ''' inside the test folder when any host starts in this process.
    ''' </summary>
    Shared Sub New()
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", Path.Combine(Dir, "config"))
    End Sub

    ''' <summary>A symbol: a block reference whose XData names its type, whose ITEM# attribute holds its item ID, and whose record holds its model data.</summary>
    Private Shared Function AddSymbol(ByVal tr As Transaction, ByVal ms As BlockTableRecord, ByVal X As Double, ByVal ComponentType As String, ByVal ItemID As String, ByVal Description As String) As BlockReference
        ' The reference is placed at (X, 0, 0), so symbols in one test are spread apart by their X
        ' values.
        Dim oRef As New BlockReference(New Point3d(X, 0, 0), ms.Database.BlockTableId)
        ' The reference is appended and registered with the transaction first, so it is
        ' database-resident before its attribute, XData and extension dictionary are attached;
        ' CreateExtensionDictionary needs a resident object.
        ms.AppendEntity(oRef)
        tr.AddNewlyCreatedDBObject(oRef, True)
        ' The ITEM# attribute carries the item ID. In the part-list test two valves share "1", and
        ' their combined row shows quantity 2.
        Dim oItemID As New AttributeReference With {.Tag = "ITEM#", .TextString = ItemID}
        oRef.AttributeCollection.AppendAttribute(oItemID)
        tr.AddNewlyCreatedDBObject(oItemID, True)
        ' ComponentType is the only property in this XML. It is stored as UTF-8 bytes rather than
        ' as a string value.
        Dim Xml As String = "<Properties><Property InternalName=""ComponentType"" Value=""" & ComponentType & """ /></Properties>"
        ' Group code 1001 names the registered application, and 1004 holds a binary chunk. The
        ' name must already be in the RegAppTable, which is why tests call RegApps with
        ' "VESTHyDraw" first.
        oRef.XData = New ResultBuffer(New TypedValue(1001, "VESTHyDraw"), New TypedValue(1004, Text.Encoding.UTF8.GetBytes(Xml)))
        oRef.CreateExtensionDictionary()
        ' The record marks the symbol as included in parts lists and gives its Description as
        ' model data. EditDescription later reads and rewrites this Description.
        Dim Record As String = "<Component><InternalProperties><Property InternalName=""IncludedinPartsList"" Value=""True"" /></InternalProperties>" &
            "<ModelData><Property InternalName=""Description"" DisplayName=""Description"" SortKey=""1"" DataType=""0"" DisplayInDrawing=""False"" Value=""" & Description & """ /></ModelData></Component>"
        ' The Xrecord uses the same application name and binary encoding as the XData. It is
        ' stored in the extension dictionary under the key "VESTHyDraw".
        Dim oRecord As New Xrecord With {.Data = New ResultBuffer(New TypedValue(1001, "VESTHyDraw"), New TypedValue(1004, Text.Encoding.UTF8.GetBytes(Record)))}
        CType(tr.GetObject(oRef.ExtensionDictionary, OpenMode.ForWrite), DBDictionary).SetAt("VESTHyDraw", oRecord)
        Return oRef
    End Function

    ''' <summary>A list table: a header row naming the columns, then one row per entry of Rows (the row's
    ''' Handle custom data, then its cell values).</summary>
    Private Shared Function AddTable(ByVal tr As Transaction, ByVal ms As BlockTableRecord, ByVal AppName As String, ByVal Columns As String(), ByVal Rows As String()()) As Table
        ' The table sits at y = 50, above the symbols placed on the x-axis.
        Dim oTable As New Table With {.Position = New Point3d(0, 50, 0)}
        ' Columns.Length - 1 columns of width 20 and Rows.Length rows of height 5 are inserted at
        ' index 1. The code then addresses row 0 as the header, rows 1 to Rows.Length as entries,
        ' and columns 0 to Columns.Length - 1.
        oTable.InsertColumns(1, 20, Columns.Length - 1)
        oTable.InsertRows(1, 5, Rows.Length)
        ms.AppendEntity(oTable)
        tr.AddNewlyCreatedDBObject(oTable, True)
        ' Row 0 gets the header style. RunAndReadRows starts reading at row 1, so the header is
        ' never returned as data.
        oTable.Rows(0).Style = "_HEADER"
        For j As Integer = 0 To Columns.Length - 1
            ' Each column carries its name both as ColumnName custom data and as the header cell
            ' text.
            oTable.Columns(j).SetCustomData("ColumnName", Columns(j))
            oTable.Cells(0, j).Value = Columns(j)
        Next
        For i As Integer = 0 To Rows.Length - 1
            ' Entry i is laid out as key then cells. For the first part-list row, Rows(0)(0) is
            ' the joined key, and "1", "2" and "CHECK VALVE" fill ItemID, Quantity and
            ' Description.
            oTable.Rows(i + 1).SetCustomData("Handle", Rows(i)(0))
            For j As Integer = 0 To Columns.Length - 1
                oTable.Cells(i + 1, j).Value = Rows(i)(j + 1)
            Next
        Next
        ' The table's XData under AppName, holding a 1070 integer of 1, is what RunAndReadRows
        ' uses to pick this table out of model space.
        oTable.XData = New ResultBuffer(New TypedValue(1001, AppName), New TypedValue(1070, 1))
        Return oTable
    End Function

    ''' <summary>
    ''' Model space is opened for write so callers can append entities to it straight away.
    ''' </summary>
    Private Shared Function ModelSpace(ByVal tr As Transaction, ByVal db As Database) As BlockTableRecord
        Dim bt As BlockTable = CType(tr.GetObject(db.BlockTableId, OpenMode.ForRead), BlockTable)
        Return CType(tr.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForWrite), BlockTableRecord)
    End Function

    ''' <summary>
    ''' Every name a test later uses as an XData application is registered here, inside the caller's
    ''' transaction.
    ''' </summary>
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
        ' When GetCustomData throws the AutoCAD runtime exception for an absent key, the result is
        ' Nothing. Expected row arrays can therefore hold Nothing, as in the IsErased slot of the
        ' first part-list row.
        Try
            Return CStr(oRow.GetCustomData(Key))
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>The drawing item of the handle (hex).</summary>
    Private Shared Function Id(ByVal oDoc As Document, ByVal Handle As String) As ObjectId
        ' The handle string is parsed as hexadecimal, so it must come from Handle.ToString() and
        ' not from Handle.Value. For example, "1F" becomes handle 31. Passing False to GetObjectId
        ' only looks up an existing id and does not create one.
        Return oDoc.Database.GetObjectId(False, New Handle(Convert.ToInt64(Handle, 16)), 0)
    End Function

    ''' <summary>
    ''' The erase runs in its own transaction and is committed before returning. Objects-manager
    ''' calls made after it therefore see the item already erased.
    ''' </summary>
    Private Shared Sub EraseItem(ByVal oDoc As Document, ByVal Handle As String)
        Using tr As Transaction = oDoc.Database.TransactionManager.StartTransaction()
            tr.GetObject(Id(oDoc, Handle), OpenMode.ForWrite).Erase()
            tr.Commit()
        End Using
    End Sub

    ''' <summary>
    ''' Runs the host, the core and the plug-ins loaded, on the drawing: Change first, then the typed lines;
    ''' saves it and returns the rows of its list table of the application read back.
    ''' </summary>
    Private Shared Function RunAndReadRows(ByVal DrawingPath As String, ByVal AppName As String, ByVal Typed As String, ByRef Output As String, ByVal Change As Action(Of Document), ByVal ParamArray PlugIns As String()) As List(Of String())
        ' The run writes to a separate ".saved.dwg" file and leaves the input drawing as it was. A
        ' later test run can then open that saved file as its own input.
        Dim Saved As String = DrawingPath & ".saved.dwg"
        Dim Writer As New StringWriter()
        ' A SAVE line to the saved path is appended after the caller's typed lines, so saving is
        ' the host's last command.
        Dim oHost As New AcadHost.Host(New StringReader(Typed & vbLf & "SAVE " & Saved & vbLf), Writer)
        ' The core and the main plug-in are always loaded, in that order, followed by any extra
        ' assemblies the test passes.
        oHost.Start({Core, PlugIn}.Concat(PlugIns), DrawingPath)
        ' Change runs on the opened document after Start and before Run, so its edits come before
        ' every typed command.
        Change(Application.DocumentManager.MdiActiveDocument)
        oHost.Run()
        oHost.Stop()
        ' The captured console text is returned through Output so tests can check that no "Error
        ' in command" appears.
        Output = Writer.ToString()
        Dim Result As New List(Of String())
        ' The saved file is read into a new, empty database, Database(False, True), that is not
        ' opened as a document.
        Using db As New Database(False, True)
            db.ReadDwgFile(Saved, FileShare.Read, True, "")
            Using tr As Transaction = db.TransactionManager.StartTransaction()
                ' Single requires exactly one table in the current space that carries XData for
                ' AppName. A plain table without that XData is skipped, and none or several
                ' matches throw.
                Dim oTable As Table = CType(tr.GetObject(db.CurrentSpaceId, OpenMode.ForRead), BlockTableRecord).Cast(Of ObjectId)().
                    Select(Function(i) tr.GetObject(i, OpenMode.ForRead)).OfType(Of Table)().Single(Function(t) t.GetXDataForApplication(AppName) IsNot Nothing)
                ' The loop starts at 1 to skip the header row.
                For i As Integer = 1 To oTable.Rows.Count - 1
                    Dim Row As New List(Of String)
                    ' Each row comes back as index 0 Handle, 1 IsErased, 2 IsChanged, then one
                    ' entry per cell. Description in a three-column table is therefore index 5,
                    ' and Skip(3) leaves only the cells.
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


    ''' <summary>Gives the symbol another description, then has the objects manager read it again, as the property manager does.</summary>
    Private Shared Sub EditDescription(ByVal oDoc As Document, ByVal Handle As String, ByVal Description As String)
        ' The read, edit and save happen in one committed transaction, so the new value is stored
        ' before the objects manager is told to re-read the symbol.
        Using tr As Transaction = oDoc.Database.TransactionManager.StartTransaction()
            Dim oSymbol As Entity = CType(tr.GetObject(Id(oDoc, Handle), OpenMode.ForRead), Entity)
            Dim oProperty As New ObvaRia.SymbolProperty(oDoc)
            ' oComp is declared As Object and filled by ReadData. Its ModelData and Item members
            ' are reached through late binding.
            Dim oComp As Object = Nothing
            oProperty.ReadData(oSymbol, oComp)
            oComp.ModelData.Item("Description").Value = Description
            ' Only the "ModelData" section is written back, which includes the changed
            ' Description.
            oProperty.SaveSymbolProperties(oSymbol, oComp.ModelData, "ModelData")
            tr.Commit()
        End Using
        ' The call is made after the commit, with the symbol's id and Nothing for the other two
        ' arguments.
        HyDrawObjectsManager.UpdateActiveHyDrawSystem(Id(oDoc, Handle), Nothing, Nothing)
    End Sub

    <Fact>
    Public Sub UpdatePartList_RegeneratesTheErasedRowAndRewritesTheChangedOne()
        Directory.CreateDirectory(Dir)
        Dim DrawingPath As String = Path.Combine(Dir, "partlist.dwg")
        Dim TableHandle, Kept, ErasedHandle, PumpHandle As String
        Using db As New Database(True, True)
            Using tr As Transaction = db.TransactionManager.StartTransaction()
                RegApps(tr, db, "VESTHyDraw", "VESTHyDrawPartsList")
                Dim ms As BlockTableRecord = ModelSpace(tr, db)
                ' Both valves carry item "1" and one table row. Erasing one should leave that row
                ' with a quantity of 1 that is not flagged.
                Dim Erased As BlockReference = AddSymbol(tr, ms, 0, "Valve", "1", "Check valve")
                Dim Other As BlockReference = AddSymbol(tr, ms, 20, "Valve", "1", "Check valve")
                Dim Pump As BlockReference = AddSymbol(tr, ms, 40, "Pump", "2", "Gear pump")
                ' Row keys use "key", the decimal Handle.Value and "_comp". The erased and kept
                ' valves share one row key joined by ";".
                Kept = "key" & Other.Handle.Value & "_comp"
                Dim oTable As Table = AddTable(tr, ms, "VESTHyDrawPartsList", {"ItemID", "Quantity", "Description"}, {
                    New String() {"key" & Erased.Handle.Value & "_comp;" & Kept, "1", "2", "CHECK VALVE"},
                    New String() {"key" & Pump.Handle.Value & "_comp", "2", "1", "GEAR PUMP"}})
                ' Hex handle strings are kept for answering the prompt and for the Id lookup.
                TableHandle = oTable.Handle.ToString()
                ErasedHandle = Erased.Handle.ToString()
                PumpHandle = Pump.Handle.ToString()
                tr.Commit()
            End Using
            db.SaveAs(DrawingPath, DwgVersion.Current)
        End Using
        Dim Output As String = Nothing
        ' The parts lists' update is sent after an erase, its table picked at the prompt.
        Dim Rows As List(Of String()) = RunAndReadRows(DrawingPath, "VESTHyDrawPartsList", TableHandle & vbLf, Output,
            Sub(oDoc)
                ' The erase is committed, the erased-item update is requested, and then the pump's
                ' description is edited. All of this happens before the typed table handle answers
                ' the prompt.
                EraseItem(oDoc, ErasedHandle)
                HyDrawObjectsManager.UpdatePartListTableForErased()
                EditDescription(oDoc, PumpHandle, "Vane pump")
            End Sub)
        Assert.DoesNotContain("Error in command", Output)
        Assert.Equal(2, Rows.Count)
        ' The first row keeps only the other valve's key, has no IsErased data and IsChanged
        ' "False", and its quantity drops from 2 to 1.
        Assert.Equal({Kept, Nothing, "False", "1", "1", "CHECK VALVE"}, Rows(0))
        Assert.Equal("False", Rows(1)(2))
        ' The edited description "Vane pump" comes back upper-cased as "VANE PUMP".
        Assert.Equal("VANE PUMP", Rows(1)(5))
    End Sub

    <Fact>
    Public Sub UpdatePortList_DeletesTheRowOfAnErasedPort()
        Directory.CreateDirectory(Dir)
        Dim DrawingPath As String = Path.Combine(Dir, "portlist.dwg")
        Dim TableHandle, Kept, ErasedHandle As String
        Using db As New Database(True, True)
            Using tr As Transaction = db.TransactionManager.StartTransaction()
                RegApps(tr, db, "VESTHyDraw", "VESTHyDrawPortsList")
                Dim ms As BlockTableRecord = ModelSpace(tr, db)
                ' The two ports have different item IDs, so each has its own row.
                Dim Erased As BlockReference = AddSymbol(tr, ms, 0, "Port", "1", "First")
                Dim Other As BlockReference = AddSymbol(tr, ms, 20, "Port", "2", "Second")
                Kept = "key" & Other.Handle.Value & "_comp"
                Dim oTable As Table = AddTable(tr, ms, "VESTHyDrawPortsList", {"ItemID", "Quantity", "Description"}, {
                    New String() {"key" & Erased.Handle.Value & "_comp", "1", "1", "FIRST"},
                    New String() {Kept, "2", "1", "SECOND"}})
                TableHandle = oTable.Handle.ToString()
                ErasedHandle = Erased.Handle.ToString()
                tr.Commit()
            End Using
            db.SaveAs(DrawingPath, DwgVersion.Current)
        End Using
        Dim Output As String = Nothing
        ' UpdatePortList is typed, and its prompt is answered with the table's hex handle.
        Dim Rows As List(Of String()) = RunAndReadRows(DrawingPath, "VESTHyDrawPortsList", "UpdatePortList" & vbLf & TableHandle & vbLf, Output,
            Sub(oDoc)
                EraseItem(oDoc, ErasedHandle)
                HyDrawObjectsManager.UpdatePartListTableForErased()
            End Sub)
        Assert.DoesNotContain("Error in command", Output)
        ' Only the surviving port's row remains, identified by its key in index 0.
        Assert.Equal({Kept}, Rows.Select(Function(r) r(0)))
    End Sub

    ''' <summary>A port list's erased system-accessory row is rebuilt from the drawing's system accessories, the new row keyed by its Handle.</summary>
    <Fact>
    Public Sub UpdatePortList_RebuildsAnErasedSystemAccessoryRowWithItsKey()
        Directory.CreateDirectory(Dir)
        Dim DrawingPath As String = Path.Combine(Dir, "portaccessories.dwg")
        ' The system accessories are kept with their component codes, read from the library.
        Dim oUtility As New HyDrawCAD2024_Utility.CUtility
        oUtility.DataPath = Path.Combine(Path.GetDirectoryName(PlugIn), "HyDrawLibrary", "Data")
        Dim TableHandle As String
        Using db As New Database(True, True)
            Using tr As Transaction = db.TransactionManager.StartTransaction()
                ' The single row's key names a system accessory, with ItemID "A1" and Description
                ' "OLD".
                Dim oTable As Table = AddTable(tr, ModelSpace(tr, db), "VESTHyDrawPortsList", {"ItemID", "Description"}, {New String() {"KEYACCESSORYID0_SYSACCESSORY", "A1", "OLD"}})
                ' The row is flagged erased before the run, so the command rebuilds it.
                oTable.Rows(1).SetCustomData("IsErased", "True")
                TableHandle = oTable.Handle.ToString()
                tr.Commit()
            End Using
            db.SaveAs(DrawingPath, DwgVersion.Current)
        End Using
        Dim Output As String = Nothing
        Dim Rows As List(Of String()) = RunAndReadRows(DrawingPath, "VESTHyDrawPortsList", "UpdatePortList" & vbLf & TableHandle & vbLf, Output,
            Sub(oDoc)
                ' The accessory saved into the document has ItemID "A1" and Description "Filter"
                ' in its model data.
                Dim oAccessory As New HyDrawSystem.Accessory With {.ComponentType = "Filter", .Application = "Hydraulic"}
                oAccessory.ItemID.Value = "A1"
                oAccessory.ModelData.AddProperty(New HyDrawSystem.PropertySpec("Description", "Description", "Filter"))
                Call New ObvaRia.SymbolProperty(oDoc).SaveSystemAccessory(New HyDrawSystem.Accessories From {oAccessory})
            End Sub)
        Assert.DoesNotContain("Error in command", Output)
        ' The rebuilt row keeps its key, loses its erased flag and shows the accessory's data with
        ' the description upper-cased.
        Assert.Equal({"KEYACCESSORYID0_SYSACCESSORY", Nothing, "False", "A1", "FILTER"}, Assert.Single(Rows))
    End Sub

    ''' <summary>
    ''' Two hoses of the shipped library (its HOSE symbol, inserted as the Library Explorer inserts it) in a hose list
    ''' drawn by the dialog of HyDrawHoseList (behind its licence check); one is erased and, on the saved drawing, the
    ''' other's description edited: UpdateHoseList drops the one's row and rewrites the other's.
    ''' </summary>
    <Fact>
    Public Sub UpdateHoseList_OfAListFromItsDialog_FollowsAnEraseAndAnEdit()
        Directory.CreateDirectory(Dir)
        Dim DrawingPath As String = Path.Combine(Dir, "hoselist.dwg")
        Dim Library As String = Path.Combine(Path.GetDirectoryName(PlugIn), "HyDrawLibrary")
        Dim oUtility As New HyDrawCAD2024_Utility.CUtility
        oUtility.DataPath = Path.Combine(Library, "Data")
        oUtility.SymbolLibraryPath = Path.Combine(Library, "Symbols")
        ' This first host gets no input and no drawing. It only provides an active document for
        ' inserting the two library hoses, which is then saved.
        Dim oHost As New AcadHost.Host(New StringReader(""), New StringWriter())
        oHost.Start({Core}, Nothing)
        Dim Hoses As New List(Of String)
        ' The hoses are inserted at x = 0 and x = 30, without asking for an insertion point.
        For Each X As Double In {0, 30}
            Dim oInsert As New ObvaRia.CInsertSymbol With {.AskInsertionPoint = False, .InsertPointX = X, .InsertPointY = 0,
                .DataLibrary = "Generic", .SymbolType = "Hydraulic", .ComponentType = "Hose", .DrawingName = "HOSE.dwg",
                .DrawingFolderPath = Path.Combine(Library, "Symbols", "Hydraulic Symbols", "Symbols", "Hoses", "Hosesdwg")}
            Dim SymbolId As ObjectId, Message As String = ""
            ' Insertion must succeed. On failure, the returned message becomes the assertion text.
            Assert.True(oInsert.InsertSymbol(SymbolId, Message), Message)
            Hoses.Add(SymbolId.Handle.ToString())
        Next
        Application.DocumentManager.MdiActiveDocument.Database.SaveAs(DrawingPath, DwgVersion.Current)
        oHost.Stop()
        Dim Output As String = Nothing
        ' The dialog's Insert button is clicked and the table is placed by two points. The first
        ' hose is then erased, and the empty string ends the ERASE selection. The rows this run
        ' returns are ignored.
        RunAndReadRows(DrawingPath, "VESTHyDrawHoseList", String.Join(vbLf, "click ButtInsert", "0,20", "60,0", "ERASE", Hoses(0), ""), Output,
            Sub(oDoc)
                HyDrawCAD_HosesList.FHoseList.SetResourceManager(New VestLocalization.ResManager)
                ' The dialog is opened on both hoses' ids, resolved from their hex handles inside
                ' the opened drawing.
                Call New HyDrawCAD_HosesList.FHoseList(New ObjectIdCollection(Hoses.Select(Function(h) Id(oDoc, h)).ToArray())).Show()
            End Sub)
        ' The format is upper case, its headings too.
        Using db As New Database(False, True)
            ' The table written by the dialog is read directly. It is the only table in the
            ' drawing, so Single needs no XData filter here.
            db.ReadDwgFile(DrawingPath & ".saved.dwg", FileShare.Read, True, "")
            Using tr As Transaction = db.TransactionManager.StartTransaction()
                Dim oTable As Table = CType(tr.GetObject(db.CurrentSpaceId, OpenMode.ForRead), BlockTableRecord).Cast(Of ObjectId)().Select(Function(i) tr.GetObject(i, OpenMode.ForRead)).OfType(Of Table)().Single()
                Assert.Equal("HOSE ID|QUANTITY|DESCRIPTION", String.Join("|", Enumerable.Range(0, oTable.Columns.Count).Select(Function(c) oTable.Cells(0, c).TextString)))
            End Using
        End Using
        ' The second run works on the first run's saved drawing, typing UpdateHoseList with "ALL".
        ' Its saved copy ends in ".saved.dwg.saved.dwg".
        Dim Rows As List(Of String()) = RunAndReadRows(DrawingPath & ".saved.dwg", "VESTHyDrawHoseList", "UpdateHoseList" & vbLf & "ALL" & vbLf, Output,
            Sub(oDoc) EditDescription(oDoc, Hoses(1), "Braided"))
        Assert.DoesNotContain("Error in command", Output)
        ' After the three custom-data entries, the one remaining row's cells are item "2",
        ' quantity "1" and the edited description upper-cased.
        Assert.Equal({"2", "1", "BRAIDED"}, Assert.Single(Rows).Skip(3))
    End Sub

    ''' <summary>
    ''' Two hose connection lines, L1 and L2, in a connector list drawn by the dialog of HyDrawConnectorsList (behind
    ''' its licence check); L1 is erased and, on the saved drawing, L2's item ID edited as the property manager does:
    ''' UpdateConnectorList drops the one's row and rewrites the other's.
    ''' </summary>
    <Fact>
    Public Sub UpdateConnectorList_OfAListFromItsDialog_FollowsAnEraseAndAnEdit()
        Directory.CreateDirectory(Dir)
        Dim DrawingPath As String = Path.Combine(Dir, "connectorlist.dwg")
        ' The dialog reads the connection properties' unit categories from the library.
        Dim oUtility As New HyDrawCAD2024_Utility.CUtility
        oUtility.DataPath = Path.Combine(Path.GetDirectoryName(PlugIn), "HyDrawLibrary", "Data")
        Dim oHost As New AcadHost.Host(New StringReader(""), New StringWriter())
        oHost.Start({Core}, Nothing)
        Dim oDoc As Document = Application.DocumentManager.MdiActiveDocument
        Dim Lines As New List(Of String)
        Using tr As Transaction = oDoc.Database.TransactionManager.StartTransaction()
            For Each Y As Double In {0, 10}
                ' Each connection starts as a two-vertex polyline 20 units long, at y = 0 and y =
                ' 10.
                Dim oLine As New Polyline
                oLine.AddVertexAt(0, New Point2d(0, Y), 0, 0, 0)
                oLine.AddVertexAt(1, New Point2d(20, Y), 0, 0, 0)
                CType(tr.GetObject(oDoc.Database.CurrentSpaceId, OpenMode.ForWrite), BlockTableRecord).AppendEntity(oLine)
                tr.AddNewlyCreatedDBObject(oLine, True)
                Call New HyDrawCAD_Connections.CreateConnection().ChangePolylineToConnector(oDoc, tr, oLine, "Hose", "Hydraulic")
                ' Item IDs are numbered from Lines.Count + 1, so the first line gets "L1" and the
                ' second "L2".
                Call New HyDrawCAD_Connections.ConnectionProperties(oDoc).UpadateInternalPropertyValue(oLine, New HyDrawSystem.PropertySpec("ItemID", "Item ID", "L" & (Lines.Count + 1)))
                Lines.Add(oLine.Handle.ToString())
            Next
            tr.Commit()
        End Using
        oDoc.Database.SaveAs(DrawingPath, DwgVersion.Current)
        oHost.Stop()
        Dim Output As String = Nothing
        ' The script selects hose mode, goes to the next page, inserts the table at two points and
        ' erases L1. The connectors-list DLL is loaded as an extra plug-in.
        RunAndReadRows(DrawingPath, "VESTHyDrawConnectorList", String.Join(vbLf, "set RbtnHose 1", "click ButtNext", "click ButtInsert", "0,20", "60,0", "ERASE", Lines(0), ""), Output,
            Sub(oActive)
                HyDrawCAD_ConnectorsList.FConnectorsList.SetResourceManager(New VestLocalization.ResManager)
                HyDrawCAD_ConnectorsList.FConnectorsList.GetInstance(New ObjectIdCollection(Lines.Select(Function(h) Id(oActive, h)).ToArray())).Show()
            End Sub, Path.Combine(Path.GetDirectoryName(PlugIn), "HyDrawCADConnectorsList.dll"))
        Dim Rows As List(Of String()) = RunAndReadRows(DrawingPath & ".saved.dwg", "VESTHyDrawConnectorList", "UpdateConnectorList" & vbLf & "ALL" & vbLf, Output,
            Sub(oActive)
                Using tr As Transaction = oActive.Database.TransactionManager.StartTransaction()
                    Call New HyDrawCAD_Connections.ConnectionProperties(oActive).UpadateInternalPropertyValue(CType(tr.GetObject(Id(oActive, Lines(1)), OpenMode.ForRead), Entity), New HyDrawSystem.PropertySpec("ItemID", "Item ID", "L9"))
                    tr.Commit()
                End Using
                ' UpdateConnectorChange takes the decimal Handle.Value as a string, unlike the hex
                ' strings used with Id.
                HyDrawObjectsManager.UpdateConnectorChange(Id(oActive, Lines(1)).Handle.Value.ToString())
            End Sub)
        Assert.DoesNotContain("Error in command", Output)
        ' Only L2's row survives, and its first cell shows the new item ID "L9".
        Assert.Equal("L9", Assert.Single(Rows)(3))
    End Sub

    ''' <summary>The connector list dialog on hose lines L1 and L2: L2's empty cut length is typed in, then its row
    ''' moved up before Update: the typed length reaches L2 and L1 keeps none.</summary>
    <Fact>
    Public Sub ConnectorListDialog_UpdateWritesTheEditOfARowMovedUp()
        Directory.CreateDirectory(Dir)
        Dim DrawingPath As String = Path.Combine(Dir, "connectormove.dwg")
        Dim oUtility As New HyDrawCAD2024_Utility.CUtility
        oUtility.DataPath = Path.Combine(Path.GetDirectoryName(PlugIn), "HyDrawLibrary", "Data")
        Dim oHost As New AcadHost.Host(New StringReader(""), New StringWriter())
        oHost.Start({Core}, Nothing)
        Dim oDoc As Document = Application.DocumentManager.MdiActiveDocument
        Dim Lines As New List(Of String)
        Using tr As Transaction = oDoc.Database.TransactionManager.StartTransaction()
            For Each Y As Double In {0, 10}
                Dim oLine As New Polyline
                oLine.AddVertexAt(0, New Point2d(0, Y), 0, 0, 0)
                oLine.AddVertexAt(1, New Point2d(20, Y), 0, 0, 0)
                ModelSpace(tr, oDoc.Database).AppendEntity(oLine)
                tr.AddNewlyCreatedDBObject(oLine, True)
                Call New HyDrawCAD_Connections.CreateConnection().ChangePolylineToConnector(oDoc, tr, oLine, "Hose", "Hydraulic")
                Call New HyDrawCAD_Connections.ConnectionProperties(oDoc).UpadateInternalPropertyValue(oLine, New HyDrawSystem.PropertySpec("ItemID", "Item ID", "L" & (Lines.Count + 1)))
                Dim oModel As New HyDrawSystem.Properties
                ' Each line gets an empty CutLength model property, so the typed length is the
                ' only value either line can hold afterwards.
                oModel.AddProperty(New HyDrawSystem.PropertySpec("CutLength", "Cut length", ""))
                Call New ObvaRia.SymbolProperty(oDoc).SaveSymbolProperties(oLine, oModel, "ModelData")
                Lines.Add(oLine.Handle.ToString())
            Next
            tr.Commit()
        End Using
        oDoc.Database.SaveAs(DrawingPath, DwgVersion.Current)
        oHost.Stop()
        ' The script types 500 into L2's CutLength cell, selects L1's and then L2's LineID cells,
        ' moves L2's row up and clicks Update.
        oHost = New AcadHost.Host(New StringReader(String.Join(vbLf, "set RbtnHose 1", "click ButtNext", "choose DataGridConnectorList L2 CutLength", "set DataGridConnectorList 500",
            "choose DataGridConnectorList L1 LineID", "choose DataGridConnectorList L2 LineID", "click ButtUp", "click BtnUpdate", "")), New StringWriter())
        oHost.Start({Core, Path.Combine(Path.GetDirectoryName(PlugIn), "HyDrawCADConnectorsList.dll")}, DrawingPath)
        oDoc = Application.DocumentManager.MdiActiveDocument
        HyDrawCAD_ConnectorsList.FConnectorsList.SetResourceManager(New VestLocalization.ResManager)
        HyDrawCAD_ConnectorsList.FConnectorsList.GetInstance(New ObjectIdCollection(Lines.Select(Function(h) Id(oDoc, h)).ToArray())).Show()
        ' Update's question is answered Yes, its default button, as the host does.
        HostDialogs.Dialogs.Attach(Function() Nothing, New StringWriter(), Sub(Line) Return)
        oHost.Run()
        ' The dialog handler is attached only for the Run that clicks Update and is detached
        ' straight after it.
        HostDialogs.Dialogs.Detach()
        oHost.Stop()
        Dim CutLengths As New List(Of String)
        Using tr As Transaction = oDoc.Database.TransactionManager.StartTransaction()
            ' Cut lengths are read back in the order of Lines, so index 0 is L1 and index 1 is L2.
            For Each Handle As String In Lines
                Dim oCon As New HyDrawSystem.Connection
                Call New HyDrawCAD_Connections.ConnectionProperties(oDoc).ReadData(CType(tr.GetObject(Id(oDoc, Handle), OpenMode.ForRead), Polyline), oCon)
                CutLengths.Add(CStr(oCon.ModelData.Item("CutLength").Value))
            Next
        End Using
        ' L1 still has an empty length and L2 has "500", even though L2's row moved above L1's
        ' before Update.
        Assert.Equal({"", "500"}, CutLengths)
    End Sub

    ''' <summary>
    ''' A connector list row of two hose lines, the first ending at a jumping reference whose mark another jumping reference
    ''' carries with the line (same line ID) drawn on from it; the second line is erased: UpdateConnectorList rebuilds the row
    ''' from the line that continues the first past the jumping references, as it does past a hose.
    ''' </summary>
    <Fact>
    Public Sub UpdateConnectorList_RebuildsTheRowFromTheLineContinuedAtAJumpingReference()
        Directory.CreateDirectory(Dir)
        Dim DrawingPath As String = Path.Combine(Dir, "connectorjump.dwg")
        Dim oUtility As New HyDrawCAD2024_Utility.CUtility
        oUtility.DataPath = Path.Combine(Path.GetDirectoryName(PlugIn), "HyDrawLibrary", "Data")
        Dim oHost As New AcadHost.Host(New StringReader(""), New StringWriter())
        oHost.Start({Core}, Nothing)
        Dim oDoc As Document = Application.DocumentManager.MdiActiveDocument
        Dim Lines As New List(Of Handle)
        Using tr As Transaction = oDoc.Database.TransactionManager.StartTransaction()
            RegApps(tr, oDoc.Database, "JumpingReference", "VESTHyDrawConnectorList")
            Dim ms As BlockTableRecord = ModelSpace(tr, oDoc.Database)
            Dim bt As BlockTable = CType(tr.GetObject(oDoc.Database.BlockTableId, OpenMode.ForWrite), BlockTable)
            ' "JR" is a block holding a reference to "PORT" at its origin. The two JR references
            ' are the jumping references.
            Dim oPort As New BlockTableRecord With {.Name = "PORT"}
            Dim oJump As New BlockTableRecord With {.Name = "JR"}
            For Each oDef As BlockTableRecord In {oPort, oJump}
                bt.Add(oDef)
                tr.AddNewlyCreatedDBObject(oDef, True)
            Next
            Dim oPortRef As New BlockReference(Point3d.Origin, oPort.ObjectId)
            oJump.AppendEntity(oPortRef)
            tr.AddNewlyCreatedDBObject(oPortRef, True)
            Dim Jumps As New List(Of BlockReference)
            ' The jumping references sit at x = 20 and x = 80 on the x-axis.
            For Each X As Double In {20, 80}
                Dim oRef As New BlockReference(New Point3d(X, 0, 0), oJump.ObjectId)
                ms.AppendEntity(oRef)
                tr.AddNewlyCreatedDBObject(oRef, True)
                Jumps.Add(oRef)
            Next
            For Each Ends As Point2d() In {({New Point2d(0, 0), New Point2d(20, 0)}), ({New Point2d(80, 0), New Point2d(100, 0)}), ({New Point2d(0, 10), New Point2d(20, 10)})}
                Dim oLine As New Polyline
                oLine.AddVertexAt(0, Ends(0), 0, 0, 0)
                oLine.AddVertexAt(1, Ends(1), 0, 0, 0)
                ms.AppendEntity(oLine)
                tr.AddNewlyCreatedDBObject(oLine, True)
                Lines.Add(oLine.Handle)
            Next
            ' Mark, sheet, grid, circuit type, block name, the line's handle, alignment.
            For i As Integer = 0 To 1
                Jumps(i).XData = New ResultBuffer(New TypedValue(1001, "JumpingReference"), New TypedValue(1000, "A"), New TypedValue(1000, ""), New TypedValue(1000, ""),
                    New TypedValue(1000, ""), New TypedValue(1000, "JR"), New TypedValue(1000, Lines(i).Value.ToString()), New TypedValue(1000, ""))
            Next
            For i As Integer = 0 To 2
                Dim oLine As Polyline = CType(tr.GetObject(Id(oDoc, Lines(i).ToString()), OpenMode.ForWrite), Polyline)
                Call New HyDrawCAD_Connections.CreateConnection().ChangePolylineToConnector(oDoc, tr, oLine, "Hose", "Hydraulic")
                Call New HyDrawCAD_Connections.ConnectionProperties(oDoc).UpadateInternalPropertyValue(oLine, New HyDrawSystem.PropertySpec("ItemID", "Item ID", If(i < 2, "H1", "H2")))
            Next
            Dim oTable As Table = AddTable(tr, ms, "VESTHyDrawConnectorList", {"LineID"}, {New String() {"KEY" & Lines(0).Value & ",KEY" & Lines(2).Value, "H1"}})
            oTable.Rows(0).SetCustomData("TableType", "HoseConnectorList")
            ' The row is not changed but is flagged erased, so UpdateConnectorList rebuilds it.
            oTable.Rows(1).SetCustomData("IsChanged", "False")
            oTable.Rows(1).SetCustomData("IsErased", "True")
            tr.Commit()
        End Using
        oDoc.Database.SaveAs(DrawingPath, DwgVersion.Current)
        oHost.Stop()
        Dim Output As String = Nothing
        Dim Rows As List(Of String()) = RunAndReadRows(DrawingPath, "VESTHyDrawConnectorList", "UpdateConnectorList" & vbLf & "ALL" & vbLf, Output,
            Sub(oActive) EraseItem(oActive, Lines(2).ToString()))
        Assert.Equal("KEY" & Lines(1).Value, Assert.Single(Rows)(0))
    End Sub

    ''' <summary>A hose list's changed row, picked first with a plain table: the table without list data is passed over and the row still rewritten.</summary>
    <Fact>
    Public Sub UpdateHoseList_PickedWithAPlainTable_RewritesTheChangedRow()
        Directory.CreateDirectory(Dir)
        Dim DrawingPath As String = Path.Combine(Dir, "hoseplain.dwg")
        Dim Picked As String
        Using db As New Database(True, True)
            Using tr As Transaction = db.TransactionManager.StartTransaction()
                RegApps(tr, db, "VESTHyDrawHoseList")
                Dim ms As BlockTableRecord = ModelSpace(tr, db)
                ' The hose-list row has key "KEY1_COMP", quantity "1" and the old description
                ' "OLD".
                Dim oTable As Table = AddTable(tr, ms, "VESTHyDrawHoseList", {"Quantity", "Description"}, {New String() {"KEY1_COMP", "1", "OLD"}})
                oTable.Rows(1).SetCustomData("IsChanged", "True")
                ' The new description is held as custom data on the Description cell, with
                ' DATATYPE 0, and the row is flagged changed.
                oTable.Cells(1, 1).SetCustomData("DESCRIPTION", "NEW")
                oTable.Cells(1, 1).SetCustomData("DATATYPE", 0)
                ' The plain table has no XData, so RunAndReadRows never selects it. It only
                ' appears in the pick set.
                Dim oPlain As New Table
                ms.AppendEntity(oPlain)
                tr.AddNewlyCreatedDBObject(oPlain, True)
                Picked = oTable.Handle.ToString() & " " & oPlain.Handle.ToString()
                tr.Commit()
            End Using
            db.SaveAs(DrawingPath, DwgVersion.Current)
        End Using
        Dim Output As String = Nothing
        ' Both tables are picked before UpdateHoseList is typed, so the command starts with a
        ' selection that includes the plain table.
        Dim Rows As List(Of String()) = RunAndReadRows(DrawingPath, "VESTHyDrawHoseList", "PICK " & Picked & vbLf & "UpdateHoseList", Output, Sub(oDoc) Return)
        ' After the Handle and IsErased slots, the row shows IsChanged "False", quantity "1" and
        ' the description taken from the cell's custom data.
        Assert.Equal({"False", "1", "NEW"}, Assert.Single(Rows).Skip(2))
    End Sub

    ''' <summary>HyDrawConnectorsList is registered and, the licence stand-in refusing, ends at its check before any prompt.</summary>
    <Fact>
    Public Sub HyDrawConnectorsList_StopsAtTheLicenceCheck()
        Dim Output As New StringWriter()
        Dim oHost As New AcadHost.Host(New StringReader("HyDrawConnectorsList" & vbLf), Output)
        ' Only the connectors-list DLL is loaded, with no drawing opened.
        oHost.Start({Path.Combine(Path.GetDirectoryName(PlugIn), "HyDrawCADConnectorsList.dll")}, Nothing)
        oHost.Run()
        oHost.Stop()
        ' The output lines are joined with "|". The expected text is just the command echo and the
        ' next prompt, so no prompt appears in between.
        Assert.Equal("Command: HyDrawConnectorsList|Command:", Output.ToString().Trim().Replace(Environment.NewLine, "|"))
    End Sub

    ''' <summary>An erased accessory row of one symbol is rebuilt without taking the accessory row of a symbol whose handle begins with the same digits.</summary>
    <Fact>
    Public Sub UpdatePartList_KeepsTheAccessoryRowOfAnotherSymbolWithALongerHandle()
        Directory.CreateDirectory(Dir)
        Dim DrawingPath As String = Path.Combine(Dir, "partaccessories.dwg")
        Dim TableHandle, Kept As String
        Using db As New Database(True, True)
            Using tr As Transaction = db.TransactionManager.StartTransaction()
                RegApps(tr, db, "VESTHyDraw", "VESTHyDrawPartsList")
                Dim ms As BlockTableRecord = ModelSpace(tr, db)
                Dim Owner As BlockReference = AddSymbol(tr, ms, 0, "Valve", "1", "Check valve")
                ' Points until the next handle is ten times the owner's, so the owner's digits begin the other's.
                Dim oPoint As DBPoint
                ' With consecutive handles, if the owner has handle 40, points fill handles up to
                ' 399 and the next symbol gets 400. "KEY40_ACCESSORY" is then a prefix of
                ' "KEY400_ACCESSORY".
                Do
                    oPoint = New DBPoint
                    ms.AppendEntity(oPoint)
                    tr.AddNewlyCreatedDBObject(oPoint, True)
                Loop While oPoint.Handle.Value < Owner.Handle.Value * 10 - 1
                Dim Other As BlockReference = AddSymbol(tr, ms, 20, "Valve", "2", "Ball valve")
                Kept = "KEY" & Other.Handle.Value & "_ACCESSORY"
                Dim oTable As Table = AddTable(tr, ms, "VESTHyDrawPartsList", {"ItemID", "Quantity", "Description"}, {
                    New String() {"KEY" & Owner.Handle.Value & "_ACCESSORY", "A1", "1", "FILTER"},
                    New String() {Kept, "A2", "1", "GAUGE"}})
                ' Only the owner's accessory row is flagged erased. The other symbol's row is left
                ' unflagged.
                oTable.Rows(1).SetCustomData("IsErased", "True")
                TableHandle = oTable.Handle.ToString()
                tr.Commit()
            End Using
            db.SaveAs(DrawingPath, DwgVersion.Current)
        End Using
        Dim Output As String = Nothing
        Dim Rows As List(Of String()) = RunAndReadRows(DrawingPath, "VESTHyDrawPartsList", "UpdatePartList" & vbLf & TableHandle & vbLf, Output, Sub(oDoc) Return)
        Assert.DoesNotContain("Error in command", Output)
        ' The other symbol's row survives as the only row, so rebuilding the owner's row did not
        ' match it through the shared leading digits.
        Assert.Equal({Kept}, Rows.Select(Function(r) r(0)))
    End Sub
End Class

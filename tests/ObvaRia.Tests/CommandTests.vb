' Tests that run the plug-in's commands through a host that reads typed lines, starts with the
' plug-in on a drawing, runs, and stops. The constructor points the library paths at the library
' built beside the tests and builds the shared drawing: two valves, plus a connector polyline
' between the facing ports, saved to a unique temp path. Most tests call Run, which types a
' command followed by SAVE to a second file and opens that file to read the result back through
' Read, References and Ports. A few tests instead start a host on the drawing and call the
' plug-in's classes directly before stopping it. Handles travel as hex strings because that is how
' they are typed as picks.
Imports System.IO
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Xunit

''' <summary>
''' The core's commands typed in the AutoCAD stand-in's host on a drawing of two relief valves from the
''' shipped symbol library, at 0,0 and 2,0, joined by a connection from the first one's right port to the
''' second one's left port; each result is read back from the saved drawing.
''' </summary>
Public Class CommandTests
    ''' <summary>
    ''' The plug-in DLL and the library both sit in the test assembly's folder, so the tests depend
    ''' on the build copying them there.
    ''' </summary>
    Private Shared ReadOnly PlugIn As String = Path.Combine(Path.GetDirectoryName(GetType(CommandTests).Assembly.Location), "ObvaRia.dll")
    Private Shared ReadOnly Library As String = Path.Combine(Path.GetDirectoryName(PlugIn), "HyDrawLibrary")
    ''' <summary>
    ''' The GUID makes each instance's drawing unique, so tests never share or overwrite one
    ''' another's files.
    ''' </summary>
    Friend ReadOnly DrawingPath As String = Path.Combine(Path.GetTempPath(), "obvaria-" & Guid.NewGuid.ToString("N") & ".dwg")
    ''' <summary>The handles of the two valves and of the connection.</summary>
    Friend ReadOnly Valve1, Valve2, Connection As String

    ''' <summary>Points the library paths at the library built beside the tests, as a user sets them in
    ''' Options, and saves the drawing.</summary>
    Public Sub New()
        ' The library paths are set before any host starts, because InsertLibrarySymbol and the
        ' dialogs resolve data and symbols from them.
        Dim oUtility As New HyDrawCAD2024_Utility.CUtility
        oUtility.DataPath = Path.Combine(Library, "Data")
        oUtility.SymbolLibraryPath = Path.Combine(Library, "Symbols")
        oUtility.SubSystemDataPath = Path.Combine(Library, "SubSystems")
        Dim oHost As New AcadHost.Host(New StringReader("SAVE " & DrawingPath & vbLf), New StringWriter())
        ' Nothing as the drawing starts the host on a new drawing. The SAVE line then writes it to
        ' DrawingPath when Run is called below.
        oHost.Start({PlugIn}, Nothing)
        Dim oValves As ObjectId() = {InsertLibrarySymbol("RELIEF_VALVE", "Valves", "Valve", 0, 0), InsertLibrarySymbol("RELIEF_VALVE", "Valves", "Valve", 2, 0)}
        Dim oDoc As Document = Application.DocumentManager.MdiActiveDocument
        Using tr As Transaction = oDoc.Database.TransactionManager.StartTransaction()
            Dim oLine As New Polyline
            For Each i As Integer In {0, 1}
                Dim oValve As BlockReference = CType(tr.GetObject(oValves(i), OpenMode.ForRead), BlockReference)
                ' For i = 0 the code takes Ports(...)(1), the first valve's right port; for i = 1
                ' it takes Ports(...)(0), the second valve's left port. Each port's position is
                ' taken from block space into world space with the valve's BlockTransform, and Y
                ' is forced to 0. The result is a straight polyline along the X axis between the
                ' facing ports.
                oLine.AddVertexAt(i, New Point2d(Ports(tr, oValves(i))(1 - i).Position.TransformBy(oValve.BlockTransform).X, 0), 0, 0, 0)
            Next
            Dim ms As BlockTableRecord = CType(tr.GetObject(oDoc.Database.CurrentSpaceId, OpenMode.ForWrite), BlockTableRecord)
            ms.AppendEntity(oLine)
            tr.AddNewlyCreatedDBObject(oLine, True)
            ' The polyline is turned into a Hose connector in the same transaction, so the
            ' connector exists before the commit and the save.
            Call New HyDrawCAD_Connections.CreateConnection().ChangePolylineToConnector(oDoc, tr, oLine, "Hose", "Hydraulic")
            tr.Commit()
            ' Hex Handle strings are the form typed as picks at the command line, and Read parses
            ' them back.
            Valve1 = oValves(0).Handle.ToString()
            Valve2 = oValves(1).Handle.ToString()
            Connection = oLine.Handle.ToString()
        End Using
        ' Run executes the typed SAVE, which writes the committed drawing to DrawingPath.
        oHost.Run()
        oHost.Stop()
    End Sub

    ''' <summary>Inserts a symbol of the shipped library through CInsertSymbol, as the library explorer does.</summary>
    Private Shared Function InsertLibrarySymbol(ByVal Name As String, ByVal Folder As String, ByVal ComponentType As String, ByVal X As Double, ByVal Y As Double) As ObjectId
        ' The folder is built as Library\Symbols\Hydraulic Symbols\Symbols\<Folder>\<Folder>dwg,
        ' for example ...\Valves\Valvesdwg.
        Dim oInsert As New ObvaRia.CInsertSymbol With {.AskInsertionPoint = False, .InsertPointX = X, .InsertPointY = Y,
            .DataLibrary = "Generic", .SymbolType = "Hydraulic", .ComponentType = ComponentType, .DrawingName = Name & ".dwg",
            .DrawingFolderPath = Path.Combine(Library, "Symbols", "Hydraulic Symbols", "Symbols", Folder, Folder & "dwg")}
        Dim SymbolId As ObjectId, Message As String = ""
        Assert.True(oInsert.InsertSymbol(SymbolId, Message), Message)
        Return SymbolId
    End Function

    ''' <summary>The PORT blocks of a symbol's definition, from left to right.</summary>
    Private Shared Function Ports(ByVal tr As Transaction, ByVal SymbolId As ObjectId) As BlockReference()
        ' The reference is opened only to reach its BlockTableRecord, which is the symbol's
        ' definition.
        Dim oDef As BlockTableRecord = CType(tr.GetObject(CType(tr.GetObject(SymbolId, OpenMode.ForRead), BlockReference).BlockTableRecord, OpenMode.ForRead), BlockTableRecord)
        ' Every nested block reference in the definition counts as a port. OrderBy is stable, so
        ' ports with the same X keep definition order, and index 0 is always the leftmost.
        Return oDef.Cast(Of ObjectId)().Select(Function(id) tr.GetObject(id, OpenMode.ForRead)).OfType(Of BlockReference)().OrderBy(Function(p) p.Position.X).ToArray()
    End Function

    ''' <summary>Runs the host on the drawing with the typed lines, saves it and opens the saved drawing.</summary>
    Friend Function Run(ByVal Typed As String) As Document
        ' Saving to a separate file leaves DrawingPath unchanged for the test's own later steps.
        Dim Saved As String = DrawingPath & ".saved.dwg"
        ' SAVE is appended after the typed lines, so the result is written whatever the command
        ' leaves on screen.
        Dim oHost As New AcadHost.Host(New StringReader(Typed & vbLf & "SAVE " & Saved & vbLf), New StringWriter())
        oHost.Start({PlugIn}, DrawingPath)
        oHost.Run()
        oHost.Stop()
        ' The False argument is forReadOnly, so the saved drawing opens writable.
        Return Application.DocumentManager.Open(Saved, False)
    End Function

    ''' <summary>
    ''' Turns a hex handle string into the object opened for read: "1F" becomes 31, then a Handle,
    ''' then an ObjectId without creating one. The cast to T throws if the object has another type.
    ''' </summary>
    Friend Shared Function Read(Of T As DBObject)(ByVal tr As Transaction, ByVal oDoc As Document, ByVal Handle As String) As T
        Return CType(tr.GetObject(oDoc.Database.GetObjectId(False, New Handle(Convert.ToInt64(Handle, 16)), 0), OpenMode.ForRead), T)
    End Function

    ''' <summary>The block references in model space.</summary>
    Private Shared Function References(ByVal tr As Transaction, ByVal oDoc As Document) As BlockReference()
        ' CurrentSpaceId is model space in these drawings, since nothing switches layouts.
        Dim ms As BlockTableRecord = CType(tr.GetObject(oDoc.Database.CurrentSpaceId, OpenMode.ForRead), BlockTableRecord)
        Return ms.Cast(Of ObjectId)().Select(Function(id) tr.GetObject(id, OpenMode.ForRead)).OfType(Of BlockReference)().ToArray()
    End Function

    ''' <summary>
    ''' Run("") only saves, so this test checks the drawing exactly as the constructor built it.
    ''' </summary>
    <Fact>
    Public Sub LibrarySymbolIsInsertedWithItsPropertiesAndItemNumber()
        Dim oDoc As Document = Run("")
        Using tr As Transaction = oDoc.Database.TransactionManager.StartTransaction()
            Dim oValve As BlockReference = Read(Of BlockReference)(tr, oDoc, Valve2)
            Assert.Equal(New Point3d(2, 0, 0), oValve.Position)
            Assert.Equal("Valve", New ObvaRia.SymbolProperty(oDoc).GetComponentType(oValve))
            Dim oItem As AttributeReference = CType(tr.GetObject(oValve.AttributeCollection(0), OpenMode.ForRead), AttributeReference)
            ' The second valve inserted gets item number 2, which shows that numbering follows
            ' insertion order. The ITEM# attribute is the first one on the reference.
            Assert.Equal({"ITEM#", "2"}, {oItem.Tag, oItem.TextString})
        End Using
    End Sub

    <Fact>
    Public Sub DeleteSymbolErasesTheSelectedSymbolOnly()
        ' The connector is a polyline, not a block reference, so References lists only the
        ' remaining valve.
        Dim oDoc As Document = Run("DeleteSymbol" & vbLf & Valve1 & vbLf)
        Using tr As Transaction = oDoc.Database.TransactionManager.StartTransaction()
            Assert.Equal({Valve2}, References(tr, oDoc).Select(Function(r) r.Handle.ToString()).ToArray())
        End Using
    End Sub

    <Fact>
    Public Sub HyDrawMoveMovesTheSelectedSymbolOnly()
        ' After the pick, the empty line ends selection, and the base point 0,0 with second point
        ' 0,1 gives a displacement of 0,1, taking Valve2 from 2,0 to 2,1.
        Dim oDoc As Document = Run("HyDrawMove" & vbLf & Valve2 & vbLf & vbLf & "0,0" & vbLf & "0,1" & vbLf)
        Using tr As Transaction = oDoc.Database.TransactionManager.StartTransaction()
            Assert.Equal(New Point3d(2, 1, 0), Read(Of BlockReference)(tr, oDoc, Valve2).Position)
            Assert.Equal(New Point3d(0, 0, 0), Read(Of BlockReference)(tr, oDoc, Valve1).Position)
        End Using
    End Sub

    <Fact>
    Public Sub HyDrawMoveMovesAStackTogetherAndKeepsItsRecord()
        Dim oDoc As Document = Application.DocumentManager.Open(DrawingPath, False)
        ' Stack members are recorded as decimal handle strings, the same form that GetItembyID
        ' uses.
        Dim Members As String() = {Valve1, Valve2}.Select(Function(h) Convert.ToInt64(h, 16).ToString()).ToArray()
        Using tr As Transaction = oDoc.Database.TransactionManager.StartTransaction()
            For Each Handle As String In {Valve1, Valve2}
                ' Both valves get the same StackData record: code 1001 names the application and
                ' two 1000 strings list the members.
                Read(Of BlockReference)(tr, oDoc, Handle).XData = New ResultBuffer(New TypedValue(1001, "StackData"), New TypedValue(1000, Members(0)), New TypedValue(1000, Members(1)))
            Next
            tr.Commit()
        End Using
        ' Writing back to DrawingPath makes Run start from the stacked drawing.
        oDoc.Database.SaveAs(DrawingPath, DwgVersion.Current)
        ' Picking only Valve2 with displacement 1,1 moves the whole stack: Valve1 goes from 0,0 to
        ' 1,1 and Valve2 from 2,0 to 3,1.
        oDoc = Run("HyDrawMove" & vbLf & Valve2 & vbLf & vbLf & "0,0" & vbLf & "1,1" & vbLf)
        Using tr As Transaction = oDoc.Database.TransactionManager.StartTransaction()
            Assert.Equal(New Point3d(1, 1, 0), Read(Of BlockReference)(tr, oDoc, Valve1).Position)
            Assert.Equal(New Point3d(3, 1, 0), Read(Of BlockReference)(tr, oDoc, Valve2).Position)
            ' Skip(1) drops the 1001 application-name entry, leaving just the member strings.
            Dim Stack As String() = Read(Of BlockReference)(tr, oDoc, Valve1).GetXDataForApplication("StackData").AsArray().Skip(1).Select(Function(v) CStr(v.Value)).ToArray()
            Assert.Equal(Members, Stack)
        End Using
    End Sub
    <Fact>
    Public Sub EnvDrawsAnEnvelopeAndSplitsTheCrossingConnectionAtAPort()
        ' The corners 1,-1 and 3,1 frame Valve2 at 2,0. The envelope's left side at X = 1 crosses
        ' the connector, which runs along Y = 0 between the valves.
        Dim oDoc As Document = Run("Env" & vbLf & "1,-1" & vbLf & "3,1" & vbLf)
        Using tr As Transaction = oDoc.Database.TransactionManager.StartTransaction()
            Dim oEntities As Entity() = CType(tr.GetObject(oDoc.Database.CurrentSpaceId, OpenMode.ForRead), BlockTableRecord).Cast(Of ObjectId)().Select(Function(id) CType(tr.GetObject(id, OpenMode.ForRead), Entity)).ToArray()
            ' The XData filter is needed because the connector is also a polyline.
            Dim oEnvelope As Polyline() = oEntities.OfType(Of Polyline)().Where(Function(p) p.GetXDataForApplication("VESTHyDrawEnv") IsNot Nothing).ToArray()
            ' 3,-1 is the corner derived from the typed X of the second point and Y of the first.
            Assert.Contains(New Point3d(3, -1, 0), oEnvelope.SelectMany(Function(p) Enumerable.Range(0, p.NumberOfVertices).Select(Function(i) p.GetPoint3dAt(i))))
            Assert.All(oEnvelope, Sub(p) Assert.Equal("HIDDEN", p.Linetype)) ' the settings' envelope line type, from the product's HyDrawiso.lin
            ' The connection now ends short of the envelope's left side, where an envelope port stands.
            Assert.True(Read(Of Polyline)(tr, oDoc, Connection).EndPoint.X < 1)
            ' An envelope port is expected within 0.1 of 1,0, where the connector met the
            ' envelope's left side.
            Assert.Contains(oEntities.OfType(Of BlockReference)().Where(Function(r) r.GetXDataForApplication("EnvelopeData") IsNot Nothing), Function(r) Math.Abs(r.Position.X - 1) < 0.1 AndAlso Math.Abs(r.Position.Y) < 0.1)
        End Using
    End Sub

    <Fact>
    Public Sub EnvDrawsAnEnvelopeOnANewDrawing()
        ' 10,5 is the second corner typed by EnvelopeOnANewDrawing.
        Dim oEnvelope As Polyline = EnvelopeOnANewDrawing(".new.dwg")
        Assert.Contains(New Point3d(10, 5, 0), Enumerable.Range(0, oEnvelope.NumberOfVertices).Select(Function(i) oEnvelope.GetPoint3dAt(i)))
        Assert.Equal("HIDDEN", oEnvelope.Linetype)
    End Sub

    ''' <summary>Runs Env from 0,0 to 10,5 on a new drawing, saves it beside the test drawing and reads the envelope back.</summary>
    Private Function EnvelopeOnANewDrawing(Suffix As String) As Polyline
        ' The suffix gives each caller its own output file beside the test drawing.
        Dim Saved As String = DrawingPath & Suffix
        Dim oHost As New AcadHost.Host(New StringReader("Env" & vbLf & "0,0" & vbLf & "10,5" & vbLf & "SAVE " & Saved & vbLf), New StringWriter())
        oHost.Start({PlugIn}, Nothing)
        oHost.Run()
        oHost.Stop()
        Dim oDoc As Document = Application.DocumentManager.Open(Saved, False)
        Using tr As Transaction = oDoc.Database.TransactionManager.StartTransaction()
            Dim oSpace As BlockTableRecord = CType(tr.GetObject(oDoc.Database.CurrentSpaceId, OpenMode.ForRead), BlockTableRecord)
            ' Single requires exactly one envelope polyline in the new drawing.
            Return oSpace.Cast(Of ObjectId)().Select(Function(id) tr.GetObject(id, OpenMode.ForRead)).OfType(Of Polyline)().Single(Function(p) p.GetXDataForApplication("VESTHyDrawEnv") IsNot Nothing)
        End Using
    End Function

    ''' <summary>A settings width below the thinnest line weight gives the envelope no weight, not the 0.05 one.</summary>
    <Fact>
    Public Sub EnvGivesTheEnvelopeTheLineWeightAtOrBelowTheSettingsWidth()
        ' The settings read here are restored in Finally, so the changed width does not leak into
        ' later tests.
        Dim Before As HyDrawCAD2024_Utility.Settings = HyDrawCAD2024_Utility.CUtility.ReadData(Nothing)
        Try
            Dim oSettings As HyDrawCAD2024_Utility.Settings = HyDrawCAD2024_Utility.CUtility.ReadData(Nothing)
            ' A width of 0.03 lies below 0.05, the thinnest weight above zero, so the envelope is
            ' expected to get LineWeight000.
            oSettings.EnvelopeLineWeight = 0.03
            HyDrawCAD2024_Utility.CUtility.SaveData(oSettings, Nothing)
            Assert.Equal(LineWeight.LineWeight000, EnvelopeOnANewDrawing(".weight.dwg").LineWeight)
        Finally
            HyDrawCAD2024_Utility.CUtility.SaveData(Before, Nothing)
        End Try
    End Sub

    <Fact>
    Public Sub PortPlacesANamedPortBlock()
        ' The typed answers are port name P, a second part T, and the point 5,5; the name
        ' attribute combines them as P(T).
        Dim oDoc As Document = Run("Port" & vbLf & "P" & vbLf & "T" & vbLf & "5,5" & vbLf)
        Using tr As Transaction = oDoc.Database.TransactionManager.StartTransaction()
            ' Block names are compared in upper case, so a port definition stored as Port or port
            ' also matches.
            Dim oPort As BlockReference = References(tr, oDoc).Single(Function(r) r.Name.ToUpperInvariant() = "PORT")
            Assert.Equal(New Point3d(5, 5, 0), oPort.Position)
            Dim oName As AttributeReference = CType(tr.GetObject(oPort.AttributeCollection(0), OpenMode.ForRead), AttributeReference)
            Assert.Equal("P(T)", oName.TextString)
        End Using
    End Sub

    <Fact>
    Public Sub SymbolPortAddsAPortToTheSymbolsDefinition()
        ' After picking Valve1, the answers are name P, an empty line for the second part, and the
        ' point 0,0.3.
        Dim oDoc As Document = Run("SymbolPort" & vbLf & Valve1 & vbLf & "P" & vbLf & "" & vbLf & "0,0.3" & vbLf)
        Using tr As Transaction = oDoc.Database.TransactionManager.StartTransaction()
            Dim oValve As BlockReference = Read(Of BlockReference)(tr, oDoc, Valve1)
            Dim oPorts As BlockReference() = Ports(tr, oValve.ObjectId)
            ' The relief valve's two ports plus the new one give three ports in the definition.
            Assert.Equal(3, oPorts.Length)
            ' Ports are stored in block space, so each is taken to world space before the
            ' comparison, with a tolerance of 1e-6.
            Assert.Contains(oPorts, Function(p) p.Position.TransformBy(oValve.BlockTransform).DistanceTo(New Point3d(0, 0.3, 0)) < 0.000001)
        End Using
    End Sub

    <Fact>
    Public Sub TerPlacesATerminatorOnTheFreePort()
        Dim oDoc As Document = Application.DocumentManager.Open(DrawingPath, False)
        Dim Port, Circle As String
        Using tr As Transaction = oDoc.Database.TransactionManager.StartTransaction()
            ' Index 0 is Valve1's left port.
            Dim oPort As BlockReference = Ports(tr, Read(Of BlockReference)(tr, oDoc, Valve1).ObjectId)(0)
            Port = oPort.Handle.ToString()
            ' The first entity in the port's definition is taken as the circle that the nested
            ' pick ends on.
            Circle = CType(tr.GetObject(oPort.BlockTableRecord, OpenMode.ForRead), BlockTableRecord).Cast(Of ObjectId)().First().Handle.ToString()
        End Using
        ' The pick goes through the symbol and its port to the port's circle.
        oDoc = Run("Ter" & vbLf & Valve1 & "/" & Port & "/" & Circle & vbLf & "^C" & vbLf)
        Using tr As Transaction = oDoc.Database.TransactionManager.StartTransaction()
            Dim oTerminator As BlockReference = References(tr, oDoc).Single(Function(r) r.Name = "PortTerminator")
            Assert.True(oTerminator.Position.DistanceTo(New Point3d(-0.3937, 0, 0)) < 0.000001)
            ' The port's TerminatorHandle XData holds the terminator's handle as a decimal value
            ' in its second entry, after the application name.
            Assert.Equal(oTerminator.Handle.Value.ToString(), Read(Of BlockReference)(tr, oDoc, Port).GetXDataForApplication("TerminatorHandle").AsArray()(1).Value.ToString())
        End Using
    End Sub

    ''' <summary>Mirroring a symbol in its stack leaves a copy of it (a second reference of its definition) as it was.</summary>
    <Fact>
    Public Sub MirrorStackedSymbolLeavesACopyOfTheSymbolAsItWas()
        ' The host is started but never run, so the calls below act directly on the open drawing.
        Dim oHost As New AcadHost.Host(New StringReader(""), New StringWriter())
        oHost.Start({PlugIn}, DrawingPath)
        Try
            Dim oDoc As Document = Application.DocumentManager.MdiActiveDocument
            Dim oCopy As BlockReference, Stack As New ObjectIdCollection
            Using tr As Transaction = oDoc.Database.TransactionManager.StartTransaction()
                Dim oValve As BlockReference = Read(Of BlockReference)(tr, oDoc, Valve1)
                ' The copy is a second reference to Valve1's definition, placed at 0,5, while the
                ' stack holds only Valve1.
                oCopy = New BlockReference(New Point3d(0, 5, 0), oValve.BlockTableRecord)
                CType(tr.GetObject(oDoc.Database.CurrentSpaceId, OpenMode.ForWrite), BlockTableRecord).AppendEntity(oCopy)
                tr.AddNewlyCreatedDBObject(oCopy, True)
                Stack.Add(oValve.ObjectId)
                ' The stack's extents are computed inside the same transaction that adds the copy,
                ' before MirrorStackedSymbol is called.
                HyDrawCAD_CommonFunction.CCommand.GetStackSymbolEXtents(tr, Stack)
                tr.Commit()
            End Using
            Call New HyDrawCAD_CommonFunction.CCommand(oDoc).MirrorStackedSymbol(Stack(0), True)
            Using tr As Transaction = oDoc.Database.TransactionManager.StartTransaction()
                ' The copy's ports come back sorted left to right, and each port's first attribute
                ' position is read.
                Dim oNames = Ports(tr, oCopy.ObjectId).Select(Function(p) CType(tr.GetObject(p.AttributeCollection(0), OpenMode.ForRead), AttributeReference).Position)
                Assert.Equal({New Point3d(-9, 1, 0), New Point3d(11, 1, 0)}, oNames.ToArray())
            End Using
        Finally
            oHost.Stop()
        End Try
    End Sub

    <Fact>
    Public Sub EscAtTheInsertionPointLeavesNoSymbolDefinitionBehind()
        ' The typed ^C cancels the insertion-point prompt that AskInsertionPoint = True opens.
        Dim oHost As New AcadHost.Host(New StringReader("^C" & vbLf), New StringWriter())
        oHost.Start({PlugIn}, DrawingPath)
        Try
            Dim db As Database = Application.DocumentManager.MdiActiveDocument.Database
            ' The function counts block table records in its own transaction, so it can run both
            ' before and after the insert.
            Dim Definitions As Func(Of Integer) = Function()
                                                      Using tr As Transaction = db.TransactionManager.StartTransaction()
                                                          Return CType(tr.GetObject(db.BlockTableId, OpenMode.ForRead), BlockTable).Cast(Of ObjectId)().Count()
                                                      End Using
                                                  End Function
            Dim Before As Integer = Definitions()
            Dim oInsert As New ObvaRia.CInsertSymbol With {.AskInsertionPoint = True, .DataLibrary = "Generic", .SymbolType = "Hydraulic", .ComponentType = "Valve",
                .DrawingName = "RELIEF_VALVE.dwg", .DrawingFolderPath = Path.Combine(Library, "Symbols", "Hydraulic Symbols", "Symbols", "Valves", "Valvesdwg")}
            Dim SymbolId As ObjectId, Message As String = ""
            ' InsertSymbol returns False when the pick is cancelled.
            Assert.False(oInsert.InsertSymbol(SymbolId, Message, False, ObjectId.Null))
            ' An unchanged count means the valve definition loaded for the insert is not left in
            ' the block table.
            Assert.Equal(Before, Definitions())
        Finally
            oHost.Stop()
        End Try
    End Sub

    ''' <summary>An accessory of an envelope drawn left of the origin, whose item number lies at a negative X, gets its balloon.</summary>
    <Fact>
    Public Sub AnEnvelopeLeftOfTheOriginGetsItsAccessoryBalloon()
        ' The corners -10,-5 and -4,-1 put the whole envelope at negative X.
        Dim oDoc As Document = Run("Env" & vbLf & "-10,-5" & vbLf & "-4,-1" & vbLf)
        Dim oSymbols As New ObvaRia.SymbolProperty(oDoc), oEnvelope As Polyline
        Using tr As Transaction = oDoc.Database.TransactionManager.StartTransaction()
            ' The envelope is opened for write because AddEnvelopeDisplayTextHandle stores the
            ' text handle on it.
            oEnvelope = CType(tr.GetObject(oDoc.Database.CurrentSpaceId, OpenMode.ForRead), BlockTableRecord).Cast(Of ObjectId)().Select(Function(id) tr.GetObject(id, OpenMode.ForWrite)).OfType(Of Polyline)().Single(Function(p) p.GetXDataForApplication("VESTHyDrawEnv") IsNot Nothing)
            ' The item text F-1 is created for accessory index 0 with height 0.1, and its handle
            ' is recorded under the tag AccessoryID0, which the balloon call looks up.
            oSymbols.AddEnvelopeDisplayTextHandle(oEnvelope, "AccessoryID0", oSymbols.AddEnvelopeAccessoryItemIDText(tr, oEnvelope, 0, "F-1", 0.1, True))
            tr.Commit()
        End Using
        ' The balloon is drawn after the commit, so it finds the tag already stored on the
        ' envelope.
        oSymbols.DrawEnvelopeAccssryBalloon(oEnvelope.ObjectId, "AccessoryID0", HyDrawCAD2024_Utility.Settings.EnumBalloonType.kCircle)
        Using tr As Transaction = oDoc.Database.TransactionManager.StartTransaction()
            Dim oTags As Collection = Nothing
            ' GetSymbolBalloonIDs fills oTags by reference with the tags that have balloons.
            oSymbols.GetSymbolBalloonIDs(tr, oEnvelope.Handle, oTags, False)
            Assert.Contains("AccessoryID0", oTags.Cast(Of String)())
        End Using
    End Sub
End Class

' Drives the orifice-disc command end to end inside a scripted host: it inserts a relief-valve
' symbol from the shipped library, tags its leftmost port as port 1 named P and draws a hose
' connection leaving that port to the left. It then calls the command's private insertion by
' reflection while a timer answers its modal dialog. The host's typed lines run afterwards and
' save the drawing, which is reopened as a plain database to check the valve and disc link each
' other and the disc sits across the line.
Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Xunit

Public Class OrificeDiscTests
    ''' <summary>
    ''' A fresh folder per run, named by a GUID, so concurrent runs never share settings or saved
    ''' drawings.
    ''' </summary>
    Private Shared ReadOnly Dir As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "orifice-" & Guid.NewGuid.ToString("N"))).FullName
    Private Shared ReadOnly Library As String = Path.Combine(Path.GetDirectoryName(GetType(OrificeDiscTests).Assembly.Location), "HyDrawLibrary")

    ''' <summary>Settings of its own, pointed at the shipped library as a user does in Options.</summary>
    Shared Sub New()
        ' Set before the utility is created, so settings kept under this variable go to this run's
        ' folder.
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", Path.Combine(Dir, "config"))
        Dim oUtility As New HyDrawCAD2024_Utility.CUtility
        oUtility.DataPath = Path.Combine(Library, "Data")
        oUtility.SymbolLibraryPath = Path.Combine(Library, "Symbols")
        oUtility.SubSystemDataPath = Path.Combine(Library, "SubSystems")
    End Sub

    ''' <summary>A host with 039 loaded, reading the typed lines.</summary>
    Private Shared Function StartHost(ByVal Typed As String) As AcadHost.Host
        ' The host reads its commands from the typed text; what it prints goes to a writer nobody
        ' reads.
        Dim oHost As New AcadHost.Host(New StringReader(Typed), New StringWriter())
        oHost.Start({GetType(BrariRa.InsertOrificeDisk).Assembly.Location}, Nothing)
        Return oHost
    End Function

    ''' <summary>A control of a form, as its designer names it.</summary>
    Private Shared Function Field(Of T)(ByVal Owner As Object, ByVal Name As String) As T
        ' Designer controls in Visual Basic are WithEvents members, which compile to properties,
        ' so this looks up a non-public property rather than a field.
        Return CType(Owner.GetType().GetProperty(Name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Owner), T)
    End Function

    ''' <summary>
    ''' JalnoVikInsertOrificeDisk behind its licence check, on a relief valve of the shipped library
    ''' whose port P is numbered 1 (DualPortName) and has a connection leaving it to the left: the
    ''' dialog lists the shipped disc and its linked models, and OK puts the disc on the line.
    ''' </summary>
    <Fact>
    Public Sub InsertOrificeDisk_PutsTheShippedDiscOnTheLineOfPort1AndLinksItToTheSymbol()
        Dim Saved As String = Path.Combine(Dir, "orifice.dwg")
        Dim oHost As AcadHost.Host = StartHost("0,0" & vbLf & "SAVE " & Saved & vbLf)
        Dim oDoc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim oInsert As New ObvaRia.CInsertSymbol With {.AskInsertionPoint = False, .DataLibrary = "Generic", .SymbolType = "Hydraulic",
            .ComponentType = "Valve", .DrawingName = "RELIEF_VALVE.dwg", .DrawingFolderPath = Path.Combine(Library, "Symbols", "Hydraulic Symbols", "Symbols", "Valves", "Valvesdwg")}
        Dim ValveId As ObjectId, Message As String = "", PortX As Double
        ' On failure, Message carries the reason, and the assertion shows it.
        Assert.True(oInsert.InsertSymbol(ValveId, Message), Message)
        Using tr As Transaction = oDoc.Database.TransactionManager.StartTransaction()
            ' An application name must be registered before XData can carry it, so DualPortName is
            ' added first.
            Dim oRegApps As RegAppTable = CType(tr.GetObject(oDoc.Database.RegAppTableId, OpenMode.ForWrite), RegAppTable)
            Dim oRegApp As New RegAppTableRecord With {.Name = "DualPortName"}
            oRegApps.Add(oRegApp)
            tr.AddNewlyCreatedDBObject(oRegApp, True)
            Dim oValve As BlockReference = CType(tr.GetObject(ValveId, OpenMode.ForRead), BlockReference)
            Dim oDef As BlockTableRecord = CType(tr.GetObject(oValve.BlockTableRecord, OpenMode.ForRead), BlockTableRecord)
            ' The port is the leftmost block reference nested in the valve's definition.
            Dim oPort As BlockReference = oDef.Cast(Of ObjectId)().Select(Function(id) tr.GetObject(id, OpenMode.ForRead)).OfType(Of BlockReference)().OrderBy(Function(p) p.Position.X).First()
            Dim oName As AttributeReference = CType(tr.GetObject(oPort.AttributeCollection(0), OpenMode.ForWrite), AttributeReference)
            ' Group 1001 names the application, followed by the port's number "1", its name "P"
            ' and a real value.
            oName.XData = New ResultBuffer(New TypedValue(1001, "DualPortName"), New TypedValue(1000, "1"), New TypedValue(1000, "P"), New TypedValue(1040, 2.0))
            ' The port's position is in block coordinates, so the valve's transform brings it into
            ' the drawing.
            PortX = oPort.Position.TransformBy(oValve.BlockTransform).X
            Dim oLine As New Polyline
            ' Vertices at PortX, PortX−2 and PortX−4 on y = 0; with the port at X = 10 they are
            ' 10, 8 and 6, so the line runs left from the port.
            For i As Integer = 0 To 2
                oLine.AddVertexAt(i, New Point2d(PortX - 2 * i, 0), 0, 0, 0)
            Next
            Dim ms As BlockTableRecord = CType(tr.GetObject(oDoc.Database.CurrentSpaceId, OpenMode.ForWrite), BlockTableRecord)
            ms.AppendEntity(oLine)
            tr.AddNewlyCreatedDBObject(oLine, True)
            ' Made a connector inside the same transaction, before the commit.
            Call New HyDrawCAD_Connections.CreateConnection().ChangePolylineToConnector(oDoc, tr, oLine, "Hose", "Hydraulic")
            tr.Commit()
        End Using

        ' The dialog is answered as a user does: the first disc is selected, its models listed, OK pressed.
        Dim Models As Integer = -1
        ' The dialog is modal, so the Invoke below blocks; this WinForms timer fires from the
        ' dialog's message loop to answer it.
        Dim oTimer As New System.Windows.Forms.Timer With {.Interval = 50}
        AddHandler oTimer.Tick, Sub()
                                    ' ToList copies the open forms because clicking OK closes the
                                    ' form while they are being walked.
                                    For Each oForm As BrariRa.FinsertOrificeDisc In System.Windows.Forms.Application.OpenForms.OfType(Of BrariRa.FinsertOrificeDisc)().ToList()
                                        oTimer.Stop()
                                        Models = Field(Of DataGridView)(oForm, "LVComp").RowCount
                                        Field(Of Button)(oForm, "ButSave").PerformClick()
                                    Next
                                End Sub
        oTimer.Start()
        Dim oCommand As New BrariRa.InsertOrificeDisk
        ' The public command's licence check is bypassed, so the document field it would have set
        ' is filled by hand.
        GetType(BrariRa.InsertOrificeDisk).GetField("acDoc", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(oCommand, oDoc)
        GetType(BrariRa.InsertOrificeDisk).GetMethod("InsertOrificeShape", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(oCommand, {oDoc, ValveId})
        oTimer.Dispose()
        ' Only now does the host run the typed lines, so the drawing is saved after the disc is
        ' placed.
        oHost.Run()
        oHost.Stop()
        ' Models stays −1 when the dialog never appeared.
        Assert.Equal(2, Models)

        Using db As New Database(False, True)
            db.ReadDwgFile(Saved, FileShare.Read, True, "")
            Using tr As Transaction = db.TransactionManager.StartTransaction()
                ' Handles persist through the save, so the valve's handle finds it in the reopened
                ' file.
                Dim oValve As BlockReference = CType(tr.GetObject(db.GetObjectId(False, ValveId.Handle, 0), OpenMode.ForRead), BlockReference)
                ' Item 0 is the application name and item 1 the disc's handle as decimal text,
                ' hence CLng.
                Dim oLink As TypedValue() = oValve.GetXDataForApplication("OrificeDisk").AsArray()
                Dim oDisc As BlockReference = CType(tr.GetObject(db.GetObjectId(False, New Handle(CLng(oLink(1).Value)), 0), OpenMode.ForRead), BlockReference)
                ' After its application name, the disc holds the valve's handle in decimal and the
                ' port number 1.
                Assert.Equal({CStr(ValveId.Handle.Value), "1"}, oDisc.GetXDataForApplication("OrificeDisk").AsArray().Skip(1).Select(Function(v) CStr(v.Value)).ToArray())
                ' Turned across the line, on the line left of the port.
                Dim oDiscLines As Line() = CType(tr.GetObject(oDisc.BlockTableRecord, OpenMode.ForRead), BlockTableRecord).Cast(Of ObjectId)().Select(Function(id) tr.GetObject(id, OpenMode.ForRead)).OfType(Of Line)().ToArray()
                Assert.Equal(2, oDiscLines.Length)
                ' Equal start and end X makes each line vertical, across the horizontal
                ' connection.
                Assert.All(oDiscLines, Sub(l) Assert.Equal(l.StartPoint.X, l.EndPoint.X, 6))
                Assert.True(oDisc.Position.X < PortX AndAlso oDisc.Position.Y = 0, oDisc.Position.ToString())
            End Using
        End Using
    End Sub
End Class

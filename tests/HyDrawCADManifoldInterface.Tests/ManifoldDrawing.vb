Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Xunit
Imports Application = Autodesk.AutoCAD.ApplicationServices.Core.Application

''' <summary>
''' A saved drawing of two valves from the shipped symbol library (relief valves, or the given symbol), at 0,0 and 2,0, with the given cavity
''' name, joined by a connection and inside a manifold envelope; then a host on it whose dialogs are answered
''' as a user does: each message box with its default button (its text noted), each save dialog with XmlPath.
''' The envelope is drawn by the core's Env. With a port cavity, each valve's free port (with no cavity name, no valves:
''' one hose across) has a hose leaving the envelope: Env splits it at the edge and puts an envelope port there, which
''' the user names P1, P2 and gives the port cavity. Typed: the lines of that session (none: no envelope).
''' </summary>
Public Class ManifoldDrawing
    Public Shared ReadOnly Dir As String = Path.GetDirectoryName(GetType(ManifoldDrawing).Assembly.Location)
    Private Shared ReadOnly Library As String = Path.Combine(Dir, "HyDrawLibrary")
    Public ReadOnly XmlPath As String = Path.Combine(Path.GetTempPath(), "manifold-" & Guid.NewGuid.ToString("N") & ".xml")
    Public ReadOnly DrawingPath As String = Path.ChangeExtension(XmlPath, ".dwg")
    Public ReadOnly Messages As New List(Of String)
    ''' <summary>How many ticks each open save dialog has been seen: it is answered once its folder is listed.</summary>
    Private ReadOnly DialogTicks As New Dictionary(Of Form, Integer)
    ''' <summary>The handle of the envelope.</summary>
    Public ReadOnly Envelope As String

    Public Sub New(ByVal CavityName As String, Optional ByVal PortCavityName As String = Nothing, Optional ByVal Valve As String = "RELIEF_VALVE", Optional ByVal Typed As String = "Env" & vbLf & "-2,-2" & vbLf & "4,2" & vbLf)
        Dim oUtility As New HyDrawCAD2024_Utility.CUtility
        oUtility.DataPath = Path.Combine(Library, "Data")
        oUtility.SymbolLibraryPath = Path.Combine(Library, "Symbols")
        oUtility.SubSystemDataPath = Path.Combine(Library, "SubSystems")
        Dim oHost As New AcadHost.Host(New StringReader(Typed), New StringWriter())
        oHost.Start({Path.Combine(Dir, "ObvaRia.dll")}, Nothing)
        Dim oValves As ObjectId() = If(CavityName Is Nothing, {}, {InsertLibrarySymbol(0, CavityName, Valve), InsertLibrarySymbol(2, CavityName, Valve)})
        Dim oDoc As Document = Application.DocumentManager.MdiActiveDocument
        Using tr As Transaction = oDoc.Database.TransactionManager.StartTransaction()
            ' The hoses along y = 0 (from, to): between the valves and, with a port cavity, from each one's free port out
            ' of the envelope; with no valves one hose across the envelope.
            Dim Hoses As New List(Of Double())
            If oValves.Length = 0 Then Hoses.Add({-3, 5}) Else Hoses.Add({PortX(tr, oValves(0)).Max(), PortX(tr, oValves(1)).Min()})
            If oValves.Length > 0 AndAlso PortCavityName IsNot Nothing Then Hoses.AddRange({New Double() {PortX(tr, oValves(0)).Min(), -3}, New Double() {PortX(tr, oValves(1)).Max(), 5}})
            Dim ms As BlockTableRecord = CType(tr.GetObject(oDoc.Database.CurrentSpaceId, OpenMode.ForWrite), BlockTableRecord)
            For Each oEnds As Double() In Hoses
                Dim oLine As New Polyline
                oLine.AddVertexAt(0, New Point2d(oEnds(0), 0), 0, 0, 0)
                oLine.AddVertexAt(1, New Point2d(oEnds(1), 0), 0, 0, 0)
                ms.AppendEntity(oLine)
                tr.AddNewlyCreatedDBObject(oLine, True)
                Call New HyDrawCAD_Connections.CreateConnection().ChangePolylineToConnector(oDoc, tr, oLine, "Hose", "Hydraulic")
            Next
            tr.Commit()
        End Using
        oHost.Run()
        Using tr As Transaction = oDoc.Database.TransactionManager.StartTransaction()
            Dim oSpace As IEnumerable(Of DBObject) = CType(tr.GetObject(oDoc.Database.CurrentSpaceId, OpenMode.ForRead), BlockTableRecord).Cast(Of ObjectId)().Select(Function(id) tr.GetObject(id, OpenMode.ForRead))
            Envelope = oSpace.OfType(Of Polyline)().SingleOrDefault(Function(p) p.GetXDataForApplication("VESTHyDrawEnv") IsNot Nothing)?.Handle.ToString()
            Dim oPorts As BlockReference() = oSpace.OfType(Of BlockReference)().Where(Function(r) r.GetXDataForApplication("EnvelopeData") IsNot Nothing).ToArray()
            For n As Integer = 1 To If(PortCavityName Is Nothing, 0, oPorts.Length)
                SetCavityName(oPorts(n - 1), PortCavityName)
                Call New ObvaRia.SymbolProperty(oDoc).UpadateItemID(oPorts(n - 1), "P" & n)
            Next
            tr.Commit()
        End Using
        oDoc.Database.SaveAs(DrawingPath, DwgVersion.Current)
        oHost.Stop()
    End Sub

    ''' <summary>A host on the saved drawing with the core and the given plug-ins loaded, reading the typed lines.</summary>
    Public Function Start(ByVal Typed As String, ByVal Output As TextWriter, ByVal ParamArray PlugIns As String()) As AcadHost.Host
        Dim oHost As New AcadHost.Host(New StringReader(Typed), Output)
        oHost.Start({"ObvaRia.dll"}.Concat(PlugIns).Select(Function(f) Path.Combine(Dir, f)), DrawingPath)
        Return oHost
    End Function

    ''' <summary>Runs the action while a timer answers the dialogs it opens.</summary>
    Public Sub Answering(ByVal Action As Action)
        Using oTimer As New Timer With {.Interval = 100}
            AddHandler oTimer.Tick, AddressOf AnswerDialogs
            oTimer.Start()
            Action()
        End Using
    End Sub

    ''' <summary>Inserts a valve of the shipped library through CInsertSymbol and gives its CavityName (a property of the
    ''' library's valves) the cavity name.</summary>
    Private Shared Function InsertLibrarySymbol(ByVal X As Double, ByVal CavityName As String, ByVal Valve As String) As ObjectId
        Dim oInsert As New ObvaRia.CInsertSymbol With {.AskInsertionPoint = False, .InsertPointX = X, .InsertPointY = 0,
            .DataLibrary = "Generic", .SymbolType = "Hydraulic", .ComponentType = "Valve", .DrawingName = Valve & ".dwg",
            .DrawingFolderPath = Path.Combine(Library, "Symbols", "Hydraulic Symbols", "Symbols", "Valves", "Valvesdwg")}
        Dim SymbolId As ObjectId, Message As String = ""
        Assert.True(oInsert.InsertSymbol(SymbolId, Message), Message)
        Dim oDoc As Document = Application.DocumentManager.MdiActiveDocument
        Using tr As Transaction = oDoc.Database.TransactionManager.StartTransaction()
            SetCavityName(CType(tr.GetObject(SymbolId, OpenMode.ForRead), Entity), CavityName)
            tr.Commit()
        End Using
        Return SymbolId
    End Function

    ''' <summary>Gives a symbol's CavityName the cavity name, as a user does in its properties.</summary>
    Private Shared Sub SetCavityName(ByVal oEntity As Entity, ByVal CavityName As String)
        Dim oProperty As New ObvaRia.SymbolProperty(Application.DocumentManager.MdiActiveDocument)
        Dim oSymbol As Object = Nothing
        oProperty.ReadData(oEntity, oSymbol)
        oSymbol.ModelData.Item("CavityName").Value = CavityName
        oProperty.SaveSymbolProperties(oEntity, oSymbol.ModelData, "ModelData")
    End Sub

    ''' <summary>Where the PORT blocks of a symbol stand along X.</summary>
    Private Shared Function PortX(ByVal tr As Transaction, ByVal SymbolId As ObjectId) As Double()
        Dim oRef As BlockReference = CType(tr.GetObject(SymbolId, OpenMode.ForRead), BlockReference)
        Dim oDef As BlockTableRecord = CType(tr.GetObject(oRef.BlockTableRecord, OpenMode.ForRead), BlockTableRecord)
        Return oDef.Cast(Of ObjectId)().Select(Function(id) tr.GetObject(id, OpenMode.ForRead)).OfType(Of BlockReference)().
            Select(Function(p) p.Position.TransformBy(oRef.BlockTransform).X).ToArray()
    End Function

    Private Sub AnswerDialogs(ByVal sender As Object, ByVal e As EventArgs)
        Const Hidden As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Instance
        For Each oForm As Form In Windows.Forms.Application.OpenForms.Cast(Of Form)().ToList()
            Dim oOwner As Object = oForm.GetType().GetField("owner", Hidden)?.GetValue(oForm)
            If oForm.GetType().FullName.Contains("MessageBox") Then
                Messages.Add(oForm.Text & ": " & CStr(oForm.GetType().GetField("msgbox_text", Hidden).GetValue(oForm)))
                Dim oButton As Button = TryCast(oForm.AcceptButton, Button)
                If oButton IsNot Nothing Then oButton.PerformClick() Else oForm.Close()
            ElseIf TypeOf oOwner Is SaveFileDialog Then
                DialogTicks(oForm) = If(DialogTicks.ContainsKey(oForm), DialogTicks(oForm), 0) + 1
                If DialogTicks(oForm) < 10 Then Continue For
                CType(GetType(FileDialog).GetField("fileNameComboBox", Hidden).GetValue(oOwner), ComboBox).Text = XmlPath
                CType(GetType(FileDialog).GetField("openSaveButton", Hidden).GetValue(oOwner), Button).PerformClick()
            End If
        Next
    End Sub
End Class

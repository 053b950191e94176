Imports System.IO
Imports System.Reflection
Imports System.Xml.Linq
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Xunit

''' <summary>
''' The manifold export typed in the AutoCAD stand-in's host on a drawing of two relief valves from the
''' shipped symbol library, at 0,0 and 2,0, joined by a connection, inside an envelope drawn by Env.
''' Message boxes are answered with their default button and the save dialog with a file name.
''' </summary>
Public Class ExportManifoldTests
    Private Shared ReadOnly Dir As String = Path.GetDirectoryName(GetType(ExportManifoldTests).Assembly.Location)
    Private Shared ReadOnly Library As String = Path.Combine(Dir, "HyDrawLibrary")
    Private ReadOnly XmlPath As String = Path.Combine(Path.GetTempPath(), "manifold-" & Guid.NewGuid.ToString("N") & ".xml")
    Private ReadOnly Messages As New List(Of String)
    Private Envelope As String

    ''' <summary>Starts the host with the plug-ins, draws the valves and their connection, then runs the typed lines
    ''' while a timer answers the dialogs.</summary>
    Private Function Run(ByVal Typed As String, Optional ByVal CavityName As String = "CVT-10-2") As String
        Dim oUtility As New HyDrawCAD2024_Utility.CUtility
        oUtility.DataPath = Path.Combine(Library, "Data")
        oUtility.SymbolLibraryPath = Path.Combine(Library, "Symbols")
        oUtility.SubSystemDataPath = Path.Combine(Library, "SubSystems")
        Dim DrawingPath As String = Path.ChangeExtension(XmlPath, ".dwg")
        Dim oHost As New AcadHost.Host(New StringReader("SAVE " & DrawingPath & vbLf), New StringWriter())
        oHost.Start({"ObvaRia.dll"}.Select(Function(f) Path.Combine(Dir, f)), Nothing)
        Dim oValves As ObjectId() = {InsertLibrarySymbol(0, CavityName), InsertLibrarySymbol(2, CavityName)}
        Dim oDoc As Document = Application.DocumentManager.MdiActiveDocument
        Using tr As Transaction = oDoc.Database.TransactionManager.StartTransaction()
            Dim oLine As New Polyline
            oLine.AddVertexAt(0, New Point2d(PortX(tr, oValves(0)).Max(), 0), 0, 0, 0)
            oLine.AddVertexAt(1, New Point2d(PortX(tr, oValves(1)).Min(), 0), 0, 0, 0)
            Dim ms As BlockTableRecord = CType(tr.GetObject(oDoc.Database.CurrentSpaceId, OpenMode.ForWrite), BlockTableRecord)
            ms.AppendEntity(oLine)
            tr.AddNewlyCreatedDBObject(oLine, True)
            Call New HyDrawCAD_Connections.CreateConnection().ChangePolylineToConnector(oDoc, tr, oLine, "Hose", "Hydraulic")
            ' The manifold: an envelope around both valves.
            Dim oEnvelope As New Polyline With {.Closed = True}
            For Each oCorner As Point2d In {New Point2d(-2, -2), New Point2d(4, -2), New Point2d(4, 2), New Point2d(-2, 2)}
                oEnvelope.AddVertexAt(oEnvelope.NumberOfVertices, oCorner, 0, 0, 0)
            Next
            Dim oRegApps As RegAppTable = CType(tr.GetObject(oDoc.Database.RegAppTableId, OpenMode.ForWrite), RegAppTable)
            Dim oRegApp As New RegAppTableRecord With {.Name = "VESTHyDrawEnv"}
            oRegApps.Add(oRegApp)
            tr.AddNewlyCreatedDBObject(oRegApp, True)
            ms.AppendEntity(oEnvelope)
            tr.AddNewlyCreatedDBObject(oEnvelope, True)
            oEnvelope.XData = New ResultBuffer(New TypedValue(1001, "VESTHyDrawEnv"), New TypedValue(1000, "Envelope"))
            Envelope = oEnvelope.Handle.ToString()
            tr.Commit()
        End Using
        oHost.Run()
        oHost.Stop()
        Dim Output As New StringWriter()
        oHost = New AcadHost.Host(New StringReader(Typed.Replace("ENVELOPE", Envelope)), Output)
        oHost.Start({"ObvaRia.dll", "HyDrawCADManifoldInterface.dll"}.Select(Function(f) Path.Combine(Dir, f)), DrawingPath)
        Using oTimer As New Windows.Forms.Timer With {.Interval = 100}
            AddHandler oTimer.Tick, AddressOf AnswerDialogs
            oTimer.Start()
            oHost.Run()
        End Using
        oHost.Stop()
        Return Output.ToString()
    End Function

    Private Shared Function InsertLibrarySymbol(ByVal X As Double, ByVal CavityName As String) As ObjectId
        Dim oInsert As New ObvaRia.CInsertSymbol With {.AskInsertionPoint = False, .InsertPointX = X, .InsertPointY = 0,
            .DataLibrary = "Generic", .SymbolType = "Hydraulic", .ComponentType = "Valve", .DrawingName = "RELIEF_VALVE.dwg",
            .DrawingFolderPath = Path.Combine(Library, "Symbols", "Hydraulic Symbols", "Valves")}
        Dim SymbolId As ObjectId, Message As String = ""
        Assert.True(oInsert.InsertSymbol(SymbolId, Message), Message)
        ' The valve's cavity, as a user gives it in the properties.
        Dim oDoc As Document = Application.DocumentManager.MdiActiveDocument
        Using tr As Transaction = oDoc.Database.TransactionManager.StartTransaction()
            Dim oEntity As Entity = CType(tr.GetObject(SymbolId, OpenMode.ForRead), Entity)
            Dim oProperty As New ObvaRia.SymbolProperty(oDoc)
            Dim oComp As Object = Nothing
            oProperty.ReadData(oEntity, oComp)
            oComp.ModelData.AddProperty(New HyDrawSystem.PropertySpec With {.InternalName = "CavityName", .Name = "CavityName", .Value = CavityName})
            oProperty.SaveSymbolProperties(oEntity, oComp.ModelData, "ModelData")
            tr.Commit()
        End Using
        Return SymbolId
    End Function

    ''' <summary>Where the PORT blocks of a symbol stand along X.</summary>
    Private Shared Function PortX(ByVal tr As Transaction, ByVal SymbolId As ObjectId) As Double()
        Dim oRef As BlockReference = CType(tr.GetObject(SymbolId, OpenMode.ForRead), BlockReference)
        Dim oDef As BlockTableRecord = CType(tr.GetObject(oRef.BlockTableRecord, OpenMode.ForRead), BlockTableRecord)
        Return oDef.Cast(Of ObjectId)().Select(Function(id) tr.GetObject(id, OpenMode.ForRead)).OfType(Of BlockReference)().
            Select(Function(p) p.Position.TransformBy(oRef.BlockTransform).X).ToArray()
    End Function

    ''' <summary>Notes and presses the default button of each message box; gives the save dialog the file name.</summary>
    Private Sub AnswerDialogs(ByVal sender As Object, ByVal e As EventArgs)
        For Each oForm As Windows.Forms.Form In Windows.Forms.Application.OpenForms.Cast(Of Windows.Forms.Form)().ToList()
            If oForm.GetType().FullName.Contains("MessageBox") Then
                Messages.Add(oForm.Text & ": " & CStr(oForm.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(oForm)))
                Dim oButton As Windows.Forms.Button = TryCast(oForm.AcceptButton, Windows.Forms.Button)
                If oButton IsNot Nothing Then oButton.PerformClick() Else oForm.Close()
            End If
        Next
        Dim oDialog As Windows.Forms.SaveFileDialog = CType(GetType(HyDrawCAD_ManifoldInterface.ManifoldInterface).GetProperty("dlgSaveFile", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing), Windows.Forms.SaveFileDialog)
        If oDialog IsNot Nothing AndAlso CType(GetType(Windows.Forms.FileDialog).GetField("form", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(oDialog), Windows.Forms.Form).Visible Then
            CType(GetType(Windows.Forms.FileDialog).GetField("fileNameComboBox", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(oDialog), Windows.Forms.ComboBox).Text = XmlPath
            CType(GetType(Windows.Forms.FileDialog).GetField("openSaveButton", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(oDialog), Windows.Forms.Button).PerformClick()
        End If
    End Sub

    <Fact>
    Public Sub EXpManifoldWritesTheValvesInTheEnvelopeAsCavitiesOnOneNet()
        Run("EXpManifold" & vbLf & "ENVELOPE" & vbLf & vbLf)
        Assert.Empty(Messages)
        Dim oXml As XElement = XElement.Load(XmlPath)
        Dim oFootprints = oXml.Descendants("Footprint").ToList()
        Assert.Equal({"1", "2"}, oFootprints.Select(Function(f) f.Attribute("Component_ID").Value).ToArray())
        Assert.All(oFootprints, Sub(f) Assert.Equal("CVT-10-2", f.Attribute("Footprint_Name").Value))
        Assert.Equal({"NET-1"}, oXml.Descendants("Net").Select(Function(n) n.Attribute("Net_Name").Value).ToArray())
    End Sub

    <Fact>
    Public Sub EXpManifoldStopsWhenAValveHasNoCavity()
        Run("EXpManifold" & vbLf & "ENVELOPE" & vbLf & vbLf, CavityName:="")
        Assert.Equal({"ExportToMdtools: Cavity footprint name missing in" & Environment.NewLine & "Components colon 1 and 2."}, Messages)
        Assert.False(File.Exists(XmlPath))
    End Sub
End Class

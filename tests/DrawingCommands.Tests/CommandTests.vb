' Tests the drawing commands by typing lines into a scripted AutoCAD host, then checking either
' its console output or the drawing that results. RunHost loads three command assemblies, each
' found through a type it contains. It feeds the typed lines to the host and returns everything
' the host wrote. The solenoid test saves a drawing through typed commands and reads it back into
' a separate database. The display-property test works directly on an opened document: it tags a
' polyline as a connection through xdata, refreshes its display properties twice with different
' tables, and checks both the stored list and the MText left in model space.
Imports System.IO
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Xunit
Imports Application = Autodesk.AutoCAD.ApplicationServices.Core.Application

''' <summary>025, 038 and 070's commands typed in the AutoCAD host; 062's connection display formats.</summary>
Public Class CommandTests
    ''' <summary>
    ''' One temporary folder is shared by every run and test, and it also holds the host's
    ''' configuration folder.
    ''' </summary>
    Private Shared ReadOnly Dir As String = Path.Combine(Path.GetTempPath(), "drawing-commands-tests")

    ''' <summary>
    ''' A shared constructor runs before the class is first used, so XDG_CONFIG_HOME already points
    ''' under Dir before any host starts, and configuration located through that variable comes from
    ''' there.
    ''' </summary>
    Shared Sub New()
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", Path.Combine(Dir, "config"))
    End Sub

    ''' <summary>
    ''' Each line of Typed is one command or one answer to a prompt. Start gets Nothing where the
    ''' convert tests pass a drawing path. Run consumes the input, Stop shuts the host down, and all
    ''' the output is returned for assertions.
    ''' </summary>
    Private Shared Function RunHost(ByVal Typed As String) As String
        Dim output As New StringWriter()
        Dim host As New AcadHost.Host(New StringReader(Typed), output)
        host.Start({GetType(GallaNo.AutoRename).Assembly.Location, GetType(BelneTia.SolenoidInfo).Assembly.Location,
                    GetType(HyDraw_AddNewDisplayFormat.FDisplayFormat).Assembly.Location}, Nothing)
        host.Run()
        host.Stop()
        Return output.ToString()
    End Function

    <Fact>
    Public Sub SolenoidCommand_AddsNumberedSolenoidIDsToTheLibrarySymbol()
        ' SAVE writes into Dir, so the folder must exist first; creating it again when it already
        ' exists does nothing.
        Directory.CreateDirectory(Dir)
        Dim Saved As String = Path.Combine(Dir, "solenoids.dwg")
        ' Each SolenoidCommand is followed by its answer, so Y1 and then Y2 are added, and the
        ' final SAVE writes the drawing to the path that is read below.
        RunHost("SolenoidCommand" & vbLf & "Y1" & vbLf & "SolenoidCommand" & vbLf & "Y2" & vbLf & "SAVE " & Saved & vbLf)
        ' Building a database with False and True gives an empty database with no document, which
        ' ReadDwgFile then fills from the saved file.
        Using db As New Database(False, True)
            db.ReadDwgFile(Saved, FileShare.Read, True, "")
            Using tr As Transaction = db.TransactionManager.StartTransaction()
                Dim bt As BlockTable = tr.GetObject(db.BlockTableId, OpenMode.ForRead)
                Dim ms As BlockTableRecord = tr.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForRead)
                ' The assertion compares arrays in order, so the first call must produce
                ' Solenoid1ID and the second Solenoid2ID, in model-space order.
                Dim Defs = ms.Cast(Of ObjectId).Select(Function(id) tr.GetObject(id, OpenMode.ForRead)).OfType(Of AttributeDefinition).ToList()
                Assert.Equal({"Solenoid1ID=Y1", "Solenoid2ID=Y2"}, Defs.Select(Function(d) d.Tag & "=" & d.TextString).ToArray())
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub ItemIDAndBalloonCommands_StopAtTheLicenceCheck_DisplayFormatEndsOnAnEmptySelection()
        ' The last empty line answers the display-format command's selection prompt with nothing.
        ' The first two commands must neither be unknown nor print an error, and the third must
        ' reach its prompt.
        Dim Output As String = RunHost("HyDrawAssignItemID" & vbLf & "HyDrawUpdateBalloon" & vbLf & "AddDisplayFormat1" & vbLf & vbLf)
        Assert.DoesNotContain("Unknown command", Output)
        Assert.DoesNotContain("Error", Output)
        Assert.Contains("Select symbols and connections", Output)
    End Sub

    ''' <summary>A connection line showing display properties A and B; the library then lists A and C.</summary>
    <Fact>
    Public Sub RefreshDisplayProperty_AddsNewDropsUnusedAndShowsValues()
        ' Passing Nothing opens a new, blank document, which the rest of the test works on.
        Dim oDoc As Document = Application.DocumentManager.Open(Nothing, False)
        Dim oProps As New HyDrawCAD_Connections.ConnectionProperties(oDoc)
        Dim oLine As New Polyline()
        oLine.AddVertexAt(0, New Point2d(0, 0), 0, 0, 0)
        oLine.AddVertexAt(1, New Point2d(10, 0), 0, 0, 0)
        Using tr As Transaction = oDoc.Database.TransactionManager.StartTransaction()
            Dim bt As BlockTable = tr.GetObject(oDoc.Database.BlockTableId, OpenMode.ForRead)
            CType(tr.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForWrite), BlockTableRecord).AppendEntity(oLine)
            tr.AddNewlyCreatedDBObject(oLine, True)
            ' The application name must be in the RegApp table before xdata under that name can be
            ' attached to an entity.
            Dim oRegApps As RegAppTable = tr.GetObject(oDoc.Database.RegAppTableId, OpenMode.ForWrite)
            If Not oRegApps.Has("VESTHyDraw") Then oRegApps.Add(New RegAppTableRecord With {.Name = "VESTHyDraw"})
            ' Code 1001 names the application and code 1004 holds binary data, here the UTF-8
            ' bytes of the XML that marks the line as a connection.
            oLine.XData = New ResultBuffer(New TypedValue(1001, "VESTHyDraw"), New TypedValue(1004, System.Text.Encoding.UTF8.GetBytes("<HyDrawConnection />")))
            tr.Commit()
        End Using
        ' oEmpty only defines the three columns. Clone copies that schema without any rows, so
        ' every table below starts empty.
        Dim oEmpty As New DataTable
        oEmpty.Columns.Add("ID") : oEmpty.Columns.Add("InternalName") : oEmpty.Columns.Add("DisplayName")
        Dim oFirst As DataTable = oEmpty.Clone()
        oFirst.Rows.Add(1, "A", "Alpha") : oFirst.Rows.Add(2, "B", "Beta")
        oProps.RefreshDisplayProperty(oLine.ObjectId, oFirst, True, False, False)
        Dim oConnection As New HyDrawSystem.Connection
        ' A and B get the values 12 and 7, which the next call writes to the line's display texts.
        oConnection.ModelData.AddProperty(New HyDrawSystem.PropertySpec("A", "Alpha", "12"))
        oConnection.ModelData.AddProperty(New HyDrawSystem.PropertySpec("B", "Beta", "7"))
        oProps.UpdateAllDisplayPropertyValue(oConnection, oLine.ObjectId)
        Dim oLibrary As DataTable = oEmpty.Clone()
        ' The library keeps A under a new display name, drops B and adds C. After the refresh the
        ' stored list should be A then C, and only A's text "12" should remain: B's "7" goes, and
        ' C has no value.
        oLibrary.Rows.Add(1, "A", "Alpha2") : oLibrary.Rows.Add(3, "C", "Gamma")
        oProps.RefreshDisplayProperty(oLine.ObjectId, oLibrary, True, True, True)

        Dim oRead As New HyDrawSystem.Connection
        oProps.ReadData(oLine, oRead)
        Assert.Equal({"A", "C"}, oRead.Symbol.DisplayProperties.Cast(Of Object).Select(Function(p) CStr(p.InternalName)).ToArray())
        Using tr As Transaction = oDoc.Database.TransactionManager.StartTransaction()
            Dim bt As BlockTable = tr.GetObject(oDoc.Database.BlockTableId, OpenMode.ForRead)
            Dim ms As BlockTableRecord = tr.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForRead)
            ' Erased ids are filtered out, so a text removed by the refresh is not counted.
            Dim Texts = ms.Cast(Of ObjectId).Where(Function(id) Not id.IsErased).Select(Function(id) tr.GetObject(id, OpenMode.ForRead)).OfType(Of MText)
            Assert.Equal({"12"}, Texts.Select(Function(t) t.Contents).ToArray())
        End Using
    End Sub
End Class

' Loads the two add-in assemblies into one host for the whole test process and checks what a user
' meets: the licence gate cancelling a typed command, the update message for an older connection
' line, and the edit record kept in the drawing. NewDrawing is the shared entry point. Its first
' call turns off the explorer's start-up load in the application settings and starts the host;
' later calls open another drawing in that same host. Every call points the command line at the
' test's session text and output, and one test also starts a host in a separate process to open
' two saved drawings.
Imports System.IO
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports HyDrawCAD
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' HyDrawCAD loaded with the core into the AutoCAD stand-in's host, as a user starts it. The Library
''' Explorer (WPF) can't load under Mono, so its start-up option is turned off first, as in Options;
''' the host is one for the whole process, so the tests run one at a time.
''' </summary>
Public Class EventHandlerTests
    ''' <summary>
    ''' xUnit builds a new instance for each test, so each test gets its own writer to collect what
    ''' the host prints during its session.
    ''' </summary>
    Private ReadOnly Output As New StringWriter()

    ''' <summary>
    ''' Shared so that other test classes can type their lines into the same host once NewDrawing
    ''' has run.
    ''' </summary>
    Friend Shared Host As AcadHost.Host

    ''' <summary>
    ''' A new drawing in the host, which loads the core and HyDrawCAD once for the process, as AutoCAD
    ''' does; the host reads the session's lines.
    ''' </summary>
    Friend Shared Function NewDrawing(ByVal Session As String, ByVal Output As TextWriter) As AcadHost.Host
        ' The settings are saved before the host starts, so the assemblies' start-up reads the
        ' explorer option already turned off.
        If Host Is Nothing Then
            Dim oSettings As HyDrawCAD2024_Utility.Settings = HyDrawCAD2024_Utility.CUtility.ReadDefaultData(Nothing)
            oSettings.ExplorerLoadAtStartup = False
            HyDrawCAD2024_Utility.CUtility.SaveData(oSettings, Nothing)
            Dim Folder As String = Path.GetDirectoryName(GetType(EventHandlerTests).Assembly.Location)
            Host = New AcadHost.Host(New StringReader(""), Output)
            ' No drawing is named, so the host starts on a new one, with ObvaRia.dll listed before
            ' HyDrawCAD.dll.
            Host.Start({Path.Combine(Folder, "ObvaRia.dll"), Path.Combine(Folder, "HyDrawCAD.dll")}, Nothing)
        Else
            ' Later calls leave the host running and open another document in it, which becomes
            ' the active document the tests read.
            Application.DocumentManager.Open(Nothing, False)
        End If
        ' Reader and writer are replaced after Start, because the host was created with an empty
        ' reader and with the first caller's writer.
        CommandLine.In = New StringReader(Session)
        CommandLine.Out = Output
        Return Host
    End Function

    <Fact>
    Public Sub LicenceGateCancelsTheCommandAtItsStart()
        ' Env is typed with two corner points; the gate's cancel shows as ^C right after the first
        ' prompt, and the point lines draw nothing.
        NewDrawing("Env" & vbLf & "0,0" & vbLf & "5,5" & vbLf, Output).Run()
        Assert.Contains("Specify first corner point: ^C", Output.ToString())
        Dim oDoc As Document = Application.DocumentManager.MdiActiveDocument
        Using tr As Transaction = oDoc.TransactionManager.StartTransaction()
            Dim ms As BlockTableRecord = tr.GetObject(oDoc.Database.CurrentSpaceId, OpenMode.ForRead)
            ' No Polyline in the current space shows the command drew nothing.
            Assert.Empty(ms.Cast(Of ObjectId)().Where(Function(id) TypeOf tr.GetObject(id, OpenMode.ForRead) Is Polyline))
        End Using
    End Sub

    ''' <summary>A drawing of a connection line the connections part made, opened by a typed OPEN, shows no older-version
    ''' message; the same drawing with the line's AppVersion taken out (a line of an older version) shows it.</summary>
    <Fact>
    Public Sub ADrawingOfANewConnectionLineOpensWithoutTheUpdateMessage()
        NewDrawing("", Output)
        Dim oDoc As Document = Application.DocumentManager.MdiActiveDocument
        ' GUID file names keep these two drawings from colliding with other runs in the temp
        ' folder.
        Dim Saved As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString("N") & ".dwg")
        Dim Old As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString("N") & ".dwg")
        Using tr As Transaction = oDoc.TransactionManager.StartTransaction()
            Dim oLine As New Polyline
            oLine.AddVertexAt(0, New Autodesk.AutoCAD.Geometry.Point2d(0, 0), 0, 0, 0)
            oLine.AddVertexAt(1, New Autodesk.AutoCAD.Geometry.Point2d(20, 0), 0, 0, 0)
            CType(tr.GetObject(oDoc.Database.CurrentSpaceId, OpenMode.ForWrite), BlockTableRecord).AppendEntity(oLine)
            tr.AddNewlyCreatedDBObject(oLine, True)
            ' The conversion writes a VESTHyDraw Xrecord into the line's extension dictionary, and
            ' that record is edited below.
            Call New HyDrawCAD_Connections.CreateConnection().ChangePolylineToConnector(oDoc, tr, oLine, "Hose", "Hydraulic")
            ' The first save keeps the line exactly as converted, AppVersion property included.
            oDoc.Database.SaveAs(Saved, DwgVersion.Current)
            Dim oRecord As Xrecord = tr.GetObject(CType(tr.GetObject(oLine.ExtensionDictionary, OpenMode.ForRead), DBDictionary).GetAt("VESTHyDraw"), OpenMode.ForWrite)
            ' The XML can span several byte chunks, so every binary value is decoded as UTF-8 and
            ' the pieces are joined in order before editing.
            Dim strXml As String = String.Concat(oRecord.Data.AsArray().Where(Function(v) TypeOf v.Value Is Byte()).Select(Function(v) Text.Encoding.UTF8.GetString(CType(v.Value, Byte()))))
            strXml = Text.RegularExpressions.Regex.Replace(strXml, "<Property InternalName=""AppVersion""[^>]*/>", "")
            ' The record is rebuilt from its first value, unchanged, plus the edited XML as a
            ' single chunk.
            oRecord.Data = New ResultBuffer(oRecord.Data.AsArray()(0), New TypedValue(1004, Text.Encoding.UTF8.GetBytes(strXml)))
            oDoc.Database.SaveAs(Old, DwgVersion.Current)
            tr.Commit()
        End Using
        Dim Folder As String = Path.GetDirectoryName(GetType(EventHandlerTests).Assembly.Location)
        ' Each argument is quoted so that a path containing spaces stays one argument to mono.
        Dim Arguments As String = String.Join(" ", {Path.Combine(Folder, "AcadHost.exe"), "--load", Path.Combine(Folder, "ObvaRia.dll"), "--load", Path.Combine(Folder, "HyDrawCAD.dll")}.Select(Function(a) """" & a & """"))
        Using oProcess As Diagnostics.Process = Diagnostics.Process.Start(New Diagnostics.ProcessStartInfo("mono", Arguments) With {.RedirectStandardInput = True, .RedirectStandardOutput = True, .UseShellExecute = False})
            oProcess.StandardInput.Write("OPEN " & Saved & vbLf & "OPEN " & Old & vbLf & "QUIT" & vbLf)
            ' Closing standard input ends the typed session after QUIT; the output is read to the
            ' end before WaitForExit, so a full output pipe cannot stall the child while the test
            ' waits.
            oProcess.StandardInput.Close()
            Dim strOutput As String = oProcess.StandardOutput.ReadToEnd()
            oProcess.WaitForExit()
            ' The echo of the second OPEN splits the output: text before it belongs to the new
            ' drawing, text after it to the old one, and nOld > 0 confirms that echo is there.
            Dim nOld As Integer = strOutput.IndexOf("OPEN " & Old)
            Assert.True(nOld > 0, strOutput)
            Assert.DoesNotContain("The dialog ""HyDrawCAD"" is open", strOutput.Substring(0, nOld))
            Assert.Contains("The dialog ""HyDrawCAD"" is open", strOutput.Substring(nOld))
        End Using
    End Sub

    ''' <summary>The edit record the Library Explorer writes when a symbol is opened for editing.</summary>
    <Fact>
    Public Sub EditRecordGivesModeAndEditorTypeAndTakesANewType()
        NewDrawing("", Output)
        Dim oDoc As Document = Application.DocumentManager.MdiActiveDocument
        ' A fresh drawing has no AddEditType record, so reading gives None.
        Assert.Equal(PublicModule.EditMode.None, PublicModule.ReadEditModeAndTypeFromXData(Nothing, Nothing))
        Using tr As Transaction = oDoc.TransactionManager.StartTransaction()
            Dim nod As DBObject = tr.GetObject(oDoc.Database.NamedObjectsDictionaryId, OpenMode.ForWrite)
            nod.CreateExtensionDictionary()
            Dim dict As DBDictionary = tr.GetObject(nod.ExtensionDictionary, OpenMode.ForWrite)
            ' The values are read by position: a symbol path whose file name becomes the block
            ' name, the integer 3 that returns as the mode text, and the library name COMPONENT as
            ' the fourth value.
            Dim rec As New Xrecord With {.Data = New ResultBuffer(
                New TypedValue(DxfCode.ExtendedDataAsciiString, "C:\Symbols\VALVE.dwg"), New TypedValue(DxfCode.ExtendedDataInteger32, 3),
                New TypedValue(DxfCode.ExtendedDataControlString, "0.5"), New TypedValue(DxfCode.ExtendedDataRegAppName, "COMPONENT"),
                New TypedValue(DxfCode.ExtendedDataRegAppName, "False"), New TypedValue(DxfCode.ExtendedDataRegAppName, "1"),
                New TypedValue(DxfCode.ExtendedDataControlString, "0.5"), New TypedValue(DxfCode.ExtendedDataInteger32, 1))}
            dict.SetAt("AddEditType", rec)
            tr.AddNewlyCreatedDBObject(rec, True)
            tr.Commit()
        End Using
        ' Only the editor type is changed; the reads below check that the other stored fields
        ' still come back.
        PublicModule.UpdateEditTypeInXData(oDoc, PublicModule.EditorType.IsBlockEditor)
        Dim oType As PublicModule.EditorType, strLibrary As String = "", strBlock As String = "", strMode As String = ""
        Assert.Equal(PublicModule.EditMode.IsEditSymbol, PublicModule.ReadEditModeAndTypeFromXData(oType, strLibrary))
        Assert.Equal(PublicModule.EditorType.IsBlockEditor, oType)
        Assert.Equal("COMPONENT", strLibrary)
        ' strLibrary, now COMPONENT, goes in first; strBlock returns the stored path's file name
        ' without folder or extension.
        PublicModule.ReadEditModeFromXData(strLibrary, strBlock)
        Assert.Equal("VALVE", strBlock)
        Assert.True(PublicModule.IsOpenForEditing(strMode))
        ' IsOpenForEditing returns True and fills strMode with the stored integer as text.
        Assert.Equal("3", strMode)
    End Sub
End Class

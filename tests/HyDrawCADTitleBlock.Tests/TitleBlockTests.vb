' These tests drive the title block insert and edit dialogs with typed lines in a host, then save
' the drawing and read the saved file back. The shared constructor prepares the temp folder,
' config location and resource managers once, before any test. MakeTemplate writes the A3 template
' drawing. StartHost saves settings pointing at that template before any command runs.
' InsertAndEdit feeds one reader both to the dialogs and to the host, so the dialogs consume the
' first lines and the host then runs the final SAVE. ModelSpace, Attributes and Control read the
' results.
Imports System.IO
Imports System.Text
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports HyDrawCAD_TitleBlock
Imports HyDrawCAD2024_Utility
Imports Xunit

''' <summary>
''' The title block dialogs (opened by HyDrawInsertTitleBlock and HyDrawEditTitleBlock) used under Xvfb
''' on a drawing open in the AutoCAD stand-in's host, the result read from the saved drawing.
''' </summary>
Public Class TitleBlockTests
    Private Shared ReadOnly Dir As String = Path.Combine(Path.GetTempPath(), "titleblock-tests")

    ''' <summary>
    ''' Runs before the first test. Anything that reads XDG_CONFIG_HOME then looks under the test
    ''' folder, and both dialog classes get their resource manager before any dialog is made.
    ''' </summary>
    Shared Sub New()
        Directory.CreateDirectory(Dir)
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", Path.Combine(Dir, "config"))
        FInsertTitleBlock.SetResourceManager(New VestLocalization.ResManager)
        EditTitleBlock.SetResourceManager(New VestLocalization.ResManager)
    End Sub

    ''' <summary>An A3 template: border, title block with four attributes, on layer "Template A3".</summary>
    Private Shared Function MakeTemplate() As String
        ' Every call rewrites the same A3.dwg in Dir, so all tests share one template file.
        Dim file As String = Path.Combine(Dir, "A3.dwg")
        Using db As New Database(True, True)
            Using tr As Transaction = db.TransactionManager.StartTransaction()
                Dim lt As LayerTable = tr.GetObject(db.LayerTableId, OpenMode.ForWrite)
                lt.Add(New LayerTableRecord With {.Name = "Template A3"})
                Dim bt As BlockTable = tr.GetObject(db.BlockTableId, OpenMode.ForWrite)
                Dim border As New BlockTableRecord With {.Name = "HyDraw Border"}
                bt.Add(border)
                border.AppendEntity(New Line(New Point3d(0, 0, 0), New Point3d(420, 297, 0)))
                Dim title As New BlockTableRecord With {.Name = "HyDraw Title Block"}
                bt.Add(title)
                ' All four definitions default to "A3". Each prompt is the lowercased tag plus "
                ' prompt", for example "title prompt", and the typed lines and the import file
                ' find grid rows by these prompts.
                For Each tag As String In {"TITLE", "DRAWNBY", "DRAWINGNUMBER", "SHEETSIZE"}
                    title.AppendEntity(New AttributeDefinition With {.Tag = tag, .Prompt = tag.ToLowerInvariant() & " prompt", .TextString = "A3", .Height = 2.5})
                Next
                Dim ms As BlockTableRecord = tr.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
                ' Only the border reference goes on "Template A3"; the title block reference stays
                ' on the default layer.
                ms.AppendEntity(New BlockReference(Point3d.Origin, border.ObjectId) With {.Layer = "Template A3"})
                Dim titleRef As New BlockReference(New Point3d(300, 10, 0), title.ObjectId)
                ms.AppendEntity(titleRef)
                ' Every entity in the title block is an attribute definition, so each one yields
                ' one AttributeReference. BlockTransform places it relative to the insertion point
                ' (300,10).
                For Each id As ObjectId In title
                    Dim att As New AttributeReference()
                    att.SetAttributeFromBlock(tr.GetObject(id, OpenMode.ForRead), titleRef.BlockTransform)
                    titleRef.AttributeCollection.AppendAttribute(att)
                Next
                tr.Commit()
            End Using
            ' The save happens after the commit, so the block records and references are in the
            ' file.
            db.SaveAs(file, DwgVersion.Current)
        End Using
        Return file
    End Function

    ''' <summary>Starts the host on an empty drawing, with the template folder and A3 file set in
    ''' the options as a user does.</summary>
    Private Shared Function StartHost(ByVal input As TextReader, ByVal drawing As String) As AcadHost.Host
        Dim host As New AcadHost.Host(input, New StringWriter())
        ' A Nothing drawing gives the empty drawing. The import test passes the saved file
        ' instead, to reopen it.
        host.Start(New String() {}, drawing)
        Dim doc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim oSettings As Settings = CUtility.ReadData(doc)
        oSettings.TitleBlockPath = Path.GetDirectoryName(MakeTemplate())
        ' The A3 entry names A3.dwg, the file MakeTemplate wrote into TitleBlockPath. The typed
        ' "choose dgvSheetSizes A3.dwg" picks it.
        oSettings.TitleMMSize = "A0@;A3@A3.dwg"
        ' These names must match the block records MakeTemplate creates, or the inserted blocks
        ' would not be found by name.
        oSettings.TitleBlockName = "HyDraw Title Block"
        oSettings.TitleBoderName = "HyDraw Border"
        oSettings.DrawingUnit = Settings.EnumUnitType.kMetric
        ' Saved to the document before the host runs, so the commands read these values.
        CUtility.SaveData(oSettings, doc)
        Return host
    End Function

    Private Shared Function ModelSpace(ByVal tr As Transaction, ByVal db As Database) As List(Of Entity)
        Dim bt As BlockTable = tr.GetObject(db.BlockTableId, OpenMode.ForRead)
        Dim ms As BlockTableRecord = tr.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForRead)
        Return ms.Cast(Of ObjectId)().Select(Function(i) CType(tr.GetObject(i, OpenMode.ForRead), Entity)).ToList()
    End Function

    Private Shared Function Attributes(ByVal tr As Transaction, ByVal blk As BlockReference) As Dictionary(Of String, String)
        ' ToDictionary throws on a repeated tag; the template's four tags are distinct.
        Return blk.AttributeCollection.Cast(Of ObjectId)().Select(Function(i) CType(tr.GetObject(i, OpenMode.ForRead), AttributeReference)).ToDictionary(Function(a) a.Tag, Function(a) a.TextString)
    End Function

    Private Shared Function Control(Of T As Control)(ByVal form As Form, ByVal name As String) As T
        ' The search includes nested controls. Index 0 throws when nothing matches, and CType
        ' throws when the control has another type.
        Return CType(form.Controls.Find(name, True)(0), T)
    End Function

    ''' <summary>Inserts the A3 template in an empty drawing (HyDrawInsertTitleBlock), then edits two attributes
    ''' (HyDrawEditTitleBlock) and saves: behind the commands' licence check, the dialogs driven by typed lines as in the host.</summary>
    Private Shared Function InsertAndEdit(ByVal saved As String, Optional ByVal title As String = "Pump station hydraulic schematic") As Database
        ' The order is: pick the sheet size and confirm the insert dialog, then in the edit dialog
        ' set TITLE and clear DRAWNBY, confirm, and finally the host's SAVE. The trailing vbLf
        ' completes the last line.
        Dim typed As New StringReader(String.Join(vbLf, {"choose dgvSheetSizes A3.dwg", "click CmdOk", "choose DGVTitleBlock ""title prompt"" PropertyValue",
            "set DGVTitleBlock """ & title & """", "choose DGVTitleBlock ""drawnby prompt"" PropertyValue", "set DGVTitleBlock """"",
            "click CmdOk", "SAVE " & saved}) & vbLf)
        ' The same reader goes to the host and to the dialogs. The dialogs consume everything
        ' before "SAVE", which is left for host.Run.
        Dim host = StartHost(typed, Nothing)
        Dim said As New StringWriter
        ' Dialogs read their lines through typed.ReadLine and write what they say into said.
        HostDialogs.Dialogs.Attach(AddressOf typed.ReadLine, said, Sub(line) Return)
        Try
            ' Insert must come first, because the edit works on the title block the insert placed.
            BehindTheCheck(GetType(TitleBlockCommands), "ShowInsertTitleBlock")
            BehindTheCheck(GetType(TitleBlockCommands), "ShowEditTitleBlock")
        Finally
            ' Detaching in Finally keeps later tests from feeding dialogs from this reader.
            HostDialogs.Dialogs.Detach()
        End Try
        ' Reads the remaining SAVE line, which writes the drawing to saved.
        host.Run()
        Assert.DoesNotContain("error", said.ToString())
        ' Database(False, True) starts empty, and ReadDwgFile fills it. The caller must dispose
        ' it.
        Dim db As New Database(False, True)
        db.ReadDwgFile(saved, FileShare.Read, True, "")
        Return db
    End Function

    <Fact>
    Public Sub Commands_TypedStopAtTheLicenceCheck()
        Dim output As New StringWriter
        ' Only the two command names are typed, with the plug-in assembly loaded.
        Dim host As New AcadHost.Host(New StringReader("HyDrawInsertTitleBlock" & vbLf & "HyDrawEditTitleBlock" & vbLf), output)
        host.Start({GetType(TitleBlockCommands).Assembly.Location}, Nothing)
        host.Run()
        Assert.DoesNotContain("Unknown command", output.ToString())
        Assert.DoesNotContain("message", output.ToString())
        ' No dialog is left visible once both commands stop.
        Assert.Empty(Application.OpenForms.Cast(Of Form).Where(Function(f) f.Visible))
    End Sub

    <Fact>
    Public Sub InsertThenEdit_TemplateIsClonedAndEditedValuesGoToAttributesAndXData()
        Using db As Database = InsertAndEdit(Path.Combine(Dir, "inserted.dwg"))
            Using tr As Transaction = db.TransactionManager.StartTransaction()
                Dim blocks = ModelSpace(tr, db).OfType(Of BlockReference)().ToList()
                ' OrderBy makes the check independent of insertion order. It also requires exactly
                ' two block references in model space.
                Assert.Equal({"HyDraw Border", "HyDraw Title Block"}, blocks.Select(Function(b) b.Name).OrderBy(Function(n) n))
                Dim title = blocks.Single(Function(b) b.Name = "HyDraw Title Block")
                Dim values = Attributes(tr, title)
                Assert.Equal("Pump station hydraulic schematic", values("TITLE"))
                ' The line that set an empty value leaves DRAWNBY as an empty string, not the
                ' template's "A3".
                Assert.Equal("", values("DRAWNBY"))
                Assert.Equal("A3", values("SHEETSIZE"))
                ' The XML in the XData is split into 127-byte binary chunks; joined, it holds every attribute.
                Dim chunks = title.GetXDataForApplication("HyDrawTitleBlock").AsArray().Where(Function(v) v.TypeCode = 1004).Select(Function(v) CType(v.Value, Byte())).ToList()
                ' With 127-byte chunks, more than two chunks means the XML is longer than 254
                ' bytes.
                Assert.True(chunks.Count > 2)
                Dim xml As New Xml.XmlDocument()
                ' Chunks are joined before decoding, so a UTF-8 character split across a chunk
                ' boundary still decodes whole.
                xml.LoadXml(Encoding.UTF8.GetString(chunks.SelectMany(Function(c) c).ToArray()))
                ' One child per attribute: the template's four.
                Assert.Equal(4, xml.DocumentElement.ChildNodes.Count)
                Assert.Equal("Pump station hydraulic schematic", xml.SelectSingleNode("//Property[@InternalName='TITLE']/@Value").Value)
                ' The template's layer for the chosen size carries its colour, lineweight and linetype.
                Dim lt As LayerTable = tr.GetObject(db.LayerTableId, OpenMode.ForRead)
                Dim layer As LayerTableRecord = tr.GetObject(lt("Template A3"), OpenMode.ForRead)
                Dim layerData = layer.GetXDataForApplication("HyDrawLayerData").AsArray()
                ' Index 0 is the application name, so index 1 is the first stored value.
                Assert.Equal("7", layerData(1).Value)
            End Using
        End Using
    End Sub

    ''' <summary>An edited value holding an ampersand and angle brackets is kept in the XData as XML that still reads back.</summary>
    <Fact>
    Public Sub Edit_ValueWithMarkupCharactersStaysReadableInTheXData()
        Using db As Database = InsertAndEdit(Path.Combine(Dir, "markup.dwg"), "Pump & valve <A>")
            Using tr As Transaction = db.TransactionManager.StartTransaction()
                Dim title = ModelSpace(tr, db).OfType(Of BlockReference)().Single(Function(b) b.Name = "HyDraw Title Block")
                Dim chunks = title.GetXDataForApplication("HyDrawTitleBlock").AsArray().Where(Function(v) v.TypeCode = 1004).Select(Function(v) CType(v.Value, Byte()))
                Dim xml As New Xml.XmlDocument()
                xml.LoadXml(Encoding.UTF8.GetString(chunks.SelectMany(Function(c) c).ToArray()))
                ' XmlDocument unescapes on load, so an exact match shows the value was escaped
                ' when written and read back unchanged.
                Assert.Equal("Pump & valve <A>", xml.SelectSingleNode("//Property[@InternalName='TITLE']/@Value").Value)
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub ImportFromTextFile_FillsRowsByPromptForTheNamedBlockOnly()
        Dim saved As String = Path.Combine(Dir, "imported.dwg")
        ' Builds saved and disposes its database at once; only the file is needed.
        Using InsertAndEdit(saved)
        End Using
        ' Reopens saved in the host, with SAVE queued so Run writes the dialog's changes back to
        ' the same file.
        Dim host = StartHost(New StringReader("SAVE " & saved & vbLf), saved)
        Dim file As String = Path.Combine(Dir, "attributes.txt")
        ' The leading empty line, the "unknown" column matching no prompt, and the header row test
        ' the parser. Only the row for "HyDraw Title Block" supplies values.
        IO.File.WriteAllLines(file, {"", "Block Name" & vbTab & "drawnby prompt" & vbTab & "unknown", "HyDraw Title Block" & vbTab & "J. Doe" & vbTab & "x"})
        Dim loaded As Boolean
        Using oEdit As New EditTitleBlock(loaded)
            oEdit.Show()
            Dim ok = Control(Of Button)(oEdit, "CmdOk")
            ' OK stays disabled until something changes.
            Assert.False(ok.Enabled)
            oEdit.ImportTitleBlockAttributesFromTextFile(file)
            Assert.True(ok.Enabled)
            Dim grid = Control(Of DataGridView)(oEdit, "DGVTitleBlock")
            ' Row 1 is the DRAWNBY row, filled by its prompt column. Row 0 keeps the TITLE set by
            ' InsertAndEdit.
            Assert.Equal("J. Doe", grid.Rows(1).Cells(1).Value)
            Assert.Equal("Pump station hydraulic schematic", grid.Rows(0).Cells(1).Value)
            ok.PerformClick()
        End Using
        ' OK has written to the drawing; Run now executes SAVE.
        host.Run()
        Using db As New Database(False, True)
            db.ReadDwgFile(saved, FileShare.Read, True, "")
            Using tr As Transaction = db.TransactionManager.StartTransaction()
                Dim title = ModelSpace(tr, db).OfType(Of BlockReference)().Single(Function(b) b.Name = "HyDraw Title Block")
                Assert.Equal("J. Doe", Attributes(tr, title)("DRAWNBY"))
            End Using
        End Using
    End Sub
End Class

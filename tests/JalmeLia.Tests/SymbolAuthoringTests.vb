Imports System.IO
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Xunit

''' <summary>
''' The symbol-authoring commands of the Library Explorer (036), typed in the AutoCAD stand-in's host
''' as the palette's buttons send them; each result is read back from the saved drawing.
''' </summary>
Public Class SymbolAuthoringTests
    Private Shared ReadOnly PlugIn As String = Path.Combine(Path.GetDirectoryName(GetType(SymbolAuthoringTests).Assembly.Location), "JalmeLia.dll")
    Private ReadOnly DrawingPath As String = Path.Combine(Path.GetTempPath(), "jalmelia-" & Guid.NewGuid.ToString("N") & ".dwg")

    Public Sub New()
        LibraryExplorerTests.UseTheShippedLibrary()
    End Sub

    ''' <summary>Runs the host on the drawing (a new one when Nothing) with the typed lines, saves it and opens the saved drawing.</summary>
    Private Function Run(ByVal Typed As String, Optional ByVal Drawing As String = Nothing, Optional ByVal Output As StringWriter = Nothing) As Document
        Dim oHost As New AcadHost.Host(New StringReader(Typed & vbLf & "SAVE " & DrawingPath & vbLf), If(Output, New StringWriter()))
        oHost.Start({PlugIn}, Drawing)
        oHost.Run()
        oHost.Stop()
        Return Application.DocumentManager.Open(DrawingPath, False)
    End Function

    ''' <summary>The edit record (AddEditType) of the drawing's named objects dictionary.</summary>
    Private Shared Function EditRecord(ByVal oDoc As Document) As TypedValue()
        Using tr As Transaction = oDoc.Database.TransactionManager.StartTransaction()
            Dim oNod As DBObject = tr.GetObject(oDoc.Database.NamedObjectsDictionaryId, OpenMode.ForRead)
            Dim oDict As DBDictionary = CType(tr.GetObject(oNod.ExtensionDictionary, OpenMode.ForRead), DBDictionary)
            Return CType(tr.GetObject(oDict.GetAt("AddEditType"), OpenMode.ForRead), Xrecord).Data.AsArray()
        End Using
    End Function

    ''' <summary>BuildSymbol makes an empty block definition to draw the new symbol in, marks the
    ''' drawing as building a component symbol and shows the symbol editor strip (075) saying so.</summary>
    <Fact>
    Public Sub BuildSymbolStartsAnEmptyComponentSymbol()
        Dim oDoc As Document = Run("BuildSymbol")
        Dim oStrip As System.Windows.Forms.Form = System.Windows.Forms.Application.OpenForms.Cast(Of System.Windows.Forms.Form)().Single(Function(f) f.Text = "Symbol Editor")
        Assert.True(oStrip.Visible)
        Assert.StartsWith("Build new symbol", oStrip.Controls.Find("LblLabel", True).Single().Text)
        Dim Values As TypedValue() = EditRecord(oDoc)
        Assert.Equal(4, CInt(Values(1).Value)) ' EditMode.IsBuildSymbol
        Assert.Equal("COMPONENT", Values(3).Value)
        Using tr As Transaction = oDoc.Database.TransactionManager.StartTransaction()
            Dim oTable As BlockTable = CType(tr.GetObject(oDoc.Database.BlockTableId, OpenMode.ForRead), BlockTable)
            Assert.Contains(oTable.Cast(Of ObjectId).Select(Function(id) CType(tr.GetObject(id, OpenMode.ForRead), BlockTableRecord)),
                            Function(b) Guid.TryParse(b.Name, Nothing) AndAlso Not b.Cast(Of ObjectId).Any())
        End Using
    End Sub

    ''' <summary>EditSymbol on a relief valve of the shipped library opens that valve's own block
    ''' definition in the block editor.</summary>
    <Fact>
    Public Sub EditSymbolOpensTheSelectedSymbolsBlock()
        Dim Library As String = Path.Combine(Path.GetDirectoryName(PlugIn), "HyDrawLibrary")
        Dim Valve As String = Path.Combine(Path.GetTempPath(), "jalmelia-" & Guid.NewGuid.ToString("N") & ".valve.dwg")
        Dim oHost As New AcadHost.Host(New StringReader("SAVE " & Valve & vbLf), New StringWriter())
        oHost.Start({PlugIn}, Nothing)
        Dim oInsert As New ObvaRia.CInsertSymbol With {.AskInsertionPoint = False, .DataLibrary = "Generic", .SymbolType = "Hydraulic", .ComponentType = "Valve",
            .DrawingName = "RELIEF_VALVE.dwg", .DrawingFolderPath = Path.Combine(Library, "Symbols", "Hydraulic Symbols", "Symbols", "Valves", "Valvesdwg")}
        Dim SymbolId As ObjectId, Message As String = ""
        Assert.True(oInsert.InsertSymbol(SymbolId, Message), Message)
        Dim BlockName As String
        Using tr As Transaction = SymbolId.Database.TransactionManager.StartTransaction()
            BlockName = CType(tr.GetObject(SymbolId, OpenMode.ForRead), BlockReference).Name
        End Using
        oHost.Run()
        oHost.Stop()
        Dim Output As New StringWriter()
        Run("EditSymbol" & vbLf & SymbolId.Handle.ToString() & vbLf, Valve, Output)
        Assert.Contains("Command: _-bedit" & vbLf & "Enter block name: " & BlockName, Output.ToString().Replace(vbCr, ""))
    End Sub
End Class

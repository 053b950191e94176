' Exercises plug-in commands by typing them into the host through a CommandTests drawing, then
' reads the resulting document back through SymbolProperty or the customization file. Dialogs that
' a command opens are answered by an Application.Idle handler. Answer builds a handler that finds
' the first visible form of a given type, fills it and sets DialogResult to OK. RunAnswering
' attaches that handler only for the duration of one Drawing.Run. The design-note tests share
' SaveNoteFromPalette, which copies DesignNote.dwg beside the application, waits out the palette's
' refresh delay, saves a note through the palette and then deletes the copy.
Imports System.IO
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Customization
Imports Autodesk.AutoCAD.DatabaseServices
Imports Xunit

''' <summary>
''' The property manager's link and accessory commands and the design-note commands, typed in the
''' host on the drawing of CommandTests; their dialogs are answered under Xvfb as a user does.
''' </summary>
Public Class CoreJobTests
    ''' <summary>
    ''' xUnit creates a new instance of the class for each test, so each test gets its own
    ''' CommandTests instance.
    ''' </summary>
    Private ReadOnly Drawing As New CommandTests

    ''' <summary>Answers the first dialog of that type when the modal loop goes idle.</summary>
    Private Shared Function Answer(Of T As Form)(ByVal Fill As Action(Of T)) As EventHandler
        ' The handler fires on every idle tick and does nothing until the form is shown, so it can
        ' be attached before the command starts; setting DialogResult on the modal form closes it
        ' and hands control back to the command.
        Return Sub(s, e)
                   Dim oForm As T = Windows.Forms.Application.OpenForms.OfType(Of T)().FirstOrDefault()
                   ' A form that exists but is not yet shown is skipped, so Fill never runs on a
                   ' dialog that is still being built.
                   If oForm Is Nothing OrElse Not oForm.Visible Then Return
                   Fill(oForm)
                   oForm.DialogResult = DialogResult.OK
               End Sub
    End Function

    Private Function RunAnswering(ByVal Typed As String, ByVal Answerer As EventHandler) As Document
        ' The handler is added before Run because the dialog opens inside Run's modal loop. It is
        ' removed in Finally so that a later test's dialogs are not answered by this one, even
        ' when Run throws.
        AddHandler Windows.Forms.Application.Idle, Answerer
        Try
            Return Drawing.Run(Typed)
        Finally
            RemoveHandler Windows.Forms.Application.Idle, Answerer
        End Try
    End Function

    <Fact>
    Public Sub SelectCADFilesLinksTheChosenDrawingToTheSymbol()
        ' The command name, the valve's handle and an empty line are typed; the only TextBox in
        ' the link dialog's first container receives the drawing's full path.
        Dim oDoc As Document = RunAnswering("SelectCADFiles" & vbLf & Drawing.Valve1 & vbLf & vbLf,
            Answer(Of HyDrawCAD_PropertyManager.fLinkCADFile)(Sub(f) f.Controls(0).Controls.OfType(Of TextBox)().Single().Text = Drawing.DrawingPath))
        Using tr As Transaction = oDoc.Database.TransactionManager.StartTransaction()
            Dim oLinked As HyDrawSystem.LinkedData = New ObvaRia.SymbolProperty(oDoc).ReadLinkedData(CommandTests.Read(Of Entity)(tr, oDoc, Drawing.Valve1))
            ' LinkedGeometries must hold exactly one entry, and its FileName is the drawing's name
            ' without its folder.
            Assert.Equal({Path.GetFileName(Drawing.DrawingPath)}, oLinked.LinkedGeometries.Cast(Of HyDrawSystem.LinkedDocument)().Select(Function(d) d.FileName).ToArray())
        End Using
    End Sub

    <Fact>
    Public Sub APickedSymbolShowsInThePropertyManagerWhereItsPropertyIsEdited()
        ' Each edit has the symbol read again into the drawing's system; the later edits are written too.
        Dim oDoc As Document = Drawing.Run(String.Join(vbLf, "PropertyManager", "PICK " & Drawing.Valve1, "choose oGrid Description", "set oGrid First",
            "choose oGrid Description", "set oGrid Picked", "choose oGrid ""Item ID""", "set oGrid 7", "choose oGrid ""Item ID""", "set oGrid 8"))
        Using tr As Transaction = oDoc.Database.TransactionManager.StartTransaction()
            Dim oSymbols As New ObvaRia.SymbolProperty(oDoc)
            ' The second valve was never picked, so it must keep its "Valve" description; this
            ' shows that the edits reached only the picked symbol, and that the later Description
            ' edit ("Picked") replaced "First".
            Assert.Equal({"Picked", "Valve"}, {Drawing.Valve1, Drawing.Valve2}.Select(Function(h) oSymbols.GetPropertyValueFromInternalName(CommandTests.Read(Of Entity)(tr, oDoc, h), "Description", "ModelData")).ToArray())
            ' "8" is the later of the two Item ID edits, so the second write must have replaced
            ' the first rather than been ignored.
            Assert.Equal("8", oSymbols.GetItemID(CommandTests.Read(Of Entity)(tr, oDoc, Drawing.Valve1).ObjectId))
        End Using
    End Sub

    ''' <summary>The controls inside a control, at every depth.</summary>
    Private Shared Function Inside(ByVal oControl As Control) As IEnumerable(Of Control)
        ' Depth first: each child comes before its own descendants, and the control passed in is
        ' not itself returned; a control without children yields nothing.
        Return oControl.Controls.Cast(Of Control)().SelectMany(Function(c) {c}.Concat(Inside(c)))
    End Function

    ''' <summary>A click on the heading of the picked symbol's property's category row in the palette is taken as a choice, with no error.</summary>
    <Fact>
    Public Sub ACategoryRowChosenInThePropertyManagerIsTaken()
        Threading.Thread.Sleep(600) ' the palette's half-second follow, as SaveNoteFromPalette waits it out
        ' The host is started and run here directly so that the palette's controls can still be
        ' searched while the host is up; Stop in Finally ends it even when an assertion fails.
        Dim oHost As New AcadHost.Host(New StringReader("PropertyManager" & vbLf & "PICK " & Drawing.Valve1 & vbLf), New StringWriter())
        oHost.Start({Path.Combine(Path.GetDirectoryName(GetType(CoreJobTests).Assembly.Location), "ObvaRia.dll")}, Drawing.DrawingPath)
        Try
            oHost.Run()
            ' Searches every open form at all depths, takes the PropertyManager control found
            ' there, then the first PropertyGrid inside it.
            Dim oGrid As PropertyGrid = Windows.Forms.Application.OpenForms.Cast(Of Form)().SelectMany(AddressOf Inside).OfType(Of HyDrawCAD_PropertyManager.PropertyManager)().SelectMany(AddressOf Inside).OfType(Of PropertyGrid)().First()
            ' After the PICK the grid's selection is a property row; its Parent is the category
            ' row holding it, and selecting that row must not raise an error.
            oGrid.SelectedGridItem = oGrid.SelectedGridItem.Parent
            Assert.Equal(GridItemType.Category, oGrid.SelectedGridItem.GridItemType)
        Finally
            oHost.Stop()
        End Try
    End Sub

    ''' <summary>
    ''' Read once when the class is first used, from MENUNAME plus ".cuix"; both CUIX tests delete
    ''' and rebuild this file.
    ''' </summary>
    Private Shared ReadOnly CuixPath As String = CStr(Autodesk.AutoCAD.ApplicationServices.Core.Application.GetSystemVariable("MENUNAME")) & ".cuix"

    <Fact>
    Public Sub RegisterDCAKeepsOneDesignNoteDoubleClickAction()
        ' Deleting the file makes the command start from a fresh customization file; File.Delete
        ' does nothing when the file is absent.
        File.Delete(CuixPath)
        ' Running the command twice checks that a second registration adds no duplicate: exactly
        ' one action, named DesignNoteClick1, must remain.
        Drawing.Run("RegisterDCA" & vbLf & "RegisterDCA")
        Dim oActions = New CustomizationSection(CuixPath).MenuGroup.DoubleClickActions.Cast(Of DoubleClickAction)().ToArray()
        Assert.Equal({"DesignNoteClick1"}, oActions.Select(Function(a) a.Name).ToArray())
        Assert.Equal("^C^C_OpenDesignnote ", oActions(0).DoubleClickCmd.MenuMacroReference.macro.Command)
    End Sub

    <Fact>
    Public Sub ChangeMacroCUIPointsTheBlockDoubleClickAtTheDesignNote()
        File.Delete(CuixPath)
        Dim oSection As New CustomizationSection(CuixPath)
        ' Builds the state the command is expected to change: a "Block" double-click action whose
        ' macro is ^C^C_bedit in an ACAD macro group, saved to disk before the command runs.
        Dim oAction As New DoubleClickAction(oSection.MenuGroup, "Block", -1)
        oAction.DoubleClickCmd = New DoubleClickCmd(oAction) With {.MacroID = New MacroGroup("ACAD", oSection.MenuGroup).CreateMenuMacro("Block", "^C^C_bedit", "ID_Bedit").ElementID}
        oSection.Save()
        Drawing.Run("ChangeMacroCUI")
        ' Single: the command must rewrite the existing Block action rather than add a second one.
        Dim oBlock As DoubleClickAction = New CustomizationSection(CuixPath).MenuGroup.DoubleClickActions.Cast(Of DoubleClickAction)().Single()
        ' The macro runs ^C^C_properties while BLOCKEDITLOCK is greater than 0, and
        ' ^C^C_OpenDesignnote otherwise.
        Assert.Equal("$M=$(if,$(and,$(>,$(getvar,blockeditlock),0)),^C^C_properties,^C^C_OpenDesignnote)", oBlock.DoubleClickCmd.MenuMacroReference.macro.Command)
    End Sub

    <Fact>
    Public Sub HyDrawDesignNotesTagsTheItemNumberOfEachSelectedSymbol()
        Dim oDoc As Document = Drawing.Run("HyDrawDesignNotes" & vbLf & Drawing.Valve1 & vbLf & Drawing.Valve2 & vbLf)
        Using tr As Transaction = oDoc.Database.TransactionManager.StartTransaction()
            For Each Handle As String In {Drawing.Valve1, Drawing.Valve2}
                Dim oValve As BlockReference = CommandTests.Read(Of BlockReference)(tr, oDoc, Handle)
                ' The ITEM# attribute is looked up in each valve's block definition, not on the
                ' reference, and exactly one must exist.
                Dim oItem As AttributeDefinition = CType(tr.GetObject(oValve.BlockTableRecord, OpenMode.ForRead), BlockTableRecord).Cast(Of ObjectId)().
                    Select(Function(id) tr.GetObject(id, OpenMode.ForRead)).OfType(Of AttributeDefinition)().Single(Function(a) a.Tag = "ITEM#")
                ' Index 0 of the returned xdata is the application name, so index 1 is the first
                ' stored value; it must equal the valve's handle written in decimal, as
                ' Handle.Value.ToString() gives.
                Assert.Equal(oValve.Handle.Value.ToString(), oItem.GetXDataForApplication("HyDrawDesignNotesIcons").AsArray()(1).Value.ToString())
            Next
        End Using
    End Sub

    ''' <summary>Saves a note on the first valve from the property manager palette (its Note button), with the
    ''' core's DesignNote.dwg where the core looks for it.</summary>
    Private Function SaveNoteFromPalette(ByVal Note As String) As Document
        Dim DesignNote As String = Path.Combine(My.Application.Info.DirectoryPath, "DesignNote.dwg")
        ' The palette follows a pick at most half a second after its last refresh, which an earlier test may have made.
        Threading.Thread.Sleep(600)
        ' The copy overwrites any file left there, and the Finally below deletes it so that a
        ' failed run leaves none behind.
        File.Copy(Path.Combine(Path.GetDirectoryName(GetType(CoreJobTests).Assembly.Location), "DesignNote.dwg"), DesignNote, True)
        Try
            ' "click btnNote" presses the palette's Note button, and NoteAnswer fills the dialog
            ' that button opens.
            Return RunAnswering("PropertyManager" & vbLf & "PICK " & Drawing.Valve1 & vbLf & "click btnNote", NoteAnswer(Note))
        Finally
            File.Delete(DesignNote)
        End Try
    End Function

    Private Shared Function NoteAnswer(ByVal Note As String) As EventHandler
        ' Find with searchAllChildren True reaches TextBox1 at any depth; Single fails if there is
        ' none or more than one.
        Return Answer(Of HyDrawCAD_PropertyManager.EditDesignNote)(Sub(f) f.Controls.Find("TextBox1", True).Single().Text = Note)
    End Function

    ''' <summary>The design-note block in model space.</summary>
    Private Shared Function NoteBlock(ByVal tr As Transaction, ByVal oDoc As Document) As BlockReference
        ' Single with the HyDrawDesignNotes name prefix requires exactly one note block in the
        ' current space, so a second inserted note would fail the tests that use this.
        Return CType(tr.GetObject(oDoc.Database.CurrentSpaceId, OpenMode.ForRead), BlockTableRecord).Cast(Of ObjectId)().
            Select(Function(id) tr.GetObject(id, OpenMode.ForRead)).OfType(Of BlockReference)().Single(Function(r) r.Name.StartsWith("HyDrawDesignNotes"))
    End Function

    <Fact>
    Public Sub NoteSavedFromThePaletteInsertsItsBlockLinkedToTheSymbol()
        Dim oDoc As Document = SaveNoteFromPalette("Check the relief setting")
        Using tr As Transaction = oDoc.Database.TransactionManager.StartTransaction()
            Dim oValve As BlockReference = CommandTests.Read(Of BlockReference)(tr, oDoc, Drawing.Valve1)
            Dim oNote As BlockReference = NoteBlock(tr, oDoc)
            Assert.Equal("DesignNote", oNote.Layer)
            ' The note block is placed above the valve it annotates.
            Assert.True(oNote.Position.Y > oValve.Position.Y)
            ' The valve's DesignNoteIconToEntity xdata carries the note block's handle in decimal
            ' as its first value after the application name.
            Assert.Equal(oNote.Handle.Value.ToString(), oValve.GetXDataForApplication("DesignNoteIconToEntity").AsArray()(1).Value)
            Assert.Equal("Check the relief setting", New ObvaRia.SymbolProperty(oDoc).ReadDesignNote(oValve))
        End Using
    End Sub

    <Fact>
    Public Sub OpenDesignnoteEditsTheNoteOfThePickedNoteBlock()
        Dim oDoc As Document = SaveNoteFromPalette("Check the relief setting")
        Dim Note As String
        Using tr As Transaction = oDoc.Database.TransactionManager.StartTransaction()
            ' The handle is kept as a string because PICK takes it and the block is looked up
            ' again after the second run.
            Note = NoteBlock(tr, oDoc).Handle.ToString()
        End Using
        ' Saving over DrawingPath carries the first note into the second run, which picks the note
        ' block by the handle read above.
        oDoc.Database.SaveAs(Drawing.DrawingPath, DwgVersion.Current)
        oDoc = RunAnswering("PICK " & Note & vbLf & "OpenDesignnote", NoteAnswer("Set to 210 bar"))
        Using tr As Transaction = oDoc.Database.TransactionManager.StartTransaction()
            Assert.Equal("Set to 210 bar", New ObvaRia.SymbolProperty(oDoc).ReadDesignNote(CommandTests.Read(Of Entity)(tr, oDoc, Drawing.Valve1)))
            ' The handle is unchanged, so the note was edited in the existing block rather than a
            ' new block being inserted.
            Assert.Equal(Note, NoteBlock(tr, oDoc).Handle.ToString())
        End Using
    End Sub
End Class

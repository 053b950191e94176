' Tests for accessories on a relief valve inserted from the symbol library, each driving the
' plug-in through a host fed with typed lines. The first test hooks the Windows Forms Idle event
' to answer dialogs as they open. It keeps the linked filter on insertion, then edits the
' accessory grid of the manage dialog, and reads the drawing's system after EditAccessories has
' run on the saved drawing. The second test feeds the linked-accessories dialog through
' HostDialogs and checks that the unticked filter never reaches the valve. Both start from the
' two-valve drawing that a CommandTests instance builds and saves.
Imports System.IO
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Xunit

''' <summary>EditAccessories typed in the host on a relief valve of library model V-10-N, whose linked filter is kept on insertion; the dialogs are answered under Xvfb.</summary>
Public Class AccessoryTests
    ''' <summary>
    ''' xUnit makes a new test class instance for each test, so each test gets a freshly built and
    ''' saved drawing, along with its DrawingPath and Run helper.
    ''' </summary>
    Private ReadOnly Drawing As New CommandTests

    <Fact>
    Public Sub EditAccessoriesSetsTheAccessoryItemIDInTheDrawingsSystem()
        Dim oSystem As HyDrawSystem.HyDSystem = Nothing
        ' Idle fires many times while the host pumps messages, so the handler acts only on forms
        ' that are open and visible. It accepts the linked-accessories dialog so the filter is
        ' kept on insertion. On the manage dialog it captures the active window's HyDSystem first,
        ' because the assertions read oSystem after the command ends.
        Dim Answerer As EventHandler =
            Sub(s, e)
                Dim oLinked = Windows.Forms.Application.OpenForms.OfType(Of HyDrawSystem.FLinkedAccessories)().FirstOrDefault()
                If oLinked IsNot Nothing AndAlso oLinked.Visible Then oLinked.DialogResult = DialogResult.OK
                Dim oForm = Windows.Forms.Application.OpenForms.OfType(Of HyDrawCAD_PropertyManager.FManageAccessories)().FirstOrDefault()
                If oForm Is Nothing OrElse Not oForm.Visible Then Return
                oSystem = HyDrawCAD_ObjectsManager.HyDrawObjectsManager.HyDSystemCol(Application.DocumentManager.MdiActiveDocument.Window.Handle)
                ' Single throws if the form's first container holds no grid or more than one. The
                ' value F-7 is the one the assertion below expects in ItemID.
                oForm.Controls(0).Controls.OfType(Of DataGridView)().Single().Rows(0).Cells("ItemID").Value = "F-7"
                oForm.Controls(1).Controls.OfType(Of Button)().Single(Function(b) b.Text = "OK").PerformClick()
            End Sub
        AddHandler Windows.Forms.Application.Idle, Answerer
        Try
            ' This host's only typed line is SAVE, run after InsertValve, so the valve and its
            ' kept filter are written to DrawingPath before EditAccessories opens it.
            Dim oHost As New AcadHost.Host(New StringReader("SAVE " & Drawing.DrawingPath & vbLf), New StringWriter())
            oHost.Start({Path.Combine(Path.GetDirectoryName(GetType(AccessoryTests).Assembly.Location), "ObvaRia.dll")}, Drawing.DrawingPath)
            Dim ValveId As ObjectId = InsertValve()
            oHost.Run()
            oHost.Stop()
            ' Typed lines are the command, the valve's hex handle as the pick, and an empty line
            ' that ends the selection.
            Drawing.Run("EditAccessories" & vbLf & ValveId.Handle.ToString() & vbLf & vbLf)
            ' The system is keyed by the handle's decimal value, while the pick was typed in hex;
            ' handle 1F, for example, is looked up as 31. oSystem stays Nothing if the manage
            ' dialog never showed, and the test then fails here.
            Dim oAccessory As HyDrawSystem.Accessory = oSystem.GetItembyID(CStr(ValveId.Handle.Value)).Accessories.Cast(Of HyDrawSystem.Accessory)().Single()
            ' F-10 comes from the library's link for V-10-N, and F-7 from the grid edit.
            Assert.Equal({"Filter", "F-10", "F-7"}, {oAccessory.ComponentType, oAccessory.ModelData.Item("ModelCode").Value, oAccessory.ItemID.Value})
            ' The linked accessory's model data holds named properties only (no search-grid columns).
            Assert.All(oAccessory.ModelData.Cast(Of HyDrawSystem.PropertySpec)(), Sub(p) Assert.NotEqual("", p.Name))
        Finally
            ' Removing the handler in Finally keeps it from answering dialogs in later tests, even
            ' when an assertion fails.
            RemoveHandler Windows.Forms.Application.Idle, Answerer
        End Try
    End Sub

    ''' <summary>Inserts a relief valve of model V-10-N from the library, as the library explorer does.</summary>
    Private Shared Function InsertValve() As ObjectId
        ' With AskInsertionPoint False the symbol is placed at 4,0 without a prompt, to the right
        ' of the drawing's valves at 0,0 and 2,0.
        Dim oInsert As New ObvaRia.CInsertSymbol With {.AskInsertionPoint = False, .InsertPointX = 4, .InsertPointY = 0, .ModelCode = "V-10-N",
            .DataLibrary = "Generic", .SymbolType = "Hydraulic", .ComponentType = "Valve", .DrawingName = "RELIEF_VALVE.dwg",
            .DrawingFolderPath = Path.Combine(Path.GetDirectoryName(GetType(AccessoryTests).Assembly.Location), "HyDrawLibrary", "Symbols", "Hydraulic Symbols", "Symbols", "Valves", "Valvesdwg")}
        Dim ValveId As ObjectId, Message As String = ""
        ' InsertSymbol fills ValveId by reference and returns False on failure, with Message as
        ' the failure text.
        Assert.True(oInsert.InsertSymbol(ValveId, Message), Message)
        Return ValveId
    End Function

    ''' <summary>The linked-accessories dialog the insert opens, driven by typed lines: the filter unticked there is left out.</summary>
    <Fact>
    Public Sub AnAccessoryUntickedInTheLinkedAccessoriesDialogIsLeftOutOnInsert()
        Dim oHost As New AcadHost.Host(New StringReader(""), New StringWriter())
        oHost.Start({Path.Combine(Path.GetDirectoryName(GetType(AccessoryTests).Assembly.Location), "ObvaRia.dll")}, Drawing.DrawingPath)
        ' The two typed lines pick Filter in lstAccessories, which unticks it, and then press OK.
        Dim Typed As New StringReader("choose lstAccessories Filter" & vbLf & "click OK" & vbLf), Said As New StringWriter
        ' Said collects whatever the dialogs write back, and the third argument discards lines.
        HostDialogs.Dialogs.Attach(AddressOf Typed.ReadLine, Said, Sub(Line) Return)
        Try
            Dim oDoc As Document = Application.DocumentManager.MdiActiveDocument
            Using tr As Transaction = oDoc.Database.TransactionManager.StartTransaction()
                ' ReadAccessory on the freshly inserted valve gives an empty result because the
                ' filter was unticked.
                Assert.Empty(New ObvaRia.SymbolProperty(oDoc).ReadAccessory(tr.GetObject(InsertValve(), OpenMode.ForRead)))
            End Using
        Finally
            ' Detaching in Finally keeps the typed answers from reaching dialogs in later tests.
            HostDialogs.Dialogs.Detach()
            oHost.Stop()
        End Try
        ' Said stays empty when the dialogs wrote nothing back during the run.
        Assert.Equal("", Said.ToString())
    End Sub
End Class

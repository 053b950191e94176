Imports System.IO
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Xunit

''' <summary>
''' The property manager's library jobs typed in the host on a pump of the shipped library, inserted
''' with no model as the library explorer does; the library's dialogs are answered under Xvfb.
''' </summary>
Public Class PropertyManagerTests
    Private ReadOnly Drawing As New CommandTests
    Private ReadOnly Pump As String

    Public Sub New()
        Pump = InsertPump("", 0)
    End Sub

    ''' <summary>Inserts a pump of the library model (none: "") into the drawing through CInsertSymbol and saves it.</summary>
    Private Function InsertPump(ByVal ModelCode As String, ByVal X As Double) As String
        Dim oHost As New AcadHost.Host(New StringReader("SAVE " & Drawing.DrawingPath & vbLf), New StringWriter())
        oHost.Start({Path.Combine(Path.GetDirectoryName(GetType(PropertyManagerTests).Assembly.Location), "ObvaRia.dll")}, Drawing.DrawingPath)
        Dim oInsert As New ObvaRia.CInsertSymbol With {.AskInsertionPoint = False, .InsertPointX = X, .InsertPointY = 4, .ModelCode = ModelCode,
            .DataLibrary = "Generic", .SymbolType = "Hydraulic", .ComponentType = "Pump", .DrawingName = "PUMP_FIXED.dwg",
            .DrawingFolderPath = Path.Combine(Path.GetDirectoryName(GetType(PropertyManagerTests).Assembly.Location), "HyDrawLibrary", "Symbols", "Hydraulic Symbols", "Symbols", "Pumps", "Pumpsdwg")}
        Dim SymbolId As ObjectId, Message As String = ""
        ' The model's linked accessories are offered on insertion and kept.
        Dim Answerer As EventHandler = Sub(s, e) Windows.Forms.Application.OpenForms.OfType(Of HyDrawSystem.FLinkedAccessories)().ToList().ForEach(Sub(f) f.DialogResult = DialogResult.OK)
        AddHandler Windows.Forms.Application.Idle, Answerer
        Try
            Assert.True(oInsert.InsertSymbol(SymbolId, Message), Message)
        Finally
            RemoveHandler Windows.Forms.Application.Idle, Answerer
        End Try
        oHost.Run()
        oHost.Stop()
        Return SymbolId.Handle.ToString()
    End Function

    ''' <summary>Runs the typed lines; each time the modal loop goes idle, the first open form of a type in Answers gets its answer.</summary>
    Private Function RunAnswering(ByVal Typed As String, ByVal Answers As Dictionary(Of Type, Action(Of Form))) As Document
        Dim Answerer As EventHandler =
            Sub(s, e)
                For Each oForm As Form In Windows.Forms.Application.OpenForms.Cast(Of Form)().ToArray()
                    If oForm.Visible AndAlso Answers.ContainsKey(oForm.GetType()) Then
                        Dim Answer As Action(Of Form) = Answers(oForm.GetType())
                        Answers.Remove(oForm.GetType())
                        Answer(oForm)
                        Return
                    End If
                Next
            End Sub
        AddHandler Windows.Forms.Application.Idle, Answerer
        Try
            Return Drawing.Run(Typed)
        Finally
            RemoveHandler Windows.Forms.Application.Idle, Answerer
        End Try
    End Function

    Private Shared Function Find(Of T As Control)(ByVal oForm As Form, ByVal Name As String) As T
        Return CType(oForm.Controls.Find(Name, True)(0), T)
    End Function

    ''' <summary>Clicks a cell of the grid as a user does.</summary>
    Private Shared Sub ClickCell(ByVal oGrid As DataGridView, ByVal Row As Integer, ByVal Column As String)
        oGrid.CurrentCell = oGrid.Rows(Row).Cells(Column)
        GetType(DataGridView).GetMethod("OnCellMouseClick", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(oGrid, {New DataGridViewCellMouseEventArgs(oGrid.CurrentCell.ColumnIndex, Row, 1, 1, New MouseEventArgs(MouseButtons.Left, 1, 1, 1, 0))})
    End Sub

    ''' <summary>
    ''' Opens the property manager palette, shows the symbol in it as a pick does, presses the accessory
    ''' Add, answers the dialogs (a message box on the way is closed and fails the test), saves, and
    ''' returns the symbol's accessories read back from the saved drawing.
    ''' </summary>
    Private Function AddAccessoriesInThePalette(ByVal Symbol As String, ByVal Answer As Action(Of TalvaBex.FAccessory)) As HyDrawSystem.Accessories
        Dim Saved As String = Drawing.DrawingPath & ".saved.dwg", Fault As String = Nothing
        Dim Answerer As EventHandler =
            Sub(s, e)
                For Each oForm As Form In Windows.Forms.Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Visible AndAlso f.Modal).ToArray()
                    If TypeOf oForm Is TalvaBex.FAccessory AndAlso oForm.Tag Is Nothing Then
                        oForm.Tag = True
                        Try
                            Answer(CType(oForm, TalvaBex.FAccessory))
                        Catch ex As Exception
                            Fault = ex.ToString()
                            oForm.Close()
                        End Try
                    ElseIf Not TypeOf oForm Is TalvaBex.FAccessory Then
                        Fault = String.Join(" ", oForm.Controls.Cast(Of Control)().Select(Function(c) c.Text))
                        oForm.Close()
                    End If
                Next
            End Sub
        Dim oHost As New AcadHost.Host(New StringReader(""), New StringWriter())
        oHost.Start({Path.Combine(Path.GetDirectoryName(GetType(PropertyManagerTests).Assembly.Location), "ObvaRia.dll")}, Drawing.DrawingPath)
        ' A new session: the palette of an earlier test in this process goes.
        If HyDrawCAD_PropertyManager.HyDrawPropertyManager.PropManagerPaletteSet IsNot Nothing Then HyDrawCAD_PropertyManager.HyDrawPropertyManager.PropManagerPaletteSet.Dispose()
        HyDrawCAD_PropertyManager.HyDrawPropertyManager.PropManagerPaletteSet = Nothing
        oHost.Execute("PropertyManager")
        Dim oDoc As Document = Application.DocumentManager.MdiActiveDocument
        Dim oManager As HyDrawCAD_PropertyManager.PropertyManager = Windows.Forms.Application.OpenForms.Cast(Of Form)().SelectMany(Function(f) Descendants(f)).OfType(Of HyDrawCAD_PropertyManager.PropertyManager)().First()
        Dim Flags As Reflection.BindingFlags = Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic
        oManager.GetType().GetMethod("PopulateSymbolProperty", Flags).Invoke(oManager, {oDoc.Database.GetObjectId(False, New Handle(Convert.ToInt64(Symbol, 16)), 0), True})
        Dim oGrid As Control = CType(oManager.GetType().GetProperty("HyDrawPropertyGrid", Flags).GetValue(oManager), Control)
        AddHandler Windows.Forms.Application.Idle, Answerer
        Try
            Descendants(oGrid).OfType(Of Button)().First(Function(b) b.Text = "Add").PerformClick()
        Finally
            RemoveHandler Windows.Forms.Application.Idle, Answerer
        End Try
        oHost.Execute("SAVE " & Saved)
        oHost.Stop()
        Assert.Null(Fault)
        oDoc = Application.DocumentManager.Open(Saved, False)
        Using tr As Transaction = oDoc.Database.TransactionManager.StartTransaction()
            Return New ObvaRia.SymbolProperty(oDoc).ReadAccessory(CommandTests.Read(Of Entity)(tr, oDoc, Symbol))
        End Using
    End Function

    Private Shared Function Descendants(ByVal oControl As Control) As IEnumerable(Of Control)
        Return oControl.Controls.Cast(Of Control)().SelectMany(Function(c) {c}.Concat(Descendants(c)))
    End Function

    ''' <summary>Searches the accessories of the type shown at that place of the type list and adds the first one found.</summary>
    Private Shared Sub SearchAndAdd(ByVal f As TalvaBex.FAccessory, ByVal TypeIndex As Integer)
        Find(Of ComboBox)(f, "ComboCompType").SelectedIndex = TypeIndex
        Find(Of Button)(f, "ButtSearch").PerformClick()
        Dim oFound As DataGridView = Find(Of DataGridView)(f, "DGVAll")
        oFound.Rows(0).Selected = True
        Find(Of Button)(f, "ButAdd").PerformClick()
    End Sub

    <Fact>
    Public Sub AccessoryAddInThePaletteAddsAnAccessoryOfAChosenTypeAndOfAllTypes()
        Dim oAccessories As HyDrawSystem.Accessories = AddAccessoriesInThePalette(Pump,
            Sub(f)
                Find(Of CheckBox)(f, "ChkCompAsAcc").Checked = False
                SearchAndAdd(f, Find(Of ComboBox)(f, "ComboCompType").Items.IndexOf("Filter"))
                SearchAndAdd(f, 0)
                Find(Of Button)(f, "ButSave").PerformClick()
            End Sub)
        ' The second add (of all types) raised the quantity of the filter's row to two.
        Assert.Equal({"Filter F-10", "Filter F-10"}, oAccessories.Cast(Of HyDrawSystem.Accessory)().Select(Function(a) a.ComponentType & " " & a.ModelData.Item("ModelCode").Value).ToArray())
    End Sub

    <Fact>
    Public Sub AccessoryAddInThePaletteListsTheLinkedAccessoriesOfTheModel()
        Dim Listed As String() = Nothing
        ' The filter linked to P-100-A came with the pump; unticked, it is taken off.
        Dim oAccessories As HyDrawSystem.Accessories = AddAccessoriesInThePalette(InsertPump("P-100-A", 4),
            Sub(f)
                Assert.True(Find(Of RadioButton)(f, "RbtnLinked").Checked)
                Dim oLinked As DataGridView = Find(Of DataGridView)(f, "DGVLinked")
                Listed = oLinked.Rows.Cast(Of DataGridViewRow)().Select(Function(r) CStr(r.Cells("ModelCode").Value & " " & r.Cells("Manufacturer").Value & " " & r.Cells("Quantity").Value & " " & r.Cells("Included").Value)).ToArray()
                oLinked.Rows(0).Cells("Included").Value = False
                Find(Of Button)(f, "ButSave").PerformClick()
            End Sub)
        Assert.Equal({"F-10 Valvco 1 True"}, Listed)
        Assert.Empty(oAccessories)
    End Sub

    <Fact>
    Public Sub SearchFromLibraryPutsTheChosenModelOnThePump()
        Dim Seen As New List(Of String)
        Dim oDoc As Document = RunAnswering("SearchFromLibrary" & vbLf & Pump & vbLf & vbLf, New Dictionary(Of Type, Action(Of Form)) From {
            {GetType(TalvaBex.FComponentSelect), Sub(f)
                                                     Find(Of RadioButton)(f, "rbAllModels").Checked = True
                                                     Find(Of Button)(f, "ButtSearch").PerformClick()
                                                     Dim oGrid As DataGridView = Find(Of DataGridView)(f, "DGVModelProperties")
                                                     Dim Codes As List(Of String) = oGrid.Rows.Cast(Of DataGridViewRow)().Select(Function(r) r.Cells("ModelCode").Value.ToString()).ToList()
                                                     Seen.AddRange(Codes)
                                                     ClickCell(oGrid, Codes.IndexOf("P-200-A"), "ModelCode")
                                                     Find(Of Button)(f, "ButtOK").PerformClick()
                                                 End Sub},
            {GetType(HyDrawSystem.FLinkedAccessories), Sub(f) f.DialogResult = DialogResult.OK}})
        Assert.Contains("P-200-A", Seen)
        Using tr As Transaction = oDoc.Database.TransactionManager.StartTransaction()
            Dim oModel As HyDrawSystem.Properties = New ObvaRia.SymbolProperty(oDoc).ReadModelProperties(CommandTests.Read(Of Entity)(tr, oDoc, Pump))
            Assert.Equal({"P-200-A", "200"}, {oModel.Item("ModelCode").Value, oModel.Item("MaxFlow").Value})
        End Using
    End Sub
End Class

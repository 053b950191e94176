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
        Dim oHost As New AcadHost.Host(New StringReader("SAVE " & Drawing.DrawingPath & vbLf), New StringWriter())
        oHost.Start({Path.Combine(Path.GetDirectoryName(GetType(PropertyManagerTests).Assembly.Location), "ObvaRia.dll")}, Drawing.DrawingPath)
        Pump = CommandTests.InsertLibrarySymbol("PUMP_FIXED", "Pumps", "Pump", 0, 4).Handle.ToString()
        oHost.Run()
        oHost.Stop()
    End Sub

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

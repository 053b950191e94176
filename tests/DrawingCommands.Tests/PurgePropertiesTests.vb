Imports System.IO
Imports System.Windows.Forms
Imports Autodesk.AutoCAD.DatabaseServices
Imports Xunit
Imports Application = Autodesk.AutoCAD.ApplicationServices.Core.Application

''' <summary>062's purge dialog, opened on three library valves; the ticked property is confirmed away and
''' read back from the saved drawing.</summary>
Public Class PurgePropertiesTests
    <Fact>
    Public Sub Purge_RemovesTheTickedModelProperty()
        Dim Saved As String = Path.Combine(Path.GetTempPath(), "purge-" & Guid.NewGuid.ToString("N") & ".dwg")
        Dim oIds As ObjectIdCollection = ItemIDTests.ThreeValves()
        Dim oHost As New AcadHost.Host(New StringReader("SAVE " & Saved & vbLf), New StringWriter())
        Dim oConfirm As EventHandler = Sub()
                                           For Each f As Form In System.Windows.Forms.Application.OpenForms.Cast(Of Form).Where(Function(x) x.Visible AndAlso x.GetType().Name = "MessageBoxForm").ToArray
                                               f.Controls.OfType(Of Button).First(Function(b) b.Text = "OK").PerformClick()
                                           Next
                                       End Sub
        AddHandler System.Windows.Forms.Application.Idle, oConfirm
        HyDrawCAD_RefreshProperties.frmPurgeProperties.SetResourceManager(New VestLocalization.ResManager)
        Dim oForm As New HyDrawCAD_RefreshProperties.frmPurgeProperties(oIds, True, False, False, False)
        oForm.Show()
        Dim oList As CheckedListBox = oForm.Controls.Find("ChkBoxModelData", True)(0)
        oList.SetItemChecked(oList.Items.Cast(Of Object).Select(Function(i) CStr(i.InternalName)).ToList().IndexOf("Description"), True)
        CType(oForm.Controls.Find("ButtOK", True)(0), Button).PerformClick()
        RemoveHandler System.Windows.Forms.Application.Idle, oConfirm
        oHost.Run()
        Application.DocumentManager.Open(Saved, False)
        Dim oProps As New ObvaRia.SymbolProperty(Application.DocumentManager.MdiActiveDocument)
        Dim oSaved = oIds.Cast(Of ObjectId).Select(Function(id) Application.DocumentManager.MdiActiveDocument.Database.GetObjectId(False, id.Handle, 0)).ToArray()
        Assert.Equal({"", "", "", "Valve"}, oSaved.Select(Function(id) oProps.GetPropertyStoredInXRecord(id, "Description")).Concat({oProps.GetPropertyStoredInXRecord(oSaved(0), "ComponentType")}).ToArray())
    End Sub
End Class

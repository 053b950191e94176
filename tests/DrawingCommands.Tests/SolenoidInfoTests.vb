Imports System.IO
Imports System.Windows.Forms
Imports Autodesk.AutoCAD.DatabaseServices
Imports Xunit

''' <summary>038's SI typed in the host on a valve that carries no solenoid.</summary>
Public Class SolenoidInfoTests
    <Fact>
    Public Sub SI_OnAValveWithoutSolenoids_EndsWithTheSolenoidInfoMessage()
        Dim oIds As ObjectIdCollection = ItemIDTests.ThreeValves()
        Dim Saved As String = Path.Combine(Path.GetTempPath(), "si-" & Guid.NewGuid.ToString("N") & ".dwg")
        Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Database.SaveAs(Saved, DwgVersion.Current)
        Dim Shown As New List(Of String)
        Dim oClose As EventHandler = Sub()
                                         For Each f As Form In System.Windows.Forms.Application.OpenForms.Cast(Of Form).Where(Function(x) x.Visible AndAlso x.GetType().Name = "MessageBoxForm").ToArray
                                             Shown.Add(f.Text)
                                             f.Close()
                                         Next
                                     End Sub
        AddHandler System.Windows.Forms.Application.Idle, oClose
        Dim Output As New StringWriter()
        Dim oHost As New AcadHost.Host(New StringReader("SI" & vbLf & oIds(0).Handle.ToString() & vbLf), Output)
        oHost.Start({GetType(BelneTia.SolenoidInfo).Assembly.Location}, Saved)
        oHost.Run()
        oHost.Stop()
        RemoveHandler System.Windows.Forms.Application.Idle, oClose
        Assert.DoesNotContain("Error", Output.ToString())
        Assert.Equal({"Edit Solenoid Information"}, Shown.ToArray())
    End Sub
End Class

Imports System.IO
Imports HyDrawCAD_SymbolEditor
Imports HyDrawCAD2024_Utility
Imports Xunit

''' <summary>
''' The symbol editor strip: shown by HyDrawSymbolEditor for the file being edited in the active
''' drawing's unit, hidden by PalleteHide (which the library explorer calls), under Xvfb.
''' </summary>
Public Class SymbolEditorTests

    Private Shared Function Label() As Label
        Dim palette As Form = Application.OpenForms.Cast(Of Form)().Single(Function(f) f.Text = "Symbol Editor")
        Return CType(palette.Controls.Find("LblLabel", True).Single(), Label)
    End Function

    <Fact>
    Public Sub ShowUpdateAndHide_StripNamesModeTypeAndUnit()
        Dim dir As String = Path.Combine(Path.GetTempPath(), "symboleditor-tests")
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", Path.Combine(dir, "config"))
        Dim host As New AcadHost.Host(New StringReader(""), New StringWriter())
        host.Start(New String() {}, Nothing)
        Dim doc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim oSettings As Settings = CUtility.ReadData(doc)
        oSettings.DrawingUnit = Settings.EnumUnitType.kImperial
        CUtility.SaveData(oSettings, doc)

        HyDrawSymbolEditor.PalleteShow(Path.Combine(dir, "Valve.dwg"), "1", "Subsystem", 2)
        Assert.True(Label().Visible)
        Assert.Equal("Edit master subsystem nested subsystem    Unit inches", Label().Text)
        ' Building a port shows no unit; an unknown library type is a symbol.
        HyDrawSymbolEditor.PalleteShow(Path.Combine(dir, "Port.dwg"), "2", "PORT", 1)
        Assert.Equal("Build new port", Label().Text)
        HyDrawSymbolEditor.PalleteShow(Path.Combine(dir, "Valve.dwg"), "3", "anything", 1)
        Assert.Equal("Edit symbol     Unit inches", Label().Text)

        HyDrawSymbolEditor.PalleteHide()
        Assert.False(Label().Visible)
    End Sub
End Class

Imports System.Windows.Forms
Imports Autodesk.AutoCAD.DatabaseServices
Imports Xunit

''' <summary>021's schematic check, opened by HyDrawSchematicCheck behind its licence check, on three valves with no model whose ports are not connected.</summary>
Public Class SchematicCheckTests
    <Fact>
    Public Sub Run_ReportsTheUnconnectedPorts()
        ItemIDTests.ThreeValves()
        BehindTheCheck(GetType(HyDrawCAD_SchematicCheck.SchematicCheckCommand), "ShowSchematicCheck")
        Dim oForm As Form = System.Windows.Forms.Application.OpenForms.OfType(Of HyDrawCAD_SchematicCheck.SchematicCheck).Single()
        CType(oForm.Controls.Find("BtnRun", True)(0), Button).PerformClick()
        Dim oReport As DataGridView = oForm.Controls.Find("ComponentsUC", True)(0).Controls.Find("ShowReportDatagrid", True)(0)
        Assert.Equal("Model code missing,P Is not connected,T Is not connected", oReport.Rows(0).Cells(1).Value)
        oForm.Close()
    End Sub
End Class

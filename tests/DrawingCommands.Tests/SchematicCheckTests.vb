Imports System.Windows.Forms
Imports Autodesk.AutoCAD.DatabaseServices
Imports Xunit

''' <summary>021's schematic check, opened by its own public entry, on three valves with no model whose ports are not connected.</summary>
Public Class SchematicCheckTests
    <Fact>
    Public Sub Run_ReportsTheUnconnectedPorts()
        ItemIDTests.ThreeValves()
        HyDrawCAD_SchematicCheck.SchematicCheck.FillResourceManger(New VestLocalization.ResManager)
        Dim oForm As HyDrawCAD_SchematicCheck.SchematicCheck = HyDrawCAD_SchematicCheck.SchematicCheck.GetInstance()
        oForm.Show()
        CType(oForm.Controls.Find("BtnRun", True)(0), Button).PerformClick()
        Dim oReport As DataGridView = oForm.Controls.Find("ComponentsUC", True)(0).Controls.Find("ShowReportDatagrid", True)(0)
        Assert.Equal("Model code missing,P Is not connected,T Is not connected", oReport.Rows(0).Cells(1).Value)
        oForm.Close()
    End Sub
End Class

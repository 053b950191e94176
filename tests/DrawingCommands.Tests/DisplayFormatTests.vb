' Drives the two display-format dialogs directly, without the host, on a fresh drawing made by
' ItemIDTests.ThreeValves. Each form's resource manager is set through its shared setter before
' the form is built. The first test fills and submits the dialog, then checks the symbols through
' SymbolProperty. The second only reads the property picker's list.
Imports System.Windows.Forms
Imports Autodesk.AutoCAD.DatabaseServices
Imports Xunit
Imports Application = Autodesk.AutoCAD.ApplicationServices.Core.Application

''' <summary>070's dialog, which AddDisplayFormat1 opens on the selected symbols, adding a display format to three valves.</summary>
Public Class DisplayFormatTests
    <Fact>
    Public Sub AddDisplayFormat_ShowsTheChosenPropertyOnEachSymbol()
        Dim oIds As ObjectIdCollection = ItemIDTests.ThreeValves()
        HyDraw_AddNewDisplayFormat.FDisplayFormat.SetResource(New VestLocalization.ResManager)
        Dim oForm As New HyDraw_AddNewDisplayFormat.FDisplayFormat(oIds)
        oForm.Show()
        oForm.Controls.Find("TxtDisplayName", True)(0).Text = "Valve data"
        Dim oProp As Control = oForm.Controls.Find("TxtProp1", True)(0)
        ' The property name is set as both the shown text and the Tag.
        oProp.Text = "Description" : oProp.Tag = "Description"
        CType(oForm.Controls.Find("BtnAdd", True)(0), Button).PerformClick()
        Dim oProps As New ObvaRia.SymbolProperty(Application.DocumentManager.MdiActiveDocument)
        oForm.Close()
        ' The format was named "Valve data", but each valve is checked for "ValveData", without
        ' the space, and all three must have it.
        Assert.Equal({True, True, True}, oIds.Cast(Of ObjectId).Select(Function(id) oProps.DisplayTextExist(id, "ValveData")).ToArray())
    End Sub

    <Fact>
    Public Sub PropertyPicker_ListsThePropertiesByTheirNames()
        ' This is called only so that a new drawing with valves is the active document; the
        ' returned ids are not used.
        ItemIDTests.ThreeValves()
        Dim oProps As New HyDrawSystem.Properties
        oProps.AddProperty(New HyDrawSystem.PropertySpec("MaxPressure", "Max Pressure"))
        HyDraw_AddNewDisplayFormat.SelectPropertyToDisplay.SetResourceManager(New VestLocalization.ResManager)
        Using oForm As New HyDraw_AddNewDisplayFormat.SelectPropertyToDisplay(oProps, True, "", "", "")
            oForm.Show()
            Dim oList As ListBox = oForm.Controls.Find("lbProperties", True)(0)
            ' The item is shown as "Max Pressure", the display name, not as the internal name
            ' MaxPressure.
            Assert.Equal("Max Pressure", oList.GetItemText(oList.Items(0)))
        End Using
    End Sub
End Class

' Chooses the hexagon balloon style in the dialog and redraws the balloons through a reflection
' call on the private ModifyBalloons. It then saves through a host SAVE line and reopens the file
' to read each valve's balloon type. The valves receive item IDs first, and the same Settings
' object read from the drawing feeds both the dialog and ModifyBalloons.
Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports Autodesk.AutoCAD.DatabaseServices
Imports HyDrawCAD2024_Utility
Imports Xunit
Imports Application = Autodesk.AutoCAD.ApplicationServices.Core.Application

''' <summary>025's balloon dialog, which HyDrawUpdateBalloon opens behind its licence check, on three valves
''' with item IDs; the chosen style is drawn by the command's own ModifyBalloons and read back from the saved drawing.</summary>
Public Class UpdateBalloonTests
    <Fact>
    Public Sub UpdateBalloon_RedrawsTheBalloonsInTheChosenStyle()
        Dim Saved As String = Path.Combine(Path.GetTempPath(), "balloon-" & Guid.NewGuid.ToString("N") & ".dwg")
        Dim oIds As ObjectIdCollection = ItemIDTests.ThreeValves()
        Dim oSettings As Settings = CUtility.ReadData(Application.DocumentManager.MdiActiveDocument)
        ItemIDTests.Assign(oIds, oSettings, "1")
        GallaNo.UpdateBalloon.SetResourceManager(New VestLocalization.ResManager)
        Dim oForm As New GallaNo.UpdateBalloon(oSettings)
        oForm.Show()
        Dim oHexagon As RadioButton = oForm.Controls.Find("CompBalloonCtrl", True)(0).Controls.Find("RbtnHexagon", True)(0)
        oHexagon.Checked = True
        oForm.butOk.PerformClick()
        ' OK must close the dialog with the OK result and leave the hexagon choice ticked.
        Assert.Equal(DialogResult.OK, oForm.DialogResult)
        Assert.True(oHexagon.Checked)
        Dim oProps As New ObvaRia.SymbolProperty(Application.DocumentManager.MdiActiveDocument)
        ' The nine arguments follow the private signature's order. Only the component balloon type
        ' is forced to hexagon; the other kinds come from the settings unchanged.
        GetType(GallaNo.AutoRename).GetMethod("ModifyBalloons", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(New GallaNo.AutoRename,
            {Application.DocumentManager.MdiActiveDocument, oIds, Settings.EnumBalloonType.HexagonBalloon, oSettings.SubSystemBalloonType,
             oSettings.AccessoryBalloonType, oSettings.HoseBalloonType, False, oProps, False})
        Dim oHost As New AcadHost.Host(New StringReader("SAVE " & Saved & vbLf), New StringWriter())
        oHost.Run()
        Application.DocumentManager.Open(Saved, False)
        oProps = New ObvaRia.SymbolProperty(Application.DocumentManager.MdiActiveDocument)
        Dim oDb As Database = Application.DocumentManager.MdiActiveDocument.Database
        ' Ids from the old document are mapped into the reopened one by handle, because an
        ' ObjectId is only valid in its own database.
        Assert.Equal({Settings.EnumBalloonType.kHexagon, Settings.EnumBalloonType.kHexagon, Settings.EnumBalloonType.kHexagon},
                     oIds.Cast(Of ObjectId).Select(Function(id) oProps.GetBalloonType(oDb.GetObjectId(False, id.Handle, 0))).ToArray())
    End Sub
End Class

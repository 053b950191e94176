' Exercises CUtility and its companion classes on new drawings from the host's document manager.
' It covers settings kept both in each drawing and in the application's own file, item and hose ID
' counters, the unit catalogue, proxy settings, and the switch of layer colours to a non-colour
' style and back. Several tests change files under LocalSettingsPath and write back the text they
' found, because later tests read those same files.
Imports System.IO
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.DatabaseServices
Imports HyDrawCAD2024_Utility
Imports Xunit

''' <summary>The settings, ID counters, units and layer colours that every HyDrawCAD part reads through 023, on drawings of the AutoCAD stand-in.</summary>
Public Class UtilityTests

    Private Shared Function NewDrawing() As Document
        ' Each test gets a new document, so settings and counters kept in a drawing start with
        ' nothing stored.
        Return Core.Application.DocumentManager.Add("")
    End Function

    <Fact>
    Public Sub SettingsSavedInADrawingAreReadBackFromIt()
        Dim doc As Document = NewDrawing()
        Dim oSettings As Settings = CUtility.ReadData(doc)
        oSettings.DrawingUnit = Settings.EnumUnitType.kMetric
        ' Passing the document keeps these settings in the drawing; passing Nothing, as below,
        ' writes the application file.
        CUtility.SaveData(oSettings, doc)
        Dim drawing As String = Path.Combine(Path.GetTempPath(), "utility-settings.dwg")
        doc.Database.SaveAs(drawing, DwgVersion.Current)

        ' The application's own file (read for a new drawing) now says otherwise.
        Dim oApp As Settings = CUtility.ReadData(Nothing)
        oApp.DrawingUnit = Settings.EnumUnitType.kImperial
        CUtility.SaveData(oApp, Nothing)
        Assert.True(File.Exists(New CUtility().LocalSettingsPath & "/Settings.xml"))

        Dim reopened As Document = Core.Application.DocumentManager.Open(drawing)
        ' The reopened drawing keeps metric despite the imperial application file, while a new
        ' drawing, having nothing of its own, takes imperial from the file.
        Assert.Equal(Settings.EnumUnitType.kMetric, CUtility.ReadData(reopened).DrawingUnit)
        Assert.Equal(Settings.EnumUnitType.kImperial, CUtility.ReadData(NewDrawing()).DrawingUnit)
    End Sub

    <Fact>
    Public Sub AnUnreadableSettingsFileGivesTheDefaults()
        Dim util As New CUtility
        File.WriteAllText(util.SettingsFile, "not xml")
        ' An unparseable file falls back to a newly built Settings, whose DrawingUnit is the
        ' reference value.
        Assert.Equal(New Settings().DrawingUnit, CUtility.ReadData(Nothing).DrawingUnit)
        File.Delete(util.SettingsFile)
    End Sub

    <Fact>
    Public Sub ItemAndHoseIDsCountOnFromTheLastUsed()
        Dim doc As Document = NewDrawing()
        ' With nothing used yet, the counter starts at "1".
        Assert.Equal("1", CUtility.GetNewItemID(doc))
        CUtility.SaveLastItemIDUsed("A9", doc)
        CUtility.SaveLastHoseIDUsed("H1", doc)
        ' A9 becomes A10: the trailing digits count on and widen instead of wrapping to 0.
        Assert.Equal("A10", CUtility.GetNewItemID(doc))
        Assert.Equal("H2", CUtility.GetNewHoseID(doc))
    End Sub

    <Theory>
    <InlineData("12", "13")>
    <InlineData("AZ", "BA")>
    <InlineData("Z", "AA")>
    <InlineData("A-5", "A-6")>
    Public Sub ItemIDsCountOnThroughLettersAndSigns(current As String, expected As String)
        Assert.Equal(expected, CUtility.GetNewItemID(current))
    End Sub

    <Fact>
    Public Sub UnitsAreLookedUpByCategoryInTheDrawing()
        Dim units As New HyDrawUnits(NewDrawing(), False)
        Dim pressure As HyDrawUnits.UnitCategory = units.Categories.UnitByInternalName("Pressure")
        Assert.Equal("poundspersquareinch", pressure.PrimaryUnitImperial)
        Assert.Equal("bar", pressure.UnitByInternalName("bar").DisplayName)
        ' A category number with no entry gives Nothing instead of throwing.
        Assert.Null(units.Categories.UnitCategory(99))
    End Sub

    <Fact>
    Public Sub UnitNamesWithSignsComeBackFromTheDrawing()
        Dim doc As Document = NewDrawing()
        Dim units As New HyDrawUnits(doc, False)
        Dim sFile As String = New CUtility().LocalSettingsPath & "/HyDrawUnits.xml"
        Dim sText As String = File.ReadAllText(sFile)
        ' The display name is changed in memory to one ending in a sign character, then saved with
        ' the categories into the drawing.
        units.Categories.UnitByInternalName("Length").UnitByInternalName("millimeter").DisplayName = "mm" & ChrW(&HB3)
        units.SaveCategoryProperty(units.Categories, doc)
        ' Only the drawing holds the new name now.
        File.WriteAllText(sFile, sText)
        ' The file text was restored first, so the changed name can only come from the drawing.
        Assert.Equal("mm" & ChrW(&HB3), New HyDrawUnits(doc, False).Categories.UnitByInternalName("Length").UnitByInternalName("millimeter").DisplayName)
    End Sub

    <Fact>
    Public Sub AnUnreadableUnitsFileGivesNoCategories()
        Dim sFile As String = New CUtility().LocalSettingsPath & "/HyDrawUnits.xml"
        Dim sText As String = File.ReadAllText(sFile)
        File.WriteAllText(sFile, "not xml")
        Dim oClose As EventHandler = Sub()
                                         ' The bad file raises a message box; on each idle pass
                                         ' every visible MessageBoxForm is closed so the
                                         ' constructor can return, and ToArray takes a snapshot
                                         ' first because closing a form changes OpenForms during
                                         ' the loop.
                                         For Each f As Form In System.Windows.Forms.Application.OpenForms.Cast(Of Form).Where(Function(x) x.Visible AndAlso x.GetType().Name = "MessageBoxForm").ToArray
                                             f.Close()
                                         Next
                                     End Sub
        AddHandler System.Windows.Forms.Application.Idle, oClose
        Try
            Assert.Empty(New HyDrawUnits(NewDrawing(), False).CateroryList)
        Finally
            RemoveHandler System.Windows.Forms.Application.Idle, oClose
            File.WriteAllText(sFile, sText)
        End Try
    End Sub

    <Fact>
    Public Sub APasswordHoldingTheSeparatorsIsReadBackWhole()
        Dim util As New CUtility
        ' The password holds ";" and "*", the separators the test name refers to, and must still
        ' come back as one whole value.
        util.SaveConnectionSettings(True, True, "proxy.local", "3128", "user", "p;a*ss")
        Dim host As String = "", port As String = "", userName As String = "", password As String = ""
        Assert.True(util.ReadProxySettings(host, port, userName, password, False, False))
        Assert.Equal({"user", "p;a*ss"}, {userName, password})
    End Sub

    <Fact>
    Public Sub LayerColoursComeBackAfterTheNonColourStyle()
        Dim doc As Document = NewDrawing()
        Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()
            Dim layers As LayerTable = tr.GetObject(doc.Database.LayerTableId, OpenMode.ForWrite)
            Dim layer As New LayerTableRecord With {.Name = "ISO_LIN_FLU", .Color = Color.FromColorIndex(ColorMethod.ByAci, 3)}
            layers.Add(layer)
            tr.AddNewlyCreatedDBObject(layer, True)
            tr.Commit()
        End Using
        Dim oLayerSettings As New LayerSettings
        ' Colours are recorded first, so ChangeSymbolTOColor has the original index 3 to put back
        ' after the non-colour style sets index 7.
        oLayerSettings.GenerateLayerXData(doc)
        oLayerSettings.ChangeSymbolToNonColor(doc)
        Assert.Equal(CShort(7), LayerColour(doc))
        oLayerSettings.ChangeSymbolTOColor(doc)
        Assert.Equal(CShort(3), LayerColour(doc))
    End Sub

    Private Shared Function LayerColour(doc As Document) As Short
        Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()
            Dim layers As LayerTable = tr.GetObject(doc.Database.LayerTableId, OpenMode.ForRead)
            Return CType(tr.GetObject(layers("ISO_LIN_FLU"), OpenMode.ForRead), LayerTableRecord).Color.ColorIndex
        End Using
    End Function

    <Fact>
    Public Sub ItemIDsCountOnPerMediumCode()
        ' As the property manager numbers an item of the medium H.
        Dim doc As Document = NewDrawing()
        ' The counter is kept per medium code: H4 saved for medium H gives H5 next.
        CUtility.SaveLastItemIDUsedWithMediumCode("H4", doc, "H")
        Assert.Equal("H5", CUtility.GetNewItemIDMediumCode(doc, "H"))
    End Sub
End Class

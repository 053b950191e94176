' Drives the show/hide property dialog directly on drawings built in the test, so the command's
' licence check never runs. The first test builds a valve by hand and unticks the one property it
' shows, Pressure. It then checks that a fresh property reader reports Pressure hidden. The second
' test inserts a library valve and ticks a property the valve never showed. It then reads back the
' new attribute's tag, height and unit-converted text.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports HyDrawCAD_ShowHideProperties
Imports Xunit

''' <summary>The show/hide dialog behind the command's licence check, on a valve symbol that shows its Pressure.</summary>
Public Class ShowHidePropertiesTests
    <Fact>
    Public Sub UntickingAPropertyHidesItsTextOnTheSymbol()
        Dim oDoc As Document = Application.DocumentManager.Open(Nothing, False)
        Dim oValve As New BlockReference(New Point3d(0, 0, 0), oDoc.Database.BlockTableId)
        Dim oText As New AttributeReference With {.Tag = "PRESSURE", .TextString = "200 bar"}
        Using tr As Transaction = oDoc.Database.TransactionManager.StartTransaction()
            ' The application name is registered before anything else, because XData that names an
            ' unregistered application is rejected when it is attached.
            Dim oRegApps As RegAppTable = CType(tr.GetObject(oDoc.Database.RegAppTableId, OpenMode.ForWrite), RegAppTable)
            Dim oRegApp As New RegAppTableRecord With {.Name = "VESTHyDraw"}
            oRegApps.Add(oRegApp)
            tr.AddNewlyCreatedDBObject(oRegApp, True)
            Dim bt As BlockTable = CType(tr.GetObject(oDoc.Database.BlockTableId, OpenMode.ForRead), BlockTable)
            Dim ms As BlockTableRecord = CType(tr.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForWrite), BlockTableRecord)
            ms.AppendEntity(oValve)
            tr.AddNewlyCreatedDBObject(oValve, True)
            ' The attribute is appended only after the reference is in model space, since a block
            ' reference must be in a database before it can own attributes.
            oValve.AttributeCollection.AppendAttribute(oText)
            tr.AddNewlyCreatedDBObject(oText, True)
            ' Group 1004 holds binary data. Here it carries the UTF-8 XML from which the symbol's
            ' component type, Valve, is read.
            oValve.XData = New ResultBuffer(New TypedValue(CInt(DxfCode.ExtendedDataRegAppName), "VESTHyDraw"),
                New TypedValue(1004, System.Text.Encoding.UTF8.GetBytes("<Properties><Property InternalName=""ComponentType"" Value=""Valve"" /></Properties>")))
            oValve.CreateExtensionDictionary()
            Dim oDictionary As DBDictionary = CType(tr.GetObject(oValve.ExtensionDictionary, OpenMode.ForWrite), DBDictionary)
            ' The DisplayProperty Xrecord under the extension dictionary lists the properties
            ' shown on the symbol. Naming Pressure here is what makes the dialog open with its
            ' single item ticked.
            Dim oXrec As New Xrecord With {.Data = New ResultBuffer(New TypedValue(1004, System.Text.Encoding.UTF8.GetBytes(
                "<DisplayProperties><Property InternalName=""Pressure"" DisplayName=""Pressure"" /></DisplayProperties>")))}
            oDictionary.SetAt("DisplayProperty", oXrec)
            tr.AddNewlyCreatedDBObject(oXrec, True)
            ' The transaction is committed before the form is built, so the form's own
            ' transactions find the valve, its text and its records in the drawing.
            tr.Commit()
        End Using

        frmPopulateProperty.SetResourceManager(New VestLocalization.ResManager)
        Dim oForm As New frmPopulateProperty(New ObjectIdCollection({oValve.ObjectId}), New ObvaRia.SymbolProperty(oDoc), New HyDrawCAD_Connections.ConnectionProperties(oDoc))
        oForm.Show()
        ' Single() fails the test if the form holds no checked list or more than one. The same
        ' holds for the button clicked below, so the form must have exactly one button, the one
        ' that applies the ticks.
        Dim oList As CheckedListBox = oForm.Controls.OfType(Of CheckedListBox).Single()
        Assert.Equal(1, oList.Items.Count)
        Assert.True(oList.GetItemChecked(0), "shown")
        oList.SetItemChecked(0, False)
        oForm.Controls.OfType(Of Button).Single().PerformClick()
        ' A new property reader is used, so the answer comes from what the dialog wrote to the
        ' drawing.
        Assert.False(New ObvaRia.SymbolProperty(oDoc).IsPropertyVisible("Pressure", oValve.ObjectId))
    End Sub

    ''' <summary>A library valve in a new (inch) drawing, whose "Flow and pressure" was never shown: ticking it adds the text,
    ''' tagged with its internal name, at the drawing's display text size, its model's 40 lpm and 350 bar with their units.</summary>
    <Fact>
    Public Sub TickingAPropertyNeverShownAddsItsText()
        Dim Library As String = IO.Path.Combine(IO.Path.GetDirectoryName(GetType(ShowHidePropertiesTests).Assembly.Location), "HyDrawLibrary")
        ' The data and symbol library paths are pointed at the HyDrawLibrary folder beside the
        ' test assembly, where the valve drawing and its model data are looked up.
        Dim oUtility As New HyDrawCAD2024_Utility.CUtility With {.DataPath = IO.Path.Combine(Library, "Data"), .SymbolLibraryPath = IO.Path.Combine(Library, "Symbols")}
        Dim oDoc As Document = Application.DocumentManager.Open(Nothing, False)
        Dim oInsert As New ObvaRia.CInsertSymbol With {.AskInsertionPoint = False, .DataLibrary = "Generic", .SymbolType = "Hydraulic", .ComponentType = "Valve", .ModelCode = "CK-10-2",
            .DrawingName = "RELIEF_VALVE.dwg", .DrawingFolderPath = IO.Path.Combine(Library, "Symbols", "Hydraulic Symbols", "Symbols", "Valves", "Valvesdwg")}
        Dim ValveId As ObjectId, Message As String = ""
        Assert.True(oInsert.InsertSymbol(ValveId, Message), Message)
        frmPopulateProperty.SetResourceManager(New VestLocalization.ResManager)
        Dim oForm As New frmPopulateProperty(New ObjectIdCollection({ValveId}), New ObvaRia.SymbolProperty(oDoc), New HyDrawCAD_Connections.ConnectionProperties(oDoc))
        oForm.Show()
        Dim oList As CheckedListBox = oForm.Controls.OfType(Of CheckedListBox).Single()
        ' FindStringExact returns -1 when no item matches, and SetItemChecked(-1) throws, so a
        ' missing "Flow and pressure" entry fails the test here.
        oList.SetItemChecked(oList.FindStringExact("Flow and pressure"), True)
        oForm.Controls.OfType(Of Button).Single().PerformClick()
        Using tr As Transaction = oDoc.Database.TransactionManager.StartTransaction()
            Dim oText As AttributeReference = CType(tr.GetObject(ValveId, OpenMode.ForRead), BlockReference).AttributeCollection.Cast(Of ObjectId).
                Select(Function(id) CType(tr.GetObject(id, OpenMode.ForRead), AttributeReference)).Single(Function(a) a.Tag = "FlowPressure")
            ' The new text takes its height from the drawing's saved display text size, not from
            ' the symbol.
            Assert.Equal(HyDrawCAD2024_Utility.CUtility.ReadData(oDoc).DisplayTextSize, oText.Height)
            ' With the drawing in inches, the model's values are converted: 40 L/min ÷ 3.785 ≈
            ' 10.57 gpm, and 350 bar × 14.5038 ≈ 5076 psi.
            Assert.Equal("Q=10.57 gpm p=5076 psi", oText.TextString)
        End Using
    End Sub
End Class

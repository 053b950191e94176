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
            Dim oRegApps As RegAppTable = CType(tr.GetObject(oDoc.Database.RegAppTableId, OpenMode.ForWrite), RegAppTable)
            Dim oRegApp As New RegAppTableRecord With {.Name = "VESTHyDraw"}
            oRegApps.Add(oRegApp)
            tr.AddNewlyCreatedDBObject(oRegApp, True)
            Dim bt As BlockTable = CType(tr.GetObject(oDoc.Database.BlockTableId, OpenMode.ForRead), BlockTable)
            Dim ms As BlockTableRecord = CType(tr.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForWrite), BlockTableRecord)
            ms.AppendEntity(oValve)
            tr.AddNewlyCreatedDBObject(oValve, True)
            oValve.AttributeCollection.AppendAttribute(oText)
            tr.AddNewlyCreatedDBObject(oText, True)
            oValve.XData = New ResultBuffer(New TypedValue(CInt(DxfCode.ExtendedDataRegAppName), "VESTHyDraw"),
                New TypedValue(1004, System.Text.Encoding.UTF8.GetBytes("<Properties><Property InternalName=""ComponentType"" Value=""Valve"" /></Properties>")))
            oValve.CreateExtensionDictionary()
            Dim oDictionary As DBDictionary = CType(tr.GetObject(oValve.ExtensionDictionary, OpenMode.ForWrite), DBDictionary)
            Dim oXrec As New Xrecord With {.Data = New ResultBuffer(New TypedValue(1004, System.Text.Encoding.UTF8.GetBytes(
                "<DisplayProperties><Property InternalName=""Pressure"" DisplayName=""Pressure"" /></DisplayProperties>")))}
            oDictionary.SetAt("DisplayProperty", oXrec)
            tr.AddNewlyCreatedDBObject(oXrec, True)
            tr.Commit()
        End Using

        frmPopulateProperty.SetResourceManager(New VestLocalization.ResManager)
        Dim oForm As New frmPopulateProperty(New ObjectIdCollection({oValve.ObjectId}), New ObvaRia.SymbolProperty(oDoc), New HyDrawCAD_Connections.ConnectionProperties(oDoc))
        oForm.Show()
        Dim oList As CheckedListBox = oForm.Controls.OfType(Of CheckedListBox).Single()
        Assert.Equal(1, oList.Items.Count)
        Assert.True(oList.GetItemChecked(0), "shown")
        oList.SetItemChecked(0, False)
        oForm.Controls.OfType(Of Button).Single().PerformClick()
        Assert.False(New ObvaRia.SymbolProperty(oDoc).IsPropertyVisible("Pressure", oValve.ObjectId))
    End Sub
End Class

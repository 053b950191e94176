' Builds a small drawing in a new document for each test and checks how the core reads it: the
' active system, model properties written and read back, the connection's ends and accessory item
' IDs. The constructor registers VESTHyDraw, defines PORT and Valve blocks and places three Valve
' references tagged through SymbolPropertyTests.HyDrawXData, with the one at 40,0 tagged as a
' Port. Each reference gets an empty component Xrecord. A polyline from 5,0 to 15,0 is then turned
' into a Hose connection, and everything is committed in one transaction. Tests use the entities
' kept in oValves, oPortIds and oLine.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports HyDrawCAD_Connections
Imports HyDrawCAD_ObjectsManager
Imports ObvaRia
Imports Xunit

' The drawing model is read from the active drawing, which every test of the assembly may change.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The drawing model through the core: two valve symbols, each with PORT blocks at -5,0 and 5,0
''' of its block, at 0,0 and 20,0, a port symbol at 40,0, and a polyline from the first valve's right port
''' to the second valve's left port made a connection.
''' </summary>
Public Class ModelTests
    Private oDoc As Document
    ''' <summary>
    ''' Indexes 0, 1 and 2 hold the references at X 0, 20 and 40; index 2 is the one tagged as a
    ''' port symbol.
    ''' </summary>
    Private oValves As New List(Of BlockReference)
    ''' <summary>
    ''' The two PORT references inside the Valve definition, shared by all three references: index 0
    ''' at -5,0 and index 1 at 5,0.
    ''' </summary>
    Private oPortIds As New List(Of ObjectId)
    Private oLine As Polyline

    Public Sub New()
        oDoc = Application.DocumentManager.Open(Nothing, False)
        Using tr As Transaction = oDoc.Database.TransactionManager.StartTransaction()
            ' The application name must be registered before any xdata or Xrecord below uses it.
            Dim oRegApps As RegAppTable = CType(tr.GetObject(oDoc.Database.RegAppTableId, OpenMode.ForWrite), RegAppTable)
            Dim oRegApp As New RegAppTableRecord With {.Name = "VESTHyDraw"}
            oRegApps.Add(oRegApp)
            tr.AddNewlyCreatedDBObject(oRegApp, True)
            Dim bt As BlockTable = CType(tr.GetObject(oDoc.Database.BlockTableId, OpenMode.ForWrite), BlockTable)
            Dim oPortDef As New BlockTableRecord With {.Name = "PORT"}
            bt.Add(oPortDef)
            tr.AddNewlyCreatedDBObject(oPortDef, True)
            Dim oValveDef As New BlockTableRecord With {.Name = "Valve"}
            bt.Add(oValveDef)
            tr.AddNewlyCreatedDBObject(oValveDef, True)
            ' With references at X 0 and 20, these ports land at -5 and 5 for the first valve and
            ' at 15 and 25 for the second.
            For Each X As Double In {-5, 5}
                Dim oPort As New BlockReference(New Point3d(X, 0, 0), oPortDef.ObjectId)
                oValveDef.AppendEntity(oPort)
                tr.AddNewlyCreatedDBObject(oPort, True)
                oPortIds.Add(oPort.ObjectId)
            Next
            Dim ms As BlockTableRecord = CType(tr.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForWrite), BlockTableRecord)
            For Each X As Double In {0, 20, 40}
                Dim oRef As New BlockReference(New Point3d(X, 0, 0), oValveDef.ObjectId)
                ms.AppendEntity(oRef)
                tr.AddNewlyCreatedDBObject(oRef, True)
                oRef.XData = SymbolPropertyTests.HyDrawXData(If(X = 40, "Port", "Valve"))
                ' The component record an inserted symbol carries, here still without properties.
                oRef.CreateExtensionDictionary()
                ' The binary chunk (code 1004) holds the UTF-8 bytes of an empty Component
                ' element.
                Dim oRecord As New Xrecord With {.Data = New ResultBuffer(New TypedValue(CInt(DxfCode.ExtendedDataRegAppName), "VESTHyDraw"),
                                                                          New TypedValue(1004, System.Text.Encoding.UTF8.GetBytes("<Component />")))}
                CType(tr.GetObject(oRef.ExtensionDictionary, OpenMode.ForWrite), DBDictionary).SetAt("VESTHyDraw", oRecord)
                tr.AddNewlyCreatedDBObject(oRecord, True)
                oValves.Add(oRef)
            Next
            oLine = New Polyline
            ' The polyline starts at 5,0, the first valve's right port (0 + 5), and ends at 15,0,
            ' the second valve's left port (20 − 5).
            oLine.AddVertexAt(0, New Point2d(5, 0), 0, 0, 0)
            oLine.AddVertexAt(1, New Point2d(15, 0), 0, 0, 0)
            ms.AppendEntity(oLine)
            tr.AddNewlyCreatedDBObject(oLine, True)
            ' The polyline is converted inside the same transaction, before the commit.
            Call New CreateConnection().ChangePolylineToConnector(oDoc, tr, oLine, "Hose", "Hydraulic")
            tr.Commit()
        End Using
    End Sub

    <Fact>
    Public Sub DrawingIsReadIntoTheActiveSystem()
        HyDrawObjectsManager.UpdateActiveHyDrawSystem()
        Dim oSystem As HyDrawSystem.HyDSystem = HyDrawObjectsManager.ActiveHydrawSystem
        ' Of the three symbols, the two Valve-tagged ones are components and the Port-tagged one
        ' counts under Ports; the polyline counts only as a connection.
        Assert.Equal(2, oSystem.Components.Count)
        Assert.Single(oSystem.Ports)
        Assert.Single(oSystem.Connections)
        ' Items are found by the handle's decimal value as a string.
        Assert.Equal("Valve", oSystem.GetItembyID(oValves(1).Handle.Value.ToString()).ComponentType)
        Assert.IsType(Of HyDrawSystem.Port)(oSystem.GetItembyID(oValves(2).Handle.Value.ToString()))
        Assert.IsType(Of HyDrawSystem.Connection)(oSystem.GetItembyID(oLine.Handle.Value.ToString()))
    End Sub

    <Fact>
    Public Sub ChangedModelPropertyIsWrittenToTheDrawingAndReadBack()
        Dim oSymbols As New SymbolProperty(oDoc)
        Dim oModel As New HyDrawSystem.Properties
        oModel.AddProperty(New HyDrawSystem.PropertySpec("Pressure", "Pressure", "100"))
        ' The property is saved under ModelData, and the system is then read again so the item
        ' reflects the drawing.
        oSymbols.SaveSymbolProperties(oValves(0), oModel, "ModelData")
        HyDrawObjectsManager.UpdateActiveHyDrawSystem()
        Dim oItem As HyDrawSystem.ComponentBase = HyDrawObjectsManager.ActiveHydrawSystem.GetItembyID(oValves(0).Handle.Value.ToString())
        Assert.Equal("100", oItem.ModelData("Pressure").Value)

        ' As the property manager does when the grid changes the value.
        oSymbols.UpadateModelPropertyValue(oValves(0), New HyDrawSystem.PropertySpec("Pressure", "Pressure", "250"))
        ' Reading through a new SymbolProperty shows that the value is taken from the drawing.
        Assert.Equal("250", New SymbolProperty(oDoc).ReadModelProperties(oValves(0))("Pressure").Value)
        HyDrawObjectsManager.UpdateActiveHyDrawSystem()
        oItem = HyDrawObjectsManager.ActiveHydrawSystem.GetItembyID(oValves(0).Handle.Value.ToString())
        Assert.Equal("250", oItem.ModelData("Pressure").Value)
        ' The other valve keeps no such property.
        Assert.False(HyDrawObjectsManager.ActiveHydrawSystem.GetItembyID(oValves(1).Handle.Value.ToString()).ModelData.PropertyExists("Pressure"))
    End Sub

    <Fact>
    Public Sub ConnectionLeadsFromOneSymbolsPortToTheOther()
        Dim oConnection As Connection = ConnectionsManager.GetConnection(oDoc, oLine.ObjectId)
        ' Start point 5,0 lies on the first valve's port at local 5,0, which is oPortIds(1).
        Assert.Equal(oValves(0).ObjectId, oConnection.StartConnectedToSymbolID)
        Assert.Equal(oPortIds(1), oConnection.StartConnectedToPortID)
        ' End point 15,0 lies on the second valve's port at local -5,0 (20 − 5), which is
        ' oPortIds(0).
        Assert.Equal(oValves(1).ObjectId, oConnection.EndConnectedToSymbolID)
        Assert.Equal(oPortIds(0), oConnection.EndConnectedToPortID)
        ' The start ends on a symbol's port, not on another connection.
        Assert.False(oConnection.isStartContsToConnection)
    End Sub

    ''' <summary>As the property manager assigns the item IDs of a model's two accessories, with its cache of their XML.</summary>
    <Fact>
    Public Sub EachAccessoryKeepsTheItemIDAssignedThroughTheCache()
        Dim oSymbols As New SymbolProperty(oDoc)
        Dim oAccessories As New HyDrawSystem.Accessories
        For Each NameID As String In {"AccessoryID0", "AccessoryID1"}
            oAccessories.Add(New HyDrawSystem.Accessory With {.NameID = NameID, .ComponentType = "Filter", .Application = "Hydraulic"})
        Next
        oSymbols.SaveAccessories(oValves(0), oAccessories)
        Dim oCache As New Dictionary(Of ObjectId, String)
        ' Both calls share oCache, so the second must keep the first accessory's ID; F-1 and F-2
        ' must read back in that order.
        oSymbols.SaveAccessoryItemID(oValves(0), "AccessoryID0", "F-1", Nothing, oCache, True)
        oSymbols.SaveAccessoryItemID(oValves(0), "AccessoryID1", "F-2", Nothing, oCache, True)
        Assert.Equal({"F-1", "F-2"}, oSymbols.ReadAccessory(oValves(0)).Select(Function(a) CStr(a.ItemID.Value)))
    End Sub
End Class

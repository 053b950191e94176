Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports HyDrawCAD2024_Utility
Imports HyDrawCAD_PartsList

''' <summary>
''' Builds the port list in the default PortsList format: one row per port symbol among the given
''' ids, its Name the port's handle (grouped ports' handles joined by ";"), identical ports grouped
''' when the drawing's settings say so. Given no ids, it lists the system accessories instead, each
''' named "Key" + NameID + "_SYSACCESSORY".
''' </summary>
Public Class FPortList
    Private Shared resManager As VestLocalization.ResManager
    Private ReadOnly SelectedPortsId As ObjectIdCollection

    ''' <summary>Must be called before the constructor, as for the program's other list forms.</summary>
    Public Shared Sub SetResourceManager(ByVal oResourceManager As VestLocalization.ResManager)
        resManager = oResourceManager
    End Sub

    Public Sub New(ByVal PortsId As ObjectIdCollection)
        SelectedPortsId = PortsId
    End Sub

    Public Function CreatePortsListForSelectedItems() As DataTable
        Dim acDoc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim oSettings As Settings = CUtility.ReadData(acDoc)
        Dim oList As New ListTable("PortsList", oSettings.DrawingUnit)
        Dim oSymbolProperty As New ObvaRia.SymbolProperty(acDoc)
        If SelectedPortsId Is Nothing Then
            For Each oAccessory As HyDrawSystem.Accessory In oSymbolProperty.ReadSystemAccessory()
                oList.AddRow("Key" & oAccessory.NameID & "_SYSACCESSORY", oAccessory.ItemID.Value, oAccessory.ModelData)
            Next
            Return oList.Finish(oSettings.CompGroupIdenticalItems)
        End If
        Using acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction
            For Each oId As ObjectId In SelectedPortsId
                If oId.IsErased Then Continue For
                Dim oEntity As Entity = TryCast(acTrans.GetObject(oId, OpenMode.ForRead), Entity)
                If oEntity Is Nothing OrElse Not oSymbolProperty.IsPortSymbol(oEntity) Then Continue For
                Dim oItem As Object = Nothing
                oSymbolProperty.ReadData(oEntity, oItem)
                Dim oPort As HyDrawSystem.ComponentBase = oItem
                oList.AddRow(oId.Handle.Value.ToString, oPort.Symbol.ItemID.Value, oPort.ModelData, oPort.DesignData)
            Next
            acTrans.Commit()
        End Using
        Return oList.Finish(oSettings.CompGroupIdenticalItems)
    End Function
End Class

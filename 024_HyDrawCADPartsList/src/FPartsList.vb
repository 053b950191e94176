Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports HyDrawCAD2024_Utility

''' <summary>
''' Builds the parts list of the active drawing's items in the default PartsList format: the
''' components among the given ids (those the drawing includes in the parts list), their accessories,
''' and the system accessories. Each row's Name holds its items' keys: "Key" + handle + "_COMP" for a
''' component, "_ACCESSORY" for a component's accessory, and "Key" + NameID + "_SYSACCESSORY" for a
''' system accessory; the list tables keep them as each row's Handle.
''' </summary>
Public Class FPartsList
    Private Shared resManager As VestLocalization.ResManager
    Private ReadOnly SelectedSymbolsId As ObjectIdCollection
    ''' <summary>
    ''' The system accessories to list, each as its NameID followed by "ACCESSORY" (any case);
    ''' Nothing lists them all.
    ''' </summary>
    Public Property SelectedSystemAccessories As String()

    ''' <summary>Must be called before the constructor, as for the program's other list forms.</summary>
    Public Shared Sub SetResourceManager(ByVal oResourceManager As VestLocalization.ResManager)
        resManager = oResourceManager
    End Sub

    Public Sub New(ByVal SymbolsId As ObjectIdCollection)
        SelectedSymbolsId = If(SymbolsId, New ObjectIdCollection)
    End Sub

    ''' <summary>
    ''' The rows of the components, of their accessories and of the system accessories, as the
    ''' three flags ask; identical items are grouped when the drawing's settings say so.
    ''' </summary>
    Public Function CreatePartsListForSelectedItems(ByVal IncludeComponents As Boolean, ByVal IncludeAccessories As Boolean, ByVal IncludeSystemAccessories As Boolean) As DataTable
        Dim acDoc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim oSettings As Settings = CUtility.ReadData(acDoc)
        Dim oList As New ListTable("PartsList", oSettings.DrawingUnit)
        Dim oSymbolProperty As New ObvaRia.SymbolProperty(acDoc)
        Using acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction
            For Each oId As ObjectId In SelectedSymbolsId
                If oId.IsErased Then Continue For
                Dim oEntity As Entity = TryCast(acTrans.GetObject(oId, OpenMode.ForRead), Entity)
                If oEntity Is Nothing OrElse Not oSymbolProperty.IsIncludedinPartList(oEntity) Then Continue For
                Dim oItem As Object = Nothing
                oSymbolProperty.ReadData(oEntity, oItem)
                Dim oComponent As HyDrawSystem.ComponentBase = oItem
                Dim strKey As String = "Key" & oId.Handle.Value.ToString
                If IncludeComponents Then oList.AddRow(strKey & "_COMP", oComponent.Symbol.ItemID.Value, oComponent.ModelData, oComponent.DesignData)
                If IncludeAccessories Then
                    For Each oAccessory As HyDrawSystem.Accessory In oComponent.Accessories
                        oList.AddRow(strKey & "_ACCESSORY", oAccessory.ItemID.Value, oAccessory.ModelData)
                    Next
                End If
            Next
            acTrans.Commit()
        End Using
        If IncludeSystemAccessories Then
            For Each oAccessory As HyDrawSystem.Accessory In oSymbolProperty.ReadSystemAccessory()
                If SelectedSystemAccessories Is Nothing OrElse SelectedSystemAccessories.Any(Function(s) s.Trim.ToUpperInvariant = (oAccessory.NameID & "ACCESSORY").ToUpperInvariant) Then
                    oList.AddRow("Key" & oAccessory.NameID & "_SYSACCESSORY", oAccessory.ItemID.Value, oAccessory.ModelData)
                End If
            Next
        End If
        Return oList.Finish(oSettings.CompGroupIdenticalItems)
    End Function
End Class

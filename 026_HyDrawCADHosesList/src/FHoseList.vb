Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports HyDrawCAD2024_Utility
Imports HyDrawCAD_PartsList
Imports HyDrawCAD_ConnectorsList

''' <summary>
''' The hose assembly list of the selected hoses in the default HoseAssemblyList format, shown in a
''' grid. One row per hose, its Name "Key" + handle (grouped hoses' keys joined by ";"), identical
''' hoses grouped when the drawing's settings say so. Given no ids, it lists the system accessories,
''' each named "Key" + NameID + "_SYSACCESSORY". Insert draws it as hose list tables.
''' </summary>
Public Class FHoseList
    Inherits Form

    Private Shared resManager As VestLocalization.ResManager
    ''' <summary>Set by GetInstance and cleared when the form is disposed, so one list window is open at a time.</summary>
    Private Shared myInstance As FHoseList
    Private ReadOnly SelectedHosesId As ObjectIdCollection
    Private ReadOnly DataGridHoseList As New DataGridView With {.Dock = DockStyle.Fill, .ReadOnly = True, .AllowUserToAddRows = False, .Name = "DataGridHoseList"}
    Private WithEvents ButtInsert As New Button With {.Dock = DockStyle.Bottom, .Text = "Insert", .Name = "ButtInsert"}

    ''' <summary>Must be called before the constructor or GetInstance, which read the texts from it.</summary>
    Public Shared Sub SetResourceManager(ByVal oResourceManager As VestLocalization.ResManager)
        resManager = oResourceManager
    End Sub

    Public Sub New(ByVal HosesId As ObjectIdCollection)
        SelectedHosesId = HosesId
        Text = resManager.GetString("HoseAssemblyList")
        Controls.Add(DataGridHoseList)
        Controls.Add(ButtInsert)
        Size = New Size(600, 400)
    End Sub

    Public Shared Function GetInstance(ByVal HosesId As ObjectIdCollection) As FHoseList
        If myInstance Is Nothing Then myInstance = New FHoseList(HosesId)
        Return myInstance
    End Function

    Private Sub FHoseList_Disposed(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Disposed
        myInstance = Nothing
    End Sub

    ''' <summary>The grid shows the list with the format's column names; the Name column (the keys) and the spare one after it are hidden.</summary>
    Private Sub FHoseList_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        Dim oTable As DataTable = CreateHoseListForSelectedItems()
        DataGridHoseList.DataSource = oTable
        For Each oColumn As DataGridViewColumn In DataGridHoseList.Columns
            oColumn.HeaderText = oTable.Columns(oColumn.DataPropertyName).Caption
            oColumn.Visible = oTable.Columns(oColumn.DataPropertyName).Ordinal < oTable.Columns("Name").Ordinal
        Next
    End Sub

    ''' <summary>
    ''' Draws the list, in the default HoseAssemblyList format, as tables marked as hose lists in
    ''' the areas the user picks (017's insert of its connector list), then closes.
    ''' </summary>
    Private Sub ButtInsert_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtInsert.Click
        Hide()
        FConnectorsList.SetResourceManager(resManager)
        FConnectorsList.InsertListTables(CType(DataGridHoseList.DataSource, DataTable), ListTable.ReadDefaultFormat("HoseAssemblyList"), "VESTHyDrawHoseList", "HoseAssemblyList")
        Close()
    End Sub

    Public Function CreateHoseListForSelectedItems() As DataTable
        Dim acDoc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim oSettings As Settings = CUtility.ReadData(acDoc)
        Dim oList As New ListTable("HoseAssemblyList", oSettings.DrawingUnit)
        Dim oSymbolProperty As New ObvaRia.SymbolProperty(acDoc)
        If SelectedHosesId Is Nothing Then
            For Each oAccessory As HyDrawSystem.Accessory In oSymbolProperty.ReadSystemAccessory()
                oList.AddRow("Key" & oAccessory.NameID & "_SYSACCESSORY", oAccessory.ItemID.Value, oAccessory.ModelData)
            Next
            Return oList.Finish(oSettings.HoseGroupIdenticalItems)
        End If
        Using acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction
            For Each oId As ObjectId In SelectedHosesId
                If oId.IsErased Then Continue For
                Dim oEntity As Entity = TryCast(acTrans.GetObject(oId, OpenMode.ForRead), Entity)
                If oEntity Is Nothing OrElse Not oSymbolProperty.IsHose(oEntity) Then Continue For
                Dim oItem As Object = Nothing
                oSymbolProperty.ReadData(oEntity, oItem)
                Dim oHose As HyDrawSystem.ComponentBase = oItem
                oList.AddRow("Key" & oId.Handle.Value.ToString, oHose.Symbol.ItemID.Value, oHose.ModelData, oHose.DesignData)
            Next
            acTrans.Commit()
        End Using
        Return oList.Finish(oSettings.HoseGroupIdenticalItems)
    End Function
End Class

Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports HyDrawCAD_Connections
Imports ObvaRia

Namespace Global.HyDrawCAD_ObjectsManager

    ''' <summary>
    ''' Keeps one HyDrawSystem.HyDSystem per drawing window, read from the drawing's symbols,
    ''' ports, connection lines and envelopes, and starts the refresh of the list tables (parts,
    ''' hoses, ports) drawn from it.
    ''' </summary>
    Public Class HyDrawObjectsManager

        Public Shared ReadOnly Property HyDSystemCol As New Dictionary(Of IntPtr, HyDrawSystem.HyDSystem)

        Public Shared Event ActiveHyDrawSystemUpdated(ByVal sender As Object, ByVal eDocument As Document)
        Public Shared Event BlockEditingCommandEnded(ByVal sender As Object, ByVal e As CommandEventArgs)

        ''' <summary>Each list table kind, by the XData application its tables carry, and the command that refreshes it.</summary>
        Private Shared ReadOnly ListTableCommands As New Dictionary(Of String, String) From {
            {"VESTHyDrawPartsList", "UpdatePartList"}, {"VESTHyDrawHoseList", "UpdateHoseList"},
            {"VESTHyDrawPortsList", "UpdatePortList"}, {"VESTHyDrawConnectorList", "UpdateConnectorList"}}

        Private Shared ReadOnly Property ActiveDocument As Document
            Get
                Return Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
            End Get
        End Property

        ''' <summary>The system of the active drawing, made (and read from it) on first use.</summary>
        Public Shared ReadOnly Property ActiveHydrawSystem As HyDrawSystem.HyDSystem
            Get
                Dim acDoc As Document = ActiveDocument
                If acDoc Is Nothing Then Return Nothing
                If Not HyDSystemCol.ContainsKey(acDoc.Window.Handle) Then
                    HyDSystemCol(acDoc.Window.Handle) = New HyDrawSystem.HyDSystem
                    AddHandler acDoc.CommandEnded, AddressOf OnCommandEnded
                    UpdateActiveHyDrawSystem()
                End If
                Return HyDSystemCol(acDoc.Window.Handle)
            End Get
        End Property

        Private Shared Sub OnCommandEnded(ByVal sender As Object, ByVal e As CommandEventArgs)
            Dim strName As String = e.GlobalCommandName.ToUpperInvariant()
            If strName.EndsWith("EDIT") OrElse strName.EndsWith("CLOSE") OrElse strName = "EDITSYMBOL" Then
                RaiseEvent BlockEditingCommandEnded(sender, e)
            End If
        End Sub

        ''' <summary>Reads the whole active drawing into its system again.</summary>
        Public Shared Sub UpdateActiveHyDrawSystem()
            Dim acDoc As Document = ActiveDocument
            Dim oSystem As HyDrawSystem.HyDSystem = ActiveHydrawSystem
            oSystem.Components.Clear()
            oSystem.Ports.Clear()
            oSystem.Connections.Clear()
            oSystem.Envelopes.Clear()
            oSystem.Accessories.Clear()
            Dim oSymbolProperty As New SymbolProperty(acDoc)
            Dim oConnectionProperty As New ConnectionProperties(acDoc)
            oSymbolProperty.ReadSystemAccessory(oSystem)
            For Each oId As ObjectId In GetModelSpaceIds(acDoc)
                ReadItem(oSystem, oId, oSymbolProperty, oConnectionProperty)
            Next
            RaiseEvent ActiveHyDrawSystemUpdated(Nothing, acDoc)
        End Sub

        ''' <summary>Reads the entity again into the active system, in place of what it was.</summary>
        Public Shared Sub UpdateActiveHyDrawSystem(ByVal oEntityID As ObjectId, ByVal oSymbolProperty As SymbolProperty, ByVal oConnectionProperty As ConnectionProperties)
            Dim acDoc As Document = ActiveDocument
            If oSymbolProperty Is Nothing Then oSymbolProperty = New SymbolProperty(acDoc)
            If oConnectionProperty Is Nothing Then oConnectionProperty = New ConnectionProperties(acDoc)
            ReadItem(ActiveHydrawSystem, oEntityID, oSymbolProperty, oConnectionProperty)
            RaiseEvent ActiveHyDrawSystemUpdated(Nothing, acDoc)
        End Sub

        ''' <summary>Reads the entities again, then refreshes the parts list tables.</summary>
        Public Shared Sub UpdateActiveHyDrawSystem(ByVal oEntityIDs As ObjectIdCollection, ByVal IncludeSystemAccessories As Boolean)
            UpdateActiveHyDrawSystemIgnorePartsList(oEntityIDs, IncludeSystemAccessories)
            RefreshListTables("VESTHyDrawPartsList")
        End Sub

        Public Shared Sub UpdateActiveHyDrawSystemIgnorePartsList(ByVal oEntityIDs As ObjectIdCollection, ByVal IncludeSystemAccessories As Boolean)
            Dim acDoc As Document = ActiveDocument
            Dim oSymbolProperty As New SymbolProperty(acDoc)
            Dim oConnectionProperty As New ConnectionProperties(acDoc)
            For Each oId As ObjectId In oEntityIDs
                ReadItem(ActiveHydrawSystem, oId, oSymbolProperty, oConnectionProperty)
            Next
            If IncludeSystemAccessories Then UpdateSystsemAccessories()
            RaiseEvent ActiveHyDrawSystemUpdated(Nothing, acDoc)
        End Sub

        ''' <summary>The system of the entities inside the block of the sub-system reference.</summary>
        Public Shared Function GetHyDrawSystemForSubSystem(ByVal oSubSystemID As ObjectId) As HyDrawSystem.HyDSystem
            Dim acDoc As Document = ActiveDocument
            Dim oSystem As New HyDrawSystem.HyDSystem
            Dim oIds As New List(Of ObjectId)
            Using acTrans As Transaction = acDoc.Database.TransactionManager.StartOpenCloseTransaction()
                Dim oRef As BlockReference = TryCast(acTrans.GetObject(oSubSystemID, OpenMode.ForRead), BlockReference)
                If oRef Is Nothing Then Return oSystem
                For Each oId As ObjectId In CType(acTrans.GetObject(oRef.BlockTableRecord, OpenMode.ForRead), BlockTableRecord)
                    oIds.Add(oId)
                Next
            End Using
            Dim oSymbolProperty As New SymbolProperty(acDoc)
            Dim oConnectionProperty As New ConnectionProperties(acDoc)
            For Each oId As ObjectId In oIds
                ReadItem(oSystem, oId, oSymbolProperty, oConnectionProperty)
            Next
            Return oSystem
        End Function

        ''' <summary>
        ''' Sorts the entity into the system as 063's property manager does: a valid symbol is a
        ''' port, an envelope, a connector or a component (none-components are left out); any
        ''' other entity is a connection line or an envelope. An erased entity only leaves.
        ''' </summary>
        Private Shared Sub ReadItem(ByVal oSystem As HyDrawSystem.HyDSystem, ByVal oEntityID As ObjectId, ByVal oSymbolProperty As SymbolProperty, ByVal oConnectionProperty As ConnectionProperties)
            If oEntityID.IsNull Then Return
            oSystem.RemoveItembyID(oEntityID.Handle.Value.ToString())
            If oEntityID.IsErased Then Return
            Using acTrans As Transaction = oEntityID.Database.TransactionManager.StartOpenCloseTransaction()
                Dim oEntity As Entity = TryCast(acTrans.GetObject(oEntityID, OpenMode.ForRead), Entity)
                If oEntity Is Nothing Then Return
                Dim oItem As HyDrawSystem.ComponentBase = Nothing
                If oSymbolProperty.IsValidSymbol(oEntity) Then
                    If oSymbolProperty.IsNoneComponentSymbol(oEntity) Then Return
                    If oSymbolProperty.GetComponentType(oEntity).ToUpperInvariant() = "PORT" Then
                        oItem = New HyDrawSystem.Port
                        oSystem.Ports.Add(oItem)
                    ElseIf oSymbolProperty.IsEnvelope(oEntity) Then
                        oItem = New HyDrawSystem.Envelope
                        oSystem.Envelopes.Add(oItem)
                    ElseIf oSymbolProperty.IsHyDrawConnector(oEntity) Then
                        oItem = New HyDrawSystem.Connection
                        oSystem.Connections.Add(oItem)
                    Else
                        oItem = New HyDrawSystem.Component
                        oSystem.Components.Add(oItem)
                    End If
                    oSymbolProperty.ReadData(oEntityID, oItem)
                ElseIf oConnectionProperty.IsValidConnectionLine(oEntity) Then
                    Dim oConnection As New HyDrawSystem.Connection
                    oConnectionProperty.ReadData(CType(oEntity, Polyline), oConnection)
                    oSystem.Connections.Add(oConnection)
                ElseIf oSymbolProperty.IsEnvelope(oEntity) Then
                    oItem = New HyDrawSystem.Envelope
                    oSymbolProperty.ReadData(oEntityID, oItem)
                    oSystem.Envelopes.Add(oItem)
                End If
            End Using
        End Sub

        Private Shared Function GetModelSpaceIds(ByVal acDoc As Document) As List(Of ObjectId)
            Dim oIds As New List(Of ObjectId)
            Using acTrans As Transaction = acDoc.Database.TransactionManager.StartOpenCloseTransaction()
                Dim oBlkTbl As BlockTable = acTrans.GetObject(acDoc.Database.BlockTableId, OpenMode.ForRead)
                For Each oId As ObjectId In CType(acTrans.GetObject(oBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForRead), BlockTableRecord)
                    oIds.Add(oId)
                Next
            End Using
            Return oIds
        End Function

        ''' <summary>Reads the drawing's system accessories into the active system again.</summary>
        Public Shared Sub UpdateSystsemAccessories()
            Dim oSystem As HyDrawSystem.HyDSystem = ActiveHydrawSystem
            oSystem.Accessories.Clear()
            Call New SymbolProperty(ActiveDocument).ReadSystemAccessory(oSystem)
            RaiseEvent ActiveHyDrawSystemUpdated(Nothing, ActiveDocument)
        End Sub

#Region "List tables"
        ''' <summary>The tables of the drawing that carry the XData of the list kind.</summary>
        Private Shared Function GetListTables(ByVal strListAppName As String) As ObjectId()
            Dim oFilter As New SelectionFilter({New TypedValue(DxfCode.Start, "ACAD_TABLE"), New TypedValue(DxfCode.ExtendedDataRegAppName, strListAppName)})
            Dim oResult As PromptSelectionResult = ActiveDocument.Editor.SelectAll(oFilter)
            If oResult.Status <> PromptStatus.OK Then Return New ObjectId() {}
            Return oResult.Value.GetObjectIds()
        End Function

        Public Shared Function IspartListTableAvailable() As Boolean
            Return GetListTables("VESTHyDrawPartsList").Length > 0
        End Function

        ''' <summary>Selects the drawing's tables of the list kind and runs the command that rebuilds them.</summary>
        Private Shared Sub RefreshListTables(ByVal strListAppName As String)
            Dim oTables() As ObjectId = GetListTables(strListAppName)
            If oTables.Length = 0 Then Return
            ActiveDocument.Editor.SetImpliedSelection(oTables)
            ActiveDocument.SendStringToExecute(ListTableCommands(strListAppName) & " ", True, False, False)
        End Sub

        Public Shared Sub UpdatePartListTableforActiveSystem(ByVal oEntityIDs As ObjectIdCollection, ByVal IncludeSystemAccessories As Boolean)
            UpdateActiveHyDrawSystem(oEntityIDs, IncludeSystemAccessories)
        End Sub

        Public Shared Sub UpdateHoseListTableforActiveSystem(ByVal oEntityIDs As ObjectIdCollection, ByVal IncludeSystemAccessories As Boolean)
            UpdateActiveHyDrawSystemIgnorePartsList(oEntityIDs, IncludeSystemAccessories)
            RefreshListTables("VESTHyDrawHoseList")
        End Sub

        Public Shared Sub UpdatePortsListTableforActiveSystem(ByVal oEntityIDs As ObjectIdCollection, ByVal IncludeSystemAccessories As Boolean)
            UpdateActiveHyDrawSystemIgnorePartsList(oEntityIDs, IncludeSystemAccessories)
            RefreshListTables("VESTHyDrawPortsList")
        End Sub

        ''' <summary>An erased symbol (by handle) or accessory (by NameID) leaves the system and the parts lists.</summary>
        Public Shared Sub UpdatePartListTableForErased(Optional ByVal strHandle As String = Nothing, Optional ByVal AccNameID As String = Nothing)
            Dim oSystem As HyDrawSystem.HyDSystem = ActiveHydrawSystem
            If Not String.IsNullOrEmpty(strHandle) Then
                Dim oItem As HyDrawSystem.ComponentBase = oSystem.GetItembyID(strHandle)
                If oItem IsNot Nothing AndAlso Not String.IsNullOrEmpty(AccNameID) Then
                    oItem.Accessories.RemoveAll(Function(a) a.NameID = AccNameID)
                ElseIf oItem IsNot Nothing Then
                    oSystem.RemoveItembyID(strHandle)
                End If
            ElseIf Not String.IsNullOrEmpty(AccNameID) Then
                oSystem.Accessories.RemoveAll(Function(a) a.NameID = AccNameID)
            End If
            RefreshListTables("VESTHyDrawPartsList")
        End Sub

        Public Shared Sub UpdateHoseListTableForErased()
            RefreshListTables("VESTHyDrawHoseList")
        End Sub

        ''' <summary>A replaced symbol: the old one leaves the system, the new one is read, and the lists of that kind are rebuilt.</summary>
        Public Shared Sub UpdatePartListTableForReplace(ByVal strOldHandle As String, ByVal strNewHandle As String, ByVal strListAppName As String)
            ActiveHydrawSystem.RemoveItembyID(strOldHandle)
            Dim oNewID As ObjectId = New ConnectionProperties(ActiveDocument).ConvertHandleToObjectID(strNewHandle)
            If Not oNewID.IsNull Then UpdateActiveHyDrawSystem(oNewID, Nothing, Nothing)
            RefreshListTables(strListAppName)
        End Sub
#End Region

    End Class

End Namespace

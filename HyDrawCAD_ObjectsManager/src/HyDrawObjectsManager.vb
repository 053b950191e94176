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
            UpdateInProgress = True
            oSymbolProperty.ReadSystemAccessory(oSystem)
            For Each oId As ObjectId In GetModelSpaceIds(acDoc)
                ReadItem(oSystem, oId, oSymbolProperty, oConnectionProperty)
            Next
            UpdateInProgress = False
            RaiseEvent ActiveHyDrawSystemUpdated(Nothing, acDoc)
        End Sub

        ''' <summary>Reads the entity again into the active system, in place of what it was.</summary>
        Public Shared Sub UpdateActiveHyDrawSystem(ByVal oEntityID As ObjectId, ByVal oSymbolProperty As SymbolProperty, ByVal oConnectionProperty As ConnectionProperties)
            Dim acDoc As Document = ActiveDocument
            If oSymbolProperty Is Nothing Then oSymbolProperty = New SymbolProperty(acDoc)
            If oConnectionProperty Is Nothing Then oConnectionProperty = New ConnectionProperties(acDoc)
            ReadItem(ActiveHydrawSystem, oEntityID, oSymbolProperty, oConnectionProperty)
            FlagListRows({oEntityID})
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
            FlagListRows(oEntityIDs.Cast(Of ObjectId)())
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
            FlagListRows({}, If(String.IsNullOrEmpty(AccNameID), Nothing, strHandle))
            RefreshListTables("VESTHyDrawPartsList")
        End Sub

        Public Shared Sub UpdateHoseListTableForErased()
            FlagListRows({})
            RefreshListTables("VESTHyDrawHoseList")
        End Sub

        ''' <summary>The range's custom data under the key as text; Nothing when it has none.</summary>
        Private Shared Function CustomData(ByVal oRange As CellRange, ByVal strKey As String) As String
            Try
                Return Convert.ToString(oRange.GetCustomData(strKey))
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Whether the item of a row key (a handle or NameID, then COMP, ACCESSORY or SYSACCESSORY
        ''' after "_", "KEY" taken off) is gone: a system accessory no longer in the active system,
        ''' else a drawing item erased. The accessory rows of strAccessoriesOf (a handle) count as
        ''' gone, as its accessories changed.
        ''' </summary>
        Private Shared Function IsErasedKey(ByVal strKey() As String, ByVal strAccessoriesOf As String, ByVal oConnectionProperty As ConnectionProperties) As Boolean
            Dim strKind As String = If(strKey.Length > 1, strKey(1), String.Empty)
            If strKind = "SYSACCESSORY" Then Return Not ActiveHydrawSystem.Accessories.Exists(Function(a) String.Equals(a.NameID, strKey(0), StringComparison.OrdinalIgnoreCase))
            If strKind = "ACCESSORY" AndAlso strKey(0) = strAccessoriesOf Then Return True
            Dim oId As ObjectId = oConnectionProperty.ConvertHandleToObjectID(strKey(0))
            Return oId.IsNull OrElse oId.IsErased
        End Function

        ''' <summary>
        ''' The property an item shows in a list column of that name: its item ID in ItemID, HoseID
        ''' and LineID, else its model or design data of that internal name (Nothing when none).
        ''' </summary>
        Private Shared Function ListValue(ByVal oItem As HyDrawSystem.ComponentBase, ByVal strColumn As String) As HyDrawSystem.PropertySpec
            Select Case strColumn.ToUpperInvariant()
                Case "ITEMID", "HOSEID", "LINEID" : Return oItem.Symbol.ItemID
            End Select
            If oItem.ModelData.PropertyExists(strColumn) Then Return oItem.ModelData.Item(strColumn)
            Return oItem.DesignData.Item(strColumn)
        End Function

        ''' <summary>
        ''' Flags the rows of the drawing's list tables (parts, hoses, ports, connectors) for 060's
        ''' Update*List commands by the items their Handle keys name: IsErased on a row one of whose
        ''' items is gone; IsChanged on a row of a changed item (as the active system now reads it)
        ''' that shows another value, each cell keeping the item's value under its column's name
        ''' (upper case) and its data type under DATATYPE, as those commands read them.
        ''' </summary>
        Private Shared Sub FlagListRows(ByVal oChangedIDs As IEnumerable(Of ObjectId), Optional ByVal strAccessoriesOf As String = Nothing)
            Dim acDoc As Document = ActiveDocument
            Dim oChanged As List(Of String) = oChangedIDs.Select(Function(id) id.Handle.Value.ToString()).ToList()
            Dim oConnectionProperty As New ConnectionProperties(acDoc)
            Dim oTables As List(Of ObjectId) = ListTableCommands.Keys.SelectMany(Function(strApp) GetListTables(strApp)).ToList()
            If oTables.Count = 0 Then Return
            Using oLock As DocumentLock = acDoc.LockDocument(), acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction()
                For Each oTableID As ObjectId In oTables
                    Dim oTable As Table = acTrans.GetObject(oTableID, OpenMode.ForWrite)
                    For i As Integer = 0 To oTable.Rows.Count - 1
                        Dim strKeys As String = CustomData(oTable.Rows(i), "Handle")
                        If String.IsNullOrEmpty(strKeys) Then Continue For
                        Dim oKeys As List(Of String()) = strKeys.ToUpperInvariant().Split({";"c, ","c}).Select(Function(k) k.Trim().Replace("KEY", "").Split("_"c)).ToList()
                        If oKeys.Any(Function(k) IsErasedKey(k, strAccessoriesOf, oConnectionProperty)) Then
                            oTable.Rows(i).SetCustomData("IsErased", "True")
                            Continue For
                        End If
                        Dim strHandle As String = oKeys.Where(Function(k) k.Length = 1 OrElse k(1) = "COMP").Select(Function(k) k(0)).FirstOrDefault(Function(h) oChanged.Contains(h))
                        Dim oItem As HyDrawSystem.ComponentBase = If(strHandle Is Nothing, Nothing, ActiveHydrawSystem.GetItembyID(strHandle))
                        If oItem Is Nothing Then Continue For
                        Dim bChanged As Boolean = False
                        For j As Integer = 0 To oTable.Columns.Count - 1
                            Dim strColumn As String = CustomData(oTable.Columns(j), "ColumnName")
                            Dim oSpec As HyDrawSystem.PropertySpec = If(strColumn Is Nothing, Nothing, ListValue(oItem, strColumn))
                            If oSpec Is Nothing Then Continue For
                            Dim strValue As String = oSpec.Value
                            oTable.Cells(i, j).SetCustomData(strColumn.ToUpperInvariant(), strValue)
                            oTable.Cells(i, j).SetCustomData("DATATYPE", oSpec.Datatype)
                            bChanged = bChanged OrElse Convert.ToString(oTable.Cells(i, j).Value).ToUpperInvariant() <> strValue.ToUpperInvariant()
                        Next
                        If bChanged Then oTable.Rows(i).SetCustomData("IsChanged", "True")
                    Next
                Next
                acTrans.Commit()
            End Using
        End Sub

        ''' <summary>A replaced symbol: the old one leaves the system, the new one is read, and the lists of that kind are rebuilt.</summary>
        Public Shared Sub UpdatePartListTableForReplace(ByVal strOldHandle As String, ByVal strNewHandle As String, ByVal strListAppName As String)
            ActiveHydrawSystem.RemoveItembyID(strOldHandle)
            Dim oNewID As ObjectId = New ConnectionProperties(ActiveDocument).ConvertHandleToObjectID(strNewHandle)
            If Not oNewID.IsNull Then UpdateActiveHyDrawSystem(oNewID, Nothing, Nothing)
            RefreshListTables(strListAppName)
        End Sub
#End Region

#Region "Item IDs"
        ''' <summary>True while the whole drawing is being read into the active system.</summary>
        Public Shared Property UpdateInProgress As Boolean

        ''' <summary>The separator the settings put between a component's ID and a sub number.</summary>
        Private Shared Function Separator(ByVal oSetting As HyDrawCAD2024_Utility.Settings) As String
            Select Case oSetting.ItemIDSeparator
                Case HyDrawCAD2024_Utility.Settings.EnumItemIDSeparator.kDot : Return "."
                Case HyDrawCAD2024_Utility.Settings.EnumItemIDSeparator.kDash : Return "-"
                Case Else : Return ""
            End Select
        End Function

        ''' <summary>
        ''' The next item ID of the drawing's counter; the counter's first ID is the settings'
        ''' CompItemIDStartWith.
        ''' </summary>
        Public Shared Function GetNewItemID(ByVal oEntityID As ObjectId, ByVal IsEnvelope As Boolean, ByVal strPrefix As String, ByVal strSuffix As String, ByVal oSetting As HyDrawCAD2024_Utility.Settings, ByVal oSymbolProperty As SymbolProperty) As String
            Dim strItemID As String = HyDrawCAD2024_Utility.CUtility.GetNewItemID(ActiveDocument)
            If strItemID = "1" AndAlso oSetting.CompItemIDStartWith.Trim() <> String.Empty Then strItemID = oSetting.CompItemIDStartWith
            Return strPrefix & strItemID & strSuffix
        End Function

        ''' <summary>
        ''' Numbers a symbol or envelope: the given ID (kept from a symbol it replaces), or the next
        ''' ID of the drawing's counter, which is then saved as the last one used. A symbol of type
        ''' NONE and a port get no number. The system then reads the entity again.
        ''' </summary>
        Public Shared Sub AssignItemID(ByVal oEntityID As ObjectId, ByVal strItemID As String, ByVal strReplacedHandle As String)
            Dim acDoc As Document = ActiveDocument
            Dim oSymbolProperty As New SymbolProperty(acDoc)
            Dim oSetting As HyDrawCAD2024_Utility.Settings = HyDrawCAD2024_Utility.CUtility.ReadData(acDoc)
            Dim bEnvelope As Boolean = oSymbolProperty.IsEnvelope(oEntityID)
            Dim strType As String = If(bEnvelope, "ENVELOPE", oSymbolProperty.GetComponentType(oEntityID).ToUpperInvariant())
            If strType <> "NONE" AndAlso strType <> "PORT" Then
                If strItemID.Trim() = String.Empty Then strItemID = GetNewItemID(oEntityID, bEnvelope, "", "", oSetting, oSymbolProperty)
                If bEnvelope Then
                    oSymbolProperty.ChangeEnvelopeItemID(oEntityID, strItemID)
                Else
                    oSymbolProperty.UpadateItemID(oEntityID, strItemID)
                End If
                If strReplacedHandle.Trim() = String.Empty Then HyDrawCAD2024_Utility.CUtility.SaveLastItemIDUsed(strItemID, acDoc)
            End If
            UpdateActiveHyDrawSystem(oEntityID, oSymbolProperty, Nothing)
        End Sub

        ''' <summary>
        ''' Numbers each accessory of the component that has no ID yet: after the component's own
        ''' ID (ID, separator, position) when the settings number accessories per component, else
        ''' with the drawing's next IDs. The IDs are shown beside the symbol when the settings say so.
        ''' </summary>
        Public Shared Sub AssignItemIDToCompAccessory(ByVal oEntityID As ObjectId, ByVal oComponent As HyDrawSystem.ComponentBase, ByVal bAssignLeader As Boolean, ByVal bCleanup As Boolean, ByVal bHasAccessory As Boolean)
            Dim acDoc As Document = ActiveDocument
            Dim oSymbolProperty As New SymbolProperty(acDoc)
            Dim oSetting As HyDrawCAD2024_Utility.Settings = HyDrawCAD2024_Utility.CUtility.ReadData(acDoc)
            Dim strCompID As String = oSymbolProperty.GetItemID(oEntityID)
            For i As Integer = 0 To oComponent.Accessories.Count - 1
                Dim oAccessory As HyDrawSystem.Accessory = oComponent.Accessories(i)
                If oAccessory.ItemID.Value.Trim() <> String.Empty Then Continue For
                If oSetting.DisplayAccessoryItemIDAsPerComponent Then
                    oAccessory.ItemID.Value = strCompID & Separator(oSetting) & CStr(i + 1)
                Else
                    oAccessory.ItemID.Value = GetNewItemID(oEntityID, False, "", "", oSetting, oSymbolProperty)
                    HyDrawCAD2024_Utility.CUtility.SaveLastItemIDUsed(oAccessory.ItemID.Value, acDoc)
                End If
                If bAssignLeader AndAlso oSetting.DisplayAccessoryItemID Then
                    oSymbolProperty.AddAccessoryItemIDText(oEntityID, i, oAccessory.ItemID.Value, oSetting.ItemIDTextSize, oAccessory.ShowItemID)
                End If
            Next
        End Sub

        ''' <summary>Numbers a new system accessory with the drawing's next ID.</summary>
        Public Shared Sub AssignItemIDToSystemAccessory(ByVal oAccessory As HyDrawSystem.Accessory, ByVal oAccessories As HyDrawSystem.Accessories)
            Dim acDoc As Document = ActiveDocument
            Dim strItemID As String = HyDrawCAD2024_Utility.CUtility.GetNewItemID(acDoc)
            oAccessory.ItemID.Value = strItemID
            HyDrawCAD2024_Utility.CUtility.SaveLastItemIDUsed(strItemID, acDoc)
        End Sub

        ''' <summary>Gives the component's ID the sub number 1 (ID, separator, 1) once it has accessories.</summary>
        Public Shared Sub AddSubItemIDToCompID(ByVal oEntity As Entity, ByVal oComponent As HyDrawSystem.ComponentBase, ByVal oSetting As HyDrawCAD2024_Utility.Settings, ByVal oSymbolProperty As SymbolProperty)
            Dim strItemID As String = oSymbolProperty.GetItemID(oEntity.ObjectId)
            Dim strSub As String = Separator(oSetting) & "1"
            If strItemID.Trim() = String.Empty OrElse strItemID.EndsWith(strSub) Then Return
            oSymbolProperty.UpadateItemID(oEntity.ObjectId, strItemID & strSub)
            oComponent.Symbol.ItemID.Value = strItemID & strSub
        End Sub

        ''' <summary>Takes the sub number 1 off the component's ID when its last accessory is gone.</summary>
        Public Shared Sub RemoveSubItemIdFromCompId(ByVal oEntity As Entity, ByVal oComponent As HyDrawSystem.ComponentBase, ByVal oSetting As HyDrawCAD2024_Utility.Settings, ByVal oSymbolProperty As SymbolProperty)
            Dim strItemID As String = oSymbolProperty.GetItemID(oEntity.ObjectId)
            Dim strSub As String = Separator(oSetting) & "1"
            If Not strItemID.EndsWith(strSub) OrElse strItemID.Length = strSub.Length Then Return
            strItemID = strItemID.Substring(0, strItemID.Length - strSub.Length)
            oSymbolProperty.UpadateItemID(oEntity.ObjectId, strItemID)
            oComponent.Symbol.ItemID.Value = strItemID
        End Sub

        ''' <summary>A connection line of that handle changed: the system reads it again.</summary>
        Public Shared Sub UpdateConnectorChange(ByVal strHandle As String)
            Dim oID As ObjectId = New ConnectionProperties(ActiveDocument).ConvertHandleToObjectID(strHandle)
            If Not oID.IsNull Then UpdateActiveHyDrawSystem(oID, Nothing, Nothing)
        End Sub
#End Region

    End Class

    ''' <summary>
    ''' The objects manager's start when the host loads the plug-in: a drawing's system is read from
    ''' it when the drawing becomes current, so the property manager finds it under its window.
    ''' </summary>
    Public Class HyDrawObjectsManagerApplication
        Implements Autodesk.AutoCAD.Runtime.IExtensionApplication

        Public Sub Initialize() Implements Autodesk.AutoCAD.Runtime.IExtensionApplication.Initialize
            AddHandler Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.DocumentBecameCurrent, AddressOf OnDocumentBecameCurrent
        End Sub

        Private Sub OnDocumentBecameCurrent(ByVal sender As Object, ByVal e As DocumentCollectionEventArgs)
            If HyDrawObjectsManager.ActiveHydrawSystem Is Nothing Then Return
        End Sub

        Public Sub Terminate() Implements Autodesk.AutoCAD.Runtime.IExtensionApplication.Terminate
            RemoveHandler Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.DocumentBecameCurrent, AddressOf OnDocumentBecameCurrent
        End Sub
    End Class

End Namespace

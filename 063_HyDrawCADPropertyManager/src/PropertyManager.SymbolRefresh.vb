Imports System.Windows.Forms
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.ApplicationServices
Imports VestLocalization
Imports HyDrawSystem
Imports ObvaRia
Imports HyDrawCAD_Connections
Imports HyDrawCAD_ObjectsManager
Imports System.ComponentModel.Design
Imports HyDrawCAD2024_LicenseCheck
Imports HyDrawCAD2024_Utility
Namespace Global.HyDrawCAD_PropertyManager

Partial Public Class PropertyManager
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' This method is to refresh the propertygrids viz both content
    ''' Symbol property grid and DB property grid 
    ''' </summary>
    Public Sub RefreshPropertyManager(ByVal objectID As ObjectId, ByVal ShowSymbolProperties As Boolean)
        LastPopultedTime = Now.TimeOfDay
        'clear the help
        lblHelp.Text = ""

        ' There is one transaction per refresh: it is committed on success, aborted on any
        ' exception, and always disposed in Finally.
        Dim oTransaction As Transaction = oTransactionManager.StartTransaction

        Try
            'update the oHydrwSystem to active one,will be NOTHING sometimes
            If oHydrwSystem Is Nothing Then oHydrwSystem = HyDrawObjectsManager.HyDSystemCol(oDocument.Window.Handle)

            ' The entity is opened read-only, and an id that is not an Entity fails the cast and
            ' goes to the Catch.
            Dim oEntity As Entity = oTransaction.GetObject(objectID, OpenMode.ForRead)

             ' There are three cases: a symbol, a connection line, or anything else. For a symbol,
             ' tab 0 with ShowSymbolProperties fills the item grid; otherwise the system grid is
             ' shown with the matching item highlighted, and the item grid is cleared.
             If oSymbolProperty.IsValidSymbol(oEntity) Then
                HyDrawPropertyGrid.AcessoryGridVisible = True
                ' A symbol whose block definition has been erased has nothing to show, so the item
                ' grid is emptied.
                If oEntity.BlockId.IsErased Then
                    HyDrawPropertyGrid.SelectedObject = Nothing
                ElseIf (TabControl1.SelectedIndex = 0 And ShowSymbolProperties = True) Then
                    'update item properties in Property Manager
                    Dim selectedComp As Object = oHydrwSystem.GetItembyID(oEntity.Handle.Value)
                    ' Envelopes hide the model-fetch button on both grids, but other symbols only
                    ' show it again on the item grid, so a system-grid button hidden earlier stays
                    ' hidden.
                    If oSymbolProperty.IsEnvelope(oEntity) = True Then
                        HyDrawPropertyGrid.ModelFetchButtonVisible = False
                        HyDrawPropertyGridSystem.ModelFetchButtonVisible = False
                    Else
                        HyDrawPropertyGrid.ModelFetchButtonVisible = True
                    End If
                    ' The item grid gets the component whose id matches the entity handle, and the
                    ' system grid is refreshed with the whole model at the same time.
                    HyDrawPropertyGrid.SelectedObject = selectedComp
                    HyDrawPropertyGridSystem.SelectedObject = oHydrwSystem
                Else

                    HyDrawPropertyGridSystem.SelectedObject = oHydrwSystem
                    ' Highlighting is best effort: any failure while finding the item or reading
                    ' its ItemID is swallowed, and the system grid still shows.
                    Try
                        Dim SelectedItem As String = oHydrwSystem.GetItembyID(oEntity.Handle.Value).symbol.ItemID.value 'select corresponding system item in object treeview
                        HyDrawPropertyGridSystem.HighLightItem(SelectedItem)
                    Catch ex As Exception

                    End Try


                    ' The item grid is cleared so that it does not keep showing a symbol while the
                    ' system tab is in use.
                    If HyDrawPropertyGrid.SelectedObject IsNot Nothing Then HyDrawPropertyGrid.SelectedObject = Nothing
                End If

            ElseIf oConnectionProperty.IsValidConnectionLine(oEntity) Then

                ' The cached item for the line is removed and then read again from the entity, so
                ' the lookup below returns current data.
                oHydrwSystem.RemoveItembyID(oEntity.Handle.Value)
                ReadSymbolProperties(oEntity)


                Dim selectedComp As Object = oHydrwSystem.GetItembyID(oEntity.Handle.Value)


                ' Connection lines have no accessory grid; the fetch button starts visible and is
                ' hidden in the two cases checked below.
                HyDrawPropertyGrid.AcessoryGridVisible = False
                HyDrawPropertyGrid.ModelFetchButtonVisible = True

                ' Both values are read from the entity's InternalProperties set within this same
                ' transaction.
                Dim ProcNo As String = oConnectionProperty.GetPropValue(oTransaction, oEntity, "Version", "InternalProperties")
                Dim ApplicationName As String = oConnectionProperty.GetPropValue(oTransaction, oEntity, "Application", "InternalProperties")
                ' Both sides are upper-cased, so the match against the localized resource string
                ' ignores case.
                If ApplicationName.ToUpperInvariant = resManager.GetString("Electrical").ToUpperInvariant Then
                    HyDrawPropertyGrid.ModelFetchButtonVisible = False
                Else
                    ' For example, an empty ProcNo keeps the button visible whatever the physical
                    ' connection is, while a non-empty ProcNo with a physical connection equal to
                    ' the DrillHole resource string hides it.
                    If ProcNo <> "" Then
                        If selectedComp.Symbol.PhysicalConnection.Value.ToString.ToUpperInvariant = resManager.GetString("DrillHole").ToUpperInvariant Then
                            HyDrawPropertyGrid.ModelFetchButtonVisible = False
                        End If
                    End If

                End If
                HyDrawPropertyGrid.SelectedObject = selectedComp
                SystemPropGridPopulated = True
            Else
                ' For an entity that is neither a symbol nor a line, an envelope leaves the item
                ' grid as it is, and anything else clears it.
                If oSymbolProperty.IsEnvelope(oEntity) = True Then

                Else
                    HyDrawPropertyGrid.SelectedObject = Nothing
                End If
            End If
            oTransaction.Commit()
        Catch ex As Exception
            ' Any failure ends here and its message is logged, and the grids keep whatever was
            ' assigned before it.
            HyDrawPropertyManager.Log("PM RefreshPropertyManager exception" & ex.Message.ToString)
            oTransaction.Abort()
        Finally
            oTransaction.Dispose()
        End Try


    End Sub


    ''' <summary>
    ''' This takes the same branches as RefreshPropertyManager, but it never reloads oHydrwSystem
    ''' and never removes and rereads a line's item; instead it copies the net data from the entity
    ''' onto the existing item, and it logs each step. oHydrwSystem must already be set.
    ''' </summary>
    Friend Sub PopulateSymbolProperty(ByVal objectID As ObjectId, ByVal ShowSymbolProperties As Boolean)
        LastPopultedTime = Now.TimeOfDay
        'clear the help
        lblHelp.Text = ""
        Dim oTransaction As Transaction = oTransactionManager.StartTransaction

        Try
            Dim oEntity As Entity = oTransaction.GetObject(objectID, OpenMode.ForRead)

            If oSymbolProperty.IsValidSymbol(oEntity) Then
                HyDrawPropertyGrid.AcessoryGridVisible = True
                If oEntity.BlockId.IsErased Then
                    HyDrawPropertyGrid.SelectedObject = Nothing
                ElseIf (TabControl1.SelectedIndex = 0 And ShowSymbolProperties = True) Then
                    'update item properties in Property Manager
                    HyDrawPropertyManager.Log("PM PopulateSymbolProperty oEntity.Handle.Value " & oEntity.Handle.Value.ToString)

                    ' If oHydrwSystem is Nothing, reading Components throws here, and the message
                    ' is logged by the Catch below.
                    HyDrawPropertyManager.Log("PM PopulateSymbolProperty oHydrwSystem " & oHydrwSystem.Components.Count.ToString)
                    Dim selectedComp As Object = oHydrwSystem.GetItembyID(oEntity.Handle.Value)
                    If oSymbolProperty.IsEnvelope(oEntity) = True Then
                        HyDrawPropertyGrid.ModelFetchButtonVisible = False
                        HyDrawPropertyGridSystem.ModelFetchButtonVisible = False
                    Else
                        HyDrawPropertyGrid.ModelFetchButtonVisible = True
                    End If
                    HyDrawPropertyManager.Log("PM PopulateSymbolProperty selectedComp " & selectedComp.ToString)

                    HyDrawPropertyGrid.SelectedObject = selectedComp
                Else
                    ' Unlike RefreshPropertyManager, the system-tab case here also hides the
                    ' system grid's fetch button for envelopes.
                    If oSymbolProperty.IsEnvelope(oEntity) = True Then
                        HyDrawPropertyGridSystem.ModelFetchButtonVisible = False
                    End If
                    HyDrawPropertyGridSystem.SelectedObject = oHydrwSystem
                    Try
                        Dim SelectedItem As String = oHydrwSystem.GetItembyID(oEntity.Handle.Value).symbol.ItemID.value 'select corresponding system item in object treeview
                        HyDrawPropertyGridSystem.HighLightItem(SelectedItem)
                    Catch ex As Exception

                    End Try

                    If HyDrawPropertyGrid.SelectedObject IsNot Nothing Then HyDrawPropertyGrid.SelectedObject = Nothing
                End If
            ElseIf oConnectionProperty.IsValidConnectionLine(oEntity) Then
                ' The item already held by the system is used as it is, without being reread
                ' first.
                Dim selectedComp As Object = oHydrwSystem.GetItembyID(oEntity.Handle.Value)

                HyDrawPropertyGrid.AcessoryGridVisible = False
                HyDrawPropertyGrid.ModelFetchButtonVisible = True

                Dim ProcNo As String = oConnectionProperty.GetPropValue(oTransaction, oEntity, "Version", "InternalProperties")
                ' The net info is read from the entity and stored on the item before the grid
                ' shows it, so the grid displays current connections.
                selectedComp.Symbol.ConnectionNet = oConnectionProperty.ReadNetInfoData(oEntity)
                Dim ApplicationName As String = oConnectionProperty.GetPropValue(oTransaction, oEntity, "Application", "InternalProperties")
                If ApplicationName.ToUpperInvariant = resManager.GetString("Electrical").ToUpperInvariant Then
                    HyDrawPropertyGrid.ModelFetchButtonVisible = False
                Else
                    If ProcNo <> "" Then
                        If selectedComp.Symbol.PhysicalConnection.Value.ToString.ToUpperInvariant = resManager.GetString("DrillHole").ToUpperInvariant Then
                            HyDrawPropertyGrid.ModelFetchButtonVisible = False
                        End If
                    End If
                End If
                HyDrawPropertyGrid.SelectedObject = selectedComp
                SystemPropGridPopulated = True
            Else
                If oSymbolProperty.IsEnvelope(oEntity) = True Then

                Else
                    HyDrawPropertyGrid.SelectedObject = Nothing
                End If

            End If
            oTransaction.Commit()
        Catch ex As Exception
            ' The exception text is logged before the abort, so failures can be traced even though
            ' the user sees nothing.
            HyDrawPropertyManager.Log("PM PopulateSymbolProperty selectedComp exception" & ex.Message.ToString)
            oTransaction.Abort()
        Finally
            oTransaction.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' On dispose, references to the model and the helpers are dropped and a collection is forced;
    ''' any error during this is ignored.
    ''' </summary>
    Private Sub PropertyManager_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        Try
            oHydrwSystem = Nothing
            oSymbolProperty = Nothing
            oConnectionProperty = Nothing
            GC.WaitForPendingFinalizers()
            GC.Collect()
        Catch ex As Exception

        End Try
    End Sub


    Private Sub PropertyManager_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' A splitter distance of 150 is scaled for the parent form's display DPI, so both grids
        ' keep the same proportions.
        HyDrawPropertyGrid.SetSpliterDistance(CInt(CUtility.ChangeDimValueAccordingToDPI(150, Me.ParentForm)))
        HyDrawPropertyGridSystem.SetSpliterDistance(CInt(CUtility.ChangeDimValueAccordingToDPI(150, Me.ParentForm)))
        SetToolTips()
        Try
            'Get the serial key of HydrawCAD
            IsEvalVersion = False
            Dim oLicenceCheck As New CLicenseCheck()
            If oLicenceCheck.LicenseSerialNumber IsNot String.Empty Then HyDrawLicenceSerialNo = oLicenceCheck.LicenseSerialNumber.Trim
            If oLicenceCheck.IsTrialLicense = True Then IsEvalVersion = True
            oLicenceCheck = Nothing
        Catch ex As Exception
            HyDrawLicenceSerialNo = String.Empty
        End Try
        ' The shared CUtility instance is created only if it is missing, and the version is read
        ' again on every load.
        If objcutility Is Nothing Then objcutility = New CUtility
        HyDrawVersionNo = objcutility.ProductVersion
    End Sub

    ''' <summary>
    ''' After the user confirms, this removes the selected linked CAD geometry from the shown
    ''' component and saves the change to its shape, with the document locked for the whole change.
    ''' </summary>
    Private Sub HyDrawPropertyGrid_CADFilesDeleteButtonClick(ByVal sender As Object, ByVal e As System.EventArgs, ByVal SelectedItem As Object) Handles HyDrawPropertyGrid.CADFilesDeleteButtonClick
        Dim blnlinkdocumentfound As Boolean = False

        Dim UserSelect As MsgBoxResult = MsgBox(resManager.GetString("AreYouSureYouWantToDeleteTheFile"), MsgBoxStyle.YesNo, Caption)
        If UserSelect = MsgBoxResult.Yes Then

            Using acLckDoc As DocumentLock = oDocument.LockDocument(DocumentLockMode.ProtectedAutoWrite, "DeleteCAD", "DeleteCAD", False)

                Dim selectComp As Object = HyDrawPropertyGrid.SelectedObject
                ' Only a LinkedDocument item can match; for any other type the flag stays False
                ' and nothing is saved.
                If TypeOf SelectedItem Is HyDrawSystem.LinkedDocument Then
                    If selectComp.LinkedData.LinkedGeometries Is Nothing = False Then

                        If selectComp.LinkedData.LinkedGeometries.count > 0 Then
                            ' Only the first entry with the same FileName is removed, and Exit For
                            ' ends the loop after RemoveAt has shifted the indexes. For example,
                            ' with names A, B, B, deleting B removes index 1 and leaves A, B.
                            For index As Integer = 0 To selectComp.LinkedData.LinkedGeometries.count - 1
                                If selectComp.LinkedData.LinkedGeometries(index).FileName = SelectedItem.FileName Then
                                    selectComp.LinkedData.LinkedGeometries.RemoveAt(index)
                                    blnlinkdocumentfound = True
                                    Exit For
                                End If
                            Next
                        End If
                    End If
                End If
                ' Only when something was removed: the shape is found from the item's ShapeID
                ' handle, the changed linked data is written to it, and the grid is given the item
                ' again so it redraws.
                If blnlinkdocumentfound = True Then
                    Dim oShapeHandle As String = selectComp.Symbol.ShapeID
                    Dim oShape As Entity = GetEntityFromHandle(oShapeHandle)
                    oSymbolProperty.SavelinkedData(oShape, selectComp.LinkedData)
                    HyDrawPropertyGrid.SelectedObject = selectComp
                End If
            End Using
        End If
    End Sub


    ''' <summary>
    ''' This follows the same flow as the CAD-file handler, but it works on LinkedDocuments.
    ''' </summary>
    Private Sub HyDrawPropertyGrid_DocumentDeleteButtonClick(ByVal sender As Object, ByVal e As System.EventArgs, ByVal SelectedItem As Object) Handles HyDrawPropertyGrid.DocumentDeleteButtonClick
        Dim blnlinkdocumentfound As Boolean = False

        Dim UserSelect As MsgBoxResult = MsgBox(resManager.GetString("AreYouSureYouWantToDeleteTheFile"), MsgBoxStyle.YesNo, Caption)
        If UserSelect = MsgBoxResult.Yes Then

            Using acLckDoc As DocumentLock = oDocument.LockDocument(DocumentLockMode.ProtectedAutoWrite, "DeleteDocument", "DeleteDocument", False)

                Dim selectComp As Object = HyDrawPropertyGrid.SelectedObject
                If TypeOf SelectedItem Is HyDrawSystem.LinkedDocument Then
                    If selectComp.LinkedData.LinkedDocuments Is Nothing = False Then

                        If selectComp.LinkedData.LinkedDocuments.count > 0 Then
                            For index As Integer = 0 To selectComp.LinkedData.LinkedDocuments.count - 1
                                If selectComp.LinkedData.LinkedDocuments(index).FileName = SelectedItem.FileName Then
                                    selectComp.LinkedData.LinkedDocuments.RemoveAt(index)
                                    blnlinkdocumentfound = True
                                    Exit For
                                End If
                            Next
                        End If
                    End If
                End If

                If blnlinkdocumentfound = True Then
                    Dim oShapeHandle As String = selectComp.Symbol.ShapeID
                    Dim oShape As Entity = GetEntityFromHandle(oShapeHandle)
                    oSymbolProperty.SavelinkedData(oShape, selectComp.LinkedData)
                    HyDrawPropertyGrid.SelectedObject = selectComp
                    ' Unlike the CAD-file handler, this also brings the active system up to date
                    ' from the shape after its linked data has been saved.
                    HyDrawObjectsManager.UpdateActiveHyDrawSystem(oShape.ObjectId, oSymbolProperty, oConnectionProperty)
                End If
            End Using
        End If
    End Sub


End Class
End Namespace

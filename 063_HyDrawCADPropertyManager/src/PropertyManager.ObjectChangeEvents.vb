Imports Microsoft.WindowsAPICodePack.Dialogs
Imports VestLocalization
Imports HyDrawSystem
Imports ObvaRia
Imports TalvaBex
Imports HyDrawCAD_CommonFunction.CommonFunctions
Imports System.Data.SqlClient
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.EditorInput
Imports HyDrawCAD_Connections
Imports HyDrawCAD_ObjectsManager
Imports HyDrawCAD2024_Utility
Namespace Global.HyDrawCAD_PropertyManager


Partial Public Class PropertyManager
    Inherits System.Windows.Forms.UserControl

    'Identify the system property grid is populated or not

#Region "HyDraw Event"


    ''' <summary>
    ''' Applies an edited model value to the drawing entity and then refreshes what the drawing
    ''' shows for it: connector labels, envelope labels, or symbol display text. The tag is
    ''' refreshed last.
    ''' </summary>
    Private Sub oHydrwSystem_ObjectModelDataValeChanged(ByVal sender As Object, ByVal e As HyDrawSystem.ObjectPropertyChangedEventArgs) Handles oHydrwSystem.ObjectModelDataValeChanged

        If oacc IsNot Nothing Then
            If oacc.Tag Is Nothing Then Exit Sub
        End If

        ' Purge commands change many values in one pass; those changes are skipped here, so no
        ' display text or tags are rebuilt for them.
        If oDocument.CommandInProgress.ToUpper.Equals("PURGEPROPS") Then Exit Sub

        'If run purge price command don't do anything
        If oDocument.CommandInProgress.ToUpper.Equals("PURGEPRICE") Then Exit Sub

        ' ProtectedAutoWrite lets this handler write from the panel while no command holds the
        ' drawing. End Using releases the lock even when the Try below fails.
        Using Ld1 As DocumentLock = oDocument.LockDocument(DocumentLockMode.ProtectedAutoWrite, "EditProperty", "EditProperty", False)

            ' The settings are read from the document only the first time and then reused. The
            ' physical-connection handler passes this same object on but never loads it itself.
            If objsettingsutilty Is Nothing Then
                objsettingsutilty = CUtility.ReadData(oDocument)
            End If

            ' The display text size comes from settings. The fallback size of 5 is divided by 25.4
            ' when DrawingUnit is 1, giving about 0.197.
            Dim dtextsizeactual As Double = objsettingsutilty.DisplayTextSize
            Dim dtextsizeprev As Double = 5
            If objsettingsutilty.DrawingUnit = Settings.EnumUnitType.kImperial Then dtextsizeprev = dtextsizeprev / 25.4

            'show display property display text empty
            Dim DisplayTextString As String = String.Empty

            ' ShapeID is the entity handle as a string and is the only link from the changed model
            ' object back to the drawing.
            Dim shapeid As String = e.ObjectChanged.Symbol.ShapeID
            Dim tempemntparent As Autodesk.AutoCAD.DatabaseServices.Entity = Nothing

            Dim Label1 As String = e.ObjectChanged.Symbol.Label

            ' If any step below throws, the rest is skipped, including the screen update and the
            ' tag refresh, and the error message is shown.
            Try

                Dim entity As Autodesk.AutoCAD.DatabaseServices.Entity = GetEntityFromHandle(shapeid)
                ' The value is written to the entity before any display refresh, so the refreshed
                ' text shows the new value.
                oSymbolProperty.UpadateModelPropertyValue(entity, e.PropertyChanged)

                'if reference Editing Mode and entity is hydraw symbol in blockreference definition get parent hydraw symbol entity
                If oSymbolProperty.IsRefEditMode(oDocument) = True Then
                    ' In reference-edit mode, display updates go to the parent symbol found
                    ' through the child's origin rather than to the entity inside the block
                    ' definition.
                    tempemntparent = oSymbolProperty.ReadChildDataUsingParentOrigin(entity, oDocument)
                End If

                If oSymbolProperty.IsHyDrawConnector(entity) Then

                    'Update connector display properties if there was any
                    If tempemntparent IsNot Nothing Then
                        oConnectionProperty.UpdateDisplayPropertyValue(e.ObjectChanged, tempemntparent.ObjectId, e.PropertyChanged)
                    Else
                        oConnectionProperty.UpdateDisplayPropertyValue(e.ObjectChanged, entity.ObjectId, e.PropertyChanged)
                    End If

                ElseIf oSymbolProperty.IsEnvelope(entity) Then

                    If tempemntparent IsNot Nothing Then
                        oSymbolProperty.UpdateEnvelopeDisplayPropertyValue(e.ObjectChanged, tempemntparent.ObjectId, e.PropertyChanged)
                    Else
                        oSymbolProperty.UpdateEnvelopeDisplayPropertyValue(e.ObjectChanged, entity.ObjectId, e.PropertyChanged)
                    End If

                Else
                    'If display text exists on drawing then update text
                    If oSymbolProperty.DisplayTextExist(entity.Id, e.PropertyChanged.InternalName) Then

                        If tempemntparent IsNot Nothing Then
                            oSymbolProperty.UpdateAllDisplayPropertyValue(e.ObjectChanged, tempemntparent.ObjectId)
                        Else
                            oSymbolProperty.UpdateAllDisplayPropertyValue(e.ObjectChanged, entity.ObjectId)
                        End If
                    Else

                        Dim strComponenttype As String = oSymbolProperty.GetComponentType(entity)
                        Dim intAppType As Integer = oSymbolProperty.GetApplicationTypeID(entity)

                        Dim Visibility As Boolean = False
                        ' Visibility comes from the grid's current selection. Anything that is not
                        ' a Component is cast to Port, so any other type throws here and no text
                        ' is added.
                        If TypeOf HyDrawPropertyGrid.SelectedObject Is Component Then
                            Dim ocmp As Component = HyDrawPropertyGrid.SelectedObject
                            Visibility = ocmp.Symbol.DisplayProperties.PropertyVisible(e.PropertyChanged.InternalName)
                        Else
                            Dim oport As Port = HyDrawPropertyGrid.SelectedObject
                            Visibility = oport.Symbol.DisplayProperties.PropertyVisible(e.PropertyChanged.InternalName)
                        End If
                        ' The new text is attached to the entity itself even in reference-edit
                        ' mode. It starts with an empty string and is filled in by the refresh on
                        ' the next line.
                        oSymbolProperty.AddDisplayProperties(entity.Id, e.PropertyChanged.InternalName, intAppType, strComponenttype, dtextsizeactual, dtextsizeprev, Visibility, DisplayTextString, False, False, False, Nothing)

                        oSymbolProperty.UpdateAllDisplayPropertyValue(e.ObjectChanged, entity.ObjectId)
                    End If
                End If

                ' Redraws at once so the changed text shows while the panel still has focus.
                oDocument.Editor.UpdateScreen()

                'Update Tag
                HyDrawCAD_ObjectsManager.HyDrawObjectsManager.UpdateActiveHyDrawSystem(entity.ObjectId, oSymbolProperty, oConnectionProperty)

            Catch ex As Exception
                MsgBox(ex.Message, vbExclamation, Caption)
            End Try

        End Using
    End Sub

    ''' <summary>
    ''' A changed accessory item ID is saved under the accessory's NameID with the drawing locked.
    ''' </summary>
    Private Sub oHydrwSystem_SystemAccesryItemIDChanged(ByVal sender As Object, ByVal e As HyDrawSystem.AccesryPropertyChangedEventArgs) Handles oHydrwSystem.SystemAccesryItemIDChanged

        Using Ld1 As DocumentLock = oDocument.LockDocument(DocumentLockMode.ProtectedAutoWrite, "EditProperty", "EditProperty", False)

            oSymbolProperty.SaveSystemAccessory(e.AccessryChanged.NameID, e.PropertyChanged)

        End Using

    End Sub

    ''' <summary>
    ''' A change to accessory model data is saved the same way as an item ID change, keyed by
    ''' NameID.
    ''' </summary>
    Private Sub oHydrwSystem_SystemAccesryModelDataChanged(ByVal sender As Object, ByVal e As HyDrawSystem.AccesryPropertyChangedEventArgs) Handles oHydrwSystem.SystemAccesryModelDataChanged

        Using Ld1 As DocumentLock = oDocument.LockDocument(DocumentLockMode.ProtectedAutoWrite, "EditProperty", "EditProperty", False)

            oSymbolProperty.SaveSystemAccessory(e.AccessryChanged.NameID, e.PropertyChanged)

        End Using
    End Sub
    Private Sub oHydrwSystem_ObjectPhysicalConnectionChanged(ByVal sender As Object, ByVal e As HyDrawSystem.ObjectPropertyChangedEventArgs) Handles oHydrwSystem.ObjectPhysicalConnectionChanged
        ' SymbolType.Value is passed on below, so nothing happens until a symbol type has been
        ' set.
        If Not e.ObjectChanged.Symbol.SymbolType Is Nothing Then

            Using Ld1 As DocumentLock = oDocument.LockDocument(DocumentLockMode.ProtectedAutoWrite, "EditProperty", "EditProperty", False)

                'Update Symbol on Drawing
                Dim symboid As Autodesk.AutoCAD.DatabaseServices.ObjectId = GetObjectIDFromHandle(e.ObjectChanged.Symbol.ShapeID)
                Using oTrans As Autodesk.AutoCAD.DatabaseServices.OpenCloseTransaction = oTransactionManager.StartOpenCloseTransaction
                    Try
                        Dim oEnt As Autodesk.AutoCAD.DatabaseServices.Entity = oTrans.GetObject(symboid, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead)
                        ' The entity's "Application" value from its InternalProperties is passed
                        ' on so the physical-connection change fits the entity's application type.
                        Dim strAppType As String = oConnectionProperty.GetPropValue(oTrans, oEnt, "Application", "InternalProperties")

                        oConnectionProperty.ChangePhysicalConnectionProperties(oTrans, oEnt, objsettingsutilty, e.ObjectChanged.Symbol.SymbolType.Value, e.ObjectChanged.Symbol.PhysicalConnection.Value, strAppType)

                        'Update Tag
                        HyDrawCAD_ObjectsManager.HyDrawObjectsManager.UpdateActiveHyDrawSystem(oEnt.ObjectId, oSymbolProperty, oConnectionProperty)

                        'Update variable connector type in parts list
                        HyDrawCAD_ObjectsManager.HyDrawObjectsManager.UpdateConnectorChange(oEnt.Handle.Value.ToString)

                        ' The item is fetched again by handle so the grid shows the object as it
                        ' is after the change, not the edited copy.
                        Dim oitem As Object = oHydrwSystem.GetItembyID(oEnt.Handle.Value)

                        ' Drill holes and wires cannot fetch a physical connection model, so the
                        ' fetch button is hidden for them and shown for every other value.
                        If e.ObjectChanged.Symbol.PhysicalConnection.Value = resManager.GetString("DrillHole") Or e.ObjectChanged.Symbol.PhysicalConnection.Value = resManager.GetString("Wire") Then
                            'don't allow physical connection
                            HyDrawPropertyGrid.ModelFetchButtonVisible = False
                        Else
                            HyDrawPropertyGrid.ModelFetchButtonVisible = True
                        End If

                        HyDrawPropertyGrid.SelectedObject = oitem

                        ' The commit comes after the grid has been rebound. If any earlier step
                        ' throws, the transaction is aborted and the remaining steps are skipped.
                        oTrans.Commit()
                    Catch ex As Exception
                        oTrans.Abort()
                        MsgBox(ex.Message, vbExclamation, Caption)
                    End Try

                End Using

            End Using

        End If
    End Sub

    ''' <summary>
    ''' Applies a changed symbol type to the connector on the drawing, refreshes its tag, and
    ''' rebinds the grid to the updated item.
    ''' </summary>
    Private Sub oHydrwSystem_ObjectSymbolTypeChanged(ByVal sender As Object, ByVal e As HyDrawSystem.ObjectPropertyChangedEventArgs) Handles oHydrwSystem.ObjectSymbolTypeChanged
        'Update Symbol on Drawing

        Using Ld1 As DocumentLock = oDocument.LockDocument(DocumentLockMode.ProtectedAutoWrite, "EditProperty", "EditProperty", False)

            Using oTrans As Autodesk.AutoCAD.DatabaseServices.OpenCloseTransaction = oTransactionManager.StartOpenCloseTransaction
                Dim symboid As Autodesk.AutoCAD.DatabaseServices.ObjectId = GetObjectIDFromHandle(e.ObjectChanged.Symbol.ShapeID)
                Try
                    ' The entity is opened only to get its ObjectId and handle.
                    ' ChangeConnectionType works from the id, not from this transaction.
                    Dim oEnt As Autodesk.AutoCAD.DatabaseServices.Entity = oTrans.GetObject(symboid, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead)

                    oConnectionProperty.ChangeConnectionType(symboid, e.PropertyChanged)

                    'Update Tag
                    HyDrawCAD_ObjectsManager.HyDrawObjectsManager.UpdateActiveHyDrawSystem(oEnt.ObjectId, oSymbolProperty, oConnectionProperty)

                    Dim oitem As Object = oHydrwSystem.GetItembyID(oEnt.Handle.Value)

                    HyDrawPropertyGrid.SelectedObject = oitem

                    oTrans.Commit()
                Catch ex As Exception
                    oTrans.Abort()
                End Try

            End Using
        End Using
    End Sub

#End Region


    ''' <summary>
    ''' Writes strng into a symbol's item number. For a block reference it goes into the first
    ''' attribute whose tag is ITEM#, matched without regard to case. For an envelope polyline it
    ''' goes through ChangeEnvelopeItemID. Other entities are left unchanged, but the transaction
    ''' still commits.
    ''' </summary>
    Private Sub ChangeItemIdDispType(ByVal symbolObjID As Autodesk.AutoCAD.DatabaseServices.ObjectId, ByVal strng As String)
        Dim Ld1 As DocumentLock = oDocument.LockDocument(DocumentLockMode.ProtectedAutoWrite, "EditProperty", "EditProperty", False)
        Dim objTran As Autodesk.AutoCAD.DatabaseServices.Transaction = oDocument.Database.TransactionManager.StartTransaction()
        Dim objentty As Autodesk.AutoCAD.DatabaseServices.Entity

        Try

            objentty = objTran.GetObject(symbolObjID, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead)

            If TypeOf (objentty) Is Autodesk.AutoCAD.DatabaseServices.BlockReference Then
                Dim objBlkref As Autodesk.AutoCAD.DatabaseServices.BlockReference = objTran.GetObject(symbolObjID, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead)
                Dim attcoll As Autodesk.AutoCAD.DatabaseServices.AttributeCollection = objBlkref.AttributeCollection

                ' A block with no attributes gets no item number and is not treated as an error.
                If attcoll.Count > 0 Then
                    For Each attid As Autodesk.AutoCAD.DatabaseServices.ObjectId In attcoll
                        ' Each attribute is opened for write before its tag is checked. The loop
                        ' stops at the first ITEM# match, so any later duplicate keeps its old
                        ' text.
                        Dim attref As Autodesk.AutoCAD.DatabaseServices.AttributeReference = objTran.GetObject(attid, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForWrite)
                        If attref.Tag.ToUpperInvariant = "ITEM#" Then
                            attref.TextString = strng
                            attref.Dispose()
                            Exit For
                        End If
                    Next

                End If

            ElseIf TypeOf (objentty) Is Autodesk.AutoCAD.DatabaseServices.Polyline Then

                ' Only polylines recognised as envelopes carry an item ID; plain polylines are
                ' skipped.
                If oSymbolProperty.IsEnvelope(objentty) Then

                    oSymbolProperty.ChangeEnvelopeItemID(symbolObjID, strng)

                End If
            End If

            objTran.Commit()
        Catch ex As System.Exception
            ' On failure the transaction is aborted, so no partly written attribute is kept.
            objTran.Abort()
        Finally
            Ld1.Dispose()
            objTran.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' Passes the balloon type text straight to CUtility, which maps it to the enum.
    ''' </summary>
    Private Function GetBalloonTypeIndex(ByVal BalloonTypeString As String) As Settings.EnumBalloonType
        Return CUtility.GetBalloonTypeIndex(BalloonTypeString)

    End Function

    ''' <summary>
    ''' After the system grid is populated, clicking an item clears the drawing selection, zooms to
    ''' the item's entity, selects only that entity, and empties the component grid. The item is
    ''' reached late-bound through Value.Symbol, so an item without a Symbol throws and the click is
    ''' ignored.
    ''' </summary>
    Private Sub HyDrawPropertyGridSystem_PropGridMouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.GridItem) Handles HyDrawPropertyGridSystem.PropGridMouseClick
        If SystemPropGridPopulated = True Then
            Try
                'Clear current selection
                Dim emptylist As Autodesk.AutoCAD.DatabaseServices.ObjectId() = Nothing
                ' Passing Nothing empties the implied selection, so the old selection is gone even
                ' when the entity below is not found.
                oDocument.Editor.SetImpliedSelection(emptylist)

                Dim strshapeid As String = e.Value.Symbol.ShapeID
                Dim entity As Autodesk.AutoCAD.DatabaseServices.Entity = GetEntityFromHandle(strshapeid)
                If Not (entity Is Nothing) Then
                    Dim entitylist(0) As Autodesk.AutoCAD.DatabaseServices.ObjectId
                    entitylist(0) = entity.ObjectId

                    ' The zoom runs before the new selection is set, so the selected entity is
                    ' already in view when it is highlighted.
                    ZoomObjects(entity.ObjectId)

                    'Reset Selected Object
                    oDocument.Editor.SetImpliedSelection(entitylist)

                    ' The component grid is emptied so it does not keep showing an object that is
                    ' no longer selected.
                    HyDrawPropertyGrid.SelectedObject = Nothing
                    oDocument.Editor.UpdateScreen()

                End If
            Catch ex As Exception

            End Try
        End If
    End Sub

    ''' <summary>
    ''' Removes highlighting from every model-space entity of the active document, which is not
    ''' necessarily the field oDocument. Each entity is opened for write, and any failure aborts the
    ''' whole pass.
    ''' </summary>
    Private Sub UnhighlightAllComponents()

        Dim DwgEntityName As Autodesk.AutoCAD.DatabaseServices.ObjectId

        Dim oDocument As Autodesk.AutoCAD.ApplicationServices.Document
        oDocument = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim Ld1 As DocumentLock = oDocument.LockDocument
        Dim trans As Autodesk.AutoCAD.DatabaseServices.Transaction = oDocument.Database.TransactionManager.StartTransaction
        Try

            Dim oBlockTbl As Autodesk.AutoCAD.DatabaseServices.BlockTable
            Dim oBlockTblRec As Autodesk.AutoCAD.DatabaseServices.BlockTableRecord

            oBlockTbl = trans.GetObject(oDocument.Database.BlockTableId, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead)
            oBlockTblRec = trans.GetObject(oBlockTbl.Item(Autodesk.AutoCAD.DatabaseServices.BlockTableRecord.ModelSpace), Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead)

            ' Only model space is visited; entities in layouts keep their highlighting.
            For Each DwgEntityName In oBlockTblRec
                Dim oEnt As Autodesk.AutoCAD.DatabaseServices.Entity = trans.GetObject(DwgEntityName, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForWrite, False, True)
                oEnt.Unhighlight()
            Next

            trans.Commit()
        Catch ex As System.Exception
            trans.Abort()
        Finally
            trans.Dispose()
            Ld1.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' Sets the current view so the entity's extents fill it with a margin of 5 drawing units.
    ''' </summary>
    Private Sub ZoomObjects(ByVal objid As Autodesk.AutoCAD.DatabaseServices.ObjectId)

        Dim oDocument As Autodesk.AutoCAD.ApplicationServices.Document
        oDocument = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument

        Dim trans As Autodesk.AutoCAD.DatabaseServices.Transaction = oDocument.Database.TransactionManager.StartTransaction
        Try
            Dim oent As Autodesk.AutoCAD.DatabaseServices.Entity
            oent = trans.GetObject(objid, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead)

            Dim oed As Autodesk.AutoCAD.EditorInput.Editor = oDocument.Editor
            Using oview As Autodesk.AutoCAD.DatabaseServices.ViewTableRecord = oed.GetCurrentView
                ' These steps build the view-to-world matrix from the view direction, the target
                ' and the negative twist. Its inverse takes world extents into view coordinates,
                ' where width, height and centre are measured.
                Dim mtx As Autodesk.AutoCAD.Geometry.Matrix3d = Autodesk.AutoCAD.Geometry.Matrix3d.PlaneToWorld(oview.ViewDirection)
                mtx = Autodesk.AutoCAD.Geometry.Matrix3d.Displacement(oview.Target - Autodesk.AutoCAD.Geometry.Point3d.Origin) * mtx
                mtx = Autodesk.AutoCAD.Geometry.Matrix3d.Rotation(-oview.ViewTwist, oview.ViewDirection, oview.Target) * mtx
                mtx = mtx.Inverse

                Dim extent As Autodesk.AutoCAD.DatabaseServices.Extents3d = oent.GeometricExtents
                extent.TransformBy(mtx)

                ' For example, view extents X 10 to 30 and Y 0 to 8 give width 25, height 13 and
                ' centre (20, 4). The margin is fixed and does not scale with the entity's size.
                oview.Width = extent.MaxPoint.X - extent.MinPoint.X + 5
                oview.Height = extent.MaxPoint.Y - extent.MinPoint.Y + 5
                oview.CenterPoint = New Autodesk.AutoCAD.Geometry.Point2d((extent.MaxPoint.X + extent.MinPoint.X) / 2, (extent.MaxPoint.Y + extent.MinPoint.Y) / 2)
                oed.SetCurrentView(oview)
            End Using
            ' Only the view was changed, so the commit just closes the read-only transaction. An
            ' entity without geometric extents throws and leaves the view as it was.
            trans.Commit()
        Catch
            trans.Abort()
        Finally
            trans.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' Deletes the accessory chosen in the system grid once the user confirms. It then saves the
    ''' remaining accessory list, rebinds the grid to the system, and removes the accessory's row
    ''' from the parts list.
    ''' </summary>
    Private Sub HyDrawPropertyGridSystem_SystemAccessoryDeleteButtonClick(ByVal sender As Object, ByVal e As System.EventArgs, ByVal SelectedItem As Object) Handles HyDrawPropertyGridSystem.SystemAccessoryDeleteButtonClick

        ' Answering No, or picking anything that is not an Accessory, changes nothing.
        If vbYes = MsgBox(resManager.GetString("AreYouSureYouWantToDeleteTheAccessory"), vbYesNo, Caption) Then
            If TypeOf SelectedItem Is Accessory Then
                oHydrwSystem.Accessories.RemoveItem(SelectedItem)
                'Update Tags
                oSymbolProperty.SaveSystemAccessory(oHydrwSystem.Accessories)
                HyDrawPropertyGridSystem.SelectedObject = oHydrwSystem

                'update part list
                Dim oitem As Accessory = TryCast(SelectedItem, Accessory)
                ' The NameID is read from the removed object itself, which still holds it after
                ' leaving the collection. The parts-list row is found by that NameID alone.
                HyDrawCAD_ObjectsManager.HyDrawObjectsManager.UpdatePartListTableForErased(Nothing, oitem.NameID)
            End If
        End If
    End Sub


End Class
End Namespace

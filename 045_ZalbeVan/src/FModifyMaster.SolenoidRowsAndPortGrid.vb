Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Runtime
Imports HyDrawCAD.CommonFunction.CommonFunctions
Imports HyDrawCAD.DataInterface
Imports HyDrawCAD.LicenseCheck.LicenseCheck
Imports HyDrawCAD.Utility.LayersTreeView
Imports HyDrawCAD.Utility.Utility
Imports VestLocalization

Partial Class FModifyMaster
    Inherits System.Windows.Forms.Form

    Private Sub DeleteSolenoidNameAndFunction(SolNameU As String, FuncNameU As String)
        ' Erases every model-space text whose extended data is registered under either application
        ' name given, so both the solenoid's name label and its function label are removed in one
        ' transaction; on an AutoCAD exception nothing is erased.
        Dim tr As Transaction = acDoc.Database.TransactionManager.StartTransaction()
        ' The document is locked for writing because the dialog changes the drawing database from
        ' a form event, and the lock is released in the Finally block.
        Dim myDocLock As DocumentLock = acDoc.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
        Try
            Dim btRef As BlockTable = tr.GetObject(acDoc.Database.BlockTableId, OpenMode.ForRead)
            Dim bttrModel As BlockTableRecord = tr.GetObject(btRef(BlockTableRecord.ModelSpace), OpenMode.ForWrite)

            ' Looping inside the ModelSpace
            Dim objectId As ObjectId
            For Each objectId In bttrModel
                ' Each entity is opened only for reading; it is upgraded to write access only when
                ' it matches and has to be erased.
                Dim obj As DBObject = tr.GetObject(objectId, OpenMode.ForRead)

                If TypeOf (obj) Is DBText Then
                    Dim dbText As DBText = obj
                    ' Extended data under the SolNameU application name marks this text as the
                    ' solenoid's name label; a text without it is left untouched.
                    If dbText.GetXDataForApplication(SolNameU) IsNot Nothing Then
                        dbText.UpgradeOpen()
                        dbText.Erase()
                    End If

                    If dbText.GetXDataForApplication(FuncNameU) IsNot Nothing Then
                        dbText.UpgradeOpen()
                        dbText.Erase()
                    End If
                End If
            Next objectId
            tr.Commit()
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            ' Aborting rolls back any erasures already made in this loop, so the drawing is never
            ' left with only some labels removed.
            tr.Abort()
            Throw
        Finally
            ' These steps run on success and failure alike: the screen is refreshed, then the lock
            ' and the transaction are disposed.
            acDoc.Editor.UpdateScreen()
            myDocLock.Dispose()
            tr.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Appends a solenoid row with a generated letter name and a numbered ID, passes both on to the
    ''' ID and function helpers, then selects the new row.
    ''' </summary>
    Private Sub BtnAddSol_Click(sender As Object, e As EventArgs) Handles BtnAddSol.Click
        Dim numRowAdded As Integer = DataGridViewSolenoid.Rows.Add()
        ' The letter comes from the zero-based row index: row 0 gives Chr(97), "a", so "Solenoid
        ' a" with ID "S1"; row 1 gives "b" and "S2".
        Dim strAZ As String = Chr(numRowAdded + 1 + 96)
        DataGridViewSolenoid.Rows(numRowAdded).Cells.Item(0).Value = "Solenoid " & strAZ
        DataGridViewSolenoid.Rows(numRowAdded).Cells.Item(1).Value = "S" & numRowAdded + 1
        ' The ID cell's Tag keeps the generated ID beside its editable Value, and the row's Tag
        ' keeps the index it was created at.
        DataGridViewSolenoid.Rows(numRowAdded).Cells.Item(1).Tag = DataGridViewSolenoid.Rows(numRowAdded).Cells.Item(1).Value
        DataGridViewSolenoid.Rows(numRowAdded).Tag = numRowAdded

        ' Both helpers receive the one-based solenoid number, and the same letter is passed twice.
        Call AddOrUpdateSolenoidID(numRowAdded + 1, DataGridViewSolenoid.Rows(numRowAdded).Cells.Item(1).Value, True, Nothing, strAZ, strAZ)
        Call AddOrUpdateSolenoidFunction(numRowAdded + 1, Nothing)

        DataGridViewSolenoid.ClearSelection()
        DataGridViewSolenoid.Rows(numRowAdded).Selected = True

        butAddUpdateSolInfo.Enabled = True
        butDeleteSol.Enabled = True
    End Sub

    Private Sub DataGridViewPorts_EditingControlShowing(sender As Object, e As DataGridViewEditingControlShowingEventArgs) Handles DataGridViewPorts.EditingControlShowing
        Dim comboBox As ComboBox
        ' Only columns 3 to 5 are watched for selection changes.
        If DataGridViewPorts.CurrentCell.ColumnIndex = 3 Or DataGridViewPorts.CurrentCell.ColumnIndex = 4 Or DataGridViewPorts.CurrentCell.ColumnIndex = 5 Then
            comboBox = CType(e.Control, ComboBox)
            If comboBox IsNot Nothing Then
                ' Removing the handler before adding it keeps it attached once, because the grid
                ' reuses the same editing control across edits.
                RemoveHandler comboBox.SelectedIndexChanged, AddressOf ComboBox_SelectedIndexChanged
                AddHandler comboBox.SelectedIndexChanged, AddressOf ComboBox_SelectedIndexChanged
            End If
        End If
    End Sub


    Private Sub ComboBox_SelectedIndexChanged(sender As System.Object, e As System.EventArgs)
        Dim comboBox = TryCast(sender, ComboBox)

        ' Nothing happens when the combo box has no selection.
        If comboBox.SelectedItem IsNot Nothing Then
            SavePortName()
            ' The selection is compared with the localized "Electrical" text from resManager, so
            ' this check follows the current language; choosing it makes columns 4 and 5 of the
            ' current row read-only, and any other choice makes them editable again.
            If comboBox.SelectedItem = resManager.GetString("Electrical") Then
                DataGridViewPorts.CurrentRow.Cells(5).ReadOnly = True
                DataGridViewPorts.CurrentRow.Cells(4).ReadOnly = True
            Else
                DataGridViewPorts.CurrentRow.Cells(5).ReadOnly = False
                DataGridViewPorts.CurrentRow.Cells(4).ReadOnly = False
            End If

        End If
    End Sub

    ''' <summary>
    ''' Only the current row shows drop-down buttons on its three combo-box columns; every other row
    ''' shows these cells as plain values.
    ''' </summary>
    Private Sub DataGridViewPorts_SelectionChanged(sender As Object, e As EventArgs) Handles DataGridViewPorts.SelectionChanged
        If DataGridViewPorts.RowCount > 0 Then
            Dim dataGridViewRow As DataGridViewRow = DataGridViewPorts.CurrentRow

            For Each dataGridViewRow In DataGridViewPorts.Rows
                If (dataGridViewRow.Index = DataGridViewPorts.CurrentRow.Index) Then
                    CType(dataGridViewRow.Cells("PortType"), DataGridViewComboBoxCell).DisplayStyle = DataGridViewComboBoxDisplayStyle.DropDownButton
                    CType(dataGridViewRow.Cells("ConnectionType"), DataGridViewComboBoxCell).DisplayStyle = DataGridViewComboBoxDisplayStyle.DropDownButton
                    CType(dataGridViewRow.Cells("ApplicationType"), DataGridViewComboBoxCell).DisplayStyle = DataGridViewComboBoxDisplayStyle.DropDownButton
                Else
                    CType(dataGridViewRow.Cells("PortType"), DataGridViewComboBoxCell).DisplayStyle = DataGridViewComboBoxDisplayStyle.Nothing
                    CType(dataGridViewRow.Cells("ConnectionType"), DataGridViewComboBoxCell).DisplayStyle = DataGridViewComboBoxDisplayStyle.Nothing
                    CType(dataGridViewRow.Cells("ApplicationType"), DataGridViewComboBoxCell).DisplayStyle = DataGridViewComboBoxDisplayStyle.Nothing
                End If
            Next
        End If
    End Sub
End Class

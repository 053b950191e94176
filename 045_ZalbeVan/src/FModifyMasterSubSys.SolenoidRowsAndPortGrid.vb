Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry

Partial Friend Class FModifyMasterSubSys
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Maps the selected list item to its internal name through GetInternalName. It then erases
    ''' every attribute definition in model space whose tag matches that name, so duplicates are all
    ''' removed, not just the first.
    ''' </summary>
    Private Sub butDeleteProp_Click(sender As Object, e As EventArgs) Handles butDeleteProp.Click
        If listProps.SelectedItem IsNot Nothing Then
            ' The transaction and lock are both created before the Try, so the Finally can always
            ' release them, whether the loop commits or an AutoCAD exception aborts it.
            Dim tr As Transaction = acDoc.Database.TransactionManager.StartTransaction()
            Dim lck As DocumentLock = acDoc.LockDocument()
            Try
                Dim internalName As String = GetInternalName(listProps.SelectedItem)

                Dim acBlkTbl As BlockTable = CType(tr.GetObject(acDoc.Database.BlockTableId, OpenMode.ForRead), BlockTable)
                ' Entities are opened ForRead and upgraded only when they match, so only the
                ' matching attribute definitions are opened for writing.
                Dim acBlkTblRec As BlockTableRecord = CType(tr.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite), BlockTableRecord)
                Dim acEnts As BlockTableRecordEnumerator = acBlkTblRec.GetEnumerator()
                Dim acEnt As Entity
                Dim attDef As AttributeDefinition
                For Each acEntID As [ObjectId] In acBlkTblRec
                    acEnt = tr.GetObject(acEntID, OpenMode.ForRead)
                    If TypeOf acEnt Is AttributeDefinition Then
                        attDef = DirectCast(acEnt, AttributeDefinition)
                        ' Both sides are upper-cased, making the match case-insensitive: a tag
                        ' "pressure" matches an internal name "PRESSURE".
                        If attDef.Tag.ToUpper() = internalName.ToUpper Then
                            attDef.UpgradeOpen()
                            attDef.Erase()
                        End If
                    End If
                Next
                tr.Commit()
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                tr.Abort()
            Finally
                ' Redraws the editor so the erased attribute definitions disappear from view
                ' before the lock is released.
                acDoc.Editor.UpdateScreen()
                lck.Dispose()
                tr.Dispose()
            End Try
        End If
    End Sub

    Private Sub FModifyMasterSubSys_MouseEnter(sender As System.Object, e As System.EventArgs) Handles Me.MouseEnter
        If Not Me.Focused Then Me.Focus()
    End Sub

    Private Sub FModifyMasterSubSys_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        ' Runs on Shown rather than Load, so the form already has its final size when its position
        ' on screen is set.
        HyDrawCAD2024_Utility.CUtility.GetFormLocationAsPerScreen(Me)
    End Sub

    ''' <summary>
    ''' The drawing names are built from the solenoid number the selected row was created with, kept
    ''' in its Tag, so a row that has moved up after an earlier delete still names its own solenoid.
    ''' </summary>
    Private Sub butDeleteSol_Click(sender As Object, e As EventArgs) Handles butDeleteSol.Click
        If DataGridViewSolenoid.SelectedRows.Count > 0 Then
            Dim index As Integer = DataGridViewSolenoid.SelectedRows(0).Index
            Dim solName As String = CStr(DataGridViewSolenoid.Rows(index).Cells(1).Value)
            ' Example: deleting the row created second (Tag 1) builds "Solenoid2ID" and
            ' "Solenoid2Function".
            Dim solNameU As String = "Solenoid" & CInt(DataGridViewSolenoid.Rows(index).Tag) + 1 & "ID"
            Dim solFuncU As String = "Solenoid" & CInt(DataGridViewSolenoid.Rows(index).Tag) + 1 & "Function"
            DeleteSolenoidNameAndFunction(solNameU, solFuncU)
            ' The grid row is removed only after the drawing text has been erased.
            DataGridViewSolenoid.Rows.RemoveAt(index)
        End If
    End Sub

    ''' <summary>
    ''' Walks model space with an explicit enumerator and erases every DBText that carries XData under
    ''' either given name, within one locked transaction. Failure handling is the same as in the
    ''' property delete.
    ''' </summary>
    Private Sub DeleteSolenoidNameAndFunction(SolNameU As String, FuncNameU As String)
        Dim tr As Transaction = acDoc.Database.TransactionManager.StartTransaction()
        Dim lck As DocumentLock = acDoc.LockDocument()
        Try
            Dim acBlkTbl As BlockTable = CType(tr.GetObject(acDoc.Database.BlockTableId, OpenMode.ForRead), BlockTable)
            Dim acBlkTblRec As BlockTableRecord = CType(tr.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite), BlockTableRecord)
            Dim acEnts As BlockTableRecordEnumerator = acBlkTblRec.GetEnumerator()
            Dim acEnt As DBObject
            While acEnts.MoveNext()
                Dim entId As [ObjectId] = acEnts.Current
                acEnt = tr.GetObject(entId, OpenMode.ForRead)
                If TypeOf acEnt Is DBText Then
                    Dim dbText As DBText = DirectCast(acEnt, DBText)
                    If dbText.GetXDataForApplication(SolNameU) IsNot Nothing Or dbText.GetXDataForApplication(FuncNameU) IsNot Nothing Then
                        dbText.UpgradeOpen()
                        dbText.Erase()
                    End If
                End If
            End While
            tr.Commit()
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            tr.Abort()
        Finally
            acDoc.Editor.UpdateScreen()
            lck.Dispose()
            tr.Dispose()
        End Try
    End Sub

    Private Sub BtnOpenDrawingWindow_Click(sender As Object, e As EventArgs) Handles BtnOpenDrawingWindow.Click
    End Sub

    ''' <summary>
    ''' Closes the dialog as soon as its document starts closing, so the form never edits a document
    ''' that is going away.
    ''' </summary>
    Private Sub acDoc_BeginDocumentClose(sender As Object, e As DocumentBeginCloseEventArgs) Handles acDoc.BeginDocumentClose
        Me.Close()
    End Sub

    ''' <summary>
    ''' The new row's zero-based index n gives the letter label and the ID "S" &amp; n+1. Example:
    ''' the third row has index 2, so Chr(2 + 1 + 96) gives "c", producing "Solenoid c" and "S3".
    ''' </summary>
    Private Sub BtnAddSol_Click(sender As Object, e As EventArgs) Handles BtnAddSol.Click
        Dim index As Integer = DataGridViewSolenoid.Rows.Add()
        Dim solName As String = Chr(index + 1 + (Asc("a") - 1)) 'Convert Integer to char (1=a,2=b...)
        DataGridViewSolenoid.Rows(index).Cells(0).Value = "Solenoid " & solName
        DataGridViewSolenoid.Rows(index).Cells(1).Value = "S" & (index + 1)
        ' The Tag keeps a copy of the ID as it was first set. Both drawing calls receive this copy
        ' together with the one-based position; the row's Tag keeps the index it was created at.
        DataGridViewSolenoid.Rows(index).Cells(1).Tag = DataGridViewSolenoid.Rows(index).Cells(1).Value
        DataGridViewSolenoid.Rows(index).Tag = index
        AddOrUpdateSolenoidID(index + 1, DataGridViewSolenoid.Rows(index).Cells(1).Value, True, DataGridViewSolenoid.Rows(index).Cells(1).Tag, solName, solName)
        AddOrUpdateSolenoidFunction(index + 1, DataGridViewSolenoid.Rows(index).Cells(1).Tag)
        ' Selecting only the new row makes the delete and update buttons act on it, which is why
        ' they are enabled here.
        DataGridViewSolenoid.ClearSelection()
        DataGridViewSolenoid.Rows(index).Selected = True
        butAddUpdateSolInfo.Enabled = True
        butDeleteSol.Enabled = True
    End Sub

    ''' <summary>
    ''' Columns 3 to 5 are the combo columns. The grid reuses its editing control, so the handler is
    ''' removed before it is added again to keep exactly one subscription.
    ''' </summary>
    Private Sub DataGridViewPorts_EditingControlShowing(sender As Object, e As DataGridViewEditingControlShowingEventArgs) Handles DataGridViewPorts.EditingControlShowing
        If DataGridViewPorts.CurrentCell.ColumnIndex = 3 Or DataGridViewPorts.CurrentCell.ColumnIndex = 4 Or DataGridViewPorts.CurrentCell.ColumnIndex = 5 Then
            Dim cb As ComboBox = CType(e.Control, ComboBox)
            If cb IsNot Nothing Then
                RemoveHandler cb.SelectedIndexChanged, AddressOf ComboBox_SelectedIndexChanged
                AddHandler cb.SelectedIndexChanged, AddressOf ComboBox_SelectedIndexChanged
            End If
        End If

    End Sub

    ''' <summary>
    ''' A null selection returns early without saving. Otherwise the port name is saved first, and
    ''' then the row's cells 4 and 5 are locked or unlocked depending on the chosen value.
    ''' </summary>
    Private Sub ComboBox_SelectedIndexChanged(sender As Object, e As EventArgs)
        Dim cb As ComboBox = TryCast(sender, ComboBox)
        If cb.SelectedItem Is Nothing Then
            Return
        Else
            SavePortName()
            ' The match is against the localized text from resManager, so it holds in whichever
            ' language that string is returned.
            If cb.SelectedItem = resManager.GetString("Electrical") Then ' 2018 we can't directly pass enum value got failed type conversion'
                ' Choosing "Electrical" makes cells 4 and 5 of the current row read-only; any
                ' other value makes them editable again.
                DataGridViewPorts.CurrentRow.Cells(5).ReadOnly = True
                DataGridViewPorts.CurrentRow.Cells(4).ReadOnly = True
            Else
                DataGridViewPorts.CurrentRow.Cells(5).ReadOnly = False
                DataGridViewPorts.CurrentRow.Cells(4).ReadOnly = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Only the current row shows drop-down buttons in its three combo cells, and every other row
    ''' shows none. Looping over all rows also clears the buttons from the row that was current
    ''' before.
    ''' </summary>
    Private Sub DataGridViewPorts_SelectionChanged(sender As Object, e As EventArgs) Handles DataGridViewPorts.SelectionChanged
        If DataGridViewPorts.RowCount > 0 Then
            Dim dr As DataGridViewRow = DataGridViewPorts.CurrentRow
            For Each dr In DataGridViewPorts.Rows
                'used above check to apply button display for all selected controls not only combobox
                If dr.Index = DataGridViewPorts.CurrentRow.Index Then
                    CType(dr.Cells("PortType"), DataGridViewComboBoxCell).DisplayStyle = DataGridViewComboBoxDisplayStyle.DropDownButton
                    CType(dr.Cells("ConnectionType"), DataGridViewComboBoxCell).DisplayStyle = DataGridViewComboBoxDisplayStyle.DropDownButton
                    CType(dr.Cells("ApplicationType"), DataGridViewComboBoxCell).DisplayStyle = DataGridViewComboBoxDisplayStyle.DropDownButton
                Else
                    CType(dr.Cells("PortType"), DataGridViewComboBoxCell).DisplayStyle = DataGridViewComboBoxDisplayStyle.Nothing
                    CType(dr.Cells("ConnectionType"), DataGridViewComboBoxCell).DisplayStyle = DataGridViewComboBoxDisplayStyle.Nothing
                    CType(dr.Cells("ApplicationType"), DataGridViewComboBoxCell).DisplayStyle = DataGridViewComboBoxDisplayStyle.Nothing
                End If
            Next
        End If
    End Sub
End Class

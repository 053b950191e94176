Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.EditorInput
Imports HyDrawCAD.Common
Imports System.Text
Imports VestLocalization

Partial Public Class EditSolenoidInfo
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' With no Handles clause this runs only where it is wired up elsewhere; it edits the current
    ''' solenoid's list through the master-list dialog.
    ''' </summary>
    Private Sub BtnSelect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        If DGVSolenoidName.CurrentRow Is Nothing Then Return
        Dim colFunctions As Collection
        ' Row 0 maps to Solenoid1Functions and any other row to Solenoid2Functions, so only two
        ' lists are kept whatever the row count.
        If DGVSolenoidName.CurrentRow.Index = 0 Then
            colFunctions = Solenoid1Functions
        Else
            colFunctions = Solenoid2Functions
        End If

        MasterFunctionList.SetResourceManager(resManager)
        Dim frmMasterFunctionList As New MasterFunctionList(MasterFunctions, colFunctions) 'Show all the MasterFunctions and added functions

        ' On Cancel nothing is replaced, but the button states below are still refreshed.
        If frmMasterFunctionList.ShowDialog(Me) = DialogResult.OK Then
            colFunctions = frmMasterFunctionList.SelectedFunctions
            If DGVSolenoidName.CurrentRow.Index = 0 Then
                Solenoid1Functions = colFunctions
            Else
                Solenoid2Functions = colFunctions
            End If
            ' The dialog may have added functions, so its master list replaces the form's own.
            MasterFunctions = frmMasterFunctionList.MasterFuntions
            DGVFunctionalDesc.Rows.Clear()
            Dim nRow As Integer = 0

            Dim noOfFunc As Integer = colFunctions.Count
            ' Rebuilds the grid from the chosen list in its order, marking each function as shown.
            For nCount As Integer = 1 To noOfFunc
                nRow = DGVFunctionalDesc.Rows.Add()
                DGVFunctionalDesc.Rows(nRow).Cells(0).Value = colFunctions(nCount).ToString
                DGVFunctionalDesc.Rows(nRow).Cells(0).Tag = colFunctions(nCount).InternalName
                DGVFunctionalDesc.Rows(nRow).Cells(1).Value = True
            Next
        End If

        ' Called directly with Nothing arguments so the move and delete buttons match the new grid
        ' contents.
        Me.DGVFunctionalDesc_SelectionChanged(Nothing, Nothing)
    End Sub

    Private Sub BtnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnCancel.Click
        Me.Close()
    End Sub
    ''' <summary>
    ''' Rewrites the current solenoid's collection from the grid, so the grid becomes the single
    ''' source for order, names and Show flags; delete, move and cell edits all end here.
    ''' </summary>
    Private Sub SaveSolenoidFunctions()
        If Not DGVSolenoidName.CurrentRow Is Nothing Then
            If IsSubSystem Then
                ' Clearing first and re-adding row by row makes the collection order follow the
                ' grid order.
                SolDictionary(DGVSolenoidName.CurrentRow.Cells(3).Tag).Clear()

                For rowCount As Integer = 0 To DGVFunctionalDesc.Rows.Count - 1
                    ' The name passed to the constructor is overwritten at once with the values
                    ' stored in the grid row.
                    Dim colFunction As New SolenoidInfo.SolenoidFunction("")
                    colFunction.Name = DGVFunctionalDesc.Rows(rowCount).Cells(0).Value
                    colFunction.InternalName = DGVFunctionalDesc.Rows(rowCount).Cells(0).Tag
                    colFunction.Show = CType(DGVFunctionalDesc.Rows(rowCount).Cells(1).Value, Boolean)
                    ' Collection keys must be unique, so this relies on each row Tag holding a
                    ' distinct InternalName, which the Contains checks in butAddSelected_Click
                    ' keep true.
                    SolDictionary(DGVSolenoidName.CurrentRow.Cells(3).Tag).Add(colFunction, colFunction.InternalName)
                    colFunction = Nothing
                Next
            Else
                ' These flags remember which key the Clear succeeded with, so the Add calls below
                ' go into that same collection.
                Dim bIsSolenoid1Last As Boolean = False
                Dim bIsSolenoid2Last As Boolean = False

                Try
                    'to delete the solenoid functions first
                    SolDictionary(DGVSolenoidName.CurrentRow.Tag).Clear()
                Catch
                    Try
                        ' Because + binds tighter than &, row index 0 gives the key "Solenoid1"
                        ' and index 1 gives "Solenoid2".
                        SolDictionary("Solenoid" & DGVSolenoidName.CurrentRow.Index + 1).Clear()
                        bIsSolenoid1Last = True
                    Catch
                        ' If this last key also fails to be found, the exception leaves the method
                        ' and nothing is rewritten.
                        SolDictionary("Solenoid" & internalNumber).Clear()
                        bIsSolenoid2Last = True
                    End Try
                End Try

                ' Builds the same function objects as the subsystem branch; only the target key
                ' differs.
                For rowCount As Integer = 0 To DGVFunctionalDesc.Rows.Count - 1
                    Dim colFunction As New SolenoidInfo.SolenoidFunction("")
                    colFunction.Name = DGVFunctionalDesc.Rows(rowCount).Cells(0).Value
                    colFunction.InternalName = DGVFunctionalDesc.Rows(rowCount).Cells(0).Tag
                    colFunction.Show = CType(DGVFunctionalDesc.Rows(rowCount).Cells(1).Value, Boolean)

                    If bIsSolenoid2Last Then 'To Populate the Solenoid Dictionaris with Solenoid2 Functions
                        SolDictionary("Solenoid" & internalNumber).Add(colFunction, colFunction.InternalName)
                    ElseIf bIsSolenoid1Last Then 'To Populate the Solenoid Dictionaris with Solenoid1 Functions
                        SolDictionary("Solenoid" & DGVSolenoidName.CurrentRow.Index + 1).Add(colFunction, colFunction.InternalName)
                    Else
                        SolDictionary(DGVSolenoidName.CurrentRow.Tag).Add(colFunction, colFunction.InternalName)
                    End If

                    colFunction = Nothing
                Next

            End If
        End If
    End Sub
    ''' <summary>
    ''' Starts editing with the cell text selected as soon as a cell is clicked; only AutoCAD
    ''' runtime exceptions are swallowed.
    ''' </summary>
    Private Sub DGVSolenoidName_CellMouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs)
        Try
            DGVSolenoidName.BeginEdit(True)
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
        End Try
    End Sub

    ''' <summary>
    ''' True only for a block reference that carries xdata under the application name
    ''' "HyDraw_SymbolSolenoid"; any other entity type returns False without reading xdata.
    ''' </summary>
    Private Function SymbolWithSolenoidInfo(ByVal OEntity As Entity) As Boolean
        If TypeOf OEntity Is BlockReference Then
            Dim rBuf As ResultBuffer
            rBuf = OEntity.GetXDataForApplication("HyDraw_SymbolSolenoid")
            If Not rBuf Is Nothing Then
                Return True
            End If
        End If
        Return False
    End Function

    Private Sub DGVSolenoidName_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DGVSolenoidName.SelectionChanged
        ' With a solenoid selected, both lists are refilled and the editing panel is enabled; with
        ' none, the panel is disabled and the master list emptied.
        If DGVSolenoidName.SelectedRows.Count > 0 Then 'May be no solenoids in the list
            PopulateSolenoidFunctions()
            PopulateMasterFunctions()
            Me.Panel2.Enabled = True
            ' Caption is the solenoid name from column 1 followed by the localized
            ' "IsEnergizedDuring" text.
            GroupLineFunction.Text = DGVSolenoidName.SelectedRows(0).Cells(1).Value & " " & resManager.GetString("IsEnergizedDuring")
        Else
            GroupLineFunction.Text = resManager.GetString("SolenoidIsEnergizedDuring")
            Me.Panel2.Enabled = False
            LbFunctions.Items.Clear()
        End If
        ' Clearing the text raises txtFunction_TextChanged, which disables the add and modify
        ' buttons.
        txtFunction.Text = String.Empty
    End Sub

    ''' <summary>
    ''' Refills the list box from MasterFunctions; items are the SolenoidFunction objects, so the
    ''' list shows their ToString text.
    ''' </summary>
    Private Sub PopulateMasterFunctions()
        LbFunctions.Items.Clear()
        ' Stays disabled until LbFunctions_SelectedIndexChanged finds a single selected function
        ' that is not yet linked.
        Me.butAddSelected.Enabled = False
        Dim noOfFunc As Integer = MasterFunctions.Count
        For nCount As Integer = 1 To noOfFunc
            LbFunctions.Items.Add(MasterFunctions(nCount))
        Next
        ' The hint label is visible only while the master list is empty.
        If LbFunctions.Items.Count = 0 Then
            LblFunctionDisp.Visible = True
        Else
            LblFunctionDisp.Visible = False
        End If
    End Sub

    Private Sub butAddSelected_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles butAddSelected.Click
        'Adding the Selected ListBox Items to the Func Data Grid
        If DGVSolenoidName.CurrentRow Is Nothing Then Return

        If LbFunctions.SelectedItems.Count > 0 Then
            ' Each selected master function is linked once: the Contains check on InternalName
            ' skips functions already in the solenoid's collection, which also keeps
            ' Collection.Add from failing on a duplicate key.
            For Each colFunction As SolenoidInfo.SolenoidFunction In LbFunctions.SelectedItems

                If IsSubSystem Then
                    If Not SolDictionary(DGVSolenoidName.CurrentRow.Cells(3).Tag).Contains(colFunction.InternalName) Then
                        SolDictionary(DGVSolenoidName.CurrentRow.Cells(3).Tag).Add(colFunction, colFunction.InternalName)
                        ' New links go to the end of the grid and are shown by default.
                        Dim Row As Integer = DGVFunctionalDesc.Rows.Add()
                        DGVFunctionalDesc.Rows(Row).Cells(0).Value = colFunction.ToString()
                        DGVFunctionalDesc.Rows(Row).Cells(0).Tag = colFunction.InternalName
                        DGVFunctionalDesc.Rows(Row).Cells(1).Value = True
                    End If

                Else
                    ' Any exception from the row-Tag lookup falls through to the "Solenoid" & (row
                    ' index + 1) key, then to "Solenoid" & internalNumber, the same order
                    ' SaveSolenoidFunctions uses.
                    Try
                        If Not SolDictionary(DGVSolenoidName.CurrentRow.Tag).Contains(colFunction.InternalName) Then
                            SolDictionary(DGVSolenoidName.CurrentRow.Tag).Add(colFunction, colFunction.InternalName)
                            Dim Row As Integer = DGVFunctionalDesc.Rows.Add()
                            DGVFunctionalDesc.Rows(Row).Cells(0).Value = colFunction.ToString()
                            DGVFunctionalDesc.Rows(Row).Cells(0).Tag = colFunction.InternalName
                            DGVFunctionalDesc.Rows(Row).Cells(1).Value = True
                        End If
                    Catch
                        Try
                            If Not SolDictionary("Solenoid" & DGVSolenoidName.CurrentRow.Index + 1).Contains(colFunction.InternalName) Then
                                SolDictionary("Solenoid" & DGVSolenoidName.CurrentRow.Index + 1).Add(colFunction, colFunction.InternalName)
                                Dim Row As Integer = DGVFunctionalDesc.Rows.Add()
                                DGVFunctionalDesc.Rows(Row).Cells(0).Value = colFunction.ToString()
                                DGVFunctionalDesc.Rows(Row).Cells(0).Tag = colFunction.InternalName
                                DGVFunctionalDesc.Rows(Row).Cells(1).Value = True
                            End If
                        Catch
                            If Not SolDictionary("Solenoid" & internalNumber).Contains(colFunction.InternalName) Then
                                SolDictionary("Solenoid" & internalNumber).Add(colFunction, colFunction.InternalName)
                                Dim Row As Integer = DGVFunctionalDesc.Rows.Add()
                                DGVFunctionalDesc.Rows(Row).Cells(0).Value = colFunction.ToString()
                                DGVFunctionalDesc.Rows(Row).Cells(0).Tag = colFunction.InternalName
                                DGVFunctionalDesc.Rows(Row).Cells(1).Value = True
                            End If
                        End Try
                    End Try
                End If
            Next
            ' The status label is visible only while the solenoid has no linked functions.
            If DGVFunctionalDesc.RowCount = 0 Then
                lblLinkedSolenoidStatus.Visible = True
            Else
                lblLinkedSolenoidStatus.Visible = False
            End If
        End If
        ' Refreshes the move and delete buttons for the grown grid.
        Me.DGVFunctionalDesc_SelectionChanged(Nothing, Nothing)
    End Sub

    Private Sub BtnDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnDelete.Click
        ' Nothing to delete on an empty grid, so no confirmation is asked.
        If DGVFunctionalDesc.RowCount = 0 Then Return
        Dim uconfirmation As Integer
        uconfirmation = MsgBox(resManager.GetString("AreYouSureYouWantToDeleteTheSelectedItem"), MsgBoxStyle.YesNo + MsgBoxStyle.Question, Me.Text)
        If uconfirmation = MsgBoxResult.Yes Then
            ' Only the first selected row is removed; the collection drops it when
            ' SaveSolenoidFunctions rebuilds from the grid.
            DGVFunctionalDesc.Rows.RemoveAt(DGVFunctionalDesc.SelectedRows(0).Index)
            SaveSolenoidFunctions()
            ' Refilling the master list resets its selection, so the add button is re-evaluated
            ' for the function just unlinked.
            PopulateMasterFunctions()
        End If
    End Sub
    ''' <summary>
    ''' Moves the selected function one place up by swapping cell values and tags with the row above
    ''' rather than moving row objects; e.g. selected index 2 swaps with index 1, which then becomes
    ''' the selected row.
    ''' </summary>
    Private Sub BtnMoveUp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnMoveUp.Click
        'MoveRowUP//Orders the item in the Datagridscreen in Upward
        Dim removed As Integer
        ' Falls back to the current row when nothing is selected, so SelectedRows(0) below has a
        ' row to read.
        If DGVFunctionalDesc.SelectedRows.Count = 0 Then
            DGVFunctionalDesc.CurrentRow.Selected = True
        End If
        removed = DGVFunctionalDesc.SelectedRows(0).Index
        If removed > 0 Then
            Dim Temp As String
            Dim TempTag As Object
            For nCol As Integer = 0 To DGVFunctionalDesc.Columns.Count - 1
                ' The Show check box value passes through a String here as "True" or "False"; the
                ' CType to Boolean in SaveSolenoidFunctions turns it back into a Boolean.
                Temp = DGVFunctionalDesc.Rows(removed).Cells(nCol).Value.ToString
                TempTag = DGVFunctionalDesc.Rows(removed).Cells(nCol).Tag
                DGVFunctionalDesc.Rows(removed).Cells(nCol).Value = DGVFunctionalDesc.Rows(removed - 1).Cells(nCol).Value
                DGVFunctionalDesc.Rows(removed - 1).Cells(nCol).Value = Temp
                ' Tags are swapped along with values so each InternalName stays with its display
                ' name.
                DGVFunctionalDesc.Rows(removed).Cells(nCol).Tag = DGVFunctionalDesc.Rows(removed - 1).Cells(nCol).Tag
                DGVFunctionalDesc.Rows(removed - 1).Cells(nCol).Tag = TempTag
            Next
            DGVFunctionalDesc.Rows(removed).Selected = False
            DGVFunctionalDesc.Rows(removed - 1).Selected = True
            ' Persists the new order into the solenoid's collection.
            SaveSolenoidFunctions()
        End If
    End Sub

    ''' <summary>
    ''' Mirror of BtnMoveUp_Click; the last row is left in place because there is no row below to
    ''' swap with.
    ''' </summary>
    Private Sub BtnMoveDown_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnMoveDown.Click
        If DGVFunctionalDesc.CurrentRow Is Nothing Then Return
        'MoveRowDown
        Dim removed As Integer
        If DGVFunctionalDesc.SelectedRows.Count = 0 Then
            DGVFunctionalDesc.CurrentRow.Selected = True
        End If
        removed = DGVFunctionalDesc.SelectedRows(0).Index
        ' E.g. with 3 rows, index 2 is the last row and nothing moves; index 1 swaps with index 2.
        If removed < DGVFunctionalDesc.Rows.Count - 1 Then
            Dim Temp As String
            Dim TempTag As Object
            For nCol As Integer = 0 To DGVFunctionalDesc.Columns.Count - 1
                Temp = DGVFunctionalDesc.Rows(removed).Cells(nCol).Value.ToString
                TempTag = DGVFunctionalDesc.Rows(removed).Cells(nCol).Tag
                DGVFunctionalDesc.Rows(removed).Cells(nCol).Value = DGVFunctionalDesc.Rows(removed + 1).Cells(nCol).Value
                DGVFunctionalDesc.Rows(removed + 1).Cells(nCol).Value = Temp
                DGVFunctionalDesc.Rows(removed).Cells(nCol).Tag = DGVFunctionalDesc.Rows(removed + 1).Cells(nCol).Tag
                DGVFunctionalDesc.Rows(removed + 1).Cells(nCol).Tag = TempTag
            Next
            DGVFunctionalDesc.Rows(removed).Selected = False
            DGVFunctionalDesc.Rows(removed + 1).Selected = True
            SaveSolenoidFunctions()
        End If
    End Sub

    ''' <summary>
    ''' Any edited name or toggled Show flag is written back into the collection as soon as editing
    ''' ends.
    ''' </summary>
    Private Sub DGVFunctionalDesc_CellEndEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DGVFunctionalDesc.CellEndEdit
        SaveSolenoidFunctions()
    End Sub

    ''' <summary>
    ''' For 3 rows with index 2 selected, Up is enabled and Down disabled; with index 0 the reverse;
    ''' Delete is enabled whenever a row is selected.
    ''' </summary>
    Private Sub DGVFunctionalDesc_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DGVFunctionalDesc.SelectionChanged
        ' When no row is selected only Delete is reset; the move buttons keep their previous
        ' state.
        BtnDelete.Enabled = False
        If DGVFunctionalDesc.SelectedRows.Count <> 0 Then
            If DGVFunctionalDesc.SelectedRows(0).Index > 0 Then
                BtnMoveUp.Enabled = True
            Else
                BtnMoveUp.Enabled = False
            End If
            If DGVFunctionalDesc.SelectedRows(0).Index < DGVFunctionalDesc.RowCount - 1 Then
                BtnMoveDown.Enabled = True
            Else
                BtnMoveDown.Enabled = False
            End If
            BtnDelete.Enabled = True
            DGVFunctionalDesc.SelectedRows(0).Selected = True
        End If
    End Sub

    ''' <summary>
    ''' The Tag holds the name of the master function selected in the list box, so unchanged text
    ''' keeps both buttons disabled until the user types something new.
    ''' </summary>
    Private Sub txtFunction_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtFunction.TextChanged
        ButtModifyFunc.Enabled = False
        ButtAddFunc.Enabled = False
        If txtFunction.Text <> String.Empty Then
            If txtFunction.Tag <> txtFunction.Text Then

                ' Add needs non-empty text that matches no master function name.
                If Not FunctionExist(txtFunction.Text) Then ButtAddFunc.Enabled = True
                ' Modify also needs a selected master function, marked by a non-empty Tag.
                If txtFunction.Tag <> String.Empty Then
                    If Not FunctionExist(txtFunction.Text) Then ButtModifyFunc.Enabled = True
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Trims the input and compares case-insensitively, so " valve open " matches an existing
    ''' "Valve Open".
    ''' </summary>
    Private Function FunctionExist(ByVal Name As String) As Boolean
        Name = Name.Trim()
        For Each Func As SolenoidInfo.SolenoidFunction In MasterFunctions
            If Func.Name.ToUpperInvariant = Name.ToUpperInvariant Then Return True
        Next
        Return False
    End Function
    Private Sub ButtAddFunc_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtAddFunc.Click
        Dim Name As String = txtFunction.Text.Trim()
        If Name = String.Empty Then Return
        Dim soleFunction As New SolenoidInfo.SolenoidFunction(Name)
        ' The InternalName comes from the SolenoidFunction constructor; when that key is already
        ' taken a new GUID replaces it so Collection.Add does not fail on a duplicate key.
        If Not MasterFunctions.Contains(soleFunction.InternalName) Then
            MasterFunctions.Add(soleFunction, soleFunction.InternalName)
        Else
            soleFunction.InternalName = Guid.NewGuid.ToString
            MasterFunctions.Add(soleFunction, soleFunction.InternalName)
        End If

        ' The item is appended to the list box directly instead of rebuilding it from
        ' MasterFunctions.
        LbFunctions.Items.Add(soleFunction)
        LbFunctions.SelectedItems.Clear()
        ' Clearing the text disables the add and modify buttons through txtFunction_TextChanged.
        txtFunction.Text = String.Empty
        If LbFunctions.Items.Count = 0 Then
            LblFunctionDisp.Visible = True
        Else
            LblFunctionDisp.Visible = False
        End If
    End Sub
    Private Sub LbFunctions_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles LbFunctions.SelectedIndexChanged
        butAddSelected.Enabled = False

        ' The add button is considered only for a single selection; multiple or no selection
        ' clears the text box.
        If LbFunctions.SelectedItems.Count = 1 Then
            If DGVFunctionalDesc.Enabled = True Then
                If IsSubSystem Then
                    ' Enabled only if the selected function is not already in the current
                    ' solenoid's collection, looked up with the same key fallbacks as the other
                    ' methods.
                    If Not SolDictionary(DGVSolenoidName.CurrentRow.Cells(3).Tag).Contains(LbFunctions.SelectedItems(0).InternalName) Then
                        butAddSelected.Enabled = True
                    End If
                Else
                    Try
                        If Not SolDictionary(DGVSolenoidName.CurrentRow.Tag).Contains(LbFunctions.SelectedItems(0).InternalName) Then
                            butAddSelected.Enabled = True
                        End If
                    Catch
                        Try
                            If Not SolDictionary("Solenoid" & DGVSolenoidName.CurrentRow.Index + 1).Contains(LbFunctions.SelectedItems(0).InternalName) Then
                                butAddSelected.Enabled = True
                            End If
                        Catch
                            ' This last fallback runs when the second lookup fails.
                            If Not SolDictionary("Solenoid" & internalNumber).Contains(LbFunctions.SelectedItems(0).InternalName) Then
                                butAddSelected.Enabled = True
                            End If
                        End Try
                    End Try
                End If
            End If
            ' Setting Tag before Text means the TextChanged handler sees equal values and keeps
            ' add and modify disabled until the text is edited.
            txtFunction.Tag = LbFunctions.SelectedItems(0).ToString

            txtFunction.Text = txtFunction.Tag
        Else
            butAddSelected.Enabled = False
            txtFunction.Tag = String.Empty
            txtFunction.Text = txtFunction.Tag

        End If
    End Sub
    ''' <summary>
    ''' Adds the name to the drawing's registered-application table when it is not yet there, in its
    ''' own transaction, because AutoCAD requires an application name to be registered before it can
    ''' be used in xdata; on an AutoCAD error the transaction is aborted.
    ''' </summary>
    Private Sub RegisterXDataApp(ByVal AppName As String)
        Dim acTrans As Transaction
        acTrans = acDoc.TransactionManager.StartTransaction
        Try
            Dim regAppTbl As RegAppTable
            regAppTbl = acDoc.Database.RegAppTableId.GetObject(OpenMode.ForWrite)
            If Not regAppTbl.Has(AppName) Then
                Dim regAppTblRec As New RegAppTableRecord
                regAppTblRec.Name = AppName
                regAppTbl.Add(regAppTblRec)
                acTrans.AddNewlyCreatedDBObject(regAppTblRec, True)
            End If
            acTrans.Commit()
        Catch Ex As Autodesk.AutoCAD.Runtime.Exception
            acTrans.Abort()
        Finally
            acTrans.Dispose()
        End Try

    End Sub
    ''' <summary>
    ''' Saves the master list as an XML string of Function elements with DisplayName and
    ''' InternalName attributes, taken in list-box order, into an Xrecord named
    ''' "HyDraw_SolenoidInfo" under the extension dictionary of the named objects dictionary.
    ''' </summary>
    Private Sub WriteMasterFunction()
        Dim xmlDoc As New Xml.XmlDocument
        Dim XMLString As String = String.Empty

        XMLString = xmlDoc.InnerXml
        XMLString = "<SolenoidFunction>"
        For Each Func As SolenoidInfo.SolenoidFunction In LbFunctions.Items
            XMLString &= "<Function"
            XMLString &= " DisplayName = """ & System.Security.SecurityElement.Escape(Func.Name) & """"
            XMLString &= " InternalName = """ & System.Security.SecurityElement.Escape(Func.InternalName) & """"
            XMLString &= "></Function>"
        Next
        XMLString &= "</SolenoidFunction>"
        ' The first value in the buffer is the application name, registered just below.
        Dim buffer As ResultBuffer = GetBufferFromString(XMLString, "HyDraw_SolenoidInfo")
        xmlDoc = Nothing
        Dim acTrans As Transaction = acDoc.TransactionManager.StartTransaction()
        RegisterXDataApp("HyDraw_SolenoidInfo")
        Try
            Dim DocLock As DocumentLock
            ' The drawing is locked for writing because this form changes the database outside a
            ' command.
            DocLock = acDoc.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
            AddToExtDictionary(acTrans, acDoc.Database.NamedObjectsDictionaryId, "HyDraw_SolenoidInfo", buffer)

            DocLock.Dispose()
            acTrans.Commit()
        Catch Ex As System.Exception
            acTrans.Abort()
        Finally
            acTrans.Dispose()
        End Try


    End Sub
    ''' <summary>
    ''' Creates the extension dictionary of the given object if it has none, then replaces the data
    ''' of the Xrecord named AppXDataName or creates that Xrecord when the name is absent.
    ''' </summary>
    Private Sub AddToExtDictionary(ByVal acTrans As Transaction, ByVal NamedObjDictId As ObjectId, ByVal AppXDataName As String, ByVal DataToStore As ResultBuffer)

        Try
            Dim acDBObj As DBObject = acTrans.GetObject(NamedObjDictId, OpenMode.ForRead)
            ' The object is upgraded to write only long enough to create the dictionary, then
            ' downgraded back to read.
            If acDBObj.ExtensionDictionary.IsNull Then
                acDBObj.UpgradeOpen()
                acDBObj.CreateExtensionDictionary()
                acDBObj.DowngradeOpen()
            End If
            Dim acDBDic As DBDictionary = acTrans.GetObject(acDBObj.ExtensionDictionary, OpenMode.ForRead)
            Dim acXrecord As Xrecord

            Try
                Dim xObjID As ObjectId
                ' GetAt throws when the name is not in the dictionary, which sends control to the
                ' creation path below.
                xObjID = acDBDic.GetAt(AppXDataName)
                acXrecord = acTrans.GetObject(xObjID, OpenMode.ForRead)
                acXrecord.UpgradeOpen()
                acXrecord.Data = DataToStore
                acXrecord.DowngradeOpen()

            Catch 'as tehre are no objects in the dictionary, it will give exception
                acXrecord = New Xrecord
                acXrecord.Data = DataToStore
                acDBDic.UpgradeOpen()
                acDBDic.SetAt(AppXDataName, acXrecord)
                acDBDic.DowngradeOpen()
                ' A new Xrecord must be added to the transaction so it is committed with it.
                acTrans.AddNewlyCreatedDBObject(acXrecord, True)
            End Try

        Catch
            ' Any other failure is rethrown so the caller does not commit.
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Packs the ASCII bytes of Str into binary chunks (DXF code 1004) of at most 127 bytes, after
    ''' an application-name value (code 1001).
    ''' </summary>
    Friend Shared Function GetBufferFromString(ByVal Str As String, ByVal AppName As String) As ResultBuffer
        Dim rBuf As New ResultBuffer
        rBuf.Add(New TypedValue(1001, AppName))
        Dim ASCII As New ASCIIEncoding
        Dim data() As Byte
        Dim eachBytes(126) As Byte
        Dim counter As Integer = 0
        data = ASCII.GetBytes(Str)

        ' For 300 bytes the loop runs CInt(299/127) + 1 = 3 times: two full chunks (bytes 0-126
        ' and 127-253), then a 46-byte remainder.
        For index As Integer = 0 To CInt((data.Length - 1) / 127)
            ' A full chunk is copied only while more than 127 bytes remain; the last chunk, even
            ' one of exactly 127 bytes, is taken by the Else branch.
            If counter < data.Length - 127 Then
                Array.Copy(data, counter, eachBytes, 0, 127)
                rBuf.Add(New TypedValue(1004, eachBytes))
                counter += 127
            Else
                ' CInt can round up and add an extra pass; for 254 bytes CInt(253/127) is 2, and
                ' on the third pass counter equals the length, so nothing is added. For an empty
                ' string only the application name is returned.
                If counter < data.Length Then
                    Dim count As Integer = data.Length - counter
                    ' The chunk array is resized to the exact remainder so no trailing zero bytes
                    ' are stored.
                    ReDim eachBytes(count - 1)
                    Array.Copy(data, counter, eachBytes, 0, count)
                    rBuf.Add(New TypedValue(1004, eachBytes))
                    counter += 127
                End If
            End If
        Next

        Return rBuf
    End Function
    ''' <summary>
    ''' Returns the named Xrecord's data, or Nothing when GetAt raises an AutoCAD exception because
    ''' the name is not in the dictionary.
    ''' </summary>
    Private Function ReadDictionary(ByVal acTrans As Transaction, ByVal DictionaryIn As DBDictionary, ByVal XRecordName As String) As ResultBuffer
        Dim ReturnValue As ResultBuffer = Nothing
        Try
            Dim xRec As Xrecord = DictionaryIn.GetAt(XRecordName).GetObject(OpenMode.ForRead)
            ReturnValue = xRec.Data
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
        End Try
        Return ReturnValue
    End Function

End Class

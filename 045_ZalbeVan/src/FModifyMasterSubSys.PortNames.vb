Imports System.Windows.Forms
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Runtime
Imports HyDrawControls
Imports VestLocalization
Imports Autodesk.AutoCAD.ApplicationServices
Imports HyDrawCAD.InsertSymbol
Imports Microsoft.VisualBasic.ApplicationServices

Partial Class FModifyMasterSubSys
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Writes every grid row back to the drawing: for each row it scans model space for blocks
    ''' named PORT whose handle equals the row Tag and updates the PORT_NAME, PORT_TYPE, FREE1 and
    ''' FREE2 attributes. An AutoCAD error inside a row is shown, aborts only that row's transaction
    ''' and the loop goes on, but the function then returns False; it also returns False on an
    ''' AutoCAD error outside those inner blocks.
    ''' </summary>
    Private Function SavePortName() As Boolean
        Try
            Dim i As Integer
            Dim allSaved As Boolean = True
            For i = 0 To DataGridViewPorts.RowCount - 1
                Dim j As Integer
                ' A new lock and transaction per row means each row is committed on its own, so a
                ' failure on one row does not undo rows already saved.
                Using acLckDoc As DocumentLock = acDoc.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
                    Using acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction()
                        Try
                            ' Open the Block table record for read
                            Dim acBlkTbl As BlockTable
                            acBlkTbl = acTrans.GetObject(acDoc.Database.BlockTableId, OpenMode.ForRead)
                            Dim acBlkTblRec As BlockTableRecord
                            acBlkTblRec = acTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForRead)

                            For Each oid As ObjectId In acBlkTblRec
                                Dim ent As DBObject = acTrans.GetObject(oid, OpenMode.ForRead)
                                If TypeOf ent Is BlockReference Then
                                    Dim acBlkRef As BlockReference = CType(ent, BlockReference)
                                    ' Upper-casing the name makes "port" or "Port" match as well;
                                    ' the attribute tags below are compared case-sensitively for
                                    ' PORT_NAME and PORT_TYPE but upper-cased for FREE1 and FREE2.
                                    If (acBlkRef.Name.ToUpper() = "PORT") Then
                                        Dim atCol As AttributeCollection = acBlkRef.AttributeCollection
                                        Dim attoid As ObjectId
                                        For j = 0 To atCol.Count - 1
                                            attoid = atCol(j)
                                            Dim attref As AttributeReference = acTrans.GetObject(attoid, OpenMode.ForRead)
                                            If (attref.Tag = "PORT_NAME") Then

                                                ' Handle.Value is a Long and the row Tag holds the
                                                ' Long stored by Readports, so only the attribute of
                                                ' this row's own block is rewritten.
                                                If acBlkRef.Handle.Value = DataGridViewPorts.Rows(i).Tag Then

                                                    ' Column 1 goes in as the port name and column 2 as
                                                    ' the other name, the same order Readports filled
                                                    ' them in.
                                                    Call SaveDualPortName(acTrans, attref, DataGridViewPorts.Rows(i).Cells(1).Value, DataGridViewPorts.Rows(i).Cells(2).Value)
                                                End If
                                            ElseIf (attref.Tag = "PORT_TYPE") Then
                                                ' The type attribute is touched only when a type has
                                                ' been chosen in column 5; an empty cell leaves the
                                                ' stored text as it is.
                                                If acBlkRef.Handle.Value = DataGridViewPorts.Rows(i).Tag AndAlso (Not DataGridViewPorts.Rows(i).Cells(5).Value Is Nothing) Then
                                                    attref.UpgradeOpen()
                                                    ' The Electrical check wins over column 5: if column
                                                    ' 3 reads the localized "Electrical", the type is
                                                    ' cleared even when INT or EXT is selected.
                                                    If DataGridViewPorts.Rows(i).Cells(3).Value = resManager.GetString("Electrical") Then
                                                        attref.TextString = ""
                                                    ElseIf DataGridViewPorts.Rows(i).Cells(5).Value = PortType.Items(0) Then
                                                        attref.TextString = "INT"
                                                    Else
                                                        attref.TextString = "EXT"
                                                    End If

                                                End If
                                            ElseIf (attref.Tag.ToUpper() = "FREE2") Then
                                                ' FREE2 follows the same rule: it takes column 4
                                                ' unless column 3 is the localized "Electrical", in
                                                ' which case it is cleared.
                                                If acBlkRef.Handle.Value = DataGridViewPorts.Rows(i).Tag AndAlso (Not DataGridViewPorts.Rows(i).Cells(4).Value Is Nothing) Then
                                                    attref.UpgradeOpen()
                                                    If DataGridViewPorts.Rows(i).Cells(3).Value = resManager.GetString("Electrical") Then
                                                        attref.TextString = ""
                                                    Else
                                                        attref.TextString = DataGridViewPorts.Rows(i).Cells(4).Value
                                                    End If

                                                End If
                                            ElseIf (attref.Tag.ToUpper() = "FREE1") Then
                                                ' FREE1 is copied from column 3 with no further
                                                ' check, so it can itself hold the "Electrical"
                                                ' text.
                                                If acBlkRef.Handle.Value = DataGridViewPorts.Rows(i).Tag AndAlso (Not DataGridViewPorts.Rows(i).Cells(3).Value Is Nothing) Then
                                                    attref.UpgradeOpen()
                                                    attref.TextString = DataGridViewPorts.Rows(i).Cells(3).Value

                                                End If
                                            End If
                                        Next
                                    End If
                                End If
                            Next
                            acTrans.Commit()
                        Catch oException As Autodesk.AutoCAD.Runtime.Exception
                            ' The exception is reported, so the user knows that this row was
                            ' skipped.
                            MsgBox(oException.Message)
                            acTrans.Abort()
                            allSaved = False
                        End Try
                    End Using
                End Using

            Next
            Return allSaved
        Catch oException As Autodesk.AutoCAD.Runtime.Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Rewrites the visible text of every PORT_NAME attribute from the grid's two name columns
    ''' under the current checkbox state, in a single transaction. For each attribute it scans all
    ''' rows for the one whose Tag equals the block handle, so a block with no matching row keeps
    ''' its text.
    ''' </summary>
    Private Sub DiplayDualPortName()
        Using acLckDoc As DocumentLock = acDoc.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
            Using acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction()
                Try
                    ' Open the Block table record for read
                    Dim acBlkTbl As BlockTable
                    acBlkTbl = acTrans.GetObject(acDoc.Database.BlockTableId, OpenMode.ForRead)
                    Dim acBlkTblRec As BlockTableRecord
                    acBlkTblRec = acTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForRead)

                    For Each oid As ObjectId In acBlkTblRec

                        Dim ent As DBObject = acTrans.GetObject(oid, OpenMode.ForRead)
                        If TypeOf ent Is BlockReference Then
                            Dim acBlkRef As BlockReference = CType(ent, BlockReference)
                            If (acBlkRef.Name.ToUpper() = "PORT") Then

                                Dim atCol As AttributeCollection = acBlkRef.AttributeCollection
                                Dim attoid As ObjectId

                                For i = 0 To atCol.Count - 1
                                    attoid = atCol(i)
                                    Dim attref As AttributeReference = acTrans.GetObject(attoid, OpenMode.ForRead)
                                    If (attref.Tag = "PORT_NAME") Then
                                        Dim k As Integer
                                        For k = 0 To DataGridViewPorts.Rows.Count - 1
                                            If acBlkRef.Handle.Value = DataGridViewPorts.Rows(k).Tag Then
                                                Call SaveDualPortName(acTrans, attref, DataGridViewPorts.Rows(k).Cells(1).Value, DataGridViewPorts.Rows(k).Cells(2).Value)

                                            End If
                                        Next
                                    End If
                                Next
                            End If

                        End If

                    Next
                    acTrans.Commit()

                Catch oException As Autodesk.AutoCAD.Runtime.Exception
                    acTrans.Abort()
                End Try

            End Using
        End Using
    End Sub
    ''' <summary>
    ''' Sets the attribute's text from the two names and the checkbox state and stores both names
    ''' with a display code as DualPortName extended data. It needs an open transaction from the
    ''' caller, since the attribute is upgraded to write and a new registered-application record may
    ''' be added to it. Codes: 0 name only, 1 other name only, 2 both, 3 neither.
    ''' </summary>
    Private Sub SaveDualPortName(ByVal otrans As Transaction, ByVal oAttr As AttributeReference, ByVal PortName As String, ByVal OtherName As String)
        ' Grid cells can be Nothing, and Trim below would fail on Nothing, so both names become
        ' empty strings first.
        If PortName Is Nothing Then
            PortName = String.Empty
        End If
        If OtherName Is Nothing Then
            OtherName = String.Empty
        End If
        oAttr.UpgradeOpen()
        oAttr.TextString = String.Empty
        Dim dispaly As Double
        ' With both boxes checked, names "P1" and "A" give "P1(A)"; with an empty or blank other
        ' name the text is just "P1" trimmed, while the single-name branches write the names
        ' untrimmed.
        If chkName.Checked = True And ChkOtherName.Checked = True Then
            If Not OtherName.Trim = String.Empty Then
                oAttr.TextString = PortName & "(" & OtherName & ")"
            Else
                oAttr.TextString = PortName.Trim
            End If
            dispaly = 2
        ElseIf chkName.Checked = True Then
            oAttr.TextString = PortName
            dispaly = 0
        ElseIf ChkOtherName.Checked = True Then
            oAttr.TextString = OtherName
            dispaly = 1
        ElseIf chkName.Checked = False And ChkOtherName.Checked = False Then
            oAttr.TextString = String.Empty
            dispaly = 3
        End If
        ' Layout read back by GetPortNameOfShape: a 1001 application name, the port name and the
        ' other name as two 1000 strings in that order, then the display code as a 1040 real.
        Dim registeredApp As New ResultBuffer
        registeredApp.Add(New TypedValue(1001, "DualPortName"))
        registeredApp.Add(New TypedValue(1000, PortName))
        registeredApp.Add(New TypedValue(1000, OtherName))
        registeredApp.Add(New TypedValue(1040, dispaly))
        'setting xdata to the appName....
        Dim mRegAppTable As RegAppTable
        ' ObjectId.GetObject opens through the top transaction, which is the caller's otrans, so
        ' the table change commits or aborts with it.
        mRegAppTable = acDoc.Database.RegAppTableId.GetObject(OpenMode.ForWrite)
        ' Extended data can only be attached under an application name that is registered in the
        ' drawing, so the DualPortName record is created the first time it is needed.
        If mRegAppTable.Has(registeredApp.AsArray(0).Value) = False Then
            Dim mRegAppTableRcd As RegAppTableRecord
            mRegAppTableRcd = New RegAppTableRecord
            mRegAppTableRcd.Name = registeredApp.AsArray(0).Value
            mRegAppTable.Add(mRegAppTableRcd)
            otrans.AddNewlyCreatedDBObject(mRegAppTableRcd, True)
        End If
        ' Assigning XData replaces any earlier DualPortName group on this attribute with the new
        ' values.
        oAttr.XData = registeredApp
    End Sub
    ''' <summary>
    ''' Fills the grid with one row per PORT reference in model space, and reading also writes:
    ''' GetPortNameOfShape adds missing extended data and resets each attribute's text, and the
    ''' transaction commits those changes.
    ''' </summary>
    Private Sub Readports(ByRef oApplication As String)
        Try
            With DataGridViewPorts
                Dim r As Integer
                Const DEFAULT_COLUMN_HEADER_HEIGHT_SMALL As Int32 = 25
                ' 25 is passed through ChangeDimValueAccordingToDPI with this form before it
                ' becomes the header height.
                .ColumnHeadersHeight = ChangeDimValueAccordingToDPI(DEFAULT_COLUMN_HEADER_HEIGHT_SMALL, Me)
                .AllowUserToAddRows = False
                .AllowUserToDeleteRows = False
                .AllowUserToResizeRows = False
                .AllowUserToOrderColumns = False
                .ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.BottomLeft
                .DefaultCellStyle.Alignment = DataGridViewContentAlignment.BottomLeft
                Dim PortName As String = String.Empty
                Dim OtherName As String = String.Empty
                Dim Display As Integer = 0
                Using acLckDoc As DocumentLock = acDoc.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
                    Using acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction()
                        Try
                            ' Open the Block table record for read
                            Dim acBlkTbl As BlockTable
                            acBlkTbl = acTrans.GetObject(acDoc.Database.BlockTableId, OpenMode.ForRead)
                            Dim acBlkTblRec As BlockTableRecord
                            acBlkTblRec = acTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForRead)

                            For Each oid As ObjectId In acBlkTblRec

                                Dim ent As DBObject = acTrans.GetObject(oid, OpenMode.ForRead)
                                If TypeOf ent Is BlockReference Then
                                    Dim acBlkRef As BlockReference = CType(ent, BlockReference)
                                    If (acBlkRef.Name.ToUpper() = "PORT") Then
                                        ' The row is added before the attributes are read, so a
                                        ' PORT reference without a PORT_NAME attribute still gets
                                        ' a row, but with no names and no Tag.
                                        r = DataGridViewPorts.Rows.Add
                                        Dim atCol As AttributeCollection = acBlkRef.AttributeCollection
                                        Dim attoid As ObjectId
                                        For i = 0 To atCol.Count - 1
                                            attoid = atCol(i)
                                            Dim attref As AttributeReference = acTrans.GetObject(attoid, OpenMode.ForRead)
                                            If (attref.Tag = "PORT_NAME") Then
                                                ' Arguments are passed in the order OtherName,
                                                ' PortName, so this method's OtherName receives the
                                                ' first stored string and lands in column 1,
                                                ' matching the order SaveDualPortName writes and
                                                ' reads them.
                                                PortName = String.Empty
                                                OtherName = String.Empty
                                                Call GetPortNameOfShape(acTrans, attref, OtherName, PortName, Display)
                                                DataGridViewPorts.Rows(r).Cells(0).Value = r
                                                DataGridViewPorts.Rows(r).Cells(1).Value = OtherName
                                                ' The cell Tags keep the loaded names; CellEndEdit
                                                ' compares the edited value with this Tag to detect
                                                ' a change and restores it when the user rejects a
                                                ' duplicate.
                                                DataGridViewPorts.Rows(r).Cells(1).Tag = OtherName
                                                DataGridViewPorts.Rows(r).Cells(2).Value = PortName
                                                DataGridViewPorts.Rows(r).Cells(2).Tag = PortName
                                                DataGridViewPorts.Rows(r).Cells(6).ToolTipText = resManager.GetString("DeletePort")
                                                DataGridViewPorts.Rows(r).Tag = acBlkRef.Handle.Value
                                            End If
                                        Next
                                    End If
                                End If
                            Next
                            acTrans.Commit()
                        Catch oException As Autodesk.AutoCAD.Runtime.Exception
                            MsgBox(oException.Message)
                            acTrans.Abort()
                        End Try
                    End Using
                End Using
                ' Display holds only the code of the last port read, so that port sets both
                ' checkboxes; with no ports it stays 0 and only the name box is checked, and an
                ' unknown code checks both.
                If Display = 0 Then
                    chkName.Checked = True
                    ChkOtherName.Checked = False
                ElseIf Display = 1 Then
                    chkName.Checked = False
                    ChkOtherName.Checked = True
                ElseIf Display = 2 Then
                    chkName.Checked = True
                    ChkOtherName.Checked = True
                ElseIf Display = 3 Then
                    chkName.Checked = False
                    ChkOtherName.Checked = False
                Else
                    chkName.Checked = True
                    ChkOtherName.Checked = True
                End If

            End With


        Catch oException As Autodesk.AutoCAD.Runtime.Exception
        End Try

    End Sub
    ''' <summary>
    ''' Reads a port attribute's DualPortName extended data into the ByRef names and display code,
    ''' creating that data when it is missing, then rewrites the attribute text from them. An
    ''' AutoCAD error is shown in a message box, leaving the ByRef values as the caller passed them.
    ''' </summary>
    Private Sub GetPortNameOfShape(ByVal oTrans As Transaction, ByVal oattref As AttributeReference, ByRef PortName As String, ByRef OtherName As String, ByRef Display As Double)
        Try
            ' Opened for write up front because both branches end by changing the attribute text.
            oattref.UpgradeOpen()
            Dim resbuff As ResultBuffer = oattref.GetXDataForApplication("DualPortName")
            If (Not resbuff Is Nothing) Then

                Dim index As Integer = 0

                ' The first 1000 value becomes PortName and any later 1000 value overwrites
                ' OtherName; the 1040 value sets Display.
                For Each resbuf As TypedValue In resbuff
                    If (resbuf.TypeCode = 1000) Then
                        If index = 0 Then
                            PortName = resbuf.Value
                        Else
                            OtherName = resbuf.Value
                        End If
                        index = index + 1
                    End If
                    If (resbuf.TypeCode = 1040) Then
                        Display = resbuf.Value
                    End If
                Next
            Else
                ' Without stored data, the current text is taken as the port name, the other name
                ' is empty and the code comes from the checkboxes; e.g. text "P3" with both boxes
                ' checked stores P3, an empty string and 2, and the text stays "P3".
                If chkName.Checked = True And ChkOtherName.Checked = True Then
                    Display = 2
                ElseIf chkName.Checked = True Then
                    Display = 0
                ElseIf ChkOtherName.Checked = True Then
                    Display = 1
                ElseIf chkName.Checked = False And ChkOtherName.Checked = False Then
                    Display = 3
                End If
                resbuff = New ResultBuffer
                resbuff.Add(New TypedValue(1001, "DualPortName"))
                resbuff.Add(New TypedValue(1000, oattref.TextString))
                resbuff.Add(New TypedValue(1000, String.Empty))
                resbuff.Add(New TypedValue(1040, Display))
                Dim mRegAppTable As RegAppTable
                mRegAppTable = acDoc.Database.RegAppTableId.GetObject(OpenMode.ForWrite)
                If mRegAppTable.Has(resbuff.AsArray(0).Value) = False Then
                    Dim mRegAppTableRcd As RegAppTableRecord
                    mRegAppTableRcd = New RegAppTableRecord
                    mRegAppTableRcd.Name = resbuff.AsArray(0).Value
                    mRegAppTable.Add(mRegAppTableRcd)
                    oTrans.AddNewlyCreatedDBObject(mRegAppTableRcd, True)
                End If
                oattref.XData = resbuff
                PortName = oattref.TextString
                OtherName = String.Empty
            End If
            ' The same text formatting as SaveDualPortName but driven by the stored code, so each
            ' attribute shows what its own data says rather than the current checkboxes.
            oattref.TextString = String.Empty
            If Display = 0 Then
                oattref.TextString = PortName
            ElseIf Display = 1 Then
                oattref.TextString = OtherName
            ElseIf Display = 2 Then
                If Not OtherName.Trim = String.Empty Then
                    oattref.TextString = PortName & "(" & OtherName & ")"
                Else
                    oattref.TextString = PortName
                End If
            Else
                oattref.TextString = String.Empty
            End If
        Catch oException As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(oException.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Waiting for pending finalizers before collecting lets objects freed by those finalizers be
    ''' reclaimed in the same collection.
    ''' </summary>
    Private Sub ReleasesMemory()
        Try
            GC.WaitForPendingFinalizers()
            GC.Collect()
        Catch oException As Autodesk.AutoCAD.Runtime.Exception
        End Try
    End Sub
    ''' <summary>
    ''' Gives the distance to the infinite line through both points, not to the segment, as the
    ''' cross product divided by the segment length: point (0,1) with line (0,0)-(2,0) gives
    ''' |(2)(-1) - 0| / 2 = 1. If both end points coincide, numerator and denominator are both 0 and
    ''' the result is NaN rather than an error.
    ''' </summary>
    Function DistanceFromPointToLine(ByVal X As Double, ByVal Y As Double, ByVal X1 As Double, ByVal Y1 As Double, ByVal X2 As Double, ByVal Y2 As Double) As Double
        ' return distance from the point (X, Y) to the line defined by end points (x1, y1) and (x2, y2)

        'need not be a unit vector for the formula.
        Dim Numerator As Double = (X2 - X1) * (Y1 - Y) - (X1 - X) * (Y2 - Y1)
        Dim Denominator As Double = Math.Sqrt(((X2 - X1) * (X2 - X1)) + ((Y2 - Y1) * (Y2 - Y1)))
        Return Math.Abs(Numerator / Denominator)
    End Function


    ''' <summary>
    ''' Whatever cell was edited, column 1 is validated: a blank name shows a message and returns
    ''' without saving, and a name changed from its loaded Tag (case-insensitively) is counted
    ''' against every row. The count includes the edited row itself, so more than one means another
    ''' row has the name; answering No restores the Tag and skips the save, otherwise all rows are
    ''' written through SavePortName.
    ''' </summary>
    Private Sub DataGridViewPorts_CellEndEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DataGridViewPorts.CellEndEdit
        If DataGridViewPorts.Rows(e.RowIndex).Cells(1).Value Is Nothing Then
            Call MsgBox(resManager.GetString("PortNameCanNotBeBlank"), MsgBoxStyle.OkOnly, msgboxCap)
            Exit Sub
        ElseIf DataGridViewPorts.Rows(e.RowIndex).Cells(1).Value.ToString.Trim = String.Empty Then
            Call MsgBox(resManager.GetString("PortNameCanNotBeBlank"), MsgBoxStyle.OkOnly, msgboxCap)
            Exit Sub
        ElseIf DataGridViewPorts.Rows(e.RowIndex).Cells(1).Value.ToString.ToUpper <> Convert.ToString(DataGridViewPorts.Rows(e.RowIndex).Cells(1).Tag).ToUpper Then
            Dim countName As Integer = 0
            For i = 0 To DataGridViewPorts.RowCount - 1
                If DataGridViewPorts.Rows(i).Visible AndAlso DataGridViewPorts.Rows(e.RowIndex).Cells(1).Value = Convert.ToString(DataGridViewPorts.Rows(i).Cells(1).Value) Then
                    countName = countName + 1
                End If
            Next
            If countName > 1 Then
                Dim val = MsgBox(resManager.GetString("PortName") & " " & DataGridViewPorts.Rows(e.RowIndex).Cells(1).Value & " " & _
                                 resManager.GetString("AlreadyExist") & vbNewLine & _
                                 resManager.GetString("AreYouSureYouToUseTheSameName"), MsgBoxStyle.YesNo, msgboxCap)
                If val = MsgBoxResult.No Then
                    DataGridViewPorts.Rows(e.RowIndex).Cells(1).Value = DataGridViewPorts.Rows(e.RowIndex).Cells(1).Tag
                    Exit Sub
                End If
            End If
        End If
        Call SavePortName()
    End Sub
    Private Sub DataGridViewPorts_CellMouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles DataGridViewPorts.CellMouseClick
        Try
            If DataGridViewPorts.Rows.Count > 0 Then
                ' Passing True selects the whole cell text, so a single click starts editing with
                ' the old value ready to be replaced.
                DataGridViewPorts.BeginEdit(True)
            End If
        Catch oException As Autodesk.AutoCAD.Runtime.Exception

        End Try
    End Sub
    Private Sub DataGridViewPorts_CellContentClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DataGridViewPorts.CellContentClick
        ' RowIndex is -1 for the header row, so only clicks on a data row's delete cell ask for
        ' confirmation.
        If e.ColumnIndex = 6 And e.RowIndex >= 0 Then
            Dim result As MsgBoxResult
            result = MsgBox(resManager.GetString("AreYouSureToDeletePort"), MsgBoxStyle.YesNo, msgboxCap)
            If result = MsgBoxResult.Yes Then
                ' The row Tag holds the block handle value stored by Readports, which identifies
                ' the port to DeletePortName.
                Dim ParentHandle As Long = DataGridViewPorts.Rows(e.RowIndex).Tag
                Call DeletePortName(ParentHandle)
                ' The row is hidden rather than removed, so the other rows keep their indexes and
                ' the numbers in column 0.
                DataGridViewPorts.Rows(e.RowIndex).Visible = False
            End If
        End If
    End Sub
End Class

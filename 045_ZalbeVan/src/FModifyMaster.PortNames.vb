Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices


Partial Class FModifyMaster
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Pushes every grid row back into the drawing and returns True unless an AutoCAD exception
    ''' escapes the outer loop. Each row opens its own locked transaction and scans all of model
    ''' space for the PORT block whose handle matches the row, so the work grows with rows times
    ''' entities. A failure inside one row's pass aborts only that row's changes, and the loop moves
    ''' on to the next row.
    ''' </summary>
    Private Function SavePortName() As Boolean
        Try
            Dim m As Integer
            Dim n As Integer
            For m = 0 To DataGridViewPorts.RowCount - 1
                ' The lock and transaction are created per row, so each row commits or rolls back
                ' on its own.
                Using docLock = acDoc.LockDocument,
                    trans = acDoc.Database.TransactionManager.StartTransaction
                    Try
                        Dim table As BlockTable,
                         record As BlockTableRecord
                        table = trans.GetObject(acDoc.Database.BlockTableId, OpenMode.ForRead)
                        record = trans.GetObject(table(BlockTableRecord.ModelSpace), OpenMode.ForRead)
                        Dim block As BlockTableRecordEnumerator = record.GetEnumerator()
                        While block.MoveNext()
                            Dim acDbObject As DBObject = trans.GetObject(block.Current, OpenMode.ForRead)
                            If TypeOf acDbObject Is BlockReference Then
                                Dim acBlkRef As BlockReference = acDbObject
                                ' The block name is compared in upper case, so "Port" and "port"
                                ' also match, while the attribute tags below are matched as
                                ' written except FREE1 and FREE2.
                                If acBlkRef.Name.ToUpper() = "PORT" Then
                                    Dim acAttCol As AttributeCollection = acBlkRef.AttributeCollection
                                    For n = 0 To acAttCol.Count - 1
                                        Dim acAttRef As AttributeReference = trans.GetObject(acAttCol(n), OpenMode.ForRead)
                                        If acAttRef.Tag = "PORT_NAME" Then
                                            ' The row Tag holds the handle value stored by
                                            ' Readports, which ties this row to exactly one block
                                            ' reference.
                                            If acBlkRef.Handle.Value = DataGridViewPorts.Rows(m).Tag Then
                                                ' Column 1 is passed as the first name and column 2
                                                ' as the second, the same order in which Readports
                                                ' filled them from the XData.
                                                SaveDualPortName(trans, acAttRef, DataGridViewPorts.Rows(m).Cells(1).Value, DataGridViewPorts.Rows(m).Cells(2).Value)
                                            End If
                                        ElseIf acAttRef.Tag = "PORT_TYPE" Then
                                            ' PORT_TYPE is only touched when column 5 has a value;
                                            ' otherwise the attribute keeps its current text.
                                            If acBlkRef.Handle.Value = DataGridViewPorts.Rows(m).Tag AndAlso DataGridViewPorts.Rows(m).Cells(5).Value IsNot Nothing Then
                                                acAttRef.UpgradeOpen()
                                                ' An "Electrical" entry in column 3 clears the type
                                                ' whatever column 5 says; otherwise the first
                                                ' PortType item gives "INT" and any other choice
                                                ' gives "EXT".
                                                If DataGridViewPorts.Rows(m).Cells(3).Value = resManager.GetString("Electrical") Then
                                                    acAttRef.TextString = ""
                                                ElseIf DataGridViewPorts.Rows(m).Cells(5).Value = PortType.Items(0) Then
                                                    acAttRef.TextString = "INT"
                                                Else
                                                    acAttRef.TextString = "EXT"
                                                End If
                                            End If
                                        ElseIf acAttRef.Tag.ToUpper = "FREE2" Then
                                            ' FREE2 takes column 4, but it is blanked for
                                            ' electrical ports, just as PORT_TYPE is.
                                            If acBlkRef.Handle.Value = DataGridViewPorts.Rows(m).Tag AndAlso DataGridViewPorts.Rows(m).Cells(4).Value IsNot Nothing Then
                                                acAttRef.UpgradeOpen()
                                                If DataGridViewPorts.Rows(m).Cells(3).Value = resManager.GetString("Electrical") Then
                                                    acAttRef.TextString = ""
                                                Else
                                                    acAttRef.TextString = DataGridViewPorts.Rows(m).Cells(4).Value
                                                End If
                                            End If
                                        ElseIf acAttRef.Tag.ToUpper = "FREE1" Then
                                            ' FREE1 receives column 3 verbatim, so the same cell
                                            ' serves both as the electrical test above and as
                                            ' stored text.
                                            If acBlkRef.Handle.Value = DataGridViewPorts.Rows(m).Tag AndAlso DataGridViewPorts.Rows(m).Cells(3).Value IsNot Nothing Then
                                                acAttRef.UpgradeOpen()
                                                acAttRef.TextString = DataGridViewPorts.Rows(m).Cells(3).Value
                                            End If
                                        End If
                                    Next
                                End If
                            End If
                        End While
                        ' Commit is reached only if the whole model-space scan for this row
                        ' succeeded.
                        trans.Commit()
                    Catch ex As Autodesk.AutoCAD.Runtime.Exception
                        MsgBox(ex.Message)
                        trans.Abort()
                    End Try
                End Using
            Next
            SavePortName = True
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            SavePortName = False
        End Try
    End Function

    ''' <summary>
    ''' Rewrites the visible PORT_NAME text of every listed port from the current checkbox state in
    ''' a single transaction, reusing the names held in columns 1 and 2.
    ''' </summary>
    Private Sub DiplayDualPortName()
        Using docLock = acDoc.LockDocument(),
            trans = acDoc.Database.TransactionManager.StartTransaction
            Try
                Dim table As BlockTable,
                    record As BlockTableRecord
                table = trans.GetObject(acDoc.Database.BlockTableId, OpenMode.ForRead)
                record = trans.GetObject(table(BlockTableRecord.ModelSpace), OpenMode.ForRead)
                Dim block As BlockTableRecordEnumerator = record.GetEnumerator()
                While block.MoveNext()
                    Dim acDbObject As DBObject = trans.GetObject(block.Current, OpenMode.ForRead)
                    If TypeOf acDbObject Is BlockReference Then
                        Dim acBlkRef As BlockReference = acDbObject
                        If acBlkRef.Name.ToUpper() = "PORT" Then
                            Dim acAttCol As AttributeCollection = acBlkRef.AttributeCollection
                            For n As Integer = 0 To acAttCol.Count - 1
                                Dim acAttRef As AttributeReference = trans.GetObject(acAttCol(n), OpenMode.ForRead)
                                If acAttRef.Tag = "PORT_NAME" Then
                                    ' Every grid row is checked against this block, so a block
                                    ' whose handle appears in no row is left unchanged.
                                    For m As Integer = 0 To DataGridViewPorts.Rows.Count - 1
                                        If acBlkRef.Handle.Value = DataGridViewPorts.Rows(m).Tag Then
                                            Call SaveDualPortName(trans, acAttRef, DataGridViewPorts.Rows(m).Cells(1).Value, DataGridViewPorts.Rows(m).Cells(2).Value)
                                        End If
                                    Next
                                End If
                            Next

                        End If
                    End If
                End While
                trans.Commit()
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                trans.Abort()
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' Builds the visible attribute text from the two names and the checkboxes, then stores both
    ''' names and the display mode as XData under "DualPortName". The caller must supply an active
    ''' transaction on a locked document, because the attribute is upgraded and the RegAppTable is
    ''' opened for write. Display codes: 0 first name only, 1 second name only, 2 both, 3 neither.
    ''' Example: "P1" and "IN" with both boxes ticked gives "P1(IN)"; with a blank second name it
    ''' gives "P1".
    ''' </summary>
    Private Sub SaveDualPortName(otrans As Transaction, oAttr As AttributeReference, PortName As String, OtherName As String)
        Dim Display As Double
        ' Cells that were never filled arrive as Nothing; turning them into empty strings keeps
        ' the Trim and concatenation below from throwing.
        If PortName Is Nothing Then
            PortName = String.Empty
        End If
        If OtherName Is Nothing Then
            OtherName = String.Empty
        End If
        oAttr.UpgradeOpen()
        oAttr.TextString = String.Empty
        If (chkName.Checked = True And ChkOtherName.Checked = True) Then
            If OtherName.Trim <> String.Empty Then
                oAttr.TextString = PortName & "(" & OtherName & ")"
            Else
                oAttr.TextString = PortName.Trim()
            End If
            Display = 2
        ElseIf chkName.Checked = True Then
            oAttr.TextString = PortName
            Display = 0
        ElseIf ChkOtherName.Checked = True Then
            oAttr.TextString = OtherName
            Display = 1
        ElseIf chkName.Checked = False And ChkOtherName.Checked = False Then
            oAttr.TextString = String.Empty
            Display = 3
        End If
        Dim ocoll As ResultBuffer = New ResultBuffer()
        ' Group codes: 1001 names the application, each 1000 holds a string (first name, then
        ' second), and 1040 holds the mode as a real number.
        ocoll.Add(New TypedValue(1001, "DualPortName"))
        ocoll.Add(New TypedValue(1000, PortName))
        ocoll.Add(New TypedValue(1000, OtherName))
        ocoll.Add(New TypedValue(1040, Display))
        ' XData can only be attached under a registered application name, so the name is added to
        ' the RegAppTable the first time it is needed.
        Dim rgTable As RegAppTable = acDoc.Database.RegAppTableId.GetObject(OpenMode.ForWrite)
        If rgTable.Has(ocoll.AsArray()(0).Value) = False Then
            Dim rgTableRec As RegAppTableRecord = New RegAppTableRecord()
            rgTableRec.Name = ocoll.AsArray()(0).Value
            rgTable.Add(rgTableRec)
            otrans.AddNewlyCreatedDBObject(rgTableRec, True)
        End If
        ' Assigning XData replaces any earlier "DualPortName" group on this attribute, so the
        ' stored names always match the last save.
        oAttr.XData = ocoll
        ocoll.Dispose()
    End Sub

    ''' <summary>
    ''' Sets up the grid and adds one row for each PORT block in model space. It fills the name
    ''' columns from each block's XData, creating that XData when it is missing, and stores the
    ''' block handle in the row Tag. It then ticks the checkboxes according to the display mode that
    ''' was read last.
    ''' </summary>
    Private Sub Readports(ByRef oApplication As String)
        Try
            Dim oInserter As ObvaRia.SymbolProperty = New ObvaRia.SymbolProperty(acDoc)
            With Me.DataGridViewPorts
                .ColumnHeadersHeight = ChangeDimValueAccordingToDPI(25, Me)
                .AllowUserToAddRows = False
                .AllowUserToDeleteRows = False
                .AllowUserToResizeRows = False
                .AllowUserToOrderColumns = False
                .ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.BottomLeft
                .DefaultCellStyle.Alignment = DataGridViewContentAlignment.BottomLeft
            End With

            Dim newRowIndex As Integer,
           sPortName As String = String.Empty,
           PortOtherName As String = String.Empty
            ' Stays 0 when no port is found, which leaves only chkName ticked below.
            Dim DisplayOThers As Integer = 0

            Using docLock = acDoc.LockDocument,
            trans = acDoc.Database.TransactionManager.StartTransaction
                Try
                    Dim table As BlockTable,
                        record As BlockTableRecord
                    table = trans.GetObject(acDoc.Database.BlockTableId, OpenMode.ForRead)
                    record = trans.GetObject(table(BlockTableRecord.ModelSpace), OpenMode.ForRead)
                    Dim block As BlockTableRecordEnumerator = record.GetEnumerator()
                    While block.MoveNext()
                        Dim acDbObject As DBObject = trans.GetObject(block.Current, OpenMode.ForRead)
                        If TypeOf acDbObject Is BlockReference Then
                            Dim acBlkRef As BlockReference = acDbObject
                            If acBlkRef.Name.ToUpper() = "PORT" Then
                                ' The row is added before any attribute is read, so a PORT block
                                ' without a PORT_NAME attribute still gets a row, with empty cells
                                ' and no handle in its Tag.
                                newRowIndex = DataGridViewPorts.Rows.Add()
                                Dim acAttCol As AttributeCollection = acBlkRef.AttributeCollection
                                For n As Integer = 0 To acAttCol.Count - 1
                                    Dim acAttRef As AttributeReference = trans.GetObject(acAttCol(n), OpenMode.ForRead)
                                    If acAttRef.Tag = "PORT_NAME" Then
                                        ' This call may write XData and rewrite the attribute
                                        ' text, which is why the transaction is committed even
                                        ' though this pass mainly reads. Its first output goes
                                        ' into PortOtherName and column 1, its second into
                                        ' sPortName and column 2.
                                        GetPortNameOfShape(trans, acAttRef, PortOtherName, sPortName, DisplayOThers)
                                        DataGridViewPorts.Rows(newRowIndex).Cells(0).Value = newRowIndex
                                        DataGridViewPorts.Rows(newRowIndex).Cells(1).Value = PortOtherName
                                        ' The cell Tags keep the loaded names so CellEndEdit can
                                        ' tell whether a name really changed.
                                        DataGridViewPorts.Rows(newRowIndex).Cells(1).Tag = PortOtherName
                                        DataGridViewPorts.Rows(newRowIndex).Cells(2).Value = sPortName
                                        DataGridViewPorts.Rows(newRowIndex).Cells(2).Tag = sPortName
                                        DataGridViewPorts.Rows(newRowIndex).Cells(6).ToolTipText = resManager.GetString("DeletePort")
                                        ' The handle value is the key used by SavePortName,
                                        ' DiplayDualPortName and deletion to find this row's block
                                        ' again.
                                        DataGridViewPorts.Rows(newRowIndex).Tag = acBlkRef.Handle.Value
                                    End If
                                Next
                            End If
                        End If
                    End While
                    trans.Commit()
                Catch ex As Autodesk.AutoCAD.Runtime.Exception
                    ' Rows added before the error stay in the grid even though their drawing
                    ' changes are rolled back.
                    MsgBox(ex.Message)
                    trans.Abort()
                End Try
            End Using

            ' DisplayOThers holds the mode of the last port read, so one stored mode sets the
            ' checkboxes for the whole drawing.
            If DisplayOThers = 0 Then
                Me.chkName.Checked = True
                Me.ChkOtherName.Checked = False
            ElseIf DisplayOThers = 1 Then
                Me.chkName.Checked = False
                Me.ChkOtherName.Checked = True
            ElseIf DisplayOThers = 2 Then
                Me.chkName.Checked = True
                Me.ChkOtherName.Checked = True
            ElseIf DisplayOThers = 3 Then
                Me.chkName.Checked = False
                Me.ChkOtherName.Checked = False
            Else
                Me.chkName.Checked = True
                Me.ChkOtherName.Checked = True
            End If

        Catch ex As Autodesk.AutoCAD.Runtime.Exception

        End Try
    End Sub

    ''' <summary>
    ''' Reads a port's first name, second name and display mode from its "DualPortName" XData. When
    ''' no XData exists, it seeds XData with the current text as the first name, an empty second
    ''' name and a mode taken from the checkboxes. Either way it then redraws the attribute text for
    ''' that mode. Example: text "A1", no XData, both boxes ticked gives XData ("A1", "", 2) and the
    ''' text stays "A1". An AutoCAD exception is passed on to Readports, which shows it; any other
    ''' is swallowed.
    ''' </summary>
    Private Sub GetPortNameOfShape(oTrans As Transaction, oattref As AttributeReference, ByRef PortName As String, ByRef OtherName As String, ByRef Display As Double)
        Try
            ' Upgraded up front because both branches may write to the attribute.
            oattref.UpgradeOpen()
            Dim squeryBuffer As ResultBuffer = oattref.GetXDataForApplication("DualPortName")
            If squeryBuffer IsNot Nothing Then
                Dim Index As Integer = 0
                For Each buf As TypedValue In squeryBuffer
                    If buf.TypeCode = 1000 Then
                        ' The first 1000 string is the first name; every later one overwrites the
                        ' second name, so with extra strings the last one wins.
                        If Index = 0 Then
                            PortName = buf.Value
                        Else
                            OtherName = buf.Value
                        End If
                        Index += 1
                    End If
                    If buf.TypeCode = 1040 Then
                        Display = buf.Value
                    End If
                Next
            Else
                If (chkName.Checked = True And ChkOtherName.Checked = True) Then
                    Display = 2
                ElseIf chkName.Checked = True Then
                    Display = 0
                ElseIf ChkOtherName.Checked = True Then
                    Display = 1
                ElseIf chkName.Checked = False And ChkOtherName.Checked = False Then
                    Display = 3
                End If
                squeryBuffer = New ResultBuffer()
                squeryBuffer.Add(New TypedValue(1001, "DualPortName"))
                squeryBuffer.Add(New TypedValue(1000, oattref.TextString))
                squeryBuffer.Add(New TypedValue(1000, String.Empty))
                squeryBuffer.Add(New TypedValue(1040, Display))
                Dim rgTable As RegAppTable = acDoc.Database.RegAppTableId.GetObject(OpenMode.ForWrite)
                If rgTable.Has(squeryBuffer.AsArray()(0).Value) = False Then
                    Dim rgTableRec As RegAppTableRecord = New RegAppTableRecord()
                    rgTableRec.Name = squeryBuffer.AsArray()(0).Value
                    rgTable.Add(rgTableRec)
                    oTrans.AddNewlyCreatedDBObject(rgTableRec, True)
                End If
                oattref.XData = squeryBuffer
                PortName = oattref.TextString
                OtherName = String.Empty
            End If
            squeryBuffer.Dispose()
            ' The text is cleared first so that each mode below starts from empty.
            oattref.TextString = String.Empty
            If Display = 0 Then
                oattref.TextString = PortName
            ElseIf Display = 1 Then
                oattref.TextString = OtherName
            ElseIf Display = 2 Then
                If OtherName.Trim <> String.Empty Then
                    oattref.TextString = PortName & "(" & OtherName & ")"
                Else
                    oattref.TextString = PortName
                End If
            Else
                oattref.TextString = String.Empty
            End If
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Throw
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Waits for pending finalizers, then forces a full garbage collection; any AutoCAD exception
    ''' is ignored.
    ''' </summary>
    Private Sub ReleasesMemory()
        Try
            GC.WaitForPendingFinalizers()
            GC.Collect()
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
        End Try
    End Sub

    ''' <summary>
    ''' Returns the perpendicular distance from (X, Y) to the infinite line through (X1, Y1) and
    ''' (X2, Y2), as the cross product divided by the segment length. Example: point (0, 1) and line
    ''' (0, 0) to (2, 0) gives S = -2 and L = 2, so the result is 1. If both line points are the
    ''' same, L is 0 and the result is NaN.
    ''' </summary>
    Function DistanceFromPointToLine(ByVal X As Double, ByVal Y As Double, _
    ByVal X1 As Double, ByVal Y1 As Double, ByVal X2 As Double, ByVal Y2 As Double) As Double
        Dim S, L, D As Double
        S = (X2 - X1) * (Y1 - Y) - (X1 - X) * (Y2 - Y1)
        L = Math.Sqrt((X2 - X1) * (X2 - X1) + (Y2 - Y1) * (Y2 - Y1))
        D = S / L
        Return Math.Abs(D)
    End Function

    ''' <summary>
    ''' Runs after an edit in any column, but always checks column 1. A blank name stops the handler
    ''' with a message and nothing is saved. Otherwise, every row is written back through
    ''' SavePortName.
    ''' </summary>
    Private Sub DataGridViewPorts_CellEndEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DataGridViewPorts.CellEndEdit
        If DataGridViewPorts.Rows(e.RowIndex).Cells(1).Value Is Nothing Then
            MsgBox(resManager.GetString("PortNameCanNotBeBlank"), MsgBoxStyle.OkOnly, msgboxCap)
            Return
        End If
        If DataGridViewPorts.Rows(e.RowIndex).Cells(1).Value.ToString.Trim() = String.Empty Then
            MsgBox(resManager.GetString("PortNameCanNotBeBlank"), MsgBoxStyle.OkOnly, msgboxCap)
            Return
        End If
        ' The comparison is in upper case, so a change such as "p1" to "P1" skips the duplicate
        ' check.
        If DataGridViewPorts.Rows(e.RowIndex).Cells(1).Value.ToString.ToUpper() <> Convert.ToString(DataGridViewPorts.Rows(e.RowIndex).Cells(1).Tag).ToUpper() Then
            Dim nCount As Integer = 0
            For i As Integer = 0 To DataGridViewPorts.RowCount - 1
                ' The edited row counts itself, so a count above 1 means another row holds the
                ' same name. Hidden rows of deleted ports are not counted, and this comparison is
                ' case-sensitive.
                If DataGridViewPorts.Rows(i).Visible AndAlso DataGridViewPorts.Rows(e.RowIndex).Cells(1).Value = Convert.ToString(DataGridViewPorts.Rows(i).Cells(1).Value) Then
                    nCount += 1
                End If
            Next
            If nCount > 1 Then
                If (MsgBox(resManager.GetString("PortName") + " " & DataGridViewPorts.Rows(e.RowIndex).Cells(1).Value & " " & resManager.GetString("AlreadyExist") & vbCrLf & resManager.GetString("AreYouSureYouToUseTheSameName"), MsgBoxStyle.YesNo, msgboxCap) = vbNo) Then
                    ' Declining restores the name loaded from the drawing, since the cell Tag is
                    ' never updated after a save.
                    DataGridViewPorts.Rows(e.RowIndex).Cells(1).Value = DataGridViewPorts.Rows(e.RowIndex).Cells(1).Tag
                    Return
                End If
            End If
        End If
        SavePortName()
    End Sub

    ''' <summary>
    ''' Enters edit mode on a single click, so a cell can be typed into without a second click.
    ''' </summary>
    Private Sub DataGridViewPorts_CellMouseClick(sender As Object, e As DataGridViewCellMouseEventArgs) Handles DataGridViewPorts.CellMouseClick
        Try
            If (DataGridViewPorts.Rows.Count > 0) Then
                DataGridViewPorts.BeginEdit(True)
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Column 6 holds the delete button; e.RowIndex of at least 0 excludes the header row.
    ''' </summary>
    Private Sub DataGridViewPorts_CellContentClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DataGridViewPorts.CellContentClick
        If (e.ColumnIndex = 6 And e.RowIndex >= 0) Then
            If MsgBox(resManager.GetString("AreYouSureToDeletePort"), MsgBoxStyle.YesNo, msgboxCap) = MsgBoxResult.Yes Then
                Dim nPortID As Long = DataGridViewPorts.Rows(e.RowIndex).Tag
                DeletePortName(nPortID)
                ' The row is hidden rather than removed, so row indexes and the numbers in column
                ' 0 stay the same, and SavePortName still visits this row.
                DataGridViewPorts.Rows(e.RowIndex).Visible = False
            End If
        End If
    End Sub
End Class

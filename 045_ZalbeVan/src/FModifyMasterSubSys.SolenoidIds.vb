Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports System.Math
Imports HyDrawCAD_Common
Imports HyDrawCAD2024_Utility
Imports System.Runtime.InteropServices
Imports VestLocalization
Imports System.ComponentModel
Imports System.Drawing.Drawing2D
Imports HyDrawCAD_BuildSymbol
Imports Autodesk.AutoCAD.Runtime

Partial Class FModifyMasterSubSys
    Inherits System.Windows.Forms.Form

#Region "Varaibles"
#End Region

    ''' <summary>
    ''' Erases the first model-space block reference whose handle equals PortNameHandle; if none
    ''' matches, the commit changes nothing. Any exception aborts the transaction, so nothing is
    ''' erased.
    ''' </summary>
    Private Sub DeletePortName(PortNameHandle As Long)
        Dim acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction()
        Dim docLock As DocumentLock = acDoc.LockDocument()
        Try
            Dim bt As BlockTable = DirectCast(acTrans.GetObject(acDoc.Database.BlockTableId, OpenMode.ForRead), BlockTable)
            Dim moveOp As BlockTableRecordEnumerator = DirectCast(acTrans.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForWrite), BlockTableRecord).GetEnumerator()

            While moveOp.MoveNext()
                Dim oDbObj As DBObject = acTrans.GetObject(moveOp.Current, OpenMode.ForRead)

                If TypeOf oDbObj Is BlockReference Then
                    Dim oBRef As BlockReference = CType(oDbObj, BlockReference)

                    ' Handle.Value is a Long, so comparing the two decimal strings gives the same
                    ' result as comparing the numbers.
                    If oBRef.Handle.Value.ToString = PortNameHandle.ToString Then
                        ' The reference was opened ForRead while scanning, and Erase needs write
                        ' access.
                        oBRef.UpgradeOpen()
                        oBRef.Erase()
                        Exit While
                    End If
                End If
            End While

            acTrans.Commit()
        Catch ex As Exception
            acTrans.Abort()
        Finally
            ' Runs after both commit and abort, so the screen is refreshed and the lock is
            ' released even on failure.
            acDoc.Editor.UpdateScreen()
            docLock.Dispose()
            acTrans.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Row index -1 is the header, so only data cells in column 6 get the delete icon. The default
    ''' cell is painted first, the icon is drawn 7 px right and 3 px down from the cell's corner,
    ''' and Handled stops the grid from painting over it.
    ''' </summary>
    Private Sub DataGridViewPorts_CellPainting(sender As Object, e As DataGridViewCellPaintingEventArgs) Handles DataGridViewPorts.CellPainting
        If e.ColumnIndex = 6 And e.RowIndex >= 0 Then
            e.Paint(e.CellBounds, DataGridViewPaintParts.All)

            e.Graphics.DrawImage(My.Resources.DeleteSmall, e.CellBounds.Left + 7, e.CellBounds.Top + 3)

            e.Handled = True
        End If
    End Sub
    ''' <summary>
    ''' Creates a new CBuildSymbol on every click of BtnBluildingBlocks.
    ''' </summary>
    Private Sub BtnOpenBuildSymbol_Click(sender As Object, e As EventArgs) Handles BtnBluildingBlocks.Click
        Dim odata As New CBuildSymbol
        odata.BuildSymbol()
    End Sub
    ''' <summary>
    ''' When the button's Tag equals 1, the side panel is forced shut at width 260 and the toggle is
    ''' disabled. Any other Tag only re-enables the controls and leaves the current collapsed state
    ''' alone.
    ''' </summary>
    Private Sub SetControlState()
        If BtnOpenDrawingWindow.Tag = 1 Then
            butMax.Text = ">>"
            SplitContainer1.Panel2Collapsed = True
            Me.Width = ChangeDimValueAccordingToDPI(260, Me)

            butMax.Enabled = False
            SplitContainer1.Panel2.Enabled = False
        Else
            butMax.Enabled = True
            SplitContainer1.Panel2.Enabled = True
        End If
    End Sub
    ''' <summary>
    ''' PageLoad keeps check-state changes made while the form is filled from redrawing the drawing.
    ''' The regen is followed by a screen update taken under a document lock.
    ''' </summary>
    Private Sub ChkOtherName_CheckedChanged(sender As Object, e As EventArgs) Handles ChkOtherName.CheckedChanged
        If PageLoad Then
            DiplayDualPortName()
            acDoc.Editor.Regen()
            Dim docLock As DocumentLock = acDoc.LockDocument()
            acDoc.Editor.UpdateScreen()
            docLock.Dispose()
        End If
    End Sub
    ''' <summary>
    ''' Same redraw sequence as ChkOtherName, guarded by PageLoad in the same way.
    ''' </summary>
    Private Sub chkName_CheckedChanged(sender As Object, e As EventArgs) Handles chkName.CheckedChanged
        If PageLoad Then
            DiplayDualPortName()
            acDoc.Editor.Regen()
            Dim docLock As DocumentLock = acDoc.LockDocument()
            acDoc.Editor.UpdateScreen()
            docLock.Dispose()
        End If
    End Sub
    ''' <summary>
    ''' The button text stores the panel state: "&gt;&gt;" means collapsed. Expanding sets width
    ''' 493; collapsing sets 270, not the 260 SetControlState uses. The chosen state is saved at
    ''' once so it persists.
    ''' </summary>
    Private Sub butMax_Click(sender As Object, e As EventArgs) Handles butMax.Click
        If butMax.Text = ">>" Then
            butMax.Text = "<<"
            SplitContainer1.Panel2Collapsed = False
            Me.Width = ChangeDimValueAccordingToDPI(493, Me)
            My.Settings.Expanded = True
        Else
            butMax.Text = ">>"
            SplitContainer1.Panel2Collapsed = True
            Me.Width = ChangeDimValueAccordingToDPI(270, Me)
            My.Settings.Expanded = False
        End If
        My.Settings.Save()
    End Sub

    Private Sub butAddUpdateSolInfo_Click(sender As Object, e As EventArgs) Handles butAddUpdateSolInfo.Click
        UpdateSolenoid()
    End Sub
    ''' <summary>
    ''' Extents must be computed before any label is placed, because GetTextLocationForSol reads
    ''' them. Grid row i maps to solenoid number i + 1, and rows with an empty description are
    ''' skipped.
    ''' </summary>
    Private Sub UpdateSolenoid()
        GetBoundingBox()

        For i As Integer = 0 To DataGridViewSolenoid.Rows.Count - 1
            If DataGridViewSolenoid.Rows(i).Cells(1).Value <> "" Then
                Dim SUSName, EUSName As String
                SUSName = String.Empty
                EUSName = String.Empty

                ' The description cell's Tag is passed as the alignment string. New ID labels get
                ' empty naming strings and a show flag of True in their XData.
                Dim idText As Object = AddOrUpdateSolenoidID(i + 1, DataGridViewSolenoid.Rows(i).Cells(1).Value, True, DataGridViewSolenoid.Rows(i).Cells(1).Tag, SUSName, EUSName)

                AddOrUpdateSolenoidFunction(i + 1, DataGridViewSolenoid.Rows(i).Cells(1).Tag)

                ' Records the description just written in the Tag, which the next run then passes
                ' as the alignment string.
                If idText IsNot Nothing Then DataGridViewSolenoid.Rows(i).Cells(1).Tag = DataGridViewSolenoid.Rows(i).Cells(1).Value
            End If
        Next
    End Sub
    ''' <summary>
    ''' Finds the DBText whose XData is registered under "Solenoid{n}ID" and changes only its text,
    ''' keeping its position and XData. If no such text exists, it creates one at the corner given
    ''' by the alignment string. Every exception is swallowed and Nothing is returned; on success
    ''' the label text is returned.
    ''' </summary>
    Private Function AddOrUpdateSolenoidID(ByVal SolIndex As Integer, ByVal Propvalue As String, ByVal show As Boolean, ByVal TextAlignmentPosition As String, ByVal SolUSName As String, ByVal SolEUName As String) As Object
        Dim SolTextEnt As Entity = Nothing
        If TextAlignmentPosition Is Nothing Then TextAlignmentPosition = String.Empty

        Dim mTextSize As Double = oHydSettings.DisplaySolenoidTextSize
        ' The label height unit is 2.5 times the text size; a text size of 2 gives 5.
        Dim GlobalTextHt As Double = mTextSize * 1.5 + mTextSize
        Try
            Dim Prop As String = "Solenoid" & SolIndex & "ID"
            Dim TextLocationX, TextLocationY As Double

            Call GetTextLocationForSol(SolIndex, TextAlignmentPosition, TextLocationX, TextLocationY)
            ' Drops the baseline by half that unit below the corner; with size 2 the text sits 2.5
            ' below the extents corner.
            TextLocationY = TextLocationY - GlobalTextHt / 2

            Using docLock As DocumentLock = acDoc.LockDocument()
                Dim tr As Transaction = acDoc.Database.TransactionManager.StartTransaction
                Try
                    '' Open the Block table record Model space
                    Dim Tfound As Boolean = False
                    Dim DbTxt As DBText = Nothing

                    Dim brt As BlockTable = tr.GetObject(acDoc.Database.BlockTableId, OpenMode.ForRead)

                    Dim btr As BlockTableRecord = tr.GetObject(brt(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
                    btr.GetEnumerator()
                    For Each objId As ObjectId In btr
                        Dim ent As Entity = tr.GetObject(objId, OpenMode.ForRead)

                        If TypeOf ent Is DBText Then
                            DbTxt = CType(ent, DBText)
                            ' Returns Nothing unless the text has XData under this application
                            ' name, and that is the only way a label is recognised.
                            Dim ResultBuf As ResultBuffer = DbTxt.GetXDataForApplication(Prop)
                            If Not ResultBuf Is Nothing Then
                                DbTxt.UpgradeOpen()
                                DbTxt.TextString = Propvalue

                                Tfound = True
                                ' Only the first matching text is updated.
                                Exit For
                            End If
                        End If
                    Next
                    If Not Tfound Then
                        Dim ResultBuf As ResultBuffer
                        DbTxt = New DBText
                        DbTxt.SetDatabaseDefaults()
                        DbTxt.Height = mTextSize
                        DbTxt.Rotation = 0
                        DbTxt.TextString = Propvalue
                        ' ACI color index 2 is yellow.
                        DbTxt.ColorIndex = 2

                        'based on the sol index , aligned the text
                        If SolIndex = 1 Then
                            ' The offset depends on the solenoid index. With a height unit of 5,
                            ' solenoid 1 moves 2.5 right of the corner, solenoid 2 moves 10 left,
                            ' and any other index moves 20 left.
                            TextLocationX = TextLocationX + GlobalTextHt / 2
                        ElseIf SolIndex = 2 Then
                            TextLocationX = TextLocationX - 2 * GlobalTextHt
                        Else
                            TextLocationX = TextLocationX - 4 * GlobalTextHt
                        End If

                        DbTxt.Position = New Point3d(TextLocationX, TextLocationY, 0)

                        ' XData layout: the 1001 application name, then two 1000 strings (the US
                        ' name, then the EU name), then a 1071 32-bit integer holding the show
                        ' flag.
                        ResultBuf = New ResultBuffer
                        ResultBuf.Add(New TypedValue(1001, Prop))
                        ResultBuf.Add(New TypedValue(1000, SolUSName))
                        ResultBuf.Add(New TypedValue(1000, SolEUName))
                        ResultBuf.Add(New TypedValue(1071, If(show, 1, 0)))

                        ' An XData application name must be registered in the RegAppTable before
                        ' XData using it is assigned, or the assignment fails.
                        Dim regAppTbl As RegAppTable = CType(acDoc.Database.RegAppTableId.GetObject(OpenMode.ForWrite), RegAppTable)
                        If Not regAppTbl.Has(Prop) Then
                            Dim regAppTblRec As RegAppTableRecord = New RegAppTableRecord
                            regAppTblRec.Name = Prop
                            regAppTbl.Add(regAppTblRec)
                            ' The new registration record must join the transaction so the commit
                            ' keeps it.
                            tr.AddNewlyCreatedDBObject(regAppTblRec, True)
                        End If

                        DbTxt.XData = ResultBuf
                        btr.AppendEntity(DbTxt)

                        ' The entity is appended to model space first and then registered with the
                        ' transaction, so the commit persists it.
                        tr.AddNewlyCreatedDBObject(DbTxt, True)
                    End If

                    tr.Commit()
                    SolTextEnt = DbTxt
                Catch ex As Exception
                    tr.Abort()
                Finally
                    acDoc.Editor.UpdateScreen()
                    tr.Dispose()
                End Try
            End Using
        Catch ex As Exception
        End Try

        Return SolTextEnt
    End Function

    ''' <summary>
    ''' Builds the union of the geometric extents of all visible model-space entities; the first
    ''' visible entity seeds the values. Worked example: extents (0,0)-(10,5) and (-2,3)-(4,8) give
    ''' min (-2,0) and max (10,8). With no visible entities the arrays keep their previous values.
    ''' An entity without valid extents is passed over.
    ''' </summary>
    Private Sub GetBoundingBox()
        Dim acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction()
        Dim docLock As DocumentLock = acDoc.LockDocument()
        Try
            Dim bt As BlockTable = DirectCast(acTrans.GetObject(acDoc.Database.BlockTableId, OpenMode.ForRead), BlockTable)
            Dim acObj As Entity
            Dim btr As BlockTableRecord = DirectCast(acTrans.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForWrite), BlockTableRecord)

            Dim moveOp As BlockTableRecordEnumerator = btr.GetEnumerator()
            Dim initialize As Boolean = True
            While moveOp.MoveNext()
                Dim objId As ObjectId = moveOp.Current
                acObj = acTrans.GetObject(objId, OpenMode.ForRead)
                If acObj.Visible AndAlso acObj.Bounds.HasValue Then
                    Dim Bounds As Extents3d = acObj.Bounds.Value

                    If initialize Then
                        Me.minBoundryExt(0) = Bounds.MinPoint.X
                        Me.minBoundryExt(1) = Bounds.MinPoint.Y
                        Me.maxBoundryExt(0) = Bounds.MaxPoint.X
                        Me.maxBoundryExt(1) = Bounds.MaxPoint.Y
                        initialize = False
                    Else
                        ' Each axis widens independently, so min and max can come from different
                        ' entities.
                        If Bounds.MinPoint.X <= Me.minBoundryExt(0) Then
                            Me.minBoundryExt(0) = Bounds.MinPoint.X
                        End If
                        If Bounds.MinPoint.Y <= Me.minBoundryExt(1) Then
                            Me.minBoundryExt(1) = Bounds.MinPoint.Y
                        End If
                        If Bounds.MaxPoint.X >= Me.maxBoundryExt(0) Then
                            Me.maxBoundryExt(0) = Bounds.MaxPoint.X
                        End If
                        If Bounds.MaxPoint.Y >= Me.maxBoundryExt(1) Then
                            Me.maxBoundryExt(1) = Bounds.MaxPoint.Y
                        End If
                    End If
                End If
            End While
            acTrans.Commit()
        Catch ex As Exception
            acTrans.Abort()
        Finally
            acDoc.Editor.UpdateScreen()
            docLock.Dispose()
            acTrans.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' Places or updates the function label for a solenoid. Any index other than 2 uses the
    ''' Solenoid1Function name. The baseline is a full height unit below the corner, below the ID
    ''' label's half unit: with size 2, the ID sits 2.5 down and the function label 5 down.
    ''' </summary>
    Private Sub AddOrUpdateSolenoidFunction(SolIndex As Integer, TextAlignmentPosition As String)
        If TextAlignmentPosition Is Nothing Then TextAlignmentPosition = String.Empty

        Dim mTextSize As Double = oHydSettings.DisplaySolenoidTextSize
        Dim GlobalTextHt As Double = mTextSize * 1.5 + mTextSize

        Dim prop As String = "Solenoid1Function"
        If SolIndex = 2 Then prop = "Solenoid2Function"

        Dim TextLocationX, TextLocationY As Double

        Call GetTextLocationForSol(SolIndex, TextAlignmentPosition, TextLocationX, TextLocationY)

        TextLocationY = TextLocationY - GlobalTextHt

        ' Placeholder text, for example "<Solenoid2Function>"; it is used both as the visible text
        ' and as the XData string.
        Dim propval As String = "<" & prop & ">"

        Using docLock As DocumentLock = acDoc.LockDocument()
            Dim tr As Transaction = acDoc.Database.TransactionManager.StartTransaction
            Try
                '' Open the Block table record Model space
                Dim Tfound As Boolean = False

                Dim brt As BlockTable = tr.GetObject(acDoc.Database.BlockTableId, OpenMode.ForRead)

                Dim btr As BlockTableRecord = tr.GetObject(brt(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
                btr.GetEnumerator()
                For Each objId As ObjectId In btr
                    Dim ent As Entity = tr.GetObject(objId, OpenMode.ForRead)

                    If TypeOf ent Is DBText Then
                        Dim DbTxt As DBText = CType(ent, DBText)
                        Dim ResultBuf As ResultBuffer = DbTxt.GetXDataForApplication(prop)
                        If Not ResultBuf Is Nothing Then
                            DbTxt.UpgradeOpen()
                            ' An existing function label is reset to the placeholder, and its
                            ' position is kept.
                            DbTxt.TextString = propval
                            Tfound = True
                            Exit For
                        End If
                    End If
                Next
                If Not Tfound Then
                    Dim DbTxt As DBText = New DBText
                    DbTxt.SetDatabaseDefaults()
                    ' Only two X offsets exist here. Solenoid 1 moves half a unit right and every
                    ' other index moves two units left, matching the ID offsets for solenoids 1
                    ' and 2.
                    If SolIndex = 1 Then
                        TextLocationX = TextLocationX + GlobalTextHt / 2
                    Else
                        TextLocationX = TextLocationX - 2 * GlobalTextHt
                    End If
                    DbTxt.Position = New Point3d(TextLocationX, TextLocationY, 0)
                    DbTxt.Height = mTextSize
                    DbTxt.Rotation = 0
                    DbTxt.TextString = propval
                    DbTxt.ColorIndex = 2

                    Dim ResultBuf As New ResultBuffer
                    ResultBuf.Add(New TypedValue(1001, prop))
                    ResultBuf.Add(New TypedValue(1000, propval))

                    Dim regAppTbl As RegAppTable = CType(acDoc.Database.RegAppTableId.GetObject(OpenMode.ForWrite), RegAppTable)
                    If Not regAppTbl.Has(prop) Then
                        Dim regAppTblRec As RegAppTableRecord = New RegAppTableRecord
                        regAppTblRec.Name = prop
                        regAppTbl.Add(regAppTblRec)
                        tr.AddNewlyCreatedDBObject(regAppTblRec, True)
                    End If

                    DbTxt.XData = ResultBuf
                    btr.AppendEntity(DbTxt)
                    tr.AddNewlyCreatedDBObject(DbTxt, True)
                End If

                tr.Commit()
            Catch ex As Exception
                tr.Abort()
            Finally
                acDoc.Editor.UpdateScreen()
                tr.Dispose()
            End Try
        End Using
    End Sub
    ''' <summary>
    ''' Turns an alignment string into a corner of the stored extents. A Nothing or blank string
    ''' defaults to "RIGHT|BOTTOM" for solenoid 2 and "LEFT|BOTTOM" for all others. Matching is a
    ''' case-sensitive substring test, with LEFT checked before RIGHT and TOP before BOTTOM. If
    ''' neither word for an axis appears, that ByRef coordinate keeps the value the caller passed
    ''' in.
    ''' </summary>
    Private Sub GetTextLocationForSol(SolIndex As Integer, TextAlignmentPosition As String, ByRef xpt As Double, ByRef ypt As Double)
        If SolIndex = 2 Then
            If TextAlignmentPosition Is Nothing Then
                TextAlignmentPosition = "RIGHT|BOTTOM"
            ElseIf TextAlignmentPosition.Trim = String.Empty Then
                TextAlignmentPosition = "RIGHT|BOTTOM"
            End If
        Else
            If TextAlignmentPosition Is Nothing Then
                TextAlignmentPosition = "LEFT|BOTTOM"
            ElseIf TextAlignmentPosition.Trim = String.Empty Then
                TextAlignmentPosition = "LEFT|BOTTOM"
            End If
        End If
        If TextAlignmentPosition.Contains("LEFT") Then
            xpt = minBoundryExt(0)
        ElseIf TextAlignmentPosition.Contains("RIGHT") Then
            xpt = maxBoundryExt(0)
        End If

        If TextAlignmentPosition.Contains("TOP") Then
            ypt = maxBoundryExt(1)
        ElseIf TextAlignmentPosition.Contains("BOTTOM") Then
            ypt = minBoundryExt(1)
        End If
    End Sub
    ''' <summary>
    ''' Rebuilds the grid with one row per solenoid ID label counted by SolenoidIdNum, reading each
    ''' label's XData under "Solenoid{i+1}ID". The update button ends up disabled whether or not
    ''' labels were found.
    ''' </summary>
    Private Sub LoadSolenoidInfo()
        Dim solDesc As String = String.Empty
        Dim solShow As Boolean = True
        Dim SolUSName As String = String.Empty
        Dim SolEUName As String = String.Empty

        Dim n As Integer = SolenoidIdNum()
        DataGridViewSolenoid.Rows.Clear()

        If n > 0 Then
            For i As Integer = 0 To n - 1
                Dim Prop As String = "Solenoid" & i + 1 & "ID"
                If Not ReadSolenoidID(Prop, solDesc, solShow, SolUSName, SolEUName).IsNull Then
                    ' The loop counter is reassigned to the index of the added row, so the row
                    ' index also drives the next iteration.
                    i = DataGridViewSolenoid.Rows.Add()

                    ' The naming style picks which name is shown. The Tag keeps both names as
                    ' "US|EU" so either style can be restored.
                    If oHydSettings.SolinoidNamingStyle = Settings.EnumSolenoidNamingStyle.kus Then
                        DataGridViewSolenoid.Rows(i).Cells(0).Value = resManager.GetString("Solenoid") & " " & SolUSName
                    Else
                        DataGridViewSolenoid.Rows(i).Cells(0).Value = resManager.GetString("Solenoid") & " " & SolEUName
                    End If

                    'Stroring both concept because when change Naming Style from Internal to Userchoice 
                    'and Vis versa the selection is not shown in Datagridcombobox. 

                    DataGridViewSolenoid.Rows(i).Cells(0).Tag = SolUSName & "|" & SolEUName

                    DataGridViewSolenoid.Rows(i).Cells(1).Value = solDesc
                    DataGridViewSolenoid.Rows(i).Cells(1).Tag = solDesc
                Else
                    i = DataGridViewSolenoid.Rows.Add()
                    DataGridViewSolenoid.Rows(i).Cells(1).Value = ""
                    DataGridViewSolenoid.Rows(i).Cells(1).Tag = ""
                End If
                ' Rows that end up with an empty description are passed to ReadSolenoidName.
                If DataGridViewSolenoid.Rows(i).Cells(1).Value = "" Then ReadSolenoidName(i)
                DataGridViewSolenoid.Rows(i).Tag = i
            Next
            butAddUpdateSolInfo.Enabled = False
        Else
            butAddUpdateSolInfo.Enabled = False
        End If
    End Sub
    ''' <summary>
    ''' Counts every 1001 application-name entry in the XData of model-space texts whose name starts
    ''' with "Solenoid" and ends with "ID". For example, ID labels for solenoids 1 and 2 plus their
    ''' two function labels return 2. Other application names on a text are not counted. On an
    ''' exception the transaction aborts and the count reached so far is returned.
    ''' </summary>
    Public Function SolenoidIdNum() As Integer
        Dim nRtn As Integer = 0
        Using docLock As DocumentLock = acDoc.LockDocument()
            Dim tr As Transaction = acDoc.Database.TransactionManager.StartTransaction
            Try
                Dim brt As BlockTable = CType(tr.GetObject(acDoc.Database.BlockTableId, OpenMode.ForRead), BlockTable)
                Dim btr As BlockTableRecord = CType(tr.GetObject(brt(BlockTableRecord.ModelSpace), OpenMode.ForRead), BlockTableRecord)
                Dim acObj As Entity
                btr.GetEnumerator()
                For Each objId As ObjectId In btr
                    acObj = tr.GetObject(objId, OpenMode.ForRead)
                    If TypeOf acObj Is DBText Then
                        Dim txt As DBText = TryCast(acObj, DBText)
                        If txt.TextString IsNot Nothing Then
                            If txt.XData IsNot Nothing Then
                                Dim rbb As ResultBufferEnumerator = txt.XData.GetEnumerator
                                While rbb.MoveNext
                                    Dim resbuf As TypedValue = rbb.Current
                                    ' DxfCode.ExtendedDataRegAppName is group code 1001, the entry
                                    ' that names an XData application.
                                    If resbuf.TypeCode = CInt(DxfCode.ExtendedDataRegAppName) Then
                                        If Not CStr(resbuf.Value).Contains("Function") AndAlso CStr(resbuf.Value).StartsWith("Solenoid") AndAlso CStr(resbuf.Value).EndsWith("ID") Then
                                            nRtn += 1
                                        End If
                                    End If
                                End While
                            End If
                        End If
                    End If
                Next
                tr.Commit()

            Catch ex As Exception
                tr.Abort()
            Finally
                tr.Dispose()
            End Try
        End Using
        Return nRtn
    End Function

End Class

Imports HyDrawCAD2024_Utility
Imports VestLocalization
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Runtime
Imports HyDrawCAD_BuildSymbol
Partial Class FModifyMaster
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Searches model space for the block reference whose handle value equals PortNameHandle and
    ''' erases it. Only the first match is erased. If no block matches, the transaction commits with
    ''' no change.
    ''' </summary>
    Private Sub DeletePortName(ByVal PortNameHandle As Long)
        Dim acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction()
        Dim acDocLock As DocumentLock = acDoc.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
        Try
            Dim acBlkTbl As BlockTable = CType(acTrans.GetObject(acDoc.Database.BlockTableId, OpenMode.ForRead), BlockTable)
            Dim acBlkTblRec As BlockTableRecord = CType(acTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite), BlockTableRecord)
            Dim EntsEnum As BlockTableRecordEnumerator = acBlkTblRec.GetEnumerator()
            While EntsEnum.MoveNext
                Dim acEnt As DBObject = acTrans.GetObject(EntsEnum.Current, OpenMode.ForRead)
                If TypeOf acEnt Is BlockReference Then
                    Dim acBlkRef As BlockReference = CType(acEnt, BlockReference)
                    ' Compares the handles as decimal strings of their numeric value, so the
                    ' caller must pass the handle's integer value and not its hex text.
                    If acBlkRef.Handle.Value.ToString = PortNameHandle.ToString Then
                        ' The entity was opened for read while scanning. It must be upgraded to
                        ' write before Erase can run.
                        acBlkRef.UpgradeOpen()
                        acBlkRef.Erase()
                        Exit While
                    End If
                End If
            End While
            acTrans.Commit()
        Catch ex As Exception
            ' Any failure rolls back the erase, and the exception goes no further than this
            ' method.
            acTrans.Abort()
        Finally
            ' The screen refreshes whether or not the erase succeeded. The lock is released before
            ' the transaction is disposed.
            acDoc.Editor.UpdateScreen()
            acDocLock.Dispose()
            acTrans.Dispose()
        End Try


    End Sub

    ''' <summary>
    ''' Paints each data cell of column 6 normally and then draws a small delete icon over it.
    ''' Header rows, where RowIndex is -1, keep the default painting.
    ''' </summary>
    Private Sub DataGridViewPorts_CellPainting(sender As Object, e As DataGridViewCellPaintingEventArgs) Handles DataGridViewPorts.CellPainting
        If e.ColumnIndex = 6 And e.RowIndex >= 0 Then
            e.Paint(e.CellBounds, DataGridViewPaintParts.All)
            ' The icon is drawn at a fixed offset of 7 pixels right and 3 pixels down from the
            ' cell's top-left corner.
            e.Graphics.DrawImage(My.Resources.DeleteSmall, e.CellBounds.Left + 7, e.CellBounds.Top + 3)
            ' Setting Handled stops the grid from painting the cell again over the icon.
            e.Handled = True
        End If
    End Sub

    Private Sub BtnOpenBuildSymbol_Click(sender As Object, e As EventArgs) Handles BtnBluildingBlocks.Click
        ' The symbol-building work runs entirely inside CBuildSymbol. This dialog only starts it.
        Dim oBuildSymbol As New CBuildSymbol
        oBuildSymbol.BuildSymbol()
    End Sub

    Private Sub SetControlState()

    End Sub

    ''' <summary>
    ''' Redraws the dual port names and regenerates the view. The screen update runs under a
    ''' ProtectedAutoWrite lock that is released right after.
    ''' </summary>
    Private Sub ChkOtherName_CheckedChanged(sender As Object, e As EventArgs) Handles ChkOtherName.CheckedChanged
        If PageLoad Then
            DiplayDualPortName()
            acDoc.Editor.Regen()
            Dim DocLock As DocumentLock = acDoc.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
            acDoc.Editor.UpdateScreen()
            DocLock.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Does the same redraw as the other-name check box, so either box changing refreshes the same
    ''' port-name display.
    ''' </summary>
    Private Sub chkName_CheckedChanged(sender As Object, e As EventArgs) Handles chkName.CheckedChanged
        If PageLoad Then
            DiplayDualPortName()
            acDoc.Editor.Regen()
            Dim DocLock As DocumentLock = acDoc.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
            acDoc.Editor.UpdateScreen()
            DocLock.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' The button caption doubles as the state: "&gt;&gt;" means collapsed. Clicking expands to 493
    ''' units wide or collapses to 270, both passed through ChangeDimValueAccordingToDPI.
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
        ' Persists the expanded flag at once, so the next session opens in the same layout.
        My.Settings.Save()
    End Sub

    Private Sub butAddUpdateSolInfo_Click(sender As Object, e As EventArgs) Handles butAddUpdateSolInfo.Click
        UpdateSolenoid()
    End Sub

    ''' <summary>
    ''' Recomputes the drawing extents first, because both label methods place new text relative to
    ''' them. Then, for every row with a non-empty ID in column 1, it writes the ID label and the
    ''' function label for solenoid number row+1.
    ''' </summary>
    Private Sub UpdateSolenoid()
        GetBoundingBox()
        For i = 0 To DataGridViewSolenoid.Rows.Count - 1
            ' Rows whose ID cell is empty are skipped. Their labels are neither created nor
            ' changed.
            If DataGridViewSolenoid.Rows(i).Cells(1).Value <> "" Then
                Dim Additionalinfo(1) As String
                Additionalinfo(0) = String.Empty
                Additionalinfo(1) = String.Empty
                ' The cell's Tag is passed as the alignment text. The US and EU names are always
                ' empty strings here, so a newly created ID label stores empty names in its XData.
                Dim oIdText As Object = AddOrUpdateSolenoidID(i + 1, DataGridViewSolenoid.Rows(i).Cells(1).Value, True, DataGridViewSolenoid.Rows(i).Cells(1).Tag, Additionalinfo(0), Additionalinfo(1))
                AddOrUpdateSolenoidFunction(i + 1, DataGridViewSolenoid.Rows(i).Cells(1).Tag)
                ' After both labels are written, the Tag takes the current ID. LoadSolenoidInfo
                ' also keeps the ID in the Tag.
                If oIdText IsNot Nothing Then
                    DataGridViewSolenoid.Rows(i).Cells(1).Tag = DataGridViewSolenoid.Rows(i).Cells(1).Value
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Finds the model-space DBText that carries XData under the application name
    ''' "Solenoid&lt;n&gt;ID" and sets its text to Propvalue. If no such text exists, it creates one
    ''' below the drawing edge chosen by TextAlignmentPosition. Both paths commit in one transaction
    ''' under a document lock.
    ''' </summary>
    Private Function AddOrUpdateSolenoidID(ByVal SolIndex As Integer, ByVal Propvalue As String, ByVal show As Boolean,
                                                ByVal TextAlignmentPosition As String, ByVal SolUSName As String, ByVal SolEUName As String) As Object
        Dim txtname As Entity = Nothing
        Dim oVal As String
        Try
            If TextAlignmentPosition Is Nothing Then
                TextAlignmentPosition = String.Empty
            End If

            Dim TextHeight As Double = 2.5
            ' Each solenoid sits a further 3.75 units (1.5 × 2.5) down, plus a 2.5 base gap. For
            ' SolIndex 1 the offset is 3.75 + 2.5 = 6.25. For SolIndex 3 it is 11.25 + 2.5 =
            ' 13.75, so the label lands 13.75 below the chosen edge.
            Dim oOffSet As Double = TextHeight * 1.5 * SolIndex + TextHeight
            ' The application name is unique per solenoid number: "Solenoid3ID" marks the ID label
            ' of solenoid 3. This is how later calls find the same text again.
            Dim xCode As String = "Solenoid" & SolIndex & "ID"
            Dim xpt As Double
            Dim ypt As Double
            oVal = Propvalue

            ' Gives the edge corner from the current extents. The default is the lower-left
            ' corner, so with bottom alignment the text goes below the drawing.
            GetTextLocationForSol(SolIndex, TextAlignmentPosition, xpt, ypt)

            ypt = ypt - oOffSet
            With acDoc
                Using acDocLock As DocumentLock = .LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
                    Dim Tr As Transaction = .Database.TransactionManager.StartTransaction
                    Try
                        Dim AddOrEditSuccess As Boolean = False
                        Dim aText As DBText = Nothing
                        Dim acEntity As Entity
                        Dim acBlkTblRec As BlockTableRecord
                        Dim acBlkTbl As BlockTable = Tr.GetObject(.Database.BlockTableId, OpenMode.ForRead)
                        acBlkTblRec = Tr.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
                        Dim EntsEnum As BlockTableRecordEnumerator = acBlkTblRec.GetEnumerator()

                        Using EntsEnum
                            ' Scans every model-space entity and stops at the first DBText with
                            ' XData for this application name. Duplicates after it are never
                            ' touched.
                            Do While EntsEnum.MoveNext
                                Dim ObjId As ObjectId = EntsEnum.Current
                                acEntity = Tr.GetObject(ObjId, OpenMode.ForRead)

                                If TypeOf acEntity Is DBText Then
                                    aText = CType(acEntity, DBText)
                                    Dim oResultBuffer As ResultBuffer = aText.GetXDataForApplication(xCode)

                                    If oResultBuffer IsNot Nothing Then
                                        aText.UpgradeOpen()
                                        ' An existing label keeps its position, height and XData.
                                        ' Only its text string changes.
                                        aText.TextString = oVal
                                        AddOrEditSuccess = True
                                        Exit Do
                                    End If
                                End If
                            Loop
                        End Using

                        ' Creation happens only when the scan found nothing, so calling this again
                        ' with a new value updates the text and adds no second label.
                        If Not AddOrEditSuccess Then
                            aText = New DBText
                            aText.SetDatabaseDefaults()
                            aText.Height = TextHeight
                            aText.Rotation = 0.0
                            aText.TextString = oVal
                            aText.ColorIndex = 2
                            aText.Position = New Point3d(xpt, ypt, 0)

                            Dim oResultBuffer As ResultBuffer = New ResultBuffer
                            oResultBuffer.Add(New TypedValue(1001, xCode)) ' 1001: begins Application-defined XData
                            oResultBuffer.Add(New TypedValue(1000, SolUSName)) ' 1000: begins a string whose maximum length is 255 bytes
                            oResultBuffer.Add(New TypedValue(1000, SolEUName)) ' 1000: begins a string whose maximum length is 255 bytes
                            oResultBuffer.Add(New TypedValue(1071, If(show, 1, 0))) ' 1071: begins a 32-bit integer

                            ' The application name must be in the RegApp table before XData that
                            ' uses it is assigned, or the assignment fails. It is registered only
                            ' once per drawing.
                            Dim rat As RegAppTable = acDoc.Database.RegAppTableId.GetObject(OpenMode.ForWrite)

                            If Not rat.Has(xCode) Then
                                Dim ratr As RegAppTableRecord = New RegAppTableRecord
                                ratr.Name = xCode
                                rat.Add(ratr)
                                Tr.AddNewlyCreatedDBObject(ratr, True)
                            End If

                            aText.XData = oResultBuffer
                            ' The new text is appended to model space and then registered with the
                            ' transaction, so a commit keeps it and an abort removes it.
                            acBlkTblRec.AppendEntity(aText)
                            Tr.AddNewlyCreatedDBObject(aText, True)
                        End If

                        Tr.Commit()
                        txtname = aText

                    Catch ex As Exception
                        ' A failure inside the transaction rolls back both the text and any new
                        ' RegApp record. The outer Catch swallows anything else, so callers never
                        ' see an exception.
                        Tr.Abort()
                    Finally
                        acDoc.Editor.UpdateScreen()
                        Tr.Dispose()
                    End Try
                End Using
            End With

        Catch ex As Exception

        End Try
        Return txtname
    End Function

    ''' <summary>
    ''' Builds the axis-aligned box around every visible model-space entity from their geometric
    ''' extents. The result goes into minBoundryExt and maxBoundryExt. Any exception aborts the
    ''' transaction, and the arrays keep whatever values they reached.
    ''' </summary>
    Private Sub GetBoundingBox()
        Dim Tr As Transaction = acDoc.Database.TransactionManager.StartTransaction
        Dim acDocLock As DocumentLock = acDoc.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)

        Try

            Dim acBlkTbl As BlockTable = CType(Tr.GetObject(acDoc.Database.BlockTableId, OpenMode.ForRead), BlockTable)
            Dim acBlkTblRec As BlockTableRecord = CType(Tr.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite), BlockTableRecord)
            Dim acEntity As Entity

            Dim EntsEnum As BlockTableRecordEnumerator = acBlkTblRec.GetEnumerator()
            Dim blnFirstRun As Boolean = True

            While EntsEnum.MoveNext
                acEntity = CType(Tr.GetObject(EntsEnum.Current, OpenMode.ForRead), Entity)

                ' Hidden entities do not widen the box, so labels are placed against visible
                ' geometry only.
                If acEntity.Visible AndAlso acEntity.Bounds.HasValue Then
                    Dim entExt As Extents3d = acEntity.Bounds.Value
                    ' The first visible entity seeds all four values. Later ones only push the
                    ' minimums down or the maximums up. With one entity, its own extents are the
                    ' box.
                    If blnFirstRun Then
                        minBoundryExt(0) = entExt.MinPoint.X
                        minBoundryExt(1) = entExt.MinPoint.Y
                        maxBoundryExt(0) = entExt.MaxPoint.X
                        maxBoundryExt(1) = entExt.MaxPoint.Y
                        blnFirstRun = False
                    Else
                        If entExt.MinPoint.X <= minBoundryExt(0) Then
                            minBoundryExt(0) = entExt.MinPoint.X
                        End If
                        If entExt.MinPoint.Y <= minBoundryExt(1) Then
                            minBoundryExt(1) = entExt.MinPoint.Y
                        End If
                        If entExt.MaxPoint.X >= maxBoundryExt(0) Then
                            maxBoundryExt(0) = entExt.MaxPoint.X
                        End If
                        If entExt.MaxPoint.Y >= maxBoundryExt(1) Then
                            maxBoundryExt(1) = entExt.MaxPoint.Y
                        End If
                    End If
                End If
            End While

            Tr.Commit()
        Catch ex As Exception
            Tr.Abort()
        Finally
            acDoc.Editor.UpdateScreen()
            acDocLock.Dispose()
            Tr.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Works like AddOrUpdateSolenoidID but uses the application name "Solenoid&lt;n&gt;Function".
    ''' The label text is always the placeholder "&lt;Solenoid&lt;n&gt;Function&gt;", whether an
    ''' existing label is updated or a new one is created.
    ''' </summary>
    Private Sub AddOrUpdateSolenoidFunction(ByVal SolIndex As Integer, ByVal TextAlignmentPosition As String)
        If TextAlignmentPosition Is Nothing Then
            TextAlignmentPosition = String.Empty
        End If

        Dim TextHeight As Double = 2.5
        ' This uses the same offset formula as the ID label. Solenoid 2 gives 7.5 + 2.5 = 10 below
        ' the edge, so the ID and function labels of one solenoid share a Y value.
        Dim oOffSet As Double = TextHeight * 1.5 * SolIndex + TextHeight
        Dim xCode As String = "Solenoid" & SolIndex & "Function"
        Dim xpt As Double
        Dim ypt As Double
        GetTextLocationForSol(SolIndex, TextAlignmentPosition, xpt, ypt)
        ypt = ypt - oOffSet
        ' For SolIndex 2 the text becomes "<Solenoid2Function>".
        Dim oVal As String = "<" & xCode & ">"

        With acDoc
            Using acDocLock As DocumentLock = .LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
                Dim Tr As Transaction = .Database.TransactionManager.StartTransaction
                Try

                    Dim AddOrEditSuccess As Boolean = False
                    Dim aText As DBText = Nothing
                    Dim acEntity As Entity
                    Dim acBlkTblRec As BlockTableRecord
                    Dim acBlkTbl As BlockTable = Tr.GetObject(.Database.BlockTableId, OpenMode.ForRead)
                    acBlkTblRec = Tr.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
                    Dim EntsEnum As BlockTableRecordEnumerator = acBlkTblRec.GetEnumerator()

                    Using EntsEnum
                        Do While EntsEnum.MoveNext
                            Dim ObjId As ObjectId = EntsEnum.Current
                            acEntity = Tr.GetObject(ObjId, OpenMode.ForRead)

                            If TypeOf acEntity Is DBText Then
                                aText = CType(acEntity, DBText)
                                Dim oResultBuffer As ResultBuffer = aText.GetXDataForApplication(xCode)

                                If oResultBuffer IsNot Nothing Then
                                    aText.UpgradeOpen()
                                    aText.TextString = oVal
                                    AddOrEditSuccess = True
                                    Exit Do
                                End If
                            End If
                        Loop
                    End Using

                    If Not AddOrEditSuccess Then
                        aText = New DBText
                        aText.SetDatabaseDefaults()
                        ' A new function label ignores the X from GetTextLocationForSol and always
                        ' starts at this fixed X. Only its Y follows the extents.
                        xpt = 55 / 8
                        aText.Position = New Point3d(xpt, ypt, 0)
                        aText.Height = TextHeight
                        aText.Rotation = 0.0
                        aText.TextString = oVal
                        aText.ColorIndex = 2
                        Dim oResultBuffer As ResultBuffer = New ResultBuffer
                        oResultBuffer.Add(New TypedValue(1001, xCode)) ' 1001: begins Application-defined XData
                        ' The XData holds the application name and the placeholder string.
                        oResultBuffer.Add(New TypedValue(1000, oVal)) ' 1000: begins a string whose maximum length is 255 bytes
                        Dim rat As RegAppTable = acDoc.Database.RegAppTableId.GetObject(OpenMode.ForWrite)

                        If Not rat.Has(xCode) Then
                            Dim ratr As RegAppTableRecord = New RegAppTableRecord
                            ratr.Name = xCode
                            rat.Add(ratr)
                            Tr.AddNewlyCreatedDBObject(ratr, True)
                        End If

                        aText.XData = oResultBuffer

                        ' As with the ID label, the entity joins model space and the transaction
                        ' only when no tagged text was found.
                        acBlkTblRec.AppendEntity(aText)
                        Tr.AddNewlyCreatedDBObject(aText, True)
                    End If
                    Tr.Commit()

                Catch ex As Exception
                    Tr.Abort()
                Finally
                    acDoc.Editor.UpdateScreen()
                    Tr.Dispose()
                End Try
            End Using
        End With

    End Sub

    ''' <summary>
    ''' Maps an alignment string to a corner of the stored extents. Nothing or blank becomes
    ''' "LEFT|BOTTOM". SolIndex is not used.
    ''' </summary>
    Private Sub GetTextLocationForSol(ByVal SolIndex As Integer, ByVal TextAlignmentPosition As String, ByRef xpt As Double, ByRef ypt As Double)
        If TextAlignmentPosition Is Nothing Then
            TextAlignmentPosition = "LEFT|BOTTOM"
        Else
            If TextAlignmentPosition.Trim = String.Empty Then
                TextAlignmentPosition = "LEFT|BOTTOM"
            End If
        End If

        ' Matching is by substring, so "LEFT" wins if both words appear. If neither LEFT nor RIGHT
        ' appears, xpt keeps the caller's value; likewise for ypt without TOP or BOTTOM.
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
    ''' Rebuilds the solenoid grid from the drawing. It counts the tagged ID labels, then adds one
    ''' row per index 1..count. Each row is filled from the label's XData or, failing that, from
    ''' ReadSolenoidName. Finally it sets the button states.
    ''' </summary>
    Private Sub LoadSolenoidInfo()
        Dim Value As String = String.Empty
        Dim ReverseMode As Boolean = True
        Dim USUnit As String = String.Empty
        Dim EUUnit As String = String.Empty
        Dim i As Integer = 0

        ' The count comes from XData application names, so it also sets the highest solenoid
        ' number the loop will try.
        Dim SolenoidCount As Integer = SolenoidIdNum()

        DataGridViewSolenoid.Rows.Clear()

        If SolenoidCount > 0 Then
            For i = 0 To SolenoidCount - 1
                ' Index 0 reads the application name "Solenoid1ID", matching the names the label
                ' methods write.
                Dim xCode As String = "Solenoid" & i + 1 & "ID"

                If Not ReadSolenoidID(xCode, Value, ReverseMode, USUnit, EUUnit).IsNull Then
                    i = DataGridViewSolenoid.Rows.Add()
                    ' Column 0 shows the localized word "Solenoid" followed by the US or EU name,
                    ' depending on the naming style setting.
                    If oHydSettings.SolinoidNamingStyle = Settings.EnumSolenoidNamingStyle.kus Then
                        DataGridViewSolenoid.Rows(i).Cells(0).Value = resManager.GetString("Solenoid") & " " & USUnit
                    Else
                        DataGridViewSolenoid.Rows(i).Cells(0).Value = resManager.GetString("Solenoid") & " " & EUUnit
                    End If
                    ' Both names are kept in the Tag as "US|EU", whichever one is shown.
                    DataGridViewSolenoid.Rows(i).Cells(0).Tag = USUnit & "|" & EUUnit
                    DataGridViewSolenoid.Rows(i).Cells(1).Value = Value
                    DataGridViewSolenoid.Rows(i).Cells(1).Tag = Value
                Else
                    i = DataGridViewSolenoid.Rows.Add()
                    DataGridViewSolenoid.Rows(i).Cells(1).Value = ""
                    DataGridViewSolenoid.Rows(i).Cells(1).Tag = ""
                End If

                ' Rows with no stored ID are filled by ReadSolenoidName for that row index.
                If DataGridViewSolenoid.Rows(i).Cells(1).Value = "" Then
                    ReadSolenoidName(i)
                End If

                DataGridViewSolenoid.Rows(i).Tag = i
            Next

            ' The update button starts disabled after every reload. Delete is enabled only when at
            ' least one solenoid was counted.
            butAddUpdateSolInfo.Enabled = False
            BtnAddSol.Enabled = True
            butDeleteSol.Enabled = True
        Else
            butAddUpdateSolInfo.Enabled = False
            butDeleteSol.Enabled = False
        End If
    End Sub


    ''' <summary>
    ''' Counts model-space DBText entities whose XData application names have the form "Solenoid&lt;n&gt;ID".
    ''' Every such 1001 entry counts once. So a text tagged "Solenoid1ID" adds 1, one tagged
    ''' "Solenoid1Function" adds 0, and one carrying two such names adds 2. On any failure it
    ''' returns the count reached so far.
    ''' </summary>
    Public Function SolenoidIdNum() As Integer
        Dim noSolenoids As Integer = 0
        Dim acEntity As Entity
        Dim acDocLock As DocumentLock = acDoc.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
        Using acDocLock
            Dim Tr As Transaction = acDoc.Database.TransactionManager.StartTransaction
            Try
                Dim acBlkTbl As BlockTable = CType(Tr.GetObject(acDoc.Database.BlockTableId, OpenMode.ForRead), BlockTable)
                Dim acBlkTblRec As BlockTableRecord = CType(Tr.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForRead), BlockTableRecord)

                For Each arrId As ObjectId In acBlkTblRec
                    ' Every model-space object is cast to Entity.
                    acEntity = CType(Tr.GetObject(arrId, OpenMode.ForRead), Entity)

                    If TypeOf acEntity Is DBText Then
                        Dim aText As DBText = CType(acEntity, DBText)
                        Dim xDataBuff As ResultBuffer
                        If Not aText.TextString Is Nothing Then
                            xDataBuff = aText.XData
                            If xDataBuff IsNot Nothing Then
                                Dim oTypedValue As TypedValue
                                Dim EntsEnum As ResultBufferEnumerator = xDataBuff.GetEnumerator()
                                Do While EntsEnum.MoveNext
                                    oTypedValue = EntsEnum.Current
                                    ' Type code 1001 starts each application's XData group. Its
                                    ' value is the application name used by the label methods.
                                    If oTypedValue.TypeCode = 1001 Then
                                        If CType(oTypedValue.Value, String).StartsWith("Solenoid") AndAlso CType(oTypedValue.Value, String).EndsWith("ID") Then
                                            noSolenoids = noSolenoids + 1
                                        End If
                                    End If
                                Loop
                            End If
                        End If
                    End If
                Next

                Tr.Commit()

            Catch ex As Exception
                Tr.Abort()
            Finally
                Tr.Dispose()
            End Try
        End Using
        Return noSolenoids
    End Function

    ''' <summary>
    ''' Reads the attributes of a block reference whose tag contains "SOLENOID" and not "FUNCTION",
    ''' ignoring case. Their trimmed texts go into a dictionary keyed "SOLENOID1", "SOLENOID2" and
    ''' so on in attribute order. Any other entity gives an empty dictionary.
    ''' </summary>
    Public Function ReadSolenoidIDs(ByVal acDoc As Document, ByVal oEntity As Entity) As Dictionary(Of String, String)
        Dim dicReturn As New Dictionary(Of String, String)
        With acDoc
            Using acDocLock As DocumentLock = .LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
                Dim Tr As Transaction = .Database.TransactionManager.StartTransaction
                Try
                    If TypeOf oEntity Is BlockReference Then
                        ' The reference is opened again by its ObjectId inside this transaction,
                        ' so the attributes are read through this transaction.
                        Dim oBlockRef As BlockReference = Tr.GetObject(CType(oEntity, BlockReference).ObjectId, OpenMode.ForRead)
                        Dim oAttColl As AttributeCollection = oBlockRef.AttributeCollection

                        For Each arrId As ObjectId In oAttColl
                            Dim oAttRef As AttributeReference = Tr.GetObject(arrId, OpenMode.ForRead)
                            If oAttRef.Tag.ToUpper.Contains("SOLENOID") And Not oAttRef.Tag.ToUpper.Contains("FUNCTION") Then
                                If Not dicReturn.ContainsValue(oAttRef.TextString.Trim) Then
                                    ' Keys are numbered from the current entry count, so they
                                    ' follow the order in which attributes pass the filter.
                                    dicReturn.Add("SOLENOID" & dicReturn.Count + 1, oAttRef.TextString.Trim)
                                End If
                            End If
                        Next
                    End If
                    Tr.Commit()
                Catch ex As Exception
                    Tr.Abort()
                Finally
                    Tr.Dispose()
                End Try
            End Using
        End With
        Return dicReturn
    End Function
End Class

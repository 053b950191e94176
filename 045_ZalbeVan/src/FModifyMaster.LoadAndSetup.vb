Imports Autodesk.AutoCAD.ApplicationServices
Imports System.Drawing.Imaging
Imports System.IO
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports VestLocalization
Partial Friend Class FModifyMaster
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Both branches do the same work: if no command is running the symbol drawing is closed
    ''' without saving; otherwise the queued strings cancel the running command and then close it.
    ''' Any AutoCAD exception from closing is swallowed so the form still finishes closing.
    ''' </summary>
    Private Sub FModifyMaster_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        Try
            If Me.ClosedFrmGUI = True Then
                If acDoc IsNot Nothing Then
                    If acDoc.CommandInProgress = "" Then
                        acDoc.CloseAndDiscard()
                    Else
                        ' Chr(3) is Ctrl+C, which cancels the active command. It is sent twice so
                        ' that a nested command or prompt is also cancelled before the close
                        ' command runs.
                        acDoc.SendStringToExecute(Chr(3) & Chr(3), True, False, False)
                        acDoc.SendStringToExecute("_Close" & " ", True, False, False)
                    End If
                End If
            Else
                If acDoc IsNot Nothing Then
                    If acDoc.CommandInProgress = "" Then
                        acDoc.CloseAndDiscard()
                    Else
                        acDoc.SendStringToExecute(Chr(3) & Chr(3), True, False, False)
                        acDoc.SendStringToExecute("_Close" & " ", True, False, False)
                    End If
                End If
            End If
        Catch

        End Try

        ' Runs even when closing the drawing failed, so the shared reference never points at a
        ' disposed form.
        myInstance = Nothing
    End Sub

    ''' <summary>
    ''' Runs for each command key before the focused control sees it. The Escape key only records
    ''' the user's answer in the two flags, and the key is always passed on to the base handler
    ''' either way.
    ''' </summary>
    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, ByVal keyData As Keys) As Boolean
        If msg.WParam.ToInt32 = CInt(Keys.Escape) Then 'checking escape key...'
            If MsgBox(resManager.GetString("AreYouSureYouWantToClose"), MsgBoxStyle.OkCancel, msgboxCap) = MsgBoxResult.Ok Then 'You want close form?
                Me.PressedESC = True
                Me.PressedESCANDCancel = False
            Else
                Me.PressedESC = False
                Me.PressedESCANDCancel = True
            End If
        End If

        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function

    ''' <summary>
    ''' Scales a size given at 96 DPI to the form's actual horizontal DPI; at 144 DPI the factor is
    ''' 1.5, so 262 becomes 393. With no form the value is returned unchanged.
    ''' </summary>
    Public Shared Function ChangeDimValueAccordingToDPI(Value As Double, CurrentForm As Form) As Double
        Try
            If Not CurrentForm Is Nothing Then
                Dim grCurrent As Graphics = CurrentForm.CreateGraphics()
                Dim DPI As Double = grCurrent.DpiX / 96
                Dim OldValue As Double
                OldValue = Value
                Dim NewValue As Double = (OldValue * (DPI))
                ' The Graphics object is created only to read DpiX and is released right after.
                grCurrent.Dispose()
                Return NewValue
            Else
                Return Value
            End If
        Catch exCurrent As Autodesk.AutoCAD.Runtime.Exception
        End Try
    End Function

    Private Sub FModifyMaster_Load(eventSender As System.Object, eventArgs As System.EventArgs) Handles MyBase.Load
        ToolTip1.SetToolTip(BtnAddSol, resManager.GetString("AddNewSolenoid"))
        ToolTip1.SetToolTip(butAddUpdateSolInfo, resManager.GetString("AddOrUpdateSolenoidInformation"))
        Me.CreateGraphics().Dispose()
        ' The splitter position, list height and form widths below are design sizes at 96 DPI,
        ' passed through the DPI scaling so the layout keeps its proportions on high-DPI screens.
        SplitContainer1.SplitterDistance = ChangeDimValueAccordingToDPI(262, Me)
        Me.listProps.Height = ChangeDimValueAccordingToDPI(82, Me)

        ' The saved Expanded setting picks the layout: the right panel is shown and the form is
        ' wide, or the panel is collapsed and the form is narrow. The button text shows the
        ' direction of the next toggle.
        If My.Settings.Expanded = True Then
            Me.butMax.Text = "<<"
            SplitContainer1.Panel2Collapsed = False
            Me.Width = ChangeDimValueAccordingToDPI(493, Me)
        Else
            butMax.Text = ">>"
            SplitContainer1.Panel2Collapsed = True
            Me.Width = ChangeDimValueAccordingToDPI(270, Me)
        End If
        'Added 2018.10.22

        msgboxCap = resManager.GetString("EditSymbol") ' Added 2018.10.22

        ' The active document is taken here only to get its window; a few lines later acDoc is
        ' replaced by the symbol drawing.
        acDoc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        oWindow = acDoc.Window

        WindowState = oWindow.WindowState
        WindowState = FormWindowState.Normal
        Try
            'Get the Hyd. settings from drawing
            oHydSettings = HyDrawCAD2024_Utility.CUtility.ReadData(Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument)
            System.Windows.Forms.Control.CheckForIllegalCrossThreadCalls = False

            'Check existence of *.dwg file (MModifySymbol.mvrDwgPath) in the data folder
            If File.Exists(mvrDwgPath) = False Then
                MsgBox(resManager.GetString("DrawingFileNotExistOrUsingEvalVersion"), MsgBoxStyle.OkOnly, msgboxCap)
                ' The form closes with the drawing unopened; acDoc is cleared first, so the close
                ' leaves the active drawing alone.
                acDoc = Nothing
                Me.Close()
                Exit Sub
            End If

            Try
                acDocMgr = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager
                ' The second argument False opens the drawing for editing rather than read-only,
                ' which the later moves and layer changes need.
                acDoc = acDocMgr.Open(mvrDwgPath, False)
                ' Queues Zoom Extents on the newly opened drawing so the whole symbol is in view;
                ' Chr(13) acts as the Enter key between the command and its option.
                acDoc.SendStringToExecute("_Zoom" & Chr(13) & "_E" & Chr(13), True, False, False)
            Catch exOpenDrawing As Autodesk.AutoCAD.Runtime.Exception
                MsgBox(resManager.GetString("UnableToOpenDrawing"), MsgBoxStyle.OkOnly, msgboxCap)
                acDoc = Nothing
                Me.Close()
                Exit Sub
            End Try

            ' With the single-letter naming style the ISO_TEX_DES_EU layer is turned on and
            ' ISO_TEX_DES_US off; any other style does the reverse. A layer that does not exist
            ' yet is created.
            If oHydSettings.SolinoidNamingStyle = HyDrawCAD2024_Utility.Settings.EnumSolenoidNamingStyle.SingleLetters Then
                ChangeSolinoidLayer("ISO_TEX_DES_EU", True)
                ChangeSolinoidLayer("ISO_TEX_DES_US", False)
            Else
                ChangeSolinoidLayer("ISO_TEX_DES_EU", False)
                ChangeSolinoidLayer("ISO_TEX_DES_US", True)
            End If

            ' Move all entity to (0,0,0)
            Call MoveAllEntitytoOrigin()
            Call Readports(Application)
            ' An empty port grid is disabled so the user cannot add rows to a symbol that has no
            ' ports.
            If DataGridViewPorts.Rows.Count = 0 Then
                DataGridViewPorts.Enabled = False
            End If
            ' Rows are ordered by the NewName column no matter what order Readports added them in.
            DataGridViewPorts.Sort(DataGridViewPorts.Columns("NewName"), System.ComponentModel.ListSortDirection.Ascending)

            PageLoad = True
            LoadSolenoidInfo()
            'added 2010.02.04
            LocadDisplayProperty()
            DataGridViewPorts.ClearSelection()
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(ex.Message, MsgBoxStyle.OkOnly)
        End Try
    End Sub

    ''' <summary>
    ''' Shifts every entity in the drawing by the vector from INSBASE to the origin and then sets
    ''' INSBASE to the origin, so the symbol's base point lands at (0,0,0). For example, INSBASE
    ''' (10,5,0) gives a displacement of (-10,-5,0).
    ''' </summary>
    Private Sub MoveAllEntitytoOrigin()

        Dim acCurEd As Editor = acDoc.Editor
        Dim INSBASE As Object = Autodesk.AutoCAD.ApplicationServices.Core.Application.GetSystemVariable("INSBASE")
        ' A missing INSBASE value is treated as the origin, and in that case nothing is moved.
        Dim ptFromPt As Point3d = If(INSBASE Is Nothing, New Point3d(), DirectCast(INSBASE, Point3d))

        If Not ptFromPt.IsEqualTo(Point3d.Origin) Then

            Dim ptToPnt As New Point3d(0, 0, 0)
            ' SelectAll gathers every entity in the drawing; if the selection fails or is empty,
            ' no entity moves, but INSBASE is still reset at the end.
            Dim psresProperty As PromptSelectionResult = acCurEd.SelectAll()

            If psresProperty.Status = PromptStatus.OK Then

                Dim porperSelSet As SelectionSet = psresProperty.Value
                Dim AcObjSet As ObjectId() = psresProperty.Value.GetObjectIds()

                If AcObjSet.Length > 0 Then

                    Dim ptVect As Autodesk.AutoCAD.Geometry.Vector3d = ptFromPt.GetVectorTo(ptToPnt)
                    Dim mvrDispMat As Matrix3d = Matrix3d.Displacement(ptVect)
                    Using myTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction()

                        ' All moves are made in one transaction: if any entity fails to open or
                        ' transform, the transaction is aborted and none of the moves are kept.
                        Try
                            For Each BlkRefID As ObjectId In AcObjSet
                                Dim blkRef As Entity = myTrans.GetObject(BlkRefID, OpenMode.ForWrite)
                                blkRef.TransformBy(mvrDispMat)
                            Next
                            myTrans.Commit()
                        Catch exMyblkRefArr As Autodesk.AutoCAD.Runtime.Exception
                            myTrans.Abort()
                            Exit Sub
                        End Try
                    End Using
                End If
            End If
            ' Runs only when INSBASE was not already the origin and the moves were not aborted.
            Autodesk.AutoCAD.ApplicationServices.Core.Application.SetSystemVariable("INSBASE", ptToPnt)
        End If
    End Sub


    ''' <summary>
    ''' Builds the port grid columns in code: a hidden ID column, two fill-width text columns, three
    ''' combo columns and an unnamed button column. Other code can look columns up by their Name
    ''' values, as the sort in Load does with "NewName".
    ''' </summary>
    Private Sub AddColumnsToDGV()
        Dim column As DataGridViewColumn = New DataGridViewColumn()

        column = New DataGridViewTextBoxColumn()
        column.Name = "ID"
        column.HeaderText = "ID" ''// this header text use in datagridview 
        ' The ID column is hidden but still carries each row's port identifier.
        column.Visible = False
        column.FillWeight = 100
        DataGridViewPorts.Columns.Add(column)

        column = New DataGridViewTextBoxColumn()
        column.Name = "NewName"
        column.HeaderText = "Name"
        column.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        column.MinimumWidth = 5
        column.Width = 60
        column.FillWeight = 64.84334
        DataGridViewPorts.Columns.Add(column)


        column = New DataGridViewTextBoxColumn()
        column.Name = "OtherName"
        column.HeaderText = "Other Name"
        column.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        column.MinimumWidth = 5
        column.Width = 60
        column.FillWeight = 70
        DataGridViewPorts.Columns.Add(column)

        ' add combobox column
        Dim column3 As New DataGridViewComboBoxColumn()
        column3.Name = "PortType"
        column3.HeaderText = "Port type"
        column3.MinimumWidth = 5
        column3.Width = 65
        column3.DisplayStyle = DataGridViewComboBoxDisplayStyle.ComboBox
        column3.FillWeight = 64.84334
        DataGridViewPorts.Columns.Add(column3)

        ' add combobox column
        column3 = New DataGridViewComboBoxColumn()
        column3.Name = "ConnectionType"
        column3.HeaderText = "Connection type"
        column3.MinimumWidth = 5
        column3.Width = 80
        column3.DisplayStyle = DataGridViewComboBoxDisplayStyle.ComboBox
        column3.FillWeight = 64.84334
        DataGridViewPorts.Columns.Add(column3)

        ' add combobox column
        column3 = New DataGridViewComboBoxColumn()
        column3.Name = "ApplicationType"
        column3.HeaderText = "Application"
        column3.MinimumWidth = 5
        column3.Width = 85
        column3.DisplayStyle = DataGridViewComboBoxDisplayStyle.ComboBox
        column3.FillWeight = 64.84334
        DataGridViewPorts.Columns.Add(column3)

        column = New DataGridViewButtonColumn()
        column.MinimumWidth = 5
        column.Width = 30
        column.FillWeight = 100
        DataGridViewPorts.Columns.Add(column)

        DataGridViewPorts.RowHeadersVisible = False
        ' EditOnEnter puts a cell into edit mode as soon as it is entered, so a combo cell opens
        ' its list without a second click.
        DataGridViewPorts.EditMode = DataGridViewEditMode.EditOnEnter

    End Sub

    Private Sub AddPortTypeDGV()
        ' Clearing the items first means calling this again does not add duplicate entries.
        PortType.Items.Clear()
        PortType.Items.Add(resManager.GetString("Internal"))
        PortType.Items.Add(resManager.GetString("External"))
    End Sub
    Private Sub AddApplicationTypeDGV()
        ApplicationType.Items.Clear()
        ApplicationType.Items.Add(resManager.GetString("Hydraulic"))
        ApplicationType.Items.Add(resManager.GetString("Pneumatic"))
        ApplicationType.Items.Add(resManager.GetString("Electrical"))
    End Sub
    Private Sub AddConnectionTypeDGV()
        ConnectionType.Items.Clear()
        ' These entries are fixed strings that are not passed through resManager, so they read the
        ' same in every language.
        ConnectionType.Items.Add("Pressure")
        ConnectionType.Items.Add("Tank")
        ConnectionType.Items.Add("Pilot")
        ConnectionType.Items.Add("Drain")
        ConnectionType.Items.Add("Suction")
    End Sub
    ''' <summary>
    ''' Turns the named layer on or off, creating it if the drawing lacks it. New layers are yellow
    ''' with a 0.25 mm line weight and take the requested visibility.
    ''' </summary>
    Private Sub ChangeSolinoidLayer(ByVal LayerName As String, ByVal IsVisible As Boolean)
        Dim tr As Transaction = acDoc.Database.TransactionManager.StartTransaction()
        ' The document is locked because it is changed from the form rather than from inside a
        ' command, and AutoCAD requires a lock for that.
        Dim lock As DocumentLock = acDoc.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
        Dim newLayerCreated As Boolean
        Dim layerTable As LayerTable
        Dim layerRecord As LayerTableRecord

        Try
            newLayerCreated = False
            layerTable = DirectCast(tr.GetObject(acDoc.Database.LayerTableId, OpenMode.ForRead), LayerTable)
            For Each layerId As ObjectId In layerTable
                layerRecord = DirectCast(tr.GetObject(layerId, OpenMode.ForRead), LayerTableRecord)
                If (layerRecord.Name = LayerName) Then
                    ' Despite its name, this flag becomes True when the layer already exists,
                    ' which skips the creation block below.
                    newLayerCreated = True
                    ' The record is opened for read while searching and upgraded only for the one
                    ' layer that matches.
                    layerRecord.UpgradeOpen()
                    layerRecord.IsOff = Not IsVisible
                    Exit For
                End If
            Next
            If Not newLayerCreated Then
                layerTable.UpgradeOpen()
                layerRecord = New LayerTableRecord()
                layerRecord.Name = LayerName
                layerRecord.Color = Autodesk.AutoCAD.Colors.Color.FromColor(System.Drawing.Color.Yellow)
                layerRecord.LineWeight = LineWeight.LineWeight025
                layerRecord.IsOff = Not IsVisible
                layerTable.Add(layerRecord)
                tr.AddNewlyCreatedDBObject(layerRecord, True)
            End If
            tr.Commit()
        Catch exLayer As Autodesk.AutoCAD.Runtime.Exception
            ' Any AutoCAD error discards the whole change, and the Finally block always releases
            ' both the transaction and the lock.
            tr.Abort()
        Finally
            tr.Dispose()
            lock.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Reopens the symbol drawing, sets the port name text height and hides both solenoid text
    ''' layers. It then erases attribute definitions and solenoid texts from model space, measures
    ''' what remains, and saves an image of it on a white background. Display settings are restored
    ''' afterwards and the copy is closed without saving.
    ''' </summary>
    Private Sub SaveImage()
        Dim bgcolor As UInteger

        acDoc = acDocMgr.Open(mvrDwgPath)
        Call ChangePortName()
        ChangeSolinoidLayer("ISO_TEX_DES_EU", False)
        ChangeSolinoidLayer("ISO_TEX_DES_US", False)

        ' Index 0 holds X and index 1 holds Y: ptRange1 is the lower-left and ptRange2 the
        ' upper-right corner of the combined extents.
        Dim ptRange1(1) As Double
        Dim ptRange2(1) As Double
        Dim myTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction()
        Dim mylock As DocumentLock = acDoc.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
        Dim acBlkTbl As BlockTable = myTrans.GetObject(acDoc.Database.BlockTableId, OpenMode.ForRead)
        Dim acBlkTblRec As BlockTableRecord = myTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
        Try
            Dim bFirst As Boolean = True
            For Each acObjId As ObjectId In acBlkTblRec
                Dim acEnt As Entity = myTrans.GetObject(acObjId, OpenMode.ForRead)
                'delete AttributeDefinition
                If (TypeOf (acEnt) Is AttributeDefinition) Then
                    acEnt.UpgradeOpen()
                    acEnt.Erase()
                    Continue For
                ElseIf (TypeOf (acEnt) Is DBText) Then
                    If IsSolenoidTextEntity(DirectCast(acEnt, DBText)) Then
                        acEnt.UpgradeOpen()
                        acEnt.Erase()
                    End If
                    Continue For
                End If
                ' Invisible entities do not count toward the bounds.
                If (Not acEnt.Visible) Then
                    Continue For
                End If
                Dim extens As Extents3d
                extens = acEnt.GeometricExtents
                ' The first measured entity sets both corners; each later entity only pushes a
                ' corner outward.
                If bFirst Then
                    ptRange1(0) = extens.MinPoint.X
                    ptRange1(1) = extens.MinPoint.Y
                    ptRange2(0) = extens.MaxPoint.X
                    ptRange2(1) = extens.MaxPoint.Y
                    bFirst = False
                Else
                    If (extens.MinPoint.X <= ptRange1(0)) Then
                        ptRange1(0) = extens.MinPoint.X
                    End If

                    If (extens.MinPoint.Y <= ptRange1(1)) Then
                        ptRange1(1) = extens.MinPoint.Y
                    End If

                    If (extens.MaxPoint.X >= ptRange2(0)) Then
                        ptRange2(0) = extens.MaxPoint.X
                    End If

                    If (extens.MaxPoint.Y >= ptRange2(1)) Then
                        ptRange2(1) = extens.MaxPoint.Y
                    End If
                End If
            Next
            myTrans.Commit()
        Catch exModelSpace As Autodesk.AutoCAD.Runtime.Exception
            myTrans.Abort()
        Finally
            mylock.Dispose()
            myTrans.Dispose()
        End Try
        Call ChangeSymbolToNonColor(acDoc)
        acDoc.Editor.Regen()
        ' If no entity was measured both ranges stay 0, so the image falls back to the minimum
        ' size of 116 by 40.
        Dim endWidth As UInteger = CUInt(Math.Abs(ptRange2(0) - ptRange1(0)))
        Dim endHeight As UInteger = CUInt(Math.Abs(ptRange2(1) - ptRange1(1)))
        ' Drawing units are scaled by 3.9 into pixels and rounded into UInteger. For example, a 20
        ' by 5 unit symbol gives 78 by 19.5, which rounds to 20; the width is then raised to 116
        ' and the height to 40.
        endWidth = endWidth * 3.9
        endHeight = endHeight * 3.9
        ' When the width is over 256, the height is multiplied by 256/endWidth and the width is
        ' then set to exactly 256.
        If endWidth > 256 Then
            endHeight = endHeight * 256 / endWidth
            endWidth = 256
        ElseIf endWidth < 116 Then
            endWidth = 116
        End If
        If endHeight < 40 Then
            endHeight = 40
        End If

        Try
            ' The current model-space background color is saved before being set to white, and it
            ' is put back after the capture. Failures on either side are ignored so the capture
            ' still goes ahead.
            bgcolor = Autodesk.AutoCAD.ApplicationServices.Application.Preferences.Display.GraphicsWinModelBackgrndColor
            Autodesk.AutoCAD.ApplicationServices.Application.Preferences.Display.GraphicsWinModelBackgrndColor = Convert.ToUInt32(System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.White))
        Catch
        End Try

        Dim hqgeomValue As Object = Autodesk.AutoCAD.ApplicationServices.Core.Application.GetSystemVariable("HQGEOM")
        ' HQGEOM is switched to 0 and LINESMOOTHING to 0 only while CaptureImage runs; both
        ' previous values are restored right after.
        If hqgeomValue = 1 Then
            Autodesk.AutoCAD.ApplicationServices.Core.Application.SetSystemVariable("HQGEOM", 0)
        End If

        Dim value As Object = Autodesk.AutoCAD.ApplicationServices.Core.Application.GetSystemVariable("LINESMOOTHING")
        Autodesk.AutoCAD.ApplicationServices.Core.Application.SetSystemVariable("LINESMOOTHING", 0)

        CaptureImage(acDoc, mvrrGIFPath, endWidth, endHeight)

        Autodesk.AutoCAD.ApplicationServices.Core.Application.SetSystemVariable("LINESMOOTHING", value)

        Autodesk.AutoCAD.ApplicationServices.Core.Application.SetSystemVariable("HQGEOM", hqgeomValue)
        Try
            Autodesk.AutoCAD.ApplicationServices.Application.Preferences.Display.GraphicsWinModelBackgrndColor = bgcolor
        Catch
        End Try
        ' The reopened copy is discarded, so the erased entities and changed layers never reach
        ' the file on disk.
        acDoc.CloseAndDiscard()
    End Sub

    ''' <summary>
    ''' Returns True when the text carries extended data whose registered application name (group
    ''' code 1001) contains "ID" or "Function", and the entity has data stored under that name. Text
    ''' with no extended data returns False.
    ''' </summary>
    Private Function IsSolenoidTextEntity(blkEntity As DBText) As Boolean
        Dim tvEnum As ResultBufferEnumerator
        If blkEntity.XData Is Nothing = False Then
            tvEnum = blkEntity.XData.GetEnumerator
            While tvEnum.MoveNext
                If tvEnum.Current.TypeCode = 1001 Then
                    If tvEnum.Current.Value.ToString.Contains("ID") Then
                        If blkEntity.GetXDataForApplication(tvEnum.Current.Value.ToString) Is Nothing = False Then
                            Return True
                        End If
                    ElseIf tvEnum.Current.Value.ToString.Contains("Function") Then
                        If blkEntity.GetXDataForApplication(tvEnum.Current.Value.ToString) Is Nothing = False Then
                            Return True
                        End If
                    End If
                End If
            End While
        End If

        Return False
    End Function

    ''' <summary>
    ''' Sets the height of every PORT_NAME attribute to 2 in model-space block references whose name
    ''' is PORT, matched without regard to case. Any AutoCAD error aborts all changes and is
    ''' swallowed, so SaveImage continues either way.
    ''' </summary>
    Private Sub ChangePortName()
        Try
            Dim myLock As DocumentLock = acDoc.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
            Dim myTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction()

            Try
                Dim acBlkTbl As BlockTable = myTrans.GetObject(acDoc.Database.BlockTableId, OpenMode.ForRead)
                Dim acBlkTblRec As BlockTableRecord = myTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForRead)

                For Each myId As ObjectId In acBlkTblRec
                    Dim myEntity As DBObject = myTrans.GetObject(myId, OpenMode.ForRead)

                    If (TypeOf (myEntity) Is BlockReference) Then
                        Dim oBlock As BlockReference = myEntity

                        If oBlock.Name.ToUpper = "PORT" Then
                            Dim coll As AttributeCollection = oBlock.AttributeCollection
                            Dim it As Integer

                            For it = 0 To coll.Count - 1
                                Dim attrId As ObjectId = coll.Item(it)
                                Dim refAttr As AttributeReference = myTrans.GetObject(attrId, OpenMode.ForRead)

                                If refAttr.Tag = "PORT_NAME" Then
                                    ' Only the matching attribute is upgraded to write; every
                                    ' other object stays open for read.
                                    refAttr.UpgradeOpen()
                                    refAttr.Height = 2
                                End If
                            Next
                        End If
                    End If
                Next

                myTrans.Commit()

            Catch exBlkTbl As Autodesk.AutoCAD.Runtime.Exception
                myTrans.Abort()
            Finally
                ' The lock is taken before the transaction starts, and both are released in the
                ' Finally block whether the work commits or aborts.
                myLock.Dispose()
                myTrans.Dispose()
            End Try

        Catch exCurent As Autodesk.AutoCAD.Runtime.Exception
        End Try

    End Sub
End Class

Option Strict Off
Option Explicit On

Imports System.IO
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Windows
Imports System.Drawing.Color
Imports Autodesk.AutoCAD.Colors
Imports HyDrawCAD_BuildSymbol.CBuildSymbol
Imports ObvaRia
Imports VestLocalization.ResManager
Imports HyDrawCAD_CommonFunction.MiscMethods


''' <summary>
''' Dialog that opens the symbol drawing at mvrDwgPath as its own document and lists every
''' model-space block named Port in a grid. Each grid edit, insert, delete and display-text change
''' is written straight into that drawing inside a document lock and a transaction. OK saves and
''' closes the drawing and then renders a preview image from the saved file. Cancel, Escape or any
''' other close discards unsaved changes through FormClosed.
''' </summary>
Friend Class FModifyPort
    Inherits System.Windows.Forms.Form

    Private DrawWindowCaption As String
    Private DrawGrpWindowCaption As String

    Private ConnectionPts(7, 1) As Double
    Private ConnectionPtsTag(7) As String

    'Connection points array(x,y) for each position and pts x and y 
    Private NoOfConnPts As Short

    Private CustPropVal() As String  'custom property value
    Private NoOfCustProp As Short     'custom prop no

    ''' <summary>
    ''' Window of the document that was active when the form loaded; Load reads its state once and
    ''' then overrides it.
    ''' </summary>
    Private oWindow As Autodesk.AutoCAD.Windows.Window

    Private IsControlText As Boolean
    Private ClosedFrmGUI As Boolean
    Private NeedToCreateGIF As Boolean
    Private AddConnToMouse As Boolean

    Private SelectedPortRow As Short

    Private SaveAndClose As Boolean

    Private saveAndCancel As Boolean
    Private isWindowVisible As Boolean
    Private CpointSwitchedon As Boolean = False


    Private strDrawingName As String

    Private LTop, LBottom, LRight, LLeft As Boolean
    ''' <summary>
    ''' Stays False until Load has filled the grid and set chkName. This keeps
    ''' chkName_CheckedChanged from rewriting every attribute while Readports is still setting the
    ''' checkbox.
    ''' </summary>
    Private PageLoad As Boolean = False
    Private AddedDisplayShape() As String
    ''' <summary>
    ''' Settings read from the active document in Load. BtnAdd_Click takes DisplayTextSizeMM from
    ''' it, so Load must have run before any display text is added.
    ''' </summary>
    Private oHydSettings As HyDrawCAD2024_Utility.Settings
    Private mvarCompType As String
    Dim acDocMgr As DocumentCollection

    ''' <summary>
    ''' The drawing being edited. Load first points it at the active document, then at the symbol
    ''' drawing it opens. Because it is declared WithEvents, closing it by any route raises
    ''' BeginDocumentClose, which closes this form.
    ''' </summary>
    Private WithEvents acDoc As Document
    Dim oSymbol As BlockReference

    Dim minBoundryExt(1) As Double
    Dim maxBoundryExt(1) As Double

    ''' <summary>
    ''' Every construction tries to delete the edit log file under the local settings path, ignoring
    ''' any exception. Localisation runs last and uses the Shared resManager, so SetResourceManager
    ''' must have been called before the form is created.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
        MyBase.New()
        InitializeComponent()
        Try
            File.Delete((New HyDrawCAD2024_Utility.CUtility).LocalSettingsPath & "\VESTEditSymbolLog.txt")
        Catch ex As System.Exception
        End Try
        ' Control texts and tooltips are replaced from the resource file after
        ' InitializeComponent, so designer texts are only defaults.
        resManager.UpdateFromResourceFile(Me.Controls, Me.Text)
        resManager.UpdateToolTipFromResourseFile(Me.Controls, ToolTip1)
    End Sub

#Region "Resource Manager Code"
    ' theResourceManager instance and methods.
    ' Added for localization.
    Private Shared resManager As VestLocalization.ResManager

    ' Allow the owner of this form to set the resourcemanager
    Public Shared Sub SetResourceManager(ByVal oResourceManager As VestLocalization.ResManager)
        ' Shared by every instance of the form; all message texts, combo items and the delete
        ' tooltip are looked up through it.
        resManager = oResourceManager
    End Sub
    ''' <summary>
    ''' ProcessCmdKey sets these flags when Escape is pressed. PressedESC means the user confirmed
    ''' closing, and PressedESCANDCancel means they backed out. CmdCancel_Click reads them because
    ''' Escape also reaches the Cancel button.
    ''' </summary>
    Dim PressedESC As Boolean = False
    Dim PressedESCANDCancel As Boolean = False
    ''' <summary>
    ''' Escape arrives here through the form's CancelButton after ProcessCmdKey has set the flags. A
    ''' confirmed Escape leaves ClosedFrmGUI False, a plain click sets it True, and a declined
    ''' Escape changes nothing.
    ''' </summary>
    Private Sub CmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
        If PressedESC = True Then
            ClosedFrmGUI = False
        ElseIf PressedESCANDCancel = True Then
        Else
            ClosedFrmGUI = True
        End If
        ' Only a declined Escape keeps the form open; the drawing itself is discarded later in
        ' FormClosed. The cancel flag is cleared afterwards, so the next Escape is judged afresh.
        If PressedESCANDCancel = False Then
            ReleasesMemory()
            Me.Close()
        End If
        PressedESCANDCancel = False
    End Sub
#End Region

    'Insert a new port block at a picked point
    Private Sub cmdInsert_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdInsert.Click
        ' The dialog is hidden so the user can pick a point in the drawing. The Finally shows it
        ' again whether InsertPort returns normally or throws.
        Me.Visible = False
        Try
            InsertPort()
            acedPostCommandPrompt()
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
        Finally
            Me.Visible = True
        End Try
    End Sub

    ''' <summary>
    ''' Adds a Port block reference at a picked point in model space, gives it attributes from the
    ''' block definition, and writes the typed name through its PORT_NAME attribute. The block
    ''' definition is imported from the library's Port.dwg the first time and reused by name
    ''' afterwards. A matching grid row is appended once the transaction commits.
    ''' </summary>
    Public Sub InsertPort()
        msgboxCap = resManager.GetString("EditPortMasterSymbol")
        ' A name made only of spaces counts as empty; the message is shown and the text box keeps
        ' what was typed.
        If Me.TxtPortName.Text.Trim = "" Then

            MsgBox(resManager.GetString("EnterPortName"), _
                MsgBoxStyle.OkOnly, msgboxCap)
            Exit Sub
        End If

        Dim dwgFileName As String
        ' Path under the symbol library folder. If Port.dwg is missing, nothing is inserted even
        ' when a Port definition already exists in the drawing.
        dwgFileName = (New HyDrawCAD2024_Utility.CUtility).SymbolLibraryPath & "" & "\Miscellaneous Symbols\dwg\Port.dwg"
        If File.Exists(dwgFileName) = False Then
            MsgBox(resManager.GetString("PortSymbolNotExistInLibrary"), _
                MsgBoxStyle.OkOnly, msgboxCap)
            Exit Sub
        End If
        Dim strPortName As String

        ' The name is captured and the text box cleared before the point prompt. If the user
        ' cancels the pick, the typed name is already gone.
        strPortName = Me.TxtPortName.Text
        Dim oBlockName As String = "Port"
        Me.TxtPortName.Text = String.Empty
        ' Get the current database and start the Transaction Manager

        Dim pPtRes As PromptPointResult
        Dim pPtOpts As PromptPointOptions

        ' Prompt for the start point
        pPtOpts = New PromptPointOptions(resManager.GetString("SpecifyPortInsertionPoint"))
        pPtRes = acDoc.Editor.GetPoint(pPtOpts)
        ' Escape or any result other than OK returns before any transaction or lock is opened.
        If pPtRes.Status <> PromptStatus.OK Then Exit Sub

        Dim ptInsert As Point3d
        ptInsert = pPtRes.Value
        ' Writing to the document from form code needs a document lock. Both the lock and the
        ' transaction are released in Finally, whatever the outcome.
        Dim acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction()
        Dim oDocLock As DocumentLock
        oDocLock = acDoc.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)

        Try

            Dim blkTbl As BlockTable
            Dim blkTblRec As BlockTableRecord
            blkTbl = acTrans.GetObject(acDoc.Database.BlockTableId, OpenMode.ForRead)

            blkTblRec = acTrans.GetObject(blkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
            Dim blockId As ObjectId = ObjectId.Null
            Dim nestedBlkTblRec As BlockTableRecord
            Dim acBlkRef As BlockReference
            Dim oent As Entity

            ' An existing definition named Port is reused as it is. Otherwise Port.dwg is read
            ' into a side database and inserted as a new block definition, which is renamed Port
            ' so that later inserts and the PORT scans below find it.
            If blkTbl.Has(oBlockName) = True Then
                nestedBlkTblRec = acTrans.GetObject(blkTbl(oBlockName), OpenMode.ForRead)
                blockId = nestedBlkTblRec.Id
            Else
                Dim oNestedSymbol As New Database(False, True)
                ' The file is opened with shared read access. The side database is disposed once
                ' reading and inserting are done, whether or not they succeed.
                Try
                    oNestedSymbol.ReadDwgFile(dwgFileName, FileShare.Read, True, "")
                    blockId = acDoc.Database.Insert(String.Empty, oNestedSymbol, True)
                Finally
                    oNestedSymbol.Dispose()
                End Try

                nestedBlkTblRec = acTrans.GetObject(blockId, OpenMode.ForWrite)
                nestedBlkTblRec.Name = oBlockName
            End If


            acBlkRef = New BlockReference(ptInsert, blockId)
            blkTblRec.AppendEntity(acBlkRef)

            acTrans.AddNewlyCreatedDBObject(acBlkRef, True)
            ' A new block reference gets no attributes by itself. For each attribute definition in
            ' the Port block, an AttributeReference is built with the reference's transform and
            ' attached, which gives every port its PORT_NAME attribute.
            Dim nestBlkEnts As BlockTableRecordEnumerator
            nestBlkEnts = nestedBlkTblRec.GetEnumerator()
            While nestBlkEnts.MoveNext()
                oent = acTrans.GetObject(nestBlkEnts.Current, OpenMode.ForWrite)
                If TypeOf (oent) Is AttributeDefinition Then
                    Dim attDef As AttributeDefinition
                    attDef = oent

                    'Add an attribute reference to the Block Reference
                    Dim attRef As New AttributeReference

                    attRef.SetAttributeFromBlock(attDef, acBlkRef.BlockTransform)
                    acBlkRef.AttributeCollection.AppendAttribute(attRef)
                    acTrans.AddNewlyCreatedDBObject(attRef, True)
                    ' This tag test ignores case, unlike the exact PORT_NAME comparisons in the
                    ' scans below.
                    If attRef.Tag.ToUpper = "PORT_NAME" Then
                        'Saving Port Name
                        SavePortName(acTrans, attRef, strPortName)
                    End If
                End If
            End While

            ' The row is added only after Commit succeeds, so a failed insert leaves the grid
            ' unchanged.
            acTrans.Commit()
            acDoc.Editor.Regen()
            ' The row's Tag receives the block handle value. Every later edit finds its block by
            ' comparing handles, never by name.
            addNewPortToList(strPortName, acBlkRef)
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            acTrans.Abort()
            MsgBox(ex.Message, , msgboxCap)
        Finally
            oDocLock.Dispose()
            acTrans.Dispose()
        End Try

    End Sub


    ''' <summary>
    ''' Column 0 gets the 1-based row number, and column 1 the name, which is also copied to the
    ''' cell Tag. CellEndEdit compares Value with that Tag to tell whether the name really changed.
    ''' Example: on a grid with 3 rows, Add returns 3 and the ID becomes 4.
    ''' </summary>
    Private Sub addNewPortToList(ByVal PortName As String, ByVal PortblkRef As BlockReference)
        Dim RowNo As Integer
        RowNo = Me.DataGridViewPorts.Rows.Add
        Me.DataGridViewPorts.Rows(RowNo).Cells(0).Value = RowNo + 1
        Me.DataGridViewPorts.Rows(RowNo).Cells(1).Value = PortName
        Me.DataGridViewPorts.Rows(RowNo).Cells(1).Tag = PortName
        Me.DataGridViewPorts.Rows(RowNo).Tag = PortblkRef.Handle.Value
    End Sub
    'To Save The Computed Value In "DWG".
    Private Sub cmdSave_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdSave.Click

        ' When no command is running, the drawing is saved to mvrDwgPath and closed. Otherwise it
        ' is saved there at once, then two Chr(3) characters are queued to cancel the running
        ' command, followed by a _CLOSE command.
        If acDoc IsNot Nothing Then
            If acDoc.CommandInProgress = "" Then
                acDoc.CloseAndSave(mvrDwgPath)
            Else
                Using acDoc.LockDocument()
                    acDoc.Database.SaveAs(mvrDwgPath, DwgVersion.Current)
                End Using
                acDoc.SendStringToExecute(Chr(3) & Chr(3), True, False, False)
                acDoc.SendStringToExecute("_CLOSE ", True, False, False)
            End If
        End If

        Try
            ' SaveImage reopens mvrDwgPath from disk, so the preview shows what was saved just
            ' above.
            SaveImage()
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
        End Try

        ' Once the symbol drawing and the preview document are closed, whichever document is now
        ' active is maximised and made current. acDoc is cleared before the dialog closes, so
        ' FormClosed leaves that document open.
        Dim oActiveDoc As Document = Me.acDocMgr.MdiActiveDocument
        oActiveDoc.Window.WindowState = Autodesk.AutoCAD.Windows.Window.State.Maximized

        acDocMgr.CurrentDocument = oActiveDoc
        acDoc = Nothing

        Me.Close()
    End Sub

    ''' <summary>
    ''' The same collection pass that Cancel runs also happens on disposal, so it occurs even when
    ''' the form is closed by Save or by the document closing.
    ''' </summary>
    Private Sub FModifyMaster_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        ReleasesMemory()
    End Sub


    ''' <summary>
    ''' Discards unsaved changes in whatever document acDoc holds at the moment the form closes,
    ''' using the same command-in-progress check as cmdSave_Click. Any exception is swallowed.
    ''' </summary>
    Private Sub FModifyMaster_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        Try
            If acDoc IsNot Nothing Then
                If acDoc.CommandInProgress = "" Then
                    acDoc.CloseAndDiscard()
                Else
                    acDoc.SendStringToExecute(Chr(3) & Chr(3), True, False, False)
                    acDoc.SendStringToExecute("_Close ", True, False, False)
                End If
            End If
        Catch
        End Try
    End Sub

    ' to catch Escape key
    Protected Overloads Overrides Function ProcessCmdKey(ByRef msg As System.Windows.Forms.Message, ByVal keyData As System.Windows.Forms.Keys) As Boolean
        ' 27 is the Escape key code. The confirmation only sets the flags; the key still goes on
        ' to base processing, which presses the Cancel button.
        If msg.WParam.ToInt32 = 27 Then
            If MsgBox(resManager.GetString("AreYouSureYouWantToClose"), MsgBoxStyle.OkCancel, msgboxCap) = MsgBoxResult.Ok Then
                PressedESC = True
                PressedESCANDCancel = False
            Else
                PressedESC = False
                PressedESCANDCancel = True
            End If
        End If
        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function

    ''' <summary>
    ''' Scales a size designed at 96 DPI by the form's horizontal DPI. Example: at 144 DPI the
    ''' factor is 1.5, so 206 becomes 309. Without a form the value comes back unchanged.
    ''' </summary>
    Public Shared Function ChangeDimValueAccordingToDPI(ByVal Value As Double, ByVal CurrentForm As System.Windows.Forms.Form) As Double
        Try
            If CurrentForm IsNot Nothing Then
                Dim g As System.Drawing.Graphics = CurrentForm.CreateGraphics
                Dim hPixel As Double = g.DpiX / 96.0F
                Dim Val As Double = (Value * hPixel)
                g.Dispose()
                Return Val
            Else
                Return Value
            End If
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
        End Try
    End Function

    ''' <summary>
    ''' Caption for message boxes. Load sets it to the EditSymbol text and InsertPort replaces it
    ''' with EditPortMasterSymbol, so later messages use whichever ran last.
    ''' </summary>
    Dim msgboxCap As String = String.Empty
    ''' <summary>
    ''' Order matters here. The layout comes first, then the drawing opens and becomes acDoc. The
    ''' combo lists are filled before Readports adds rows, and the grid is sorted by name. PageLoad
    ''' is set only after Readports has set chkName, so that change does not rewrite attributes.
    ''' </summary>
    Private Sub FModifyMaster_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        SplitContainer1.SplitterDistance = CInt(ChangeDimValueAccordingToDPI(206, Me))
        ' PortExpanded is the user setting that butMax_Click writes. The widths 427 and 220 are
        ' the 96-DPI form widths with and without the right-hand panel.
        If My.Settings.PortExpanded = True Then
            butMax.Text = "<<"
            Me.SplitContainer1.Panel2Collapsed = False
            Me.Width = CInt(ChangeDimValueAccordingToDPI(427, Me))
        Else
            butMax.Text = ">>"
            Me.SplitContainer1.Panel2Collapsed = True
            Me.Width = CInt(ChangeDimValueAccordingToDPI(220, Me))
        End If
        msgboxCap = resManager.GetString("EditSymbol")
        acDoc = Application.DocumentManager.MdiActiveDocument
        oWindow = acDoc.Window
        WindowState = oWindow.WindowState
        ' The state copied from the drawing window is overwritten at once, so the form always
        ' opens Normal.
        WindowState = System.Windows.Forms.FormWindowState.Normal
        Try
            ' Settings are read from the document that was active before the symbol drawing opens.
            oHydSettings = HyDrawCAD2024_Utility.CUtility.ReadData(Application.DocumentManager.MdiActiveDocument)
            ' This flag is Shared, so it switches off the cross-thread check for every control in
            ' the process, not just this form.
            Control.CheckForIllegalCrossThreadCalls = False
            ' If the drawing file is missing, Load stops here. acDoc is cleared so the previously
            ' active document is left alone, the grid is not filled and PageLoad stays False.
            If File.Exists(mvrDwgPath) = False Then
                MsgBox(resManager.GetString("DrawingFileNotExistOrUsingEvalVersion"), _
                    MsgBoxStyle.OkOnly, msgboxCap)
                acDoc = Nothing
                cmdInsert.Enabled = False
                Exit Sub
            Else
                Try
                    acDocMgr = Application.DocumentManager

                    ' Opens the drawing read-write and queues a zoom to extents in it, so the
                    ' whole symbol is in view.
                    acDoc = acDocMgr.Open(mvrDwgPath, False)
                    acDoc.SendStringToExecute("_Zoom" & vbCr & "_E" & vbCr, True, False, False)
                Catch ex As Autodesk.AutoCAD.Runtime.Exception
                    ' When Open fails, acDoc is cleared so the previously active document is left
                    ' alone, and Load stops here.
                    acDoc = Nothing
                    cmdInsert.Enabled = False
                    MsgBox(resManager.GetString("UnableToOpenDrawing"), _
                        MsgBoxStyle.OkOnly, msgboxCap)
                    Exit Sub
                End Try
            End If

            ' The combo items must exist before rows are added. SavePortName also compares cell
            ' values with PortType.Items(0) and Items(1).
            AddApplicationTypeDGV()
            AddConnectionTypeDGV()
            AddPortTypeDGV()

            Readports()
            ' The grid is disabled only when Readports found no Port block.
            If DataGridViewPorts.Rows.Count = 0 Then
                DataGridViewPorts.Enabled = False
            End If
            ' Each row keeps its block handle in Tag, so reordering rows does not break the link
            ' between a row and its block.
            ' The first row's name cell went into edit (EditOnEnter) before its value was set: the
            ' edit is dropped so the sort doesn't commit its empty text over the name.
            DataGridViewPorts.CancelEdit()
            DataGridViewPorts.Sort(DataGridViewPorts.Columns("NewName"), System.ComponentModel.ListSortDirection.Ascending)
            PageLoad = True

            SetControlState()
            LocadDisplayProperty()
            ' Clears the selection the grid makes by default, so no row shows drop-down buttons
            ' until the user picks one.
            DataGridViewPorts.ClearSelection()
        Catch ex As Autodesk.AutoCAD.Runtime.Exception

        End Try

    End Sub

    ''' <summary>
    ''' Item order matters: SavePortName writes INT for Items(0) and EXT for Items(1) into the
    ''' PORT_TYPE attribute.
    ''' </summary>
    Private Sub AddPortTypeDGV()

        Me.PortType.Items.Clear()
        Me.PortType.Items.Add(resManager.GetString("Internal"))
        Me.PortType.Items.Add(resManager.GetString("External"))

    End Sub

    ''' <summary>
    ''' ComboBox_SelectedIndexChanged compares the pick with the localised Electrical text to lock
    ''' the connection and port type cells of that row.
    ''' </summary>
    Private Sub AddApplicationTypeDGV()

        Me.ApplicationType.Items.Clear()
        Me.ApplicationType.Items.Add(resManager.GetString("Hydraulic"))
        Me.ApplicationType.Items.Add(resManager.GetString("Pneumatic"))
        Me.ApplicationType.Items.Add(resManager.GetString("Electrical"))

    End Sub

    ''' <summary>
    ''' Unlike the other lists, these texts are not localised. The chosen text is written unchanged
    ''' into the FREE2 attribute.
    ''' </summary>
    Private Sub AddConnectionTypeDGV()
        Me.ConnectionType.Items.Clear()
        Me.ConnectionType.Items.Add("Pressure")
        Me.ConnectionType.Items.Add("Tank")
        Me.ConnectionType.Items.Add("Pilot")
        Me.ConnectionType.Items.Add("Drain")
        Me.ConnectionType.Items.Add("Suction")
    End Sub

    ''' <summary>
    ''' Turns the named layer on or off, creating it in yellow with a 0.25 mm lineweight when it is
    ''' absent. Names are matched exactly, case included. IsOff is the inverse of IsVisible, so
    ''' passing False hides everything on that layer.
    ''' </summary>
    Private Sub ChangeSolinoidLayer(ByVal LayerName As String, ByVal IsVisible As Boolean)
        Dim acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction()
        Dim oDocLock As DocumentLock
        oDocLock = acDoc.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
        Try
            Dim flgLayerExist As Boolean = False
            Dim acLyrTbl As LayerTable
            Dim acLyrTblRec As LayerTableRecord

            acLyrTbl = acTrans.GetObject(acDoc.Database.LayerTableId, OpenMode.ForRead)

            For Each sLayer As ObjectId In acLyrTbl
                acLyrTblRec = acTrans.GetObject(sLayer, OpenMode.ForRead)

                If acLyrTblRec.Name = LayerName Then
                    flgLayerExist = True
                    ' Records are opened for read during the scan and only the matching one is
                    ' upgraded, so other layers are never opened for write.
                    acLyrTblRec.UpgradeOpen()
                    acLyrTblRec.IsOff = (IsVisible = False)

                    Exit For
                End If
            Next
            If flgLayerExist = False Then
                acLyrTbl.UpgradeOpen()
                acLyrTblRec = New LayerTableRecord()
                acLyrTblRec.Name = LayerName
                acLyrTblRec.Color = Color.FromColor(System.Drawing.Color.Yellow)
                acLyrTblRec.LineWeight = LineWeight.LineWeight025 ' Set the layer's line weight
                acLyrTblRec.IsOff = (IsVisible = False)
                acLyrTbl.Add(acLyrTblRec)
                acTrans.AddNewlyCreatedDBObject(acLyrTblRec, True)
            End If


            acTrans.Commit()
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            acTrans.Abort()
        Finally
            acTrans.Dispose()
            oDocLock.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' Reopens the saved drawing, erases its model-space attribute definitions and measures the
    ''' combined extents of the remaining visible entities. It then renders a preview to mvrrGIFPath
    ''' at a size derived from those extents. The document is closed with CloseAndDiscard, so the
    ''' erasures and colour changes made here never reach the drawing file.
    ''' </summary>
    Private Sub SaveImage()

        Dim gifWidth As UInteger
        Dim gifHeight As UInteger

        Dim minExt(1) As Double
        Dim maxExt(1) As Double


        ' Open the Symbol drawing in the document
        acDoc = acDocMgr.Open(mvrDwgPath)

        Dim acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction()
        Dim oDocLock As DocumentLock
        oDocLock = acDoc.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)

        Dim acBlkTbl As BlockTable
        Dim acBlkTblRec As BlockTableRecord


        acBlkTbl = acTrans.GetObject(acDoc.Database.BlockTableId, OpenMode.ForRead)
        acBlkTblRec = acTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite)

        Dim nestBlkEnts As BlockTableRecordEnumerator
        nestBlkEnts = acBlkTblRec.GetEnumerator()
        Try
            Dim entBlk As Entity
            Dim flgFirstFound As Boolean
            ' The first visible entity seeds both corners, and each later one can only widen them.
            ' If model space holds nothing visible, both corners stay at 0 and the image falls
            ' back to its minimum size.
            flgFirstFound = True
            While nestBlkEnts.MoveNext()
                entBlk = acTrans.GetObject(nestBlkEnts.Current, OpenMode.ForRead)
                ' Attribute definitions are erased so their placeholder text neither appears in
                ' the preview nor counts toward its size.
                If TypeOf entBlk Is AttributeDefinition Then
                    entBlk.UpgradeOpen()
                    entBlk.Erase()
                ElseIf entBlk.Visible Then
                    Dim extLen As Extents3d = entBlk.GeometricExtents
                    If flgFirstFound Then
                        minExt(0) = extLen.MinPoint.X
                        minExt(1) = extLen.MinPoint.Y

                        maxExt(0) = extLen.MaxPoint.X
                        maxExt(1) = extLen.MaxPoint.Y
                        flgFirstFound = False
                    Else
                        ' Example: extents (0,0)-(10,5) followed by (-2,1)-(8,9) give a minimum of
                        ' (-2,0) and a maximum of (10,9).
                        If extLen.MinPoint.X <= minExt(0) Then
                            minExt(0) = extLen.MinPoint.X
                        End If

                        If extLen.MinPoint.Y <= minExt(1) Then
                            minExt(1) = extLen.MinPoint.Y
                        End If

                        If extLen.MaxPoint.X >= maxExt(0) Then
                            maxExt(0) = extLen.MaxPoint.X
                        End If

                        If extLen.MaxPoint.Y >= maxExt(1) Then
                            maxExt(1) = extLen.MaxPoint.Y
                        End If
                    End If

                End If
            End While
            acTrans.Commit()
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            acTrans.Abort()
        Finally
            oDocLock.Dispose()
            acTrans.Dispose()
        End Try

        ChangeSymbolToNonColor(acDoc)

        acDoc.Editor.Regen()

        ' Assigning to UInteger rounds to whole units before the 3.9 scale. Example: a width of
        ' 40.3 becomes 40, then 156. A scaled width over 256 is clamped to 256 while the height is
        ' multiplied by 256/width. Example: 312 by 78 becomes 256 by 64. A width under 116 is
        ' raised to 116, and a height under 40 to 40.
        gifWidth = Math.Abs(maxExt(0) - minExt(0))
        gifHeight = Math.Abs(maxExt(1) - minExt(1))
        gifWidth = gifWidth * 3.9
        gifHeight = gifHeight * 3.9
        If gifWidth > 256 Then
            gifHeight = CUInt(gifHeight * 256 / gifWidth)
            gifWidth = 256
        ElseIf gifWidth < 116 Then
            gifWidth = 116
        End If
        If gifHeight < 40 Then
            gifHeight = 40
        End If
        Dim pBackColor As UInteger
        'Save the image with a white background.
        Try
            ' The model background is set to white only for the capture and put back afterwards.
            ' Failures to read or set the preference are ignored.
            pBackColor = Autodesk.AutoCAD.ApplicationServices.Application.Preferences.Display.GraphicsWinModelBackgrndColor
            Autodesk.AutoCAD.ApplicationServices.Application.Preferences.Display.GraphicsWinModelBackgrndColor = System.Convert.ToUInt32(System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.White))

        Catch
        End Try
        Dim oSym As Object
        Dim OLnSmth As Object
        ' HQGEOM and LINESMOOTHING are turned off just for CaptureImage, and their earlier values
        ' are put back straight after it.
        oSym = Autodesk.AutoCAD.ApplicationServices.Core.Application.GetSystemVariable("HQGEOM")
        If oSym = 1 Then
            Autodesk.AutoCAD.ApplicationServices.Core.Application.SetSystemVariable("HQGEOM", 0)
        End If
        'smooth circle
        OLnSmth = Autodesk.AutoCAD.ApplicationServices.Core.Application.GetSystemVariable("LINESMOOTHING")
        Autodesk.AutoCAD.ApplicationServices.Core.Application.SetSystemVariable("LINESMOOTHING", 0)
        CaptureImage(acDoc, mvrrGIFPath, CInt(gifWidth), CInt(gifHeight))
        Autodesk.AutoCAD.ApplicationServices.Core.Application.SetSystemVariable("LINESMOOTHING", OLnSmth)
        Autodesk.AutoCAD.ApplicationServices.Core.Application.SetSystemVariable("HQGEOM", oSym)

        Try
            Autodesk.AutoCAD.ApplicationServices.Application.Preferences.Display.GraphicsWinModelBackgrndColor = pBackColor

        Catch
        End Try
        acDoc.CloseAndDiscard()


    End Sub

    ''' <summary>
    ''' Returns True when the text carries xdata under any of the four solenoid application names;
    ''' the checks run in turn and the first hit returns.
    ''' </summary>
    Private Function IsSolenoidTextEntity(ByVal blkEntity As DBText) As Boolean
        If blkEntity.GetXDataForApplication("Solenoid1ID") IsNot Nothing Then
            Return True
        End If
        If blkEntity.GetXDataForApplication("Solenoid2ID") IsNot Nothing Then
            Return True
        End If

        If blkEntity.GetXDataForApplication("Solenoid1Function") IsNot Nothing Then
            Return True
        End If

        If blkEntity.GetXDataForApplication("Solenoid2Function") IsNot Nothing Then
            Return True
        End If
        Return False

    End Function
    'Write the grid values back to the port attributes.
    Private Function SavePortName() As Boolean
        ' Writes the grid back to the drawing, using a separate lock and transaction for each row.
        ' Each row scans every Port block in model space and writes only into the one whose handle
        ' equals the row's Tag. PORT_NAME goes through the three-argument SavePortName. PORT_TYPE,
        ' FREE2 and FREE1 take the port type, connection type and application type cells, and
        ' cells still Nothing are skipped. With n rows and m entities, the scan visits n×m
        ' entities.
        Try
            Dim nRows As Integer
            Dim nCols As Integer
            nRows = DataGridViewPorts.RowCount
            ' Rows hidden after a delete are still visited. Their block has been erased, so no
            ' handle matches and nothing is written for them.
            For nCols2 As Integer = 0 To nRows - 1
                Dim acDocLock As DocumentLock
                acDocLock = acDoc.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
                Dim acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction()
                Try
                    Dim blkTbl As BlockTable
                    Dim blkTblRec As BlockTableRecord
                    blkTbl = acTrans.GetObject(acDoc.Database.BlockTableId, OpenMode.ForRead)
                    blkTblRec = acTrans.GetObject(blkTbl(BlockTableRecord.ModelSpace), OpenMode.ForRead)

                    Dim entBlk As DBObject

                    Dim nestBlkEnts As BlockTableRecordEnumerator
                    nestBlkEnts = blkTblRec.GetEnumerator()
                    While nestBlkEnts.MoveNext()
                        entBlk = acTrans.GetObject(nestBlkEnts.Current, OpenMode.ForRead)
                        If TypeOf (entBlk) Is BlockReference Then
                            Dim blkRef As BlockReference
                            blkRef = entBlk

                            If blkRef.Name.ToUpper = "PORT" Then
                                Dim acAttColl As AttributeCollection = blkRef.AttributeCollection
                                Dim attRef As AttributeReference

                                For nCols = 0 To acAttColl.Count - 1
                                    attRef = acTrans.GetObject(acAttColl(nCols), OpenMode.ForRead)

                                    ' Tags are compared exactly here, case included.
                                    If attRef.Tag = "PORT_NAME" Then
                                        If blkRef.Handle.Value = Me.DataGridViewPorts.Rows(nCols2).Tag Then

                                            SavePortName(acTrans, attRef, DataGridViewPorts.Rows(nCols2).Cells(1).Value)
                                        End If
                                    ElseIf attRef.Tag = "PORT_TYPE" Then
                                        If blkRef.Handle.Value = Me.DataGridViewPorts.Rows(nCols2).Tag AndAlso Me.DataGridViewPorts.Rows(nCols2).Cells(4).Value IsNot Nothing Then
                                            attRef.UpgradeOpen()
                                            ' Matching uses the displayed, localised text.
                                            ' Example: a cell holding the second PortType item
                                            ' makes the attribute EXT; a value equal to neither
                                            ' item clears it.
                                            If Me.DataGridViewPorts.Rows(nCols2).Cells(4).Value = PortType.Items(0) Then
                                                DirectCast(attRef, DBText).TextString = "INT"
                                            ElseIf Me.DataGridViewPorts.Rows(nCols2).Cells(4).Value = PortType.Items(1) Then
                                                DirectCast(attRef, DBText).TextString = "EXT"
                                            Else
                                                DirectCast(attRef, DBText).TextString = ""
                                            End If

                                        End If
                                    ElseIf attRef.Tag = "FREE2" Then
                                        If blkRef.Handle.Value = Me.DataGridViewPorts.Rows(nCols2).Tag AndAlso Me.DataGridViewPorts.Rows(nCols2).Cells(3).Value IsNot Nothing Then
                                            attRef.UpgradeOpen()
                                            DirectCast(attRef, DBText).TextString = Me.DataGridViewPorts.Rows(nCols2).Cells(3).Value
                                        End If
                                    ElseIf attRef.Tag = "FREE1" Then
                                        If blkRef.Handle.Value = Me.DataGridViewPorts.Rows(nCols2).Tag AndAlso Me.DataGridViewPorts.Rows(nCols2).Cells(2).Value IsNot Nothing Then
                                            attRef.UpgradeOpen()
                                            DirectCast(attRef, DBText).TextString = Me.DataGridViewPorts.Rows(nCols2).Cells(2).Value
                                        End If


                                    End If
                                Next

                            End If
                        End If
                    End While
                    acTrans.Commit()
                Catch ex As Autodesk.AutoCAD.Runtime.Exception
                    ' A failure aborts only this row's changes; rows already processed stay
                    ' committed.
                    acTrans.Abort()
                Finally
                    acDocLock.Dispose()
                    acTrans.Dispose()
                End Try
            Next
            ' Returns False only for a failure outside the per-row handling, since each row
            ' catches its own AutoCAD exceptions.
            Return True
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Return False
        End Try

    End Function


    ''' <summary>
    ''' Re-applies every port name to its PORT_NAME attribute under the current chkName state, all
    ''' in one transaction. It loops over blocks first and looks up rows by handle, the reverse of
    ''' SavePortName. Only the name is touched, never the type attributes.
    ''' </summary>
    Private Sub DiplayPortName()
        Dim acDocLock As DocumentLock
        acDocLock = acDoc.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
        Dim acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction()
        Try
            Dim blkTbl As BlockTable
            Dim blkTblRec As BlockTableRecord
            blkTbl = acTrans.GetObject(acDoc.Database.BlockTableId, OpenMode.ForRead)
            blkTblRec = acTrans.GetObject(blkTbl(BlockTableRecord.ModelSpace), OpenMode.ForRead)
            Dim entBlk As DBObject

            Dim nestBlkEnts As BlockTableRecordEnumerator
            nestBlkEnts = blkTblRec.GetEnumerator()
            While nestBlkEnts.MoveNext()
                entBlk = acTrans.GetObject(nestBlkEnts.Current, OpenMode.ForRead)
                If TypeOf (entBlk) Is BlockReference Then
                    Dim blkRef As BlockReference
                    blkRef = entBlk

                    If blkRef.Name.ToUpper = "PORT" Then
                        Dim acAttColl As AttributeCollection = blkRef.AttributeCollection
                        Dim attRef As AttributeReference

                        For nCols As Integer = 0 To acAttColl.Count - 1
                            attRef = acTrans.GetObject(acAttColl(nCols), OpenMode.ForRead)
                            If attRef.Tag = "PORT_NAME" Then
                                For nCols2 As Integer = 0 To Me.DataGridViewPorts.Rows.Count - 1
                                    If blkRef.Handle.Value = Me.DataGridViewPorts.Rows(nCols2).Tag Then
                                        SavePortName(acTrans, attRef, DataGridViewPorts.Rows(nCols2).Cells(1).Value)
                                    End If
                                Next

                            End If
                        Next

                    End If
                End If
            End While
            acTrans.Commit()
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            acTrans.Abort()
        Finally
            acDocLock.Dispose()
            acTrans.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' Sets the attribute text to the trimmed name when chkName is checked, or clears it when not.
    ''' It stores xdata under the PortName application holding the untrimmed name and a display
    ''' code: 2 when checked, 3 when not. The attribute entity is then hidden. Example: " P1 " with
    ''' the box checked gives text "P1" and xdata (" P1 ", 2). The attribute is upgraded here, so
    ''' callers may pass it open for read.
    ''' </summary>
    Private Sub SavePortName(ByVal otrans As Transaction, ByVal oAttr As AttributeReference, _
            ByVal PortName As String)
        ' Nothing becomes an empty string, so Trim does not throw and the xdata still gets a
        ' string item.
        If PortName Is Nothing Then PortName = String.Empty

        oAttr.UpgradeOpen()
        DirectCast(oAttr, DBText).TextString = String.Empty

        Dim Display As Double
        If chkName.Checked Then
            DirectCast(oAttr, DBText).TextString = PortName.Trim
            Display = 2
        ElseIf chkName.Checked Then
            DirectCast(oAttr, DBText).TextString = PortName
            Display = 0
        ElseIf chkName.Checked = False Then
            DirectCast(oAttr, DBText).TextString = String.Empty
            Display = 3
        End If

        Dim resBuf As New ResultBuffer
        resBuf.Add(New TypedValue(DxfCode.ExtendedDataRegAppName, "PortName"))
        resBuf.Add(New TypedValue(DxfCode.ExtendedDataAsciiString, PortName))
        resBuf.Add(New TypedValue(DxfCode.ExtendedDataReal, Display))

        Dim rat As RegAppTable
        ' An application name must be registered in the RegAppTable before xdata using it can be
        ' attached. It is added once per drawing and found by Has afterwards.
        rat = acDoc.Database.RegAppTableId.GetObject(OpenMode.ForWrite)
        If rat.Has(resBuf.AsArray(0).Value) = False Then
            Dim ratr As New RegAppTableRecord
            ratr.Name = CStr(resBuf.AsArray(0).Value)
            rat.Add(ratr)
            otrans.AddNewlyCreatedDBObject(ratr, True)
        End If
        ' Assigning XData replaces any earlier PortName data on this attribute with the new name
        ' and code.
        oAttr.XData = resBuf
        DirectCast(oAttr, Entity).Visible = False

    End Sub
    ''' <summary>
    ''' Adds one grid row per Port block in model space, in drawing order, taking each name from the
    ''' PortName xdata through GetPortNameOfShape. Only the ID, name and handle are filled; the type
    ''' columns start empty whatever the attributes hold. A Port block without a PORT_NAME attribute
    ''' still gets a row, but with no ID, name or handle.
    ''' </summary>
    Private Sub Readports()
        Dim strSolenoidName As String = String.Empty
        Dim SolenoidID As String = String.Empty
        Dim oSymbol As New SymbolProperty(acDoc)
        Try
            With DataGridViewPorts
                ' Header height is 25 at 96 DPI, scaled by the form's DPI.
                .ColumnHeadersHeight = CInt(ChangeDimValueAccordingToDPI(25, Me))
                .AllowUserToAddRows = False
                .AllowUserToDeleteRows = False
                .AllowUserToResizeRows = False
                .AllowUserToOrderColumns = False
                .ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.BottomLeft
                .DefaultCellStyle.Alignment = DataGridViewContentAlignment.BottomLeft

                Dim strPortName As String = String.Empty
                ' One Display value serves all ports, so the checkbox follows the code of the last
                ' port read. With no ports it stays 0 and the box ends up checked.
                Dim Display As Integer = 0
                Dim acDocLock As DocumentLock
                ' The lock allows writes because GetPortNameOfShape may attach new xdata and reset
                ' the attribute text.
                acDocLock = acDoc.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
                Dim acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction()
                Try
                    Dim blkTbl As BlockTable
                    Dim blkTblRec As BlockTableRecord
                    blkTbl = acTrans.GetObject(acDoc.Database.BlockTableId, OpenMode.ForRead)
                    blkTblRec = acTrans.GetObject(blkTbl(BlockTableRecord.ModelSpace), OpenMode.ForRead)

                    Dim entBlk As DBObject

                    Dim nestBlkEnts As BlockTableRecordEnumerator
                    nestBlkEnts = blkTblRec.GetEnumerator()
                    While nestBlkEnts.MoveNext()
                        entBlk = acTrans.GetObject(nestBlkEnts.Current, OpenMode.ForRead)
                        If TypeOf (entBlk) Is BlockReference Then
                            Dim blkRef As BlockReference
                            blkRef = entBlk
                            If blkRef.Name.ToUpper = "PORT" Then
                                Dim nRowIndex As Integer
                                nRowIndex = DataGridViewPorts.Rows.Add()

                                Dim acAttColl As AttributeCollection = blkRef.AttributeCollection
                                Dim attRef As AttributeReference

                                For nCols As Integer = 0 To acAttColl.Count - 1
                                    attRef = acTrans.GetObject(acAttColl(nCols), OpenMode.ForRead)
                                    If attRef.Tag = "PORT_NAME" Then
                                        Me.DataGridViewPorts.Rows(nRowIndex).Cells(0).Value = (nRowIndex + 1)
                                        GetPortNameOfShape(acTrans, attRef, strPortName, Display)
                                        Me.DataGridViewPorts.Rows(nRowIndex).Cells(1).Value = strPortName
                                        Me.DataGridViewPorts.Rows(nRowIndex).Cells(1).Tag = strPortName
                                        Me.DataGridViewPorts.Rows(nRowIndex).Tag = blkRef.Handle.Value
                                        Me.DataGridViewPorts.Rows(nRowIndex).Cells(5).ToolTipText = resManager.GetString("DeletePort")
                                    End If
                                Next

                            End If
                        End If
                    End While
                    acTrans.Commit()
                Catch ex As Autodesk.AutoCAD.Runtime.Exception
                    acTrans.Abort()
                Finally
                    acDocLock.Dispose()
                    acTrans.Dispose()
                End Try
                ' Any value other than 3 checks the box, and only 3 unchecks it. Setting Checked
                ' here raises chkName_CheckedChanged, which does nothing yet because PageLoad is
                ' still False.
                If Display = 0 Then
                    chkName.Checked = True
                ElseIf Display = 3 Then
                    chkName.Checked = False

                Else
                    chkName.Checked = True
                End If
            End With
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
        End Try
    End Sub


    ''' <summary>
    ''' Returns the stored name and display code from the PortName xdata: the first string item is
    ''' the name, and the last real item is the code. An attribute without that xdata gets new xdata
    ''' built from its current text, an empty second string, and a code of 0 or 3 depending on
    ''' chkName. The visible text is then reset to the name when the code is 0, and emptied
    ''' otherwise. Example: xdata ("P1", 2) yields P1 and 2 and leaves the text blank.
    ''' </summary>
    Private Sub GetPortNameOfShape(ByVal oTrans As Transaction, _
        ByVal oattref As AttributeReference, ByRef PortName As String, ByRef Display As Double)
        Try
            ' The attribute is opened for write unconditionally, because its text is always reset
            ' at the end.
            oattref.UpgradeOpen()
            Dim resBuf As ResultBuffer
            'PortName Will Contains The Data For Accessing The Xdata Previously Stored. 
            resBuf = oattref.GetXDataForApplication("PortName")
            If resBuf IsNot Nothing Then
                Dim nCount As Integer = 0
                For Each val As TypedValue In resBuf
                    If val.TypeCode = DxfCode.ExtendedDataAsciiString Then
                        If nCount = 0 Then
                            PortName = CStr(val.Value)
                        End If
                        nCount = nCount + 1
                    End If
                    If val.TypeCode = DxfCode.ExtendedDataReal Then
                        Display = CDbl(val.Value)
                    End If
                Next

            Else

                If chkName.Checked Then
                    Display = 0
                ElseIf chkName.Checked Then
                    Display = 0
                ElseIf chkName.Checked = False Then
                    Display = 3
                End If
                resBuf = New ResultBuffer
                resBuf.Add(New TypedValue(DxfCode.ExtendedDataRegAppName, "PortName"))
                resBuf.Add(New TypedValue(DxfCode.ExtendedDataAsciiString, CStr(oattref.TextString)))
                resBuf.Add(New TypedValue(DxfCode.ExtendedDataAsciiString, String.Empty))
                resBuf.Add(New TypedValue(DxfCode.ExtendedDataReal, Display))

                Dim rat As RegAppTable
                rat = acDoc.Database.RegAppTableId.GetObject(OpenMode.ForWrite)
                If rat.Has(resBuf.AsArray(0).Value) = False Then
                    Dim ratr As New RegAppTableRecord
                    ratr.Name = CStr(resBuf.AsArray(0).Value)
                    rat.Add(ratr)
                    oTrans.AddNewlyCreatedDBObject(ratr, True)
                End If
                oattref.XData = resBuf
                PortName = oattref.TextString
            End If
            oattref.TextString = String.Empty
            If Display = 0 Then
                oattref.TextString = PortName
            Else
                oattref.TextString = String.Empty
            End If
        Catch ex As Autodesk.AutoCAD.Runtime.Exception

        End Try
    End Sub

    ''' <summary>
    ''' Waits for pending finalizers and then forces a full collection. It runs on Cancel and again
    ''' when the form is disposed.
    ''' </summary>
    Private Sub ReleasesMemory()
        Try
            System.GC.WaitForPendingFinalizers()
            System.GC.Collect()
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
        End Try

    End Sub


    ''' <summary>
    ''' Perpendicular distance from (X,Y) to the infinite line through (X1,Y1) and (X2,Y2): the
    ''' cross-product magnitude divided by the segment length. Example: point (0,1) and line
    ''' (0,0)-(2,0) give A = 2×(0−1) − 0 = −2 and B = 2, so the distance is 1. Coincident endpoints
    ''' make both A and B zero, giving NaN rather than an exception.
    ''' </summary>
    Public Function DistanceFromPointToLine(ByVal X As Double, ByVal Y As Double, ByVal X1 As Double, ByVal Y1 As Double, ByVal X2 As Double, ByVal Y2 As Double) As Double
        Dim A As Double = ((X2 - X1) * (Y1 - Y)) - ((X1 - X) * (Y2 - Y1))
        Dim B As Double = Math.Sqrt(((X2 - X1) * (X2 - X1)) + ((Y2 - Y1) * (Y2 - Y1)))
        DistanceFromPointToLine = Math.Abs(A / B)
    End Function

    
    'Modify the Name of the Port
    Private Sub DataGridViewPorts_CellEndEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DataGridViewPorts.CellEndEdit

        ' Runs after an edit in any column. A blank or whitespace-only name shows a message and
        ' returns, but the cell keeps the blank value and nothing is saved.
        If DataGridViewPorts.Rows(e.RowIndex).Cells(1).Value Is Nothing Then
            MsgBox(resManager.GetString("PortNameCanNotBeBlank"), _
              MsgBoxStyle.OkOnly, msgboxCap)
            Exit Sub
        End If
        If DataGridViewPorts.Rows(e.RowIndex).Cells(1).Value.ToString.Trim = String.Empty Then
            MsgBox(resManager.GetString("PortNameCanNotBeBlank"), _
              MsgBoxStyle.OkOnly, msgboxCap)
            Exit Sub
        End If
        ' Duplicates are counted only when the name differs from the original kept in the cell
        ' Tag, ignoring case. The Tag is never updated, so it always holds the name loaded or
        ' inserted.
        If Not DataGridViewPorts.Rows(e.RowIndex).Cells(1).Value.ToString.ToUpper = Convert.ToString(DataGridViewPorts.Rows(e.RowIndex).Cells(1).Tag).ToUpper Then
            Dim NameCount As Integer = 0
            For nCols As Integer = 0 To Me.DataGridViewPorts.RowCount - 1
                ' This comparison is exact, case included. The count includes the edited row
                ' itself, so one other row with the same name makes it 2. Hidden rows of deleted
                ' ports are not counted.
                If DataGridViewPorts.Rows(nCols).Visible AndAlso DataGridViewPorts.Rows(e.RowIndex).Cells(1).Value = Convert.ToString(DataGridViewPorts.Rows(nCols).Cells(1).Value) Then
                    NameCount = NameCount + 1
                End If
            Next
            If NameCount > 1 Then
                If MsgBox(resManager.GetString("PortName") & " " & DataGridViewPorts.Rows(e.RowIndex).Cells(1).Value & " " _
                          & resManager.GetString("AlreadyExist") _
                          & vbCrLf & resManager.GetString("AreYouSureYouToUseTheSameName"), MsgBoxStyle.YesNo, msgboxCap) = MsgBoxResult.No Then

                    ' Answering No keeps the typed name in the cell but skips writing it to the
                    ' drawing.
                    Exit Sub
                End If
            End If
        End If
        ' Writes every row back to the drawing, not only the edited one.
        SavePortName()
    End Sub

    Private Sub DataGridViewPorts_CellMouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles DataGridViewPorts.CellMouseClick
        Try
            If Not DataGridViewPorts.CurrentCell Is Nothing Then
                ' Starts editing on the clicked cell with its text selected, so combo and text
                ' cells open without a second click.
                DataGridViewPorts.BeginEdit(True)
            End If
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
        End Try
    End Sub

    Private Sub DataGridViewPorts_CellClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DataGridViewPorts.CellClick
        ' Column 5 is the delete button column, and the header row (index −1) is ignored. The
        ' block is erased from the drawing at once, but the row is only hidden, so it stays in
        ' Rows and in every later loop.
        If e.ColumnIndex = 5 And e.RowIndex >= 0 Then

            If MsgBox(resManager.GetString("AreYouSureToDeletePort"), MsgBoxStyle.YesNo, msgboxCap) = MsgBoxResult.Yes Then
                DeletePortName(CLng(DataGridViewPorts.Rows(e.RowIndex).Tag))
                DataGridViewPorts.Rows(e.RowIndex).Visible = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Erases the first model-space block reference whose handle matches, comparing the two values
    ''' as strings. A block of any name qualifies, and no match leaves the drawing unchanged.
    ''' </summary>
    Private Sub DeletePortName(ByVal PortNameHandle As Long)

        Dim acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction()
        Dim oDocLock As DocumentLock
        oDocLock = acDoc.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
        Try
            Dim nRowIndex As Integer = 0

            Dim acBlkTbl As BlockTable
            Dim acBlkTblRec As BlockTableRecord

            acBlkTbl = acTrans.GetObject(acDoc.Database.BlockTableId, OpenMode.ForRead)
            acBlkTblRec = acTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
            Dim EnBlk As DBObject
            Dim nestBlkEnts As BlockTableRecordEnumerator
            nestBlkEnts = acBlkTblRec.GetEnumerator()
            While nestBlkEnts.MoveNext()
                EnBlk = acTrans.GetObject(nestBlkEnts.Current, OpenMode.ForRead)
                If TypeOf (EnBlk) Is BlockReference Then
                    Dim blkRef As BlockReference
                    blkRef = EnBlk
                    If blkRef.Handle.Value.ToString = PortNameHandle.ToString Then
                        blkRef.UpgradeOpen()
                        blkRef.Erase()
                        Exit While
                    End If
                End If
            End While
            acTrans.Commit()
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            acTrans.Abort()
        Finally
            ' The screen is updated even when the transaction was aborted.
            acDoc.Editor.UpdateScreen()
            oDocLock.Dispose()
            acTrans.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' Paints the default cell, then draws the delete icon 7 pixels right of and 3 pixels below the
    ''' cell's top-left corner. Setting Handled stops the grid painting that cell again over the
    ''' icon.
    ''' </summary>
    Private Sub DataGridViewPorts_CellPainting(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellPaintingEventArgs) Handles DataGridViewPorts.CellPainting
        If e.ColumnIndex = 5 And e.RowIndex >= 0 Then

            e.Paint(e.CellBounds, DataGridViewPaintParts.All)

            e.Graphics.DrawImage(My.Resources.DeleteSmall, e.CellBounds.Left + 7, e.CellBounds.Top + 3)
            e.Handled = True
        End If
    End Sub

    Private Sub BtnOpenBuildSymbol_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim oBSymbol As New HyDrawCAD_BuildSymbol.CBuildSymbol
        oBSymbol.BuildSymbol()

    End Sub
    ''' <summary>
    ''' Enables the expand button and the right-hand panel. The add-property and solenoid buttons
    ''' are enabled here but stay hidden, because the designer sets them invisible.
    ''' </summary>
    Private Sub SetControlState()

        Me.butMax.Enabled = True
        Me.SplitContainer1.Panel2.Enabled = True
        Me.BtnAddDispProp.Enabled = True
        Me.BtnSolenoidInfo.Enabled = True

    End Sub

    Private Sub ChkOtherName_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If PageLoad Then
            DiplayPortName()
            acDoc.Editor.Regen()
            Dim oDocLock As DocumentLock
            oDocLock = acDoc.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
            acDoc.Editor.UpdateScreen()
            oDocLock.Dispose()
        End If

    End Sub
    ''' <summary>
    ''' Does nothing until PageLoad is set. After that, each toggle rewrites every port name under
    ''' the new state and regenerates the drawing, taking a fresh lock just for the screen update.
    ''' </summary>
    Private Sub chkName_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkName.CheckedChanged
        If PageLoad Then
            DiplayPortName()
            acDoc.Editor.Regen()
            Dim oDocLock As DocumentLock
            oDocLock = acDoc.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
            acDoc.Editor.UpdateScreen()
            oDocLock.Dispose()
        End If

    End Sub

    ''' <summary>
    ''' The button text records the current state. The form widens to 427 or narrows to 220 at 96
    ''' DPI, scaled by DPI, and the choice is saved so the next Load opens the same way.
    ''' </summary>
    Private Sub butMax_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles butMax.Click
        If butMax.Text = ">>" Then
            butMax.Text = "<<"
            Me.SplitContainer1.Panel2Collapsed = False
            Me.Width = CInt(ChangeDimValueAccordingToDPI(427, Me))
            My.Settings.PortExpanded = True
        Else
            butMax.Text = ">>"
            Me.SplitContainer1.Panel2Collapsed = True
            Me.Width = CInt(ChangeDimValueAccordingToDPI(220, Me))
            My.Settings.PortExpanded = False
        End If
        My.Settings.Save()
    End Sub


#Region "Close Code Start Here"

    ''' <summary>
    ''' Table of display properties loaded once by LocadDisplayProperty. Column 2 holds the name
    ''' shown in listProps, and column 1 the attribute tag it maps to.
    ''' </summary>
    Private oDisplayPropTable As DataTable = Nothing

    ''' <summary>
    ''' Fills listProps with the display names from column 2, in table order. That order also sets
    ''' each new definition's vertical offset in BtnAdd_Click.
    ''' </summary>
    Private Sub LocadDisplayProperty()
        Dim oExtPort As TalvaBex.ExternalPortData
        Try
            oExtPort = New TalvaBex.ExternalPortData
            oDisplayPropTable = oExtPort.GetDisplayProperties
            oExtPort.Dispose()
            oExtPort = Nothing
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
        End Try
        For nRowIndex As Integer = 0 To oDisplayPropTable.Rows.Count - 1
            listProps.Items.Add(oDisplayPropTable.Rows(nRowIndex).Item(2))
        Next

    End Sub

    ''' <summary>
    ''' Linear search by display name that returns the column-1 tag of the first match, or an empty
    ''' string when none matches.
    ''' </summary>
    Private Function GetInternalName(ByVal DisplayName As String) As String
        For nRowIndex As Integer = 0 To oDisplayPropTable.Rows.Count - 1
            If oDisplayPropTable.Rows(nRowIndex).Item(2) = DisplayName Then
                'Return Tag value from datatable.
                Return oDisplayPropTable.Rows(nRowIndex).Item(1)
            End If
        Next
        Return String.Empty
    End Function

    ''' <summary>
    ''' The new definition goes below the ITEM# definition by 1.5 text sizes plus one text size per
    ''' list position. Example: DisplayTextSizeMM 2.5 and the third item (index 2) give 2.5×1.5 +
    ''' 2.5×2 = 8.75 units. The text height itself is fixed at 2.5. Setting SelectedIndex to −1 and
    ''' back reruns SelectedIndexChanged, so the buttons reflect the new definition.
    ''' </summary>
    Private Sub BtnAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnAddProp.Click
        Dim TextHeight As Double = 2.5
        Dim TextSize As Double = oHydSettings.DisplayTextSizeMM
        Dim maxheight As Double
        maxheight = TextSize * 1.5 + (TextSize * listProps.SelectedIndex)
        Dim PropTagValue As String = GetInternalName(listProps.SelectedItem)
        Dim oText As String = "<" & listProps.SelectedItem & ">"
        AddDisplayTextShape(listProps.SelectedItem, PropTagValue, oText, TextHeight, True, maxheight)
        Dim SelectedIndex As Integer = listProps.SelectedIndex
        listProps.SelectedIndex = -1
        listProps.SelectedIndex = SelectedIndex
    End Sub

    ''' <summary>
    ''' Updates the model-space attribute definition whose tag matches PropInternalName, ignoring
    ''' case, or creates one when none exists. Its text is oText plus the units from GetUnitsString,
    ''' trimmed. A new definition is placed DistanceFromItemID below the last ITEM# definition found
    ''' in the scan, or below the origin if there is none.
    ''' </summary>
    Public Sub AddDisplayTextShape(ByVal PropDisplayName As String, ByVal PropInternalName As String, ByVal oText As String, ByVal TextHeight As Double, ByVal Visible As Boolean, ByVal DistanceFromItemID As Double)
        Using acDocLock As DocumentLock = acDoc.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)

        Dim acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction()
        Try

            Dim acBlkTblRecEnt As Entity
            Dim acAttribDefinition As AttributeDefinition = Nothing
            Dim flgAttExist As Boolean = False
            Dim pt As New Point3d
            Dim acBlkTbl As BlockTable
            Dim acBlkTblRec As BlockTableRecord


            acBlkTbl = acTrans.GetObject(acDoc.Database.BlockTableId, OpenMode.ForRead)
            acBlkTblRec = acTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite)

            Dim nestBlkEnts As BlockTableRecordEnumerator
            nestBlkEnts = acBlkTblRec.GetEnumerator()
            For Each acObjId As ObjectId In acBlkTblRec
                acBlkTblRecEnt = acTrans.GetObject(acObjId, OpenMode.ForRead)
                If TypeOf (acBlkTblRecEnt) Is AttributeDefinition Then
                    acAttribDefinition = acBlkTblRecEnt
                    If acAttribDefinition.Tag.ToUpper = PropInternalName.ToUpper Then
                        acAttribDefinition.TextString = (oText & " " & GetUnitsString(PropDisplayName)).Trim
                        acAttribDefinition.Height = TextHeight
                        acAttribDefinition.Invisible = Not Visible
                        flgAttExist = True
                        Exit For
                    ElseIf acAttribDefinition.Tag.ToUpper = "ITEM#".ToUpper Then
                        pt = acAttribDefinition.Position
                    End If
                End If
            Next

            If flgAttExist = False Then
                acAttribDefinition = New AttributeDefinition
                acAttribDefinition.Tag = PropInternalName
                acAttribDefinition.Visible = True
                acAttribDefinition.TextString = (oText & " " & GetUnitsString(PropDisplayName)).Trim
                acAttribDefinition.Position = New Point3d(pt.X, pt.Y - DistanceFromItemID, 0)
                acAttribDefinition.Height = TextHeight
                ' New definitions go on the ISO_TEX_DES layer through GetLayer with colour index
                ' 192. They are preset, so inserting the symbol does not prompt for their values.
                acAttribDefinition.LayerId = GetLayer(acDoc, acTrans, "ISO_TEX_DES")
                acAttribDefinition.ColorIndex = 192
                acAttribDefinition.Preset = True
                acBlkTblRec.AppendEntity(acAttribDefinition)
                acTrans.AddNewlyCreatedDBObject(acAttribDefinition, True)
            End If

            acTrans.Commit()
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            acTrans.Abort()
            ' Unlike the other drawing methods here, this one shows a failure to the user instead
            ' of swallowing it.
            MsgBox(ex.Message)
        Finally
            acTrans.Dispose()
        End Try
        End Using
    End Sub

    ''' <summary>
    ''' Adds RotationAngle degrees to the rotation of the first definition whose tag matches,
    ''' ignoring case; positive values turn counterclockwise. The constant is π/180, converting
    ''' degrees to radians, so 90 adds about 1.5708. AdjustAlignment then recomputes the alignment
    ''' point for the new rotation.
    ''' </summary>
    Private Sub RotateDisplayText(ByVal RotationAngle As Double, ByVal PropertyName As String)
        Dim acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction()
        Dim oDocLock As DocumentLock
        oDocLock = acDoc.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
        Try

            Dim acBlkTblRecEnt As Entity
            Dim acAttribDefinition As AttributeDefinition = Nothing
            Dim localPt As New Point3d
            Dim acBlkTbl As BlockTable
            Dim acBlkTblRec As BlockTableRecord


            acBlkTbl = acTrans.GetObject(acDoc.Database.BlockTableId, OpenMode.ForRead)
            acBlkTblRec = acTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite)

            Dim nestBlkEnts As BlockTableRecordEnumerator
            nestBlkEnts = acBlkTblRec.GetEnumerator()
            For Each acObjId As ObjectId In acBlkTblRec
                acBlkTblRecEnt = acTrans.GetObject(acObjId, OpenMode.ForRead)
                If TypeOf (acBlkTblRecEnt) Is AttributeDefinition Then
                    acAttribDefinition = acBlkTblRecEnt
                    If acAttribDefinition.Tag.ToUpper = PropertyName.ToUpper Then
                        acAttribDefinition.UpgradeOpen()
                        acAttribDefinition.Rotation = acAttribDefinition.Rotation + (0.017453292519943295 * RotationAngle)
                        acAttribDefinition.AdjustAlignment(acDoc.Database)
                        Exit For
                    End If
                End If
            Next
            acTrans.Commit()
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            acTrans.Abort()
        Finally
            acDoc.Editor.UpdateScreen()
            oDocLock.Dispose()
            acTrans.Dispose()
        End Try

    End Sub

    Private Sub BtnRotateLeft_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnRotateLeft.Click
        If listProps.SelectedItem Is Nothing Then Exit Sub
        Dim PropTagValue As String = GetInternalName(listProps.SelectedItem)
        ' Left turns 90 degrees counterclockwise, and Rotate right passes −90 for the opposite
        ' direction.
        RotateDisplayText(90, PropTagValue)
    End Sub

    Private Sub BtnRotateRight_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnRotateRight.Click
        If listProps.SelectedItem Is Nothing Then Exit Sub
        Dim PropTagValue As String = GetInternalName(listProps.SelectedItem)
        RotateDisplayText(-90, PropTagValue)
    End Sub

    ''' <summary>
    ''' When the selected property already has a definition, Add is disabled and rotate and delete
    ''' are enabled. Otherwise only Add is enabled, and rotate and delete keep whatever state they
    ''' had.
    ''' </summary>
    Private Sub listProps_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles listProps.SelectedIndexChanged
        If listProps.SelectedItem Is Nothing Then Exit Sub
        Dim PropTagValue As String = GetInternalName(listProps.SelectedItem)
        If GetChildShape(PropTagValue) Then

            Me.BtnAddProp.Enabled = False
            Me.BtnRotateRight.Enabled = True
            Me.BtnRotateLeft.Enabled = True
            Me.butDeleteProp.Enabled = True
        Else
            Me.BtnAddProp.Enabled = True
        End If

    End Sub

    ''' <summary>
    ''' Reports whether model space holds an attribute definition with the given tag, ignoring case.
    ''' It returns on the first match.
    ''' </summary>
    Private Function GetChildShape(ByVal InternalName As String) As Boolean
        Dim acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction()
        Dim oDocLock As DocumentLock
        oDocLock = acDoc.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
        Try

            Dim acBlkTblRecEnt As Entity
            Dim acAttribDefinition As AttributeDefinition = Nothing

            Dim acBlkTbl As BlockTable
            Dim acBlkTblRec As BlockTableRecord


            acBlkTbl = acTrans.GetObject(acDoc.Database.BlockTableId, OpenMode.ForRead)
            acBlkTblRec = acTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite)

            Dim nestBlkEnts As BlockTableRecordEnumerator
            nestBlkEnts = acBlkTblRec.GetEnumerator()
            For Each acObjId As ObjectId In acBlkTblRec
                acBlkTblRecEnt = acTrans.GetObject(acObjId, OpenMode.ForRead)
                If TypeOf (acBlkTblRecEnt) Is AttributeDefinition Then
                    acAttribDefinition = acBlkTblRecEnt
                    acAttribDefinition.UpgradeOpen()
                    If acAttribDefinition.Tag.ToUpper = InternalName.ToUpper Then
                        Return True
                    End If
                End If
            Next
            acTrans.Commit()
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            acTrans.Abort()
        Finally
            acDoc.Editor.UpdateScreen()
            oDocLock.Dispose()
            acTrans.Dispose()
        End Try
        Return False
    End Function


    ''' <summary>
    ''' Erases every model-space attribute definition whose tag matches the selected property,
    ''' ignoring case, not just the first one found.
    ''' </summary>
    Private Sub butDeleteProp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles butDeleteProp.Click
        If listProps.SelectedItem Is Nothing Then Exit Sub
        Dim acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction()
        Dim oDocLock As DocumentLock
        oDocLock = acDoc.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
        Try
            Dim PropTagValue As String = GetInternalName(listProps.SelectedItem)
            Dim acBlkTblRecEnt As Entity
            Dim acAttribDefinition As AttributeDefinition

            Dim acBlkTbl As BlockTable
            Dim acBlkTblRec As BlockTableRecord


            acBlkTbl = acTrans.GetObject(acDoc.Database.BlockTableId, OpenMode.ForRead)
            acBlkTblRec = acTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite)

            Dim nestBlkEnts As BlockTableRecordEnumerator
            nestBlkEnts = acBlkTblRec.GetEnumerator()
            For Each acObjId As ObjectId In acBlkTblRec
                acBlkTblRecEnt = acTrans.GetObject(acObjId, OpenMode.ForRead)
                If TypeOf (acBlkTblRecEnt) Is AttributeDefinition Then
                    acAttribDefinition = acBlkTblRecEnt
                    If acAttribDefinition.Tag.ToUpper = PropTagValue.ToUpper Then
                        acAttribDefinition.UpgradeOpen()
                        acAttribDefinition.Erase()
                    End If
                End If
            Next
            acTrans.Commit()
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            acTrans.Abort()
        Finally
            acDoc.Editor.UpdateScreen()
            oDocLock.Dispose()
            acTrans.Dispose()
        End Try
    End Sub



    ''' <summary>
    ''' Takes focus when the pointer moves onto the form, so keystrokes such as Escape go to the
    ''' form without a click.
    ''' </summary>
    Private Sub FModifyMaster_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.MouseEnter
        If Me.Focused = False Then
            Me.Focus()
        End If
    End Sub

    Private Sub FModifyMaster_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        ' Position is adjusted only once the form is shown, after Load has set its final width.
        HyDrawCAD2024_Utility.CUtility.GetFormLocationAsPerScreen(Me)
    End Sub

    ''' <summary>
    ''' Fires when the document held in acDoc starts closing. That includes closes started by this
    ''' form's own Save and FormClosed handlers, and the user closing the drawing directly.
    ''' </summary>
    Private Sub acDoc_BeginDocumentClose(ByVal sender As Object, ByVal e As Autodesk.AutoCAD.ApplicationServices.DocumentBeginCloseEventArgs) Handles acDoc.BeginDocumentClose
        Me.Close()
    End Sub

#End Region

    Private Sub DataGridViewPorts_EditingControlShowing(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewEditingControlShowingEventArgs) Handles DataGridViewPorts.EditingControlShowing
        ' Columns 2 to 4 are ApplicationType, ConnectionType and PortType. RemoveHandler with a
        ' new delegate still removes the earlier one, since delegates for the same method and
        ' target are equal.
        If DataGridViewPorts.CurrentCell.ColumnIndex = 2 Or DataGridViewPorts.CurrentCell.ColumnIndex = 3 Or DataGridViewPorts.CurrentCell.ColumnIndex = 4 Then

            Dim editingCombo As ComboBox = CType(e.Control, ComboBox)
            If editingCombo IsNot Nothing Then
                ' Remove an existing event-handler, if present, to avoid 
                ' adding multiple handlers when the editing control is reused.
                RemoveHandler editingCombo.SelectedIndexChanged, New EventHandler(AddressOf ComboBox_SelectedIndexChanged)

                ' Add the event handler. 
                AddHandler editingCombo.SelectedIndexChanged, New EventHandler(AddressOf ComboBox_SelectedIndexChanged)
            End If
        End If
    End Sub


    ''' <summary>
    ''' Writes all rows to the drawing as soon as a choice is picked in any of the three combos.
    ''' Picking the localised Electrical text makes the current row's connection and port type cells
    ''' read-only. Any other pick, in any of the three combos, makes them editable again.
    ''' </summary>
    Private Sub ComboBox_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)

        Dim cmb As ComboBox = TryCast(sender, ComboBox)
        If cmb.SelectedItem IsNot Nothing Then
            SavePortName()
            'Port type Electrical
            If cmb.SelectedItem = resManager.GetString("Electrical") Then
                DataGridViewPorts.CurrentRow.Cells(3).ReadOnly = True
                DataGridViewPorts.CurrentRow.Cells(4).ReadOnly = True
            Else
                DataGridViewPorts.CurrentRow.Cells(3).ReadOnly = False
                DataGridViewPorts.CurrentRow.Cells(4).ReadOnly = False

            End If
        End If
    End Sub

    ''' <summary>
    ''' Shows drop-down buttons only on the current row's three combo cells and hides them on every
    ''' other row. The cells are found by column name, so column order does not matter here.
    ''' </summary>
    Private Sub DataGridViewPorts_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DataGridViewPorts.SelectionChanged
        If DataGridViewPorts.RowCount > 0 Then
            Dim oRow As DataGridViewRow = DataGridViewPorts.CurrentRow
            For Each oRow In DataGridViewPorts.Rows
                If oRow.Index = DataGridViewPorts.CurrentRow.Index Then
                    DirectCast(oRow.Cells("PortType"), DataGridViewComboBoxCell).DisplayStyle = DataGridViewComboBoxDisplayStyle.DropDownButton
                    DirectCast(oRow.Cells("ConnectionType"), DataGridViewComboBoxCell).DisplayStyle = DataGridViewComboBoxDisplayStyle.DropDownButton
                    DirectCast(oRow.Cells("ApplicationType"), DataGridViewComboBoxCell).DisplayStyle = DataGridViewComboBoxDisplayStyle.DropDownButton
                Else
                    DirectCast(oRow.Cells("PortType"), DataGridViewComboBoxCell).DisplayStyle = DataGridViewComboBoxDisplayStyle.Nothing
                    DirectCast(oRow.Cells("ConnectionType"), DataGridViewComboBoxCell).DisplayStyle = DataGridViewComboBoxDisplayStyle.Nothing
                    DirectCast(oRow.Cells("ApplicationType"), DataGridViewComboBoxCell).DisplayStyle = DataGridViewComboBoxDisplayStyle.Nothing
                End If

            Next
        End If

    End Sub

End Class

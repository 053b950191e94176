Imports System.Dynamic
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.GraphicsInterface
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.ApplicationServices.Application
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD
Imports Autodesk
Imports VestLocalization

''' <summary>
''' Loads the nested PORT block references inside the selected symbol's block definition into the
''' grid, one row per port, reading each port's PORT_NAME attribute and its DualPortName extended
''' data to recover a port name, an other name and a display mode. The Load handler captures the
''' active document, so every method that locks it or opens a transaction depends on Load having run
''' first. Each grid row's Tag holds the port block reference's ObjectId, which links the edited
''' values back to the drawing. On OK, SavePortName first gives the selected symbol its own block
''' definition when other insertions share it, then writes each visible row through SaveDualPortName
''' and erases ports whose rows were hidden by the delete button. The two checkboxes choose the
''' display mode: 0 shows the name, 1 the other name, 2 both as "Name(Other)", and 3 hides the
''' attribute.
''' </summary>
Public Class frmEditPortName
    ''' <summary>
    ''' Nested block references whose name equals this after ToUpperInvariant are treated as ports,
    ''' so "port" or "Port" match as well.
    ''' </summary>
    Const SymbolPortBlockName As String = "PORT"
    ''' <summary>
    ''' Tag of the attribute that carries the visible port text and the DualPortName xdata; the
    ''' load, revert and delete loops compare it case-sensitively, while SavePortName and
    ''' DiplayDualPortName upper-case the tag first.
    ''' </summary>
    Const SymbolPortNameTag As String = "PORT_NAME"
    Const SymbolPortTypeTag As String = "PORT_TYPE"
    ''' <summary>
    ''' ObjectId of the selected symbol's block reference, set once in the constructor; every
    ''' transaction in the form starts from it.
    ''' </summary>
    Dim SymbolObjID As Autodesk.AutoCAD.DatabaseServices.ObjectId
    ''' <summary>
    ''' Assigned in the Load handler; any method that locks the document or starts a transaction
    ''' before Load has run would find it Nothing.
    ''' </summary>
    Dim acDoc As Document
    Dim PageLoad As Boolean = False
    ''' <summary>
    ''' Shared by all instances, so SetResourceManager must be called before the first form is
    ''' constructed, because New already calls into it.
    ''' </summary>
    Private Shared resManager As VestLocalization.ResManager

    Public Shared Sub SetResourceManager(ByVal oResourceManager As VestLocalization.ResManager)
        resManager = oResourceManager
    End Sub

    ''' <summary>
    ''' Only stores the symbol's ObjectId; nothing is read from the drawing until the Load event.
    ''' </summary>
    Public Sub New(ByVal SymbolID As ObjectId)
        ' This call is required by the designer.
        InitializeComponent()
        SymbolObjID = SymbolID
        ' Relabels the controls through the shared resource manager, which throws if
        ' SetResourceManager was never called.
        resManager.UpdateFromResourceFile(Me.Controls, Text)
        ' Add any initialization after the InitializeComponent() call.
    End Sub

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        ' Only AutoCAD runtime exceptions are caught here, so any other exception raised by
        ' SavePortName propagates out of the click handler and the form stays open.
        Try
            'Take User Input
            ' The form closes only when SavePortName reports that the edits were written.
            If SavePortName() Then
                Me.Close()
            End If
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            ' The message joins a localized heading with the AutoCAD error text; the form stays
            ' open so the user can retry or cancel.
            MsgBox(resManager.GetString("FollowingErrorOccurredWhileUpdatingSymbol") & Environment.NewLine & ex.Message, Title:="Edit Symbol port")
        End Try
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        ' Cancel_Button also carries DialogResult.Cancel, so a modal dialog would close without
        ' this call; closing does nothing to the drawing.
        Me.Close()
    End Sub


    ''' <summary>
    ''' Walks the same nested PORT blocks as the Load handler, but calls GetPortNameOfShape in
    ''' revert mode so both names come straight from the stored xdata; the names it returns are
    ''' discarded here.
    ''' </summary>
    Private Sub RevertChanges()
        Dim CurrPortName As String = String.Empty
        Dim OtherPortName As String = String.Empty
        Dim Display As Integer
        ' The protected write lock lets GetPortNameOfShape upgrade the attribute and rewrite its
        ' text inside this transaction.
        Dim doclock As DocumentLock = acDoc.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
        Dim trans As Transaction = acDoc.Database.TransactionManager.StartTransaction()
        Using doclock
            Using trans
                Try
                    Dim obj As Entity = trans.GetObject(SymbolObjID, OpenMode.ForRead)
                    If TypeOf (obj) Is BlockReference Then
                        Dim bref As BlockReference = obj
                        Dim btr As BlockTableRecord = trans.GetObject(bref.BlockTableRecord, OpenMode.ForRead)
                        For Each objid As ObjectId In btr
                            Dim obj1 As DBObject = trans.GetObject(objid, OpenMode.ForRead)
                            If TypeOf (obj1) Is BlockReference Then
                                Dim bref1 As BlockReference = obj1
                                If bref1.Name.ToUpperInvariant = SymbolPortBlockName Then
                                    Dim collection As AttributeCollection = bref1.AttributeCollection
                                    For i As Integer = 0 To collection.Count - 1
                                        Dim attref As AttributeReference = trans.GetObject(collection.Item(i), OpenMode.ForRead)
                                        If attref.Tag = SymbolPortNameTag Then
                                            'Cases-
                                            '1.If there was no DualText Joined name,Then set Textstring as it is
                                            '2.If there was no DualText Joined name & user has checked both checkbox then keep only Name present in textstring
                                            '3.If there was no DualText Joined name & user has unchecked only one checkbox then keep only (Checked) Name present in textstring
                                            '4.If there was DualText Joined name & user has checked both checkbox ,Then write both name in Textstring
                                            '5.If there was DualText Joined name & user has checked only PortName,Then write only PortName in Textstring
                                            '6.If there was DualText Joined name & user has checked only OtherName,Then write only OtherName in Textstring
                                            GetPortNameOfShape(trans, attref, CurrPortName, OtherPortName, Display, True)

                                        End If
                                    Next
                                End If
                            End If
                        Next
                    End If
                    ' Commits whatever GetPortNameOfShape rewrote on the attributes.
                    trans.Commit()
                Catch ex As Autodesk.AutoCAD.Runtime.Exception
                    ' Any AutoCAD runtime error rolls back every attribute touched in this pass.
                    trans.Abort()
                End Try
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Scales a pixel size designed at 96 DPI to the form's actual DPI; for example 40 on a 144 DPI
    ''' screen gives 40 × 144 / 96 = 60. Without a form the value is returned unchanged.
    ''' </summary>
    Public Shared Function ChangeDimValueAccordingToDPI(ByVal Value As Double, ByVal CurrentForm As Form) As Double
        Dim ResultValue As Double
        Try
            If Not CurrentForm Is Nothing Then
                ' A Graphics object is created only to read DpiX and is disposed right after.
                Dim graphics As Graphics = CurrentForm.CreateGraphics()
                Dim factor As Double = (graphics.DpiX / 96.0F)
                ResultValue = Value * factor
                graphics.Dispose()
            Else
                ResultValue = Value
            End If
        Catch ex As Autodesk.AutoCAD.Runtime.Exception

        End Try


        Return ResultValue

    End Function

    Private Sub DEditPortName_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Try
            ' Column 6 is the delete button column; its width comes from a 50-pixel base (its
            ' minimum width) scaled to the screen DPI.
            DataGridViewPorts.Columns(6).Width = ChangeDimValueAccordingToDPI(50, Me)
            Dim str As String
            With DataGridViewPorts
                ' Header height is scaled the same way so the headers keep their proportion at
                ' high DPI.
                .ColumnHeadersHeight = ChangeDimValueAccordingToDPI(20, Me)
                .AllowUserToAddRows = False
                .AllowUserToDeleteRows = False
                .AllowUserToResizeRows = False
                .AllowUserToOrderColumns = False
                .ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.BottomLeft
                .DefaultCellStyle.Alignment = DataGridViewContentAlignment.BottomLeft
            End With
            ' The active document is captured here and reused by every later transaction in the
            ' form.
            acDoc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
            Dim trans As Transaction = acDoc.Database.TransactionManager.StartTransaction()
            Dim CurrPortName As String = String.Empty
            Dim OtherPortName As String = String.Empty
            Dim NewPortName As String = String.Empty
            Dim strLengthUnit As String = String.Empty
            Dim ApplicationType As String = String.Empty
            Dim strScale As String = String.Empty
            Dim DocSpace As BlockTableRecord
            Dim Display As Integer
            Using trans
                Try
                    Dim obj As Entity = trans.GetObject(SymbolObjID, OpenMode.ForRead)
                    '---------------------------------------------------------------
                    'Getting application type from the selected symbol
                    '---------------------------------------------------------------
                    Dim objSS As New ObvaRia.SymbolProperty(acDoc)
                    ApplicationType = objSS.GetApplicationType(trans, SymbolObjID)
                    objSS = Nothing
                    '---------------------------------------------------------------
                    'Getting application type from the selected symbol
                    '---------------------------------------------------------------
                    If TypeOf (obj) Is BlockReference Then
                        Dim bref As BlockReference = obj
                        Dim btr As BlockTableRecord = trans.GetObject(bref.BlockTableRecord, OpenMode.ForRead)
                        ' Iterates the entities of the symbol's block definition, not of the
                        ' reference, so the ports found are shared by every insertion of that
                        ' definition, which is why SavePortName separates the selected symbol
                        ' before writing.
                        For Each objid As ObjectId In btr
                            Dim obj1 As DBObject = trans.GetObject(objid, OpenMode.ForRead)
                            If TypeOf (obj1) Is BlockReference Then
                                Dim bref1 As BlockReference = obj1
                                If bref1.Name.ToUpperInvariant = SymbolPortBlockName Then
                                    ' A row is added for every PORT block before its attributes
                                    ' are read, so the row exists even when no PORT_NAME attribute
                                    ' is found.
                                    Dim Row As Integer = DataGridViewPorts.Rows.Add()
                                    Dim collection As AttributeCollection = bref1.AttributeCollection
                                    For i As Integer = 0 To collection.Count - 1
                                        Dim attref As AttributeReference = trans.GetObject(collection.Item(i), OpenMode.ForRead)
                                        If attref.Tag = SymbolPortNameTag Then
                                            ' GetPortNameOfShape may upgrade the attribute and
                                            ' attach fresh DualPortName xdata when none exists, so
                                            ' this reading pass can also write to the drawing,
                                            ' kept by the Commit below. Display ends up holding
                                            ' the mode of the last port processed.
                                            GetPortNameOfShape(trans, attref, CurrPortName, OtherPortName, Display, False)

                                            'Cases-
                                            '1.If there was no DualText Joined name,Then set Textstring as it is
                                            '2.If there was no DualText Joined name & user has checked both checkbox then keep only Name present in textstring
                                            '3.If there was no DualText Joined name & user has unchecked only one checkbox then keep only (Checked) Name present in textstring
                                            '4.If there was DualText Joined name & user has checked both checkbox ,Then write both name in Textstring
                                            '5.If there was DualText Joined name & user has checked only PortName,Then write only PortName in Textstring
                                            '6.If there was DualText Joined name & user has checked only OtherName,Then write only OtherName in Textstring

                                            DataGridViewPorts.Rows(Row).Cells(0).Value = Row
                                            ' The cell Tags keep the names as loaded, while the
                                            ' editable Values are what SavePortName later reads.
                                            DataGridViewPorts.Rows(Row).Cells(1).Value = CurrPortName
                                            DataGridViewPorts.Rows(Row).Cells(1).Tag = CurrPortName
                                            DataGridViewPorts.Rows(Row).Cells(2).Value = OtherPortName
                                            DataGridViewPorts.Rows(Row).Cells(2).Tag = OtherPortName
                                            DataGridViewPorts.Rows(Row).Cells(6).ToolTipText = resManager.GetString("DeletePort")

                                            ' The row's Tag is the port block reference's
                                            ' ObjectId; SavePortName opens it from here and the
                                            ' delete button passes its handle on.
                                            DataGridViewPorts.Rows(Row).Tag = bref1.ObjectId

                                        End If
                                    Next
                                End If
                            End If
                        Next
                    Else
                        acDoc.Editor.WriteMessage(resManager.GetString("InvalidSelection") & vbCrLf)
                        Me.Close()
                    End If
                    ' Commit keeps any xdata that GetPortNameOfShape attached while reading.
                    trans.Commit()
                Catch ex As Autodesk.AutoCAD.Runtime.Exception
                    trans.Abort()
                End Try
            End Using
            ' A symbol without any PORT block gives an empty grid, so the user is told and the
            ' dialog closes.
            If DataGridViewPorts.RowCount = 0 Then
                MsgBox(resManager.GetString("ThereIsNoPortInSelectedSymbol"), Title:=resManager.GetString("EditSymbolPort"))
                Me.Close()
            End If
            ' The checkboxes mirror the display mode of the last port read: 0 checks Name, 1
            ' checks Other Name, 2 both, 3 neither; any other value checks both.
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
            PageLoad = True
            ' Rows are sorted by the current name; the hidden ID column still holds each row's
            ' original position in the block definition.
            ' The first row's name cell went into edit (EditOnEnter) before its value was set: the
            ' edit is dropped so the sort doesn't commit its empty text over the name.
            DataGridViewPorts.CancelEdit()
            DataGridViewPorts.Sort(DataGridViewPorts.Columns("CurrName"), ComponentModel.ListSortDirection.Ascending)
            ' Clearing the selection leaves no row highlighted when the dialog first appears.
            DataGridViewPorts.ClearSelection()
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(resManager.GetString("FollowingErrorOccurredWhileReadingPortNames") & Environment.NewLine & ex.Message, Title:=resManager.GetString("EditSymbolPort"))

        End Try
    End Sub
    ''' <summary>
    ''' Fills the port type combo column with two localized choices, clearing it first so repeated
    ''' calls do not duplicate items.
    ''' </summary>
    Private Sub AddPortTypeDGV()
        PortType.Items.Clear()
        PortType.Items.Add(resManager.GetString("Internal"))
        PortType.Items.Add(resManager.GetString("External"))
    End Sub

    ''' <summary>
    ''' Fills the application type combo column with localized names; ComboBox_SelectedIndexChanged
    ''' compares selections against the localized Electrical entry.
    ''' </summary>
    Private Sub AddApplicationTypeDGV()
        ApplicationType.Items.Clear()
        ApplicationType.Items.Add(resManager.GetString("Hydraulic"))
        ApplicationType.Items.Add(resManager.GetString("Pneumatic"))
        ApplicationType.Items.Add(resManager.GetString("Electrical"))
    End Sub

    ''' <summary>
    ''' Connection types are added as fixed English strings, unlike the localized port and
    ''' application types.
    ''' </summary>
    Private Sub AddConnectionTypeDGV()
        ConnectionType.Items.Clear()
        ConnectionType.Items.Add("Pressure")
        ConnectionType.Items.Add("Tank")
        ConnectionType.Items.Add("Pilot")
        ConnectionType.Items.Add("Drain")
        ConnectionType.Items.Add("Suction")
    End Sub

    ''' <summary>
    ''' Splits a PORT_NAME attribute into port name and other name and returns them with the display
    ''' mode through ByRef parameters. With DualPortName xdata it decodes the stored names according
    ''' to the mode; without it, it derives the mode from the checkboxes and attaches new xdata
    ''' built from the current text. A final step rewrites the attribute text for the mode. IsRevert
    ''' makes it take both names from the xdata alone. Runtime errors are swallowed, leaving the
    ''' ByRef values as set before the failure.
    ''' </summary>
    Private Sub GetPortNameOfShape(ByVal oTrans As Transaction, ByVal oattref As AttributeReference, ByRef PortName As String, ByRef OtherName As String, ByRef Display As Double, ByVal IsRevert As Boolean)
        Try
            Dim HiddenPortName As String = ""
            Dim HiddenOtherName As String = ""
            ' Defaults: the visible text is taken as the port name and the other name as empty
            ' until the xdata says otherwise.
            PortName = oattref.TextString
            OtherName = ""
            ' Opened for write up front because the no-xdata branch attaches xdata and the final
            ' step may rewrite TextString.
            oattref.UpgradeOpen()
            Dim DataColl As ResultBuffer = oattref.GetXDataForApplication("DualPortName")
            If Not DataColl Is Nothing Then
                Dim count As Integer = 0
                For Each TypeV As TypedValue In DataColl
                    ' String entries are positional: the first 1000 value is the stored port name
                    ' and every later one overwrites the other name, so with the layout written by
                    ' this form the second string wins.
                    If TypeV.TypeCode = 1000 Then
                        If count = 0 Then
                            HiddenPortName = TypeV.Value
                        Else
                            HiddenOtherName = TypeV.Value
                        End If
                        count += 1
                    End If
                    ' The 1040 real holds the display mode and is copied into the caller's numeric
                    ' variable.
                    If TypeV.TypeCode = 1040 Then
                        Display = TypeV.Value
                    End If
                Next
                If Not IsRevert Then
                    ' In mode 0 the visible text already is the port name, so only the other name
                    ' comes from the xdata.
                    If Display = 0 Then
                        OtherName = HiddenOtherName
                    ElseIf Display = 1 Then
                        ' In mode 1 the visible text is the other name, so the two are swapped and
                        ' the port name comes from the xdata.
                        OtherName = PortName
                        PortName = HiddenPortName
                    ElseIf Display = 2 Then
                        Dim strArray As String
                        strArray = oattref.TextString

                        ' For text "P1(A)", splitting on "(" gives "P1" and "A)", and removing ")"
                        ' leaves "A"; text without "(" keeps the defaults set above.
                        If strArray.Contains("(") Then
                            PortName = strArray.Split("(")(0)
                            OtherName = strArray.Split("(")(1)
                            OtherName = OtherName.Replace(")", "")
                        End If
                    Else
                        ' Mode 3 or an unknown mode shows neither name reliably, so both names
                        ' come from the xdata.
                        PortName = HiddenPortName
                        OtherName = HiddenOtherName
                    End If
                Else
                    ' Revert mode ignores the visible text and trusts the stored xdata names.
                    PortName = HiddenPortName
                    OtherName = HiddenOtherName
                End If

            Else
                ' Without xdata the mode follows the checkboxes; with the designer defaults (Name
                ' checked, Other Name unchecked) it becomes 0.
                If chkName.Checked = True And ChkOtherName.Checked = True Then
                    Display = 2
                ElseIf chkName.Checked = True Then
                    Display = 0
                ElseIf ChkOtherName.Checked = True Then
                    Display = 1
                ElseIf chkName.Checked = False And ChkOtherName.Checked = False Then
                    Display = 3
                End If

                'if attribute does not contain hidden text then make entry of XData.We are saving it at time of insertion,
                'So it will also cover the case of older drawing if user upgrade the drawing
                Dim rb As New ResultBuffer()
                ' Same layout that SaveDualPortName writes: the application name, the current text
                ' as port name, an empty other name and the mode.
                rb.Add(New TypedValue(1001, "DualPortName"))
                rb.Add(New TypedValue(1000, oattref.TextString))
                rb.Add(New TypedValue(1000, ""))
                rb.Add(New TypedValue(1040, Display))
                ' AutoCAD only accepts xdata whose application name is registered, so the name is
                ' added to the RegAppTable when it is missing.
                Dim regTab As RegAppTable = acDoc.Database.RegAppTableId.GetObject(OpenMode.ForWrite)
                If regTab.Has(rb.AsArray()(0).Value) = False Then
                    Dim regTabRec As New RegAppTableRecord()
                    regTabRec.Name = CStr(rb.AsArray()(0).Value)
                    regTab.Add(regTabRec)
                    oTrans.AddNewlyCreatedDBObject(regTabRec, True)
                End If
                'Attach xdata to the port attribute
                oattref.XData = rb

                ' With new xdata the visible text is the only name known, so the other name stays
                ' empty.
                PortName = oattref.TextString
                OtherName = String.Empty
            End If
            ' Normalizes the attribute text for the mode; an empty or missing text skips this
            ' step.
            If Not String.IsNullOrEmpty(oattref.TextString) Then
                Dim strString As String
                strString = oattref.TextString
                ' Mode 0 writes the same text back and takes it as the port name.
                If Display = 0 Then
                    PortName = strString
                    oattref.TextString = PortName
                ElseIf Display = 1 Then
                    ' Mode 1 takes the visible text as the other name and writes it back
                    ' unchanged.
                    OtherName = strString
                    oattref.TextString = OtherName
                ElseIf Display = 2 Then
                    ' Mode 2 re-splits "P1(A)" into "P1" and "A" and rebuilds the same text; when
                    ' the other name is blank only "P1" is written, dropping an empty "()".
                    If strString.Contains("(") Then
                        PortName = strString.Split("(")(0)
                        OtherName = strString.Split("(")(1)
                        OtherName = OtherName.Replace(")", "")
                    End If
                    If Not OtherName.Trim = String.Empty Then
                        oattref.TextString = PortName & "(" & OtherName & ")"
                    Else
                        oattref.TextString = PortName
                    End If
                ElseIf IsRevert Then
                    ' In revert mode any other mode makes the attribute visible again without changing its text.
                    oattref.Visible = True
                End If

            End If
        Catch ex As Autodesk.AutoCAD.Runtime.Exception

        End Try
    End Sub
    ''' <summary>
    ''' Puts the clicked cell into edit mode with its whole text selected, so typing replaces the
    ''' old name.
    ''' </summary>
    Private Sub DataGridViewPorts_CellMouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles DataGridViewPorts.CellMouseClick
        Try
            If DataGridViewPorts.Rows.Count > 0 Then


                DataGridViewPorts.BeginEdit(True)
            End If
        Catch ex As Autodesk.AutoCAD.Runtime.Exception

        End Try
    End Sub

    Private Sub DataGridViewPorts_CellContentClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DataGridViewPorts.CellContentClick
        ' Column 6 is the delete button column; RowIndex -1 is the header row and is ignored.
        If (e.ColumnIndex = 6 And e.RowIndex >= 0) Then
            If MsgBox(resManager.GetString("AreYouSureToDeletePort"), MsgBoxStyle.YesNo, Text) = vbYes Then
                ' The row is hidden rather than removed so its Tag stays available; SavePortName
                ' erases the port block of every hidden row when OK is pressed.
                DataGridViewPorts.Rows(e.RowIndex).Visible = False
                Dim PortNameID As Autodesk.AutoCAD.DatabaseServices.ObjectId = DataGridViewPorts.Rows(e.RowIndex).Tag
                ' The handle of the port block reference stored in the row's Tag is what
                ' DeletePortName receives.
                Dim PortNameHandle As Long = PortNameID.Handle.Value
                DeletePortName(PortNameHandle)
            End If
        End If
    End Sub

    Private Sub DataGridViewPorts_CellPainting(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellPaintingEventArgs) Handles DataGridViewPorts.CellPainting
        If (e.ColumnIndex = 6 And e.RowIndex >= 0) Then
            ' Paints the normal button cell first, then the delete icon on top of it.
            e.Paint(e.CellBounds, DataGridViewPaintParts.All)
            ' The icon is drawn 15 pixels in from the left edge and 3 down from the top of the
            ' cell.
            e.Graphics.DrawImage(My.Resources.Resources.DeleteSmall, e.CellBounds.Left + 15, e.CellBounds.Top + 3)
            'Dont let the cell to paint again to avaoid icon overwriting
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Writes the grid back to the drawing in one transaction: isolates the selected symbol's block
    ''' definition if it is shared, updates the PORT_NAME attribute of every visible row and erases
    ''' the port block of every hidden row. Runtime errors inside the transaction abort it.
    ''' </summary>
    Private Function SavePortName() As Boolean
        Try
            'Then set the value to the attribute
            Dim trans As Transaction = acDoc.Database.TransactionManager.StartTransaction()
            Using trans
                ' Held for the whole write so the document can be modified from this
                ' modeless-capable form.
                Using doclock As DocumentLock = acDoc.LockDocument(DocumentLockMode.AutoWrite, Nothing, Nothing, False)
                    Try
                        Dim SymbolBlkRef As BlockReference = trans.GetObject(SymbolObjID, OpenMode.ForWrite)
                        Dim btr As BlockTableRecord = trans.GetObject(SymbolBlkRef.BlockTableRecord, OpenMode.ForRead)
                        ' Collects the references that directly insert the selected symbol's block
                        ' definition, the selected one included.
                        Dim refs As ObjectIdCollection = btr.GetBlockReferenceIds(True, False)
                        ' With three insertions of the same symbol, the definition is copied and
                        ' the two other references are moved to the copy, so edits to the
                        ' original's nested ports affect only the selected symbol.
                        If refs.Count > 1 Then
                            ' Wblock copies the definition into a temporary database and Insert
                            ' brings it back as a new block definition.
                            Dim tempDb As Database = acDoc.Database.Wblock(btr.ObjectId)
                            Dim CopyBtrId As ObjectId = acDoc.Database.Insert(String.Empty, tempDb, True)
                            'Rename the copy record
                            Dim btr_Copy As BlockTableRecord = trans.GetObject(CopyBtrId, OpenMode.ForWrite)
                            ' A GUID gives the copy a name that cannot clash with an existing
                            ' block.
                            btr_Copy.Name = Guid.NewGuid.ToString()
                            btr_Copy.Dispose()
                            tempDb.Dispose()

                            'Apply changes into all other symbol
                            For Each id As ObjectId In refs
                                Dim tmpBlkRef As BlockReference
                                ' The selected symbol keeps the original definition, which is the
                                ' one this method goes on to edit.
                                If id <> SymbolObjID Then
                                    tmpBlkRef = trans.GetObject(id, OpenMode.ForWrite)
                                    tmpBlkRef.BlockTableRecord = CopyBtrId
                                End If
                            Next
                        End If
                        For Each Rw As DataGridViewRow In DataGridViewPorts.Rows
                            Dim BLkRef As BlockReference = trans.GetObject(Rw.Tag, OpenMode.ForWrite, True)
                            ' Visible rows are saved; hidden rows are the ones the user deleted
                            ' and their port block is erased.
                            If Rw.Visible = True Then

                                Dim collection As New Collection
                                Dim attColl As AttributeCollection = BLkRef.AttributeCollection
                                For Each AttrId As ObjectId In attColl
                                    Dim attref As AttributeReference = trans.GetObject(AttrId, OpenMode.ForRead)
                                    If attref.Tag.ToUpperInvariant = SymbolPortNameTag Then
                                        'Save name if visible
                                        Dim SavedOtherName As String = String.Empty
                                        Dim SavedPortName As String = String.Empty
                                        ' Empty cells hold Nothing and are saved as empty strings.
                                        If Not Rw.Cells(2).Value Is Nothing Then
                                            SavedOtherName = Rw.Cells(2).Value.ToString
                                        End If
                                        If Not Rw.Cells(1).Value Is Nothing Then
                                            SavedPortName = Rw.Cells(1).Value.ToString
                                        End If

                                        SaveDualPortName(trans, attref, SavedPortName, SavedOtherName)
                                    End If
                                Next
                            ElseIf Not BLkRef.IsErased Then
                                BLkRef.Erase()
                            End If
                        Next
                        ' Marks the symbol's graphics as changed so it redraws with the edited
                        ' nested ports.
                        SymbolBlkRef.RecordGraphicsModified(True)
                        SymbolBlkRef.DowngradeOpen()
                        trans.Commit()
                    Catch ex As Autodesk.AutoCAD.Runtime.Exception
                        trans.Abort()
                        Return False
                    End Try
                End Using
            End Using
            Return True
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Formats the attribute text from the checkboxes and stores both names plus the mode in
    ''' DualPortName xdata, so later loads recover names even when the text shows only one of them.
    ''' For "P" and "T" with both boxes checked the text becomes "P(T)" and the mode 2.
    ''' </summary>
    Private Sub SaveDualPortName(ByVal otrans As Transaction, ByVal oAttr As AttributeReference, ByVal PortName As String, ByVal OtherName As String)
        oAttr.UpgradeOpen()
        ' Shown again unless mode 3 hides it below.
        oAttr.Visible = True
        Dim Display As Double
        If chkName.Checked = True And ChkOtherName.Checked = True Then
            'Display Both name

            If Not OtherName.Trim = String.Empty Then
                ' A blank other name writes only the port name, avoiding an empty "()".
                oAttr.TextString = PortName & "(" & OtherName & ")"
            Else
                oAttr.TextString = PortName
            End If
            Display = 2
        ElseIf chkName.Checked = True Then
            oAttr.TextString = PortName
            Display = 0
        ElseIf ChkOtherName.Checked = True Then
            ' Mode 1 writes the other name even when it is empty, which leaves the attribute text
            ' empty.
            oAttr.TextString = OtherName
            Display = 1
        ElseIf chkName.Checked = False And ChkOtherName.Checked = False Then
            ' Mode 3 hides the attribute and leaves its text unchanged.
            oAttr.Visible = False
            Display = 3
        End If
        ' Replaces any earlier DualPortName xdata with the names as they stand in the grid.
        Dim rb As New ResultBuffer()
        rb.Add(New TypedValue(1001, "DualPortName"))
        rb.Add(New TypedValue(1000, PortName))
        rb.Add(New TypedValue(1000, OtherName))
        rb.Add(New TypedValue(1040, Display))
        Dim regTab As RegAppTable = acDoc.Database.RegAppTableId.GetObject(OpenMode.ForWrite)
        ' The application name must be registered before xdata using it can be attached.
        If regTab.Has(rb.AsArray()(0).Value) = False Then
            Dim regTabRec As New RegAppTableRecord()
            regTabRec.Name = CStr(rb.AsArray()(0).Value)
            regTab.Add(regTabRec)
            otrans.AddNewlyCreatedDBObject(regTabRec, True)
        End If
        'Attach xdata to the port attribute
        oAttr.XData = rb
    End Sub

    ''' <summary>
    ''' Scans model space for PORT block references and compares each PORT_NAME attribute's handle
    ''' with the given handle, disposing the matching attribute and block objects before leaving the
    ''' attribute loop; PORT_TYPE attributes are disposed as they are met.
    ''' </summary>
    Private Sub DeletePortName(ByVal PortNameHandle As Long)
        Dim trans As Transaction = acDoc.Database.TransactionManager.StartTransaction()
        Dim doclock As DocumentLock = acDoc.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
        Using trans
            Using doclock
                Try
                    Dim blkTbl As BlockTable = trans.GetObject(acDoc.Database.BlockTableId, OpenMode.ForRead)
                    Dim btr As BlockTableRecord = trans.GetObject(blkTbl(BlockTableRecord.ModelSpace), OpenMode.ForRead)
                    For Each objid As ObjectId In btr
                        Dim obj As DBObject = trans.GetObject(objid, OpenMode.ForRead)
                        If TypeOf (obj) Is BlockReference Then
                            Dim bref As BlockReference = obj
                            If bref.Name.ToUpperInvariant = SymbolPortBlockName Then
                                Dim collection As AttributeCollection = bref.AttributeCollection
                                For i As Integer = 0 To collection.Count - 1
                                    Dim attref As AttributeReference = trans.GetObject(collection.Item(i), OpenMode.ForRead)
                                    If attref.Tag = SymbolPortNameTag Then
                                        If attref.Handle.Value = PortNameHandle Then
                                            attref.Dispose()
                                            bref.Dispose()
                                            Exit For
                                        End If
                                    ElseIf attref.Tag = SymbolPortTypeTag Then
                                        attref.Dispose()
                                    End If
                                Next
                            End If
                        End If
                    Next
                    trans.Commit()
                Catch ex As Autodesk.AutoCAD.Runtime.Exception
                    trans.Abort()
                Finally
                    ' The screen is refreshed in Finally, so it happens whether the transaction
                    ' committed or aborted.
                    acDoc.Editor.UpdateScreen()
                End Try
            End Using
        End Using
    End Sub

    Private Sub ChkOtherName_CheckedChanged(sender As Object, e As EventArgs) Handles ChkOtherName.CheckedChanged
    End Sub

    Private Sub chkName_CheckedChanged(sender As Object, e As EventArgs) Handles chkName.CheckedChanged
    End Sub
    ''' <summary>
    ''' Applies the checkbox choice to the PORT_NAME attributes of the selected symbol's own
    ''' reference using the same formatting as SaveDualPortName, but leaves the xdata untouched.
    ''' </summary>
    Private Sub DiplayDualPortName()
        Dim doclock As DocumentLock = acDoc.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
        Dim trans As Transaction = acDoc.Database.TransactionManager.StartTransaction()
        Using trans
            Using doclock
                Try
                    For Each Rw As DataGridViewRow In DataGridViewPorts.Rows
                        Dim BLkRef As BlockReference = trans.GetObject(SymbolObjID, OpenMode.ForWrite)
                        If Rw.Visible = True Then

                            Dim collection As New Collection
                            Dim attColl As AttributeCollection = BLkRef.AttributeCollection
                            For Each AttrId As ObjectId In attColl
                                Dim attref As AttributeReference = trans.GetObject(AttrId, OpenMode.ForRead)
                                If attref.Tag.ToUpperInvariant = SymbolPortNameTag Then
                                    attref.UpgradeOpen()
                                    ' Each attribute is made visible first so that only the
                                    ' neither-checked case leaves it hidden.
                                    attref.Visible = True
                                    'Save name if visible
                                    Dim SavedOtherName As String = String.Empty
                                    Dim SavedPortName As String = String.Empty
                                    If Not Rw.Cells(2).Value Is Nothing Then
                                        SavedOtherName = Rw.Cells(2).Value.ToString
                                    End If
                                    If Not Rw.Cells(1).Value Is Nothing Then
                                        SavedPortName = Rw.Cells(1).Value.ToString
                                    End If

                                    If chkName.Checked = True And ChkOtherName.Checked = True Then
                                        'Display Both name
                                        If Not SavedOtherName.Trim = String.Empty Then
                                            attref.TextString = SavedPortName & "(" & SavedOtherName & ")"
                                        Else
                                            attref.TextString = SavedPortName
                                        End If

                                    ElseIf chkName.Checked = True Then
                                        attref.TextString = SavedPortName
                                    ElseIf ChkOtherName.Checked = True Then
                                        attref.TextString = SavedOtherName
                                    ElseIf chkName.Checked = False And ChkOtherName.Checked = False Then
                                        attref.Visible = False
                                    End If

                                End If
                            Next
                        Else
                            BLkRef.Erase()
                        End If
                    Next
                    trans.Commit()
                Catch ex As Autodesk.AutoCAD.Runtime.Exception
                    trans.Abort()
                End Try
            End Using
        End Using
    End Sub

    Private Sub frmEditPortName_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown
        ' Runs on Shown, after the form has its final size, because the designer sets
        ' StartPosition to Manual.
        Call HyDrawCAD2024_Utility.CUtility.GetFormLocationAsPerScreen(Me)
    End Sub

    Private Sub DataGridViewPorts_EditingControlShowing(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewEditingControlShowingEventArgs) Handles DataGridViewPorts.EditingControlShowing

        ' Columns 3, 4 and 5 are the application, connection and port type combo columns, so only
        ' their editing control is a ComboBox.
        If DataGridViewPorts.CurrentCell.ColumnIndex = 3 Or DataGridViewPorts.CurrentCell.ColumnIndex = 4 Or DataGridViewPorts.CurrentCell.ColumnIndex = 5 Then

            Dim combo As ComboBox = CType(e.Control, ComboBox)
            If combo IsNot Nothing Then

                ' Remove an existing event-handler, if present, to avoid 
                ' adding multiple handlers when the editing control is reused.
                RemoveHandler combo.SelectedIndexChanged, AddressOf ComboBox_SelectedIndexChanged

                ' Add the event handler. 
                AddHandler combo.SelectedIndexChanged, AddressOf ComboBox_SelectedIndexChanged
            End If
        End If
    End Sub

    ''' <summary>
    ''' Reacts to a choice in one of the type combo columns.
    ''' </summary>
    Private Sub ComboBox_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)

        Dim selectedCombo As ComboBox = TryCast(sender, ComboBox)
        If selectedCombo.SelectedItem IsNot Nothing Then
            ' Every selection writes the whole grid to the drawing at once through SavePortName,
            ' without waiting for OK.
            SavePortName()
            ' Choosing Electrical makes the connection and port type cells of the current row
            ' read-only; any other choice unlocks them.
            If selectedCombo.SelectedItem = resManager.GetString("Electrical") Then
                DataGridViewPorts.CurrentRow.Cells(5).ReadOnly = True
                DataGridViewPorts.CurrentRow.Cells(4).ReadOnly = True
            Else
                DataGridViewPorts.CurrentRow.Cells(5).ReadOnly = False
                DataGridViewPorts.CurrentRow.Cells(4).ReadOnly = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Shows drop-down buttons only on the current row's combo cells and hides them on every other
    ''' row.
    ''' </summary>
    Private Sub DataGridViewPorts_SelectionChanged(sender As Object, e As EventArgs) Handles DataGridViewPorts.SelectionChanged
        If DataGridViewPorts.RowCount > 0 Then
            Dim dr As DataGridViewRow = DataGridViewPorts.CurrentRow
            ' The loop variable reuses dr, so the value assigned from CurrentRow above is
            ' overwritten on the first pass.
            For Each dr In DataGridViewPorts.Rows
                If dr.Index = DataGridViewPorts.CurrentRow.Index Then
                    Dim dc As DataGridViewComboBoxCell = dr.Cells("PortType")
                    dc.DisplayStyle = DataGridViewComboBoxDisplayStyle.DropDownButton
                    dc = dr.Cells("ConnectionType")
                    dc.DisplayStyle = DataGridViewComboBoxDisplayStyle.DropDownButton
                    dc = dr.Cells("ApplicationType")
                    dc.DisplayStyle = DataGridViewComboBoxDisplayStyle.DropDownButton
                Else
                    Dim dc As DataGridViewComboBoxCell = dr.Cells("PortType")
                    dc.DisplayStyle = DataGridViewComboBoxDisplayStyle.Nothing
                    dc = dr.Cells("ConnectionType")
                    dc.DisplayStyle = DataGridViewComboBoxDisplayStyle.Nothing
                    dc = dr.Cells("ApplicationType")
                    dc.DisplayStyle = DataGridViewComboBoxDisplayStyle.Nothing
                End If
            Next
        End If
    End Sub
End Class

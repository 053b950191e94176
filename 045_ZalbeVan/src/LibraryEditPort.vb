Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.EditorInput
Imports System.Runtime.InteropServices
Imports System.Drawing.Imaging
Imports System.Drawing
Imports VestLocalization
Imports System.Linq
Imports ObvaRia


''' <summary>
''' Single-instance dialog that loads port rows into DGVPorts, lets the user edit and hide them, and
''' writes the result back to the drawing. Every drawing access opens a transaction and locks the
''' document. Ports are PORT block references. The primary and alternate names and the display
''' choice are stored as "DualPortName" XData on each PORT_NAME attribute.
''' </summary>
Public Class LibraryEditPort

    ''' <summary>
    ''' Resource Manager For Localization
    ''' </summary>
    ''' <remarks></remarks>
    Private Shared resManager As ResManager = New ResManager
    ''' <summary>
    ''' Shared funtion to set the shared resource manager for this form and its resource
    ''' </summary>
    ''' <param name="oResourceManager">Resource Manager</param>
    ''' <remarks></remarks>
    Public Shared Sub SetResourceManager(ByVal oResourceManager As ResManager)
        ' The constructor localizes the form through this shared manager, so the manager must be
        ' set before GetInstance creates the form, or the new form keeps the default one.
        resManager = oResourceManager
    End Sub

    '***** Object of Form is created here so that only one instance of form is active at any point of time
    Friend Shared myInstance As LibraryEditPort
    Private msgboxCap As String = String.Empty
    Private PressedESC As Boolean = False
    Private PressedESCANDCancel As Boolean = False
    Private ClosedFrmGUI As Boolean

    ''' <summary>
    ''' Returns Nothing when a form already exists, so callers must test the result. myInstance is
    ''' reset only in FormClosed, which then allows the next call to build a new form.
    ''' </summary>
    Friend Shared Function GetInstance(ByVal EditModeOpen As Boolean,
                                ByVal oSelectedBlocks As Collection) As LibraryEditPort

        If myInstance Is Nothing Then
            myInstance = New LibraryEditPort(EditModeOpen, oSelectedBlocks)
            Return myInstance
        Else
            Return Nothing
        End If
    End Function

    Private oSymbolProperty As SymbolProperty

    Private Const SymbolPortBlockName As String = "PORT"
    Private Const SymbolPortNameTag As String = "PORT_NAME"
    Private Const SymbolPortTypeTag As String = "PORT_TYPE"

    Private symbProp As SymbolProperty
    Private SelectedBlocks As Collection
    Private EditMode As Boolean = False

    ''' <summary>
    ''' Captured when the field initializes and captured again in the constructor. The save and
    ''' display methods use this field, while Readports reads its own local copy of the active
    ''' document.
    ''' </summary>
    Dim acDoc As Document = Core.Application.DocumentManager.MdiActiveDocument

    Public Sub New(ByVal EditModeOpen As Boolean,
                   ByVal oSelectedBlocks As Collection)

        InitializeComponent()

        ' Control captions and the form title come from resManager at construction time, before
        ' any port data is read.
        resManager.UpdateFromResourceFile(Me.Controls, Me.Text)
        EditMode = EditModeOpen
        SelectedBlocks = oSelectedBlocks
        acDoc = Core.Application.DocumentManager.MdiActiveDocument
    End Sub

    Private Sub LibraryEditPort_Load(ByVal sender As System.Object,
                                     ByVal e As System.EventArgs) Handles MyBase.Load

        ' Readports fills the grid and sets the check boxes. If it finds no ports, it calls Close
        ' while Load is still running.
        Readports()
        If DGVPorts.Rows.Count = 0 Then
            DGVPorts.Enabled = False
        End If

        'Sort datagridview on Alphabetical order
        Me.DGVPorts.Sort(Me.DGVPorts.Columns("NewName"), System.ComponentModel.ListSortDirection.Ascending)

    End Sub

    ''' <summary>
    ''' Fills the grid from one of two sources. When EditMode is False, it uses the selected blocks.
    ''' When EditMode is True, it uses every top-level PORT reference in model space. It then sets
    ''' the check boxes from the display code read from the ports.
    ''' </summary>
    Private Sub Readports()
        Dim acDoc As Document
        Dim PortNameOfShape As String
        Dim OtherName As String

        Try
            Dim dgv As DataGridView

            acDoc = Core.Application.DocumentManager.MdiActiveDocument

            dgv = DGVPorts

            'change height of header row
            dgv.ColumnHeadersHeight = FModifyMaster.ChangeDimValueAccordingToDPI(25, Me)

            'disable adding rows
            dgv.AllowUserToAddRows = False

            'disable deleting rows by pressing the Delete key
            dgv.AllowUserToDeleteRows = False

            'disable resize row
            dgv.AllowUserToResizeRows = False

            'disable column reorder
            dgv.AllowUserToOrderColumns = False

            'Align the text of column header
            dgv.ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.BottomLeft

            'Align the text of row cells
            dgv.DefaultCellStyle.Alignment = DataGridViewContentAlignment.BottomLeft
            ' Only the local variable is cleared here. The grid settings made just above stay on
            ' DGVPorts.
            dgv = Nothing

            PortNameOfShape = String.Empty
            OtherName = String.Empty
            ' Passed ByRef through ExplodedPort and PortsInSymbol into GetPortNameOfShape. Each
            ' port read overwrites it, so the display code of the last port read decides the check
            ' box state.
            Dim DisplayValue As Integer = 0
            ' The lock is needed because reading a port can also write to it: GetPortNameOfShape
            ' upgrades attributes to write and may add XData and a registered application.
            Using acLckDoc As DocumentLock = acDoc.LockDocument()
                Using acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction()
                    Try

                        If EditMode = False Then

                            If SelectedBlocks IsNot Nothing Then

                                ' A selected PORT block is itself a port. Any other block is
                                ' treated as a symbol, and its definition is searched for nested
                                ' PORT references.
                                For Each Blk In SelectedBlocks

                                    ' DirectCast throws if an item is not a BlockReference. The
                                    ' inner Catch then aborts the transaction, but rows already
                                    ' added to the grid stay there.
                                    Dim Blkref As BlockReference = DirectCast(Blk, BlockReference)

                                    If Blkref.Name.ToUpper = SymbolPortBlockName Then

                                        ExplodedPort(acTrans, Blkref, DisplayValue)

                                    Else
                                        PortsInSymbol(acTrans, Blkref, DisplayValue)
                                    End If
                                Next

                            End If
                        ElseIf EditMode = True Then
                            Dim acBlkTbl As BlockTable
                            ' Edit mode searches only the top level of model space. PORT
                            ' references nested inside symbol definitions are not listed in this
                            ' mode.
                            acBlkTbl = acTrans.GetObject(acDoc.Database.BlockTableId, OpenMode.ForRead)

                            Dim acBlkTblRec As BlockTableRecord
                            acBlkTblRec = acTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForRead)

                            Dim acBlkTblRecEnum As BlockTableRecordEnumerator = acBlkTblRec.GetEnumerator()

                            While acBlkTblRecEnum.MoveNext()

                                Dim acCurObj As DBObject = acTrans.GetObject(acBlkTblRecEnum.Current, OpenMode.ForRead)

                                If TypeOf acCurObj Is BlockReference Then

                                    Dim Blkref As BlockReference = acCurObj

                                    If Blkref.Name.ToUpper = SymbolPortBlockName Then
                                        ExplodedPort(acTrans, Blkref, DisplayValue)
                                    End If

                                End If

                            End While

                        End If

                        ' Commit keeps any XData and attribute text that GetPortNameOfShape wrote.
                        ' So just opening the dialog can change ports that had no DualPortName
                        ' data before.
                        acTrans.Commit()

                    Catch ex As System.Exception
                        ' Abort discards all drawing writes from this read, but the grid rows
                        ' already filled are not removed.
                        acTrans.Abort()
                    End Try
                End Using
            End Using


            'If that symbol not contains port to add graphic then MsgBox("No Port To add in Selected Symbol")
            If DGVPorts.RowCount = 0 Then
                ' Shown when no port was found in the selected symbols or in the drawing. The form
                ' then closes from inside Load.
                MsgBox(resManager.GetString("ThereIsNoPortInSelectedSymbol"), MsgBoxStyle.ApplicationModal, resManager.GetString("EditSymbolPort"))
                Me.Close()
            End If


            ' Decodes the stored display code: 0 shows the name only, 1 the other name only, 2
            ' both, and 3 neither. Any other value falls back to both.
            If DisplayValue = 0 Then
                ' Setting Checked raises CheckedChanged, which runs DiplayDualPortName and
                ' rewrites the port text in the drawing while the form is still loading.
                chkName.Checked = True
                ChkOtherName.Checked = False

            ElseIf DisplayValue = 1 Then
                chkName.Checked = False
                ChkOtherName.Checked = True
            ElseIf DisplayValue = 2 Then
                chkName.Checked = True
                ChkOtherName.Checked = True
            ElseIf DisplayValue = 3 Then
                chkName.Checked = False
                ChkOtherName.Checked = False
            Else
                chkName.Checked = True
                ChkOtherName.Checked = True
            End If

        Catch ex As System.Exception
        End Try
    End Sub

    ''' <summary>
    ''' Adds one grid row for a PORT reference that is directly selected or found in model space.
    ''' The row's Tag is the reference's ObjectId, which the save step uses to reopen and edit or
    ''' erase it.
    ''' </summary>
    Public Sub ExplodedPort(acTrans As Transaction, Blkref As BlockReference, ByRef oDisplayValue As Integer)

        Dim PortNameOfShape As String = String.Empty
        Dim OtherName As String = String.Empty

        Dim AttColl As AttributeCollection = Blkref.AttributeCollection

        ' A row is added as soon as the block has any attribute. Its cells are filled only when an
        ' attribute with the exact tag PORT_NAME is found; the comparison is case-sensitive here.
        If AttColl.Count > 0 Then

            ' Rows.Add returns the new row's index. That index goes into the hidden ID column, so
            ' it no longer matches row positions after Load sorts the grid.
            Dim PortCount As Integer = DGVPorts.Rows.Add()
            For iAcc = 0 To AttColl.Count - 1
                Dim oAttRef As AttributeReference = acTrans.GetObject(AttColl(iAcc), OpenMode.ForRead)

                If oAttRef.Tag = SymbolPortNameTag Then
                    ' The third argument receives the primary name and the fourth the alternate
                    ' name. So the local OtherName holds the primary name, which goes into column
                    ' 1 (Name), while PortNameOfShape goes into column 2 (Other Name).
                    GetPortNameOfShape(acTrans, oAttRef, OtherName, PortNameOfShape, oDisplayValue)

                    DGVPorts.Rows(PortCount).Cells(0).Value = PortCount
                    DGVPorts.Rows(PortCount).Cells(1).Value = OtherName
                    ' The cell Tags keep the values as they were read, next to the editable cell
                    ' Values.
                    DGVPorts.Rows(PortCount).Cells(1).Tag = OtherName
                    DGVPorts.Rows(PortCount).Cells(2).Value = PortNameOfShape
                    DGVPorts.Rows(PortCount).Cells(2).Tag = PortNameOfShape
                    DGVPorts.Rows(PortCount).Cells(6).ToolTipText = resManager.GetString("DeletePort")
                    DGVPorts.Rows(PortCount).Tag = Blkref.ObjectId
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' Searches the block definition behind a symbol reference for nested PORT references and adds
    ''' a row for each one. Each row's Tag is the nested reference's ObjectId. Because the reference
    ''' lives inside the definition, saving it changes every insert of that symbol.
    ''' </summary>
    Public Sub PortsInSymbol(acTrans As Transaction, Blkref As BlockReference, ByRef oDisplayValue As Integer)
        Dim PortNameOfShape As String = String.Empty
        Dim OtherName As String = String.Empty

        Dim acBlkTblRec As BlockTableRecord
        acBlkTblRec = acTrans.GetObject(Blkref.BlockTableRecord, OpenMode.ForRead)

        Dim acBlkTblRecEnum As BlockTableRecordEnumerator = acBlkTblRec.GetEnumerator()

        While acBlkTblRecEnum.MoveNext()

            Dim acCurObj As DBObject = acTrans.GetObject(acBlkTblRecEnum.Current, OpenMode.ForRead)

            If TypeOf acCurObj Is BlockReference Then
                Dim acBlkRef As BlockReference = acCurObj

                If acBlkRef.Name.ToUpper = SymbolPortBlockName Then

                    ' Here the row is added for every PORT reference, even one with no attributes.
                    ' In that case the row stays empty and has no Tag.
                    Dim PortCount As Integer = DGVPorts.Rows.Add()
                    Dim AttColl As AttributeCollection = acBlkRef.AttributeCollection
                    For iAcc = 0 To AttColl.Count - 1

                        Dim oAttRef As AttributeReference = acTrans.GetObject(AttColl(iAcc), OpenMode.ForRead)

                        If oAttRef.Tag = SymbolPortNameTag Then
                            'Port Name is attribute of that port.
                            GetPortNameOfShape(acTrans, oAttRef, OtherName, PortNameOfShape, oDisplayValue)
                            DGVPorts.Rows(PortCount).Cells(0).Value = PortCount
                            DGVPorts.Rows(PortCount).Cells(1).Value = OtherName
                            DGVPorts.Rows(PortCount).Cells(1).Tag = OtherName
                            DGVPorts.Rows(PortCount).Cells(2).Value = PortNameOfShape
                            DGVPorts.Rows(PortCount).Cells(2).Tag = PortNameOfShape
                            DGVPorts.Rows(PortCount).Cells(6).ToolTipText = resManager.GetString("DeletePort")
                            DGVPorts.Rows(PortCount).Tag = acBlkRef.ObjectId

                        End If
                    Next

                End If
            End If
        End While

    End Sub
    ' endregion: function to get the PortName

#Region "Datagrid properties and modifications"


    ' region: datagridview control: 
    Private Sub DataGridViewPorts_EditingControlShowing(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewEditingControlShowingEventArgs) Handles DGVPorts.EditingControlShowing

        ' Columns 3 to 5 are the combo-box columns. They are hidden in the designer, so this
        ' branch runs only if they are made visible.
        If DGVPorts.CurrentCell.ColumnIndex = 3 Or DGVPorts.CurrentCell.ColumnIndex = 4 Or DGVPorts.CurrentCell.ColumnIndex = 5 Then
            Dim CB As ComboBox = CType(e.Control, ComboBox)

            If CB IsNot Nothing Then

                ' Remove an existing event-handler, if present, to avoid 
                ' adding multiple handlers when the editing control is reused.
                RemoveHandler CB.SelectedIndexChanged, AddressOf ComboBox_SelectedIndexChanged

                ' Add the event handler. 
                AddHandler CB.SelectedIndexChanged, AddressOf ComboBox_SelectedIndexChanged

            End If
        End If

    End Sub

    Private Sub ComboBox_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)

    End Sub

    Private Sub DataGridViewPorts_CellMouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) _
    Handles DGVPorts.CellMouseClick
        Try
            If DGVPorts.Rows.Count > 0 Then
                ' Starting the edit with True selects the whole cell text, so a single click makes
                ' the name ready to overwrite.
                DGVPorts.BeginEdit(True)
            End If
        Catch ex As System.Exception
        End Try
    End Sub

    ''' <summary>
    ''' Draws the delete icon in column 6 on top of the normal cell painting. Header cells are
    ''' skipped because their RowIndex is -1.
    ''' </summary>
    Private Sub DataGridViewPorts_CellPainting(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellPaintingEventArgs) Handles DGVPorts.CellPainting
        'For paint row selection for button column only.
        'Picture of delete button column

        If e.ColumnIndex = 6 And e.RowIndex >= 0 Then
            ' The full default paint runs first so the selection colour and borders still appear.
            ' The icon is then drawn offset 7 pixels right and 3 pixels down inside the cell.
            e.Paint(e.CellBounds, DataGridViewPaintParts.All)

            Using oDeleteImage As Image = My.Resources.DeleteSmall
                e.Graphics.DrawImage(oDeleteImage, e.CellBounds.Left + 7, e.CellBounds.Top + 3)
            End Using
            ' Handled stops the grid from painting the cell again and covering the icon.
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Writes the shown text of one PORT_NAME attribute from the check boxes. It also stores both
    ''' names and the display code as DualPortName XData, in the same layout that GetPortNameOfShape
    ''' reads back.
    ''' </summary>
    Private Sub SaveDualPortName(ByVal otrans As Transaction,
                                   ByVal oAttr As AttributeReference,
                                   ByVal PortName As String,
                                   ByVal OtherName As String)

        ' Empty grid cells arrive as Nothing. Converting them to empty strings keeps the Trim and
        ' concatenation calls below from failing.
        If PortName Is Nothing Then
            PortName = String.Empty
        End If

        If OtherName Is Nothing Then
            OtherName = String.Empty
        End If

        ' Callers open the attribute ForRead, so it has to be upgraded before TextString and XData
        ' can be changed.
        oAttr.UpgradeOpen()
        oAttr.TextString = String.Empty

        ' Declared as Double because it is stored as an ExtendedDataReal (group code 1040) value.
        Dim DisplayValue As Double

        ' Example with both boxes checked: PortName "IN" and OtherName "X" give "IN(X)", while
        ' OtherName "  " gives just "IN". The display code 2 is stored in both cases.
        If chkName.Checked = True And ChkOtherName.Checked = True Then
            If Not OtherName.Trim = String.Empty Then
                oAttr.TextString = PortName & "(" & OtherName & ")"
            Else
                oAttr.TextString = PortName.Trim
            End If
            DisplayValue = 2
        ElseIf chkName.Checked = True Then
            oAttr.TextString = PortName
            DisplayValue = 0
        ElseIf ChkOtherName.Checked = True Then
            oAttr.TextString = OtherName
            DisplayValue = 1
        ElseIf chkName.Checked = False And ChkOtherName.Checked = False Then
            oAttr.TextString = String.Empty
            DisplayValue = 3
        End If

        ' The order matters to the reader. The first string is the primary name, the second the
        ' alternate, and the real number is the display code.
        Dim rbPortName As ResultBuffer = New ResultBuffer
        rbPortName.Add(New TypedValue(DxfCode.ExtendedDataRegAppName, "DualPortName"))
        rbPortName.Add(New TypedValue(DxfCode.ExtendedDataAsciiString, PortName))
        rbPortName.Add(New TypedValue(DxfCode.ExtendedDataAsciiString, OtherName))
        rbPortName.Add(New TypedValue(DxfCode.ExtendedDataReal, DisplayValue))

        Dim acAppTbl As RegAppTable
        ' ObjectId.GetObject opens the table through the current top transaction, which is the
        ' transaction passed in by the caller.
        acAppTbl = acDoc.Database.RegAppTableId.GetObject(OpenMode.ForWrite)

        Dim acRegAppTblRec As RegAppTableRecord
        ' AutoCAD accepts XData only for registered application names, so "DualPortName" is added
        ' to the table the first time it is used in a drawing.
        If acAppTbl.Has(rbPortName.AsArray(0).Value) = False Then
            acRegAppTblRec = New RegAppTableRecord
            acRegAppTblRec.Name = rbPortName.AsArray(0).Value
            acAppTbl.Add(acRegAppTblRec)
            otrans.AddNewlyCreatedDBObject(acRegAppTblRec, True)
        End If

        oAttr.XData = rbPortName

    End Sub

    ''' <summary>
    ''' Applies the grid to the drawing in one transaction. Visible rows rewrite their PORT_NAME
    ''' attributes through SaveDualPortName; rows hidden by the delete button have their block
    ''' reference erased. Any exception aborts everything, so the drawing stays as it was.
    ''' </summary>
    Private Function SavePortNameAdd() As Boolean

        Using acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction()

            Using acLckDoc As DocumentLock = acDoc.LockDocument()
                Try
                    Dim acBlkTbl As BlockTable
                    acBlkTbl = acTrans.GetObject(acDoc.Database.BlockTableId, OpenMode.ForRead)

                    Dim acBlkTblRec As BlockTableRecord
                    acBlkTblRec = acTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForRead)

                    Dim acBlkTblRecEnum As BlockTableRecordEnumerator = acBlkTblRec.GetEnumerator()

                    While acBlkTblRecEnum.MoveNext()

                        Dim acCurObj As DBObject = acTrans.GetObject(acBlkTblRecEnum.Current, OpenMode.ForRead)

                        If TypeOf acCurObj Is BlockReference Then
                            Dim oBlkref As BlockReference

                            oBlkref = acCurObj

                            Dim oBlkRecord = DirectCast(acTrans.GetObject(oBlkref.BlockTableRecord, OpenMode.ForRead), BlockTableRecord)

                            'Check symbol is copied and drag drop to design.
                            Dim IdColl = oBlkRecord.GetBlockReferenceIds(True, False)
                            ' More than one direct reference to this definition means the symbol
                            ' was copied. The definition is written out to a separate database,
                            ' inserted back as a new block record, and given a fresh GUID as its
                            ' name. A symbol drawing of the library (edit mode) is no design: its
                            ' several PORT references share their definition, and none is copied.
                            If Not EditMode AndAlso IdColl.Count > 1 Then

                                Dim oDb As Database = acDoc.Database.Wblock(oBlkRecord.ObjectId)
                                Dim oBlockId As ObjectId = acDoc.Database.Insert(String.Empty, oDb, True)
                                Dim oBTRec As BlockTableRecord = acTrans.GetObject(oBlockId, OpenMode.ForWrite)

                                'oBlockRecord.Name is GUID.
                                oBTRec.Name = Guid.NewGuid.ToString

                                ' Disposing the record opened in the transaction and the temporary
                                ' database releases them before the row loop runs.
                                oBTRec.Dispose()
                                oDb.Dispose()

                            End If

                            ' This loop sits inside the model-space loop, so every row is
                            ' processed again for each block reference found there.
                            For Each Row As DataGridViewRow In DGVPorts.Rows

                                Dim oBlkrefId As ObjectId = Row.Tag
                                If oBlkrefId.IsNull OrElse oBlkrefId.IsErased Then Continue For

                                ' The reference is opened ForWrite even for visible rows, so that
                                ' a hidden row's reference can be erased without reopening it.
                                Dim oBlkrefinsert As BlockReference = DirectCast(acTrans.GetObject(oBlkrefId, OpenMode.ForWrite), BlockReference)
                                ' Visible is the only mark of deletion. DGVPorts_CellContentClick
                                ' hides rows instead of removing them, so their ObjectId Tags are
                                ' still there at this point.
                                If Row.Visible Then
                                    Dim MyColl As New Collection
                                    'Set attribute values

                                    Dim oBlkrefAttColl As AttributeCollection = oBlkrefinsert.AttributeCollection

                                    For Each oAttObj As ObjectId In oBlkrefAttColl
                                        Dim AttributeReference As AttributeReference = acTrans.GetObject(oAttObj, OpenMode.ForRead)
                                        ' Unlike the readers, this comparison upper-cases the tag,
                                        ' so a lower-case port_name attribute is also rewritten.
                                        If AttributeReference.Tag.ToUpper = SymbolPortNameTag Then
                                            Dim OtherName As String = String.Empty

                                            ' Column 2 (Other Name) becomes the alternate name and
                                            ' column 1 (Name) the primary name, matching how the
                                            ' readers filled the columns.
                                            If Row.Cells(2).Value IsNot Nothing Then
                                                OtherName = Row.Cells(2).Value.ToString
                                            End If
                                            Dim PortName As String = String.Empty
                                            If Row.Cells(1).Value IsNot Nothing Then
                                                PortName = Row.Cells(1).Value.ToString
                                            End If
                                            SaveDualPortName(acTrans, AttributeReference, PortName, OtherName)
                                        End If
                                    Next
                                Else
                                    oBlkrefinsert.Erase()
                                End If
                            Next

                        End If

                    End While

                    ' Regen runs before Commit, inside the same transaction.
                    acDoc.Editor.Regen()

                    acTrans.Commit()
                    Return True

                Catch ex As System.Exception
                    acTrans.Abort()
                    MsgBox(ex.Message, MsgBoxStyle.Exclamation, Me.Text)
                End Try
            End Using
        End Using


        ' Returns False when the save did not commit, and cmdSave_Click then keeps the form open.
        Return False

    End Function

    ''' <summary>
    ''' Reads one port's names and display code into the ByRef arguments. When the attribute already
    ''' has DualPortName XData, the values come from there. When it has none, the XData is created
    ''' from the current text and the check boxes. Finally the shown text is parsed back into names
    ''' and rewritten to match the display code.
    ''' </summary>
    Private Sub GetPortNameOfShape(ByVal oTrans As Transaction,
                               ByVal oattref As AttributeReference,
                               ByRef PortName As String,
                               ByRef OtherName As String,
                               ByRef Display As Double)
        Try
            Dim tempStr As String = ""
            Dim NewName As String = ""
            PortName = oattref.TextString
            OtherName = ""

            ' The attribute is upgraded to write here because this reader may add XData and reset
            ' TextString.
            oattref.UpgradeOpen()
            Dim rb As ResultBuffer = oattref.GetXDataForApplication("DualPortName")

            If rb IsNot Nothing Then
                Dim cnt As Integer = 0
                For Each tv As TypedValue In rb
                    ' In DXF, 1000 is an ASCII string group and 1040 is a real group. The first
                    ' string is taken as the primary name and any later string as the alternate,
                    ' matching the order written by SaveDualPortName.
                    If tv.TypeCode = 1000 Then

                        If cnt = 0 Then
                            PortName = tv.Value
                        Else
                            OtherName = tv.Value
                        End If
                        cnt = cnt + 1
                    End If
                    If tv.TypeCode = 1040 Then
                        Display = tv.Value
                    End If

                Next
            Else


                ' A port without XData takes its display code from the current check boxes. While
                ' loading, these are still the designer defaults: Name checked and Other Name
                ' unchecked, which gives 0.
                If chkName.Checked = True And ChkOtherName.Checked = True Then

                    Display = 2
                ElseIf chkName.Checked = True Then
                    Display = 0
                ElseIf ChkOtherName.Checked = True Then
                    Display = 1
                ElseIf chkName.Checked = False And ChkOtherName.Checked = False Then
                    Display = 3
                End If


                rb = New ResultBuffer
                rb.Add(New TypedValue(DxfCode.ExtendedDataRegAppName, "DualPortName"))
                ' The current text becomes the primary name and the alternate name starts empty.
                rb.Add(New TypedValue(DxfCode.ExtendedDataAsciiString, oattref.TextString))
                rb.Add(New TypedValue(DxfCode.ExtendedDataAsciiString, String.Empty))
                rb.Add(New TypedValue(DxfCode.ExtendedDataReal, Display))

                Dim acAppTbl As RegAppTable
                acAppTbl = acDoc.Database.RegAppTableId.GetObject(OpenMode.ForWrite)

                Dim acRegAppTblRec As RegAppTableRecord
                ' The same registration SaveDualPortName performs. Without it, assigning XData
                ' under an unregistered name fails.
                If acAppTbl.Has(rb.AsArray(0).Value) = False Then
                    acRegAppTblRec = New RegAppTableRecord
                    acRegAppTblRec.Name = rb.AsArray(0).Value
                    acAppTbl.Add(acRegAppTblRec)
                    oTrans.AddNewlyCreatedDBObject(acRegAppTblRec, True)
                End If

                oattref.XData = rb

                PortName = oattref.TextString
                OtherName = String.Empty
            End If

            ' The shown text wins over the stored names for the part it displays. Code 0 treats
            ' the text as the primary name, code 1 as the alternate name, and code 3 clears the
            ' text.
            If Not String.IsNullOrEmpty(oattref.TextString) Then
                Dim strDisplayText As String = oattref.TextString
                If Display = 0 Then
                    PortName = strDisplayText
                    oattref.TextString = PortName
                ElseIf Display = 1 Then
                    OtherName = strDisplayText
                    oattref.TextString = OtherName
                ElseIf Display = 2 Then
                    ' Example: the text "IN(X)" splits at "(" into "IN" and "X)". Removing ")"
                    ' leaves the alternate name "X", and the text is rebuilt as "IN(X)". Text
                    ' without "(" keeps the names read from XData.
                    If strDisplayText.Contains("(") Then
                        PortName = strDisplayText.Split({"("}, StringSplitOptions.None)(0)
                        OtherName = strDisplayText.Split({"("}, StringSplitOptions.None)(1)
                        OtherName = OtherName.Replace(")", "")
                    End If
                    ' An alternate name that is blank or only spaces leaves just the trimmed
                    ' primary name shown, the same rule SaveDualPortName uses.
                    If Not OtherName.Trim = String.Empty Then
                        oattref.TextString = PortName & "(" & OtherName & ")"
                    Else
                        oattref.TextString = PortName.Trim
                    End If
                Else
                    oattref.TextString = String.Empty
                End If

            End If

        Catch ex As System.Exception
        End Try

    End Sub


    ' endregion: datagridview control:
#End Region

    ' region: selected port check box for display name,other name, and display name with and without bracket

    Private Sub LibraryEditPort_FormClosed(ByVal sender As System.Object,
                                           ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' Clearing the shared instance lets GetInstance create a new form after this one closes.
        myInstance = Nothing
        Me.Finalize()
    End Sub

    Private Sub cmdSave_Click(sender As Object, e As EventArgs) Handles cmdSave.Click
        ' Save runs before Close, so the rows and check boxes are still available while the
        ' drawing is updated.
        If Not SavePortNameAdd() Then Return
        Me.Close()
        ClosedFrmGUI = True
    End Sub

    Private Sub DGVPorts_CellContentClick(sender As Object, e As DataGridViewCellEventArgs) Handles DGVPorts.CellContentClick
        'if any cell has clciked and button column then ask delete message to user
        If e.ColumnIndex = 6 And e.RowIndex >= 0 Then

            ' Confirming only hides the row. The port reference is erased when OK is pressed, and
            ' Cancel leaves it in the drawing.
            If MsgBox(resManager.GetString("AreYouSureToDeletePort"), MsgBoxStyle.YesNo, Me.Text) = MsgBoxResult.Yes Then
                Me.DGVPorts.Rows(e.RowIndex).Visible = False
            End If
        End If

    End Sub

    Private Sub DeletePortName(ByVal PortNameHandle As Long)

        Using acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction()

            Using acLckDoc As DocumentLock = acDoc.LockDocument()
                Try
                    Dim acBlkTbl As BlockTable
                    acBlkTbl = acTrans.GetObject(acDoc.Database.BlockTableId, OpenMode.ForRead)

                    Dim acBlkTblRec As BlockTableRecord
                    acBlkTblRec = acTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite)

                    Dim acBlkTblRecEnum As BlockTableRecordEnumerator = acBlkTblRec.GetEnumerator()

                    While acBlkTblRecEnum.MoveNext()

                        Dim acCurObj As DBObject = acTrans.GetObject(acBlkTblRecEnum.Current, OpenMode.ForRead)

                        If TypeOf acCurObj Is BlockReference Then

                            Dim acBlkRef As BlockReference = acCurObj

                            If acBlkRef.Name.ToUpper = SymbolPortBlockName Then

                                Dim AttColl As AttributeCollection = acBlkRef.AttributeCollection

                                For iAcc = 0 To AttColl.Count - 1

                                    Dim oAttRef As AttributeReference = acTrans.GetObject(AttColl(iAcc), OpenMode.ForRead)
                                    If oAttRef.Tag = SymbolPortNameTag Then

                                        If oAttRef.Handle.Value = PortNameHandle Then
                                            oAttRef.Dispose()
                                            acBlkRef.Dispose()
                                            Exit For
                                        End If
                                    ElseIf oAttRef.Tag = SymbolPortTypeTag Then
                                        oAttRef.Dispose()
                                    End If
                                Next

                            End If
                            If acBlkRef.Handle.Value.ToString = PortNameHandle.ToString Then
                                acBlkRef.UpgradeOpen()
                                acBlkRef.Erase()
                                Exit While
                            End If

                        End If

                    End While

                    acTrans.Commit()

                Catch ex As System.Exception
                    acTrans.Abort()
                Finally
                    acDoc.Editor.UpdateScreen()
                End Try
            End Using
        End Using

    End Sub

    ''' <summary>
    ''' Rewrites the text and XData of model-space PORT_NAME attributes using SaveDualPortName and
    ''' the current check boxes. A row is applied when its Tag equals the PORT reference's
    ''' ObjectId. Everything runs in one transaction.
    ''' </summary>
    Private Sub DiplayDualPortName()

        Using acLckDoc As DocumentLock = acDoc.LockDocument()

            Using acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction()

                Try

                    Dim acBlkTbl As BlockTable
                    acBlkTbl = acTrans.GetObject(acDoc.Database.BlockTableId, OpenMode.ForRead)

                    Dim acBlkTblRec As BlockTableRecord
                    acBlkTblRec = acTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForRead)

                    Dim acBlkTblRecEnum As BlockTableRecordEnumerator = acBlkTblRec.GetEnumerator()

                    While acBlkTblRecEnum.MoveNext()

                        Dim acCurObj As DBObject = acTrans.GetObject(acBlkTblRecEnum.Current, OpenMode.ForRead)

                        If TypeOf acCurObj Is BlockReference Then

                            Dim acBlkRef As BlockReference = acCurObj

                            If acBlkRef.Name.ToUpper = SymbolPortBlockName Then

                                Dim AttColl As AttributeCollection = acBlkRef.AttributeCollection

                                For iAcc = 0 To AttColl.Count - 1

                                    Dim oAttRef As AttributeReference = acTrans.GetObject(AttColl(iAcc), OpenMode.ForRead)
                                    'Port Name is attribute of that port.
                                    If oAttRef.Tag = SymbolPortNameTag Then
                                        ' Each matching row passes its column 1 and column 2
                                        ' values. Empty cells pass Nothing, which SaveDualPortName
                                        ' turns into empty strings.
                                        For i As Integer = 0 To DGVPorts.Rows.Count - 1
                                            If acBlkRef.ObjectId.Equals(DGVPorts.Rows(i).Tag) Then
                                                SaveDualPortName(acTrans, oAttRef, DGVPorts.Rows(i).Cells(1).Value, DGVPorts.Rows(i).Cells(2).Value)
                                            End If
                                        Next

                                    End If

                                Next

                            End If

                        End If

                    End While

                    ' Committed right away, so a check box change reaches the drawing before OK is
                    ' pressed. Cancel does not undo it.
                    acTrans.Commit()

                Catch ex As System.Exception
                    acTrans.Abort()
                End Try

            End Using

        End Using
    End Sub

    Private Sub ChkOtherName_CheckedChanged(sender As Object, e As EventArgs) Handles ChkOtherName.CheckedChanged
        ' Also raised when Readports sets the check boxes during Load, not only when the user
        ' clicks.
        DiplayDualPortName()
    End Sub

    Private Sub chkName_CheckedChanged(sender As Object, e As EventArgs) Handles chkName.CheckedChanged
        DiplayDualPortName()
    End Sub

    Private Sub cmdCancel_Click_1(sender As Object, e As EventArgs) Handles cmdCancel.Click
        ' ClosedFrmGUI is True after a normal Cancel. The form closes and memory is released only
        ' when PressedESCANDCancel is False, and that flag is reset at the end either way.
        If PressedESC = True Then
            ClosedFrmGUI = False
        ElseIf PressedESCANDCancel = False Then
            ClosedFrmGUI = True
        End If


        If PressedESCANDCancel = False Then
            ReleasesMemory()
            Me.Close()
        End If

        PressedESCANDCancel = False

    End Sub
    ''' <summary>
    ''' Waits for pending finalizers, then forces a full collection. Any exception from either call
    ''' is ignored.
    ''' </summary>
    Private Sub ReleasesMemory()
        Try
            GC.WaitForPendingFinalizers()
            GC.Collect()
        Catch ex As System.Exception
        End Try
    End Sub


    Private Sub LibraryEditPort_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        ' Repositions the form once it is on screen, through the shared utility, so it opens in a
        ' visible place.
        HyDrawCAD2024_Utility.CUtility.GetFormLocationAsPerScreen(Me)
    End Sub

    Private Sub LibraryEditPort_MouseEnter(sender As Object, e As EventArgs) Handles Me.MouseEnter
        ' Focuses the form when the pointer enters it, so the first click works on the grid
        ' instead of only activating the dialog.
        If Me.Focused = False Then
            Me.Focus()
        End If
    End Sub

    ' endregion: selected port check box for display name,other name, and display name with and without bracket
End Class

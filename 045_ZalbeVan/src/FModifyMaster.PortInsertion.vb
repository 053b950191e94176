Option Strict Off
Option Explicit On

Imports System.IO
Imports VestLocalization
Imports Microsoft.VisualBasic
Imports System.Runtime.Serialization.Formatters.Binary
Imports System
Imports System.Drawing
Imports System.Linq
Imports System.Windows.Forms


Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.EditorInput

Imports HyDrawCAD_CommonFunction.MiscMethods
Imports TalvaBex.PortDAL
Imports TalvaBex.PortInfoDAL
Imports TalvaBex.SymbolDAL
Imports TalvaBex.ConnectorDAL
Imports ObvaRia
Imports HyDrawCAD_BuildSymbol
Partial Friend Class FModifyMaster
    Inherits System.Windows.Forms.Form

    Private WithEvents acDoc As Document

    Private Sub DataGridViewSolenoid_EditingControlShowing(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewEditingControlShowingEventArgs) Handles DataGridViewSolenoid.EditingControlShowing
        ' Keeps the grid's current text editor in the WithEvents field, so TxtChange_KeyDown
        ' follows whichever cell is being edited in the solenoid grid.
        TxtChange = e.Control
    End Sub

    Private Sub TxtChange_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TxtChange.KeyDown
        ' Typing into a solenoid cell enables the add/update button, but only when the grid
        ' already has rows.
        If DataGridViewSolenoid.Rows.Count > 0 Then
            butAddUpdateSolInfo.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' InsertPort reads all its captions and prompts through this shared manager, so this has to be
    ''' called before a port is inserted.
    ''' </summary>
    Public Shared Sub SetResourceManager(ByVal oResourceManager As VestLocalization.ResManager)
        resManager = oResourceManager
    End Sub

    Friend Shared Function GetInstance() As FModifyMaster
        ' The first call creates and returns the form. While myInstance stays set, later calls
        ' return Nothing, so callers must check for Nothing before showing anything.
        If myInstance Is Nothing Then
            myInstance = New FModifyMaster
            Return myInstance
        End If
        Return Nothing
    End Function

    Private Sub CmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        ' Single-line If: with PressedESC set, ClosedFrmGUI becomes False; otherwise it becomes
        ' True only when PressedESCANDCancel is False, and it is left unchanged when both flags
        ' are clear of that branch.
        If PressedESC Then ClosedFrmGUI = False Else If PressedESCANDCancel = False Then ClosedFrmGUI = True
        ' The form closes only when the escape-and-cancel flag is clear. When it is set, this
        ' click just resets the flag below, so the next cancel closes the form.
        If Not PressedESCANDCancel Then
            ReleasesMemory()
            Me.Close()
        End If
        ' Reset on every click so one escape press suppresses only one close.
        PressedESCANDCancel = False
    End Sub
#Region "Insert New Port"
    Private Sub cmdInsert_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdInsert.Click
        ' The form is hidden while the user picks a point in the drawing. Finally shows it again
        ' whether the insert succeeds, is cancelled or throws an AutoCAD exception.
        Me.Visible = False
        Try
            InsertPort()
            acedPostCommandPrompt()
        Catch exp As Autodesk.AutoCAD.Runtime.Exception
        Finally
            Me.Visible = True
        End Try
    End Sub
    Public Sub InsertPort()
        msgboxCap = resManager.GetString("EditMasterSymbol")
        Dim PortTagText As String
        Dim OtherPortTagName As String
        Dim BlockName As String
        ' Trim rejects a name made only of spaces. The alternate name may be left empty.
        If TxtPortName.Text.Trim = "" Then
            MsgBox(resManager.GetString("EnterPortName"), , msgboxCap)
            Exit Sub
        End If

        Dim objCUtility As New HyDrawCAD2024_Utility.CUtility
        ' The port block always comes from this fixed location under the symbol library root.
        Dim PortSymbloFilePath As String = objCUtility.SymbolLibraryPath & "\Miscellaneous Symbols\dwg\Port.dwg"

        ' The file is checked before the point prompt, so the user is never asked to pick a point
        ' for a block that cannot be loaded.
        If System.IO.File.Exists(PortSymbloFilePath) = False Then
            MsgBox(resManager.GetString("PortSymbolNotExistInLibrary"), , msgboxCap)
            Exit Sub
        End If

        ' Both names are captured first because the boxes are cleared next. The boxes stay empty
        ' even if the point pick is cancelled.
        PortTagText = TxtPortName.Text
        OtherPortTagName = TxtOtherName.Text
        BlockName = "Port"
        TxtPortName.Text = String.Empty
        TxtOtherName.Text = String.Empty
        Dim ptRes = acDoc.Editor.GetPoint(New Autodesk.AutoCAD.EditorInput.PromptPointOptions(resManager.GetString("SpecifyPortInsertionPoint")))
        ' Any status other than OK, such as Esc at the prompt, ends the method with nothing
        ' inserted and no row added.
        If ptRes.Status = PromptStatus.OK Then
            Dim insPt As Autodesk.AutoCAD.Geometry.Point3d = ptRes.Value

            Dim blkRef As Autodesk.AutoCAD.DatabaseServices.BlockReference

            Dim trans = acDoc.Database.TransactionManager.StartTransaction()
            ' The document is locked because the form acts on the drawing from outside a command.
            ' Finally disposes the lock before the transaction.
            Dim docLck As Autodesk.AutoCAD.ApplicationServices.DocumentLock = acDoc.LockDocument()
            Try
                Dim bt As Autodesk.AutoCAD.DatabaseServices.BlockTable = DirectCast(trans.GetObject(acDoc.Database.BlockTableId, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead), Autodesk.AutoCAD.DatabaseServices.BlockTable)
                Dim btr As Autodesk.AutoCAD.DatabaseServices.BlockTableRecord = DirectCast(trans.GetObject(bt(Autodesk.AutoCAD.DatabaseServices.BlockTableRecord.ModelSpace), Autodesk.AutoCAD.DatabaseServices.OpenMode.ForWrite), Autodesk.AutoCAD.DatabaseServices.BlockTableRecord)
                Dim btrOfInsertblkId As Autodesk.AutoCAD.DatabaseServices.ObjectId
                Dim btrOfInsertblk As Autodesk.AutoCAD.DatabaseServices.BlockTableRecord
                ' A definition already named Port is reused, so the library file is read only when
                ' the drawing lacks one.
                If bt.Has(BlockName) Then
                    btrOfInsertblk = DirectCast(trans.GetObject(bt(BlockName), Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead), Autodesk.AutoCAD.DatabaseServices.BlockTableRecord)
                    btrOfInsertblkId = btrOfInsertblk.Id
                Else
                    ' A side database with no default drawing and no document, used only to read
                    ' the library DWG and copy it in.
                    Dim objDatabase As New Autodesk.AutoCAD.DatabaseServices.Database(False, True)
                    Try
                        objDatabase.ReadDwgFile(PortSymbloFilePath, FileShare.Read, True, "")
                        ' Database.Insert copies the library drawing into this database as a new block
                        ' definition and returns its id. The side database can then be disposed.
                        btrOfInsertblkId = acDoc.Database.Insert(String.Empty, objDatabase, True)
                    Finally
                        objDatabase.Dispose()
                    End Try
                    btrOfInsertblk = DirectCast(trans.GetObject(btrOfInsertblkId, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForWrite), Autodesk.AutoCAD.DatabaseServices.BlockTableRecord)
                    ' Renaming the new definition to Port lets later insertions find it through
                    ' bt.Has and skip the file read.
                    btrOfInsertblk.Name = BlockName
                End If

                ' The reference is placed at the picked point with default scale and rotation.
                blkRef = New Autodesk.AutoCAD.DatabaseServices.BlockReference(insPt, btrOfInsertblkId)
                btr.AppendEntity(blkRef)
                trans.AddNewlyCreatedDBObject(blkRef, True)

                'add attributes from the block table record
                For Each id As Autodesk.AutoCAD.DatabaseServices.ObjectId In btrOfInsertblk
                    Dim dbObj As Autodesk.AutoCAD.DatabaseServices.Entity = DirectCast(trans.GetObject(id, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForWrite), Autodesk.AutoCAD.DatabaseServices.Entity)
                    If TypeOf dbObj Is Autodesk.AutoCAD.DatabaseServices.AttributeDefinition Then
                        Dim attdef As Autodesk.AutoCAD.DatabaseServices.AttributeDefinition = dbObj

                        Dim attref As Autodesk.AutoCAD.DatabaseServices.AttributeReference = New Autodesk.AutoCAD.DatabaseServices.AttributeReference()
                        ' Each attribute definition becomes an attribute reference transformed by
                        ' the reference's block transform, so it lands in the right place for this
                        ' insertion.
                        attref.SetAttributeFromBlock(attdef, blkRef.BlockTransform)

                        blkRef.AttributeCollection.AppendAttribute(attref)

                        trans.AddNewlyCreatedDBObject(attref, True)
                        ' The tag test ignores case. Only the PORT_NAME attribute receives the two
                        ' names, and other attributes keep their definition defaults.
                        If attref.Tag.ToUpper = "PORT_NAME" Then
                            Call SaveDualPortName(trans, attref, PortTagText, OtherPortTagName)
                        End If

                    End If
                Next

                ' The row is added only after the commit succeeds. An AutoCAD exception aborts the
                ' transaction, so neither the block nor a row is kept.
                trans.Commit()
                acDoc.Editor.Regen()
                addNewPortToList(PortTagText, OtherPortTagName, blkRef)

            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                trans.Abort()
                MsgBox(ex.Message, , msgboxCap)

            Finally
                docLck.Dispose()
                trans.Dispose()
            End Try
        End If
    End Sub
#End Region

#Region "Port valve"
    Private Sub addNewPortToList(ByVal PortName As String, ByVal OtherName As String, ByVal PortblkRef As Autodesk.AutoCAD.DatabaseServices.BlockReference)
        ' Rows.Add returns the new row's index, and column 0 shows it one-based: the first row
        ' (index 0) shows 1.
        Dim index As Integer = DataGridViewPorts.Rows.Add()
        DataGridViewPorts.Rows(index).Cells(0).Value = index + 1
        DataGridViewPorts.Rows(index).Cells(1).Value = PortName
        ' Tag keeps the name as it was inserted, separate from the cell's displayed Value.
        DataGridViewPorts.Rows(index).Cells(1).Tag = PortName
        DataGridViewPorts.Rows(index).Cells(2).Value = OtherName
        DataGridViewPorts.Rows(index).Cells(2).Tag = OtherName
        ' The row Tag holds the numeric value of the block reference's handle. This links the grid
        ' row to the port in the drawing, and the handle stays the same between drawing sessions.
        DataGridViewPorts.Rows(index).Tag = PortblkRef.Handle.Value
    End Sub
#End Region
    Private Sub FModifyMaster_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        ' The cancel path also calls ReleasesMemory before Close, so on that path it can run
        ' before disposal as well as here.
        ReleasesMemory()
    End Sub

End Class

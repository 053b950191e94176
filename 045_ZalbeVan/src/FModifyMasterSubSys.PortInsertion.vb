Imports System.Windows.Forms.DataGridView
Imports System.ComponentModel
Imports PnP.InteropServices.Marshal
Imports PnP.Win32API
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Acad = Autodesk.AutoCAD.ApplicationServices.Application
Imports System.Data.OleDb
Imports System.IO
Imports System.Text
Imports Autodesk.AutoCAD.Runtime
Imports ADOX
Imports VestLocalization
Imports HydrawCAD2019.LicenseCheck
Partial Friend Class FModifyMasterSubSys

    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Document whose editor prompts for the insertion point and whose database receives the port
    ''' block; InsertPort uses it without checking for Nothing, so it must be set before Insert is
    ''' clicked.
    ''' </summary>
    Dim WithEvents acDoc As Document




    Private Sub DataGridViewSolenoid_EditingControlShowing(ByVal sender As Object, ByVal e As Windows.Forms.DataGridViewEditingControlShowingEventArgs) Handles DataGridViewSolenoid.EditingControlShowing
        ' The cast expects the text box editor used by the text columns Sol and SolId; any other
        ' editor type would make CType throw.
        TxtChange = CType(e.Control, DataGridViewTextBoxEditingControl)
    End Sub

    Private Sub TxtChange_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TxtChange.KeyDown
        ' Any key typed into a solenoid cell enables the update button, but only when the grid has
        ' at least one row.
        If DataGridViewSolenoid.Rows.Count > 0 Then
            butAddUpdateSolInfo.Enabled = True
        End If

    End Sub


    ''' <summary>
    ''' Shared, so one call serves every instance; the message lookups in InsertPort need it set
    ''' first.
    ''' </summary>
    Public Shared Sub SetResourceManager(ByVal oResourceManager As ResManager)
        resManager = oResourceManager
    End Sub

    ''' <summary>
    ''' Returns the form only on the first call; every later call returns Nothing while myInstance
    ''' is set, so a caller gets Nothing when the form already exists.
    ''' </summary>
    Friend Shared Function GetInstance() As FModifyMasterSubSys
        If myInstance Is Nothing Then
            myInstance = New FModifyMasterSubSys()
            Return myInstance
        Else
            Return Nothing

        End If

    End Function
    ''' <summary>
    ''' Escape flag set gives ClosedFrmGUI False; neither flag gives True; with PressedESCANDCancel
    ''' True nothing is released or closed and only that flag is cleared.
    ''' </summary>
    Private Sub CmdCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCancel.Click

        If PressedESC Then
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
    Private Sub cmdInsert_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdInsert.Click

        ' The dialog is hidden so the user can pick in the drawing; Finally shows it again even if
        ' InsertPort throws.
        Me.Visible = False
        Try
            InsertPort()
            ' Restores the command line prompt after the point prompt.
            HyDrawCAD_CommonFunction.MiscMethods.acedPostCommandPrompt()
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(ex.Message, , msgboxCap)
        Finally
            Me.Visible = True

        End Try


    End Sub
    ''' <summary>
    ''' Validates the name, finds the port symbol drawing, asks for a point, then in one transaction
    ''' inserts a Port block reference with attributes, writes the names into PORT_NAME, and adds
    ''' the port to the list after commit.
    ''' </summary>
    Public Sub InsertPort()

        If TxtPortName.Text.Trim = "" Then
            MsgBox(resManager.GetString("EnterPortName"), , msgboxCap)

            Exit Sub
        End If

        ' For a library path L, the symbol is read from L followed by "\Miscellaneous
        ' Symbols\dwg\Port.dwg".
        Dim ConnectionPath As String = New HyDrawCAD2024_Utility.CUtility().SymbolLibraryPath
        Dim PortSymbolPath As String = ConnectionPath & "\Miscellaneous Symbols\dwg\Port.dwg"

        If Not File.Exists(PortSymbolPath) Then
            MsgBox(resManager.GetString("PortSymbolNotExistInLibrary"), , msgboxCap)
            Exit Sub
        End If

        ' The names are copied before the boxes are cleared; the boxes stay cleared even if the
        ' point pick is cancelled.
        Dim PortName As String = TxtPortName.Text
        Dim PortOtherName As String = TxtOtherName.Text
        Dim bName As String = "Port"

        TxtPortName.Text = String.Empty
        TxtOtherName.Text = String.Empty

        Dim PointResult As PromptPointResult = acDoc.Editor.GetPoint(New PromptPointOptions(resManager.GetString("SpecifyPortInsertionPoint")))

        ' Any status other than OK, such as a cancelled pick, ends the method without touching the
        ' database.
        If PointResult.Status = PromptStatus.OK Then
            Dim pt As Point3d = PointResult.Value

            Dim acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction

            ' The lock lets the database be written from this event handler; both the lock and the
            ' transaction are disposed in Finally.
            Dim acLockDoc As DocumentLock = acDoc.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)

            Try
                Dim acBlkTbl As BlockTable
                acBlkTbl = CType(acTrans.GetObject(acDoc.Database.BlockTableId, OpenMode.ForRead), BlockTable)

                Dim acBlkTblRec As BlockTableRecord
                acBlkTblRec = CType(acTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace),
                                                    OpenMode.ForWrite), BlockTableRecord)

                ' create the block by inserting the symbol from library
                Dim objblkRefId As ObjectId
                Dim objBlkRecord As BlockTableRecord
                Dim objBlkRef As BlockReference

                ' An existing Port definition is reused, so the library file is read only when the
                ' drawing does not yet contain the block.
                If acBlkTbl.Has(bName) Then
                    objBlkRecord = acTrans.GetObject(acBlkTbl(bName), OpenMode.ForRead)
                    objblkRefId = objBlkRecord.Id
                Else
                    ' A side database with no default objects and no document holds the library
                    ' drawing only long enough to be copied in.
                    Using newDb As New Database(False, True)
                        newDb.ReadDwgFile(PortSymbolPath, System.IO.FileShare.Read, True, "")

                        objblkRefId = acDoc.Database.Insert(String.Empty, newDb, True)
                    End Using

                    objBlkRecord = CType(acTrans.GetObject(objblkRefId, OpenMode.ForWrite), BlockTableRecord)
                    ' Renaming the new definition to Port is what makes the Has check find it on
                    ' later insertions.
                    objBlkRecord.Name = bName

                End If

                ' The reference is placed at the picked point and refers to the definition
                ' record's id.
                objBlkRef = New BlockReference(pt, objblkRefId)

                acBlkTblRec.AppendEntity(objBlkRef)
                acTrans.AddNewlyCreatedDBObject(objBlkRef, True)

                Dim acAttEnumerator As BlockTableRecordEnumerator

                acAttEnumerator = objBlkRecord.GetEnumerator()

                ' A block reference gets no attributes by itself, so each AttributeDefinition in
                ' the definition is turned into an AttributeReference positioned by the
                ' reference's transform.
                While acAttEnumerator.MoveNext()
                    Dim acEnt As Entity
                    acEnt = CType(acTrans.GetObject(acAttEnumerator.Current, OpenMode.ForWrite), Entity)

                    If TypeOf acEnt Is AttributeDefinition Then
                        Dim acAtt As AttributeDefinition
                        acAtt = CType(acEnt, AttributeDefinition)
                        Dim acAttRef As AttributeReference
                        acAttRef = New AttributeReference()
                        acAttRef.SetAttributeFromBlock(acAtt, objBlkRef.BlockTransform)
                        objBlkRef.AttributeCollection.AppendAttribute(acAttRef)
                        acTrans.AddNewlyCreatedDBObject(acAttRef, True)

                        ' The tag is compared in upper case, so "port_name" also matches; only
                        ' that attribute receives the two names.
                        If acAttRef.Tag.ToUpper = "PORT_NAME" Then
                            SaveDualPortName(acTrans, acAttRef, PortName, PortOtherName)
                        End If

                    End If
                End While
                ' Commit comes before the regen and list update, so the list only gains an entry
                ' after a successful insert; an AutoCAD exception aborts the transaction and skips
                ' both.
                acTrans.Commit()
                acDoc.Editor.Regen()
                addNewPortToList(PortName, PortOtherName, objBlkRef)

            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                acTrans.Abort()
                TxtPortName.Text = PortName
                TxtOtherName.Text = PortOtherName
                MsgBox(ex.Message, , msgboxCap)
            Finally
                acLockDoc.Dispose()
                acTrans.Dispose()
            End Try
        End If

    End Sub

End Class

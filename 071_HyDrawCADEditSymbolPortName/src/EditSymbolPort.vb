Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices

''' <summary>
''' Runs the port-renaming command. After a licence check it has the user pick a symbol, refuses
''' picks that carry JumpingReference XData, and shows the port-name dialog modally for the chosen
''' ObjectId. A second EditPortName overload does the same for an ID the caller supplies, prompting
''' only when that ID is null. GetCurrentPortName and ChangePortName read and write a port
''' reference's PORT_NAME attribute, each in its own transaction. Before writing, ChangePortName
''' gives the symbol's block definition to that one reference if several share it.
''' </summary>
Public Class EditSymbolPort
    Const SymbolPortBlockName As String = "PORT"
    ''' <summary>
    ''' Tags are upper-cased with ToUpperInvariant before they are compared with this, so it must
    ''' stay in upper case for any tag to match.
    ''' </summary>
    Const SymbolPortNameTag As String = "PORT_NAME"

    ''' <summary>
    ''' This instance is handed to the dialog class through SetResourceManager before each form is
    ''' built, and it also supplies the prompt and message text.
    ''' </summary>
    Dim oResManager As New VestLocalization.ResManager

    <CommandMethod("HyDrawEditPortName")>
    Public Sub EditPortName()
        Dim LicCheck As HyDrawCAD2024_LicenseCheck.CLicenseCheck
        Dim strMsg As String = String.Empty
        LicCheck = New HyDrawCAD2024_LicenseCheck.CLicenseCheck()
        ' A failed check ends the command before any document access or selection.
        If LicCheck.CheckLicenseOnCommandRun(strMsg) = False Then
            LicCheck = Nothing
            Exit Sub
        End If
        LicCheck = Nothing

        Dim acDoc As Document = Application.DocumentManager.MdiActiveDocument
        Dim SymbolID As ObjectId
        If acDoc IsNot Nothing Then
            ' SelectASymbol fills SymbolID by reference, and only a True result leads on to the
            ' dialog.
            If HyDrawCAD_CommonFunction.CCommand.SelectASymbol(acDoc, SymbolID, oResManager.GetString("SelectSymbol"), False) Then
                Dim frmEditSymPort As frmEditPortName
                frmEditPortName.SetResourceManager(oResManager)
                frmEditSymPort = New frmEditPortName(SymbolID)
                If frmEditSymPort Is Nothing Then Exit Sub
                ' A True result means the entity carries JumpingReference XData, so the dialog is
                ' shown only when that XData is absent. The form has already been built in either
                ' case.
                If Not IsValidJumpingReference(SymbolID) Then
                    Call Application.ShowModalDialog(frmEditSymPort)
                Else
                    acDoc.Editor.WriteMessage(oResManager.GetString("InvalidSelection") & vbCrLf)
                    frmEditSymPort = Nothing
                    Exit Sub
                End If
                frmEditSymPort = Nothing
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns True when the entity has XData under JumpingReference. On an AutoCAD exception the
    ''' return value is never assigned, so the function yields False and the pick is accepted.
    ''' </summary>
    Function IsValidJumpingReference(ByVal JumpID As ObjectId) As Boolean
        Dim acDoc As Document = Application.DocumentManager.MdiActiveDocument
        Dim acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction
        Try
            Dim JumpEnt As Entity = acTrans.GetObject(JumpID, OpenMode.ForRead)
            Dim JumpXData As ResultBuffer
            JumpXData = JumpEnt.GetXDataForApplication("JumpingReference")
            If JumpXData Is Nothing Then
                IsValidJumpingReference = False
            Else
                IsValidJumpingReference = True
            End If
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            acTrans.Abort()
        Finally
            acTrans.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Does no jump-reference test on a supplied ID. A non-null SymbolID goes straight to the dialog,
    ''' while a null one brings up the same selection prompt and pick test as the command.
    ''' </summary>
    Public Sub EditPortName(ByVal SymbolID As ObjectId)
        Dim LicCheck As New HyDrawCAD2024_LicenseCheck.CLicenseCheck
        Dim strMsg As String = String.Empty
        If LicCheck.CheckLicenseOnCommandRun(strMsg) = False Then
            LicCheck = Nothing
            Exit Sub
        End If
        LicCheck = Nothing

        Dim acDoc As Document = Application.DocumentManager.MdiActiveDocument
        Dim frmEditSymPort As frmEditPortName
        If SymbolID.IsNull = False Then
            frmEditPortName.SetResourceManager(oResManager)
            frmEditSymPort = New frmEditPortName(SymbolID)
            If frmEditSymPort Is Nothing Then Exit Sub
            Call Application.ShowModalDialog(frmEditSymPort)
            frmEditSymPort = Nothing
        Else
            If acDoc IsNot Nothing Then
                If HyDrawCAD_CommonFunction.CCommand.SelectASymbol(acDoc, SymbolID, oResManager.GetString("SelectSymbol"), False) Then
                    If IsValidJumpingReference(SymbolID) Then
                        acDoc.Editor.WriteMessage(oResManager.GetString("InvalidSelection") & vbCrLf)
                        Exit Sub
                    End If
                    frmEditPortName.SetResourceManager(oResManager)
                    frmEditSymPort = New frmEditPortName(SymbolID)
                    If frmEditSymPort Is Nothing Then Exit Sub
                    Call Application.ShowModalDialog(frmEditSymPort)
                    frmEditSymPort = Nothing
                End If
            End If
        End If
    End Sub

    Private Sub ChangePortName(ByVal acDoc As Document, ByVal SymbolObjID As ObjectId, ByVal PortObjId As ObjectId, ByVal Name As String)
        Dim oTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction
        ' The document stays locked for writing for the whole edit, and Finally releases the lock
        ' before disposing the transaction.
        Dim acLckDoc As DocumentLock = acDoc.LockDocument(DocumentLockMode.ProtectedAutoWrite, cmdName:=Nothing, reason:=Nothing, isApplyToXref:=False)
        Try
            Dim SymbolRefOld As BlockReference = oTrans.GetObject(SymbolObjID, OpenMode.ForWrite)
            Dim SymBtr As BlockTableRecord = oTrans.GetObject(SymbolRefOld.BlockTableRecord, OpenMode.ForRead)
            Dim btrReferences As ObjectIdCollection = SymBtr.GetBlockReferenceIds(True, False)
            ' A definition with more than one direct reference is copied so the edit stays local.
            ' For example, if references A, B and C share one definition and A is edited, B and C
            ' move to the copy and A keeps the original alone.
            If btrReferences.Count > 1 Then
                ' Wblock copies the definition into a separate database, and Insert brings it back
                ' as a new block table record and returns its ObjectId.
                Dim btrDb As Database = acDoc.Database.Wblock(SymBtr.ObjectId)
                Dim btrId As ObjectId = acDoc.Database.Insert(String.Empty, btrDb, True)
                Dim newBtr As BlockTableRecord = oTrans.GetObject(btrId, OpenMode.ForWrite)
                ' A new GUID string gives the copy a name that differs from the existing blocks.
                newBtr.Name = System.Guid.NewGuid.ToString
                newBtr.Dispose()
                btrDb.Dispose()
                For Each objId As ObjectId In btrReferences
                    If objId <> SymbolObjID Then
                        Dim blk As BlockReference = oTrans.GetObject(objId, OpenMode.ForWrite)
                        blk.BlockTableRecord = btrId
                    End If
                Next
            End If
            ' The port's own reference is edited here, not the symbol reference. Every attribute
            ' whose tag matches PORT_NAME, in any letter case, gets the new text.
            Dim SymbolRef As BlockReference = oTrans.GetObject(PortObjId, OpenMode.ForWrite)
            Dim numFromCollection As New Collection
            Dim attCol As AttributeCollection = SymbolRef.AttributeCollection
            For Each attId As ObjectId In attCol
                Dim attRef As AttributeReference = oTrans.GetObject(attId, OpenMode.ForRead)
                If attRef.Tag.ToUpperInvariant() = SymbolPortNameTag Then
                    attRef.UpgradeOpen()
                    attRef.TextString = Name
                End If
            Next
            acDoc.Editor.Regen()
            oTrans.Commit()
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            ' An AutoCAD exception anywhere above rolls back everything, including the copied
            ' definition and the re-pointed references.
            oTrans.Abort()
        Finally
            acLckDoc.Dispose()
            oTrans.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Returns the text of the last PORT_NAME attribute found on the port reference. It returns an
    ''' empty string when there is no such attribute or an AutoCAD exception occurs.
    ''' </summary>
    Private Function GetCurrentPortName(ByVal acDoc As Document, ByVal PortObjId As ObjectId) As String
        Dim oTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction
        Dim tmpPortName As String = String.Empty

        Try
            Dim SymbolRef As BlockReference = oTrans.GetObject(PortObjId, OpenMode.ForRead)
            Dim numFromCollection As New Collection
            Dim attCol As AttributeCollection = SymbolRef.AttributeCollection
            For Each attId As ObjectId In attCol
                Dim attRef As AttributeReference = oTrans.GetObject(attId, OpenMode.ForRead)
                If attRef.Tag.ToUpperInvariant() = SymbolPortNameTag Then
                    tmpPortName = attRef.TextString
                End If
            Next
            oTrans.Commit()
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            oTrans.Abort()
        Finally
            oTrans.Dispose()
        End Try
        Return tmpPortName
    End Function

End Class

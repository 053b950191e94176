Imports Autodesk.AutoCAD.Runtime						'needed for the CommandMethod attribute
Imports Autodesk.AutoCAD.ApplicationServices		    'needed for access to documents
Imports Autodesk.AutoCAD.DatabaseServices			    'needed for database and objects therein
Imports Autodesk.AutoCAD.EditorInput					'needed to get input from the user
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Windows
Imports Autodesk.AutoCAD.GraphicsInterface
Imports System.Runtime.InteropServices
Imports System.Text
Imports VestLocalization

Imports HyDrawCAD_SymbolEditor
Imports HyDrawControls
Imports ObvaRia
Imports HyDrawCAD_Connections
Imports HyDrawCAD_ObjectsManager
Imports HyDrawCAD_PropertyManager
Imports HyDrawCAD_Utility

''' <summary>
''' Holds the commands that end a symbol edit or build session: each reads the edit XData, branches
''' on the edit mode and editor type, closes the block editor, then resets the application and
''' component type controls and the button states.
''' </summary>
Public Class CommonCommandForBuild_Edit

    ''' <summary>
    ''' Several helpers reassign this field to the active document. CommandSaveChanges and
    ''' CommandSaveAsNew declare locals with the same name, so the field is only set inside the
    ''' helpers themselves.
    ''' </summary>
    Public EditingDocument As Autodesk.AutoCAD.ApplicationServices.Document
    Private AddSymbolObj As AddSymbol
    ''' <summary>
    ''' Shared, so the id set in SaveAsNew outlives the command instance that created it.
    ''' </summary>
    Private Shared BuiltSymbolID As ObjectId
    Private resManager As New VestLocalization.ResManager

#Region "commands"
#Region "Discard Changes"

    <DllImport("accore.dll", EntryPoint:="?acedPostCommand@@YA_NPEB_W@Z", CharSet:=CharSet.Auto, CallingConvention:=CallingConvention.Cdecl)>
    <System.Security.SuppressUnmanagedCodeSecurity>
    Private Shared Function acedPostCommand(ByVal strExpr As String) As Integer
    End Function

    <DllImport("accore.dll", EntryPoint:="ads_queueexpr", CharSet:=CharSet.Auto, CallingConvention:=CallingConvention.Cdecl)>
    Private Shared Function ads_queueexpr(ByVal strExpr As String) As Integer
    End Function

    ''' <summary>
    ''' Shared so SaveAsNew and the separately queued BuildSymbolPart command see the same value.
    ''' SaveAsNew hands it to CreateBlk, and InsertBuiltSymbol looks it up in the block table.
    ''' </summary>
    Private Shared BlockName As String = ""

    ''' <summary>
    ''' The Session flag lets the command run in application context, so it can post bclose to the
    ''' block editor of whichever drawing is active.
    ''' </summary>
    <Autodesk.AutoCAD.Runtime.CommandMethod("DiscardChanges", Autodesk.AutoCAD.Runtime.CommandFlags.Session)>
    Sub CustomCommand5() ' ** Edit  Save & Exit Command
        Dim newdoc As Autodesk.AutoCAD.ApplicationServices.Document
        newdoc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument

        Dim dwgFilePath As String = ""
        Dim strLibType As String = ""
        Dim isOpenInEditMode As PublicModule.EditMode = PublicModule.EditMode.None
        Dim libExplorerHwnd As String = ""
        Dim oPntOrigin As Double = 0
        Dim stroPntOrigin As String = ""
        Dim MasterSymbolDBID As String = ""
        Dim strEditorType As String = ""
        Dim oEditorType As PublicModule.EditorType = PublicModule.EditorType.None


        GetEditXData(isOpenInEditMode, MasterSymbolDBID, dwgFilePath, strLibType, False, oPntOrigin, stroPntOrigin, oEditorType)
        ' Edit mode None means the drawing was not opened by an edit or build action, so nothing
        ' is closed and only a message is written.
        If isOpenInEditMode <> PublicModule.EditMode.None Then
            Dim oSaveForm As New SaveForm(False)
            If (oSaveForm.Discard() = System.Windows.Forms.DialogResult.OK) Then
                HyDrawSymbolEditor.PalleteHide()
                ' Master symbols, whether edited or being added, are closed the same way. The
                ' library-editor branch differs only in the flag passed to SendCommand and in
                ' skipping the reset of the type controls from the master symbol's database id.
                If (isOpenInEditMode = PublicModule.EditMode.IsEditMaster Or isOpenInEditMode = PublicModule.EditMode.IsAddMaster) Then

                    If oEditorType = PublicModule.EditorType.IsLibraryEditor Then


                        PublicModule.SendCommand("(command ""_.bclose"" ""_discard"")(princ)", True)

                    Else

                        PublicModule.SendCommand("(command ""_.bclose"" ""_discard"")(princ)", False)

                        PublicModule.SetApplicationAndComponentType(MasterSymbolDBID, strLibType, resManager)

                    End If
                Else
                    'Changes to be discarded for other than Master Symbols
                    PublicModule.SendCommand("(command ""_.bclose"" ""_discard"")(princ)", False)
                    ' For a symbol edited inside a drawing, the type controls are restored from
                    ' the symbol recorded in the document's user data.
                    SetParentApplicationAndComponentType(newdoc, strLibType)

                End If
            End If

        Else
            newdoc.Editor.WriteMessage("Command not allowed unless open in Edit" & vbCr)
        End If
        ' Runs on every path, including the rejected one, so the buttons always match the current
        ' edit state.
        VESTCommands.UpdateButtonState()

    End Sub

#End Region

#Region "Save Changes"

    ''' <summary>
    ''' Dispatches on edit mode. An added master goes to the library through AddSymbol. An edited
    ''' master is closed with bclose save in the symbol editor, or written through SaveChanges
    ''' otherwise. An edited drawing symbol is saved with bclose. A built symbol is validated and
    ''' turned into a block by SaveAsNew.
    ''' </summary>
    <Autodesk.AutoCAD.Runtime.CommandMethod("SaveChanges", Autodesk.AutoCAD.Runtime.CommandFlags.Session)>
    Sub CommandSaveChanges() ' ** Edit  Save & Exit Command

        Dim EditingDocument As Autodesk.AutoCAD.ApplicationServices.Document
        EditingDocument = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim isOpenInEditMode As PublicModule.EditMode = PublicModule.EditMode.None
        Dim MasterSymbolDBID As String = String.Empty
        Dim dwgFilePath As String = String.Empty
        Dim discard As Boolean = False
        Dim oPntOrigin As Double
        Dim stroPntOrigin As String = String.Empty
        Dim oEditorType As PublicModule.EditorType = PublicModule.EditorType.None
        Dim strLibType As String = String.Empty
        ' The discard flag travels through GetEditXData as the string "False" and is read back
        ' with CBool, which accepts only "True" or "False" text. Any other value throws
        ' InvalidCastException.
        Dim out_discard As String = CStr(discard)
        GetEditXData(isOpenInEditMode, MasterSymbolDBID, dwgFilePath, strLibType, out_discard, oPntOrigin, stroPntOrigin, oEditorType)
        discard = CBool(out_discard)
        If isOpenInEditMode = PublicModule.EditMode.IsAddMaster Then

            HyDrawSymbolEditor.PalleteHide()

            AddSymbolObj = New AddSymbol(False)

            AddSymbolObj.AddToLibrary(strLibType)

        ElseIf isOpenInEditMode = PublicModule.EditMode.IsEditMaster Then

            HyDrawSymbolEditor.PalleteHide()


            If oEditorType = PublicModule.EditorType.IsSymbolEditor Then
                ' The insertion point is adjusted before bclose so the change is inside the block
                ' definition when it is saved.
                ChangeInsertionPointInEditSymbol(EditingDocument, False)
                PublicModule.SendCommand("(command ""_.bclose"" ""_save"")(princ)", False)

                PublicModule.SetApplicationAndComponentType(MasterSymbolDBID, strLibType, resManager) 'set combobox to component type of edited master symbol

                PublicModule.SetDisplayFormatAndSolenoidButtonVisibility(True, "", resManager)
            Else

                SaveChanges(MasterSymbolDBID, strLibType, discard)
            End If

        ElseIf isOpenInEditMode = PublicModule.EditMode.IsEditSymbol Then
            HyDrawSymbolEditor.PalleteHide()
            ChangeInsertionPointInEditSymbol(EditingDocument, False)

            ' The comparison is case-insensitive, so "Subsystem" and "SUBSYSTEM" both take this
            ' branch.
            If strLibType.ToUpperInvariant().Equals("SUBSYSTEM") Then
                'Handles of the subsystem's subcomponents could changed, so we need to save their handles to subsystem self X-Data before save changes
                Dim arrSubsysEnts As ObjectId()
                arrSubsysEnts = SelectEntities(EditingDocument)
                UpdateHandlesInSelfXdata(EditingDocument, arrSubsysEnts, Nothing)
            End If

            PublicModule.SendCommand("(command ""_.bclose"" ""_save"")(princ)", False)

            ' With more than one entry in the nested block list, the type controls are set from
            ' the symbol stored under "EditedSymbolObjectID". Otherwise they are only re-enabled.
            If GetNestedBlockListCount(EditingDocument) > 1 Then
                SetParentApplicationAndComponentType(EditingDocument, strLibType)

            Else
                SetComponentAndApplicationTypeState(True, resManager)
                PublicModule.SetDisplayFormatAndSolenoidButtonVisibility(True, "", resManager) 'shwn in enable mode
            End If

        ElseIf isOpenInEditMode = PublicModule.EditMode.IsBuildSymbol Then
            ' A build needs at least two model space entities and either a component type other
            ' than None or the user's confirmation. Failing either exits before the palette is
            ' hidden.
            If Not EntitesPresentinDrawing() Then
                Exit Sub
            End If

            If IsNoneCompTypeSelected() Then Exit Sub

            HyDrawSymbolEditor.PalleteHide()
            'Create the solenoid text DBText data here because at this stage textboxes are disbled and 
            'UpdateDBTextXDataForSolenoid will erase the text as textboxes are disbled
            UpdateDBTextXDataForSolenoid(EditingDocument, True)
            ChangeInsertionPointInEditSymbol(EditingDocument, False)

            ' SaveAsNew closes the editor and queues BuildSymbolPart, which inserts the new block.
            SaveAsNew()
        Else
            EditingDocument.Editor.WriteMessage("Command not allowed unless open in Edit" & vbCr)
        End If
        VESTCommands.UpdateButtonState()

    End Sub

    ''' <summary>
    ''' Sets the type controls from the component and application type of the symbol whose ObjectId
    ''' is stored in the document's user data. A null id leaves the controls untouched.
    ''' </summary>
    Private Sub SetParentApplicationAndComponentType(ByVal doc As Document, ByVal oLibType As String)
        Dim oSymbolProp As New ObvaRia.SymbolProperty(doc)

        Dim EditedSymbolID As ObjectId = GetUserDataFromDoc(doc, "EditedSymbolObjectID")
        If Not EditedSymbolID.IsNull Then
            Dim strCompType As String = oSymbolProp.GetComponentType(EditedSymbolID)
            Dim strAppType As String = oSymbolProp.GetApplicationType(doc, EditedSymbolID)

            SetApplicationAndComponentTypeForEditInDrawing(oLibType, strCompType, strAppType, resManager)

        End If


    End Sub

    ''' <summary>
    ''' Falls back to the given path when the block name lookup throws an AutoCAD exception. Other
    ''' exception types propagate.
    ''' </summary>
    Private Function GetBlockName(ByVal dwgFilePath As String) As String
        Dim blockName As String = dwgFilePath
        Try
            blockName = Autodesk.AutoCAD.Internal.AcAeUtilities.GetBlockName()
        Catch ex As Autodesk.AutoCAD.Runtime.Exception

        End Try

        Return blockName
    End Function

#End Region

    '-------------------------------
    ' SAVE AS NEW
    '-------------------------------
    <Autodesk.AutoCAD.Runtime.CommandMethod("SaveAsNew", Autodesk.AutoCAD.Runtime.CommandFlags.Session)>
    Sub CommandSaveAsNew()

        Dim EditingDocument As Autodesk.AutoCAD.ApplicationServices.Document
        EditingDocument = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim isOpenInEditMode As PublicModule.EditMode
        Dim MasterSymbolDBID As String = String.Empty
        Dim dwgFilePath As String = ""
        Dim strLibType As String = ""
        Dim discard As String = ""
        Dim oPntOrigin As Double = 0
        Dim stroPntOrigin As String = ""
        Dim oEditorType As PublicModule.EditorType = 0

        GetEditXData(isOpenInEditMode, MasterSymbolDBID, dwgFilePath, strLibType, discard, oPntOrigin, stroPntOrigin, oEditorType)

        ' Saving as new is allowed only for an edited master. The solenoid text XData is written
        ' first, so the library copy carries it.
        If isOpenInEditMode = PublicModule.EditMode.IsEditMaster Then
            HyDrawSymbolEditor.PalleteHide()
            UpdateDBTextXDataForSolenoid(EditingDocument, True)
            AddSymbolObj = New AddSymbol(False)

            AddSymbolObj.AddToLibrary(strLibType)
        Else
            EditingDocument.Editor.WriteMessage("Command only allowed while editing master symbol.")


        End If
        VESTCommands.UpdateButtonState()
    End Sub

#End Region

#Region "subroutines"

    ''' <summary>
    ''' Returns True when the user declines to continue with the None component type, which tells
    ''' the caller to stop. The match is against the localized "None" text, so it depends on the
    ''' resource strings in use.
    ''' </summary>
    Private Function IsNoneCompTypeSelected() As Boolean
        Dim mResManager As New VestLocalization.ResManager
        Dim comptype As String = ""
        Dim appType As String = ""

        GetApplicationAndComponentType(appType, comptype, mResManager)
        ' For example, if the control reads the localized "None", the user sees the warning: Yes
        ' returns False and the build goes on, No returns True and the build stops.
        If comptype.Equals(mResManager.GetString("None")) Then


            Dim _dialogResult As System.Windows.Forms.DialogResult
            _dialogResult = MessageBox.Show(mResManager.GetString("NoneComponentTypeWillBeAssignedToTheSymbol") & vbCrLf & vbCrLf &
                                                        mResManager.GetString("AreYouSureYouWantToContinue"),
                                                       mResManager.GetString("BuildSymbol"),
                                                       MessageBoxButtons.YesNo,
                                                       MessageBoxIcon.Warning)
            If _dialogResult = System.Windows.Forms.DialogResult.Yes Then
                Return False
            Else
                Return True
            End If

        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Counts model space entries and stops at the second. The flag turns True only then, so a
    ''' model space with zero or one entity shows the warning and returns False.
    ''' </summary>
    Private Function EntitesPresentinDrawing() As Boolean
        EditingDocument = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim _isNoEntityPresent As Boolean = False

        'Entity id list
        Dim transaction As Autodesk.AutoCAD.DatabaseServices.Transaction = EditingDocument.Database.TransactionManager.StartTransaction()
        Try
            Dim count As Integer = 0

            Dim list As New Autodesk.AutoCAD.DatabaseServices.ObjectIdCollection
            Dim table As BlockTable = transaction.GetObject(EditingDocument.Database.BlockTableId, OpenMode.ForRead)
            Dim record As BlockTableRecord = transaction.GetObject(table(BlockTableRecord.ModelSpace), OpenMode.ForRead)
            For Each entity_id As ObjectId In record
                count = count + 1
                If count > 1 Then
                    _isNoEntityPresent = True
                    Exit For
                End If

            Next


            If Not _isNoEntityPresent Then
                MsgBox(resManager.GetString("NoEntitiesArePresentInTheDrawing"), MsgBoxStyle.Exclamation, resManager.GetString("BuildSymbol"))
            End If
            transaction.Commit()
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            ' On an AutoCAD exception the flag keeps whatever value it had reached, and the
            ' transaction is aborted.
            transaction.Abort()
        Finally
            transaction.Dispose()
        End Try

        Return _isNoEntityPresent
    End Function

    ''' <summary>
    ''' Collects every model space entry into one block through CreateBlk and keeps its id in
    ''' BuiltSymbolID. It then removes the extension data, closes the editor with discard, and
    ''' queues the insert command.
    ''' </summary>
    Private Sub SaveAsNew()

        EditingDocument = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument

        Dim transaction As Autodesk.AutoCAD.DatabaseServices.Transaction = EditingDocument.Database.TransactionManager.StartTransaction()
        Try
            Dim list As New Autodesk.AutoCAD.DatabaseServices.ObjectIdCollection
            Dim table As BlockTable = transaction.GetObject(EditingDocument.Database.BlockTableId, OpenMode.ForRead)
            Dim record As BlockTableRecord = transaction.GetObject(table(BlockTableRecord.ModelSpace), OpenMode.ForRead)
            Dim enumerator As BlockTableRecordEnumerator = record.GetEnumerator
            Do While enumerator.MoveNext
                list.Add(enumerator.Current)
            Loop

            ' A default Point3d is the origin (0,0,0), which serves as the new block's base point.
            BuiltSymbolID = CreateBlk(list, EditingDocument, New Autodesk.AutoCAD.Geometry.Point3d(), True, BlockName)


            transaction.Commit()
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            transaction.Abort()
            EditingDocument.Editor.WriteMessage(ex.Message & vbCr)
            Exit Sub
        Finally
            transaction.Dispose()
        End Try


        'Delete Extension dictionary
        DeleteExtensionData(EditingDocument)

        'close editor
        PublicModule.SendCommand("(command ""_.bclose"" ""_discard"")(princ)", False)


        ' The trailing space acts as Enter. SendStringToExecute runs the string only after the
        ' current command ends, so insertion happens after the editor has closed.
        EditingDocument.SendStringToExecute("BuildSymbolPart ", True, False, False)


    End Sub

    ''' <summary>
    ''' Reads the block table through the EditingDocument field, which SaveAsNew set to the active
    ''' document before queuing this command.
    ''' </summary>
    <Autodesk.AutoCAD.Runtime.CommandMethod("BuildSymbolPart", Autodesk.AutoCAD.Runtime.CommandFlags.Transparent)>
    Public Sub InsertBuiltSymbol()
        Dim newdoc As Autodesk.AutoCAD.ApplicationServices.Document
        newdoc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument

        Dim transaction As Autodesk.AutoCAD.DatabaseServices.Transaction = newdoc.Database.TransactionManager.StartTransaction()
        Try
            Dim table As BlockTable = transaction.GetObject(EditingDocument.Database.BlockTableId, OpenMode.ForRead)
            Dim record As BlockTableRecord = transaction.GetObject(table(BlockTableRecord.ModelSpace), OpenMode.ForRead)

            Dim tempblockID As ObjectId
            ' If BlockName is not in the block table, tempblockID stays a null ObjectId and is
            ' still passed to InsertSymbol.
            If (CType(table, Autodesk.AutoCAD.DatabaseServices.SymbolTable)).Has(BlockName) Then
                tempblockID = CType(table, Autodesk.AutoCAD.DatabaseServices.SymbolTable)(BlockName)
            End If

            Dim _InsertObj As New ObvaRia.CInsertSymbol

            Dim comptype As String = ""
            Dim appType As String = ""
            PublicModule.GetApplicationAndComponentType(appType, comptype, resManager)

            'To display the solenoid textbox and allow building function components
            _InsertObj.SymbolType = appType
            _InsertObj.ComponentType = comptype

            _InsertObj.AskInsertionPoint = True
            _InsertObj.IsInsertAfterBuildSymbol = True
            ' The drawing name is the block name plus an extension, for example "VALVE1" gives
            ' "VALVE1.dwg". An empty DataLibrary goes with the block id passed below.
            _InsertObj.DrawingName = BlockName & ".dwg"
            _InsertObj.DataLibrary = String.Empty
            Dim InsertedSymbolid As New ObjectId
            ' On success the new symbol is selected so its properties show. On failure an empty
            ' message box appears.
            If Not _InsertObj.InsertSymbol(InsertedSymbolid, "", tempblockID) Then
                MsgBox("")
            Else
                SelectSymbol(InsertedSymbolid)
            End If


            transaction.Commit()
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            transaction.Abort()
        Finally
            transaction.Dispose()
        End Try


    End Sub
    ''' <summary>
    ''' A null id does nothing. Otherwise the symbol becomes the implied selection, the screen is
    ''' refreshed, the active system is updated and the property palette shows the symbol.
    ''' </summary>
    Private Sub SelectSymbol(ByVal SymbolID As ObjectId)

        If SymbolID.IsNull = False Then
            Dim _Entity(0) As ObjectId
            _Entity(0) = SymbolID
            EditingDocument.Editor.SetImpliedSelection(_Entity)
            EditingDocument.Editor.UpdateScreen()

            '''''Added after doclock is changed
            HyDrawObjectsManager.UpdateActiveHyDrawSystem(SymbolID, Nothing, Nothing)

            HyDrawPropertyManager.ShowSymbolProperty(SymbolID)

        End If

    End Sub
    ''' <summary>
    ''' Callers pass the master symbol database id as dwgFilepath and the discard flag as
    ''' IsSearchedSymbol. Both go unchanged to SaveChangesInLibrary.
    ''' </summary>
    Private Sub SaveChanges(ByVal dwgFilepath As String, ByVal LibraryTpe As String, ByVal IsSearchedSymbol As Boolean)

        EditingDocument = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument


        If Not EditingDocument Is Nothing Then
            ' The library save runs only when SAVECHANGES itself is the active command. Otherwise
            ' any running command is cancelled and the drawing is closed without SaveAfterEdit.
            If EditingDocument.CommandInProgress.ToUpperInvariant() = "SAVECHANGES" Then
                If LibraryTpe.ToUpperInvariant().Equals("SUBSYSTEM") Then
                    ' A True result means the user cancelled at the solenoid warning, so the
                    ' drawing is closed and nothing is written to the library.
                    If IsSolenoidDBTextExists() Then
                        ' Each ChrW(3) is Ctrl+C, AutoCAD's cancel; two are sent so a nested
                        ' prompt is also cleared before _CLOSE.
                        EditingDocument.SendStringToExecute(ChrW(3) & ChrW(3), True, False, False)
                        EditingDocument.SendStringToExecute("_CLOSE ", True, False, False)
                        Return
                    End If

                End If

                Dim _savechages As New SaveChangesInLibrary(dwgFilepath, LibraryTpe, IsSearchedSymbol)
                _savechages.SaveAfterEdit()
            Else
                EditingDocument.SendStringToExecute(ChrW(3) & ChrW(3), True, False, False)
                EditingDocument.SendStringToExecute("_CLOSE ", True, False, False)
            End If
        Else
            'The document is being closed, therefore just return
        End If
    End Sub

    ''' <summary>
    ''' Checks the drawing for solenoid or function texts, which a subsystem cannot hold, and erases them if the user agrees.
    ''' </summary>
    ''' <returns>True if the user cancelled the command.</returns>
    Private Function IsSolenoidDBTextExists() As Boolean
        Dim ed As Autodesk.AutoCAD.EditorInput.Editor = EditingDocument.Editor
        Dim selResult As Autodesk.AutoCAD.EditorInput.PromptSelectionResult = ed.SelectAll()
        Dim _Ents As ObjectId()
        ' When SelectAll returns no selection, for example in an empty drawing, there is nothing
        ' to check and no cancel is reported.
        If selResult.Status <> Autodesk.AutoCAD.EditorInput.PromptStatus.OK Then
            Return False
        Else
            'Returns selectionset given an extent
            Dim countSet As Autodesk.AutoCAD.EditorInput.SelectionSet = selResult.Value
            _Ents = selResult.Value.GetObjectIds()

        End If
        Dim transaction As Autodesk.AutoCAD.DatabaseServices.Transaction = EditingDocument.Database.TransactionManager.StartTransaction()
        Dim doclock As Autodesk.AutoCAD.ApplicationServices.DocumentLock
        ' A write lock is taken because matching texts may be erased. The lock and the transaction
        ' are both released in Finally.
        doclock = EditingDocument.LockDocument(Autodesk.AutoCAD.ApplicationServices.DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
        Dim _Validate As Boolean = False
        Dim Counter As Integer = 0
        Dim _isAllReadySolenoid As Boolean = False
        Try
            For Each EntID As ObjectId In _Ents

                Dim gotEnt As Autodesk.AutoCAD.DatabaseServices.Entity
                gotEnt = transaction.GetObject(EntID, OpenMode.ForRead)
                If TypeOf gotEnt Is DBText Then
                    Dim _DBText As DBText = CType(gotEnt, DBText)
                    Dim dbasbuilt As ResultBuffer = _DBText.XData
                    If dbasbuilt IsNot Nothing Then
                        For Each rb As TypedValue In dbasbuilt

                            ' Any XData value whose text contains SOLENOID or FUNCTION, in any
                            ' letter case, marks the DBText.
                            If ((rb.Value.ToString().ToUpperInvariant().Contains("SOLENOID")) Or (rb.Value.ToString().ToUpperInvariant().Contains("FUNCTION"))) Then
                                'The message is shown only the first time a solenoid is found, so a counter is used.
                                Dim count As Integer

                                If Counter = 0 Then

                                    ' Only the first match asks. The DialogResult is cast to an
                                    ' Integer, where OK is 1 and Cancel is 2. The local count
                                    ' keeps its value across loop passes because it has no
                                    ' initializer, so the first answer applies to every later
                                    ' match.
                                    count = CInt(MessageBox.Show(resManager.GetString("SolenoidCanOnlyBeAddedToAComponent") & vbCrLf & resManager.GetString("ClickOKToContinueTheCommandSolenoidIDWillNotBeAdded") & vbCrLf & resManager.GetString("ClickCancelToCancelTheCommand"), resManager.GetString("ManageSubsystems"), MessageBoxButtons.OKCancel, MessageBoxIcon.Warning))

                                    Counter = 1
                                End If
                                ' After OK, every matching text is erased, later ones through
                                ' _isAllReadySolenoid. After Cancel, nothing is erased and the
                                ' result becomes True.
                                If (count = 1 Or _isAllReadySolenoid) Then

                                    _isAllReadySolenoid = True
                                    _DBText.UpgradeOpen()
                                    _DBText.Erase()

                                Else
                                    _Validate = True
                                End If

                                ' Stops at the first matching XData value, so each text is handled
                                ' once.
                                Exit For
                            End If
                        Next

                    End If

                End If


            Next
            ' The commit keeps any erasures. After Cancel there are none, so the commit changes
            ' nothing.
            transaction.Commit()


        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            transaction.Abort()
        Finally
            transaction.Dispose()
            doclock.Dispose()
        End Try
        Return _Validate
    End Function

#End Region

End Class

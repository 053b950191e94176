Imports Autodesk.AutoCAD.ApplicationServices.Core.Application
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Runtime
Imports VestLocalization

Public Class BuildSymbol
    ''' <summary>
    ''' Read by BuildSymbolFromBlockEditor and passed to the block editor and the extension data.
    ''' The command sets it to COMPONENT, while BuildSymbolInNewDoc uses whatever value is held here
    ''' when it is called.
    ''' </summary>
    Public LibraryType As String = ""
    Dim oResManager As New ResManager

    ''' <summary>
    ''' Registers this method as the BuildSymbol command, so typing BuildSymbol at the AutoCAD
    ''' prompt runs it.
    ''' </summary>
    <CommandMethod("BuildSymbol")>
    Sub CustomCommand6()
        If CheckAlreadyOpenInBE(False) Then Exit Sub
        Dim oDoc As Document = DocumentManager.MdiActiveDocument
        ' The palette's visibility is stored in the document's user data before the block editor
        ' opens. When the palette set has never been created, it is recorded as hidden.
        If HyDrawCAD_PropertyManager.HyDrawPropertyManager.PropManagerPaletteSet IsNot Nothing Then
            AddUserDataInDoc(oDoc, "PropManagerVisible", HyDrawCAD_PropertyManager.HyDrawPropertyManager.PropManagerPaletteSet.Visible)
        Else
            AddUserDataInDoc(oDoc, "PropManagerVisible", False)
        End If
        ' Clears any pickfirst selection before the empty block is created.
        oDoc.Editor.SetImpliedSelection(CType(Nothing, ObjectId()))
        LibraryType = "COMPONENT"
        BuildSymbolFromBlockEditor(EditMode.IsBuildSymbol, oDoc)
        ' The default application and component type are set only after the block editor has been
        ' opened.
        SetDefaultApplicationAndComponentType("COMPONENT", oResManager)
    End Sub

    Sub BuildSymbolInNewDoc()
        Try
            Dim oDrawingStatus As Boolean = False
            Dim oDocCollection As DocumentCollection = DocumentManager
            ' The PrevDoc key is added only when it is absent, because Add on the user-data table
            ' throws for a key that already exists.
            If oDocCollection.CurrentDocument.UserData.ContainsKey("PrevDoc") = False Then
                oDocCollection.CurrentDocument.UserData.Add("PrevDoc", True)
            End If

            If HyDrawCAD_PropertyManager.HyDrawPropertyManager.PropManagerPaletteSet IsNot Nothing Then
                AddUserDataInDoc(oDocCollection.CurrentDocument, "PropManagerVisible", HyDrawCAD_PropertyManager.HyDrawPropertyManager.PropManagerPaletteSet.Visible)
            Else
                AddUserDataInDoc(oDocCollection.CurrentDocument, "PropManagerVisible", False)
            End If
            ' Settings are read from the current document before the new document is added, then
            ' saved into the new one, so the new drawing carries them over.
            Dim oSettings As HyDrawCAD2024_Utility.Settings = HyDrawCAD2024_Utility.CUtility.ReadData(oDocCollection.CurrentDocument)

            Dim oDoc As Document = oDocCollection.Add("HyDraw Metric.dwt")
            HyDrawCAD2024_Utility.CUtility.SaveData(oSettings, oDoc)
            ' The new document records the folder and library IDs held by LibraryExplorer.
            AddUserDataInDoc(oDoc, "FolderID", LibraryExplorer.mvrComponentFolderID)
            AddUserDataInDoc(oDoc, "LibraryID", LibraryExplorer.oLibraryID)
            BuildSymbolFromBlockEditor(EditMode.IsAddMaster, oDoc)
            SetDefaultApplicationAndComponentType(LibraryType, oResManager)
        Catch ex As Exception
            ShowAlertDialog(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Works on the active document. It creates a block from an empty id collection at the origin,
    ''' then opens that block in the block editor under a protected auto-write lock.
    ''' </summary>
    Private Sub BuildSymbolFromBlockEditor(ByVal oEditMode As EditMode, ByVal oDoc As Document)
        Try
            oDoc = DocumentManager.MdiActiveDocument
            DocumentManager.CurrentDocument = oDoc
            Dim bgIds As ObjectIdCollection = New ObjectIdCollection()
            Dim blkId As ObjectId = CreateBlk(bgIds, oDoc, New Autodesk.AutoCAD.Geometry.Point3d(), False, "")
            Using docLcok As DocumentLock = oDoc.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
                OpenSymbolInBlockEditor(oDoc, oEditMode, LibraryType, blkId, Nothing)
            End Using
        Catch ex As Exception
            ShowAlertDialog(ex.Message)
            Exit Sub
        End Try
        ' Sits outside the Try, and is reached only when creating and opening the block
        ' succeed.
        AddExtensionData(oDoc, "", oEditMode, LibraryType, False)
    End Sub

    ''' <summary>
    ''' First takes the pickfirst set and clears it. Only when there is none does it focus the
    ''' window and prompt. It returns Nothing when the user presses Enter or cancels.
    ''' </summary>
    Private Function SelectEntities(ByVal oDocs As Document) As ObjectId()
        Dim oSelectedIds As ObjectId()
        Dim oSelectionPrompt As PromptSelectionResult = oDocs.Editor.SelectImplied()
        If oSelectionPrompt.Status = PromptStatus.OK Then
            oSelectedIds = oSelectionPrompt.Value.GetObjectIds
            oDocs.Editor.SetImpliedSelection(CType(Nothing, ObjectId()))
        End If
        If oSelectedIds Is Nothing Then
            oDocs.Window.Focus()
            Dim oSelectionOptions As New PromptSelectionOptions()
            oSelectionOptions.MessageForAdding = "Select symbol to add or press enter to go to Symbol Editor"
            Dim oResult As PromptSelectionResult =
                     oDocs.Editor.GetSelection(oSelectionOptions)

            If oResult.Status = PromptStatus.OK Then

                Dim oSelectionSet As SelectionSet = oResult.Value

                oSelectedIds = oSelectionSet.GetObjectIds
            End If
        End If
        Return oSelectedIds
    End Function
End Class

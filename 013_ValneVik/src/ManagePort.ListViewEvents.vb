Imports System.Collections.Generic
Imports System.IO
Imports System.Text
Imports System.Windows.Forms
Imports System.Resources


Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.Windows

Imports VestLocalization
Imports HyDrawCAD2024_Utility
Imports System.ComponentModel
Imports System.Drawing.SystemIcons

Partial Public Class ManagePort
    Inherits System.Windows.Forms.UserControl

#Region "Explorer Variables"

#End Region

#Region "Explorer Events"

    Private Function GetSymbolPath(ByVal SymbolPathInfo As String) As String

        Dim strArr() As String
        strArr = SymbolPathInfo.Split("@")
        Dim strImagePath As String
        Dim strSymbolPath As String
        Dim strTopLibraryPath As String = TopLevelLibraryPath + strArr(2)
        If strArr(0).Trim <> String.Empty Then
            strSymbolPath = strTopLibraryPath + "\" + strArr(0) + "\" + strArr(0) + "dwg\" + strArr(1) + ".dwg"
            strImagePath = strTopLibraryPath + "\" + strArr(0) + "\" + strArr(0) + "gif\" + strArr(1)
        Else
            strSymbolPath = strTopLibraryPath + "\dwg\" + strArr(1) + ".dwg"
            strImagePath = strTopLibraryPath + "\gif\" + strArr(1)
        End If

        Return strSymbolPath
    End Function


    ''' <summary>
    ''' Works out whether any selected item is a built-in shape port. For a right click it also sets
    ''' the context menu items, then passes the selection count and that result on so the toolbar
    ''' buttons follow the same rules.
    ''' </summary>
    Private Sub ListViewExplorer_Mouseup(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ListViewPort.MouseUp
        Dim Count As Integer = 0
        Dim IsDefaultPort As Boolean = False
        Count = ListViewPort.SelectedItems.Count

        ' With several items selected, one built-in port is enough to mark the whole selection as
        ' default, and the loop stops there.
        If ListViewPort.SelectedItems.Count > 1 Then

            For i = 0 To ListViewPort.SelectedItems.Count - 1
                If ListViewPort.SelectedItems(i).Tag Is Nothing = False Then
                    If IsHyDrawPort(ListViewPort.SelectedItems(i).Tag.ToString) Then
                        IsDefaultPort = True
                        Exit For

                    End If
                End If

            Next

        Else
            If ListViewPort.SelectedItems.Count = 1 Then
                If ListViewPort.SelectedItems(0).Tag Is Nothing = False Then
                    IsDefaultPort = IsHyDrawPort(ListViewPort.SelectedItems(0).Tag.ToString)

                End If
            End If
        End If

        If e.Button = Windows.Forms.MouseButtons.Right Then
            ListViewPort.ContextMenuStrip = ContextMenuLibrary

            If ListViewPort.SelectedItems.Count = 0 Then

                EditSymbolToolStripMenuItem.Enabled = False

                DeleteSymbolToolStripMenuItem.Enabled = False

            ElseIf ListViewPort.SelectedItems.Count > 1 Then

                If IsDefaultPort Then

                    EditSymbolToolStripMenuItem.Enabled = False

                    DeleteSymbolToolStripMenuItem.Enabled = False

                Else

                    EditSymbolToolStripMenuItem.Enabled = False

                    DeleteSymbolToolStripMenuItem.Enabled = True

                End If

            Else

                If IsDefaultPort Then


                    DeleteSymbolToolStripMenuItem.Enabled = False

                    EditSymbolToolStripMenuItem.Enabled = False

                Else

                    DeleteSymbolToolStripMenuItem.Enabled = True

                    If ListViewPort.SelectedItems(0).Tag Is Nothing = False Then
                        ' Edit is offered only when CheckFortheAutocadImage returns True for the
                        ' single selected tag.
                        If CheckFortheAutocadImage(ListViewPort.SelectedItems(0).Tag) Then
                            EditSymbolToolStripMenuItem.Enabled = True
                        Else
                            EditSymbolToolStripMenuItem.Enabled = False
                        End If
                    Else
                        EditSymbolToolStripMenuItem.Enabled = False
                    End If

                End If

            End If

        End If
        RaiseEventListViewExplorer_Click(Count, IsDefaultPort)

    End Sub
    ''' <summary>
    ''' Returns False only when the gif exists, the drawing is missing, and the library's symbol
    ''' data has a row for that drawing name; every other case returns True. Only AutoCAD runtime
    ''' exceptions are caught here and turned into False, so any other exception reaches the caller.
    ''' </summary>
    Private Function CheckFortheAutocadImage(ByVal SymbolPathInfo As String) As Boolean
        Try
            Dim strArr() As String
            strArr = SymbolPathInfo.Split("@")
            Dim strImagePath As String
            Dim strSymbolPath As String
            Dim strTopLibraryPath As String = TopLevelLibraryPath + strArr(2)
            If strArr(0).Trim <> String.Empty Then
                strSymbolPath = strTopLibraryPath + "\" + strArr(0) + "\" + strArr(0) + "dwg\" + strArr(1) + ".dwg"
                strImagePath = strTopLibraryPath + "\" + strArr(0) + "\" + strArr(0) + "gif\" + strArr(1) + ".gif"
            Else
                strSymbolPath = strTopLibraryPath + "\dwg\" + strArr(1) + ".dwg"
                strImagePath = strTopLibraryPath + "\gif\" + strArr(1) + ".gif"
            End If
            If File.Exists(strImagePath) = True Then
                If File.Exists(strSymbolPath) = False Then
                    Dim oGenData As New TalvaBex.HyDrawGenData
                    Dim objLibDetails As System.Data.DataTable = oGenData.GetLibraryDetail(LibraryID)
                    If (Not oGenData Is Nothing) Then
                        oGenData.Dispose()
                        oGenData = Nothing
                    End If
                    ' The menu data folder sits beside the symbols folder: "\Symbols" in the path
                    ' becomes "\MenuData", then the third column of the first library detail row
                    ' is appended, so the lookup expects at least one row for LibraryID.
                    Dim LibPath As String = strTopLibraryPath.Replace("\Symbols", "\MenuData")
                    LibPath = LibPath & "\" & objLibDetails.Rows(0)(2)
                    Dim oSymLibrary As New TalvaBex.SymbolLibraryData(LibPath)
                    Dim oDataTable As System.Data.DataTable = oSymLibrary.GetSymbolDetailsByDrawingName(strArr(1))
                    If (Not oSymLibrary Is Nothing) Then
                        oSymLibrary.Dispose()
                        oSymLibrary = Nothing
                    End If

                    If oDataTable.Rows.Count > 0 Then
                        Return False
                    End If

                End If
            End If
            Return True
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Sets the toolbar buttons for the current selection count. A multi-selection is handled here
    ''' directly; zero or one item goes to ControlListViewClick, and a single item without a Tag
    ''' changes nothing.
    ''' </summary>
    Private Sub RaiseEventListViewExplorer_Click(ByVal Count As Integer, ByVal IsDefaultPort As Boolean)
        If Count = 0 Then
            ControlListViewClick(False, False, IsDefaultPort)
        ElseIf Count > 1 Then
            If IsDefaultPort Then
                Me.Btn_EditPort.Visible = False
                Me.Btn_DeletePort.Visible = False
            Else
                Me.Btn_EditPort.Visible = False
                Me.Btn_DeletePort.Visible = True
            End If
        Else
            If ListViewPort.SelectedItems(0).Tag Is Nothing = False Then
                If CheckFortheAutocadImage(ListViewPort.SelectedItems(0).Tag) Then
                    ControlListViewClick(True, True, IsDefaultPort)
                Else
                    ControlListViewClick(True, False, IsDefaultPort)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Treats a symbol as a built-in port when its drawing name, in upper case, contains any of the
    ''' listed shape words; "PipeLine" matches because of "LINE". An empty tag, or no match, falls
    ''' through to VB's default return value of False.
    ''' </summary>
    Private Function IsHyDrawPort(ByVal SelectedListItem As String) As Boolean

        If ListViewPort.SelectedItems Is Nothing = False Then
            If SelectedListItem <> "" Then
                Dim strArr() As String
                strArr = SelectedListItem.Split("@")


                If strArr(1).ToUpper().Contains("CIRCLE") Or strArr(1).ToUpper().Contains("LINE") Or strArr(1).ToUpper().Contains("RECTANGLE") Or strArr(1).ToUpper().Contains("SQUARE") Or strArr(1).ToUpper().Contains("ELIPSE") Then

                    Return True
                Else

                End If
            End If
        End If
    End Function
    ''' <summary>
    ''' SymbolSelected is whether one item is selected, DWGSymbolExist is the
    ''' CheckFortheAutocadImage result, and IsHyPort marks a built-in port. While IsOpenForEdit is
    ''' set, add, edit and delete are all hidden, whatever the selection.
    ''' </summary>
    Private Sub ControlListViewClick(ByVal SymbolSelected As Boolean, ByVal DWGSymbolExist As Boolean, ByVal IsHyPort As Boolean)
        If SymbolSelected = True Then

            Me.tsbDeleteSymbol.Enabled = True

            Me.Btn_AddPort.Visible = True
            Me.AddToolStripMenuItem.Enabled = True
            If IsOpenForEdit = True Then

                Me.Btn_DeletePort.Visible = False
                Me.Btn_EditPort.Visible = False
                Me.DeleteSymbolToolStripMenuItem.Enabled = False
                Me.EditSymbolToolStripMenuItem.Enabled = False

                Me.Btn_AddPort.Visible = False
                Me.AddToolStripMenuItem.Enabled = False
            Else

                If IsHyPort = True Then
                    Me.Btn_DeletePort.Visible = False
                    Me.Btn_EditPort.Visible = False
                Else

                    Me.Btn_EditPort.Visible = True
                    Me.Btn_DeletePort.Visible = True
                End If

                ' When the drawing exists, editing depends only on whether the port is built in,
                ' and adding a drawing is disabled; when it doesn't, only adding a drawing is
                ' enabled.
                If DWGSymbolExist = True Then
                    If IsHyPort = True Then
                        Me.tsbEditSymbol.Enabled = False
                    Else

                        Me.tsbEditSymbol.Enabled = True
                    End If

                    Me.tsbAddDWGSymbol.Enabled = False
                Else
                    Dim EditEnable As Boolean = True

                    Me.tsbAddDWGSymbol.Enabled = True
                    Me.tsbEditSymbol.Enabled = False

                End If
            End If
        Else

            If IsOpenForEdit = True Then
                Me.Btn_AddPort.Visible = False
                Me.AddToolStripMenuItem.Enabled = False
            Else
                Me.Btn_AddPort.Visible = True
                Me.AddToolStripMenuItem.Enabled = True
            End If


            Me.tsbDeleteSymbol.Enabled = False
            Me.tsbEditSymbol.Enabled = False
            Me.tsbAddDWGSymbol.Enabled = False
            Me.Btn_DeletePort.Visible = False
            Me.Btn_EditPort.Visible = False
        End If
    End Sub


    ''' <summary>
    ''' Hides add, edit and delete before calling EditPort, so nothing else can be started from this
    ''' panel while the edit runs.
    ''' </summary>
    Private Sub EditToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles EditSymbolToolStripMenuItem.Click
        Try
            oUtility = New CUtility
            If oUtility.CheckDataWritePermission(False) = True Then
                Me.Btn_AddPort.Visible = False
                Me.Btn_DeletePort.Visible = False
                Me.Btn_EditPort.Visible = False
                Me.AddToolStripMenuItem.Enabled = False
                Me.DeleteSymbolToolStripMenuItem.Enabled = False
                Me.EditSymbolToolStripMenuItem.Enabled = False

                EditPort()

            End If


        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            IsOpenForEdit = False
        End Try
    End Sub
    ''' <summary>
    ''' Deletes every selected symbol's drawing and gif after one confirmation. The loop always
    ''' reads SelectedItems(0) because removing an item from Items also drops it from the selection,
    ''' which moves the next selected item to index 0.
    ''' </summary>
    Private Sub DeleteSymbolToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles DeleteSymbolToolStripMenuItem.Click
        Dim oListviewtem As ListViewItem = Nothing
        oUtility = New CUtility
        If oUtility.CheckDataWritePermission(False) = True Then


            If ListViewPort.SelectedItems.Count > 0 Then
                If MsgBox(resManager.GetString("AreYouSureYouWantToDeleteTheSelectedSymbol"), MsgBoxStyle.YesNo, resManager.GetString("DeleteSymbol")) = MsgBoxResult.Yes Then
                    Dim intSelectedItemCount As Integer = ListViewPort.SelectedItems.Count
                    For i As Integer = 0 To intSelectedItemCount - 1
                        If ListViewPort.SelectedItems(0).Tag Is Nothing = False Then
                            oListviewtem = ListViewPort.SelectedItems(0)

                            Dim strArr() As String
                            strArr = ListViewPort.SelectedItems(0).Tag.ToString.Split("@")
                            Dim strImagePath As String
                            Dim strSymbolPath As String
                            Dim strTopLibraryPath As String = TopLevelLibraryPath + strArr(2)
                            ' This path is always built in the folder form, whether or not the
                            ' Tag's first part is empty.
                            strSymbolPath = strTopLibraryPath + "\" + strArr(0) + "\" + strArr(0) + "dwg\" + strArr(1) + ".dwg"
                            ' The preview has the same layout, so
                            ' "...\Valves\Valvesdwg\Gate.dwg" pairs with
                            ' "...\Valves\Valvesgif\Gate.gif".
                            strImagePath = strTopLibraryPath + "\" + strArr(0) + "\" + strArr(0) + "gif\" + strArr(1) + ".gif"
                            Dim Name As String = strArr(1)
                            Try
                                'Delete symbol file and image file
                                If File.Exists(strSymbolPath) = True Then
                                    File.Delete(strSymbolPath)
                                End If
                                If File.Exists(strImagePath) = True Then
                                    File.Delete(strImagePath)
                                End If
                            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                            Catch ex As IOException
                            Catch ex As UnauthorizedAccessException
                            End Try
                            ' Runs after the file delete attempt; AutoCAD runtime, I/O and access
                            ' exceptions from that attempt are swallowed, so the item is removed
                            ' from the list in those cases too.
                            ListViewPort.Items.Remove(oListviewtem)
                        Else
                            ListViewPort.SelectedItems(0).Selected = False
                        End If
                    Next
                End If

            End If

        End If
        ' The selection has changed or is gone, so the context menu items are disabled until the
        ' next mouse-up sets them again.
        EditSymbolToolStripMenuItem.Enabled = False
        DeleteSymbolToolStripMenuItem.Enabled = False
    End Sub

    ''' <summary>
    ''' Inserts the first selected symbol through SymbolDoubleClick when its drawing file exists;
    ''' otherwise it shows the localized missing-file message under MsgCaption.
    ''' </summary>
    Private Sub ListViewExplorer_MouseDoubleClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ListViewPort.MouseDoubleClick
        If ListViewPort.SelectedItems.Count > 0 Then
            If ListViewPort.SelectedItems(0).Tag Is Nothing = False Then
                Dim SymbolPath As String = GetSymbolPath(ListViewPort.SelectedItems(0).Tag.ToString())
                If File.Exists(SymbolPath) = True Then
                    SymbolDoubleClick(SymbolPath)
                Else

                    MsgBox(resManager.GetString("DrawingFileNotExistOrUsingEvalVersion"), MsgBoxStyle.OkOnly, MsgCaption)
                End If

            End If

        End If

    End Sub


    ''' <summary>
    ''' Uses the drawing's current implied selection when there is one; only when that gives nothing
    ''' does it prompt the user to select symbols and connections.
    ''' </summary>
    Private Sub LblDropSymbol_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LblDropSymbol.LinkClicked
        LblHelpManage.Text = "Select the Port to add it to the Library"

        SelectedEntities = Nothing

        Dim oSelectionSetResult As PromptSelectionResult = oActiveDocument.Editor.SelectImplied
        Dim ImpliedEntities() As Autodesk.AutoCAD.DatabaseServices.ObjectId
        If oSelectionSetResult.Status = PromptStatus.OK Then
            SelectedEntities = oSelectionSetResult.Value.GetObjectIds()
            ' ImpliedEntities is never assigned, so this call receives Nothing once the implied
            ' selection has been read.
            oActiveDocument.Editor.SetImpliedSelection(ImpliedEntities)
        End If
        If SelectedEntities Is Nothing Then
            Dim opso As New PromptSelectionOptions()
            opso.MessageForAdding = resManager.GetString("SelectSymbolsAndConnections")
            Dim oSelectionSetResultopt As PromptSelectionResult = oActiveDocument.Editor.GetSelection(opso)
            If oSelectionSetResultopt.Status = PromptStatus.OK Then

                Dim oSelSet As SelectionSet = oSelectionSetResultopt.Value
                SelectedEntities = oSelSet.GetObjectIds
            End If

        End If
        If SelectedEntities Is Nothing = False Then
            AddSymbolDragDrop()
        End If
        LblHelpManage.Text = InsertStatusMsg


    End Sub
    ''' <summary>
    ''' Reloads the port images for StrSymbolName, then raises the shared event so other listeners
    ''' refresh too.
    ''' </summary>
    Private Sub EditFormObj_EditFormClosed() Handles EditFormObj.EditFormClosed
        PopulatePortImages(True, StrSymbolName)
        RaiseEvent LibraryChangedEvent()


    End Sub

    Private Sub ToolStrip1_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Sends keyboard focus back to the drawing view.
        Autodesk.AutoCAD.Internal.Utils.SetFocusToDwgView()

    End Sub
    ''' <summary>
    ''' Disables every add control for the duration of AddSymbolDragDrop, which stops a second add
    ''' from starting, then enables them again. The change event is raised whether or not anything
    ''' was added.
    ''' </summary>
    Public Sub AddPort()
        Me.Btn_AddPort.Enabled = False
        Me.AddToolStripMenuItem.Enabled = False
        Autodesk.AutoCAD.Internal.Utils.SetFocusToDwgView()
        Me.Btn_AddNewPort.Enabled = False
        LblHelpManage.Text = "Select the symbol to add it to the Library"
        AddSymbolDragDrop()
        LblHelpManage.Text = InsertStatusMsg

        Me.Btn_AddNewPort.Enabled = True
        Me.Btn_AddPort.Enabled = True
        Me.AddToolStripMenuItem.Enabled = True
        RaiseEvent LibraryChangedEvent()

    End Sub
    ''' <summary>
    ''' Runs on mouse down of any button rather than on click, and only with write permission.
    ''' </summary>
    Private Sub Btn_AddPort_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Btn_AddPort.MouseDown

        oUtility = New CUtility
        If oUtility.CheckDataWritePermission(False) = True Then
            AddPort()
        End If
    End Sub

    ''' <summary>
    ''' Shared by the button and the context menu Add item, so both go through the same permission
    ''' check.
    ''' </summary>
    Private Sub Btn_AddNewPort_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Btn_AddNewPort.Click, AddToolStripMenuItem.Click
        oUtility = New CUtility
        If oUtility.CheckDataWritePermission(False) = True Then
            AddPort()

        End If

    End Sub

    ''' <summary>
    ''' Storing the form in the WithEvents field links its EditFormClosed to
    ''' EditFormObj_EditFormClosed. Assigning a new form unhooks the previous one, so only the
    ''' latest form's close refreshes the list.
    ''' </summary>
    Public Sub ShowSaveChangesForm(ByVal oDoc As Autodesk.AutoCAD.ApplicationServices.Document, ByVal OpenedForSave As Boolean)
        EditFormObj = New SaveForm(oDoc, OpenedForSave)
        EditFormObj.Show()
    End Sub
#End Region

    ''' <summary>
    ''' Subclasses AxHost only to reach its protected shared GetPictureFromIPictureDisp. AxHost's
    ''' constructor demands a class id string, which is why one is passed.
    ''' </summary>
    Private Class PictureDispConverterToImage
        Inherits System.Windows.Forms.AxHost

        Public Sub New()
            MyBase.New("{63109182-966B-4e3c-A8B2-8BC4A88D221C}")
        End Sub

        Public Function GetImageFromIPictureDisp(ByVal objImage As stdole.IPictureDisp) As System.Drawing.Image
            Return GetPictureFromIPictureDisp(objImage)
        End Function
    End Class

    ''' <summary>
    ''' Refreshes the active editor's screen when something is dropped on the drawing, then hands
    ''' the drag arguments to subscribers through SymbolDropedinTheDrawing.
    ''' </summary>
    Private Class MyDropTarget
        Inherits Autodesk.AutoCAD.Windows.DropTarget

        Public Event SymbolDropedinTheDrawing(ByVal e As System.Windows.Forms.DragEventArgs)

        Public Overrides Sub OnDrop(ByVal e As System.Windows.Forms.DragEventArgs)
            Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor.UpdateScreen()
            RaiseEvent SymbolDropedinTheDrawing(e)
        End Sub
    End Class

    ''' <summary>
    ''' Plain pair of X and Y coordinates stored as Double.
    ''' </summary>
    Public Structure ControlXY
        Public X As Double
        Public Y As Double
    End Structure

    ''' <summary>
    ''' Parameterless signature of LibraryChangedEvent.
    ''' </summary>
    Public Delegate Sub LibraryChangedEventEventHandler()

End Class


''' <summary>
''' Palette set that keeps its display flag as a String; Boolean values assigned to it are turned
''' into "True" or "False".
''' </summary>
Public Class HyDrawPaletteSet
    Inherits PaletteSetWithCloseEvent
    Dim display As String
    Sub New(ByVal CommandName As String, ByVal CommandGuid As Guid)
        MyBase.New(CommandName, CommandGuid)
        ' The Boolean True is stored as the string "True".
        display = True
    End Sub
    Protected Overrides Sub OnPaletteSetClosed()
        ' Runs when the base class reports the set closed; the flag becomes "False".
        Me.DisplayPalette = False
    End Sub
    Public Property DisplayPalette() As String
        Get
            Return display
        End Get
        Set(ByVal value As String)
            display = value
        End Set
    End Property

End Class

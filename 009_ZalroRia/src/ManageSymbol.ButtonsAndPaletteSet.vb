Imports System.Runtime.InteropServices
Imports System.Data.OleDb
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.Runtime
Imports System.Windows.Forms
Imports System.Data
Imports Autodesk.AutoCAD.Windows
Imports HyDrawCAD2024_Utility
Imports HyDraw_System
Imports TalvaBex
Imports ObvaRia
Imports HyDrawCAD_CommonFunction
Imports HyDrawLibraryManager_Utility
Imports VestLocalization

Partial Class ManageSymbol
    Inherits System.Windows.Forms.UserControl

#Region "Declare"


    Public Structure ControlXY
        Public X As Double
        Public Y As Double
    End Structure

    Public Delegate Sub LibraryChangedEventEventHandler()

#End Region

#Region "Tree Move Button Click"
    Private Sub tsmMoveUp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbMoveUp.Click
        If (TreeViewComponent.SelectedNode Is Nothing) Then
            Return
        End If
        Dim dbPath As String = GetDataBasePathByLibraryName(SelectedLibraryName)
        Dim prevSibling As TreeNode = TreeViewComponent.SelectedNode.PrevNode
        If (prevSibling Is Nothing) Then
            Return
        End If
        ' Tree node Tags hold folder IDs as integers, which ChangeNodeOrder swaps in the library
        ' data before the tree is changed.
        Dim folderID1 As Integer = TreeViewComponent.SelectedNode.Tag
        Dim folderID2 As Integer = prevSibling.Tag
        libMenuData = GetMenuData()
        libMenuData.ChangeNodeOrder(folderID1, folderID2)
        Dim oTempNode As TreeNode = TreeViewComponent.SelectedNode
        ' The index is read before removal; since the selected node sits after its previous
        ' sibling, removing it does not shift that index. Example: A at 0, B at 1, B selected: B
        ' is removed, then inserted at 0, giving B, A.
        Dim index As Integer = prevSibling.Index
        TreeViewComponent.SelectedNode.Remove()
        ' Top-level nodes live in the TreeView's own Nodes collection, nested ones in the parent's
        ' collection.
        If (prevSibling.Parent Is Nothing) Then
            TreeViewComponent.Nodes.Insert(index, oTempNode)
        Else
            prevSibling.Parent.Nodes.Insert(index, oTempNode)
        End If
        TreeViewComponent.SelectedNode = oTempNode
    End Sub
#End Region

#Region "Expand"
    Private Sub ExpandToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExpandToolStripMenuItem.Click
        If (TreeViewComponent.SelectedNode Is Nothing) Then
            Return
        End If
        TreeViewComponent.SelectedNode.ExpandAll()
    End Sub
#End Region

#Region "Collapse"
    Private Sub CollapseToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CollapseToolStripMenuItem.Click
        If (TreeViewComponent.SelectedNode Is Nothing) Then
            Return
        End If
        TreeViewComponent.SelectedNode.Collapse()
    End Sub
#End Region

#Region "Btn_Expand Click"
    Private Sub BtnExpand_Click(sender As System.Object, e As System.EventArgs) Handles BtnExpand.Click
        ' Shows both panes again and hides the expand button.
        SplitContainerLibrary.Panel1Collapsed = False
        SplitContainerLibrary.Panel2Collapsed = False
        BtnExpand.Visible = False
    End Sub
#End Region
    Private Sub LblDropSymbol_Click(sender As Object, e As EventArgs)


    End Sub
#Region "Drag and Drop management"

    Private Class PictureDispConverterToImage
        Inherits AxHost

        ''' <summary>
        ''' Constructing the AxHost base gives access to its shared IPictureDisp conversion.
        ''' </summary>
        Public Sub New()
            MyBase.New("{63109182-966B-4e3c-A8B2-8BC4A88D221C}")
        End Sub

        Public Shadows Function GetImageFromIPictureDisp(ByVal objImage As stdole.IPictureDisp) As System.Drawing.Image
            Return AxHost.GetPictureFromIPictureDisp(objImage)
        End Function
    End Class

    Private Class MyDropTarget
        Inherits DropTarget

        Public Event SymbolDropedinTheDrawing(ByVal e As System.Windows.Forms.DragEventArgs)

        Public Overrides Sub OnDrop(ByVal e As System.Windows.Forms.DragEventArgs)
            ' The screen is redrawn before subscribers see the drop.
            Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor.UpdateScreen()
            RaiseEvent SymbolDropedinTheDrawing(e)
        End Sub
    End Class

    Private Sub LblDropSymbol_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles LblDropSymbol.LinkClicked

        LblHelpManage.Text = "Select the symbol to add it to the Library"
        SelectedEntities = Nothing
        ' A pick-first selection made before the click is used directly; otherwise the user is
        ' prompted.
        Dim objlist As PromptSelectionResult = oActiveDocument.Editor.SelectImplied()
        Dim noSelection As ObjectId() = Nothing
        ' If there is a pre-selection
        If (objlist.Status = PromptStatus.OK) Then
            SelectedEntities = objlist.Value.GetObjectIds()

            ' Passing a Nothing array clears the pick-first set so the same objects are not reused
            ' by the next command.
            oActiveDocument.Editor.SetImpliedSelection(noSelection)
        End If
        ' No pre-selection
        If SelectedEntities Is Nothing Then
            Dim pso As New PromptSelectionOptions()

            pso.MessageForAdding = resManager.GetString("SelectSymbolsAndConnections")
            Dim psr As PromptSelectionResult = oActiveDocument.Editor.GetSelection(pso)

            ' If user didn't cancel the selection
            If psr.Status = PromptStatus.OK Then
                Dim ss As SelectionSet = psr.Value
                SelectedEntities = ss.GetObjectIds()
            End If
        End If
        ' A cancelled prompt leaves SelectedEntities Nothing, so nothing is added and only the
        ' status text is updated.
        If (Not (SelectedEntities) Is Nothing) Then
            AddSymbolDragDrop()
        End If
        ' InsertStatusMsg is shown whether or not a symbol was added.
        LblHelpManage.Text = InsertStatusMsg
    End Sub



#End Region

    Public Sub SaveChanges()
        '' Close the current drawing
        If (Not (oActiveDocument Is Nothing)) Then ' Checks document is closed already then same procedure is skipped.
            ' With no command running, the document is saved to mvrDrawingName and closed in one
            ' call; otherwise it is saved there at once and the close is queued as command strings
            ' sent to the command line.
            If oActiveDocument.CommandInProgress = "" Then
                oActiveDocument.CloseAndSave(mvrDrawingName)
            Else
                Using oActiveDocument.LockDocument()
                    oActiveDocument.Database.SaveAs(mvrDrawingName, DwgVersion.Current)
                End Using
                oActiveDocument.SendStringToExecute((ChrW(3) & ChrW(3)), True, False, False)
                oActiveDocument.SendStringToExecute("_CLOSE ", True, False, False)
            End If

        End If

        ' AutoCAD runtime exceptions from saving the image are swallowed so the modified date is
        ' still written.
        Try
            SaveImageAfterEdit()
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
        End Try

        '' Update the data writing (Symbol name modified date)
        Dim ds As DataTable
        Dim oClass As HyDrawGenData = New HyDrawGenData()
        ds = oClass.GetLibraryDetail(LibraryID)
        oClass.Dispose()
        ' Path is SymbolLibraryPath\LibraryName\MenuData\DataBaseName, taken from the first row
        ' only, so GetLibraryDetail must return at least one row.
        Dim dbPath As String = New HyDrawCAD2024_Utility.CUtility().SymbolLibraryPath & "\" & ds.Rows(0).Item("LibraryName") & "\MenuData\" & ds.Rows(0).Item("DataBaseName")

        Dim oLib As SymbolLibraryData = New SymbolLibraryData(dbPath)
        oLib.UpdateDateModified(StrSymbolName, False)
        oLib.Dispose()

        ' After the edited drawing closes, whichever document is then active is minimized and made
        ' current.
        oActiveDocument = oDocsManager.MdiActiveDocument
        oActiveDocument.Window.WindowState = Autodesk.AutoCAD.Windows.Window.State.Minimized
        oDocsManager.CurrentDocument = oActiveDocument
    End Sub

    Private Sub Button2_Click_1(sender As Object, e As EventArgs) Handles BtnAddSymbol.Click
        ' The button stays disabled while the selection prompt runs, so repeated clicks cannot
        ' start a second selection.
        BtnAddSymbol.Enabled = False
        LblHelpManage.Text = "Select the symbol to add it to the Library"
        SelectedEntities = Nothing
        Dim objlist As PromptSelectionResult = oActiveDocument.Editor.SelectImplied()
        Dim noSelection As ObjectId() = Nothing
        ' If there is a pre-selection
        If (objlist.Status = PromptStatus.OK) Then
            SelectedEntities = objlist.Value.GetObjectIds()

            oActiveDocument.Editor.SetImpliedSelection(noSelection)
        End If
        ' No pre-selection
        If SelectedEntities Is Nothing Then
            ' Focus moves to the drawing view before the prompt, because the click leaves focus on
            ' the panel.
            Autodesk.AutoCAD.Internal.Utils.SetFocusToDwgView()
            Dim pso As New PromptSelectionOptions()

            pso.MessageForAdding = resManager.GetString("SelectSymbolsAndConnections")
            Dim psr As PromptSelectionResult = oActiveDocument.Editor.GetSelection(pso)

            ' If user didn't cancel the selection
            If psr.Status = PromptStatus.OK Then
                Dim ss As SelectionSet = psr.Value
                SelectedEntities = ss.GetObjectIds()
            End If
        End If
        If Not SelectedEntities Is Nothing Then
            AddSymbolDragDrop()
        End If
        LblHelpManage.Text = InsertStatusMsg
        BtnAddSymbol.Enabled = True
    End Sub

    Private Sub TxtModelCode_TextChanged(sender As Object, e As EventArgs) Handles TxtModelCode.TextChanged

        ' Search is disabled only when the model code is empty and the combo shows the
        ' all-component-types entry; ComboCompSearch_TextChanged applies the same rule from the
        ' other side.
        If TxtModelCode.Text = "" Then
            If (ComboCompSearch.Text.Equals(resManager.GetString("AllComponentTypes"))) Then
                BtnSearch.Enabled = False
            Else
                BtnSearch.Enabled = True
            End If
        Else
            BtnSearch.Enabled = True
        End If
    End Sub


    Private Sub ComboCompSearch_TextChanged(sender As Object, e As EventArgs) Handles ComboCompSearch.TextChanged
        ' Mirror of TxtModelCode_TextChanged. Example: combo set to a specific type with an empty
        ' code enables Search.
        If (ComboCompSearch.Text.Equals(resManager.GetString("AllComponentTypes"))) Then
            If TxtModelCode.Text = "" Then
                BtnSearch.Enabled = False
            Else
                BtnSearch.Enabled = True
            End If

        Else
            BtnSearch.Enabled = True
        End If

    End Sub

    Private Sub Btn_Add_Click(sender As Object, e As EventArgs) Handles Btn_Add.Click, AddSymbolToolStripMenuItem.Click
        oUtility = New HyDrawCAD2024_Utility.CUtility()
        ' Without write permission the click does nothing.
        If (oUtility.CheckDataWritePermission(False)) Then

            ' The button is hidden and the menu item disabled until the AddSymbol window's
            ' FromClose handler restores them.
            Btn_Add.Visible = False
            AddSymbolToolStripMenuItem.Enabled = False
            AddSymbolObj = AddSymbol.GetInstance()
            ' GetInstance may return Nothing, in which case the controls stay hidden or disabled.
            If Not AddSymbolObj Is Nothing Then
                AddSymbolObj.Show()
            End If
        End If
    End Sub

    Private Sub AddSymbolObj_FromClose1(sender As Object, e As FormClosedEventArgs, SelectinLV As Boolean, SelectedDrawing As String) Handles AddSymbolObj.FromClose
        ' Rebuilds the folder's images, optionally selecting the new drawing in the list, before
        ' other panels are told through LibraryChangedEvent.
        PopulateImage(SelectinLV, SelectedDrawing)
        Btn_Add.Visible = True
        AddSymbolToolStripMenuItem.Enabled = True
        RaiseEvent LibraryChangedEvent()

    End Sub

    Private Sub PopulateImage(ByVal SelectinLV As Boolean, ByVal SelectedDrawing As String)
        Dim ds As DataTable

        Try
            libMenuData = Nothing
            libMenuData = GetMenuData()
            ' A Nothing table leaves the current images in place; any exception during loading is
            ' shown in a message box.
            ds = libMenuData.GetPageData(mvrFolderID)
            If (Not (ds) Is Nothing) Then
                ' The folder ID is narrowed to Short for PopulateImagesWithDisplayOrder, so IDs
                ' above 32767 would overflow and be reported.
                PopulateImagesWithDisplayOrder(CType(mvrFolderID, Short), ds, "Hydraulic", SelectinLV, SelectedDrawing)
            End If


        Catch ex As System.Exception
            MsgBox(ex.Message, , MsgCaption)
        End Try
    End Sub

    Private Sub ListViewExplorer_GotFocus(sender As Object, e As EventArgs) Handles ListViewExplorer.GotFocus
        ' Dropping onto the list is allowed only while the list has focus.
        ListViewExplorer.AllowDrop = True

    End Sub

    Private Sub ListViewExplorer_LostFocus(sender As Object, e As EventArgs) Handles ListViewExplorer.LostFocus
        ListViewExplorer.AllowDrop = False

    End Sub

    Private Sub EditSymbolObj_EditFormClosed(sender As Object, e As FormClosedEventArgs) Handles EditSymbolObj.EditFormClosed
        ' The edited symbol is selected again in the list after the refresh.
        PopulateImage(True, StrSymbolName)
        RaiseEvent LibraryChangedEvent()

    End Sub

    Private Sub TreeViewComponent_AfterSelect(sender As Object, e As TreeViewEventArgs) Handles TreeViewComponent.AfterSelect
        If (e.Node.Nodes.Count > 0) Then
            ' Holds the node only when it has children; selecting a leaf clears it.
            ParentNode = e.Node
        Else
            ParentNode = Nothing
        End If

    End Sub

End Class

''' <summary>
''' Turns PaletteSet state changes into a single PaletteSetClosed notification. A Hide state hooks
''' Application.Idle, and the idle handler compares visibility and rolled-up state once they have
''' settled. A Show arriving before idle cancels the pending check.
''' </summary>
Public Class PaletteSetWithCloseEvent
    Inherits PaletteSet
    Private initialized As Boolean = False

    Public Sub New(ByVal showCommand As String)
        MyBase.New(showCommand)
        Init()
    End Sub

    Public Sub New(ByVal showCommand As String, ByVal oGuid As Guid)
        MyBase.New(showCommand, oGuid)
        Init()
    End Sub

    Protected Sub Init()
        ' This will only occur once
        If Not initialized Then
            initialized = True

            ' Our event handlers
            AddHandler MyBase.StateChanged, AddressOf stateChangedHandler
        End If
    End Sub

    Public Delegate Sub PaletteSetClosedEventHandler(ByVal sender As Object, ByVal e As EventArgs)

    Public Event PaletteSetClosed As PaletteSetClosedEventHandler

    Private idleHandled As Boolean = False
    Private wasRolledUp As Boolean = False

    Private Sub stateChangedHandler(ByVal sender As Object, ByVal e As PaletteSetStateEventArgs)
        ' We want to handle close (visible false) and unroll (rolled-up false)
        If Not idleHandled And e.NewState = StateEventIndex.Hide Then
            ' For Visible = false
            idleHandled = True ' Don't capture rolled-up
            ' The rolled-up state at hide time is compared with the state seen at idle.
            wasRolledUp = MyBase.RolledUp ' Determine if we're rolled-up
            AddHandler System.Windows.Forms.Application.Idle, AddressOf onIdle
        ElseIf idleHandled And e.NewState = StateEventIndex.Show Then
            ' For Visible = true
            idleHandled = False
            RemoveHandler System.Windows.Forms.Application.Idle, AddressOf onIdle
        End If
    End Sub

    ' Handles te Idle state of the MDI Window
    Private Sub onIdle(ByVal sender As Object, ByVal e As EventArgs)
        ' Unhooked at once so the check runs on one idle pass only.
        RemoveHandler System.Windows.Forms.Application.Idle, AddressOf onIdle
        idleHandled = False

        ' Detect if we need to fire for a 'close' or rolled-up state
        If Not MyBase.Visible OrElse (wasRolledUp Xor MyBase.RolledUp) Then
            OnPaletteSetClosed()
        End If
    End Sub

    ' Our event raising method
    Protected Overridable Sub OnPaletteSetClosed()
        RaiseEvent PaletteSetClosed(Me, EventArgs.Empty)
    End Sub
End Class

Public Class HyDrawPaletteSet
    Inherits PaletteSetWithCloseEvent

    ''' <summary>
    ''' Holds the palette display flag as a string, set to False once the palette set reports
    ''' closed.
    ''' </summary>
    Private display As String = True
    Public Sub New(ByVal CommandName As String, ByVal CommandGuid As System.Guid)
        MyBase.New(CommandName, CommandGuid)

    End Sub
    ''' <summary>
    ''' This override does not call the base method, so PaletteSetClosed is not raised for this
    ''' class; only DisplayPalette changes.
    ''' </summary>
    Protected Overrides Sub OnPaletteSetClosed()
        DisplayPalette = False
    End Sub
    Public Property DisplayPalette As String
        Get
            Return display
        End Get
        Set(ByVal value As String)
            display = value
        End Set
    End Property

End Class

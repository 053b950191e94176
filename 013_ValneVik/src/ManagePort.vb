Imports System.Data.OleDb
Imports System.IO
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices.Core
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry.Point3d
Imports System.IO.Path
Imports Autodesk.AutoCAD.Colors
Imports Autodesk
Imports Autodesk.AutoCAD.Windows
Imports HyDrawCAD2024_Utility
Imports CAPID_DataInterface
Imports System.Runtime


Partial Public Class ManagePort
    Inherits System.Windows.Forms.UserControl

    Friend WithEvents tsbAddNewFolder As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsbRenameFolder As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsbDeleteFolderBut As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents tsbAddNewSymbol As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsbAddDWGSymbol As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsbEditSymbol As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsbDeleteSymbol As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ImageList2 As System.Windows.Forms.ImageList
    Friend WithEvents ImageList4 As System.Windows.Forms.ImageList
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents PanelBottom As System.Windows.Forms.Panel
    Friend WithEvents ContextMenuLibrary As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents EditSymbolToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DeleteSymbolToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents LblDropSymbol As System.Windows.Forms.LinkLabel
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents PanelInsideComponentLibrary As System.Windows.Forms.Panel
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents ListViewPort As System.Windows.Forms.ListView
    Friend WithEvents Btn_AddNewPort As System.Windows.Forms.Button
    Friend WithEvents AddToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStrip As System.Windows.Forms.ToolStrip
    Friend WithEvents Btn_AddPort As System.Windows.Forms.ToolStripButton
    Friend WithEvents Btn_EditPort As System.Windows.Forms.ToolStripButton
    Friend WithEvents Btn_DeletePort As System.Windows.Forms.ToolStripButton

    Private WithEvents oActiveDocument As Autodesk.AutoCAD.ApplicationServices.Document

    Private WithEvents EditFormObj As SaveForm

    Public Shared Event LibraryChangedEvent As LibraryChangedEventEventHandler

    ''' <summary>
    ''' Stores the manager in a Shared field, so it serves every instance; it must be called before
    ''' the constructor runs, because New reads captions and messages through resManager with no
    ''' check for Nothing.
    ''' </summary>
    Public Shared Sub SetResourceManager(ByVal oResourceManager As VestLocalization.ResManager)

        resManager = oResourceManager

    End Sub

    ''' <summary>
    ''' Hands out the panel only once: the first call creates and caches it, and every later call
    ''' returns Nothing rather than the cached panel, so callers must keep the first reference.
    ''' </summary>
    Public Shared Function GetInstance() As ManagePort
        If myInstance Is Nothing Then
            myInstance = New ManagePort
            Return myInstance
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Resets the connection and path state before the designer builds the controls, so that what
    ''' InitializeComponent sets can be read afterwards.
    ''' </summary>
    Public Sub New()
        IsEvalVersion = False
        ErrorinConnection = False
        TopLevelLibraryPath = String.Empty
        strDwgName = String.Empty

        ' This call is required by the Windows Form Designer.
        Try
            InitializeComponent()
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            isInitialize = False
        End Try


        ' Add any initialization after the InitializeComponent() call.
        If ErrorinConnection = True Then 'To avoid loading this form in verification mode
            isInitialize = False
            Exit Sub
        End If
        isInitialize = True

        ' Starts tracking from whatever drawing is active now; the handlers added below keep
        ' oActiveDocument pointing at the current drawing afterwards.
        oActiveDocument = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        oDocsManager = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager
        ' Creation is routed to the same handler as activation, so a newly created drawing also
        ' becomes oActiveDocument.
        AddHandler oDocsManager.DocumentCreated, AddressOf oDocsManager_DocumentToBeActivated

        AddHandler oDocsManager.DocumentDestroyed, AddressOf oDocsManager_DocumentToBeDestroyed

        AddHandler oDocsManager.DocumentBecameCurrent, AddressOf oDocsManager_BecameCurrent

        AddHandler oDocsManager.DocumentToBeActivated, AddressOf oDocsManager_DocumentToBeActivated

        Dim oResWriter As New VestLocalization.ResWriter
        oResWriter = Nothing
        ' Replaces control captions with localized text from the resource file, which is why
        ' resManager must already be set.
        resManager.UpdateFromResourceFile(Me.Controls, Text)

        ' Gather text to show in statusbar
        InsertStatusMsg = resManager.GetString("DoubleClickOrDragAndDropSymbolToInsert")
        InsertSelectedStatusMsg = resManager.GetString("SelectModelDoubleClickOrDragAndDropSymbolToInsert")


        ' Used as the title of every message box this panel shows.
        MsgCaption = resManager.GetString("ManagePorts")

        Dim oUtility As New CUtility
        ' Root folder of the symbol library; database and symbol paths elsewhere are appended to
        ' it by plain string concatenation.
        TopLevelLibraryPath = oUtility.SymbolLibraryPath


        ' Paints the control through a single off-screen buffer to reduce flicker while the port
        ' list redraws.
        Me.SetStyle(System.Windows.Forms.ControlStyles.AllPaintingInWmPaint Or System.Windows.Forms.ControlStyles.OptimizedDoubleBuffer, True)

        resManager.UpdateContexControls(ContextMenuLibrary)
    End Sub

    Private Sub SelectionAddedHandler(ByVal sender As Object, ByVal e As Autodesk.AutoCAD.EditorInput.SelectionAddedEventArgs)

        ' Acts only on the pickfirst (implied) selection when the event carries no objects yet,
        ' and then reads the implied selection from the editor.
        If e.Selection.Count = 0 And e.Flags = SelectionFlags.PickfirstSet Then
            Dim PickedLine As PromptSelectionResult
            PickedLine = oActiveDocument.Editor.SelectImplied
            If PickedLine.Status = PromptStatus.OK Then
                Dim sSelectedArray() As ObjectId
                sSelectedArray = PickedLine.Value.GetObjectIds()
                Exit Sub
            End If
        End If
    End Sub

    ''' <summary>
    ''' Follows the drawing that became current; a Nothing document leaves the previous one in
    ''' place.
    ''' </summary>
    Private Sub oDocsManager_BecameCurrent(ByVal sender As Object, ByVal e As Autodesk.AutoCAD.ApplicationServices.DocumentCollectionEventArgs)
        Try
            If e.Document IsNot Nothing Then
                oActiveDocument = e.Document
            End If

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Exit Sub
        End Try
    End Sub
    Private Sub oDocsManager_DocumentToBeDeactivated(ByVal sender As Object, ByVal e As Autodesk.AutoCAD.ApplicationServices.DocumentCollectionEventArgs)
        Try
            If oActiveDocument Is Nothing Then
                Exit Sub
            End If

            If IsSelectionAddedHandler Then
            End If
        Catch ex As System.Exception
            Exit Sub
        End Try
    End Sub

    ' remark : updated to fix crash related to Symbol Editor Handling.
    'if someone close the drawing related to the Symbol Editor, then this document must be close the Symbol editor before.
    Private Sub oDocsManager_DocumentToBeDestroyed(ByVal sender As Object, ByVal e As Autodesk.AutoCAD.ApplicationServices.DocumentDestroyedEventArgs)

        ' handle the close damamging drawing  (10/31/2012)
        If Not SaveForm.CurrentlyProcessing Then
            ' The closing file must end with "\" & StrSymbolName & ".dwg", so with StrSymbolName
            ' "P1" a closing file named "XP1.dwg" does not clear IsOpenForEdit. The check is skipped while SaveForm is
            ' processing, so closing a drawing during a save does not reset the edit state.
            If e.FileName.EndsWith("\" & StrSymbolName & ".dwg") Then
                IsOpenForEdit = False
            End If
        End If


        Try

            If oActiveDocument Is Nothing Then
                Exit Sub
            End If

            If IsSelectionAddedHandler Then
            End If
        Catch ex As System.Exception
            Exit Sub
        End Try

    End Sub
    ''' <summary>
    ''' Shared by the DocumentCreated and DocumentToBeActivated events; both arguments carry the
    ''' document that is about to become current.
    ''' </summary>
    Private Sub oDocsManager_DocumentToBeActivated(ByVal sender As Object, ByVal e As Autodesk.AutoCAD.ApplicationServices.DocumentCollectionEventArgs)
        Try
            If e.Document IsNot Nothing Then
                oActiveDocument = e.Document
            End If
        Catch ex As System.Exception
            Exit Sub
        End Try
    End Sub

    Private oDocsManager As DocumentCollection


    Private Sub ShowInsertExplorer()
        Dim defLib As String = String.Empty
        Dim i As Short
        Try
            oLibList = New CLibraryList
            ' Library indices are 1-based and run through getCount inclusive. Because defLib is
            ' overwritten on each match, it ends as the last library flagged as default.
            For i = 1 To oLibList.getCount()
                If oLibList.IsSubSystem(i) = False Then 'Not a system Library , Show only if user is logged in
                End If
                If oLibList.GetIsDefaultData(i) Then
                    defLib = oLibList.GetLibraryName(i)
                End If
            Next
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(ex.Message, , MsgCaption)
        End Try
    End Sub
    ''' <summary>
    ''' Built lazily and cached; once it exists, later calls return the same object even if
    ''' SelectedLibraryName has changed.
    ''' </summary>
    Private libMenuData As TalvaBex.SymbolLibraryData
    Public Function GetMenuData() As TalvaBex.SymbolLibraryData
        If libMenuData Is Nothing Then
            Dim sDatabaseName As String = String.Empty
            Dim sDatabaseFullPath As String = String.Empty
            ' Fills sDatabaseName and sDatabaseFullPath through ByRef arguments; only the full
            ' path is used here.
            GetDatabaseNamebyLibraryName(SelectedLibraryName, sDatabaseName, sDatabaseFullPath)
            Dim oUtility As New CUtility
            ' The two parts are joined without Path.Combine, so any separator between them must
            ' already be in one of the strings.
            Dim DatabasePath As String = oUtility.SymbolLibraryPath & sDatabaseFullPath
            libMenuData = New TalvaBex.SymbolLibraryData(DatabasePath)
        End If
        Return libMenuData
    End Function

    ''' <summary>
    ''' Reads the port drawing rows into a CDrawingData list and builds one entry string per
    ''' drawing. The library name is fixed to "Port" here, not taken from SelectedLibraryName.
    ''' </summary>
    Private Sub PopulateSymbolSearch(ByVal menuDataTable As System.Data.DataTable)


        Dim oUtility As New CUtility
        Dim sLibraryPath As String = String.Empty
        Dim drawingDataObj As CDrawingData


        Dim LibName As String
        LibName = "Port"


        drawingDataObj = New CDrawingData

        Dim sDatabaseName As String = String.Empty
        Dim sDatabaseFullPath As String = String.Empty

        GetDatabaseNamebyLibraryName(LibName, sDatabaseName, sDatabaseFullPath)
        Dim DatabasePath As String = oUtility.SymbolLibraryPath & sDatabaseFullPath

        Dim SymbolLibs = New TalvaBex.SymbolLibraryData(DatabasePath)

        Dim count As Integer = menuDataTable.Rows.Count
        ' Caps the rows read at 200; rows beyond that are ignored.
        If count > 200 Then count = 200
        Dim strDrawingName As String
        Dim i As Integer
        If Not menuDataTable Is Nothing Then
            For i = 0 To count - 1
                Dim nDisplayOrder As Integer
                ' A DisplayOrder value that cannot be converted to an integer, such as a database
                ' null, falls back to 0 through the InvalidCastException handler.
                Try

                    If menuDataTable.Columns.Contains("DisplayOrder") Then
                        nDisplayOrder = CInt(menuDataTable.Rows(i).Item("DisplayOrder"))
                    End If


                Catch testExcept As InvalidCastException
                    nDisplayOrder = 0

                End Try
                ' Rows whose order is 0 are stored with an explicit 0; all other rows pass the raw
                ' DisplayOrder cell to AddDrawingData.
                If nDisplayOrder = 0 Then
                    drawingDataObj.AddDrawingData(menuDataTable.Rows(i).Item("DrawingName"), menuDataTable.Rows(i).Item("Path"), 0)
                Else
                    drawingDataObj.AddDrawingData(menuDataTable.Rows(i).Item("DrawingName"), menuDataTable.Rows(i).Item("Path"), menuDataTable.Rows(i).Item("DisplayOrder"))
                End If

            Next
        Else
            ' nothing to populate
        End If

        menuDataTable = Nothing
        ' Unlike the database path, this path uses the instance field symbolLibPath rather than
        ' the fixed "Port" library.
        Dim symbolPath As String = oUtility.SymbolLibraryPath & Me.symbolLibPath

        Dim DrawingsArray() As String = Nothing
        Dim oJalnoVikGenData As New TalvaBex.HyDrawGenData
        Try


            If (drawingDataObj.getCount() <> 0) Then
                Dim index As Integer = 0
                ' CDrawingData is read with 1-based indices, while DrawingsArray is filled from 0.
                For i = 1 To drawingDataObj.getCount()
                    strDrawingName = drawingDataObj.getDrawingName(i)
                    ' Redimensioned to index + 1 on each pass, so the array always holds one more
                    ' slot than it has filled entries; for three drawings the upper bound is 3 and
                    ' slot 3 stays Nothing.
                    ReDim Preserve DrawingsArray(index + 1)
                    DrawingsArray(index) = drawingDataObj.getDrawingPath(i) & "@" & strDrawingName & "@" & Me.symbolLibPath
                    ' This second assignment overwrites the first, so each entry ends as
                    ' path@name@\Port\Symbols. For example, path "Lib1" and name "P1" give
                    ' "Lib1@P1@\Port\Symbols".
                    DrawingsArray(index) = drawingDataObj.getDrawingPath(i) & "@" & strDrawingName & "@\" & LibName & "\Symbols"

                    index = index + 1
                Next
            End If

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
        Finally
            ' Disposes the generator data object on every exit from the Try block, including after
            ' a caught AutoCAD exception.
            If Not oJalnoVikGenData Is Nothing Then
                oJalnoVikGenData.Dispose()
                oJalnoVikGenData = Nothing
            End If
        End Try

        drawingDataObj = Nothing
    End Sub
    ''' <summary>
    ''' Empties the port list view.
    ''' </summary>
    Public Sub ClearDisplayedItems()
        ListViewPort.Items.Clear()
    End Sub

    ''' <summary>
    ''' The palette's layout: the port tool strip on top, the port list, the drop area with its add
    ''' button under it and the help line last.
    ''' </summary>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.PanelMain = New System.Windows.Forms.Panel() With {.Dock = DockStyle.Fill}
        Me.ToolStrip = New System.Windows.Forms.ToolStrip()
        Me.Btn_AddPort = New System.Windows.Forms.ToolStripButton("Add Port")
        Me.Btn_EditPort = New System.Windows.Forms.ToolStripButton("Edit Port")
        Me.Btn_DeletePort = New System.Windows.Forms.ToolStripButton("Delete Port")
        Me.tsbAddDWGSymbol = New System.Windows.Forms.ToolStripMenuItem("Add Drawing")
        Me.tsbEditSymbol = New System.Windows.Forms.ToolStripMenuItem("Edit Port")
        Me.tsbDeleteSymbol = New System.Windows.Forms.ToolStripMenuItem("Delete Port")
        Me.ListViewPort = New System.Windows.Forms.ListView() With {.Dock = DockStyle.Fill, .AllowDrop = True, .MultiSelect = False, .HideSelection = False}
        Me.PanelBottom = New System.Windows.Forms.Panel() With {.Dock = DockStyle.Bottom, .Height = 80}
        Me.LblDropSymbol = New System.Windows.Forms.LinkLabel() With {.Dock = DockStyle.Fill, .AllowDrop = True, .Text = "Drop port here", .TextAlign = ContentAlignment.MiddleCenter}
        Me.Btn_AddNewPort = New System.Windows.Forms.Button() With {.Dock = DockStyle.Bottom, .Text = "Add"}
        Me.LblHelpManage = New System.Windows.Forms.Label() With {.Dock = DockStyle.Bottom, .Height = 40}
        Me.ContextMenuLibrary = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.AddToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem("AddPort")
        Me.EditSymbolToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem("EditSymbol")
        Me.DeleteSymbolToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem("DeleteSymbol")

        Me.ContextMenuLibrary.Items.AddRange(New ToolStripItem() {Me.AddToolStripMenuItem, Me.EditSymbolToolStripMenuItem, Me.DeleteSymbolToolStripMenuItem})
        Me.ToolStrip.Items.AddRange(New ToolStripItem() {Me.Btn_AddPort, Me.Btn_EditPort, Me.Btn_DeletePort, Me.tsbAddDWGSymbol, Me.tsbEditSymbol, Me.tsbDeleteSymbol})
        Me.PanelBottom.Controls.AddRange(New Control() {Me.LblDropSymbol, Me.Btn_AddNewPort})
        Me.PanelMain.Controls.AddRange(New Control() {Me.ListViewPort, Me.ToolStrip, Me.PanelBottom, Me.LblHelpManage})
        Me.Controls.Add(Me.PanelMain)
        Me.Name = "ManagePort"
        Me.Size = New Size(300, 600)
    End Sub
End Class

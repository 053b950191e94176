Partial Class ManageSymbol
    Inherits System.Windows.Forms.UserControl

    Friend WithEvents DeleteToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparatorCompFolder As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ExpandToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CollapseToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ContextMenuLibrary As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents EditSymbolToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DeleteSymbolToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ShowInFolderToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ListViewExplorer As System.Windows.Forms.ListView
    Friend WithEvents tsbMoveDown As System.Windows.Forms.Button
    Friend WithEvents tsbMoveUp As System.Windows.Forms.Button
    Friend WithEvents BtnClear As System.Windows.Forms.Button
    Friend WithEvents BtnSearch As System.Windows.Forms.Button
    Friend WithEvents Panel4 As System.Windows.Forms.Panel
    Friend WithEvents LabelCompType As System.Windows.Forms.Label
    Friend WithEvents ComboCompSearch As System.Windows.Forms.ComboBox
    Friend WithEvents LabelModelCode As System.Windows.Forms.Label
    Friend WithEvents TxtModelCode As System.Windows.Forms.TextBox
    Friend WithEvents BtnExpand As System.Windows.Forms.Button
    Friend WithEvents LblDropSymbol As System.Windows.Forms.LinkLabel
    Friend WithEvents BtnAddSymbol As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents Btn_Add As System.Windows.Forms.ToolStripButton
    Friend WithEvents AddSymbolToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem

    Friend WithEvents Panel3 As System.Windows.Forms.Panel

    Private WithEvents oActiveDocument As Autodesk.AutoCAD.ApplicationServices.Document
    Private WithEvents AddSymbolObj As AddSymbol
    Private WithEvents EditSymbolObj As SaveForm

    Public Shared Event LibraryChangedEvent As LibraryChangedEventEventHandler

    Private ClearingPortData As Boolean = False
    Private rowsDisplay As Integer = 10
    Private IsEvalVersion As Boolean = False
    Private oReplacedSymbol As Boolean = False
    Private HandlerAdded As Boolean = False
    Private oFPTUnitCol As New Microsoft.VisualBasic.Collection()
    Private ErrorinConnection As Boolean = False
    Private oComponentType As New System.Data.DataTable()
    Private oSubSystemType As New System.Data.DataTable()
    Private IsModelCodeSearch As Boolean = True
    Private IsLinkedSymbolPopulate As Boolean = False
    Private SolDictionary As New System.Collections.Generic.Dictionary(Of String, String)()
    Private SolAlignmentDictionary As New System.Collections.Generic.Dictionary(Of String, String)()
    Private SolPositionDictionary As New System.Collections.Generic.Dictionary(Of String, Autodesk.AutoCAD.Geometry.Point3d)()
    Private minBoundryExt(1) As Double
    Private maxBoundryExt(1) As Double
    Private TopPortsDictionary As New System.Collections.Generic.Dictionary(Of String, Autodesk.AutoCAD.Geometry.Point3d)()
    Private BottomPortsDictionary As New System.Collections.Generic.Dictionary(Of String, Autodesk.AutoCAD.Geometry.Point3d)()
    Private LeftPortsDictionary As New System.Collections.Generic.Dictionary(Of String, Autodesk.AutoCAD.Geometry.Point3d)()
    Private RightPortsDictionary As New System.Collections.Generic.Dictionary(Of String, Autodesk.AutoCAD.Geometry.Point3d)()
    Private TopLevelLibraryPath As String = String.Empty
    Private ParentNode As TreeNode = Nothing

    Public Shared Sub SetResourceManager(ByVal oResourceManager As VestLocalization.ResManager)
        resManager = oResourceManager
    End Sub

    Public Sub New()
        Try
            InitializeComponent()
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            isInitialize = False
            Exit Sub
        End Try
        If ErrorinConnection Then
            isInitialize = False
            Exit Sub
        End If
        isInitialize = True
        oActiveDocument = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        oDocsManager = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager
        AddHandler oDocsManager.DocumentCreated, AddressOf oDocsManager_DocumentToBeActivated
        AddHandler oDocsManager.DocumentDestroyed, AddressOf oDocsManager_DocumentToBeDestroyed
        AddHandler oDocsManager.DocumentBecameCurrent, AddressOf oDocsManager_BecameCurrent
        AddHandler oDocsManager.DocumentToBeActivated, AddressOf oDocsManager_DocumentToBeActivated
        resManager.UpdateFromResourceFile(Me.Controls, Me.Text)
        InsertStatusMsg = resManager.GetString("DoubleClickOrDragAndDropSymbolToInsert")
        InsertSelectedStatusMsg = resManager.GetString("SelectModelDoubleClickOrDragAndDropSymbolToInsert")
        MsgCaption = resManager.GetString("ManageSymbol")
        oUtility = New HyDrawCAD2024_Utility.CUtility()
        Me.SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer, True)
        ToolTip1.SetToolTip(BtnSearch, resManager.GetString("Search"))
        ToolTip1.SetToolTip(BtnClear, resManager.GetString("Clear"))
        ToolTip1.SetToolTip(tsbMoveUp, resManager.GetString("MoveUp"))
        ToolTip1.SetToolTip(tsbMoveDown, resManager.GetString("MoveDown"))
        ToolTip1.SetToolTip(BtnCollapse, resManager.GetString("Collapse"))
        ToolTip1.SetToolTip(BtnExpand, resManager.GetString("Expand"))
        resManager.UpdateContexControls(ContextMenuLibrary)
        resManager.UpdateContexControls(ContextMenuStripFolder)
    End Sub

    Private Sub SelectionAddedHandler(ByVal sender As Object, ByVal e As Autodesk.AutoCAD.EditorInput.SelectionAddedEventArgs)
        If e.Selection.Count = 0 And e.Flags = Autodesk.AutoCAD.EditorInput.SelectionFlags.PickfirstSet Then
            Dim res As Autodesk.AutoCAD.EditorInput.PromptSelectionResult = oActiveDocument.Editor.SelectImplied()
            If res.Status = Autodesk.AutoCAD.EditorInput.PromptStatus.OK Then
                res.Value.GetObjectIds()
            End If
        End If
    End Sub

    Private Sub UpdateExtendedStyles()
        Dim style As Integer = 0
        If Me.DoubleBuffered Then
            style = style Or 4
        End If
        If style <> 0 Then
            SendMessageA(TreeViewComponent.Handle, TVM_SETEXTENDEDSTYLE, New IntPtr(4), New IntPtr(style))
        End If
    End Sub

    Protected Overrides Sub OnHandleCreated(ByVal e As EventArgs)
        MyBase.OnHandleCreated(e)
        UpdateExtendedStyles()
    End Sub

    Private Sub oDocsManager_BecameCurrent(ByVal sender As Object, ByVal e As Autodesk.AutoCAD.ApplicationServices.DocumentCollectionEventArgs)
        Try
            If e.Document IsNot Nothing Then
                oActiveDocument = e.Document
            End If
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
        End Try
    End Sub

    Private Sub oDocsManager_DocumentToBeDeactivated(ByVal sender As Object, ByVal e As Autodesk.AutoCAD.ApplicationServices.DocumentCollectionEventArgs)
        Try
            If oActiveDocument IsNot Nothing Then
                If IsSelectionAddedHandler Then
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub oDocsManager_DocumentToBeDestroyed(ByVal sender As Object, ByVal e As Autodesk.AutoCAD.ApplicationServices.DocumentDestroyedEventArgs)
        Try
            If oActiveDocument IsNot Nothing AndAlso Not SaveForm.CurrentlyProcessing AndAlso e.FileName.Contains(StrSymbolName & ".dwg") Then
                IsOpenForEdit = False
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub oDocsManager_DocumentToBeActivated(ByVal sender As Object, ByVal e As Autodesk.AutoCAD.ApplicationServices.DocumentCollectionEventArgs)
        Try
            If e.Document IsNot Nothing Then
                oActiveDocument = e.Document
            End If
        Catch ex As Exception
        End Try
    End Sub
End Class

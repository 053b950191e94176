Option Explicit On
Option Strict Off

Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.TextEditor
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.Geometry
Imports System.Runtime.InteropServices
Imports HyDrawCAD2024_Utility.modHelperSub
Imports VestLocalization
Imports HyDrawCAD2020_CommonFunction.modCommonFun
Imports HyDrawCAD2020_DataInterface.DataInterface
Imports HyDrawCAD2020_PropertyManager.ModPropertyManager
Imports HyDrawCAD2020_Settings.clsSettings

Partial Public Class ManageSubSystem
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Replaced by the BecameCurrent and DocumentToBeActivated handlers whenever they receive a
    ''' non-null document, so it follows the user's switches between drawings.
    ''' </summary>
    Private WithEvents oActiveDocument As Autodesk.AutoCAD.ApplicationServices.Document
    Private WithEvents AddFormObj As AddSubSystem
    Private WithEvents EditFormObj As SaveForm

    Dim bMessageCaption As Boolean
    Dim ClearingPortData As Boolean = False
    Dim oDataConnection As clsDataConnection
    Dim rowsDisplay As Integer = 10
    Dim isLoad As Boolean = False
    Public Shared OnlineDataUserValidated As Boolean = False
    Public Shared ValidOnlineDataUser As Boolean = False
    Public Shared SubscriptionExpired As Boolean = False
    Public Shared IsEvalVersion As Boolean = False
    Private Shared oReplacedSymbol As Boolean = False
    Private HandlerAdded As Boolean = False
    Dim ModelCodeNoteLink As String
    Dim oFPTUnitCol As New Collection
    Private Shared CallShowDialog As Boolean
    Friend Shared ErrorinConnection As Boolean = False
    Dim oComponentType As New DataTable
    Dim oSubSystemType As New DataTable
    Dim IsModelCodeSearch As Boolean = True
    Dim IsLinkedSymbolPopulate As Boolean = False
    Dim SolDictionary As New Dictionary(Of String, String)
    Dim SolAlignmentDictionary As New Dictionary(Of String, String)
    Dim SolPositionDictionary As New Dictionary(Of String, Point3d)
    ''' <summary>
    ''' Declared with upper bound 1, so each boundary array holds two values, at indices 0 and 1.
    ''' </summary>
    Dim minBoundryExt(1) As Double
    Dim maxBoundryExt(1) As Double
    Dim TopPortsDictionary As New Dictionary(Of String, Point3d)
    Dim BottomPortsDictionary As New Dictionary(Of String, Point3d)
    Dim LeftPortsDictionary As New Dictionary(Of String, Point3d)
    Dim RightPortsDictionary As New Dictionary(Of String, Point3d)
    ''' <summary>
    ''' Starts empty and is filled in the constructor from CUtility.SubSystemDataPath.
    ''' </summary>
    Dim TopLevelLibraryPath As String = String.Empty

    Public Shared Sub SetResourceManager(ByVal oResourceManager As ResManager)
        ManageSubSystem.resManager = oResourceManager
    End Sub

    Public Sub New()
        ' Created before InitializeComponent, so the add form exists even when initialization
        ' fails or the constructor exits early.
        AddFormObj = New AddSubSystem
        ParentNode = Nothing
        ' Only AutoCAD runtime exceptions are caught here; any other exception from
        ' InitializeComponent escapes the constructor.
        Try
            InitializeComponent()
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            isInitialize = False
        End Try
        ' When the shared connection-error flag is set, the constructor returns before subscribing
        ' to document events or localizing anything, leaving isInitialize False.
        If ErrorinConnection = True Then

            isInitialize = False
            Exit Sub
        End If

        ' Reached whenever ErrorinConnection is False, so this overwrites a False set by a caught
        ' initialization exception.
        isInitialize = True
        oActiveDocument = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        oDocsManager = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager
        ' DocumentCreated is routed to the same handler as DocumentToBeActivated, because both
        ' supply DocumentCollectionEventArgs and only need the document recorded.
        AddHandler oDocsManager.DocumentCreated, AddressOf oDocsManager_DocumentToBeActivated
        AddHandler oDocsManager.DocumentDestroyed, AddressOf oDocsManager_DocumentToBeDestroyed
        AddHandler oDocsManager.DocumentBecameCurrent, AddressOf oDocsManager_BecameCurrent
        AddHandler oDocsManager.DocumentToBeActivated, AddressOf oDocsManager_DocumentToBeActivated
        Dim oResWriter As New ResWriter
        oResWriter = Nothing
        oUtility = New HyDrawCAD2024_Utility.CUtility
        'update the resource strings
        resManager.UpdateFromResourceFile(Me.Controls, Me.Text)
        InsertStatusMsg = resManager.GetString("DoubleClickOrDragAndDropSymbolToInsert")
        InsertSelectedStatusMsg = resManager.GetString("SelectModelDoubleClickOrDragAndDropSymbolToInsert")
        MsgCaption = resManager.GetString("ManageSubsystems")

        Dim oUtil As New HyDrawCAD2024_Utility.CUtility
        TopLevelLibraryPath = oUtil.SubSystemDataPath

        'turn on double buffering to prevent flickering and make feasible for images in items
        ' Set flags to improve redraw performance. Try commenting out optimization if you experience graphic issues.
        SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer, True)

        'Set the ToolTips and context menu text
        ToolTip1.SetToolTip(BtnSearch, resManager.GetString("Search"))
        ToolTip1.SetToolTip(BtnClear, resManager.GetString("Clear"))
        ToolTip1.SetToolTip(Me.tsbMoveUp, resManager.GetString("MoveUp"))
        ToolTip1.SetToolTip(Me.tsbMoveDown, resManager.GetString("MoveDown"))
        ToolTip1.SetToolTip(BtnExpand, resManager.GetString("Expand"))
        ToolTip1.SetToolTip(BtnCollapse, resManager.GetString("Collapse"))

        resManager.UpdateContexControls(ContextMenuLibrary)
        resManager.UpdateContexControls(ContextMenuStripFolder)
    End Sub
    Private Sub SelectionAddedHandler(ByVal sender As Object, ByVal e As SelectionAddedEventArgs)
        ' Both conditions must hold: the selection event reports no added objects and carries the
        ' pickfirst flag, and only then is the implied selection read back from the editor.
        If (e.Selection.Count = 0 And e.Flags = SelectionFlags.PickfirstSet) Then
            Dim selResult As PromptSelectionResult
            selResult = oActiveDocument.Editor.SelectImplied()

            If (selResult.Status = PromptStatus.OK) Then

                Dim selectedIds() As ObjectId = selResult.Value.GetObjectIds()

            End If
        End If
    End Sub

    ''' <summary>
    ''' Builds the tree view's extended-style value from the control's DoubleBuffered setting and
    ''' sends it with TVS_EX_DOUBLEBUFFER as the mask. When DoubleBuffered is False, v stays 0 and
    ''' no message is sent, so the native style is left unchanged.
    ''' </summary>
    Private Sub UpdateExtendedStyles()
        Dim v As Integer = 0

        'turn off flickering
        If Me.DoubleBuffered Then
            v = v Or TVS_EX_DOUBLEBUFFER
        End If

        If v <> 0 Then
            SendMessageA(TreeViewComponent.Handle, TVM_SETEXTENDEDSTYLE, New IntPtr(TVS_EX_DOUBLEBUFFER), New IntPtr(v))
        End If
    End Sub

    ''' <summary>
    ''' Runs on every handle creation, so the tree view's extended style is applied again after the
    ''' window is recreated. Reading TreeViewComponent.Handle creates the tree view's handle if it
    ''' does not exist yet.
    ''' </summary>
    Protected Overrides Sub OnHandleCreated(ByVal e As EventArgs)
        MyBase.OnHandleCreated(e)

        'turn off flickering
        UpdateExtendedStyles()
    End Sub

    'shown when current document in AutoCAD is changed. We need this to keep track of the active document amon others
    Private Sub oDocsManager_BecameCurrent(ByVal sender As Object, ByVal e As DocumentCollectionEventArgs)
        ' Null documents are ignored, so the last known active document is kept.
        Try
            If Not e.Document Is Nothing Then
                oActiveDocument = e.Document
            End If
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
        End Try
    End Sub

    Private Sub oDocsManager_DocumentToBeDeactivated(ByVal sender As Object, ByVal e As DocumentCollectionEventArgs)
        'If user saves or closes the component dwg then reset the IsOpenforedit flag.
        If SaveForm.CurrentlyProcessing = False Then
            IsOpenForEdit = False
        End If

        Try
            If Not oActiveDocument Is Nothing Then

                If IsSelectionAddedHandler = True Then
                End If
            End If
        Catch ex As System.Exception
            'ignore the exceptions here
        End Try
    End Sub
    'shown when current document in AutoCAD is closed.
    Private Sub oDocsManager_DocumentToBeDestroyed(ByVal sender As Object, ByVal e As Autodesk.AutoCAD.ApplicationServices.DocumentDestroyedEventArgs)
        'If user saves or closes the component dwg then reset the IsOpenforedit flag.
        If SaveForm.CurrentlyProcessing = False Then

            ' The file name is compared whole with an ordinal, case-sensitive test. With
            ' StrSymbolName "Pump", only closing Pump.dwg clears the flag.
            If String.Equals(oUtility.GetFileName(e.FileName), StrSymbolName & ".dwg", StringComparison.Ordinal) Then
                IsOpenForEdit = False
            End If
        End If

        Try
            If Not oActiveDocument Is Nothing Then

                If IsSelectionAddedHandler = True Then
                End If
            End If
        Catch ex As System.Exception
            'ignore the exceptions here
        End Try
    End Sub
    'You need both above events(Application.DocumentCreated, Application.DocumentActivated)
    'in order to track what the active document is.
    Private Sub oDocsManager_DocumentToBeActivated(ByVal sender As Object, ByVal e As DocumentCollectionEventArgs)
        Try
            ' Same guard as in the BecameCurrent handler: a null document leaves oActiveDocument
            ' unchanged.
            If Not e.Document Is Nothing Then
                oActiveDocument = e.Document
            End If
        Catch ex As System.Exception
            'ignore the exceptions here
        End Try
    End Sub

    Private Sub TreeView1_AfterCollapse(ByVal sender As Object, ByVal e As TreeViewEventArgs) Handles TreeViewComponent.AfterCollapse
        ' Clears the selection after any collapse, so no node hidden inside the collapsed branch
        ' stays selected.
        e.Node.TreeView.SelectedNode = Nothing
    End Sub

    Private Sub TreeView1_AfterExpand(ByVal sender As Object, ByVal e As TreeViewEventArgs) Handles TreeViewComponent.AfterExpand
    End Sub

    Private Sub ManageSubSystem_Disposed(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Disposed
        If oDocsManager IsNot Nothing Then
            RemoveHandler oDocsManager.DocumentCreated, AddressOf oDocsManager_DocumentToBeActivated
            RemoveHandler oDocsManager.DocumentDestroyed, AddressOf oDocsManager_DocumentToBeDestroyed
            RemoveHandler oDocsManager.DocumentBecameCurrent, AddressOf oDocsManager_BecameCurrent
            RemoveHandler oDocsManager.DocumentToBeActivated, AddressOf oDocsManager_DocumentToBeActivated
        End If
    End Sub

    'Populates search treeview with nodes
    Private Sub PopulateSearchTreeView(ByVal pagaDataTable As DataTable)
        ' A fresh CNodeData is created on every call and released in the Finally block below, so
        ' no node data carries over between searches.
        oCNodeData = New CNodeData
        Dim nodeID As String
        Dim parentID As String
        parentID = String.Empty
        If pagaDataTable Is Nothing = False Then
            ' An empty table gives -1 here, and the loop body never runs.
            Dim ccount As Integer = pagaDataTable.Rows.Count - 1

            For i As Integer = 0 To ccount

                ' NodeID is read outside any Try, so a row without it aborts the whole population.
                nodeID = pagaDataTable.Rows(i)("NodeID")
                Try
                    ' A missing ParentID column or a DBNull value throws on this read, and the
                    ' catch falls back to an empty parent ID.
                    parentID = pagaDataTable.Rows(i)("ParentID")
                Catch ex As System.Exception
                    parentID = String.Empty
                End Try

                ' NodeID is passed twice, as the node's ID and as the last argument.
                oCNodeData.AddNode(nodeID, parentID, pagaDataTable.Rows(i)("NodeName"), pagaDataTable.Rows(i)("NodeID"))
            Next
        Else

        End If

        ' The tree is cleared even when the table is Nothing, before any rebuilding.
        TreeViewComponent.Nodes.Clear()

        Dim myNode As TreeNode
        Dim nodeIndex As Integer
        Try
            ' CNodeData is indexed from 1 to getCount.
            For nodeIndex = 1 To oCNodeData.getCount
                If oCNodeData.getNodeParentID(nodeIndex) Is String.Empty = False Then
                    ' Root nodes are rows whose parent ID converts to 0 through CDbl; for example,
                    ' "0" and "0.0" both qualify. Each root gets its children from
                    ' PopulateChildNode before it is added to the tree view.
                    If CDbl(oCNodeData.getNodeParentID(nodeIndex)) = 0 Then
                        myNode = New TreeNode(oCNodeData.getNodeName(nodeIndex))
                        myNode.Tag = oCNodeData.getNodeID(nodeIndex).ToString

                        PopulateChildNode(myNode, oCNodeData.getNodeID(nodeIndex).ToString)
                        TreeViewComponent.Nodes.Add(myNode)
                    End If
                End If
            Next
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
        Finally
            myNode = Nothing
            oCNodeData = Nothing
        End Try
        pagaDataTable = Nothing
    End Sub

End Class

Imports HyDrawCAD2024_Utility
Imports VestLocalization
Imports System.Windows

''' <summary>
''' Dialog that works directly on the caller's Collection objects: adds and renames change the
''' master Collection passed in, and OK refills the selected Collection passed in with the ticked
''' functions.
''' </summary>
Public Class MasterFunctionList

    Private mvarMasterFunctions As Collection
    ''' <summary>
    ''' Load and OK use this without a Nothing check, so callers must pass a Collection for
    ''' SelectFunctions even though it is optional.
    ''' </summary>
    Private mvarSelectedFunctions As Collection

    Private Shared resManager As ResManager

    ''' <summary>
    ''' Must be called before any instance is created, because the constructor uses resManager.
    ''' </summary>
    Public Shared Sub SetResourceManager(ByVal oResourceManager As ResManager)
        resManager = oResourceManager
    End Sub

    Friend ReadOnly Property SelectedFunctions() As Collection
        Get
            Return mvarSelectedFunctions
        End Get
    End Property
    Friend ReadOnly Property MasterFuntions() As Collection
        Get
            Return mvarMasterFunctions
        End Get
    End Property
    Private Sub ButtCancel_Click(sender As Object, e As System.EventArgs) Handles ButtCancel.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' Rebuilds the selection from the ticked items in list order, keyed by InternalName; the keys
    ''' cannot repeat because the list is filled from the keyed master Collection.
    ''' </summary>
    Private Sub ButtOK_Click(sender As Object, e As System.EventArgs) Handles ButtOK.Click
        mvarSelectedFunctions.Clear()
        For Each Item As Object In LbFunctions.CheckedItems

            mvarSelectedFunctions.Add(Item, Item.InternalName)
        Next
        Me.DialogResult = Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub MasterFunctionList_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Add master function list
        Dim i As Integer
        ' The Collection is 1-based, so items are listed in master order, and those whose key is
        ' already in the selection start ticked.
        For i = 1 To mvarMasterFunctions.Count Step 1
            Dim FunctionInfo As SolenoidInfo.SolenoidFunction = CType(mvarMasterFunctions.Item(i), SolenoidInfo.SolenoidFunction)
            If mvarSelectedFunctions.Contains(FunctionInfo.InternalName) Then
                LbFunctions.Items.Add(FunctionInfo, True)
            Else
                LbFunctions.Items.Add(FunctionInfo, False)
            End If
        Next
        ButtOK.Enabled = True

    End Sub

    Private Sub LbFunctions_SelectedIndexChanged(sender As Object, e As EventArgs) Handles LbFunctions.SelectedIndexChanged
        If LbFunctions.SelectedItems.Count > 0 Then
            ' LbFunctions.Text is the display text of the selected item, which gives the Rename
            ' field the current name to edit.
            Me.TxtfuncName.Text = LbFunctions.Text
            ButtModifyFunc.Enabled = True
            ButtOK.Enabled = True
        Else
            Me.TxtfuncName.Text = String.Empty
            ButtModifyFunc.Enabled = False
            ButtOK.Enabled = False
        End If
    End Sub

    Private Sub ButtAddFunc_Click(sender As Object, e As EventArgs) Handles ButtAddFunc.Click
        'Add Function
        Dim str As String = TxtfuncName.Text.Trim
        If str = String.Empty Then Exit Sub

        Dim FunctionInfo As New SolenoidInfo.SolenoidFunction(TxtfuncName.Text.Trim)
        ' An InternalName already in the master list is ignored with no message, and the typed
        ' text stays in the box.
        If Not mvarMasterFunctions.Contains(FunctionInfo.InternalName) Then
            mvarMasterFunctions.Add(FunctionInfo, FunctionInfo.InternalName)
            LbFunctions.Items.Add(FunctionInfo)
            TxtfuncName.Text = String.Empty
        End If
    End Sub
    Private Sub ButtModifyFunc_Click(sender As Object, e As EventArgs) Handles ButtModifyFunc.Click
        ' Only Name changes on the selected object, and this is the same object held in the master
        ' Collection, so the rename reaches the caller.
        If TxtfuncName.Text.Trim = String.Empty Then Exit Sub
        LbFunctions.SelectedItem.Name = TxtfuncName.Text.Trim
        TxtfuncName.Text = String.Empty
        LbFunctions.Refresh()
    End Sub

    Public Sub New(MasterFuntionList As Collection, Optional SelectFunctions As Collection = Nothing)
        MyBase.New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        mvarMasterFunctions = MasterFuntionList
        mvarSelectedFunctions = SelectFunctions
        ' This runs after InitializeComponent because it needs the controls that call creates.
        resManager.UpdateFromResourceFile(Controls, Text)

    End Sub

    Private Sub TxtfuncName_TextChanged(sender As Object, e As EventArgs) Handles TxtfuncName.TextChanged
        If TxtfuncName.Text.Trim = String.Empty Then
            ButtModifyFunc.Enabled = False
            ButtAddFunc.Enabled = False
        End If
        ' The typed text with spaces removed is compared against the master keys. For blank text
        ' these later checks set the final state, leaving Add enabled, and the Add handler then
        ' exits on empty text.
        If Not MasterFuntions.Contains(TxtfuncName.Text.Replace(" ", String.Empty)) Then
            ButtAddFunc.Enabled = True
        Else
            ButtAddFunc.Enabled = False
        End If
        If Not LbFunctions.SelectedItem Is Nothing Then
            ButtModifyFunc.Enabled = True
        Else
            ButtModifyFunc.Enabled = False
        End If
    End Sub

    Private Sub MasterFunctionList_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        CUtility.GetFormLocationAsPerScreen(Me)
    End Sub
End Class

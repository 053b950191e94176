Imports TalvaBex.HomeSymbolLibrary

Imports System.Windows.Forms
Imports VestLocalization
Imports HyDrawCAD2024_Utility.CUtility

Partial Public Class FEditUserMenuItem

    ''' <summary>
    ''' Shared and set through SetResourceManager; it must be set before any instance is built,
    ''' because the constructor uses it to localize the controls.
    ''' </summary>
    Private Shared resManager As ResManager   ' used to get string from Resource '
    Public Shared Sub SetResourceManager(ByVal oResourceManager As ResManager)
        resManager = oResourceManager
    End Sub

    ''' <summary>
    ''' The caller reads this after the dialog closes; it becomes True only after the rename has
    ''' been saved.
    ''' </summary>
    Public IsButtonOKClicked As Boolean

    Dim mvarParentNodeID As Integer
    Dim mvarNodeName As String
    Dim mvarNodeID As Integer
    Dim mvarLibraryName As String


    ''' <summary>
    ''' Tag keeps the original folder name while the text box is edited.
    ''' </summary>
    Public Sub New(ByVal FolderName As String)
        MyBase.New()
        InitializeComponent()
        TextBoxName.Text = FolderName
        TextBoxName.Tag = FolderName

        resManager.UpdateFromResourceFile(Controls, Me.Text)
    End Sub
    Public Property NodeID() As Integer
        Get
            NodeID = mvarNodeID
        End Get
        Set(ByVal Value As Integer)
            mvarNodeID = Value
        End Set
    End Property

    Public Property ParentNodeID() As Integer
        Get
            ParentNodeID = mvarParentNodeID
        End Get
        Set(ByVal Value As Integer)
            mvarParentNodeID = Value
        End Set
    End Property

    ''' <summary>
    ''' Selects which database holds the menu; it must be set before OK is pressed.
    ''' </summary>
    Public WriteOnly Property LibraryName() As String
        Set(ByVal Value As String)
            mvarLibraryName = Value
        End Set
    End Property

    Public Property NodeName() As String
        Get
            NodeName = mvarNodeName
        End Get
        Set(ByVal Value As String)
            mvarNodeName = Value
        End Set
    End Property

    Private Sub ButtonOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonOK.Click
        Dim NewName As String
        Dim connectionstring As String
        Dim DatabasePath As String
        ' Surrounding spaces are trimmed, so a name made only of spaces is rejected as empty.
        NewName = TextBoxName.Text.Trim
        If NewName = "" Then
            MsgBox(resManager.GetString("EnterFolderName"), , Me.Text)
            TextBoxName.Focus()
            Exit Sub
        Else
            connectionstring = String.Empty
            DatabasePath = String.Empty
            Dim oUtil As New HyDrawCAD2024_Utility.CUtility
            ' The match is exact and case-sensitive. Subsystems use a database file under
            ' SubSystemDataPath\MenuData, named by the lookup; other libraries append the path
            ' returned by reference to SymbolLibraryPath.
            If mvarLibraryName = "Subsystems" Then
                Dim DatabaseName As String = GetDatabaseNamebyLibraryName(mvarLibraryName, connectionstring, DatabasePath)
                DatabasePath = "\MenuData\" & DatabaseName
                DatabasePath = oUtil.SubSystemDataPath & DatabasePath
            Else
                GetDatabaseNamebyLibraryName(mvarLibraryName, connectionstring, DatabasePath)
                DatabasePath = oUtil.SymbolLibraryPath & DatabasePath
            End If
            Dim oSymbol As New TalvaBex.SymbolLibraryData(DatabasePath)
            Dim sError As String = String.Empty
            ' Receives the parent and node ids along with the new name; on a match the dialog
            ' stays open so the name can be changed.
            If oSymbol.IsMenuItemExist(mvarParentNodeID, mvarNodeID, NewName) Then
                MsgBox(resManager.GetString("FolderNameAlreadyExists"), , Me.Text)
                IsButtonOKClicked = False
                TextBoxName.Focus()
                oSymbol.Dispose()
                oSymbol = Nothing
            Else
                ' The data object is disposed on every branch; the dialog closes only when the
                ' rename succeeds.
                If Not (oSymbol.EditMenuItem(mvarNodeID, NewName)) Then
                    MsgBox(sError, , Me.Text)
                    IsButtonOKClicked = False
                    oSymbol.Dispose()
                    oSymbol = Nothing
                Else
                    oSymbol.Dispose()
                    oSymbol = Nothing
                    IsButtonOKClicked = True
                    oUtil = Nothing
                    Me.Close()
                End If
            End If
        End If
    End Sub

    Private Sub ButtonCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonCancel.Click
        Me.Close()
    End Sub

    Private Sub FEditUserMenuItem_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        TextBoxName.Select()
    End Sub

    Private Sub TextBoxName_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBoxName.KeyPress
        ' Rejected characters are swallowed at key entry, so they never reach the text box.
        If Not IsValidCharaterForFolderName(e.KeyChar) Then
            e.Handled = True
        End If
    End Sub

    Private Sub FEditUserMenuItem_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        ' Runs on Shown, after the form has its final size, so the location calculation uses real
        ' dimensions.
        GetFormLocationAsPerScreen(Me)
    End Sub
End Class

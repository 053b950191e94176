Imports System.Text
Imports System.Windows.Forms


Public Class FEditUserMenuItem


    ''' <summary>
    ''' Shared by all instances. SetResourceManager must be called before any dialog is constructed,
    ''' because the constructor and ButtonOK_Click both use it.
    ''' </summary>
    Private Shared resManager As VestLocalization.ResManager


    Public Shared Sub SetResourceManager(ByVal oResourceManager As VestLocalization.ResManager)
        resManager = oResourceManager
    End Sub

    Sub New(ByVal FolderName As String)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.TextBoxName.Text = FolderName
        ' Tag holds the name passed in, so the starting value is still available after the user
        ' edits Text.
        Me.TextBoxName.Tag = FolderName
        ' Runs after InitializeComponent so that the controls exist when their text is localized.
        resManager.UpdateFromResourceFile(Me.Controls, Me.Text)


    End Sub
    ''Declare the variables which holds the form level usage
    Public IsButtonOKClicked As Boolean
    ''' <summary>
    ''' The caller sets NodeID, ParentNodeID and LibraryName before showing the dialog.
    ''' ButtonOK_Click uses them for the duplicate check, the update and the database path. Unset
    ''' IDs default to 0.
    ''' </summary>
    Dim mvarParentNodeID As Integer
    Dim mvarNodeName As String
    Dim mvarNodeID As Integer
    Dim mvarLibraryName As String
    ' ''Declare the procedure to get and set the variables value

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
        Set(ByVal value As Integer)

            mvarParentNodeID = value
        End Set
    End Property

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

    Private Sub ButtonOK_Click(ByVal sender As System.Object, _
                               ByVal e As System.EventArgs) Handles ButtonOK.Click

        ' Trimmed, so " Pumps " is saved as "Pumps" and a name of only spaces counts as empty.
        Dim strFolderName As String = Me.TextBoxName.Text.Trim
        Dim strLibraryName As String = String.Empty
        Dim strDatabaseName As String = String.Empty
        Dim strSymbolLibraryPath As String = String.Empty

        If strFolderName = "" Then

            MsgBox(resManager.GetString("EnterFolderName"), MsgBoxStyle.OkOnly, Me.Text)
            Me.TextBoxName.Focus()
            Return
        End If

        Dim oUtility As New HyDrawCAD2024_Utility.CUtility
        'Get the data base Name
        If mvarLibraryName = "Subsystems" Then
            Dim strDatabaseNames As String = GetDatabaseNamebyLibraryName(mvarLibraryName, strLibraryName, _
                     strDatabaseName)
            strDatabaseName = "\MenuData\" + strDatabaseNames

            strSymbolLibraryPath = oUtility.SubSystemDataPath & strDatabaseName
        Else
            GetDatabaseNamebyLibraryName(mvarLibraryName, strLibraryName, _
                        strDatabaseName)

            strSymbolLibraryPath = oUtility.SymbolLibraryPath & strDatabaseName
        End If
        Dim oSymbolLibraryData As New TalvaBex.SymbolLibraryData(strSymbolLibraryPath)
        Try
        Dim strMsg As String = String.Empty
        'Check whether the folder already exists. If that folder already exists, we can not add the same folder name
        If oSymbolLibraryData.IsMenuItemExist(mvarParentNodeID, mvarNodeID, strFolderName) = True Then
            MsgBox(resManager.GetString("FolderNameAlreadyExists"), MsgBoxStyle.OkOnly, Me.Text)
            Me.IsButtonOKClicked = False
            Me.TextBoxName.Focus()
            oSymbolLibraryData.Dispose()
            oSymbolLibraryData = Nothing
            Return
        End If
        ' If the update fails, the dialog stays open with IsButtonOKClicked False.
        If oSymbolLibraryData.EditMenuItem(mvarNodeID, strFolderName) = False Then
            strMsg = "The folder could not be renamed to """ & strFolderName & """."
            MsgBox(strMsg, MsgBoxStyle.OkOnly, Me.Text)
            Me.IsButtonOKClicked = False
            oSymbolLibraryData.Dispose()
            oSymbolLibraryData = Nothing
            Return
        End If
        ''release the object.
        oSymbolLibraryData.Dispose()
        oSymbolLibraryData = Nothing
        Finally
            If oSymbolLibraryData IsNot Nothing Then oSymbolLibraryData.Dispose()
        End Try


        ' Callers read IsButtonOKClicked after the dialog closes to learn whether the rename was
        ' saved. Cancel leaves it at its default False.
        Me.IsButtonOKClicked = True
        oUtility = Nothing
        Me.Close()
    End Sub

    Private Sub ButtonCancel_Click(ByVal sender As System.Object, _
                                   ByVal e As System.EventArgs) Handles ButtonCancel.Click
        Me.Close()
    End Sub

    Private Sub FEditUserMenuItem_Load(ByVal sender As System.Object, _
                                       ByVal e As System.EventArgs) Handles MyBase.Load
        ' Puts the caret in the name box as soon as the dialog opens.
        Me.TextBoxName.Select()
    End Sub

    Private Sub TextBoxName_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBoxName.KeyPress
        ' Setting Handled discards each typed character that IsValidCharaterForFolderName rejects,
        ' so that character never reaches the text box.
        If IsValidCharaterForFolderName(e.KeyChar) = False Then
            e.Handled = True
        End If
    End Sub

    Private Sub FEditUserMenuItem_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        ' Runs after the form is first displayed, so it acts after the designer's CenterParent
        ' placement.
        HyDrawCAD2024_Utility.CUtility.GetFormLocationAsPerScreen(Me)
    End Sub

End Class

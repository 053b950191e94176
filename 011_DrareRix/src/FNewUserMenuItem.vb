Imports TalvaBex
Imports HyDrawCAD2024_Utility

''' <summary>
''' Modal dialog that asks for a folder name and, on OK, inserts it under ParentNodeID in the
''' subsystem menu database, then exposes the new row's ID through NodeID.
''' </summary>
Public Class FNewUserMenuItem
    ''' <summary>
    ''' Shared by all instances, so SetResourceManager must be called before the first New, because
    ''' the constructor reads it without a null check.
    ''' </summary>
    Private Shared resManager As VestLocalization.ResManager

    Public Shared Sub SetResourceManager(ByVal oResourceManager As VestLocalization.ResManager)
        resManager = oResourceManager
    End Sub

    Public Sub New()
        InitializeComponent()
        ' Replaces the captions and the title with localized strings, so it must run after
        ' InitializeComponent has created the controls.
        resManager.UpdateFromResourceFile(Me.Controls, Me.Text)
    End Sub

    Public IsButtonOKClicked As Boolean

    Private mvarParentNodeID As Integer
    Private mvarNodeID As Integer
    Private mvarLibraryName As String

    Public WriteOnly Property LibraryName() As String
        Set(ByVal Value As String)
            mvarLibraryName = Value
        End Set
    End Property

    ''' <summary>
    ''' Stays zero unless OK succeeds, so callers should read it only after the dialog returns
    ''' DialogResult.OK.
    ''' </summary>
    Public ReadOnly Property NodeID() As Integer
        Get
            NodeID = mvarNodeID
        End Get
    End Property

    ''' <summary>
    ''' The caller sets this before showing the dialog, because it scopes both the duplicate-name
    ''' check and the insert.
    ''' </summary>
    Public Property ParentNodeID() As Integer
        Get
            ParentNodeID = mvarParentNodeID
        End Get
        Set(ByVal Value As Integer)
            mvarParentNodeID = Value
        End Set
    End Property

    Private Sub ButtonOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonOK.Click
        Dim sNodeName As String

        ' Trimming makes a name of only spaces count as empty and strips leading and trailing
        ' spaces before the name is stored.
        sNodeName = TextBoxNodeName.Text.Trim

        If (sNodeName = vbNullString) Then
            MsgBox(resManager.GetString("EnterFolderName"), MsgBoxStyle.OkOnly, Me.Text)
            TextBoxNodeName.Focus()
            Exit Sub
        End If

        Dim strDatabaseFileFullPath As String = String.Empty
        Dim strDatabaseFileExtension As String = String.Empty
        Dim strDatabaseFileName As String
        Dim oUtility As CUtility = New CUtility()

        'Database Name based on Library Name
        strDatabaseFileName = GetDatabaseNamebyLibraryName("Subsystems", strDatabaseFileExtension, strDatabaseFileFullPath)
        ' The full path is rebuilt from the returned file name as SubSystemDataPath, then
        ' \MenuData\, then that name.
        strDatabaseFileFullPath = "\MenuData\" & strDatabaseFileName
        strDatabaseFileFullPath = oUtility.SubSystemDataPath & strDatabaseFileFullPath

        'Open the database
        Dim oSubSystemdata As New SymbolLibraryData(strDatabaseFileFullPath)

        Dim strMessage As String = String.Empty

        'Validating the identical node name in a group
        If oSubSystemdata.IsMenuItemExist(mvarParentNodeID, sNodeName) Then
            MsgBox(resManager.GetString("FolderNameAlreadyExistsEnterADifferentName"), MsgBoxStyle.OkOnly, Me.Text)
            TextBoxNodeName.Focus()
            ' The database is disposed before each early exit as well as on success.
            oSubSystemdata.Dispose()
            oSubSystemdata = Nothing
            Exit Sub
        End If

        'Add the new menu item 
        If (Not oSubSystemdata.AddMenuItem(mvarParentNodeID, sNodeName)) Then
            strMessage = "The folder """ & sNodeName & """ could not be added to the menu database."
            MsgBox(strMessage, MsgBoxStyle.OkOnly, Me.Text)
            oSubSystemdata.Dispose()
            oSubSystemdata = Nothing
            Exit Sub
        End If
        ' The new ID is looked up by parent and name, which the duplicate check above makes
        ' unique.
        mvarNodeID = oSubSystemdata.GetMenuItemID(mvarParentNodeID, sNodeName)
        oSubSystemdata.Dispose()
        oSubSystemdata = Nothing

        ' Setting DialogResult to OK tells the caller that NodeID is valid, while Cancel closes
        ' without touching the database.
        MyBase.DialogResult = DialogResult.OK
        MyBase.Close()
    End Sub

    Private Sub ButtonCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonCancel.Click
        Me.Close()
    End Sub

    Private Sub TextBoxNodeName_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBoxNodeName.KeyPress

        If IsValidCharaterForFolderName(e.KeyChar) = False Then
            e.Handled = True
        End If
    End Sub

    Private Function IsValidCharaterForFolderName(ByVal kChar As Char) As Boolean
        ' Letters, digits and whitespace pass at once, and other characters pass only if they
        ' match one of the empty cases below, which fall out of the Select to Return True. For
        ' example, '-' returns True and '/' returns False. Backspace is listed so that editing
        ' still works.
        If (Not Char.IsLetterOrDigit(kChar) And Not Char.IsWhiteSpace(kChar)) Then
            Select Case kChar
                Case "-"c
                Case "."c
                Case "_"c
                Case ChrW(Keys.Back)
                Case "&"c
                Case "("c
                Case ")"c
                Case "["c
                Case "]"c
                Case "{"c
                Case "}"c
                Case Else
                    Return False
            End Select
        End If
        Return True
    End Function

    Private Sub FNewUserMenuItem_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        ' Runs once the form is visible, after the CenterParent placement, so the utility can
        ' reposition it for the current screen.
        CUtility.GetFormLocationAsPerScreen(Me)
    End Sub
End Class

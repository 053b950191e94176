Public Class FNewUserMenuItem
    ''' <summary>
    ''' Shared by every instance of the dialog. SetResourceManager must be called before the first
    ''' dialog is constructed, because the constructor uses it straight away.
    ''' </summary>
    Private Shared resManager As VestLocalization.ResManager
    Public Shared Sub SetResourceManager(ByVal oResourceManager As VestLocalization.ResManager)
        resManager = oResourceManager
    End Sub

    ''' <summary>
    ''' Once the designer has built the controls, their captions and the window title are localized
    ''' through the shared resource manager.
    ''' </summary>
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        resManager.UpdateFromResourceFile(Me.Controls, Me.Text)
    End Sub

    Public IsButtonOKClicked As Boolean
    Private mvarParentNodeID As Integer
    ''' <summary>
    ''' Holds the ID of the folder just created. It stays zero unless the OK handler succeeds, so
    ''' callers should read NodeID only after the dialog returns OK.
    ''' </summary>
    Private mvarNodeID As Integer
    Private mvarLibraryName As String

    ''' <summary>
    ''' Picks which library database receives the folder. The OK handler compares it exactly with
    ''' "Subsystems" to choose the root path.
    ''' </summary>
    Public WriteOnly Property LibraryName() As String
        Set(ByVal value As String)
            mvarLibraryName = value
        End Set
    End Property

    Public ReadOnly Property NodeID() As Integer
        Get
            NodeID = mvarNodeID
        End Get
    End Property


    ''' <summary>
    ''' The new folder is added under this node, and the duplicate check only looks at names under
    ''' the same parent.
    ''' </summary>
    Public Property ParentNodeID() As Integer
        Get
            ParentNodeID = mvarParentNodeID
        End Get
        Set(ByVal Value As Integer)
            mvarParentNodeID = Value
        End Set
    End Property


    Private Sub ButtonOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonOK.Click
        Dim UserInputNodeName As String
        ' Trimming makes a name of only spaces count as empty. For example, "   " becomes "" and
        ' is rejected with the EnterFolderName message.
        UserInputNodeName = TextBoxNodeName.Text.Trim()
        If UserInputNodeName = "" Then
            MsgBox(resManager.GetString("EnterFolderName"), MsgBoxStyle.OkOnly, Me.Text)
            TextBoxNodeName.Focus()
            Exit Sub
        End If

        Dim strErrMsg As String
        Dim sDatabaseName As String
        Dim sDatabasePath As String

        sDatabaseName = String.Empty
        sDatabasePath = String.Empty

        Dim oUtil As New HyDrawCAD2024_Utility.CUtility
        Dim objSymbolData As TalvaBex.SymbolLibraryData
        ' Subsystems libraries are found under the subsystem data path, in a MenuData subfolder
        ' named by the value this call returns. All other libraries append the path filled in by
        ' the call to the symbol library root.
        If mvarLibraryName = "Subsystems" Then
            Dim libraryName As String = GetDatabaseNamebyLibraryName(mvarLibraryName, sDatabaseName, sDatabasePath)
            sDatabasePath = "\MenuData\" & libraryName
            sDatabasePath = oUtil.SubSystemDataPath & sDatabasePath
        Else
            GetDatabaseNamebyLibraryName(mvarLibraryName, sDatabaseName, sDatabasePath)
            sDatabasePath = oUtil.SymbolLibraryPath & sDatabasePath
        End If
        objSymbolData = New TalvaBex.SymbolLibraryData(sDatabasePath)
        strErrMsg = String.Empty

        ' For example, adding "Pumps" under parent 12 when 12 already has a "Pumps" child shows
        ' the message. The data object is then released and the dialog stays open for another
        ' name.
        If objSymbolData.IsMenuItemExist(mvarParentNodeID, UserInputNodeName) Then
            MsgBox(resManager.GetString("FolderNameAlreadyExistsEnterADifferentName"), MsgBoxStyle.OkOnly, Me.Text)
            TextBoxNodeName.Focus()
            objSymbolData.Dispose()
            objSymbolData = Nothing
            Exit Sub
        End If
        If Not objSymbolData.AddMenuItem(mvarParentNodeID, UserInputNodeName) Then
            strErrMsg = "The folder """ & UserInputNodeName & """ could not be added to the library."
            MsgBox(strErrMsg, MsgBoxStyle.OkOnly, Me.Text)
            objSymbolData.Dispose()
            objSymbolData = Nothing
            Exit Sub
        End If

        ' AddMenuItem only reports success, so the new ID is looked up by parent and name. This
        ' relies on the name being unique under the parent, which the check above ensures.
        mvarNodeID = objSymbolData.GetMenuItemID(mvarParentNodeID, UserInputNodeName)

        objSymbolData.Dispose()
        objSymbolData = Nothing
        ' Setting OK lets the caller of ShowDialog tell a saved folder apart from a cancel. Each
        ' failure path exits without setting it.
        Me.DialogResult = DialogResult.OK
        Me.Close()

    End Sub

    ''' <summary>
    ''' The designer gives this button a DialogResult of Cancel, so closing here reports Cancel to
    ''' the caller.
    ''' </summary>
    Private Sub ButtonCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonCancel.Click
        Me.Close()
    End Sub
    Private Sub TextBoxNodeName_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBoxNodeName.KeyPress
        ' Setting Handled drops the keystroke, so a rejected character never reaches the text box.
        If (Not IsValidCharaterForFolderName(e.KeyChar)) Then
            e.Handled = True
        End If
    End Sub
    ''' <summary>
    ''' Returns True for letters, digits, whitespace, backspace and - . _ &amp; ( ) [ ] { }. Any
    ''' other character, such as '/' or '*', returns False.
    ''' </summary>
    Private Function IsValidCharaterForFolderName(ByVal kChar As Char) As Boolean
        If (Not Char.IsLetterOrDigit(kChar) And
            Not Char.IsWhiteSpace(kChar) And
            Not ("-"c = kChar) And
            Not ("."c = kChar) And
            Not ("_"c = kChar) And
            Not (ControlChars.Back = kChar) And
            Not ("&"c = kChar) And
            Not ("("c = kChar) And
            Not (")"c = kChar) And
            Not ("["c = kChar) And
            Not ("]"c = kChar) And
            Not ("{"c = kChar) And
            Not ("}"c = kChar)) Then
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Runs after the form is shown, so the utility's placement takes effect after the CenterParent
    ''' start position has been applied.
    ''' </summary>
    Private Sub FNewUserMenuItem_Shown(sender As Object, e As System.EventArgs) Handles MyBase.Shown
        HyDrawCAD2024_Utility.CUtility.GetFormLocationAsPerScreen(Me)

    End Sub
End Class

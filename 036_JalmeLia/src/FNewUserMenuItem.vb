''' <summary>
''' 036's use of 009's new-folder dialog: a folder added under a leaf folder that holds symbols
''' first gets a child of the leaf's own name, and the leaf's symbols move into it, so that
''' symbols stay only in leaf folders.
''' </summary>
Partial Public Class FNewUserMenuItem
    Public Property ParentNodeName As String = ""
    ''' <summary>Left True unless the caller's parent node has no child nodes.</summary>
    Public Property ChildrenPresent As Boolean = True
    ''' <summary>The symbols the leaf parent held when the folder was added.</summary>
    Public ReadOnly Property SymbolCount As Integer
    ''' <summary>The child that took the leaf parent's symbols.</summary>
    Public ReadOnly Property ParentDuplicateNodeID As Integer

    Private Sub MoveParentSymbols(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        If DialogResult <> DialogResult.OK OrElse ChildrenPresent OrElse mvarParentNodeID <= 0 Then Exit Sub
        Dim oUtil As New HyDrawCAD2024_Utility.CUtility
        Dim sDatabaseName As String = String.Empty, sDatabasePath As String = String.Empty
        If mvarLibraryName = "Subsystems" Then
            sDatabasePath = oUtil.SubSystemDataPath & "\MenuData\" & GetDatabaseNamebyLibraryName(mvarLibraryName, sDatabaseName, sDatabasePath)
        Else
            GetDatabaseNamebyLibraryName(mvarLibraryName, sDatabaseName, sDatabasePath)
            sDatabasePath = oUtil.SymbolLibraryPath & sDatabasePath
        End If
        Using objSymbolData As New TalvaBex.SymbolLibraryData(sDatabasePath)
            Dim oSymbols As DataTable = objSymbolData.GetSymbolListForNodeID(mvarParentNodeID)
            _SymbolCount = If(oSymbols Is Nothing, 0, oSymbols.Rows.Count)
            If _SymbolCount = 0 OrElse TextBoxNodeName.Text = ParentNodeName Then Exit Sub
            If Not objSymbolData.IsMenuItemExist(mvarParentNodeID, ParentNodeName) Then objSymbolData.AddMenuItem(mvarParentNodeID, ParentNodeName)
            _ParentDuplicateNodeID = objSymbolData.GetMenuItemID(mvarParentNodeID, ParentNodeName)
            objSymbolData.UpdateNodeID(_ParentDuplicateNodeID, mvarParentNodeID)
        End Using
    End Sub
End Class

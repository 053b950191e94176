Partial Class LibraryExplorer
    Inherits System.Windows.Forms.UserControl

    Friend WithEvents PanelAdvControlSubSystem As Panel
    Friend WithEvents ToolStripSubSystem As ToolStrip
    Friend WithEvents Btn_AddNewFolder_SubSystem As ToolStripButton
    Friend WithEvents Btn_RenameFolder_SubSystem As ToolStripButton
    Friend WithEvents Btn_DeleteFolder_SubSystem As ToolStripButton
    Friend WithEvents Btn_AddSubSymbol_SubSystem As ToolStripButton
    Friend WithEvents Btn_BuildnewSymbol_SubSystem As ToolStripButton
    Friend WithEvents Btn_EditSymbol_SubSymbol As ToolStripButton
    Friend WithEvents Btn_DeleteSymbol_SubSystem As ToolStripButton
    Friend WithEvents AddNewFolderDrpDownSubSys As ToolStripDropDownButton
    Friend WithEvents tsbAddNewFolderSubSys As ToolStripMenuItem
    Friend WithEvents tsbRenameFolderSubSys As ToolStripMenuItem
    Friend WithEvents tsbDeleteFolderButSubSys As ToolStripMenuItem
    Friend WithEvents AddNewSubSysDrpDown As ToolStripDropDownButton
    Friend WithEvents tsbAddNewSubSys As ToolStripMenuItem
    Friend WithEvents tsbBuildNewSubSys As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As ToolStripSeparator
    Friend WithEvents tsbAddDWGSubSys As ToolStripMenuItem
    Friend WithEvents tsbEditSubSys As ToolStripMenuItem
    Friend WithEvents tsbDeleteSubSys As ToolStripMenuItem
    Friend WithEvents PanelAdvSearchSubsystem As Panel
    Friend WithEvents PictureBoxCloseSubsystem As PictureBox
    Friend WithEvents Label6 As Label
    Friend WithEvents PanelEditControlSubsystem As Panel
    Friend WithEvents LblSubSysSearchColapse As Button
    Friend WithEvents tsbFolderSeperatorSubSystem As ToolStripSeparator
    Friend WithEvents tsbMoveUpFolderSubsystem As ToolStripButton
    Friend WithEvents tsbMoveDownFolderSubsystem As ToolStripButton
    Friend WithEvents Button1 As Button
    Friend WithEvents MoveUpToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents MoveDownToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents MoveUpToolStripMenuItemSubSys As ToolStripMenuItem
    Friend WithEvents MoveDownToolStripMenuItemSubSys As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator2 As ToolStripSeparator
    Friend WithEvents tsbsubsystemseperator As ToolStripSeparator
    Friend WithEvents Panel5 As Panel
    Friend WithEvents GrpPreview As Panel
    Friend WithEvents Panel8 As Panel
    Friend WithEvents Panel13 As Panel
    Friend WithEvents Panel17 As Panel
    Friend WithEvents Btn_CloseEditMode As PictureBox
    Friend WithEvents Panel18 As Panel
    Friend WithEvents Btn_CloseEditorSub As PictureBox
End Class

Partial Class LibraryExplorer
    Inherits System.Windows.Forms.UserControl

    Friend WithEvents PanelTopSearch As System.Windows.Forms.Panel
    Friend WithEvents LblSearch As System.Windows.Forms.Label
    Friend WithEvents PanelSearch As System.Windows.Forms.Panel
    Friend WithEvents PanelInsideAdvanceSearch As Panel
    Friend WithEvents LblParameterTest As Label
    Friend WithEvents TextParameterTest As ComboBox
    Friend WithEvents PanelModelCodeSearch As Panel
    Friend WithEvents ContextMenuStripSubSysModelProp As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ViewModelPropSubSys As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ContextMenuStripSubSys As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents AddNewFolderToolStripMenuItemSubSys As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RenameToolStripMenuItemSubSys As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DeleteToolStripMenuItemSubSys As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ExpandToolStripMenuItemSubSys As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CollapseToolStripMenuItemSubSys As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PanelSubSysModelCode As System.Windows.Forms.Panel
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents CombStackCategory As ComboBox
    Friend WithEvents TxtSubSystemModelCode As TextBox
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents LblSubsysType As System.Windows.Forms.Label
    Friend WithEvents ChkReplaceSymbol As System.Windows.Forms.CheckBox
    Friend WithEvents TreeViewComponent As System.Windows.Forms.TreeView
    Friend WithEvents ImageList3 As System.Windows.Forms.ImageList
    Friend WithEvents LblSearchModel As System.Windows.Forms.Label
    Friend WithEvents SplitContainerLinkedSymbol As System.Windows.Forms.SplitContainer
    Friend WithEvents PanelAvailableLinkedSymbol As System.Windows.Forms.Panel
    Friend WithEvents LblAvLinkedSymbolColapse As System.Windows.Forms.Label
    Friend WithEvents LblAvLinkedData As System.Windows.Forms.Label
    Friend WithEvents PanelAvlSymbols As System.Windows.Forms.Panel
    Friend WithEvents LblAvlSymbolColapse As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents LsSearchedSymbol As HyDrawSymbolListView
    Friend WithEvents PanelReplaceSymbolBottm As System.Windows.Forms.Panel
    Friend WithEvents chkReplaceByModel As System.Windows.Forms.CheckBox
    Friend WithEvents ToolStripSeparatorCompFolder As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ImageList4 As System.Windows.Forms.ImageList
    Friend WithEvents LblSubSysSearchResultColapse As System.Windows.Forms.Label
End Class

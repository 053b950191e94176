Imports HyDrawControls

Partial Class ListsCtl
    Inherits System.Windows.Forms.UserControl

    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    Friend WithEvents PanelLeft As System.Windows.Forms.Panel
    Friend WithEvents PanelBottom As System.Windows.Forms.Panel
    Friend WithEvents TxtFormat As System.Windows.Forms.TextBox
    Friend WithEvents ButtAddFormat As System.Windows.Forms.Button
    Friend WithEvents BtnDeleteFormat As System.Windows.Forms.Button
    Friend WithEvents ButtModifyFormat As System.Windows.Forms.Button
    Friend WithEvents TreeViewListsNode As System.Windows.Forms.TreeView
    Friend WithEvents ActuationListGroup As System.Windows.Forms.GroupBox
    Friend WithEvents ActuationDataGridView As System.Windows.Forms.DataGridView
    Friend WithEvents rBtnActuationListAscending As System.Windows.Forms.RadioButton
    Friend WithEvents rBtnActuationListDescending As System.Windows.Forms.RadioButton
    Friend WithEvents GroupLine3 As GroupLine
    Friend WithEvents GroupLine5 As GroupLine
    Friend WithEvents ActuationListChkUpperCase As System.Windows.Forms.CheckBox
    Friend WithEvents GroupLine6 As GroupLine
    Friend WithEvents ActuationListTextSize As System.Windows.Forms.NumericUpDown
    Public WithEvents Label1 As System.Windows.Forms.Label
    Public WithEvents LblUnit5 As System.Windows.Forms.Label
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents ActuationListMoveUpBtn As System.Windows.Forms.Button
    Friend WithEvents ActuationListMoveDownBtn As System.Windows.Forms.Button
    Friend WithEvents DesignListGroup As System.Windows.Forms.GroupBox
    Friend WithEvents GroupLine37 As GroupLine
    Friend WithEvents DesignNoteChkUpperCase As System.Windows.Forms.CheckBox
    Friend WithEvents GroupLine38 As GroupLine
    Friend WithEvents DesignNoteTextSize As System.Windows.Forms.NumericUpDown
    Public WithEvents Label18 As System.Windows.Forms.Label
    Public WithEvents LblUnit2 As System.Windows.Forms.Label
    Friend WithEvents DesignListDataGridView As System.Windows.Forms.DataGridView
    Friend WithEvents Panel7 As System.Windows.Forms.Panel
    Friend WithEvents DesignNoteMoveUpBtn As System.Windows.Forms.Button
    Friend WithEvents DesignNoteMoveDownBtn As System.Windows.Forms.Button
    Friend WithEvents HoseAssemblyListGroup As System.Windows.Forms.GroupBox
    Friend WithEvents GroupLine28 As GroupLine
    Friend WithEvents HoseAssemblyListChkUpperCase As System.Windows.Forms.CheckBox
    Friend WithEvents GroupLine29 As GroupLine
    Friend WithEvents HoseAssemblyListTextSize As System.Windows.Forms.NumericUpDown
    Public WithEvents Label16 As System.Windows.Forms.Label
    Public WithEvents LblUnit3 As System.Windows.Forms.Label
    Friend WithEvents GroupLine30 As GroupLine
    Friend WithEvents HoseAssemblyListDataGridView As System.Windows.Forms.DataGridView
    Friend WithEvents Panel5 As System.Windows.Forms.Panel
    Friend WithEvents HoseAssemblyListMoveUpBtn As System.Windows.Forms.Button
    Friend WithEvents HoseAssemblyListMoveDownBtn As System.Windows.Forms.Button
    Friend WithEvents HoseAssemblyListAddNewBtn As System.Windows.Forms.Button
    Friend WithEvents HoseAssemblyListDeleteColumnBtn As System.Windows.Forms.Button
    Friend WithEvents PartListGroup As System.Windows.Forms.GroupBox
    Friend WithEvents PartListChkUpperCase As System.Windows.Forms.CheckBox
    Friend WithEvents GroupLine15 As GroupLine
    Friend WithEvents PartListTextSize As System.Windows.Forms.NumericUpDown
End Class

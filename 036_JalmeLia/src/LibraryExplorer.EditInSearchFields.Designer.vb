Partial Class LibraryExplorer
    Inherits System.Windows.Forms.UserControl

    Friend WithEvents Panel20 As Panel
    Friend WithEvents Btn_CloseEditorPort As PictureBox
    Friend WithEvents Panel21 As Panel
    Friend WithEvents PanelEditControlsInSearch As LightBorderPanel
    Friend WithEvents Panel22 As Panel
    Friend WithEvents Btn_CloseEditModeInSearch As PictureBox
    Friend WithEvents ToolStripEditInSearch As ToolStrip
    Friend WithEvents BtnEditSymbolFromSearch As ToolStripButton
    Friend WithEvents BtnDeleteSymbolFromSearch As ToolStripButton
    Friend WithEvents ToolStripSeparator4 As ToolStripSeparator
    Friend WithEvents ToolStripButton9 As ToolStripButton
    Friend WithEvents PanelEditSubsysSearch As Panel
    Friend WithEvents ToolStrip2 As ToolStrip
    Friend WithEvents BtnEditSubsysFromSearch As ToolStripButton
    Friend WithEvents BtnDeleteSubsysFromSearch As ToolStripButton
    Friend WithEvents ToolStripSeparator5 As ToolStripSeparator
    Friend WithEvents BtnAddSubsysFromSearch As ToolStripButton
    Friend WithEvents Panel24 As Panel
    Friend WithEvents Btn_CloseEditorSubSearch As PictureBox
    Friend WithEvents Panel27 As Panel
    Friend WithEvents SplitContainerPort As SplitContainer
    Friend WithEvents Panel2 As Panel
    Friend WithEvents PanelGrpTop As Panel
    Friend WithEvents PanelGrpBottom As Panel
    Friend WithEvents DGVBaseModels As SafeDataGridView
    Friend WithEvents DGVLinkedSymbol As SafeDataGridView
    Friend WithEvents PanelClearData As Panel
    Friend WithEvents butPortDataclear As Button
    Friend WithEvents ChkClearData As CheckBox
    Friend WithEvents Panel3 As Panel
    Friend WithEvents LblNoSymbol As Label
    Friend WithEvents TxtPortName As TextBox
    Friend WithEvents PanelManufaturerDropDown As Panel
    Friend WithEvents Label4 As Label
    Friend WithEvents ComLibrary As ComboBox
    Friend WithEvents Panel11 As Panel
    Friend WithEvents LblSerachColapse As Button
    Friend WithEvents PanelOEM As Panel
    Friend WithEvents RbtOEM As RadioButton
    Friend WithEvents PanelFPT As Panel
    Friend WithEvents rbVESTOnlineData As RadioButton
    Friend WithEvents rbLocalComponentData As RadioButton
    Friend WithEvents PanelModelCode As Panel
End Class

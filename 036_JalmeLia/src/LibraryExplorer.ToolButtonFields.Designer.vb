Partial Class LibraryExplorer
    Inherits System.Windows.Forms.UserControl

    Friend WithEvents DGVSubSystem As DataGridView
    Friend WithEvents LblSubsysNodata As Label
    Friend WithEvents Btn_AddNewFolder_Component As ToolStripButton
    Friend WithEvents Btn_RenameFolder_Component As ToolStripButton
    Friend WithEvents Btn_DeleteFolder_Component As ToolStripButton
    Friend WithEvents Btn_BuildNewSymbol_Component As ToolStripButton
    Friend WithEvents Btn_EditSymbol_Component As ToolStripButton
    Friend WithEvents Btn_DeleteSymbol_Component As ToolStripButton
    Friend WithEvents Btn_AddPort As ToolStripButton
    Friend WithEvents Btn_BuildNewPort As ToolStripButton
    Friend WithEvents Btn_EditPort As ToolStripButton
    Friend WithEvents Btn_DeletePort As ToolStripButton
    Friend WithEvents TextParameter1Com As ComboBox
    Friend WithEvents CombStackManufacturer As VESTCheckComboBox.CheckedComboBox
    Friend WithEvents PanelSubsystemTop As Panel
    Friend WithEvents PanelSubsystemSearchCriteria As Panel
    Friend WithEvents LblStackParameterTest As Label
    Friend WithEvents ComboBox1 As ComboBox
    Friend WithEvents ToolTip2 As ToolTip
    Friend WithEvents BtnViewDatatSheet As Button
    Friend WithEvents BtnViewModelProp As Button
    Friend WithEvents BtnSearchModelCode As Button
    Friend WithEvents BtnBack As Button
    Friend WithEvents PictureBoxClrSymbolSearch As PictureBox
    Friend WithEvents PanelLSMenuView As Panel
    Friend WithEvents PanelReplaceChk As Panel
    Friend WithEvents PanelAdvSearch As Panel
    Friend WithEvents BlbAdvSearch As Label
    Friend WithEvents PictureBox2 As PictureBox
    Friend WithEvents ToolStrip1 As ToolStrip
    Friend WithEvents BtnEditMode As ToolStripButton
    Friend WithEvents EditImageList As ImageList
    Friend WithEvents tsbMoveUp As ToolStripButton
    Friend WithEvents tsbMoveDown As ToolStripButton
    Friend WithEvents tsbFolderSeperator As ToolStripSeparator
    Friend WithEvents tsbSymbolSeperator As ToolStripSeparator
    Friend WithEvents Panel1 As Panel
    Friend WithEvents Panel12 As Panel
    Friend WithEvents BtnShowLinkedModel As Button
    Friend WithEvents PanelEditControls As LightBorderPanel
    Friend WithEvents Btn_AddSymbol As ToolStripButton
End Class

Partial Class ListsCtl
    Inherits System.Windows.Forms.UserControl

    Friend WithEvents GrpLineHoseConnectorDirection As HyDrawControls.GroupLine
    Friend WithEvents rBtnHoseConnectorPropertyUnit As System.Windows.Forms.RadioButton
    Friend WithEvents rBtnHoseConnectorHeaderUnit As System.Windows.Forms.RadioButton
    Friend WithEvents HoseConnectorDataGridColumnView As DataGridView
    Friend WithEvents DataGridViewTextBoxColumn25 As DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn26 As DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn27 As DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn28 As DataGridViewTextBoxColumn
    Friend WithEvents GrpLineHoseConnectorHeading As HyDrawControls.GroupLine
    Friend WithEvents HoseConnectorChkUpperCase As CheckBox
    Friend WithEvents GrpLineHoseConnectorText As HyDrawControls.GroupLine
    Friend WithEvents HoseConnectorTextSize As NumericUpDown
    Public WithEvents LblHoseConnectorSize As Label
    Public WithEvents LblHoseConnectorUnit As Label
    Friend WithEvents GrpLineHoseConnectorUnits As HyDrawControls.GroupLine
    Friend WithEvents HoseConnectorPanel As Panel
    Friend WithEvents HoseConnectorMoveUpBtn As Button
    Friend WithEvents HoseConnectorMoveDownBtn As Button
    Friend WithEvents HoseConnectorAddNewBtn As Button
    Friend WithEvents HoseConnectorDeleteColumnBtn As Button
    Friend WithEvents PortListGroup As GroupBox
    Friend WithEvents HeadingCtlPort As HeadingControl
    Friend WithEvents Panel8 As Panel
    Friend WithEvents rBtnPortListAscending As RadioButton
    Friend WithEvents rBtnPortListDescending As RadioButton
    Friend WithEvents GroupLine1 As HyDrawControls.GroupLine
    Friend WithEvents rBtnPortListPropertyUnit As RadioButton
    Friend WithEvents rBtnPortListHeaderUnit As RadioButton
    Friend WithEvents GroupLine23 As HyDrawControls.GroupLine
    Friend WithEvents PortListChkUpperCase As CheckBox
    Friend WithEvents GroupLine24 As HyDrawControls.GroupLine
    Friend WithEvents PortListTextSize As NumericUpDown
    Public WithEvents Label11 As Label
    Public WithEvents LblUnit4 As Label
    Friend WithEvents GroupLine25 As HyDrawControls.GroupLine
    Friend WithEvents PortListDataGridView As DataGridView
    Friend WithEvents DataGridViewTextBoxColumn10 As DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn11 As DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn12 As DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn13 As DataGridViewTextBoxColumn
    Friend WithEvents Panel4 As Panel
    Friend WithEvents PortListMoveUpBtn As Button
    Friend WithEvents PortListMoveDownBtn As Button
    Friend WithEvents PortListAddNewBtn As Button
    Friend WithEvents PortListDeleteColumnBtn As Button
    Friend WithEvents Panel11 As Panel
    Protected Friend WithEvents Part_RbtnHeaderDown As RadioButton
    Protected Friend WithEvents Part_RbtnHeaderUp As RadioButton
    Friend WithEvents Part_RbtnNoHeader As RadioButton
    Friend WithEvents Panel12 As Panel
    Friend WithEvents Port_RbtnNoHeader As RadioButton
    Protected Friend WithEvents Port_RbtnHeaderDown As RadioButton
End Class

''' <summary>
''' Second page of the import and export wizard: the version to export (CmbSelectVer) or the file to
''' import (TbxFilePath, Btnbrowse), and the sections to take. RbExport keeps the chosen mode.
''' Choosing a version or a file enables the sections, and Export or Import is enabled while at
''' least one section is checked.
''' </summary>
Public Class UCimportExport
    Inherits System.Windows.Forms.UserControl

    Friend WithEvents LblSave As System.Windows.Forms.Label
    Friend WithEvents LblVersion As System.Windows.Forms.Label
    Friend WithEvents LblSelectFile As System.Windows.Forms.Label
    ''' <summary>
    ''' CmbSelectVer and TbxFilePath are placed at the same point (70, 28), as are LblVersion and
    ''' LblSelectFile at (6, 32), so each pair overlaps.
    ''' </summary>
    Friend WithEvents CmbSelectVer As System.Windows.Forms.ComboBox
    Friend WithEvents TbxFilePath As System.Windows.Forms.TextBox
    Friend WithEvents Btnbrowse As System.Windows.Forms.Button
    Friend WithEvents RbExport As System.Windows.Forms.RadioButton
    Friend WithEvents ChkCommnApp As System.Windows.Forms.CheckBox
    Friend WithEvents ChkMachiningDrawing As System.Windows.Forms.CheckBox
    Friend WithEvents ChkMachiningChart As System.Windows.Forms.CheckBox
    Friend WithEvents ChkMachiningCallout As System.Windows.Forms.CheckBox

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        Me.LblSave = New System.Windows.Forms.Label()
        Me.LblVersion = New System.Windows.Forms.Label()
        Me.LblSelectFile = New System.Windows.Forms.Label()
        Me.CmbSelectVer = New System.Windows.Forms.ComboBox()
        Me.TbxFilePath = New System.Windows.Forms.TextBox()
        Me.Btnbrowse = New System.Windows.Forms.Button()
        Me.RbExport = New System.Windows.Forms.RadioButton()
        Me.ChkCommnApp = New System.Windows.Forms.CheckBox()
        Me.ChkMachiningDrawing = New System.Windows.Forms.CheckBox()
        Me.ChkMachiningChart = New System.Windows.Forms.CheckBox()
        Me.ChkMachiningCallout = New System.Windows.Forms.CheckBox()
        Me.SuspendLayout()
        Me.LblSave.AutoSize = True
        Me.LblSave.Location = New System.Drawing.Point(6, 6)
        Me.LblSave.Name = "LblSave"
        Me.LblSave.Text = "Export Settings for :"
        Me.LblVersion.AutoSize = True
        Me.LblVersion.Location = New System.Drawing.Point(6, 32)
        Me.LblVersion.Name = "LblVersion"
        Me.LblVersion.Text = "Version :"
        Me.LblSelectFile.AutoSize = True
        Me.LblSelectFile.Location = New System.Drawing.Point(6, 32)
        Me.LblSelectFile.Name = "LblSelectFile"
        Me.LblSelectFile.Text = "File :"
        Me.CmbSelectVer.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CmbSelectVer.Location = New System.Drawing.Point(70, 28)
        Me.CmbSelectVer.Name = "CmbSelectVer"
        Me.CmbSelectVer.Size = New System.Drawing.Size(270, 21)
        Me.CmbSelectVer.TabIndex = 0
        Me.TbxFilePath.Location = New System.Drawing.Point(70, 28)
        Me.TbxFilePath.Name = "TbxFilePath"
        Me.TbxFilePath.ReadOnly = True
        Me.TbxFilePath.Size = New System.Drawing.Size(240, 20)
        Me.TbxFilePath.TabIndex = 1
        Me.Btnbrowse.Location = New System.Drawing.Point(314, 27)
        Me.Btnbrowse.Name = "Btnbrowse"
        Me.Btnbrowse.Size = New System.Drawing.Size(28, 22)
        Me.Btnbrowse.TabIndex = 2
        Me.Btnbrowse.Text = "..."
        Me.RbExport.Name = "RbExport"
        Me.RbExport.Visible = False
        Me.ChkCommnApp.AutoSize = True
        Me.ChkCommnApp.Location = New System.Drawing.Point(9, 60)
        Me.ChkCommnApp.Name = "ChkCommnApp"
        Me.ChkCommnApp.TabIndex = 3
        Me.ChkCommnApp.Text = "Common Application Settings"
        Me.ChkMachiningDrawing.AutoSize = True
        Me.ChkMachiningDrawing.Location = New System.Drawing.Point(9, 83)
        Me.ChkMachiningDrawing.Name = "ChkMachiningDrawing"
        Me.ChkMachiningDrawing.TabIndex = 4
        Me.ChkMachiningDrawing.Text = "Machining Drawing Settings"
        Me.ChkMachiningChart.AutoSize = True
        Me.ChkMachiningChart.Location = New System.Drawing.Point(9, 106)
        Me.ChkMachiningChart.Name = "ChkMachiningChart"
        Me.ChkMachiningChart.TabIndex = 5
        Me.ChkMachiningChart.Text = "Machining Chart Settings"
        Me.ChkMachiningCallout.AutoSize = True
        Me.ChkMachiningCallout.Location = New System.Drawing.Point(190, 60)
        Me.ChkMachiningCallout.Name = "ChkMachiningCallout"
        Me.ChkMachiningCallout.TabIndex = 6
        Me.ChkMachiningCallout.Text = "Machining Callout Settings"
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.LblSave, Me.LblVersion, Me.LblSelectFile, Me.CmbSelectVer, Me.TbxFilePath, Me.Btnbrowse, Me.RbExport, Me.ChkCommnApp, Me.ChkMachiningDrawing, Me.ChkMachiningChart, Me.ChkMachiningCallout})
        Me.Name = "UCimportExport"
        Me.Size = New System.Drawing.Size(353, 141)
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    ''' <summary>
    ''' Looked up from ParentForm on every read, it is Nothing until the control sits on a
    ''' FrmSelectImportExport, and each handler then does nothing.
    ''' </summary>
    Private ReadOnly Property Wizard As FrmSelectImportExport
        Get
            Return TryCast(ParentForm, FrmSelectImportExport)
        End Get
    End Property

    Private Sub Btnbrowse_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Btnbrowse.Click
        If Wizard Is Nothing Then Exit Sub
        Dim strFile As String = Wizard.GetFileName("Select Settings File", False)
        ' An empty name leaves the current path and the section state as they were.
        If strFile <> String.Empty Then
            TbxFilePath.Text = strFile
            ' The sections are enabled only after a file name has been put in the box.
            Wizard.EnableCheckBox()
        End If
    End Sub

    Private Sub CmbSelectVer_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles CmbSelectVer.SelectedIndexChanged
        ' SelectedIndex is -1 when nothing is chosen, and that enables nothing.
        If Wizard IsNot Nothing AndAlso CmbSelectVer.SelectedIndex >= 0 Then Wizard.EnableCheckBox()
    End Sub

    Private Sub Chk_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ChkCommnApp.CheckedChanged, ChkMachiningDrawing.CheckedChanged, ChkMachiningChart.CheckedChanged, ChkMachiningCallout.CheckedChanged
        If Wizard Is Nothing Then Exit Sub
        ' Unchecking the last checked section disables CmdOk again, and checking any one enables
        ' it.
        Wizard.CmdOk.Enabled = ChkCommnApp.Checked Or ChkMachiningDrawing.Checked Or ChkMachiningChart.Checked Or ChkMachiningCallout.Checked
    End Sub
End Class

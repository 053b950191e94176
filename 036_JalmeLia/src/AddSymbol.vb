Imports System
Imports System.Runtime
Imports System.Collections
Imports System.Data.OleDb
Imports System.Windows.Forms
Imports System.ComponentModel
Imports System.Drawing
Imports System.Text
Imports System.Runtime.InteropServices.Marshal
Imports Microsoft.VisualBasic
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Runtime
Imports TalvaBex
Imports System.Security
Imports System.Windows
Imports Autodesk.AutoCAD.Internal

<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class AddSymbol
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            ' Managed components are released only on the disposing path, while the Finally block
            ' makes sure the base form is always disposed, even if that cleanup throws.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.ChkInsertionPoint = New System.Windows.Forms.CheckBox()
        Me.ComboCompType = New System.Windows.Forms.ComboBox()
        Me.ComboSymbolType = New System.Windows.Forms.ComboBox()
        Me.chkSelectAll = New System.Windows.Forms.CheckBox()
        Me.LabelCompType = New System.Windows.Forms.Label()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdOk = New System.Windows.Forms.Button()
        Me.LblAppType = New System.Windows.Forms.Label()
        Me.ChkConvert = New System.Windows.Forms.CheckBox()
        Me.SuspendLayout()
        '
        'ChkInsertionPoint
        '
        Me.ChkInsertionPoint.AccessibleName = "ChkInsertionPoint"
        Me.ChkInsertionPoint.AutoSize = True
        Me.ChkInsertionPoint.Location = New System.Drawing.Point(242, 102)
        Me.ChkInsertionPoint.Name = "ChkInsertionPoint"
        Me.ChkInsertionPoint.Size = New System.Drawing.Size(131, 17)
        Me.ChkInsertionPoint.TabIndex = 29
        Me.ChkInsertionPoint.Text = "Specify Insertion Point"
        Me.ChkInsertionPoint.UseVisualStyleBackColor = True
        '
        'ComboCompType
        '
        Me.ComboCompType.AccessibleName = "ComboCompType"
        Me.ComboCompType.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ComboCompType.BackColor = System.Drawing.SystemColors.Window
        Me.ComboCompType.Cursor = System.Windows.Forms.Cursors.Default
        Me.ComboCompType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboCompType.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ComboCompType.ForeColor = System.Drawing.SystemColors.WindowText
        Me.ComboCompType.Location = New System.Drawing.Point(10, 73)
        Me.ComboCompType.Name = "ComboCompType"
        Me.ComboCompType.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ComboCompType.Size = New System.Drawing.Size(385, 21)
        Me.ComboCompType.TabIndex = 22
        '
        'ComboSymbolType
        '
        Me.ComboSymbolType.AccessibleName = "ComboSymbolType"
        Me.ComboSymbolType.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ComboSymbolType.BackColor = System.Drawing.SystemColors.Window
        Me.ComboSymbolType.Cursor = System.Windows.Forms.Cursors.Default
        Me.ComboSymbolType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboSymbolType.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ComboSymbolType.ForeColor = System.Drawing.SystemColors.WindowText
        Me.ComboSymbolType.Location = New System.Drawing.Point(10, 26)
        Me.ComboSymbolType.Name = "ComboSymbolType"
        Me.ComboSymbolType.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ComboSymbolType.Size = New System.Drawing.Size(385, 21)
        Me.ComboSymbolType.TabIndex = 21
        '
        'chkSelectAll
        '
        Me.chkSelectAll.AccessibleName = "chkSelectAll"
        Me.chkSelectAll.AutoSize = True
        Me.chkSelectAll.BackColor = System.Drawing.SystemColors.Control
        Me.chkSelectAll.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkSelectAll.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkSelectAll.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkSelectAll.Location = New System.Drawing.Point(13, 127)
        Me.chkSelectAll.Name = "chkSelectAll"
        Me.chkSelectAll.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkSelectAll.Size = New System.Drawing.Size(70, 17)
        Me.chkSelectAll.TabIndex = 20
        Me.chkSelectAll.Text = "Select All"
        Me.chkSelectAll.UseVisualStyleBackColor = False
        Me.chkSelectAll.Visible = False
        '
        'LabelCompType
        '
        Me.LabelCompType.AccessibleName = "LabelCompType"
        Me.LabelCompType.AutoSize = True
        Me.LabelCompType.BackColor = System.Drawing.SystemColors.Control
        Me.LabelCompType.Cursor = System.Windows.Forms.Cursors.Default
        Me.LabelCompType.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelCompType.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LabelCompType.Location = New System.Drawing.Point(5, 55)
        Me.LabelCompType.Name = "LabelCompType"
        Me.LabelCompType.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LabelCompType.Size = New System.Drawing.Size(84, 13)
        Me.LabelCompType.TabIndex = 25
        Me.LabelCompType.Text = "Component type"
        Me.LabelCompType.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'cmdCancel
        '
        Me.cmdCancel.AccessibleName = "cmdCancel"
        Me.cmdCancel.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.cmdCancel.BackColor = System.Drawing.SystemColors.Control
        Me.cmdCancel.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdCancel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdCancel.Location = New System.Drawing.Point(321, 130)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdCancel.Size = New System.Drawing.Size(75, 25)
        Me.cmdCancel.TabIndex = 27
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'cmdOk
        '
        Me.cmdOk.AccessibleName = "cmdOk"
        Me.cmdOk.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.cmdOk.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOk.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdOk.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdOk.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdOk.Location = New System.Drawing.Point(241, 130)
        Me.cmdOk.Name = "cmdOk"
        Me.cmdOk.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdOk.Size = New System.Drawing.Size(75, 25)
        Me.cmdOk.TabIndex = 26
        Me.cmdOk.Text = "OK"
        Me.cmdOk.UseMnemonic = False
        Me.cmdOk.UseVisualStyleBackColor = True
        '
        'LblAppType
        '
        Me.LblAppType.AccessibleName = "LblAppType"
        Me.LblAppType.AutoSize = True
        Me.LblAppType.BackColor = System.Drawing.SystemColors.Control
        Me.LblAppType.Cursor = System.Windows.Forms.Cursors.Default
        Me.LblAppType.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblAppType.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LblAppType.Location = New System.Drawing.Point(7, 8)
        Me.LblAppType.Name = "LblAppType"
        Me.LblAppType.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LblAppType.Size = New System.Drawing.Size(82, 13)
        Me.LblAppType.TabIndex = 30
        Me.LblAppType.Text = "Application type"
        Me.LblAppType.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'ChkConvert
        '
        Me.ChkConvert.AccessibleName = "ChkConvert"
        Me.ChkConvert.AutoSize = True
        Me.ChkConvert.Location = New System.Drawing.Point(10, 102)
        Me.ChkConvert.Name = "ChkConvert"
        Me.ChkConvert.Size = New System.Drawing.Size(112, 17)
        Me.ChkConvert.TabIndex = 31
        Me.ChkConvert.Text = "Convert to Symbol"
        Me.ChkConvert.UseVisualStyleBackColor = True
        '
        'AddSymbol
        '
        Me.AccessibleName = "AddSymbol"
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(405, 164)
        Me.Controls.Add(Me.ChkConvert)
        Me.Controls.Add(Me.LblAppType)
        Me.Controls.Add(Me.ChkInsertionPoint)
        Me.Controls.Add(Me.ComboCompType)
        Me.Controls.Add(Me.ComboSymbolType)
        Me.Controls.Add(Me.chkSelectAll)
        Me.Controls.Add(Me.LabelCompType)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOk)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.MaximizeBox = False
        Me.MaximumSize = New System.Drawing.Size(421, 203)
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(421, 203)
        Me.Name = "AddSymbol"
        Me.ShowInTaskbar = False
        Me.Text = "Add Symbol"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ChkInsertionPoint As System.Windows.Forms.CheckBox
    Public WithEvents ComboCompType As System.Windows.Forms.ComboBox
    Public WithEvents ComboSymbolType As System.Windows.Forms.ComboBox
    Public WithEvents chkSelectAll As System.Windows.Forms.CheckBox
    Public WithEvents LabelCompType As System.Windows.Forms.Label
    Public WithEvents cmdCancel As System.Windows.Forms.Button
    Public WithEvents cmdOk As System.Windows.Forms.Button
    Public WithEvents LblAppType As System.Windows.Forms.Label
    Friend WithEvents ChkConvert As CheckBox

    ''' <summary>
    ''' Shared across every AddSymbol instance, so it is one flag for the whole process, not one per
    ''' dialog.
    ''' </summary>
    Public Shared IsProcessing As Boolean = False
    Public Shared Event UpdateImageinLE As UpdateImageinLEEventHandler
    Private resManager As VestLocalization.ResManager
    Private oActiveDocument As Document
    Private oDocsManager As Autodesk.AutoCAD.ApplicationServices.DocumentCollection
    Private oSymbolProperty As ObvaRia.SymbolProperty
    Private NewItemIdposition As Point3d
    Friend Shared myInstance As AddSymbol

    ' Boolean expression to decide subsystem symbol insertion
    Private SelectedEntities As ObjectId()
    ''' <summary>
    ''' Fills the application list and restores the saved check box states, which are kept
    ''' separately for symbols and subsystems. resManager must already be set before the form loads,
    ''' because both this handler and the selection handler read from it.
    ''' </summary>
    Private Sub AddSymbol_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim dtApplication As DataTable
        Dim oJalnoVikGenData As HyDrawGenData

        oJalnoVikGenData = New HyDrawGenData
        ' The table is fully read and the data object disposed before the combo is filled, so the
        ' loop below only uses the returned DataTable's first column.
        dtApplication = oJalnoVikGenData.GetApplications
        oJalnoVikGenData.Dispose()
        oJalnoVikGenData = Nothing
        ComboSymbolType.Items.Clear()

        For i As Integer = 0 To dtApplication.Rows.Count - 1
            ComboSymbolType.Items.Add(dtApplication.Rows(i)(0))
        Next

        ' Setting the index raises ComboSymbolType_SelectedIndexChanged at once, so the component
        ' list is filled before the check boxes and captions below are set. There must be at least
        ' one application row: on an empty list, index 0 is out of range and throws.
        ComboSymbolType.SelectedIndex = 0
        Me.Visible = True

        ' Subsystems and symbols each have their own settings for Select All, insertion point and
        ' conversion, so changing one mode's choice leaves the other's untouched.
        If Me.IsSubsystem = True Then
            chkSelectAll.Checked = My.Settings.SelectAllSubsystem
            ChkInsertionPoint.Checked = My.Settings.InsertionPointSubsystem
            ChkConvert.Checked = My.Settings.ConvertToSubsystem
            Me.Text = resManager.GetString("AddSubsystemSymbol")
            LabelCompType.Text = resManager.GetString("SubSystemType")
        Else
            chkSelectAll.Checked = My.Settings.SelectAllSymbol
            ChkInsertionPoint.Checked = My.Settings.InsertionPointSymbol
            ChkConvert.Checked = My.Settings.ConvertToSymbol
            Me.Text = resManager.GetString("AddSymbol")
            LabelCompType.Text = resManager.GetString("ComponentType")
        End If
        Utils.SetFocusToDwgView()

    End Sub

    ''' <summary>
    ''' Rebuilds the component type list each time the application changes. It looks up the
    ''' application's ID by its display name, then reads the type names from column 1 of the
    ''' returned table. Subsystems and symbols use different queries with opposite flags.
    ''' </summary>
    Private Sub ComboSymbolType_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboSymbolType.SelectedIndexChanged

        Dim oDt As DataTable
        Dim oComponent As ComponentData
        Dim oJalnoVikGenData As HyDrawGenData
        Dim AppID As Integer

        oComponent = New ComponentData
        ' Clearing also drops the old selection, so ComboCompType.Text reads empty until one of
        ' the assignments below matches an item.
        ComboCompType.Items.Clear()
        oJalnoVikGenData = New HyDrawGenData
        AppID = oJalnoVikGenData.GetApplicationID(ComboSymbolType.SelectedItem.ToString())
        oJalnoVikGenData.Dispose()
        oJalnoVikGenData = Nothing
        If IsSubsystem = True Then
            oDt = oComponent.GetComponentTypes(AppID, True)
        Else
            oDt = oComponent.GetComponentTypesWithSymbol(AppID, False)
        End If
        oComponent.Dispose()
        oComponent = Nothing
        ' "None" is always inserted first, so index 0 is the fallback used at the end of this
        ' handler.
        ComboCompType.Items.Add(resManager.GetString("None"))
        For i As Integer = 0 To oDt.Rows.Count - 1
            ComboCompType.Items.Add(oDt.Rows(i)(1))
        Next

        If IsSubsystem = True Then
            ' When the explorer is filtered on the all-types entry, the last saved subsystem type
            ' is restored; otherwise the explorer's current type wins. For example, an explorer
            ' type of "Pumps" preselects "Pumps" if that name is in the list. Only the explorer
            ' value is trimmed before the comparison.
            If LibraryExplorer.ComponentTypeSubSystem.Trim() = resManager.GetString("AllComponentTypes") Then
                If My.Settings.SubsystemType = "" Then
                    ComboCompType.Text = resManager.GetString("None")
                Else
                    ComboCompType.Text = My.Settings.SubsystemType
                End If
            Else
                ComboCompType.Text = LibraryExplorer.ComponentTypeSubSystem
            End If
        Else
            ' Same choice as the subsystem branch, but it uses the symbol filter and the symbol
            ' setting. An empty saved setting means no earlier choice, so "None" is picked.
            If LibraryExplorer.ComponentTypeSymbol.Trim() = resManager.GetString("AllComponentTypes") Then
                If My.Settings.ComponentType = "" Then
                    ComboCompType.Text = resManager.GetString("None")
                Else
                    ComboCompType.Text = My.Settings.ComponentType
                End If
            Else
                ComboCompType.Text = LibraryExplorer.ComponentTypeSymbol
            End If
        End If
        ' Because the combo is a DropDownList, setting Text to a name that is not in the list
        ' selects nothing. Text then stays empty, and this falls back to item 0, the "None" entry.
        If ComboCompType.Text = "" Then
            ComboCompType.Text = CStr(ComboCompType.Items(0))

        End If

    End Sub

End Class

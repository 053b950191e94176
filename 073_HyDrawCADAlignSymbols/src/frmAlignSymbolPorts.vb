Imports System.Windows.Forms
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports HyDrawCAD2024_Utility
Imports VestLocalization

''' <summary>
''' Lets the user choose horizontal or vertical alignment, then moves one symbol so that its port
''' lines up with a port on another symbol.
''' </summary>
Public Class frmAlignSymbolPorts

    ''' <summary>
    ''' These four IDs are only stored here and passed on when OK is clicked; the constructor takes
    ''' the "with" pair first, but the alignment call takes the "move" pair first.
    ''' </summary>
    Private withPortObjID As ObjectId
    Private MovePortObjID As ObjectId
    Private withSymbolObjID As ObjectId
    Private MoveSymbolObjID As ObjectId
    Private Const SelectedColor As Integer = &H69D5F9 'Color to highlight selected option
    ''' <summary>
    ''' Shared across instances, so SetResourceManager must run before any form is constructed, or
    ''' the localization call in the constructor has nothing to work with.
    ''' </summary>
    Private Shared resManager As ResManager

    Shared Sub SetResourceManager(ByVal oResourceManager As VestLocalization.ResManager)
        resManager = oResourceManager
    End Sub

    Public Sub New(ByVal WithSymbolID As ObjectId, ByVal WithPortID As ObjectId, ByVal MoveSymbolID As ObjectId, ByVal MovePortID As ObjectId)
        InitializeComponent()
        withPortObjID = WithPortID
        MovePortObjID = MovePortID
        withSymbolObjID = WithSymbolID
        MoveSymbolObjID = MoveSymbolID

        ' Runs after InitializeComponent so that the controls it relabels already exist.
        resManager.UpdateFromResourceFile(Me.Controls, Me.Text)
    End Sub

    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
        Me.Close()
    End Sub

    Private Sub cmdSave_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdSave.Click
        ' Horizontal when that option is checked, otherwise vertical; OK starts disabled, so it
        ' can only be clicked once one option has been picked.
        AlignSymbols.AlignSymbolsByPort(Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument, MoveSymbolObjID, MovePortObjID, withSymbolObjID, withPortObjID, Me.optHorizontal.Checked)
        Me.Close()
    End Sub


    Private Sub optHorizontal_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optHorizontal.CheckedChanged
        ' Switching options fires both handlers, one unchecking and one checking, so each handler
        ' restores or highlights only its own button.
        cmdSave.Enabled = True
        If optHorizontal.Checked = True Then
            optHorizontal.BackColor = System.Drawing.ColorTranslator.FromOle(SelectedColor)
        Else
            optHorizontal.BackColor = System.Drawing.SystemColors.Control
            optHorizontal.UseVisualStyleBackColor = True
        End If
    End Sub

    Private Sub optVertical_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optVertical.CheckedChanged
        cmdSave.Enabled = True
        If optVertical.Checked = True Then
            optVertical.BackColor = System.Drawing.ColorTranslator.FromOle(SelectedColor)
        Else
            optVertical.BackColor = System.Drawing.SystemColors.Control
            optVertical.UseVisualStyleBackColor = True
        End If
    End Sub

    Private Sub frmAlign_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.cmdSave.Enabled = False
    End Sub

    Private Sub frmAlignSymbolPorts_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown
        ' Runs on Shown rather than Load, so the form is placed once it is about to be visible.
        CUtility.GetFormLocationAsPerScreen(Me)
    End Sub
End Class

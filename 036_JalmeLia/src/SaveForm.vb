Imports System.Drawing.Drawing2D
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports VestLocalization
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.Windows
Imports Autodesk.AutoCAD.Windows.Data
Imports System.Runtime.InteropServices
Imports Autodesk.AutoCAD.EditorInput
Imports System.Resources
Imports System.Drawing.Text
Imports Vest.Utility.TypeCast
Imports Vest.Utility.Commands
Imports System.Xml.Serialization

''' <summary>
''' Confirmation dialog whose wording is chosen once in the constructor; callers show it through
''' Discard and act on the OK or Cancel result it returns.
''' </summary>
Public Class SaveForm


    Public Shared CurrentlyProcessing As Boolean = False

    Dim oActiveDocument As Document
    Shared resManager As ResManager
    Dim PressedESC As Boolean = False
    Dim PressedESCANDCancel As Boolean = False
    Friend Shared myInstance As SaveForm
    Dim ClosedFrmGUI As Boolean
    Dim BaseDoc As Document
    Public Event EditFormClosed(sender As Object, e As FormClosedEventArgs)
    Dim isOpenedForSave As Boolean

    Public Sub New(OpenedForSave As Boolean)
        ' This call is required by the designer.
        InitializeComponent()
        resManager = New ResManager
        ' Runs before the explicit assignments below, so the title and label texts set afterwards
        ' replace whatever this call applied to them.
        resManager.UpdateFromResourceFile(Me.Controls, Me.Text)

        LblClickCancel.Text = "- " + resManager.GetString("ToCancelTheCommandClickCancel")
        isOpenedForSave = OpenedForSave

        ' False selects the discard wording and True the save wording; the cancel line above is
        ' the same in both modes.
        If OpenedForSave = False Then
            Me.Text = resManager.GetString("DiscardChanges")
            LblClickOK.Text = "- " + resManager.GetString("ToDiscardChangesClickOK")
            LblSaveChanges.Text = resManager.GetString("AllChangesWillBeDiscarded")
        Else
            Me.Text = resManager.GetString("SaveChanges")
            LblClickOK.Text = "- " + resManager.GetString("ToSaveChangesClickOK")
            LblSaveChanges.Text = resManager.GetString("MasterSymbolWillGetEditedAndTheChangesAreIrreversible")
        End If


        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' ShowModalDialog blocks until the form closes, so DialogResult is final when read: OK from
    ''' the save button, Cancel from the discard button.
    ''' </summary>
    Public Function Discard() As DialogResult
        Dim result As DialogResult = DialogResult.Cancel
        'https://help.autodesk.com/view/OARX/2018/ENU/?guid=GUID-03F51989-F71C-4ADA-9073-2729525F07FA
        Application.ShowModalDialog(Me)
        result = Me.DialogResult
        Return result
    End Function


#Region "Move the Form"
    Dim Pos As New Point

    ''' <summary>
    ''' Handles the form's own MouseMove, so dragging works only on the bare form surface. Pos is
    ''' refreshed on every move, so each step moves the form by the mouse delta since the last
    ''' event: Pos (500,300) and mouse (510,305) shift the form by (10,5).
    ''' </summary>
    Private Sub Panel1_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove
        If e.Button = Windows.Forms.MouseButtons.Left Then
            Me.Location = Me.Location + (MousePosition - Pos)
        End If
        Pos = MousePosition
    End Sub

#End Region

#Region "Warning Controls --PressedESC"


    ''' <summary>
    ''' The designer already sets this button's DialogResult to OK, and closing keeps it.
    ''' </summary>
    Private Sub Btn_SaveChanges_Click(sender As Object, e As EventArgs) Handles Btn_SaveChanges.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' The designer sets DialogResult to Cancel on this button; the collection pass runs before the
    ''' form closes.
    ''' </summary>
    Private Sub CmdCancel_Click(sender As Object, e As EventArgs) Handles Btn_DiscardChanges.Click
        ReleasesMemory()
        Me.Close()
    End Sub

    Private Sub ReleasesMemory()
        Try
            ' Letting pending finalizers finish first lets the collection reclaim objects they
            ' released; any exception is swallowed.
            GC.WaitForPendingFinalizers()
            GC.Collect()
        Catch ex As Exception
        End Try
    End Sub

#End Region

End Class

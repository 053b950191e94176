Imports ObvaRia
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.DatabaseServices
Imports HyDrawCAD2024_Utility
Imports HyDrawCAD2024_LicenseCheck
Imports VestLocalization

''' <summary>
''' Only one dialog exists at a time: GetInstance creates it only while the shared slot is empty,
''' and the Disposed handler empties the slot again.
''' </summary>
Public Class frmAlignSymbols

    ''' <summary>
    ''' Both ids come from the constructor and are passed unchanged to AlignSymbolsbyBoundingBox
    ''' when OK is clicked.
    ''' </summary>
    Dim BaseSymbolObjId As ObjectId
    Dim SymbolsToMoveOjId As ObjectIdCollection
    Private Shared myInstance As frmAlignSymbols
    ''' <summary>
    ''' SetResourceManager must be called before any instance is constructed, because the
    ''' constructor uses this shared field to localize captions and tooltips.
    ''' </summary>
    Private Shared resManager As ResManager

    Public Shared Sub SetResourceManager(ByVal oResourceManager As ResManager)
        resManager = oResourceManager
    End Sub

    ''' <summary>
    ''' Returns Nothing while a dialog is already open, so callers must check the result before
    ''' showing it.
    ''' </summary>
    Public Shared Function GetInstance(ByVal SymbolID As ObjectId, ByVal SymbolsOjId As ObjectIdCollection) As frmAlignSymbols
        If myInstance Is Nothing Then
            myInstance = New frmAlignSymbols(SymbolID, SymbolsOjId)
            Return myInstance
        End If
        Return Nothing
    End Function

    Public Sub New(ByVal SymbolID As ObjectId, ByVal SymbolsOjId As ObjectIdCollection)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        BaseSymbolObjId = SymbolID
        SymbolsToMoveOjId = SymbolsOjId

        'Update UI base on language
        resManager.UpdateFromResourceFile(Me.Controls, Me.Text)
        resManager.UpdateToolTipFromResourseFile(Me.Controls, Me.ToolTip1)

    End Sub

    ''' <summary>
    ''' Until this form is disposed, GetInstance keeps returning Nothing, so no second dialog can be
    ''' opened.
    ''' </summary>
    Private Sub frmAlignShapes_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed
        myInstance = Nothing
    End Sub


    Private Sub Cancel_Click(sender As Object, e As EventArgs) Handles Cancel.Click
        'Close the form to cancel the operation
        Me.Close()

    End Sub


    ''' <summary>
    ''' OK starts disabled and is enabled only when a radio button becomes checked, so by the time
    ''' this runs one branch has set the direction.
    ''' </summary>
    Private Sub OK_Click(sender As Object, e As EventArgs) Handles OK.Click
        Dim dAlignDirection As AlignSymbols.AlignmentDirection
        If radBottom.Checked = True Then
            dAlignDirection = AlignSymbols.AlignmentDirection.KBottom
        ElseIf radTop.Checked = True Then
            dAlignDirection = AlignSymbols.AlignmentDirection.KTop
        ElseIf radVCenterAlign.Checked = True Then
            dAlignDirection = AlignSymbols.AlignmentDirection.KMiddle
        ElseIf radRight.Checked = True Then
            dAlignDirection = AlignSymbols.AlignmentDirection.KRight
        ElseIf radHCenterAlign.Checked = True Then
            dAlignDirection = AlignSymbols.AlignmentDirection.KCenter
        ElseIf radLeft.Checked = True Then
            dAlignDirection = AlignSymbols.AlignmentDirection.KLeft
        End If

        AlignSymbols.AlignSymbolsbyBoundingBox(BaseSymbolObjId, SymbolsToMoveOjId, dAlignDirection)

        ' Close the form to release the resources
        Me.Close()

    End Sub

    ''' <summary>
    ''' Shared by all six buttons. Checking one unchecks the previous one, which also raises this
    ''' event with Checked False and gets its default look back.
    ''' </summary>
    Private Sub radRight_CheckedChanged(sender As Object, e As EventArgs) Handles radRight.CheckedChanged, radVCenterAlign.CheckedChanged, radTop.CheckedChanged, radLeft.CheckedChanged, radHCenterAlign.CheckedChanged, radBottom.CheckedChanged
        'Enabling the OK button to click.. 
        If sender.Checked = True Then
            OK.Enabled = True
            sender.BackColor = ColorTranslator.FromOle(&H69D5E9)
        Else
            sender.BackColor = SystemColors.Control
            sender.UseVisualStyleBackColor = True
        End If
    End Sub

    ''' <summary>
    ''' Taking focus when the pointer enters lets Enter and Esc reach the accept and cancel buttons
    ''' without a click first.
    ''' </summary>
    Private Sub frmAlignShapes_MouseEnter(sender As Object, e As EventArgs) Handles Me.MouseEnter
        Me.Focus()
    End Sub

    Private Sub frmAlignSymbols_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        CUtility.GetFormLocationAsPerScreen(Me)
    End Sub
End Class

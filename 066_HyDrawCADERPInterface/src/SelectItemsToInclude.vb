Option Explicit On
Imports HyDrawCAD2024_Utility

Public Class SelectItemsToInclude
    ''' <summary>
    ''' Shared by every instance and read by the constructor, so SetResourceManager must run before
    ''' the first New.
    ''' </summary>
    Private Shared resManager As VestLocalization.ResManager
    Public Enum SelectionType
        AllPages = 1
        ActivePage = 2
        ActiveSelection = 3
    End Enum

    Public Shared Sub SetResourceManager(ByVal oResourceManager As VestLocalization.ResManager)
        resManager = oResourceManager

    End Sub

    ''' <summary>
    ''' ButCancel's DialogResult is Cancel, so a modal caller already gets Cancel. Close also ends a
    ''' modeless display.
    ''' </summary>
    Private Sub ButtTopCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButCancel.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' One handler for all three boxes: OK is enabled only while at least one is checked. For
    ''' example, unchecking Components while both accessory boxes are clear disables OK. The form
    ''' opens with Components checked, so OK starts enabled.
    ''' </summary>
    Private Sub chkCompAccessories_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkComponents.CheckedChanged, chkSystemAccessories.CheckedChanged, chkCompAccessories.CheckedChanged
        ButOK.Enabled = False
        If chkCompAccessories.Checked = True Then ButOK.Enabled = True
        If chkComponents.Checked = True Then ButOK.Enabled = True
        If chkSystemAccessories.Checked = True Then ButOK.Enabled = True

    End Sub

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        Me.InitializeComponent()

        ' <Localization>
        resManager.UpdateFromResourceFile(Me.Controls, Me.Text)
        ' </Localization>
    End Sub

    Private Sub SelectItemsToInclude_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        CUtility.GetFormLocationAsPerScreen(Me)
    End Sub
End Class

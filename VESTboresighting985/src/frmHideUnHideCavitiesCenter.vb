' A single-instance dialog that, on OK, selects the centre sketch of each cavity and hides or
' shows them all in one call. GetInstance makes a new form only when none exists or the last one
' was disposed. While a form lives, the document passed to a later call is ignored.
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports VESTReadCavityData985.Extensions.classes

''' <summary>Shows or hides the centre sketches of every cavity of the part.</summary>
Public Class frmHideUnHideCavitiesCenter
    Inherits Form

    Private Shared oInstance As frmHideUnHideCavitiesCenter
    Private Shared resManager As VestLocalization.ResManager
    Private ReadOnly oApp As SldWorks
    Private ReadOnly oPartDoc As ModelDoc2
    Private ReadOnly LengthUnit As swLengthUnit_e
    Friend WithEvents optShow As New RadioButton With {.Name = "optShow", .Text = "Show", .Dock = DockStyle.Top, .Checked = True}
    Friend WithEvents optHide As New RadioButton With {.Name = "optHide", .Text = "Hide", .Dock = DockStyle.Top}
    Friend WithEvents cmdOK As New Button With {.Name = "cmdOK", .Text = "OK", .Dock = DockStyle.Bottom}

    Private Sub New(ByVal swApp As SldWorks, ByVal oDoc As ModelDoc2, ByVal nLengthUnit As swLengthUnit_e)
        oApp = swApp
        oPartDoc = oDoc
        LengthUnit = nLengthUnit
        Text = "Hide/Show Cavity Centres"
        Controls.AddRange({cmdOK, optHide, optShow})
    End Sub

    Public Shared Sub SetResourceManager(ByVal oResManager As VestLocalization.ResManager)
        resManager = oResManager
    End Sub

    Public Shared Function GetInstance(ByVal swApp As SldWorks, ByVal oDoc As ModelDoc2, ByVal nLengthUnit As swLengthUnit_e) As frmHideUnHideCavitiesCenter
        If oInstance Is Nothing OrElse oInstance.IsDisposed Then oInstance = New frmHideUnHideCavitiesCenter(swApp, oDoc, nLengthUnit)
        Return oInstance
    End Function

    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdOK.Click
        ' Clearing first keeps unrelated selected items out of the blank or unblank, which acts on
        ' the whole selection.
        oPartDoc.ClearSelection2(True)
        For Each oCavity As CavityData In New LayoutVariables(oApp, oPartDoc).GetAllCavityDataCollection(oApp, oPartDoc, -1)
            Dim oSketch As Sketch = Nothing
            ' Select2 with append True adds each sketch to the selection. Cavities whose centre
            ' sketch is not found are skipped.
            If oCavity.GetCavitySelectionSketch(oSketch) Then oSketch.Select2(True, 0)
        Next
        If optHide.Checked Then oPartDoc.BlankSketch() Else oPartDoc.UnblankSketch()
        ' Clears the selection again so the sketches do not stay selected after the command.
        oPartDoc.ClearSelection2(True)
        DialogResult = DialogResult.OK
    End Sub

End Class

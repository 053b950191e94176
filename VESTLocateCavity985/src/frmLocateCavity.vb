' Lists the feature names of the part's cavities and, when Locate is pressed, selects the chosen
' one in the part. GetInstance returns Nothing when the part has no cavities; otherwise it reuses
' the one shared dialog until that is disposed. showForm rebuilds the list each time it is called,
' so it shows the cavities the part has at that moment.
Imports SolidWorks.Interop.sldworks
Imports VESTReadCavityData985.Extensions.classes

''' <summary>Finds a cavity of the part by its name or port application name and selects it.</summary>
Public Class frmLocateCavity
    Inherits Form

    Private Shared oInstance As frmLocateCavity
    Private Shared resManager As VestLocalization.ResManager
    Private ReadOnly oApp As SldWorks
    Private ReadOnly oPartDoc As ModelDoc2
    Friend WithEvents lstCavities As New ListBox With {.Name = "lstCavities", .Dock = DockStyle.Fill}
    Friend WithEvents cmdLocate As New Button With {.Name = "cmdLocate", .Text = "Locate", .Dock = DockStyle.Bottom}

    Private Sub New(ByVal swApp As SldWorks, ByVal oDoc As ModelDoc2)
        oApp = swApp
        oPartDoc = oDoc
        Text = "Locate Cavity"
        Controls.AddRange({lstCavities, cmdLocate})
    End Sub

    Public Shared Sub SetResourceManager(ByVal oResManager As VestLocalization.ResManager)
        resManager = oResManager
    End Sub

    ''' <summary>The dialog; Nothing when the part has no cavity to locate.</summary>
    Public Shared Function GetInstance(ByVal swApp As SldWorks, ByVal oDoc As ModelDoc2) As frmLocateCavity
        If New LayoutVariables(swApp, oDoc).GetAllCavityDataCollection(swApp, oDoc, -1).Count = 0 Then Return Nothing
        ' A disposed form cannot be shown again, so a closed dialog is replaced by a new one.
        If oInstance Is Nothing OrElse oInstance.IsDisposed Then oInstance = New frmLocateCavity(swApp, oDoc)
        Return oInstance
    End Function

    Public Sub showForm()
        ' Clearing first keeps names from piling up when the same instance is shown again.
        lstCavities.Items.Clear()
        For Each oCavity As CavityData In New LayoutVariables(oApp, oPartDoc).GetAllCavityDataCollection(oApp, oPartDoc, -1)
            lstCavities.Items.Add(oCavity.swFeature.Name)
        Next
        Show()
    End Sub

    Private Sub cmdLocate_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdLocate.Click
        If lstCavities.SelectedItem Is Nothing Then Exit Sub
        oPartDoc.ClearSelection2(True)
        ' The list holds only feature names, so the feature is looked up again by name; Select2
        ' with append False leaves just this feature selected.
        CType(oPartDoc.FeatureByName(CStr(lstCavities.SelectedItem)), Feature).Select2(False, 0)
    End Sub

End Class

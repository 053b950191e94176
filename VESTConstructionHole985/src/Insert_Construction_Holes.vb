Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports VESTCavityStructure985
Imports VESTReadCavityData985
Imports VESTReadCavityData985.Extensions.classes

''' <summary>
''' A construction hole (cross drill) and its plug: a drilled cavity of the given diameter and
''' depth (type "XD", named by the part's cross-drill numbering) on the selected face, at the
''' selected point, recorded as a cavity attribute on a sketch of its centre.
''' </summary>
Public Class Insert_Construction_Holes
    Inherits Form

    Private Shared oInstance As Insert_Construction_Holes
    Private Shared resManager As VestLocalization.ResManager
    Private ReadOnly oApp As SldWorks
    Private ReadOnly oPartDoc As ModelDoc2
    Friend WithEvents txtDiameter As New TextBox With {.Name = "txtDiameter", .Dock = DockStyle.Top}
    Friend WithEvents txtDepth As New TextBox With {.Name = "txtDepth", .Dock = DockStyle.Top}
    Friend WithEvents cmdOK As New Button With {.Name = "cmdOK", .Text = "OK", .Dock = DockStyle.Bottom}

    Private Sub New(ByVal swApp As SldWorks, ByVal oDoc As ModelDoc2)
        oApp = swApp
        oPartDoc = oDoc
        Text = "Insert Construction Hole"
        Controls.AddRange({cmdOK, txtDepth, txtDiameter})
    End Sub

    Public Shared Sub SetResourceManager(ByVal oResManager As VestLocalization.ResManager)
        resManager = oResManager
    End Sub

    Public Shared Function GetInstance(ByVal swApp As SldWorks, ByVal oDoc As ModelDoc2) As Insert_Construction_Holes
        If oInstance Is Nothing OrElse oInstance.IsDisposed Then oInstance = New Insert_Construction_Holes(swApp, oDoc)
        Return oInstance
    End Function

    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdOK.Click
        Dim oSelection As SelectionMgr = oPartDoc.SelectionManager
        Dim oFace As Face2 = Nothing
        For i As Integer = 1 To oSelection.GetSelectedObjectCount()
            If TypeOf oSelection.GetSelectedObject5(i) Is Face2 Then oFace = oSelection.GetSelectedObject5(i)
        Next
        If oFace Is Nothing OrElse Val(txtDiameter.Text) <= 0 OrElse Val(txtDepth.Text) <= 0 Then Exit Sub
        Dim oLayout As New LayoutVariables(oApp, oPartDoc)
        Dim nIndex As Integer = CInt(Val(oLayout.LastXDrillIndex)) + 1
        Dim oStructure As New CCavityStructure With {.CavityID = EnumAndConst.GetGUID(), .CavityType = "XD", .ComponentID = oLayout.XDrillDefaultID & nIndex, .PortApplicationName = "XD"}
        oStructure.SetCircleDia(0, txtDiameter.Text)
        oStructure.SetCircleDepth(0, txtDepth.Text)
        oStructure.CavityCenter = CType(oFace.GetClosestPointOn(0, 0, 0), Double())
        oStructure.CavityAxis = CType(oFace.Normal, Double()).Select(Function(v) -v).ToArray()
        oPartDoc.ClearSelection2(True)
        oFace.Select2(False, 0)
        oPartDoc.InsertSketch2(True)
        oPartDoc.CreatePoint2(0, 0, 0)
        Dim oSketch As Feature = oPartDoc.Extension.GetLastFeatureAdded()
        oPartDoc.InsertSketch2(True)
        oSketch.Name = oStructure.ComponentID
        Dim oDefinition As AttributeDef = oApp.DefineAttribute("MDToolsS / WCCavityAttributes6_1")
        EnumAndConst.CreateAttributeFromCavityStructNew(oStructure, oDefinition)
        EnumAndConst.AddAttributeFromCavityStruct(oStructure, Nothing, oDefinition.CreateInstance5(oPartDoc, oSketch, "Att" & oSketch.Name, 0, swInConfigurationOpts_e.swAllConfiguration), "", "", "", "", "", Nothing, False)
        oLayout.LastXDrillIndex = CStr(nIndex)
        Close()
    End Sub

End Class

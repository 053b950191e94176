' Builds a drilled cavity from a face and a point the user selected. It checks the inputs and
' fills a CCavityStructure with the next cross-drill number. It then sketches a rectangle beside
' the drill axis, revolves it as a cut, and attaches the structure to the new feature as an
' attribute. The stored cross-drill index advances only after the cut succeeds. SetResourceManager
' must be called before a click, since every validation message reads from resManager.
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports VESTCavityStructure985
Imports VESTReadCavityData985
Imports VESTReadCavityData985.Extensions.classes

''' <summary>
''' A construction hole (cross drill) and its plug: a drilled cavity of the given diameter and
''' depth (type "XD", named by the part's cross-drill numbering) on the selected face, at the
''' selected point: a revolve cut along the face's inward normal, with its cavity attribute.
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
        Dim oFace As Face2 = Nothing, oPick As MathPoint = Nothing
        ' Selection indices start at 1. When several faces are selected, the last one in the list
        ' supplies both the face and its pick point.
        For i As Integer = 1 To oSelection.GetSelectedObjectCount()
            If TypeOf oSelection.GetSelectedObject5(i) Is Face2 Then
                oFace = oSelection.GetSelectedObject5(i)
                oPick = oSelection.GetSelectionPoint2(i, -1)
            End If
        Next
        If oFace Is Nothing OrElse oPick Is Nothing Then MsgBox(resManager.GetString("NoFaceSelected"), MsgBoxStyle.Information, "MDTools") : Exit Sub
        ' Val gives 0 for empty or non-numeric text, so such input is rejected here just like a
        ' zero or negative value.
        If Val(txtDiameter.Text) <= 0 Then MsgBox(resManager.GetString("DiameterShouldBeNumericValueGreaterThanZero"), MsgBoxStyle.Information, "MDTools") : Exit Sub
        If Val(txtDepth.Text) <= 0 Then MsgBox(resManager.GetString("DepthShouldBeGreaterThanZero"), MsgBoxStyle.Information, "MDTools") : Exit Sub
        Dim oLayout As New LayoutVariables(oApp, oPartDoc)
        ' A stored index of "7" gives 8 and a drill named XDrillDefaultID followed by 8. An empty
        ' stored index gives 1.
        Dim nIndex As Integer = CInt(Val(oLayout.LastXDrillIndex)) + 1
        Dim oStructure As New CCavityStructure With {.CavityID = EnumAndConst.GetGUID(), .CavityType = "XD", .ComponentID = oLayout.XDrillDefaultID & nIndex, .PortApplicationName = "XD"}
        oStructure.SetCircleDia(0, txtDiameter.Text)
        oStructure.SetCircleDepth(0, txtDepth.Text)
        Dim c() As Double = CType(oFace.GetClosestPointOn(oPick.ArrayData(0), oPick.ArrayData(1), oPick.ArrayData(2)), Double())
        ' The face normal, negated, points from the face into the material, which is the direction
        ' the drill is cut.
        Dim a() As Double = CType(oFace.Normal, Double()).Select(Function(v) -v).ToArray()
        oStructure.CavityCenter = c
        oStructure.CavityAxis = a
        ' The drill: a rectangle of its radius and depth beside its axis, revolved as a cut about the
        ' axis; the radial direction is any one square to the axis.
        Dim nUnit As swLengthUnit_e = oLayout.getMDToolsUnitOfMeasurement(oApp, oPartDoc, True)
        Dim dRadius As Double = New Utility().ChangeValueInInternalUnit(Val(txtDiameter.Text), nUnit) / 2, dDepth As Double = New Utility().ChangeValueInInternalUnit(Val(txtDepth.Text), nUnit)
        ' The seed direction must not lie near the axis. For an axis along X, such as (1, 0, 0),
        ' the Y axis is taken instead; otherwise X is used.
        Dim r() As Double = If(Math.Abs(a(0)) < 0.9, New Double() {1, 0, 0}, New Double() {0, 1, 0})
        Dim dDot As Double = r(0) * a(0) + r(1) * a(1) + r(2) * a(2)
        ' Subtracting the part along the axis leaves a vector square to it, provided a has length
        ' 1. For a = (0, 0, -1) and seed (1, 0, 0), the dot product is 0, so r stays (1, 0, 0)
        ' with length 1.
        r = {r(0) - dDot * a(0), r(1) - dDot * a(1), r(2) - dDot * a(2)}
        Dim dLen As Double = Math.Sqrt(r(0) ^ 2 + r(1) ^ 2 + r(2) ^ 2)
        ' P gives the point dAlong along the axis from the centre and dOut out along the unit
        ' radial direction.
        Dim P = Function(dAlong As Double, dOut As Double) New Double() {c(0) + a(0) * dAlong + r(0) * dOut / dLen, c(1) + a(1) * dAlong + r(1) * dOut / dLen, c(2) + a(2) * dAlong + r(2) * dOut / dLen}
        oPartDoc.ClearSelection2(True)
        oPartDoc.InsertSketch2(True)
        ' This construction line runs on the axis from the centre to the drill bottom and serves
        ' as the axis of the revolve.
        oPartDoc.CreateLine2(c(0), c(1), c(2), c(0) + a(0) * dDepth, c(1) + a(1) * dDepth, c(2) + a(2) * dDepth).ConstructionGeometry = True
        ' The corners are: centre, rim at the surface, rim at full depth, and axis at full depth.
        ' The Mod 4 below joins the last corner back to the first.
        Dim corners()() As Double = {P(0, 0), P(0, dRadius), P(dDepth, dRadius), P(dDepth, 0)}
        For i As Integer = 0 To 3
            Dim p1() As Double = corners(i), p2() As Double = corners((i + 1) Mod 4)
            oPartDoc.CreateLine2(p1(0), p1(1), p1(2), p2(0), p2(1), p2(2))
        Next
        oPartDoc.InsertSketch2(True)
        ' A full turn of 2π radians sweeps the rectangle into a cylinder of the drill's radius and
        ' depth.
        Dim oDrill As Feature = oPartDoc.FeatureManager.FeatureRevolveCut(2 * Math.PI, False, 0, 0, 0, True, True)
        ' Returning here leaves LastXDrillIndex untouched, so a failed cut uses up no cross-drill
        ' number.
        If oDrill Is Nothing Then Exit Sub
        oDrill.Name = oStructure.ComponentID
        Dim oDefinition As AttributeDef = oApp.DefineAttribute("MDToolsS / WCCavityAttributes6_1")
        EnumAndConst.CreateAttributeFromCavityStructNew(oStructure, oDefinition)
        EnumAndConst.AddAttributeFromCavityStruct(oStructure, Nothing, oDefinition.CreateInstance5(oPartDoc, oDrill, "Att" & oDrill.Name, 0, swInConfigurationOpts_e.swAllConfiguration), "", "", "", "", "", Nothing, False)
        oLayout.LastXDrillIndex = CStr(nIndex)
        Close()
    End Sub

End Class

Imports System.IO
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports VESTCavityStructure985
Imports VESTReadCavityData985
Imports VESTReadCavityData985.Extensions.classes
Imports Xunit

''' <summary>
''' The slot and undercut commands as the add-in runs them: through the host example, on a part
''' with one cartridge-valve cavity (a revolve cut with its cavity attribute), read back from the
''' part the session saves.
''' </summary>
Public Class SlotAndUndercutTests

    Private ReadOnly strFolder As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "fenlevio-" & Guid.NewGuid().ToString("N"))).FullName

    ''' <summary>A part with the cavity "Cut-Revolve" (ID cv-1, a 20 mm step and a 12 mm drill 30 mm deep, its axis along -Y from the origin).</summary>
    Private Function MakeCavityPart() As String
        Dim oApp As New SldWorks()
        Dim oDoc As ModelDoc2 = oApp.NewPart()
        oDoc.InsertSketch2(True)
        oDoc.CreateLine2(0, 0, 0, 0, -0.03, 0).ConstructionGeometry = True
        oDoc.CreateLine2(0, 0, 0, 0.006, 0, 0)
        oDoc.CreateLine2(0.006, 0, 0, 0.006, -0.03, 0)
        oDoc.InsertSketch2(True)
        Dim oCut As Feature = oDoc.FeatureManager.FeatureRevolveCut(2 * Math.PI, False, 0, 0, 0, True, True)
        Dim colValues As New Dictionary(Of String, String) From {
            {"CavityID", "cv-1"}, {"CavityVersion", "2"}, {"CavityType", "CV"}, {"NumberofPorts", "1"}, {"CircleDia0", "20"},
            {"CircleDepth0", "0"}, {"CircleDia1", "12"}, {"CircleDepth1", "30"}, {"Port1Dia", "8"}, {"Port1NetName", "P"}, {"FOOTPRINTID", "cv-1"}, {"AngleAlpha", "0"}, {"AngleBeta", "0"},
            {"CavityCenterData", "0;0;0"}, {"CavityAxisData", "0;-1;0"}}
        Dim oDefinition As AttributeDef = oApp.DefineAttribute("MDToolsS / WCCavityAttributes6_1")
        For Each strName As String In colValues.Keys
            oDefinition.AddParameter(strName, 3, 0, 0)
        Next
        oDefinition.Register()
        Dim oAttribute As SolidWorks.Interop.sldworks.Attribute = oDefinition.CreateInstance5(oDoc, oCut, "CavityAttributes", 0, 2)
        For Each oValue In colValues
            CType(oAttribute.GetParameter(oValue.Key), Parameter).SetStringValue2(oValue.Value, 2, "")
        Next
        Dim strPart As String = Path.Combine(strFolder, "cavity.txt")
        oDoc.SaveAs3(strPart, 0, 0)
        Return strPart
    End Function

    ''' <summary>Runs the lines in the host (a process of its own, as SolidWorks is) on the part, saves it as out.txt and gives what the host printed.</summary>
    Private Function RunHost(ByVal strPart As String, ParamArray strLines() As String) As String
        Dim strBin As String = Path.GetDirectoryName(GetType(Slots).Assembly.Location)
        Dim oStart As New ProcessStartInfo("mono", String.Format("""{0}"" --load ""{1}"" --load ""{2}"" ""{3}""", Path.Combine(strBin, "VestHost.exe"), Path.Combine(strBin, "FenleVio.dll"), Path.Combine(strBin, "BrileRex.dll"), strPart)) With {
            .UseShellExecute = False, .RedirectStandardInput = True, .RedirectStandardOutput = True}
        Using oHost As Process = Process.Start(oStart)
            oHost.StandardInput.WriteLine("new s Slots_NET.Slots $app $doc ""1000""" & vbLf & String.Join(vbLf, strLines) & vbLf & "save " & Path.Combine(strFolder, "out.txt"))
            oHost.StandardInput.Close()
            Dim strOutput As String = oHost.StandardOutput.ReadToEnd()
            oHost.WaitForExit()
            Return strOutput
        End Using
    End Function

    Private Function OpenOutput() As ModelDoc2
        Return New SldWorks().OpenDoc6(Path.Combine(strFolder, "out.txt"), 1, 0, "", 0, 0)
    End Function

    Private Shared Function DimensionValue(ByVal oFeature As Feature, ByVal strName As String) As Double
        Return CType(oFeature.Parameter(strName), Dimension).GetSystemValue3(1, Nothing)(0)
    End Function

    Private Const CREATESLOT As String = "call s CreateSlot" & vbLf & "set chkCavity 1" & vbLf & "select Cut-Revolve" & vbLf & "click CmdOK"

    ''' <summary>The slot dialog lists the shipped tooling library's slots (005 over the Access engine's stand-in); the one chosen brings its machining steps.</summary>
    <Fact>
    Public Sub CreateSlot_TakesTheLibrarySlotChosenFromTheList()
        RunHost(MakeCavityPart(), "call s CreateSlot", "set chkCavity 1", "select Cut-Revolve", "set LstBoxSlots SL-8X12", "click CmdOK")
        Dim oDoc As ModelDoc2 = OpenOutput()
        Dim oSlotData As New CavityData(Nothing, oDoc.FeatureByName("Cut-Revolve_SL"), oDoc, SolidWorks.Interop.swconst.swLengthUnit_e.swMM)
        Assert.Equal({"EM-8", "8", "4"}, {oSlotData.GetMachineTool(1), oSlotData.GetMachineDia(1), oSlotData.GetMachineDepth(1)})
    End Sub

    <Fact>
    Public Sub CreateSlot_CutsASlotIntoThePickedCavity()
        RunHost(MakeCavityPart(), CREATESLOT)

        Dim oDoc As ModelDoc2 = OpenOutput()
        Dim oSlot As Feature = oDoc.FeatureByName("Cut-Revolve_SL")
        Assert.Equal("Cut", oSlot.GetTypeName2())
        Assert.Equal(0.042, DimensionValue(oSlot, "D1"), 6)
        Dim oSlotData As New CavityData(Nothing, oSlot, oDoc, SolidWorks.Interop.swconst.swLengthUnit_e.swMM)
        Assert.Equal("SLOT", oSlotData.CavityType)
        Assert.Equal("cv-1", oSlotData.Free1)
        Assert.Contains("EditedOrNewCreatedMachiningMethod", oDoc.CustomInfo2("", "MDToolsChangeIdentifier"))
    End Sub

    <Fact>
    Public Sub EditSlot_ChangesTheDepthAndSlotDataReadsItBack()
        Dim strOutput As String = RunHost(MakeCavityPart(), CREATESLOT, "call s EditSlot", "set chkCavity 1", "select Cut-Revolve_SL",
                                          "set TxtSlDepth 30", "click CmdOK", "call doc FeatureByName Cut-Revolve_SL",
                                          "new d SlotData_NET.SlotData $app $result $doc swMM", "call d get_Circle0Depth", "call d get_Circle0Dia")

        Assert.Equal(0.03, DimensionValue(OpenOutput().FeatureByName("Cut-Revolve_SL"), "D1"), 6)
        Assert.Contains("get_Circle0Depth -> 30", strOutput)
        Assert.Contains("get_Circle0Dia -> 10", strOutput)
    End Sub

    ''' <summary>Closing the slot dialog after OK leaves it ready for the next slot (Mono validates every box on close).</summary>
    <Fact>
    Public Sub CreateSlot_ASecondSlotInTheSameSession()
        RunHost(MakeCavityPart(), CREATESLOT, "new s2 Slots_NET.Slots $app $doc ""1000""", "call s2 CreateSlot", "set chkCavity 1", "select Cut-Revolve", "set TextSFName SL2", "click CmdOK")
        Assert.Equal("Cut", OpenOutput().FeatureByName("SL2").GetTypeName2())
    End Sub

    <Fact>
    Public Sub EditSlot_RefusesADepthOfZeroWithItsSentence()
        Dim strOutput As String = RunHost(MakeCavityPart(), CREATESLOT, "call s EditSlot", "set chkCavity 1", "select Cut-Revolve_SL", "set TxtSlDepth 0", "click CmdOK")
        Assert.Contains("message: MDTools: Depth should be greater than zero." & vbLf, strOutput)
        Assert.Equal(0.042, DimensionValue(OpenOutput().FeatureByName("Cut-Revolve_SL"), "D1"), 6)
    End Sub

    ''' <summary>The edit dialog of a slot whose parent cavity ID is empty checks the width box the user leaves without an error, and OK applies the edit.</summary>
    <Fact>
    Public Sub EditSlot_OfASlotWithNoParentCavityID()
        RunHost(MakeCavityPart(), CREATESLOT)
        Dim oDoc As ModelDoc2 = OpenOutput()
        Dim oSlotData As New CavityData(Nothing, oDoc.FeatureByName("Cut-Revolve_SL"), oDoc, swLengthUnit_e.swMM) With {.Free1 = ""}
        Dim strPart As String = Path.Combine(strFolder, "noparent.txt")
        oDoc.SaveAs3(strPart, 0, 0)
        Assert.DoesNotContain("error:", RunHost(strPart, "call s EditSlot", "set chkCavity 1", "select Cut-Revolve_SL", "click TxtSlwidth", "click TxtSlDepth", "set TxtSlDepth 30", "click CmdOK"))
        Assert.Equal(0.03, DimensionValue(OpenOutput().FeatureByName("Cut-Revolve_SL"), "D1"), 6)
    End Sub

    ''' <summary>SlotData reads the slot's angle dimension in degrees: alpha 0 plus the 90 the edit dialog takes off.</summary>
    <Fact>
    Public Sub SlotData_ReadsTheAngleDimensionInDegrees()
        Dim strOutput As String = RunHost(MakeCavityPart(), CREATESLOT, "call doc FeatureByName Cut-Revolve_SL", "new d SlotData_NET.SlotData $app $result $doc swMM", "call d get_AngleAlpha")
        Assert.Contains("get_AngleAlpha -> 90" & vbLf, strOutput)
    End Sub

    ''' <summary>
    ''' The add-in's insert (001) of a cavity as the product draws it (its centre sketch on the face): V3-CV, a 20 mm step
    ''' and a 12 mm drill 30 mm deep, its port P of 8 mm at depth 20; then the undercut dialog on it, sizes typed into the
    ''' cross-section control's dimension boxes, and OK.
    ''' </summary>
    Private ReadOnly strCreateUndercut() As String = {"new l BrileRex.frmSpecifyLocation $app $doc swMM nothing nothing nothing nothing nothing", "ray 0.03 0.01 0 0 -1 0",
        "call l TakeLocation", "new c VESTCavityStructure985.CCavityStructure", "call c set_CavityID c3", "call c set_FootPrintID c3", "call c set_CavityType CV",
        "call c set_ComponentID V3", "call c set_NumberofPorts 1", "call c set_LSCircleNumber 0", "call c set_PreferredFaces 0", "call c SetCircleDia 0 20",
        "call c SetCircleDepth 0 0", "call c SetCircleAngle 0 90", "call c SetCircleDia 1 12", "call c SetCircleDepth 1 30", "call c SetCircleAngle 1 118",
        "call c SetPortDiameter 1 8", "call c SetPortDepth 1 20", "call c SetPortNetName 1 P", "new fp VESTCavityStructure985.CCavityStructs",
        "new cr CavityByRevolution_NET.CavityByRevolution $app $doc swMM", "call cr InsertCavityNew $c $fp CV3 0 0",
        "call s CreateUndercut", "set chkCavity 1", "select V3-CV", "set UndercutOffset 4", "set UndercutDiameter 7", "set UndercutHeight 5", "click cmdOK"}

    ''' <summary>The undercut of the cavity (V3-CV) in the saved part, its sizes in mm: diameter, depth, height, offset.</summary>
    Private Function UndercutSizes(Optional ByVal strCavity As String = "V3-CV") As String()
        Dim oDoc As ModelDoc2 = OpenOutput()
        Dim oUndercut As mUndercutData = New CavityData(New SldWorks(), oDoc.FeatureByName(strCavity), oDoc, swLengthUnit_e.swMM).GetUndercutsAttachedWithThisCavity()(1)
        Return {oUndercut.Diameter, oUndercut.Depth, oUndercut.Height, oUndercut.Offset}
    End Function

    ''' <summary>The undercut is revolved along V3-CV's axis (-Y from its picked centre (0.03, 0, 0)) about a line 4 mm off it (its offset), from 16 to 21 mm deep, 3.5 mm round.</summary>
    <Fact>
    Public Sub CreateUndercut_CutsTheUndercutOfTheSizesTypedInTheCrossSection()
        RunHost(MakeCavityPart(), strCreateUndercut)
        Dim oUndercut As Feature = OpenOutput().FeatureByName("V3-CV_UC")
        Assert.Equal("RevCut", oUndercut.GetTypeName2())
        Assert.Equal({"7", "16", "5", "4"}, UndercutSizes())
        Dim oSketch As Sketch = oUndercut.GetFirstSubFeature().GetSpecificFeature2()
        Dim oToModel As MathTransform = CType(oSketch.ModelToSketchTransform, MathTransform).Inverse()
        Dim dPoints()() As Double = CType(oSketch.GetSketchPoints2(), Object()).Cast(Of SketchPoint)().Select(Function(p) CType(CType(CType(New MathUtility().CreatePoint(New Double() {p.X, p.Y, p.Z}), MathPoint).MultiplyTransform(oToModel), MathPoint).ArrayData, Double())).ToArray()
        Dim Across = Function(d() As Double, dX As Double, dZ As Double) Math.Round(Math.Sqrt((d(0) - dX) ^ 2 + (d(2) - dZ) ^ 2), 6)
        Assert.Equal(0.004, Across(dPoints(0), 0.03, 0))
        Assert.Equal({-0.021, -0.016, 0}, dPoints.Select(Function(d) Math.Round(d(1), 6) + 0).Distinct().OrderBy(Function(d) d))
        Assert.All(dPoints, Sub(d) Assert.Contains(Across(d, dPoints(0)(0), dPoints(0)(2)), {0, 0.0035}))
    End Sub

    <Fact>
    Public Sub CreateUndercut_RefusesADiameterOfZeroWithItsSentence()
        Dim strOutput As String = RunHost(MakeCavityPart(), strCreateUndercut.Select(Function(s) s.Replace("UndercutDiameter 7", "UndercutDiameter 0")).ToArray())
        Assert.Contains("message: MDTools: Enter a numeric value greater than zero" & vbLf, strOutput)
        Assert.Null(OpenOutput().FeatureByName("V3-CV_UC"))
    End Sub

    ''' <summary>Then 001's copy of V3-CV as V5 gives V5-CV its own undercut, and its cut and paste as V4 re-creates the undercut on V4-CV,
    ''' each with those sizes and the undercut's machining steps (the cut one with its machining ID, the copy's "?").</summary>
    <Fact>
    Public Sub EditUnderCut_TakesTheSizesTypedInTheCrossSection()
        Dim strEdit() As String = {"new s2 Slots_NET.Slots $app $doc ""1000""", "call s2 EditUnderCut V3-CV_UC", "set UndercutDiameter 8", "set UndercutHeight 3",
            "set TxtMachiningID UC-7", "choose DataGridView1 #1 Operation", "set DataGridView1 GROOVE", "click cmdOK"}
        RunHost(MakeCavityPart(), strCreateUndercut.Concat(strEdit).ToArray())
        Assert.Equal({"8", "16", "3", "4"}, UndercutSizes())
        RunHost(MakeCavityPart(), strCreateUndercut.Concat(strEdit).Concat({"new e EditCavity_NET.EditCavity $app $doc ""1000"" false", "call e Copy V3-CV false 0 0",
            "ray 0.06 0.01 -0.02 0 -1 0", "set txtComponentID V5", "click cmdOK", "call e CutAndPaste V3-CV", "ray 0.06 0.01 0.02 0 -1 0", "set txtComponentID V4", "click cmdOK"}).ToArray())
        Assert.Equal({"8", "16", "3", "4", "8", "16", "3", "4"}, UndercutSizes("V4-CV").Concat(UndercutSizes("V5-CV")))
        Dim oDoc As ModelDoc2 = OpenOutput()
        Dim Machining = Function(s As String) New CavityData(New SldWorks(), oDoc.FeatureByName(s), oDoc, swLengthUnit_e.swMM)
        Assert.Equal({"UC-7", "GROOVE", "?", "GROOVE"}, {"V3-CV_UC", "V5-CV_UC_0"}.SelectMany(Function(s) {Machining(s).CavityIDMachining, Machining(s).GetMachineOperation(1)}))
    End Sub

    ''' <summary>An undercut turned 90 degrees keeps its rotation, and its attribute the 90 degrees that a copy (001) reads, when only its diameter is edited.</summary>
    <Fact>
    Public Sub EditUnderCut_KeepsTheRotation()
        Dim strOutput As String = RunHost(MakeCavityPart(), strCreateUndercut.Select(Function(s) s.Replace("UndercutHeight 5", "UndercutHeight 5" & vbLf & "set cmbRotationAngle 90")).Concat({
            "new s2 Slots_NET.Slots $app $doc ""1000""", "call s2 EditUnderCut V3-CV_UC", "set UndercutDiameter 8", "click cmdOK", "call doc FeatureByName V3-CV_UC",
            "new u UnderCutdata_NET.UnderCutdata $app $result $doc swMM", "call u get_AngleAlpha"}).ToArray())
        Assert.Contains("get_AngleAlpha -> 90" & vbLf, strOutput)
        Dim oDoc As ModelDoc2 = OpenOutput()
        Assert.Equal("90", New CavityData(Nothing, oDoc.FeatureByName("V3-CV_UC"), oDoc, swLengthUnit_e.swMM).AngleAlpha)
    End Sub

    ''' <summary>The edit dialog opened without an undercut loads the one then picked in the part.</summary>
    <Fact>
    Public Sub EditUnderCut_TakesTheSizesOfAnUndercutPickedInThePart()
        RunHost(MakeCavityPart(), strCreateUndercut.Concat({"new s2 Slots_NET.Slots $app $doc ""1000""", "call s2 EditUnderCut nothing", "select V3-CV_UC",
            "set UndercutDiameter 8", "set UndercutHeight 3", "click cmdOK"}).ToArray())
        Assert.Equal({"8", "16", "3", "4"}, UndercutSizes())
    End Sub

    <Fact>
    Public Sub CavityStructure_KeepsCirclesAndPortsThroughItsStringForm()
        Dim oDoc As ModelDoc2 = New SldWorks().OpenDoc6(MakeCavityPart(), 1, 0, "", 0, 0)
        Dim oStructure As New CCavityStructure
        Call New CavityData(Nothing, oDoc.FeatureByName("Cut-Revolve"), oDoc, 0).CopyDataInStructure(oStructure, False)

        Dim oCopy As CCavityStructure = CCavityStructure.ReadFromString(oStructure.GetString())

        Assert.Equal("cv-1", oCopy.CavityID)
        Assert.Equal("30", oCopy.GetCircleDepth(1))
        Assert.Equal("P", oCopy.GetPortNetName(1))
        Assert.Null(CCavityStructure.ReadFromString("no cavity"))
    End Sub

    ''' <summary>One Slots makes a second slot after the first.</summary>
    <Fact>
    Public Sub CreateSlot_TwiceFromTheSameSlots()
        RunHost(MakeCavityPart(), CREATESLOT, "call s CreateSlot", "set chkCavity 1", "select Cut-Revolve", "set TextSFName SL2", "click CmdOK")
        Assert.Equal("Cut", OpenOutput().FeatureByName("SL2").GetTypeName2())
    End Sub

    ''' <summary>The undercut dialog's cross-section (018) of a cavity with a 20 mm step 10 deep and a 12 mm step 12 to 40: drawn through a
    ''' transform moved by (100, 50), its break symbol moves with the steps.</summary>
    <Fact>
    Public Sub CrossSection_PutsTheBreakSymbolWhereTheTransformPutsTheSteps()
        Dim oCavity As New VelviNex.Cavity
        oCavity.SetCircleDia(0, "20") : oCavity.SetCircleDepth(0, "10") : oCavity.SetCircleAngle(0, "90")
        oCavity.SetCircleDia(12, "12") : oCavity.SetCircleDepth(12, "40") : oCavity.SetCircleAngle(12, "118")
        Dim BreakSymbol = Function(oTransform As System.Windows.Media.Matrix)
                              Dim oSurface As New System.Windows.Controls.Canvas
                              Call New CavityXSectionControl985.XSectionControlCavity(New CavityXSectionControl985.CavityGeometry(oCavity), False, -1, True).Draw(oSurface, oTransform)
                              Return CType(oSurface.Children(oSurface.Children.Count - 3), System.Windows.Shapes.Polygon).Points(0)
                          End Function
        Assert.Equal(BreakSymbol(System.Windows.Media.Matrix.Identity) + New System.Windows.Vector(100, 50), BreakSymbol(New System.Windows.Media.Matrix(1, 0, 0, 1, 100, 50)))
    End Sub

    ''' <summary>The LS label of the undercut dialog's cross-section (a sun cavity's) stands at the same place each time the section is drawn.</summary>
    <Fact>
    Public Sub CrossSection_PutsTheLSLabelAtItsPlaceAtEachDraw()
        Dim oCavity As New VelviNex.Cavity
        oCavity.SetCircleDia(0, "20") : oCavity.SetCircleDepth(0, "10") : oCavity.SetCircleAngle(0, "90")
        oCavity.SetCircleDia(12, "12") : oCavity.SetCircleDepth(12, "40") : oCavity.SetCircleAngle(12, "118")
        Dim oSection As New CavityXSectionControl985.XSectionControlCavity(New CavityXSectionControl985.CavityGeometry(oCavity), False, 0, False)
        Dim LabelPlace = Function()
                             Dim oSurface As New System.Windows.Controls.Canvas
                             oSection.Draw(oSurface, New System.Windows.Media.Matrix(2, 0, 0, 2, 100, 50))
                             Dim oPlace = CType(oSurface.Children.OfType(Of System.Windows.Controls.TextBox)().Single(Function(t) t.Text = "LS").RenderTransform, System.Windows.Media.TranslateTransform)
                             Return New System.Windows.Point(oPlace.X, oPlace.Y)
                         End Function
        Assert.Equal(LabelPlace(), LabelPlace())
    End Sub

End Class

Imports System.IO
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports VESTReadCavityData985.Extensions.classes
Imports Xunit
Imports VESTCavityStructure985

''' <summary>
''' The cavity editing commands as the add-in runs them: through the host example, on a part of
''' cartridge-valve cavities (revolve cuts with their cavity attribute), read back from the part
''' the session saves.
''' </summary>
Public Class EditCavityTests

    Private ReadOnly strFolder As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "brilerex-" & Guid.NewGuid().ToString("N"))).FullName

    ''' <summary>A part (in the stand-in's file form) with the cavities Cut-Revolve0.. (IDs cv-0..), each a 12 mm drill 30 mm deep along -Y.</summary>
    Private Function MakePart(ByVal nCavities As Integer) As String
        Dim strPart As String = "; SolidWorks stand-in part" & vbLf
        For i As Integer = 0 To nCavities - 1
            strPart &= String.Join(vbTab, "RevCut", "Cut-Revolve" & i) & vbLf &
                String.Join(vbTab, " ProfileFeature", "Sketch", "point=0,0,0", "point=0,-0.03,0", "point=0,0,0", "point=0.006,0,0", "point=0.006,0,0", "point=0.006,-0.03,0", "segment=0,1,c", "segment=2,3", "segment=4,5") & vbLf &
                String.Join(vbTab, " Attribute", "CavityAttributes", "definition=MDToolsS / WCCavityAttributes6_1", "param.CavityID=3:cv-" & i, "param.CavityVersion=3:2",
                            "param.CavityType=3:CV", "param.NumberofPorts=3:1", "param.CircleDia0=3:20", "param.CircleDepth0=3:0", "param.CircleDia1=3:12", "param.CircleDepth1=3:30",
                            "param.Port1Dia=3:8", "param.Port1NetName=3:P", "param.FOOTPRINTID=3:cv-" & i, "param.FPEnvelopeAngle=3:0", "param.CavityCenterData=3:0;0;0", "param.CavityAxisData=3:0;-1;0") & vbLf
        Next
        File.WriteAllText(Path.Combine(strFolder, "part.txt"), strPart)
        Return Path.Combine(strFolder, "part.txt")
    End Function

    ''' <summary>Gives the part an undercut of Cut-Revolve0 as 049 draws one (its attribute's Free1 the cavity's ID, no stored centre: its profile's start), 4 mm off the cavity's axis.</summary>
    Private Shared Function AddUndercut(ByVal strPart As String) As String
        File.AppendAllText(strPart, String.Join(vbTab, "RevCut", "Cut-Revolve0_UC") & vbLf & String.Join(vbTab, " ProfileFeature", "Sketch", "point=0.004,-0.016,0", "point=0.004,-0.021,0", "segment=0,1,c") & vbLf &
                           String.Join(vbTab, " Attribute", "AttUC", "definition=MDToolsUnderCutAttributes940", "param.CavityID=3:uc-0", "param.CavityType=3:UNDERCUT", "param.Free1=3:cv-0", "param.IsBuiltInCavity=3:0") & vbLf)
        Return strPart
    End Function

    ''' <summary>Makes the command class with the access code, runs the lines in the host on the part, saves it as out.txt and gives what the host printed.</summary>
    Private Function RunHost(ByVal strPart As String, ByVal strAccessCode As String, ParamArray strLines() As String) As String
        Dim strBin As String = Path.GetDirectoryName(GetType(BrileRex.EditCavity).Assembly.Location)
        Dim oStart As New ProcessStartInfo("mono", String.Format("""{0}"" --load ""{1}"" --load ""{2}"" ""{3}""", Path.Combine(strBin, "VestHost.exe"), Path.Combine(strBin, "BrileRex.dll"), Path.Combine(strBin, "VelviNex.dll"), strPart)) With {
            .UseShellExecute = False, .RedirectStandardInput = True, .RedirectStandardOutput = True}
        Using oHost As Process = Process.Start(oStart)
            oHost.StandardInput.WriteLine("new e EditCavity_NET.EditCavity $app $doc """ & strAccessCode & """ false" & vbLf & "collect c Cut-Revolve0" & vbLf &
                                          String.Join(vbLf, strLines) & vbLf & "save " & Path.Combine(strFolder, "out.txt"))
            oHost.StandardInput.Close()
            Dim strOutput As String = oHost.StandardOutput.ReadToEnd()
            oHost.WaitForExit()
            Return strOutput
        End Using
    End Function

    Private Function OpenOutput(ByRef oCavity As CavityData, Optional ByVal strCavity As String = "Cut-Revolve0") As ModelDoc2
        Dim oApp As New SldWorks()
        Dim oDoc As ModelDoc2 = oApp.OpenDoc6(Path.Combine(strFolder, "out.txt"), 1, 0, "", 0, 0)
        oCavity = New CavityData(oApp, oDoc.FeatureByName(strCavity), oDoc, swLengthUnit_e.swMM)
        Return oDoc
    End Function

    ''' <summary>The points of the sketch in model coordinates.</summary>
    Private Shared Function ModelPoints(ByVal oSketch As Sketch) As Double()()
        Dim oToModel As MathTransform = CType(oSketch.ModelToSketchTransform, MathTransform).Inverse()
        Return CType(oSketch.GetSketchPoints2(), Object()).Cast(Of SketchPoint)().Select(Function(p) CType(CType(CType(New MathUtility().CreatePoint(New Double() {p.X, p.Y, p.Z}), MathPoint).MultiplyTransform(oToModel), MathPoint).ArrayData, Double())).ToArray()
    End Function

    ''' <summary>Footprint M1 of the saved part: its cavities carry its ID, and its bolt holes BH1 and BH2 are bored at its pattern points, 40.5 mm apart.</summary>
    Private Sub AssertFootprintM1(ByVal oDoc As ModelDoc2)
        Dim Read = Function(s As String) New CavityData(New SldWorks(), oDoc.FeatureByName(s), oDoc, swLengthUnit_e.swMM)
        Dim oBH1 As MathPoint = Nothing, oBH2 As MathPoint = Nothing
        Assert.All({"M1-P", "M1-BH1", "M1-BH2"}, Sub(s) Assert.Equal(Read("M1-D03").CavityID, Read(s).FootPrintID))
        Assert.True(Read("M1-BH1").CavityCenterModelCord(oBH1) AndAlso Read("M1-BH2").CavityCenterModelCord(oBH2))
        Assert.Equal(40.5, Math.Round(1000 * Math.Sqrt(CType(oBH1.ArrayData, Double()).Zip(CType(oBH2.ArrayData, Double()), Function(a, b) (a - b) ^ 2).Sum()), 6))
    End Sub

    <Fact>
    Public Sub ShowHideCavityID_PutsANoteOnEachCavity()
        RunHost(MakePart(1), "1000", "call e ShowHideCavityID", "click cmdOK")
        Assert.NotNull(OpenOutput(Nothing).FeatureByName("CavityID_Cut-Revolve0"))
    End Sub

    <Fact>
    Public Sub HideUnHideCavitiesCenter_TypedLinesDriveTheModalDialog()
        RunHost(MakePart(1), "1000", "call e HideUnHideCavitiesCenter", "set opthide 1", "click CMDOK")
        Assert.Contains(File.ReadAllLines(Path.Combine(strFolder, "out.txt")), Function(l) l.StartsWith(" ProfileFeature") AndAlso l.Contains("hidden=1"))
    End Sub

    ''' <summary>Show/Hide Envelope hides the footprint envelopes and the assembly envelopes (as a copied cavity's envelope data draws them).</summary>
    <Fact>
    Public Sub ShowHideFPEnvelope_HidesTheFootprintAndAssemblyEnvelopes()
        Dim strPart As String = MakePart(1)
        File.WriteAllText(strPart, File.ReadAllText(strPart).Replace("param.CavityAxisData=3:0;-1;0", "param.CavityAxisData=3:0;-1;0" & vbTab & "param.Free9=3:L;-10;-10;10;-10"))
        File.AppendAllText(strPart, "ProfileFeature" & vbTab & "Sketch9" & vbTab & "point=0,0,0" & vbLf & " Attribute" & vbTab & "EIDcv-0" & vbTab & "definition=VestMDTools" & vbTab & "param.REFFEATUREID=3:" & vbLf)
        RunHost(strPart, "1000", "call e Copy Cut-Revolve0 false 0 0", "ray 0.02 0.01 0 0 -1 0", "set txtComponentID V2", "click cmdOK",
                "call e ShowHideFPEnvelope", "set chkFootprintEnvelope 0", "set chkAssemblyEnvelope 0", "click cmdOK")
        Assert.All({"Sketch9", "V2-CV-Envelope"}, Sub(s) Assert.Contains(File.ReadAllLines(Path.Combine(strFolder, "out.txt")), Function(l) l.StartsWith("ProfileFeature" & vbTab & s & vbTab) AndAlso l.Contains("hidden=1")))
    End Sub

    ''' <summary>Align takes the picked cavity with its undercut, as Move does.</summary>
    <Fact>
    Public Sub AlignCavities_BringsThePickedCavityOntoTheFirstAlongTheAxis()
        RunHost(AddUndercut(MakePart(2)), "1000", "collect c1 Cut-Revolve1", "call e MoveCavity $c1", "set txtX 5", "set txtZ 10", "click cmdOK",
                "call e AlignCavities Cut-Revolve1", "select Cut-Revolve0", "set optZ 1", "click cmdOK")
        Dim oCavity As CavityData = Nothing, oFace As Face2 = Nothing, oCenter As MathPoint = Nothing
        Dim oDoc As ModelDoc2 = OpenOutput(oCavity)
        Assert.True(oCavity.GetCavityFace(oFace))
        Assert.Equal({0, 0, 0.01}, CType(oFace.GetBox(), Double()).Take(3))
        Assert.True(New CavityData(New SldWorks(), oDoc.FeatureByName("Cut-Revolve0_UC"), oDoc, swLengthUnit_e.swMM).CavityCenterModelCord(oCenter))
        Assert.Equal({0.004, -0.016, 0.01}, CType(oCenter.ArrayData, Double()).Select(Function(d) Math.Round(d, 6) + 0))
    End Sub

    ''' <summary>Mounting holes of the bolt-hole cavity the add-in hands on, at the corners of the picked manifold face (its size from the part's properties).</summary>
    <Fact>
    Public Sub InsertMountingHoles_CutsFourHolesInsetFromTheFaceCorners()
        Dim strPart As String = MakePart(1)
        File.WriteAllText(strPart, String.Join(vbLf, "property" & vbTab & "ManifoldLength" & vbTab & "100", "property" & vbTab & "ManifoldWidth" & vbTab & "80", "property" & vbTab & "ManifoldThickness" & vbTab & "60", File.ReadAllText(strPart)))
        RunHost(strPart, "1000", "new l BrileRex.frmSpecifyLocation $app $doc swMM nothing nothing nothing nothing nothing", "ray 0.03 0.01 -0.02 0 -1 0", "call l TakeLocation",
                "new hc VelviNex.Cavity", "call hc set_ComponentID MH", "call hc set_CavityType BH", "call hc set_Circle0Dia 8", "call hc set_Circle0Depth 20",
                "call e InsertMountingHolesHyDrawInterface $hc 4 false false 10", "click cmdOK")
        Dim oHole As CavityData = Nothing, oCenter As MathPoint = Nothing
        Dim oDoc As ModelDoc2 = OpenOutput(oHole, "MH4-BH")
        Assert.Equal({"RevCut", "RevCut", "RevCut"}, {"MH1-BH", "MH2-BH", "MH3-BH"}.Select(Function(s) oDoc.FeatureByName(s).GetTypeName2()))
        Assert.Equal("8", oHole.Circle0Dia)
        Assert.True(oHole.CavityCenterModelCord(oCenter))
        Assert.Equal({0.09, 0, -0.07}, CType(oCenter.ArrayData, Double()).Select(Function(d) Math.Round(d, 6)))
    End Sub

    ''' <summary>Mounting holes from the menu: the dialog offers the tooling library's bolt-hole cavities; the one chosen is cut at the corners of the picked face under the typed ID.</summary>
    <Fact>
    Public Sub InsertMountingHoles_CutsTheLibraryBoltHoleChosenInTheDialog()
        Dim strPart As String = MakePart(1)
        File.WriteAllText(strPart, String.Join(vbLf, "property" & vbTab & "ManifoldLength" & vbTab & "100", "property" & vbTab & "ManifoldWidth" & vbTab & "80", "property" & vbTab & "ManifoldThickness" & vbTab & "60", File.ReadAllText(strPart)))
        RunHost(strPart, "1000", "new l BrileRex.frmSpecifyLocation $app $doc swMM nothing nothing nothing nothing nothing", "ray 0.03 0.01 -0.02 0 -1 0", "call l TakeLocation",
                "call e InsertMountingHoles", "set txtDist 10", "set txtComponentID MH", "set lstLibraryName Standard", "set lstCavityName BH-THRU", "click cmdOK")
        Dim oHole As CavityData = Nothing
        OpenOutput(oHole, "MH4-BH")
        Assert.True(oHole.PrepareCavityForRead())
        Assert.Equal({"5.5", "40", "DR-5.5"}, {oHole.GetCircleDia(0), oHole.GetCircleDepth(1), oHole.GetMachineTool(1)})
    End Sub

    ''' <summary>Delete takes the picked cavity with its undercut.</summary>
    <Fact>
    Public Sub deleteCavity_RemovesThePickedCavity()
        RunHost(AddUndercut(MakePart(2)), "1000", "call e deleteCavity $c false false")
        Dim oDoc As ModelDoc2 = OpenOutput(Nothing)
        Assert.Null(oDoc.FeatureByName("Cut-Revolve0"))
        Assert.Null(oDoc.FeatureByName("Cut-Revolve0_UC"))
        Assert.NotNull(oDoc.FeatureByName("Cut-Revolve1"))
    End Sub

    <Fact>
    Public Sub SuppressUnsuppressCavity_SuppressesAnUnsuppressedCavityAndBack()
        RunHost(MakePart(1), "1000", "call e SuppressUnsuppressCavity $c false", "save " & Path.Combine(strFolder, "once.txt"), "call e SuppressUnsuppressCavity $c false")
        Dim oOnce As ModelDoc2 = New SldWorks().OpenDoc6(Path.Combine(strFolder, "once.txt"), 1, 0, "", 0, 0)
        Assert.True(oOnce.FeatureByName("Cut-Revolve0").IsSuppressed2(1, Nothing)(0))
        Assert.False(OpenOutput(Nothing).FeatureByName("Cut-Revolve0").IsSuppressed2(1, Nothing)(0))
    End Sub

    ''' <summary>Move takes the cavity with its undercut, and a footprint's cavity with the whole footprint and their O-ring grooves, by the typed distances.</summary>
    <Fact>
    Public Sub MoveCavity_MovesTheCutByTheTypedDistances()
        RunHost(AddUndercut(MakePart(1)), "1000", "call e MoveCavity $c", "set txtX 5", "set txtZ -2", "click cmdOK", "call e InsertNewCavity", "set lstCavityName D03", "set txtComponentID M1",
                "click cmdOK", "ray 0.1 0.01 0.05 0 -1 0", "click cmdOK", "collect m M1-D03", "call e MoveCavity $m", "set txtX 5", "set txtZ -2", "click cmdOK")
        Dim oCavity As CavityData = Nothing, oCenter As MathPoint = Nothing
        Dim oDoc As ModelDoc2 = OpenOutput(oCavity)
        Assert.True(oCavity.CavityCenterModelCord(oCenter))
        Assert.Equal({0.005, 0, -0.002}, CType(oCenter.ArrayData, Double()))
        Dim oFace As Face2 = Nothing
        Assert.True(oCavity.GetCavityFace(oFace))
        Assert.Equal({0.005, 0, -0.002}, CType(oFace.GetBox(), Double()).Take(3))
        ' The undercut from (4, -16, 0) mm, BH2 from (140.5, 0, 50) and P's groove from P's (121.5, 0, 24.1).
        Dim Center = Function(s As String)
                         Call New CavityData(New SldWorks(), oDoc.FeatureByName(s), oDoc, swLengthUnit_e.swMM).CavityCenterModelCord(oCenter)
                         Return CType(oCenter.ArrayData, Double()).Select(Function(d) Math.Round(d, 6) + 0)
                     End Function
        Assert.Equal({0.009, -0.016, -0.002, 0.1455, 0, 0.048, 0.1265, 0, 0.0221}, {"Cut-Revolve0_UC", "M1-BH2", "M1-P-ORing"}.SelectMany(Center))
    End Sub

    <Fact>
    Public Sub Copy_MakesTheCavityAgainAtThePickedPoint()
        RunHost(MakePart(1), "1000", "call e Copy Cut-Revolve0 false 0 0", "ray 0.02 0.01 0 0 -1 0", "set txtComponentID V2", "click cmdOK")
        Dim oCopy As CavityData = Nothing, oCenter As MathPoint = Nothing
        Assert.NotNull(OpenOutput(oCopy, "V2-CV").FeatureByName("Cut-Revolve0"))
        Assert.True(oCopy.PrepareCavityForRead())
        Assert.Equal({"12", "30", "P"}, {oCopy.Circle1Dia, oCopy.GetCircleDepth(1), oCopy.Port1NetName})
        Assert.True(oCopy.CavityCenterModelCord(oCenter))
        Assert.Equal({0.02, 0, 0}, CType(oCenter.ArrayData, Double()).Select(Function(d) Math.Round(d, 6)))
    End Sub

    ''' <summary>Cut and Paste moves a cavity, and footprint D03 with its library groove on P whole: its dash number, machining step and radius from the axis.</summary>
    <Fact>
    Public Sub CutAndPaste_MovesTheCavityToThePickedPoint()
        RunHost(MakePart(1), "1000", "call e CutAndPaste Cut-Revolve0", "ray 0.02 0.01 0 0 -1 0", "set txtComponentID V2", "click cmdOK", "call e InsertNewCavity", "set lstCavityName D03",
                "set txtComponentID M1", "click cmdOK", "ray 0.1 0.01 0.05 0 -1 0", "click cmdOK", "call e CutAndPaste M1-D03", "ray 0.02 0.01 0.04 0 -1 0", "set txtComponentID M2", "click cmdOK")
        Dim oPasted As CavityData = Nothing, oCenter As MathPoint = Nothing
        Dim oDoc As ModelDoc2 = OpenOutput(oPasted, "V2-CV")
        Assert.Null(oDoc.FeatureByName("Cut-Revolve0"))
        Assert.True(oPasted.CavityCenterModelCord(oCenter))
        Assert.Equal({0.02, 0, 0}, CType(oCenter.ArrayData, Double()).Select(Function(d) Math.Round(d, 6)))
        Dim oGroove As New CavityData(New SldWorks(), oDoc.FeatureByName("M2-P-ORing"), oDoc, swLengthUnit_e.swMM)
        Assert.Equal({"012", "EM-2"}, {oGroove.CavityName, oGroove.GetMachineTool(1)})
        ' P's new centre is (41.5, 0, 14.1) mm; the face groove runs from its outer diameter 12.9 mm 2.4 mm (its width) inward, 1.4 mm (its length) down the axis.
        Assert.Equal({0.04555, -0.0014, 0.0141}, ModelPoints(oDoc.FeatureByName("M2-P-ORing").GetFirstSubFeature().GetSpecificFeature2())(3).Select(Function(d) Math.Round(d, 6) + 0))
    End Sub

    ''' <summary>Cut and Paste takes the cavity's orifice plug along, its Free1 naming the cavity's ID in capitals: the plug leaves its old place and is drilled again (a hole-wizard hole) in the pasted cavity.</summary>
    <Fact>
    Public Sub CutAndPaste_TakesTheOrificePlugAlong()
        Dim strPart As String = MakePart(1)
        File.AppendAllText(strPart, String.Join(vbTab, "RevCut", "Cut-Revolve1") & vbLf & String.Join(vbTab, " ProfileFeature", "Sketch", "point=0,0,0", "point=0,-0.01,0", "segment=0,1,c") & vbLf &
                           String.Join(vbTab, " Attribute", "CavityAttributes", "definition=MDToolsS / WCCavityAttributes6_1", "param.CavityID=3:op-0", "param.CavityType=3:OP", "param.CircleDia0=3:4", "param.CircleDepth0=3:10", "param.Free1=3:CV-0") & vbLf)
        Dim strTree As String = RunHost(strPart, "1000", "call e CutAndPaste Cut-Revolve0", "ray 0.02 0.01 0 0 -1 0", "set txtComponentID V2", "click cmdOK", "tree")
        Assert.DoesNotContain(vbLf & "RevCut Cut-Revolve1" & vbLf, strTree)
        Assert.Contains(vbLf & "AdvHoleWzd ", strTree)
    End Sub

    ''' <summary>A copy of a cavity with envelope data (Free9) gets its envelope on the face it is cut into, square to its axis.</summary>
    <Fact>
    Public Sub Copy_DrawsTheEnvelopeOnTheCavityFace()
        Dim strPart As String = MakePart(1)
        File.WriteAllText(strPart, File.ReadAllText(strPart).Replace("param.CavityAxisData=3:0;-1;0", "param.CavityAxisData=3:0;-1;0" & vbTab & "param.Free9=3:L;-10;-10;10;-10;L;10;-10;10;10"))
        RunHost(strPart, "1000", "call e Copy Cut-Revolve0 false 0 0", "ray 0.02 0.01 0 0 -1 0", "set txtComponentID V2", "click cmdOK")
        Dim oSketch As Sketch = OpenOutput(Nothing).FeatureByName("V2-CV-Envelope").GetSpecificFeature2()
        Dim oPoints As SketchPoint() = CType(oSketch.GetSketchPoints2(), Object()).Cast(Of SketchPoint)().ToArray()
        Assert.Equal(4, oPoints.Length)
        Assert.All(oPoints, Sub(p) Assert.Equal(0, p.Y, 6))
        Assert.Equal({-0.01, 0.01}, oPoints.Select(Function(p) Math.Round(p.Z, 6)).Distinct().OrderBy(Function(d) d))
    End Sub

    ''' <summary>The add-in's insert: a cavity structure cut at the face and point picked for it.</summary>
    Private ReadOnly strInsertCavity() As String = {"new l BrileRex.frmSpecifyLocation $app $doc swMM nothing nothing nothing nothing nothing", "ray 0.03 0.01 0 0 -1 0", "call l TakeLocation",
        "new s VESTCavityStructure985.CCavityStructure", "call s set_CavityID c3", "call s set_FootPrintID c3", "call s set_CavityType CV", "call s set_ComponentID V3", "call s SetCircleDia 0 16",
        "call s SetCircleDia 1 10", "call s SetCircleDepth 1 25", "new fp VESTCavityStructure985.CCavityStructs", "new cr CavityByRevolution_NET.CavityByRevolution $app $doc swMM", "call cr InsertCavityNew $s $fp CV3 0 0"}

    ''' <summary>Insert Cavity: the dialog lists the shipped tooling library's cavities (005 over the Access engine's stand-in); the one chosen is cut at the picked point with its library steps and the typed ID.</summary>
    <Fact>
    Public Sub InsertNewCavity_CutsTheLibraryCavityChosenInTheDialog()
        RunHost(MakePart(1), "1000", "call e InsertNewCavity", "set lstCavityName CVT-10-2", "set txtComponentID V1", "click cmdOK", "ray 0.03 0.01 0 0 -1 0", "click cmdOK")
        Dim oCavity As CavityData = Nothing
        Dim oSketch As Sketch = OpenOutput(oCavity, "V1-CV").FeatureByName("V1-CV").GetFirstSubFeature().GetSpecificFeature2()
        Assert.True(oCavity.PrepareCavityForRead())
        Assert.Equal({"CV", "12.7", "48"}, {oCavity.CavityType, oCavity.GetCircleDia(4), oCavity.GetCircleDepth(4)})
        ' It bores into the block from the picked point along the face's normal; the library's step angles shape it: flat shoulders,
        ' and the drill's point (59° to the axis) below its 48 mm.
        Dim dTip() As Double = ModelPoints(oSketch).OrderBy(Function(d) d(1)).First()
        Assert.Equal({0.03, Math.Round(-0.048 - 0.00635 / Math.Tan(59 * Math.PI / 180), 6), 0}, dTip.Select(Function(d) Math.Round(d, 6)))
    End Sub

    ''' <summary>Insert Cavity with Multiple Cavities checked comes back after each insertion and cuts the next cavity chosen in it.</summary>
    <Fact>
    Public Sub InsertNewCavity_InMultipleModeCutsEachCavityChosen()
        RunHost(MakePart(1), "1000", "call e InsertNewCavity", "set chkMutipleCavity 1", "set lstCavityName CVT-10-2", "set txtComponentID V1", "click cmdOK", "ray 0.03 0.01 0 0 -1 0", "click cmdOK",
                "set lstCavityName CVT-10-2", "set txtComponentID V2", "click cmdOK", "ray 0.06 0.01 0 0 -1 0", "click cmdOK")
        Dim oDoc As ModelDoc2 = OpenOutput(Nothing)
        Assert.All({"V1-CV", "V2-CV"}, Sub(s) Assert.NotNull(oDoc.FeatureByName(s)))
    End Sub

    ''' <summary>A footprint from the library, from the insert dialog and from the schematic (not mirrored): its pattern is cut at its points under its ID, with the library's mandatory O-ring grooves on P and T.</summary>
    <Theory>
    <InlineData("call e InsertNewCavity", "set lstCavityName D03", "set txtComponentID M1", "click cmdOK")>
    <InlineData("new cav VelviNex.Cavity", "call cav set_CavityName D03", "call cav set_LibraryName Standard", "call cav set_ComponentID M1", "call cav set_CavityID m1", "collect cavs $cav", "call e InsertCavityfromSchematic $cavs false true nothing false false")>
    Public Sub InsertFootprint_CutsThePatternWithItsMandatoryGrooves(ParamArray strLines() As String)
        RunHost(MakePart(1), "1000", strLines.Concat({"ray 0.03 0.01 0 0 -1 0", "click cmdOK"}).ToArray())
        Dim oDoc As ModelDoc2 = OpenOutput(Nothing)
        Assert.All({"M1-P", "M1-T", "M1-BH4", "M1-P-ORing", "M1-T-ORing"}, Sub(s) Assert.NotNull(oDoc.FeatureByName(s)))
        Assert.Null(oDoc.FeatureByName("M1-BH3-ORing"))
        AssertFootprintM1(oDoc)
    End Sub

    ''' <summary>The add-in's insert: a cavity structure cut at the face and point picked for it; the cut opens on the picked face.</summary>
    <Fact>
    Public Sub InsertCavityNew_CutsTheStructuresCavityAtThePickedPoint()
        RunHost(MakePart(1), "1000", strInsertCavity)
        Dim oCavity As CavityData = Nothing, oFace As Face2 = Nothing
        OpenOutput(oCavity, "V3-CV")
        Assert.True(oCavity.PrepareCavityForRead())
        Assert.Equal({"10", "25"}, {oCavity.Circle1Dia, oCavity.GetCircleDepth(1)})
        Assert.True(oCavity.GetCavityFace(oFace))
        Assert.Equal({0.03, 0, 0}, CType(oFace.GetBox(), Double()).Take(3).Select(Function(d) Math.Round(d, 6)))
        Assert.Equal({0, 1, 0}, CType(oFace.Normal, Double()).Select(Function(d) Math.Round(d, 6)))
    End Sub

    ''' <summary>A single-step cavity, a flat 10 mm drill 20 mm deep with a 4 mm port across its bottom: the hole's elements, each going on where the last ended, reach its depth and no deeper.</summary>
    <Fact>
    Public Sub HoleElements_OfASingleStepCavityWithAPortAtItsBottomEndAtItsDepth()
        Dim oApp As New SldWorks()
        Dim oStruct As New CCavityStructure With {.CavityType = "CV", .NumberofPorts = 1}
        oStruct.SetCircleDia(0, "10")
        oStruct.SetCircleDepth(0, "20")
        oStruct.SetCircleAngle(0, "90")
        oStruct.SetPortDiameter(1, "4")
        oStruct.SetPortDepth(1, "0")
        Dim oElements() As AdvancedHoleElementData = Nothing
        Call New BrileRex.CavityByRevolution(oApp, oApp.NewPart(), swLengthUnit_e.swMM).EditCreateCavityWithParamHole(oStruct, True, oElements)
        Assert.Equal(0.02, Math.Round(oElements.Sum(Function(e) e.BlindDepth), 6))
    End Sub

    ''' <summary>Footprint D03 from the insert dialog reads its centre at the picked point, and RotateFootprint turns its cavities, with their O-ring grooves, about it by the angle.</summary>
    <Fact>
    Public Sub RotateFootprint_TurnsTheFootprintByTheAngle()
        RunHost(MakePart(1), "1000", "call e InsertNewCavity", "set lstCavityName D03", "set txtComponentID M1", "click cmdOK", "ray 0.1 0.01 0.05 0 -1 0", "click cmdOK", "collect m M1-D03", "call e RotateFootprint $m ""90""")
        Dim oFootprint As CavityData = Nothing, oCenter As MathPoint = Nothing, oBH2 As MathPoint = Nothing
        Dim oDoc As ModelDoc2 = OpenOutput(oFootprint, "M1-D03")
        Assert.True(oFootprint.CavityCenterModelCord(oCenter) AndAlso New CavityData(New SldWorks(), oDoc.FeatureByName("M1-BH2"), oDoc, swLengthUnit_e.swMM).CavityCenterModelCord(oBH2))
        ' BH2, 40.5 mm along X from the pattern's origin at the picked point, lies 40.5 mm along Z after the quarter turn.
        Assert.Equal({0.1, 0, 0.05, 0.1, 0, 0.0905}, CType(oCenter.ArrayData, Double()).Concat(CType(oBH2.ArrayData, Double())).Select(Function(d) Math.Round(d, 6) + 0))
        Assert.Equal("90", oFootprint.FPEnvelopeAngle)
        ' P's mandatory groove turns with P, from (121.5, 0, 24.1) mm: its profile's axis starts at P's new centre.
        Assert.Equal({0.1259, 0, 0.0715}, ModelPoints(oDoc.FeatureByName("M1-P-ORing").GetFirstSubFeature().GetSpecificFeature2())(0).Select(Function(d) Math.Round(d, 6) + 0))
    End Sub

    ''' <summary>Two library cavities and footprint D03 from the insert dialog (the single cavities' footprint IDs blank): turning one cavity, then the footprint, deleting the footprint (with its grooves), and cutting and pasting the cavity leave the other cavity as it was.</summary>
    <Fact>
    Public Sub RotateDeleteAndCutAndPaste_TouchOnlyTheirOwnCavities()
        Dim Insert = Function(strName As String, strID As String, strRay As String) {"call e InsertNewCavity", "set lstCavityName " & strName, "set txtComponentID " & strID, "click cmdOK", strRay, "click cmdOK"}
        RunHost(MakePart(1), "1000", Insert("CVT-10-2", "V1", "ray 0.03 0.01 0 0 -1 0").Concat(Insert("CVT-10-2", "V5", "ray 0.06 0.01 0.02 0 -1 0")).Concat(Insert("D03", "M1", "ray 0.1 0.01 0.05 0 -1 0")).Concat(
                {"collect v V1-CV", "call e RotateFootprint $v ""90""", "collect m M1-D03", "call e RotateFootprint $m ""90""", "call e deleteCavity $m true false",
                 "call e CutAndPaste V1-CV", "ray 0.02 0.01 0.04 0 -1 0", "set txtComponentID V2", "click cmdOK"}).ToArray())
        Dim oCavity As CavityData = Nothing, oCenter As MathPoint = Nothing
        Dim oDoc As ModelDoc2 = OpenOutput(oCavity, "V5-CV")
        Assert.All({"M1-BH1", "M1-P-ORing"}, Sub(s) Assert.Null(oDoc.FeatureByName(s)))
        Assert.True(oCavity.PrepareCavityForRead() AndAlso oCavity.CavityCenterModelCord(oCenter))
        Assert.Equal({0.06, 0, 0.02}, CType(oCenter.ArrayData, Double()).Select(Function(d) Math.Round(d, 6) + 0))
        Assert.NotEqual("90", oCavity.FPEnvelopeAngle)
    End Sub

    <Fact>
    Public Sub InsertXDrillPlug_CutsTheDrillAtThePickedPoint()
        ' OK with no depth says so and leaves the dialog open for it.
        Assert.Contains("message: MDTools: Depth should be greater than zero", RunHost(MakePart(1), "1000", "call e InsertXDrillPlug", "ray 0.02 0.01 0.005 0 -1 0", "set txtDiameter 6", "click cmdOK", "set txtDepth 20", "click cmdOK"))
        Dim oDrill As CavityData = Nothing, oFace As Face2 = Nothing
        Assert.Equal("RevCut", OpenOutput(oDrill, "XD1").FeatureByName("XD1").GetTypeName2())
        Assert.Equal({"XD", "6"}, {oDrill.CavityType, oDrill.Circle0Dia})
        Assert.True(oDrill.GetCavityFace(oFace))
        Assert.Equal({0.02, 0, 0.005}, CType(oFace.GetBox(), Double()).Take(3))
    End Sub

    ''' <summary>A cavity the program inserted stores no axis: its revolve axis serves, so its footprint turns and an O-ring groove is cut around it.</summary>
    <Fact>
    Public Sub InsertedCavity_TurnsAndTakesAnORingGrooveAboutItsAxis()
        RunHost(MakePart(1), "1000", strInsertCavity.Concat({"collect v V3-CV", "call e RotateFootprint $v ""90"""}).ToArray())
        Dim oCavity As CavityData = Nothing, oAxis As MathVector = Nothing
        Dim oDoc As ModelDoc2 = OpenOutput(oCavity, "V3-CV")
        Assert.Equal("90", oCavity.FPEnvelopeAngle)
        Assert.True(oCavity.CavityAxis(oAxis))
        Assert.Equal({0, -1, 0}, CType(oAxis.ArrayData, Double()).Select(Function(d) Math.Round(d, 6)))
        Assert.True(New VESTORingGroove985.OringGroove(New SldWorks(), oDoc, swLengthUnit_e.swMM).CreateOringGroove(oCavity, 6, "14", 2, 1.5, "-010", False, 16, "", Nothing, False, "?"))
        Assert.Equal("RevCut", oDoc.FeatureByName("V3-CV-ORing").GetTypeName2())
    End Sub

    ''' <summary>The O-ring groove dialog (frmMirrorCopy opens it from an O-ring cell) on a folder without the tooling library: the code's own message, and OK with no groove chosen clears the O-ring it was given.</summary>
    <Fact>
    Public Sub FrmOring_OKWithNoGrooveChosenClearsTheORing()
        Dim strOutput As String = RunHost(MakePart(1), "1000", "new o BrileRex.FrmOring nolib MM false 20 -010 6 9 1.5", "call o Show", "click cmdOK", "call o get_DashNumber", "call o get_isCancelClicked")
        Assert.Contains("message: MDTools: Migrate your MDTools library to current version", strOutput)
        Assert.Contains("get_DashNumber -> " & vbLf, strOutput)
        Assert.Contains("get_isCancelClicked -> False", strOutput)
    End Sub

    ''' <summary>Opened with an O-ring that the step's grooves no longer list, the dialog preselects no groove, so OK gives back none.</summary>
    <Fact>
    Public Sub FrmOring_OKWithTheGivenORingNoLongerListedGivesNone()
        Dim strLibrary As String = Path.Combine(Path.GetDirectoryName(GetType(BrileRex.EditCavity).Assembly.Location), "MDToolsLibrary")
        Dim strOutput As String = RunHost(MakePart(1), "1000", "new o BrileRex.FrmOring """ & strLibrary & """ MM false 7.5 999 1 2 3", "call o Show", "click cmdOK", "call o get_DashNumber")
        Assert.Contains("get_DashNumber -> " & vbLf, strOutput)
    End Sub

    ''' <summary>The O-ring groove dialog lists the shipped library's grooves that fit the port's step (not the counterbore one) and gives back the one chosen.</summary>
    <Fact>
    Public Sub FrmOring_GivesTheGrooveChosenFromTheLibrary()
        Dim strLibrary As String = Path.Combine(Path.GetDirectoryName(GetType(BrileRex.EditCavity).Assembly.Location), "MDToolsLibrary")
        Dim strOutput As String = RunHost(MakePart(1), "1000", "new o BrileRex.FrmOring """ & strLibrary & """ MM false 7.5 """" """" """" """"", "call o Show", "choose DgvOringsData 013", "click cmdOK", "call o get_DashNumber", "call o get_ID")
        Assert.Contains("get_DashNumber -> 013" & vbLf, strOutput)
        Assert.Contains("get_ID -> 10.82" & vbLf, strOutput)
    End Sub

    ''' <summary>The schematic insert of a mirrored footprint: the library's D03 pattern comes through Mirror Footprint, whose bolt-hole list offers the library's through hole for the tapped ones, and whose O-ring list takes a library groove for port A; OK cuts the mirrored pattern with them, the groove with its machining step.</summary>
    <Fact>
    Public Sub InsertCavityfromSchematic_MirrorsTheFootprintWithThroughBoltHolesAndTheChosenGroove()
        RunHost(MakePart(1), "1000", "call e set_MirrorFPCallHydrawSchematic true", "new cav VelviNex.Cavity", "call cav set_CavityName D03", "call cav set_LibraryName Standard",
                "call cav set_ComponentID M1", "call cav set_CavityID m1", "collect cavs $cav", "call e InsertCavityfromSchematic $cavs false true nothing false false",
                "choose DgvOrings A ""Dash #""", "choose DgvOringsData 013", "click cmdOK", "click cmdOK", "ray 0.03 0.01 0 0 -1 0", "click cmdOK")
        Dim oBoltHole As CavityData = Nothing, oGroove As CavityData = Nothing
        OpenOutput(oBoltHole, "M1-BH1")
        Assert.True(oBoltHole.PrepareCavityForRead())
        Assert.Equal({"5.5", "ISO 4401-03-Mirrored"}, {oBoltHole.GetCircleDia(0), oBoltHole.FootPrintOEMName})
        ' The library's mandatory grooves go on P and T, not on the bolt holes listed before them.
        Dim oDoc As ModelDoc2 = OpenOutput(oGroove, "M1-A-ORing")
        Assert.All({"M1-P-ORing", "M1-T-ORing"}, Sub(s) Assert.NotNull(oDoc.FeatureByName(s)))
        Assert.Null(oDoc.FeatureByName("M1-BH3-ORing"))
        Assert.True(oGroove.PrepareCavityForRead())
        Assert.Equal({"14.5", "Groove", "EM-2"}, {oGroove.GetCircleDia(0), oGroove.GetMachineOperation(1), oGroove.GetMachineTool(1)})
        AssertFootprintM1(oDoc)
    End Sub

    ''' <summary>Mirror Footprint with no footprint handed to it: no bolt holes listed, and OK makes nothing.</summary>
    <Fact>
    Public Sub frmMirrorCopy_OKWithNoBoltHolesListedMakesNothing()
        Dim strOutput As String = RunHost(MakePart(1), "1000", "new m BrileRex.frmMirrorCopy $app $doc swMM", "call m Show", "click cmdOK", "call m get_DialogResult")
        Assert.Contains("get_DialogResult -> None", strOutput)
    End Sub

    ''' <summary>Without the add-in's own access code the lock check applies: a part past ten cavities is refused and nothing is done.</summary>
    <Fact>
    Public Sub LockCheck_RefusesEditingPastTenCavities()
        Dim strOutput As String = RunHost(MakePart(11), "0", "call e deleteCavity $c false false")
        Assert.Contains("at most 10 cavities", strOutput)
        Assert.NotNull(OpenOutput(Nothing).FeatureByName("Cut-Revolve0"))
        RunHost(MakePart(10), "0", "call e deleteCavity $c false false")
        Assert.Null(OpenOutput(Nothing).FeatureByName("Cut-Revolve0"))
    End Sub
End Class

Public Class CavityStructureTests
    ''' <summary>A cavity's data survives its string form, the one stored in the feature attribute.</summary>
    <Fact>
    Public Sub StringFormRoundTrip()
        Dim oStruct As New CCavityStructure With {.CavityID = "C1", .CavityType = "CV", .ComponentID = "V1"}
        oStruct.Circle0Dia = "0.75"
        oStruct.Circle12Depth = "1.5"
        oStruct.Port2NetName = "P"
        oStruct.ORing3Width = "0.1"
        oStruct.SetAddedOperation(2, New CCavityStructure.AddedOperation With {.StepIndex = 4, .Dia = "0.2"})
        Dim oRead As CCavityStructure = CCavityStructure.ReadFromString(oStruct.GetString())
        Assert.Equal("V1", oRead.ComponentID)
        Assert.Equal("0.75", oRead.GetCircleDia(0))
        Assert.Equal("1.5", oRead.Circle12Depth)
        Assert.Equal("P", oRead.GetPortNetName(2))
        Assert.Equal("0.1", oRead.ORing3Width)
        Assert.Equal(4, oRead.GetAddedOperation(2).StepIndex)
        Assert.Equal(-1, oRead.GetAddedOperation(1).StepIndex)
        Assert.Equal(1, oRead.NumberOfSteps)
    End Sub

    <Fact>
    Public Sub TextThatIsNoStructureReadsAsNothing()
        Assert.Null(CCavityStructure.ReadFromString("not a cavity"))
    End Sub
End Class

Imports System.IO
Imports SolidWorks.Interop.sldworks
Imports VESTCavityStructure985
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
        Dim oStart As New ProcessStartInfo("mono", String.Format("""{0}"" --load ""{1}"" ""{2}""", Path.Combine(strBin, "VestHost.exe"), Path.Combine(strBin, "FenleVio.dll"), strPart)) With {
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

    ''' <summary>
    ''' The undercut dialogs host the WPF cross-section control, which Mono cannot load; their OK
    ''' draws the undercut with DrawUndercutFeature, run here as they call it.
    ''' </summary>
    <Fact>
    Public Sub Undercut_IsCutIntoTheCavityAndReadsBackItsGeometry()
        Dim strOutput As String = RunHost(MakeCavityPart(), "call doc FeatureByName Cut-Revolve",
                                          "call s DrawUndercutFeature $result UC1 0 0.004 0.012 0.006 0 P """" """" False nothing False False",
                                          "call doc FeatureByName UC1", "new u UnderCutdata_NET.UnderCutdata $app $result $doc swMM",
                                          "call u get_Circle0Depth", "call u get_Circle0Angle", "call u get_ParentCavityID")

        Assert.Equal("RevCut", OpenOutput().FeatureByName("UC1").GetTypeName2())
        Assert.Contains("get_Circle0Depth -> 12", strOutput)
        Assert.Contains("get_Circle0Angle -> 4", strOutput)
        Assert.Contains("get_ParentCavityID -> cv-1", strOutput)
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

End Class

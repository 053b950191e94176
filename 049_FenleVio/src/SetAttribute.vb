' Builds SolidWorks attribute definitions that tag cavity features as undercuts or slots, fills
' instances of them, and attaches a reference-ID attribute to a feature. Each Create routine
' declares a fixed list of named parameters on an AttributeDef and registers it. The matching
' AddAttributeValue routine looks up those names on an Attribute instance and writes a value into
' each, so it expects an instance of a definition built by its paired Create routine. Values are
' mostly strings stored for all configurations, several are name;value pairs joined with a
' semicolon, and blank entries are written as a single space. Failures in the Create and
' AddAttributeValue routines show a localized critical dialog instead of raising, and the public
' UndercutEquationIndex is the only shared state a caller can change.
Option Strict Off
Option Explicit On

Imports SolidWorks.Interop.swconst
Imports SolidWorks.Interop.sldworks
Module SetAttribute
    ''' <summary>
    ''' Module-wide counter shared with callers. AddAttributeValueForUnderCut converts it with
    ''' ToString and stores it in Free10, so 0 is written unless a caller assigns another value
    ''' first. Nothing in this module assigns it, so every undercut filled between two caller
    ''' updates receives the same number.
    ''' </summary>
    Public UndercutEquationIndex As Integer = 0
    ''' <summary>
    ''' A single localizer, created when the module is first used and shared by every method here.
    ''' It is only used to look up the text of the error dialogs shown from the L0 handlers.
    ''' </summary>
    Dim resManager As VestLocalization.ResManager = New VestLocalization.ResManager
    ''' <summary>
    ''' Returns a newly generated GUID in its default 36-character hyphenated text form. It reads
    ''' and keeps no state, so each call yields a fresh random value.
    ''' </summary>
    Public Function GetGUID() As String
        Dim id As Guid = Guid.NewGuid()
        Return id.ToString
    End Function

    ''' <summary>
    ''' Declares every parameter an undercut attribute carries and then registers the definition.
    ''' AddAttributeValueForUnderCut later looks these names up one by one, so a name it writes must
    ''' exist here, and a name declared here but not written there keeps the default given here.
    ''' </summary>
    Public Sub CreateAttributeForUnderCut(ByRef oAttset As AttributeDef)
        ' A failing AddParameter jumps to L0, which skips Register, so the definition is
        ' registered only when the whole list was added.
        On Error GoTo L0
        oAttset.AddParameter("CavityID", swParamType_e.swParamTypeString, 0, 0)
        ' CavityVersion and SoftwareVersion get literal defaults here, and
        ' AddAttributeValueForUnderCut writes the same two literals again, so a change in one
        ' place needs the same change in the other.
        oAttset.AddParameter("CavityVersion", swParamType_e.swParamTypeString, "2", 0)
        oAttset.AddParameter("SoftwareVersion", swParamType_e.swParamTypeString, "985", 0)
        oAttset.AddParameter("CavityIDMachining", swParamType_e.swParamTypeString, 0, 0)
        oAttset.AddParameter("AngleAlpha", swParamType_e.swParamTypeString, 0, 0)
        oAttset.AddParameter("AngleBeta", swParamType_e.swParamTypeString, 0, 0)
        oAttset.AddParameter("FPEnvelopeAngle", swParamType_e.swParamTypeString, 0, 0)
        oAttset.AddParameter("Port1NetName", swParamType_e.swParamTypeString, 0, 0)
        oAttset.AddParameter("CavityName", swParamType_e.swParamTypeString, 0, 0)
        oAttset.AddParameter("CavityType", swParamType_e.swParamTypeString, 0, 0)
        oAttset.AddParameter("ThreadSize", swParamType_e.swParamTypeString, 0, 0)
        oAttset.AddParameter("ThreadPitch", swParamType_e.swParamTypeString, 0, 0)
        oAttset.AddParameter("ThreadCircle", swParamType_e.swParamTypeString, 0, 0)
        oAttset.AddParameter("ThreadClass", swParamType_e.swParamTypeString, 0, 0)
        oAttset.AddParameter("ThreadCircle1", swParamType_e.swParamTypeString, 0, 0)
        oAttset.AddParameter("ThreadSize1", swParamType_e.swParamTypeString, 0, 0)
        oAttset.AddParameter("ThreadPitch1", swParamType_e.swParamTypeString, 0, 0)
        oAttset.AddParameter("ThreadClass1", swParamType_e.swParamTypeString, 0, 0)
        oAttset.AddParameter("NumberofPorts", swParamType_e.swParamTypeString, 0, 0)
        Dim iCount As Integer
        ' Declares seven machining steps, each stored as four parallel parameters named with the
        ' step number. Pass 1 yields MachineOperation1, MachineTool1, MachineDia1 and
        ' MachineDepth1, and pass 7 ends with MachineDepth7, giving 28 names in all.
        For iCount = 1 To 7
            oAttset.AddParameter("MachineOperation" & iCount, swParamType_e.swParamTypeString, 0, 0)
            oAttset.AddParameter("MachineTool" & iCount, swParamType_e.swParamTypeString, 0, 0)
            oAttset.AddParameter("MachineDia" & iCount, swParamType_e.swParamTypeString, 0, 0)
            oAttset.AddParameter("MachineDepth" & iCount, swParamType_e.swParamTypeString, 0, 0)
        Next iCount
        oAttset.AddParameter("FootPrintOEMName", swParamType_e.swParamTypeString, 0, 0)
        ' Circles are numbered from 0, unlike the other groups, giving 13 triples from CircleDia0
        ' to CircleAngle12. The value routine puts the caller's pairs into index 0 and blanks
        ' indexes 1 to 12.
        For iCount = 0 To 12
            oAttset.AddParameter("CircleDia" & iCount, swParamType_e.swParamTypeString, 0, 0)
            oAttset.AddParameter("CircleDepth" & iCount, swParamType_e.swParamTypeString, 0, 0)
            oAttset.AddParameter("CircleAngle" & iCount, swParamType_e.swParamTypeString, 0, 0)
        Next iCount
        ' Declares ten O-ring groups with the number in the middle of the name, e.g. pass 3 yields
        ' ORing3CavityDia, ORing3Width and ORing3Depth.
        For iCount = 1 To 10
            oAttset.AddParameter("ORing" & iCount & "CavityDia", swParamType_e.swParamTypeString, 0, 0)
            oAttset.AddParameter("ORing" & iCount & "Width", swParamType_e.swParamTypeString, 0, 0)
            oAttset.AddParameter("ORing" & iCount & "Depth", swParamType_e.swParamTypeString, 0, 0)
        Next iCount
        oAttset.AddParameter("PlugPort", swParamType_e.swParamTypeString, 0, 0)
        oAttset.AddParameter("PlugHeadHeight", swParamType_e.swParamTypeString, 0, 0)
        oAttset.AddParameter("InsertionDepth", swParamType_e.swParamTypeString, 0, 0)
        oAttset.AddParameter("MaxPressure", swParamType_e.swParamTypeString, 0, 0)
        oAttset.AddParameter("AssemblyName", swParamType_e.swParamTypeString, 0, 0)
        oAttset.AddParameter("PortApplicationName", swParamType_e.swParamTypeString, 0, 0)
        oAttset.AddParameter("EnvelopDimensions", swParamType_e.swParamTypeString, 0, 0)
        ' The flag parameters are integer-typed with default 1, and the value routine stores 0
        ' into IsSunCavity and IsFootPrint through SetDoubleValue2.
        oAttset.AddParameter("IsSunCavity", swParamType_e.swParamTypeInteger, 1, 0)
        ' Step0Dia through CavityYDim, and EnvelopDimensions above, are not written by
        ' AddAttributeValueForUnderCut, so its instances keep the defaults declared here.
        oAttset.AddParameter("Step0Dia", swParamType_e.swParamTypeString, 0, 0)
        oAttset.AddParameter("Step0Depth", swParamType_e.swParamTypeString, 0, 0)
        oAttset.AddParameter("Step0Angle", swParamType_e.swParamTypeString, 0, 0)
        oAttset.AddParameter("LSCircleNumber", swParamType_e.swParamTypeString, 0, 0)
        oAttset.AddParameter("LSDepth", swParamType_e.swParamTypeString, 0, 0)
        oAttset.AddParameter("IsFootPrint", swParamType_e.swParamTypeInteger, 1, 0)
        oAttset.AddParameter("FOOTPRINTID", swParamType_e.swParamTypeString, 0, 0)
        oAttset.AddParameter("CavityXDim", swParamType_e.swParamTypeString, 0, 0)
        oAttset.AddParameter("CavityYDim", swParamType_e.swParamTypeString, 0, 0)
        ' Declared with default 0 for undercuts, whereas the slot definition gives the same name
        ' default 1. Each value routine writes the number that matches its own default.
        oAttset.AddParameter("IsDimensionedFromThisCav", swParamType_e.swParamTypeInteger, 0, 0)
        oAttset.AddParameter("StandardSpotfaceDia", swParamType_e.swParamTypeString, 0, 0)
        oAttset.AddParameter("StandardSpotfaceDepth", swParamType_e.swParamTypeString, 0, 0)
        oAttset.AddParameter("MaxCircle12Dia", swParamType_e.swParamTypeString, 0, 0)
        ' Free1 to Free10 get their content only from the value routine. Free1 holds the trimmed
        ' parent cavity ID, Free10 holds UndercutEquationIndex, and the other eight hold a single
        ' space.
        oAttset.AddParameter("Free1", swParamType_e.swParamTypeString, 0, 0)
        oAttset.AddParameter("Free2", swParamType_e.swParamTypeString, 0, 0)
        oAttset.AddParameter("Free3", swParamType_e.swParamTypeString, 0, 0)
        oAttset.AddParameter("Free4", swParamType_e.swParamTypeString, 0, 0)
        oAttset.AddParameter("Free5", swParamType_e.swParamTypeString, 0, 0)
        oAttset.AddParameter("Free6", swParamType_e.swParamTypeString, 0, 0)
        oAttset.AddParameter("Free7", swParamType_e.swParamTypeString, 0, 0)
        oAttset.AddParameter("Free8", swParamType_e.swParamTypeString, 0, 0)
        oAttset.AddParameter("Free9", swParamType_e.swParamTypeString, 0, 0)
        oAttset.AddParameter("Free10", swParamType_e.swParamTypeString, 0, 0)

        ' The four ToolChart groups are spelled out one by one but follow the same 1 to 7
        ' numbering as the Machine group. The value routine writes a single space into all 28 of
        ' them.
        oAttset.AddParameter("ToolChartDepth1", swParamType_e.swParamTypeString, 0, 0)
        oAttset.AddParameter("ToolChartDepth2", swParamType_e.swParamTypeString, 0, 0)
        oAttset.AddParameter("ToolChartDepth3", swParamType_e.swParamTypeString, 0, 0)
        oAttset.AddParameter("ToolChartDepth4", swParamType_e.swParamTypeString, 0, 0)
        oAttset.AddParameter("ToolChartDepth5", swParamType_e.swParamTypeString, 0, 0)
        oAttset.AddParameter("ToolChartDepth6", swParamType_e.swParamTypeString, 0, 0)
        oAttset.AddParameter("ToolChartDepth7", swParamType_e.swParamTypeString, 0, 0)

        oAttset.AddParameter("ToolChartDia1", swParamType_e.swParamTypeString, 0, 0)
        oAttset.AddParameter("ToolChartDia2", swParamType_e.swParamTypeString, 0, 0)
        oAttset.AddParameter("ToolChartDia3", swParamType_e.swParamTypeString, 0, 0)
        oAttset.AddParameter("ToolChartDia4", swParamType_e.swParamTypeString, 0, 0)
        oAttset.AddParameter("ToolChartDia5", swParamType_e.swParamTypeString, 0, 0)
        oAttset.AddParameter("ToolChartDia6", swParamType_e.swParamTypeString, 0, 0)
        oAttset.AddParameter("ToolChartDia7", swParamType_e.swParamTypeString, 0, 0)

        oAttset.AddParameter("ToolChartOperation1", swParamType_e.swParamTypeString, 0, 0)
        oAttset.AddParameter("ToolChartOperation2", swParamType_e.swParamTypeString, 0, 0)
        oAttset.AddParameter("ToolChartOperation3", swParamType_e.swParamTypeString, 0, 0)
        oAttset.AddParameter("ToolChartOperation4", swParamType_e.swParamTypeString, 0, 0)
        oAttset.AddParameter("ToolChartOperation5", swParamType_e.swParamTypeString, 0, 0)
        oAttset.AddParameter("ToolChartOperation6", swParamType_e.swParamTypeString, 0, 0)
        oAttset.AddParameter("ToolChartOperation7", swParamType_e.swParamTypeString, 0, 0)

        oAttset.AddParameter("ToolChartTool1", swParamType_e.swParamTypeString, 0, 0)
        oAttset.AddParameter("ToolChartTool2", swParamType_e.swParamTypeString, 0, 0)
        oAttset.AddParameter("ToolChartTool3", swParamType_e.swParamTypeString, 0, 0)
        oAttset.AddParameter("ToolChartTool4", swParamType_e.swParamTypeString, 0, 0)
        oAttset.AddParameter("ToolChartTool5", swParamType_e.swParamTypeString, 0, 0)
        oAttset.AddParameter("ToolChartTool6", swParamType_e.swParamTypeString, 0, 0)
        oAttset.AddParameter("ToolChartTool7", swParamType_e.swParamTypeString, 0, 0)


        ' Centeroffset later receives a name;value pair and IsBuiltInCavity the caller's integer
        ' flag. These are the last two values AddAttributeValueForUnderCut writes.
        oAttset.AddParameter("Centeroffset", swParamType_e.swParamTypeString, 0, 0)
        oAttset.AddParameter("IsBuiltInCavity", swParamType_e.swParamTypeInteger, 0, 0)

        ' Registering is what lets CreateInstance use this definition. This line is reached only
        ' when every AddParameter above succeeded.
        oAttset.Register()
        Exit Sub
L0:
        ' The error is cleared and reported only through a modal dialog. The caller gets no signal
        ' back from this Sub and cannot tell whether registration happened.
        Err.Clear()
        MsgBox(resManager.GetString("Unabletoaddalltheattributes"), MsgBoxStyle.Critical, "MDTools")
    End Sub

    ''' <summary>
    ''' Fills an undercut instance parameter by parameter and returns True when it reaches the end.
    ''' Each write targets all configurations with an empty configuration name. Most fields receive
    ''' fixed blanks or literals. Only the caller's IDs, angle pairs, circle-0 triple, center
    ''' offset, net name, parent ID and built-in flag vary, and the ByRef string arguments are only
    ''' read.
    ''' </summary>
    Public Function AddAttributeValueForUnderCut(ByRef oAtt As Attribute, ByRef oCavityID As String, ByRef CavityIDMachining As String, ByRef strAngAlphaParamName As String, ByRef strAngAlphaVal As String, ByRef strAngBetaParamName As String, ByRef strAngBetaVal As String, ByRef oCircle0DdiaPName As String, ByRef oCircle0DdiaVal As String, ByRef oCircle0DepthPName As String, ByRef oCircle0DepthVal As String, ByRef oCircle0AnglePName As String, ByRef oCircle0AnglePVal As String, ByRef strCenteroffset As String, ByRef oCenteroffset As String, ByRef NetName As String, ByRef strWorkPlaneParamName As String, ByVal parentCavityID As String, ByVal intIsBuiltInCavity As Integer) As Boolean

        ' Until the switch to Resume Next further down, the first failing lookup or write jumps to
        ' L0. The function then returns its default False, and fields after the failure keep their
        ' previous values.
        On Error GoTo L0
        Dim oPara As Parameter
        Dim strTemp As String

        oPara = oAtt.GetParameter("CavityID")
        Call oPara.SetStringValue2(oCavityID, swInConfigurationOpts_e.swAllConfiguration, "")

        oPara = oAtt.GetParameter("CavityVersion")
        Call oPara.SetStringValue2("2", swInConfigurationOpts_e.swAllConfiguration, "")

        oPara = oAtt.GetParameter("SoftwareVersion")
        Call oPara.SetStringValue2("985", swInConfigurationOpts_e.swAllConfiguration, "")

        oPara = oAtt.GetParameter("CavityIDMachining")
        Call oPara.SetStringValue2(CavityIDMachining, swInConfigurationOpts_e.swAllConfiguration, "")

        oPara = oAtt.GetParameter("AngleAlpha")
        ' Stored as a name;value pair, e.g. Alpha and 30 give Alpha;30. Unlike AngleBeta it is
        ' written even when both parts are empty, which stores a lone semicolon.
        Call oPara.SetStringValue2(strAngAlphaParamName & ";" & strAngAlphaVal, swInConfigurationOpts_e.swAllConfiguration, "")


        oPara = oAtt.GetParameter("AngleBeta")
        ' AngleBeta is optional. An empty parameter name stores a single space and ignores
        ' strAngBetaVal; otherwise the pair is joined as for AngleAlpha, e.g. Beta and 15 give
        ' Beta;15.
        Call oPara.SetStringValue2(IIf(strAngBetaParamName = "", " ", strAngBetaParamName & ";" & strAngBetaVal), swInConfigurationOpts_e.swAllConfiguration, "")

        oPara = oAtt.GetParameter("FPEnvelopeAngle")
        Call oPara.SetStringValue2("0", swInConfigurationOpts_e.swAllConfiguration, "")

        ' From here on strTemp is reset before each field and passed through IIf, which turns an
        ' empty string into a single space, so no string parameter receives an empty value.
        ' Port1NetName applies the same rule to NetName directly.
        strTemp = ""
        oPara = oAtt.GetParameter("Port1NetName")
        Call oPara.SetStringValue2(IIf(NetName = "", " ", NetName), swInConfigurationOpts_e.swAllConfiguration, "")

        ' CavityName and CavityType are both the literal UNDERCUT, and PortApplicationName below
        ' repeats it. The slot routine uses SLOT in the same three places.
        strTemp = "UNDERCUT"
        oPara = oAtt.GetParameter("CavityName")
        Call oPara.SetStringValue2(IIf(strTemp = "", " ", strTemp), swInConfigurationOpts_e.swAllConfiguration, "")

        strTemp = "UNDERCUT"
        oPara = oAtt.GetParameter("CavityType")
        Call oPara.SetStringValue2(IIf(strTemp = "", " ", strTemp), swInConfigurationOpts_e.swAllConfiguration, "")

        strTemp = ""
        oPara = oAtt.GetParameter("ThreadSize")
        Call oPara.SetStringValue2(IIf(strTemp = "", " ", strTemp), swInConfigurationOpts_e.swAllConfiguration, "")

        strTemp = ""
        oPara = oAtt.GetParameter("ThreadPitch")
        Call oPara.SetStringValue2(IIf(strTemp = "", " ", strTemp), swInConfigurationOpts_e.swAllConfiguration, "")

        strTemp = ""
        oPara = oAtt.GetParameter("ThreadCircle")
        Call oPara.SetStringValue2(IIf(strTemp = "", " ", strTemp), swInConfigurationOpts_e.swAllConfiguration, "")

        strTemp = ""
        oPara = oAtt.GetParameter("ThreadClass")
        Call oPara.SetStringValue2(IIf(strTemp = "", " ", strTemp), swInConfigurationOpts_e.swAllConfiguration, "")


        strTemp = ""
        oPara = oAtt.GetParameter("ThreadCircle1")
        Call oPara.SetStringValue2(IIf(strTemp = "", " ", strTemp), swInConfigurationOpts_e.swAllConfiguration, "")

        strTemp = ""
        oPara = oAtt.GetParameter("ThreadSize1")
        Call oPara.SetStringValue2(IIf(strTemp = "", " ", strTemp), swInConfigurationOpts_e.swAllConfiguration, "")

        strTemp = ""
        oPara = oAtt.GetParameter("ThreadPitch1")
        Call oPara.SetStringValue2(IIf(strTemp = "", " ", strTemp), swInConfigurationOpts_e.swAllConfiguration, "")

        strTemp = ""
        oPara = oAtt.GetParameter("ThreadClass1")
        Call oPara.SetStringValue2(IIf(strTemp = "", " ", strTemp), swInConfigurationOpts_e.swAllConfiguration, "")

        Dim iCount As Integer
        Dim strValue As String
        strValue = "1"
        ' An undercut records exactly one port, stored as the string 1 because the parameter is
        ' string-typed.
        oPara = oAtt.GetParameter("NumberofPorts")
        Call oPara.SetStringValue2(strValue, swInConfigurationOpts_e.swAllConfiguration, "")

        ' Only step 1 gets content: its diameter and depth hold the token $STEP0. Its operation
        ' and tool, and every field of steps 2 to 7, are blanked with a space.
        For iCount = 1 To 7
            If iCount = 1 Then
                strTemp = ""
                oPara = oAtt.GetParameter("MachineOperation1")
                Call oPara.SetStringValue2(IIf(strTemp = "", " ", strTemp), swInConfigurationOpts_e.swAllConfiguration, "")
                strTemp = ""
                oPara = oAtt.GetParameter("MachineTool1")
                Call oPara.SetStringValue2(IIf(strTemp = "", " ", strTemp), swInConfigurationOpts_e.swAllConfiguration, "")
                strTemp = "$STEP0"
                oPara = oAtt.GetParameter("MachineDia1")
                Call oPara.SetStringValue2(IIf(strTemp = "", " ", strTemp), swInConfigurationOpts_e.swAllConfiguration, "")
                strTemp = "$STEP0"
                oPara = oAtt.GetParameter("MachineDepth1")
                Call oPara.SetStringValue2(IIf(strTemp = "", " ", strTemp), swInConfigurationOpts_e.swAllConfiguration, "")
            Else
                strTemp = ""
                oPara = oAtt.GetParameter("MachineOperation" & iCount)
                Call oPara.SetStringValue2(IIf(strTemp = "", " ", strTemp), swInConfigurationOpts_e.swAllConfiguration, "")

                strTemp = ""
                oPara = oAtt.GetParameter("MachineTool" & iCount)
                Call oPara.SetStringValue2(IIf(strTemp = "", " ", strTemp), swInConfigurationOpts_e.swAllConfiguration, "")

                strTemp = ""
                oPara = oAtt.GetParameter("MachineDia" & iCount)
                Call oPara.SetStringValue2(IIf(strTemp = "", " ", strTemp), swInConfigurationOpts_e.swAllConfiguration, "")

                strTemp = ""
                oPara = oAtt.GetParameter("MachineDepth" & iCount)
                Call oPara.SetStringValue2(IIf(strTemp = "", " ", strTemp), swInConfigurationOpts_e.swAllConfiguration, "")
            End If
        Next iCount

        strTemp = ""
        oPara = oAtt.GetParameter("FootPrintOEMName")
        Call oPara.SetStringValue2(IIf(strTemp = "", " ", strTemp), swInConfigurationOpts_e.swAllConfiguration, "")

        ' Circle 0 receives the three caller pairs, each joined as name;value, e.g. Dia and 4.5
        ' give Dia;4.5. The loop below writes a space straight into circles 1 to 12 without the
        ' IIf step.
        oPara = oAtt.GetParameter("CircleDia0")
        Call oPara.SetStringValue2(oCircle0DdiaPName & ";" & oCircle0DdiaVal, swInConfigurationOpts_e.swAllConfiguration, "")

        oPara = oAtt.GetParameter("CircleDepth0")
        Call oPara.SetStringValue2(oCircle0DepthPName & ";" & oCircle0DepthVal, swInConfigurationOpts_e.swAllConfiguration, "")

        oPara = oAtt.GetParameter("CircleAngle0")
        Call oPara.SetStringValue2(oCircle0AnglePName & ";" & oCircle0AnglePVal, swInConfigurationOpts_e.swAllConfiguration, "")

        For iCount = 1 To 12
            oPara = oAtt.GetParameter("CircleDia" & iCount)
            Call oPara.SetStringValue2(" ", swInConfigurationOpts_e.swAllConfiguration, "")

            oPara = oAtt.GetParameter("CircleDepth" & iCount)
            Call oPara.SetStringValue2(" ", swInConfigurationOpts_e.swAllConfiguration, "")

            oPara = oAtt.GetParameter("CircleAngle" & iCount)
            Call oPara.SetStringValue2(" ", swInConfigurationOpts_e.swAllConfiguration, "")
        Next iCount

        ' Each of the ten O-ring triples is blanked, using the same generated names
        ' CreateAttributeForUnderCut declared, e.g. ORing10Depth on the last pass.
        For iCount = 1 To 10
            strTemp = ""
            oPara = oAtt.GetParameter("ORing" & iCount & "CavityDia")
            Call oPara.SetStringValue2(IIf(strTemp = "", " ", strTemp), swInConfigurationOpts_e.swAllConfiguration, "")

            strTemp = ""
            oPara = oAtt.GetParameter("ORing" & iCount & "Width")
            Call oPara.SetStringValue2(IIf(strTemp = "", " ", strTemp), swInConfigurationOpts_e.swAllConfiguration, "")

            strTemp = ""
            oPara = oAtt.GetParameter("ORing" & iCount & "Depth")
            Call oPara.SetStringValue2(IIf(strTemp = "", " ", strTemp), swInConfigurationOpts_e.swAllConfiguration, "")
        Next iCount

        strTemp = ""
        oPara = oAtt.GetParameter("PlugPort")
        Call oPara.SetStringValue2(IIf(strTemp = "", " ", strTemp), swInConfigurationOpts_e.swAllConfiguration, "")

        strTemp = ""
        oPara = oAtt.GetParameter("PlugHeadHeight")
        Call oPara.SetStringValue2(IIf(strTemp = "", " ", strTemp), swInConfigurationOpts_e.swAllConfiguration, "")

        strTemp = ""
        oPara = oAtt.GetParameter("InsertionDepth")
        Call oPara.SetStringValue2(IIf(strTemp = "", " ", strTemp), swInConfigurationOpts_e.swAllConfiguration, "")

        strTemp = ""
        oPara = oAtt.GetParameter("MaxPressure")
        Call oPara.SetStringValue2(IIf(strTemp = "", " ", strTemp), swInConfigurationOpts_e.swAllConfiguration, "")

        strTemp = ""
        oPara = oAtt.GetParameter("AssemblyName")
        Call oPara.SetStringValue2(IIf(strTemp = "", " ", strTemp), swInConfigurationOpts_e.swAllConfiguration, "")

        strTemp = "UNDERCUT"
        oPara = oAtt.GetParameter("PortApplicationName")
        Call oPara.SetStringValue2(IIf(strTemp = "", " ", strTemp), swInConfigurationOpts_e.swAllConfiguration, "")

        ' The integer flags are written through SetDoubleValue2, and 0 here replaces the
        ' definition default of 1. The trailing comma omits the optional configuration-name
        ' argument.
        oPara = oAtt.GetParameter("IsSunCavity")
        Call oPara.SetDoubleValue2(0, swInConfigurationOpts_e.swAllConfiguration, )

        oPara = oAtt.GetParameter("IsFootPrint")
        Call oPara.SetDoubleValue2(0, swInConfigurationOpts_e.swAllConfiguration, )

        'New parameter "IsDimensionedFromThisCav" added for dimensioning
        On Error Resume Next
        ' The On Error Resume Next just above replaces the L0 handler. From here to the end, a
        ' failed lookup or write is skipped without a dialog and the function still returns True,
        ' so an instance whose definition lacks IsDimensionedFromThisCav is still filled.
        oPara = oAtt.GetParameter("IsDimensionedFromThisCav")
        Call oPara.SetDoubleValue2(0, swInConfigurationOpts_e.swAllConfiguration, )
        'End of modification for the addition of new parameter "IsDimensionedFromThisCav"

        strTemp = ""
        oPara = oAtt.GetParameter("StandardSpotfaceDia")
        Call oPara.SetStringValue2(IIf(strTemp = "", " ", strTemp), swInConfigurationOpts_e.swAllConfiguration, "")

        strTemp = ""
        oPara = oAtt.GetParameter("StandardSpotfaceDepth")
        Call oPara.SetStringValue2(IIf(strTemp = "", " ", strTemp), swInConfigurationOpts_e.swAllConfiguration, "")

        strTemp = ""
        oPara = oAtt.GetParameter("MaxCircle12Dia")
        Call oPara.SetStringValue2(IIf(strTemp = "", " ", strTemp), swInConfigurationOpts_e.swAllConfiguration, "")

        strTemp = ""
        ' Free1 carries the parent cavity ID with surrounding spaces trimmed. An empty, all-blank
        ' or Nothing ID becomes a single space, because Trim returns an empty string for Nothing.
        strTemp = Trim(parentCavityID)
        oPara = oAtt.GetParameter("Free1")
        Call oPara.SetStringValue2(IIf(strTemp = "", " ", strTemp), swInConfigurationOpts_e.swAllConfiguration, "")

        strTemp = ""
        oPara = oAtt.GetParameter("Free2")
        Call oPara.SetStringValue2(IIf(strTemp = "", " ", strTemp), swInConfigurationOpts_e.swAllConfiguration, "")

        strTemp = ""
        oPara = oAtt.GetParameter("Free3")
        ' Free3 and Free5 are given a literal space without the IIf step, which stores the same
        ' value as the neighbouring Free fields.
        Call oPara.SetStringValue2(" ", swInConfigurationOpts_e.swAllConfiguration, "")

        strTemp = ""
        oPara = oAtt.GetParameter("Free4")
        Call oPara.SetStringValue2(IIf(strTemp = "", " ", strTemp), swInConfigurationOpts_e.swAllConfiguration, "")

        strTemp = ""
        oPara = oAtt.GetParameter("Free5")
        Call oPara.SetStringValue2(" ", swInConfigurationOpts_e.swAllConfiguration, "")

        strTemp = ""
        oPara = oAtt.GetParameter("Free6")
        Call oPara.SetStringValue2(IIf(strTemp = "", " ", strTemp), swInConfigurationOpts_e.swAllConfiguration, "")

        strTemp = ""
        oPara = oAtt.GetParameter("Free7")
        Call oPara.SetStringValue2(IIf(strTemp = "", " ", strTemp), swInConfigurationOpts_e.swAllConfiguration, "")

        strTemp = ""
        oPara = oAtt.GetParameter("Free8")
        Call oPara.SetStringValue2(IIf(strTemp = "", " ", strTemp), swInConfigurationOpts_e.swAllConfiguration, "")

        strTemp = ""
        oPara = oAtt.GetParameter("Free9")
        Call oPara.SetStringValue2(IIf(strTemp = "", " ", strTemp), swInConfigurationOpts_e.swAllConfiguration, "")

        ' Free10 records the module's UndercutEquationIndex as text, e.g. 3 when a caller has set
        ' the index to 3 beforehand.
        strTemp = UndercutEquationIndex.ToString
        oPara = oAtt.GetParameter("Free10")
        Call oPara.SetStringValue2(IIf(strTemp = "", " ", strTemp), swInConfigurationOpts_e.swAllConfiguration, "")

        '' - Machine Operation

        strTemp = ""
        ' strTemp stays empty for all 28 ToolChart writes below, so each stores a single space.
        ' Because one assignment covers the whole group, giving a single field real content needs
        ' its own assignment placed before it and a reset after it.
        oPara = oAtt.GetParameter("ToolChartDepth1")
        Call oPara.SetStringValue2(IIf(strTemp = "", " ", strTemp), swInConfigurationOpts_e.swAllConfiguration, "")

        oPara = oAtt.GetParameter("ToolChartDepth2")
        Call oPara.SetStringValue2(IIf(strTemp = "", " ", strTemp), swInConfigurationOpts_e.swAllConfiguration, "")

        oPara = oAtt.GetParameter("ToolChartDepth3")
        Call oPara.SetStringValue2(IIf(strTemp = "", " ", strTemp), swInConfigurationOpts_e.swAllConfiguration, "")

        oPara = oAtt.GetParameter("ToolChartDepth4")
        Call oPara.SetStringValue2(IIf(strTemp = "", " ", strTemp), swInConfigurationOpts_e.swAllConfiguration, "")

        oPara = oAtt.GetParameter("ToolChartDepth5")
        Call oPara.SetStringValue2(IIf(strTemp = "", " ", strTemp), swInConfigurationOpts_e.swAllConfiguration, "")

        oPara = oAtt.GetParameter("ToolChartDepth6")
        Call oPara.SetStringValue2(IIf(strTemp = "", " ", strTemp), swInConfigurationOpts_e.swAllConfiguration, "")

        oPara = oAtt.GetParameter("ToolChartDepth7")
        Call oPara.SetStringValue2(IIf(strTemp = "", " ", strTemp), swInConfigurationOpts_e.swAllConfiguration, "")

        oPara = oAtt.GetParameter("ToolChartDia1")
        Call oPara.SetStringValue2(IIf(strTemp = "", " ", strTemp), swInConfigurationOpts_e.swAllConfiguration, "")

        oPara = oAtt.GetParameter("ToolChartDia2")
        Call oPara.SetStringValue2(IIf(strTemp = "", " ", strTemp), swInConfigurationOpts_e.swAllConfiguration, "")

        oPara = oAtt.GetParameter("ToolChartDia3")
        Call oPara.SetStringValue2(IIf(strTemp = "", " ", strTemp), swInConfigurationOpts_e.swAllConfiguration, "")

        oPara = oAtt.GetParameter("ToolChartDia4")
        Call oPara.SetStringValue2(IIf(strTemp = "", " ", strTemp), swInConfigurationOpts_e.swAllConfiguration, "")

        oPara = oAtt.GetParameter("ToolChartDia5")
        Call oPara.SetStringValue2(IIf(strTemp = "", " ", strTemp), swInConfigurationOpts_e.swAllConfiguration, "")

        oPara = oAtt.GetParameter("ToolChartDia6")
        Call oPara.SetStringValue2(IIf(strTemp = "", " ", strTemp), swInConfigurationOpts_e.swAllConfiguration, "")

        oPara = oAtt.GetParameter("ToolChartDia7")
        Call oPara.SetStringValue2(IIf(strTemp = "", " ", strTemp), swInConfigurationOpts_e.swAllConfiguration, "")

        oPara = oAtt.GetParameter("ToolChartOperation1")
        Call oPara.SetStringValue2(IIf(strTemp = "", " ", strTemp), swInConfigurationOpts_e.swAllConfiguration, "")

        oPara = oAtt.GetParameter("ToolChartOperation2")
        Call oPara.SetStringValue2(IIf(strTemp = "", " ", strTemp), swInConfigurationOpts_e.swAllConfiguration, "")

        oPara = oAtt.GetParameter("ToolChartOperation3")
        Call oPara.SetStringValue2(IIf(strTemp = "", " ", strTemp), swInConfigurationOpts_e.swAllConfiguration, "")

        oPara = oAtt.GetParameter("ToolChartOperation4")
        Call oPara.SetStringValue2(IIf(strTemp = "", " ", strTemp), swInConfigurationOpts_e.swAllConfiguration, "")

        oPara = oAtt.GetParameter("ToolChartOperation5")
        Call oPara.SetStringValue2(IIf(strTemp = "", " ", strTemp), swInConfigurationOpts_e.swAllConfiguration, "")

        oPara = oAtt.GetParameter("ToolChartOperation6")
        Call oPara.SetStringValue2(IIf(strTemp = "", " ", strTemp), swInConfigurationOpts_e.swAllConfiguration, "")

        oPara = oAtt.GetParameter("ToolChartOperation7")
        Call oPara.SetStringValue2(IIf(strTemp = "", " ", strTemp), swInConfigurationOpts_e.swAllConfiguration, "")

        oPara = oAtt.GetParameter("ToolChartTool1")
        Call oPara.SetStringValue2(IIf(strTemp = "", " ", strTemp), swInConfigurationOpts_e.swAllConfiguration, "")

        oPara = oAtt.GetParameter("ToolChartTool2")
        Call oPara.SetStringValue2(IIf(strTemp = "", " ", strTemp), swInConfigurationOpts_e.swAllConfiguration, "")

        oPara = oAtt.GetParameter("ToolChartTool3")
        Call oPara.SetStringValue2(IIf(strTemp = "", " ", strTemp), swInConfigurationOpts_e.swAllConfiguration, "")

        oPara = oAtt.GetParameter("ToolChartTool4")
        Call oPara.SetStringValue2(IIf(strTemp = "", " ", strTemp), swInConfigurationOpts_e.swAllConfiguration, "")

        oPara = oAtt.GetParameter("ToolChartTool5")
        Call oPara.SetStringValue2(IIf(strTemp = "", " ", strTemp), swInConfigurationOpts_e.swAllConfiguration, "")

        oPara = oAtt.GetParameter("ToolChartTool6")
        Call oPara.SetStringValue2(IIf(strTemp = "", " ", strTemp), swInConfigurationOpts_e.swAllConfiguration, "")

        oPara = oAtt.GetParameter("ToolChartTool7")
        Call oPara.SetStringValue2(IIf(strTemp = "", " ", strTemp), swInConfigurationOpts_e.swAllConfiguration, "")


        oPara = oAtt.GetParameter("Centeroffset")
        ' Centeroffset is always written as a name;value pair, so two empty arguments store a lone
        ' semicolon.
        Call oPara.SetStringValue2(strCenteroffset & ";" & oCenteroffset, swInConfigurationOpts_e.swAllConfiguration, "")


        oPara = oAtt.GetParameter("IsBuiltInCavity")
        ' SetDoubleValue2 widens the caller's integer to Double. The definition declares this
        ' parameter with default 0.
        Call oPara.SetDoubleValue2(intIsBuiltInCavity, swInConfigurationOpts_e.swAllConfiguration)

        ' Reached even when writes after the Resume Next switch failed, because those failures no
        ' longer jump to L0.
        AddAttributeValueForUnderCut = True
        oPara = Nothing
        Exit Function
' Only errors raised before the Resume Next switch land here. The handler shows the dialog, clears
' the error and returns False.
L0:
        Err.Clear()
        MsgBox(resManager.GetString("Unabletoaddalltheattributes"), MsgBoxStyle.Critical, "MDTools")
        Exit Function
    End Function

    ''' <summary>
    ''' Declares and registers the slot attribute definition, including the CavityCenterData,
    ''' CavityAxisData and ComponentID fields that the undercut definition lacks. As with undercuts,
    ''' a failing AddParameter jumps to L0 and skips Register.
    ''' </summary>
    Public Sub CreateAttributeForSlot(ByRef oAttset As AttributeDef)
        On Error GoTo L0
        oAttset.AddParameter("CavityID", swParamType_e.swParamTypeString, 0, 0)
        oAttset.AddParameter("CavityVersion", swParamType_e.swParamTypeString, "2", 0)
        oAttset.AddParameter("SoftwareVersion", swParamType_e.swParamTypeString, "985", 0)
        oAttset.AddParameter("CavityIDMachining", swParamType_e.swParamTypeString, 0, 0)
        oAttset.AddParameter("AngleAlpha", swParamType_e.swParamTypeString, 0, 0)
        oAttset.AddParameter("Port1NetName", swParamType_e.swParamTypeString, 0, 0)
        oAttset.AddParameter("CavityName", swParamType_e.swParamTypeString, 0, 0)
        oAttset.AddParameter("CavityType", swParamType_e.swParamTypeString, 0, 0)
        oAttset.AddParameter("NumberofPorts", swParamType_e.swParamTypeString, 0, 0)
        oAttset.AddParameter("MachineOperation1", swParamType_e.swParamTypeString, 0, 0)
        oAttset.AddParameter("MachineTool1", swParamType_e.swParamTypeString, 0, 0)
        oAttset.AddParameter("MachineDia1", swParamType_e.swParamTypeString, 0, 0)
        oAttset.AddParameter("MachineDepth1", swParamType_e.swParamTypeString, 0, 0)
        oAttset.AddParameter("FootPrintOEMName", swParamType_e.swParamTypeString, 0, 0)
        oAttset.AddParameter("CircleDia0", swParamType_e.swParamTypeString, 0, 0)
        oAttset.AddParameter("CircleDepth0", swParamType_e.swParamTypeString, 0, 0)
        oAttset.AddParameter("CircleAngle0", swParamType_e.swParamTypeString, 0, 0)
        oAttset.AddParameter("PortApplicationName", swParamType_e.swParamTypeString, 0, 0)
        oAttset.AddParameter("IsSunCavity", swParamType_e.swParamTypeInteger, 1, 0)
        oAttset.AddParameter("IsFootPrint", swParamType_e.swParamTypeInteger, 1, 0)

        'New parameter "IsDimensionedFromThisCav" added for dimensioning
        oAttset.AddParameter("IsDimensionedFromThisCav", swParamType_e.swParamTypeInteger, 1, 0)
        'End of modification for the addition of new parameter "IsDimensionedFromThisCav"

        oAttset.AddParameter("ToolChartDepth1", swParamType_e.swParamTypeString, 0, 0)
        oAttset.AddParameter("ToolChartDia1", swParamType_e.swParamTypeString, 0, 0)
        oAttset.AddParameter("ToolChartOperation1", swParamType_e.swParamTypeString, 0, 0)
        oAttset.AddParameter("ToolChartTool1", swParamType_e.swParamTypeString, 0, 0)
        oAttset.AddParameter("CavityCenterData", swParamType_e.swParamTypeString, 0, 0)
        oAttset.AddParameter("CavityAxisData", swParamType_e.swParamTypeString, 0, 0)

        oAttset.AddParameter("ComponentID", swParamType_e.swParamTypeString, 0, 0)

        Dim iCount As Integer
        ' Declares the Machine group for steps 1 to 7. AddAttributeValueForSlot writes only step
        ' 1, so steps 2 to 7 keep the defaults given here.
        For iCount = 1 To 7
            oAttset.AddParameter("MachineOperation" & iCount, swParamType_e.swParamTypeString, 0, 0)
            oAttset.AddParameter("MachineTool" & iCount, swParamType_e.swParamTypeString, 0, 0)
            oAttset.AddParameter("MachineDia" & iCount, swParamType_e.swParamTypeString, 0, 0)
            oAttset.AddParameter("MachineDepth" & iCount, swParamType_e.swParamTypeString, 0, 0)
        Next iCount

        ' Generates Free1 to Free10 by number, e.g. Free7 on the seventh pass, matching the ten
        ' names the slot value routine writes.
        For iCount = 1 To 10
            oAttset.AddParameter("Free" & iCount, swParamType_e.swParamTypeString, 0, 0)
        Next iCount

        oAttset.Register()
        Exit Sub
L0:
        Err.Clear()
        MsgBox(resManager.GetString("UnableToAddAllTheAttributes"), MsgBoxStyle.Critical, "MDTools")
    End Sub
    'Add optional parameter to the function AddAttributeValueForSlot for angle alpha, center and axis data
    Public Function AddAttributeValueForSlot(ByRef oAtt As Attribute, ByRef SlotCavityID As String, ByRef SlotCircle0DdiaPName As String, ByRef SlotCircle0DdiaVal As String, ByRef SlotCircle0DepthPName As String, ByRef SlotCircle0DepthVal As String, ByRef SlotLenghtPname As String, ByRef SlotLengthVal As String, ByRef SlotAnglePname As String, ByRef SlotAngleRotVal As String, ByRef ComponentID As String, ByRef NetName As String, ByRef MachiningID As String, Optional ByRef SlotAlphaPName As String = "", Optional ByRef oCavAxis As MathVector = Nothing, Optional ByRef oCavCenter As MathPoint = Nothing, Optional ByVal parentCavID As String = "") As Boolean
        'End of modification for the addition of optional parameters
        On Error GoTo L0

        ' Fills a slot instance and returns True when it reaches the end, with every write
        ' targeting all configurations. The required arguments carry the slot's ID, circle-0
        ' diameter and depth pairs, length pair, rotation pair, component, net name and machining
        ' ID. The optional axis, center and parent ID default to values that produce placeholder
        ' entries. Until the Resume Next switch, a failure jumps to L0 and the function returns
        ' False.
        Dim strTemp As String
        Dim oPara As Parameter

        oPara = oAtt.GetParameter("CavityID")
        Call oPara.SetStringValue2(SlotCavityID, swInConfigurationOpts_e.swAllConfiguration, "")

        oPara = oAtt.GetParameter("CavityVersion")
        Call oPara.SetStringValue2("2", swInConfigurationOpts_e.swAllConfiguration, "")

        oPara = oAtt.GetParameter("SoftwareVersion")
        Call oPara.SetStringValue2("985", swInConfigurationOpts_e.swAllConfiguration, "")

        ' An empty machining ID is stored as a question mark rather than a space, so
        ' CavityIDMachining reads ? for slots filled without one.
        If MachiningID <> "" Then
            oPara = oAtt.GetParameter("CavityIDMachining")
            Call oPara.SetStringValue2(MachiningID, swInConfigurationOpts_e.swAllConfiguration, "")
        Else
            oPara = oAtt.GetParameter("CavityIDMachining")
            Call oPara.SetStringValue2("?", swInConfigurationOpts_e.swAllConfiguration, "")
        End If

        oPara = oAtt.GetParameter("AngleAlpha")
        ' The slot's AngleAlpha holds the rotation pair, e.g. Rot and 45 give Rot;45.
        Call oPara.SetStringValue2(SlotAnglePname & ";" & SlotAngleRotVal, swInConfigurationOpts_e.swAllConfiguration, "")

        ' An empty net name is stored as a single space, the same result the IIf pattern gives
        ' elsewhere.
        If NetName <> "" Then
            oPara = oAtt.GetParameter("Port1NetName")
            Call oPara.SetStringValue2(NetName, swInConfigurationOpts_e.swAllConfiguration, "")
        Else
            oPara = oAtt.GetParameter("Port1NetName")
            Call oPara.SetStringValue2(" ", swInConfigurationOpts_e.swAllConfiguration, "")
        End If

        strTemp = "SLOT"
        oPara = oAtt.GetParameter("CavityName")
        Call oPara.SetStringValue2(IIf(strTemp = "", " ", strTemp), swInConfigurationOpts_e.swAllConfiguration, "")

        strTemp = "SLOT"
        oPara = oAtt.GetParameter("CavityType")
        Call oPara.SetStringValue2(IIf(strTemp = "", " ", strTemp), swInConfigurationOpts_e.swAllConfiguration, "")


        ' Slots record zero ports, stored as the string 0, where undercuts record 1.
        oPara = oAtt.GetParameter("NumberofPorts")
        Call oPara.SetStringValue2("0", swInConfigurationOpts_e.swAllConfiguration, "")

        ' Only machining step 1 is written for a slot: operation SLOT, a space for the tool, and
        ' the $STEP0 token for diameter and depth. Steps 2 to 7 keep their definition defaults.
        strTemp = "SLOT"
        oPara = oAtt.GetParameter("MachineOperation1")
        Call oPara.SetStringValue2(IIf(strTemp = "", " ", strTemp), swInConfigurationOpts_e.swAllConfiguration, "")

        strTemp = " "
        oPara = oAtt.GetParameter("MachineTool1")
        Call oPara.SetStringValue2(IIf(strTemp = "", " ", strTemp), swInConfigurationOpts_e.swAllConfiguration, "")

        strTemp = "$STEP0"
        oPara = oAtt.GetParameter("MachineDia1")
        Call oPara.SetStringValue2(IIf(strTemp = "", " ", strTemp), swInConfigurationOpts_e.swAllConfiguration, "")

        strTemp = "$STEP0"
        oPara = oAtt.GetParameter("MachineDepth1")
        Call oPara.SetStringValue2(IIf(strTemp = "", " ", strTemp), swInConfigurationOpts_e.swAllConfiguration, "")

        strTemp = "Custom Slot"
        oPara = oAtt.GetParameter("FootPrintOEMName")
        Call oPara.SetStringValue2(IIf(strTemp = "", " ", strTemp), swInConfigurationOpts_e.swAllConfiguration, "")

        oPara = oAtt.GetParameter("CircleDia0")
        Call oPara.SetStringValue2(SlotCircle0DdiaPName & ";" & SlotCircle0DdiaVal, swInConfigurationOpts_e.swAllConfiguration, "")

        oPara = oAtt.GetParameter("CircleDepth0")
        Call oPara.SetStringValue2(SlotCircle0DepthPName & ";" & SlotCircle0DepthVal, swInConfigurationOpts_e.swAllConfiguration, "")

        ' CircleAngle0 holds the slot length pair here, e.g. Len and 12 give Len;12.
        oPara = oAtt.GetParameter("CircleAngle0")
        Call oPara.SetStringValue2(SlotLenghtPname & ";" & SlotLengthVal, swInConfigurationOpts_e.swAllConfiguration, "")

        ' PortApplicationName is stored as Slot in mixed case, while CavityName and CavityType
        ' above hold upper-case SLOT, so the fields differ in case.
        oPara = oAtt.GetParameter("PortApplicationName")
        Call oPara.SetStringValue2("Slot", swInConfigurationOpts_e.swAllConfiguration, "")

        ' The flags are written as doubles. Slots set IsSunCavity and IsFootPrint to 0, overriding
        ' the definition default of 1.
        oPara = oAtt.GetParameter("IsSunCavity")
        Call oPara.SetDoubleValue2(0, swInConfigurationOpts_e.swAllConfiguration, )

        oPara = oAtt.GetParameter("IsFootPrint")
        Call oPara.SetDoubleValue2(0, swInConfigurationOpts_e.swAllConfiguration, )

        'New parameter "IsDimensionedFromThisCav" added for dimensioning
        On Error Resume Next

        ' From the Resume Next switch above to the end, failed lookups or writes are skipped
        ' without a dialog and True is still returned. For slots IsDimensionedFromThisCav is set
        ' to 1, matching its definition default.
        oPara = oAtt.GetParameter("IsDimensionedFromThisCav")
        Call oPara.SetDoubleValue2(1, swInConfigurationOpts_e.swAllConfiguration, )
        'End of modification for the addition of new parameter "IsDimensionedFromThisCav"

        strTemp = ""
        ' strTemp is empty for all four ToolChart fields, so each stores a single space.
        oPara = oAtt.GetParameter("ToolChartDepth1")
        Call oPara.SetStringValue2(IIf(strTemp = "", " ", strTemp), swInConfigurationOpts_e.swAllConfiguration, "")

        oPara = oAtt.GetParameter("ToolChartDia1")
        Call oPara.SetStringValue2(IIf(strTemp = "", " ", strTemp), swInConfigurationOpts_e.swAllConfiguration, "")

        oPara = oAtt.GetParameter("ToolChartOperation1")
        Call oPara.SetStringValue2(IIf(strTemp = "", " ", strTemp), swInConfigurationOpts_e.swAllConfiguration, "")

        oPara = oAtt.GetParameter("ToolChartTool1")
        Call oPara.SetStringValue2(IIf(strTemp = "", " ", strTemp), swInConfigurationOpts_e.swAllConfiguration, "")

        'Started additing parameter values for cavity center and cavity axis data
        If Not oCavAxis Is Nothing Then _
        strTemp = oCavAxis.ArrayData(0) & ";" & oCavAxis.ArrayData(1) & ";" & oCavAxis.ArrayData(2) _
        Else strTemp = " ; ; "
        ' strTemp was set by the single-line If above. A supplied axis is joined from its three
        ' ArrayData components with semicolons, e.g. 0;0;1, and a missing axis gives the
        ' placeholder ' ; ; ', so the entry always has three fields. The & operator formats
        ' numbers in the current culture, so the decimal separator can be a comma.
        oPara = oAtt.GetParameter("CavityAxisData")
        Call oPara.SetStringValue2(IIf(strTemp = "", " ", strTemp), swInConfigurationOpts_e.swAllConfiguration, "")

        ' The center point is formatted the same way, e.g. 0.01;0.02;0. It overwrites strTemp, so
        ' the axis value must be written before this step reuses the variable.
        If Not oCavCenter Is Nothing Then _
        strTemp = oCavCenter.ArrayData(0) & ";" & oCavCenter.ArrayData(1) & ";" & oCavCenter.ArrayData(2) _
        Else strTemp = " ; ; "
        'End of modification for the addition of parameter valued for cavity center and cavity axis data

        oPara = oAtt.GetParameter("CavityCenterData")
        Call oPara.SetStringValue2(IIf(strTemp = "", " ", strTemp), swInConfigurationOpts_e.swAllConfiguration, "")

        ' ComponentID goes straight through IIf, so an empty ID is stored as a space.
        oPara = oAtt.GetParameter("ComponentID")
        Call oPara.SetStringValue2(IIf(ComponentID = "", " ", ComponentID), swInConfigurationOpts_e.swAllConfiguration, "")

        ' Free1 again carries the trimmed parent ID. Since parentCavID defaults to an empty
        ' string, a slot filled without one stores a single space.
        strTemp = Trim(parentCavID)
        oPara = oAtt.GetParameter("Free1")
        Call oPara.SetStringValue2(IIf(strTemp = "", " ", strTemp), swInConfigurationOpts_e.swAllConfiguration, "")

        ' The remaining Free fields are set to a single space. strTemp is already non-empty here,
        ' so IIf always returns it unchanged.
        strTemp = " "
        oPara = oAtt.GetParameter("Free2")
        Call oPara.SetStringValue2(IIf(strTemp = "", " ", strTemp), swInConfigurationOpts_e.swAllConfiguration, "")

        strTemp = " "
        oPara = oAtt.GetParameter("Free3")
        Call oPara.SetStringValue2(IIf(strTemp = "", " ", strTemp), swInConfigurationOpts_e.swAllConfiguration, "")

        strTemp = " "
        oPara = oAtt.GetParameter("Free4")
        Call oPara.SetStringValue2(IIf(strTemp = "", " ", strTemp), swInConfigurationOpts_e.swAllConfiguration, "")

        strTemp = " "
        oPara = oAtt.GetParameter("Free5")
        Call oPara.SetStringValue2(IIf(strTemp = "", " ", strTemp), swInConfigurationOpts_e.swAllConfiguration, "")

        strTemp = " "
        oPara = oAtt.GetParameter("Free6")
        Call oPara.SetStringValue2(IIf(strTemp = "", " ", strTemp), swInConfigurationOpts_e.swAllConfiguration, "")

        strTemp = " "
        oPara = oAtt.GetParameter("Free7")
        Call oPara.SetStringValue2(IIf(strTemp = "", " ", strTemp), swInConfigurationOpts_e.swAllConfiguration, "")

        strTemp = " "
        oPara = oAtt.GetParameter("Free8")
        Call oPara.SetStringValue2(IIf(strTemp = "", " ", strTemp), swInConfigurationOpts_e.swAllConfiguration, "")

        strTemp = " "
        oPara = oAtt.GetParameter("Free9")
        Call oPara.SetStringValue2(IIf(strTemp = "", " ", strTemp), swInConfigurationOpts_e.swAllConfiguration, "")

        strTemp = " "
        oPara = oAtt.GetParameter("Free10")
        Call oPara.SetStringValue2(IIf(strTemp = "", " ", strTemp), swInConfigurationOpts_e.swAllConfiguration, "")

        ' As in the undercut routine, this is reached even if writes after the Resume Next switch
        ' failed.
        AddAttributeValueForSlot = True
        oPara = Nothing
        Exit Function
' Only failures before the Resume Next switch reach this handler, which reports them and returns
' False.
L0:
        Err.Clear()
        MsgBox(resManager.GetString("Unabletoaddalltheattributes"), MsgBoxStyle.Critical, "MDTools")
        Exit Function
    End Function

    ''' <summary>
    ''' Attaches a VestMDTools attribute with a REFFEATUREID string parameter to the given feature
    ''' and stores CavityID in it. It returns True once the value is written and False when the
    ''' feature cannot be selected. There is no error handler, so exceptions from the COM calls
    ''' reach the caller.
    ''' </summary>
    Public Function AddRefIDToFeature(ByRef oApp As SldWorks, ByRef oTempFeat As Feature, ByRef AttName As String, ByRef CavityID As String) As Boolean
        Dim oCavityAttdef As AttributeDef
        Dim oCavAtt As Attribute
        Dim oPara As Parameter
        Dim iIndex As Short = 1
        Dim iNewAtt As String = AttName
        Dim oentity As Entity

        ' Finds a free name: AttName itself when unused, otherwise AttName-1, AttName-2 and so on.
        ' For example, with Ref and Ref-1 taken, the loop checks Ref, then Ref-1, then settles on
        ' Ref-2. FeatureManager is reached through the late-bound ActiveDoc, which Option Strict
        ' Off allows.
        Do While oApp.ActiveDoc.FeatureManager.IsNameUsed(swNameType_e.swFeatureName, iNewAtt) = True
            iNewAtt = AttName & "-" & iIndex
            iIndex = iIndex + 1
        Loop

        ' Assigns the Feature to an Entity variable. Under Option Strict Off this conversion is
        ' checked at run time, not compile time.
        oentity = oTempFeat
        ' Select2 with append True and mark 0 adds the feature to the current selection. If
        ' selection fails, nothing is created and the function returns False.
        If oTempFeat.Select2(True, 0) = True Then
            ' DefineAttribute returns a definition object for the VestMDTools name.
            ' CreateInstance5 on it tries to attach a named instance to the feature in the active
            ' configuration only.
            oCavityAttdef = oApp.DefineAttribute("VestMDTools")
            oCavAtt = oCavityAttdef.CreateInstance5(oApp.ActiveDoc, oentity, iNewAtt, 1, swInConfigurationOpts_e.swThisConfiguration)
            ' A Nothing instance leads to adding REFFEATUREID to the definition and registering
            ' it. Creation is then retried with the same name and owner.
            If oCavAtt Is Nothing Then
                Call oCavityAttdef.AddParameter("REFFEATUREID", swParamType_e.swParamTypeString, 0, 0) 'COMPONENT NAME
                Call oCavityAttdef.Register()
                oCavAtt = oCavityAttdef.CreateInstance5(oApp.ActiveDoc, oentity, iNewAtt, 1, swInConfigurationOpts_e.swThisConfiguration)
                oPara = oCavAtt.GetParameter("REFFEATUREID")
            Else
                'check parameter is exist or not...
                oPara = oCavAtt.GetParameter("REFFEATUREID")
                ' An instance without REFFEATUREID is deleted and recreated after the parameter is
                ' added and the definition registered. When recreation succeeds, the write below
                ' has a parameter to target.
                If oPara Is Nothing Then
                    Call oCavAtt.Delete(True)
                    Call oCavityAttdef.AddParameter("REFFEATUREID", swParamType_e.swParamTypeString, 0, 0) 'COMPONENT NAME
                    Call oCavityAttdef.Register()
                    oCavAtt = oCavityAttdef.CreateInstance5(oApp.ActiveDoc, oentity, iNewAtt, 1, swInConfigurationOpts_e.swThisConfiguration)
                    oPara = oCavAtt.GetParameter("REFFEATUREID")
                End If
                'end of checking parameter..
            End If
            ' The instance exists in this configuration only, but the REFFEATUREID value is
            ' written for all configurations.
            Call oPara.SetStringValue2(CavityID, swInConfigurationOpts_e.swAllConfiguration, "")
            AddRefIDToFeature = True
            oCavAtt = Nothing
            oCavityAttdef = Nothing
        Else
            AddRefIDToFeature = False
        End If
        oentity = Nothing
        oCavityAttdef = Nothing
        oCavAtt = Nothing
        oPara = Nothing
    End Function

End Module

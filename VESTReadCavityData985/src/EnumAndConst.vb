' Builds the parameter list of the cavity attribute, registers it on an attribute definition and
' writes a cavity structure's values into an attribute, each as a string parameter. ParameterNames
' feeds the definition, and AddAttributeFromCavityStruct keys its values by the same names, so a
' value whose name the definition lacks makes SetParam return False. The advanced-hole writer
' first fills a missing axis, reuses the general writer with no dimension names, then adds the
' structure's string form. Smaller helpers make IDs, test names for duplicates and turn a
' footprint's cavities about its parent's axis.
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports VESTCavityStructure985
Imports VESTReadCavityData985.Extensions.classes

''' <summary>
''' The cavity attribute: its definition ("MDToolsS / WCCavityAttributes6_1", one text parameter
''' a value, named as CavityData reads them) and its filling from a cavity structure; IDs.
''' </summary>
Public Module EnumAndConst

    ''' <summary>The version of the cavity attribute that new cavities are written with.</summary>
    Public Const CavityVersion As String = "6.1"

    ''' <summary>
    ''' Rebuilt on each read; the order is the order in which the definition receives its
    ''' parameters.
    ''' </summary>
    Private ReadOnly Property ParameterNames(ByVal bAdvancedHole As Boolean) As List(Of String)
        Get
            ' These 34 fixed names plus the loops below give 231 names, or 232 with the
            ' advanced-hole entry.
            Dim lst As New List(Of String) From {"CavityID", "CavityVersion", "CavityType", "CavityName", "NumberofPorts", "FOOTPRINTID",
                "IsFootPrint", "IsSunCavity", "AngleAlpha", "AngleBeta", "FPEnvelopeAngle", "CavityXDim", "CavityYDim", "EnvelopDimensions",
                "LSCircleNumber", "LSDepth", "MaxCircle12Dia", "PreferredFaces", "PortApplicationName", "FaceLocation", "OffsetDistance",
                "InsertionDepth", "PlugHeadHeight", "PlugPort", "MaxPressure", "LibraryName", "CavityIDMachining", "FootPrintOEMName",
                "IsDimensionedFromThisCav", "IsBuiltInOR", "AddedOrificeData", "CavityCenterData", "CavityAxisData", "SoftwareVersion"}
            For i As Integer = 1 To 10
                lst.Add("Free" & i)
            Next
            ' Circles run from 0 to 12, which makes 13 sets, while ports and machining steps start
            ' at 1.
            For i As Integer = 0 To 12
                lst.AddRange({"CircleDia" & i, "CircleDepth" & i, "CircleAngle" & i})
            Next
            For i As Integer = 1 To 6
                lst.AddRange({"Port" & i & "Dia", "Port" & i & "Depth", "Port" & i & "NetName", "Port" & i & "Type", "Port" & i & "Flow", "Port" & i & "Rank"})
            Next
            For i As Integer = 1 To 28
                lst.AddRange({"MachineOperation" & i, "MachineTool" & i, "MachineDia" & i, "MachineDepth" & i})
            Next
            ' Only the advanced-hole definition gets this parameter, so
            ' AddAttributeFromCavityStructAdvHole needs an attribute made from that definition.
            If bAdvancedHole Then lst.Add("FeatureCavityStructure")
            Return lst
        End Get
    End Property

    ''' <summary>Gives the definition the cavity parameters and registers it.</summary>
    Public Sub CreateAttributeFromCavityStructNew(ByVal oStructure As CCavityStructure, ByVal oDefinition As AttributeDef)
        ' Every parameter is a string, which is why the writer turns numbers and flags into text
        ' before storing them.
        For Each strName As String In ParameterNames(False)
            oDefinition.AddParameter(strName, swParamType_e.swParamTypeString, 0, 0)
        Next
        ' Registering comes after all the parameters are added, so each one is part of the
        ' registered definition.
        oDefinition.Register()
    End Sub

    Public Sub CreateAttributeFromCavityStructAdvHole(ByVal oStructure As CCavityStructure, ByVal oDefinition As AttributeDef)
        For Each strName As String In ParameterNames(True)
            oDefinition.AddParameter(strName, swParamType_e.swParamTypeString, 0, 0)
        Next
        oDefinition.Register()
    End Sub

    ''' <summary>
    ''' Returns False when the attribute has no parameter of that name, which is how
    ''' AddAttributeFromCavityStruct notices a mismatch with the definition.
    ''' </summary>
    Private Function SetParam(ByVal oAttribute As SolidWorks.Interop.sldworks.Attribute, ByVal strName As String, ByVal strValue As String) As Boolean
        Dim oParameter As Parameter = oAttribute.GetParameter(strName)
        If oParameter Is Nothing Then Return False
        ' A null or empty value is stored as a single space, and the value applies to all
        ' configurations.
        Return oParameter.SetStringValue2(If(String.IsNullOrEmpty(strValue), " ", strValue), swInConfigurationOpts_e.swAllConfiguration, "")
    End Function

    ''' <summary>
    ''' Joins the first three numbers with ";", for example {1, 2, 3} gives "1;2;3"; Nothing gives
    ''' "".
    ''' </summary>
    Private Function Triple(ByVal dValues() As Double) As String
        If dValues Is Nothing Then Return ""
        Return dValues(0) & ";" & dValues(1) & ";" & dValues(2)
    End Function

    ''' <summary>
    ''' Writes the structure into the attribute. colDimensions holds "dimension;CircleDia_i" (or
    ''' CircleDepth_i, CircleAngle_i) and colPortDimensions "dimension;PortDia_n" entries: those
    ''' values are stored with the name of the sketch dimension that drives them. False when the
    ''' attribute is missing or lacks a parameter.
    ''' </summary>
    Public Function AddAttributeFromCavityStruct(ByVal oStructure As CCavityStructure, ByVal colDimensions As Object, ByVal oAttribute As SolidWorks.Interop.sldworks.Attribute, ByVal strCavityName As String,
                                                 ByVal strAngAlphaParamName As String, ByVal strAngBetaParamName As String, ByVal strOffsetParamName As String, ByVal strFPConLine As String,
                                                 ByVal colPortDimensions As Object, ByVal bIsFootPrint As Boolean) As Boolean
        ' With no attribute, nothing is written.
        If oAttribute Is Nothing Then Return False
        ' Maps a value name to the sketch dimension that drives it, ignoring case, so the writer
        ' can put the dimension name before the value.
        Dim dicDimensions As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        ' The names come as a collection or an array (of any rank) of "dimension;value name" entries.
        For Each colNames As IEnumerable In {TryCast(colDimensions, IEnumerable), TryCast(colPortDimensions, IEnumerable)}
            If colNames Is Nothing Then Continue For
            For Each oEntry As Object In colNames
                Dim strEntry As String = If(oEntry Is Nothing, "", CStr(oEntry))
                Dim strParts() As String = strEntry.Split(";"c)
                ' An entry such as "D1@Sketch1;CircleDia_3" becomes key "CircleDia3" with value
                ' "D1@Sketch1". Entries without exactly one ";" are skipped, and a later entry for
                ' the same name replaces an earlier one.
                If strParts.Length = 2 Then dicDimensions(strParts(1).Replace("_", "")) = strParts(0)
            Next
        Next
        ' Stays True only while every parameter is found and set.
        Dim bAll As Boolean = True
        ' Flags are written as "1" or "0". The angle and offset values get the given parameter
        ' name and ";" in front when such a name is passed. An empty strCavityName falls back to
        ' the structure's own name.
        Dim dicValues As New Dictionary(Of String, String) From {
            {"CavityID", oStructure.CavityID}, {"CavityVersion", CavityVersion}, {"CavityType", oStructure.CavityType},
            {"CavityName", If(strCavityName = "", oStructure.CavityName, strCavityName)}, {"NumberofPorts", CStr(oStructure.NumberofPorts)},
            {"FOOTPRINTID", oStructure.FootPrintID}, {"IsFootPrint", If(bIsFootPrint OrElse oStructure.IsFootPrint, "1", "0")},
            {"IsSunCavity", If(oStructure.IsSunCavity, "1", "0")}, {"FPEnvelopeAngle", oStructure.FPEnvelopeAngle},
            {"CavityXDim", oStructure.CavityXDim}, {"CavityYDim", oStructure.CavityYDim}, {"EnvelopDimensions", oStructure.EnvelopDimensions},
            {"LSCircleNumber", oStructure.LSCircleNumber}, {"LSDepth", oStructure.LSDepth}, {"MaxCircle12Dia", oStructure.MaxCircle12Dia},
            {"PreferredFaces", oStructure.PreferredFaces}, {"PortApplicationName", oStructure.PortApplicationName}, {"FaceLocation", oStructure.FaceLocation},
            {"InsertionDepth", oStructure.InsertionDepth}, {"PlugHeadHeight", oStructure.PlugHeadHeight}, {"PlugPort", oStructure.PlugPort},
            {"MaxPressure", oStructure.MaxPressure}, {"LibraryName", oStructure.LibraryName}, {"CavityIDMachining", oStructure.CavityIDMachining},
            {"FootPrintOEMName", oStructure.FootPrintOEMName}, {"IsDimensionedFromThisCav", If(oStructure.IsDimensionedFromThisCav, "1", "0")},
            {"AddedOrificeData", oStructure.AddedOrificeData}, {"CavityCenterData", Triple(oStructure.GetCavityCenterModelCord())},
            {"CavityAxisData", Triple(oStructure.GetCavityAxis())},
            {"AngleAlpha", If(strAngAlphaParamName = "", "", strAngAlphaParamName & ";") & oStructure.AngleAlpha},
            {"AngleBeta", If(strAngBetaParamName = "", "", strAngBetaParamName & ";") & oStructure.AngleBeta},
            {"OffsetDistance", If(strOffsetParamName = "", "", strOffsetParamName & ";") & oStructure.OffsetDistance}}
        ' Free1 to Free10 are separate members, so they are gathered into an array to be indexed
        ' in the loop.
        Dim arrFree() As String = {oStructure.Free1, oStructure.Free2, oStructure.Free3, oStructure.Free4, oStructure.Free5, oStructure.Free6, oStructure.Free7, oStructure.Free8, oStructure.Free9, oStructure.Free10}
        For i As Integer = 1 To 10
            dicValues("Free" & i) = arrFree(i - 1)
        Next
        For i As Integer = 0 To 12
            dicValues("CircleDia" & i) = oStructure.GetCircleDia(i)
            dicValues("CircleDepth" & i) = oStructure.GetCircleDepth(i)
            dicValues("CircleAngle" & i) = oStructure.GetCircleAngle(i)
        Next
        For i As Integer = 1 To 6
            dicValues("Port" & i & "Dia") = oStructure.GetPortDiameter(i)
            dicValues("Port" & i & "Depth") = oStructure.GetPortDepth(i)
            dicValues("Port" & i & "NetName") = oStructure.GetPortNetName(i)
            dicValues("Port" & i & "Type") = oStructure.GetPortType(i)
            dicValues("Port" & i & "Flow") = oStructure.GetPortFlow(i)
            dicValues("Port" & i & "Rank") = oStructure.GetPortRank(i)
        Next
        For i As Integer = 1 To 28
            dicValues("MachineOperation" & i) = oStructure.MachineOperation(i)
            dicValues("MachineTool" & i) = oStructure.MachineTool(i)
            dicValues("MachineDia" & i) = oStructure.MachineDia(i)
            dicValues("MachineDepth" & i) = oStructure.MachineDepth(i)
        Next
        ' Each value is written once; the parameters this dictionary does not hold are left as
        ' they are.
        For Each oValue As KeyValuePair(Of String, String) In dicValues
            Dim strValue As String = oValue.Value
            Dim strDimension As String = Nothing
            ' The key is looked up first with "Port" rewritten, then as it stands. For CircleDia3
            ' with the entry above and diameter 2.5, both lookups use "CircleDia3", so the stored
            ' text becomes "D1@Sketch1;2.5".
            If dicDimensions.TryGetValue(oValue.Key.Replace("Port", "PortDia").Replace("DiaDia", "Dia"), strDimension) OrElse dicDimensions.TryGetValue(oValue.Key, strDimension) Then strValue = strDimension & ";" & strValue
            ' SetParam is called before bAll is checked, so the remaining parameters are still
            ' written after one fails.
            bAll = SetParam(oAttribute, oValue.Key, strValue) AndAlso bAll
        Next
        Return bAll
    End Function

    ''' <summary>An advanced-hole cavity's attribute: the structure in its string form besides its values.</summary>
    Public Function AddAttributeFromCavityStructAdvHole(ByVal oStructure As CCavityStructure, ByVal oFaceNormal As MathVector, ByVal oAttribute As SolidWorks.Interop.sldworks.Attribute, ByVal strSunCavityReference As String) As Boolean
        If oAttribute Is Nothing Then Return False
        ' The face normal is used as the axis only when the structure has none. The copy keeps the
        ' structure from sharing the vector's array, so CavityAxisData is then written from it.
        If oFaceNormal IsNot Nothing AndAlso oStructure.GetCavityAxis() Is Nothing Then oStructure.CavityAxis = CType(oFaceNormal.ArrayData, Double()).Clone()
        ' No dimension collections or parameter names are passed, so each value is stored plain,
        ' with nothing in front.
        Dim bAll As Boolean = AddAttributeFromCavityStruct(oStructure, Nothing, oAttribute, "", "", "", "", "", Nothing, oStructure.IsFootPrint)
        ' The string form is set even when an earlier parameter failed, and the result is False if
        ' either step failed.
        Return SetParam(oAttribute, "FeatureCavityStructure", oStructure.GetString()) AndAlso bAll
    End Function

    ''' <summary>A new unique ID.</summary>
    Public Function GetGUID() As String
        ' The standard hyphenated 36-character form of a new GUID.
        Return Guid.NewGuid().ToString()
    End Function

    ''' <summary>True when a feature of the active part already has the name (a component ID).</summary>
    Public Function CheckDuplicateCompID(ByVal swApp As SldWorks, ByVal strCompId As String) As Boolean
        Dim oDoc As ModelDoc2 = swApp.ActiveDoc
        ' Returns False when no document is open.
        Return oDoc IsNot Nothing AndAlso oDoc.FeatureByName(strCompId) IsNot Nothing
    End Function

    ''' <summary>True when the name is among the names, regardless of case.</summary>
    Public Function CheckDuplicateCompID(ByVal arrNames As IEnumerable, ByVal strCompId As String) As Boolean
        For Each strName As Object In arrNames
            ' Each item is turned into a string with CStr before the comparison, which ignores
            ' case; an empty collection gives False.
            If String.Equals(CStr(strName), strCompId, StringComparison.OrdinalIgnoreCase) Then Return True
        Next
        Return False
    End Function

    ''' <summary>Turns a footprint (a cavity that is none: itself) by the angle (degrees) about its parent cavity's centre: its cavities' centres and its envelope angle.</summary>
    Public Sub RotateFootprintByAngle(ByVal swApp As SldWorks, ByVal oDoc As ModelDoc2, ByVal oFeature As Feature, ByVal dAngle As Double)
        ' The parent is read in millimetres, like each member cavity below.
        Dim oParent As New CavityData(swApp, oFeature, oDoc, swLengthUnit_e.swMM)
        Dim oCenter As MathPoint = Nothing, oAxis As MathVector = Nothing
        ' If the parent cannot be read or gives no centre or axis, nothing is turned.
        If Not oParent.PrepareCavityForRead() OrElse Not oParent.CavityCenterModelCord(oCenter) OrElse Not oParent.CavityAxis(oAxis) Then Exit Sub
        Dim oMath As MathUtility = swApp.GetMathUtility()
        ' Turns about the axis through the parent's centre; degrees become radians, so 90 gives
        ' π/2.
        Dim oRotation As MathTransform = oMath.CreateTransformRotateAxis(oCenter, oAxis, dAngle * Math.PI / 180)
        ' Each cavity's O-ring grooves turn with it.
        For Each oMember As Feature In oParent.GetCavitiesWithAttached(True, False)
            Dim oCavity As New CavityData(swApp, oMember, oDoc, swLengthUnit_e.swMM)
            Dim oPoint As MathPoint = Nothing
            ' The footprint feature itself keeps its place; only the other members are moved to
            ' their rotated centres.
            If oMember IsNot oFeature AndAlso oCavity.CavityCenterModelCord(oPoint) Then oCavity.MoveCavity(oPoint.MultiplyTransform(oRotation), False)
            ' Every member, the footprint included, gets its envelope angle raised by the turn,
            ' for example 30 + 45 = 75 before GetCorrectFPEnvelopeAngle. Val makes a non-numeric
            ' angle count as 0.
            oCavity.FPEnvelopeAngle = CStr(oCavity.GetCorrectFPEnvelopeAngle(Val(oCavity.FPEnvelopeAngle) + dAngle, True))
        Next
    End Sub

End Module

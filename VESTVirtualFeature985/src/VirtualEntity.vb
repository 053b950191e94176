Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst

''' <summary>
''' In virtual mode a slot or undercut is no cut but an entity of the part that carries its data:
''' a feature with an attribute (definition MDToolsVirtualEntity) whose VirtualEntityType names it.
''' </summary>
Friend Module VirtualEntity

    Private ReadOnly ParameterNames() As String = {"VirtualEntityType", "CavityID", "CavityType", "CavityName", "Free1", "CircleDia0", "CircleDepth0", "CircleAngle0", "AngleAlpha", "Centeroffset", "Port1NetName", "FootPrintOEMName", "IsBuiltInCavity", "FeatureCavityStructure", "VirtualParentFeatureID"}

    Friend Function Create(ByVal swApp As SldWorks, ByVal oDoc As ModelDoc2, ByVal strName As String, ByVal colValues As Dictionary(Of String, String)) As Feature
        Dim oDefinition As AttributeDef = swApp.DefineAttribute("MDToolsVirtualEntity")
        For Each strParameter As String In ParameterNames
            oDefinition.AddParameter(strParameter, swParamType_e.swParamTypeString, 0, 0)
        Next
        oDefinition.Register()
        oDoc.InsertSketch2(True)
        oDoc.InsertSketch2(True)
        Dim oFeature As Feature = oDoc.Extension.GetLastFeatureAdded()
        oFeature.Name = strName
        Dim oAttribute As SolidWorks.Interop.sldworks.Attribute = oDefinition.CreateInstance5(oDoc, oFeature, "Att" & strName, 0, swInConfigurationOpts_e.swAllConfiguration)
        For Each oValue As KeyValuePair(Of String, String) In colValues
            CType(oAttribute.GetParameter(oValue.Key), Parameter).SetStringValue2(oValue.Value, swInConfigurationOpts_e.swAllConfiguration, "")
        Next
        Return oFeature
    End Function

End Module

Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports VESTCavityStructure985
Imports VESTReadCavityData985
Imports VESTReadCavityData985.Extensions.classes

''' <summary>
''' A cavity (or footprint) in virtual mode: no cut but a feature of the part named
''' "ComponentID-PortApplicationName" that carries the cavity attribute of its structure and a
''' VirtualEntity attribute ("Cavity"). Its children's feature ids are kept in Free8 of the parent.
''' </summary>
Public Class VirtualFootprint

    Private ReadOnly oApp As SldWorks
    Private ReadOnly oPartDoc As ModelDoc2
    Private ReadOnly LengthUnit As swLengthUnit_e
    Private ReadOnly oStructure As CCavityStructure
    Private oFeature As Feature

    ''' <summary>The component ID of the footprint the cavity belongs to.</summary>
    Public ComponetID As String = ""

    Public Sub New(ByVal swApp As SldWorks, ByVal oDoc As ModelDoc2, ByVal nLengthUnit As swLengthUnit_e, ByVal oCavityStruct As CCavityStructure, ByVal colStructures As Object)
        oApp = swApp
        oPartDoc = oDoc
        LengthUnit = nLengthUnit
        oStructure = oCavityStruct
    End Sub

    ''' <summary>
    ''' Makes the cavity at the point (model coordinates, a MathPoint or three numbers) of the face,
    ''' its axis into the face and its footprint turned by the angle (degrees); True when made.
    ''' </summary>
    Public Function InsertCavity(ByVal oFace As Face2, ByVal vPoint As Object, Optional ByVal dRotation As Double = 0, Optional ByVal bColor As Boolean = True, Optional ByVal bUpdate As Boolean = True) As Boolean
        Dim dPoint() As Double = If(TypeOf vPoint Is MathPoint, CType(CType(vPoint, MathPoint).ArrayData, Double()), CType(vPoint, Double()))
        oStructure.CavityCenter = dPoint.Clone()
        If oFace IsNot Nothing Then oStructure.CavityAxis = CType(oFace.Normal, Double()).Select(Function(v) -v).ToArray()
        oStructure.FPEnvelopeAngle = CStr(dRotation)
        If ComponetID <> "" Then oStructure.ComponentID = ComponetID
        Dim colValues As New Dictionary(Of String, String) From {{"VirtualEntityType", "Cavity"}, {"CavityID", oStructure.CavityID}, {"CavityType", oStructure.CavityType}}
        oFeature = VirtualEntity.Create(oApp, oPartDoc, Trim(oStructure.ComponentID & "-" & oStructure.PortApplicationName).Trim("-"c), colValues)
        Dim oDefinition As AttributeDef = oApp.DefineAttribute("MDToolsS / WCCavityAttributes6_1")
        EnumAndConst.CreateAttributeFromCavityStructNew(oStructure, oDefinition)
        Dim oAttribute As SolidWorks.Interop.sldworks.Attribute = oDefinition.CreateInstance5(oPartDoc, oFeature, "CavityAtt" & oFeature.Name, 0, swInConfigurationOpts_e.swAllConfiguration)
        Dim bDone As Boolean = EnumAndConst.AddAttributeFromCavityStruct(oStructure, Nothing, oAttribute, oStructure.CavityName, "", "", "", "", Nothing, oStructure.IsFootPrint)
        If bUpdate Then oPartDoc.ForceRebuild3(True)
        Return bDone
    End Function

    Public Function GetFeature() As Feature
        Return oFeature
    End Function

    ''' <summary>Records in the parent cavity (by feature id) the id of a child made from it.</summary>
    Public Sub UpdateChildInfoInParent(ByVal nParentID As Integer, ByVal nChildID As Integer)
        Dim oParent As Feature = CType(oPartDoc, PartDoc).FeatureById(nParentID)
        If oParent Is Nothing Then Exit Sub
        Dim oCavity As New CavityData(oApp, oParent, oPartDoc, LengthUnit)
        If oCavity.PrepareCavityForRead() Then oCavity.Free8 = If(oCavity.Free8 = "", "", oCavity.Free8 & ";") & nChildID
    End Sub

End Class

''' <summary>What virtual cavities share.</summary>
Public Class Common

    ''' <summary>Colours the cavity feature by the net of its first port (VESTNetColor985) or the default colour.</summary>
    Public Shared Sub ColorACavity(ByVal swApp As SldWorks, ByVal oDoc As ModelDoc2, ByVal oCavity As Feature, ByVal oCavityStruct As CCavityStructure, ByVal oLocation As MathPoint)
        Dim nColor As Integer
        Call New VESTNetColor985.CNetColor().GetNetColor(oCavityStruct.GetPortNetName(1), nColor, swApp, oDoc)
        oCavity.SetMaterialPropertyValues2(New Double() {(nColor And 255) / 255, ((nColor >> 8) And 255) / 255, ((nColor >> 16) And 255) / 255, 1, 1, 0.5, 0.4, 0, 0}, swInConfigurationOpts_e.swThisConfiguration, Nothing)
    End Sub

End Class

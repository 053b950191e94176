Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports VESTNetColor985
Imports VESTReadCavityData985.Extensions.classes

''' <summary>Colours cavities and features of the part by the nets of their ports.</summary>
Public Class Coloring

    Private ReadOnly oApp As SldWorks
    Private ReadOnly oPartDoc As ModelDoc2
    Private ReadOnly LengthUnit As swLengthUnit_e

    Public Sub New(ByVal swApp As SldWorks, ByVal oDoc As ModelDoc2, ByVal nLengthUnit As swLengthUnit_e)
        oApp = swApp
        oPartDoc = oDoc
        LengthUnit = nLengthUnit
    End Sub

    ''' <summary>Gives the feature the colour (an RGB integer) as its appearance.</summary>
    Public Sub ColorAFeature(ByVal oDoc As ModelDoc2, ByVal oFeature As Feature, ByVal nColor As Integer)
        Dim dMaterial() As Double = {(nColor And 255) / 255, ((nColor \ 256) And 255) / 255, ((nColor \ 65536) And 255) / 255, 1, 1, 0.5, 0.4, 0, 0}
        oFeature.SetMaterialPropertyValues2(dMaterial, swInConfigurationOpts_e.swAllConfiguration, Nothing)
    End Sub

    ''' <summary>Colours a cavity by the net of its first port (the whole cavity when no net is given); False when it is no cavity.</summary>
    Public Function ColorCavityWithCavityObject(ByVal oFeature As Feature, ByVal strNetName As String, ByVal oFace As Object, ByVal oCavity As Object, ByVal bWholeCavity As Boolean) As Boolean
        Dim oCavityData As New CavityData(oApp, oFeature, oPartDoc, LengthUnit)
        If Not oCavityData.PrepareCavityForRead() Then Return False
        If strNetName = "" Then strNetName = oCavityData.Port1NetName
        Dim nColor As Integer
        Call New CNetColor().GetNetColor(strNetName, nColor, oApp, oPartDoc)
        ColorAFeature(oPartDoc, oFeature, nColor)
        Return True
    End Function

    ''' <summary>A suppressed footprint cavity is shown as a grey circle (its suppressed feature in the dead-area colour) or, when shown again, in its net colour.</summary>
    Public Sub DisplaySupressesFPCavAsCircleV2(ByVal strCavityID As String, ByVal bShow As Boolean, ByVal bColor As Boolean)
        Dim oCavity As CavityData = New LayoutVariables(oApp, oPartDoc).GetCavityDataWithGUID(oApp, oPartDoc, strCavityID)
        If oCavity Is Nothing Then Exit Sub
        Dim nColor As Integer
        Call New CNetColor().GetDeadAreaColor(nColor, oApp, oPartDoc)
        If bShow OrElse Not bColor Then ColorAFeature(oPartDoc, oCavity.swFeature, nColor) Else ColorCavityWithCavityObject(oCavity.swFeature, "", Nothing, Nothing, True)
    End Sub

    ''' <summary>Colours every cavity of the part by its nets.</summary>
    Public Sub DoColorAllCavities(ByVal strCaller As String, ByVal bWholeCavity As Boolean)
        Dim oFeature As Feature = oPartDoc.FirstFeature()
        While oFeature IsNot Nothing
            ColorCavityWithCavityObject(oFeature, "", Nothing, Nothing, bWholeCavity)
            oFeature = oFeature.GetNextFeature()
        End While
    End Sub

End Class

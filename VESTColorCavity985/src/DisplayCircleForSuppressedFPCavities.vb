Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports VESTReadCavityData985.Extensions.classes

''' <summary>Shows the suppressed cavities of a footprint as circles, each in the dead-area colour.</summary>
Public Module DisplayCircleForSuppressedFPCavities

    ''' <summary>Every cavity of the footprint of oParent is shown as a suppressed circle (bShow and bColor as in DisplaySupressesFPCavAsCircleV2).</summary>
    Public Sub DisplaySuppressesFootprintCavityAsCircle(ByVal oParent As Feature, ByVal swApp As SldWorks, ByVal oDoc As ModelDoc2, ByVal bShow As Boolean, ByVal bColor As Boolean)
        Dim oParentData As New CavityData(swApp, oParent, oDoc, swLengthUnit_e.swMM)
        If Not oParentData.PrepareCavityForRead() Then Exit Sub
        Dim colCavities As New Collection
        oParentData.GetAllCavitiesOfFootprint(colCavities)
        Dim oColoring As New Coloring(swApp, oDoc, swLengthUnit_e.swMM)
        For Each oFeature As Feature In colCavities
            oColoring.DisplaySupressesFPCavAsCircleV2(New CavityData(swApp, oFeature, oDoc, swLengthUnit_e.swMM).CavityID, bShow, bColor)
        Next
    End Sub

End Module

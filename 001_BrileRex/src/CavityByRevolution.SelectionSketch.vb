' Looks up a selection sketch below a cavity feature by stepping to its first subfeature and, when
' that is a ProfileFeature, returning the sketch of its first child that is also a ProfileFeature.
Imports System.Data.OleDb
Imports System.Windows
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports SolidWorks.Interop.swcommands
Imports CavityXSectionControl985


Imports VestLocalization.VestLocalization


Partial Public Class CavityByRevolution

#Region " Declarations "

    ''' <summary>
    ''' Nothing is returned when the first subfeature is not a ProfileFeature, has no children, or
    ''' has no ProfileFeature child, because the result is left unassigned then.
    ''' </summary>
    Private Function GetSunCavitySelectionSketch(ByVal oFeat As SolidWorks.Interop.sldworks.Feature) As SolidWorks.Interop.sldworks.Sketch
        ' Get first subfeature
        oFeat = oFeat.GetFirstSubFeature
        ' Get the profile
        Dim oProfileSketch As SolidWorks.Interop.sldworks.Sketch = TryCast(oFeat.GetSpecificFeature2, SolidWorks.Interop.sldworks.Sketch)

        If oFeat.GetTypeName = "ProfileFeature" Then
            ' Get all subfeatures of Cavity
            Dim vSubFeatures As Object = oFeat.GetChildren
            If Not IsNothing(vSubFeatures) Then
                Dim ii As Short
                Dim o3DRefFeat As SolidWorks.Interop.sldworks.Feature
                ' The first matching child wins; later ProfileFeature children are not examined.
                For ii = LBound(vSubFeatures) To UBound(vSubFeatures)
                    o3DRefFeat = CType(vSubFeatures(ii), SolidWorks.Interop.sldworks.Feature)
                    If o3DRefFeat.GetTypeName = "ProfileFeature" Then
                        GetSunCavitySelectionSketch = o3DRefFeat.GetSpecificFeature2
                        Exit Function
                    End If
                Next
                o3DRefFeat = Nothing
            End If
        End If
    End Function
#End Region

End Class

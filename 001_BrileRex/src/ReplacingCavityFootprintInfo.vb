' Holds which kind of cavity feature was selected for a footprint replacement.
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports SolidWorks.Interop.swpublished
Class ReplacingCavityFootprintInfo
    Public SelectedFeatMode As SelectedFeatureMode
    Public Enum SelectedFeatureMode
        AdvancedHole
        Virtual
        Revolve
    End Enum

End Class

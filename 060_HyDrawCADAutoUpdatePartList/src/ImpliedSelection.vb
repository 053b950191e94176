#Region " Imported Namespaces "
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports HyDrawCAD2024_Utility.Settings
#End Region
Public Module ImpliedSelection
    ''' <summary>
    ''' Stays Nothing until assigned, so readers must check before indexing.
    ''' </summary>
    Public ImpliedSelectedObjIDs() As ObjectId
    ''' <summary>
    ''' Point3d is a structure, so it reads as the origin until set.
    ''' </summary>
    Public oPosition As Point3d
    Public oDrawingUnit As EnumUnitType

End Module

Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime
Imports HyDrawCAD2024_Utility.Settings

Public Module ImpliedSelection
    ''' <summary>
    ''' Stays Nothing until some caller assigns an array, so readers must check for Nothing first.
    ''' </summary>
    Public ImpliedSelectedObjIDs() As ObjectId
    ''' <summary>
    ''' Being a structure, it reads as the origin until assigned.
    ''' </summary>
    Public oPosition As Point3d
    Public oDrawingUnit As EnumUnitType
End Module

Imports HyDrawCAD2024_Utility

Namespace Global.HyDrawCAD_PropertyManager

''' <summary>
''' What the property manager's files share: the drawing settings read last (CUtility.ReadData),
''' the utility object and the drawing's unit categories.
''' </summary>
Public Module PublicModule
    Public objsettingsutilty As Settings
    Public objcutility As CUtility
    Public objHydrawunits As HyDrawUnits
End Module
End Namespace

// Stand-in for the SolidWorks API constants (SolidWorks.Interop.swconst): only the enums and
// values the project uses; the numbers are the stand-in's own.
namespace SolidWorks.Interop.swconst
{
    public enum swDocumentTypes_e { swDocNONE = 0, swDocPART = 1, swDocASSEMBLY = 2, swDocDRAWING = 3 }
    public enum swAttributeCreateOptions_e { swAttributeCreateOptions_Default = 0, swAttributeCreateOptions_UpdateInstances = 1 }
    public enum swInConfigurationOpts_e { swConfigPropertySuppressFeatures = 0, swThisConfiguration = 1, swAllConfiguration = 2, swSpecifyConfiguration = 3, swInThisConfiguration = 1 }
    public enum swParamType_e { swParamTypeDefault = 0, swParamTypeInteger = 1, swParamTypeDouble = 2, swParamTypeString = 3 }
    public enum swParamOption_e { swParamOptionNone = 0 }
    public enum swSelectType_e { swSelNOTHING = 0, swSelEDGES = 1, swSelFACES = 2, swSelDATUMPLANES = 4, swSelSKETCHES = 9, swSelSKETCHSEGS = 10, swSelSKETCHPOINTS = 11, swSelBODYFEATURES = 22, swSelATTRIBUTES = 23 }
    public enum swSketchSegments_e { swSketchLINE = 0, swSketchARC = 1, swSketchTEXT = 4, swSketchELLIPSE = 5 }
}

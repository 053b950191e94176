Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst

''' <summary>Which precision setting of the part is asked for.</summary>
Public Enum PrecisionType
    Location
    Depth
    eLOCATION_BEAD
    eLocation = Location
    eDepth = Depth
    cDepth = Depth
End Enum

''' <summary>An undercut attached to a port of a cavity, as its attribute holds it.</summary>
Public Class mUndercutData
    Public UndercutID As String
    Public Diameter As String
    Public Depth As String
    Public Height As String
    Public Offset As String
    Public Rotation As Double
    Public IsBuiltInCavity As Boolean
    Public ParentCavityPortIndex As Short
End Class

''' <summary>Scaling of dialogs on high-DPI screens.</summary>
Public Module _4kUtils
    Public Const StandardDpi As Single = 96
    Public Const HighScaleFactor As Single = 1.5

    ''' <summary>Shows the image stretched behind the control (the high-DPI look of image check boxes).</summary>
    Public Sub SetControlBackgroundImage(ByVal oControl As Control, ByVal oImage As Image)
        oControl.BackgroundImage = oImage
        oControl.BackgroundImageLayout = ImageLayout.Stretch
    End Sub
End Module

''' <summary>Records in the part what changed, so the drawings made from it know what to update.</summary>
Public Class DrawingAnnotations

    Public Enum eChangeInPart
        CAVITY_MODIFICATION = 1
        EditedOrNewCreatedMachiningMethod = 2
        CUTTERCOMP = 3
        EDIT_SLOT_MODIFICATION_WITHOUT_VIEW = 4
    End Enum

    ''' <summary>Adds the change to the part's custom property MDToolsChangeIdentifier (a list separated by ";").</summary>
    Public Shared Sub StoreChangeIdentifier(ByVal swApp As SldWorks, ByVal oDoc As ModelDoc2, ByVal nChange As eChangeInPart, ParamArray bViews() As Boolean)
        Dim strChanges As String = oDoc.CustomInfo2("", "MDToolsChangeIdentifier")
        strChanges = If(strChanges = "", "", strChanges & ";") & nChange.ToString()
        oDoc.DeleteCustomInfo2("", "MDToolsChangeIdentifier")
        oDoc.AddCustomInfo3("", "MDToolsChangeIdentifier", swCustomInfoType_e.swCustomInfoText, strChanges)
    End Sub
End Class

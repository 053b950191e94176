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
Public Module DrawingAnnotations

    Public Enum eChangeInPart
        CAVITY_MODIFICATION = 1
        EditedOrNewCreatedMachiningMethod = 2
        CUTTERCOMP = 3
        EDIT_SLOT_MODIFICATION_WITHOUT_VIEW = 4
        InsertCavity = 5
        EditCavity = 6
        CopyCavity = 7
        CutCavity = 8
        Cavity_Swap_on_same_side = 9
        Cavity_Swap_on_opposite_side = 10
        ECHANGEINCAVITY = 11
        eChangeInPartAsSymbol = 12
        efeature = 13
    End Enum

    ''' <summary>Adds the change to the part's custom property MDToolsChangeIdentifier (a list separated by ";").</summary>
    Public Sub StoreChangeIdentifier(ByVal swApp As SldWorks, ByVal oDoc As ModelDoc2, ByVal nChange As eChangeInPart, ParamArray bViews() As Boolean)
        Dim strChanges As String = oDoc.CustomInfo2("", "MDToolsChangeIdentifier")
        strChanges = If(strChanges = "", "", strChanges & ";") & nChange.ToString()
        oDoc.DeleteCustomInfo2("", "MDToolsChangeIdentifier")
        oDoc.AddCustomInfo3("", "MDToolsChangeIdentifier", swCustomInfoType_e.swCustomInfoText, strChanges)
    End Sub
End Module

''' <summary>A port of a cavity as the electrical-engineering export reads it.</summary>
Public Class EEPortProperites
    Public Flow As String = ""
    Public PortType As String = ""
    Public Rank As String = ""
End Class

''' <summary>The ports of a cavity for the electrical-engineering export, written as XML.</summary>
Public Class EECavityProperites
    Public Ports() As EEPortProperites

    ''' <summary>The ports as XML; "" when no port has a flow, type or rank.</summary>
    Public Function GetXMLString() As String
        If Ports Is Nothing OrElse Ports.All(Function(p) p Is Nothing OrElse (p.Flow & p.PortType & p.Rank).Trim() = "") Then Return ""
        Dim oRoot As New XElement("Ports")
        For i As Integer = 0 To Ports.Length - 1
            If Ports(i) IsNot Nothing Then oRoot.Add(New XElement("Port", New XAttribute("Index", i + 1), New XAttribute("Flow", If(Ports(i).Flow, "")), New XAttribute("Type", If(Ports(i).PortType, "")), New XAttribute("Rank", If(Ports(i).Rank, ""))))
        Next
        Return oRoot.ToString(SaveOptions.DisableFormatting)
    End Function
End Class

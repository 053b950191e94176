' Declares the COM-visible Cavity class and the private state behind it. That state covers
' identifiers, center points and axis, thirteen circle triples, ten O-ring triples, seven
' machining and seven callout slots, and six port records each paired with a matching BTT port
' record. Most measurements are stored as String, while counts are Short, flags are Boolean and
' port flows are Double. As a result, any arithmetic needs a conversion where the value is used.
' With Option Strict Off those conversions are implicit, so text that is not numeric raises
' InvalidCastException at run time rather than failing to compile. Option Explicit On still
' requires every variable to be declared.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic

<ComClass(Cavity.ClassId, Cavity.InterfaceId, Cavity.EventsId)> _
Partial Public Class Cavity

#Region "COM GUIDs"
    ''' <summary>
    ''' The ComClass attribute on the class reads these three constants as the COM identities of the
    ''' class, its default interface and its events interface. COM clients bind to these values, so
    ''' changing any of them cuts off clients registered against the old identity.
    ''' </summary>
    Public Const ClassId As String = "8f925ca5-0942-4b4c-8a5f-58e541ec04ef"
    ''' <summary>
    ''' Interface identity passed as the second ComClass argument; it must differ from the other two
    ''' constants.
    ''' </summary>
    Public Const InterfaceId As String = "a86a860c-2b90-453c-9402-36acf52cddf3"
    ''' <summary>
    ''' Events identity passed as the third ComClass argument; it is used even if the class raises
    ''' no events.
    ''' </summary>
    Public Const EventsId As String = "ea4baa1d-b8de-4b05-a5d5-4acdb629cea5"
#End Region

#Region "Class Variable Declarations"
    ''' <summary>
    ''' Both link counts are Short, so they range from -32768 to 32767 and start at 0.
    ''' </summary>
    Private mvarNumberLinkedDocs As Short
    Private mvarNumberLinkedCADFiles As Short

    '20 September added new Properties

    Dim mvarThreadPortRatio As String
    ''' <summary>
    ''' At class level Dim declares a Private field, so these fields are as hidden as the two
    ''' declared Private above. Angles and diameters here are text, not numbers.
    ''' </summary>
    Dim mvarMaxEllipseDia As String
    Dim mvarAngleAlpha As String
    Dim mvarAngleBeta As String

    ''' <summary>
    ''' Assembly name and envelope dimensions are held as single strings, and nothing here splits
    ''' them into separate numeric parts.
    ''' </summary>
    Dim mvarAssemblyName As String
    Dim mvarAssemblyEnvelopDimensions As String
    ''' <summary>
    ''' The axis and the two center points are the only typed geometry fields. The block-coordinate
    ''' and model-coordinate centers are kept as separate values, and nothing in the declarations
    ''' converts one into the other.
    ''' </summary>
    Dim mvarCavityAxis As CavityUnitVector
    Dim mvarCavityCenterBlockCord As CenterPoint
    Dim mvarCavityCenterModelCord As CenterPoint

    ''' <summary>
    ''' String fields start as Nothing. The VB = operator treats Nothing as equal to an empty
    ''' string, so a comparison with "" cannot distinguish an unset ID from a blank one.
    ''' </summary>
    Dim mvarCavityID As String
    Dim mvarCavityIDMachining As String
    Dim mvarCavityFeatureName As String
    Dim mvarCavityName As String
    Dim mvarCavityType As String
    Dim mvarCavityVersion As String
    Dim mvarCavityXDim As String
    Dim mvarCavityYDim As String
    ''' <summary>
    ''' Circles are numbered 0 through 12, giving thirteen angle/depth/diameter triples. They are
    ''' declared in text order (0, 10, 11, 12, 1 to 9), and that order has no effect on storage or
    ''' access.
    ''' </summary>
    Dim mvarCircle0Angle As String
    Dim mvarCircle0Depth As String
    Dim mvarCircle0Dia As String
    Dim mvarCircle10Angle As String
    Dim mvarCircle10Depth As String
    Dim mvarCircle10Dia As String
    Dim mvarCircle11Angle As String
    Dim mvarCircle11Depth As String
    Dim mvarCircle11Dia As String
    Dim mvarCircle12Angle As String
    Dim mvarCircle12Depth As String
    Dim mvarCircle12Dia As String
    Dim mvarCircle1Angle As String
    Dim mvarCircle1Depth As String
    Dim mvarCircle1Dia As String
    Dim mvarCircle2Angle As String
    Dim mvarCircle2Depth As String
    Dim mvarCircle2Dia As String
    Dim mvarCircle3Angle As String
    Dim mvarCircle3Depth As String
    Dim mvarCircle3Dia As String
    Dim mvarCircle4Angle As String
    Dim mvarCircle4Depth As String
    Dim mvarCircle4Dia As String
    Dim mvarCircle5Angle As String
    Dim mvarCircle5Depth As String
    Dim mvarCircle5Dia As String
    Dim mvarCircle6Angle As String
    Dim mvarCircle6Depth As String
    Dim mvarCircle6Dia As String
    Dim mvarCircle7Angle As String
    Dim mvarCircle7Depth As String
    Dim mvarCircle7Dia As String
    Dim mvarCircle8Angle As String
    Dim mvarCircle8Depth As String
    Dim mvarCircle8Dia As String
    Dim mvarCircle9Angle As String
    Dim mvarCircle9Depth As String
    Dim mvarCircle9Dia As String
    ''' <summary>
    ''' Component properties are held as a single ValveProperty field, beside the plain string
    ''' component ID.
    ''' </summary>
    Dim mvarComponentProperties As ValveProperty
    Dim mvarComponentID As String
    Dim mvarConstrainedWithFaces As String
    Dim mvarDisplayName As String
    Dim mvarEnvelopDimensions As String
    Dim mvarFaceLocation As String
    Dim mvarFootPrintID As String
    Dim mvarFootPrintOEMName As String
    Dim mvarFPEnvelopeAngle As String
    ''' <summary>
    ''' Face preference is the only numeric field in the face group and starts at 0; the face
    ''' location next to it is text.
    ''' </summary>
    Dim mvarFacePreference As Short
    ''' <summary>
    ''' Ten free-text slots, Free1 through Free10, are declared in text order with 10 right after 1.
    ''' Each starts as Nothing.
    ''' </summary>
    Dim mvarFree1 As String
    Dim mvarFree10 As String
    Dim mvarFree2 As String
    Dim mvarFree3 As String
    Dim mvarFree4 As String
    Dim mvarFree5 As String
    Dim mvarFree6 As String
    Dim mvarFree7 As String
    Dim mvarFree8 As String
    Dim mvarFree9 As String
    ''' <summary>
    ''' Every Boolean flag in the class starts False. A new cavity is therefore not active,
    ''' constrained, a construction port, a footprint, sun or virtual until something sets the flag.
    ''' </summary>
    Dim mvarIsActiveCavity As Boolean
    Dim mvarInsertionDepth As String
    Dim mvarIsConstrained As Boolean
    Dim mvarIsConstructionPort As Boolean
    Dim mvarIsDimensionedFromThisCav As Boolean
    Dim mvarIsFootPrint As Boolean
    Dim mvarIsSunCavity As Boolean
    Dim mvarIsVirtualCavity As Boolean
    ''' <summary>
    ''' The LS circle number and the min/max LS depths are strings. The circle number is not an
    ''' index into the Circle0 to Circle12 fields unless code converts it.
    ''' </summary>
    Dim mvarLSCircleNumber As String
    Dim mvarMinLSDepth As String
    Dim mvarMaxLSDepth As String
    ''' <summary>
    ''' Machining data has seven numbered slots in each of four groups: depth, diameter, operation
    ''' and tool. Nothing in the declarations ties a slot in one group to the same-numbered slot in
    ''' another beyond the shared number.
    ''' </summary>
    Dim mvarMachineDepth1 As String
    Dim mvarMachineDepth2 As String
    Dim mvarMachineDepth3 As String
    Dim mvarMachineDepth4 As String
    Dim mvarMachineDepth5 As String
    Dim mvarMachineDepth6 As String
    Dim mvarMachineDepth7 As String
    Dim mvarMachineDia1 As String
    Dim mvarMachineDia2 As String
    Dim mvarMachineDia3 As String
    Dim mvarMachineDia4 As String
    Dim mvarMachineDia5 As String
    Dim mvarMachineDia6 As String
    Dim mvarMachineDia7 As String
    Dim mvarMachineOperation1 As String
    Dim mvarMachineOperation2 As String
    Dim mvarMachineOperation3 As String
    Dim mvarMachineOperation4 As String
    Dim mvarMachineOperation5 As String
    Dim mvarMachineOperation6 As String
    Dim mvarMachineOperation7 As String
    Dim mvarMachineTool1 As String
    Dim mvarMachineTool2 As String
    Dim mvarMachineTool3 As String
    Dim mvarMachineTool4 As String
    Dim mvarMachineTool5 As String
    Dim mvarMachineTool6 As String
    Dim mvarMachineTool7 As String
    ''' <summary>
    ''' Callout data follows the same seven-slot pattern across depth, diameter, name and code, all
    ''' as text.
    ''' </summary>
    Dim mvarCalloutDepth1 As String
    Dim mvarCalloutDepth2 As String
    Dim mvarCalloutDepth3 As String
    Dim mvarCalloutDepth4 As String
    Dim mvarCalloutDepth5 As String
    Dim mvarCalloutDepth6 As String
    Dim mvarCalloutDepth7 As String
    Dim mvarCalloutDia1 As String
    Dim mvarCalloutDia2 As String
    Dim mvarCalloutDia3 As String
    Dim mvarCalloutDia4 As String
    Dim mvarCalloutDia5 As String
    Dim mvarCalloutDia6 As String
    Dim mvarCalloutDia7 As String
    Dim mvarCalloutName1 As String
    Dim mvarCalloutName2 As String
    Dim mvarCalloutName3 As String
    Dim mvarCalloutName4 As String
    Dim mvarCalloutName5 As String
    Dim mvarCalloutName6 As String
    Dim mvarCalloutName7 As String
    Dim mvarCalloutCode1 As String
    Dim mvarCalloutCode2 As String
    Dim mvarCalloutCode3 As String
    Dim mvarCalloutCode4 As String
    Dim mvarCalloutCode5 As String
    Dim mvarCalloutCode6 As String
    Dim mvarCalloutCode7 As String
    ''' <summary>
    ''' The maximum circle-12 diameter is stored beside the Circle12Dia field rather than derived
    ''' from it, so the two can hold unrelated values.
    ''' </summary>
    Dim mvarMaxCircle12Dia As String
    Dim mvarMaxPressure As String
    ''' <summary>
    ''' Port and step counts are Short and start at 0. Port fields exist only for ports 1 to 6, so a
    ''' port count above 6 has no backing record to refer to.
    ''' </summary>
    Dim mvarNumberOfPorts As Short
    Dim mvarNumberOfSteps As Short
    Dim mvarOffsetDistance As String
    ''' <summary>
    ''' O-ring grooves 1 through 10 each have a cavity diameter, depth and width, thirty string
    ''' fields in all, declared with 10 first.
    ''' </summary>
    Dim mvarORing10CavityDia As String
    Dim mvarORing10Depth As String
    Dim mvarORing10Width As String
    Dim mvarORing1CavityDia As String
    Dim mvarORing1Depth As String
    Dim mvarORing1Width As String
    Dim mvarORing2CavityDia As String
    Dim mvarORing2Depth As String
    Dim mvarORing2Width As String
    Dim mvarORing3CavityDia As String
    Dim mvarORing3Depth As String
    Dim mvarORing3Width As String
    Dim mvarORing4CavityDia As String
    Dim mvarORing4Depth As String
    Dim mvarORing4Width As String
    Dim mvarORing5CavityDia As String
    Dim mvarORing5Depth As String
    Dim mvarORing5Width As String
    Dim mvarORing6CavityDia As String
    Dim mvarORing6Depth As String
    Dim mvarORing6Width As String
    Dim mvarORing7CavityDia As String
    Dim mvarORing7Depth As String
    Dim mvarORing7Width As String
    Dim mvarORing8CavityDia As String
    Dim mvarORing8Depth As String
    Dim mvarORing8Width As String
    Dim mvarORing9CavityDia As String
    Dim mvarORing9Depth As String
    Dim mvarORing9Width As String
    ''' <summary>
    ''' Plug head height and plug port are text, like the other dimensions.
    ''' </summary>
    Dim mvarPlugHeadHeight As String
    Dim mvarPlugPort As String
    ''' <summary>
    ''' Each of the six ports has the same fifteen-field record, covering connection, size, net,
    ''' priority, flags and display name. The connected-cavities list is text, and the
    ''' connected-cavities count is a separate Short, so the two can disagree unless they are
    ''' updated together.
    ''' </summary>
    Dim mvarPort1ConnectingCavity As String
    Dim mvarPort1Depth As String
    Dim mvarPort1Diameter As String
    Dim mvarPort1NetName As String
    Dim mvarPort1ConnPriority As String
    Dim mvarPort1ConnectedCavities As String
    ''' <summary>
    ''' The pilot, drain, threaded and blocked flags all start False, so a port carries none of
    ''' these roles until one is set.
    ''' </summary>
    Dim mvarPort1IsPilotPort As Boolean
    Dim mvarPort1IsDrainPort As Boolean
    Dim mvarPort1ConnHoleSize As String
    Dim mvarPort1AngularHoleSize As String
    Dim mvarPort1ConnCavitiesCount As Short
    Dim mvarPort1MinConnHoleSize As String
    Dim mvarPort1IsThreadedPort As Boolean
    Dim mvarPort1IsBlocked As Boolean
    Dim mvarPort1DisplayName As String
    ''' <summary>
    ''' The BTT record mirrors the port record field for field, so the same port number can hold two
    ''' independent sets of values.
    ''' </summary>
    Dim mvarBTTPort1ConnectingCavity As String
    Dim mvarBTTPort1Depth As String
    Dim mvarBTTPort1Diameter As String
    Dim mvarBTTPort1NetName As String
    Dim mvarBTTPort1ConnPriority As String
    Dim mvarBTTPort1ConnectedCavities As String
    Dim mvarBTTPort1IsPilotPort As Boolean
    Dim mvarBTTPort1IsDrainPort As Boolean
    Dim mvarBTTPort1ConnHoleSize As String
    Dim mvarBTTPort1AngularHoleSize As String
    Dim mvarBTTPort1ConnCavitiesCount As Short
    Dim mvarBTTPort1MinConnHoleSize As String
    Dim mvarBTTPort1IsThreadedPort As Boolean
    Dim mvarBTTPort1IsBlocked As Boolean
    Dim mvarBTTPort1DisplayName As String

    ''' <summary>
    ''' Only BTT records carry an actual index, a Short that starts at 0. It is the one field where
    ''' a BTT record differs in shape from its port.
    ''' </summary>
    Dim mvarBTTPort1ActualIndex As Short
    ''' <summary>
    ''' Port 2 repeats the port 1 layout exactly, and the BTT record that follows pairs with it.
    ''' </summary>
    Dim mvarPort2ConnectingCavity As String
    Dim mvarPort2Depth As String
    Dim mvarPort2Diameter As String
    Dim mvarPort2NetName As String
    Dim mvarPort2ConnPriority As String
    Dim mvarPort2ConnectedCavities As String
    Dim mvarPort2IsPilotPort As Boolean
    Dim mvarPort2IsDrainPort As Boolean
    Dim mvarPort2ConnHoleSize As String
    Dim mvarPort2AngularHoleSize As String
    Dim mvarPort2ConnCavitiesCount As Short
    Dim mvarPort2MinConnHoleSize As String
    Dim mvarPort2IsThreadedPort As Boolean
    Dim mvarPort2IsBlocked As Boolean
    Dim mvarPort2DisplayName As String
    Dim mvarBTTPort2ConnectingCavity As String
    Dim mvarBTTPort2Depth As String
    Dim mvarBTTPort2Diameter As String
    Dim mvarBTTPort2NetName As String
    Dim mvarBTTPort2ConnPriority As String
    Dim mvarBTTPort2ConnectedCavities As String
    Dim mvarBTTPort2IsPilotPort As Boolean
    Dim mvarBTTPort2IsDrainPort As Boolean
    Dim mvarBTTPort2ConnHoleSize As String
    Dim mvarBTTPort2AngularHoleSize As String
    Dim mvarBTTPort2ConnCavitiesCount As Short
    Dim mvarBTTPort2MinConnHoleSize As String
    Dim mvarBTTPort2IsThreadedPort As Boolean
    Dim mvarBTTPort2IsBlocked As Boolean
    Dim mvarBTTPort2DisplayName As String

    ''' <summary>
    ''' Actual index for BTT port 2, starting at 0 as for the other ports.
    ''' </summary>
    Dim mvarBTTPort2ActualIndex As Short
    ''' <summary>
    ''' Port 3 record, with the same fifteen fields as ports 1 and 2.
    ''' </summary>
    Dim mvarPort3ConnectingCavity As String
    Dim mvarPort3Depth As String
    Dim mvarPort3Diameter As String
    Dim mvarPort3NetName As String
    Dim mvarPort3ConnPriority As String
    Dim mvarPort3ConnectedCavities As String
    Dim mvarPort3IsPilotPort As Boolean
    Dim mvarPort3IsDrainPort As Boolean
    Dim mvarPort3ConnHoleSize As String
    Dim mvarPort3AngularHoleSize As String
    Dim mvarPort3ConnCavitiesCount As Short
    Dim mvarPort3MinConnHoleSize As String
    Dim mvarPort3IsThreadedPort As Boolean
    Dim mvarPort3IsBlocked As Boolean
    Dim mvarPort3DisplayName As String
    Dim mvarBTTPort3ConnectingCavity As String
    Dim mvarBTTPort3Depth As String
    Dim mvarBTTPort3Diameter As String
    Dim mvarBTTPort3NetName As String
    Dim mvarBTTPort3ConnPriority As String
    Dim mvarBTTPort3ConnectedCavities As String
    Dim mvarBTTPort3IsPilotPort As Boolean
    Dim mvarBTTPort3IsDrainPort As Boolean
    Dim mvarBTTPort3ConnHoleSize As String
    Dim mvarBTTPort3AngularHoleSize As String
    Dim mvarBTTPort3ConnCavitiesCount As Short
    Dim mvarBTTPort3MinConnHoleSize As String
    Dim mvarBTTPort3IsThreadedPort As Boolean
    Dim mvarBTTPort3IsBlocked As Boolean
    Dim mvarBTTPort3DisplayName As String

    ''' <summary>
    ''' Actual index for BTT port 3.
    ''' </summary>
    Dim mvarBTTPort3ActualIndex As Short
    ''' <summary>
    ''' Port 4 record; from here on the actual index follows the BTT record with no blank line, and
    ''' the layout is unchanged.
    ''' </summary>
    Dim mvarPort4ConnectingCavity As String
    Dim mvarPort4Depth As String
    Dim mvarPort4Diameter As String
    Dim mvarPort4NetName As String
    Dim mvarPort4ConnPriority As String
    Dim mvarPort4ConnectedCavities As String
    Dim mvarPort4IsPilotPort As Boolean
    Dim mvarPort4IsDrainPort As Boolean
    Dim mvarPort4ConnHoleSize As String
    Dim mvarPort4AngularHoleSize As String
    Dim mvarPort4ConnCavitiesCount As Short
    Dim mvarPort4MinConnHoleSize As String
    Dim mvarPort4IsThreadedPort As Boolean
    Dim mvarPort4IsBlocked As Boolean
    Dim mvarPort4DisplayName As String
    Dim mvarBTTPort4ConnectingCavity As String
    Dim mvarBTTPort4Depth As String
    Dim mvarBTTPort4Diameter As String
    Dim mvarBTTPort4NetName As String
    Dim mvarBTTPort4ConnPriority As String
    Dim mvarBTTPort4ConnectedCavities As String
    Dim mvarBTTPort4IsPilotPort As Boolean
    Dim mvarBTTPort4IsDrainPort As Boolean
    Dim mvarBTTPort4ConnHoleSize As String
    Dim mvarBTTPort4AngularHoleSize As String
    Dim mvarBTTPort4ConnCavitiesCount As Short
    Dim mvarBTTPort4MinConnHoleSize As String
    Dim mvarBTTPort4IsThreadedPort As Boolean
    Dim mvarBTTPort4IsBlocked As Boolean
    Dim mvarBTTPort4DisplayName As String
    ''' <summary>
    ''' Actual index for BTT port 4.
    ''' </summary>
    Dim mvarBTTPort4ActualIndex As Short
    ''' <summary>
    ''' Port 5 record, with the same layout.
    ''' </summary>
    Dim mvarPort5ConnectingCavity As String
    Dim mvarPort5Depth As String
    Dim mvarPort5Diameter As String
    Dim mvarPort5NetName As String
    Dim mvarPort5ConnPriority As String
    Dim mvarPort5ConnectedCavities As String
    Dim mvarPort5IsPilotPort As Boolean
    Dim mvarPort5IsDrainPort As Boolean
    Dim mvarPort5ConnHoleSize As String
    Dim mvarPort5AngularHoleSize As String
    Dim mvarPort5ConnCavitiesCount As Short
    Dim mvarPort5MinConnHoleSize As String
    Dim mvarPort5IsThreadedPort As Boolean
    Dim mvarPort5IsBlocked As Boolean
    Dim mvarPort5DisplayName As String
    Dim mvarBTTPort5ConnectingCavity As String
    Dim mvarBTTPort5Depth As String
    Dim mvarBTTPort5Diameter As String
    Dim mvarBTTPort5NetName As String
    Dim mvarBTTPort5ConnPriority As String
    Dim mvarBTTPort5ConnectedCavities As String
    Dim mvarBTTPort5IsPilotPort As Boolean
    Dim mvarBTTPort5IsDrainPort As Boolean
    Dim mvarBTTPort5ConnHoleSize As String
    Dim mvarBTTPort5AngularHoleSize As String
    Dim mvarBTTPort5ConnCavitiesCount As Short
    Dim mvarBTTPort5MinConnHoleSize As String
    Dim mvarBTTPort5IsThreadedPort As Boolean
    Dim mvarBTTPort5IsBlocked As Boolean
    Dim mvarBTTPort5DisplayName As String
    ''' <summary>
    ''' Actual index for BTT port 5.
    ''' </summary>
    Dim mvarBTTPort5ActualIndex As Short
    ''' <summary>
    ''' Port 6 is the last numbered port record in the class.
    ''' </summary>
    Dim mvarPort6ConnectingCavity As String
    Dim mvarPort6Depth As String
    Dim mvarPort6Diameter As String
    Dim mvarPort6NetName As String
    Dim mvarPort6ConnPriority As String
    Dim mvarPort6ConnectedCavities As String
    Dim mvarPort6IsPilotPort As Boolean
    Dim mvarPort6IsDrainPort As Boolean
    Dim mvarPort6ConnHoleSize As String
    Dim mvarPort6AngularHoleSize As String
    Dim mvarPort6ConnCavitiesCount As Short
    Dim mvarPort6MinConnHoleSize As String
    Dim mvarPort6IsThreadedPort As Boolean
    Dim mvarPort6IsBlocked As Boolean
    Dim mvarPort6DisplayName As String
    Dim mvarBTTPort6ConnectingCavity As String
    Dim mvarBTTPort6Depth As String
    Dim mvarBTTPort6Diameter As String
    Dim mvarBTTPort6NetName As String
    Dim mvarBTTPort6ConnPriority As String
    Dim mvarBTTPort6ConnectedCavities As String
    Dim mvarBTTPort6IsPilotPort As Boolean
    Dim mvarBTTPort6IsDrainPort As Boolean
    Dim mvarBTTPort6ConnHoleSize As String
    Dim mvarBTTPort6AngularHoleSize As String
    Dim mvarBTTPort6ConnCavitiesCount As Short
    Dim mvarBTTPort6MinConnHoleSize As String
    Dim mvarBTTPort6IsThreadedPort As Boolean
    Dim mvarBTTPort6IsBlocked As Boolean
    Dim mvarBTTPort6DisplayName As String
    ''' <summary>
    ''' Actual index for BTT port 6, the last BTT field.
    ''' </summary>
    Dim mvarBTTPort6ActualIndex As Short
    ''' <summary>
    ''' Port application name and software version are cavity-level strings, not per port.
    ''' </summary>
    Dim mvarPortApplicationName As String
    Dim mvarSoftwareVersion As String
    Dim mvarStandardSpotfaceDepth As String
    ''' <summary>
    ''' Only step 0 has angle, depth and diameter fields, even though the number of steps is a
    ''' separate count.
    ''' </summary>
    Dim mvarStep0Angle As String
    Dim mvarStep0Depth As String
    Dim mvarStep0Dia As String
    ''' <summary>
    ''' Two thread specifications, each holding circle, class, pitch and size as text. They are
    ''' declared with 2 before 1.
    ''' </summary>
    Dim mvarThreadCircle2 As String
    Dim mvarThreadCircle1 As String
    Dim mvarThreadClass2 As String
    Dim mvarThreadClass1 As String
    Dim mvarThreadPitch2 As String
    Dim mvarThreadPitch1 As String
    Dim mvarThreadSize2 As String
    Dim mvarThreadSize1 As String
    Dim mvarHoleID As String

    ''' <summary>
    ''' This cavity-level connected-cavities string is separate from the six per-port lists. Nothing
    ''' here builds it from them.
    ''' </summary>
    Dim mvarConnectedCavities As String

    '    'Local variable(s) to hold next two property value(s)
    '    'Local copy

    Dim mvarIsXPortFootPrintFootPrint As Boolean
    '    'Local copy

    Dim mvarIsXPortFootPrintCavity As Boolean

    '    'Local copy
    Dim mvarUseMaxPortDiameter As Boolean
    ''' <summary>
    ''' The connection-type and flow fields use a var prefix instead of mvar but are still Private.
    ''' Each of the six ports has one connection type.
    ''' </summary>
    Dim varPort1ConnectionType As String
    Dim varPort2ConnectionType As String
    Dim varPort3ConnectionType As String
    Dim varPort4ConnectionType As String
    Dim varPort5ConnectionType As String
    Dim varPort6ConnectionType As String
    ''' <summary>
    ''' Flows are the only Double fields, one per port, and they start at 0.0. This lets flow
    ''' arithmetic avoid string conversion.
    ''' </summary>
    Dim varPort1Flow As Double
    Dim varPort2Flow As Double
    Dim varPort3Flow As Double
    Dim varPort4Flow As Double
    Dim varPort5Flow As Double
    Dim varPort6Flow As Double
    ''' <summary>
    ''' Plug mode is free text, starting as Nothing.
    ''' </summary>
    Dim varPlugMode As String
    ''' <summary>
    ''' The orifice flag starts False like the other Boolean fields.
    ''' </summary>
    Dim mvarIsOrifice As Boolean
#End Region

End Class

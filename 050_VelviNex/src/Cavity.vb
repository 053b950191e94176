' Holds the stored state of one cavity in a COM-visible partial class: link counts, axis, center
' points, flags, O-ring sizes, plugs and the attributes and flow of six ports. Every value here is
' a private field with a default start (Nothing, 0 or False), so code that reads a field before it
' is set gets that default. Option Strict Off lets the string-typed sizes be converted to numbers
' implicitly, and a bad string fails only when the conversion runs.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic

<ComClass(Cavity.ClassId, Cavity.InterfaceId, Cavity.EventsId)> _
Partial Public Class Cavity
    '---------------------------------------------------------------------------------------
    ' Module    : Cavity
    ' Date      : 8/29/01
    ' Purpose   : This module manages the Cavity Data
    '---------------------------------------------------------------------------------------

#Region "COM GUIDs"
    ''' <summary>
    ''' The ComClass attribute passes these three GUIDs to COM as the class, interface and events
    ''' identifiers, so COM clients registered against them stop finding the class if any one is
    ''' changed.
    ''' </summary>
    Public Const ClassId As String = "80cd85a6-e0c5-4c07-b009-7785bc436c8a"
    Public Const InterfaceId As String = "9685fc13-b5be-41be-8b44-38b4b01c75e8"
    Public Const EventsId As String = "ffeb1107-c2d3-45a4-a070-a7d7eea941ee"
#End Region

    'local variable(s) to hold property value(s)
    Private mvarNumberLinkedDocs As Short 'local copy
    ''' <summary>
    ''' Both link counts are Short, so they hold at most 32767 and start at 0.
    ''' </summary>
    Private mvarNumberLinkedCADFiles As Short 'local copy

    ''' <summary>
    ''' The axis and both centers are object references and stay Nothing until assigned, so readers
    ''' must check for Nothing before using their members.
    ''' </summary>
    Private mvarCavityAxis As CavityUnitVector 'local copy
    ''' <summary>
    ''' The center is kept twice, once in block coordinates and once in model coordinates, and no
    ''' code here keeps the two in step.
    ''' </summary>
    Private mvarCavityCenterBlockCord As CenterPoint 'local copy
    Private mvarCavityCenterModelCord As CenterPoint 'local copy
    ''' <summary>
    ''' Like the axis, the component properties reference starts as Nothing.
    ''' </summary>
    Private mvarComponentProperties As ValveProperty
    ''' <summary>
    ''' Face preference is a Short code that starts at 0.
    ''' </summary>
    Private mvarFacePreference As Short
    ''' <summary>
    ''' These cavity flags all start False, so a new cavity is none of these kinds until one is set.
    ''' </summary>
    Private mvarIsConstrained As Boolean 'local copy
    Private mvarIsConstructionPort As Boolean 'local copy
    Private mvarIsDimensionedFromThisCav As Boolean 'local copy
    Private mvarIsFootPrint As Boolean 'local copy
    Private mvarIsSunCavity As Boolean 'local copy
    Private mvarIsVirtualCavity As Boolean 'local copy
    Private mvarNumberOfPorts As Short 'local copy
    Private mvarNumberOfSteps As Short 'local copy
    ''' <summary>
    ''' O-ring data comes in groups of three strings (cavity diameter, depth, width) for rings 2
    ''' through 9, eight groups in all, kept as text and Nothing until set.
    ''' </summary>
    Private mvarORing2CavityDia As String 'local copy
    Private mvarORing2Depth As String 'local copy
    Private mvarORing2Width As String 'local copy
    Private mvarORing3CavityDia As String 'local copy
    Private mvarORing3Depth As String 'local copy
    Private mvarORing3Width As String 'local copy
    Private mvarORing4CavityDia As String 'local copy
    Private mvarORing4Depth As String 'local copy
    Private mvarORing4Width As String 'local copy
    Private mvarORing5CavityDia As String 'local copy
    Private mvarORing5Depth As String 'local copy
    Private mvarORing5Width As String 'local copy
    Private mvarORing6CavityDia As String 'local copy
    Private mvarORing6Depth As String 'local copy
    Private mvarORing6Width As String 'local copy
    Private mvarORing7CavityDia As String 'local copy
    Private mvarORing7Depth As String 'local copy
    Private mvarORing7Width As String 'local copy
    Private mvarORing8CavityDia As String 'local copy
    Private mvarORing8Depth As String 'local copy
    Private mvarORing8Width As String 'local copy
    Private mvarORing9CavityDia As String 'local copy
    Private mvarORing9Depth As String 'local copy
    Private mvarORing9Width As String 'local copy
    ''' <summary>
    ''' Plug head height and plug port are also text rather than numbers.
    ''' </summary>
    Private mvarPlugHeadHeight As String
    Private mvarPlugPort As String 'local copy
    ''' <summary>
    ''' Each port 1 to 6 has pilot, drain and threaded flags, an angular hole size and a
    ''' connected-cavities count. Only port 1 also has a connection hole size.
    ''' </summary>
    Private mvarPort1IsPilotPort As Boolean
    Private mvarPort1IsDrainPort As Boolean
    Private mvarPort1ConnHoleSize As String
    Private mvarPort1AngularHoleSize As String
    Private mvarPort1ConnCavitiesCount As Short
    Private mvarPort1IsThreadedPort As Boolean
    ''' <summary>
    ''' Each port's BTT group repeats that port's fields and adds a Short ActualIndex, so the BTT
    ''' groups carry one field more than the plain groups. BTT port 1 likewise has a connection hole
    ''' size that the other BTT groups lack.
    ''' </summary>
    Private mvarBTTPort1IsPilotPort As Boolean
    Private mvarBTTPort1IsDrainPort As Boolean
    Private mvarBTTPort1ConnHoleSize As String
    Private mvarBTTPort1AngularHoleSize As String
    Private mvarBTTPort1ConnCavitiesCount As Short
    Private mvarBTTPort1IsThreadedPort As Boolean
    ''' <summary>
    ''' ActualIndex starts at 0, so an unset index cannot be told apart from a real index of 0.
    ''' </summary>
    Private mvarBTTPort1ActualIndex As Short
    Private mvarPort2IsPilotPort As Boolean
    Private mvarPort2IsDrainPort As Boolean
    Private mvarPort2AngularHoleSize As String
    Private mvarPort2ConnCavitiesCount As Short
    Private mvarPort2IsThreadedPort As Boolean
    Private mvarBTTPort2IsPilotPort As Boolean
    Private mvarBTTPort2IsDrainPort As Boolean
    Private mvarBTTPort2AngularHoleSize As String
    Private mvarBTTPort2ConnCavitiesCount As Short
    Private mvarBTTPort2IsThreadedPort As Boolean
    Private mvarBTTPort2ActualIndex As Short
    Private mvarPort3IsPilotPort As Boolean
    Private mvarPort3IsDrainPort As Boolean
    Private mvarPort3AngularHoleSize As String
    Private mvarPort3ConnCavitiesCount As Short
    Private mvarPort3IsThreadedPort As Boolean
    Private mvarBTTPort3IsPilotPort As Boolean
    Private mvarBTTPort3IsDrainPort As Boolean
    Private mvarBTTPort3AngularHoleSize As String
    Private mvarBTTPort3ConnCavitiesCount As Short
    Private mvarBTTPort3IsThreadedPort As Boolean
    Private mvarBTTPort3ActualIndex As Short
    Private mvarPort4IsPilotPort As Boolean
    Private mvarPort4IsDrainPort As Boolean
    Private mvarPort4AngularHoleSize As String
    Private mvarPort4ConnCavitiesCount As Short
    Private mvarPort4IsThreadedPort As Boolean
    Private mvarBTTPort4IsPilotPort As Boolean
    Private mvarBTTPort4IsDrainPort As Boolean
    Private mvarBTTPort4AngularHoleSize As String
    Private mvarBTTPort4ConnCavitiesCount As Short
    Private mvarBTTPort4IsThreadedPort As Boolean
    Private mvarBTTPort4ActualIndex As Short
    Private mvarPort5IsPilotPort As Boolean
    Private mvarPort5IsDrainPort As Boolean
    Private mvarPort5AngularHoleSize As String
    Private mvarPort5ConnCavitiesCount As Short
    Private mvarPort5IsThreadedPort As Boolean
    Private mvarBTTPort5IsPilotPort As Boolean
    Private mvarBTTPort5IsDrainPort As Boolean
    Private mvarBTTPort5AngularHoleSize As String
    Private mvarBTTPort5ConnCavitiesCount As Short
    Private mvarBTTPort5IsThreadedPort As Boolean
    Private mvarBTTPort5ActualIndex As Short
    Private mvarPort6IsPilotPort As Boolean
    Private mvarPort6IsDrainPort As Boolean
    Private mvarPort6AngularHoleSize As String
    Private mvarPort6ConnCavitiesCount As Short
    Private mvarPort6IsThreadedPort As Boolean
    Private mvarBTTPort6IsPilotPort As Boolean
    Private mvarBTTPort6IsDrainPort As Boolean
    Private mvarBTTPort6AngularHoleSize As String
    Private mvarBTTPort6ConnCavitiesCount As Short
    Private mvarBTTPort6IsThreadedPort As Boolean
    Private mvarBTTPort6ActualIndex As Short
    ''' <summary>
    ''' These footprint flags sit apart from the cavity flags above and also start False.
    ''' </summary>
    Private mvarIsXPortFootPrintFootPrint As Boolean
    Private mvarIsXPortFootPrintCavity As Boolean
    Private mvarUseMaxPortDiameter As Boolean

    ' PortConnectionType 
    ' PortFlow
    ''' <summary>
    ''' Flow is a Double and starts at 0, so an unset flow cannot be told apart from a real zero
    ''' flow.
    ''' </summary>
    Private varPort1Flow As Double
    ''' <summary>
    ''' Ports 2 to 6 follow port 1's flow field, one Double per port, matching the six port groups
    ''' above.
    ''' </summary>
    Private varPort2Flow As Double
    Private varPort3Flow As Double
    Private varPort4Flow As Double
    Private varPort5Flow As Double
    Private varPort6Flow As Double
    ''' <summary>
    ''' The orifice flag also starts False.
    ''' </summary>
    Private mvarIsOrifice As Boolean

End Class

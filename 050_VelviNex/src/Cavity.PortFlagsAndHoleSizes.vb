Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Partial Public Class Cavity

#Region " Class Variables "
    ''' <summary>
    ''' Dimensions, angles, depths and priorities are all held as text, not numbers. Code that needs
    ''' a number must parse them, as NumberOfSteps and NumberOfPorts do through EvaluateToDouble.
    ''' Each string field starts as String.Empty rather than Nothing.
    ''' </summary>
    Private mvarThreadPortRatio As String = String.Empty           'LOCAL COPY OF ThreadPortRatio
    Private mvarMaxEllipseDia As String = String.Empty             'LOCAL COPY OF MaxEllipseDia
    Private mvarAngleAlpha As String = String.Empty                'LOCAL COPY OF AngleAlpha
    Private mvarAngleBeta As String = String.Empty                 'LOCAL COPY OF AngleBeta
    Private mvarAssemblyName As String = String.Empty              'LOCAL COPY OF AssemblyName
    Private mvarAssemblyEnvelopDimensions As String = String.Empty 'LOCAL COPY OF AssemblyEnvelopDimensions
    Private mvarCavityID As String = String.Empty                  'LOCAL COPY OF CavityID
    Private mvarCavityIDMachining As String = String.Empty         'LOCAL COPY OF CavityIDMachining
    Private mvarCavityFeatureName As String = String.Empty         'LOCAL COPY OF CavityFeatureName
    Private mvarCavityName As String = String.Empty                'LOCAL COPY OF CavityName
    Private mvarCavityType As String = String.Empty                'LOCAL COPY OF CavityType
    Private mvarCavityVersion As String = String.Empty             'LOCAL COPY OF CavityVersion
    Private mvarCavityXDim As String = String.Empty                'LOCAL COPY OF CavityXDim
    Private mvarCavityYDim As String = String.Empty                'LOCAL COPY OF CavityYDim
    Private mvarCircle0Angle As String = String.Empty              'LOCAL COPY OF Circle0Angle
    Private mvarCircle0Depth As String = String.Empty               'LOCAL COPY OF Circle0Depth
    Private mvarCircle0Dia As String = String.Empty                'LOCAL COPY OF Circle0Dia
    Private mvarCircle10Angle As String = String.Empty                'LOCAL COPY OF Circle10Angle
    Private mvarCircle10Depth As String = String.Empty               'LOCAL COPY OF Circle10Depth
    Private mvarCircle10Dia As String = String.Empty                'LOCAL COPY OF Circle10Dia
    Private mvarCircle11Angle As String = String.Empty                'LOCAL COPY OF Circle11Angle
    Private mvarCircle11Depth As String = String.Empty               'LOCAL COPY OF Circle11Depth
    Private mvarCircle11Dia As String = String.Empty                'LOCAL COPY OF Circle11Dia
    Private mvarCircle12Angle As String = String.Empty                'LOCAL COPY OF Circle12Angle
    Private mvarCircle12Depth As String = String.Empty               'LOCAL COPY OF Circle12Depth
    Private mvarCircle12Dia As String = String.Empty                'LOCAL COPY OF Circle12Dia
    Private mvarCircle1Angle As String = String.Empty              'LOCAL COPY OF Circle1Angle
    Private mvarCircle1Depth As String = String.Empty               'LOCAL COPY OF Circle1Depth
    Private mvarCircle1Dia As String = String.Empty                'LOCAL COPY OF Circle1Dia
    Private mvarCircle2Angle As String = String.Empty              'LOCAL COPY OF Circle2Angle
    Private mvarCircle2Depth As String = String.Empty               'LOCAL COPY OF Circle2Depth
    Private mvarCircle2Dia As String = String.Empty                'LOCAL COPY OF Circle2Dia
    Private mvarCircle3Angle As String = String.Empty              'LOCAL COPY OF Circle3Angle
    Private mvarCircle3Depth As String = String.Empty               'LOCAL COPY OF Circle3Depth
    Private mvarCircle3Dia As String = String.Empty                'LOCAL COPY OF Circle3Dia
    Private mvarCircle4Angle As String = String.Empty              'LOCAL COPY OF Circle4Angle
    Private mvarCircle4Depth As String = String.Empty               'LOCAL COPY OF Circle4Depth
    Private mvarCircle4Dia As String = String.Empty                'LOCAL COPY OF Circle4Dia
    Private mvarCircle5Angle As String = String.Empty              'LOCAL COPY OF Circle5Angle
    Private mvarCircle5Depth As String = String.Empty               'LOCAL COPY OF Circle5Depth
    Private mvarCircle5Dia As String = String.Empty                'LOCAL COPY OF Circle5Dia
    Private mvarCircle6Angle As String = String.Empty              'LOCAL COPY OF Circle6Angle
    Private mvarCircle6Depth As String = String.Empty               'LOCAL COPY OF Circle6Depth
    Private mvarCircle6Dia As String = String.Empty                'LOCAL COPY OF Circle6Dia
    Private mvarCircle7Angle As String = String.Empty              'LOCAL COPY OF Circle7Angle
    Private mvarCircle7Depth As String = String.Empty               'LOCAL COPY OF Circle7Depth
    Private mvarCircle7Dia As String = String.Empty                'LOCAL COPY OF Circle7Dia
    Private mvarCircle8Angle As String = String.Empty              'LOCAL COPY OF Circle8Angle
    Private mvarCircle8Depth As String = String.Empty               'LOCAL COPY OF Circle8Depth
    Private mvarCircle8Dia As String = String.Empty                'LOCAL COPY OF Circle8Dia
    Private mvarCircle9Angle As String = String.Empty              'LOCAL COPY OF Circle9Angle
    Private mvarCircle9Depth As String = String.Empty               'LOCAL COPY OF Circle9Depth
    Private mvarCircle9Dia As String = String.Empty                'LOCAL COPY OF Circle9Dia
    Private mvarComments As String = String.Empty                  'LOCAL COPY OF Comments
    ''' <summary>
    ''' A StackValve is created along with each Cavity, so StackValves is not Nothing unless
    ''' something assigns Nothing to it.
    ''' </summary>
    Private mvarStackValve As New StackValve        'LOCAL COPY OF StackValve
    Private mvarComponentID As String = String.Empty               'LOCAL COPY OF ComponentID
    Private mvarConstrainedWithFaces As String = String.Empty      'LOCAL COPY OF ConstrainedWithFaces
    Private mvarConstrainedWithCavity1 As String = String.Empty    'LOCAL COPY OF ConstrainedWithCavity1
    Private mvarConstrainedWithCavity2 As String = String.Empty    'LOCAL COPY OF ConstrainedWithCavity2
    Private mvarConstrainedWithEdge1 As String = String.Empty      'LOCAL COPY OF ConstrainedWithEdge1
    Private mvarConstrainedWithEdge2 As String = String.Empty      'LOCAL COPY OF ConstrainedWithEdge2
    Private mvarDisplayName As String = String.Empty               'LOCAL COPY OF DisplayName
    Private mvarEnvelopDimensions As String = String.Empty         'LOCAL COPY OF EnvelopDimensions
    Private mvarFaceLocation As String = String.Empty              'LOCAL COPY OF FaceLocation
    Private mvarFootPrintID As String = String.Empty               'LOCAL COPY OF FootPrintID
    Private mvarFootPrintOEMName As String = String.Empty          'LOCAL COPY OF FootPrintOEMName
    Private mvarFPEnvelopeAngle As String = String.Empty           'LOCAL COPY OF FPEnvelopeAngle
    Private mvarFree1 As String = String.Empty                     'LOCAL COPY OF Free1
    Private mvarFree10 As String = String.Empty                    'LOCAL COPY OF Free10
    Private mvarFree2 As String = String.Empty                     'LOCAL COPY OF Free2
    Private mvarFree3 As String = String.Empty                     'LOCAL COPY OF Free3
    Private mvarFree4 As String = String.Empty                     'LOCAL COPY OF Free4
    Private mvarFree5 As String = String.Empty                     'LOCAL COPY OF Free5
    Private mvarFree6 As String = String.Empty                     'LOCAL COPY OF Free6
    Private mvarFree7 As String = String.Empty                     'LOCAL COPY OF Free7
    Private mvarFree8 As String = String.Empty                     'LOCAL COPY OF Free8
    Private mvarFree9 As String = String.Empty                     'LOCAL COPY OF Free9
    Private mvarInsertionDepth As String = String.Empty            'LOCAL COPY OF InsertionDepth
    Private mvarLabel As String = String.Empty                     'LOCAL COPY OF Label
    Private mvarLSCircleNumber As String = String.Empty            'LOCAL COPY OF LSCircleNumber
    Private mvarLSDepth As String = String.Empty                   'LOCAL COPY OF LSDepth
    Private mvarLibraryName As String = String.Empty                'LOCAL COPY OF LibraryName
    Private mvarMinLSDepth As String = String.Empty                'LOCAL COPY OF MinLSDepth
    Private mvarMaxLSDepth As String = String.Empty                'LOCAL COPY OF MaxLSDepth
    Private mvarMachineDepth1 As String = String.Empty             'LOCAL COPY OF MachineDepth1
    Private mvarMachineDepth2 As String = String.Empty             'LOCAL COPY OF MachineDepth2
    Private mvarMachineDepth3 As String = String.Empty             'LOCAL COPY OF MachineDepth3
    Private mvarMachineDepth4 As String = String.Empty             'LOCAL COPY OF MachineDepth4
    Private mvarMachineDepth5 As String = String.Empty             'LOCAL COPY OF MachineDepth5
    Private mvarMachineDepth6 As String = String.Empty             'LOCAL COPY OF MachineDepth6
    Private mvarMachineDepth7 As String = String.Empty             'LOCAL COPY OF MachineDepth7
    Private mvarMachineDia1 As String = String.Empty               'LOCAL COPY OF MachineDia1
    Private mvarMachineDia2 As String = String.Empty               'LOCAL COPY OF MachineDia2
    Private mvarMachineDia3 As String = String.Empty               'LOCAL COPY OF MachineDia3
    Private mvarMachineDia4 As String = String.Empty               'LOCAL COPY OF MachineDia4
    Private mvarMachineDia5 As String = String.Empty               'LOCAL COPY OF MachineDia5
    Private mvarMachineDia6 As String = String.Empty               'LOCAL COPY OF MachineDia6
    Private mvarMachineDia7 As String = String.Empty               'LOCAL COPY OF MachineDia7
    Private mvarMachineOperation1 As String = String.Empty         'LOCAL COPY OF MachineOperation1
    Private mvarMachineOperation2 As String = String.Empty         'LOCAL COPY OF MachineOperation2
    Private mvarMachineOperation3 As String = String.Empty         'LOCAL COPY OF MachineOperation3
    Private mvarMachineOperation4 As String = String.Empty         'LOCAL COPY OF MachineOperation4
    Private mvarMachineOperation5 As String = String.Empty         'LOCAL COPY OF MachineOperation5
    Private mvarMachineOperation6 As String = String.Empty         'LOCAL COPY OF MachineOperation6
    Private mvarMachineOperation7 As String = String.Empty         'LOCAL COPY OF MachineOperation7
    Private mvarMachineTool1 As String = String.Empty              'LOCAL COPY OF MachineTool1
    Private mvarMachineTool2 As String = String.Empty              'LOCAL COPY OF MachineTool2
    Private mvarMachineTool3 As String = String.Empty              'LOCAL COPY OF MachineTool3
    Private mvarMachineTool4 As String = String.Empty              'LOCAL COPY OF MachineTool4
    Private mvarMachineTool5 As String = String.Empty              'LOCAL COPY OF MachineTool5
    Private mvarMachineTool6 As String = String.Empty              'LOCAL COPY OF MachineTool6
    Private mvarMachineTool7 As String = String.Empty              'LOCAL COPY OF MachineTool7
    Private mvarCalloutDepth1 As String = String.Empty             'LOCAL COPY OF CalloutDepth1
    Private mvarCalloutDepth2 As String = String.Empty             'LOCAL COPY OF CalloutDepth2
    Private mvarCalloutDepth3 As String = String.Empty             'LOCAL COPY OF CalloutDepth3
    Private mvarCalloutDepth4 As String = String.Empty             'LOCAL COPY OF CalloutDepth4
    Private mvarCalloutDepth5 As String = String.Empty             'LOCAL COPY OF CalloutDepth5
    Private mvarCalloutDepth6 As String = String.Empty             'LOCAL COPY OF CalloutDepth6
    Private mvarCalloutDepth7 As String = String.Empty             'LOCAL COPY OF CalloutDepth7
    Private mvarCalloutDia1 As String = String.Empty               'LOCAL COPY OF CalloutDia1
    Private mvarCalloutDia2 As String = String.Empty               'LOCAL COPY OF CalloutDia2
    Private mvarCalloutDia3 As String = String.Empty               'LOCAL COPY OF CalloutDia3
    Private mvarCalloutDia4 As String = String.Empty               'LOCAL COPY OF CalloutDia4
    Private mvarCalloutDia5 As String = String.Empty               'LOCAL COPY OF CalloutDia5
    Private mvarCalloutDia6 As String = String.Empty               'LOCAL COPY OF CalloutDia6
    Private mvarCalloutDia7 As String = String.Empty               'LOCAL COPY OF CalloutDia7
    Private mvarCalloutName1 As String = String.Empty              'LOCAL COPY OF CalloutName1
    Private mvarCalloutName2 As String = String.Empty              'LOCAL COPY OF CalloutName2
    Private mvarCalloutName3 As String = String.Empty              'LOCAL COPY OF CalloutName3
    Private mvarCalloutName4 As String = String.Empty              'LOCAL COPY OF CalloutName4
    Private mvarCalloutName5 As String = String.Empty              'LOCAL COPY OF CalloutName5
    Private mvarCalloutName6 As String = String.Empty              'LOCAL COPY OF CalloutName6
    Private mvarCalloutName7 As String = String.Empty              'LOCAL COPY OF CalloutName7
    Private mvarCalloutCode1 As String = String.Empty              'LOCAL COPY OF CalloutCode1
    Private mvarCalloutCode2 As String = String.Empty              'LOCAL COPY OF CalloutCode2
    Private mvarCalloutCode3 As String = String.Empty              'LOCAL COPY OF CalloutCode3
    Private mvarCalloutCode4 As String = String.Empty              'LOCAL COPY OF CalloutCode4
    Private mvarCalloutCode5 As String = String.Empty              'LOCAL COPY OF CalloutCode5
    Private mvarCalloutCode6 As String = String.Empty              'LOCAL COPY OF CalloutCode6
    Private mvarCalloutCode7 As String = String.Empty              'LOCAL COPY OF CalloutCode7
    Private mvarMainCavityComments As String = String.Empty        'LOCAL COPY OF MainCavityComments
    Private mvarMaxCircle12Dia As String = String.Empty            'LOCAL COPY OF MaxCircle12Dia
    Private mvarMaxPressure As String = String.Empty               'LOCAL COPY OF MaxPressure
    Private mvarOffsetDistance As String = String.Empty            'LOCAL COPY OF OffsetDistance
    Private mvarORing10CavityDia As String = String.Empty          'LOCAL COPY OF ORing10CavityDia
    Private mvarORing10Depth As String = String.Empty              'LOCAL COPY OF ORing10Depth
    Private mvarORing10Width As String = String.Empty              'LOCAL COPY OF ORing10Width
    Private mvarORing1CavityDia As String = String.Empty           'LOCAL COPY OF ORing1CavityDia
    Private mvarORing1Depth As String = String.Empty               'LOCAL COPY OF ORing1Depth
    Private mvarORing1Width As String = String.Empty               'LOCAL COPY OF ORing1Width
    Private mvarPort1ConnectingCavity As String = String.Empty     'LOCAL COPY OF Port1ConnectingCavity
    Private mvarPort1Depth As String = String.Empty                'LOCAL COPY OF Port1Depth
    Private mvarPort1Diameter As String = String.Empty             'LOCAL COPY OF Port1Diameter
    Private mvarPort1NetName As String = String.Empty              'LOCAL COPY OF Port1NetName
    Private mvarPort1ConnPriority As String = String.Empty         'LOCAL COPY OF Port1ConnPriority
    Private mvarPort1ConnectedCavities As String = String.Empty    'LOCAL COPY OF Port1ConnectedCavities
    Private mvarPort1MinConnHoleSize As String = String.Empty      'LOCAL COPY OF Port1MinConnHoleSize
    ''' <summary>
    ''' Blocked flags start as False. NumberOfPorts treats a blocked port as present even when its
    ''' depth and net name are empty.
    ''' </summary>
    Private mvarPort1IsBlocked As Boolean = False           'LOCAL COPY OF Port1IsBlocked
    Private mvarPort1DisplayName As String = String.Empty          'LOCAL COPY OF Port1DisplayName
    ''' <summary>
    ''' Each BTTPort field is a store of its own, separate from the matching Port field above. The
    ''' BottomtoTopOrder properties read and write only these BTT fields, so the two orders never
    ''' update each other.
    ''' </summary>
    Private mvarBTTPort1ConnectingCavity As String = String.Empty     'LOCAL COPY OF BTTPort1ConnectingCavity
    Private mvarBTTPort1Depth As String = String.Empty                'LOCAL COPY OF BTTPort1Depth
    Private mvarBTTPort1Diameter As String = String.Empty             'LOCAL COPY OF BTTPort1Diameter
    Private mvarBTTPort1NetName As String = String.Empty              'LOCAL COPY OF BTTPort1NetName
    Private mvarBTTPort1ConnPriority As String = String.Empty         'LOCAL COPY OF BTTPort1ConnPriority
    Private mvarBTTPort1ConnectedCavities As String = String.Empty    'LOCAL COPY OF BTTPort1ConnectedCavities
    Private mvarBTTPort1MinConnHoleSize As String = String.Empty      'LOCAL COPY OF BTTPort1MinConnHoleSize
    Private mvarBTTPort1IsBlocked As Boolean = False           'LOCAL COPY OF BTTPort1IsBlocked
    Private mvarBTTPort1DisplayName As String = String.Empty          'LOCAL COPY OF BTTPort1DisplayName
    Private mvarPort2ConnectingCavity As String = String.Empty     'LOCAL COPY OF Port2ConnectingCavity
    Private mvarPort2Depth As String = String.Empty                'LOCAL COPY OF Port2Depth
    Private mvarPort2Diameter As String = String.Empty             'LOCAL COPY OF Port2Diameter
    Private mvarPort2NetName As String = String.Empty              'LOCAL COPY OF Port2NetName
    Private mvarPort2ConnPriority As String = String.Empty         'LOCAL COPY OF Port2ConnPriority
    Private mvarPort2ConnectedCavities As String = String.Empty    'LOCAL COPY OF Port2ConnectedCavities
    Private mvarPort2ConnHoleSize As String = String.Empty         'LOCAL COPY OF Port2ConnHoleSize
    Private mvarPort2MinConnHoleSize As String = String.Empty      'LOCAL COPY OF Port2MinConnHoleSize
    Private mvarPort2IsBlocked As Boolean = False           'LOCAL COPY OF Port2IsBlocked
    Private mvarPort2DisplayName As String = String.Empty          'LOCAL COPY OF Port2DisplayName
    Private mvarBTTPort2ConnectingCavity As String = String.Empty     'LOCAL COPY OF BTTPort2ConnectingCavity
    Private mvarBTTPort2Depth As String = String.Empty                'LOCAL COPY OF BTTPort2Depth
    Private mvarBTTPort2Diameter As String = String.Empty             'LOCAL COPY OF BTTPort2Diameter
    Private mvarBTTPort2NetName As String = String.Empty              'LOCAL COPY OF BTTPort2NetName
    Private mvarBTTPort2ConnPriority As String = String.Empty         'LOCAL COPY OF BTTPort2ConnPriority
    Private mvarBTTPort2ConnectedCavities As String = String.Empty    'LOCAL COPY OF BTTPort2ConnectedCavities
    Private mvarBTTPort2ConnHoleSize As String = String.Empty         'LOCAL COPY OF BTTPort2ConnHoleSize
    Private mvarBTTPort2MinConnHoleSize As String = String.Empty      'LOCAL COPY OF BTTPort2MinConnHoleSize
    Private mvarBTTPort2IsBlocked As Boolean = False           'LOCAL COPY OF BTTPort2IsBlocked
    Private mvarBTTPort2DisplayName As String = String.Empty          'LOCAL COPY OF BTTPort2DisplayName
    Private mvarPort3ConnectingCavity As String = String.Empty     'LOCAL COPY OF Port3ConnectingCavity
    Private mvarPort3Depth As String = String.Empty                'LOCAL COPY OF Port3Depth
    Private mvarPort3Diameter As String = String.Empty             'LOCAL COPY OF Port3Diameter
    Private mvarPort3NetName As String = String.Empty              'LOCAL COPY OF Port3NetName
    Private mvarPort3ConnPriority As String = String.Empty         'LOCAL COPY OF Port3ConnPriority
    Private mvarPort3ConnectedCavities As String = String.Empty    'LOCAL COPY OF Port3ConnectedCavities
    Private mvarPort3ConnHoleSize As String = String.Empty         'LOCAL COPY OF Port3ConnHoleSize
    Private mvarPort3MinConnHoleSize As String = String.Empty      'LOCAL COPY OF Port3MinConnHoleSize
    Private mvarPort3IsBlocked As Boolean = False           'LOCAL COPY OF Port3IsBlocked
    Private mvarPort3DisplayName As String = String.Empty          'LOCAL COPY OF Port3DisplayName
    Private mvarBTTPort3ConnectingCavity As String = String.Empty     'LOCAL COPY OF BTTPort3ConnectingCavity
    Private mvarBTTPort3Depth As String = String.Empty                'LOCAL COPY OF BTTPort3Depth
    Private mvarBTTPort3Diameter As String = String.Empty             'LOCAL COPY OF BTTPort3Diameter
    Private mvarBTTPort3NetName As String = String.Empty              'LOCAL COPY OF BTTPort3NetName
    Private mvarBTTPort3ConnPriority As String = String.Empty         'LOCAL COPY OF BTTPort3ConnPriority
    Private mvarBTTPort3ConnectedCavities As String = String.Empty    'LOCAL COPY OF BTTPort3ConnectedCavities
    Private mvarBTTPort3ConnHoleSize As String = String.Empty         'LOCAL COPY OF BTTPort3ConnHoleSize
    Private mvarBTTPort3MinConnHoleSize As String = String.Empty      'LOCAL COPY OF BTTPort3MinConnHoleSize
    Private mvarBTTPort3IsBlocked As Boolean = False           'LOCAL COPY OF BTTPort3IsBlocked
    Private mvarBTTPort3DisplayName As String = String.Empty          'LOCAL COPY OF BTTPort3DisplayName
    Private mvarPort4ConnectingCavity As String = String.Empty     'LOCAL COPY OF Port4ConnectingCavity
    Private mvarPort4Depth As String = String.Empty                'LOCAL COPY OF Port4Depth
    Private mvarPort4Diameter As String = String.Empty             'LOCAL COPY OF Port4Diameter
    Private mvarPort4NetName As String = String.Empty              'LOCAL COPY OF Port4NetName
    Private mvarPort4ConnPriority As String = String.Empty         'LOCAL COPY OF Port4ConnPriority
    Private mvarPort4ConnectedCavities As String = String.Empty    'LOCAL COPY OF Port4ConnectedCavities
    Private mvarPort4ConnHoleSize As String = String.Empty         'LOCAL COPY OF Port4ConnHoleSize
    Private mvarPort4MinConnHoleSize As String = String.Empty      'LOCAL COPY OF Port4MinConnHoleSize
    Private mvarPort4IsBlocked As Boolean = False           'LOCAL COPY OF Port4IsBlocked
    Private mvarPort4DisplayName As String = String.Empty          'LOCAL COPY OF Port4DisplayName
    Private mvarBTTPort4ConnectingCavity As String = String.Empty     'LOCAL COPY OF BTTPort4ConnectingCavity
    Private mvarBTTPort4Depth As String = String.Empty                'LOCAL COPY OF BTTPort4Depth
    Private mvarBTTPort4Diameter As String = String.Empty             'LOCAL COPY OF BTTPort4Diameter
    Private mvarBTTPort4NetName As String = String.Empty              'LOCAL COPY OF BTTPort4NetName
    Private mvarBTTPort4ConnPriority As String = String.Empty         'LOCAL COPY OF BTTPort4ConnPriority
    Private mvarBTTPort4ConnectedCavities As String = String.Empty    'LOCAL COPY OF BTTPort4ConnectedCavities
    Private mvarBTTPort4ConnHoleSize As String = String.Empty         'LOCAL COPY OF BTTPort4ConnHoleSize
    Private mvarBTTPort4MinConnHoleSize As String = String.Empty      'LOCAL COPY OF BTTPort4MinConnHoleSize
    Private mvarBTTPort4IsBlocked As Boolean = False           'LOCAL COPY OF BTTPort4IsBlocked
    Private mvarBTTPort4DisplayName As String = String.Empty          'LOCAL COPY OF BTTPort4DisplayName
    Private mvarPort5ConnectingCavity As String = String.Empty     'LOCAL COPY OF Port5ConnectingCavity
    Private mvarPort5Depth As String = String.Empty                'LOCAL COPY OF Port5Depth
    Private mvarPort5Diameter As String = String.Empty             'LOCAL COPY OF Port5Diameter
    Private mvarPort5NetName As String = String.Empty              'LOCAL COPY OF Port5NetName
    Private mvarPort5ConnPriority As String = String.Empty         'LOCAL COPY OF Port5ConnPriority
    Private mvarPort5ConnectedCavities As String = String.Empty    'LOCAL COPY OF Port5ConnectedCavities
    Private mvarPort5ConnHoleSize As String = String.Empty         'LOCAL COPY OF Port5ConnHoleSize
    Private mvarPort5MinConnHoleSize As String = String.Empty      'LOCAL COPY OF Port5MinConnHoleSize
    Private mvarPort5IsBlocked As Boolean = False           'LOCAL COPY OF Port5IsBlocked
    Private mvarPort5DisplayName As String = String.Empty          'LOCAL COPY OF Port5DisplayName
    Private mvarBTTPort5ConnectingCavity As String = String.Empty     'LOCAL COPY OF BTTPort5ConnectingCavity
    Private mvarBTTPort5Depth As String = String.Empty                'LOCAL COPY OF BTTPort5Depth
    Private mvarBTTPort5Diameter As String = String.Empty             'LOCAL COPY OF BTTPort5Diameter
    Private mvarBTTPort5NetName As String = String.Empty              'LOCAL COPY OF BTTPort5NetName
    Private mvarBTTPort5ConnPriority As String = String.Empty         'LOCAL COPY OF BTTPort5ConnPriority
    Private mvarBTTPort5ConnectedCavities As String = String.Empty    'LOCAL COPY OF BTTPort5ConnectedCavities
    Private mvarBTTPort5ConnHoleSize As String = String.Empty         'LOCAL COPY OF BTTPort5ConnHoleSize
    Private mvarBTTPort5MinConnHoleSize As String = String.Empty      'LOCAL COPY OF BTTPort5MinConnHoleSize
    Private mvarBTTPort5IsBlocked As Boolean = False           'LOCAL COPY OF BTTPort5IsBlocked
    Private mvarBTTPort5DisplayName As String = String.Empty          'LOCAL COPY OF BTTPort5DisplayName
    Private mvarPort6ConnectingCavity As String = String.Empty     'LOCAL COPY OF Port6ConnectingCavity
    Private mvarPort6Depth As String = String.Empty                'LOCAL COPY OF Port6Depth
    Private mvarPort6Diameter As String = String.Empty             'LOCAL COPY OF Port6Diameter
    Private mvarPort6NetName As String = String.Empty              'LOCAL COPY OF Port6NetName
    Private mvarPort6ConnPriority As String = String.Empty         'LOCAL COPY OF Port6ConnPriority
    Private mvarPort6ConnectedCavities As String = String.Empty    'LOCAL COPY OF Port6ConnectedCavities
    Private mvarPort6ConnHoleSize As String = String.Empty         'LOCAL COPY OF Port6ConnHoleSize
    Private mvarPort6MinConnHoleSize As String = String.Empty      'LOCAL COPY OF Port6MinConnHoleSize
    Private mvarPort6IsBlocked As Boolean = False           'LOCAL COPY OF Port6IsBlocked
    Private mvarPort6DisplayName As String = String.Empty          'LOCAL COPY OF Port6DisplayName
    Private mvarBTTPort6ConnectingCavity As String = String.Empty     'LOCAL COPY OF BTTPort6ConnectingCavity
    Private mvarBTTPort6Depth As String = String.Empty                'LOCAL COPY OF BTTPort6Depth
    Private mvarBTTPort6Diameter As String = String.Empty             'LOCAL COPY OF BTTPort6Diameter
    Private mvarBTTPort6NetName As String = String.Empty              'LOCAL COPY OF BTTPort6NetName
    Private mvarBTTPort6ConnPriority As String = String.Empty         'LOCAL COPY OF BTTPort6ConnPriority
    Private mvarBTTPort6ConnectedCavities As String = String.Empty    'LOCAL COPY OF BTTPort6ConnectedCavities
    Private mvarBTTPort6ConnHoleSize As String = String.Empty         'LOCAL COPY OF BTTPort6ConnHoleSize
    Private mvarBTTPort6MinConnHoleSize As String = String.Empty      'LOCAL COPY OF BTTPort6MinConnHoleSize
    Private mvarBTTPort6IsBlocked As Boolean = False           'LOCAL COPY OF BTTPort6IsBlocked
    Private mvarBTTPort6DisplayName As String = String.Empty          'LOCAL COPY OF BTTPort6DisplayName
    Private mvarPortApplicationName As String = String.Empty       'LOCAL COPY OF PortApplicationName
    Private mvarSoftwareVersion As String = String.Empty           'LOCAL COPY OF SoftwareVersion
    Private mvarStandardSpotfaceDepth As String = String.Empty     'LOCAL COPY OF StandardSpotfaceDepth
    Private mvarStep0Angle As String = String.Empty                'LOCAL COPY OF Step0Angle
    Private mvarStep0Depth As String = String.Empty                'LOCAL COPY OF Step0Depth
    Private mvarStep0Dia As String = String.Empty                  'LOCAL COPY OF Step0Dia
    Private mvarThreadCircle2 As String = String.Empty             'LOCAL COPY OF ThreadCircle2
    Private mvarThreadCircle1 As String = String.Empty             'LOCAL COPY OF ThreadCircle1
    Private mvarThreadClass2 As String = String.Empty              'LOCAL COPY OF ThreadClass2
    Private mvarThreadClass1 As String = String.Empty              'LOCAL COPY OF ThreadClass1
    Private mvarThreadPitch2 As String = String.Empty              'LOCAL COPY OF ThreadPitch2
    Private mvarThreadPitch1 As String = String.Empty              'LOCAL COPY OF ThreadPitch1
    Private mvarThreadSize2 As String = String.Empty               'LOCAL COPY OF ThreadSize2
    Private mvarThreadSize1 As String = String.Empty               'LOCAL COPY OF ThreadSize1
    Private mvarHoleID As String = String.Empty                    'LOCAL COPY OF HoleID
    Private mvarConnectedCavities As String = String.Empty          'LOCAL COPY OF ConnectedCavities
#End Region

#Region " New Class Variables added for 985 "
#End Region

#Region " New Class Variables added "
#End Region

#Region " New Class Variables added for 2006 "
    ''' <summary>
    ''' The connection types for the six ports start as empty strings. No BottomtoTopOrder copies of
    ''' them are declared in this region.
    ''' </summary>
    Private varPort1ConnectionType As String = String.Empty
    Private varPort2ConnectionType As String = String.Empty
    Private varPort3ConnectionType As String = String.Empty
    Private varPort4ConnectionType As String = String.Empty
    Private varPort5ConnectionType As String = String.Empty
    Private varPort6ConnectionType As String = String.Empty
    ''' <summary>
    ''' Plug mode starts as "3", not as an empty string, so a cavity that never sets it still holds
    ''' that value.
    ''' </summary>
    Private varPlugMode As String = "3"
    'Indicates whether active cavities or foot-print cavities
    Private mvarIsActiveCavity As Boolean = True
    ''' <summary>
    ''' Cavities start as active and sinkable. Code that needs either one False must set it
    ''' explicitly.
    ''' </summary>
    Private mvarIsSinkable As Boolean = True
#End Region

#Region " Properties "

    Public Property IsXPortFootPrintFootPrint() As Boolean
        Get
            IsXPortFootPrintFootPrint = mvarIsXPortFootPrintFootPrint
        End Get
        Set(ByVal Value As Boolean)
            mvarIsXPortFootPrintFootPrint = Value
        End Set
    End Property

    Public Property IsXPortFootPrintCavity() As Boolean
        Get
            IsXPortFootPrintCavity = mvarIsXPortFootPrintCavity
        End Get
        Set(ByVal Value As Boolean)
            mvarIsXPortFootPrintCavity = Value
        End Set
    End Property

    Public Property HoleID() As String
        Get
            HoleID = mvarHoleID
        End Get
        Set(ByVal Value As String)
            mvarHoleID = Value
        End Set
    End Property

    Public Property IsSinkable() As Boolean
        Get
            IsSinkable = mvarIsSinkable
        End Get
        Set(ByVal Value As Boolean)
            mvarIsSinkable = Value
        End Set
    End Property

    Public Property MainCavityComments() As String
        Get
            MainCavityComments = mvarMainCavityComments
        End Get
        Set(ByVal Value As String)
            mvarMainCavityComments = Value
        End Set
    End Property

    Public Property Label() As String
        Get
            Label = mvarLabel
        End Get
        Set(ByVal Value As String)
            mvarLabel = Value
        End Set
    End Property

    ''' <summary>
    ''' The setter accepts Nothing, and Nothing is also the starting value.
    ''' </summary>
    Public Property ComponentProperties() As ValveProperty
        Get
            ComponentProperties = mvarComponentProperties
        End Get
        Set(ByVal Value As ValveProperty)
            mvarComponentProperties = Value
        End Set
    End Property

    ''' <summary>
    ''' The setter replaces the StackValve created with the object, and it accepts Nothing.
    ''' </summary>
    Public Property StackValves() As StackValve
        Get
            StackValves = mvarStackValve
        End Get
        Set(ByVal Value As StackValve)
            mvarStackValve = Value
        End Set
    End Property

    '* Only when the LSDepth value is an empty string is it replaced by MinLSDepth.
    Public Property LSDepth() As String
        Get
            If mvarLSDepth = "" Then
                ' The fallback is written back into the field, not just returned. After the first
                ' read that finds it empty, LSDepth keeps that copied value, and later changes to
                ' MinLSDepth no longer show here. Assigning an empty string to LSDepth brings the
                ' fallback back. In VB, a Nothing field also equals "", so an LSDepth set to
                ' Nothing takes the fallback too. If MinLSDepth is itself empty, the copy happens
                ' again on every read.
                mvarLSDepth = MinLSDepth
            End If

            ' Because of the write-back above, reading this property can change the object's
            ' state. Code that compares or saves fields before and after a read should allow for
            ' that.
            LSDepth = mvarLSDepth
        End Get
        Set(ByVal Value As String)
            mvarLSDepth = Value
        End Set
    End Property

    Public Property LibraryName() As String
        Get
            LibraryName = mvarLibraryName
        End Get
        Set(ByVal Value As String)
            mvarLibraryName = Value
        End Set
    End Property

    ''' <summary>
    ''' The count is recomputed on every read from the circle diameters, and mvarNumberOfSteps is
    ''' overwritten each time. Like NumberOfPorts, this property is read-only.
    ''' </summary>
    Public ReadOnly Property NumberOfSteps() As Short
        Get
            Dim intStepNumber As Short

            'Determine No. of Steps in the cavity['No. of steps is here no. of circles]

            mvarNumberOfSteps = 0
            ' The loop covers Circle0 through Circle12, 13 circles in all, to match the circle
            ' fields declared above. Adding or removing a circle means changing this range too.
            For intStepNumber = 0 To 12
                ' Every circle whose diameter evaluates above zero is counted, not just an
                ' unbroken run from Circle0. With Circle0, Circle1 and Circle3 above zero and
                ' Circle2 at zero, the count is 3. A diameter of zero or below is not counted as a
                ' step.
                If EvaluateToDouble(GetCircleDia(intStepNumber)) > 0 Then
                    mvarNumberOfSteps = mvarNumberOfSteps + 1
                End If
            Next

            NumberOfSteps = mvarNumberOfSteps
        End Get
    End Property

    ''' <summary>
    ''' The result is the highest port number that holds data, not a count of such ports. With data
    ''' only on Port2 and Port5 the result is 5, not 2. With no port data at all it is 0. It is
    ''' worked out again on every read, and it never looks at the BottomtoTopOrder port fields.
    ''' </summary>
    Public ReadOnly Property NumberOfPorts() As Short
        Get
            'Determine No. of active Ports.
            mvarNumberOfPorts = 0

            '* Set the Fixed Number of Ports.
            If UCase(CavityType) = "PORT" Or UCase(CavityType) = "DH" Or UCase(CavityType) = "SLOT" Or UCase(CavityType) = "UNDERCUT" Then
                ' PORT, DH, SLOT and UNDERCUT cavities always report exactly one port, whatever
                ' the six port slots hold. The type check goes through UCase, so the match ignores
                ' case. UCase of Nothing gives "", so an unset CavityType falls through to the
                ' scan below.
                mvarNumberOfPorts = 1


            Else
                Dim lintPortNum As Short
                ' The scan runs from 6 down to 1 and stops at the first port with data. Lower
                ' ports are never checked once a higher one matches, and an empty slot below it
                ' still counts.
                For lintPortNum = 6 To 1 Step -1
                    'Modified condition for checking the trailing empty spaces in the port Net Name and Port Depth
                    If EvaluateToDouble(GetPortDepth(lintPortNum).Trim()) > 0 Or GetPortNetName(lintPortNum).Trim() <> String.Empty Or GetIsPortBlocked(lintPortNum) Then
                        ' A port counts if its trimmed depth evaluates above zero, if its trimmed
                        ' net name is not empty, or if it is blocked. A blocked port counts even
                        ' with no depth and no net name. A net name of only spaces does not count.
                        ' Or, unlike OrElse, evaluates all three lookups for each port it checks.
                        mvarNumberOfPorts = lintPortNum
                        Exit For
                    End If
                Next
            End If

            ' mvarNumberOfPorts only caches the last computed value. There is no setter, so it
            ' cannot be set directly.
            NumberOfPorts = mvarNumberOfPorts

        End Get
    End Property

    ''' <summary>
    ''' The edge constraints are plain text passed through unchanged, and setting one does not clear
    ''' or change the other.
    ''' </summary>
    Public Property ConstrainedWithEdge1() As String
        Get
            ConstrainedWithEdge1 = mvarConstrainedWithEdge1
        End Get
        Set(ByVal Value As String)
            mvarConstrainedWithEdge1 = Value
        End Set
    End Property

    Public Property ConstrainedWithEdge2() As String
        Get
            ConstrainedWithEdge2 = mvarConstrainedWithEdge2
        End Get
        Set(ByVal Value As String)
            mvarConstrainedWithEdge2 = Value
        End Set
    End Property


    '+20050609 : To Support Cavity Constraints in Test Mode
    Public Property ConstrainedWithCavity1() As String
        Get
            ConstrainedWithCavity1 = mvarConstrainedWithCavity1
        End Get
        Set(ByVal Value As String)
            mvarConstrainedWithCavity1 = Value
        End Set
    End Property

    Public Property ConstrainedWithCavity2() As String
        Get
            ConstrainedWithCavity2 = mvarConstrainedWithCavity2
        End Get
        Set(ByVal Value As String)
            mvarConstrainedWithCavity2 = Value
        End Set
    End Property


    Public Property Comments() As String
        Get
            Comments = mvarComments
        End Get
        Set(ByVal Value As String)
            mvarComments = Value
        End Set
    End Property

    ''' <summary>
    ''' The top-to-bottom drain flag and its BottomtoTopOrder twin use different fields. Setting one
    ''' leaves the other as it was, so a port's drain flag must be written in each order that needs
    ''' it.
    ''' </summary>
    Public Property Port1IsDrainPort() As Boolean
        Get
            Port1IsDrainPort = mvarPort1IsDrainPort
        End Get
        Set(ByVal Value As Boolean)
            mvarPort1IsDrainPort = Value
        End Set
    End Property

    ''' <summary>
    ''' This reads and writes only the BTT drain field for Port1. Port1IsDrainPort is not affected.
    ''' </summary>
    Public Property Port1IsDrainPortBottomtoTopOrder() As Boolean
        Get
            Port1IsDrainPortBottomtoTopOrder = mvarBTTPort1IsDrainPort
        End Get
        Set(ByVal Value As Boolean)
            mvarBTTPort1IsDrainPort = Value
        End Set
    End Property

    Public Property Port2IsDrainPort() As Boolean
        Get
            Port2IsDrainPort = mvarPort2IsDrainPort
        End Get
        Set(ByVal Value As Boolean)
            mvarPort2IsDrainPort = Value
        End Set
    End Property

    Public Property Port2IsDrainPortBottomtoTopOrder() As Boolean
        Get
            Port2IsDrainPortBottomtoTopOrder = mvarBTTPort2IsDrainPort
        End Get
        Set(ByVal Value As Boolean)
            mvarBTTPort2IsDrainPort = Value
        End Set
    End Property

    Public Property Port3IsDrainPort() As Boolean
        Get
            Port3IsDrainPort = mvarPort3IsDrainPort
        End Get
        Set(ByVal Value As Boolean)
            mvarPort3IsDrainPort = Value
        End Set
    End Property

    Public Property Port3IsDrainPortBottomtoTopOrder() As Boolean
        Get
            Port3IsDrainPortBottomtoTopOrder = mvarBTTPort3IsDrainPort
        End Get
        Set(ByVal Value As Boolean)
            mvarBTTPort3IsDrainPort = Value
        End Set
    End Property

    Public Property Port4IsDrainPort() As Boolean
        Get
            Port4IsDrainPort = mvarPort4IsDrainPort
        End Get
        Set(ByVal Value As Boolean)
            mvarPort4IsDrainPort = Value
        End Set
    End Property

    Public Property Port4IsDrainPortBottomtoTopOrder() As Boolean
        Get
            Port4IsDrainPortBottomtoTopOrder = mvarBTTPort4IsDrainPort
        End Get
        Set(ByVal Value As Boolean)
            mvarBTTPort4IsDrainPort = Value
        End Set
    End Property

    Public Property Port5IsDrainPort() As Boolean
        Get
            Port5IsDrainPort = mvarPort5IsDrainPort
        End Get
        Set(ByVal Value As Boolean)
            mvarPort5IsDrainPort = Value
        End Set
    End Property

    Public Property Port5IsDrainPortBottomtoTopOrder() As Boolean
        Get
            Port5IsDrainPortBottomtoTopOrder = mvarBTTPort5IsDrainPort
        End Get
        Set(ByVal Value As Boolean)
            mvarBTTPort5IsDrainPort = Value
        End Set
    End Property

    Public Property Port6IsDrainPort() As Boolean
        Get
            Port6IsDrainPort = mvarPort6IsDrainPort
        End Get
        Set(ByVal Value As Boolean)
            mvarPort6IsDrainPort = Value
        End Set
    End Property

    Public Property Port6IsDrainPortBottomtoTopOrder() As Boolean
        Get
            Port6IsDrainPortBottomtoTopOrder = mvarBTTPort6IsDrainPort
        End Get
        Set(ByVal Value As Boolean)
            mvarBTTPort6IsDrainPort = Value
        End Set
    End Property

    ''' <summary>
    ''' Pilot flags follow the same rule as the drain flags: the top-to-bottom and BottomtoTopOrder
    ''' values are kept in separate fields and never update each other.
    ''' </summary>
    Public Property Port1IsPilotPort() As Boolean
        Get
            Port1IsPilotPort = mvarPort1IsPilotPort
        End Get
        Set(ByVal Value As Boolean)
            mvarPort1IsPilotPort = Value
        End Set
    End Property

    ''' <summary>
    ''' This reads and writes only the BTT pilot field for Port1. Port1IsPilotPort is not affected.
    ''' </summary>
    Public Property Port1IsPilotPortBottomtoTopOrder() As Boolean
        Get
            Port1IsPilotPortBottomtoTopOrder = mvarBTTPort1IsPilotPort
        End Get
        Set(ByVal Value As Boolean)
            mvarBTTPort1IsPilotPort = Value
        End Set
    End Property

    Public Property Port2IsPilotPort() As Boolean
        Get
            Port2IsPilotPort = mvarPort2IsPilotPort
        End Get
        Set(ByVal Value As Boolean)
            mvarPort2IsPilotPort = Value
        End Set
    End Property

    Public Property Port2IsPilotPortBottomtoTopOrder() As Boolean
        Get
            Port2IsPilotPortBottomtoTopOrder = mvarBTTPort2IsPilotPort
        End Get
        Set(ByVal Value As Boolean)
            mvarBTTPort2IsPilotPort = Value
        End Set
    End Property

    Public Property Port3IsPilotPort() As Boolean
        Get
            Port3IsPilotPort = mvarPort3IsPilotPort
        End Get
        Set(ByVal Value As Boolean)
            mvarPort3IsPilotPort = Value
        End Set
    End Property

    Public Property Port3IsPilotPortBottomtoTopOrder() As Boolean
        Get
            Port3IsPilotPortBottomtoTopOrder = mvarBTTPort3IsPilotPort
        End Get
        Set(ByVal Value As Boolean)
            mvarBTTPort3IsPilotPort = Value
        End Set
    End Property

    Public Property Port4IsPilotPort() As Boolean
        Get
            Port4IsPilotPort = mvarPort4IsPilotPort
        End Get
        Set(ByVal Value As Boolean)
            mvarPort4IsPilotPort = Value
        End Set
    End Property

    Public Property Port4IsPilotPortBottomtoTopOrder() As Boolean
        Get
            Port4IsPilotPortBottomtoTopOrder = mvarBTTPort4IsPilotPort
        End Get
        Set(ByVal Value As Boolean)
            mvarBTTPort4IsPilotPort = Value
        End Set
    End Property

    Public Property Port5IsPilotPort() As Boolean
        Get
            Port5IsPilotPort = mvarPort5IsPilotPort
        End Get
        Set(ByVal Value As Boolean)
            mvarPort5IsPilotPort = Value
        End Set
    End Property

    Public Property Port5IsPilotPortBottomtoTopOrder() As Boolean
        Get
            Port5IsPilotPortBottomtoTopOrder = mvarBTTPort5IsPilotPort
        End Get
        Set(ByVal Value As Boolean)
            mvarBTTPort5IsPilotPort = Value
        End Set
    End Property

    Public Property Port6IsPilotPort() As Boolean
        Get
            Port6IsPilotPort = mvarPort6IsPilotPort
        End Get
        Set(ByVal Value As Boolean)
            mvarPort6IsPilotPort = Value
        End Set
    End Property

    Public Property Port6IsPilotPortBottomtoTopOrder() As Boolean
        Get
            Port6IsPilotPortBottomtoTopOrder = mvarBTTPort6IsPilotPort
        End Get
        Set(ByVal Value As Boolean)
            mvarBTTPort6IsPilotPort = Value
        End Set
    End Property

    ''' <summary>
    ''' The connection priority is stored as text and handed back exactly as set. Nothing here
    ''' parses, orders or checks it.
    ''' </summary>
    Public Property Port1ConnPriority() As String
        Get
            Port1ConnPriority = mvarPort1ConnPriority
        End Get
        Set(ByVal Value As String)
            mvarPort1ConnPriority = Value
        End Set
    End Property

    ''' <summary>
    ''' This is a separate priority for the bottom-to-top order. Changing Port1ConnPriority does not
    ''' change it.
    ''' </summary>
    Public Property Port1ConnPriorityBottomtoTopOrder() As String
        Get
            Port1ConnPriorityBottomtoTopOrder = mvarBTTPort1ConnPriority
        End Get
        Set(ByVal Value As String)
            mvarBTTPort1ConnPriority = Value
        End Set
    End Property

    Public Property Port2ConnPriority() As String
        Get
            Port2ConnPriority = mvarPort2ConnPriority
        End Get
        Set(ByVal Value As String)
            mvarPort2ConnPriority = Value
        End Set
    End Property

    Public Property Port2ConnPriorityBottomtoTopOrder() As String
        Get
            Port2ConnPriorityBottomtoTopOrder = mvarBTTPort2ConnPriority
        End Get
        Set(ByVal Value As String)
            mvarBTTPort2ConnPriority = Value
        End Set
    End Property

    Public Property Port3ConnPriority() As String
        Get
            Port3ConnPriority = mvarPort3ConnPriority
        End Get
        Set(ByVal Value As String)
            mvarPort3ConnPriority = Value
        End Set
    End Property

    Public Property Port3ConnPriorityBottomtoTopOrder() As String
        Get
            Port3ConnPriorityBottomtoTopOrder = mvarBTTPort3ConnPriority
        End Get
        Set(ByVal Value As String)
            mvarBTTPort3ConnPriority = Value
        End Set
    End Property

    Public Property Port4ConnPriority() As String
        Get
            Port4ConnPriority = mvarPort4ConnPriority
        End Get
        Set(ByVal Value As String)
            mvarPort4ConnPriority = Value
        End Set
    End Property

    Public Property Port4ConnPriorityBottomtoTopOrder() As String
        Get
            Port4ConnPriorityBottomtoTopOrder = mvarBTTPort4ConnPriority
        End Get
        Set(ByVal Value As String)
            mvarBTTPort4ConnPriority = Value
        End Set
    End Property

    Public Property Port5ConnPriority() As String
        Get
            Port5ConnPriority = mvarPort5ConnPriority
        End Get
        Set(ByVal Value As String)
            mvarPort5ConnPriority = Value
        End Set
    End Property

    Public Property Port5ConnPriorityBottomtoTopOrder() As String
        Get
            Port5ConnPriorityBottomtoTopOrder = mvarBTTPort5ConnPriority
        End Get
        Set(ByVal Value As String)
            mvarBTTPort5ConnPriority = Value
        End Set
    End Property

    Public Property Port6ConnPriority() As String
        Get
            Port6ConnPriority = mvarPort6ConnPriority
        End Get
        Set(ByVal Value As String)
            mvarPort6ConnPriority = Value
        End Set
    End Property

    Public Property Port6ConnPriorityBottomtoTopOrder() As String
        Get
            Port6ConnPriorityBottomtoTopOrder = mvarBTTPort6ConnPriority
        End Get
        Set(ByVal Value As String)
            mvarBTTPort6ConnPriority = Value
        End Set
    End Property

    ''' <summary>
    ''' The connection hole size is stored as text with no range or format check. The
    ''' BottomtoTopOrder value is kept apart from it.
    ''' </summary>
    Public Property Port1ConnHoleSize() As String
        Get
            Port1ConnHoleSize = mvarPort1ConnHoleSize
        End Get
        Set(ByVal Value As String)
            mvarPort1ConnHoleSize = Value
        End Set
    End Property

    Public Property Port1ConnHoleSizeBottomtoTopOrder() As String
        Get
            Port1ConnHoleSizeBottomtoTopOrder = mvarBTTPort1ConnHoleSize
        End Get
        Set(ByVal Value As String)
            mvarBTTPort1ConnHoleSize = Value
        End Set
    End Property

    Public Property Port2ConnHoleSize() As String
        Get
            Port2ConnHoleSize = mvarPort2ConnHoleSize
        End Get
        Set(ByVal Value As String)
            mvarPort2ConnHoleSize = Value
        End Set
    End Property

    Public Property Port2ConnHoleSizeBottomtoTopOrder() As String
        Get
            Port2ConnHoleSizeBottomtoTopOrder = mvarBTTPort2ConnHoleSize
        End Get
        Set(ByVal Value As String)
            mvarBTTPort2ConnHoleSize = Value
        End Set
    End Property

    Public Property Port3ConnHoleSize() As String
        Get
            Port3ConnHoleSize = mvarPort3ConnHoleSize
        End Get
        Set(ByVal Value As String)
            mvarPort3ConnHoleSize = Value
        End Set
    End Property

    Public Property Port3ConnHoleSizeBottomtoTopOrder() As String
        Get
            Port3ConnHoleSizeBottomtoTopOrder = mvarBTTPort3ConnHoleSize
        End Get
        Set(ByVal Value As String)
            mvarBTTPort3ConnHoleSize = Value
        End Set
    End Property

    Public Property Port4ConnHoleSize() As String
        Get
            Port4ConnHoleSize = mvarPort4ConnHoleSize
        End Get
        Set(ByVal Value As String)
            mvarPort4ConnHoleSize = Value
        End Set
    End Property

    Public Property Port4ConnHoleSizeBottomtoTopOrder() As String
        Get
            Port4ConnHoleSizeBottomtoTopOrder = mvarBTTPort4ConnHoleSize
        End Get
        Set(ByVal Value As String)
            mvarBTTPort4ConnHoleSize = Value
        End Set
    End Property

    Public Property Port5ConnHoleSize() As String
        Get
            Port5ConnHoleSize = mvarPort5ConnHoleSize
        End Get
        Set(ByVal Value As String)
            mvarPort5ConnHoleSize = Value
        End Set
    End Property

    Public Property Port5ConnHoleSizeBottomtoTopOrder() As String
        Get
            Port5ConnHoleSizeBottomtoTopOrder = mvarBTTPort5ConnHoleSize
        End Get
        Set(ByVal Value As String)
            mvarBTTPort5ConnHoleSize = Value
        End Set
    End Property

    Public Property Port6ConnHoleSize() As String
        Get
            Port6ConnHoleSize = mvarPort6ConnHoleSize
        End Get
        Set(ByVal Value As String)
            mvarPort6ConnHoleSize = Value
        End Set
    End Property

    Public Property Port6ConnHoleSizeBottomtoTopOrder() As String
        Get
            Port6ConnHoleSizeBottomtoTopOrder = mvarBTTPort6ConnHoleSize
        End Get
        Set(ByVal Value As String)
            mvarBTTPort6ConnHoleSize = Value
        End Set
    End Property

    ''' <summary>
    ''' The angular hole size, like the other hole sizes, is text passed through unchanged. Each
    ''' order has its own field.
    ''' </summary>
    Public Property Port1AngularHoleSize() As String
        Get
            Port1AngularHoleSize = mvarPort1AngularHoleSize
        End Get
        Set(ByVal Value As String)
            mvarPort1AngularHoleSize = Value
        End Set
    End Property

    Public Property Port1AngularHoleSizeBottomtoTopOrder() As String
        Get
            Port1AngularHoleSizeBottomtoTopOrder = mvarBTTPort1AngularHoleSize
        End Get
        Set(ByVal Value As String)
            mvarBTTPort1AngularHoleSize = Value
        End Set
    End Property

    Public Property Port2AngularHoleSize() As String
        Get
            Port2AngularHoleSize = mvarPort2AngularHoleSize
        End Get
        Set(ByVal Value As String)
            mvarPort2AngularHoleSize = Value
        End Set
    End Property

    Public Property Port2AngularHoleSizeBottomtoTopOrder() As String
        Get
            Port2AngularHoleSizeBottomtoTopOrder = mvarBTTPort2AngularHoleSize
        End Get
        Set(ByVal Value As String)
            mvarBTTPort2AngularHoleSize = Value
        End Set
    End Property

    Public Property Port3AngularHoleSize() As String
        Get
            Port3AngularHoleSize = mvarPort3AngularHoleSize
        End Get
        Set(ByVal Value As String)
            mvarPort3AngularHoleSize = Value
        End Set
    End Property

    Public Property Port3AngularHoleSizeBottomtoTopOrder() As String
        Get
            Port3AngularHoleSizeBottomtoTopOrder = mvarBTTPort3AngularHoleSize
        End Get
        Set(ByVal Value As String)
            mvarBTTPort3AngularHoleSize = Value
        End Set
    End Property

    Public Property Port4AngularHoleSize() As String
        Get
            Port4AngularHoleSize = mvarPort4AngularHoleSize
        End Get
        Set(ByVal Value As String)
            mvarPort4AngularHoleSize = Value
        End Set
    End Property

    Public Property Port4AngularHoleSizeBottomtoTopOrder() As String
        Get
            Port4AngularHoleSizeBottomtoTopOrder = mvarBTTPort4AngularHoleSize
        End Get
        Set(ByVal Value As String)
            mvarBTTPort4AngularHoleSize = Value
        End Set
    End Property

    Public Property Port5AngularHoleSize() As String
        Get
            Port5AngularHoleSize = mvarPort5AngularHoleSize
        End Get
        Set(ByVal Value As String)
            mvarPort5AngularHoleSize = Value
        End Set
    End Property

    Public Property Port5AngularHoleSizeBottomtoTopOrder() As String
        Get
            Port5AngularHoleSizeBottomtoTopOrder = mvarBTTPort5AngularHoleSize
        End Get
        Set(ByVal Value As String)
            mvarBTTPort5AngularHoleSize = Value
        End Set
    End Property

    Public Property Port6AngularHoleSize() As String
        Get
            Port6AngularHoleSize = mvarPort6AngularHoleSize
        End Get
        Set(ByVal Value As String)
            mvarPort6AngularHoleSize = Value
        End Set
    End Property

    Public Property Port6AngularHoleSizeBottomtoTopOrder() As String
        Get
            Port6AngularHoleSizeBottomtoTopOrder = mvarBTTPort6AngularHoleSize
        End Get
        Set(ByVal Value As String)
            mvarBTTPort6AngularHoleSize = Value
        End Set
    End Property

    ''' <summary>
    ''' The minimum connection hole size is not checked against ConnHoleSize here. Either one can be
    ''' set to any text, including a value larger than the other.
    ''' </summary>
    Public Property Port1MinConnHoleSize() As String
        Get
            Port1MinConnHoleSize = mvarPort1MinConnHoleSize
        End Get
        Set(ByVal Value As String)
            mvarPort1MinConnHoleSize = Value
        End Set
    End Property

    ''' <summary>
    ''' This is the bottom-to-top minimum for Port1. It is stored apart from Port1MinConnHoleSize
    ''' and is not compared with it.
    ''' </summary>
    Public Property Port1MinConnHoleSizeBottomtoTopOrder() As String
        Get
            Port1MinConnHoleSizeBottomtoTopOrder = mvarBTTPort1MinConnHoleSize
        End Get
        Set(ByVal Value As String)
            mvarBTTPort1MinConnHoleSize = Value
        End Set
    End Property

#End Region


End Class

Imports System.Globalization.CultureInfo
Imports System.Globalization


''' <summary>
''' The three GUIDs given to ComClass must match the ClassId, InterfaceId and EventsId constants
''' below. COM clients find the class, its generated interface and its event interface by these
''' values, so changing any of them breaks clients that are already registered. The attribute needs
''' the public parameterless constructor further down so COM can create instances.
''' </summary>
<Microsoft.VisualBasic.ComClass("32093C98-304B-4D4D-99AC-E31007AC99A0", "2D99BA73-2927-4940-BFBB-E73D440C9EB2", "8DFD9D7F-FB42-4D87-B843-2011930BE07A")> _
Public Class Settings

#Region "COM GUIDs"
    ''' <summary>
    ''' Same value as the first ComClass argument; it identifies the creatable class to COM.
    ''' </summary>
    Public Const ClassId As String = "32093C98-304B-4D4D-99AC-E31007AC99A0"
    ''' <summary>
    ''' Same value as the second ComClass argument; it identifies the interface generated from the
    ''' public members.
    ''' </summary>
    Public Const InterfaceId As String = "2D99BA73-2927-4940-BFBB-E73D440C9EB2"
    ''' <summary>
    ''' Same value as the third ComClass argument; it is reserved for the event interface even
    ''' though the class raises no events.
    ''' </summary>
    Public Const EventsId As String = "8DFD9D7F-FB42-4D87-B843-2011930BE07A"
#End Region

#Region "FIELDS"
    ''' <summary>
    ''' Set to "Hydraulic" by the constructor; it is stored as free text, not as
    ''' EnumApplicationType.
    ''' </summary>
    Private mvarApplication As String
    ''' <summary>
    ''' Starts as kCircle; the enum has no member with value 0, so the constructor assignment is
    ''' what makes the initial value valid.
    ''' </summary>
    Private mvarBalloonType As EnumBalloonType
    ''' <summary>
    ''' The constructor assigns the literal 0, which is kOptionSequential.
    ''' </summary>
    Private mvarNameingStyle As EnumNamingStyle
    Private mvarSolinoidNameingStyle As EnumSolenoidNamingStyle
    Private mvarNamingPreference As EnumNamingPreference
    Private mvarJumperRadius As Double
    Private mvarAlignTextHorizentally As Boolean
    Private mvarConnectorSize As Double
    Private mvarConnectionPoint As EnumConnectionPoint
    Private mvarShowDesignNote As Boolean
    Private mvarJumperOnIntersection As Boolean
    ''' <summary>
    ''' Stored as an Integer rather than a Boolean; the constructor sets 0 and the property accepts
    ''' any integer without checking it.
    ''' </summary>
    Private mvarManualConnection As Integer
    ''' <summary>
    ''' Holds the external port symbol as text ("Circle" by default) rather than as an
    ''' EnumExternalPortSymbol value.
    ''' </summary>
    Private mvarPortSymbol As String
    Private mvarPortAlignment As Boolean
    Private mvarPortBalloon As Boolean
    ''' <summary>
    ''' Read and written through DisplayAccessoryItemID; it defaults to True.
    ''' </summary>
    Private mvarDispAccessoryITemID As Boolean
    Private mvarDisplayItemIDAsNo1 As Boolean
    Private mvarDispAccessoryItemIDAsPerComp As Boolean
    ''' <summary>
    ''' Despite its name, this holds a three-way EnumItemIDCount (alphabetic, numeric or none),
    ''' exposed as AccessoryItemIDCount; default kNumeric.
    ''' </summary>
    Private mvarIsAccessoryItemIDNumeric As EnumItemIDCount
    Private mvarDefaultPortType As String
    ''' <summary>
    ''' Colour stored as a single Integer taken as it stands from the constructor default; no range
    ''' check is made on set.
    ''' </summary>
    Private mvarEnvelopeLineColor As Integer
    Private mvarEnvelopeLineWeight As Double
    Private mvarEnvelopeLineType As String
    Private mvarEnvelopeLineScale As Double
    ''' <summary>
    ''' String field; the constructor assigns the integer 0, which VB converts to the text "0", the
    ''' name of the layer every AutoCAD drawing contains.
    ''' </summary>
    Private mvarEnvelopeLayer As String
    Private mvarCommandLine As Boolean
    Private mvarPropertyManagerLoadBehavior As Boolean
    Private mvarExplorerLoadBehavior As Boolean
    ''' <summary>
    ''' The size settings come in inch and mm pairs (…IN and …MM). Exactly one field of each pair is
    ''' used by the unit-switched properties, chosen by mvarDrawingUnit; the other field keeps its
    ''' own value untouched.
    ''' </summary>
    Private mvarItemNoTextSizeIN As Double
    Private mvarItemNoTextSizeMM As Double
    Private mvarDisplayTextSizeIN As Double
    Private mvarDisplayTextSizeMM As Double
    Private mvarListTextSizeIN As Double
    Private mvarListTextSizeMM As Double
    ''' <summary>
    ''' Backing store for both JumperRadius (when the unit is imperial) and JumperRadiusIN.
    ''' </summary>
    Private mvarJumperRadiusIN As Double
    ''' <summary>
    ''' Backing store for both JumperRadius (when the unit is not imperial) and JumperRadiusMM.
    ''' </summary>
    Private mvarJumperRadiusMM As Double
    ''' <summary>
    ''' Backing store for both ConnectorSize (imperial) and ConnectorSizeIN.
    ''' </summary>
    Private mvarConnectorSizeIN As Double
    ''' <summary>
    ''' Backing store for both ConnectorSize (non-imperial) and ConnectorSizeMM.
    ''' </summary>
    Private mvarConnectorSizeMM As Double
    ''' <summary>
    ''' Integer line velocities with defaults of 15 for pressure lines and 10 for return lines; no
    ''' unit is attached to them here.
    ''' </summary>
    Private mvarPressureLineVelocity As Integer
    Private mvarReturnLineVelocity As Integer
    ''' <summary>
    ''' Empty by default; it is exposed through the PartListTemplatePath1 property.
    ''' </summary>
    Private mvarPartListTemplatePath As String
    Private mvarPartListStartignRowsNo As Integer
    Private mvarPartListStartignColsNo As Integer
    Private mvarDisplayDualUnit As Boolean
    ''' <summary>
    ''' Drives every unit-switched property. kImperial selects the …IN fields, and any other value,
    ''' including integers outside the enum that arrive over COM, selects the …MM fields.
    ''' </summary>
    Private mvarDrawingUnit As EnumUnitType
    Private mvarItemIDSeparator As EnumItemIDSeparator
    ''' <summary>
    ''' Exposed under the name ChangeSymbolColor, not under a property named after this field.
    ''' </summary>
    Private mvarMonochromeSymbols As Boolean
    Private mvarShowPortConfigDialouge As Boolean
    ''' <summary>
    ''' Declared as String; the constructor assigns the integer 1, which is stored as the text "1".
    ''' </summary>
    Private mvarCompItemIDStartWith As String
    Private mvarCompGroupIdenticalItems As Boolean
    Private mvarCompItemIDSeparator As EnumItemIDSeparator
    Private mvarCompItemIDCount As EnumItemIDCount
    ''' <summary>
    ''' Defaults to True; the hose numbering fields below it hold their own defaults whatever this
    ''' flag is.
    ''' </summary>
    Private mvarHoseIDSameAsComponent As Boolean
    Private mvarHoseItemIDStartWith As String
    Private mvarHoseGroupIdenticalItems As Boolean
    Private mvarHoseItemIDSeparator As EnumItemIDSeparator
    Private mvarHoseItemIDCount As EnumItemIDCount
    Private mvarHoseItemPrefix As String
    ''' <summary>
    ''' Port and connection distances have the same defaults (3.15 for inch, 8 for mm), but each is
    ''' stored and set separately.
    ''' </summary>
    Private mvarPortDistanceIN As Double
    Private mvarPortDistanceMM As Double
    Private mvarGaugePortPrefix As String
    Private mvarGaugePortType As String
    Private mvarDefaultPortShapeName As String
    Private mvarGaugeOpenShapeName As String
    Private mvarGaugeCloseShapeName As String
    Private mvarGaugePortSize As String
    Private mvarConnectionDistanceIN As Double
    Private mvarConnectionDistanceMM As Double
    Private mvarDisplayAssemblyID As Boolean
    ''' <summary>
    ''' The title block and border names default to fixed text; TitleInchSize and TitleMMSize are
    ''' never set by the constructor, so they stay Nothing until a caller assigns them.
    ''' </summary>
    Private mvarTitleBlockName As String
    Private mvarTitleBoderName As String
    Private mvarTitleBlockPath As String
    Private mvarTitleMMSize As String
    Private mvarTitleInchSize As String
#End Region

    ''' <summary>
    ''' Contains the values that represent an application
    ''' </summary>
    Enum EnumApplicationType As Integer
        'Represents hydraulic application 
        kHyDraulics = 1
        'Represents pneumatic application
        kPneumatics = 2
        'Represents electrical application
        kElectricals = 3
    End Enum

    ''' <summary>
    ''' Determine the balloon type
    ''' </summary>
    Enum EnumBalloonType As Integer
        ''' <summary>
        ''' Numbering starts at 1, so a zero-initialised value of this type is not a named member;
        ''' kNone is 6, not 0.
        ''' </summary>
        kCircle = 1
        kOval = 2
        kRectangle = 3
        kRoundedRectangle = 4
        kHexagon = 5
        kNone = 6
    End Enum

    ''' <summary>
    ''' Naming style preferences
    ''' </summary>
    Enum EnumNamingStyle As Integer
        'Represents a port naming scheme of option and sequential
        kOptionSequential = 0
        ' Represents a port naming scheme of ISO style
        kISOStyle = 1
        ''' <summary>
        ''' The option members are offset by two from their names: kOption0 is 2 and kOption3 is 5.
        ''' Code that compares raw integers must use 2–5, not 0–3.
        ''' </summary>
        kOption0 = 2
        kOption1 = 3
        kOption2 = 4
        kOption3 = 5

    End Enum

    ''' <summary>
    ''' Solenoid naming style
    ''' </summary>
    Enum EnumSolenoidNamingStyle As Integer
        'Represents US style of soleinoid naming
        kus = 0
        ' Represents Europe style of solenoid naming
        kEurope = 1
    End Enum

    ''' <summary>
    ''' Naming preference options
    ''' </summary>
    Enum EnumNamingPreference As Integer
        ''' <summary>
        ''' All four ordering members start at 1; the constructor picks kLeftToRight.
        ''' </summary>
        kLeftToRight = 1
        kRightToLeft = 2
        kTopToBottom = 3
        kBottomToTop = 4
    End Enum

    ''' <summary>
    ''' Connection Point options
    ''' </summary>
    Enum EnumConnectionPoint As Integer
        ''' <summary>
        ''' kOff is 0, so a field of this type that was never assigned reads as off.
        ''' </summary>
        kOff = 0
        kOn = 1
    End Enum

    Enum EnumConnectorSize As Integer
        kSmall = 0
        kMedium = 0
        kLarge = 0
    End Enum

    ''' <summary>
    ''' External Port symbol 
    ''' </summary>
    Enum EnumExternalPortSymbol As Integer
        ''' <summary>
        ''' These members are numbered from 1, but the PortSymbol setting is stored as a string, so
        ''' nothing in this class converts between the two.
        ''' </summary>
        kCircle = 1
        kOval = 2
        kRectangle = 3
        kSquare = 4
        kDoubleLine = 5
        kCustom = 6
    End Enum

    ''' <summary>
    ''' Unit type  
    ''' </summary>
    Enum EnumUnitType As Integer

        'Represents Metric unit
        kMetric = 0
        'Represents imperial unit
        kImperial = 1
    End Enum

    ''' <summary>
    '''  Identify the drawing length unit
    ''' </summary>
    Enum EnumDrawingLengthUnit As Integer
        ''' <summary>
        ''' Uses the same 1 = inch and 2 = mm numbering as UnitLength, so a cast between the two
        ''' enums keeps the meaning.
        ''' </summary>
        kInch = 1
        kMm = 2
    End Enum

    ''' <summary>
    ''' Returned by GetUnitLength. The numbering differs from EnumUnitType (kImperial is 1 there,
    ''' kMetric is 0), so mapping is done by comparison, not by a cast.
    ''' </summary>
    Enum UnitLength As Integer
        kINCH = 1
        kMM = 2
    End Enum
    ''' <summary>
    ''' Like UnitPressure and UnitTTorque below, this pairs the imperial unit as 1 with the metric
    ''' unit as 2.
    ''' </summary>
    Enum UnitFlow As Integer
        kGPM = 1
        kLPM = 2
    End Enum
    Enum UnitPressure As Integer
        kPSI = 1
        kbar = 2
    End Enum
    Enum UnitTTorque As Integer
        kLBFT = 1
        kNM = 2
    End Enum

    ''' <summary>
    ''' Values run 1 to 18 without gaps and without a zero member.
    ''' </summary>
    Enum CompType As Integer

        kPressureControl = 1
        kDirectionControl = 2
        kSlipInCartridge = 3
        kFlowControl = 4
        kCheckValve = 5
        kPOCheck = 6
        kCounterBalance = 7
        kPump = 8
        kHydraulicMotor = 9
        kOrificePlug = 10
        kPort = 11
        kCylinder = 12
        kFilter = 13
        kAccumulator = 14
        kGauge = 15
        kPressurSwitch = 16
        kPrimeMover = 17
        kMisc = 18
    End Enum

    ''' <summary>
    ''' kNone is 0, so an unassigned separator means no separator; the constructor sets kDash for
    ''' the general, component and hose separators.
    ''' </summary>
    Enum EnumItemIDSeparator As Integer
        kNone = 0
        kDot = 1

        ''' <summary>
        ''' Dash separator 
        ''' </summary>
        kDash = 2
    End Enum

    ''' <summary>
    ''' kAlphabetic is 0, so a zero-initialised field of this type means alphabetic, while the
    ''' constructor defaults all three count settings to kNumeric.
    ''' </summary>
    Enum EnumItemIDCount As Integer

        ''' <summary>
        ''' Accessory item ID display as 'A'
        ''' </summary>
        kAlphabetic = 0

        ''' <summary>
        ''' Accessory item ID display as '1'
        ''' </summary>
        kNumeric = 1

        ''' <summary>
        ''' Accessory item ID display as blank
        ''' </summary>
        kNone = 2
    End Enum

#Region "PROPERTIES"

    ''' <summary>
    ''' The getter assigns to the property name, which in VB sets the return value in the same way
    ''' as Return.
    ''' </summary>
    Property Application() As String
        Get
            Application = mvarApplication
        End Get

        Set(ByVal value As String)
            mvarApplication = value
        End Set
    End Property

    Property BalloonType() As EnumBalloonType
        Get
            Return mvarBalloonType
        End Get
        Set(ByVal Value As EnumBalloonType)
            mvarBalloonType = Value
        End Set
    End Property

    Property NamingStyle() As EnumNamingStyle
        Get
            Return mvarNameingStyle
        End Get
        Set(ByVal Value As EnumNamingStyle)
            mvarNameingStyle = Value
        End Set
    End Property

    Property SolinoidNamingStyle() As EnumSolenoidNamingStyle
        Get
            Return mvarSolinoidNameingStyle
        End Get
        Set(ByVal Value As EnumSolenoidNamingStyle)
            mvarSolinoidNameingStyle = Value
        End Set
    End Property
    Property NamingPreference() As EnumNamingPreference
        Get
            Return mvarNamingPreference
        End Get
        Set(ByVal Value As EnumNamingPreference)
            mvarNamingPreference = Value
        End Set
    End Property

    ''' <summary>
    ''' Unit-switched view of the jumper radius: it reads whichever of the IN or MM fields matches
    ''' DrawingUnit. With the defaults (kImperial) it returns 0.03; after DrawingUnit is set to
    ''' kMetric it returns 1.
    ''' </summary>
    Property JumperRadius() As Double
        Get
            If mvarDrawingUnit = EnumUnitType.kImperial Then
                Return mvarJumperRadiusIN
            Else
                Return mvarJumperRadiusMM
            End If
        End Get

        Set(ByVal Value As Double)
            ' The write goes only to the field for the current unit. With the unit imperial,
            ' setting 0.05 changes the IN value and leaves the MM value at 1, so DrawingUnit must
            ' be set before this property is written.
            If mvarDrawingUnit = EnumUnitType.kImperial Then
                mvarJumperRadiusIN = Value
            Else
                mvarJumperRadiusMM = Value
            End If
        End Set
    End Property

    Property AlignTextHorizontly() As Boolean
        Get
            Return mvarAlignTextHorizentally
        End Get
        Set(ByVal Value As Boolean)
            mvarAlignTextHorizentally = Value
        End Set
    End Property

    ''' <summary>
    ''' Works like JumperRadius: defaults give 0.03 when imperial and 1 otherwise.
    ''' </summary>
    Property ConnectorSize() As Double
        Get
            If mvarDrawingUnit = EnumUnitType.kImperial Then
                Return mvarConnectorSizeIN
            Else
                Return mvarConnectorSizeMM
            End If
        End Get
        Set(ByVal Value As Double)
            ' Only the current unit's field is changed; the other unit keeps its previous size.
            If mvarDrawingUnit = EnumUnitType.kImperial Then
                mvarConnectorSizeIN = Value
            Else
                mvarConnectorSizeMM = Value
            End If
        End Set
    End Property

    Property ConnectionPoint() As EnumConnectionPoint
        Get
            Return mvarConnectionPoint
        End Get
        Set(ByVal Value As EnumConnectionPoint)
            mvarConnectionPoint = Value
        End Set
    End Property

    Property ShowDesignNote() As Boolean
        Get
            Return mvarShowDesignNote
        End Get
        Set(ByVal Value As Boolean)
            mvarShowDesignNote = Value
        End Set
    End Property

    Property JumperOnIntersection() As Boolean
        Get
            Return mvarJumperOnIntersection
        End Get
        Set(ByVal Value As Boolean)
            mvarJumperOnIntersection = Value
        End Set
    End Property

    ''' <summary>
    ''' Accepts any Integer; there is no conversion to or check against a boolean range.
    ''' </summary>
    Property IsManualConnection() As Integer
        Get
            Return mvarManualConnection
        End Get
        Set(ByVal Value As Integer)
            mvarManualConnection = Value
        End Set
    End Property

    Property PortSymbol() As String
        Get
            Return mvarPortSymbol
        End Get
        Set(ByVal Value As String)
            mvarPortSymbol = Value
        End Set
    End Property

    Property PortAlignment() As Boolean
        Get
            Return mvarPortAlignment
        End Get
        Set(ByVal Value As Boolean)
            mvarPortAlignment = Value
        End Set
    End Property

    ''' <summary>
    ''' Reads and writes mvarMonochromeSymbols, which defaults to False.
    ''' </summary>
    Property ChangeSymbolColor() As Boolean
        Get
            Return mvarMonochromeSymbols
        End Get
        Set(ByVal Value As Boolean)
            mvarMonochromeSymbols = Value
        End Set
    End Property

    Property Portballoon() As Boolean
        Get
            Return mvarPortBalloon
        End Get
        Set(ByVal Value As Boolean)
            mvarPortBalloon = Value
        End Set
    End Property
    Property DefaultPortType() As String
        Get
            Return mvarDefaultPortType
        End Get
        Set(ByVal Value As String)
            mvarDefaultPortType = Value
        End Set
    End Property

    Property EnvelopeLineColor() As Integer
        Get
            Return mvarEnvelopeLineColor
        End Get
        Set(ByVal Value As Integer)
            mvarEnvelopeLineColor = Value
        End Set
    End Property

    Property EnvelopeLineWeight() As Double
        Get
            Return mvarEnvelopeLineWeight
        End Get
        Set(ByVal Value As Double)
            mvarEnvelopeLineWeight = Value
        End Set
    End Property

    Property EnvelopeLineType() As String
        Get
            Return mvarEnvelopeLineType
        End Get
        Set(ByVal Value As String)
            mvarEnvelopeLineType = Value
        End Set
    End Property

    Property EnvelopeLineTypeScale() As Double
        Get
            Return mvarEnvelopeLineScale
        End Get
        Set(ByVal Value As Double)
            mvarEnvelopeLineScale = Value
        End Set
    End Property

    Property EnvelopeLineLayer() As String
        Get
            Return mvarEnvelopeLayer
        End Get
        Set(ByVal Value As String)
            mvarEnvelopeLayer = Value
        End Set
    End Property

    Property UseCommandLine() As Boolean
        Get
            Return mvarCommandLine
        End Get
        Set(ByVal Value As Boolean)
            mvarCommandLine = Value
        End Set
    End Property

    Property PropertyManagerLoadAtStartup() As Boolean
        Get
            Return mvarPropertyManagerLoadBehavior
        End Get
        Set(ByVal Value As Boolean)
            mvarPropertyManagerLoadBehavior = Value
        End Set
    End Property
    Property ExplorerLoadAtStartup() As Boolean
        Get
            Return mvarExplorerLoadBehavior
        End Get
        Set(ByVal Value As Boolean)
            mvarExplorerLoadBehavior = Value
        End Set
    End Property

    ''' <summary>
    ''' The explicit …IN and …MM properties reach both fields of a pair whatever DrawingUnit is,
    ''' unlike the unit-switched properties, which only see one of them.
    ''' </summary>
    Public Property ItemNoTextSizeIN() As Double
        Get
            Return mvarItemNoTextSizeIN
        End Get
        Set(ByVal Value As Double)
            mvarItemNoTextSizeIN = Value
        End Set
    End Property

    Public Property ItemNoTextSizeMM() As Double
        Get
            Return mvarItemNoTextSizeMM
        End Get
        Set(ByVal Value As Double)
            mvarItemNoTextSizeMM = Value
        End Set
    End Property

    Public Property DisplayTextSizeMM() As Double
        Get
            Return mvarDisplayTextSizeMM
        End Get
        Set(ByVal Value As Double)
            mvarDisplayTextSizeMM = Value
        End Set
    End Property

    Public Property DisplayTextSizeIN() As Double
        Get
            Return mvarDisplayTextSizeIN
        End Get
        Set(ByVal Value As Double)
            mvarDisplayTextSizeIN = Value
        End Set
    End Property

    Public Property ListTextSizeMM() As Double
        Get
            Return mvarListTextSizeMM
        End Get
        Set(ByVal Value As Double)
            mvarListTextSizeMM = Value
        End Set
    End Property

    Public Property ListTextSizeIN() As Double
        Get
            Return mvarListTextSizeIN
        End Get
        Set(ByVal Value As Double)
            mvarListTextSizeIN = Value
        End Set
    End Property

    Public Property PortDistanceMM() As Double
        Get
            Return mvarPortDistanceMM
        End Get
        Set(ByVal Value As Double)
            mvarPortDistanceMM = Value
        End Set
    End Property

    Public Property GaugePortType() As String
        Get
            Return mvarGaugePortType
        End Get
        Set(ByVal Value As String)
            mvarGaugePortType = Value
        End Set
    End Property
    Public Property GaugePortSize() As String
        Get
            Return mvarGaugePortSize
        End Get
        Set(ByVal Value As String)
            mvarGaugePortSize = Value
        End Set
    End Property
    Public Property GaugeOpenPortShapeName() As String
        Get
            Return mvarGaugeOpenShapeName
        End Get
        Set(ByVal Value As String)
            mvarGaugeOpenShapeName = Value
        End Set
    End Property
    Public Property DefaultPortShapeName() As String
        Get
            Return mvarDefaultPortShapeName
        End Get
        Set(ByVal Value As String)
            mvarDefaultPortShapeName = Value
        End Set
    End Property
    Public Property GaugeClosePortShapeName() As String
        Get
            Return mvarGaugeCloseShapeName
        End Get
        Set(ByVal Value As String)
            mvarGaugeCloseShapeName = Value
        End Set
    End Property

    Public Property GaugePortPrefix() As String
        Get
            Return mvarGaugePortPrefix
        End Get
        Set(ByVal Value As String)
            mvarGaugePortPrefix = Value
        End Set
    End Property

    Public Property PortDistanceIN() As Double
        Get
            Return mvarPortDistanceIN
        End Get
        Set(ByVal Value As Double)
            mvarPortDistanceIN = Value
        End Set
    End Property

    Public Property ConnectionDistanceMM() As Double
        Get
            Return mvarConnectionDistanceMM
        End Get
        Set(ByVal Value As Double)
            mvarConnectionDistanceMM = Value
        End Set
    End Property

    Public Property ConnectionDistanceIN() As Double
        Get
            Return mvarConnectionDistanceIN
        End Get
        Set(ByVal Value As Double)
            mvarConnectionDistanceIN = Value
        End Set
    End Property

    ''' <summary>
    ''' Writes the same field that JumperRadius uses in imperial mode, so the two properties always
    ''' agree when the unit is imperial.
    ''' </summary>
    Public Property JumperRadiusIN() As Double
        Get
            Return mvarJumperRadiusIN
        End Get
        Set(ByVal Value As Double)
            mvarJumperRadiusIN = Value
        End Set
    End Property

    Public Property JumperRadiusMM() As Double
        Get
            Return mvarJumperRadiusMM
        End Get
        Set(ByVal Value As Double)
            mvarJumperRadiusMM = Value
        End Set
    End Property

    ''' <summary>
    ''' Shares its field with ConnectorSize in imperial mode.
    ''' </summary>
    Public Property ConnectorSizeIN() As Double
        Get
            Return mvarConnectorSizeIN
        End Get
        Set(ByVal Value As Double)
            mvarConnectorSizeIN = Value
        End Set
    End Property

    Public Property ConnectorSizeMM() As Double
        Get
            Return mvarConnectorSizeMM
        End Get
        Set(ByVal Value As Double)
            mvarConnectorSizeMM = Value
        End Set
    End Property

    Property ItemIDSeparator() As EnumItemIDSeparator
        Get
            Return mvarItemIDSeparator
        End Get
        Set(ByVal Value As EnumItemIDSeparator)
            mvarItemIDSeparator = Value
        End Set
    End Property

    ''' <summary>
    ''' Changing this does not convert any stored size. It only changes which stored field the
    ''' unit-switched properties read and write from then on.
    ''' </summary>
    Property DrawingUnit() As EnumUnitType
        Get
            Return mvarDrawingUnit
        End Get
        Set(ByVal Value As EnumUnitType)
            mvarDrawingUnit = Value
        End Set
    End Property

    Property DisplayAccessoryItemID() As Boolean
        Get
            Return mvarDispAccessoryITemID
        End Get
        Set(ByVal Value As Boolean)
            mvarDispAccessoryITemID = Value
        End Set
    End Property
    Property DisplayItemIDAsNo1() As Boolean
        Get
            Return mvarDisplayItemIDAsNo1
        End Get
        Set(ByVal Value As Boolean)
            mvarDisplayItemIDAsNo1 = Value
        End Set
    End Property

    Property DisplayAccessoryItemIDAsPerComponent() As Boolean
        Get
            Return mvarDispAccessoryItemIDAsPerComp
        End Get
        Set(ByVal Value As Boolean)
            mvarDispAccessoryItemIDAsPerComp = Value
        End Set
    End Property

    ''' <summary>
    ''' The backing field name suggests a flag, but the value is the full EnumItemIDCount, so kNone
    ''' (2) is a valid setting as well.
    ''' </summary>
    Property AccessoryItemIDCount() As EnumItemIDCount
        Get
            Return mvarIsAccessoryItemIDNumeric
        End Get
        Set(ByVal Value As EnumItemIDCount)
            mvarIsAccessoryItemIDNumeric = Value
        End Set
    End Property
    ''' <summary>
    ''' Read-only, so a text size for one unit is changed through DisplayTextSizeIN or
    ''' DisplayTextSizeMM. Defaults give 0.13 when imperial and 3 otherwise.
    ''' </summary>
    ReadOnly Property DisplayTextSize() As Double
        Get
            If mvarDrawingUnit = EnumUnitType.kImperial Then
                Return mvarDisplayTextSizeIN
            Else
                Return mvarDisplayTextSizeMM
            End If

        End Get
    End Property
    ''' <summary>
    ''' The Double is turned into text by VB string concatenation, which formats it with the current
    ''' culture. The default imperial value gives "0.13 in" under en-US and "0,13 in" under it-IT;
    ''' metric gives "3 mm".
    ''' </summary>
    ReadOnly Property DisplayTextSizeWithUnitString() As String
        Get
            If mvarDrawingUnit = EnumUnitType.kImperial Then
                Return mvarDisplayTextSizeIN & " in"
            Else
                Return mvarDisplayTextSizeMM & " mm"
            End If

        End Get
    End Property

    ''' <summary>
    ''' Chooses between the IN and MM list text sizes in the same way as DisplayTextSize.
    ''' </summary>
    ReadOnly Property ListTextSize() As Double
        Get
            If mvarDrawingUnit = EnumUnitType.kImperial Then
                Return mvarListTextSizeIN
            Else
                Return mvarListTextSizeMM
            End If

        End Get
    End Property
    ''' <summary>
    ''' Built by the same culture-dependent concatenation as DisplayTextSizeWithUnitString.
    ''' </summary>
    ReadOnly Property ListTextSizeWithUnitString() As String
        Get
            If mvarDrawingUnit = EnumUnitType.kImperial Then
                Return mvarListTextSizeIN & " in"
            Else
                Return mvarListTextSizeMM & " mm"
            End If

        End Get
    End Property

    ''' <summary>
    ''' Chooses between the item number text sizes (defaults 0.13 and 3).
    ''' </summary>
    ReadOnly Property ItemIDTextSize() As Double
        Get
            If mvarDrawingUnit = EnumUnitType.kImperial Then
                Return mvarItemNoTextSizeIN
            Else
                Return mvarItemNoTextSizeMM
            End If

        End Get
    End Property
    ReadOnly Property ItemIDTextSizeWithUnitString() As String
        Get
            If mvarDrawingUnit = EnumUnitType.kImperial Then
                Return mvarItemNoTextSizeIN & " in"
            Else
                Return mvarItemNoTextSizeMM & " mm"
            End If

        End Get
    End Property

    ''' <summary>
    ''' Defaults give 3.15 when imperial and 8 otherwise; it has no setter, so changes go through
    ''' PortDistanceIN or PortDistanceMM.
    ''' </summary>
    ReadOnly Property PortDistance() As Double
        Get
            If mvarDrawingUnit = EnumUnitType.kImperial Then
                Return mvarPortDistanceIN
            Else
                Return mvarPortDistanceMM
            End If

        End Get
    End Property
    ''' <summary>
    ''' Imperial default gives "3.15 in" under en-US; metric gives "8 mm".
    ''' </summary>
    ReadOnly Property PortDistanceWithUnitString() As String
        Get
            If mvarDrawingUnit = EnumUnitType.kImperial Then
                Return mvarPortDistanceIN & " in"
            Else
                Return mvarPortDistanceMM & " mm"
            End If

        End Get
    End Property

    ''' <summary>
    ''' Same selection as PortDistance, but over the connection distance fields, which have the same
    ''' defaults.
    ''' </summary>
    ReadOnly Property ConnectionDistance() As Double
        Get
            If mvarDrawingUnit = EnumUnitType.kImperial Then
                Return mvarConnectionDistanceIN
            Else
                Return mvarConnectionDistanceMM
            End If

        End Get
    End Property
    ReadOnly Property ConnectionDistanceWithUnitString() As String
        Get
            If mvarDrawingUnit = EnumUnitType.kImperial Then
                Return mvarConnectionDistanceIN & " in"
            Else
                Return mvarConnectionDistanceMM & " mm"
            End If

        End Get
    End Property
    Property ShowPortConfigDialouge() As Boolean
        Get
            Return mvarShowPortConfigDialouge
        End Get
        Set(ByVal Value As Boolean)
            mvarShowPortConfigDialouge = Value
        End Set
    End Property
    ''' <summary>
    ''' Includes a leading space so that callers can append it straight to a number, as the
    ''' …WithUnitString properties do by hand.
    ''' </summary>
    ReadOnly Property UnitString() As String
        Get
            If mvarDrawingUnit = EnumUnitType.kImperial Then
                Return " in"
            Else
                Return " mm"
            End If
        End Get
    End Property

    ''' <summary>
    ''' Maps by comparison: kImperial gives kINCH (1) and every other value gives kMM (2). A direct
    ''' cast would turn kMetric (0) into 0, which is not a UnitLength member.
    ''' </summary>
    ReadOnly Property GetUnitLength() As UnitLength
        Get
            If mvarDrawingUnit = EnumUnitType.kImperial Then
                Return UnitLength.kINCH
            Else
                Return UnitLength.kMM
            End If
        End Get
    End Property

    ''' <summary>
    ''' Returns only a fixed file name with no folder; finding the file is left to the caller.
    ''' </summary>
    ReadOnly Property LibraryName() As String
        Get
            Dim strLibName As String
            strLibName = "HyDrawData.mdb"

            Return strLibName
        End Get
    End Property

#Region " Line Velocity and Part List"

    ''' <summary>
    ''' Neither velocity setter checks the value, so zero or negative values are stored as given.
    ''' </summary>
    Property PressureLineVelocity() As Integer
        Get
            Return mvarPressureLineVelocity
        End Get

        Set(ByVal Value As Integer)
            mvarPressureLineVelocity = Value
        End Set
    End Property
    Property ReturnLineVelocity() As Integer
        Get
            Return mvarReturnLineVelocity
        End Get

        Set(ByVal Value As Integer)
            mvarReturnLineVelocity = Value
        End Set
    End Property

    ''' <summary>
    ''' DebuggerStepThrough makes the debugger step over these accessor bodies. The value is empty
    ''' text by default, not Nothing.
    ''' </summary>
    Property PartListTemplatePath1() As String
        <System.Diagnostics.DebuggerStepThrough()> Get

            Return mvarPartListTemplatePath
        End Get
        <System.Diagnostics.DebuggerStepThrough()> Set(ByVal value As String)
            mvarPartListTemplatePath = value
        End Set
    End Property


    ''' <summary>
    ''' Defaults to 1 for both the starting row and the starting column; the setters accept any
    ''' integer.
    ''' </summary>
    Property PartListStartignRowsNo1() As Integer
        <System.Diagnostics.DebuggerStepThrough()> Get
            Return mvarPartListStartignRowsNo
        End Get
        <System.Diagnostics.DebuggerStepThrough()> Set(ByVal value As Integer)
            mvarPartListStartignRowsNo = value
        End Set
    End Property


    Property PartListStartignColsNo1() As Integer
        <System.Diagnostics.DebuggerStepThrough()> Get
            Return mvarPartListStartignColsNo
        End Get
        <System.Diagnostics.DebuggerStepThrough()> Set(ByVal value As Integer)
            mvarPartListStartignColsNo = value
        End Set
    End Property
#End Region
    Property DisplayDualUnit() As Boolean
        Get
            Return mvarDisplayDualUnit
        End Get
        Set(ByVal Value As Boolean)
            mvarDisplayDualUnit = Value
        End Set
    End Property

    ''' <summary>
    ''' Sets every default in a single pass. It also changes a process-wide Windows Forms flag and
    ''' reads the current culture, so each new instance repeats those two side effects.
    ''' </summary>
    Public Sub New()

        ' Free text used for the Application property; it does not come from EnumApplicationType.
        mvarApplication = "Hydraulic"

        ''Assigning default value for balloon type as Circle
        mvarBalloonType = EnumBalloonType.kCircle
        '' Assigning default value for Port naming scheme
        mvarNameingStyle = 0
        '' Assigning default value for solinoid scheme
        mvarSolinoidNameingStyle = EnumSolenoidNamingStyle.kus
        '' Assigning default value for ordering options
        mvarNamingPreference = EnumNamingPreference.kLeftToRight
        '' Assigning default value for jumper radius
        mvarJumperRadius = 0.1
        '' Assigning default value for align text horizontly
        mvarAlignTextHorizentally = False
        '' Assigning default value for connector size
        mvarConnectorSize = 0.1
        '' Assigning default value for connection point
        mvarConnectionPoint = EnumConnectionPoint.kOff
        '' Assigning default value for design note
        mvarShowDesignNote = True
        '' Assigning default value for jumper on intersection
        mvarJumperOnIntersection = True
        '' Assigning default value for manual connection
        mvarManualConnection = 0

        '' Assigning default symbol for external port
        mvarPortSymbol = "Circle"

        '' Assigning default states for external port aligment
        mvarPortAlignment = True

        '' Assigning default states for external port balloon
        mvarPortBalloon = False
        '' Assigning default states for accessory item ID display
        mvarDispAccessoryITemID = True
        '' Assigning default states for display first series of current active component part name
        mvarDisplayItemIDAsNo1 = False

        mvarDispAccessoryItemIDAsPerComp = False

        ' Accessory, component and hose numbering all start as kNumeric.
        mvarIsAccessoryItemIDNumeric = EnumItemIDCount.kNumeric

        '' Assigning default states for Encalope line color

        mvarEnvelopeLineColor = 16711935

        '' Assigning default states for Encalope line weight

        mvarEnvelopeLineWeight = 0.05

        '' Assigning default states for Encalope line type
        mvarEnvelopeLineType = "HIDDEN"

        ' The linetype scale defaults to 1 together with the "HIDDEN" linetype set just above.
        mvarEnvelopeLineScale = 1

        ''    '' Assigning default states for Encalope line layer
        mvarEnvelopeLayer = 0

        ''    '' Assigning default states for command line usage
        mvarCommandLine = False


        '' Assigning default command maanger load beahvior states

        mvarPropertyManagerLoadBehavior = True


        ' Both startup load flags default to True.
        mvarExplorerLoadBehavior = True

        ' The three text sizes share defaults: 0.13 for inch and 3 for mm.
        mvarItemNoTextSizeIN = 0.13


        mvarItemNoTextSizeMM = 3

        mvarDisplayTextSizeIN = 0.13


        mvarDisplayTextSizeMM = 3

        mvarListTextSizeIN = 0.13


        mvarListTextSizeMM = 3


        ''    '' Assigning default states for Jumper radius in inch

        mvarJumperRadiusIN = 0.03

        ''    '' Assigning default states for Jumper radius in mm

        mvarJumperRadiusMM = 1

        '    '' Assigning default states for connector radius in inch

        mvarConnectorSizeIN = 0.03

        '    '' Assigning default states for Connector Size in mm

        mvarConnectorSizeMM = 1

        '' Assigning default value for pressure line Velocity
        mvarPressureLineVelocity = 15
        '' Assigning default value for return line Velocity
        mvarReturnLineVelocity = 10

        ' The part list template path starts empty, unlike the title block path, which always gets
        ' a folder below.
        mvarPartListTemplatePath = String.Empty

        '' Assigning default value for Partlist Starting index number
        mvarPartListStartignRowsNo = 1
        '' Assigning default value for Partlist Starting index number
        mvarPartListStartignColsNo = 1

        '' Designating the default value of dual unit

        mvarDisplayDualUnit = False

        ' '' Referencing enum as a basic document setup

        mvarDrawingUnit = EnumUnitType.kImperial

        ' '' Designating the default value of item ID separator

        mvarItemIDSeparator = EnumItemIDSeparator.kDash

        ' '' Designating the default status of monochrome symbols

        mvarMonochromeSymbols = False

        '' Designating the defautl status of port config dialouge

        mvarShowPortConfigDialouge = True

        '' Assigning default start value for component item ID
        mvarCompItemIDStartWith = 1

        '' Control the group ideantical items status

        mvarCompGroupIdenticalItems = False

        '' Controls the default behaviour of component item ID separator
        mvarCompItemIDSeparator = EnumItemIDSeparator.kDash

        ' Component numbering defaults: start "1", no grouping, dash separator and numeric count.
        mvarCompItemIDCount = EnumItemIDCount.kNumeric

        '' Control the hose item ID same as compoment
        mvarHoseIDSameAsComponent = True

        '' Assigning the default hose item ID
        mvarHoseItemIDStartWith = "H1"

        '' Controls the group in case of identical items
        mvarHoseGroupIdenticalItems = False

        ' Hose numbering mirrors the component defaults, but starts from "H1" with prefix "H".
        mvarHoseItemIDSeparator = EnumItemIDSeparator.kDash

        mvarHoseItemIDCount = EnumItemIDCount.kNumeric

        mvarHoseItemPrefix = "H"


        '' Assigning the default value of INCH port distance
        mvarPortDistanceIN = 3.15

        '' Assigning the default value of MM port distance
        mvarPortDistanceMM = 8

        ' The gauge port defaults are stored as plain strings and are not checked against any
        ' list.
        mvarGaugePortPrefix = "G"

        '' Assigning default gauge port value
        mvarGaugePortType = "SAE O-ring"
        ' The shape name strings are used exactly as given. The open and default shapes share the
        ' same name, and the close shape has a different one.
        mvarDefaultPortShapeName = "00148Circle"

        mvarGaugeOpenShapeName = "00148Circle"

        mvarGaugeCloseShapeName = "00148Circle1"

        ' Stored as text together with its designation, not as a number.
        mvarGaugePortSize = "#4 SAE"

        '' Assigning the default value of INCH connection distance
        mvarConnectionDistanceIN = 3.15
        '' Assigning the default value of MM connection distance
        mvarConnectionDistanceMM = 8

        '' Assigning the default status of assmbly ID
        mvarDisplayAssemblyID = False

        ' Default names for the title block and border; TitleBlockPath is set from the culture
        ' below.
        mvarTitleBlockName = "HyDraw Title Block"

        mvarTitleBoderName = "HyDraw Border"


        mvarTitleBlockPath = String.Empty

        ' This is a static Windows Forms setting. Assigning it here turns off cross-thread call
        ' checks for every control in the process, not only for this object.
        System.Windows.Forms.Control.CheckForIllegalCrossThreadCalls = False

        ' The culture is read once at construction, so changing CurrentCulture later does not
        ' update TitleBlockPath.
        Dim culture As CultureInfo = CurrentCulture
        ' The name must match exactly. "it-IT" picks the ita template folder, while any other
        ' name, including "it" or "it-CH", falls through to enu.
        If culture.Name = "it-IT" Then
            ' The folder is built under the per-user local application data directory by plain
            ' string concatenation with backslashes.
            mvarTitleBlockPath = System.Environment.GetFolderPath(System.Environment.SpecialFolder.LocalApplicationData) & "\Contoso\HyDraw CAD900\R900\ita\Template"
        Else
            ' Fallback for every culture other than it-IT.
            mvarTitleBlockPath = System.Environment.GetFolderPath(System.Environment.SpecialFolder.LocalApplicationData) & "\Contoso\HyDraw CAD900\R900\enu\Template"
        End If

    End Sub

#End Region

    ''' <summary>
    ''' Held as text, so non-numeric starts are stored without any check; the default is "1".
    ''' </summary>
    Public Property CompItemIDStartWith() As String
        Get
            Return mvarCompItemIDStartWith
        End Get
        Set(ByVal Value As String)
            mvarCompItemIDStartWith = Value
        End Set
    End Property

    Public Property CompGroupIdenticalItems() As Boolean
        Get
            Return mvarCompGroupIdenticalItems
        End Get
        Set(ByVal Value As Boolean)
            mvarCompGroupIdenticalItems = Value
        End Set
    End Property

    Public Property ComponentItemIDSeparator() As EnumItemIDSeparator
        Get
            Return mvarCompItemIDSeparator
        End Get
        Set(ByVal Value As EnumItemIDSeparator)
            mvarCompItemIDSeparator = Value
        End Set
    End Property

    Public Property ComponentItemIDCount() As EnumItemIDCount
        Get
            Return mvarCompItemIDCount
        End Get
        Set(ByVal Value As EnumItemIDCount)
            mvarCompItemIDCount = Value
        End Set
    End Property
    ''' <summary>
    ''' The hose numbering settings below keep their own values whatever this flag is.
    ''' </summary>
    Public Property HoseItemIDSameAsComponent() As Boolean
        Get
            Return mvarHoseIDSameAsComponent
        End Get
        Set(ByVal Value As Boolean)
            mvarHoseIDSameAsComponent = Value
        End Set
    End Property
    Public Property HoseItemIDStartWith() As String
        Get
            Return mvarHoseItemIDStartWith
        End Get
        Set(ByVal Value As String)
            mvarHoseItemIDStartWith = Value
        End Set
    End Property

    Public Property HoseGroupIdenticalItems() As Boolean
        Get
            Return mvarHoseGroupIdenticalItems
        End Get
        Set(ByVal Value As Boolean)
            mvarHoseGroupIdenticalItems = Value
        End Set
    End Property
    Public Property HoseItemIDSeparator() As EnumItemIDSeparator
        Get
            Return mvarHoseItemIDSeparator
        End Get
        Set(ByVal Value As EnumItemIDSeparator)
            mvarHoseItemIDSeparator = Value
        End Set
    End Property
    Public Property HoseItemIDCount() As EnumItemIDCount
        Get
            Return mvarHoseItemIDCount
        End Get
        Set(ByVal Value As EnumItemIDCount)
            mvarHoseItemIDCount = Value
        End Set
    End Property
    Public Property HoseItemIDPrefix() As String
        Get
            Return mvarHoseItemPrefix
        End Get
        Set(ByVal Value As String)
            mvarHoseItemPrefix = Value
        End Set
    End Property
    Property TitleBlockName() As String
        Get
            Return mvarTitleBlockName
        End Get
        Set(ByVal Value As String)
            mvarTitleBlockName = Value
        End Set
    End Property
    Property TitleBoderName() As String
        Get
            Return mvarTitleBoderName
        End Get
        Set(ByVal Value As String)
            mvarTitleBoderName = Value
        End Set
    End Property
    ''' <summary>
    ''' Returns Nothing until a caller assigns it, because the constructor gives no default. The
    ''' same holds for TitleMMSize.
    ''' </summary>
    Property TitleInchSize() As String
        Get
            Return mvarTitleInchSize
        End Get
        Set(ByVal Value As String)
            mvarTitleInchSize = Value
        End Set
    End Property
    Property TitleMMSize() As String
        Get
            Return mvarTitleMMSize
        End Get
        Set(ByVal Value As String)
            mvarTitleMMSize = Value
        End Set
    End Property

    ''' <summary>
    ''' Defaults to the culture-specific template folder set in the constructor; any string,
    ''' including an empty one, can replace it.
    ''' </summary>
    Property TitleBlockPath() As String
        Get
            Return mvarTitleBlockPath
        End Get
        Set(ByVal Value As String)
            mvarTitleBlockPath = Value
        End Set
    End Property
    ''' <summary>
    ''' Defaults to False.
    ''' </summary>
    Property DisplayAssemblyID() As Boolean
        Get
            Return mvarDisplayAssemblyID
        End Get
        Set(ByVal Value As Boolean)
            mvarDisplayAssemblyID = Value
        End Set
    End Property
End Class

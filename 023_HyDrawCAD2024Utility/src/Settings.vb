Partial Public Class Settings
    ''' <summary>
    ''' Members are numbered from 1, so a zero value of this type matches no member. The same holds
    ''' for the other enums here that start at 1.
    ''' </summary>
    Public Enum EnumExternalPortSymbol
        kCircle = 1
        kOval = 2
        kRectangle = 3
        kSquare = 4
        kDoubleLine = 5
        kCustom = 6
    End Enum
    Public Enum EnumBalloonType
        kCircle = 1
        kOval = 2
        kRectangle = 3
        kRoundedRectangle = 4
        kHexagon = 5
        kNone = 6
        Sum = 7
        squareandSum = 8
        SubsystemNumber = 9
        OnlySum = 10
        OnlySubNum = 11
        Both = 12
        Pentagon = 13
        SquareUnderline = 14
        Circle = kCircle
        CircleBalloon = kCircle
        eCircle = kCircle
        Oval = kOval
        OvalBalloon = kOval
        eOval = kOval
        Rectangle = kRectangle
        RectangleBalloon = kRectangle
        eRectangle = kRectangle
        RoundedRectangle = kRoundedRectangle
        RoundedRectangleBalloon = kRoundedRectangle
        eRoundedRectangle = kRoundedRectangle
        Hexagon = kHexagon
        HexagonBalloon = kHexagon
        eHexagon = kHexagon
        None = kNone
        NoBalloon = kNone
        eNone = kNone
    End Enum
    ''' <summary>
    ''' kOptionSequential is 0, so it is what an unset field of this type holds. Settings starts its
    ''' naming style field at kOption0 instead, whose value is 2.
    ''' </summary>
    Public Enum EnumNamingStyle
        kOptionSequential = 0
        kISOStyle = 1
        kOption0 = 2
        kOption1 = 3
        kOption2 = 4
        kOption3 = 5
        kCustomStyle = 6
        ISO = kISOStyle
        StyleA = 7
        StyleB = 8
        InstallationNumber = kISOStyle
        InstallationNumber_CircuitNumber_CountItem = 10
        CircuitNumber_CountItem = kOption0
        CountItem_DotCount = kOption1
        DotCount_CountItem = kOption2
        CountItem_DashCount = kOption3
        BranchBased = 15
        ItemCode = 16
        PIDBased = kISOStyle
        Component = kISOStyle
        ComponentNumber = kOption0
        Alphabet = kOption1
        AlphabeticalNumeric = kOption1
        Numeric = kOption2
        NumericFullStop = kOption2
        SubFix = kOption3
        NumericDash = kOption3
        None = kOptionSequential
        ItemBased = kOptionSequential
        Designation = kOptionSequential
        ComponentID = 17
        SubsystemID = 18
        Item_CompId_Number = 19
    End Enum
    Public Enum EnumSolenoidNamingStyle
        kus = 0
        kEurope = 1
        SingleLetters = 2
        JIS = 3
        US = kus
        Alphabetic = SingleLetters
    End Enum
    Public Enum EnumNamingPreference
        kLeftToRight = 1
        kRightToLeft = 2
        kTopToBottom = 3
        kBottomToTop = 4
        Component = 5
    End Enum
    Public Enum EnumConnectorSize
        kSmall = 0
        kMedium = 0
        kLarge = 0
    End Enum
    Public Enum EnumConnectionPoint
        kOff = 0
        kOn = 1
    End Enum
    Public Enum EnumApplicationType
        kHyDraulics = 1
        kPneumatics = 2
        kElectricals = 3
    End Enum
    Public Enum CompType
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
    Public Enum EnumDrawingLengthUnit
        kInch = 1
        kMm = 2
        Feet_Inches = kInch
        MM = kMm
    End Enum
    ''' <summary>
    ''' Numbered 0 and 1, unlike UnitLength and EnumDrawingLengthUnit, which number inches as 1 and
    ''' millimetres as 2. Settings.GetUnitLength converts between them by comparing members; a
    ''' direct integer cast would turn kMetric into 0, which is no UnitLength member.
    ''' </summary>
    Public Enum EnumUnitType
        kMetric = 0
        kImperial = 1
        Unitless = 2
        Metric = kMetric
        MM = kMetric
        Millimeter = kMetric
        E_Metric_MM = kMetric
        eMillimeter = kMetric
        eImperial = kImperial
        Imperial = kImperial
        English = kImperial
        Inch = kImperial
        Inches = kImperial
        EnumUnitmm = kMetric
    End Enum
    Public Enum EnumItemIDSeparator
        kNone = 0
        kDot = 1
        kDash = 2
        Dash = kDash
        eDash = kDash
        Dot = kDot
        None = kNone
    End Enum
    ''' <summary>
    ''' Settings also uses this type for AccessoryItemIDCount. Its backing field is named like a
    ''' yes/no flag but holds one of these three members.
    ''' </summary>
    Public Enum EnumItemIDCount
        kAlphabetic = 0
        kNumeric = 1
        kNone = 2
        CountComponentPerAssembly = kNone
        Alphanumeric = 4
        VariableDigits = 5
        Once = 6
        Multiple = 7
        Alternating = 8
        Alphabetic = kAlphabetic
        Numeric = kNumeric
        Numbers = kNumeric
    End Enum
    Public Enum EnumAutoStackAccessoryID
        kVertical = 0
        kHorizontal = 1
        LeftToRight = 2
        Leftside = 3
        AutoPositionFromCenterOfAccessrory = 4
        SubSystem = 5
        Accessory = 6
    End Enum
    ''' <summary>
    ''' Where an inserted symbol came from; its name is written with the symbol's properties.
    ''' </summary>
    Public Enum ESymbolSource
        eQube = 0
        eHyDrawCADSymbols = 1
        Library = 2
        HydrawLibrary = 3
        MakeSymbol = 4
        Anonymous = 5
        OEM = 6
        Manual = 7
    End Enum
    ''' <summary>
    ''' Connection-line text: the spacing of its lines (4 mm, 0.157 in), and whether, and from
    ''' which connection length, the text is shown at both ends.
    ''' </summary>
    Dim mvarDistanceBwLinesMM As Double = 4
    Dim mvarDistanceBwLinesIN As Double = 0.157
    Dim mvarDisplayTextBothSide As Boolean = False
    Dim mvarConnectionLengthDispTextMM As Double = 100
    Dim mvarConnectionLengthDispTextIN As Double = 4
    Public Property DistanceBwLinesMM() As Double
        Get
            Return mvarDistanceBwLinesMM
        End Get
        Set(ByVal Value As Double)
            mvarDistanceBwLinesMM = Value
        End Set
    End Property
    Public Property DistanceBwLinesIN() As Double
        Get
            Return mvarDistanceBwLinesIN
        End Get
        Set(ByVal Value As Double)
            mvarDistanceBwLinesIN = Value
        End Set
    End Property
    Public Property DisplayTextBothSide() As Boolean
        Get
            Return mvarDisplayTextBothSide
        End Get
        Set(ByVal Value As Boolean)
            mvarDisplayTextBothSide = Value
        End Set
    End Property
    Public Property ConnectionLengthDispTextMM() As Double
        Get
            Return mvarConnectionLengthDispTextMM
        End Get
        Set(ByVal Value As Double)
            mvarConnectionLengthDispTextMM = Value
        End Set
    End Property
    Public Property ConnectionLengthDispTextIN() As Double
        Get
            Return mvarConnectionLengthDispTextIN
        End Get
        Set(ByVal Value As Double)
            mvarConnectionLengthDispTextIN = Value
        End Set
    End Property
    Public ReadOnly Property MinConLengthDualDispText() As Double
        Get
            If DrawingUnit = EnumUnitType.kImperial Then
                Return mvarConnectionLengthDispTextIN
            Else
                Return mvarConnectionLengthDispTextMM
            End If
        End Get
    End Property
    Dim mvarISOElementLoadBehavior As Boolean = True
    Public Property ISOElementLoadAtStartup() As Boolean
        Get
            Return mvarISOElementLoadBehavior
        End Get
        Set(ByVal Value As Boolean)
            mvarISOElementLoadBehavior = Value
        End Set
    End Property
    Public Function GetApplicationVersion() As String
        Return CProductBuildVersion
    End Function
    Public Enum UnitLength
        kINCH = 1
        kMM = 2
    End Enum
    Public Enum UnitPressure
        kPSI = 1
        kbar = 2
    End Enum
    Public Enum UnitFlow
        kGPM = 1
        kLPM = 2
    End Enum
    Public Enum UnitTTorque
        kLBFT = 1
        kNM = 2
    End Enum
End Class

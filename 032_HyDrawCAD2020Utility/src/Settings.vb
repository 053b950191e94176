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
    End Enum
    Public Enum EnumSolenoidNamingStyle
        kus = 0
        kEurope = 1
    End Enum
    Public Enum EnumNamingPreference
        kLeftToRight = 1
        kRightToLeft = 2
        kTopToBottom = 3
        kBottomToTop = 4
    End Enum
    Public Enum EnumConnectorSize
        kSmall = 0
        kMedium = 1
        kLarge = 2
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
    End Enum
    ''' <summary>
    ''' Numbered 0 and 1, unlike UnitLength and EnumDrawingLengthUnit, which number inches as 1 and
    ''' millimetres as 2. Settings.GetUnitLength converts between them by comparing members; a
    ''' direct integer cast would turn kMetric into 0, which is no UnitLength member.
    ''' </summary>
    Public Enum EnumUnitType
        kMetric = 0
        kImperial = 1
    End Enum
    Public Enum EnumItemIDSeparator
        kNone = 0
        kDot = 1
        kDash = 2
    End Enum
    ''' <summary>
    ''' Settings also uses this type for AccessoryItemIDCount. Its backing field is named like a
    ''' yes/no flag but holds one of these three members.
    ''' </summary>
    Public Enum EnumItemIDCount
        kAlphabetic = 0
        kNumeric = 1
        kNone = 2
    End Enum
    Public Enum EnumAutoStackAccessoryID
        kVertical = 0
        kHorizontal = 1
    End Enum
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

Imports System.Reflection.Emit
Imports Microsoft.VisualBasic.CallType

''' <summary>
''' Holds one set of drawing preferences in private fields behind public properties. Each length
''' value is kept twice, once in inches and once in millimetres, and the read-only properties near
''' the end pick one member of each pair by DrawingUnit. Serializable lets field-based formatters
''' store the whole instance, so with them the private field names and enum numbers form the stored
''' shape, and renaming or renumbering changes it.
''' </summary>
<Serializable()>
Public Class Settings
    Sub New()
        ' CheckForIllegalCrossThreadCalls is a shared flag on Control, not a per-instance one.
        ' Creating any Settings therefore turns off, for every control in the process, the check
        ' that throws when a control is used from a thread other than the one that created it, and
        ' the check stays off after this object is gone.
        System.Windows.Forms.Control.CheckForIllegalCrossThreadCalls = False
    End Sub
    ''' <summary>
    ''' Numbered from 1, so 0 is not one of its named members.
    ''' </summary>
    Public Enum EnumApplicationType

        kHyDraulics = 1
        kPneumatics = 2
        kElectricals = 3
    End Enum

    ''' <summary>
    ''' Implicitly numbered: kOff is 0 and kOn is 1, so the type's default value is kOff, which is
    ''' also the field default below.
    ''' </summary>
    Public Enum EnumConnectionPoint
        kOff
        kOn
    End Enum

    ''' <summary>
    ''' Implicit values 0 to 2; inserting a member before kLarge would renumber it and change what
    ''' any stored number means.
    ''' </summary>
    Public Enum EnumConnectorSize
        kSmall
        kMedium
        kLarge
    End Enum

    ''' <summary>
    ''' Here kInch is 1 and kMm is 2, but the unit-switching properties read DrawingUnit of type
    ''' EnumUnitType, where kImperial is 1 and kMetric is 0, so a number from one enum cannot be
    ''' cast to the other unchanged.
    ''' </summary>
    Public Enum EnumDrawingLengthUnit
        kInch = 1
        kMm = 2
    End Enum

    ''' <summary>
    ''' Values 1 to 5 are explicit, which leaves 0 without a name; PortSymbol defaults to kCircle.
    ''' </summary>
    Public Enum EnumExternalPortSymbol
        kCircle = 1
        kOval = 2
        kRectangle = 3
        kSquare = 4
        kDoubleLine = 5
    End Enum

    ''' <summary>
    ''' Implicit 0 to 2 with kNone first, so the type's default value means no separator, while the
    ''' field default below is kDash.
    ''' </summary>
    Public Enum EnumItemIDSeparator
        kNone
        kDot
        kDash
    End Enum

    ''' <summary>
    ''' Explicit 1 to 4, so every member has a nonzero code and 0 is not a member.
    ''' </summary>
    Public Enum EnumNamingPreference
        kLeftToRight = 1
        kRightToLeft = 2
        kTopToBottom = 3
        kBottomToTop = 4

    End Enum

    ''' <summary>
    ''' kOption0 to kOption3 take 0 to 3 and kISOStyle takes 4; the field default kOption1 equals 1,
    ''' the same number as the string constant CNamingStyle in MUtility.
    ''' </summary>
    Public Enum EnumNamingStyle
        kOption0 = 0
        kOption1 = 1
        kOption2 = 2
        kOption3 = 3
        kISOStyle = 4

    End Enum

    ''' <summary>
    ''' Implicit values, kus 0 and kEurope 1, so the type's default and the field default below are
    ''' both kus.
    ''' </summary>
    Public Enum EnumSolenoidNamingStyle
        kus
        kEurope
    End Enum

    ''' <summary>
    ''' kMetric is 0 and kImperial is 1. Every unit-switching property below tests only for
    ''' kImperial, so kMetric, and any other number cast into this type, takes the millimetre
    ''' branch.
    ''' </summary>
    Public Enum EnumUnitType
        kMetric
        kImperial
    End Enum

    ''' <summary>
    ''' Explicit 1 to 6 with kNone last at 6, so turning balloons off is a nonzero value and 0 names
    ''' nothing.
    ''' </summary>
    Public Enum EnumBalloonType
        kCircle = 1
        kOval = 2
        kRectangle = 3
        kRoundedRectangle = 4
        kHexagon = 5
        kNone = 6
    End Enum

    ''' <summary>
    ''' A free string, not EnumApplicationType; nothing here checks it against that enum's members.
    ''' </summary>
    Private mvarApplication As String = "Hydraulic"
    Private mvarBalloonType As EnumBalloonType = EnumBalloonType.kCircle
    Private mvarNameingStyle As EnumNamingStyle = EnumNamingStyle.kOption1
    Private mvarSolinoidNameingStyle As EnumSolenoidNamingStyle = EnumSolenoidNamingStyle.kus
    Private mvarNamingPreference As EnumNamingPreference = EnumNamingPreference.kLeftToRight
    ''' <summary>
    ''' A single value with no inch or millimetre twin, so DrawingUnit does not switch it and
    ''' changing units leaves it as it is.
    ''' </summary>
    Private mvarJumperRadius As Double = 0.667
    Private mvarConnectorSize As EnumConnectorSize = EnumConnectorSize.kMedium
    Private mvarConnectionPoint As EnumConnectionPoint = EnumConnectionPoint.kOff
    Private mvarJumperOnIntersection As Boolean = True
    Private mvarPortSymbol As EnumExternalPortSymbol = EnumExternalPortSymbol.kCircle
    Private mvarPortAlignment As Boolean = True
    Private mvarPortBalloon As Boolean = False
    Private mvarDispAccessoryITemID As Boolean = True
    Private mvarDispAccessoryItemIDAsPerComp As Boolean = False
    Private mvarIsAccessoryItemIDNumeric As Boolean = True
    ''' <summary>
    ''' Has no initializer, so DefaultPortType returns Nothing until something assigns it.
    ''' </summary>
    Private mvarDefaultPortType As String
    Private mvarEnvelopeLineColor As Integer = 0
    Private mvarEnvelopeLineType As String = "HIDDEN"
    Private mvarPropertyManagerLoadBehavior As Boolean = True
    Private mvarExplorerLoadBehavior As Boolean = True

    ''' <summary>
    ''' Each size is stored once per unit, and the two members of a pair are independent: setting
    ''' the inch value never updates the millimetre value. The defaults are not conversions of each
    ''' other either, since 0.13 in is 3.302 mm, not 3.0.
    ''' </summary>
    Private mvarItemNoTextSizeIN As Double = 0.13
    Private mvarItemNoTextSizeMM As Double = 3.0
    Private mvarDisplayTextSizeIN As Double = 0.13
    Private mvarDisplayTextSizeMM As Double = 3.0
    Private mvarListTextSizeIN As Double = 0.13
    Private mvarListTextSizeMM As Double = 3.0

    Private mvarPortDistanceIN As Double = 0.13
    Private mvarPortDistanceMM As Double = 3.0
    Private mvarConnectionDistanceIN As Double = 0.13
    Private mvarConnectionDistanceMM As Double = 3.0
    ''' <summary>
    ''' Chooses which member of each inch/millimetre pair the read-only properties return; it starts
    ''' as kImperial.
    ''' </summary>
    Private mvarDrawingUnit As EnumUnitType = EnumUnitType.kImperial

    Private mvarItemIDSeparator As EnumItemIDSeparator = EnumItemIDSeparator.kDash
    ''' <summary>
    ''' Backs the ChangeSymbolColor property, which reads and writes this field directly.
    ''' </summary>
    Private mvarMonochromeSymbols As Boolean = True
    Private mvarShowPortConfigDialouge As Boolean = True
    Private mvarSelectedLanguage As String = "English"

    ''' <summary>
    ''' This property and the plain ones after it store and return the value as given, with no range
    ''' or null check, so an enum property also accepts any integer cast into its type.
    ''' </summary>
    Public Property Application() As String
        Get
            Return mvarApplication
        End Get
        Set(ByVal value As String)
            mvarApplication = value
        End Set
    End Property

    Public Property BalloonType() As EnumBalloonType
        Get
            Return mvarBalloonType
        End Get
        Set(ByVal value As EnumBalloonType)
            mvarBalloonType = value
        End Set
    End Property

    Public Property NamingStyle() As EnumNamingStyle
        Get
            Return mvarNameingStyle
        End Get
        Set(ByVal value As EnumNamingStyle)
            mvarNameingStyle = value
        End Set
    End Property

    Public Property SolinoidNamingStyle() As EnumSolenoidNamingStyle
        Get
            Return mvarSolinoidNameingStyle
        End Get
        Set(ByVal value As EnumSolenoidNamingStyle)
            mvarSolinoidNameingStyle = value
        End Set
    End Property

    Public Property NamingPreference() As EnumNamingPreference
        Get
            Return mvarNamingPreference
        End Get

        Set(ByVal value As EnumNamingPreference)
            mvarNamingPreference = value
        End Set
    End Property

    Public Property JumperRadius() As Double
        Get
            Return mvarJumperRadius
        End Get
        Set(ByVal value As Double)
            mvarJumperRadius = value
        End Set
    End Property

    Public Property ConnectorSize() As EnumConnectorSize
        Get
            Return mvarConnectorSize
        End Get
        Set(ByVal value As EnumConnectorSize)
            mvarConnectorSize = value
        End Set
    End Property

    Public Property ConnectionPoint() As EnumConnectionPoint
        Get
            Return mvarConnectionPoint
        End Get
        Set(ByVal value As EnumConnectionPoint)
            mvarConnectionPoint = value
        End Set
    End Property

    Public Property JumperOnIntersection() As Boolean
        Get
            Return mvarJumperOnIntersection
        End Get
        Set(ByVal value As Boolean)
            mvarJumperOnIntersection = value
        End Set
    End Property

    Public Property PortSymbol() As EnumExternalPortSymbol
        Get
            Return mvarPortSymbol
        End Get
        Set(ByVal value As EnumExternalPortSymbol)
            mvarPortSymbol = value
        End Set
    End Property

    Public Property PortAlignment() As Boolean
        Get
            Return mvarPortAlignment
        End Get
        Set(ByVal value As Boolean)
            mvarPortAlignment = value
        End Set
    End Property

    ''' <summary>
    ''' Gets and sets mvarMonochromeSymbols, whose default is True.
    ''' </summary>
    Public Property ChangeSymbolColor() As Boolean
        Get
            Return mvarMonochromeSymbols
        End Get
        Set(ByVal value As Boolean)
            mvarMonochromeSymbols = value
        End Set
    End Property

    Public Property Portballoon() As Boolean
        Get
            Return mvarPortBalloon
        End Get
        Set(ByVal value As Boolean)
            mvarPortBalloon = value
        End Set
    End Property

    Public Property DefaultPortType() As String
        Get
            Return mvarDefaultPortType
        End Get
        Set(ByVal value As String)
            mvarDefaultPortType = value
        End Set
    End Property

    Public Property EnvelopeLineColor() As Integer
        Get
            Return mvarEnvelopeLineColor
        End Get
        Set(ByVal value As Integer)
            mvarEnvelopeLineColor = value
        End Set
    End Property

    Public Property EnvelopeLineType() As String
        Get
            Return mvarEnvelopeLineType
        End Get
        Set(ByVal value As String)
            mvarEnvelopeLineType = value
        End Set
    End Property

    ''' <summary>
    ''' Backed by mvarPropertyManagerLoadBehavior, default True; the parentheses around the returned
    ''' field change nothing.
    ''' </summary>
    Public Property PropertyManagerLoadAtStartup() As Boolean
        Get
            Return (mvarPropertyManagerLoadBehavior)
        End Get
        Set(ByVal Value As Boolean)
            mvarPropertyManagerLoadBehavior = Value
        End Set
    End Property

    Public Property ExplorerLoadAtStartup() As Boolean
        Get
            Return (mvarExplorerLoadBehavior)
        End Get
        Set(ByVal Value As Boolean)
            mvarExplorerLoadBehavior = Value
        End Set
    End Property

    ''' <summary>
    ''' Writes only the inch value; ItemIDTextSize returns it only while DrawingUnit is kImperial.
    ''' </summary>
    Public Property ItemNoTextSizeIN() As Double
        Get
            Return mvarItemNoTextSizeIN
        End Get
        Set(ByVal value As Double)
            mvarItemNoTextSizeIN = value
        End Set
    End Property

    Public Property ItemNoTextSizeMM() As Double
        Get
            Return mvarItemNoTextSizeMM
        End Get
        Set(ByVal value As Double)
            mvarItemNoTextSizeMM = value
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
        Set(ByVal value As Double)
            mvarListTextSizeMM = value
        End Set
    End Property

    Public Property ListTextSizeIN() As Double
        Get
            Return mvarListTextSizeIN
        End Get
        Set(ByVal value As Double)
            mvarListTextSizeIN = value
        End Set
    End Property

    ''' <summary>
    ''' Like the text sizes, port and connection distances keep separate inch and millimetre values,
    ''' and no setter converts between them.
    ''' </summary>
    Public Property PortDistanceMM() As Double
        Get
            Return mvarPortDistanceMM
        End Get
        Set(ByVal Value As Double)
            mvarPortDistanceMM = Value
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

    Public Property ItemIDSeparator() As EnumItemIDSeparator
        Get
            Return mvarItemIDSeparator
        End Get
        Set(ByVal value As EnumItemIDSeparator)
            mvarItemIDSeparator = value
        End Set
    End Property

    ''' <summary>
    ''' Changing the unit converts no stored value; it only switches which member of each pair the
    ''' six read-only size and distance properties report. With the defaults, switching from
    ''' kImperial to kMetric makes DisplayTextSize go from 0.13 to 3.
    ''' </summary>
    Public Property DrawingUnit() As EnumUnitType
        Get
            Return mvarDrawingUnit
        End Get
        Set(ByVal value As EnumUnitType)
            mvarDrawingUnit = value
        End Set
    End Property

    ''' <summary>
    ''' This flag, DisplayAccessoryItemIDAsPerComponent and AccessoryItemIDNumeric are independent;
    ''' nothing here stops two of them being True at once.
    ''' </summary>
    Public Property DisplayAccessoryItemID() As Boolean
        Get
            Return mvarDispAccessoryITemID
        End Get
        Set(value As Boolean)
            mvarDispAccessoryITemID = value
        End Set
    End Property

    Public Property DisplayAccessoryItemIDAsPerComponent() As Boolean
        Get
            Return mvarDispAccessoryItemIDAsPerComp
        End Get
        Set(value As Boolean)
            mvarDispAccessoryItemIDAsPerComp = value
        End Set
    End Property

    Public Property AccessoryItemIDNumeric() As Boolean
        Get
            Return mvarIsAccessoryItemIDNumeric
        End Get
        Set(value As Boolean)
            mvarIsAccessoryItemIDNumeric = value
        End Set
    End Property

    ''' <summary>
    ''' Returns mvarDisplayTextSizeIN only when DrawingUnit is exactly kImperial, and
    ''' mvarDisplayTextSizeMM in every other case.
    ''' </summary>
    Public ReadOnly Property DisplayTextSize As Double
        Get
            If mvarDrawingUnit = EnumUnitType.kImperial Then
                Return mvarDisplayTextSizeIN
            Else
                Return mvarDisplayTextSizeMM
            End If
        End Get
    End Property

    ''' <summary>
    ''' CStr formats with the current culture. With the defaults this yields "0.13 in" under
    ''' kImperial and "3 mm" under kMetric, because 3.0 prints without decimals; a culture with a
    ''' comma decimal separator yields "0,13 in".
    ''' </summary>
    Public ReadOnly Property DisplayTextSizeWithUnitString As String
        Get
            If mvarDrawingUnit = EnumUnitType.kImperial Then
                Return CStr(mvarDisplayTextSizeIN) & " in"
            Else
                Return CStr(mvarDisplayTextSizeMM) & " mm"
            End If
        End Get
    End Property

    ''' <summary>
    ''' Makes the same unit choice as DisplayTextSize, applied to the list text pair.
    ''' </summary>
    Public ReadOnly Property ListTextSize As Double
        Get
            If mvarDrawingUnit = EnumUnitType.kImperial Then
                Return mvarListTextSizeIN
            Else
                Return mvarListTextSizeMM
            End If
        End Get
    End Property

    Public ReadOnly Property ListTextSizeWithUnitString As String
        Get
            If mvarDrawingUnit = EnumUnitType.kImperial Then
                Return CStr(mvarListTextSizeIN) & " in"
            Else
                Return CStr(mvarListTextSizeMM) & " mm"
            End If
        End Get
    End Property

    ''' <summary>
    ''' Reads the mvarItemNoTextSize pair, which the ItemNoTextSizeIN and ItemNoTextSizeMM
    ''' properties set.
    ''' </summary>
    Public ReadOnly Property ItemIDTextSize As Double
        Get
            If mvarDrawingUnit = EnumUnitType.kImperial Then
                Return mvarItemNoTextSizeIN
            Else
                Return mvarItemNoTextSizeMM
            End If
        End Get
    End Property

    Public ReadOnly Property ItemIDTextSizeWithUnitString As String
        Get
            If mvarDrawingUnit = EnumUnitType.kImperial Then
                Return CStr(mvarItemNoTextSizeIN) & " in"
            Else
                Return CStr(mvarItemNoTextSizeMM) & " mm"
            End If
        End Get
    End Property

    ''' <summary>
    ''' With the defaults it returns 0.13 under kImperial and 3.0 otherwise: the same numbers as the
    ''' text sizes, but kept in separate fields.
    ''' </summary>
    Public ReadOnly Property PortDistance As Double
        Get
            If mvarDrawingUnit = EnumUnitType.kImperial Then
                Return mvarPortDistanceIN
            Else
                Return mvarPortDistanceMM
            End If
        End Get
    End Property

    Public ReadOnly Property PortDistanceWithUnitString As String
        Get
            If mvarDrawingUnit = EnumUnitType.kImperial Then
                Return CStr(mvarPortDistanceIN) & " in"
            Else
                Return CStr(mvarPortDistanceMM) & " mm"
            End If
        End Get
    End Property

    Public ReadOnly Property ConnectionDistance As Double
        Get
            If mvarDrawingUnit = EnumUnitType.kImperial Then
                Return mvarConnectionDistanceIN
            Else
                Return mvarConnectionDistanceMM
            End If
        End Get
    End Property

    ''' <summary>
    ''' Builds the text as CStr of the chosen value plus a unit suffix; UnitString returns that
    ''' suffix on its own.
    ''' </summary>
    Public ReadOnly Property ConnectionDistanceWithUnitString As String
        Get
            If mvarDrawingUnit = EnumUnitType.kImperial Then
                Return CStr(mvarConnectionDistanceIN) & " in"
            Else
                Return CStr(mvarConnectionDistanceMM) & " mm"
            End If
        End Get
    End Property

    Public Property ShowPortConfigDialouge() As Boolean
        Get
            Return mvarShowPortConfigDialouge
        End Get
        Set(ByVal value As Boolean)
            mvarShowPortConfigDialouge = value
        End Set
    End Property

    ''' <summary>
    ''' Defaults to "English" and accepts any string, with no check against a list.
    ''' </summary>
    Public Property SelectedLanguage() As String
        Get
            Return mvarSelectedLanguage
        End Get
        Set(ByVal value As String)
            mvarSelectedLanguage = value
        End Set
    End Property

    ''' <summary>
    ''' Returns only the suffix, with a leading space, " in" or " mm", so a caller can append it
    ''' straight after a number: "3" &amp; UnitString gives "3 mm" under kMetric.
    ''' </summary>
    Public ReadOnly Property UnitString() As String
        Get
            Dim X As String
            If mvarDrawingUnit = EnumUnitType.kImperial Then
                X = " in"
            Else
                X = " mm"
            End If
            Return X
        End Get
    End Property

End Class

Imports System.Globalization

''' <summary>
''' Stores all HyDraw settings
''' </summary>
<ComClass(Settings.ClassId, Settings.InterfaceId, Settings.EventsId)>
Public Class Settings

#Region "COMClass"
    ''' <summary>
    ''' The three GUID constants feed the ComClass attribute on the class. That attribute
    ''' registers the class for COM under a fixed class identifier, interface identifier and
    ''' events interface identifier. COM clients find the class through these values, so
    ''' changing any of them stops existing registrations and early-bound callers from resolving
    ''' it. Each public property below becomes a member of that COM interface.
    ''' </summary>
    Public Const ClassId As String = "32093C98-304B-4D4D-99AC-E31007AC99A0"
    Public Const InterfaceId As String = "2D99BA73-2927-4940-BFBB-E73D440C9EB2"
    Public Const EventsId As String = "8DFD9D7F-FB42-4D87-B843-2011930BE07A"
#End Region

#Region "Properties"

    ''' <summary>
    ''' Every setting lives in a private backing field, and the field's initializer is its
    ''' default. A new Settings instance starts with these values until callers overwrite them
    ''' through the properties. The constructor only adds the title block path on top of them.
    ''' </summary>
    Private mvarApplication As String = "Hydraulic"

    ''' <summary>
    ''' Three balloon shapes are kept apart: the general one, the subsystem one and the
    ''' accessory one. They are read and written through BalloonType, SubSystemBalloonType and
    ''' AccessoryBalloonType, and changing one never touches the others.
    ''' </summary>
    Private mvarBalloonType As EnumBalloonType = EnumBalloonType.kCircle

    Private mvarsubSystemBalloonType As EnumBalloonType = EnumBalloonType.kHexagon
    Private mvarAccessoryBalloonType As EnumBalloonType = EnumBalloonType.kCircle

    ''' <summary>
    ''' EnumNamingStyle numbers its members from 0, so kOptionSequential is both this default
    ''' and the enum's zero value.
    ''' </summary>
    Private mvarNameingStyle As EnumNamingStyle = EnumNamingStyle.kOptionSequential

    Private mvarSolinoidNameingStyle As EnumSolenoidNamingStyle = EnumSolenoidNamingStyle.kus

    ''' <summary>
    ''' EnumNamingPreference numbers from 1, so its zero value is not a named member. This
    ''' initializer keeps the field on kLeftToRight instead of that zero value.
    ''' </summary>
    Private mvarNamingPreference As EnumNamingPreference = EnumNamingPreference.kLeftToRight

    Private mvarJumperRadius As Double = 0.1

    Private mvarAlignTextHorizentally As Boolean = False

    Private mvarConnectorSize As Double = 0.1

    Private mvarConnectionPoint As EnumConnectionPoint = EnumConnectionPoint.kOff

    Private mvarShowDesignNote As Boolean = True

    Private mvarJumperOnIntersection As Boolean = True

    ''' <summary>
    ''' Stored as a plain Integer rather than a Boolean and returned unchanged by
    ''' IsManualConnection. Nothing here limits it to 0 or 1.
    ''' </summary>
    Private mvarManualConnection As Integer = 0

    ''' <summary>
    ''' The port symbol is free text, "Circle" by default, and is not stored as
    ''' EnumExternalPortSymbol.
    ''' </summary>
    Private mvarPortSymbol As String = "Circle"

    Private mvarPortAlignment As Boolean = True

    Private mvarPortBalloon As Boolean = False

    ''' <summary>
    ''' The three accessory display flags are independent booleans. Only DisplayAccessoryItemID
    ''' starts on, and nothing here prevents all three from being set together.
    ''' </summary>
    Private mvarDispAccessoryITemID As Boolean = True

    Private mvarDisplayItemIDAsNo1 As Boolean = False

    Private mvarDispAccessoryItemIDAsPerComp As Boolean = False

    ''' <summary>
    ''' The field holds an EnumItemIDCount, not a Boolean. It is read and written through
    ''' AccessoryItemIDCount and defaults to kNumeric, the member with value 1.
    ''' </summary>
    Private mvarIsAccessoryItemIDNumeric As EnumItemIDCount = EnumItemIDCount.kNumeric

    ''' <summary>
    ''' Has no initializer, so DefaultPortType returns Nothing until a caller sets it.
    ''' </summary>
    Private mvarDefaultPortType As String

    Private mvarEnvelopeLineColor As Integer = 16711935

    Private mvarEnvelopeLineWeight As Double = 0.05

    Private mvarEnvelopeLineType As String = "HIDDEN"

    Private mvarEnvelopeLineScale As Double = 1.0

    ''' <summary>
    ''' The integer literal 0 is implicitly converted to the string "0" at initialization, so
    ''' EnvelopeLineLayer starts as "0".
    ''' </summary>
    Private mvarEnvelopeLayer As String = 0

    Private mvarCommandLine As Boolean = False

    Private mvarPropertyManagerLoadBehavior As Boolean = True

    Private mvarExplorerLoadBehavior As Boolean = True

    ''' <summary>
    ''' Each size or distance is kept twice, once in inches (IN) and once in millimetres (MM).
    ''' The two fields of a pair are independent and nothing converts one into the other. The
    ''' unit-aware properties below pick one field of the pair by DrawingUnit. For example,
    ''' item-number text size is 0.13 while the unit is imperial and 3.0 once it is metric.
    ''' </summary>
    Private mvarItemNoTextSizeIN As Double = 0.13

    Private mvarItemNoTextSizeMM As Double = 3.0

    Private mvarDisplayTextSizeIN As Double = 0.13

    Private mvarDisplayTextSizeMM As Double = 3.0

    Private mvarListTextSizeIN As Double = 0.13

    Private mvarListTextSizeMM As Double = 3.0

    Private mvarJumperRadiusIN As Double = 0.03

    Private mvarJumperRadiusMM As Double = 1.0

    Private mvarConnectorSizeIN As Double = 0.03

    Private mvarConnectorSizeMM As Double = 1.0

    ''' <summary>
    ''' Plain integers exposed unchanged through PressureLineVelocity and ReturnLineVelocity. No
    ''' unit or range is enforced here.
    ''' </summary>
    Private mvarPressureLineVelocity As Integer = 15

    Private mvarReturnLineVelocity As Integer = 10

    ''' <summary>
    ''' Empty by default and accessed through PartListTemplatePath1. The starting row and column
    ''' that follow both begin at 1.
    ''' </summary>
    Private mvarPartListTemplatePath As String = String.Empty

    Private mvarPartListStartignRowsNo As Integer = 1
    Private mvarPartListStartignColsNo As Integer = 1

    Private mvarDisplayDualUnit As Boolean = False

    ''' <summary>
    ''' Imperial by default, so every unit-aware property starts on the inch fields. This one
    ''' field decides which side of each IN/MM pair is used by JumperRadius, ConnectorSize, the
    ''' text sizes and the port and connection distances.
    ''' </summary>
    Private mvarDrawingUnit As EnumUnitType = EnumUnitType.kImperial
    Private mvarItemIDSeparator As EnumItemIDSeparator = EnumItemIDSeparator.kDash
    ''' <summary>
    ''' This field is exposed through the ChangeSymbolColor property, not through a property
    ''' named for monochrome.
    ''' </summary>
    Private mvarMonochromeSymbols As Boolean = False
    Private mvarShowPortConfigDialouge As Boolean = True

    ''' <summary>
    ''' Assigning the integer literal 1 to a String field converts it implicitly, so the
    ''' component item ID start value is "1". The hose counterpart starts at "H1" and carries
    ''' the prefix "H".
    ''' </summary>
    Private mvarCompItemIDStartWith As String = 1
    Private mvarCompGroupIdenticalItems As Boolean = False
    Private mvarCompItemIDSeparator As EnumItemIDSeparator = EnumItemIDSeparator.kDash

    Private mvarCompItemIDCount As EnumItemIDCount = EnumItemIDCount.kNumeric

    ''' <summary>
    ''' Hose numbering mirrors the component settings (start value, grouping, separator, count
    ''' style) but in separate fields. Changing a component setting leaves its hose counterpart
    ''' as it was. Whether hose IDs follow the component settings is only recorded in this flag.
    ''' </summary>
    Private mvarHoseIDSameAsComponent As Boolean = True
    Private mvarHoseItemIDStartWith As String = "H1"
    Private mvarHoseGroupIdenticalItems As Boolean = False
    Private mvarHoseItemIDSeparator As EnumItemIDSeparator = EnumItemIDSeparator.kDash
    Private mvarHoseItemIDCount As EnumItemIDCount = EnumItemIDCount.kNumeric
    Private mvarHoseItemPrefix As String = "H"

    ''' <summary>
    ''' The port and connection distances start at 0.315 for inches and 8.0 for millimetres. Each
    ''' pair is two separately stored values, not one value and its conversion.
    ''' </summary>
    Private mvarPortDistanceIN As Double = 0.315
    Private mvarPortDistanceMM As Double = 8.0

    Private mvarGaugePortPrefix As String = "G"

    Private mvarGaugePortType As String = "SAE O-ring"

    ''' <summary>
    ''' The default port shape and the gauge open shape start with the same name, while the
    ''' gauge close shape starts with a different one. All three are separate fields, so editing
    ''' one leaves the other two alone.
    ''' </summary>
    Private mvarDefaultPortShapeName As String = "00148Circle"

    Private mvarGaugeOpenShapeName As String = "00148Circle"
    Private mvarGaugeCloseShapeName As String = "00148Circle1"

    Private mvarGaugePortSize As String = "#4 SAE"

    Private mvarConnectionDistanceIN As Double = 0.315
    Private mvarConnectionDistanceMM As Double = 8.0

    ''' <summary>
    ''' These four layout flags are plain booleans returned unchanged by their properties.
    ''' ManifoldSelction is the only one that starts off besides AutoInsert.
    ''' </summary>
    Private mvarManifoldSelection As Boolean = False

    Private mvarCircuitType As Boolean = True

    Private mvarGridSquare As Boolean = True

    Private mvarAutoInsert As Boolean = False


    Private mvarDisplayAssemblyID As Boolean = False

    ''' <summary>
    ''' The title block and border names are fixed defaults. The title block folder is empty
    ''' here and is filled in by the constructor from the current culture.
    ''' </summary>
    Private mvarTitleBlockName As String = "HyDraw Title Block"

    Private mvarTitleBoderName As String = "HyDraw Border"

    Private mvarTitleBlockPath As String = String.Empty

    ''' <summary>
    ''' Neither title size field has an initializer, so both properties return Nothing until
    ''' set.
    ''' </summary>
    Private mvarTitleMMSize As String

    Private mvarTitleInchSize As String

    ''' <summary>
    ''' The orifice disc shape names default to drawing file names. They are exposed as
    ''' OrificeDiscShapeName and OrificePortDiscShapeName.
    ''' </summary>
    Private mvarOrificeDisk As String = "OrificeDisc.dwg"

    Private mvarPortOrificeDisk As String = "PortOrificeDisc.dwg"

    ''' <summary>
    ''' A free string, "Hydraulic" by default. It is not tied to EnumApplicationType.
    ''' </summary>
    Public Property Application As String
        Get
            Return mvarApplication
        End Get
        Set(value As String)
            mvarApplication = value
        End Set
    End Property

    Public Property BalloonType As EnumBalloonType
        Get
            Return mvarBalloonType
        End Get
        Set(value As EnumBalloonType)
            mvarBalloonType = value
        End Set
    End Property

    Public Property NamingStyle As EnumNamingStyle
        Get
            Return mvarNameingStyle
        End Get
        Set(value As EnumNamingStyle)
            mvarNameingStyle = value
        End Set
    End Property

    Public Property SolinoidNamingStyle As EnumSolenoidNamingStyle
        Get
            Return mvarSolinoidNameingStyle
        End Get
        Set(value As EnumSolenoidNamingStyle)
            mvarSolinoidNameingStyle = value
        End Set
    End Property

    Public Property NamingPreference As EnumNamingPreference
        Get
            Return mvarNamingPreference
        End Get
        Set(value As EnumNamingPreference)
            mvarNamingPreference = value
        End Set
    End Property

    ''' <summary>
    ''' Reads and writes whichever radius matches DrawingUnit: kImperial uses mvarJumperRadiusIN
    ''' and any other unit uses mvarJumperRadiusMM. With the defaults, imperial returns 0.03.
    ''' After DrawingUnit becomes kMetric the same property returns 1.0, with no conversion.
    ''' </summary>
    Public Property JumperRadius As Double
        Get
            If Me.mvarDrawingUnit = EnumUnitType.kImperial Then
                Return mvarJumperRadiusIN
            Else
                Return mvarJumperRadiusMM
            End If

        End Get
        Set(value As Double)

            ' The setter branches on the current unit, so DrawingUnit must be set before the
            ' value. For example, writing 2.0 while still imperial stores it in the inch field
            ' and leaves the millimetre radius at its old value.
            If Me.mvarDrawingUnit = EnumUnitType.kImperial Then
                mvarJumperRadiusIN = value
            Else
                mvarJumperRadiusMM = value
            End If

        End Set
    End Property

    Public Property AlignTextHorizontly As Boolean
        Get
            Return mvarAlignTextHorizentally
        End Get
        Set(value As Boolean)
            mvarAlignTextHorizentally = value
        End Set
    End Property

    ''' <summary>
    ''' Uses the same unit switch as JumperRadius. The getter and setter route to
    ''' mvarConnectorSizeIN under kImperial and to mvarConnectorSizeMM otherwise, so a written
    ''' value lands in the field of whichever unit is current at that moment.
    ''' </summary>
    Public Property ConnectorSize As Double
        Get
            If Me.mvarDrawingUnit = EnumUnitType.kImperial Then
                Return mvarConnectorSizeIN
            Else
                Return mvarConnectorSizeMM
            End If
        End Get
        Set(value As Double)

            If Me.mvarDrawingUnit = EnumUnitType.kImperial Then
                mvarConnectorSizeIN = value
            Else
                mvarConnectorSizeMM = value
            End If

        End Set
    End Property

    Public Property ConnectionPoint As EnumConnectionPoint
        Get
            Return mvarConnectionPoint
        End Get
        Set(value As EnumConnectionPoint)
            mvarConnectionPoint = value
        End Set
    End Property

    Public Property ShowDesignNote As Boolean
        Get
            Return mvarShowDesignNote
        End Get
        Set(value As Boolean)
            mvarShowDesignNote = value
        End Set
    End Property

    Public Property JumperOnIntersection As Boolean
        Get
            Return mvarJumperOnIntersection
        End Get
        Set(value As Boolean)
            mvarJumperOnIntersection = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the raw Integer, including any value other than 0 or 1 that was stored.
    ''' </summary>
    Public Property IsManualConnection As Integer
        Get
            Return mvarManualConnection
        End Get
        Set(value As Integer)
            mvarManualConnection = value
        End Set
    End Property

    Public Property PortSymbol As String
        Get
            Return mvarPortSymbol
        End Get
        Set(value As String)
            mvarPortSymbol = value
        End Set
    End Property

    Public Property PortAlignment As Boolean
        Get
            Return mvarPortAlignment
        End Get
        Set(value As Boolean)
            mvarPortAlignment = value
        End Set
    End Property

    ''' <summary>
    ''' Reads and writes the monochrome-symbols field, so True here means that field is True.
    ''' </summary>
    Public Property ChangeSymbolColor As Boolean
        Get
            Return mvarMonochromeSymbols
        End Get
        Set(value As Boolean)
            mvarMonochromeSymbols = value
        End Set
    End Property

    Public Property Portballoon As Boolean
        Get
            Return mvarPortBalloon
        End Get
        Set(value As Boolean)
            mvarPortBalloon = value
        End Set
    End Property

    Public Property DefaultPortType As String
        Get
            Return mvarDefaultPortType
        End Get
        Set(value As String)
            mvarDefaultPortType = value
        End Set
    End Property

    Public Property EnvelopeLineColor As Integer
        Get
            Return mvarEnvelopeLineColor
        End Get
        Set(value As Integer)
            mvarEnvelopeLineColor = value
        End Set
    End Property

    Public Property EnvelopeLineWeight As Double
        Get
            Return mvarEnvelopeLineWeight
        End Get
        Set(value As Double)
            mvarEnvelopeLineWeight = value
        End Set
    End Property

    Public Property EnvelopeLineType As String
        Get
            Return mvarEnvelopeLineType
        End Get
        Set(value As String)
            mvarEnvelopeLineType = value
        End Set
    End Property

    Public Property EnvelopeLineTypeScale As Double
        Get
            Return mvarEnvelopeLineScale
        End Get
        Set(value As Double)
            mvarEnvelopeLineScale = value
        End Set
    End Property

    Public Property EnvelopeLineLayer As String
        Get
            Return mvarEnvelopeLayer
        End Get
        Set(value As String)
            mvarEnvelopeLayer = value
        End Set
    End Property

    Public Property UseCommandLine As Boolean
        Get
            Return mvarCommandLine
        End Get
        Set(value As Boolean)
            mvarCommandLine = value
        End Set
    End Property

    Public Property PropertyManagerLoadAtStartup As Boolean
        Get
            Return mvarPropertyManagerLoadBehavior
        End Get
        Set(value As Boolean)
            mvarPropertyManagerLoadBehavior = value
        End Set
    End Property

    Public Property ManifoldSelction As Boolean
        Get
            Return mvarManifoldSelection
        End Get
        Set(value As Boolean)
            mvarManifoldSelection = value
        End Set
    End Property

    Public Property CircuitType As Boolean
        Get
            Return mvarCircuitType
        End Get
        Set(value As Boolean)
            mvarCircuitType = value
        End Set
    End Property

    Public Property GridSquare As Boolean
        Get
            Return mvarGridSquare
        End Get
        Set(value As Boolean)
            mvarGridSquare = value
        End Set
    End Property

    Public Property AutoInsert As Boolean
        Get
            Return mvarAutoInsert
        End Get
        Set(value As Boolean)
            mvarAutoInsert = value
        End Set
    End Property

    Public Property ExplorerLoadAtStartup As Boolean
        Get
            Return mvarExplorerLoadBehavior
        End Get
        Set(value As Boolean)
            mvarExplorerLoadBehavior = value
        End Set
    End Property

    ''' <summary>
    ''' These IN and MM properties reach each field of a pair directly, whatever DrawingUnit is,
    ''' so both units can be edited at once. ItemIDTextSize, DisplayTextSize and ListTextSize
    ''' are read-only, so these are the only way to change the text sizes.
    ''' </summary>
    Public Property ItemNoTextSizeIN As Double
        Get
            Return mvarItemNoTextSizeIN
        End Get
        Set(value As Double)
            mvarItemNoTextSizeIN = value
        End Set
    End Property

    Public Property ItemNoTextSizeMM As Double
        Get
            Return mvarItemNoTextSizeMM
        End Get
        Set(value As Double)
            mvarItemNoTextSizeMM = value
        End Set
    End Property

    Public Property DisplayTextSizeMM As Double
        Get
            Return mvarDisplayTextSizeMM
        End Get
        Set(value As Double)
            mvarDisplayTextSizeMM = value
        End Set
    End Property

    Public Property DisplayTextSizeIN As Double
        Get
            Return mvarDisplayTextSizeIN
        End Get
        Set(value As Double)
            mvarDisplayTextSizeIN = value
        End Set
    End Property


    Public Property ListTextSizeMM As Double
        Get
            Return mvarListTextSizeMM
        End Get
        Set(value As Double)
            mvarListTextSizeMM = value
        End Set
    End Property

    Public Property ListTextSizeIN As Double
        Get
            Return mvarListTextSizeIN
        End Get
        Set(value As Double)
            mvarListTextSizeIN = value
        End Set
    End Property

    ''' <summary>
    ''' Gives raw access to the port and connection distances in each unit. PortDistance and
    ''' ConnectionDistance below are read-only and choose between these fields by DrawingUnit.
    ''' </summary>
    Public Property PortDistanceMM As Double
        Get
            Return mvarPortDistanceMM
        End Get
        Set(value As Double)
            mvarPortDistanceMM = value
        End Set
    End Property

    Public Property GaugePortType As String
        Get
            Return mvarGaugePortType
        End Get
        Set(value As String)
            mvarGaugePortType = value
        End Set
    End Property

    Public Property GaugePortSize As String
        Get
            Return mvarGaugePortSize
        End Get
        Set(value As String)
            mvarGaugePortSize = value
        End Set
    End Property

    Public Property GaugeOpenPortShapeName As String
        Get
            Return mvarGaugeOpenShapeName
        End Get
        Set(value As String)
            mvarGaugeOpenShapeName = value
        End Set
    End Property

    Public Property DefaultPortShapeName As String
        Get
            Return mvarDefaultPortShapeName
        End Get
        Set(value As String)
            mvarDefaultPortShapeName = value
        End Set
    End Property

    Public Property GaugeClosePortShapeName As String
        Get
            Return mvarGaugeCloseShapeName
        End Get
        Set(value As String)
            mvarGaugeCloseShapeName = value
        End Set
    End Property

    Public Property GaugePortPrefix As String
        Get
            Return mvarGaugePortPrefix
        End Get
        Set(value As String)
            mvarGaugePortPrefix = value
        End Set
    End Property

    Public Property PortDistanceIN As Double
        Get
            Return mvarPortDistanceIN
        End Get
        Set(value As Double)
            mvarPortDistanceIN = value
        End Set
    End Property

    Public Property ConnectionDistanceMM As Double
        Get
            Return mvarConnectionDistanceMM
        End Get
        Set(value As Double)
            mvarConnectionDistanceMM = value
        End Set
    End Property

    Public Property ConnectionDistanceIN As Double
        Get
            Return mvarConnectionDistanceIN
        End Get
        Set(value As Double)
            mvarConnectionDistanceIN = value
        End Set
    End Property

    ''' <summary>
    ''' Gives direct access to both jumper radius fields without consulting DrawingUnit. These
    ''' properties are the way to change the value for the unit that is not current.
    ''' </summary>
    Public Property JumperRadiusIN As Double
        Get
            Return mvarJumperRadiusIN
        End Get
        Set(value As Double)
            mvarJumperRadiusIN = value
        End Set
    End Property

    Public Property JumperRadiusMM As Double
        Get
            Return mvarJumperRadiusMM
        End Get
        Set(value As Double)
            mvarJumperRadiusMM = value
        End Set
    End Property

    Public Property ConnectorSizeIN As Double
        Get
            Return mvarConnectorSizeIN
        End Get
        Set(value As Double)
            mvarConnectorSizeIN = value
        End Set
    End Property

    Public Property ConnectorSizeMM As Double
        Get
            Return mvarConnectorSizeMM
        End Get
        Set(value As Double)
            mvarConnectorSizeMM = value
        End Set
    End Property

    Public Property ItemIDSeparator As EnumItemIDSeparator
        Get
            Return mvarItemIDSeparator
        End Get
        Set(value As EnumItemIDSeparator)
            mvarItemIDSeparator = value
        End Set
    End Property

    ''' <summary>
    ''' Changing the unit only flips which field of each IN/MM pair the unit-aware properties
    ''' use. Stored values are neither converted nor copied across, so switching from imperial
    ''' to metric and back returns the same numbers.
    ''' </summary>
    Public Property DrawingUnit As EnumUnitType
        Get
            Return mvarDrawingUnit
        End Get
        Set(value As EnumUnitType)
            mvarDrawingUnit = value
        End Set
    End Property

    Public Property DisplayAccessoryItemID As Boolean
        Get
            Return mvarDispAccessoryITemID
        End Get
        Set(value As Boolean)
            mvarDispAccessoryITemID = value
        End Set
    End Property

    Public Property DisplayItemIDAsNo1 As Boolean
        Get
            Return mvarDisplayItemIDAsNo1
        End Get
        Set(value As Boolean)
            mvarDisplayItemIDAsNo1 = value
        End Set
    End Property

    Public Property DisplayAccessoryItemIDAsPerComponent As Boolean
        Get
            Return mvarDispAccessoryItemIDAsPerComp
        End Get
        Set(value As Boolean)
            mvarDispAccessoryItemIDAsPerComp = value
        End Set
    End Property

    Public Property AccessoryItemIDCount As EnumItemIDCount
        Get
            Return mvarIsAccessoryItemIDNumeric
        End Get
        Set(value As EnumItemIDCount)
            mvarIsAccessoryItemIDNumeric = value
        End Set
    End Property

    ''' <summary>
    ''' Read-only: kImperial returns the inch display size and anything else returns the
    ''' millimetre size. To change it, write DisplayTextSizeIN or DisplayTextSizeMM.
    ''' </summary>
    Public ReadOnly Property DisplayTextSize As Double
        Get
            If Me.mvarDrawingUnit = EnumUnitType.kImperial Then
                Return mvarDisplayTextSizeIN
            Else
                Return mvarDisplayTextSizeMM
            End If
        End Get
    End Property

    ''' <summary>
    ''' The &amp; operator turns the Double into text using the current culture's number format
    ''' before appending the unit. With the defaults this gives "0.13 in" under an English
    ''' culture and "0,13 in" under an Italian one. The result is therefore display text and
    ''' will not parse back reliably under a fixed culture.
    ''' </summary>
    Public ReadOnly Property DisplayTextSizeWithUnitString As String
        Get
            If Me.mvarDrawingUnit = EnumUnitType.kImperial Then
                Return mvarDisplayTextSizeIN & " in"
            Else
                Return mvarDisplayTextSizeMM & " mm"
            End If
        End Get
    End Property

    Public ReadOnly Property ListTextSize As Double
        Get
            If Me.mvarDrawingUnit = EnumUnitType.kImperial Then
                Return mvarListTextSizeIN
            Else
                Return mvarListTextSizeMM
            End If
        End Get
    End Property

    ''' <summary>
    ''' Builds the same kind of culture-formatted text as the display size string, here from the
    ''' list text size pair.
    ''' </summary>
    Public ReadOnly Property ListTextSizeWithUnitString As String
        Get
            If Me.mvarDrawingUnit = EnumUnitType.kImperial Then
                Return Me.mvarListTextSizeIN & " in"
            Else
                Return Me.mvarListTextSizeMM & " mm"
            End If
        End Get
    End Property

    ''' <summary>
    ''' Returns 0.13 under imperial and 3.0 under metric with the defaults. The backing fields
    ''' are the ItemNoTextSize pair.
    ''' </summary>
    Public ReadOnly Property ItemIDTextSize As Double
        Get
            If Me.mvarDrawingUnit = EnumUnitType.kImperial Then
                Return mvarItemNoTextSizeIN
            Else
                Return mvarItemNoTextSizeMM
            End If
        End Get
    End Property

    Public ReadOnly Property ItemIDTextSizeWithUnitString As String
        Get
            If Me.mvarDrawingUnit = EnumUnitType.kImperial Then
                Return mvarItemNoTextSizeIN & " in"
            Else
                Return mvarItemNoTextSizeMM & " mm"
            End If
        End Get
    End Property

    ''' <summary>
    ''' Selects between the two stored port distances by unit; with the defaults that is 0.315
    ''' for imperial and 8.0 for metric.
    ''' </summary>
    Public ReadOnly Property PortDistance As Double
        Get
            If Me.mvarDrawingUnit = EnumUnitType.kImperial Then
                Return mvarPortDistanceIN
            Else
                Return mvarPortDistanceMM
            End If
        End Get
    End Property

    Public ReadOnly Property PortDistanceWithUnitString As String
        Get
            If Me.mvarDrawingUnit = EnumUnitType.kImperial Then
                Return mvarPortDistanceIN & " in"
            Else
                Return mvarPortDistanceMM & " mm"
            End If
        End Get
    End Property

    ''' <summary>
    ''' Uses the same unit switch as PortDistance, applied to the connection distance pair.
    ''' </summary>
    Public ReadOnly Property ConnectionDistance As Double
        Get
            If Me.mvarDrawingUnit = EnumUnitType.kImperial Then
                Return mvarConnectionDistanceIN
            Else
                Return mvarConnectionDistanceMM
            End If
        End Get
    End Property

    Public ReadOnly Property ConnectionDistanceWithUnitString As String
        Get
            If Me.mvarDrawingUnit = EnumUnitType.kImperial Then
                Return mvarConnectionDistanceIN & " in"
            Else
                Return mvarConnectionDistanceMM & " mm"
            End If
        End Get
    End Property

    Public Property ShowPortConfigDialouge As Boolean
        Get
            Return mvarShowPortConfigDialouge
        End Get
        Set(value As Boolean)
            mvarShowPortConfigDialouge = value
        End Set
    End Property

    ''' <summary>
    ''' The returned text starts with a space so it can be appended straight after a number, as
    ''' the WithUnitString properties do with their own literals.
    ''' </summary>
    Public ReadOnly Property UnitString() As String
        Get
            If Me.mvarDrawingUnit = EnumUnitType.kImperial Then
                Return " in"
            Else
                Return " mm"
            End If

        End Get
    End Property

    ''' <summary>
    ''' Maps the drawing unit onto the separate UnitLength enum: kImperial gives kINCH (1) and
    ''' every other unit gives kMM (2).
    ''' </summary>
    Public ReadOnly Property GetUnitLength As UnitLength
        Get
            If Me.mvarDrawingUnit = EnumUnitType.kImperial Then
                Return UnitLength.kINCH
            Else
                Return UnitLength.kMM
            End If
        End Get
    End Property

    ''' <summary>
    ''' Always returns the same fixed data file name. There is no setter and no backing field.
    ''' </summary>
    Public ReadOnly Property LibraryName() As String
        Get
            Return "HyDrawData.mdb"
        End Get
    End Property

    Public Property PressureLineVelocity As Integer
        Get
            Return mvarPressureLineVelocity
        End Get
        Set(value As Integer)
            mvarPressureLineVelocity = value
        End Set
    End Property

    Public Property ReturnLineVelocity As Integer
        Get
            Return mvarReturnLineVelocity
        End Get
        Set(value As Integer)
            mvarReturnLineVelocity = value
        End Set
    End Property

    ''' <summary>
    ''' These three public property names end in 1, which is what COM clients and callers bind
    ''' to, while their backing fields do not.
    ''' </summary>
    Public Property PartListTemplatePath1 As String
        Get
            Return mvarPartListTemplatePath
        End Get
        Set(value As String)
            mvarPartListTemplatePath = value
        End Set
    End Property

    Public Property PartListStartignRowsNo1 As Integer
        Get
            Return mvarPartListStartignRowsNo
        End Get
        Set(value As Integer)
            mvarPartListStartignRowsNo = value
        End Set
    End Property

    Public Property PartListStartignColsNo1 As Integer
        Get
            Return mvarPartListStartignColsNo
        End Get
        Set(value As Integer)
            mvarPartListStartignColsNo = value
        End Set
    End Property

    Public Property DisplayDualUnit As Boolean
        Get
            Return mvarDisplayDualUnit
        End Get
        Set(value As Boolean)
            mvarDisplayDualUnit = value
        End Set
    End Property

    ''' <summary>
    ''' Sets the title block folder from the current culture. Only a culture named exactly
    ''' "it-IT" gets the Italian template subfolder; every other culture, including other
    ''' Italian variants such as "it-CH", gets the English one. Both paths sit under the current
    ''' user's local application data folder, so the result differs per Windows user.
    ''' </summary>
    Public Sub New()

        System.Windows.Forms.Control.CheckForIllegalCrossThreadCalls = False

        If CultureInfo.CurrentCulture.Name = "it-IT" Then
            mvarTitleBlockPath = Environment.GetFolderPath(System.Environment.SpecialFolder.LocalApplicationData) & "\VEST\HyDraw CAD 2018\R2018\ita\Template"
        Else
            mvarTitleBlockPath = Environment.GetFolderPath(System.Environment.SpecialFolder.LocalApplicationData) & "\VEST\HyDraw CAD 2018\R2018\enu\Template"
        End If

    End Sub

    ''' <summary>
    ''' Stored as text, so a start value such as "1" is kept exactly as written. Nothing here
    ''' checks it against ComponentItemIDCount.
    ''' </summary>
    Public Property CompItemIDStartWith As String
        Get
            Return mvarCompItemIDStartWith
        End Get
        Set(value As String)
            mvarCompItemIDStartWith = value
        End Set
    End Property

    Public Property CompGroupIdenticalItems As Boolean
        Get
            Return mvarCompGroupIdenticalItems
        End Get
        Set(value As Boolean)
            mvarCompGroupIdenticalItems = value
        End Set
    End Property

    Public Property ComponentItemIDSeparator As EnumItemIDSeparator
        Get
            Return mvarCompItemIDSeparator
        End Get
        Set(value As EnumItemIDSeparator)
            mvarCompItemIDSeparator = value
        End Set
    End Property

    Public Property ComponentItemIDCount As EnumItemIDCount
        Get
            Return mvarCompItemIDCount
        End Get
        Set(value As EnumItemIDCount)
            mvarCompItemIDCount = value
        End Set
    End Property

    ''' <summary>
    ''' Only stores the flag. The hose numbering fields below keep their own values whether it
    ''' is True or False.
    ''' </summary>
    Public Property HoseItemIDSameAsComponent As Boolean
        Get
            Return mvarHoseIDSameAsComponent
        End Get
        Set(value As Boolean)
            mvarHoseIDSameAsComponent = value
        End Set
    End Property

    Public Property HoseItemIDStartWith As String
        Get
            Return mvarHoseItemIDStartWith
        End Get
        Set(value As String)
            mvarHoseItemIDStartWith = value
        End Set
    End Property

    Public Property HoseGroupIdenticalItems As Boolean
        Get
            Return mvarHoseGroupIdenticalItems
        End Get
        Set(value As Boolean)
            mvarHoseGroupIdenticalItems = value
        End Set
    End Property

    Public Property HoseItemIDSeparator As EnumItemIDSeparator
        Get
            Return mvarHoseItemIDSeparator
        End Get
        Set(value As EnumItemIDSeparator)
            mvarHoseItemIDSeparator = value
        End Set
    End Property

    Public Property HoseItemIDCount As EnumItemIDCount
        Get
            Return mvarHoseItemIDCount
        End Get
        Set(value As EnumItemIDCount)
            mvarHoseItemIDCount = value
        End Set
    End Property

    Public Property HoseItemIDPrefix As String
        Get
            Return mvarHoseItemPrefix
        End Get
        Set(value As String)
            mvarHoseItemPrefix = value
        End Set
    End Property

    Public Property TitleBlockName As String
        Get
            Return mvarTitleBlockName
        End Get
        Set(value As String)
            mvarTitleBlockName = value
        End Set
    End Property

    Public Property TitleBoderName As String
        Get
            Return mvarTitleBoderName
        End Get
        Set(value As String)
            mvarTitleBoderName = value
        End Set
    End Property

    ''' <summary>
    ''' Has no default and returns Nothing until set, as does TitleMMSize.
    ''' </summary>
    Public Property TitleInchSize As String
        Get
            Return mvarTitleInchSize
        End Get
        Set(value As String)
            mvarTitleInchSize = value
        End Set
    End Property

    Public Property TitleMMSize As String
        Get
            Return mvarTitleMMSize
        End Get
        Set(value As String)
            mvarTitleMMSize = value
        End Set
    End Property

    ''' <summary>
    ''' Writing this replaces the culture-based folder chosen in the constructor, so it only
    ''' takes effect when set after construction.
    ''' </summary>
    Public Property TitleBlockPath As String
        Get
            Return mvarTitleBlockPath
        End Get
        Set(value As String)
            mvarTitleBlockPath = value
        End Set
    End Property

    Public Property DisplayAssemblyID As Boolean
        Get
            Return mvarDisplayAssemblyID
        End Get
        Set(value As Boolean)
            mvarDisplayAssemblyID = value
        End Set
    End Property

    Public Property OrificePortDiscShapeName As String
        Get
            Return mvarPortOrificeDisk
        End Get
        Set(value As String)
            mvarPortOrificeDisk = value
        End Set
    End Property

    Public Property OrificeDiscShapeName As String
        Get
            Return mvarOrificeDisk
        End Get
        Set(value As String)
            mvarOrificeDisk = value
        End Set
    End Property

    ''' <summary>
    ''' Defaults to a hexagon, unlike the general and accessory balloons, which start as
    ''' circles.
    ''' </summary>
    Public Property SubSystemBalloonType As EnumBalloonType
        Get
            Return mvarsubSystemBalloonType
        End Get
        Set(value As EnumBalloonType)
            mvarsubSystemBalloonType = value
        End Set
    End Property

    Public Property AccessoryBalloonType As EnumBalloonType
        Get
            Return mvarAccessoryBalloonType
        End Get
        Set(value As EnumBalloonType)
            mvarAccessoryBalloonType = value
        End Set
    End Property


#End Region

#Region "Enumerators"


    ''' <summary>
    ''' Values start at 1, so this enum's zero value is not a named member.
    ''' </summary>
    Public Enum EnumApplicationType As Integer
        kHyDraulics = 1
        kPneumatics
        kElectricals
    End Enum
    ''' <summary>
    ''' Members number from 1 in the order listed. Inserting a member in the middle shifts the
    ''' value of every later member, so any integer already held for those members would then
    ''' name a different one.
    ''' </summary>
    Public Enum CompType As Integer
        kPressureControl = 1
        kDirectionControl
        kSlipInCartridge
        kFlowControl
        kCheckValve
        kPOCheck
        kCounterBalance
        kPump
        kHydraulicMotor
        kOrificePlug
        kPort
        kCylinder
        kFilter
        kAccumulator
        kGauge
        kPressurSwitch
        kPrimeMover
        kMisc
    End Enum
    ''' <summary>
    ''' EnumDrawingLengthUnit and UnitLength both map inch to 1 and millimetre to 2.
    ''' GetUnitLength returns the UnitLength form.
    ''' </summary>
    Public Enum EnumDrawingLengthUnit As Integer
        kInch = 1
        kMm
    End Enum
    Public Enum UnitLength As Integer
        kINCH = 1
        kMM
    End Enum

    ''' <summary>
    ''' Each of these unit pairs gives 1 to the imperial unit and 2 to the metric one.
    ''' </summary>
    Public Enum UnitPressure As Integer
        kPSI = 1
        kbar
    End Enum

    Public Enum UnitFlow As Integer
        kGPM = 1
        kLPM
    End Enum

    Public Enum UnitTTorque As Integer
        kLBFT = 1
        kNM
    End Enum

    ''' <summary>
    ''' kCircle is 1 and kNone is 6. The balloon fields default to kCircle or to kHexagon, which
    ''' is 5.
    ''' </summary>
    Public Enum EnumBalloonType As Integer
        kCircle = 1
        kOval
        kRectangle
        kRoundedRectangle
        kHexagon
        kNone
    End Enum
    Public Enum EnumConnectorSize As Integer
        kSmall = 0
        kMedium = 0
        kLarge = 0
    End Enum
    ''' <summary>
    ''' Numbers from 0, so kus is both the default field value and the enum's zero value.
    ''' </summary>
    Public Enum EnumSolenoidNamingStyle As Integer
        kus
        kEurope
    End Enum
    Public Enum EnumNamingStyle As Integer
        kOptionSequential
        kISOStyle
        kOption0
        kOption1
        kOption2
        kOption3
    End Enum

    Public Enum EnumNamingPreference As Integer
        kLeftToRight = 1
        kRightToLeft
        kTopToBottom
        kBottomToTop
    End Enum

    ''' <summary>
    ''' kNone is 0, kDot is 1 and kDash is 2. Every separator field in this class defaults to
    ''' kDash.
    ''' </summary>
    Public Enum EnumItemIDSeparator As Integer
        kNone
        kDot
        kDash
    End Enum

    ''' <summary>
    ''' kOff is 0, which is also the ConnectionPoint default.
    ''' </summary>
    Public Enum EnumConnectionPoint As Integer
        kOff
        kOn
    End Enum

    ''' <summary>
    ''' Separate from the PortSymbol setting, which is held as a plain string rather than as
    ''' this enum.
    ''' </summary>
    Public Enum EnumExternalPortSymbol As Integer
        kCircle = 1
        kOval
        kRectangle
        kSquare
        kDoubleLine
        kCustom
    End Enum

    ''' <summary>
    ''' kAlphabetic is 0, kNumeric is 1 and kNone is 2. All item-ID count fields here default to
    ''' kNumeric, and casting 0 to this enum yields kAlphabetic, not kNone.
    ''' </summary>
    Public Enum EnumItemIDCount As Integer
        kAlphabetic
        kNumeric
        kNone
    End Enum

    ''' <summary>
    ''' kMetric is 0 and kImperial is 1. Every unit-aware property tests only for kImperial, so
    ''' any other integer cast to this enum behaves as metric.
    ''' </summary>
    Public Enum EnumUnitType As Integer
        kMetric
        kImperial
    End Enum

#End Region


End Class

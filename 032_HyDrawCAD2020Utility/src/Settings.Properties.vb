Imports System.Globalization.CultureInfo
Imports System.Runtime.InteropServices.Marshal
Imports System.Runtime.InteropServices
Imports System.Drawing.Drawing2D
Imports System.Security.Permissions
Imports System.Windows.Forms

<ComClass(Settings.ClassId, Settings.InterfaceId, Settings.EventsId)>
Partial Public Class Settings

    ''' <summary>
    ''' These three GUIDs are passed to the ComClass attribute as the class, interface and events
    ''' identifiers that COM clients register against. Changing any of them makes the type a
    ''' different COM class to existing registrations.
    ''' </summary>
    Public Const ClassId As String = "32093C98-304B-4D4D-99AC-E31007AC99A0"
    Public Const InterfaceId As String = "2D99BA73-2927-4940-BFBB-E73D440C9EB2"
    Public Const EventsId As String = "8DFD9D7F-FB42-4D87-B843-2011930BE07A"

    ''' <summary>
    ''' Stored as free text rather than as EnumApplicationType, so the Application property accepts
    ''' and returns any string. The trailing comment names the enum members alongside it.
    ''' </summary>
    Dim mvarApplication As String = "Hydraulic" 'kHyDraulics, kPneumatics, kElectricals
    Dim mvarBalloonType As EnumBalloonType = EnumBalloonType.kCircle
    Dim mvarsubSystemBalloonType As EnumBalloonType = EnumBalloonType.kHexagon
    Dim mvarAccessoryBalloonType As EnumBalloonType = EnumBalloonType.kCircle
    Dim mvarHoseBalloonType As EnumBalloonType = EnumBalloonType.kRectangle
    ''' <summary>
    ''' Starts at kOption0 (value 2) rather than at the enum's zero member, kOptionSequential.
    ''' </summary>
    Dim mvarNameingStyle As EnumNamingStyle = EnumNamingStyle.kOption0
    Dim mvarSolinoidNameingStyle As EnumSolenoidNamingStyle = EnumSolenoidNamingStyle.kus
    Dim mvarNamingPreference As EnumNamingPreference = EnumNamingPreference.kLeftToRight
    Dim mvarJumperRadius As Double = 0.1
    Dim mvarAlignTextHorizentally As Boolean = False
    Dim mvarConnectorSize As Double = 0.1
    Dim mvarConnectionPoint As EnumConnectionPoint = EnumConnectionPoint.kOff
    Dim mvarShowDesignNote As Boolean = True
    Dim mvarJumperOnIntersection As Boolean = True
    ''' <summary>
    ''' An Integer rather than a Boolean. IsManualConnection passes any value through unchanged, and
    ''' the default is 0.
    ''' </summary>
    Dim mvarManualConnection As Integer = 0
    Dim mvarPortSymbol As String = "Circle"
    Dim mvarPortAlignment As Boolean = True
    Dim mvarPortBalloon As Boolean = False
    Dim mvarDispAccessoryITemID As Boolean = True
    Dim mvarDisplayItemIDAsNo1 As Boolean = False
    Dim mvarDispAccessoryItemIDAsPerComp As Boolean = False
    Dim mvarIsAccessoryItemIDNumeric As EnumItemIDCount = EnumItemIDCount.kNumeric
    ''' <summary>
    ''' No initializer, so DefaultPortType returns Nothing until a caller assigns it. The same
    ''' applies to mvarTitleMMSize and mvarTitleInchSize.
    ''' </summary>
    Dim mvarDefaultPortType As String
    Dim mvarEnvelopeLineColor As Integer = 16711935
    Dim mvarEnvelopeLineWeight As Double = 0.05
    Dim mvarEnvelopeLineType As String = "HIDDEN"
    Dim mvarEnvelopeLineScale As Double = 1
    ''' <summary>
    ''' The Integer literal 0 is implicitly converted, so the layer name starts as the string "0".
    ''' </summary>
    Dim mvarEnvelopeLayer As String = 0
    Dim mvarCommandLine As Boolean = False
    Dim mvarPropertyManagerLoadBehavior As Boolean = True
    Dim mvarExplorerLoadBehavior As Boolean = True
    ''' <summary>
    ''' Text sizes, jumper radii and connector sizes each keep separate inch and millimetre fields.
    ''' Nothing here converts one into the other; the unit-switched properties below simply pick
    ''' whichever field matches mvarDrawingUnit.
    ''' </summary>
    Dim mvarItemNoTextSizeIN As Double = 0.13
    Dim mvarItemNoTextSizeMM As Double = 3
    Dim mvarDisplayTextSizeIN As Double = 0.13
    Dim mvarDisplayTextSizeMM As Double = 3
    Dim mvarListTextSizeIN As Double = 0.13
    Dim mvarListTextSizeMM As Double = 3
    Dim mvarSolenoidTextSizeIN As Double = 0.13
    Dim mvarSolenoidTextSizeMM As Double = 3
    Dim mvarJumperRadiusIN As Double = 0.03
    Dim mvarJumperRadiusMM As Double = 1
    Dim mvarConnectorSizeIN As Double = 0.03
    Dim mvarConnectorSizeMM As Double = 1
    ''' <summary>
    ''' Plain integers with no unit field of their own; nothing in this class relates them to
    ''' DrawingUnit.
    ''' </summary>
    Dim mvarPressureLineVelocity As Integer = 15
    Dim mvarReturnLineVelocity As Integer = 10
    Dim mvarPartListTemplatePath As String = String.Empty
    ''' <summary>
    ''' Both part-list start indices default to 1 and are returned unchanged by
    ''' PartListStartignRowsNo1 and PartListStartignColsNo1. No range is enforced, so zero or
    ''' negative values are stored as given.
    ''' </summary>
    Dim mvarPartListStartignRowsNo As Integer = 1
    Dim mvarPartListStartignColsNo As Integer = 1
    Dim mvarDisplayDualUnit As Boolean = False
    ''' <summary>
    ''' Decides every IN/MM choice in this class. kImperial, the default, routes to the IN fields;
    ''' any other value, including kMetric or an out-of-range integer cast to this enum, routes to
    ''' the MM fields.
    ''' </summary>
    Dim mvarDrawingUnit As EnumUnitType = EnumUnitType.kImperial
    Dim mvarItemIDSeparator As EnumItemIDSeparator = EnumItemIDSeparator.kDash 'kNone,kDot,kDash
    Dim mvarMonochromeSymbols As Boolean = False
    Dim mvarShowPortConfigDialouge As Boolean = True
    ''' <summary>
    ''' As with mvarEnvelopeLayer, the Integer literal becomes the string "1". The hose counterpart
    ''' starts at "H1" instead.
    ''' </summary>
    Dim mvarCompItemIDStartWith As String = 1
    Dim mvarCompGroupIdenticalItems As Boolean = True
    Dim mvarCompItemIDSeparator As EnumItemIDSeparator = EnumItemIDSeparator.kDash
    Dim mvarCompItemIDCount As EnumItemIDCount = EnumItemIDCount.kNumeric
    Dim mvarHoseIDSameAsComponent As Boolean = True
    Dim mvarHoseItemIDStartWith As String = "H1"
    Dim mvarHoseGroupIdenticalItems As Boolean = False
    Dim mvarHoseItemIDSeparator As EnumItemIDSeparator = EnumItemIDSeparator.kDash
    Dim mvarHoseItemIDCount As EnumItemIDCount = EnumItemIDCount.kNumeric
    Dim mvarHoseItemPrefix As String = "H"
    ''' <summary>
    ''' Port and connection distances default to the same pair of numbers. The inch and millimetre
    ''' values are stored independently and are not derived from each other.
    ''' </summary>
    Dim mvarPortDistanceIN As Double = 3.15
    Dim mvarPortDistanceMM As Double = 8
    Dim mvarGaugePortPrefix As String = "G" 'PrintReportUtility
    Dim mvarGaugePortType As String = "SAE O-ring" 'Print Report utility
    ''' <summary>
    ''' The default port shape and the open gauge shape share one name; the closed gauge shape
    ''' differs only by its trailing character.
    ''' </summary>
    Dim mvarDefaultPortShapeName As String = "00148Circle" 'Print Report utility
    Dim mvarGaugeOpenShapeName As String = "00148Circle"
    Dim mvarGaugeCloseShapeName As String = "00148Circle1"
    Dim mvarGaugePortSize As String = "#4 SAE" 'PrintReportUtility
    Dim mvarConnectionDistanceIN As Double = 3.15
    Dim mvarConnectionDistanceMM As Double = 8
    Dim mvarManifoldSelection As Boolean = False
    Dim mvarCircuitType As Boolean = True
    Dim mvarGridSquare As Boolean = True
    Dim mvarAutoInsert As Boolean = False
    Dim mvarDisplayAssemblyID As Boolean = False
    Dim mvarTitleBlockName As String = "HyDraw Title Block"
    Dim mvarTitleBoderName As String = "HyDraw Border"
    ''' <summary>
    ''' Starts empty here, but the constructor always replaces it with a culture-dependent folder
    ''' before any caller can read it.
    ''' </summary>
    Dim mvarTitleBlockPath As String = String.Empty
    Dim mvarTitleMMSize As String
    Dim mvarTitleInchSize As String
    Dim mvarOrificeDisk As String = "OrificeDisc.dwg"
    Dim mvarPortOrificeDisk As String = "PortOrificeDisc.dwg"
    Dim mvarUseMediumCode As Boolean = True
    Dim mvarGroupByComponentCode As Boolean = False

    Dim mvarUseAutomaticNumbering As Boolean = False
    Dim mvarUseCustom As Boolean = False
    Dim mvarAutoStackAccID As EnumAutoStackAccessoryID = EnumAutoStackAccessoryID.kHorizontal
    Dim mvarExcludeAccessories As Boolean = False
    Dim mvarShowExcludeAccDialog As Boolean = True
    Dim mvarAutoNumbering As Boolean = True

    ''' <summary>
    ''' Any string is accepted and returned as given, including Nothing or text that matches no
    ''' EnumApplicationType member.
    ''' </summary>
    Public Property Application() As String
        Get
            Return mvarApplication
        End Get
        Set(ByVal Value As String)
            mvarApplication = Value
        End Set
    End Property
    Public Property BalloonType() As EnumBalloonType
        Get
            Return mvarBalloonType
        End Get
        Set(ByVal Value As EnumBalloonType)
            mvarBalloonType = Value
        End Set
    End Property
    Public Property NamingStyle() As EnumNamingStyle
        Get
            Return mvarNameingStyle
        End Get
        Set(ByVal Value As EnumNamingStyle)
            mvarNameingStyle = Value
        End Set
    End Property
    Public Property SolinoidNamingStyle() As EnumSolenoidNamingStyle
        Get
            Return mvarSolinoidNameingStyle
        End Get
        Set(ByVal Value As EnumSolenoidNamingStyle)
            mvarSolinoidNameingStyle = Value
        End Set
    End Property
    Public Property NamingPreference() As EnumNamingPreference
        Get
            Return mvarNamingPreference
        End Get
        Set(ByVal Value As EnumNamingPreference)
            mvarNamingPreference = Value
        End Set
    End Property
    ''' <summary>
    ''' Reads and writes whichever of the inch or millimetre fields matches the current DrawingUnit,
    ''' with no conversion. Set DrawingUnit first. With DrawingUnit at kMetric, assigning 2 stores
    ''' it in mvarJumperRadiusMM; switching back to kImperial still returns the untouched 0.03.
    ''' </summary>
    Public Property JumperRadius() As Double
        Get
            If mvarDrawingUnit = EnumUnitType.kImperial Then
                Return mvarJumperRadiusIN
            Else
                Return mvarJumperRadiusMM
            End If
        End Get
        Set(ByVal Value As Double)
            ' The setter repeats the getter's test, so a value is read back from the field it was
            ' written to, as long as DrawingUnit does not change in between.
            If mvarDrawingUnit = EnumUnitType.kImperial Then
                mvarJumperRadiusIN = Value
            Else
                mvarJumperRadiusMM = Value
            End If
        End Set
    End Property
    Public Property AlignTextHorizontly() As Boolean
        Get
            Return mvarAlignTextHorizentally
        End Get
        Set(ByVal Value As Boolean)
            mvarAlignTextHorizentally = Value
        End Set
    End Property
    ''' <summary>
    ''' Same unit switching as JumperRadius. Under the default kImperial it returns 0.03 from
    ''' mvarConnectorSizeIN, and under kMetric it returns 1 from mvarConnectorSizeMM. A write goes
    ''' only to the field for the current unit.
    ''' </summary>
    Public Property ConnectorSize() As Double
        Get
            If mvarDrawingUnit = EnumUnitType.kImperial Then
                Return mvarConnectorSizeIN
            Else
                Return mvarConnectorSizeMM
            End If
        End Get
        Set(ByVal Value As Double)
            If mvarDrawingUnit = EnumUnitType.kImperial Then
                mvarConnectorSizeIN = Value
            Else
                mvarConnectorSizeMM = Value
            End If
        End Set
    End Property
    Public Property ConnectionPoint() As EnumConnectionPoint
        Get
            Return mvarConnectionPoint
        End Get
        Set(ByVal Value As EnumConnectionPoint)
            mvarConnectionPoint = Value
        End Set
    End Property
    Public Property ShowDesignNote() As Boolean
        Get
            Return mvarShowDesignNote
        End Get
        Set(ByVal Value As Boolean)
            mvarShowDesignNote = Value
        End Set
    End Property
    Public Property JumperOnIntersection() As Boolean
        Get
            Return mvarJumperOnIntersection
        End Get
        Set(ByVal Value As Boolean)
            mvarJumperOnIntersection = Value
        End Set
    End Property
    ''' <summary>
    ''' Exposed as Integer, so callers testing it as a flag must compare against 0. No value range
    ''' is checked.
    ''' </summary>
    Public Property IsManualConnection() As Integer
        Get
            Return mvarManualConnection
        End Get
        Set(ByVal Value As Integer)
            mvarManualConnection = Value
        End Set
    End Property
    Public Property PortSymbol() As String
        Get
            Return mvarPortSymbol
        End Get
        Set(ByVal Value As String)
            mvarPortSymbol = Value
        End Set
    End Property
    Public Property PortAlignment() As Boolean
        Get
            Return mvarPortAlignment
        End Get
        Set(ByVal Value As Boolean)
            mvarPortAlignment = Value
        End Set
    End Property
    ''' <summary>
    ''' Despite the property name, this reads and writes mvarMonochromeSymbols, which starts False.
    ''' </summary>
    Public Property ChangeSymbolColor() As Boolean
        Get
            Return mvarMonochromeSymbols
        End Get
        Set(ByVal Value As Boolean)
            mvarMonochromeSymbols = Value
        End Set
    End Property
    Public Property Portballoon() As Boolean
        Get
            Return mvarPortBalloon
        End Get
        Set(ByVal Value As Boolean)
            mvarPortBalloon = Value
        End Set
    End Property
    Public Property DefaultPortType() As String
        Get
            Return mvarDefaultPortType
        End Get
        Set(ByVal Value As String)
            mvarDefaultPortType = Value
        End Set
    End Property
    Public Property EnvelopeLineColor() As Integer
        Get
            Return mvarEnvelopeLineColor
        End Get
        Set(ByVal Value As Integer)
            mvarEnvelopeLineColor = Value
        End Set
    End Property
    Public Property EnvelopeLineWeight() As Double
        Get
            Return mvarEnvelopeLineWeight
        End Get
        Set(ByVal Value As Double)
            mvarEnvelopeLineWeight = Value
        End Set
    End Property
    Public Property EnvelopeLineType() As String
        Get
            Return mvarEnvelopeLineType
        End Get
        Set(ByVal Value As String)
            mvarEnvelopeLineType = Value
        End Set
    End Property
    Public Property EnvelopeLineTypeScale() As Double
        Get
            Return mvarEnvelopeLineScale
        End Get
        Set(ByVal Value As Double)
            mvarEnvelopeLineScale = Value
        End Set
    End Property
    Public Property EnvelopeLineLayer() As String
        Get
            Return mvarEnvelopeLayer
        End Get
        Set(ByVal Value As String)
            mvarEnvelopeLayer = Value
        End Set
    End Property
    Public Property UseCommandLine() As Boolean
        Get
            Return mvarCommandLine
        End Get
        Set(ByVal Value As Boolean)
            mvarCommandLine = Value
        End Set
    End Property
    Public Property PropertyManagerLoadAtStartup() As Boolean
        Get
            Return mvarPropertyManagerLoadBehavior
        End Get
        Set(ByVal Value As Boolean)
            mvarPropertyManagerLoadBehavior = Value
        End Set
    End Property
    Public Property ManifoldSelction() As Boolean
        Get
            Return mvarManifoldSelection
        End Get
        Set(ByVal Value As Boolean)
            mvarManifoldSelection = Value
        End Set
    End Property
    Public Property CircuitType() As Boolean
        'True->Message Window
        'False->Info Circuit Tree
        Get
            Return mvarCircuitType
        End Get
        Set(ByVal Value As Boolean)
            mvarCircuitType = Value
        End Set
    End Property
    Public Property GridSquare() As Boolean
        Get
            Return mvarGridSquare
        End Get
        Set(ByVal Value As Boolean)
            mvarGridSquare = Value
        End Set
    End Property
    Public Property AutoInsert() As Boolean
        Get
            Return mvarAutoInsert
        End Get
        Set(ByVal Value As Boolean)
            mvarAutoInsert = Value
        End Set
    End Property
    Public Property ExplorerLoadAtStartup() As Boolean
        Get
            Return mvarExplorerLoadBehavior
        End Get
        Set(ByVal Value As Boolean)
            mvarExplorerLoadBehavior = Value
        End Set
    End Property
    ''' <summary>
    ''' ItemNoTextSizeIN and ItemNoTextSizeMM, like the other explicit IN/MM properties, write their
    ''' own field regardless of DrawingUnit. Both unit values can therefore be set at any time, and
    ''' the read-only properties below choose between them on each read.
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
    ''' <summary>
    ''' Read-only; callers change it through SolenoidTextSizeIN or SolenoidTextSizeMM. The value
    ''' returned depends on DrawingUnit at the moment of reading: by default 0.13 under kImperial
    ''' and 3 under kMetric.
    ''' </summary>
    Public ReadOnly Property DisplaySolenoidTextSize() As Double
        Get
            If mvarDrawingUnit = EnumUnitType.kImperial Then
                Return mvarSolenoidTextSizeIN
            Else
                Return mvarSolenoidTextSizeMM
            End If
        End Get
    End Property
    Public Property SolenoidTextSizeIN() As Double
        Get
            Return mvarSolenoidTextSizeIN
        End Get
        Set(ByVal Value As Double)
            mvarSolenoidTextSizeIN = Value
        End Set
    End Property
    Public Property SolenoidTextSizeMM() As Double
        Get
            Return mvarSolenoidTextSizeMM
        End Get
        Set(ByVal Value As Double)
            mvarSolenoidTextSizeMM = Value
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
    ''' Gives direct access to the inch field that JumperRadius also uses when DrawingUnit is
    ''' kImperial. Writes here and through JumperRadius therefore land in the same storage, and
    ''' JumperRadiusMM mirrors this for the metric field.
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
    ''' Like JumperRadiusIN, this and ConnectorSizeMM reach the fields behind ConnectorSize
    ''' directly, whatever the current unit.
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

    ''' <summary>
    ''' Has its own field, separate from ComponentItemIDSeparator and HoseItemIDSeparator, though
    ''' all three start at kDash.
    ''' </summary>
    Public Property ItemIDSeparator() As EnumItemIDSeparator
        Get
            Return mvarItemIDSeparator
        End Get
        Set(ByVal Value As EnumItemIDSeparator)
            mvarItemIDSeparator = Value
        End Set
    End Property
    ''' <summary>
    ''' Changing this converts no stored length. It only switches which IN or MM field the
    ''' unit-dependent properties read and, for JumperRadius and ConnectorSize, write. Any value
    ''' other than kImperial behaves as metric.
    ''' </summary>
    Public Property DrawingUnit() As EnumUnitType
        Get
            Return mvarDrawingUnit
        End Get
        Set(ByVal Value As EnumUnitType)
            mvarDrawingUnit = Value
        End Set
    End Property
    Public Property DisplayAccessoryItemID() As Boolean
        Get
            Return mvarDispAccessoryITemID
        End Get
        Set(ByVal Value As Boolean)
            mvarDispAccessoryITemID = Value
        End Set
    End Property
    Public Property DisplayItemIDAsNo1() As Boolean
        Get
            Return mvarDisplayItemIDAsNo1
        End Get
        Set(ByVal Value As Boolean)
            mvarDisplayItemIDAsNo1 = Value
        End Set
    End Property
    Public Property DisplayAccessoryItemIDAsPerComponent() As Boolean
        Get
            Return mvarDispAccessoryItemIDAsPerComp
        End Get
        Set(ByVal Value As Boolean)
            mvarDispAccessoryItemIDAsPerComp = Value
        End Set
    End Property
    ''' <summary>
    ''' Backed by mvarIsAccessoryItemIDNumeric, which holds an EnumItemIDCount member starting at
    ''' kNumeric, not a Boolean.
    ''' </summary>
    Public Property AccessoryItemIDCount() As EnumItemIDCount
        Get
            Return mvarIsAccessoryItemIDNumeric
        End Get
        Set(ByVal Value As EnumItemIDCount)
            mvarIsAccessoryItemIDNumeric = Value
        End Set
    End Property
    ''' <summary>
    ''' Read-only view over the display text size pair; assign DisplayTextSizeIN or
    ''' DisplayTextSizeMM to change it.
    ''' </summary>
    Public ReadOnly Property DisplayTextSize() As Double
        Get
            If mvarDrawingUnit = EnumUnitType.kImperial Then
                Return mvarDisplayTextSizeIN
            Else
                Return mvarDisplayTextSizeMM
            End If
        End Get
    End Property
    ''' <summary>
    ''' Appends a space and the unit name using VB string concatenation, which formats the Double
    ''' with the current culture's number format. With defaults this yields "0.13 in" under
    ''' kImperial or "3 mm" under kMetric, and the decimal separator follows the culture.
    ''' </summary>
    Public ReadOnly Property DisplayTextSizeWithUnitString() As String
        Get
            If mvarDrawingUnit = EnumUnitType.kImperial Then
                Return mvarDisplayTextSizeIN & " in"
            Else
                Return mvarDisplayTextSizeMM & " mm"
            End If
        End Get
    End Property
    ''' <summary>
    ''' Returns 0.13 or 3 by default, depending on DrawingUnit; change it through ListTextSizeIN or
    ''' ListTextSizeMM.
    ''' </summary>
    Public ReadOnly Property ListTextSize() As Double
        Get
            If mvarDrawingUnit = EnumUnitType.kImperial Then
                Return mvarListTextSizeIN
            Else
                Return mvarListTextSizeMM
            End If
        End Get
    End Property
    ''' <summary>
    ''' Same formatting as DisplayTextSizeWithUnitString, applied to the list text size pair.
    ''' </summary>
    Public ReadOnly Property ListTextSizeWithUnitString() As String
        Get
            If mvarDrawingUnit = EnumUnitType.kImperial Then
                Return mvarListTextSizeIN & " in"
            Else
                Return mvarListTextSizeMM & " mm"
            End If
        End Get
    End Property
    ''' <summary>
    ''' Draws from the ItemNoTextSize fields, so the read-only name and the writable names differ:
    ''' change it through ItemNoTextSizeIN or ItemNoTextSizeMM.
    ''' </summary>
    Public ReadOnly Property ItemIDTextSize() As Double
        Get
            If mvarDrawingUnit = EnumUnitType.kImperial Then
                Return mvarItemNoTextSizeIN
            Else
                Return mvarItemNoTextSizeMM
            End If
        End Get
    End Property
    Public ReadOnly Property ItemIDTextSizeWithUnitString() As String
        Get
            If mvarDrawingUnit = EnumUnitType.kImperial Then
                Return mvarItemNoTextSizeIN & " in"
            Else
                Return mvarItemNoTextSizeMM & " mm"
            End If
        End Get
    End Property
    ''' <summary>
    ''' With defaults this returns 3.15 under kImperial and 8 under kMetric, and
    ''' PortDistanceWithUnitString gives "3.15 in" or "8 mm" accordingly.
    ''' </summary>
    Public ReadOnly Property PortDistance() As Double
        Get
            If mvarDrawingUnit = EnumUnitType.kImperial Then
                Return mvarPortDistanceIN
            Else
                Return mvarPortDistanceMM
            End If
        End Get
    End Property
    Public ReadOnly Property PortDistanceWithUnitString() As String
        Get
            If mvarDrawingUnit = EnumUnitType.kImperial Then
                Return mvarPortDistanceIN & " in"
            Else
                Return mvarPortDistanceMM & " mm"
            End If
        End Get
    End Property

    ''' <summary>
    ''' Same selection as PortDistance, but over the separate connection distance fields. These
    ''' start with the same numbers yet can be changed independently.
    ''' </summary>
    Public ReadOnly Property ConnectionDistance() As Double
        Get
            If mvarDrawingUnit = EnumUnitType.kImperial Then
                Return mvarConnectionDistanceIN
            Else
                Return mvarConnectionDistanceMM
            End If
        End Get
    End Property
    Public ReadOnly Property ConnectionDistanceWithUnitString() As String
        Get
            If mvarDrawingUnit = EnumUnitType.kImperial Then
                Return mvarConnectionDistanceIN & " in"
            Else
                Return mvarConnectionDistanceMM & " mm"
            End If
        End Get
    End Property
    Public Property ShowPortConfigDialouge() As Boolean
        Get
            Return mvarShowPortConfigDialouge
        End Get
        Set(ByVal Value As Boolean)
            mvarShowPortConfigDialouge = Value
        End Set
    End Property
    ''' <summary>
    ''' Includes the leading space, so callers can append it straight after a number; for example, 8
    ''' &amp; UnitString gives "8 mm" under kMetric.
    ''' </summary>
    Public ReadOnly Property UnitString() As String
        Get
            If mvarDrawingUnit = EnumUnitType.kImperial Then
                Return " in"
            Else
                Return " mm"
            End If
        End Get
    End Property
    ''' <summary>
    ''' Maps by comparison rather than by cast, because EnumUnitType numbers imperial as 1 and
    ''' metric as 0 while UnitLength uses kINCH = 1 and kMM = 2. kImperial gives kINCH, and every
    ''' other value gives kMM.
    ''' </summary>
    Public ReadOnly Property GetUnitLength() As UnitLength
        Get
            If mvarDrawingUnit = EnumUnitType.kImperial Then
                Return UnitLength.kINCH
            Else
                Return UnitLength.kMM
            End If
        End Get
    End Property
    ''' <summary>
    ''' A fixed file name with no folder part; this class offers no way to change it.
    ''' </summary>
    Public ReadOnly Property LibraryName() As String
        Get
            Return "HyDrawData.mdb"
        End Get
    End Property
    ''' <summary>
    ''' Velocities are returned exactly as stored; no unit switching applies to them.
    ''' </summary>
    Public Property PressureLineVelocity() As Integer
        Get
            Return mvarPressureLineVelocity
        End Get
        Set(ByVal Value As Integer)
            mvarPressureLineVelocity = Value
        End Set
    End Property
    Public Property ReturnLineVelocity() As Integer
        Get
            Return mvarReturnLineVelocity
        End Get
        Set(ByVal Value As Integer)
            mvarReturnLineVelocity = Value
        End Set
    End Property
    ''' <summary>
    ''' Returns String.Empty until assigned, and stores any text without checking it.
    ''' </summary>
    Public Property PartListTemplatePath1() As String
        Get
            Return mvarPartListTemplatePath
        End Get
        Set(ByVal value As String)
            mvarPartListTemplatePath = value
        End Set
    End Property
    Public Property PartListStartignRowsNo1() As Integer
        Get
            Return mvarPartListStartignRowsNo
        End Get
        Set(ByVal value As Integer)
            mvarPartListStartignRowsNo = value
        End Set
    End Property
    Public Property PartListStartignColsNo1() As Integer
        Get
            Return mvarPartListStartignColsNo
        End Get
        Set(ByVal value As Integer)
            mvarPartListStartignColsNo = value
        End Set
    End Property
    ''' <summary>
    ''' Only stores the flag. The unit-switched properties in this class ignore it and still return
    ''' a single unit.
    ''' </summary>
    Public Property DisplayDualUnit() As Boolean
        Get
            Return mvarDisplayDualUnit
        End Get
        Set(ByVal value As Boolean)
            mvarDisplayDualUnit = value
        End Set
    End Property

    ''' <summary>
    ''' A public parameterless constructor, which lets COM clients create the class through its
    ''' ComClass registration. Field initializers have already run when the body starts, so it
    ''' overwrites the empty title block path.
    ''' </summary>
    Public Sub New()
        ' A shared Windows Forms setting: turning it off affects every control in the process, not
        ' just this object, and it is reassigned each time a Settings is created.
        Control.CheckForIllegalCrossThreadCalls = False
        ' Compares the exact culture name, so only it-IT selects the ita template folder. Another
        ' Italian culture such as it-CH, and every non-Italian one, falls through to the enu
        ' folder.
        If CurrentCulture.Name = "it-IT" Then
            ' Builds the path under the current user's LocalApplicationData folder by plain
            ' concatenation, with the separating backslash written into the literal.
            mvarTitleBlockPath = System.Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) & "\Northwind\HyDraw CAD 2020\R2020\ita\Template"
        Else
            mvarTitleBlockPath = System.Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) & "\Northwind\HyDraw CAD 2020\R2020\enu\Template"
        End If
    End Sub
    ''' <summary>
    ''' A String, so starting values such as "1" or "A" are both accepted; nothing ties it to
    ''' ComponentItemIDCount.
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
    ''' Defaults to True. The hose prefix, start value, separator and count fields keep their own
    ''' values whatever this flag holds.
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
        Set(ByVal value As String)
            mvarHoseItemIDStartWith = value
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

    ''' <summary>
    ''' Starts as "H", the same letter that begins HoseItemIDStartWith's default "H1". The two are
    ''' stored separately, so changing one does not update the other.
    ''' </summary>
    Public Property HoseItemIDPrefix() As String
        Get
            Return mvarHoseItemPrefix
        End Get
        Set(ByVal value As String)
            mvarHoseItemPrefix = value
        End Set
    End Property
    Public Property TitleBlockName() As String
        Get
            Return mvarTitleBlockName
        End Get
        Set(ByVal Value As String)
            mvarTitleBlockName = Value
        End Set
    End Property
    Public Property TitleBoderName() As String
        Get
            Return mvarTitleBoderName
        End Get
        Set(ByVal Value As String)
            mvarTitleBoderName = Value
        End Set
    End Property
    ''' <summary>
    ''' TitleInchSize and TitleMMSize both start as Nothing because their fields have no
    ''' initializer.
    ''' </summary>
    Public Property TitleInchSize() As String
        Get
            Return mvarTitleInchSize
        End Get
        Set(ByVal Value As String)
            mvarTitleInchSize = Value
        End Set
    End Property
    Public Property TitleMMSize() As String
        Get
            Return mvarTitleMMSize
        End Get
        Set(ByVal Value As String)
            mvarTitleMMSize = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns the culture-based folder set by the constructor until a caller replaces it; a new
    ''' value is stored as given.
    ''' </summary>
    Public Property TitleBlockPath() As String
        Get
            Return mvarTitleBlockPath
        End Get
        Set(ByVal Value As String)
            mvarTitleBlockPath = Value
        End Set
    End Property

    Public Property DisplayAssemblyID() As Boolean
        Get
            Return mvarDisplayAssemblyID
        End Get
        Set(ByVal Value As Boolean)
            mvarDisplayAssemblyID = Value
        End Set
    End Property
    ''' <summary>
    ''' Both orifice shape names default to file names ending in .dwg, unlike the port and gauge
    ''' shape names, which have no extension.
    ''' </summary>
    Public Property OrificePortDiscShapeName() As String
        Get
            Return mvarPortOrificeDisk
        End Get
        Set(ByVal Value As String)
            mvarPortOrificeDisk = Value
        End Set
    End Property
    Public Property OrificeDiscShapeName() As String
        Get
            Return mvarOrificeDisk
        End Get
        Set(ByVal Value As String)
            mvarOrificeDisk = Value
        End Set
    End Property
    ''' <summary>
    ''' Each balloon kind keeps its own type: components start as kCircle, subsystems as kHexagon,
    ''' accessories as kCircle and hoses as kRectangle.
    ''' </summary>
    Public Property SubSystemBalloonType() As EnumBalloonType
        Get
            Return mvarsubSystemBalloonType
        End Get
        Set(ByVal Value As EnumBalloonType)

            mvarsubSystemBalloonType = Value
        End Set
    End Property
    Public Property AccessoryBalloonType() As EnumBalloonType
        Get
            Return mvarAccessoryBalloonType
        End Get
        Set(ByVal Value As EnumBalloonType)

            mvarAccessoryBalloonType = Value
        End Set
    End Property
    Public Property HoseBalloonType() As EnumBalloonType
        Get
            Return mvarHoseBalloonType
        End Get
        Set(ByVal Value As EnumBalloonType)
            mvarHoseBalloonType = Value
        End Set
    End Property
    Public Property GroupByComponentCode() As Boolean
        Get
            Return mvarGroupByComponentCode
        End Get
        Set(ByVal Value As Boolean)
            mvarGroupByComponentCode = Value
        End Set
    End Property

    ''' <summary>
    ''' Defaults to kHorizontal, whose value is 1; kVertical is the enum's zero member.
    ''' </summary>
    Public Property AutoStackAccID() As EnumAutoStackAccessoryID
        Get
            Return mvarAutoStackAccID
        End Get
        Set(ByVal Value As EnumAutoStackAccessoryID)
            mvarAutoStackAccID = Value
        End Set
    End Property
    ''' <summary>
    ''' ExcludeAccessories and ShowExcludeAccDialog are independent flags; setting one leaves the
    ''' other unchanged.
    ''' </summary>
    Public Property ExcludeAccessories() As Boolean
        Get
            Return mvarExcludeAccessories
        End Get
        Set(ByVal Value As Boolean)
            mvarExcludeAccessories = Value
        End Set
    End Property
    Public Property ShowExcludeAccDialog() As Boolean
        Get
            Return mvarShowExcludeAccDialog
        End Get
        Set(ByVal Value As Boolean)
            mvarShowExcludeAccDialog = Value
        End Set
    End Property
    ''' <summary>
    ''' Backed by mvarAutoNumbering, which starts True.
    ''' </summary>
    Public Property AutomaticNumbering() As Boolean
        Get
            Return mvarAutoNumbering
        End Get
        Set(ByVal Value As Boolean)
            mvarAutoNumbering = Value
        End Set
    End Property

End Class

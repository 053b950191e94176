' Holds the design data of one manifold block in a COM-visible class: drawing and title text,
' units, block size and origin, machining allowances, per-face options and distances, and counters
' for the features the block contains. Nearly every property is a plain wrapper, so a read returns
' whatever was last assigned to its private field. The exceptions work out a value when read: the
' footprint count walks the cavities, the nose-to-side-port clearance falls back to a unit-based
' default, and the XML version is fixed. An invalid face index does not throw. It appends a line
' to a shared error text, which callers read through ErrorMessage. Keyed collections hold net tree
' nodes and the drill diameter tables.
Option Strict On

Imports System.Collections
Imports System.Math
Imports System.Runtime.CompilerServices
Imports System.Runtime.InteropServices

<ComClass(Manifold.ClassId, Manifold.InterfaceId, Manifold.EventsId)> _
Partial Public Class Manifold

    ''' <summary>
    ''' These GUIDs fix the COM identity of the class, its interface and its events. COM clients
    ''' registered against them no longer find the class if any of them changes.
    ''' </summary>
    Public Const ClassId As String = "3e4694ef-5845-4400-b216-84da07ccdc2f"
    Public Const InterfaceId As String = "a4facdb5-9d28-4971-9d24-e40ec824450f"
    Public Const EventsId As String = "7c447792-d164-4225-a98a-b0c477ae5790"

    Private mvarManifoldName As String 'local copy
    Private mvarManifoldLocationID As String
    Private mvarVESTXMLVersion As String 'local copy
    Private mvarManifoldState As String 'local copy
    Private mvarBlockMaterial As String

    Private mvarApplicationName As String
    Private mvarApplicationVersion As String
    Private mvarPartNo As String
    Private mvarRevision As String
    Private mvarReleaseDate As String
    Private mvarWrittenBy As String
    Private mvarStockSize As String
    Private mvarCustomer As String
    Private mvarAssyPartNo As String
    Private mvarCustPartNo As String
    Private mvarReference As String
    Private mvarProperty1 As String
    Private mvarProperty2 As String
    Private mvarProperty3 As String
    Private mvarProperty4 As String
    Private mvarProperty5 As String
    ''' <summary>
    ''' Backs NumberOfCavities and sets the loop bound in NumberOfFootPrints, so the footprint count
    ''' visits exactly this many positions, whatever CavityCollection holds. As a Short it cannot
    ''' exceed 32767.
    ''' </summary>
    Private mvarNumberOfCavities As Short 'local copy
    Private mvarQuoteInfo As ManifoldQuoteInfo 'local copy
    ''' <summary>
    ''' Stampings are relocated automatically unless a caller turns this off.
    ''' </summary>
    Private mvarAutoRelocateStampings As Boolean = True
    ''' <summary>
    ''' These counters are private and exposed only through read-only properties, so only code
    ''' inside the class changes them. Like every Short field, each starts at 0.
    ''' </summary>
    Private mvarNumberofUnderCut As Short 'local copy
    Private mvarNumberOfSlot As Short 'local copy
    Private mvarNumberOfOring As Short 'local copy
    Private mvarNumberOfFootPrints As Short 'local copy
    ''' <summary>
    ''' The explicit 0 matches the default every Short field already gets. NumberOfEmbossText
    ''' returns this field, which can differ from the live count that NoOfEmbossTexts reports.
    ''' </summary>
    Private mvarNumberOfEmbossText As Short = 0
    Private mvarNoOfConstructionPorts As Short 'local copy
    Private mvarNumberOfNets As Short 'local copy
    Private mvarNoOfMountingHoles As Short 'local copy
    ''' <summary>
    ''' Face options kept as plain Shorts. Nothing in their properties ties them to the per-face
    ''' IsFreeOfValves and IsFreeOfPorts flags, so setting one leaves the others unchanged.
    ''' </summary>
    Private mvarFaceFreeValves As Short
    Private mvarFaceFreePorts As Short

    ''' <summary>
    ''' Origin coordinates and block dimensions are text, unlike the allowances below. A caller that
    ''' computes with them has to parse them itself and pick a culture for the decimal separator.
    ''' </summary>
    Private mvarOriginX As String
    Private mvarOriginY As String
    Private mvarOriginZ As String
    Private mvarSchematicFile As String
    Private mvarBlockLength As String
    Private mvarBlockWidth As String
    Private mvarBlockHeight As String
    Private mvarMountingFace As String
    Private mvarLengthUnit As String
    Private mvarPressureUnit As String
    Private mvarFlowUnit As String
    ''' <summary>
    ''' Allowances and clearances are Doubles that start at 0. Only NoseToSidePortClearance replaces
    ''' that 0 with a default when read. The others return 0 until assigned.
    ''' </summary>
    Private mvarMachiningAllowanceLength As Double
    Private mvarMachiningAllowanceWidth As Double
    Private mvarMachiningAllowanceHeight As Double
    Private mvarMCAllwInnerBlockThick As Double
    Private mvarMCAllwSurfaceThick As Double
    ''' <summary>
    ''' Stays 0 until assigned, and while it is 0 the getter returns a default based on LengthUnit
    ''' instead of this field.
    ''' </summary>
    Private mvarNoseToSidePortClearance As Double
    Private mvarNoseClearance As Double
    Private mvarWallFree1 As String
    Private mvarWallFree2 As String
    Private mvarWallFree3 As String

    'Special fields
    Private mvarFace1Distance1 As String
    ''' <summary>
    ''' Each face field carries a face bit in its name: 1 top, 2 front, 4 bottom, 8 left, 16 right
    ''' and 32 back, as labelled on the flags below. The first distance of each face is read and
    ''' written only through GetFaceDistance1 and SetFaceDistance1.
    ''' </summary>
    Private mvarFace2Distance1 As String
    Private mvarFace4Distance1 As String
    Private mvarFace8Distance1 As String
    Private mvarFace16Distance1 As String
    Private mvarFace32Distance1 As String
    Private mvarFace1Distance2 As String
    Private mvarFace2Distance2 As String
    Private mvarFace4Distance2 As String
    Private mvarFace8Distance2 As String
    Private mvarFace16Distance2 As String
    Private mvarFace32Distance2 As String

    Private mvarFace1Distance3 As String
    Private mvarFace2Distance3 As String
    Private mvarFace4Distance3 As String
    Private mvarFace8Distance3 As String
    Private mvarFace16Distance3 As String
    Private mvarFace32Distance3 As String

    Private mvarFace1Distance4 As String
    Private mvarFace2Distance4 As String
    Private mvarFace4Distance4 As String
    Private mvarFace8Distance4 As String
    Private mvarFace16Distance4 As String
    Private mvarFace32Distance4 As String

    'Top
    Private mvarIsFreeValves1 As Boolean
    Private mvarIsFreePorts1 As Boolean
    Private mvarIsFlush1 As Boolean 'New
    'Front
    Private mvarIsFreeValves2 As Boolean
    Private mvarIsFreePorts2 As Boolean
    Private mvarIsFlush2 As Boolean 'New
    'Bottom
    Private mvarIsFreeValves4 As Boolean
    Private mvarIsFreePorts4 As Boolean
    Private mvarIsFlush4 As Boolean 'New
    'Left
    Private mvarIsFreeValves8 As Boolean
    Private mvarIsFreePorts8 As Boolean
    Private mvarIsFlush8 As Boolean 'New
    'Right
    Private mvarIsFreeValves16 As Boolean
    Private mvarIsFreePorts16 As Boolean
    Private mvarIsFlush16 As Boolean 'New
    'Back
    Private mvarIsFreeValves32 As Boolean
    Private mvarIsFreePorts32 As Boolean
    Private mvarIsFlush32 As Boolean 'New

    ''' <summary>
    ''' Both ratios are stored and returned as text without parsing. SlendernessRatio reads and
    ''' writes the first one and SlendernessRatio2 the second.
    ''' </summary>
    Private mvarSlendernessRatio1 As String
    Private mvarSlendernessRatio2 As String

    Private mvarCostFactorBlockSize As Double
    Private mvarCostFactorDrillLength As Double

    ''' <summary>
    ''' NumberOfCavities returns mvarNumberOfCavities, not the Count of this collection.
    ''' </summary>
    Private CavityCollection As New Collection

#Region "Sort list of drills"
    ''' <summary>
    ''' NumberOfDrills reports the entry count of this table, or of the angular table below when
    ''' asked for the angular list.
    ''' </summary>
    Private DrillDiaListCol As New Hashtable
    ''' <summary>
    ''' Hashtable keys are unique, so each key appears once and NumberOfDrills counts distinct keys,
    ''' not insertions.
    ''' </summary>
    Private AngularDrillDiaListCol As New Hashtable
#End Region

    Private ConstructionPortColl As New Collection
    Private NetCollection As New Collection
    ''' <summary>
    ''' This is created in New rather than at declaration. It holds arrays of net tree nodes, keyed
    ''' by net name.
    ''' </summary>
    Private TreeNodeColl As Collection
    Private MountingHoleColl As New Collection
    Private mvarembossTextCollection As New Collection
    Private FootPrintsCollection As New Collection
    ''' <summary>
    ''' These fields are Nothing until New runs. New creates the undercut, slot, O-ring, cutout and
    ''' material collections.
    ''' </summary>
    Private UnderCutCollection As Collection
    Private SlotCollection As Collection
    Private OringCollection As Collection
    Private CutoutCollection As Collection
    Private MaterialCollection As Collection
    ''' <summary>
    ''' Neither the declaration nor New creates LinkedDocs or LinkedCADFiles, so both are Nothing in
    ''' a freshly constructed object.
    ''' </summary>
    Private LinkedDocs As Collection
    Private LinkedCADFiles As Collection

    Private mvarSR1LowerLimit As String
    Private mvarSR1UpperLimit As String
    Private mvarSR2LowerLimit As String
    Private mvarSR2UpperLimit As String
    Private mvarNoOfAxis As String

    Private mvarDWGTitle As String
    Private mvarDWGNumber As String
    Private mvarTitleCustomer As String
    Private mvarTitleDrawnBy As String
    Private mvarTitleCheckedBy As String
    Private mvarTitleApprovedBy As String
    Private mvarProjectionType As String

    Private mvarManifoldProjectID As String
    Private mvarDecimalSeparatorForOutPut As String
    Private mvarMaterialXSectionListName As String
    Private mvarXDrillLibraryName As String
    Private mvarDrillDiaListName As String
    ''' <summary>
    ''' Unlike the NumberOf counters, these component counts have public setters. They hold whatever
    ''' a caller assigns and are not derived from any collection.
    ''' </summary>
    Private mvarNoOfComponentCartridges As Short
    Private mvarNoOfOrificePlugs As Short
    Private mvarNoOfComponentPatterns As Short
    Private mvarNoOfExternalPorts As Short
    Private mvarNoOfExternalPortFlanges As Short
    ''' <summary>
    ''' A plain Double with no range check. Zero and negative values are stored as given.
    ''' </summary>
    Private mvarDesignSize As Double

    Private Const AngleConverter As Double = 3.14159265358979
    Private collCrossPilotConnections As Collection
    ''' <summary>
    ''' In VB every name in this list is a Double, not only the last one. At class level, Dim is
    ''' Private.
    ''' </summary>
    Dim mvarWallSameNet, mvarAngleHole_Clearance, mvarCavitySinkIncrement, mvarMaxBetaForDrill As Double
    ''' <summary>
    ''' Declared on its own line, but like the four fields above it is a Double that starts at 0.
    ''' </summary>
    Dim mvarMaxBetaForPort As Double
    ''' <summary>
    ''' Both this initializer and New set False, so the flag is False after construction either way.
    ''' </summary>
    Private mvarWriteMinInfoInXML As Boolean = False

    ''' <summary>
    ''' Creates the collections that have no initializer at declaration, so they are not Nothing on
    ''' first use. Quote info and project detail stay Nothing until a caller assigns them.
    ''' </summary>
    Public Sub New()
        ' Collections created here instead of at declaration. Once New returns, none of these is
        ' Nothing, so adding to them needs no null check.
        TreeNodeColl = New Collection
        MaterialCollection = New Collection
        UnderCutCollection = New Collection
        SlotCollection = New Collection
        OringCollection = New Collection
        CutoutCollection = New Collection
        ' These assignments restate the field defaults of 0, False and Nothing. Removing them
        ' would not change the state of a new object.
        mvarNoOfMountingHoles = 0
        collCrossPilotConnections = New Collection
        mvarWriteMinInfoInXML = False
        mvarQuoteInfo = Nothing
        mvarProjectDetail = Nothing
    End Sub

    Public Property WriteMinInfoInXML As Boolean
        Get
            ' In VB, assigning to the property name inside Get sets the return value. The same
            ' pattern runs through every accessor in this class.
            WriteMinInfoInXML = mvarWriteMinInfoInXML
        End Get
        Set(value As Boolean)
            mvarWriteMinInfoInXML = value
        End Set
    End Property


    ''' <summary>
    ''' Plain Double wrappers such as this one, MaxBetaForPort and CavitySinkIncrement do no range
    ''' checks. A negative value is stored and returned unchanged.
    ''' </summary>
    Public Property MaxBetaForDrill As Double
        Get
            MaxBetaForDrill = mvarMaxBetaForDrill
        End Get
        Set(value As Double)
            mvarMaxBetaForDrill = value
        End Set
    End Property




    Public Property MaxBetaForPort As Double
        Get
            MaxBetaForPort = mvarMaxBetaForPort
        End Get
        Set(value As Double)
            mvarMaxBetaForPort = value
        End Set
    End Property

    Public Property CavitySinkIncrement As Double
        Get
            CavitySinkIncrement = mvarCavitySinkIncrement
        End Get
        Set(value As Double)
            mvarCavitySinkIncrement = value
        End Set
    End Property

    ''' <summary>
    ''' Exposed as text but stored as a Double, so the text does not round-trip exactly.
    ''' </summary>
    Public Property WallthicknessInSameNet() As String
        Get
            ' CStr formats with the current culture, so the decimal separator in the result
            ' follows the thread culture.
            WallthicknessInSameNet = CStr(mvarWallSameNet)
        End Get
        Set(ByVal Value As String)
            ' CDbl parses with the current culture. Text that is not a number there throws
            ' InvalidCastException, and the previous value stays. For example, "2.5" reads as 2.5
            ' only where the point is the decimal separator.
            mvarWallSameNet = CDbl(Value)

        End Set
    End Property

    Public Property AngleHoleClearance As Double
        Get
            AngleHoleClearance = mvarAngleHole_Clearance
        End Get
        Set(value As Double)
            mvarAngleHole_Clearance = value
        End Set
    End Property


    ''' <summary>
    ''' Collection.Remove throws for a key it does not hold. The exception is swallowed, so removing
    ''' a net that has no nodes does nothing. Keys compare without regard to letter case.
    ''' </summary>
    Public Sub RemoveNetFromTreedNodeColl(ByVal NetName As String)
        Try
            ' Passing a String selects the key overload of Remove, so a net named "2" is looked up
            ' by key and is never taken as the second position.
            TreeNodeColl.Remove(NetName)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Stores the node array under the net name. Adding a name that is already present throws and
    ''' is swallowed, so the first array stays. To replace an array, call RemoveNetFromTreedNodeColl
    ''' first.
    ''' </summary>
    Public Sub AddNodesToTreedNodeColl(ByVal NetName As String, ByVal Nodes() As Net.NetTreeNode)
        Try
            ' The array itself is stored, not a copy, so later changes the caller makes to its
            ' elements are seen by anyone who reads it from the collection. A Nothing net name
            ' adds the array without a key, and no name can then reach it.
            TreeNodeColl.Add(Nodes, NetName)
        Catch ex As Exception

        End Try
    End Sub

    Public Property DesignSize() As Double
        Get
            DesignSize = mvarDesignSize
        End Get
        Set(ByVal value As Double)
            mvarDesignSize = value
        End Set
    End Property

    Public Property MaterialXSectionListName() As String
        Get
            MaterialXSectionListName = mvarMaterialXSectionListName
        End Get
        Set(ByVal Value As String)
            mvarMaterialXSectionListName = Value
        End Set
    End Property

    Public Property XDrillLibraryName() As String
        Get
            XDrillLibraryName = mvarXDrillLibraryName
        End Get
        Set(ByVal Value As String)
            mvarXDrillLibraryName = Value
        End Set
    End Property

    Public Property DrillDiaListName() As String
        Get
            DrillDiaListName = mvarDrillDiaListName
        End Get
        Set(ByVal Value As String)
            mvarDrillDiaListName = Value
        End Set
    End Property

    Public Property NoOfComponentCartridges() As Short
        Get
            NoOfComponentCartridges = mvarNoOfComponentCartridges
        End Get
        Set(ByVal Value As Short)
            mvarNoOfComponentCartridges = Value
        End Set
    End Property

    Public Property NoOfOrificePlugs() As Short
        Get
            NoOfOrificePlugs = mvarNoOfOrificePlugs
        End Get
        Set(ByVal Value As Short)
            mvarNoOfOrificePlugs = Value
        End Set
    End Property

    Public Property NoOfComponentPatterns() As Short
        Get
            NoOfComponentPatterns = mvarNoOfComponentPatterns
        End Get
        Set(ByVal Value As Short)
            mvarNoOfComponentPatterns = Value
        End Set
    End Property

    Public Property NoOfExternalPorts() As Short
        Get
            NoOfExternalPorts = mvarNoOfExternalPorts
        End Get
        Set(ByVal Value As Short)
            mvarNoOfExternalPorts = Value
        End Set
    End Property

    Public Property NoOfExternalPortFlanges() As Short
        Get
            NoOfExternalPortFlanges = mvarNoOfExternalPortFlanges
        End Get
        Set(ByVal Value As Short)
            mvarNoOfExternalPortFlanges = Value
        End Set
    End Property

    ''' <summary>
    ''' The separator is only stored. These accessors do not apply it to any number, so CStr output
    ''' elsewhere in the class, such as WallthicknessInSameNet, still follows the thread culture.
    ''' </summary>
    Public Property DecimalSeparatorForOutPut() As String
        Get
            'Get the DecimalSeparatorForOutPut
            DecimalSeparatorForOutPut = mvarDecimalSeparatorForOutPut
        End Get
        Set(ByVal Value As String)
            mvarDecimalSeparatorForOutPut = Value
        End Set
    End Property


    Public Property ManifoldProjectID() As String
        Get
            ManifoldProjectID = mvarManifoldProjectID
        End Get
        Set(ByVal Value As String)
            mvarManifoldProjectID = Value
        End Set
    End Property

    Public Property ProjectionType() As String
        Get
            ProjectionType = mvarProjectionType
        End Get
        Set(ByVal Value As String)
            mvarProjectionType = Value
        End Set
    End Property

    Public Property TitleApprovedBy() As String
        Get
            TitleApprovedBy = mvarTitleApprovedBy
        End Get
        Set(ByVal Value As String)
            mvarTitleApprovedBy = Value
        End Set
    End Property


    Public Property TitleCheckedBy() As String
        Get
            TitleCheckedBy = mvarTitleCheckedBy
        End Get
        Set(ByVal Value As String)
            mvarTitleCheckedBy = Value
        End Set
    End Property

    Public Property TitleDrawnBy() As String
        Get
            TitleDrawnBy = mvarTitleDrawnBy
        End Get
        Set(ByVal Value As String)
            mvarTitleDrawnBy = Value
        End Set
    End Property

    Public Property TitleCustomer() As String
        Get
            TitleCustomer = mvarTitleCustomer
        End Get
        Set(ByVal value As String)
            mvarTitleCustomer = value
        End Set
    End Property


    Public Property DWGNumber() As String
        Get
            DWGNumber = mvarDWGNumber
        End Get
        Set(ByVal Value As String)
            mvarDWGNumber = Value
        End Set
    End Property

    Public Property DWGTitle() As String
        Get
            DWGTitle = mvarDWGTitle
        End Get
        Set(ByVal value As String)
            mvarDWGTitle = value
        End Set
    End Property

    Public Property CostFactorBlockSize() As Double
        Get
            CostFactorBlockSize = mvarCostFactorBlockSize
        End Get
        Set(ByVal value As Double)
            mvarCostFactorBlockSize = value
        End Set
    End Property

    Public Property CostFactorDrillLength() As Double
        Get
            CostFactorDrillLength = mvarCostFactorDrillLength
        End Get
        Set(ByVal value As Double)
            mvarCostFactorDrillLength = value
        End Set
    End Property

    ''' <summary>
    ''' IsAngularList selects the angular drill table; otherwise the ordinary one is counted. CShort
    ''' throws OverflowException above 32767 entries.
    ''' </summary>
    Public ReadOnly Property NumberOfDrills(Optional ByVal IsAngularList As Boolean = False) As Short
        Get
            If IsAngularList Then
                ' Hashtable.Count is an Integer, so under Option Strict On the explicit CShort is
                ' needed to return a Short.
                NumberOfDrills = CShort(AngularDrillDiaListCol.Count)
            Else
                NumberOfDrills = CShort(DrillDiaListCol.Count)
            End If
        End Get
    End Property

    Public Property NoseClearance() As Double
        Get
            NoseClearance = mvarNoseClearance
        End Get
        Set(ByVal value As Double)
            mvarNoseClearance = value
        End Set
    End Property

    Public Property WallFree1() As String
        Get
            WallFree1 = mvarWallFree1
        End Get
        Set(ByVal value As String)
            mvarWallFree1 = value
        End Set
    End Property

    Public Property WallFree2() As String
        Get
            WallFree2 = mvarWallFree2
        End Get
        Set(ByVal value As String)
            mvarWallFree2 = value
        End Set
    End Property

    Public Property WallFree3() As String
        Get
            WallFree3 = mvarWallFree3
        End Get
        Set(ByVal value As String)
            mvarWallFree3 = value
        End Set
    End Property

    Public Property ApplicationName() As String
        Get
            ApplicationName = mvarApplicationName
        End Get
        Set(ByVal Value As String)
            mvarApplicationName = Value
        End Set
    End Property

    Public Property ApplicationVersion() As String
        Get
            ApplicationVersion = mvarApplicationVersion
        End Get
        Set(ByVal value As String)
            mvarApplicationVersion = value
        End Set
    End Property

    ''' <summary>
    ''' PartNumber reads and writes mvarPartNo. AssemblyPartNumber and CustomerPartNumber likewise
    ''' map to shorter field names, so search by field when tracing a value.
    ''' </summary>
    Public Property PartNumber() As String
        Get
            PartNumber = mvarPartNo
        End Get
        Set(ByVal Value As String)
            mvarPartNo = Value
        End Set
    End Property

    ''' <summary>
    ''' Nothing until a caller assigns it.
    ''' </summary>
    Public Property QuoteInfo() As ManifoldQuoteInfo
        Get
            QuoteInfo = mvarQuoteInfo
        End Get
        Set(ByVal value As ManifoldQuoteInfo)
            mvarQuoteInfo = value
        End Set
    End Property


    Public Property Revision() As String
        Get
            Revision = mvarRevision
        End Get
        Set(ByVal Value As String)
            mvarRevision = Value
        End Set
    End Property


    Public Property ItemID() As String
        Get
            ItemID = mvarItemID
        End Get
        Set(ByVal value As String)
            mvarItemID = value
        End Set
    End Property


    Public Property ReleaseDate() As String
        Get
            ReleaseDate = mvarReleaseDate
        End Get
        Set(ByVal Value As String)
            mvarReleaseDate = Value
        End Set
    End Property

    Public Property WrittenBy() As String
        Get
            WrittenBy = mvarWrittenBy
        End Get
        Set(ByVal Value As String)
            mvarWrittenBy = Value
        End Set
    End Property


    Public Property StockSize() As String
        Get
            StockSize = mvarStockSize
        End Get
        Set(ByVal Value As String)
            mvarStockSize = Value
        End Set
    End Property


    Public Property Customer() As String
        Get
            Customer = mvarCustomer
        End Get
        Set(ByVal Value As String)
            mvarCustomer = Value
        End Set
    End Property

    Public Property AssemblyPartNumber() As String
        Get
            AssemblyPartNumber = mvarAssyPartNo
        End Get
        Set(ByVal Value As String)
            mvarAssyPartNo = Value
        End Set
    End Property

    Public Property CustomerPartNumber() As String
        Get
            CustomerPartNumber = mvarCustPartNo
        End Get
        Set(ByVal Value As String)
            mvarCustPartNo = Value
        End Set
    End Property

    Public Property Reference() As String
        Get
            Reference = mvarReference
        End Get
        Set(ByVal Value As String)
            mvarReference = Value
        End Set
    End Property

    Public Property Property1() As String
        Get
            Property1 = mvarProperty1
        End Get
        Set(ByVal Value As String)
            mvarProperty1 = Value
        End Set
    End Property

    Public Property Property2() As String
        Get
            Property2 = mvarProperty2
        End Get
        Set(ByVal Value As String)
            mvarProperty2 = Value
        End Set
    End Property

    Public Property Property3() As String
        Get
            Property3 = mvarProperty3
        End Get
        Set(ByVal Value As String)
            mvarProperty3 = Value
        End Set
    End Property

    Public Property Property4() As String
        Get
            Property4 = mvarProperty4
        End Get
        Set(ByVal Value As String)
            mvarProperty4 = Value
        End Set
    End Property

    Public Property Property5() As String
        Get
            Property5 = mvarProperty5
        End Get
        Set(ByVal Value As String)
            mvarProperty5 = Value
        End Set
    End Property

    Public Property ThreadedPlugType() As String
        Get
            ThreadedPlugType = mvarThreadedPlugType
        End Get
        Set(ByVal value As String)
            mvarThreadedPlugType = value
        End Set
    End Property

    Public Property ExpanderPlugType() As String
        Get
            ExpanderPlugType = mvarExpanderPlugType
        End Get
        Set(ByVal value As String)
            mvarExpanderPlugType = value
        End Set
    End Property

    Public Property TestingRequired() As String
        Get
            TestingRequired = mvarTestingRequired
        End Get
        Set(ByVal value As String)
            mvarTestingRequired = value
        End Set
    End Property

    ''' <summary>
    ''' Recounted on every read. A cavity counts as a footprint when its CavityID equals its
    ''' FootPrintID. With no cavities the loop is skipped and the result is 0.
    ''' </summary>
    Public ReadOnly Property NumberOfFootPrints() As Short
        Get
            Dim Cavity As Cavity
            ' Reset before counting, so the field holds only the latest count.
            mvarNumberOfFootPrints = 0

            ' Cavities are fetched by position, from 1 up to NumberOfCavities.
            For i As Short = 1 To NumberOfCavities
                ' The upper bound is read once, before the loop starts. With NumberOfCavities at 0
                ' or below the body never runs, and GetCavity is called once per position from 1
                ' upward.
                Cavity = GetCavity(i)
                ' For example, cavities whose CavityID and FootPrintID pairs are (A,A), (B,A) and
                ' (C,C) give a count of 2, because only the first and third match.
                If Cavity.CavityID = Cavity.FootPrintID Then
                    ' CShort(1) keeps the sum a Short. Under Option Strict On, adding the Integer
                    ' literal 1 would give an Integer that cannot be assigned back without a
                    ' conversion. Going past 32767 throws OverflowException.
                    mvarNumberOfFootPrints += CShort(1)
                End If
            Next i
            ' Each read rewrites mvarNumberOfFootPrints, so the field reflects the cavities only
            ' as of the most recent read of this property.
            NumberOfFootPrints = mvarNumberOfFootPrints

        End Get
    End Property

    ''' <summary>
    ''' The getter always reports "5.0", whatever value has been assigned. The assigned value is
    ''' kept in mvarVESTXMLVersion.
    ''' </summary>
    Public Property VEST_XML_Version() As String
        Get
            VEST_XML_Version = "5.0"
        End Get
        Set(ByVal value As String)
            mvarVESTXMLVersion = value
        End Set
    End Property

    Public Property ManifoldState() As String
        Get
            ManifoldState = mvarManifoldState
        End Get
        Set(ByVal Value As String)
            mvarManifoldState = Value
        End Set
    End Property

    Public Property ManifoldName() As String
        Get
            ManifoldName = mvarManifoldName
        End Get
        Set(ByVal Value As String)
            mvarManifoldName = Value
        End Set
    End Property


    ''' <summary>
    ''' LocationID maps to mvarManifoldLocationID. The property and field names differ, as they do
    ''' for PartNumber.
    ''' </summary>
    Public Property LocationID() As String
        Get
            LocationID = mvarManifoldLocationID
        End Get
        Set(ByVal Value As String)
            mvarManifoldLocationID = Value
        End Set
    End Property


    Public Property BlockMaterial() As String
        Get
            BlockMaterial = mvarBlockMaterial
        End Get
        Set(ByVal Value As String)
            mvarBlockMaterial = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns the stored counter rather than counting CavityCollection.
    ''' </summary>
    Public ReadOnly Property NumberOfCavities() As Short
        Get
            NumberOfCavities = mvarNumberOfCavities
        End Get
    End Property

    ''' <summary>
    ''' These counters, like NumberOfCavities, return stored fields. NoOfEmbossTexts and
    ''' NoOfMaterialXSections count their collections live, so the two kinds of count can disagree.
    ''' </summary>
    Public ReadOnly Property NumberOfUnderCut() As Short
        Get
            NumberOfUnderCut = mvarNumberofUnderCut
        End Get
    End Property

    Public ReadOnly Property NumberOfSlot() As Short
        Get
            NumberOfSlot = mvarNumberOfSlot
        End Get
    End Property


    Public ReadOnly Property NumberOfOring() As Short
        Get
            NumberOfOring = mvarNumberOfOring
        End Get
    End Property

    Public ReadOnly Property NoOfConstructionPort() As Short
        Get
            NoOfConstructionPort = mvarNoOfConstructionPorts
        End Get
    End Property

    Public ReadOnly Property NumberOfNets() As Short
        Get
            NumberOfNets = mvarNumberOfNets
        End Get
    End Property


    Public ReadOnly Property NoOfMountingHoles() As Short
        Get
            NoOfMountingHoles = mvarNoOfMountingHoles
        End Get
    End Property

    Public Property FaceFreeValves() As Short
        Get
            FaceFreeValves = mvarFaceFreeValves
        End Get
        Set(ByVal Value As Short)
            mvarFaceFreeValves = Value
        End Set
    End Property

    Public Property FaceFreePorts() As Short
        Get
            FaceFreePorts = mvarFaceFreePorts
        End Get
        Set(ByVal Value As Short)
            mvarFaceFreePorts = Value
        End Set
    End Property

    ''' <summary>
    ''' Face flag 1 is the top, per the field labels. The other faces use 2 front, 4 bottom, 8 left,
    ''' 16 right and 32 back.
    ''' </summary>
    Public Property IsTopFreeOfValves() As Boolean
        Get
            IsTopFreeOfValves = mvarIsFreeValves1
        End Get
        Set(ByVal Value As Boolean)
            mvarIsFreeValves1 = Value
        End Set
    End Property

    Public Property IsFrontFreeOfValves() As Boolean
        Get
            IsFrontFreeOfValves = mvarIsFreeValves2
        End Get
        Set(ByVal Value As Boolean)
            mvarIsFreeValves2 = Value
        End Set
    End Property

    Public Property IsBottomFreeOfValves() As Boolean
        Get
            IsBottomFreeOfValves = mvarIsFreeValves4
        End Get
        Set(ByVal Value As Boolean)
            mvarIsFreeValves4 = Value
        End Set
    End Property

    Public Property IsLeftFreeOfValves() As Boolean
        Get
            IsLeftFreeOfValves = mvarIsFreeValves8
        End Get
        Set(ByVal Value As Boolean)
            mvarIsFreeValves8 = Value
        End Set
    End Property

    Public Property IsRightFreeOfValves() As Boolean
        Get
            IsRightFreeOfValves = mvarIsFreeValves16
        End Get
        Set(ByVal Value As Boolean)
            mvarIsFreeValves16 = Value
        End Set
    End Property

    Public Property IsBackFreeOfValves() As Boolean
        Get
            IsBackFreeOfValves = mvarIsFreeValves32
        End Get
        Set(ByVal Value As Boolean)
            mvarIsFreeValves32 = Value
        End Set
    End Property

    ''' <summary>
    ''' Port flags use the same face numbering as the valve flags. A face can be marked free of
    ''' valves and free of ports independently.
    ''' </summary>
    Public Property IsTopFreeOfPorts() As Boolean
        Get
            IsTopFreeOfPorts = mvarIsFreePorts1
        End Get
        Set(ByVal Value As Boolean)
            mvarIsFreePorts1 = Value
        End Set
    End Property

    Public Property IsFrontFreeOfPorts() As Boolean
        Get
            IsFrontFreeOfPorts = mvarIsFreePorts2
        End Get
        Set(ByVal Value As Boolean)
            mvarIsFreePorts2 = Value
        End Set
    End Property

    Public Property IsBottomFreeOfPorts() As Boolean
        Get
            IsBottomFreeOfPorts = mvarIsFreePorts4
        End Get
        Set(ByVal Value As Boolean)
            mvarIsFreePorts4 = Value
        End Set
    End Property

    Public Property IsLeftFreeOfPorts() As Boolean
        Get
            IsLeftFreeOfPorts = mvarIsFreePorts8
        End Get
        Set(ByVal Value As Boolean)
            mvarIsFreePorts8 = Value
        End Set
    End Property

    Public Property IsRightFreeOfPorts() As Boolean
        Get
            IsRightFreeOfPorts = mvarIsFreePorts16
        End Get
        Set(ByVal Value As Boolean)
            mvarIsFreePorts16 = Value
        End Set
    End Property

    Public Property IsBackFreeOfPorts() As Boolean
        Get
            IsBackFreeOfPorts = mvarIsFreePorts32
        End Get
        Set(ByVal Value As Boolean)
            mvarIsFreePorts32 = Value
        End Set
    End Property

    ''' <summary>
    ''' Origin values are text that is stored and returned unchanged. No parsing or unit conversion
    ''' happens here.
    ''' </summary>
    Public Property OriginX() As String
        Get
            OriginX = mvarOriginX
        End Get
        Set(ByVal Value As String)
            mvarOriginX = Value
        End Set
    End Property

    Public Property OriginY() As String
        Get
            OriginY = mvarOriginY
        End Get
        Set(ByVal Value As String)
            mvarOriginY = Value
        End Set
    End Property


    Public Property OriginZ() As String
        Get
            OriginZ = mvarOriginZ
        End Get
        Set(ByVal Value As String)
            mvarOriginZ = Value
        End Set
    End Property

    Public Property SchematicFile() As String
        Get
            SchematicFile = mvarSchematicFile
        End Get
        Set(ByVal Value As String)
            mvarSchematicFile = Value
        End Set
    End Property

    ''' <summary>
    ''' Kept as text, unlike the Short counters, so it can hold any string, including one that is
    ''' not a number.
    ''' </summary>
    Public Property NumberOfAxis() As String
        Get
            NumberOfAxis = mvarNoOfAxis
        End Get
        Set(ByVal Value As String)
            mvarNoOfAxis = Value
        End Set
    End Property

    ''' <summary>
    ''' Block dimensions, like the origin coordinates, are kept as text. Nothing here parses or
    ''' range-checks them.
    ''' </summary>
    Public Property BlockLength() As String
        Get
            BlockLength = mvarBlockLength
        End Get
        Set(ByVal Value As String)
            mvarBlockLength = Value
        End Set
    End Property

    Public Property BlockWidth() As String
        Get
            BlockWidth = mvarBlockWidth
        End Get
        Set(ByVal Value As String)
            mvarBlockWidth = Value
        End Set
    End Property

    Public Property BlockHeight() As String
        Get
            BlockHeight = mvarBlockHeight
        End Get
        Set(ByVal Value As String)
            mvarBlockHeight = Value
        End Set
    End Property

    Public Property MountingFace() As String
        Get
            MountingFace = mvarMountingFace
        End Get
        Set(ByVal Value As String)
            mvarMountingFace = Value
        End Set
    End Property

    ''' <summary>
    ''' LengthUnit feeds the default of NoseToSidePortClearance. A value of INCH in any letter case
    ''' switches that default to 0.03, so changing the unit can change what that property reads.
    ''' </summary>
    Public Property LengthUnit() As String
        Get
            LengthUnit = mvarLengthUnit
        End Get
        Set(ByVal Value As String)
            mvarLengthUnit = Value
        End Set
    End Property

    Public Property FlowUnit() As String
        Get
            FlowUnit = mvarFlowUnit
        End Get
        Set(ByVal Value As String)
            mvarFlowUnit = Value
        End Set
    End Property

    Public Property PressureUnit() As String
        Get
            PressureUnit = mvarPressureUnit
        End Get
        Set(ByVal Value As String)
            mvarPressureUnit = Value
        End Set
    End Property

    ''' <summary>
    ''' Machining allowances are plain Doubles with no unit attached. They are read in whatever
    ''' length unit the caller uses, and nothing here converts them when LengthUnit changes.
    ''' </summary>
    Public Property MachiningAllowanceLength() As Double
        Get
            MachiningAllowanceLength = mvarMachiningAllowanceLength
        End Get
        Set(ByVal value As Double)
            mvarMachiningAllowanceLength = value
        End Set
    End Property

    Public Property MachiningAllowanceWidth() As Double
        Get
            MachiningAllowanceWidth = mvarMachiningAllowanceWidth
        End Get
        Set(ByVal value As Double)
            mvarMachiningAllowanceWidth = value
        End Set
    End Property

    Public Property MachiningAllowanceHeight() As Double
        Get
            MachiningAllowanceHeight = mvarMachiningAllowanceHeight
        End Get
        Set(ByVal value As Double)
            mvarMachiningAllowanceHeight = value
        End Set
    End Property


    Public Property MCAllwInnerBlockThick() As Double
        Get
            MCAllwInnerBlockThick = mvarMCAllwInnerBlockThick
        End Get
        Set(ByVal value As Double)
            mvarMCAllwInnerBlockThick = value
        End Set
    End Property


    ''' <summary>
    ''' Zero means "not set". Reading it then gives 0.03 when LengthUnit is INCH in any letter case,
    ''' and 0.8 for any other or unset unit. The stored zero is kept, so a later change of
    ''' LengthUnit changes what is read.
    ''' </summary>
    Public Property NoseToSidePortClearance() As Double
        Get
            Dim DefaultVal As Double
            ' Negative values pass through unchanged. Only an exact 0 is replaced by a default.
            DefaultVal = mvarNoseToSidePortClearance
            ' A stored 0 cannot be read back as 0, because it always yields one of the defaults.
            If DefaultVal = 0 Then
                ' UCase makes the unit match independent of letter case, so "inch" and "Inch" both
                ' take the 0.03 default.
                If UCase(LengthUnit) = "INCH" Then
                    ' For example, with the field at 0 and LengthUnit "inch" a read returns 0.03.
                    ' After the field is set to 1.2, a read returns 1.2 whatever the unit.
                    DefaultVal = 0.03

                Else
                    ' A LengthUnit of "mm", an empty string or Nothing all land here and give 0.8.
                    DefaultVal = 0.8
                End If
            End If
            NoseToSidePortClearance = DefaultVal
        End Get
        Set(ByVal value As Double)
            ' Assigning 0 brings back the unit-based default on the next read.
            mvarNoseToSidePortClearance = value
        End Set
    End Property


    Public Property MCAllwSurfaceThick() As Double
        Get
            MCAllwSurfaceThick = mvarMCAllwSurfaceThick
        End Get
        Set(ByVal value As Double)
            mvarMCAllwSurfaceThick = value
        End Set
    End Property

    ''' <summary>
    ''' Each call with an invalid face index appends one line to this message, and earlier lines are
    ''' kept.
    ''' </summary>
    Public ReadOnly Property ErrorMessage() As String
        Get
            ' Reading the message does not clear it. A caller checking for a new error has to
            ' compare against the text it saw before.
            ErrorMessage = StrErrorMessage
        End Get
    End Property

    ''' <summary>
    ''' The lower and upper limits are independent text fields. Nothing here compares them, so a
    ''' lower limit above its upper limit is stored as given.
    ''' </summary>
    Public Property SlendernessRatio1LowerLimit() As String
        Get
            SlendernessRatio1LowerLimit = mvarSR1LowerLimit
        End Get
        Set(ByVal Value As String)
            mvarSR1LowerLimit = Value
        End Set
    End Property

    Public Property SlendernessRatio2LowerLimit() As String
        Get
            SlendernessRatio2LowerLimit = mvarSR2LowerLimit
        End Get
        Set(ByVal Value As String)
            mvarSR2LowerLimit = Value
        End Set
    End Property

    Public Property SlendernessRatio1UpperLimit() As String
        Get
            SlendernessRatio1UpperLimit = mvarSR1UpperLimit
        End Get
        Set(ByVal Value As String)
            mvarSR1UpperLimit = Value
        End Set
    End Property

    Public Property SlendernessRatio2UpperLimit() As String
        Get
            SlendernessRatio2UpperLimit = mvarSR2UpperLimit
        End Get
        Set(ByVal Value As String)
            mvarSR2UpperLimit = Value
        End Set
    End Property

    Public Property SlendernessRatio() As String
        Get
            SlendernessRatio = mvarSlendernessRatio1
        End Get
        Set(ByVal Value As String)
            mvarSlendernessRatio1 = Value
        End Set
    End Property

    Public Property SlendernessRatio2() As String
        Get
            SlendernessRatio2 = mvarSlendernessRatio2
        End Get
        Set(ByVal Value As String)
            mvarSlendernessRatio2 = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns the field, which starts at 0. NoOfEmbossTexts counts the collection instead.
    ''' </summary>
    Public ReadOnly Property NumberOfEmbossText() As Short
        Get
            NumberOfEmbossText = mvarNumberOfEmbossText
        End Get
    End Property

    ''' <summary>
    ''' A live count of the emboss text collection. CType to Short throws OverflowException above
    ''' 32767 items.
    ''' </summary>
    Public ReadOnly Property NoOfEmbossTexts() As Short
        Get
            NoOfEmbossTexts = CType(mvarembossTextCollection.Count, Short)
        End Get
    End Property

    Public ReadOnly Property NoOfMaterialXSections() As Short
        Get
            ' Counts MaterialCollection live. New creates that collection empty, so a new object
            ' reports 0. CType to Short throws OverflowException above 32767 items.
            NoOfMaterialXSections = CType(MaterialCollection.Count, Short)
        End Get
    End Property


    ''' <summary>
    ''' Nothing until a caller assigns it.
    ''' </summary>
    Public Property ProjectDetail() As ProjectDetails
        Get
            ProjectDetail = mvarProjectDetail
        End Get
        Set(ByVal value As ProjectDetails)
            mvarProjectDetail = value
        End Set
    End Property


    Public Property ParentPartNumber() As String
        Get
            ParentPartNumber = mvarParentPartNumber
        End Get
        Set(ByVal value As String)
            mvarParentPartNumber = value
        End Set
    End Property

    Public Property RevisionDetail() As RevisionDetails
        Get
            ' No default is assigned, so this returns Nothing until a caller sets it.
            RevisionDetail = mvarRevisionDetails
        End Get
        Set(ByVal value As RevisionDetails)
            mvarRevisionDetails = value
        End Set
    End Property

    Public Property DWGTitle2() As String
        Get
            DWGTitle2 = mvarDWGTitle2
        End Get
        Set(ByVal Value As String)
            mvarDWGTitle2 = Value
        End Set
    End Property
    Public Property QuoteNumber() As String
        Get
            QuoteNumber = mvarQuoteNumber
        End Get
        Set(ByVal Value As String)
            mvarQuoteNumber = Value
        End Set
    End Property

    Public Property OrderNumber() As String
        Get
            OrderNumber = mvarOrderNumber
        End Get
        Set(ByVal Value As String)
            mvarOrderNumber = Value
        End Set
    End Property

    ''' <summary>
    ''' VB allows fields to be declared after the members that use them. These fields back the
    ''' properties above just as if they were declared at the top.
    ''' </summary>
    Private mvarItemID As String

    Private mvarThreadedPlugType As String
    Private mvarExpanderPlugType As String

    Private mvarTestingRequired As String

    Private mvarProjectDetail As ProjectDetails
    Private mvarParentPartNumber As String
    Private mvarRevisionDetails As RevisionDetails

    Private mvarDWGTitle2 As String
    Private mvarQuoteNumber As String
    Private mvarOrderNumber As String

    Private mvarRegionCode As String
    Private mvarRegionalDecimalSeperator As String

    Private mvarMaterialProperties As MaterialProperties

    ''' <summary>
    ''' FaceIndex must be one of the face bits 1, 2, 4, 8, 16 or 32. Any other value adds a line to
    ''' the error message and returns Nothing, because FaceData is then never assigned.
    ''' </summary>
    Public Function GetFaceDistance1(ByVal FaceIndex As Short) As String
        ' FaceData is assigned only in the valid cases. On the error path it keeps its default of
        ' Nothing, and that is what the caller receives.
        Dim FaceData As String
        ' Select Case matches single values, so a combination of face bits such as 3 (top plus
        ' front) or 12 is rejected like any other number.
        Select Case FaceIndex
            Case 1
                FaceData = mvarFace1Distance1
            Case 2
                FaceData = mvarFace2Distance1
            Case 4
                FaceData = mvarFace4Distance1
            Case 8
                FaceData = mvarFace8Distance1
            Case 16
                FaceData = mvarFace16Distance1
            Case 32
                FaceData = mvarFace32Distance1
            Case Else
                ' When a message is already pending, the new one follows a line break, so earlier
                ' errors survive.
                If StrErrorMessage <> "" Then
                    ' For example, GetFaceDistance1(3) after an earlier error appends a CRLF and
                    ' then "Invalid FaceIndex : 3 , Choose a index between 1,2,4,8,16 or 32", with
                    ' the Short written as plain digits.
                    StrErrorMessage += vbCrLf & "Invalid FaceIndex : " & FaceIndex & " , Choose a index between 1,2,4,8,16 or 32"
                Else
                    ' In VB string comparison a Nothing message counts as empty, so the first
                    ' error lands here without a leading line break.
                    StrErrorMessage = "Invalid FaceIndex : " & FaceIndex & " , Choose a index between 1,2,4,8,16 or 32"
                End If

        End Select
        ' Returns the stored text as is. That text is Nothing for a valid face whose first
        ' distance was never set, so a Nothing result does not by itself mean the index was
        ' invalid.
        Return FaceData
    End Function
    ''' <summary>
    ''' Takes the same face bits as GetFaceDistance1. The Object result is never assigned, so it is
    ''' always Nothing. An invalid index stores nothing and only records the error.
    ''' </summary>
    Public Function SetFaceDistance1(ByVal FaceIndex As Short, ByVal faceData As String) As Object
        ' Only the first distance of the chosen face is written. The second, third and fourth
        ' distance fields are left untouched.
        Select Case FaceIndex
            Case 1
                ' Any string, including Nothing or an empty one, is stored without checks.
                ' GetFaceDistance1 with the same index then returns it.
                mvarFace1Distance1 = faceData
            Case 2
                mvarFace2Distance1 = faceData
            Case 4
                mvarFace4Distance1 = faceData
            Case 8
                mvarFace8Distance1 = faceData
            Case 16
                mvarFace16Distance1 = faceData
            Case 32
                mvarFace32Distance1 = faceData
            Case Else
                ' Uses the same appending rule as the getter, so errors from both calls collect in
                ' one message.
                If StrErrorMessage <> "" Then
                    StrErrorMessage += vbCrLf & "Invalid FaceIndex : " & FaceIndex & " , Choose a index between 1,2,4,8,16 or 32"
                Else
                    StrErrorMessage = "Invalid FaceIndex : " & FaceIndex & " , Choose a index between 1,2,4,8,16 or 32"
                End If

        End Select
    End Function

End Class

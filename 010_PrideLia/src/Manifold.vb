' Holds the design data of one manifold block as a COM-visible object: identification and
' title-block text, block size and units, machining allowances, per-face distances and free-face
' flags, cost factors and counts of features. Most members are plain properties over private
' fields. A few work out their result instead: NumberOfFootPrints walks the cavities through
' GetCavity, NumberOfDrills counts one of two drill hashtables, and NoseToSidePortClearance
' substitutes a unit-based default for a zero value. The constructor creates the feature
' collections and the quote and project detail objects, so those members can be used right after
' construction. Faces are addressed by the index values 1, 2, 4, 8, 16 and 32, and a bad face
' index is recorded by appending text to StrErrorMessage, which ErrorMessage exposes.
<ComClass(Manifold.ClassId, Manifold.InterfaceId, Manifold.EventsId)> _
Partial Public Class Manifold


#Region "Declaration Section"

    ''' <summary>
    ''' These are the COM registration GUIDs passed to the ComClass attribute. Changing any of them
    ''' gives COM clients a different class, interface or event identity, so registrations and
    ''' clients built against the old values no longer match.
    ''' </summary>
    Public Const ClassId As String = "d1bc5469-783a-4259-bcf8-29c367a0a8ed"
    Public Const InterfaceId As String = "7c0ba4db-3db8-417a-bb10-f38cea43c950"
    Public Const EventsId As String = "ee3e0fdb-f42b-4d9c-8a8d-b7aa8eaa6313"

#Region "New and private variables area"
    Private mvarManifoldName As String
    Private mvarManifoldLocationID As String
    Private mvarVESTXMLVersion As String
    Private mvarManifoldState As String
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
    ''' Feature counters are Short fields kept apart from the collections they describe. The
    ''' read-only count properties return these fields rather than the collection sizes, so a count
    ''' matches its collection only when the field is updated along with it.
    ''' </summary>
    Private mvarNumberOfCavities As Short
    Private mvarQuoteInfo As ManifoldQuoteInfo
    Private mvarAutoRelocateStampings As Boolean = True
    Private mvarNumberofUnderCut As Short
    Private mvarNumberOfSlot As Short
    Private mvarNumberOfOring As Short
    Private mvarNumberOfFootPrints As Short
    Private mvarNumberOfEmbossText As Short = 0
    Private mvarNoOfConstructionPorts As Short
    Private mvarNumberOfNets As Short
    Private mvarNoOfMountingHoles As Short
    Private mvarFaceFreeValves As Short
    Private mvarFaceFreePorts As Short
    ''' <summary>
    ''' Origin coordinates, block dimensions, units and the mounting face are held as text, so any
    ''' arithmetic on them needs a conversion first.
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
    ''' Allowances and clearances are Doubles, unlike the block dimensions above, and start at 0
    ''' until assigned.
    ''' </summary>
    Private mvarMachiningAllowanceLength As Double
    Private mvarMachiningAllowanceWidth As Double
    Private mvarMachiningAllowanceHeight As Double
    Private mvarMCAllwInnerBlockThick As Double
    Private mvarMCAllwSurfaceThick As Double
    Private mvarNoseToSidePortClearance As Double
    Private mvarNoseClearance As Double
    ''' <summary>
    ''' These three wall values are text, exposed unchanged through WallFree1, WallFree2 and
    ''' WallFree3.
    ''' </summary>
    Private mvarWallFree1 As String
    Private mvarWallFree2 As String
    Private mvarWallFree3 As String
    ''' <summary>
    ''' There are four sets of per-face distance text, one field per face. The number after Face is
    ''' the face index used by GetFaceDistance1 and SetFaceDistance1, and the trailing digit picks
    ''' the set; those two methods reach only the first set.
    ''' </summary>
    Private mvarFace1Distance1 As String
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
    ''' <summary>
    ''' There are three flags per face (free of valves, free of ports, flush), each suffixed with
    ''' the face index, so the six faces use 18 Boolean fields, all False by default.
    ''' </summary>
    Private mvarIsFreeValves1 As Boolean
    Private mvarIsFreePorts1 As Boolean
    Private mvarIsFlush1 As Boolean
    Private mvarIsFreeValves2 As Boolean
    Private mvarIsFreePorts2 As Boolean
    Private mvarIsFlush2 As Boolean
    Private mvarIsFreeValves4 As Boolean
    Private mvarIsFreePorts4 As Boolean
    Private mvarIsFlush4 As Boolean
    Private mvarIsFreeValves8 As Boolean
    Private mvarIsFreePorts8 As Boolean
    Private mvarIsFlush8 As Boolean
    Private mvarIsFreeValves16 As Boolean
    Private mvarIsFreePorts16 As Boolean
    Private mvarIsFlush16 As Boolean
    Private mvarIsFreeValves32 As Boolean
    Private mvarIsFreePorts32 As Boolean
    Private mvarIsFlush32 As Boolean
    ''' <summary>
    ''' Slenderness ratios and their limits are held as text, each with its own property.
    ''' </summary>
    Private mvarSlendernessRatio1 As String
    Private mvarSlendernessRatio2 As String
    Private mvarCostFactorBlockSize As Double
    Private mvarCostFactorDrillLength As Double
    ''' <summary>
    ''' These are Microsoft.VisualBasic.Collection instances. Their items are numbered from 1, keys
    ''' are optional, and keys are compared without regard to letter case.
    ''' </summary>
    Private CavityCollection As Collection
    Private ConstructionPortColl As Collection
    ''' <summary>
    ''' These hold the straight and angular drill diameter lists. NumberOfDrills reports the entry
    ''' count of one or the other.
    ''' </summary>
    Private DrillDiaListCol As Hashtable
    Private AngularDrillDiaListCol As Hashtable
    Private NetCollection As Collection
    ''' <summary>
    ''' This collection is keyed by net name, and each item is the Net.NetTreeNode array passed to
    ''' AddNodesToTreedNodeColl.
    ''' </summary>
    Private TreeNodeColl As Collection
    Private MountingHoleColl As Collection
    Private mvarembossTextCollection As Collection
    Private FootPrintsCollection As Collection
    Private UnderCutCollection As Collection
    Private SlotCollection As Collection
    Private OringCollection As Collection
    Private CutoutCollection As Collection
    Private MaterialCollection As Collection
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
    Private mvarNoOfComponentCartridges As Short
    Private mvarNoOfOrificePlugs As Short
    Private mvarNoOfComponentPatterns As Short
    Private mvarNoOfExternalPorts As Short
    Private mvarNoOfExternalPortFlanges As Short
    Private mvarDesignSize As Double
    ''' <summary>
    ''' This constant holds pi to 15 significant digits.
    ''' </summary>
    Private Const AngleConverter As Double = 3.14159265358979
    Private collCrossPilotConnections As Collection
    Private mvarWallSameNet As Double
    Private mvarAngleHole_Clearance As Double
    Private mvarCavitySinkIncrement As Double
    Private mvarMaxBetaForDrill As Double
    Private mvarMaxBetaForPort As Double
    Private mvarWriteMinInfoInXML As Boolean = False
    Private mvarTestingRequired As String
    Private mvarThreadedPlugType As String
    Private mvarExpanderPlugType As String

    Private mvarProjectDetail As ProjectDetails
    Private mvarRegionCode As String
    Private mvarRegionalDecimalSeperator As String

    Private mvarMaterialProperties As MaterialProperties
#End Region

    Public Sub New()
        ' The containers are created up front so that count members such as NoOfEmbossTexts,
        ' NoOfMaterialXSections and NumberOfDrills can read Count on a fresh manifold without a
        ' Nothing check.
        CavityCollection = New Collection()
        DrillDiaListCol = New Hashtable()
        AngularDrillDiaListCol = New Hashtable()
        ConstructionPortColl = New Collection()
        NetCollection = New Collection()
        MountingHoleColl = New Collection()
        mvarembossTextCollection = New Collection()
        FootPrintsCollection = New Collection()
        TreeNodeColl = New Collection()
        MaterialCollection = New Collection()
        UnderCutCollection = New Collection()
        SlotCollection = New Collection()
        OringCollection = New Collection()
        CutoutCollection = New Collection()
        ' The other Short counters start at the default value of 0.
        mvarNoOfMountingHoles = 0
        collCrossPilotConnections = New Collection()
        mvarWriteMinInfoInXML = False
        ' Creating these here means QuoteInfo and ProjectDetail return objects rather than Nothing
        ' on a new manifold, until a setter replaces them.
        mvarQuoteInfo = New ManifoldQuoteInfo()
        mvarProjectDetail = New ProjectDetails()
    End Sub

#End Region


#Region "Properties"

    Public Property WriteMinInfoInXML() As Boolean
        Get
            Return mvarWriteMinInfoInXML

        End Get
        Set(ByVal value As Boolean)
            mvarWriteMinInfoInXML = value
        End Set
    End Property

    Public Property MaxBetaForDrill() As Double
        Get
            Return mvarMaxBetaForDrill

        End Get
        Set(ByVal value As Double)
            mvarMaxBetaForDrill = value
        End Set
    End Property

    Public Property MaxBetaForPort() As Double
        Get
            Return mvarMaxBetaForPort

        End Get
        Set(ByVal value As Double)
            mvarMaxBetaForPort = value
        End Set
    End Property

    Public Property CavitySinkIncrement() As Double
        Get
            Return mvarCavitySinkIncrement

        End Get
        Set(ByVal value As Double)
            mvarCavitySinkIncrement = value
        End Set
    End Property

    Public Property WallthicknessInSameNet() As String
        Get
            ' The field is a Double but the property is a String, so the number is turned into
            ' text on each read, formatted with the current culture's decimal separator.
            Return Me.mvarWallSameNet
        End Get
        Set(ByVal value As String)
            ' The text is converted to Double on assignment. Non-numeric text such as "abc" or an
            ' empty string throws InvalidCastException, and "2.5" stores 2.5 where the culture
            ' uses a point as its decimal separator.
            Me.mvarWallSameNet = value
        End Set
    End Property

    Public Property AngleHoleClearance() As Double
        Get
            Return Me.mvarAngleHole_Clearance
        End Get
        Set(ByVal value As Double)
            Me.mvarAngleHole_Clearance = value
        End Set
    End Property


#Region "Additional Properties"

    ''' <summary>
    ''' Collection.Remove throws when no item has this key. The empty Catch absorbs that and any
    ''' other exception, so the call returns silently whether or not the net was present.
    ''' </summary>
    Public Sub RemoveNetFromTreedNodeColl(ByVal NetName As String)
        Try
            Me.TreeNodeColl.Remove(NetName)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Keys must be unique regardless of letter case, so adding a second array under "N1" or "n1"
    ''' throws. The Catch then discards the new array and the first one stays. To replace an entry,
    ''' call RemoveNetFromTreedNodeColl first.
    ''' </summary>
    Public Sub AddNodesToTreedNodeColl(ByVal NetName As String, ByVal Nodes() As Net.NetTreeNode)
        Try
            Me.TreeNodeColl.Add(Nodes, NetName)
        Catch ex As Exception

        End Try
    End Sub

    Public Property DesignSize() As Double
        Get
            ' Assigning to the property name sets the value the getter returns, the same as
            ' Return. Many getters in this class use this form.
            DesignSize = Me.mvarDesignSize
        End Get
        Set(ByVal value As Double)
            Me.mvarDesignSize = value
        End Set
    End Property

    Public Property MaterialXSectionListName() As String
        Get
            MaterialXSectionListName = Me.mvarMaterialXSectionListName
        End Get
        Set(ByVal value As String)
            mvarMaterialXSectionListName = value
        End Set
    End Property

    Public Property XDrillLibraryName() As String
        Get
            XDrillLibraryName = Me.mvarXDrillLibraryName
        End Get
        Set(ByVal value As String)
            Me.mvarXDrillLibraryName = value
        End Set
    End Property

    Public Property DrillDiaListName() As String
        Get
            DrillDiaListName = Me.mvarDrillDiaListName
        End Get
        Set(ByVal value As String)
            Me.mvarDrillDiaListName = value
        End Set
    End Property

    Public Property NoOfComponentCartridges() As Short
        Get
            NoOfComponentCartridges = Me.mvarNoOfComponentCartridges
        End Get
        Set(ByVal value As Short)
            Me.mvarNoOfComponentCartridges = value
        End Set
    End Property


    Public Property NoOfOrificePlugs() As Short
        Get
            Return Me.mvarNoOfOrificePlugs

        End Get
        Set(ByVal value As Short)
            Me.mvarNoOfOrificePlugs = value
        End Set
    End Property

    Public Property NoOfComponentPatterns() As Short
        Get
            NoOfComponentPatterns = Me.mvarNoOfComponentPatterns
        End Get
        Set(ByVal value As Short)
            Me.mvarNoOfComponentPatterns = value
        End Set
    End Property


    Public Property NoOfExternalPorts() As Short
        Get
            NoOfExternalPorts = Me.mvarNoOfExternalPorts
        End Get
        Set(ByVal value As Short)
            Me.mvarNoOfExternalPorts = value
        End Set
    End Property

    Public Property NoOfExternalPortFlanges() As Short
        Get
            NoOfExternalPortFlanges = Me.mvarNoOfExternalPortFlanges
        End Get
        Set(ByVal value As Short)
            Me.mvarNoOfExternalPortFlanges = value
        End Set
    End Property


    Public Property DecimalSeparatorForOutPut() As String
        Get
            Return mvarDecimalSeparatorForOutPut

        End Get
        Set(ByVal value As String)
            mvarDecimalSeparatorForOutPut = value
        End Set
    End Property

    Public Property ManifoldProjectID() As String
        Get
            ManifoldProjectID = Me.mvarManifoldProjectID
        End Get
        Set(ByVal value As String)
            Me.mvarManifoldProjectID = value
        End Set
    End Property

    Public Property ProjectionType() As String
        Get
            ProjectionType = Me.mvarProjectionType
        End Get
        Set(ByVal value As String)
            Me.mvarProjectionType = value
        End Set
    End Property

    Public Property TitleApprovedBy() As String
        Get
            TitleApprovedBy = Me.mvarTitleApprovedBy
        End Get
        Set(ByVal value As String)
            Me.mvarTitleApprovedBy = value
        End Set
    End Property
    Public Property TitleCheckedBy() As String
        Get
            TitleCheckedBy = Me.mvarTitleCheckedBy
        End Get
        Set(ByVal value As String)
            Me.mvarTitleCheckedBy = value
        End Set
    End Property
    Public Property TitleDrawnBy() As String
        Get
            TitleDrawnBy = Me.mvarTitleDrawnBy
        End Get
        Set(ByVal value As String)
            Me.mvarTitleDrawnBy = value
        End Set
    End Property
    Public Property TitleCustomer() As String
        Get
            TitleCustomer = Me.mvarTitleCustomer
        End Get
        Set(ByVal value As String)
            Me.mvarTitleCustomer = value
        End Set
    End Property


    Public Property DWGNumber() As String
        Get
            DWGNumber = Me.mvarDWGNumber
        End Get
        Set(ByVal value As String)
            Me.mvarDWGNumber = value
        End Set
    End Property

    Public Property DWGTitle() As String
        Get
            DWGTitle = Me.mvarDWGTitle
        End Get
        Set(ByVal value As String)
            Me.mvarDWGTitle = value
        End Set
    End Property

    Public Property CostFactorBlockSize() As Double
        Get
            CostFactorBlockSize = Me.mvarCostFactorBlockSize
        End Get
        Set(ByVal value As Double)
            Me.mvarCostFactorBlockSize = value
        End Set
    End Property

    Public Property CostFactorDrillLength() As Double
        Get
            CostFactorDrillLength = Me.mvarCostFactorDrillLength
        End Get
        Set(ByVal value As Double)
            Me.mvarCostFactorDrillLength = value
        End Set
    End Property

    ''' <summary>
    ''' This returns the entry count of AngularDrillDiaListCol when IsAngularList is True, and of
    ''' DrillDiaListCol otherwise, so omitting the argument gives the straight-drill count. A
    ''' Hashtable counts distinct keys, and CShort throws OverflowException above 32767 entries.
    ''' </summary>
    Public ReadOnly Property NumberOfDrills(Optional ByVal IsAngularList As Boolean = False) As Short
        Get
            If IsAngularList Then
                NumberOfDrills = CShort(Me.AngularDrillDiaListCol.Count)
            Else
                NumberOfDrills = CShort(Me.DrillDiaListCol.Count)
            End If
        End Get
    End Property

    Public Property NoseClearance() As Double
        Get
            NoseClearance = Me.mvarNoseClearance
        End Get
        Set(ByVal value As Double)
            Me.mvarNoseClearance = value
        End Set
    End Property

#End Region

    Public Property WallFree1() As String
        Get
            WallFree1 = Me.mvarWallFree1
        End Get
        Set(ByVal value As String)
            Me.mvarWallFree1 = value
        End Set
    End Property

    Public Property WallFree2() As String
        Get
            WallFree2 = Me.mvarWallFree2
        End Get
        Set(ByVal value As String)
            Me.mvarWallFree2 = value
        End Set
    End Property

    Public Property WallFree3() As String
        Get
            WallFree3 = Me.mvarWallFree3
        End Get
        Set(ByVal value As String)
            Me.mvarWallFree3 = value
        End Set
    End Property

    Public Property ApplicationName() As String
        Get
            ApplicationName = Me.mvarApplicationName
        End Get
        Set(ByVal value As String)
            Me.mvarApplicationName = value
        End Set
    End Property

    Public Property ApplicationVersion() As String
        Get
            ApplicationVersion = Me.mvarApplicationVersion
        End Get
        Set(ByVal value As String)
            Me.mvarApplicationVersion = value
        End Set
    End Property

    Public Property PartNumber() As String
        Get
            PartNumber = Me.mvarPartNo
        End Get
        Set(ByVal value As String)
            Me.mvarPartNo = value
        End Set
    End Property

    ''' <summary>
    ''' The constructor sets this to a new ManifoldQuoteInfo. The setter replaces it with whatever
    ''' is passed, Nothing included, and the getter then returns that.
    ''' </summary>
    Public Property QuoteInfo() As ManifoldQuoteInfo
        Get
            Return mvarQuoteInfo
        End Get
        Set(ByVal value As ManifoldQuoteInfo)
            mvarQuoteInfo = value
        End Set
    End Property


    Public Property Revision() As String
        Get
            Revision = Me.mvarRevision
        End Get
        Set(ByVal value As String)
            Me.mvarRevision = value
        End Set
    End Property

    Public Property ReleaseDate() As String
        Get
            ReleaseDate = Me.mvarReleaseDate
        End Get
        Set(ByVal value As String)
            Me.mvarReleaseDate = value
        End Set
    End Property

    Public Property WrittenBy() As String
        Get
            WrittenBy = Me.mvarWrittenBy
        End Get
        Set(ByVal value As String)
            Me.mvarWrittenBy = value
        End Set
    End Property

    Public Property StockSize() As String
        Get
            StockSize = Me.mvarStockSize
        End Get
        Set(ByVal value As String)
            Me.mvarStockSize = value
        End Set
    End Property

    Public Property Customer() As String
        Get
            Customer = Me.mvarCustomer
        End Get
        Set(ByVal value As String)
            Me.mvarCustomer = value
        End Set
    End Property

    Public Property AssemblyPartNumber() As String
        Get
            AssemblyPartNumber = Me.mvarAssyPartNo
        End Get
        Set(ByVal value As String)
            Me.mvarAssyPartNo = value
        End Set
    End Property

    Public Property CustomerPartNumber() As String
        Get
            CustomerPartNumber = Me.mvarCustPartNo
        End Get
        Set(ByVal value As String)
            Me.mvarCustPartNo = value
        End Set
    End Property

    Public Property Reference() As String
        Get
            Reference = Me.mvarReference
        End Get
        Set(ByVal value As String)
            Me.mvarReference = value
        End Set
    End Property

    Public Property Property1() As String
        Get
            Property1 = Me.mvarProperty1
        End Get
        Set(ByVal value As String)
            Me.mvarProperty1 = value
        End Set
    End Property

    Public Property Property2() As String
        Get
            Property2 = Me.mvarProperty2
        End Get
        Set(ByVal value As String)
            Me.mvarProperty2 = value
        End Set
    End Property

    Public Property Property3() As String
        Get
            Property3 = Me.mvarProperty3
        End Get
        Set(ByVal value As String)
            Me.mvarProperty3 = value
        End Set
    End Property

    Public Property Property4() As String
        Get
            Property4 = Me.mvarProperty4
        End Get
        Set(ByVal value As String)
            Me.mvarProperty4 = value
        End Set
    End Property

    Public Property Property5() As String
        Get
            Property5 = Me.mvarProperty5
        End Get
        Set(ByVal value As String)
            Me.mvarProperty5 = value
        End Set
    End Property

    Public Property ThreadedPlugType() As String
        Get
            ThreadedPlugType = Me.mvarThreadedPlugType
        End Get
        Set(ByVal value As String)
            Me.mvarThreadedPlugType = value
        End Set
    End Property

    Public Property ExpanderPlugType() As String
        Get
            ExpanderPlugType = Me.mvarExpanderPlugType
        End Get
        Set(ByVal value As String)
            Me.mvarExpanderPlugType = value
        End Set
    End Property


    Public Property TestingRequired() As String
        Get
            TestingRequired = Me.mvarTestingRequired
        End Get
        Set(ByVal value As String)
            Me.mvarTestingRequired = value
        End Set
    End Property

    ''' <summary>
    ''' The result is worked out again on every read. Each cavity from index 1 to NumberOfCavities
    ''' is fetched through GetCavity and counted when its CavityID equals its FootPrintID. With
    ''' three cavities whose IDs are A, B and C and whose footprint IDs are A, A and C, the result
    ''' is 2. With zero cavities the loop does not run and the result is 0.
    ''' </summary>
    Public ReadOnly Property NumberOfFootPrints() As Short
        Get
            Dim objCavity As Cavity
            Dim intLoop As Short

            ' The field itself accumulates the count, so it must be reset first. Without the
            ' reset, each read would add to the total left by the previous read.
            mvarNumberOfFootPrints = 0

            ' The loop bound is the stored mvarNumberOfCavities, not CavityCollection.Count, so
            ' GetCavity is asked for exactly as many indexes as that field says.
            For intLoop = 1 To NumberOfCavities
                objCavity = GetCavity(intLoop)
                If objCavity.CavityID = objCavity.FootPrintID Then
                    mvarNumberOfFootPrints += 1
                End If
            Next intLoop

            ' After the read, the field also holds the latest count.
            NumberOfFootPrints = mvarNumberOfFootPrints
        End Get
    End Property

    ''' <summary>
    ''' The getter returns the fixed text "5.0" whatever was assigned. The setter stores its value
    ''' in mvarVESTXMLVersion, which this getter does not read.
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
            ManifoldState = Me.mvarManifoldState
        End Get
        Set(ByVal value As String)
            Me.mvarManifoldState = value
        End Set
    End Property

    Public Property ManifoldName() As String
        Get
            ManifoldName = Me.mvarManifoldName
        End Get
        Set(ByVal value As String)
            Me.mvarManifoldName = value
        End Set
    End Property

    Public Property LocationID() As String
        Get
            LocationID = Me.mvarManifoldLocationID
        End Get
        Set(ByVal value As String)
            Me.mvarManifoldLocationID = value
        End Set
    End Property

    Public Property BlockMaterial() As String
        Get
            BlockMaterial = Me.mvarBlockMaterial
        End Get
        Set(ByVal value As String)
            Me.mvarBlockMaterial = value
        End Set
    End Property

    ''' <summary>
    ''' This has no setter. It returns mvarNumberOfCavities, the same field that bounds the loop in
    ''' NumberOfFootPrints.
    ''' </summary>
    Public ReadOnly Property NumberOfCavities() As Short
        Get
            NumberOfCavities = Me.mvarNumberOfCavities
        End Get
    End Property

    ''' <summary>
    ''' These read-only counts return their stored fields as they are, so each stays 0 unless its
    ''' field is assigned.
    ''' </summary>
    Public ReadOnly Property NumberOfUnderCut() As Short
        Get
            Return Me.mvarNumberofUnderCut
        End Get
    End Property

    Public ReadOnly Property NumberOfSlot() As Short
        Get
            Return Me.mvarNumberOfSlot
        End Get
    End Property

    Public ReadOnly Property NumberOfOring() As Short
        Get
            Return Me.mvarNumberOfOring
        End Get
    End Property

    Public ReadOnly Property NoOfConstructionPort() As Short
        Get
            NoOfConstructionPort = Me.mvarNoOfConstructionPorts
        End Get
    End Property

    Public ReadOnly Property NumberOfNets() As Short
        Get
            NumberOfNets = Me.mvarNumberOfNets
        End Get
    End Property

    Public ReadOnly Property NoOfMountingHoles() As Short
        Get
            NoOfMountingHoles = Me.mvarNoOfMountingHoles
        End Get
    End Property

    ''' <summary>
    ''' These Short values are stored apart from the per-face Boolean flags, so setting one does not
    ''' change the other.
    ''' </summary>
    Public Property FaceFreeValves() As Short
        Get
            FaceFreeValves = Me.mvarFaceFreeValves
        End Get
        Set(ByVal value As Short)
            Me.mvarFaceFreeValves = value
        End Set
    End Property

    Public Property FaceFreePorts() As Short
        Get
            FaceFreePorts = Me.mvarFaceFreePorts
        End Get
        Set(ByVal value As Short)
            Me.mvarFaceFreePorts = value
        End Set
    End Property


    ''' <summary>
    ''' Each of these properties reads and writes one flag field. The field suffix gives the face:
    ''' top is 1, front 2, bottom 4, left 8, right 16 and back 32, the same indexes GetFaceDistance1
    ''' accepts.
    ''' </summary>
    Public Property IsTopFreeOfValves() As Boolean
        Get
            IsTopFreeOfValves = Me.mvarIsFreeValves1
        End Get
        Set(ByVal value As Boolean)
            Me.mvarIsFreeValves1 = value
        End Set
    End Property


    Public Property IsFrontFreeOfValves() As Boolean
        Get
            IsFrontFreeOfValves = Me.mvarIsFreeValves2
        End Get
        Set(ByVal value As Boolean)
            Me.mvarIsFreeValves2 = value
        End Set
    End Property

    Public Property IsBottomFreeOfValves() As Boolean
        Get
            IsBottomFreeOfValves = Me.mvarIsFreeValves4
        End Get
        Set(ByVal value As Boolean)
            Me.mvarIsFreeValves4 = value
        End Set
    End Property

    Public Property IsLeftFreeOfValves() As Boolean
        Get
            IsLeftFreeOfValves = Me.mvarIsFreeValves8
        End Get
        Set(ByVal value As Boolean)
            Me.mvarIsFreeValves8 = value
        End Set
    End Property

    Public Property IsRightFreeOfValves() As Boolean
        Get
            IsRightFreeOfValves = Me.mvarIsFreeValves16
        End Get
        Set(ByVal value As Boolean)
            Me.mvarIsFreeValves16 = value
        End Set
    End Property

    Public Property IsBackFreeOfValves() As Boolean
        Get
            IsBackFreeOfValves = Me.mvarIsFreeValves32
        End Get
        Set(ByVal value As Boolean)
            Me.mvarIsFreeValves32 = value
        End Set
    End Property

    ''' <summary>
    ''' The port flags use the same face-to-index mapping as the valve flags above.
    ''' </summary>
    Public Property IsTopFreeOfPorts() As Boolean
        Get
            IsTopFreeOfPorts = Me.mvarIsFreePorts1
        End Get
        Set(ByVal value As Boolean)
            Me.mvarIsFreePorts1 = value
        End Set
    End Property

    Public Property IsFrontFreeOfPorts() As Boolean
        Get
            IsFrontFreeOfPorts = Me.mvarIsFreePorts2
        End Get
        Set(ByVal value As Boolean)
            Me.mvarIsFreePorts2 = value
        End Set
    End Property

    Public Property IsBottomFreeOfPorts() As Boolean
        Get
            IsBottomFreeOfPorts = Me.mvarIsFreePorts4
        End Get
        Set(ByVal value As Boolean)
            Me.mvarIsFreePorts4 = value
        End Set
    End Property

    Public Property IsLeftFreeOfPorts() As Boolean
        Get
            IsLeftFreeOfPorts = Me.mvarIsFreePorts8
        End Get
        Set(ByVal value As Boolean)
            Me.mvarIsFreePorts8 = value
        End Set
    End Property

    Public Property IsRightFreeOfPorts() As Boolean
        Get
            IsRightFreeOfPorts = Me.mvarIsFreePorts16
        End Get
        Set(ByVal value As Boolean)
            Me.mvarIsFreePorts16 = value
        End Set
    End Property

    Public Property IsBackFreeOfPorts() As Boolean
        Get
            IsBackFreeOfPorts = Me.mvarIsFreePorts32
        End Get
        Set(ByVal value As Boolean)
            Me.mvarIsFreePorts32 = value
        End Set
    End Property

    ''' <summary>
    ''' The origin is stored as text, with no parsing or checking on assignment.
    ''' </summary>
    Public Property OriginX() As String
        Get
            OriginX = Me.mvarOriginX
        End Get
        Set(ByVal value As String)
            Me.mvarOriginX = value
        End Set
    End Property

    Public Property OriginY() As String
        Get
            OriginY = Me.mvarOriginY
        End Get
        Set(ByVal value As String)
            Me.mvarOriginY = value
        End Set
    End Property

    Public Property OriginZ() As String
        Get
            OriginZ = Me.mvarOriginZ
        End Get
        Set(ByVal value As String)
            Me.mvarOriginZ = value
        End Set
    End Property

    Public Property SchematicFile() As String
        Get
            SchematicFile = Me.mvarSchematicFile
        End Get
        Set(ByVal value As String)
            Me.mvarSchematicFile = value
        End Set
    End Property

    Public Property NumberOfAxis() As String
        Get
            NumberOfAxis = Me.mvarNoOfAxis
        End Get
        Set(ByVal value As String)
            mvarNoOfAxis = value
        End Set
    End Property

    ''' <summary>
    ''' Block dimensions are text like the origin, so an empty or non-numeric value is accepted and
    ''' kept unchanged.
    ''' </summary>
    Public Property BlockLength() As String
        Get
            BlockLength = Me.mvarBlockLength
        End Get
        Set(ByVal value As String)
            Me.mvarBlockLength = value
        End Set
    End Property

    Public Property BlockWidth() As String
        Get
            BlockWidth = Me.mvarBlockWidth
        End Get
        Set(ByVal value As String)
            Me.mvarBlockWidth = value
        End Set
    End Property

    Public Property BlockHeight() As String
        Get
            BlockHeight = Me.mvarBlockHeight
        End Get
        Set(ByVal value As String)
            Me.mvarBlockHeight = value
        End Set
    End Property

    Public Property MountingFace() As String
        Get
            MountingFace = Me.mvarMountingFace
        End Get
        Set(ByVal value As String)
            Me.mvarMountingFace = value
        End Set
    End Property

    ''' <summary>
    ''' Besides being stored, this value is read by NoseToSidePortClearance, where "INCH" in any
    ''' letter case selects the inch default.
    ''' </summary>
    Public Property LengthUnit() As String
        Get
            LengthUnit = Me.mvarLengthUnit
        End Get
        Set(ByVal value As String)
            Me.mvarLengthUnit = value
        End Set
    End Property

    Public Property FlowUnit() As String
        Get
            FlowUnit = Me.mvarFlowUnit
        End Get
        Set(ByVal value As String)
            Me.mvarFlowUnit = value
        End Set
    End Property

    Public Property PressureUnit() As String
        Get
            PressureUnit = Me.mvarPressureUnit
        End Get
        Set(ByVal value As String)
            Me.mvarPressureUnit = value
        End Set
    End Property

    Public Property MachiningAllowanceLength() As Double
        Get
            MachiningAllowanceLength = Me.mvarMachiningAllowanceLength
        End Get
        Set(ByVal value As Double)
            Me.mvarMachiningAllowanceLength = value
        End Set
    End Property


    Public Property MachiningAllowanceWidth() As Double
        Get
            MachiningAllowanceWidth = Me.mvarMachiningAllowanceWidth
        End Get
        Set(ByVal value As Double)
            Me.mvarMachiningAllowanceWidth = value
        End Set
    End Property

    Public Property MachiningAllowanceHeight() As Double
        Get
            MachiningAllowanceHeight = Me.mvarMachiningAllowanceHeight
        End Get
        Set(ByVal value As Double)
            Me.mvarMachiningAllowanceHeight = value
        End Set
    End Property

    Public Property MCAllwInnerBlockThick() As Double
        Get
            MCAllwInnerBlockThick = Me.mvarMCAllwInnerBlockThick
        End Get
        Set(ByVal value As Double)
            Me.mvarMCAllwInnerBlockThick = value
        End Set
    End Property

    ''' <summary>
    ''' A stored 0 is treated as not set. For example, with LengthUnit "inch" and nothing assigned
    ''' the getter returns 0.03, and after assigning 1.2 it returns 1.2 whatever the unit.
    ''' </summary>
    Public Property NoseToSidePortClearance() As Double
        Get
            'Returns a default value for NoseToSidePortClearance in case
            'the Xml has not defined NoseToSidePortClearance

            NoseToSidePortClearance = Me.mvarNoseToSidePortClearance
            ' An explicit 0 cannot be told apart from an unset value, so assigning 0 still yields
            ' the unit default.
            If NoseToSidePortClearance = 0.0 Then
                ' UCase makes the match ignore letter case. UCase of Nothing gives an empty
                ' string, so an unset unit goes to the Else branch and gets 0.8.
                If UCase(LengthUnit) = "INCH" Then
                    NoseToSidePortClearance = 0.03
                Else
                    NoseToSidePortClearance = 0.8
                End If
            End If
        End Get
        Set(ByVal value As Double)
            ' The raw value is stored as given. The default is applied only on read, so the field
            ' stays 0 until something else is assigned.
            Me.mvarNoseToSidePortClearance = value
        End Set
    End Property

    Public Property MCAllwSurfaceThick() As Double
        Get
            MCAllwSurfaceThick = Me.mvarMCAllwSurfaceThick
        End Get
        Set(ByVal value As Double)
            Me.mvarMCAllwSurfaceThick = value
        End Set
    End Property

    ''' <summary>
    ''' This returns StrErrorMessage, which the face distance methods extend with one line for each
    ''' invalid face index they receive.
    ''' </summary>
    Public ReadOnly Property ErrorMessage() As String
        Get
            ErrorMessage = StrErrorMessage
        End Get
    End Property

    Public Property SlendernessRatio1LowerLimit() As String
        Get
            SlendernessRatio1LowerLimit = Me.mvarSR1LowerLimit
        End Get
        Set(ByVal value As String)
            Me.mvarSR1LowerLimit = value
        End Set
    End Property

    Public Property SlendernessRatio2LowerLimit() As String
        Get
            SlendernessRatio2LowerLimit = Me.mvarSR2LowerLimit
        End Get
        Set(ByVal value As String)
            Me.mvarSR2LowerLimit = value
        End Set
    End Property

    Public Property SlendernessRatio1UpperLimit() As String
        Get
            SlendernessRatio1UpperLimit = Me.mvarSR1UpperLimit
        End Get
        Set(ByVal value As String)
            Me.mvarSR1UpperLimit = value
        End Set
    End Property

    Public Property SlendernessRatio2UpperLimit() As String
        Get
            SlendernessRatio2UpperLimit = Me.mvarSR2UpperLimit
        End Get
        Set(ByVal value As String)
            Me.mvarSR2UpperLimit = value
        End Set
    End Property

    ''' <summary>
    ''' SlendernessRatio maps to mvarSlendernessRatio1. The second ratio has its own property,
    ''' SlendernessRatio2.
    ''' </summary>
    Public Property SlendernessRatio() As String
        Get
            SlendernessRatio = Me.mvarSlendernessRatio1
        End Get
        Set(ByVal value As String)
            Me.mvarSlendernessRatio1 = value
        End Set
    End Property

    Public Property SlendernessRatio2() As String
        Get
            SlendernessRatio2 = Me.mvarSlendernessRatio2
        End Get
        Set(ByVal value As String)
            Me.mvarSlendernessRatio2 = value
        End Set
    End Property

    ''' <summary>
    ''' This returns the stored counter, which starts at 0. NoOfEmbossTexts counts the collection
    ''' itself, so the two values can differ.
    ''' </summary>
    Public ReadOnly Property NumberOfEmbossText() As Short
        Get
            Return mvarNumberOfEmbossText
        End Get
    End Property

    ''' <summary>
    ''' The count comes from the collection, so it follows every addition or removal without a
    ''' separate counter. CShort limits it to 32767.
    ''' </summary>
    Public ReadOnly Property NoOfEmbossTexts() As Short
        Get
            Return CShort(mvarembossTextCollection.Count())

        End Get
    End Property

    ''' <summary>
    ''' This counts MaterialCollection directly, giving 0 on a new manifold because the constructor
    ''' creates the collection.
    ''' </summary>
    Public ReadOnly Property NoOfMaterialXSections() As Short
        Get
            NoOfMaterialXSections = CShort(Me.MaterialCollection.Count)
        End Get
    End Property

    ''' <summary>
    ''' The constructor sets this to a new ProjectDetails object. The setter replaces it, Nothing
    ''' included.
    ''' </summary>
    Public Property ProjectDetail() As ProjectDetails
        Get
            Return Me.mvarProjectDetail
        End Get
        Set(ByVal value As ProjectDetails)
            Me.mvarProjectDetail = value
        End Set
    End Property


    ''' <summary>
    ''' Any index other than the six single-bit values, such as 0 or 3, leaves the return value at
    ''' Nothing and records an error instead of throwing, so callers should check ErrorMessage when
    ''' they get Nothing.
    ''' </summary>
    Public Function GetFaceDistance1(ByVal FaceIndex As Short) As String
        'This Method used to return the coordinate value of Different block Faces.Top,Front,Bottom ,Back,Left/Right   Face coordinates are 
        'only returned in this method.based upon the FaceIndex .
        Select Case FaceIndex
            Case 1
                GetFaceDistance1 = mvarFace1Distance1
            Case 2
                GetFaceDistance1 = mvarFace2Distance1
            Case 4
                GetFaceDistance1 = mvarFace4Distance1
            Case 8
                GetFaceDistance1 = mvarFace8Distance1
            Case 16
                GetFaceDistance1 = mvarFace16Distance1
            Case 32
                GetFaceDistance1 = mvarFace32Distance1
            ' For FaceIndex 3 the text is "Invalid FaceIndex : 3 , Choose a index between
            ' 1,2,4,8,16 or 32". When StrErrorMessage already holds text, the new message goes on
            ' a new line after it instead of replacing it.
            Case Else
                If (StrErrorMessage <> "") Then
                    StrErrorMessage &= vbCrLf & "Invalid FaceIndex : " & FaceIndex & " , Choose a index between 1,2,4,8,16 or 32"
                Else
                    StrErrorMessage = "Invalid FaceIndex : " & FaceIndex & " , Choose a index between 1,2,4,8,16 or 32"
                End If
        End Select
    End Function

    ''' <summary>
    ''' This is declared without a return type, so it returns Object. Nothing assigns that result,
    ''' so callers always get Nothing and learn of a bad index only through ErrorMessage.
    ''' </summary>
    Function SetFaceDistance1(ByVal FaceIndex As Short, ByVal faceData As String)
        'This Method used to Set  the coordinate value of Different block Faces.ie Top,Front,Bottom ,Back,Left/Right   foreach Face coordinates Are 
        'Set based upon the FaceIndex .
        Select Case FaceIndex
            Case 1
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
            ' Message handling is the same as in GetFaceDistance1. An invalid index leaves all six
            ' first-set fields unchanged.
            Case Else
                If (StrErrorMessage <> "") Then
                    StrErrorMessage &= vbCrLf & "Invalid FaceIndex : " & FaceIndex & " , Choose a index between 1,2,4,8,16 or 32"
                Else
                    StrErrorMessage = "Invalid FaceIndex : " & FaceIndex & " , Choose a index between 1,2,4,8,16 or 32"
                End If
        End Select
    End Function

#End Region   'end of properties

End Class 'Manifold

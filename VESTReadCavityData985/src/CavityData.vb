' Wraps one cavity feature and reads and writes the parameters of its cavity attribute, which the
' constructor finds once by walking the feature's sub-features. The parameter properties go
' through GetValue and SetValue, which strip and keep a leading dimension name so callers see only
' the value. Geometry comes from stored triples (CavityCenterData, CavityAxisData) or, when they
' are absent, from the profile sketch and revolve definition converted to model coordinates.
' MoveCavity shifts every profile sketch and then stores the new centre. Part-wide queries build a
' new CavityData for each cavity feature, and CopyDataInStructure copies the read values into a
' CCavityStructure.
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports VESTCavityStructure985

Namespace Extensions.classes

    ''' <summary>
    ''' A cavity (or slot, undercut) feature of the part and the data its attribute holds: the
    ''' parameters of the first Attribute sub-feature that has a CavityID. A value stored as
    ''' "dimension name;value" reads as its value; an empty value is stored as a space.
    ''' </summary>
    Partial Public Class CavityData

        ''' <summary>
        ''' Fixed at construction: oApp supplies the math utility, and oPartDoc is the part whose
        ''' features and sketches are searched.
        ''' </summary>
        Private ReadOnly oApp As SldWorks
        Private ReadOnly oPartDoc As ModelDoc2
        Private ReadOnly oCavity As Feature
        ''' <summary>
        ''' The unit that undercut sizes are converted into, passed on to every CavityData created
        ''' for related features.
        ''' </summary>
        Private ReadOnly LengthUnit As swLengthUnit_e
        ''' <summary>
        ''' Set only by the constructor; it stays Nothing when the feature has no attribute with a
        ''' CavityID, and readers then return empty.
        ''' </summary>
        Private oAttset As SolidWorks.Interop.sldworks.Attribute

        Public Sub New(ByVal swApp As SldWorks, ByVal oFeature As Feature, ByVal oDoc As ModelDoc2, ByVal nLengthUnit As swLengthUnit_e)
            oApp = swApp
            oCavity = oFeature
            oPartDoc = oDoc
            LengthUnit = nLengthUnit
            ' A null feature leaves everything unset; reads return empty, but members that use
            ' oCavity directly need a feature.
            If oFeature Is Nothing Then Exit Sub
            Dim oSubFeature As Feature = oFeature.GetFirstSubFeature()
            ' Stops at the first Attribute sub-feature that has a CavityID parameter, so a later
            ' one is never used.
            While oSubFeature IsNot Nothing AndAlso oAttset Is Nothing
                ' Only sub-features of type Attribute are cast; other sub-features, such as
                ' sketches, are passed over.
                If oSubFeature.GetTypeName2() = "Attribute" Then
                    Dim oAttribute As SolidWorks.Interop.sldworks.Attribute = oSubFeature.GetSpecificFeature2()
                    If oAttribute.GetParameter("CavityID") IsNot Nothing Then oAttset = oAttribute
                End If
                oSubFeature = oSubFeature.GetNextSubFeature()
            End While
        End Sub

        ''' <summary>False when the feature holds no cavity attribute; nothing else can be read then.</summary>
        Public Function PrepareCavityForRead() As Boolean
            ' SetValue and MoveCavity use oAttset without this check, so they need this to be
            ' True.
            Return oAttset IsNot Nothing
        End Function

        ''' <summary>
        ''' The wrapped feature itself, used when results must be handed back as Feature objects.
        ''' </summary>
        Public ReadOnly Property swFeature() As Feature
            Get
                Return oCavity
            End Get
        End Property

        ''' <summary>The stored text of a parameter, without its dimension name; "" when there is none.</summary>
        Private Function GetValue(ByVal strName As String) As String
            ' For example, a stored "D3@Sketch1; 12.5" gives "12.5", a stored "10;20;30" has no
            ' dimension name and comes back whole, and a stored single space comes back as "".
            Dim strValue As String = GetStored(strName)
            If GetParamName(strName) = "" Then Return strValue.Trim()
            ' Cuts at the first ';' only, so a dimension-prefixed value may itself contain further
            ' ';'.
            Return strValue.Substring(strValue.IndexOf(";"c) + 1).Trim()
        End Function

        Private Function GetStored(ByVal strName As String) As String
            ' No attribute and no such parameter both read as an empty string, never as Nothing.
            If oAttset Is Nothing Then Return ""
            Dim oParameter As Parameter = oAttset.GetParameter(strName)
            If oParameter Is Nothing Then Return ""
            Return oParameter.GetStringValue()
        End Function

        ''' <summary>The dimension name (D and its number) stored before the value; "" when there is none, as in a value of several parts (envelope data).</summary>
        Private Function GetParamName(ByVal strName As String) As String
            Dim strValue As String = GetStored(strName)
            ' The name must be D followed by digits, optionally an @ part, then ';':
            ' "D12@Sketch2;5" matches, while "Dia;5" and "1;2;3" do not.
            If Not Text.RegularExpressions.Regex.IsMatch(strValue, "^\s*D\d+(@[^;]*)?;") Then Return ""
            ' The text before the first ';', trimmed of spaces.
            Return strValue.Substring(0, strValue.IndexOf(";"c)).Trim()
        End Function

        ''' <summary>Stores a value, keeping the dimension name it is stored with.</summary>
        Private Sub SetValue(ByVal strName As String, ByVal strValue As String)
            ' A missing parameter is ignored, so a setter never adds a parameter to the attribute.
            Dim oParameter As Parameter = oAttset.GetParameter(strName)
            If oParameter Is Nothing Then Exit Sub
            Dim strParamName As String = GetParamName(strName)
            ' Keeping the prefix means that setting "14" on a stored "D3@Sketch1;12.5" stores
            ' "D3@Sketch1;14".
            If strParamName <> "" Then strValue = strParamName & ";" & strValue
            ' An empty value is stored as one space, which GetValue trims back to empty; the value
            ' is written for all configurations.
            oParameter.SetStringValue2(If(strValue = "", " ", strValue), swInConfigurationOpts_e.swAllConfiguration, "")
        End Sub

        Private Function GetFlag(ByVal strName As String) As Boolean
            ' Val reads leading digits: "1" and "2" give True, while "0", "" and "True" give
            ' False.
            Return Val(GetValue(strName)) <> 0
        End Function

        ''' <summary>Three numbers stored as x;y;z; Nothing when they are not all there.</summary>
        Private Function GetTriple(ByVal strName As String) As Double()
            ' Read raw through GetStored, so a dimension prefix is not removed; "1;2;3" gives
            ' {1,2,3}, while "1;2" and "a;2;3" give Nothing.
            Dim strParts() As String = GetStored(strName).Split(";"c)
            Dim dValues(2) As Double
            If strParts.Length <> 3 Then Return Nothing
            For i As Integer = 0 To 2
                ' Parsing stops with Nothing at the first field that is not a number.
                If Not Double.TryParse(strParts(i), dValues(i)) Then Return Nothing
            Next
            Return dValues
        End Function

        ''' <summary>
        ''' Each property from here to Free10 maps one attribute parameter through GetValue and
        ''' SetValue, so reads drop any dimension prefix and writes keep it.
        ''' </summary>
        Public Property AngleAlpha() As String
            Get
                Return GetValue("AngleAlpha")
            End Get
            Set(ByVal value As String)
                SetValue("AngleAlpha", value)
            End Set
        End Property
        Public Property AngleBeta() As String
            Get
                Return GetValue("AngleBeta")
            End Get
            Set(ByVal value As String)
                SetValue("AngleBeta", value)
            End Set
        End Property
        Public Property AssemblyName() As String
            Get
                Return GetValue("AssemblyName")
            End Get
            Set(ByVal value As String)
                SetValue("AssemblyName", value)
            End Set
        End Property
        Public Property CavityID() As String
            Get
                Return GetValue("CavityID")
            End Get
            Set(ByVal value As String)
                SetValue("CavityID", value)
            End Set
        End Property
        Public Property CavityIDMachining() As String
            Get
                Return GetValue("CavityIDMachining")
            End Get
            Set(ByVal value As String)
                SetValue("CavityIDMachining", value)
            End Set
        End Property
        Public Property CavityName() As String
            Get
                Return GetValue("CavityName")
            End Get
            Set(ByVal value As String)
                SetValue("CavityName", value)
            End Set
        End Property
        Public Property CavityType() As String
            Get
                Return GetValue("CavityType")
            End Get
            Set(ByVal value As String)
                SetValue("CavityType", value)
            End Set
        End Property
        Public Property CavityVersion() As String
            Get
                Return GetValue("CavityVersion")
            End Get
            Set(ByVal value As String)
                SetValue("CavityVersion", value)
            End Set
        End Property
        Public Property CavityXDim() As String
            Get
                Return GetValue("CavityXDim")
            End Get
            Set(ByVal value As String)
                SetValue("CavityXDim", value)
            End Set
        End Property
        Public Property CavityYDim() As String
            Get
                Return GetValue("CavityYDim")
            End Get
            Set(ByVal value As String)
                SetValue("CavityYDim", value)
            End Set
        End Property
        Public Property EnvelopDimensions() As String
            Get
                Return GetValue("EnvelopDimensions")
            End Get
            Set(ByVal value As String)
                SetValue("EnvelopDimensions", value)
            End Set
        End Property
        Public Property FPEnvelopeAngle() As String
            Get
                Return GetValue("FPEnvelopeAngle")
            End Get
            Set(ByVal value As String)
                SetValue("FPEnvelopeAngle", value)
            End Set
        End Property
        Public Property FaceLocation() As String
            Get
                Return GetValue("FaceLocation")
            End Get
            Set(ByVal value As String)
                SetValue("FaceLocation", value)
            End Set
        End Property
        Public Property ApparentFaceLocation() As String
            Get
                Return GetValue("ApparentFaceLocation")
            End Get
            Set(ByVal value As String)
                SetValue("ApparentFaceLocation", value)
            End Set
        End Property
        Public Property FootPrintID() As String
            Get
                ' The parameter is named FOOTPRINTID in upper case; each name is passed to
                ' GetParameter exactly as written.
                Return GetValue("FOOTPRINTID")
            End Get
            Set(ByVal value As String)
                SetValue("FOOTPRINTID", value)
            End Set
        End Property
        Public Property FootPrintOEMName() As String
            Get
                Return GetValue("FootPrintOEMName")
            End Get
            Set(ByVal value As String)
                SetValue("FootPrintOEMName", value)
            End Set
        End Property
        Public Property InsertionDepth() As String
            Get
                Return GetValue("InsertionDepth")
            End Get
            Set(ByVal value As String)
                SetValue("InsertionDepth", value)
            End Set
        End Property
        Public Property LSCircleNumber() As String
            Get
                Return GetValue("LSCircleNumber")
            End Get
            Set(ByVal value As String)
                SetValue("LSCircleNumber", value)
            End Set
        End Property
        Public Property LSDepth() As String
            Get
                Return GetValue("LSDepth")
            End Get
            Set(ByVal value As String)
                SetValue("LSDepth", value)
            End Set
        End Property
        Public Property MaxCircle12Dia() As String
            Get
                Return GetValue("MaxCircle12Dia")
            End Get
            Set(ByVal value As String)
                SetValue("MaxCircle12Dia", value)
            End Set
        End Property
        Public Property MaxPressure() As String
            Get
                Return GetValue("MaxPressure")
            End Get
            Set(ByVal value As String)
                SetValue("MaxPressure", value)
            End Set
        End Property
        Public Property OffsetDistance() As String
            Get
                Return GetValue("OffsetDistance")
            End Get
            Set(ByVal value As String)
                SetValue("OffsetDistance", value)
            End Set
        End Property
        Public Property PlugHeadHeight() As String
            Get
                Return GetValue("PlugHeadHeight")
            End Get
            Set(ByVal value As String)
                SetValue("PlugHeadHeight", value)
            End Set
        End Property
        Public Property PlugPort() As String
            Get
                Return GetValue("PlugPort")
            End Get
            Set(ByVal value As String)
                SetValue("PlugPort", value)
            End Set
        End Property
        Public Property Port1NetName() As String
            Get
                Return GetValue("Port1NetName")
            End Get
            Set(ByVal value As String)
                SetValue("Port1NetName", value)
            End Set
        End Property
        Public Property PortApplicationName() As String
            Get
                Return GetValue("PortApplicationName")
            End Get
            Set(ByVal value As String)
                SetValue("PortApplicationName", value)
            End Set
        End Property
        Public Property PreferredFaces() As String
            Get
                Return GetValue("PreferredFaces")
            End Get
            Set(ByVal value As String)
                SetValue("PreferredFaces", value)
            End Set
        End Property
        Public Property StandardSpotfaceDepth() As String
            Get
                Return GetValue("StandardSpotfaceDepth")
            End Get
            Set(ByVal value As String)
                SetValue("StandardSpotfaceDepth", value)
            End Set
        End Property
        ''' <summary>
        ''' For undercuts, O-ring grooves and slots, Free1 holds the parent cavity's CavityID, and
        ''' RelatedCavities and GetUndercutsAttachedWithThisCavity match on it.
        ''' </summary>
        Public Property Free1() As String
            Get
                Return GetValue("Free1")
            End Get
            Set(ByVal value As String)
                SetValue("Free1", value)
            End Set
        End Property
        ''' <summary>
        ''' For O-ring grooves, Free2 to Free6 carry the groove radius, the counterbore flag and the
        ''' O-ring's inner diameter, outer diameter and width, as PopulateCavityObject reads them.
        ''' </summary>
        Public Property Free2() As String
            Get
                Return GetValue("Free2")
            End Get
            Set(ByVal value As String)
                SetValue("Free2", value)
            End Set
        End Property
        Public Property Free3() As String
            Get
                Return GetValue("Free3")
            End Get
            Set(ByVal value As String)
                SetValue("Free3", value)
            End Set
        End Property
        Public Property Free4() As String
            Get
                Return GetValue("Free4")
            End Get
            Set(ByVal value As String)
                SetValue("Free4", value)
            End Set
        End Property
        Public Property Free5() As String
            Get
                Return GetValue("Free5")
            End Get
            Set(ByVal value As String)
                SetValue("Free5", value)
            End Set
        End Property
        Public Property Free6() As String
            Get
                Return GetValue("Free6")
            End Get
            Set(ByVal value As String)
                SetValue("Free6", value)
            End Set
        End Property
        Public Property Free7() As String
            Get
                Return GetValue("Free7")
            End Get
            Set(ByVal value As String)
                SetValue("Free7", value)
            End Set
        End Property
        Public Property Free8() As String
            Get
                Return GetValue("Free8")
            End Get
            Set(ByVal value As String)
                SetValue("Free8", value)
            End Set
        End Property
        Public Property Free9() As String
            Get
                Return GetValue("Free9")
            End Get
            Set(ByVal value As String)
                SetValue("Free9", value)
            End Set
        End Property
        ''' <summary>
        ''' For undercuts, Free10 carries the parent cavity's port index, read by
        ''' GetUndercutsAttachedWithThisCavity.
        ''' </summary>
        Public Property Free10() As String
            Get
                Return GetValue("Free10")
            End Get
            Set(ByVal value As String)
                SetValue("Free10", value)
            End Set
        End Property
        ''' <summary>
        ''' Circle 0 is the first step; its three slots also hold the sizes of grooves, undercuts
        ''' and slots, and an undercut stores its radius in CircleDia0.
        ''' </summary>
        Public Property Circle0Dia() As String
            Get
                Return GetValue("CircleDia0")
            End Get
            Set(ByVal value As String)
                SetValue("CircleDia0", value)
            End Set
        End Property
        Public Property Circle0Depth() As String
            Get
                Return GetValue("CircleDepth0")
            End Get
            Set(ByVal value As String)
                SetValue("CircleDepth0", value)
            End Set
        End Property
        Public Property Circle0Angle() As String
            Get
                Return GetValue("CircleAngle0")
            End Get
            Set(ByVal value As String)
                SetValue("CircleAngle0", value)
            End Set
        End Property
        Public ReadOnly Property Circle1Dia() As String
            Get
                Return GetValue("CircleDia1")
            End Get
        End Property
        Public ReadOnly Property Circle12Dia() As String
            Get
                Return GetValue("CircleDia12")
            End Get
        End Property
        Public Property ComponentID() As String
            Get
                ' This is not an attribute value but the feature's name in the tree, and setting
                ' it renames the feature.
                Return oCavity.Name
            End Get
            Set(ByVal value As String)
                oCavity.Name = value
            End Set
        End Property

        Public Property SoftwareVersion() As String
            Get
                Return GetValue("SoftwareVersion")
            End Get
            Set(ByVal value As String)
                SetValue("SoftwareVersion", value)
            End Set
        End Property

        Public ReadOnly Property Port1Diameter() As String
            Get
                Return GetPortDiameter(1)
            End Get
        End Property

        ''' <summary>The rotation of the cavity's footprint (its envelope angle) in degrees.</summary>
        Public Function GetFootprintRotationAngle() As Double
            ' Val reads the stored text, so an empty or non-numeric angle gives 0.
            Return Val(FPEnvelopeAngle)
        End Function

        Public ReadOnly Property NumberOfPorts() As Integer
            Get
                ' The count CopyDataInStructure copies ports up to; an empty value gives 0, and
                ' then no ports are copied.
                Return CInt(Val(GetValue("NumberofPorts")))
            End Get
        End Property

        ''' <summary>The number of circles (steps) that have a diameter.</summary>
        Public ReadOnly Property NumberOfSteps() As Integer
            Get
                Dim nSteps As Integer = 0
                ' Counts from circle 0 and stops at the first circle whose diameter is empty or
                ' not positive, at most 13 circles (0 to 12): diameters 10, 6, empty give 2.
                While nSteps <= 12 AndAlso Val(GetCircleDia(nSteps)) > 0
                    nSteps += 1
                End While
                Return nSteps
            End Get
        End Property

        Public ReadOnly Property IsSunCavity() As Boolean
            Get
                Return GetFlag("IsSunCavity")
            End Get
        End Property

        Public ReadOnly Property IsFootPrint() As Boolean
            Get
                Return GetFlag("IsFootPrint")
            End Get
        End Property

        Public ReadOnly Property IsDimensionedFromThisCav() As Boolean
            Get
                Return GetFlag("IsDimensionedFromThisCav")
            End Get
        End Property

        ''' <summary>True for an undercut built into its parent cavity (whose ID is in Free1).</summary>
        Public ReadOnly Property IsBulitInUC() As Boolean
            Get
                Return GetFlag("IsBuiltInCavity")
            End Get
        End Property

        Public ReadOnly Property IsAdvanceHoleCavity() As Boolean
            Get
                ' Decided by the feature type, not by the attribute.
                Return oCavity.GetTypeName2() = "AdvHoleWzd"
            End Get
        End Property

        Public ReadOnly Property IsVirtual() As Boolean
            Get
                ' Asks LayoutVariables about this part on each read; the result is not kept.
                Return LayoutVariables.IsVirtualMode(oApp, oPartDoc, False)
            End Get
        End Property

        Public Function GetCircleDia(ByVal nIndex As Integer) As String
            ' The name is built from the index, so CircleDia0 to CircleDia12 are read; an index
            ' without a parameter gives "".
            Return GetValue("CircleDia" & nIndex)
        End Function

        Public Function GetCircleDepth(ByVal nIndex As Integer) As String
            Return GetValue("CircleDepth" & nIndex)
        End Function

        Public Function GetCircleAngle(ByVal nIndex As Integer) As String
            Return GetValue("CircleAngle" & nIndex)
        End Function

        Public Function GetCircleDepthParamName(ByVal nIndex As Integer) As String
            ' The dimension name stored with the value, for example "D2@Sketch1", or "" when the
            ' value has none.
            Return GetParamName("CircleDepth" & nIndex)
        End Function

        Public Function GetAngleAlphaParamName() As String
            Return GetParamName("AngleAlpha")
        End Function

        Public Function GetOffsetDistanceParamName() As String
            Return GetParamName("OffsetDistance")
        End Function

        Public Function GetPortDiameter(ByVal nPort As Integer) As String
            ' Port parameters are named Port<n>Dia, Port<n>Depth and so on, with n counted from 1.
            Return GetValue("Port" & nPort & "Dia")
        End Function

        Public Function GetPortDepth(ByVal nPort As Integer) As String
            Return GetValue("Port" & nPort & "Depth")
        End Function

        Public Function GetPortNetName(ByVal nPort As Integer) As String
            Return GetValue("Port" & nPort & "NetName")
        End Function

        Public Sub SetPortNetName(ByVal nPort As Integer, ByVal strNetName As String)
            SetValue("Port" & nPort & "NetName", strNetName)
        End Sub

        Public Function GetPortType(ByVal nPort As Integer) As String
            Return GetValue("Port" & nPort & "Type")
        End Function

        Public Function GetPortFlow(ByVal nPort As Integer) As String
            Return GetValue("Port" & nPort & "Flow")
        End Function

        Public Function GetPortRank(ByVal nPort As Integer) As String
            Return GetValue("Port" & nPort & "Rank")
        End Function

        ''' <summary>
        ''' Machining steps use the names MachineOperation1 and onward; PopulateCavityObject copies
        ''' steps 1 to 7.
        ''' </summary>
        Public Function GetMachineOperation(ByVal nIndex As Integer) As String
            Return GetValue("MachineOperation" & nIndex)
        End Function

        Public Function GetMachineTool(ByVal nIndex As Integer) As String
            Return GetValue("MachineTool" & nIndex)
        End Function

        Public Function GetMachineDia(ByVal nIndex As Integer) As String
            Return GetValue("MachineDia" & nIndex)
        End Function

        Public Function GetMachineDepth(ByVal nIndex As Integer) As String
            Return GetValue("MachineDepth" & nIndex)
        End Function

        Public Sub SetMachineOperation(ByVal nIndex As Integer, ByVal strValue As String)
            SetValue("MachineOperation" & nIndex, strValue)
        End Sub

        Public Sub SetMachineTool(ByVal nIndex As Integer, ByVal strValue As String)
            SetValue("MachineTool" & nIndex, strValue)
        End Sub

        Public Sub SetMachineDia(ByVal nIndex As Integer, ByVal strValue As String)
            SetValue("MachineDia" & nIndex, strValue)
        End Sub

        Public Sub SetMachineDepth(ByVal nIndex As Integer, ByVal strValue As String)
            SetValue("MachineDepth" & nIndex, strValue)
        End Sub

        ''' <summary>The drill (last circle with a diameter) of the cavity: its index, diameter and depth.</summary>
        Public Function GetDrillIndex() As Integer
            ' When no circle has a diameter this gives -1, and the drill readers then look up
            ' CircleDia-1 and CircleDepth-1, which read as empty when no such parameter exists.
            Return NumberOfSteps - 1
        End Function

        Public Function GetDrillDia() As String
            Return GetCircleDia(GetDrillIndex())
        End Function

        Public Function GetDrillDepth() As String
            Return GetCircleDepth(GetDrillIndex())
        End Function

        ''' <summary>The name of the cavity's profile sketch (its first sketch).</summary>
        Public Function GetProfileSketchName() As String
            ' Empty when the feature has no profile sub-feature.
            Dim oSketchFeature As Feature = GetSketchFeature(0)
            Return If(oSketchFeature Is Nothing, "", oSketchFeature.Name)
        End Function

        Private Function GetSketchFeature(ByVal nIndex As Integer) As Feature
            ' nIndex counts only ProfileFeature sub-features in tree order, decremented at each
            ' match: 0 finds the first, 1 the second.
            Dim oSubFeature As Feature = oCavity.GetFirstSubFeature()
            While oSubFeature IsNot Nothing
                If oSubFeature.GetTypeName2() = "ProfileFeature" Then
                    If nIndex = 0 Then Return oSubFeature
                    nIndex -= 1
                End If
                oSubFeature = oSubFeature.GetNextSubFeature()
            End While
            Return Nothing
        End Function

        ''' <summary>The sketch of the cavity's centre point on its face, whose attribute Cavity-ID-... refers to the cavity (as
        ''' the product draws a cavity); a cavity without one has its profile sketch.</summary>
        Public Function GetCavitySelectionSketch(ByRef oSketch As Sketch) As Boolean
            ' Searches all top-level features of the part, not only this cavity's sub-features,
            ' for a sketch tagged for this cavity.
            Dim oFeature As Feature = oPartDoc.FirstFeature()
            While oFeature IsNot Nothing
                Dim oSub As Feature = oFeature.GetFirstSubFeature()
                ' The sketch's first sub-feature must have a name starting with "Cavity-ID" and be
                ' an attribute whose REFFEATUREID equals this CavityID; AndAlso makes the cast and
                ' parameter read happen only after the name matches.
                If oFeature.GetTypeName2() = "ProfileFeature" AndAlso oSub IsNot Nothing AndAlso oSub.Name.StartsWith("Cavity-ID") AndAlso
                   CType(CType(oSub.GetSpecificFeature2(), SolidWorks.Interop.sldworks.Attribute).GetParameter("REFFEATUREID"), Parameter).GetStringValue() = CavityID Then
                    oSketch = oFeature.GetSpecificFeature2()
                    Return True
                End If
                oFeature = oFeature.GetNextFeature()
            End While
            ' With no tagged sketch found, this falls back to the cavity's own first profile
            ' sketch.
            Return GetProfileSketch(oSketch)
        End Function

        Private Function GetProfileSketch(ByRef oSketch As Sketch) As Boolean
            Dim oSketchFeature As Feature = GetSketchFeature(0)
            If oSketchFeature Is Nothing Then Return False
            oSketch = oSketchFeature.GetSpecificFeature2()
            Return True
        End Function

        Public Function GetCavityOffsetSketch(ByRef oSketch As Sketch) As Boolean
            ' The offset sketch is the cavity's second profile sub-feature, so a cavity with only
            ' one gives False.
            Dim oSketchFeature As Feature = GetSketchFeature(1)
            If oSketchFeature Is Nothing Then Return False
            oSketch = oSketchFeature.GetSpecificFeature2()
            Return True
        End Function

        ''' <summary>The centre point of a footprint's cavity that is not the footprint's parent.</summary>
        Public Function GetFPNonParentCavityCenterSketchPoint(ByRef oPoint As SketchPoint) As Boolean
            Dim oSketch As Sketch = Nothing
            ' The first point of the selection sketch is taken as the centre; a sketch without
            ' points gives False.
            If Not GetCavitySelectionSketch(oSketch) OrElse oSketch.GetSketchPointsCount2() = 0 Then Return False
            oPoint = oSketch.GetSketchPoints2()(0)
            Return True
        End Function

        ''' <summary>The face the cavity is cut into: the first face of the feature.</summary>
        Public Function GetCavityFace2(ByRef oFace As Face2) As Boolean
            Return GetCavityFace(oFace)
        End Function

        Public Function GetCavityFace(ByRef oFace As Face2) As Boolean
            ' Nothing and an empty array both give False; otherwise the first face in GetFaces
            ' order is used.
            Dim oFaces() As Object = oCavity.GetFaces()
            If oFaces Is Nothing OrElse oFaces.Length = 0 Then Return False
            oFace = oFaces(0)
            Return True
        End Function

        ''' <summary>The stored centre; when none is stored (a cavity whose attribute was written before its centre was known), the profile sketch's first point, the profile origin, in model coordinates.</summary>
        Private Function GetCenter() As Double()
            Dim dCenter() As Double = GetTriple("CavityCenterData")
            Dim oSketch As Sketch = Nothing
            ' A stored centre takes precedence; otherwise Nothing comes back when there is no
            ' profile sketch or it has no points.
            If dCenter IsNot Nothing OrElse Not GetProfileSketch(oSketch) OrElse oSketch.GetSketchPointsCount2() = 0 Then Return dCenter
            Dim oOrigin As SketchPoint = oSketch.GetSketchPoints2()(0)
            ' ModelToSketchTransform maps model space to sketch space, so its inverse brings the
            ' sketch point into model coordinates.
            Dim oTransform As MathTransform = CType(oSketch.ModelToSketchTransform, MathTransform).Inverse()
            Return CType(oApp.GetMathUtility(), MathUtility).CreatePoint(New Double() {oOrigin.X, oOrigin.Y, oOrigin.Z}).MultiplyTransform(oTransform).ArrayData
        End Function

        Public Function CavityCenterModelCord(ByRef oPoint As MathPoint) As Boolean
            Dim dCenter() As Double = GetCenter()
            If dCenter Is Nothing Then Return False
            ' A new MathPoint on each call; False, with oPoint untouched, when no centre is known.
            oPoint = CType(oApp.GetMathUtility(), MathUtility).CreatePoint(dCenter)
            Return True
        End Function

        ''' <summary>The stored axis; when none is stored (as for the centre), the line the cut is revolved about, in model coordinates, pointing into the block (away from the face the cavity opens on).</summary>
        Private Function GetAxis() As Double()
            Dim dAxis() As Double = GetTriple("CavityAxisData")
            ' TryCast gives Nothing for a cavity that is not a revolve, and then only a stored
            ' axis can be returned.
            Dim oDefinition As RevolveFeatureData2 = TryCast(oCavity.GetDefinition(), RevolveFeatureData2)
            Dim oFace As Face2 = Nothing
            ' AccessSelections must succeed before Axis can be read; any failed condition returns
            ' dAxis, which is the stored axis or Nothing.
            If dAxis IsNot Nothing OrElse oDefinition Is Nothing OrElse Not GetCavityFace(oFace) OrElse Not oDefinition.AccessSelections(oPartDoc, Nothing) Then Return dAxis
            ' Axis is read only when GetAxisType returns 10; any other axis type gives Nothing.
            Dim oLine As SketchSegment = If(oDefinition.GetAxisType() = 10, oDefinition.Axis, Nothing)
            ' Released before the sketch segment is used, on every path that reached
            ' AccessSelections.
            oDefinition.ReleaseSelectionAccess()
            If oLine Is Nothing Then Return Nothing
            Dim oStart As SketchPoint = oLine.GetStartPoint2(), oEnd As SketchPoint = oLine.GetEndPoint2()
            Dim oMath As MathUtility = oApp.GetMathUtility()
            ' End minus start gives the line's direction in sketch space; the inverse sketch
            ' transform brings it into model space, and Normalise makes it unit length.
            Dim oAxis As MathVector = CType(oMath.CreateVector(New Double() {oEnd.X - oStart.X, oEnd.Y - oStart.Y, oEnd.Z - oStart.Z}).MultiplyTransform(CType(CType(oLine.GetSketch(), Sketch).ModelToSketchTransform, MathTransform).Inverse()), MathVector).Normalise()
            ' An axis pointing along the face normal is reversed: normal (0,0,1) and axis (0,0,1)
            ' give a dot product of 1, so the result is (0,0,-1); a dot product of zero or less
            ' keeps the axis.
            Return CType(oAxis.Scale(If(oAxis.Dot(oMath.CreateVector(oFace.Normal)) > 0, -1, 1)), MathVector).ArrayData
        End Function

        Public Function CavityAxis(ByRef oVector As MathVector) As Boolean
            Dim dAxis() As Double = GetAxis()
            If dAxis Is Nothing Then Return False
            ' Wraps the stored or derived axis in a new MathVector; False when neither exists.
            oVector = CType(oApp.GetMathUtility(), MathUtility).CreateVector(dAxis)
            Return True
        End Function

        ''' <summary>
        ''' The same centre as CavityCenterModelCord, built with the caller's MathUtility, or
        ''' Nothing when unknown.
        ''' </summary>
        Public Function getCavityCenterPointOnFace(ByVal oMathUtility As MathUtility) As MathPoint
            Dim dCenter() As Double = GetCenter()
            If dCenter Is Nothing Then Return Nothing
            Return oMathUtility.CreatePoint(dCenter)
        End Function

        ''' <summary>Moves the cavity to the point (in model coordinates): the points of its sketches by the offset from its centre, and its stored centre.</summary>
        Public Sub MoveCavity(ByVal oPoint As MathPoint, ByVal bUpdate As Boolean)
            Dim dPoint() As Double = oPoint.ArrayData
            ' The centre is taken once, before any sketch moves, because GetCenter may derive it
            ' from the profile sketch that this loop shifts.
            Dim dCenter() As Double = GetCenter()
            Dim i As Integer = 0
            Dim oSketchFeature As Feature = GetSketchFeature(0)
            ' With no known centre no sketch is moved, but the target is still stored as the
            ' centre below.
            While dCenter IsNot Nothing AndAlso oSketchFeature IsNot Nothing
                Dim oSketch As Sketch = oSketchFeature.GetSpecificFeature2()
                ' The offset is in model coordinates: centre (0.01,0.02,0) and target
                ' (0.03,0.02,0) give (0.02,0,0).
                Dim oOffset As MathVector = CType(oApp.GetMathUtility(), MathUtility).CreateVector(New Double() {dPoint(0) - dCenter(0), dPoint(1) - dCenter(1), dPoint(2) - dCenter(2)})
                ' The model offset is converted into this sketch's own space before being added to
                ' its points.
                Dim d() As Double = CType(oOffset.MultiplyTransform(oSketch.ModelToSketchTransform), MathVector).ArrayData
                For Each oSketchPoint As SketchPoint In oSketch.GetSketchPoints2()
                    ' Every point of the sketch is shifted by the same amount.
                    oSketchPoint.SetCoords(oSketchPoint.X + d(0), oSketchPoint.Y + d(1), oSketchPoint.Z + d(2))
                Next
                i += 1
                ' Moves to the next profile sub-feature; the loop ends when GetSketchFeature finds
                ' no more.
                oSketchFeature = GetSketchFeature(i)
            End While
            Dim oParameter As Parameter = oAttset.GetParameter("CavityCenterData")
            ' Written semicolon-joined with the invariant culture for all configurations, using
            ' only the first three coordinates; nothing is written when the attribute lacks
            ' CavityCenterData.
            If oParameter IsNot Nothing Then oParameter.SetStringValue2(String.Join(";", dPoint.Take(3).Select(Function(d) d.ToString(Globalization.CultureInfo.InvariantCulture))), swInConfigurationOpts_e.swAllConfiguration, "")
            ' Without bUpdate no rebuild is forced here.
            If bUpdate Then Update(True)
        End Sub

        Public Sub Update(Optional ByVal bRebuild As Boolean = False)
            ' Does nothing unless bRebuild is True; the True passed to ForceRebuild3 is its
            ' top-level-only flag.
            If bRebuild AndAlso oPartDoc IsNot Nothing Then oPartDoc.ForceRebuild3(True)
        End Sub

        ''' <summary>Every cavity feature of the part with the footprint ID of this one.</summary>
        Public Sub GetAllCavitiesOfFootprint(ByRef colCavities As Collection)
            ' colCavities is ByRef: it is created when Nothing and otherwise appended to. This
            ' cavity itself is included, because its FootPrintID matches its own.
            If colCavities Is Nothing Then colCavities = New Collection
            For Each oFeature As Feature In LayoutVariables.GetCavityFeatures(oApp, oPartDoc, LengthUnit)
                If New CavityData(oApp, oFeature, oPartDoc, LengthUnit).FootPrintID = FootPrintID Then colCavities.Add(oFeature)
            Next
        End Sub

        ''' <summary>This cavity, with bWholeFootprint every cavity of its footprint when it is one, each followed by its O-ring
        ''' grooves (their Free1 its ID) and, with bWithUndercuts, its undercuts: what a delete, move or turn takes along.</summary>
        Public Function GetCavitiesWithAttached(ByVal bWholeFootprint As Boolean, ByVal bWithUndercuts As Boolean) As Collection
            Dim colCavities As New Collection
            ' Without bWholeFootprint, or for a cavity that is not a footprint, the collection
            ' starts with this cavity alone.
            If bWholeFootprint AndAlso IsFootPrint Then GetAllCavitiesOfFootprint(colCavities)
            ' Added only when absent, so a footprint member is not listed twice.
            If Not colCavities.Cast(Of Feature)().Contains(swFeature) Then colCavities.Add(swFeature)
            ' ToList takes a snapshot of the members first, so grooves and undercuts added inside
            ' the loop are not visited and their own attachments are not collected.
            For Each oMember As Feature In colCavities.Cast(Of Feature)().ToList()
                Dim oMemberData As New CavityData(oApp, oMember, oPartDoc, LengthUnit)
                For Each oGroove As CavityData In oMemberData.GetAllORingGroovesAttachedToCavity()
                    colCavities.Add(oGroove.swFeature)
                Next
                ' With bWithUndercuts False an empty collection is looped over, so only grooves
                ' are added.
                For Each oUndercut As Feature In If(bWithUndercuts, oMemberData.GetAllUnderCutsAttachedToCavity(), New Collection)
                    colCavities.Add(oUndercut)
                Next
            Next
            Return colCavities
        End Function

        ''' <summary>The undercuts whose parent cavity (Free1) is this cavity, as mUndercutData.</summary>
        Public Function GetUndercutsAttachedWithThisCavity() As Collection
            Dim colUndercuts As New Collection
            ' Converts a stored metre value into the cavity's unit and returns it as text.
            Dim InUnit = Function(strValue As String) CStr(UndercutSizeInUnit(strValue))
            For Each oFeature As Feature In LayoutVariables.GetCavityFeatures(oApp, oPartDoc, LengthUnit)
                Dim oUndercut As New CavityData(oApp, oFeature, oPartDoc, LengthUnit)
                ' The same test as GetAllUnderCutsAttachedToCavity: an IsBuiltInCavity parameter
                ' is present and Free1 equals this CavityID.
                If oUndercut.oAttset.GetParameter("IsBuiltInCavity") IsNot Nothing AndAlso oUndercut.Free1 = CavityID Then
                    ' Diameter is twice the stored radius, Offset reads Centeroffset, and
                    ' ParentCavityPortIndex takes Free10 through Val, so an empty value gives 0.
                    colUndercuts.Add(New mUndercutData With {
                        .UndercutID = oUndercut.CavityID, .Diameter = InUnit(2 * Val(oUndercut.Circle0Dia)), .Depth = InUnit(oUndercut.Circle0Depth),
                        .Height = InUnit(oUndercut.Circle0Angle), .Offset = InUnit(oUndercut.GetValue("Centeroffset")), .Rotation = Val(oUndercut.AngleAlpha),
                        .IsBuiltInCavity = oUndercut.IsBulitInUC, .ParentCavityPortIndex = CShort(Val(oUndercut.Free10))})
                End If
            Next
            Return colUndercuts
        End Function

        ''' <summary>An undercut's attribute holds its sizes in metres and its radius (as Slots.DrawUndercutFeature writes it);
        ''' its readers take them in the cavity's unit, the diameter whole.</summary>
        Private Function UndercutSizeInUnit(ByVal strValue As String) As Double
            ' Val turns empty or non-numeric text into 0 before conversion, and the result is
            ' rounded to six decimal places, so 7.99999999 becomes 8.
            Return Math.Round(New Utility().GetValueFromInternalUnit(Val(strValue), LengthUnit), 6)
        End Function

        ''' <summary>Copies the cavity's data into a cavity structure.</summary>
        Public Sub CopyDataInStructure(ByRef oStructure As CCavityStructure, ByVal bWithGeometry As Boolean)
            ' Values pass through the property getters, so dimension prefixes are already
            ' stripped.
            oStructure.CavityID = CavityID
            oStructure.CavityType = CavityType
            oStructure.CavityName = CavityName
            oStructure.FootPrintID = FootPrintID
            oStructure.IsFootPrint = IsFootPrint
            oStructure.IsSunCavity = IsSunCavity
            oStructure.AngleAlpha = Val(AngleAlpha)
            oStructure.AngleBeta = Val(AngleBeta)
            oStructure.FPEnvelopeAngle = FPEnvelopeAngle
            oStructure.CavityXDim = CavityXDim
            oStructure.CavityYDim = CavityYDim
            oStructure.EnvelopDimensions = EnvelopDimensions
            oStructure.LSCircleNumber = LSCircleNumber
            oStructure.LSDepth = LSDepth
            oStructure.MaxCircle12Dia = MaxCircle12Dia
            oStructure.PreferredFaces = PreferredFaces
            oStructure.PortApplicationName = PortApplicationName
            oStructure.Free1 = Free1
            oStructure.Free2 = Free2
            oStructure.Free3 = Free3
            oStructure.Free4 = Free4
            oStructure.Free5 = Free5
            oStructure.Free6 = Free6
            oStructure.Free7 = Free7
            oStructure.Free8 = Free8
            oStructure.Free9 = Free9
            oStructure.Free10 = Free10
            ' All circles 0 to 12 are copied, empty ones included, whatever NumberOfSteps says.
            For i As Integer = 0 To 12
                oStructure.SetCircleDia(i, GetCircleDia(i))
                oStructure.SetCircleDepth(i, GetCircleDepth(i))
                oStructure.SetCircleAngle(i, GetCircleAngle(i))
            Next
            ' Ports 1 to NumberOfPorts are copied; a stored port count of 0 or empty copies none.
            For i As Integer = 1 To NumberOfPorts
                oStructure.SetPortDiameter(i, GetPortDiameter(i))
                oStructure.SetPortDepth(i, GetPortDepth(i))
                oStructure.SetPortNetName(i, GetPortNetName(i))
                oStructure.SetPortType(i, GetPortType(i))
                oStructure.SetPortFlow(i, GetPortFlow(i))
                oStructure.SetPortRank(i, GetPortRank(i))
            Next
            If bWithGeometry Then
                ' These are the raw stored triples, not the sketch-derived fallbacks of GetCenter
                ' and GetAxis, so each is Nothing when not stored.
                oStructure.CavityCenter = GetTriple("CavityCenterData")
                oStructure.CavityAxis = GetTriple("CavityAxisData")
            End If
        End Sub

        ''' <summary>A size designed at 96 dpi, scaled to the dpi the control is shown at.</summary>
        Public Shared Function ChangeDimValueAccordingToDPI(ByVal nValue As Integer, ByVal oControl As Control) As Integer
            ' Using disposes the Graphics object once the DPI has been read.
            Using g As Graphics = oControl.CreateGraphics()
                ' Only the horizontal DPI is used: 100 at 144 dpi against a 96 dpi standard gives
                ' 150, and CInt rounds halves to even.
                Return CInt(nValue * g.DpiX / _4kUtils.StandardDpi)
            End Using
        End Function

    End Class

End Namespace

' Finds a cavity's related features by scanning every cavity feature of the part and wrapping each
' one in a fresh CavityData. Undercuts, O-ring grooves and slots count as attached when their
' Free1 holds this cavity's CavityID, and the footprint parent is the cavity whose CavityID equals
' this FootPrintID. The PopulateCavityObject overloads copy a found cavity's values into the
' VelviNex objects, reading them through the attribute accessors of the other partial part of the
' class. Added machining steps live in one delimited string, AddedOrificeData, which AddedRecords
' parses again on each read. Among these members, only AddOperation with bUpdate rebuilds the
' part.
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports VESTCavityStructure985

Namespace Extensions.classes

    ''' <summary>
    ''' The cavity's relations to the features around it: its footprint's parent cavity, the
    ''' undercuts, O-ring grooves and slots attached to it (whose Free1 holds its CavityID), and
    ''' the machining steps added to it (AddedOrificeData: one record a step, "step;dia;depth;angle",
    ''' separated by "|").
    ''' </summary>
    Partial Public Class CavityData

        ''' <summary>
        ''' Uses the document it is given or, when none is given, the application's active document,
        ''' and always reads lengths in millimetres, so undercut sizes from this instance are
        ''' converted to millimetres.
        ''' </summary>
        Public Sub New(ByVal swApp As SldWorks, ByVal oFeature As Feature, Optional ByVal oDoc As ModelDoc2 = Nothing)
            Me.New(swApp, oFeature, If(oDoc, CType(swApp.ActiveDoc, ModelDoc2)), swLengthUnit_e.swMM)
        End Sub

        ''' <summary>The cavity whose face it is.</summary>
        Public Sub New(ByVal oFace As Face2, ByVal swApp As SldWorks, ByVal nLengthUnit As swLengthUnit_e, ByVal oDoc As ModelDoc2)
            ' Takes the feature that owns the face without checking that it carries a cavity
            ' attribute; PrepareCavityForRead tells whether anything can be read.
            Me.New(swApp, CType(oFace.GetFeature(), Feature), oDoc, nLengthUnit)
        End Sub

        Public ReadOnly Property DisplayName() As String
            Get
                ' Empty rather than failing when the instance was built without a feature.
                Return If(oCavity Is Nothing, "", oCavity.Name)
            End Get
        End Property

        Public Property LibraryName() As String
            Get
                Return GetValue("LibraryName")
            End Get
            Set(ByVal value As String)
                SetValue("LibraryName", value)
            End Set
        End Property

        Public Property Circle12Depth() As String
            Get
                ' Reads CircleDepth12 through the same indexed reader used for every circle, while
                ' the setter writes that parameter by name; both keep any dimension prefix.
                Return GetCircleDepth(12)
            End Get
            Set(ByVal value As String)
                SetValue("CircleDepth12", value)
            End Set
        End Property

        ''' <summary>An undercut's offset from its cavity's centre.</summary>
        Public ReadOnly Property CenterOffset() As String
            Get
                ' Returned as stored, in the attribute's internal unit; PopulateCavityObject and
                ' GetUndercutsAttachedWithThisCavity convert the same parameter with
                ' UndercutSizeInUnit.
                Return GetValue("Centeroffset")
            End Get
        End Property

        Public Property Port2NetName() As String
            Get
                ' Ports 2 to 6 map onto the parameters Port2NetName to Port6NetName; setting one
                ' that the attribute lacks is silently ignored by SetValue.
                Return GetPortNetName(2)
            End Get
            Set(ByVal value As String)
                SetPortNetName(2, value)
            End Set
        End Property
        Public Property Port3NetName() As String
            Get
                Return GetPortNetName(3)
            End Get
            Set(ByVal value As String)
                SetPortNetName(3, value)
            End Set
        End Property
        Public Property Port4NetName() As String
            Get
                Return GetPortNetName(4)
            End Get
            Set(ByVal value As String)
                SetPortNetName(4, value)
            End Set
        End Property
        Public Property Port5NetName() As String
            Get
                Return GetPortNetName(5)
            End Get
            Set(ByVal value As String)
                SetPortNetName(5, value)
            End Set
        End Property
        Public Property Port6NetName() As String
            Get
                Return GetPortNetName(6)
            End Get
            Set(ByVal value As String)
                SetPortNetName(6, value)
            End Set
        End Property

        ''' <summary>An O-ring groove built into the cavity (not added to it).</summary>
        Public ReadOnly Property IsBulitInOR() As Boolean
            Get
                ' Any stored number other than zero counts as built in; an empty or missing value
                ' reads as False.
                Return GetFlag("IsBuiltInOR")
            End Get
        End Property

        ''' <summary>The cavity is active when its feature is not suppressed.</summary>
        Public ReadOnly Property IsActiveCavity() As Boolean
            Get
                ' IsSuppressed2 returns one flag per configuration asked about; with
                ' swThisConfiguration only the first element is used.
                Return Not CType(oCavity.IsSuppressed2(swInConfigurationOpts_e.swThisConfiguration, Nothing), Boolean())(0)
            End Get
        End Property

        ''' <summary>The O-ring of an O-ring groove: its diameter, depth and width.</summary>
        Public ReadOnly Property ORingInformation() As ORingInfo
            Get
                ' The width comes from CircleAngle0, the same slot PopulateCavityObject reads as
                ' GrooveWidth; all three values are the stored text, not converted.
                Return New ORingInfo With {.diameter = Circle0Dia, .depth = Circle0Depth, .width = Circle0Angle}
            End Get
        End Property

        Public Property AddedOrificeData() As String
            Get
                ' Empty when never set, because SetValue stores an empty string as a single space
                ' and GetValue trims it back to empty.
                Return GetValue("AddedOrificeData")
            End Get
            Set(ByVal value As String)
                SetValue("AddedOrificeData", value)
            End Set
        End Property

        Private Function AddedRecords() As String()
            ' This guard is needed because splitting an empty string yields one empty record,
            ' which would count as a step.
            If AddedOrificeData = "" Then Return New String() {}
            ' For example "1;5;10;90|2;3;4;" gives two records.
            Return AddedOrificeData.Split("|"c)
        End Function

        Public ReadOnly Property NoOfOperationsAdded() As Integer
            Get
                ' The stored string is parsed again on every read, so the count always follows the
                ' attribute as it is now.
                Return AddedRecords().Length
            End Get
        End Property

        ''' <summary>The added step numbered from 1.</summary>
        Public Function GetAddedOperation(ByVal nIndex As Integer) As CCavityStructure.AddedOperation
            ' nIndex runs from 1 to NoOfOperationsAdded; 0 or a value above the count raises an
            ' index error. The appended ";;;" pads short records so all four fields exist:
            ' "2;5.5;10" becomes "2;5.5;10;;;", giving StepIndex 2, Dia 5.5, Depth 10 and an empty
            ' Angle.
            Dim strParts() As String = (AddedRecords()(nIndex - 1) & ";;;").Split(";"c)
            ' Val reads the leading number of the step field, so a non-numeric step becomes 0.
            Return New CCavityStructure.AddedOperation With {.StepIndex = CInt(Val(strParts(0))), .Dia = strParts(1), .Depth = strParts(2), .Angle = strParts(3)}
        End Function

        Public Sub AddOperation(ByVal oOperation As CCavityStructure.AddedOperation, ByVal bUpdate As Boolean)
            ' Fields are joined with ';' and records with '|', so Dia, Depth and Angle must not
            ' contain either character or the record reads back split.
            Dim strRecord As String = oOperation.StepIndex & ";" & oOperation.Dia & ";" & oOperation.Depth & ";" & oOperation.Angle
            ' Appends after the existing records; an empty store takes the record alone, so no
            ' leading '|' creates an empty first record.
            AddedOrificeData = If(AddedOrificeData = "", strRecord, AddedOrificeData & "|" & strRecord)
            ' Without bUpdate the attribute changes but the part is not rebuilt.
            If bUpdate Then Update(True)
        End Sub

        ''' <summary>An angle in degrees brought into 0 to 360 (or -180 to 180 when not bPositive).</summary>
        Public Function GetCorrectFPEnvelopeAngle(ByVal dAngle As Double, ByVal bPositive As Boolean) As Double
            ' VB's Mod keeps the sign of the dividend, so -450 gives -90, which the next line
            ' turns into 270; with bPositive False, 270 then becomes -90.
            dAngle = dAngle Mod 360
            If dAngle < 0 Then dAngle += 360
            ' 180 itself is kept, so the signed range is above -180 up to and including 180: 540
            ' gives 180 either way.
            If Not bPositive AndAlso dAngle > 180 Then dAngle -= 360
            Return dAngle
        End Function

        ''' <summary>The cavities of the part with the same relation to this one.</summary>
        Private Function RelatedCavities(ByVal oTest As Func(Of CavityData, Boolean)) As List(Of CavityData)
            ' Each call rereads every cavity feature of the part and wraps it in a new CavityData
            ' with this instance's document and unit, so the result reflects the part at call
            ' time.
            Dim lst As New List(Of CavityData)
            For Each oFeature As Feature In LayoutVariables.GetCavityFeatures(oApp, oPartDoc, LengthUnit)
                Dim oOther As New CavityData(oApp, oFeature, oPartDoc, LengthUnit)
                ' This cavity's own feature object is left out, so a cavity never counts as
                ' related to itself.
                If oFeature IsNot oCavity AndAlso oTest(oOther) Then lst.Add(oOther)
            Next
            Return lst
        End Function

        Private Function AttachedOfType(ByVal strType As String) As List(Of CavityData)
            ' strType must be given in upper case, because only the other cavity's CavityType is
            ' upper-cased before the comparison.
            Return RelatedCavities(Function(c) c.Free1 = CavityID AndAlso c.CavityType.ToUpperInvariant() = strType)
        End Function

        ''' <summary>The undercut features attached to the cavity.</summary>
        Public Function GetAllUnderCutsAttachedToCavity() As Collection
            Dim col As New Collection
            ' An undercut is recognised by having an IsBuiltInCavity parameter at all, whatever
            ' its value; the collection holds Feature objects, not CavityData.
            For Each oUndercut As CavityData In RelatedCavities(Function(c) c.Free1 = CavityID AndAlso c.oAttset.GetParameter("IsBuiltInCavity") IsNot Nothing)
                col.Add(oUndercut.swFeature)
            Next
            Return col
        End Function

        ''' <summary>The O-ring grooves attached to the cavity, as CavityData.</summary>
        Public Function GetAllORingGroovesAttachedToCavity() As Collection
            Dim col As New Collection
            For Each oGroove As CavityData In AttachedOfType("ORING")
                col.Add(oGroove)
            Next
            Return col
        End Function

        ''' <summary>The sketches of the slots attached to the cavity.</summary>
        Public Function GetAllSlotSketchesAttachedToCavity() As Collection
            Dim col As New Collection
            For Each oSlot As CavityData In AttachedOfType("SLOT")
                Dim oSketch As Sketch = Nothing
                ' Slots for which no selection sketch is found are skipped rather than added as
                ' Nothing.
                If oSlot.GetCavitySelectionSketch(oSketch) Then col.Add(CType(oSketch, Feature))
            Next
            Return col
        End Function

        ''' <summary>The slots attached to the cavity (virtual mode), as CavityData.</summary>
        Public Function GetAllSlotsAttachedToThisCavityVM() As Collection
            Dim col As New Collection
            For Each oSlot As CavityData In AttachedOfType("SLOT")
                col.Add(oSlot)
            Next
            Return col
        End Function

        ''' <summary>The O-ring grooves and undercuts attached to the cavity, as the objects of the cavity model.</summary>
        Public Sub CollectWELRITOManifoldOringObjects(ByVal swApp As SldWorks, ByRef dicOrings As Dictionary(Of String, List(Of VelviNex.CORing)))
            ' dicOrings is ByRef, so a dictionary created here reaches the caller; entries are
            ' keyed by this cavity's CavityID.
            If dicOrings Is Nothing Then dicOrings = New Dictionary(Of String, List(Of VelviNex.CORing))
            ' An existing list is appended to, so collecting twice for the same cavity adds each
            ' groove twice.
            If Not dicOrings.ContainsKey(CavityID) Then dicOrings(CavityID) = New List(Of VelviNex.CORing)
            For Each oGroove As CavityData In AttachedOfType("ORING")
                Dim oOring As New VelviNex.CORing
                ' Each groove fills its own object through the CORing overload, so the groove's
                ' data, not this cavity's, is copied.
                oGroove.PopulateCavityObject(oOring)
                dicOrings(CavityID).Add(oOring)
            Next
        End Sub

        Public Sub CollectWELRITOManifoldUndercutObjects(ByVal swApp As SldWorks, ByRef dicUndercuts As Dictionary(Of String, List(Of VelviNex.CUnderCut)))
            If dicUndercuts Is Nothing Then dicUndercuts = New Dictionary(Of String, List(Of VelviNex.CUnderCut))
            If Not dicUndercuts.ContainsKey(CavityID) Then dicUndercuts(CavityID) = New List(Of VelviNex.CUnderCut)
            For Each oFeature As Feature In GetAllUnderCutsAttachedToCavity()
                Dim oUndercut As New VelviNex.CUnderCut
                ' The collection holds Features, so each is wrapped again in a CavityData with
                ' this instance's document and unit before it fills the CUnderCut.
                Call New CavityData(oApp, oFeature, oPartDoc, LengthUnit).PopulateCavityObject(oUndercut)
                dicUndercuts(CavityID).Add(oUndercut)
            Next
        End Sub

        ''' <summary>An undercut's data in the cavity model's undercut, with its machining ID and steps.</summary>
        Public Sub PopulateCavityObject(ByRef oUndercut As VelviNex.CUnderCut)
            oUndercut.UnderCutID = CavityID
            oUndercut.ComponentID = ComponentID
            oUndercut.ParentCavityID = Free1
            ' The attribute holds the radius, so it is doubled before conversion: a stored 0.004
            ' becomes 0.008 ahead of UndercutSizeInUnit.
            oUndercut.Diameter = UndercutSizeInUnit(2 * Val(Circle0Dia))
            oUndercut.Depth = UndercutSizeInUnit(Circle0Depth)
            oUndercut.Height = UndercutSizeInUnit(Circle0Angle)
            oUndercut.OffsetDistance = UndercutSizeInUnit(GetValue("Centeroffset"))
            ' Angles pass through Val without any unit conversion.
            oUndercut.Rotation = Val(AngleAlpha)
            oUndercut.AngleBeta = Val(AngleBeta)
            oUndercut.NetName = Port1NetName
            oUndercut.IsBuiltInCavity = IsBulitInUC
            oUndercut.IsActive = IsActiveCavity
            oUndercut.MachiningID = CavityIDMachining
            ' Machining steps 1 to 7 are copied whether or not they are filled; empty ones copy as
            ' empty strings.
            For i As Short = 1 To 7
                oUndercut.SetMachineOperation(i, GetMachineOperation(i))
                oUndercut.SetMachineTool(i, GetMachineTool(i))
                oUndercut.SetMachineDia(i, GetMachineDia(i))
                oUndercut.SetMachineDepth(i, GetMachineDepth(i))
            Next
        End Sub

        ''' <summary>A slot's data in the cavity model's slot.</summary>
        Public Sub PopulateCavityObject(ByRef oSlot As VelviNex.CSlot)
            oSlot.SlotID = CavityID
            oSlot.ComponentID = ComponentID
            oSlot.ParentCavityID = Free1
            ' Unlike the undercut overload, slot sizes are taken as stored, with no unit
            ' conversion.
            oSlot.Diameter = Val(Circle0Dia)
            oSlot.Depth = Val(Circle0Depth)
            oSlot.Width = Val(Circle0Angle)
            oSlot.Rotation = Val(AngleAlpha)
            oSlot.NetName = Port1NetName
            oSlot.IsActive = IsActiveCavity
        End Sub

        ''' <summary>An O-ring groove's data in the cavity model's O-ring (its sizes in the cavity's unit, as OringGroove stores them), with its machining ID and steps.</summary>
        Public Sub PopulateCavityObject(ByRef oOring As VelviNex.CORing)
            oOring.OringID = CavityID
            oOring.ComponentID = ComponentID
            oOring.ParentCavityID = Free1
            ' The diameter stays as the stored text, while depth and width go through Val.
            oOring.Diameter = Circle0Dia
            oOring.GrooveDepth = Val(Circle0Depth)
            oOring.GrooveWidth = Val(Circle0Angle)
            oOring.Rotation = Val(AngleAlpha)
            oOring.AngleBeta = Val(AngleBeta)
            oOring.NetName = Port1NetName
            oOring.IsBuiltInOR = IsBulitInOR
            oOring.IsActive = IsActiveCavity
            oOring.OringDashNumber = CavityName
            oOring.GrooveRadius = Val(Free2)
            ' Only the exact text "1" counts as a counterbore; values such as "1.0" or "true" read
            ' as False.
            oOring.IsCounterbore = Free3 = "1"
            oOring.OringInnerDia = Free4
            oOring.OringOuterDia = Free5
            oOring.OringWidth = Free6
            oOring.MachiningID = CavityIDMachining
            For i As Short = 1 To 7
                oOring.SetMachineOperation(i, GetMachineOperation(i))
                oOring.SetMachineTool(i, GetMachineTool(i))
                oOring.SetMachineDia(i, GetMachineDia(i))
                oOring.SetMachineDepth(i, GetMachineDepth(i))
            Next
        End Sub

        ''' <summary>The footprint's parent cavity: the cavity whose CavityID is this one's FootPrintID.</summary>
        Public Function GetFootPrintParentCavity(ByRef oParent As Feature) As Boolean
            ' A cavity whose CavityID equals its FootPrintID is itself the parent.
            If CavityID = FootPrintID Then
                oParent = oCavity
                Return True
            End If
            ' Otherwise the first other cavity whose CavityID matches is used; with none, False is
            ' returned and oParent is left as the caller passed it.
            Dim lst As List(Of CavityData) = RelatedCavities(Function(c) c.CavityID = FootPrintID)
            If lst.Count = 0 Then Return False
            oParent = lst(0).swFeature
            Return True
        End Function

        ''' <summary>
        ''' Nothing when there is no parent; the callers below turn that into False through AndAlso.
        ''' </summary>
        Private Function FootPrintParent() As CavityData
            Dim oParent As Feature = Nothing
            If Not GetFootPrintParentCavity(oParent) Then Return Nothing
            Return New CavityData(oApp, oParent, oPartDoc, LengthUnit)
        End Function

        Public Function GetFootPrintSelectionSketch(ByRef oSketch As Sketch) As Boolean
            Dim oParent As CavityData = FootPrintParent()
            ' Uses the parent's own selection sketch lookup, so that lookup's fallback to the
            ' profile sketch applies here too.
            Return oParent IsNot Nothing AndAlso oParent.GetCavitySelectionSketch(oSketch)
        End Function

        Public Function GetParentCavityOffsetSketchForFootPrint(ByRef oSketch As Sketch) As Boolean
            Dim oParent As CavityData = FootPrintParent()
            ' The parent's offset sketch is its second profile sketch.
            Return oParent IsNot Nothing AndAlso oParent.GetCavityOffsetSketch(oSketch)
        End Function

        Public Function GetParentCavityCenterPoint(ByVal swApp As SldWorks, ByRef oPoint As MathPoint) As Boolean
            Dim oParent As CavityData = FootPrintParent()
            ' The centre is the parent's stored or sketch-derived centre, as GetCenter finds it.
            Return oParent IsNot Nothing AndAlso oParent.CavityCenterModelCord(oPoint)
        End Function

        ''' <summary>The plane the cavity's sketch lies on.</summary>
        Public Function GetCavityOffsetPlane(ByRef oPlane As RefPlane) As Boolean
            Dim oSketch As Sketch = Nothing
            If Not GetCavitySelectionSketch(oSketch) Then Return False
            ' The selection sketch's first reference entity is what the sketch was drawn on; a
            ' feature reference is reduced to its specific object before the type test.
            Dim oReference As Object = oSketch.GetReferenceEntity(0)
            If TypeOf oReference Is Feature Then oReference = CType(oReference, Feature).GetSpecificFeature2()
            ' Any reference other than a reference plane gives False and leaves oPlane unset.
            If Not TypeOf oReference Is RefPlane Then Return False
            oPlane = oReference
            Return True
        End Function

    End Class

    ''' <summary>The O-ring of a groove.</summary>
    Public Class ORingInfo
        ''' <summary>
        ''' These fields hold the stored text unchanged; width is filled from the groove's
        ''' CircleAngle0.
        ''' </summary>
        Public diameter As String
        Public depth As String
        Public width As String
    End Class

End Namespace

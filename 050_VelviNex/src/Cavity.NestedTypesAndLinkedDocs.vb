' Holds the value types a Cavity works with (3D vectors and points, linked document entries,
' accessory, valve and model property records, and port data) together with helpers for linked
' documents, accessories, undercut depth and per-port flow and connection type. Linked documents,
' CAD files and accessories live in Collections inside mvarComponentProperties that are created on
' first add, so their counts report 0 until then. ConvertToNonSunCavity is the main routine. It
' collects this cavity's undercuts through GetUndercutsAttachedWithThisCavity and shifts their
' depths. It then builds a new Cavity whose center, circles and port depths are measured from the
' plane lying OffsetDistance along the cavity axis. Its port copy relies on the flow and
' connection-type accessors defined here, which handle port indices 1 to 6 only.
Partial Public Class Cavity

    ''' <summary>
    ''' When CavityType is "UNDERCUT" in any letter case, returns the second ';'-separated field of
    ''' Free2 converted to Double, so Free2 "A;2.5;B" gives 2.5. For any other type it returns 0 and
    ''' appends a message to StrErrorMessage, adding a line break first when a message is already
    ''' there, so callers must check StrErrorMessage rather than trust the 0.
    ''' </summary>
    Public Function GetUndercutDepth() As Double
        If UCase(CavityType) = "UNDERCUT" Then
            GetUndercutDepth = Split(Free2, ";")(1)
        Else
            If StrErrorMessage <> "" Then
                StrErrorMessage = StrErrorMessage & vbCrLf & "This Cavity is not an Undercut"
            Else
                StrErrorMessage = "This Cavity is not an Undercut"
            End If
        End If
    End Function

    ''' <summary>
    ''' Stores a fresh GUID string as CavityID, replacing any earlier ID; the result reports whether
    ''' the stored ID is non-empty.
    ''' </summary>
    Public Function AssignCavityID() As Boolean
        CavityID = System.Guid.NewGuid.ToString
        If CavityID = "" Then AssignCavityID = False Else AssignCavityID = True
    End Function

    ''' <summary>
    ''' 3D vector whose methods return new vectors and leave X, Y and Z unchanged.
    ''' </summary>
    Public Structure CavityUnitVector
        Public X As Double
        Public Y As Double
        Public Z As Double
        Public Function Length() As Double
            ' Euclidean length, e.g. (3, 4, 0) gives 5.
            Length = Math.Sqrt(X ^ 2 + Y ^ 2 + Z ^ 2)
        End Function
        ''' <summary>
        ''' Divides each component by Length, so (0, 0, 2) becomes (0, 0, 1); ConvertToNonSunCavity
        ''' relies on this to move a center by an exact distance along the axis.
        ''' </summary>
        Public Function UnitVector() As CavityUnitVector
            Dim dLength As Object = Length()
            UnitVector = New CavityUnitVector With {.X = X / dLength, .Y = Y / dLength, .Z = Z / dLength}
        End Function
        ''' <summary>
        ''' Component-wise negation: same length, opposite direction.
        ''' </summary>
        Public Function Inverse() As CavityUnitVector
            Inverse = New CavityUnitVector With {.X = X * -1, .Y = Y * -1, .Z = Z * -1}
        End Function
        ''' <summary>
        ''' Multiplies every component, e.g. unit (0, 0, 1) scaled by 5 gives (0, 0, 5).
        ''' </summary>
        Public Function ScaleBy(ScaleValue As Double) As CavityUnitVector
            ScaleBy = New CavityUnitVector With {.X = X * ScaleValue, .Y = Y * ScaleValue, .Z = Z * ScaleValue}
        End Function
    End Structure

    ''' <summary>
    ''' 3D point whose methods return results without changing the point itself.
    ''' </summary>
    Public Structure CenterPoint
        Public X As Double
        Public Y As Double
        Public Z As Double
        ''' <summary>
        ''' Straight-line distance, e.g. from (0, 0, 0) to (3, 4, 0) is 5.
        ''' </summary>
        Public Function DistanceTo(oPoint As CenterPoint) As Double
            DistanceTo = Math.Sqrt((X - oPoint.X) ^ 2 + (Y - oPoint.Y) ^ 2 + (Z - oPoint.Z) ^ 2)
        End Function
        ''' <summary>
        ''' Adds the vector component by component; this is how ConvertToNonSunCavity shifts the
        ''' cavity center along its axis.
        ''' </summary>
        Public Function TranslateBy(oVect As CavityUnitVector) As CenterPoint
            TranslateBy = New CenterPoint With {.X = X + oVect.X, .Y = Y + oVect.Y, .Z = Z + oVect.Z}
        End Function
    End Structure

    ''' <summary>
    ''' Pairs an accessory identifier with the model record describing it; ValveProperty keeps these
    ''' in its Accessories collection.
    ''' </summary>
    Public Structure Accessory
        Public AccessoryID As String
        Public ModelData As ModelData
    End Structure

    ''' <summary>
    ''' One linked document or CAD file entry, stored and returned by the linked-doc methods of
    ''' Cavity; every field, including the rotation angle, is kept as text.
    ''' </summary>
    Public Structure Documents
        Public FolderPath As String
        Public FileName As String
        Public Description As String
        Public DeltaRotationAngle As String
    End Structure

    ''' <summary>
    ''' Component property record whose values are all text except IsPlugged and three Object fields
    ''' that hold Collections once something is added.
    ''' </summary>
    Public Structure ValveProperty
        Public ModelCode As String
        Public PartNumber As String
        Public Description As String
        Public Manufacturer As String
        Public Price As String
        Public MaximumFlowGPM As String
        Public MaximumFlowLPM As String
        Public MaximumPressurePSI As String
        Public MaximumPressureBAR As String
        Public TighteningTorqueLBFT As String
        Public TighteningTorqueNM As String
        Public CoilTorqueLBFT As String
        Public CoilTorqueNM As String
        Public CoilTorque As String
        Public Setting As String
        Public SealKit As String
        Public Label As String
        Public TighteningTorqueSteel As String
        Public TighteningTorqueAluminum As String
        Public Capacity As String
        Public CavityName As String
        Public InterfaceSize As String
        Public MaxOperatingPressure As String
        Public BaseModel As String
        Public SettingRange As String
        Public SpecialSetting As String
        Public StandardSetting As String
        Public ItemType As String
        Public Size As String
        Public SymbolName As String
        Public PortSize As String
        Public PortType As String
        Public InterfaceType As String
        Public CavityType As String
        Public OrificeSize As String
        Public OrificePlugType As String
        Public OptionalLabel As String
        Public PilotValveSymbol As String
        Public AssemblyTime As String
        Public ProductionTestTime As String
        Public PrototypeTestTime As String
        Public ItemID As String
        Public CrackingPressure As String
        Public FlowRange As String
        Public PilotRatio As String
        Public PressureRange As String
        Public PilotSetting As String
        Public InterfaceCavityType As String
        Public Free1 As String
        Public Free2 As String
        Public Free3 As String
        Public Free4 As String
        Public Free5 As String
        Public Free6 As String
        Public Free7 As String
        Public Free8 As String
        Public Free9 As String
        Public Free10 As String
        Public Free11 As String
        Public Free12 As String
        Public Free13 As String
        Public Free14 As String
        Public Free15 As String
        Public IsPlugged As Boolean
        Public LinkedDocs As Object
        Public LinkedCADFiles As Object
        ''' <summary>
        ''' Nothing until AddAccessory creates a Collection, which is why NumberOfAccessories treats
        ''' Nothing as zero items.
        ''' </summary>
        Public Accessories As Object
        Public TestPrice As String
        Public LeadTime As String
        Public PositionID As String
        ''' <summary>
        ''' Creates the Collection on first use and then appends. Because this is a structure, the
        ''' new Collection is stored only in the instance the call is made on, so calling it on a
        ''' returned copy leaves the original without a list.
        ''' </summary>
        Public Sub AddAccessory(oAccessory As Accessory)
            If Accessories Is Nothing Then Accessories = New Collection
            Accessories.Add(oAccessory)
        End Sub
        Public Function NumberOfAccessories() As Integer
            If Accessories Is Nothing Then NumberOfAccessories = 0 Else NumberOfAccessories = Accessories.Count
        End Function
        ''' <summary>
        ''' Collection positions start at 1; an out-of-range index or a missing collection returns
        ''' an empty Accessory instead of throwing.
        ''' </summary>
        Public Function GetAccessory(index As Integer) As Accessory
            Try
                GetAccessory = Accessories.Item(index)
            Catch ex As Exception
                GetAccessory = New Accessory
            End Try
        End Function
        ''' <summary>
        ''' Replaces the accessory at a 1-based position by removing it and inserting the new one in
        ''' the same spot. The new item goes after item index-1 when index &gt; 1, before the new
        ''' first item when index is 1 and items remain, or alone when the list became empty. E.g.
        ''' with 3 items and index 2, the new item is added after item 1 and is again item 2. Any
        ''' exception, such as a bad index or no collection, gives False.
        ''' </summary>
        Public Function SetAccessoryAt(index As Integer, oAccessory As Accessory) As Boolean
            Try
                CType(Accessories, Collection).Remove(index)
                If index > 1 Then
                    CType(Accessories, Collection).Add(oAccessory, , , index - 1)
                ElseIf CType(Accessories, Collection).Count > 0 Then
                    CType(Accessories, Collection).Add(oAccessory, , 1)
                Else
                    CType(Accessories, Collection).Add(oAccessory)
                End If
            Catch ex As Exception
                SetAccessoryAt = False
                Exit Function
            End Try
            SetAccessoryAt = True
        End Function
    End Structure

    ''' <summary>
    ''' Shares most of ValveProperty's text fields and adds Index and ItemCount, but has no
    ''' accessory list, plug flag, test price or lead time; each Accessory carries one of these.
    ''' </summary>
    Public Structure ModelData
        Public ModelCode As String
        Public PartNumber As String
        Public Description As String
        Public Manufacturer As String
        Public Price As String
        Public MaximumFlowGPM As String
        Public MaximumFlowLPM As String
        Public MaximumPressurePSI As String
        Public MaximumPressureBAR As String
        Public TighteningTorqueLBFT As String
        Public TighteningTorqueNM As String
        Public CoilTorqueLBFT As String
        Public CoilTorqueNM As String
        Public CoilTorque As String
        Public Setting As String
        Public SealKit As String
        Public Label As String
        Public TighteningTorqueSteel As String
        Public TighteningTorqueAluminum As String
        Public Capacity As String
        Public CavityName As String
        Public InterfaceSize As String
        Public MaxOperatingPressure As String
        Public BaseModel As String
        Public SettingRange As String
        Public SpecialSetting As String
        Public StandardSetting As String
        Public ItemType As String
        Public Size As String
        Public SymbolName As String
        Public PortSize As String
        Public PortType As String
        Public InterfaceType As String
        Public CavityType As String
        Public OrificeSize As String
        Public OrificePlugType As String
        Public OptionalLabel As String
        Public PilotValveSymbol As String
        Public AssemblyTime As String
        Public ProductionTestTime As String
        Public PrototypeTestTime As String
        Public Free1 As String
        Public Free2 As String
        Public Free3 As String
        Public Free4 As String
        Public Free5 As String
        Public Free6 As String
        Public Free7 As String
        Public Free8 As String
        Public Free9 As String
        Public Free10 As String
        Public Free11 As String
        Public Free12 As String
        Public Free13 As String
        Public Free14 As String
        Public Free15 As String
        Public ItemID As String
        Public CrackingPressure As String
        Public FlowRange As String
        Public PilotRatio As String
        Public PressureRange As String
        Public PilotSetting As String
        Public InterfaceCavityType As String
        Public Index As String
        Public LinkedDocs As Object
        Public LinkedCADFiles As Object
        Public ItemCount As String
        Public PositionID As String
    End Structure

    ''' <summary>
    ''' Per-port description in which sizes and depths are text, while the index and
    ''' connected-cavity count are Short.
    ''' </summary>
    Public Structure PortData
        Public PortIndex As Short
        Public PortDisplayName As String
        Public IsBlocked As Boolean
        Public IsThreadedPort As Boolean
        Public MinimumConnectionHoleSize As String
        Public AngularHoleSize As String
        Public ConnectionHoleSize As String
        Public ConnectionPriority As String
        Public IsPilotPort As Boolean
        Public IsDrainPort As Boolean
        Public ConnectedCavities As String
        Public ConnectedCavitiesCount As Short
        Public ConnectingCavity As String
        Public PortDepth As String
        Public PortDiameter As String
        Public PortNetName As String
    End Structure

    Public Property ThreadPortRatio As String
        Get
            ThreadPortRatio = mvarThreadPortRatio
        End Get
        Set(value As String)
            mvarThreadPortRatio = value
        End Set
    End Property

    Public Property MaxEllipseDia As String
        Get
            MaxEllipseDia = mvarMaxEllipseDia
        End Get
        Set(value As String)
            mvarMaxEllipseDia = value
        End Set
    End Property

    ''' <summary>
    ''' Reports 0 while the linked-document collection has never been created, instead of failing on
    ''' Nothing.
    ''' </summary>
    Public Function GetNumberofLinkedDocs() As Integer
        If mvarComponentProperties.LinkedDocs Is Nothing Then
            GetNumberofLinkedDocs = 0
        Else
            GetNumberofLinkedDocs = mvarComponentProperties.LinkedDocs.Count
        End If
    End Function

    ''' <summary>
    ''' Same count for linked CAD files, with 0 for a collection not yet created.
    ''' </summary>
    Public Function GetNumberofLinkedCADFiles() As Integer
        If mvarComponentProperties.LinkedCADFiles Is Nothing Then
            GetNumberofLinkedCADFiles = 0
        Else
            GetNumberofLinkedCADFiles = mvarComponentProperties.LinkedCADFiles.Count
        End If
    End Function

    ''' <summary>
    ''' Uses the 1-based Collection index. A bad index or missing collection is swallowed, and a
    ''' default Documents with every field Nothing is returned.
    ''' </summary>
    Public Function GetLinkedDoc(index As Integer) As Documents
        Try
            GetLinkedDoc = mvarComponentProperties.LinkedDocs.Item(index)
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Same lookup for CAD files, with the same default Documents on any error.
    ''' </summary>
    Public Function GetLinkedCADFile(index As Integer) As Documents
        Try
            GetLinkedCADFile = mvarComponentProperties.LinkedCADFiles.Item(index)
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Creates the collection on first use and appends, so entries keep insertion order and
    ''' duplicates are kept.
    ''' </summary>
    Public Sub SetLinkedDoc(oDoc As Documents)
        If mvarComponentProperties.LinkedDocs Is Nothing Then _
        mvarComponentProperties.LinkedDocs = New Collection
        mvarComponentProperties.LinkedDocs.Add(oDoc)
    End Sub

    Public Sub SetLinkedCADFile(oDoc As Documents)
        If mvarComponentProperties.LinkedCADFiles Is Nothing Then _
        mvarComponentProperties.LinkedCADFiles = New Collection
        mvarComponentProperties.LinkedCADFiles.Add(oDoc)
    End Sub

    ''' <summary>
    ''' Replaces the list with an empty Collection rather than Nothing, so later counts return 0 and
    ''' SetLinkedDoc appends to the new list.
    ''' </summary>
    Public Sub RemoveAllLinkedDoc()
        mvarComponentProperties.LinkedDocs = New Collection
    End Sub

    Public Sub RemoveAllLinkedCADFile()
        mvarComponentProperties.LinkedCADFiles = New Collection
    End Sub

#Region "Orifice Cone and Spotface Trimmer"

    ''' <summary>
    ''' Returns this same instance unchanged when IsSunCavity is False. Otherwise it builds a new
    ''' Cavity measured from the plane OffsetDistance along the axis. It also adds Circle0Depth
    ''' minus OffsetDistance to the Depth of each undercut found for this cavity.
    ''' </summary>
    Public Function ConvertToNonSunCavity(oManifold As Manifold) As Cavity

        If Not IsSunCavity Then
            ConvertToNonSunCavity = Me
            Exit Function
        End If

        Dim colUndercuts As Collection
        colUndercuts = GetUndercutsAttachedWithThisCavity(oManifold, Me)

        If Not colUndercuts Is Nothing Then
            If colUndercuts.Count > 0 Then
                ' Undercut depths move with the reference plane: Depth 10, Circle0Depth 2 and
                ' OffsetDistance 5 give a new Depth of 7.
                For Each Undercut As CUnderCut In colUndercuts
                    Undercut.Depth = Undercut.Depth + EvaluateToDouble(Circle0Depth) - EvaluateToDouble(OffsetDistance)
                Next
            End If
        End If

        Dim tmpCavity As Cavity
        tmpCavity = New Cavity
        Dim tmpCenterPoint As CenterPoint
        Dim tmpUnitVector As CavityUnitVector
        Dim SunCavCircle0Dia As Double
        Dim SunCavCircle0Depth As Double
        Dim SunCavCircle0Offset As Double
        Dim varCircle0Diameter As Double
        Dim Circle0AtOffsetExist As Boolean
        Dim varCircle0AtOffsetAngle As Double
        Dim PortIdx As Integer
        Dim varSpotFaceDimension As Double
        Dim strCircleVal As String

        SunCavCircle0Depth = EvaluateToDouble(Circle0Depth)
        SunCavCircle0Offset = EvaluateToDouble(OffsetDistance)
        ' DiameterAtDepth receives the offset along with PortIdx and Circle0AtOffsetExist. The
        ' circle loop below starts at PortIdx and uses that flag and this diameter for the new
        ' circle 0.
        varCircle0Diameter = DiameterAtDepth(Me, SunCavCircle0Offset, PortIdx, Circle0AtOffsetExist)

        tmpCavity.AngleBeta = AngleBeta
        tmpCavity.AngleAlpha = AngleAlpha
        tmpCavity.MaxEllipseDia = MaxEllipseDia
        tmpCavity.AssemblyEnvelopDimensions = AssemblyEnvelopDimensions
        tmpCavity.AssemblyName = AssemblyName
        tmpCavity.CavityAxis = CavityAxis

        ' Moves the center OffsetDistance along the normalised axis, e.g. center (1, 1, 0), axis
        ' (0, 0, 2) and offset 5 give (1, 1, 5). Any exception is swallowed, leaving the new
        ' cavity's default center.
        Try
            tmpCenterPoint = CavityCenterBlockCord
            tmpUnitVector = CavityAxis
            tmpUnitVector = tmpUnitVector.UnitVector
            tmpCavity.CavityCenterBlockCord = tmpCenterPoint.TranslateBy(tmpUnitVector.ScaleBy(SunCavCircle0Offset))
        Catch ex As Exception
        End Try
        ' Same shift applied to the model-coordinate center, again swallowing any exception.
        Try
            tmpCenterPoint = CavityCenterModelCord
            tmpUnitVector = CavityAxis
            tmpUnitVector = tmpUnitVector.UnitVector
            tmpCavity.CavityCenterModelCord = tmpCenterPoint.TranslateBy(tmpUnitVector.ScaleBy(SunCavCircle0Offset))
        Catch ex As Exception
        End Try
        tmpCavity.CavityFeatureName = CavityFeatureName
        tmpCavity.CavityID = CavityID
        tmpCavity.CavityIDMachining = CavityIDMachining
        tmpCavity.CavityName = CavityName
        tmpCavity.CavityType = CavityType
        tmpCavity.CavityVersion = CavityVersion
        tmpCavity.CavityXDim = CavityXDim
        tmpCavity.CavityYDim = CavityYDim
        tmpCavity.Comments = Comments
        tmpCavity.ComponentID = ComponentID
        tmpCavity.DisplayName = DisplayName
        tmpCavity.EnvelopDimensions = EnvelopDimensions
        tmpCavity.FaceLocation = FaceLocation
        tmpCavity.FacePreference = FacePreference
        tmpCavity.FootPrintID = FootPrintID
        tmpCavity.FootPrintOEMName = FootPrintOEMName
        tmpCavity.FPEnvelopeAngle = FPEnvelopeAngle
        tmpCavity.Free1 = Free1
        tmpCavity.Free2 = Free2
        tmpCavity.Free3 = "" 'this value is moved to cavity dimension
        tmpCavity.Free4 = Free4
        tmpCavity.Free5 = "" 'this value is moved to Globle Property
        tmpCavity.Free6 = Free6
        tmpCavity.Free7 = Free7
        tmpCavity.Free8 = Free8
        tmpCavity.Free9 = Free9
        tmpCavity.Free10 = Free10
        tmpCavity.HoleID = HoleID
        tmpCavity.InsertionDepth = InsertionDepth
        tmpCavity.IsActiveCavity = IsActiveCavity
        tmpCavity.IsConstrained = IsConstrained
        tmpCavity.IsConstructionPort = IsConstructionPort
        tmpCavity.IsDimensionedFromThisCav = IsDimensionedFromThisCav
        tmpCavity.IsFootPrint = IsFootPrint
        tmpCavity.IsSinkable = False
        tmpCavity.IsSunCavity = False
        tmpCavity.IsVirtualCavity = IsVirtualCavity
        tmpCavity.SoftwareVersion = SoftwareVersion
        tmpCavity.UseMaxPortDiameter = UseMaxPortDiameter
        tmpCavity.StandardSpotfaceDepth = StandardSpotfaceDepth
        tmpCavity.PortApplicationName = PortApplicationName
        tmpCavity.MaxCircle12Dia = MaxCircle12Dia
        tmpCavity.MaxPressure = MaxPressure

        Dim CircleIndex As Integer
        Dim CounterCircleIndex As Integer
        ' Walks circles PortIdx through 12 and keeps only those with a positive diameter. The
        ' circle at PortIdx becomes circle 0, circle 12 stays 12, and the other kept circles are
        ' renumbered 1, 2, 3 in order.
        For CircleIndex = PortIdx To 12
            strCircleVal = GetCircleDia(CircleIndex)
            If EvaluateToDouble(strCircleVal) > 0 Then
                ' Depths of circles 0 and 12 are used as stored. Other circle depths are measured
                ' from circle 0, so Circle0Depth is added to make them absolute: depth 4 with
                ' Circle0Depth 2 gives 6.
                If CircleIndex = 0 Or CircleIndex = 12 Then
                    varSpotFaceDimension = EvaluateToDouble(GetCircleDepth(CircleIndex))
                Else
                    varSpotFaceDimension = EvaluateToDouble(GetCircleDepth(CircleIndex)) + EvaluateToDouble(GetCircleDepth(0))
                End If
                ' Angles are rounded to one decimal place; depths below are rounded to four.
                varCircle0AtOffsetAngle = Math.Round(EvaluateToDouble(GetCircleAngle(CircleIndex)), 1)
                ' When DiameterAtDepth reported a circle at the offset, the new circle 0 takes
                ' that diameter at depth 0. Otherwise it keeps this circle's diameter with its
                ' absolute depth less the offset.
                If CircleIndex = PortIdx Then
                    If Circle0AtOffsetExist Then
                        tmpCavity.Circle0Dia = CStr(varCircle0Diameter)
                        tmpCavity.Circle0Depth = CStr(0)
                        tmpCavity.Circle0Angle = CStr(varCircle0AtOffsetAngle)
                    Else
                        tmpCavity.Circle0Dia = strCircleVal
                        tmpCavity.Circle0Depth = CStr(Math.Round(varSpotFaceDimension - SunCavCircle0Offset, 4))
                        tmpCavity.Circle0Angle = CStr(varCircle0AtOffsetAngle)
                    End If
                    CounterCircleIndex = 0
                ElseIf CircleIndex = 12 Then
                    CounterCircleIndex = CounterCircleIndex + 1
                    tmpCavity.Circle12Dia = strCircleVal
                    ' Circle 12 is measured from the offset plane only, without subtracting the
                    ' new Circle0Depth.
                    tmpCavity.Circle12Depth = CStr(Math.Round(varSpotFaceDimension - SunCavCircle0Offset, 4))
                    tmpCavity.Circle12Angle = CStr(varCircle0AtOffsetAngle)
                Else
                    CounterCircleIndex = CounterCircleIndex + 1
                    tmpCavity.SetCircleDia(CounterCircleIndex, strCircleVal)
                    ' Middle circles are made relative to the new circle 0: absolute 6, offset 5
                    ' and new Circle0Depth 0 give depth 1. tmpCavity.Circle0Depth is set earlier
                    ' in this loop when the circle at PortIdx has a positive diameter.
                    tmpCavity.SetCircleDepth(CounterCircleIndex, CStr(Math.Round(varSpotFaceDimension - SunCavCircle0Offset - EvaluateToDouble(tmpCavity.Circle0Depth), 4)))
                    tmpCavity.SetCircleAngle(CounterCircleIndex, CStr(varCircle0AtOffsetAngle))
                End If

            End If
        Next

        Dim PortIndex As Integer
        ' Port depths get the same re-referencing as middle circles: depth 8, Circle0Depth 2,
        ' offset 5 and new Circle0Depth 1 give 4, while depths of 0 or less become 0.
        ' NumberOfPorts must not exceed 6, because SetPortFlow and SetPortConnectionType throw for
        ' higher indices.
        For PortIndex = 1 To NumberOfPorts
            tmpCavity.SetPortDia(PortIndex, GetPortDia(PortIndex))
            If EvaluateToDouble(GetPortDepth(PortIndex)) > 0 Then
                tmpCavity.SetPortDepth(PortIndex, CStr(Math.Round(EvaluateToDouble(GetPortDepth(PortIndex)) + EvaluateToDouble(Circle0Depth) - SunCavCircle0Offset - EvaluateToDouble(tmpCavity.Circle0Depth), 4)))
            Else
                tmpCavity.SetPortDepth(PortIndex, 0)
            End If
            tmpCavity.SetPortConnectingCavity(PortIndex, GetPortConnectingCavity(PortIndex))
            tmpCavity.SetPortConnectionPriority(PortIndex, GetPortConnectionPriority(PortIndex))
            tmpCavity.SetPortConnectionType(PortIndex, GetPortConnectionType(PortIndex))

            tmpCavity.SetPortConnHoleSize(PortIndex, GetPortConnHoleSize(PortIndex))
            tmpCavity.SetPortFlow(PortIndex, GetPortFlow(PortIndex))
            tmpCavity.SetPortIsThreadedPort(PortIndex, GetPortIsThreadedPort(PortIndex))
            tmpCavity.SetPortMinConnHoleSize(PortIndex, GetPortMinConnHoleSize(PortIndex))
            tmpCavity.SetPortNetName(PortIndex, GetPortNetName(PortIndex))
            tmpCavity.SetPortDisplayName(PortIndex, GetPortDisplayName(PortIndex))
        Next

        ConvertToNonSunCavity = tmpCavity
    End Function

#End Region

#Region "Component Property"

    ''' <summary>
    ''' These three members forward to the accessory list held in mvarComponentProperties, which
    ''' counts 0 before the first add.
    ''' </summary>
    Public Function NumberOfAccessories() As Integer
        NumberOfAccessories = mvarComponentProperties.NumberOfAccessories
    End Function

    Public Sub AddAccessory(oAccessory As Accessory)
        mvarComponentProperties.AddAccessory(oAccessory)
    End Sub

    ''' <summary>
    ''' An index outside the list yields an empty Accessory rather than an error.
    ''' </summary>
    Public Function GetAccessory(index As Integer) As Accessory
        GetAccessory = mvarComponentProperties.GetAccessory(index)
    End Function

#End Region

#Region "Is Orifice"
    Public Property IsOrifice As Boolean
        Get
            IsOrifice = mvarIsOrifice
        End Get
        Set(value As Boolean)
            mvarIsOrifice = value
        End Set
    End Property

#End Region

#Region "Plug Mode"
    Public Property PlugMode As String
        Get
            PlugMode = varPlugMode
        End Get
        Set(value As String)
            varPlugMode = value
        End Set
    End Property

#End Region
    ''' <summary>
    ''' Returns every manifold undercut whose Free1 or ParentCavityID equals the cavity's CavityID,
    ''' ignoring surrounding spaces. It scans from the last undercut to the first, so results are in
    ''' reverse manifold order, and the collection is empty rather than Nothing when none match.
    ''' </summary>
    Public Function GetUndercutsAttachedWithThisCavity(oManifold As Manifold, oCavity As Cavity)
        '-- Function returns collection of all undercut belongs to given cavity
        Dim colUndercuts As New Collection
        Dim objUC As CUnderCut = Nothing
        Dim i As Short
        For i = oManifold.NumberOfUnderCut To 1 Step -1
            objUC = oManifold.GetUnderCut(i)
            If Not objUC Is Nothing AndAlso (Trim(objUC.Free1) = Trim(oCavity.CavityID) Or Trim(objUC.ParentCavityID) = Trim(oCavity.CavityID)) Then
                colUndercuts.Add(objUC)
            End If
            objUC = Nothing
        Next i
        GetUndercutsAttachedWithThisCavity = colUndercuts
    End Function


#Region " Port Flow and Port Connection Type "

    Public Property UseMaxPortDiameter As Boolean
        Get
            UseMaxPortDiameter = mvarUseMaxPortDiameter
        End Get
        Set(value As Boolean)
            mvarUseMaxPortDiameter = value
        End Set
    End Property

    ''' <summary>
    ''' Flow is kept in six separate fields, so only ports 1 to 6 exist; any other index reads as 0.
    ''' </summary>
    Public Function GetPortFlow(ByVal PortIndex As Integer) As Double
        Select Case PortIndex
            Case 1
                GetPortFlow = varPort1Flow
            Case 2
                GetPortFlow = varPort2Flow
            Case 3
                GetPortFlow = varPort3Flow
            Case 4
                GetPortFlow = varPort4Flow
            Case 5
                GetPortFlow = varPort5Flow
            Case 6
                GetPortFlow = varPort6Flow
            Case Else
                GetPortFlow = 0
        End Select
    End Function

    ''' <summary>
    ''' Unlike the getter, an index outside 1 to 6 raises an exception instead of being ignored.
    ''' </summary>
    Public Sub SetPortFlow(ByVal PortIndex As Integer, ByVal FlowValue As Double)
        Select Case PortIndex
            Case 1
                varPort1Flow = FlowValue
            Case 2
                varPort2Flow = FlowValue
            Case 3
                varPort3Flow = FlowValue
            Case 4
                varPort4Flow = FlowValue
            Case 5
                varPort5Flow = FlowValue
            Case 6
                varPort6Flow = FlowValue
            Case Else
                Throw New Exception("SetPortFlow : Invalid port index.")
        End Select
    End Sub

    ''' <summary>
    ''' Connection type for ports 1 to 6; any other index gives an empty string.
    ''' </summary>
    Public Function GetPortConnectionType(ByVal PortIndex As Integer) As String
        Select Case PortIndex
            Case 1
                GetPortConnectionType = varPort1ConnectionType
            Case 2
                GetPortConnectionType = varPort2ConnectionType
            Case 3
                GetPortConnectionType = varPort3ConnectionType
            Case 4
                GetPortConnectionType = varPort4ConnectionType
            Case 5
                GetPortConnectionType = varPort5ConnectionType
            Case 6
                GetPortConnectionType = varPort6ConnectionType
            Case Else
                GetPortConnectionType = String.Empty
        End Select
    End Function

    ''' <summary>
    ''' Throws for indices outside 1 to 6, matching SetPortFlow rather than the lenient getter.
    ''' </summary>
    Public Sub SetPortConnectionType(ByVal PortIndex As Integer, ByVal ConnectionType As String)
        Select Case PortIndex
            Case 1
                varPort1ConnectionType = ConnectionType
            Case 2
                varPort2ConnectionType = ConnectionType
            Case 3
                varPort3ConnectionType = ConnectionType
            Case 4
                varPort4ConnectionType = ConnectionType
            Case 5
                varPort5ConnectionType = ConnectionType
            Case 6
                varPort6ConnectionType = ConnectionType
            Case Else
                Throw New Exception("SetPortConnectionType : Invalid port index.")
        End Select
    End Sub

#End Region 'Port Flow and Port Connection Type


End Class

' Holds the geometry and data records for a hydraulic cavity, and turns a sun cavity into an
' ordinary cavity. CavityUnitVector and CenterPoint give the vector and point arithmetic that
' ConvertToNonSunCavity uses to move the cavity centre along its axis. The string-only records
' hold catalog, port, document and accessory data, and their Collection-valued fields stay Nothing
' until first use. Port flow and connection type live in six fixed slots that are read leniently
' and written strictly. ConvertToNonSunCavity first collects and adjusts the attached undercuts,
' then copies this cavity into a new one whose circles, ports and centre are rebased by
' OffsetDistance.
Partial Public Class Cavity

    ''' <summary>
    ''' A general 3D vector; its fields are not kept at unit length, and only UnitVector()
    ''' normalizes a copy.
    ''' </summary>
    Public Structure CavityUnitVector
        Public X As Double
        Public Y As Double
        Public Z As Double
        Public Function Length() As Double
            Dim certlength As Double

            ' This is the squared magnitude, e.g. (3,4,0) gives 25 and Length returns 5.
            certlength = X ^ 2 + Y ^ 2 + Z ^ 2
            Length = System.Math.Sqrt(certlength)
        End Function
        Public Function UnitVector() As CavityUnitVector
            Dim certleng

            ' (3,4,0) has length 5 and becomes (0.6,0.8,0); a zero vector gives length 0, and the
            ' Double divisions then yield NaN rather than an exception.
            certleng = Length()
            UnitVector.X = X / certleng
            UnitVector.Y = Y / certleng
            UnitVector.Z = Z / certleng
        End Function
        ''' <summary>
        ''' Returns a negated copy pointing the opposite way; the receiver's fields are left as they
        ''' are.
        ''' </summary>
        Public Function Inverse() As CavityUnitVector
            Inverse.X = X * -1
            Inverse.Y = Y * -1
            Inverse.Z = Z * -1
        End Function
        ''' <summary>
        ''' ConvertToNonSunCavity chains UnitVector().ScaleBy(d) to get a displacement of exactly
        ''' length d along the cavity axis.
        ''' </summary>
        Public Function ScaleBy(ByVal ScaleValue As Double) As CavityUnitVector
            ScaleBy.X = X * ScaleValue
            ScaleBy.Y = Y * ScaleValue
            ScaleBy.Z = Z * ScaleValue
        End Function
    End Structure

    Public Structure CenterPoint
        Public X As Double
        Public Y As Double
        Public Z As Double
        Public Function DistanceTo(oPoint As CenterPoint) As Double
            Dim c_length As Double
            ' Euclidean distance, e.g. (0,0,0) to (1,2,2) is sqrt(1+4+4) = 3.
            c_length = (X - oPoint.X) ^ 2 + (Y - oPoint.Y) ^ 2 + (Z - oPoint.Z) ^ 2
            DistanceTo = System.Math.Sqrt(c_length)
        End Function
        ''' <summary>
        ''' Returns a new point moved by the vector; since this is a structure, the point it is
        ''' called on does not change.
        ''' </summary>
        Public Function TranslateBy(oVect As CavityUnitVector) As CenterPoint
            With TranslateBy
                .X = X + oVect.X
                .Y = Y + oVect.Y
                .Z = Z + oVect.Z
            End With
        End Function
    End Structure

    ''' <summary>
    ''' Describes one linked document or CAD file; all fields, the rotation angle included, are
    ''' stored as text.
    ''' </summary>
    Public Structure Documents
        Public FolderPath As String
        Public FileName As String
        Public Description As String
        Public DeltaRotationAngle As String
    End Structure

    ''' <summary>
    ''' Flat catalog record of a component, with every value held as a string; only IsPlugged and
    ''' the three Object fields are not strings.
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
        ''' <summary>
        ''' These Object fields stay Nothing until a Collection is assigned, and the count helpers
        ''' report 0 in that case.
        ''' </summary>
        Public LinkedDocs As Object
        Public LinkedCADFiles As Object
        Public Accessories As Object
        Public TestPrice As String

        Public Sub AddAccessory(ByVal oAccessory As Accessory)
            ' The accessory Collection is created on the first add; a VB Collection is 1-based and
            ' appends at the end.
            If Accessories Is Nothing Then Accessories = New Collection
            Accessories.Add(oAccessory)
        End Sub
        Public Function NumberOfAccessories() As Integer
            ' A record that has never had an accessory added still reports 0 instead of failing on
            ' Nothing.
            If Accessories Is Nothing Then
                NumberOfAccessories = 0
            Else
                NumberOfAccessories = Accessories.Count
            End If
        End Function
        Public Function GetAccessory(ByVal index As Integer) As Accessory
            ' Indexes are 1-based; an out-of-range index or a Nothing collection is caught, and
            ' the default Accessory, with all fields Nothing, is returned.
            Try
                GetAccessory = Accessories.Item(index)
            Catch
                Exit Function
            End Try
        End Function
        ''' <summary>
        ''' Replaces the item at a 1-based index by removing it and reinserting the new one at the
        ''' same spot, and returns False if any step throws, e.g. for a Nothing collection or a bad
        ''' index.
        ''' </summary>
        Public Function SetAccessoryAt(ByVal index As Integer, ByVal oAccessory As Accessory) As Boolean
            Try
                CType(Accessories, Collection).Remove(index)
                If index > 1 Then
                    ' Uses the After argument: replacing item 3 of 5 removes it, leaving 4, then
                    ' inserts after item 2, so the new accessory lands at position 3 again.
                    CType(Accessories, Collection).Add(oAccessory, , , index - 1)
                ElseIf CType(Accessories, Collection).Count > 0 Then
                    ' For index 1 the Before argument puts the new item back at the front of the
                    ' remaining items.
                    CType(Accessories, Collection).Add(oAccessory, , 1)
                Else
                    ' The collection held only the replaced item, so after removal a plain add is
                    ' the only valid insert.
                    CType(Accessories, Collection).Add(oAccessory)
                End If
            Catch ex As Exception
                Return False
            End Try
            Return True
        End Function
    End Structure

    ''' <summary>
    ''' Per-port description; ConnectedCavities is kept as a single string with its count held
    ''' separately.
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

    ''' <summary>
    ''' Pairs an accessory identifier with its full model data.
    ''' </summary>
    Public Structure Accessory
        Public AccessoryID As String
        Public ModelData As ModelData
    End Structure

    ''' <summary>
    ''' Shares ValveProperty's catalog fields and adds Index, but has no IsPlugged, Accessories or
    ''' TestPrice.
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
        Public LinkedDocs As Object 'Collection
        Public LinkedCADFiles As Object 'Collection
    End Structure


    ''' <summary>
    ''' ConvertToNonSunCavity copies this flag to the new cavity.
    ''' </summary>
    Public Property UseMaxPortDiameter() As Boolean
        Get
            UseMaxPortDiameter = mvarUseMaxPortDiameter
        End Get
        Set(ByVal value As Boolean)
            mvarUseMaxPortDiameter = value
        End Set
    End Property

    Public Function GetPortFlow(ByVal PortIndex As Integer) As Double
        ' Only ports 1 to 6 have storage; any other index reads as 0.0, while SetPortFlow throws
        ' for the same index.
        Select Case PortIndex
            Case 1
                Return varPort1Flow
            Case 2
                Return varPort2Flow
            Case 3
                Return varPort3Flow
            Case 4
                Return varPort4Flow
            Case 5
                Return varPort5Flow
            Case 6
                Return varPort6Flow
            Case Else
                Return 0.0
        End Select
    End Function

    Public Sub SetPortFlow(ByVal PortIndex As Integer, ByVal FlowValue As Double)
        ' Out-of-range indexes throw here, so a caller copying ports, as ConvertToNonSunCavity
        ' does, needs NumberOfPorts to be 6 or fewer.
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

    Public Function GetPortConnectionType(ByVal PortIndex As Integer) As String
        ' An unknown port index reads as String.Empty rather than throwing.
        Select Case PortIndex
            Case 1
                Return varPort1ConnectionType
            Case 2
                Return varPort2ConnectionType
            Case 3
                Return varPort3ConnectionType
            Case 4
                Return varPort4ConnectionType
            Case 5
                Return varPort5ConnectionType
            Case 6
                Return varPort6ConnectionType
            Case Else
                Return String.Empty
        End Select
    End Function

    Public Sub SetPortConnectionType(ByVal PortIndex As Integer, ByVal ConnectionType As String)
        ' The same 1-to-6 limit applies as for SetPortFlow, and anything else throws.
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

    Public Function GetNumberofLinkedDocs() As Integer
        ' A Nothing collection and an empty one both report 0.
        If mvarComponentProperties.LinkedDocs Is Nothing Then
            GetNumberofLinkedDocs = 0
        Else
            GetNumberofLinkedDocs = mvarComponentProperties.LinkedDocs.Count
        End If
    End Function

    Public Function GetNumberofLinkedCADFiles() As Integer
        If mvarComponentProperties.LinkedCADFiles Is Nothing Then
            GetNumberofLinkedCADFiles = 0
        Else
            GetNumberofLinkedCADFiles = mvarComponentProperties.LinkedCADFiles.Count
        End If
    End Function

    Public Function GetLinkedDoc(ByVal index As Integer) As Documents
        ' 1-based; a bad index or a Nothing collection is caught and the default Documents value,
        ' with all fields Nothing, is returned.
        Try
            GetLinkedDoc = mvarComponentProperties.LinkedDocs.Item(index)
        Catch
            Exit Function
        End Try
    End Function

    Public Function GetLinkedCADFile(ByVal index As Integer) As Documents
        ' Follows the same rules as GetLinkedDoc, but reads the CAD file collection.
        Try
            GetLinkedCADFile = mvarComponentProperties.LinkedCADFiles.Item(index)
        Catch
            Exit Function
        End Try
    End Function

    Public Sub SetLinkedDoc(ByVal oDoc As Documents)
        ' Creates the collection on first use and appends with no duplicate check, so the same
        ' document can be added twice.
        If mvarComponentProperties.LinkedDocs Is Nothing Then mvarComponentProperties.LinkedDocs = New Collection
        mvarComponentProperties.LinkedDocs.Add(oDoc)
    End Sub

    Public Sub SetLinkedCADFile(ByVal oDoc As Documents)
        If mvarComponentProperties.LinkedCADFiles Is Nothing Then mvarComponentProperties.LinkedCADFiles = New Collection
        mvarComponentProperties.LinkedCADFiles.Add(oDoc)
    End Sub

    Public Sub RemoveAllLinkedDoc()
        ' Swaps in an empty Collection instead of Nothing; the count is 0 either way, but later
        ' adds reuse this instance.
        mvarComponentProperties.LinkedDocs = New Collection
    End Sub

    Public Sub RemoveAllLinkedCADFile()
        mvarComponentProperties.LinkedCADFiles = New Collection
    End Sub

    ''' <summary>
    ''' Builds a new ordinary cavity that starts at the OffsetDistance depth of this sun cavity. A
    ''' cavity that is not a sun cavity is returned as the same instance, not a copy.
    ''' </summary>
    Public Function ConvertToNonSunCavity(ByVal oManifold As Manifold) As Cavity
        If IsSunCavity = False Then Return Me
        Dim CertPlugColl As Collection
        ' Attached undercuts are gathered before anything else changes, because their depths are
        ' adjusted next, before the new cavity exists.
        CertPlugColl = GetUndercutsAttachedWithThisCavity(oManifold, Me)

        'Update parent cavity depth for already plugged undercut.
        'NOTE: This is required to keep the cavity ID as it is after conversion.
        If CertPlugColl IsNot Nothing Then
            If CertPlugColl.Count > 0 Then
                Dim edCertUnCut As CUnderCut
                For Each edCertUnCut In CertPlugColl
                    With edCertUnCut
                        ' Example: with Circle0Depth 10 and OffsetDistance 4, each attached
                        ' undercut's Depth grows by 6.
                        .Depth = .Depth + EvaluateToDouble(Me.Circle0Depth) - EvaluateToDouble(Me.OffsetDistance)
                    End With
                Next
            End If
        End If

        Dim CertifiedCav As Cavity
        Dim EdCertBuffer As Double
        Dim EdCertTotalDepth As Double
        Dim EdCertPortDia As Double
        Dim bAtCorner As Boolean
        Dim iAtSheetNumber As Integer
        Dim iAtCircleNumber As Integer
        CertifiedCav = New Cavity
        EdCertTotalDepth = EvaluateToDouble(Me.Circle0Depth)
        EdCertBuffer = EvaluateToDouble(Me.OffsetDistance)
        ' iAtCircleNumber and bAtCorner start at 0 and False and are read afterwards as the first
        ' circle to keep and whether the offset depth falls on a corner, so the circle loop
        ' depends on what this call leaves in them.
        EdCertPortDia = DiameterAtDepth(Me, EdCertBuffer, iAtCircleNumber, bAtCorner)
        With CertifiedCav
            .AngleBeta = Me.AngleBeta
            .AngleAlpha = Me.AngleAlpha
            .MaxEllipseDia = Me.MaxEllipseDia
            .AssemblyEnvelopDimensions = Me.AssemblyEnvelopDimensions
            .AssemblyName = Me.AssemblyName
            .CavityAxis = Me.CavityAxis
            Try
                ' Moves the centre along the axis by the offset, e.g. centre (0,0,0), axis
                ' (0,0,-2), offset 5 gives (0,0,-5); any exception is swallowed and the new cavity
                ' keeps its default centre.
                .CavityCenterBlockCord = Me.CavityCenterBlockCord.TranslateBy(Me.CavityAxis.UnitVector.ScaleBy(EdCertBuffer))
            Catch ex As Exception
            End Try
            Try
                .CavityCenterModelCord = Me.CavityCenterModelCord.TranslateBy(Me.CavityAxis.UnitVector.ScaleBy(EdCertBuffer))
            Catch ex As Exception
            End Try
            .CavityFeatureName = Me.CavityFeatureName
            .CavityID = Me.CavityID
            .CavityIDMachining = Me.CavityIDMachining
            .CavityName = Me.CavityName
            .CavityType = Me.CavityType
            .CavityVersion = Me.CavityVersion
            .CavityXDim = Me.CavityXDim
            .CavityYDim = Me.CavityYDim
            .Comments = Me.Comments
            .ComponentID = Me.ComponentID
            .DisplayName = Me.DisplayName
            .EnvelopDimensions = Me.EnvelopDimensions
            .FaceLocation = Me.FaceLocation
            .FacePreference = Me.FacePreference
            .FootPrintID = Me.FootPrintID
            .FootPrintOEMName = Me.FootPrintOEMName
            .FPEnvelopeAngle = Me.FPEnvelopeAngle
            .Free1 = Me.Free1
            .Free2 = Me.Free2
            ' Most values are copied, but Free3 and Free5 are cleared, and IsSinkable and
            ' IsSunCavity are forced False so the result is not treated as a sun cavity.
            .Free3 = ""
            .Free4 = Me.Free4
            .Free5 = ""
            .Free6 = Me.Free6
            .Free7 = Me.Free7
            .Free8 = Me.Free8
            .Free9 = Me.Free9
            .Free10 = Me.Free10
            .HoleID = Me.HoleID
            .InsertionDepth = Me.InsertionDepth
            .IsActiveCavity = Me.IsActiveCavity
            .IsConstrained = Me.IsConstrained
            .IsConstructionPort = Me.IsConstructionPort
            .IsDimensionedFromThisCav = Me.IsDimensionedFromThisCav
            .IsFootPrint = Me.IsFootPrint
            .IsSinkable = False
            .IsSunCavity = False
            .IsVirtualCavity = Me.IsVirtualCavity
            .SoftwareVersion = Me.SoftwareVersion
            .UseMaxPortDiameter = Me.UseMaxPortDiameter
            .StandardSpotfaceDepth = Me.StandardSpotfaceDepth
            .PortApplicationName = Me.PortApplicationName
            .MaxCircle12Dia = Me.MaxCircle12Dia
            .MaxPressure = Me.MaxPressure
            Dim CavDia As String
            Dim CavDiaValue As Double
            Dim CavDepth As Double
            Dim CavAngle As Double
            Dim iCircle As Integer
            ' Walks the circles from the starting one through 12 and skips any whose diameter does
            ' not evaluate above 0.
            For iCircle = iAtCircleNumber To 12
                CavDia = GetCircleDia(iCircle)
                CavDiaValue = EvaluateToDouble(CavDia)
                If CavDiaValue > 0.0# Then
                    ' Circle 0 and circle 12 depths are taken as they are, while circles 1 to 11
                    ' are stored relative to circle 0, so circle 0's depth is added to make every
                    ' CavDepth absolute.
                    If iCircle = 0 Or iCircle = 12 Then
                        CavDepth = EvaluateToDouble(GetCircleDepth(iCircle))
                    Else
                        CavDepth = EvaluateToDouble(GetCircleDepth(iCircle)) + EvaluateToDouble(GetCircleDepth(0))
                    End If
                    CavAngle = System.Math.Round(EvaluateToDouble(GetCircleAngle(iCircle)), 1)
                    If iCircle = iAtCircleNumber Then
                        ' The first kept circle becomes the new circle 0. At a corner it takes the
                        ' diameter found at the offset depth with depth 0; otherwise it keeps its
                        ' own diameter with depth absolute minus offset, e.g. 12 - 4 = 8.
                        If bAtCorner Then
                            .Circle0Dia = EdCertPortDia
                            .Circle0Depth = 0
                            .Circle0Angle = CavAngle
                        Else
                            .Circle0Dia = CavDia
                            .Circle0Depth = System.Math.Round(CavDepth - EdCertBuffer, 4)
                            .Circle0Angle = CavAngle
                        End If
                        ' Kept middle circles are renumbered from 1 in a row, so skipped circles
                        ' leave no gaps in the new cavity.
                        iAtSheetNumber = 0
                    ElseIf iCircle = 12 Then
                        ' Circle 12 keeps its own slot; the counter still advances but is not used
                        ' for it.
                        iAtSheetNumber = iAtSheetNumber + 1
                        .Circle12Dia = CavDia
                        .Circle12Depth = System.Math.Round(CavDepth - EdCertBuffer, 4)
                        .Circle12Angle = CavAngle
                    Else
                        iAtSheetNumber = iAtSheetNumber + 1
                        .SetCircleDia(iAtSheetNumber, CavDia)
                        ' Middle depths are stored relative to the new circle 0, e.g. absolute 15,
                        ' offset 4 and new Circle0Depth 8 give 3.
                        .SetCircleDepth(iAtSheetNumber, System.Math.Round(CavDepth - EdCertBuffer - EvaluateToDouble(.Circle0Depth), 4))
                        .SetCircleAngle(iAtSheetNumber, CavAngle)
                    End If
                End If
            Next
            ' Each port is copied, and a positive port depth is rebased like the circles. Example:
            ' port depth 3, old Circle0Depth 10, offset 4 and new Circle0Depth 6 give 3 + 10 - 4 -
            ' 6 = 3.
            For i = 1 To Me.NumberOfPorts
                .SetPortDia(i, GetPortDia(i))
                If EvaluateToDouble(GetPortDepth(i)) > 0.0 Then
                    .SetPortDepth(i, System.Math.Round(EvaluateToDouble(GetPortDepth(i)) + EvaluateToDouble(Me.Circle0Depth) - EdCertBuffer - EvaluateToDouble(.Circle0Depth), 4))
                Else
                    ' A port with no positive depth stays at 0 instead of receiving a rebased
                    ' value.
                    .SetPortDepth(i, 0)
                End If
                .SetPortConnectingCavity(i, GetPortConnectingCavity(i))
                .SetPortConnectionPriority(i, GetPortConnectionPriority(i))
                .SetPortConnectionType(i, GetPortConnectionType(i))
                .SetPortConnHoleSize(i, GetPortConnHoleSize(i))
                .SetPortFlow(i, GetPortFlow(i))
                .SetPortIsThreadedPort(i, GetPortIsThreadedPort(i))
                .SetPortMinConnHoleSize(i, GetPortMinConnHoleSize(i))
                .SetPortNetName(i, GetPortNetName(i))
                .SetPortDisplayName(i, GetPortDisplayName(i))
            Next
        End With
        ConvertToNonSunCavity = CertifiedCav
    End Function

    Public Property IsOrifice() As Boolean
        Get
            Dim bval As Boolean
            bval = mvarIsOrifice
            IsOrifice = bval
        End Get
        Set(ByVal Value As Boolean)
            mvarIsOrifice = Value
        End Set
    End Property
    Public Function NumberOfAccessories() As Integer
        ' The accessory methods on the cavity forward to the component-properties record, which
        ' owns the collection and its lazy creation.
        NumberOfAccessories = mvarComponentProperties.NumberOfAccessories
    End Function
    Public Sub AddAccessory(ByVal oAccessory As Accessory)
        mvarComponentProperties.AddAccessory(oAccessory)
    End Sub
    Public Function GetAccessory(ByVal index As Integer) As Accessory
        GetAccessory = mvarComponentProperties.GetAccessory(index)
    End Function
    Public Property MaxEllipseDia() As String
        Get
            Dim vData As String
            vData = mvarMaxEllipseDia
            MaxEllipseDia = vData
        End Get
        Set(ByVal value As String)
            mvarMaxEllipseDia = value
        End Set
    End Property

    Public Property ThreadPortRatio() As String
        Get
            Dim vData As String
            vData = mvarThreadPortRatio
            ThreadPortRatio = vData
        End Get
        Set(ByVal pValue As String)
            mvarThreadPortRatio = pValue
        End Set
    End Property

    Public Property PlugMode() As String
        Get
            Dim vData As String
            vData = varPlugMode
            PlugMode = vData
        End Get
        Set(ByVal Value As String)
            varPlugMode = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns a Collection, possibly empty but never Nothing, of the manifold's undercuts whose
    ''' Free1 or ParentCavityID equals the cavity's CavityID after trimming.
    ''' </summary>
    Public Function GetUndercutsAttachedWithThisCavity(ByVal oManifold As Manifold, ByVal oCavity As Cavity)
        Dim ptrUnderCut As CUnderCut
        Dim i As Short
        Dim col As New Collection
        ' The scan runs from the last undercut to the first, so the result lists matches in
        ' reverse manifold order; Nothing entries are skipped.
        For i = oManifold.NumberOfUnderCut To 1 Step -1
            ptrUnderCut = oManifold.GetUnderCut(i)
            If ptrUnderCut IsNot Nothing Then
                If Trim(ptrUnderCut.Free1) = Trim(oCavity.CavityID) = True Or Trim(ptrUnderCut.ParentCavityID) = Trim(oCavity.CavityID) = True Then
                    col.Add(ptrUnderCut)
                End If
            End If
            ptrUnderCut = Nothing
        Next
        GetUndercutsAttachedWithThisCavity = col
    End Function
End Class

' Builds one Cavity from a single cavity XML element and then registers it with the manifold
' through AddCavity. It reads the element's own attributes first, then its child elements in a
' fixed order: Angle, Center, Axis, Step_Information, Port_Information, Connects_With,
' Machining_Operations, NBOM_CallOut, Free and Thread. Port data is written twice. The first pass
' stores it in document order through the per-port setters. SortPortInformationIntoList then
' receives the filled cavity and returns the ports in key order, which the BottomtoTopOrder
' setters store again. An attribute that is missing leaves the cavity's current value as it is,
' and several empty attributes are mapped to 0 or False.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic

Partial Public Class Manifold

    ''' <summary>
    ''' Neither ByRef parameter is reassigned here. The cavity is filled in place and then passed to
    ''' AddCavity, so whatever values the caller's object held on entry act as defaults for any
    ''' attribute the element omits.
    ''' </summary>
    Private Sub InsertCavity(ByRef oCCavity As Cavity, ByRef CavityNode As Xml.XmlNode)
        ' CenterPt and CavAxis are written field by field without New, so they are value-type
        ' locals. A coordinate attribute that is missing therefore stays at 0.
        Dim CenterPt As Cavity.CenterPoint
        Dim CavAxis As Cavity.CavityUnitVector
        Dim Index, MaxCirclesCount As Short
        ' ConnectsString starts as Nothing. VB string comparison treats Nothing as equal to "", so
        ' the first ComponentID found takes the plain-assignment branch below and no leading
        ' separator is written.
        Dim ConnectsString As String
        Dim StepNodes, PortNodes, XNode, CenterNode, AxisNode, NoteNode As Xml.XmlNode
        Dim XNodeList As Xml.XmlNodeList
        Dim SortedPortData As SortedList(Of Double, Cavity.PortData)
        Dim MultiPortsData As Dictionary(Of Double, Cavity.PortData)
        Dim PortIndex As Integer


        ' Option Strict Off lets each attribute's text be assigned straight to the cavity
        ' property, with conversion to the property's type done at run time. Text that cannot be
        ' converted raises an exception at that assignment instead of being ignored.
        If CavityNode.Attributes.GetNamedItem("Feature_Name") IsNot Nothing Then
            oCCavity.CavityFeatureName = CavityNode.Attributes.GetNamedItem("Feature_Name").InnerText
        End If
        ' An empty Is_SunCavity gives False. Any other text is converted implicitly, so "True" or
        ' "False" both work. Text that is only whitespace is not caught by this test and goes to
        ' the conversion.
        If CavityNode.Attributes.GetNamedItem("Is_SunCavity") IsNot Nothing Then
            If CavityNode.Attributes.GetNamedItem("Is_SunCavity").InnerText <> "" Then
                oCCavity.IsSunCavity = CavityNode.Attributes.GetNamedItem("Is_SunCavity").InnerText
            Else
                oCCavity.IsSunCavity = False
            End If
        End If
        If CavityNode.Attributes.GetNamedItem("SUN_Cavity_Offset") IsNot Nothing Then
            oCCavity.OffsetDistance = ReadDoubleValueFromXML(CavityNode.Attributes.GetNamedItem("SUN_Cavity_Offset").InnerText)
        End If
        If CavityNode.Attributes.GetNamedItem("Cavity_Type") IsNot Nothing Then
            oCCavity.CavityType = CavityNode.Attributes.GetNamedItem("Cavity_Type").InnerText
        End If
        If CavityNode.Attributes.GetNamedItem("Is_Construction_Port") IsNot Nothing Then
            ' Unlike Is_SunCavity, this text is trimmed before the empty test, so whitespace-only
            ' text also gives False. The value that gets converted is the untrimmed text.
            If Trim(CavityNode.Attributes.GetNamedItem("Is_Construction_Port").InnerText) <> "" Then
                oCCavity.IsConstructionPort = CavityNode.Attributes.GetNamedItem("Is_Construction_Port").InnerText
            Else
                oCCavity.IsConstructionPort = False
            End If
        End If
        If CavityNode.Attributes.GetNamedItem("Plug_Head_Height") IsNot Nothing Then
            oCCavity.PlugHeadHeight = ReadDoubleValueFromXML(CavityNode.Attributes.GetNamedItem("Plug_Head_Height").InnerText)
        End If
        If CavityNode.Attributes.GetNamedItem("Plug_Insertion_Depth") IsNot Nothing Then
            oCCavity.InsertionDepth = ReadDoubleValueFromXML(CavityNode.Attributes.GetNamedItem("Plug_Insertion_Depth").InnerText)
        End If
        If CavityNode.Attributes.GetNamedItem("Comments") IsNot Nothing Then
            oCCavity.Comments = CavityNode.Attributes.GetNamedItem("Comments").InnerText
        End If

        If CavityNode.Attributes.GetNamedItem("X_Dim") IsNot Nothing Then
            oCCavity.CavityXDim = ReadDoubleValueFromXML(CavityNode.Attributes.GetNamedItem("X_Dim").InnerText)
        End If
        If CavityNode.Attributes.GetNamedItem("Y_Dim") IsNot Nothing Then
            oCCavity.CavityYDim = ReadDoubleValueFromXML(CavityNode.Attributes.GetNamedItem("Y_Dim").InnerText)
        End If

        If CavityNode.Attributes.GetNamedItem("Min_LS_Depth") IsNot Nothing Then
            oCCavity.MinLSDepth = ReadDoubleValueFromXML(CavityNode.Attributes.GetNamedItem("Min_LS_Depth").InnerText)
        End If
        If CavityNode.Attributes.GetNamedItem("Max_LS_Depth") IsNot Nothing Then
            ' Max_LS_Depth goes through ReadDoubleValueFromXML and then through EvaluateToDouble
            ' as well. Min_LS_Depth above receives only the first of these conversions.
            oCCavity.MaxLSDepth = EvaluateToDouble(ReadDoubleValueFromXML(CavityNode.Attributes.GetNamedItem("Max_LS_Depth").InnerText))
        End If
        ' An empty LS_Depth falls back to MinLSDepth, so Min_LS_Depth must be read before this
        ' point. For example, Min_LS_Depth="12.5" with LS_Depth="" gives LSDepth 12.5. If
        ' Min_LS_Depth was absent, the value MinLSDepth already held is copied instead. A missing
        ' LS_Depth attribute changes nothing.
        If CavityNode.Attributes.GetNamedItem("LS_Depth") IsNot Nothing Then
            If CavityNode.Attributes.GetNamedItem("LS_Depth").InnerText = "" Then
                oCCavity.LSDepth = oCCavity.MinLSDepth
            Else
                oCCavity.LSDepth = ReadDoubleValueFromXML(CavityNode.Attributes.GetNamedItem("LS_Depth").InnerText)
            End If
        End If
        If CavityNode.Attributes.GetNamedItem("LS_Circle_Number") IsNot Nothing Then
            oCCavity.LSCircleNumber = CavityNode.Attributes.GetNamedItem("LS_Circle_Number").InnerText
        End If
        If CavityNode.Attributes.GetNamedItem("Port_Application_Name") IsNot Nothing Then
            oCCavity.PortApplicationName = CavityNode.Attributes.GetNamedItem("Port_Application_Name").InnerText
        End If
        If CavityNode.Attributes.GetNamedItem("Maximum_Pressure") IsNot Nothing Then
            oCCavity.MaxPressure = CavityNode.Attributes.GetNamedItem("Maximum_Pressure").InnerText
        End If
        If CavityNode.Attributes.GetNamedItem("Is_Active_Cavity") IsNot Nothing Then
            oCCavity.IsActiveCavity = CavityNode.Attributes.GetNamedItem("Is_Active_Cavity").InnerText
        End If
        If CavityNode.Attributes.GetNamedItem("Max_Drill_Dia") IsNot Nothing Then
            oCCavity.MaxCircle12Dia = ReadDoubleValueFromXML(CavityNode.Attributes.GetNamedItem("Max_Drill_Dia").InnerText)
        End If
        If CavityNode.Attributes.GetNamedItem("Cavity_Machining_ID") IsNot Nothing Then
            oCCavity.CavityIDMachining = CavityNode.Attributes.GetNamedItem("Cavity_Machining_ID").InnerText
        End If
        If CavityNode.Attributes.GetNamedItem("Is_Dimensioned_From_This_Cavity") IsNot Nothing Then
            oCCavity.IsDimensionedFromThisCav = CavityNode.Attributes.GetNamedItem("Is_Dimensioned_From_This_Cavity").InnerText
        End If
        If CavityNode.Attributes.GetNamedItem("Hole_ID") IsNot Nothing Then
            oCCavity.HoleID = CavityNode.Attributes.GetNamedItem("Hole_ID").InnerText
        End If
        ' The default is applied only when the attribute is missing. A Plug_Mode attribute that is
        ' present but empty stores "".
        If CavityNode.Attributes.GetNamedItem("Plug_Mode") IsNot Nothing Then
            oCCavity.PlugMode = CavityNode.Attributes.GetNamedItem("Plug_Mode").InnerText
        Else
            oCCavity.PlugMode = "3" ''Shallow
        End If
        ' Alpha and Beta are read independently from the Angle child. Without that child, both
        ' angles keep their current values.
        XNode = CavityNode.SelectSingleNode("Angle")
        If Not XNode Is Nothing Then
            If Not XNode.Attributes.GetNamedItem("Alpha") Is Nothing Then
                oCCavity.AngleAlpha = ReadDoubleValueFromXML(XNode.Attributes.GetNamedItem("Alpha").InnerText)
            End If
            If Not XNode.Attributes.GetNamedItem("Beta") Is Nothing Then
                oCCavity.AngleBeta = ReadDoubleValueFromXML(XNode.Attributes.GetNamedItem("Beta").InnerText)
            End If
        End If
        If CavityNode.Attributes.GetNamedItem("Max_Ellipse_Dia") IsNot Nothing Then
            oCCavity.MaxEllipseDia = CavityNode.Attributes.GetNamedItem("Max_Ellipse_Dia").InnerText
        End If
        If CavityNode.Attributes.GetNamedItem("Thread_Port_Ratio") IsNot Nothing Then
            oCCavity.ThreadPortRatio = CavityNode.Attributes.GetNamedItem("Thread_Port_Ratio").InnerText
        End If

        ' Empty coordinate text is mapped to 0 here rather than being passed to
        ' ReadDoubleValueFromXML. Coordinates are only set when the Center child exists.
        CenterNode = CavityNode.SelectSingleNode("Center")
        If Not CenterNode Is Nothing Then
            If Not CenterNode.Attributes.GetNamedItem("X") Is Nothing Then
                If CenterNode.Attributes.GetNamedItem("X").InnerText = "" Then
                    CenterPt.X = 0
                Else
                    CenterPt.X = ReadDoubleValueFromXML(CenterNode.Attributes.GetNamedItem("X").InnerText)
                End If
            End If
            If Not CenterNode.Attributes.GetNamedItem("Y") Is Nothing Then
                If CenterNode.Attributes.GetNamedItem("Y").InnerText = "" Then
                    CenterPt.Y = 0
                Else
                    CenterPt.Y = ReadDoubleValueFromXML(CenterNode.Attributes.GetNamedItem("Y").InnerText)
                End If
            End If
            If Not CenterNode.Attributes.GetNamedItem("Z") Is Nothing Then
                If CenterNode.Attributes.GetNamedItem("Z").InnerText = "" Then
                    CenterPt.Z = 0
                Else
                    CenterPt.Z = ReadDoubleValueFromXML(CenterNode.Attributes.GetNamedItem("Z").InnerText)
                End If
            End If
            ' The same point read from the XML is stored as both the model-coordinate and the
            ' block-coordinate centre, so the two start out identical.
            oCCavity.CavityCenterModelCord = CenterPt
            oCCavity.CavityCenterBlockCord = CenterPt
        End If

        ' The axis is stored exactly as read, with no scaling or normalisation here. For example,
        ' X="0" Y="" Z="1" gives (0, 0, 1), because the empty Y maps to 0.
        AxisNode = CavityNode.SelectSingleNode("Axis")
        If Not AxisNode Is Nothing Then
            If Not AxisNode.Attributes.GetNamedItem("X") Is Nothing Then
                If AxisNode.Attributes.GetNamedItem("X").InnerText = "" Then
                    CavAxis.X = 0
                Else
                    CavAxis.X = ReadDoubleValueFromXML(AxisNode.Attributes.GetNamedItem("X").InnerText)
                End If
            End If
            If Not AxisNode.Attributes.GetNamedItem("Y") Is Nothing Then
                If AxisNode.Attributes.GetNamedItem("Y").InnerText = "" Then
                    CavAxis.Y = 0
                Else
                    CavAxis.Y = ReadDoubleValueFromXML(AxisNode.Attributes.GetNamedItem("Y").InnerText)
                End If
            End If
            If Not AxisNode.Attributes.GetNamedItem("Z") Is Nothing Then
                If AxisNode.Attributes.GetNamedItem("Z").InnerText = "" Then
                    CavAxis.Z = 0
                Else
                    CavAxis.Z = ReadDoubleValueFromXML(AxisNode.Attributes.GetNamedItem("Z").InnerText)
                End If
            End If
            oCCavity.CavityAxis = CavAxis
        End If

        ' Each Step node sets the angle, depth and diameter of one circle slot on the cavity. The
        ' slot comes from the node's Index attribute when it has one; otherwise it comes from the
        ' running counter below.
        StepNodes = CavityNode.SelectSingleNode("Step_Information")
        If Not StepNodes Is Nothing Then
            XNodeList = StepNodes.SelectNodes("Step")
            If XNodeList.Count <> 0 Then

                Index = 0 ''we dont need the step number 13 and 14
                For Each XNode In XNodeList
                    ' -1 marks "no Index attribute". An explicit Index is read as a Double and
                    ' narrowed to Short at run time, which rounds it. An explicit Index of -1 is
                    ' indistinguishable from a missing one and falls back to the counter.
                    Dim ActualIndex As Short = -1
                    If XNode.Attributes.GetNamedItem("Index") IsNot Nothing Then
                        ActualIndex = ReadDoubleValueFromXML(XNode.Attributes.GetNamedItem("Index").InnerText)
                    End If
                    If ActualIndex = -1 Then
                        ActualIndex = Index
                    End If

                    If XNode.Attributes.GetNamedItem("Angle") IsNot Nothing Then
                        oCCavity.SetCircleAngle(ActualIndex, ReadDoubleValueFromXML(XNode.Attributes.GetNamedItem("Angle").InnerText))
                    End If
                    If XNode.Attributes.GetNamedItem("Depth") IsNot Nothing Then
                        oCCavity.SetCircleDepth(ActualIndex, ReadDoubleValueFromXML(XNode.Attributes.GetNamedItem("Depth").InnerText))
                    End If
                    If XNode.Attributes.GetNamedItem("Diameter") IsNot Nothing Then
                        oCCavity.SetCircleDia(ActualIndex, ReadDoubleValueFromXML(XNode.Attributes.GetNamedItem("Diameter").InnerText))
                    End If

                    ' The counter skips from the second-to-last node straight to slot 12, so the
                    ' final step lands in slot 12. With 5 nodes and no Index attributes, the slots
                    ' are 0, 1, 2, 3, 12. With 2 nodes, Count-2 is 0, so the slots are 0 and 12.
                    ' With 1 node, Count-2 is -1, which never matches, so the slot is 0. The
                    ' counter advances even when a node had an explicit Index.
                    If Index = XNodeList.Count - 2 Then
                        Index = 12
                    Else
                        Index = Index + 1
                    End If
                Next
            End If
        End If

        ' Ports are numbered from 1 in document order. Every Port node consumes a number even when
        ' it carries no attributes, so a later port's slot depends on how many Port nodes come
        ' before it.
        PortNodes = CavityNode.SelectSingleNode("Port_Information")
        If Not PortNodes Is Nothing Then
            XNodeList = PortNodes.SelectNodes("Port")
            If XNodeList.Count <> 0 Then
                Index = 1
                For Each XNode In XNodeList
                    If XNode.Attributes.GetNamedItem("Depth") IsNot Nothing Then
                        oCCavity.SetPortDepth(Index, ReadDoubleValueFromXML(XNode.Attributes.GetNamedItem("Depth").InnerText))
                    End If
                    If XNode.Attributes.GetNamedItem("Diameter") IsNot Nothing Then
                        oCCavity.SetPortDia(Index, ReadDoubleValueFromXML(XNode.Attributes.GetNamedItem("Diameter").InnerText))
                    End If
                    If XNode.Attributes.GetNamedItem("Net_Name") IsNot Nothing Then
                        oCCavity.SetPortNetName(Index, XNode.Attributes.GetNamedItem("Net_Name").InnerText)
                    End If
                    If XNode.Attributes.GetNamedItem("Flow") IsNot Nothing Then
                        ' Flow text goes straight to EvaluateToDouble. The other numeric port
                        ' attributes go through ReadDoubleValueFromXML instead.
                        oCCavity.SetPortFlow(Index, EvaluateToDouble(XNode.Attributes.GetNamedItem("Flow").InnerText))
                    End If
                    If XNode.Attributes.GetNamedItem("Connection_Type") IsNot Nothing Then
                        oCCavity.SetPortConnectionType(Index, XNode.Attributes.GetNamedItem("Connection_Type").InnerText)
                    End If

                    ' For the flag attributes Is_Pilot, Is_Drain, Threaded_Port and IsBlocked,
                    ' empty text gives False. Non-empty text is converted implicitly at run time,
                    ' so it must be convertible to the setter's parameter type.
                    If XNode.Attributes.GetNamedItem("Is_Pilot") IsNot Nothing Then
                        If XNode.Attributes.GetNamedItem("Is_Pilot").InnerText = "" Then
                            oCCavity.SetIsPilotPort(Index, False)
                        Else
                            oCCavity.SetIsPilotPort(Index, XNode.Attributes.GetNamedItem("Is_Pilot").InnerText)
                        End If
                    End If
                    If XNode.Attributes.GetNamedItem("Is_Drain") IsNot Nothing Then
                        If XNode.Attributes.GetNamedItem("Is_Drain").InnerText = "" Then
                            oCCavity.SetIsDrainPort(Index, False)
                        Else
                            oCCavity.SetIsDrainPort(Index, XNode.Attributes.GetNamedItem("Is_Drain").InnerText)
                        End If
                    End If
                    If XNode.Attributes.GetNamedItem("Connecting_Cavity") IsNot Nothing Then
                        ' The connecting cavity name is trimmed before storage. Connectivity and
                        ' the other text attributes are stored as given.
                        oCCavity.SetPortConnectingCavity(Index, Trim(XNode.Attributes.GetNamedItem("Connecting_Cavity").InnerText))
                    End If
                    If XNode.Attributes.GetNamedItem("Connection_Hole_Size") IsNot Nothing Then
                        oCCavity.SetPortConnHoleSize(Index, ReadDoubleValueFromXML(XNode.Attributes.GetNamedItem("Connection_Hole_Size").InnerText))
                    End If
                    If XNode.Attributes.GetNamedItem("Angular_Hole_Size") IsNot Nothing Then
                        oCCavity.SetPortAngularHoleSize(Index, ReadDoubleValueFromXML(XNode.Attributes.GetNamedItem("Angular_Hole_Size").InnerText))
                    End If
                    If XNode.Attributes.GetNamedItem("Minimum_Hole_Size") IsNot Nothing Then
                        oCCavity.SetPortMinConnHoleSize(Index, ReadDoubleValueFromXML(XNode.Attributes.GetNamedItem("Minimum_Hole_Size").InnerText))
                    End If
                    If XNode.Attributes.GetNamedItem("Threaded_Port") IsNot Nothing Then
                        If XNode.Attributes.GetNamedItem("Threaded_Port").InnerText = "" Then
                            oCCavity.SetPortIsThreadedPort(Index, False)
                        Else
                            oCCavity.SetPortIsThreadedPort(Index, XNode.Attributes.GetNamedItem("Threaded_Port").InnerText)
                        End If
                    End If
                    If XNode.Attributes.GetNamedItem("Connectivity") IsNot Nothing Then
                        oCCavity.SetConnectedCavities(Index, XNode.Attributes.GetNamedItem("Connectivity").InnerText)
                    End If
                    If XNode.Attributes.GetNamedItem("IsBlocked") IsNot Nothing Then
                        If XNode.Attributes.GetNamedItem("IsBlocked").InnerText = "" Then
                            oCCavity.SetIsPortBlocked(Index, False)
                        Else
                            oCCavity.SetIsPortBlocked(Index, XNode.Attributes.GetNamedItem("IsBlocked").InnerText)
                        End If
                    End If
                    If XNode.Attributes.GetNamedItem("DisplayName") IsNot Nothing Then
                        If XNode.Attributes.GetNamedItem("DisplayName").InnerText = "" Then
                            oCCavity.SetPortDisplayName(Index, "")
                        Else
                            oCCavity.SetPortDisplayName(Index, XNode.Attributes.GetNamedItem("DisplayName").InnerText)
                        End If
                    End If
                    Index = Index + 1
                Next
            End If
        End If

        ' This collects the ComponentID of every Cavity child into a single ";"-separated string.
        ' Nodes without ComponentID are skipped and add no separator. For example, IDs "C1",
        ' (missing), "C3" produce "C1;C3".
        PortNodes = CavityNode.SelectSingleNode("Connects_With")
        If Not PortNodes Is Nothing Then
            XNodeList = PortNodes.SelectNodes("Cavity")
            ' Count-1 is stored in a Short. For an empty node list this is -1, so the loop body
            ' never runs and ConnectsString stays Nothing.
            MaxCirclesCount = XNodeList.Count - 1
            Index = 0
            Do While Index <= MaxCirclesCount
                XNode = XNodeList.Item(Index)
                If XNode.Attributes.GetNamedItem("ComponentID") IsNot Nothing Then
                    If ConnectsString <> "" Then
                        ConnectsString = ConnectsString & ";" & XNode.Attributes.GetNamedItem("ComponentID").InnerText
                    Else
                        ConnectsString = XNode.Attributes.GetNamedItem("ComponentID").InnerText
                    End If
                End If

                Index = Index + 1
            Loop
        End If
        ' This runs after the port loop, so it replaces any Connectivity value already stored for
        ' port 1 with the joined Connects_With list. Without one the port 1 value is kept.
        If ConnectsString <> "" Then oCCavity.SetConnectedCavities(1, ConnectsString)
        SortedPortData = New SortedList(Of Double, Cavity.PortData)
        MultiPortsData = New Dictionary(Of Double, Cavity.PortData)
        ' The cavity is passed only after its per-port data and the port 1 connectivity are final,
        ' so this call must stay below those steps. The SortedList created just above is replaced
        ' by the returned list. MultiPortsData is passed in, and whatever entries it holds after
        ' the call are applied further down.
        SortedPortData = SortPortInformationIntoList(oCCavity, MultiPortsData)
        ''Add them into Ordinary lists 1 - 24 here, sorting occurs within this function.
        PortIndex = 1
        ' A SortedList enumerates in ascending key order, so PortIndex assigns positions 1, 2, 3
        ' by key. For example, keys 10.0, 4.5 and 7.0 go to positions 3, 1 and 2 respectively.
        For Each kvPair As KeyValuePair(Of Double, Cavity.PortData) In SortedPortData
            oCCavity.SetPortDepthBottomtoTopOrder(PortIndex, kvPair.Value.PortDepth)
            oCCavity.SetPortDiaBottomtoTopOrder(PortIndex, kvPair.Value.PortDiameter)
            oCCavity.SetPortDisplayNameBottomtoTopOrder(PortIndex, kvPair.Value.PortDisplayName)
            oCCavity.SetPortNetNameBottomtoTopOrder(PortIndex, kvPair.Value.PortNetName)
            oCCavity.SetPortAngularSizeBottomtoTopOrder(PortIndex, kvPair.Value.AngularHoleSize)
            oCCavity.SetConnectedCavitiesBottomtoTopOrder(PortIndex, kvPair.Value.ConnectedCavities)
            oCCavity.SetConnectedCavitiesCountBottomtoTopOrder(PortIndex, kvPair.Value.ConnectedCavitiesCount)
            oCCavity.SetConnectingCavityBottomtoTopOrder(PortIndex, kvPair.Value.ConnectingCavity)
            oCCavity.SetPortConnHoleSizeBottomtoTopOrder(PortIndex, kvPair.Value.ConnectionHoleSize)
            oCCavity.SetPortConnectionPriorityBottomtoTopOrder(PortIndex, kvPair.Value.ConnectionPriority)
            oCCavity.SetPortMinConnHoleSizeBottomtoTopOrder(PortIndex, kvPair.Value.MinimumConnectionHoleSize)
            oCCavity.SetIsPortBlockedBottomtoTopOrder(PortIndex, kvPair.Value.IsBlocked)
            oCCavity.SetIsDrainPortBottomtoTopOrder(PortIndex, kvPair.Value.IsDrainPort)
            oCCavity.SetIsPilotPortBottomtoTopOrder(PortIndex, kvPair.Value.IsPilotPort)
            oCCavity.SetIsThreadedPortBottomtoTopOrder(PortIndex, kvPair.Value.IsThreadedPort)
            ' Each position also records the PortIndex value carried in that port's data, in
            ' addition to the fields copied above.
            oCCavity.SetActualIndexBottomtoTopOrder(PortIndex, kvPair.Value.PortIndex)
            PortIndex = PortIndex + 1
        Next
        ' For these entries the dictionary key itself is the position, converted from Double to
        ' the setter's index type at run time. Because this loop runs after the sorted one, an
        ' entry overwrites anything that loop wrote at the same position.
        If MultiPortsData.Count > 0 Then
            For Each kvPair As KeyValuePair(Of Double, Cavity.PortData) In MultiPortsData
                ''Add these port data at appropriate location in list
                oCCavity.SetPortDepthBottomtoTopOrder(kvPair.Key, kvPair.Value.PortDepth)
                oCCavity.SetPortDiaBottomtoTopOrder(kvPair.Key, kvPair.Value.PortDiameter)
                oCCavity.SetPortDisplayNameBottomtoTopOrder(kvPair.Key, kvPair.Value.PortDisplayName)
                oCCavity.SetPortNetNameBottomtoTopOrder(kvPair.Key, kvPair.Value.PortNetName)
                oCCavity.SetPortAngularSizeBottomtoTopOrder(kvPair.Key, kvPair.Value.AngularHoleSize)
                oCCavity.SetConnectedCavitiesBottomtoTopOrder(kvPair.Key, kvPair.Value.ConnectedCavities)
                oCCavity.SetConnectedCavitiesCountBottomtoTopOrder(kvPair.Key, kvPair.Value.ConnectedCavitiesCount)
                oCCavity.SetConnectingCavityBottomtoTopOrder(kvPair.Key, kvPair.Value.ConnectingCavity)
                oCCavity.SetPortConnHoleSizeBottomtoTopOrder(kvPair.Key, kvPair.Value.ConnectionHoleSize)
                oCCavity.SetPortConnectionPriorityBottomtoTopOrder(kvPair.Key, kvPair.Value.ConnectionPriority)
                oCCavity.SetPortMinConnHoleSizeBottomtoTopOrder(kvPair.Key, kvPair.Value.MinimumConnectionHoleSize)
                oCCavity.SetIsPortBlockedBottomtoTopOrder(kvPair.Key, kvPair.Value.IsBlocked)
                oCCavity.SetIsDrainPortBottomtoTopOrder(kvPair.Key, kvPair.Value.IsDrainPort)
                oCCavity.SetIsPilotPortBottomtoTopOrder(kvPair.Key, kvPair.Value.IsPilotPort)
                oCCavity.SetIsThreadedPortBottomtoTopOrder(kvPair.Key, kvPair.Value.IsThreadedPort)
                oCCavity.SetActualIndexBottomtoTopOrder(kvPair.Key, kvPair.Value.PortIndex)
            Next
        End If
        ' Machining rows are read by 0-based node position and stored in 1-based slots through
        ' Index + 1. The first Row therefore fills slot 1. An empty list gives a loop bound of -1
        ' and stores nothing.
        PortNodes = CavityNode.SelectSingleNode("Machining_Operations")
        If Not PortNodes Is Nothing Then
            XNodeList = PortNodes.SelectNodes("Row")
            MaxCirclesCount = XNodeList.Count - 1
            Index = 0
            Do While Index <= MaxCirclesCount
                XNode = XNodeList.Item(Index)
                If XNode.Attributes.GetNamedItem("Operation") IsNot Nothing Then
                    oCCavity.SetMachineOperation(Index + 1, XNode.Attributes.GetNamedItem("Operation").InnerText)
                End If
                If XNode.Attributes.GetNamedItem("Tool") IsNot Nothing Then
                    oCCavity.SetMachineTool(Index + 1, XNode.Attributes.GetNamedItem("Tool").InnerText)
                End If
                If XNode.Attributes.GetNamedItem("Diameter") IsNot Nothing Then
                    oCCavity.SetMachineDia(Index + 1, ReadDoubleValueFromXML(XNode.Attributes.GetNamedItem("Diameter").InnerText))
                End If
                If XNode.Attributes.GetNamedItem("Depth") IsNot Nothing Then
                    oCCavity.SetMachineDepth(Index + 1, ReadDoubleValueFromXML(XNode.Attributes.GetNamedItem("Depth").InnerText))
                End If
                Index = Index + 1
            Loop
        End If
        ' Callout rows use the same 0-based to 1-based mapping as the machining rows. Rows with
        ' missing attributes still consume a slot, so later rows keep their positions.
        PortNodes = CavityNode.SelectSingleNode("NBOM_CallOut")
        If Not PortNodes Is Nothing Then
            XNodeList = PortNodes.SelectNodes("Row")
            MaxCirclesCount = XNodeList.Count - 1
            Index = 0
            Do While Index <= MaxCirclesCount
                XNode = XNodeList.Item(Index)
                If XNode.Attributes.GetNamedItem("Feature_Name") IsNot Nothing Then
                    oCCavity.SetCallOutName(Index + 1, XNode.Attributes.GetNamedItem("Feature_Name").InnerText)
                End If
                If XNode.Attributes.GetNamedItem("Code") IsNot Nothing Then
                    oCCavity.SetCallOutCode(Index + 1, XNode.Attributes.GetNamedItem("Code").InnerText)
                End If
                If XNode.Attributes.GetNamedItem("Diameter") IsNot Nothing Then
                    oCCavity.SetCallOutDia(Index + 1, ReadDoubleValueFromXML(XNode.Attributes.GetNamedItem("Diameter").InnerText))
                End If
                If XNode.Attributes.GetNamedItem("Depth") IsNot Nothing Then
                    oCCavity.SetCallOutDepth(Index + 1, ReadDoubleValueFromXML(XNode.Attributes.GetNamedItem("Depth").InnerText))
                End If
                Index = Index + 1
            Loop
        End If

        ' The ten Free attributes are copied one by one, each trimmed of surrounding spaces. Any
        ' that are missing, or a missing Free child, leave the cavity's existing values unchanged.
        NoteNode = CavityNode.SelectSingleNode("Free")
        If Not NoteNode Is Nothing Then
            If NoteNode.Attributes.GetNamedItem("Free1") IsNot Nothing Then
                oCCavity.Free1 = Trim(NoteNode.Attributes.GetNamedItem("Free1").InnerText)
            End If
            If NoteNode.Attributes.GetNamedItem("Free2") IsNot Nothing Then
                oCCavity.Free2 = Trim(NoteNode.Attributes.GetNamedItem("Free2").InnerText)
            End If
            If NoteNode.Attributes.GetNamedItem("Free3") IsNot Nothing Then
                oCCavity.Free3 = Trim(NoteNode.Attributes.GetNamedItem("Free3").InnerText)
            End If
            If NoteNode.Attributes.GetNamedItem("Free4") IsNot Nothing Then
                oCCavity.Free4 = Trim(NoteNode.Attributes.GetNamedItem("Free4").InnerText)
            End If
            If NoteNode.Attributes.GetNamedItem("Free5") IsNot Nothing Then
                oCCavity.Free5 = Trim(NoteNode.Attributes.GetNamedItem("Free5").InnerText)
            End If
            If NoteNode.Attributes.GetNamedItem("Free6") IsNot Nothing Then
                oCCavity.Free6 = Trim(NoteNode.Attributes.GetNamedItem("Free6").InnerText)
            End If
            If NoteNode.Attributes.GetNamedItem("Free7") IsNot Nothing Then
                oCCavity.Free7 = Trim(NoteNode.Attributes.GetNamedItem("Free7").InnerText)
            End If
            If NoteNode.Attributes.GetNamedItem("Free8") IsNot Nothing Then
                oCCavity.Free8 = Trim(NoteNode.Attributes.GetNamedItem("Free8").InnerText)
            End If
            If NoteNode.Attributes.GetNamedItem("Free9") IsNot Nothing Then
                oCCavity.Free9 = Trim(NoteNode.Attributes.GetNamedItem("Free9").InnerText)
            End If
            If NoteNode.Attributes.GetNamedItem("Free10") IsNot Nothing Then
                oCCavity.Free10 = Trim(NoteNode.Attributes.GetNamedItem("Free10").InnerText)
            End If
        End If
        ' The Thread child carries two parallel sets of class, pitch, size and circle values,
        ' suffixed _1 and _2. Each value is trimmed and stored as text without any numeric
        ' conversion.
        NoteNode = CavityNode.SelectSingleNode("Thread")
        If Not NoteNode Is Nothing Then
            If NoteNode.Attributes.GetNamedItem("Thread_Class_1") IsNot Nothing Then
                oCCavity.ThreadClass1 = Trim(NoteNode.Attributes.GetNamedItem("Thread_Class_1").InnerText)
            End If
            If NoteNode.Attributes.GetNamedItem("Thread_Pitch_1") IsNot Nothing Then
                oCCavity.ThreadPitch1 = Trim(NoteNode.Attributes.GetNamedItem("Thread_Pitch_1").InnerText)
            End If
            If NoteNode.Attributes.GetNamedItem("Thread_Size_1") IsNot Nothing Then
                oCCavity.ThreadSize1 = Trim(NoteNode.Attributes.GetNamedItem("Thread_Size_1").InnerText)
            End If
            If NoteNode.Attributes.GetNamedItem("Thread_Circle_1") IsNot Nothing Then
                oCCavity.ThreadCircle1 = Trim(NoteNode.Attributes.GetNamedItem("Thread_Circle_1").InnerText)
            End If
            If NoteNode.Attributes.GetNamedItem("Thread_Class_2") IsNot Nothing Then
                oCCavity.ThreadClass2 = Trim(NoteNode.Attributes.GetNamedItem("Thread_Class_2").InnerText)
            End If
            If NoteNode.Attributes.GetNamedItem("Thread_Pitch_2") IsNot Nothing Then
                oCCavity.ThreadPitch2 = Trim(NoteNode.Attributes.GetNamedItem("Thread_Pitch_2").InnerText)
            End If
            If NoteNode.Attributes.GetNamedItem("Thread_Size_2") IsNot Nothing Then
                oCCavity.ThreadSize2 = Trim(NoteNode.Attributes.GetNamedItem("Thread_Size_2").InnerText)
            End If
            If NoteNode.Attributes.GetNamedItem("Thread_Circle_2") IsNot Nothing Then
                oCCavity.ThreadCircle2 = Trim(NoteNode.Attributes.GetNamedItem("Thread_Circle_2").InnerText)
            End If
        End If
        ' The cavity is registered only after every section above has been applied, so AddCavity
        ' receives a fully populated object. An exception raised by any conversion above leaves
        ' the method before this line, and the cavity is then not added.
        AddCavity(oCCavity)

        ' These lines drop the local references to the XML nodes once the cavity has been handed
        ' on.
        XNodeList = Nothing
        StepNodes = Nothing
        XNode = Nothing
    End Sub

End Class

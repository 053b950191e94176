' Fills a Cavity object from one cavity element of a manifold XML description, then hands it to
' AddCavity. Attributes on the element set the cavity's scalar properties. Child elements supply
' the angle, centre, axis, stepped circles, ports, connected cavity IDs, machining rows, callout
' rows, free texts and thread data, each stored through the cavity's own properties or indexed
' setters. Once all ports are stored, SortPortInformationIntoList splits them into a depth-sorted
' list and a same-depth dictionary. The method then copies each port's data into a second,
' reordered set of slots on the same cavity. Anything absent from the XML leaves the cavity's
' existing value in place, apart from a few explicit defaults such as Plug_Mode, empty flags and
' empty coordinates.
Imports System.Xml
Partial Public Class Manifold

    ''' <summary>
    ''' Every read below is guarded by a presence check, so the node may omit any attribute or child
    ''' element; the property it would feed then keeps whatever value the caller's cavity already
    ''' had. Numeric dimensions go through ReadDoubleValueFromXML, while names, flags and IDs are
    ''' assigned straight from InnerText, so their final form depends on the type of the receiving
    ''' property.
    ''' </summary>
    Private Sub InsertCavity(ByRef oCCavity As Cavity, ByRef CavityNode As XmlNode)
        If (CavityNode.Attributes.GetNamedItem("Feature_Name") IsNot Nothing) Then
            oCCavity.CavityFeatureName = CavityNode.Attributes.GetNamedItem("Feature_Name").InnerText
        End If
        If (CavityNode.Attributes.GetNamedItem("Is_SunCavity") IsNot Nothing) Then

            ' Only text that is exactly empty maps to False; anything else, including whitespace,
            ' is assigned as it stands. This differs from the trimmed test used for
            ' Is_Construction_Port below.
            If CavityNode.Attributes.GetNamedItem("Is_SunCavity").InnerText <> "" Then
                oCCavity.IsSunCavity = CavityNode.Attributes.GetNamedItem("Is_SunCavity").InnerText
            Else
                oCCavity.IsSunCavity = False
            End If
        End If
        If (CavityNode.Attributes.GetNamedItem("SUN_Cavity_Offset") IsNot Nothing) Then
            oCCavity.OffsetDistance = ReadDoubleValueFromXML(CavityNode.Attributes.GetNamedItem("SUN_Cavity_Offset").InnerText)
        End If
        If (CavityNode.Attributes.GetNamedItem("Cavity_Type") IsNot Nothing) Then
            oCCavity.CavityType = CavityNode.Attributes.GetNamedItem("Cavity_Type").InnerText
        End If
        If (CavityNode.Attributes.GetNamedItem("Is_Construction_Port") IsNot Nothing) Then
            ' Trim makes whitespace-only text count as empty, so a value of a single space yields
            ' False rather than being assigned.
            If Trim(CavityNode.Attributes.GetNamedItem("Is_Construction_Port").InnerText) <> "" Then
                oCCavity.IsConstructionPort = CavityNode.Attributes.GetNamedItem("Is_Construction_Port").InnerText
            Else
                oCCavity.IsConstructionPort = False
            End If
        End If
        If (CavityNode.Attributes.GetNamedItem("Plug_Head_Height") IsNot Nothing) Then
            oCCavity.PlugHeadHeight = ReadDoubleValueFromXML(CavityNode.Attributes.GetNamedItem("Plug_Head_Height").InnerText)
        End If
        If (CavityNode.Attributes.GetNamedItem("Plug_Insertion_Depth") IsNot Nothing) Then
            oCCavity.InsertionDepth = ReadDoubleValueFromXML(CavityNode.Attributes.GetNamedItem("Plug_Insertion_Depth").InnerText)
        End If
        If (CavityNode.Attributes.GetNamedItem("Comments") IsNot Nothing) Then
            oCCavity.Comments = CavityNode.Attributes.GetNamedItem("Comments").InnerText
        End If
        If (CavityNode.Attributes.GetNamedItem("X_Dim") IsNot Nothing) Then
            oCCavity.CavityXDim = ReadDoubleValueFromXML(CavityNode.Attributes.GetNamedItem("X_Dim").InnerText)
        End If
        If (CavityNode.Attributes.GetNamedItem("Y_Dim") IsNot Nothing) Then
            oCCavity.CavityYDim = ReadDoubleValueFromXML(CavityNode.Attributes.GetNamedItem("Y_Dim").InnerText)
        End If
        If (CavityNode.Attributes.GetNamedItem("Min_LS_Depth") IsNot Nothing) Then
            oCCavity.MinLSDepth = ReadDoubleValueFromXML(CavityNode.Attributes.GetNamedItem("Min_LS_Depth").InnerText)
        End If
        If (CavityNode.Attributes.GetNamedItem("Max_LS_Depth") IsNot Nothing) Then
            ' Unlike the other depth values, the parsed Max_LS_Depth is passed through
            ' EvaluateToDouble before it is stored.
            oCCavity.MaxLSDepth = EvaluateToDouble(ReadDoubleValueFromXML(CavityNode.Attributes.GetNamedItem("Max_LS_Depth").InnerText))
        End If
        If (CavityNode.Attributes.GetNamedItem("LS_Depth") IsNot Nothing) Then
            ' An empty LS_Depth falls back to MinLSDepth, which was read a few lines earlier from
            ' this same node. For example, Min_LS_Depth="12.5" with LS_Depth="" gives LSDepth
            ' 12.5. If Min_LS_Depth is absent, the fallback takes whatever MinLSDepth the cavity
            ' already held, so this block must stay after the Min_LS_Depth block.
            If CavityNode.Attributes.GetNamedItem("LS_Depth").InnerText = "" Then
                oCCavity.LSDepth = oCCavity.MinLSDepth
            Else
                oCCavity.LSDepth = ReadDoubleValueFromXML(CavityNode.Attributes.GetNamedItem("LS_Depth").InnerText)
            End If
        End If
        If (CavityNode.Attributes.GetNamedItem("LS_Circle_Number") IsNot Nothing) Then
            oCCavity.LSCircleNumber = CavityNode.Attributes.GetNamedItem("LS_Circle_Number").InnerText
        End If
        If (CavityNode.Attributes.GetNamedItem("Port_Application_Name") IsNot Nothing) Then
            oCCavity.PortApplicationName = CavityNode.Attributes.GetNamedItem("Port_Application_Name").InnerText
        End If
        ' Maximum_Pressure, like LS_Circle_Number and Is_Active_Cavity, is assigned as raw text
        ' with no empty-text default, unlike the flags above that turn empty text into False.
        If (CavityNode.Attributes.GetNamedItem("Maximum_Pressure") IsNot Nothing) Then
            oCCavity.MaxPressure = CavityNode.Attributes.GetNamedItem("Maximum_Pressure").InnerText
        End If
        If (CavityNode.Attributes.GetNamedItem("Is_Active_Cavity") IsNot Nothing) Then
            oCCavity.IsActiveCavity = CavityNode.Attributes.GetNamedItem("Is_Active_Cavity").InnerText
        End If
        If (CavityNode.Attributes.GetNamedItem("Max_Drill_Dia") IsNot Nothing) Then
            ' The attribute and property names differ here: Max_Drill_Dia is stored in
            ' MaxCircle12Dia, so trace that property when following this value.
            oCCavity.MaxCircle12Dia = ReadDoubleValueFromXML(CavityNode.Attributes.GetNamedItem("Max_Drill_Dia").InnerText)
        End If
        If (CavityNode.Attributes.GetNamedItem("Cavity_Machining_ID") IsNot Nothing) Then
            oCCavity.CavityIDMachining = CavityNode.Attributes.GetNamedItem("Cavity_Machining_ID").InnerText
        End If
        If (CavityNode.Attributes.GetNamedItem("Is_Dimensioned_From_This_Cavity") IsNot Nothing) Then
            oCCavity.IsDimensionedFromThisCav = CavityNode.Attributes.GetNamedItem("Is_Dimensioned_From_This_Cavity").InnerText

        End If
        If (CavityNode.Attributes.GetNamedItem("Hole_ID") IsNot Nothing) Then
            oCCavity.HoleID = CavityNode.Attributes.GetNamedItem("Hole_ID").InnerText

        End If
        ' Plug_Mode is the only attribute on the cavity element whose absence writes a value. A
        ' missing attribute sets the text "3" instead of keeping the cavity's prior value, while a
        ' present but empty attribute is stored as empty text.
        If (CavityNode.Attributes.GetNamedItem("Plug_Mode") IsNot Nothing) Then
            oCCavity.PlugMode = CavityNode.Attributes.GetNamedItem("Plug_Mode").InnerText
        Else
            oCCavity.PlugMode = "3"
            'Assume sintered 
        End If
        ' Angle is an optional child element. Alpha and Beta are each set only when present, so a
        ' missing Angle element leaves both angles as they were.
        Dim angle As XmlNode = CavityNode.SelectSingleNode("Angle")
        If Not angle Is Nothing Then
            If (angle.Attributes.GetNamedItem("Alpha") IsNot Nothing) Then
                oCCavity.AngleAlpha = ReadDoubleValueFromXML(angle.Attributes.GetNamedItem("Alpha").InnerText)
            End If
            If (angle.Attributes.GetNamedItem("Beta") IsNot Nothing) Then
                oCCavity.AngleBeta = ReadDoubleValueFromXML(angle.Attributes.GetNamedItem("Beta").InnerText)
            End If
        End If

        ' Max_Ellipse_Dia and Thread_Port_Ratio are assigned from raw text rather than through
        ' ReadDoubleValueFromXML like the other dimensions.
        If (CavityNode.Attributes.GetNamedItem("Max_Ellipse_Dia") IsNot Nothing) Then
            oCCavity.MaxEllipseDia = CavityNode.Attributes.GetNamedItem("Max_Ellipse_Dia").InnerText
        End If
        If (CavityNode.Attributes.GetNamedItem("Thread_Port_Ratio") IsNot Nothing) Then
            oCCavity.ThreadPortRatio = CavityNode.Attributes.GetNamedItem("Thread_Port_Ratio").InnerText
        End If
        'Read Center Coordinates of cavity from the XML..
        Dim Center As XmlNode = CavityNode.SelectSingleNode("Center")

        If Not Center Is Nothing Then
            ' centerPt is declared without New. Empty coordinate text writes 0 explicitly, while a
            ' missing X, Y or Z attribute leaves that member at the value it had when declared.
            Dim centerPt As Cavity.CenterPoint
            If (Center.Attributes.GetNamedItem("X") IsNot Nothing) Then
                If (Center.Attributes.GetNamedItem("X").InnerText = "") Then
                    centerPt.X = 0
                Else
                    centerPt.X = ReadDoubleValueFromXML(Center.Attributes.GetNamedItem("X").InnerText)
                End If
            End If
            If (Center.Attributes.GetNamedItem("Y") IsNot Nothing) Then
                If (Center.Attributes.GetNamedItem("Y").InnerText = "") Then
                    centerPt.Y = 0
                Else
                    centerPt.Y = ReadDoubleValueFromXML(Center.Attributes.GetNamedItem("Y").InnerText)
                End If
            End If
            If (Center.Attributes.GetNamedItem("Z") IsNot Nothing) Then
                If (Center.Attributes.GetNamedItem("Z").InnerText = "") Then
                    centerPt.Z = 0
                Else
                    centerPt.Z = ReadDoubleValueFromXML(Center.Attributes.GetNamedItem("Z").InnerText)
                End If
            End If
            ' The same point goes to both the model and the block coordinates, so the two start
            ' out equal. A cavity whose XML has no Center element keeps both earlier values.
            oCCavity.CavityCenterModelCord = centerPt
            oCCavity.CavityCenterBlockCord = centerPt
        End If

        'Read Axis derection of cavity from the XML..
        Dim Axis As XmlNode = CavityNode.SelectSingleNode("Axis")

        If Not Axis Is Nothing Then
            ' The axis components are copied exactly as read, and nothing here normalises the
            ' vector, so Axis X="0" Y="0" Z="2" is stored with length 2.
            Dim AxisVec As Cavity.CavityUnitVector
            If (Axis.Attributes.GetNamedItem("X") IsNot Nothing) Then
                If (Axis.Attributes.GetNamedItem("X").InnerText = "") Then
                    AxisVec.X = 0
                Else
                    AxisVec.X = ReadDoubleValueFromXML(Axis.Attributes.GetNamedItem("X").InnerText)
                End If
            End If
            If (Axis.Attributes.GetNamedItem("Y") IsNot Nothing) Then
                If (Axis.Attributes.GetNamedItem("Y").InnerText = "") Then
                    AxisVec.Y = 0
                Else
                    AxisVec.Y = ReadDoubleValueFromXML(Axis.Attributes.GetNamedItem("Y").InnerText)
                End If
            End If
            If (Axis.Attributes.GetNamedItem("Z") IsNot Nothing) Then
                If (Axis.Attributes.GetNamedItem("Z").InnerText = "") Then
                    AxisVec.Z = 0
                Else
                    AxisVec.Z = ReadDoubleValueFromXML(Axis.Attributes.GetNamedItem("Z").InnerText)
                End If
            End If
            ' Assigned only when an Axis element exists; otherwise CavityAxis keeps its prior
            ' value.
            oCCavity.CavityAxis = AxisVec
        End If


        Dim StepInfo As XmlNode = CavityNode.SelectSingleNode("Step_Information")
        If Not StepInfo Is Nothing Then
            Dim allSteps As XmlNodeList = StepInfo.SelectNodes("Step")
            If (allSteps.Count <> 0) Then
                Dim I As Short = 0
                For Each step1 As XmlNode In allSteps
                    ' -1 means no index was given. An Index attribute whose value converts to -1
                    ' is treated the same way and replaced by the counter.
                    Dim stepNo As Short = -1
                    If (step1.Attributes.GetNamedItem("Index") IsNot Nothing) Then
                        ' The parsed value is stored in a Short, so the slot is the Index value
                        ' after conversion to that type.
                        stepNo = ReadDoubleValueFromXML(step1.Attributes.GetNamedItem("Index").InnerText)
                    End If
                    If (stepNo = -1) Then
                        stepNo = I
                    End If
                    If (step1.Attributes.GetNamedItem("Angle") IsNot Nothing) Then
                        oCCavity.SetCircleAngle(stepNo, ReadDoubleValueFromXML(step1.Attributes.GetNamedItem("Angle").InnerText))
                    End If
                    If (step1.Attributes.GetNamedItem("Depth") IsNot Nothing) Then
                        oCCavity.SetCircleDepth(stepNo, ReadDoubleValueFromXML(step1.Attributes.GetNamedItem("Depth").InnerText))
                    End If
                    If (step1.Attributes.GetNamedItem("Diameter") IsNot Nothing) Then
                        oCCavity.SetCircleDia(stepNo, ReadDoubleValueFromXML(step1.Attributes.GetNamedItem("Diameter").InnerText))
                    End If
                    ' The counter jumps to 12 before the final step and advances on every step,
                    ' whether or not that step had an Index. With four steps and no Index
                    ' attributes the slots are 0, 1, 2 and 12; with two steps they are 0 and 12. A
                    ' single step uses slot 0, because Count - 2 is then -1 and never matches. So,
                    ' without an Index, the last step always lands in slot 12 when there are at
                    ' least two steps.
                    If (I = allSteps.Count - 2) Then
                        I = 12
                    Else
                        I = I + 1
                    End If
                Next
            End If

        End If
        'Read the port information.
        Dim PortInfo As XmlNode = CavityNode.SelectSingleNode("Port_Information")
        If Not PortInfo Is Nothing Then
            Dim allPorts As XmlNodeList = PortInfo.SelectNodes("Port")
            If (allPorts.Count <> 0) Then
                Dim I As Short = 1
                For Each Port As XmlNode In allPorts
                    If (Port.Attributes.GetNamedItem("Depth") IsNot Nothing) Then
                        oCCavity.SetPortDepth(I, ReadDoubleValueFromXML(Port.Attributes.GetNamedItem("Depth").InnerText))
                    End If
                    If (Port.Attributes.GetNamedItem("Diameter") IsNot Nothing) Then
                        oCCavity.SetPortDia(I, ReadDoubleValueFromXML(Port.Attributes.GetNamedItem("Diameter").InnerText))
                    End If
                    If (Port.Attributes.GetNamedItem("Net_Name") IsNot Nothing) Then
                        oCCavity.SetPortNetName(I, Port.Attributes.GetNamedItem("Net_Name").InnerText)
                    End If
                    If (Port.Attributes.GetNamedItem("Flow") IsNot Nothing) Then
                        ' Flow text goes straight to EvaluateToDouble, without passing through
                        ' ReadDoubleValueFromXML first as the other numeric port values do.
                        oCCavity.SetPortFlow(I, EvaluateToDouble(Port.Attributes.GetNamedItem("Flow").InnerText))
                    End If
                    If (Port.Attributes.GetNamedItem("Connection_Type") IsNot Nothing) Then
                        oCCavity.SetPortConnectionType(I, Port.Attributes.GetNamedItem("Connection_Type").InnerText)
                    End If

                    If (Port.Attributes.GetNamedItem("Is_Pilot") IsNot Nothing) Then
                        ' Empty Is_Pilot text becomes False; any other text is passed on as it
                        ' stands. Is_Drain, Threaded_Port and IsBlocked below follow the same
                        ' rule, without trimming, so whitespace-only text is passed through
                        ' unchanged.
                        If Port.Attributes.GetNamedItem("Is_Pilot").InnerText = "" Then
                            oCCavity.SetIsPilotPort(I, False)
                        Else
                            oCCavity.SetIsPilotPort(I, Port.Attributes.GetNamedItem("Is_Pilot").InnerText)
                        End If

                    End If
                    If (Port.Attributes.GetNamedItem("Is_Drain") IsNot Nothing) Then
                        If Port.Attributes.GetNamedItem("Is_Drain").InnerText = "" Then
                            oCCavity.SetIsDrainPort(I, False)
                        Else
                            oCCavity.SetIsDrainPort(I, Port.Attributes.GetNamedItem("Is_Drain").InnerText)
                        End If

                    End If
                    If (Port.Attributes.GetNamedItem("Connecting_Cavity") IsNot Nothing) Then
                        ' Connecting_Cavity is trimmed before storing, so surrounding spaces never
                        ' reach the stored cavity name.
                        oCCavity.SetPortConnectingCavity(I, Trim(Port.Attributes.GetNamedItem("Connecting_Cavity").InnerText))
                    End If
                    If (Port.Attributes.GetNamedItem("Connection_Hole_Size") IsNot Nothing) Then
                        oCCavity.SetPortConnHoleSize(I, ReadDoubleValueFromXML(Port.Attributes.GetNamedItem("Connection_Hole_Size").InnerText))
                    End If
                    If (Port.Attributes.GetNamedItem("Angular_Hole_Size") IsNot Nothing) Then
                        oCCavity.SetPortAngularHoleSize(I, ReadDoubleValueFromXML(Port.Attributes.GetNamedItem("Angular_Hole_Size").InnerText))
                    End If
                    If (Port.Attributes.GetNamedItem("Minimum_Hole_Size") IsNot Nothing) Then
                        oCCavity.SetPortMinConnHoleSize(I, ReadDoubleValueFromXML(Port.Attributes.GetNamedItem("Minimum_Hole_Size").InnerText))
                    End If

                    If (Port.Attributes.GetNamedItem("Threaded_Port") IsNot Nothing) Then
                        If Port.Attributes.GetNamedItem("Threaded_Port").InnerText = "" Then
                            oCCavity.SetPortIsThreadedPort(I, False)
                        Else
                            oCCavity.SetPortIsThreadedPort(I, Port.Attributes.GetNamedItem("Threaded_Port").InnerText)
                        End If

                    End If
                    If (Port.Attributes.GetNamedItem("Connectivity") IsNot Nothing) Then
                        oCCavity.SetConnectedCavities(I, Port.Attributes.GetNamedItem("Connectivity").InnerText)
                    End If
                    If (Port.Attributes.GetNamedItem("IsBlocked") IsNot Nothing) Then
                        If Port.Attributes.GetNamedItem("IsBlocked").InnerText = "" Then
                            oCCavity.SetIsPortBlocked(I, False)
                        Else

                            oCCavity.SetIsPortBlocked(I, Port.Attributes.GetNamedItem("IsBlocked").InnerText)
                        End If

                    End If
                    If (Port.Attributes.GetNamedItem("DisplayName") IsNot Nothing) Then
                        If Port.Attributes.GetNamedItem("DisplayName").InnerText = "" Then
                            oCCavity.SetPortDisplayName(I, "")
                        Else
                            oCCavity.SetPortDisplayName(I, Port.Attributes.GetNamedItem("DisplayName").InnerText)
                        End If

                    End If
                    I = I + 1

                Next
            End If

        End If
        Dim connectedCavities As String
        Dim CavInform As XmlNode = CavityNode.SelectSingleNode("Connects_With")
        Dim allCav As XmlNodeList
        Dim cavityItem As XmlNode
        If Not CavInform Is Nothing Then
            allCav = CavInform.SelectNodes("Cavity")
            ' An empty Connects_With element gives a count of zero, so the loop body never runs
            ' and connectedCavities stays unassigned, which skips the port 1 update further down.
            For I As Short = 0 To allCav.Count - 1
                cavityItem = allCav.Item(I)
                If (cavityItem.Attributes.GetNamedItem("ComponentID") IsNot Nothing) Then
                    ' connectedCavities starts as Nothing, and Visual Basic string comparison
                    ' treats Nothing as equal to "", so the first ComponentID is taken without a
                    ' leading separator. Cavity elements carrying IDs A, none and C give "A;C",
                    ' because an element without ComponentID adds nothing.
                    If (connectedCavities <> "") Then
                        connectedCavities = connectedCavities & ";" & cavityItem.Attributes.GetNamedItem("ComponentID").InnerText
                    Else
                        connectedCavities = cavityItem.Attributes.GetNamedItem("ComponentID").InnerText
                    End If

                End If

            Next
        End If
        ' This runs after the port loop, so the joined Connects_With list replaces whatever
        ' Connectivity text was read for port 1. Without a Connects_With node or a ComponentID
        ' the call is skipped and the port 1 value is kept.
        If (connectedCavities <> "") Then
            oCCavity.SetConnectedCavities(1, connectedCavities)
        End If

        'Sorting ports in list on the basis of depth from top of manifold for drawing 
        Dim SortedPorts As New SortedList(Of Double, Cavity.PortData)
        'but for ports having same or zero depth with top surface of manifold.

        Dim SameDepthPorts As New Dictionary(Of Double, Cavity.PortData)
        ' This call receives the cavity only after every port setter and the Connects_With update
        ' have run. Its returned list replaces the empty SortedList created on the declaration
        ' line, and SameDepthPorts is handed in to receive the ports kept apart from that list.
        SortedPorts = SortPortInformationIntoList(oCCavity, SameDepthPorts)
        'first insert all the ports which have depth from surface and than insert ports which have zero depth and hence same as manifold thickness.
        'Assign new priority. This may be the order in which ports are drawn on a PDF.
        Dim NewTopToBottomPriority As Int32 = 1
        ' A SortedList enumerates in ascending key order, so positions are handed out by
        ' increasing key. For example, keys 5.0, 12.0 and 30.0 put their ports at positions 1, 2
        ' and 3. Every per-port setter below must receive the same position so that all attributes
        ' of one port stay together in the reordered slots.
        For Each pPort As KeyValuePair(Of Double, Cavity.PortData) In SortedPorts

            'Prepare the top to bottom order of ports. 
            oCCavity.SetPortDepthBottomtoTopOrder(NewTopToBottomPriority, pPort.Value.PortDepth)
            oCCavity.SetPortDiaBottomtoTopOrder(NewTopToBottomPriority, pPort.Value.PortDiameter)
            oCCavity.SetPortDisplayNameBottomtoTopOrder(NewTopToBottomPriority, pPort.Value.PortDisplayName)
            oCCavity.SetPortNetNameBottomtoTopOrder(NewTopToBottomPriority, pPort.Value.PortNetName)
            oCCavity.SetPortAngularSizeBottomtoTopOrder(NewTopToBottomPriority, pPort.Value.AngularHoleSize)
            oCCavity.SetConnectedCavitiesBottomtoTopOrder(NewTopToBottomPriority, pPort.Value.ConnectedCavities)
            oCCavity.SetConnectedCavitiesCountBottomtoTopOrder(NewTopToBottomPriority, pPort.Value.ConnectedCavitiesCount)
            oCCavity.SetConnectingCavityBottomtoTopOrder(NewTopToBottomPriority, pPort.Value.ConnectingCavity)
            oCCavity.SetPortConnHoleSizeBottomtoTopOrder(NewTopToBottomPriority, pPort.Value.ConnectionHoleSize)
            oCCavity.SetPortConnectionPriorityBottomtoTopOrder(NewTopToBottomPriority, pPort.Value.ConnectionPriority)
            oCCavity.SetPortMinConnHoleSizeBottomtoTopOrder(NewTopToBottomPriority, pPort.Value.MinimumConnectionHoleSize)
            oCCavity.SetIsPortBlockedBottomtoTopOrder(NewTopToBottomPriority, pPort.Value.IsBlocked)
            oCCavity.SetIsDrainPortBottomtoTopOrder(NewTopToBottomPriority, pPort.Value.IsDrainPort)
            oCCavity.SetIsPilotPortBottomtoTopOrder(NewTopToBottomPriority, pPort.Value.IsPilotPort)
            oCCavity.SetIsThreadedPortBottomtoTopOrder(NewTopToBottomPriority, pPort.Value.IsThreadedPort)
            oCCavity.SetActualIndexBottomtoTopOrder(NewTopToBottomPriority, pPort.Value.PortIndex)
            NewTopToBottomPriority += 1

        Next
        ' This runs after the sorted loop. The dictionary key itself, not a counter, is used as
        ' the position here, so these ports go wherever SortPortInformationIntoList keyed them;
        ' any key equal to a position already filled above replaces that position's data.
        If SameDepthPorts.Count > 0 Then


            ' Each entry is written at its own key, so the order in which the Dictionary
            ' enumerates does not change the result.
            For Each pPort As KeyValuePair(Of Double, Cavity.PortData) In SameDepthPorts


                oCCavity.SetPortDepthBottomtoTopOrder(pPort.Key, pPort.Value.PortDepth)
                oCCavity.SetPortDiaBottomtoTopOrder(pPort.Key, pPort.Value.PortDiameter)
                oCCavity.SetPortDisplayNameBottomtoTopOrder(pPort.Key, pPort.Value.PortDisplayName)
                oCCavity.SetPortNetNameBottomtoTopOrder(pPort.Key, pPort.Value.PortNetName)
                oCCavity.SetPortAngularSizeBottomtoTopOrder(pPort.Key, pPort.Value.AngularHoleSize)
                oCCavity.SetConnectedCavitiesBottomtoTopOrder(pPort.Key, pPort.Value.ConnectedCavities)
                oCCavity.SetConnectedCavitiesCountBottomtoTopOrder(pPort.Key, pPort.Value.ConnectedCavitiesCount)
                oCCavity.SetConnectingCavityBottomtoTopOrder(pPort.Key, pPort.Value.ConnectingCavity)
                oCCavity.SetPortConnHoleSizeBottomtoTopOrder(pPort.Key, pPort.Value.ConnectionHoleSize)
                oCCavity.SetPortConnectionPriorityBottomtoTopOrder(pPort.Key, pPort.Value.ConnectionPriority)
                oCCavity.SetPortMinConnHoleSizeBottomtoTopOrder(pPort.Key, pPort.Value.MinimumConnectionHoleSize)
                oCCavity.SetIsPortBlockedBottomtoTopOrder(pPort.Key, pPort.Value.IsBlocked)
                oCCavity.SetIsDrainPortBottomtoTopOrder(pPort.Key, pPort.Value.IsDrainPort)
                oCCavity.SetIsPilotPortBottomtoTopOrder(pPort.Key, pPort.Value.IsPilotPort)
                oCCavity.SetIsThreadedPortBottomtoTopOrder(pPort.Key, pPort.Value.IsThreadedPort)
                oCCavity.SetActualIndexBottomtoTopOrder(pPort.Key, pPort.Value.PortIndex)
            Next
        End If
        Dim manufacturingNode As XmlNode = CavityNode.SelectSingleNode("Machining_Operations")
        If Not manufacturingNode Is Nothing Then
            ' Rows fill 1-based machining slots in document order, so row 0 goes to slot 1. A row
            ' lacking an attribute still uses up its slot number and leaves that field of the slot
            ' unchanged.
            Dim mDetails As XmlNodeList = manufacturingNode.SelectNodes("Row")
            For I As Short = 0 To mDetails.Count - 1
                Dim mDetail As XmlNode = mDetails.Item(I)
                If (mDetail.Attributes.GetNamedItem("Operation") IsNot Nothing) Then
                    oCCavity.SetMachineOperation(I + 1, mDetail.Attributes.GetNamedItem("Operation").InnerText)
                End If
                If (mDetail.Attributes.GetNamedItem("Tool") IsNot Nothing) Then
                    oCCavity.SetMachineTool(I + 1, mDetail.Attributes.GetNamedItem("Tool").InnerText)
                End If
                If (mDetail.Attributes.GetNamedItem("Diameter") IsNot Nothing) Then
                    oCCavity.SetMachineDia(I + 1, ReadDoubleValueFromXML(mDetail.Attributes.GetNamedItem("Diameter").InnerText))
                End If
                If (mDetail.Attributes.GetNamedItem("Depth") IsNot Nothing) Then
                    oCCavity.SetMachineDepth(I + 1, ReadDoubleValueFromXML(mDetail.Attributes.GetNamedItem("Depth").InnerText))
                End If


            Next
        End If

        Dim calloutNode As XmlNode = CavityNode.SelectSingleNode("NBOM_CallOut")
        If Not calloutNode Is Nothing Then
            ' Callout rows follow the same 1-based mapping as the machining rows: the third Row
            ' element fills callout slot 3 for each attribute it carries.
            Dim cDetails As XmlNodeList = calloutNode.SelectNodes("Row")
            For I As Short = 0 To cDetails.Count - 1
                Dim cDetail As XmlNode = cDetails.Item(I)
                If (cDetail.Attributes.GetNamedItem("Feature_Name") IsNot Nothing) Then
                    oCCavity.SetCallOutName(I + 1, cDetail.Attributes.GetNamedItem("Feature_Name").InnerText)
                End If
                If (cDetail.Attributes.GetNamedItem("Code") IsNot Nothing) Then
                    oCCavity.SetCallOutCode(I + 1, cDetail.Attributes.GetNamedItem("Code").InnerText)
                End If
                If (cDetail.Attributes.GetNamedItem("Diameter") IsNot Nothing) Then
                    oCCavity.SetCallOutDia(I + 1, ReadDoubleValueFromXML(cDetail.Attributes.GetNamedItem("Diameter").InnerText))
                End If
                If (cDetail.Attributes.GetNamedItem("Depth") IsNot Nothing) Then
                    oCCavity.SetCallOutDepth(I + 1, ReadDoubleValueFromXML(cDetail.Attributes.GetNamedItem("Depth").InnerText))
                End If


            Next
        End If
        Dim freeNode As XmlNode = CavityNode.SelectSingleNode("Free")
        ' Free1 to Free10 are trimmed before storing. A missing Free element or attribute leaves
        ' the earlier value on the cavity.
        If Not freeNode Is Nothing Then

            If (freeNode.Attributes.GetNamedItem("Free1") IsNot Nothing) Then
                oCCavity.Free1 = Trim(freeNode.Attributes.GetNamedItem("Free1").InnerText)
            End If
            If (freeNode.Attributes.GetNamedItem("Free2") IsNot Nothing) Then
                oCCavity.Free2 = Trim(freeNode.Attributes.GetNamedItem("Free2").InnerText)
            End If
            If (freeNode.Attributes.GetNamedItem("Free3") IsNot Nothing) Then
                oCCavity.Free3 = Trim(freeNode.Attributes.GetNamedItem("Free3").InnerText)
            End If
            If (freeNode.Attributes.GetNamedItem("Free4") IsNot Nothing) Then
                oCCavity.Free4 = Trim(freeNode.Attributes.GetNamedItem("Free4").InnerText)
            End If
            If (freeNode.Attributes.GetNamedItem("Free5") IsNot Nothing) Then
                oCCavity.Free5 = Trim(freeNode.Attributes.GetNamedItem("Free5").InnerText)
            End If
            If (freeNode.Attributes.GetNamedItem("Free6") IsNot Nothing) Then
                oCCavity.Free6 = Trim(freeNode.Attributes.GetNamedItem("Free6").InnerText)
            End If
            If (freeNode.Attributes.GetNamedItem("Free7") IsNot Nothing) Then
                oCCavity.Free7 = Trim(freeNode.Attributes.GetNamedItem("Free7").InnerText)
            End If
            If (freeNode.Attributes.GetNamedItem("Free8") IsNot Nothing) Then
                oCCavity.Free8 = Trim(freeNode.Attributes.GetNamedItem("Free8").InnerText)
            End If
            If (freeNode.Attributes.GetNamedItem("Free9") IsNot Nothing) Then
                oCCavity.Free9 = Trim(freeNode.Attributes.GetNamedItem("Free9").InnerText)
            End If
            If (freeNode.Attributes.GetNamedItem("Free10") IsNot Nothing) Then
                oCCavity.Free10 = Trim(freeNode.Attributes.GetNamedItem("Free10").InnerText)
            End If

        End If
        Dim threadNode As XmlNode = CavityNode.SelectSingleNode("Thread")
        ' Both thread sets are stored as trimmed text, not parsed numbers, even for pitch and
        ' size; a missing Thread element leaves all eight values unchanged.
        If Not threadNode Is Nothing Then

            If (threadNode.Attributes.GetNamedItem("Thread_Class_1") IsNot Nothing) Then
                oCCavity.ThreadClass1 = Trim(threadNode.Attributes.GetNamedItem("Thread_Class_1").InnerText)
            End If
            If (threadNode.Attributes.GetNamedItem("Thread_Pitch_1") IsNot Nothing) Then
                oCCavity.ThreadPitch1 = Trim(threadNode.Attributes.GetNamedItem("Thread_Pitch_1").InnerText)
            End If
            If (threadNode.Attributes.GetNamedItem("Thread_Size_1") IsNot Nothing) Then
                oCCavity.ThreadSize1 = Trim(threadNode.Attributes.GetNamedItem("Thread_Size_1").InnerText)
            End If
            If (threadNode.Attributes.GetNamedItem("Thread_Circle_1") IsNot Nothing) Then
                oCCavity.ThreadCircle1 = Trim(threadNode.Attributes.GetNamedItem("Thread_Circle_1").InnerText)
            End If
            If (threadNode.Attributes.GetNamedItem("Thread_Class_2") IsNot Nothing) Then
                oCCavity.ThreadClass2 = Trim(threadNode.Attributes.GetNamedItem("Thread_Class_2").InnerText)
            End If
            If (threadNode.Attributes.GetNamedItem("Thread_Pitch_2") IsNot Nothing) Then
                oCCavity.ThreadPitch2 = Trim(threadNode.Attributes.GetNamedItem("Thread_Pitch_2").InnerText)
            End If
            If (threadNode.Attributes.GetNamedItem("Thread_Size_2") IsNot Nothing) Then
                oCCavity.ThreadSize2 = Trim(threadNode.Attributes.GetNamedItem("Thread_Size_2").InnerText)
            End If
            If (threadNode.Attributes.GetNamedItem("Thread_Circle_2") IsNot Nothing) Then
                oCCavity.ThreadCircle2 = Trim(threadNode.Attributes.GetNamedItem("Thread_Circle_2").InnerText)
            End If

        End If


        'add cavity to manifolc collection.
        AddCavity(oCCavity)
        ' AddCavity on the line above receives the cavity only after every section has been read,
        ' so any new section must be parsed before that call; these assignments clear only local
        ' variables.
        allCav = Nothing
        CavInform = Nothing
        cavityItem = Nothing
    End Sub
End Class

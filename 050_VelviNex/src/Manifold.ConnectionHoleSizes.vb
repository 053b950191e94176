' Works out the connection hole size for each cavity port of the manifold, and also holds helpers
' for material cross-sections, flow tree lookup, cross-pilot connections, parsing size strings,
' point-to-line distance and placing stamping text. AssignConnectionHoleSize drives the sizing. It
' first sets drain and pilot ports from the small-connection value. It then seeds valve ports from
' the external port size of their net. After that it repeats a net pass and a cavity pass, each of
' which copies the largest known size into ports that are still empty, until every port with a net
' has a size. Finally it fills ports with no net from the port diameter and enlarges CV ports that
' are still under two thirds of their port diameter. Every step reads and writes the same per-port
' connection sizes, and string values are turned into numbers through EvaluateToDouble.
Option Explicit On

Partial Public Class Manifold

    Public Property AutoRelocateStampings() As Boolean
        Get

            AutoRelocateStampings = mvarAutoRelocateStampings
        End Get
        Set(ByVal value As Boolean)

            mvarAutoRelocateStampings = value
        End Set
    End Property



    ''' <summary>
    ''' Looks up the node array stored in TreeNodeColl under the trimmed net name. TreeIndex is used
    ''' as a zero-based index into that array. It returns Nothing when the net is missing, when its
    ''' entry is Nothing, or when the index is past the upper bound.
    ''' </summary>
    Public Function GetFlowTreeNode(ByVal NetName As String, ByVal TreeIndex As Short) As Net.NetTreeNode

        Dim oNodeArray() As Net.NetTreeNode
        If TreeNodeColl.Contains(Trim(NetName)) AndAlso TreeNodeColl.Item(Trim(NetName)) IsNot Nothing Then
            ReDim Preserve oNodeArray(UBound(TreeNodeColl.Item(Trim(NetName))))
            ' The array stored for the net is assigned here, so the lookup reads the collection's
            ' own entries.
            oNodeArray = TreeNodeColl.Item(Trim(NetName))
            If TreeIndex > UBound(oNodeArray) Then
                Return Nothing
            Else
                GetFlowTreeNode = oNodeArray(TreeIndex)
            End If
        Else
            Return Nothing
        End If

    End Function


    ''' <summary>
    ''' Appends a cross-section with no key, so it can only be found again by its one-based
    ''' position. The function returns True in every case.
    ''' </summary>
    Public Function AddMaterialXSection(ByVal SizeL As Double, ByVal SizeW As Double) As Boolean

        Dim MtrlXSec As MaterialXSection

        MtrlXSec.Side1 = SizeL
        MtrlXSec.Side2 = SizeW

        MaterialCollection.Add(MtrlXSec)

        Return True

    End Function


    ''' <summary>
    ''' Index is ByRef, so a zero index is changed to 1 in the caller's variable as well. An index
    ''' above Count skips the lookup, and the function then returns the default value of
    ''' MaterialXSection.
    ''' </summary>
    Public Function GetMaterialXSection(ByRef Index As Short) As MaterialXSection
        Dim MtrlXSec As Object
        If Index = 0 Then
            Index = 1
        End If
        If Index <= MaterialCollection.Count Then
            MtrlXSec = MaterialCollection.Item(Index)
            GetMaterialXSection = MtrlXSec
        End If

    End Function
    ''' <summary>
    ''' Uses the same rule as GetMaterialXSection. Zero becomes 1, written back to the caller, and
    ''' an index above Count removes nothing.
    ''' </summary>
    Public Sub RemoveMaterialXSection(ByRef Index As Short)
        If Index = 0 Then
            Index = 1
        End If
        If Index <= MaterialCollection.Count Then
            MaterialCollection.Remove(Index)
        End If

    End Sub

    Public Sub RemoveAllMaterialXSections()

        Dim i As Short
        ' Removes from the last item to the first, so the indexes still to be removed stay valid
        ' as the collection shrinks.
        For i = MaterialCollection.Count To 1 Step -1
            MaterialCollection.Remove(i)
        Next i

    End Sub
    ''' <summary>
    ''' The order of these steps matters, because each later step only fills ports whose size is
    ''' still zero.
    ''' </summary>
    Public Sub AssignConnectionHoleSize()
        Dim bFlag As Boolean
        Dim LCount As Integer
        ' Drain and pilot ports are sized first. The net and cavity passes skip drain and pilot
        ' ports when they look for sizes, so these small sizes never spread to ordinary ports.
        ApplySmallConnection()
        AssignExtPortConDiaToValvePorts()
        ApplyCavityConnectionSize()
        LCount = 0
        ' Each pass can only copy sizes that already exist. A port with a net name is filled once
        ' some port on its net, or in its own cavity, has a size.
        Do While Not bFlag
            ApplyNetConnectionSize()

            bFlag = AssignConnectionHoleSizeCompleted()

            ApplyCavityConnectionSize()
            bFlag = AssignConnectionHoleSizeCompleted()
            LCount = LCount + 1
            ' Stops after 100 passes even if some port is still empty. This happens, for example,
            ' when no port on a net or in its cavity ever gets a size, so the loop cannot run
            ' forever.
            If LCount = 100 Then bFlag = True
        Loop

        ' Runs after the loop because ports with a blank net name are not part of the completion
        ' check. They get their own port diameter here.
        ApplyNoNetConnectionHoleSize()
        UpdateCVPortsWithNetConnectionSize()

    End Sub
    ''' <summary>
    ''' For each net with an external port size above zero, sets the non-drain, non-pilot ports of
    ''' CV cavities on that net to the smaller of that size and the port diameter. If
    ''' UseMaxPortDiameter is set, the port diameter is used instead. Example: an external size of
    ''' 0.5 on a port of diameter 0.375 gives 0.375, and an external size of 0.25 gives 0.25.
    ''' </summary>
    Private Sub AssignExtPortConDiaToValvePorts()
        Dim strNetName As String
        Dim dExPortDia As Double
        Dim i As Integer
        Dim iCavity As Integer
        Dim oCavity As Cavity
        Dim dPortDia As Double
        Dim iSubC As Integer

        For i = 1 To NumberOfNets
            strNetName = Me.GetNet(i).NetName
            ' The returned value is already rounded to a drill diameter, and zero means no
            ' external size was found for this net.
            dExPortDia = GetNetExtPortConSizeForNet(strNetName)
            If dExPortDia > 0 Then
                'There is an external connection for this net
                For iCavity = 1 To NumberOfCavities
                    oCavity = GetCavity(iCavity)
                    ' The CV test compares the type exactly as written, and it is checked before
                    ' the footprint branch, so a footprint cavity of type CV takes this branch.
                    If oCavity.CavityType = "CV" Then
                        For iSubC = 1 To oCavity.NumberOfPorts
                            If oCavity.GetPortNetName(iSubC) = strNetName Then
                                If Not oCavity.GetIsPilotPort(iSubC) And Not oCavity.GetIsDrainPort(iSubC) Then
                                    ' A port diameter that evaluates to zero falls back to
                                    ' MaxCircle12Dia. The same fallback is used in every method
                                    ' below that reads port diameters.
                                    dPortDia = EvaluateToDouble(oCavity.GetPortDia(iSubC))
                                    If dPortDia = 0 Then dPortDia = EvaluateToDouble(oCavity.MaxCircle12Dia)
                                    If oCavity.UseMaxPortDiameter = False Then
                                        If dExPortDia < dPortDia Then
                                            ' CV ports are written even if they already have a
                                            ' size, so the external size replaces any earlier
                                            ' value.
                                            oCavity.SetPortConnHoleSize(iSubC, dExPortDia)
                                        Else
                                            oCavity.SetPortConnHoleSize(iSubC, dPortDia)
                                        End If
                                    Else ' Else part of UseMaxDiameterCheck
                                        oCavity.SetPortConnHoleSize(iSubC, dPortDia)
                                    End If
                                End If
                            End If
                        Next
                    ElseIf oCavity.IsFootPrint = True Then
                                    ' Only port 1 of a DH footprint cavity is set. It is set only
                                    ' while its size is still below 0.001, so a size already
                                    ' present is kept.
                                    If oCavity.CavityType = "DH" And oCavity.GetPortNetName(1) = strNetName Then
                                        If oCavity.GetPortConnHoleSize(1) < 0.001 And Not oCavity.GetIsPilotPort(1) And Not oCavity.GetIsDrainPort(1) Then
                                            ' Unlike the CV branch, this branch reads
                                            ' MaxCircle12Dia directly and does not use the port's
                                            ' own diameter.
                                            dPortDia = EvaluateToDouble(oCavity.MaxCircle12Dia)
                                            If oCavity.UseMaxPortDiameter = False Then
                                                If dExPortDia < dPortDia Then
                                                    oCavity.SetPortConnHoleSize(1, dExPortDia)
                                                Else
                                                    oCavity.SetPortConnHoleSize(1, dPortDia)
                                                End If
                                            Else ' Else part of UseMaxDaimeterCheck
                                                oCavity.SetPortConnHoleSize(1, dPortDia)
                                            End If
                                        End If
                                    End If
                    End If
                    oCavity = Nothing
                Next 'Cavity
            Else
                'No external connection for this net
            End If
        Next 'Net
    End Sub
    ''' <summary>
    ''' Scans the cavities whose first port is on the net and treats them as external connections if
    ''' their type is PORT (any case). A footprint cavity also counts when its footprint has exactly
    ''' one active cavity. The largest size among these, leaving out drain and pilot ports, is
    ''' rounded through GetNearestDrillDiameter.
    ''' </summary>
    Private Function GetNetExtPortConSizeForNet(ByRef strNetName As String) As Double

        Dim dExtPortConSize As Double
        Dim ExtPortConSize As Double
        Dim iCavIdx As Short
        Dim icListIdx As Short
        Dim oCavity As Cavity
        Dim bFlag As Boolean

        dExtPortConSize = 0
        For iCavIdx = 1 To NumberOfCavities
            oCavity = GetCavity(iCavIdx)
            ' Only port 1 is looked at. External connections are taken to have one port.
            If oCavity.GetPortNetName(1) = strNetName Then
                bFlag = False
                If oCavity.CavityType.ToUpper = "PORT" Then
                    bFlag = True
                Else
                    If oCavity.IsFootPrint Then
                        If NumberOfActiveCavitiesInFootprint(oCavity.FootPrintID) = 1 Then
                            bFlag = True
                        End If
                    End If
                End If

                If bFlag = True Then
                    If Not oCavity.GetIsDrainPort(1) And Not oCavity.GetIsPilotPort(1) Then
                        If EvaluateToDouble(oCavity.GetPortConnHoleSize(1)) > dExtPortConSize Then
                            dExtPortConSize = EvaluateToDouble(oCavity.GetPortConnHoleSize(1))
                        End If
                    End If
                End If
            End If
            oCavity = Nothing
        Next iCavIdx

        GetNetExtPortConSizeForNet = GetNearestDrillDiameter(dExtPortConSize)

    End Function
    ''' <summary>
    ''' Finds CV ports whose size is below 67% of their port diameter and records their cavities and
    ''' nets. It also counts the non-drain, non-pilot CV ports on each net and gathers the external
    ''' port cavities. For each recorded net with more than one CV port, it then raises the small
    ''' ports toward the next external size or the net size.
    ''' </summary>
    Private Sub UpdateCVPortsWithNetConnectionSize()
        'Find the Mimimum Connection Hole Size in all CV Ports for that Net
        'Find if the Hole Size in CV Ports is less than 67% of Max Port Diameter
        'If yes, See if there are Ports with Size between 67% and 90% of Port Diameter

        Dim iCavIdx As Short
        Dim icListIdx As Short
        Dim ilPort As Short
        Dim oCavity As Cavity
        Dim dPortDia As Double
        Dim colCVList As New Collection
        Dim colCVPortNets As New Collection
        Dim colCVPortNetReps As New Collection
        Dim colPortList As New Collection
        Dim strNetName As String
        Dim dNetSize As Double
        Dim lCount As Integer

        For iCavIdx = 1 To NumberOfCavities
            oCavity = GetCavity(iCavIdx)
            If oCavity.CavityType = "CV" Then
                ' The returned maximum is not stored, so this call does not change what follows.
                GetMaxCavityConnectionDiameter(oCavity)
                For ilPort = 1 To oCavity.NumberOfPorts
                    If Not oCavity.GetIsDrainPort(ilPort) And Not oCavity.GetIsPilotPort(ilPort) Then
                        dPortDia = EvaluateToDouble(oCavity.GetPortDia(ilPort))
                        If dPortDia = 0 Then dPortDia = EvaluateToDouble(oCavity.MaxCircle12Dia)
                        If EvaluateToDouble(oCavity.GetPortConnHoleSize(ilPort)) < (dPortDia * 0.67) Then
                            If Not colCVList.Contains(oCavity.CavityID) Then
                                ' Each cavity is added once, keyed by CavityID, and the cavity
                                ' list is looped over later by position.
                                colCVList.Add(oCavity, oCavity.CavityID)
                            End If
                            If Not colCVPortNets.Contains("Key" & oCavity.GetPortNetName(ilPort)) Then
                                colCVPortNets.Add(oCavity.GetPortNetName(ilPort), "Key" & oCavity.GetPortNetName(ilPort))
                            End If
                        End If
                        ' The Collection values cannot be changed in place, so the count for a net
                        ' is increased by reading it, removing the entry and adding it back plus
                        ' one. Every non-drain, non-pilot CV port on the net is counted, including
                        ' ports with large sizes.
                        If Not colCVPortNetReps.Contains("Key" & oCavity.GetPortNetName(ilPort)) Then
                            colCVPortNetReps.Add(1, "Key" & oCavity.GetPortNetName(ilPort))
                        Else
                            Dim i As Integer
                            i = colCVPortNetReps.Item("Key" & oCavity.GetPortNetName(ilPort))
                            colCVPortNetReps.Remove("Key" & oCavity.GetPortNetName(ilPort))
                            colCVPortNetReps.Add(i + 1, "Key" & oCavity.GetPortNetName(ilPort))
                        End If
                    End If
                Next
            Else
                If oCavity.CavityType.ToUpper = "PORT" Then
                    colPortList.Add(oCavity)
                Else
                    ' Same external connection rule as GetNetExtPortConSizeForNet, limited here to
                    ' DH footprints. These cavities supply the candidate sizes for
                    ' GetNextConDiameterFromPorts.
                    If oCavity.IsFootPrint = True And oCavity.CavityType.ToUpper = "DH" And NumberOfActiveCavitiesInFootprint(oCavity.FootPrintID) = 1 Then
                        colPortList.Add(oCavity)
                    End If
                End If

            End If
            oCavity = Nothing
        Next
        lCount = colCVList.Count
        ' If no CV port is below the 67% threshold, nothing needs to change.
        If lCount <= 0 Then
            Exit Sub
        End If

        For icListIdx = 1 To colCVPortNets.Count
            strNetName = colCVPortNets.Item(icListIdx)

            ' The count is of CV ports, so two qualifying ports in the same cavity also pass this
            ' test.
            If CInt(colCVPortNetReps.Item("Key" & strNetName)) > 1 Then
                'Consider this net only when the CV net is repeated in other cavities

                dNetSize = GetNetHoleSize(strNetName)
                ' The net size is read once, before any port of this net is changed, so changes
                ' made in this loop do not change the net size used for the rest of the net.
                If dNetSize > 0 Then
                    ' A Connection Size is Defined for this net
                    For iCavIdx = 1 To lCount
                        oCavity = colCVList.Item(iCavIdx)
                        For ilPort = 1 To oCavity.NumberOfPorts
                            If oCavity.GetPortNetName(ilPort) = strNetName Then
                                If Not oCavity.GetIsDrainPort(ilPort) And Not oCavity.GetIsPilotPort(ilPort) Then
                                    dPortDia = EvaluateToDouble(oCavity.GetPortDia(ilPort))
                                    If dPortDia = 0 Then dPortDia = EvaluateToDouble(oCavity.MaxCircle12Dia)
                                    Dim dBlind As Double
                                    dBlind = EvaluateToDouble(oCavity.GetPortConnHoleSize(ilPort))
                                    Dim dMinC As Double
                                    dMinC = dPortDia * 0.67
                                    If dBlind < dMinC Then
                                        Dim dExt As Double

                                        ' dExt is the smallest external size more than 10% above
                                        ' the current size, or the current size itself when no
                                        ' such size exists.
                                        dExt = GetNextConDiameterFromPorts(colPortList, dBlind)

                                        ' Example with a port diameter of 0.5, so the threshold is
                                        ' 0.335. A current size of 0.25 equals the net size, and
                                        ' dExt is 0.375. Because 0.375 is not above 0.5 but is
                                        ' above 0.25, the port becomes 0.375. A dExt of 0.53 would
                                        ' be capped to 0.5, and a dExt of 0.6 (above 0.55) would
                                        ' leave the port unchanged.
                                        If Math.Abs(dBlind - dNetSize) <= 0.001 Then
                                            'CV is already at its minimum connection size          
                                            If dExt > dPortDia Then
                                                ' A candidate above the port diameter is accepted
                                                ' only within 110% of it, and it is then capped to
                                                ' the port diameter. Anything larger leaves the port
                                                ' unchanged. The same cap is used in the other
                                                ' branches.
                                                If dExt <= dPortDia * 1.1 Then
                                                    oCavity.SetPortConnHoleSize(ilPort, dPortDia)
                                                End If
                                            Else
                                                If dExt > dBlind Then
                                                    oCavity.SetPortConnHoleSize(ilPort, dExt)
                                                End If
                                            End If
                                        Else

                                            ' The current size differs from the net size. An
                                            ' external size that reaches the 67% threshold is
                                            ' preferred.
                                            If dExt >= dMinC Then
                                                'FourStep
                                                If dExt > dPortDia Then
                                                    If dExt <= dPortDia * 1.1 Then
                                                        oCavity.SetPortConnHoleSize(ilPort, dPortDia)
                                                    End If
                                                Else
                                                    oCavity.SetPortConnHoleSize(ilPort, dExt)
                                                End If
                                            Else
                                                ' When no external size reaches the threshold, the
                                                ' port takes the net size, with the same 110% cap.
                                                ' When dExt already matches the net size, it is used
                                                ' directly.
                                                If Math.Abs(dNetSize - dExt) < 0.001 Then
                                                    oCavity.SetPortConnHoleSize(ilPort, dExt)
                                                Else
                                                    If dNetSize > dPortDia Then
                                                        If dNetSize <= dPortDia * 1.1 Then
                                                            oCavity.SetPortConnHoleSize(ilPort, dPortDia)
                                                        End If
                                                    Else
                                                        oCavity.SetPortConnHoleSize(ilPort, dNetSize)
                                                    End If
                                                End If
                                            End If

                                        End If


                                    End If
                                End If
                            End If
                        Next ilPort
                    Next iCavIdx
                End If
            End If
        Next icListIdx

    End Sub


    ''' <summary>
    ''' Returns the smallest port-1 size that is strictly greater than 110% of MinSize, or MinSize
    ''' itself when there is none. Example: for MinSize 0.25 the limit is 0.275, and sizes of 0.25,
    ''' 0.3 and 0.5 give 0.3.
    ''' </summary>
    Private Function GetNextConDiameterFromPorts(ByVal ExternalPorts As Collection, ByVal MinSize As Double) As Double

        ' Assumption - All the External Ports are Automatically on the same
        ' Net and all have their drain ports assigned so they do not show up.
        Dim ExtPortDia As Double
        Dim lCount As Integer
        Dim icList As Integer
        Dim oCavity As Cavity

        ExtPortDia = 0
        lCount = ExternalPorts.Count
        For icList = 1 To lCount
            oCavity = ExternalPorts.Item(icList)
            If oCavity.GetPortConnHoleSize(1) > (MinSize * 1.1) Then
                ' A value below 0.001 means no candidate has been found yet, so the first
                ' qualifying size is taken without comparing.
                If ExtPortDia < 0.001 Then
                    ExtPortDia = oCavity.GetPortConnHoleSize(1)
                Else
                    If oCavity.GetPortConnHoleSize(1) < ExtPortDia Then
                        ExtPortDia = oCavity.GetPortConnHoleSize(1)
                    End If
                End If
            End If
        Next icList
        If ExtPortDia < 0.001 Then
            GetNextConDiameterFromPorts = MinSize
        Else
            GetNextConDiameterFromPorts = ExtPortDia
        End If

    End Function
    ''' <summary>
    ''' Returns the largest connection size over all ports of the cavity, including drain and pilot
    ''' ports, and 0 when the cavity has no ports. The sizes are compared as returned, without going
    ''' through EvaluateToDouble.
    ''' </summary>
    Private Function GetMaxCavityConnectionDiameter(ByVal oCavity As Cavity) As Double

        Dim MaxCavConDiameter As Double
        Dim i As Integer

        MaxCavConDiameter = 0
        For i = 1 To oCavity.NumberOfPorts
            If MaxCavConDiameter < oCavity.GetPortConnHoleSize(i) Then
                MaxCavConDiameter = oCavity.GetPortConnHoleSize(i)
            End If
        Next i
        GetMaxCavityConnectionDiameter = MaxCavConDiameter

    End Function
    ''' <summary>
    ''' Gives every drain and pilot port the small-connection value Property1 when that value is
    ''' below the port diameter, replacing any size it had. Otherwise an empty port gets its port
    ''' diameter.
    ''' </summary>
    Private Sub ApplySmallConnection()
        Dim iCav As Short
        Dim ilPort As Short
        Dim oCav As Cavity
        Dim dPortDia As Double

        ' A missing or near-zero Property1 defaults to 0.125 when LengthUnit is INCH in any case,
        ' and to 3 in any other unit. From here on Property1 evaluates to at least 0.001.
        If EvaluateToDouble(Me.Property1) < 0.001 Then
            If LengthUnit.ToUpper = "INCH" Then
                Me.Property1 = 0.125
            Else
                Me.Property1 = 3
            End If
        End If
        'and for all cavities = smallcon
        'if porTconnholesize =0 then percon = smallcon
        For iCav = 1 To Me.NumberOfCavities
            oCav = GetCavity(iCav)
            For ilPort = 1 To oCav.NumberOfPorts
                If oCav.GetIsDrainPort(ilPort) Or oCav.GetIsPilotPort(ilPort) Then
                    dPortDia = EvaluateToDouble(oCav.GetPortDia(ilPort))
                    If dPortDia = 0 Then dPortDia = EvaluateToDouble(oCav.MaxCircle12Dia)
                    ' Example in inches: a port diameter of 0.25 gives 0.125, while a port
                    ' diameter of 0.1 gets 0.1 if it was empty.
                    If EvaluateToDouble(Me.Property1) < dPortDia Then
                        If EvaluateToDouble(Me.Property1) > 0 Then
                            oCav.SetPortConnHoleSize(ilPort, Me.Property1)
                        Else
                            If EvaluateToDouble(oCav.GetPortConnHoleSize(ilPort)) = 0 Then
                                oCav.SetPortConnHoleSize(ilPort, dPortDia)
                            End If
                        End If
                    Else
                        If EvaluateToDouble(oCav.GetPortConnHoleSize(ilPort)) = 0 Then
                            oCav.SetPortConnHoleSize(ilPort, dPortDia)
                        End If

                    End If
                End If
            Next ilPort
            oCav = Nothing
        Next iCav

    End Sub
    ''' <summary>
    ''' Fills only ports whose trimmed net name is blank and whose size is zero. Drain and pilot
    ''' ports count as well, and each gets its own port diameter.
    ''' </summary>
    Private Sub ApplyNoNetConnectionHoleSize()

        Dim iCav As Short
        Dim ilPort As Short
        Dim oCav As Cavity
        Dim dPortDia As Double

        For iCav = 1 To Me.NumberOfCavities

            oCav = GetCavity(iCav)
            For ilPort = 1 To oCav.NumberOfPorts
                If Trim(oCav.GetPortNetName(ilPort)) = "" Then
                    dPortDia = EvaluateToDouble(oCav.GetPortDia(ilPort))
                    If dPortDia = 0 Then dPortDia = EvaluateToDouble(oCav.MaxCircle12Dia)
                    If EvaluateToDouble(oCav.GetPortConnHoleSize(ilPort)) = 0 Then oCav.SetPortConnHoleSize(ilPort, dPortDia)
                End If
            Next ilPort
            oCav = Nothing
        Next iCav

    End Sub

    'the nets with a cross-connection size, scan cavities for the maximum connection size, if larger, use that
    Private Sub ApplyNetConnectionSize()

        ' For every net with a size, fills each empty non-drain, non-pilot port on that net. It
        ' uses the net size when that is smaller than the port diameter and UseMaxPortDiameter is
        ' off, and the port diameter otherwise. Example: a net size of 0.375 gives 0.375 on a 0.5
        ' port and 0.25 on a 0.25 port.
        Dim iListIdx As Short
        Dim iCav As Short
        Dim ilPort As Short
        Dim oCav As Cavity
        Dim dPortDia As Double
        Dim dConnectionSize As Double
        Dim strNetName As String

        For iListIdx = 1 To NumberOfNets
            strNetName = GetNet(iListIdx).NetName
            dConnectionSize = GetNetHoleSize(strNetName)
            If dConnectionSize > 0 Then
                'Apply the net connection size for empty ports with no connection
                For iCav = 1 To Me.NumberOfCavities
                    oCav = GetCavity(iCav)
                    For ilPort = 1 To oCav.NumberOfPorts
                        If oCav.GetPortNetName(ilPort) = strNetName Then
                            If EvaluateToDouble(oCav.GetPortConnHoleSize(ilPort)) = 0 Then
                                If Not oCav.GetIsDrainPort(ilPort) And Not oCav.GetIsPilotPort(ilPort) Then
                                    dPortDia = EvaluateToDouble(oCav.GetPortDia(ilPort))
                                    If dPortDia = 0 Then dPortDia = EvaluateToDouble(oCav.MaxCircle12Dia)
                                    If dConnectionSize < dPortDia And oCav.UseMaxPortDiameter = False Then
                                        oCav.SetPortConnHoleSize(ilPort, dConnectionSize)
                                    Else
                                        oCav.SetPortConnHoleSize(ilPort, dPortDia)
                                    End If
                                End If
                            End If
                        End If
                    Next ilPort
                    oCav = Nothing
                Next iCav
            End If

        Next iListIdx

    End Sub
    ''' <summary>
    ''' Takes the largest positive size among the non-drain, non-pilot ports on the net across all
    ''' cavities, starting from zero. It then rounds that value through GetNearestDrillDiameter.
    ''' </summary>
    Private Function GetNetHoleSize(ByRef strNetName As String) As Double

        Dim iCav As Short
        Dim ilPort As Short
        Dim oCav As Cavity
        Dim dConnectionSize As Double
        Dim dMaxConnection As Double

        For iCav = 1 To Me.NumberOfCavities
            oCav = GetCavity(iCav)
            For ilPort = 1 To oCav.NumberOfPorts
                If oCav.GetPortNetName(ilPort) = strNetName Then
                    If Not oCav.GetIsDrainPort(ilPort) And Not oCav.GetIsPilotPort(ilPort) Then
                        If EvaluateToDouble(oCav.GetPortConnHoleSize(ilPort)) > 0 Then
                            If EvaluateToDouble(oCav.GetPortConnHoleSize(ilPort)) > dMaxConnection Then
                                dMaxConnection = EvaluateToDouble(oCav.GetPortConnHoleSize(ilPort))
                            End If
                        End If
                    End If
                End If
            Next ilPort
            oCav = Nothing
        Next iCav
        GetNetHoleSize = GetNearestDrillDiameter(dMaxConnection)

    End Function
    ''' <summary>
    ''' Works like ApplyNetConnectionSize but inside one cavity. The largest size among the cavity's
    ''' ports, whatever their net, fills its empty non-drain, non-pilot ports, and this size is not
    ''' rounded to a drill diameter.
    ''' </summary>
    Private Sub ApplyCavityConnectionSize()

        Dim iCav As Short
        Dim ilPort As Short
        Dim oCav As Cavity
        Dim dPortDia As Double
        Dim dConnectionSize As Double

        For iCav = 1 To Me.NumberOfCavities
            oCav = GetCavity(iCav)
            'if there is more than one unique connection size
            dConnectionSize = GetCavityHoleSize(oCav)
            ' A cavity with no sized ordinary port returns zero and is skipped, so it waits for
            ' the net pass to seed it.
            If dConnectionSize > 0 Then
                'Apply the specialized connection size for empty ports with no connection
                For ilPort = 1 To oCav.NumberOfPorts
                    If EvaluateToDouble(oCav.GetPortConnHoleSize(ilPort)) = 0 Then

                        If Not oCav.GetIsDrainPort(ilPort) And Not oCav.GetIsPilotPort(ilPort) Then
                            'not a drain port so assign the min connection size
                            dPortDia = EvaluateToDouble(oCav.GetPortDia(ilPort))
                            If dPortDia = 0 Then dPortDia = EvaluateToDouble(oCav.MaxCircle12Dia)
                            If dConnectionSize < dPortDia And oCav.UseMaxPortDiameter = False Then
                                oCav.SetPortConnHoleSize(ilPort, dConnectionSize)
                            Else
                                oCav.SetPortConnHoleSize(ilPort, dPortDia)
                            End If
                        End If
                    End If
                Next ilPort
            End If
            oCav = Nothing
        Next iCav

    End Sub
    ''' <summary>
    ''' Returns the largest positive size among the cavity's non-drain, non-pilot ports, or 0 when
    ''' none of them has a size yet. oCav is not changed.
    ''' </summary>
    Private Function GetCavityHoleSize(ByRef oCav As Cavity) As Double

        Dim ilPort As Short
        Dim dConnectionSize As Double

        For ilPort = 1 To oCav.NumberOfPorts
            'if the connection size > previous then set to the current connection size
            If Not oCav.GetIsDrainPort(ilPort) And Not oCav.GetIsPilotPort(ilPort) Then
                If EvaluateToDouble(oCav.GetPortConnHoleSize(ilPort)) > 0 Then
                    If EvaluateToDouble(oCav.GetPortConnHoleSize(ilPort)) > dConnectionSize Then
                        dConnectionSize = EvaluateToDouble(oCav.GetPortConnHoleSize(ilPort))
                    End If
                End If
            End If
        Next ilPort
        GetCavityHoleSize = dConnectionSize

    End Function
    ''' <summary>
    ''' Returns False as soon as it finds a port with a non-blank net name and a zero size, and the
    ''' GoTo skips the remaining cavities. Drain and pilot ports on a net count too, so they must
    ''' also have a size.
    ''' </summary>
    Private Function AssignConnectionHoleSizeCompleted() As Boolean

        Dim bFlag As Boolean
        Dim iCav As Short
        Dim ilPort As Short
        Dim oCav As Cavity

        bFlag = True
        For iCav = 1 To Me.NumberOfCavities
            oCav = GetCavity(iCav)
            For ilPort = 1 To oCav.NumberOfPorts
                'Continue until all ports have a connection size
                'which is not a drain port
                If EvaluateToDouble(oCav.GetPortConnHoleSize(ilPort)) = 0 And Not Trim(oCav.GetPortNetName(ilPort)) = "" Then
                    bFlag = False
                    GoTo Lin999 'bFlag
                End If
            Next ilPort
            oCav = Nothing
        Next iCav
Lin999:
        AssignConnectionHoleSizeCompleted = bFlag

    End Function
    ''' <summary>
    ''' A Nothing argument is ignored. The collection is created on first use, so the other
    ''' cross-pilot methods must allow for it being Nothing.
    ''' </summary>
    Public Sub AddCrossPilotConnection(ByVal objCrossPilotConn As CrossPilotConnection)
        If objCrossPilotConn IsNot Nothing Then

            If collCrossPilotConnections Is Nothing Then
                collCrossPilotConnections = New Collection
            End If
            collCrossPilotConnections.Add(objCrossPilotConn)

        End If
    End Sub

    ''' <summary>
    ''' Index is one-based. An index outside 1 to Count adds an "Invalid Index" line to
    ''' StrErrorMessage, joined by a new line if a message is already there, and leaves the
    ''' collection unchanged. Any exception in the block is caught and discarded.
    ''' </summary>
    Public Sub RemoveCrossPilotConnection(ByVal index As Integer)
        Try
            If index <= 0 Or index > collCrossPilotConnections.Count Then
                If StrErrorMessage <> "" Then
                    StrErrorMessage = StrErrorMessage & vbNewLine & "Invalid Index " & index
                Else
                    StrErrorMessage = "Invalid Index " & index
                End If

                Exit Sub
            Else
                collCrossPilotConnections.Remove(index)
            End If

        Catch ex As Exception

        End Try
    End Sub

    Public Sub RemoveAllCrossPilotConnections()
        If collCrossPilotConnections IsNot Nothing Then
            ' Clear keeps the collection object, so the count reported afterwards is 0 and not
            ' taken from a missing collection.
            collCrossPilotConnections.Clear()
        End If
    End Sub

    Public Function GetNumberofCrossPilotConnections() As Integer
        If collCrossPilotConnections Is Nothing Then
            GetNumberofCrossPilotConnections = 0
        Else
            GetNumberofCrossPilotConnections = collCrossPilotConnections.Count
        End If
    End Function

    ''' <summary>
    ''' Uses the same index check and message as RemoveCrossPilotConnection and returns Nothing for
    ''' an invalid index. If an exception is caught, the function also ends with its default value,
    ''' Nothing.
    ''' </summary>
    Public Function GetCrossPilotConnection(ByVal index As Integer) As CrossPilotConnection
        Try
            If index <= 0 Or index > collCrossPilotConnections.Count Then
                If StrErrorMessage <> "" Then
                    StrErrorMessage = StrErrorMessage & vbNewLine & "Invalid Index " & index
                Else
                    StrErrorMessage = "Invalid Index " & index
                End If
                Return Nothing
            Else
                Return collCrossPilotConnections.Item(index)
            End If

        Catch ex As Exception

        End Try
    End Function
    ''' <summary>
    ''' Turns a size string into a number. It accepts plain numbers, simple fractions such as 3/8
    ''' (0.375) and a whole number joined to a fraction by one dash, such as 1-1/2 (1.5). Every
    ''' other form gives 0.
    ''' </summary>
    Public Function EvaluateToDouble(ByVal CDia As String) As Double

        Dim strTempCDia As String
        Dim strSplit() As String
        Dim strWholeValue As String
        Dim strFraction As String
        Dim strNumerator As String
        Dim strDenominator As String

        ' Remove leading and trailing spaces, if any.
        strTempCDia = Trim(CDia)

        If strTempCDia = "" Then
            EvaluateToDouble = 0#
            GoTo Lin999
        End If

        ' Check for a simple value first.
        If IsNumeric(strTempCDia) Then
            ' A plain number, including one with a leading minus, is converted at once and the
            ' rest is skipped.
            EvaluateToDouble = CDbl(strTempCDia)
            GoTo Lin999
        End If

        ' Not a simple value. Split the string up in terms of a dash.
        strSplit = Split(strTempCDia, "-")

        ' Exactly one dash gives two parts. Two numbers such as 1-2, a number after a non-number,
        ' and two fractions such as 1/2-1/3 all give 0. A leading minus on a fraction, as in -1/2,
        ' leaves an empty first part and also gives 0.
        If UBound(strSplit) = 1 Then
            'A value has been entered as a dash separated value
            'e.g. 1-2/3, 1-2, 2-3, 1/2-1/3
            ' or value and a fraction, like 1-2/3 or a series of fractions like 1/2-1/3

            ' See if the 1st and 2nd item can be parsed as numeric.

            ' but if both are fractions then cannot be parsed as numeric
            If Not IsNumeric(strSplit(0)) And Not IsNumeric(strSplit(1)) Then
            Else

                If IsNumeric(strSplit(0)) And Not IsNumeric(strSplit(1)) Then
                    ' The whole part looks OK.
                    ' The second part must be a fraction for this to be a valid entry.
                    strWholeValue = Trim(strSplit(0))
                    'We know that strSplt(1) is a fraction
                    ' Check the fraction for validity. Split up the nominator and denominator.
                    strFraction = strSplit(1)
                    strSplit = Split(strFraction, "/")

                    If UBound(strSplit) = 1 Then
                        ' Ensure that this is numeric.
                        If IsNumeric(strSplit(0)) And IsNumeric(strSplit(1)) Then
                            ' Try computing the numeric value.
                            strNumerator = Trim(strSplit(0))
                            strDenominator = Trim(strSplit(1))
                            ' Builds the mixed number over a common denominator. Example: 2-3/4
                            ' gives (2*4+3)/4, which is 2.75.
                            EvaluateToDouble = (CDbl(strWholeValue) * CDbl(strDenominator) + CDbl(strNumerator)) / CDbl(strDenominator)
                        Else
                            ' The nominator and the denominator cannot be parsed as numbers.
                            EvaluateToDouble = 0#
                        End If
                    Else
                        EvaluateToDouble = 0#
                    End If
                ElseIf Not IsNumeric(strSplit(0)) And IsNumeric(strSplit(1)) Then
                    EvaluateToDouble = 0#
                ElseIf IsNumeric(strSplit(0)) And IsNumeric(strSplit(1)) Then
                    EvaluateToDouble = 0#

                End If
            End If

        Else
            ' See if it is a fraction.
            strSplit = Split(strTempCDia, "/")
            ' Strings with no dash or more than one dash come here. Only a single slash between
            ' two numbers is accepted, so 1-2-3/4 gives 0.
            If UBound(strSplit) = 1 Then
                If IsNumeric(strSplit(0)) And IsNumeric(strSplit(1)) Then
                    strNumerator = Trim(strSplit(0))
                    strDenominator = Trim(strSplit(1))
                    ' This is Double division, so a zero denominator gives an infinite or NaN
                    ' result and not an error.
                    EvaluateToDouble = CDbl(strNumerator) / CDbl(strDenominator)
                Else
                    ' The nominator and the denominator cannot be parsed as numbers.
                    EvaluateToDouble = 0#
                End If
            Else
                ' The value entered is not numeric.
                EvaluateToDouble = 0#
            End If
        End If

Lin999:

    End Function

    ''' <summary>
    ''' Returns the Double unchanged, boxed as an Object, with no text formatting.
    ''' </summary>
    Public Function EvaluateToString(ByVal value As Double) As Object

        EvaluateToString = value

    End Function

    ''' <summary>
    ''' Returns the perpendicular distance from point P to the infinite line through S and E. It
    ''' divides the size of the two-dimensional cross product by the segment length. Example:
    ''' S(0,0), E(4,0) and P(1,3) give |-12|/4, which is 3. When S and E are the same point the
    ''' length is zero, so the result is not a finite distance.
    ''' </summary>
    Public Function DistanceFromPointToLine(ByVal Px As Double, ByVal Py As Double, ByVal Sx As Double, ByVal Sy As Double, ByVal Ex As Double, ByVal Ey As Double) As Double

        Dim dNumerator As Double
        Dim dLineLength As Double

        dNumerator = (Ex - Sx) * (Sy - Py) - (Sx - Px) * (Ey - Sy)
        dLineLength = Math.Sqrt((Ex - Sx) * (Ex - Sx) + (Ey - Sy) * (Ey - Sy))
        Return Math.Abs(dNumerator / dLineLength)

    End Function

    ''' <summary>
    ''' For each emboss text whose AttachedCavityID matches a cavity, calls FindStampingTextLocation
    ''' with coordinates starting at zero and the text's index, then stores the coordinates as the
    ''' text's origin. Texts with no matching cavity keep their origin.
    ''' </summary>
    Public Sub PlaceStampingTextWRTCavity()

        Dim i As Integer
        Dim oEmbossText As EmbossText
        Dim oCavity As Cavity
        Dim dTextHeight As Double
        Dim dTextSize As Double
        Dim dTextLength As Double

        For i = 1 To NoOfEmbossTexts
            oEmbossText = GetEmbossText(i)
            dTextHeight = CDbl(oEmbossText.TextHeight)
            dTextSize = CDbl(oEmbossText.TextHeight)
            dTextLength = oEmbossText.Text.Length
            oCavity = GetCavityByCavityID(oEmbossText.AttachedCavityID)
            If oCavity IsNot Nothing Then
                Dim dX As Double = 0
                Dim dY As Double = 0
                Dim dZ As Double = 0
                FindStampingTextLocation(dX, dY, dZ, oCavity, oEmbossText, i)
                ' The origin is written through a new GetEmbossText call by index, so it goes to
                ' the text at position i.
                GetEmbossText(i).OriginX = dX
                GetEmbossText(i).OriginY = dY
                GetEmbossText(i).OriginZ = dZ
            End If
        Next i

    End Sub

End Class

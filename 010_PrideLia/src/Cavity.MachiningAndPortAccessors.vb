' Stores and reads back a cavity's numbered attributes: seven machining slots, seven callout
' slots, six ports kept in two parallel sets (primary and bottom-to-top), and thirteen circles.
' Each value sits in its own field and is reached through a Select Case on the caller's index.
' Setters ignore an index outside their range, and getters then return Nothing, so callers must
' keep to 1–7, 1–6 or 0–12 as each family allows. The port diameter getters feed GetIsBottomPort
' and its bottom-to-top twin, which classify a port when CavityType is "CV". The remaining methods
' read CavityType, Free1 and Free2 to derive type-specific values, append to StrErrorMessage when
' the cavity has the wrong type, and in GetPointOnFace shift the block-space center along the
' cavity axis for sun cavities.
Partial Public Class Cavity


#Region "METHODS"

    ''' <summary>
    ''' Stores machineString in the operation slot named by vData. Only 1 to 7 match, and any other
    ''' value leaves every slot unchanged. The Function has no As clause, so it returns Object and
    ''' hands back Nothing to the caller.
    ''' </summary>
    Public Function SetMachineOperation(ByVal vData As Short, ByVal machineString As String)
        Select Case vData
            Case 1

                mvarMachineOperation1 = machineString


            Case 2

                mvarMachineOperation2 = machineString


            Case 3
                mvarMachineOperation3 = machineString


            Case 4
                mvarMachineOperation4 = machineString


            Case 5
                mvarMachineOperation5 = machineString


            Case 6
                mvarMachineOperation6 = machineString


            Case 7
                mvarMachineOperation7 = machineString

        End Select

    End Function

    ''' <summary>
    ''' Reads the operation slot that SetMachineOperation filled for the same index. For vData
    ''' outside 1 to 7 no Case matches, tmpStr is never assigned and Nothing is returned.
    ''' </summary>
    Public Function GetMachineOperation(ByVal vData As Short) As String
        Dim tmpStr As String
        Select Case vData
            Case 1
                tmpStr = mvarMachineOperation1
            Case 2
                tmpStr = mvarMachineOperation2
            Case 3
                tmpStr = mvarMachineOperation3
            Case 4
                tmpStr = mvarMachineOperation4
            Case 5
                tmpStr = mvarMachineOperation5
            Case 6
                tmpStr = mvarMachineOperation6
            Case 7
                tmpStr = mvarMachineOperation7
        End Select

        Return tmpStr
    End Function

    ''' <summary>
    ''' Uses the same slot scheme as SetMachineOperation, but for diameter text. The value is kept
    ''' as a string, so no number is parsed or checked here.
    ''' </summary>
    Public Function SetMachineDia(ByVal vData As Short, ByVal machineString As String)
        Select Case vData
            Case 1

                mvarMachineDia1 = machineString


            Case 2

                mvarMachineDia2 = machineString


            Case 3
                mvarMachineDia3 = machineString


            Case 4
                mvarMachineDia4 = machineString


            Case 5
                mvarMachineDia5 = machineString


            Case 6
                mvarMachineDia6 = machineString


            Case 7
                mvarMachineDia7 = machineString

        End Select
    End Function

    ''' <summary>
    ''' Pairs with SetMachineDia: index 3 returns whatever was last stored with SetMachineDia(3,
    ''' ...), and an unmatched index yields Nothing.
    ''' </summary>
    Public Function GetMachineDia(ByVal vData As Short) As String
        Dim tmpStr As String
        Select Case vData
            Case 1
                tmpStr = mvarMachineDia1
            Case 2
                tmpStr = mvarMachineDia2
            Case 3
                tmpStr = mvarMachineDia3
            Case 4
                tmpStr = mvarMachineDia4
            Case 5
                tmpStr = mvarMachineDia5
            Case 6
                tmpStr = mvarMachineDia6
            Case 7
                tmpStr = mvarMachineDia7
        End Select

        Return tmpStr
    End Function

    ''' <summary>
    ''' Depth values go into their own seven fields, separate from the diameter and tool slots, so
    ''' setting depth 2 never changes diameter 2.
    ''' </summary>
    Public Function SetMachineDepth(ByVal vData As Short, ByVal machineString As String)
        Select Case vData
            Case 1

                mvarMachineDepth1 = machineString


            Case 2

                mvarMachineDepth2 = machineString


            Case 3
                mvarMachineDepth3 = machineString


            Case 4
                mvarMachineDepth4 = machineString


            Case 5
                mvarMachineDepth5 = machineString


            Case 6
                mvarMachineDepth6 = machineString


            Case 7
                mvarMachineDepth7 = machineString

        End Select
    End Function

    ''' <summary>
    ''' Returns the depth text for slot 1 to 7 unchanged. Any other index returns Nothing because
    ''' tmpStr stays unassigned.
    ''' </summary>
    Public Function GetMachineDepth(ByVal vData As Short) As String
        Dim tmpStr As String
        Select Case vData
            Case 1
                tmpStr = mvarMachineDepth1
            Case 2
                tmpStr = mvarMachineDepth2
            Case 3
                tmpStr = mvarMachineDepth3
            Case 4
                tmpStr = mvarMachineDepth4
            Case 5
                tmpStr = mvarMachineDepth5
            Case 6
                tmpStr = mvarMachineDepth6
            Case 7
                tmpStr = mvarMachineDepth7
        End Select

        Return tmpStr
    End Function

    ''' <summary>
    ''' Tool slot setter with the same 1 to 7 range. An out-of-range vData is dropped and nothing is
    ''' recorded in StrErrorMessage.
    ''' </summary>
    Public Function SetMachineTool(ByVal vData As Short, ByVal machineString As String)
        Select Case vData
            Case 1

                mvarMachineTool1 = machineString


            Case 2

                mvarMachineTool2 = machineString


            Case 3
                mvarMachineTool3 = machineString


            Case 4
                mvarMachineTool4 = machineString


            Case 5
                mvarMachineTool5 = machineString


            Case 6
                mvarMachineTool6 = machineString


            Case 7
                mvarMachineTool7 = machineString

        End Select
    End Function

    ''' <summary>
    ''' Reads tool slot vData. The same index reads the matching entry across the four machining
    ''' field sets, and callers must keep those sets aligned themselves because no code here links
    ''' them.
    ''' </summary>
    Public Function GetMachineTool(ByVal vData As Short) As String
        Dim tmpStr As String
        Select Case vData
            Case 1
                tmpStr = mvarMachineTool1
            Case 2
                tmpStr = mvarMachineTool2
            Case 3
                tmpStr = mvarMachineTool3
            Case 4
                tmpStr = mvarMachineTool4
            Case 5
                tmpStr = mvarMachineTool5
            Case 6
                tmpStr = mvarMachineTool6
            Case 7
                tmpStr = mvarMachineTool7
        End Select

        Return tmpStr
    End Function

    ''' <summary>
    ''' Callout names use a second group of seven slots, separate from the machining slots but keyed
    ''' by the same 1 to 7 index.
    ''' </summary>
    Public Function SetCallOutName(ByVal vData As Short, ByVal CallOutString As String)
        Select Case vData
            Case 1

                mvarCalloutName1 = CallOutString


            Case 2

                mvarCalloutName2 = CallOutString


            Case 3
                mvarCalloutName3 = CallOutString


            Case 4
                mvarCalloutName4 = CallOutString


            Case 5
                mvarCalloutName5 = CallOutString


            Case 6
                mvarCalloutName6 = CallOutString


            Case 7
                mvarCalloutName7 = CallOutString

        End Select
    End Function

    ''' <summary>
    ''' Returns the callout name stored for vData, or Nothing when vData is outside 1 to 7.
    ''' </summary>
    Public Function GetCallOutName(ByVal vData As Short) As String
        Dim tmpStr As String
        Select Case vData
            Case 1
                tmpStr = mvarCalloutName1
            Case 2
                tmpStr = mvarCalloutName2
            Case 3
                tmpStr = mvarCalloutName3
            Case 4
                tmpStr = mvarCalloutName4
            Case 5
                tmpStr = mvarCalloutName5
            Case 6
                tmpStr = mvarCalloutName6
            Case 7
                tmpStr = mvarCalloutName7
        End Select

        Return tmpStr
    End Function

    ''' <summary>
    ''' Stores callout diameter text. Like every setter in this group it does no parsing, so a
    ''' non-numeric value is accepted here.
    ''' </summary>
    Public Function SetCallOutDia(ByVal vData As Short, ByVal CallOutString As String)
        Select Case vData
            Case 1

                mvarCalloutDia1 = CallOutString


            Case 2

                mvarCalloutDia2 = CallOutString


            Case 3
                mvarCalloutDia3 = CallOutString


            Case 4
                mvarCalloutDia4 = CallOutString


            Case 5
                mvarCalloutDia5 = CallOutString


            Case 6
                mvarCalloutDia6 = CallOutString


            Case 7
                mvarCalloutDia7 = CallOutString

        End Select
    End Function

    ''' <summary>
    ''' Returns the callout diameter text for slot 1 to 7, and Nothing for any other index.
    ''' </summary>
    Public Function GetCallOutDia(ByVal vData As Short) As String
        Dim tmpStr As String
        Select Case vData
            Case 1
                tmpStr = mvarCalloutDia1
            Case 2
                tmpStr = mvarCalloutDia2
            Case 3
                tmpStr = mvarCalloutDia3
            Case 4
                tmpStr = mvarCalloutDia4
            Case 5
                tmpStr = mvarCalloutDia5
            Case 6
                tmpStr = mvarCalloutDia6
            Case 7
                tmpStr = mvarCalloutDia7
        End Select

        Return tmpStr
    End Function

    ''' <summary>
    ''' Callout depth setter. Writing slot 5 twice keeps only the later string.
    ''' </summary>
    Public Function SetCallOutDepth(ByVal vData As Short, ByVal CallOutString As String)
        Select Case vData
            Case 1

                mvarCalloutDepth1 = CallOutString


            Case 2

                mvarCalloutDepth2 = CallOutString


            Case 3
                mvarCalloutDepth3 = CallOutString


            Case 4
                mvarCalloutDepth4 = CallOutString


            Case 5
                mvarCalloutDepth5 = CallOutString


            Case 6
                mvarCalloutDepth6 = CallOutString


            Case 7
                mvarCalloutDepth7 = CallOutString

        End Select
    End Function

    ''' <summary>
    ''' Reads callout depth slot vData, and an unmatched index returns Nothing.
    ''' </summary>
    Public Function GetCallOutDepth(ByVal vData As Short) As String
        Dim tmpStr As String
        Select Case vData
            Case 1
                tmpStr = mvarCalloutDepth1
            Case 2
                tmpStr = mvarCalloutDepth2
            Case 3
                tmpStr = mvarCalloutDepth3
            Case 4
                tmpStr = mvarCalloutDepth4
            Case 5
                tmpStr = mvarCalloutDepth5
            Case 6
                tmpStr = mvarCalloutDepth6
            Case 7
                tmpStr = mvarCalloutDepth7
        End Select

        Return tmpStr
    End Function

    ''' <summary>
    ''' Callout code setter for slots 1 to 7. Any other index is ignored.
    ''' </summary>
    Public Function SetCallOutCode(ByVal vData As Short, ByVal CallOutString As String)
        Select Case vData
            Case 1

                mvarCalloutCode1 = CallOutString


            Case 2

                mvarCalloutCode2 = CallOutString


            Case 3
                mvarCalloutCode3 = CallOutString


            Case 4
                mvarCalloutCode4 = CallOutString


            Case 5
                mvarCalloutCode5 = CallOutString


            Case 6
                mvarCalloutCode6 = CallOutString


            Case 7
                mvarCalloutCode7 = CallOutString

        End Select
    End Function


    ''' <summary>
    ''' Returns the callout code stored by SetCallOutCode for the same index, or Nothing outside 1
    ''' to 7.
    ''' </summary>
    Public Function GetCallOutCode(ByVal vData As Short) As String
        Dim tmpStr As String
        Select Case vData
            Case 1
                tmpStr = mvarCalloutCode1
            Case 2
                tmpStr = mvarCalloutCode2
            Case 3
                tmpStr = mvarCalloutCode3
            Case 4
                tmpStr = mvarCalloutCode4
            Case 5
                tmpStr = mvarCalloutCode5
            Case 6
                tmpStr = mvarCalloutCode6
            Case 7
                tmpStr = mvarCalloutCode7
        End Select

        Return tmpStr
    End Function

    ''' <summary>
    ''' Bottom-to-top counterpart of GetIsBottomPort that reads the BTT diameter fields instead of
    ''' the primary ones. The two results can differ because each port set is filled by its own
    ''' setters.
    ''' </summary>
    Friend Function GetIsBottomPortBottomToTopOrder(ByVal pIndex As Short) As Boolean
        ' UCase makes the type check case-insensitive, so "cv" and "Cv" both take the diameter
        ' test. Every other type is reported as a bottom port without looking at the port.
        If UCase(CavityType) = "CV" Then

            ' pIndex must be 1 to 6, because otherwise the getter returns Nothing and calling Trim
            ' on it throws a NullReferenceException. A blank or whitespace-only diameter counts as
            ' a bottom port.
            If GetPortDiaBottomtoTopOrder(pIndex).Trim = String.Empty Then
                Return True
            ElseIf EvaluateToDouble(GetPortDiaBottomtoTopOrder(pIndex)) < 0.00001 Then
                ' A diameter whose EvaluateToDouble result is below 0.00001 is treated as zero.
                ' For example, a result of 0 or 0.000001 gives True while 0.5 falls through to
                ' False, and negative results also give True.
                Return True
            Else
                Return False
            End If

        Else
            ' For a non-CV cavity every index returns True, including indexes outside 1 to 6,
            ' since no port field is read on this path.
            Return True
        End If

    End Function

    ''' <summary>
    ''' Classifies primary-order port pIndex. For a "CV" cavity, a port with a blank or near-zero
    ''' diameter is a bottom port, and for any other cavity type the answer is always True.
    ''' </summary>
    Public Function GetIsBottomPort(ByVal pIndex As Short) As Boolean
        ' Uses the same case-insensitive type test as the bottom-to-top version, so both methods
        ' agree on which cavities get their ports examined.
        If UCase(CavityType) = "CV" Then

            ' Trim is applied to GetPortDia's result, so pIndex must fall in 1 to 6 or the Nothing
            ' returned for other values throws. A value of "  " counts as empty here.
            If GetPortDia(pIndex).Trim = String.Empty Then
                Return True
            ElseIf EvaluateToDouble(GetPortDia(pIndex)) < 0.00001 Then
                ' The 0.00001 threshold absorbs tiny evaluated values: a result of 0.000004 is
                ' still a bottom port, while 0.01 is not.
                Return True
            Else
                Return False
            End If

        Else
            ' Non-CV path, where no port data is consulted.
            Return True
        End If

    End Function


    ''' <summary>
    ''' Writes the net name for port 1 to 6 in primary order. The result is True for every nIndex,
    ''' including ones that matched no port.
    ''' </summary>
    Public Function SetPortNetName(ByVal nIndex As Short, ByVal vData As String) As Boolean

        Select Case nIndex
            Case 1
                mvarPort1NetName = vData
            Case 2
                mvarPort2NetName = vData
            Case 3
                mvarPort3NetName = vData
            Case 4
                mvarPort4NetName = vData
            Case 5
                mvarPort5NetName = vData
            Case 6
                mvarPort6NetName = vData

        End Select

        Return True

    End Function

    ''' <summary>
    ''' Friend, so only code in the same assembly fills the bottom-to-top net names. These fields
    ''' are separate from the primary net-name fields and are not derived from them here.
    ''' </summary>
    Friend Function SetPortNetNameBottomtoTopOrder(ByVal nIndex As Short, ByVal vData As String) As Boolean

        Select Case nIndex
            Case 1
                mvarBTTPort1NetName = vData
            Case 2
                mvarBTTPort2NetName = vData
            Case 3
                mvarBTTPort3NetName = vData
            Case 4
                mvarBTTPort4NetName = vData
            Case 5
                mvarBTTPort5NetName = vData
            Case 6
                mvarBTTPort6NetName = vData

        End Select

        Return True

    End Function

    ''' <summary>
    ''' Stores diameter text for primary port nIndex. This is the value GetIsBottomPort later trims
    ''' and evaluates, so writing "" or "0" for a CV cavity makes that port read as a bottom port.
    ''' </summary>
    Public Function SetPortDia(ByVal nIndex As Short, ByVal vData As String) As Boolean

        Select Case nIndex
            Case 1
                mvarPort1Diameter = vData
            Case 2
                mvarPort2Diameter = vData
            Case 3
                mvarPort3Diameter = vData
            Case 4
                mvarPort4Diameter = vData
            Case 5
                mvarPort5Diameter = vData
            Case 6
                mvarPort6Diameter = vData

        End Select

        Return True

    End Function

    ''' <summary>
    ''' Bottom-to-top diameter setter, read back by GetPortDiaBottomtoTopOrder and
    ''' GetIsBottomPortBottomToTopOrder. The index range is 1 to 6, and True is returned for any
    ''' index.
    ''' </summary>
    Friend Function SetPortDiaBottomtoTopOrder(ByVal nIndex As Short, ByVal vData As String) As Boolean

        Select Case nIndex
            Case 1
                mvarBTTPort1Diameter = vData
            Case 2
                mvarBTTPort2Diameter = vData
            Case 3
                mvarBTTPort3Diameter = vData
            Case 4
                mvarBTTPort4Diameter = vData
            Case 5
                mvarBTTPort5Diameter = vData
            Case 6
                mvarBTTPort6Diameter = vData

        End Select

        Return True

    End Function


    ''' <summary>
    ''' Stores depth text for primary port 1 to 6. Other indexes are ignored and True is still
    ''' returned.
    ''' </summary>
    Public Function SetPortDepth(ByVal nIndex As Short, ByVal vData As String) As Boolean

        Select Case nIndex
            Case 1
                mvarPort1Depth = vData
            Case 2
                mvarPort2Depth = vData
            Case 3
                mvarPort3Depth = vData
            Case 4
                mvarPort4Depth = vData
            Case 5
                mvarPort5Depth = vData
            Case 6
                mvarPort6Depth = vData

        End Select

        Return True

    End Function

    ''' <summary>
    ''' Bottom-to-top depth setter. It is Friend like the other BTT setters, while its getter is
    ''' Public, so callers outside the assembly can read this set but not write it.
    ''' </summary>
    Friend Function SetPortDepthBottomtoTopOrder(ByVal nIndex As Short, ByVal vData As String) As Boolean

        Select Case nIndex
            Case 1
                mvarBTTPort1Depth = vData
            Case 2
                mvarBTTPort2Depth = vData
            Case 3
                mvarBTTPort3Depth = vData
            Case 4
                mvarBTTPort4Depth = vData
            Case 5
                mvarBTTPort5Depth = vData
            Case 6
                mvarBTTPort6Depth = vData

        End Select

        Return True

    End Function

    ''' <summary>
    ''' Records, as a string, which cavity port nIndex connects to. No code here checks that the
    ''' named cavity exists.
    ''' </summary>
    Public Function SetPortConnectingCavity(ByVal nIndex As Short, ByVal vData As String) As Boolean

        Select Case nIndex
            Case 1
                mvarPort1ConnectingCavity = vData
            Case 2
                mvarPort2ConnectingCavity = vData
            Case 3
                mvarPort3ConnectingCavity = vData
            Case 4
                mvarPort4ConnectingCavity = vData
            Case 5
                mvarPort5ConnectingCavity = vData
            Case 6
                mvarPort6ConnectingCavity = vData

        End Select

        Return True

    End Function

    ''' <summary>
    ''' Bottom-to-top twin of SetPortConnectingCavity. Neither setter writes the other set, so
    ''' keeping both sets consistent is the caller's job.
    ''' </summary>
    Friend Function SetPortConnectingCavityBottomtoTopOrder(ByVal nIndex As Short, ByVal vData As String) As Boolean

        Select Case nIndex
            Case 1
                mvarBTTPort1ConnectingCavity = vData
            Case 2
                mvarBTTPort2ConnectingCavity = vData
            Case 3
                mvarBTTPort3ConnectingCavity = vData
            Case 4
                mvarBTTPort4ConnectingCavity = vData
            Case 5
                mvarBTTPort5ConnectingCavity = vData
            Case 6
                mvarBTTPort6ConnectingCavity = vData

        End Select

        Return True

    End Function

    ''' <summary>
    ''' Returns the connecting-cavity string for primary port 1 to 6. For any other nIndex no Case
    ''' returns, so the function falls off its end and yields Nothing, the default for String.
    ''' </summary>
    Public Function GetPortConnectingCavity(ByVal nIndex As Short) As String

        Select Case nIndex
            Case 1
                Return mvarPort1ConnectingCavity
            Case 2
                Return mvarPort2ConnectingCavity
            Case 3
                Return mvarPort3ConnectingCavity
            Case 4
                Return mvarPort4ConnectingCavity
            Case 5
                Return mvarPort5ConnectingCavity
            Case 6
                Return mvarPort6ConnectingCavity

        End Select

    End Function

    ''' <summary>
    ''' Same lookup over the bottom-to-top fields. Index 1 here reads mvarBTTPort1ConnectingCavity,
    ''' which is set only through SetPortConnectingCavityBottomtoTopOrder.
    ''' </summary>
    Public Function GetPortConnectingCavityBottomtoTopOrder(ByVal nIndex As Short) As String

        Select Case nIndex
            Case 1
                Return mvarBTTPort1ConnectingCavity
            Case 2
                Return mvarBTTPort2ConnectingCavity
            Case 3
                Return mvarBTTPort3ConnectingCavity
            Case 4
                Return mvarBTTPort4ConnectingCavity
            Case 5
                Return mvarBTTPort5ConnectingCavity
            Case 6
                Return mvarBTTPort6ConnectingCavity

        End Select

    End Function

    ''' <summary>
    ''' Returns the net name for primary port 1 to 6, or Nothing for any other index.
    ''' </summary>
    Public Function GetPortNetName(ByVal nIndex As Short) As String

        Select Case nIndex
            Case 1
                Return mvarPort1NetName
            Case 2
                Return mvarPort2NetName
            Case 3
                Return mvarPort3NetName
            Case 4
                Return mvarPort4NetName
            Case 5
                Return mvarPort5NetName
            Case 6
                Return mvarPort6NetName

        End Select

    End Function

    ''' <summary>
    ''' Net-name lookup in bottom-to-top order, backed by the fields that
    ''' SetPortNetNameBottomtoTopOrder writes.
    ''' </summary>
    Public Function GetPortNetNameBottomtoTopOrder(ByVal nIndex As Short) As String

        Select Case nIndex
            Case 1
                Return mvarBTTPort1NetName
            Case 2
                Return mvarBTTPort2NetName
            Case 3
                Return mvarBTTPort3NetName
            Case 4
                Return mvarBTTPort4NetName
            Case 5
                Return mvarBTTPort5NetName
            Case 6
                Return mvarBTTPort6NetName

        End Select

    End Function

    ''' <summary>
    ''' Primary-order depth lookup that returns the stored string unparsed, or Nothing outside 1 to
    ''' 6.
    ''' </summary>
    Public Function GetPortDepth(ByVal nIndex As Short) As String

        Select Case nIndex
            Case 1
                Return mvarPort1Depth
            Case 2
                Return mvarPort2Depth
            Case 3
                Return mvarPort3Depth
            Case 4
                Return mvarPort4Depth
            Case 5
                Return mvarPort5Depth
            Case 6
                Return mvarPort6Depth

        End Select

    End Function

    ''' <summary>
    ''' Bottom-to-top depth lookup with the same 1 to 6 range and Nothing for other indexes.
    ''' </summary>
    Public Function GetPortDepthBottomtoTopOrder(ByVal nIndex As Short) As String

        Select Case nIndex
            Case 1
                Return mvarBTTPort1Depth
            Case 2
                Return mvarBTTPort2Depth
            Case 3
                Return mvarBTTPort3Depth
            Case 4
                Return mvarBTTPort4Depth
            Case 5
                Return mvarBTTPort5Depth
            Case 6
                Return mvarBTTPort6Depth

        End Select

    End Function
    ''' <summary>
    ''' Returns primary-order diameter text. GetIsBottomPort depends on this returning a non-Nothing
    ''' string for the index it passes.
    ''' </summary>
    Public Function GetPortDia(ByVal nIndex As Short) As String

        Select Case nIndex
            Case 1
                Return mvarPort1Diameter
            Case 2
                Return mvarPort2Diameter
            Case 3
                Return mvarPort3Diameter
            Case 4
                Return mvarPort4Diameter
            Case 5
                Return mvarPort5Diameter
            Case 6
                Return mvarPort6Diameter

        End Select

    End Function

    ''' <summary>
    ''' Returns bottom-to-top diameter text, which GetIsBottomPortBottomToTopOrder trims and
    ''' evaluates.
    ''' </summary>
    Public Function GetPortDiaBottomtoTopOrder(ByVal nIndex As Short) As String

        Select Case nIndex
            Case 1
                Return mvarBTTPort1Diameter
            Case 2
                Return mvarBTTPort2Diameter
            Case 3
                Return mvarBTTPort3Diameter
            Case 4
                Return mvarBTTPort4Diameter
            Case 5
                Return mvarBTTPort5Diameter
            Case 6
                Return mvarBTTPort6Diameter

        End Select

    End Function

    ''' <summary>
    ''' Returns the display name for primary port 1 to 6. No fallback to the net name is made when
    ''' it is empty.
    ''' </summary>
    Public Function GetPortDisplayName(ByVal nIndex As Short) As String

        Select Case nIndex
            Case 1
                Return mvarPort1DisplayName
            Case 2
                Return mvarPort2DisplayName
            Case 3
                Return mvarPort3DisplayName
            Case 4
                Return mvarPort4DisplayName
            Case 5
                Return mvarPort5DisplayName
            Case 6
                Return mvarPort6DisplayName

        End Select

    End Function

    ''' <summary>
    ''' Returns the display name in bottom-to-top order, or Nothing for an index outside 1 to 6.
    ''' </summary>
    Public Function GetPortDisplayNameBottomtoTopOrder(ByVal nIndex As Short) As String

        Select Case nIndex
            Case 1
                Return mvarBTTPort1DisplayName
            Case 2
                Return mvarBTTPort2DisplayName
            Case 3
                Return mvarBTTPort3DisplayName
            Case 4
                Return mvarBTTPort4DisplayName
            Case 5
                Return mvarBTTPort5DisplayName
            Case 6
                Return mvarBTTPort6DisplayName

        End Select

    End Function

    ''' <summary>
    ''' Stores the display name for primary port nIndex and returns True for every index.
    ''' </summary>
    Public Function SetPortDisplayName(ByVal nIndex As Short, ByVal vData As String) As Boolean

        Select Case nIndex
            Case 1
                mvarPort1DisplayName = vData
            Case 2
                mvarPort2DisplayName = vData
            Case 3
                mvarPort3DisplayName = vData
            Case 4
                mvarPort4DisplayName = vData
            Case 5
                mvarPort5DisplayName = vData
            Case 6
                mvarPort6DisplayName = vData

        End Select

        Return True

    End Function

    ''' <summary>
    ''' Friend setter for bottom-to-top display names, read back by
    ''' GetPortDisplayNameBottomtoTopOrder.
    ''' </summary>
    Friend Function SetPortDisplayNameBottomtoTopOrder(ByVal nIndex As Short, ByVal vData As String) As Boolean

        Select Case nIndex
            Case 1
                mvarBTTPort1DisplayName = vData
            Case 2
                mvarBTTPort2DisplayName = vData
            Case 3
                mvarBTTPort3DisplayName = vData
            Case 4
                mvarBTTPort4DisplayName = vData
            Case 5
                mvarBTTPort5DisplayName = vData
            Case 6
                mvarBTTPort6DisplayName = vData

        End Select

        Return True

    End Function

    ''' <summary>
    ''' Circle attributes are zero-based: indexes 0 through 12 give thirteen slots, unlike the
    ''' one-based port and machining slots. The angle is kept as text, so SetCircleAngle(0, "45")
    ''' stores "45" without conversion.
    ''' </summary>
    Public Function SetCircleAngle(ByVal nIndex As Short, ByVal vData As String) As Boolean

        Select Case nIndex

            ' Case 0 is a real slot here, so a loop over circles must start at 0 to reach
            ' mvarCircle0Angle.
            Case 0
                mvarCircle0Angle = vData
            Case 1
                mvarCircle1Angle = vData
            Case 2
                mvarCircle2Angle = vData
            Case 3
                mvarCircle3Angle = vData
            Case 4
                mvarCircle4Angle = vData
            Case 5
                mvarCircle5Angle = vData
            Case 6
                mvarCircle6Angle = vData
            Case 7
                mvarCircle7Angle = vData
            Case 8
                mvarCircle8Angle = vData
            Case 9
                mvarCircle9Angle = vData
            Case 10
                mvarCircle10Angle = vData
            Case 11
                mvarCircle11Angle = vData
            Case 12
                mvarCircle12Angle = vData

        End Select

        Return True

    End Function

    ''' <summary>
    ''' Sets the depth for circle 0 to 12. It returns True for every index, including 13 or -1,
    ''' which store nothing.
    ''' </summary>
    Public Function SetCircleDepth(ByVal nIndex As Short, ByVal vData As String) As Boolean

        Select Case nIndex

            Case 0
                mvarCircle0Depth = vData

            Case 1
                mvarCircle1Depth = vData

            Case 2
                mvarCircle2Depth = vData

            Case 3
                mvarCircle3Depth = vData

            Case 4
                mvarCircle4Depth = vData

            Case 5
                mvarCircle5Depth = vData

            Case 6
                mvarCircle6Depth = vData

            Case 7
                mvarCircle7Depth = vData

            Case 8
                mvarCircle8Depth = vData

            Case 9
                mvarCircle9Depth = vData

            Case 10
                mvarCircle10Depth = vData

            Case 11
                mvarCircle11Depth = vData

            Case 12
                mvarCircle12Depth = vData

        End Select

        Return True

    End Function

    ''' <summary>
    ''' Sets the diameter for circle 0 to 12. Other indexes are skipped in the same way, and the
    ''' result is True regardless.
    ''' </summary>
    Public Function SetCircleDia(ByVal nIndex As Short, ByVal vData As String) As Boolean

        Select Case nIndex

            Case 0
                mvarCircle0Dia = vData
            Case 1
                mvarCircle1Dia = vData

            Case 2
                mvarCircle2Dia = vData

            Case 3
                mvarCircle3Dia = vData

            Case 4
                mvarCircle4Dia = vData

            Case 5
                mvarCircle5Dia = vData

            Case 6
                mvarCircle6Dia = vData

            Case 7
                mvarCircle7Dia = vData

            Case 8
                mvarCircle8Dia = vData

            Case 9
                mvarCircle9Dia = vData

            Case 10
                mvarCircle10Dia = vData

            Case 11
                mvarCircle11Dia = vData

            Case 12
                mvarCircle12Dia = vData

        End Select

        Return True

    End Function

    ''' <summary>
    ''' Reads the angle for circle 0 to 12. Outside that range the function ends without a Return
    ''' and gives Nothing.
    ''' </summary>
    Public Function GetCircleAngle(ByVal nIndex As Short) As String

        Select Case nIndex
            Case 0
                Return mvarCircle0Angle
            Case 1
                Return mvarCircle1Angle

            Case 2
                Return mvarCircle2Angle

            Case 3
                Return mvarCircle3Angle

            Case 4
                Return mvarCircle4Angle

            Case 5
                Return mvarCircle5Angle

            Case 6
                Return mvarCircle6Angle

            Case 7
                Return mvarCircle7Angle

            Case 8
                Return mvarCircle8Angle

            Case 9
                Return mvarCircle9Angle

            Case 10
                Return mvarCircle10Angle

            Case 11
                Return mvarCircle11Angle

            Case 12
                Return mvarCircle12Angle

        End Select


    End Function

    ''' <summary>
    ''' Depth lookup for circle 0 to 12 that reads back what SetCircleDepth stored.
    ''' </summary>
    Public Function GetCircleDepth(ByVal nIndex As Short) As String

        Select Case nIndex

            Case 0
                Return mvarCircle0Depth

            Case 1
                Return mvarCircle1Depth

            Case 2
                Return mvarCircle2Depth

            Case 3
                Return mvarCircle3Depth

            Case 4
                Return mvarCircle4Depth

            Case 5
                Return mvarCircle5Depth

            Case 6
                Return mvarCircle6Depth

            Case 7
                Return mvarCircle7Depth

            Case 8
                Return mvarCircle8Depth

            Case 9
                Return mvarCircle9Depth

            Case 10
                Return mvarCircle10Depth

            Case 11
                Return mvarCircle11Depth

            Case 12
                Return mvarCircle12Depth

        End Select


    End Function

    ''' <summary>
    ''' Diameter lookup for circle 0 to 12 that returns the text last stored by SetCircleDia.
    ''' </summary>
    Public Function GetCircleDia(ByVal nIndex As Short) As String

        Select Case nIndex
            Case 0
                Return mvarCircle0Dia

            Case 1
                Return mvarCircle1Dia

            Case 2
                Return mvarCircle2Dia

            Case 3
                Return mvarCircle3Dia

            Case 4
                Return mvarCircle4Dia

            Case 5
                Return mvarCircle5Dia

            Case 6
                Return mvarCircle6Dia

            Case 7
                Return mvarCircle7Dia

            Case 8
                Return mvarCircle8Dia

            Case 9
                Return mvarCircle9Dia

            Case 10
                Return mvarCircle10Dia

            Case 11
                Return mvarCircle11Dia

            Case 12
                Return mvarCircle12Dia

        End Select


    End Function


    ''' <summary>
    ''' Returns True only when Free1 holds text and the cavity is not an undercut. For undercuts
    ''' Free1 is read instead by GetReferenceID.
    ''' </summary>
    Public Function IsOriface() As Boolean
        ' Visual Basic's string comparison treats Nothing as "", so an unset Free1 gives False.
        ' And does not short-circuit, so both conditions are evaluated every time.
        If Free1 <> "" And UCase(CavityType) <> "UNDERCUT" Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Gives a point on the cavity's face in block coordinates: the stored center, moved along the
    ''' cavity axis by OffsetDistance for sun cavities.
    ''' </summary>
    Public Function GetPointOnFace() As CenterPoint

        Dim x As Double
        Dim y As Double
        Dim z As Double
        Dim pCenter As CenterPoint

        If IsSunCavity Then
            ' Scales each axis component by OffsetDistance, so the shift length equals
            ' OffsetDistance only when CavityAxis has unit length. For example, axis (0, 0, 1) and
            ' offset 3 give a shift of (0, 0, 3).
            x = Me.OffsetDistance * Me.CavityAxis.X
            y = Me.OffsetDistance * Me.CavityAxis.Y
            z = Me.OffsetDistance * Me.CavityAxis.Z

            'find new position
            x = Me.CavityCenterBlockCord.X + x
            ' Continuing the example, a center of (10, 20, 5) becomes (10, 20, 8). A negative
            ' OffsetDistance moves the point against the axis direction.
            y = Me.CavityCenterBlockCord.Y + y
            z = Me.CavityCenterBlockCord.Z + z

            ' A new CenterPoint is built for the shifted position, so CavityCenterBlockCord is not
            ' written on this path.
            Dim point As New CenterPoint
            point.X = x
            point.Y = y
            point.Z = z

            Return point

        Else
            ' Non-sun cavities use the stored center as the face point with no offset applied.
            Return Me.CavityCenterBlockCord
        End If


    End Function

    ''' <summary>
    ''' For an undercut, Free1 holds the reference ID and is returned as is. For other types no
    ''' Return runs, so the caller gets Nothing and must check StrErrorMessage to tell the two cases
    ''' apart.
    ''' </summary>
    Public Function GetReferenceID() As String
        'If the function is called for a non Undercut cavity record an error message
        If UCase(CavityType) = "UNDERCUT" Then
            Return Free1
        Else
            ' Messages accumulate: a later failure appends a new line after vbCrLf instead of
            ' replacing the earlier text.
            If StrErrorMessage <> "" Then
                StrErrorMessage = StrErrorMessage & vbCrLf & "This Cavity is not an Undercut"
            Else
                StrErrorMessage = "This Cavity is not an Undercut"
            End If
        End If

    End Function

    ''' <summary>
    ''' Slot width is parsed from Free2 with CDbl, so a non-numeric Free2 on a slot cavity throws
    ''' InvalidCastException. For a non-slot cavity the function returns 0, the default Double,
    ''' after recording the message.
    ''' </summary>
    Public Function GetSlotWidth() As Double
        'If the function is called for a non slot cavity record an error message
        If UCase(CavityType) = "SLOT" Then
            Return CDbl(Free2)
        Else
            If StrErrorMessage <> "" Then
                StrErrorMessage = StrErrorMessage & vbCrLf & "This Cavity is not a Slot"
            Else
                StrErrorMessage = "This Cavity is not a Slot"
            End If
        End If
    End Function

    ''' <summary>
    ''' For undercuts Free2 holds two values separated by ";", the offset distance first and the
    ''' depth second. For example, "2.5;1.2" gives an offset distance of 2.5 here and a depth of 1.2
    ''' from GetUndercutDepth.
    ''' </summary>
    Public Function GetUCOffsetDistance() As Double
        'If the function is called for a non Undercut Cavity record an error message
        If UCase(CavityType) = "UNDERCUT" Then
            Dim arrFree2 As Object
            arrFree2 = Split(Free2, ";")
            ' CDbl converts using the current culture, so whether "2,5" or "2.5" parses depends on
            ' regional settings. Non-undercut cavities fall through and return 0.
            Return CDbl(arrFree2(0))
        Else
            If StrErrorMessage <> "" Then
                StrErrorMessage = StrErrorMessage & vbCrLf & "This Cavity is not an Undercut"
            Else
                StrErrorMessage = "This Cavity is not an Undercut"
            End If
        End If

    End Function

    ''' <summary>
    ''' Reads the second ";" field of Free2. Free2 must contain at least one ";", otherwise
    ''' arrFree2(1) is past the end of the one-element array and throws IndexOutOfRangeException.
    ''' </summary>
    Public Function GetUndercutDepth() As Double
        'If the function is called for a non Undercut Cavity record an error message
        If UCase(CavityType) = "UNDERCUT" Then
            Dim arrFree2 As Object
            arrFree2 = Split(Free2, ";")
            ' Any fields after the second, as in "2.5;1.2;x", are ignored by both undercut
            ' readers.
            Return CDbl(arrFree2(1))
        Else
            If StrErrorMessage <> "" Then
                StrErrorMessage = StrErrorMessage & vbCrLf & "This Cavity is not an Undercut"
            Else
                StrErrorMessage = "This Cavity is not an Undercut"
            End If
        End If
    End Function

    ''' <summary>
    ''' Replaces any existing CavityID with a freshly generated GUID string, which in the default
    ''' format is 36 characters: 32 hex digits in groups of 8-4-4-4-12 joined by hyphens.
    ''' </summary>
    Public Function AssignCavityID() As Boolean
        'Assign A GUID to this object in ident property
        Me.CavityID = Guid.NewGuid().ToString()
        ' Returns True when CavityID reads back non-empty after the assignment.
        If Me.CavityID = "" Then
            Return False
        Else
            Return True
        End If
    End Function


#End Region


End Class

' Maps small integer slot numbers onto individually named fields of Cavity so that callers can
' loop over machining steps, callouts, ports and circles by index. Machining and callout slots run
' 1 to 7, ports 1 to 6 and circles 0 to 12. Each setter and getter pair writes and reads the same
' field. An index outside a family's range matches no Case, so nothing is stored and the getter
' returns Nothing. Ports keep two parallel field sets, one used by the plain accessors and one by
' the BottomtoTopOrder accessors, and each setter writes only its own set. The remaining methods
' classify the cavity from CavityType, Free1 and Free2, and the type-specific getters report a
' wrong type by appending text to StrErrorMessage instead of raising an error.
Option Strict Off
Imports System.Math
Imports VB = Microsoft.VisualBasic
Partial Public Class Cavity

    ''' <summary>
    ''' Stores machineString in machining-operation slot vData, which must be 1 to 7; any other
    ''' value matches no Case and the call changes nothing. The function is declared As Object but
    ''' never assigns a return value, so every caller receives Nothing and cannot use the result to
    ''' confirm the write.
    ''' </summary>
    Public Function SetMachineOperation(ByVal vData As Short, ByVal machineString As String) As Object
        Select Case vData
            Case 1
                Me.mvarMachineOperation1 = machineString
            Case 2
                Me.mvarMachineOperation2 = machineString
            Case 3
                Me.mvarMachineOperation3 = machineString
            Case 4
                Me.mvarMachineOperation4 = machineString
            Case 5
                Me.mvarMachineOperation5 = machineString
            Case 6
                Me.mvarMachineOperation6 = machineString
            Case 7
                Me.mvarMachineOperation7 = machineString
        End Select
    End Function
    ''' <summary>
    ''' Returns the operation text held in slot vData. For a vData outside 1 to 7 no branch assigns
    ''' the function name, so the result is Nothing, and a caller that calls string methods on it
    ''' should check for that first.
    ''' </summary>
    Public Function GetMachineOperation(ByVal vData As Short) As String
        Select Case vData
            Case 1
                GetMachineOperation = Me.mvarMachineOperation1
            Case 2
                GetMachineOperation = Me.mvarMachineOperation2
            Case 3
                GetMachineOperation = Me.mvarMachineOperation3
            Case 4
                GetMachineOperation = Me.mvarMachineOperation4
            Case 5
                GetMachineOperation = Me.mvarMachineOperation5
            Case 6
                GetMachineOperation = Me.mvarMachineOperation6
            Case 7
                GetMachineOperation = Me.mvarMachineOperation7
        End Select
    End Function
    ''' <summary>
    ''' Uses the same 1 to 7 slot numbering as SetMachineOperation. The diameter is kept as raw text
    ''' and is not parsed here, so a non-numeric value is stored without complaint and only fails
    ''' later, wherever it is converted.
    ''' </summary>
    Public Function SetMachineDia(ByVal vData As Short, ByVal machineString As String) As Object
        Select Case vData
            Case 1
                Me.mvarMachineDia1 = machineString
            Case 2
                Me.mvarMachineDia2 = machineString
            Case 3
                Me.mvarMachineDia3 = machineString
            Case 4
                Me.mvarMachineDia4 = machineString
            Case 5
                Me.mvarMachineDia5 = machineString
            Case 6
                Me.mvarMachineDia6 = machineString
            Case 7
                Me.mvarMachineDia7 = machineString
        End Select
    End Function
    ''' <summary>
    ''' Reads the diameter text for slot vData. An index outside 1 to 7 yields Nothing rather than
    ''' an empty string.
    ''' </summary>
    Public Function GetMachineDia(ByVal vData As Short) As String
        Select Case vData
            Case 1
                GetMachineDia = Me.mvarMachineDia1
            Case 2
                GetMachineDia = Me.mvarMachineDia2
            Case 3
                GetMachineDia = Me.mvarMachineDia3
            Case 4
                GetMachineDia = Me.mvarMachineDia4
            Case 5
                GetMachineDia = Me.mvarMachineDia5
            Case 6
                GetMachineDia = Me.mvarMachineDia6
            Case 7
                GetMachineDia = Me.mvarMachineDia7
        End Select
    End Function
    ''' <summary>
    ''' Stores the depth text for machining slot vData, which must be 1 to 7. It has the same Object
    ''' return that is never assigned, and the same silent no-op on an out-of-range index, as the
    ''' other machining setters.
    ''' </summary>
    Public Function SetMachineDepth(ByVal vData As Short, ByVal machineString As String) As Object
        Select Case vData
            Case 1
                Me.mvarMachineDepth1 = machineString
            Case 2
                Me.mvarMachineDepth2 = machineString
            Case 3
                Me.mvarMachineDepth3 = machineString
            Case 4
                Me.mvarMachineDepth4 = machineString
            Case 5
                Me.mvarMachineDepth5 = machineString
            Case 6
                Me.mvarMachineDepth6 = machineString
            Case 7
                Me.mvarMachineDepth7 = machineString
        End Select
    End Function
    ''' <summary>
    ''' Returns the depth text for slot vData, or Nothing when vData is outside 1 to 7.
    ''' </summary>
    Public Function GetMachineDepth(ByVal vData As Short) As String
        Select Case vData
            Case 1
                GetMachineDepth = Me.mvarMachineDepth1
            Case 2
                GetMachineDepth = Me.mvarMachineDepth2
            Case 3
                GetMachineDepth = Me.mvarMachineDepth3
            Case 4
                GetMachineDepth = Me.mvarMachineDepth4
            Case 5
                GetMachineDepth = Me.mvarMachineDepth5
            Case 6
                GetMachineDepth = Me.mvarMachineDepth6
            Case 7
                GetMachineDepth = Me.mvarMachineDepth7
        End Select
    End Function

    ''' <summary>
    ''' Stores the tool text for slot vData. The machining fields are independent, so setting the
    ''' tool for slot 4 leaves the operation, diameter and depth of slot 4 unchanged.
    ''' </summary>
    Public Function SetMachineTool(ByVal vData As Short, ByVal machineString As String) As Object
        Select Case vData
            Case 1
                Me.mvarMachineTool1 = machineString
            Case 2
                Me.mvarMachineTool2 = machineString
            Case 3
                Me.mvarMachineTool3 = machineString
            Case 4
                Me.mvarMachineTool4 = machineString
            Case 5
                Me.mvarMachineTool5 = machineString
            Case 6
                Me.mvarMachineTool6 = machineString
            Case 7
                Me.mvarMachineTool7 = machineString
        End Select
    End Function
    ''' <summary>
    ''' Returns the tool text for slot vData, or Nothing for an index outside 1 to 7.
    ''' </summary>
    Public Function GetMachineTool(ByVal vData As Short) As String
        Select Case vData
            Case 1
                GetMachineTool = Me.mvarMachineTool1
            Case 2
                GetMachineTool = Me.mvarMachineTool2
            Case 3
                GetMachineTool = Me.mvarMachineTool3
            Case 4
                GetMachineTool = Me.mvarMachineTool4
            Case 5
                GetMachineTool = Me.mvarMachineTool5
            Case 6
                GetMachineTool = Me.mvarMachineTool6
            Case 7
                GetMachineTool = Me.mvarMachineTool7
        End Select
    End Function

    ''' <summary>
    ''' Callout fields form a second 1 to 7 slot family that is separate from the machining fields,
    ''' so writing callout slot 2 does not touch machining slot 2. The Object return is never
    ''' assigned, so callers get Nothing.
    ''' </summary>
    Public Function SetCallOutName(ByVal vData As Short, ByVal CallOutString As String) As Object
        Select Case vData
            Case 1
                Me.mvarCalloutName1 = CallOutString
            Case 2
                Me.mvarCalloutName2 = CallOutString
            Case 3
                Me.mvarCalloutName3 = CallOutString
            Case 4
                Me.mvarCalloutName4 = CallOutString
            Case 5
                Me.mvarCalloutName5 = CallOutString
            Case 6
                Me.mvarCalloutName6 = CallOutString
            Case 7
                Me.mvarCalloutName7 = CallOutString
        End Select
    End Function
    ''' <summary>
    ''' Returns the callout name for slot vData, or Nothing when vData is not 1 to 7.
    ''' </summary>
    Public Function GetCallOutName(ByVal vData As Short) As String
        Select Case vData
            Case 1
                GetCallOutName = Me.mvarCalloutName1
            Case 2
                GetCallOutName = Me.mvarCalloutName2
            Case 3
                GetCallOutName = Me.mvarCalloutName3
            Case 4
                GetCallOutName = Me.mvarCalloutName4
            Case 5
                GetCallOutName = Me.mvarCalloutName5
            Case 6
                GetCallOutName = Me.mvarCalloutName6
            Case 7
                GetCallOutName = Me.mvarCalloutName7
        End Select
    End Function

    ''' <summary>
    ''' Stores callout diameter text unparsed in slot vData. Out-of-range indices are ignored
    ''' without any error.
    ''' </summary>
    Public Function SetCallOutDia(ByVal vData As Short, ByVal CallOutString As String) As Object
        Select Case vData
            Case 1
                Me.mvarCalloutDia1 = CallOutString
            Case 2
                Me.mvarCalloutDia2 = CallOutString
            Case 3
                Me.mvarCalloutDia3 = CallOutString
            Case 4
                Me.mvarCalloutDia4 = CallOutString
            Case 5
                Me.mvarCalloutDia5 = CallOutString
            Case 6
                Me.mvarCalloutDia6 = CallOutString
            Case 7
                Me.mvarCalloutDia7 = CallOutString
        End Select
    End Function
    ''' <summary>
    ''' Returns the callout diameter text for slot vData, or Nothing outside 1 to 7.
    ''' </summary>
    Public Function GetCallOutDia(ByVal vData As Short) As String
        Select Case vData
            Case 1
                GetCallOutDia = Me.mvarCalloutDia1
            Case 2
                GetCallOutDia = Me.mvarCalloutDia2
            Case 3
                GetCallOutDia = Me.mvarCalloutDia3
            Case 4
                GetCallOutDia = Me.mvarCalloutDia4
            Case 5
                GetCallOutDia = Me.mvarCalloutDia5
            Case 6
                GetCallOutDia = Me.mvarCalloutDia6
            Case 7
                GetCallOutDia = Me.mvarCalloutDia7
        End Select
    End Function


    ''' <summary>
    ''' Stores callout depth text in slot vData, using the same 1 to 7 range as the other callout
    ''' setters.
    ''' </summary>
    Public Function SetCallOutDepth(ByVal vData As Short, ByVal CallOutString As String) As Object
        Select Case vData
            Case 1
                Me.mvarCalloutDepth1 = CallOutString
            Case 2
                Me.mvarCalloutDepth2 = CallOutString
            Case 3
                Me.mvarCalloutDepth3 = CallOutString
            Case 4
                Me.mvarCalloutDepth4 = CallOutString
            Case 5
                Me.mvarCalloutDepth5 = CallOutString
            Case 6
                Me.mvarCalloutDepth6 = CallOutString
            Case 7
                Me.mvarCalloutDepth7 = CallOutString
        End Select
    End Function
    ''' <summary>
    ''' Returns the callout depth text for slot vData, or Nothing outside 1 to 7.
    ''' </summary>
    Public Function GetCallOutDepth(ByVal vData As Short) As String
        Select Case vData
            Case 1
                GetCallOutDepth = Me.mvarCalloutDepth1
            Case 2
                GetCallOutDepth = Me.mvarCalloutDepth2
            Case 3
                GetCallOutDepth = Me.mvarCalloutDepth3
            Case 4
                GetCallOutDepth = Me.mvarCalloutDepth4
            Case 5
                GetCallOutDepth = Me.mvarCalloutDepth5
            Case 6
                GetCallOutDepth = Me.mvarCalloutDepth6
            Case 7
                GetCallOutDepth = Me.mvarCalloutDepth7
        End Select
    End Function

    ''' <summary>
    ''' Stores the callout code text in slot vData. This is the last of the four callout fields that
    ''' share each slot number.
    ''' </summary>
    Public Function SetCallOutCode(ByVal vData As Short, ByVal CallOutString As String) As Object
        Select Case vData
            Case 1
                Me.mvarCalloutCode1 = CallOutString
            Case 2
                Me.mvarCalloutCode2 = CallOutString
            Case 3
                Me.mvarCalloutCode3 = CallOutString
            Case 4
                Me.mvarCalloutCode4 = CallOutString
            Case 5
                Me.mvarCalloutCode5 = CallOutString
            Case 6
                Me.mvarCalloutCode6 = CallOutString
            Case 7
                Me.mvarCalloutCode7 = CallOutString
        End Select
    End Function

    ''' <summary>
    ''' Returns the callout code text for slot vData, or Nothing when no Case matches.
    ''' </summary>
    Public Function GetCallOutCode(ByVal vData As Short) As String
        Select Case vData
            Case 1
                GetCallOutCode = Me.mvarCalloutCode1
            Case 2
                GetCallOutCode = Me.mvarCalloutCode2
            Case 3
                GetCallOutCode = Me.mvarCalloutCode3
            Case 4
                GetCallOutCode = Me.mvarCalloutCode4
            Case 5
                GetCallOutCode = Me.mvarCalloutCode5
            Case 6
                GetCallOutCode = Me.mvarCalloutCode6
            Case 7
                GetCallOutCode = Me.mvarCalloutCode7
        End Select
    End Function
    ''' <summary>
    ''' Applies the bottom-port rule to the bottom-to-top port set. For a cavity whose type is "CV"
    ''' in any letter case, the port counts as a bottom port when its bottom-to-top diameter is
    ''' blank or evaluates to less than 0.00001. For example, "  " and "0" give True, while "0.25"
    ''' gives False. Every other cavity type gives True without looking at the port. pIndex must be
    ''' 1 to 6 and the stored diameter must not be Nothing, because Trim is called on the getter's
    ''' result and Trim on Nothing throws NullReferenceException.
    ''' </summary>
    Friend Function GetIsBottomPortBottomToTopOrder(ByVal pIndex As Short) As Boolean
        ' UCase makes the type test case-insensitive, so "cv" and "Cv" also take this branch.
        If VB.UCase(Me.CavityType) = "CV" Then
            ' The blank test comes first, so whitespace-only text counts as a bottom port before
            ' any numeric evaluation is tried.
            If Me.GetPortDiaBottomtoTopOrder(pIndex).Trim = String.Empty Then
                Return True
            ElseIf EvaluateToDouble(Me.GetPortDiaBottomtoTopOrder(pIndex)) < 0.00001 Then
                Return True
            Else
                Return False
            End If
        Else
            ' Non-CV cavities report every port index as a bottom port, including indices that
            ' hold no data.
            Return True
        End If
    End Function
    ''' <summary>
    ''' Applies the same rule as GetIsBottomPortBottomToTopOrder, but to the plain port diameters
    ''' from GetPortDia. The two methods can give different answers for the same index when the two
    ''' port sets hold different data. The same precondition on pIndex and non-Nothing diameter text
    ''' applies here.
    ''' </summary>
    Public Function GetIsBottomPort(ByVal pIndex As Short) As Boolean
        If VB.UCase(Me.CavityType) = "CV" Then
            If Me.GetPortDia(pIndex).Trim = String.Empty Then
                Return True
            ElseIf EvaluateToDouble(Me.GetPortDia(pIndex)) < 0.00001 Then
                Return True
            Else
                Return False
            End If
        Else
            Return True
        End If
    End Function
    ''' <summary>
    ''' Writes the net name for port nIndex in the plain port set. It returns True for every nIndex,
    ''' including ones outside 1 to 6 that store nothing, so the result cannot confirm that a write
    ''' happened.
    ''' </summary>
    Public Function SetPortNetName(ByVal nIndex As Short, ByVal vData As String) As Boolean
        Select Case nIndex
            Case 1
                Me.mvarPort1NetName = vData
            Case 2
                Me.mvarPort2NetName = vData
            Case 3
                Me.mvarPort3NetName = vData
            Case 4
                Me.mvarPort4NetName = vData
            Case 5
                Me.mvarPort5NetName = vData
            Case 6
                Me.mvarPort6NetName = vData
        End Select
        ' This line is reached whether or not a Case matched.
        Return True
    End Function
    ''' <summary>
    ''' The bottom-to-top twin of SetPortNetName. It writes only the BTT field and leaves the plain
    ''' field for the same index as it was.
    ''' </summary>
    Friend Function SetPortNetNameBottomtoTopOrder(ByVal nIndex As Short, ByVal vData As String) As Boolean
        Select Case nIndex
            Case 1
                Me.mvarBTTPort1NetName = vData
            Case 2
                Me.mvarBTTPort2NetName = vData
            Case 3
                Me.mvarBTTPort3NetName = vData
            Case 4
                Me.mvarBTTPort4NetName = vData
            Case 5
                Me.mvarBTTPort5NetName = vData
            Case 6
                Me.mvarBTTPort6NetName = vData
        End Select
        Return True
    End Function


    ''' <summary>
    ''' The diameter text stored here is what GetIsBottomPort later trims and evaluates, so a blank
    ''' or zero string makes the port a bottom port on "CV" cavities.
    ''' </summary>
    Public Function SetPortDia(ByVal nIndex As Short, ByVal vData As String) As Boolean
        Select Case nIndex
            Case 1
                Me.mvarPort1Diameter = vData
            Case 2
                Me.mvarPort2Diameter = vData
            Case 3
                Me.mvarPort3Diameter = vData
            Case 4
                Me.mvarPort4Diameter = vData
            Case 5
                Me.mvarPort5Diameter = vData
            Case 6
                Me.mvarPort6Diameter = vData
        End Select
        Return True
    End Function
    ''' <summary>
    ''' Supplies the diameters that GetIsBottomPortBottomToTopOrder reads. It returns True even when
    ''' nIndex is outside 1 to 6 and nothing is stored.
    ''' </summary>
    Friend Function SetPortDiaBottomtoTopOrder(ByVal nIndex As Short, ByVal vData As String) As Boolean
        Select Case nIndex
            Case 1
                Me.mvarBTTPort1Diameter = vData
            Case 2
                Me.mvarBTTPort2Diameter = vData
            Case 3
                Me.mvarBTTPort3Diameter = vData
            Case 4
                Me.mvarBTTPort4Diameter = vData
            Case 5
                Me.mvarBTTPort5Diameter = vData
            Case 6
                Me.mvarBTTPort6Diameter = vData
        End Select
        Return True
    End Function
    ''' <summary>
    ''' Stores the depth text for port nIndex in the plain set. It returns True for any index.
    ''' </summary>
    Public Function SetPortDepth(ByVal nIndex As Short, ByVal vData As String) As Boolean
        Select Case nIndex
            Case 1
                Me.mvarPort1Depth = vData
            Case 2
                Me.mvarPort2Depth = vData
            Case 3
                Me.mvarPort3Depth = vData
            Case 4
                Me.mvarPort4Depth = vData
            Case 5
                Me.mvarPort5Depth = vData
            Case 6
                Me.mvarPort6Depth = vData
        End Select
        Return True
    End Function
    ''' <summary>
    ''' Stores the depth text in the bottom-to-top set only. The plain depth for the same index is
    ''' not touched.
    ''' </summary>
    Friend Function SetPortDepthBottomtoTopOrder(ByVal nIndex As Short, ByVal vData As String) As Boolean
        Select Case nIndex
            Case 1
                Me.mvarBTTPort1Depth = vData
            Case 2
                Me.mvarBTTPort2Depth = vData
            Case 3
                Me.mvarBTTPort3Depth = vData
            Case 4
                Me.mvarBTTPort4Depth = vData
            Case 5
                Me.mvarBTTPort5Depth = vData
            Case 6
                Me.mvarBTTPort6Depth = vData
        End Select
        Return True
    End Function
    ''' <summary>
    ''' Stores the connecting-cavity text for port nIndex in the plain set. The value is kept as
    ''' given and is not checked against any other cavity.
    ''' </summary>
    Public Function SetPortConnectingCavity(ByVal nIndex As Short, ByVal vData As String) As Boolean
        Select Case nIndex
            Case 1
                Me.mvarPort1ConnectingCavity = vData
            Case 2
                Me.mvarPort2ConnectingCavity = vData
            Case 3
                Me.mvarPort3ConnectingCavity = vData
            Case 4
                Me.mvarPort4ConnectingCavity = vData
            Case 5
                Me.mvarPort5ConnectingCavity = vData
            Case 6
                Me.mvarPort6ConnectingCavity = vData
        End Select
        Return True
    End Function
    ''' <summary>
    ''' Stores the connecting-cavity text in the bottom-to-top set only. It returns True for any
    ''' nIndex.
    ''' </summary>
    Friend Function SetPortConnectingCavityBottomtoTopOrder(ByVal nIndex As Short, ByVal vData As String) As Boolean
        Select Case nIndex
            Case 1
                Me.mvarBTTPort1ConnectingCavity = vData
            Case 2
                Me.mvarBTTPort2ConnectingCavity = vData
            Case 3
                Me.mvarBTTPort3ConnectingCavity = vData
            Case 4
                Me.mvarBTTPort4ConnectingCavity = vData
            Case 5
                Me.mvarBTTPort5ConnectingCavity = vData
            Case 6
                Me.mvarBTTPort6ConnectingCavity = vData
        End Select
        Return True
    End Function
    ''' <summary>
    ''' Returns the plain connecting-cavity text for port nIndex. Outside 1 to 6 no Return runs, so
    ''' the result is Nothing.
    ''' </summary>
    Public Function GetPortConnectingCavity(ByVal nIndex As Short) As String
        Select Case nIndex
            Case 1
                Return Me.mvarPort1ConnectingCavity
            Case 2
                Return Me.mvarPort2ConnectingCavity
            Case 3
                Return Me.mvarPort3ConnectingCavity
            Case 4
                Return Me.mvarPort4ConnectingCavity
            Case 5
                Return Me.mvarPort5ConnectingCavity
            Case 6
                Return Me.mvarPort6ConnectingCavity
        End Select
    End Function
    ''' <summary>
    ''' Returns the bottom-to-top connecting-cavity text. Outside 1 to 6 it returns Nothing.
    ''' </summary>
    Public Function GetPortConnectingCavityBottomtoTopOrder(ByVal nIndex As Short) As String
        Select Case nIndex
            Case 1
                Return Me.mvarBTTPort1ConnectingCavity
            Case 2
                Return Me.mvarBTTPort2ConnectingCavity
            Case 3
                Return Me.mvarBTTPort3ConnectingCavity
            Case 4
                Return Me.mvarBTTPort4ConnectingCavity
            Case 5
                Return Me.mvarBTTPort5ConnectingCavity
            Case 6
                Return Me.mvarBTTPort6ConnectingCavity
        End Select
    End Function

    ''' <summary>
    ''' Returns the plain net name for port nIndex, or Nothing when the index is not 1 to 6.
    ''' </summary>
    Public Function GetPortNetName(ByVal nIndex As Short) As String
        Select Case nIndex
            Case 1
                Return Me.mvarPort1NetName
            Case 2
                Return Me.mvarPort2NetName
            Case 3
                Return Me.mvarPort3NetName
            Case 4
                Return Me.mvarPort4NetName
            Case 5
                Return Me.mvarPort5NetName
            Case 6
                Return Me.mvarPort6NetName
        End Select
    End Function
    ''' <summary>
    ''' Returns the bottom-to-top net name for port nIndex, or Nothing outside 1 to 6.
    ''' </summary>
    Public Function GetPortNetNameBottomtoTopOrder(ByVal nIndex As Short) As String
        Select Case nIndex
            Case 1
                Return Me.mvarBTTPort1NetName
            Case 2
                Return Me.mvarBTTPort2NetName
            Case 3
                Return Me.mvarBTTPort3NetName
            Case 4
                Return Me.mvarBTTPort4NetName
            Case 5
                Return Me.mvarBTTPort5NetName
            Case 6
                Return Me.mvarBTTPort6NetName
        End Select
    End Function
    ''' <summary>
    ''' Returns the plain port depth text, or Nothing for an unmatched index.
    ''' </summary>
    Public Function GetPortDepth(ByVal nIndex As Short) As String
        Select Case nIndex
            Case 1
                Return Me.mvarPort1Depth
            Case 2
                Return Me.mvarPort2Depth
            Case 3
                Return Me.mvarPort3Depth
            Case 4
                Return Me.mvarPort4Depth
            Case 5
                Return Me.mvarPort5Depth
            Case 6
                Return Me.mvarPort6Depth
        End Select
    End Function
    ''' <summary>
    ''' Returns the bottom-to-top port depth text, or Nothing for an unmatched index.
    ''' </summary>
    Public Function GetPortDepthBottomtoTopOrder(ByVal nIndex As Short) As String
        Select Case nIndex
            Case 1
                Return Me.mvarBTTPort1Depth
            Case 2
                Return Me.mvarBTTPort2Depth
            Case 3
                Return Me.mvarBTTPort3Depth
            Case 4
                Return Me.mvarBTTPort4Depth
            Case 5
                Return Me.mvarBTTPort5Depth
            Case 6
                Return Me.mvarBTTPort6Depth
        End Select
    End Function


    ''' <summary>
    ''' Returns the plain diameter text that GetIsBottomPort tests. Nothing comes back for indices
    ''' outside 1 to 6.
    ''' </summary>
    Public Function GetPortDia(ByVal nIndex As Short) As String
        Select Case nIndex
            Case 1
                Return Me.mvarPort1Diameter
            Case 2
                Return Me.mvarPort2Diameter
            Case 3
                Return Me.mvarPort3Diameter
            Case 4
                Return Me.mvarPort4Diameter
            Case 5
                Return Me.mvarPort5Diameter
            Case 6
                Return Me.mvarPort6Diameter
        End Select
    End Function
    ''' <summary>
    ''' Returns the bottom-to-top diameter text that GetIsBottomPortBottomToTopOrder tests. Nothing
    ''' comes back for indices outside 1 to 6.
    ''' </summary>
    Public Function GetPortDiaBottomtoTopOrder(ByVal nIndex As Short) As String
        Select Case nIndex
            Case 1
                Return Me.mvarBTTPort1Diameter
            Case 2
                Return Me.mvarBTTPort2Diameter
            Case 3
                Return Me.mvarBTTPort3Diameter
            Case 4
                Return Me.mvarBTTPort4Diameter
            Case 5
                Return Me.mvarBTTPort5Diameter
            Case 6
                Return Me.mvarBTTPort6Diameter
        End Select
    End Function


    ''' <summary>
    ''' Returns the plain display name for port nIndex, or Nothing outside 1 to 6.
    ''' </summary>
    Public Function GetPortDisplayName(ByVal nIndex As Short) As String
        Select Case nIndex
            Case 1
                Return Me.mvarPort1DisplayName
            Case 2
                Return Me.mvarPort2DisplayName
            Case 3
                Return Me.mvarPort3DisplayName
            Case 4
                Return Me.mvarPort4DisplayName
            Case 5
                Return Me.mvarPort5DisplayName
            Case 6
                Return Me.mvarPort6DisplayName
        End Select
    End Function
    ''' <summary>
    ''' Returns the bottom-to-top display name, or Nothing outside 1 to 6.
    ''' </summary>
    Public Function GetPortDisplayNameBottomtoTopOrder(ByVal nIndex As Short) As String
        Select Case nIndex
            Case 1
                Return Me.mvarBTTPort1DisplayName
            Case 2
                Return Me.mvarBTTPort2DisplayName
            Case 3
                Return Me.mvarBTTPort3DisplayName
            Case 4
                Return Me.mvarBTTPort4DisplayName
            Case 5
                Return Me.mvarBTTPort5DisplayName
            Case 6
                Return Me.mvarBTTPort6DisplayName
        End Select
    End Function
    ''' <summary>
    ''' Stores the display name in the plain port set and returns True regardless of nIndex.
    ''' </summary>
    Public Function SetPortDisplayName(ByVal nIndex As Short, ByVal vData As String) As Boolean
        Select Case nIndex
            Case 1
                Me.mvarPort1DisplayName = vData
            Case 2
                Me.mvarPort2DisplayName = vData
            Case 3
                Me.mvarPort3DisplayName = vData
            Case 4
                Me.mvarPort4DisplayName = vData
            Case 5
                Me.mvarPort5DisplayName = vData
            Case 6
                Me.mvarPort6DisplayName = vData
        End Select
        Return True
    End Function
    ''' <summary>
    ''' Stores the display name in the bottom-to-top set only and returns True regardless of nIndex.
    ''' </summary>
    Friend Function SetPortDisplayNameBottomtoTopOrder(ByVal nIndex As Short, ByVal vData As String) As Boolean
        Select Case nIndex
            Case 1
                Me.mvarBTTPort1DisplayName = vData
            Case 2
                Me.mvarBTTPort2DisplayName = vData
            Case 3
                Me.mvarBTTPort3DisplayName = vData
            Case 4
                Me.mvarBTTPort4DisplayName = vData
            Case 5
                Me.mvarBTTPort5DisplayName = vData
            Case 6
                Me.mvarBTTPort6DisplayName = vData
        End Select
        Return True
    End Function
    ''' <summary>
    ''' Circle slots start at 0, unlike ports and callouts, and run to 12, which gives thirteen
    ''' angle fields. An index such as 13 or -1 stores nothing but the method still returns True.
    ''' </summary>
    Public Function SetCircleAngle(ByVal nIndex As Short, ByVal vData As String) As Boolean
        Select Case nIndex
            Case 0
                Me.mvarCircle0Angle = vData
            Case 1
                Me.mvarCircle1Angle = vData
            Case 2
                Me.mvarCircle2Angle = vData
            Case 3
                Me.mvarCircle3Angle = vData
            Case 4
                Me.mvarCircle4Angle = vData
            Case 5
                Me.mvarCircle5Angle = vData
            Case 6
                Me.mvarCircle6Angle = vData
            Case 7
                Me.mvarCircle7Angle = vData
            Case 8
                Me.mvarCircle8Angle = vData
            Case 9
                Me.mvarCircle9Angle = vData
            Case 10
                Me.mvarCircle10Angle = vData
            Case 11
                Me.mvarCircle11Angle = vData
            Case 12
                Me.mvarCircle12Angle = vData
        End Select
        Return True
    End Function

    ''' <summary>
    ''' Stores circle depth text for slots 0 to 12. It uses the same numbering as SetCircleAngle,
    ''' and each field is written independently.
    ''' </summary>
    Public Function SetCircleDepth(ByVal nIndex As Short, ByVal vData As String) As Boolean
        Select Case nIndex
            Case 0
                Me.mvarCircle0Depth = vData
            Case 1
                Me.mvarCircle1Depth = vData
            Case 2
                Me.mvarCircle2Depth = vData
            Case 3
                Me.mvarCircle3Depth = vData
            Case 4
                Me.mvarCircle4Depth = vData
            Case 5
                Me.mvarCircle5Depth = vData
            Case 6
                Me.mvarCircle6Depth = vData
            Case 7
                Me.mvarCircle7Depth = vData
            Case 8
                Me.mvarCircle8Depth = vData
            Case 9
                Me.mvarCircle9Depth = vData
            Case 10
                Me.mvarCircle10Depth = vData
            Case 11
                Me.mvarCircle11Depth = vData
            Case 12
                Me.mvarCircle12Depth = vData
        End Select
        Return True
    End Function
    ''' <summary>
    ''' Stores circle diameter text for slots 0 to 12 and returns True for any index.
    ''' </summary>
    Public Function SetCircleDia(ByVal nIndex As Short, ByVal vData As String) As Boolean
        Select Case nIndex
            Case 0
                Me.mvarCircle0Dia = vData
            Case 1
                Me.mvarCircle1Dia = vData
            Case 2
                Me.mvarCircle2Dia = vData
            Case 3
                Me.mvarCircle3Dia = vData
            Case 4
                Me.mvarCircle4Dia = vData
            Case 5
                Me.mvarCircle5Dia = vData
            Case 6
                Me.mvarCircle6Dia = vData
            Case 7
                Me.mvarCircle7Dia = vData
            Case 8
                Me.mvarCircle8Dia = vData
            Case 9
                Me.mvarCircle9Dia = vData
            Case 10
                Me.mvarCircle10Dia = vData
            Case 11
                Me.mvarCircle11Dia = vData
            Case 12
                Me.mvarCircle12Dia = vData
        End Select
        Return True
    End Function

    ''' <summary>
    ''' Returns the angle text for circle slot nIndex. Slot 0 is valid here, and an index outside 0
    ''' to 12 yields Nothing.
    ''' </summary>
    Public Function GetCircleAngle(ByVal nIndex As Short) As String
        Select Case nIndex
            Case 0
                Return Me.mvarCircle0Angle
            Case 1
                Return Me.mvarCircle1Angle
            Case 2
                Return Me.mvarCircle2Angle
            Case 3
                Return Me.mvarCircle3Angle
            Case 4
                Return Me.mvarCircle4Angle
            Case 5
                Return Me.mvarCircle5Angle
            Case 6
                Return Me.mvarCircle6Angle
            Case 7
                Return Me.mvarCircle7Angle
            Case 8
                Return Me.mvarCircle8Angle
            Case 9
                Return Me.mvarCircle9Angle
            Case 10
                Return Me.mvarCircle10Angle
            Case 11
                Return Me.mvarCircle11Angle
            Case 12
                Return Me.mvarCircle12Angle
        End Select
    End Function

    ''' <summary>
    ''' Returns the depth text for circle slot nIndex (0 to 12), or Nothing otherwise.
    ''' </summary>
    Public Function GetCircleDepth(ByVal nIndex As Short) As String
        Select Case nIndex
            Case 0
                Return Me.mvarCircle0Depth
            Case 1
                Return Me.mvarCircle1Depth
            Case 2
                Return Me.mvarCircle2Depth
            Case 3
                Return Me.mvarCircle3Depth
            Case 4
                Return Me.mvarCircle4Depth
            Case 5
                Return Me.mvarCircle5Depth
            Case 6
                Return Me.mvarCircle6Depth
            Case 7
                Return Me.mvarCircle7Depth
            Case 8
                Return Me.mvarCircle8Depth
            Case 9
                Return Me.mvarCircle9Depth
            Case 10
                Return Me.mvarCircle10Depth
            Case 11
                Return Me.mvarCircle11Depth
            Case 12
                Return Me.mvarCircle12Depth
        End Select
    End Function
    ''' <summary>
    ''' Returns the diameter text for circle slot nIndex (0 to 12), or Nothing otherwise.
    ''' </summary>
    Public Function GetCircleDia(ByVal nIndex As Short) As String
        Select Case nIndex
            Case 0
                Return Me.mvarCircle0Dia
            Case 1
                Return Me.mvarCircle1Dia
            Case 2
                Return Me.mvarCircle2Dia
            Case 3
                Return Me.mvarCircle3Dia
            Case 4
                Return Me.mvarCircle4Dia
            Case 5
                Return Me.mvarCircle5Dia
            Case 6
                Return Me.mvarCircle6Dia
            Case 7
                Return Me.mvarCircle7Dia
            Case 8
                Return Me.mvarCircle8Dia
            Case 9
                Return Me.mvarCircle9Dia
            Case 10
                Return Me.mvarCircle10Dia
            Case 11
                Return Me.mvarCircle11Dia
            Case 12
                Return Me.mvarCircle12Dia
        End Select
    End Function
    ''' <summary>
    ''' Returns True when Free1 is not empty and the cavity type, compared case-insensitively, is
    ''' not "UNDERCUT". GetReferenceID returns Free1 for undercuts, so a non-empty Free1 on an
    ''' undercut does not make that cavity count here.
    ''' </summary>
    Public Function IsOriface() As Boolean
        ' And does not short-circuit, so both comparisons are evaluated on every call. The result
        ' would be the same with AndAlso.
        If Me.Free1 <> "" And VB.UCase(Me.CavityType) <> "UNDERCUT" Then
            Return True
        Else
            Return False
        End If
    End Function


    ''' <summary>
    ''' For a sun cavity the point is the center in block coordinates moved by OffsetDistance times
    ''' CavityAxis. For example, center (10, 0, 5), axis (0, 0, 1) and offset 2 give (10, 0, 7). The
    ''' shift has length OffsetDistance only when CavityAxis has unit length, because the axis is
    ''' not normalized here. Any other cavity returns CavityCenterBlockCord unchanged.
    ''' </summary>
    Public Function GetPointOnFace() As CenterPoint
        If Me.IsSunCavity = True Then
            Dim X, Y, Z As Double
            ' X, Y and Z first hold the offset vector, the axis scaled by the distance. The next
            ' three lines then add the center to turn that vector into an absolute point.
            X = Me.OffsetDistance * Me.CavityAxis.X
            Y = Me.OffsetDistance * Me.CavityAxis.Y
            Z = Me.OffsetDistance * Me.CavityAxis.Z
            X = Me.CavityCenterBlockCord.X + X
            Y = Me.CavityCenterBlockCord.Y + Y
            Z = Me.CavityCenterBlockCord.Z + Z
            Dim pnt As CenterPoint
            pnt.X = X
            pnt.Y = Y
            pnt.Z = Z
            ' Assigning to the function name instead of using Return still yields this value,
            ' because nothing runs between here and End Function.
            GetPointOnFace = pnt
        Else
            Return Me.CavityCenterBlockCord
        End If
    End Function
    ''' <summary>
    ''' For an undercut cavity the reference ID is whatever Free1 holds. For any other type no value
    ''' is assigned, so the caller gets Nothing, and a message is added to StrErrorMessage. Callers
    ''' must check StrErrorMessage to tell a wrong cavity type from an ID that is simply missing.
    ''' </summary>
    Public Function GetReferenceID() As String
        If VB.UCase(Me.CavityType) = "UNDERCUT" Then
            Return Me.Free1
        Else
            ' Existing text is kept and the new message is joined on a new CR/LF line, so repeated
            ' wrong-type calls add one line each. This method never clears StrErrorMessage.
            If StrErrorMessage <> "" Then
                StrErrorMessage = StrErrorMessage & vbCrLf & "This Cavity is not an Undercut"
            Else
                StrErrorMessage = "This Cavity is not an Undercut"
            End If
        End If

    End Function
    ''' <summary>
    ''' For a "SLOT" cavity, Free2 is returned as the width and converted implicitly to Double under
    ''' Option Strict Off. A Free2 that is not numeric makes that conversion throw
    ''' InvalidCastException. Other cavity types return 0 and append a message to StrErrorMessage,
    ''' so a result of 0 by itself does not show whether the type was wrong or the width really is
    ''' zero.
    ''' </summary>
    Public Function GetSlotWidth() As Double
        If VB.UCase(Me.CavityType) = "SLOT" Then
            Return Me.Free2
        Else
            ' This uses the same accumulate-or-start pattern as GetReferenceID, so messages from
            ' different wrong-type getters pile up in one string.
            If StrErrorMessage <> "" Then
                StrErrorMessage = StrErrorMessage & vbCrLf & "This Cavity is not a Slot"
            Else
                StrErrorMessage = "This Cavity is not a Slot"
            End If
        End If
    End Function
    ''' <summary>
    ''' For an undercut cavity, Free2 holds ';'-separated fields and the offset is the first field.
    ''' For example, "1.5;30" gives 1.5, and a Free2 with no ';' is used whole. Other cavity types
    ''' return 0 and append a message to StrErrorMessage in the same way as GetReferenceID.
    ''' </summary>
    Public Function GetUCOffsetDistance() As Double
        If VB.UCase(Me.CavityType) = "UNDERCUT" Then
            ' Element 0 of the Split result is converted implicitly to Double. A first field that
            ' is not numeric makes this conversion throw InvalidCastException instead of returning
            ' 0.
            Return Split(Free2, ";")(0)
        Else
            If StrErrorMessage <> "" Then
                StrErrorMessage = StrErrorMessage & vbCrLf & "This Cavity is not an Undercut"
            Else
                StrErrorMessage = "This Cavity is not an Undercut"
            End If
        End If
    End Function
End Class

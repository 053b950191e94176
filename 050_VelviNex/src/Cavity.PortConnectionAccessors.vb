' Stores and returns per-port connection data for a Cavity, with six fixed slots per attribute
' kept in two separate sets: one addressed in ordinary port order and one, the BTT-prefixed
' fields, addressed in bottom-to-top order. Each accessor maps an index from 1 to 6 onto a named
' field through Select Case, so adding a seventh port means a new case in every method. Setters
' for the bottom-to-top set are Friend while its getters are Public. Invalid indexes are handled
' differently from method to method: some append a line to the shared StrErrorMessage, the rest
' ignore the call, and getters return the type's default. GetConnectedCavitiesCol flattens the
' ordinary set's semicolon-separated cavity lists into one Collection; Option Strict Off lets it
' index the Object returned by Split through late binding.
Option Strict Off
Option Explicit On

Partial Public Class Cavity

	    ''' <summary>
	    ''' Writes the minimum connection hole size for ports 1 to 6 in ordinary order. The value is
	    ''' stored as the string given, with no parsing or range check. Returns True for a valid
	    ''' index; any other index, such as 0 or 7, changes no field, logs to StrErrorMessage and
	    ''' returns False.
	    ''' </summary>
	    Public Function SetPortMinConnHoleSize(ByVal nIndex As Short, ByVal vData As String) As Boolean
		Select Case nIndex
			Case 1
				mvarPort1MinConnHoleSize = vData
			Case 2
				mvarPort2MinConnHoleSize = vData
			Case 3
				mvarPort3MinConnHoleSize = vData
			Case 4
				mvarPort4MinConnHoleSize = vData
			Case 5
				mvarPort5MinConnHoleSize = vData
			Case 6
				mvarPort6MinConnHoleSize = vData
			Case Else
                ' Appends rather than overwrites, so several bad calls build a multi-line log:
                ' index 7 then index 0 gives "Invalid Index :7", a line break, then "Invalid Index
                ' :0". Nothing in this class part clears StrErrorMessage.
                If StrErrorMessage <> "" Then
                    StrErrorMessage = StrErrorMessage & vbCrLf & "Invalid Index :" & nIndex
                Else
                    StrErrorMessage = "Invalid Index :" & nIndex
                End If
				SetPortMinConnHoleSize = False
				Exit Function
		End Select
		SetPortMinConnHoleSize = True
	End Function

	 ''' <summary>
	 ''' Works like SetPortMinConnHoleSize but fills the bottom-to-top set. It is Friend, so only
	 ''' code in the same assembly can write these slots, while the matching getter is Public.
	 ''' Nothing here copies values between the two sets; each is filled only by its own setter.
	 ''' </summary>
	 Friend Function SetPortMinConnHoleSizeBottomtoTopOrder(ByVal nIndex As Short, ByVal vData As String) As Boolean
		Select Case nIndex
			Case 1
				mvarBTTPort1MinConnHoleSize = vData
			Case 2
				mvarBTTPort2MinConnHoleSize = vData
			Case 3
				mvarBTTPort3MinConnHoleSize = vData
			Case 4
				mvarBTTPort4MinConnHoleSize = vData
			Case 5
				mvarBTTPort5MinConnHoleSize = vData
			Case 6
				mvarBTTPort6MinConnHoleSize = vData
			Case Else
                If StrErrorMessage <> "" Then
                    StrErrorMessage = StrErrorMessage & vbCrLf & "Invalid Index :" & nIndex
                Else
                    StrErrorMessage = "Invalid Index :" & nIndex
                End If
				SetPortMinConnHoleSizeBottomtoTopOrder = False
				Exit Function
		End Select
		SetPortMinConnHoleSizeBottomtoTopOrder = True
	End Function
	   ''' <summary>
	   ''' Reads the ordinary-order hole size. There is no Case Else, so an index outside 1 to 6
	   ''' returns Nothing and logs nothing. A caller cannot tell that result apart from a port that
	   ''' was never set.
	   ''' </summary>
	   Public Function GetPortMinConnHoleSize(ByVal nIndex As Short) As String
		Select Case nIndex
			Case 1
				GetPortMinConnHoleSize = mvarPort1MinConnHoleSize
			Case 2
				GetPortMinConnHoleSize = mvarPort2MinConnHoleSize
			Case 3
				GetPortMinConnHoleSize = mvarPort3MinConnHoleSize
			Case 4
				GetPortMinConnHoleSize = mvarPort4MinConnHoleSize
			Case 5
				GetPortMinConnHoleSize = mvarPort5MinConnHoleSize
			Case 6
				GetPortMinConnHoleSize = mvarPort6MinConnHoleSize

		End Select
	End Function

	 ''' <summary>
	 ''' Bottom-to-top counterpart of GetPortMinConnHoleSize. Nothing in these accessors ties slot 1
	 ''' here to index 1 in the ordinary getter, so callers must not mix indexes between the two
	 ''' sets.
	 ''' </summary>
	 Public Function GetPortMinConnHoleSizeBottomtoTopOrder(ByVal nIndex As Short) As String
		Select Case nIndex
			Case 1
				GetPortMinConnHoleSizeBottomtoTopOrder = mvarBTTPort1MinConnHoleSize
			Case 2
				GetPortMinConnHoleSizeBottomtoTopOrder = mvarBTTPort2MinConnHoleSize
			Case 3
				GetPortMinConnHoleSizeBottomtoTopOrder = mvarBTTPort3MinConnHoleSize
			Case 4
 				GetPortMinConnHoleSizeBottomtoTopOrder = mvarBTTPort4MinConnHoleSize
			Case 5
				GetPortMinConnHoleSizeBottomtoTopOrder = mvarBTTPort5MinConnHoleSize
			Case 6
 				GetPortMinConnHoleSizeBottomtoTopOrder = mvarBTTPort6MinConnHoleSize
		End Select

	End Function

    ''' <summary>
    ''' Stores whether a port in ordinary order is threaded. It validates and reports exactly like
    ''' SetPortMinConnHoleSize: True on 1 to 6, otherwise False plus an appended "Invalid Index :"
    ''' line.
    ''' </summary>
    Public Function SetPortIsThreadedPort(ByVal nIndex As Short, ByVal vData As Boolean) As Boolean
		Select Case nIndex
			Case 1
				mvarPort1IsThreadedPort = vData
			Case 2
				mvarPort2IsThreadedPort = vData
			Case 3
				mvarPort3IsThreadedPort = vData
			Case 4
				mvarPort4IsThreadedPort = vData
			Case 5
				mvarPort5IsThreadedPort = vData
			Case 6
				mvarPort6IsThreadedPort = vData
			Case Else
                ' The same append rule as the hole-size setter applies: an existing message gets a
                ' line break before the new entry.
                If StrErrorMessage <> "" Then
                    StrErrorMessage = StrErrorMessage & vbCrLf & "Invalid Index :" & nIndex
                Else
                    StrErrorMessage = "Invalid Index :" & nIndex
                End If
				SetPortIsThreadedPort = False
				Exit Function
		End Select
		SetPortIsThreadedPort = True
	End Function

	''' <summary>
	''' Friend setter for the bottom-to-top threaded flags, with the same True/False result and
	''' error logging as SetPortIsThreadedPort.
	''' </summary>
	Friend Function SetIsThreadedPortBottomtoTopOrder(ByVal nIndex As Short, ByVal vData As Boolean) As Boolean
		Select Case nIndex
			Case 1
				mvarBTTPort1IsThreadedPort = vData
			Case 2
				mvarBTTPort2IsThreadedPort = vData
			Case 3
				mvarBTTPort3IsThreadedPort = vData
			Case 4
				mvarBTTPort4IsThreadedPort = vData
			Case 5
				mvarBTTPort5IsThreadedPort = vData
			Case 6
				mvarBTTPort6IsThreadedPort = vData
			Case Else
                If StrErrorMessage <> "" Then
                    StrErrorMessage = StrErrorMessage & vbCrLf & "Invalid Index :" & nIndex
                Else
                    StrErrorMessage = "Invalid Index :" & nIndex
                End If
				SetIsThreadedPortBottomtoTopOrder = False
				Exit Function
		End Select
		SetIsThreadedPortBottomtoTopOrder = True
	End Function


	    ''' <summary>
	    ''' An index outside 1 to 6 returns False, which looks the same as a port that was
	    ''' explicitly marked not threaded.
	    ''' </summary>
	    Public Function GetPortIsThreadedPort(ByVal nIndex As Short) As Boolean
		Select Case nIndex
			Case 1
				GetPortIsThreadedPort = mvarPort1IsThreadedPort
			Case 2
				GetPortIsThreadedPort = mvarPort2IsThreadedPort
			Case 3
				GetPortIsThreadedPort = mvarPort3IsThreadedPort
			Case 4
				GetPortIsThreadedPort = mvarPort4IsThreadedPort
			Case 5
				GetPortIsThreadedPort = mvarPort5IsThreadedPort
			Case 6
				GetPortIsThreadedPort = mvarPort6IsThreadedPort
		End Select
	End Function

    ''' <summary>
    ''' Bottom-to-top threaded flag. It is unchecked like the other getters, so a bad slot returns
    ''' False.
    ''' </summary>
    Public Function GetPortIsThreadedPortBottomtoTopOrder(ByVal nIndex As Short) As Boolean
        Select Case nIndex
            Case 1
                GetPortIsThreadedPortBottomtoTopOrder = mvarBTTPort1IsThreadedPort
            Case 2
                GetPortIsThreadedPortBottomtoTopOrder = mvarBTTPort2IsThreadedPort
            Case 3
                GetPortIsThreadedPortBottomtoTopOrder = mvarBTTPort3IsThreadedPort
            Case 4
                GetPortIsThreadedPortBottomtoTopOrder = mvarBTTPort4IsThreadedPort
            Case 5
                GetPortIsThreadedPortBottomtoTopOrder = mvarBTTPort5IsThreadedPort
            Case 6
                GetPortIsThreadedPortBottomtoTopOrder = mvarBTTPort6IsThreadedPort
        End Select

    End Function
    ''' <summary>
    ''' Declares no return type, so it returns Object. Because the function name is never assigned,
    ''' every call returns Nothing, and an index outside 1 to 6 is dropped without any
    ''' StrErrorMessage entry. Callers therefore cannot detect a rejected write.
    ''' </summary>
    Public Function SetIsPilotPort(ByVal Index As Short, ByVal vData As Boolean)
		Select Case Index
			Case 1
				mvarPort1IsPilotPort = vData
			Case 2
				mvarPort2IsPilotPort = vData
			Case 3
				mvarPort3IsPilotPort = vData
			Case 4
				mvarPort4IsPilotPort = vData
			Case 5
				mvarPort5IsPilotPort = vData
			Case 6
				mvarPort6IsPilotPort = vData
		End Select
	End Function
	 ''' <summary>
	 ''' Friend bottom-to-top version of SetIsPilotPort. It also returns Nothing and silently
	 ''' ignores bad slots.
	 ''' </summary>
	 Friend Function SetIsPilotPortBottomtoTopOrder(ByVal Index As Short, ByVal vData As Boolean)
		Select Case Index
			Case 1
				mvarBTTPort1IsPilotPort = vData
			Case 2
				mvarBTTPort2IsPilotPort = vData
			Case 3
				mvarBTTPort3IsPilotPort = vData
			Case 4
				mvarBTTPort4IsPilotPort = vData
			Case 5
				mvarBTTPort5IsPilotPort = vData
			Case 6
				mvarBTTPort6IsPilotPort = vData
		End Select
	End Function

    ''' <summary>
    ''' Holds a Short for each bottom-to-top slot; this attribute has no ordinary-order counterpart
    ''' in this class. Indexes outside 1 to 6 are dropped silently, as in the other unchecked
    ''' setters.
    ''' </summary>
    Friend Function SetActualIndexBottomtoTopOrder(ByVal Index As Short, ByVal vData As Short)
		Select Case Index
			Case 1
				mvarBTTPort1ActualIndex = vData
			Case 2
				mvarBTTPort2ActualIndex = vData
			Case 3
				mvarBTTPort3ActualIndex = vData
			Case 4
				mvarBTTPort4ActualIndex = vData
			Case 5
				mvarBTTPort5ActualIndex = vData
			Case 6
				mvarBTTPort6ActualIndex = vData
		End Select
	End Function
    ''' <summary>
    ''' Ordinary-order pilot flag; an index outside 1 to 6 returns False.
    ''' </summary>
    Public Function GetIsPilotPort(ByVal Index As Short) As Boolean
		Select Case Index
			Case 1
				GetIsPilotPort = mvarPort1IsPilotPort
			Case 2
				GetIsPilotPort = mvarPort2IsPilotPort
			Case 3
				GetIsPilotPort = mvarPort3IsPilotPort
			Case 4
				GetIsPilotPort = mvarPort4IsPilotPort
			Case 5
				GetIsPilotPort = mvarPort5IsPilotPort
			Case 6
				GetIsPilotPort = mvarPort6IsPilotPort
		End Select
	End Function

    ''' <summary>
    ''' Bottom-to-top pilot flag; a bad slot returns False.
    ''' </summary>
    Public Function GetIsPilotPortBottomtoTopOrder(ByVal Index As Short) As Boolean
     Select Case Index
            Case 1
                GetIsPilotPortBottomtoTopOrder = mvarBTTPort1IsPilotPort
            Case 2
                GetIsPilotPortBottomtoTopOrder = mvarBTTPort2IsPilotPort
            Case 3
                GetIsPilotPortBottomtoTopOrder = mvarBTTPort3IsPilotPort
            Case 4
                GetIsPilotPortBottomtoTopOrder = mvarBTTPort4IsPilotPort
            Case 5
                GetIsPilotPortBottomtoTopOrder = mvarBTTPort5IsPilotPort
            Case 6
                GetIsPilotPortBottomtoTopOrder = mvarBTTPort6IsPilotPort
		End Select
	End Function

    ''' <summary>
    ''' Returns the Short stored by SetActualIndexBottomtoTopOrder. An index outside 1 to 6 returns
    ''' 0, so 0 from this method does not prove the slot was set.
    ''' </summary>
    Public Function GetActualIndexBottomtoTopOrder(ByVal Index As Short) As Short
     Select Case Index
            Case 1
                GetActualIndexBottomtoTopOrder = mvarBTTPort1ActualIndex
            Case 2
                GetActualIndexBottomtoTopOrder = mvarBTTPort2ActualIndex
            Case 3
                GetActualIndexBottomtoTopOrder = mvarBTTPort3ActualIndex
            Case 4
                GetActualIndexBottomtoTopOrder = mvarBTTPort4ActualIndex
            Case 5
                GetActualIndexBottomtoTopOrder = mvarBTTPort5ActualIndex
            Case 6
                GetActualIndexBottomtoTopOrder = mvarBTTPort6ActualIndex
        End Select
    End Function
    ''' <summary>
    ''' Stores the drain flag in ordinary order. It returns Nothing with no error log, the same
    ''' pattern as SetIsPilotPort.
    ''' </summary>
    Public Function SetIsDrainPort(ByVal Index As Short, ByVal vData As Boolean)
		Select Case Index
			Case 1
				mvarPort1IsDrainPort = vData
			Case 2
				mvarPort2IsDrainPort = vData
			Case 3
				mvarPort3IsDrainPort = vData
			Case 4
				mvarPort4IsDrainPort = vData
			Case 5
				mvarPort5IsDrainPort = vData
			Case 6
				mvarPort6IsDrainPort = vData
		End Select
	End Function
	 ''' <summary>
	 ''' Friend setter for bottom-to-top drain flags; invalid slots are ignored.
	 ''' </summary>
	 Friend Function SetIsDrainPortBottomtoTopOrder(ByVal Index As Short, ByVal vData As Boolean)
		Select Case Index
			Case 1
				mvarBTTPort1IsDrainPort = vData
			Case 2
				mvarBTTPort2IsDrainPort = vData
			Case 3
				mvarBTTPort3IsDrainPort = vData
			Case 4
				mvarBTTPort4IsDrainPort = vData
			Case 5
				mvarBTTPort5IsDrainPort = vData
			Case 6
				mvarBTTPort6IsDrainPort = vData
		End Select
	End Function

    ''' <summary>
    ''' Ordinary-order drain flag; an index outside 1 to 6 returns False.
    ''' </summary>
    Public Function GetIsDrainPort(ByVal Index As Short) As Boolean
		Select Case Index
			Case 1
				GetIsDrainPort = mvarPort1IsDrainPort
			Case 2
				GetIsDrainPort = mvarPort2IsDrainPort
			Case 3
				GetIsDrainPort = mvarPort3IsDrainPort
			Case 4
				GetIsDrainPort = mvarPort4IsDrainPort
			Case 5
				GetIsDrainPort = mvarPort5IsDrainPort
			Case 6
				GetIsDrainPort = mvarPort6IsDrainPort
		End Select
	End Function

  ''' <summary>
  ''' Bottom-to-top drain flag; a bad slot returns False.
  ''' </summary>
  Public Function GetIsDrainPortBottomtoTopOrder(ByVal Index As Short) As Boolean
     Select Case Index
            Case 1
                GetIsDrainPortBottomtoTopOrder = mvarBTTPort1IsDrainPort
            Case 2
                GetIsDrainPortBottomtoTopOrder = mvarBTTPort2IsDrainPort
            Case 3
                GetIsDrainPortBottomtoTopOrder = mvarBTTPort3IsDrainPort
            Case 4
                GetIsDrainPortBottomtoTopOrder = mvarBTTPort4IsDrainPort
            Case 5
                GetIsDrainPortBottomtoTopOrder = mvarBTTPort5IsDrainPort
            Case 6
                GetIsDrainPortBottomtoTopOrder = mvarBTTPort6IsDrainPort
		End Select
	End Function
	        ''' <summary>
	        ''' Keeps the connection priority as free text, with no check on its content or format.
	        ''' An invalid index is ignored and the call returns Nothing.
	        ''' </summary>
	        Public Function SetPortConnectionPriority(ByVal Index As Short, ByVal Priority As String)
		Select Case Index
			Case 1
				mvarPort1ConnPriority = Priority
			Case 2
				mvarPort2ConnPriority = Priority
			Case 3
				mvarPort3ConnPriority = Priority
			Case 4
				mvarPort4ConnPriority = Priority
			Case 5
				mvarPort5ConnPriority = Priority
			Case 6
				mvarPort6ConnPriority = Priority
		End Select
	End Function

	 ''' <summary>
	 ''' Friend setter for bottom-to-top priorities, with the same unchecked behaviour.
	 ''' </summary>
	 Friend Function SetPortConnectionPriorityBottomtoTopOrder(ByVal Index As Short, ByVal Priority As String)
		Select Case Index
			Case 1
				mvarBTTPort1ConnPriority = Priority
			Case 2
				mvarBTTPort2ConnPriority = Priority
			Case 3
				mvarBTTPort3ConnPriority = Priority
			Case 4
				mvarBTTPort4ConnPriority = Priority
			Case 5
				mvarBTTPort5ConnPriority = Priority
			Case 6
				mvarBTTPort6ConnPriority = Priority
		End Select
	End Function

   ''' <summary>
   ''' Returns the stored priority text; an index outside 1 to 6 returns Nothing.
   ''' </summary>
   Public Function GetPortConnectionPriority(ByVal Index As Short) As String
		Select Case Index
			Case 1
				GetPortConnectionPriority = mvarPort1ConnPriority
			Case 2
				GetPortConnectionPriority = mvarPort2ConnPriority
			Case 3
				GetPortConnectionPriority = mvarPort3ConnPriority
			Case 4
				GetPortConnectionPriority = mvarPort4ConnPriority
			Case 5
				GetPortConnectionPriority = mvarPort5ConnPriority
			Case 6
				GetPortConnectionPriority = mvarPort6ConnPriority
		End Select
	End Function

    ''' <summary>
    ''' Bottom-to-top priority text; a bad slot returns Nothing.
    ''' </summary>
    Public Function GetPortConnectionPriorityBottomtoTopOrder(ByVal Index As Short) As String
     Select Case Index
            Case 1
                GetPortConnectionPriorityBottomtoTopOrder = mvarBTTPort1ConnPriority
            Case 2
                GetPortConnectionPriorityBottomtoTopOrder = mvarBTTPort2ConnPriority
            Case 3
                GetPortConnectionPriorityBottomtoTopOrder = mvarBTTPort3ConnPriority
            Case 4
                GetPortConnectionPriorityBottomtoTopOrder = mvarBTTPort4ConnPriority
            Case 5
                GetPortConnectionPriorityBottomtoTopOrder = mvarBTTPort5ConnPriority
            Case 6
                GetPortConnectionPriorityBottomtoTopOrder = mvarBTTPort6ConnPriority
		End Select
	End Function
    ''' <summary>
    ''' Stores the count separately from the connected-cavities string. Nothing here keeps the two
    ''' consistent: setting "C1;C2" does not make the count 2, so callers must update both.
    ''' </summary>
    Public Function SetConnectedCavityCount(ByVal pIndex As Short, ByVal CavityCount As Short)
		Select Case pIndex
			Case 1
				mvarPort1ConnCavitiesCount = CavityCount
			Case 2
				mvarPort2ConnCavitiesCount = CavityCount
			Case 3
				mvarPort3ConnCavitiesCount = CavityCount
			Case 4
				mvarPort4ConnCavitiesCount = CavityCount
			Case 5
				mvarPort5ConnCavitiesCount = CavityCount
			Case 6
				mvarPort6ConnCavitiesCount = CavityCount
		End Select

	End Function
	 ''' <summary>
	 ''' Friend bottom-to-top count setter; invalid slots are ignored.
	 ''' </summary>
	 Friend Function SetConnectedCavitiesCountBottomtoTopOrder(ByVal pIndex As Short, ByVal CavityCount As Short)
		Select Case pIndex
			Case 1
				mvarBTTPort1ConnCavitiesCount = CavityCount
			Case 2
				mvarBTTPort2ConnCavitiesCount = CavityCount
			Case 3
				mvarBTTPort3ConnCavitiesCount = CavityCount
			Case 4
				mvarBTTPort4ConnCavitiesCount = CavityCount
			Case 5
				mvarBTTPort5ConnCavitiesCount = CavityCount
			Case 6
				mvarBTTPort6ConnCavitiesCount = CavityCount
			End Select

	End Function
   ''' <summary>
   ''' Returns the stored count, not one computed from the cavity string. An index outside 1 to 6
   ''' returns 0.
   ''' </summary>
   Public Function GetConnectedCavityCount(ByVal pIndex As Short) As Short
		Select Case pIndex
			Case 1
				GetConnectedCavityCount = mvarPort1ConnCavitiesCount
			Case 2
				GetConnectedCavityCount = mvarPort2ConnCavitiesCount
			Case 3
				GetConnectedCavityCount = mvarPort3ConnCavitiesCount
			Case 4
				GetConnectedCavityCount = mvarPort4ConnCavitiesCount
			Case 5
				GetConnectedCavityCount = mvarPort5ConnCavitiesCount
			Case 6
				GetConnectedCavityCount = mvarPort6ConnCavitiesCount
		End Select

	End Function

	   ''' <summary>
	   ''' Bottom-to-top count; a bad slot returns 0.
	   ''' </summary>
	   Public Function GetConnectedCavityCountBottomtoTopOrder(ByVal pIndex As Short) As Short
		Select Case pIndex
			Case 1
				GetConnectedCavityCountBottomtoTopOrder = mvarBTTPort1ConnCavitiesCount
			Case 2
				GetConnectedCavityCountBottomtoTopOrder = mvarBTTPort2ConnCavitiesCount
			Case 3
				GetConnectedCavityCountBottomtoTopOrder = mvarBTTPort3ConnCavitiesCount
			Case 4
				GetConnectedCavityCountBottomtoTopOrder = mvarBTTPort4ConnCavitiesCount
			Case 5
				GetConnectedCavityCountBottomtoTopOrder = mvarBTTPort5ConnCavitiesCount
			Case 6
				GetConnectedCavityCountBottomtoTopOrder = mvarBTTPort6ConnCavitiesCount
		End Select

	End Function
    ''' <summary>
    ''' Stores a cavity list for a port in ordinary order. GetConnectedCavitiesCol splits these
    ''' strings on ";", so entries must use that separator to be returned as separate items.
    ''' </summary>
    Public Function SetConnectedCavities(ByVal pIndex As Short, ByVal cavityString As String)
		Select Case pIndex
			Case 1
				mvarPort1ConnectedCavities = cavityString
			Case 2
				mvarPort2ConnectedCavities = cavityString
			Case 3
				mvarPort3ConnectedCavities = cavityString
			Case 4
				mvarPort4ConnectedCavities = cavityString
			Case 5
				mvarPort5ConnectedCavities = cavityString
			Case 6
				mvarPort6ConnectedCavities = cavityString
		End Select

	End Function
     ''' <summary>
     ''' Friend bottom-to-top cavity list setter. GetConnectedCavitiesCol never reads these values;
     ''' they are reachable only through GetConnectedCavitiesBottomtoTopOrder.
     ''' </summary>
     Friend Function SetConnectedCavitiesBottomtoTopOrder(ByVal pIndex As Short, ByVal cavityString As String)
		Select Case pIndex
			Case 1
				mvarBTTPort1ConnectedCavities = cavityString
			Case 2
				mvarBTTPort2ConnectedCavities = cavityString
			Case 3
				mvarBTTPort3ConnectedCavities = cavityString
			Case 4
				mvarBTTPort4ConnectedCavities = cavityString
			Case 5
				mvarBTTPort5ConnectedCavities = cavityString
			Case 6
				mvarBTTPort6ConnectedCavities = cavityString
		End Select

	End Function
    ''' <summary>
    ''' Returns the raw semicolon-separated string, unsplit. An index outside 1 to 6 returns
    ''' Nothing.
    ''' </summary>
    Public Function GetConnectedCavities(ByVal pIndex As Short) As String
		Select Case pIndex
			Case 1
				GetConnectedCavities = mvarPort1ConnectedCavities
			Case 2
				GetConnectedCavities = mvarPort2ConnectedCavities
			Case 3
				GetConnectedCavities = mvarPort3ConnectedCavities
			Case 4
				GetConnectedCavities = mvarPort4ConnectedCavities
			Case 5
				GetConnectedCavities = mvarPort5ConnectedCavities
			Case 6
				GetConnectedCavities = mvarPort6ConnectedCavities
		End Select

	End Function

	    ''' <summary>
	    ''' Raw bottom-to-top cavity string; a bad slot returns Nothing.
	    ''' </summary>
	    Public Function GetConnectedCavitiesBottomtoTopOrder(ByVal pIndex As Short) As String
		Select Case pIndex
			Case 1
				GetConnectedCavitiesBottomtoTopOrder = mvarBTTPort1ConnectedCavities
			Case 2
				GetConnectedCavitiesBottomtoTopOrder = mvarBTTPort2ConnectedCavities
			Case 3
				GetConnectedCavitiesBottomtoTopOrder = mvarBTTPort3ConnectedCavities
			Case 4
				GetConnectedCavitiesBottomtoTopOrder = mvarBTTPort4ConnectedCavities
			Case 5
				GetConnectedCavitiesBottomtoTopOrder = mvarBTTPort5ConnectedCavities
			Case 6
				GetConnectedCavitiesBottomtoTopOrder = mvarBTTPort6ConnectedCavities
		End Select

	End Function

    ''' <summary>
    ''' Builds one Collection from the six ordinary-order cavity strings, taking ports 1 to 6 in
    ''' turn and keeping each string's internal order. For example, port 1 "C1;C2", port 3 "C5" and
    ''' the others empty give C1, C2, C5. An empty Collection results when no port has a list.
    ''' </summary>
    Public Function GetConnectedCavitiesCol() As Object
        Dim pColCavity As New Collection
        ' In VB, Nothing compares equal to "", so ports never set are skipped along with
        ' explicitly empty ones.
        If mvarPort1ConnectedCavities <> "" Then
            Dim pCavitiesArray As Object = Split(mvarPort1ConnectedCavities, ";")
            ' UBound 0 means the string had no ";", so the whole string is added. Otherwise every
            ' piece is added, including empty ones: "A;;B" yields "A", "", "B".
            If UBound(pCavitiesArray) > 0 Then
                Dim lCtr As Short
                For lCtr = 0 To UBound(pCavitiesArray)
                    ' Items are added without keys, so a cavity listed under two ports appears
                    ' twice and no duplicate-key error can occur.
                    pColCavity.Add(pCavitiesArray(lCtr))
                Next
            Else
                pColCavity.Add(mvarPort1ConnectedCavities)
            End If

        End If

        ' Port 2 follows the same split-and-add rule, appending after port 1's entries.
        If mvarPort2ConnectedCavities <> "" Then
            Dim pCavitiesArray As Object = Split(mvarPort2ConnectedCavities, ";")
            If UBound(pCavitiesArray) > 0 Then
                Dim lCtr As Short
                For lCtr = 0 To UBound(pCavitiesArray)
                    pColCavity.Add(pCavitiesArray(lCtr))
                Next
            Else
                pColCavity.Add(mvarPort2ConnectedCavities)
            End If

        End If
        ' Port 3, same rule.
        If mvarPort3ConnectedCavities <> "" Then
            Dim pCavitiesArray As Object = Split(mvarPort3ConnectedCavities, ";")
            If UBound(pCavitiesArray) > 0 Then
                Dim lCtr As Short
                For lCtr = 0 To UBound(pCavitiesArray)
                    pColCavity.Add(pCavitiesArray(lCtr))
                Next
            Else
                pColCavity.Add(mvarPort3ConnectedCavities)
            End If

        End If
        ' Port 4, same rule.
        If mvarPort4ConnectedCavities <> "" Then
            Dim pCavitiesArray As Object = Split(mvarPort4ConnectedCavities, ";")
            If UBound(pCavitiesArray) > 0 Then
                Dim lCtr As Short
                For lCtr = 0 To UBound(pCavitiesArray)
                    pColCavity.Add(pCavitiesArray(lCtr))
                Next
            Else
                pColCavity.Add(mvarPort4ConnectedCavities)
            End If

        End If

        ' Port 5, same rule.
        If mvarPort5ConnectedCavities <> "" Then
            Dim pCavitiesArray As Object = Split(mvarPort5ConnectedCavities, ";")
            If UBound(pCavitiesArray) > 0 Then
                Dim lCtr As Short
                For lCtr = 0 To UBound(pCavitiesArray)
                    pColCavity.Add(pCavitiesArray(lCtr))
                Next
            Else
                pColCavity.Add(mvarPort5ConnectedCavities)
            End If

        End If

        ' Port 6 is the last; its entries end the Collection.
        If mvarPort6ConnectedCavities <> "" Then
            Dim pCavitiesArray As Object = Split(mvarPort6ConnectedCavities, ";")
            If UBound(pCavitiesArray) > 0 Then
                Dim lCtr As Short
                For lCtr = 0 To UBound(pCavitiesArray)
                    pColCavity.Add(pCavitiesArray(lCtr))
                Next
            Else
                pColCavity.Add(mvarPort6ConnectedCavities)
            End If

        End If
        ' The result is returned as Object, so callers use late binding or a cast. Collection
        ' items are 1-based.
        GetConnectedCavitiesCol = pColCavity
    End Function

    ''' <summary>
    ''' Unlike the other unchecked setters, this one logs "Invalid Port Index :" for an index
    ''' outside 1 to 6. It still declares no return type and never assigns one, so the result is
    ''' Nothing whether or not the write happened.
    ''' </summary>
    Public Function SetConnectingCavity(ByVal pIndex As Short, ByVal vData As String)
		Select Case pIndex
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
			Case Else
                If StrErrorMessage <> "" Then
                    StrErrorMessage = StrErrorMessage & vbCrLf & "Invalid Port Index :" & pIndex
                Else
                    StrErrorMessage = "Invalid Port Index :" & pIndex
                End If
		End Select
	End Function

     ''' <summary>
     ''' Friend bottom-to-top version of SetConnectingCavity, logging bad slots the same way.
     ''' </summary>
     Friend Function SetConnectingCavityBottomtoTopOrder(ByVal pIndex As Short, ByVal vData As String)
		Select Case pIndex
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
			Case Else
                If StrErrorMessage <> "" Then
                    StrErrorMessage = StrErrorMessage & vbCrLf & "Invalid Port Index :" & pIndex
                Else
                    StrErrorMessage = "Invalid Port Index :" & pIndex
                End If

		End Select
	End Function
    ''' <summary>
    ''' This getter logs a bad index to StrErrorMessage, unlike most getters here, but it still
    ''' returns Nothing in that case. Callers must inspect StrErrorMessage to tell the two apart.
    ''' </summary>
    Public Function GetConnectingCavity(ByVal pIndex As Short) As String
		Select Case pIndex
			Case 1
				GetConnectingCavity = mvarPort1ConnectingCavity
			Case 2
				GetConnectingCavity = mvarPort2ConnectingCavity
			Case 3
				GetConnectingCavity = mvarPort3ConnectingCavity
			Case 4
				GetConnectingCavity = mvarPort4ConnectingCavity
			Case 5
				GetConnectingCavity = mvarPort5ConnectingCavity
			Case 6
				GetConnectingCavity = mvarPort6ConnectingCavity
			Case Else
                If StrErrorMessage <> "" Then
                    StrErrorMessage = StrErrorMessage & vbCrLf & "Invalid Port Index :" & pIndex
                Else
                    StrErrorMessage = "Invalid Port Index :" & pIndex
                End If

		End Select
	End Function

    ''' <summary>
    ''' Bottom-to-top connecting cavity. A bad slot appends to StrErrorMessage and returns Nothing.
    ''' </summary>
    Public Function GetConnectingCavityBottomtoTopOrder(ByVal pIndex As Short) As String
     Select Case pIndex
            Case 1
                GetConnectingCavityBottomtoTopOrder = mvarBTTPort1ConnectingCavity
            Case 2
                GetConnectingCavityBottomtoTopOrder = mvarBTTPort2ConnectingCavity
            Case 3
                GetConnectingCavityBottomtoTopOrder = mvarBTTPort3ConnectingCavity
            Case 4
                GetConnectingCavityBottomtoTopOrder = mvarBTTPort4ConnectingCavity
            Case 5
                GetConnectingCavityBottomtoTopOrder = mvarBTTPort5ConnectingCavity
            Case 6
                GetConnectingCavityBottomtoTopOrder = mvarBTTPort6ConnectingCavity
            Case Else
                If StrErrorMessage <> "" Then
                    StrErrorMessage = StrErrorMessage & vbCrLf & "Invalid Port Index :" & pIndex
                Else
                    StrErrorMessage = "Invalid Port Index :" & pIndex
                End If

        End Select
    End Function
 End Class

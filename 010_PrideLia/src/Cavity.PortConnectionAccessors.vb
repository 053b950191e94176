' Stores and reads connection attributes for six fixed port slots of a Cavity: minimum connection
' hole size, threaded, pilot and drain flags, connection priority, connected-cavity count and
' list, and connecting cavity. Most attributes are kept twice, once in the ordinary port order and
' once in a separate bottom-to-top set, and writing one set never changes the other, so callers
' must fill both consistently. Every accessor maps a 1-based index to one of six separate fields
' through a Select Case, so adding a seventh port means a new field and a new Case in every
' method. The bottom-to-top setters are Friend while all getters are Public, so code outside the
' assembly can read both orderings but write only the ordinary one. GetConnectedCavitiesCol merges
' the semicolon-separated connected-cavity lists of ports 1 to 6 into one Collection.
Option Strict Off
Option Explicit On

Partial Public Class Cavity

    'set - min conn hole size
    Public Function SetPortMinConnHoleSize(ByVal nIndex As Short, ByVal vData As String) As Boolean
        ' Stores the size string exactly as given, with no parsing or range check on the value
        ' itself. Only indexes 1 to 6 are accepted; any other index leaves every field unchanged,
        ' records the error and returns False, so callers should test the result.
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
                ' Messages accumulate in StrErrorMessage and nothing here clears it. A CRLF is put
                ' only between messages, so a bad index 7 followed by a bad index 0 gives "Invalid
                ' Index :7", CRLF, "Invalid Index :0", with no leading blank line.
                If StrErrorMessage <> "" Then
                    StrErrorMessage = StrErrorMessage & vbCrLf & "Invalid Index :" & nIndex
                Else
                    StrErrorMessage = "Invalid Index :" & nIndex
                End If
                ' Returns before the final Return True, so an invalid index is the only way this
                ' function yields False.
                Return False
        End Select
        Return True
    End Function

    '   set - min conn hole size for bottom to top order
    Friend Function SetPortMinConnHoleSizeBottomtoTopOrder(ByVal nIndex As Short, ByVal vData As String) As Boolean
        ' Same index handling and error recording as SetPortMinConnHoleSize, but it writes only
        ' the bottom-to-top fields; the ordinary-order size for the same slot is left as it was.
        ' Friend, so only code in this assembly can fill this ordering.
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
                Return False
        End Select
        Return True
    End Function

    'get - min conn hole size
    Public Function GetPortMinConnHoleSize(ByVal nIndex As Short) As String
        ' An index outside 1 to 6 matches no Case and the function ends without a Return, so it
        ' yields Nothing, the String default. Unlike the setter, nothing is added to
        ' StrErrorMessage, so a bad index and an unset size look alike to the caller.
        Select Case nIndex
            Case 1
                Return mvarPort1MinConnHoleSize
            Case 2
                Return mvarPort2MinConnHoleSize
            Case 3
                Return mvarPort3MinConnHoleSize
            Case 4
                Return mvarPort4MinConnHoleSize
            Case 5
                Return mvarPort5MinConnHoleSize
            Case 6
                Return mvarPort6MinConnHoleSize
        End Select
    End Function

    'get - min conn hole size for bottom to top order
    Public Function GetPortMinConnHoleSizeBottomtoTopOrder(ByVal nIndex As Short) As String
        ' Reads the bottom-to-top set filled by SetPortMinConnHoleSizeBottomtoTopOrder; an
        ' out-of-range index returns Nothing without any error message.
        Select Case nIndex
            Case 1
                Return mvarBTTPort1MinConnHoleSize
            Case 2
                Return mvarBTTPort2MinConnHoleSize
            Case 3
                Return mvarBTTPort3MinConnHoleSize
            Case 4
                Return mvarBTTPort4MinConnHoleSize
            Case 5
                Return mvarBTTPort5MinConnHoleSize
            Case 6
                Return mvarBTTPort6MinConnHoleSize
        End Select
    End Function

    'set - is threaded port (contains port taper angle)
    Public Function SetPortIsThreadedPort(ByVal nIndex As Short, ByVal vData As Boolean) As Boolean
        ' Returns True once the flag is stored for slots 1 to 6; any other index stores nothing,
        ' appends "Invalid Index :" and the index to StrErrorMessage, and returns False.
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
                If StrErrorMessage <> "" Then
                    StrErrorMessage = StrErrorMessage & vbCrLf & "Invalid Index :" & nIndex
                Else
                    StrErrorMessage = "Invalid Index :" & nIndex
                End If
                Return False
        End Select
        Return True
    End Function

    'set - is threaded port (contains port taper angle) for bottom to top order
    Friend Function SetIsThreadedPortBottomtoTopOrder(ByVal nIndex As Short, ByVal vData As Boolean) As Boolean
        ' Bottom-to-top counterpart of SetPortIsThreadedPort, with the same True/False result and
        ' the same accumulated error text; it does not touch the ordinary-order flag.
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
                Return False
        End Select
        Return True
    End Function

    'get - is threaded port (contains port taper angle)
    Public Function GetPortIsThreadedPort(ByVal nIndex As Short) As Boolean
        ' Out-of-range indexes fall through to the Boolean default, False, which cannot be told
        ' apart from a port that was explicitly marked as not threaded.
        Select Case nIndex
            Case 1
                Return mvarPort1IsThreadedPort
            Case 2
                Return mvarPort2IsThreadedPort
            Case 3
                Return mvarPort3IsThreadedPort
            Case 4
                Return mvarPort4IsThreadedPort
            Case 5
                Return mvarPort5IsThreadedPort
            Case 6
                Return mvarPort6IsThreadedPort
        End Select
    End Function


    'get - is threaded port (contains port taper angle) for bottom to top order
    Public Function GetPortIsThreadedPortBottomtoTopOrder(ByVal nIndex As Short) As Boolean
        ' Same lookup over the bottom-to-top flags; an invalid index silently yields False.
        Select Case nIndex
            Case 1
                Return mvarBTTPort1IsThreadedPort
            Case 2
                Return mvarBTTPort2IsThreadedPort
            Case 3
                Return mvarBTTPort3IsThreadedPort
            Case 4
                Return mvarBTTPort4IsThreadedPort
            Case 5
                Return mvarBTTPort5IsThreadedPort
            Case 6
                Return mvarBTTPort6IsThreadedPort
        End Select
    End Function

    'set - is pilot port
    Public Function SetIsPilotPort(ByVal Index As Short, ByVal vData As Boolean)

        ' Declared without an As clause, so under Option Strict Off the return type is Object; no
        ' value is ever assigned, so callers receive Nothing. An index outside 1 to 6 is ignored
        ' with no entry in StrErrorMessage.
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

    ' set - is pilot port for bottom to top order
    Friend Function SetIsPilotPortBottomtoTopOrder(ByVal Index As Short, ByVal vData As Boolean)

        ' Writes only the bottom-to-top pilot flag; like SetIsPilotPort it returns Nothing and
        ' drops an invalid index without a message.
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

    'set - actual index for bottom to top order
    Friend Function SetActualIndexBottomtoTopOrder(ByVal Index As Short, ByVal vData As Short)

        ' Records a Short against a bottom-to-top slot, read back by
        ' GetActualIndexBottomtoTopOrder. The stored value is not checked, and an invalid slot
        ' index is ignored without an error message.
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

    'get - is pilot port
    Public Function GetIsPilotPort(ByVal Index As Short) As Boolean

        ' For indexes outside 1 to 6 no Return runs, so the result is False.
        Select Case Index
            Case 1
                Return mvarPort1IsPilotPort
            Case 2
                Return mvarPort2IsPilotPort
            Case 3
                Return mvarPort3IsPilotPort
            Case 4
                Return mvarPort4IsPilotPort
            Case 5
                Return mvarPort5IsPilotPort
            Case 6
                Return mvarPort6IsPilotPort
        End Select

    End Function

    'get - is pilot port for bottom to top order
    Public Function GetIsPilotPortBottomtoTopOrder(ByVal Index As Short) As Boolean

        ' Reads the bottom-to-top pilot flags; an invalid index gives False with no error
        ' recorded.
        Select Case Index
            Case 1
                Return mvarBTTPort1IsPilotPort
            Case 2
                Return mvarBTTPort2IsPilotPort
            Case 3
                Return mvarBTTPort3IsPilotPort
            Case 4
                Return mvarBTTPort4IsPilotPort
            Case 5
                Return mvarBTTPort5IsPilotPort
            Case 6
                Return mvarBTTPort6IsPilotPort
        End Select

    End Function

    'get - actual index for bottom to top order
    Public Function GetActualIndexBottomtoTopOrder(ByVal Index As Short) As Short

        ' Returns the Short stored by SetActualIndexBottomtoTopOrder for this slot; an index
        ' outside 1 to 6 gives 0, the Short default.
        Select Case Index
            Case 1
                Return mvarBTTPort1ActualIndex
            Case 2
                Return mvarBTTPort2ActualIndex
            Case 3
                Return mvarBTTPort3ActualIndex
            Case 4
                Return mvarBTTPort4ActualIndex
            Case 5
                Return mvarBTTPort5ActualIndex
            Case 6
                Return mvarBTTPort6ActualIndex
        End Select

    End Function

    'set - is drain port
    Public Function SetIsDrainPort(ByVal Index As Short, ByVal vData As Boolean)

        ' Like the pilot-port setter, this returns Nothing as an Object and silently skips indexes
        ' outside 1 to 6.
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

    'set - is drain port for bottom to top order
    Friend Function SetIsDrainPortBottomtoTopOrder(ByVal Index As Short, ByVal vData As Boolean)

        ' Bottom-to-top counterpart of SetIsDrainPort; the ordinary-order drain flag for the same
        ' slot is left untouched.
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

    'get - is drain port
    Public Function GetIsDrainPort(ByVal Index As Short) As Boolean

        ' An invalid index gives False, the same value as a port that is not a drain port.
        Select Case Index
            Case 1
                Return mvarPort1IsDrainPort
            Case 2
                Return mvarPort2IsDrainPort
            Case 3
                Return mvarPort3IsDrainPort
            Case 4
                Return mvarPort4IsDrainPort
            Case 5
                Return mvarPort5IsDrainPort
            Case 6
                Return mvarPort6IsDrainPort
        End Select

    End Function

    'get - is drain port for bottom to top order
    Public Function GetIsDrainPortBottomtoTopOrder(ByVal Index As Short) As Boolean

        ' Reads the bottom-to-top drain flags; out-of-range indexes give False without an error.
        Select Case Index
            Case 1
                Return mvarBTTPort1IsDrainPort
            Case 2
                Return mvarBTTPort2IsDrainPort
            Case 3
                Return mvarBTTPort3IsDrainPort
            Case 4
                Return mvarBTTPort4IsDrainPort
            Case 5
                Return mvarBTTPort5IsDrainPort
            Case 6
                Return mvarBTTPort6IsDrainPort
        End Select

    End Function

    'set- connection priority at port
    Public Function SetPortConnectionPriority(ByVal Index As Short, ByVal Priority As String)

        ' Priority is kept as a free string and not validated or compared here. Indexes outside 1
        ' to 6 are ignored, and the function returns Nothing.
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

    'set- connection priority at port for bottom to top order
    Friend Function SetPortConnectionPriorityBottomtoTopOrder(ByVal Index As Short, ByVal Priority As String)

        ' Writes the bottom-to-top priority only, so each ordering has to be set separately to
        ' stay in step.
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

    'get- connection priority at port
    Public Function GetPortConnectionPriority(ByVal Index As Short) As String

        ' Returns the priority string exactly as stored, or Nothing for an index outside 1 to 6.
        Select Case Index
            Case 1
                Return mvarPort1ConnPriority
            Case 2
                Return mvarPort2ConnPriority
            Case 3
                Return mvarPort3ConnPriority
            Case 4
                Return mvarPort4ConnPriority
            Case 5
                Return mvarPort5ConnPriority
            Case 6
                Return mvarPort6ConnPriority
        End Select

    End Function

    'get- connection priority at port for bottom to top order
    Public Function GetPortConnectionPriorityBottomtoTopOrder(ByVal Index As Short) As String

        ' Bottom-to-top lookup; an invalid index returns Nothing with no error recorded.
        Select Case Index
            Case 1
                Return mvarBTTPort1ConnPriority
            Case 2
                Return mvarBTTPort2ConnPriority
            Case 3
                Return mvarBTTPort3ConnPriority
            Case 4
                Return mvarBTTPort4ConnPriority
            Case 5
                Return mvarBTTPort5ConnPriority
            Case 6
                Return mvarBTTPort6ConnPriority
        End Select

    End Function


    'set- connecting cavity count at a port
    Public Function SetConnectedCavityCount(ByVal pIndex As Short, ByVal CavityCount As Short)

        ' The count is stored independently of the connected-cavities string for the same port;
        ' nothing here checks that it matches the number of entries in that string.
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

    'set- connecting cavity count at a port for bottom to top order
    Friend Function SetConnectedCavitiesCountBottomtoTopOrder(ByVal pIndex As Short, ByVal CavityCount As Short)

        ' Bottom-to-top counterpart of SetConnectedCavityCount; an invalid index is silently
        ' ignored.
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

    'get- connecting cavity count at a port
    Public Function GetConnectedCavityCount(ByVal pIndex As Short) As Short

        ' Returns 0, the Short default, for an index outside 1 to 6, which matches a port whose
        ' count is zero.
        Select Case pIndex
            Case 1
                Return mvarPort1ConnCavitiesCount
            Case 2
                Return mvarPort2ConnCavitiesCount
            Case 3
                Return mvarPort3ConnCavitiesCount
            Case 4
                Return mvarPort4ConnCavitiesCount
            Case 5
                Return mvarPort5ConnCavitiesCount
            Case 6
                Return mvarPort6ConnCavitiesCount
        End Select

    End Function

    'get- connecting cavity count at a port for bottom to top order
    Public Function GetConnectedCavityCountBottomtoTopOrder(ByVal pIndex As Short) As Short

        ' Reads the bottom-to-top counts; out-of-range indexes also return 0.
        Select Case pIndex
            Case 1
                Return mvarBTTPort1ConnCavitiesCount
            Case 2
                Return mvarBTTPort2ConnCavitiesCount
            Case 3
                Return mvarBTTPort3ConnCavitiesCount
            Case 4
                Return mvarBTTPort4ConnCavitiesCount
            Case 5
                Return mvarBTTPort5ConnCavitiesCount
            Case 6
                Return mvarBTTPort6ConnCavitiesCount
        End Select

    End Function

    'set- connecting cavities at a port
    Public Function SetConnectedCavities(ByVal pIndex As Short, ByVal cavityString As String)

        ' The string is stored whole; GetConnectedCavitiesCol later treats ";" as the separator
        ' between cavity entries in it. An invalid index is ignored without a message.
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

    'set- connecting cavities at a port for bottom to top order
    Friend Function SetConnectedCavitiesBottomtoTopOrder(ByVal pIndex As Short, ByVal cavityString As String)

        ' Writes the bottom-to-top list only; GetConnectedCavitiesCol reads only the
        ' ordinary-order fields, so values set here never appear in that collection.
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

    'get- connecting cavities at a port
    Public Function GetConnectedCavities(ByVal pIndex As Short) As String

        ' Returns the raw semicolon-separated string for the port, not a split list; an invalid
        ' index gives Nothing.
        Select Case pIndex
            Case 1
                Return mvarPort1ConnectedCavities
            Case 2
                Return mvarPort2ConnectedCavities
            Case 3
                Return mvarPort3ConnectedCavities
            Case 4
                Return mvarPort4ConnectedCavities
            Case 5
                Return mvarPort5ConnectedCavities
            Case 6
                Return mvarPort6ConnectedCavities
        End Select

    End Function

    'get- connecting cavities at a port for bottom to top order
    Public Function GetConnectedCavitiesBottomtoTopOrder(ByVal pIndex As Short) As String

        ' Bottom-to-top lookup of the raw list string; an out-of-range index returns Nothing.
        Select Case pIndex
            Case 1
                Return mvarBTTPort1ConnectedCavities
            Case 2
                Return mvarBTTPort2ConnectedCavities
            Case 3
                Return mvarBTTPort3ConnectedCavities
            Case 4
                Return mvarBTTPort4ConnectedCavities
            Case 5
                Return mvarBTTPort5ConnectedCavities
            Case 6
                Return mvarBTTPort6ConnectedCavities
        End Select

    End Function

    'get- collection of connected cavities of all ports (strings sep by ;)
    Public Function GetConnectedCavitiesCol() As Object

        ' Held as Object so that it can hold the String array returned by Split and be indexed
        ' late-bound under Option Strict Off.
        Dim CavityStr As Object
        Dim i As Short
        Dim ConnectCavityColl As Collection

        ' A fresh Collection is built on every call, so the caller gets its own copy; changing it
        ' does not affect the port fields.
        ConnectCavityColl = New Collection

        ' Ports are read in order 1 to 6, so items appear grouped by port in that order. In VB a
        ' Nothing string compares equal to "", so unset ports are skipped too.
        If mvarPort1ConnectedCavities <> "" Then
            CavityStr = Split(mvarPort1ConnectedCavities, ";")
            ' UBound above 0 means the string held at least one ";". For "C2;C5" the pieces "C2"
            ' and "C5" are added separately; for "C2;" the pieces "C2" and "" are added, because
            ' empty pieces are not filtered.
            If UBound(CavityStr) > 0 Then
                ' Items are added without a key, so the same cavity listed on two ports appears
                ' twice in the collection.
                For i = 0 To UBound(CavityStr)
                    ConnectCavityColl.Add(CavityStr(i))
                Next i
            Else
                ' With no ";" Split returns one element equal to the whole string, so adding the
                ' field directly gives the same single item.
                ConnectCavityColl.Add(mvarPort1ConnectedCavities)
            End If
        End If
        ' Port 2 follows exactly the same split-and-add steps as port 1.
        If mvarPort2ConnectedCavities <> "" Then
            CavityStr = Split(mvarPort2ConnectedCavities, ";")
            If UBound(CavityStr) > 0 Then
                For i = 0 To UBound(CavityStr)
                    ConnectCavityColl.Add(CavityStr(i))
                Next i
            Else
                ConnectCavityColl.Add(mvarPort2ConnectedCavities)
            End If
        End If
        ' Port 3, same steps; its entries follow those of ports 1 and 2.
        If mvarPort3ConnectedCavities <> "" Then
            CavityStr = Split(mvarPort3ConnectedCavities, ";")
            If UBound(CavityStr) > 0 Then
                For i = 0 To UBound(CavityStr)
                    ConnectCavityColl.Add(CavityStr(i))
                Next i
            Else
                ConnectCavityColl.Add(mvarPort3ConnectedCavities)
            End If
        End If
        ' Port 4, same steps.
        If mvarPort4ConnectedCavities <> "" Then
            CavityStr = Split(mvarPort4ConnectedCavities, ";")
            If UBound(CavityStr) > 0 Then
                For i = 0 To UBound(CavityStr)
                    ConnectCavityColl.Add(CavityStr(i))
                Next i
            Else
                ConnectCavityColl.Add(mvarPort4ConnectedCavities)
            End If
        End If
        ' Port 5, same steps.
        If mvarPort5ConnectedCavities <> "" Then
            CavityStr = Split(mvarPort5ConnectedCavities, ";")
            If UBound(CavityStr) > 0 Then
                For i = 0 To UBound(CavityStr)
                    ConnectCavityColl.Add(CavityStr(i))
                Next i
            Else
                ConnectCavityColl.Add(mvarPort5ConnectedCavities)
            End If
        End If
        ' Port 6, same steps; its entries come last.
        If mvarPort6ConnectedCavities <> "" Then
            CavityStr = Split(mvarPort6ConnectedCavities, ";")
            If UBound(CavityStr) > 0 Then
                For i = 0 To UBound(CavityStr)
                    ConnectCavityColl.Add(CavityStr(i))
                Next i
            Else
                ConnectCavityColl.Add(mvarPort6ConnectedCavities)
            End If
        End If

        ' The result is the VB Collection, so its items are numbered from 1. If all six ports are
        ' empty, it is an empty collection, not Nothing.
        Return ConnectCavityColl


    End Function

    'set- connecting cavity at port
    Public Function SetConnectingCavity(ByVal pIndex As Short, ByVal vData As String)

        ' Unlike the other Object-returning setters, this one records an invalid index, with the
        ' wording "Invalid Port Index :", but it still returns Nothing, so the error shows only
        ' through StrErrorMessage.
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
                ' The CRLF separator is added only when a message is already present, so messages
                ' from different accessors pile up in one string in call order.
                If StrErrorMessage <> "" Then
                    StrErrorMessage = StrErrorMessage & vbCrLf & "Invalid Port Index :" & pIndex
                Else
                    StrErrorMessage = "Invalid Port Index :" & pIndex
                End If
        End Select

    End Function

    'set- connecting cavity at port for bottom to top order
    Friend Function SetConnectingCavityBottomtoTopOrder(ByVal pIndex As Short, ByVal vData As String)

        ' Bottom-to-top counterpart of SetConnectingCavity, with the same "Invalid Port Index :"
        ' recording and Nothing return.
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

    'get- connecting cavity at port
    Public Function GetConnectingCavity(ByVal pIndex As Short) As String

        ' This getter also appends to StrErrorMessage for an index outside 1 to 6, then returns
        ' Nothing, so reading with a bad index changes the object's error state.
        Select Case pIndex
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
            Case Else
                If StrErrorMessage <> "" Then
                    StrErrorMessage = StrErrorMessage & vbCrLf & "Invalid Port Index :" & pIndex
                Else
                    StrErrorMessage = "Invalid Port Index :" & pIndex
                End If
        End Select

    End Function

    ' get- connecting cavity at port for bottom to top order
    Public Function GetConnectingCavityBottomtoTopOrder(ByVal pIndex As Short) As String

        ' Bottom-to-top lookup; an invalid index both returns Nothing and adds an "Invalid Port
        ' Index :" line to StrErrorMessage.
        Select Case pIndex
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
            Case Else
                If StrErrorMessage <> "" Then
                    StrErrorMessage = StrErrorMessage & vbCrLf & "Invalid Port Index :" & pIndex
                Else
                    StrErrorMessage = "Invalid Port Index :" & pIndex
                End If
        End Select

    End Function

End Class

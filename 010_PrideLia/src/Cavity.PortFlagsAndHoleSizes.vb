' Stores the settings of a cavity: flags, free-text fields, constraint references and per-port
' attributes for ports 1 to 6. Each per-port attribute exists twice, as a plain value and as a
' BottomtoTopOrder value, each with its own backing field. Most members are plain get/set wrappers
' with no validation or cross-checking, so the two orderings agree only when a caller writes both.
' Three getters compute instead of returning a stored value: LSDepth falls back to MinLSDepth when
' empty, NumberOfSteps counts positive circle diameters, and NumberOfPorts derives a port count
' from CavityType or from per-port data. The computed getters also overwrite their backing fields
' on each read, so those fields are only current right after the getter runs.
Option Strict Off
Option Explicit On

Partial Public Class Cavity
    'Property variables

    'In Port Boss Footprint related
    Public Property IsXPortFootPrintFootPrint() As Boolean
        Get
            ' The getter does not consult IsXPortFootPrintCavity, so the two footprint flags are
            ' independent and a caller that needs both set must assign each one.
            IsXPortFootPrintFootPrint = mvarIsXPortFootPrintFootPrint
        End Get
        Set(ByVal Value As Boolean)
            mvarIsXPortFootPrintFootPrint = Value
        End Set
    End Property
    Public Property IsXPortFootPrintCavity() As Boolean
        Get
            IsXPortFootPrintCavity = mvarIsXPortFootPrintCavity
        End Get
        Set(ByVal Value As Boolean)
            mvarIsXPortFootPrintCavity = Value
        End Set
    End Property
    ''' <summary>
    ''' The identifier is stored exactly as given, with no trimming or case folding, so comparisons
    ''' elsewhere see the text exactly as it was written.
    ''' </summary>
    Public Property HoleID() As String
        Get
            HoleID = mvarHoleID
        End Get
        Set(ByVal Value As String)
            mvarHoleID = Value
        End Set
    End Property

    ''' <summary>
    ''' Starts as True, so a newly created cavity reports itself sinkable until a caller clears the
    ''' flag.
    ''' </summary>
    Private mvarIsSinkable As Boolean = True
    Public Property IsSinkable() As Boolean
        Get
            IsSinkable = mvarIsSinkable
        End Get
        Set(ByVal Value As Boolean)
            mvarIsSinkable = Value
        End Set
    End Property


    ''' <summary>
    ''' Starts as String.Empty rather than Nothing, so reads on a fresh object return an empty
    ''' string. Assigning Nothing through the setter still stores Nothing.
    ''' </summary>
    Private mvarMainCavityComments As String = String.Empty
    Public Property MainCavityComments() As String
        Get
            MainCavityComments = mvarMainCavityComments
        End Get
        Set(ByVal Value As String)
            mvarMainCavityComments = Value
        End Set
    End Property
    ''' <summary>
    ''' Like the comment fields, the label starts empty and is stored verbatim with no length or
    ''' character checks.
    ''' </summary>
    Private mvarLabel As String = String.Empty
    Public Property Label() As String
        Get
            Label = mvarLabel
        End Get
        Set(ByVal Value As String)
            mvarLabel = Value
        End Set
    End Property

    Public Property ComponentProperties() As ValveProperty
        Get
            ComponentProperties = mvarComponentProperties
        End Get
        Set(ByVal Value As ValveProperty)
            mvarComponentProperties = Value
        End Set
    End Property

    ''' <summary>
    ''' Created eagerly with New so that StackValves returns an instance on a fresh cavity. The
    ''' setter replaces it wholesale with whatever the caller passes, including Nothing.
    ''' </summary>
    Private mvarStackValve As New StackValve
    Public Property StackValves() As StackValve
        Get
            StackValves = mvarStackValve
        End Get
        Set(ByVal Value As StackValve)
            mvarStackValve = Value
        End Set
    End Property

    Private mvarLSDepth As String = String.Empty
    Public Property LSDepth() As String
        Get
            ' In Visual Basic, comparing with "" treats Nothing as equal to the empty string, so
            ' both trigger the fallback. The fallback is written into the field, so the first such
            ' read fixes LSDepth at MinLSDepth's value at that moment. Later changes to MinLSDepth
            ' are not picked up unless the setter stores "" again.
            If mvarLSDepth = "" Then mvarLSDepth = MinLSDepth
            LSDepth = mvarLSDepth
        End Get
        Set(ByVal Value As String)
            ' Storing an empty string here re-arms the MinLSDepth fallback for the next read.
            mvarLSDepth = Value
        End Set
    End Property

    Private mvarLibraryName As String = String.Empty
    Public Property LibraryName() As String
        Get
            ' The library name is returned as stored; an empty string means none was assigned,
            ' since the field starts empty.
            LibraryName = mvarLibraryName

        End Get
        Set(ByVal Value As String)
            mvarLibraryName = Value
        End Set
    End Property
    ''' <summary>
    ''' Recomputed on every read, never cached. The count is also left in mvarNumberOfSteps as a
    ''' side effect.
    ''' </summary>
    Public ReadOnly Property NumberOfSteps() As Short
        Get
            Dim i As Short
            ' Reset before counting so that repeated reads do not accumulate onto the previous
            ' result.
            mvarNumberOfSteps = 0
            ' Scans 13 slots, 0 through 12, and counts every slot with a positive diameter whether
            ' or not the slots are contiguous. For example, positive diameters at slots 0, 1 and 5
            ' give 3. The result ranges from 0 to 13.
            For i = 0 To 12
                ' A slot counts only when EvaluateToDouble yields a value strictly greater than
                ' zero, so zero and negative results are skipped.
                If EvaluateToDouble(GetCircleDia(i)) > 0 Then
                    mvarNumberOfSteps += 1
                End If
            Next i
            NumberOfSteps = mvarNumberOfSteps
        End Get
    End Property
    ''' <summary>
    ''' Recomputed on every read, like NumberOfSteps, and also stored in mvarNumberOfPorts as a side
    ''' effect.
    ''' </summary>
    Public ReadOnly Property NumberOfPorts() As Short
        Get
            Dim i As Short
            ' Reset first so that when nothing below matches, the result is 0.
            mvarNumberOfPorts = 0

            ' UCase makes the match case-insensitive, so "port" or "Slot" also qualify. These four
            ' cavity types report exactly one port regardless of any per-port depth, net name or
            ' blocked state.
            If UCase(CavityType) = "PORT" Or UCase(CavityType) = "DH" Or UCase(CavityType) = "SLOT" Or UCase(CavityType) = "UNDERCUT" Then
                mvarNumberOfPorts = 1
            Else
                ' Scanning downward from 6 and leaving on the first hit returns the highest used
                ' port index, not a count of used ports. For example, if only port 4 has a net
                ' name, the result is 4 even though ports 1 to 3 are empty.
                For i = 6 To 1 Step -1
                    ' A port counts as used when its depth evaluates above zero, its trimmed net
                    ' name is non-blank, or it is marked blocked. Because Or does not
                    ' short-circuit, all three getters are called for each index checked.
                    If EvaluateToDouble(GetPortDepth(i).Trim()) > 0 Or GetPortNetName(i).Trim() <> String.Empty Or GetIsPortBlocked(i) Then
                        mvarNumberOfPorts = i
                        Exit For
                    End If
                Next

            End If

            ' For cavity types outside the four named above, the result lies between 0 and 6.
            NumberOfPorts = mvarNumberOfPorts

        End Get

    End Property
    ''' <summary>
    ''' The four constraint references each start empty and are stored verbatim. The setters do no
    ''' lookup, so nothing here confirms that a named edge or cavity exists.
    ''' </summary>
    Private mvarConstrainedWithEdge1 As String = String.Empty
    Public Property ConstrainedWithEdge1() As String
        Get
            ConstrainedWithEdge1 = mvarConstrainedWithEdge1
        End Get
        Set(ByVal Value As String)
            mvarConstrainedWithEdge1 = Value
        End Set
    End Property
    Private mvarConstrainedWithEdge2 As String = String.Empty
    Public Property ConstrainedWithEdge2() As String
        Get
            ConstrainedWithEdge2 = mvarConstrainedWithEdge2
        End Get
        Set(ByVal Value As String)
            mvarConstrainedWithEdge2 = Value
        End Set
    End Property
    Private mvarConstrainedWithCavity1 As String = String.Empty
    Public Property ConstrainedWithCavity1() As String
        Get
            ConstrainedWithCavity1 = mvarConstrainedWithCavity1
        End Get
        Set(ByVal Value As String)
            mvarConstrainedWithCavity1 = Value
        End Set
    End Property
    Private mvarConstrainedWithCavity2 As String = String.Empty
    Public Property ConstrainedWithCavity2() As String
        Get
            ConstrainedWithCavity2 = mvarConstrainedWithCavity2
        End Get
        Set(ByVal Value As String)
            mvarConstrainedWithCavity2 = Value
        End Set
    End Property


    ''' <summary>
    ''' Kept separate from MainCavityComments: each comment field has its own backing value, and
    ''' writing one leaves the other unchanged.
    ''' </summary>
    Private mvarComments As String = String.Empty
    Public Property Comments() As String
        Get
            Comments = mvarComments
        End Get
        Set(ByVal Value As String)
            mvarComments = Value
        End Set
    End Property

    ''' <summary>
    ''' Each of ports 1 to 6 has a drain flag in two forms, this plain one and a BottomtoTopOrder
    ''' counterpart over a separate mvarBTT field. Changing one leaves the other untouched, so a
    ''' caller that renumbers ports between orderings must write both.
    ''' </summary>
    Public Property Port1IsDrainPort() As Boolean
        Get
            Port1IsDrainPort = mvarPort1IsDrainPort
        End Get
        Set(ByVal Value As Boolean)
            mvarPort1IsDrainPort = Value
        End Set
    End Property


    ''' <summary>
    ''' Backed by mvarBTTPort1IsDrainPort, not mvarPort1IsDrainPort, so reading it never reflects
    ''' writes to Port1IsDrainPort.
    ''' </summary>
    Public Property Port1IsDrainPortBottomtoTopOrder() As Boolean
        Get
            Port1IsDrainPortBottomtoTopOrder = mvarBTTPort1IsDrainPort
        End Get
        Set(ByVal Value As Boolean)
            mvarBTTPort1IsDrainPort = Value
        End Set
    End Property


    ''' <summary>
    ''' Port 2 follows the same pairing as port 1; the plain and bottom-to-top flags may hold
    ''' different values for the same port.
    ''' </summary>
    Public Property Port2IsDrainPort() As Boolean
        Get
            Port2IsDrainPort = mvarPort2IsDrainPort
        End Get
        Set(ByVal Value As Boolean)
            mvarPort2IsDrainPort = Value
        End Set
    End Property

    Public Property Port2IsDrainPortBottomtoTopOrder() As Boolean
        Get
            Port2IsDrainPortBottomtoTopOrder = mvarBTTPort2IsDrainPort
        End Get
        Set(ByVal Value As Boolean)
            mvarBTTPort2IsDrainPort = Value
        End Set
    End Property

    Public Property Port3IsDrainPort() As Boolean
        Get
            Port3IsDrainPort = mvarPort3IsDrainPort
        End Get
        Set(ByVal Value As Boolean)
            mvarPort3IsDrainPort = Value
        End Set
    End Property

    Public Property Port3IsDrainPortBottomtoTopOrder() As Boolean
        Get
            Port3IsDrainPortBottomtoTopOrder = mvarBTTPort3IsDrainPort
        End Get
        Set(ByVal Value As Boolean)
            mvarBTTPort3IsDrainPort = Value
        End Set
    End Property

    Public Property Port4IsDrainPort() As Boolean
        Get
            Port4IsDrainPort = mvarPort4IsDrainPort
        End Get
        Set(ByVal Value As Boolean)
            mvarPort4IsDrainPort = Value
        End Set
    End Property


    Public Property Port4IsDrainPortBottomtoTopOrder() As Boolean
        Get
            Port4IsDrainPortBottomtoTopOrder = mvarBTTPort4IsDrainPort
        End Get
        Set(ByVal Value As Boolean)
            mvarBTTPort4IsDrainPort = Value
        End Set
    End Property

    Public Property Port5IsDrainPort() As Boolean
        Get
            Port5IsDrainPort = mvarPort5IsDrainPort
        End Get
        Set(ByVal Value As Boolean)
            mvarPort5IsDrainPort = Value
        End Set
    End Property


    Public Property Port5IsDrainPortBottomtoTopOrder() As Boolean
        Get
            Port5IsDrainPortBottomtoTopOrder = mvarBTTPort5IsDrainPort
        End Get
        Set(ByVal Value As Boolean)
            mvarBTTPort5IsDrainPort = Value
        End Set
    End Property

    ''' <summary>
    ''' Port 6 is the highest drain-flag index, matching the upper bound NumberOfPorts scans from.
    ''' </summary>
    Public Property Port6IsDrainPort() As Boolean
        Get
            Port6IsDrainPort = mvarPort6IsDrainPort
        End Get
        Set(ByVal Value As Boolean)
            mvarPort6IsDrainPort = Value
        End Set
    End Property

    Public Property Port6IsDrainPortBottomtoTopOrder() As Boolean
        Get
            Port6IsDrainPortBottomtoTopOrder = mvarBTTPort6IsDrainPort
        End Get
        Set(ByVal Value As Boolean)
            mvarBTTPort6IsDrainPort = Value
        End Set
    End Property

    ''' <summary>
    ''' The pilot flags repeat the drain-flag layout: one plain and one BottomtoTopOrder property
    ''' per port, each over its own field. A port may be flagged as both drain and pilot, since
    ''' nothing here makes the two exclusive.
    ''' </summary>
    Public Property Port1IsPilotPort() As Boolean
        Get
            Port1IsPilotPort = mvarPort1IsPilotPort
        End Get
        Set(ByVal Value As Boolean)
            mvarPort1IsPilotPort = Value
        End Set
    End Property

    ''' <summary>
    ''' Independent of Port1IsPilotPort; it is read from and written to mvarBTTPort1IsPilotPort
    ''' only.
    ''' </summary>
    Public Property Port1IsPilotPortBottomtoTopOrder() As Boolean
        Get
            Port1IsPilotPortBottomtoTopOrder = mvarBTTPort1IsPilotPort
        End Get
        Set(ByVal Value As Boolean)
            mvarBTTPort1IsPilotPort = Value
        End Set
    End Property

    Public Property Port2IsPilotPort() As Boolean
        Get
            Port2IsPilotPort = mvarPort2IsPilotPort
        End Get
        Set(ByVal Value As Boolean)
            mvarPort2IsPilotPort = Value
        End Set
    End Property

    Public Property Port2IsPilotPortBottomtoTopOrder() As Boolean
        Get
            Port2IsPilotPortBottomtoTopOrder = mvarBTTPort2IsPilotPort
        End Get
        Set(ByVal Value As Boolean)
            mvarBTTPort2IsPilotPort = Value
        End Set
    End Property


    Public Property Port3IsPilotPort() As Boolean
        Get
            Port3IsPilotPort = mvarPort3IsPilotPort
        End Get
        Set(ByVal Value As Boolean)
            mvarPort3IsPilotPort = Value
        End Set
    End Property


    Public Property Port3IsPilotPortBottomtoTopOrder() As Boolean
        Get
            Port3IsPilotPortBottomtoTopOrder = mvarBTTPort3IsPilotPort
        End Get
        Set(ByVal Value As Boolean)
            mvarBTTPort3IsPilotPort = Value
        End Set
    End Property

    Public Property Port4IsPilotPort() As Boolean
        Get
            Port4IsPilotPort = mvarPort4IsPilotPort
        End Get
        Set(ByVal Value As Boolean)
            mvarPort4IsPilotPort = Value
        End Set
    End Property

    Public Property Port4IsPilotPortBottomtoTopOrder() As Boolean
        Get
            Port4IsPilotPortBottomtoTopOrder = mvarBTTPort4IsPilotPort
        End Get
        Set(ByVal Value As Boolean)
            mvarBTTPort4IsPilotPort = Value
        End Set
    End Property

    Public Property Port5IsPilotPort() As Boolean
        Get
            Port5IsPilotPort = mvarPort5IsPilotPort
        End Get
        Set(ByVal Value As Boolean)
            mvarPort5IsPilotPort = Value
        End Set
    End Property

    Public Property Port5IsPilotPortBottomtoTopOrder() As Boolean
        Get
            Port5IsPilotPortBottomtoTopOrder = mvarBTTPort5IsPilotPort
        End Get
        Set(ByVal Value As Boolean)
            mvarBTTPort5IsPilotPort = Value
        End Set
    End Property


    ''' <summary>
    ''' Port 6 closes the pilot set; as with drain flags, the plain and bottom-to-top values for a
    ''' port are never reconciled here.
    ''' </summary>
    Public Property Port6IsPilotPort() As Boolean
        Get
            Port6IsPilotPort = mvarPort6IsPilotPort
        End Get
        Set(ByVal Value As Boolean)
            mvarPort6IsPilotPort = Value
        End Set
    End Property

    Public Property Port6IsPilotPortBottomtoTopOrder() As Boolean
        Get
            Port6IsPilotPortBottomtoTopOrder = mvarBTTPort6IsPilotPort
        End Get
        Set(ByVal Value As Boolean)
            mvarBTTPort6IsPilotPort = Value
        End Set
    End Property


    ''' <summary>
    ''' Connection priorities are kept as free text, not numbers, so any parsing or ordering is left
    ''' to the reader. No range or uniqueness across ports is enforced.
    ''' </summary>
    Public Property Port1ConnPriority() As String
        Get
            Port1ConnPriority = mvarPort1ConnPriority
        End Get
        Set(ByVal Value As String)
            mvarPort1ConnPriority = Value
        End Set
    End Property


    ''' <summary>
    ''' The bottom-to-top priority for port 1 has its own field, so the same physical port can carry
    ''' different priority text in each ordering.
    ''' </summary>
    Public Property Port1ConnPriorityBottomtoTopOrder() As String
        Get
            Port1ConnPriorityBottomtoTopOrder = mvarBTTPort1ConnPriority
        End Get
        Set(ByVal Value As String)
            mvarBTTPort1ConnPriority = Value
        End Set
    End Property

    Public Property Port2ConnPriority() As String
        Get
            Port2ConnPriority = mvarPort2ConnPriority
        End Get
        Set(ByVal Value As String)
            mvarPort2ConnPriority = Value
        End Set
    End Property


    Public Property Port2ConnPriorityBottomtoTopOrder() As String
        Get
            Port2ConnPriorityBottomtoTopOrder = mvarBTTPort2ConnPriority
        End Get
        Set(ByVal Value As String)
            mvarBTTPort2ConnPriority = Value
        End Set
    End Property

    Public Property Port3ConnPriority() As String
        Get
            Port3ConnPriority = mvarPort3ConnPriority
        End Get
        Set(ByVal Value As String)
            mvarPort3ConnPriority = Value
        End Set
    End Property


    Public Property Port3ConnPriorityBottomtoTopOrder() As String
        Get
            Port3ConnPriorityBottomtoTopOrder = mvarBTTPort3ConnPriority
        End Get
        Set(ByVal Value As String)
            mvarBTTPort3ConnPriority = Value
        End Set
    End Property

    Public Property Port4ConnPriority() As String
        Get
            Port4ConnPriority = mvarPort4ConnPriority
        End Get
        Set(ByVal Value As String)
            mvarPort4ConnPriority = Value
        End Set
    End Property


    Public Property Port4ConnPriorityBottomtoTopOrder() As String
        Get
            Port4ConnPriorityBottomtoTopOrder = mvarBTTPort4ConnPriority
        End Get
        Set(ByVal Value As String)
            mvarBTTPort4ConnPriority = Value
        End Set
    End Property

    Public Property Port5ConnPriority() As String
        Get
            Port5ConnPriority = mvarPort5ConnPriority
        End Get
        Set(ByVal Value As String)
            mvarPort5ConnPriority = Value
        End Set
    End Property


    Public Property Port5ConnPriorityBottomtoTopOrder() As String
        Get
            Port5ConnPriorityBottomtoTopOrder = mvarBTTPort5ConnPriority
        End Get
        Set(ByVal Value As String)
            mvarBTTPort5ConnPriority = Value
        End Set
    End Property

    ''' <summary>
    ''' Port 6 priorities follow the same pattern; an empty string is stored as is and is not
    ''' treated as a default here.
    ''' </summary>
    Public Property Port6ConnPriority() As String
        Get
            Port6ConnPriority = mvarPort6ConnPriority
        End Get
        Set(ByVal Value As String)
            mvarPort6ConnPriority = Value
        End Set
    End Property

    Public Property Port6ConnPriorityBottomtoTopOrder() As String
        Get
            Port6ConnPriorityBottomtoTopOrder = mvarBTTPort6ConnPriority
        End Get
        Set(ByVal Value As String)
            mvarBTTPort6ConnPriority = Value
        End Set
    End Property

    ''' <summary>
    ''' Connection hole sizes are strings stored exactly as assigned. Any numeric interpretation,
    ''' units or expression evaluation happens where they are read, not in these accessors.
    ''' </summary>
    Public Property Port1ConnHoleSize() As String
        Get
            Port1ConnHoleSize = mvarPort1ConnHoleSize
        End Get
        Set(ByVal Value As String)
            mvarPort1ConnHoleSize = Value
        End Set
    End Property

    ''' <summary>
    ''' The bottom-to-top connection hole size for port 1 is a separate value; writing
    ''' Port1ConnHoleSize does not change it.
    ''' </summary>
    Public Property Port1ConnHoleSizeBottomtoTopOrder() As String
        Get
            Port1ConnHoleSizeBottomtoTopOrder = mvarBTTPort1ConnHoleSize
        End Get
        Set(ByVal Value As String)
            mvarBTTPort1ConnHoleSize = Value
        End Set
    End Property

    Public Property Port2ConnHoleSize() As String
        Get
            Port2ConnHoleSize = mvarPort2ConnHoleSize
        End Get
        Set(ByVal Value As String)
            mvarPort2ConnHoleSize = Value
        End Set
    End Property

    Public Property Port2ConnHoleSizeBottomtoTopOrder() As String
        Get
            Port2ConnHoleSizeBottomtoTopOrder = mvarBTTPort2ConnHoleSize
        End Get
        Set(ByVal Value As String)
            mvarBTTPort2ConnHoleSize = Value
        End Set
    End Property

    Public Property Port3ConnHoleSize() As String
        Get
            Port3ConnHoleSize = mvarPort3ConnHoleSize
        End Get
        Set(ByVal Value As String)
            mvarPort3ConnHoleSize = Value
        End Set
    End Property

    Public Property Port3ConnHoleSizeBottomtoTopOrder() As String
        Get
            Port3ConnHoleSizeBottomtoTopOrder = mvarBTTPort3ConnHoleSize
        End Get
        Set(ByVal Value As String)
            mvarBTTPort3ConnHoleSize = Value
        End Set
    End Property

    Public Property Port4ConnHoleSize() As String
        Get
            Port4ConnHoleSize = mvarPort4ConnHoleSize
        End Get
        Set(ByVal Value As String)
            mvarPort4ConnHoleSize = Value
        End Set
    End Property

    Public Property Port4ConnHoleSizeBottomtoTopOrder() As String
        Get
            Port4ConnHoleSizeBottomtoTopOrder = mvarBTTPort4ConnHoleSize
        End Get
        Set(ByVal Value As String)
            mvarBTTPort4ConnHoleSize = Value
        End Set
    End Property

    Public Property Port5ConnHoleSize() As String
        Get
            Port5ConnHoleSize = mvarPort5ConnHoleSize
        End Get
        Set(ByVal Value As String)
            mvarPort5ConnHoleSize = Value
        End Set
    End Property

    Public Property Port5ConnHoleSizeBottomtoTopOrder() As String
        Get
            Port5ConnHoleSizeBottomtoTopOrder = mvarBTTPort5ConnHoleSize
        End Get
        Set(ByVal Value As String)
            mvarBTTPort5ConnHoleSize = Value
        End Set
    End Property

    Public Property Port6ConnHoleSize() As String
        Get
            Port6ConnHoleSize = mvarPort6ConnHoleSize
        End Get
        Set(ByVal Value As String)
            mvarPort6ConnHoleSize = Value
        End Set
    End Property

    ''' <summary>
    ''' Like the other BottomtoTopOrder members, this reads only the mvarBTT field, whatever
    ''' Port6ConnHoleSize holds.
    ''' </summary>
    Public Property Port6ConnHoleSizeBottomtoTopOrder() As String
        Get
            Port6ConnHoleSizeBottomtoTopOrder = mvarBTTPort6ConnHoleSize
        End Get
        Set(ByVal Value As String)
            mvarBTTPort6ConnHoleSize = Value
        End Set
    End Property

    ''' <summary>
    ''' Angular hole sizes are stored separately from connection hole sizes, so a port can carry
    ''' both. Setting one never updates the other.
    ''' </summary>
    Public Property Port1AngularHoleSize() As String
        Get
            Port1AngularHoleSize = mvarPort1AngularHoleSize
        End Get
        Set(ByVal Value As String)
            mvarPort1AngularHoleSize = Value
        End Set
    End Property

    ''' <summary>
    ''' The bottom-to-top angular size for port 1 is kept in mvarBTTPort1AngularHoleSize and must be
    ''' written explicitly when the ordering changes.
    ''' </summary>
    Public Property Port1AngularHoleSizeBottomtoTopOrder() As String
        Get
            Port1AngularHoleSizeBottomtoTopOrder = mvarBTTPort1AngularHoleSize
        End Get
        Set(ByVal Value As String)
            mvarBTTPort1AngularHoleSize = Value
        End Set
    End Property

    Public Property Port2AngularHoleSize() As String
        Get
            Port2AngularHoleSize = mvarPort2AngularHoleSize
        End Get
        Set(ByVal Value As String)
            mvarPort2AngularHoleSize = Value
        End Set
    End Property

    Public Property Port2AngularHoleSizeBottomtoTopOrder() As String
        Get
            Port2AngularHoleSizeBottomtoTopOrder = mvarBTTPort2AngularHoleSize
        End Get
        Set(ByVal Value As String)
            mvarBTTPort2AngularHoleSize = Value
        End Set
    End Property

    Public Property Port3AngularHoleSize() As String
        Get
            Port3AngularHoleSize = mvarPort3AngularHoleSize
        End Get
        Set(ByVal Value As String)
            mvarPort3AngularHoleSize = Value
        End Set
    End Property

    Public Property Port3AngularHoleSizeBottomtoTopOrder() As String
        Get
            Port3AngularHoleSizeBottomtoTopOrder = mvarBTTPort3AngularHoleSize
        End Get
        Set(ByVal Value As String)
            mvarBTTPort3AngularHoleSize = Value
        End Set
    End Property

    Public Property Port4AngularHoleSize() As String
        Get
            Port4AngularHoleSize = mvarPort4AngularHoleSize
        End Get
        Set(ByVal Value As String)
            mvarPort4AngularHoleSize = Value
        End Set
    End Property

    Public Property Port4AngularHoleSizeBottomtoTopOrder() As String
        Get
            Port4AngularHoleSizeBottomtoTopOrder = mvarBTTPort4AngularHoleSize
        End Get
        Set(ByVal Value As String)
            mvarBTTPort4AngularHoleSize = Value
        End Set
    End Property

    Public Property Port5AngularHoleSize() As String
        Get
            Port5AngularHoleSize = mvarPort5AngularHoleSize
        End Get
        Set(ByVal Value As String)
            mvarPort5AngularHoleSize = Value
        End Set
    End Property

    Public Property Port5AngularHoleSizeBottomtoTopOrder() As String
        Get
            Port5AngularHoleSizeBottomtoTopOrder = mvarBTTPort5AngularHoleSize
        End Get
        Set(ByVal Value As String)
            mvarBTTPort5AngularHoleSize = Value
        End Set
    End Property

    Public Property Port6AngularHoleSize() As String
        Get
            Port6AngularHoleSize = mvarPort6AngularHoleSize
        End Get
        Set(ByVal Value As String)
            mvarPort6AngularHoleSize = Value
        End Set
    End Property

    ''' <summary>
    ''' As with every pair here, the plain and bottom-to-top angular sizes for port 6 can diverge
    ''' silently if only one is assigned.
    ''' </summary>
    Public Property Port6AngularHoleSizeBottomtoTopOrder() As String
        Get
            Port6AngularHoleSizeBottomtoTopOrder = mvarBTTPort6AngularHoleSize
        End Get
        Set(ByVal Value As String)
            mvarBTTPort6AngularHoleSize = Value
        End Set
    End Property

    ''' <summary>
    ''' Stored independently of Port1ConnHoleSize. Nothing here checks that the connection hole size
    ''' is at least this minimum, or that either string is numeric.
    ''' </summary>
    Public Property Port1MinConnHoleSize() As String
        Get
            Port1MinConnHoleSize = mvarPort1MinConnHoleSize
        End Get
        Set(ByVal Value As String)
            mvarPort1MinConnHoleSize = Value
        End Set
    End Property

    ''' <summary>
    ''' The bottom-to-top minimum for port 1 reads and writes only mvarBTTPort1MinConnHoleSize and
    ''' is not kept in step with Port1MinConnHoleSize.
    ''' </summary>
    Public Property Port1MinConnHoleSizeBottomtoTopOrder() As String
        Get
            Port1MinConnHoleSizeBottomtoTopOrder = mvarBTTPort1MinConnHoleSize
        End Get
        Set(ByVal Value As String)
            mvarBTTPort1MinConnHoleSize = Value
        End Set
    End Property

End Class

' Stores the per-port, thread, step and plug data of a Cavity behind Public properties, most of
' which only read or write one private field each. Ports are numbered 1 to 6, and each port value
' has a top-to-bottom accessor and a BottomtoTopOrder accessor over two unrelated fields, so the
' two orders never keep in step by themselves. The blocked flags can also be reached by number
' through SetIsPortBlocked, SetIsPortBlockedBottomtoTopOrder and the two Get functions, which
' share their fields with the named properties. GroupType and CavityFeatureName compute their
' result on every read from IsFootPrint, Free1, ComponentID and PortApplicationName, and the
' IsConstructionPort setter also writes mvarFree6. No setter validates its input or needs another
' call made first, so the properties may be set in any order.
Option Strict Off
Option Explicit On

Partial Public Class Cavity
    'local variable(s) to hold property value(s)
    ''' <summary>
    ''' Every port value is held twice, once in top-to-bottom order and once in the BottomtoTopOrder
    ''' properties. The two sets are separate fields, and no setter copies from one to the other, so
    ''' a caller that changes one order must also write the other. String properties stay Nothing,
    ''' not "", until they are assigned.
    ''' </summary>
    Public Property Port2MinConnHoleSize() As String
        Get
            ' In VB, assigning to the property's own name inside Get sets its return value, and
            ' the getter then reaches End Get and returns it. The property getters here all use
            ' this form, while the Get functions further down use Return.
            Port2MinConnHoleSize = mvarPort2MinConnHoleSize
        End Get
        Set(ByVal Value As String)
            ' Text is stored as passed, with no trimming, parsing or unit check, so "" and
            ' non-numeric text are kept as well. A caller that does arithmetic on the hole size
            ' must parse it itself.
            mvarPort2MinConnHoleSize = Value
        End Set
    End Property

    Public Property Port2MinConnHoleSizeBottomtoTopOrder() As String
        Get
            ' Reads a field separate from mvarPort2MinConnHoleSize. If only Port2MinConnHoleSize
            ' is set to "5", this still returns its earlier value.
            Port2MinConnHoleSizeBottomtoTopOrder = mvarBTTPort2MinConnHoleSize
        End Get
        Set(ByVal Value As String)
            mvarBTTPort2MinConnHoleSize = Value
        End Set
    End Property

    Public Property Port3MinConnHoleSize() As String
        Get
            Port3MinConnHoleSize = mvarPort3MinConnHoleSize
        End Get
        Set(ByVal Value As String)
            ' Each port number has its own pair of fields, so writing port 3 leaves ports 2, 4, 5
            ' and 6 unchanged.
            mvarPort3MinConnHoleSize = Value
        End Set
    End Property

    Public Property Port3MinConnHoleSizeBottomtoTopOrder() As String
        Get
            Port3MinConnHoleSizeBottomtoTopOrder = mvarBTTPort3MinConnHoleSize
        End Get
        Set(ByVal Value As String)
            mvarBTTPort3MinConnHoleSize = Value
        End Set
    End Property

    Public Property Port4MinConnHoleSize() As String
        Get
            Port4MinConnHoleSize = mvarPort4MinConnHoleSize
        End Get
        Set(ByVal Value As String)
            mvarPort4MinConnHoleSize = Value
        End Set
    End Property

    Public Property Port4MinConnHoleSizeBottomtoTopOrder() As String
        Get
            ' Hole sizes have no by-number accessor here, so code that loops over the ports must
            ' name each property in turn.
            Port4MinConnHoleSizeBottomtoTopOrder = mvarBTTPort4MinConnHoleSize
        End Get
        Set(ByVal Value As String)
            mvarBTTPort4MinConnHoleSize = Value
        End Set
    End Property

    Public Property Port5MinConnHoleSize() As String
        Get
            Port5MinConnHoleSize = mvarPort5MinConnHoleSize
        End Get
        Set(ByVal Value As String)
            mvarPort5MinConnHoleSize = Value
        End Set
    End Property

    Public Property Port5MinConnHoleSizeBottomtoTopOrder() As String
        Get
            Port5MinConnHoleSizeBottomtoTopOrder = mvarBTTPort5MinConnHoleSize
        End Get
        Set(ByVal Value As String)
            mvarBTTPort5MinConnHoleSize = Value
        End Set
    End Property

    Public Property Port6MinConnHoleSize() As String
        Get
            Port6MinConnHoleSize = mvarPort6MinConnHoleSize
        End Get
        Set(ByVal Value As String)
            mvarPort6MinConnHoleSize = Value
        End Set
    End Property

    Public Property Port6MinConnHoleSizeBottomtoTopOrder() As String
        Get
            Port6MinConnHoleSizeBottomtoTopOrder = mvarBTTPort6MinConnHoleSize
        End Get
        Set(ByVal Value As String)
            mvarBTTPort6MinConnHoleSize = Value
        End Set
    End Property

    Public Property Port1IsThreadedPort() As Boolean
        Get
            ' Threaded and blocked are separate flags. Setting Port1IsThreadedPort changes neither
            ' Port1Isblocked nor any other flag of port 1.
            Port1IsThreadedPort = mvarPort1IsThreadedPort
        End Get
        Set(ByVal Value As Boolean)
            ' Stores the Boolean as given. Unlike IsConstructionPort, this setter writes no second
            ' field.
            mvarPort1IsThreadedPort = Value
        End Set
    End Property

    Public Property Port1IsThreadedPortBottomtoTopOrder() As Boolean
        Get
            Port1IsThreadedPortBottomtoTopOrder = mvarBTTPort1IsThreadedPort
        End Get
        Set(ByVal Value As Boolean)
            ' The threaded flags in either order have no by-number setter or getter here, so each
            ' port is reached only through its named property.
            mvarBTTPort1IsThreadedPort = Value
        End Set
    End Property

    Public Property Port2IsThreadedPort() As Boolean
        Get
            Port2IsThreadedPort = mvarPort2IsThreadedPort
        End Get
        Set(ByVal Value As Boolean)
            mvarPort2IsThreadedPort = Value
        End Set
    End Property

    Public Property Port2IsThreadedPortBottomtoTopOrder() As Boolean
        Get
            Port2IsThreadedPortBottomtoTopOrder = mvarBTTPort2IsThreadedPort
        End Get
        Set(ByVal Value As Boolean)
            mvarBTTPort2IsThreadedPort = Value
        End Set
    End Property

    Public Property Port3IsThreadedPort() As Boolean
        Get
            Port3IsThreadedPort = mvarPort3IsThreadedPort
        End Get
        Set(ByVal Value As Boolean)
            mvarPort3IsThreadedPort = Value
        End Set
    End Property

    Public Property Port3IsThreadedPortBottomtoTopOrder() As Boolean
        Get
            Port3IsThreadedPortBottomtoTopOrder = mvarBTTPort3IsThreadedPort
        End Get
        Set(ByVal Value As Boolean)
            mvarBTTPort3IsThreadedPort = Value
        End Set
    End Property

    Public Property Port4IsThreadedPort() As Boolean
        Get
            Port4IsThreadedPort = mvarPort4IsThreadedPort
        End Get
        Set(ByVal Value As Boolean)
            mvarPort4IsThreadedPort = Value
        End Set
    End Property

    Public Property Port4IsThreadedPortBottomtoTopOrder() As Boolean
        Get
            Port4IsThreadedPortBottomtoTopOrder = mvarBTTPort4IsThreadedPort
        End Get
        Set(ByVal Value As Boolean)
            mvarBTTPort4IsThreadedPort = Value
        End Set
    End Property

    Public Property Port5IsThreadedPort() As Boolean
        Get
            Port5IsThreadedPort = mvarPort5IsThreadedPort
        End Get
        Set(ByVal Value As Boolean)
            mvarPort5IsThreadedPort = Value
        End Set
    End Property

    Public Property Port5IsThreadedPortBottomtoTopOrder() As Boolean
        Get
            Port5IsThreadedPortBottomtoTopOrder = mvarBTTPort5IsThreadedPort
        End Get
        Set(ByVal Value As Boolean)
            mvarBTTPort5IsThreadedPort = Value
        End Set
    End Property

    Public Property Port6IsThreadedPort() As Boolean
        Get
            Port6IsThreadedPort = mvarPort6IsThreadedPort
        End Get
        Set(ByVal Value As Boolean)
            mvarPort6IsThreadedPort = Value
        End Set
    End Property

    Public Property Port6IsThreadedPortBottomtoTopOrder() As Boolean
        Get
            Port6IsThreadedPortBottomtoTopOrder = mvarBTTPort6IsThreadedPort
        End Get
        Set(ByVal Value As Boolean)
            ' Port 6 is the highest port number, and the index methods below also stop at 6.
            mvarBTTPort6IsThreadedPort = Value
        End Set
    End Property

    'local variable(s) to hold property value(s)
    ''' <summary>
    ''' This property and SetIsPortBlocked(1, ...) write the same field, so the last write wins.
    ''' </summary>
    Public Property Port1Isblocked() As Boolean
        Get
            ' Reads the same field that GetIsPortBlocked(1) returns, so both always report the
            ' same value.
            Port1Isblocked = mvarPort1IsBlocked
        End Get
        Set(ByVal Value As Boolean)
            ' Writing here has the same effect as SetIsPortBlocked(1, Value). For example,
            ' SetIsPortBlocked(1, True) followed by Port1Isblocked = False leaves the port
            ' unblocked.
            mvarPort1IsBlocked = Value
        End Set
    End Property

    Public Property Port1IsBlockedBottomtoTopOrder() As Boolean
        Get
            Port1IsBlockedBottomtoTopOrder = mvarBTTPort1IsBlocked
        End Get
        Set(ByVal Value As Boolean)
            ' SetIsPortBlockedBottomtoTopOrder(1, ...) writes this same field, and
            ' GetIsPortBlockedBottomtoTopOrder(1) reads it.
            mvarBTTPort1IsBlocked = Value
        End Set
    End Property

    Public Property Port2Isblocked() As Boolean
        Get
            Port2Isblocked = mvarPort2IsBlocked
        End Get
        Set(ByVal Value As Boolean)
            ' Index 2 in SetIsPortBlocked and GetIsPortBlocked addresses this same field.
            mvarPort2IsBlocked = Value
        End Set
    End Property

    Public Property Port2IsBlockedBottomtoTopOrder() As Boolean
        Get
            Port2IsBlockedBottomtoTopOrder = mvarBTTPort2IsBlocked
        End Get
        Set(ByVal Value As Boolean)
            mvarBTTPort2IsBlocked = Value
        End Set
    End Property

    Public Property Port3Isblocked() As Boolean
        Get
            Port3Isblocked = mvarPort3IsBlocked
        End Get
        Set(ByVal Value As Boolean)
            mvarPort3IsBlocked = Value
        End Set
    End Property

    Public Property Port3IsBlockedBottomtoTopOrder() As Boolean
        Get
            Port3IsBlockedBottomtoTopOrder = mvarBTTPort3IsBlocked
        End Get
        Set(ByVal Value As Boolean)
            mvarBTTPort3IsBlocked = Value
        End Set
    End Property

    Public Property Port4Isblocked() As Boolean
        Get
            Port4Isblocked = mvarPort4IsBlocked
        End Get
        Set(ByVal Value As Boolean)
            mvarPort4IsBlocked = Value
        End Set
    End Property

    Public Property Port4IsBlockedBottomtoTopOrder() As Boolean
        Get
            Port4IsBlockedBottomtoTopOrder = mvarBTTPort4IsBlocked
        End Get
        Set(ByVal Value As Boolean)
            mvarBTTPort4IsBlocked = Value
        End Set
    End Property

    Public Property Port5Isblocked() As Boolean
        Get
            Port5Isblocked = mvarPort5IsBlocked
        End Get
        Set(ByVal Value As Boolean)
            mvarPort5IsBlocked = Value
        End Set
    End Property

    Public Property Port5IsBlockedBottomtoTopOrder() As Boolean
        Get
            Port5IsBlockedBottomtoTopOrder = mvarBTTPort5IsBlocked
        End Get
        Set(ByVal Value As Boolean)
            mvarBTTPort5IsBlocked = Value
        End Set
    End Property

    Public Property Port6Isblocked() As Boolean
        Get
            Port6Isblocked = mvarPort6IsBlocked
        End Get
        Set(ByVal Value As Boolean)
            ' Index 6 of the by-number methods addresses this field, and index 7 or above reaches
            ' no field at all.
            mvarPort6IsBlocked = Value
        End Set
    End Property

    Public Property Port6IsBlockedBottomtoTopOrder() As Boolean
        Get
            Port6IsBlockedBottomtoTopOrder = mvarBTTPort6IsBlocked
        End Get
        Set(ByVal Value As Boolean)
            ' Index 6 of SetIsPortBlockedBottomtoTopOrder and GetIsPortBlockedBottomtoTopOrder
            ' maps to this field. The top-to-bottom flag of port 6 is never changed through it.
            mvarBTTPort6IsBlocked = Value
        End Set
    End Property

    'local variable(s) to hold property value(s)
    Public Property Port1DisplayName() As String
        Get
            ' The display name is plain stored text and takes no part in CavityFeatureName, which
            ' is built from ComponentID and PortApplicationName instead.
            Port1DisplayName = mvarPort1DisplayName
        End Get
        Set(ByVal Value As String)
            mvarPort1DisplayName = Value
        End Set
    End Property

    Public Property Port1DisplayNameBottomtoTopOrder() As String
        Get
            ' An unset bottom-to-top display name is not filled in from Port1DisplayName, so code
            ' that shows both orders may find one name empty while the other is set.
            Port1DisplayNameBottomtoTopOrder = mvarBTTPort1DisplayName
        End Get
        Set(ByVal Value As String)
            mvarBTTPort1DisplayName = Value
        End Set
    End Property

    'local variable(s) to hold property value(s)
    Public Property Port2DisplayName() As String
        Get
            Port2DisplayName = mvarPort2DisplayName
        End Get
        Set(ByVal Value As String)
            mvarPort2DisplayName = Value
        End Set
    End Property

    Public Property Port2DisplayNameBottomtoTopOrder() As String
        Get
            Port2DisplayNameBottomtoTopOrder = mvarBTTPort2DisplayName
        End Get
        Set(ByVal Value As String)
            mvarBTTPort2DisplayName = Value
        End Set
    End Property

    'local variable(s) to hold property value(s)
    Public Property Port3DisplayName() As String
        Get
            Port3DisplayName = mvarPort3DisplayName
        End Get
        Set(ByVal Value As String)
            mvarPort3DisplayName = Value
        End Set
    End Property

    Public Property Port3DisplayNameBottomtoTopOrder() As String
        Get
            Port3DisplayNameBottomtoTopOrder = mvarBTTPort3DisplayName
        End Get
        Set(ByVal Value As String)
            mvarBTTPort3DisplayName = Value
        End Set
    End Property

    'local variable(s) to hold property value(s)
    Public Property Port4DisplayName() As String
        Get
            Port4DisplayName = mvarPort4DisplayName
        End Get
        Set(ByVal Value As String)
            mvarPort4DisplayName = Value
        End Set
    End Property

    Public Property Port4DisplayNameBottomtoTopOrder() As String
        Get
            Port4DisplayNameBottomtoTopOrder = mvarBTTPort4DisplayName
        End Get
        Set(ByVal Value As String)
            mvarBTTPort4DisplayName = Value
        End Set
    End Property

    'local variable(s) to hold property value(s)
    Public Property Port5DisplayName() As String
        Get
            Port5DisplayName = mvarPort5DisplayName
        End Get
        Set(ByVal Value As String)
            mvarPort5DisplayName = Value
        End Set
    End Property

    Public Property Port5DisplayNameBottomtoTopOrder() As String
        Get
            Port5DisplayNameBottomtoTopOrder = mvarBTTPort5DisplayName
        End Get
        Set(ByVal Value As String)
            mvarBTTPort5DisplayName = Value
        End Set
    End Property

    'local variable(s) to hold property value(s)
    Public Property Port6DisplayName() As String
        Get
            Port6DisplayName = mvarPort6DisplayName
        End Get
        Set(ByVal Value As String)
            mvarPort6DisplayName = Value
        End Set
    End Property

    Public Property Port6DisplayNameBottomtoTopOrder() As String
        Get
            Port6DisplayNameBottomtoTopOrder = mvarBTTPort6DisplayName
        End Get
        Set(ByVal Value As String)
            mvarBTTPort6DisplayName = Value
        End Set
    End Property

    ''' <summary>
    ''' Index 1 to 6 writes the same fields as Port1Isblocked through Port6Isblocked, so either path
    ''' can be used. Any other index is ignored without an error.
    ''' </summary>
    Public Sub SetIsPortBlocked(ByVal Index As Short, ByVal vData As Boolean)
        ' Each Case writes one field and then leaves the Select. Because there is no Case Else, an
        ' index such as 0, 7 or -1 matches nothing and all six flags keep their values.
        Select Case Index
            Case 1 : mvarPort1IsBlocked = vData
            Case 2 : mvarPort2IsBlocked = vData
            Case 3 : mvarPort3IsBlocked = vData
            Case 4 : mvarPort4IsBlocked = vData
            Case 5 : mvarPort5IsBlocked = vData
            Case 6 : mvarPort6IsBlocked = vData
        End Select
    End Sub

    ''' <summary>
    ''' This is Friend, so only code in the same assembly can set the bottom-to-top flags by index.
    ''' Other callers use the PortNIsBlockedBottomtoTopOrder properties. An index outside 1 to 6 is
    ''' ignored.
    ''' </summary>
    Friend Sub SetIsPortBlockedBottomtoTopOrder(ByVal Index As Short, ByVal vData As Boolean)
        ' Writes only the bottom-to-top fields, so the top-to-bottom flag with the same number is
        ' untouched. For example, index 2 sets the field that Port2IsBlockedBottomtoTopOrder
        ' reads, and Port2Isblocked keeps its value.
        Select Case Index
            Case 1 : mvarBTTPort1IsBlocked = vData
            Case 2 : mvarBTTPort2IsBlocked = vData
            Case 3 : mvarBTTPort3IsBlocked = vData
            Case 4 : mvarBTTPort4IsBlocked = vData
            Case 5 : mvarBTTPort5IsBlocked = vData
            Case 6 : mvarBTTPort6IsBlocked = vData
        End Select
    End Sub

    ''' <summary>
    ''' For an index outside 1 to 6 no Case matches, so the function returns False, the same as an
    ''' unblocked port. Callers cannot tell a bad index from an open port.
    ''' </summary>
    Public Function GetIsPortBlocked(ByVal Index As Short) As Boolean
        ' Each Case returns at once. When none matches, execution reaches End Function and VB
        ' returns the default False of the Boolean result. After SetIsPortBlocked(3, True),
        ' GetIsPortBlocked(3) and Port3Isblocked both give True.
        Select Case Index
            Case 1 : Return mvarPort1IsBlocked
            Case 2 : Return mvarPort2IsBlocked
            Case 3 : Return mvarPort3IsBlocked
            Case 4 : Return mvarPort4IsBlocked
            Case 5 : Return mvarPort5IsBlocked
            Case 6 : Return mvarPort6IsBlocked
        End Select
    End Function

    ''' <summary>
    ''' As with GetIsPortBlocked, an index outside 1 to 6 returns False.
    ''' </summary>
    Public Function GetIsPortBlockedBottomtoTopOrder(ByVal Index As Short) As Boolean
        ' Reads the fields that SetIsPortBlockedBottomtoTopOrder writes. That Friend method and
        ' this Public function form the by-number path for the bottom-to-top flags.
        Select Case Index
            Case 1 : Return mvarBTTPort1IsBlocked
            Case 2 : Return mvarBTTPort2IsBlocked
            Case 3 : Return mvarBTTPort3IsBlocked
            Case 4 : Return mvarBTTPort4IsBlocked
            Case 5 : Return mvarBTTPort5IsBlocked
            Case 6 : Return mvarBTTPort6IsBlocked
        End Select
    End Function

    'local variable(s) to hold property value(s)
    Public Property FacePreference() As Short
        Get
            ' Any Short value is stored. Nothing here ties it to a fixed set of face codes.
            FacePreference = mvarFacePreference
        End Get
        Set(ByVal Value As Short)
            mvarFacePreference = Value
        End Set
    End Property

    Public Property AssemblyEnvelopDimensions() As String
        Get
            ' This field is separate from EnvelopDimensions, so writing either property leaves the
            ' other as it was. Each holds its dimensions as one text value that is never parsed.
            AssemblyEnvelopDimensions = mvarAssemblyEnvelopDimensions
        End Get
        Set(ByVal Value As String)
            mvarAssemblyEnvelopDimensions = Value
        End Set
    End Property

    'local variable(s) to hold property value(s)
    Public Property IsConstructionPort() As Boolean
        Get
            IsConstructionPort = mvarIsConstructionPort
        End Get
        Set(ByVal Value As Boolean)
            ' The setter also writes mvarFree6 as 1 when the flag is True and 0 when it is False,
            ' so the two stay in step whenever the flag is set through this property. The getter
            ' reads only mvarIsConstructionPort, so a value written straight to mvarFree6 does not
            ' show up here.
            mvarIsConstructionPort = Value
            ' Setting the same value again rewrites the same number, so repeated sets leave
            ' mvarFree6 unchanged.
            If mvarIsConstructionPort Then
                mvarFree6 = 1
            Else
                mvarFree6 = 0
            End If
        End Set
    End Property

    ''' <summary>
    ''' Returns 1 for a footprint, otherwise 2 when Free1 is not empty, otherwise 0, which is the
    ''' default of the unassigned return value. The footprint test comes first, so a footprint with
    ''' Free1 set still gives 1.
    ''' </summary>
    Public ReadOnly Property GroupType() As Short
        Get
            ' IsFootPrint and Free1 are read on every call, so the result is never cached and
            ' follows later changes to either one. For example, a non-footprint with Free1 "A"
            ' gives 2, and making it a footprint then gives 1.
            If IsFootPrint Then
                GroupType = 1
            ElseIf Free1 <> "" Then
                ' Free1 is compared without trimming, so a Free1 of " " counts as not empty and
                ' gives 2. A Free1 that is Nothing compares equal to "" under VB string
                ' comparison, so the result stays 0.
                GroupType = 2
            End If
        End Get
    End Property

    'local variable(s) to hold property value(s)
    Public Property FPEnvelopeAngle() As String
        Get
            ' Stored as text, so no angle range is enforced. GroupType and CavityFeatureName read
            ' IsFootPrint and do not use this value.
            FPEnvelopeAngle = mvarFPEnvelopeAngle
        End Get
        Set(ByVal Value As String)
            mvarFPEnvelopeAngle = Value
        End Set
    End Property

    Public Property IsConstrained() As Boolean
        Get
            ' IsConstrained and ConstrainedWithFaces are separate fields. Clearing this flag does
            ' not empty ConstrainedWithFaces, so a caller that clears one must clear the other
            ' itself.
            IsConstrained = mvarIsConstrained
        End Get
        Set(ByVal Value As Boolean)
            ' The setter does not check ConstrainedWithFaces, so True is accepted even when the
            ' face text is empty.
            mvarIsConstrained = Value
        End Set
    End Property

    Public Property ConstrainedWithFaces() As String
        Get
            ConstrainedWithFaces = mvarConstrainedWithFaces
        End Get
        Set(ByVal Value As String)
            ' The face list is kept as one text value, and nothing here parses it or counts the
            ' faces it names.
            mvarConstrainedWithFaces = Value
        End Set
    End Property

    Public Property EnvelopDimensions() As String
        Get
            EnvelopDimensions = mvarEnvelopDimensions
        End Get
        Set(ByVal Value As String)
            mvarEnvelopDimensions = Value
        End Set
    End Property

    ''' <summary>
    ''' The getter derives a name when none is stored. A stored name wins unless it is empty or all
    ''' spaces. Otherwise the name is ComponentID, or for a footprint ComponentID &amp; "-" &amp;
    ''' PortApplicationName. For example, ComponentID "C1" with PortApplicationName "P" gives
    ''' "C1-P".
    ''' </summary>
    Public Property CavityFeatureName() As String
        Get
            ' Trim of Nothing gives "", so an unset name falls through to the derived forms. A
            ' non-blank stored name is returned untrimmed, with any leading or trailing spaces
            ' kept.
            If Trim(mvarCavityFeatureName) <> "" Then
                ' A stored name wins over both derived forms, even for a footprint. For example, a
                ' stored "Main" with ComponentID "C1" returns "Main".
                CavityFeatureName = mvarCavityFeatureName
            ElseIf IsFootPrint = False Then
                ' The derived name is built on each read and never stored, so a later change to
                ' ComponentID or IsFootPrint changes what this returns. A non-footprint with
                ' ComponentID "C1" reads "C1".
                CavityFeatureName = ComponentID
            Else
                ' The & operator treats Nothing as "", so a footprint with no PortApplicationName
                ' yields "C1-", ending in the hyphen.
                CavityFeatureName = ComponentID & "-" & PortApplicationName
            End If
        End Get
        Set(ByVal Value As String)
            ' The value is stored as given. Assigning "" or only spaces makes the getter return
            ' the derived name again.
            mvarCavityFeatureName = Value
        End Set
    End Property

    Public Property ThreadSize1() As String
        Get
            ' The 1 and 2 thread values are separate fields with no link between them. Writing
            ' ThreadSize1 changes none of ThreadPitch1, ThreadClass1 or ThreadCircle1, so a caller
            ' that updates a thread must set each part.
            ThreadSize1 = mvarThreadSize1
        End Get
        Set(ByVal Value As String)
            mvarThreadSize1 = Value
        End Set
    End Property

    Public Property ThreadSize2() As String
        Get
            ThreadSize2 = mvarThreadSize2
        End Get
        Set(ByVal Value As String)
            mvarThreadSize2 = Value
        End Set
    End Property

    Public Property ThreadPitch1() As String
        Get
            ' The pitch is text too, so a value such as "1.5" is kept exactly as written and never
            ' rounded or reformatted.
            ThreadPitch1 = mvarThreadPitch1
        End Get
        Set(ByVal Value As String)
            mvarThreadPitch1 = Value
        End Set
    End Property

    Public Property ThreadPitch2() As String
        Get
            ThreadPitch2 = mvarThreadPitch2
        End Get
        Set(ByVal Value As String)
            mvarThreadPitch2 = Value
        End Set
    End Property

    Public Property ThreadClass1() As String
        Get
            ThreadClass1 = mvarThreadClass1
        End Get
        Set(ByVal Value As String)
            mvarThreadClass1 = Value
        End Set
    End Property

    Public Property ThreadClass2() As String
        Get
            ThreadClass2 = mvarThreadClass2
        End Get
        Set(ByVal Value As String)
            mvarThreadClass2 = Value
        End Set
    End Property

    Public Property ThreadCircle1() As String
        Get
            ThreadCircle1 = mvarThreadCircle1
        End Get
        Set(ByVal Value As String)
            mvarThreadCircle1 = Value
        End Set
    End Property

    Public Property ThreadCircle2() As String
        Get
            ThreadCircle2 = mvarThreadCircle2
        End Get
        Set(ByVal Value As String)
            mvarThreadCircle2 = Value
        End Set
    End Property

    Public Property Step0Dia() As String
        Get
            ' The diameter, depth and angle of step 0 are three independent text fields. Nothing
            ' checks that they are set together or in any particular order.
            Step0Dia = mvarStep0Dia
        End Get
        Set(ByVal Value As String)
            mvarStep0Dia = Value
        End Set
    End Property

    Public Property Step0Depth() As String
        Get
            Step0Depth = mvarStep0Depth
        End Get
        Set(ByVal Value As String)
            mvarStep0Depth = Value
        End Set
    End Property

    Public Property Step0Angle() As String
        Get
            Step0Angle = mvarStep0Angle
        End Get
        Set(ByVal Value As String)
            ' The angle is text, so its unit and range are whatever the caller writes.
            mvarStep0Angle = Value
        End Set
    End Property

    Public Property StandardSpotfaceDepth() As String
        Get
            StandardSpotfaceDepth = mvarStandardSpotfaceDepth
        End Get
        Set(ByVal Value As String)
            ' Stored as text with no link to Step0Depth, so setting one never adjusts the other.
            mvarStandardSpotfaceDepth = Value
        End Set
    End Property

    Public Property SoftwareVersion() As String
        Get
            ' Stored as given. Nothing here compares, parses or formats the version text.
            SoftwareVersion = mvarSoftwareVersion
        End Get
        Set(ByVal Value As String)
            mvarSoftwareVersion = Value
        End Set
    End Property

    Public Property PortApplicationName() As String
        Get
            PortApplicationName = mvarPortApplicationName
        End Get
        Set(ByVal Value As String)
            ' Changing this value also changes CavityFeatureName for a footprint whose stored name
            ' is blank, because that getter reads PortApplicationName on each call.
            mvarPortApplicationName = Value
        End Set
    End Property


    Public Property Port6NetName() As String
        Get
            ' Each port keeps its net name, diameter, depth and connecting cavity as four separate
            ' fields per order. For example, writing Port6NetName leaves
            ' Port6NetNameBottomtoTopOrder and Port6Diameter as they were.
            Port6NetName = mvarPort6NetName
        End Get
        Set(ByVal Value As String)
            mvarPort6NetName = Value
        End Set
    End Property

    Public Property Port6NetNameBottomtoTopOrder() As String
        Get
            Port6NetNameBottomtoTopOrder = mvarBTTPort6NetName
        End Get
        Set(ByVal Value As String)
            mvarBTTPort6NetName = Value
        End Set
    End Property

    Public Property Port6Diameter() As String
        Get
            ' The diameter is text, so "" and non-numeric text are stored the same way as numbers.
            Port6Diameter = mvarPort6Diameter
        End Get
        Set(ByVal Value As String)
            mvarPort6Diameter = Value
        End Set
    End Property

    Public Property Port6DiameterBottomtoTopOrder() As String
        Get
            Port6DiameterBottomtoTopOrder = mvarBTTPort6Diameter
        End Get
        Set(ByVal Value As String)
            mvarBTTPort6Diameter = Value
        End Set
    End Property

    Public Property Port6Depth() As String
        Get
            Port6Depth = mvarPort6Depth
        End Get
        Set(ByVal Value As String)
            mvarPort6Depth = Value
        End Set
    End Property

    Public Property Port6DepthBottomtoTopOrder() As String
        Get
            Port6DepthBottomtoTopOrder = mvarBTTPort6Depth
        End Get
        Set(ByVal Value As String)
            mvarBTTPort6Depth = Value
        End Set
    End Property

    Public Property Port6ConnectingCavity() As String
        Get
            ' Port6ConnectingCavity is one text value, independent of Port6ConnectedCavities and
            ' Port6ConnCavitiesCount. None of the three setters touches the other two.
            Port6ConnectingCavity = mvarPort6ConnectingCavity
        End Get
        Set(ByVal Value As String)
            mvarPort6ConnectingCavity = Value
        End Set
    End Property

    Public Property Port6ConnectingCavityBottomtoTopOrder() As String
        Get
            Port6ConnectingCavityBottomtoTopOrder = mvarBTTPort6ConnectingCavity
        End Get
        Set(ByVal Value As String)
            mvarBTTPort6ConnectingCavity = Value
        End Set
    End Property


    'local variable(s) to hold property value(s)
    Public Property Port5NetName() As String
        Get
            ' Port 5 uses the same layout as port 6, with a top-to-bottom field and a separate
            ' bottom-to-top field for each value.
            Port5NetName = mvarPort5NetName
        End Get
        Set(ByVal Value As String)
            mvarPort5NetName = Value
        End Set
    End Property

    Public Property Port5NetNameBottomtoTopOrder() As String
        Get
            Port5NetNameBottomtoTopOrder = mvarBTTPort5NetName
        End Get
        Set(ByVal Value As String)
            mvarBTTPort5NetName = Value
        End Set
    End Property


    'local variable(s) to hold property value(s)
    Public Property Port5Diameter() As String
        Get
            Port5Diameter = mvarPort5Diameter
        End Get
        Set(ByVal Value As String)
            mvarPort5Diameter = Value
        End Set
    End Property

    Public Property Port5DiameterBottomtoTopOrder() As String
        Get
            Port5DiameterBottomtoTopOrder = mvarBTTPort5Diameter
        End Get
        Set(ByVal Value As String)
            mvarBTTPort5Diameter = Value
        End Set
    End Property

    'local variable(s) to hold property value(s)
    Public Property Port5Depth() As String
        Get
            Port5Depth = mvarPort5Depth
        End Get
        Set(ByVal Value As String)
            mvarPort5Depth = Value
        End Set
    End Property

    Public Property Port5DepthBottomtoTopOrder() As String
        Get
            Port5DepthBottomtoTopOrder = mvarBTTPort5Depth
        End Get
        Set(ByVal Value As String)
            mvarBTTPort5Depth = Value
        End Set
    End Property

    'local variable(s) to hold property value(s)
    Public Property Port5ConnectingCavity() As String
        Get
            Port5ConnectingCavity = mvarPort5ConnectingCavity
        End Get
        Set(ByVal Value As String)
            mvarPort5ConnectingCavity = Value
        End Set
    End Property

    Public Property Port5ConnectingCavityBottomtoTopOrder() As String
        Get
            Port5ConnectingCavityBottomtoTopOrder = mvarBTTPort5ConnectingCavity
        End Get
        Set(ByVal Value As String)
            mvarBTTPort5ConnectingCavity = Value
        End Set
    End Property

    'local variable(s) to hold property value(s)
    Public Property Port4NetName() As String
        Get
            Port4NetName = mvarPort4NetName
        End Get
        Set(ByVal Value As String)
            mvarPort4NetName = Value
        End Set
    End Property

    Public Property Port4NetNameBottomtoTopOrder() As String
        Get
            Port4NetNameBottomtoTopOrder = mvarBTTPort4NetName
        End Get
        Set(ByVal Value As String)
            mvarBTTPort4NetName = Value
        End Set
    End Property

    'local variable(s) to hold property value(s)
    Public Property Port4Diameter() As String
        Get
            Port4Diameter = mvarPort4Diameter
        End Get
        Set(ByVal Value As String)
            mvarPort4Diameter = Value
        End Set
    End Property

    Public Property Port4DiameterBottomtoTopOrder() As String
        Get
            Port4DiameterBottomtoTopOrder = mvarBTTPort4Diameter
        End Get
        Set(ByVal Value As String)
            mvarBTTPort4Diameter = Value
        End Set
    End Property

    'local variable(s) to hold property value(s)
    Public Property Port4Depth() As String
        Get
            Port4Depth = mvarPort4Depth
        End Get
        Set(ByVal Value As String)
            mvarPort4Depth = Value
        End Set
    End Property

    Public Property Port4DepthBottomtoTopOrder() As String
        Get
            Port4DepthBottomtoTopOrder = mvarBTTPort4Depth
        End Get
        Set(ByVal Value As String)
            mvarBTTPort4Depth = Value
        End Set
    End Property

    'local variable(s) to hold property value(s)
    Public Property Port4ConnectingCavity() As String
        Get
            Port4ConnectingCavity = mvarPort4ConnectingCavity
        End Get
        Set(ByVal Value As String)
            mvarPort4ConnectingCavity = Value
        End Set
    End Property

    Public Property Port4ConnectingCavityBottomtoTopOrder() As String
        Get
            Port4ConnectingCavityBottomtoTopOrder = mvarBTTPort4ConnectingCavity
        End Get
        Set(ByVal Value As String)
            mvarBTTPort4ConnectingCavity = Value
        End Set
    End Property

    'local variable(s) to hold property value(s)
    Public Property Port3NetName() As String
        Get
            ' As for ports 4 to 6, port 3 stores its net name as plain text. No check is made that
            ' the net exists or matches any other port.
            Port3NetName = mvarPort3NetName
        End Get
        Set(ByVal Value As String)
            mvarPort3NetName = Value
        End Set
    End Property

    Public Property Port3NetNameBottomtoTopOrder() As String
        Get
            Port3NetNameBottomtoTopOrder = mvarBTTPort3NetName
        End Get
        Set(ByVal Value As String)
            mvarBTTPort3NetName = Value
        End Set
    End Property

    'local variable(s) to hold property value(s)
    Public Property Port3Diameter() As String
        Get
            Port3Diameter = mvarPort3Diameter
        End Get
        Set(ByVal Value As String)
            mvarPort3Diameter = Value
        End Set
    End Property

    Public Property Port3DiameterBottomtoTopOrder() As String
        Get
            Port3DiameterBottomtoTopOrder = mvarBTTPort3Diameter
        End Get
        Set(ByVal Value As String)
            mvarBTTPort3Diameter = Value
        End Set
    End Property

    'local variable(s) to hold property value(s)
    Public Property Port3Depth() As String
        Get
            Port3Depth = mvarPort3Depth
        End Get
        Set(ByVal Value As String)
            mvarPort3Depth = Value
        End Set
    End Property

    Public Property Port3DepthBottomtoTopOrder() As String
        Get
            Port3DepthBottomtoTopOrder = mvarBTTPort3Depth
        End Get
        Set(ByVal Value As String)
            mvarBTTPort3Depth = Value
        End Set
    End Property

    'local variable(s) to hold property value(s)
    Public Property Port3ConnectingCavity() As String
        Get
            Port3ConnectingCavity = mvarPort3ConnectingCavity
        End Get
        Set(ByVal Value As String)
            mvarPort3ConnectingCavity = Value
        End Set
    End Property

    Public Property Port3ConnectingCavityBottomtoTopOrder() As String
        Get
            Port3ConnectingCavityBottomtoTopOrder = mvarBTTPort3ConnectingCavity
        End Get
        Set(ByVal Value As String)
            mvarBTTPort3ConnectingCavity = Value
        End Set
    End Property

    'local variable(s) to hold property value(s)
    Public Property Port2NetName() As String
        Get
            Port2NetName = mvarPort2NetName
        End Get
        Set(ByVal Value As String)
            mvarPort2NetName = Value
        End Set
    End Property

    Public Property Port2NetNameBottomtoTopOrder() As String
        Get
            Port2NetNameBottomtoTopOrder = mvarBTTPort2NetName
        End Get
        Set(ByVal Value As String)
            mvarBTTPort2NetName = Value
        End Set
    End Property

    'local variable(s) to hold property value(s)
    Public Property Port2Diameter() As String
        Get
            Port2Diameter = mvarPort2Diameter
        End Get
        Set(ByVal Value As String)
            mvarPort2Diameter = Value
        End Set
    End Property

    Public Property Port2DiameterBottomtoTopOrder() As String
        Get
            Port2DiameterBottomtoTopOrder = mvarBTTPort2Diameter
        End Get
        Set(ByVal Value As String)
            mvarBTTPort2Diameter = Value
        End Set
    End Property

    'local variable(s) to hold property value(s)
    Public Property Port2Depth() As String
        Get
            Port2Depth = mvarPort2Depth
        End Get
        Set(ByVal Value As String)
            mvarPort2Depth = Value
        End Set
    End Property

    Public Property Port2DepthBottomtoTopOrder() As String
        Get
            Port2DepthBottomtoTopOrder = mvarBTTPort2Depth
        End Get
        Set(ByVal Value As String)
            mvarBTTPort2Depth = Value
        End Set
    End Property

    'local variable(s) to hold property value(s)
    Public Property Port2ConnectingCavity() As String
        Get
            Port2ConnectingCavity = mvarPort2ConnectingCavity
        End Get
        Set(ByVal Value As String)
            mvarPort2ConnectingCavity = Value
        End Set
    End Property

    Public Property Port2ConnectingCavityBottomtoTopOrder() As String
        Get
            Port2ConnectingCavityBottomtoTopOrder = mvarBTTPort2ConnectingCavity
        End Get
        Set(ByVal Value As String)
            mvarBTTPort2ConnectingCavity = Value
        End Set
    End Property

    'local variable(s) to hold property value(s)
    Public Property Port1NetName() As String
        Get
            ' Like the others, the port 1 net name is not compared with any other port's net name,
            ' so two ports may hold the same net text.
            Port1NetName = mvarPort1NetName
        End Get
        Set(ByVal Value As String)
            mvarPort1NetName = Value
        End Set
    End Property

    Public Property Port1NetNameBottomtoTopOrder() As String
        Get
            Port1NetNameBottomtoTopOrder = mvarBTTPort1NetName
        End Get
        Set(ByVal Value As String)
            mvarBTTPort1NetName = Value
        End Set
    End Property

    'local variable(s) to hold property value(s)
    Public Property Port1Diameter() As String
        Get
            Port1Diameter = mvarPort1Diameter
        End Get
        Set(ByVal Value As String)
            mvarPort1Diameter = Value
        End Set
    End Property

    Public Property Port1DiameterBottomtoTopOrder() As String
        Get
            Port1DiameterBottomtoTopOrder = mvarBTTPort1Diameter
        End Get
        Set(ByVal Value As String)
            mvarBTTPort1Diameter = Value
        End Set
    End Property

    'local variable(s) to hold property value(s)
    Public Property Port1Depth() As String
        Get
            ' The port 1 depth is stored apart from Port1Diameter, and neither setter checks the
            ' other value.
            Port1Depth = mvarPort1Depth
        End Get
        Set(ByVal Value As String)
            mvarPort1Depth = Value
        End Set
    End Property

    Public Property Port1DepthBottomtoTopOrder() As String
        Get
            Port1DepthBottomtoTopOrder = mvarBTTPort1Depth
        End Get
        Set(ByVal Value As String)
            mvarBTTPort1Depth = Value
        End Set
    End Property

    'local variable(s) to hold property value(s)
    ''' <summary>
    ''' ConnectingCavity and ConnectedCavities are separate fields for each port. Setting one does
    ''' not change the other.
    ''' </summary>
    Public Property Port1ConnectingCavity() As String
        Get
            Port1ConnectingCavity = mvarPort1ConnectingCavity
        End Get
        Set(ByVal Value As String)
            mvarPort1ConnectingCavity = Value
        End Set
    End Property

    Public Property Port1ConnectingCavityBottomtoTopOrder() As String
        Get
            Port1ConnectingCavityBottomtoTopOrder = mvarBTTPort1ConnectingCavity
        End Get
        Set(ByVal Value As String)
            mvarBTTPort1ConnectingCavity = Value
        End Set
    End Property

    'local variable(s) to hold property value(s)
    ''' <summary>
    ''' The connected cavity list and PortNConnCavitiesCount are separate fields. Nothing here
    ''' derives the count from the list, so callers must keep the two consistent.
    ''' </summary>
    Public Property Port1ConnectedCavities() As String
        Get
            Port1ConnectedCavities = mvarPort1ConnectedCavities
        End Get
        Set(ByVal Value As String)
            ' The list is one String stored as given. Nothing here splits it, counts its entries
            ' or removes duplicates.
            mvarPort1ConnectedCavities = Value
        End Set
    End Property

    Public Property Port1ConnectedCavitiesBottomtoTopOrder() As String
        Get
            Port1ConnectedCavitiesBottomtoTopOrder = mvarBTTPort1ConnectedCavities
        End Get
        Set(ByVal Value As String)
            mvarBTTPort1ConnectedCavities = Value
        End Set
    End Property

    'local variable(s) to hold property value(s)
    Public Property Port2ConnectedCavities() As String
        Get
            Port2ConnectedCavities = mvarPort2ConnectedCavities
        End Get
        Set(ByVal Value As String)
            mvarPort2ConnectedCavities = Value
        End Set
    End Property

    Public Property Port2ConnectedCavitiesBottomtoTopOrder() As String
        Get
            Port2ConnectedCavitiesBottomtoTopOrder = mvarBTTPort2ConnectedCavities
        End Get
        Set(ByVal Value As String)
            mvarBTTPort2ConnectedCavities = Value
        End Set
    End Property

    'local variable(s) to hold property value(s)
    Public Property Port3ConnectedCavities() As String
        Get
            Port3ConnectedCavities = mvarPort3ConnectedCavities
        End Get
        Set(ByVal Value As String)
            mvarPort3ConnectedCavities = Value
        End Set
    End Property

    Public Property Port3ConnectedCavitiesBottomtoTopOrder() As String
        Get
            Port3ConnectedCavitiesBottomtoTopOrder = mvarBTTPort3ConnectedCavities
        End Get
        Set(ByVal Value As String)
            mvarBTTPort3ConnectedCavities = Value
        End Set
    End Property

    'local variable(s) to hold property value(s)
    Public Property Port4ConnectedCavities() As String
        Get
            Port4ConnectedCavities = mvarPort4ConnectedCavities
        End Get
        Set(ByVal Value As String)
            mvarPort4ConnectedCavities = Value
        End Set
    End Property

    Public Property Port4ConnectedCavitiesBottomtoTopOrder() As String
        Get
            Port4ConnectedCavitiesBottomtoTopOrder = mvarBTTPort4ConnectedCavities
        End Get
        Set(ByVal Value As String)
            mvarBTTPort4ConnectedCavities = Value
        End Set
    End Property

    'local variable(s) to hold property value(s)
    Public Property Port5ConnectedCavities() As String
        Get
            Port5ConnectedCavities = mvarPort5ConnectedCavities
        End Get
        Set(ByVal Value As String)
            mvarPort5ConnectedCavities = Value
        End Set
    End Property

    Public Property Port5ConnectedCavitiesBottomtoTopOrder() As String
        Get
            Port5ConnectedCavitiesBottomtoTopOrder = mvarBTTPort5ConnectedCavities
        End Get
        Set(ByVal Value As String)
            mvarBTTPort5ConnectedCavities = Value
        End Set
    End Property

    'local variable(s) to hold property value(s)
    Public Property Port6ConnectedCavities() As String
        Get
            ' This is the last of the six list pairs. Like the others, its two orders are separate
            ' fields.
            Port6ConnectedCavities = mvarPort6ConnectedCavities
        End Get
        Set(ByVal Value As String)
            mvarPort6ConnectedCavities = Value
        End Set
    End Property

    Public Property Port6ConnectedCavitiesBottomtoTopOrder() As String
        Get
            Port6ConnectedCavitiesBottomtoTopOrder = mvarBTTPort6ConnectedCavities
        End Get
        Set(ByVal Value As String)
            mvarBTTPort6ConnectedCavities = Value
        End Set
    End Property

    'local variable(s) to hold property value(s)
    ''' <summary>
    ''' The count is held as a Short but exposed as a String, and Option Strict Off lets the
    ''' conversions happen implicitly. Get returns text such as "3". Set throws InvalidCastException
    ''' for text that is not a number, including "", and OverflowException for values outside -32768
    ''' to 32767. A fractional string is rounded to even, so "2.5" becomes 2 and "3.5" becomes 4.
    ''' </summary>
    Public Property Port1ConnCavitiesCount() As String
        Get
            Port1ConnCavitiesCount = mvarPort1ConnCavitiesCount
        End Get
        Set(ByVal Value As String)
            ' If the assignment raises a conversion error, the store never completes and the field
            ' keeps its earlier count.
            mvarPort1ConnCavitiesCount = Value
        End Set
    End Property

    ''' <summary>
    ''' This property uses the same String to Short conversions as Port1ConnCavitiesCount.
    ''' </summary>
    Public Property Port1ConnCavitiesCountBottomtoTopOrder() As String
        Get
            Port1ConnCavitiesCountBottomtoTopOrder = mvarBTTPort1ConnCavitiesCount
        End Get
        Set(ByVal Value As String)
            mvarBTTPort1ConnCavitiesCount = Value
        End Set
    End Property

    'local variable(s) to hold property value(s)
    Public Property Port2ConnCavitiesCount() As String
        Get
            Port2ConnCavitiesCount = mvarPort2ConnCavitiesCount
        End Get
        Set(ByVal Value As String)
            ' The top-to-bottom count for port 2 keeps the Count suffix in its name. Only its
            ' bottom-to-top partner drops it.
            mvarPort2ConnCavitiesCount = Value
        End Set
    End Property

    ''' <summary>
    ''' For ports 2 to 6 the bottom-to-top count property has no "Count" in its name, unlike
    ''' Port1ConnCavitiesCountBottomtoTopOrder. These names are public, so callers depend on them as
    ''' they stand. The conversions are the same as Port1ConnCavitiesCount.
    ''' </summary>
    Public Property Port2ConnCavitiesBottomtoTopOrder() As String
        Get
            Port2ConnCavitiesBottomtoTopOrder = mvarBTTPort2ConnCavitiesCount
        End Get
        Set(ByVal Value As String)
            mvarBTTPort2ConnCavitiesCount = Value
        End Set
    End Property

    'local variable(s) to hold property value(s)
    Public Property Port3ConnCavitiesCount() As String
        Get
            Port3ConnCavitiesCount = mvarPort3ConnCavitiesCount
        End Get
        Set(ByVal Value As String)
            mvarPort3ConnCavitiesCount = Value
        End Set
    End Property

    Public Property Port3ConnCavitiesBottomtoTopOrder() As String
        Get
            Port3ConnCavitiesBottomtoTopOrder = mvarBTTPort3ConnCavitiesCount
        End Get
        Set(ByVal Value As String)
            mvarBTTPort3ConnCavitiesCount = Value
        End Set
    End Property

    Public Property Port4ConnCavitiesCount() As String
        Get
            Port4ConnCavitiesCount = mvarPort4ConnCavitiesCount
        End Get
        Set(ByVal Value As String)
            mvarPort4ConnCavitiesCount = Value
        End Set
    End Property

    Public Property Port4ConnCavitiesBottomtoTopOrder() As String
        Get
            Port4ConnCavitiesBottomtoTopOrder = mvarBTTPort4ConnCavitiesCount
        End Get
        Set(ByVal Value As String)
            mvarBTTPort4ConnCavitiesCount = Value
        End Set
    End Property

    'local variable(s) to hold property value(s)
    Public Property Port5ConnCavitiesCount() As String
        Get
            Port5ConnCavitiesCount = mvarPort5ConnCavitiesCount
        End Get
        Set(ByVal Value As String)
            mvarPort5ConnCavitiesCount = Value
        End Set
    End Property

    Public Property Port5ConnCavitiesBottomtoTopOrder() As String
        Get
            Port5ConnCavitiesBottomtoTopOrder = mvarBTTPort5ConnCavitiesCount
        End Get
        Set(ByVal Value As String)
            mvarBTTPort5ConnCavitiesCount = Value
        End Set
    End Property

    'local variable(s) to hold property value(s)
    Public Property Port6ConnCavitiesCount() As String
        Get
            Port6ConnCavitiesCount = mvarPort6ConnCavitiesCount
        End Get
        Set(ByVal Value As String)
            mvarPort6ConnCavitiesCount = Value
        End Set
    End Property

    Public Property Port6ConnCavitiesBottomtoTopOrder() As String
        Get
            Port6ConnCavitiesBottomtoTopOrder = mvarBTTPort6ConnCavitiesCount
        End Get
        Set(ByVal Value As String)
            ' This is the last of the count pairs. As with the top-to-bottom counts, nothing
            ' updates it when Port6ConnectedCavitiesBottomtoTopOrder changes.
            mvarBTTPort6ConnCavitiesCount = Value
        End Set
    End Property

    'local variable(s) to hold property value(s)
    Public Property PlugPort() As String
        Get
            ' Stored as text. Nothing here ties it to a port number from 1 to 6 or checks it
            ' against the blocked flags.
            PlugPort = mvarPlugPort
        End Get
        Set(ByVal Value As String)
            mvarPlugPort = Value
        End Set
    End Property

    'local variable(s) to hold property value(s)
    Public Property PlugHeadHeight() As String
        Get
            ' The head height is kept as text and is independent of PlugPort, so setting PlugPort
            ' to "" does not clear it.
            PlugHeadHeight = mvarPlugHeadHeight
        End Get
        Set(ByVal Value As String)
            mvarPlugHeadHeight = Value
        End Set
    End Property

    'local variable(s) to hold property value(s)
    Public Property ORing9Width() As String
        Get
            ' Width and depth are separate fields, and each setter stores only its own value.
            ORing9Width = mvarORing9Width
        End Get
        Set(ByVal Value As String)
            mvarORing9Width = Value
        End Set
    End Property

    'local variable(s) to hold property value(s)
    Public Property ORing9Depth() As String
        Get
            ORing9Depth = mvarORing9Depth
        End Get
        Set(ByVal Value As String)
            ' Like the rest of the properties, this setter stores the value unchanged and raises
            ' no event when it changes.
            mvarORing9Depth = Value
        End Set
    End Property

End Class

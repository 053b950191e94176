Imports PrideLia
Imports System.Math

Partial Public Class Cavity

#Region "Properties"

    ''' <summary>
    ''' Each per-port value here exists in two independent copies: PortN... for the normal order and
    ''' PortN...BottomtoTopOrder for bottom-to-top order. Each copy has its own backing field, and
    ''' neither setter updates the other, so a caller that changes one must set the matching copy
    ''' itself. The hole size is kept as text with no parsing or range check.
    ''' </summary>
    Public Property Port2MinConnHoleSize As String
        Get
            Port2MinConnHoleSize = mvarPort2MinConnHoleSize
        End Get
        Set(ByVal value As String)
            mvarPort2MinConnHoleSize = value
        End Set
    End Property

    ''' <summary>
    ''' Bottom-to-top copy of Port2MinConnHoleSize, backed by a separate field.
    ''' </summary>
    Public Property Port2MinConnHoleSizeBottomtoTopOrder As String
        Get
            Return mvarBTTPort2MinConnHoleSize
        End Get
        Set(ByVal value As String)
            mvarBTTPort2MinConnHoleSize = value
        End Set
    End Property

    Public Property Port3MinConnHoleSize As String
        Get
            Port3MinConnHoleSize = mvarPort3MinConnHoleSize
        End Get
        Set(ByVal value As String)
            mvarPort3MinConnHoleSize = value
        End Set
    End Property

    Public Property Port3MinConnHoleSizeBottomtoTopOrder As String
        Get
            Return mvarBTTPort3MinConnHoleSize
        End Get
        Set(ByVal value As String)
            mvarBTTPort3MinConnHoleSize = value
        End Set
    End Property

    Public Property Port4MinConnHoleSize As String
        Get
            Port4MinConnHoleSize = mvarPort4MinConnHoleSize
        End Get
        Set(ByVal value As String)
            mvarPort4MinConnHoleSize = value
        End Set
    End Property

    Public Property Port4MinConnHoleSizeBottomtoTopOrder As String
        Get
            Return mvarBTTPort4MinConnHoleSize
        End Get
        Set(ByVal value As String)
            mvarBTTPort4MinConnHoleSize = value
        End Set
    End Property


    Public Property Port5MinConnHoleSize As String
        Get
            Port5MinConnHoleSize = mvarPort5MinConnHoleSize
        End Get
        Set(ByVal value As String)
            mvarPort5MinConnHoleSize = value
        End Set
    End Property

    Public Property Port5MinConnHoleSizeBottomtoTopOrder As String
        Get
            Return mvarBTTPort5MinConnHoleSize
        End Get
        Set(ByVal value As String)
            mvarBTTPort5MinConnHoleSize = value
        End Set
    End Property


    Public Property Port6MinConnHoleSize As String
        Get
            Port6MinConnHoleSize = mvarPort6MinConnHoleSize
        End Get
        Set(ByVal value As String)
            mvarPort6MinConnHoleSize = value
        End Set
    End Property

    Public Property Port6MinConnHoleSizeBottomtoTopOrder As String
        Get
            Return mvarBTTPort6MinConnHoleSize
        End Get
        Set(ByVal value As String)
            mvarBTTPort6MinConnHoleSize = value
        End Set
    End Property


    ''' <summary>
    ''' The threaded flags start as False until set. Nothing here ties them to ThreadSize1,
    ''' ThreadSize2 or the other thread values.
    ''' </summary>
    Public Property Port1IsThreadedPort As Boolean
        Get
            Port1IsThreadedPort = mvarPort1IsThreadedPort
        End Get
        Set(ByVal value As Boolean)
            mvarPort1IsThreadedPort = value
        End Set
    End Property

    ''' <summary>
    ''' Bottom-to-top copy of Port1IsThreadedPort. Setting one never changes the other.
    ''' </summary>
    Public Property Port1IsThreadedPortBottomtoTopOrder As Boolean
        Get
            Return mvarBTTPort1IsThreadedPort
        End Get
        Set(ByVal value As Boolean)
            mvarBTTPort1IsThreadedPort = value
        End Set
    End Property

    Public Property Port2IsThreadedPort As Boolean
        Get
            Port2IsThreadedPort = mvarPort2IsThreadedPort
        End Get
        Set(ByVal value As Boolean)
            mvarPort2IsThreadedPort = value
        End Set
    End Property

    Public Property Port2IsThreadedPortBottomtoTopOrder As Boolean
        Get
            Return mvarBTTPort2IsThreadedPort
        End Get
        Set(ByVal value As Boolean)
            mvarBTTPort2IsThreadedPort = value
        End Set
    End Property

    Public Property Port3IsThreadedPort As Boolean
        Get
            Port3IsThreadedPort = mvarPort3IsThreadedPort
        End Get
        Set(ByVal value As Boolean)
            mvarPort3IsThreadedPort = value
        End Set
    End Property

    Public Property Port3IsThreadedPortBottomtoTopOrder As Boolean
        Get
            Return mvarBTTPort3IsThreadedPort
        End Get
        Set(ByVal value As Boolean)
            mvarBTTPort3IsThreadedPort = value
        End Set
    End Property


    Public Property Port4IsThreadedPort As Boolean
        Get
            Port4IsThreadedPort = mvarPort4IsThreadedPort
        End Get
        Set(ByVal value As Boolean)
            mvarPort4IsThreadedPort = value
        End Set
    End Property

    Public Property Port4IsThreadedPortBottomtoTopOrder As Boolean
        Get
            Return mvarBTTPort4IsThreadedPort
        End Get
        Set(ByVal value As Boolean)
            mvarBTTPort4IsThreadedPort = value
        End Set
    End Property


    Public Property Port5IsThreadedPort As Boolean
        Get
            Port5IsThreadedPort = mvarPort5IsThreadedPort
        End Get
        Set(ByVal value As Boolean)
            mvarPort5IsThreadedPort = value
        End Set
    End Property

    Public Property Port5IsThreadedPortBottomtoTopOrder As Boolean
        Get
            Return mvarBTTPort5IsThreadedPort
        End Get
        Set(ByVal value As Boolean)
            mvarBTTPort5IsThreadedPort = value
        End Set
    End Property

    Public Property Port6IsThreadedPort As Boolean
        Get
            Port6IsThreadedPort = mvarPort6IsThreadedPort
        End Get
        Set(ByVal value As Boolean)
            mvarPort6IsThreadedPort = value
        End Set
    End Property

    Public Property Port6IsThreadedPortBottomtoTopOrder As Boolean
        Get
            Return mvarBTTPort6IsThreadedPort
        End Get
        Set(ByVal value As Boolean)
            mvarBTTPort6IsThreadedPort = value
        End Set
    End Property


    ''' <summary>
    ''' This is the same field that SetIsPortBlocked(1) writes and GetIsPortBlocked(1) returns, so
    ''' named and indexed access always agree for port 1.
    ''' </summary>
    Public Property Port1Isblocked As Boolean
        Get
            Port1Isblocked = mvarPort1IsBlocked
        End Get
        Set(ByVal value As Boolean)
            mvarPort1IsBlocked = value
        End Set
    End Property

    ''' <summary>
    ''' The same field as index 1 of SetIsPortBlockedBottomtoTopOrder and
    ''' GetIsPortBlockedBottomtoTopOrder.
    ''' </summary>
    Public Property Port1IsBlockedBottomtoTopOrder As Boolean
        Get
            Return mvarBTTPort1IsBlocked
        End Get
        Set(ByVal value As Boolean)
            mvarBTTPort1IsBlocked = value
        End Set
    End Property

    ''' <summary>
    ''' The same field as index 2 of SetIsPortBlocked and GetIsPortBlocked.
    ''' </summary>
    Public Property Port2Isblocked As Boolean
        Get
            Port2Isblocked = mvarPort2IsBlocked
        End Get
        Set(ByVal value As Boolean)
            mvarPort2IsBlocked = value
        End Set
    End Property

    ''' <summary>
    ''' The same field as index 2 of the bottom-to-top indexed accessors.
    ''' </summary>
    Public Property Port2IsBlockedBottomtoTopOrder As Boolean
        Get
            Return mvarBTTPort2IsBlocked
        End Get
        Set(ByVal value As Boolean)
            mvarBTTPort2IsBlocked = value
        End Set
    End Property

    ''' <summary>
    ''' The same field as index 3 of SetIsPortBlocked and GetIsPortBlocked.
    ''' </summary>
    Public Property Port3Isblocked As Boolean
        Get
            Port3Isblocked = mvarPort3IsBlocked
        End Get
        Set(ByVal value As Boolean)
            mvarPort3IsBlocked = value
        End Set
    End Property

    ''' <summary>
    ''' The same field as index 3 of the bottom-to-top indexed accessors.
    ''' </summary>
    Public Property Port3IsBlockedBottomtoTopOrder As Boolean
        Get
            Return mvarBTTPort3IsBlocked
        End Get
        Set(ByVal value As Boolean)
            mvarBTTPort3IsBlocked = value
        End Set
    End Property

    ''' <summary>
    ''' The same field as index 4 of SetIsPortBlocked and GetIsPortBlocked.
    ''' </summary>
    Public Property Port4Isblocked As Boolean
        Get
            Port4Isblocked = mvarPort4IsBlocked
        End Get
        Set(ByVal value As Boolean)
            mvarPort4IsBlocked = value
        End Set
    End Property

    ''' <summary>
    ''' The same field as index 4 of the bottom-to-top indexed accessors.
    ''' </summary>
    Public Property Port4IsBlockedBottomtoTopOrder As Boolean
        Get
            Return mvarBTTPort4IsBlocked
        End Get
        Set(ByVal value As Boolean)
            mvarBTTPort4IsBlocked = value
        End Set
    End Property


    ''' <summary>
    ''' The same field as index 5 of SetIsPortBlocked and GetIsPortBlocked.
    ''' </summary>
    Public Property Port5Isblocked As Boolean
        Get
            Port5Isblocked = mvarPort5IsBlocked
        End Get
        Set(ByVal value As Boolean)
            mvarPort5IsBlocked = value
        End Set
    End Property

    ''' <summary>
    ''' The same field as index 5 of the bottom-to-top indexed accessors.
    ''' </summary>
    Public Property Port5IsBlockedBottomtoTopOrder As Boolean
        Get
            Return mvarBTTPort5IsBlocked
        End Get
        Set(ByVal value As Boolean)
            mvarBTTPort5IsBlocked = value
        End Set
    End Property


    ''' <summary>
    ''' The same field as index 6 of SetIsPortBlocked and GetIsPortBlocked.
    ''' </summary>
    Public Property Port6Isblocked As Boolean
        Get
            Port6Isblocked = mvarPort6IsBlocked
        End Get
        Set(ByVal value As Boolean)
            mvarPort6IsBlocked = value
        End Set
    End Property

    ''' <summary>
    ''' The same field as index 6 of the bottom-to-top indexed accessors.
    ''' </summary>
    Public Property Port6IsBlockedBottomtoTopOrder As Boolean
        Get
            Return mvarBTTPort6IsBlocked
        End Get
        Set(ByVal value As Boolean)
            mvarBTTPort6IsBlocked = value
        End Set
    End Property


    ''' <summary>
    ''' Display names are stored as given. When empty, nothing here falls back to the net name or
    ''' the port number.
    ''' </summary>
    Public Property Port1DisplayName As String
        Get
            Port1DisplayName = mvarPort1DisplayName
        End Get
        Set(ByVal value As String)
            mvarPort1DisplayName = value
        End Set
    End Property

    ''' <summary>
    ''' Bottom-to-top copy of Port1DisplayName, kept in its own field.
    ''' </summary>
    Public Property Port1DisplayNameBottomtoTopOrder As String
        Get
            Return mvarBTTPort1DisplayName
        End Get
        Set(ByVal value As String)
            mvarBTTPort1DisplayName = value
        End Set
    End Property

    Public Property Port2DisplayName As String
        Get
            Port2DisplayName = mvarPort2DisplayName
        End Get
        Set(ByVal value As String)
            mvarPort2DisplayName = value
        End Set
    End Property

    Public Property Port2DisplayNameBottomtoTopOrder As String
        Get
            Return mvarBTTPort2DisplayName
        End Get
        Set(ByVal value As String)
            mvarBTTPort2DisplayName = value
        End Set
    End Property


    Public Property Port3DisplayName As String
        Get
            Port3DisplayName = mvarPort3DisplayName
        End Get
        Set(ByVal value As String)
            mvarPort3DisplayName = value
        End Set
    End Property

    Public Property Port3DisplayNameBottomtoTopOrder As String
        Get
            Return mvarBTTPort3DisplayName
        End Get
        Set(ByVal value As String)
            mvarBTTPort3DisplayName = value
        End Set
    End Property


    Public Property Port4DisplayName As String
        Get
            Port4DisplayName = mvarPort4DisplayName
        End Get
        Set(ByVal value As String)
            mvarPort4DisplayName = value
        End Set
    End Property

    Public Property Port4DisplayNameBottomtoTopOrder As String
        Get
            Return mvarBTTPort4DisplayName
        End Get
        Set(ByVal value As String)
            mvarBTTPort4DisplayName = value
        End Set
    End Property

    Public Property Port5DisplayName As String
        Get
            Port5DisplayName = mvarPort5DisplayName
        End Get
        Set(ByVal value As String)
            mvarPort5DisplayName = value
        End Set
    End Property

    Public Property Port5DisplayNameBottomtoTopOrder As String
        Get
            Return mvarBTTPort5DisplayName
        End Get
        Set(ByVal value As String)
            mvarBTTPort5DisplayName = value
        End Set
    End Property

    Public Property Port6DisplayName As String
        Get
            Port6DisplayName = mvarPort6DisplayName
        End Get
        Set(ByVal value As String)
            mvarPort6DisplayName = value
        End Set
    End Property

    Public Property Port6DisplayNameBottomtoTopOrder As String
        Get
            Return mvarBTTPort6DisplayName
        End Get
        Set(ByVal value As String)
            mvarBTTPort6DisplayName = value
        End Set
    End Property


    ''' <summary>
    ''' Index 1 to 6 selects the top-to-bottom blocked flags, the same fields behind Port1Isblocked
    ''' to Port6Isblocked. Any other index, including 0 and negatives, matches no Case and is
    ''' ignored without error. The bottom-to-top flags are never touched here.
    ''' </summary>
    Public Sub SetIsPortBlocked(ByVal Index As Short, ByVal vData As Boolean)
        'used when assigning a value to the property, on the left side of an assignment.
        'Syntax: X.IsPortBlocked(2) = Form1.IsPortBlocked(1)
        Select Case Index
            ' Ports are numbered from 1, not from 0. Index 0 writes nothing.
            Case 1
                mvarPort1IsBlocked = vData
            Case 2
                mvarPort2IsBlocked = vData
            Case 3
                mvarPort3IsBlocked = vData
            Case 4
                mvarPort4IsBlocked = vData
            Case 5
                mvarPort5IsBlocked = vData
            Case 6
                mvarPort6IsBlocked = vData
        End Select

    End Sub

    ''' <summary>
    ''' Being Friend, this can only be called from inside this assembly. Outside code sets the
    ''' bottom-to-top flags through the PortNIsBlockedBottomtoTopOrder properties instead. An
    ''' out-of-range Index is ignored. The top-to-bottom flags are not changed, so keeping both
    ''' orders consistent is up to the caller.
    ''' </summary>
    Friend Sub SetIsPortBlockedBottomtoTopOrder(ByVal Index As Short, ByVal vData As Boolean)
        'used when assigning a value to the property, on the left side of an assignment.
        'Syntax: X.IsPortBlocked(2) = Form1.IsPortBlocked(1)
        Select Case Index
            Case 1
                mvarBTTPort1IsBlocked = vData
            Case 2
                mvarBTTPort2IsBlocked = vData
            Case 3
                mvarBTTPort3IsBlocked = vData
            Case 4
                mvarBTTPort4IsBlocked = vData
            Case 5
                mvarBTTPort5IsBlocked = vData
            Case 6
                mvarBTTPort6IsBlocked = vData
        End Select

    End Sub

    ''' <summary>
    ''' An Index outside 1 to 6 assigns nothing and returns False, the Boolean default. A bad index
    ''' therefore looks the same as an open port.
    ''' </summary>
    Public Function GetIsPortBlocked(ByVal Index As Short) As Boolean
        'used when retrieving value of a property, on the right side of an assignment.
        'Syntax: Debug.Print X.IsPortBlocked(1)
        Select Case Index
            Case 1
                GetIsPortBlocked = mvarPort1IsBlocked
            Case 2
                GetIsPortBlocked = mvarPort2IsBlocked
            Case 3
                GetIsPortBlocked = mvarPort3IsBlocked
            Case 4
                GetIsPortBlocked = mvarPort4IsBlocked
            Case 5
                GetIsPortBlocked = mvarPort5IsBlocked
            Case 6
                GetIsPortBlocked = mvarPort6IsBlocked
        End Select
    End Function


    ''' <summary>
    ''' Reads only the bottom-to-top flags and returns False for an Index outside 1 to 6. This
    ''' getter is Public, while its setter is Friend.
    ''' </summary>
    Public Function GetIsPortBlockedBottomtoTopOrder(ByVal Index As Short) As Boolean
        'used when retrieving value of a property, on the right side of an assignment.
        'Syntax: Debug.Print X.IsPortBlocked(1)
        Select Case Index
            Case 1
                GetIsPortBlockedBottomtoTopOrder = mvarBTTPort1IsBlocked
            Case 2
                GetIsPortBlockedBottomtoTopOrder = mvarBTTPort2IsBlocked
            Case 3
                GetIsPortBlockedBottomtoTopOrder = mvarBTTPort3IsBlocked
            Case 4
                GetIsPortBlockedBottomtoTopOrder = mvarBTTPort4IsBlocked
            Case 5
                GetIsPortBlockedBottomtoTopOrder = mvarBTTPort5IsBlocked
            Case 6
                GetIsPortBlockedBottomtoTopOrder = mvarBTTPort6IsBlocked
        End Select
    End Function


    ''' <summary>
    ''' Any Short value is stored, with no range check.
    ''' </summary>
    Public Property FacePreference() As Short
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.FacePreference
            FacePreference = mvarFacePreference
        End Get
        Set(ByVal Value As Short)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.FacePreference = 5
            mvarFacePreference = Value
        End Set
    End Property

    ''' <summary>
    ''' The assembly envelope is held as a single string and is not split or parsed here. It is
    ''' separate from EnvelopDimensions; setting one leaves the other unchanged.
    ''' </summary>
    Public Property AssemblyEnvelopDimensions() As String
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.AssemblyEnvelopDimensions
            AssemblyEnvelopDimensions = mvarAssemblyEnvelopDimensions
        End Get
        Set(ByVal Value As String)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.AssemblyEnvelopDimensions = "Loadin App"
            mvarAssemblyEnvelopDimensions = Value
        End Set
    End Property


    Public Property IsConstructionPort() As Boolean
        Get
            IsConstructionPort = mvarIsConstructionPort
        End Get
        Set(ByVal Value As Boolean)
            ' This setter keeps two fields in step: the Boolean, and mvarFree6 as the number 1 or
            ' 0. Only this setter does that. The getter reads the Boolean alone, so code that
            ' writes mvarFree6 directly leaves the two disagreeing.
            mvarIsConstructionPort = Value
            ' Here Free6 var is used just to store IsConstructionPort value as object for GroupType function
            If mvarIsConstructionPort Then
                ' True is written as 1, not the -1 that CInt(True) gives in Visual Basic. Code
                ' reading mvarFree6 back should test for nonzero rather than compare it with
                ' CInt(True).
                mvarFree6 = 1
            Else : mvarFree6 = 0
            End If
        End Set
    End Property


    ''' <summary>
    ''' GroupType is worked out on every read and has no setter. The footprint test runs first, so a
    ''' footprint cavity reports 1 even when Free1 is also filled in. When neither branch matches,
    ''' nothing is assigned and the property returns the Short default of 0, the "Undefined" value
    ''' in the comment below.
    ''' </summary>
    Public ReadOnly Property GroupType() As Short
        Get
            '0=Undefined 1=Footprint 2=amalgamated 
            If Me.IsFootPrint Then
                ' This branch must stay ahead of the Free1 test. Swapping them would change the
                ' result for a cavity that is a footprint and also has Free1 set.
                GroupType = 1
            ElseIf Free1 <> "" Then
                ' Any Free1 that is not exactly "" gives 2, and its content is never inspected.
                ' Unlike CavityFeatureName, no Trim is applied here, so a Free1 of one space still
                ' counts as filled.
                GroupType = 2

            End If
        End Get
    End Property

    ''' <summary>
    ''' The angle is kept as text, with no unit conversion or range check.
    ''' </summary>
    Public Property FPEnvelopeAngle() As String
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.FPEnvelopeAngle
            FPEnvelopeAngle = mvarFPEnvelopeAngle
        End Get
        Set(ByVal Value As String)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.FPEnvelopeAngle = "Loadin App"
            mvarFPEnvelopeAngle = Value
        End Set
    End Property

    ''' <summary>
    ''' IsConstrained is a plain flag. It is not derived from ConstrainedWithFaces, and setting
    ''' either one leaves the other unchanged.
    ''' </summary>
    Public Property IsConstrained() As Boolean
        Get
            IsConstrained = mvarIsConstrained
        End Get
        Set(ByVal Value As Boolean)
            mvarIsConstrained = Value
        End Set
    End Property

    ''' <summary>
    ''' The constraining faces are held as one string, which this class does not split.
    ''' </summary>
    Public Property ConstrainedWithFaces() As String
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.ConstrainedWithFaces
            ConstrainedWithFaces = mvarConstrainedWithFaces
        End Get
        Set(ByVal Value As String)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.ConstrainedWithFaces = "Loadin App"
            mvarConstrainedWithFaces = Value
        End Set
    End Property

    ''' <summary>
    ''' This string is independent of AssemblyEnvelopDimensions and FPEnvelopeAngle.
    ''' </summary>
    Public Property EnvelopDimensions() As String
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.EnvelopDimensions
            EnvelopDimensions = mvarEnvelopDimensions
        End Get
        Set(ByVal Value As String)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.EnvelopDimensions = "Loadin App"
            mvarEnvelopDimensions = Value
        End Set
    End Property

    ''' <summary>
    ''' Reading falls back to a derived name whenever the stored name is blank. Because of Trim, a
    ''' name of only spaces counts as blank. A stored name that is not blank is returned exactly as
    ''' set, spaces included. Assigning "" brings back the derived name.
    ''' </summary>
    Public Property CavityFeatureName() As String
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.CavityFeatureName
            If Trim(mvarCavityFeatureName) <> "" Then
                CavityFeatureName = mvarCavityFeatureName
            Else
                ' A non-footprint cavity gets ComponentID alone. A footprint gets ComponentID, a
                ' hyphen, then PortApplicationName. For example, ComponentID "V12" with
                ' PortApplicationName "CV" gives "V12-CV". An empty PortApplicationName still
                ' leaves the hyphen, giving "V12-".
                If Me.IsFootPrint = False Then
                    ' The derived name is rebuilt on each read and never stored. Until a name is
                    ' set, it follows any later change to ComponentID, IsFootPrint or
                    ' PortApplicationName.
                    CavityFeatureName = ComponentID
                Else : CavityFeatureName = ComponentID & "-" & PortApplicationName
                End If
            End If
        End Get
        Set(ByVal Value As String)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.CavityFeatureName = "Loadin App"
            mvarCavityFeatureName = Value
        End Set
    End Property

    ''' <summary>
    ''' Two thread sets are stored, suffix 1 and suffix 2. Size, pitch, class and circle are each
    ''' plain text, and no check is made that the values within a set agree.
    ''' </summary>
    Public Property ThreadSize1() As String
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.ThreadSize1
            ThreadSize1 = mvarThreadSize1
        End Get
        Set(ByVal Value As String)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.ThreadSize1 = "Loadin App"
            mvarThreadSize1 = Value
        End Set
    End Property

        ''' <summary>
        ''' Second thread set. Its fields are separate from ThreadSize1 and the other set-1 values.
        ''' </summary>
        Public Property ThreadSize2() As String
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.ThreadSize2
            ThreadSize2 = mvarThreadSize2
        End Get
        Set(ByVal Value As String)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.ThreadSize2 = "Loadin App"
            mvarThreadSize2 = Value
        End Set

    End Property

    Public Property ThreadPitch1() As String
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.ThreadPitch1
            ThreadPitch1 = mvarThreadPitch1
        End Get
        Set(ByVal Value As String)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.ThreadPitch1 = "Loadin App"
            mvarThreadPitch1 = Value
        End Set
    End Property


    Public Property ThreadPitch2() As String
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.ThreadPitch2
            ThreadPitch2 = mvarThreadPitch2
        End Get
        Set(ByVal Value As String)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.ThreadPitch2 = "Loadin App"
            mvarThreadPitch2 = Value
        End Set
    End Property


    Public Property ThreadClass1() As String
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.ThreadClass1
            ThreadClass1 = mvarThreadClass1
        End Get
        Set(ByVal Value As String)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.ThreadClass1 = "Loadin App"
            mvarThreadClass1 = Value
        End Set
    End Property


    Public Property ThreadClass2() As String
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.ThreadClass2
            ThreadClass2 = mvarThreadClass2
        End Get
        Set(ByVal Value As String)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.ThreadClass2 = "Loadin App"
            mvarThreadClass2 = Value
        End Set
    End Property


    Public Property ThreadCircle1() As String
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.ThreadCircle1
            ThreadCircle1 = mvarThreadCircle1
        End Get
        Set(ByVal Value As String)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.ThreadCircle1 = "Loadin App"
            mvarThreadCircle1 = Value
        End Set
    End Property


    Public Property ThreadCircle2() As String
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.ThreadCircle2
            ThreadCircle2 = mvarThreadCircle2
        End Get
        Set(ByVal Value As String)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.ThreadCircle2 = "Loadin App"
            mvarThreadCircle2 = Value
        End Set
    End Property


    ''' <summary>
    ''' The step 0 diameter, depth and angle are separate text fields, and nothing checks them
    ''' against each other.
    ''' </summary>
    Public Property Step0Dia() As String
        Get
            Step0Dia = mvarStep0Dia
        End Get
        Set(ByVal Value As String)
            mvarStep0Dia = Value
        End Set
    End Property


    Public Property Step0Depth() As String
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.Step0Depth
            Step0Depth = mvarStep0Depth
        End Get
        Set(ByVal Value As String)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.Step0Depth = "Loadin App"
            mvarStep0Depth = Value
        End Set
    End Property


    Public Property Step0Angle() As String
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.Step0Angle
            Step0Angle = mvarStep0Angle
        End Get
        Set(ByVal Value As String)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.Step0Angle = "Loadin App"
            mvarStep0Angle = Value
        End Set
    End Property

    ''' <summary>
    ''' Stored as text and not parsed or defaulted here.
    ''' </summary>
    Public Property StandardSpotfaceDepth() As String
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.StandardSpotfaceDepth
            StandardSpotfaceDepth = mvarStandardSpotfaceDepth
        End Get
        Set(ByVal Value As String)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.StandardSpotfaceDepth = "Loadin App"
            mvarStandardSpotfaceDepth = Value
        End Set
    End Property

    ''' <summary>
    ''' Stored as given, and nothing in this class reads or compares it.
    ''' </summary>
    Public Property SoftwareVersion() As String
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.SoftwareVersion
            SoftwareVersion = mvarSoftwareVersion
        End Get
        Set(ByVal Value As String)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.SoftwareVersion = "Loadin App"
            mvarSoftwareVersion = Value
        End Set
    End Property

    ''' <summary>
    ''' For a footprint cavity with no stored feature name, this value is part of CavityFeatureName.
    ''' Changing it therefore also changes that cavity's reported feature name.
    ''' </summary>
    Public Property PortApplicationName() As String
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.PortApplicationName
            PortApplicationName = mvarPortApplicationName
        End Get
        Set(ByVal Value As String)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.PortApplicationName = "Loadin App"
            mvarPortApplicationName = Value
        End Set
    End Property


    ''' <summary>
    ''' The per-port net, diameter, depth and connecting-cavity properties are declared here from
    ''' port 6 down to port 1. All values are text, with no parsing.
    ''' </summary>
    Public Property Port6NetName() As String
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.Port6NetName
            Port6NetName = mvarPort6NetName
        End Get
        Set(ByVal Value As String)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.Port6NetName = "Loadin App"
            mvarPort6NetName = Value
        End Set
    End Property

    ''' <summary>
    ''' Bottom-to-top copy of Port6NetName, not synchronized with it.
    ''' </summary>
    Public Property Port6NetNameBottomtoTopOrder() As String
        Get
            Return mvarBTTPort6NetName
        End Get
        Set(ByVal Value As String)
            mvarBTTPort6NetName = Value
        End Set
    End Property


    Public Property Port6Diameter() As String
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.Port6Diameter
            Port6Diameter = mvarPort6Diameter
        End Get
        Set(ByVal Value As String)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.Port6Diameter = "Loadin App"
            mvarPort6Diameter = Value
        End Set
    End Property

    Public Property Port6DiameterBottomtoTopOrder() As String
        Get
            Return mvarBTTPort6Diameter
        End Get
        Set(ByVal Value As String)
            mvarBTTPort6Diameter = Value
        End Set
    End Property



    Public Property Port6Depth() As String
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.Port6Depth
            Port6Depth = mvarPort6Depth
        End Get
        Set(ByVal Value As String)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.Port6Depth = "Loadin App"
            mvarPort6Depth = Value
        End Set
    End Property

    Public Property Port6DepthBottomtoTopOrder() As String
        Get
            Return mvarBTTPort6Depth
        End Get
        Set(ByVal Value As String)
            mvarBTTPort6Depth = Value
        End Set
    End Property


    ''' <summary>
    ''' The single ConnectingCavity value and the plural ConnectedCavities list are separate fields.
    ''' Changing one does not change the other.
    ''' </summary>
    Public Property Port6ConnectingCavity() As String
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.Port6ConnectingCavity
            Port6ConnectingCavity = mvarPort6ConnectingCavity
        End Get
        Set(ByVal Value As String)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.Port6ConnectingCavity = "Loadin App"
            mvarPort6ConnectingCavity = Value
        End Set
    End Property

    Public Property Port6ConnectingCavityBottomtoTopOrder() As String
        Get
            Return mvarBTTPort6ConnectingCavity
        End Get
        Set(ByVal Value As String)
            mvarBTTPort6ConnectingCavity = Value
        End Set
    End Property


    Public Property Port5NetName() As String
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.Port5NetName
            Port5NetName = mvarPort5NetName
        End Get
        Set(ByVal Value As String)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.Port5NetName = "Loadin App"
            mvarPort5NetName = Value
        End Set
    End Property

     '######### Features added in V7.7

    Public Property Port5NetNameBottomtoTopOrder() As String
        Get
            Return mvarBTTPort5NetName
        End Get
        Set(ByVal Value As String)
            mvarBTTPort5NetName = Value
        End Set
    End Property

    Public Property Port5Diameter() As String
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.Port5Diameter
            Port5Diameter = mvarPort5Diameter
        End Get
        Set(ByVal Value As String)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.Port5Diameter = "Loadin App"
            mvarPort5Diameter = Value
        End Set
    End Property


    Public Property Port5DiameterBottomtoTopOrder() As String
        Get
            Return mvarBTTPort5Diameter
        End Get
        Set(ByVal Value As String)
            mvarBTTPort5Diameter = Value
        End Set
    End Property

    Public Property Port5Depth() As String
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.Port5Depth
            Port5Depth = mvarPort5Depth
        End Get
        Set(ByVal Value As String)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.Port5Depth = "Loadin App"
            mvarPort5Depth = Value
        End Set
    End Property


    Public Property Port5DepthBottomtoTopOrder() As String
        Get
            Return mvarBTTPort5Depth
        End Get
        Set(ByVal Value As String)
            mvarBTTPort5Depth = Value
        End Set
    End Property

    Public Property Port5ConnectingCavity() As String
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.Port5ConnectingCavity
            Port5ConnectingCavity = mvarPort5ConnectingCavity
        End Get
        Set(ByVal Value As String)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.Port5ConnectingCavity = "Loadin App"
            mvarPort5ConnectingCavity = Value
        End Set
    End Property


    Public Property Port5ConnectingCavityBottomtoTopOrder() As String
        Get
            Return mvarBTTPort5ConnectingCavity
        End Get
        Set(ByVal Value As String)
            mvarBTTPort5ConnectingCavity = Value
        End Set
    End Property


    Public Property Port4NetName() As String
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.Port4NetName
            Port4NetName = mvarPort4NetName
        End Get
        Set(ByVal Value As String)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.Port4NetName = "Loadin App"
            mvarPort4NetName = Value
        End Set
    End Property



    Public Property Port4NetNameBottomtoTopOrder() As String
        Get
            Return mvarBTTPort4NetName
        End Get
        Set(ByVal Value As String)
            mvarBTTPort4NetName = Value
        End Set
    End Property

    Public Property Port4Diameter() As String
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.Port4Diameter
            Port4Diameter = mvarPort4Diameter
        End Get
        Set(ByVal Value As String)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.Port4Diameter = "Loadin App"
            mvarPort4Diameter = Value
        End Set
    End Property


    Public Property Port4DiameterBottomtoTopOrder() As String
        Get
            Return mvarBTTPort4Diameter
        End Get
        Set(ByVal Value As String)
            mvarBTTPort4Diameter = Value
        End Set
    End Property


    Public Property Port4Depth() As String
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.Port4Depth
            Port4Depth = mvarPort4Depth
        End Get
        Set(ByVal Value As String)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.Port4Depth = "Loadin App"
            mvarPort4Depth = Value
        End Set
    End Property

    Public Property Port4DepthBottomtoTopOrder() As String
        Get
            Return mvarBTTPort4Depth
        End Get
        Set(ByVal Value As String)
            mvarBTTPort4Depth = Value
        End Set
    End Property

    Public Property Port4ConnectingCavity() As String
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.Port4ConnectingCavity
            Port4ConnectingCavity = mvarPort4ConnectingCavity
        End Get
        Set(ByVal Value As String)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.Port4ConnectingCavity = "Loadin App"
            mvarPort4ConnectingCavity = Value
        End Set
    End Property


    Public Property Port4ConnectingCavityBottomtoTopOrder() As String
        Get
            Return mvarBTTPort4ConnectingCavity
        End Get
        Set(ByVal Value As String)
            mvarBTTPort4ConnectingCavity = Value
        End Set
    End Property

    Public Property Port3NetName() As String
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.Port3NetName
            Port3NetName = mvarPort3NetName
        End Get
        Set(ByVal Value As String)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.Port3NetName = "Loadin App"
            mvarPort3NetName = Value
        End Set
    End Property


    Public Property Port3NetNameBottomtoTopOrder() As String
        Get
            Return mvarBTTPort3NetName
        End Get
        Set(ByVal Value As String)
            mvarBTTPort3NetName = Value
        End Set
    End Property

    Public Property Port3Diameter() As String
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.Port3Diameter
            Port3Diameter = mvarPort3Diameter
        End Get
        Set(ByVal Value As String)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.Port3Diameter = "Loadin App"
            mvarPort3Diameter = Value
        End Set
    End Property


    Public Property Port3DiameterBottomtoTopOrder() As String
        Get
            Return mvarBTTPort3Diameter
        End Get
        Set(ByVal Value As String)
            mvarBTTPort3Diameter = Value
        End Set
    End Property


    Public Property Port3Depth() As String
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.Port3Depth
            Port3Depth = mvarPort3Depth
        End Get
        Set(ByVal Value As String)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.Port3Depth = "Loadin App"
            mvarPort3Depth = Value
        End Set
    End Property


    Public Property Port3DepthBottomtoTopOrder() As String
        Get
            Return mvarBTTPort3Depth
        End Get
        Set(ByVal Value As String)
            mvarBTTPort3Depth = Value
        End Set
    End Property



    Public Property Port3ConnectingCavity() As String
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.Port3ConnectingCavity
            Port3ConnectingCavity = mvarPort3ConnectingCavity
        End Get
        Set(ByVal Value As String)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.Port3ConnectingCavity = "Loadin App"
            mvarPort3ConnectingCavity = Value
        End Set
    End Property


    Public Property Port3ConnectingCavityBottomtoTopOrder() As String
        Get
            Return mvarBTTPort3ConnectingCavity
        End Get
        Set(ByVal Value As String)
            mvarBTTPort3ConnectingCavity = Value
        End Set
    End Property


    Public Property Port2NetName() As String
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.Port2NetName
            Port2NetName = mvarPort2NetName
        End Get
        Set(ByVal Value As String)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.Port2NetName = "Loadin App"
            mvarPort2NetName = Value
        End Set
    End Property



    Public Property Port2NetNameBottomtoTopOrder() As String
        Get
            Return mvarBTTPort2NetName
        End Get
        Set(ByVal Value As String)
            mvarBTTPort2NetName = Value
        End Set
    End Property

    Public Property Port2Diameter() As String
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.Port2Diameter
            Port2Diameter = mvarPort2Diameter
        End Get
        Set(ByVal Value As String)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.Port2Diameter = "Loadin App"
            mvarPort2Diameter = Value
        End Set
    End Property


    Public Property Port2DiameterBottomtoTopOrder() As String
        Get
            Return mvarBTTPort2Diameter
        End Get
        Set(ByVal Value As String)
            mvarBTTPort2Diameter = Value
        End Set
    End Property


    Public Property Port2Depth() As String
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.Port2Depth
            Port2Depth = mvarPort2Depth
        End Get
        Set(ByVal Value As String)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.Port2Depth = "Loadin App"
            mvarPort2Depth = Value
        End Set
    End Property


    Public Property Port2DepthBottomtoTopOrder() As String
        Get
            Return mvarBTTPort2Depth
        End Get
        Set(ByVal Value As String)
            mvarBTTPort2Depth = Value
        End Set
    End Property


    Public Property Port2ConnectingCavity() As String
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.Port2ConnectingCavity
            Port2ConnectingCavity = mvarPort2ConnectingCavity
        End Get
        Set(ByVal Value As String)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.Port2ConnectingCavity = "Loadin App"
            mvarPort2ConnectingCavity = Value
        End Set
    End Property


    Public Property Port2ConnectingCavityBottomtoTopOrder() As String
        Get
            Return mvarBTTPort2ConnectingCavity
        End Get
        Set(ByVal Value As String)
            mvarBTTPort2ConnectingCavity = Value
        End Set
    End Property

    Public Property Port1NetName() As String
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.Port1NetName
            Port1NetName = mvarPort1NetName
        End Get
        Set(ByVal Value As String)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.Port1NetName = "Loadin App"
            mvarPort1NetName = Value
        End Set
    End Property


    Public Property Port1NetNameBottomtoTopOrder() As String
        Get
            Return mvarBTTPort1NetName
        End Get
        Set(ByVal Value As String)
            mvarBTTPort1NetName = Value
        End Set
    End Property

    Public Property Port1Diameter() As String
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.Port1Diameter
            Port1Diameter = mvarPort1Diameter
        End Get
        Set(ByVal Value As String)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.Port1Diameter = "Loadin App"
            mvarPort1Diameter = Value
        End Set
    End Property


    Public Property Port1DiameterBottomtoTopOrder() As String
        Get
            Return mvarBTTPort1Diameter
        End Get
        Set(ByVal Value As String)
            mvarBTTPort1Diameter = Value
        End Set
    End Property

    Public Property Port1Depth() As String
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.Port1Depth
            Port1Depth = mvarPort1Depth
        End Get
        Set(ByVal Value As String)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.Port1Depth = "Loadin App"
            mvarPort1Depth = Value
        End Set
    End Property


    Public Property Port1DepthBottomtoTopOrder() As String
        Get
            Return mvarBTTPort1Depth
        End Get
        Set(ByVal Value As String)
            mvarBTTPort1Depth = Value
        End Set
    End Property

    ''' <summary>
    ''' Independent of Port1ConnectedCavities and of Port1ConnCavitiesCount.
    ''' </summary>
    Public Property Port1ConnectingCavity() As String
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.Port1ConnectingCavity
            Port1ConnectingCavity = mvarPort1ConnectingCavity
        End Get
        Set(ByVal Value As String)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.Port1ConnectingCavity = "Loadin App"
            mvarPort1ConnectingCavity = Value
        End Set
    End Property



    Public Property Port1ConnectingCavityBottomtoTopOrder() As String
        Get
            Return mvarBTTPort1ConnectingCavity
        End Get
        Set(ByVal Value As String)
            mvarBTTPort1ConnectingCavity = Value
        End Set
    End Property

    ''' <summary>
    ''' The connected cavities are held as one string. The count is stored separately in
    ''' Port1ConnCavitiesCount and is not worked out from this text, so the two can disagree.
    ''' </summary>
    Public Property Port1ConnectedCavities() As String
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.Port1ConnectedCavities
            Port1ConnectedCavities = mvarPort1ConnectedCavities
        End Get
        Set(ByVal Value As String)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.Port1ConnectedCavities = "Loadin App"
            mvarPort1ConnectedCavities = Value
        End Set
    End Property

    Public Property Port1ConnectedCavitiesBottomtoTopOrder() As String
        Get
            Return mvarBTTPort1ConnectedCavities
        End Get
        Set(ByVal Value As String)
            mvarBTTPort1ConnectedCavities = Value
        End Set
    End Property


    Public Property Port2ConnectedCavities() As String
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.Port2ConnectedCavities
            Port2ConnectedCavities = mvarPort2ConnectedCavities
        End Get
        Set(ByVal Value As String)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.Port2ConnectedCavities = "Loadin App"
            mvarPort2ConnectedCavities = Value
        End Set
    End Property

    Public Property Port2ConnectedCavitiesBottomtoTopOrder() As String
        Get
            Return mvarBTTPort2ConnectedCavities
        End Get
        Set(ByVal Value As String)
            mvarBTTPort2ConnectedCavities = Value
        End Set
    End Property

    Public Property Port3ConnectedCavities() As String
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.Port3ConnectedCavities
            Port3ConnectedCavities = mvarPort3ConnectedCavities
        End Get
        Set(ByVal Value As String)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.Port3ConnectedCavities = "Loadin App"
            mvarPort3ConnectedCavities = Value
        End Set
    End Property



    Public Property Port3ConnectedCavitiesBottomtoTopOrder() As String
        Get
            Return mvarBTTPort3ConnectedCavities
        End Get
        Set(ByVal Value As String)
            mvarBTTPort3ConnectedCavities = Value
        End Set
    End Property

    Public Property Port4ConnectedCavities() As String
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.Port4ConnectedCavities
            Port4ConnectedCavities = mvarPort4ConnectedCavities
        End Get
        Set(ByVal Value As String)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.Port4ConnectedCavities = "Loadin App"
            mvarPort4ConnectedCavities = Value
        End Set
    End Property



    Public Property Port4ConnectedCavitiesBottomtoTopOrder() As String
        Get
            Return mvarBTTPort4ConnectedCavities
        End Get
        Set(ByVal Value As String)
            mvarBTTPort4ConnectedCavities = Value
        End Set
    End Property

    Public Property Port5ConnectedCavities() As String
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.Port5ConnectedCavities
            Port5ConnectedCavities = mvarPort5ConnectedCavities
        End Get
        Set(ByVal Value As String)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.Port5ConnectedCavities = "Loadin App"
            mvarPort5ConnectedCavities = Value
        End Set
    End Property


    Public Property Port5ConnectedCavitiesBottomtoTopOrder() As String
        Get
            Return mvarBTTPort5ConnectedCavities
        End Get
        Set(ByVal Value As String)
            mvarBTTPort5ConnectedCavities = Value
        End Set
    End Property

    Public Property Port6ConnectedCavities() As String
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.Port6ConnectedCavities
            Port6ConnectedCavities = mvarPort6ConnectedCavities
        End Get
        Set(ByVal Value As String)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.Port6ConnectedCavities = "Loadin App"
            mvarPort6ConnectedCavities = Value
        End Set
    End Property

    Public Property Port6ConnectedCavitiesBottomtoTopOrder() As String
        Get
            Return mvarBTTPort6ConnectedCavities
        End Get
        Set(ByVal Value As String)
            mvarBTTPort6ConnectedCavities = Value
        End Set
    End Property


    ''' <summary>
    ''' The count is a String, not a number. Empty or non-numeric text is accepted, so callers
    ''' converting it must handle that case.
    ''' </summary>
    Public Property Port1ConnCavitiesCount() As String
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.Port1ConnCavitiesCount
            Port1ConnCavitiesCount = mvarPort1ConnCavitiesCount
        End Get
        Set(ByVal Value As String)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.Port1ConnCavitiesCount = "Loadin App"
            mvarPort1ConnCavitiesCount = Value
        End Set
    End Property


    ''' <summary>
    ''' Bottom-to-top copy of Port1ConnCavitiesCount.
    ''' </summary>
    Public Property Port1ConnCavitiesCountBottomtoTopOrder() As String
        Get
            Return mvarBTTPort1ConnCavitiesCount
        End Get
        Set(ByVal Value As String)
            mvarBTTPort1ConnCavitiesCount = Value
        End Set
    End Property

    Public Property Port2ConnCavitiesCount() As String
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.Port2ConnCavitiesCount
            Port2ConnCavitiesCount = mvarPort2ConnCavitiesCount
        End Get
        Set(ByVal Value As String)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.Port2ConnCavitiesCount = "Loadin App"
            mvarPort2ConnCavitiesCount = Value
        End Set
    End Property


    ''' <summary>
    ''' Although its name lacks "Count", this is backed by mvarBTTPort2ConnCavitiesCount, the
    ''' bottom-to-top copy of Port2ConnCavitiesCount.
    ''' </summary>
    Public Property Port2ConnCavitiesBottomtoTopOrder() As String
        Get
            Return mvarBTTPort2ConnCavitiesCount
        End Get
        Set(ByVal Value As String)
            mvarBTTPort2ConnCavitiesCount = Value
        End Set
    End Property

    Public Property Port3ConnCavitiesCount() As String
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.Port3ConnCavitiesCount
            Port3ConnCavitiesCount = mvarPort3ConnCavitiesCount
        End Get
        Set(ByVal Value As String)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.Port3ConnCavitiesCount = "Loadin App"
            mvarPort3ConnCavitiesCount = Value
        End Set
    End Property



    ''' <summary>
    ''' Backed by mvarBTTPort3ConnCavitiesCount, the bottom-to-top copy of Port3ConnCavitiesCount.
    ''' </summary>
    Public Property Port3ConnCavitiesBottomtoTopOrder() As String
        Get
            Return mvarBTTPort3ConnCavitiesCount
        End Get
        Set(ByVal Value As String)
            mvarBTTPort3ConnCavitiesCount = Value
        End Set
    End Property

    Public Property Port4ConnCavitiesCount() As String
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.Port4ConnCavitiesCount
            Port4ConnCavitiesCount = mvarPort4ConnCavitiesCount
        End Get
        Set(ByVal Value As String)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.Port4ConnCavitiesCount = "Loadin App"
            mvarPort4ConnCavitiesCount = Value
        End Set
    End Property



    ''' <summary>
    ''' Backed by mvarBTTPort4ConnCavitiesCount, the bottom-to-top copy of Port4ConnCavitiesCount.
    ''' </summary>
    Public Property Port4ConnCavitiesBottomtoTopOrder() As String
        Get
            Return mvarBTTPort4ConnCavitiesCount
        End Get
        Set(ByVal Value As String)
            mvarBTTPort4ConnCavitiesCount = Value
        End Set
    End Property

    Public Property Port5ConnCavitiesCount() As String
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.Port5ConnCavitiesCount
            Port5ConnCavitiesCount = mvarPort5ConnCavitiesCount
        End Get
        Set(ByVal Value As String)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.Port5ConnCavitiesCount = "Loadin App"
            mvarPort5ConnCavitiesCount = Value
        End Set
    End Property


    ''' <summary>
    ''' Backed by mvarBTTPort5ConnCavitiesCount, the bottom-to-top copy of Port5ConnCavitiesCount.
    ''' </summary>
    Public Property Port5ConnCavitiesBottomtoTopOrder() As String
        Get
            Return mvarBTTPort5ConnCavitiesCount
        End Get
        Set(ByVal Value As String)
            mvarBTTPort5ConnCavitiesCount = Value
        End Set
    End Property

    Public Property Port6ConnCavitiesCount() As String
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.Port6ConnCavitiesCount
            Port6ConnCavitiesCount = mvarPort6ConnCavitiesCount
        End Get
        Set(ByVal Value As String)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.Port6ConnCavitiesCount = "Loadin App"
            mvarPort6ConnCavitiesCount = Value
        End Set
    End Property


    ''' <summary>
    ''' Backed by mvarBTTPort6ConnCavitiesCount, the bottom-to-top copy of Port6ConnCavitiesCount.
    ''' </summary>
    Public Property Port6ConnCavitiesBottomtoTopOrder() As String
        Get
            Return mvarBTTPort6ConnCavitiesCount
        End Get
        Set(ByVal Value As String)
            mvarBTTPort6ConnCavitiesCount = Value
        End Set
    End Property

    ''' <summary>
    ''' The plug port is held as text. It is not checked against the port numbers 1 to 6 used by the
    ''' indexed blocked accessors.
    ''' </summary>
    Public Property PlugPort() As String
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.PlugPort
            PlugPort = mvarPlugPort
        End Get
        Set(ByVal Value As String)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.PlugPort = "Loadin App"
            mvarPlugPort = Value
        End Set
    End Property

    ''' <summary>
    ''' Stored as text, with no numeric check.
    ''' </summary>
    Public Property PlugHeadHeight() As String
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.PlugHeadHeight
            PlugHeadHeight = mvarPlugHeadHeight
        End Get
        Set(ByVal Value As String)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.PlugHeadHeight = "Loadin App"
            mvarPlugHeadHeight = Value
        End Set
    End Property

    '--------------------------------------------------------------------------------------------------------------------------------------
#End Region

End Class

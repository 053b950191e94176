''' <summary>
''' Holds the settings of a connection between two cavities as a COM-visible record: the two cavity
''' IDs, their center-to-center distance, an alignment flag, two port numbers and an angle hole
''' diameter. Each member only stores or returns its field, with no checks or computation.
''' </summary>
<ComClass(CrossPilotConnection.ClassId, CrossPilotConnection.InterfaceId, CrossPilotConnection.EventsId)> _
Public Class CrossPilotConnection

#Region "COM GUIDs"
    ''' <summary>
    ''' These GUIDs fix the COM identities, and registered clients depend on them.
    ''' </summary>
    Public Const ClassId As String = "77e3a7a0-5600-47c7-9f4a-2694d62dd782"
    Public Const InterfaceId As String = "840e82df-0643-4600-9d10-94ae0af51048"
    Public Const EventsId As String = "5b669fcc-84b8-4ef2-8596-3c59168e7339"
#End Region

''' <summary>
''' The cavity IDs have no initializer, so they read as Nothing rather than String.Empty until they
''' are set.
''' </summary>
Private varCavity1ID As String

Private varCavity2ID As String

Private varCenterToCenterDistance As Double

Private varAlignCavities As Boolean

''' <summary>
''' Port numbers start at 0 and accept any Integer; nothing checks them against the cavities.
''' </summary>
Private varPilotPort As Integer

Private varConnectingPort As Integer

Private varAngleHoleDia As Double

Public Property AngleHoleDia() As Double
    Get
        AngleHoleDia = varAngleHoleDia
    End Get
    Set(ByVal value As Double)
        varAngleHoleDia = value
    End Set
End Property

Public Property Cavity1ID() As String
    Get
        Cavity1ID = varCavity1ID
    End Get
    Set(ByVal value As String)
        varCavity1ID = value
    End Set
End Property
Public Property Cavity2ID() As String
    Get
        Cavity2ID = varCavity2ID
    End Get
    Set(ByVal value As String)
         varCavity2ID = value
    End Set
End Property
Public Property CenterToCenterDistance() As Double
    Get
        CenterToCenterDistance = varCenterToCenterDistance
    End Get
    Set(ByVal value As Double)
        varCenterToCenterDistance = value
    End Set
End Property
Public Property AlignCavities() As Boolean
    Get
        AlignCavities = varAlignCavities
    End Get
    Set(ByVal value As Boolean)
        varAlignCavities = value
    End Set
End Property
Public Property PilotPort() As Integer
    Get
        PilotPort = varPilotPort
    End Get
    Set(ByVal value As Integer)
        varPilotPort = value
    End Set
End Property
Public Property ConnectingPort() As Integer
    Get
        ConnectingPort = varConnectingPort
    End Get
    Set(ByVal value As Integer)
        varConnectingPort = value
    End Set
End Property

''' <summary>
''' A public parameterless constructor lets COM clients create the object.
''' </summary>
Public Sub New()
    MyBase.New()
End Sub

End Class

''' <summary>
''' These GUIDs identify the class to registered COM clients. Changing them breaks existing clients.
''' </summary>
<Microsoft.VisualBasic.ComClass(Net.ClassId, Net.InterfaceId, Net.EventsId)> _
Public Class Net

    ''' <summary>
    ''' The ComClass attribute above reads these three constants as the class, interface and events
    ''' identifiers, so they must stay compile-time constants.
    ''' </summary>
    Public Const ClassId As String = "b8f3d6a1-1aac-4a19-945a-486e88f06e1c"
    Public Const InterfaceId As String = "16211853-6d61-46ad-8667-f2a3c0f179cb"
    Public Const EventsId As String = "bf6f78d7-179d-49df-a4ce-fd27a201b5a6"

    ''' <summary>
    ''' Backing fields for the public properties. Each property reads and writes its field directly
    ''' with no checks, so strings stay Nothing and numbers stay zero until a caller sets them.
    ''' </summary>
    Private mvarNetName As String
    Private mvarApplication As String
    Private mvarComments As String
    Private mvarConnectionPriority As String
    Private mvarFlow As Double
    Private mvarNetColor As Integer
    Private mvarPressure As String

    ''' <summary>
    ''' As a Structure this is copied on assignment, so changing a copy leaves the original's Text,
    ''' KeyValue and ParentKey untouched.
    ''' </summary>
    Public Structure NetTreeNode
        Public Text As String
        Public KeyValue As String
        Public ParentKey As String
    End Structure
    Dim mvarText As String
    Dim mvarKeyValue As String

    ''' <summary>
    ''' COM creation needs a public constructor with no parameters.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' The value is returned by assigning to the property name. It starts at 0.0, and any Double is
    ''' accepted, including negatives.
    ''' </summary>
    Public Property Flow() As Double
        Get
            Flow = mvarFlow
        End Get
        Set(ByVal vData As Double)
            mvarFlow = vData
        End Set
    End Property

    ''' <summary>
    ''' Pressure is kept as free text, unlike Flow, so setting it does no numeric conversion or unit
    ''' check.
    ''' </summary>
    Public Property Pressure() As String
        Get
            Pressure = mvarPressure
        End Get
        Set(ByVal vData As String)
            mvarPressure = vData
        End Set
    End Property


    Public Property Comments() As String
        Get
            Comments = mvarComments
        End Get
        Set(ByVal vData As String)
            mvarComments = vData
        End Set
    End Property


    ''' <summary>
    ''' Any Integer is stored as given; nothing here turns it into a colour.
    ''' </summary>
    Public Property Netcolor() As Integer
        Get
            Netcolor = mvarNetColor
        End Get
        Set(ByVal vData As Integer)

            mvarNetColor = vData
        End Set
    End Property

    Public Property ConnectionPriority() As String
        Get
            ConnectionPriority = mvarConnectionPriority
        End Get
        Set(ByVal vData As String)
            mvarConnectionPriority = vData
        End Set
    End Property

    Public Property Application() As String
        Get

            Application = mvarApplication
        End Get
        Set(ByVal vData As String)
            mvarApplication = vData
        End Set
    End Property

    ''' <summary>
    ''' Reading this before the first set returns Nothing.
    ''' </summary>
    Public Property NetName() As String
        Get
            NetName = mvarNetName
        End Get
        Set(ByVal vData As String)
            mvarNetName = vData
        End Set
    End Property

End Class

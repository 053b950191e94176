Option Explicit

''' <summary>
''' A COM-exposed record of one embossed text. Every value, including height and origin in
''' inches and rotation in degrees, is kept as a string with no parsing or check here. The
''' number format is therefore whatever the writer and reader agree on. All string fields are
''' Nothing until set.
''' </summary>
<ComClass(EmbossText.ClassId, EmbossText.InterfaceId, EmbossText.EventsId)> _
Public Class EmbossText

    ''' <summary>
    ''' These GUIDs play the same role as in CUnderCut; changing them breaks clients registered
    ''' against them.
    ''' </summary>
    Public Const ClassId As String = "26fbccc4-e2bc-48e7-a862-2294f6a03eac"
    Public Const InterfaceId As String = "440b5c53-2dfa-4c25-8142-f494f04620a6"
    Public Const EventsId As String = "c07a4fd4-9721-4176-910e-38da055ee822"

    ''<summary>
    ''Place holder for text
    ''</summary>
    Private mvarText As String
    ''<summary>
    ''Font description
    ''</summary>
    Private mvarFont As String
    ''<summary>
    ''Height in inches
    ''</summary>
    Private mvarTextHeight As String
    ''<summary>
    ''X component of origin. Units in inches
    ''</summary>
    Private mvarOriginX As String
    ''<summary>
    ''Y component of origin. Units in inches
    ''</summary>
    Private mvarOriginY As String
    ''<summary>
    ''Z component of origin. Units in inches
    ''</summary>
    Private mvarOriginZ As String
    ''<summary>
    ''Rotation in degrees
    ''</summary>
    Private mvarRotation As String
    ''<summary>
    ''Attached cavity id
    ''</summary>
    Private mvarAttachedCavityID As String
    ''<summary>
    ''Normal vector of the text plane.
    ''</summary>
    Private mvarNormalVector As TextVector
    ''<summary>
    ''Depth used in laser or CNC programming
    ''</summary>
    Private mvarDepthOfCut As String

    ''' <summary>
    ''' This is a value type, so the NormalVector getter hands back a copy and a single
    ''' component cannot be changed through the property. Build a new TextVector and assign it
    ''' whole.
    ''' </summary>
    Public Structure TextVector
        Public X As Double
        Public Y As Double
        Public Z As Double
    End Structure

    Public Sub New()
        MyBase.New()
    End Sub

    Public Property DepthOfCut() As String
        Get
            DepthOfCut = mvarDepthOfCut
        End Get
        Set(ByVal vData As String)
            mvarDepthOfCut = vData
        End Set
    End Property

    Public Property Font() As String
        Get
            Font = mvarFont
        End Get
        Set(ByVal vData As String)
            mvarFont = vData
        End Set
    End Property

    Public Property TextHeight() As String
        Get
            TextHeight = mvarTextHeight
        End Get
        Set(ByVal vData As String)
            mvarTextHeight = vData
        End Set
    End Property

    Public Property Text() As String
        Get
            Text = mvarText
        End Get
        Set(ByVal vData As String)
            mvarText = vData
        End Set
    End Property

    Public Property OriginX() As String
        Get
            OriginX = mvarOriginX
        End Get
        Set(ByVal vData As String)
            mvarOriginX = vData
        End Set
    End Property

    Public Property OriginY() As String
        Get
            OriginY = mvarOriginY
        End Get
        Set(ByVal vData As String)
            mvarOriginY = vData
        End Set
    End Property

    Public Property OriginZ() As String
        Get
            OriginZ = mvarOriginZ
        End Get
        Set(ByVal vData As String)
            mvarOriginZ = vData
        End Set
    End Property

    Public Property Rotation() As String
        Get
            Rotation = mvarRotation
        End Get
        Set(ByVal vData As String)
            mvarRotation = vData
        End Set
    End Property

    Public Property AttachedCavityID() As String
        Get
            AttachedCavityID = mvarAttachedCavityID
        End Get
        Set(ByVal vData As String)
            mvarAttachedCavityID = vData
        End Set
    End Property

    ''' <summary>
    ''' Until set, this is (0, 0, 0), which gives the text plane no direction.
    ''' </summary>
    Public Property NormalVector() As TextVector
        Get
            NormalVector = mvarNormalVector
        End Get
        Set(ByVal vData As TextVector)
            mvarNormalVector = vData
        End Set
    End Property

End Class

Imports System
Imports System.Runtime.InteropServices
Imports System.Xml
Imports System.Xml.Serialization
Imports System.IO

<ComClass(ConnectionConfig.ClassId, ConnectionConfig.InterfaceId, ConnectionConfig.EventsId)>
Public Class ConnectionConfig

    ''' <summary>
    ''' These three GUIDs are the COM identities that the ComClass attribute gives to the class, its
    ''' interface and its events; once COM clients are registered against them, they must stay
    ''' fixed.
    ''' </summary>
    Public Const ClassId As String = "19D309C7-5A77-45EA-AD65-8C002896C55A"
    Public Const InterfaceId As String = "B676935F-F262-478E-B9D7-85AFE1DA6F95"
    Public Const EventsId As String = "7A8CCA1A-5F26-4696-BCB3-C50A91973E0A"

    ''' <summary>
    ''' This holds the whole set of connection types; the constructor fills it from the XML file,
    ''' and both the ConnectionLines property and SaveConnectionLineProperty work on this single
    ''' instance.
    ''' </summary>
    Private mvarConnLineProps As Connections
    Private mvarConnectionLineFile As String

    ''' <summary>
    ''' Building the object reads the settings file straight away, so every new instance holds a
    ''' fresh copy of the saved connection types.
    ''' </summary>
    Public Sub New()
        Dim mvarUtil As New CUtility

        ' The path is built once here, and all later reads and saves use it.
        mvarConnectionLineFile = mvarUtil.LocalSettingsPath & "\ConnectionLineProperty.xml"
        ReadConnectionLineProperty()

        mvarUtil = Nothing
    End Sub

    ''' <summary>
    ''' Only assigning a whole new Connections object saves to disk. Edits made through the returned
    ''' object, such as AddConnectionType or DeleteConnectionType, stay in memory until
    ''' SaveConnectionLineProperty is called.
    ''' </summary>
    Public Property ConnectionLines() As Connections
        Get
            Return mvarConnLineProps
        End Get
        Set(ByVal Value As Connections)
            mvarConnLineProps = Value
            SaveConnectionLineProperty()
        End Set
    End Property

    ''' <summary>
    ''' This returns the display names in stored array order, with one entry per connection type,
    ''' for filling a picker or list.
    ''' </summary>
    Public ReadOnly Property ConnectionLinesLst As String()
        Get
            Dim ConnectionTypes(mvarConnLineProps.ConnectionTypes.Length - 1) As String
            For i As Integer = 0 To mvarConnLineProps.ConnectionTypes.Length - 1
                ConnectionTypes(i) = mvarConnLineProps.ConnectionTypes(i).ConnectionTypeName
            Next
            Return ConnectionTypes
        End Get
    End Property

    ''' <summary>
    ''' Any failure, such as a missing file or XML that does not match the Connections shape, is
    ''' swallowed and replaced with an empty Connections whose ConnectionTypes array is empty.
    ''' </summary>
    Public Sub ReadConnectionLineProperty()

        'Create an XmlSerializer for the type of object      
        Dim x As New XmlSerializer(GetType(Connections))

        'To read the file, create a FileStream.      
        Dim fileName As String = mvarConnectionLineFile
        Dim fs As StreamReader = Nothing
        Try
            fs = New StreamReader(fileName)

            'Call the Deserialize method and cast to the object type.      
            mvarConnLineProps = CType(x.Deserialize(fs), Connections)
            fs.Close()
            x = Nothing
            fs = Nothing
        Catch ex As Exception
            If fs IsNot Nothing Then fs.Close()
            mvarConnLineProps = New Connections
            mvarConnLineProps.ConnectionTypes = New ConnectionType() {}
        End Try
    End Sub

    ''' <summary>
    ''' The file is overwritten in full with the current in-memory set. Unlike the read, write
    ''' errors are not caught and pass up to the caller.
    ''' </summary>
    Public Sub SaveConnectionLineProperty()


        'Finally, to write to the file, create another Filestream. 
        'The Serialize method also requires a TextWriter.     
        Dim fileName As String = mvarConnectionLineFile
        'Create an XmlSerializer for the object type.      
        Dim x As New XmlSerializer(GetType(Connections))
        Dim ts As New StreamWriter(fileName)

        'Serialize the object and write it to the file.      
        Try
            x.Serialize(ts, mvarConnLineProps)
        Finally
            ts.Close()
        End Try
        ts = Nothing
    End Sub

    ''' <summary>
    ''' This extracts one byte from a packed 24-bit colour. Num 1 gives the lowest byte, 2 the
    ''' middle byte and 3 the highest. For example, 1193046 (hex 123456) with Num 2 gives 1193046 \
    ''' 256 = 4660, and 4660 And 255 = 52 (hex 34).
    ''' </summary>
    Private Shared Function GetRGB(ByRef RGBVal As Integer, ByRef Num As Short) As Integer
        If Num > 0 And Num < 4 And RGBVal > -1 And RGBVal < 16777216 Then
            GetRGB = ((RGBVal \ (256 ^ (Num - 1))) And 255)
        Else
            ' A value outside the 24-bit range, a negative one included, is brought into it, so
            ' only its low 24 bits count.
            GetRGB = GetRGB((((RGBVal Mod 16777216) + 16777216) Mod 16777216), Num)
        End If
    End Function

    ''' <summary>
    ''' This is the XML root object that is serialized to the settings file, and it owns the array
    ''' of connection types.
    ''' </summary>
    <Serializable(), System.CodeDom.Compiler.GeneratedCode("xsd", "2.0.50727.42"), XmlType(AnonymousType:=True), ComClass(Connections.ClassId, Connections.InterfaceId, Connections.EventsId)>
    Public Class Connections

        Public Const ClassId As String = "035268E1-F2FA-4A6D-A7CE-70FD1EA1F08A"
        Public Const InterfaceId As String = "A70DD193-3DFD-4E2B-BB34-4C42B3E5D7B9"
        Public Const EventsId As String = "C146E329-9080-46FB-A2BD-8BDC0208218F"

        Private mvrConnectionTypes() As ConnectionType

        ''' <summary>
        ''' Each ConnectionType is written as one element inside an unqualified ConnectionTypes
        ''' array element.
        ''' </summary>
        <XmlArray(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified), System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=False)> _
        Public Property ConnectionTypes() As ConnectionType()
            Get
                Return mvrConnectionTypes
            End Get
            Set(ByVal value As ConnectionType())
                mvrConnectionTypes = value
            End Set
        End Property

        ''' <summary>
        ''' This is the default indexer. Its match on InternalName is case-sensitive, unlike
        ''' ConnectionExists and the Get lookups below. It returns the first match, so a later
        ''' duplicate name is never reached, and it returns Nothing when no entry matches.
        ''' </summary>
        Default Public ReadOnly Property ConnectionType(ByVal InternalName As String) As ConnectionType
            Get
                Dim i As Integer
                With Me
                    For i = 0 To .mvrConnectionTypes.Length - 1
                        If .mvrConnectionTypes(i).InternalName = InternalName Then
                            Return .mvrConnectionTypes(i)
                        End If
                    Next
                    Return Nothing
                End With
            End Get
        End Property

        ''' <summary>
        ''' The comparison is case-insensitive, so "tank" finds an entry stored as "Tank".
        ''' </summary>
        Public ReadOnly Property ConnectionExists(ByVal InternalName As String) As Boolean
            Get
                Dim i As Integer
                With Me
                    For i = 0 To .mvrConnectionTypes.Length - 1
                        If .mvrConnectionTypes(i).InternalName.ToUpper = InternalName.ToUpper Then
                            Return True
                        End If
                    Next
                    Return False
                End With
            End Get
        End Property

        Public ReadOnly Property GetConnectionType(ByVal InternalName As String) As String
            Get
                Dim i As Integer
                With Me
                    For i = 0 To .mvrConnectionTypes.Length - 1
                        If .mvrConnectionTypes(i).InternalName.ToUpper = InternalName.ToUpper Then
                            Return .mvrConnectionTypes(i).ConnectionType
                        End If
                    Next
                    Return String.Empty
                End With
            End Get
        End Property

        ''' <summary>
        ''' When no entry matches, this returns 0, which differs from the default ApplicationID of 1
        ''' that a new ConnectionType gets.
        ''' </summary>
        Public ReadOnly Property GetApplicationType(ByVal InternalName As String) As Integer
            Get
                Dim i As Integer
                With Me
                    For i = 0 To .mvrConnectionTypes.Length - 1
                        If .mvrConnectionTypes(i).InternalName.ToUpper = InternalName.ToUpper Then
                            Return .mvrConnectionTypes(i).ApplicationID
                        End If
                    Next
                    Return 0
                End With
            End Get
        End Property

        Public ReadOnly Property Count() As Integer
            Get
                With Me
                    Return .mvrConnectionTypes.Length
                End With
            End Get
        End Property

        ''' <summary>
        ''' This looks up by the user-facing display name with a case-sensitive match and returns
        ''' Nothing when there is none.
        ''' </summary>
        Public ReadOnly Property ConnectionTypeByDisplayName(ByVal ConnectionTypeName As String) As ConnectionType
            Get
                Dim i As Integer
                For i = 0 To mvrConnectionTypes.Length - 1
                    If mvrConnectionTypes(i).ConnectionTypeName = ConnectionTypeName Then
                        Return mvrConnectionTypes(i)
                    End If
                Next

                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' This maps a display name back to its internal name, with the same case-sensitive
        ''' first-match rule as ConnectionTypeByDisplayName.
        ''' </summary>
        Public ReadOnly Property InternalNameByName(ByVal ConnectionName As String) As String
            Get
                Dim i As Integer
                For i = 0 To mvrConnectionTypes.Length - 1
                    If mvrConnectionTypes(i).ConnectionTypeName = ConnectionName Then
                        Return mvrConnectionTypes(i).InternalName
                    End If
                Next
                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' The array grows by one and the new entry is appended at the end. There is no check for
        ''' an existing InternalName, so duplicates can be added.
        ''' </summary>
        Public Sub AddConnectionType(ByVal Connection As ConnectionType)
            Dim i As Integer = mvrConnectionTypes.Length
            ReDim Preserve mvrConnectionTypes(i)
            mvrConnectionTypes(i) = Connection
        End Sub

        ''' <summary>
        ''' This copies every entry whose InternalName differs (case-sensitive) into a new array, so
        ''' all entries with that name are removed together.
        ''' </summary>
        Public Sub DeleteConnectionType(ByVal internalName As String)
            Dim i As Integer
            Dim j As Integer = 0
            Dim newConnectionTypes() As ConnectionType = Nothing

            For i = 0 To mvrConnectionTypes.Length - 1
                If mvrConnectionTypes(i).InternalName <> internalName Then
                    ReDim Preserve newConnectionTypes(j)
                    newConnectionTypes(j) = mvrConnectionTypes(i)
                    j += 1
                End If
            Next

            ' If no entry would remain, the original array is kept. For example, deleting the only
            ' entry leaves the set unchanged rather than empty.
            If newConnectionTypes IsNot Nothing AndAlso newConnectionTypes.Length > 0 Then
                mvrConnectionTypes = newConnectionTypes
            End If
        End Sub
    End Class

    <ComClass(ConnectionType.ClassId, ConnectionType.InterfaceId, ConnectionType.EventsId)>
    Public Class ConnectionType

        Public Const ClassId As String = "BB019214-F5A7-4368-8BED-3B85429D825E"
        Public Const InterfaceId As String = "4194DAA4-7074-4A08-95DB-4227C173A93B"
        Public Const EventsId As String = "2FDE801D-1208-400D-9CD2-371A8898893A"

        ''' <summary>
        ''' These initial values are what a newly created type starts with, and they are also what a
        ''' deserialized type keeps for any element missing from its XML.
        ''' </summary>
        Private mvarConnectionTypename As String = String.Empty
        Private mvarConnectionType As String = "Pressure"
        Private mvarLayer As String = "0"
        ''' <summary>
        ''' The colour is stored as text: either "ByLayer", "ByBlock" or a number that the LineColor
        ''' getter decodes as a packed RGB value.
        ''' </summary>
        Private mvrLineColor As String = "255"
        Private mvarConnLinePattern As String = "ByLayer"
        Private mvarInternalName As String = String.Empty
        Private mvrLineWeight As String = "0.2"
        Private mvrLineTypeScale As String = 1
        Private mvrAppId As Integer = 1
        Private mvrIsISOChecked As Boolean = True
        Private mvrPhysicalConnectionType As String = "Pipe"

        Public Property ConnectionTypeName() As String
            Get
                Return mvarConnectionTypename
            End Get
            Set(ByVal value As String)
                mvarConnectionTypename = value
            End Set
        End Property

        Public Property ConnectionType() As String
            Get
                Return mvarConnectionType
            End Get
            Set(ByVal value As String)
                mvarConnectionType = value
            End Set
        End Property

        Public Property Layer() As String
            Get
                Return mvarLayer
            End Get
            Set(ByVal value As String)
                mvarLayer = value
            End Set
        End Property

        ''' <summary>
        ''' The getter returns a CAD colour index. ByLayer (in any letter case) gives 256 and ByBlock
        ''' gives 0. Otherwise the stored number is split into three bytes, with byte 1 taken as red,
        ''' and AutoCAD's Color.FromRgb picks the matching index.
        ''' </summary>
        Public Property LineColor() As Integer
            Get
                Dim R As Byte
                Dim G As Byte
                Dim B As Byte
                If mvrLineColor.ToUpper = "BYLAYER" Then
                    Return 256
                ElseIf mvrLineColor.ToUpper = "BYBLOCK" Then
                    Return 0
                Else
                    R = GetRGB(mvrLineColor, 1)
                    G = GetRGB(mvrLineColor, 2)
                    B = GetRGB(mvrLineColor, 3)

                    Return Autodesk.AutoCAD.Colors.Color.FromRgb(R, G, B).ColorIndex
                End If
            End Get
            Set(ByVal value As Integer)
                ' The setter stores the given number as text, and the getter will later read that
                ' text back as a packed RGB value.
                mvrLineColor = value
            End Set
        End Property

        ''' <summary>
        ''' This is the raw stored colour text, without any conversion in either direction.
        ''' </summary>
        Public Property ConnectionLineColor() As String
            Get
                Return mvrLineColor
            End Get
            Set(ByVal value As String)
                mvrLineColor = value
            End Set
        End Property

        Public Property LinePattern() As String
            Get
                ' Every read passes the pattern name to CUtility.CheckNLoadLineType before
                ' returning it.
                CUtility.CheckNLoadLineType(mvarConnLinePattern)
                Return mvarConnLinePattern
            End Get
            Set(ByVal value As String)
                mvarConnLinePattern = value
            End Set
        End Property

        Public Property LineWeight() As String
            Get
                Return mvrLineWeight
            End Get
            Set(ByVal value As String)
                mvrLineWeight = value
            End Set
        End Property

        Public Property LineTypeScale() As String
            Get
                Return mvrLineTypeScale
            End Get
            Set(ByVal value As String)
                mvrLineTypeScale = value
            End Set
        End Property

        Public Property ApplicationID() As Integer
            Get
                Return mvrAppId
            End Get
            Set(ByVal value As Integer)
                mvrAppId = value
            End Set
        End Property

        Public Property InternalName() As String
            Get
                Return mvarInternalName
            End Get
            Set(ByVal value As String)
                mvarInternalName = value
            End Set
        End Property

        Public Property PhysicalConnectionType() As String
            Get
                Return mvrPhysicalConnectionType
            End Get
            Set(ByVal value As String)
                mvrPhysicalConnectionType = value
            End Set
        End Property

        ''' <summary>
        ''' Only the internal names Pressure, Tank, Pilot, Drain, Suction and Working (in any letter
        ''' case) can carry a True flag; every other type always reads False.
        ''' </summary>
        Public Property IsISOChecked() As Boolean
            Get
                If Me.InternalName.ToUpper = "PRESSURE" Or Me.InternalName.ToUpper = "TANK" Or _
                    Me.InternalName.ToUpper = "PILOT" Or Me.InternalName.ToUpper = "DRAIN" Or _
                    Me.InternalName.ToUpper = "SUCTION" Or Me.InternalName.ToUpper = "WORKING" Then
                    Return mvrIsISOChecked
                Else
                    Return False
                End If
            End Get
            Set(ByVal value As Boolean)
                ' The setter also checks InternalName, so InternalName must already be set. If the
                ' flag is assigned first, while InternalName is still empty, False is stored no
                ' matter what value was passed.
                If Me.InternalName.ToUpper = "PRESSURE" Or Me.InternalName.ToUpper = "TANK" Or _
                    Me.InternalName.ToUpper = "PILOT" Or Me.InternalName.ToUpper = "DRAIN" Or _
                    Me.InternalName.ToUpper = "SUCTION" Or Me.InternalName.ToUpper = "WORKING" Then
                    mvrIsISOChecked = value
                Else
                    mvrIsISOChecked = False
                End If
            End Set
        End Property
    End Class

End Class

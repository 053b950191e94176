Imports System.IO
Imports System.Xml.Serialization
''' <summary>
''' COM-visible holder that keeps one Connections list together with the XML file path it is loaded
''' from and saved back to, so callers work on the in-memory list and persist it through this
''' object.
''' </summary>
<ComClass(ConnectionConfig.ClassId, ConnectionConfig.InterfaceId, ConnectionConfig.EventsId)> _
Public Class ConnectionConfig
#Region "COM GUIDs"
    Public Const ClassId As String = "19D309C7-5A77-45EA-AD65-8C002896C55A"
    Public Const InterfaceId As String = "B676935F-F262-478E-B9D7-85AFE1DA6F95"
    Public Const EventsId As String = "7A8CCA1A-5F26-4696-BCB3-C50A91973E0A"
#End Region
#Region "Fields"
    ''' <summary>
    ''' The whole connection-line list; a read replaces it, and assigning ConnectionLines replaces
    ''' it and writes the file at once.
    ''' </summary>
    Private mvarConnLineProps As Connections
    ''' <summary>
    ''' File path given to the constructor; both ReadConnectionLineProperty and
    ''' SaveConnectionLineProperty use it, so they always target the same file.
    ''' </summary>
    Private mvarConnectionLineFile As String
#End Region
#Region "Constructor"
    ''' <summary>
    ''' The path is stored before the read, because ReadConnectionLineProperty takes its path from
    ''' the field; the list is therefore loaded as soon as the object exists.
    ''' </summary>
    Public Sub New(ByVal oPath As String)
        mvarConnectionLineFile = oPath
        Me.ReadConnectionLineProperty()
    End Sub
#End Region
#Region "Properties"
    ''' <summary>
    ''' The setter saves straight to disk, so each assignment rewrites the file, and any error from
    ''' the write reaches the caller.
    ''' </summary>
    Public Property ConnectionLines() As Connections
        Get
            Return mvarConnLineProps
        End Get
        Set(ByVal Value As Connections)
            mvarConnLineProps = Value
            Me.SaveConnectionLineProperty()
        End Set
    End Property
    Public ReadOnly Property ConnectionLinesLst() As String()
        Get
            Dim arrMainLines(mvarConnLineProps.ConnectionTypes.Length - 1) As String
            For I As Integer = 0 To mvarConnLineProps.ConnectionTypes.Length - 1
                arrMainLines(I) = mvarConnLineProps.ConnectionTypes(I).ConnectionTypeName
            Next
            Return arrMainLines
        End Get
    End Property
#End Region
#Region "Methods"
    ''' <summary>
    ''' Any failure while opening or parsing the file ends in the Catch, so the caller never sees a
    ''' read error.
    ''' </summary>
    Public Sub ReadConnectionLineProperty()
        Dim ConfigSerializer As New XmlSerializer(GetType(Connections))
        Dim ConfigPath As String = mvarConnectionLineFile
        Dim ConfigReader As StreamReader = Nothing
        Try
            ConfigReader = New StreamReader(ConfigPath)
            mvarConnLineProps = ConfigSerializer.Deserialize(ConfigReader)
            ConfigReader.Close()
            ConfigSerializer = Nothing
            ConfigReader = Nothing
        Catch Ex As Exception
            If ConfigReader IsNot Nothing Then ConfigReader.Close()
            ' Fallback is a new, empty Connections whose ConnectionTypes array is empty.
            mvarConnLineProps = New Connections
            mvarConnLineProps.ConnectionTypes = New ConnectionType() {}
        End Try
    End Sub
    ''' <summary>
    ''' The StreamWriter creates or overwrites the file, so the XML always holds only the current
    ''' list; unlike the read, errors here are not caught.
    ''' </summary>
    Public Sub SaveConnectionLineProperty()
        Dim ConfigPath As String = mvarConnectionLineFile
        Dim ConfigSerializer As New XmlSerializer(GetType(Connections))
        Dim ConfigWriter As New StreamWriter(ConfigPath)

        ConfigSerializer.Serialize(ConfigWriter, mvarConnLineProps)
        ConfigWriter.Close()
        ConfigSerializer = Nothing
        ConfigWriter = Nothing
    End Sub
    ''' <summary>
    ''' For RGBVal in 0..16777215 and Num 1 to 3, returns byte Num counted from the low end, e.g.
    ''' RGBVal 1193046 with Num 2 gives 1193046 \ 256 = 4660, and 4660 And 255 = 52.
    ''' </summary>
    Private Shared Function GetRGB(ByRef RGBVal As Integer, ByRef Num As Short) As Integer
        If Num > 0 And Num < 4 And RGBVal > -1 And RGBVal < 16777216 Then
            GetRGB = (RGBVal \ 256 ^ (Num - 1)) And 255
        Else
            ' Any other input is retried with only the low 24 bits of RGBVal.
            GetRGB = GetRGB(((RGBVal Mod 16777216) + 16777216) Mod 16777216, Num)
        End If
    End Function
#End Region
#Region "Nested classes"
    ''' <summary>
    ''' XML root for the list of connection types; its only state is the array below, and every
    ''' lookup scans it from the start and returns the first match.
    ''' </summary>
    <Serializable(), System.CodeDom.Compiler.GeneratedCode("xsd", "2.0.50727.42"), XmlType(AnonymousType:=True), ComClass(Connections.ClassId, Connections.InterfaceId, Connections.EventsId)> Public Class Connections
#Region "COM GUIDs"
        Public Const ClassId As String = "035268E1-F2FA-4A6D-A7CE-70FD1EA1F08A"
        Public Const InterfaceId As String = "A70DD193-3DFD-4E2B-BB34-4C42B3E5D7B9"
        Public Const EventsId As String = "C146E329-9080-46FB-A2BD-8BDC0208218F"
#End Region
#Region "Fields"
        Private mvrConnectionTypes() As ConnectionType
#End Region
#Region "Constructor"
        Public Sub New()

        End Sub
#End Region
#Region "Properties"
        ''' <summary>
        ''' Serialized as an unqualified array element; entries keep their file order.
        ''' </summary>
        <Xml.Serialization.XmlArray(Form:=Xml.Schema.XmlSchemaForm.Unqualified)>
        <Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=False)>
        Public Property ConnectionTypes() As ConnectionType()
            Get
                Return mvrConnectionTypes
            End Get
            Set(ByVal Value As ConnectionType())
                mvrConnectionTypes = Value
            End Set
        End Property
        ''' <summary>
        ''' Match on InternalName is exact and case-sensitive; returns Nothing when no entry
        ''' matches.
        ''' </summary>
        Public ReadOnly Property ConnectionType(ByVal InternalName As String) As ConnectionType
            Get
                For J As Integer = 0 To (mvrConnectionTypes.Length - 1)
                    If mvrConnectionTypes(J).InternalName = InternalName Then
                        Return mvrConnectionTypes(J)
                    End If
                Next
                Return Nothing
            End Get
        End Property
        ''' <summary>
        ''' Unlike the lookup above, this compares InternalName without regard to case and returns
        ''' that entry's ConnectionType string.
        ''' </summary>
        Public ReadOnly Property GetConnectionType(ByVal InternalName As String) As String
            Get
                For J As Integer = 0 To (mvrConnectionTypes.Length - 1)
                    If mvrConnectionTypes(J).InternalName.ToUpper = InternalName.ToUpper Then
                        Return mvrConnectionTypes(J).ConnectionType
                    End If
                Next
                Return False
            End Get
        End Property
        ''' <summary>
        ''' Uses the same case-insensitive InternalName test as GetConnectionType, so both agree on
        ''' which names exist.
        ''' </summary>
        Public ReadOnly Property ConnectionExists(ByVal InternalName As String) As Boolean
            Get
                For J As Integer = 0 To (mvrConnectionTypes.Length - 1)
                    If mvrConnectionTypes(J).InternalName.ToUpper = InternalName.ToUpper Then
                        Return True
                    End If
                Next
                Return False
            End Get
        End Property
        ''' <summary>
        ''' Matches on the display name, ConnectionTypeName, exactly and with case.
        ''' </summary>
        Public ReadOnly Property ConnectionTypeByDisplayName(ByVal ConnectionTypeName As String) As ConnectionType
            Get
                For J As Integer = 0 To (mvrConnectionTypes.Length - 1)
                    If mvrConnectionTypes(J).ConnectionTypeName = ConnectionTypeName Then
                        Return mvrConnectionTypes(J)
                    End If
                Next
                Return Nothing
            End Get
        End Property
#End Region
    End Class
    ''' <summary>
    ''' One connection-line format; defaults below apply to a new entry and to any value absent from
    ''' the XML.
    ''' </summary>
    <ComClass(ConnectionType.ClassId, ConnectionType.InterfaceId, ConnectionType.EventsId)> Public Class ConnectionType
#Region "COM GUIDs"
        Public Const ClassId As String = "BB019214-F5A7-4368-8BED-3B85429D825E"
        Public Const InterfaceId As String = "4194DAA4-7074-4A08-95DB-4227C173A93B"
        Public Const EventsId As String = "2FDE801D-1208-400D-9CD2-371A8898893A"
#End Region
#Region "Fields"
        Private mvarConnectionTypename As String = String.Empty
        Private mvarConnectionType As String = "Pressure"
        Private mvarLayer As String = "0"
        Private mvrLineColor As String = "255"
        Private mvarConnLinePattern As String = "ByLayer"
        Private mvarInternalName As String = String.Empty
        ''' <summary>
        ''' Weight and scale are numbers kept as strings, so they are written to the XML as text.
        ''' </summary>
        Private mvrLineWeight As String = 0.2
        Private mvrLineTypeScale As String = 1
        Private mvrAppId As Integer = 1
        Private mvrIsISOChecked As Boolean = True
#End Region
#Region "Properties"
        Public Property ConnectionTypeName() As String
            Get
                Return mvarConnectionTypename
            End Get
            Set(ByVal Value As String)
                mvarConnectionTypename = Value
            End Set
        End Property
        Public Property ConnectionType() As String
            Get
                Return mvarConnectionType
            End Get
            Set(ByVal Value As String)
                mvarConnectionType = Value
            End Set
        End Property
        Public Property Layer() As String
            Get
                Return mvarLayer
            End Get
            Set(ByVal Value As String)
                mvarLayer = Value
            End Set
        End Property
        Public Property ConnectionLineColor() As String
            Get
                Return mvrLineColor
            End Get
            Set(ByVal Value As String)
                mvrLineColor = Value
            End Set
        End Property
        Public Property LinePattern() As String
            Get
                Return mvarConnLinePattern
            End Get
            Set(ByVal Value As String)
                mvarConnLinePattern = Value
            End Set
        End Property
        Public Property LineWeight() As String
            Get
                Return mvrLineWeight
            End Get
            Set(ByVal Value As String)
                mvrLineWeight = Value
            End Set
        End Property
        Public Property LineTypeScale() As String
            Get
                Return mvrLineTypeScale
            End Get
            Set(ByVal Value As String)
                mvrLineTypeScale = Value
            End Set
        End Property
        Public Property ApplicationID() As Integer
            Get
                Return mvrAppId
            End Get
            Set(ByVal Value As Integer)
                mvrAppId = Value
            End Set
        End Property
        Public Property InternalName() As String
            Get
                Return mvarInternalName
            End Get
            Set(ByVal Value As String)
                mvarInternalName = Value
            End Set
        End Property
        ''' <summary>
        ''' Only the six internal names tested here, in any case, can report True; for every other
        ''' name, including the empty default, the getter returns False even though the field starts
        ''' True.
        ''' </summary>
        Public Property IsISOChecked() As Boolean
            Get
                If InternalName.ToUpper = "PRESSURE" Or InternalName.ToUpper = "TANK" _
                Or InternalName.ToUpper = "PILOT" Or InternalName.ToUpper = "DRAIN" _
                Or InternalName.ToUpper = "SUCTION" Or InternalName.ToUpper = "WORKING" Then
                    Return mvrIsISOChecked
                Else
                    Return False
                End If
            End Get
            Set(ByVal value As Boolean)
                ' The setter consults InternalName, so InternalName must be set before this
                ' property; the declaration order above writes InternalName first in XML saved by
                ' SaveConnectionLineProperty, which keeps that order on reading.
                If InternalName.ToUpper = "PRESSURE" Or InternalName.ToUpper = "TANK" _
                Or InternalName.ToUpper = "PILOT" Or InternalName.ToUpper = "DRAIN" _
                Or InternalName.ToUpper = "SUCTION" Or InternalName.ToUpper = "WORKING" Then
                    mvrIsISOChecked = value
                Else
                    mvrIsISOChecked = False
                End If

            End Set
        End Property
#End Region
    End Class
#End Region
End Class

Imports System.Runtime.InteropServices
Imports System.Xml
Imports System.Xml.Serialization
Imports System.IO
Imports Autodesk.AutoCAD.Colors
Imports System.Reflection


''' <summary>
''' Reads the Connection.xml to get properties of predefined connectiontypes
''' </summary>
<ComClass("96305E7C-0D55-4937-BA4B-C7CF1D5DFD37", _
            "1D4BE555-0E7D-4507-9F23-8633FD87F27C", _
            "D39980F6-ACE7-4654-A098-58957FA11D19")> _
Public Class ConnectionConfig

    ''' <summary>
    ''' COM identifiers that repeat the GUIDs in the ComClass attribute above; if either set
    ''' changes, change the other to match.
    ''' </summary>
    Public Const ClassId As String = "96305E7C-0D55-4937-BA4B-C7CF1D5DFD37"
    Public Const InterfaceId As String = "1D4BE555-0E7D-4507-9F23-8633FD87F27C"
    Public Const EventsId As String = "D39980F6-ACE7-4654-A098-58957FA11D19"

    ''' <summary>
    ''' The one in-memory list that every read, lookup and save in this class works on; the loaders
    ''' replace it as a whole rather than merging into it.
    ''' </summary>
    Private mvarConnLineProps As Connections
    ''' <summary>
    ''' Full path of the per-user XML file; the constructor sets it once, and both loading and
    ''' saving use it.
    ''' </summary>
    Private mvarConnectionLineFile As String

    ''' <summary>
    ''' Builds the settings path and loads the list straight away, so a new instance can be queried
    ''' at once; when the file can't be read, the list comes from the built-in defaults.
    ''' </summary>
    Public Sub New()
        ' When AppLocalSettingsPath is empty, the folder comes from a CUtility instance instead;
        ' either way the same file name is appended.
        If AppLocalSettingsPath = String.Empty Then
            Dim localUtility As New CUtility
            mvarConnectionLineFile = localUtility.LocalSettingsPath + "\ConnectionLineProperty.xml"
            localUtility = Nothing
        Else
            mvarConnectionLineFile = AppLocalSettingsPath + "\ConnectionLineProperty.xml"
        End If
        ReadConnectionLineProperty()
    End Sub

    ''' <summary>
    ''' read the configuration and return an array of connection types available for the current prj
    ''' </summary>
    ''' <value></value>
    ''' <returns>the list of connection types</returns>
    ''' <remarks></remarks>
    Public Property ConnectionLines() As Connections
        Get
            ' Returns the live object, so edits made through it change this instance but reach the
            ' file only when SaveConnectionLineProperty runs.
            Return mvarConnLineProps
        End Get
        Set(ByVal value As Connections)
            ' Assigning a whole new list writes it to disk at once; if the write fails, the error
            ' reaches the caller and the new list is already held in memory.
            mvarConnLineProps = value
            SaveConnectionLineProperty()
        End Set
    End Property

    ''' <summary>
    ''' Settings list of connection-types (eg. suction, pressure, ...)
    ''' </summary>
    ''' <value></value>
    ''' <returns>array</returns>
    ''' <remarks>useful to fill comboboxes using a simple data type</remarks>
    Public ReadOnly Property ConnectionLinesLst() As String()
        Get
            ' Builds a plain array of display names in list order, e.g. types named Pressure and
            ' Tank give {"Pressure", "Tank"}; ConnectionTypes must hold an array, because its
            ' Length is read here.
            Dim lst(mvarConnLineProps.ConnectionTypes.Length - 1) As String

            For cnt As Integer = 0 To mvarConnLineProps.ConnectionTypes.Length - 1

                lst(cnt) = mvarConnLineProps.ConnectionTypes(cnt).ConnectionTypeName

            Next

            Return lst
        End Get
    End Property

    ''' <summary>
    ''' Loads the defaults from the assembly's manifest resources, choosing the Italian copy when
    ''' the current culture is exactly it-IT and the English one for every other culture.
    ''' </summary>
    Public Sub ReadDefaultConnectionLineProperty()

        Dim serial As New System.Xml.Serialization.XmlSerializer(GetType(Connections))

        Dim sourceStream As System.IO.Stream

        Try
            Dim resm As New VestLocalization.ResManager
            If resm.GetCurrentCulture.ToString = "it-IT" Then
                ' Resource names are case-sensitive and include the root namespace; if a name
                ' doesn't match, GetManifestResourceStream returns Nothing and the Deserialize
                ' call below fails into the Catch.
                sourceStream = System.Reflection.Assembly.GetExecutingAssembly.GetManifestResourceStream("HyDrawCAD2024_Utility.ConnectionLineProperty_IT.xml")
            Else
                sourceStream = System.Reflection.Assembly.GetExecutingAssembly.GetManifestResourceStream("HyDrawCAD2024_Utility.ConnectionLineProperty.xml")
            End If

            resm = Nothing
            mvarConnLineProps = CType(serial.Deserialize(sourceStream), Connections)
            sourceStream.Close()
            serial = Nothing
            sourceStream = Nothing
        Catch ex As Exception

            ' On any failure the list becomes an empty Connections whose ConnectionTypes array is
            ' not set.
            mvarConnLineProps = New Connections
        End Try
    End Sub

    ''' <summary>
    ''' Loads the per-user file; a missing, locked or malformed file falls back to the defaults kept
    ''' as strings in My.Resources, not to the manifest streams that
    ''' ReadDefaultConnectionLineProperty reads.
    ''' </summary>
    Public Sub ReadConnectionLineProperty()

        Dim serial As New System.Xml.Serialization.XmlSerializer(GetType(Connections))
        Dim filename As String = mvarConnectionLineFile
        Dim stream As System.IO.StreamReader

        Try
            stream = New System.IO.StreamReader(filename)
            mvarConnLineProps = CType(serial.Deserialize(stream), Connections)
        Catch ex As Exception
            ' This can run while the reader is still open; the Finally block closes it afterwards.
            ReadDefaultConnectionPropertyXML()
        Finally
            ' The reader is Nothing when the StreamReader constructor itself failed, for example
            ' because the file doesn't exist yet.
            If stream IsNot Nothing Then
                stream.Close()
            End If

            serial = Nothing
            stream = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Same defaults as the manifest loader, but read from resource strings: the text is encoded as
    ''' UTF-8 bytes and wrapped in a MemoryStream so the serializer can read it as a stream.
    ''' </summary>
    Private Sub ReadDefaultConnectionPropertyXML()

        Dim serial As New System.Xml.Serialization.XmlSerializer(GetType(Connections))
        ' Reset first, so that a failure in the Try leaves an empty list rather than whatever was
        ' loaded before.
        mvarConnLineProps = New Connections
        Dim sourceStream As System.IO.StreamReader
        Dim resm As New VestLocalization.ResManager

        Try
            Dim UTF8Array() As Byte
            ' The culture test matches ReadDefaultConnectionLineProperty: only it-IT selects the
            ' Italian text.
            If resm.GetCurrentCulture.ToString = "it-IT" Then
                UTF8Array = System.Text.Encoding.UTF8.GetBytes(My.Resources.ConnectionLineProperty_IT)
            Else
                UTF8Array = System.Text.Encoding.UTF8.GetBytes(My.Resources.ConnectionLineProperty)
            End If

            Dim ms As New System.IO.MemoryStream(UTF8Array)
            sourceStream = New System.IO.StreamReader(ms)
            mvarConnLineProps = CType(serial.Deserialize(sourceStream), Connections)

        Catch ex As Exception
            mvarConnLineProps = New Connections
        Finally
            If sourceStream IsNot Nothing Then
                sourceStream.Close()
            End If

            serial = Nothing
            sourceStream = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Overwrites the settings file with the current list, or creates it if absent; there is no
    ''' Try, so IO and serialization errors reach the caller.
    ''' </summary>
    Public Sub SaveConnectionLineProperty()

        Dim filename As String = mvarConnectionLineFile
        Dim serial As New System.Xml.Serialization.XmlSerializer(GetType(Connections))
        Dim stream As New System.IO.StreamWriter(filename)
        serial.Serialize(stream, mvarConnLineProps)
        stream.Close()
        serial = Nothing
        stream = Nothing

    End Sub

    ''' <summary>
    ''' Takes one byte out of a packed colour integer: Num 1 is the lowest byte, 2 the middle and 3
    ''' the highest. For 65280, Num 2 gives 65280 \ 256 = 255, And 255 = 255, while Num 1 gives 0.
    ''' </summary>
    Private Shared Function GetRGB(ByRef RGBVal As Integer, ByRef Num As Short) As Integer
        If Num > 0 And Num < 4 And RGBVal > -1 And RGBVal < 16777216 Then
            ' ^ yields a Double and \ then divides as whole numbers; And binds after \, so the
            ' mask applies to the quotient.
            GetRGB = RGBVal \ (256 ^ (Num - 1)) And 255
        Else
            ' Values of 16777216 or more, or below 0, keep their low 24 bits and are tried again,
            ' e.g. 16777471 becomes 255.
            GetRGB = GetRGB(((RGBVal Mod 16777216) + 16777216) Mod 16777216, Num)
        End If
    End Function

    ''' <summary>
    ''' Maps known display names, English or Italian and case-insensitively, to fixed internal keys,
    ''' e.g. "Serbatoio" or "reservoir" give "Tank" and "Controllo" gives "Pilot".
    ''' </summary>
    Private Shared Function GetInternalNameIfBlank(ByVal Name As String) As String
        If Name.ToUpperInvariant.Equals("Reservoir".ToUpperInvariant) Or Name.ToUpperInvariant.Equals("Serbatoio".ToUpperInvariant) Then
            Return "Tank"
        ElseIf Name.ToUpperInvariant.Equals("Pressure".ToUpperInvariant) Or Name.ToUpperInvariant.Equals("Pressione".ToUpperInvariant) Then
            Return "Pressure"
        ElseIf Name.ToUpperInvariant.Equals("Control".ToUpperInvariant) Or Name.ToUpperInvariant.Equals("Controllo".ToUpperInvariant) Then
            Return "Pilot"
        ElseIf Name.ToUpperInvariant.Equals("Drenaggio".ToUpperInvariant) Or Name.ToUpper.Equals("Drain".ToUpperInvariant) Then
            Return "Drain"
        ElseIf Name.ToUpperInvariant.Equals("Suction".ToUpperInvariant) Or Name.ToUpperInvariant.Equals("Aspirazione".ToUpperInvariant) Then
            Return "Suction"
        ElseIf Name.ToUpperInvariant.Equals("Working".ToUpperInvariant) Or Name.ToUpperInvariant.Equals("Lavoro".ToUpperInvariant) Then
            Return "Working"
        Else
            ' Unknown names, including an empty one, pass through unchanged, so a custom type with
            ' no InternalName is keyed by its display name.
            Return Name
        End If
    End Function

    ''' <summary>
    ''' Root object of the XML file: it holds the array of connection types and the lookups that the
    ''' rest of the add-in uses.
    ''' </summary>
    <Serializable()> _
    <System.CodeDom.Compiler.GeneratedCode("xsd", "2.0.50727.42")> _
    <System.Xml.Serialization.XmlType(AnonymousType:=True)> _
    <ComClass("A0161F9D-F464-4CF0-B8A1-DF3DC0DFB9A7", _
                "169A977C-96FA-45D7-AE08-772F006E6F9F", _
                "D81E9271-0F9F-4D20-B1A2-B1F0D04A0181")> _
    Public Class Connections

        Public Const ClassId As String = "A0161F9D-F464-4CF0-B8A1-DF3DC0DFB9A7"
        Public Const InterfaceId As String = "169A977C-96FA-45D7-AE08-772F006E6F9F"
        Public Const EventsId As String = "D81E9271-0F9F-4D20-B1A2-B1F0D04A0181"

        ''' <summary>
        ''' Stays Nothing until the serializer or ConnectionTypes sets it; every member below reads
        ''' its Length, so it must be set first.
        ''' </summary>
        Private mvrConnectionTypes() As ConnectionType

        ''' <summary> 
        ''' Serbatoi, pressioni, componenti, etc... 
        ''' </summary> 
        <System.Xml.Serialization.XmlArrayAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified), System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=False)> _
        Public Property ConnectionTypes() As ConnectionType()
            Get
                Return mvrConnectionTypes
            End Get
            Set(ByVal value As ConnectionType())
                mvrConnectionTypes = value
            End Set
        End Property

        ''' <summary>
        ''' Default indexer, as in conn("Tank"): an exact, case-sensitive match on InternalName,
        ''' unlike the lookups below; it returns the first match or Nothing.
        ''' </summary>
        Default Public ReadOnly Property ConnectionType(ByVal InternalName As String) As ConnectionType
            Get
                For i As Integer = 0 To mvrConnectionTypes.Length - 1
                    If mvrConnectionTypes(i).InternalName = InternalName Then
                        Return mvrConnectionTypes(i)
                    End If
                Next
                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' Case-insensitive test on InternalName, so "tank" finds an entry keyed "Tank" even though
        ''' the default indexer would not.
        ''' </summary>
        Public ReadOnly Property ConnectionExists(ByVal InternalName As String) As Boolean
            Get
                For i As Integer = 0 To mvrConnectionTypes.Length - 1
                    If mvrConnectionTypes(i).InternalName.ToUpperInvariant = InternalName.ToUpperInvariant Then
                        Return True
                    End If
                Next
                Return False
            End Get
        End Property

        ''' <summary>
        ''' Returns the ConnectionType text of the first entry whose InternalName matches
        ''' case-insensitively, or Nothing when none does.
        ''' </summary>
        Public ReadOnly Property GetConnectionType(ByVal InternalName As String) As String
            Get
                For i As Integer = 0 To mvrConnectionTypes.Length - 1
                    If mvrConnectionTypes(i).InternalName.ToUpperInvariant = InternalName.ToUpperInvariant Then
                        Return mvrConnectionTypes(i).ConnectionType
                    End If
                Next
                Return Nothing
            End Get
        End Property

        Public ReadOnly Property GetApplicationType(ByVal InternalName As String) As Integer
            Get
                For i As Integer = 0 To mvrConnectionTypes.Length - 1
                    If mvrConnectionTypes(i).InternalName.ToUpperInvariant = InternalName.ToUpperInvariant Then
                        Return mvrConnectionTypes(i).ApplicationID
                    End If
                Next
                ' The property is Integer, so returning Nothing gives 0; a missing name reads the
                ' same as an entry whose ApplicationID is 0.
                Return Nothing
            End Get
        End Property

        Public ReadOnly Property Count() As Integer
            Get
                Return mvrConnectionTypes.Length
            End Get
        End Property

        ''' <summary>
        ''' Matches the display name exactly and case-sensitively, in the same form that a list
        ''' built from ConnectionLinesLst holds it.
        ''' </summary>
        Public ReadOnly Property ConnectionTypeByDisplayName(ByVal ConnectionTypeName As String) As ConnectionType
            Get
                For i As Integer = 0 To mvrConnectionTypes.Length - 1
                    If mvrConnectionTypes(i).ConnectionTypeName = ConnectionTypeName Then
                        Return mvrConnectionTypes(i)
                    End If
                Next
                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' Turns a display name back into its key; for an entry with a blank InternalName, this
        ''' returns the key that GetInternalNameIfBlank derives.
        ''' </summary>
        Public ReadOnly Property InternalNameByName(ByVal ConnectionName As String) As String
            Get
                For i As Integer = 0 To mvrConnectionTypes.Length - 1
                    If mvrConnectionTypes(i).ConnectionTypeName = ConnectionName Then
                        Return mvrConnectionTypes(i).InternalName
                    End If
                Next
                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' Grows the array by one and appends the entry; nothing checks for an existing entry with
        ''' the same InternalName, so duplicates are kept and the lookups return the first one.
        ''' </summary>
        Public Sub AddConnectionType(ByVal Connection As ConnectionType)
            Dim index As Integer = If(mvrConnectionTypes Is Nothing, 0, mvrConnectionTypes.Length)
            ReDim Preserve mvrConnectionTypes(index)
            mvrConnectionTypes(index) = Connection
        End Sub

        ''' <summary>
        ''' Rebuilds the array without every entry whose InternalName equals the argument exactly
        ''' (case-sensitive); all matching entries are removed, not only the first.
        ''' </summary>
        Public Sub DeleteConnectionType(ByVal internalName As String)
            Dim tmp As ConnectionType() = Nothing
            Dim j As Integer = 0
            For i As Integer = 0 To mvrConnectionTypes.Length - 1
                If Not mvrConnectionTypes(i).InternalName = internalName Then
                    ReDim Preserve tmp(j)
                    tmp(j) = mvrConnectionTypes(i)
                    j += 1
                End If
            Next
            ' tmp stays Nothing when every entry matched; the array is then left as it was, so
            ' deleting the only remaining name leaves the list unchanged.
            If tmp Is Nothing Then
                Exit Sub
            End If
            If tmp.Length > 0 Then
                mvrConnectionTypes = tmp
            End If
        End Sub
    End Class

    ''' <summary>
    ''' One predefined line type as stored in the XML; the field initialisers supply the value of
    ''' any element the file omits.
    ''' </summary>
    <ComClass("A2535032-94A9-4FD9-8B74-8ABBBA2413E9", _
                "22EBAAC8-7FE5-4F9A-AAC9-02AB2A1D2A4F", _
                "74612C95-6698-4E73-9F05-D0F3AA6B1F45")> _
    Public Class ConnectionType

        Public Const ClassId As String = "A2535032-94A9-4FD9-8B74-8ABBBA2413E9"
        Public Const InterfaceId As String = "22EBAAC8-7FE5-4F9A-AAC9-02AB2A1D2A4F"
        Public Const EventsId As String = "74612C95-6698-4E73-9F05-D0F3AA6B1F45"

        Public Sub New()
        End Sub

        ' Mettere qui qualsiasi impostazione vada in <connectionLineProperty>
        Private mvarConnectionTypename As String = String.Empty
        Public Property ConnectionTypeName() As String
            Get
                Return mvarConnectionTypename
            End Get
            Set(ByVal value As String)
                mvarConnectionTypename = value
            End Set
        End Property

        ''' <summary>
        ''' A type that doesn't specify its kind is treated as Pressure.
        ''' </summary>
        Private mvarConnectionType As String = "Pressure"
        Public Property ConnectionType() As String
            Get
                Return mvarConnectionType
            End Get
            Set(ByVal value As String)
                mvarConnectionType = value
            End Set
        End Property

        ''' <summary>
        ''' New types go on layer 0 unless the file names another layer.
        ''' </summary>
        Private mvarLayer As String = "0"
        Public Property Layer() As String
            Get
                Return mvarLayer
            End Get
            Set(ByVal value As String)
                mvarLayer = value
            End Set
        End Property

        ''' <summary>
        ''' Colour held as text: ByLayer, ByBlock or a packed RGB integer such as "255";
        ''' ConnectionLineColor exposes it raw and LineColor exposes it converted.
        ''' </summary>
        Private mvrLineColor As String = "255"

        'restituisce indice di colore autocad e non il valore RGB
        Public Property LineColor() As Integer
            Get
                ' The comparison is case-insensitive; ByLayer reads back as index 256 and ByBlock
                ' as index 0.
                If mvrLineColor.ToUpperInvariant = "BYLAYER" Then
                    Return 256
                ElseIf mvrLineColor.ToUpperInvariant = "BYBLOCK" Then
                    Return 0
                Else
                    ' The stored text is converted to Integer for GetRGB, so text that isn't a
                    ' number fails here; the default "255" gives R 255, G 0, B 0.
                    Dim R, G, B As Byte

                    R = GetRGB(mvrLineColor, 1)
                    G = GetRGB(mvrLineColor, 2)
                    B = GetRGB(mvrLineColor, 3)
                    ' The index returned is the ColorIndex that the AutoCAD Color built from these
                    ' three bytes reports.
                    Dim acColor As Autodesk.AutoCAD.Colors.Color = Autodesk.AutoCAD.Colors.Color.FromRgb(R, G, B)
                    Return acColor.ColorIndex
                End If
            End Get
            Set(ByVal value As Integer)
                ' Stores the integer as text, so a later read treats it as packed RGB, not as an
                ' index: writing 1 and reading back gives the colour index for RGB (1, 0, 0).
                mvrLineColor = value
            End Set
        End Property

        Public Property ConnectionLineColor() As String
            Get
                Return mvrLineColor
            End Get
            Set(ByVal value As String)
                mvrLineColor = value
            End Set
        End Property

        Private mvarConnLinePattern As String = "ByLayer"

        Public Property LinePattern() As String
            Get
                ' Every read first passes the stored name to CUtility.CheckNLoadLineType, so even
                ' a plain read calls into that method.
                CUtility.CheckNLoadLineType(mvarConnLinePattern)
                Return mvarConnLinePattern
            End Get
            Set(ByVal value As String)
                mvarConnLinePattern = value
            End Set
        End Property

        Private mvarInternalName As String = String.Empty

        Public Property InternalName() As String
            Get
                ' A blank key falls back to the display name, so entries written without an
                ' InternalName still work with the lookups in Connections.
                If mvarInternalName = "" Then
                    Return GetInternalNameIfBlank(ConnectionTypeName)
                Else
                    Return mvarInternalName
                End If
            End Get
            Set(ByVal value As String)
                mvarInternalName = value
            End Set
        End Property

        Private mvrLineWeight As String = "0.2"

        Public Property LineWeight() As String
            Get
                Return mvrLineWeight
            End Get
            Set(ByVal value As String)
                mvrLineWeight = value
            End Set
        End Property

        ''' <summary>
        ''' The scale is held as text; the initialiser's 1 is stored as "1".
        ''' </summary>
        Private mvrLineTypeScale As String = 1
        Public Property LineTypeScale() As String
            Get
                Return mvrLineTypeScale
            End Get
            Set(ByVal value As String)
                mvrLineTypeScale = value
            End Set
        End Property

        ''' <summary>
        ''' Defaults to 1; GetApplicationType returns this value for the matching entry.
        ''' </summary>
        Private mvrAppId As Integer = 1
        ''' <summary>
        ''' Determina se la linea è di linea con attacchi di tipo Horizontal o Vertical.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property ApplicationID() As Integer
            Get
                Return mvrAppId
            End Get
            Set(ByVal value As Integer)
                mvrAppId = value
            End Set
        End Property


        Private mvrIsISOChecked As Boolean = True
        Public Property IsISOChecked() As Boolean
            Get
                ' Only the six built-in keys carry an ISO flag; any other type reads False.
                If InternalName.ToUpperInvariant = "PRESSURE" Or _
                    InternalName.ToUpperInvariant = "TANK" Or _
                    InternalName.ToUpperInvariant = "PILOT" Or _
                    InternalName.ToUpperInvariant = "DRAIN" Or _
                    InternalName.ToUpperInvariant = "SUCTION" Or _
                    InternalName.ToUpperInvariant = "WORKING" Then
                    Return mvrIsISOChecked
                Else
                    Return Nothing
                End If
            End Get
            Set(ByVal value As Boolean)
                ' The key is checked when the setter runs, so ConnectionTypeName or InternalName
                ' must be set before this; set first on a new object, the key is blank and False
                ' is stored.
                If InternalName.ToUpperInvariant = "PRESSURE" Or _
                   InternalName.ToUpperInvariant = "TANK" Or _
                    InternalName.ToUpperInvariant = "PILOT" Or _
                    InternalName.ToUpperInvariant = "DRAIN" Or _
                    InternalName.ToUpperInvariant = "SUCTION" Or _
                    InternalName.ToUpperInvariant = "WORKING" Then
                    mvrIsISOChecked = value
                Else
                    mvrIsISOChecked = Nothing
                End If
            End Set
        End Property

        ''' <summary>
        ''' A type that doesn't specify a physical kind is treated as a pipe.
        ''' </summary>
        Private mvrPhysicalConnectionType As String = "Pipe"

        Public Property PhysicalConnectionType() As String
            Get
                Return mvrPhysicalConnectionType
            End Get
            Set(ByVal value As String)
                mvrPhysicalConnectionType = value
            End Set
        End Property

    End Class


End Class

Imports System.Xml
Imports System.Xml.Serialization

Public Class CrossPilotConfig

    Dim mvarCrossPilotsData As CrossPilotConfigurations
    Dim mvarConnectionLineFile As String

    Public Sub New()
        Dim oUtility As New HyDrawCAD2024_Utility.CUtility
        mvarConnectionLineFile = oUtility.LocalSettingsPath & "\QMCrossPilotData.xml"
        ' Reads the file straight away, so CrossPilotConfigData is never Nothing once the
        ' constructor returns: it holds either the saved settings or an empty configuration.
        ReadCrossPilotConfig()
        oUtility = Nothing
    End Sub

    ''' <summary>
    ''' Assigning this property replaces the whole configuration and writes it to disk at once.
    ''' Changes made through AddOrUpdate on the returned object stay in memory until
    ''' SaveCrossPilotConfig is called or the property is assigned again.
    ''' </summary>
    Public Property CrossPilotConfigData() As CrossPilotConfigurations
        Get
            Return mvarCrossPilotsData
        End Get
        Set(ByVal Value As CrossPilotConfigurations)
            mvarCrossPilotsData = Value
            SaveCrossPilotConfig()
        End Set
    End Property

    ''' <summary>
    ''' Any failure, such as a missing file on first run or malformed XML, is caught and replaced by
    ''' a new empty CrossPilotConfigurations, so callers never see a read error.
    ''' </summary>
    Public Sub ReadCrossPilotConfig()
        Dim mySerializer As New XmlSerializer(GetType(CrossPilotConfigurations))
        Dim myFileStream As System.IO.StreamReader = Nothing
        Try
            'read configuration
            myFileStream = New System.IO.StreamReader(mvarConnectionLineFile)
            mvarCrossPilotsData = CType(mySerializer.Deserialize(myFileStream), CrossPilotConfigurations)
            myFileStream.Close()
            mySerializer = Nothing
            myFileStream = Nothing
        Catch ex As Exception
            If myFileStream IsNot Nothing Then myFileStream.Close()
            mvarCrossPilotsData = New CrossPilotConfigurations
        End Try
    End Sub

    ''' <summary>
    ''' Overwrites the whole file with the current in-memory configuration. No exception is caught
    ''' here, so a write or serialization failure reaches the caller, including callers that use the
    ''' property setter.
    ''' </summary>
    Public Sub SaveCrossPilotConfig()
        Dim mySerializer As XmlSerializer
        Dim myFileStream As System.IO.StreamWriter
        Dim myFileName As String

        myFileName = mvarConnectionLineFile
        'create serializer
        mySerializer = New XmlSerializer(GetType(CrossPilotConfigurations))
        'open file for write
        myFileStream = New System.IO.StreamWriter(myFileName)
        'serialize and write to file
        mySerializer.Serialize(myFileStream, mvarCrossPilotsData)
        myFileStream.Close()
        mySerializer = Nothing
        myFileStream = Nothing
    End Sub

    <Serializable()> _
    <System.CodeDom.Compiler.GeneratedCode("xsd", "2.0.50727.42")> _
    <System.Xml.Serialization.XmlType(AnonymousType:=True)> _
   Public Class CrossPilotConfigurations
        ''' <summary>
        ''' Entries are kept unique by CavityName through AddOrUpdate. A newly built instance holds
        ''' one Nothing slot, which the first AddOrUpdate fills.
        ''' </summary>
        Dim mvrCrossPilots() As CrossPilotData
        Dim mvarUseXpilotConnection As Boolean
        Public Property UseXPilotConnection() As Boolean
            Get
                Return mvarUseXpilotConnection
            End Get
            Set(ByVal value As Boolean)
                mvarUseXpilotConnection = value
            End Set
        End Property
        <System.Xml.Serialization.XmlArray(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
        Public Property CrossPilotsData() As CrossPilotData()
            Get
                Return mvrCrossPilots
            End Get
            Set(ByVal Value As CrossPilotData())
                mvrCrossPilots = Value
            End Set
        End Property

        ''' <summary>
        ''' Replaces the first entry whose CavityName matches, or else adds the item. Example: a new
        ''' instance holds {Nothing}; adding "A" gives {A}; adding "B" gives {A, B}; adding another
        ''' "A" replaces index 0 and the array stays at length 2.
        ''' </summary>
        Public Sub AddOrUpdate(ByVal XPilot As CrossPilotData)

            If mvrCrossPilots.Length > 0 Then
                Dim liCount As Integer
                For liCount = 0 To mvrCrossPilots.Length - 1
                    If mvrCrossPilots(liCount) Is Nothing = False Then
                        If mvrCrossPilots(liCount).CavityName = XPilot.CavityName Then
                            mvrCrossPilots(liCount) = XPilot
                            Exit Sub
                        End If
                    End If
                Next
            End If

            ' Fills the single placeholder slot from New instead of growing the array, so the
            ' first real entry does not sit after an empty one.
            If mvrCrossPilots.Length = 1 AndAlso mvrCrossPilots(0) Is Nothing = True Then
                mvrCrossPilots(0) = XPilot
            Else
                ' ReDim Preserve with an upper bound equal to the old length grows the array by
                ' exactly one element, and the new item goes into that last slot.
                ReDim Preserve mvrCrossPilots(mvrCrossPilots.Length)
                mvrCrossPilots(mvrCrossPilots.Length - 1) = XPilot
            End If

        End Sub

        ''' <summary>
        ''' Default indexer, used as config("name"). It skips Nothing slots and returns the first
        ''' entry whose CavityName matches, or Nothing when none does.
        ''' </summary>
        Default Public ReadOnly Property CrossPilotData(ByVal CavityName As String) As CrossPilotData

            Get

                If mvrCrossPilots.Length > 0 Then
                    Dim liCount As Integer
                    For liCount = 0 To mvrCrossPilots.Length - 1
                        If mvrCrossPilots(liCount) Is Nothing = False Then
                            If mvrCrossPilots(liCount).CavityName = CavityName Then
                                Return mvrCrossPilots(liCount)
                            End If
                        End If
                    Next
                End If

                Return Nothing
            End Get

        End Property

        ''' <summary>
        ''' Creates a one-element array holding Nothing, so Length is 1 and not 0. The Nothing
        ''' checks in AddOrUpdate and the indexer rely on this.
        ''' </summary>
        Public Sub New()
            ReDim mvrCrossPilots(0)
        End Sub
    End Class

    'CrossPilotData class
    '**********************************
    Public Class CrossPilotData

        Dim mvarCavityName As String = Nothing
        Dim mvarCenterToCenterDistanceMetric As String = Nothing
        Dim mvarCenterToCenterDistanceImperial As String
        Dim mvarAngleHoleDiaMetric As String
        Dim mvarAngleHoleDiaImperial As String
        Dim mvrAlignCavity As Boolean

        Public Property CavityName() As String
            Get
                Return mvarCavityName
            End Get
            Set(ByVal value As String)
                mvarCavityName = value
            End Set
        End Property

        Public Property CenterToCenterDistanceMetric() As String
            Get
                Return mvarCenterToCenterDistanceMetric
            End Get
            Set(ByVal Value As String)
                mvarCenterToCenterDistanceMetric = Value
            End Set
        End Property

        Public Property CenterToCenterDistanceImperial() As String
            Get
                Return mvarCenterToCenterDistanceImperial
            End Get
            Set(ByVal Value As String)
                mvarCenterToCenterDistanceImperial = Value
            End Set
        End Property

        Public Property AngleHoleDiaImperial() As Double
            Get
                Return mvarAngleHoleDiaImperial
            End Get
            Set(ByVal value As Double)
                mvarAngleHoleDiaImperial = value
            End Set
        End Property

        Public Property AlignCavity() As Boolean
            Get
                Return mvrAlignCavity
            End Get
            Set(ByVal value As Boolean)
                mvrAlignCavity = value
            End Set
        End Property

        Public Property AngleHoleDiaMetric() As String
            Get
                Return mvarAngleHoleDiaMetric
            End Get
            Set(ByVal value As String)
                mvarAngleHoleDiaMetric = value
            End Set
        End Property

    End Class

End Class

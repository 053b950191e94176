''' <summary>
''' Holds fixed identifier strings in triples of class, interface and events identifiers for each of
''' eight prefixes, plus one Boolean flag. Being Friend, its Public constants are reachable only
''' inside this assembly and can be named without qualifying the module.
''' </summary>
Friend Module ComClassGUIDs

#Region "GUID Definitions"
    ''' <summary>
    ''' Each prefix has three distinct values in the 8-4-4-4-12 hexadecimal GUID layout. They are
    ''' stored as String because a Const cannot hold a Guid structure.
    ''' </summary>
    Public Const CavClassId As String = "8f925ca5-0942-4b4c-8a5f-58e541ec04ef"
    Public Const CavInterfaceId As String = "a86a860c-2b90-453c-9402-36acf52cddf3"
    Public Const CavEventsId As String = "ea4baa1d-b8de-4b05-a5d5-4acdb629cea5"

    Public Const OringClassId As String = "c78c4f53-96cf-4a26-8672-19afa711465a"
    Public Const OringInterfaceId As String = "dada69d9-28de-4767-80ff-fef78f7777f8"
    Public Const OringEventsId As String = "e2d94316-7663-4912-a82f-4ba8ee9d83dc"

    Public Const SlotClassId As String = "17bf875a-3120-47f7-a7f9-590270d0efe1"
    Public Const SlotInterfaceId As String = "60d25ec4-65db-4af7-a6ff-9f4f1f2f17f3"
    Public Const SlotEventsId As String = "749202fe-f44c-4dd3-99fb-c6acffe9f3fe"

    Public Const UCClassId As String = "8ba70053-7ece-46fc-8001-8f276716704b"
    Public Const UCInterfaceId As String = "9c34f30a-ed7c-4ac2-9202-8a4ed631d7cb"
    Public Const UCEventsId As String = "c6009467-97d1-43a5-8bd3-2e1df74019c3"

    Public Const EmbossClassId As String = "3feb3ed5-2405-41ab-aadb-e160304ee442"
    Public Const EmbossInterfaceId As String = "615b7505-03d3-4915-98bd-4aabf205faef"
    Public Const EmbossEventsId As String = "06c31a5f-510d-464f-b09b-30c68089dadb"

    Public Const ManifoldClassId As String = "d1bc5469-783a-4259-bcf8-29c367a0a8ed"
    Public Const ManifoldInterfaceId As String = "7c0ba4db-3db8-417a-bb10-f38cea43c950"
    Public Const ManifoldEventsId As String = "ee3e0fdb-f42b-4d9c-8a8d-b7aa8eaa6313"

    Public Const NetClassId As String = "b8f3d6a1-1aac-4a19-945a-486e88f06e1c"
    Public Const NetInterfaceId As String = "16211853-6d61-46ad-8667-f2a3c0f179cb"
    Public Const NetEventsId As String = "bf6f78d7-179d-49df-a4ce-fd27a201b5a6"


    Public Const XPilotClassId As String = "396ffa8d-2747-4608-96f5-7d66e0564da2"
    Public Const XPilotInterfaceId As String = "c95152e3-6e9b-40aa-a046-343c48aa295f"
    Public Const XPilotEventsId As String = "4f290517-4c28-46cb-b670-c4660c44fa93"
#End Region

    ''' <summary>
    ''' Compile-time flag fixed at True. It is a Const rather than a setting, so changing it needs a
    ''' rebuild, and every use within the assembly sees the same value.
    ''' </summary>
    Public Const CALCULATEMAXLSDEPTH As Boolean = True
End Module

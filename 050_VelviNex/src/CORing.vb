' Holds the data for valve stacks and O-ring grooves, with no calculation beyond storage.
' StackValve gathers valve properties in the order they are added and turns them into XML text and
' back with the XmlSerializer. CORing is a COM-visible record of one O-ring: identity strings,
' groove geometry, flags, ten free text slots, and up to seven machining steps. Each step is
' spread over four parallel string arrays, one each for diameter, operation, tool and depth,
' indexed by step number. Named properties such as MachineTool3 and indexed methods such as
' GetMachineTool(3) read and write the same array slot.
Imports System.Xml
Imports PrideLia.ManifoldGeometry

''' <summary>
''' The XmlSerializer needs a public parameterless constructor, and the implicit one supplies it.
''' Adding only constructors that take parameters would make GetXMLString and ReadFromXMLString
''' throw.
''' </summary>
Public Class StackValve
    'holds multiple components in a stack in the ports
    Public marrComponentProperties As Generic.List(Of Cavity.ValveProperty)
    Public Sub AddComponentProperty(ByVal oValveProperty As Cavity.ValveProperty)
        ' The list is created on first use, so a fresh StackValve costs nothing until a component
        ' is added. Nothing and duplicate entries are stored as given, and addition order becomes
        ' index order.
        If marrComponentProperties Is Nothing Then marrComponentProperties = New Generic.List(Of Cavity.ValveProperty)
        marrComponentProperties.Add(oValveProperty)
    End Sub
    Public Function Count() As Integer
        ' Treats a list that was never created as empty, so callers may ask for the count before
        ' any add.
        If marrComponentProperties Is Nothing _
        Then Return 0
        Return marrComponentProperties.Count
    End Function
    ''' <summary>
    ''' Takes a zero-based index in the order of AddComponentProperty calls.
    ''' </summary>
    Public Function GetComponentProperty(ByVal index As Integer) As Cavity.ValveProperty
        Try
            ' A negative or too-large index, or a list that was never created, raises an exception
            ' here. The Catch swallows it and the function falls through to return Nothing.
            Return marrComponentProperties(index)
        Catch ex As Exception
        End Try
        ' A stored Nothing entry also comes back as Nothing, so the result cannot show whether the
        ' index was valid.
        Return Nothing
    End Function
    Public Function GetXMLString() As String
        ' Serializes the whole instance, which currently means the marrComponentProperties field.
        Dim x As Xml.Serialization.XmlSerializer = New Xml.Serialization.XmlSerializer(GetType(StackValve))
        Dim out As Text.StringBuilder = New Text.StringBuilder
        ' The writer fills the StringBuilder directly. Because StringWriter reports UTF-16, the
        ' XML declaration in the result names utf-16 whatever encoding the caller later uses to
        ' store the text.
        Dim wr As IO.StringWriter = New IO.StringWriter(out)
        x.Serialize(wr, Me)
        ' The result is set through the function name. Clearing the locals afterwards only drops
        ' references and does not affect the returned string.
        GetXMLString = out.ToString()
        wr = Nothing
        out = Nothing
    End Function
    ''' <summary>
    ''' Reads back the string of GetXMLString. Empty input and unreadable input both give a new
    ''' empty StackValve, so a caller cannot tell them apart.
    ''' </summary>
    Public Shared Function ReadFromXMLString(ByVal strXML As String) As StackValve
        ' The VB = operator treats Nothing as equal to an empty string, so a Nothing argument also
        ' returns a fresh StackValve here instead of reaching the serializer.
        If strXML = String.Empty Then Return New StackValve
        Try
            Dim x As Xml.Serialization.XmlSerializer = New Xml.Serialization.XmlSerializer(GetType(StackValve))
            Dim sr As IO.StringReader = New IO.StringReader(strXML)
            ' Malformed XML, or XML whose root is not a StackValve, throws inside Deserialize, and
            ' the Catch below turns that into an empty instance.
            Return CType(x.Deserialize(sr), StackValve)
        Catch ex As Exception
            Return New StackValve
        End Try
    End Function
End Class

''' <summary>
''' ComClass exposes the public members to COM clients under the three GUIDs declared below. COM
''' creation relies on the implicit public parameterless constructor.
''' </summary>
<ComClass(CORing.ClassId, CORing.InterfaceId, CORing.EventsId)> _
Public Class CORing
    ''' <summary>
    ''' Registered COM clients bind by these GUIDs, so changing any of them breaks existing callers
    ''' until they are re-registered against the new values.
    ''' </summary>
    Public Const ClassId As String = "ef9a2c58-fa67-4f22-9123-8d07ca259da7"
    Public Const InterfaceId As String = "6c6f78bd-be79-4184-937c-d1234a012a94"
    Public Const EventsId As String = "0e8bfc7f-74b9-46f3-8b37-13cc4426d8cb"

    ''' <summary>
    ''' These String fields are separate from the Double fields behind the Rotation and AngleBeta
    ''' properties, and no member in this class reads or writes them.
    ''' </summary>
    Private mvarAngleRotation As String = String.Empty
    Private mvarAngleBeta As String = String.Empty

    ''' <summary>
    ''' The axis and centre point are stored as given and returned as stored. Both are Nothing until
    ''' assigned.
    ''' </summary>
    Private mvarOringAxis As Cavity.CavityUnitVector

    Private mvarOringCenterModelCord As Cavity.CenterPoint
    Private mvarOringID As String = String.Empty
    Private mvarOringComponentID As String = String.Empty
    Private mvarOringMachining As String = String.Empty
    Private mvarOringParentCavityID As String = String.Empty
    ''' <summary>
    ''' This field has no initializer, so Diameter returns Nothing until set, while the ID strings
    ''' above start empty.
    ''' </summary>
    Private mvarOringDiameter As String
    ''' <summary>
    ''' The groove width, depth and radius default to 0.
    ''' </summary>
    Private mvarOringWidth As Double
    Private mvarOringDepth As Double
    Private mvarOringRadius As Double

    Private mvarOringRotation As Double
    Private mvarOringAngleBeta As Double

    Private mvarOringNetName As String = String.Empty
    Private mvarOringDashNumber As String = String.Empty
    ''' <summary>
    ''' All Boolean flags default to False until set.
    ''' </summary>
    Private mvarIsCounterBore As Boolean
    Private mvarParentCavityStep0Dia As Double
    Private mvarIsActive As Boolean
    Private mvarComments As String
    Private mvarIsBuiltInOR As Boolean
    ''' <summary>
    ''' The array has 11 slots, 0 to 10. Free1 to Free10 map to slots 1 to 10, so slot 0 is not
    ''' reachable through any property.
    ''' </summary>
    Private Free(10) As String ' insert e-beam position 1,2,3(x,y,z) NetName NetID PathID ObjectID1 ObjectID2
    ''' <summary>
    ''' Each machining array has 8 slots, 0 to 7. The named properties cover slots 1 to 7, and slot
    ''' 0 can only be reached through the indexed Set and Get methods. Every slot starts as Nothing.
    ''' </summary>
    Private mvarMachineDia(7) As String ' insert machining information
    Private mvarMachineOperation(7) As String ' insert machining information
    Private mvarMachineTool(7) As String ' insert machining information
    Private mvarMachineDepth(7) As String ' insert machining information
    ''' <summary>
    ''' These three strings start as Nothing. They back OringOuterDia, OringInnerDia and OringWidth,
    ''' which are separate from the Double groove dimensions.
    ''' </summary>
    Private mvarOringOuterDia, mvarOringInnerDia, mvarOringSizeWidth As String


    ''' <summary>
    ''' The returned value is whatever was last assigned, with no conversion between coordinate
    ''' systems.
    ''' </summary>
    Public Property oringCenterModelCord() As Cavity.CenterPoint
        Get
            oringCenterModelCord = mvarOringCenterModelCord
        End Get
        Set(ByVal Value As Cavity.CenterPoint)
            mvarOringCenterModelCord = Value
        End Set
    End Property

    Public Property Axis() As Cavity.CavityUnitVector
        Get
            Axis = mvarOringAxis
        End Get
        Set(ByVal Value As Cavity.CavityUnitVector)
            mvarOringAxis = Value
        End Set
    End Property

    ''' <summary>
    ''' The diameter is kept as text, while the groove dimensions below are Doubles. Callers must
    ''' parse it themselves.
    ''' </summary>
    Public Property Diameter() As String
        Get
            Diameter = mvarOringDiameter
        End Get
        Set(ByVal Value As String)
            mvarOringDiameter = Value
        End Set
    End Property

    ''' <summary>
    ''' GrooveWidth is stored in mvarOringWidth, a Double. Despite the similar name, it is a
    ''' different value from the OringWidth string property near the end of the class.
    ''' </summary>
    Public Property GrooveWidth() As Double
        Get
            GrooveWidth = mvarOringWidth
        End Get
        Set(ByVal Value As Double)
            mvarOringWidth = Value
        End Set
    End Property

    ''' <summary>
    ''' This value is only stored here and is not compared with the groove dimensions.
    ''' </summary>
    Public Property ParentCavityStep0Dia() As Double
        Get
            ParentCavityStep0Dia = mvarParentCavityStep0Dia
        End Get
        Set(ByVal Value As Double)
            mvarParentCavityStep0Dia = Value
        End Set
    End Property

    Public Property GrooveDepth() As Double
        Get
            GrooveDepth = mvarOringDepth
        End Get
        Set(ByVal Value As Double)
            mvarOringDepth = Value
        End Set
    End Property

    Public Property GrooveRadius() As Double
        Get
            GrooveRadius = mvarOringRadius
        End Get
        Set(ByVal Value As Double)
            mvarOringRadius = Value
        End Set
    End Property

    ''' <summary>
    ''' Rotation reads and writes the Double field mvarOringRotation, not the String field
    ''' mvarAngleRotation.
    ''' </summary>
    Public Property Rotation() As Double
        Get
            Rotation = mvarOringRotation
        End Get
        Set(ByVal Value As Double)
            mvarOringRotation = Value
        End Set
    End Property

    ''' <summary>
    ''' AngleBeta reads and writes the Double field mvarOringAngleBeta, not the String field
    ''' mvarAngleBeta.
    ''' </summary>
    Public Property AngleBeta() As Double
        Get
            AngleBeta = mvarOringAngleBeta
        End Get
        Set(ByVal Value As Double)
            mvarOringAngleBeta = Value
        End Set
    End Property


    Public Property NetName() As String
        Get
            NetName = mvarOringNetName
        End Get
        Set(ByVal Value As String)
            mvarOringNetName = Value
        End Set
    End Property


    Public Property OringDashNumber() As String
        Get
            OringDashNumber = mvarOringDashNumber
        End Get
        Set(ByVal Value As String)
            mvarOringDashNumber = Value
        End Set
    End Property

    ''' <summary>
    ''' MachiningID is backed by mvarOringMachining, a single string that is separate from the
    ''' per-step machining arrays.
    ''' </summary>
    Public Property MachiningID() As String
        Get
            MachiningID = mvarOringMachining
        End Get
        Set(ByVal Value As String)
            mvarOringMachining = Value
        End Set
    End Property
    Public Property OringID() As String
        Get
            OringID = mvarOringID
        End Get
        Set(ByVal Value As String)
            mvarOringID = Value
        End Set
    End Property

    Public Property ComponentID() As String
        Get
            ComponentID = mvarOringComponentID
        End Get
        Set(ByVal Value As String)
            mvarOringComponentID = Value
        End Set
    End Property


    Public Property ParentCavityID() As String
        Get
            ParentCavityID = mvarOringParentCavityID
        End Get
        Set(ByVal Value As String)
            mvarOringParentCavityID = Value
        End Set
    End Property

    Public Property IsCounterbore() As Boolean
        Get
            IsCounterbore = mvarIsCounterBore
        End Get
        Set(ByVal Value As Boolean)
            mvarIsCounterBore = Value
        End Set
    End Property

    Public Property IsActive() As Boolean
        Get
            IsActive = mvarIsActive
        End Get
        Set(ByVal Value As Boolean)
            mvarIsActive = Value
        End Set
    End Property

    Public Property IsBuiltInOR() As Boolean
        Get
            IsBuiltInOR = mvarIsBuiltInOR
        End Get
        Set(ByVal Value As Boolean)
            mvarIsBuiltInOR = Value
        End Set
    End Property

    ''' <summary>
    ''' FreeN reads and writes slot N of the Free array. For example, setting Free4 and then reading
    ''' Free(4) inside the class gives the same string.
    ''' </summary>
    Public Property Free1() As String
        Get
            Free1 = Free(1)
        End Get
        Set(ByVal Value As String)
            Free(1) = Value
        End Set
    End Property

    Public Property Free2() As String
        Get
            Free2 = Free(2)
        End Get
        Set(ByVal Value As String)
            Free(2) = Value
        End Set
    End Property

    Public Property Free3() As String
        Get
            Free3 = Free(3)
        End Get
        Set(ByVal Value As String)
            Free(3) = Value
        End Set
    End Property

    Public Property Free4() As String
        Get
            Free4 = Free(4)
        End Get
        Set(ByVal Value As String)
            Free(4) = Value
        End Set
    End Property

    Public Property Free5() As String
        Get
            Free5 = Free(5)
        End Get
        Set(ByVal Value As String)
            Free(5) = Value
        End Set
    End Property

    Public Property Free6() As String
        Get
            Free6 = Free(6)
        End Get
        Set(ByVal Value As String)
            Free(6) = Value
        End Set
    End Property

    Public Property Free7() As String
        Get
            Free7 = Free(7)
        End Get
        Set(ByVal Value As String)
            Free(7) = Value
        End Set
    End Property

    Public Property Free8() As String
        Get
            Free8 = Free(8)
        End Get
        Set(ByVal Value As String)
            Free(8) = Value
        End Set
    End Property

    Public Property Free9() As String
        Get
            Free9 = Free(9)
        End Get
        Set(ByVal Value As String)
            Free(9) = Value
        End Set
    End Property

    Public Property Free10() As String
        Get
            Free10 = Free(10)
        End Get
        Set(ByVal Value As String)
            Free(10) = Value
        End Set
    End Property

    ''' <summary>
    ''' MachineToolN maps to slot N of mvarMachineTool. For example, setting MachineTool7 = "T"
    ''' means GetMachineTool(7) also returns "T".
    ''' </summary>
    Public Property MachineTool7() As String
        Get
            MachineTool7 = mvarMachineTool(7)
        End Get
        Set(ByVal Value As String)
            mvarMachineTool(7) = Value
        End Set
    End Property
    Public Property MachineTool6() As String
        Get
            MachineTool6 = mvarMachineTool(6)
        End Get
        Set(ByVal Value As String)
            mvarMachineTool(6) = Value
        End Set
    End Property
    Public Property MachineTool5() As String
        Get
            MachineTool5 = mvarMachineTool(5)
        End Get
        Set(ByVal Value As String)
            mvarMachineTool(5) = Value
        End Set
    End Property
    Public Property MachineTool4() As String
        Get
            MachineTool4 = mvarMachineTool(4)
        End Get
        Set(ByVal Value As String)
            mvarMachineTool(4) = Value
        End Set
    End Property
    Public Property MachineTool3() As String
        Get
            MachineTool3 = mvarMachineTool(3)
        End Get
        Set(ByVal Value As String)
            mvarMachineTool(3) = Value
        End Set
    End Property
    Public Property MachineTool2() As String
        Get
            MachineTool2 = mvarMachineTool(2)
        End Get
        Set(ByVal Value As String)
            mvarMachineTool(2) = Value
        End Set
    End Property
    Public Property MachineTool1() As String
        Get
            MachineTool1 = mvarMachineTool(1)
        End Get
        Set(ByVal Value As String)
            mvarMachineTool(1) = Value
        End Set
    End Property

    ''' <summary>
    ''' MachineOperationN shares slot N with GetMachineOperation(N) and SetMachineOperation(N, ...).
    ''' </summary>
    Public Property MachineOperation7() As String
        Get
            MachineOperation7 = mvarMachineOperation(7)
        End Get
        Set(ByVal Value As String)
            mvarMachineOperation(7) = Value
        End Set
    End Property
    Public Property MachineOperation6() As String
        Get
            MachineOperation6 = mvarMachineOperation(6)
        End Get
        Set(ByVal Value As String)
            mvarMachineOperation(6) = Value
        End Set
    End Property
    Public Property MachineOperation5() As String
        Get
            MachineOperation5 = mvarMachineOperation(5)
        End Get
        Set(ByVal Value As String)
            mvarMachineOperation(5) = Value
        End Set
    End Property
    Public Property MachineOperation4() As String
        Get
            MachineOperation4 = mvarMachineOperation(4)
        End Get
        Set(ByVal Value As String)
            mvarMachineOperation(4) = Value
        End Set
    End Property
    Public Property MachineOperation3() As String
        Get
            MachineOperation3 = mvarMachineOperation(3)
        End Get
        Set(ByVal Value As String)
            mvarMachineOperation(3) = Value
        End Set
    End Property
    Public Property MachineOperation2() As String
        Get
            MachineOperation2 = mvarMachineOperation(2)
        End Get
        Set(ByVal Value As String)
            mvarMachineOperation(2) = Value
        End Set
    End Property
    Public Property MachineOperation1() As String
        Get
            MachineOperation1 = mvarMachineOperation(1)
        End Get
        Set(ByVal Value As String)
            mvarMachineOperation(1) = Value
        End Set
    End Property

    ''' <summary>
    ''' MachineDiaN shares slot N with GetMachineDia(N) and SetMachineDia(N, ...).
    ''' </summary>
    Public Property MachineDia7() As String
        Get
            MachineDia7 = mvarMachineDia(7)
        End Get
        Set(ByVal Value As String)
            mvarMachineDia(7) = Value
        End Set
    End Property
    Public Property MachineDia6() As String
        Get
            MachineDia6 = mvarMachineDia(6)
        End Get
        Set(ByVal Value As String)
            mvarMachineDia(6) = Value
        End Set
    End Property
    Public Property MachineDia5() As String
        Get
            MachineDia5 = mvarMachineDia(5)
        End Get
        Set(ByVal Value As String)
            mvarMachineDia(5) = Value
        End Set
    End Property
    Public Property MachineDia4() As String
        Get
            MachineDia4 = mvarMachineDia(4)
        End Get
        Set(ByVal Value As String)
            mvarMachineDia(4) = Value
        End Set
    End Property
    Public Property MachineDia3() As String
        Get
            MachineDia3 = mvarMachineDia(3)
        End Get
        Set(ByVal Value As String)
            mvarMachineDia(3) = Value
        End Set
    End Property
    Public Property MachineDia2() As String
        Get
            MachineDia2 = mvarMachineDia(2)
        End Get
        Set(ByVal Value As String)
            mvarMachineDia(2) = Value
        End Set
    End Property
    Public Property MachineDia1() As String
        Get
            MachineDia1 = mvarMachineDia(1)
        End Get
        Set(ByVal Value As String)
            mvarMachineDia(1) = Value
        End Set
    End Property

    ''' <summary>
    ''' MachineDepthN shares slot N with GetMachineDepth(N) and SetMachineDepth(N, ...).
    ''' </summary>
    Public Property MachineDepth7() As String
        Get
            MachineDepth7 = mvarMachineDepth(7)
        End Get
        Set(ByVal Value As String)
            mvarMachineDepth(7) = Value
        End Set
    End Property
    Public Property MachineDepth6() As String
        Get
            MachineDepth6 = mvarMachineDepth(6)
        End Get
        Set(ByVal Value As String)
            mvarMachineDepth(6) = Value
        End Set
    End Property
    Public Property MachineDepth5() As String
        Get
            MachineDepth5 = mvarMachineDepth(5)
        End Get
        Set(ByVal Value As String)
            mvarMachineDepth(5) = Value
        End Set
    End Property
    Public Property MachineDepth4() As String
        Get
            MachineDepth4 = mvarMachineDepth(4)
        End Get
        Set(ByVal Value As String)
            mvarMachineDepth(4) = Value
        End Set
    End Property
    Public Property MachineDepth3() As String
        Get
            MachineDepth3 = mvarMachineDepth(3)
        End Get
        Set(ByVal Value As String)
            mvarMachineDepth(3) = Value
        End Set
    End Property
    Public Property MachineDepth2() As String
        Get
            MachineDepth2 = mvarMachineDepth(2)
        End Get
        Set(ByVal Value As String)
            mvarMachineDepth(2) = Value
        End Set
    End Property
    Public Property MachineDepth1() As String
        Get
            MachineDepth1 = mvarMachineDepth(1)
        End Get
        Set(ByVal Value As String)
            mvarMachineDepth(1) = Value
        End Set
    End Property

    ''' <summary>
    ''' Comments has no initializer and returns Nothing until set.
    ''' </summary>
    Public Property Comments() As String
        Get
            Comments = mvarComments
        End Get
        Set(ByVal Value As String)
            mvarComments = Value
        End Set
    End Property

    ''' <summary>
    ''' vData must be 0 to 7, and any other value throws IndexOutOfRangeException. The declared
    ''' Object result is never assigned, so callers always get Nothing back. For example,
    ''' SetMachineOperation(2, "ream") makes MachineOperation2 return "ream".
    ''' </summary>
    Public Function SetMachineOperation(ByVal vData As Short, ByVal machineString As String) As Object
        mvarMachineOperation(vData) = machineString
    End Function
    ''' <summary>
    ''' Returns Nothing for a step that was never set, and throws for an index outside 0 to 7.
    ''' </summary>
    Public Function GetMachineOperation(ByVal vData As Short) As String
        GetMachineOperation = mvarMachineOperation(vData)
    End Function

    ''' <summary>
    ''' Uses the same 0 to 7 range and Nothing result as SetMachineOperation, writing the diameter
    ''' array instead.
    ''' </summary>
    Public Function SetMachineDia(ByVal vData As Short, ByVal machineString As String) As Object
        mvarMachineDia(vData) = machineString
    End Function
    ''' <summary>
    ''' Returns Nothing for a step that was never set, and throws for an index outside 0 to 7.
    ''' </summary>
    Public Function GetMachineDia(ByVal vData As Short) As String
        GetMachineDia = mvarMachineDia(vData)
    End Function
    ''' <summary>
    ''' Writes the depth array for step vData, with the same range rule and Nothing result as the
    ''' other setters.
    ''' </summary>
    Public Function SetMachineDepth(ByVal vData As Short, ByVal machineString As String) As Object
        mvarMachineDepth(vData) = machineString
    End Function
    ''' <summary>
    ''' Returns Nothing for a step that was never set, and throws for an index outside 0 to 7.
    ''' </summary>
    Public Function GetMachineDepth(ByVal vData As Short) As String
        GetMachineDepth = mvarMachineDepth(vData)
    End Function
    ''' <summary>
    ''' Writes the tool array for step vData. A value set here is visible through the matching
    ''' MachineToolN property.
    ''' </summary>
    Public Function SetMachineTool(ByVal vData As Short, ByVal machineString As String) As Object
        mvarMachineTool(vData) = machineString
    End Function
    ''' <summary>
    ''' Returns Nothing for a step that was never set, and throws for an index outside 0 to 7.
    ''' </summary>
    Public Function GetMachineTool(ByVal vData As Short) As String
        GetMachineTool = mvarMachineTool(vData)
    End Function
    ''' <summary>
    ''' The O-ring's own outer and inner diameters are kept as text, separate from the groove fields
    ''' and the Diameter property.
    ''' </summary>
    Public Property OringOuterDia() As String
        Get
            OringOuterDia = mvarOringOuterDia
        End Get
        Set(ByVal Value As String)
            mvarOringOuterDia = Value
        End Set
    End Property

    Public Property OringInnerDia() As String
        Get
            OringInnerDia = mvarOringInnerDia
        End Get
        Set(ByVal Value As String)
            mvarOringInnerDia = Value
        End Set
    End Property
    ''' <summary>
    ''' OringWidth is the O-ring's size width as text, backed by mvarOringSizeWidth. GrooveWidth is
    ''' a separate Double.
    ''' </summary>
    Public Property OringWidth() As String
        Get
            OringWidth = mvarOringSizeWidth
        End Get
        Set(ByVal Value As String)
            mvarOringSizeWidth = Value
        End Set
    End Property
End Class
